' A user control that shows one formula, picked by its numeric id, and lets the user choose, view,
' edit, copy, paste or remove it through a drop-down menu, either on a form or as a DataGridView
' editing control. Every change goes through the SelectedValue setter: it parses the id, loads the
' formula row through CommonDAL, fills the description box and the name and text fields, marks a
' hosting grid cell dirty and raises SelectedValueChanged. A shared description cache and a shared
' list of live instances let UpdateCache refresh every control showing the same id after one of
' them loads or edits it. Option Compare Text makes the string comparisons in this class
' case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Forms
Imports RKbaseCommon
Imports RKbaseCommon.CommonRes

<DefaultProperty("SelectedValue"), DefaultEvent("SelectedValueChanged"),
	DefaultMember("SelectedValue")> _
	Public Class FormulaLookup
    Implements IDataGridViewEditingControl
    Implements RKbaseControlLib.IRKbaseEditableControl

    ''' <summary>
    ''' Shared by all instances and keyed by the Integer formula id, with the description as the
    ''' value. UpdateCache adds or overwrites entries here.
    ''' </summary>
    Public Shared FormulaCache As New Hashtable

	''' <summary>
	''' Every instance registers itself here so UpdateCache can refresh all lookups showing the same
	''' formula. An instance is listed once it has a parent, and leaves the list when its form raises
	''' FormClosed or when it is disposed.
	''' </summary>
	Private Shared Instances As New List(Of FormulaLookup)

	Sub New ()
		' This call is required by the designer.
		InitializeComponent()
	End Sub

	Protected Overrides Sub OnParentChanged(e As EventArgs)
		MyBase.OnParentChanged(e)
		' A control can be re-parented several times, so the Contains check keeps each instance in
		' the list only once.
		If Me.Parent IsNot Nothing AndAlso Not Instances.Contains(Me) Then
			Instances.Add(Me)
		End If
	End Sub

	Private Sub FormulaLookup_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
		Instances.Remove(Me)
	End Sub

	Private Sub FormulaLookup_Load(sender As Object, e As EventArgs) Handles Me.Load
		Dim form As Form = Me.FindForm()

		If form IsNot Nothing Then
			' The FormClosed hook is attached only if the control already sits on a form at Load.
			' Otherwise the instance leaves Instances when it is disposed.
			AddHandler form.FormClosed, AddressOf Unloaded
		End If
	End Sub

    <Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property FormulaDescription As String
        Get
            ' The description box is the only visible text, so the description doubles as the
            ' display value. The setter also copies it into the tooltip so long descriptions can
            ' still be read.
            Return Me.txtFormula.Text
        End Get
        Private Set(value As String)
            Me.txtFormula.Text = value
            ToolTip1.SetToolTip(txtFormula, value)
        End Set
    End Property

    Private mFormulaName As String
    Private mFormulaText As String

    <Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
	Public Property FormulaName As String
        Get
            Return mFormulaName
        End Get
        Private Set(value As String)
            mFormulaName = value
        End Set
    End Property

    <Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
	Public Property FormulaText As String
        Get
            Return mFormulaText
        End Get
        Private Set(value As String)
            mFormulaText = value
        End Set
    End Property

    <Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Overridable Property SelectedValue As Object
        Get
            Return mSelectedValue
        End Get
		Set
			' A value whose string form matches the current one is ignored, so there is no lookup
			' and no event. For example, setting Integer 5 when "5" is stored returns at once. The
			' initial DBNull also renders as an empty string, so assigning DBNull again is a
			' no-op.
			If Not mSelectedValue Is Nothing AndAlso mSelectedValue.ToString() = value.ToString() Then
				Return
			End If

            Try
                Dim table As DataTable
                Dim id As Integer

                id = 0

                ' A boxed Integer or a numeric string from the grid is looked up. Any other type
                ' goes to the else branch but is still stored as the value.
                If TypeOf value Is Integer Then
                    id = CommonRes.GetInt(value)
                ElseIf TypeOf value Is String Then
                    Integer.TryParse(CStr(value), id)
                End If

                ' Zero, a negative number or an unparsable string such as "abc" (id stays 0)
                ' clears all three fields and still stores the value. Only a positive id reads row
                ' 0 of the table returned for that id.
                If id > 0 Then
                    table = CommonDAL.GetFormula(id, False)
                    FormulaText = CStr(table.Rows(0)("Text"))
					FormulaDescription = CStr(table.Rows(0)("Description"))
					FormulaName = CStr(table.Rows(0)("Name"))
					' Refreshing the cache here pushes a newly loaded description to the other
					' instances that show the same id.
					UpdateCache(id, CStr(table.Rows(0)("Description")))
				Else
					FormulaText = String.Empty
					FormulaDescription = String.Empty
                    FormulaName = String.Empty
                End If

                ' The grid is told the cell is dirty before the value is stored, so it will read
                ' the new value through EditingControlFormattedValue when it commits.
                If Not EditingControlDataGridView Is Nothing Then
                    valueIsChanged = True
                    EditingControlDataGridView.NotifyCurrentCellDirty(True)
                End If

                ' If the lookup above throws, the catch shows the error and this assignment and
                ' the event are skipped, so the old value stays.
                mSelectedValue = value

                RaiseEvent SelectedValueChanged(Me, New FormulaLookupEventArgs(Me.SelectedValue, Me.FormulaText))
            Catch ex As Exception
                RKbaseCommon.ErrHandler.ShowErr(ex, "")
            End Try
        End Set
    End Property

    Dim mSelectedValue As Object = DBNull.Value
    Public Event SelectedValueChanged As EventHandler

    ''' <summary>
    ''' Making the control look like a cell, possibly using in grid (without title).
    ''' </summary>
    Public Sub SetGridMode()
        ' The resource manager created here is not read by the rest of this method.
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormulaLookup))

        ' Fixed cell-like size: a 20 px high strip with a borderless 180 px text box and a flat,
        ' borderless menu button.
        Me.Height = 20
        Me.Width = 200
        Me.Margin = New Padding(0)

        Me.btnFormulaMenu.Margin = New Padding(Left:=3, Top:=0, Right:=5, Bottom:=6)
        Me.btnFormulaMenu.FlatStyle = FlatStyle.Flat
        Me.btnFormulaMenu.FlatAppearance.BorderSize = 0
        Me.btnFormulaMenu.FlatAppearance.MouseOverBackColor = Color.Transparent
        Me.btnFormulaMenu.FlatAppearance.BorderColor = Color.White
        Me.btnFormulaMenu.FlatAppearance.MouseDownBackColor = Color.Transparent

        Me.txtFormula.Margin = New Padding(Left:=4, Top:=3, Right:=0, Bottom:=0)
        Me.txtFormula.BorderStyle = BorderStyle.None
        Me.txtFormula.Width = 180

    End Sub

    Protected Overrides Sub OnEnabledChanged(e As EventArgs)
        MyBase.OnEnabledChanged(e)
        ' The menu button is the only way to open the menu, so disabling the control must disable
        ' it too.
        Me.btnFormulaMenu.Enabled = Me.Enabled
    End Sub

    Private Sub RemoveFormula()
        If Me.SelectedValue IsNot DBNull.Value AndAlso Me.SelectedValue IsNot Nothing Then
            ' Assigning DBNull goes through the setter's non-Integer, non-String branch, which
            ' clears the description, name and text and raises SelectedValueChanged.
            Me.SelectedValue = DBNull.Value
        End If
    End Sub

    Private Sub ViewFormula()
        Dim id As Integer

        ' ViewFormula has no handler of its own; its caller, mnuViewFormula_Click, catches errors.
        id = GetInt(Me.SelectedValue)

        If id > 0 Then
            Dim dlg As New frmExpTest()

            dlg.FormulaID = id
            ' The dialog opens read-only, so nothing is written back and no cache update is
            ' needed.
            dlg.[ReadOnly] = True
            dlg.ShowDialog()
        End If
    End Sub

    Private Sub EditFormula()
        Try
            Dim id As Integer

            id = GetInt(Me.SelectedValue)

            If id > 0 Then
                Dim dlg As New frmExpTest()
                dlg.FormulaID = id

                ' The dialog may return a different FormulaID than it was given, so the id is read
                ' back after OK.
                If dlg.ShowDialog() = DialogResult.OK Then
					id = dlg.FormulaID
					' The fields are set directly before SelectedValue because, if the id is
					' unchanged, the setter returns early and would not reload them. UpdateCache
					' then refreshes the other instances with the edited description.
					Me.FormulaDescription = dlg.ExpressionDescr
					Me.FormulaText = dlg.ExpressionText
					Me.SelectedValue = id
					UpdateCache(id, dlg.ExpressionDescr)
				End If
            Else
                ' With no formula yet, Edit falls back to choosing one.
                ChooseFormula()
            End If
        Catch ex As Exception
            RKbaseCommon.ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Private Sub ChooseFormula()
        Try
            Dim dlg As New frmFormulaDefBrowser()
            Dim id As Integer

            dlg.SelectMode = True

            If dlg.ShowDialog() = DialogResult.OK Then
                ' If the dialog is cancelled, id keeps its default of 0 and the current value is
                ' left as it was.
                id = dlg.SelectedID
            End If

            If id > 0 Then
				Me.SelectedValue = id
            End If
        Catch ex As Exception
            RKbaseCommon.ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Private Sub CopyFormula()
        Try
            If Me.SelectedValue IsNot DBNull.Value AndAlso Me.SelectedValue IsNot Nothing Then
                ' The clipboard receives the id as text, such as "42", which is what PasteFormula
                ' parses back.
                My.Computer.Clipboard.SetText(CStr(Me.SelectedValue))
            End If
        Catch ex As Exception
            RKbaseCommon.ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Private Sub PasteFormula()
        Try
            Dim value As String = My.Computer.Clipboard.GetText()
            Dim id As Integer

            ' Non-numeric clipboard text is ignored silently. The menu enables Paste for any
            ' non-empty text, so this check is what filters it.
            If Not Integer.TryParse(value, id) Then
                Exit Sub
            End If

            ' Zero and negative numbers are also ignored, so pasting cannot clear the value.
            If id > 0 Then
                Me.SelectedValue = id
            End If
        Catch ex As Exception
            RKbaseCommon.ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

	Private Sub UpdateFormula()
		Dim tbl As DataTable

		' Re-reads the formula for the current value and sets the fields without going through the
		' SelectedValue setter. This raises no event and does not mark the grid dirty. The current
		' value must convert to a positive id that has a row.
		tbl = CommonDAL.GetFormula(CInt(SelectedValue), False)

		FormulaText = CStr(tbl.Rows(0)("Text"))
		FormulaDescription = CStr(tbl.Rows(0)("Description"))
		FormulaName = CStr(tbl.Rows(0)("Name"))
	End Sub

	Private Sub UpdateCache(id As Integer, description As String)
		' Adds a new id or overwrites an existing one, so the cache always holds the latest
		' description seen for each id.
		If Not FormulaCache.ContainsKey(id) Then
			FormulaCache.Add(id, description)
		Else
			FormulaCache(id) = description
		End If

        For Each formulaEdit As FormulaLookup In Instances
            ' The check compares the stored value with the id as text through late binding, so a
            ' boxed Integer 7 and the string "7" both match. The calling instance is in the list
            ' too and reloads itself.
            If Not formulaEdit Is Nothing AndAlso formulaEdit.SelectedValue IsNot DBNull.Value AndAlso formulaEdit.SelectedValue = id.ToString() Then
                formulaEdit.UpdateFormula()
            End If
		Next
	End Sub

	''' <summary>
	''' Neither button handler has a Handles clause; both only forward to the same logic as the menu
	''' items.
	''' </summary>
	Private Sub btnChooseFormula_Click(sender As Object, e As EventArgs)
		ChooseFormula()
	End Sub

	Private Sub btnEditFormula_Click(sender As Object, e As EventArgs)
		EditFormula()
	End Sub

	Private Sub btnFormulaMenu_Click(sender As Object, e As EventArgs) Handles btnFormulaMenu.Click
        Dim enabled As Boolean

        ' An item that needs a formula is enabled only when the value converts to a positive id.
        enabled = CommonRes.GetInt(Me.SelectedValue) > 0

        ' In read-only mode only the non-modifying View and Copy items can be enabled.
        If Me.mReadOnly Then
            Me.mnuViewFormula.Enabled = enabled
            Me.mnuCopyFormula.Enabled = enabled
            Me.mnuPasteFormula.Enabled = False

            Me.mnuChoseFormula.Enabled = False
            Me.mnuEditFormula.Enabled = False
            Me.mnuRemoveFormula.Enabled = False
        Else
            Me.mnuViewFormula.Enabled = enabled
            Me.mnuCopyFormula.Enabled = enabled
            ' Paste is enabled for any clipboard text. PasteFormula then rejects text that is not
            ' a positive integer.
            Me.mnuPasteFormula.Enabled = My.Computer.Clipboard.GetText() <> ""

            Me.mnuChoseFormula.Enabled = True
            Me.mnuEditFormula.Enabled = enabled
            Me.mnuRemoveFormula.Enabled = enabled
        End If

        ' Opens the context menu just below the button.
        Me.cmFormula.Show(Me.btnFormulaMenu, 0, Me.btnFormulaMenu.Height)
	End Sub

	Public Sub Clear()
		' Clearing uses the same path as the menu's Remove item, so listeners receive
		' SelectedValueChanged with DBNull.
		RemoveFormula()
    End Sub

    Public Sub Unloaded(sender As Object, e As System.Windows.Forms.FormClosedEventArgs)
        ' This is attached to the host form's FormClosed event in Load, so it drops the instance
        ' from the shared list and stops UpdateCache from reaching closed forms.
        Instances.Remove(Me)
    End Sub

