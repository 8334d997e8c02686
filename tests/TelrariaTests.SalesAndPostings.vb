Imports CustCommon
Imports RKbaseCommon

Partial Public Class TelrariaTests

    ' ---- Entity groups, cash sales, warehouse and postings

    <Fact>
    Public Sub RebuildEntityGroupsPutsASavedComponentInTheGroupsWhoseQueriesFindIt()
        ' Clears groups, types, links and components, so the rebuild sees only the rows below.
        db.Sql.ExecuteNonQuery("DELETE FROM exact.ComponentEntityGroups; DELETE FROM exact.EntityGroup; DELETE FROM exact.EntityGroupType; DELETE FROM Component")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, ClassID) VALUES ('P1', 'BIKE'), ('P2', 'PART')")
        db.Sql.ExecuteNonQuery("INSERT INTO exact.EntityGroupType (ID, Status, IsUnique) VALUES (1, 1, 1), (2, 1, 0)")
        ' Both queries return each matching component with a 0 group ID.
        Dim bikes = "SELECT c.ID, 0 AS EntityGroupID FROM exact.Component c WHERE (UPPER(ISNULL(c.ClassID,''))=UPPER('BIKE'))"
        Dim all = "SELECT c.ID, 0 AS EntityGroupID FROM exact.Component c WHERE (1=1)"
        ' Type 1 is unique: P1 is in both its groups, so it keeps no accepted link there, only the proposed ones.
        db.Sql.ExecuteNonQuery("INSERT INTO exact.EntityGroup (ID, Type, Status, Query, ProposedQuery) VALUES (20, 1, 'ACTIVE', @PARAM0, @PARAM0), (21, 1, 'ACTIVE', @PARAM1, @PARAM1), (22, 2, 'ACTIVE', @PARAM0, NULL)", bikes, all)
        ' P1 starts with a link to group 99, which no query finds. P2 starts with an accepted link
        ' to 21.
        db.Sql.ExecuteNonQuery("INSERT INTO exact.ComponentEntityGroups (ComponentID, EntityGroupType, EntityGroupID, IsProposed) VALUES ('P1', '2', 99, 0), ('P2', '1', 21, 0)")
        ' P1 matches two groups of the unique type, so it gets only proposed links there
        ' (IsProposed 1). It is accepted in 22, and its stale link to 99 is gone. P2's link is
        ' left alone.
        Dim expected = "20 P1 1, 21 P1 1, 21 P2 0, 22 P1 0"
        Dim sql = "SELECT EntityGroupID, ComponentID, IsProposed FROM exact.ComponentEntityGroups ORDER BY 1, 2, 3"
        ' The rebuild finishes in the background, so the test polls every 100 ms for up to 20
        ' seconds before asserting.
        Call New EntityGroupHelper().RebuildEntityGroups("P1")
        Dim until = Now.AddSeconds(20)
        While Rows(sql) <> expected AndAlso Now < until
            Threading.Thread.Sleep(100)
        End While
        Assert.Equal(expected, Rows(sql))
    End Sub

    <Fact>
    Public Sub ReportDuplicateEntityGroupsListsTheComponentsInSeveralGroupsOfTheType()
        db.Sql.ExecuteNonQuery("DELETE FROM exact.ComponentEntityGroups; DELETE FROM exact.EntityGroup; DELETE FROM exact.EntityGroupType; DELETE FROM exact.EntityGroupDetail; DELETE FROM exact.ComponentAttr; DELETE FROM Component")
        ' Folder 930 is recreated each time so its ID is fixed for group 33.
        db.Sql.ExecuteNonQuery("DELETE FROM exact.ComponentFolder WHERE ID = 930; INSERT INTO exact.ComponentFolder (ID, Name) VALUES (930, 'Bikes')")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Name, Description, FolderID) VALUES ('P1', 'P1', 'Bike one', 930), ('P2', 'P2', 'Part two', NULL)")
        db.Sql.ExecuteNonQuery("INSERT INTO exact.ComponentAttr (ComponentID, AttrID, Value) VALUES ('P1', 'COLOR', 'Red')")
        db.Sql.ExecuteNonQuery("INSERT INTO exact.EntityGroupType (ID, Status, IsUnique) VALUES (1, 1, 1)")
        ' All five groups share type 1, which is unique, so a component in more than one of them
        ' is a duplicate.
        db.Sql.ExecuteNonQuery("INSERT INTO exact.EntityGroup (ID, Type, Name, Status) VALUES (30, 1, 'Bikes', 'ACTIVE'), (31, 1, 'Red', 'ACTIVE'), (32, 1, 'Parts', 'ACTIVE'), (33, 1, 'Bike folder', 'ACTIVE'), (34, 1, 'Red but P1', 'ACTIVE')")
        ' Group 33 takes a folder (its query opens with a WITH header); group 34 is the red ones less P1: none.
        db.Sql.ExecuteNonQuery("INSERT INTO exact.EntityGroupDetail (EntityGroupID, ComponentID, AttrID, AttrValue, ComponentFolderID, Condition) VALUES (30, 'P1', NULL, NULL, NULL, 'Y'), (31, NULL, 'COLOR', 'Red', NULL, 'Y'), (32, 'P2', NULL, NULL, NULL, 'Y'),
            (33, NULL, NULL, NULL, 930, 'Y'), (34, NULL, 'COLOR', 'Red', NULL, 'Y'), (34, 'P1', NULL, NULL, NULL, 'N')")
        ' P1 is in 30 (by ID), 31 (red) and 33 (folder), so it is listed three times. P2 is only
        ' in 32 and is not listed. Group 34 finds nothing.
        Dim dt As DataTable = TelrariaCommon.Report_DuplicateEntityGroups("1")
        ' Rows are sorted by group ID because the report's order is not asserted.
        Assert.Equal("P1 Bike one 30 Bikes, P1 Bike one 31 Red, P1 Bike one 33 Bike folder", String.Join(", ", dt.Rows.Cast(Of DataRow).OrderBy(Function(r) CInt(r("EntityGroupID"))).Select(Function(r) $"{r("ID")} {r("Description")} {r("EntityGroupID")} {r("EntityGroupName")}")))
    End Sub

    <Fact>
    Public Sub CreateInvoiceFromCashSalesInvoicesTheSaleLessItsAdvanceWithTheVatOfTheRest()
        db.Sql.ExecuteNonQuery("DELETE FROM CashSales; DELETE FROM CashSalesDetail; DELETE FROM InvoiceToAdvance; DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM CustomerPayDetl")
        ' The sale's VAT of 22 is 20% of 110, the same net amount given as DCBase below.
        db.Sql.ExecuteNonQuery("INSERT INTO CashSales (ID, Type, CompanyID, WarehouseMasterID, PartnersID, VATPct, VATAmount, PaymentType) VALUES (301, 'SALE', 1, 5, 7, 20, 22, 'cash')")
        ' The discount of the sale (12.00) holds VAT: 10.00 net.
        db.Sql.ExecuteNonQuery("INSERT INTO CashSalesDetail (CashSalesID, EntityType, EntityID, Qty, UnitPriceNoVAT, DiscountPct, DiscountAmt) VALUES (301, 'Comp', 'P1', 2, 50, 10, 12), (301, 'Comp', 'P2', 1, 30, 0, 0)")
        ' An advance invoice of 10 is already tied to the sale.
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceToAdvance (CashSalesID, AdvanceInvoiceID, InvoiceAmt) VALUES (301, 900, 10)")
        ' The payment of 132 is 110 plus 22 VAT.
        db.Sql.ExecuteNonQuery("INSERT INTO CustomerPayDetl (CustomerPayID, CashSalesID, Amount) VALUES (41, 301, 132)")
        Dim ds = Doc("OrderProcessing", "CashSales", 301)
        SetView(ds, {"DCBase", 110D})
        ' The handler leaves Handled False.
        Dim inv = TelrariaCommon.CreateInvoiceFromCashSales(ds, Sub(s, e) e.Handled = False)
        Dim id = inv.SafeGet("InvoiceMaster", "InvoiceID")
        ' The invoice amount 100 is the 110 of the lines less the 10 advance, and the VAT 20 is
        ' 20% of that. Cash payment maps to terms КЕШ.
        Assert.Equal("100 20 130 КЕШ", Rows("SELECT InvoiceAmt, VATAmt, InvAmtPlusDisc, TermsCode FROM InvoiceMaster WHERE InvoiceID = @PARAM0", id))
        ' The lines sum to 110 (80 + 30), the DCBase.
        Assert.Equal("P1 80, P2 30", Rows("SELECT EntityID, Amount FROM InvoiceDetail WHERE InvoiceID = @PARAM0 ORDER BY EntityID", id))
        ' Both the advance link and the payment line now point to the new invoice.
        Assert.Equal(id & ", " & id, Rows("SELECT InvoiceID FROM InvoiceToAdvance WHERE CashSalesID = 301 UNION ALL SELECT InvoiceID FROM CustomerPayDetl WHERE CashSalesID = 301"))
    End Sub

    <Fact>
    Public Sub CreateCreditMemoFromCashSalesReturnCreditsTheReturnedLinesAgainstTheSalesInvoice()
        db.Sql.ExecuteNonQuery("DELETE FROM CashSales; DELETE FROM CashSalesDetail; DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM CustomerPayDetl")
        ' The original sale 301 was invoiced as 700.
        db.Sql.ExecuteNonQuery("INSERT INTO CashSales (ID, Type, InvoiceID) VALUES (301, 'SALE', 700)")
        ' Return 302 refers to sale 301; its VAT of 9 is 20% of the 45 returned.
        db.Sql.ExecuteNonQuery("INSERT INTO CashSales (ID, Type, RefCashSalesID, CompanyID, WarehouseMasterID, PartnersID, VATPct, VATAmount, PaymentType) VALUES (302, 'REVERSE', 301, 1, 5, 7, 20, 9, 'POS')")
        db.Sql.ExecuteNonQuery("INSERT INTO CashSalesDetail (CashSalesID, EntityType, EntityID, Qty, UnitPriceNoVAT, AmountNoVAT) VALUES (302, 'Comp', 'P1', 1, 50, 45)")
        ' The refund of -54 is -(45 + 9).
        db.Sql.ExecuteNonQuery("INSERT INTO CustomerPayDetl (CustomerPayID, CashSalesID, Amount) VALUES (42, 302, -54)")
        Dim ds = Doc("OrderProcessing", "CashSales", 302)
        SetView(ds, {"DCBase", 45D})
        Dim id = TelrariaCommon.CreateCreditMemoFromCashSalesReturn(ds, Sub(s, e) e.Handled = False, 42).SafeGet("InvoiceMaster", "InvoiceID")
        ' A credit memo (type C) against invoice 700 for 45 plus 9 VAT. InvAmtPlusDisc is 50, and
        ' POS payment maps to terms ПОС.
        Assert.Equal("C 700 45 9 50 ПОС", Rows("SELECT InvoiceType, CDMemoInvoiceID, InvoiceAmt, VATAmt, InvAmtPlusDisc, TermsCode FROM InvoiceMaster WHERE InvoiceID = @PARAM0", id))
        ' Amount and AmountBGN are both 45.
        Assert.Equal("P1 45 45", Rows("SELECT EntityID, Amount, AmountBGN FROM InvoiceDetail WHERE InvoiceID = @PARAM0", id))
        ' The refund's payment line is linked to the new credit memo.
        Assert.Equal(CStr(id), Rows("SELECT InvoiceID FROM CustomerPayDetl WHERE CustomerPayID = 42"))
    End Sub

    ''' <summary>A lot of an entity in a warehouse, with its stock received the given number of days ago.</summary>
    Private Sub Lot(id As Integer, lotNo As String, entityID As String, warehouseID As Integer, qty As Decimal, daysAgo As Integer)
        ' The lot is approved and open, so it can be issued.
        db.Sql.ExecuteNonQuery("INSERT INTO LotMaster (LotMasterID, LotNo, EntityType, EntityID, WarehouseMasterID, OTKStatus, Closed) VALUES (@PARAM0, @PARAM1, 'Comp', @PARAM2, @PARAM3, 'APPROVED', 0)", id, lotNo, entityID, warehouseID)
        ' A receipt of qty into the lot, dated daysAgo days before Day. Its age decides which lot
        ' is issued first.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseOperations (LotMasterID, OperationCode, Qty, SignQty, Date) VALUES (@PARAM0, 'Recv', @PARAM1, @PARAM1, @PARAM2)", id, qty, Day.AddDays(-daysAgo))
    End Sub

    <Fact>
    Public Sub CreateWHRequestIssuesTheSaleFromItsLotsAndClosesItsWarehouseStatus()
        db.Sql.ExecuteNonQuery("DELETE FROM CashSales; DELETE FROM CashSalesDetail; DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader; DELETE FROM WarehouseOperations; DELETE FROM LotMaster")
        ' L-801 holds 2 and is 9 days old. L-802 holds 5 and is 3 days old.
        Lot(801, "L-801", "P8", 5, 2, 9)
        Lot(802, "L-802", "P8", 5, 5, 3)
        db.Sql.ExecuteNonQuery("INSERT INTO CashSales (ID, Type, WarehouseMasterID, PartnersID) VALUES (311, 'SALE', 5, 7)")
        ' The sale has a Comp line for 3 of P8 and a Mats line for 1 of M1.
        db.Sql.ExecuteNonQuery("INSERT INTO CashSalesDetail (CashSalesID, EntityType, EntityID, Qty, WrhBalDue) VALUES (311, 'Comp', 'P8', 3, 3), (311, 'Mats', 'M1', 1, 1)")
        Dim id = TelrariaCommon.CreateWHRequest(False, Doc("OrderProcessing", "CashSales", 311))
        ' The request holds the P8 line only.
        Assert.Equal("Comp P8 3", Rows("SELECT EntityType, EntityID, Qty FROM WarehouseRequestDetail WHERE WarehouseRequestHeaderID = @PARAM0", id))
        ' The older lot first, then the rest from the next.
        Assert.Equal("801 -2, 802 -1", Rows("SELECT LotMasterID, SignQty FROM WarehouseOperations WHERE OperationCode = 'Ship' ORDER BY LotMasterID"))
        ' The sale is linked to the request and its warehouse status is CLOSE.
        Assert.Equal(CStr(id) & " CLOSE", Rows("SELECT WarehouseRequestHeaderID, WarehouseStatus FROM CashSales WHERE ID = 311"))
    End Sub

    <Fact>
    Public Sub CreateWHRequestReceivesAReverseSalesGoodsWithTheirEntityType()
        db.Sql.ExecuteNonQuery("DELETE FROM CashSales; DELETE FROM CashSalesDetail; DELETE FROM ReceiptToRelease; DELETE FROM Receipt")
        db.Sql.ExecuteNonQuery("INSERT INTO CashSales (ID, Type, WarehouseMasterID, PartnersID) VALUES (312, 'REVERSE', 5, 7)")
        db.Sql.ExecuteNonQuery("INSERT INTO CashSalesDetail (CashSalesID, EntityType, EntityID, Qty) VALUES (312, 'Comp', 'P8', 3), (312, 'Mats', 'M1', 1)")
        ' True makes a receipt for the reverse sale rather than an issue.
        Dim id = TelrariaCommon.CreateWHRequest(True, Doc("OrderProcessing", "CashSales", 312))
        ' The receipt's lot is made, and later issued, by the line's entity type.
        Assert.Equal("Comp P8 3 1", Rows("SELECT EntityType, EntityID, Qty, IsClaim FROM ReceiptToRelease WHERE ReceiptID = @PARAM0", id))
    End Sub

    <Fact>
    Public Sub InvoiceCreateLotOperLetsEachLotsWarehouseKeepersApproveItsShipment()
        db.Sql.ExecuteNonQuery("DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM WarehouseOperations; DELETE FROM LotMaster; DELETE FROM WHEmplInCharge; DELETE FROM Warnings")
        ' Each lot holds 4, Q1 in warehouse 5 and Q2 in warehouse 6.
        Lot(811, "A-1", "Q1", 5, 4, 2)
        Lot(812, "B-2", "Q2", 6, 4, 2)
        ' The user (employee 1) keeps warehouse 5 only: the shipment from warehouse 6 waits for its keeper.
        db.Sql.ExecuteNonQuery("INSERT INTO WHEmplInCharge (WHMasterID, EmployeeID) VALUES (5, 1), (6, 3)")
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, InvoiceDate) VALUES (611, @PARAM0)", Day)
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceDetail (InvoiceDetailID, InvoiceID, EntityType, EntityID, Qty) VALUES (6111, 611, 'Comp', 'Q1', 2), (6112, 611, 'Comp', 'Q2', 1)")
        ' Each invoice line is shipped from its entity's lot in that lot's own warehouse.
        Assert.True(New TelrariaCommon().InvoiceCreateLotOper(Doc("OrderProcessing", "Invoice", 611)))
        ' The user keeps warehouse 5, so lot 811's shipment gets status 1. Lot 812's shipment in
        ' warehouse 6 stays at 0, awaiting its keeper.
        Assert.Equal("811 -2 1, 812 -1 0", Rows("SELECT LotMasterID, SignQty, Status FROM WarehouseOperations WHERE OperationCode = 'Ship' ORDER BY LotMasterID"))
        ' The warning goes to employee 3, the keeper of warehouse 6, and names lot B-2.
        Dim w = Rows("SELECT EmplID, Text FROM Warnings")
        Assert.StartsWith("3 ", w)
        Assert.EndsWith("партида No B-2", w)
        ' both lines lowered by one: each line's own shipment is reduced
        db.Sql.ExecuteNonQuery("UPDATE InvoiceDetail SET Qty = Qty - 1")
        ' Reposting after the quantities drop must update the same two shipment rows, to -1 and 0,
        ' and add no new ones.
        Assert.True(New TelrariaCommon().InvoiceCreateLotOper(Doc("OrderProcessing", "Invoice", 611)))
        Assert.Equal("811 -1, 812 0", Rows("SELECT LotMasterID, SignQty FROM WarehouseOperations WHERE OperationCode = 'Ship' ORDER BY LotMasterID"))
    End Sub

    <Fact>
    Public Sub CustomsEntryCountingBooksTheGoodsAtTheirInvoicesUnitValueAndTheDuty()
        db.Sql.ExecuteNonQuery("DELETE FROM CustomsEntryDetail; DELETE FROM CustomsEntryHeader; DELETE FROM SupplierInvoiceDetail")
        ' Duty goes to 4531, import VAT to 401, and the clearing amount to 412.
        db.Sql.ExecuteNonQuery("UPDATE Company SET CustomAccKey = '4531', ImportVATAccKey = '401', MOSAccKey = '412'")
        ' The supplier line is 4 units for 1000, so 250 a unit.
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceDetail (SupplierInvoiceDetailID, Qty, AccAmount) VALUES (71, 4, 1000)")
        db.Sql.ExecuteNonQuery("INSERT INTO CustomsEntryHeader (ID, Date, Type, TotalCustom, TotalAmount, VATAmount) VALUES (51, @PARAM0, 'I', 30, 780, 156)", Day)
        ' The customs line takes 3 of those units, worth 750, with 30 of duty.
        db.Sql.ExecuteNonQuery("INSERT INTO CustomsEntryDetail (ID, CustomsEntryHeaderID, InvoiceDetailID, Qty, ProdAccKey, CustomAmount, AddAmount, EntityID) VALUES (511, 51, 71, 3, '304', 30, 0, 'G1')")
        Dim ds = Doc("Purchasing", "CustomsEntry", 51)
        SetView(ds, {"Reference", "CE 51", "ForwDeliveryAccKey", "302"})
        Assert.True(TelrariaCommon.CustomsEntryCounting(ds))
        ' Goods 750 are moved from 302 to 304, and duty 30 is added to 304 against 4531. 401 is
        ' credited 936, which is 780 + 156 VAT. 412 and 4531 are debited 780 and 156, and the last
        ' pair reverses 780 between 412 and 401.
        Assert.Equal("D 304 750, C 302 750, D 304 30, C 4531 30, C 401 936, D 412 780, D 4531 156, D 412 -780, C 401 -780", Journal("CustEntry", 51))
        ' The customs entry is closed once posted.
        Assert.Equal("Close", db.Sql.ExecuteScalar("SELECT AccStatus FROM CustomsEntryHeader WHERE ID = 51"))
    End Sub

    <Fact>
    Public Sub CustomsEntryCountingPostsItsTransportInvoiceAgainAndClosesIt()
        db.Sql.ExecuteNonQuery("DELETE FROM CustomsEntryDetail; DELETE FROM CustomsEntryHeader; DELETE FROM SupplierInvoiceDetail; DELETE FROM SupplierInvoiceMaster; DELETE FROM Partners")
        db.Sql.ExecuteNonQuery("UPDATE Company SET CustomAccKey = '4531', ImportVATAccKey = '401', MOSAccKey = '412'; INSERT INTO AccountMaster (AccountKey, Year, CompanyCode) VALUES ('409', @PARAM0, 1)", Day.Year)
        ' Supplier 9's account is 409, the account the transport invoice is credited to.
        db.Sql.ExecuteNonQuery("INSERT INTO Partners (PartnersID, SupplierAccKey) VALUES (9, '409')")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, SupplierID, InvoiceDate, InvoiceAmt, VATAmt, CurrencyRate, AccStatus) VALUES (77, 9, @PARAM0, 100, 20, 1, 'Open')", Day)
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceDetail (SupplierInvoiceDetailID, Qty, AccAmount) VALUES (71, 4, 1000)")
        ' Transport invoice 77 is attached to the customs entry.
        db.Sql.ExecuteNonQuery("INSERT INTO CustomsEntryHeader (ID, Date, Type, TransportDocID, TotalCustom, TotalAmount, VATAmount) VALUES (51, @PARAM0, 'I', 77, 0, 780, 156)", Day)
        ' The line adds 100 of transport and no duty.
        db.Sql.ExecuteNonQuery("INSERT INTO CustomsEntryDetail (ID, CustomsEntryHeaderID, InvoiceDetailID, Qty, ProdAccKey, CustomAmount, AddAmount, EntityID) VALUES (511, 51, 71, 3, '304', 0, 100, 'G1')")
        Dim ds = Doc("Purchasing", "CustomsEntry", 51)
        SetView(ds, {"Reference", "CE 51", "ForwDeliveryAccKey", "302"})
        Assert.True(TelrariaCommon.CustomsEntryCounting(ds))
        ' The transport's 100 reaches the goods from the forwarding account, which the invoice debits.
        Assert.StartsWith("D 304 750, D 304 100, C 302 850, ", Journal("CustEntry", 51))
        ' The transport invoice is posted: 409 is credited 120 (100 + 20 VAT), VAT 20 is debited
        ' to 4531, and the 100 is debited to 302.
        Assert.Equal("C 409 120, D 4531 20, D 302 100", Journal("SupplInv", 77))
        Assert.Equal("Close", db.Sql.ExecuteScalar("SELECT AccStatus FROM SupplierInvoiceMaster WHERE SupplierInvoiceID = 77"))
    End Sub

    <Fact>
    Public Sub CustomerPayCountingWeighsThePaymentsDimensionsByTheInvoicesSplit()
        db.Sql.ExecuteNonQuery("DELETE FROM CustomerPayDetl; DELETE FROM CustomerPay; DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM Partners")
        ' Partner 7 is an internal customer ('I'), whose payment carries dimension weights.
        db.Sql.ExecuteNonQuery("INSERT INTO Partners (PartnersID, CustomerType) VALUES (7, 'I')")
        ' An internal customer's invoice: 30 of goods (702) and 70 of other sales, MAN .70 / COM .30.
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, InvoiceDate, PartnersID) VALUES (504, @PARAM0, 7)", Day)
        ' 30 of the 100 is on 702 and 70 on 701, giving the 0.3 / 0.7 split.
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceDetail (InvoiceID, ProdAccKey, AmountBGN) VALUES (504, '702', 30), (504, '701', 70)")
        db.Sql.ExecuteNonQuery("INSERT INTO CustomerPay (CustomerPayID, PaymentDate, PaymentType, CompanyID, CustomerID) VALUES (72, @PARAM0, 'cash', 1, 7)", Day)
        db.Sql.ExecuteNonQuery("INSERT INTO CustomerPayDetl (CustomerPayID, InvoiceID, Amount, IsReduction) VALUES (72, 504, 120, 0)")
        Dim ds = Doc("OrderProcessing", "CustomerPay", 72)
        SetView(ds, {"CashAccKey", "501", "ClientAccKey", "411", "ClientAmt", 120D, "ClientQty", 120D, "SupplierAmt", 0D, "SupplierQty", 0D, "BankAmt", 0D, "BankQty", 0D})
        Assert.True(TelrariaCommon.CustomerPayCounting(ds))
        ' The client account line of the payment gets COM 0.3 and MAN 0.7.
        Assert.Equal("COM 0.3, MAN 0.7", Rows("SELECT a.Value, a.Weight FROM GLJournalDetailAttr a JOIN GLJournalDetail d ON d.ID = a.GLJournalDetailID WHERE d.AccountKey = '411' ORDER BY a.Value"))
    End Sub

    <Fact>
    Public Sub WHRequestPostMovesAGivenLotToTheNewWarehouseAsANewLot()
        db.Sql.ExecuteNonQuery("DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader; DELETE FROM WarehouseOperations; DELETE FROM LotMaster")
        ' Lot 821 holds 6 of P9 in warehouse 5.
        Lot(821, "T-821", "P9", 5, 6, 4)
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, Type, Date, WarehouseMasterID, NewWarehouseMasterID, GivenBy) VALUES (92, 'T', @PARAM0, 5, 6, 1)", Day)
        ' The transfer names lot 821 and moves 4 of it to warehouse 6.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestDetail (WarehouseRequestDetailID, WarehouseRequestHeaderID, EntityType, EntityID, Qty, LotMasterID) VALUES (921, 92, 'Comp', 'P9', 4, 821)")
        Assert.True(New TelrariaCommon().WHRequestPost(Doc("Warehouse", "WarehouseRequest", 92)))
        ' Warehouse 5 keeps 2 and a lot in warehouse 6 holds 4.
        Assert.Equal("5 2, 6 4", Rows("SELECT WarehouseMasterID, Qty FROM vLotMasterByDate WHERE EntityID = 'P9' ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub WHRequestPostShipsAPickedLotWhoseOnlyOpenOperationIsQC()
        db.Sql.ExecuteNonQuery("DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader; DELETE FROM WarehouseOperations; DELETE FROM LotMaster; DELETE FROM OperationDetail; DELETE FROM OperationDef")
        Lot(822, "T-822", "P9", 5, 6, 4)
        ' The lot's production has a QC operation open; another, non-QC operation is defined but not on it.
        db.Sql.ExecuteNonQuery("UPDATE LotMaster SET MfgLotID = 82 WHERE LotMasterID = 822; INSERT INTO OperationDef (OperationID, IsQC) VALUES (1, 0), (2, 1);
            INSERT INTO OperationDetail (ID, MfgLotID, OrderNum, OperationID, Status) VALUES (821, 82, 1, 2, 'Active')")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, Type, Date, WarehouseMasterID, GivenBy) VALUES (93, 'I', @PARAM0, 5, 1)", Day)
        ' The issue line names no lot, so the lot has to be picked.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestDetail (WarehouseRequestDetailID, WarehouseRequestHeaderID, EntityType, EntityID, Qty) VALUES (931, 93, 'Comp', 'P9', 4)")
        Assert.True(New TelrariaCommon().WHRequestPost(Doc("Warehouse", "WarehouseRequest", 93)))
        ' The whole 4 is shipped from lot 822.
        Assert.Equal("822 -4", Rows("SELECT LotMasterID, SignQty FROM WarehouseOperations WHERE OperationCode = 'Ship'"))
        ' An open operation that is not QC still keeps the lot from being shipped.
        db.Sql.ExecuteNonQuery("UPDATE OperationDetail SET OperationID = 1")
        ' With the open operation switched to the non-QC operation 1, the same request is refused.
        Assert.False(New TelrariaCommon().WHRequestPost(Doc("Warehouse", "WarehouseRequest", 93)))
    End Sub

    ''' <summary>Posts a supplier invoice read as the host reads it, with its form's fields; checks that it returns True
    ''' and closes the invoice, and gives the invoice's journal.</summary>
    Private Function PostSupplierInvoice(id As Integer, view As Object()) As String
        ' The document is loaded, its form fields are applied, and then it is posted.
        Dim ds = Doc("Purchasing", "SupplierInvoice", id)
        SetView(ds, view)
        Assert.True(TelrariaCommon.SupplInvoiceCounting(ds))
        ' A successful post closes the invoice.
        Assert.Equal("Close", db.Sql.ExecuteScalar("SELECT AccStatus FROM SupplierInvoiceMaster WHERE SupplierInvoiceID = @PARAM0", id))
        Return Journal("SupplInv", id)
    End Function

    <Fact>
    Public Sub SupplInvoiceCountingPostsTheSupplierTheVatAndTheGoods()
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierInvoiceDetail; DELETE FROM SupplierInvoiceMaster; DELETE FROM SupplierInvoiceToProform")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, CountingType, InvoiceType, CompanyID, InvoiceDate) VALUES (81, 'BG', 'I', 1, @PARAM0)", Day)
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceDetail (SupplierInvoiceDetailID, SupplierInvoiceID, ProdAccKey, AmountBGN, Qty, IsTransport, EntityID) VALUES (811, 81, '302', 100, 5, 0, 'M1')")
        ' 401 is credited 120 (100 + 20 VAT), 20 is debited to VAT account 4531, and the goods 100
        ' to 302.
        Assert.Equal("C 401 120, D 4531 20, D 302 100", PostSupplierInvoice(81, {"Reference", "F 81", "SupplAccKey", "401", "SupplAmtCt", 120D, "SupplQtyCt", 120D, "VATAmtDCBG", 20D}))
    End Sub

    <Fact>
    Public Sub SupplInvoiceCountingAgainstAProformaPostsItsLinesAdjustmentsAndNonDeductibleVat()
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierInvoiceDetail; DELETE FROM SupplierInvoiceMaster; DELETE FROM SupplierInvoiceToProform")
        db.Sql.ExecuteNonQuery("INSERT INTO AccountMaster (AccountKey, Year, CompanyCode) VALUES ('409', @PARAM0, 1)", Day.Year)
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, CountingType, InvoiceType, CompanyID, InvoiceDate) VALUES (41, 'BG', 'P', 1, @PARAM0), (42, 'BG', 'I', 1, @PARAM0)", Day)
        ' Proforma 41 covers 50 of invoice 42.
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceToProform (SupplierInvoiceID, ProformID, AmountCoveredFromInv) VALUES (42, 41, 50)")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceDetail (SupplierInvoiceDetailID, SupplierInvoiceID, ProdAccKey, AmountBGN, ProfAdjAmt, ProfAdjQty, NoDC, VATAmountBGN) VALUES (421, 42, '302', 50, 8, 1, 0, 10), (422, 42, '304', 10, 0, 0, 1, 2)")
        ' 401 is credited 70 = 50 + 8 + 10 + 2. 409 gets the proforma's 50, 4531 only the
        ' deductible 10, 302 the adjustment 8, and 304 the non-deductible 2.
        Assert.Equal("C 401 70, D 409 50, D 4531 10, D 302 8, D 304 2", PostSupplierInvoice(42, {"SupplAccKey", "401", "SupplAmtCt", 70D, "SupplQtyCt", 70D, "VATAmtDCBG", 10D, "SupplProfAccKey", "409", "SupplProfAmtDt", 50D, "SupplProfQtyDt", 50D}))
    End Sub

    <Fact>
    Public Sub SupplInvoiceCountingSpreadsACostInvoiceOverTheLinesOfItsMainInvoicesAndItsOwn()
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierInvoiceDetail; DELETE FROM SupplierInvoiceMaster; DELETE FROM SupplierInvoiceToProform; DELETE FROM AddExpSupplInv")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, CountingType, InvoiceType, CompanyID, InvoiceDate) VALUES (43, 'BG', 'I', 1, @PARAM0), (44, 'BG', 'I', 1, @PARAM0), (45, 'BG', 'I', 1, @PARAM0)", Day)
        ' The transport lines (IsTransport 1) take no share and are not posted with the cost invoice's own lines.
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceDetail (SupplierInvoiceDetailID, SupplierInvoiceID, ProdAccKey, AmountBGN, Qty, IsTransport) VALUES (431, 43, '602', 20, 1, 0), (432, 43, '601', 50, 1, 1), (441, 44, '302', 300, 3, 0), (442, 44, '304', 100, 1, 0), (443, 44, '601', 50, 1, 1), (451, 45, '303', 200, 2, 0)")
        ' Cost invoice 43 puts 40 on main invoice 44 and 30 on 45.
        db.Sql.ExecuteNonQuery("INSERT INTO AddExpSupplInv (AddExpInvoiceID, MainInvoiceID, Amount) VALUES (43, 44, 40), (43, 45, 30)")
        ' 44's non-transport lines share 40 by amount: 302 takes 30 (300 of 400) and 304 takes 10.
        ' 45's only line, 303, takes 30. The cost invoice's own 602 line adds 20. 401 is credited
        ' 104 = 90 + 14 VAT.
        Assert.Equal("C 401 104, D 4531 14, D 302 30, D 304 10, D 303 30, D 602 20", PostSupplierInvoice(43, {"SupplAccKey", "401", "SupplAmtCt", 104D, "SupplQtyCt", 104D, "VATAmtDCBG", 14D, "PartialDistFlag", True}))
    End Sub

    <Fact>
    Public Sub ProtocolCountingMovesTheVatOfAProtocolToTheCashAccountingVatAccount()
        db.Sql.ExecuteNonQuery("DELETE FROM AccProtocolDetail; DELETE FROM AccProtocol")
        ' Cash-accounting purchase VAT goes to 401.
        db.Sql.ExecuteNonQuery("UPDATE Company SET CAPurchaseVatAccKey = '401'")
        db.Sql.ExecuteNonQuery("INSERT INTO AccProtocol (ID, Type, Date, VATAmount) VALUES (4, 'PCA', @PARAM0, 40)", Day)
        Assert.True(TelrariaCommon.ProtocolCounting(Doc("Accounting", "Protocol", 4)))
        ' The protocol's VAT of 40 moves from 4531 to 401.
        Assert.Equal("D 4531 40, C 401 40", Journal("Protocol", 4))
        ' The protocol is closed once posted.
        Assert.Equal("Close", db.Sql.ExecuteScalar("SELECT AccStatus FROM AccProtocol WHERE ID = 4"))
    End Sub

    <Fact>
    Public Sub SupplInvAmtPostInvoiceClosesAPaidSupplierInvoice()
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierPayDetl; DELETE FROM SupplierPay; DELETE FROM SupplierInvoiceDetail; DELETE FROM SupplierInvoiceMaster")
        ' Both invoices are due 120 (100 + 20 VAT).
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, InvoiceType, InvoiceAmt, VATAmt, InvAmtPlusDisc, PaymentStatus) VALUES (82, 'I', 100, 20, 100, 'OPEN'), (83, 'I', 100, 20, 100, 'OPEN')")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierPay (SupplierPayID, PaymentDate) VALUES (62, @PARAM0)", Day)
        ' Invoice 82 is paid 120 and invoice 83 only 119.5.
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierPayDetl (SupplierPayID, SupplierInvoiceID, Amount) VALUES (62, 82, 120), (62, 83, 119.5)")
        Assert.True(New TelrariaCommon().SupplInvAmtPostInvoice(Doc("Purchasing", "SupplierInvoice", 82)))
        Assert.True(New TelrariaCommon().SupplInvAmtPostInvoice(Doc("Purchasing", "SupplierInvoice", 83)))
        ' Only the fully paid invoice 82 closes; 83, short by 0.5, stays OPEN.
        Assert.Equal("82 CLOSE, 83 OPEN", Rows("SELECT SupplierInvoiceID, PaymentStatus FROM SupplierInvoiceMaster ORDER BY 1"))
    End Sub

End Class
