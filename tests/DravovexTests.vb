Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon

''' <summary>
''' The class belongs to the "db" collection and gets its Database through the constructor. xUnit
''' does not run tests of one collection in parallel, so each test can empty and refill the tables
''' it reads without another test changing them in between.
''' </summary>
<Collection("db")>
Public Class DravovexTests
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    ''' <summary>
    ''' Runs the query and returns the first column of each row as an Integer, in the order the rows
    ''' come. Callers add ORDER BY so the arrays compare element by element. A NULL in that column
    ''' would make CInt throw.
    ''' </summary>
    Private Function Ints(sql As String) As Integer()
        Return db.Sql.LoadDataTable(sql, False).Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray()
    End Function

    <Fact>
    Public Sub SupplierPaymentsJoinAndLeaveTheApprovalList()
        ' The table starts with one row for terms 5, made by employee 9. The check below can then
        ' tell whether terms that are already listed get a row from the current user.
        db.Sql.ExecuteNonQuery("DELETE FROM SupplInvTermsApprovement")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplInvTermsApprovement (SupplierInvoiceTermsID, CreatedOn, CreatedBy) VALUES (5, '2020-01-01', 9)")
        Dim dt As New DataTable()
        dt.Columns.Add("SupplierInvoiceTermsID", GetType(Integer))
        dt.Rows.Add(5)
        dt.Rows.Add(6)
        Dim ok As Boolean
        ' The confirmation is answered Yes. Both terms are in the view: 5 is already listed and 6
        ' is new.
        UserAnswers.Answering(Sub() ok = DravovexCommon.CreateSupplPayApprovement(New ActionData(dt.DefaultView)), UserAnswers.Reply(DialogResult.Yes))
        Assert.True(ok)
        ' Only rows made today by employee 1 are counted. The result {5, 6} means both selected
        ' terms got such a row, including the one that was already listed.
        Assert.Equal({5, 6}, Ints("SELECT SupplierInvoiceTermsID FROM SupplInvTermsApprovement WHERE CreatedBy=1 AND CreatedOn=CURRENT_DATE ORDER BY 1"))
        ' With the second row dropped, the view holds only terms 5 for the removal.
        dt.Rows.RemoveAt(1)
        UserAnswers.Answering(Sub() ok = DravovexCommon.RemoveSupplPayApprovement(New ActionData(dt.DefaultView)), UserAnswers.Reply(DialogResult.Yes))
        Assert.True(ok)
        ' The whole table is read here, not just today's rows. So no row for terms 5 is left,
        ' whoever made it, and 6 stays.
        Assert.Equal({6}, Ints("SELECT SupplierInvoiceTermsID FROM SupplInvTermsApprovement"))
        ' The same removal answered No returns False. The table is not read again after it.
        UserAnswers.Answering(Sub() ok = DravovexCommon.RemoveSupplPayApprovement(New ActionData(dt.DefaultView)), UserAnswers.Reply(DialogResult.No))
        Assert.False(ok)
    End Sub

    <Fact>
    Public Sub NewComponentIDsCountOnFromTheMaskOrTheType()
        db.Sql.ExecuteNonQuery("DELETE FROM Component")
        ' The rows cover two type-1 IDs with prefix AB, two type-12 IDs (one with letters after
        ' its prefix) and one type-13 ID.
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Type) VALUES ('AB041', 1), ('AB007', 1), ('120007', 12), ('12ABCD', 12), ('130099', 13)")
        ' AB041 is the highest AB number, so the next is AB042, still three digits wide. The lower
        ' AB007 plays no part.
        Assert.Equal("AB042", DravovexCommon.GetDefaultEntityID(1, "AB"))
        ' With no XY ID in the table, numbering starts at 001.
        Assert.Equal("XY001", DravovexCommon.GetDefaultEntityID(1, "XY"))
        ' Without a mask, the type number 12 serves as the prefix. 120007 gives 120008, and
        ' 12ABCD, with letters after the prefix, does not count as a higher number.
        Assert.Equal("120008", DravovexCommon.GetDefaultEntityID(12))
        ' No type-14 row exists, so numbering starts at 140001. The type-13 ID 130099 is not
        ' counted for another type.
        Assert.Equal("140001", DravovexCommon.GetDefaultEntityID(14))
    End Sub

    <Fact>
    Public Sub PurchasePricesGoIntoTheSuppliersActivePriceList()
        db.Sql.ExecuteNonQuery("DELETE FROM PriceList2Component; DELETE FROM PriceListFolders; DELETE FROM PriceListHeader; DELETE FROM Component; DELETE FROM ComponentFolder")
        ' Supplier 10 has three price lists: 1 is active, type P, in EUR; 2 is inactive, type P,
        ' in BGN; 3 is active, type S, in BGN.
        db.Sql.ExecuteNonQuery("INSERT INTO PriceListHeader (ID, Status, Type, Currency, PartnersID) VALUES (1, 1, 'P', 'EUR', 10), (2, 0, 'P', 'BGN', 10), (3, 1, 'S', 'BGN', 10)")
        ' P1 and P2 sit in component folder 2, which is under folder 1. Price-list folder 101,
        ' under list 1's root folder 100, is tied to component folder 1.
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID, ParentID) VALUES (1, NULL), (2, 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, FolderID) VALUES ('P1', 2), ('P2', 2)")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceListFolders (ID, ParentID, PriceListID, ComponentFolderID) VALUES (100, NULL, 1, NULL), (101, 100, 1, 1)")
        ' P1 already has price 1 on list 1, in root folder 100.
        db.Sql.ExecuteNonQuery("INSERT INTO PriceList2Component (PriceListID, FolderID, ComponentID, Price) VALUES (1, 100, 'P1', 1)")
        Dim dt As New DataTable()
        For Each c In {"EntityID", "CurrencyID", "PartnerName"}
            dt.Columns.Add(c)
        Next
        dt.Columns.Add("SupplierID", GetType(Integer))
        dt.Columns.Add("UnitPrice", GetType(Decimal))
        ' Two EUR lines, for P1 and P2, and one BGN line for P2, all from supplier 10.
        dt.Rows.Add("P1", "EUR", "S", 10, 2.5D)
        dt.Rows.Add("P2", "EUR", "S", 10, 4D)
        dt.Rows.Add("P2", "BGN", "S", 10, 9D)
        Dim ok As Boolean
        ' The screen's message is answered OK.
        UserAnswers.Answering(Sub() ok = DravovexCommon.UpdatePurchasePrices(New ActionData(dt.DefaultView)), UserAnswers.Reply(DialogResult.OK))
        Assert.True(ok)
        Dim res = db.Sql.LoadDataTable("SELECT PriceListID, FolderID, ComponentID, Price FROM PriceList2Component ORDER BY ComponentID", False).Rows.Cast(Of DataRow).Select(Function(r) $"{r(0)}/{r(1)}/{r(2)}/{CDbl(r(3))}")
        ' P1's existing row takes 2.5 in place of 1 and stays in folder 100. P2 gets a new row at
        ' 4 in folder 101, the one tied to its folder's parent. The BGN line leaves no row, since
        ' supplier 10's only active BGN list is of type S.
        Assert.Equal({"1/100/P1/2.5", "1/101/P2/4"}, res)
    End Sub

    <Fact>
    Public Sub CashOrderNotesAreReplacedKeepingTheFirstNotes()
        db.Sql.ExecuteNonQuery("DELETE FROM CashOrder")
        ' Row 2 already has Notes2 'first'; rows 1 and 3 have no Notes2.
        db.Sql.ExecuteNonQuery("INSERT INTO CashOrder (ID, Notes, Notes2) VALUES (1, 'a', NULL), (2, 'b', 'first'), (3, 'c', NULL)")
        Dim dt As New DataTable()
        dt.Columns.Add("DocType")
        dt.Columns.Add("DocID", GetType(Integer))
        dt.Rows.Add("CashOrder", 1)
        ' The DocType is written in lower case, so the match on cash orders must ignore case.
        dt.Rows.Add("cashorder", 2)
        ' This line is an invoice, not a cash order, so row 3 must stay as it was.
        dt.Rows.Add("Invoice", 3)
        Dim ok As Boolean
        ' The text "new" is given as the user's input, then the question is answered Yes.
        UserAnswers.Answering(Sub() ok = DravovexCommon.UpdateCashOrderNotes(New ActionData(dt.DefaultView)), UserAnswers.Fill("new"), UserAnswers.Reply(DialogResult.Yes))
        Assert.True(ok)
        Dim res = db.Sql.LoadDataTable("SELECT ID, Notes, Notes2 FROM CashOrder ORDER BY ID", False).Rows.Cast(Of DataRow).Select(Function(r) $"{r(0)}:{r(1)}:{r(2)}")
        ' Row 1's old note 'a' moves into the empty Notes2 as Notes becomes "new". Row 2 keeps
        ' 'first', since its Notes2 already held a value. Row 3 is untouched, and its NULL Notes2
        ' prints as nothing.
        Assert.Equal({"1:new:a", "2:new:first", "3:c:"}, res)
    End Sub

    <Fact>
    Public Sub ScheduleTypeComesFromTheOnlyScheduleRoleHeld()
        db.Sql.ExecuteNonQuery("DELETE FROM appmgr.tblUserRoles")
        ' With no roles at all, no schedule type is chosen.
        Assert.Null(DravovexCommon.DefaultScheduleType())
        db.Sql.ExecuteNonQuery("INSERT INTO appmgr.tblUserRoles (EmployeeID, RoleName) VALUES (1, 'MFG_SCHEDULE_OPER')")
        Assert.Equal("mfg", DravovexCommon.DefaultScheduleType())
        db.Sql.ExecuteNonQuery("INSERT INTO appmgr.tblUserRoles (EmployeeID, RoleName) VALUES (1, 'SHIP_SCHEDULE_OPER')")
        ' Once employee 1 holds a second schedule role, the result is Nothing again. Only a single
        ' schedule role yields a type.
        Assert.Null(DravovexCommon.DefaultScheduleType())
    End Sub
    <Fact>
    Public Sub InvoiceCountingPostsInTheCurrencyWithPartnerAndWarehouseDimensions()
        Ledger.Prepare(db, "411", "702", "4532")
        db.Sql.ExecuteNonQuery("DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster")
        ' An invoice in currency: VAT amount 100, VAT rate 20 and currency rate 1.95583, for
        ' partner 8 and warehouse 3.
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, CompanyID, PartnersID, WarehouseMasterID, InvoiceDate, InvoiceType, CountingType, VATAmt, VATPct, CurrencyRate) VALUES (1, 1, 8, 3, CURRENT_DATE, 'I', 'VOD', 100, 20, 1.95583)")
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceDetail (InvoiceDetailID, InvoiceID, EntityID, ProdAccKey, AmountBGN, Qty) VALUES (1, 1, 'P1', '702', 978, 2)")
        ' The Invoice record 1 of OrderProcessing is loaded with these fields set, among them
        ' client account 411 and the client debit 1173.58.
        Dim ds = Ledger.Load("OrderProcessing", "Invoice", 1, "Reference", "R", "ClientAccKey", "411", "ClientAmtDt", 1173.58, "ClientQtyDt", 600, "ClientAdvAmtCt", 0)
        Assert.True(DravovexCommon.InvoiceCounting(ds))
        ' The expected figures add up as follows. The VAT credit 195.58 is VATAmt 100 times
        ' CurrencyRate 1.95583, rounded to cents. The client debit 1173.58 is that plus the line's
        ' 978 on 702, which also names entity P1.
        Assert.Equal({"D 411 1173.58", "C 702 978 P1", "C 4532 195.58"}, Ledger.Journal(db, "Invoice"))
        Dim dims = db.Sql.LoadDataTable("SELECT a.AttrID || '=' || a.Value FROM GLJournalDetailAttr a JOIN GLJournalDetail d ON d.ID=a.GLJournalDetailID WHERE d.AccountKey='702' ORDER BY 1", False).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0)))
        ' Only the 702 line is checked here: it carries the invoice's partner 8 and warehouse 3 as
        ' dimensions.
        Assert.Equal({"AD_PARTNER=8", "AD_WRH=3"}, dims)
        ' A successful posting sets the invoice's AccStatus to Close.
        Assert.Equal("Close", db.Sql.ExecuteScalar("SELECT AccStatus FROM InvoiceMaster WHERE InvoiceID=1"))
    End Sub

    <Fact>
    Public Sub ACreditMemoInCurrencyReversesTheClientTheLinesAndTheVAT()
        Ledger.Prepare(db, "411", "702", "4532")
        db.Sql.ExecuteNonQuery("DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster")
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, CompanyID, PartnersID, WarehouseMasterID, InvoiceDate, InvoiceType, CountingType, VATAmt, VATPct, CurrencyRate) VALUES (2, 1, 8, 3, CURRENT_DATE, 'C', 'VOD', 100, 20, 1.95583)")
        ' This invoice is of type C, and its line gives the quantity in CorrQty instead of Qty.
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceDetail (InvoiceDetailID, InvoiceID, EntityID, ProdAccKey, AmountBGN, CorrQty) VALUES (2, 2, 'P1', '702', 978, 2)")
        Assert.True(DravovexCommon.CDMemoCounting(Ledger.Load("OrderProcessing", "CreditDebitMemoNew", 2, "Reference", "R", "ClientAccKey", "411", "ClientAmtDt", 1173.58, "ClientQtyDt", 600)))
        ' The amounts are those of the invoice case with every sign turned. They are read back
        ' from the DCMemo journal with the extra argument "2".
        Assert.Equal({"D 411 -1173.58", "C 702 -978 P1", "C 4532 -195.58"}, Ledger.Journal(db, "DCMemo", "2"))
    End Sub

    <Fact>
    Public Sub ANonCashPaymentIsRefusedOnlyForCashTerms()
        db.Sql.ExecuteNonQuery("DELETE FROM InvoiceMaster; DELETE FROM TermsOfPayCustomer")
        ' Terms C0 pay in Cash and B30 by bank; invoice 1 uses C0 and invoice 2 uses B30.
        db.Sql.ExecuteNonQuery("INSERT INTO TermsOfPayCustomer (TermsCode, PaymentType) VALUES ('C0', 'Cash'), ('B30', 'bank')")
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, TermsCode) VALUES (1, 'C0'), (2, 'B30')")
        ' A bank payment on the cash-terms invoice is refused. "CASH" passes against 'Cash', so
        ' case does not matter. Invoice 2's bank terms accept a bank payment.
        Assert.False(DravovexCommon.CheckPaymentType("bank", 1))
        Assert.True(DravovexCommon.CheckPaymentType("CASH", 1))
        Assert.True(DravovexCommon.CheckPaymentType("bank", 2))
    End Sub

    <Fact>
    Public Sub CashSalesOfAMonthArePostedPerWarehouseAndPartner()
        Ledger.Prepare(db, "411", "412", "702")
        db.Sql.ExecuteNonQuery("DELETE FROM CashSalesDetail; DELETE FROM CashSales; DELETE FROM Partners; DELETE FROM Component; DELETE FROM ComponentFolderAccKeys")
        ' Partner 8 books to client account 411 and partner 9 to 412.
        db.Sql.ExecuteNonQuery("INSERT INTO Partners (PartnersID, ClientAccKey) VALUES (8, '411'), (9, '412')")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, FolderID) VALUES ('P1', 1)")
        ' Income account 702 comes from P1's component folder 1, for company 1.
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolderAccKeys (ComponentFolderID, CompanyID, IncomeAccKey) VALUES (1, 1, '702')")
        ' Four cash sales of warehouse 3: a sale and a reversal for partner 8, and two sales for
        ' partner 9, the second already tied to invoice 77.
        db.Sql.ExecuteNonQuery("INSERT INTO CashSales (ID, Type, WarehouseMasterID, PartnersID, CompanyID, FinishedOn, InvoiceID, Status) VALUES " &
            "(1, 'SALE', 3, 8, 1, CURRENT_DATE, NULL, 'CLOSE'), (2, 'REVERSE', 3, 8, 1, CURRENT_DATE, NULL, 'REVERSED'), (3, 'SALE', 3, 9, 1, CURRENT_DATE, NULL, 'CLOSE'), (4, 'SALE', 3, 9, 1, CURRENT_DATE, 77, 'CLOSE')")
        db.Sql.ExecuteNonQuery("INSERT INTO CashSalesDetail (CashSalesID, EntityType, EntityID, Amount) VALUES (1, 'Comp', 'P1', 100.004), (2, 'Comp', 'P1', 30), (3, 'Comp', 'P1', 5), (4, 'Comp', 'P1', 1000)")
        Dim day = Date.Today
        DravovexCommon.CountingCashSalesForPeriod(day, day, 1)
        ' Partner 8's 70 is the sale's 100.004 less the reversal's 30, rounded. Partner 9's 5
        ' leaves out sale 4's 1000, which already has an invoice. Each partner gets an income
        ' credit on 702 naming P1 and a debit on its own client account.
        Assert.Equal({"C 702 70 P1", "D 411 70", "C 702 5 P1", "D 412 5"}, Ledger.Journal(db, "MECSL"))
        ' There is one header per partner, each with the day's month and two-digit year as its
        ' reference.
        Assert.Equal(2, CInt(db.Sql.ExecuteScalar("SELECT COUNT(*) FROM GLJournalHeader WHERE Reference=@PARAM0", day.ToString("MM-yy"))))
        DravovexCommon.CountingCashSalesForPeriod(day, day, 1)
        ' A second run over the same period adds no header, so the whole table still holds two.
        Assert.Equal(2, CInt(db.Sql.ExecuteScalar("SELECT COUNT(*) FROM GLJournalHeader")))
    End Sub

    <Fact>
    Public Sub SalesOrderAllocationsHoldTheOpenReleasesBalance()
        db.Sql.ExecuteNonQuery("DELETE FROM ProductAllocations; DELETE FROM SalesOrderRelease; DELETE FROM SalesOrderDetail; DELETE FROM SalesOrderHeader; DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderHeader (SalesOrderHeaderID) VALUES (7)")
        ' Detail 71 is open and has no EntityType. Detail 72 is a closed material line.
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderDetail (SalesOrderDetailID, SalesOrderHeaderID, ComponentID, EntityType, Status) VALUES (71, 7, 'P1', NULL, 'OPEN'), (72, 7, 'M1', 'Matl', 'CLOSE')")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderRelease (SalesOrderReleaseID, SalesOrderDetailID, ReleaseQty) VALUES (701, 71, 100), (702, 72, 5)")
        ' Release 702 of the closed line already holds 5. Release 999 is no release of this order.
        db.Sql.ExecuteNonQuery("INSERT INTO ProductAllocations (SalesOrderReleaseID, Qty) VALUES (702, 5), (999, 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, Status) VALUES (1, 'DONE')")
        ' A finished warehouse request has already taken 40 of release 701's 100.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestDetail (WarehouseRequestDetailID, WarehouseRequestHeaderID, SalesOrderReleaseID, Qty) VALUES (1, 1, 701, 40)")
        Dim m As New RKbaseDSManager()
        m.Init("OrderProcessing", "SalesOrder", New CommonCalcs)
        m.LoadRecord(7, True)
        DravovexCommon.MakeSOAllocations(m.DS)
        Dim res = db.Sql.LoadDataTable("SELECT SalesOrderReleaseID, Qty, EntityType, EntityID FROM ProductAllocations ORDER BY 1", False).Rows.Cast(Of DataRow).Select(Function(r) $"{r(0)}:{CDbl(r(1))}:{r(2)}:{r(3)}")
        ' Release 701 keeps the 60 still open (100 less 40) as a Comp allocation of P1. The closed
        ' line's allocation is gone. Release 999, outside the order, is left as it was, with empty
        ' type and entity.
        Assert.Equal({"701:60:Comp:P1", "999:1::"}, res)
    End Sub

End Class
