Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon

''' <summary>
''' The "db" collection hands this class the shared Database and keeps its tests from running in
''' parallel with the other classes of that collection. That matters because every test deletes and
''' refills shared tables.
''' </summary>
<Collection("db")>
Public Class AlrenorTests
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    ''' <summary>
    ''' Replaces all of a component's rows in exact.ComponentAttr. The pairs alternate attribute ID
    ''' and value, so Attrs("C2", "LOT_CODE", "AB", "LC_YEAR", "C") leaves exactly two rows, and
    ''' they must always come in whole pairs.
    ''' </summary>
    Private Sub Attrs(comp As String, ParamArray pairs() As String)
        db.Sql.ExecuteNonQuery("DELETE FROM exact.ComponentAttr WHERE ComponentID=@PARAM0", comp)
        For i = 0 To pairs.Length - 1 Step 2
            db.Sql.ExecuteNonQuery("INSERT INTO exact.ComponentAttr (ComponentID, AttrID, Value) VALUES (@PARAM0, @PARAM1, @PARAM2)", comp, pairs(i), pairs(i + 1))
        Next
    End Sub

    <Fact>
    Public Sub ContainerCodeIsTheDayOfYearAndTheCardsPlaceThatDayForMTComponents()
        db.Sql.ExecuteNonQuery("DELETE FROM TimeCard")
        ' MT1's LOT_CODE is the lower-case "mt" and XX1's is "AB". Only MT1 is expected to get a
        ' container code; XX1 gets an empty string.
        Attrs("MT1", "LOT_CODE", "mt")
        Attrs("XX1", "LOT_CODE", "AB")
        ' Operation detail 5 has two cards ending on 3 Feb 2024 (IDs 1 and 2) and one ending the
        ' next day. Card 3 belongs to operation detail 6.
        db.Sql.ExecuteNonQuery("INSERT INTO TimeCard (ID, OperationDetailID, EndTime) VALUES (1, 5, '2024-02-03 08:00'), (2, 5, '2024-02-03 12:00'), (3, 6, '2024-02-03 12:00'), (4, 5, '2024-02-04 12:00')")
        ' Worked: 3 Feb 2024 is day 34 (31 days of January + 3). The test expects letter B for
        ' card 2, the second of detail 5's cards that day. It expects C both for card 3, which is
        ' another detail's card, and for card 0.
        Assert.Equal("34C", AlrenorCommon.GetContainerCode("MT1", 5, 3, #2/3/2024 3:00PM#))
        Assert.Equal("34B", AlrenorCommon.GetContainerCode("MT1", 5, 2, #2/3/2024 3:00PM#))
        Assert.Equal("34C", AlrenorCommon.GetContainerCode("MT1", 5, 0, #2/3/2024#))
        Assert.Equal("", AlrenorCommon.GetContainerCode("XX1", 5, 3, #2/3/2024#))
    End Sub

    <Fact>
    Public Sub UpdateTimeCardPutsTheSelectedPricesIntoTheProductionPriceList()
        db.Sql.ExecuteNonQuery("DELETE FROM PriceList2Component; DELETE FROM PriceListFolders")
        ' Price list 7 has root folder 70 with child 71, and list 8 has root folder 80. Before the
        ' call, P1 sits in folder 71 of list 7 and P2 only in list 8.
        db.Sql.ExecuteNonQuery("INSERT INTO PriceListFolders (ID, ParentID, PriceListID) VALUES (70, NULL, 7), (71, 70, 7), (80, NULL, 8)")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceList2Component (PriceListID, FolderID, ComponentID, EntityType, Price) VALUES (7, 71, 'P1', 'Comp', 1), (8, 80, 'P2', 'Comp', 1)")
        ' ManPriceList makes list 7 the production price list that the update writes to.
        CommonRes.GlobalSettings("ManPriceList") = 7
        Dim dt As New DataTable()
        dt.Columns.Add("EntityID")
        dt.Columns.Add("PriceListUnitPrice", GetType(Double))
        dt.Rows.Add("P1", 2.5)
        dt.Rows.Add("P2", 3)
        dt.Rows.Add("P3", 0)
        ' UpdateTimeCard is run with Yes given as the answer to the question it asks.
        UserAnswers.Answering(Sub() AlrenorCommon.UpdateTimeCard(New ActionData(dt.DefaultView)), UserAnswers.Reply(DialogResult.Yes))
        Dim rows = db.Sql.LoadDataTable("SELECT PriceListID, FolderID, ComponentID, Price FROM PriceList2Component ORDER BY PriceListID, ComponentID", False).Rows.Cast(Of DataRow).Select(Function(r) $"{r(0)}/{r(1)}/{r(2)}/{CDbl(r(3))}")
        ' Expected: P1 keeps folder 71 and takes 2.5, and P2 is added to list 7 under its root
        ' folder 70 at 3. P3, whose price is 0, is not added, and list 8 keeps its price of 1.
        Assert.Equal({"7/71/P1/2.5", "7/70/P2/3", "8/80/P2/1"}, rows)
    End Sub

    <Fact>
    Public Sub ProductionLotNoFollowsThePackingNoteOrTheSourceLot()
        db.Sql.ExecuteNonQuery("DELETE FROM PackingNoteDetail; DELETE FROM MfgOrder2Release; DELETE FROM MfgOrder2MfgLot; DELETE FROM InventoryOperations")
        ' LC_CAP is empty, and the expected lot numbers carry no segment for it.
        Attrs("C1", "LOT_CODE", "AB", "LC_CLIENT", "CL", "LC_PRODUCT", "PR", "LC_PACK", "PK", "LC_CAP", "", "LC_YEAR", "C")
        ' From "03/123-4" the expected number takes 03 and 123: L + 03, then the product, pack,
        ' client and year codes, then 123. The dotted source on the next line is expected to give
        ' 45 and 123 in the same places.
        Assert.Equal("L03.PR.PK.CL.C.123", AlrenorCommon.GetProductionLotNo("C1", 9, #3/1/2024#, 1, 1, "03/123-4"))
        Assert.Equal("L45.PR.PK.CL.C.123", AlrenorCommon.GetProductionLotNo("C1", 9, #3/1/2024#, 1, 1, "45.2024.01.02.A.123.1"))
        ' A lot code on a packing note detail is linked to lot 9 through release 101 and
        ' manufacturing order 4. It is expected to replace the built number entirely.
        db.Sql.ExecuteNonQuery("INSERT INTO PackingNoteDetail (ID, SalesOrderReleaseID, LotCode) VALUES (1, 101, 'LOT-X')")
        db.Sql.ExecuteNonQuery("INSERT INTO MfgOrder2Release (MfgOrderID, SalesOrderReleaseID) VALUES (4, 101)")
        db.Sql.ExecuteNonQuery("INSERT INTO MfgOrder2MfgLot (MfgOrderID, MfgLotID) VALUES (4, 9)")
        Assert.Equal("LOT-X", AlrenorCommon.GetProductionLotNo("C1", 9, #3/1/2024#, 1, 1, "03/123-4"))
        Attrs("C2", "LOT_CODE", "AB", "LC_YEAR", "C")
        ' C2 has no source lot; its structure child RM carries a ManufacUsed operation. The
        ' expected "02.AB.32.2" contains 32, the day of the year of 1 Feb 2011 (31 + 1).
        db.Sql.ExecuteNonQuery("DELETE FROM ComponentStructure; INSERT INTO ComponentStructure (ID, ParentID, ChildID) VALUES (1, 'C2', 'RM')")
        db.Sql.ExecuteNonQuery("INSERT INTO InventoryOperations (EntityID, OperationCode, Date) VALUES ('RM', 'ManufacUsed', '2011-01-20')")
        Assert.Equal("02.AB.32.2", AlrenorCommon.GetProductionLotNo("C2", 9, #2/1/2011#, 2, 1, ""))
    End Sub
    <Fact>
    Public Sub InvoiceCountingPostsClientProductsAndVATAndClosesTheInvoice()
        ' Prepare leaves company 1 with sales VAT account 4532 and with accounts 411, 702 and 4532
        ' for this year.
        Ledger.Prepare(db, "411", "702", "4532")
        db.Sql.ExecuteNonQuery("DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster")
        ' CURRENT_DATE lies after the closed period that Prepare sets 40 days back, so the invoice
        ' may be posted.
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, CompanyID, InvoiceDate, InvoiceType, CountingType, VATAmt) VALUES (1, 1, CURRENT_DATE, 'I', 'BG', 20)")
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceDetail (InvoiceDetailID, InvoiceID, EntityID, ProdAccKey, AmountBGN, Qty) VALUES (1, 1, 'P1', '702', 60, 2), (2, 1, 'P2', '702', 40, 1)")
        Dim ds = Ledger.Load("OrderProcessing", "Invoice", 1, "Reference", "R", "ClientAccKey", "411", "ClientAmtDt", 120, "ClientQtyDt", 120, "ClientAdvAmtCt", 0)
        Assert.True(AlrenorCommon.InvoiceCounting(ds))
        Assert.Equal({"D 411 120", "C 702 60 P1", "C 702 40 P2", "C 4532 20"}, Ledger.Journal(db, "Invoice"))
        Assert.Equal("Close", db.Sql.ExecuteScalar("SELECT AccStatus FROM InvoiceMaster WHERE InvoiceID=1"))
        ' Moving the closed period past the invoice date makes the same posting return False.
        db.Sql.ExecuteNonQuery("UPDATE Company SET ClosedPeriod=CURRENT_DATE + 1")
        Assert.False(AlrenorCommon.InvoiceCounting(ds))
    End Sub

    <Fact>
    Public Sub CreditMemoCountingReversesTheSale()
        Ledger.Prepare(db, "411", "702", "4532")
        db.Sql.ExecuteNonQuery("DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster")
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, CompanyID, InvoiceDate, InvoiceType, CountingType, VATAmt) VALUES (2, 1, CURRENT_DATE, 'C', 'BG', 10)")
        ' The credit memo's detail carries CorrQty where the invoice carried Qty.
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceDetail (InvoiceDetailID, InvoiceID, EntityID, ProdAccKey, AmountBGN, CorrQty) VALUES (3, 2, 'P1', '702', 50, 1)")
        Dim ds = Ledger.Load("OrderProcessing", "CreditDebitMemoNew", 2, "Reference", "R", "ClientAccKey", "411", "ClientAmtDt", 60, "ClientQtyDt", 60)
        Assert.True(AlrenorCommon.CDMemoCounting(ds))
        ' Every amount is posted with its sign reversed: client -60 = -(50 + 10 VAT).
        Assert.Equal({"D 411 -60", "C 702 -50 P1", "C 4532 -10"}, Ledger.Journal(db, "DCMemo"))
        Assert.Equal("Close", db.Sql.ExecuteScalar("SELECT AccStatus FROM InvoiceMaster WHERE InvoiceID=2"))
    End Sub

    <Fact>
    Public Sub SupplierPayCountingPostsBankSupplierAndTheRateDifference()
        Ledger.Prepare(db, "503", "401", "624")
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierPay; DELETE FROM BankAccounts")
        ' The rate-difference account comes from Company.RateExpenseAccKey, and the bank account
        ' from BankAccounts row 3.
        db.Sql.ExecuteNonQuery("UPDATE Company SET RateExpenseAccKey='624' WHERE CompanyID=1")
        db.Sql.ExecuteNonQuery("INSERT INTO BankAccounts (BankAccountID, AccountKey) VALUES (3, '503')")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierPay (SupplierPayID, SupplierID, CompanyID, PaymentDate, PaymentType, BankAccountID, BankRate) VALUES (4, 8, 1, CURRENT_DATE, 'bank', 3, 1.95)")
        Dim ds = Ledger.Load("Purchasing", "SupplierPayment", 4, "Reference", "R", "BankAmt", 1010, "BankQty", 1010, "SupplAccKey", "401", "SupplAmt", 1000, "SupplQty", 1000, "ClientAmt", 0, "SupplProfAmt", 0)
        Assert.True(AlrenorCommon.SupplierPayCounting(ds))
        ' Worked: the bank is credited 1010 and the supplier debited 1000, so the difference of 10
        ' is debited to 624.
        Assert.Equal({"C 503 1010", "D 401 1000", "D 624 10"}, Ledger.Journal(db, "SPayment"))
    End Sub

    <Fact>
    Public Sub CustomerPayCountingPostsCashOrSplitsFactoring()
        Ledger.Prepare(db, "501", "411", "491")
        db.Sql.ExecuteNonQuery("DELETE FROM CustomerPay; DELETE FROM Partners")
        ' Account 491 comes from the paying partner's FactCreditAccKey.
        db.Sql.ExecuteNonQuery("INSERT INTO Partners (PartnersID, FactCreditAccKey) VALUES (8, '491')")
        db.Sql.ExecuteNonQuery("INSERT INTO CustomerPay (CustomerPayID, CustomerID, CompanyID, PaymentDate, PaymentType, Notes) VALUES (5, 8, 1, CURRENT_DATE, 'cash', 'n'), (6, 8, 1, CURRENT_DATE, 'FAC', 'n')")
        Dim ds = Ledger.Load("OrderProcessing", "CustomerPay", 5, "Reference", "R", "CashAccKey", "501", "ClientAccKey", "411", "ClientAmt", 300, "ClientQty", 300, "SupplierAmt", 0, "SupplierQty", 0)
        Assert.True(AlrenorCommon.CustomerPayCounting(ds))
        ' The cash payment 5 debits the cash account and credits the client, 300 each.
        Assert.Equal({"D 501 300", "C 411 300"}, Ledger.Journal(db, "Payment"))
        ds = Ledger.Load("OrderProcessing", "CustomerPay", 6, "Reference", "R", "CashAccKey", "501", "ClientAccKey", "411", "ClientAmt", 1234.5, "ClientQty", 1234.5, "BankAmt", 1234.5, "BankQty", 1234.5)
        Assert.True(AlrenorCommon.CustomerPayCounting(ds))
        ' Worked: the factoring payment credits the client 1234.5 and splits the debit: 1111.05
        ' (90 %) to the partner's account and 123.45 (10 %) to cash. The reference filter keeps
        ' payment 5's lines, which share the code, out of the result.
        Assert.Equal({"C 411 1234.5", "D 491 1111.05", "D 501 123.45"}, Ledger.Journal(db, "Payment", "6"))
        ' a repost without the client's account is refused and keeps the posted journal
        ds = Ledger.Load("OrderProcessing", "CustomerPay", 5, "Reference", "R", "CashAccKey", "501", "ClientAmt", 300, "ClientQty", 300, "SupplierAmt", 0, "SupplierQty", 0)
        Assert.False(AlrenorCommon.CustomerPayCounting(ds))
        Assert.Equal({"D 501 300", "C 411 300"}, Ledger.Journal(db, "Payment", "5"))
    End Sub

    <Fact>
    Public Sub APackingNoteClosesWhenShippedAndIsClonedAsANewDraft()
        db.Sql.ExecuteNonQuery("DELETE FROM GroupPacking; DELETE FROM PackingNoteDetail; DELETE FROM PackingNoteHeader; DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader")
        db.Sql.ExecuteNonQuery("INSERT INTO PackingNoteHeader (ID, Status, Date, CustomerPONo) VALUES (5, 'APPR', CURRENT_DATE, 'PO1')")
        db.Sql.ExecuteNonQuery("INSERT INTO PackingNoteDetail (ID, PackingNoteHeaderID, SalesOrderReleaseID, Qty) VALUES (51, 5, 101, 10), (52, 5, 102, 5)")
        db.Sql.ExecuteNonQuery("INSERT INTO GroupPacking (PackingNoteDetailID, EntityID, QtyPerComponent) VALUES (52, 'BOX', 0.5)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, Status) VALUES (1, 'DONE'), (2, 'NEW')")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestDetail (WarehouseRequestDetailID, WarehouseRequestHeaderID, SalesOrderReleaseID, Qty) VALUES (1, 1, 101, 12), (2, 2, 102, 5)")
        Dim status = Function() CStr(db.Sql.ExecuteScalar("SELECT Status FROM PackingNoteHeader WHERE ID=5"))
        ' Called with a release list, the note stays APPR while release 102's warehouse request is
        ' still NEW. Release 101 already has 12 requested in a done request against its 10.
        AlrenorCommon.UpdatePackingNoteStatus("101", 0)
        Assert.Equal("APPR", status())
        db.Sql.ExecuteNonQuery("UPDATE WarehouseRequestHeader SET Status='DONE'")
        ' Called by header ID once every request is DONE, the note closes.
        AlrenorCommon.UpdatePackingNoteStatus("", 5)
        Assert.Equal("CLOSE", status())
        ' A -1 line brings release 102's total in done requests to 4, under the note's 5, and the
        ' note goes back to OPEN.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestDetail (WarehouseRequestDetailID, WarehouseRequestHeaderID, SalesOrderReleaseID, Qty) VALUES (3, 1, 102, -1)")
        AlrenorCommon.UpdatePackingNoteStatus("", 5)
        Assert.Equal("OPEN", status())

        Dim copy = AlrenorCommon.ClonePackingNote(5)
        Assert.NotEqual(5, copy)
        Dim head = db.Sql.LoadDataTable("SELECT * FROM PackingNoteHeader WHERE ID=@PARAM0", False, copy).Rows(0)
        Assert.Equal("NEW", head("Status"))
        Assert.True(head.IsNull("Date") AndAlso head.IsNull("CustomerPONo"))
        ' Expected: the copy's details keep their quantities but not their sales order releases,
        ' and detail 52's BOX group packing follows its copy.
        Assert.Equal({"10::", "5::BOX"}, db.Sql.LoadDataTable("SELECT d.Qty, d.SalesOrderReleaseID, g.EntityID FROM PackingNoteDetail d LEFT JOIN GroupPacking g ON g.PackingNoteDetailID=d.ID WHERE d.PackingNoteHeaderID=@PARAM0 ORDER BY d.ID", False, copy).Rows.Cast(Of DataRow).Select(Function(r) $"{CDbl(r(0))}:{r(1)}:{r(2)}"))
        ' Cloning leaves the original with its two details.
        Assert.Equal(2, CInt(db.Sql.ExecuteScalar("SELECT COUNT(*) FROM PackingNoteDetail WHERE PackingNoteHeaderID=5")))
    End Sub

End Class

''' <summary>The general ledger the postings write: the chart of accounts, documents as the ERP hands them, journals.</summary>
Friend Module Ledger
    ''' <summary>No journals; company 1 with an open period and a sales VAT account; the given accounts for this year.</summary>
    Sub Prepare(db As Database, ParamArray keys() As String)
        ' Journals, accounts and companies are emptied so that Journal() returns only what the
        ' test itself posts.
        db.Sql.ExecuteNonQuery("DELETE FROM GLJournalDetailAttr; DELETE FROM GLJournalDetail; DELETE FROM GLJournalHeader; DELETE FROM AccountMaster; DELETE FROM Company")
        ' The closed period 40 days back leaves documents dated today open; tests move it forward
        ' to close them.
        db.Sql.ExecuteNonQuery("INSERT INTO Company (CompanyID, SalesVATAccKey, ClosedPeriod) VALUES (1, '4532', CURRENT_DATE - 40)")
        For Each k In keys
            ' Accounts are created only for Date.Today.Year, matching the documents dated
            ' CURRENT_DATE.
            db.Sql.ExecuteNonQuery("INSERT INTO AccountMaster (AccountKey, Year, CompanyCode) VALUES (@PARAM0, @PARAM1, 1)", k, Date.Today.Year)
        Next
    End Sub

    ''' <summary>The document as the ERP's form holds it, its own (VIEW) fields set from name/value pairs.</summary>
    Function Load(moduleName As String, form As String, id As Integer, ParamArray view() As Object) As RKbaseDataSet
        Dim m As New RKbaseDSManager()
        m.Init(moduleName, form, New CommonCalcs)
        ' The record is loaded into the form's data set before its VIEW fields are set.
        m.LoadRecord(id, True)
        For i = 0 To view.Length - 1 Step 2
            ' view holds name, value pairs. Each value is written into row 0 of the VIEW table
            ' under its name, e.g. "ClientAmtDt", 120.
            m.DS.SafeSet(view(i + 1), "VIEW", CStr(view(i)), 0)
        Next
        Return m.DS
    End Function

    ''' <summary>The lines of the journals of a code (and reference), in order: "D|C account amount [entity]".</summary>
    Function Journal(db As Database, code As String, Optional referenceID As String = Nothing) As String()
        ' The CAST gives the parameter a type, so a Nothing referenceID matches every header of
        ' the code. Lines come ordered by header, then SortOrder, then ID.
        Dim t = db.Sql.LoadDataTable("SELECT d.* FROM GLJournalDetail d JOIN GLJournalHeader h ON h.ID=d.GLJournalHeaderID WHERE h.JournalCode=@PARAM0 AND (CAST(@PARAM1 AS text) IS NULL OR h.ReferenceID=@PARAM1) ORDER BY h.ID, d.SortOrder, d.ID", False, code, referenceID)
        Return t.Rows.Cast(Of DataRow).Select(Function(r)
                                                   ' AndAlso binds tighter than OrElse. A line is a
                                                   ' debit when its debit amount is non-zero, or when
                                                   ' its credit is zero and its debit is not null.
                                                   Dim debit = CommonRes.GetDbl(r("DebitAmount")) <> 0 OrElse CommonRes.GetDbl(r("CreditAmount")) = 0 AndAlso Not r.IsNull("DebitAmount")
                                                   ' The entity is appended only when non-empty, giving
                                                   ' "C 702 60 P1" but "D 411 120".
                                                   Return If(debit, "D ", "C ") & CStr(r("AccountKey")) & " " & CommonRes.GetDbl(r(If(debit, "DebitAmount", "CreditAmount"))) & If(CommonRes.GetStr(r("EntityID")) = "", "", " " & CStr(r("EntityID")))
                                               End Function).ToArray()
    End Function
End Module
