' Builds price-report DataTables for components and sales-order lines. Each function loads base
' rows with one SQL query, adds its computed columns, then walks the rows and fills them through a
' per-row price lookup while reporting progress. The lookups are FindComponentPriceInGroup for
' Report_Prices, the database function dbo.FindSalePrice for the two profile reports, and
' PriceHelper.FindSalePrice for the sales-order comparison. Option Compare Text makes every string
' "=" and "<>" below case-insensitive, so unit codes such as "M" or "KG" and the status "open"
' match too.
Option Compare Text

Imports RKbaseCommon
Imports RKDatabaseModule
Imports RKCsvHelper
Imports CustCommon.DbExtensions
Imports System.ServiceModel

Partial Public Class DravovexCommon
    Inherits AlrenorCommon

    ''' <summary>
    ''' Returns one row per matching component with its group price and derived per-meter and per-kg
    ''' prices. A folderID or supplierID of 0 turns that filter off through ISNULL(...,0)=0. A
    ''' Nothing componentID turns off the prefix match on ID or ABB_Value.
    ''' </summary>
    Public Shared Function Report_Prices(priceGroupID As Integer, folderID As Integer, componentID As String, currencyID As String, supplierID As Integer) As DataTable
        ' Every row is priced and labelled in this currency, and it falls back to BGN when none is
        ' given.
        If String.IsNullOrEmpty(currencyID) Then currencyID = "BGN"
        Dim cmdStr As String = "SELECT c.ID, c.ClassID, c.Description, c.MACS, c.UnitCode, c.LENGTH, c.NET_WEIGHT
FROM  vComponentWithAttributes c 
WHERE 
(ISNULL(@PARAM0, 0)=0 OR exact.ContainedInFolder(@PARAM0, c.ID)=1) 
AND (@PARAM1 is NULL OR c.ID LIKE @PARAM1 + '%' OR c.ABB_Value LIKE  @PARAM1 + '%')
AND (ISNULL(@PARAM2, 0)=0  OR EXISTS (SELECT * FROM EntityToSupplier e2s WHERE e2s.SupplierID=@PARAM2 AND e2s.EntityID=c.ID))"

        ' The trailing values line up with @PARAM0, @PARAM1 and @PARAM2 in the query, so their
        ' order here must match the SQL.
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(cmdStr, False, folderID, componentID, supplierID)
        ' The added columns start empty for every row and are filled only inside the loop below.
        dt.Columns.Add("Price", GetType(Double))
        dt.Columns.Add("HasPrice", GetType(Boolean))
        dt.Columns.Add("CurrencyID", GetType(String))
        dt.Columns.Add("PricePerMeter", GetType(Double))
        dt.Columns.Add("PricePerKg", GetType(Double))

        Dim i As Integer = 0
        For Each dr As DataRow In dt.Rows
            i += 1
            TelrariaCommon.ShowProgress("Изчисляване на цени", dt.Rows.Count, i)
            ' Each component is priced separately against priceGroupID on the server's current
            ' date, so the report costs one lookup per row.
            dr("Price") = FindComponentPriceInGroup(priceGroupID, CStr(dr("ID")), currencyID, CommonRes.GetServerDatePart())
            dr("CurrencyID") = currencyID
            ' HasPrice and the derived prices are written only for a positive price, so rows
            ' without one keep them empty rather than False or 0. For example, Price 12 with
            ' LENGTH 6 gives PricePerMeter 2.
            If CommonRes.GetDbl(dr("Price")) > 0 Then
                dr("HasPrice") = True
                If CommonRes.GetDbl(dr("LENGTH")) > 0 Then
                    dr("PricePerMeter") = CommonRes.GetDbl(dr("Price")) / CommonRes.GetDbl(dr("LENGTH"))
                End If
                If CommonRes.GetDbl(dr("NET_WEIGHT")) > 0 Then
                    dr("PricePerKg") = CommonRes.GetDbl(dr("Price")) / CommonRes.GetDbl(dr("NET_WEIGHT"))
                End If
            End If
        Next
        Return dt
    End Function



    ''' <summary>
    ''' Produces one row per component with an optional customer price plus one price column per
    ''' price profile. A missing companyID becomes 1. Passing priceProfileID limits the report to
    ''' that profile; otherwise every row in PriceProfile gets its own column.
    ''' </summary>
    Public Shared Function Report_Prices2(componentID As String, folderID As Integer?, priceProfileID As Integer?, partnersID As Integer?, warehouseMasterID As Integer?, qty As Integer?, saleDate As Date?, currencyID As String, unitCode As String, classID As String, hasChangesAfter As Date?, companyID As Integer?) As DataTable
        Dim profilesList As New List(Of Integer)
        If Not companyID.HasValue Then companyID = 1
        If priceProfileID.HasValue Then
            profilesList.Add(priceProfileID.Value)
        Else
            ' Every profile found here becomes a Price_{ID} column and adds one dbo.FindSalePrice
            ' call per component row.
            Dim tmpDt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT ID, Name FROM PriceProfile", False)
            For Each dr As DataRow In tmpDt.Rows
                profilesList.Add(CommonRes.GetInt(dr("ID")))
            Next
        End If

        If String.IsNullOrEmpty(currencyID) Then currencyID = "BGN"
        ' @PARAM3 (unitCode) overrides each component's own UnitCode. @PARAM1 is an exact ID
        ' match. @PARAM2, which receives the classID argument, is the prefix match on ID or
        ' ABB_Value. @PARAM4 keeps only components with a PriceList2Component entry starting on or
        ' after hasChangesAfter.
        Dim cmdStr As String = "SELECT c.ID, c.ClassID, c.Description, c.MACS, ISNULL(@PARAM3, c.UnitCode) AS UnitCode, c.LENGTH, c.NET_WEIGHT
