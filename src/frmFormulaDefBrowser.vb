' A Windows Forms browser for formula definitions in which a folder tree drives a data grid of
' formulas, and a search panel can replace the folder listing with a capped text search. Load sets
' up the grid columns, builds the tree and reselects the folder saved in the registry. Each folder
' selection reloads the grid, and closing stores that folder and the window position. Opening,
' creating and cloning all go through frmExpTest, after which RefreshGrid repeats the last listing
' and RestoreSelection reselects the affected formula. In select mode the form is a picker whose
' result is read through SelectedID.
Option Compare Text

Imports RKbaseCommon
Imports RKbaseControlLib

Public Class frmFormulaDefBrowser
    ''' <summary>
    ''' Set through SelectMode before the form loads; Load uses it for button and panel visibility,
    ''' and OpenFormula uses it to choose between a modal and a modeless editor.
    ''' </summary>
    Private mSelectMode As Boolean = False
    ''' <summary>
    ''' Written only by btnSelect_Click just before closing with OK, so it stays 0 when the user
    ''' cancels.
    ''' </summary>
    Private mSelectedID As Integer = 0
    ''' <summary>
    ''' IDs captured by the copy button, kept as strings; they survive folder changes so paste can
    ''' target another folder, and paste does not clear them.
    ''' </summary>
    Private mSelectedIDs As List(Of String) = New List(Of String)
    ''' <summary>
    ''' 0 for the folder listing, 1 for search results; set by ActivateSearch so RefreshGrid can
    ''' repeat the same kind of listing.
    ''' </summary>
    Private lastSearchType As Integer
    ''' <summary>
    ''' Bold copy of mBoldBaseFont, cached so painting does not create a new Font for every locked
    ''' cell; it is disposed when rebuilt and when the form is disposed.
    ''' </summary>
    Private mBoldFont As Font = Nothing
    Private mBoldBaseFont As Font = Nothing


    ''' <summary>
    ''' InitGrid runs before BuildFolderTree so the grid columns, including Folder which
    ''' ActivateSearch looks up by name, exist before a folder is selected and formulas are bound.
    ''' </summary>
    Private Sub frmFormulaDefBrowser_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            btnSelect.Visible = mSelectMode
            btnCancel.Visible = mSelectMode
            SplitContainer1.Panel2Collapsed = (mSelectMode = False)
            InitGrid()
            BuildFolderTree()
            CommonRes.LoadFormPos(Me, Me.GetType().FullName)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Load reads this only once, so it must be set before the form is shown to take effect.
    ''' </summary>
    Public Property SelectMode As Boolean
        Set(ByVal Value As Boolean)
            mSelectMode = Value
        End Set
        Get
            Return mSelectMode
        End Get
    End Property

    Public ReadOnly Property SelectedID As Integer
        Get
            Return mSelectedID
        End Get
    End Property

    ''' <summary>
    ''' With AutoGenerateColumns off, only these three columns appear; ID, Locked and
    ''' PermitChangesTo remain reachable through each row's DataBoundItem. Folder stays hidden until
    ''' ActivateSearch(1) runs.
    ''' </summary>
    Private Sub InitGrid()
        dgData.AutoGenerateColumns = False

        Dim col As DataGridViewColumn = New DataGridViewTextBoxColumn
        col.HeaderText = My.Resources.CustCommon.strName
        col.Name = "Name"
        col.Width = 300
        col.DataPropertyName = "Name"
        dgData.Columns.Add(col)

        col = New DataGridViewTextBoxColumn
        col.HeaderText = My.Resources.CustCommon.strDesc
        col.Name = "Description"
        col.Width = 300
        col.DataPropertyName = "Description"
        dgData.Columns.Add(col)

        col = New DataGridViewTextBoxColumn
        col.HeaderText = My.Resources.CustCommon.strFolder
        col.Name = "Folder"
        col.Width = 300
        col.DataPropertyName = "Folder"
        col.Visible = False
        dgData.Columns.Add(col)
    End Sub

    Private Sub BuildFolderTree()
        folderTree.TableName = "FormulaDefFolder"
        folderTree.FieldID = "ID"
        folderTree.FieldParentID = "ParentID"
        folderTree.FieldName = "Name"
        folderTree.BuildTree(Nothing)
        ' If a folder ID was saved on a previous close, that node is selected again.
        Dim strLastID As String = CommonRes.GetValueFromRegistry(Me.GetType().FullName, "LastFolderID")
        If strLastID <> "" Then
            folderTree.SelectNode(strLastID, True)
        End If
    End Sub

    ''' <summary>
    ''' Binds the formulas of the tree's selected folder, switches to folder mode (hiding the search
    ''' panel and Folder column) and shows the row count.
    ''' </summary>
    Private Sub LoadFormulas()
        Try
            Dim folderID As Integer = folderTree.SelectedID
            dgData.DataSource = CommonDAL.GetFormulas(folderID)
            ActivateSearch(0)
            lblMessage.Text = String.Format(My.Resources.CustCommon.strZeroRes, dgData.Rows.Count)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Acts only on the first selected row. The modeless editor gets a FormClosed handler so the
    ''' grid is refreshed and the formula reselected only when the editor reports OK.
    ''' </summary>
    Private Sub OpenFormula()
        If dgData.SelectedRows.Count = 0 Then Exit Sub

        Dim ID As Integer = CType(dgData.SelectedRows.Item(0).DataBoundItem, DataRowView)("ID")

        Dim frm As New frmExpTest
        frm.FormulaID = ID
        If mSelectMode Then
            frm.ShowDialog()
        Else
            AddHandler frm.FormClosed, Sub(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
                                           If frm.DialogResult = Windows.Forms.DialogResult.OK Then
                                               RefreshGrid()
                                               RestoreSelection(frm.FormulaID)
                                           End If
                                       End Sub
            frm.Show(Me)
        End If
    End Sub

    ''' <summary>
    ''' Closes with OK only when a row is selected; otherwise the click does nothing.
    ''' </summary>
    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click
        Try
            If dgData.SelectedRows.Count > 0 Then
                mSelectedID = CType(dgData.SelectedRows.Item(0).DataBoundItem, DataRowView)("ID")
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If

        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try


    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Setting DialogResult on a form shown modally closes it, and mSelectedID keeps its
        ' previous value.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub btnToolNewFolder_Click(sender As Object, e As EventArgs) Handles btnToolNewFolder.Click
        folderTree.AddNewFolderClick()
    End Sub

    Private Sub btnToolRenameFolder_Click(sender As Object, e As EventArgs) Handles btnToolRenameFolder.Click
        folderTree.RenameFolderClick()
    End Sub

    Private Sub btnToolDeleteFolder_Click(sender As Object, e As EventArgs) Handles btnToolDeleteFolder.Click
        folderTree.DeleteFolderClick()
    End Sub

    ''' <summary>
    ''' Every folder change reloads the grid and leaves search mode, even if search results were
    ''' showing.
    ''' </summary>
    Private Sub folderTree_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles folderTree.AfterSelect
        LoadFormulas()
    End Sub

    Private Sub btnToolCopyFormula_Click(sender As Object, e As EventArgs) Handles btnToolCopyFormula.Click
        Try
            ' Every selected row is copied, not just the first, and the previous list is replaced.
            mSelectedIDs.Clear()
            For i As Integer = 0 To dgData.SelectedRows.Count - 1
                mSelectedIDs.Add(CType(dgData.SelectedRows.Item(i).DataBoundItem, DataRowView)("ID").ToString())
            Next
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Private Sub btnToolPasteFormula_Click(sender As Object, e As EventArgs) Handles btnToolPasteFormula.Click
        ' Pasting needs both a selected folder and an earlier copy; the copied formulas are moved
        ' into that folder and the grid is reloaded.
        If folderTree.SelectedNode Is Nothing OrElse mSelectedIDs.Count = 0 Then Exit Sub
        Try
            Dim folderID As Integer = folderTree.SelectedID
            CommonDAL.SetFormulaFolder(mSelectedIDs, folderID)
            LoadFormulas()
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Private Sub btnToolNewFormula_Click(sender As Object, e As EventArgs) Handles btnToolNewFormula.Click
        Try
            Dim frm As New frmExpTest()
            ' The new formula is created in the folder currently selected in the tree.
            frm.FolderID = folderTree.SelectedID
            If frm.ShowDialog <> DialogResult.OK Then Exit Sub

            RefreshGrid()
            RestoreSelection(frm.FormulaID)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' sortOrd - 1 is cast to ListSortDirection, so 1 sorts ascending (0) and 2 sorts descending
    ''' (1). The rows are then scanned for the ID, and the first match becomes the only selected row
    ''' and the current cell. Any exception is swallowed without a message.
    ''' </summary>
    Private Sub RestoreSelection(formulaID As Integer, Optional sortCol As String = Nothing, Optional sortOrd As Integer = 0)
        Try
            If Not sortCol Is Nothing Then
                dgData.Sort(dgData.Columns(sortCol), CType(sortOrd - 1, System.ComponentModel.ListSortDirection))
            End If

            For Each row As DataGridViewRow In dgData.Rows
                If CType(row.DataBoundItem, DataRowView)("ID") = formulaID Then
                    dgData.ClearSelection()
                    row.Selected = True
                    dgData.CurrentCell = row.Cells(0)
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnToolEditFormula_Click(sender As Object, e As EventArgs) Handles btnToolEditFormula.Click
        Try
            OpenFormula()
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Private Sub btnToolDeleteFormula_Click(sender As Object, e As EventArgs) Handles btnToolDeleteFormula.Click
        If dgData.SelectedRows.Count = 0 Then Exit Sub

        ' Only the first selected row is deleted, and only after the user answers Yes.
        If MessageBox.Show(My.Resources.CustCommon.strDelFormula, "DraroVo", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub

        Try
            Dim ID As Integer = CType(dgData.SelectedRows.Item(0).DataBoundItem, DataRowView)("ID")
            CommonDAL.DeleteFormula(ID)
            RefreshGrid()
        Catch exSql As SqlClient.SqlException
            ' SQL Server error 547 is a constraint conflict, which is reported here as the formula
            ' still being in use rather than as a general error.
            If exSql.Number = 547 Then
                MessageBox.Show(My.Resources.CustCommon.strFormulaInUse, "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                ErrHandler.ShowErr(exSql, "")
            End If
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")

        End Try


    End Sub

    Private Sub dgData_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgData.CellDoubleClick
        Try
            ' Panel2 is collapsed only outside select mode, so a double-click opens the editor
            ' there and acts as the Select button in picker mode.
            If SplitContainer1.Panel2Collapsed Then
                OpenFormula()
            Else
                btnSelect.PerformClick()
            End If

        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        Try

            dgData.Focus()
            ShowFoundFormulas()


        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        ClearFilter()
    End Sub

    Private Sub btnActivateSearch_Click(sender As Object, e As EventArgs) Handles btnActivateSearch.Click
        Try
            ' This only reveals the search panel and the Folder column; the grid keeps its rows
            ' until a search runs.
            ActivateSearch(1)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Private Sub btnActivateFolders_Click(sender As Object, e As EventArgs) Handles btnActivateFolders.Click
        Try
            ' Reloading the folder also calls ActivateSearch(0), which switches the view back to
            ' folders.
            LoadFormulas()
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Private Sub ActivateSearch(value As Integer) '0-folders, 1-search
        btnActivateFolders.Checked = (value = 0)
        dgData.Columns("Folder").Visible = (value = 1)
        btnActivateSearch.Checked = (value = 1)
        ' Any value other than 0 or 1 unchecks both buttons, hides Folder and shows the search
        ' panel, and RefreshGrid then does nothing.
        spcSearch_Grid.Panel1Collapsed = (value = 0)
        lastSearchType = value
    End Sub

    Private Sub ShowFoundFormulas()
        ' At most 100 rows are requested, so exactly 100 is taken to mean the results were
        ' truncated; a search with exactly 100 matches therefore shows the too-many message
        ' instead of its count.
        Dim dt As DataTable = CommonDAL.GetFoundFormulas(txtName.Text, txtDescription.Text, txtFormulaText.Text, 100)
        If dt.Rows.Count = 100 Then
            lblMessage.Text = My.Resources.CustCommon.strTooManyRes
        Else
            lblMessage.Text = String.Format(My.Resources.CustCommon.strZeroRes, dt.Rows.Count)
        End If

        dgData.DataSource = dt
        ActivateSearch(1)
    End Sub

    ''' <summary>
    ''' Only the inputs and the message are cleared; the grid keeps the last results.
    ''' </summary>
    Private Sub ClearFilter()
        txtName.Text = ""
        txtDescription.Text = ""
        txtFormulaText.Text = ""
        lblMessage.Text = ""
    End Sub

    Private Sub RefreshGrid()
        ' In search mode the search is repeated with the text boxes' current contents, which may
        ' differ from those used originally.
        If lastSearchType = 0 Then
            LoadFormulas()
        ElseIf lastSearchType = 1 Then
            ShowFoundFormulas()
        Else

        End If
    End Sub

    Private Sub btnToolFindDependancy_Click(sender As Object, e As EventArgs) Handles btnToolFindDependancy.Click
        If dgData.SelectedRows.Count = 0 Then Exit Sub
        ' The ID is passed to frmFormulaUse as a string held in an Object.
        Dim ID As Object = CType(dgData.SelectedRows.Item(0).DataBoundItem, DataRowView)("ID").ToString()
        Dim frm As New frmFormulaUse
        frm.FormulaID = ID
        frm.ShowDialog()
    End Sub

    Private Sub btnCloneFormula_Click(sender As Object, e As EventArgs) Handles btnCloneFormula.Click
        If dgData.SelectedRows.Count = 0 Then Exit Sub
        Try
            Dim ID As Integer = CType(dgData.SelectedRows.Item(0).DataBoundItem, DataRowView)("ID")

            Dim frm As New frmExpTest()
            frm.FormulaID = ID
            ' The editor opens on the source formula in clone mode, and after OK its FormulaID is
            ' what gets reselected.
            frm.CloneMode = True
            If frm.ShowDialog <> DialogResult.OK Then Exit Sub

            RefreshGrid()
            RestoreSelection(frm.FormulaID)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Private Sub frmFormulaDefBrowser_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The selected folder is stored so that BuildFolderTree can reopen it on the next load.
        CommonRes.SaveValueInRegistry(Me.GetType().FullName, "LastFolderID", CStr(folderTree.SelectedID))
        CommonRes.SaveFormPos(Me, Me.GetType().FullName)
    End Sub

    Private Sub dgData_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles dgData.CellPainting
        Try
            ' Header cells have index -1 and are left to default painting.
            If (e.ColumnIndex < 0 Or e.RowIndex < 0) Then Exit Sub

            Dim fLocked As Boolean = CommonRes.GetBool(CType(dgData.Rows(e.RowIndex).DataBoundItem, DataRowView)("Locked"))
            Dim permitChangesTo As Integer = CommonRes.GetInt(CType(dgData.Rows(e.RowIndex).DataBoundItem, DataRowView)("PermitChangesTo"))

            ' A locked row with PermitChangesTo above 0 is drawn red, a locked row with 0 or less
            ' is drawn bold, and an unlocked row is left unchanged.
            If fLocked Then
                If permitChangesTo > 0 Then
                    e.CellStyle.ForeColor = Color.Red
                Else
                    Dim font As Font = e.CellStyle.Font
                    If font Is Nothing Then Exit Sub
                    ' Reference comparison: the bold font is rebuilt only when the cell style
                    ' supplies a different Font object.
                    If mBoldFont Is Nothing OrElse mBoldBaseFont IsNot font Then
                        If mBoldFont IsNot Nothing Then mBoldFont.Dispose()
                        mBoldFont = New Font(font, FontStyle.Bold)
                        mBoldBaseFont = font
                    End If
                    e.CellStyle.Font = mBoldFont
                End If
            End If
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Private Sub frmFormulaDefBrowser_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        ' Releases the cached bold font; the base font belongs to the cell style and is not
        ' disposed here.
        If mBoldFont IsNot Nothing Then
            mBoldFont.Dispose()
            mBoldFont = Nothing
        End If
    End Sub

    Private Sub txtEnterPress_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtName.KeyPress, txtFormulaText.KeyPress, txtDescription.KeyPress
        Try
            ' Enter produces vbCr in KeyPress, so pressing Enter in any of the three filter boxes
            ' runs the search as a button click.
            If CStr(e.KeyChar) = vbCr Then
                btnSearch.PerformClick()
            End If
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
End Class
