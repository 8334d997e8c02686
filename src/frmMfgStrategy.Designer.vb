<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMfgStrategy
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
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.cboMfgLotStrategy = New System.Windows.Forms.ComboBox()
        Me.cboSetupCountStrategy = New System.Windows.Forms.ComboBox()
        Me.lblMfgLot = New System.Windows.Forms.Label()
        Me.lblSetupCount = New System.Windows.Forms.Label()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(150, 224)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "ОК"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(231, 224)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Отказ"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'cboMfgLotStrategy
        '
        Me.cboMfgLotStrategy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMfgLotStrategy.FormattingEnabled = True
        Me.cboMfgLotStrategy.Location = New System.Drawing.Point(16, 29)
        Me.cboMfgLotStrategy.Name = "cboMfgLotStrategy"
        Me.cboMfgLotStrategy.Size = New System.Drawing.Size(273, 21)
        Me.cboMfgLotStrategy.TabIndex = 2
        '
        'cboSetupCountStrategy
        '
        Me.cboSetupCountStrategy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSetupCountStrategy.FormattingEnabled = True
        Me.cboSetupCountStrategy.Location = New System.Drawing.Point(16, 81)
        Me.cboSetupCountStrategy.Name = "cboSetupCountStrategy"
        Me.cboSetupCountStrategy.Size = New System.Drawing.Size(273, 21)
        Me.cboSetupCountStrategy.TabIndex = 2
        '
        'lblMfgLot
        '
        Me.lblMfgLot.AutoSize = True
        Me.lblMfgLot.Location = New System.Drawing.Point(13, 13)
        Me.lblMfgLot.Name = "lblMfgLot"
        Me.lblMfgLot.Size = New System.Drawing.Size(216, 13)
        Me.lblMfgLot.TabIndex = 3
        Me.lblMfgLot.Text = "Производствена стратегия на партидите"
        '
        'lblSetupCount
        '
        Me.lblSetupCount.AutoSize = True
        Me.lblSetupCount.Location = New System.Drawing.Point(13, 65)
        Me.lblSetupCount.Name = "lblSetupCount"
        Me.lblSetupCount.Size = New System.Drawing.Size(282, 13)
        Me.lblSetupCount.TabIndex = 3
        Me.lblSetupCount.Text = "Производствена стратегия на бройките за настройка"
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.Location = New System.Drawing.Point(13, 126)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(236, 26)
        Me.lblInfo.TabIndex = 4
        Me.lblInfo.Text = "ВАЖНО!" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Сигурни ли сте че разбирате какво правите?"
        '
        'frmMfgStrategy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(318, 259)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.lblSetupCount)
        Me.Controls.Add(Me.lblMfgLot)
        Me.Controls.Add(Me.cboSetupCountStrategy)
        Me.Controls.Add(Me.cboMfgLotStrategy)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMfgStrategy"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Производствени стратегии"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cboMfgLotStrategy As System.Windows.Forms.ComboBox
    Friend WithEvents cboSetupCountStrategy As System.Windows.Forms.ComboBox
    Friend WithEvents lblMfgLot As System.Windows.Forms.Label
    Friend WithEvents lblSetupCount As System.Windows.Forms.Label
    Friend WithEvents lblInfo As System.Windows.Forms.Label
End Class
