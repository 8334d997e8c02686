' Shows a DataGridView column whose cells hold an integer formula ID and display that formula's
' description as a link. FormulaLookupColumn keeps the column editable and answers
' IRKbaseEditableColumn with fixed values, and FormulaLookupCell does the work. When a cell is
' formatted, it gets the description through CommonDAL.GetFormula and stores it in the shared
' FormulaLookup.FormulaCache, keyed by the raw value, so other cells with the same ID can reuse
' it. Editing uses a FormulaLookup control that is seeded with the cell value and switched to grid
' mode. Clicking the link opens frmExpTest for the ID; with Ctrl held, or with Ctrl+C, the ID is
' copied to the clipboard instead.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports RKbaseControlLib

''' <summary>
''' Event data pairing a selected value with its formula text; both are fixed when the object is
''' built and only readable afterwards.
''' </summary>
Public Class FormulaLookupEventArgs
    Inherits EventArgs

    Private mSelectedValue As Object
    Private mFormulaText As String

    ''' <summary>
    ''' The selected value
    ''' </summary>
    Public ReadOnly Property SelectedValue() As Object
        Get
            Return Me.mSelectedValue
        End Get
    End Property

    Public ReadOnly Property FormulaText() As String
        Get
            Return Me.mFormulaText
        End Get
    End Property

    Public Sub New(ByVal SelectedValue As Object, SelectedText As Object)
        Me.mSelectedValue = SelectedValue
        Me.mFormulaText = SelectedText
    End Sub

End Class
''' <summary>
''' Takes care of the Column level properties
''' </summary>
''' <remarks></remarks>
Public Class FormulaLookupColumn
    Inherits DataGridViewColumn
    Implements IRKbaseEditableColumn


    ''' <summary>
    ''' Initializes a new instance of a FormulaLookupColumn
    ''' </summary>
    Public Sub New()
        ' The FormulaLookupCell passed here becomes the template that every new cell in the column
        ' is cloned from.
        MyBase.New(New FormulaLookupCell())
        MyBase.ReadOnly = False
    End Sub

    ''' <summary>
    ''' Gets or sets the cell template used to create new cells.
    ''' </summary>
    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            ' Nothing is let through, but any other cell type is rejected, so the cell code in
            ' this file can rely on every cell being a FormulaLookupCell.
            If value IsNot Nothing AndAlso _
                Not GetType(FormulaLookupCell).IsAssignableFrom(value.GetType()) Then
                Throw New InvalidCastException("Must be a FormulaLookupCell")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating whether the user can edit the cells in the column.
    ''' </summary>
    Public Overrides Property [ReadOnly]() As Boolean
        Get
            ' Both accessors pin the column to editable, and assigning True is ignored; per-cell
            ' read-only state still goes through FormulaLookupCell.ReadOnly.
            Return False
        End Get
        Set(ByVal value As Boolean)
            MyBase.ReadOnly = False
        End Set
    End Property

    Public Property ToColor As String Implements IRKbaseEditableColumn.ToColor
        Get

        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' The validation members return fixed answers: entry is never mandatory, the validation
    ''' strings are empty and IsValid is always True, so this column never blocks validation.
    ''' </summary>
    Public Property MandatoryEntry() As Boolean Implements IRKbaseEditableColumn.MandatoryEntry
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Public Property ValidationMsg() As String Implements IRKbaseEditableColumn.ValidationMsg
        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Property CommonValidationStr() As String Implements IRKbaseEditableColumn.CommonValidationStr
        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property


    Public ReadOnly Property ParentGrid() As RKbaseGrid Implements IRKbaseEditableColumn.ParentGrid
        Get
            Return DataGridView
        End Get
    End Property


    Public Property ColorValidationStr() As String Implements IRKbaseEditableColumn.ColorValidationStr
        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Property JumpValidationStr() As String Implements IRKbaseEditableColumn.JumpValidationStr
        Get

        End Get
        Set(value As String)

        End Set
    End Property

    Public Property JumpToElem() As String Implements IRKbaseEditableColumn.JumpToElem
        Get

        End Get
        Set(value As String)

        End Set
    End Property

    Public Property StatusMessage() As String Implements IRKbaseEditableColumn.StatusMessage
        Get

        End Get
        Set(value As String)

        End Set
    End Property

    Public Function IsValid() As Boolean Implements IRKbaseEditableColumn.IsValid
        Return True
    End Function

    Public Property Enabled() As Boolean Implements IRKbaseEditableColumn.Enabled
        Get
            ' Because ReadOnly always reads False, Enabled always reads True, and setting Enabled
            ' to False changes nothing.
            Return Not [ReadOnly]
        End Get
        Set(value As Boolean)
            [ReadOnly] = Not value
        End Set
    End Property

