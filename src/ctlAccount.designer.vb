<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlAccount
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlAccount))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblQtyCur = New System.Windows.Forms.Label()
        Me.lblBGN = New System.Windows.Forms.Label()
        Me.lblStartSaldo = New System.Windows.Forms.Label()
        Me.txtStartSaldoQty = New System.Windows.Forms.TextBox()
        Me.txtStartSaldoBGN = New System.Windows.Forms.TextBox()
        Me.lblDb1 = New System.Windows.Forms.Label()
        Me.lblDb2 = New System.Windows.Forms.Label()
        Me.txtDbQty = New System.Windows.Forms.TextBox()
        Me.txtDbBGN = New System.Windows.Forms.TextBox()
        Me.lblCr1 = New System.Windows.Forms.Label()
        Me.lblCr2 = New System.Windows.Forms.Label()
        Me.txtCrQty = New System.Windows.Forms.TextBox()
        Me.txtCrBGN = New System.Windows.Forms.TextBox()
        Me.lblEndSaldo = New System.Windows.Forms.Label()
        Me.txtEndSaldoQty = New System.Windows.Forms.TextBox()
        Me.txtEndSaldoBGN = New System.Windows.Forms.TextBox()
        Me.txtUnitCode = New System.Windows.Forms.Label()
        Me.txtBGN = New System.Windows.Forms.Label()
        Me.lblOborotDb = New System.Windows.Forms.Label()
        Me.lblOborotCr = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.lblQtyCur, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblBGN, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblStartSaldo, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.txtStartSaldoQty, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtStartSaldoBGN, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblDb1, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblDb2, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.txtDbQty, 3, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtDbBGN, 3, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblCr1, 4, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblCr2, 4, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.txtCrQty, 5, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtCrBGN, 5, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblEndSaldo, 7, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.txtEndSaldoQty, 7, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtEndSaldoBGN, 7, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.txtUnitCode, 8, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtBGN, 8, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblOborotDb, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblOborotCr, 5, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'lblQtyCur
        '
        resources.ApplyResources(Me.lblQtyCur, "lblQtyCur")
        Me.lblQtyCur.Name = "lblQtyCur"
        '
        'lblBGN
        '
        resources.ApplyResources(Me.lblBGN, "lblBGN")
        Me.lblBGN.Name = "lblBGN"
        '
        'lblStartSaldo
        '
        resources.ApplyResources(Me.lblStartSaldo, "lblStartSaldo")
        Me.lblStartSaldo.Name = "lblStartSaldo"
        '
        'txtStartSaldoQty
        '
        resources.ApplyResources(Me.txtStartSaldoQty, "txtStartSaldoQty")
        Me.txtStartSaldoQty.Name = "txtStartSaldoQty"
        Me.txtStartSaldoQty.ReadOnly = True
        '
        'txtStartSaldoBGN
        '
        resources.ApplyResources(Me.txtStartSaldoBGN, "txtStartSaldoBGN")
        Me.txtStartSaldoBGN.Name = "txtStartSaldoBGN"
        Me.txtStartSaldoBGN.ReadOnly = True
        '
        'lblDb1
        '
        resources.ApplyResources(Me.lblDb1, "lblDb1")
        Me.lblDb1.Name = "lblDb1"
        '
        'lblDb2
        '
        resources.ApplyResources(Me.lblDb2, "lblDb2")
        Me.lblDb2.Name = "lblDb2"
        '
        'txtDbQty
        '
        resources.ApplyResources(Me.txtDbQty, "txtDbQty")
        Me.txtDbQty.Name = "txtDbQty"
        Me.txtDbQty.ReadOnly = True
        '
        'txtDbBGN
        '
        resources.ApplyResources(Me.txtDbBGN, "txtDbBGN")
        Me.txtDbBGN.Name = "txtDbBGN"
        Me.txtDbBGN.ReadOnly = True
        '
        'lblCr1
        '
        resources.ApplyResources(Me.lblCr1, "lblCr1")
        Me.lblCr1.Name = "lblCr1"
        '
        'lblCr2
        '
        resources.ApplyResources(Me.lblCr2, "lblCr2")
        Me.lblCr2.Name = "lblCr2"
        '
        'txtCrQty
        '
        resources.ApplyResources(Me.txtCrQty, "txtCrQty")
        Me.txtCrQty.Name = "txtCrQty"
        Me.txtCrQty.ReadOnly = True
        '
        'txtCrBGN
        '
        resources.ApplyResources(Me.txtCrBGN, "txtCrBGN")
        Me.txtCrBGN.Name = "txtCrBGN"
        Me.txtCrBGN.ReadOnly = True
        '
        'lblEndSaldo
        '
        resources.ApplyResources(Me.lblEndSaldo, "lblEndSaldo")
        Me.lblEndSaldo.Name = "lblEndSaldo"
        '
        'txtEndSaldoQty
        '
        resources.ApplyResources(Me.txtEndSaldoQty, "txtEndSaldoQty")
        Me.txtEndSaldoQty.Name = "txtEndSaldoQty"
        Me.txtEndSaldoQty.ReadOnly = True
        '
        'txtEndSaldoBGN
        '
        resources.ApplyResources(Me.txtEndSaldoBGN, "txtEndSaldoBGN")
        Me.txtEndSaldoBGN.Name = "txtEndSaldoBGN"
        Me.txtEndSaldoBGN.ReadOnly = True
        '
        'txtUnitCode
        '
        resources.ApplyResources(Me.txtUnitCode, "txtUnitCode")
        Me.txtUnitCode.Name = "txtUnitCode"
        '
        'txtBGN
        '
        resources.ApplyResources(Me.txtBGN, "txtBGN")
        Me.txtBGN.Name = "txtBGN"
        '
        'lblOborotDb
        '
        resources.ApplyResources(Me.lblOborotDb, "lblOborotDb")
        Me.lblOborotDb.Name = "lblOborotDb"
        '
        'lblOborotCr
        '
        resources.ApplyResources(Me.lblOborotCr, "lblOborotCr")
        Me.lblOborotCr.Name = "lblOborotCr"
        '
        'ctlAccount
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "ctlAccount"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents lblQtyCur As Label
    Friend WithEvents lblBGN As Label
    Friend WithEvents lblStartSaldo As Label
    Friend WithEvents txtStartSaldoQty As TextBox
    Friend WithEvents txtStartSaldoBGN As TextBox
    Friend WithEvents lblDb1 As Label
    Friend WithEvents lblDb2 As Label
    Friend WithEvents txtDbQty As TextBox
    Friend WithEvents txtDbBGN As TextBox
    Friend WithEvents lblCr1 As Label
    Friend WithEvents lblCr2 As Label
    Friend WithEvents txtCrQty As TextBox
    Friend WithEvents txtCrBGN As TextBox
    Friend WithEvents lblEndSaldo As Label
    Friend WithEvents txtEndSaldoQty As TextBox
    Friend WithEvents txtEndSaldoBGN As TextBox
    Friend WithEvents txtUnitCode As Label
    Friend WithEvents txtBGN As Label
    Friend WithEvents lblOborotDb As Label
    Friend WithEvents lblOborotCr As Label
End Class
