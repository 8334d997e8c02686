<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMeasure
	Inherits System.Windows.Forms.Form

	'Форма за измерване

	'Форма играе ролята на обвивка за клас SerialPort, предоставя само UI за управление на серийния порт без да променя нито алгоритмите за работа с него, нито настройките
	'В последствие би могла да далее да играе ролята на обвивка за драйвери за устойствата (напр. кантара) за които се грижим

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
		Me.txtReading = New System.Windows.Forms.TextBox()
		Me.btnOK = New System.Windows.Forms.Button()
		Me.SuspendLayout()
		'
		'txtReading
		'
		Me.txtReading.Font = New System.Drawing.Font("Microsoft Sans Serif", 36.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.txtReading.Location = New System.Drawing.Point(12, 40)
		Me.txtReading.Name = "txtReading"
		Me.txtReading.ReadOnly = True
		Me.txtReading.Size = New System.Drawing.Size(390, 62)
		Me.txtReading.TabIndex = 0
		Me.txtReading.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
		'
		'btnOK
		'
		Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.btnOK.Location = New System.Drawing.Point(12, 126)
		Me.btnOK.Name = "btnOK"
		Me.btnOK.Size = New System.Drawing.Size(390, 35)
		Me.btnOK.TabIndex = 1
		Me.btnOK.Text = "OK"
		Me.btnOK.UseVisualStyleBackColor = True
		'
		'frmMeasure
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(414, 173)
		Me.Controls.Add(Me.btnOK)
		Me.Controls.Add(Me.txtReading)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
		Me.Name = "frmMeasure"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Измерване"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents txtReading As System.Windows.Forms.TextBox
	Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
