' Lets the user pick one of four folder tables and edit its hierarchy in a tree control, which is
' pointed at that table's name and column names before it builds. Load calls InitCombo, which
' fills the combo and, if TreeName selects a row, locks the combo and loads. Then, if Mode is set,
' Load selects Mode, locks the combo and loads again. Add, rename and delete go to the tree, and
' for product categories the property menu edits the selected row through a prompt. Option Compare
' Text makes this file's string comparisons case-insensitive.
Option Compare Text

Imports RKbaseCommon
Imports RKbaseCommon.MSSqlHelper
Imports RKbaseControlLib
Imports System.Data.SqlClient

Public Class frmFolderEditor

    ''' <summary>
    ''' ID of the table to preselect. It must be set before the form loads, because InitCombo reads
    ''' it during Load.
    ''' </summary>
    Public TreeName As String = ""

    Private Sub frmFolderEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call InitCombo()
        ' A String compared with Nothing counts as empty, so both Nothing and "" skip this block.
        If Me.Mode <> Nothing Then
            'disable combo
            Me.cboTables.SelectedValue = Me.Mode
            Me.cboTables.Enabled = False
            Me.LoadData()
        End If
    End Sub
    ''' <summary>
    ''' Each ID is the database table name that LoadData switches on, and each Name is the text
    ''' shown in the combo.
    ''' </summary>
    Private Sub InitCombo()
        Dim dt As DataTable
        dt = New DataTable
        dt.Columns.Add("ID", GetType(String))
        dt.Columns.Add("Name", GetType(String))
        dt.Rows.Add("MaterialFolders", My.Resources.CustCommon.strMatl)
        dt.Rows.Add("ProductConfigurationFolder", My.Resources.CustCommon.strProd)
        dt.Rows.Add("GoodsFolders", My.Resources.CustCommon.strMisc)
        dt.Rows.Add("ProductCategory", "Продуктови категории")
        RKbaseControlLib.RKbaseUIHelper.BindComboBox(cboTables, dt, "Name", "ID", Me.TreeName)

        ' A selected index here means TreeName matched an ID, so the choice is locked and loaded
        ' at once.
        If Me.cboTables.SelectedIndex >= 0 Then
            cboTables.Enabled = False
            LoadData()
        End If

    End Sub

    ''' <summary>
    ''' This event fires only on user changes, not when the code sets SelectedValue. That is why
    ''' Load and InitCombo call LoadData themselves.
    ''' </summary>
    Private Sub cboTables_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cboTables.SelectionChangeCommitted
        LoadData()
    End Sub

    Private Sub LoadData()
        Try
            ' Reset on every load because only ProductCategory turns it on. Without this,
            ' switching away from categories would keep the root node.
            Me.treeFolder.AddRootNode = False
            Select Case Me.cboTables.SelectedValue
                Case "MaterialFolders"
                    Me.treeFolder.TableName = "MaterialFolders"
                    Me.treeFolder.FieldID = "ID"
                    Me.treeFolder.FieldParentID = "ParentID"
                    Me.treeFolder.FieldName = "Name"
                Case "ProductConfigurationFolder"
                    Me.treeFolder.TableName = "ProductConfigurationFolder"
                    Me.treeFolder.FieldID = "ID"
                    Me.treeFolder.FieldParentID = "ParentID"
                    Me.treeFolder.FieldName = "Name"
                Case "GoodsFolders"
                    Me.treeFolder.TableName = "GoodsFolders"
                    ' This table uses different key and name columns from the others.
                    Me.treeFolder.FieldID = "FolderID"
                    Me.treeFolder.FieldParentID = "ParentID"
                    Me.treeFolder.FieldName = "FolderName"
                Case "ProductCategory"
                    Me.treeFolder.TableName = "ProductCategory"
                    Me.treeFolder.FieldID = "ID"
                    Me.treeFolder.FieldParentID = "ParentID"
                    ' ObnoLor shows the Name column; every other client shows NameBG.
                    If CommonRes.CurrentClient.Client = CommonRes.RKbaseClients.ObnoLor Then
                        Me.treeFolder.FieldName = "Name"
                    Else
                        Me.treeFolder.FieldName = "NameBG"
                    End If
                    Me.treeFolder.AddRootNode = True
                Case Else
                    ' No selection or an unmatched ID lands here. The catch below shows the error,
                    ' and BuildTree is skipped.
                    Throw New Exception("frmFolderEditor: " & My.Resources.CustCommon.strUnknownTable)
            End Select

            treeFolder.BuildTree(Nothing)

        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Private Sub btnToolAdd_Click(sender As Object, e As EventArgs) Handles btnToolAdd.Click
        treeFolder.AddNewFolderClick()

    End Sub

    Private Sub btnToolEdit_Click(sender As Object, e As EventArgs) Handles btnToolEdit.Click
        treeFolder.RenameFolderClick()

    End Sub

    Private Sub btnToolDelete_Click(sender As Object, e As EventArgs) Handles btnToolDelete.Click
        treeFolder.DeleteFolderClick()

    End Sub
    ''' <summary>
    ''' Only ProductCategory has properties; the other three cases do nothing.
    ''' </summary>
    Private Sub btnProp_Click(sender As Object) Handles treeFolder.PropertyMenuClicked

        Select Case Me.cboTables.SelectedValue
            Case "MaterialFolders"
            Case "ProductConfigurationFolder"
            Case "GoodsFolders"
            Case "ProductCategory"

                ' A SelectedID of 0 makes the handler exit without loading a row.
                If Me.treeFolder.SelectedID = 0 Then Exit Sub

                Dim dtCateg As DataTable
                ' The row is fetched fresh from the database, so the prompt shows stored values
                ' rather than the tree's text.
                dtCateg = GlobalMSSqlHelper.LoadDataTable("select * from ProductCategory where ID=@PARAM0", False, Me.treeFolder.SelectedID)
                If dtCateg.Rows.Count <= 0 Then Exit Sub

                Dim paramPrompt As ParamPrompt

                paramPrompt = New ParamPrompt()

                paramPrompt.Text = "Свойства"

                Dim param1 As Parameter(Of String) = New Parameter(Of String)("Код", PromptType.Text)
                Dim param2 As Parameter(Of String) = New Parameter(Of String)("Име BG", PromptType.Text)
                Dim param3 As Parameter(Of String) = New Parameter(Of String)("Описание", PromptType.Text)
                Dim param4 As Parameter(Of String) = New Parameter(Of String)("Описание BG", PromptType.Text)

                param1.Value = dtCateg.Rows(0).Item("Code").ToString()
                param2.Value = dtCateg.Rows(0).Item("NameBG").ToString()
                param3.Value = dtCateg.Rows(0).Item("Description").ToString()
                param4.Value = dtCateg.Rows(0).Item("DescriptionBG").ToString()

                paramPrompt.Parameters.AddRange(New Parameter() {param1, param2, param3, param4})

                ' Changes are written only on OK; any other result discards the edits.
                If paramPrompt.ShowDialog = DialogResult.OK Then
                    ' The arguments follow the placeholder order: the ID fills @PARAM0, and the
                    ' four prompt values fill @PARAM1 to @PARAM4. Name is not updated, only
                    ' NameBG.
                    GlobalMSSqlHelper.ExecuteNonQuery("update ProductCategory set Code=@PARAM1,
                    NameBG=@PARAM2,Description=@PARAM3,DescriptionBG=@PARAM4 where ID=@PARAM0", Me.treeFolder.SelectedID, param1.Value, param2.Value, param3.Value, param4.Value)

                End If

            Case Else
                Throw New Exception("frmFolderEditor: " & My.Resources.CustCommon.strUnknownTable)
        End Select
    End Sub

    ''' <summary>
    ''' Table ID to force when the form loads. Load selects it, locks the combo and calls LoadData
    ''' again even if TreeName already loaded.
    ''' </summary>
    Public Property Mode As String
End Class
