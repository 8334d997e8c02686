' Adds shared helpers that close customer and supplier receipt protocols once their claimed
' quantities are used up, refresh the warehouse status of cash sales, and estimate material and
' labor cost for open sales-order releases. The two estimate methods start from the same component
' query, either for one order or for a production-date window. Each component is then exploded
' through CommonDAL.GetCompRawMatl. Material quantities are summed per entity and costed by the
' weighted price of the month of the entity's last GL transaction up to startDate, while labor pay
' is summed per component. Option Compare Text makes the = string tests below case-insensitive, so
' "sale" matches "SALE".
Option Compare Text
Imports System.Data.SqlClient
Imports CsvHelper
Imports CsvHelper.Configuration.Attributes
Imports CsvHelper.Configuration
Imports RKbaseCommon

Partial Public Class TelrariaCommon

#Region "RecProtocolSales"
	''' <summary>
	''' Sums claimed quantity minus quantity already taken by warehouse requests over the protocol's
	''' detail lines that have no credit memo. max(ClaimedQty) is used because the left join repeats
	''' a detail row once per request. For example, a claim of 10 with requests of 4 and 6 gives 0,
	''' so the protocol closes.
	''' </summary>
	Public Shared Sub SetRecProtocolCustomerStatus(ByVal RecProtocolCustomerID As Integer)
		Dim sql As String = "select sum(v.q) from (select (isnull(max(r.ClaimedQty),0)-isnull(sum(d.Qty),0)) as q from exact.RecProtocolCustDetail r 
            left join exact.WarehouseRequestDetail d on r.ID=d.RecProtocolCustDetailID 
            where r.RecProtocolCustomerID=@PARAM0 and r.CreditMemoID is null group by r.ID) v"
		Dim Qty As Double = CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, RecProtocolCustomerID))
		' The 0.00001 tolerance absorbs floating-point rounding. Only an Approved protocol becomes
		' Closed, so a repeat call leaves a closed one unchanged.
		If Qty <= 0.00001 Then
			MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update RecProtocolCustomer set Status='Closed' where Status='Approved' and ID=@PARAM0", RecProtocolCustomerID)
		End If
	End Sub
	''' <summary>
	''' Unlike the customer variant, this filters on r.ID itself, so it checks that single
	''' RecProtocolSupplier row against its ReceiptToRelease quantities.
	''' </summary>
	Public Shared Sub SetRecProtocolSupplierStatus(ByVal RecProtocolSupplierID As Integer)
		Dim sql As String = "select sum(v.q) from (select (isnull(max(r.ClaimedQty),0)-isnull(sum(d.Qty),0)) as q from exact.RecProtocolSupplier r 
            left join exact.ReceiptToRelease d on r.ID=d.RecProtocolSupplierID 
            where r.ID=@PARAM0 and r.CreditMemoSupplierID is null group by r.ID) v"
		Dim Qty As Double = CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, RecProtocolSupplierID))
		If Qty <= 0.00001 Then
			MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update RecProtocolSupplier set Status='Closed' where Status='Approved' and ID=@PARAM0", RecProtocolSupplierID)
		End If
	End Sub
#End Region

