' Turns saved supplier-payment and customer-payment documents into general-ledger journals, and
' removes cash-order journals. Each posting function reads the first row of named tables in an
' RKbaseDataSet, gathers analytic dimensions from the detail rows, and adds debit and credit lines
' to a JournalHeader. Only when the payment date's period is not closed does it delete the earlier
' journal with the same reference and journal code, and then save the new one. Every check that
' can return False runs before that delete, and a journal is saved only if it has more than one
' line. Option Compare Text makes the = and <> string comparisons here case-insensitive, such as
' PaymentType against "cash".
Option Compare Text

Imports RKbaseCommon
Imports System.Transactions
Imports System.ServiceModel
Imports RKbaseFiscDev
Imports System.Math
Imports Microsoft.VisualBasic.FileIO
Imports Itenso.TimePeriod
Imports CsvHelper

Partial Public Class TelrariaCommon
#Region "Common"
#Region "Journal"

	''' <summary>
	''' Returns False without posting when no cash or bank account key is found, when the supplier
	''' or client account key needed for a line is missing, or when the period is closed; otherwise
	''' it posts the journal and returns True.
	''' </summary>
	Public Shared Function SupplierPayCounting(ByVal ds As RKbaseDataSet, Optional ByVal CashAcc As String = "") As Boolean
		Dim JournalHeader As JournalHeader
		Dim InvoiceDimensions As JournalDetailAttributeCollection
		Dim SupplInvoiceDimensions As JournalDetailAttributeCollection
		Dim ClientSupplDimensions As JournalDetailAttributeCollection
		Dim tmpAmt As Double
		Dim RowIdx As Integer
		' For cash payments a CashAcc passed by the caller wins, and the currency's cash account
		' is read only when it is empty. Any other payment type always takes the bank account key
		' and ignores CashAcc.
		If ds.SafeGet("SupplierPay", "PaymentType", 0) = "cash" Then
			If CashAcc = Nothing Then CashAcc = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select CashAccountKey from Currency where ID=@PARAM0", ds.SafeGet("SupplierPay", "Currency", 0))
		Else
			CashAcc = ds.SafeGet("BankAccounts", "AccountKey", 0)
		End If
		If CashAcc = Nothing Then Return False

		JournalHeader = New JournalHeader("SPayment", ds.SafeGet("SupplierPay", "SupplierPayID", 0), CDate(ds.SafeGet("SupplierPay", "PaymentDate", 0)), Nothing, ds.SafeGet("VIEW", "Reference", 0), ds.SafeGet("SupplierPay", "CompanyID", 0))

		Dim DimensionsDebit As JournalDetailAttributeCollection
		Dim DimensionsCredit As JournalDetailAttributeCollection
		Dim InvoiceRate As JournalDetailAttributeCollection
		Dim AccRF As JournalDetailAttributeCollection
		Dim AccRE As JournalDetailAttributeCollection
		Dim InvoiceDimensionsList As New List(Of JournalDetailAttributeCollection)
		Dim SupplInvoiceDimensionsList As New List(Of JournalDetailAttributeCollection)
		Dim SupplCliDimensionsList As New List(Of JournalDetailAttributeCollection)
		Dim AllDimensionsList As New List(Of JournalDetailAttributeCollection)
		Dim OtherSPayDimension As JournalDetailAttributeCollection
		' Only for this client is a partner dimension from the supplier merged into every
		' summarized dimension set below; for other clients OtherSPayDimension stays Nothing and
		' the merge is skipped.
		If CurrentClient.Client = Clients.Ixtetro Then
			OtherSPayDimension = GetPartnerDimension(ds.SafeGet("SupplierPay", "SupplierID", 0))
		End If

		' Total exchange difference between what the bank paid and what was booked on the supplier
		' accounts. For example, BankAmt 1010.00 with SupplAmt 1000.00 and SupplProfAmt 0 gives
		' 10.00, which the loop spreads over the rows.
		Dim LastAmt As Double = Round(ds.SafeGet("VIEW", "BankAmt", 0) - (ds.SafeGet("VIEW", "SupplProfAmt", 0) + ds.SafeGet("VIEW", "SupplAmt", 0)), 2)
		Dim RowCnt As Integer = CType(ds, DataSet).Tables("SupplierPayDetl").Rows.Count

		For Each dr As Data.DataRow In CType(ds, DataSet).Tables("SupplierPayDetl").Rows
			RowIdx = RowIdx + 1
			' Ordinary rows take the dimension group merged with the row's main dimension.
			' Reduction rows reuse the supplier invoice's dimensions with a positive amount. Every
			' row's set also goes into AllDimensionsList, which becomes AccRF.
			If Not CommonRes.GetBool(dr("IsReduction")) Then
				DimensionsDebit = JournalDetailAttributeCollection.FromDimensionGroup(CommonRes.GetInt(dr("DimGroupID")))
				DimensionsCredit = JournalDetailAttributeCollection.FromXML(CommonRes.GetStr(dr("MainDimension")))
				DimensionsDebit.MergeDimensions(DimensionsCredit, True)
				DimensionsDebit.Amount = CommonRes.GetDbl(dr("Amount"))

				' Rows whose invoice type is one of these letters feed the supplier account line;
				' all other ordinary rows feed the SupplProfAccKey line.
				If CommonRes.InList(CommonRes.GetStr(dr("InvoiceType")), {"I", "A", "S", "D", "K", "R"}) Then
					SupplInvoiceDimensionsList.Add(DimensionsDebit)
				Else
					SupplCliDimensionsList.Add(DimensionsDebit)
				End If
				AllDimensionsList.Add(DimensionsDebit)
			Else
				DimensionsDebit = GetInvoiceDimensions(CommonRes.GetLong(dr("SupplierInvoiceID")))
				DimensionsDebit.Amount = AfABS(CommonRes.GetDbl(dr("Amount")))
				InvoiceDimensionsList.Add(DimensionsDebit)
				AllDimensionsList.Add(DimensionsDebit)
			End If
			' For a foreign-currency bank payment without a bank rate, the difference is posted
			' per row with that row's dimensions. It uses the gap between the payment rate and the
			' rate of the row's invoice.
			If ds.SafeGet("SupplierPay", "BankAccountID", 0) <> Nothing AndAlso ds.SafeGet("SupplierPay", "Currency", 0) <> "BGN" AndAlso ds.SafeGet("SupplierPay", "BankRate", 0) = Nothing Then
				tmpAmt = Round(CommonRes.GetDbl(dr("Amount")) * (ds.SafeGet("SupplierPay", "CurrencyRate", 0) - CommonRes.GetDbl(dr("InvCurrencyRate"))), 2)
				' The last row takes whatever is left of the total, so the rows add up exactly to
				' the starting LastAmt despite rounding. With a total of 10.00 and a first row of
				' 1000 at a rate gap of 0.0033, row one posts 3.30 and the last row posts 6.70.
				If RowIdx = RowCnt Then tmpAmt = LastAmt
				LastAmt = Round(LastAmt - tmpAmt, 2)
				' Negative differences are credited to rate income and positive ones are debited
				' to rate expense; amounts under one cent either way are not posted.
				If tmpAmt <= -0.01 Then
					JournalHeader.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.RateIncomAccKey(CInt(ds.SafeGet("SupplierPay", "CompanyID", 0))), AfABS(tmpAmt), AfABS(tmpAmt),  , , , DimensionsDebit)
				ElseIf tmpAmt >= 0.01 Then
					JournalHeader.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.RateExpenseKey(CInt(ds.SafeGet("SupplierPay", "CompanyID", 0))), AfABS(tmpAmt), AfABS(tmpAmt),  , , , DimensionsDebit)
				End If
			End If
		Next

		' Each list is summarized into one dimension set for its journal line: supplier-invoice
		' rows for the supplier line, other rows for the SupplProfAccKey line, reduction rows for
		' the client line, and all rows for AccRF.
		InvoiceDimensions = JournalDetailAttributeCollection.SummarizeDimensions(SupplInvoiceDimensionsList)
		ClientSupplDimensions = JournalDetailAttributeCollection.SummarizeDimensions(SupplCliDimensionsList)
		InvoiceRate = JournalDetailAttributeCollection.SummarizeDimensions(InvoiceDimensionsList)
		AccRF = JournalDetailAttributeCollection.SummarizeDimensions(AllDimensionsList)

		If OtherSPayDimension IsNot Nothing Then
			InvoiceDimensions.MergeDimensions(OtherSPayDimension, False)
			ClientSupplDimensions.MergeDimensions(OtherSPayDimension, False)
			InvoiceRate.MergeDimensions(OtherSPayDimension, False)
			AccRF.MergeDimensions(OtherSPayDimension, False)
		End If

		' Quantities under 0.001 mean no line is added. A missing supplier key returns before
		' anything is deleted.
		If AfABS(ds.SafeGet("VIEW", "SupplQty", 0)) > 0.001 Then
			If ds.SafeGet("VIEW", "SupplAccKey", 0) = Nothing Then Return False
			JournalHeader.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "SupplAccKey", 0), CDbl(ds.SafeGet("VIEW", "SupplAmt", 0)), CDbl(ds.SafeGet("VIEW", "SupplQty", 0)), Nothing, 0, Nothing, InvoiceDimensions)
		End If
		If AfABS(ds.SafeGet("VIEW", "SupplProfQty", 0)) > 0.001 Then
			JournalHeader.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "SupplProfAccKey", 0), CDbl(ds.SafeGet("VIEW", "SupplProfAmt", 0)), CDbl(ds.SafeGet("VIEW", "SupplProfQty", 0)), , , , ClientSupplDimensions)
		End If

		If AfABS(ds.SafeGet("VIEW", "ClientQty", 0)) > 0.001 Then
			If ds.SafeGet("VIEW", "ClientAccKey", 0) = Nothing Then Return False
			JournalHeader.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "ClientAccKey", 0), CDbl(ds.SafeGet("VIEW", "ClientAmt", 0)), CDbl(ds.SafeGet("VIEW", "ClientQty", 0)), Nothing, 0, Nothing, InvoiceRate)
		End If
		Dim tmpDbl As Double
		' When a bank rate is given, the whole difference is posted once with the combined
		' dimensions of all rows, not per row. The sign rule is the same as in the loop.
		If ds.SafeGet("SupplierPay", "BankAccountID", 0) <> Nothing And ds.SafeGet("SupplierPay", "BankRate", 0) <> Nothing Then
			tmpDbl = ds.SafeGet("VIEW", "BankAmt", 0) - (ds.SafeGet("VIEW", "SupplProfAmt", 0) + ds.SafeGet("VIEW", "SupplAmt", 0))
			If tmpDbl <= -0.01 Then
				JournalHeader.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.RateIncomAccKey(CInt(ds.SafeGet("SupplierPay", "CompanyID", 0))), AfABS(tmpDbl), AfABS(tmpDbl), , , , AccRF)
			ElseIf tmpDbl >= 0.01 Then
				JournalHeader.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.RateExpenseKey(CInt(ds.SafeGet("SupplierPay", "CompanyID", 0))), AfABS(tmpDbl), AfABS(tmpDbl), , , , AccRF)
			End If
		End If
		Dim OtherSupplDimension As JournalDetailAttributeCollection
		' The cash or bank line carries dimensions only for accounts starting with 42; otherwise
		' OtherSupplDimension stays Nothing.
		If CashAcc.StartsWith("42") Then OtherSupplDimension = AccRF

		' A cash payment credits the supplier amounts less the client offset, for example 1000 +
		' 200 - 300 = 900. A bank payment credits the bank's own amount and quantity.
		If ds.SafeGet("SupplierPay", "PaymentType", 0) = "cash" Then
			JournalHeader.AddDetail(AccountHelper.CreditStr, CashAcc, ds.SafeGet("VIEW", "SupplAmt", 0) + ds.SafeGet("VIEW", "SupplProfAmt", 0) - ds.SafeGet("VIEW", "ClientAmt", 0), ds.SafeGet("VIEW", "SupplQty", 0) + ds.SafeGet("VIEW", "SupplProfQty", 0) - ds.SafeGet("VIEW", "ClientQty", 0), , , , OtherSupplDimension)
		Else
			JournalHeader.AddDetail(AccountHelper.CreditStr, CashAcc, CDbl(ds.SafeGet("VIEW", "BankAmt", 0)), CDbl(ds.SafeGet("VIEW", "BankQty", 0)), , , , OtherSupplDimension)
		End If
		' When the period is closed, nothing is deleted or posted. Otherwise existing entries
		' for this payment are deleted here, after the account checks above, so a Return False
		' leaves them as they were.
		If Not IsYPClosed(CDate(ds.SafeGet("SupplierPay", "PaymentDate", 0))) Then
			Dim strSQL As String
			strSQL = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
			MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(strSQL, CommonRes.GetStr(ds.SafeGet("SupplierPay", "SupplierPayID", 0)), "SPayment")
		Else
			Return False
		End If
		' A single line would be only the cash or bank credit with nothing against it, so such a
		' journal is not saved, even though the old one has already been deleted.
		If JournalHeader.Details.Count > 1 Then JournalHeader.Save()

		' This consolidation copy is made only for Ixtetro, and only when a consolidation
		' company and a KAO account are both set.
		If CurrentClient.Client = Clients.Ixtetro AndAlso
		 ds.SafeGet("Company", "ConsolidationCompanyID", 0) > 0 AndAlso ds.SafeGet("VIEW", "KAOAccKey", 0) <> Nothing Then
			Dim JournalHeader2 As JournalHeader
			' The cash or bank credit was the last line added, so it is the last detail. Under the
			' consolidation company, the copy credits the KAO account with its amount and debits
			' every debit line of the original, all with the AccRF dimensions.
			Dim JournalDetail As JournalDetail = JournalHeader.Details(JournalHeader.Details.Count - 1)
			JournalHeader2 = New JournalHeader("SPayment", ds.SafeGet("SupplierPay", "SupplierPayID", 0), CDate(ds.SafeGet("SupplierPay", "PaymentDate", 0)), Nothing, "KAO_Copy", ds.SafeGet("Company", "ConsolidationCompanyID", 0))
			JournalHeader2.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "KAOAccKey", 0), JournalDetail.Amount, JournalDetail.Qty,  , , , AccRF)
			For Each JournalDetail In JournalHeader.Details
				If JournalDetail.Type = AccountHelper.DebitStr Then
					JournalHeader2.AddDetail(AccountHelper.DebitStr, JournalDetail.AccountKey, JournalDetail.Amount, JournalDetail.Qty,  , , , AccRF)
				End If
			Next
			If JournalHeader2.Details.Count > 1 Then JournalHeader2.Save()
		End If
		Return True
	End Function

	''' <summary>
	''' Returns False when the period is closed or an account key is missing. Existing entries
	''' are deleted only after the key checks.
	''' </summary>
	Public Shared Function CustomerPayCounting(ByVal ds As RKbaseDataSet) As Boolean
		Dim JournalHeader As JournalHeader
		Dim CashAcc As String
		Dim InvoiceDimensions As JournalDetailAttributeCollection = New JournalDetailAttributeCollection
		Dim ClientSupplDimensions As JournalDetailAttributeCollection = New JournalDetailAttributeCollection
		Dim SupplInvoiceDimensions As JournalDetailAttributeCollection = New JournalDetailAttributeCollection
		Dim InvoiceDimensionsList As New List(Of JournalDetailAttributeCollection)
		Dim SupplInvoiceDimensionsList As New List(Of JournalDetailAttributeCollection)
		' Non-reduction rows use the customer invoice's dimensions. Reduction rows use the
		' supplier invoice's dimensions with a positive amount, so the same InvoiceID column holds
		' either kind of invoice.
		For Each dr As Data.DataRow In CType(ds, DataSet).Tables("CustomerPayDetl").Rows
			If Not CommonRes.GetBool(dr("IsReduction")) Then
				InvoiceDimensions = GetInvoiceDimensions(CommonRes.GetLong(dr("InvoiceID")))
				InvoiceDimensions.Amount = CommonRes.GetDbl(dr("Amount"))
				InvoiceDimensionsList.Add(InvoiceDimensions)
			Else
				InvoiceDimensions = GetSupplInvoiceDimensions(CommonRes.GetInt(dr("InvoiceID")))
				InvoiceDimensions.Amount = AfABS(CommonRes.GetDbl(dr("Amount")))
				SupplInvoiceDimensionsList.Add(InvoiceDimensions)
			End If
		Next
		' ClientSupplDimensions, summarized from the customer-invoice rows, goes on the cash,
		' client and rate-difference lines; the supplier-invoice summary goes only on the supplier
		' line.
		ClientSupplDimensions = JournalDetailAttributeCollection.SummarizeDimensions(InvoiceDimensionsList)
		SupplInvoiceDimensions = JournalDetailAttributeCollection.SummarizeDimensions(SupplInvoiceDimensionsList)
		CashAcc = CStr(ds.SafeGet("VIEW", "CashAccKey", 0))
		If CashAcc = Nothing Then Return False
		JournalHeader = New JournalHeader("Payment", ds.SafeGet("CustomerPay", "CustomerPayID", 0), CDate(ds.SafeGet("CustomerPay", "PaymentDate", 0)), Nothing, ds.SafeGet("VIEW", "Reference", 0), "1")
		' A cash receipt debits the client amount less the supplier offset, for example 1000 - 250
		' = 750. A bank receipt debits BankAmt. The notes go only on the cash line.
		If ds.SafeGet("CustomerPay", "PaymentType", 0) = "cash" Then
			JournalHeader.AddDetail(AccountHelper.DebitStr, CashAcc, ds.SafeGet("VIEW", "ClientAmt", 0) - ds.SafeGet("VIEW", "SupplierAmt", 0), ds.SafeGet("VIEW", "ClientQty", 0) - ds.SafeGet("VIEW", "SupplierQty", 0), ds.SafeGet("CustomerPay", "Notes", 0),  , , ClientSupplDimensions)
		Else
			JournalHeader.AddDetail(AccountHelper.DebitStr, CashAcc, CDbl(ds.SafeGet("VIEW", "BankAmt", 0)), CDbl(ds.SafeGet("VIEW", "BankQty", 0)),  , , , ClientSupplDimensions)
		End If

		If AfABS(ds.SafeGet("VIEW", "ClientQty", 0)) > 0.001 Then
			If ds.SafeGet("VIEW", "ClientAccKey", 0) = Nothing Then Return False
			JournalHeader.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "ClientAccKey", 0), CDbl(ds.SafeGet("VIEW", "ClientAmt", 0)), CDbl(ds.SafeGet("VIEW", "ClientQty", 0)), Nothing, 0, Nothing, ClientSupplDimensions)
		End If

		If AfABS(ds.SafeGet("VIEW", "SupplierQty", 0)) > 0.001 Then
			If ds.SafeGet("VIEW", "SupplierAccKey", 0) = Nothing Then Return False
			JournalHeader.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "SupplierAccKey", 0), CDbl(ds.SafeGet("VIEW", "SupplierAmt", 0)), CDbl(ds.SafeGet("VIEW", "SupplierQty", 0)), Nothing, 0, Nothing, SupplInvoiceDimensions)
		End If

		Dim tmpDbl As Double

		' Here the rate difference is bank amount minus client amount, and the signs run opposite
		' to the supplier case. BankAmt 995 against ClientAmt 1000 gives -5, which is debited to
		' rate expense; a positive gap is credited to rate income.
		If ds.SafeGet("CustomerPay", "BankAccountID", 0) <> Nothing And ds.SafeGet("CustomerPay", "BankRate", 0) <> Nothing Then
			tmpDbl = ds.SafeGet("VIEW", "BankAmt", 0) - ds.SafeGet("VIEW", "ClientAmt", 0)
			If tmpDbl <= -0.01 Then
				JournalHeader.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.RateExpenseKey(CInt(ds.SafeGet("CustomerPay", "CompanyID", 0))), AfABS(tmpDbl), AfABS(tmpDbl), , , , ClientSupplDimensions)
			ElseIf tmpDbl >= 0.01 Then
				JournalHeader.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.RateIncomAccKey(CInt(ds.SafeGet("CustomerPay", "CompanyID", 0))), AfABS(tmpDbl), AfABS(tmpDbl), , , , ClientSupplDimensions)
			End If
		End If

		If Not IsYPClosed(CDate(ds.SafeGet("CustomerPay", "PaymentDate", 0))) Then
			Dim strSQL As String
			strSQL = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
			MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(strSQL, CommonRes.GetStr(ds.SafeGet("CustomerPay", "CustomerPayID", 0)), "Payment")
		Else
			Return False
		End If
		If JournalHeader.Details.Count > 1 Then JournalHeader.Save()
		Return True
	End Function

	''' <summary>
	''' Removes the cash order's journal, found by its ID and the CashOrder journal code, when its
	''' date lies in an open period. It returns False and deletes nothing when the period is closed,
	''' and it never posts anything new.
	''' </summary>
	Public Shared Function ClearCashOrdeCounting(ByVal ds As RKbaseDataSet) As Boolean
		If Not IsYPClosed(CDate(ds.SafeGet("CashOrder", "Date", 0))) Then
			Dim strSQL As String
			strSQL = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
			MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(strSQL, CommonRes.GetStr(ds.SafeGet("CashOrder", "ID", 0)), "CashOrder")
		Else
			Return False
		End If
		Return True
	End Function

#End Region

#End Region

End Class
