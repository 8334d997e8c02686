' Shows one document reference held as an integer ID, loads its title, description and hyperlink
' through CommonDAL, and offers a drop-down menu to view, choose, upload, copy, paste or remove
' it. Each action that changes the document assigns SelectedValue, whose setter clears the three
' fields, reloads them, marks a hosting DataGridView cell dirty and raises SelectedValueChanged.
' The control also serves as a DataGridView editing control. While it has focus, a
' FileSystemWatcher on a configured folder uploads a renamed or created PDF into an empty control
' and deletes the file 3 s later, and dropping a file uploads it too. Option Compare Text makes
' string comparisons such as the Mode check case-insensitive.
Option Compare Text
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.ErrHandler
Imports CustCommon.FileTransferHelper
Imports System.Drawing
Imports System.Windows.Forms
Imports RKbaseControlLib
Imports RKbaseControlLib.RKbaseUIHelper
Imports RKbaseCommon
Imports System.Threading
Imports System.ComponentModel
Imports System.Timers

''' <summary>
''' Designer metadata: SelectedValue is the default property and default member, and
''' SelectedValueChanged is the default event.
''' </summary>
<System.ComponentModel.DefaultProperty("SelectedValue"),
System.ComponentModel.DefaultEvent("SelectedValueChanged"),
System.Reflection.DefaultMember("SelectedValue")>
Public Class DocumentLookup
    Implements IDataGridViewEditingControl, IRKbaseEditableControl
    Public Event SelectedValueChanged As EventHandler
    ''' <summary>
    ''' DBNull.Value marks "no document". UploadFile(fileName) runs only while the value is exactly
    ''' DBNull.Value, and RemoveDocument resets to it.
    ''' </summary>
    Private mSelectedValue As Object = DBNull.Value
    Private mDocumentTitle As String
    Private mDocumentHyperlink As String
    Public Shared DocumentCache As Hashtable = New Hashtable()
    Private Shared Instances As List(Of DocumentLookup) = New List(Of DocumentLookup)
    Private dataGridViewControl As DataGridView
    ''' <summary>
    ''' Set by the SelectedValue setter only when a grid hosts the control; read and reset by the
    ''' grid through EditingControlValueChanged.
    ''' </summary>
    Private valueIsChanged As Boolean = False
    Private rowIndexNum As Integer
    Private mReadOnly As Boolean = False
    Private mWathcer As System.IO.FileSystemWatcher
    Private mDefaultTitle As String
    Private mDefaultdescription As String
    Private mDefaultFolder As String
    Private mTitlePlacement As Integer
    ''' <summary>
    ''' Holds the path of the last dropped file; DragDrop writes it before uploading.
    ''' </summary>
    Private fileName As String

#Region "IRKbaseEditableControl Members"
    Public Property [ReadOnly]() As Boolean Implements IRKbaseEditableControl.ReadOnly
        Get
            Return mReadOnly
        End Get
        Set(ByVal value As Boolean)
            mReadOnly = value
            ' Raising is on only when the control is editable and the watcher got a path in New.
            ' For example, ReadOnly = True always stops it, and ReadOnly = False with the Desktop
            ' path restarts it.
            mWathcer.EnableRaisingEvents = Not value AndAlso mWathcer.Path <> ""
        End Set
    End Property


    ''' <summary>
    ''' ParentCell and the members below down to StatusMessage, except EnabledInput, keep no state:
    ''' setters discard the value and getters return Nothing or False.
    ''' </summary>
    Public Property ParentCell As System.Windows.Forms.DataGridViewCell Implements RKbaseControlLib.IRKbaseEditableControl.ParentCell
        Get
            Return Nothing
        End Get
        Set(ByVal value As DataGridViewCell)

        End Set
    End Property

    Property _Name() As String Implements IRKbaseEditableControl._Name
        Get
            Return Nothing
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Property Caption() As String Implements IRKbaseEditableControl.Caption
        Get
            Return Nothing
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Property ValidationMsg() As String Implements IRKbaseEditableControl.ValidationMsg
        Get
            Return Nothing
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Property EditOnlyOnNew() As Boolean Implements IRKbaseEditableControl.EditOnlyOnNew
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    Property EnterJump() As Boolean Implements IRKbaseEditableControl.EnterJump
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    Property MandatoryEntry() As Boolean Implements IRKbaseEditableControl.MandatoryEntry
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' The inverse of ReadOnly, so setting EnabledInput also switches the folder watcher through
    ''' the ReadOnly setter.
    ''' </summary>
    Property EnabledInput() As Boolean Implements IRKbaseEditableControl.EnabledInput
        Get
            Return Not [ReadOnly]
        End Get
        Set(ByVal Value As Boolean)
            [ReadOnly] = Not Value
        End Set
    End Property

    ''' <summary>
    ''' Reports False even when no document is held.
    ''' </summary>
    ReadOnly Property IsEmpty() As Boolean Implements IRKbaseEditableControl.IsEmpty
        Get
            Return False
        End Get
    End Property

    Property CommonValidationStr() As String Implements IRKbaseEditableControl.CommonValidationStr
        Get
            Return Nothing
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Property OldValue() As String Implements IRKbaseEditableControl.OldValue
        Get
            Return Nothing
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Property StatusMessage() As String Implements IRKbaseEditableControl.StatusMessage
        Get
            Return Nothing
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

