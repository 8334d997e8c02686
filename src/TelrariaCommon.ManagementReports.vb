' Builds management report tables for inventory aging, given products, price-list comparison and
' internal-circulation sales, plus a test action for selected report rows. Each report loads a
' base DataTable from SQL Server through GlobalMSSqlHelper, with positional @PARAMn values in
' argument order. It then walks the rows, filling or correcting columns from AccountDAL balances,
' weighted monthly prices or PriceHelper price lookups, and reports progress through ShowProgress.
' Option Compare Text makes the file's string comparisons case-insensitive.
Option Compare Text

Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports ComponentMatching
Imports RKbaseCommon
Imports RKbaseCommon.MSSqlHelper
Imports RKbaseCommon.CommonRes
Imports System.ServiceModel.Channels


Partial Public Class TelrariaCommon

    ''' <summary>
    ''' Ages each entity's current stock by its consumption over the last 365 days. It gets the
    ''' balance at endDate and the credit turnover for the year before. Stock is then assigned to
    ''' age buckets: the first half-year of consumption goes to 6M, the next half-year to 12M, one
    ''' full year to 24M and another full year to 36M, with any remainder in Over.
    ''' </summary>
    Public Shared Function InvnetoryAgingByEntity(endDate As Date, expCenter As String) As DataTable
        Dim dt As New DataTable
        Dim newDt As New DataTable
        Dim dr As DataRow
        Dim sqlStr As String
        Dim entityAccKey As String

        ' Start of the consumption window; the turnover below is read from here to endDate.
        Dim startDate = endDate.AddDays(-365) ' ето ги тези дни

        newDt.Columns.Add("EntityID", GetType(String))
        newDt.Columns.Add("EntityDesc", GetType(String))
        newDt.Columns.Add("CostPerUnit", GetType(Double))
        newDt.Columns.Add("CurrentInventory", GetType(Double))
        newDt.Columns.Add("Amount", GetType(Double))
        newDt.Columns.Add("ConsumptionPerYear", GetType(Double))

        newDt.Columns.Add("AccountKey", GetType(String))
        newDt.Columns.Add("AccountDescription", GetType(String))
        newDt.Columns.Add("HFM", GetType(String))

        newDt.Columns.Add("QtyD", GetType(Double))
        newDt.Columns.Add("AmountD", GetType(Double))

        newDt.Columns.Add("Qty6M", GetType(Double))
        newDt.Columns.Add("Amount6M", GetType(Double))

        newDt.Columns.Add("Qty12M", GetType(Double))
        newDt.Columns.Add("Amount12M", GetType(Double))

        newDt.Columns.Add("Qty24M", GetType(Double))
        newDt.Columns.Add("Amount24M", GetType(Double))

        newDt.Columns.Add("Qty36M", GetType(Double))
        newDt.Columns.Add("Amount36M", GetType(Double))

        newDt.Columns.Add("QtyOver", GetType(Double))
        newDt.Columns.Add("AmountOver", GetType(Double))

        ' Selects entities that match the expense center and have at least one LotMaster record.
        ' Each is joined to its AccountMaster row for the year of endDate (@PARAM0), and
        ' QtyInDepartment is taken across all departments.
        sqlStr = "SELECT e.*, am.Property1 AS HFM, am.AccountKey, am.AccountDescription,
