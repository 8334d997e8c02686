' Resolves cash accounts and turns an invoice or a cash sale into follow-on documents: a customer
' payment, or a warehouse request or return receipt. CreateWHRequest is the entry for cash sales.
' It first tries the server through ApiClient; otherwise it opens its own transaction on a new
' MSSqlHelper and builds the document with one of the two builders below. It then links the
' document back to the CashSales row, optionally posts it through a client-specific TelrariaCommon
' instance, and commits only if posting succeeded. Option Compare Text makes every string
' comparison here, such as "SALE" or the currency code, case-insensitive.
Option Compare Text

Imports RKbaseCommon.CommonRes
Imports CustCommon.CommonDAL
Imports RKbaseCommon
Imports RKbaseControlLib

Partial Public Class TelrariaCommon

	''' <summary>
	''' The source of the base key is the first nonzero id, checked in the order InvoiceID,
	''' CashSalesID, WarehouseMasterID; with none of them set, the currency's own CashAccountKey is
	''' returned unchanged. In the three id branches, a currency other than "BGN" maps the base key
	''' to a 502 account for the payment year, currency and company whose characters 6 to 11 equal
	''' that key. A null CompanyCode counts as company 1. If no such account exists, the result is
	''' empty.
	''' </summary>
	Public Shared Function GetCashAccKey(PaymentDate As Date, InvoiceID As Long, CashSalesID As Integer,
										 CurrencyID As String, WarehouseMasterID As Integer, CompanyID As Integer) As String
		Dim sql As String
		Dim CashAccKey As String

		If InvoiceID <> 0 Then
			sql = "select w.CashAccKey from  InvoiceMaster i join WarehouseMaster w on w.WarehouseMasterID=i.WarehouseMasterID where i.InvoiceID=@PARAM0 "
			CashAccKey = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, InvoiceID))
			If CurrencyID <> "BGN" And CashAccKey <> Nothing Then
				sql = "select top 1 AccountKey from AccountMaster where AccountType='A' and AccountKey like '502%'  
                    and Year=@PARAM0 and Currency=@PARAM1 and substring(AccountKey,6,6)=@PARAM2 And isnull(CompanyCode,1)=@PARAM3 "
				CashAccKey = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, PaymentDate.Year, CurrencyID, CashAccKey, CompanyID))
			End If
		ElseIf CashSalesID <> 0 Then
			' The cash sales branch reads CaseAccKey from the sale's WorkUnits row, not from a
			' warehouse.
			sql = "select w.CaseAccKey from  CashSales i join WorkUnits w on w.WorkUnitsID=i.WorkUnitsID where i.ID=@PARAM0 "
			CashAccKey = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, CashSalesID))
			If CurrencyID <> "BGN" And CashAccKey <> Nothing Then
				sql = "select top 1 AccountKey from AccountMaster where AccountType='A' and AccountKey like '502%'  
                    and Year=@PARAM0 and Currency=@PARAM1 and substring(AccountKey,6,6)=@PARAM2 And isnull(CompanyCode,1)=@PARAM3 "
				CashAccKey = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, PaymentDate.Year, CurrencyID, CashAccKey, CompanyID))
			End If
		ElseIf WarehouseMasterID <> 0 Then
			sql = "select w.CashAccKey from   WarehouseMaster w where w.WarehouseMasterID=@PARAM0"
			CashAccKey = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, WarehouseMasterID))
			If CurrencyID <> "BGN" And CashAccKey <> Nothing Then
				sql = "select top 1 AccountKey from AccountMaster where AccountType='A' and AccountKey like '502%'  
                    and Year=@PARAM0 and Currency=@PARAM1 and substring(AccountKey,6,6)=@PARAM2 And isnull(CompanyCode,1)=@PARAM3 "
				CashAccKey = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, PaymentDate.Year, CurrencyID, CashAccKey, CompanyID))
			End If
		Else
			sql = "select CashAccountKey from Currency where ID=@PARAM0"
			CashAccKey = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, CurrencyID))
		End If

		Return CashAccKey

	End Function

	''' <summary>
	''' Builds a new CustomerPay with one detail row that pays Amount against the invoice in ds,
	''' saves it, runs the payment counting and then refreshes the invoice status. It uses the
	''' global helper's connection and transaction, so it joins whatever transaction the caller has
	''' open there.
	''' </summary>
	Public Shared Function CreatePaymentFromInvoice(ds As RKbaseDataSet, Amount As Double, PaymentDate As Date) As RKbaseDataSet
		Dim DSMnaager As New RKbaseDSManager
		Dim row As DataRow
		Dim dt As New DataTable

		DSMnaager.Conn = MSSqlHelper.GlobalMSSqlHelper.Connection
		DSMnaager.Trans = MSSqlHelper.GlobalMSSqlHelper.Transaction
		DSMnaager.Init("OrderProcessing", "CustomerPay", New CommonCalcs)
		' Loading record 0 gives an empty structure, and AddNew then creates the new payment
		' record in it.
		DSMnaager.LoadRecord(0, True)
		DSMnaager.AddNew()

		' The invoice terms code picks the payment type; any code outside the listed ones becomes
		' "check" and also copies the invoice's bank account.
		If InList(ds.SafeGet("InvoiceMaster", "TermsCode"), "КЕШ", "КНП") Then
			DSMnaager.DS.SafeSet("cash", "CustomerPay", "PaymentType") 'CustomerPay.PaymentType
		ElseIf ds.SafeGet("InvoiceMaster", "TermsCode") = "ПОС" Then
			DSMnaager.DS.SafeSet("POS", "CustomerPay", "PaymentType") 'CustomerPay.PaymentType
		Else
			DSMnaager.DS.SafeSet("check", "CustomerPay", "PaymentType")
			DSMnaager.DS.SafeSet(ds.SafeGet("InvoiceMaster", "BankAccountID"), "CustomerPay", "BankAccountID")
		End If

		' A date left as Nothing falls back to the invoice date.
		If PaymentDate = Nothing Then PaymentDate = ds.SafeGet("InvoiceMaster", "InvoiceDate")

		DSMnaager.DS.SafeSet(PaymentDate, "CustomerPay", "PaymentDate") 'CustomerPay.PaymentDate
		DSMnaager.DS.SafeSet(ds.SafeGet("InvoiceMaster", "PartnersID"), "CustomerPay", "CustomerID") 'CustomerPay.CustomerID
		DSMnaager.DS.SafeSet(ds.SafeGet("InvoiceMaster", "CurrencyID"), "CustomerPay", "Currency") 'CustomerPay.Currency
		DSMnaager.DS.SafeSet(ds.SafeGet("InvoiceMaster", "CompanyID"), "CustomerPay", "CompanyID") 'CustomerPay.CompanyID
		DSMnaager.DS.SafeSet("A", "CustomerPay", "Origin")

		' Only this client's payments carry the invoice's warehouse.
		If CurrentClient.Client = RKBaseClients.Dravovex Then
			DSMnaager.DS.SafeSet(ds.SafeGet("InvoiceMaster", "WarehouseMasterID"), "CustomerPay", "WarehouseMasterID")
		End If

		row = DSMnaager.DS.Tables("CustomerPayDetl").NewRow
		DSMnaager.DS.Tables("CustomerPayDetl").Rows.Add(row)
		row("InvoiceID") = ds.SafeGet("InvoiceMaster", "InvoiceID")
		row("DocType") = ds.SafeGet("InvoiceMaster", "InvoiceType")
		row("Amount") = Amount

		' The MakeCounting flag is set in the VIEW table before Save, and the counting call runs
		' on the saved dataset.
		DSMnaager.DS.SafeSet(1, "VIEW", "MakeCounting")
		DSMnaager.Save()

		AlrenorCommon.CustomerPayCounting(DSMnaager.DS)

		UpdateInvoiceStatus(ds.SafeGet("InvoiceMaster", "InvoiceID"), ds.SafeGet("InvoiceMaster", "InvoiceType"))

		Return DSMnaager.DS

	End Function

	''' <summary>
	''' Returns the new request or receipt id, or -1 when posting fails and everything is rolled
	''' back. A server result other than Success or Exception falls through to local execution.
	''' </summary>
	Public Shared Function CreateWHRequest(openFlag As Boolean, ds As RKbaseDataSet) As Integer
		Dim srvResult As ServerOperationResult(Of Integer)
		If ApiClient.TryExecuteOnServer(srvResult, openFlag, ds) Then
			Select Case srvResult.Code
				Case OperationResultCode.Success : Return srvResult.Value
				Case OperationResultCode.Exception : Throw New Exception(srvResult.Message)
			End Select
		End If

		Dim res As Integer
		Dim Posted As Boolean = True
		Dim rDS As RKbaseDataSet
		Dim WarehouseRequestHeaderID As Integer

		Dim lh As MSSqlHelper = MSSqlHelper.CreateInstance
		Try
			lh.BeginTransaction()
			' A Type that is neither SALE nor REVERSE leaves rDS empty and the id 0. The CashSales
			' link is then set to 0, nothing is posted, the commit runs, and the function returns
			' 0.
			If ds.SafeGet("CashSales", "Type") = "SALE" Then
				rDS = CreateWrhRequestFromCashSales(lh, ds, openFlag)
				WarehouseRequestHeaderID = rDS.SafeGet("WarehouseRequestHeader", "WarehouseRequestHeaderID")
			ElseIf ds.SafeGet("CashSales", "Type") = "REVERSE" Then
				rDS = CreateRevReceiptFromCashSales(lh, ds, openFlag)
				WarehouseRequestHeaderID = rDS.SafeGet("Receipt", "ReceiptID")
			End If

			Dim lc As TelrariaCommon

			' The helper object is chosen by client and given lh's connection and transaction, so
			' posting runs inside the same transaction as the document it posts.
			If CurrentClient.Client = RKBaseClients.Alrenor Then
				lc = New AlrenorCommon
			ElseIf CurrentClient.Client = RKBaseClients.Dravovex Then
				lc = New DravovexCommon
			Else
				lc = New TelrariaCommon
			End If
			lc.LocalSqlHelper = lh
			lc.Connection = lh.Connection
			lc.Transaction = lh.Transaction

			' The cash sale is linked to the new document before posting, so a later rollback also
			' undoes the link.
			Dim sql = "update CashSales set WarehouseRequestHeaderID=@PARAM1 where ID=@PARAM0"
			lh.ExecuteNonQuery(sql, ds.SafeGet("CashSales", "ID"), WarehouseRequestHeaderID)

			res = WarehouseRequestHeaderID
			' With openFlag set, the document stays unposted with status NEW; Posted stays True
			' and the transaction commits.
			If Not openFlag Then
				If ds.SafeGet("CashSales", "Type") = "SALE" Then
					If CurrentClient.Client = RKBaseClients.Alrenor Then
						Posted = DirectCast(lc, AlrenorCommon).WHRequestPost(rDS)
					Else
						If CurrentClient.Client = RKBaseClients.Dravovex Then
							Posted = DirectCast(lc, DravovexCommon).WHRequestPost(rDS)
						Else
							Posted = lc.WHRequestPost(rDS)
						End If
					End If
					SetCashSalesWarehouseStatus(lh, ds.SafeGet("CashSales", "ID"), "SALE")
					If CurrentClient.Client = RKBaseClients.Dravovex Then

						' After posting, this client also runs ApplySort on the new request's
						' detail rows.
						lh.ExecuteNonQuery("EXEC ApplySort @PARAM0, @PARAM1", rDS.SafeGet("WarehouseRequestHeader", "WarehouseRequestHeaderID"), "WarehouseRequestDetail")

					End If

				ElseIf ds.SafeGet("CashSales", "Type") = "REVERSE" Then
					Posted = lc.ReceiptPosting(rDS, New DataTable)
					SetCashSalesWarehouseStatus(lh, ds.SafeGet("CashSales", "ID"), "REVERSE")
				End If
			End If

			' A failed post rolls back the document, the link and the warehouse status together.
			If Not Posted Then
				lh.RollbackTransaction()
				Return -1
			End If

			lh.CommitTransaction()
			If ds.SafeGet("CashSales", "Type") = "SALE" Then
				Return rDS.SafeGet("WarehouseRequestHeader", "WarehouseRequestHeaderID")
			Else
				If ds.SafeGet("CashSales", "Type") = "REVERSE" Then
					Return rDS.SafeGet("Receipt", "ReceiptID")
				End If
			End If
		Catch ex As Exception
			lh.RollbackTransaction()
			Throw ex
		Finally
			' The flag is cleared on every exit, including a successful return and a rethrown
			' exception.
			MSSqlHelper.RestrictGlobalSqlHelper = False
		End Try

		Return res
	End Function

	''' <summary>
	''' Builds a warehouse request of type S with shipping list type T for a cash sale. Its status
	''' is NEW when it is opened as waiting and DONE otherwise. Each live detail row whose WrhBalDue
	''' exceeds 0.01 and whose EntityType is not Mats becomes one request line, with Qty set to
	''' WrhBalDue; a balance of 0.005, for example, is skipped.
	''' </summary>
	Public Shared Function CreateWrhRequestFromCashSales(sqlHelper As MSSqlHelper, ds As RKbaseDataSet, OpenAsWaiting As Boolean) As RKbaseDataSet
		Dim Whds As New RKbaseDSManager(sqlHelper)
		Dim row As DataRow
		Dim SQL As String
		Dim tbl As DataTable
		Dim GroupedComponentQtyIDs As New Dictionary(Of Integer, Integer)()

		Whds.Init("Warehouse", "WarehouseRequest", New CommonCalcs)
		Whds.LoadRecord(0, True)
		Whds.AddNew()

		Whds.DS.SafeSet(ds.SafeGet("CashSales", "WarehouseMasterID"), "WarehouseRequestHeader", "WarehouseMasterID")
		Whds.DS.SafeSet(ds.SafeGet("CashSales", "ID"), "WarehouseRequestHeader", "CashSalesID")
		' The date is taken from the server through the same helper, so it reads inside the open
		' transaction.
		Whds.DS.SafeSet(GetServerDatePart(sqlHelper), "WarehouseRequestHeader", "Date")
		Whds.DS.SafeSet("S", "WarehouseRequestHeader", "Type")
		Whds.DS.SafeSet("T", "WarehouseRequestHeader", "ShippingListType")
		Whds.DS.SafeSet(ds.SafeGet("CashSales", "PartnersID"), "WarehouseRequestHeader", "PartnersID")
		If OpenAsWaiting Then
			Whds.DS.SafeSet("NEW", "WarehouseRequestHeader", "Status")
		Else
			Whds.DS.SafeSet("DONE", "WarehouseRequestHeader", "Status")
		End If

		For Each row In ds.Tables("CashSalesDetail").Rows
			If row.RowState <> DataRowState.Deleted Then
				If GetDbl(row("WrhBalDue")) > 0.01 AndAlso GetStr(row("EntityType")) <> "Mats" Then 'ne i vidovete s naturalni losove
					Dim r As DataRow = Whds.DS.Tables("WarehouseRequestDetail").NewRow
					r("EntityID") = row("EntityID")
					r("EntityType") = row("EntityType")
					r("Qty") = row("WrhBalDue")
					' Grouped component quantities are copied only when both tables have the
					' column and the source id is positive.
					If r.Table.Columns.Contains("GroupedComponentQtyID") AndAlso row.Table.Columns.Contains("GroupedComponentQtyID") Then
						If GetInt(row("GroupedComponentQtyID")) > 0 Then
							Dim srcId As Integer, tgRow As DataRow
							' Each distinct source id is copied once into a new
							' GroupedComponentQty row tied to this request header. The dictionary
							' makes later lines with the same source reuse that copy: two lines
							' that both point to source 7 cause a single insert and share one new
							' id.
							If Not GroupedComponentQtyIDs.ContainsKey(row("GroupedComponentQtyID")) Then
								srcId = GetTableCounter("GroupedComponentQty", Whds.Conn, Whds.Trans)
								tbl = sqlHelper.LoadDataTable("SELECT WeightedQty, GroupComponentID, PriceListPrice FROM GroupedComponentQty WHERE ID=@PARAM0", False, row("GroupedComponentQtyID"))
								If tbl.Rows.Count > 0 Then
									tgRow = Whds.DS.Tables("vGroupComponentToWarehouseRequest").NewRow
									tgRow("ID") = srcId
									tgRow("WeightedQty") = tbl.Rows(0)("WeightedQty")
									Whds.DS.Tables("vGroupComponentToWarehouseRequest").Rows.Add(tgRow)
								End If
								' Тук връзката е с изходните движения, където те все още нямат вх/изх документи, и може би няма да имат
								SQL = "INSERT INTO GroupedComponentQty(ID, WeightedQty, GroupComponentID, PriceListPrice, SourceID, SourceType)
    SELECT @PARAM1, WeightedQty, GroupComponentID, PriceListPrice, @PARAM2, 'WarehouseRequestHeader' FROM GroupedComponentQty WHERE ID=@PARAM0"
								' The insert uses the header id already held by the new record,
								' before Whds.Save runs, and goes through sqlHelper inside the
								' caller's transaction.
								sqlHelper.ExecuteNonQuery(SQL, row("GroupedComponentQtyID"), srcId, Whds.DS.SafeGet("WarehouseRequestHeader", "WarehouseRequestHeaderID"))
								GroupedComponentQtyIDs.Add(row("GroupedComponentQtyID"), srcId)
							Else
								srcId = GroupedComponentQtyIDs(row("GroupedComponentQtyID"))
							End If
							r("GroupedComponentQtyID") = srcId
						End If
					End If
					Whds.DS.Tables("WarehouseRequestDetail").Rows.Add(r)

				End If
			End If
		Next

		' Request weights are recalculated for this client before the request is saved.
		If CurrentClient.Client = RKBaseClients.Dravovex Then
			DravovexCommon.UpdateWarehouseRequestWeights(Whds.DS)
		End If

		Whds.Save()

		Return Whds.DS

	End Function

	''' <summary>
	''' Builds a return receipt of type C for a reversed cash sale, with notes that lead with the
	''' sale ID followed by the sale's own notes. Each live detail row that is not Mats becomes a
	''' ReceiptToRelease line marked IsClaim, carrying the full Qty rather than WrhBalDue, with no
	''' minimum quantity and no grouped component copy.
	''' </summary>
	Public Shared Function CreateRevReceiptFromCashSales(sqlHelper As MSSqlHelper, ds As RKbaseDataSet, OpenAsWaiting As Boolean) As RKbaseDataSet
		Dim Whds As New RKbaseDSManager(sqlHelper)
		Dim row As DataRow
		Dim SQL As String
		Dim GroupedComponentQtyIDs As New Dictionary(Of Integer, Integer)

		Whds.Init("Warehouse", "Receipt", New CommonCalcs)
		Whds.LoadRecord(0, True)
		Whds.AddNew()

		Whds.DS.SafeSet(ds.SafeGet("CashSales", "WarehouseMasterID"), "Receipt", "WarehouseMasterID")
		Whds.DS.SafeSet(ds.SafeGet("CashSales", "ID"), "Receipt", "CashSalesID")
		' Unlike the sale builder, the date is read without passing sqlHelper.
		Whds.DS.SafeSet(GetServerDatePart(), "Receipt", "Date")
		Whds.DS.SafeSet("C", "Receipt", "ReceiptType")
		Whds.DS.SafeSet("Върнато по сторно-продажба № " & ds.SafeGet("CashSales", "ID") & vbCrLf & ds.SafeGet("CashSales", "Notes"), "Receipt", "Notes")
		Whds.DS.SafeSet(ds.SafeGet("CashSales", "PartnersID"), "Receipt", "SupplierID")

		If OpenAsWaiting Then
			Whds.DS.SafeSet("NEW", "Receipt", "Status")
		Else
			Whds.DS.SafeSet("DONE", "Receipt", "Status")
		End If

		For Each row In ds.Tables("CashSalesDetail").Rows
			If row.RowState <> DataRowState.Deleted Then

				If GetStr(row("EntityType")) <> "Mats" Then
					Dim r As DataRow = Whds.DS.Tables("ReceiptToRelease").NewRow
					r("EntityID") = row("EntityID")
					r("EntityType") = row("EntityType")
					r("Qty") = row("Qty")
					r("IsClaim") = True
					Whds.DS.Tables("ReceiptToRelease").Rows.Add(r)
				End If
			End If
		Next

		Whds.Save()

		Return Whds.DS

	End Function


End Class
