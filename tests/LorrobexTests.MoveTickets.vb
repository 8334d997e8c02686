Imports CustCommon
Imports RKbaseCommon

Partial Public Class LorrobexTests2
    ' A certificate of a request line opens as a new document of the QC view, tied to the line.
    <Fact>
    Public Sub CreateCertificateOpensANewCertificateOfTheRequestLine()
        LorrobexCommon.CreateCertificate(31)
        ' Single fails if no Certificate view is open or if more than one is.
        Dim view = Windows.Forms.Application.OpenForms.OfType(Of RKbaseControlLib.frmView)().Single(Function(f) f.ViewName = "Certificate")
        Try
            ' The view opens in module QC, and row 0 of the Certificate table carries the request
            ' line ID.
            Assert.Equal("QC 31", $"{view.ModuleName} {view.DS.SafeGet("Certificate", "WarehouseRequestDetailID", 0)}")
        Finally
            ' Closed in the Finally so later lookups by view name find only their own form.
            view.Close()
        End Try
    End Sub

    ' A standard material opens by its code: the BOM view on the material's row.
    <Fact>
    Public Sub ShowStandartMaterialOpensTheViewOnTheMaterialOfTheCode()
        ' Two materials, so the view must pick ST-52's row by its code.
        db.Sql.ExecuteNonQuery("DELETE FROM StandartMaterialMaster; INSERT INTO StandartMaterialMaster (ID, MaterialID, MaterialDescription) VALUES (1, 'ST-37', 'bar'), (2, 'ST-52', 'plate')")
        LorrobexCommon.ShowStandartMaterial("ST-52")
        Dim view = Windows.Forms.Application.OpenForms.OfType(Of RKbaseControlLib.frmView)().Single(Function(f) f.ViewName = "StandartMaterialMaster")
        Try
            ' Only row 2 is loaded, in module BOM.
            Assert.Equal({"BOM 2 plate"}, view.DS.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) $"{view.ModuleName} {r("ID")} {r("MaterialDescription")}"))
        Finally
            ' Closed even on failure, so no form is left open for later tests.
            view.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AMoveTicketGathersTheApprovedLotsPostsTheirContainerAndSendsThePartsToTheNextDepartment()
        db.Sql.ExecuteNonQuery("DELETE FROM InventoryOperations; DELETE FROM WarehouseOperations; DELETE FROM FinalInspectionRun; DELETE FROM FinalInspectionHeader; DELETE FROM TimeCard; DELETE FROM OperationDetailToMatl; DELETE FROM OperationDetail; DELETE FROM MfgOrder2MfgLot; DELETE FROM MfgLot; DELETE FROM MfgOrder; DELETE FROM OperationDef; DELETE FROM WorkUnitGroups; DELETE FROM WorkUnits; DELETE FROM Component; DELETE FROM ComponentStructure")
        ' BAR is the starting component and PART the finished one, both counted in pieces.
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, UnitCode) VALUES ('BAR', 'pc'), ('PART', 'pc'); INSERT INTO MfgOrder (MfgOrderID, MfgType) VALUES (100, 'M')")
        ' Lot 1 turns 10 BAR into PART and is run 1 of order 100.
        db.Sql.ExecuteNonQuery("INSERT INTO MfgLot (MfgLotID, LotNo, LotQty, ComponentBegin, ComponentFinish) VALUES (1, '1', 10, 'BAR', 'PART'); INSERT INTO MfgOrder2MfgLot (MfgOrderID, MfgLotID, RunNo) VALUES (100, 1, 1)")
        ' Operation type 1 runs on machine group 50 in department 5. Work unit 6 is in department
        ' 7.
        db.Sql.ExecuteNonQuery("INSERT INTO WorkUnitGroups (ID, DepartmentID) VALUES (50, 5); INSERT INTO WorkUnits (WorkUnitsID, DepartmentID) VALUES (6, 7); INSERT INTO OperationDef (OperationID, MachineGroupID, IsCoop, IsQC) VALUES (1, 50, 0, 0)")
        ' Operation 11 is the one inspected. Operation 12 follows it, and its work unit 6 puts the
        ' next department at 7.
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDetail (ID, MfgLotID, OrderNum, OperationID, RequiredQty, ProcessQty, MultValue, RouteType, IsOptional, EstWorkUnitsID) VALUES (11, 1, 1, 1, 10, 10, 1, 'M', 0, NULL), (12, 1, 2, 1, 10, 10, 1, 'M', 0, 6)")
        ' 20 BAR in department 5 to draw the container from, and 5 PART already in quality
        ' department 99 to move out.
        db.Sql.ExecuteNonQuery("INSERT INTO InventoryOperations (EntityType, EntityID, UnitCode, Status, Date, DepartmentID, OperationCode, Qty, SignQty) VALUES ('Comp', 'BAR', 'pc', '1', '2024-01-05', 5, 'DeptRecv', 20, 20), ('Comp', 'PART', 'pc', '1', '2024-01-06', 99, 'Manufac', 5, 5)")
        ' Run 31 is approved with 4 good and 1 rejected. Run 32 is still NEW and must be left out
        ' of the ticket.
        db.Sql.ExecuteNonQuery("INSERT INTO FinalInspectionHeader (ID, OperationDetailID) VALUES (1, 11); INSERT INTO FinalInspectionRun (ID, FinalInspectionHeaderID, Status, GoodQty, RejectQty, ScrapQty, ParentID) VALUES (31, 1, 'APR', 4, 1, 0, 0), (32, 1, 'NEW', 3, 0, 0, 0)")
        ' Header and runs are passed as loaded tables, the way a view's data would be.
        Dim header = db.Sql.LoadDataTable("SELECT ID, OperationDetailID FROM FinalInspectionHeader", False)
        Dim runs = db.Sql.LoadDataTable("SELECT ID, Status, GoodQty, RejectQty, ScrapQty, ParentID FROM FinalInspectionRun", False)
        CommonRes.GlobalSettings("QUALITY_DEPT") = 99
        Try
            ' Move runs inside a transaction the test opens.
            db.Sql.BeginTransaction()
            ' The last argument, 8, is recorded as the ticket's InspectedBy.
            Assert.True(LorrobexCommon.Move(header, runs, 8))
        Finally
            CommonRes.GlobalSettings.Remove("QUALITY_DEPT")
        End Try
        ' The ticket is the new run whose status is MVD.
        Dim ticket = CInt(db.Sql.ExecuteScalar("SELECT ID FROM FinalInspectionRun WHERE Status='MVD'"))
        ' the approved lot under the ticket; its 4 good and 1 rejected
        Assert.Equal({$"31 {ticket}", "32 0"}, Rows("SELECT ID, ParentID FROM FinalInspectionRun WHERE ID IN (31, 32) ORDER BY 1"))
        ' The ticket's RunQty is 4 good + 1 rejected = 5.
        Assert.Equal({"5 4 1 8"}, Rows("SELECT RunQty, GoodQty, RejectQty, InspectedBy FROM FinalInspectionRun WHERE Status='MVD'"))
        ' 4 bars drawn for the container; the 4 good parts out of QC into the next operation's department
        Assert.Equal({"5 BAR -4", "7 PART 4", "99 PART -4"}, Rows($"SELECT DepartmentID, EntityID, sum(SignQty) FROM InventoryOperations WHERE ContainerID={ticket} OR SourceID={ticket} GROUP BY 1, 2 ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub OnTheLastOperationTheMoveTicketPutsTheComponentsInTheirWarehouseAndClosingTheOperationWarns()
        ' Warnings and user roles are cleared as well, so the only warning is the close notice and
        ' it goes only to employee 3.
        db.Sql.ExecuteNonQuery("DELETE FROM InventoryOperations; DELETE FROM WarehouseOperations; DELETE FROM LotMaster; DELETE FROM Warnings; DELETE FROM appmgr.tblUserRoles; DELETE FROM FinalInspectionRun; DELETE FROM FinalInspectionHeader; DELETE FROM TimeCard; DELETE FROM OperationDetailToMatl; DELETE FROM OperationDetail; DELETE FROM MfgOrder2MfgLot; DELETE FROM MfgLot; DELETE FROM MfgOrder; DELETE FROM OperationDef; DELETE FROM WorkUnitGroups; DELETE FROM Component; DELETE FROM ComponentStructure")
        ' Type 0 marks the parts as components. Employee 3 holds the Close_Operation role.
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, UnitCode, Type) VALUES ('BAR', 'pc', 0), ('PART', 'pc', 0); INSERT INTO MfgOrder (MfgOrderID, MfgType) VALUES (100, 'M'); INSERT INTO appmgr.tblUserRoles (EmployeeID, RoleName) VALUES (3, 'Close_Operation')")
        ' The lot is for exactly 4, the quantity the approved run holds.
        db.Sql.ExecuteNonQuery("INSERT INTO MfgLot (MfgLotID, LotNo, LotQty, ComponentBegin, ComponentFinish) VALUES (1, '1', 4, 'BAR', 'PART'); INSERT INTO MfgOrder2MfgLot (MfgOrderID, MfgLotID, RunNo) VALUES (100, 1, 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO WorkUnitGroups (ID, DepartmentID) VALUES (50, 5); INSERT INTO OperationDef (OperationID, MachineGroupID, IsCoop, IsQC) VALUES (1, 50, 0, 0)")
        ' Operation 11 is the lot's only operation, so the move ticket has no next department.
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDetail (ID, MfgLotID, OrderNum, OperationID, RequiredQty, ProcessQty, MultValue, RouteType, IsOptional) VALUES (11, 1, 1, 1, 4, 4, 1, 'M', 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO InventoryOperations (EntityType, EntityID, UnitCode, Status, Date, DepartmentID, OperationCode, Qty, SignQty) VALUES ('Comp', 'BAR', 'pc', '1', '2024-01-05', 5, 'DeptRecv', 20, 20)")
        ' One approved run with 4 good parts.
        db.Sql.ExecuteNonQuery("INSERT INTO FinalInspectionHeader (ID, OperationDetailID) VALUES (1, 11); INSERT INTO FinalInspectionRun (ID, FinalInspectionHeaderID, Status, GoodQty, RejectQty, ScrapQty, ParentID) VALUES (31, 1, 'APR', 4, 0, 0, 0)")
        Dim header = db.Sql.LoadDataTable("SELECT ID, OperationDetailID FROM FinalInspectionHeader", False)
        Dim runs = db.Sql.LoadDataTable("SELECT ID, Status, GoodQty, RejectQty, ScrapQty, ParentID FROM FinalInspectionRun", False)
        CommonRes.GlobalSettings("QUALITY_DEPT") = 99
        Try
            db.Sql.BeginTransaction()
            ' Move asks a question during the call, and the Yes reply is supplied for it.
            UserAnswers.Answering(Sub() Assert.True(LorrobexCommon.Move(header, runs, 8)), UserAnswers.Reply(System.Windows.Forms.DialogResult.Yes))
        Finally
            CommonRes.GlobalSettings.Remove("QUALITY_DEPT")
        End Try
        Dim ticket = CInt(db.Sql.ExecuteScalar("SELECT ID FROM FinalInspectionRun WHERE Status='MVD'"))
        ' the 4 good parts (a component) into the components' warehouse; the operation closed, with its warning
        Assert.Equal({"15 PART 4"}, Rows("SELECT l.WarehouseMasterID, l.EntityID, o.SignQty FROM LotMaster l JOIN WarehouseOperations o ON o.LotMasterID=l.LotMasterID"))
        ' After the Yes reply, operation 11 is closed.
        Assert.Equal({"Close"}, Rows("SELECT Status FROM OperationDetail"))
        ' The notice goes to employee 3, holder of the Close_Operation role, and names the ticket.
        Assert.Equal({$"3 Operation 11 was closed. Move Ticket: {ticket}"}, Rows("SELECT EmplID, Text FROM Warnings"))
    End Sub
    <Fact>
    Public Sub AnOperationsMaterialsAreRebuiltFromItsRoutesDefaults()
        db.Sql.ExecuteNonQuery("DELETE FROM InventoryOperations; DELETE FROM OperationDetailToMatl; DELETE FROM OperationDetail; DELETE FROM MfgOrder2MfgLot; DELETE FROM MfgLot; DELETE FROM MfgOrder; DELETE FROM OperationDef; DELETE FROM WorkUnitGroups; DELETE FROM Component; DELETE FROM Materials; DELETE FROM OperationDefToRawMaterial")
        db.Sql.ExecuteNonQuery("DELETE FROM RouteDef; DELETE FROM RouteDefToOperDef; DELETE FROM RouteDefStructure; DELETE FROM RouteDef2InComponent; DELETE FROM RouteDef2OutComponent")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, UnitCode) VALUES ('PART', 'pc'); INSERT INTO Materials (MaterialCode, UnitCode) VALUES ('OIL', 'l'), ('OLD', 'l')")
        ' Two operation types, cut and bend, both in machine group 50.
        db.Sql.ExecuteNonQuery("INSERT INTO WorkUnitGroups (ID, DepartmentID) VALUES (50, 5); INSERT INTO OperationDef (OperationID, Name, MachineGroupID, IsCoop, IsQC, SetupCount, TechnologicalScrap, Multiplication) VALUES (1, 'cut', 50, 0, 0, 0, 0, 1), (2, 'bend', 50, 0, 0, 0, 0, 1)")
        ' Route 1 produces PART, the part lot 1 finishes.
        db.Sql.ExecuteNonQuery("INSERT INTO RouteDef (RouteID, Name, RouteType, Rank) VALUES (1, 'part', 'A', 1); INSERT INTO RouteDef2OutComponent (ID, RouteDefID, ComponentID) VALUES (1, 1, 'PART')")
        ' Nodes 10 and 13 (types -1 and 1, with no operation) bracket the route. The structure
        ' links them 10→11→12→13, so cut comes before bend.
        db.Sql.ExecuteNonQuery("INSERT INTO RouteDefToOperDef (ID, RouteDefID, OperDefID, Type) VALUES (10, 1, NULL, -1), (11, 1, 1, 0), (12, 1, 2, 0), (13, 1, NULL, 1); INSERT INTO RouteDefStructure (ID, RouteID, RouteDefOper1ID, RouteDefOper2ID) VALUES (11, 1, 10, 11), (12, 1, 11, 12), (13, 1, 12, 13)")
        ' Route defaults are OIL 0.5 for cut and OLD 3 for bend.
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDefToRawMaterial (ID, OperationDefID, MaterialCode, ExpenseRate) VALUES (1, 1, 'OIL', 0.5), (2, 2, 'OLD', 3)")
        db.Sql.ExecuteNonQuery("INSERT INTO MfgOrder (MfgOrderID, MfgType) VALUES (100, 'M'); INSERT INTO MfgLot (MfgLotID, LotNo, LotQty, ComponentFinish) VALUES (1, '1', 10, 'PART'); INSERT INTO MfgOrder2MfgLot (MfgOrderID, MfgLotID, RunNo) VALUES (100, 1, 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDetail (ID, MfgLotID, OrderNum, OperationID, RequiredQty, ProcessQty, MultValue, RouteType, IsOptional) VALUES (11, 1, 1, 1, 10, 10, 1, 'M', 0), (12, 1, 2, 2, 10, 10, 1, 'M', 0)")
        ' Both operations currently use OLD, at rates 1 and 2.
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDetailToMatl (OperationDetailID, MaterialCode, ExpenseRate) VALUES (11, 'OLD', 1), (12, 'OLD', 2)")
        ' Only operation 11 is rebuilt.
        LorrobexCommon.UpdateOperationDetailRawMaterials(11)
        ' the first operation's default material in place of its own; the next operation keeps its own
        Assert.Equal({"11 OIL 0.5", "12 OLD 2"}, Rows("SELECT OperationDetailID, MaterialCode, ExpenseRate FROM OperationDetailToMatl ORDER BY 1"))
    End Sub
End Class