exact.fGetQtyOnHandAllDepartments(e.ID, e.EntityType, NULL) as QtyInDepartment  FROM vEntities e
LEFT JOIN AccountMaster am on am.AccountKey=e.EntityAccKey AND am.Year=DATEPART(YEAR, @PARAM0)
WHERE exact.fMatchExpCenter(@PARAM1, e.IsLion)=1 
AND EXISTS (SELECT lm.LotMasterID FROM LotMaster lm WHERE lm.EntityID=e.ID)
OPTION(RECOMPILE)"

        Dim saldoQty As Double
        Dim saldoAmount As Double

        Dim incr As Integer
        ' incr is still zero here, so this shows a start message before the query runs.
        ShowProgress("Обработка на данните. Моля изчакайте...", 1, incr)

        ' @PARAM0 is endDate and @PARAM1 is expCenter sent as varchar.
        dt = GlobalMSSqlHelper.LoadDataTable(sqlStr, False, endDate, New StringAsVarChar(expCenter))

        incr = 0
        For Each row As DataRow In dt.Rows
            incr += 1
            ' Progress is refreshed only every 100 rows, so large result sets are not slowed down
            ' by UI updates.
            If incr Mod 100 = 0 Then
                ShowProgress("Обработка на данните, стъпка 2. Моля изчакайте...", dt.Rows.Count, incr)
            End If
            entityAccKey = GetStr(row("EntityAccKey"))
            ' Under VB string comparison, comparing to Nothing also matches an empty string.
            ' Entities with a null or blank account key are therefore skipped and never appear in
            ' the result.
            If entityAccKey = Nothing Then
                Continue For
            End If
            AccountDAL.AccountSaldo(entityAccKey, GetStr(row("ID")), endDate, saldoAmount, saldoQty, True, 1)


            dr = newDt.NewRow
            dr("EntityID") = row("ID")
            dr("EntityDesc") = row("Description")
            dr("AccountKey") = row("AccountKey")
            dr("AccountDescription") = row("AccountDescription")
            dr("HFM") = row("HFM")
            ' The 0.001 threshold keeps near-zero quantities from producing huge unit costs. Such
            ' rows get zero inventory and are dropped by the filter at the end.
            If saldoQty > 0.001 Then
                dr("CostPerUnit") = saldoAmount / saldoQty
                dr("CurrentInventory") = saldoQty
            Else
                dr("CostPerUnit") = 0
                dr("CurrentInventory") = 0
            End If
            ' Amount is stored before the turnover call below, which reuses saldoAmount and
            ' saldoQty.
            dr("Amount") = saldoAmount

            Dim consumption, consumptionPeriod As Double
            'New code MAY 2023
            AccountDAL.AccountOborot(entityAccKey, GetStr(row("ID")), startDate, endDate, saldoAmount, saldoQty, 1, AccountHelper.CreditStr, Nothing)
            ' Consumption is the credit quantity booked on the entity's account from startDate to
            ' endDate, read back through saldoQty.
            consumption = saldoQty
            ' End New code May 2023

            consumptionPeriod = consumption / 2 ' 6 mesiaca


            ' consumptionPeriod, used for the 6M and 12M buckets, is half of this yearly figure;
            ' the 24M and 36M buckets each take a full year.
            dr("ConsumptionPerYear") = consumption

            ' remainingQty is drawn down bucket by bucket. Example: inventory 100 at 5 per unit
            ' with consumption 40 gives 6M=20, 12M=20, 24M=40 and 36M=20 (amounts 100, 100, 200,
            ' 100), and nothing goes to Over.
            Dim remainingQty As Double = CDbl(dr("CurrentInventory"))
            ' The department quantity comes from the SQL function and is valued at the same
            ' account unit cost.
            dr("QtyD") = row("QtyInDepartment")
            dr("AmountD") = GetDbl(row("QtyInDepartment")) * GetDbl(dr("CostPerUnit"))

            ' With zero consumption, every Min here yields 0 and the whole inventory ends up in
            ' QtyOver.
            dr("Qty6M") = Math.Min(consumptionPeriod, remainingQty)
            dr("Amount6M") = GetDbl(dr("Qty6M")) * GetDbl(dr("CostPerUnit"))
            remainingQty -= GetDbl(dr("Qty6M")) 'tuk sa 4.....12 mesech

            ' Buckets after the first are only set while stock remains; unset buckets stay DBNull
            ' rather than 0.
            If remainingQty > 0 Then
                dr("Qty12M") = Math.Min(consumptionPeriod, remainingQty)
                dr("Amount12M") = GetDbl(dr("Qty12M")) * GetDbl(dr("CostPerUnit"))
                remainingQty -= GetDbl(dr("Qty12M")) 'tuk sa 13.....24 mesech
            End If

            If remainingQty > 0 Then
                dr("Qty24M") = Math.Min(consumption, remainingQty)
                dr("Amount24M") = GetDbl(dr("Qty24M")) * GetDbl(dr("CostPerUnit"))
                remainingQty -= GetDbl(dr("Qty24M")) 'tuk sa 25....36 mesech
            End If

            If remainingQty > 0 Then
                dr("Qty36M") = Math.Min(consumption, remainingQty)
                dr("Amount36M") = GetDbl(dr("Qty36M")) * GetDbl(dr("CostPerUnit"))
                remainingQty -= GetDbl(dr("Qty36M")) 'tuk sa 37....nad 37 mesech...
            End If

            If remainingQty > 0 Then
                dr("QtyOver") = remainingQty
                dr("AmountOver") = remainingQty * GetDbl(dr("CostPerUnit"))
            End If

            newDt.Rows.Add(dr)
        Next

        ' Rows with no positive stock are filtered out only at this point, after all balance calls
        ' have been made.
        Dim newDv As New DataView(newDt, "CurrentInventory>0", String.Empty, DataViewRowState.CurrentRows)
        Return newDv.ToTable
    End Function


    ''' <summary>
    ''' Runs procGivenProdSort with the five arguments in order and appends a WeightedPriceMonth
    ''' column. That price is always taken for the year and month of startDate, whatever the length
    ''' of the range.
    ''' </summary>
    Public Shared Function GrivenProdSordReport(startDate As Date, endDate As Date, warehouseID As Integer, departmentID As Integer, employeeNo As Integer) As DataTable
        Dim sqlStr As String
        Dim dt As DataTable
        Dim entityAccKey As String
        Dim wpMonth As Double
        Dim acFrom As Integer = 1

        sqlStr = "EXEC procGivenProdSort @PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4"
        dt = GlobalMSSqlHelper.LoadDataTable(sqlStr, False, startDate, endDate, warehouseID, departmentID, employeeNo)

        dt.Columns.Add("WeightedPriceMonth", GetType(Double))
        ' Caches the price per EntityID, so each entity's account key and monthly price are
        ' resolved once even when it appears on many rows.
        Dim dictComponentPrice As New Dictionary(Of String, Double)

        For Each row As DataRow In dt.Rows
            If dictComponentPrice.ContainsKey(row("EntityID")) Then
                row("WeightedPriceMonth") = dictComponentPrice(row("EntityID"))
            Else
                ' The account key is looked up by EntityType and EntityID with "Materials" as the
                ' last argument. It is then passed with acFrom=1 to WeightedPriceMonth.
                entityAccKey = CommonDAL.GetEntityAccKey(row("EntityType"), row("EntityID"), "Materials")
                wpMonth = WeightedPriceMonth(entityAccKey, startDate.Year, startDate.Month, acFrom)
                row("WeightedPriceMonth") = wpMonth
                dictComponentPrice.Add(row("EntityID"), row("WeightedPriceMonth"))
            End If
        Next

        Return dt
    End Function

    ''' <summary>
    ''' Lists each component of price list 1 with its price, filtered by class ID prefix; a null
    ''' classID keeps all classes. It then looks up each component's price in price list 2 and
    ''' reports the difference.
    ''' </summary>
    Public Shared Function ComparePriceListPricesReport(classID As String, priceListID1 As Integer, priceListID2 As Integer) As DataTable
        Dim sqlStr = "SELECT c.ID, c.Name, c.Description, p2c.Price, 
