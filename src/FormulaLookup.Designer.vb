<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormulaLookup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormulaLookup))
        Me.btnFormulaMenu = New System.Windows.Forms.Button()
        Me.txtFormula = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmFormula = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuViewFormula = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuChoseFormula = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditFormula = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRemoveFormula = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuCopyFormula = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPasteFormula = New System.Windows.Forms.ToolStripMenuItem()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmFormula.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnFormulaMenu
        '
        Me.btnFormulaMenu.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.btnFormulaMenu, "btnFormulaMenu")
        Me.btnFormulaMenu.Name = "btnFormulaMenu"
        Me.btnFormulaMenu.UseVisualStyleBackColor = False
        '
        'txtFormula
        '
        Me.txtFormula.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtFormula, "txtFormula")
        Me.txtFormula.Name = "txtFormula"
        Me.txtFormula.ReadOnly = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutomaticDelay = 250
        '
        'cmFormula
        '
        Me.cmFormula.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuViewFormula, Me.ToolStripSeparator2, Me.mnuChoseFormula, Me.mnuEditFormula, Me.mnuRemoveFormula, Me.ToolStripSeparator1, Me.mnuCopyFormula, Me.mnuPasteFormula})
        Me.cmFormula.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.cmFormula, "cmFormula")
        '
        'mnuViewFormula
        '
        resources.ApplyResources(Me.mnuViewFormula, "mnuViewFormula")
        Me.mnuViewFormula.Name = "mnuViewFormula"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'mnuChoseFormula
        '
        resources.ApplyResources(Me.mnuChoseFormula, "mnuChoseFormula")
        Me.mnuChoseFormula.Name = "mnuChoseFormula"
        '
        'mnuEditFormula
        '
        resources.ApplyResources(Me.mnuEditFormula, "mnuEditFormula")
        Me.mnuEditFormula.Name = "mnuEditFormula"
        '
        'mnuRemoveFormula
        '
        resources.ApplyResources(Me.mnuRemoveFormula, "mnuRemoveFormula")
        Me.mnuRemoveFormula.Name = "mnuRemoveFormula"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'mnuCopyFormula
        '
        resources.ApplyResources(Me.mnuCopyFormula, "mnuCopyFormula")
        Me.mnuCopyFormula.Name = "mnuCopyFormula"
        '
        'mnuPasteFormula
        '
        resources.ApplyResources(Me.mnuPasteFormula, "mnuPasteFormula")
        Me.mnuPasteFormula.Name = "mnuPasteFormula"
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.txtFormula, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnFormulaMenu, 1, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'FormulaLookup
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.MinimumSize = New System.Drawing.Size(100, 25)
        Me.Name = "FormulaLookup"
        Me.cmFormula.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnFormulaMenu As System.Windows.Forms.Button
    Friend WithEvents txtFormula As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmFormula As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuChoseFormula As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditFormula As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRemoveFormula As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopyFormula As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPasteFormula As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuViewFormula As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
End Class
