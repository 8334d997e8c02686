<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFolderPropertiesNew
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFolderPropertiesNew))
        Me.tpTabFolders = New RKbaseControlLib.RKbaseTabControl()
        Me.tpComponents = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblCompany = New System.Windows.Forms.Label()
        Me.cboCompany = New RKbaseControlLib.RKbaseDropDown()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtFolderID = New RKbaseControlLib.RKbaseTextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.lkMatlAcc1 = New RKbaseControlLib.RKbaseLookupM()
        Me.flMatlAcc1 = New CustCommon.FormulaLookup()
        Me.lkpExpSalesAccKey = New RKbaseControlLib.RKbaseLookupM()
        Me.lkpExpAdminAccKey = New RKbaseControlLib.RKbaseLookupM()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.drdExpDistribGroup = New RKbaseControlLib.RKbaseDropDown()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.drdExpSalaryGroup = New RKbaseControlLib.RKbaseDropDown()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.lkStockAcc1 = New RKbaseControlLib.RKbaseLookupM()
        Me.flStockAcc1 = New CustCommon.FormulaLookup()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.lkpExpDistribAccKey = New RKbaseControlLib.RKbaseLookupM()
        Me.lkProdAcc1 = New RKbaseControlLib.RKbaseLookupM()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.flProdAcc1 = New CustCommon.FormulaLookup()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.lkIncomeAcc1 = New RKbaseControlLib.RKbaseLookupM()
        Me.flExpSalaryAccKey = New CustCommon.FormulaLookup()
        Me.flExpCoopAccKey = New CustCommon.FormulaLookup()
        Me.lkExpSalaryAccKey = New RKbaseControlLib.RKbaseLookupM()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.flIncomeAcc1 = New CustCommon.FormulaLookup()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.lkExpCoopAccKey = New RKbaseControlLib.RKbaseLookupM()
        Me.flExpMainAcc1 = New CustCommon.FormulaLookup()
        Me.lkExpMatlAccKey1 = New RKbaseControlLib.RKbaseLookupM()
        Me.flExpMatlAcc1 = New CustCommon.FormulaLookup()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.lkExpMainAccKey1 = New RKbaseControlLib.RKbaseLookupM()
        Me.tpOther = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.txtTask = New System.Windows.Forms.TextBox()
        Me.lblMask = New System.Windows.Forms.Label()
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
        Me.chkAllCompanies = New System.Windows.Forms.CheckBox()
        Me.tpTabFolders.SuspendLayout()
        Me.tpComponents.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.tpOther.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tpTabFolders
        '
        resources.ApplyResources(Me.tpTabFolders, "tpTabFolders")
        Me.tpTabFolders.Controls.Add(Me.tpComponents)
        Me.tpTabFolders.Controls.Add(Me.tpOther)
        Me.tpTabFolders.Name = "tpTabFolders"
        Me.tpTabFolders.SelectedIndex = 0
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.tpTabFolders, 0)
        '
        'tpComponents
        '
        resources.ApplyResources(Me.tpComponents, "tpComponents")
        Me.tpComponents.Controls.Add(Me.TableLayoutPanel2)
        Me.tpComponents.Name = "tpComponents"
        Me.tpComponents.UseVisualStyleBackColor = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.tpComponents, 0)
        '
        'TableLayoutPanel2
        '
        resources.ApplyResources(Me.TableLayoutPanel2, "TableLayoutPanel2")
        Me.TableLayoutPanel2.Controls.Add(Me.lblCompany, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cboCompany, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label26, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.txtFolderID, 1, 14)
        Me.TableLayoutPanel2.Controls.Add(Me.Label34, 0, 14)
        Me.TableLayoutPanel2.Controls.Add(Me.lkMatlAcc1, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.flMatlAcc1, 2, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.lkpExpSalesAccKey, 1, 13)
        Me.TableLayoutPanel2.Controls.Add(Me.lkpExpAdminAccKey, 1, 12)
        Me.TableLayoutPanel2.Controls.Add(Me.Label41, 0, 13)
        Me.TableLayoutPanel2.Controls.Add(Me.drdExpDistribGroup, 1, 11)
        Me.TableLayoutPanel2.Controls.Add(Me.Label40, 0, 12)
        Me.TableLayoutPanel2.Controls.Add(Me.drdExpSalaryGroup, 1, 9)
        Me.TableLayoutPanel2.Controls.Add(Me.Label27, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.lkStockAcc1, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.flStockAcc1, 2, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label28, 0, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.lkpExpDistribAccKey, 1, 10)
        Me.TableLayoutPanel2.Controls.Add(Me.lkProdAcc1, 1, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.Label33, 0, 10)
        Me.TableLayoutPanel2.Controls.Add(Me.flProdAcc1, 2, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.Label29, 0, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.lkIncomeAcc1, 1, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.flExpSalaryAccKey, 2, 8)
        Me.TableLayoutPanel2.Controls.Add(Me.flExpCoopAccKey, 2, 7)
        Me.TableLayoutPanel2.Controls.Add(Me.lkExpSalaryAccKey, 1, 8)
        Me.TableLayoutPanel2.Controls.Add(Me.Label14, 0, 8)
        Me.TableLayoutPanel2.Controls.Add(Me.flIncomeAcc1, 2, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.Label12, 0, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.Label15, 0, 7)
        Me.TableLayoutPanel2.Controls.Add(Me.lkExpCoopAccKey, 1, 7)
        Me.TableLayoutPanel2.Controls.Add(Me.flExpMainAcc1, 2, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.lkExpMatlAccKey1, 1, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.flExpMatlAcc1, 2, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.Label13, 0, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.lkExpMainAccKey1, 1, 6)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.TableLayoutPanel2, 0)
        '
        'lblCompany
        '
        resources.ApplyResources(Me.lblCompany, "lblCompany")
        Me.lblCompany.Name = "lblCompany"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lblCompany, 0)
        '
        'cboCompany
        '
        Me.cboCompany._Name = Nothing
        resources.ApplyResources(Me.cboCompany, "cboCompany")
        Me.cboCompany.Attribute = Nothing
        Me.cboCompany.BackColor = System.Drawing.SystemColors.Window
        Me.cboCompany.Caption = Nothing
        Me.cboCompany.ColorValidationStr = Nothing
        Me.TableLayoutPanel2.SetColumnSpan(Me.cboCompany, 2)
        Me.cboCompany.CommonValidationsStr = Nothing
        Me.cboCompany.DataField = Nothing
        Me.cboCompany.DataFormat = Nothing
        Me.cboCompany.DBTable = Nothing
        Me.cboCompany.DisplayMember = "ItemText"
        Me.cboCompany.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCompany.EditOnlyOnNew = False
        Me.cboCompany.EnterJump = True
        Me.cboCompany.IgnoreKeyUp = False
        Me.cboCompany.InGrid = False
        Me.cboCompany.JumpToElem = Nothing
        Me.cboCompany.JumpValidationStr = Nothing
        Me.cboCompany.MandatoryEntry = False
        Me.cboCompany.Name = "cboCompany"
        Me.cboCompany.NameInVW = Nothing
        Me.cboCompany.OldValue = Nothing
        Me.cboCompany.ParentCell = Nothing
        Me.cboCompany.ParentHolder = Nothing
        Me.cboCompany.ReadOnly = False
        Me.cboCompany.RowMember = Nothing
        Me.cboCompany.SelItemValue = Nothing
        Me.cboCompany.StatusMessage = Nothing
        Me.cboCompany.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
        Me.cboCompany.ToColor = Nothing
        Me.cboCompany.ValidationMsg = Nothing
        Me.cboCompany.ValueMember = "ItemVal"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.cboCompany, 0)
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
        resources.ApplyResources(Me.txtFolderID, "txtFolderID")
        Me.txtFolderID.BackColor = System.Drawing.SystemColors.Control
        Me.txtFolderID.Caption = "����� #"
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
        Me.txtFolderID.ForeColor = System.Drawing.Color.Black
        Me.txtFolderID.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Left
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
        Me.txtFolderID.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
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
        resources.ApplyResources(Me.lkMatlAcc1, "lkMatlAcc1")
        Me.lkMatlAcc1.BoundColumn = ""
        Me.lkMatlAcc1.CancelFlag = False
        Me.lkMatlAcc1.Caption = Nothing
        Me.lkMatlAcc1.ChangeDataOnSelection = False
        Me.lkMatlAcc1.ColorValidationStr = Nothing
        Me.lkMatlAcc1.ColumnHeaders = Nothing
        Me.lkMatlAcc1.ColumnsFormat = Nothing
        Me.lkMatlAcc1.CommonValidationStr = Nothing
        Me.lkMatlAcc1.CompanyID = 1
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
        Me.lkMatlAcc1.MandatoryEntry = False
        Me.lkMatlAcc1.Mask = ""
        Me.lkMatlAcc1.Mode = RKbaseControlLib.LookupModes.IDsIDs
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
        Me.lkMatlAcc1.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
        Me.lkMatlAcc1.ToColor = Nothing
        Me.lkMatlAcc1.ValidateCache = Nothing
        Me.lkMatlAcc1.ValidationMsg = Nothing
        Me.lkMatlAcc1.ValidValueCheck = True
        Me.lkMatlAcc1.Value2 = Nothing
        Me.lkMatlAcc1.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkMatlAcc1, 0)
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
        Me.flMatlAcc1.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
        Me.flMatlAcc1.ToColor = Nothing
        Me.flMatlAcc1.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.flMatlAcc1, 0)
        '
        'lkpExpSalesAccKey
        '
        Me.lkpExpSalesAccKey._Name = "ExpSalesAccKey"
        resources.ApplyResources(Me.lkpExpSalesAccKey, "lkpExpSalesAccKey")
        Me.lkpExpSalesAccKey.BoundColumn = ""
        Me.lkpExpSalesAccKey.CancelFlag = False
        Me.lkpExpSalesAccKey.Caption = "����. �� ��������"
        Me.lkpExpSalesAccKey.ChangeDataOnSelection = False
        Me.lkpExpSalesAccKey.ColorValidationStr = ""
        Me.lkpExpSalesAccKey.ColumnHeaders = Nothing
        Me.lkpExpSalesAccKey.ColumnsFormat = ""
        Me.lkpExpSalesAccKey.CommonValidationStr = Nothing
        Me.lkpExpSalesAccKey.CompanyID = 1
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
        Me.lkpExpSalesAccKey.MandatoryEntry = False
        Me.lkpExpSalesAccKey.Mask = ""
        Me.lkpExpSalesAccKey.Mode = RKbaseControlLib.LookupModes.IDsIDs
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
        Me.lkpExpSalesAccKey.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placTop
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
        resources.ApplyResources(Me.lkpExpAdminAccKey, "lkpExpAdminAccKey")
        Me.lkpExpAdminAccKey.BoundColumn = ""
        Me.lkpExpAdminAccKey.CancelFlag = False
        Me.lkpExpAdminAccKey.Caption = "���x. �� ����������"
        Me.lkpExpAdminAccKey.ChangeDataOnSelection = False
        Me.lkpExpAdminAccKey.ColorValidationStr = ""
        Me.lkpExpAdminAccKey.ColumnHeaders = Nothing
        Me.lkpExpAdminAccKey.ColumnsFormat = ""
        Me.lkpExpAdminAccKey.CommonValidationStr = Nothing
        Me.lkpExpAdminAccKey.CompanyID = 1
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
        Me.lkpExpAdminAccKey.MandatoryEntry = False
        Me.lkpExpAdminAccKey.Mask = ""
        Me.lkpExpAdminAccKey.Mode = RKbaseControlLib.LookupModes.IDsIDs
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
        Me.lkpExpAdminAccKey.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placTop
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
        resources.ApplyResources(Me.drdExpDistribGroup, "drdExpDistribGroup")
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
        Me.drdExpDistribGroup.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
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
        resources.ApplyResources(Me.drdExpSalaryGroup, "drdExpSalaryGroup")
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
        Me.drdExpSalaryGroup.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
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
        resources.ApplyResources(Me.lkStockAcc1, "lkStockAcc1")
        Me.lkStockAcc1.BoundColumn = ""
        Me.lkStockAcc1.CancelFlag = False
        Me.lkStockAcc1.Caption = Nothing
        Me.lkStockAcc1.ChangeDataOnSelection = False
        Me.lkStockAcc1.ColorValidationStr = Nothing
        Me.lkStockAcc1.ColumnHeaders = Nothing
        Me.lkStockAcc1.ColumnsFormat = Nothing
        Me.lkStockAcc1.CommonValidationStr = Nothing
        Me.lkStockAcc1.CompanyID = 1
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
        Me.lkStockAcc1.MandatoryEntry = False
        Me.lkStockAcc1.Mask = ""
        Me.lkStockAcc1.Mode = RKbaseControlLib.LookupModes.IDsIDs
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
        Me.lkStockAcc1.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
        Me.lkStockAcc1.ToColor = Nothing
        Me.lkStockAcc1.ValidateCache = Nothing
        Me.lkStockAcc1.ValidationMsg = Nothing
        Me.lkStockAcc1.ValidValueCheck = True
        Me.lkStockAcc1.Value2 = Nothing
        Me.lkStockAcc1.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkStockAcc1, 0)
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
        Me.flStockAcc1.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
        Me.flStockAcc1.ToColor = Nothing
        Me.flStockAcc1.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.flStockAcc1, 0)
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
        resources.ApplyResources(Me.lkpExpDistribAccKey, "lkpExpDistribAccKey")
        Me.lkpExpDistribAccKey.BoundColumn = ""
        Me.lkpExpDistribAccKey.CancelFlag = False
        Me.lkpExpDistribAccKey.Caption = "�����. �������"
        Me.lkpExpDistribAccKey.ChangeDataOnSelection = False
        Me.lkpExpDistribAccKey.ColorValidationStr = ""
        Me.lkpExpDistribAccKey.ColumnHeaders = Nothing
        Me.lkpExpDistribAccKey.ColumnsFormat = ""
        Me.lkpExpDistribAccKey.CommonValidationStr = Nothing
        Me.lkpExpDistribAccKey.CompanyID = 1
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
        Me.lkpExpDistribAccKey.MandatoryEntry = False
        Me.lkpExpDistribAccKey.Mask = ""
        Me.lkpExpDistribAccKey.Mode = RKbaseControlLib.LookupModes.IDsIDs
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
        Me.lkpExpDistribAccKey.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placTop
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
        resources.ApplyResources(Me.lkProdAcc1, "lkProdAcc1")
        Me.lkProdAcc1.BoundColumn = ""
        Me.lkProdAcc1.CancelFlag = False
        Me.lkProdAcc1.Caption = Nothing
        Me.lkProdAcc1.ChangeDataOnSelection = False
        Me.lkProdAcc1.ColorValidationStr = Nothing
        Me.lkProdAcc1.ColumnHeaders = Nothing
        Me.lkProdAcc1.ColumnsFormat = Nothing
        Me.lkProdAcc1.CommonValidationStr = Nothing
        Me.lkProdAcc1.CompanyID = 1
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
        Me.lkProdAcc1.MandatoryEntry = False
        Me.lkProdAcc1.Mask = ""
        Me.lkProdAcc1.Mode = RKbaseControlLib.LookupModes.IDsIDs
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
        Me.lkProdAcc1.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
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
        Me.flProdAcc1.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
        Me.flProdAcc1.ToColor = Nothing
        Me.flProdAcc1.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.flProdAcc1, 0)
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
        resources.ApplyResources(Me.lkIncomeAcc1, "lkIncomeAcc1")
        Me.lkIncomeAcc1.BoundColumn = ""
        Me.lkIncomeAcc1.CancelFlag = False
        Me.lkIncomeAcc1.Caption = Nothing
        Me.lkIncomeAcc1.ChangeDataOnSelection = False
        Me.lkIncomeAcc1.ColorValidationStr = Nothing
        Me.lkIncomeAcc1.ColumnHeaders = Nothing
        Me.lkIncomeAcc1.ColumnsFormat = Nothing
        Me.lkIncomeAcc1.CommonValidationStr = Nothing
        Me.lkIncomeAcc1.CompanyID = 1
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
        Me.lkIncomeAcc1.MandatoryEntry = False
        Me.lkIncomeAcc1.Mask = ""
        Me.lkIncomeAcc1.Mode = RKbaseControlLib.LookupModes.IDsIDs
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
        Me.lkIncomeAcc1.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
        Me.lkIncomeAcc1.ToColor = Nothing
        Me.lkIncomeAcc1.ValidateCache = Nothing
        Me.lkIncomeAcc1.ValidationMsg = Nothing
        Me.lkIncomeAcc1.ValidValueCheck = True
        Me.lkIncomeAcc1.Value2 = Nothing
        Me.lkIncomeAcc1.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkIncomeAcc1, 0)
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
        Me.flExpSalaryAccKey.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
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
        Me.flExpCoopAccKey.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
        Me.flExpCoopAccKey.ToColor = Nothing
        Me.flExpCoopAccKey.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.flExpCoopAccKey, 0)
        '
        'lkExpSalaryAccKey
        '
        Me.lkExpSalaryAccKey._Name = Nothing
        resources.ApplyResources(Me.lkExpSalaryAccKey, "lkExpSalaryAccKey")
        Me.lkExpSalaryAccKey.BoundColumn = ""
        Me.lkExpSalaryAccKey.CancelFlag = False
        Me.lkExpSalaryAccKey.Caption = Nothing
        Me.lkExpSalaryAccKey.ChangeDataOnSelection = False
        Me.lkExpSalaryAccKey.ColorValidationStr = Nothing
        Me.lkExpSalaryAccKey.ColumnHeaders = Nothing
        Me.lkExpSalaryAccKey.ColumnsFormat = Nothing
        Me.lkExpSalaryAccKey.CommonValidationStr = Nothing
        Me.lkExpSalaryAccKey.CompanyID = 1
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
        Me.lkExpSalaryAccKey.MandatoryEntry = False
        Me.lkExpSalaryAccKey.Mask = ""
        Me.lkExpSalaryAccKey.Mode = RKbaseControlLib.LookupModes.IDsIDs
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
        Me.lkExpSalaryAccKey.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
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
        Me.flIncomeAcc1.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
        Me.flIncomeAcc1.ToColor = Nothing
        Me.flIncomeAcc1.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.flIncomeAcc1, 0)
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
        resources.ApplyResources(Me.lkExpCoopAccKey, "lkExpCoopAccKey")
        Me.lkExpCoopAccKey.BoundColumn = ""
        Me.lkExpCoopAccKey.CancelFlag = False
        Me.lkExpCoopAccKey.Caption = Nothing
        Me.lkExpCoopAccKey.ChangeDataOnSelection = False
        Me.lkExpCoopAccKey.ColorValidationStr = Nothing
        Me.lkExpCoopAccKey.ColumnHeaders = Nothing
        Me.lkExpCoopAccKey.ColumnsFormat = Nothing
        Me.lkExpCoopAccKey.CommonValidationStr = Nothing
        Me.lkExpCoopAccKey.CompanyID = 1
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
        Me.lkExpCoopAccKey.MandatoryEntry = False
        Me.lkExpCoopAccKey.Mask = ""
        Me.lkExpCoopAccKey.Mode = RKbaseControlLib.LookupModes.IDsIDs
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
        Me.lkExpCoopAccKey.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
        Me.lkExpCoopAccKey.ToColor = Nothing
        Me.lkExpCoopAccKey.ValidateCache = Nothing
        Me.lkExpCoopAccKey.ValidationMsg = Nothing
        Me.lkExpCoopAccKey.ValidValueCheck = True
        Me.lkExpCoopAccKey.Value2 = Nothing
        Me.lkExpCoopAccKey.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkExpCoopAccKey, 0)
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
        Me.flExpMainAcc1.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
        Me.flExpMainAcc1.ToColor = Nothing
        Me.flExpMainAcc1.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.flExpMainAcc1, 0)
        '
        'lkExpMatlAccKey1
        '
        Me.lkExpMatlAccKey1._Name = Nothing
        resources.ApplyResources(Me.lkExpMatlAccKey1, "lkExpMatlAccKey1")
        Me.lkExpMatlAccKey1.BoundColumn = ""
        Me.lkExpMatlAccKey1.CancelFlag = False
        Me.lkExpMatlAccKey1.Caption = Nothing
        Me.lkExpMatlAccKey1.ChangeDataOnSelection = False
        Me.lkExpMatlAccKey1.ColorValidationStr = Nothing
        Me.lkExpMatlAccKey1.ColumnHeaders = Nothing
        Me.lkExpMatlAccKey1.ColumnsFormat = Nothing
        Me.lkExpMatlAccKey1.CommonValidationStr = Nothing
        Me.lkExpMatlAccKey1.CompanyID = 1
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
        Me.lkExpMatlAccKey1.MandatoryEntry = False
        Me.lkExpMatlAccKey1.Mask = ""
        Me.lkExpMatlAccKey1.Mode = RKbaseControlLib.LookupModes.IDsIDs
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
        Me.lkExpMatlAccKey1.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
        Me.lkExpMatlAccKey1.ToColor = Nothing
        Me.lkExpMatlAccKey1.ValidateCache = Nothing
        Me.lkExpMatlAccKey1.ValidationMsg = Nothing
        Me.lkExpMatlAccKey1.ValidValueCheck = True
        Me.lkExpMatlAccKey1.Value2 = Nothing
        Me.lkExpMatlAccKey1.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkExpMatlAccKey1, 0)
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
        Me.flExpMatlAcc1.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
        Me.flExpMatlAcc1.ToColor = Nothing
        Me.flExpMatlAcc1.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.flExpMatlAcc1, 0)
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
        resources.ApplyResources(Me.lkExpMainAccKey1, "lkExpMainAccKey1")
        Me.lkExpMainAccKey1.BoundColumn = ""
        Me.lkExpMainAccKey1.CancelFlag = False
        Me.lkExpMainAccKey1.Caption = Nothing
        Me.lkExpMainAccKey1.ChangeDataOnSelection = False
        Me.lkExpMainAccKey1.ColorValidationStr = Nothing
        Me.lkExpMainAccKey1.ColumnHeaders = Nothing
        Me.lkExpMainAccKey1.ColumnsFormat = Nothing
        Me.lkExpMainAccKey1.CommonValidationStr = Nothing
        Me.lkExpMainAccKey1.CompanyID = 1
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
        Me.lkExpMainAccKey1.MandatoryEntry = False
        Me.lkExpMainAccKey1.Mask = ""
        Me.lkExpMainAccKey1.Mode = RKbaseControlLib.LookupModes.IDsIDs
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
        Me.lkExpMainAccKey1.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
        Me.lkExpMainAccKey1.ToColor = Nothing
        Me.lkExpMainAccKey1.ValidateCache = Nothing
        Me.lkExpMainAccKey1.ValidationMsg = Nothing
        Me.lkExpMainAccKey1.ValidValueCheck = True
        Me.lkExpMainAccKey1.Value2 = Nothing
        Me.lkExpMainAccKey1.ValueCheck = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lkExpMainAccKey1, 0)
        '
        'tpOther
        '
        resources.ApplyResources(Me.tpOther, "tpOther")
        Me.tpOther.Controls.Add(Me.TableLayoutPanel1)
        Me.tpOther.Name = "tpOther"
        Me.tpOther.UseVisualStyleBackColor = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.tpOther, 0)
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.txtTask, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.lblMask, 0, 4)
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
        'txtTask
        '
        resources.ApplyResources(Me.txtTask, "txtTask")
        Me.txtTask.Name = "txtTask"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.txtTask, 0)
        '
        'lblMask
        '
        resources.ApplyResources(Me.lblMask, "lblMask")
        Me.lblMask.Name = "lblMask"
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.lblMask, 0)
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
        Me.lkpProductCategory.AcceptZero = False
        resources.ApplyResources(Me.lkpProductCategory, "lkpProductCategory")
        Me.lkpProductCategory.BigSize = False
        Me.lkpProductCategory.BoundColumn = ""
        Me.lkpProductCategory.CancelFlag = False
        Me.lkpProductCategory.Caption = "���������� ���������"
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
        Me.lkpProductCategory.KeyboardLayout = RKbaseControlLib.RKbaseUIHelper.KeyboardLayout.none
        Me.lkpProductCategory.Label = Nothing
        Me.lkpProductCategory.MandatoryEntry = False
        Me.lkpProductCategory.MaxListSize = CType(0, Byte)
        Me.lkpProductCategory.Mode = RKbaseControlLib.LookupModes.IDsNames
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
        Me.lkpProductCategory.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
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
        Me.lkpProductGroup.AcceptZero = False
        resources.ApplyResources(Me.lkpProductGroup, "lkpProductGroup")
        Me.lkpProductGroup.BigSize = False
        Me.lkpProductGroup.BoundColumn = "ID"
        Me.lkpProductGroup.CancelFlag = False
        Me.lkpProductGroup.Caption = "���������� �����"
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
        Me.lkpProductGroup.KeyboardLayout = RKbaseControlLib.RKbaseUIHelper.KeyboardLayout.none
        Me.lkpProductGroup.Label = Nothing
        Me.lkpProductGroup.MandatoryEntry = False
        Me.lkpProductGroup.MaxListSize = CType(0, Byte)
        Me.lkpProductGroup.Mode = RKbaseControlLib.LookupModes.IDsNames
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
        Me.lkpProductGroup.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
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
        Me.lkpCompWrhID.AcceptZero = False
        resources.ApplyResources(Me.lkpCompWrhID, "lkpCompWrhID")
        Me.lkpCompWrhID.BigSize = False
        Me.lkpCompWrhID.BoundColumn = "WarehouseMasterID"
        Me.lkpCompWrhID.CancelFlag = False
        Me.lkpCompWrhID.Caption = Nothing
        Me.lkpCompWrhID.ChangeDataOnSelection = False
        Me.lkpCompWrhID.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.lkpCompWrhID.ColorValidationStr = Nothing
        Me.lkpCompWrhID.ColumnHeaders = "#,������������"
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
        Me.lkpCompWrhID.KeyboardLayout = RKbaseControlLib.RKbaseUIHelper.KeyboardLayout.none
        Me.lkpCompWrhID.Label = Nothing
        Me.lkpCompWrhID.MandatoryEntry = False
        Me.lkpCompWrhID.MaxListSize = CType(0, Byte)
        Me.lkpCompWrhID.Mode = RKbaseControlLib.LookupModes.NamesIDs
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
        Me.lkpCompWrhID.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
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
        Me.chkCompContr.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
        Me.chkCompContr.ToColor = Nothing
        Me.chkCompContr.UseVisualStyleBackColor = True
        Me.chkCompContr.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.chkCompContr, 0)
        '
        'txtProductCategory
        '
        Me.txtProductCategory._Name = Nothing
        resources.ApplyResources(Me.txtProductCategory, "txtProductCategory")
        Me.txtProductCategory.BackColor = System.Drawing.SystemColors.Control
        Me.txtProductCategory.Caption = Nothing
        Me.txtProductCategory.ColorValidationStr = Nothing
        Me.txtProductCategory.Command = Nothing
        Me.txtProductCategory.CommandParameter = Nothing
        Me.txtProductCategory.CommonValidationStr = Nothing
        Me.txtProductCategory.DataField = Nothing
        Me.txtProductCategory.DataFormat = Nothing
        Me.txtProductCategory.DBTable = Nothing
        Me.txtProductCategory.EditOnlyOnNew = False
        Me.txtProductCategory.EnabledInput = False
        Me.txtProductCategory.EnterJump = True
        Me.txtProductCategory.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Left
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
        Me.txtProductCategory.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
        Me.txtProductCategory.ToColor = Nothing
        Me.txtProductCategory.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.txtProductCategory, 0)
        '
        'txtProductGroup
        '
        Me.txtProductGroup._Name = Nothing
        resources.ApplyResources(Me.txtProductGroup, "txtProductGroup")
        Me.txtProductGroup.BackColor = System.Drawing.SystemColors.Control
        Me.txtProductGroup.Caption = Nothing
        Me.txtProductGroup.ColorValidationStr = Nothing
        Me.txtProductGroup.Command = Nothing
        Me.txtProductGroup.CommandParameter = Nothing
        Me.txtProductGroup.CommonValidationStr = Nothing
        Me.txtProductGroup.DataField = Nothing
        Me.txtProductGroup.DataFormat = Nothing
        Me.txtProductGroup.DBTable = Nothing
        Me.txtProductGroup.EditOnlyOnNew = False
        Me.txtProductGroup.EnabledInput = False
        Me.txtProductGroup.EnterJump = True
        Me.txtProductGroup.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Left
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
        Me.txtProductGroup.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
        Me.txtProductGroup.ToColor = Nothing
        Me.txtProductGroup.ValidationMsg = Nothing
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.txtProductGroup, 0)
        '
        'txtWarehouseName
        '
        Me.txtWarehouseName._Name = Nothing
        resources.ApplyResources(Me.txtWarehouseName, "txtWarehouseName")
        Me.txtWarehouseName.BackColor = System.Drawing.SystemColors.Control
        Me.txtWarehouseName.Caption = Nothing
        Me.txtWarehouseName.ColorValidationStr = Nothing
        Me.txtWarehouseName.Command = Nothing
        Me.txtWarehouseName.CommandParameter = Nothing
        Me.txtWarehouseName.CommonValidationStr = Nothing
        Me.txtWarehouseName.DataField = Nothing
        Me.txtWarehouseName.DataFormat = Nothing
        Me.txtWarehouseName.DBTable = Nothing
        Me.txtWarehouseName.EditOnlyOnNew = False
        Me.txtWarehouseName.EnabledInput = False
        Me.txtWarehouseName.EnterJump = True
        Me.txtWarehouseName.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Left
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
        Me.txtWarehouseName.TitlePlacement = RKbaseControlLib.TitlePlacementEnum.placLeft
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
        'chkAllCompanies
        '
        resources.ApplyResources(Me.chkAllCompanies, "chkAllCompanies")
        Me.chkAllCompanies.Name = "chkAllCompanies"
        Me.chkAllCompanies.UseVisualStyleBackColor = True
        Me.RKbaseControlManager1.SetVisibleOnClient(Me.chkAllCompanies, 0)
        '
        'frmFolderPropertiesNew
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chkAllCompanies)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.tpTabFolders)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFolderPropertiesNew"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.RKbaseControlManager1.SetVisibleOnClient(Me, 0)
        Me.tpTabFolders.ResumeLayout(False)
        Me.tpComponents.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.tpOther.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tpTabFolders As RKbaseControlLib.RKbaseTabControl
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents tpComponents As System.Windows.Forms.TabPage
    Friend WithEvents flIncomeAcc1 As CustCommon.FormulaLookup
    Friend WithEvents flProdAcc1 As CustCommon.FormulaLookup
    Friend WithEvents flStockAcc1 As CustCommon.FormulaLookup
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents flMatlAcc1 As CustCommon.FormulaLookup
    Friend WithEvents lkIncomeAcc1 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents lkProdAcc1 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents lkStockAcc1 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents lkMatlAcc1 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents flExpMainAcc1 As CustCommon.FormulaLookup
    Friend WithEvents flExpMatlAcc1 As CustCommon.FormulaLookup
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lkExpMainAccKey1 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents lkExpMatlAccKey1 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents flExpCoopAccKey As CustCommon.FormulaLookup
    Friend WithEvents flExpSalaryAccKey As CustCommon.FormulaLookup
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lkExpCoopAccKey As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents lkExpSalaryAccKey As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents RKbaseControlManager1 As RKbaseControlLib.RKbaseControlManager
    Friend WithEvents lkpExpDistribAccKey As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents lkpExpAdminAccKey As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents lkpExpSalesAccKey As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents drdExpDistribGroup As RKbaseControlLib.RKbaseDropDown
    Friend WithEvents drdExpSalaryGroup As RKbaseControlLib.RKbaseDropDown
    Friend WithEvents txtFolderID As RKbaseControlLib.RKbaseTextBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents tpOther As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents lkpCompWrhID As RKbaseControlLib.RKbaseLookup
    Friend WithEvents chkCompContr As RKbaseControlLib.RKbaseCheckBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtWarehouseName As RKbaseControlLib.RKbaseTextBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents lkpProductCategory As RKbaseControlLib.RKbaseLookup
    Friend WithEvents txtProductCategory As RKbaseControlLib.RKbaseTextBox
    Friend WithEvents lblProductGroup As System.Windows.Forms.Label
    Friend WithEvents lkpProductGroup As RKbaseControlLib.RKbaseLookup
    Friend WithEvents txtProductGroup As RKbaseControlLib.RKbaseTextBox
    Friend WithEvents lblMask As System.Windows.Forms.Label
    Friend WithEvents txtTask As System.Windows.Forms.TextBox
    Friend WithEvents cboCompany As RKbaseControlLib.RKbaseDropDown
    Friend WithEvents lblCompany As System.Windows.Forms.Label
    Friend WithEvents chkAllCompanies As System.Windows.Forms.CheckBox
End Class