exact.fFirstInvoiceDate(p2c.ComponentID) FirstInvoiceDate, 0.0 AS Price2, 0.0 AS Diff,
pl1.Name AS Name1, pl2.Name AS Name2  FROM PriceList2Component p2c
JOIN Component c on c.ID=p2c.ComponentID
JOIN PriceListHeader pl1 ON pl1.ID=@PARAM1
JOIN PriceListHeader pl2 on pl2.ID=@PARAM2
WHERE PriceListID=@PARAM1 AND (@PARAM0 IS NULL OR (c.ClassID LIKE @PARAM0 + '%'))
ORDER BY c.ID "
        ' Price2 and Diff arrive as 0.0 placeholders from the SQL and are overwritten per row
        ' below.
        Dim dt = GlobalMSSqlHelper.LoadDataTable(sqlStr, False, classID, priceListID1, priceListID2)
        dt.Columns.Add("HasPrice2", GetType(String))

        Dim totalRecords = dt.Rows.Count
        Dim incr As Integer = 0

        For Each row As DataRow In dt.Rows
            ' The list 2 price is looked up at the server's current date, not at any report date.
            row("Price2") = PriceHelper.FindComponentUnitPrice(GlobalMSSqlHelper, priceListID2, CStr(row("ID")), GetServerDatePart, False, True, True)
            ' Diff is only computed when list 2 has a positive price. Example: Price 10 and Price2
            ' 12 give Diff 2. Otherwise Diff stays 0.0 and HasPrice2 is "No".
            If GetDecimal(row("Price2")) > 0 Then
                row("Diff") = GetDbl(row("Price2")) - GetDbl(row("Price"))
                row("HasPrice2") = "Yes"
            Else
                row("HasPrice2") = "No"
            End If

            incr += 1
            ShowProgress("Обработка на данните. Моля изчакайте...", totalRecords, incr)
        Next

        Return dt
    End Function


    ''' <summary>
    ''' Reports sales invoice lines ('I', not rejected, component entities) to customers of type E
    ''' or with no type. It excludes account keys starting with 304 and components whose AD_UNIT
    ''' attribute is COM. Each line is compared, in BGN, with its price-list value from
    ''' priceListHeaderID.
    ''' </summary>
    Public Shared Function InternalCircGoodsReport(startDate As Date, endDate As Date, priceListHeaderID As Integer, priceListHeaderID2 As Integer) As DataTable
        Dim sqlStr As String = "SELECT m.InvoiceID, m.InvoiceID, m.InvoiceDate, p.PartnersID, p.PartnerName, d.EntityID, e.EntityAccKey, d.EntityDesc,
