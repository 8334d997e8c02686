<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFolderEditor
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFolderEditor))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnToolAdd = New System.Windows.Forms.ToolStripButton()
        Me.btnToolEdit = New System.Windows.Forms.ToolStripButton()
        Me.btnToolDelete = New System.Windows.Forms.ToolStripButton()
        Me.cboTables = New System.Windows.Forms.ComboBox()
        Me.treeFolder = New RKbaseControlLib.ctlFolderTree()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnToolAdd, Me.btnToolEdit, Me.btnToolDelete})
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'btnToolAdd
        '
        Me.btnToolAdd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.btnToolAdd, "btnToolAdd")
        Me.btnToolAdd.Name = "btnToolAdd"
        '
        'btnToolEdit
        '
        Me.btnToolEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.btnToolEdit, "btnToolEdit")
        Me.btnToolEdit.Name = "btnToolEdit"
        '
        'btnToolDelete
        '
        Me.btnToolDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.btnToolDelete, "btnToolDelete")
        Me.btnToolDelete.Name = "btnToolDelete"
        '
        'cboTables
        '
        resources.ApplyResources(Me.cboTables, "cboTables")
        Me.cboTables.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTables.FormattingEnabled = True
        Me.cboTables.Name = "cboTables"
        '
        'treeFolder
        '
        resources.ApplyResources(Me.treeFolder, "treeFolder")
        Me.treeFolder.HideSelection = False
        Me.treeFolder.Name = "treeFolder"
        '
        'frmFolderEditor
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.treeFolder)
        Me.Controls.Add(Me.cboTables)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmFolderEditor"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnToolAdd As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnToolEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnToolDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents cboTables As System.Windows.Forms.ComboBox
    Friend WithEvents treeFolder As RKbaseControlLib.ctlFolderTree
End Class