#End Region

#Region "IDataBindable Members"
    Property DBTable() As String Implements IRKbaseEditableControl.DBTable

        Get
            Return Nothing
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Property DataField() As String Implements IRKbaseEditableControl.DataField
        Get
            Return Nothing
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

#End Region

#Region "IChangeObserver members"
    Property ColorValidationStr() As String Implements IRKbaseEditableControl.ColorValidationStr
        Get
            Return Nothing
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Property ToColor() As String Implements IRKbaseEditableControl.ToColor
        Get
            Return Nothing
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Property JumpValidationStr() As String Implements IRKbaseEditableControl.JumpValidationStr
        Get
            Return Nothing
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Property JumpToElem() As String Implements IRKbaseEditableControl.JumpToElem
        Get
            Return Nothing
        End Get
        Set(ByVal Value As String)

        End Set
    End Property
#End Region

#Region "IControlTitle Members"
    ''' <summary>
    ''' Only stored and returned; no layout code here reads it.
    ''' </summary>
    Property TitlePlacement() As Integer Implements IRKbaseEditableControl.TitlePlacement
        Get
            Return mTitlePlacement
        End Get
        Set(ByVal Value As Integer)
            mTitlePlacement = Value

        End Set
    End Property
#End Region

#Region "IRKbaseControlWithParent Members"
    Public Property ParentHolder() As RKbaseControlLib.RKbaseDynHolder Implements RKbaseControlLib.IRKbaseControlWithParent.ParentHolder
        Get
            Return Nothing
        End Get
        Set(ByVal Value As RKbaseControlLib.RKbaseDynHolder)
        End Set
    End Property
#End Region

    ''' <summary>
    ''' One watcher per instance, on the registry folder or else the Desktop. It watches *.pdf name
    ''' changes only, and raising starts at once, but no handler is attached until Enter. A folder
    ''' that does not exist leaves the watcher without a path, and it never raises.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Registry section "DocumentLookup", key "WatchFolder"; the current user's Desktop is the
        ' fallback.
        Dim path As String = CommonRes.RegistryStr("DocumentLookup", "WatchFolder", System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
        mWathcer = New System.IO.FileSystemWatcher()
        If System.IO.Directory.Exists(path) Then mWathcer.Path = path
        mWathcer.Filter = "*.pdf"
        mWathcer.NotifyFilter = System.IO.NotifyFilters.FileName
        ' FileSystemWatcher.Path starts as an empty string, so this stays False when the folder
        ' did not exist.
        mWathcer.EnableRaisingEvents = mWathcer.Path <> ""

    End Sub
    Protected Overrides Sub OnParentChanged(e As EventArgs)
        MyBase.OnParentChanged(e)
        ' The Contains check keeps an instance from being listed twice when it is moved between
        ' parents.
        If Me.Parent IsNot Nothing AndAlso Not Instances.Contains(Me) Then
            Instances.Add(Me)
        End If
    End Sub
    Private Sub DocumentLookup_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Instances.Remove(Me)
    End Sub
    ''' <summary>
    ''' An instance enters Instances once it has a parent and leaves it when it is disposed, or on
    ''' the parent form's close when the control is already on a form at Load.
    ''' </summary>
    Private Sub DocumentLookup_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim parentForm As Form = Me.FindForm()
        If Not parentForm Is Nothing Then
            AddHandler parentForm.FormClosed, AddressOf Me.Unloaded
        End If
    End Sub
    Public Property DefaultTitle As String
        Set(ByVal value As String)
            mDefaultTitle = value
        End Set
        Get
            Return mDefaultTitle
        End Get
    End Property
    Public Property DefaultDescription As String
        Set(ByVal value As String)
            mDefaultdescription = value
        End Set
        Get
            Return mDefaultdescription
        End Get
    End Property
    Public Property DefaultFolder As String
        Set(ByVal value As String)
            mDefaultFolder = value
        End Set
        Get
            Return mDefaultFolder
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property DocumentTitle As String
        Private Set(ByVal value As String)
            ' The title lives only in the text box. Writing goes through
            ' SetControlPropertyThreadSafe because watcher uploads can reach the setter off the UI
            ' thread.
            SetControlPropertyThreadSafe(txtDocument, "Text", value)
        End Set
        Get
            Return txtDocument.Text
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property DocumentHyperlink As String
        Private Set(ByVal value As String)
            mDocumentHyperlink = value
        End Set
        Get
            Return mDocumentHyperlink
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property DocumentDescription As String
        Private Set(ByVal value As String)
            ' The description is held in the field mDocumentTitle, while the title itself is the
            ' text box's text.
            mDocumentTitle = value
        End Set
        Get
            Return mDocumentTitle
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overridable Property SelectedValue() As Object
        Get
            Return mSelectedValue
        End Get
        Set(ByVal value As Object)

            ' Values are compared by their text, so 42 and "42" count as equal and raise no event.
            ' DBNull.Value gives "", so assigning DBNull to an empty control also returns early.
            If Not mSelectedValue Is Nothing AndAlso mSelectedValue.ToString() = value.ToString() Then Return
            Try
                Dim dt As DataTable
                Dim docID As Integer = 0
                If Not value Is Nothing Then
                    If TypeOf (value) Is Integer Then
                        docID = GetInt(value)
                    Else
                        ' Non-numeric text leaves docID at 0. For example, "abc" or DBNull ("")
                        ' loads nothing and only clears the fields.
                        Integer.TryParse(value.ToString, docID)
                    End If
                End If
                ' The fields are cleared first, so an ID with no matching row leaves them empty
                ' while the new value is still kept.
                DocumentTitle = String.Empty
                DocumentDescription = String.Empty
                DocumentHyperlink = String.Empty
                If docID > 0 Then
                    ' Example: value "42" parses to 42 and GetDocument(42) fills the title,
                    ' description and hyperlink from the first row. Only row 0 is read.
                    dt = CommonDAL.GetDocument(docID)
                    If dt.Rows.Count > 0 Then
                        DocumentTitle = dt.Rows(0)("Title").ToString()
                        DocumentDescription = dt.Rows(0)("Description").ToString()
                        DocumentHyperlink = dt.Rows(0)("Hyperlink").ToString()
                    End If
                End If
                ' When hosted in a grid, the cell is flagged dirty so the grid will commit the
                ' value through GetEditingControlFormattedValue.
                If Not Me.EditingControlDataGridView Is Nothing Then
                    valueIsChanged = True
                    Me.EditingControlDataGridView.NotifyCurrentCellDirty(True)
                End If

                ' The value is stored only after the lookup. If GetDocument throws, the old value
                ' stays, no event is raised and ShowErr reports the error.
                mSelectedValue = value
                ' The event args carry the new value and the title just loaded.
                RaiseEvent SelectedValueChanged(Me, _
                    New DocumentLookupEventArgs(SelectedValue, DocumentTitle))
            Catch ex As Exception
                ShowErr(ex, "")
            End Try
        End Set
    End Property


    ''' <summary>
    ''' Sets the compact layout for a grid cell: 20 px high and 200 wide, with a flat borderless
    ''' menu button at x 176 that sits over the right end of the 180-wide borderless text box.
    ''' </summary>
    Public Sub SetGridMode()
        Dim resources As ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DocumentLookup))
        Me.Height = 20
        Me.Width = 200
        Me.btnDocumentMenu.Location = New Point(176, -4)
        Me.btnDocumentMenu.FlatStyle = FlatStyle.Flat
        Me.btnDocumentMenu.FlatAppearance.BorderSize = 0
        Me.btnDocumentMenu.FlatAppearance.MouseOverBackColor = Color.Transparent
        Me.btnDocumentMenu.FlatAppearance.BorderColor = Color.White
        Me.btnDocumentMenu.FlatAppearance.MouseDownBackColor = Color.Transparent

        Me.txtDocument.BorderStyle = BorderStyle.None
        Me.txtDocument.Width = 180
    End Sub
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        ' The menu button is the only way in the shown code to open the menu and take
        ' Ctrl+C/Ctrl+V, so mirroring Enabled blocks all actions.
        btnDocumentMenu.Enabled = Enabled
    End Sub

    Private Sub RemoveDocument()
        ' Clears only when something is held, so removing from an empty control raises no
        ' SelectedValueChanged.
        If Not SelectedValue Is DBNull.Value AndAlso Not SelectedValue Is Nothing Then
            SelectedValue = DBNull.Value
        End If
    End Sub
    Private Sub ViewDocument()
        ' GetInt turns the held value into an ID; zero or less, such as DBNull, shows nothing.
        Dim documentID As Integer = GetInt(SelectedValue)
        If documentID > 0 Then
            ShowDocument(documentID, CurrentUser.EmployeeID)
        End If
    End Sub
    Private Sub EditDocument()
        Try
            Dim documentID As Integer = GetInt(SelectedValue)
            ' With a document held, only a message box appears. With none, the call falls back to
            ' choosing one.
            If documentID > 0 Then
                MessageBox.Show("Edit Document")
            Else
                ChooseDocument()
            End If
        Catch ex As Exception
            ShowErr(ex, "")
        End Try

    End Sub
    Private Sub ChooseDocument()
        Try
            ' Loads the "BrowseDocuments" program from "DMS" and asks it for a document, passing
            ' the current value. Only a positive returned ID replaces it, so zero or less keeps
            ' the current document.
            Dim docAct As IRKbaseAction = LoadProgram("BrowseDocuments", "DMS")
            Dim newID As Integer = docAct.DoAction("docbrowser", SelectedValue)
            If newID > 0 Then
                SelectedValue = newID
            End If

        Catch ex As Exception
            ShowErr(ex, "")
        End Try
    End Sub
    Private Sub UploadFile()
        Try
            Dim docAct As IRKbaseAction = LoadProgram("BrowseDocuments", "DMS")
            ' Uploads through the browse program using the Default* properties as folder, title
            ' and description. The ID is applied with SetControlPropertyThreadSafe rather than by
            ' direct assignment.
            Dim newID As Integer = docAct.DoAction("uploadfile", DefaultFolder, DefaultTitle, DefaultDescription)
            If newID > 0 Then
                SetControlPropertyThreadSafe(Me, "SelectedValue", newID)
            End If

        Catch ex As Exception
            ShowErr(ex, "")
        End Try
    End Sub
    Private Sub UploadFile2(ByVal filePath As String)
        Try
            Dim docAct As IRKbaseAction = LoadProgram("BrowseDocuments", "DMS")
            ' Same as UploadFile() but also passes an explicit file path to the "uploadfile"
            ' action.
            Dim newID As Integer = docAct.DoAction("uploadfile", DefaultFolder, DefaultTitle, DefaultDescription, filePath)
            If newID > 0 Then
                SetControlPropertyThreadSafe(Me, "SelectedValue", newID)
            End If

        Catch ex As Exception
            ShowErr(ex, "")
        End Try
    End Sub
    Private Sub UploadFile(ByVal fileName As String)
        Try
            ' Uploads only into an empty control, where the value is exactly DBNull.Value. Any
            ' held document, or Nothing, makes the call return without uploading.
            If Not SelectedValue Is DBNull.Value Then
                Return
            End If
            ' The file goes into DefaultFolder; a positive ID becomes the new value.
            Dim documentID As Integer = LorrobexCommon.UploadFile(DefaultFolder, fileName)
            If documentID > 0 Then
                SetControlPropertyThreadSafe(Me, "SelectedValue", documentID)
            End If

        Catch ex As Exception
            ShowErr(ex, "")
        End Try
    End Sub

    Private Sub CopyDocument()
        Try
            If SelectedValue Is DBNull.Value OrElse SelectedValue Is Nothing Then
                Return
            End If
            ' Puts the document ID on the clipboard as text, which PasteDocument can parse back in
            ' this or another control.
            My.Computer.Clipboard.SetText(SelectedValue)
        Catch ex As Exception
            ShowErr(ex, "")
        End Try

    End Sub
    Private Sub PasteDocument()
        Try
            Dim text = My.Computer.Clipboard.GetText()
            Dim newID As Integer
            ' Example: clipboard "17" selects document 17; "abc", "0" or "-3" leave the value
            ' unchanged.
            If Not Integer.TryParse(text, newID) Then Return
            If newID > 0 Then
                SelectedValue = newID
            End If

        Catch ex As Exception
            ShowErr(ex, "")
        End Try

    End Sub
    Private Sub btnChooseDocument_Click(sender As Object, e As EventArgs)
        ChooseDocument()
    End Sub

    Private Sub btnEditDocument_Click(sender As Object, e As EventArgs)
        EditDocument()
    End Sub

    Private Sub btnDocumentMenu_Click(sender As Object, e As EventArgs) Handles btnDocumentMenu.Click
        ' Despite its name this is a Boolean: True when the held value converts to a positive ID.
        Dim documentID As Boolean = GetInt(SelectedValue) > 0
        ' Read-only: only View and Copy can be enabled, and only when a document is held.
        If mReadOnly Then
            mnuViewDocument.Enabled = documentID
            mnuCopyDocument.Enabled = documentID
            mnuPasteDocument.Enabled = False
            mnuChoseDocument.Enabled = False
            mnuEditDocument.Enabled = False
            mnuRemoveDocument.Enabled = False
            ' Opening the menu on a read-only control stops the watched folder from raising
            ' events, as setting ReadOnly does. The non-read-only branch turns it back on.
            mWathcer.EnableRaisingEvents = False
        Else
            mnuViewDocument.Enabled = documentID
            mnuCopyDocument.Enabled = documentID
            ' Paste is offered for any non-empty clipboard text; PasteDocument then ignores text
            ' that is not a positive integer.
            mnuPasteDocument.Enabled = Not My.Computer.Clipboard.GetText() = ""
            mnuChoseDocument.Enabled = True
            mnuEditDocument.Enabled = documentID
            mnuRemoveDocument.Enabled = documentID

            mWathcer.EnableRaisingEvents = mWathcer.Path <> ""
        End If

        ' Opens the context menu just below the button.
        cmDocument.Show(btnDocumentMenu, 0, btnDocumentMenu.Height)
    End Sub
    Public Sub Clear()
        RemoveDocument()
    End Sub


    Public Sub Unloaded(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        Instances.Remove(Me)
    End Sub
    Public Delegate Sub NotifyCurrentCellDirtyCallback(ByVal dirty As Boolean)
    Public Delegate Sub UploadFileCallback(ByVal fileName As String)
#Region "DatagridView EditingControl"


#Region "IDataGridViewEditingControl Members"

    Public Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            ' DBNull.Value yields "", so the grid sees an empty string for a cell with no
            ' document.
            Return SelectedValue.ToString
        End Get
        Set(ByVal value As Object)
            ' Only strings are applied. The text is parsed in the SelectedValue setter, so "42"
            ' loads document 42, and values of other types are ignored.
            If TypeOf (value) Is String Then
                SelectedValue = value
            End If
        End Set
    End Property
    Public Function GetEditingControlFormattedValue(ByVal context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return SelectedValue.ToString
    End Function

    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        ' Only the font is taken from the cell style; colours and alignment are left as they are.
        Me.Font = dataGridViewCellStyle.Font
    End Sub
    Public Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return rowIndexNum
        End Get
        Set(ByVal value As Integer)
            rowIndexNum = value
        End Set
    End Property


    ''' <summary>
    ''' With no Return, the function yields False, so the grid keeps handling every key.
    ''' </summary>
    Public Function EditingControlWantsInputKey(ByVal key As System.Windows.Forms.Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        'Don't need special processing for any keys.
    End Function

    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
        'Don't select the control itself.
        Me.Width = Me.Parent.Width
    End Sub

    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            'Don't need the control reposition when the value changes.
            Return False
        End Get
    End Property

    Public Property EditingControlDataGridView() As System.Windows.Forms.DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return dataGridViewControl
        End Get
        Set(ByVal value As System.Windows.Forms.DataGridView)
            dataGridViewControl = value
        End Set
    End Property


    ''' <summary>
    ''' The grid reads this after the setter flags a change and resets it when it commits.
    ''' </summary>
    Public Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return valueIsChanged
        End Get
        Set(ByVal value As Boolean)
            valueIsChanged = value
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property
#End Region


    Private Sub mnuEditDocument_Click(sender As Object, e As EventArgs) Handles mnuEditDocument.Click
        EditDocument()
    End Sub

    Private Sub mnuRemoveDocument_Click(sender As Object, e As EventArgs) Handles mnuRemoveDocument.Click
        RemoveDocument()
    End Sub

    Private Sub mnuCopyDocument_Click(sender As Object, e As EventArgs) Handles mnuCopyDocument.Click
        CopyDocument()
    End Sub

    Private Sub mnuPasteDocument_Click(sender As Object, e As EventArgs) Handles mnuPasteDocument.Click
        PasteDocument()
    End Sub


#End Region

    Private Sub btnDocumentMenu_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles btnDocumentMenu.PreviewKeyDown
        ' Ctrl+C and Ctrl+V work while the menu button has focus; clicks on the text box and on
        ' the control itself move focus there for this reason.
        If e.KeyCode = Keys.C And e.Control Then
            CopyDocument()
        ElseIf e.KeyCode = Keys.V And e.Control Then
            PasteDocument()

        End If
    End Sub


    Private Sub txtDocument_Click(sender As Object, e As EventArgs) Handles txtDocument.Click
        btnDocumentMenu.Focus()
    End Sub

    Private Sub DocumentLookup_Click(sender As Object, e As EventArgs) Handles Me.Click
        btnDocumentMenu.Focus()
    End Sub

    Private Sub mnuViewDocument_Click(sender As Object, e As EventArgs) Handles mnuViewDocument.Click
        Try
            ViewDocument()
        Catch ex As Exception
            ShowErr(ex, "")
        End Try
    End Sub

    Private Sub btnSelectDocument_Click(sender As Object, e As EventArgs) Handles btnSelectDocument.Click
        ChooseDocument()
    End Sub

    Private Sub btnUploadFile_Click(sender As Object, e As EventArgs) Handles btnUploadFile.Click
        UploadFile()
    End Sub
    Private Sub DocumentLookup_Enter(sender As Object, e As EventArgs) Handles Me.Enter
        Try
            ' Registry key "Mode" picks the event type. The default "rename" (any case, because of
            ' Option Compare Text) listens for renames; any other value listens for creations.
            Dim mode As String = CommonRes.RegistryStr("DocumentLookup", "Mode", "rename")
            If mode = "rename" Then
                AddHandler mWathcer.Renamed, AddressOf File_Renamed
            Else
                AddHandler mWathcer.Created, AddressOf File_Created
            End If
            ' The azure background shows the user that a saved PDF will be picked up; it depends
            ' on raising being on, not on the handler.
            If mWathcer.EnableRaisingEvents Then
                Me.txtDocument.BackColor = Color.Azure
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub DocumentLookup_Leave(sender As Object, e As EventArgs) Handles Me.Leave
        Try
            ' Both handlers are removed whatever the Mode. Removing one that was never added has
            ' no effect, so leaving always stops uploads from the folder.
            RemoveHandler mWathcer.Renamed, AddressOf File_Renamed
            RemoveHandler mWathcer.Created, AddressOf File_Created
            Me.txtDocument.BackColor = SystemColors.Control
        Catch ex As Exception

        End Try
    End Sub
    Private Sub timer_Delete(ByVal fileName As String)
        Try
            ' Runs on the timer's thread. If the file is gone, nothing happens, and errors such as
            ' a file still held open are swallowed.
            If Not String.IsNullOrEmpty(fileName) AndAlso IO.File.Exists(fileName) Then
                IO.File.Delete(fileName)
                fileName = String.Empty
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub File_Renamed(sender As Object, ByVal e As System.IO.RenamedEventArgs)
        Try
            ' The watcher raises these events on thread-pool threads, so everything below runs off
            ' the UI thread.
            If (e.ChangeType = System.IO.WatcherChangeTypes.Renamed Or e.ChangeType = System.IO.WatcherChangeTypes.Created) Then
                ' The check drops events whose file is already gone by the time they are handled.
                If IO.File.Exists(e.FullPath) Then
                    Dim fileName As String = e.FullPath
                    ' The value is taken before the upload so the comparison below can tell
                    ' whether the upload actually replaced it.
                    Dim held As Object = SelectedValue

                    ' Calling Invoke on the delegate runs UploadFile(fileName) on this watcher
                    ' thread, and it returns only when the upload is done.
                    Dim InvokerInstance As New UploadFileCallback(AddressOf UploadFile)
                    InvokerInstance.Invoke(fileName)
                    ' An upload skipped (the control holds a document) or failed leaves the value as
                    ' it was, and the user's file stays.
                    If Object.Equals(SelectedValue, held) Then Return
                    ' One-shot timer. The uploaded file is deleted 3000 ms (3 s) after the upload
                    ' call has returned, since that call is synchronous.
                    Dim Timer As New System.Timers.Timer()
                    Timer.AutoReset = False
                    Timer.Interval = 3000
                    ' The lambda captures this event's local fileName, so each timer deletes its
                    ' own file even if further events arrive.
                    AddHandler Timer.Elapsed, Sub() timer_Delete(fileName)
                    Timer.Start()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Handler for the non-"rename" Mode. It follows the same steps as File_Renamed: upload into an
    ''' empty control, then delete the file 3 s later only if the value changed.
    ''' </summary>
    Private Sub File_Created(sender As Object, ByVal e As System.IO.FileSystemEventArgs)
        Try
            If (e.ChangeType = System.IO.WatcherChangeTypes.Renamed Or e.ChangeType = System.IO.WatcherChangeTypes.Created) Then
                If IO.File.Exists(e.FullPath) Then
                    Dim fileName As String = e.FullPath
                    Dim held As Object = SelectedValue
                    Dim InvokerInstance As New UploadFileCallback(AddressOf UploadFile)
                    InvokerInstance.Invoke(fileName)
                    If Object.Equals(SelectedValue, held) Then Return
                    Dim Timer As New System.Timers.Timer()
                    Timer.AutoReset = False
                    Timer.Interval = 3000
                    AddHandler Timer.Elapsed, Sub() timer_Delete(fileName)
                    Timer.Start()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub DocumentLookup_DragDrop(sender As Object, e As DragEventArgs) Handles Me.DragDrop
        Try
            ' Only the first dropped file is used. It goes through UploadFile(fileName), so it
            ' uploads only into an empty control, and unlike watched files it is never deleted.
            Dim Files() As String = e.Data.GetData(DataFormats.FileDrop)
            If Files.Length > 0 Then
                fileName = Files(0)
                Dim InvokerInstance As New UploadFileCallback(AddressOf UploadFile)
                InvokerInstance.Invoke(fileName)
            End If
            ' Focus returns to the control after the drop, which sets the context for the
            ' Enter-based watcher wiring.
            Me.Focus()
        Catch ex As Exception
            ShowErr(ex, "")
        End Try

    End Sub
    Private Sub DocumentLookup_DragEnter(sender As Object, e As DragEventArgs) Handles Me.DragEnter

        ' Read-only controls refuse drops. Otherwise any drag is offered Copy, and DragDrop then
        ' expects file-drop data.
        If mReadOnly Then
            e.Effect = DragDropEffects.None
            Return
        End If
        e.Effect = DragDropEffects.Copy
    End Sub
End Class
