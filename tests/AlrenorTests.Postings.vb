Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon

''' <summary>
''' Like the other test class, this joins the "db" collection for the shared Database fixture and
''' for serial runs over the same tables.
''' </summary>
<Collection("db")>
Public Class AlrenorTests2
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    ''' <summary>
    ''' Replaces all attributes of comp with the given AttrID and Value pairs, read two at a time.
    ''' pairs must hold an even count, or pairs(i + 1) goes past the end.
    ''' </summary>
    Private Sub Attrs(comp As String, ParamArray pairs() As String)
        db.Sql.ExecuteNonQuery("DELETE FROM exact.ComponentAttr WHERE ComponentID=@PARAM0", comp)
        For i = 0 To pairs.Length - 1 Step 2
            ' The @PARAMn placeholders are filled in order from the arguments after the SQL.
            db.Sql.ExecuteNonQuery("INSERT INTO exact.ComponentAttr (ComponentID, AttrID, Value) VALUES (@PARAM0, @PARAM1, @PARAM2)", comp, pairs(i), pairs(i + 1))
        Next
    End Sub

    <Fact>
    Public Sub TheLoadingDateChangesAfterThePromptAndTheConfirmationAndTheWarehouseIsWarned()
        ' Clearing tblUserRoles starts the test with no one holding CHANGE_PN_DATE.
        db.Sql.ExecuteNonQuery("DELETE FROM PackingNoteDetail; DELETE FROM PackingNoteHeader; DELETE FROM Warnings; DELETE FROM DepartmentMOL; DELETE FROM EmployeeMaster; DELETE FROM appmgr.tblUserRoles")
        db.Sql.ExecuteNonQuery("INSERT INTO PackingNoteHeader (ID, Status, Date) VALUES (5, 'NEW', '2024-03-01')")
        ' Employee 31 is working and 32 has left; both are MOL of department 3002.
        db.Sql.ExecuteNonQuery("INSERT INTO EmployeeMaster (EmployeeNo, Status) VALUES (31, 'Working'), (32, 'Left')")
        db.Sql.ExecuteNonQuery("INSERT INTO DepartmentMOL (DepartmentID, EmployeeNo) VALUES (3002, 31), (3002, 32)")
        Dim ok As Boolean
        ' Each call runs ChangePNHDate for note 5 with old date 1 March and the given status. It
        ' answers the date prompt with 9 March and the confirmation with the given reply.
        Dim change = Sub(status As String, answer As DialogResult) UserAnswers.Answering(Sub() ok = AlrenorCommon.ChangePNHDate(5, #3/1/2024#, status), UserAnswers.Fill(#3/9/2024#), UserAnswers.Reply(answer))
        change("NEW", DialogResult.Yes)
        Assert.True(ok)
        ' Without the role the call returns True, yet the date stays 1 March.
        Assert.Equal({"2024-03-01"}, Look.Rows(db, "SELECT Date FROM PackingNoteHeader"))
        ' CHANGE_PN_DATE is granted to employee 1.
        db.Sql.ExecuteNonQuery("INSERT INTO appmgr.tblUserRoles (EmployeeID, RoleName) VALUES (1, 'CHANGE_PN_DATE')")
        ' Answering No to the confirmation makes the call return False.
        change("NEW", DialogResult.No)
        Assert.False(ok)
        ' A CLOSE note keeps its date even when the answer is Yes.
        change("CLOSE", DialogResult.Yes)
        Assert.Equal({"2024-03-01"}, Look.Rows(db, "SELECT Date FROM PackingNoteHeader"))
        ' For an APPR note answered Yes, the date becomes 9 March.
        change("APPR", DialogResult.Yes)
        Assert.True(ok)
        Assert.Equal({"2024-03-09"}, Look.Rows(db, "SELECT Date FROM PackingNoteHeader"))
        ' After all the calls there is one warning, for employee 31 on note 5. Employee 32, who
        ' has left, gets none.
        Assert.Equal({"31:PackingNote:5"}, Look.Rows(db, "SELECT EmplID, ViewName, Params FROM Warnings"))
    End Sub

    <Fact>
    Public Sub AWarehouseRequestIsPostedFromMaterialsToExpenseAndOnToDistribution()
        Ledger.Prepare(db, "302", "304", "602", "611")
        db.Sql.ExecuteNonQuery("DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, Date, Reason) VALUES (4, CURRENT_DATE, 'r')")
        ' M1 costs 30 from account 302 and M2 costs 12 from 304, 42 together.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestDetail (WarehouseRequestHeaderID, EntityID, Qty, MatlAccKey, MatlAmt) VALUES (4, 'M1', 2, '302', 30), (4, 'M2', 1, '304', 12)")
        ' The loaded dataset gets expense account 602 for 42 and distribution account 611.
        Dim ds = Ledger.Load("Warehouse", "WarehouseRequest", 4, "ExpAccKey", "602", "ExpAmt", 42, "DistAccKey", "611")
        Assert.True(AlrenorCommon.WarehouseRequestCounting(ds))
        ' Counting the same request a second time still leaves a single set of entries in the
        ' journal below, so a recount replaces what the first count wrote.
        Assert.True(AlrenorCommon.WarehouseRequestCounting(ds))
        ' Worked: expense account 602 is debited 42 against the two material credits, 30 + 12. It
        ' is then credited 42 again, with the sum moving on to distribution account 611.
        Assert.Equal({"D 602 42", "C 302 30 M1", "C 304 12 M2", "C 602 42", "D 611 42"}, Ledger.Journal(db, "WhRequest"))
        Assert.Equal("1", CStr(db.Sql.ExecuteScalar("SELECT AccStatus FROM WarehouseRequestHeader")))
        ' ExpAccKey is cleared in the first row of the VIEW table.
        ds.SafeSet(DBNull.Value, "VIEW", "ExpAccKey", 0)
        ' Without an expense account the count fails, and the WhRequest journal is left empty,
        ' including the entries written earlier.
        Assert.False(AlrenorCommon.WarehouseRequestCounting(ds))
        Assert.Empty(Ledger.Journal(db, "WhRequest"))
    End Sub

    <Fact>
    Public Sub AReceiptBecomesASupplierInvoiceWithTheScaleNotesPricesLineByLine()
        db.Sql.ExecuteNonQuery("DELETE FROM ReceiptToRelease; DELETE FROM Receipt; DELETE FROM ScaleNote; DELETE FROM SupplierInvoiceDetail; DELETE FROM SupplierInvoiceMaster")
        ' Receipt 9 has scale note 3, and receipt 10 has none.
        db.Sql.ExecuteNonQuery("INSERT INTO Receipt (ReceiptID, SupplierID, Date, ScaleNoteID) VALUES (9, 5, '2024-04-02', 3), (10, 5, '2024-04-03', NULL)")
        db.Sql.ExecuteNonQuery("INSERT INTO ReceiptToRelease (ReceiptToReleaseID, ReceiptID, EntityType, EntityID, Qty) VALUES (91, 9, 'Matl', 'E1', 10), (92, 9, 'Matl', 'E2', 5), (93, 9, 'Matl', 'E3', 2), (94, 10, 'Matl', 'E1', 1)")
        ' Scale note 3 offers three prices: 1.5, 2.5 and 3.5.
        db.Sql.ExecuteNonQuery("INSERT INTO ScaleNote (ID, UnitPrice, UnitPrice2, UnitPrice3) VALUES (3, 1.5, 2.5, 3.5)")
        ' Invoices 9001 and 9002 of supplier 5 exist before the new one is made.
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, SupplierID, InvoiceType, SupplierInvoiceNo) VALUES (9001, 5, 'C', '41'), (9002, 5, 'I', '77')")
        Dim receipt = Ledger.Load("Warehouse", "Receipt", 9)
        receipt.Tables("ReceiptToRelease").Select("ReceiptToReleaseID=92")(0).Delete()
        Dim id = AlrenorCommon.CreateSupplInvFromReceipt(receipt)
        ' The new invoice is of type C and status CLOSE, dated on the receipt's 2 April, with
        ' TermsCode 30 and CompanyID 1.
        Assert.Equal({"3:C:CLOSE:2024-04-02:30:1"}, Look.Rows(db, "SELECT SupplierInvoiceNo, InvoiceType, ReceivedStatus, InvoiceDate, TermsCode, CompanyID FROM SupplierInvoiceMaster WHERE SupplierInvoiceID=@PARAM0", id))
        ' The scale note prices go out in the order of the remaining lines: 91 takes the first,
        ' 1.5, and 93 the second, 2.5, because the deleted 92 takes no price.
        Assert.Equal({"91:E1:10:1.5", "93:E3:2:2.5"}, Look.Rows(db, "SELECT r.ReceiptToReleaseID, d.EntityID, d.Qty, d.UnitPrice FROM ReceiptToRelease r JOIN SupplierInvoiceDetail d ON d.SupplierInvoiceDetailID=r.SupplierInvoiceDetailID WHERE d.SupplierInvoiceID=@PARAM0 ORDER BY 1", id))
        ' Receipt 9 is tied to the new invoice and gets ReceiptType I, while receipt 10 stays
        ' unlinked.
        Assert.Equal({"9:True:I", "10::"}, Look.Rows(db, "SELECT ReceiptID, SupplierInvoiceID=@PARAM0, ReceiptType FROM Receipt ORDER BY ReceiptID", id))
        id = AlrenorCommon.CreateSupplInvFromReceipt(Ledger.Load("Warehouse", "Receipt", 10))
        ' Receipt 10 has no scale note, so its invoice line has no unit price; the invoice's
        ' number is 42.
        Assert.Equal({"42:"}, Look.Rows(db, "SELECT d.SupplierInvoiceNo, s.UnitPrice FROM SupplierInvoiceMaster d JOIN SupplierInvoiceDetail s ON s.SupplierInvoiceID=d.SupplierInvoiceID WHERE d.SupplierInvoiceID=@PARAM0", id))
    End Sub

    <Fact>
    Public Sub AnApprovedPackingNotePutsItsLinesIntoTheSalesOrdersReleases()
        db.Sql.ExecuteNonQuery("DELETE FROM GroupPacking; DELETE FROM PackingNoteDetail; DELETE FROM PackingNoteHeader; DELETE FROM SalesOrderRelease; DELETE FROM SalesOrderDetail; DELETE FROM SalesOrderHeader; DELETE FROM Warnings; DELETE FROM DepartmentMOL")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderHeader (SalesOrderHeaderID) VALUES (7)")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderDetail (SalesOrderDetailID, SalesOrderHeaderID) VALUES ('7-1', 7), ('7-2', 7)")
        ' Release 7-1-B is a blanket for 100, and 7-2-1 carries a price of 9.
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderRelease (SalesOrderReleaseID, SalesOrderDetailID, ReleaseQty, IsBlanket, UnitPrice) VALUES ('7-1-B', '7-1', 100, 1, NULL), ('7-1-X', '7-1', 5, 0, NULL), ('7-2-1', '7-2', 3, 0, 9), ('7-2-2', '7-2', 1, 0, NULL)")
        db.Sql.ExecuteNonQuery("INSERT INTO PackingNoteHeader (ID, Status) VALUES (6, 'APPR')")
        ' Both packing lines have UnitPrice 0.
        db.Sql.ExecuteNonQuery("INSERT INTO PackingNoteDetail (ID, PackingNoteHeaderID, SalesOrderDetailID, SalesOrderReleaseID, EntityID, Qty, UnitPrice) VALUES (62, 6, '7-2', '7-2-1', 'P2', 6, 0), (63, 6, '7-2', '7-2-2', 'P2', 1, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO GroupPacking (PackingNoteDetailID, EntityID) VALUES (62, 'BOX')")
        db.Sql.ExecuteNonQuery("INSERT INTO DepartmentMOL (DepartmentID, EmployeeNo) VALUES (3002, 31)")
        Dim ds = Ledger.Load("OrderProcessing", "PackingNote", 6)
        ds.Tables("PackingNoteDetail").Select("ID=63")(0).Delete()
        ' The list passes release 7-1-X to the posting.
        Assert.True(New AlrenorCommon().PackingNotePosting(ds, New List(Of String) From {"7-1-X"}))
        ' Worked: 7-1-X is gone and its 5 is added to the blanket, 100 + 5 = 105. 7-2-2, whose
        ' packing line was deleted, is also gone. 7-2-1 takes the packed 6 and entity P2, and its
        ' price of 9 ends empty.
        Assert.Equal({"7-1-B:105:1::", "7-2-1:6:0:P2:"}, Look.Rows(db, "SELECT SalesOrderReleaseID, ReleaseQty, IsBlanket, EntityID, UnitPrice FROM SalesOrderRelease ORDER BY 1"))
        Assert.Equal({"7-2-1"}, Look.Rows(db, "SELECT SalesOrderReleaseID FROM GroupPacking"))
        ' ApprovedBy is set to 1, and MOL 31 of department 3002 is warned about note 6.
        Assert.Equal({"1"}, Look.Rows(db, "SELECT ApprovedBy FROM PackingNoteHeader"))
        Assert.Equal({"31:PackingNote:6"}, Look.Rows(db, "SELECT EmplID, ViewName, Params FROM Warnings"))
    End Sub

    <Fact>
    Public Sub ProtocolCountingPostsReverseChargeVATAndTheSalesAndPurchaseJournals()
        Ledger.Prepare(db, "401", "602", "4531", "4539", "4532")
        db.Sql.ExecuteNonQuery("DELETE FROM AccProtocolDetail; DELETE FROM AccProtocol")
        ' The company's purchase VAT account is 4531, and its account for the reverse-charge side
        ' is 4539.
        db.Sql.ExecuteNonQuery("UPDATE Company SET PurchaseVATAccKey='4531', CAPurchaseVatAccKey='4539'")
        db.Sql.ExecuteNonQuery("INSERT INTO AccProtocol (ID, Type, Date, CompanyID, Amount, VATAmount, IncludeSJ, IncludeDJ, DCBase) VALUES (1, 'PCA', CURRENT_DATE, 1, 100, 20, 0, 0, 0), (2, 'VOP', CURRENT_DATE, 1, 100, 20, 1, 1, 100)")
        Assert.True(AlrenorCommon.ProtocolCounting(Ledger.Load("Accounting", "Protocol", 1)))
        ' PCA, with IncludeSJ and IncludeDJ both 0, posts only the 20 of VAT, from 4539 to 4531.
        Assert.Equal({"D 4531 20", "C 4539 20"}, Ledger.Journal(db, "Protocol", "1"))
        Assert.True(AlrenorCommon.ProtocolCounting(Ledger.Load("Accounting", "Protocol", 2, "TotalAmt", 120, "RCtVOPAccKey", "401", "RDtVOPAccKey", "602", "RDtVOPQty", 100)))
        ' Worked: the first three lines debit 401 with the total 120 = 100 + 20 and credit 602
        ' with 100 and 4532 with 20. The last three post the same sums the other way, with the 20
        ' going to purchase VAT account 4531.
        Assert.Equal({"D 401 120", "C 602 100", "C 4532 20", "C 401 120", "D 602 100", "D 4531 20"}, Ledger.Journal(db, "Protocol", "2"))
        ' Counting closes both protocols.
        Assert.Equal({"Close", "Close"}, Look.Rows(db, "SELECT AccStatus FROM AccProtocol"))
    End Sub

    <Fact>
    Public Sub AnEnergyInvoiceIsPostedWithoutVATAndWithTheTenPercentExcise()
        Ledger.Prepare(db, "401", "602", "4590-000001/01", "6090-000027/01")
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierInvoiceDetail; DELETE FROM SupplierInvoiceMaster")
        ' The invoice is counted as type BGEE.
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, InvoiceType, CountingType, InvoiceDate, CompanyID) VALUES (3, 'I', 'BGEE', CURRENT_DATE, 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceDetail (SupplierInvoiceID, EntityID, ProdAccKey, AmountBGN, Qty) VALUES (3, 'EL', '602', 100, 250)")
        ' VATAmtDCBG of 20 is passed, yet no VAT line is written.
        Assert.True(AlrenorCommon.SupplInvoiceCounting(Ledger.Load("Purchasing", "SupplierInvoice", 3, "SupplAccKey", "401", "SupplAmtCt", 100, "SupplQtyCt", 100, "VATAmtDCBG", 20)))
        ' Worked: supplier account 401 is credited 100 against 602 for EL. The excise of 10, which
        ' is 10% of 100, is debited to 6090-000027/01 and credited to 4590-000001/01.
        Assert.Equal({"C 401 100", "D 602 100 EL", "C 4590-000001/01 10", "D 6090-000027/01 10"}, Ledger.Journal(db, "SupplInv"))
        Assert.Equal({"Close"}, Look.Rows(db, "SELECT AccStatus FROM SupplierInvoiceMaster"))
    End Sub

    <Fact>
    Public Sub ACustomsEntryWithATransportInvoicePostsItsDutyAndImportVAT()
        Ledger.Prepare(db, "304", "401", "4531")
        db.Sql.ExecuteNonQuery("DELETE FROM CustomsEntryDetail; DELETE FROM CustomsEntryHeader; DELETE FROM SupplierInvoiceMaster; DELETE FROM Partners")
        ' The company posts duty to 4531, import VAT to 401 and purchase VAT to 4531. Supplier 9
        ' uses account 401.
        db.Sql.ExecuteNonQuery("UPDATE Company SET CustomAccKey='4531', ImportVATAccKey='401', PurchaseVATAccKey='4531'; INSERT INTO Partners (PartnersID, SupplierAccKey) VALUES (9, '401')")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, SupplierID, InvoiceDate, InvoiceAmt, VATAmt, CurrencyRate) VALUES (77, 9, CURRENT_DATE, 100, 20, 1)")
        ' The entry is tied to transport invoice 77 and carries 40 of duty and 160 of import VAT.
        db.Sql.ExecuteNonQuery("INSERT INTO CustomsEntryHeader (ID, Date, Type, TransportDocID, TotalCustom, VATAmount) VALUES (52, CURRENT_DATE, 'I', 77, 40, 160)")
        db.Sql.ExecuteNonQuery("INSERT INTO CustomsEntryDetail (ID, CustomsEntryHeaderID, ProdAccKey, CustomAmount, EntityID) VALUES (521, 52, '304', 25, 'G1'), (522, 52, '304', 15, 'G2')")
        Assert.True(AlrenorCommon.CustomsEntryCounting(Ledger.Load("Purchasing", "CustomsEntry", 52)))
        ' Worked: the duty total of 40 is credited to CustomAccKey 4531 and debited to 304 line by
        ' line, 25 for G1 and 15 for G2. The 160 of VAT is credited to ImportVATAccKey 401 and
        ' debited to PurchaseVATAccKey 4531.
        Assert.Equal({"C 4531 40", "D 304 25 G1", "D 304 15 G2", "C 401 160", "D 4531 160"}, Ledger.Journal(db, "CustEntry", "52"))
        Assert.Equal({"Close"}, Look.Rows(db, "SELECT AccStatus FROM CustomsEntryHeader"))
    End Sub

    <Fact>
    Public Sub TheAPAgeingListsTheSuppliersOpenInvoicesBesideTheirAccountBalance()
        Ledger.Prepare(db, "401")
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierPayDetl; DELETE FROM SupplierPay; DELETE FROM SupplierInvoiceMaster; DELETE FROM Partners; DELETE FROM GLYearEntity")
        db.Sql.ExecuteNonQuery("UPDATE AccountMaster SET AccountDescription='Suppliers'")
        db.Sql.ExecuteNonQuery("INSERT INTO Partners (PartnersID, SupplierAccKey) VALUES (8, '401'), (9, '401')")
        ' Among supplier 8's invoices, number 2 is paid in full below and number 4 is in EUR.
        ' Invoice 3 belongs to supplier 9.
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, SupplierID, CurrencyID, InvoiceDate, InvoiceAmt, VATAmt) VALUES (1, 8, 'BGN', CURRENT_DATE - 5, 100, 20), (2, 8, 'BGN', CURRENT_DATE - 5, 50, 0), (3, 9, 'BGN', CURRENT_DATE - 5, 70, 0), (4, 8, 'EUR', CURRENT_DATE - 5, 70, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierPay (SupplierPayID, SupplierID, PaymentDate) VALUES (1, 8, CURRENT_DATE - 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierPayDetl (SupplierPayID, SupplierInvoiceID, Amount) VALUES (1, 2, 50)")
        ' Account 401 has a balance of −500.
        db.Sql.ExecuteNonQuery("INSERT INTO GLYearEntity (AccountKey, Date, CompanyID, AmountBal, QtyBal) VALUES ('401', CURRENT_DATE - 10, 1, -500, 0)")
        Dim dt = AlrenorCommon.GetAPAgingCompareReportData(8, Date.Today, "BGN")
        ' Only invoice 1 is listed, due 100 + 20 = 120, beside account 401, its description and
        ' the balance shown as 500. CDbl makes the due amount print as 120 whatever decimal scale
        ' it comes back with.
        Assert.Equal({"1:120:401:Suppliers:500"}, dt.Rows.Cast(Of DataRow).Select(Function(r) $"{r("SupplierInvoiceID")}:{CDbl(r("BalDue"))}:{r("AccKey")}:{r("AccDesc")}:{r("AccSaldo")}"))
    End Sub

    <Fact>
    Public Sub GroupPacksAreTakenFromTheOldestReceiptsAndAShortageIsNamed()
        db.Sql.ExecuteNonQuery("DELETE FROM GroupPacking; DELETE FROM MfgOrder2Release; DELETE FROM MfgOrder2MfgLot; DELETE FROM OperationDetail; DELETE FROM InventoryOperations; DELETE FROM Materials")
        ' TAG gets the attribute TECH_TAG 01.
        Attrs("TAG", "TECH_TAG", "01")
        db.Sql.ExecuteNonQuery("INSERT INTO Materials (MaterialCode, UnitCode) VALUES ('BOX', 'бр'), ('FOIL', 'кг'), ('TAG', 'бр')")
        ' Each piece of release 7-1-1 needs 0.25 BOX, 1 TAG and 1 FOIL.
        db.Sql.ExecuteNonQuery("INSERT INTO GroupPacking (SalesOrderReleaseID, EntityType, EntityID, QtyPerComponent) VALUES ('7-1-1', 'Mats', 'BOX', 0.25), ('7-1-1', 'Mats', 'TAG', 1), ('7-1-1', 'Mats', 'FOIL', 1)")
        ' Operation 50 reaches release 7-1-1 through lot 9 and order 4.
        db.Sql.ExecuteNonQuery("INSERT INTO MfgOrder2Release (MfgOrderID, SalesOrderReleaseID) VALUES (4, '7-1-1'); INSERT INTO MfgOrder2MfgLot (MfgOrderID, MfgLotID) VALUES (4, 9); INSERT INTO OperationDetail (ID, MfgLotID) VALUES (50, 9)")
        ' Department 5 holds BOX in 901 (2, dated 1 January) and 902 (5, dated 2 January), 4 FOIL
        ' in 904 and 99 TAG in 905. BOX 903 is in department 6.
        db.Sql.ExecuteNonQuery("INSERT INTO InventoryOperations (ID, EntityID, DepartmentID, Status, SignQty, Date) VALUES (901, 'BOX', 5, '1', 2, '2024-01-01'), (902, 'BOX', 5, '1', 5, '2024-01-02'), (903, 'BOX', 6, '1', 9, '2024-01-01'), (904, 'FOIL', 5, '1', 4, '2024-01-01'), (905, 'TAG', 5, '1', 99, '2024-01-01')")
        Dim insufficient As String = Nothing
        ' 10 pieces are packed for operation 50 into container 3 from department 5, dated 1
        ' February. FOIL runs short, so False comes back.
        Assert.False(AlrenorCommon.GetGroupPacks(50, 3, 10, 5, 0, insufficient, False, #2/1/2024#))
        ' insufficient names the material that ran short.
        Assert.Equal("FOIL", insufficient)
        ' Worked: BOX needs 10 × 0.25 = 2.5 and 3 are drawn, first all 2 of the older 901, which
        ' closes it, then 1 of 902, which stays open. FOIL takes all 4 of 904 though 10 were
        ' needed, so the draws are written even when the call fails. TAG and department 6's 903
        ' give nothing.
        Assert.Equal({"901:BOX:-2:50:3:1", "902:BOX:-1:50:3:0", "904:FOIL:-4:50:3:1"}, Look.Rows(db, "SELECT SourceOperID, EntityID, SignQty, OperationDetailID, ContainerID, s.Closed FROM InventoryOperations o JOIN (SELECT ID AS SID, Closed FROM InventoryOperations) s ON s.SID=o.SourceOperID WHERE OperationCode='ManufacUsed' ORDER BY 1"))
        ' 4 more FOIL arrive in department 5 today.
        db.Sql.ExecuteNonQuery("INSERT INTO InventoryOperations (ID, EntityID, DepartmentID, Status, SignQty, Date) VALUES (906, 'FOIL', 5, '1', 4, CURRENT_DATE)")
        Assert.True(AlrenorCommon.GetGroupPacks(50, 3, 4, 5, 0, insufficient))
        ' BOX needs 4 × 0.25 = 1, taken from 902, which still holds 4. FOIL takes its 4 from the
        ' new 906 because 904 is used up. The filter on today's date leaves out the rows of the
        ' first call, which was given 1 February.
        Assert.Equal({"902:-1", "906:-4"}, Look.Rows(db, "SELECT SourceOperID, SignQty FROM InventoryOperations WHERE OperationCode='ManufacUsed' AND Date=CURRENT_DATE ORDER BY 1"))
    End Sub
    <Fact>
    Public Sub TheOperationsUnderWayShareAMaterialByWhatTheirLotsNeedOfItAndSayWhatTheyUsed()
        db.Sql.ExecuteNonQuery("DELETE FROM ComponentStructure; DELETE FROM OperationDetail; DELETE FROM MfgLot; DELETE FROM InventoryOperations")
        Attrs("GP", "LOT_CODE", "G")
        Attrs("GB", "MATERIAL", "M1")
        ' A piece of GP takes 2 blanks GB of M1 (3 at most); operation 11 used 5 of M1 and gave 1 back.
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentStructure (ParentID, ChildID, Quantity, MaxQuantity) VALUES ('GP', 'GB', 2, 3); INSERT INTO MfgLot (MfgLotID, ComponentFinish) VALUES (1, 'GP'), (2, 'GP');
            INSERT INTO OperationDetail (ID, MfgLotID, Status, ProcessQty) VALUES (11, 1, 'Ready', 10), (12, 2, 'Started', 30), (13, 2, 'Done', 30);
            INSERT INTO InventoryOperations (EntityID, OperationCode, OperationDetailID, SignQty) VALUES ('M1', 'ManufacUsed', 11, -5), ('M1', 'ManufacComp', 11, 1)")
        ' Worked: only operations 11 (Ready) and 12 (Started) are listed, 13 being Done. Each
        ' needs its ProcessQty times MaxQuantity 3, giving 30 and 90, so the shares are 30 / 120 =
        ' 0.25 and 90 / 120 = 0.75. Operation 11 used 5 − 1 = 4 of M1 and 12 used none. Each row
        ' reads share, used, need.
        Assert.Equal({"11:0.25:4:30", "12:0.75:0:90"}, AlrenorCommon.GetCurrentMfgOperationsForMaterial("M1").Select(Function(kv) kv.Key & ":" & String.Join(":", kv.Value)))
    End Sub
End Class
