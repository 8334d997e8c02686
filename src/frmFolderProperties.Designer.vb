<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFolderProperties
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tpTabFolders As RKbaseControlLib.RKbaseTabControl
    Friend WithEvents tpInstruments As TabPage
    Friend WithEvents tpMaterials As TabPage
    Friend WithEvents tpMesurments As TabPage
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents txtInstrumentMask As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents txtMaterialMask As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txtMesurmentMask As TextBox
    Friend WithEvents tpComponents As TabPage
    Friend WithEvents flIncomeAcc1 As FormulaLookup
    Friend WithEvents flProdAcc1 As FormulaLookup
    Friend WithEvents flStockAcc1 As FormulaLookup
    Friend WithEvents Label29 As Label
    Friend WithEvents Label28 As Label
    Friend WithEvents Label27 As Label
    Friend WithEvents flMatlAcc1 As FormulaLookup
    Friend WithEvents lkIncomeAcc1 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents lkProdAcc1 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents lkStockAcc1 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label26 As Label
    Friend WithEvents lkMatlAcc1 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label4 As Label
    Friend WithEvents lkIncomeAcc2 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label7 As Label
    Friend WithEvents lkMatlAcc2 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents lkIncomeAcc3 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents lkProdAcc3 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label9 As Label
    Friend WithEvents lkMatlAcc3 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label8 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents lkIncomeAcc4 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents lkProdAcc4 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label11 As Label
    Friend WithEvents lkMatlAcc4 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents flExpMainAcc1 As FormulaLookup
    Friend WithEvents flExpMatlAcc1 As FormulaLookup
    Friend WithEvents Label12 As Label
    Friend WithEvents lkExpMainAccKey1 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents lkExpMatlAccKey1 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label13 As Label
    Friend WithEvents flExpCoopAccKey As FormulaLookup
    Friend WithEvents flExpSalaryAccKey As FormulaLookup
    Friend WithEvents Label15 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents lkExpCoopAccKey As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents lkExpSalaryAccKey As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label16 As Label
    Friend WithEvents lkExpMatlAcc2 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label17 As Label
    Friend WithEvents lkExpMatlAcc3 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label18 As Label
    Friend WithEvents lkExpMatlAcc4 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents chkMatlContr As RKbaseControlLib.RKbaseCheckBox
    Friend WithEvents Label20 As Label
    Friend WithEvents lkpMatlWrhID As RKbaseControlLib.RKbaseLookup
    Friend WithEvents chkInstContr As RKbaseControlLib.RKbaseCheckBox
    Friend WithEvents Label21 As Label
    Friend WithEvents lkpInstWrhID As RKbaseControlLib.RKbaseLookup
    Friend WithEvents chkMInstContr As RKbaseControlLib.RKbaseCheckBox
    Friend WithEvents Label22 As Label
    Friend WithEvents lkpMInstWrhID As RKbaseControlLib.RKbaseLookup
    Friend WithEvents lkExpMainAcc2 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label23 As Label
    Friend WithEvents lkExpMainAcc3 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label24 As Label
    Friend WithEvents lkExpMainAcc4 As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label25 As Label
    Friend WithEvents RKbaseControlManager1 As RKbaseControlLib.RKbaseControlManager
    Friend WithEvents lkpProductCategory2 As RKbaseControlLib.RKbaseLookup
    Friend WithEvents Label30 As Label
    Friend WithEvents lkpProductCategory3 As RKbaseControlLib.RKbaseLookup
    Friend WithEvents Label31 As Label
    Friend WithEvents lkpProductCategory4 As RKbaseControlLib.RKbaseLookup
    Friend WithEvents Label32 As Label
    Friend WithEvents lkpExpDistribAccKey As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label33 As Label
    Friend WithEvents lkpExpAdminAccKey As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label40 As Label
    Friend WithEvents lkpExpSalesAccKey As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label41 As Label
    Friend WithEvents drdExpDistribGroup As RKbaseControlLib.RKbaseDropDown
    Friend WithEvents drdExpSalaryGroup As RKbaseControlLib.RKbaseDropDown
    Friend WithEvents lblProductGroup2 As Label
    Friend WithEvents lkpProductGroup2 As RKbaseControlLib.RKbaseLookup
    Friend WithEvents lblProductGroup3 As Label
    Friend WithEvents lkpProductGroup3 As RKbaseControlLib.RKbaseLookup
    Friend WithEvents lblProductGroup4 As Label
    Friend WithEvents lkpProductGroup4 As RKbaseControlLib.RKbaseLookup
    Friend WithEvents txtFolderID As RKbaseControlLib.RKbaseTextBox
    Friend WithEvents Label34 As Label
    Friend WithEvents tpOther As TabPage
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Label39 As Label
    Friend WithEvents lkpProductCategory As RKbaseControlLib.RKbaseLookup
    Friend WithEvents lblProductGroup As Label
    Friend WithEvents lkpProductGroup As RKbaseControlLib.RKbaseLookup
    Friend WithEvents Label19 As Label
    Friend WithEvents lkpCompWrhID As RKbaseControlLib.RKbaseLookup
    Friend WithEvents chkCompContr As RKbaseControlLib.RKbaseCheckBox
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents txtProductCategory As RKbaseControlLib.RKbaseTextBox
    Friend WithEvents txtProductGroup As RKbaseControlLib.RKbaseTextBox
    Friend WithEvents txtWarehouseName As RKbaseControlLib.RKbaseTextBox

    Private mMode As FolderMode
    Private mFolderID As Integer
    Private mData As DataSet
End Class
