' Stand-in for the ERP's grid columns (RKbaseControlLib.RKbaseTextColumn, RKbaseCheckBoxColumn,
' RKbaseDropDownColumn, RKbaseDatePickerColumn, RKbaseLookupColumn): the WinForms text, check-box and
' combo-box columns, a column that edits dates in an RKbaseDatePicker, and a combo-box column filled from
' a look-up's RowMember like RKbaseLookup. A disabled column is read-only; IsValid checks a mandatory
' column has a value in every row.
Imports System.Windows.Forms
Imports System.Drawing

Namespace RKbaseControlLib

    ''' <summary>The editable-column settings and checks the columns share.</summary>
    Friend Module ColumnCheck
        Friend Function AllFilled(ByVal column As DataGridViewColumn) As Boolean
            If column.DataGridView Is Nothing Then Return True
            For Each row As DataGridViewRow In column.DataGridView.Rows
                If row.IsNewRow Then Continue For
                Dim v = row.Cells(column.Index).Value
                If v Is Nothing OrElse IsDBNull(v) OrElse v.ToString().Trim() = "" Then Return False
            Next
            Return True
        End Function
    End Module

    Public Class RKbaseTextColumn
        Inherits DataGridViewTextBoxColumn
        Implements IRKbaseEditableColumn

        Private mEnabled As Boolean = True

        Public Property MandatoryEntry As Boolean Implements IRKbaseEditableColumn.MandatoryEntry
        Public Property ValidationMsg As String Implements IRKbaseEditableColumn.ValidationMsg
        Public Property CommonValidationStr As String Implements IRKbaseEditableColumn.CommonValidationStr
        Public Property ColorValidationStr As String Implements IRKbaseEditableColumn.ColorValidationStr
        Public Property ToColor As String Implements IRKbaseEditableColumn.ToColor
        Public Property JumpValidationStr As String Implements IRKbaseEditableColumn.JumpValidationStr
        Public Property JumpToElem As String Implements IRKbaseEditableColumn.JumpToElem
        Public Property StatusMessage As String Implements IRKbaseEditableColumn.StatusMessage
        Public Property ChangeBackColor As Boolean
        Public Property ChangeForeColor As Boolean

        Public ReadOnly Property ParentGrid As RKbaseGrid Implements IRKbaseEditableColumn.ParentGrid
            Get
                Return TryCast(DataGridView, RKbaseGrid)
            End Get
        End Property

        ''' <summary>A disabled column is read-only.</summary>
        Public Property Enabled As Boolean Implements IRKbaseEditableColumn.Enabled
            Get
                Return mEnabled
            End Get
            Set(ByVal value As Boolean)
                mEnabled = value
                If Not value Then [ReadOnly] = True
            End Set
        End Property

        Public Function IsValid() As Boolean Implements IRKbaseEditableColumn.IsValid
            Return Not MandatoryEntry OrElse AllFilled(Me)
        End Function

        ''' <summary>The header text.</summary>
        Public Property Caption As String
            Get
                Return HeaderText
            End Get
            Set(ByVal value As String)
                HeaderText = value
            End Set
        End Property

        ''' <summary>The data field the column shows.</summary>
        Public Property ColumnName As String
            Get
                Return DataPropertyName
            End Get
            Set(ByVal value As String)
                DataPropertyName = value
            End Set
        End Property

        ''' <summary>Long texts wrap onto several lines.</summary>
        Public Property Multiline As Boolean
            Get
                Return DefaultCellStyle.WrapMode = DataGridViewTriState.True
            End Get
            Set(ByVal value As Boolean)
                DefaultCellStyle.WrapMode = If(value, DataGridViewTriState.True, DataGridViewTriState.NotSet)
            End Set
        End Property

        Public Overrides Function Clone() As Object
            Dim c = DirectCast(MyBase.Clone(), RKbaseTextColumn)
            c.mEnabled = mEnabled
            c.MandatoryEntry = MandatoryEntry
            c.ValidationMsg = ValidationMsg
            c.CommonValidationStr = CommonValidationStr
            c.ColorValidationStr = ColorValidationStr
            c.ToColor = ToColor
            c.JumpValidationStr = JumpValidationStr
            c.JumpToElem = JumpToElem
            c.StatusMessage = StatusMessage
            c.ChangeBackColor = ChangeBackColor
            c.ChangeForeColor = ChangeForeColor
            Return c
        End Function
    End Class

    Public Class RKbaseCheckBoxColumn
        Inherits DataGridViewCheckBoxColumn

        Private mEnabled As Boolean = True

        ''' <summary>A disabled column is read-only.</summary>
        Public Property Enabled As Boolean
            Get
                Return mEnabled
            End Get
            Set(ByVal value As Boolean)
                mEnabled = value
                If Not value Then [ReadOnly] = True
            End Set
        End Property

        Public Overrides Function Clone() As Object
            Dim c = DirectCast(MyBase.Clone(), RKbaseCheckBoxColumn)
            c.mEnabled = mEnabled
            Return c
        End Function
    End Class

    Public Class RKbaseDropDownColumn
        Inherits DataGridViewComboBoxColumn

        Private mEnabled As Boolean = True

        ''' <summary>A disabled column is read-only.</summary>
        Public Property Enabled As Boolean
            Get
                Return mEnabled
            End Get
            Set(ByVal value As Boolean)
                mEnabled = value
                If Not value Then [ReadOnly] = True
            End Set
        End Property

        Public Overrides Function Clone() As Object
            Dim c = DirectCast(MyBase.Clone(), RKbaseDropDownColumn)
            c.mEnabled = mEnabled
            Return c
        End Function
    End Class

    ''' <summary>A column of dates, edited in an RKbaseDatePicker.</summary>
    Public Class RKbaseDatePickerColumn
        Inherits DataGridViewColumn

        Public Sub New()
            MyBase.New(New RKbaseDatePickerCell())
        End Sub

        Public Overrides Property CellTemplate As DataGridViewCell
            Get
                Return MyBase.CellTemplate
            End Get
            Set(ByVal value As DataGridViewCell)
                If value IsNot Nothing AndAlso Not TypeOf value Is RKbaseDatePickerCell Then
                    Throw New InvalidCastException("RKbaseDatePickerColumn takes RKbaseDatePickerCell cells.")
                End If
                MyBase.CellTemplate = value
            End Set
        End Property
    End Class

    Public Class RKbaseDatePickerCell
        Inherits DataGridViewTextBoxCell

        Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
            MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
            Dim picker = TryCast(DataGridView.EditingControl, RKbaseDatePicker)
            If picker Is Nothing Then Return
            Dim v = Me.Value
            picker.Value = If(v Is Nothing OrElse IsDBNull(v), Date.Today, RKbaseCommon.CommonRes.GetDate(v))
        End Sub

        Public Overrides ReadOnly Property EditType As Type
            Get
                Return GetType(RKbaseDatePicker)
            End Get
        End Property

        Public Overrides ReadOnly Property ValueType As Type
            Get
                Return GetType(Date)
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultNewRowValue As Object
            Get
                Return DBNull.Value
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A combo-box column listing the rows of RowMember (DisplayedFields, Filter), the cell's value being the
    ''' BoundColumn (else the first field). The list is read when the column is in a grid and again when a
    ''' setting changes.
    ''' </summary>
    Public Class RKbaseLookupColumn
        Inherits DataGridViewComboBoxColumn

        Private mRowMember As String
        Private mDisplayedFields As String
        Private mBoundColumn As String
        Private mFilter As String

        Public Property ColumnHeaders As String
        Public Property ParentChildRelation As String
        Public Property Mode As LookupModes

        Public Property RowMember As String
            Get
                Return mRowMember
            End Get
            Set(ByVal value As String)
                mRowMember = value
                LoadList()
            End Set
        End Property

        Public Property DisplayedFields As String
            Get
                Return mDisplayedFields
            End Get
            Set(ByVal value As String)
                mDisplayedFields = value
                LoadList()
            End Set
        End Property

        Public Property BoundColumn As String
            Get
                Return mBoundColumn
            End Get
            Set(ByVal value As String)
                mBoundColumn = value
                LoadList()
            End Set
        End Property

        ''' <summary>An SQL WHERE fragment on the RowMember's rows.</summary>
        Public Property Filter As String
            Get
                Return mFilter
            End Get
            Set(ByVal value As String)
                mFilter = value
                LoadList()
            End Set
        End Property

        Protected Overrides Sub OnDataGridViewChanged()
            MyBase.OnDataGridViewChanged()
            LoadList()
        End Sub

        ''' <summary>Reads the list; the shown text is the second displayed field when there is one.</summary>
        Public Sub LoadList()
            If DataGridView Is Nothing OrElse String.IsNullOrEmpty(mRowMember) Then Return
            Dim fields = If(mDisplayedFields, "").Split(","c).Select(Function(f) f.Trim()).Where(Function(f) f <> "").ToList()
            If fields.Count > 0 AndAlso Not String.IsNullOrEmpty(mBoundColumn) AndAlso
                    Not fields.Contains(mBoundColumn, StringComparer.OrdinalIgnoreCase) Then fields.Insert(0, mBoundColumn)
            Dim sql = "SELECT " & If(fields.Count = 0, "*", String.Join(",", fields)) & " FROM " & mRowMember.TrimStart("!"c)
            If Not String.IsNullOrEmpty(mFilter) Then sql &= " WHERE " & mFilter
            Dim dt = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False)
            If dt.Columns.Count = 0 Then Return
            Dim valueColumn = If(Not String.IsNullOrEmpty(mBoundColumn) AndAlso dt.Columns.Contains(mBoundColumn), mBoundColumn, dt.Columns(0).ColumnName)
            Dim textColumn = If(fields.Where(Function(f) dt.Columns.Contains(f) AndAlso Not String.Equals(f, valueColumn, StringComparison.OrdinalIgnoreCase)).FirstOrDefault(), valueColumn)
            DataSource = Nothing
            ValueMember = valueColumn
            DisplayMember = textColumn
            DataSource = dt
        End Sub

        Public Overrides Function Clone() As Object
            Dim c = DirectCast(MyBase.Clone(), RKbaseLookupColumn)
            c.mRowMember = mRowMember
            c.mDisplayedFields = mDisplayedFields
            c.mBoundColumn = mBoundColumn
            c.mFilter = mFilter
            c.ColumnHeaders = ColumnHeaders
            c.ParentChildRelation = ParentChildRelation
            c.Mode = Mode
            Return c
        End Function
    End Class

End Namespace