d.UnitPrice * m.CurrencyRate UnitPriceBGN, 
d.DiscountPerCent / 100 AS DiscountPerCent,
(d.Amount-isnull(d.DiscountAmt, 0)) * m.CurrencyRate AS AmountBGN, 
d.Amount AS DetailAmount, m.CurrencyRate, d.DiscountAmt,
isnull(mp.Price, 0) ManPrice,
isnull(mp.DM, 0) AS DM,
isnull(mp.DL, 0) AS DL,
isnull(mp.VPC, 0) AS VPC,
isnull(mp.Markup, 0) AS Markup,
isnull(mp.DM, 0)*d.Qty as DMtotal,
isnull(mp.DL, 0)*d.Qty as DLtotal,
isnull(mp.VPC, 0)*d.Qty as VPCtotal,
isnull(mp.Markup, 0)*d.Qty as Markuptotal,
case WHEN mp.Price IS NULL THEN 0 ELSE 1 END AS HasPrice,'BGN' as Currency,1 as AVFXRate,d.EntityDescEN,
d.Qty,
isnull(mp.Price, 0) * d.Qty AS ManAmount,
((d.Amount-isnull(d.DiscountAmt,0)) * m.CurrencyRate) - (isnull(mp.Price,0) * d.Qty) AS ComMarkup,
CASE WHEN isnull((isnull(mp.Price,0) * d.Qty),0)=0 THEN NULL 
	 ELSE (((d.Amount-isnull(d.DiscountAmt,0)) * m.CurrencyRate) - (isnull(mp.Price,0) * d.Qty)) / (isnull(mp.Price,0) * d.Qty) END AS ComMargin,
