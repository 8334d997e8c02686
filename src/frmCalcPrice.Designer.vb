<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCalcPrice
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
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCalcPrice))
        Me.dgComponents = New RKbaseControlLib.RKbaseGrid()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tpGroups = New System.Windows.Forms.TabPage()
        Me.dgGroups = New RKbaseControlLib.RKbaseGrid()
        Me.tpProducts = New System.Windows.Forms.TabPage()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.lkpPriceList = New RKbaseControlLib.RKbaseLookup()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtPriceListName = New System.Windows.Forms.TextBox()
        Me.lblRefreshPrices = New System.Windows.Forms.LinkLabel()
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        CType(Me.dgComponents, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.tpGroups.SuspendLayout()
        CType(Me.dgGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpProducts.SuspendLayout()
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgComponents
        '
        Me.dgComponents._Name = Nothing
        Me.dgComponents.AllowPasteRows = False
        Me.dgComponents.Caption = Nothing
        Me.dgComponents.ChildGrid = Nothing
        Me.dgComponents.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgComponents.DBTable = Nothing
        Me.dgComponents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgComponents.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dgComponents.EnabledInput = True
        Me.dgComponents.Filter = Nothing
        Me.dgComponents.IsChildGrid = False
        Me.dgComponents.Location = New System.Drawing.Point(3, 3)
        Me.dgComponents.MasterGrid = Nothing
        Me.dgComponents.MultiSelect = False
        Me.dgComponents.Name = "dgComponents"
        Me.dgComponents.ParentHolder = Nothing
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.Padding = New System.Windows.Forms.Padding(3)
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgComponents.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.dgComponents.RowHeadersWidth = 30
        Me.dgComponents.RowTemplate.Height = 20
        Me.dgComponents.ShowCopyMenu = False
        Me.dgComponents.ShowRowHeaderNumbers = False
        Me.dgComponents.ShowSummaryTooltip = False
        Me.dgComponents.Size = New System.Drawing.Size(762, 204)
        Me.dgComponents.SortFields = Nothing
        Me.dgComponents.TabIndex = 0
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tpGroups)
        Me.TabControl1.Controls.Add(Me.tpProducts)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(824, 351)
        Me.TabControl1.TabIndex = 1
        '
        'tpGroups
        '
        Me.tpGroups.Controls.Add(Me.dgGroups)
        Me.tpGroups.Location = New System.Drawing.Point(4, 22)
        Me.tpGroups.Name = "tpGroups"
        Me.tpGroups.Padding = New System.Windows.Forms.Padding(3)
        Me.tpGroups.Size = New System.Drawing.Size(816, 325)
        Me.tpGroups.TabIndex = 1
        Me.tpGroups.Text = "Ценови групи"
        Me.tpGroups.UseVisualStyleBackColor = True
        '
        'dgGroups
        '
        Me.dgGroups._Name = Nothing
        Me.dgGroups.AllowPasteRows = False
        Me.dgGroups.Caption = Nothing
        Me.dgGroups.ChildGrid = Nothing
        Me.dgGroups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgGroups.DBTable = Nothing
        Me.dgGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgGroups.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dgGroups.EnabledInput = True
        Me.dgGroups.Filter = Nothing
        Me.dgGroups.IsChildGrid = False
        Me.dgGroups.Location = New System.Drawing.Point(3, 3)
        Me.dgGroups.MasterGrid = Nothing
        Me.dgGroups.MultiSelect = False
        Me.dgGroups.Name = "dgGroups"
        Me.dgGroups.ParentHolder = Nothing
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.Padding = New System.Windows.Forms.Padding(3)
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgGroups.RowHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.dgGroups.RowHeadersWidth = 30
        Me.dgGroups.RowTemplate.Height = 20
        Me.dgGroups.ShowCopyMenu = False
        Me.dgGroups.ShowRowHeaderNumbers = False
        Me.dgGroups.ShowSummaryTooltip = False
        Me.dgGroups.Size = New System.Drawing.Size(810, 319)
        Me.dgGroups.SortFields = Nothing
        Me.dgGroups.TabIndex = 0
        '
        'tpProducts
        '
        Me.tpProducts.Controls.Add(Me.dgComponents)
        Me.tpProducts.Location = New System.Drawing.Point(4, 22)
        Me.tpProducts.Name = "tpProducts"
        Me.tpProducts.Padding = New System.Windows.Forms.Padding(3)
        Me.tpProducts.Size = New System.Drawing.Size(768, 210)
        Me.tpProducts.TabIndex = 0
        Me.tpProducts.Text = "Продукти"
        Me.tpProducts.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(669, 426)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Отказ"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnOK.Location = New System.Drawing.Point(750, 426)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "Запис"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'lkpPriceList
        '
        Me.lkpPriceList._Name = Nothing
        Me.lkpPriceList.BigSize = False
        Me.lkpPriceList.BoundColumn = Nothing
        Me.lkpPriceList.CancelFlag = False
        Me.lkpPriceList.Caption = Nothing
        Me.lkpPriceList.ChangeDataOnSelection = False
        Me.lkpPriceList.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.lkpPriceList.ColorValidationStr = Nothing
        Me.lkpPriceList.ColumnHeaders = Nothing
        Me.lkpPriceList.ColumnsFormat = Nothing
        Me.lkpPriceList.CommonValidationStr = Nothing
        Me.lkpPriceList.Conn = Nothing
        Me.lkpPriceList.CustomParams = Nothing
        Me.lkpPriceList.DataField = Nothing
        Me.lkpPriceList.DataFormat = Nothing
        Me.lkpPriceList.DBTable = Nothing
        Me.lkpPriceList.DisplayedFields = Nothing
        Me.lkpPriceList.DropDownOnly = False
        Me.lkpPriceList.EditingControlDataGridView = Nothing
        Me.lkpPriceList.EditingControlFormattedValue = ""
        Me.lkpPriceList.EditingControlRowIndex = 0
        Me.lkpPriceList.EditingControlValueChanged = False
        Me.lkpPriceList.EditOnlyOnNew = False
        Me.lkpPriceList.EditView = Nothing
        Me.lkpPriceList.EnabledOnlyOnFilter = False
        Me.lkpPriceList.EnterJump = True
        Me.lkpPriceList.EVInputFields = Nothing
        Me.lkpPriceList.EVInputKeyField = Nothing
        Me.lkpPriceList.EVOutputFields = Nothing
        Me.lkpPriceList.Filter = Nothing
        Me.lkpPriceList.FilterDelegate = Nothing
        Me.lkpPriceList.IgnoreKeyUp = False
        Me.lkpPriceList.IsModeSet = True
        Me.lkpPriceList.JumpToElem = Nothing
        Me.lkpPriceList.JumpValidationStr = Nothing
        Me.lkpPriceList.KeyboardLayout = CType(0, RKbaseControlLib.RKbaseUIHelper.KeyboardLayout)
        Me.lkpPriceList.Label = Nothing
        Me.lkpPriceList.Location = New System.Drawing.Point(94, 19)
        Me.lkpPriceList.MandatoryEntry = False
        Me.lkpPriceList.MaxListSize = 0
        Me.lkpPriceList.Mode = CType(0, RKbaseControlLib.LookupModes)
        Me.lkpPriceList.Name = "lkpPriceList"
        Me.lkpPriceList.NodeTypeField = Nothing
        Me.lkpPriceList.OldValue = Nothing
        Me.lkpPriceList.OleDbConn = Nothing
        Me.lkpPriceList.OrderBy = Nothing
        Me.lkpPriceList.ParentCell = Nothing
        Me.lkpPriceList.ParentChildRelation = Nothing
        Me.lkpPriceList.ParentHolder = Nothing
        Me.lkpPriceList.ReadOnly = True
        Me.lkpPriceList.RowMember = Nothing
        Me.lkpPriceList.Size = New System.Drawing.Size(80, 20)
        Me.lkpPriceList.SortDesc = False
        Me.lkpPriceList.SourceField = Nothing
        Me.lkpPriceList.SourceTable = Nothing
        Me.lkpPriceList.StatusMessage = Nothing
        Me.lkpPriceList.SuspendValueChanged = False
        Me.lkpPriceList.TabIndex = 4
        Me.lkpPriceList.TableRowMember = Nothing
        Me.lkpPriceList.TagColumn = Nothing
        Me.lkpPriceList.TitlePlacement = CType(0, RKbaseControlLib.RKbaseUIHelper.TitlePlacementEnum)
        Me.lkpPriceList.ToColor = Nothing
        Me.lkpPriceList.ValidateCache = Nothing
        Me.lkpPriceList.ValidationMsg = Nothing
        Me.lkpPriceList.ValidValueCheck = True
        Me.lkpPriceList.Value2 = Nothing
        Me.lkpPriceList.ValueCheck = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Ценова листа:"
        '
        'txtPriceListName
        '
        Me.txtPriceListName.Location = New System.Drawing.Point(180, 19)
        Me.txtPriceListName.Name = "txtPriceListName"
        Me.txtPriceListName.ReadOnly = True
        Me.txtPriceListName.Size = New System.Drawing.Size(347, 20)
        Me.txtPriceListName.TabIndex = 6
        '
        'lblRefreshPrices
        '
        Me.lblRefreshPrices.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRefreshPrices.AutoSize = True
        Me.lblRefreshPrices.Location = New System.Drawing.Point(739, 24)
        Me.lblRefreshPrices.Name = "lblRefreshPrices"
        Me.lblRefreshPrices.Size = New System.Drawing.Size(72, 13)
        Me.lblRefreshPrices.TabIndex = 7
        Me.lblRefreshPrices.TabStop = True
        Me.lblRefreshPrices.Text = "Обнови цени"
        '
        'splitMain
        '
        Me.splitMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.splitMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splitMain.Location = New System.Drawing.Point(8, 8)
        Me.splitMain.Name = "splitMain"
        Me.splitMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.lkpPriceList)
        Me.splitMain.Panel1.Controls.Add(Me.lblRefreshPrices)
        Me.splitMain.Panel1.Controls.Add(Me.Label1)
        Me.splitMain.Panel1.Controls.Add(Me.txtPriceListName)
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.Controls.Add(Me.TabControl1)
        Me.splitMain.Size = New System.Drawing.Size(824, 412)
        Me.splitMain.SplitterDistance = 57
        Me.splitMain.TabIndex = 8
        '
        'frmCalcPrice
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(844, 461)
        Me.Controls.Add(Me.splitMain)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCalcPrice"
        Me.Text = "Изчисляване на цени"
        CType(Me.dgComponents, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.tpGroups.ResumeLayout(False)
        CType(Me.dgGroups, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpProducts.ResumeLayout(False)
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel1.PerformLayout()
        Me.splitMain.Panel2.ResumeLayout(False)
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgComponents As RKbaseControlLib.RKbaseGrid
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tpProducts As System.Windows.Forms.TabPage
    Friend WithEvents tpGroups As System.Windows.Forms.TabPage
    Friend WithEvents dgGroups As RKbaseControlLib.RKbaseGrid
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lkpPriceList As RKbaseControlLib.RKbaseLookup
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtPriceListName As System.Windows.Forms.TextBox
    Friend WithEvents lblRefreshPrices As System.Windows.Forms.LinkLabel
    Friend WithEvents splitMain As System.Windows.Forms.SplitContainer
End Class
