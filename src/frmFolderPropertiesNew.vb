' Edits the properties of one component folder: the folder's own row, plus a per-company row of
' account keys and formula IDs that the company drop-down switches between. Load runs
' LoadFolderData, then InitControls, then BindControls. Setting the company selection in
' InitControls raises cboCompany_SelectedIndexChanged, which fills mAccKeys before BindControls
' binds controls to its columns. Both tables sit in mData so that closing can detect edits.
' SaveChanges writes both tables in one transaction and can copy the current key row to every
' other company.
Option Compare Text

Imports RKbaseCommon
Imports RKbaseControlLib
Imports RKbaseCommon.MSSqlHelper
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.ErrHandler

Public Class frmFolderPropertiesNew
    ''' <summary>
    ''' Every Select Case in the form lists all four members together, so each mode loads, binds and
    ''' saves the same way.
    ''' </summary>
    Enum FolderMode
        Materials
        Instruments
        Mesurments
        Components
    End Enum

    ''' <summary>
    ''' Set by the caller before the form loads; Load and every Select Case read it.
    ''' </summary>
    Private mMode As FolderMode
    ''' <summary>
    ''' Must name an existing ComponentFolder row, because BindControls reads Rows(0) of the loaded
    ''' folder table without checking.
    ''' </summary>
    Private mFolderID As Integer
    Private mComponent As New DataTable
    ''' <summary>
    ''' Holds the account-key row of the company in mCurrentCompany; it is reloaded in place on each
    ''' company switch so existing bindings keep pointing at it.
    ''' </summary>
    Private mAccKeys As New DataTable
    ''' <summary>
    ''' Holds mComponent and mAccKeys so FormClosing can test both tables for modified rows at once.
    ''' </summary>
    Private mData As DataSet

    ''' <summary>
    ''' Drop-down index restored from the registry; stays -1 when no stored value parses.
    ''' </summary>
    Private mSelectedCompanyInd As Integer = -1
    ''' <summary>
    ''' Zero means no fixed company, so the last used drop-down index is restored; any other value
    ''' is selected directly in the drop-down.
    ''' </summary>
    Private mCurrentCompany As Integer

    ''' <summary>
    ''' True while the key row in the table just loaded is a placeholder created because the
    ''' database had none for that company.
    ''' </summary>
    Private mAddRowFlag As Boolean

    Public Property CurrentCompany As Integer
        Get
            Return mCurrentCompany
        End Get
        Set(value As Integer)
            mCurrentCompany = value
        End Set
    End Property

    ReadOnly Property TabFolders As RKbaseTabControl
        Get
            Return tpTabFolders
        End Get
    End Property
    Property FolderID As Integer
        Get
            Return mFolderID
        End Get
        Set(ByVal Value As Integer)
            mFolderID = Value
        End Set
    End Property

    Property Mode As FolderMode
        Get
            Return mMode
        End Get
        Set(ByVal Value As FolderMode)
            mMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Edits still held in bound controls are pushed into the tables first, because HasChanges only
    ''' sees committed row values.
    ''' </summary>
    Private Sub frmFolderProperties_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            EndCurrentEdit()
            ' Only Modified rows count here; an untouched placeholder key row was accepted as
            ' Unchanged, so it alone never triggers the prompt.
            If mData.HasChanges(DataRowState.Modified) Then
                Select Case MsgBox(My.Resources.CustCommon.strSaveChanges,
                                   MsgBoxStyle.AbortRetryIgnore +
                                   MsgBoxStyle.Question + MsgBoxStyle.OkCancel,
                                   "DraroVo")
                    ' No closes without saving, Yes closes only if the save succeeds, and Cancel
                    ' keeps the form open; any other result lets the close go ahead without
                    ' saving.
                    Case MsgBoxResult.No
                        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                    Case MsgBoxResult.Yes
                        If Not SaveChanges() Then
                            e.Cancel = True
                        End If
                    Case MsgBoxResult.Cancel
                        e.Cancel = True
                End Select
            End If
            ' Runs even when the close was cancelled, so the next load restores the last selected
            ' company index.
            SaveValueInRegistry("frmFolderProperties", "cboCompanySelectedIndex", cboCompany.SelectedIndex)
        Catch ex As Exception
            ShowErr(ex, "")
        End Try
    End Sub
    Private Sub frmFolderProperties_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Jaldalor and AME start with company 0, meaning the drop-down position is restored from
        ' the registry, while other clients start on company 1.
        If InList(CurrentClient.Client, RKBaseClients.Jaldalor, RKBaseClients.AME) Then
            mCurrentCompany = 0
        Else
            mCurrentCompany = 1
        End If
        LoadFolderData()
        InitControls()
        BindControls()
        ' Clears the row states left by loading and binding so that only the user's later edits
        ' count as changes.
        mData.AcceptChanges()

        ' A configuration folder keeps its account keys, formulas, product category and group, and
        ' expense groups read-only.
        If IsConfigFolder() Then
            Me.lkExpMainAccKey1.Enabled = False
            Me.lkExpCoopAccKey.Enabled = False
            Me.lkExpMatlAccKey1.Enabled = False
            Me.lkExpSalaryAccKey.Enabled = False
            Me.lkIncomeAcc1.Enabled = False
            Me.lkMatlAcc1.Enabled = False
            Me.lkProdAcc1.Enabled = False
            Me.lkStockAcc1.Enabled = False
            Me.lkpProductCategory.Enabled = False
            Me.lkpProductGroup.Enabled = False
            Me.lkpExpDistribAccKey.Enabled = False
            Me.lkpExpAdminAccKey.Enabled = False
            Me.lkpExpSalesAccKey.Enabled = False
            Me.flExpCoopAccKey.Enabled = False
            Me.flExpMainAcc1.Enabled = False
            Me.flExpMatlAcc1.Enabled = False
            Me.flExpSalaryAccKey.Enabled = False
            Me.flIncomeAcc1.Enabled = False
            Me.flMatlAcc1.Enabled = False
            Me.flProdAcc1.Enabled = False
            Me.flStockAcc1.Enabled = False
            Me.drdExpDistribGroup.Enabled = False
            Me.drdExpSalaryGroup.Enabled = False
        End If
    End Sub

    Private Function IsConfigFolder()
        ' Only component folders are queried; the other modes are never treated as configuration
        ' folders.
        If Mode = FolderMode.Components Then
            Dim sql As String =
                "select IsConfig from ComponentFolder where ID=@PARAM0"
            Return GetBool(GlobalMSSqlHelper.ExecuteScalar(sql, FolderID))
        End If
        Return False
    End Function

    Private Sub InitControls()
        Select Case Mode
            Case FolderMode.Materials, FolderMode.Instruments, FolderMode.Mesurments, FolderMode.Components
                Me.tpTabFolders.SelectedTab = Me.tpComponents
        End Select
        ' Product group controls are hidden when the setting is off, and BindControls skips their
        ' binding for the same setting.
        If (Not SettingBool("SupportProductGroup")) Then
            Me.lblProductGroup.Visible = False
            Me.lkpProductGroup.Visible = False
            Me.txtProductGroup.Visible = False
        End If
        If CurrentClient.Client = RKBaseClients.TELVITOR Then
            chkCompContr.Text = "������� �� Stock List/����"
        End If

        TelrariaCommon.InitCompanyDropDown(cboCompany)
        ' The stored index is used only if it is below the item count; otherwise, or if it does
        ' not parse, the first company is selected.
        If CurrentCompany = 0 Then
            If Integer.TryParse(GetValueFromRegistry("frmFolderProperties", "cboCompanySelectedIndex"),
                mSelectedCompanyInd) Then
                If mSelectedCompanyInd < Me.cboCompany.Items.Count Then
                    Me.cboCompany.SelectedIndex = mSelectedCompanyInd
                Else
                    Me.cboCompany.SelectedIndex = 0
                End If
            Else
                Me.cboCompany.SelectedIndex = 0
            End If
        Else
            TelrariaCommon.SelectCompanyDropDownValue(cboCompany, CurrentCompany)
        End If
    End Sub

    Private Sub LoadFolderData()
        Select Case Mode
            Case FolderMode.Materials, FolderMode.Instruments, FolderMode.Mesurments, FolderMode.Components
                ' Loads the single folder row by ID; all four modes read the same ComponentFolder
                ' table.
                mComponent = GlobalMSSqlHelper.LoadDataTable(
                    "SELECT ID,ParentID,Type,Name,IsConfig,IsGrouping,CompApplicability
                ,Hidden,SentToScrapWrhID,Controllable,Virtualize,ProductCategoryID,ProductGroupID,Mask FROM exact.ComponentFolder
                WHERE ID=@PARAM0", True, mFolderID)
        End Select
        mData = New DataSet
        ' mData is rebuilt here, so this must run before the company handler adds the key table to
        ' it.
        mData.Tables.Add(mComponent)
    End Sub

    Private Sub LoadAccKeysData(ByVal AccKeys As DataTable, ByVal CompanyID As Integer)
        ' Reset on every load, so callers that need the flag must read it right after this call.
        mAddRowFlag = False
        Select Case Mode
            Case FolderMode.Materials, FolderMode.Instruments, FolderMode.Mesurments, FolderMode.Components
                ' The table is cleared and refilled in place rather than replaced, so bindings on
                ' mAccKeys survive a company switch.
                AccKeys.Clear()
                GlobalMSSqlHelper.FillDataTable(AccKeys,
                "SELECT * FROM ComponentFolderAccKeys
                WHERE ComponentFolderID=@PARAM0 AND CompanyID=@PARAM1", True, mFolderID, CompanyID)
                AccKeys.TableName = "ComponentFolderAccKeys"
                ' With no stored row for this folder and company, a blank row carrying both keys
                ' is created so controls have something to bind to.
                If AccKeys.Rows.Count = 0 Then
                    Dim newRow As DataRow = AccKeys.NewRow
                    mAddRowFlag = True
                    newRow.Item("ComponentFolderID") = mFolderID
                    newRow.Item("CompanyID") = CompanyID
                    AccKeys.Rows.Add(newRow)
                    ' Accepting the new row marks it Unchanged: it causes no save prompt while
                    ' untouched, and SaveChanges can later call SetAdded, which requires that
                    ' state.
                    AccKeys.AcceptChanges()
                End If
        End Select
        ' Only the first table with this name is added; the temporary table SaveChanges passes in
        ' gets the same name, so it stays out of mData.
        If Not mData.Tables.Contains("ComponentFolderAccKeys") Then
            mData.Tables.Add(AccKeys)
        End If

    End Sub

    Private Sub BindControls()
        Select Case Mode
            Case FolderMode.Materials, FolderMode.Instruments, FolderMode.Mesurments, FolderMode.Components
                ' Needs mAccKeys to already have its columns, which is why InitControls has to run
                ' first.
                Me.lkIncomeAcc1.DataBindings.Add("BindingText", mAccKeys, "IncomeAccKey")
                Me.lkMatlAcc1.DataBindings.Add("BindingText", mAccKeys, "MaterialsAccKey")
                Me.lkProdAcc1.DataBindings.Add("BindingText", mAccKeys, "ProductionAccKey")
                Me.lkStockAcc1.DataBindings.Add("BindingText", mAccKeys, "StockAccKey")
                Me.lkExpMatlAccKey1.DataBindings.Add("BindingText", mAccKeys, "ExpMatlAccKey")
                Me.lkExpMainAccKey1.DataBindings.Add("BindingText", mAccKeys, "ExpMainAccKey")
                Me.lkExpSalaryAccKey.DataBindings.Add("BindingText", mAccKeys, "ExpSalaryAccKey")
                Me.lkExpCoopAccKey.DataBindings.Add("BindingText", mAccKeys, "ExpCoopAccKey")

                Me.flIncomeAcc1.DataBindings.Add("SelectedValue", mAccKeys, "IncomeAccKey_FormulaID")
                Me.flMatlAcc1.DataBindings.Add("SelectedValue", mAccKeys, "MaterialsAccKey_FormulaID")
                Me.flProdAcc1.DataBindings.Add("SelectedValue", mAccKeys, "ProductionAccKey_FormulaID")
                Me.flStockAcc1.DataBindings.Add("SelectedValue", mAccKeys, "StockAccKey_FormulaID")
                Me.flExpMatlAcc1.DataBindings.Add("SelectedValue", mAccKeys, "ExpMatlAccKey_FormulaID")
                Me.flExpMainAcc1.DataBindings.Add("SelectedValue", mAccKeys, "ExpMainAccKey_FormulaID")
                Me.flExpSalaryAccKey.DataBindings.Add("SelectedValue", mAccKeys, "ExpSalaryAccKey_FormulaID")
                Me.flExpCoopAccKey.DataBindings.Add("SelectedValue", mAccKeys, "ExpCoopAccKey_FormulaID")

                Me.lkpCompWrhID.SetBinding(Me.mComponent, "SentToScrapWrhID", "")
                ' The name boxes are filled once from the stored IDs; afterwards the Validated
                ' handlers refresh them when an ID is typed.
                Me.txtWarehouseName.Text = CommonDAL.GetWarehouseName(GetInt(mComponent.Rows(0)("SentToScrapWrhID")))
                Me.chkCompContr.DataBindings.Add("Checked", mComponent, "Controllable", True)

                Me.lkpProductCategory.SetBinding(mComponent, "ProductCategoryID", "")
                Me.txtProductCategory.Text = CommonDAL.GetProductCategoryName(
                    GetInt(mComponent.Rows(0)("ProductCategoryID")))

                Me.txtFolderID.Text = FolderID
                If SettingBool("SupportProductGroup") Then
                    Me.lkpProductGroup.SetBinding(mComponent, "ProductGroupID", "")
                    Me.txtProductGroup.Text = CommonDAL.GetProductGroupName(
                        GetInt(mComponent.Rows(0)("ProductGroupID")))
                End If
                Me.lkpExpDistribAccKey.DataBindings.Add("BindingText", mAccKeys, "ExpDistribAccKey")
                Me.lkpExpAdminAccKey.DataBindings.Add("BindingText", mAccKeys, "ExpAdminAccKey")
                Me.lkpExpSalesAccKey.DataBindings.Add("BindingText", mAccKeys, "ExpSalesAccKey")

                Dim dt As DataTable = GlobalMSSqlHelper.LoadDataTable(
                    "select ID,Name from AccGroup",
                    False)
                ' Adds a row with a null ID and name so both group drop-downs can show and store
                ' an empty choice; sorting by ID puts that null row first.
                dt.Rows.Add(DBNull.Value, DBNull.Value)
                dt.DefaultView.Sort = "ID"
                Me.drdExpDistribGroup.DataSource = dt
                Me.drdExpDistribGroup.ValueMember = "ID"
                Me.drdExpDistribGroup.DisplayMember = "Name"

                Me.drdExpDistribGroup.DataBindings.Add(
                    "SelectedValue", mAccKeys, "ExpDistribAccGroupID")
                ' A copy is used so the two drop-downs do not share one list position, which would
                ' make selecting in one move the other.
                Me.drdExpSalaryGroup.DataSource = dt.Copy
                Me.drdExpSalaryGroup.ValueMember = "ID"
                Me.drdExpSalaryGroup.DisplayMember = "Name"
                Me.drdExpSalaryGroup.DataBindings.Add(
                    "SelectedValue", mAccKeys, "ExpSalaryAccGroupID")

                Me.txtTask.DataBindings.Add("Text", mComponent, "Mask")
                ' Limits typing to the Mask column's length so the saved text fits the column.
                Me.txtTask.MaxLength = mComponent.Columns("Mask").MaxLength

        End Select
        ' Appends the folder ID to the form's caption, for example "Folder properties (42)".
        Text = String.Format("{0} ({1})", Text, FolderID)

    End Sub

    Private Function SaveChanges() As Boolean
        Try
            ' Raises the Validated handlers and then commits pending control edits, so the rows
            ' hold the values on screen before anything is written.
            ValidateChildren()
            EndCurrentEdit()
            ' A placeholder row is accepted and then marked Added so the update inserts it instead
            ' of updating a row that does not exist.
            If mAddRowFlag Then
                mAccKeys.Rows(0).AcceptChanges()
                mAccKeys.Rows(0).SetAdded()
            End If
            mAddRowFlag = False
            GlobalMSSqlHelper.BeginTransaction()
            Select Case Mode
                Case FolderMode.Materials, FolderMode.Instruments, FolderMode.Mesurments, FolderMode.Components
                    GlobalMSSqlHelper.Update(mComponent)
                    GlobalMSSqlHelper.Update(mAccKeys)
                    ' Copies every key column except ID and CompanyID to each other company with a
                    ' positive value; with companies 0, 1 and 2 and current company 1, only
                    ' company 2 is written.
                    If chkAllCompanies.Checked Then
                        Dim dt As New DataTable
                        For Each i As ListItem In cboCompany.Items
                            If i.ItemVal <> mCurrentCompany _
                                    AndAlso i.ItemVal > 0 Then
                                ' Reloads the temporary table for that company and creates a
                                ' placeholder there too if needed; the flag it sets is consumed
                                ' straight away.
                                LoadAccKeysData(dt, i.ItemVal)
                                If mAddRowFlag Then
                                    dt.Rows(0).AcceptChanges()
                                    dt.Rows(0).SetAdded()
                                End If
                                mAddRowFlag = False
                                For Each Col As DataColumn In mAccKeys.Columns

                                    If Not InList(Col.ColumnName, "ID", "CompanyID") Then
                                        dt.Rows(0)(Col.ColumnName) = mAccKeys.Rows(0)(Col.ColumnName)
                                    End If
                                Next
                                GlobalMSSqlHelper.Update(dt)
                            End If
                        Next
                    End If
            End Select
            GlobalMSSqlHelper.CommitTransaction()
            SaveChanges = True
        Catch ex As Exception
            ' Any failure undoes every update made in this transaction and returns False, so
            ' FormClosing keeps the form open.
            GlobalMSSqlHelper.RollbackTransaction()
            ShowErr(ex, "")
            SaveChanges = False
        End Try
    End Function

    Private Sub EndCurrentEdit()
        ' Both tables are committed because controls are bound to each, and GetChanges or
        ' HasChanges would miss an edit still in progress.
        Me.BindingContext(mComponent).EndCurrentEdit()
        Me.BindingContext(mAccKeys).EndCurrentEdit()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) _
        Handles btnOK.Click
        ' The dialog closes with OK only after a successful save; on failure it stays open with
        ' the error shown.
        If SaveChanges() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) _
        Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub lkpProductCategory_Validated(sender As Object, e As EventArgs) _
        Handles lkpProductCategory.Validated
        Try
            ' GetInt turns the typed text into an ID so the displayed category name follows what
            ' the user entered.
            Me.txtProductCategory.Text = CommonDAL.GetProductCategoryName(
                GetInt(Me.lkpProductCategory.Text))
        Catch ex As Exception
            ShowErr(ex, "")
        End Try
    End Sub

    Private Sub lkpProductGroup_Validated(sender As Object, e As EventArgs) _
        Handles lkpProductGroup.Validated
        Try
            Me.txtProductGroup.Text = CommonDAL.GetProductGroupName(
                GetInt(Me.lkpProductGroup.Text))
        Catch ex As Exception
            ShowErr(ex, "")
        End Try
    End Sub

    Private Sub lkpCompWrhID_Validated(sender As Object, e As EventArgs) _
        Handles lkpCompWrhID.Validated
        Try
            Me.txtWarehouseName.Text = CommonDAL.GetWarehouseName(
                GetInt(Me.lkpCompWrhID.Text))
        Catch ex As Exception
            ShowErr(ex, "")
        End Try
    End Sub

    Private Sub cboCompany_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboCompany.SelectedIndexChanged
        EndCurrentEdit()
        ' Checks only the key table of the company being left, offering to save it before its row
        ' is replaced.
        Dim ChangedData As System.Data.DataTable = mAccKeys.GetChanges
        If ChangedData IsNot Nothing _
                AndAlso MsgBox(My.Resources.CustCommon.strSaveChanges,
                                                    MsgBoxStyle.AbortRetryIgnore +
                                                    MsgBoxStyle.Question + MsgBoxStyle.OkCancel,
                                                    "DraroVo") = MsgBoxResult.Yes Then
            ' The result is ignored, so the switch goes ahead even if the save fails.
            Call SaveChanges()
        End If
        mCurrentCompany = CType(CType(cboCompany.SelectedItem, ListItem).ItemVal, Integer)
        ' The key table is reloaded for the newly selected company, and the account lookups are
        ' then given that company.
        LoadAccKeysData(mAccKeys, mCurrentCompany)
        SetCompanyToAccLookups()
    End Sub

    Private Sub SetCompanyToAccLookups()
        ' Each account lookup gets the current company as its only custom parameter; this is
        ' repeated after every company switch.
        lkIncomeAcc1.CustomParams = New ArrayList From {mCurrentCompany}
        lkMatlAcc1.CustomParams = New ArrayList From {mCurrentCompany}
        lkProdAcc1.CustomParams = New ArrayList From {mCurrentCompany}
        lkStockAcc1.CustomParams = New ArrayList From {mCurrentCompany}
        lkExpMatlAccKey1.CustomParams = New ArrayList From {mCurrentCompany}
        lkExpMainAccKey1.CustomParams = New ArrayList From {mCurrentCompany}
        lkExpSalaryAccKey.CustomParams = New ArrayList From {mCurrentCompany}
        lkExpCoopAccKey.CustomParams = New ArrayList From {mCurrentCompany}
        lkpExpDistribAccKey.CustomParams = New ArrayList From {mCurrentCompany}
        lkpExpAdminAccKey.CustomParams = New ArrayList From {mCurrentCompany}
        lkpExpSalesAccKey.CustomParams = New ArrayList From {mCurrentCompany}
    End Sub
End Class
