' Stand-in for the ERP's look-up (RKbaseControlLib.RKbaseLookup): a WinForms combo box filled from its
' RowMember (a table or view) through RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable, taking the
' DisplayedFields, the WHERE fragment Filter and OrderBy, or from a DataTable handed to SetList. The value
' column is BoundColumn (else the first field); the box's Text is that value, as the host's look-up shows
' it, SelectedValue works, and the drop-down lines show all the displayed fields. It also serves as a
' grid's editing control.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Drawing

Namespace RKbaseControlLib

    Public Class RKbaseLookup
        Inherits ComboBox
        Implements IRKbaseEditableControl, IDataGridViewEditingControl

        Public Enum PlacementType
            left = 0
            upper = 1
        End Enum

        ''' <summary>Raised once the control is created and its list is loaded.</summary>
        Public Event Load As EventHandler
        ''' <summary>Raised when the value (Text) changes, unless SuspendValueChanged is set.</summary>
        Public Event ValueChanged As EventHandler
        Public Event BindingTextChanged As EventHandler

        Private mFilling As Boolean
        Private mShownFields As New List(Of String)
        Private mRowMember As String
        Private mDisplayedFields As String
        Private mBoundColumn As String
        Private mFilter As String
        Private mOrderBy As String
        Private mSortDesc As Boolean
        Private mCustomParams As ArrayList
        Private mCharacterCasing As CharacterCasing = CharacterCasing.Normal
        Private mMaxListSize As Byte

        Public Sub New()
            DrawMode = DrawMode.OwnerDrawFixed
        End Sub

        ' The editable-control settings the host reads when it validates and saves a form.
        Public Property ParentCell As DataGridViewCell Implements IRKbaseEditableControl.ParentCell
        Public Property _Name As String Implements IRKbaseEditableControl._Name
        Public Property Caption As String Implements IRKbaseEditableControl.Caption
        Public Property ValidationMsg As String Implements IRKbaseEditableControl.ValidationMsg
        Public Property EditOnlyOnNew As Boolean Implements IRKbaseEditableControl.EditOnlyOnNew
        Public Property EnterJump As Boolean Implements IRKbaseEditableControl.EnterJump
        Public Property MandatoryEntry As Boolean Implements IRKbaseEditableControl.MandatoryEntry
        Public Property EnabledInput As Boolean = True Implements IRKbaseEditableControl.EnabledInput
        Public Property CommonValidationStr As String Implements IRKbaseEditableControl.CommonValidationStr
        Public Property OldValue As String Implements IRKbaseEditableControl.OldValue
        Public Property StatusMessage As String Implements IRKbaseEditableControl.StatusMessage
        Public Property DBTable As String Implements IRKbaseEditableControl.DBTable
        Public Property DataField As String Implements IRKbaseEditableControl.DataField
        Public Property ColorValidationStr As String Implements IRKbaseEditableControl.ColorValidationStr
        Public Property ToColor As String Implements IRKbaseEditableControl.ToColor
        Public Property JumpValidationStr As String Implements IRKbaseEditableControl.JumpValidationStr
        Public Property JumpToElem As String Implements IRKbaseEditableControl.JumpToElem
        Public Property TitlePlacement As Integer Implements IRKbaseEditableControl.TitlePlacement
        Public Property ParentHolder As RKbaseDynHolder Implements IRKbaseControlWithParent.ParentHolder

        ''' <summary>A read-only look-up is disabled, so its value can't be changed.</summary>
        Public Property [ReadOnly] As Boolean Implements IRKbaseEditableControl.ReadOnly
            Get
                Return Not Enabled
            End Get
            Set(ByVal value As Boolean)
                Enabled = Not value
            End Set
        End Property

        Public ReadOnly Property IsEmpty As Boolean Implements IRKbaseEditableControl.IsEmpty
            Get
                Return Text.Trim() = ""
            End Get
        End Property

        ' Settings the host's look-up dialog, hot links and validation use; here they are kept as given.
        Public Property AcceptZero As Boolean
        Public Property BigSize As Boolean
        Public Property CancelFlag As Boolean
        Public Property ChangeDataOnSelection As Boolean
        Public Property ColumnHeaders As String
        Public Property ColumnsFormat As String
        Public Property Command As String
        Public Property CommandParameter As String
        Public Property Conn As SqlConnection
        Public Property DataFormat As String
        Public Property EditView As Object
        Public Property EnabledOnlyOnFilter As Boolean
        Public Property EVInputFields As String
        Public Property EVInputKeyField As String
        Public Property EVOutputFields As String
        Public Property FilterDelegate As [Delegate]
        Public Property HotLinkType As HotLinkTypeEnum
        Public Property IgnoreKeyUp As Boolean
        Public Property IsModeSet As Boolean
        Public Property IsValid As Boolean
        Public Property KeyboardLayout As RKbaseUIHelper.KeyboardLayout
        Public Property Label As Label
        Public Property Mode As LookupModes
        Public Property NodeTypeField As String
        Public Property OleDbConn As OleDbConnection
        Public Property ParentChildRelation As String
        Public Property SkipOneValidation As Boolean
        Public Property SourceField As String
        Public Property SourceTable As String
        Public Property SuspendValueChanged As Boolean
        Public Property TableRowMember As String
        Public Property TagColumn As String
        Public Property ValidateCache As Object
        Public Property ValidValueCheck As Boolean
        Public Property Value2 As Object
        Public Property ValueCheck As Boolean

        ''' <summary>True when the list shows only its entries (no free typing).</summary>
        Public Property DropDownOnly As Boolean
            Get
                Return DropDownStyle = ComboBoxStyle.DropDownList
            End Get
            Set(ByVal value As Boolean)
                DropDownStyle = If(value, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            End Set
        End Property

        ''' <summary>Typed letters are turned to this case.</summary>
        Public Property CharacterCasing As CharacterCasing
            Get
                Return mCharacterCasing
            End Get
            Set(ByVal value As CharacterCasing)
                mCharacterCasing = value
            End Set
        End Property

        ''' <summary>Lines shown in the drop-down at once (0: the default).</summary>
        Public Property MaxListSize As Byte
            Get
                Return mMaxListSize
            End Get
            Set(ByVal value As Byte)
                mMaxListSize = value
                If value > 0 Then MaxDropDownItems = Math.Min(100, CInt(value))
            End Set
        End Property

        ' The list's source; changing one reloads the list once the control exists.
        Public Property RowMember As String
            Get
                Return mRowMember
            End Get
            Set(ByVal value As String)
                mRowMember = value
                SourceChanged()
            End Set
        End Property

        Public Property DisplayedFields As String
            Get
                Return mDisplayedFields
            End Get
            Set(ByVal value As String)
                mDisplayedFields = value
                SourceChanged()
            End Set
        End Property

        Public Property BoundColumn As String
            Get
                Return mBoundColumn
            End Get
            Set(ByVal value As String)
                mBoundColumn = value
                SourceChanged()
            End Set
        End Property

        ''' <summary>An SQL WHERE fragment on the RowMember's rows.</summary>
        Public Property Filter As String
            Get
                Return mFilter
            End Get
            Set(ByVal value As String)
                mFilter = value
                SourceChanged()
            End Set
        End Property

        Public Property OrderBy As String
            Get
                Return mOrderBy
            End Get
            Set(ByVal value As String)
                mOrderBy = value
                SourceChanged()
            End Set
        End Property

        Public Property SortDesc As Boolean
            Get
                Return mSortDesc
            End Get
            Set(ByVal value As Boolean)
                mSortDesc = value
                SourceChanged()
            End Set
        End Property

        ''' <summary>Values for @PARAM0, @PARAM1, … in the Filter.</summary>
        Public Property CustomParams As ArrayList
            Get
                Return mCustomParams
            End Get
            Set(ByVal value As ArrayList)
                mCustomParams = value
                SourceChanged()
            End Set
        End Property

        ''' <summary>The value for data binding: the Text, DBNull when empty.</summary>
        Public Property BindingText As Object
            Get
                If Text.Trim() = "" Then Return DBNull.Value
                Return Text
            End Get
            Set(ByVal value As Object)
                Text = RKbaseCommon.CommonRes.GetStr(value)
            End Set
        End Property

        ''' <summary>Binds BindingText to a column of the table's current row (format: the binding's format string).</summary>
        Public Sub SetBinding(ByVal table As DataTable, ByVal column As String, ByVal format As String)
            Dim b = DataBindings.Add("BindingText", table, column, True, DataSourceUpdateMode.OnValidation)
            If Not String.IsNullOrEmpty(format) Then b.FormatString = format
        End Sub

        Protected Sub SourceChanged()
            If IsHandleCreated AndAlso Not DesignMode Then LoadList()
        End Sub

        ''' <summary>The fields the list shows: DisplayedFields, with BoundColumn in front when missing.</summary>
        Protected Function ListFields() As List(Of String)
            Dim fields = If(mDisplayedFields, "").Split(","c).Select(Function(f) f.Trim()).Where(Function(f) f <> "").ToList()
            If fields.Count > 0 AndAlso Not String.IsNullOrEmpty(mBoundColumn) AndAlso
                    Not fields.Contains(mBoundColumn, StringComparer.OrdinalIgnoreCase) Then fields.Insert(0, mBoundColumn)
            Return fields
        End Function

        ''' <summary>The statement that reads the list, Nothing when there is no RowMember.</summary>
        Protected Overridable Function ListSql() As String
            If String.IsNullOrEmpty(mRowMember) Then Return Nothing
            Dim fields = ListFields()
            Dim sql = "SELECT " & If(fields.Count = 0, "*", String.Join(",", fields)) & " FROM " & mRowMember.TrimStart("!"c)
            If Not String.IsNullOrEmpty(mFilter) Then sql &= " WHERE " & mFilter
            Dim order = If(Not String.IsNullOrEmpty(mOrderBy), mOrderBy, If(fields.Count > 0, fields(0), Nothing))
            If order IsNot Nothing Then sql &= " ORDER BY " & order & If(mSortDesc, " DESC", "")
            Return sql
        End Function

        Protected Overridable Function ListParams() As Object()
            If mCustomParams Is Nothing Then Return New Object() {}
            Return mCustomParams.ToArray()
        End Function

        ''' <summary>Reads the list from the database (nothing to do without a source).</summary>
        Public Sub LoadList()
            Dim sql = ListSql()
            If sql Is Nothing Then Return
            SetList(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, ListParams()))
        End Sub

        ''' <summary>Shows the rows of a table; the value stays what it was.</summary>
        Public Sub SetList(ByVal table As DataTable)
            Dim keep = Text
            mFilling = True
            Try
                DataSource = Nothing
                If table Is Nothing OrElse table.Columns.Count = 0 Then Return
                Dim valueColumn = If(Not String.IsNullOrEmpty(mBoundColumn) AndAlso table.Columns.Contains(mBoundColumn),
                                     mBoundColumn, table.Columns(0).ColumnName)
                mShownFields = ListFields().Where(Function(f) table.Columns.Contains(f)).ToList()
                If mShownFields.Count = 0 Then mShownFields = table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToList()
                DisplayMember = valueColumn
                ValueMember = valueColumn
                DataSource = table
                DropDownWidth = Math.Max(Width, 120 * mShownFields.Count)
                SelectedIndex = -1
                Text = keep
            Finally
                mFilling = False
            End Try
        End Sub

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            If DesignMode Then Return
            If DataSource Is Nothing Then LoadList()
            RaiseEvent Load(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            e.DrawBackground()
            If e.Index >= 0 AndAlso e.Index < Items.Count Then
                Dim item = Items(e.Index)
                Dim line As String
                Dim row = TryCast(item, DataRowView)
                If row IsNot Nothing AndAlso mShownFields.Count > 0 Then
                    line = String.Join(" | ", mShownFields.Select(Function(f) RKbaseCommon.CommonRes.GetStr(row(f))))
                Else
                    line = GetItemText(item)
                End If
                TextRenderer.DrawText(e.Graphics, line, e.Font, e.Bounds, e.ForeColor,
                                      TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
            End If
            e.DrawFocusRectangle()
            MyBase.OnDrawItem(e)
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            If mCharacterCasing = CharacterCasing.Upper Then e.KeyChar = Char.ToUpper(e.KeyChar)
            If mCharacterCasing = CharacterCasing.Lower Then e.KeyChar = Char.ToLower(e.KeyChar)
            MyBase.OnKeyPress(e)
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            If mFilling Then Return
            RaiseEvent BindingTextChanged(Me, EventArgs.Empty)
            If EditingControlDataGridView IsNot Nothing Then
                EditingControlValueChanged = True
                EditingControlDataGridView.NotifyCurrentCellDirty(True)
            End If
            If Not SuspendValueChanged Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub

        ' The grid's editing control: the cell's value is the look-up's Text.
        Public Property EditingControlDataGridView As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Public Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Public Property EditingControlValueChanged As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged

        Public Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
            Get
                Return Text
            End Get
            Set(ByVal value As Object)
                Text = RKbaseCommon.CommonRes.GetStr(value)
            End Set
        End Property

        Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
            Get
                Return Cursor
            End Get
        End Property

        Public ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
            Get
                Return False
            End Get
        End Property

        Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
            Return Text
        End Function

        Public Sub ApplyCellStyleToEditingControl(ByVal style As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
            Font = style.Font
            ForeColor = style.ForeColor
            BackColor = style.BackColor
        End Sub

        Public Function EditingControlWantsInputKey(ByVal key As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
            Select Case key And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Enter, Keys.Escape
                    Return DroppedDown
                Case Keys.Left, Keys.Right, Keys.Home, Keys.End, Keys.Delete, Keys.Back
                    Return True
                Case Else
                    Return Not dataGridViewWantsInputKey
            End Select
        End Function

        Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
            If selectAll Then Me.SelectAll()
        End Sub

    End Class

End Namespace
