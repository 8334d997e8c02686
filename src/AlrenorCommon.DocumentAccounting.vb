' Posts general-ledger journals for supplier payments, warehouse requests and invoices, each read
' from one RKbaseDataSet. Header values come from the document's own table, and totals and account
' keys come from the first row of a "VIEW" table. Each routine builds a JournalHeader and adds
' debit and credit details. It deletes earlier journals with the same reference ID and journal
' code while the period is still open, then saves. False means the period is closed or a needed
' account is missing. Option Compare Text makes the string tests such as "cash", "A" and the
' CountingType cases ignore letter case.
Option Compare Text
Imports RKbaseCommon
Partial Public Class AlrenorCommon
    Inherits TelrariaCommon

    ''' <summary>
    ''' CashAcc may be passed in to skip the lookup below; an empty string counts as Nothing in VB
    ''' string comparison, so "" also triggers the lookup.
    ''' </summary>
    Public Shared Function SupplierPayCounting(ByVal ds As RKbaseDataSet, Optional ByVal CashAcc As String = "") As Boolean
        Dim sSQLCmd As String
        Dim objAttr As JournalDetailAttributeCollection

        ' Company 1 is the fallback when the payment has no CompanyID; CoID is used only to pick
        ' the exchange-rate accounts.
        Dim CoID As Integer = 1
        If CType(ds.SafeGet("SupplierPay", "CompanyID", 0), Object) <> Nothing Then CoID = ds.SafeGet("SupplierPay", "CompanyID", 0)

        ' Partner dimensions are attached only for this client; for others objAttr stays Nothing
        ' and the supplier and client lines carry no attributes.
        If CommonRes.CurrentClient.Client = CommonRes.RKBaseClients.ALRENOR Then
            objAttr = GetPartnerDimension(ds.SafeGet("SupplierPay", "SupplierID", 0))
        End If


        If CashAcc = Nothing Then
            ' A cash payment takes its account from the Currency row of the payment's currency;
            ' any other type uses the first BankAccounts row.
            If CType(ds.SafeGet("SupplierPay", "PaymentType", 0), Object) = "cash" Then
                CashAcc = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select CashAccountKey from Currency where ID=@PARAM0", ds.SafeGet("SupplierPay", "Currency", 0))
            Else
                CashAcc = ds.SafeGet("BankAccounts", "AccountKey", 0)

            End If
        End If
        ' No account could be resolved, so the method stops before anything is deleted.
        If CashAcc = Nothing Then
            Return False
        End If

        ' The company passed here is the raw CompanyID, not the defaulted CoID.
        Dim j As JournalHeader = New JournalHeader("SPayment", ds.SafeGet("SupplierPay", "SupplierPayID", 0), ds.SafeGet("SupplierPay", "PaymentDate", 0), Nothing, ds.SafeGet("VIEW", "Reference", 0), ds.SafeGet("SupplierPay", "CompanyID", 0))
        If CType(ds.SafeGet("SupplierPay", "PaymentType", 0), Object) = "cash" Then
            ' Cash is credited with the net of supplier, supplier-prof and client amounts, e.g.
            ' 100 + 20 - 30 = 90; quantities are netted the same way.
            j.AddDetail(AccountHelper.CreditStr, CashAcc, ds.SafeGet("VIEW", "SupplAmt", 0) + ds.SafeGet("VIEW", "SupplProfAmt", 0) - ds.SafeGet("VIEW", "ClientAmt", 0), ds.SafeGet("VIEW", "SupplQty", 0) + ds.SafeGet("VIEW", "SupplProfQty", 0) - ds.SafeGet("VIEW", "ClientQty", 0), "", 0, "", Nothing)
        Else
            'bank payment
            j.AddDetail(AccountHelper.CreditStr, CashAcc, ds.SafeGet("VIEW", "BankAmt", 0), ds.SafeGet("VIEW", "BankQty", 0), "", 0, "", Nothing)
        End If
        ' A line is added only when its quantity exceeds 0.001 in magnitude, and a non-zero line
        ' without an account key fails the whole posting.
        If afABS(ds.SafeGet("VIEW", "SupplQty", 0)) > 0.001 Then
            If CType(ds.SafeGet("VIEW", "SupplAccKey", 0), Object) = Nothing Then Return False

            j.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "SupplAccKey", 0), ds.SafeGet("VIEW", "SupplAmt", 0), ds.SafeGet("VIEW", "SupplQty", 0), Nothing, 0, Nothing, objAttr)
        End If
        ' Client amounts are credited, offsetting the supplier debits.
        If afABS(ds.SafeGet("VIEW", "ClientQty", 0)) > 0.001 Then
            If CType(ds.SafeGet("VIEW", "ClientAccKey", 0), Object) = Nothing Then Return False
            j.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "ClientAccKey", 0), ds.SafeGet("VIEW", "ClientAmt", 0), ds.SafeGet("VIEW", "ClientQty", 0), Nothing, 0, Nothing, objAttr)
        End If
        If afABS(ds.SafeGet("VIEW", "SupplProfQty", 0)) > 0.001 Then
            If CType(ds.SafeGet("VIEW", "SupplProfAccKey", 0), Object) = Nothing Then Return False
            j.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "SupplProfAccKey", 0), ds.SafeGet("VIEW", "SupplProfAmt", 0), ds.SafeGet("VIEW", "SupplProfQty", 0), Nothing, 0, Nothing, objAttr)
        End If
        ' The rate difference is booked only when both a bank account and a bank rate are set.
        If (CType(ds.SafeGet("SupplierPay", "BankAccountID", 0), Object) <> Nothing) And (CType(ds.SafeGet("SupplierPay", "BankRate", 0), Object) <> Nothing) Then
            ' dif is the bank amount minus the netted total. Example: BankAmt 95 against 100 + 20
            ' - 30 = 90 gives dif 5.
            Dim dif As Double = ds.SafeGet("VIEW", "BankAmt", 0) - (ds.SafeGet("VIEW", "SupplProfAmt", 0) + ds.SafeGet("VIEW", "SupplAmt", 0) - ds.SafeGet("VIEW", "ClientAmt", 0))
            ' A negative dif, e.g. BankAmt 88 against 90 giving -2, is credited as 2 to the rate
            ' income account. Differences within ±0.01 add no line.
            If dif <= -0.01 Then j.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.RateIncomAccKey(CoID), afABS(dif), afABS(dif), "", 0, "", Nothing)
            ' A positive dif, e.g. 5, is debited to the rate expense account, so debits 120 + 5
            ' match credits 95 + 30.
            If dif >= 0.01 Then j.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.RateExpenseKey(CoID), afABS(dif), afABS(dif), "", 0, "", Nothing)
        End If

        ' Old entries are removed only while the period is open, after the account checks above,
        ' so a Return False leaves the payment's entries as they were.
        If Not IsYPClosed(ds.SafeGet("SupplierPay", "PaymentDate", 0)) Then
            sSQLCmd = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            ' The payment ID is turned into a string for the match against ReferenceID.
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sSQLCmd, CommonRes.GetStr(ds.SafeGet("SupplierPay", "SupplierPayID", 0)), "SPayment")
        Else
            Return False
        End If

        ' With only the cash line there is nothing to save, yet old entries are already gone and
        ' True is returned.
        If j.Details.Count > 1 Then j.Save()
        Return True
    End Function

    Public Shared Function WarehouseRequestCounting(ByVal ds As RKbaseDataSet) As Boolean
        ' Here old entries are deleted first, before the expense-account check on the next lines,
        ' so a False from that check comes after the deletion.
        If Not IsYPClosed(ds.SafeGet("WarehouseRequestHeader", "Date", 0)) Then
            Dim sSQLCmd = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            ' Unlike the other two routines, this one uses the dataset's own LocalSqlHelper.
            ds.LocalSqlHelper.ExecuteNonQuery(sSQLCmd, CommonRes.GetStr(ds.SafeGet("WarehouseRequestHeader", "WarehouseRequestHeaderID", 0)), "WhRequest")
        Else
            Return False
        End If

        ' Without an expense account no journal is built.
        If CType(ds.SafeGet("VIEW", "ExpAccKey", 0), Object) = Nothing Then Return False

        ' The request's Reason is passed as the journal text, and company "1" is always used.
        Dim j As JournalHeader = New JournalHeader("WhRequest", ds.SafeGet("WarehouseRequestHeader", "WarehouseRequestHeaderID", 0), ds.SafeGet("WarehouseRequestHeader", "Date", 0), ds.SafeGet("WarehouseRequestHeader", "Reason", 0), "", "1")

        ' Deleted rows are skipped because reading fields of a deleted DataRow throws.
        For Each dr As DataRow In ds.Tables("WarehouseRequestDetail").Rows
            If dr.RowState = DataRowState.Deleted Then Continue For
            ' Each material line is credited with its amount and quantity, and its EntityID goes
            ' into the entity argument.
            j.AddDetail(AccountHelper.CreditStr, dr("MatlAccKey"), ds.SafeGet("MatlAmt", dr), ds.SafeGet("Qty", dr), Nothing, 0, ds.SafeGet("EntityID", dr), Nothing)
        Next

        ' The expense debit uses ExpAmt as both amount and quantity.
        j.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ExpAccKey", 0), ds.SafeGet("VIEW", "ExpAmt", 0), ds.SafeGet("VIEW", "ExpAmt", 0), "", 0, "", Nothing)
        If j.Details.Count > 1 Then j.Save()

        ' When a distribution account is set, a second journal moves the same ExpAmt from the
        ' expense account to it. It shares the code and reference, so the next posting deletes it
        ' together with the first.
        If CType(ds.SafeGet("VIEW", "DistAccKey", 0), Object) <> Nothing Then

            j = New JournalHeader("WhRequest", ds.SafeGet("WarehouseRequestHeader", "WarehouseRequestHeaderID", 0), ds.SafeGet("WarehouseRequestHeader", "Date", 0), ds.SafeGet("WarehouseRequestHeader", "Reason", 0), "", "1")

            j.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "ExpAccKey", 0), ds.SafeGet("VIEW", "ExpAmt", 0), ds.SafeGet("VIEW", "ExpAmt", 0), "", 0, "", Nothing)
            j.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "DistAccKey", 0), ds.SafeGet("VIEW", "ExpAmt", 0), ds.SafeGet("VIEW", "ExpAmt", 0), "", 0, "", Nothing)
            If j.Details.Count > 1 Then j.Save()

        End If
        ' AccStatus is set to 1 after posting, even if no journal had enough details to save.
        ds.LocalSqlHelper.ExecuteNonQuery("update WarehouseRequestHeader set AccStatus=1 where WarehouseRequestHeaderID=@PARAM0", ds.SafeGet("WarehouseRequestHeader", "WarehouseRequestHeaderID", 0))
        Return True
    End Function

    Public Shared Function InvoiceCounting(ByVal ds As RKbaseDataSet) As Boolean

        Dim CoID As Integer = 1
        ' CoID selects the sales VAT account; it falls back to company 1.
        If CType(ds.SafeGet("InvoiceMaster", "CompanyID", 0), Object) <> Nothing Then CoID = ds.SafeGet("InvoiceMaster", "CompanyID", 0)

        If Not IsYPClosed(ds.SafeGet("InvoiceMaster", "InvoiceDate", 0)) Then
            Dim sSQLCmd1 = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            ' This delete runs for every CountingType, including ones matched by no Case below.
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sSQLCmd1, CommonRes.GetStr(ds.SafeGet("InvoiceMaster", "InvoiceID", 0)), "Invoice")
        Else
            Return False
        End If
        ' One empty attribute collection is shared by all invoice detail lines.
        Dim objDimens As JournalDetailAttributeCollection = New JournalDetailAttributeCollection

        Dim j As JournalHeader = New JournalHeader("Invoice", ds.SafeGet("InvoiceMaster", "InvoiceID", 0), ds.SafeGet("InvoiceMaster", "InvoiceDate", 0), Nothing, ds.SafeGet("VIEW", "Reference", 0), "1")
        ' Any CountingType outside the listed values posts nothing and leaves AccStatus alone, but
        ' still returns True after the delete.
        Select Case ds.SafeGet("InvoiceMaster", "CountingType", 0)
            Case "BG", "BGNoVAT"
                ' For InvoiceType "A" only the client debit and a credit on ClientAdvAccKey are
                ' posted; product lines are not.
                If CType(ds.SafeGet("InvoiceMaster", "InvoiceType", 0), Object) = "A" Then
                    j.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ClientAccKey", 0), ds.SafeGet("VIEW", "ClientAmtDt", 0), ds.SafeGet("VIEW", "ClientQtyDt", 0), Nothing, 0, Nothing, objDimens)
                    j.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "ClientAdvAccKey", 0), ds.SafeGet("VIEW", "ClientAdvAmtCt", 0), ds.SafeGet("VIEW", "ClientAdvQtyCt", 0), Nothing, 0, Nothing, objDimens)

                Else
                    j.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ClientAccKey", 0), ds.SafeGet("VIEW", "ClientAmtDt", 0), ds.SafeGet("VIEW", "ClientQtyDt", 0), Nothing, 0, Nothing, objDimens)
                    ' The advance credit is added only when its amount is negative.
                    If ds.SafeGet("VIEW", "ClientAdvAmtCt", 0) < 0 Then j.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "ClientAdvAccKey", 0), ds.SafeGet("VIEW", "ClientAdvAmtCt", 0), ds.SafeGet("VIEW", "ClientAdvQtyCt", 0), Nothing, 0, Nothing, objDimens)

                    For Each dr As DataRow In ds.Tables("InvoiceDetail").Rows
                        If dr.RowState = DataRowState.Deleted Then Continue For


                        ' Each non-deleted detail row credits its product account with AmountBGN
                        ' and Qty.
                        j.AddDetail(AccountHelper.CreditStr, ds.SafeGet("ProdAccKey", dr), ds.SafeGet("AmountBGN", dr), ds.SafeGet("Qty", dr), Nothing, 0, ds.SafeGet("EntityID", dr), objDimens)
                    Next

                End If

                ' BGNoVAT shares this branch but gets no sales VAT line; VATAmt serves as both
                ' amount and quantity.
                If ds.SafeGet("InvoiceMaster", "CountingType", 0) <> "BGNoVAT" Then
                    j.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.SalesVATAccKey(CoID), ds.SafeGet("InvoiceMaster", "VATAmt", 0), ds.SafeGet("InvoiceMaster", "VATAmt", 0), "", 0, "", Nothing)
                End If
                ' Unlike the other routines, Save here does not depend on the detail count.
                j.Save()

                ' The invoice is marked closed only in the two branches that post.
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update InvoiceMaster set AccStatus='Close' where InvoiceID=@PARAM0", ds.SafeGet("InvoiceMaster", "InvoiceID", 0))
            ' These counting types post no VAT line.
            Case "VOD", "Export", "VOD21", "VOD69", "VODFAC"

                If CType(ds.SafeGet("InvoiceMaster", "InvoiceType", 0), Object) = "A" Then
                    j.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ClientAccKey", 0), ds.SafeGet("VIEW", "ClientAmtDt", 0), ds.SafeGet("VIEW", "ClientQtyDt", 0), Nothing, 0, Nothing, objDimens)
                    j.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "ClientAdvAccKey", 0), ds.SafeGet("VIEW", "ClientAdvAmtCt", 0), ds.SafeGet("VIEW", "ClientAdvQtyCt", 0), Nothing, 0, Nothing, objDimens)
                Else
                    j.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ClientAccKey", 0), ds.SafeGet("VIEW", "ClientAmtDt", 0), ds.SafeGet("VIEW", "ClientQtyDt", 0), Nothing, 0, Nothing, objDimens)
                    If ds.SafeGet("VIEW", "ClientAdvAmtCt", 0) < 0 Then j.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "ClientAdvAccKey", 0), ds.SafeGet("VIEW", "ClientAdvAmtCt", 0), ds.SafeGet("VIEW", "ClientAdvQtyCt", 0), Nothing, 0, Nothing, objDimens)
                    For Each dr As DataRow In ds.Tables("InvoiceDetail").Rows
                        If dr.RowState = DataRowState.Deleted Then Continue For

                        j.AddDetail(AccountHelper.CreditStr, ds.SafeGet("ProdAccKey", dr), ds.SafeGet("AmountBGN", dr), ds.SafeGet("Qty", dr), Nothing, 0, ds.SafeGet("EntityID", dr), objDimens)
                    Next

                End If
                j.Save()
                'Factoring
                If CType(ds.SafeGet("InvoiceMaster", "CountingType", 0), Object) = "VODFAC" Then

                    ' Factoring adds a second journal under the same code and reference, with its
                    ' own text.
                    j = New JournalHeader("Invoice", ds.SafeGet("InvoiceMaster", "InvoiceID", 0), ds.SafeGet("InvoiceMaster", "InvoiceDate", 0), "Факторинг", ds.SafeGet("VIEW", "Reference", 0), "1")

                    ' The client debit from the first journal is reversed and moved to the
                    ' partner's factoring account, using the first Partners row.
                    j.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "ClientAccKey", 0), ds.SafeGet("VIEW", "ClientAmtDt", 0), ds.SafeGet("VIEW", "ClientQtyDt", 0), Nothing, 0, Nothing, objDimens)

                    j.AddDetail(AccountHelper.DebitStr, ds.SafeGet("Partners", "FactoringAccKey", 0), ds.SafeGet("VIEW", "ClientAmtDt", 0), ds.SafeGet("VIEW", "ClientQtyDt", 0), Nothing, 0, Nothing, objDimens)
                    j.Save()
                End If
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update InvoiceMaster set AccStatus='Close' where InvoiceID=@PARAM0", ds.SafeGet("InvoiceMaster", "InvoiceID", 0))
        End Select

        Return True
    End Function


End Class
