<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFormulaUse
	Inherits System.Windows.Forms.Form

	'Форма переопределяет dispose для очистки списка компонентов.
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

	'Является обязательной для конструктора форм Windows Forms
	Private components As System.ComponentModel.IContainer

	'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
	'Для ее изменения используйте конструктор форм Windows Form.  
	'Не изменяйте ее в редакторе исходного кода.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFormulaUse))
Me.dgUsage = New RKbaseControlLib.RKbaseGrid()
Me.btnClose = New System.Windows.Forms.Button()
Me.btnSave = New System.Windows.Forms.Button()
Me.btnClone = New System.Windows.Forms.Button()
Me.lblWarning = New System.Windows.Forms.Label()
CType(Me.dgUsage,System.ComponentModel.ISupportInitialize).BeginInit
Me.SuspendLayout
'
'dgUsage
'
Me.dgUsage._Name = Nothing
Me.dgUsage.AccessibleDescription = Nothing
Me.dgUsage.AccessibleName = Nothing
Me.dgUsage.AllowPasteRows = false
Me.dgUsage.AllowUserToAddRows = false
Me.dgUsage.AllowUserToDeleteRows = false
resources.ApplyResources(Me.dgUsage, "dgUsage")
Me.dgUsage.BackgroundImage = Nothing
Me.dgUsage.ChildGrid = Nothing
Me.dgUsage.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
Me.dgUsage.DBTable = Nothing
Me.dgUsage.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
Me.dgUsage.EnabledInput = true
Me.dgUsage.Filter = Nothing
Me.dgUsage.Font = Nothing
Me.dgUsage.IsChildGrid = false
Me.dgUsage.MasterGrid = Nothing
Me.dgUsage.MultiSelect = false
Me.dgUsage.Name = "dgUsage"
Me.dgUsage.ParentHolder = Nothing
Me.dgUsage.ReadOnly = true
Me.dgUsage.RowTemplate.Height = 20
Me.dgUsage.ShowCopyMenu = false
Me.dgUsage.SortFields = Nothing
Me.dgUsage.TabStop = false
'
'btnClose
'
Me.btnClose.AccessibleDescription = Nothing
Me.btnClose.AccessibleName = Nothing
resources.ApplyResources(Me.btnClose, "btnClose")
Me.btnClose.BackgroundImage = Nothing
Me.btnClose.Font = Nothing
Me.btnClose.Name = "btnClose"
Me.btnClose.UseVisualStyleBackColor = true
'
'btnSave
'
Me.btnSave.AccessibleDescription = Nothing
Me.btnSave.AccessibleName = Nothing
resources.ApplyResources(Me.btnSave, "btnSave")
Me.btnSave.BackgroundImage = Nothing
Me.btnSave.ForeColor = System.Drawing.Color.Red
Me.btnSave.Name = "btnSave"
Me.btnSave.UseVisualStyleBackColor = true
'
'btnClone
'
Me.btnClone.AccessibleDescription = Nothing
Me.btnClone.AccessibleName = Nothing
resources.ApplyResources(Me.btnClone, "btnClone")
Me.btnClone.BackgroundImage = Nothing
Me.btnClone.Font = Nothing
Me.btnClone.Name = "btnClone"
Me.btnClone.UseVisualStyleBackColor = true
'
'lblWarning
'
Me.lblWarning.AccessibleDescription = Nothing
Me.lblWarning.AccessibleName = Nothing
resources.ApplyResources(Me.lblWarning, "lblWarning")
Me.lblWarning.ForeColor = System.Drawing.Color.Red
Me.lblWarning.Name = "lblWarning"
'
'frmFormulaUse
'
Me.AccessibleDescription = Nothing
Me.AccessibleName = Nothing
resources.ApplyResources(Me, "$this")
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
Me.BackgroundImage = Nothing
Me.Controls.Add(Me.lblWarning)
Me.Controls.Add(Me.btnClone)
Me.Controls.Add(Me.btnSave)
Me.Controls.Add(Me.btnClose)
Me.Controls.Add(Me.dgUsage)
Me.Font = Nothing
Me.Name = "frmFormulaUse"
CType(Me.dgUsage,System.ComponentModel.ISupportInitialize).EndInit
Me.ResumeLayout(false)
Me.PerformLayout

End Sub
	Friend WithEvents dgUsage As RKbaseControlLib.RKbaseGrid
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClone As System.Windows.Forms.Button
    Friend WithEvents lblWarning As System.Windows.Forms.Label

End Class
