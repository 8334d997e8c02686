Imports CustCommon
Imports RKbaseCommon

''' <summary>The shared core's manufacturing jobs: reservations, order, lot and operation
''' posting, department stock, lot planning and material requirements.</summary>
<Collection("db")>
Public Class CoreJobsMfgTests
    Private ReadOnly db As Database

    ''' <summary>
    ''' xUnit builds a new instance for each test, so these deletes empty every table the tests
    ''' touch before each one runs.
    ''' </summary>
    Public Sub New(db As Database)
        Me.db = db
        Exec("DELETE FROM ProductAllocations; DELETE FROM InventoryOperations; DELETE FROM WarehouseOperations; DELETE FROM LotMaster; " &
             "DELETE FROM TimeCard; DELETE FROM OperationDetailToMatl; DELETE FROM OperationDetail; DELETE FROM MfgOrder2MfgLot; " &
             "DELETE FROM MfgOrder2Release; DELETE FROM MfgOrderRelations; DELETE FROM MfgLot; DELETE FROM MfgOrder; " &
             "DELETE FROM OperationDef; DELETE FROM WorkUnitGroups; DELETE FROM RouteDef; DELETE FROM Component; DELETE FROM Materials; " &
             "DELETE FROM ComponentStructure; DELETE FROM SalesOrderRelease; DELETE FROM SalesOrderDetail; DELETE FROM SalesOrderHeader; DELETE FROM Partners")
    End Sub

    Private Sub Exec(sql As String, ParamArray p() As Object)
        ' Extra arguments are handed on to ExecuteNonQuery, where they bind in order to @PARAM0,
        ' @PARAM1 and so on.
        db.Sql.ExecuteNonQuery(sql, p)
    End Sub

    Private Function Rows(sql As String, ParamArray p() As Object) As String()
        ' Each row becomes its values joined by colons. Decimals go through Double, so 5.00 prints
        ' as 5 and 3.5 as 3.5. Other values go through GetStr, which the expected strings show
        ' turns NULL into an empty field.
        Return db.Sql.LoadDataTable(sql, False, p).Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", r.ItemArray.Select(Function(v) If(TypeOf v Is Decimal, CDbl(v).ToString(), CommonRes.GetStr(v))))).ToArray()
    End Function

    ''' <summary>Lot 1 of order 100 (for customer 1, who needs quality 3) makes PART from BAR in department 5: operations 11 and 12.</summary>
    Private Sub OneLot(orderStatus As String, Optional lotStatus As String = Nothing)
        ' Customer 1 needs quality 3, and the sales order chain links the customer to order 100
        ' through release 10-1-1.
        Exec("INSERT INTO Partners (PartnersID, NeededQuality) VALUES (1, 3)")
        Exec("INSERT INTO SalesOrderHeader (SalesOrderHeaderID, PartnersID) VALUES (10, 1)")
        Exec("INSERT INTO SalesOrderDetail (SalesOrderDetailID, SalesOrderHeaderID) VALUES ('10-1', 10)")
        Exec("INSERT INTO SalesOrderRelease (SalesOrderReleaseID, SalesOrderDetailID) VALUES ('10-1-1', '10-1')")
        ' The order's status comes from the caller. Priority 2 is what a child order inherits in
        ' the posting test.
        Exec("INSERT INTO MfgOrder (MfgOrderID, MfgType, OrderStatus, Priority) VALUES (100, 'M', @PARAM0, 2)", orderStatus)
        Exec("INSERT INTO MfgOrder2Release (MfgOrderID, SalesOrderReleaseID) VALUES (100, '10-1-1')")
        Exec("INSERT INTO Component (ID, UnitCode) VALUES ('BAR', 'pc'), ('PART', 'pc')")
        Exec("INSERT INTO Materials (MaterialCode, UnitCode) VALUES ('OIL', 'l')")
        Exec("INSERT INTO MfgLot (MfgLotID, LotNo, LotQty, LotStatus, ComponentBegin, ComponentFinish) VALUES (1, '1', 10, @PARAM0, 'BAR', 'PART')", lotStatus)
        Exec("INSERT INTO MfgOrder2MfgLot (MfgOrderID, MfgLotID, RunNo) VALUES (100, 1, 1)")
        Exec("INSERT INTO WorkUnitGroups (ID, DepartmentID) VALUES (50, 5)")
        Exec("INSERT INTO OperationDef (OperationID, MachineGroupID, IsCoop, IsQC) VALUES (1, 50, 0, 0)")
        ' Operation 11 has MultValue 2 and carries the only material; both operations need 10
        ' pieces.
        Exec("INSERT INTO OperationDetail (ID, MfgLotID, OrderNum, OperationID, RequiredQty, ProcessQty, MultValue, RouteType, Status, IsOptional) VALUES " &
             "(11, 1, 1, 1, 10, 10, 2, 'M', NULL, 0), (12, 1, 2, 1, 10, 10, 1, 'M', NULL, 0)")
        ' OIL is an expense of 0.5 per piece at operation 11, not a basic material.
        Exec("INSERT INTO OperationDetailToMatl (OperationDetailID, MaterialCode, ExpenseRate, IsBasic) VALUES (11, 'OIL', 0.5, 0)")
    End Sub

    <Fact>
    Public Sub AnOrdersLotReservesItsStartComponentWithTheCustomersQualityAndItsOperationsMaterials()
        OneLot("InProc")
        CommonDAL.MakeMfgOrderAllocation(100, "M", "PART")
        ' Lot 1's 10 pieces at MultValue 2 reserve 5 BAR with customer 1's quality 3, found
        ' through the order's sales release. Operation 11 reserves 0.5 OIL a piece, 5 in all, with
        ' no quality.
        Assert.Equal({"1::BAR:5:3", "1:11:OIL:5:"}, Rows("SELECT MfgLotID, OperationDetailID, EntityID, Qty, Quality FROM ProductAllocations ORDER BY ID"))
    End Sub

    <Fact>
    Public Sub AnOrderInProcessStartsItsLotsAndAClosedLotGetsItsDateAndClosesTheOrder()
        OneLot("InProc")
        Exec("INSERT INTO MfgOrder (MfgOrderID, Priority) VALUES (200, 9)")
        Exec("INSERT INTO MfgOrderRelations (ParentID, ChildID) VALUES (100, 200)")
        CommonDAL.MfgOrderPosting(Ledger.Load("Manufacturing", "MfgOrder", 100))
        ' Posting the in-process order starts its lot, hands its priority 2 to child order 200 and
        ' reserves the start component.
        Assert.Equal({"InProc"}, Rows("SELECT LotStatus FROM MfgLot"))
        Assert.Equal({"2"}, Rows("SELECT Priority FROM MfgOrder WHERE MfgOrderID = 200"))
        Assert.Equal({"BAR:5"}, Rows("SELECT EntityID, Qty FROM ProductAllocations WHERE OperationDetailID IS NULL"))

        Exec("INSERT INTO TimeCard (ID, OperationDetailID, GoodQty, EndTime) VALUES (1, 11, 10, '2026-03-02 10:00'), (2, 12, 10, '2026-03-04 15:30')")
        Exec("UPDATE MfgLot SET LotStatus = 'Close'")
        CommonDAL.MfgLotPosting(Ledger.Load("Manufacturing", "MfgLot", 1))
        ' Closing the lot dates it by its latest time card, that of operation 12. It also closes
        ' order 100, whose only lot it is, and frees every reservation.
        Assert.Equal({"2026-03-04 15:30"}, db.Sql.LoadDataTable("SELECT MfgDate FROM MfgLot", False).Rows.Cast(Of DataRow).Select(Function(r) CDate(r(0)).ToString("yyyy-MM-dd HH:mm")))
        Assert.Equal({"Close"}, Rows("SELECT OrderStatus FROM MfgOrder WHERE MfgOrderID = 100"))
        Assert.Empty(Rows("SELECT ID FROM ProductAllocations"))
    End Sub

    <Fact>
    Public Sub AReadyOperationWithItsTimeCardsDrawsTheStartComponentClosesAndReadiesTheNext()
        OneLot("InProc", "InProc")
        Exec("UPDATE OperationDetail SET Status = 'Ready' WHERE ID = 11")
        Exec("INSERT INTO InventoryOperations (ID, EntityType, EntityID, UnitCode, Status, Date, DepartmentID, OperationCode, Qty, SignQty, Quality) VALUES " &
             "(901, 'Comp', 'BAR', 'pc', '1', '2026-01-05', 5, 'DeptRecv', 3, 3, 4), (902, 'Comp', 'BAR', 'pc', '1', '2026-01-05', 5, 'DeptRecv', 20, 20, NULL)")
        Exec("INSERT INTO TimeCard (ID, OperationDetailID, GoodQty, EndTime) VALUES (1, 11, 10, '2026-03-02 10:00')")
        ' Posting returns True, closes operation 11 and readies operation 12.
        Assert.True(CommonDAL.OperDetailPosting(Ledger.Load("Manufacturing", "OperDetail", 11)))
        Assert.Equal({"11:Close", "12:Ready"}, Rows("SELECT ID, Status FROM OperationDetail ORDER BY ID"))
        ' 10 pieces, 2 of each bar: 5 bars, not from the receipt of quality 4 (the customer needs 3 or better); oil
        ' 0.5 a piece, none in stock, booked all the same.
        Assert.Equal({"BAR:5:902", "OIL:5:"}, Rows("SELECT EntityID, Qty, SourceOperID FROM InventoryOperations WHERE OperationCode = 'ManufacUsed' AND OperationDetailID = 11 ORDER BY EntityID"))
    End Sub

    <Fact>
    Public Sub AContainerDrawsItsStartComponentsFirstFromTheLotItFollowsAndBooksItsMaterials()
        OneLot("InProc", "InProc")
        ' Lot 1 now follows lot 2, whose operation 21 made the 3 bars of stock row 902.
        Exec("INSERT INTO MfgLot (MfgLotID, LotNo) VALUES (2, '2'); UPDATE MfgLot SET PrevMfgLotID = 2 WHERE MfgLotID = 1")
        Exec("INSERT INTO OperationDetail (ID, MfgLotID, OrderNum, OperationID) VALUES (21, 2, 1, 1)")
        Exec("INSERT INTO InventoryOperations (ID, EntityType, EntityID, UnitCode, Status, Date, DepartmentID, OperationCode, Qty, SignQty, OperationDetailID) VALUES " &
             "(901, 'Comp', 'BAR', 'pc', '1', '2026-01-05', 5, 'DeptRecv', 20, 20, NULL), (902, 'Comp', 'BAR', 'pc', '1', '2026-01-06', 5, 'Manufac', 3, 3, 21)")
        ' Posted again, the container's draws are replaced.
        For i = 1 To 2
            ' The second argument shows up as ContainerID 3 in the draws below.
            Assert.True(CommonDAL.ContainerPosting(Ledger.Load("Manufacturing", "OperDetail", 11), 3, 6, 1, "Started", Nothing, 0, 0.0))
        Next
        ' 7 pieces, 2 of each bar: 4 bars, 3 made by lot 2 before 1 of the older receipt; oil 0.5 a piece, none in stock.
        Assert.Equal({"BAR:3:902:3", "BAR:1:901:3", "OIL:3.5::3"}, Rows("SELECT EntityID, Qty, SourceOperID, ContainerID FROM InventoryOperations WHERE OperationCode = 'ManufacUsed' ORDER BY EntityID, Qty DESC"))
    End Sub

    <Fact>
    Public Sub AContainerOfTheLastOperationPutWithoutInventoryOperationsIsStoredInTheRoutesWarehouse()
        OneLot("InProc", "InProc")
        Exec("INSERT INTO RouteDef (RouteID, MoveToWrhID, StoreAlways) VALUES (1, 2, 1)")
        ' The output of last operation 12 lands in warehouse 2, which route 1 names, as a Manufac
        ' lot of manufacturing lot 1.
        CommonDAL.PutContainerResult(12, 3, 10, "PART", 1, 1, ManufacDate:=#2026-01-06#)
        ' Split over the source lots as well: the source's inventory operation points at the lot.
        Exec("INSERT INTO InventoryOperations (ID, EntityType, EntityID, OperationCode, Qty) VALUES (901, 'Comp', 'BAR', 'ManufacUsed', 5)")
        ' The second container, 4, adds a lot of 6 alongside the first container's 10.
        CommonDAL.PutContainerResult(12, 4, 6, "PART", 1, 1, ManufacDate:=#2026-01-06#, LotIDs:=New Dictionary(Of Integer, Object()) From {{77, {5.0, 901}}})
        Assert.Equal({"PART:2:1:Manufac:10:3", "PART:2:1:Manufac:6:4"}, Rows("SELECT l.EntityID, l.WarehouseMasterID, l.MfgLotID, o.OperationCode, o.Qty, o.ContainerID FROM LotMaster l JOIN WarehouseOperations o ON o.LotMasterID = l.LotMasterID ORDER BY o.ContainerID"))
        Assert.Equal({"1"}, Rows("SELECT count(*) FROM InventoryOperations i JOIN LotMaster l ON l.LotMasterID = i.SourceID WHERE i.ID = 901"))
    End Sub

    <Fact>
    Public Sub StockSentFromADepartmentToAWarehouseBecomesALotOfTheManufacturingLotThatMadeIt()
        OneLot("InProc", "InProc")
        Exec("INSERT INTO InventoryOperations (ID, EntityType, EntityID, UnitCode, Status, Date, DepartmentID, OperationCode, Qty, SignQty, OperationDetailID) VALUES " &
             "(901, 'Comp', 'PART', 'pc', '1', '2026-01-05', 5, 'Manufac', 10, 10, 12)")
        ' Department 5 holds 10 PART made by operation 12, and sending 8 to warehouse 2 books -8
        ' against that stock row.
        Assert.True(CommonDAL.GetInventoryFromDepartment(5, "PART", "Comp", 8, "WHSent", Nothing, WarehouseMasterID:=2))
        Assert.Equal({"PART:-8:901"}, Rows("SELECT EntityID, SignQty, SourceOperID FROM InventoryOperations WHERE OperationCode = 'WHSent'"))
        ' The warehouse lot belongs to manufacturing lot 1, reached from the stock row's operation
        ' 12.
        Assert.Equal({"PART:2:1:DeptRecv:8"}, Rows("SELECT l.EntityID, l.WarehouseMasterID, l.MfgLotID, o.OperationCode, o.Qty FROM LotMaster l JOIN WarehouseOperations o ON o.LotMasterID = l.LotMasterID"))
    End Sub

    <Fact>
    Public Sub AnOrderIsPlannedAsALotWithTheRoutesOperationsTheFirstOneActive()
        Exec("DELETE FROM RouteDefToOperDef; DELETE FROM RouteDefStructure; DELETE FROM RouteDef2InComponent; DELETE FROM RouteDef2OutComponent")
        Exec("INSERT INTO Component (ID, UnitCode) VALUES ('BAR', 'pc'), ('PART', 'pc')")
        Exec("INSERT INTO WorkUnitGroups (ID, DepartmentID) VALUES (50, 5)")
        Exec("INSERT INTO OperationDef (OperationID, Name, MachineGroupID, IsCoop, IsQC, SetupCount, TechnologicalScrap, Multiplication) VALUES (1, 'cut', 50, 0, 0, 0, 0, 1), (2, 'bend', 50, 0, 0, 0, 0, 1)")
        Exec("INSERT INTO RouteDef (RouteID, Name, RouteType, Rank) VALUES (1, 'part', 'M', 1)")
        Exec("INSERT INTO RouteDef2OutComponent (ID, RouteDefID, ComponentID) VALUES (1, 1, 'PART'); INSERT INTO RouteDef2InComponent (ID, RouteDefID, ComponentID) VALUES (1, 1, 'BAR')")
        ' Rows 10 and 13, with no operation and types -1 and 1, bracket the route. The structure
        ' links 10 to 11 to 12 to 13, so cut comes before bend.
        Exec("INSERT INTO RouteDefToOperDef (ID, RouteDefID, OperDefID, Type) VALUES (10, 1, NULL, -1), (11, 1, 1, 0), (12, 1, 2, 0), (13, 1, NULL, 1)")
        Exec("INSERT INTO RouteDefStructure (ID, RouteID, RouteDefOper1ID, RouteDefOper2ID) VALUES (11, 1, 10, 11), (12, 1, 11, 12), (13, 1, 12, 13)")
        Exec("INSERT INTO MfgOrder (MfgOrderID, MfgType, EntityID, OrderStatus) VALUES (100, 'M', 'PART', NULL)")
        ' This builds a map for 12 pieces of PART. Its first base route's components are collected
        ' into runs, which is then keyed to order 100.
        Dim map As New RouteMap("PART", 12)
        Dim runs As New RKbaseCommon.CommonRes.RKbaseDictionary
        map.GetRunsComponents(map.BaseRoutes(0), runs)
        Dim routes As New RKbaseCommon.CommonRes.RKbaseDictionary
        routes.Add(runs, 100)
        CommonDAL.CreateMfgLots2(New ArrayList From {Ledger.Load("Manufacturing", "MfgOrder", 100, "DueDate", Date.Today)}, routes)
        Assert.Equal({"BAR:PART:12"}, Rows("SELECT ComponentBegin, ComponentFinish, LotQty FROM MfgLot"))
        Assert.Equal({"100:1"}, Rows("SELECT m.MfgOrderID, m.RunNo FROM MfgOrder2MfgLot m JOIN MfgLot l ON l.MfgLotID = m.MfgLotID"))
        ' The lot runs from BAR to PART for 12, as run 1 of the order. It has one operation per
        ' route step, each for 12, and only the first is Active.
        Assert.Equal({"1:1:12:Active", "2:2:12:"}, Rows("SELECT OrderNum, OperationID, ProcessQty, Status FROM OperationDetail ORDER BY OrderNum"))
    End Sub

    <Fact>
    Public Sub ASalesOrdersMaterialsListBoughtComponentsWithTheirStockAndComponentsWithoutRoute()
        Exec("INSERT INTO Component (ID, Name, UnitCode, SupplierID) VALUES ('A', 'a', 'pc', NULL), ('B', 'b', 'pc', 7), ('C', 'c', 'pc', NULL)")
        Exec("INSERT INTO ComponentStructure (ID, ParentID, ChildID, Quantity) VALUES (1, 'A', 'B', 2), (2, 'A', 'C', 3)")
        Exec("INSERT INTO SalesOrderHeader (SalesOrderHeaderID) VALUES (10)")
        Exec("INSERT INTO SalesOrderDetail (SalesOrderDetailID, SalesOrderHeaderID, ComponentID, EntityType) VALUES ('10-1', 10, 'A', 'Comp')")
        Exec("INSERT INTO SalesOrderRelease (SalesOrderReleaseID, SalesOrderDetailID, ReleaseQty) VALUES ('10-1-1', '10-1', 4), ('10-1-2', '10-1', 1)")
        Exec("INSERT INTO LotMaster (LotMasterID, EntityID, EntityType) VALUES (1, 'B', 'Comp')")
        Exec("INSERT INTO WarehouseOperations (LotMasterID, OperationCode, Qty) VALUES (1, 'WHRecv', 12)")
        Exec("INSERT INTO ProductAllocations (EntityType, EntityID, Qty) VALUES ('Comp', 'B', 5)")
        ' Releases 4 and 1 ask for 5 pieces of A.
        Dim ds = CommonDAL.CalcSOMaterials(10)
        ' 5 pieces of A: 10 of B (12 in stock, 5 of them reserved); A and C have no route.
        Assert.Equal({"B:10:12:7"}, ds.Tables("Matl").Rows.Cast(Of DataRow).Select(Function(r) $"{r("EntityID")}:{r("Qty")}:{r("QtyOnHand")}:{r("AvailableQty")}"))
        ' B has a supplier and so is listed as bought, with its stock. C needs 3 per piece of A,
        ' hence 15.
        Assert.Equal({"A:5", "C:15"}, ds.Tables("MissTech").Rows.Cast(Of DataRow).Select(Function(r) $"{r("ComponentID")}:{CDbl(r("Qty"))}"))
    End Sub

    ' An optional operation has no count of its own: it books the previous operation's good pieces less its own scrap.
    <Fact>
    Public Sub AnOptionalLastOperationBooksThePreviousOperationsPiecesLessItsScrap()
        OneLot("InProc", "InProc")
        Exec("INSERT INTO RouteDef (RouteID, MoveToWrhID, StoreAlways) VALUES (1, 3, 1)")
        Exec("UPDATE OperationDetail SET RouteDefID = 1, Status = 'Close', IsOptional = CASE ID WHEN 12 THEN 1 ELSE 0 END")
        Exec("INSERT INTO TimeCard (ID, OperationDetailID, GoodQty, ScrapQty, EndTime) VALUES (1, 11, 9, 0, '2026-03-02 10:00'), (2, 12, 0, 1, '2026-03-04 15:30')")
        ' Operation 11 made 9 good pieces. Optional operation 12 scrapped 1 and counted no good
        ' ones, so 8 go to route 1's warehouse 3.
        Assert.True(CommonDAL.OperDetailPosting(Ledger.Load("Manufacturing", "OperDetail", 12)))
        Assert.Equal({"PART:3:Manufac:8"}, Rows("SELECT l.EntityID, l.WarehouseMasterID, o.OperationCode, o.Qty FROM LotMaster l JOIN WarehouseOperations o ON o.LotMasterID = l.LotMasterID"))
    End Sub

    ' An assembly counts only the department's receipts of the quality the customer needs (3 or better): 15 of the 20 bars.
    <Fact>
    Public Sub AnAssemblyCheckCountsOnlyTheDepartmentsReceiptsOfTheNeededQuality()
        OneLot("InProc", "InProc")
        Exec("INSERT INTO ComponentStructure (ID, ParentID, ChildID, Quantity) VALUES (1, 'PART', 'BAR', 2)")
        Exec("INSERT INTO TimeCard (ID, OperationDetailID, GoodQty, EndTime) VALUES (1, 11, 10, '2026-03-02 10:00')")
        Exec("INSERT INTO InventoryOperations (ID, EntityType, EntityID, UnitCode, Status, Date, DepartmentID, OperationCode, Qty, SignQty, Quality) VALUES " &
             "(901, 'Comp', 'BAR', 'pc', '1', '2026-01-05', 5, 'DeptRecv', 30, 30, 4), (902, 'Comp', 'BAR', 'pc', '1', '2026-01-05', 5, 'DeptRecv', 15, 15, 2)")
        Dim department As Integer, missing As String = Nothing
        ' The setting is put in for this call and taken out in Finally, so later tests see the
        ' global settings without it even if the assert fails.
        CommonRes.GlobalSettings("GetAsmInvOnLast") = "1"
        Try
            Assert.False(CommonDAL.CheckAsmOperInventory(11, "A", department, missing))
        Finally
            CommonRes.GlobalSettings.Remove("GetAsmInvOnLast")
        End Try
        ' Two bars a piece for 10 pieces make 20. The 30 bars of quality 4 do not count, so the
        ' check fails and names department 5 and BAR.
        Assert.Equal("5 BAR", $"{department} {missing}")
    End Sub

    ' The output of a lot's last operation, posted again, replaces the lot it made before and no other.
    <Fact>
    Public Sub TheLastOperationsOutputReplacesOnlyTheLotItMadeBefore()
        OneLot("InProc", "InProc")
        Exec("INSERT INTO RouteDef (RouteID, MoveToWrhID, StoreAlways) VALUES (1, 3, 1)")
        Exec("UPDATE OperationDetail SET RouteDefID = 1, Status = CASE ID WHEN 11 THEN 'Close' ELSE 'Started' END")
        Exec("INSERT INTO TimeCard (ID, OperationDetailID, GoodQty, EndTime) VALUES (1, 11, 10, '2026-03-02 10:00'), (2, 12, 10, '2026-03-04 15:30')")
        ' Lot 77 came into warehouse 2 by a document numbered as operation 12; lot 78 is what operation 12 made before.
        Exec("INSERT INTO LotMaster (LotMasterID, LotNo, EntityID, WarehouseMasterID, MfgLotID) VALUES (77, 'X', 'OIL', 2, NULL), (78, 'Y', 'PART', 3, 1)")
        ' Both lots have a warehouse operation whose SourceID is 12.
        Exec("INSERT INTO WarehouseOperations (LotMasterID, SourceID, OperationCode, Qty) VALUES (77, 12, 'DeptRecv', 40), (78, 12, 'Manufac', 6)")
        Assert.True(CommonDAL.OperDetailPosting(Ledger.Load("Manufacturing", "OperDetail", 12)))
        Assert.Equal({"Close"}, Rows("SELECT Status FROM OperationDetail WHERE ID = 12"))
        ' Lot 77 and its 40 stay as they were. The PART lot in warehouse 3 now holds the 10 of
        ' this posting instead of 6.
        Assert.Equal({"77:OIL:2:DeptRecv:40", "PART:3:Manufac:10"}, Rows("SELECT CASE WHEN l.LotMasterID = 77 THEN '77:' ELSE '' END || l.EntityID, l.WarehouseMasterID, o.OperationCode, o.Qty FROM LotMaster l JOIN WarehouseOperations o ON o.LotMasterID = l.LotMasterID ORDER BY 1"))
    End Sub

End Class
