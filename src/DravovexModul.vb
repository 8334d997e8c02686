' Defines row-backed and plain data holders for orders and price lists. OrderDetail wraps one
' DataRow and exposes its columns as typed properties: getters convert the stored value through
' CommonRes helpers, and setters write only when the new value differs. For three properties the
' underlying column name is picked at first use from two alternative names, so one class serves
' tables with either schema. PriceListHeader is a plain object whose ToString builds a one-line
' label from its set fields.
Option Compare Text

Imports CustCommon.DocumentData
Imports RKbaseCommon
Imports RKbaseCommon.CollectionUtilities
Imports RKbaseControlLib
Imports RKbaseControlLib.FrmMessage
Imports RKbaseFiscDev.DbMisc

Partial Public Class DravovexCommon
    Inherits AlrenorCommon

End Class

''' <summary>
''' Every property reads and writes the wrapped DataRow, so a property naming a fixed column needs
''' that column in the row's table.
''' </summary>
Public Class OrderDetail
    Inherits ModelItem

    ''' <summary>
    ''' Vstup do kalkulace v DocumentData. KalkulaceItem->OrderDetail
    ''' </summary>
    Sub New(dr As DataRow)
        MyBase.New(dr)
    End Sub

    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Resolves the column name on first read, preferring LengthPc over LengthPerPcs; a table
    ''' holding only LengthPerPcs yields "LengthPerPcs". The name is cached in mLengthPcField, and
    ''' if neither column exists it stays Nothing and detection runs again on the next read.
    ''' </summary>
    Public Property LengthPcField As String
        Get
            If String.IsNullOrEmpty(mLengthPcField) Then
                If DataRow.Table.Columns.Contains("LengthPc") Then
                    mLengthPcField = "LengthPc"
                ElseIf DataRow.Table.Columns.Contains("LengthPerPcs") Then
                    mLengthPcField = "LengthPerPcs"
                End If
            End If
            Return mLengthPcField
        End Get
        Set(value As String)
            mLengthPcField = value
        End Set
    End Property

    ''' <summary>
    ''' Same detection as LengthPcField, preferring EntityDesc and falling back to CompDesc.
    ''' </summary>
    Public Property EntityDescField As String
        Get
            If String.IsNullOrEmpty(mEntityDescField) Then
                If DataRow.Table.Columns.Contains("EntityDesc") Then
                    mEntityDescField = "EntityDesc"
                ElseIf DataRow.Table.Columns.Contains("CompDesc") Then
                    mEntityDescField = "CompDesc"
                End If
            End If
            Return mEntityDescField
        End Get
        Set(value As String)
            mEntityDescField = value
        End Set
    End Property

    ''' <summary>
    ''' Same detection, preferring EntityID and falling back to ComponentID.
    ''' </summary>
    Public Property EntityIDField As String
        Get
            If String.IsNullOrEmpty(mEntityIDField) Then
                If DataRow.Table.Columns.Contains("EntityID") Then
                    mEntityIDField = "EntityID"
                ElseIf DataRow.Table.Columns.Contains("ComponentID") Then
                    mEntityIDField = "ComponentID"
                End If
            End If
            Return mEntityIDField
        End Get
        Set(value As String)
            mEntityIDField = value
        End Set
    End Property


    Public Property EntityType As String
        Get
            Return CommonRes.GetStr(DataRow.Item("EntityType"))
        End Get
        Set(value As String)
            ' Skips the assignment, and with it the row's column-change events, when the stored
            ' value already equals the new one. A DBNull cell never equals a string, so a null
            ' column is always written.
            If Not DataRow.Item("EntityType").Equals(value) Then
                DataRow.Item("EntityType") = value
            End If
        End Set
    End Property

    Public Property ProductCategoryID As Integer?
        Get
            If DataRow.IsNull("ProductCategoryID") Then
                Return Nothing
            Else
                Return CommonRes.GetInt(DataRow.Item("ProductCategoryID"))
            End If
        End Get
        Set(value As Integer?)
            ' Equals compares type as well as value, so a stored number of another type than
            ' Integer counts as different and is rewritten. Passing Nothing stores DBNull, but
            ' only if the cell is not already null.
            If value.HasValue Then
                If Not DataRow.Item("ProductCategoryID").Equals(value) Then
                    DataRow.Item("ProductCategoryID") = value
                End If
            Else
                If Not DataRow.IsNull("ProductCategoryID") Then
                    DataRow.Item("ProductCategoryID") = DBNull.Value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same nullable read/write pattern as ProductCategoryID.
    ''' </summary>
    Public Property GroupedComponentQtyID As Integer?
        Get
            If DataRow.IsNull("GroupedComponentQtyID") Then
                Return Nothing
            Else
                Return CommonRes.GetInt(DataRow.Item("GroupedComponentQtyID"))
            End If
        End Get
        Set(value As Integer?)
            If value.HasValue Then
                If Not DataRow.Item("GroupedComponentQtyID").Equals(value) Then
                    DataRow.Item("GroupedComponentQtyID") = value
                End If
            Else
                If Not DataRow.IsNull("GroupedComponentQtyID") Then
                    DataRow.Item("GroupedComponentQtyID") = DBNull.Value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' COVER, COLOR, GASKET and ClassID share the string pattern of EntityType, each bound to its
    ''' own fixed column.
    ''' </summary>
    Public Property COVER As String
        Get
            Return CommonRes.GetStr(DataRow.Item("COVER"))
        End Get
        Set(value As String)
            If Not DataRow.Item("COVER").Equals(value) Then
                DataRow.Item("COVER") = value
            End If
        End Set
    End Property

    Public Property COLOR As String
        Get
            Return CommonRes.GetStr(DataRow.Item("COLOR"))
        End Get
        Set(value As String)
            If Not DataRow.Item("COLOR").Equals(value) Then
                DataRow.Item("COLOR") = value
            End If
        End Set
    End Property

    Public Property GASKET As String
        Get
            Return CommonRes.GetStr(DataRow.Item("GASKET"))
        End Get
        Set(value As String)
            If Not DataRow.Item("GASKET").Equals(value) Then
                DataRow.Item("GASKET") = value
            End If
        End Set
    End Property

    Public Property ClassID As String
        Get
            Return CommonRes.GetStr(DataRow.Item("ClassID"))
        End Get
        Set(value As String)
            If Not DataRow.Item("ClassID").Equals(value) Then
                DataRow.Item("ClassID") = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes whichever column LengthPcField resolved to, so the same property serves
    ''' both schemas. A null cell reads as Nothing.
    ''' </summary>
    Public Property LengthPc As Double?
        Get
            If DataRow.IsNull(LengthPcField) Then
                Return Nothing
            Else
                Return CommonRes.GetDbl(DataRow.Item(LengthPcField))
            End If
        End Get
        Set(value As Double?)
            If value.HasValue Then
                If Not DataRow.Item(LengthPcField).Equals(value) Then
                    DataRow.Item(LengthPcField) = value
                End If
            Else
                If Not DataRow.IsNull(LengthPcField) Then
                    DataRow.Item(LengthPcField) = DBNull.Value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Bound to the column chosen by EntityDescField, either EntityDesc or CompDesc.
    ''' </summary>
    Public Property EntityDesc As String
        Get
            Return CommonRes.GetStr(DataRow.Item(EntityDescField))
        End Get
        Set(value As String)
            If Not DataRow.Item(EntityDescField).Equals(value) Then
                DataRow.Item(EntityDescField) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Bound to the column chosen by EntityIDField, either EntityID or ComponentID.
    ''' </summary>
    Public Property EntityID As String
        Get
            Return CommonRes.GetStr(DataRow.Item(EntityIDField))
        End Get
        Set(value As String)
            If Not DataRow.Item(EntityIDField).Equals(value) Then
                DataRow.Item(EntityIDField) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable integer over the fixed LineNo column, following the ProductCategoryID pattern.
    ''' </summary>
    Public Property LineNo As Integer?
        Get
            If DataRow.IsNull("LineNo") Then
                Return Nothing
            Else
                Return CommonRes.GetInt(DataRow.Item("LineNo"))
            End If
        End Get
        Set(value As Integer?)
            If value.HasValue Then
                If Not DataRow.Item("LineNo").Equals(value) Then
                    DataRow.Item("LineNo") = value
                End If
            Else
                If Not DataRow.IsNull("LineNo") Then
                    DataRow.Item("LineNo") = DBNull.Value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Caches for the detected or assigned column names; each holds Nothing until its property
    ''' first resolves or is set.
    ''' </summary>
    Private mLengthPcField As String
    Private mEntityDescField As String
    Private mEntityIDField As String
