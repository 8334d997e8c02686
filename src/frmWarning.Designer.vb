<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWarning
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
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWarning))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnViewDetails = New System.Windows.Forms.ToolStripButton()
        Me.btnMarkAsNew = New System.Windows.Forms.ToolStripButton()
        Me.btnMarkAsRead = New System.Windows.Forms.ToolStripButton()
        Me.btnDelete = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnRefresh = New System.Windows.Forms.ToolStripButton()
        Me.dgWarnings = New RKbaseControlLib.RKbaseFilterGrid()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.dgWarnings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnViewDetails, Me.btnMarkAsNew, Me.btnMarkAsRead, Me.btnDelete, Me.ToolStripSeparator1, Me.btnRefresh})
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'btnViewDetails
        '
        resources.ApplyResources(Me.btnViewDetails, "btnViewDetails")
        Me.btnViewDetails.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnViewDetails.Name = "btnViewDetails"
        '
        'btnMarkAsNew
        '
        resources.ApplyResources(Me.btnMarkAsNew, "btnMarkAsNew")
        Me.btnMarkAsNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnMarkAsNew.Name = "btnMarkAsNew"
        '
        'btnMarkAsRead
        '
        resources.ApplyResources(Me.btnMarkAsRead, "btnMarkAsRead")
        Me.btnMarkAsRead.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnMarkAsRead.Name = "btnMarkAsRead"
        '
        'btnDelete
        '
        resources.ApplyResources(Me.btnDelete, "btnDelete")
        Me.btnDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnDelete.Name = "btnDelete"
        '
        'ToolStripSeparator1
        '
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'btnRefresh
        '
        resources.ApplyResources(Me.btnRefresh, "btnRefresh")
        Me.btnRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRefresh.Name = "btnRefresh"
        '
        'dgWarnings
        '
        Me.dgWarnings._Name = Nothing
        resources.ApplyResources(Me.dgWarnings, "dgWarnings")
        Me.dgWarnings.AllowPasteRows = False
        Me.dgWarnings.AllowUserToAddRows = False
        Me.dgWarnings.AllowUserToDeleteRows = False
        Me.dgWarnings.Caption = Nothing
        Me.dgWarnings.ChildGrid = Nothing
        Me.dgWarnings.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgWarnings.DBTable = Nothing
        Me.dgWarnings.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dgWarnings.EnabledInput = True
        Me.dgWarnings.Filter = Nothing
        Me.dgWarnings.IsChildGrid = False
        Me.dgWarnings.MasterGrid = Nothing
        Me.dgWarnings.MultiSelect = False
        Me.dgWarnings.Name = "dgWarnings"
        Me.dgWarnings.ParentHolder = Nothing
        Me.dgWarnings.ReadOnly = True
        Me.dgWarnings.RowTemplate.Height = 20
        Me.dgWarnings.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgWarnings.ShowCopyMenu = False
        Me.dgWarnings.SortFields = Nothing
        Me.dgWarnings.TabStop = False
        '
        'frmWarning
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.dgWarnings)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmWarning"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.dgWarnings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents btnViewDetails As ToolStripButton
    Friend WithEvents btnMarkAsNew As ToolStripButton
    Friend WithEvents btnMarkAsRead As ToolStripButton
    Friend WithEvents btnDelete As ToolStripButton
    Friend WithEvents btnRefresh As ToolStripButton
    Friend WithEvents dgWarnings As RKbaseControlLib.RKbaseFilterGrid
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
End Class
