Imports CustCommon
Imports RKbaseCommon

<Collection("db")>
Public Class LorrobexTests3
    ''' <summary>
    ''' Fixture shared through the "db" collection, so these tests never run alongside those in the
    ''' other collection classes.
    ''' </summary>
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    ' Each posting looks up the sales order each line's lot was made for (none for the bought lot L8 on the line after);
    ' Renlalor's sends no warning.
    <Theory, InlineData("Lorrobex", True), InlineData("Alrenor", True), InlineData("Renlalor", False)>
    Public Sub ATransferWarnsTheRequesterToAcceptTheNewLotInTheTargetWarehouseNamingTheSalesOrderItWasMadeFor(client As String, warns As Boolean)
        ' Only warehouses 5 and 6 are removed, so other warehouse rows survive.
        db.Sql.ExecuteNonQuery("DELETE FROM WarehouseOperations; DELETE FROM LotMaster; DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader; DELETE FROM WarehouseMaster WHERE WarehouseMasterID IN (5, 6); DELETE FROM Warnings; DELETE FROM MfgOrder2MfgLot; DELETE FROM MfgOrder2Release")
        ' Warehouse 6's name appears in the warning text.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseMaster (WarehouseMasterID, WarehouseName) VALUES (5, 'Main'), (6, 'Shop')")
        ' The lot was made by manufacturing lot 3, whose order makes release 8-1-1.
        db.Sql.ExecuteNonQuery("INSERT INTO LotMaster (LotMasterID, LotNo, EntityType, EntityID, WarehouseMasterID, MfgLotID) VALUES (701, 'L7', 'Comp', 'P1', 5, 3), (702, 'L8', 'Comp', 'P2', 5, NULL)")
        ' Lot 3 belongs to order 300, which makes release 8-1-1.
        db.Sql.ExecuteNonQuery("INSERT INTO MfgOrder2MfgLot (MfgOrderID, MfgLotID) VALUES (300, 3); INSERT INTO MfgOrder2Release (MfgOrderID, SalesOrderReleaseID) VALUES (300, '8-1-1')")
        ' Each lot holds 10, the quantity its request line moves.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseOperations (LotMasterID, OperationCode, Qty, SignQty) VALUES (701, 'Recv', 10, 10), (702, 'Recv', 10, 10)")
        ' Request 13 transfers from warehouse 5 to 6. RequestFrom '2' is the employee who gets the
        ' warnings.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, Type, Date, WarehouseMasterID, NewWarehouseMasterID, GivenBy, RequestFrom) VALUES (13, 'T', '2024-05-02', 5, 6, 1, '2')")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestDetail (WarehouseRequestDetailID, WarehouseRequestHeaderID, EntityType, EntityID, Qty, LotMasterID) VALUES (131, 13, 'Comp', 'P1', 10, 701), (132, 13, 'Comp', 'P2', 10, 702)")
        ' Builds the posting class for the client parameter by its name in the same assembly, so
        ' one test covers each client.
        Dim posting = Activator.CreateInstance(GetType(LorrobexCommon).Assembly.GetType("CustCommon." & client & "Common"))
        ' The method is called late-bound on the created object, with request 13 loaded as a
        ' ledger.
        Assert.True(posting.WHRequestPost(Ledger.Load("Warehouse", "WarehouseRequest", 13)))
        ' Each warning is joined to the new lot whose LotMasterID text is in Params. Its last word
        ' is the release for L7 and the part code P2 for L8. No rows are expected when warns is
        ' False.
        Assert.Equal(If(warns, {"2:L7:6:склад Shop:8-1-1.", "2:L8:6:склад Shop:P2."}, {}), Look.Rows(db, "SELECT w.EmplID, l.LotNo, l.WarehouseMasterID, substring(w.Text from 'склад \w+'), substring(w.Text from '\S+$') FROM Warnings w JOIN LotMaster l ON CAST(l.LotMasterID AS text)=w.Params ORDER BY l.LotNo"))
    End Sub

End Class