End Class

''' <summary>
''' Takes care of cell level properties and events
''' </summary>
''' <remarks></remarks>
Public Class FormulaLookupCell
    Inherits DataGridViewLinkCell

    ''' <summary>
    ''' Per-cell flag that forces one database query on this cell's first formatting call, even when
    ''' the shared cache already holds the value, so each cell refreshes the cached description
    ''' once.
    ''' </summary>
    Private isFirstTime As Boolean = True
    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, _
        ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As _
        DataGridViewCellStyle)

        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, _
            dataGridViewCellStyle)

        ' EditingControl is the control the grid created from EditType, which is why the cast to
        ' FormulaLookup holds.
        Dim ctl As FormulaLookup = CType(DataGridView.EditingControl, FormulaLookup)

        ' Any exception from assigning the value is swallowed, so the editor still opens and is
        ' switched to grid mode.
        Try
            ctl.SelectedValue = Me.Value
        Catch ex As Exception

        End Try
        ctl.SetGridMode()
    End Sub

    Public Overrides ReadOnly Property EditType() As Type
        Get
            Return GetType(FormulaLookup)
        End Get
    End Property

    ''' <summary>
    ''' Returns the data type of the lookup info
    ''' </summary>
    Public Overrides ReadOnly Property ValueType() As [Type]
        Get
            ' The stored value is the integer formula ID, while FormattedValueType below makes the
            ' displayed value a string.
            Return GetType(Integer)
        End Get

    End Property

    ''' <summary>
    ''' Display the type of the lookup info as string (text)
    ''' </summary>
    Public Overrides ReadOnly Property FormattedValueType() As [Type]
        Get
            Return GetType([String])
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating whether the cell is read-only.
    ''' </summary>
    Public Overrides Property [ReadOnly]() As Boolean
        Get
            Return MyBase.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            MyBase.ReadOnly = value
        End Set
    End Property
    Protected Overrides Function GetFormattedValue(ByVal value As Object,
        ByVal rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle,
        ByVal valueTypeConverter As TypeConverter,
        ByVal formattedValueTypeConverter As TypeConverter,
        ByVal context As DataGridViewDataErrorContexts) As Object

        Dim str As Object = MyBase.GetFormattedValue(value, rowIndex,
            cellStyle, valueTypeConverter, formattedValueTypeConverter, context)

        ' An empty formatted result returns a blank display without touching the database or the
        ' cache.
        If String.IsNullOrEmpty(str) Then
            Return ""
        End If

        ' Example: value 42 is not cached, so GetFormula(42) runs and the first row's Description
        ' is stored under key 42. Later cells holding 42 skip the query after their own first
        ' call. When no row comes back, a blank is returned and nothing is cached, so the query
        ' repeats on the next format.
        If Not FormulaLookup.FormulaCache.ContainsKey(value) OrElse isFirstTime Then
            isFirstTime = False
            Dim dt As DataTable = CommonDAL.GetFormula(CInt(str), False)
            If dt.Rows.Count = 0 Then
                Return ""
            End If
            FormulaLookup.FormulaCache(value) = dt.Rows(0).Item("Description").ToString
        End If

        Return FormulaLookup.FormulaCache(value)

    End Function

    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            ' New rows start as DBNull, so they show a blank link and open nothing when clicked.
            Return DBNull.Value
        End Get
    End Property


    Protected Overrides Sub OnContentClick(e As DataGridViewCellEventArgs)
        ' DBNull maps to 0, and only positive IDs act. Example: value 17 with Ctrl held copies
        ' "17"; otherwise frmExpTest opens modally for formula 17, inheriting the cell's read-only
        ' state.
        Dim id As Integer = If(IsDBNull(Value), 0, CInt(Value))
        If id > 0 Then
            If My.Computer.Keyboard.CtrlKeyDown Then
                My.Computer.Clipboard.SetText(CStr(Value))
            Else
                Dim f As New frmExpTest()
                f.FormulaID = id
                f.ReadOnly = [ReadOnly]
                f.ShowDialog()
            End If
        End If
        ' The base handler runs in every case, after any dialog has closed.
        MyBase.OnContentClick(e)

    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs, rowIndex As Integer)
        ' Keys.Control must be the only modifier, so Ctrl+Shift+C falls through to the base. The
        ' key is marked handled even when the cell is empty.
        If e.KeyCode = Keys.C AndAlso e.Modifiers = Keys.Control Then
            If Not IsDBNull(Value) AndAlso Value IsNot Nothing Then My.Computer.Clipboard.SetText(CStr(Value))
            e.Handled = True
        Else
            MyBase.OnKeyDown(e, rowIndex)
        End If
    End Sub


End Class
