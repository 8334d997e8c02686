Imports CustCommon
Imports RKbaseCommon

''' <summary>The jobs of TelrariaCommon: its ledger postings, payments, documents and reports.</summary>
<Collection("db")>
Partial Public Class TelrariaTests
    Private ReadOnly db As Database
    ''' <summary>A date in an open period of the current year.</summary>
    Private ReadOnly Day As Date = New Date(Today.Year, Today.Month, 1)

    Public Sub New(db As Database)
        Me.db = db
        ' Each test starts from empty company, account and journal tables, so journal checks such
        ' as the MAX(Date) in the warehouse test see only headers that the test itself posted.
        db.Sql.ExecuteNonQuery("DELETE FROM Company; DELETE FROM AccountMaster; DELETE FROM GLJournalHeader")
        ' ClosedPeriod is two months before Day, so postings dated Day fall in an open period. The
        ' VAT and rate-difference accounts set here are the ones the expected journals use, such
        ' as 4532 for sales VAT and 624 for the rate expense.
        db.Sql.ExecuteNonQuery("INSERT INTO Company (CompanyID, ClosedPeriod, SalesVATAccKey, PurchaseVATAccKey, RateIncomeAccKey, RateExpenseAccKey) VALUES (1, @PARAM0, '4532', '4531', '724', '624')", Day.AddMonths(-2))
        ' string_to_array and unnest turn the comma list into one AccountMaster row per key, all
        ' for Day's year, which gives every account that the expected journals name a row for that
        ' year.
        db.Sql.ExecuteNonQuery("INSERT INTO AccountMaster (AccountKey, Year, CompanyCode) SELECT k, @PARAM0, 1 FROM unnest(string_to_array('4532,4531,724,624,411,412,401,501,503,302,304,601,602,611,702,701,303,9', ',')) k", Day.Year)
    End Sub

    ''' <summary>A document of a form, read as the host reads it.</summary>
    Private Shared Function Doc(moduleName As String, form As String, id As Object) As RKbaseDataSet
        ' The manager is initialised for the module and form before LoadRecord, and the loaded
        ' DataSet is what the counting methods receive.
        Dim m As New RKbaseDSManager()
        m.Init(moduleName, form, Nothing)
        m.LoadRecord(id)
        Return m.DS
    End Function

    ''' <summary>Fills the VIEW fields (name, value, ...), adding the columns a form lacks.</summary>
    Private Shared Sub SetView(ds As RKbaseDataSet, view As Object())
        ' Values go into the first row of the VIEW table, which is created when the form has none.
        Dim v = If(ds.Tables.Contains("VIEW"), ds.Tables("VIEW"), ds.Tables.Add("VIEW"))
        If v.Rows.Count = 0 Then v.Rows.Add(v.NewRow())
        ' The array holds name, value pairs, so the loop steps by two. A new column takes its type
        ' from the value, or String when the value is Nothing, and Nothing is stored as DBNull.
        For i = 0 To view.Length - 1 Step 2
            If Not v.Columns.Contains(CStr(view(i))) Then v.Columns.Add(CStr(view(i)), If(view(i + 1) Is Nothing, GetType(String), view(i + 1).GetType()))
            v.Rows(0)(CStr(view(i))) = If(view(i + 1), DBNull.Value)
        Next
    End Sub

    ''' <summary>The lines of the journals of a document: "D account amount" / "C account amount", in order.</summary>
    Private Function Journal(code As String, ref As Object) As String
        ' The reference is compared as text. Ordering by header and then detail ID keeps the lines
        ' in posting order across several journals of one document.
        Dim dt = db.Sql.LoadDataTable("SELECT d.AccountKey, d.DebitAmount, d.CreditAmount FROM GLJournalDetail d JOIN GLJournalHeader h ON h.ID = d.GLJournalHeaderID WHERE h.JournalCode = @PARAM0 AND h.ReferenceID = @PARAM1 ORDER BY h.ID, d.ID", False, code, CStr(ref))
        ' A line reads C when its debit is null or zero, and then shows the credit; otherwise it
        ' reads D and shows the debit. The "0.##" format gives 30 as "30" and keeps 195.58 and
        ' signs, so a debit of -12 reads "D 411 -12".
        Return String.Join(", ", dt.Rows.Cast(Of DataRow).Select(Function(r) If(IsDBNull(r("DebitAmount")) OrElse CDec(r("DebitAmount")) = 0, "C ", "D ") & CStr(r("AccountKey")) & " " & CDec(If(IsDBNull(r("DebitAmount")) OrElse CDec(r("DebitAmount")) = 0, r("CreditAmount"), r("DebitAmount"))).ToString("0.##")))
    End Function

    ' ---- E. Ledger postings

    <Fact>
    Public Sub InvoiceCountingSplitsTheCustomerLineBetweenManagementAndCommerce()
        db.Sql.ExecuteNonQuery("DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM Partners")
        db.Sql.ExecuteNonQuery("INSERT INTO Partners (PartnersID, CustomerType) VALUES (7, 'I')")
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, InvoiceDate, CountingType, InvoiceType, VATAmt, PartnersID) VALUES (501, @PARAM0, 'BG', 'I', 20, 7)", Day)
        ' The net lines total 30 + 70 = 100, and with VAT of 20 that gives the 120 put on the
        ' client account below.
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceDetail (InvoiceID, ProdAccKey, AmountBGN, Qty, EntityID) VALUES (501, '702', 30, 1, 'P1'), (501, '701', 70, 2, 'P2')")
        Dim ds = Doc("OrderProcessing", "Invoice", 501)
        SetView(ds, {"ClientAccKey", "411", "ClientAmtDt", 120D, "ClientQtyDt", 120D, "ClientAdvAmtCt", 0D})
        Assert.True(TelrariaCommon.InvoiceCounting(ds))
        ' Posting a second time still leaves exactly the four lines checked next and, as the count
        ' below confirms, a single Invoice header.
        TelrariaCommon.InvoiceCounting(ds)
        Assert.Equal("C 702 30, C 701 70, D 411 120, C 4532 20", Journal("Invoice", 501))
        ' The weights follow each product line's share of the 100 net: 30/100 = 0.3 and 70/100 =
        ' 0.7.
        Dim w = db.Sql.LoadDataTable("SELECT a.Value, a.Weight FROM GLJournalDetailAttr a JOIN GLJournalDetail d ON d.ID = a.GLJournalDetailID WHERE d.AccountKey = '411' ORDER BY a.Value", False)
        Assert.Equal("COM 0.3, MAN 0.7", String.Join(", ", w.Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & CDec(r(1)).ToString("0.##"))))
        Assert.Equal("Close", db.Sql.ExecuteScalar("SELECT AccStatus FROM InvoiceMaster WHERE InvoiceID = 501"))
        ' A closed period keeps the posted journal as it is.
        db.Sql.ExecuteNonQuery("UPDATE Company SET ClosedPeriod = @PARAM0", Day)
        ' With ClosedPeriod moved to Day, the invoice date is no longer after the closed period,
        ' so the call returns False.
        Assert.False(TelrariaCommon.InvoiceCounting(ds))
        Assert.Equal(1, CInt(db.Sql.ExecuteScalar("SELECT COUNT(*) FROM GLJournalHeader WHERE JournalCode = 'Invoice'")))
    End Sub

    <Fact>
    Public Sub CDMemoCountingReversesACreditMemo()
        db.Sql.ExecuteNonQuery("DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM Partners")
        db.Sql.ExecuteNonQuery("INSERT INTO Partners (PartnersID, CustomerType) VALUES (7, 'C')")
        ' InvoiceType 'C' marks a credit memo, with net 10 and VAT 2.
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, InvoiceDate, CountingType, InvoiceType, VATAmt, PartnersID) VALUES (502, @PARAM0, 'BG', 'C', 2, 7)", Day)
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceDetail (InvoiceID, ProdAccKey, AmountBGN, CorrQty, EntityID) VALUES (502, '701', 10, 1, 'P2')")
        Dim ds = Doc("OrderProcessing", "CreditDebitMemoNew", 502)
        SetView(ds, {"ClientAccKey", "411", "ClientAmtDt", 12D, "ClientQtyDt", 12D})
        Assert.True(TelrariaCommon.CDMemoCounting(ds))
        ' Every line of the memo is posted with a negative sign: the net -10, the VAT -2 and the
        ' client total -12.
        Assert.Equal("C 701 -10, D 411 -12, C 4532 -2", Journal("DCMemo", 502))
    End Sub

    <Fact>
    Public Sub SupplierPayCountingPostsTheBankPaymentAndItsRateDifference()
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierPayDetl; DELETE FROM SupplierPay; DELETE FROM BankAccounts")
        db.Sql.ExecuteNonQuery("INSERT INTO BankAccounts (BankAccountID, AccountKey) VALUES (3, '503')")
        ' The payment is 100 EUR at a bank rate of 1.96, drawn from bank account 3, whose ledger
        ' account is 503.
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierPay (SupplierPayID, PaymentDate, PaymentType, Currency, CompanyID, BankAccountID, BankRate, SupplierID) VALUES (61, @PARAM0, 'bank', 'EUR', 1, 3, 1.96, 9)", Day)
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierPayDetl (SupplierPayID, Amount, InvoiceType, IsReduction) VALUES (61, 100, 'I', 0)")
        Dim ds = Doc("Purchasing", "SupplierPayment", 61)
        ' BankAmt is 100 × 1.96 = 196, while the supplier side carries 195.58 for the same 100.
        ' The 0.42 difference is debited to 624, the company's RateExpenseAccKey.
        SetView(ds, {"Reference", "PP 1", "BankAmt", 196D, "BankQty", 100D, "SupplAccKey", "401", "SupplAmt", 195.58D, "SupplQty", 100D,
                     "SupplProfAmt", 0D, "SupplProfQty", 0D, "ClientQty", 0D, "ClientAmt", 0D})
        Assert.True(TelrariaCommon.SupplierPayCounting(ds))
        Assert.Equal("D 401 195.58, D 624 0.42, C 503 196", Journal("SPayment", 61))
    End Sub

    <Fact>
    Public Sub CustomerPayCountingPostsACashPaymentNetOfTheSupplierOffset()
        db.Sql.ExecuteNonQuery("DELETE FROM CustomerPayDetl; DELETE FROM CustomerPay; DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM Partners")
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, InvoiceDate, PartnersID) VALUES (503, @PARAM0, 7)", Day)
        db.Sql.ExecuteNonQuery("INSERT INTO CustomerPay (CustomerPayID, PaymentDate, PaymentType, CompanyID, CustomerID) VALUES (71, @PARAM0, 'cash', 1, 7)", Day)
        db.Sql.ExecuteNonQuery("INSERT INTO CustomerPayDetl (CustomerPayID, InvoiceID, Amount, IsReduction) VALUES (71, 503, 50, 0)")
        Dim ds = Doc("OrderProcessing", "CustomerPay", 71)
        ' The supplier and bank amounts are zero, so only the cash and client lines are expected.
        SetView(ds, {"CashAccKey", "501", "ClientAccKey", "411", "ClientAmt", 50D, "ClientQty", 50D, "SupplierAccKey", "401", "SupplierAmt", 0D, "SupplierQty", 0D, "BankAmt", 0D, "BankQty", 0D})
        Assert.True(TelrariaCommon.CustomerPayCounting(ds))
        Assert.Equal("D 501 50, C 411 50", Journal("Payment", 71))
    End Sub

    <Fact>
    Public Sub CashOrderCountingBooksAnOutgoingOrderAndOnlyClearsARejectedOne()
        db.Sql.ExecuteNonQuery("DELETE FROM CashOrder")
        db.Sql.ExecuteNonQuery("INSERT INTO CashOrder (ID, Date, Status, Type, PaymentType, CashAccKey, DepartmentID, CompanyID) VALUES (81, @PARAM0, 'CLOSE', 'OUT', 'cash', '501', 4, 1)", Day)
        Dim ds = Doc("Accounting", "CashOrder", 81)
        SetView(ds, {"ClientAccKey", "412", "ClientAmt", 30D, "ClientQty", 30D})
        Assert.True(TelrariaCommon.CashOrderCounting(ds))
        Assert.Equal("C 501 30, D 412 30", Journal("CashOrder", 81))
        ' Changing only the status in the loaded DataSet, with no reload, is enough to drive the
        ' second call.
        ds.Tables("CashOrder").Rows(0)("Status") = "REJECTED"
        Assert.True(TelrariaCommon.CashOrderCounting(ds))
        ' A rejected order still returns True, but its lines are removed and none are written.
        Assert.Equal("", Journal("CashOrder", 81))
    End Sub

    <Fact>
    Public Sub WarehouseRequestCountingMovesTheMaterialsToExpenseAtMonthEnd()
        db.Sql.ExecuteNonQuery("DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, Date, Reason) VALUES (91, @PARAM0, 'repair')", Day)
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestDetail (WarehouseRequestHeaderID, MatlAccKey, MatlAmt, Qty, EntityID) VALUES (91, '302', 15, 3, 'M1'), (91, '304', 5, 1, 'M2')")
        Dim ds = Doc("Warehouse", "WarehouseRequest", 91)
        ' The materials total 15 + 5 = 20, which matches ExpAmt.
        SetView(ds, {"ExpAccKey", "601", "ExpAmt", 20D, "DistAccKey", "9"})
        Assert.True(TelrariaCommon.WarehouseRequestCounting(ds))
        ' The materials are first moved to expense 601, and that expense is then carried to
        ' DistAccKey 9.
        Assert.Equal("D 601 20, C 302 15, C 304 5, C 601 20, D 9 20", Journal("WhRequest", 91))
        ' The journal is dated on the last day of Day's month, not on the request date.
        Assert.Equal(New Date(Day.Year, Day.Month, Date.DaysInMonth(Day.Year, Day.Month)), db.Sql.ExecuteScalar("SELECT MAX(Date) FROM GLJournalHeader"))
        Assert.Equal(1, CInt(db.Sql.ExecuteScalar("SELECT AccStatus FROM WarehouseRequestHeader WHERE WarehouseRequestHeaderID = 91")))
    End Sub

    <Fact>
    Public Sub TechOrderCountingCreditsMaterialsAndDebitsTheProduct()
        ' Only the two components this test creates are removed, and the stock journal they are
        ' costed from is cleared by the constructor.
        db.Sql.ExecuteNonQuery("DELETE FROM TechOrderHeader; DELETE FROM InventoryOperations; DELETE FROM Component WHERE ID IN ('TM1', 'TS1')")
        db.Sql.ExecuteNonQuery("INSERT INTO TechOrderHeader (ID, ClosedOn, CompDesc, GoodQty, BaseCompID) VALUES (95, @PARAM0, 'frame', 4, 'P9')", Day)
        ' The order draws 2 TM1 (on 302 at 20 each) and 1 TS1 (on 303 at 10).
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, EntityAccKey) VALUES ('TM1', '302'), ('TS1', '303')")
        ' The prior stock debit sets the unit cost as amount over quantity: 100 / 5 = 20 for TM1
        ' and 10 / 1 = 10 for TS1.
        db.Sql.ExecuteNonQuery("WITH h AS (INSERT INTO GLJournalHeader (Date, JournalCode) VALUES (@PARAM0, 'Stock') RETURNING ID) INSERT INTO GLJournalDetail (GLJournalHeaderID, AccountKey, EntityID, DebitAmount, DebitQty) SELECT h.ID, v.* FROM h, (VALUES ('302', 'TM1', 100, 5), ('303', 'TS1', 10, 1)) v", Day)
        ' The negative SignQty rows are the quantities the order draws: 2 of TM1 and 1 of TS1.
        db.Sql.ExecuteNonQuery("INSERT INTO InventoryOperations (ID, TechOrderHeaderID, EntityID, SignQty, Date) VALUES (951, 95, 'TM1', -2, @PARAM0), (952, 95, 'TS1', -1, @PARAM0)", Day)
        Dim ds = Doc("Manufacturing", "TechOrder", 95)
        SetView(ds, {"AccType", 1, "ExpAccKey", "611", "ExpAmt", 40D, "DistAccKey", "9", "ProdAccKey", "304"})
        Assert.True(TelrariaCommon.TechOrderCounting(ds))
        ' The 40 for TM1 passes from 302 through expense 611 to 9. TS1's 10 is credited straight
        ' from 303, and 304 then receives 40 + 10 = 50 against a 40 credit from 9.
        Assert.Equal("C 302 40, D 611 40, C 611 40, D 9 40, C 303 10, C 9 40, D 304 50", Journal("TechOrder", 95))
        Assert.Equal(1, CInt(db.Sql.ExecuteScalar("SELECT AccStatus FROM TechOrderHeader WHERE ID = 95")))
    End Sub
End Class
