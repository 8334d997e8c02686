<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPriceEdit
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
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPriceEdit))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtComponentID = New RKbaseControlLib.RKbaseTextBox()
        Me.txtPriceList = New RKbaseControlLib.RKbaseTextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.dpStartDate = New RKbaseControlLib.RKbaseDatePicker()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.bntOK = New System.Windows.Forms.Button()
        Me.txtCurrency = New RKbaseControlLib.RKbaseTextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtSupplierCode = New System.Windows.Forms.TextBox()
        Me.txtSupplierDescription = New System.Windows.Forms.TextBox()
        Me.chbKeepFuture = New System.Windows.Forms.CheckBox()
        Me.lblFuturePrice = New System.Windows.Forms.Label()
        Me.dgFuturePrices = New RKbaseControlLib.RKbaseGrid()
        Me.ColPrice = New RKbaseControlLib.RKbaseTextColumn()
        Me.ColPercent = New RKbaseControlLib.RKbaseTextColumn()
        Me.ColStartDate = New RKbaseControlLib.RKbaseTextColumn()
        Me.ColValidTo = New RKbaseControlLib.RKbaseTextColumn()
        Me.ColLastEditByEmployeeName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.FlowLayoutPanel2 = New System.Windows.Forms.FlowLayoutPanel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtCurrencyRate = New RKbaseControlLib.RKbaseTextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.RKbaseTextColumn1 = New RKbaseControlLib.RKbaseTextColumn()
        Me.RKbaseTextColumn2 = New RKbaseControlLib.RKbaseTextColumn()
        Me.RKbaseTextColumn3 = New RKbaseControlLib.RKbaseTextColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.txtPrice = New System.Windows.Forms.TextBox()
        Me.txtPriceBGN = New System.Windows.Forms.TextBox()
        Me.txtPercent = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.dgFuturePrices, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FlowLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 5
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.txtComponentID, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.txtPriceList, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.dpStartDate, 2, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel1, 0, 12)
        Me.TableLayoutPanel1.Controls.Add(Me.txtCurrency, 3, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 1, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 1, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.txtSupplierCode, 2, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.txtSupplierDescription, 2, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.chbKeepFuture, 2, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.lblFuturePrice, 1, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.dgFuturePrices, 1, 10)
        Me.TableLayoutPanel1.Controls.Add(Me.Label7, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel2, 3, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label9, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.txtPrice, 2, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.txtPriceBGN, 2, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.txtPercent, 2, 5)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 13
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 12.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(565, 434)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label1.Location = New System.Drawing.Point(19, 21)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(186, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Ценова листа"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label2.Location = New System.Drawing.Point(19, 53)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(186, 16)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Продукт"
        '
        'txtComponentID
        '
        Me.txtComponentID._Name = Nothing
        Me.txtComponentID.BackColor = System.Drawing.SystemColors.Control
        Me.txtComponentID.Caption = Nothing
        Me.txtComponentID.ColorValidationStr = Nothing
        Me.TableLayoutPanel1.SetColumnSpan(Me.txtComponentID, 2)
        Me.txtComponentID.Command = "ShowEntity"
        Me.txtComponentID.CommandParameter = Nothing
        Me.txtComponentID.CommonValidationStr = Nothing
        Me.txtComponentID.DataField = Nothing
        Me.txtComponentID.DataFormat = Nothing
        Me.txtComponentID.DBTable = Nothing
        Me.txtComponentID.EditOnlyOnNew = False
        Me.txtComponentID.EnabledInput = False
        Me.txtComponentID.EnterJump = True
        Me.txtComponentID.HorizontalAlign = RKbaseControlLib.RKbaseTextBox.HorizontalAlignEnum.Left
        Me.txtComponentID.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.ToolTip
        Me.txtComponentID.IgnoreKeyUp = False
        Me.txtComponentID.InGrid = False
        Me.txtComponentID.JumpToElem = Nothing
        Me.txtComponentID.JumpValidationStr = Nothing
        Me.txtComponentID.Label = Nothing
        Me.txtComponentID.Location = New System.Drawing.Point(213, 48)
        Me.txtComponentID.MandatoryEntry = False
        Me.txtComponentID.Margin = New System.Windows.Forms.Padding(4)
        Me.txtComponentID.MonthFirst = False
        Me.txtComponentID.Name = "txtComponentID"
        Me.txtComponentID.NameInVW = Nothing
        Me.txtComponentID.OldValue = Nothing
        Me.txtComponentID.ParentCell = Nothing
        Me.txtComponentID.ParentHolder = Nothing
        Me.txtComponentID.ReadOnly = True
        Me.txtComponentID.Rtf = False
        Me.txtComponentID.SaveToLog = False
        Me.txtComponentID.Size = New System.Drawing.Size(332, 24)
        Me.txtComponentID.StatusMessage = Nothing
        Me.txtComponentID.StrongFormated = False
        Me.txtComponentID.SupressStatusMsg = False
        Me.txtComponentID.TabIndex = 3
        Me.txtComponentID.TabStop = False
        Me.txtComponentID.TitlePlacement = System.Windows.Forms.LeftRightAlignment.Left
        Me.txtComponentID.ToColor = Nothing
        Me.txtComponentID.ValidationMsg = Nothing
        '
        'txtPriceList
        '
        Me.txtPriceList._Name = Nothing
        Me.txtPriceList.BackColor = System.Drawing.SystemColors.Control
        Me.txtPriceList.Caption = Nothing
        Me.txtPriceList.ColorValidationStr = Nothing
        Me.TableLayoutPanel1.SetColumnSpan(Me.txtPriceList, 2)
        Me.txtPriceList.Command = "ShowPriceList"
        Me.txtPriceList.CommandParameter = Nothing
        Me.txtPriceList.CommonValidationStr = Nothing
        Me.txtPriceList.DataField = Nothing
        Me.txtPriceList.DataFormat = Nothing
        Me.txtPriceList.DBTable = Nothing
        Me.txtPriceList.EditOnlyOnNew = False
        Me.txtPriceList.Enabled = False
        Me.txtPriceList.EnabledInput = False
        Me.txtPriceList.EnterJump = True
        Me.txtPriceList.HorizontalAlign = RKbaseControlLib.RKbaseTextBox.HorizontalAlignEnum.Left
        Me.txtPriceList.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.ToolTip
        Me.txtPriceList.IgnoreKeyUp = False
        Me.txtPriceList.InGrid = False
        Me.txtPriceList.JumpToElem = Nothing
        Me.txtPriceList.JumpValidationStr = Nothing
        Me.txtPriceList.Label = Nothing
        Me.txtPriceList.Location = New System.Drawing.Point(213, 16)
        Me.txtPriceList.MandatoryEntry = False
        Me.txtPriceList.Margin = New System.Windows.Forms.Padding(4)
        Me.txtPriceList.MonthFirst = False
        Me.txtPriceList.Name = "txtPriceList"
        Me.txtPriceList.NameInVW = Nothing
        Me.txtPriceList.OldValue = Nothing
        Me.txtPriceList.ParentCell = Nothing
        Me.txtPriceList.ParentHolder = Nothing
        Me.txtPriceList.ReadOnly = True
        Me.txtPriceList.Rtf = False
        Me.txtPriceList.SaveToLog = False
        Me.txtPriceList.Size = New System.Drawing.Size(332, 24)
        Me.txtPriceList.StatusMessage = Nothing
        Me.txtPriceList.StrongFormated = False
        Me.txtPriceList.SupressStatusMsg = False
        Me.txtPriceList.TabIndex = 4
        Me.txtPriceList.TabStop = False
        Me.txtPriceList.TitlePlacement = System.Windows.Forms.LeftRightAlignment.Left
        Me.txtPriceList.ToColor = Nothing
        Me.txtPriceList.ValidationMsg = Nothing
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label3.Location = New System.Drawing.Point(19, 85)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 7)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(186, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Цена"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label4.Location = New System.Drawing.Point(19, 179)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 7)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(186, 16)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Начална дата"
        '
        'dpStartDate
        '
        Me.dpStartDate._Name = Nothing
        Me.dpStartDate.BackColor = System.Drawing.SystemColors.Window
        Me.dpStartDate.BlockInvalidInput = True
        Me.dpStartDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpStartDate.Caption = Nothing
        Me.dpStartDate.ColorValidationStr = Nothing
        Me.dpStartDate.CommonValidationStr = Nothing
        Me.dpStartDate.ConfirmMode = False
        Me.dpStartDate.DataField = Nothing
        Me.dpStartDate.DBTable = Nothing
        Me.dpStartDate.EditingControlDataGridView = Nothing
        Me.dpStartDate.EditingControlFormattedValue = CType("", Object)
        Me.dpStartDate.EditingControlRowIndex = 0
        Me.dpStartDate.EditingControlValueChanged = False
        Me.dpStartDate.EditOnlyOnNew = False
        Me.dpStartDate.EnterJump = True
        Me.dpStartDate.JumpToElem = Nothing
        Me.dpStartDate.JumpValidationStr = Nothing
        Me.dpStartDate.Location = New System.Drawing.Point(214, 173)
        Me.dpStartDate.MandatoryEntry = False
        Me.dpStartDate.Margin = New System.Windows.Forms.Padding(5)
        Me.dpStartDate.MaximumSize = New System.Drawing.Size(266, 36)
        Me.dpStartDate.MaxValidDate = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.dpStartDate.MinValidDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.dpStartDate.Name = "dpStartDate"
        Me.dpStartDate.OldValue = Nothing
        Me.dpStartDate.ParentCell = Nothing
        Me.dpStartDate.ParentGrid = Nothing
        Me.dpStartDate.ParentHolder = Nothing
        Me.dpStartDate.ReadOnly = False
        Me.dpStartDate.Size = New System.Drawing.Size(133, 24)
        Me.dpStartDate.StatusMessage = Nothing
        Me.dpStartDate.SuspendValueChanged = False
        Me.dpStartDate.TabIndex = 6
        Me.dpStartDate.TimeMode = False
        Me.dpStartDate.TitlePlacement = System.Windows.Forms.LeftRightAlignment.Left
        Me.dpStartDate.ToColor = Nothing
        Me.dpStartDate.ValidationMsg = Nothing
        Me.dpStartDate.Value = New Date(CType(0, Long))
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoSize = True
        Me.FlowLayoutPanel1.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TableLayoutPanel1.SetColumnSpan(Me.FlowLayoutPanel1, 5)
        Me.FlowLayoutPanel1.Controls.Add(Me.bntOK)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(4, 394)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(4)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(557, 36)
        Me.FlowLayoutPanel1.TabIndex = 7
        '
        'bntOK
        '
        Me.bntOK.Location = New System.Drawing.Point(453, 4)
        Me.bntOK.Margin = New System.Windows.Forms.Padding(4)
        Me.bntOK.Name = "bntOK"
        Me.bntOK.Size = New System.Drawing.Size(100, 28)
        Me.bntOK.TabIndex = 0
        Me.bntOK.Text = "Запис"
        Me.bntOK.UseVisualStyleBackColor = True
        '
        'txtCurrency
        '
        Me.txtCurrency._Name = Nothing
        Me.txtCurrency.BackColor = System.Drawing.SystemColors.Control
        Me.txtCurrency.Caption = Nothing
        Me.txtCurrency.ColorValidationStr = Nothing
        Me.txtCurrency.Command = Nothing
        Me.txtCurrency.CommandParameter = Nothing
        Me.txtCurrency.CommonValidationStr = Nothing
        Me.txtCurrency.DataField = Nothing
        Me.txtCurrency.DataFormat = Nothing
        Me.txtCurrency.DBTable = Nothing
        Me.txtCurrency.EditOnlyOnNew = False
        Me.txtCurrency.EnabledInput = False
        Me.txtCurrency.EnterJump = True
        Me.txtCurrency.HorizontalAlign = RKbaseControlLib.RKbaseTextBox.HorizontalAlignEnum.Left
        Me.txtCurrency.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.None
        Me.txtCurrency.IgnoreKeyUp = False
        Me.txtCurrency.InGrid = False
        Me.txtCurrency.JumpToElem = Nothing
        Me.txtCurrency.JumpValidationStr = Nothing
        Me.txtCurrency.Label = Nothing
        Me.txtCurrency.Location = New System.Drawing.Point(356, 80)
        Me.txtCurrency.MandatoryEntry = False
        Me.txtCurrency.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCurrency.MonthFirst = False
        Me.txtCurrency.Name = "txtCurrency"
        Me.txtCurrency.NameInVW = Nothing
        Me.txtCurrency.OldValue = Nothing
        Me.txtCurrency.ParentCell = Nothing
        Me.txtCurrency.ParentHolder = Nothing
        Me.txtCurrency.ReadOnly = True
        Me.txtCurrency.Rtf = False
        Me.txtCurrency.SaveToLog = False
        Me.txtCurrency.Size = New System.Drawing.Size(132, 24)
        Me.txtCurrency.StatusMessage = Nothing
        Me.txtCurrency.StrongFormated = False
        Me.txtCurrency.SupressStatusMsg = False
        Me.txtCurrency.TabIndex = 8
        Me.txtCurrency.TabStop = False
        Me.txtCurrency.TitlePlacement = System.Windows.Forms.LeftRightAlignment.Left
        Me.txtCurrency.ToColor = Nothing
        Me.txtCurrency.ValidationMsg = Nothing
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label5.Location = New System.Drawing.Point(19, 205)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 7)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(186, 16)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Код при доставчик"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label6.Location = New System.Drawing.Point(19, 231)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 7)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(186, 16)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Описание при доставчик"
        '
        'txtSupplierCode
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.txtSupplierCode, 2)
        Me.txtSupplierCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSupplierCode.Enabled = False
        Me.txtSupplierCode.Location = New System.Drawing.Point(212, 204)
        Me.txtSupplierCode.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtSupplierCode.Name = "txtSupplierCode"
        Me.txtSupplierCode.Size = New System.Drawing.Size(335, 22)
        Me.txtSupplierCode.TabIndex = 11
        '
        'txtSupplierDescription
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.txtSupplierDescription, 2)
        Me.txtSupplierDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSupplierDescription.Enabled = False
        Me.txtSupplierDescription.Location = New System.Drawing.Point(212, 230)
        Me.txtSupplierDescription.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtSupplierDescription.Name = "txtSupplierDescription"
        Me.txtSupplierDescription.Size = New System.Drawing.Size(335, 22)
        Me.txtSupplierDescription.TabIndex = 12
        '
        'chbKeepFuture
        '
        Me.chbKeepFuture.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.chbKeepFuture, 2)
        Me.chbKeepFuture.Location = New System.Drawing.Point(212, 257)
        Me.chbKeepFuture.Name = "chbKeepFuture"
        Me.chbKeepFuture.Size = New System.Drawing.Size(232, 19)
        Me.chbKeepFuture.TabIndex = 13
        Me.chbKeepFuture.Text = "Запази цените с по-късна дата"
        Me.chbKeepFuture.UseVisualStyleBackColor = True
        '
        'lblFuturePrice
        '
        Me.lblFuturePrice.AutoSize = True
        Me.lblFuturePrice.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblFuturePrice.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblFuturePrice.Location = New System.Drawing.Point(19, 259)
        Me.lblFuturePrice.Margin = New System.Windows.Forms.Padding(4, 0, 4, 7)
        Me.lblFuturePrice.Name = "lblFuturePrice"
        Me.lblFuturePrice.Size = New System.Drawing.Size(186, 13)
        Me.lblFuturePrice.TabIndex = 14
        Me.lblFuturePrice.Text = "Предстоящи цени:"
        '
        'dgFuturePrices
        '
        Me.dgFuturePrices._Name = Nothing
        Me.dgFuturePrices.AllowPasteRows = False
        Me.dgFuturePrices.Caption = Nothing
        Me.dgFuturePrices.ChildGrid = Nothing
        Me.dgFuturePrices.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgFuturePrices.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColPrice, Me.ColPercent, Me.ColStartDate, Me.ColValidTo, Me.ColLastEditByEmployeeName})
        Me.TableLayoutPanel1.SetColumnSpan(Me.dgFuturePrices, 3)
        Me.dgFuturePrices.DBTable = Nothing
        Me.dgFuturePrices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgFuturePrices.EnabledInput = True
        Me.dgFuturePrices.Filter = Nothing
        Me.dgFuturePrices.IsChildGrid = False
        Me.dgFuturePrices.Location = New System.Drawing.Point(18, 282)
        Me.dgFuturePrices.MasterGrid = Nothing
        Me.dgFuturePrices.Name = "dgFuturePrices"
        Me.dgFuturePrices.ParentHolder = Nothing
        Me.dgFuturePrices.ReadOnly = True
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.Padding = New System.Windows.Forms.Padding(3)
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgFuturePrices.RowHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgFuturePrices.RowHeadersVisible = False
        Me.dgFuturePrices.RowHeadersWidth = 51
        Me.dgFuturePrices.RowTemplate.Height = 24
        Me.dgFuturePrices.ShowCopyMenu = False
        Me.dgFuturePrices.ShowRowHeaderNumbers = False
        Me.dgFuturePrices.ShowSummaryTooltip = False
        Me.dgFuturePrices.Size = New System.Drawing.Size(529, 105)
        Me.dgFuturePrices.SortFields = Nothing
        Me.dgFuturePrices.TabIndex = 15
        Me.dgFuturePrices.TabStop = False
        '
        'ColPrice
        '
        Me.ColPrice.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColPrice.ChangeBackColor = True
        Me.ColPrice.ChangeForeColor = True
        Me.ColPrice.ColorValidationStr = Nothing
        Me.ColPrice.CommonValidationStr = Nothing
        Me.ColPrice.DataPropertyName = "Price"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopRight
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.Gainsboro
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle3.Format = "0.0000"
        Me.ColPrice.DefaultCellStyle = DataGridViewCellStyle3
        Me.ColPrice.Enabled = False
        Me.ColPrice.HeaderText = "Цена"
        Me.ColPrice.JumpToElem = Nothing
        Me.ColPrice.JumpValidationStr = Nothing
        Me.ColPrice.MandatoryEntry = False
        Me.ColPrice.MinimumWidth = 6
        Me.ColPrice.Multiline = False
        Me.ColPrice.Name = "ColPrice"
        Me.ColPrice.ReadOnly = True
        Me.ColPrice.StatusMessage = Nothing
        Me.ColPrice.ToColor = Nothing
        Me.ColPrice.ToolTipText = ".Price"
        Me.ColPrice.ValidationMsg = Nothing
        '
        'ColPercent
        '
        Me.ColPercent.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColPercent.ChangeBackColor = True
        Me.ColPercent.ChangeForeColor = True
        Me.ColPercent.ColorValidationStr = Nothing
        Me.ColPercent.CommonValidationStr = Nothing
        Me.ColPercent.DataPropertyName = "Percent"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.Gainsboro
        DataGridViewCellStyle4.Format = "0.0"
        Me.ColPercent.DefaultCellStyle = DataGridViewCellStyle4
        Me.ColPercent.Enabled = False
        Me.ColPercent.HeaderText = "Процент"
        Me.ColPercent.JumpToElem = Nothing
        Me.ColPercent.JumpValidationStr = Nothing
        Me.ColPercent.MandatoryEntry = False
        Me.ColPercent.Multiline = False
        Me.ColPercent.Name = "ColPercent"
        Me.ColPercent.ReadOnly = True
        Me.ColPercent.StatusMessage = Nothing
        Me.ColPercent.ToColor = Nothing
        Me.ColPercent.ToolTipText = ".Percent"
        Me.ColPercent.ValidationMsg = Nothing
        '
        'ColStartDate
        '
        Me.ColStartDate.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColStartDate.ChangeBackColor = True
        Me.ColStartDate.ChangeForeColor = True
        Me.ColStartDate.ColorValidationStr = Nothing
        Me.ColStartDate.CommonValidationStr = Nothing
        Me.ColStartDate.DataPropertyName = "StartDate"
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.Gainsboro
        Me.ColStartDate.DefaultCellStyle = DataGridViewCellStyle5
        Me.ColStartDate.Enabled = False
        Me.ColStartDate.HeaderText = "Вал. от"
        Me.ColStartDate.JumpToElem = Nothing
        Me.ColStartDate.JumpValidationStr = Nothing
        Me.ColStartDate.MandatoryEntry = False
        Me.ColStartDate.MinimumWidth = 6
        Me.ColStartDate.Multiline = False
        Me.ColStartDate.Name = "ColStartDate"
        Me.ColStartDate.ReadOnly = True
        Me.ColStartDate.StatusMessage = Nothing
        Me.ColStartDate.ToColor = Nothing
        Me.ColStartDate.ToolTipText = ".StartDate"
        Me.ColStartDate.ValidationMsg = Nothing
        '
        'ColValidTo
        '
        Me.ColValidTo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColValidTo.ChangeBackColor = True
        Me.ColValidTo.ChangeForeColor = True
        Me.ColValidTo.ColorValidationStr = Nothing
        Me.ColValidTo.CommonValidationStr = Nothing
        Me.ColValidTo.DataPropertyName = "ValidTo"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.Gainsboro
        Me.ColValidTo.DefaultCellStyle = DataGridViewCellStyle6
        Me.ColValidTo.Enabled = False
        Me.ColValidTo.HeaderText = "Вал. до"
        Me.ColValidTo.JumpToElem = Nothing
        Me.ColValidTo.JumpValidationStr = Nothing
        Me.ColValidTo.MandatoryEntry = False
        Me.ColValidTo.MinimumWidth = 6
        Me.ColValidTo.Multiline = False
        Me.ColValidTo.Name = "ColValidTo"
        Me.ColValidTo.ReadOnly = True
        Me.ColValidTo.StatusMessage = Nothing
        Me.ColValidTo.ToColor = Nothing
        Me.ColValidTo.ToolTipText = ".ValidTo"
        Me.ColValidTo.ValidationMsg = Nothing
        '
        'ColLastEditByEmployeeName
        '
        Me.ColLastEditByEmployeeName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColLastEditByEmployeeName.DataPropertyName = "LastEditByEmployeeName"
        Me.ColLastEditByEmployeeName.FillWeight = 200.0!
        Me.ColLastEditByEmployeeName.HeaderText = "Въведена от"
        Me.ColLastEditByEmployeeName.MinimumWidth = 6
        Me.ColLastEditByEmployeeName.Name = "ColLastEditByEmployeeName"
        Me.ColLastEditByEmployeeName.ReadOnly = True
        Me.ColLastEditByEmployeeName.ToolTipText = ".LastEditByEmployeeName"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label7.Location = New System.Drawing.Point(19, 115)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 7)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(186, 16)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Цена лв."
        '
        'FlowLayoutPanel2
        '
        Me.FlowLayoutPanel2.AutoSize = True
        Me.FlowLayoutPanel2.Controls.Add(Me.Label8)
        Me.FlowLayoutPanel2.Controls.Add(Me.txtCurrencyRate)
        Me.FlowLayoutPanel2.Location = New System.Drawing.Point(352, 108)
        Me.FlowLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.FlowLayoutPanel2.Name = "FlowLayoutPanel2"
        Me.FlowLayoutPanel2.Size = New System.Drawing.Size(171, 28)
        Me.FlowLayoutPanel2.TabIndex = 18
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label8.Location = New System.Drawing.Point(4, 5)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 7)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(57, 16)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "по курс"
        '
        'txtCurrencyRate
        '
        Me.txtCurrencyRate._Name = Nothing
        Me.txtCurrencyRate.BackColor = System.Drawing.SystemColors.Control
        Me.txtCurrencyRate.Caption = Nothing
        Me.txtCurrencyRate.ColorValidationStr = Nothing
        Me.txtCurrencyRate.Command = Nothing
        Me.txtCurrencyRate.CommandParameter = Nothing
        Me.txtCurrencyRate.CommonValidationStr = Nothing
        Me.txtCurrencyRate.DataField = Nothing
        Me.txtCurrencyRate.DataFormat = Nothing
        Me.txtCurrencyRate.DBTable = Nothing
        Me.txtCurrencyRate.EditOnlyOnNew = False
        Me.txtCurrencyRate.EnabledInput = False
        Me.txtCurrencyRate.EnterJump = True
        Me.txtCurrencyRate.HorizontalAlign = RKbaseControlLib.RKbaseTextBox.HorizontalAlignEnum.Left
        Me.txtCurrencyRate.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.None
        Me.txtCurrencyRate.IgnoreKeyUp = False
        Me.txtCurrencyRate.InGrid = False
        Me.txtCurrencyRate.JumpToElem = Nothing
        Me.txtCurrencyRate.JumpValidationStr = Nothing
        Me.txtCurrencyRate.Label = Nothing
        Me.txtCurrencyRate.Location = New System.Drawing.Point(68, 3)
        Me.txtCurrencyRate.MandatoryEntry = False
        Me.txtCurrencyRate.MonthFirst = False
        Me.txtCurrencyRate.Name = "txtCurrencyRate"
        Me.txtCurrencyRate.NameInVW = Nothing
        Me.txtCurrencyRate.OldValue = Nothing
        Me.txtCurrencyRate.ParentCell = Nothing
        Me.txtCurrencyRate.ParentHolder = Nothing
        Me.txtCurrencyRate.ReadOnly = True
        Me.txtCurrencyRate.Rtf = False
        Me.txtCurrencyRate.SaveToLog = False
        Me.txtCurrencyRate.Size = New System.Drawing.Size(100, 22)
        Me.txtCurrencyRate.StatusMessage = Nothing
        Me.txtCurrencyRate.StrongFormated = False
        Me.txtCurrencyRate.SupressStatusMsg = False
        Me.txtCurrencyRate.TabIndex = 1
        Me.txtCurrencyRate.TabStop = False
        Me.txtCurrencyRate.TitlePlacement = System.Windows.Forms.LeftRightAlignment.Left
        Me.txtCurrencyRate.ToColor = Nothing
        Me.txtCurrencyRate.ValidationMsg = Nothing
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label9.Location = New System.Drawing.Point(19, 145)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 7)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(186, 16)
        Me.Label9.TabIndex = 19
        Me.Label9.Text = "Процент"
        '
        'RKbaseTextColumn1
        '
        Me.RKbaseTextColumn1.ChangeBackColor = True
        Me.RKbaseTextColumn1.ChangeForeColor = True
        Me.RKbaseTextColumn1.ColorValidationStr = Nothing
        Me.RKbaseTextColumn1.CommonValidationStr = Nothing
        Me.RKbaseTextColumn1.DataPropertyName = "Price"
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.Color.Gainsboro
        Me.RKbaseTextColumn1.DefaultCellStyle = DataGridViewCellStyle7
        Me.RKbaseTextColumn1.Enabled = False
        Me.RKbaseTextColumn1.HeaderText = "Цена"
        Me.RKbaseTextColumn1.JumpToElem = Nothing
        Me.RKbaseTextColumn1.JumpValidationStr = Nothing
        Me.RKbaseTextColumn1.MandatoryEntry = False
        Me.RKbaseTextColumn1.MinimumWidth = 6
        Me.RKbaseTextColumn1.Multiline = False
        Me.RKbaseTextColumn1.Name = "RKbaseTextColumn1"
        Me.RKbaseTextColumn1.ReadOnly = True
        Me.RKbaseTextColumn1.StatusMessage = Nothing
        Me.RKbaseTextColumn1.ToColor = Nothing
        Me.RKbaseTextColumn1.ToolTipText = ".Price"
        Me.RKbaseTextColumn1.ValidationMsg = Nothing
        Me.RKbaseTextColumn1.Width = 112
        '
        'RKbaseTextColumn2
        '
        Me.RKbaseTextColumn2.ChangeBackColor = True
        Me.RKbaseTextColumn2.ChangeForeColor = True
        Me.RKbaseTextColumn2.ColorValidationStr = Nothing
        Me.RKbaseTextColumn2.CommonValidationStr = Nothing
        Me.RKbaseTextColumn2.DataPropertyName = "StartDate"
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.Color.Gainsboro
        Me.RKbaseTextColumn2.DefaultCellStyle = DataGridViewCellStyle8
        Me.RKbaseTextColumn2.Enabled = False
        Me.RKbaseTextColumn2.HeaderText = "Валидна от"
        Me.RKbaseTextColumn2.JumpToElem = Nothing
        Me.RKbaseTextColumn2.JumpValidationStr = Nothing
        Me.RKbaseTextColumn2.MandatoryEntry = False
        Me.RKbaseTextColumn2.MinimumWidth = 6
        Me.RKbaseTextColumn2.Multiline = False
        Me.RKbaseTextColumn2.Name = "RKbaseTextColumn2"
        Me.RKbaseTextColumn2.ReadOnly = True
        Me.RKbaseTextColumn2.StatusMessage = Nothing
        Me.RKbaseTextColumn2.ToColor = Nothing
        Me.RKbaseTextColumn2.ToolTipText = ".StartDate"
        Me.RKbaseTextColumn2.ValidationMsg = Nothing
        Me.RKbaseTextColumn2.Width = 112
        '
        'RKbaseTextColumn3
        '
        Me.RKbaseTextColumn3.ChangeBackColor = True
        Me.RKbaseTextColumn3.ChangeForeColor = True
        Me.RKbaseTextColumn3.ColorValidationStr = Nothing
        Me.RKbaseTextColumn3.CommonValidationStr = Nothing
        Me.RKbaseTextColumn3.DataPropertyName = "ValidTo"
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.Color.Gainsboro
        Me.RKbaseTextColumn3.DefaultCellStyle = DataGridViewCellStyle9
        Me.RKbaseTextColumn3.Enabled = False
        Me.RKbaseTextColumn3.HeaderText = "Валидна до"
        Me.RKbaseTextColumn3.JumpToElem = Nothing
        Me.RKbaseTextColumn3.JumpValidationStr = Nothing
        Me.RKbaseTextColumn3.MandatoryEntry = False
        Me.RKbaseTextColumn3.MinimumWidth = 6
        Me.RKbaseTextColumn3.Multiline = False
        Me.RKbaseTextColumn3.Name = "RKbaseTextColumn3"
        Me.RKbaseTextColumn3.ReadOnly = True
        Me.RKbaseTextColumn3.StatusMessage = Nothing
        Me.RKbaseTextColumn3.ToColor = Nothing
        Me.RKbaseTextColumn3.ToolTipText = ".ValidTo"
        Me.RKbaseTextColumn3.ValidationMsg = Nothing
        Me.RKbaseTextColumn3.Width = 112
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "LastEditByEmployeeName"
        Me.DataGridViewTextBoxColumn1.HeaderText = "Въведена от"
        Me.DataGridViewTextBoxColumn1.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ToolTipText = ".LastEditByEmployeeName"
        '
        'txtPrice
        '
        Me.txtPrice.Location = New System.Drawing.Point(213, 80)
        Me.txtPrice.Margin = New System.Windows.Forms.Padding(4)
        Me.txtPrice.Name = "txtPrice"
        Me.txtPrice.Size = New System.Drawing.Size(132, 22)
        Me.txtPrice.TabIndex = 21
        '
        'txtPriceBGN
        '
        Me.txtPriceBGN.Location = New System.Drawing.Point(213, 112)
        Me.txtPriceBGN.Margin = New System.Windows.Forms.Padding(4)
        Me.txtPriceBGN.Name = "txtPriceBGN"
        Me.txtPriceBGN.Size = New System.Drawing.Size(132, 22)
        Me.txtPriceBGN.TabIndex = 22
        '
        'txtPercent
        '
        Me.txtPercent.Location = New System.Drawing.Point(213, 142)
        Me.txtPercent.Margin = New System.Windows.Forms.Padding(4)
        Me.txtPercent.Name = "txtPercent"
        Me.txtPercent.Size = New System.Drawing.Size(132, 22)
        Me.txtPercent.TabIndex = 23
        '
        'frmPriceEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(565, 434)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmPriceEdit"
        Me.Text = "Редакция на цена"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        CType(Me.dgFuturePrices, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FlowLayoutPanel2.ResumeLayout(False)
        Me.FlowLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents txtComponentID As RKbaseControlLib.RKbaseTextBox
    Friend WithEvents txtPriceList As RKbaseControlLib.RKbaseTextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents dpStartDate As RKbaseControlLib.RKbaseDatePicker
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents bntOK As Button
    Friend WithEvents txtCurrency As RKbaseControlLib.RKbaseTextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents txtSupplierCode As TextBox
    Friend WithEvents txtSupplierDescription As TextBox
    Friend WithEvents chbKeepFuture As CheckBox
    Friend WithEvents lblFuturePrice As Label
    Friend WithEvents dgFuturePrices As RKbaseControlLib.RKbaseGrid
    Friend WithEvents RKbaseTextColumn1 As RKbaseControlLib.RKbaseTextColumn
    Friend WithEvents RKbaseTextColumn2 As RKbaseControlLib.RKbaseTextColumn
    Friend WithEvents RKbaseTextColumn3 As RKbaseControlLib.RKbaseTextColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As DataGridViewTextBoxColumn
    Friend WithEvents Label7 As Label
    Friend WithEvents FlowLayoutPanel2 As FlowLayoutPanel
    Friend WithEvents Label8 As Label
    Friend WithEvents txtCurrencyRate As RKbaseControlLib.RKbaseTextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents ColPrice As RKbaseControlLib.RKbaseTextColumn
    Friend WithEvents ColPercent As RKbaseControlLib.RKbaseTextColumn
    Friend WithEvents ColStartDate As RKbaseControlLib.RKbaseTextColumn
    Friend WithEvents ColValidTo As RKbaseControlLib.RKbaseTextColumn
    Friend WithEvents ColLastEditByEmployeeName As DataGridViewTextBoxColumn
    Friend WithEvents txtPrice As TextBox
    Friend WithEvents txtPriceBGN As TextBox
    Friend WithEvents txtPercent As TextBox
End Class
