<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDimBegSldCorrection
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
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.txtDate = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtQtyNew = New System.Windows.Forms.TextBox()
        Me.txtQtyOld = New System.Windows.Forms.TextBox()
        Me.txtAmtOld = New System.Windows.Forms.TextBox()
        Me.txtAmtNew = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtUnit = New System.Windows.Forms.TextBox()
        Me.lkpDim = New RKbaseControlLib.DimensionLookup()
        Me.lkpAccKey = New RKbaseControlLib.RKbaseLookupM()
        Me.dgDim = New RKbaseControlLib.RKbaseGrid()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.txtPrice = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtEntityID = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        CType(Me.dgDim, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(489, 450)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "Запис"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(583, 450)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Отказ"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'txtDate
        '
        Me.txtDate.Location = New System.Drawing.Point(106, 12)
        Me.txtDate.Name = "txtDate"
        Me.txtDate.ReadOnly = True
        Me.txtDate.Size = New System.Drawing.Size(90, 20)
        Me.txtDate.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(70, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(33, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Дата"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(205, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Сч. сметка"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(38, 41)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(65, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Измерения"
        '
        'txtQtyNew
        '
        Me.txtQtyNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtQtyNew.Location = New System.Drawing.Point(106, 98)
        Me.txtQtyNew.Name = "txtQtyNew"
        Me.txtQtyNew.Size = New System.Drawing.Size(90, 20)
        Me.txtQtyNew.TabIndex = 1
        Me.txtQtyNew.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtQtyOld
        '
        Me.txtQtyOld.Location = New System.Drawing.Point(202, 98)
        Me.txtQtyOld.Name = "txtQtyOld"
        Me.txtQtyOld.ReadOnly = True
        Me.txtQtyOld.Size = New System.Drawing.Size(90, 20)
        Me.txtQtyOld.TabIndex = 7
        Me.txtQtyOld.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtAmtOld
        '
        Me.txtAmtOld.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAmtOld.Location = New System.Drawing.Point(456, 98)
        Me.txtAmtOld.Name = "txtAmtOld"
        Me.txtAmtOld.ReadOnly = True
        Me.txtAmtOld.Size = New System.Drawing.Size(90, 20)
        Me.txtAmtOld.TabIndex = 9
        Me.txtAmtOld.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtAmtNew
        '
        Me.txtAmtNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAmtNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtAmtNew.Location = New System.Drawing.Point(360, 98)
        Me.txtAmtNew.Name = "txtAmtNew"
        Me.txtAmtNew.ReadOnly = True
        Me.txtAmtNew.Size = New System.Drawing.Size(90, 20)
        Me.txtAmtNew.TabIndex = 2
        Me.txtAmtNew.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(38, 101)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(66, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Количество"
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(300, 101)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(54, 13)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Стойност"
        '
        'txtUnit
        '
        Me.txtUnit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUnit.Location = New System.Drawing.Point(400, 12)
        Me.txtUnit.Name = "txtUnit"
        Me.txtUnit.ReadOnly = True
        Me.txtUnit.Size = New System.Drawing.Size(67, 20)
        Me.txtUnit.TabIndex = 5
        '
        'lkpDim
        '
        Me.lkpDim._Name = Nothing
        Me.lkpDim.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lkpDim.Attributes = Nothing
        Me.lkpDim.AutoSize = True
        Me.lkpDim.BindingText = Nothing
        Me.lkpDim.Caption = Nothing
        Me.lkpDim.ColorValidationStr = Nothing
        Me.lkpDim.CommonValidationStr = Nothing
        Me.lkpDim.DataField = Nothing
        Me.lkpDim.DBTable = Nothing
        Me.lkpDim.EditOnlyOnNew = False
        Me.lkpDim.EnabledInput = True
        Me.lkpDim.EnterJump = False
        Me.lkpDim.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.lkpDim.JumpToElem = Nothing
        Me.lkpDim.JumpValidationStr = Nothing
        Me.lkpDim.Location = New System.Drawing.Point(106, 35)
        Me.lkpDim.MandatoryEntry = False
        Me.lkpDim.Margin = New System.Windows.Forms.Padding(0)
        Me.lkpDim.MinimumSize = New System.Drawing.Size(100, 25)
        Me.lkpDim.Name = "lkpDim"
        Me.lkpDim.OldValue = Nothing
        Me.lkpDim.ParentCell = Nothing
        Me.lkpDim.ParentHolder = Nothing
        Me.lkpDim.ReadOnly = False
        Me.lkpDim.Size = New System.Drawing.Size(569, 56)
        Me.lkpDim.StatusMessage = Nothing
        Me.lkpDim.TabIndex = 3
        Me.lkpDim.TitlePlacement = RKbaseControlLib.LabelAreaStyle.Left
        Me.lkpDim.ToColor = Nothing
        Me.lkpDim.ValidationMsg = Nothing
        '
        'lkpAccKey
        '
        Me.lkpAccKey._Name = "lkpAccKey"
        Me.lkpAccKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lkpAccKey.BoundColumn = ""
        Me.lkpAccKey.CancelFlag = False
        Me.lkpAccKey.Caption = "Разпр. разходи"
        Me.lkpAccKey.ChangeDataOnSelection = False
        Me.lkpAccKey.ColorValidationStr = ""
        Me.lkpAccKey.ColumnHeaders = Nothing
        Me.lkpAccKey.ColumnsFormat = ""
        Me.lkpAccKey.CommonValidationStr = Nothing
        Me.lkpAccKey.Conn = Nothing
        Me.lkpAccKey.CustomParams = Nothing
        Me.lkpAccKey.DataField = "ExpDistribAccKey"
        Me.lkpAccKey.DBTable = "Company"
        Me.lkpAccKey.DisplayedFields = ""
        Me.lkpAccKey.DropDownOnly = False
        Me.lkpAccKey.EditingControlDataGridView = Nothing
        Me.lkpAccKey.EditingControlFormattedValue = ""
        Me.lkpAccKey.EditingControlRowIndex = 0
        Me.lkpAccKey.EditingControlValueChanged = False
        Me.lkpAccKey.EditOnlyOnNew = False
        Me.lkpAccKey.EditView = Nothing
        Me.lkpAccKey.EnabledOnlyOnFilter = False
        Me.lkpAccKey.EnterJump = True
        Me.lkpAccKey.EVInputFields = Nothing
        Me.lkpAccKey.EVInputKeyField = Nothing
        Me.lkpAccKey.EVOutputFields = Nothing
        Me.lkpAccKey.Filter = Nothing
        Me.lkpAccKey.FilterDelegate = Nothing
        Me.lkpAccKey.JumpToElem = ""
        Me.lkpAccKey.JumpValidationStr = ""
        Me.lkpAccKey.Location = New System.Drawing.Point(273, 12)
        Me.lkpAccKey.MandatoryEntry = False
        Me.lkpAccKey.Mask = ""
        Me.lkpAccKey.Mode = RKbaseControlLib.LookupModes.Validation
        Me.lkpAccKey.Name = "lkpAccKey"
        Me.lkpAccKey.NodeTypeField = Nothing
        Me.lkpAccKey.OldValue = Nothing
        Me.lkpAccKey.OleDbConn = Nothing
        Me.lkpAccKey.ParentCell = Nothing
        Me.lkpAccKey.ParentChildRelation = ""
        Me.lkpAccKey.ParentColumn = Nothing
        Me.lkpAccKey.ParentHolder = Nothing
        Me.lkpAccKey.ReadOnly = False
        Me.lkpAccKey.RemoveNonDigits = True
        Me.lkpAccKey.RowMember = ""
        Me.lkpAccKey.Size = New System.Drawing.Size(121, 20)
        Me.lkpAccKey.SortDesc = False
        Me.lkpAccKey.StatusMessage = ""
        Me.lkpAccKey.SuspendValueChanged = False
        Me.lkpAccKey.TabIndex = 0
        Me.lkpAccKey.TableRowMember = Nothing
        Me.lkpAccKey.TagColumn = Nothing
        Me.lkpAccKey.TitlePlacement = RKbaseControlLib.LabelAreaStyle.Top
        Me.lkpAccKey.ToColor = ""
        Me.lkpAccKey.ValidateCache = Nothing
        Me.lkpAccKey.ValidationMsg = Nothing
        Me.lkpAccKey.ValidValueCheck = True
        Me.lkpAccKey.Value2 = Nothing
        Me.lkpAccKey.ValueCheck = True
        '
        'dgDim
        '
        Me.dgDim._Name = Nothing
        Me.dgDim.AllowPasteRows = False
        Me.dgDim.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgDim.Caption = Nothing
        Me.dgDim.ChildGrid = Nothing
        Me.dgDim.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgDim.DBTable = Nothing
        Me.dgDim.EnabledInput = True
        Me.dgDim.Filter = Nothing
        Me.dgDim.IsChildGrid = False
        Me.dgDim.Location = New System.Drawing.Point(12, 136)
        Me.dgDim.MasterGrid = Nothing
        Me.dgDim.Name = "dgDim"
        Me.dgDim.ParentHolder = Nothing
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle15.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgDim.RowHeadersDefaultCellStyle = DataGridViewCellStyle15
        Me.dgDim.ShowCopyMenu = False
        Me.dgDim.ShowRowHeaderNumbers = False
        Me.dgDim.ShowSummaryTooltip = False
        Me.dgDim.Size = New System.Drawing.Size(663, 286)
        Me.dgDim.SortFields = Nothing
        Me.dgDim.TabIndex = 3
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.Location = New System.Drawing.Point(12, 450)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(102, 23)
        Me.btnAdd.TabIndex = 87
        Me.btnAdd.Text = "Добави нов"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'txtPrice
        '
        Me.txtPrice.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPrice.Location = New System.Drawing.Point(610, 98)
        Me.txtPrice.Name = "txtPrice"
        Me.txtPrice.ReadOnly = True
        Me.txtPrice.Size = New System.Drawing.Size(65, 20)
        Me.txtPrice.TabIndex = 9
        Me.txtPrice.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(559, 101)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(45, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Ед. ст-т"
        '
        'txtEntityID
        '
        Me.txtEntityID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtEntityID.Location = New System.Drawing.Point(544, 12)
        Me.txtEntityID.Name = "txtEntityID"
        Me.txtEntityID.ReadOnly = True
        Me.txtEntityID.Size = New System.Drawing.Size(131, 20)
        Me.txtEntityID.TabIndex = 1
        Me.txtEntityID.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(479, 15)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(59, 13)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "Продукт #"
        '
        'frmDimBegSldCorrection
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(687, 485)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.lkpDim)
        Me.Controls.Add(Me.lkpAccKey)
        Me.Controls.Add(Me.dgDim)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtAmtNew)
        Me.Controls.Add(Me.txtPrice)
        Me.Controls.Add(Me.txtAmtOld)
        Me.Controls.Add(Me.txtQtyOld)
        Me.Controls.Add(Me.txtEntityID)
        Me.Controls.Add(Me.txtQtyNew)
        Me.Controls.Add(Me.txtUnit)
        Me.Controls.Add(Me.txtDate)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDimBegSldCorrection"
        Me.ShowIcon = False
        Me.Text = "Корекция на начални салда по измерения"
        CType(Me.dgDim, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtDate As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtQtyNew As System.Windows.Forms.TextBox
    Friend WithEvents txtQtyOld As System.Windows.Forms.TextBox
    Friend WithEvents txtAmtOld As System.Windows.Forms.TextBox
    Friend WithEvents txtAmtNew As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtUnit As System.Windows.Forms.TextBox
    Friend WithEvents dgDim As RKbaseControlLib.RKbaseGrid
    Friend WithEvents lkpAccKey As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents lkpDim As RKbaseControlLib.DimensionLookup
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents txtPrice As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtEntityID As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
End Class
