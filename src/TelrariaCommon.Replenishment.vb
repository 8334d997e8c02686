' Builds a replenishment report with one row per stocked entity: unit cost, stock on hand, yearly
' consumption, open purchase or manufacturing quantity, open sales demand, months of cover and an
' ABC-style category. One SQL query collects master data, last supplier, lead time and open sales
' demand. A first pass over its rows breaks manufactured demand down into raw materials. A second
' pass reads account balances and turnover for each entity and fills the result rows. Categories
' are then assigned over the finished table, and the table may be cut to items in stock. Option
' Compare Text makes the string flag checks case-insensitive, so "y" or "True" also match.
Option Compare Text

Imports Common
Imports RKbaseCommon
Imports CommonDAL
Imports RKbaseControlLib.ControlUtils
Imports RKbaseControlLib
Imports Renci.SshNet
Imports CsvHelper

Partial Public Class TelrariaCommon

    ''' <summary>
    ''' zeroInventory "Y" keeps rows without stock. adUnit "COM" or "MAN" narrows the account key
    ''' ranges. excludeAddMaterial and excludeObsolete act only when equal to "true". entity is an
    ''' EntityID prefix. internal180 sets turnover to zero for the listed suppliers. includeAll
    ''' keeps the Mins and Inst types and the members of entity group 119.
    ''' </summary>
    Public Shared Function GetReplenishmentData(ByVal endDate As Date, ByVal zeroInventory As String, ByVal expCenter As String, ByVal adUnit As String, ByVal entity As String,
                                                ByVal excludeAddMaterial As String, ByVal excludeObsolete As String,
                                                ByVal internal180 As Boolean, includeAll As Boolean) As DataTable
        Dim t As New DataTable
        Dim rt As New DataTable
        Dim invDR As DataRow
        Dim sql, accNum, accNumOLD, warehouse As String
        Dim dateFrom As Date
        Dim bal1, bal2 As Double
        Dim cpcr As Integer
        Dim lastSKUCategory As String
        ' A row whose consumption value is not above this threshold, once past the 95% band, sends
        ' the next row to category D instead of C.
        Const lastCPByVal As Double = 0.00001
        Dim showInvEntity As Boolean
        Dim processStep As Integer = 1
        If zeroInventory = "Y" Then showInvEntity = True Else showInvEntity = False
        ' The report period is the twelve months ending at the first of endDate's month.
        endDate = New Date(endDate.Year, endDate.Month, 1)
        dateFrom = New Date(endDate.Year - 1, endDate.Month, 1)  ' 16.04.2019 - промяна период --- 12.03.2019 - за да има стартов период за New Item
        ' Clamps the start date. For example, endDate 2018-06-01 would give 2017-06-01, which
        ' becomes 2018-01-01; the 151-day window is annualized later.
        dateFrom = IIf(dateFrom < "2018-01-01", "2018-01-01", dateFrom)
        rt.Columns.Add("EntityID", GetType(String))
        rt.Columns.Add("SupplierEntityCode", GetType(String))
        rt.Columns.Add("EntityDesc", GetType(String))
        rt.Columns.Add("SupplierID", GetType(String))
        rt.Columns.Add("CostPerUnit", GetType(Double))
        rt.Columns.Add("CurrentInventory", GetType(Double))
        rt.Columns.Add("Amount", GetType(Double))
        rt.Columns.Add("ConsumptionPerYear", GetType(Double))
        rt.Columns.Add("ConsumptionPerYearValue", GetType(Double))
        rt.Columns.Add("CurrentPOMfg", GetType(Double))
        rt.Columns.Add("CurrentSO", GetType(Double))
        rt.Columns.Add("MinLotQty", GetType(Double))
        rt.Columns.Add("LeadTime", GetType(Double))
        rt.Columns.Add("StatusFlag1", GetType(String))
        rt.Columns.Add("StatusFlag2", GetType(String))
        rt.Columns.Add("StatusFlag3", GetType(String))
        rt.Columns.Add("StatusFlag4", GetType(String))
        rt.Columns.Add("StatusFlag5", GetType(String))
        rt.Columns.Add("StatusFlag6", GetType(String))
        rt.Columns.Add("InventoryTurnover", GetType(Double))
        rt.Columns.Add("InventoryTurnoverCat", GetType(String))
        rt.Columns.Add("FirstTransactionDate", GetType(Date))
        rt.Columns.Add("FirstTransactionLotMasterID", GetType(Integer))
        rt.Columns.Add("LastTransactionDate", GetType(Date))
        rt.Columns.Add("LastTransactionLotMasterID", GetType(Integer))
        rt.Columns.Add("SKUCategory", GetType(String))
        rt.Columns.Add("ConsumptionPerYearPct", GetType(Double))
        rt.Columns.Add("MinimumLotSize", GetType(Double))
        rt.Columns.Add("Leadtime", GetType(Double))
        rt.Columns.Add("ProductGroupName", GetType(String))
        rt.Columns.Add("Entity", GetType(String))
        rt.Columns.Add("Warehouse", GetType(String))
        ' @PARAM0 is the period end, @PARAM1 the exp center and @PARAM2 the entity prefix. The
        ' supplier comes from the most recent supplier invoice. With no invoice, SupplierID2 is 0
        ' and the entity counts as internal production, which picks the manufacturing lead time,
        ' the expected quantity and the "Manufacture" Flag4. CurrSO sums open, approved
        ' sales-order release balances due by @PARAM0, spread over the component tree.
        sql = "select v1.EntityID, 
