' Provides a DataGridView column whose cells hold an integer document id, show the document's
' title as a link, and are edited through a DocumentLookup control. When editing starts, each cell
' copies its value, its read-only state and the column's default title, description and folder
' onto that control. Formatting looks the document up by id through CommonDAL.GetDocument and
' stores the title in the shared DocumentLookup.DocumentCache. The IRKbaseEditableColumn members
' return constants and discard assigned values, and IsValid always returns True.
Imports System.Windows.Forms
Imports System.ComponentModel

Imports RKbaseControlLib
Imports RKbaseCommon

Public Class DocumentLookupEventArgs
    Inherits EventArgs

    Private mSelectedValue As Object
    Private mDocumentText As String

    ReadOnly Property SelectedValue() As Object
        Get
            Return mSelectedValue
        End Get
    End Property

    ReadOnly Property DocumentText() As String
        Get
            Return mDocumentText
        End Get
    End Property
    ''' <summary>
    ''' SelectedText is converted with CType, so a value that cannot convert to String throws here,
    ''' while Nothing gives a Nothing DocumentText.
    ''' </summary>
    Public Sub New(ByVal SelectedValue As Object, ByVal SelectedText As Object)
        MyBase.New()
        mSelectedValue = SelectedValue
        mDocumentText = CType(SelectedText, String)
    End Sub
End Class

Public Class DocumentLookupColumn
    Inherits DataGridViewColumn
    Implements IRKbaseEditableColumn

    Public Sub New()
        MyBase.New(New DocumentLookupCell)
        ' The column starts editable; Enabled below is simply the inverse of this flag.
        MyBase.ReadOnly = False
    End Sub

    Public Overrides Property CellTemplate() As System.Windows.Forms.DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As System.Windows.Forms.DataGridViewCell)
            ' Nothing is accepted, as is any subclass of DocumentLookupCell; any other cell type
            ' is rejected so that every cell can rely on the DocumentLookup editing behaviour.
            If value IsNot Nothing AndAlso Not GetType(DocumentLookupCell).IsAssignableFrom(value.GetType()) Then
                Throw New InvalidCastException("Must be a DocumentLookupCell")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property

    Public Overrides Property [ReadOnly]() As Boolean
        Get
            Return MyBase.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            MyBase.ReadOnly = value
        End Set
    End Property

    Private mDefaultTitle As String
    Public Property DefaultTitle() As String
        Get
            Return mDefaultTitle
        End Get
        Set(ByVal value As String)
            mDefaultTitle = value
        End Set
    End Property
    Private mDefaultdescription As String
    Public Property DefaultDescription() As String
        Get
            Return mDefaultdescription
        End Get
        Set(ByVal value As String)
            mDefaultdescription = value
        End Set
    End Property
    Private mDefaultFolder As String
    Public Property DefaultFolder() As String
        Get
            Return mDefaultFolder
        End Get
        Set(ByVal value As String)
            mDefaultFolder = value
        End Set
    End Property

    ''' <summary>
    ''' The setters here and in the members below ignore their value, so assigning them has no
    ''' effect.
    ''' </summary>
    Property MandatoryEntry As Boolean Implements IRKbaseEditableColumn.MandatoryEntry
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Property ValidationMsg As String Implements IRKbaseEditableColumn.ValidationMsg
        Get
            Return String.Empty
        End Get
        Set(value As String)
        End Set
    End Property

    Property CommonValidationStr As String Implements IRKbaseEditableColumn.CommonValidationStr
        Get
            Return String.Empty
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' The grid is returned as an RKbaseGrid, so this relies on the column being hosted in an
    ''' RKbaseGrid or not yet added to a grid.
    ''' </summary>
    ReadOnly Property ParentGrid As RKbaseGrid Implements IRKbaseEditableColumn.ParentGrid
        Get
            Return MyBase.DataGridView
        End Get
    End Property

    Property ColorValidationStr As String Implements IRKbaseEditableColumn.ColorValidationStr
        Get
            Return String.Empty
        End Get
        Set(value As String)
        End Set
    End Property

    Property ToColor As String Implements IRKbaseEditableColumn.ToColor
        Get
            Return Nothing
        End Get
        Set(value As String)
        End Set
    End Property

    Public Function IsValid() As Boolean Implements IRKbaseEditableColumn.IsValid
        Return True
    End Function

    ''' <summary>
    ''' Setting Enabled to False makes the whole column read-only, and reading it reflects any
    ''' direct change to ReadOnly.
    ''' </summary>
    Public Property Enabled As Boolean Implements IRKbaseEditableColumn.Enabled
        Get
            Return Not Me.ReadOnly
        End Get
        Set(value As Boolean)
            Me.ReadOnly = Not value
        End Set
    End Property

    Property JumpValidationStr As String Implements IRKbaseEditableColumn.JumpValidationStr
        Get
            Return Nothing
        End Get
        Set(value As String)
        End Set
    End Property

    Property JumpToElem As String Implements IRKbaseEditableColumn.JumpToElem
        Get
            Return Nothing
        End Get
        Set(value As String)
        End Set
    End Property

    Public Property StatusMessage As String Implements IRKbaseEditableColumn.StatusMessage
        Get
            Return Nothing
        End Get
        Set(value As String)
        End Set
    End Property
