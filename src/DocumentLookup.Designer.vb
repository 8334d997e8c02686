<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DocumentLookup
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DocumentLookup))
        Me.btnDocumentMenu = New System.Windows.Forms.Button()
        Me.txtDocument = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmDocument = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuViewDocument = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuChoseDocument = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnUploadFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnSelectDocument = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditDocument = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRemoveDocument = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuCopyDocument = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPasteDocument = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmDocument.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnDocumentMenu
        '
        resources.ApplyResources(Me.btnDocumentMenu, "btnDocumentMenu")
        Me.btnDocumentMenu.Name = "btnDocumentMenu"
        Me.ToolTip1.SetToolTip(Me.btnDocumentMenu, resources.GetString("btnDocumentMenu.ToolTip"))
        Me.btnDocumentMenu.UseVisualStyleBackColor = True
        '
        'txtDocument
        '
        resources.ApplyResources(Me.txtDocument, "txtDocument")
        Me.txtDocument.BackColor = System.Drawing.SystemColors.Control
        Me.txtDocument.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.txtDocument.Name = "txtDocument"
        Me.ToolTip1.SetToolTip(Me.txtDocument, resources.GetString("txtDocument.ToolTip"))
        '
        'ToolTip1
        '
        Me.ToolTip1.AutomaticDelay = 250
        '
        'cmDocument
        '
        resources.ApplyResources(Me.cmDocument, "cmDocument")
        Me.cmDocument.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuViewDocument, Me.ToolStripSeparator2, Me.mnuChoseDocument, Me.mnuEditDocument, Me.mnuRemoveDocument, Me.ToolStripSeparator1, Me.mnuCopyDocument, Me.mnuPasteDocument})
        Me.cmDocument.Name = "ContextMenuStrip1"
        Me.ToolTip1.SetToolTip(Me.cmDocument, resources.GetString("cmDocument.ToolTip"))
        '
        'mnuViewDocument
        '
        resources.ApplyResources(Me.mnuViewDocument, "mnuViewDocument")
        Me.mnuViewDocument.Name = "mnuViewDocument"
        '
        'ToolStripSeparator2
        '
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'mnuChoseDocument
        '
        resources.ApplyResources(Me.mnuChoseDocument, "mnuChoseDocument")
        Me.mnuChoseDocument.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnUploadFile, Me.btnSelectDocument})
        Me.mnuChoseDocument.Name = "mnuChoseDocument"
        '
        'btnUploadFile
        '
        resources.ApplyResources(Me.btnUploadFile, "btnUploadFile")
        Me.btnUploadFile.Name = "btnUploadFile"
        '
        'btnSelectDocument
        '
        resources.ApplyResources(Me.btnSelectDocument, "btnSelectDocument")
        Me.btnSelectDocument.Name = "btnSelectDocument"
        '
        'mnuEditDocument
        '
        resources.ApplyResources(Me.mnuEditDocument, "mnuEditDocument")
        Me.mnuEditDocument.Name = "mnuEditDocument"
        '
        'mnuRemoveDocument
        '
        resources.ApplyResources(Me.mnuRemoveDocument, "mnuRemoveDocument")
        Me.mnuRemoveDocument.Name = "mnuRemoveDocument"
        '
        'ToolStripSeparator1
        '
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'mnuCopyDocument
        '
        resources.ApplyResources(Me.mnuCopyDocument, "mnuCopyDocument")
        Me.mnuCopyDocument.Name = "mnuCopyDocument"
        '
        'mnuPasteDocument
        '
        resources.ApplyResources(Me.mnuPasteDocument, "mnuPasteDocument")
        Me.mnuPasteDocument.Name = "mnuPasteDocument"
        '
        'DocumentLookup
        '
        resources.ApplyResources(Me, "$this")
        Me.AllowDrop = True
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtDocument)
        Me.Controls.Add(Me.btnDocumentMenu)
        Me.MinimumSize = New System.Drawing.Size(100, 25)
        Me.Name = "DocumentLookup"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.cmDocument.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnDocumentMenu As System.Windows.Forms.Button
    Friend WithEvents txtDocument As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmDocument As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuChoseDocument As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditDocument As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRemoveDocument As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopyDocument As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPasteDocument As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuViewDocument As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnSelectDocument As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnUploadFile As System.Windows.Forms.ToolStripMenuItem

End Class
