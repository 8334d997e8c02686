' Wraps one journal-line DataRow, exposing its columns as properties and keeping the amount,
' quantity and rate consistent whenever one of them is set. Type decides the debit or credit side,
' and AmountName and QtyName turn it into the column names that every amount and quantity access
' goes through. A Curr_Unit equal to AccountHelper.MainCurrency pins Rate to 1 and makes the
' quantity mirror the amount. The constructor loads the line's attributes at once, using the row's
' ID. Option Compare Text makes every = and <> on strings here case-insensitive, including the
' Type and currency checks.
Option Compare Text

Imports RKbaseCommon

Public Class JournalDetail

    'ehtiqat
    Friend mRow As DataRow

    ''' <summary>
    ''' Raw attribute table kept alongside the collection built from it; only LoadAttributes fills
    ''' it.
    ''' </summary>
    Private dtAttributes As DataTable
    Friend mAttributes As RKbaseCommon.JournalDetailAttributeCollection

    Public ReadOnly Property Row() As DataRow
        Get
            Return mRow
        End Get
    End Property

    'ehtiqat
    Public ReadOnly Property ID() As Integer
        Get
            Return CommonRes.GetInt(mRow.Item("ID"))
        End Get
    End Property

    Public ReadOnly Property JournalHeaderID() As Integer
        Get
            Return CommonRes.GetInt(mRow.Item("GLJournalHeaderID"))
        End Get
    End Property

    Public Property SortOrder() As Integer
        Get
            Return CommonRes.GetInt(mRow.Item("SortOrder"))
        End Get
        Friend Set(ByVal value As Integer)
            ' The setter is Friend, so only code in the same assembly can renumber lines.
            mRow.Item("SortOrder") = value
        End Set
    End Property

    Public Property ExpenseCenterID() As Object
        Get
            Return mRow.Item("ExpenseCenterID")
        End Get
        Set(ByVal value As Object)
            mRow.Item("ExpenseCenterID") = CommonRes.GetForParam2(value)
        End Set
    End Property

    Public Property AccountKey() As String
        Get
            Return mRow.Item("AccountKey").ToString()
        End Get
        Set(ByVal value As String)
            mRow.Item("AccountKey") = value
        End Set
    End Property

    'ehtiqat
    Public Property FinishAccKey() As String
        Get
            Return mRow.Item("FinishAccKey").ToString()
        End Get
        Set(ByVal value As String)
            mRow.Item("FinishAccKey") = value
        End Set
    End Property

    Public Property FinishGLJournalHeaderID() As Integer
        Get
            Return CommonRes.GetInt(mRow.Item("FinishGLJournalHeaderID"))
        End Get
        Set(ByVal value As Integer)
            mRow.Item("FinishGLJournalHeaderID") = value
        End Set
    End Property

    Public Property FinishGLJournalHeaderNo() As Nullable(Of Integer)
        Get
            ' DBNull maps to an empty Nullable and back again in the setter, so a missing number
            ' stays NULL in the row rather than becoming 0.
            If IsDBNull(mRow.Item("FinishGLJournalHeaderNo")) Then
                Return Nothing
            Else
                Return CommonRes.GetInt(mRow.Item("FinishGLJournalHeaderNo"))
            End If

        End Get
        Set(ByVal value As Nullable(Of Integer))
            ' CObj gives both If branches the type Object, which lets DBNull.Value be returned by
            ' the other branch.
            mRow.Item("FinishGLJournalHeaderNo") = If(value.HasValue, CObj(value.Value), DBNull.Value)
        End Set
    End Property

    Public Property AccountDescription() As String
        Get
            Return mRow.Item("AccountDescription").ToString()
        End Get
        Friend Set(ByVal value As String)
            mRow.Item("AccountDescription") = value
        End Set
    End Property

    Public Property Curr_Unit() As String
        Get
            Return mRow.Item("Curr_Unit").ToString()
        End Get
        Friend Set(ByVal value As String)
            mRow.Item("Curr_Unit") = value

            ' Switching to the main currency forces Rate to 1 and fills whichever of amount or
            ' quantity is zero from the other: amount 50 with quantity 0 sets quantity to 50. When
            ' both are nonzero, they are left as they are, even if they differ.
            If value = AccountHelper.MainCurrency Then
                mRow.Item("Rate") = 1
                If CommonRes.GetDbl(mRow.Item(AmountName)) > 0 And CommonRes.GetDbl(mRow.Item(QtyName)) = 0 Then
                    mRow.Item(QtyName) = mRow.Item(AmountName)
                ElseIf CommonRes.GetDbl(mRow.Item(QtyName)) > 0 And CommonRes.GetDbl(mRow.Item(AmountName)) = 0 Then
                    mRow.Item(AmountName) = mRow.Item(QtyName)
                End If
            End If
        End Set
    End Property

    Public Property Currency() As String
        Get
            Return mRow.Item("Currency").ToString()
        End Get
        Friend Set(ByVal value As String)
            mRow.Item("Currency") = CommonRes.GetForParam2(value)
        End Set
    End Property

    Public Property Notes() As String
        Get
            Return mRow.Item("Notes").ToString()
        End Get
        Set(ByVal value As String)
            mRow.Item("Notes") = CommonRes.GetForParam2(value)
        End Set
    End Property

    Public Property EntityID() As String
        Get
            Return mRow.Item("EntityID").ToString()
        End Get
        Set(ByVal value As String)
            mRow.Item("EntityID") = CommonRes.GetForParam2(value)
        End Set
    End Property

    Private mType As String
    Public Property Type() As String
        Get
            ' Derives the side lazily: a NULL DebitAmount means credit, anything else debit. The
            ' result is cached, so later edits to the row's amounts do not change it. An unset
            ' mType (Nothing) compares equal to String.Empty in VB, so the first read always
            ' derives it.
            If mType = String.Empty Then
                mType = IIf(mRow.IsNull("DebitAmount"), RKbaseCommon.AccountHelper.CreditStr, RKbaseCommon.AccountHelper.DebitStr)
            End If
            Return mType
        End Get
        Set(ByVal value As String)
            ' Any string is accepted. A value other than DebitStr or CreditStr makes AmountName
            ' and QtyName return an empty column name.
            mType = value
        End Set
    End Property

    Public Property Qty() As Double
        Get
            Return RKbaseCommon.CommonRes.GetDbl(mRow.Item(QtyName))
        End Get
        Set(ByVal value As Double)
            'ehtiqat
            If Me.Curr_Unit = RKbaseCommon.AccountHelper.MainCurrency Then
                ' In the main currency the quantity is not written here; it follows Amount
                ' instead.
                Exit Property
            End If
            ' The quantity is stored unrounded when no Currency is set, and rounded to 2 decimals
            ' otherwise.
            If Me.Currency = String.Empty Then
                mRow.Item(QtyName) = value
            Else
                mRow.Item(QtyName) = Math.Round(value, 2)
            End If
            ' The amount is computed from the unrounded input. For example, rate 2 and quantity
            ' 10.333 give amount 20.67, even though a line with a Currency stores quantity 10.33.
            If Me.Rate > 0.0 Then
                mRow.Item(AmountName) = Math.Round(Me.Rate * RKbaseCommon.CommonRes.GetDbl(value), 2)
            End If
        End Set
    End Property

    Public Property Amount() As Double
        Get
            Return RKbaseCommon.CommonRes.GetDbl(mRow.Item(AmountName))
        End Get
        Set(ByVal value As Double)
            mRow.Item(AmountName) = Math.Round(value, 2)
            'vuv promeni ot 07.11.2013
            If (Not (Me.Qty = 0) And Me.Curr_Unit <> RKbaseCommon.AccountHelper.MainCurrency) Then
                mRow.Item("Rate") = RKbaseCommon.CommonRes.GetDbl(value) / Me.Qty
            End If
            If Me.Curr_Unit = RKbaseCommon.AccountHelper.MainCurrency Then
                ' Main-currency lines keep the quantity equal to the rounded amount.
                mRow.Item(QtyName) = mRow.Item(AmountName)
            End If
            'krai promeni vuv
        End Set
    End Property

    'prop. Rate
    Public Property Rate() As Double
        Get
            Return RKbaseCommon.CommonRes.GetDbl(mRow.Item("Rate"))
        End Get
        Set(ByVal value As Double)
            ' Main-currency lines ignore the given rate and keep 1, leaving the amount untouched.
            If Me.Curr_Unit = RKbaseCommon.AccountHelper.MainCurrency Then
                mRow.Item("Rate") = 1
                Exit Property
            End If
            mRow.Item("Rate") = value

            ' The amount follows quantity times rate, rounded to 2 decimals: quantity 3 at rate
            ' 0.333 gives 1.0.
            mRow.Item(AmountName) = Math.Round(Me.Qty * RKbaseCommon.CommonRes.GetDbl(value), 2)

        End Set
    End Property

    'ehtiqat
    Public Property Attributes() As RKbaseCommon.JournalDetailAttributeCollection
        Get
            Return mAttributes
        End Get
        Set(ByVal value As RKbaseCommon.JournalDetailAttributeCollection)
            mAttributes = value
        End Set
    End Property

    Public Function AddAttribute(ByVal AttrID As String, ByVal Value As String) As RKbaseCommon.JournalDetailAttribute
        ' Only AttrID and Value are filled, and the other attribute fields keep their defaults.
        ' Attributes must already hold a collection, as provided by LoadAttributes or the setter.
        Dim o As New RKbaseCommon.JournalDetailAttribute
        o.AttrID = AttrID
        o.Value = Value
        Me.Attributes.Add(o)
        Return o
    End Function

    Public Function AddAttribute(ByVal a0 As RKbaseCommon.JournalDetailAttribute) As RKbaseCommon.JournalDetailAttribute
        ' Copies each field into a new object, so the collection never holds the caller's
        ' instance.
        Dim o As New RKbaseCommon.JournalDetailAttribute
        o.AttrID = a0.AttrID
        o.Value = a0.Value
        o.IsSystem = a0.IsSystem
        o.ValueDescription = a0.ValueDescription
        o.ValueDescriptionEng = a0.ValueDescriptionEng
        o.Weight = a0.Weight
        Me.Attributes.Add(o)
        Return o
    End Function

    Private Function AmountName() As String
        ' Returns an empty string when Type is neither side, and every column access through it
        ' then uses that empty name.
        If Me.Type = RKbaseCommon.AccountHelper.DebitStr Then
            Return "DebitAmount"
        ElseIf Me.Type = RKbaseCommon.AccountHelper.CreditStr Then
            Return "CreditAmount"
        Else
            Return String.Empty
        End If
    End Function

    Private Function QtyName() As String
        If Me.Type = RKbaseCommon.AccountHelper.DebitStr Then
            Return "DebitQty"
        ElseIf Me.Type = RKbaseCommon.AccountHelper.CreditStr Then
            Return "CreditQty"
        Else
            Return String.Empty
        End If
    End Function

    'Friend vuv promena 29.01.2013
    Friend Sub New(ByVal row As DataRow)
        Me.mRow = row
        ' Must follow the row assignment, because LoadAttributes reads ID from mRow.
        Me.LoadAttributes()
    End Sub
    Private Sub LoadAttributes()
        ' Attributes are fetched by this line's ID and then turned into the typed collection that
        ' AddAttribute appends to.
        Me.dtAttributes = RKbaseCommon.DimensionHelper.GetOrderDetailAttributes(ID)
        Me.mAttributes = RKbaseCommon.JournalDetailAttributeCollection.FromDataTable(dtAttributes)
    End Sub

End Class
