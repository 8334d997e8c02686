<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFormulaDefBrowser
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFormulaDefBrowser))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.folderTree = New RKbaseControlLib.ctlFolderTree()
        Me.spcSearch_Grid = New System.Windows.Forms.SplitContainer()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.gbSearch = New System.Windows.Forms.GroupBox()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblFormulaText = New System.Windows.Forms.Label()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.txtFormulaText = New System.Windows.Forms.TextBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.dgData = New System.Windows.Forms.DataGridView()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnSelect = New System.Windows.Forms.Button()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnToolNewFolder = New System.Windows.Forms.ToolStripButton()
        Me.btnToolRenameFolder = New System.Windows.Forms.ToolStripButton()
        Me.btnToolDeleteFolder = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnToolNewFormula = New System.Windows.Forms.ToolStripButton()
        Me.btnToolEditFormula = New System.Windows.Forms.ToolStripButton()
        Me.btnCloneFormula = New System.Windows.Forms.ToolStripButton()
        Me.btnToolDeleteFormula = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnToolCopyFormula = New System.Windows.Forms.ToolStripButton()
        Me.btnToolPasteFormula = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnToolFindDependancy = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnActivateSearch = New System.Windows.Forms.ToolStripButton()
        Me.btnActivateFolders = New System.Windows.Forms.ToolStripButton()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.spcSearch_Grid.Panel1.SuspendLayout()
        Me.spcSearch_Grid.Panel2.SuspendLayout()
        Me.spcSearch_Grid.SuspendLayout()
        Me.gbSearch.SuspendLayout()
        CType(Me.dgData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        resources.ApplyResources(Me.SplitContainer1, "SplitContainer1")
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        resources.ApplyResources(Me.SplitContainer1.Panel1, "SplitContainer1.Panel1")
        Me.SplitContainer1.Panel1.Controls.Add(Me.SplitContainer2)
        '
        'SplitContainer1.Panel2
        '
        resources.ApplyResources(Me.SplitContainer1.Panel2, "SplitContainer1.Panel2")
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnCancel)
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnSelect)
        Me.SplitContainer1.TabStop = False
        '
        'SplitContainer2
        '
        resources.ApplyResources(Me.SplitContainer2, "SplitContainer2")
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        resources.ApplyResources(Me.SplitContainer2.Panel1, "SplitContainer2.Panel1")
        Me.SplitContainer2.Panel1.Controls.Add(Me.folderTree)
        '
        'SplitContainer2.Panel2
        '
        resources.ApplyResources(Me.SplitContainer2.Panel2, "SplitContainer2.Panel2")
        Me.SplitContainer2.Panel2.Controls.Add(Me.spcSearch_Grid)
        Me.SplitContainer2.TabStop = False
        '
        'folderTree
        '
        resources.ApplyResources(Me.folderTree, "folderTree")
        Me.folderTree.HideSelection = False
        Me.folderTree.Name = "folderTree"
        Me.folderTree.PropertyMenuVisible = True
        '
        'spcSearch_Grid
        '
        resources.ApplyResources(Me.spcSearch_Grid, "spcSearch_Grid")
        Me.spcSearch_Grid.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcSearch_Grid.Name = "spcSearch_Grid"
        '
        'spcSearch_Grid.Panel1
        '
        resources.ApplyResources(Me.spcSearch_Grid.Panel1, "spcSearch_Grid.Panel1")
        Me.spcSearch_Grid.Panel1.Controls.Add(Me.lblMessage)
        Me.spcSearch_Grid.Panel1.Controls.Add(Me.gbSearch)
        '
        'spcSearch_Grid.Panel2
        '
        resources.ApplyResources(Me.spcSearch_Grid.Panel2, "spcSearch_Grid.Panel2")
        Me.spcSearch_Grid.Panel2.Controls.Add(Me.dgData)
        '
        'lblMessage
        '
        resources.ApplyResources(Me.lblMessage, "lblMessage")
        Me.lblMessage.Name = "lblMessage"
        '
        'gbSearch
        '
        resources.ApplyResources(Me.gbSearch, "gbSearch")
        Me.gbSearch.Controls.Add(Me.btnClear)
        Me.gbSearch.Controls.Add(Me.btnSearch)
        Me.gbSearch.Controls.Add(Me.txtName)
        Me.gbSearch.Controls.Add(Me.lblFormulaText)
        Me.gbSearch.Controls.Add(Me.txtDescription)
        Me.gbSearch.Controls.Add(Me.lblDescription)
        Me.gbSearch.Controls.Add(Me.txtFormulaText)
        Me.gbSearch.Controls.Add(Me.lblName)
        Me.gbSearch.Name = "gbSearch"
        Me.gbSearch.TabStop = False
        '
        'btnClear
        '
        resources.ApplyResources(Me.btnClear, "btnClear")
        Me.btnClear.Name = "btnClear"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'btnSearch
        '
        resources.ApplyResources(Me.btnSearch, "btnSearch")
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'txtName
        '
        resources.ApplyResources(Me.txtName, "txtName")
        Me.txtName.Name = "txtName"
        '
        'lblFormulaText
        '
        resources.ApplyResources(Me.lblFormulaText, "lblFormulaText")
        Me.lblFormulaText.Name = "lblFormulaText"
        '
        'txtDescription
        '
        resources.ApplyResources(Me.txtDescription, "txtDescription")
        Me.txtDescription.Name = "txtDescription"
        '
        'lblDescription
        '
        resources.ApplyResources(Me.lblDescription, "lblDescription")
        Me.lblDescription.Name = "lblDescription"
        '
        'txtFormulaText
        '
        resources.ApplyResources(Me.txtFormulaText, "txtFormulaText")
        Me.txtFormulaText.Name = "txtFormulaText"
        '
        'lblName
        '
        resources.ApplyResources(Me.lblName, "lblName")
        Me.lblName.Name = "lblName"
        '
        'dgData
        '
        resources.ApplyResources(Me.dgData, "dgData")
        Me.dgData.AllowUserToAddRows = False
        Me.dgData.AllowUserToDeleteRows = False
        Me.dgData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgData.Name = "dgData"
        Me.dgData.ReadOnly = True
        Me.dgData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnSelect
        '
        resources.ApplyResources(Me.btnSelect, "btnSelect")
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.UseVisualStyleBackColor = True
        '
        'ToolStrip1
        '
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnToolNewFolder, Me.btnToolRenameFolder, Me.btnToolDeleteFolder, Me.ToolStripSeparator1, Me.btnToolNewFormula, Me.btnToolEditFormula, Me.btnCloneFormula, Me.btnToolDeleteFormula, Me.ToolStripSeparator2, Me.btnToolCopyFormula, Me.btnToolPasteFormula, Me.ToolStripSeparator3, Me.btnToolFindDependancy, Me.ToolStripSeparator4, Me.btnActivateSearch, Me.btnActivateFolders})
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'btnToolNewFolder
        '
        resources.ApplyResources(Me.btnToolNewFolder, "btnToolNewFolder")
        Me.btnToolNewFolder.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnToolNewFolder.Name = "btnToolNewFolder"
        '
        'btnToolRenameFolder
        '
        resources.ApplyResources(Me.btnToolRenameFolder, "btnToolRenameFolder")
        Me.btnToolRenameFolder.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnToolRenameFolder.Name = "btnToolRenameFolder"
        '
        'btnToolDeleteFolder
        '
        resources.ApplyResources(Me.btnToolDeleteFolder, "btnToolDeleteFolder")
        Me.btnToolDeleteFolder.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnToolDeleteFolder.Name = "btnToolDeleteFolder"
        '
        'ToolStripSeparator1
        '
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'btnToolNewFormula
        '
        resources.ApplyResources(Me.btnToolNewFormula, "btnToolNewFormula")
        Me.btnToolNewFormula.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnToolNewFormula.Name = "btnToolNewFormula"
        '
        'btnToolEditFormula
        '
        resources.ApplyResources(Me.btnToolEditFormula, "btnToolEditFormula")
        Me.btnToolEditFormula.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnToolEditFormula.Name = "btnToolEditFormula"
        '
        'btnCloneFormula
        '
        resources.ApplyResources(Me.btnCloneFormula, "btnCloneFormula")
        Me.btnCloneFormula.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnCloneFormula.Name = "btnCloneFormula"
        '
        'btnToolDeleteFormula
        '
        resources.ApplyResources(Me.btnToolDeleteFormula, "btnToolDeleteFormula")
        Me.btnToolDeleteFormula.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnToolDeleteFormula.Name = "btnToolDeleteFormula"
        '
        'ToolStripSeparator2
        '
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'btnToolCopyFormula
        '
        resources.ApplyResources(Me.btnToolCopyFormula, "btnToolCopyFormula")
        Me.btnToolCopyFormula.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnToolCopyFormula.Name = "btnToolCopyFormula"
        '
        'btnToolPasteFormula
        '
        resources.ApplyResources(Me.btnToolPasteFormula, "btnToolPasteFormula")
        Me.btnToolPasteFormula.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnToolPasteFormula.Name = "btnToolPasteFormula"
        '
        'ToolStripSeparator3
        '
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        '
        'btnToolFindDependancy
        '
        resources.ApplyResources(Me.btnToolFindDependancy, "btnToolFindDependancy")
        Me.btnToolFindDependancy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnToolFindDependancy.Name = "btnToolFindDependancy"
        '
        'ToolStripSeparator4
        '
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        '
        'btnActivateSearch
        '
        resources.ApplyResources(Me.btnActivateSearch, "btnActivateSearch")
        Me.btnActivateSearch.Name = "btnActivateSearch"
        '
        'btnActivateFolders
        '
        resources.ApplyResources(Me.btnActivateFolders, "btnActivateFolders")
        Me.btnActivateFolders.Name = "btnActivateFolders"
        '
        'frmFormulaDefBrowser
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmFormulaDefBrowser"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.spcSearch_Grid.Panel1.ResumeLayout(False)
        Me.spcSearch_Grid.Panel2.ResumeLayout(False)
        Me.spcSearch_Grid.ResumeLayout(False)
        Me.gbSearch.ResumeLayout(False)
        Me.gbSearch.PerformLayout()
        CType(Me.dgData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents dgData As DataGridView
    Friend WithEvents folderTree As RKbaseControlLib.ctlFolderTree
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents SplitContainer2 As SplitContainer
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnSelect As Button
    Friend WithEvents btnToolNewFolder As ToolStripButton
    Friend WithEvents btnToolRenameFolder As ToolStripButton
    Friend WithEvents btnToolDeleteFolder As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents btnToolNewFormula As ToolStripButton
    Friend WithEvents btnToolEditFormula As ToolStripButton
    Friend WithEvents btnToolDeleteFormula As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents btnToolCopyFormula As ToolStripButton
    Friend WithEvents btnToolPasteFormula As ToolStripButton
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents spcSearch_Grid As SplitContainer
    Friend WithEvents btnClear As Button
    Friend WithEvents btnSearch As Button
    Friend WithEvents lblFormulaText As Label
    Friend WithEvents lblDescription As Label
    Friend WithEvents lblName As Label
    Friend WithEvents txtFormulaText As TextBox
    Friend WithEvents txtDescription As TextBox
    Friend WithEvents txtName As TextBox
    Friend WithEvents btnActivateFolders As ToolStripButton
    Friend WithEvents btnActivateSearch As ToolStripButton
    Friend WithEvents lblMessage As Label
    Friend WithEvents gbSearch As GroupBox
    Friend WithEvents btnToolFindDependancy As ToolStripButton
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents btnCloneFormula As ToolStripButton
End Class