#Region "Warehousing"
	''' <summary>
	''' Convenience overload that runs the update through the global helper.
	''' </summary>
	Public Shared Sub SetCashSalesWarehouseStatus(ID As Integer, Optional CashSalesType As String = "SALE")

		SetCashSalesWarehouseStatus(MSSqlHelper.GlobalMSSqlHelper, ID, CashSalesType)
	End Sub
	''' <summary>
	''' Takes the helper explicitly so callers can run the update on a connection other than the
	''' global one.
	''' </summary>
	Public Shared Sub SetCashSalesWarehouseStatus(sqlHelper As MSSqlHelper, ID As Integer, Optional CashSalesType As String = "SALE")
		Dim sql As String = ""
		' For SALE, exact.fGetCashSalesWrhStatus returning 0 gives CLOSE and any other value gives
		' OPEN; REVERSE always sets CLOSE. Rows marked CLOSEUSR are never overwritten in either
		' case.
		If CashSalesType = "SALE" Then
			sql = "update CashSales set WarehouseStatus=case exact.fGetCashSalesWrhStatus(ID) when 0 then 'CLOSE' else 'OPEN' end 
            where isnull(WarehouseStatus,'')<>'CLOSEUSR'and ID=@PARAM0"
		ElseIf CashSalesType = "REVERSE" Then
			sql = "update CashSales set WarehouseStatus='CLOSE' where isnull(WarehouseStatus,'')<>'CLOSEUSR'and ID=@PARAM0"
		End If
		sqlHelper.ExecuteNonQuery(sql, ID)
	End Sub
#End Region
	''' <summary>
	''' Returns one row per raw material, with quantities summed across all selected components.
	''' </summary>
	Public Shared Function DMEstimate(startDate As Date, endDate As Date, componentID As String, salesOrderHeaderID As Integer?) As DataTable
		Return DMEstimateInternal(False, startDate, endDate, componentID, salesOrderHeaderID)
	End Function
	''' <summary>
	''' Returns one row per component and raw-material pair, with that pair's cost.
	''' </summary>
	Public Shared Function DMEstimateDetailed(startDate As Date, endDate As Date, componentID As String, salesOrderHeaderID As Integer?) As DataTable
		Return DMEstimateInternal(True, startDate, endDate, componentID, salesOrderHeaderID)
	End Function

	Public Shared Function DMEstimateInternal(isDetailed As Boolean, startDate As Date, endDate As Date, componentID As String, salesOrderHeaderID As Integer?) As DataTable
		Dim sql As String
		Dim where As String
		If salesOrderHeaderID.HasValue Then
			where = "sod.SalesOrderHeaderID=@PARAM3"
		Else
			where = "sor.ProductDate >= @PARAM0 
AND sor.ProductDate <= @PARAM1
AND (ISNULL(@PARAM2,'')='' OR sod.ComponentID LIKE @PARAM2 + '%')
AND sod.[Status]<>'CLOSEUSR'
AND soh.OrderStatus = 'OPEN' 
AND soh.SecurityStatus = 'APPR' 
AND ISNULL(soh.InternalOrder,0)=0"
		End If
		' Sales are converted with the currency rate at the order date. Components with a
		' SupplierID, entities whose account key starts with 304 and entities of type Mats are
		' left out.
		sql = String.Format("SELECT c.ID, c.Description, SUM(sor.ReleaseQty) AS Qty, c.SupplierID,
SUM(sor.ReleaseQty * sod.UnitPrice * exact.fGetCurencyRate(soh.CurrencyID, soh.OrderDate)) SalesAmount FROM SalesOrderHeader soh
JOIN SalesOrderDetail sod ON sod.SalesOrderHeaderID=soh.SalesOrderHeaderID
JOIN SalesOrderRelease sor ON sor.SalesOrderDetailID=sod.SalesOrderDetailID
JOIN Component c ON c.ID=sod.ComponentID
LEFT JOIN vEntities ent on ent.ID=sod.ComponentID
WHERE 
{0}
AND ent.EntityAccKey NOT LIKE '304%' AND ent.EntityType<>'Mats'
AND c.SupplierID IS NULL
GROUP BY c.ID, c.Description, c.SupplierID
", where)

		Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, startDate, endDate, componentID, salesOrderHeaderID)

		Dim dtRawMaterials As DataTable
		Dim rawData As DataSet
		Dim dictRawMaterials As New Dictionary(Of String, Double)
		Dim stepNumber As Integer

		' Total sales of all selected components; it is written into the TotalSales column of
		' every aggregated row.
		Dim dblTotalSalesAmount As Double = CommonRes.GetDbl(dt.Compute("SUM(SalesAmount)", String.Empty))
		Dim resultDetailed As New DataTable("DetailedResult")
		resultDetailed.Columns.Add("ComponentID", GetType(String))
		resultDetailed.Columns.Add("ComponentQty", GetType(String))
		resultDetailed.Columns.Add("SalesAmount", GetType(Double))
		resultDetailed.Columns.Add("ComponentDescription", GetType(String))
		resultDetailed.Columns.Add("EntityID", GetType(String))
		resultDetailed.Columns.Add("Description", GetType(String))
		resultDetailed.Columns.Add("Qty", GetType(Double))
		resultDetailed.Columns.Add("UnitCode", GetType(String))
		resultDetailed.Columns.Add("UnitCost", GetType(Double))
		resultDetailed.Columns.Add("Amount", GetType(Double))
		For Each componentRow As DataRow In dt.Rows
			ShowProgress("Изчисляване на необходимите материали...", dt.Rows.Count, stepNumber)
			stepNumber += 1
			' The final False argument selects the material explosion; LaborEstimateInternal
			' passes True and reads the Labor table instead.
			rawData = CommonDAL.GetCompRawMatl(CommonRes.GetStr(componentRow("ID")), CommonRes.GetDbl(componentRow("Qty")), True, False)
			dtRawMaterials = rawData.Tables("RawMaterial")
			For Each rawMaterialRow As DataRow In dtRawMaterials.Rows
				' Skips the row that represents the component itself, so only its inputs are
				' counted.
				If (CommonRes.GetStr(rawMaterialRow("EntityID")) = CommonRes.GetStr(componentRow("ID"))) Then
					Continue For
				End If
				' Accumulates quantity per material across components. For example, component A
				' needing 2 of M and component B needing 3 of M gives M = 5. The dictionary key
				' match is case-sensitive, unlike the = test above.
				If dictRawMaterials.ContainsKey(CommonRes.GetStr(rawMaterialRow("EntityID"))) Then
					dictRawMaterials(CommonRes.GetStr(rawMaterialRow("EntityID"))) += CommonRes.GetDbl(rawMaterialRow("Qty"))
				Else
					dictRawMaterials.Add(CommonRes.GetStr(rawMaterialRow("EntityID")), CommonRes.GetDbl(rawMaterialRow("Qty")))
				End If
				Dim newDetailedRow As DataRow = resultDetailed.NewRow()
				newDetailedRow("ComponentID") = componentRow("ID")
				newDetailedRow("ComponentQty") = componentRow("Qty")
				newDetailedRow("ComponentDescription") = componentRow("Description")
				newDetailedRow("SalesAmount") = componentRow("SalesAmount")
				newDetailedRow("EntityID") = rawMaterialRow("EntityID")
				newDetailedRow("Description") = rawMaterialRow("EntityDesc")
				newDetailedRow("Qty") = rawMaterialRow("Qty")
				newDetailedRow("UnitCode") = rawMaterialRow("UnitCode")
				resultDetailed.Rows.Add(newDetailedRow)
			Next
		Next
		Dim result As New DataTable("Result")
		result.Columns.Add("EntityID", GetType(String))
		result.Columns.Add("Description", GetType(String))
		result.Columns.Add("Qty", GetType(Double))
		result.Columns.Add("UnitCode", GetType(String))
		result.Columns.Add("UnitCost", GetType(Double))
		result.Columns.Add("Amount", GetType(Double))
		result.Columns.Add("TotalSales", GetType(Double))
		' For one material this returns its summed quantity as Qty, the date of its latest GL
		' journal on or before startDate, and its account key as of startDate. A material with no
		' Component row yields no row.
		sql = "SELECT ID, Description, UnitCode, @PARAM1 AS Qty, (SELECT TOP 1 h.Date FROM GLJournalDetail d
JOIN GLJournalHeader h ON d.GLJournalHeaderID=h.ID
WHERE d.EntityID=@PARAM0 
AND h.Date <= @PARAM2
ORDER BY h.Date DESC) AS LastTransaction,
exact.fGetEntityAccKeyByDate(ID, @PARAM2) AccKey
FROM Component WHERE ID=@PARAM0"
		For Each kvp As KeyValuePair(Of String, Double) In dictRawMaterials
			' One query per material; result gets its rows from these calls.
			MSSqlHelper.GlobalMSSqlHelper.FillDataTable(result, sql, False, kvp.Key, kvp.Value, startDate)
		Next
		' The first loop's counter started at 0; this one restarts at 1.
		stepNumber = 1
		For Each rawMaterialRow As DataRow In result.Rows
			ShowProgress("Остойностяване...", result.Rows.Count, stepNumber)
			stepNumber += 1
			rawMaterialRow("TotalSales") = dblTotalSalesAmount
			' The unit cost is the weighted price over the calendar month of the last transaction.
			' A transaction on the 17th gives the range from the 1st to that month's last day,
			' because AddMonths(1).AddDays(-1) handles months of any length. Without a
			' transaction, UnitCost and Amount stay null.
			If Not rawMaterialRow.IsNull("LastTransaction") Then
				Dim dtLastTran As Date = CommonRes.GetDate(rawMaterialRow("LastTransaction"))
				Dim dtPricePeriodBegin As New Date(dtLastTran.Year, dtLastTran.Month, 1)
				Dim dtPricePeriodEnd As Date = dtPricePeriodBegin.AddMonths(1).AddDays(-1)
				' Continue For also skips copying to the detailed rows below, so that material's
				' detail rows keep no cost.
				If String.IsNullOrEmpty(CommonRes.GetStr(rawMaterialRow("AccKey"))) Then
					Continue For
				End If
				rawMaterialRow("UnitCost") = AccountDAL.WeightedPricePeriod(MSSqlHelper.GlobalMSSqlHelper, CommonRes.GetStr(rawMaterialRow("AccKey")), CommonRes.GetStr(rawMaterialRow("ID")), dtPricePeriodBegin, dtPricePeriodEnd, 1)
				rawMaterialRow("Amount") = CommonRes.GetDbl(rawMaterialRow("UnitCost")) * CommonRes.GetDbl(rawMaterialRow("Qty"))
			End If
			' Single quotes are doubled so IDs containing them still form a valid Select filter.
			' Each detail row's Amount uses its own per-component Qty, not the summed one.
			Dim compRows() As DataRow = resultDetailed.Select(String.Format("EntityID='{0}'", CommonRes.GetStr(rawMaterialRow("ID")).Replace("'", "''")))
			For Each detailRow As DataRow In compRows
				detailRow("UnitCost") = rawMaterialRow("UnitCost")
				detailRow("Amount") = CommonRes.GetDbl(detailRow("UnitCost")) * CommonRes.GetDbl(detailRow("Qty"))
			Next
		Next

		' Both tables are always built; the flag only chooses which one is returned.
		If isDetailed Then
			Return resultDetailed
		Else
			Return result
		End If
	End Function

	Public Shared Function LaborEstimate(startDate As Date, endDate As Date, componentID As String, salesOrderHeaderID As Integer?) As DataTable
		Return LaborEstimateInternal(False, startDate, endDate, componentID, salesOrderHeaderID)
	End Function
	''' <summary>
	''' Uses the same component selection as DMEstimateInternal but returns one labor row per
	''' component.
	''' </summary>
	Public Shared Function LaborEstimateInternal(isDetailed As Boolean, startDate As Date, endDate As Date, componentID As String, salesOrderHeaderID As Integer?) As DataTable
		Dim sql As String
		Dim where As String
		If salesOrderHeaderID.HasValue Then
			where = "sod.SalesOrderHeaderID=@PARAM3"
		Else
			where = "sor.ProductDate >= @PARAM0 
AND sor.ProductDate <= @PARAM1
AND (ISNULL(@PARAM2,'')='' OR sod.ComponentID LIKE @PARAM2 + '%')
AND sod.[Status]<>'CLOSEUSR'
AND soh.OrderStatus = 'OPEN' 
AND soh.SecurityStatus = 'APPR' 
AND ISNULL(soh.InternalOrder,0)=0"
		End If
		sql = String.Format("SELECT c.ID, c.Description, SUM(sor.ReleaseQty) AS Qty, c.SupplierID,
SUM(sor.ReleaseQty * sod.UnitPrice * exact.fGetCurencyRate(soh.CurrencyID, soh.OrderDate)) SalesAmount FROM SalesOrderHeader soh
JOIN SalesOrderDetail sod ON sod.SalesOrderHeaderID=soh.SalesOrderHeaderID
JOIN SalesOrderRelease sor ON sor.SalesOrderDetailID=sod.SalesOrderDetailID
JOIN Component c ON c.ID=sod.ComponentID
LEFT JOIN vEntities ent on ent.ID=sod.ComponentID
WHERE 
{0}
AND ent.EntityAccKey NOT LIKE '304%' AND ent.EntityType<>'Mats'
AND c.SupplierID IS NULL
GROUP BY c.ID, c.Description, c.SupplierID
", where)

		Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, startDate, endDate, componentID, salesOrderHeaderID)

		Dim dtRawMaterials As DataTable
		Dim rawData As DataSet
		Dim dictRawMaterials As New Dictionary(Of String, Double)
		Dim stepNumber As Integer

		Dim dblTotalSalesAmount As Double = CommonRes.GetDbl(dt.Compute("SUM(SalesAmount)", String.Empty))
		Dim result As New DataTable("Result")
		result.Columns.Add("ComponentID", GetType(String))
		result.Columns.Add("Qty", GetType(Double))
		result.Columns.Add("ProcessPay", GetType(Double))
		result.Columns.Add("SetupPay", GetType(Double))
		result.Columns.Add("TotalPay", GetType(Double))
		For Each componentRow As DataRow In dt.Rows
			ShowProgress("Изчисляване на необходимите материали...", dt.Rows.Count, stepNumber)
			stepNumber += 1
			' The final True argument makes the explosion produce the Labor table read on the next
			' line.
			rawData = CommonDAL.GetCompRawMatl(CommonRes.GetStr(componentRow("ID")), CommonRes.GetDbl(componentRow("Qty")), True, True)
			dtRawMaterials = rawData.Tables("Labor")
			Dim newRow As DataRow = result.NewRow()
			Dim dblSetupPay, dblProcessPay As Double
			dblSetupPay = 0
			dblProcessPay = 0
			' Pay is summed over the component's labor rows. For example, setup 20 and 30 with
			' process 100 gives SetupPay 50, ProcessPay 100 and TotalPay 150.
			For Each laborRow As DataRow In dtRawMaterials.Rows
				dblSetupPay += CommonRes.GetDbl(laborRow("SetupPay"))
				dblProcessPay += CommonRes.GetDbl(laborRow("ProcessPay"))
			Next
			newRow("ComponentID") = componentRow("ID")
			newRow("Qty") = componentRow("Qty")
			newRow("ProcessPay") = dblProcessPay
			newRow("SetupPay") = dblSetupPay
			' "TotalPAy" still resolves to the TotalPay column, because DataColumnCollection name
			' lookup falls back to a case-insensitive match.
			newRow("TotalPAy") = dblSetupPay + dblProcessPay
			result.Rows.Add(newRow)
		Next
		Return result
	End Function

#Region "Replenishment"
	''' <summary>
	''' Forwards to the overload that takes a ninth argument, passing False for it.
	''' </summary>
	Public Shared Function GetReplenishmentData(endDate As Date, zeroInventory As String, expCenter As String, adUnit As String, entity As String, excludeAddMaterial As String, excludeObsolete As String, internal180 As Boolean) As Object
		Return GetReplenishmentData(endDate, zeroInventory, expCenter, adUnit, entity, excludeAddMaterial, excludeObsolete, internal180, False)
	End Function

#End Region
End Class