(SELECT TOP 1 Name FROM ProductGroup WHERE ID=exact.GetEntityProductGroup('Comp', v1.EntityID)) AS ProductGroupName, 
v1.EntityType, v1.EntityDesc, v1.EntityAccKey, isnull(v2.SupplierID,0) as SupplierID2,
case when isnull(v2.SupplierID, 0)=0 then 'Telraria internal production' else dbo.Transliterate(ISNULL(p.PartnerNameOriginal, p.PartnerName)) end as SupplierID ,isnull(v2.VendorCode,v1.EntityID) as VendorCode,
case when v2.SupplierID is not NULL then exact.fStandardLeadTimeSupplier(v1.EntityID,v2.SupplierID) 
else exact.fStandardLeadTime(v1.EntityID,v1.EntityType) end as LeadTime,
case when exact.fIsNewEntityToDate(v1.EntityID, @PARAM0)=1 then 'Y' else 'N' end as IsNewEntity,
case when v2.SupplierID is not NULL then
isnull(exact.fGetPOExpectedQtyUpToDate(v1.EntityID,v1.EntityType,@PARAM0),0)
else isnull(exact.fGetMfgExpectedQtyUpToDate(v1.EntityID,@PARAM0),0) end as CurrPOMfg,
isnull(v5.BalQty,0) as CurrSO, case when v2.SupplierID is not NULL then 'Purchase' else 'Manufacture' end as Flag4,
case v1.EntityType when 'Comp' THEN
	isnull((select case [Status] when '0' then 'Active' when '1' then 'Active' else 'Obsolete' end from exact.Component where ID=v1.EntityID),'Obsolete')
when 'Matl' then
	isnull((select case when isnull(Obsolete,0)=1 then 'Obsolete' else 'Active' end from exact.Materials where MaterialCode=v1.EntityID),'Obsolete') 
ELSE
	'Active'