#Region "IDataGridViewEditingControl Members"
    Dim dataGridViewControl As DataGridView
    Dim valueIsChanged As Boolean = False

    Public Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            ' DBNull renders as an empty string here. The grid stores whatever text this returns,
            ' that is, the id as text.
            Return SelectedValue.ToString()
        End Get
        Set(ByVal value As Object)
            ' Only string input is accepted; the setter then parses it into an id.
            If TypeOf value Is String Then
                Me.SelectedValue = value
            End If
        End Set
    End Property

    Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return SelectedValue.ToString()
    End Function

    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        Me.Font = dataGridViewCellStyle.Font
    End Sub

    Private rowIndexNum As Integer
    Public Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return rowIndexNum
        End Get
        Set(ByVal value As Integer)
            rowIndexNum = value
        End Set
    End Property

    Public Function EditingControlWantsInputKey(ByVal key As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        ' Returning False leaves every key to the grid. The control is driven only through its
        ' menu and the Ctrl+C/Ctrl+V handler.
        Return False
    End Function

    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
        ' Stretches the control across its parent, which in a grid is the editing panel sized to
        ' the cell.
        Me.Width = Me.Parent.Width
    End Sub

    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property

    Public Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return dataGridViewControl
        End Get
        Set(ByVal value As DataGridView)
            dataGridViewControl = value
        End Set
    End Property

    ''' <summary>
    ''' The SelectedValue setter sets this flag when hosted in a grid; the grid reads it and resets
    ''' it through this property.
    ''' </summary>
    Public Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return valueIsChanged
        End Get
        Set(ByVal value As Boolean)
            valueIsChanged = value
        End Set
    End Property

    <Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property
#End Region

#Region "IRKbaseEditableControl"
    ''' <summary>
    ''' Read-only mode only changes which menu items btnFormulaMenu_Click enables. SelectedValue can
    ''' still be set in code.
    ''' </summary>
    Private mReadOnly As Boolean = False

    Public Property [ReadOnly] As Boolean Implements RKbaseControlLib.IRKbaseEditableControl.ReadOnly
        Get
            Return mReadOnly
        End Get
        Set(value As Boolean)
            mReadOnly = value
        End Set
    End Property

    ''' <summary>
    ''' The interface members below, up to ParentHolder, return fixed defaults and discard assigned
    ''' values; only EnabledInput carries state.
    ''' </summary>
    Public Property ParentCell As System.Windows.Forms.DataGridViewCell Implements RKbaseControlLib.IRKbaseEditableControl.ParentCell
		Get
			Return Nothing
		End Get
		Set(value As System.Windows.Forms.DataGridViewCell)

		End Set
	End Property

	Public Property _Name As String Implements RKbaseControlLib.IRKbaseEditableControl._Name
		Get
			Return Nothing
		End Get
		Set(Value As String)

		End Set
	End Property

	Public Property Caption As String Implements RKbaseControlLib.IRKbaseEditableControl.Caption
		Get
			Return Nothing
		End Get
		Set(value As String)

		End Set
	End Property

	Public Property ValidationMsg As String Implements RKbaseControlLib.IRKbaseEditableControl.ValidationMsg
		Get
			Return Nothing
		End Get
		Set(Value As String)

		End Set
	End Property

	Public Property EditOnlyOnNew As Boolean Implements RKbaseControlLib.IRKbaseEditableControl.EditOnlyOnNew
		Get
			Return False
		End Get
		Set(Value As Boolean)

		End Set
	End Property

	Public Property EnterJump As Boolean Implements RKbaseControlLib.IRKbaseEditableControl.EnterJump
		Get
			Return False
		End Get
		Set(Value As Boolean)

		End Set
	End Property

	Public Property MandatoryEntry As Boolean Implements RKbaseControlLib.IRKbaseEditableControl.MandatoryEntry
		Get
			Return False
		End Get
		Set(Value As Boolean)

		End Set
	End Property

	Public Property EnabledInput As Boolean Implements RKbaseControlLib.IRKbaseEditableControl.EnabledInput
		Get
			' EnabledInput is the inverse view of ReadOnly and shares its backing field.
			Return Not Me.[ReadOnly]
		End Get
		Set(Value As Boolean)
			Me.[ReadOnly] = Not Value
		End Set
	End Property

	Public ReadOnly Property IsEmpty As Boolean Implements RKbaseControlLib.IRKbaseEditableControl.IsEmpty
		Get
			Return False
		End Get
	End Property

	Public Property CommonValidationStr As String Implements RKbaseControlLib.IRKbaseEditableControl.CommonValidationStr
		Get
			Return Nothing
		End Get
		Set(Value As String)

		End Set
	End Property

	Public Property OldValue As String Implements RKbaseControlLib.IRKbaseEditableControl.OldValue
		Get
			Return Nothing
		End Get
		Set(Value As String)

		End Set
	End Property

	Public Property StatusMessage As String Implements RKbaseControlLib.IRKbaseEditableControl.StatusMessage
		Get
			Return Nothing
		End Get
		Set(Value As String)

		End Set
	End Property

	Public Property DBTable As String Implements RKbaseControlLib.IRKbaseEditableControl.DBTable
		Get
			Return Nothing
		End Get
		Set(Value As String)

		End Set
	End Property

	Public Property DataField As String Implements RKbaseControlLib.IRKbaseEditableControl.DataField
		Get
			Return Nothing
		End Get
		Set(Value As String)

		End Set
	End Property

	Public Property ColorValidationStr As String Implements RKbaseControlLib.IRKbaseEditableControl.ColorValidationStr
		Get
			Return Nothing
		End Get
		Set(Value As String)

		End Set
	End Property

	Public Property ToColor As String Implements RKbaseControlLib.IRKbaseEditableControl.ToColor
		Get
			Return Nothing
		End Get
		Set(Value As String)

		End Set
	End Property

	Public Property JumpValidationStr As String Implements RKbaseControlLib.IRKbaseEditableControl.JumpValidationStr
		Get
			Return Nothing
		End Get
		Set(Value As String)

		End Set
	End Property

	Public Property JumpToElem As String Implements RKbaseControlLib.IRKbaseEditableControl.JumpToElem
		Get
			Return Nothing
		End Get
		Set(Value As String)

		End Set
	End Property

	Public Property TitlePlacement As Integer Implements RKbaseControlLib.IRKbaseEditableControl.TitlePlacement
		Get
			' For an Integer property, Nothing yields 0.
			Return Nothing
		End Get
		Set(Value As Integer)

		End Set
	End Property

	Public Property ParentHolder As RKbaseControlLib.RKbaseDynHolder Implements RKbaseControlLib.IRKbaseEditableControl.ParentHolder
		Get
			Return Nothing
		End Get
		Set(Value As RKbaseControlLib.RKbaseDynHolder)

		End Set
	End Property
#End Region

	Private Sub mnuChoseFormula_Click(sender As Object, e As EventArgs) Handles mnuChoseFormula.Click
		ChooseFormula()
	End Sub

	Private Sub mnuEditFormula_Click(sender As Object, e As EventArgs) Handles mnuEditFormula.Click
		EditFormula()
	End Sub

	Private Sub mnuRemoveFormula_Click(sender As Object, e As EventArgs) Handles mnuRemoveFormula.Click
		RemoveFormula()
	End Sub

	Private Sub mnuCopyFormula_Click(sender As Object, e As EventArgs) Handles mnuCopyFormula.Click
        CopyFormula()
    End Sub

    Private Sub mnuPasteFormula_Click(sender As Object, e As EventArgs) Handles mnuPasteFormula.Click
        PasteFormula()
    End Sub

    Private Sub btnFormulaMenu_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles btnFormulaMenu.PreviewKeyDown
        ' Modifiers must equal Control exactly, so Ctrl+Shift+C or Ctrl+Alt+V do nothing. Paste
        ' here skips the read-only check made by the menu.
        If e.KeyCode = Keys.C AndAlso e.Modifiers = Keys.Control Then
            CopyFormula()
        ElseIf e.KeyCode = Keys.V AndAlso e.Modifiers = Keys.Control Then
            PasteFormula()
        End If
    End Sub

	Private Sub txtFormula_Click(sender As Object, e As EventArgs) Handles txtFormula.Click
		' Clicking the text or the control moves focus to the menu button, so its PreviewKeyDown
		' receives the Ctrl+C and Ctrl+V shortcuts.
		btnFormulaMenu.Focus()
	End Sub

	Private Sub FormulaLookup_Click(sender As Object, e As EventArgs) Handles Me.Click
		btnFormulaMenu.Focus()
	End Sub

    Private Sub mnuViewFormula_Click(sender As Object, e As EventArgs) Handles mnuViewFormula.Click
        Try
            ' ViewFormula has no error handler of its own, so dialog errors are caught and shown
            ' here.
            ViewFormula()
        Catch ex As Exception
            RKbaseCommon.ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
End Class