End Class

Public Class ComponentPrice
    Sub New()

    End Sub
End Class

Public Class PurchasePrice

    Sub New()

    End Sub


End Class

Public Class PriceListHeader

    Sub New()

    End Sub

    Public Property PriceListType As PriceListType
    Public Property Currency As String
    Public Property CurrencyRate As Decimal
    Public Property Name As String
    Public Property PartnerName As String
    Public Property ID As Integer
    ''' <summary>
    ''' Nullable so that a header without a price group leaves the number prefix out of ToString.
    ''' </summary>
    Public Property PriceGroupID As Integer?

    ''' <summary>
    ''' Builds "group. partner-or-name (currency)", skipping each part that is unset. PartnerName
    ''' wins over Name. Example: PriceGroupID 3, PartnerName empty, Name "Base", Currency "EUR"
    ''' gives "3. Base (EUR)". With nothing set the result is an empty string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim retVal As String = String.Empty
        If PriceGroupID.HasValue Then
            retVal &= String.Format("{0}. ", PriceGroupID)
        End If
        If Not String.IsNullOrEmpty(PartnerName) Then
            retVal &= PartnerName
        ElseIf Not String.IsNullOrEmpty(Name) Then
            retVal &= Name
        End If
        If Not String.IsNullOrEmpty(Currency) Then
            retVal &= String.Format(" ({0})", Currency)
        End If
        Return retVal
    End Function
End Class
