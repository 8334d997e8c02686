<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPORequest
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
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.grPORequests = New RKbaseControlLib.RKbaseFilterGrid()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.dpDueDate = New RKbaseControlLib.RKbaseDatePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.grPORequests, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnRemove
        '
        Me.btnRemove.ForeColor = System.Drawing.Color.Red
        Me.btnRemove.Location = New System.Drawing.Point(12, 6)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(75, 23)
        Me.btnRemove.TabIndex = 3
        Me.btnRemove.Text = "Премахни"
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'grPORequests
        '
        Me.grPORequests._Name = Nothing
        Me.grPORequests.AllowPasteRows = False
        Me.grPORequests.AllowUserToAddRows = False
        Me.grPORequests.AllowUserToDeleteRows = False
        Me.grPORequests.Caption = Nothing
        Me.grPORequests.ChildGrid = Nothing
        Me.grPORequests.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grPORequests.DBTable = Nothing
        Me.grPORequests.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grPORequests.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.grPORequests.EnabledInput = True
        Me.grPORequests.Filter = Nothing
        Me.grPORequests.IsChildGrid = False
        Me.grPORequests.Location = New System.Drawing.Point(0, 0)
        Me.grPORequests.MasterGrid = Nothing
        Me.grPORequests.MultiSelect = False
        Me.grPORequests.Name = "grPORequests"
        Me.grPORequests.ParentHolder = Nothing
        Me.grPORequests.ReadOnly = True
        Me.grPORequests.RowHeadersWidth = 30
        Me.grPORequests.RowTemplate.Height = 20
        Me.grPORequests.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grPORequests.ShowCopyMenu = False
        Me.grPORequests.Size = New System.Drawing.Size(706, 411)
        Me.grPORequests.SortFields = Nothing
        Me.grPORequests.TabIndex = 0
        Me.grPORequests.TabStop = False
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(619, 6)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Отказ"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.grPORequests)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.dpDueDate)
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnRemove)
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnCancel)
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnAdd)
        Me.SplitContainer1.Size = New System.Drawing.Size(706, 456)
        Me.SplitContainer1.SplitterDistance = 411
        Me.SplitContainer1.TabIndex = 1
        Me.SplitContainer1.TabStop = False
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.Location = New System.Drawing.Point(538, 6)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(75, 23)
        Me.btnAdd.TabIndex = 1
        Me.btnAdd.Text = "Добави"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'dpDueDate
        '
        Me.dpDueDate._Name = Nothing
        Me.dpDueDate.BackColor = System.Drawing.SystemColors.Window
        Me.dpDueDate.BlockInvalidInput = True
        Me.dpDueDate.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dpDueDate.Caption = Nothing
        Me.dpDueDate.ColorValidationStr = Nothing
        Me.dpDueDate.CommonValidationStr = Nothing
        Me.dpDueDate.ConfirmMode = False
        Me.dpDueDate.DataField = Nothing
        Me.dpDueDate.DBTable = Nothing
        Me.dpDueDate.EditingControlDataGridView = Nothing
        Me.dpDueDate.EditingControlFormattedValue = CType("", Object)
        Me.dpDueDate.EditingControlRowIndex = 0
        Me.dpDueDate.EditingControlValueChanged = False
        Me.dpDueDate.EditOnlyOnNew = False
        Me.dpDueDate.EnterJump = True
        Me.dpDueDate.JumpToElem = Nothing
        Me.dpDueDate.JumpValidationStr = Nothing
        Me.dpDueDate.Location = New System.Drawing.Point(228, 7)
        Me.dpDueDate.MandatoryEntry = False
        Me.dpDueDate.MaximumSize = New System.Drawing.Size(200, 30)
        Me.dpDueDate.MaxValidDate = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.dpDueDate.MinValidDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.dpDueDate.Name = "dpDueDate"
        Me.dpDueDate.OldValue = Nothing
        Me.dpDueDate.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.dpDueDate.ParentCell = Nothing
        Me.dpDueDate.ParentGrid = Nothing
        Me.dpDueDate.ParentHolder = Nothing
        Me.dpDueDate.ReadOnly = False
        Me.dpDueDate.Size = New System.Drawing.Size(95, 20)
        Me.dpDueDate.StatusMessage = Nothing
        Me.dpDueDate.SuspendValueChanged = False
        Me.dpDueDate.TabIndex = 4
        Me.dpDueDate.TimeMode = False
        Me.dpDueDate.TitlePlacement = Global.RKbaseControlLib.TitlePlaceTypes.ptpNone
        Me.dpDueDate.ToColor = Nothing
        Me.dpDueDate.ValidationMsg = Nothing
        Me.dpDueDate.Value = New Date(CType(0, Long))
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(121, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(101, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Дата за доставка:"
        '
        'frmPORequest
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(706, 456)
        Me.Controls.Add(Me.SplitContainer1)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(714, 490)
        Me.Name = "frmPORequest"
        Me.ShowIcon = False
        Me.Text = "Добави от искания"
        CType(Me.grPORequests, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnRemove As Button
    Friend WithEvents grPORequests As RKbaseControlLib.RKbaseFilterGrid
    Friend WithEvents btnCancel As Button
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents btnAdd As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents dpDueDate As RKbaseControlLib.RKbaseDatePicker
End Class