end as ActiveStatus,
case v1.EntityType when 'Comp' THEN
CASE WHEN EXISTS (SELECT * FROM ComponentStructure cs WHERE cs.ChildID=v1.EntityID) THEN 1 ELSE 0 END
ELSE 0 END AS IsRoot,
f.LotMasterID AS FirstTransactionLotMasterID, f.Date FirstTransactionDate,fm.LotMasterID AS LastTransactionLotMasterID, fm.LastDate AS LastTransactionDate
from (select distinct l.EntityID, l.EntityType, e.Description as EntityDesc, e.EntityAccKey from exact.LotMaster l 
left join vEntities e on e.ID=l.EntityID
where exact.fMatchExpCenter(@PARAM1, e.IsLion)=1
group by l.EntityID, l.EntityType,e.Description, e.EntityAccKey) v1
OUTER APPLY (SELECT TOP 1 wo.Date, wo.LotMasterID FROM WarehouseOperations wo
JOIN LotMaster lm on lm.LotMasterID=wo.LotMasterID
where lm.EntityID = v1.EntityID
ORDER BY wo.Date) f
OUTER APPLY (SELECT TOP 1 wo.Date AS LastDate, wo.LotMasterID FROM WarehouseOperations wo
JOIN LotMaster lm on lm.LotMasterID=wo.LotMasterID
where lm.EntityID = v1.EntityID
ORDER BY wo.Date DESC) fm
left join (select v4.ComponentID, sum(v4.Qty) as BalQty from 
(select d.ComponentID,d.Status, r.*,(r.ReleaseQty-isnull(exact.fShipQty(r.SalesOrderReleaseID),0)) as BalQty 
from exact.SalesOrderRelease r,exact.SalesOrderDetail d,exact.SalesOrderHeader h
where r.SalesOrderDetailID=d.SalesOrderDetailID AND d.SalesOrderHeaderID=h.SalesOrderHeaderID AND h.SecurityStatus='APPR' AND h.OrderStatus='OPEN' and d.Status='Open'
and isnull(r.ProductDate,r.DueDate)<=@PARAM0) v3 
outer apply exact.fGetComponentTreeGrouped(v3.ComponentID, v3.BalQty) v4
group by v4.ComponentID) v5 on v1.EntityID=v5.ComponentID
outer apply  (SELECT top 1 m.SupplierID, es.VendorCode FROM SupplierInvoiceMaster m
JOIN SupplierInvoiceDetail d on d.SupplierInvoiceID=m.SupplierInvoiceID
LEFT JOIN EntityToSupplier es on es.EntityID=d.EntityID and es.SupplierID=m.SupplierID
WHERE d.EntityID=v1.EntityID
ORDER BY m.InvoiceDate DESC) v2
left join Partners p on p.PartnersID=v2.SupplierID 
LEFT JOIN AccountMaster am ON v1.EntityAccKey=am.AccountKey AND am.Year=DATEPART(YEAR, @PARAM0)
WHERE 
v1.EntityAccKey not like '60%'
AND isnull(am.Property1, '')<>'64200'
"
        ' Without includeAll, the Mins and Inst types and the members of entity group 119 are
        ' dropped.
        If Not includeAll Then
            sql += "AND v1.EntityType NOT IN ('Mins', 'Inst') 
AND v1.EntityID NOT IN (SELECT ComponentID FROM dbo.EntityGroupComponents(119, NULL))
"
        End If
        ' COM keeps only the listed stock account prefixes; MAN keeps the rest, except 304
        ' accounts that are not 3041.
        If adUnit = "COM" Then
            sql &= " AND (v1.EntityAccKey LIKE '3040%' OR v1.EntityAccKey LIKE '3022%' OR v1.EntityAccKey LIKE '3032%')
"
        ElseIf adUnit = "MAN" Then
            sql &= " AND (v1.EntityAccKey NOT LIKE '304%' OR v1.EntityAccKey LIKE '3041%') AND v1.EntityAccKey NOT LIKE '3022%' AND v1.EntityAccKey NOT LIKE '3032%'
"
        End If
        If excludeAddMaterial = "true" Then
            sql += Environment.NewLine
            sql += " AND (v1.EntityAccKey not like '3020-06%' AND v1.EntityAccKey not like '3021-06%' AND v1.EntityAccKey not like '3020-08%' AND v1.EntityAccKey not like '3021-08%') "
        End If
        If excludeObsolete = "true" Then
            sql += Environment.NewLine
            ' This repeats the ActiveStatus expression from the select list; the two must change
            ' together to stay consistent.
            sql += "AND (case v1.EntityType when 'Comp' THEN
	isnull((select case [Status] when '0' then 'Active' when '1' then 'Active' else 'Obsolete' end from exact.Component where ID=v1.EntityID),'Obsolete')
when 'Matl' then
	isnull((select case when isnull(Obsolete,0)=1 then 'Obsolete' else 'Active' end from exact.Materials where MaterialCode=v1.EntityID),'Obsolete') 
ELSE
	'Active'
