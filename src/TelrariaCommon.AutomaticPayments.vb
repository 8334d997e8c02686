' Creates automatic customer and supplier payment records from sales orders, bank statement
' selections and invoices, and removes or rebuilds earlier automatic payments when an invoice's
' terms change. Each builder loads an empty record into an RKbaseDSManager, fills the header and
' detail rows, saves, then passes the saved dataset to a counting routine for posting. All
' database work goes through the shared global MSSqlHelper connection and transaction, so these
' writes join whatever transaction the caller has open. Option Compare Text makes every string "="
' test here case-insensitive, so "CASH" matches "cash".
Option Compare Text

Imports CustCommon.CommonDAL
Imports RKbaseCommon
Imports CustCommon.AlrenorCommon

Partial Public Class TelrariaCommon
    ''' <summary>
    ''' Builds one saved customer payment covering a single sales order, for the given amount and
    ''' date, and returns the manager's dataset after posting.
    ''' </summary>
    Public Shared Function CreatePaymentFromSO(ds As RKbaseDataSet, Amount As Double, PaymentDate As Date, WarehouseMasterID As Integer) As RKbaseDataSet
        Dim dsmgr As New RKbaseDSManager
        Dim dr As DataRow
        Dim dtCashReg As New DataTable
        dsmgr.Conn = MSSqlHelper.GlobalMSSqlHelper.Connection
        dsmgr.Trans = MSSqlHelper.GlobalMSSqlHelper.Transaction
        dsmgr.Init("OrderProcessing", "CustomerPay", New CommonCalcs)
        ' The empty record is loaded and a new row added so the header fields set below land on
        ' row 0 of CustomerPay.
        dsmgr.LoadRecord(0, True)
        dsmgr.AddNew()
        ' A cash term gives a cash payment with no bank account; any other value, including an
        ' empty one, gives a check drawn on the order's bank account.
        If ds.SafeGet("TermsOfPayCustomer", "PaymentType", 0) = "cash" Then
            dsmgr.DS.SafeSet("cash", "CustomerPay", "PaymentType", 0)
            dsmgr.DS.SafeSet(Nothing, "CustomerPay", "BankAccountID", 0)
        Else
            dsmgr.DS.SafeSet("check", "CustomerPay", "PaymentType", 0)
            dsmgr.DS.SafeSet(ds.SafeGet("SalesOrderHeader", "BankAccountID", 0), "CustomerPay", "BankAccountID", 0)
        End If
        dsmgr.DS.SafeSet(PaymentDate, "CustomerPay", "PaymentDate", 0)
        dsmgr.DS.SafeSet(ds.SafeGet("SalesOrderHeader", "PartnersID", 0), "CustomerPay", "CustomerID", 0)
        dsmgr.DS.SafeSet(ds.SafeGet("SalesOrderHeader", "CurrencyID", 0), "CustomerPay", "Currency", 0)
        dsmgr.DS.SafeSet(ds.SafeGet("SalesOrderHeader", "CompanyID", 0), "CustomerPay", "CompanyID", 0)
        ' Origin "A" marks the payment as automatic; the cleanup queries in this file select only
        ' payments with Origin 'A'.
        dsmgr.DS.SafeSet("A", "CustomerPay", "Origin", 0)
        ' WarehouseMasterID is stored only for the freshmen client and is ignored for all others.
        If CurrentClient.Client = RKBaseClients.freshmen Then
            dsmgr.DS.SafeSet(WarehouseMasterID, "CustomerPay", "WarehouseMasterID", 0)
        End If
        ' The detail row is added to the table before its fields are filled, so it is already part
        ' of the dataset when Save runs.
        dr = dsmgr.DS.Tables("CustomerPayDetl").NewRow
        dsmgr.DS.Tables("CustomerPayDetl").Rows.Add(dr)
        dr("SalesOrderHeaderID") = ds.SafeGet("SalesOrderHeader", "SalesOrderHeaderID", 0)
        dr("DocType") = "I"
        dr("Amount") = Amount
        dsmgr.Save()
        ' The MakeCounting flag is written after Save and only when the PaymentsAutoCont setting
        ' is on, but the counting call below runs in both cases.
        If SettingBool("PaymentsAutoCont") Then
            dsmgr.DS.SafeSet(1, "VIEW", "MakeCounting", 0)
        End If
        AlrenorCommon.CustomerPayCounting(dsmgr.DS)
        Return dsmgr.DS
    End Function
    ''' <summary>
    ''' Builds one check payment for a partner from bank statement lines. With isFree the selection
    ''' holds plain amounts; otherwise it holds invoice rows whose full BalDue is paid.
    ''' </summary>
    Public Shared Function CreatePaymentFromBankStatement(bankAccountID As Integer, paymentDate As Date, partnersID As Integer, currency As String, warehouseID As Integer, selection As List(Of Object), bankReference As String, companyID As Integer, statementNumber As String, isFree As Boolean) As RKbaseDataSet
        Dim dsmgr As New RKbaseDSManager
        Dim dr As DataRow
        dsmgr.Conn = MSSqlHelper.GlobalMSSqlHelper.Connection
        dsmgr.Trans = MSSqlHelper.GlobalMSSqlHelper.Transaction
        dsmgr.Init("OrderProcessing", "CustomerPay", New CommonCalcs)
        dsmgr.LoadRecord(0, True)
        dsmgr.AddNew()
        dsmgr.DS.SafeSet("check", "CustomerPay", "PaymentType", 0)
        dsmgr.DS.SafeSet(companyID, "CustomerPay", "CompanyID", 0)
        dsmgr.DS.SafeSet(currency, "CustomerPay", "Currency", 0)
        dsmgr.DS.SafeSet(paymentDate, "CustomerPay", "PaymentDate", 0)
        dsmgr.DS.SafeSet(partnersID, "CustomerPay", "CustomerID", 0)
        dsmgr.DS.SafeSet(bankAccountID, "CustomerPay", "BankAccountID", 0)
        dsmgr.DS.SafeSet("A", "CustomerPay", "Origin", 0)
        If CurrentClient.Client = RKBaseClients.freshmen Then
            dsmgr.DS.SafeSet(warehouseID, "CustomerPay", "WarehouseMasterID", 0)
            dsmgr.DS.SafeSet(statementNumber, "CustomerPay", "BankStatementNo", 0)
        End If
        If isFree Then
            ' The typed loop variable casts each element, so a selection that holds DataRows while
            ' isFree is True fails with an InvalidCastException, and so does the opposite case.
            For Each item As Decimal In selection
                dr = dsmgr.DS.Tables("CustomerPayDetl").NewRow
                dsmgr.DS.Tables("CustomerPayDetl").Rows.Add(dr)
                ' Free amounts are linked to no document; each becomes a detail of DocType "I"
                ' carrying only its amount.
                dr("DocType") = "I"
                dr("Amount") = item
            Next
        Else
            For Each item As DataRow In selection
                dr = dsmgr.DS.Tables("CustomerPayDetl").NewRow
                dsmgr.DS.Tables("CustomerPayDetl").Rows.Add(dr)
                ' "SO" rows link to a sales order under DocType "I", "S" rows link to a cash sale,
                ' and any other type links to an invoice and keeps its own type as DocType.
                If GetStr(item("InvoiceType")) = "SO" Then
                    dr("SalesOrderHeaderID") = GetLong(item("InvoiceID"))
                    dr("DocType") = "I"
                    dr("Amount") = GetDecimal(item("BalDue"))
                ElseIf GetStr(item("InvoiceType")) = "S" Then
                    dr("CashSalesID") = GetLong(item("InvoiceID"))
                    dr("DocType") = GetStr(item("InvoiceType"))
                    dr("Amount") = GetDecimal(item("BalDue"))
                Else
                    dr("InvoiceID") = GetLong(item("InvoiceID"))
                    ' The cash sale link is copied only when positive, so an empty or zero
                    ' CashSalesID leaves the column unset.
                    If GetInt(item("CashSalesID")) > 0 Then dr("CashSalesID") = GetInt(item("CashSalesID"))
                    dr("DocType") = GetStr(item("InvoiceType"))
                    dr("Amount") = GetDecimal(item("BalDue"))
                End If
            Next
        End If
        dsmgr.Save()
        ' Unlike CreatePaymentFromSO, posting is always requested here, whatever the
        ' PaymentsAutoCont setting is.
        dsmgr.DS.SafeSet(1, "VIEW", "MakeCounting", 0)
        ' Only the telraria client posts through the unqualified CustomerPayCounting. Every other
        ' client posts through AlrenorCommon.
        If CurrentClient.Client = RKBaseClients.telraria Then
            CustomerPayCounting(dsmgr.DS)
        Else
            AlrenorCommon.CustomerPayCounting(dsmgr.DS)
        End If
        ' Only rows linked to an invoice get a status refresh. Sales-order, cash-sale and free
        ' rows all have no InvoiceID and are skipped.
        For Each row As DataRow In dsmgr.DS.Tables("CustomerPayDetl").Rows
            If GetLong(row("InvoiceID")) > 0 Then UpdateInvoiceStatus(GetLong(row("InvoiceID")), Nothing)
        Next
        ' The bank reference is written by a direct update after Save, reading CustomerPayID from
        ' the saved dataset, so it relies on Save having filled the new key.
        Dim SQL As String = "update CustomerPay set BankReference=@PARAM1 where CustomerPayID=@PARAM0"
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(SQL, dsmgr.DS.SafeGet("CustomerPay", "CustomerPayID", 0), bankReference)
        Return dsmgr.DS
    End Function
    ''' <summary>
    ''' Adds a bank account for a partner only when that IBAN is not already stored for them; an
    ''' existing row is left unchanged, so a new BIC or bank name given for it is dropped.
    ''' </summary>
    Public Shared Sub UpdatePartnersBankAccounts(IBAN As String, BIC As String, BankName As String, CurrencyID As String, PartnersID As Integer)
        If GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select count(*) from PartnersBankAccounts where IBAN=@PARAM0 and PartnersID=@PARAM1", IBAN, PartnersID)) = 0 Then
            ' New accounts are always inserted as active (Active = 1).
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("insert into PartnersBankAccounts (IBAN,BIC,BankName,CurrencyID,PartnersID,Active) " & vbCrLf &
                                                          "VALUES(@PARAM0,@PARAM1,@PARAM2,@PARAM3,@PARAM4,1)", IBAN, BIC, BankName, CurrencyID, PartnersID)
        End If
    End Sub
    ''' <summary>
    ''' Keeps a supplier invoice's automatic payment in line with its terms: КК and КАО terms get a
    ''' fresh payment, any other terms lose an earlier automatic cash payment. The paid status is
    ''' then recomputed.
    ''' </summary>
    Public Shared Sub ManageSupplPayments(ds As RKbaseDataSet)
        Dim dt As New DataTable
        Dim SQL As String
        If ds.SafeGet("SupplierInvoiceMaster", "TermsCode", 0) = "КК" Or ds.SafeGet("SupplierInvoiceMaster", "TermsCode", 0) = "КАО" Then
            CreateSupplPayment(ds)
        Else
            ' Finds automatic cash payments whose detail matches this invoice's ID and type;
            ' payments of other types or entered by hand are not touched.
            SQL = "SELECT d.SupplierPayDetlID,d.SupplierPayID FROM SupplierPayDetl d,SupplierPay p WHERE d.SupplierPayID=p.SupplierPayID and d.SupplierInvoiceID=@PARAM0 and p.PaymentType in ('cash') AND d.Type=@PARAM1 and p.Origin='A'"
            MSSqlHelper.GlobalMSSqlHelper.FillDataTable(dt, SQL, False, ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0), ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0))
            ' Because of this early return, neither the deletion nor the paid status update runs
            ' when more than one payment matches.
            If dt.Rows.Count > 1 Then Return 'multimple payments - situation not supported, user must delete auto payments and invoice status
            If dt.Rows.Count = 1 Then
                'delete payment and gl
                SQL = "DELETE FROM GLJournalHeader WHERE ReferenceID=@PARAM0 and JournalCode='SPayment'"
                ' The journal is selected with JournalCode 'SPayment' and ReferenceID equal to the
                ' payment ID, then the payment header is deleted.
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(SQL, GetInt(dt.Rows(0)("SupplierPayID")))
                SQL = "DELETE FROM SupplierPay WHERE SupplierPayID=@PARAM0"
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(SQL, GetInt(dt.Rows(0)("SupplierPayID")))
            End If
        End If
        'update invoice status
        UpdatePaidStatus(ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0))
    End Sub
    ''' <summary>
    ''' Replaces any earlier automatic payment for a supplier invoice with a new one for the full
    ''' invoice total, then posts it to the bank account key taken from the saved dataset.
    ''' </summary>
    Public Shared Sub CreateSupplPayment(ds As RKbaseDataSet)
        Dim dsmgr As New RKbaseDSManager
        Dim dr As DataRow
        Dim dt As New DataTable
        Dim SQL As String
        ' This match takes automatic payments of any type but leaves out reduction details, so a
        ' reduction does not count toward the single-payment check.
        SQL = "SELECT d.SupplierPayDetlID,d.SupplierPayID FROM SupplierPayDetl d,SupplierPay p WHERE d.SupplierPayID=p.SupplierPayID and d.SupplierInvoiceID=@PARAM0 and p.Origin='A' AND ISNULL(d.IsReduction,0)=0"
        MSSqlHelper.GlobalMSSqlHelper.FillDataTable(dt, SQL, False, ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0))
        If dt.Rows.Count > 1 Then Return 'multimple payments - situation not supported, user must delete auto payments and invoice status
        ' Removing the one earlier payment first means a repeated call replaces the payment rather
        ' than adding a second one.
        If dt.Rows.Count = 1 Then
            'delete payment and gl
            SQL = "DELETE FROM GLJournalHeader WHERE ReferenceID=@PARAM0 and JournalCode='SPayment'"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(SQL, GetInt(dt.Rows(0)("SupplierPayID")))
            SQL = "DELETE FROM SupplierPay WHERE SupplierPayID=@PARAM0"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(SQL, GetInt(dt.Rows(0)("SupplierPayID")))
        End If
        dsmgr.Conn = MSSqlHelper.GlobalMSSqlHelper.Connection
        dsmgr.Trans = MSSqlHelper.GlobalMSSqlHelper.Transaction
        dsmgr.Init("Purchasing", "SupplierPayment", New CommonCalcs)
        dsmgr.LoadRecord(0, True)
        dsmgr.AddNew()
        ' КК and КАО give cash, ПОС gives POS, and any other term keeps the PaymentType that
        ' AddNew left.
        If InList(ds.SafeGet("SupplierInvoiceMaster", "TermsCode", 0), "КК", "КАО") Then
            dsmgr.DS.SafeSet("cash", "SupplierPay", "PaymentType", 0)
        ElseIf ds.SafeGet("SupplierInvoiceMaster", "TermsCode", 0) = "ПОС" Then
            dsmgr.DS.SafeSet("POS", "SupplierPay", "PaymentType", 0)
        End If

        dsmgr.DS.SafeSet(ds.SafeGet("SupplierInvoiceMaster", "InvoiceDate", 0), "SupplierPay", "PaymentDate", 0)
        dsmgr.DS.SafeSet(ds.SafeGet("SupplierInvoiceMaster", "SupplierID", 0), "SupplierPay", "SupplierID", 0)
        dsmgr.DS.SafeSet(ds.SafeGet("SupplierInvoiceMaster", "CurrencyID", 0), "SupplierPay", "Currency", 0)
        dsmgr.DS.SafeSet(ds.SafeGet("SupplierInvoiceMaster", "CompanyID", 0), "SupplierPay", "CompanyID", 0)
        dsmgr.DS.SafeSet("A", "SupplierPay", "Origin", 0)
        dr = dsmgr.DS.Tables("SupplierPayDetl").NewRow
        dsmgr.DS.Tables("SupplierPayDetl").Rows.Add(dr)
        dr("SupplierInvoiceID") = ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0)
        dr("Type") = ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0)
        ' Type "К" is stored as a negative payment. For example, InvoiceAmt 100 and VatAmt 20 give
        ' -120, and any other type gives 120.
        If ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0) = "К" Then
            dr("Amount") = -(ds.SafeGet("SupplierInvoiceMaster", "InvoiceAmt", 0) + ds.SafeGet("SupplierInvoiceMaster", "VatAmt", 0))
        Else
            dr("Amount") = ds.SafeGet("SupplierInvoiceMaster", "InvoiceAmt", 0) + ds.SafeGet("SupplierInvoiceMaster", "VatAmt", 0)
        End If
        ' Here the counting flag is set before Save, so it is saved together with the record.
        dsmgr.DS.SafeSet(1, "VIEW", "MakeCounting", 0)
        dsmgr.Save()
        SupplierPayCounting(dsmgr.DS, dsmgr.DS.SafeGet("VIEW", "BankAccKey", 0))
    End Sub
    ''' <summary>
    ''' The customer side of ManageSupplPayments: КЕШ, КНП, ПОС, КНПП and КНРВ terms rebuild the
    ''' automatic payment, and other terms delete a single earlier automatic cash or POS payment.
    ''' The invoice status is then refreshed by ID and type.
    ''' </summary>
    Public Shared Sub ManagePayments(ds As RKbaseDataSet)
        Dim dt As New DataTable
        Dim SQL As String
        If ds.SafeGet("InvoiceMaster", "TermsCode", 0) = "КЕШ" Or
                ds.SafeGet("InvoiceMaster", "TermsCode", 0) = "КНП" Or
                ds.SafeGet("InvoiceMaster", "TermsCode", 0) = "ПОС" Or
                ds.SafeGet("InvoiceMaster", "TermsCode", 0) = "КНПП" Or
                ds.SafeGet("InvoiceMaster", "TermsCode", 0) = "КНРВ" Then
            CreatePayment(ds)
        Else
            SQL = "SELECT d.CustomerPayDetlID,d.CustomerPayID FROM CustomerPayDetl d,CustomerPay p WHERE d.CustomerPayID=p.CustomerPayID and d.InvoiceID=@PARAM0 and p.PaymentType in ('cash','POS') AND d.DocType=@PARAM1 and p.Origin='A'"
            MSSqlHelper.GlobalMSSqlHelper.FillDataTable(dt, SQL, False, ds.SafeGet("InvoiceMaster", "InvoiceID", 0), ds.SafeGet("InvoiceMaster", "InvoiceType", 0))
            ' With more than one match the method returns early, so UpdateInvoiceStatus is also
            ' skipped.
            If dt.Rows.Count > 1 Then Return 'multimple payments - situation not supported, user must delete auto payments and invoice status
            If dt.Rows.Count = 1 Then
                'delete payment and gl
                SQL = "DELETE FROM GLJournalHeader WHERE ReferenceID=@PARAM0 and JournalCode='Payment'"
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(SQL, GetInt(dt.Rows(0)("CustomerPayID")))
                SQL = "DELETE FROM CustomerPay WHERE CustomerPayID=@PARAM0"
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(SQL, GetInt(dt.Rows(0)("CustomerPayID")))
            End If
        End If
        'update invoice status
        UpdateInvoiceStatus(ds.SafeGet("InvoiceMaster", "InvoiceID", 0), ds.SafeGet("InvoiceMaster", "InvoiceType", 0))
    End Sub
    ''' <summary>
    ''' Rebuilds the automatic customer payment for an invoice at its full total with VAT. It posts
    ''' only when the invoice's own dataset requests counting or the invoice is closed.
    ''' </summary>
    Public Shared Sub CreatePayment(ds As RKbaseDataSet)
        Dim dsmgr As New RKbaseDSManager
        Dim dr As DataRow
        Dim dt As New DataTable
        Dim SQL As String
        ' Unlike the query in ManagePayments, this one matches automatic payments of any payment
        ' type.
        SQL = "SELECT d.CustomerPayDetlID,d.CustomerPayID FROM CustomerPayDetl d,CustomerPay p WHERE d.CustomerPayID=p.CustomerPayID and d.InvoiceID=@PARAM0 and d.DocType=@PARAM1 and p.Origin='A'"
        MSSqlHelper.GlobalMSSqlHelper.FillDataTable(dt, SQL, False, ds.SafeGet("InvoiceMaster", "InvoiceID", 0), ds.SafeGet("InvoiceMaster", "InvoiceType", 0))
        If dt.Rows.Count > 1 Then Return 'multimple payments - situation not supported, user must delete auto payments and invoice status
        If dt.Rows.Count = 1 Then
            'delete payment and gl
            SQL = "DELETE FROM GLJournalHeader WHERE ReferenceID=@PARAM0 and JournalCode='Payment'"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(SQL, GetInt(dt.Rows(0)("CustomerPayID")))
            SQL = "DELETE FROM CustomerPay WHERE CustomerPayID=@PARAM0"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(SQL, GetInt(dt.Rows(0)("CustomerPayID")))
        End If


        dsmgr.Conn = MSSqlHelper.GlobalMSSqlHelper.Connection
        dsmgr.Trans = MSSqlHelper.GlobalMSSqlHelper.Transaction
        dsmgr.Init("OrderProcessing", "CustomerPay", New CommonCalcs)
        dsmgr.LoadRecord(0, True)
        dsmgr.AddNew()
        ' КЕШ and КНП give cash and ПОС gives POS. КНПП and КНРВ get a type only in the telraria
        ' branch below; otherwise they keep the default.
        If InList(ds.SafeGet("InvoiceMaster", "TermsCode", 0), "КЕШ", "КНП") Then
            dsmgr.DS.SafeSet("cash", "CustomerPay", "PaymentType", 0)
        ElseIf ds.SafeGet("InvoiceMaster", "TermsCode", 0) = "ПОС" Then
            dsmgr.DS.SafeSet("POS", "CustomerPay", "PaymentType", 0)
        End If
        dsmgr.DS.SafeSet(ds.SafeGet("InvoiceMaster", "InvoiceDate", 0), "CustomerPay", "PaymentDate", 0)
        dsmgr.DS.SafeSet(ds.SafeGet("InvoiceMaster", "PartnersID", 0), "CustomerPay", "CustomerID", 0)
        dsmgr.DS.SafeSet(ds.SafeGet("InvoiceMaster", "CurrencyID", 0), "CustomerPay", "Currency", 0)
        dsmgr.DS.SafeSet(ds.SafeGet("InvoiceMaster", "CompanyID", 0), "CustomerPay", "CompanyID", 0)
        dsmgr.DS.SafeSet("A", "CustomerPay", "Origin", 0)
        dr = dsmgr.DS.Tables("CustomerPayDetl").NewRow
        dsmgr.DS.Tables("CustomerPayDetl").Rows.Add(dr)
        dr("InvoiceID") = ds.SafeGet("InvoiceMaster", "InvoiceID", 0)
        dr("DocType") = ds.SafeGet("InvoiceMaster", "InvoiceType", 0)
        ' Type "C" is stored as a negative amount. For example, InvoiceAmt 100 and VatAmt 20 give
        ' -120.
        If ds.SafeGet("InvoiceMaster", "InvoiceType", 0) = "C" Then
            dr("Amount") = -(ds.SafeGet("InvoiceMaster", "InvoiceAmt", 0) + ds.SafeGet("InvoiceMaster", "VatAmt", 0))
        Else
            dr("Amount") = ds.SafeGet("InvoiceMaster", "InvoiceAmt", 0) + ds.SafeGet("InvoiceMaster", "VatAmt", 0)
        End If

        dsmgr.DS.SafeSet(1, "VIEW", "MakeCounting", 0)
        ' When the Company setting is telraria, which is matched case-insensitively, КНПП and КНРВ
        ' become cash payments, each pointed at its own fixed cash account key in VIEW.
        If SettingStr("Company") = "telraria" AndAlso InList(ds.SafeGet("InvoiceMaster", "TermsCode", 0), "КНПП", "КНРВ") Then
            dsmgr.DS.SafeSet("cash", "CustomerPay", "PaymentType", 0)
            If ds.SafeGet("InvoiceMaster", "TermsCode", 0) = "КНПП" Then
                dsmgr.DS.SafeSet("4980-040007/01", "VIEW", "CashAccKey", 0)
            ElseIf ds.SafeGet("InvoiceMaster", "TermsCode", 0) = "КНРВ" Then
                dsmgr.DS.SafeSet("4980-040006/01", "VIEW", "CashAccKey", 0)
            End If
        End If
        dsmgr.Save()
        ' The test reads the incoming invoice dataset, not the new payment; the MakeCounting set
        ' above on dsmgr.DS only travels with the dataset passed to counting. Because Or is not
        ' short-circuiting, both operands are always evaluated.
        If ds.SafeGet("VIEW", "MakeCounting", 0) > 0 Or ds.SafeGet("InvoiceMaster", "AccStatus", 0) = "Close" Then
            CustomerPayCounting(dsmgr.DS)
        End If

    End Sub
End Class
