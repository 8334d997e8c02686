<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEmployeeRights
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEmployeeRights))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnRemoveAll = New System.Windows.Forms.Button()
        Me.dgEmployees = New RKbaseControlLib.RKbaseGrid()
        CType(Me.dgEmployees, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnOK.Location = New System.Drawing.Point(491, 396)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "Запис"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(572, 396)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Отказ"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnRemoveAll
        '
        Me.btnRemoveAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRemoveAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnRemoveAll.ForeColor = System.Drawing.Color.Red
        Me.btnRemoveAll.Location = New System.Drawing.Point(12, 396)
        Me.btnRemoveAll.Name = "btnRemoveAll"
        Me.btnRemoveAll.Size = New System.Drawing.Size(155, 23)
        Me.btnRemoveAll.TabIndex = 3
        Me.btnRemoveAll.Text = "Премахни всички"
        Me.btnRemoveAll.UseVisualStyleBackColor = True
        '
        'dgEmployees
        '
        Me.dgEmployees._Name = Nothing
        Me.dgEmployees.AllowPasteRows = False
        Me.dgEmployees.AllowUserToAddRows = False
        Me.dgEmployees.AllowUserToDeleteRows = False
        Me.dgEmployees.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgEmployees.ChildGrid = Nothing
        Me.dgEmployees.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgEmployees.DBTable = Nothing
        Me.dgEmployees.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dgEmployees.EnabledInput = True
        Me.dgEmployees.Filter = Nothing
        Me.dgEmployees.IsChildGrid = False
        Me.dgEmployees.Location = New System.Drawing.Point(12, 12)
        Me.dgEmployees.MasterGrid = Nothing
        Me.dgEmployees.MultiSelect = False
        Me.dgEmployees.Name = "dgEmployees"
        Me.dgEmployees.ParentHolder = Nothing
        Me.dgEmployees.RowHeadersWidth = 30
        Me.dgEmployees.RowTemplate.Height = 20
        Me.dgEmployees.ShowCopyMenu = False
        Me.dgEmployees.Size = New System.Drawing.Size(635, 378)
        Me.dgEmployees.SortFields = Nothing
        Me.dgEmployees.TabIndex = 4
        '
        'frmEmployeeRights
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(659, 424)
        Me.Controls.Add(Me.dgEmployees)
        Me.Controls.Add(Me.btnRemoveAll)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmEmployeeRights"
        Me.Text = "Права за редактиране"
        CType(Me.dgEmployees, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnRemoveAll As Button
    Friend WithEvents dgEmployees As RKbaseControlLib.RKbaseGrid
End Class