End Class

Public Class DocumentLookupCell
    Inherits DataGridViewLinkCell

    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        ' The base call runs first so the grid's editing control is prepared before it is cast to
        ' DocumentLookup, the type named by EditType.
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        Dim ctl As DocumentLookup = CType(Me.DataGridView.EditingControl, DocumentLookup)
        Try
            ctl.SelectedValue = Value
            ctl.ReadOnly = Me.ReadOnly
            ' The defaults are read only when the cell belongs to a column; a column of another
            ' type makes the cast throw, which the handler below reports.
            If Not OwningColumn Is Nothing Then
                ctl.DefaultTitle = CType(OwningColumn, DocumentLookupColumn).DefaultTitle
                ctl.DefaultDescription = CType(OwningColumn, DocumentLookupColumn).DefaultDescription
                ctl.DefaultFolder = CType(OwningColumn, DocumentLookupColumn).DefaultFolder
            End If
        Catch ex As Exception
            ' Errors are shown rather than rethrown, so SetGridMode still runs and editing
            ' continues with whatever was copied.
            Call ErrHandler.ShowErr(ex, "")
        End Try
        ctl.SetGridMode()
    End Sub

    Public Overrides ReadOnly Property EditType() As System.Type
        Get
            Return GetType(DocumentLookup)
        End Get
    End Property

    ''' <summary>
    ''' Stored values are integer document ids, while the displayed value is the title string.
    ''' </summary>
    Public Overrides ReadOnly Property ValueType() As System.Type
        Get
            Return GetType(Integer)
        End Get
    End Property

    Public Overrides ReadOnly Property FormattedValueType() As Type
        Get
            Return GetType(String)
        End Get
    End Property

    Dim isFirstTime As Boolean = True


    Public Overrides Property [ReadOnly]() As Boolean
        Get
            Return MyBase.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            MyBase.ReadOnly = value
        End Set
    End Property

    Protected Overrides Function GetFormattedValue(value As Object, rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, valueTypeConverter As TypeConverter, formattedValueTypeConverter As TypeConverter, context As DataGridViewDataErrorContexts) As Object
        Dim documentId As Object
        ' The base conversion turns the stored id into text; DBNull or an empty value gives an
        ' empty string, which is displayed as an empty link.
        documentId = MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
        If String.IsNullOrEmpty(CStr(documentId)) Then Return ""
        isFirstTime = False

        ' The database is queried on every formatting call. For example, a value of 42 queries
        ' document 42, and a returned title of "Report" is cached under key 42 and displayed.
        Dim dt As DataTable = CommonDAL.GetDocument(CInt(documentId))
        ' An id with no matching row shows an empty link and leaves the cache unchanged.
        If dt.Rows.Count = 0 Then Return ""
        DocumentLookup.DocumentCache(value) = dt.Rows(0)("Title").ToString()
        Return DocumentLookup.DocumentCache(value)
    End Function

    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            ' New rows start as DBNull, so they show no title and a click on them does nothing.
            Return DBNull.Value
        End Get
    End Property

    Protected Overrides Sub OnContentClick(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Try
            Dim documentId As Integer
            ' DBNull maps to 0, and any id that is not positive is ignored.
            documentId = If(IsDBNull(Me.Value), 0, CType(Me.Value, Integer))
            If documentId > 0 Then
                ' Holding Ctrl while clicking copies the id text to the clipboard instead of
                ' opening the document.
                If My.Computer.Keyboard.CtrlKeyDown Then
                    My.Computer.Clipboard.SetText(CStr(Me.Value))
                Else
                    FileTransferHelper.ShowDocument(documentId, CInt(CommonRes.CurrentUser.EmployeeID))
                End If
            End If
        Catch ex As Exception
            Call ErrHandler.ShowErr(ex, "")
        Finally
            ' The base handler runs in Finally so the grid still raises its content-click event
            ' even when opening the document fails.
            MyBase.OnContentClick(e)
        End Try
    End Sub

End Class