FROM  vComponentWithAttributes c 
WHERE 
(@PARAM0 is NULL or exact.ContainedInFolder(@PARAM0, c.ID)=1) 
AND (ISNULL(@PARAM1, '')='' OR c.ID=@PARAM1)
AND (ISNULL(@PARAM2, '')='' OR c.ID LIKE @PARAM2 + '%' OR c.ABB_Value LIKE  @PARAM2 + '%')
AND (@PARAM4 IS NULL OR EXISTS (SELECT * FROM PriceList2Component WHERE StartDate>=@PARAM4 AND ComponentID=c.ID))"

        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(cmdStr, False, folderID, componentID, classID, unitCode, hasChangesAfter)
        dt.Columns.Add("CustomerPrice", GetType(Double))
        dt.Columns.Add("PriceExplanation", GetType(String))
        For Each pp As Integer In profilesList
            ' The column name carries the profile ID so the pricing loop can address it, and the
            ' caption holds the profile name fetched by a separate query per profile.
            Dim col = dt.Columns.Add($"Price_{pp}", GetType(Double))
            col.Caption = CStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT Name FROM PriceProfile WHERE ID=@PARAM0", pp))
        Next
        dt.Columns.Add("CurrencyID", GetType(String))

        Dim i As Integer = 0
        For Each dr As DataRow In dt.Rows
            i += 1
            TelrariaCommon.ShowProgress("Изчисляване на цени", dt.Rows.Count, i)
            ' Any failure while pricing a row is swallowed and the loop moves on. That row keeps
            ' whatever columns were already set, and its CurrencyID stays empty because it is
            ' written last.
            Try
                ' partnersID is nullable, and a Nothing value makes this comparison Nothing, which
                ' If treats as False. The customer price is therefore looked up only for a
                ' positive partner ID.
                If partnersID > 0 Then
                    ' The customer lookup passes no profile and the partner instead. It falls back
                    ' to the client's Date.Today and passes qty as given, whereas the profile
                    ' lookups below use the server date and a qty of 0 when none is given.
                    Dim dtSale As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM dbo.FindSalePrice(@PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5, @PARAM6, @PARAM7, @PARAM8)", False, Nothing, partnersID, warehouseMasterID, dr("ID"), currencyID, If(saleDate.HasValue, saleDate.Value, Date.Today), qty, unitCode, companyID)
                    If dtSale.Rows.Count > 0 Then
                        ' Only the first row returned by dbo.FindSalePrice is used.
                        dr("CustomerPrice") = dtSale.Rows(0)("Price")
                    End If
                End If
                For Each pp As Integer In profilesList
                    Dim dtResult As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM dbo.FindSalePrice(@PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5, @PARAM6, @PARAM7, @PARAM8)", False, pp, Nothing, warehouseMasterID, dr("ID"), currencyID, If(saleDate.HasValue, saleDate.Value, CommonRes.GetServerDatePart()), qty.GetValueOrDefault(), unitCode, companyID)
                    If dtResult.Rows.Count > 0 Then
                        dr($"Price_{pp}") = dtResult.Rows(0)("Price")
                    End If
                Next
                dr("CurrencyID") = currencyID
            Catch ex As Exception

            End Try
        Next
        Return dt
    End Function

    ''' <summary>
    ''' Compares two price profiles side by side for each matching component, with the amount and
    ''' percentage difference between them. The component filters behave as in Report_Prices2,
    ''' without the change-date filter.
    ''' </summary>
    Public Shared Function Report_PricesProfileCompare(componentID As String, folderID As Integer?, priceProfileID As Integer?, priceProfileID2 As Integer?, warehouseMasterID As Integer?, qty As Integer?, saleDate As Date?, currencyID As String, unitCode As String, classID As String, companyID As Integer?) As DataTable
        Dim profilesList As New List(Of Integer)
        ' Calling .Value on both profile IDs throws InvalidOperationException before any query
        ' runs if either is Nothing.
        profilesList.Add(priceProfileID.Value)
        profilesList.Add(priceProfileID2.Value)

        If String.IsNullOrEmpty(currencyID) Then currencyID = "BGN"
        If Not companyID.HasValue Then companyID = 1
        Dim cmdStr As String = "SELECT c.ID, c.ClassID, c.Description, c.MACS, ISNULL(@PARAM3, c.UnitCode) AS UnitCode, c.LENGTH, c.NET_WEIGHT
FROM  vComponentWithAttributes c 
WHERE 
(@PARAM0 is NULL or exact.ContainedInFolder(@PARAM0, c.ID)=1) 
AND (ISNULL(@PARAM1, '')='' OR c.ID=@PARAM1)
AND (ISNULL(@PARAM2, '')='' OR c.ID LIKE @PARAM2 + '%' OR c.ABB_Value LIKE  @PARAM2 + '%')"

        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(cmdStr, False, folderID, componentID, classID, unitCode)
        dt.Columns.Add("Price1", GetType(Double))
        dt.Columns.Add("PriceSource1", GetType(String))
        dt.Columns.Add("Price2", GetType(Double))
        dt.Columns.Add("PriceSource2", GetType(String))
        dt.Columns.Add("DiffAmt", GetType(Double)).Caption = "Разлика сума"
        dt.Columns.Add("DiffPct", GetType(Double)).Caption = "Разлика %"
        dt.Columns.Add("CurrencyID", GetType(String))
        Dim i As Integer = 0
        For Each dr As DataRow In dt.Rows
            i += 1
            TelrariaCommon.ShowProgress("Изчисляване на цени", dt.Rows.Count, i)
            Try
                ' Both lookups use the same warehouse, currency, date, quantity, unit and company,
                ' so the two columns differ only by profile. PriceSource records where
                ' dbo.FindSalePrice found each price.
                Dim dtResult1 As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM dbo.FindSalePrice(@PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5, @PARAM6, @PARAM7, @PARAM8)", False, priceProfileID.Value, Nothing, warehouseMasterID, dr("ID"), currencyID, If(saleDate.HasValue, saleDate.Value, CommonRes.GetServerDatePart()), qty.GetValueOrDefault(), unitCode, companyID)
                If dtResult1.Rows.Count > 0 Then
                    dr("Price1") = dtResult1.Rows(0)("Price")
                    dr("PriceSource1") = dtResult1.Rows(0)("PriceSource")
                End If
                Dim dtResult2 As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM dbo.FindSalePrice(@PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5, @PARAM6, @PARAM7, @PARAM8)", False, priceProfileID2.Value, Nothing, warehouseMasterID, dr("ID"), currencyID, If(saleDate.HasValue, saleDate.Value, CommonRes.GetServerDatePart()), qty.GetValueOrDefault(), unitCode, companyID)
                If dtResult2.Rows.Count > 0 Then
                    dr("Price2") = dtResult2.Rows(0)("Price")
                    dr("PriceSource2") = dtResult2.Rows(0)("PriceSource")
                End If

                ' DiffPct is the percent difference of Price2 against Price1, so 10 against 12
                ' gives 20. It is set only when Price1 is positive.
                If CommonRes.GetDbl(dr("Price1")) > 0 Then
                    dr("DiffPct") = (CommonRes.GetDbl(dr("Price2")) / CommonRes.GetDbl(dr("Price1")) - 1) * 100
                End If
                ' DiffAmt is Price2 minus Price1 and is written even when Price1 is not positive.
                ' For example, Price1 10 and Price2 12 give 2.
                dr("DiffAmt") = CommonRes.GetDbl(dr("Price2")) - CommonRes.GetDbl(dr("Price1"))
                dr("CurrencyID") = currencyID
            Catch ex As Exception

            End Try
        Next
        Return dt
    End Function


    ''' <summary>
    ''' Lists sales-order lines with their sale prices, a cost taken from price profile 9, and the
    ''' resulting margin. Each line is expressed both in its own unit and in the cost's base unit.
    ''' </summary>
    Public Shared Function Report_SalesOrderPriceCompare(salesOrderHeaderID As Integer?, startDate As Date?, endDate As Date?, partnersID As Integer?, additionalSalesOrders As String, unitCostDate As Integer?, unitCostSetDate As Date?, qtyType As String) As DataTable
        Dim cmdStr As String
        Dim SOs() As String
        ' The order list is normalised so spaces are dropped and ";" or "." act as separators, so
        ' "101; 102.103" yields 101, 102 and 103. Pieces that are not integers are skipped by
        ' TryParse. additionalSalesOrders must not be Nothing, or Replace throws.
        additionalSalesOrders = additionalSalesOrders.Replace(" ", "")
        additionalSalesOrders = additionalSalesOrders.Replace(";", ",")
        additionalSalesOrders = additionalSalesOrders.Replace(".", ",")
        SOs = additionalSalesOrders.Split(","c)
        Dim ordList As New List(Of Integer)
        If salesOrderHeaderID.HasValue Then
            ordList.Add(salesOrderHeaderID.Value)
        End If
        For Each sSO As String In SOs
            Dim tmpInt As Integer
            If Integer.TryParse(sSO, tmpInt) Then
                ordList.Add(tmpInt)
            End If
        Next
        Dim inSOs As String
        ' The resulting text is placed straight after sod.SalesOrderHeaderID in the query, so the
        ' order IDs become part of the SQL text rather than parameters. Only integers parsed above
        ' reach it.
        inSOs = CommonDAL.InClauseList(Of Integer)(ordList)

        ' @PARAM4 (qtyType) picks the quantity: Nothing or A for the ordered quantity, S for the
        ' shipped quantity, and B for the open balance floored at 0. Any other value yields NULL,
        ' which the final Qty>0 filter drops. Per-kg prices prefer the grouped price-list price
        ' over UnitPrice/NET_WEIGHT. QtyKg and QtyM are Amount divided by the discounted unit
        ' rate. For example, Qty 10, UnitPrice 50 and Discount 10 give 45 and an Amount of 450,
        ' and NET_WEIGHT 5 gives 9 per kg, so QtyKg is 50.
        cmdStr = $";WITH sales_data AS 
(SELECT 
sod.[LineNo],
sod.SalesOrderDetailID,
sod.ComponentID, 
CASE WHEN ISNULL(@PARAM4, 'A')='A' THEN exact.fSODetailQty(sod.SalesOrderDetailID)  
	WHEN ISNULL(@PARAM4, 'S')='S' THEN exact.fSODetailShipQty(sod.SalesOrderDetailID)  
	WHEN ISNULL(@PARAM4, 'B')='B' THEN exact.fMax(0, exact.fSODetailBalQty(sod.SalesOrderDetailID))
	ELSE NULL END AS Qty,
sod.UnitPrice,
c.UnitCode,
sod.Discount, 
sod.UnitPrice * (100.0 - ISNULL(sod.Discount, 0)) / 100.0 AS UnitPriceAfterDiscount,
soh.CurrencyID,
c.ID, c.ClassID, c.Description, 
c.COVER_Description, 
c.COLOR_Description, 
c.FOIL_TYPE_Description, 
c.PROT_FOIL_Description ,
c.LENGTH,
c.NET_WEIGHT,
soh.SalesOrderHeaderID,
soh.OrderDate,
soh.OrderStatus,
soh.CompanyID,
p.PartnersID,
p.PartnerName,
pc.NameBG AS ProductCategoryName,
(gcq.PriceListPrice - ISNULL(gcq.DiscountAmount, 0)) AS UnitPricePerKgAfterDiscountFromGroup,
gcq.PriceListPrice AS UnitPricePerKgFromGroup,
c.ProductCategoryCode
FROM SalesOrderDetail sod
JOIN SalesOrderHeader soh ON soh.SalesOrderHeaderID=sod.SalesOrderHeaderID
LEFT JOIN Partners p ON p.PartnersID=soh.PartnersID
JOIN vComponentWithAttributes c ON c.ID=sod.ComponentID
LEFT JOIN ProductCategory pc ON pc.ID=c.ProductCategoryID
LEFT JOIN GroupedComponentQty gcq ON gcq.ID=sod.GroupedComponentQtyID
WHERE 
--(LEFT(c.ProductCategoryCode, 3) IN ('PVC', 'ACC', 'MET') OR LEFT(c.ProductCategoryCode, 2) IN ('AL'))
--AND 
--ISNULL(soh.InternalOrder, 0)=0
--AND 
sod.SalesOrderHeaderID {inSOs}
AND (@PARAM1 IS NULL OR soh.OrderDate>=@PARAM1)
AND (@PARAM2 IS NULL OR soh.OrderDate<=@PARAM2)
AND (@PARAM3 IS NULL OR soh.PartnersID=@PARAM3)),
sales_data_with_prices AS
(SELECT sd.*,
CASE WHEN ISNULL(sd.LENGTH, 0)>0 THEN sd.UnitPrice / sd.LENGTH ELSE NULL END AS UnitPricePerM,
CASE WHEN ISNULL(sd.LENGTH, 0)>0 THEN sd.UnitPriceAfterDiscount / sd.LENGTH ELSE NULL END AS UnitPricePerMAfterDiscount,
CASE WHEN ISNULL(sd.UnitPricePerKgFromGroup, 0)>0 THEN sd.UnitPricePerKgFromGroup ELSE CASE WHEN ISNULL(sd.NET_WEIGHT, 0)>0 THEN sd.UnitPrice / sd.NET_WEIGHT ELSE NULL END END AS UnitPricePerKg,
CASE WHEN ISNULL(sd.UnitPricePerKgAfterDiscountFromGroup, 0)>0 THEN sd.UnitPricePerKgAfterDiscountFromGroup ELSE CASE WHEN ISNULL(sd.NET_WEIGHT, 0)>0 THEN sd.UnitPriceAfterDiscount / sd.NET_WEIGHT ELSE NULL END END AS UnitPricePerKgAfterDiscount,
sd.Qty * sd.UnitPriceAfterDiscount AS Amount
FROM sales_data sd)

SELECT eg.ID PriceGroupID, eg.Name PriceGroupName, eg.Description PriceGroupDescription,
sdp.*,
CASE WHEN ISNULL(sdp.UnitPricePerKgAfterDiscount, 0)>0 THEN sdp.Amount / sdp.UnitPricePerKgAfterDiscount ELSE NULL END AS QtyKg,
CASE WHEN ISNULL(sdp.UnitPricePerMAfterDiscount, 0)>0 THEN sdp.Amount / sdp.UnitPricePerMAfterDiscount ELSE NULL END AS QtyM
FROM sales_data_with_prices sdp
LEFT JOIN EntityGroup eg ON eg.ID=(CASE WHEN LEFT(sdp.ProductCategoryCode, 3)='PVC' THEN dbo.ComponentEntityGroup(sdp.ID, 'PVCCover', NULL)
									    WHEN LEFT(sdp.ProductCategoryCode, 2)='AL' THEN dbo.ComponentEntityGroup(sdp.ID, 'PriceGroup', NULL)
										ELSE NULL END)
WHERE sdp.Qty>0
ORDER BY SalesOrderHeaderID,[LineNo]
OPTION (RECOMPILE)"
        ' The arguments fill @PARAM0 to @PARAM4 in order: order ID, start date, end date, partner
        ' and quantity type.
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(cmdStr, False, salesOrderHeaderID, startDate, endDate, partnersID, qtyType)
        dt.Columns.Add("UnitCost", GetType(Double))
        dt.Columns.Add("AmountCost", GetType(Double))
        dt.Columns.Add("Margin", GetType(Double))
        dt.Columns.Add("MarginAmount", GetType(Double))
        dt.Columns.Add("UnitCostPerM", GetType(Double))
        dt.Columns.Add("UnitCostPerKg", GetType(Double))
        dt.Columns.Add("UnderCost", GetType(Integer))
        dt.Columns.Add("NoCost", GetType(Integer))

        dt.Columns.Add("BaseQty", GetType(Double))
        dt.Columns.Add("BaseUnitCode", GetType(String))
        dt.Columns.Add("BaseUnitPrice", GetType(Double))
        dt.Columns.Add("BaseUnitPriceAfterDiscount", GetType(Double))
        dt.Columns.Add("BaseUnitCost", GetType(Double))
        Dim i As Integer = 0
        For Each dr As DataRow In dt.Rows
            i += 1
            Dim unitCostDateServer As Date
            ' unitCostDate chooses the cost date. For 0 or Nothing it is the order date, unless
            ' the status is OPEN, which uses today. For 1 it is the order date. For 3 with
            ' unitCostSetDate it is that date. Every other case, including 3 without a date, uses
            ' today.
            If unitCostDate.GetValueOrDefault = 0 Then
                If CommonRes.GetStr(dr("OrderStatus")) <> "OPEN" Then
                    unitCostDateServer = CommonRes.GetDate(dr("OrderDate"))
                Else
                    unitCostDateServer = Date.Today
                End If
            ElseIf unitCostDate.GetValueOrDefault = 1 Then
                unitCostDateServer = CommonRes.GetDate(dr("OrderDate"))
            ElseIf unitCostDate.GetValueOrDefault = 3 AndAlso unitCostSetDate.HasValue Then
                unitCostDateServer = unitCostSetDate.Value
            Else
                unitCostDateServer = Date.Today
            End If

            ' The cost comes from profile 9 with the row's own currency, quantity, unit and
            ' company. BaseUnitCode decides which unit the cost is expressed in below.
            Dim result As Price = PriceHelper.FindSalePrice(MSSqlHelper.GlobalMSSqlHelper, 9, Nothing, Nothing, dr("ID"), dr("CurrencyID"), unitCostDateServer, dr("Qty"), dr("UnitCode"), dr("CompanyID"))
            Dim qtyUOM As String = result.BaseUnitCode
            Dim priceResUomEval As Decimal
            ' priceResUomEval is the cost per base unit and stays 0 when no BasePrice is returned.
            If Not result.BasePrice Is Nothing Then
                priceResUomEval = result.BasePrice.UnitCost.GetValueOrDefault()
            End If
            Dim qtyKg As Decimal = CommonRes.GetDecimal(dr("QtyKg"))
            Dim qtyM As Decimal = CommonRes.GetDecimal(dr("QtyM"))
            ' When the base unit is m, the base cost is already per meter. Otherwise UnitCost is
            ' spread over LENGTH, so 30 over 6 gives 5. The kg branch below works the same way
            ' with NET_WEIGHT.
            If qtyUOM = "m" Then
                dr("UnitCostPerM") = priceResUomEval
            Else
                If CommonRes.GetDbl(dr("LENGTH")) > 0 Then
                    dr("UnitCostPerM") = CDbl(result.UnitCost.GetValueOrDefault()) / CommonRes.GetDbl(dr("LENGTH"))
                End If
            End If
            If qtyUOM = "kg" Then
                dr("UnitCostPerKg") = priceResUomEval
            Else
                If CommonRes.GetDbl(dr("NET_WEIGHT")) > 0 Then
                    dr("UnitCostPerKg") = CDbl(result.UnitCost.GetValueOrDefault()) / CommonRes.GetDbl(dr("NET_WEIGHT"))
                End If
            End If

            ' When the line's unit is the base unit, cost and quantities stay in that unit.
            ' Otherwise m and kg convert through QtyM or QtyKg from the query. Any other base unit
            ' leaves AmountCost and the Base columns empty, and UnitCost is set only in this first
            ' branch.
            If CommonRes.GetStr(dr("UnitCode")) = qtyUOM Then
                dr("UnitCost") = result.UnitCost.GetValueOrDefault()
                dr("AmountCost") = CDbl(result.UnitCost.GetValueOrDefault()) * CommonRes.GetDbl(dr("Qty"))
                dr("BaseUnitCode") = dr("UnitCode")
                dr("BaseQty") = dr("Qty")
                dr("BaseUnitPrice") = dr("UnitPrice")
                dr("BaseUnitPriceAfterDiscount") = dr("UnitPriceAfterDiscount")
                dr("BaseUnitCost") = dr("UnitCost")

            ElseIf qtyUOM = "m" Then
                ' For example, a base cost of 4 per m with QtyM 30 gives AmountCost 120.
                dr("AmountCost") = priceResUomEval * qtyM
                dr("BaseUnitCode") = qtyUOM
                dr("BaseQty") = qtyM
                dr("BaseUnitPrice") = dr("UnitPricePerM")
                dr("BaseUnitPriceAfterDiscount") = dr("UnitPricePerMAfterDiscount")
                dr("BaseUnitCost") = dr("UnitCostPerM")
            ElseIf qtyUOM = "kg" Then
                dr("AmountCost") = priceResUomEval * qtyKg
                dr("BaseUnitCode") = qtyUOM
                dr("BaseQty") = qtyKg
                dr("BaseUnitPrice") = dr("UnitPricePerKg")
                dr("BaseUnitPriceAfterDiscount") = dr("UnitPricePerKgAfterDiscount")
                dr("BaseUnitCost") = dr("UnitCostPerKg")
            End If

            ' UnderCost flags lines whose cost amount exceeds the discounted sales amount.
            If CommonRes.GetDbl(dr("AmountCost")) > CommonRes.GetDbl(dr("Amount")) Then
                dr("UnderCost") = 1
            Else
                dr("UnderCost") = 0
            End If
            ' Margin is a ratio, not a percentage, and needs both amounts positive. For example,
            ' Amount 450 and AmountCost 360 give 0.25 and a MarginAmount of 90.
            If CommonRes.GetDbl(dr("Amount")) > 0 AndAlso CommonRes.GetDbl(dr("AmountCost")) > 0 Then
                dr("Margin") = CommonRes.GetDbl(dr("Amount")) / CommonRes.GetDbl(dr("AmountCost")) - 1
                dr("MarginAmount") = CommonRes.GetDbl(dr("Amount")) - CommonRes.GetDbl(dr("AmountCost"))
            End If

            ' NoCost marks lines where no cost amount was found or it came out as zero.
            If CommonRes.GetDecimal(dr("AmountCost")) = 0 Then
                dr("NoCost") = 1
            Else
                dr("NoCost") = 0
            End If

            ' Progress is reported after the row is finished here, whereas the other reports
            ' report it before pricing each row.
            TelrariaCommon.ShowProgress("Зареждане на цени.", dt.Rows.Count, i)
        Next
        Return dt

    End Function


End Class