end)='Active'"
        End If
        If Not String.IsNullOrEmpty(entity) Then
            sql &= " AND v1.EntityID like @PARAM2 + '%'"
        End If

        ' Appended last because every optional filter must come before ORDER BY.
        sql &= " order by v1.EntityID"

        ShowProgress("Обработка на данните. Моля изчакайте...", 1, cpcr)
        Dim so As New Dictionary(Of String, Double)
        ' Parameters bind in order to @PARAM0..@PARAM2. endDate plus 28 days never leaves
        ' endDate's year, so the AccountMaster year join matches endDate.Year. A Nothing entity is
        ' sent as an empty string.
        t = GlobalMSSqlHelper.LoadDataTable(sql, False, endDate.AddDays(28), expCenter, If(entity, String.Empty))

        Dim rawMatl As DataTable
        Dim rd As DataView
        ' This pass must finish before the second one, which looks up raw-material demand for any
        ' entity, including ones sorted earlier.
        For Each dr As DataRow In t.Rows
            cpcr += 1
            If cpcr Mod 100 = 0 Then ShowProgress("Обработка на данните, стъпка 1. Моля изчакайте...", t.Rows.Count, cpcr)
            ' For internally made items with open demand, GetCompRawMatl2 breaks the quantity into
            ' component quantities. These are summed per EntityID across all parent items.
            If GetInt(dr("SupplierID2")) = 0 And GetDbl(dr("CurrSO")) > 0.001 Then
                rawMatl = GetCompRawMatl2(GetStr(dr("EntityID")), GetDbl(dr("CurrSO")))
                For Each r As DataRow In rawMatl.Rows
                    If so.ContainsKey(GetStr(r("EntityID"))) Then
                        so(GetStr(r("EntityID"))) += GetDbl(r("Qty"))
                    Else
                        so.Add(GetStr(r("EntityID")), GetDbl(r("Qty")))
                    End If
                Next
            End If
        Next
        cpcr = 0
        For Each dr As DataRow In t.Rows
            cpcr += 1
            If cpcr Mod 100 = 0 Then ShowProgress("Обработка на данните, стъпка 2. Моля изчакайте...", t.Rows.Count, cpcr)
            accNum = GetStr(dr("EntityAccKey"))
            ' Property1 for the endDate year, shown as StatusFlag6. It is queried before the
            ' empty-account check below.
            accNumOLD = GetStr(GlobalMSSqlHelper.ExecuteScalar("SELECT TOP 1 am.Property1 FROM AccountMaster am WHERE am.AccountKey=@PARAM0 AND am.Year=@PARAM1", accNum, endDate.Year))
            ' Entities without an account key produce no row.
            If accNum = vbNullString Then Continue For
            ' bal1 and bal2 come back by reference. Their ratio gives the unit cost and bal2 alone
            ' the stock quantity.
            Call AccountDAL.AccountSaldo(accNum, GetStr(dr("EntityID")), endDate, bal1, bal2, False, 1)
            invDR = rt.NewRow

            invDR("EntityID") = dr("EntityID")
            invDR("SupplierEntityCode") = dr("VendorCode")
            invDR("EntityDesc") = dr("EntityDesc")
            invDR("SupplierID") = dr("SupplierID")

            ' The small threshold avoids dividing by zero or near-zero stock; zero or negative
            ' stock is shown as 0 cost and 0 quantity.
            If bal2 > 0.001 Then
                invDR("CostPerUnit") = ExternalFunc.afRound(bal1 / bal2, 4)
                invDR("CurrentInventory") = ExternalFunc.afRound(bal2, 2)
            Else
                invDR("CostPerUnit") = 0
                invDR("CurrentInventory") = 0
            End If
            ' Overwrites bal1 and bal2 with credit turnover from dateFrom to endDate; bal2 is then
            ' used as the consumed quantity.
            Call AccountDAL.AccountOborot(accNum, GetStr(dr("EntityID")), dateFrom, endDate, bal1, bal2, processStep, AccountHelper.CreditStr, Nothing)

            ' A full 365- or 366-day window leaves bal2 unchanged. A clamped 151-day window with
            ' bal2 = 100 gives 100*365/151 = 241.72.
            If (endDate - dateFrom).TotalDays = 366 Then
                invDR("ConsumptionPerYear") = ExternalFunc.afRound((bal2 * 366) / (endDate - dateFrom).TotalDays, 2)
            Else
                invDR("ConsumptionPerYear") = ExternalFunc.afRound((bal2 * 365) / (endDate - dateFrom).TotalDays, 2)
            End If


            invDR("CurrentPOMfg") = dr("CurrPOMfg")
            ' Demand is the entity's own open sales quantity plus the raw-material demand pushed
            ' down from manufactured parents in the first pass.
            If so.ContainsKey(dr("EntityID")) Then
                invDR("CurrentSO") = so(dr("EntityID")) + GetDbl(dr("CurrSO"))
            Else
                invDR("CurrentSO") = GetDbl(dr("CurrSO"))
            End If

            ' Purchased items get a minimum lot of 1; manufactured items take the first element
            ' returned by GetMinMaxQty.
            If GetInt(dr("SupplierID2")) <> 0 Then
                invDR("MinLotQty") = 1
            Else
                invDR("MinLotQty") = GetMinMaxQty(GetStr(dr("EntityID")))(0)
            End If

            invDR("LeadTime") = dr("LeadTime")

            ' Marked obsolete only when there was no consumption in the period and the entity is
            ' not new.
            If GetDbl(invDR("ConsumptionPerYear")) = 0 AndAlso GetStr(dr("IsNewEntity")) = "N" Then
                invDR("StatusFlag1") = "Obsolete"
            Else
                invDR("StatusFlag1") = "Active"
            End If

            invDR("ProductGroupName") = dr("ProductGroupName")

            invDR("StatusFlag2") = dr("EntityType")
            invDR("StatusFlag3") = dr("IsNewEntity")
            invDR("StatusFlag4") = dr("Flag4")
            invDR("StatusFlag5") = accNum
            invDR("StatusFlag6") = accNumOLD
            If dr.IsNull("FirstTransactionDate") Then
                ' 2010-01-01 lies before any possible dateFrom, so entities with no warehouse
                ' operation are never put in category N.
                invDR("FirstTransactionDate") = New Date(2010, 1, 1)
            Else
                invDR("FirstTransactionDate") = GetDate(dr("FirstTransactionDate")).Date
            End If

            invDR("FirstTransactionLotMasterID") = dr("FirstTransactionLotMasterID")
            invDR("LastTransactionDate") = dr("LastTransactionDate")
            invDR("LastTransactionLotMasterID") = dr("LastTransactionLotMasterID")
            invDR("Entity") = "AABG"

            warehouse = GetStr(GlobalMSSqlHelper.ExecuteScalar("SELECT dbo.concat(DISTINCT wm.WarehouseName, '; ') FROM LotMaster lm
JOIN WarehouseMaster wm ON wm.WarehouseMasterID=lm.WarehouseMasterID
WHERE EntityID=@PARAM0 AND ISNULL(Closed, '0')='0'", invDR("EntityID")))
            ' Fallback name used when no open lot exists in any warehouse.
            If String.IsNullOrEmpty(warehouse) Then warehouse = "Участък"
            invDR("Warehouse") = warehouse
            ' b is stock on hand, k is monthly consumption and s is open sales demand, all in
            ' quantity.
            Dim b As Double = GetDbl(invDR("CurrentInventory"))
            Dim k As Double = GetDbl(invDR("ConsumptionPerYear")) / 12
            Dim s As Double = GetDbl(invDR("CurrentSO"))

            ' New entities get 0, as do entities of the listed suppliers when internal180 is set
            ' (0 is internal production). A value of 0 lands in category "0".
            If GetStr(dr("IsNewEntity")) = "Y" OrElse (internal180 AndAlso InList(GetInt(dr("SupplierID2")), 0, 3197, 4376)) Then
                invDR("InventoryTurnover") = 0
            Else
                If k + s = 0 Then
                    invDR("InventoryTurnover") = DBNull.Value
                Else
                    ' Months of cover. For example, b = 120 and yearly consumption 240 give k =
                    ' 20; with s = 10 the result is 120/30 = 4, which is category "0".
                    invDR("InventoryTurnover") = b / (k + s)
                End If
            End If


            ' Bands are <6 "0", <12 "1", <24 "2", <36 "3" and <60 "4". At 60 or above, or with no
            ' value, the row gets "5" if it has consumption, otherwise "6". Negative values also
            ' fall in "0".
            If invDR.IsNull("InventoryTurnover") Then
                If GetDbl(invDR("ConsumptionPerYear")) > 0 Then
                    invDR("InventoryTurnoverCat") = "5"
                Else
                    invDR("InventoryTurnoverCat") = "6"
                End If
            Else
                If GetDbl(invDR("InventoryTurnover")) < 6 Then
                    invDR("InventoryTurnoverCat") = "0"
                ElseIf GetDbl(invDR("InventoryTurnover")) < 12 Then
                    invDR("InventoryTurnoverCat") = "1"
                ElseIf GetDbl(invDR("InventoryTurnover")) < 24 Then
                    invDR("InventoryTurnoverCat") = "2"
                ElseIf GetDbl(invDR("InventoryTurnover")) < 36 Then
                    invDR("InventoryTurnoverCat") = "3"
                ElseIf GetDbl(invDR("InventoryTurnover")) < 60 Then
                    invDR("InventoryTurnoverCat") = "4"
                Else
                    If GetDbl(invDR("ConsumptionPerYear")) > 0 Then
                        invDR("InventoryTurnoverCat") = "5"
                    Else
                        invDR("InventoryTurnoverCat") = "6"
                    End If
                End If
            End If
            invDR("Amount") = GetDbl(invDR("CostPerUnit")) * GetDbl(invDR("CurrentInventory"))
            invDR("ConsumptionPerYearValue") = GetDbl(invDR("CostPerUnit")) * GetDbl(invDR("ConsumptionPerYear"))
            rt.Rows.Add(invDR)
        Next
        ' Sum of the non-negative consumption values. It is the denominator for the percentage and
        ' for the 80% and 95% cumulative limits.
        Dim tsum As Double = GetDbl(rt.Compute("SUM(ConsumptionPerYearValue)", "isnull(ConsumptionPerYearValue,0)>=0"))

        Dim cumsumCPByVal As Double = 0
        ' Sorted by descending value so that the largest consumers are ranked first.
        rd = New DataView(rt, "", "ConsumptionPerYearValue DESC", DataViewRowState.CurrentRows)
        lastSKUCategory = "A"
        For Each drv As DataRowView In rd
            If GetDbl(drv("ConsumptionPerYearValue")) < 0D Then Continue For
            drv("ConsumptionPerYearPct") = GetDbl(drv("ConsumptionPerYearValue")) / tsum
            ' New items get N but still add to the cumulative sum below, which moves the bands for
            ' the rows after them.
            If GetDate(drv("FirstTransactionDate")) > dateFrom Then
                drv.Row("SKUCategory") = "N"
            Else
                ' The category comes from the cumulative sum before this row, so the row that
                ' crosses a limit keeps the earlier band. With tsum 100 and values 50, 25, 15, 10
                ' the categories are A, A, A, B.
                drv.Row("SKUCategory") = lastSKUCategory
            End If
            ' cumsum и SKUCategory
            cumsumCPByVal += GetDbl(drv("ConsumptionPerYearValue"))
            ' Up to 80% of the total gives A, below 95% gives B, and after that C or D depending
            ' on lastCPByVal. The result applies to the next row.
            If cumsumCPByVal <= 0.8 * tsum Then
                lastSKUCategory = "A"
            ElseIf cumsumCPByVal > 0.8 * tsum AndAlso cumsumCPByVal < 0.95 * tsum Then
                lastSKUCategory = "B"
            ElseIf GetDbl(drv("ConsumptionPerYearValue")) > lastCPByVal Then
                lastSKUCategory = "C"
            Else
                lastSKUCategory = "D"
            End If
        Next

        ' Percentages and categories were computed over all rows, so rows without stock still
        ' count toward them even when filtered out here.
        If showInvEntity Then
            Return rt
        Else
            rd = New DataView(rt, "CurrentInventory>0", String.Empty, DataViewRowState.CurrentRows)
            Return rd.ToTable
        End If
    End Function

End Class
