Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon

<Collection("db")>
Public Class RenlalorTests
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    ''' <summary>
    ''' Both test classes build their DataSet tables through the same helper in LorrobexTests.
    ''' </summary>
    Private Function Table(ds As DataSet, name As String, columns As String, ParamArray rows As Object()()) As DataTable
        Return LorrobexTests.Table(ds, name, columns, rows)
    End Function

    <Fact>
    Public Sub CreateSupplInvFromReceiptPricesTheLinesFromTheScaleNoteAndLinksTheReceipt()
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierInvoiceMaster; DELETE FROM SupplierInvoiceDetail; DELETE FROM Receipt; DELETE FROM ReceiptToRelease; DELETE FROM ScaleNote; DELETE FROM Component")
        ' Scale note 77 carries two prices, 1.5 and 0.7.
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Description) VALUES ('S1', 'Skeleton'), ('S2', 'Scrap'); INSERT INTO ScaleNote (ID, UnitPrice, UnitPrice2) VALUES (77, 1.5, 0.7)")
        ' The stored receipt starts as type C and owns both release lines, 11 and 12.
        db.Sql.ExecuteNonQuery("INSERT INTO Receipt (ReceiptID, ReceiptType) VALUES (5, 'C'); INSERT INTO ReceiptToRelease (ReceiptToReleaseID, ReceiptID) VALUES (11, 5), (12, 5)")
        Dim ds As New RKbaseDataSet()
        Table(ds, "Receipt", "ReceiptID,SupplierID,ScaleNoteID,Date", {5, 300, 77, #2024-04-02#})
        ' The lines are given as 12 and then 11, and neither has an invoice detail yet.
        Table(ds, "ReceiptToRelease", "ReceiptToReleaseID,EntityID,EntityType,Qty,SupplierInvoiceDetailID", {12, "S2", "Comp", 40, DBNull.Value}, {11, "S1", "Comp", 100, DBNull.Value})
        Dim id = RenlalorCommon.CreateSupplInvFromReceipt(ds, Nothing)
        ' The invoice number comes from the scale note (77) and the supplier from the receipt
        ' (300); the invoice is type C, closed, on terms 30.
        Assert.Equal("77 C CLOSE 30 300", db.Sql.ExecuteScalar("SELECT SupplierInvoiceNo || ' ' || InvoiceType || ' ' || ReceivedStatus || ' ' || TermsCode || ' ' || SupplierID FROM SupplierInvoiceMaster WHERE SupplierInvoiceID=@PARAM0", id))
        Dim lines = db.Sql.LoadDataTable("SELECT r.ReceiptToReleaseID, d.GoodName, d.Qty, d.UnitPrice, d.Status FROM ReceiptToRelease r JOIN SupplierInvoiceDetail d ON d.SupplierInvoiceDetailID=r.SupplierInvoiceDetailID WHERE d.SupplierInvoiceID=@PARAM0 ORDER BY 1", False, id)
        Assert.Equal({"11 Skeleton 100 1.5 CLOSE", "12 Scrap 40 0.7 CLOSE"}, lines.Rows.Cast(Of DataRow).Select(Function(r) $"{r(0)} {r(1)} {CDbl(r(2))} {CDbl(r(3))} {r(4)}"))
        Assert.Equal($"I {id}", db.Sql.ExecuteScalar("SELECT ReceiptType || ' ' || SupplierInvoiceID FROM Receipt WHERE ReceiptID=5"))
    End Sub

    <Fact>
    Public Sub FillInvoiceDetailsTakesTheTickedRequestLinesWithAQuantity()
        Dim ds As New RKbaseDataSet()
        Table(ds, "InvoiceDetail", "SalesOrderReleaseID,WarehouseRequestDetailID,Qty,EntityID,EntityType")
        ' Only rows with Choose set and a non-zero Qty should be taken: R1 qualifies, R2 is not
        ' ticked, and R3 has a quantity of 0.
        Dim req = Table(Nothing, "WarehouseRequestDetail", "Choose,Qty,SalesOrderReleaseID,WarehouseRequestDetailID,EntityID,EntityType",
                        {True, 3, "R1", 1, "P1", "Comp"}, {False, 5, "R2", 2, "P2", "Comp"}, {True, 0, "R3", 3, "P3", "Comp"})
        RenlalorCommon.FillInvoiceDetailsFromWarehouseRequests(ds, req)
        ' The copied row keeps the request's release, detail id, quantity and entity, in the order
        ' of the InvoiceDetail columns.
        Assert.Equal({"R1 1 3 P1 Comp"}, ds.Tables("InvoiceDetail").Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)))
    End Sub

    <Fact>
    Public Sub ValidateSalesSeparatesErrorsFromWarnings()
        ' P1 has status 1 and OLD has status 2, which the check below reports as archived.
        db.Sql.ExecuteNonQuery("DELETE FROM Component; INSERT INTO Component (ID, Status) VALUES ('P1', 1), ('OLD', 2)")
        Dim ds As New RKbaseDataSet()
        ' There are three lines: P1 priced at 10, P1 again at a price of 0, and OLD with no
        ' quantity, a null price and a 120% discount.
        Dim dt = Table(ds, "InvoiceDetail", "EntityID,Qty,UnitPrice,DiscountPct", {"P1", 2, 10, 0}, {"P1", 1, 0, 0}, {"OLD", 0, DBNull.Value, 120})
        Dim res = RenlalorCommon.ValidateSales(ds, True, False, "InvoiceDetail", "EntityID", "Qty", "UnitPrice", Nothing, Nothing, Nothing, Nothing, "DiscountPct", Nothing, Nothing, Nothing)
        Dim errors = res.Item1.Split({vbNewLine}, StringSplitOptions.RemoveEmptyEntries)
        ' A zero price, a missing quantity, a discount over 100% and an archived component are all
        ' errors, and the messages are compared in this order.
        Assert.Equal({"Изделие P1 е с нулева цена", "Липсва количество за OLD", "Изделие OLD е с отстъпка по-голяма от 100%.", "Изделие OLD е архивно и не може да бъде използвано."}, errors)
        ' A null price is only a warning, unlike the zero price above, and so is a component
        ' entered on two lines.
        Assert.Equal({"Липсва ед. цена за OLD", "Изделие P1 е въведено 2 пъти."}, res.Item2.Split({vbNewLine}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    <Fact>
    Public Sub ApproveSupplInvoiceNeedsTheRoleAndApprovesTheSelection()
        ' Three invoices exist and no user holds any role yet.
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierInvoiceMaster; DELETE FROM appmgr.tblUserRoles; INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID) VALUES (1), (2), (3)")
        ' The grid selects invoices 1 and 2 and leaves invoice 3 out.
        Dim grid = Table(Nothing, "SI", "SupplierInvoiceID", {1}, {2})
        Dim result As Boolean
        ' Without the APPROVE_SUPPLINV role the call must return False and approve nothing.
        Dialogs.Answering(DialogResult.OK, Sub() result = RenlalorCommon.ApproveSupplInvoice(New ActionData(grid.DefaultView)))
        Assert.False(result)
        Assert.Equal(0L, db.Sql.ExecuteScalar("SELECT COUNT(*) FROM SupplierInvoiceMaster WHERE SecurityStatus='APPR'"))
        ' This grants the role to user 1, whose id then appears as AcctApprovedBy.
        db.Sql.ExecuteNonQuery("INSERT INTO appmgr.tblUserRoles VALUES (1, 'APPROVE_SUPPLINV')")
        ' With the role in place, answering Yes to the confirmation approves the selection.
        Dialogs.Answering(DialogResult.Yes, Sub() result = RenlalorCommon.ApproveSupplInvoice(New ActionData(grid.DefaultView)))
        Assert.True(result)
        ' Only invoices 1 and 2 get an approval date, security status APPR and approver 1; invoice
        ' 3 stays untouched.
        Assert.Equal("1 APPR 1,2 APPR 1", String.Join(",", db.Sql.LoadDataTable("SELECT SupplierInvoiceID || ' ' || SecurityStatus || ' ' || AcctApprovedBy FROM SupplierInvoiceMaster WHERE AcctApprovedOn IS NOT NULL ORDER BY 1", False).Rows.Cast(Of DataRow).Select(Function(r) r(0))))
    End Sub

    ''' <summary>Posts the receipt as the ERP does, no lines deleted.</summary>
    Private Shared Sub PostReceipt(id As Integer)
        ' Only the column layout matters here, since the table never gets any rows.
        Dim deleted As New DataTable()
        For Each c In {"POReleaseID", "LotMasterID", "ReceiptToReleaseID", "Qty", "MfgLotID", "OperationDetailID", "SupplierInvoiceDetailID"}
            deleted.Columns.Add(c)
        Next
        ' ReceiptPosting is an instance method, so a new RenlalorCommon is created for each call.
        Call New RenlalorCommon().ReceiptPosting(Ledger.Load("Warehouse", "Receipt", id), deleted)
    End Sub

    <Fact>
    Public Sub ReceiptPostingPutsEachEntityAndVendorLotInItsOwnLot()
        db.Sql.ExecuteNonQuery("DELETE FROM ReceiptToRelease; DELETE FROM Receipt; DELETE FROM WarehouseOperations; DELETE FROM LotMaster")
        db.Sql.ExecuteNonQuery("INSERT INTO Receipt (ReceiptID, ReceiptType, WarehouseMasterID, Date) VALUES (21, 'T', 3, '2024-05-06')")
        db.Sql.ExecuteNonQuery("INSERT INTO ReceiptToRelease (ReceiptToReleaseID, ReceiptID, EntityType, EntityID, Qty, VendorLotNo, LotNo, Rejected) VALUES " &
            "(211, 21, 'Comp', 'S1', 5, 'L-A', 'L-A', 0), (212, 21, 'Comp', 'S2', 2, 'L-B', 'L-B', 0), (213, 21, 'Comp', 'S1', 1, 'L-A', 'L-A', 0)")
        PostReceipt(21)
        ' The join needs each line's operation to sit on the same lot as the line. So every line
        ' reaches a lot of its own entity and lot number and gets its own WHRecv operation with
        ' its quantity, and S1's 5 and 1 are posted separately.
        Assert.Equal({"211:L-A:S1:WHRecv:5", "212:L-B:S2:WHRecv:2", "213:L-A:S1:WHRecv:1"},
                     Look.Rows(db, "SELECT r.ReceiptToReleaseID, l.LotNo, l.EntityID, o.OperationCode, o.Qty FROM ReceiptToRelease r JOIN LotMaster l ON l.LotMasterID=r.LotMasterID JOIN WarehouseOperations o ON o.SourceID=r.ReceiptToReleaseID AND o.LotMasterID=l.LotMasterID ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub ReceiptPostingWithoutAWarehousePutsTheGoodsInTheDepartment()
        ' A receipt with no warehouse, put in a department with inventory control: each non-material line becomes an approved PartnerRecv of the department.
        db.Sql.ExecuteNonQuery("DELETE FROM ReceiptToRelease; DELETE FROM Receipt; DELETE FROM InventoryOperations; DELETE FROM WarehouseOperations; DELETE FROM LotMaster; DELETE FROM Departments WHERE DepartmentID=6")
        ' Department 6 keeps inventory, which the receipt below needs because it has no warehouse
        ' and has PutInDepartment set.
        db.Sql.ExecuteNonQuery("INSERT INTO Departments (DepartmentID, HasInventoryControl) VALUES (6, 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO Receipt (ReceiptID, ReceiptType, DepartmentID, PutInDepartment, Date, Notes) VALUES (22, 'T', 6, 1, '2024-05-07', 'to the line')")
        ' There is one component line (S1, 5 pc) and one material line (M1, 3 kg).
        db.Sql.ExecuteNonQuery("INSERT INTO ReceiptToRelease (ReceiptToReleaseID, ReceiptID, EntityType, EntityID, UnitCode, Qty, Rejected) VALUES " &
            "(221, 22, 'Comp', 'S1', 'pc', 5, 0), (222, 22, 'Mats', 'M1', 'kg', 3, 0)")
        PostReceipt(22)
        ' Only the component line is posted: as an approved (status 1) PartnerRecv in department
        ' 6, with the receipt's date and notes and the line id as its source. The Mats line
        ' produces no operation.
        Assert.Equal({"S1:pc:5:6:PartnerRecv:221:1:2024-05-07:to the line"},
                     Look.Rows(db, "SELECT EntityID, UnitCode, Qty, DepartmentID, OperationCode, SourceID, Status, Date, Notes FROM InventoryOperations"))
        ' No warehouse movement is written when the goods go to the department.
        Assert.Equal(0L, db.Sql.ExecuteScalar("SELECT COUNT(*) FROM WarehouseOperations"))
    End Sub

    <Fact>
    Public Sub ContainerPostingDrawsTheMaterialFromWhatTheLotsHeldThatDayAndStoresTheGoodParts()
        db.Sql.ExecuteNonQuery("DELETE FROM WarehouseOperations; DELETE FROM LotMaster; DELETE FROM OperationDetailToMatl; DELETE FROM OperationDetail; DELETE FROM MfgLotAddComp; DELETE FROM MfgLot; DELETE FROM RouteDef WHERE RouteID=5")
        db.Sql.ExecuteNonQuery("DELETE FROM Component WHERE ID='RC-P'; DELETE FROM Materials WHERE MaterialCode='RC-M'")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, UnitCode) VALUES ('RC-P', 'pc'); INSERT INTO Materials (MaterialCode, UnitCode) VALUES ('RC-M', 'kg')")
        ' Route 5 sends finished goods to warehouse 4 and has StoreAlways set.
        db.Sql.ExecuteNonQuery("INSERT INTO RouteDef (RouteID, MoveToWrhID, StoreAlways) VALUES (5, 4, 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO MfgLot (MfgLotID, LotNo, LotStatus, ComponentFinish) VALUES (1, '7', 'InProc', 'RC-P')")
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDetail (ID, MfgLotID, OrderNum, RouteDefID, RouteType, Status) VALUES (11, 1, 1, 5, 'M', 'Ready')")
        ' The operation uses 0.5 kg of RC-M per piece.
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDetailToMatl (OperationDetailID, MaterialCode, ExpenseRate, IsBasic) VALUES (11, 'RC-M', 0.5, 1)")
        ' Lot 32 held 40 on the day; what it gave out later doesn't count.
        db.Sql.ExecuteNonQuery("INSERT INTO LotMaster (LotMasterID, LotNo, EntityType, EntityID, WarehouseMasterID, Closed) VALUES (31, 'A', 'Mats', 'RC-M', 3, 0), (32, 'B', 'Mats', 'RC-M', 3, 0)")
        ' On the posting day lot 31 holds 20 and lot 32 holds 40; the 15 shipped from lot 32 come
        ' later.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseOperations (LotMasterID, OperationCode, Date, Qty, SignQty, Status) VALUES (31, 'Receipt', '2026-01-05', 20, 20, '1'), (32, 'Receipt', '2026-01-05', 40, 40, '1'), (32, 'Ship', '2026-01-09', 15, -15, '1')")

        ' 90 good and 10 scrap pieces at 0.5 kg: 50 kg.
        Assert.True(RenlalorCommon.ContainerPosting(Ledger.Load("Manufacturing", "OperDetail", 11), 7, 90, 10, 3, 0, #2026-01-06#, 0, False, "", 0))
        ' The 50 kg are drawn as all 20 from lot 31 and the remaining 30 from lot 32, each tagged
        ' with container 7 from the call.
        Assert.Equal({"31:ManufacUsed:20:7", "32:ManufacUsed:30:7"}, Look.Rows(db, "SELECT LotMasterID, OperationCode, Qty, ContainerID FROM WarehouseOperations WHERE OperationCode='ManufacUsed' ORDER BY 1"))
        ' The 90 good pieces go into one new RC-P lot in route 5's warehouse 4, linked to
        ' manufacturing lot 1, as a single Manufac operation on the posting date; no other new lot
        ' or operation appears.
        Assert.Equal({"RC-P:4:1:Manufac:90:2026-01-06"}, Look.Rows(db, "SELECT l.EntityID, l.WarehouseMasterID, l.MfgLotID, o.OperationCode, o.Qty, o.Date FROM LotMaster l JOIN WarehouseOperations o ON o.LotMasterID=l.LotMasterID WHERE l.LotMasterID NOT IN (31, 32)"))
    End Sub

    <Fact>
    Public Sub ContainerPostingDrawsTheStartingComponentFromItsLots()
        db.Sql.ExecuteNonQuery("DELETE FROM WarehouseOperations; DELETE FROM LotMaster; DELETE FROM OperationDetailToMatl; DELETE FROM OperationDetail; DELETE FROM MfgLotAddComp; DELETE FROM MfgLot; DELETE FROM RouteDef WHERE RouteID=5")
        ' The manufacturing lot starts from component RC-B and the operation has no material rows,
        ' so the starting component is what gets drawn.
        db.Sql.ExecuteNonQuery("INSERT INTO RouteDef (RouteID, MoveToWrhID, StoreAlways) VALUES (5, 4, 1); INSERT INTO MfgLot (MfgLotID, LotNo, LotStatus, ComponentBegin, ComponentFinish) VALUES (1, '7', 'InProc', 'RC-B', 'RC-P')")
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDetail (ID, MfgLotID, OrderNum, RouteDefID, RouteType, Status) VALUES (11, 1, 1, 5, 'M', 'Ready')")
        ' Lots 31 and 32 hold 6 and 8 of RC-B.
        db.Sql.ExecuteNonQuery("INSERT INTO LotMaster (LotMasterID, LotNo, EntityType, EntityID, WarehouseMasterID, Closed) VALUES (31, 'A', 'Comp', 'RC-B', 3, 0), (32, 'B', 'Comp', 'RC-B', 3, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseOperations (LotMasterID, OperationCode, Date, Qty, SignQty, Status) VALUES (31, 'Receipt', '2026-01-05', 6, 6, '1'), (32, 'Receipt', '2026-01-05', 8, 8, '1')")
        ' 9 good and 1 scrap take 10 of the starting component.
        Assert.True(RenlalorCommon.ContainerPosting(Ledger.Load("Manufacturing", "OperDetail", 11), 7, 9, 1, 3, 0, #2026-01-06#, 0, False, "", 0))
        ' 9 good plus 1 scrap need 10 pieces: all 6 from lot 31, then 4 of lot 32's 8.
        Assert.Equal({"31:ManufacUsed:6:7", "32:ManufacUsed:4:7"}, Look.Rows(db, "SELECT LotMasterID, OperationCode, Qty, ContainerID FROM WarehouseOperations WHERE OperationCode='ManufacUsed' ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub WHRequestPostShipsFirstFromTheLotMadeForTheReleaseThenFromTheOldest()
        db.Sql.ExecuteNonQuery("DELETE FROM WarehouseOperations; DELETE FROM LotMaster; DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader; DELETE FROM MfgOrder2MfgLot; DELETE FROM MfgOrder2Release")
        db.Sql.ExecuteNonQuery("DELETE FROM SalesOrderRelease; DELETE FROM SalesOrderDetail; DELETE FROM SalesOrderHeader")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderHeader (SalesOrderHeaderID) VALUES (8); INSERT INTO SalesOrderDetail (SalesOrderDetailID, SalesOrderHeaderID) VALUES ('8-1', 8)")
        ' Release 8-1-1 asks for 12.
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderRelease (SalesOrderReleaseID, SalesOrderDetailID, ReleaseQty) VALUES ('8-1-1', '8-1', 12)")
        ' Lot 42 was made by manufacturing lot 2 of the order for the release; lot 41 is older.
        db.Sql.ExecuteNonQuery("INSERT INTO MfgOrder2Release (MfgOrderID, SalesOrderReleaseID) VALUES (300, '8-1-1'); INSERT INTO MfgOrder2MfgLot (MfgOrderID, MfgLotID) VALUES (300, 2)")
        ' Both lots are approved S1 stock in warehouse 5 with 10 each; only lot 42 has
        ' manufacturing lot 2, which is reached from the release through order 300.
        db.Sql.ExecuteNonQuery("INSERT INTO LotMaster (LotMasterID, EntityType, EntityID, WarehouseMasterID, Closed, OTKStatus, MfgLotID) VALUES (41, 'Comp', 'S1', 5, 0, 'APPROVED', NULL), (42, 'Comp', 'S1', 5, 0, 'APPROVED', 2)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseOperations (LotMasterID, OperationCode, Date, Qty, SignQty) VALUES (41, 'Receipt', '2024-01-02', 10, 10), (42, 'Manufac', '2024-03-02', 10, 10)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, Type, ShippingListType, Date, WarehouseMasterID, GivenBy) VALUES (9, 'S', 'S', '2024-05-02', 5, 1)")
        ' Request detail 91 wants 12 of S1 for release 8-1-1, and the operations below carry it as
        ' their SourceID.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestDetail (WarehouseRequestDetailID, WarehouseRequestHeaderID, EntityType, EntityID, Qty, SalesOrderReleaseID) VALUES (91, 9, 'Comp', 'S1', 12, '8-1-1')")
        Assert.True(New RenlalorCommon().WHRequestPost(Ledger.Load("Warehouse", "WarehouseRequest", 9)))
        ' The 12 are taken as all 10 of lot 42 first and then 2 from lot 41, in the order the
        ' operations were written.
        Assert.Equal({"42:SalesReq:-10:91", "41:SalesReq:-2:91"}, Look.Rows(db, "SELECT LotMasterID, OperationCode, SignQty, SourceID FROM WarehouseOperations WHERE SourceID IS NOT NULL ORDER BY WarehouseOperationID"))
    End Sub

    <Fact>
    Public Sub ReportPrices2GivesTheFoldersComponentsWithEachProfilesPriceAndTheCustomers()
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM ComponentAttr; DELETE FROM ComponentEntityGroups; DELETE FROM PriceList2Component; DELETE FROM PriceListHeader; DELETE FROM PriceProfile; DELETE FROM PriceProfileDetail; DELETE FROM PriceProfile2PriceList; DELETE FROM Partners; DELETE FROM ComponentFolder WHERE ID IN (9103, 9104, 9105)")
        ' Folder 9104 sits under 9103, and 9105 is a separate root.
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID, ParentID) VALUES (9103, NULL), (9104, 9103), (9105, NULL)")
        ' Only R2-A (in 9104) and R2-C (in 9103) should match: R2-B's folder is outside 9103, and
        ' X-A does not start with R2-.
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Description, UnitCode, FolderID) VALUES ('R2-A', 'Frame', 'pc', 9104), ('R2-C', 'Cover', 'pc', 9103), ('R2-B', 'Bolt', 'pc', 9105), ('X-A', 'Other', 'pc', 9104)")
        ' Only R2-A has a price: 10 per 1 on price list 1.
        db.Sql.ExecuteNonQuery("INSERT INTO PriceListHeader (ID, Name, Type, Status, Currency) VALUES (1, 'Base', 'S', 1, 'BGN'); INSERT INTO PriceList2Component (PriceListID, ComponentID, Price, PriceQty, StartDate) VALUES (1, 'R2-A', 10, 1, '2024-01-01')")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceProfile (ID, Name) VALUES (8, 'Retail'); INSERT INTO PriceProfile2PriceList (PriceProfileID, PriceListID, Serial) VALUES (8, 1, 1)")
        ' Customer 34 uses profile 8 with a correction of -50%.
        db.Sql.ExecuteNonQuery("INSERT INTO Partners (PartnersID, PriceProfileID) VALUES (34, 8); INSERT INTO PriceProfileDetail (PartnersID, CorrectionPercent) VALUES (34, -50)")
        Dim t = RenlalorCommon.Report_Prices2("R2-", 9103, Nothing, 34, Nothing, 1, #2024-03-01#, Nothing, Nothing, Nothing)
        ' Each price profile gets a column named Price_ followed by its id, captioned with the
        ' profile name.
        Assert.Equal("Retail", t.Columns("Price_8").Caption)
        ' R2-A shows the list price of 10 and the customer price of 5 (10 less 50%); R2-C has
        ' neither price but still shows the list's currency, BGN.
        Assert.Equal({"R2-A:Frame:pc:5:10:BGN", "R2-C:Cover:pc:::BGN"}, t.Select("", "ID").Select(Function(r) String.Join(":", {"ID", "Description", "UnitCode", "CustomerPrice", "Price_8", "CurrencyID"}.Select(Function(c) r(c).ToString()))))
    End Sub
End Class
