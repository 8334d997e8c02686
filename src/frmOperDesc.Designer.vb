<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOperDesc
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOperDesc))
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtSetupQual = New System.Windows.Forms.TextBox()
        Me.txtOperQual = New System.Windows.Forms.TextBox()
        Me.txtOperDescription = New System.Windows.Forms.RichTextBox()
        Me.lblOperNumber = New System.Windows.Forms.Label()
        Me.txtOperNumber = New System.Windows.Forms.TextBox()
        Me.txtOperationName = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.lblOperName = New System.Windows.Forms.Label()
        Me.lblOperDescription = New System.Windows.Forms.Label()
        Me.txtFolder = New System.Windows.Forms.TextBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label20
        '
        Me.Label20.AccessibleDescription = Nothing
        Me.Label20.AccessibleName = Nothing
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.Font = Nothing
        Me.Label20.Name = "Label20"
        '
        'txtSetupQual
        '
        Me.txtSetupQual.AccessibleDescription = Nothing
        Me.txtSetupQual.AccessibleName = Nothing
        resources.ApplyResources(Me.txtSetupQual, "txtSetupQual")
        Me.txtSetupQual.BackColor = System.Drawing.SystemColors.Window
        Me.txtSetupQual.BackgroundImage = Nothing
        Me.txtSetupQual.Font = Nothing
        Me.txtSetupQual.Name = "txtSetupQual"
        Me.txtSetupQual.ReadOnly = True
        '
        'txtOperQual
        '
        Me.txtOperQual.AccessibleDescription = Nothing
        Me.txtOperQual.AccessibleName = Nothing
        resources.ApplyResources(Me.txtOperQual, "txtOperQual")
        Me.txtOperQual.BackColor = System.Drawing.SystemColors.Window
        Me.txtOperQual.BackgroundImage = Nothing
        Me.txtOperQual.Font = Nothing
        Me.txtOperQual.Name = "txtOperQual"
        Me.txtOperQual.ReadOnly = True
        '
        'txtOperDescription
        '
        Me.txtOperDescription.AccessibleDescription = Nothing
        Me.txtOperDescription.AccessibleName = Nothing
        resources.ApplyResources(Me.txtOperDescription, "txtOperDescription")
        Me.txtOperDescription.BackColor = System.Drawing.SystemColors.Window
        Me.txtOperDescription.BackgroundImage = Nothing
        Me.txtOperDescription.Font = Nothing
        Me.txtOperDescription.Name = "txtOperDescription"
        Me.txtOperDescription.ReadOnly = True
        '
        'lblOperNumber
        '
        Me.lblOperNumber.AccessibleDescription = Nothing
        Me.lblOperNumber.AccessibleName = Nothing
        resources.ApplyResources(Me.lblOperNumber, "lblOperNumber")
        Me.lblOperNumber.Font = Nothing
        Me.lblOperNumber.Name = "lblOperNumber"
        '
        'txtOperNumber
        '
        Me.txtOperNumber.AccessibleDescription = Nothing
        Me.txtOperNumber.AccessibleName = Nothing
        resources.ApplyResources(Me.txtOperNumber, "txtOperNumber")
        Me.txtOperNumber.BackColor = System.Drawing.SystemColors.Window
        Me.txtOperNumber.BackgroundImage = Nothing
        Me.txtOperNumber.Font = Nothing
        Me.txtOperNumber.Name = "txtOperNumber"
        Me.txtOperNumber.ReadOnly = True
        '
        'txtOperationName
        '
        Me.txtOperationName.AccessibleDescription = Nothing
        Me.txtOperationName.AccessibleName = Nothing
        resources.ApplyResources(Me.txtOperationName, "txtOperationName")
        Me.txtOperationName.BackColor = System.Drawing.SystemColors.Window
        Me.txtOperationName.BackgroundImage = Nothing
        Me.txtOperationName.Font = Nothing
        Me.txtOperationName.Name = "txtOperationName"
        Me.txtOperationName.ReadOnly = True
        '
        'Label16
        '
        Me.Label16.AccessibleDescription = Nothing
        Me.Label16.AccessibleName = Nothing
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Font = Nothing
        Me.Label16.Name = "Label16"
        '
        'Label15
        '
        Me.Label15.AccessibleDescription = Nothing
        Me.Label15.AccessibleName = Nothing
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Font = Nothing
        Me.Label15.Name = "Label15"
        '
        'lblOperName
        '
        Me.lblOperName.AccessibleDescription = Nothing
        Me.lblOperName.AccessibleName = Nothing
        resources.ApplyResources(Me.lblOperName, "lblOperName")
        Me.lblOperName.Font = Nothing
        Me.lblOperName.Name = "lblOperName"
        '
        'lblOperDescription
        '
        Me.lblOperDescription.AccessibleDescription = Nothing
        Me.lblOperDescription.AccessibleName = Nothing
        resources.ApplyResources(Me.lblOperDescription, "lblOperDescription")
        Me.lblOperDescription.Font = Nothing
        Me.lblOperDescription.Name = "lblOperDescription"
        '
        'txtFolder
        '
        Me.txtFolder.AccessibleDescription = Nothing
        Me.txtFolder.AccessibleName = Nothing
        resources.ApplyResources(Me.txtFolder, "txtFolder")
        Me.txtFolder.BackColor = System.Drawing.SystemColors.Window
        Me.txtFolder.BackgroundImage = Nothing
        Me.txtFolder.Font = Nothing
        Me.txtFolder.Name = "txtFolder"
        Me.txtFolder.ReadOnly = True
        '
        'btnClose
        '
        Me.btnClose.AccessibleDescription = Nothing
        Me.btnClose.AccessibleName = Nothing
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.BackgroundImage = Nothing
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Font = Nothing
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmOperDesc
        '
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = Nothing
        Me.CancelButton = Me.btnClose
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.txtSetupQual)
        Me.Controls.Add(Me.txtOperQual)
        Me.Controls.Add(Me.txtOperDescription)
        Me.Controls.Add(Me.lblOperNumber)
        Me.Controls.Add(Me.txtOperNumber)
        Me.Controls.Add(Me.txtFolder)
        Me.Controls.Add(Me.txtOperationName)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.lblOperName)
        Me.Controls.Add(Me.lblOperDescription)
        Me.Font = Nothing
        Me.Icon = Nothing
        Me.Name = "frmOperDesc"
        Me.ShowIcon = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents txtSetupQual As System.Windows.Forms.TextBox
    Friend WithEvents txtOperQual As System.Windows.Forms.TextBox
    Friend WithEvents txtOperDescription As System.Windows.Forms.RichTextBox
    Friend WithEvents lblOperNumber As System.Windows.Forms.Label
    Friend WithEvents txtOperNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtOperationName As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lblOperName As System.Windows.Forms.Label
    Friend WithEvents lblOperDescription As System.Windows.Forms.Label
    Friend WithEvents txtFolder As System.Windows.Forms.TextBox
    Friend WithEvents btnClose As Button
End Class
