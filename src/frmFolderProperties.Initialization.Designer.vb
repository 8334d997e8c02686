Partial Class frmFolderProperties
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFolderProperties))
        Me.tpTabFolders = New RKbaseControlLib.RKbaseTabControl()
        Me.tpComponents = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtFolderID = New RKbaseControlLib.RKbaseTextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.lkMatlAcc1 = New RKbaseControlLib.RKbaseLookupM()
        Me.lkpExpSalesAccKey = New RKbaseControlLib.RKbaseLookupM()
        Me.lkpExpAdminAccKey = New RKbaseControlLib.RKbaseLookupM()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.drdExpDistribGroup = New RKbaseControlLib.RKbaseDropDown()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.drdExpSalaryGroup = New RKbaseControlLib.RKbaseDropDown()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.lkStockAcc1 = New RKbaseControlLib.RKbaseLookupM()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.lkpExpDistribAccKey = New RKbaseControlLib.RKbaseLookupM()
        Me.lkProdAcc1 = New RKbaseControlLib.RKbaseLookupM()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.lkIncomeAcc1 = New RKbaseControlLib.RKbaseLookupM()
        Me.lkExpSalaryAccKey = New RKbaseControlLib.RKbaseLookupM()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.lkExpCoopAccKey = New RKbaseControlLib.RKbaseLookupM()
        Me.lkExpMatlAccKey1 = New RKbaseControlLib.RKbaseLookupM()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.lkExpMainAccKey1 = New RKbaseControlLib.RKbaseLookupM()
        Me.tpMaterials = New System.Windows.Forms.TabPage()
        Me.lblProductGroup2 = New System.Windows.Forms.Label()
        Me.lkpProductGroup2 = New RKbaseControlLib.RKbaseLookup()
        Me.lkpProductCategory2 = New RKbaseControlLib.RKbaseLookup()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.lkExpMainAcc2 = New RKbaseControlLib.RKbaseLookupM()
        Me.chkMatlContr = New RKbaseControlLib.RKbaseCheckBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.lkpMatlWrhID = New RKbaseControlLib.RKbaseLookup()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.lkExpMatlAcc2 = New RKbaseControlLib.RKbaseLookupM()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lkIncomeAcc2 = New RKbaseControlLib.RKbaseLookupM()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lkMatlAcc2 = New RKbaseControlLib.RKbaseLookupM()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtMaterialMask = New System.Windows.Forms.TextBox()
        Me.tpInstruments = New System.Windows.Forms.TabPage()
        Me.lblProductGroup3 = New System.Windows.Forms.Label()
        Me.lkpProductGroup3 = New RKbaseControlLib.RKbaseLookup()
        Me.lkpProductCategory3 = New RKbaseControlLib.RKbaseLookup()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.lkExpMainAcc3 = New RKbaseControlLib.RKbaseLookupM()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.chkInstContr = New RKbaseControlLib.RKbaseCheckBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.lkpInstWrhID = New RKbaseControlLib.RKbaseLookup()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.lkExpMatlAcc3 = New RKbaseControlLib.RKbaseLookupM()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lkIncomeAcc3 = New RKbaseControlLib.RKbaseLookupM()
        Me.lkProdAcc3 = New RKbaseControlLib.RKbaseLookupM()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lkMatlAcc3 = New RKbaseControlLib.RKbaseLookupM()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtInstrumentMask = New System.Windows.Forms.TextBox()
        Me.tpMesurments = New System.Windows.Forms.TabPage()
        Me.lblProductGroup4 = New System.Windows.Forms.Label()
        Me.lkpProductGroup4 = New RKbaseControlLib.RKbaseLookup()
        Me.lkpProductCategory4 = New RKbaseControlLib.RKbaseLookup()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.lkExpMainAcc4 = New RKbaseControlLib.RKbaseLookupM()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.chkMInstContr = New RKbaseControlLib.RKbaseCheckBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.lkpMInstWrhID = New RKbaseControlLib.RKbaseLookup()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.lkExpMatlAcc4 = New RKbaseControlLib.RKbaseLookupM()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lkIncomeAcc4 = New RKbaseControlLib.RKbaseLookupM()
        Me.lkProdAcc4 = New RKbaseControlLib.RKbaseLookupM()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lkMatlAcc4 = New RKbaseControlLib.RKbaseLookupM()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtMesurmentMask = New System.Windows.Forms.TextBox()
        Me.tpOther = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.lkpProductCategory = New RKbaseControlLib.RKbaseLookup()
        Me.lblProductGroup = New System.Windows.Forms.Label()
        Me.lkpProductGroup = New RKbaseControlLib.RKbaseLookup()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.lkpCompWrhID = New RKbaseControlLib.RKbaseLookup()
        Me.chkCompContr = New RKbaseControlLib.RKbaseCheckBox()
        Me.txtProductCategory = New RKbaseControlLib.RKbaseTextBox()
        Me.txtProductGroup = New RKbaseControlLib.RKbaseTextBox()
        Me.txtWarehouseName = New RKbaseControlLib.RKbaseTextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.RKbaseControlManager1 = New RKbaseControlLib.RKbaseControlManager(Me.components)
        Me.flMatlAcc1 = New FormulaLookup()
        Me.flStockAcc1 = New FormulaLookup()
        Me.flProdAcc1 = New FormulaLookup()
        Me.flExpSalaryAccKey = New FormulaLookup()
        Me.flExpCoopAccKey = New FormulaLookup()
        Me.flIncomeAcc1 = New FormulaLookup()
        Me.flExpMainAcc1 = New FormulaLookup()
        Me.flExpMatlAcc1 = New FormulaLookup()
        Me.tpTabFolders.SuspendLayout()
        Me.tpComponents.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.tpMaterials.SuspendLayout()
        Me.tpInstruments.SuspendLayout()
        Me.tpMesurments.SuspendLayout()
        Me.tpOther.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tpTabFolders
        '
        resources.ApplyResources(Me.tpTabFolders, "tpTabFolders")
        Me.tpTabFolders.Controls.Add(Me.tpComponents)
        Me.tpTabFolders.Controls.Add(Me.tpMaterials)
        Me.tpTabFolders.Controls.Add(Me.tpInstruments)
        Me.tpTabFolders.Controls.Add(Me.tpMesurments)
        Me.tpTabFolders.Controls.Add(Me.tpOther)
        Me.tpTabFolders.Name = "tpTabFolders"
        Me.tpTabFolders.SelectedIndex = 0
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.tpTabFolders, 0)
        '
        'tpComponents
        '
        Me.tpComponents.Controls.Add(Me.TableLayoutPanel2)
        resources.ApplyResources(Me.tpComponents, "tpComponents")
        Me.tpComponents.Name = "tpComponents"
        Me.tpComponents.UseVisualStyleBackColor = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.tpComponents, 0)
        '
        'TableLayoutPanel2
        '
        resources.ApplyResources(Me.TableLayoutPanel2, "TableLayoutPanel2")
        Me.TableLayoutPanel2.Controls.Add(Me.Label26, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.txtFolderID, 1, 13)
        Me.TableLayoutPanel2.Controls.Add(Me.Label34, 0, 13)
        Me.TableLayoutPanel2.Controls.Add(Me.lkMatlAcc1, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.flMatlAcc1, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lkpExpSalesAccKey, 1, 12)
        Me.TableLayoutPanel2.Controls.Add(Me.lkpExpAdminAccKey, 1, 11)
        Me.TableLayoutPanel2.Controls.Add(Me.Label41, 0, 12)
        Me.TableLayoutPanel2.Controls.Add(Me.drdExpDistribGroup, 1, 10)
        Me.TableLayoutPanel2.Controls.Add(Me.Label40, 0, 11)
        Me.TableLayoutPanel2.Controls.Add(Me.drdExpSalaryGroup, 1, 8)
        Me.TableLayoutPanel2.Controls.Add(Me.Label27, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.lkStockAcc1, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.flStockAcc1, 2, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label28, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.lkpExpDistribAccKey, 1, 9)
        Me.TableLayoutPanel2.Controls.Add(Me.lkProdAcc1, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label33, 0, 9)
        Me.TableLayoutPanel2.Controls.Add(Me.flProdAcc1, 2, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label29, 0, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.lkIncomeAcc1, 1, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.flExpSalaryAccKey, 2, 7)
        Me.TableLayoutPanel2.Controls.Add(Me.flExpCoopAccKey, 2, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.lkExpSalaryAccKey, 1, 7)
        Me.TableLayoutPanel2.Controls.Add(Me.Label14, 0, 7)
        Me.TableLayoutPanel2.Controls.Add(Me.flIncomeAcc1, 2, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.Label12, 0, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.Label15, 0, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.lkExpCoopAccKey, 1, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.flExpMainAcc1, 2, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.lkExpMatlAccKey1, 1, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.flExpMatlAcc1, 2, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.Label13, 0, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.lkExpMainAccKey1, 1, 5)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.TableLayoutPanel2, 0)
        '
        'Label26
        '
        resources.ApplyResources(Me.Label26, "Label26")
        Me.Label26.Name = "Label26"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label26, 0)
        '
        'txtFolderID
        '
        Me.txtFolderID._Name = Nothing
        Me.txtFolderID.BackColor = System.Drawing.SystemColors.Control
        Me.txtFolderID.Caption = "Папка #"
        Me.txtFolderID.ColorValidationStr = Nothing
        Me.txtFolderID.Command = Nothing
        Me.txtFolderID.CommandParameter = Nothing
        Me.txtFolderID.CommonValidationStr = Nothing
        Me.txtFolderID.DataField = "FolderID"
        Me.txtFolderID.DataFormat = Nothing
        Me.txtFolderID.DBTable = Nothing
        Me.txtFolderID.EditOnlyOnNew = False
        Me.txtFolderID.EnabledInput = False
        Me.txtFolderID.EnterJump = True
        resources.ApplyResources(Me.txtFolderID, "txtFolderID")
        Me.txtFolderID.ForeColor = System.Drawing.Color.Black
        Me.txtFolderID.HorizontalAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtFolderID.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.None
        Me.txtFolderID.IgnoreKeyUp = False
        Me.txtFolderID.InGrid = False
        Me.txtFolderID.JumpToElem = Nothing
        Me.txtFolderID.JumpValidationStr = Nothing
        Me.txtFolderID.Label = Nothing
        Me.txtFolderID.MandatoryEntry = False
        Me.txtFolderID.MonthFirst = False
        Me.txtFolderID.Name = "txtFolderID"
        Me.txtFolderID.NameInVW = Nothing
        Me.txtFolderID.OldValue = Nothing
        Me.txtFolderID.ParentCell = Nothing
        Me.txtFolderID.ParentHolder = Nothing
        Me.txtFolderID.ReadOnly = True
        Me.txtFolderID.Rtf = False
        Me.txtFolderID.SaveToLog = False
        Me.txtFolderID.StatusMessage = Nothing
        Me.txtFolderID.StrongFormated = False
        Me.txtFolderID.SupressStatusMsg = False
        Me.txtFolderID.TabStop = False
        Me.txtFolderID.TitlePlacement = RKbaseControlLib.RKbaseDynHolder.PlacementType.left
        Me.txtFolderID.ToColor = Nothing
        Me.txtFolderID.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.txtFolderID, 0)
        '
        'Label34
        '
        resources.ApplyResources(Me.Label34, "Label34")
        Me.Label34.Name = "Label34"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label34, 0)
        '
        'lkMatlAcc1
        '
        Me.lkMatlAcc1._Name = Nothing
        Me.lkMatlAcc1.BoundColumn = ""
        Me.lkMatlAcc1.CancelFlag = False
        Me.lkMatlAcc1.Caption = Nothing
        Me.lkMatlAcc1.ChangeDataOnSelection = False
        Me.lkMatlAcc1.ColorValidationStr = Nothing
        Me.lkMatlAcc1.ColumnHeaders = Nothing
        Me.lkMatlAcc1.ColumnsFormat = Nothing
        Me.lkMatlAcc1.CommonValidationStr = Nothing
        Me.lkMatlAcc1.Conn = Nothing
        Me.lkMatlAcc1.CustomParams = Nothing
        Me.lkMatlAcc1.DataField = Nothing
        Me.lkMatlAcc1.DBTable = Nothing
        Me.lkMatlAcc1.DisplayedFields = ""
        Me.lkMatlAcc1.DropDownOnly = False
        Me.lkMatlAcc1.EditingControlDataGridView = Nothing
        Me.lkMatlAcc1.EditingControlFormattedValue = ""
        Me.lkMatlAcc1.EditingControlRowIndex = 0
        Me.lkMatlAcc1.EditingControlValueChanged = True
        Me.lkMatlAcc1.EditOnlyOnNew = False
        Me.lkMatlAcc1.EditView = Nothing
        Me.lkMatlAcc1.EnabledOnlyOnFilter = False
        Me.lkMatlAcc1.EnterJump = True
        Me.lkMatlAcc1.EVInputFields = Nothing
        Me.lkMatlAcc1.EVInputKeyField = Nothing
        Me.lkMatlAcc1.EVOutputFields = Nothing
        Me.lkMatlAcc1.Filter = Nothing
        Me.lkMatlAcc1.FilterDelegate = Nothing
        Me.lkMatlAcc1.JumpToElem = Nothing
        Me.lkMatlAcc1.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkMatlAcc1, "lkMatlAcc1")
        Me.lkMatlAcc1.MandatoryEntry = False
        Me.lkMatlAcc1.Mask = ""
        Me.lkMatlAcc1.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkMatlAcc1.Name = "lkMatlAcc1"
        Me.lkMatlAcc1.NodeTypeField = Nothing
        Me.lkMatlAcc1.OldValue = Nothing
        Me.lkMatlAcc1.OleDbConn = Nothing
        Me.lkMatlAcc1.ParentCell = Nothing
        Me.lkMatlAcc1.ParentChildRelation = Nothing
        Me.lkMatlAcc1.ParentColumn = Nothing
        Me.lkMatlAcc1.ParentHolder = Nothing
        Me.lkMatlAcc1.ReadOnly = False
        Me.lkMatlAcc1.RemoveNonDigits = True
        Me.lkMatlAcc1.RowMember = ""
        Me.lkMatlAcc1.SortDesc = False
        Me.lkMatlAcc1.StatusMessage = Nothing
        Me.lkMatlAcc1.SuspendValueChanged = False
        Me.lkMatlAcc1.TableRowMember = Nothing
        Me.lkMatlAcc1.TagColumn = Nothing
        Me.lkMatlAcc1.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkMatlAcc1.ToColor = Nothing
        Me.lkMatlAcc1.ValidateCache = Nothing
        Me.lkMatlAcc1.ValidationMsg = Nothing
        Me.lkMatlAcc1.ValidValueCheck = True
        Me.lkMatlAcc1.Value2 = Nothing
        Me.lkMatlAcc1.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkMatlAcc1, 0)
        '
        'lkpExpSalesAccKey
        '
        Me.lkpExpSalesAccKey._Name = "ExpSalesAccKey"
        Me.lkpExpSalesAccKey.BoundColumn = ""
        Me.lkpExpSalesAccKey.CancelFlag = False
        Me.lkpExpSalesAccKey.Caption = "Разх. за продажби"
        Me.lkpExpSalesAccKey.ChangeDataOnSelection = False
        Me.lkpExpSalesAccKey.ColorValidationStr = ""
        Me.lkpExpSalesAccKey.ColumnHeaders = Nothing
        Me.lkpExpSalesAccKey.ColumnsFormat = ""
        Me.lkpExpSalesAccKey.CommonValidationStr = Nothing
        Me.lkpExpSalesAccKey.Conn = Nothing
        Me.lkpExpSalesAccKey.CustomParams = Nothing
        Me.lkpExpSalesAccKey.DataField = "ExpSalesAccKey"
        Me.lkpExpSalesAccKey.DBTable = "Company"
        Me.lkpExpSalesAccKey.DisplayedFields = ""
        Me.lkpExpSalesAccKey.DropDownOnly = False
        Me.lkpExpSalesAccKey.EditingControlDataGridView = Nothing
        Me.lkpExpSalesAccKey.EditingControlFormattedValue = ""
        Me.lkpExpSalesAccKey.EditingControlRowIndex = 0
        Me.lkpExpSalesAccKey.EditingControlValueChanged = False
        Me.lkpExpSalesAccKey.EditOnlyOnNew = False
        Me.lkpExpSalesAccKey.EditView = Nothing
        Me.lkpExpSalesAccKey.EnabledOnlyOnFilter = False
        Me.lkpExpSalesAccKey.EnterJump = True
        Me.lkpExpSalesAccKey.EVInputFields = Nothing
        Me.lkpExpSalesAccKey.EVInputKeyField = Nothing
        Me.lkpExpSalesAccKey.EVOutputFields = Nothing
        Me.lkpExpSalesAccKey.Filter = Nothing
        Me.lkpExpSalesAccKey.FilterDelegate = Nothing
        Me.lkpExpSalesAccKey.JumpToElem = ""
        Me.lkpExpSalesAccKey.JumpValidationStr = ""
        resources.ApplyResources(Me.lkpExpSalesAccKey, "lkpExpSalesAccKey")
        Me.lkpExpSalesAccKey.MandatoryEntry = False
        Me.lkpExpSalesAccKey.Mask = ""
        Me.lkpExpSalesAccKey.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkpExpSalesAccKey.Name = "lkpExpSalesAccKey"
        Me.lkpExpSalesAccKey.NodeTypeField = Nothing
        Me.lkpExpSalesAccKey.OldValue = Nothing
        Me.lkpExpSalesAccKey.OleDbConn = Nothing
        Me.lkpExpSalesAccKey.ParentCell = Nothing
        Me.lkpExpSalesAccKey.ParentChildRelation = ""
        Me.lkpExpSalesAccKey.ParentColumn = Nothing
        Me.lkpExpSalesAccKey.ParentHolder = Nothing
        Me.lkpExpSalesAccKey.ReadOnly = False
        Me.lkpExpSalesAccKey.RemoveNonDigits = True
        Me.lkpExpSalesAccKey.RowMember = ""
        Me.lkpExpSalesAccKey.SortDesc = False
        Me.lkpExpSalesAccKey.StatusMessage = ""
        Me.lkpExpSalesAccKey.SuspendValueChanged = False
        Me.lkpExpSalesAccKey.TableRowMember = Nothing
        Me.lkpExpSalesAccKey.TagColumn = Nothing
        Me.lkpExpSalesAccKey.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.upper
        Me.lkpExpSalesAccKey.ToColor = ""
        Me.lkpExpSalesAccKey.ValidateCache = Nothing
        Me.lkpExpSalesAccKey.ValidationMsg = Nothing
        Me.lkpExpSalesAccKey.ValidValueCheck = True
        Me.lkpExpSalesAccKey.Value2 = Nothing
        Me.lkpExpSalesAccKey.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkpExpSalesAccKey, 0)
        '
        'lkpExpAdminAccKey
        '
        Me.lkpExpAdminAccKey._Name = "ExpAdminAccKey"
        Me.lkpExpAdminAccKey.BoundColumn = ""
        Me.lkpExpAdminAccKey.CancelFlag = False
        Me.lkpExpAdminAccKey.Caption = "Разx. за управление"
        Me.lkpExpAdminAccKey.ChangeDataOnSelection = False
        Me.lkpExpAdminAccKey.ColorValidationStr = ""
        Me.lkpExpAdminAccKey.ColumnHeaders = Nothing
        Me.lkpExpAdminAccKey.ColumnsFormat = ""
        Me.lkpExpAdminAccKey.CommonValidationStr = Nothing
        Me.lkpExpAdminAccKey.Conn = Nothing
        Me.lkpExpAdminAccKey.CustomParams = Nothing
        Me.lkpExpAdminAccKey.DataField = "ExpAdminAccKey"
        Me.lkpExpAdminAccKey.DBTable = "Company"
        Me.lkpExpAdminAccKey.DisplayedFields = ""
        Me.lkpExpAdminAccKey.DropDownOnly = False
        Me.lkpExpAdminAccKey.EditingControlDataGridView = Nothing
        Me.lkpExpAdminAccKey.EditingControlFormattedValue = ""
        Me.lkpExpAdminAccKey.EditingControlRowIndex = 0
        Me.lkpExpAdminAccKey.EditingControlValueChanged = False
        Me.lkpExpAdminAccKey.EditOnlyOnNew = False
        Me.lkpExpAdminAccKey.EditView = Nothing
        Me.lkpExpAdminAccKey.EnabledOnlyOnFilter = False
        Me.lkpExpAdminAccKey.EnterJump = True
        Me.lkpExpAdminAccKey.EVInputFields = Nothing
        Me.lkpExpAdminAccKey.EVInputKeyField = Nothing
        Me.lkpExpAdminAccKey.EVOutputFields = Nothing
        Me.lkpExpAdminAccKey.Filter = Nothing
        Me.lkpExpAdminAccKey.FilterDelegate = Nothing
        Me.lkpExpAdminAccKey.JumpToElem = ""
        Me.lkpExpAdminAccKey.JumpValidationStr = ""
        resources.ApplyResources(Me.lkpExpAdminAccKey, "lkpExpAdminAccKey")
        Me.lkpExpAdminAccKey.MandatoryEntry = False
        Me.lkpExpAdminAccKey.Mask = ""
        Me.lkpExpAdminAccKey.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkpExpAdminAccKey.Name = "lkpExpAdminAccKey"
        Me.lkpExpAdminAccKey.NodeTypeField = Nothing
        Me.lkpExpAdminAccKey.OldValue = Nothing
        Me.lkpExpAdminAccKey.OleDbConn = Nothing
        Me.lkpExpAdminAccKey.ParentCell = Nothing
        Me.lkpExpAdminAccKey.ParentChildRelation = ""
        Me.lkpExpAdminAccKey.ParentColumn = Nothing
        Me.lkpExpAdminAccKey.ParentHolder = Nothing
        Me.lkpExpAdminAccKey.ReadOnly = False
        Me.lkpExpAdminAccKey.RemoveNonDigits = True
        Me.lkpExpAdminAccKey.RowMember = ""
        Me.lkpExpAdminAccKey.SortDesc = False
        Me.lkpExpAdminAccKey.StatusMessage = ""
        Me.lkpExpAdminAccKey.SuspendValueChanged = False
        Me.lkpExpAdminAccKey.TableRowMember = Nothing
        Me.lkpExpAdminAccKey.TagColumn = Nothing
        Me.lkpExpAdminAccKey.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.upper
        Me.lkpExpAdminAccKey.ToColor = ""
        Me.lkpExpAdminAccKey.ValidateCache = Nothing
        Me.lkpExpAdminAccKey.ValidationMsg = Nothing
        Me.lkpExpAdminAccKey.ValidValueCheck = True
        Me.lkpExpAdminAccKey.Value2 = Nothing
        Me.lkpExpAdminAccKey.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkpExpAdminAccKey, 0)
        '
        'Label41
        '
        resources.ApplyResources(Me.Label41, "Label41")
        Me.Label41.Name = "Label41"
        Me.Label41.Tag = "_X"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label41, 0)
        '
        'drdExpDistribGroup
        '
        Me.drdExpDistribGroup._Name = Nothing
        Me.drdExpDistribGroup.Attribute = Nothing
        Me.drdExpDistribGroup.BackColor = System.Drawing.SystemColors.Window
        Me.drdExpDistribGroup.Caption = Nothing
        Me.drdExpDistribGroup.ColorValidationStr = Nothing
        Me.drdExpDistribGroup.CommonValidationsStr = Nothing
        Me.drdExpDistribGroup.DataField = Nothing
        Me.drdExpDistribGroup.DataFormat = Nothing
        Me.drdExpDistribGroup.DBTable = Nothing
        Me.drdExpDistribGroup.DisplayMember = "ItemText"
        Me.drdExpDistribGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drdExpDistribGroup.EditOnlyOnNew = False
        Me.drdExpDistribGroup.EnterJump = True
        Me.drdExpDistribGroup.IgnoreKeyUp = False
        Me.drdExpDistribGroup.InGrid = False
        Me.drdExpDistribGroup.JumpToElem = Nothing
        Me.drdExpDistribGroup.JumpValidationStr = Nothing
        resources.ApplyResources(Me.drdExpDistribGroup, "drdExpDistribGroup")
        Me.drdExpDistribGroup.MandatoryEntry = False
        Me.drdExpDistribGroup.Name = "drdExpDistribGroup"
        Me.drdExpDistribGroup.NameInVW = Nothing
        Me.drdExpDistribGroup.OldValue = Nothing
        Me.drdExpDistribGroup.ParentCell = Nothing
        Me.drdExpDistribGroup.ParentHolder = Nothing
        Me.drdExpDistribGroup.ReadOnly = False
        Me.drdExpDistribGroup.RowMember = Nothing
        Me.drdExpDistribGroup.SelItemValue = Nothing
        Me.drdExpDistribGroup.StatusMessage = Nothing
        Me.drdExpDistribGroup.TitlePlacement = RKbaseControlLib.RKbaseCombo.PlacementType.left
        Me.drdExpDistribGroup.ToColor = Nothing
        Me.drdExpDistribGroup.ValidationMsg = Nothing
        Me.drdExpDistribGroup.ValueMember = "ItemVal"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.drdExpDistribGroup, 0)
        '
        'Label40
        '
        resources.ApplyResources(Me.Label40, "Label40")
        Me.Label40.Name = "Label40"
        Me.Label40.Tag = "_X"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label40, 0)
        '
        'drdExpSalaryGroup
        '
        Me.drdExpSalaryGroup._Name = Nothing
        Me.drdExpSalaryGroup.Attribute = Nothing
        Me.drdExpSalaryGroup.BackColor = System.Drawing.SystemColors.Window
        Me.drdExpSalaryGroup.Caption = Nothing
        Me.drdExpSalaryGroup.ColorValidationStr = Nothing
        Me.drdExpSalaryGroup.CommonValidationsStr = Nothing
        Me.drdExpSalaryGroup.DataField = Nothing
        Me.drdExpSalaryGroup.DataFormat = Nothing
        Me.drdExpSalaryGroup.DBTable = Nothing
        Me.drdExpSalaryGroup.DisplayMember = "ItemText"
        Me.drdExpSalaryGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drdExpSalaryGroup.EditOnlyOnNew = False
        Me.drdExpSalaryGroup.EnterJump = True
        Me.drdExpSalaryGroup.IgnoreKeyUp = False
        Me.drdExpSalaryGroup.InGrid = False
        Me.drdExpSalaryGroup.JumpToElem = Nothing
        Me.drdExpSalaryGroup.JumpValidationStr = Nothing
        resources.ApplyResources(Me.drdExpSalaryGroup, "drdExpSalaryGroup")
        Me.drdExpSalaryGroup.MandatoryEntry = False
        Me.drdExpSalaryGroup.Name = "drdExpSalaryGroup"
        Me.drdExpSalaryGroup.NameInVW = Nothing
        Me.drdExpSalaryGroup.OldValue = Nothing
        Me.drdExpSalaryGroup.ParentCell = Nothing
        Me.drdExpSalaryGroup.ParentHolder = Nothing
        Me.drdExpSalaryGroup.ReadOnly = False
        Me.drdExpSalaryGroup.RowMember = Nothing
        Me.drdExpSalaryGroup.SelItemValue = Nothing
        Me.drdExpSalaryGroup.StatusMessage = Nothing
        Me.drdExpSalaryGroup.TitlePlacement = RKbaseControlLib.RKbaseCombo.PlacementType.left
        Me.drdExpSalaryGroup.ToColor = Nothing
        Me.drdExpSalaryGroup.ValidationMsg = Nothing
        Me.drdExpSalaryGroup.ValueMember = "ItemVal"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.drdExpSalaryGroup, 0)
        '
        'Label27
        '
        resources.ApplyResources(Me.Label27, "Label27")
        Me.Label27.Name = "Label27"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label27, 0)
        '
        'lkStockAcc1
        '
        Me.lkStockAcc1._Name = Nothing
        Me.lkStockAcc1.BoundColumn = ""
        Me.lkStockAcc1.CancelFlag = False
        Me.lkStockAcc1.Caption = Nothing
        Me.lkStockAcc1.ChangeDataOnSelection = False
        Me.lkStockAcc1.ColorValidationStr = Nothing
        Me.lkStockAcc1.ColumnHeaders = Nothing
        Me.lkStockAcc1.ColumnsFormat = Nothing
        Me.lkStockAcc1.CommonValidationStr = Nothing
        Me.lkStockAcc1.Conn = Nothing
        Me.lkStockAcc1.CustomParams = Nothing
        Me.lkStockAcc1.DataField = Nothing
        Me.lkStockAcc1.DBTable = Nothing
        Me.lkStockAcc1.DisplayedFields = ""
        Me.lkStockAcc1.DropDownOnly = False
        Me.lkStockAcc1.EditingControlDataGridView = Nothing
        Me.lkStockAcc1.EditingControlFormattedValue = ""
        Me.lkStockAcc1.EditingControlRowIndex = 0
        Me.lkStockAcc1.EditingControlValueChanged = True
        Me.lkStockAcc1.EditOnlyOnNew = False
        Me.lkStockAcc1.EditView = Nothing
        Me.lkStockAcc1.EnabledOnlyOnFilter = False
        Me.lkStockAcc1.EnterJump = True
        Me.lkStockAcc1.EVInputFields = Nothing
        Me.lkStockAcc1.EVInputKeyField = Nothing
        Me.lkStockAcc1.EVOutputFields = Nothing
        Me.lkStockAcc1.Filter = Nothing
        Me.lkStockAcc1.FilterDelegate = Nothing
        Me.lkStockAcc1.JumpToElem = Nothing
        Me.lkStockAcc1.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkStockAcc1, "lkStockAcc1")
        Me.lkStockAcc1.MandatoryEntry = False
        Me.lkStockAcc1.Mask = ""
        Me.lkStockAcc1.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkStockAcc1.Name = "lkStockAcc1"
        Me.lkStockAcc1.NodeTypeField = Nothing
        Me.lkStockAcc1.OldValue = Nothing
        Me.lkStockAcc1.OleDbConn = Nothing
        Me.lkStockAcc1.ParentCell = Nothing
        Me.lkStockAcc1.ParentChildRelation = Nothing
        Me.lkStockAcc1.ParentColumn = Nothing
        Me.lkStockAcc1.ParentHolder = Nothing
        Me.lkStockAcc1.ReadOnly = False
        Me.lkStockAcc1.RemoveNonDigits = True
        Me.lkStockAcc1.RowMember = ""
        Me.lkStockAcc1.SortDesc = False
        Me.lkStockAcc1.StatusMessage = Nothing
        Me.lkStockAcc1.SuspendValueChanged = False
        Me.lkStockAcc1.TableRowMember = Nothing
        Me.lkStockAcc1.TagColumn = Nothing
        Me.lkStockAcc1.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkStockAcc1.ToColor = Nothing
        Me.lkStockAcc1.ValidateCache = Nothing
        Me.lkStockAcc1.ValidationMsg = Nothing
        Me.lkStockAcc1.ValidValueCheck = True
        Me.lkStockAcc1.Value2 = Nothing
        Me.lkStockAcc1.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkStockAcc1, 0)
        '
        'Label28
        '
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.Name = "Label28"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label28, 0)
        '
        'lkpExpDistribAccKey
        '
        Me.lkpExpDistribAccKey._Name = "ExpDistribAccKey"
        Me.lkpExpDistribAccKey.BoundColumn = ""
        Me.lkpExpDistribAccKey.CancelFlag = False
        Me.lkpExpDistribAccKey.Caption = "Разпр. разходи"
        Me.lkpExpDistribAccKey.ChangeDataOnSelection = False
        Me.lkpExpDistribAccKey.ColorValidationStr = ""
        Me.lkpExpDistribAccKey.ColumnHeaders = Nothing
        Me.lkpExpDistribAccKey.ColumnsFormat = ""
        Me.lkpExpDistribAccKey.CommonValidationStr = Nothing
        Me.lkpExpDistribAccKey.Conn = Nothing
        Me.lkpExpDistribAccKey.CustomParams = Nothing
        Me.lkpExpDistribAccKey.DataField = "ExpDistribAccKey"
        Me.lkpExpDistribAccKey.DBTable = "Company"
        Me.lkpExpDistribAccKey.DisplayedFields = ""
        Me.lkpExpDistribAccKey.DropDownOnly = False
        Me.lkpExpDistribAccKey.EditingControlDataGridView = Nothing
        Me.lkpExpDistribAccKey.EditingControlFormattedValue = ""
        Me.lkpExpDistribAccKey.EditingControlRowIndex = 0
        Me.lkpExpDistribAccKey.EditingControlValueChanged = False
        Me.lkpExpDistribAccKey.EditOnlyOnNew = False
        Me.lkpExpDistribAccKey.EditView = Nothing
        Me.lkpExpDistribAccKey.EnabledOnlyOnFilter = False
        Me.lkpExpDistribAccKey.EnterJump = True
        Me.lkpExpDistribAccKey.EVInputFields = Nothing
        Me.lkpExpDistribAccKey.EVInputKeyField = Nothing
        Me.lkpExpDistribAccKey.EVOutputFields = Nothing
        Me.lkpExpDistribAccKey.Filter = Nothing
        Me.lkpExpDistribAccKey.FilterDelegate = Nothing
        Me.lkpExpDistribAccKey.JumpToElem = ""
        Me.lkpExpDistribAccKey.JumpValidationStr = ""
        resources.ApplyResources(Me.lkpExpDistribAccKey, "lkpExpDistribAccKey")
        Me.lkpExpDistribAccKey.MandatoryEntry = False
        Me.lkpExpDistribAccKey.Mask = ""
        Me.lkpExpDistribAccKey.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkpExpDistribAccKey.Name = "lkpExpDistribAccKey"
        Me.lkpExpDistribAccKey.NodeTypeField = Nothing
        Me.lkpExpDistribAccKey.OldValue = Nothing
        Me.lkpExpDistribAccKey.OleDbConn = Nothing
        Me.lkpExpDistribAccKey.ParentCell = Nothing
        Me.lkpExpDistribAccKey.ParentChildRelation = ""
        Me.lkpExpDistribAccKey.ParentColumn = Nothing
        Me.lkpExpDistribAccKey.ParentHolder = Nothing
        Me.lkpExpDistribAccKey.ReadOnly = False
        Me.lkpExpDistribAccKey.RemoveNonDigits = True
        Me.lkpExpDistribAccKey.RowMember = ""
        Me.lkpExpDistribAccKey.SortDesc = False
        Me.lkpExpDistribAccKey.StatusMessage = ""
        Me.lkpExpDistribAccKey.SuspendValueChanged = False
        Me.lkpExpDistribAccKey.TableRowMember = Nothing
        Me.lkpExpDistribAccKey.TagColumn = Nothing
        Me.lkpExpDistribAccKey.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.upper
        Me.lkpExpDistribAccKey.ToColor = ""
        Me.lkpExpDistribAccKey.ValidateCache = Nothing
        Me.lkpExpDistribAccKey.ValidationMsg = Nothing
        Me.lkpExpDistribAccKey.ValidValueCheck = True
        Me.lkpExpDistribAccKey.Value2 = Nothing
        Me.lkpExpDistribAccKey.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkpExpDistribAccKey, 0)
        '
        'lkProdAcc1
        '
        Me.lkProdAcc1._Name = Nothing
        Me.lkProdAcc1.BoundColumn = ""
        Me.lkProdAcc1.CancelFlag = False
        Me.lkProdAcc1.Caption = Nothing
        Me.lkProdAcc1.ChangeDataOnSelection = False
        Me.lkProdAcc1.ColorValidationStr = Nothing
        Me.lkProdAcc1.ColumnHeaders = Nothing
        Me.lkProdAcc1.ColumnsFormat = Nothing
        Me.lkProdAcc1.CommonValidationStr = Nothing
        Me.lkProdAcc1.Conn = Nothing
        Me.lkProdAcc1.CustomParams = Nothing
        Me.lkProdAcc1.DataField = Nothing
        Me.lkProdAcc1.DBTable = Nothing
        Me.lkProdAcc1.DisplayedFields = ""
        Me.lkProdAcc1.DropDownOnly = False
        Me.lkProdAcc1.EditingControlDataGridView = Nothing
        Me.lkProdAcc1.EditingControlFormattedValue = ""
        Me.lkProdAcc1.EditingControlRowIndex = 0
        Me.lkProdAcc1.EditingControlValueChanged = True
        Me.lkProdAcc1.EditOnlyOnNew = False
        Me.lkProdAcc1.EditView = Nothing
        Me.lkProdAcc1.EnabledOnlyOnFilter = False
        Me.lkProdAcc1.EnterJump = True
        Me.lkProdAcc1.EVInputFields = Nothing
        Me.lkProdAcc1.EVInputKeyField = Nothing
        Me.lkProdAcc1.EVOutputFields = Nothing
        Me.lkProdAcc1.Filter = Nothing
        Me.lkProdAcc1.FilterDelegate = Nothing
        Me.lkProdAcc1.JumpToElem = Nothing
        Me.lkProdAcc1.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkProdAcc1, "lkProdAcc1")
        Me.lkProdAcc1.MandatoryEntry = False
        Me.lkProdAcc1.Mask = ""
        Me.lkProdAcc1.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkProdAcc1.Name = "lkProdAcc1"
        Me.lkProdAcc1.NodeTypeField = Nothing
        Me.lkProdAcc1.OldValue = ""
        Me.lkProdAcc1.OleDbConn = Nothing
        Me.lkProdAcc1.ParentCell = Nothing
        Me.lkProdAcc1.ParentChildRelation = Nothing
        Me.lkProdAcc1.ParentColumn = Nothing
        Me.lkProdAcc1.ParentHolder = Nothing
        Me.lkProdAcc1.ReadOnly = False
        Me.lkProdAcc1.RemoveNonDigits = True
        Me.lkProdAcc1.RowMember = ""
        Me.lkProdAcc1.SortDesc = False
        Me.lkProdAcc1.StatusMessage = Nothing
        Me.lkProdAcc1.SuspendValueChanged = False
        Me.lkProdAcc1.TableRowMember = Nothing
        Me.lkProdAcc1.TagColumn = Nothing
        Me.lkProdAcc1.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkProdAcc1.ToColor = Nothing
        Me.lkProdAcc1.ValidateCache = Nothing
        Me.lkProdAcc1.ValidationMsg = Nothing
        Me.lkProdAcc1.ValidValueCheck = True
        Me.lkProdAcc1.Value2 = Nothing
        Me.lkProdAcc1.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkProdAcc1, 0)
        '
        'Label33
        '
        resources.ApplyResources(Me.Label33, "Label33")
        Me.Label33.Name = "Label33"
        Me.Label33.Tag = "_X"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label33, 0)
        '
        'Label29
        '
        resources.ApplyResources(Me.Label29, "Label29")
        Me.Label29.Name = "Label29"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label29, 0)
        '
        'lkIncomeAcc1
        '
        Me.lkIncomeAcc1._Name = Nothing
        Me.lkIncomeAcc1.BoundColumn = ""
        Me.lkIncomeAcc1.CancelFlag = False
        Me.lkIncomeAcc1.Caption = Nothing
        Me.lkIncomeAcc1.ChangeDataOnSelection = False
        Me.lkIncomeAcc1.ColorValidationStr = Nothing
        Me.lkIncomeAcc1.ColumnHeaders = Nothing
        Me.lkIncomeAcc1.ColumnsFormat = Nothing
        Me.lkIncomeAcc1.CommonValidationStr = Nothing
        Me.lkIncomeAcc1.Conn = Nothing
        Me.lkIncomeAcc1.CustomParams = Nothing
        Me.lkIncomeAcc1.DataField = Nothing
        Me.lkIncomeAcc1.DBTable = Nothing
        Me.lkIncomeAcc1.DisplayedFields = ""
        Me.lkIncomeAcc1.DropDownOnly = False
        Me.lkIncomeAcc1.EditingControlDataGridView = Nothing
        Me.lkIncomeAcc1.EditingControlFormattedValue = ""
        Me.lkIncomeAcc1.EditingControlRowIndex = 0
        Me.lkIncomeAcc1.EditingControlValueChanged = True
        Me.lkIncomeAcc1.EditOnlyOnNew = False
        Me.lkIncomeAcc1.EditView = Nothing
        Me.lkIncomeAcc1.EnabledOnlyOnFilter = False
        Me.lkIncomeAcc1.EnterJump = True
        Me.lkIncomeAcc1.EVInputFields = Nothing
        Me.lkIncomeAcc1.EVInputKeyField = Nothing
        Me.lkIncomeAcc1.EVOutputFields = Nothing
        Me.lkIncomeAcc1.Filter = Nothing
        Me.lkIncomeAcc1.FilterDelegate = Nothing
        Me.lkIncomeAcc1.JumpToElem = Nothing
        Me.lkIncomeAcc1.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkIncomeAcc1, "lkIncomeAcc1")
        Me.lkIncomeAcc1.MandatoryEntry = False
        Me.lkIncomeAcc1.Mask = ""
        Me.lkIncomeAcc1.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkIncomeAcc1.Name = "lkIncomeAcc1"
        Me.lkIncomeAcc1.NodeTypeField = Nothing
        Me.lkIncomeAcc1.OldValue = Nothing
        Me.lkIncomeAcc1.OleDbConn = Nothing
        Me.lkIncomeAcc1.ParentCell = Nothing
        Me.lkIncomeAcc1.ParentChildRelation = Nothing
        Me.lkIncomeAcc1.ParentColumn = Nothing
        Me.lkIncomeAcc1.ParentHolder = Nothing
        Me.lkIncomeAcc1.ReadOnly = False
        Me.lkIncomeAcc1.RemoveNonDigits = True
        Me.lkIncomeAcc1.RowMember = ""
        Me.lkIncomeAcc1.SortDesc = False
        Me.lkIncomeAcc1.StatusMessage = Nothing
        Me.lkIncomeAcc1.SuspendValueChanged = False
        Me.lkIncomeAcc1.TableRowMember = Nothing
        Me.lkIncomeAcc1.TagColumn = Nothing
        Me.lkIncomeAcc1.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkIncomeAcc1.ToColor = Nothing
        Me.lkIncomeAcc1.ValidateCache = Nothing
        Me.lkIncomeAcc1.ValidationMsg = Nothing
        Me.lkIncomeAcc1.ValidValueCheck = True
        Me.lkIncomeAcc1.Value2 = Nothing
        Me.lkIncomeAcc1.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkIncomeAcc1, 0)
        '
        'lkExpSalaryAccKey
        '
        Me.lkExpSalaryAccKey._Name = Nothing
        Me.lkExpSalaryAccKey.BoundColumn = ""
        Me.lkExpSalaryAccKey.CancelFlag = False
        Me.lkExpSalaryAccKey.Caption = Nothing
        Me.lkExpSalaryAccKey.ChangeDataOnSelection = False
        Me.lkExpSalaryAccKey.ColorValidationStr = Nothing
        Me.lkExpSalaryAccKey.ColumnHeaders = Nothing
        Me.lkExpSalaryAccKey.ColumnsFormat = Nothing
        Me.lkExpSalaryAccKey.CommonValidationStr = Nothing
        Me.lkExpSalaryAccKey.Conn = Nothing
        Me.lkExpSalaryAccKey.CustomParams = Nothing
        Me.lkExpSalaryAccKey.DataField = Nothing
        Me.lkExpSalaryAccKey.DBTable = Nothing
        Me.lkExpSalaryAccKey.DisplayedFields = ""
        Me.lkExpSalaryAccKey.DropDownOnly = False
        Me.lkExpSalaryAccKey.EditingControlDataGridView = Nothing
        Me.lkExpSalaryAccKey.EditingControlFormattedValue = ""
        Me.lkExpSalaryAccKey.EditingControlRowIndex = 0
        Me.lkExpSalaryAccKey.EditingControlValueChanged = True
        Me.lkExpSalaryAccKey.EditOnlyOnNew = False
        Me.lkExpSalaryAccKey.EditView = Nothing
        Me.lkExpSalaryAccKey.EnabledOnlyOnFilter = False
        Me.lkExpSalaryAccKey.EnterJump = True
        Me.lkExpSalaryAccKey.EVInputFields = Nothing
        Me.lkExpSalaryAccKey.EVInputKeyField = Nothing
        Me.lkExpSalaryAccKey.EVOutputFields = Nothing
        Me.lkExpSalaryAccKey.Filter = Nothing
        Me.lkExpSalaryAccKey.FilterDelegate = Nothing
        Me.lkExpSalaryAccKey.JumpToElem = Nothing
        Me.lkExpSalaryAccKey.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkExpSalaryAccKey, "lkExpSalaryAccKey")
        Me.lkExpSalaryAccKey.MandatoryEntry = False
        Me.lkExpSalaryAccKey.Mask = ""
        Me.lkExpSalaryAccKey.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkExpSalaryAccKey.Name = "lkExpSalaryAccKey"
        Me.lkExpSalaryAccKey.NodeTypeField = Nothing
        Me.lkExpSalaryAccKey.OldValue = Nothing
        Me.lkExpSalaryAccKey.OleDbConn = Nothing
        Me.lkExpSalaryAccKey.ParentCell = Nothing
        Me.lkExpSalaryAccKey.ParentChildRelation = Nothing
        Me.lkExpSalaryAccKey.ParentColumn = Nothing
        Me.lkExpSalaryAccKey.ParentHolder = Nothing
        Me.lkExpSalaryAccKey.ReadOnly = False
        Me.lkExpSalaryAccKey.RemoveNonDigits = True
        Me.lkExpSalaryAccKey.RowMember = ""
        Me.lkExpSalaryAccKey.SortDesc = False
        Me.lkExpSalaryAccKey.StatusMessage = Nothing
        Me.lkExpSalaryAccKey.SuspendValueChanged = False
        Me.lkExpSalaryAccKey.TableRowMember = Nothing
        Me.lkExpSalaryAccKey.TagColumn = Nothing
        Me.lkExpSalaryAccKey.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkExpSalaryAccKey.ToColor = Nothing
        Me.lkExpSalaryAccKey.ValidateCache = Nothing
        Me.lkExpSalaryAccKey.ValidationMsg = Nothing
        Me.lkExpSalaryAccKey.ValidValueCheck = True
        Me.lkExpSalaryAccKey.Value2 = Nothing
        Me.lkExpSalaryAccKey.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkExpSalaryAccKey, 0)
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label14, 0)
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label12, 0)
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label15, 0)
        '
        'lkExpCoopAccKey
        '
        Me.lkExpCoopAccKey._Name = Nothing
        Me.lkExpCoopAccKey.BoundColumn = ""
        Me.lkExpCoopAccKey.CancelFlag = False
        Me.lkExpCoopAccKey.Caption = Nothing
        Me.lkExpCoopAccKey.ChangeDataOnSelection = False
        Me.lkExpCoopAccKey.ColorValidationStr = Nothing
        Me.lkExpCoopAccKey.ColumnHeaders = Nothing
        Me.lkExpCoopAccKey.ColumnsFormat = Nothing
        Me.lkExpCoopAccKey.CommonValidationStr = Nothing
        Me.lkExpCoopAccKey.Conn = Nothing
        Me.lkExpCoopAccKey.CustomParams = Nothing
        Me.lkExpCoopAccKey.DataField = Nothing
        Me.lkExpCoopAccKey.DBTable = Nothing
        Me.lkExpCoopAccKey.DisplayedFields = ""
        Me.lkExpCoopAccKey.DropDownOnly = False
        Me.lkExpCoopAccKey.EditingControlDataGridView = Nothing
        Me.lkExpCoopAccKey.EditingControlFormattedValue = ""
        Me.lkExpCoopAccKey.EditingControlRowIndex = 0
        Me.lkExpCoopAccKey.EditingControlValueChanged = True
        Me.lkExpCoopAccKey.EditOnlyOnNew = False
        Me.lkExpCoopAccKey.EditView = Nothing
        Me.lkExpCoopAccKey.EnabledOnlyOnFilter = False
        Me.lkExpCoopAccKey.EnterJump = True
        Me.lkExpCoopAccKey.EVInputFields = Nothing
        Me.lkExpCoopAccKey.EVInputKeyField = Nothing
        Me.lkExpCoopAccKey.EVOutputFields = Nothing
        Me.lkExpCoopAccKey.Filter = Nothing
        Me.lkExpCoopAccKey.FilterDelegate = Nothing
        Me.lkExpCoopAccKey.JumpToElem = Nothing
        Me.lkExpCoopAccKey.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkExpCoopAccKey, "lkExpCoopAccKey")
        Me.lkExpCoopAccKey.MandatoryEntry = False
        Me.lkExpCoopAccKey.Mask = ""
        Me.lkExpCoopAccKey.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkExpCoopAccKey.Name = "lkExpCoopAccKey"
        Me.lkExpCoopAccKey.NodeTypeField = Nothing
        Me.lkExpCoopAccKey.OldValue = Nothing
        Me.lkExpCoopAccKey.OleDbConn = Nothing
        Me.lkExpCoopAccKey.ParentCell = Nothing
        Me.lkExpCoopAccKey.ParentChildRelation = Nothing
        Me.lkExpCoopAccKey.ParentColumn = Nothing
        Me.lkExpCoopAccKey.ParentHolder = Nothing
        Me.lkExpCoopAccKey.ReadOnly = False
        Me.lkExpCoopAccKey.RemoveNonDigits = True
        Me.lkExpCoopAccKey.RowMember = ""
        Me.lkExpCoopAccKey.SortDesc = False
        Me.lkExpCoopAccKey.StatusMessage = Nothing
        Me.lkExpCoopAccKey.SuspendValueChanged = False
        Me.lkExpCoopAccKey.TableRowMember = Nothing
        Me.lkExpCoopAccKey.TagColumn = Nothing
        Me.lkExpCoopAccKey.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkExpCoopAccKey.ToColor = Nothing
        Me.lkExpCoopAccKey.ValidateCache = Nothing
        Me.lkExpCoopAccKey.ValidationMsg = Nothing
        Me.lkExpCoopAccKey.ValidValueCheck = True
        Me.lkExpCoopAccKey.Value2 = Nothing
        Me.lkExpCoopAccKey.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkExpCoopAccKey, 0)
        '
        'lkExpMatlAccKey1
        '
        Me.lkExpMatlAccKey1._Name = Nothing
        Me.lkExpMatlAccKey1.BoundColumn = ""
        Me.lkExpMatlAccKey1.CancelFlag = False
        Me.lkExpMatlAccKey1.Caption = Nothing
        Me.lkExpMatlAccKey1.ChangeDataOnSelection = False
        Me.lkExpMatlAccKey1.ColorValidationStr = Nothing
        Me.lkExpMatlAccKey1.ColumnHeaders = Nothing
        Me.lkExpMatlAccKey1.ColumnsFormat = Nothing
        Me.lkExpMatlAccKey1.CommonValidationStr = Nothing
        Me.lkExpMatlAccKey1.Conn = Nothing
        Me.lkExpMatlAccKey1.CustomParams = Nothing
        Me.lkExpMatlAccKey1.DataField = Nothing
        Me.lkExpMatlAccKey1.DBTable = Nothing
        Me.lkExpMatlAccKey1.DisplayedFields = ""
        Me.lkExpMatlAccKey1.DropDownOnly = False
        Me.lkExpMatlAccKey1.EditingControlDataGridView = Nothing
        Me.lkExpMatlAccKey1.EditingControlFormattedValue = ""
        Me.lkExpMatlAccKey1.EditingControlRowIndex = 0
        Me.lkExpMatlAccKey1.EditingControlValueChanged = True
        Me.lkExpMatlAccKey1.EditOnlyOnNew = False
        Me.lkExpMatlAccKey1.EditView = Nothing
        Me.lkExpMatlAccKey1.EnabledOnlyOnFilter = False
        Me.lkExpMatlAccKey1.EnterJump = True
        Me.lkExpMatlAccKey1.EVInputFields = Nothing
        Me.lkExpMatlAccKey1.EVInputKeyField = Nothing
        Me.lkExpMatlAccKey1.EVOutputFields = Nothing
        Me.lkExpMatlAccKey1.Filter = Nothing
        Me.lkExpMatlAccKey1.FilterDelegate = Nothing
        Me.lkExpMatlAccKey1.JumpToElem = Nothing
        Me.lkExpMatlAccKey1.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkExpMatlAccKey1, "lkExpMatlAccKey1")
        Me.lkExpMatlAccKey1.MandatoryEntry = False
        Me.lkExpMatlAccKey1.Mask = ""
        Me.lkExpMatlAccKey1.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkExpMatlAccKey1.Name = "lkExpMatlAccKey1"
        Me.lkExpMatlAccKey1.NodeTypeField = Nothing
        Me.lkExpMatlAccKey1.OldValue = Nothing
        Me.lkExpMatlAccKey1.OleDbConn = Nothing
        Me.lkExpMatlAccKey1.ParentCell = Nothing
        Me.lkExpMatlAccKey1.ParentChildRelation = Nothing
        Me.lkExpMatlAccKey1.ParentColumn = Nothing
        Me.lkExpMatlAccKey1.ParentHolder = Nothing
        Me.lkExpMatlAccKey1.ReadOnly = False
        Me.lkExpMatlAccKey1.RemoveNonDigits = True
        Me.lkExpMatlAccKey1.RowMember = ""
        Me.lkExpMatlAccKey1.SortDesc = False
        Me.lkExpMatlAccKey1.StatusMessage = Nothing
        Me.lkExpMatlAccKey1.SuspendValueChanged = False
        Me.lkExpMatlAccKey1.TableRowMember = Nothing
        Me.lkExpMatlAccKey1.TagColumn = Nothing
        Me.lkExpMatlAccKey1.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkExpMatlAccKey1.ToColor = Nothing
        Me.lkExpMatlAccKey1.ValidateCache = Nothing
        Me.lkExpMatlAccKey1.ValidationMsg = Nothing
        Me.lkExpMatlAccKey1.ValidValueCheck = True
        Me.lkExpMatlAccKey1.Value2 = Nothing
        Me.lkExpMatlAccKey1.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkExpMatlAccKey1, 0)
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label13, 0)
        '
        'lkExpMainAccKey1
        '
        Me.lkExpMainAccKey1._Name = Nothing
        Me.lkExpMainAccKey1.BoundColumn = ""
        Me.lkExpMainAccKey1.CancelFlag = False
        Me.lkExpMainAccKey1.Caption = Nothing
        Me.lkExpMainAccKey1.ChangeDataOnSelection = False
        Me.lkExpMainAccKey1.ColorValidationStr = Nothing
        Me.lkExpMainAccKey1.ColumnHeaders = Nothing
        Me.lkExpMainAccKey1.ColumnsFormat = Nothing
        Me.lkExpMainAccKey1.CommonValidationStr = Nothing
        Me.lkExpMainAccKey1.Conn = Nothing
        Me.lkExpMainAccKey1.CustomParams = Nothing
        Me.lkExpMainAccKey1.DataField = Nothing
        Me.lkExpMainAccKey1.DBTable = Nothing
        Me.lkExpMainAccKey1.DisplayedFields = ""
        Me.lkExpMainAccKey1.DropDownOnly = False
        Me.lkExpMainAccKey1.EditingControlDataGridView = Nothing
        Me.lkExpMainAccKey1.EditingControlFormattedValue = ""
        Me.lkExpMainAccKey1.EditingControlRowIndex = 0
        Me.lkExpMainAccKey1.EditingControlValueChanged = True
        Me.lkExpMainAccKey1.EditOnlyOnNew = False
        Me.lkExpMainAccKey1.EditView = Nothing
        Me.lkExpMainAccKey1.EnabledOnlyOnFilter = False
        Me.lkExpMainAccKey1.EnterJump = True
        Me.lkExpMainAccKey1.EVInputFields = Nothing
        Me.lkExpMainAccKey1.EVInputKeyField = Nothing
        Me.lkExpMainAccKey1.EVOutputFields = Nothing
        Me.lkExpMainAccKey1.Filter = Nothing
        Me.lkExpMainAccKey1.FilterDelegate = Nothing
        Me.lkExpMainAccKey1.JumpToElem = Nothing
        Me.lkExpMainAccKey1.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkExpMainAccKey1, "lkExpMainAccKey1")
        Me.lkExpMainAccKey1.MandatoryEntry = False
        Me.lkExpMainAccKey1.Mask = ""
        Me.lkExpMainAccKey1.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkExpMainAccKey1.Name = "lkExpMainAccKey1"
        Me.lkExpMainAccKey1.NodeTypeField = Nothing
        Me.lkExpMainAccKey1.OldValue = Nothing
        Me.lkExpMainAccKey1.OleDbConn = Nothing
        Me.lkExpMainAccKey1.ParentCell = Nothing
        Me.lkExpMainAccKey1.ParentChildRelation = Nothing
        Me.lkExpMainAccKey1.ParentColumn = Nothing
        Me.lkExpMainAccKey1.ParentHolder = Nothing
        Me.lkExpMainAccKey1.ReadOnly = False
        Me.lkExpMainAccKey1.RemoveNonDigits = True
        Me.lkExpMainAccKey1.RowMember = ""
        Me.lkExpMainAccKey1.SortDesc = False
        Me.lkExpMainAccKey1.StatusMessage = Nothing
        Me.lkExpMainAccKey1.SuspendValueChanged = False
        Me.lkExpMainAccKey1.TableRowMember = Nothing
        Me.lkExpMainAccKey1.TagColumn = Nothing
        Me.lkExpMainAccKey1.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkExpMainAccKey1.ToColor = Nothing
        Me.lkExpMainAccKey1.ValidateCache = Nothing
        Me.lkExpMainAccKey1.ValidationMsg = Nothing
        Me.lkExpMainAccKey1.ValidValueCheck = True
        Me.lkExpMainAccKey1.Value2 = Nothing
        Me.lkExpMainAccKey1.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkExpMainAccKey1, 0)
        '
        'tpMaterials
        '
        Me.tpMaterials.Controls.Add(Me.lblProductGroup2)
        Me.tpMaterials.Controls.Add(Me.lkpProductGroup2)
        Me.tpMaterials.Controls.Add(Me.lkpProductCategory2)
        Me.tpMaterials.Controls.Add(Me.Label30)
        Me.tpMaterials.Controls.Add(Me.lkExpMainAcc2)
        Me.tpMaterials.Controls.Add(Me.chkMatlContr)
        Me.tpMaterials.Controls.Add(Me.Label20)
        Me.tpMaterials.Controls.Add(Me.lkpMatlWrhID)
        Me.tpMaterials.Controls.Add(Me.Label23)
        Me.tpMaterials.Controls.Add(Me.Label16)
        Me.tpMaterials.Controls.Add(Me.lkExpMatlAcc2)
        Me.tpMaterials.Controls.Add(Me.Label4)
        Me.tpMaterials.Controls.Add(Me.lkIncomeAcc2)
        Me.tpMaterials.Controls.Add(Me.Label7)
        Me.tpMaterials.Controls.Add(Me.lkMatlAcc2)
        Me.tpMaterials.Controls.Add(Me.Label2)
        Me.tpMaterials.Controls.Add(Me.txtMaterialMask)
        resources.ApplyResources(Me.tpMaterials, "tpMaterials")
        Me.tpMaterials.Name = "tpMaterials"
        Me.tpMaterials.UseVisualStyleBackColor = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.tpMaterials, 0)
        '
        'lblProductGroup2
        '
        resources.ApplyResources(Me.lblProductGroup2, "lblProductGroup2")
        Me.lblProductGroup2.Name = "lblProductGroup2"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lblProductGroup2, 0)
        '
        'lkpProductGroup2
        '
        Me.lkpProductGroup2._Name = Nothing
        Me.lkpProductGroup2.BigSize = False
        Me.lkpProductGroup2.BoundColumn = "ID"
        Me.lkpProductGroup2.CancelFlag = False
        Me.lkpProductGroup2.Caption = "Продуктова група"
        Me.lkpProductGroup2.ChangeDataOnSelection = False
        Me.lkpProductGroup2.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.lkpProductGroup2.ColorValidationStr = Nothing
        Me.lkpProductGroup2.ColumnHeaders = Nothing
        Me.lkpProductGroup2.ColumnsFormat = Nothing
        Me.lkpProductGroup2.Command = Nothing
        Me.lkpProductGroup2.CommandParameter = Nothing
        Me.lkpProductGroup2.CommonValidationStr = Nothing
        Me.lkpProductGroup2.Conn = Nothing
        Me.lkpProductGroup2.CustomParams = Nothing
        Me.lkpProductGroup2.DataField = Nothing
        Me.lkpProductGroup2.DataFormat = Nothing
        Me.lkpProductGroup2.DBTable = Nothing
        Me.lkpProductGroup2.DisplayedFields = "Name"
        Me.lkpProductGroup2.DropDownOnly = False
        Me.lkpProductGroup2.EditingControlDataGridView = Nothing
        Me.lkpProductGroup2.EditingControlFormattedValue = ""
        Me.lkpProductGroup2.EditingControlRowIndex = 0
        Me.lkpProductGroup2.EditingControlValueChanged = False
        Me.lkpProductGroup2.EditOnlyOnNew = False
        Me.lkpProductGroup2.EditView = Nothing
        Me.lkpProductGroup2.EnabledOnlyOnFilter = False
        Me.lkpProductGroup2.EnterJump = True
        Me.lkpProductGroup2.EVInputFields = Nothing
        Me.lkpProductGroup2.EVInputKeyField = Nothing
        Me.lkpProductGroup2.EVOutputFields = Nothing
        Me.lkpProductGroup2.Filter = Nothing
        Me.lkpProductGroup2.FilterDelegate = Nothing
        Me.lkpProductGroup2.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.None
        Me.lkpProductGroup2.IgnoreKeyUp = False
        Me.lkpProductGroup2.IsModeSet = True
        Me.lkpProductGroup2.IsValid = False
        Me.lkpProductGroup2.JumpToElem = Nothing
        Me.lkpProductGroup2.JumpValidationStr = Nothing
        Me.lkpProductGroup2.KeyboardLayout = RKbaseControlLib.RKbaseUIHelper.KeyboardLayout.Default
        Me.lkpProductGroup2.Label = Nothing
        resources.ApplyResources(Me.lkpProductGroup2, "lkpProductGroup2")
        Me.lkpProductGroup2.MandatoryEntry = False
        Me.lkpProductGroup2.MaxListSize = 0
        Me.lkpProductGroup2.Mode = RKbaseControlLib.LookupModes.sqllist
        Me.lkpProductGroup2.Name = "lkpProductGroup2"
        Me.lkpProductGroup2.NodeTypeField = Nothing
        Me.lkpProductGroup2.OldValue = Nothing
        Me.lkpProductGroup2.OleDbConn = Nothing
        Me.lkpProductGroup2.OrderBy = Nothing
        Me.lkpProductGroup2.ParentCell = Nothing
        Me.lkpProductGroup2.ParentChildRelation = "ParentID,ID"
        Me.lkpProductGroup2.ParentHolder = Nothing
        Me.lkpProductGroup2.ReadOnly = False
        Me.lkpProductGroup2.RowMember = "vProductGroup"
        Me.lkpProductGroup2.SkipOneValidation = False
        Me.lkpProductGroup2.SortDesc = False
        Me.lkpProductGroup2.SourceField = Nothing
        Me.lkpProductGroup2.SourceTable = Nothing
        Me.lkpProductGroup2.StatusMessage = Nothing
        Me.lkpProductGroup2.SuspendValueChanged = False
        Me.lkpProductGroup2.TableRowMember = Nothing
        Me.lkpProductGroup2.TagColumn = Nothing
        Me.lkpProductGroup2.TitlePlacement = RKbaseControlLib.RKbaseLookup.PlacementType.left
        Me.lkpProductGroup2.ToColor = Nothing
        Me.lkpProductGroup2.ValidateCache = Nothing
        Me.lkpProductGroup2.ValidationMsg = Nothing
        Me.lkpProductGroup2.ValidValueCheck = True
        Me.lkpProductGroup2.Value2 = Nothing
        Me.lkpProductGroup2.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkpProductGroup2, 0)
        '
        'lkpProductCategory2
        '
        Me.lkpProductCategory2._Name = Nothing
        Me.lkpProductCategory2.BigSize = False
        Me.lkpProductCategory2.BoundColumn = "ID"
        Me.lkpProductCategory2.CancelFlag = False
        Me.lkpProductCategory2.Caption = "Продуктова категория"
        Me.lkpProductCategory2.ChangeDataOnSelection = False
        Me.lkpProductCategory2.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.lkpProductCategory2.ColorValidationStr = Nothing
        Me.lkpProductCategory2.ColumnHeaders = Nothing
        Me.lkpProductCategory2.ColumnsFormat = Nothing
        Me.lkpProductCategory2.Command = Nothing
        Me.lkpProductCategory2.CommandParameter = Nothing
        Me.lkpProductCategory2.CommonValidationStr = Nothing
        Me.lkpProductCategory2.Conn = Nothing
        Me.lkpProductCategory2.CustomParams = Nothing
        Me.lkpProductCategory2.DataField = Nothing
        Me.lkpProductCategory2.DataFormat = Nothing
        Me.lkpProductCategory2.DBTable = Nothing
        Me.lkpProductCategory2.DisplayedFields = "Name"
        Me.lkpProductCategory2.DropDownOnly = False
        Me.lkpProductCategory2.EditingControlDataGridView = Nothing
        Me.lkpProductCategory2.EditingControlFormattedValue = ""
        Me.lkpProductCategory2.EditingControlRowIndex = 0
        Me.lkpProductCategory2.EditingControlValueChanged = False
        Me.lkpProductCategory2.EditOnlyOnNew = False
        Me.lkpProductCategory2.EditView = Nothing
        Me.lkpProductCategory2.EnabledOnlyOnFilter = False
        Me.lkpProductCategory2.EnterJump = True
        Me.lkpProductCategory2.EVInputFields = Nothing
        Me.lkpProductCategory2.EVInputKeyField = Nothing
        Me.lkpProductCategory2.EVOutputFields = Nothing
        Me.lkpProductCategory2.Filter = Nothing
        Me.lkpProductCategory2.FilterDelegate = Nothing
        Me.lkpProductCategory2.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.None
        Me.lkpProductCategory2.IgnoreKeyUp = False
        Me.lkpProductCategory2.IsModeSet = True
        Me.lkpProductCategory2.IsValid = False
        Me.lkpProductCategory2.JumpToElem = Nothing
        Me.lkpProductCategory2.JumpValidationStr = Nothing
        Me.lkpProductCategory2.KeyboardLayout = RKbaseControlLib.RKbaseUIHelper.KeyboardLayout.Default
        Me.lkpProductCategory2.Label = Nothing
        resources.ApplyResources(Me.lkpProductCategory2, "lkpProductCategory2")
        Me.lkpProductCategory2.MandatoryEntry = False
        Me.lkpProductCategory2.MaxListSize = 0
        Me.lkpProductCategory2.Mode = RKbaseControlLib.LookupModes.sqllist
        Me.lkpProductCategory2.Name = "lkpProductCategory2"
        Me.lkpProductCategory2.NodeTypeField = Nothing
        Me.lkpProductCategory2.OldValue = Nothing
        Me.lkpProductCategory2.OleDbConn = Nothing
        Me.lkpProductCategory2.OrderBy = Nothing
        Me.lkpProductCategory2.ParentCell = Nothing
        Me.lkpProductCategory2.ParentChildRelation = "ParentID,ID"
        Me.lkpProductCategory2.ParentHolder = Nothing
        Me.lkpProductCategory2.ReadOnly = False
        Me.lkpProductCategory2.RowMember = "vProductCategory"
        Me.lkpProductCategory2.SkipOneValidation = False
        Me.lkpProductCategory2.SortDesc = False
        Me.lkpProductCategory2.SourceField = Nothing
        Me.lkpProductCategory2.SourceTable = Nothing
        Me.lkpProductCategory2.StatusMessage = Nothing
        Me.lkpProductCategory2.SuspendValueChanged = False
        Me.lkpProductCategory2.TableRowMember = Nothing
        Me.lkpProductCategory2.TagColumn = Nothing
        Me.lkpProductCategory2.TitlePlacement = RKbaseControlLib.RKbaseLookup.PlacementType.left
        Me.lkpProductCategory2.ToColor = Nothing
        Me.lkpProductCategory2.ValidateCache = Nothing
        Me.lkpProductCategory2.ValidationMsg = Nothing
        Me.lkpProductCategory2.ValidValueCheck = True
        Me.lkpProductCategory2.Value2 = Nothing
        Me.lkpProductCategory2.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkpProductCategory2, 0)
        '
        'Label30
        '
        resources.ApplyResources(Me.Label30, "Label30")
        Me.Label30.Name = "Label30"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label30, 0)
        '
        'lkExpMainAcc2
        '
        Me.lkExpMainAcc2._Name = Nothing
        Me.lkExpMainAcc2.BoundColumn = ""
        Me.lkExpMainAcc2.CancelFlag = False
        Me.lkExpMainAcc2.Caption = Nothing
        Me.lkExpMainAcc2.ChangeDataOnSelection = False
        Me.lkExpMainAcc2.ColorValidationStr = Nothing
        Me.lkExpMainAcc2.ColumnHeaders = Nothing
        Me.lkExpMainAcc2.ColumnsFormat = Nothing
        Me.lkExpMainAcc2.CommonValidationStr = Nothing
        Me.lkExpMainAcc2.Conn = Nothing
        Me.lkExpMainAcc2.CustomParams = Nothing
        Me.lkExpMainAcc2.DataField = Nothing
        Me.lkExpMainAcc2.DBTable = Nothing
        Me.lkExpMainAcc2.DisplayedFields = ""
        Me.lkExpMainAcc2.DropDownOnly = False
        Me.lkExpMainAcc2.EditingControlDataGridView = Nothing
        Me.lkExpMainAcc2.EditingControlFormattedValue = ""
        Me.lkExpMainAcc2.EditingControlRowIndex = 0
        Me.lkExpMainAcc2.EditingControlValueChanged = True
        Me.lkExpMainAcc2.EditOnlyOnNew = False
        Me.lkExpMainAcc2.EditView = Nothing
        Me.lkExpMainAcc2.EnabledOnlyOnFilter = False
        Me.lkExpMainAcc2.EnterJump = True
        Me.lkExpMainAcc2.EVInputFields = Nothing
        Me.lkExpMainAcc2.EVInputKeyField = Nothing
        Me.lkExpMainAcc2.EVOutputFields = Nothing
        Me.lkExpMainAcc2.Filter = Nothing
        Me.lkExpMainAcc2.FilterDelegate = Nothing
        Me.lkExpMainAcc2.JumpToElem = Nothing
        Me.lkExpMainAcc2.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkExpMainAcc2, "lkExpMainAcc2")
        Me.lkExpMainAcc2.MandatoryEntry = False
        Me.lkExpMainAcc2.Mask = ""
        Me.lkExpMainAcc2.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkExpMainAcc2.Name = "lkExpMainAcc2"
        Me.lkExpMainAcc2.NodeTypeField = Nothing
        Me.lkExpMainAcc2.OldValue = Nothing
        Me.lkExpMainAcc2.OleDbConn = Nothing
        Me.lkExpMainAcc2.ParentCell = Nothing
        Me.lkExpMainAcc2.ParentChildRelation = Nothing
        Me.lkExpMainAcc2.ParentColumn = Nothing
        Me.lkExpMainAcc2.ParentHolder = Nothing
        Me.lkExpMainAcc2.ReadOnly = False
        Me.lkExpMainAcc2.RemoveNonDigits = True
        Me.lkExpMainAcc2.RowMember = ""
        Me.lkExpMainAcc2.SortDesc = False
        Me.lkExpMainAcc2.StatusMessage = Nothing
        Me.lkExpMainAcc2.SuspendValueChanged = False
        Me.lkExpMainAcc2.TableRowMember = Nothing
        Me.lkExpMainAcc2.TagColumn = Nothing
        Me.lkExpMainAcc2.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkExpMainAcc2.ToColor = Nothing
        Me.lkExpMainAcc2.ValidateCache = Nothing
        Me.lkExpMainAcc2.ValidationMsg = Nothing
        Me.lkExpMainAcc2.ValidValueCheck = True
        Me.lkExpMainAcc2.Value2 = Nothing
        Me.lkExpMainAcc2.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkExpMainAcc2, 1)
        '
        'chkMatlContr
        '
        Me.chkMatlContr._Name = Nothing
        resources.ApplyResources(Me.chkMatlContr, "chkMatlContr")
        Me.chkMatlContr.Caption = Nothing
        Me.chkMatlContr.ColorValidationStr = Nothing
        Me.chkMatlContr.CommonValidationStr = Nothing
        Me.chkMatlContr.DataField = Nothing
        Me.chkMatlContr.DBTable = Nothing
        Me.chkMatlContr.EditOnlyOnNew = False
        Me.chkMatlContr.EnabledInput = True
        Me.chkMatlContr.EnterJump = False
        Me.chkMatlContr.JumpToElem = Nothing
        Me.chkMatlContr.JumpValidationStr = Nothing
        Me.chkMatlContr.MandatoryEntry = False
        Me.chkMatlContr.Name = "chkMatlContr"
        Me.chkMatlContr.OldValue = Nothing
        Me.chkMatlContr.ParentCell = Nothing
        Me.chkMatlContr.ParentHolder = Nothing
        Me.chkMatlContr.ReadOnly = False
        Me.chkMatlContr.StatusMessage = Nothing
        Me.chkMatlContr.TitlePlacement = RKbaseControlLib.RKbaseCheckBox.PlacementType.left
        Me.chkMatlContr.ToColor = Nothing
        Me.chkMatlContr.UseVisualStyleBackColor = True
        Me.chkMatlContr.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.chkMatlContr, 1)
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.Name = "Label20"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label20, 1)
        '
        'lkpMatlWrhID
        '
        Me.lkpMatlWrhID._Name = Nothing
        Me.lkpMatlWrhID.BigSize = False
        Me.lkpMatlWrhID.BoundColumn = "WarehouseMasterID"
        Me.lkpMatlWrhID.CancelFlag = False
        Me.lkpMatlWrhID.Caption = Nothing
        Me.lkpMatlWrhID.ChangeDataOnSelection = False
        Me.lkpMatlWrhID.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.lkpMatlWrhID.ColorValidationStr = Nothing
        Me.lkpMatlWrhID.ColumnHeaders = "#,Наименование"
        Me.lkpMatlWrhID.ColumnsFormat = Nothing
        Me.lkpMatlWrhID.Command = Nothing
        Me.lkpMatlWrhID.CommandParameter = Nothing
        Me.lkpMatlWrhID.CommonValidationStr = Nothing
        Me.lkpMatlWrhID.Conn = Nothing
        Me.lkpMatlWrhID.CustomParams = Nothing
        Me.lkpMatlWrhID.DataField = Nothing
        Me.lkpMatlWrhID.DataFormat = Nothing
        Me.lkpMatlWrhID.DBTable = Nothing
        Me.lkpMatlWrhID.DisplayedFields = "WarehouseMasterID,WarehouseName"
        Me.lkpMatlWrhID.DropDownOnly = False
        Me.lkpMatlWrhID.EditingControlDataGridView = Nothing
        Me.lkpMatlWrhID.EditingControlFormattedValue = ""
        Me.lkpMatlWrhID.EditingControlRowIndex = 0
        Me.lkpMatlWrhID.EditingControlValueChanged = False
        Me.lkpMatlWrhID.EditOnlyOnNew = False
        Me.lkpMatlWrhID.EditView = Nothing
        Me.lkpMatlWrhID.EnabledOnlyOnFilter = False
        Me.lkpMatlWrhID.EnterJump = True
        Me.lkpMatlWrhID.EVInputFields = Nothing
        Me.lkpMatlWrhID.EVInputKeyField = Nothing
        Me.lkpMatlWrhID.EVOutputFields = Nothing
        Me.lkpMatlWrhID.Filter = Nothing
        Me.lkpMatlWrhID.FilterDelegate = Nothing
        Me.lkpMatlWrhID.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.None
        Me.lkpMatlWrhID.IgnoreKeyUp = False
        Me.lkpMatlWrhID.IsModeSet = True
        Me.lkpMatlWrhID.IsValid = False
        Me.lkpMatlWrhID.JumpToElem = Nothing
        Me.lkpMatlWrhID.JumpValidationStr = Nothing
        Me.lkpMatlWrhID.KeyboardLayout = RKbaseControlLib.RKbaseUIHelper.KeyboardLayout.Default
        Me.lkpMatlWrhID.Label = Nothing
        resources.ApplyResources(Me.lkpMatlWrhID, "lkpMatlWrhID")
        Me.lkpMatlWrhID.MandatoryEntry = False
        Me.lkpMatlWrhID.MaxListSize = 0
        Me.lkpMatlWrhID.Mode = RKbaseControlLib.LookupModes.sqlquery
        Me.lkpMatlWrhID.Name = "lkpMatlWrhID"
        Me.lkpMatlWrhID.NodeTypeField = Nothing
        Me.lkpMatlWrhID.OldValue = Nothing
        Me.lkpMatlWrhID.OleDbConn = Nothing
        Me.lkpMatlWrhID.OrderBy = Nothing
        Me.lkpMatlWrhID.ParentCell = Nothing
        Me.lkpMatlWrhID.ParentChildRelation = Nothing
        Me.lkpMatlWrhID.ParentHolder = Nothing
        Me.lkpMatlWrhID.ReadOnly = False
        Me.lkpMatlWrhID.RowMember = "WarehouseMaster"
        Me.lkpMatlWrhID.SkipOneValidation = False
        Me.lkpMatlWrhID.SortDesc = False
        Me.lkpMatlWrhID.SourceField = Nothing
        Me.lkpMatlWrhID.SourceTable = Nothing
        Me.lkpMatlWrhID.StatusMessage = Nothing
        Me.lkpMatlWrhID.SuspendValueChanged = False
        Me.lkpMatlWrhID.TableRowMember = Nothing
        Me.lkpMatlWrhID.TagColumn = Nothing
        Me.lkpMatlWrhID.TitlePlacement = RKbaseControlLib.RKbaseLookup.PlacementType.left
        Me.lkpMatlWrhID.ToColor = Nothing
        Me.lkpMatlWrhID.ValidateCache = Nothing
        Me.lkpMatlWrhID.ValidationMsg = Nothing
        Me.lkpMatlWrhID.ValidValueCheck = True
        Me.lkpMatlWrhID.Value2 = Nothing
        Me.lkpMatlWrhID.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkpMatlWrhID, 1)
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.Name = "Label23"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label23, 1)
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label16, 1)
        '
        'lkExpMatlAcc2
        '
        Me.lkExpMatlAcc2._Name = Nothing
        Me.lkExpMatlAcc2.BoundColumn = ""
        Me.lkExpMatlAcc2.CancelFlag = False
        Me.lkExpMatlAcc2.Caption = Nothing
        Me.lkExpMatlAcc2.ChangeDataOnSelection = False
        Me.lkExpMatlAcc2.ColorValidationStr = Nothing
        Me.lkExpMatlAcc2.ColumnHeaders = Nothing
        Me.lkExpMatlAcc2.ColumnsFormat = Nothing
        Me.lkExpMatlAcc2.CommonValidationStr = Nothing
        Me.lkExpMatlAcc2.Conn = Nothing
        Me.lkExpMatlAcc2.CustomParams = Nothing
        Me.lkExpMatlAcc2.DataField = Nothing
        Me.lkExpMatlAcc2.DBTable = Nothing
        Me.lkExpMatlAcc2.DisplayedFields = ""
        Me.lkExpMatlAcc2.DropDownOnly = False
        Me.lkExpMatlAcc2.EditingControlDataGridView = Nothing
        Me.lkExpMatlAcc2.EditingControlFormattedValue = ""
        Me.lkExpMatlAcc2.EditingControlRowIndex = 0
        Me.lkExpMatlAcc2.EditingControlValueChanged = True
        Me.lkExpMatlAcc2.EditOnlyOnNew = False
        Me.lkExpMatlAcc2.EditView = Nothing
        Me.lkExpMatlAcc2.EnabledOnlyOnFilter = False
        Me.lkExpMatlAcc2.EnterJump = True
        Me.lkExpMatlAcc2.EVInputFields = Nothing
        Me.lkExpMatlAcc2.EVInputKeyField = Nothing
        Me.lkExpMatlAcc2.EVOutputFields = Nothing
        Me.lkExpMatlAcc2.Filter = Nothing
        Me.lkExpMatlAcc2.FilterDelegate = Nothing
        Me.lkExpMatlAcc2.JumpToElem = Nothing
        Me.lkExpMatlAcc2.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkExpMatlAcc2, "lkExpMatlAcc2")
        Me.lkExpMatlAcc2.MandatoryEntry = False
        Me.lkExpMatlAcc2.Mask = ""
        Me.lkExpMatlAcc2.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkExpMatlAcc2.Name = "lkExpMatlAcc2"
        Me.lkExpMatlAcc2.NodeTypeField = Nothing
        Me.lkExpMatlAcc2.OldValue = Nothing
        Me.lkExpMatlAcc2.OleDbConn = Nothing
        Me.lkExpMatlAcc2.ParentCell = Nothing
        Me.lkExpMatlAcc2.ParentChildRelation = Nothing
        Me.lkExpMatlAcc2.ParentColumn = Nothing
        Me.lkExpMatlAcc2.ParentHolder = Nothing
        Me.lkExpMatlAcc2.ReadOnly = False
        Me.lkExpMatlAcc2.RemoveNonDigits = True
        Me.lkExpMatlAcc2.RowMember = ""
        Me.lkExpMatlAcc2.SortDesc = False
        Me.lkExpMatlAcc2.StatusMessage = Nothing
        Me.lkExpMatlAcc2.SuspendValueChanged = False
        Me.lkExpMatlAcc2.TableRowMember = Nothing
        Me.lkExpMatlAcc2.TagColumn = Nothing
        Me.lkExpMatlAcc2.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkExpMatlAcc2.ToColor = Nothing
        Me.lkExpMatlAcc2.ValidateCache = Nothing
        Me.lkExpMatlAcc2.ValidationMsg = Nothing
        Me.lkExpMatlAcc2.ValidValueCheck = True
        Me.lkExpMatlAcc2.Value2 = Nothing
        Me.lkExpMatlAcc2.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkExpMatlAcc2, 1)
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label4, 0)
        '
        'lkIncomeAcc2
        '
        Me.lkIncomeAcc2._Name = Nothing
        Me.lkIncomeAcc2.BoundColumn = ""
        Me.lkIncomeAcc2.CancelFlag = False
        Me.lkIncomeAcc2.Caption = Nothing
        Me.lkIncomeAcc2.ChangeDataOnSelection = False
        Me.lkIncomeAcc2.ColorValidationStr = Nothing
        Me.lkIncomeAcc2.ColumnHeaders = Nothing
        Me.lkIncomeAcc2.ColumnsFormat = Nothing
        Me.lkIncomeAcc2.CommonValidationStr = Nothing
        Me.lkIncomeAcc2.Conn = Nothing
        Me.lkIncomeAcc2.CustomParams = Nothing
        Me.lkIncomeAcc2.DataField = Nothing
        Me.lkIncomeAcc2.DBTable = Nothing
        Me.lkIncomeAcc2.DisplayedFields = ""
        Me.lkIncomeAcc2.DropDownOnly = False
        Me.lkIncomeAcc2.EditingControlDataGridView = Nothing
        Me.lkIncomeAcc2.EditingControlFormattedValue = ""
        Me.lkIncomeAcc2.EditingControlRowIndex = 0
        Me.lkIncomeAcc2.EditingControlValueChanged = True
        Me.lkIncomeAcc2.EditOnlyOnNew = False
        Me.lkIncomeAcc2.EditView = Nothing
        Me.lkIncomeAcc2.EnabledOnlyOnFilter = False
        Me.lkIncomeAcc2.EnterJump = True
        Me.lkIncomeAcc2.EVInputFields = Nothing
        Me.lkIncomeAcc2.EVInputKeyField = Nothing
        Me.lkIncomeAcc2.EVOutputFields = Nothing
        Me.lkIncomeAcc2.Filter = Nothing
        Me.lkIncomeAcc2.FilterDelegate = Nothing
        Me.lkIncomeAcc2.JumpToElem = Nothing
        Me.lkIncomeAcc2.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkIncomeAcc2, "lkIncomeAcc2")
        Me.lkIncomeAcc2.MandatoryEntry = False
        Me.lkIncomeAcc2.Mask = ""
        Me.lkIncomeAcc2.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkIncomeAcc2.Name = "lkIncomeAcc2"
        Me.lkIncomeAcc2.NodeTypeField = Nothing
        Me.lkIncomeAcc2.OldValue = Nothing
        Me.lkIncomeAcc2.OleDbConn = Nothing
        Me.lkIncomeAcc2.ParentCell = Nothing
        Me.lkIncomeAcc2.ParentChildRelation = Nothing
        Me.lkIncomeAcc2.ParentColumn = Nothing
        Me.lkIncomeAcc2.ParentHolder = Nothing
        Me.lkIncomeAcc2.ReadOnly = False
        Me.lkIncomeAcc2.RemoveNonDigits = True
        Me.lkIncomeAcc2.RowMember = ""
        Me.lkIncomeAcc2.SortDesc = False
        Me.lkIncomeAcc2.StatusMessage = Nothing
        Me.lkIncomeAcc2.SuspendValueChanged = False
        Me.lkIncomeAcc2.TableRowMember = Nothing
        Me.lkIncomeAcc2.TagColumn = Nothing
        Me.lkIncomeAcc2.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkIncomeAcc2.ToColor = Nothing
        Me.lkIncomeAcc2.ValidateCache = Nothing
        Me.lkIncomeAcc2.ValidationMsg = Nothing
        Me.lkIncomeAcc2.ValidValueCheck = True
        Me.lkIncomeAcc2.Value2 = Nothing
        Me.lkIncomeAcc2.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkIncomeAcc2, 0)
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label7, 0)
        '
        'lkMatlAcc2
        '
        Me.lkMatlAcc2._Name = Nothing
        Me.lkMatlAcc2.BoundColumn = ""
        Me.lkMatlAcc2.CancelFlag = False
        Me.lkMatlAcc2.Caption = Nothing
        Me.lkMatlAcc2.ChangeDataOnSelection = False
        Me.lkMatlAcc2.ColorValidationStr = Nothing
        Me.lkMatlAcc2.ColumnHeaders = Nothing
        Me.lkMatlAcc2.ColumnsFormat = Nothing
        Me.lkMatlAcc2.CommonValidationStr = Nothing
        Me.lkMatlAcc2.Conn = Nothing
        Me.lkMatlAcc2.CustomParams = Nothing
        Me.lkMatlAcc2.DataField = Nothing
        Me.lkMatlAcc2.DBTable = Nothing
        Me.lkMatlAcc2.DisplayedFields = ""
        Me.lkMatlAcc2.DropDownOnly = False
        Me.lkMatlAcc2.EditingControlDataGridView = Nothing
        Me.lkMatlAcc2.EditingControlFormattedValue = ""
        Me.lkMatlAcc2.EditingControlRowIndex = 0
        Me.lkMatlAcc2.EditingControlValueChanged = True
        Me.lkMatlAcc2.EditOnlyOnNew = False
        Me.lkMatlAcc2.EditView = Nothing
        Me.lkMatlAcc2.EnabledOnlyOnFilter = False
        Me.lkMatlAcc2.EnterJump = True
        Me.lkMatlAcc2.EVInputFields = Nothing
        Me.lkMatlAcc2.EVInputKeyField = Nothing
        Me.lkMatlAcc2.EVOutputFields = Nothing
        Me.lkMatlAcc2.Filter = Nothing
        Me.lkMatlAcc2.FilterDelegate = Nothing
        Me.lkMatlAcc2.JumpToElem = Nothing
        Me.lkMatlAcc2.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkMatlAcc2, "lkMatlAcc2")
        Me.lkMatlAcc2.MandatoryEntry = False
        Me.lkMatlAcc2.Mask = ""
        Me.lkMatlAcc2.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkMatlAcc2.Name = "lkMatlAcc2"
        Me.lkMatlAcc2.NodeTypeField = Nothing
        Me.lkMatlAcc2.OldValue = Nothing
        Me.lkMatlAcc2.OleDbConn = Nothing
        Me.lkMatlAcc2.ParentCell = Nothing
        Me.lkMatlAcc2.ParentChildRelation = Nothing
        Me.lkMatlAcc2.ParentColumn = Nothing
        Me.lkMatlAcc2.ParentHolder = Nothing
        Me.lkMatlAcc2.ReadOnly = False
        Me.lkMatlAcc2.RemoveNonDigits = True
        Me.lkMatlAcc2.RowMember = ""
        Me.lkMatlAcc2.SortDesc = False
        Me.lkMatlAcc2.StatusMessage = Nothing
        Me.lkMatlAcc2.SuspendValueChanged = False
        Me.lkMatlAcc2.TableRowMember = Nothing
        Me.lkMatlAcc2.TagColumn = Nothing
        Me.lkMatlAcc2.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkMatlAcc2.ToColor = Nothing
        Me.lkMatlAcc2.ValidateCache = Nothing
        Me.lkMatlAcc2.ValidationMsg = Nothing
        Me.lkMatlAcc2.ValidValueCheck = True
        Me.lkMatlAcc2.Value2 = Nothing
        Me.lkMatlAcc2.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkMatlAcc2, 0)
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label2, 0)
        '
        'txtMaterialMask
        '
        resources.ApplyResources(Me.txtMaterialMask, "txtMaterialMask")
        Me.txtMaterialMask.Name = "txtMaterialMask"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.txtMaterialMask, 0)
        '
        'tpInstruments
        '
        Me.tpInstruments.Controls.Add(Me.lblProductGroup3)
        Me.tpInstruments.Controls.Add(Me.lkpProductGroup3)
        Me.tpInstruments.Controls.Add(Me.lkpProductCategory3)
        Me.tpInstruments.Controls.Add(Me.Label31)
        Me.tpInstruments.Controls.Add(Me.lkExpMainAcc3)
        Me.tpInstruments.Controls.Add(Me.Label24)
        Me.tpInstruments.Controls.Add(Me.chkInstContr)
        Me.tpInstruments.Controls.Add(Me.Label21)
        Me.tpInstruments.Controls.Add(Me.lkpInstWrhID)
        Me.tpInstruments.Controls.Add(Me.Label17)
        Me.tpInstruments.Controls.Add(Me.lkExpMatlAcc3)
        Me.tpInstruments.Controls.Add(Me.Label5)
        Me.tpInstruments.Controls.Add(Me.Label6)
        Me.tpInstruments.Controls.Add(Me.lkIncomeAcc3)
        Me.tpInstruments.Controls.Add(Me.lkProdAcc3)
        Me.tpInstruments.Controls.Add(Me.Label9)
        Me.tpInstruments.Controls.Add(Me.lkMatlAcc3)
        Me.tpInstruments.Controls.Add(Me.Label1)
        Me.tpInstruments.Controls.Add(Me.txtInstrumentMask)
        resources.ApplyResources(Me.tpInstruments, "tpInstruments")
        Me.tpInstruments.Name = "tpInstruments"
        Me.tpInstruments.UseVisualStyleBackColor = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.tpInstruments, 0)
        '
        'lblProductGroup3
        '
        resources.ApplyResources(Me.lblProductGroup3, "lblProductGroup3")
        Me.lblProductGroup3.Name = "lblProductGroup3"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lblProductGroup3, 0)
        '
        'lkpProductGroup3
        '
        Me.lkpProductGroup3._Name = Nothing
        Me.lkpProductGroup3.BigSize = False
        Me.lkpProductGroup3.BoundColumn = "ID"
        Me.lkpProductGroup3.CancelFlag = False
        Me.lkpProductGroup3.Caption = "Продуктова група"
        Me.lkpProductGroup3.ChangeDataOnSelection = False
        Me.lkpProductGroup3.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.lkpProductGroup3.ColorValidationStr = Nothing
        Me.lkpProductGroup3.ColumnHeaders = Nothing
        Me.lkpProductGroup3.ColumnsFormat = Nothing
        Me.lkpProductGroup3.Command = Nothing
        Me.lkpProductGroup3.CommandParameter = Nothing
        Me.lkpProductGroup3.CommonValidationStr = Nothing
        Me.lkpProductGroup3.Conn = Nothing
        Me.lkpProductGroup3.CustomParams = Nothing
        Me.lkpProductGroup3.DataField = Nothing
        Me.lkpProductGroup3.DataFormat = Nothing
        Me.lkpProductGroup3.DBTable = Nothing
        Me.lkpProductGroup3.DisplayedFields = "Name"
        Me.lkpProductGroup3.DropDownOnly = False
        Me.lkpProductGroup3.EditingControlDataGridView = Nothing
        Me.lkpProductGroup3.EditingControlFormattedValue = ""
        Me.lkpProductGroup3.EditingControlRowIndex = 0
        Me.lkpProductGroup3.EditingControlValueChanged = False
        Me.lkpProductGroup3.EditOnlyOnNew = False
        Me.lkpProductGroup3.EditView = Nothing
        Me.lkpProductGroup3.EnabledOnlyOnFilter = False
        Me.lkpProductGroup3.EnterJump = True
        Me.lkpProductGroup3.EVInputFields = Nothing
        Me.lkpProductGroup3.EVInputKeyField = Nothing
        Me.lkpProductGroup3.EVOutputFields = Nothing
        Me.lkpProductGroup3.Filter = Nothing
        Me.lkpProductGroup3.FilterDelegate = Nothing
        Me.lkpProductGroup3.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.None
        Me.lkpProductGroup3.IgnoreKeyUp = False
        Me.lkpProductGroup3.IsModeSet = True
        Me.lkpProductGroup3.IsValid = False
        Me.lkpProductGroup3.JumpToElem = Nothing
        Me.lkpProductGroup3.JumpValidationStr = Nothing
        Me.lkpProductGroup3.KeyboardLayout = RKbaseControlLib.RKbaseUIHelper.KeyboardLayout.Default
        Me.lkpProductGroup3.Label = Nothing
        resources.ApplyResources(Me.lkpProductGroup3, "lkpProductGroup3")
        Me.lkpProductGroup3.MandatoryEntry = False
        Me.lkpProductGroup3.MaxListSize = 0
        Me.lkpProductGroup3.Mode = RKbaseControlLib.LookupModes.sqllist
        Me.lkpProductGroup3.Name = "lkpProductGroup3"
        Me.lkpProductGroup3.NodeTypeField = Nothing
        Me.lkpProductGroup3.OldValue = Nothing
        Me.lkpProductGroup3.OleDbConn = Nothing
        Me.lkpProductGroup3.OrderBy = Nothing
        Me.lkpProductGroup3.ParentCell = Nothing
        Me.lkpProductGroup3.ParentChildRelation = "ParentID,ID"
        Me.lkpProductGroup3.ParentHolder = Nothing
        Me.lkpProductGroup3.ReadOnly = False
        Me.lkpProductGroup3.RowMember = "vProductGroup"
        Me.lkpProductGroup3.SkipOneValidation = False
        Me.lkpProductGroup3.SortDesc = False
        Me.lkpProductGroup3.SourceField = Nothing
        Me.lkpProductGroup3.SourceTable = Nothing
        Me.lkpProductGroup3.StatusMessage = Nothing
        Me.lkpProductGroup3.SuspendValueChanged = False
        Me.lkpProductGroup3.TableRowMember = Nothing
        Me.lkpProductGroup3.TagColumn = Nothing
        Me.lkpProductGroup3.TitlePlacement = RKbaseControlLib.RKbaseLookup.PlacementType.left
        Me.lkpProductGroup3.ToColor = Nothing
        Me.lkpProductGroup3.ValidateCache = Nothing
        Me.lkpProductGroup3.ValidationMsg = Nothing
        Me.lkpProductGroup3.ValidValueCheck = True
        Me.lkpProductGroup3.Value2 = Nothing
        Me.lkpProductGroup3.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkpProductGroup3, 0)
        '
        'lkpProductCategory3
        '
        Me.lkpProductCategory3._Name = Nothing
        Me.lkpProductCategory3.BigSize = False
        Me.lkpProductCategory3.BoundColumn = "ID"
        Me.lkpProductCategory3.CancelFlag = False
        Me.lkpProductCategory3.Caption = "Продуктова категория"
        Me.lkpProductCategory3.ChangeDataOnSelection = False
        Me.lkpProductCategory3.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.lkpProductCategory3.ColorValidationStr = Nothing
        Me.lkpProductCategory3.ColumnHeaders = Nothing
        Me.lkpProductCategory3.ColumnsFormat = Nothing
        Me.lkpProductCategory3.Command = Nothing
        Me.lkpProductCategory3.CommandParameter = Nothing
        Me.lkpProductCategory3.CommonValidationStr = Nothing
        Me.lkpProductCategory3.Conn = Nothing
        Me.lkpProductCategory3.CustomParams = Nothing
        Me.lkpProductCategory3.DataField = Nothing
        Me.lkpProductCategory3.DataFormat = Nothing
        Me.lkpProductCategory3.DBTable = Nothing
        Me.lkpProductCategory3.DisplayedFields = "Name"
        Me.lkpProductCategory3.DropDownOnly = False
        Me.lkpProductCategory3.EditingControlDataGridView = Nothing
        Me.lkpProductCategory3.EditingControlFormattedValue = ""
        Me.lkpProductCategory3.EditingControlRowIndex = 0
        Me.lkpProductCategory3.EditingControlValueChanged = False
        Me.lkpProductCategory3.EditOnlyOnNew = False
        Me.lkpProductCategory3.EditView = Nothing
        Me.lkpProductCategory3.EnabledOnlyOnFilter = False
        Me.lkpProductCategory3.EnterJump = True
        Me.lkpProductCategory3.EVInputFields = Nothing
        Me.lkpProductCategory3.EVInputKeyField = Nothing
        Me.lkpProductCategory3.EVOutputFields = Nothing
        Me.lkpProductCategory3.Filter = Nothing
        Me.lkpProductCategory3.FilterDelegate = Nothing
        Me.lkpProductCategory3.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.None
        Me.lkpProductCategory3.IgnoreKeyUp = False
        Me.lkpProductCategory3.IsModeSet = True
        Me.lkpProductCategory3.IsValid = False
        Me.lkpProductCategory3.JumpToElem = Nothing
        Me.lkpProductCategory3.JumpValidationStr = Nothing
        Me.lkpProductCategory3.KeyboardLayout = RKbaseControlLib.RKbaseUIHelper.KeyboardLayout.Default
        Me.lkpProductCategory3.Label = Nothing
        resources.ApplyResources(Me.lkpProductCategory3, "lkpProductCategory3")
        Me.lkpProductCategory3.MandatoryEntry = False
        Me.lkpProductCategory3.MaxListSize = 0
        Me.lkpProductCategory3.Mode = RKbaseControlLib.LookupModes.sqllist
        Me.lkpProductCategory3.Name = "lkpProductCategory3"
        Me.lkpProductCategory3.NodeTypeField = Nothing
        Me.lkpProductCategory3.OldValue = Nothing
        Me.lkpProductCategory3.OleDbConn = Nothing
        Me.lkpProductCategory3.OrderBy = Nothing
        Me.lkpProductCategory3.ParentCell = Nothing
        Me.lkpProductCategory3.ParentChildRelation = "ParentID,ID"
        Me.lkpProductCategory3.ParentHolder = Nothing
        Me.lkpProductCategory3.ReadOnly = False
        Me.lkpProductCategory3.RowMember = "vProductCategory"
        Me.lkpProductCategory3.SkipOneValidation = False
        Me.lkpProductCategory3.SortDesc = False
        Me.lkpProductCategory3.SourceField = Nothing
        Me.lkpProductCategory3.SourceTable = Nothing
        Me.lkpProductCategory3.StatusMessage = Nothing
        Me.lkpProductCategory3.SuspendValueChanged = False
        Me.lkpProductCategory3.TableRowMember = Nothing
        Me.lkpProductCategory3.TagColumn = Nothing
        Me.lkpProductCategory3.TitlePlacement = RKbaseControlLib.RKbaseLookup.PlacementType.left
        Me.lkpProductCategory3.ToColor = Nothing
        Me.lkpProductCategory3.ValidateCache = Nothing
        Me.lkpProductCategory3.ValidationMsg = Nothing
        Me.lkpProductCategory3.ValidValueCheck = True
        Me.lkpProductCategory3.Value2 = Nothing
        Me.lkpProductCategory3.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkpProductCategory3, 0)
        '
        'Label31
        '
        resources.ApplyResources(Me.Label31, "Label31")
        Me.Label31.Name = "Label31"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label31, 0)
        '
        'lkExpMainAcc3
        '
        Me.lkExpMainAcc3._Name = Nothing
        Me.lkExpMainAcc3.BoundColumn = ""
        Me.lkExpMainAcc3.CancelFlag = False
        Me.lkExpMainAcc3.Caption = Nothing
        Me.lkExpMainAcc3.ChangeDataOnSelection = False
        Me.lkExpMainAcc3.ColorValidationStr = Nothing
        Me.lkExpMainAcc3.ColumnHeaders = Nothing
        Me.lkExpMainAcc3.ColumnsFormat = Nothing
        Me.lkExpMainAcc3.CommonValidationStr = Nothing
        Me.lkExpMainAcc3.Conn = Nothing
        Me.lkExpMainAcc3.CustomParams = Nothing
        Me.lkExpMainAcc3.DataField = Nothing
        Me.lkExpMainAcc3.DBTable = Nothing
        Me.lkExpMainAcc3.DisplayedFields = ""
        Me.lkExpMainAcc3.DropDownOnly = False
        Me.lkExpMainAcc3.EditingControlDataGridView = Nothing
        Me.lkExpMainAcc3.EditingControlFormattedValue = ""
        Me.lkExpMainAcc3.EditingControlRowIndex = 0
        Me.lkExpMainAcc3.EditingControlValueChanged = True
        Me.lkExpMainAcc3.EditOnlyOnNew = False
        Me.lkExpMainAcc3.EditView = Nothing
        Me.lkExpMainAcc3.EnabledOnlyOnFilter = False
        Me.lkExpMainAcc3.EnterJump = True
        Me.lkExpMainAcc3.EVInputFields = Nothing
        Me.lkExpMainAcc3.EVInputKeyField = Nothing
        Me.lkExpMainAcc3.EVOutputFields = Nothing
        Me.lkExpMainAcc3.Filter = Nothing
        Me.lkExpMainAcc3.FilterDelegate = Nothing
        Me.lkExpMainAcc3.JumpToElem = Nothing
        Me.lkExpMainAcc3.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkExpMainAcc3, "lkExpMainAcc3")
        Me.lkExpMainAcc3.MandatoryEntry = False
        Me.lkExpMainAcc3.Mask = ""
        Me.lkExpMainAcc3.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkExpMainAcc3.Name = "lkExpMainAcc3"
        Me.lkExpMainAcc3.NodeTypeField = Nothing
        Me.lkExpMainAcc3.OldValue = Nothing
        Me.lkExpMainAcc3.OleDbConn = Nothing
        Me.lkExpMainAcc3.ParentCell = Nothing
        Me.lkExpMainAcc3.ParentChildRelation = Nothing
        Me.lkExpMainAcc3.ParentColumn = Nothing
        Me.lkExpMainAcc3.ParentHolder = Nothing
        Me.lkExpMainAcc3.ReadOnly = False
        Me.lkExpMainAcc3.RemoveNonDigits = True
        Me.lkExpMainAcc3.RowMember = ""
        Me.lkExpMainAcc3.SortDesc = False
        Me.lkExpMainAcc3.StatusMessage = Nothing
        Me.lkExpMainAcc3.SuspendValueChanged = False
        Me.lkExpMainAcc3.TableRowMember = Nothing
        Me.lkExpMainAcc3.TagColumn = Nothing
        Me.lkExpMainAcc3.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkExpMainAcc3.ToColor = Nothing
        Me.lkExpMainAcc3.ValidateCache = Nothing
        Me.lkExpMainAcc3.ValidationMsg = Nothing
        Me.lkExpMainAcc3.ValidValueCheck = True
        Me.lkExpMainAcc3.Value2 = Nothing
        Me.lkExpMainAcc3.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkExpMainAcc3, 1)
        '
        'Label24
        '
        resources.ApplyResources(Me.Label24, "Label24")
        Me.Label24.Name = "Label24"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label24, 1)
        '
        'chkInstContr
        '
        Me.chkInstContr._Name = Nothing
        resources.ApplyResources(Me.chkInstContr, "chkInstContr")
        Me.chkInstContr.Caption = Nothing
        Me.chkInstContr.ColorValidationStr = Nothing
        Me.chkInstContr.CommonValidationStr = Nothing
        Me.chkInstContr.DataField = Nothing
        Me.chkInstContr.DBTable = Nothing
        Me.chkInstContr.EditOnlyOnNew = False
        Me.chkInstContr.EnabledInput = True
        Me.chkInstContr.EnterJump = False
        Me.chkInstContr.JumpToElem = Nothing
        Me.chkInstContr.JumpValidationStr = Nothing
        Me.chkInstContr.MandatoryEntry = False
        Me.chkInstContr.Name = "chkInstContr"
        Me.chkInstContr.OldValue = Nothing
        Me.chkInstContr.ParentCell = Nothing
        Me.chkInstContr.ParentHolder = Nothing
        Me.chkInstContr.ReadOnly = False
        Me.chkInstContr.StatusMessage = Nothing
        Me.chkInstContr.TitlePlacement = RKbaseControlLib.RKbaseCheckBox.PlacementType.left
        Me.chkInstContr.ToColor = Nothing
        Me.chkInstContr.UseVisualStyleBackColor = True
        Me.chkInstContr.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.chkInstContr, 1)
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label21, 1)
        '
        'lkpInstWrhID
        '
        Me.lkpInstWrhID._Name = Nothing
        Me.lkpInstWrhID.BigSize = False
        Me.lkpInstWrhID.BoundColumn = "WarehouseMasterID"
        Me.lkpInstWrhID.CancelFlag = False
        Me.lkpInstWrhID.Caption = Nothing
        Me.lkpInstWrhID.ChangeDataOnSelection = False
        Me.lkpInstWrhID.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.lkpInstWrhID.ColorValidationStr = Nothing
        Me.lkpInstWrhID.ColumnHeaders = "#,Наименование"
        Me.lkpInstWrhID.ColumnsFormat = Nothing
        Me.lkpInstWrhID.Command = Nothing
        Me.lkpInstWrhID.CommandParameter = Nothing
        Me.lkpInstWrhID.CommonValidationStr = Nothing
        Me.lkpInstWrhID.Conn = Nothing
        Me.lkpInstWrhID.CustomParams = Nothing
        Me.lkpInstWrhID.DataField = Nothing
        Me.lkpInstWrhID.DataFormat = Nothing
        Me.lkpInstWrhID.DBTable = Nothing
        Me.lkpInstWrhID.DisplayedFields = "WarehouseMasterID,WarehouseName"
        Me.lkpInstWrhID.DropDownOnly = False
        Me.lkpInstWrhID.EditingControlDataGridView = Nothing
        Me.lkpInstWrhID.EditingControlFormattedValue = ""
        Me.lkpInstWrhID.EditingControlRowIndex = 0
        Me.lkpInstWrhID.EditingControlValueChanged = False
        Me.lkpInstWrhID.EditOnlyOnNew = False
        Me.lkpInstWrhID.EditView = Nothing
        Me.lkpInstWrhID.EnabledOnlyOnFilter = False
        Me.lkpInstWrhID.EnterJump = True
        Me.lkpInstWrhID.EVInputFields = Nothing
        Me.lkpInstWrhID.EVInputKeyField = Nothing
        Me.lkpInstWrhID.EVOutputFields = Nothing
        Me.lkpInstWrhID.Filter = Nothing
        Me.lkpInstWrhID.FilterDelegate = Nothing
        Me.lkpInstWrhID.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.None
        Me.lkpInstWrhID.IgnoreKeyUp = False
        Me.lkpInstWrhID.IsModeSet = True
        Me.lkpInstWrhID.IsValid = False
        Me.lkpInstWrhID.JumpToElem = Nothing
        Me.lkpInstWrhID.JumpValidationStr = Nothing
        Me.lkpInstWrhID.KeyboardLayout = RKbaseControlLib.RKbaseUIHelper.KeyboardLayout.Default
        Me.lkpInstWrhID.Label = Nothing
        resources.ApplyResources(Me.lkpInstWrhID, "lkpInstWrhID")
        Me.lkpInstWrhID.MandatoryEntry = False
        Me.lkpInstWrhID.MaxListSize = 0
        Me.lkpInstWrhID.Mode = RKbaseControlLib.LookupModes.sqlquery
        Me.lkpInstWrhID.Name = "lkpInstWrhID"
        Me.lkpInstWrhID.NodeTypeField = Nothing
        Me.lkpInstWrhID.OldValue = Nothing
        Me.lkpInstWrhID.OleDbConn = Nothing
        Me.lkpInstWrhID.OrderBy = Nothing
        Me.lkpInstWrhID.ParentCell = Nothing
        Me.lkpInstWrhID.ParentChildRelation = Nothing
        Me.lkpInstWrhID.ParentHolder = Nothing
        Me.lkpInstWrhID.ReadOnly = False
        Me.lkpInstWrhID.RowMember = "WarehouseMaster"
        Me.lkpInstWrhID.SkipOneValidation = False
        Me.lkpInstWrhID.SortDesc = False
        Me.lkpInstWrhID.SourceField = Nothing
        Me.lkpInstWrhID.SourceTable = Nothing
        Me.lkpInstWrhID.StatusMessage = Nothing
        Me.lkpInstWrhID.SuspendValueChanged = False
        Me.lkpInstWrhID.TableRowMember = Nothing
        Me.lkpInstWrhID.TagColumn = Nothing
        Me.lkpInstWrhID.TitlePlacement = RKbaseControlLib.RKbaseLookup.PlacementType.left
        Me.lkpInstWrhID.ToColor = Nothing
        Me.lkpInstWrhID.ValidateCache = Nothing
        Me.lkpInstWrhID.ValidationMsg = Nothing
        Me.lkpInstWrhID.ValidValueCheck = True
        Me.lkpInstWrhID.Value2 = Nothing
        Me.lkpInstWrhID.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkpInstWrhID, 1)
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label17, 1)
        '
        'lkExpMatlAcc3
        '
        Me.lkExpMatlAcc3._Name = Nothing
        Me.lkExpMatlAcc3.BoundColumn = ""
        Me.lkExpMatlAcc3.CancelFlag = False
        Me.lkExpMatlAcc3.Caption = Nothing
        Me.lkExpMatlAcc3.ChangeDataOnSelection = False
        Me.lkExpMatlAcc3.ColorValidationStr = Nothing
        Me.lkExpMatlAcc3.ColumnHeaders = Nothing
        Me.lkExpMatlAcc3.ColumnsFormat = Nothing
        Me.lkExpMatlAcc3.CommonValidationStr = Nothing
        Me.lkExpMatlAcc3.Conn = Nothing
        Me.lkExpMatlAcc3.CustomParams = Nothing
        Me.lkExpMatlAcc3.DataField = Nothing
        Me.lkExpMatlAcc3.DBTable = Nothing
        Me.lkExpMatlAcc3.DisplayedFields = ""
        Me.lkExpMatlAcc3.DropDownOnly = False
        Me.lkExpMatlAcc3.EditingControlDataGridView = Nothing
        Me.lkExpMatlAcc3.EditingControlFormattedValue = ""
        Me.lkExpMatlAcc3.EditingControlRowIndex = 0
        Me.lkExpMatlAcc3.EditingControlValueChanged = True
        Me.lkExpMatlAcc3.EditOnlyOnNew = False
        Me.lkExpMatlAcc3.EditView = Nothing
        Me.lkExpMatlAcc3.EnabledOnlyOnFilter = False
        Me.lkExpMatlAcc3.EnterJump = True
        Me.lkExpMatlAcc3.EVInputFields = Nothing
        Me.lkExpMatlAcc3.EVInputKeyField = Nothing
        Me.lkExpMatlAcc3.EVOutputFields = Nothing
        Me.lkExpMatlAcc3.Filter = Nothing
        Me.lkExpMatlAcc3.FilterDelegate = Nothing
        Me.lkExpMatlAcc3.JumpToElem = Nothing
        Me.lkExpMatlAcc3.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkExpMatlAcc3, "lkExpMatlAcc3")
        Me.lkExpMatlAcc3.MandatoryEntry = False
        Me.lkExpMatlAcc3.Mask = ""
        Me.lkExpMatlAcc3.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkExpMatlAcc3.Name = "lkExpMatlAcc3"
        Me.lkExpMatlAcc3.NodeTypeField = Nothing
        Me.lkExpMatlAcc3.OldValue = Nothing
        Me.lkExpMatlAcc3.OleDbConn = Nothing
        Me.lkExpMatlAcc3.ParentCell = Nothing
        Me.lkExpMatlAcc3.ParentChildRelation = Nothing
        Me.lkExpMatlAcc3.ParentColumn = Nothing
        Me.lkExpMatlAcc3.ParentHolder = Nothing
        Me.lkExpMatlAcc3.ReadOnly = False
        Me.lkExpMatlAcc3.RemoveNonDigits = True
        Me.lkExpMatlAcc3.RowMember = ""
        Me.lkExpMatlAcc3.SortDesc = False
        Me.lkExpMatlAcc3.StatusMessage = Nothing
        Me.lkExpMatlAcc3.SuspendValueChanged = False
        Me.lkExpMatlAcc3.TableRowMember = Nothing
        Me.lkExpMatlAcc3.TagColumn = Nothing
        Me.lkExpMatlAcc3.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkExpMatlAcc3.ToColor = Nothing
        Me.lkExpMatlAcc3.ValidateCache = Nothing
        Me.lkExpMatlAcc3.ValidationMsg = Nothing
        Me.lkExpMatlAcc3.ValidValueCheck = True
        Me.lkExpMatlAcc3.Value2 = Nothing
        Me.lkExpMatlAcc3.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkExpMatlAcc3, 1)
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label5, 0)
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label6, 1)
        '
        'lkIncomeAcc3
        '
        Me.lkIncomeAcc3._Name = Nothing
        Me.lkIncomeAcc3.BoundColumn = ""
        Me.lkIncomeAcc3.CancelFlag = False
        Me.lkIncomeAcc3.Caption = Nothing
        Me.lkIncomeAcc3.ChangeDataOnSelection = False
        Me.lkIncomeAcc3.ColorValidationStr = Nothing
        Me.lkIncomeAcc3.ColumnHeaders = Nothing
        Me.lkIncomeAcc3.ColumnsFormat = Nothing
        Me.lkIncomeAcc3.CommonValidationStr = Nothing
        Me.lkIncomeAcc3.Conn = Nothing
        Me.lkIncomeAcc3.CustomParams = Nothing
        Me.lkIncomeAcc3.DataField = Nothing
        Me.lkIncomeAcc3.DBTable = Nothing
        Me.lkIncomeAcc3.DisplayedFields = ""
        Me.lkIncomeAcc3.DropDownOnly = False
        Me.lkIncomeAcc3.EditingControlDataGridView = Nothing
        Me.lkIncomeAcc3.EditingControlFormattedValue = ""
        Me.lkIncomeAcc3.EditingControlRowIndex = 0
        Me.lkIncomeAcc3.EditingControlValueChanged = True
        Me.lkIncomeAcc3.EditOnlyOnNew = False
        Me.lkIncomeAcc3.EditView = Nothing
        Me.lkIncomeAcc3.EnabledOnlyOnFilter = False
        Me.lkIncomeAcc3.EnterJump = True
        Me.lkIncomeAcc3.EVInputFields = Nothing
        Me.lkIncomeAcc3.EVInputKeyField = Nothing
        Me.lkIncomeAcc3.EVOutputFields = Nothing
        Me.lkIncomeAcc3.Filter = Nothing
        Me.lkIncomeAcc3.FilterDelegate = Nothing
        Me.lkIncomeAcc3.JumpToElem = Nothing
        Me.lkIncomeAcc3.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkIncomeAcc3, "lkIncomeAcc3")
        Me.lkIncomeAcc3.MandatoryEntry = False
        Me.lkIncomeAcc3.Mask = ""
        Me.lkIncomeAcc3.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkIncomeAcc3.Name = "lkIncomeAcc3"
        Me.lkIncomeAcc3.NodeTypeField = Nothing
        Me.lkIncomeAcc3.OldValue = Nothing
        Me.lkIncomeAcc3.OleDbConn = Nothing
        Me.lkIncomeAcc3.ParentCell = Nothing
        Me.lkIncomeAcc3.ParentChildRelation = Nothing
        Me.lkIncomeAcc3.ParentColumn = Nothing
        Me.lkIncomeAcc3.ParentHolder = Nothing
        Me.lkIncomeAcc3.ReadOnly = False
        Me.lkIncomeAcc3.RemoveNonDigits = True
        Me.lkIncomeAcc3.RowMember = ""
        Me.lkIncomeAcc3.SortDesc = False
        Me.lkIncomeAcc3.StatusMessage = Nothing
        Me.lkIncomeAcc3.SuspendValueChanged = False
        Me.lkIncomeAcc3.TableRowMember = Nothing
        Me.lkIncomeAcc3.TagColumn = Nothing
        Me.lkIncomeAcc3.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkIncomeAcc3.ToColor = Nothing
        Me.lkIncomeAcc3.ValidateCache = Nothing
        Me.lkIncomeAcc3.ValidationMsg = Nothing
        Me.lkIncomeAcc3.ValidValueCheck = True
        Me.lkIncomeAcc3.Value2 = Nothing
        Me.lkIncomeAcc3.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkIncomeAcc3, 0)
        '
        'lkProdAcc3
        '
        Me.lkProdAcc3._Name = Nothing
        Me.lkProdAcc3.BoundColumn = ""
        Me.lkProdAcc3.CancelFlag = False
        Me.lkProdAcc3.Caption = Nothing
        Me.lkProdAcc3.ChangeDataOnSelection = False
        Me.lkProdAcc3.ColorValidationStr = Nothing
        Me.lkProdAcc3.ColumnHeaders = Nothing
        Me.lkProdAcc3.ColumnsFormat = Nothing
        Me.lkProdAcc3.CommonValidationStr = Nothing
        Me.lkProdAcc3.Conn = Nothing
        Me.lkProdAcc3.CustomParams = Nothing
        Me.lkProdAcc3.DataField = Nothing
        Me.lkProdAcc3.DBTable = Nothing
        Me.lkProdAcc3.DisplayedFields = ""
        Me.lkProdAcc3.DropDownOnly = False
        Me.lkProdAcc3.EditingControlDataGridView = Nothing
        Me.lkProdAcc3.EditingControlFormattedValue = ""
        Me.lkProdAcc3.EditingControlRowIndex = 0
        Me.lkProdAcc3.EditingControlValueChanged = True
        Me.lkProdAcc3.EditOnlyOnNew = False
        Me.lkProdAcc3.EditView = Nothing
        Me.lkProdAcc3.EnabledOnlyOnFilter = False
        Me.lkProdAcc3.EnterJump = True
        Me.lkProdAcc3.EVInputFields = Nothing
        Me.lkProdAcc3.EVInputKeyField = Nothing
        Me.lkProdAcc3.EVOutputFields = Nothing
        Me.lkProdAcc3.Filter = Nothing
        Me.lkProdAcc3.FilterDelegate = Nothing
        Me.lkProdAcc3.JumpToElem = Nothing
        Me.lkProdAcc3.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkProdAcc3, "lkProdAcc3")
        Me.lkProdAcc3.MandatoryEntry = False
        Me.lkProdAcc3.Mask = ""
        Me.lkProdAcc3.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkProdAcc3.Name = "lkProdAcc3"
        Me.lkProdAcc3.NodeTypeField = Nothing
        Me.lkProdAcc3.OldValue = Nothing
        Me.lkProdAcc3.OleDbConn = Nothing
        Me.lkProdAcc3.ParentCell = Nothing
        Me.lkProdAcc3.ParentChildRelation = Nothing
        Me.lkProdAcc3.ParentColumn = Nothing
        Me.lkProdAcc3.ParentHolder = Nothing
        Me.lkProdAcc3.ReadOnly = False
        Me.lkProdAcc3.RemoveNonDigits = True
        Me.lkProdAcc3.RowMember = ""
        Me.lkProdAcc3.SortDesc = False
        Me.lkProdAcc3.StatusMessage = Nothing
        Me.lkProdAcc3.SuspendValueChanged = False
        Me.lkProdAcc3.TableRowMember = Nothing
        Me.lkProdAcc3.TagColumn = Nothing
        Me.lkProdAcc3.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkProdAcc3.ToColor = Nothing
        Me.lkProdAcc3.ValidateCache = Nothing
        Me.lkProdAcc3.ValidationMsg = Nothing
        Me.lkProdAcc3.ValidValueCheck = True
        Me.lkProdAcc3.Value2 = Nothing
        Me.lkProdAcc3.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkProdAcc3, 1)
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label9, 0)
        '
        'lkMatlAcc3
        '
        Me.lkMatlAcc3._Name = Nothing
        Me.lkMatlAcc3.BoundColumn = ""
        Me.lkMatlAcc3.CancelFlag = False
        Me.lkMatlAcc3.Caption = Nothing
        Me.lkMatlAcc3.ChangeDataOnSelection = False
        Me.lkMatlAcc3.ColorValidationStr = Nothing
        Me.lkMatlAcc3.ColumnHeaders = Nothing
        Me.lkMatlAcc3.ColumnsFormat = Nothing
        Me.lkMatlAcc3.CommonValidationStr = Nothing
        Me.lkMatlAcc3.Conn = Nothing
        Me.lkMatlAcc3.CustomParams = Nothing
        Me.lkMatlAcc3.DataField = Nothing
        Me.lkMatlAcc3.DBTable = Nothing
        Me.lkMatlAcc3.DisplayedFields = ""
        Me.lkMatlAcc3.DropDownOnly = False
        Me.lkMatlAcc3.EditingControlDataGridView = Nothing
        Me.lkMatlAcc3.EditingControlFormattedValue = ""
        Me.lkMatlAcc3.EditingControlRowIndex = 0
        Me.lkMatlAcc3.EditingControlValueChanged = True
        Me.lkMatlAcc3.EditOnlyOnNew = False
        Me.lkMatlAcc3.EditView = Nothing
        Me.lkMatlAcc3.EnabledOnlyOnFilter = False
        Me.lkMatlAcc3.EnterJump = True
        Me.lkMatlAcc3.EVInputFields = Nothing
        Me.lkMatlAcc3.EVInputKeyField = Nothing
        Me.lkMatlAcc3.EVOutputFields = Nothing
        Me.lkMatlAcc3.Filter = Nothing
        Me.lkMatlAcc3.FilterDelegate = Nothing
        Me.lkMatlAcc3.JumpToElem = Nothing
        Me.lkMatlAcc3.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkMatlAcc3, "lkMatlAcc3")
        Me.lkMatlAcc3.MandatoryEntry = False
        Me.lkMatlAcc3.Mask = ""
        Me.lkMatlAcc3.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkMatlAcc3.Name = "lkMatlAcc3"
        Me.lkMatlAcc3.NodeTypeField = Nothing
        Me.lkMatlAcc3.OldValue = Nothing
        Me.lkMatlAcc3.OleDbConn = Nothing
        Me.lkMatlAcc3.ParentCell = Nothing
        Me.lkMatlAcc3.ParentChildRelation = Nothing
        Me.lkMatlAcc3.ParentColumn = Nothing
        Me.lkMatlAcc3.ParentHolder = Nothing
        Me.lkMatlAcc3.ReadOnly = False
        Me.lkMatlAcc3.RemoveNonDigits = True
        Me.lkMatlAcc3.RowMember = ""
        Me.lkMatlAcc3.SortDesc = False
        Me.lkMatlAcc3.StatusMessage = Nothing
        Me.lkMatlAcc3.SuspendValueChanged = False
        Me.lkMatlAcc3.TableRowMember = Nothing
        Me.lkMatlAcc3.TagColumn = Nothing
        Me.lkMatlAcc3.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkMatlAcc3.ToColor = Nothing
        Me.lkMatlAcc3.ValidateCache = Nothing
        Me.lkMatlAcc3.ValidationMsg = Nothing
        Me.lkMatlAcc3.ValidValueCheck = True
        Me.lkMatlAcc3.Value2 = Nothing
        Me.lkMatlAcc3.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkMatlAcc3, 0)
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label1, 0)
        '
        'txtInstrumentMask
        '
        resources.ApplyResources(Me.txtInstrumentMask, "txtInstrumentMask")
        Me.txtInstrumentMask.Name = "txtInstrumentMask"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.txtInstrumentMask, 0)
        '
        'tpMesurments
        '
        Me.tpMesurments.Controls.Add(Me.lblProductGroup4)
        Me.tpMesurments.Controls.Add(Me.lkpProductGroup4)
        Me.tpMesurments.Controls.Add(Me.lkpProductCategory4)
        Me.tpMesurments.Controls.Add(Me.Label32)
        Me.tpMesurments.Controls.Add(Me.lkExpMainAcc4)
        Me.tpMesurments.Controls.Add(Me.Label25)
        Me.tpMesurments.Controls.Add(Me.chkMInstContr)
        Me.tpMesurments.Controls.Add(Me.Label22)
        Me.tpMesurments.Controls.Add(Me.lkpMInstWrhID)
        Me.tpMesurments.Controls.Add(Me.Label18)
        Me.tpMesurments.Controls.Add(Me.lkExpMatlAcc4)
        Me.tpMesurments.Controls.Add(Me.Label8)
        Me.tpMesurments.Controls.Add(Me.Label10)
        Me.tpMesurments.Controls.Add(Me.lkIncomeAcc4)
        Me.tpMesurments.Controls.Add(Me.lkProdAcc4)
        Me.tpMesurments.Controls.Add(Me.Label11)
        Me.tpMesurments.Controls.Add(Me.lkMatlAcc4)
        Me.tpMesurments.Controls.Add(Me.Label3)
        Me.tpMesurments.Controls.Add(Me.txtMesurmentMask)
        resources.ApplyResources(Me.tpMesurments, "tpMesurments")
        Me.tpMesurments.Name = "tpMesurments"
        Me.tpMesurments.UseVisualStyleBackColor = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.tpMesurments, 0)
        '
        'lblProductGroup4
        '
        resources.ApplyResources(Me.lblProductGroup4, "lblProductGroup4")
        Me.lblProductGroup4.Name = "lblProductGroup4"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lblProductGroup4, 0)
        '
        'lkpProductGroup4
        '
        Me.lkpProductGroup4._Name = Nothing
        Me.lkpProductGroup4.BigSize = False
        Me.lkpProductGroup4.BoundColumn = "ID"
        Me.lkpProductGroup4.CancelFlag = False
        Me.lkpProductGroup4.Caption = "Продуктова група"
        Me.lkpProductGroup4.ChangeDataOnSelection = False
        Me.lkpProductGroup4.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.lkpProductGroup4.ColorValidationStr = Nothing
        Me.lkpProductGroup4.ColumnHeaders = Nothing
        Me.lkpProductGroup4.ColumnsFormat = Nothing
        Me.lkpProductGroup4.Command = Nothing
        Me.lkpProductGroup4.CommandParameter = Nothing
        Me.lkpProductGroup4.CommonValidationStr = Nothing
        Me.lkpProductGroup4.Conn = Nothing
        Me.lkpProductGroup4.CustomParams = Nothing
        Me.lkpProductGroup4.DataField = Nothing
        Me.lkpProductGroup4.DataFormat = Nothing
        Me.lkpProductGroup4.DBTable = Nothing
        Me.lkpProductGroup4.DisplayedFields = "Name"
        Me.lkpProductGroup4.DropDownOnly = False
        Me.lkpProductGroup4.EditingControlDataGridView = Nothing
        Me.lkpProductGroup4.EditingControlFormattedValue = ""
        Me.lkpProductGroup4.EditingControlRowIndex = 0
        Me.lkpProductGroup4.EditingControlValueChanged = False
        Me.lkpProductGroup4.EditOnlyOnNew = False
        Me.lkpProductGroup4.EditView = Nothing
        Me.lkpProductGroup4.EnabledOnlyOnFilter = False
        Me.lkpProductGroup4.EnterJump = True
        Me.lkpProductGroup4.EVInputFields = Nothing
        Me.lkpProductGroup4.EVInputKeyField = Nothing
        Me.lkpProductGroup4.EVOutputFields = Nothing
        Me.lkpProductGroup4.Filter = Nothing
        Me.lkpProductGroup4.FilterDelegate = Nothing
        Me.lkpProductGroup4.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.None
        Me.lkpProductGroup4.IgnoreKeyUp = False
        Me.lkpProductGroup4.IsModeSet = True
        Me.lkpProductGroup4.IsValid = False
        Me.lkpProductGroup4.JumpToElem = Nothing
        Me.lkpProductGroup4.JumpValidationStr = Nothing
        Me.lkpProductGroup4.KeyboardLayout = RKbaseControlLib.RKbaseUIHelper.KeyboardLayout.Default
        Me.lkpProductGroup4.Label = Nothing
        resources.ApplyResources(Me.lkpProductGroup4, "lkpProductGroup4")
        Me.lkpProductGroup4.MandatoryEntry = False
        Me.lkpProductGroup4.MaxListSize = 0
        Me.lkpProductGroup4.Mode = RKbaseControlLib.LookupModes.sqllist
        Me.lkpProductGroup4.Name = "lkpProductGroup4"
        Me.lkpProductGroup4.NodeTypeField = Nothing
        Me.lkpProductGroup4.OldValue = Nothing
        Me.lkpProductGroup4.OleDbConn = Nothing
        Me.lkpProductGroup4.OrderBy = Nothing
        Me.lkpProductGroup4.ParentCell = Nothing
        Me.lkpProductGroup4.ParentChildRelation = "ParentID,ID"
        Me.lkpProductGroup4.ParentHolder = Nothing
        Me.lkpProductGroup4.ReadOnly = False
        Me.lkpProductGroup4.RowMember = "vProductGroup"
        Me.lkpProductGroup4.SkipOneValidation = False
        Me.lkpProductGroup4.SortDesc = False
        Me.lkpProductGroup4.SourceField = Nothing
        Me.lkpProductGroup4.SourceTable = Nothing
        Me.lkpProductGroup4.StatusMessage = Nothing
        Me.lkpProductGroup4.SuspendValueChanged = False
        Me.lkpProductGroup4.TableRowMember = Nothing
        Me.lkpProductGroup4.TagColumn = Nothing
        Me.lkpProductGroup4.TitlePlacement = RKbaseControlLib.RKbaseLookup.PlacementType.left
        Me.lkpProductGroup4.ToColor = Nothing
        Me.lkpProductGroup4.ValidateCache = Nothing
        Me.lkpProductGroup4.ValidationMsg = Nothing
        Me.lkpProductGroup4.ValidValueCheck = True
        Me.lkpProductGroup4.Value2 = Nothing
        Me.lkpProductGroup4.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkpProductGroup4, 0)
        '
        'lkpProductCategory4
        '
        Me.lkpProductCategory4._Name = Nothing
        Me.lkpProductCategory4.BigSize = False
        Me.lkpProductCategory4.BoundColumn = "ID"
        Me.lkpProductCategory4.CancelFlag = False
        Me.lkpProductCategory4.Caption = "Продуктова категория"
        Me.lkpProductCategory4.ChangeDataOnSelection = False
        Me.lkpProductCategory4.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.lkpProductCategory4.ColorValidationStr = Nothing
        Me.lkpProductCategory4.ColumnHeaders = Nothing
        Me.lkpProductCategory4.ColumnsFormat = Nothing
        Me.lkpProductCategory4.Command = Nothing
        Me.lkpProductCategory4.CommandParameter = Nothing
        Me.lkpProductCategory4.CommonValidationStr = Nothing
        Me.lkpProductCategory4.Conn = Nothing
        Me.lkpProductCategory4.CustomParams = Nothing
        Me.lkpProductCategory4.DataField = Nothing
        Me.lkpProductCategory4.DataFormat = Nothing
        Me.lkpProductCategory4.DBTable = Nothing
        Me.lkpProductCategory4.DisplayedFields = "Name"
        Me.lkpProductCategory4.DropDownOnly = False
        Me.lkpProductCategory4.EditingControlDataGridView = Nothing
        Me.lkpProductCategory4.EditingControlFormattedValue = ""
        Me.lkpProductCategory4.EditingControlRowIndex = 0
        Me.lkpProductCategory4.EditingControlValueChanged = False
        Me.lkpProductCategory4.EditOnlyOnNew = False
        Me.lkpProductCategory4.EditView = Nothing
        Me.lkpProductCategory4.EnabledOnlyOnFilter = False
        Me.lkpProductCategory4.EnterJump = True
        Me.lkpProductCategory4.EVInputFields = Nothing
        Me.lkpProductCategory4.EVInputKeyField = Nothing
        Me.lkpProductCategory4.EVOutputFields = Nothing
        Me.lkpProductCategory4.Filter = Nothing
        Me.lkpProductCategory4.FilterDelegate = Nothing
        Me.lkpProductCategory4.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.None
        Me.lkpProductCategory4.IgnoreKeyUp = False
        Me.lkpProductCategory4.IsModeSet = True
        Me.lkpProductCategory4.IsValid = False
        Me.lkpProductCategory4.JumpToElem = Nothing
        Me.lkpProductCategory4.JumpValidationStr = Nothing
        Me.lkpProductCategory4.KeyboardLayout = RKbaseControlLib.RKbaseUIHelper.KeyboardLayout.Default
        Me.lkpProductCategory4.Label = Nothing
        resources.ApplyResources(Me.lkpProductCategory4, "lkpProductCategory4")
        Me.lkpProductCategory4.MandatoryEntry = False
        Me.lkpProductCategory4.MaxListSize = 0
        Me.lkpProductCategory4.Mode = RKbaseControlLib.LookupModes.sqllist
        Me.lkpProductCategory4.Name = "lkpProductCategory4"
        Me.lkpProductCategory4.NodeTypeField = Nothing
        Me.lkpProductCategory4.OldValue = Nothing
        Me.lkpProductCategory4.OleDbConn = Nothing
        Me.lkpProductCategory4.OrderBy = Nothing
        Me.lkpProductCategory4.ParentCell = Nothing
        Me.lkpProductCategory4.ParentChildRelation = "ParentID,ID"
        Me.lkpProductCategory4.ParentHolder = Nothing
        Me.lkpProductCategory4.ReadOnly = False
        Me.lkpProductCategory4.RowMember = "vProductCategory"
        Me.lkpProductCategory4.SkipOneValidation = False
        Me.lkpProductCategory4.SortDesc = False
        Me.lkpProductCategory4.SourceField = Nothing
        Me.lkpProductCategory4.SourceTable = Nothing
        Me.lkpProductCategory4.StatusMessage = Nothing
        Me.lkpProductCategory4.SuspendValueChanged = False
        Me.lkpProductCategory4.TableRowMember = Nothing
        Me.lkpProductCategory4.TagColumn = Nothing
        Me.lkpProductCategory4.TitlePlacement = RKbaseControlLib.RKbaseLookup.PlacementType.left
        Me.lkpProductCategory4.ToColor = Nothing
        Me.lkpProductCategory4.ValidateCache = Nothing
        Me.lkpProductCategory4.ValidationMsg = Nothing
        Me.lkpProductCategory4.ValidValueCheck = True
        Me.lkpProductCategory4.Value2 = Nothing
        Me.lkpProductCategory4.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkpProductCategory4, 0)
        '
        'Label32
        '
        resources.ApplyResources(Me.Label32, "Label32")
        Me.Label32.Name = "Label32"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label32, 0)
        '
        'lkExpMainAcc4
        '
        Me.lkExpMainAcc4._Name = Nothing
        Me.lkExpMainAcc4.BoundColumn = ""
        Me.lkExpMainAcc4.CancelFlag = False
        Me.lkExpMainAcc4.Caption = Nothing
        Me.lkExpMainAcc4.ChangeDataOnSelection = False
        Me.lkExpMainAcc4.ColorValidationStr = Nothing
        Me.lkExpMainAcc4.ColumnHeaders = Nothing
        Me.lkExpMainAcc4.ColumnsFormat = Nothing
        Me.lkExpMainAcc4.CommonValidationStr = Nothing
        Me.lkExpMainAcc4.Conn = Nothing
        Me.lkExpMainAcc4.CustomParams = Nothing
        Me.lkExpMainAcc4.DataField = Nothing
        Me.lkExpMainAcc4.DBTable = Nothing
        Me.lkExpMainAcc4.DisplayedFields = ""
        Me.lkExpMainAcc4.DropDownOnly = False
        Me.lkExpMainAcc4.EditingControlDataGridView = Nothing
        Me.lkExpMainAcc4.EditingControlFormattedValue = ""
        Me.lkExpMainAcc4.EditingControlRowIndex = 0
        Me.lkExpMainAcc4.EditingControlValueChanged = True
        Me.lkExpMainAcc4.EditOnlyOnNew = False
        Me.lkExpMainAcc4.EditView = Nothing
        Me.lkExpMainAcc4.EnabledOnlyOnFilter = False
        Me.lkExpMainAcc4.EnterJump = True
        Me.lkExpMainAcc4.EVInputFields = Nothing
        Me.lkExpMainAcc4.EVInputKeyField = Nothing
        Me.lkExpMainAcc4.EVOutputFields = Nothing
        Me.lkExpMainAcc4.Filter = Nothing
        Me.lkExpMainAcc4.FilterDelegate = Nothing
        Me.lkExpMainAcc4.JumpToElem = Nothing
        Me.lkExpMainAcc4.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkExpMainAcc4, "lkExpMainAcc4")
        Me.lkExpMainAcc4.MandatoryEntry = False
        Me.lkExpMainAcc4.Mask = ""
        Me.lkExpMainAcc4.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkExpMainAcc4.Name = "lkExpMainAcc4"
        Me.lkExpMainAcc4.NodeTypeField = Nothing
        Me.lkExpMainAcc4.OldValue = Nothing
        Me.lkExpMainAcc4.OleDbConn = Nothing
        Me.lkExpMainAcc4.ParentCell = Nothing
        Me.lkExpMainAcc4.ParentChildRelation = Nothing
        Me.lkExpMainAcc4.ParentColumn = Nothing
        Me.lkExpMainAcc4.ParentHolder = Nothing
        Me.lkExpMainAcc4.ReadOnly = False
        Me.lkExpMainAcc4.RemoveNonDigits = True
        Me.lkExpMainAcc4.RowMember = ""
        Me.lkExpMainAcc4.SortDesc = False
        Me.lkExpMainAcc4.StatusMessage = Nothing
        Me.lkExpMainAcc4.SuspendValueChanged = False
        Me.lkExpMainAcc4.TableRowMember = Nothing
        Me.lkExpMainAcc4.TagColumn = Nothing
        Me.lkExpMainAcc4.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkExpMainAcc4.ToColor = Nothing
        Me.lkExpMainAcc4.ValidateCache = Nothing
        Me.lkExpMainAcc4.ValidationMsg = Nothing
        Me.lkExpMainAcc4.ValidValueCheck = True
        Me.lkExpMainAcc4.Value2 = Nothing
        Me.lkExpMainAcc4.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkExpMainAcc4, 1)
        '
        'Label25
        '
        resources.ApplyResources(Me.Label25, "Label25")
        Me.Label25.Name = "Label25"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label25, 1)
        '
        'chkMInstContr
        '
        Me.chkMInstContr._Name = Nothing
        resources.ApplyResources(Me.chkMInstContr, "chkMInstContr")
        Me.chkMInstContr.Caption = Nothing
        Me.chkMInstContr.ColorValidationStr = Nothing
        Me.chkMInstContr.CommonValidationStr = Nothing
        Me.chkMInstContr.DataField = Nothing
        Me.chkMInstContr.DBTable = Nothing
        Me.chkMInstContr.EditOnlyOnNew = False
        Me.chkMInstContr.EnabledInput = True
        Me.chkMInstContr.EnterJump = False
        Me.chkMInstContr.JumpToElem = Nothing
        Me.chkMInstContr.JumpValidationStr = Nothing
        Me.chkMInstContr.MandatoryEntry = False
        Me.chkMInstContr.Name = "chkMInstContr"
        Me.chkMInstContr.OldValue = Nothing
        Me.chkMInstContr.ParentCell = Nothing
        Me.chkMInstContr.ParentHolder = Nothing
        Me.chkMInstContr.ReadOnly = False
        Me.chkMInstContr.StatusMessage = Nothing
        Me.chkMInstContr.TitlePlacement = RKbaseControlLib.RKbaseCheckBox.PlacementType.left
        Me.chkMInstContr.ToColor = Nothing
        Me.chkMInstContr.UseVisualStyleBackColor = True
        Me.chkMInstContr.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.chkMInstContr, 1)
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.Name = "Label22"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label22, 1)
        '
        'lkpMInstWrhID
        '
        Me.lkpMInstWrhID._Name = Nothing
        Me.lkpMInstWrhID.BigSize = False
        Me.lkpMInstWrhID.BoundColumn = "WarehouseMasterID"
        Me.lkpMInstWrhID.CancelFlag = False
        Me.lkpMInstWrhID.Caption = Nothing
        Me.lkpMInstWrhID.ChangeDataOnSelection = False
        Me.lkpMInstWrhID.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.lkpMInstWrhID.ColorValidationStr = Nothing
        Me.lkpMInstWrhID.ColumnHeaders = "#,Наименование"
        Me.lkpMInstWrhID.ColumnsFormat = Nothing
        Me.lkpMInstWrhID.Command = Nothing
        Me.lkpMInstWrhID.CommandParameter = Nothing
        Me.lkpMInstWrhID.CommonValidationStr = Nothing
        Me.lkpMInstWrhID.Conn = Nothing
        Me.lkpMInstWrhID.CustomParams = Nothing
        Me.lkpMInstWrhID.DataField = Nothing
        Me.lkpMInstWrhID.DataFormat = Nothing
        Me.lkpMInstWrhID.DBTable = Nothing
        Me.lkpMInstWrhID.DisplayedFields = "WarehouseMasterID,WarehouseName"
        Me.lkpMInstWrhID.DropDownOnly = False
        Me.lkpMInstWrhID.EditingControlDataGridView = Nothing
        Me.lkpMInstWrhID.EditingControlFormattedValue = ""
        Me.lkpMInstWrhID.EditingControlRowIndex = 0
        Me.lkpMInstWrhID.EditingControlValueChanged = False
        Me.lkpMInstWrhID.EditOnlyOnNew = False
        Me.lkpMInstWrhID.EditView = Nothing
        Me.lkpMInstWrhID.EnabledOnlyOnFilter = False
        Me.lkpMInstWrhID.EnterJump = True
        Me.lkpMInstWrhID.EVInputFields = Nothing
        Me.lkpMInstWrhID.EVInputKeyField = Nothing
        Me.lkpMInstWrhID.EVOutputFields = Nothing
        Me.lkpMInstWrhID.Filter = Nothing
        Me.lkpMInstWrhID.FilterDelegate = Nothing
        Me.lkpMInstWrhID.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.None
        Me.lkpMInstWrhID.IgnoreKeyUp = False
        Me.lkpMInstWrhID.IsModeSet = True
        Me.lkpMInstWrhID.IsValid = False
        Me.lkpMInstWrhID.JumpToElem = Nothing
        Me.lkpMInstWrhID.JumpValidationStr = Nothing
        Me.lkpMInstWrhID.KeyboardLayout = RKbaseControlLib.RKbaseUIHelper.KeyboardLayout.Default
        Me.lkpMInstWrhID.Label = Nothing
        resources.ApplyResources(Me.lkpMInstWrhID, "lkpMInstWrhID")
        Me.lkpMInstWrhID.MandatoryEntry = False
        Me.lkpMInstWrhID.MaxListSize = 0
        Me.lkpMInstWrhID.Mode = RKbaseControlLib.LookupModes.sqlquery
        Me.lkpMInstWrhID.Name = "lkpMInstWrhID"
        Me.lkpMInstWrhID.NodeTypeField = Nothing
        Me.lkpMInstWrhID.OldValue = Nothing
        Me.lkpMInstWrhID.OleDbConn = Nothing
        Me.lkpMInstWrhID.OrderBy = Nothing
        Me.lkpMInstWrhID.ParentCell = Nothing
        Me.lkpMInstWrhID.ParentChildRelation = Nothing
        Me.lkpMInstWrhID.ParentHolder = Nothing
        Me.lkpMInstWrhID.ReadOnly = False
        Me.lkpMInstWrhID.RowMember = "WarehouseMaster"
        Me.lkpMInstWrhID.SkipOneValidation = False
        Me.lkpMInstWrhID.SortDesc = False
        Me.lkpMInstWrhID.SourceField = Nothing
        Me.lkpMInstWrhID.SourceTable = Nothing
        Me.lkpMInstWrhID.StatusMessage = Nothing
        Me.lkpMInstWrhID.SuspendValueChanged = False
        Me.lkpMInstWrhID.TableRowMember = Nothing
        Me.lkpMInstWrhID.TagColumn = Nothing
        Me.lkpMInstWrhID.TitlePlacement = RKbaseControlLib.RKbaseLookup.PlacementType.left
        Me.lkpMInstWrhID.ToColor = Nothing
        Me.lkpMInstWrhID.ValidateCache = Nothing
        Me.lkpMInstWrhID.ValidationMsg = Nothing
        Me.lkpMInstWrhID.ValidValueCheck = True
        Me.lkpMInstWrhID.Value2 = Nothing
        Me.lkpMInstWrhID.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkpMInstWrhID, 1)
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label18, 1)
        '
        'lkExpMatlAcc4
        '
        Me.lkExpMatlAcc4._Name = Nothing
        Me.lkExpMatlAcc4.BoundColumn = ""
        Me.lkExpMatlAcc4.CancelFlag = False
        Me.lkExpMatlAcc4.Caption = Nothing
        Me.lkExpMatlAcc4.ChangeDataOnSelection = False
        Me.lkExpMatlAcc4.ColorValidationStr = Nothing
        Me.lkExpMatlAcc4.ColumnHeaders = Nothing
        Me.lkExpMatlAcc4.ColumnsFormat = Nothing
        Me.lkExpMatlAcc4.CommonValidationStr = Nothing
        Me.lkExpMatlAcc4.Conn = Nothing
        Me.lkExpMatlAcc4.CustomParams = Nothing
        Me.lkExpMatlAcc4.DataField = Nothing
        Me.lkExpMatlAcc4.DBTable = Nothing
        Me.lkExpMatlAcc4.DisplayedFields = ""
        Me.lkExpMatlAcc4.DropDownOnly = False
        Me.lkExpMatlAcc4.EditingControlDataGridView = Nothing
        Me.lkExpMatlAcc4.EditingControlFormattedValue = ""
        Me.lkExpMatlAcc4.EditingControlRowIndex = 0
        Me.lkExpMatlAcc4.EditingControlValueChanged = True
        Me.lkExpMatlAcc4.EditOnlyOnNew = False
        Me.lkExpMatlAcc4.EditView = Nothing
        Me.lkExpMatlAcc4.EnabledOnlyOnFilter = False
        Me.lkExpMatlAcc4.EnterJump = True
        Me.lkExpMatlAcc4.EVInputFields = Nothing
        Me.lkExpMatlAcc4.EVInputKeyField = Nothing
        Me.lkExpMatlAcc4.EVOutputFields = Nothing
        Me.lkExpMatlAcc4.Filter = Nothing
        Me.lkExpMatlAcc4.FilterDelegate = Nothing
        Me.lkExpMatlAcc4.JumpToElem = Nothing
        Me.lkExpMatlAcc4.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkExpMatlAcc4, "lkExpMatlAcc4")
        Me.lkExpMatlAcc4.MandatoryEntry = False
        Me.lkExpMatlAcc4.Mask = ""
        Me.lkExpMatlAcc4.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkExpMatlAcc4.Name = "lkExpMatlAcc4"
        Me.lkExpMatlAcc4.NodeTypeField = Nothing
        Me.lkExpMatlAcc4.OldValue = Nothing
        Me.lkExpMatlAcc4.OleDbConn = Nothing
        Me.lkExpMatlAcc4.ParentCell = Nothing
        Me.lkExpMatlAcc4.ParentChildRelation = Nothing
        Me.lkExpMatlAcc4.ParentColumn = Nothing
        Me.lkExpMatlAcc4.ParentHolder = Nothing
        Me.lkExpMatlAcc4.ReadOnly = False
        Me.lkExpMatlAcc4.RemoveNonDigits = True
        Me.lkExpMatlAcc4.RowMember = ""
        Me.lkExpMatlAcc4.SortDesc = False
        Me.lkExpMatlAcc4.StatusMessage = Nothing
        Me.lkExpMatlAcc4.SuspendValueChanged = False
        Me.lkExpMatlAcc4.TableRowMember = Nothing
        Me.lkExpMatlAcc4.TagColumn = Nothing
        Me.lkExpMatlAcc4.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkExpMatlAcc4.ToColor = Nothing
        Me.lkExpMatlAcc4.ValidateCache = Nothing
        Me.lkExpMatlAcc4.ValidationMsg = Nothing
        Me.lkExpMatlAcc4.ValidValueCheck = True
        Me.lkExpMatlAcc4.Value2 = Nothing
        Me.lkExpMatlAcc4.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkExpMatlAcc4, 1)
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label8, 0)
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label10, 1)
        '
        'lkIncomeAcc4
        '
        Me.lkIncomeAcc4._Name = Nothing
        Me.lkIncomeAcc4.BoundColumn = ""
        Me.lkIncomeAcc4.CancelFlag = False
        Me.lkIncomeAcc4.Caption = Nothing
        Me.lkIncomeAcc4.ChangeDataOnSelection = False
        Me.lkIncomeAcc4.ColorValidationStr = Nothing
        Me.lkIncomeAcc4.ColumnHeaders = Nothing
        Me.lkIncomeAcc4.ColumnsFormat = Nothing
        Me.lkIncomeAcc4.CommonValidationStr = Nothing
        Me.lkIncomeAcc4.Conn = Nothing
        Me.lkIncomeAcc4.CustomParams = Nothing
        Me.lkIncomeAcc4.DataField = Nothing
        Me.lkIncomeAcc4.DBTable = Nothing
        Me.lkIncomeAcc4.DisplayedFields = ""
        Me.lkIncomeAcc4.DropDownOnly = False
        Me.lkIncomeAcc4.EditingControlDataGridView = Nothing
        Me.lkIncomeAcc4.EditingControlFormattedValue = ""
        Me.lkIncomeAcc4.EditingControlRowIndex = 0
        Me.lkIncomeAcc4.EditingControlValueChanged = True
        Me.lkIncomeAcc4.EditOnlyOnNew = False
        Me.lkIncomeAcc4.EditView = Nothing
        Me.lkIncomeAcc4.EnabledOnlyOnFilter = False
        Me.lkIncomeAcc4.EnterJump = True
        Me.lkIncomeAcc4.EVInputFields = Nothing
        Me.lkIncomeAcc4.EVInputKeyField = Nothing
        Me.lkIncomeAcc4.EVOutputFields = Nothing
        Me.lkIncomeAcc4.Filter = Nothing
        Me.lkIncomeAcc4.FilterDelegate = Nothing
        Me.lkIncomeAcc4.JumpToElem = Nothing
        Me.lkIncomeAcc4.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkIncomeAcc4, "lkIncomeAcc4")
        Me.lkIncomeAcc4.MandatoryEntry = False
        Me.lkIncomeAcc4.Mask = ""
        Me.lkIncomeAcc4.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkIncomeAcc4.Name = "lkIncomeAcc4"
        Me.lkIncomeAcc4.NodeTypeField = Nothing
        Me.lkIncomeAcc4.OldValue = Nothing
        Me.lkIncomeAcc4.OleDbConn = Nothing
        Me.lkIncomeAcc4.ParentCell = Nothing
        Me.lkIncomeAcc4.ParentChildRelation = Nothing
        Me.lkIncomeAcc4.ParentColumn = Nothing
        Me.lkIncomeAcc4.ParentHolder = Nothing
        Me.lkIncomeAcc4.ReadOnly = False
        Me.lkIncomeAcc4.RemoveNonDigits = True
        Me.lkIncomeAcc4.RowMember = ""
        Me.lkIncomeAcc4.SortDesc = False
        Me.lkIncomeAcc4.StatusMessage = Nothing
        Me.lkIncomeAcc4.SuspendValueChanged = False
        Me.lkIncomeAcc4.TableRowMember = Nothing
        Me.lkIncomeAcc4.TagColumn = Nothing
        Me.lkIncomeAcc4.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkIncomeAcc4.ToColor = Nothing
        Me.lkIncomeAcc4.ValidateCache = Nothing
        Me.lkIncomeAcc4.ValidationMsg = Nothing
        Me.lkIncomeAcc4.ValidValueCheck = True
        Me.lkIncomeAcc4.Value2 = Nothing
        Me.lkIncomeAcc4.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkIncomeAcc4, 0)
        '
        'lkProdAcc4
        '
        Me.lkProdAcc4._Name = Nothing
        Me.lkProdAcc4.BoundColumn = ""
        Me.lkProdAcc4.CancelFlag = False
        Me.lkProdAcc4.Caption = Nothing
        Me.lkProdAcc4.ChangeDataOnSelection = False
        Me.lkProdAcc4.ColorValidationStr = Nothing
        Me.lkProdAcc4.ColumnHeaders = Nothing
        Me.lkProdAcc4.ColumnsFormat = Nothing
        Me.lkProdAcc4.CommonValidationStr = Nothing
        Me.lkProdAcc4.Conn = Nothing
        Me.lkProdAcc4.CustomParams = Nothing
        Me.lkProdAcc4.DataField = Nothing
        Me.lkProdAcc4.DBTable = Nothing
        Me.lkProdAcc4.DisplayedFields = ""
        Me.lkProdAcc4.DropDownOnly = False
        Me.lkProdAcc4.EditingControlDataGridView = Nothing
        Me.lkProdAcc4.EditingControlFormattedValue = ""
        Me.lkProdAcc4.EditingControlRowIndex = 0
        Me.lkProdAcc4.EditingControlValueChanged = True
        Me.lkProdAcc4.EditOnlyOnNew = False
        Me.lkProdAcc4.EditView = Nothing
        Me.lkProdAcc4.EnabledOnlyOnFilter = False
        Me.lkProdAcc4.EnterJump = True
        Me.lkProdAcc4.EVInputFields = Nothing
        Me.lkProdAcc4.EVInputKeyField = Nothing
        Me.lkProdAcc4.EVOutputFields = Nothing
        Me.lkProdAcc4.Filter = Nothing
        Me.lkProdAcc4.FilterDelegate = Nothing
        Me.lkProdAcc4.JumpToElem = Nothing
        Me.lkProdAcc4.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkProdAcc4, "lkProdAcc4")
        Me.lkProdAcc4.MandatoryEntry = False
        Me.lkProdAcc4.Mask = ""
        Me.lkProdAcc4.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkProdAcc4.Name = "lkProdAcc4"
        Me.lkProdAcc4.NodeTypeField = Nothing
        Me.lkProdAcc4.OldValue = Nothing
        Me.lkProdAcc4.OleDbConn = Nothing
        Me.lkProdAcc4.ParentCell = Nothing
        Me.lkProdAcc4.ParentChildRelation = Nothing
        Me.lkProdAcc4.ParentColumn = Nothing
        Me.lkProdAcc4.ParentHolder = Nothing
        Me.lkProdAcc4.ReadOnly = False
        Me.lkProdAcc4.RemoveNonDigits = True
        Me.lkProdAcc4.RowMember = ""
        Me.lkProdAcc4.SortDesc = False
        Me.lkProdAcc4.StatusMessage = Nothing
        Me.lkProdAcc4.SuspendValueChanged = False
        Me.lkProdAcc4.TableRowMember = Nothing
        Me.lkProdAcc4.TagColumn = Nothing
        Me.lkProdAcc4.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkProdAcc4.ToColor = Nothing
        Me.lkProdAcc4.ValidateCache = Nothing
        Me.lkProdAcc4.ValidationMsg = Nothing
        Me.lkProdAcc4.ValidValueCheck = True
        Me.lkProdAcc4.Value2 = Nothing
        Me.lkProdAcc4.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkProdAcc4, 1)
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label11, 0)
        '
        'lkMatlAcc4
        '
        Me.lkMatlAcc4._Name = Nothing
        Me.lkMatlAcc4.BoundColumn = ""
        Me.lkMatlAcc4.CancelFlag = False
        Me.lkMatlAcc4.Caption = Nothing
        Me.lkMatlAcc4.ChangeDataOnSelection = False
        Me.lkMatlAcc4.ColorValidationStr = Nothing
        Me.lkMatlAcc4.ColumnHeaders = Nothing
        Me.lkMatlAcc4.ColumnsFormat = Nothing
        Me.lkMatlAcc4.CommonValidationStr = Nothing
        Me.lkMatlAcc4.Conn = Nothing
        Me.lkMatlAcc4.CustomParams = Nothing
        Me.lkMatlAcc4.DataField = Nothing
        Me.lkMatlAcc4.DBTable = Nothing
        Me.lkMatlAcc4.DisplayedFields = ""
        Me.lkMatlAcc4.DropDownOnly = False
        Me.lkMatlAcc4.EditingControlDataGridView = Nothing
        Me.lkMatlAcc4.EditingControlFormattedValue = ""
        Me.lkMatlAcc4.EditingControlRowIndex = 0
        Me.lkMatlAcc4.EditingControlValueChanged = True
        Me.lkMatlAcc4.EditOnlyOnNew = False
        Me.lkMatlAcc4.EditView = Nothing
        Me.lkMatlAcc4.EnabledOnlyOnFilter = False
        Me.lkMatlAcc4.EnterJump = True
        Me.lkMatlAcc4.EVInputFields = Nothing
        Me.lkMatlAcc4.EVInputKeyField = Nothing
        Me.lkMatlAcc4.EVOutputFields = Nothing
        Me.lkMatlAcc4.Filter = Nothing
        Me.lkMatlAcc4.FilterDelegate = Nothing
        Me.lkMatlAcc4.JumpToElem = Nothing
        Me.lkMatlAcc4.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkMatlAcc4, "lkMatlAcc4")
        Me.lkMatlAcc4.MandatoryEntry = False
        Me.lkMatlAcc4.Mask = ""
        Me.lkMatlAcc4.Mode = RKbaseControlLib.LookupModes.uselistdatatable
        Me.lkMatlAcc4.Name = "lkMatlAcc4"
        Me.lkMatlAcc4.NodeTypeField = Nothing
        Me.lkMatlAcc4.OldValue = Nothing
        Me.lkMatlAcc4.OleDbConn = Nothing
        Me.lkMatlAcc4.ParentCell = Nothing
        Me.lkMatlAcc4.ParentChildRelation = Nothing
        Me.lkMatlAcc4.ParentColumn = Nothing
        Me.lkMatlAcc4.ParentHolder = Nothing
        Me.lkMatlAcc4.ReadOnly = False
        Me.lkMatlAcc4.RemoveNonDigits = True
        Me.lkMatlAcc4.RowMember = ""
        Me.lkMatlAcc4.SortDesc = False
        Me.lkMatlAcc4.StatusMessage = Nothing
        Me.lkMatlAcc4.SuspendValueChanged = False
        Me.lkMatlAcc4.TableRowMember = Nothing
        Me.lkMatlAcc4.TagColumn = Nothing
        Me.lkMatlAcc4.TitlePlacement = RKbaseControlLib.RKbaseLookupM.PlacementType.left
        Me.lkMatlAcc4.ToColor = Nothing
        Me.lkMatlAcc4.ValidateCache = Nothing
        Me.lkMatlAcc4.ValidationMsg = Nothing
        Me.lkMatlAcc4.ValidValueCheck = True
        Me.lkMatlAcc4.Value2 = Nothing
        Me.lkMatlAcc4.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkMatlAcc4, 0)
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label3, 0)
        '
        'txtMesurmentMask
        '
        resources.ApplyResources(Me.txtMesurmentMask, "txtMesurmentMask")
        Me.txtMesurmentMask.Name = "txtMesurmentMask"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.txtMesurmentMask, 0)
        '
        'tpOther
        '
        Me.tpOther.Controls.Add(Me.TableLayoutPanel1)
        resources.ApplyResources(Me.tpOther, "tpOther")
        Me.tpOther.Name = "tpOther"
        Me.tpOther.UseVisualStyleBackColor = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.tpOther, 0)
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.Label39, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lkpProductCategory, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblProductGroup, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lkpProductGroup, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label19, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lkpCompWrhID, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.chkCompContr, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.txtProductCategory, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.txtProductGroup, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtWarehouseName, 2, 2)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.TableLayoutPanel1, 0)
        '
        'Label39
        '
        resources.ApplyResources(Me.Label39, "Label39")
        Me.Label39.Name = "Label39"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label39, 0)
        '
        'lkpProductCategory
        '
        Me.lkpProductCategory._Name = Nothing
        Me.lkpProductCategory.BigSize = False
        Me.lkpProductCategory.BoundColumn = ""
        Me.lkpProductCategory.CancelFlag = False
        Me.lkpProductCategory.Caption = "Продуктова категория"
        Me.lkpProductCategory.ChangeDataOnSelection = False
        Me.lkpProductCategory.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.lkpProductCategory.ColorValidationStr = Nothing
        Me.lkpProductCategory.ColumnHeaders = Nothing
        Me.lkpProductCategory.ColumnsFormat = Nothing
        Me.lkpProductCategory.Command = Nothing
        Me.lkpProductCategory.CommandParameter = Nothing
        Me.lkpProductCategory.CommonValidationStr = Nothing
        Me.lkpProductCategory.Conn = Nothing
        Me.lkpProductCategory.CustomParams = Nothing
        Me.lkpProductCategory.DataField = Nothing
        Me.lkpProductCategory.DataFormat = Nothing
        Me.lkpProductCategory.DBTable = Nothing
        Me.lkpProductCategory.DisplayedFields = "Name"
        resources.ApplyResources(Me.lkpProductCategory, "lkpProductCategory")
        Me.lkpProductCategory.DropDownOnly = False
        Me.lkpProductCategory.EditingControlDataGridView = Nothing
        Me.lkpProductCategory.EditingControlFormattedValue = ""
        Me.lkpProductCategory.EditingControlRowIndex = 0
        Me.lkpProductCategory.EditingControlValueChanged = False
        Me.lkpProductCategory.EditOnlyOnNew = False
        Me.lkpProductCategory.EditView = Nothing
        Me.lkpProductCategory.EnabledOnlyOnFilter = False
        Me.lkpProductCategory.EnterJump = True
        Me.lkpProductCategory.EVInputFields = Nothing
        Me.lkpProductCategory.EVInputKeyField = Nothing
        Me.lkpProductCategory.EVOutputFields = Nothing
        Me.lkpProductCategory.Filter = Nothing
        Me.lkpProductCategory.FilterDelegate = Nothing
        Me.lkpProductCategory.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.None
        Me.lkpProductCategory.IgnoreKeyUp = False
        Me.lkpProductCategory.IsModeSet = True
        Me.lkpProductCategory.IsValid = False
        Me.lkpProductCategory.JumpToElem = Nothing
        Me.lkpProductCategory.JumpValidationStr = Nothing
        Me.lkpProductCategory.KeyboardLayout = RKbaseControlLib.RKbaseUIHelper.KeyboardLayout.Default
        Me.lkpProductCategory.Label = Nothing
        Me.lkpProductCategory.MandatoryEntry = False
        Me.lkpProductCategory.MaxListSize = 0
        Me.lkpProductCategory.Mode = RKbaseControlLib.LookupModes.sqllist
        Me.lkpProductCategory.Name = "lkpProductCategory"
        Me.lkpProductCategory.NodeTypeField = Nothing
        Me.lkpProductCategory.OldValue = Nothing
        Me.lkpProductCategory.OleDbConn = Nothing
        Me.lkpProductCategory.OrderBy = Nothing
        Me.lkpProductCategory.ParentCell = Nothing
        Me.lkpProductCategory.ParentChildRelation = ""
        Me.lkpProductCategory.ParentHolder = Nothing
        Me.lkpProductCategory.ReadOnly = False
        Me.lkpProductCategory.RowMember = "!ProductCategory"
        Me.lkpProductCategory.SkipOneValidation = False
        Me.lkpProductCategory.SortDesc = False
        Me.lkpProductCategory.SourceField = Nothing
        Me.lkpProductCategory.SourceTable = Nothing
        Me.lkpProductCategory.StatusMessage = Nothing
        Me.lkpProductCategory.SuspendValueChanged = False
        Me.lkpProductCategory.TableRowMember = Nothing
        Me.lkpProductCategory.TagColumn = Nothing
        Me.lkpProductCategory.TitlePlacement = RKbaseControlLib.RKbaseLookup.PlacementType.left
        Me.lkpProductCategory.ToColor = Nothing
        Me.lkpProductCategory.ValidateCache = Nothing
        Me.lkpProductCategory.ValidationMsg = Nothing
        Me.lkpProductCategory.ValidValueCheck = True
        Me.lkpProductCategory.Value2 = Nothing
        Me.lkpProductCategory.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkpProductCategory, 0)
        '
        'lblProductGroup
        '
        resources.ApplyResources(Me.lblProductGroup, "lblProductGroup")
        Me.lblProductGroup.Name = "lblProductGroup"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lblProductGroup, 0)
        '
        'lkpProductGroup
        '
        Me.lkpProductGroup._Name = Nothing
        Me.lkpProductGroup.BigSize = False
        Me.lkpProductGroup.BoundColumn = "ID"
        Me.lkpProductGroup.CancelFlag = False
        Me.lkpProductGroup.Caption = "Продуктова група"
        Me.lkpProductGroup.ChangeDataOnSelection = False
        Me.lkpProductGroup.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.lkpProductGroup.ColorValidationStr = Nothing
        Me.lkpProductGroup.ColumnHeaders = Nothing
        Me.lkpProductGroup.ColumnsFormat = Nothing
        Me.lkpProductGroup.Command = Nothing
        Me.lkpProductGroup.CommandParameter = Nothing
        Me.lkpProductGroup.CommonValidationStr = Nothing
        Me.lkpProductGroup.Conn = Nothing
        Me.lkpProductGroup.CustomParams = Nothing
        Me.lkpProductGroup.DataField = Nothing
        Me.lkpProductGroup.DataFormat = Nothing
        Me.lkpProductGroup.DBTable = Nothing
        Me.lkpProductGroup.DisplayedFields = "Name"
        resources.ApplyResources(Me.lkpProductGroup, "lkpProductGroup")
        Me.lkpProductGroup.DropDownOnly = False
        Me.lkpProductGroup.EditingControlDataGridView = Nothing
        Me.lkpProductGroup.EditingControlFormattedValue = ""
        Me.lkpProductGroup.EditingControlRowIndex = 0
        Me.lkpProductGroup.EditingControlValueChanged = False
        Me.lkpProductGroup.EditOnlyOnNew = False
        Me.lkpProductGroup.EditView = Nothing
        Me.lkpProductGroup.EnabledOnlyOnFilter = False
        Me.lkpProductGroup.EnterJump = True
        Me.lkpProductGroup.EVInputFields = Nothing
        Me.lkpProductGroup.EVInputKeyField = Nothing
        Me.lkpProductGroup.EVOutputFields = Nothing
        Me.lkpProductGroup.Filter = Nothing
        Me.lkpProductGroup.FilterDelegate = Nothing
        Me.lkpProductGroup.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.None
        Me.lkpProductGroup.IgnoreKeyUp = False
        Me.lkpProductGroup.IsModeSet = True
        Me.lkpProductGroup.IsValid = False
        Me.lkpProductGroup.JumpToElem = Nothing
        Me.lkpProductGroup.JumpValidationStr = Nothing
        Me.lkpProductGroup.KeyboardLayout = RKbaseControlLib.RKbaseUIHelper.KeyboardLayout.Default
        Me.lkpProductGroup.Label = Nothing
        Me.lkpProductGroup.MandatoryEntry = False
        Me.lkpProductGroup.MaxListSize = 0
        Me.lkpProductGroup.Mode = RKbaseControlLib.LookupModes.sqllist
        Me.lkpProductGroup.Name = "lkpProductGroup"
        Me.lkpProductGroup.NodeTypeField = Nothing
        Me.lkpProductGroup.OldValue = Nothing
        Me.lkpProductGroup.OleDbConn = Nothing
        Me.lkpProductGroup.OrderBy = Nothing
        Me.lkpProductGroup.ParentCell = Nothing
        Me.lkpProductGroup.ParentChildRelation = "ParentID,ID"
        Me.lkpProductGroup.ParentHolder = Nothing
        Me.lkpProductGroup.ReadOnly = False
        Me.lkpProductGroup.RowMember = "vProductGroup"
        Me.lkpProductGroup.SkipOneValidation = False
        Me.lkpProductGroup.SortDesc = False
        Me.lkpProductGroup.SourceField = Nothing
        Me.lkpProductGroup.SourceTable = Nothing
        Me.lkpProductGroup.StatusMessage = Nothing
        Me.lkpProductGroup.SuspendValueChanged = False
        Me.lkpProductGroup.TableRowMember = Nothing
        Me.lkpProductGroup.TagColumn = Nothing
        Me.lkpProductGroup.TitlePlacement = RKbaseControlLib.RKbaseLookup.PlacementType.left
        Me.lkpProductGroup.ToColor = Nothing
        Me.lkpProductGroup.ValidateCache = Nothing
        Me.lkpProductGroup.ValidationMsg = Nothing
        Me.lkpProductGroup.ValidValueCheck = True
        Me.lkpProductGroup.Value2 = Nothing
        Me.lkpProductGroup.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkpProductGroup, 0)
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.Name = "Label19"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.Label19, 0)
        '
        'lkpCompWrhID
        '
        Me.lkpCompWrhID._Name = Nothing
        Me.lkpCompWrhID.BigSize = False
        Me.lkpCompWrhID.BoundColumn = "WarehouseMasterID"
        Me.lkpCompWrhID.CancelFlag = False
        Me.lkpCompWrhID.Caption = Nothing
        Me.lkpCompWrhID.ChangeDataOnSelection = False
        Me.lkpCompWrhID.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.lkpCompWrhID.ColorValidationStr = Nothing
        Me.lkpCompWrhID.ColumnHeaders = "#,Наименование"
        Me.lkpCompWrhID.ColumnsFormat = Nothing
        Me.lkpCompWrhID.Command = Nothing
        Me.lkpCompWrhID.CommandParameter = Nothing
        Me.lkpCompWrhID.CommonValidationStr = Nothing
        Me.lkpCompWrhID.Conn = Nothing
        Me.lkpCompWrhID.CustomParams = Nothing
        Me.lkpCompWrhID.DataField = Nothing
        Me.lkpCompWrhID.DataFormat = Nothing
        Me.lkpCompWrhID.DBTable = Nothing
        Me.lkpCompWrhID.DisplayedFields = "WarehouseMasterID,WarehouseName"
        resources.ApplyResources(Me.lkpCompWrhID, "lkpCompWrhID")
        Me.lkpCompWrhID.DropDownOnly = False
        Me.lkpCompWrhID.EditingControlDataGridView = Nothing
        Me.lkpCompWrhID.EditingControlFormattedValue = ""
        Me.lkpCompWrhID.EditingControlRowIndex = 0
        Me.lkpCompWrhID.EditingControlValueChanged = False
        Me.lkpCompWrhID.EditOnlyOnNew = False
        Me.lkpCompWrhID.EditView = Nothing
        Me.lkpCompWrhID.EnabledOnlyOnFilter = False
        Me.lkpCompWrhID.EnterJump = True
        Me.lkpCompWrhID.EVInputFields = Nothing
        Me.lkpCompWrhID.EVInputKeyField = Nothing
        Me.lkpCompWrhID.EVOutputFields = Nothing
        Me.lkpCompWrhID.Filter = Nothing
        Me.lkpCompWrhID.FilterDelegate = Nothing
        Me.lkpCompWrhID.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.None
        Me.lkpCompWrhID.IgnoreKeyUp = False
        Me.lkpCompWrhID.IsModeSet = True
        Me.lkpCompWrhID.IsValid = False
        Me.lkpCompWrhID.JumpToElem = Nothing
        Me.lkpCompWrhID.JumpValidationStr = Nothing
        Me.lkpCompWrhID.KeyboardLayout = RKbaseControlLib.RKbaseUIHelper.KeyboardLayout.Default
        Me.lkpCompWrhID.Label = Nothing
        Me.lkpCompWrhID.MandatoryEntry = False
        Me.lkpCompWrhID.MaxListSize = 0
        Me.lkpCompWrhID.Mode = RKbaseControlLib.LookupModes.sqlquery
        Me.lkpCompWrhID.Name = "lkpCompWrhID"
        Me.lkpCompWrhID.NodeTypeField = Nothing
        Me.lkpCompWrhID.OldValue = Nothing
        Me.lkpCompWrhID.OleDbConn = Nothing
        Me.lkpCompWrhID.OrderBy = Nothing
        Me.lkpCompWrhID.ParentCell = Nothing
        Me.lkpCompWrhID.ParentChildRelation = Nothing
        Me.lkpCompWrhID.ParentHolder = Nothing
        Me.lkpCompWrhID.ReadOnly = False
        Me.lkpCompWrhID.RowMember = "WarehouseMaster"
        Me.lkpCompWrhID.SkipOneValidation = False
        Me.lkpCompWrhID.SortDesc = False
        Me.lkpCompWrhID.SourceField = Nothing
        Me.lkpCompWrhID.SourceTable = Nothing
        Me.lkpCompWrhID.StatusMessage = Nothing
        Me.lkpCompWrhID.SuspendValueChanged = False
        Me.lkpCompWrhID.TableRowMember = Nothing
        Me.lkpCompWrhID.TagColumn = Nothing
        Me.lkpCompWrhID.TitlePlacement = RKbaseControlLib.RKbaseLookup.PlacementType.left
        Me.lkpCompWrhID.ToColor = Nothing
        Me.lkpCompWrhID.ValidateCache = Nothing
        Me.lkpCompWrhID.ValidationMsg = Nothing
        Me.lkpCompWrhID.ValidValueCheck = True
        Me.lkpCompWrhID.Value2 = Nothing
        Me.lkpCompWrhID.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkpCompWrhID, 0)
        '
        'chkCompContr
        '
        Me.chkCompContr._Name = Nothing
        resources.ApplyResources(Me.chkCompContr, "chkCompContr")
        Me.chkCompContr.Caption = Nothing
        Me.chkCompContr.ColorValidationStr = Nothing
        Me.TableLayoutPanel1.SetColumnSpan(Me.chkCompContr, 2)
        Me.chkCompContr.CommonValidationStr = Nothing
        Me.chkCompContr.DataField = Nothing
        Me.chkCompContr.DBTable = Nothing
        Me.chkCompContr.EditOnlyOnNew = False
        Me.chkCompContr.EnabledInput = True
        Me.chkCompContr.EnterJump = False
        Me.chkCompContr.JumpToElem = Nothing
        Me.chkCompContr.JumpValidationStr = Nothing
        Me.chkCompContr.MandatoryEntry = False
        Me.chkCompContr.Name = "chkCompContr"
        Me.chkCompContr.OldValue = Nothing
        Me.chkCompContr.ParentCell = Nothing
        Me.chkCompContr.ParentHolder = Nothing
        Me.chkCompContr.ReadOnly = False
        Me.chkCompContr.StatusMessage = Nothing
        Me.chkCompContr.TitlePlacement = RKbaseControlLib.RKbaseCheckBox.PlacementType.left
        Me.chkCompContr.ToColor = Nothing
        Me.chkCompContr.UseVisualStyleBackColor = True
        Me.chkCompContr.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.chkCompContr, 0)
        '
        'txtProductCategory
        '
        Me.txtProductCategory._Name = Nothing
        Me.txtProductCategory.BackColor = System.Drawing.SystemColors.Control
        Me.txtProductCategory.Caption = Nothing
        Me.txtProductCategory.ColorValidationStr = Nothing
        Me.txtProductCategory.Command = Nothing
        Me.txtProductCategory.CommandParameter = Nothing
        Me.txtProductCategory.CommonValidationStr = Nothing
        Me.txtProductCategory.DataField = Nothing
        Me.txtProductCategory.DataFormat = Nothing
        Me.txtProductCategory.DBTable = Nothing
        resources.ApplyResources(Me.txtProductCategory, "txtProductCategory")
        Me.txtProductCategory.EditOnlyOnNew = False
        Me.txtProductCategory.EnabledInput = False
        Me.txtProductCategory.EnterJump = True
        Me.txtProductCategory.HorizontalAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtProductCategory.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.None
        Me.txtProductCategory.IgnoreKeyUp = False
        Me.txtProductCategory.InGrid = False
        Me.txtProductCategory.JumpToElem = Nothing
        Me.txtProductCategory.JumpValidationStr = Nothing
        Me.txtProductCategory.Label = Nothing
        Me.txtProductCategory.MandatoryEntry = False
        Me.txtProductCategory.MonthFirst = False
        Me.txtProductCategory.Name = "txtProductCategory"
        Me.txtProductCategory.NameInVW = Nothing
        Me.txtProductCategory.OldValue = Nothing
        Me.txtProductCategory.ParentCell = Nothing
        Me.txtProductCategory.ParentHolder = Nothing
        Me.txtProductCategory.ReadOnly = True
        Me.txtProductCategory.Rtf = False
        Me.txtProductCategory.SaveToLog = False
        Me.txtProductCategory.StatusMessage = Nothing
        Me.txtProductCategory.StrongFormated = False
        Me.txtProductCategory.SupressStatusMsg = False
        Me.txtProductCategory.TabStop = False
        Me.txtProductCategory.TitlePlacement = RKbaseControlLib.RKbaseDynHolder.PlacementType.left
        Me.txtProductCategory.ToColor = Nothing
        Me.txtProductCategory.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.txtProductCategory, 0)
        '
        'txtProductGroup
        '
        Me.txtProductGroup._Name = Nothing
        Me.txtProductGroup.BackColor = System.Drawing.SystemColors.Control
        Me.txtProductGroup.Caption = Nothing
        Me.txtProductGroup.ColorValidationStr = Nothing
        Me.txtProductGroup.Command = Nothing
        Me.txtProductGroup.CommandParameter = Nothing
        Me.txtProductGroup.CommonValidationStr = Nothing
        Me.txtProductGroup.DataField = Nothing
        Me.txtProductGroup.DataFormat = Nothing
        Me.txtProductGroup.DBTable = Nothing
        resources.ApplyResources(Me.txtProductGroup, "txtProductGroup")
        Me.txtProductGroup.EditOnlyOnNew = False
        Me.txtProductGroup.EnabledInput = False
        Me.txtProductGroup.EnterJump = True
        Me.txtProductGroup.HorizontalAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtProductGroup.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.None
        Me.txtProductGroup.IgnoreKeyUp = False
        Me.txtProductGroup.InGrid = False
        Me.txtProductGroup.JumpToElem = Nothing
        Me.txtProductGroup.JumpValidationStr = Nothing
        Me.txtProductGroup.Label = Nothing
        Me.txtProductGroup.MandatoryEntry = False
        Me.txtProductGroup.MonthFirst = False
        Me.txtProductGroup.Name = "txtProductGroup"
        Me.txtProductGroup.NameInVW = Nothing
        Me.txtProductGroup.OldValue = Nothing
        Me.txtProductGroup.ParentCell = Nothing
        Me.txtProductGroup.ParentHolder = Nothing
        Me.txtProductGroup.ReadOnly = True
        Me.txtProductGroup.Rtf = False
        Me.txtProductGroup.SaveToLog = False
        Me.txtProductGroup.StatusMessage = Nothing
        Me.txtProductGroup.StrongFormated = False
        Me.txtProductGroup.SupressStatusMsg = False
        Me.txtProductGroup.TabStop = False
        Me.txtProductGroup.TitlePlacement = RKbaseControlLib.RKbaseDynHolder.PlacementType.left
        Me.txtProductGroup.ToColor = Nothing
        Me.txtProductGroup.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.txtProductGroup, 0)
        '
        'txtWarehouseName
        '
        Me.txtWarehouseName._Name = Nothing
        Me.txtWarehouseName.BackColor = System.Drawing.SystemColors.Control
        Me.txtWarehouseName.Caption = Nothing
        Me.txtWarehouseName.ColorValidationStr = Nothing
        Me.txtWarehouseName.Command = Nothing
        Me.txtWarehouseName.CommandParameter = Nothing
        Me.txtWarehouseName.CommonValidationStr = Nothing
        Me.txtWarehouseName.DataField = Nothing
        Me.txtWarehouseName.DataFormat = Nothing
        Me.txtWarehouseName.DBTable = Nothing
        resources.ApplyResources(Me.txtWarehouseName, "txtWarehouseName")
        Me.txtWarehouseName.EditOnlyOnNew = False
        Me.txtWarehouseName.EnabledInput = False
        Me.txtWarehouseName.EnterJump = True
        Me.txtWarehouseName.HorizontalAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtWarehouseName.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.None
        Me.txtWarehouseName.IgnoreKeyUp = False
        Me.txtWarehouseName.InGrid = False
        Me.txtWarehouseName.JumpToElem = Nothing
        Me.txtWarehouseName.JumpValidationStr = Nothing
        Me.txtWarehouseName.Label = Nothing
        Me.txtWarehouseName.MandatoryEntry = False
        Me.txtWarehouseName.MonthFirst = False
        Me.txtWarehouseName.Name = "txtWarehouseName"
        Me.txtWarehouseName.NameInVW = Nothing
        Me.txtWarehouseName.OldValue = Nothing
        Me.txtWarehouseName.ParentCell = Nothing
        Me.txtWarehouseName.ParentHolder = Nothing
        Me.txtWarehouseName.ReadOnly = True
        Me.txtWarehouseName.Rtf = False
        Me.txtWarehouseName.SaveToLog = False
        Me.txtWarehouseName.StatusMessage = Nothing
        Me.txtWarehouseName.StrongFormated = False
        Me.txtWarehouseName.SupressStatusMsg = False
        Me.txtWarehouseName.TabStop = False
        Me.txtWarehouseName.TitlePlacement = RKbaseControlLib.RKbaseDynHolder.PlacementType.left
        Me.txtWarehouseName.ToColor = Nothing
        Me.txtWarehouseName.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.txtWarehouseName, 0)
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.btnOK, 0)
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.btnCancel, 0)
        '
        'flMatlAcc1
        '
        Me.flMatlAcc1._Name = Nothing
        resources.ApplyResources(Me.flMatlAcc1, "flMatlAcc1")
        Me.flMatlAcc1.Caption = Nothing
        Me.flMatlAcc1.ColorValidationStr = Nothing
        Me.flMatlAcc1.CommonValidationStr = Nothing
        Me.flMatlAcc1.DataField = Nothing
        Me.flMatlAcc1.DBTable = Nothing
        Me.flMatlAcc1.EditOnlyOnNew = False
        Me.flMatlAcc1.EnabledInput = True
        Me.flMatlAcc1.EnterJump = False
        Me.flMatlAcc1.JumpToElem = Nothing
        Me.flMatlAcc1.JumpValidationStr = Nothing
        Me.flMatlAcc1.MandatoryEntry = False
        Me.flMatlAcc1.Name = "flMatlAcc1"
        Me.flMatlAcc1.OldValue = Nothing
        Me.flMatlAcc1.ParentCell = Nothing
        Me.flMatlAcc1.ParentHolder = Nothing
        Me.flMatlAcc1.ReadOnly = False
        Me.flMatlAcc1.StatusMessage = Nothing
        Me.flMatlAcc1.TitlePlacement = RKbaseControlLib.RKbaseDynHolder.PlacementType.left
        Me.flMatlAcc1.ToColor = Nothing
        Me.flMatlAcc1.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.flMatlAcc1, 0)
        '
        'flStockAcc1
        '
        Me.flStockAcc1._Name = Nothing
        resources.ApplyResources(Me.flStockAcc1, "flStockAcc1")
        Me.flStockAcc1.Caption = Nothing
        Me.flStockAcc1.ColorValidationStr = Nothing
        Me.flStockAcc1.CommonValidationStr = Nothing
        Me.flStockAcc1.DataField = Nothing
        Me.flStockAcc1.DBTable = Nothing
        Me.flStockAcc1.EditOnlyOnNew = False
        Me.flStockAcc1.EnabledInput = True
        Me.flStockAcc1.EnterJump = False
        Me.flStockAcc1.JumpToElem = Nothing
        Me.flStockAcc1.JumpValidationStr = Nothing
        Me.flStockAcc1.MandatoryEntry = False
        Me.flStockAcc1.Name = "flStockAcc1"
        Me.flStockAcc1.OldValue = Nothing
        Me.flStockAcc1.ParentCell = Nothing
        Me.flStockAcc1.ParentHolder = Nothing
        Me.flStockAcc1.ReadOnly = False
        Me.flStockAcc1.StatusMessage = Nothing
        Me.flStockAcc1.TitlePlacement = RKbaseControlLib.RKbaseDynHolder.PlacementType.left
        Me.flStockAcc1.ToColor = Nothing
        Me.flStockAcc1.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.flStockAcc1, 0)
        '
        'flProdAcc1
        '
        Me.flProdAcc1._Name = Nothing
        resources.ApplyResources(Me.flProdAcc1, "flProdAcc1")
        Me.flProdAcc1.Caption = Nothing
        Me.flProdAcc1.ColorValidationStr = Nothing
        Me.flProdAcc1.CommonValidationStr = Nothing
        Me.flProdAcc1.DataField = Nothing
        Me.flProdAcc1.DBTable = Nothing
        Me.flProdAcc1.EditOnlyOnNew = False
        Me.flProdAcc1.EnabledInput = True
        Me.flProdAcc1.EnterJump = False
        Me.flProdAcc1.JumpToElem = Nothing
        Me.flProdAcc1.JumpValidationStr = Nothing
        Me.flProdAcc1.MandatoryEntry = False
        Me.flProdAcc1.Name = "flProdAcc1"
        Me.flProdAcc1.OldValue = Nothing
        Me.flProdAcc1.ParentCell = Nothing
        Me.flProdAcc1.ParentHolder = Nothing
        Me.flProdAcc1.ReadOnly = False
        Me.flProdAcc1.StatusMessage = Nothing
        Me.flProdAcc1.TitlePlacement = RKbaseControlLib.RKbaseDynHolder.PlacementType.left
        Me.flProdAcc1.ToColor = Nothing
        Me.flProdAcc1.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.flProdAcc1, 0)
        '
        'flExpSalaryAccKey
        '
        Me.flExpSalaryAccKey._Name = Nothing
        resources.ApplyResources(Me.flExpSalaryAccKey, "flExpSalaryAccKey")
        Me.flExpSalaryAccKey.Caption = Nothing
        Me.flExpSalaryAccKey.ColorValidationStr = Nothing
        Me.flExpSalaryAccKey.CommonValidationStr = Nothing
        Me.flExpSalaryAccKey.DataField = Nothing
        Me.flExpSalaryAccKey.DBTable = Nothing
        Me.flExpSalaryAccKey.EditOnlyOnNew = False
        Me.flExpSalaryAccKey.EnabledInput = True
        Me.flExpSalaryAccKey.EnterJump = False
        Me.flExpSalaryAccKey.JumpToElem = Nothing
        Me.flExpSalaryAccKey.JumpValidationStr = Nothing
        Me.flExpSalaryAccKey.MandatoryEntry = False
        Me.flExpSalaryAccKey.Name = "flExpSalaryAccKey"
        Me.flExpSalaryAccKey.OldValue = Nothing
        Me.flExpSalaryAccKey.ParentCell = Nothing
        Me.flExpSalaryAccKey.ParentHolder = Nothing
        Me.flExpSalaryAccKey.ReadOnly = False
        Me.flExpSalaryAccKey.StatusMessage = Nothing
        Me.flExpSalaryAccKey.TitlePlacement = RKbaseControlLib.RKbaseDynHolder.PlacementType.left
        Me.flExpSalaryAccKey.ToColor = Nothing
        Me.flExpSalaryAccKey.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.flExpSalaryAccKey, 0)
        '
        'flExpCoopAccKey
        '
        Me.flExpCoopAccKey._Name = Nothing
        resources.ApplyResources(Me.flExpCoopAccKey, "flExpCoopAccKey")
        Me.flExpCoopAccKey.Caption = Nothing
        Me.flExpCoopAccKey.ColorValidationStr = Nothing
        Me.flExpCoopAccKey.CommonValidationStr = Nothing
        Me.flExpCoopAccKey.DataField = Nothing
        Me.flExpCoopAccKey.DBTable = Nothing
        Me.flExpCoopAccKey.EditOnlyOnNew = False
        Me.flExpCoopAccKey.EnabledInput = True
        Me.flExpCoopAccKey.EnterJump = False
        Me.flExpCoopAccKey.JumpToElem = Nothing
        Me.flExpCoopAccKey.JumpValidationStr = Nothing
        Me.flExpCoopAccKey.MandatoryEntry = False
        Me.flExpCoopAccKey.Name = "flExpCoopAccKey"
        Me.flExpCoopAccKey.OldValue = Nothing
        Me.flExpCoopAccKey.ParentCell = Nothing
        Me.flExpCoopAccKey.ParentHolder = Nothing
        Me.flExpCoopAccKey.ReadOnly = False
        Me.flExpCoopAccKey.StatusMessage = Nothing
        Me.flExpCoopAccKey.TitlePlacement = RKbaseControlLib.RKbaseDynHolder.PlacementType.left
        Me.flExpCoopAccKey.ToColor = Nothing
        Me.flExpCoopAccKey.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.flExpCoopAccKey, 0)
        '
        'flIncomeAcc1
        '
        Me.flIncomeAcc1._Name = Nothing
        resources.ApplyResources(Me.flIncomeAcc1, "flIncomeAcc1")
        Me.flIncomeAcc1.Caption = Nothing
        Me.flIncomeAcc1.ColorValidationStr = Nothing
        Me.flIncomeAcc1.CommonValidationStr = Nothing
        Me.flIncomeAcc1.DataField = Nothing
        Me.flIncomeAcc1.DBTable = Nothing
        Me.flIncomeAcc1.EditOnlyOnNew = False
        Me.flIncomeAcc1.EnabledInput = True
        Me.flIncomeAcc1.EnterJump = False
        Me.flIncomeAcc1.JumpToElem = Nothing
        Me.flIncomeAcc1.JumpValidationStr = Nothing
        Me.flIncomeAcc1.MandatoryEntry = False
        Me.flIncomeAcc1.Name = "flIncomeAcc1"
        Me.flIncomeAcc1.OldValue = Nothing
        Me.flIncomeAcc1.ParentCell = Nothing
        Me.flIncomeAcc1.ParentHolder = Nothing
        Me.flIncomeAcc1.ReadOnly = False
        Me.flIncomeAcc1.StatusMessage = Nothing
        Me.flIncomeAcc1.TitlePlacement = RKbaseControlLib.RKbaseDynHolder.PlacementType.left
        Me.flIncomeAcc1.ToColor = Nothing
        Me.flIncomeAcc1.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.flIncomeAcc1, 0)
        '
        'flExpMainAcc1
        '
        Me.flExpMainAcc1._Name = Nothing
        resources.ApplyResources(Me.flExpMainAcc1, "flExpMainAcc1")
        Me.flExpMainAcc1.Caption = Nothing
        Me.flExpMainAcc1.ColorValidationStr = Nothing
        Me.flExpMainAcc1.CommonValidationStr = Nothing
        Me.flExpMainAcc1.DataField = Nothing
        Me.flExpMainAcc1.DBTable = Nothing
        Me.flExpMainAcc1.EditOnlyOnNew = False
        Me.flExpMainAcc1.EnabledInput = True
        Me.flExpMainAcc1.EnterJump = False
        Me.flExpMainAcc1.JumpToElem = Nothing
        Me.flExpMainAcc1.JumpValidationStr = Nothing
        Me.flExpMainAcc1.MandatoryEntry = False
        Me.flExpMainAcc1.Name = "flExpMainAcc1"
        Me.flExpMainAcc1.OldValue = Nothing
        Me.flExpMainAcc1.ParentCell = Nothing
        Me.flExpMainAcc1.ParentHolder = Nothing
        Me.flExpMainAcc1.ReadOnly = False
        Me.flExpMainAcc1.StatusMessage = Nothing
        Me.flExpMainAcc1.TitlePlacement = RKbaseControlLib.RKbaseDynHolder.PlacementType.left
        Me.flExpMainAcc1.ToColor = Nothing
        Me.flExpMainAcc1.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.flExpMainAcc1, 0)
        '
        'flExpMatlAcc1
        '
        Me.flExpMatlAcc1._Name = Nothing
        resources.ApplyResources(Me.flExpMatlAcc1, "flExpMatlAcc1")
        Me.flExpMatlAcc1.Caption = Nothing
        Me.flExpMatlAcc1.ColorValidationStr = Nothing
        Me.flExpMatlAcc1.CommonValidationStr = Nothing
        Me.flExpMatlAcc1.DataField = Nothing
        Me.flExpMatlAcc1.DBTable = Nothing
        Me.flExpMatlAcc1.EditOnlyOnNew = False
        Me.flExpMatlAcc1.EnabledInput = True
        Me.flExpMatlAcc1.EnterJump = False
        Me.flExpMatlAcc1.JumpToElem = Nothing
        Me.flExpMatlAcc1.JumpValidationStr = Nothing
        Me.flExpMatlAcc1.MandatoryEntry = False
        Me.flExpMatlAcc1.Name = "flExpMatlAcc1"
        Me.flExpMatlAcc1.OldValue = Nothing
        Me.flExpMatlAcc1.ParentCell = Nothing
        Me.flExpMatlAcc1.ParentHolder = Nothing
        Me.flExpMatlAcc1.ReadOnly = False
        Me.flExpMatlAcc1.StatusMessage = Nothing
        Me.flExpMatlAcc1.TitlePlacement = RKbaseControlLib.RKbaseDynHolder.PlacementType.left
        Me.flExpMatlAcc1.ToColor = Nothing
        Me.flExpMatlAcc1.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.flExpMatlAcc1, 0)
        '
        'frmFolderProperties
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.tpTabFolders)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFolderProperties"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.RKbaseControlManager1.SetVisibleOnClient(Me, 0)
        Me.tpTabFolders.ResumeLayout(False)
        Me.tpComponents.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.tpMaterials.ResumeLayout(False)
        Me.tpMaterials.PerformLayout()
        Me.tpInstruments.ResumeLayout(False)
        Me.tpInstruments.PerformLayout()
        Me.tpMesurments.ResumeLayout(False)
        Me.tpMesurments.PerformLayout()
        Me.tpOther.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