exact.fGetEntityAccValue(d.EntityID,EOMONTH(m.InvoiceDate)) as AccValue,
exact.fGetEntityAccValue(d.EntityID,EOMONTH(m.InvoiceDate))*d.Qty as AccValueTotal,
pg.Name as EntityProductGroup
FROM InvoiceMaster m
JOIN InvoiceDetail d ON d.InvoiceID=m.InvoiceID
JOIN Partners p ON p.PartnersID=m.PartnersID
LEFT JOIN vEntities e on e.ID=d.EntityID
left join ComponentAttr ca on ca.ComponentID=d.EntityID and ca.AttrID='AD_UNIT'
left join ProductGroup as pg on pg.ID=exact.fGetProductGroup(d.EntityID)
OUTER APPLY (SELECT TOP 1 Price, DL, DM, VPC, Price - (DL + DM + VPC) AS Markup 
FROM PriceList2Component 
WHERE PriceListID=@PARAM2 AND ComponentID=d.EntityID) mp
WHERE
(@PARAM0 IS NULL OR m.InvoiceDate>=@PARAM0)
AND (@PARAM1 IS NULL OR m.InvoiceDate<=@PARAM1)
and (isnull(p.CustomerType, 'E')='E' AND NOT e.EntityAccKey LIKE '304%')
AND d.EntityType='Comp'
AND ISNULL(m.Rejected, 0)=0
AND m.InvoiceType='I'
AND  isnull(ca.Value,'')<>'COM'"

        ' Only three parameters are sent: @PARAM2 is the price list used by the OUTER APPLY.
        ' priceListHeaderID2 is used only in the fallback below.
        Dim dt = GlobalMSSqlHelper.LoadDataTable(sqlStr, False, startDate, endDate, priceListHeaderID)
        Dim incr As Integer = 0

        ' For lists other than 83 and 91, missing prices are retried through PriceHelper on the
        ' same list at endDate. For 83 or 91, the retry uses the second list, and only when one is
        ' given. Otherwise rows keep the SQL values.
        If Not InList(priceListHeaderID, 83, 91) Then
            For Each row As DataRow In dt.Rows
                ' Only rows with no price from the SQL are retried. DM, DL, VPC, Markup and their
                ' totals keep their SQL values; only the price-derived columns are recomputed.
                If GetDbl(row("ManPrice")) = 0 Then
                    row("ManPrice") = PriceHelper.FindComponentUnitPrice(GlobalMSSqlHelper, priceListHeaderID, CStr(row("EntityID")), endDate, False, True, True)
                    If GetDbl(row("ManPrice")) > 0 Then
                        row("HasPrice") = True
                        row("ManAmount") = GetDbl(row("ManPrice")) * GetDbl(row("Qty"))
                        ' Recomputes the SQL formulas. Example: amount 120, discount 20 and rate 1
                        ' give net 100; price 8 times qty 10 gives ManAmount 80, ComMarkup 20 and
                        ' ComMargin 0.25.
                        row("ComMarkup") = (GetDbl(row("DetailAmount")) - GetDbl(row("DiscountAmt"))) * GetDbl(row("CurrencyRate")) - GetDbl(row("ManAmount"))
                        row("ComMargin") = GetDbl(row("ComMarkup")) / GetDbl(row("ManAmount"))
                    End If
                End If

                incr += 1
                ShowProgress("Обработка на данните. Моля изчакайте...", dt.Rows.Count, incr)
            Next

        ElseIf priceListHeaderID2 > 0 Then

            ' Same recomputation as above, but prices come from priceListHeaderID2.
            For Each row As DataRow In dt.Rows
                If GetDbl(row("ManPrice")) = 0 Then
                    row("ManPrice") = PriceHelper.FindComponentUnitPrice(GlobalMSSqlHelper, priceListHeaderID2, CStr(row("EntityID")), endDate, False, True, True)
                    If GetDbl(row("ManPrice")) > 0 Then
                        row("HasPrice") = True
                        row("ManAmount") = GetDbl(row("ManPrice")) * GetDbl(row("Qty"))
                        row("ComMarkup") = (GetDbl(row("DetailAmount")) - GetDbl(row("DiscountAmt"))) * GetDbl(row("CurrencyRate")) - GetDbl(row("ManAmount"))
                        row("ComMargin") = GetDbl(row("ComMarkup")) / GetDbl(row("ManAmount"))
                    End If
                End If

                incr += 1
                ShowProgress("Обработка на данните. Моля изчакайте...", dt.Rows.Count, incr)
            Next

        End If

        Return dt
    End Function

    ''' <summary>
    ''' Totals, per entity, product group and price-list price, the quantities and price-list
    ''' amounts for the date range and for the same range one year earlier. Missing amounts are then
    ''' filled from PriceHelper prices.
    ''' </summary>
    Public Shared Function DMTemplateInternalCircGoodsReport(startDate As Date, endDate As Date, priceListHeaderID As Integer, priceListHeaderID2 As Integer) As DataTable
        ' The CTE admits invoices in the current range or the range shifted back a year. Any
        ' invoice before @PARAM0 can only come from the earlier window, so it counts as Prev and
        ' the rest as Current. The outer SELECT then sums these per entity across invoice dates.
        Dim sqlStr As String = ";WITH invoice_data AS " & _
" (SELECT  pg.Name as EntityProductGroup, 
d.EntityID, d.EntityDescEN, 'BGN' as Currency, 
1 as AVFXRate, mp.Price,
CASE WHEN m.InvoiceDate<@PARAM0 THEN sum(isnull(mp.Price, 0) * d.Qty) ELSE 0 END AS ManAmountPrev,
CASE WHEN m.InvoiceDate>=@PARAM0 THEN sum(isnull(mp.Price, 0) * d.Qty) ELSE 0 END AS ManAmountCurrent,
CASE WHEN m.InvoiceDate<@PARAM0 THEN sum(d.Qty) ELSE 0 END AS QtyPrev,
CASE WHEN m.InvoiceDate>=@PARAM0 THEN sum(d.Qty) ELSE 0 END AS QtyCurrent
FROM InvoiceMaster m
JOIN InvoiceDetail d ON d.InvoiceID=m.InvoiceID
JOIN Partners p ON p.PartnersID=m.PartnersID
LEFT JOIN vEntities e on e.ID=d.EntityID
left join ComponentAttr ca on ca.ComponentID=d.EntityID and ca.AttrID='AD_UNIT'
left join ProductGroup as pg on pg.ID=exact.fGetProductGroup(d.EntityID)
OUTER APPLY (SELECT TOP 1 Price, DL, DM, VPC, Price - (DL + DM + VPC) AS Markup 
FROM PriceList2Component 
WHERE PriceListID=@PARAM2 AND ComponentID=d.EntityID) mp
WHERE
(((@PARAM0 IS NULL OR m.InvoiceDate>=@PARAM0)
AND (@PARAM1 IS NULL OR m.InvoiceDate<=@PARAM1)) OR
((@PARAM0 IS NULL OR m.InvoiceDate>=DATEADD(YEAR, -1, @PARAM0))
AND (@PARAM1 IS NULL OR m.InvoiceDate<=DATEADD(YEAR, -1, @PARAM1))))
and (isnull(p.CustomerType, 'E')='E' AND NOT e.EntityAccKey LIKE '304%')
AND d.EntityType='Comp'
AND ISNULL(m.Rejected, 0)=0
AND m.InvoiceType='I'
AND  isnull(ca.Value,'')<>'COM'
GROUP BY d.EntityID, m.InvoiceDate, pg.Name, e.EntityAccKey, d.EntityDesc,d.EntityDescEN,mp.Price)


SELECT EntityProductGroup,EntityID, EntityDescEN,Currency, SUM(QtyPrev) AS QtyPrev, SUM(ManAmountPrev) AS ManPrev, AVFXRate,SUM(ManAmountCurrent) AS ManCurrent,SUM(QtyCurrent) AS QtyCurrent,Price  FROM invoice_data
GROUP BY EntityID, EntityDescEN,EntityProductGroup,Currency,AVFXRate,Price"

        ' As in InternalCircGoodsReport, only the first price list is sent to SQL as @PARAM2.
        Dim dt = GlobalMSSqlHelper.LoadDataTable(sqlStr, False, startDate, endDate, priceListHeaderID)
        Dim incr As Integer = 0

        If Not InList(priceListHeaderID, 83, 91) Then
            For Each row As DataRow In dt.Rows
                ' If either total is zero, the price is fetched from the first list and applied
                ' only to the side that was zero. Example: QtyPrev 5 at price 3 gives ManPrev 15,
                ' while a non-zero ManCurrent is kept.
                If GetDbl(row("ManPrev")) = 0 OrElse GetDbl(row("ManCurrent")) = 0 Then
                    row("Price") = PriceHelper.FindComponentUnitPrice(GlobalMSSqlHelper, priceListHeaderID, CStr(row("EntityID")), endDate, False, True, True)
                    If GetDbl(row("Price")) > 0 Then

                        If GetDbl(row("ManPrev")) = 0 Then row("ManPrev") = GetDbl(row("Price")) * GetDbl(row("QtyPrev"))
                        If GetDbl(row("ManCurrent")) = 0 Then row("ManCurrent") = GetDbl(row("Price")) * GetDbl(row("QtyCurrent"))

                    End If
                End If

                incr += 1
                ShowProgress("Обработка на данните. Моля изчакайте...", dt.Rows.Count, incr)
            Next

        ElseIf priceListHeaderID2 > 0 Then

            ' With lists 83 or 91, the previous-year and current totals are each checked
            ' separately and filled from the second list.
            For Each row As DataRow In dt.Rows
                If GetDbl(row("ManPrev")) = 0 Then
                    row("Price") = PriceHelper.FindComponentUnitPrice(GlobalMSSqlHelper, priceListHeaderID2, CStr(row("EntityID")), endDate, False, True, True)
                    If GetDbl(row("Price")) > 0 Then

                        row("ManPrev") = GetDbl(row("Price")) * GetDbl(row("QtyPrev"))


                    End If
                End If

                If GetDbl(row("ManCurrent")) = 0 Then
                    row("Price") = PriceHelper.FindComponentUnitPrice(GlobalMSSqlHelper, priceListHeaderID2, CStr(row("EntityID")), endDate, False, True, True)
                    If GetDbl(row("Price")) > 0 Then

                        row("ManCurrent") = GetDbl(row("Price")) * GetDbl(row("QtyCurrent"))

                    End If
                End If


                incr += 1
                ShowProgress("Обработка на данните. Моля изчакайте...", dt.Rows.Count, incr)
            Next

        End If

        Return dt
    End Function

    ''' <summary>
    ''' Builds a summary of the action's data and selected row counts, parameter prompts with their
    ''' values, and filters. It shows the summary in a Yes/No box and returns True only when the
    ''' user answers Yes.
    ''' </summary>
    Public Shared Function AddSupplierTest(actionData As ActionData) As Boolean
        Dim msg As String = String.Empty

        msg &= String.Format("Данни: {0} реда", actionData.Data.Count) & Environment.NewLine
        msg &= String.Format("Селектирани: {0} реда", actionData.SelectedRows.Count) & Environment.NewLine
        msg &= "Параметри:" & Environment.NewLine
        For Each prm As Parameter In actionData.Parameters
            msg &= String.Format("  {0}: {1}", prm.Prompt, prm.GetValue) & Environment.NewLine
        Next
        msg &= "Филтри:" & Environment.NewLine
        For Each pair In actionData.Filters
            msg &= String.Format("   {0}: {1}", pair.Key, pair.Value) & Environment.NewLine
        Next

        ' The NameBG prefix is applied to the selected rows before the question is asked, so the
        ' rows are changed whatever the answer.
        For Each row In actionData.SelectedRows
            row("NameBG") = "XXX " & row("NameBG")
        Next

        If MsgBox(msg, vbYesNo, "Refresh?") = vbYes Then
            Return True
        Else
            Return False
        End If
    End Function


End Class
