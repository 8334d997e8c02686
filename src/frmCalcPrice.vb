' Groups a master document's detail rows into price groups, lets the user review each group's
' price, discounts and weighed quantity, and spreads each group's price back onto its detail rows
' as unit prices. Init builds the shared group table, reusing it from DS or loading it by source
' ID and type, then FindPriceGroups assigns each qualifying detail row to a group, adds up
' catalogue weight, prunes and merges groups, and fills in prices. The OK button checks weights
' and prices, computes unit prices with and without VAT, and saves the group rows unless the
' caller saves them itself. CalculateAndSave runs the same steps without the dialog and without
' the checks. DS and every table and field name property must be set before Init runs. Because of
' Option Compare Text, each = and <> between strings here ignores case, including Currency = "BGN"
' and the column-name checks.
Option Compare Text

Imports RKbaseCommon
Imports RKbaseControlLib


''' <summary>
''' dtPriceGroups is the state every step reads and writes. The detail table in DS gains three
''' hidden helper columns that link each detail row to its group and let the components grid show
''' that group's ID, description and price.
''' </summary>
Public Class frmCalcPrice

    Public Property DS As RKbaseCommon.RKbaseDataSet
    ''' <summary>
    ''' When True, both grids leave out their price columns, the price panel is collapsed on load,
    ''' and ValidatePrices passes without checking anything.
    ''' </summary>
    Public Property HidePrice As Boolean
    ''' <summary>
    ''' Also used as the SourceType value when group rows are loaded, created and priced.
    ''' </summary>
    Public Property MasterTableName As String
    Public Property MasterTablePK As String
    Public Property DetailTableName As String
    ''' <summary>
    ''' The name properties below are column names in the detail table. An empty UnitPriceField,
    ''' UnitPriceWithVATField, DiscountPctField or PricePerKgField means CalculateUnitPrices does
    ''' not write that value.
    ''' </summary>
    Public Property ComponentIDField As String
    Public Property ComponentDescriptionField As String
    Public Property QtyField As String
    Public Property UnitPriceField As String
    Public Property UnitPriceWithVATField As String
    Public Property DiscountPctField As String
    ''' <summary>
    ''' Adds the percentage-over-catalogue-weight column to the groups grid and makes
    ''' FindPriceGroups fill that percentage in.
    ''' </summary>
    Public Property ShowAdjustWeight As Boolean
    ''' <summary>
    ''' Always True, so the discount percent and discount amount columns are always editable when
    ''' prices are shown.
    ''' </summary>
    Public ReadOnly Property AllowDiscount As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Receives priceForDeduction from CalculateUnitPrices: the group price less the discount
    ''' amount, scaled by the ratio of weighed weight to catalogue weight.
    ''' </summary>
    Public Property PricePerKgField As String

    ''' <summary>
    ''' Detail column holding GroupedComponentQty IDs. LoadExistingPriceGroupsPrices reads the
    ''' stored price and discounts of those rows, and an empty name skips that step.
    ''' </summary>
    Public Property PriceGroupComponentIDField As String
    ''' <summary>
    ''' Like PriceGroupComponentIDField, but LoadExistingPriceGroupsWeights restores only
    ''' WeightedQty and matches stored rows by ID rather than by group component.
    ''' </summary>
    Public Property WeightGroupComponentIDField As String
    Public Property CalculatePrices As Boolean

    ''' <summary>
    ''' InitPriceGroupsTable sets this to True whenever DS already holds a GroupedComponentQty
    ''' table. Save() then leaves writing to the caller.
    ''' </summary>
    Public Property ExternalSave As Boolean
    ''' <summary>
    ''' Passed to every price lookup. In the list-price path, the value "BGN" together with price
    ''' group 2 triggers an extra deduction.
    ''' </summary>
    Public Property Currency As String = "BGN"
    ''' <summary>
    ''' A percentage such as 20. VATMultiplier turns it into 1.2, and any value below 0.0001 gives a
    ''' multiplier of 1.
    ''' </summary>
    Public Property VATPct As Decimal
    ''' <summary>
    ''' Number of decimals used by Math.Round for the per-unit prices written to the detail rows.
    ''' </summary>
    Public Property UnitPricePrecision As Integer = 2
    ''' <summary>
    ''' When True, AddToGroup copies each group's accumulated CalculatedWeight into WeightedQty, so
    ''' the weighed weight starts equal to the catalogue weight.
    ''' </summary>
    Public Property UseCalculatedWeight As Boolean
    ''' <summary>
    ''' Controls whether the weighed-weight and percentage columns can be edited.
    ''' </summary>
    Public Property CanSetWeight As Boolean = True
    ''' <summary>
    ''' Price date passed to the price-profile and price-group lookups.
    ''' </summary>
    Public Property [Date] As Date
    ''' <summary>
    ''' Optional detail column with the category code. When it is empty, FindPriceGroups queries the
    ''' code for each row.
    ''' </summary>
    Public Property ProductCategoryCodeField As String
    ''' <summary>
    ''' Optional detail column. Rows where it is true are left out of every group.
    ''' </summary>
    Public Property RejectedField As String
    Public Property PartnersID As Integer
    Public Property WarehouseMasterID As Integer
    ''' <summary>
    ''' Passed only to the price-profile lookup.
    ''' </summary>
    Public Property CompanyID As Integer?
    ''' <summary>
    ''' Chooses between PriceHelper.FindSalePrice and the price-list/customer-discount path in
    ''' UpdatePriceGroupsPrices.
    ''' </summary>
    Public Property UsePriceProfile As Boolean
    Public Property PriceProfileID As Integer?
    Public Property CanSetPrice As Boolean = True
    ''' <summary>
    ''' Read only by CalculateAndSave, where it forces prices to be looked up again even if a stored
    ''' price exists.
    ''' </summary>
    Public Property ForceUpdatePrices As Boolean = False
    ''' <summary>
    ''' Enabled and ReadOnly of the lookup are always switched together, so a disabled lookup is
    ''' also read-only.
    ''' </summary>
    Public Property CanSelectPriceList As Boolean
        Get
            Return lkpPriceList.Enabled
        End Get
        Set(value As Boolean)
            lkpPriceList.Enabled = value
            lkpPriceList.ReadOnly = Not value
        End Set
    End Property

    Private mPriceListID As Integer
    ''' <summary>
    ''' Filled from the PriceGroupID column of the chosen price list's header, and set to 0 when no
    ''' header is found.
    ''' </summary>
    Private mPriceGroupID As Integer
    ''' <summary>
    ''' The one table instance bound to dgGroups and used by every calculation and save in this
    ''' form.
    ''' </summary>
    Private dtPriceGroups As DataTable

    Public Property PriceGroups As DataTable
        Get
            Return dtPriceGroups
        End Get
        Set(value As DataTable)
            dtPriceGroups = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning a positive ID loads that price list's header, shows its name and replaces
    ''' mPriceGroupID with the header's group. Assigning zero or a negative value clears the name
    ''' and the lookup text but keeps mPriceGroupID.
    ''' </summary>
    Public Property PriceListID As Integer
        Get
            Return mPriceListID
        End Get
        Set(value As Integer)
            mPriceListID = value
            If value > 0 Then
                ' The lookup runs through DS.LocalSqlHelper and takes the ID as @PARAM0.
                With DS.LocalSqlHelper.LoadDataTable("SELECT * FROM PriceListHeader WHERE ID=@PARAM0", False, mPriceListID)
                    If .Rows.Count > 0 Then
                        txtPriceListName.Text = CommonRes.GetStr(.Rows(0)("Name"))
                        mPriceGroupID = CommonRes.GetInt(.Rows(0)("PriceGroupID"))
                    Else
                        txtPriceListName.Clear()
                        mPriceGroupID = 0
                    End If
                End With
                ' The text is written only when it differs, because lkpPriceList_Load and
                ' lkpPriceList_Validated both feed this text back into the setter.
                If Not lkpPriceList.Text = value.ToString Then lkpPriceList.Text = value.ToString
            Else
                txtPriceListName.Clear()
                lkpPriceList.Text = String.Empty
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the group, then picks list 10 for groups up to 2 and list 1 otherwise.
    ''' That PriceListID assignment reloads the header and overwrites mPriceGroupID with the
    ''' header's own group, or with 0 if the list has no header row.
    ''' </summary>
    Public Property PriceGroupID As Integer
        Get
            Return mPriceGroupID
        End Get
        Set(value As Integer)
            mPriceGroupID = value
            If mPriceGroupID <= 2 Then
                PriceListID = 10
            Else
                PriceListID = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from DS through SafeGet with the master table and primary key names. It becomes
    ''' SourceID on new group rows and filters the group and stored-price queries.
    ''' </summary>
    Public ReadOnly Property SourceID As Object
        Get
            Return DS.SafeGet(MasterTableName, MasterTablePK, 0)
        End Get
    End Property


    ''' <summary>
    ''' Init runs before the groups grid is bound, because Init decides which table dtPriceGroups
    ''' refers to. Errors are shown instead of thrown, so the form still opens.
    ''' </summary>
    Private Sub frmCalcPrice_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Init()
            dgGroups.DataSource = dtPriceGroups
            If HidePrice Then
                Me.Text = "Групи и Тегла"
                lkpPriceList.Enabled = False
                splitMain.Panel1Collapsed = True
            End If
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' The order matters. The group table must exist before ResetCalculatedWeight and
    ''' FindPriceGroups, and the helper columns must be added to the detail table before it is bound
    ''' to dgComponents.
    ''' </summary>
    Public Sub Init()
        InitPriceGroupsTable()
        InitComponentsGrid()
        InitPriceGroupsGrid()

        lkpPriceList.RowMember = "vAluminiumPriceLists"
        lkpPriceList.DisplayedFields = "ID,Name,Currency"
        lkpPriceList.ColumnHeaders = "№,Наименование,Валута"
        lkpPriceList.BoundColumn = "ID"
        lkpPriceList.Caption = "Ценова листа"
        ' Each helper column is added only if it is missing, so Init can run again on the same DS
        ' (Load and then CalculateAndSave) without a duplicate-column error. MappingType.Hidden
        ' keeps the columns out of the DataSet's XML output.
        If Not DS.Tables(DetailTableName).Columns.Contains("_PriceGroupComponentID") Then
            With DS.Tables(DetailTableName).Columns.Add("_PriceGroupComponentID", GetType(String))
                .ColumnMapping = MappingType.Hidden
            End With
        End If
        If Not DS.Tables(DetailTableName).Columns.Contains("_PriceGroupComponentDescription") Then
            With DS.Tables(DetailTableName).Columns.Add("_PriceGroupComponentDescription", GetType(String))
                .ColumnMapping = MappingType.Hidden
            End With
        End If
        If Not DS.Tables(DetailTableName).Columns.Contains("_PriceGroupComponentPrice") Then
            With DS.Tables(DetailTableName).Columns.Add("_PriceGroupComponentPrice", GetType(Decimal))
                .ColumnMapping = MappingType.Hidden
            End With
        End If

        ' The components grid columns were created earlier with DataPropertyName only. They bind
        ' to the helper columns once this DataSource is set.
        dgComponents.DataSource = DS.Tables(DetailTableName)
        ' AddToGroup adds to CalculatedWeight. Without this reset, a reused table, or a second
        ' Init, would count each component's weight again.
        ResetCalculatedWeight()
        FindPriceGroups()
    End Sub

    ''' <summary>
    ''' Runs without showing the dialog. It skips ValidateWeights and ValidatePrices and saves the
    ''' group rows before CalculateUnitPrices, which writes only to detail rows.
    ''' </summary>
    Public Sub CalculateAndSave()
        Init()
        If ForceUpdatePrices Then UpdatePriceGroupsPrices(True)
        Save()
        CalculateUnitPrices()
    End Sub


    ''' <summary>
    ''' Sets every row to 0, including rows marked deleted. Only a deleted row would refuse this
    ''' assignment, and a freshly loaded or reused table is expected to have none.
    ''' </summary>
    Private Sub ResetCalculatedWeight()
        For Each dr As DataRow In dtPriceGroups.Rows
            dr("CalculatedWeight") = 0
        Next
    End Sub

    ''' <summary>
    ''' Reusing the DS table lets the caller save groups together with the document. The database
    ''' path loads only rows whose SourceID and SourceType match this document.
    ''' </summary>
    Private Sub InitPriceGroupsTable()
        If DS.Tables.Contains("GroupedComponentQty") Then
            dtPriceGroups = DS.Tables("GroupedComponentQty")
            ExternalSave = True
        Else
            ' The True argument is passed to LoadDataTable on this path only; the helper columns
            ' below exist only in memory and are hidden.
            dtPriceGroups = DS.LocalSqlHelper.LoadDataTable(
                "SELECT gcq.*, c.Description, 
exact.fGetProductCategoryCode(gcq.GroupComponentID) ProductCategoryCode FROM GroupedComponentQty gcq 
LEFT JOIN Component c on c.ID=gcq.GroupComponentID
WHERE gcq.SourceID=@PARAM0 AND gcq.SourceType=@PARAM1", True, SourceID, MasterTableName)
            dtPriceGroups.TableName = "GroupedComponentQty"
            Dim dcCalcW As DataColumn = dtPriceGroups.Columns.Add("CalculatedWeight", GetType(Decimal))
            dcCalcW.ColumnMapping = MappingType.Hidden

            dcCalcW = dtPriceGroups.Columns.Add("Qty", GetType(Decimal))
            dcCalcW.ColumnMapping = MappingType.Hidden

            dcCalcW = dtPriceGroups.Columns.Add("WeightedQtyPct", GetType(Decimal))
            dcCalcW.ColumnMapping = MappingType.Hidden
            dtPriceGroups.Columns("Description").ColumnMapping = MappingType.Hidden
            dtPriceGroups.Columns("ProductCategoryCode").ColumnMapping = MappingType.Hidden
            ' Cleared because UpdatePriceGroupsDescription writes ProductCategoryCode back into
            ' each row.
            dtPriceGroups.Columns("ProductCategoryCode").ReadOnly = False
        End If
        ' The handler is attached each time this runs, so keeping WeightedQty and WeightedQtyPct
        ' in step works for both the reused and the loaded table.
        AddHandler dtPriceGroups.ColumnChanged, AddressOf dtPriceGroups_ColumnChanged
    End Sub

    ''' <summary>
    ''' True while the handler itself writes WeightedQtyPct, so that write does not start another
    ''' recalculation.
    ''' </summary>
    Dim weightedQtyPctCalculation As Boolean
    ''' <summary>
    ''' Keeps WeightedQty and WeightedQtyPct consistent with CalculatedWeight in both directions.
    ''' The 0.1 tolerance stops the two columns from rewriting each other for rounding differences.
    ''' </summary>
    Private Sub dtPriceGroups_ColumnChanged(sender As Object, e As DataColumnChangeEventArgs)
        If weightedQtyPctCalculation Then Return
        If e.Column.ColumnName = "WeightedQtyPct" AndAlso Not e.Row Is Nothing AndAlso Not e.Row.RowState = DataRowState.Deleted Then
            ' Example: CalculatedWeight 50 and WeightedQtyPct 4 give 50 * 104 / 100 = 52.
            ' WeightedQty becomes 52 unless it is already within 0.1 of that.
            Dim remWQ As Double = CommonRes.GetDbl(e.Row("CalculatedWeight")) * (100 + CommonRes.GetDbl(e.Row("WeightedQtyPct"))) / 100
            If Math.Abs(remWQ - CommonRes.GetDbl(e.Row("WeightedQty"))) > 0.1 Then
                ' Writing WeightedQty fires this handler again for that column, but the percentage
                ' it computes back matches within 0.1, so nothing more is written.
                e.Row("WeightedQty") = remWQ
            End If
        End If
        ' A zero CalculatedWeight is skipped here, since it would divide by zero.
        If e.Column.ColumnName = "WeightedQty" AndAlso Not e.Row Is Nothing AndAlso Not e.Row.RowState = DataRowState.Deleted _
            AndAlso CommonRes.GetDbl(e.Row("CalculatedWeight")) <> 0 Then
            ' Example: WeightedQty 52.5 over CalculatedWeight 50 gives 105 - 100 = 5 percent.
            Dim remWPct As Double = (CommonRes.GetDbl(e.Row("WeightedQty")) / CommonRes.GetDbl(e.Row("CalculatedWeight")) * 100 - 100)
            If Math.Abs(remWPct - CommonRes.GetDbl(e.Row("WeightedQtyPct"))) > 0.1 Then
                weightedQtyPctCalculation = True
                e.Row("WeightedQtyPct") = remWPct
                weightedQtyPctCalculation = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Columns bind to the configured field names. Price columns appear only when HidePrice is
    ''' False, and the VAT price column appears only when UnitPriceWithVATField is set.
    ''' </summary>
    Private Sub InitComponentsGrid()
        Dim cID As New RKbaseTextColumn
        cID.Width = 120
        cID.HeaderText = "Продукт"
        cID.DataPropertyName = ComponentIDField
        dgComponents.Columns.Add(cID)

        Dim cDescr As New RKbaseTextColumn
        cDescr.Width = 240
        cDescr.HeaderText = "Описание"
        cDescr.DataPropertyName = ComponentDescriptionField
        dgComponents.Columns.Add(cDescr)


        Dim cQty As New RKbaseTextColumn
        cQty.Width = 80
        cQty.HeaderText = "К-во"
        cQty.DataPropertyName = QtyField
        cQty.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        cQty.DefaultCellStyle.Format = "0.00"
        dgComponents.Columns.Add(cQty)

        If Not HidePrice Then
            Dim cUnitPrice As New RKbaseTextColumn
            cUnitPrice.Width = 100
            cUnitPrice.HeaderText = "Ед. Цена без ДДС"
            cUnitPrice.DataPropertyName = UnitPriceField
            cUnitPrice.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            cUnitPrice.DefaultCellStyle.Format = "0.0000"
            dgComponents.Columns.Add(cUnitPrice)
        End If

        If Not HidePrice AndAlso Not String.IsNullOrEmpty(UnitPriceWithVATField) Then
            Dim cUnitPriceVAT As New RKbaseTextColumn
            cUnitPriceVAT.Width = 100
            cUnitPriceVAT.HeaderText = "Ед. Цена"
            cUnitPriceVAT.DataPropertyName = UnitPriceWithVATField
            cUnitPriceVAT.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            cUnitPriceVAT.DefaultCellStyle.Format = "0.0000"
            dgComponents.Columns.Add(cUnitPriceVAT)
        End If

        ' These last columns bind to the hidden helper columns that Init adds to the detail table.
        Dim cPriceGroupID As New RKbaseTextColumn
        cPriceGroupID.Width = 60
        cPriceGroupID.HeaderText = "№"
        cPriceGroupID.DataPropertyName = "_PriceGroupComponentID"
        dgComponents.Columns.Add(cPriceGroupID)

        Dim cPriceGroupDescription As New RKbaseTextColumn
        cPriceGroupDescription.Width = 240
        cPriceGroupDescription.HeaderText = "Ценова група"
        cPriceGroupDescription.DataPropertyName = "_PriceGroupComponentDescription"
        dgComponents.Columns.Add(cPriceGroupDescription)

        If Not HidePrice Then
            Dim cPriceGroupPrice As New RKbaseTextColumn
            cPriceGroupPrice.Width = 100
            cPriceGroupPrice.HeaderText = "Цена по ценова листа"
            cPriceGroupPrice.DataPropertyName = "_PriceGroupComponentPrice"
            cPriceGroupPrice.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            cPriceGroupPrice.DefaultCellStyle.Format = "0.00000"
            dgComponents.Columns.Add(cPriceGroupPrice)
        End If

    End Sub

    ''' <summary>
    ''' Group rows cannot be added or deleted by hand; FindPriceGroups, ClearUnusedGroups and
    ''' MergeGroups decide which rows exist.
    ''' </summary>
    Private Sub InitPriceGroupsGrid()
        dgGroups.AllowDelete = False
        dgGroups.AllowNew = False
        dgGroups.Enabled = True

        Dim cGroupComponentID As New RKbaseTextColumn
        cGroupComponentID.Width = 60
        cGroupComponentID.HeaderText = "№"
        cGroupComponentID.DataPropertyName = "GroupComponentID"
        dgGroups.Columns.Add(cGroupComponentID)

        Dim cGroupDescription As New RKbaseTextColumn
        cGroupDescription.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        cGroupDescription.HeaderText = "Ценова група"
        cGroupDescription.DataPropertyName = "Description"
        dgGroups.Columns.Add(cGroupDescription)

        Dim cGroupWeight As New RKbaseTextColumn
        cGroupWeight.Width = 80
        cGroupWeight.HeaderText = "Каталожно тегло"
        cGroupWeight.DataPropertyName = "CalculatedWeight"
        cGroupWeight.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        cGroupWeight.DefaultCellStyle.Format = "0.00"
        dgGroups.Columns.Add(cGroupWeight)

        If Not HidePrice Then
            Dim cPrice As New RKbaseTextColumn
            cPrice.Width = 80
            cPrice.HeaderText = "Ед. Цена"
            ' Column editing follows CanSetPrice, AllowDiscount and CanSetWeight. The lookups
            ' refill PriceListPrice, DiscountPct and DiscountAmount only when called again.
            cPrice.ReadOnly = Not CanSetPrice
            cPrice.Enabled = CanSetPrice
            cPrice.DataPropertyName = "PriceListPrice"
            cPrice.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            cPrice.DefaultCellStyle.Format = "0.0000"
            dgGroups.Columns.Add(cPrice)

            Dim cDiscountPct As New RKbaseTextColumn
            cDiscountPct.Width = 80
            cDiscountPct.HeaderText = "ТО %"
            cDiscountPct.ReadOnly = Not AllowDiscount
            cDiscountPct.Enabled = AllowDiscount
            cDiscountPct.DataPropertyName = "DiscountPct"
            cDiscountPct.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            cDiscountPct.DefaultCellStyle.Format = "0.00"
            dgGroups.Columns.Add(cDiscountPct)

            Dim cDiscountAmt As New RKbaseTextColumn
            cDiscountAmt.Width = 80
            cDiscountAmt.HeaderText = "ТО лв./кг"
            cDiscountAmt.ReadOnly = Not AllowDiscount
            cDiscountAmt.Enabled = AllowDiscount
            cDiscountAmt.DataPropertyName = "DiscountAmount"
            cDiscountAmt.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            cDiscountAmt.DefaultCellStyle.Format = "0.00"
            dgGroups.Columns.Add(cDiscountAmt)
        End If

        ' Editing this percentage changes WeightedQty through dtPriceGroups_ColumnChanged, and the
        ' reverse also holds.
        If ShowAdjustWeight Then
            Dim cWeightedPct As New RKbaseTextColumn
            cWeightedPct.Width = 80
            cWeightedPct.HeaderText = "% над кат. тегло"
            cWeightedPct.ReadOnly = Not CanSetWeight
            cWeightedPct.Enabled = CanSetWeight
            cWeightedPct.DataPropertyName = "WeightedQtyPct"
            cWeightedPct.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            cWeightedPct.DefaultCellStyle.Format = "0.0"
            dgGroups.Columns.Add(cWeightedPct)
        End If

        Dim cWeighted As New RKbaseTextColumn
        cWeighted.Width = 80
        cWeighted.HeaderText = "Претеглено тегло"
        cWeighted.ReadOnly = Not CanSetWeight
        cWeighted.Enabled = CanSetWeight
        cWeighted.DataPropertyName = "WeightedQty"
        cWeighted.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        cWeighted.DefaultCellStyle.Format = "0.0000"
        dgGroups.Columns.Add(cWeighted)
    End Sub


    ''' <summary>
    ''' A detail row joins a group only if it is not deleted, has a nonzero quantity, is in category
    ''' "AL" or "PACK", is not rejected, and dbo.GetComponentPriceGroup returns a group for it. The
    ''' later steps then prune, describe, price, restore stored values and merge the groups in this
    ''' order.
    ''' </summary>
    Private Sub FindPriceGroups()
        Dim strSQL_FindPriceGroup As String = "select dbo.GetComponentPriceGroup(@PARAM0)"
        Dim componentID As String
        Dim Qty As Decimal

        Dim groupComponentID As String
        For Each dr As DataRow In DS.Tables(DetailTableName).Rows
            If dr.RowState = DataRowState.Deleted Then Continue For
            ' The zero-quantity check applies only when QtyField is set. Such rows never reach
            ' AddToGroup, and since the _PriceGroupComponentID column is only ever written for
            ' grouped rows, CalculateUnitPrices, which picks rows by that column, meets no freshly
            ' grouped zero quantity.
            If Not String.IsNullOrEmpty(QtyField) AndAlso CommonRes.GetDecimal(dr(QtyField)) = 0 Then Continue For

            Dim componentCategoryCode As String
            If Not String.IsNullOrEmpty(ProductCategoryCodeField) Then
                componentCategoryCode = CommonRes.GetStr(dr(ProductCategoryCodeField))
            Else
                ' Without a category field, each detail row costs one extra query against
                ' vComponentWithAttributes.
                componentCategoryCode = CommonRes.GetStr(DS.LocalSqlHelper.ExecuteScalar("SELECT ProductCategoryCode FROM vComponentWithAttributes WHERE ID=@PARAM0", dr(ComponentIDField)))
            End If
            If Not DravovexCommon.IsInProductCategory(componentCategoryCode, "AL", "PACK") Then Continue For
            If Not String.IsNullOrEmpty(RejectedField) AndAlso CommonRes.GetBool(dr(RejectedField)) Then Continue For
            componentID = dr(ComponentIDField)
            Qty = CommonRes.GetDecimal(dr(QtyField))

            groupComponentID = CommonRes.GetStr(DS.LocalSqlHelper.ExecuteScalar(strSQL_FindPriceGroup, componentID))
            If Not String.IsNullOrEmpty(groupComponentID) Then
                ' The detail row records the ID of its group row, and the group's component ID,
                ' which links it for ClearUnusedGroups and CalculateUnitPrices.
                dr("GroupedComponentQtyID") = AddToGroup(componentID, Qty, groupComponentID, String.Empty, 0)
                dr("_PriceGroupComponentID") = groupComponentID
            End If
        Next

        ' UpdatePriceGroupsPrices(False) keeps any price already stored for this source. The
        ' stored-value loaders that follow then overwrite prices and weights from the referenced
        ' rows.
        ClearUnusedGroups()
        UpdatePriceGroupsDescription()
        UpdatePriceGroupsPrices(False)
        If Not String.IsNullOrEmpty(PriceGroupComponentIDField) Then LoadExistingPriceGroupsPrices()
        If Not String.IsNullOrEmpty(WeightGroupComponentIDField) Then LoadExistingPriceGroupsWeights()
        ' Merging runs after weights are restored, so the WeightedQty added onto a weighted group
        ' comes from its final value.
        MergeGroups()

        If ShowAdjustWeight Then
            For Each dr As DataRow In dtPriceGroups.Rows
                If dr.RowState = DataRowState.Deleted Then Continue For
                ' Example: WeightedQty 102 over CalculatedWeight 100 gives a WeightedQtyPct of 2.
                ' Rows with no catalogue weight keep whatever percentage they had.
                If Not dr.IsNull("CalculatedWeight") AndAlso CommonRes.GetDbl(dr("CalculatedWeight")) <> 0 Then
                    dr("WeightedQtyPct") = CommonRes.GetDbl(dr("WeightedQty")) / CommonRes.GetDbl(dr("CalculatedWeight")) * 100 - 100
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Finds or creates the group row for groupComponentID and adds the component's catalogue
    ''' weight to it. Returns the group row's ID. When a row already exists, a priceListPrice of 0
    ''' leaves its price unchanged.
    ''' </summary>
    Private Function AddToGroup(componentID As String, qty As Decimal, groupComponentID As String, groupComponentDescription As String, priceListPrice As Decimal) As Integer
        ' The filter is built by formatting the ID into a quoted literal. Only the first match is
        ' used.
        Dim drs() As DataRow = dtPriceGroups.Select(String.Format("GroupComponentID='{0}'", groupComponentID))
        Dim dr As DataRow
        If drs.Length > 0 Then
            dr = drs(0)
            ' FindPriceGroups passes an empty description. ClearUnusedGroups and
            ' UpdatePriceGroupsDescription fill in the real one afterwards.
            dr("Description") = groupComponentDescription
            If priceListPrice > 0 Then dr("PriceListPrice") = priceListPrice
        Else
            dr = dtPriceGroups.NewRow()
            ' New IDs come from the shared table counter, read on the helper's current connection
            ' and transaction.
            dr("ID") = CommonRes.GetTableCounter("GroupedComponentQty", DS.LocalSqlHelper.Connection, DS.LocalSqlHelper.Transaction)
            dr("GroupComponentID") = groupComponentID
            dr("Description") = groupComponentDescription
            dr("PriceListPrice") = priceListPrice
            dr("SourceID") = Me.SourceID
            dr("SourceType") = Me.MasterTableName
            dtPriceGroups.Rows.Add(dr)
        End If

        ' Example: components weighing 0.5 kg x 10 and 1.2 kg x 5 in the same group give a
        ' CalculatedWeight of 5 + 6 = 11.
        dr("CalculatedWeight") = CommonRes.GetDecimal(dr("CalculatedWeight")) + GetWeight(componentID, qty)
        If UseCalculatedWeight Then
            dr("WeightedQty") = CommonRes.GetDecimal(dr("CalculatedWeight"))
        End If
        Return dr("ID")
    End Function

    ''' <summary>
    ''' Deletes every group row that no live detail row points to through _PriceGroupComponentID,
    ''' then refreshes the descriptions of the rows that remain.
    ''' </summary>
    Private Sub ClearUnusedGroups()
        Dim foundMatchingComponent As Boolean = True
        Dim differentGroup As Boolean = True
        Dim weightOverride As Boolean = False
        ' Runs backwards because Delete on a newly added row takes it out of Rows, which would
        ' shift the remaining indexes of a forward loop.
        For i As Integer = dtPriceGroups.Rows.Count - 1 To 0 Step -1
            If dtPriceGroups.Rows(i).RowState = DataRowState.Deleted Then Continue For
            foundMatchingComponent = False
            For Each dr As DataRow In DS.Tables(DetailTableName).Rows()
                If dr.RowState = DataRowState.Deleted Then Continue For
                If CommonRes.GetStr(dr("_PriceGroupComponentID")) = CommonRes.GetStr(dtPriceGroups.Rows(i)("GroupComponentID")) Then
                    foundMatchingComponent = True
                    Exit For
                End If
            Next

            If Not foundMatchingComponent Then dtPriceGroups.Rows(i).Delete()

        Next

        For Each dr As DataRow In dtPriceGroups.Rows
            If dr.RowState = DataRowState.Deleted Then Continue For
            dr("Description") = CommonRes.GetStr(DS.LocalSqlHelper.ExecuteScalar("SELECT Description FROM Component WHERE ID=@PARAM0", dr("GroupComponentID")))
        Next

    End Sub

    ''' <summary>
    ''' A group ID can have both a weighted row and a row with no catalogue weight. The zero-weight
    ''' row's WeightedQty is added onto the weighted row, and the zero-weight row is deleted.
    ''' Example: 40 + 2 gives 42.
    ''' </summary>
    Private Sub MergeGroups()
        ' Both views are sorted by GroupComponentID so that FindRows can search them by that key.
        Dim vGroupsWithWeight As New DataView(dtPriceGroups, "isnull(CalculatedWeight, 0)>0", "GroupComponentID", DataViewRowState.CurrentRows)
        Dim vGroupsWithoutWeight As New DataView(dtPriceGroups, "isnull(CalculatedWeight, 0)=0", "GroupComponentID", DataViewRowState.CurrentRows)
        Dim foundRows() As DataRowView


        For Each rvWithout As DataRowView In vGroupsWithoutWeight
            foundRows = vGroupsWithWeight.FindRows(rvWithout("GroupComponentID"))
            If foundRows.Length > 0 Then
                foundRows(0)("WeightedQty") = CommonRes.GetDecimal(foundRows(0)("WeightedQty")) + CommonRes.GetDecimal(rvWithout("WeightedQty"))
                rvWithout.Row.Delete()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Runs one query for the description and one for the category code of each group row.
    ''' ValidateWeights relies on that code to skip "PACK" groups.
    ''' </summary>
    Private Sub UpdatePriceGroupsDescription()
        For Each dr As DataRow In dtPriceGroups.Rows
            If dr.RowState = DataRowState.Deleted Then Continue For
            dr("Description") = CommonRes.GetStr(DS.LocalSqlHelper.ExecuteScalar("SELECT Description FROM Component WHERE ID=@PARAM0", dr("GroupComponentID")))
            dr("ProductCategoryCode") = CommonRes.GetStr(DS.LocalSqlHelper.ExecuteScalar("SELECT exact.fGetProductCategoryCode(@PARAM0)", dr("GroupComponentID")))
        Next
    End Sub

    ''' <summary>
    ''' Restores the price and both discounts from stored group rows whose IDs are listed in the
    ''' detail table, matching them to current groups by group component.
    ''' </summary>
    Private Sub LoadExistingPriceGroupsPrices()
        ' CommonDAL.InClauseList builds the ID list from PriceGroupComponentIDField in the detail
        ' table.
        Dim strSQL As String = "SELECT ID, GroupComponentID, PriceListPrice, DiscountPct, DiscountAmount FROM GroupedComponentQty WHERE ID " & CommonDAL.InClauseList(Of Integer)(DS.Tables(DetailTableName), PriceGroupComponentIDField)
        Dim vExistingPrices As New DataView(DS.LocalSqlHelper.LoadDataTable(strSQL, False), "", "GroupComponentID", DataViewRowState.CurrentRows)
        Dim foundIdx As Integer
        For Each dr As DataRow In dtPriceGroups.Rows
            If dr.RowState = DataRowState.Deleted Then Continue For
            ' A foundIdx of -1 means the group has no stored values, and the row keeps the prices
            ' looked up just before.
            foundIdx = vExistingPrices.Find(dr("GroupComponentID"))
            If foundIdx >= 0 Then
                dr("PriceListPrice") = vExistingPrices(foundIdx)("PriceListPrice")
                dr("DiscountPct") = vExistingPrices(foundIdx)("DiscountPct")
                dr("DiscountAmount") = vExistingPrices(foundIdx)("DiscountAmount")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlike the price restore, stored weights are matched by the group row's own ID, so only rows
    ''' that keep their original ID get their WeightedQty back.
    ''' </summary>
    Private Sub LoadExistingPriceGroupsWeights()
        Dim strSQL As String = "SELECT ID, GroupComponentID, WeightedQty FROM GroupedComponentQty WHERE ID " & CommonDAL.InClauseList(Of Integer)(DS.Tables(DetailTableName), WeightGroupComponentIDField)
        Dim vExistingWeights As New DataView(DS.LocalSqlHelper.LoadDataTable(strSQL, False), "", "ID", DataViewRowState.CurrentRows)
        Dim foundIdx As Integer
        For Each dr As DataRow In dtPriceGroups.Rows
            If dr.RowState = DataRowState.Deleted Then Continue For
            foundIdx = vExistingWeights.Find(dr("ID"))
            If foundIdx >= 0 Then
                dr("WeightedQty") = vExistingWeights(foundIdx)("WeightedQty")
            End If
        Next
    End Sub

    ''' <summary>
    ''' For each group, a price already stored for this source and group is kept unless forceUpdate
    ''' is True. A new price otherwise comes from a price profile, or from a price list adjusted by
    ''' the customer's discount.
    ''' </summary>
    Private Sub UpdatePriceGroupsPrices(forceUpdate As Boolean)
        Dim currPrice As Decimal = 0
        Dim dtDiscounts As DataTable
        Dim columnFilled As Boolean = True
        For Each dr As DataRow In dtPriceGroups.Rows
            If dr.RowState = DataRowState.Deleted Then Continue For
            currPrice = 0

            currPrice = CommonRes.GetDecimal(DS.LocalSqlHelper.ExecuteScalar(
                    "SELECT PriceListPrice FROM GroupedComponentQty " & vbNewLine &
                    "WHERE SourceType=@PARAM0" & vbNewLine &
                    "AND SourceID=@PARAM1" & vbNewLine &
                    "AND GroupComponentID=@PARAM2", MasterTableName, SourceID, dr("GroupComponentID")))
            If currPrice > 0 Then columnFilled = False

            If UsePriceProfile Then
                ' Both fields are cleared first, so a branch that finds no gross price leaves the
                ' price empty, and ValidatePrices will then stop OK.
                If currPrice = 0 OrElse forceUpdate Then
                    dr("PriceListPrice") = DBNull.Value
                    dr("DiscountAmount") = DBNull.Value
                    Dim p As Price = PriceHelper.FindSalePrice(DS.LocalSqlHelper, PriceProfileID, PartnersID, WarehouseMasterID, dr("GroupComponentID"), Currency, [Date], 0, String.Empty, CompanyID)
                    ' A purely negative percent becomes a positive DiscountPct on top of the
                    ' partner's gross price. Example: -5 percent gives DiscountPct 5.
                    If p.GetPartnersCorrectionPercent().GetValueOrDefault() < 0 AndAlso p.GetPartnersCorrectionAmount().GetValueOrDefault() = 0 Then
                        dr("PriceListPrice") = p.GetPartnersGrossPrice()
                        dr("DiscountPct") = -p.GetPartnersCorrectionPercent()
                    ElseIf p.GetPartnersCorrectionPercent().GetValueOrDefault() = 0 AndAlso p.GetPartnersCorrectionAmount().GetValueOrDefault() <> 0 Then
                        Dim gp As Decimal? = p.GetPartnersGrossPrice
                        If gp.HasValue Then
                            dr("PriceListPrice") = gp.Value
                            dr("DiscountAmount") = -p.GetPartnersCorrectionAmount()
                        End If
                    Else
                        ' Mixed or absent corrections fall back to the gross price, with no
                        ' discount split.
                        Dim gp As Decimal? = p.GetGrossPrice
                        If gp.HasValue Then dr("PriceListPrice") = gp.Value
                    End If
                End If
            Else
                ' The customer discount is read even when the stored price is kept, because empty
                ' discount fields are still filled in below.
                dtDiscounts = DS.LocalSqlHelper.LoadDataTable("SELECT * FROM exact.fGetCustomerDiscount(@PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4)", False, PartnersID, WarehouseMasterID, dr("GroupComponentID"), 0, CommonRes.GetServerDatePart())

                If currPrice = 0 OrElse forceUpdate Then
                    ' Price group 1 looks the price up by group and date. Other groups use the
                    ' price list, and group 2 in BGN also subtracts the GROUP2_AL_DISCOUNT
                    ' constant.
                    If PriceGroupID = 1 Then
                        currPrice = DravovexCommon.FindComponentPriceInGroup(PriceGroupID, dr("GroupComponentID"), Currency, [Date])
                    Else
                        currPrice = DravovexCommon.FindComponentPriceDravovex(PriceListID, dr("GroupComponentID"), Currency)
                        If Currency = "BGN" AndAlso PriceGroupID = 2 Then
                            currPrice -= CommonRes.ConstDecimal("GROUP2_AL_DISCOUNT", 0)
                        End If
                    End If

                    If dtDiscounts.Rows.Count > 0 Then
                        ' A negative discount amount is subtracted, which raises the price: -0.3
                        ' adds 0.3. This happens only when the row has no DiscountAmount of its
                        ' own.
                        If dr.IsNull("DiscountAmount") AndAlso CommonRes.GetDecimal(dtDiscounts.Rows(0)("DiscountAmt")) < 0 Then
                            currPrice -= CommonRes.GetDecimal(dtDiscounts.Rows(0)("DiscountAmt"))
                        End If
                    End If
                End If

                ' On this path PriceListPrice is always rewritten, with the stored price when no
                ' new lookup ran.
                dr("PriceListPrice") = currPrice
                If dtDiscounts.Rows.Count > 0 Then
                    ' Positive customer discounts fill only empty fields, so values entered by the
                    ' user or restored from storage stay.
                    If dr.IsNull("DiscountPct") AndAlso CommonRes.GetDecimal(dtDiscounts.Rows(0)("DiscountPerCent")) > 0 Then
                        dr("DiscountPct") = CommonRes.GetDecimal(dtDiscounts.Rows(0)("DiscountPerCent"))
                    End If
                    If dr.IsNull("DiscountAmount") AndAlso CommonRes.GetDecimal(dtDiscounts.Rows(0)("DiscountAmt")) > 0 Then
                        dr("DiscountAmount") = CommonRes.GetDecimal(dtDiscounts.Rows(0)("DiscountAmt"))
                    End If
                End If
            End If
        Next
    End Sub


    Private Function CheckAttrCompatibility(dtComponentAttr As DataTable, dtPriceGroupAttr() As DataRowView) As Boolean
        Dim v As New DataView(dtComponentAttr, "", "AttrID,Value", DataViewRowState.CurrentRows)
        For Each drPGAttr As DataRowView In dtPriceGroupAttr
            If Not String.IsNullOrEmpty(CommonRes.GetStr(drPGAttr("Value"))) Then
                If v.Find(New Object() {drPGAttr("AttrID"), drPGAttr("Value")}) < 0 Then
                    Return False
                End If
            ElseIf Not String.IsNullOrEmpty(CommonRes.GetStr(drPGAttr("Text"))) Then
                Dim fc As New BaseFormulaCalc(DS.LocalSqlHelper)
                fc.AttrData = dtComponentAttr
                If Not fc.EvaluateBool(CommonRes.GetStr(drPGAttr("Text"))) Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Spreads each group's net price per kg over its detail rows, carrying rounding remainders
    ''' from row to row so the rounded totals add up. It writes only to detail rows and skips groups
    ''' with no catalogue weight.
    ''' </summary>
    Private Function CalculateUnitPrices() As Boolean
        For Each dr As DataRow In dtPriceGroups.Rows
            If dr.RowState = DataRowState.Deleted Then Continue For
            Dim calculatedWeight As Decimal = CommonRes.GetDecimal(dr("CalculatedWeight"))
            Dim remainingWeight As Decimal = CommonRes.GetDecimal(dr("WeightedQty"))
            Dim discountPct As Decimal = CommonRes.GetDecimal(dr("DiscountPct"))
            Dim discountAmount As Decimal = CommonRes.GetDecimal(dr("DiscountAmount"))
            If calculatedWeight = 0 Then Continue For
            ' Example: CalculatedWeight 100, WeightedQty 105, price 10 and DiscountAmount 1 give
            ' 1.05 * 9 = 9.45 per catalogue kg. DiscountPct is copied to the detail rows but is
            ' not part of this price.
            Dim priceForDeduction As Decimal = remainingWeight / calculatedWeight * (CommonRes.GetDecimal(dr("PriceListPrice")) - discountAmount)
            Dim discountAmountBase As Decimal = remainingWeight * (CommonRes.GetDecimal(dr("PriceListPrice")) - discountAmount) * (100.0 - discountPct) / 100

            Dim requestedQty, totalWeight, requestedWeight, unitWeight, weightDif, totalWeightBase, requestedWeightBase, unitWeightBase, weightDifBase As Decimal
            Dim unitWeightBaseVAT, requestedWeightBaseVAT As Decimal
            Dim totalWeightVAT As Decimal
            totalWeightVAT = 0

            Dim totalWeightBaseVAT As Decimal
            totalWeightBaseVAT = 0

            ' Selecting by the helper column returns only current rows. Sorting by quantity,
            ' largest first, decides which rows absorb the carried remainder.
            Dim componentRows() As DataRow = DS.Tables(DetailTableName).Select(String.Format("_PriceGroupComponentID='{0}'", dr("GroupComponentID")), QtyField & " DESC")
            For Each row As DataRow In componentRows
                requestedQty = CommonRes.GetDecimal(row(QtyField))
                ' Example: 9.45 per kg, 0.5 kg per unit and quantity 3 give 14.175. That rounds to
                ' 14.18, which gives a unit price of 4.73 at two decimals and a line total of
                ' 14.19, so -0.015 is carried into the next row.
                unitWeight = priceForDeduction * GetWeight(row(ComponentIDField), 1)
                totalWeight = unitWeight * requestedQty + totalWeightVAT
                requestedWeight = Math.Round(totalWeight, 2)
                unitWeightBase = requestedWeight / requestedQty
                unitWeightBase = Math.Round(unitWeightBase, UnitPricePrecision)
                requestedWeightBase = unitWeightBase * requestedQty
                totalWeightVAT = totalWeight - requestedWeightBase

                ' The VAT-inclusive unit price is rounded the same way, with its own carry, so it
                ' is not simply the net unit price times the multiplier.
                unitWeight = priceForDeduction * GetWeight(row(ComponentIDField), 1) * VATMultiplier
                totalWeight = unitWeight * requestedQty + totalWeightBaseVAT
                requestedWeight = Math.Round(totalWeight, 2)
                unitWeightBaseVAT = Math.Round(requestedWeight / requestedQty, UnitPricePrecision)
                requestedWeightBaseVAT = unitWeightBaseVAT * requestedQty
                totalWeightBaseVAT = totalWeight - requestedWeightBaseVAT

                If Not String.IsNullOrEmpty(UnitPriceField) Then row(UnitPriceField) = unitWeightBase
                If Not String.IsNullOrEmpty(UnitPriceWithVATField) Then row(UnitPriceWithVATField) = unitWeightBaseVAT
                If Not String.IsNullOrEmpty(DiscountPctField) Then row(DiscountPctField) = discountPct
                If Not String.IsNullOrEmpty(PricePerKgField) Then row(PricePerKgField) = priceForDeduction
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Example: VATPct 20 gives 1.2, while 0 or a near-zero value gives 1.
    ''' </summary>
    Private ReadOnly Property VATMultiplier As Decimal
        Get
            If VATPct < 0.0001 Then Return 1

            Return (100 + VATPct) / 100
        End Get
    End Property

    ''' <summary>
    ''' Stops at the first group that has no price, or whose discount amount is equal to or above
    ''' its price (5 against 5 fails), after telling the user.
    ''' </summary>
    Public Function ValidatePrices() As Boolean
        If HidePrice Then Return True
        For Each dr As DataRow In dtPriceGroups.Rows
            If dr.RowState = DataRowState.Deleted Then Continue For
            If CommonRes.GetDecimal(dr("PriceListPrice")) = 0 Then
                MessageBox.Show(String.Format("{0} няма цена.", CommonRes.GetStr(dr("Description"))), "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            If CommonRes.GetDecimal(dr("PriceListPrice")) <= CommonRes.GetDecimal(dr("DiscountAmount")) Then
                MessageBox.Show(String.Format("Цената на {0} е по-малка от търговската отстъпка.", CommonRes.GetStr(dr("Description"))), "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        Next
        Return True
    End Function

    Public Property SkipWeightCheck As Boolean

    ''' <summary>
    ''' Checks each weighted non-"PACK" group's WeighedQty against CalculatedWeight widened by the
    ''' MIN_WEIGHT_DIFF and MAX_WEIGHT_DIFF percentages. A constant of 0 turns off that side of the
    ''' check.
    ''' </summary>
    Public Function ValidateWeights() As Boolean
        If SkipWeightCheck Then Return True
        For Each dr As DataRow In dtPriceGroups.Rows
            If dr.RowState = DataRowState.Deleted Then Continue For
            Dim calculatedWeight As Decimal = CommonRes.GetDecimal(dr("CalculatedWeight"))
            If calculatedWeight = 0 Then Continue For
            Dim productCategoryCode As String = CommonRes.GetStr(dr("ProductCategoryCode"))
            If DravovexCommon.IsInProductCategory(productCategoryCode, "PACK") Then Continue For

            Dim reqWeight As Decimal = CommonRes.GetDecimal(dr("WeightedQty"))
            Dim minW As Decimal = CommonRes.ConstDecimal("MIN_WEIGHT_DIFF", 0)
            Dim maxW As Decimal = CommonRes.ConstDecimal("MAX_WEIGHT_DIFF", 0)

            ' Example: catalogue weight 100 with MAX 5 and MIN 3 allows 97 to 105 inclusive.
            Dim maxWeight As Decimal = calculatedWeight + calculatedWeight * maxW / 100
            Dim minWeight As Decimal = calculatedWeight - calculatedWeight * minW / 100
            If maxW > 0 AndAlso reqWeight > maxWeight Then
                MessageBox.Show(String.Format("Претегленото тегло на {0} не отговаря на заложените ограничения.", CommonRes.GetStr(dr("Description"))), "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            If minW > 0 AndAlso reqWeight < minWeight Then
                MessageBox.Show(String.Format("Претегленото тегло на {0} не отговаря на заложените ограничения.", CommonRes.GetStr(dr("Description"))), "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' When the group table belongs to DS, the caller saves it along with the rest of the data.
    ''' </summary>
    Private Function Save() As Boolean
        If Not ExternalSave Then
            DS.LocalSqlHelper.Update(dtPriceGroups)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Writes the group rows even when ExternalSave is True.
    ''' </summary>
    Public Sub SaveGroups()
        DS.LocalSqlHelper.Update(dtPriceGroups)
    End Sub


    ''' <summary>
    ''' Catalogue weight is NET_WEIGHT from vComponentWithAttributes times qty. With a qty of 1 it
    ''' gives the weight of one unit.
    ''' </summary>
    Private Function GetWeight(componentID As String, qty As Decimal) As Decimal
        Return CommonRes.GetDecimal(DS.LocalSqlHelper.ExecuteScalar("SELECT NET_WEIGHT FROM vComponentWithAttributes WHERE ID=@PARAM0", componentID)) * qty
    End Function

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' AndAlso stops at the first step that returns False, so the form stays open with the shown
    ''' message. CalculateUnitPrices and Save always return True.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            If ValidateWeights() AndAlso ValidatePrices() AndAlso CalculateUnitPrices() AndAlso Save() Then
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' A positive numeric ID in the lookup, from its initial load or after the user leaves it
    ''' (lkpPriceList_Validated below), goes through PriceListID, which refreshes the list name and
    ''' price group. Prices are recalculated only through the refresh link.
    ''' </summary>
    Private Sub lkpPriceList_Load(sender As Object, e As EventArgs) Handles lkpPriceList.Load
        Dim i As Integer
        If Integer.TryParse(lkpPriceList.Text, i) AndAlso i > 0 Then
            Me.PriceListID = i
        End If
    End Sub

    ''' <summary>
    ''' Forced refresh: stored prices are ignored, and every group is priced again from the current
    ''' list, profile and discounts.
    ''' </summary>
    Private Sub lblRefreshPrices_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblRefreshPrices.LinkClicked
        Try
            UpdatePriceGroupsPrices(True)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Private Sub lkpPriceList_Validated(sender As Object, e As EventArgs) Handles lkpPriceList.Validated
        Try
            Dim i As Integer
            If Integer.TryParse(lkpPriceList.Text, i) AndAlso i > 0 Then
                Me.PriceListID = i
            End If
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

End Class
