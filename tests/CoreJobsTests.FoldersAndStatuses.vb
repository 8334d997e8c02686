Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon

''' <summary>The shared core's jobs: folders, classifications, statuses, copies, inspections.</summary>
Partial Public Class CoreJobsTests
    <Fact>
    Public Sub AFolderListsOnlyTheCurrentVersionsUnlessAllAreAskedFor()
        Exec("DELETE FROM Component")
        Exec("INSERT INTO Component (ID, Name, FolderID, PrevVersionID) VALUES ('B1', 'Bolt', 4, NULL), ('B2', 'Bolt', 4, 'B1'), ('N1', 'Nut', 4, NULL)")
        ' B2 names B1 as its previous version, so the folder shows only B2 and N1. With
        ' AllVersions all three rows come back.
        Assert.Equal({"B2", "N1"}, CommonDAL.GetComponentsInFolder(4).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ID"))).OrderBy(Function(i) i))
        Assert.Equal(3, CommonDAL.GetComponentsInFolder(4, AllVersions:=True).Rows.Count)
    End Sub

    <Fact>
    Public Sub AFolderWithoutIncompleteComponentsLeavesOutThoseLackingAValueTheirClassAsksFor()
        Exec("DELETE FROM ComponentAttr; DELETE FROM Component")
        ' The class component BOLT lives in another folder. Its ComponentAttr rows with NULL
        ' values name DIA and LEN as the attributes its members must fill.
        Exec("INSERT INTO Component (ID, FolderID, ClassID) VALUES ('BOLT', 9, NULL), ('B1', 4, 'BOLT'), ('B2', 4, 'BOLT'), ('N1', 4, NULL)")
        Exec("INSERT INTO ComponentAttr (ComponentID, AttrID, Value) VALUES ('BOLT', 'DIA', NULL), ('BOLT', 'LEN', NULL), ('B1', 'DIA', '8'), ('B1', 'LEN', '40'), ('B2', 'DIA', '8'), ('B2', 'LEN', '')")
        ' B1 fills both attributes, while B2 has an empty LEN and counts as incomplete. N1 has no
        ' class, so it asks for nothing and stays.
        Assert.Equal({"B1", "N1"}, CommonDAL.GetComponentsInFolder(4, Incomplete:=False).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ID"))).OrderBy(Function(i) i))
    End Sub

    <Fact>
    Public Sub FolderAttributesAreTheValuesTheComponentsOfEitherFolderCarry()
        Exec("DELETE FROM ComponentAttr; DELETE FROM Component; DELETE FROM Attributes WHERE ID IN ('DIA', 'LEN')")
        Exec("INSERT INTO Attributes (ID, Name) VALUES ('DIA', 'Diameter'), ('LEN', 'Length')")
        Exec("INSERT INTO Component (ID, FolderID) VALUES ('B1', 4), ('B2', 4), ('W1', 5), ('X1', 6)")
        Exec("INSERT INTO ComponentAttr (ComponentID, AttrID, Value) VALUES ('B1', 'DIA', '8'), ('B2', 'DIA', '8'), ('B1', 'LEN', '40'), ('W1', 'DIA', '10'), ('X1', 'DIA', '12')")
        ' One table comes back, with one row per folder, attribute and value plus the attribute's
        ' name. B1 and B2 share DIA 8 and give a single row, and folder 6 is not asked for. The
        ' sequence comparison fixes the order as folder, then attribute.
        Dim dt = CommonDAL.GetFolderAttributes(4, 5).Tables.Cast(Of DataTable).Single()
        Assert.Equal({"4 DIA Diameter 8", "4 LEN Length 40", "5 DIA Diameter 10"}, dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)))
    End Sub

    ' Groups (Type 3) are looked into at any depth; a component of another type is not.
    <Fact>
    Public Sub ChildComponentAttributesAreThoseOfTheComponentsInItsGroups()
        Exec("DELETE FROM ComponentAttr; DELETE FROM ComponentStructure; DELETE FROM Component")
        Exec("INSERT INTO Component (ID, Type) VALUES ('KIT', 3), ('G1', 3), ('G2', 3), ('S6', 0), ('S8', 0), ('P9', 0), ('SET', 1), ('P7', 0)")
        Exec("INSERT INTO ComponentStructure (ID, ParentID, ChildID) VALUES (1, 'KIT', 'G1'), (2, 'G1', 'G2'), (3, 'G2', 'S6'), (4, 'G1', 'S8'), (5, 'KIT', 'P9'), (6, 'KIT', 'SET'), (7, 'SET', 'P7')")
        Exec("INSERT INTO ComponentAttr (ComponentID, AttrID, Value) VALUES ('S6', 'DIA', '6'), ('S8', 'DIA', '8'), ('S8', 'LEN', '20'), ('P9', 'DIA', '8'), ('P7', 'DIA', '7')")
        ' The caller's empty table is filled in place with AttrID and Value columns.
        Dim dt As New DataTable()
        CommonDAL.GetChildComponentAttributes(dt, "KIT")
        ' S6 is reached through two groups and S8 through one. P7 lies under SET, of type 1, so
        ' its DIA 7 is absent. S8 and P9 both carry DIA 8, yet only one such row is expected.
        Assert.Equal({"DIA 6", "DIA 8", "LEN 20"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r("AttrID") & " " & r("Value")).OrderBy(Function(v) v))
    End Sub

    <Fact>
    Public Sub ProductGroupAndCategoryComeFromTheNearestFolderThatSetsThem()
        Exec("DELETE FROM Component; DELETE FROM ComponentFolder; DELETE FROM Materials; DELETE FROM MaterialFolders")
        Exec("INSERT INTO ComponentFolder (ID, ParentID, ProductGroupID, ProductCategoryID) VALUES (1, NULL, 7, 2), (2, 1, NULL, 3), (3, 2, NULL, NULL)")
        Exec("INSERT INTO Component (ID, FolderID) VALUES ('P1', 3)")
        Exec("INSERT INTO MaterialFolders (ID, ParentID, ProductGroupID) VALUES (1, NULL, 9)")
        Exec("INSERT INTO Materials (MaterialCode, FolderID) VALUES ('M1', 1)")
        ' P1's folder 3 sets nothing, folder 2 sets only a category and folder 1 sets the group.
        ' So the group is 7 from folder 1, while the category is 3 from folder 2 rather than
        ' folder 1's 2. M1 is a material, and its group comes from MaterialFolders.
        Assert.Equal(7, CommonDAL.GetProductGroup("P1"))
        Assert.Equal(3, CommonDAL.GetProductCategory("P1"))
        Assert.Equal(9, CommonDAL.GetProductGroup("M1"))
        ' The lower-case p1 is still found as a component. A material's product type matches its
        ' entity type, and an ID found nowhere gives an empty type.
        Assert.Equal("Comp", CommonDAL.GetProductType("p1"))
        Assert.Equal(CommonDAL.GetEntityType("M1"), CommonDAL.GetProductType("M1"))
        Assert.Equal("", CommonDAL.GetEntityType("X9"))
    End Sub

    <Fact>
    Public Sub FormulasShowTheFullNameOfTheirFolder()
        Exec("DELETE FROM FormulaDef; DELETE FROM FormulaDefFolder")
        Exec("INSERT INTO FormulaDefFolder (ID, ParentID, Name) VALUES (1, NULL, 'Sizes'), (2, 1, 'Bolts')")
        Exec("INSERT INTO FormulaDef (Name, Text, FolderID) VALUES ('Len', '1', 2), ('Other', '2', 1)")
        ' The folder path joins names from the root down with a backslash. The search finds Other
        ' from the lower-case fragment oth and reports its one-level path.
        Assert.Equal("Sizes\Bolts", CommonDAL.GetFormulas(2).Rows(0)("Folder"))
        Assert.Equal("Sizes", CommonDAL.GetFoundFormulas("oth", "", "").Rows(0)("Folder"))
    End Sub

    <Fact>
    Public Sub AUserWhoIsNoAdministratorSeesTheCompaniesOfHisWarehousesAndOfHisOwnFrames()
        Dim emp = CommonRes.CurrentUser.EmployeeID
        Exec("DELETE FROM appmgr.tblUserRoles; DELETE FROM InvoiceFrame; DELETE FROM WHEmplInCharge; DELETE FROM WarehouseMaster; DELETE FROM Company")
        Exec("INSERT INTO Company (CompanyID, CompanyName) VALUES (1, 'One'), (2, 'Two'), (3, 'Three'), (4, 'Four')")
        Exec("INSERT INTO WarehouseMaster (WarehouseMasterID, Inactive) VALUES (1, 0), (2, 1)")
        ' Both warehouses are in the user's charge, but warehouse 2 is inactive.
        Exec("INSERT INTO WHEmplInCharge (WHMasterID, EmployeeID) VALUES (1, @PARAM0), (2, @PARAM0)", emp)
        ' Company 1 comes by a frame on active warehouse 1 and company 2 by one on inactive
        ' warehouse 2. Company 3 comes by the user's own row with no frame. Company 4 comes by the
        ' user's row with frame C and by another employee's row.
        Exec("INSERT INTO InvoiceFrame (CompanyID, WarehouseMasterID, Frame, EmployeeID) VALUES (1, 1, 'A', NULL), (2, 2, 'B', NULL), (3, NULL, NULL, @PARAM0), (4, NULL, 'C', @PARAM0), (4, NULL, NULL, @PARAM1)", emp, emp + 1)
        ' The expected list is that of a user without administrator rights, so that is checked
        ' first.
        Assert.False(CommonRes.CurrentUser.IsAdmin)
        ' Only companies 1 and 3 qualify. The inactive warehouse drops company 2, and company 4 is
        ' dropped even though one of its rows is the user's own, because that row carries a frame.
        Assert.Equal({"1 One", "3 Three"}, CommonDAL.GetCompaniesForEmplInvoices().Rows.Cast(Of DataRow).Select(Function(r) r("CompanyID") & " " & r("CompanyName")).OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub BarcodesOfTheClassApplyWhereTheirControlFormulaHoldsForThePartnersFolders()
        Exec("DELETE FROM ComponentBarcode2Component; DELETE FROM ComponentBarcodeFolders; DELETE FROM ComponentBarcodeHeader; DELETE FROM ComponentAttr; DELETE FROM Component; DELETE FROM FormulaDef")
        Exec("INSERT INTO Component (ID, Name, ClassID) VALUES ('CL', 'class', NULL), ('P1', 'Bolt', 'CL')")
        Exec("INSERT INTO ComponentAttr (ComponentID, AttrID, Value) VALUES ('P1', 'LEN', '12')")
        Exec("INSERT INTO ComponentBarcodeHeader (ID) VALUES (1)")
        ' Folder 2 has no partner of its own and sits under folder 1 of partner 5. Folder 3
        ' belongs to partner 6.
        Exec("INSERT INTO ComponentBarcodeFolders (ID, ParentID, PartnersID) VALUES (1, NULL, 5), (2, 1, NULL), (3, NULL, 6)")
        ' The control formula compares the component's LEN with the entry's first control value.
        ' The description formula puts L before the LEN value.
        Exec("INSERT INTO FormulaDef (ID, Name, Text) VALUES (1, 'ctl', 'attrvalue(""LEN"")=_cv1'), (2, 'd', '""L"" & attrvalue(""LEN"")')")
        Exec("INSERT INTO ComponentBarcode2Component (ComponentBarcodeHeaderID, ComponentID, FolderID, Barcode, Control_Value1, Control_FormulaID, Description_FormulaID, LabelProperty5) VALUES " &
             "(1, 'CL', 2, '111', '12', 1, 2, 'p5'), (1, 'CL', 2, '222', '13', 1, NULL, NULL), (1, 'CL', 3, '333', '12', 1, NULL, NULL)")
        ' For P1, with LEN 12, and partner 5: 111 passes with control value 12, 222 fails with 13,
        ' and 333 lies in partner 6's folder. The class's entry reports ClassID CL and description
        ' L12.
        Dim found = CommonDAL.FindComponentBarcode("P1", 5)
        Assert.Equal({"111 L12 p5 CL"}, found.Select(Function(b) b.Barcode & " " & b.Description & " " & b.LabelProperty5 & " " & b.ClassID))
        ' With partner 0, two of the three class entries are found.
        Assert.Equal(2, CommonDAL.FindComponentBarcode("P1", 0).Count)
        ' the component's own entry comes once, whatever its control formula
        Exec("INSERT INTO ComponentBarcode2Component (ComponentBarcodeHeaderID, ComponentID, FolderID, Barcode) VALUES (1, 'P1', 2, '444')")
        ' Once P1 has an entry of its own, the class's 111 is no longer returned for partner 5.
        Assert.Equal({"444 P1"}, CommonDAL.FindComponentBarcode("P1", 5).Select(Function(b) b.Barcode & " " & b.ClassID))
    End Sub

    <Fact>
    Public Sub AComponentsPriceGroupIsTheComponentOfItsConfirmedPriceGroup()
        Exec("DELETE FROM ComponentEntityGroups; DELETE FROM EntityGroup; DELETE FROM Component")
        Exec("INSERT INTO Component (ID, Type) VALUES ('P1', 1), ('P2', 1), ('PG', 9)")
        Exec("INSERT INTO EntityGroup (ID, ComponentID) VALUES (50, 'PG')")
        Exec("INSERT INTO ComponentEntityGroups (ComponentID, EntityGroupType, EntityGroupID, IsProposed) VALUES ('P1', 'PriceGroup', 50, 0), ('P2', 'PriceGroup', 50, 1)")
        ' P1's link to group 50 is confirmed, so its price group is group 50's component PG. P2's
        ' link is only proposed and gives an empty string.
        Assert.Equal("PG", CommonDAL.GetComponentPriceGroup("P1", 0))
        Assert.Equal("", CommonDAL.GetComponentPriceGroup("P2", 0))
    End Sub

    <Fact>
    Public Sub PurchaseLinesCloseWhenTheirReleasesAreReceivedAndInvoicesKeepInterestOpenWhileItIsUnpaid()
        Exec("DELETE FROM ReceiptToRelease; DELETE FROM PORelease; DELETE FROM PODetail; DELETE FROM POHeader; DELETE FROM DailyDelivToRel")
        Exec("INSERT INTO POHeader (POHeaderID, Status) VALUES (1, 'OPEN')")
        Exec("INSERT INTO PODetail (PODetailID, POHeaderID, Status) VALUES (10, 1, 'OPEN'), (11, 1, 'CLOSEUSR')")
        Exec("INSERT INTO PORelease (POReleaseID, PODetailID, ReleaseQty) VALUES (100, 10, 5), (101, 10, 5)")
        Exec("INSERT INTO ReceiptToRelease (ReceiptToReleaseID, POReleaseID, Qty, Rejected) VALUES (900, 100, 5, 0), (901, 101, 5, 1)")
        ' Release 100 is fully received, but release 101's receipt is rejected, so detail 10 stays
        ' OPEN.
        CommonDAL.UpdatePORecvStatus("100")
        Assert.Equal("OPEN", db.Sql.ExecuteScalar("SELECT Status FROM PODetail WHERE PODetailID=10"))
        Exec("UPDATE ReceiptToRelease SET Rejected=0")
        CommonDAL.UpdatePORecvStatus("101")
        Assert.Equal("CLOSE", db.Sql.ExecuteScalar("SELECT Status FROM PODetail WHERE PODetailID=10"))
        Assert.Equal("CLOSE", db.Sql.ExecuteScalar("SELECT Status FROM POHeader"))

        Exec("DELETE FROM InvInterestDetl; DELETE FROM InvInterest; DELETE FROM InvoiceMaster")
        Exec("INSERT INTO InvoiceMaster (InvoiceID, InterestStatus) VALUES (1, 'CLOSE'), (2, 'OPEN')")
        Exec("INSERT INTO InvInterest (InvInterestID, PaymentStatus, Date) VALUES (7, 'OPEN', '2024-01-01'), (8, 'CLOSE', '2024-01-01')")
        Exec("INSERT INTO InvInterestDetl (InvInterestID, InvoiceID, Amount) VALUES (7, 1, 3), (8, 2, 4)")
        CommonDAL.UpdateInvoiceInterestStatus(7)
        CommonDAL.UpdateInvoiceInterestStatus(8)
        ' Each invoice takes the payment status of the interest document that lists it. Invoice 1
        ' opens again under open interest 7, and invoice 2 closes under closed interest 8.
        Assert.Equal({"1 OPEN", "2 CLOSE"}, db.Sql.LoadDataTable("SELECT InvoiceID, InterestStatus FROM InvoiceMaster ORDER BY 1", False).Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1)))
    End Sub

    <Fact>
    Public Sub ANewCurrencyMakesANewListOfTodaysPricesAtTheRate()
        Exec("DELETE FROM PriceList2Component; DELETE FROM PriceListHeader")
        Exec("INSERT INTO PriceListHeader (ID, Name, Currency, Status, Type) VALUES (900, 'L', 'BGN', 1, 'S')")
        Exec("INSERT INTO PriceList2Component (PriceListID, ComponentID, EntityType, Price, MinQty, StartDate, EndDate) VALUES " &
             "(900, 'P1', 'Comp', 10, 0, '2020-01-01', NULL), (900, 'P1', 'Comp', 12, 0, '2021-01-01', NULL), (900, 'P1', 'Comp', 9, 100, NULL, NULL), " &
             "(900, 'P2', 'Comp', 5, 0, '2020-01-01', '2021-01-01'), (900, 'P3', 'Comp', 5, 0, '2099-01-01', NULL)")
        ' The change makes a new list rather than altering list 900, and list 900's status becomes
        ' 2.
        Dim id = CommonDAL.ChangePriceListHeaderCurrency(900, "EUR", 0.5)
        Assert.NotEqual(900, id)
        Assert.Equal(2, CInt(db.Sql.ExecuteScalar("SELECT Status FROM PriceListHeader WHERE ID=900")))
        Assert.Equal("EUR", db.Sql.ExecuteScalar("SELECT Currency FROM PriceListHeader WHERE ID=@PARAM0", id))
        ' Only prices in force today carry over, at rate 0.5. Of P1's two open-ended minimum-0
        ' prices the later-starting 12 wins, giving 6, and the undated 100-piece price 9 gives
        ' 4.5. P2's price has ended and P3's starts in the future, so neither is copied.
        Assert.Equal({"P1:0:6", "P1:100:4.5"}, db.Sql.LoadDataTable("SELECT ComponentID, MinQty, Price FROM PriceList2Component WHERE PriceListID=@PARAM0 ORDER BY MinQty", False, id).Rows.Cast(Of DataRow).Select(Function(r) r(0) & ":" & CDbl(r(1)) & ":" & CDbl(r(2))))
    End Sub

    <Fact>
    Public Sub AClonedReceiptHasNewLinesWithoutLotsOnACopyOfItsGroups()
        Exec("DELETE FROM ReceiptToRelease; DELETE FROM GroupedComponentQty; DELETE FROM Receipt")
        Exec("INSERT INTO Receipt (ReceiptID, POHeaderID, Status) VALUES (500, 1, 'APPROVED')")
        Exec("INSERT INTO GroupedComponentQty (ID, SourceID, WeightedQty) VALUES (600, 500, 3)")
        Exec("INSERT INTO ReceiptToRelease (ReceiptToReleaseID, ReceiptID, GroupedComponentQtyID, LotMasterID, Qty, Rejected) VALUES (700, 500, 600, 9, 3, 1), (701, 500, 600, NULL, 2, 0)")
        ' The source receipt is approved and has one rejected line on lot 9.
        Dim id = CommonDAL.CloneReceipt(500)
        Assert.Equal("NEW", db.Sql.ExecuteScalar("SELECT Status FROM Receipt WHERE ReceiptID=@PARAM0", id))
        Dim lines = db.Sql.LoadDataTable("SELECT t.ReceiptToReleaseID, t.Qty, t.LotMasterID, t.Rejected, g.SourceID FROM ReceiptToRelease t JOIN GroupedComponentQty g ON g.ID=t.GroupedComponentQtyID WHERE t.ReceiptID=@PARAM0 ORDER BY t.Qty", False, id)
        Assert.Equal({"2", "3"}, lines.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("Qty")).ToString()))
        ' Each copied line keeps its quantity and loses its lot and rejection. It takes a new ID,
        ' under 700 here, and hangs on a new grouped quantity row whose SourceID is the new
        ' receipt.
        Assert.True(lines.Rows.Cast(Of DataRow).All(Function(r) CInt(r("ReceiptToReleaseID")) < 700 AndAlso r.IsNull("LotMasterID") AndAlso r.IsNull("Rejected") AndAlso CInt(r("SourceID")) = id))
    End Sub

    <Fact>
    Public Sub RunsFromRequestsAreNumberedOnAndAFirstPieceHeaderTakesTheChecksOfTheBaseComponent()
        Exec("DELETE FROM FinalInspectionRun; DELETE FROM FinalInspectionHeader")
        Dim r1 = CommonDAL.CreateFinalInspectionRun_FromRequest(5, 70)
        Dim r2 = CommonDAL.CreateFinalInspectionRun_FromRequest(6, 70)
        ' The second run, from another request, is numbered 2, so run numbers count on rather than
        ' restarting per request.
        Assert.Equal({"5:1", "6:2"}, db.Sql.LoadDataTable("SELECT WarehouseRequestID, RunNo FROM FinalInspectionRun WHERE ID IN (@PARAM0, @PARAM1) ORDER BY RunNo", False, r1, r2).Rows.Cast(Of DataRow).Select(Function(r) r(0) & ":" & r(1)))

        Exec("DELETE FROM FirstPieceInspectionDetail; DELETE FROM FirstPieceInspectionHeader; DELETE FROM InProcessQCDetail; DELETE FROM InProcessQCHeader; DELETE FROM TimeCard; DELETE FROM OperationDetail; DELETE FROM MfgLot; DELETE FROM Component")
        Exec("INSERT INTO Component (ID, ClassID) VALUES ('CL', NULL), ('P1', 'CL')")
        Exec("INSERT INTO MfgLot (MfgLotID, ComponentFinish) VALUES (1, 'P1')")
        Exec("INSERT INTO OperationDetail (ID, MfgLotID, OperationID) VALUES (70, 1, 5)")
        Exec("INSERT INTO TimeCard (ID, OperationDetailID, OperationID) VALUES (80, 70, 5)")
        Exec("INSERT INTO InProcessQCHeader (ID, ComponentID, SampleSize) VALUES (900, 'CL', 3)")
        Exec("INSERT INTO InProcessQCDetail (ID, InProcessQCHeaderID, OperationID) VALUES (901, 900, 5)")
        ' Time card 80 leads through operation detail 70 and lot 1 to P1. P1's class CL has an
        ' in-process check for operation 5 with sample size 3.
        Dim h = CommonDAL.CreateFirstPieceInspectionHeader(80)
        Assert.True(h > 0)
        Assert.Equal(80, CInt(db.Sql.ExecuteScalar("SELECT TimeCardID FROM FirstPieceInspectionHeader WHERE ID=@PARAM0", h)))
        ' The header is tied to the time card, and the class's check becomes as many detail rows
        ' as the sample size, 3.
        Assert.Equal(3L, CLng(db.Sql.ExecuteScalar("SELECT count(*) FROM FirstPieceInspectionDetail WHERE FirstPieceInspectionHeaderID=@PARAM0 AND InProcessQCDetailID=901", h)))
    End Sub

    <Fact>
    Public Sub AWarehouseRequestsGraphReachesItsCashSaleItsInvoiceAndAPaymentsDocuments()
        Exec("DELETE FROM WarehouseRequestHeader; DELETE FROM CashSales; DELETE FROM CustomerPayDetl")
        Exec("INSERT INTO CashSales (ID, InvoiceID) VALUES (31, 5), (32, 5), (34, NULL)")
        Exec("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, CashSalesID) VALUES (51, 31), (52, 31), (53, NULL)")
        Dim graph As New DocumentGraph()
        Dim request As New Document("51", DocumentType.WarehouseRequest, graph)
        ' Request 51's only neighbour is cash sale 31.
        Dim cash = request.Documents.Single()
        Assert.Equal("31", cash.ID)
        ' The sale's neighbours include that very request object, so the graph keeps one node per
        ' document.
        Assert.Same(request, cash.Documents.Single(Function(d) d.ID = "51"))
        Dim invoice = graph.FindDocument("5", DocumentType.Invoice)
        ' Invoice 5 gathers both cash sales that point at it, and FindDocument returns the node
        ' already built.
        Assert.Equal({"31", "32"}, invoice.Documents.Select(Function(d) d.ID).OrderBy(Function(i) i))
        Assert.Same(cash, graph.FindDocument("31", DocumentType.CashSale))
        ' Each of these uses a fresh graph. A request without a cash sale, and a cash sale without
        ' an invoice or a request, have no neighbours.
        Assert.Empty(New Document("53", DocumentType.WarehouseRequest, New DocumentGraph()).Documents)
        Assert.Empty(New Document("34", DocumentType.CashSale, New DocumentGraph()).Documents)

        Exec("INSERT INTO CustomerPayDetl (CustomerPayDetlID, CustomerPayID, InvoiceID, CashSalesID) VALUES (1, 9, 5, NULL), (2, 9, NULL, 32)")
        Dim payment As New Document("9", DocumentType.Payment, New DocumentGraph())
        ' A payment reaches an invoice or a cash sale from each of its detail rows, whichever
        ' column is filled.
        Assert.Equal({"CashSale 32", "Invoice 5"}, payment.Documents.Select(Function(d) d.DocumentType.ToString() & " " & d.ID).OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub CoopOperationsOfTheSupplierInThePeriodGoToTheSpreadsheet()
        Exec("DELETE FROM TimeCard; DELETE FROM OperationDetail; DELETE FROM OperationDef; DELETE FROM MfgLot; DELETE FROM Component; DELETE FROM ComponentAttr; DELETE FROM Partners")
        Exec("INSERT INTO Partners (PartnersID, PartnerName) VALUES (40, 'Coop Ltd'), (41, 'Other')")
        Exec("INSERT INTO Component (ID, Name) VALUES ('P1', 'Bolt')")
        Exec("INSERT INTO ComponentAttr (ComponentID, AttrID, Value) VALUES ('P1', 'FIN', 'Zinc')")
        Exec("INSERT INTO MfgLot (MfgLotID, ComponentFinish) VALUES (1, 'P1')")
        Exec("INSERT INTO OperationDef (OperationID, Name, IsCoop) VALUES (5, 'Plating', 1), (6, 'Cut', 0)")
        Exec("INSERT INTO OperationDetail (ID, MfgLotID, OperationID, EstSupplierID, UnitPrice, CurrencyID) VALUES (70, 1, 5, 40, 2, 'EUR'), (71, 1, 6, 40, 9, 'EUR'), (72, 1, 5, 41, 1, 'EUR')")
        Exec("INSERT INTO TimeCard (ID, OperationDetailID, GoodQty, EndTime) VALUES (81, 70, 10, '2024-03-05 10:00'), (82, 70, 5, '2024-03-31 22:00'), (83, 70, 7, '2024-04-01 08:00'), (84, 71, 3, '2024-03-05'), (85, 72, 4, '2024-03-05')")
        Dim lk = Enumerable.Range(0, 4).Select(Function(i) New RKbaseControlLib.RKbaseLookup()).ToArray()
        ' Lookup 2 holds the supplier and lookup 3 the attribute; the other lookups stay empty.
        lk(2).Text = "40"
        lk(3).Text = "FIN"
        Dim dp = {New RKbaseControlLib.RKbaseDatePicker With {.Value = New Date(2024, 3, 1)}, New RKbaseControlLib.RKbaseDatePicker With {.Value = New Date(2024, 3, 31)}}
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "coop-opers.xls")
        ' Deleting first means the text read back can only come from this export.
        IO.File.Delete(file)
        Dialogs.ChoosingFile(file, DialogResult.OK, Sub() Call New Postings().CoopOpersByAttributeShortToExcell(Nothing, dp, lk))
        Dim xml = IO.File.ReadAllText(file)
        Assert.Contains("Кооперант: Coop Ltd", xml)
        Assert.Contains(">Zinc<", xml)
        ' Plating detail 70 of supplier 40 counts the cards ending with 10 and 5 pieces inside the
        ' period. The late card on the period's last day is included, and the one the next morning
        ' is left out. 15 pieces at unit price 2 make 30.
        Assert.Contains(">30<", xml)
        ' Cut is not a coop operation and detail 72 belongs to supplier 41, so neither appears.
        Assert.DoesNotContain(">Cut<", xml)
    End Sub

    ' A started operation with set-up: running while a time card other than the set-up's is open, else as its
    ' latest first-piece inspection stands.
    <Fact>
    Public Sub AStartedOperationsStatusFollowsItsSetUpInspectionAndItsOpenTimeCards()
        Exec("DELETE FROM FirstPieceInspectionHeader; DELETE FROM TimeCard; DELETE FROM OperationDetail")
        Exec("INSERT INTO OperationDetail (ID, Status, EstSetupMin) VALUES (71, 'Started', 30), (72, 'Started', 30), (73, 'Started', 30)")
        Exec("INSERT INTO TimeCard (ID, OperationDetailID, StartTime, EndTime) VALUES (81, 71, '2026-03-02 07:00', NULL), (82, 72, '2026-03-02 07:00', '2026-03-02 07:30'), (83, 72, '2026-03-02 08:00', NULL), (84, 73, '2026-03-02 07:00', '2026-03-02 07:30')")
        Exec("INSERT INTO FirstPieceInspectionHeader (ID, OperationDetailID, Status, TimeCardID) VALUES (1, 71, 'S', 81), (2, 72, 'A', 82), (3, 73, 'N', 84), (4, 73, 'R', 84)")
        ' Detail 71's open card 81 is the set-up's own, so set-up is still running. Detail 72's
        ' open card 83 is not the set-up's card 82, so it is Running. Detail 73 has no open card,
        ' and its later inspection 4, status R, outranks inspection 3.
        Assert.Equal({"SetupStarted", "Running", "SetupRejected"}, {71, 72, 73}.Select(Function(id) CommonDAL.GetOperationDetailStatus(CLng(id)).ToString()))
    End Sub
End Class
