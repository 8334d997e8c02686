Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon

<Collection("db")>
Public Class DravovexTests3
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    <Fact>
    Public Sub AWriteOffProtocolIsPostedAtTheMonthEndAverageCostBeforeItCloses()
        Ledger.Prepare(db, "304", "6140-00001/01")
        db.Sql.ExecuteNonQuery("DELETE FROM AccProtocolDetail; DELETE FROM AccProtocol; DELETE FROM GLYearEntity")
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalHeader (ID, Date, CompanyCode, Rejected, JournalCode) VALUES (900, CURRENT_DATE, 1, 0, 'Stock')")
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalDetail (GLJournalHeaderID, AccountKey, DebitAmount, DebitQty, CreditAmount, CreditQty) VALUES (900, '304', 150, 30, 0, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO AccProtocol (ID, Type, Date, CompanyID, Amount, VATAmount) VALUES (4, 'MOS', CURRENT_DATE, 1, 20, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO AccProtocolDetail (AccProtocolID, ProdAccKey, Qty, Amount, EntityID) VALUES (4, '304', 4, 20, 'G2')")
        Assert.True(DravovexCommon.ProtocolCounting(Ledger.Load("Accounting", "Protocol", 4)))
        Assert.Equal({"D 6140-00001/01 20", "C 304 20 G2"}, Ledger.Journal(db, "Protocol", "4"))
        Assert.Equal({"Close"}, Look.Rows(db, "SELECT AccStatus FROM AccProtocol"))
    End Sub

    <Fact>
    Public Sub ASalesOrdersOpenBalancesOfTheWarehousesCategoriesBecomeAWarehouseRequest()
        db.Sql.ExecuteNonQuery("DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader; DELETE FROM SalesOrderRelease; DELETE FROM SalesOrderDetail; DELETE FROM SalesOrderHeader; DELETE FROM Component WHERE ID IN ('D16.A', 'D16.B'); DELETE FROM ComponentFolder WHERE ID IN (161, 162); DELETE FROM ProductCategory WHERE ID IN (161, 162)")
        db.Sql.ExecuteNonQuery("INSERT INTO ProductCategory (ID, Code) VALUES (161, 'ACC-1'), (162, 'PVC-1')")
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID, ProductCategoryID) VALUES (161, 161), (162, 162)")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, FolderID) VALUES ('D16.A', 161), ('D16.B', 162)")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderHeader (SalesOrderHeaderID, PartnersID) VALUES (16, 4)")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderDetail (SalesOrderDetailID, SalesOrderHeaderID, ComponentID, EntityType) VALUES ('16-1', 16, 'D16.A', 'Comp'), ('16-2', 16, 'D16.B', 'Comp')")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderRelease (SalesOrderReleaseID, SalesOrderDetailID, ReleaseQty) VALUES ('16-1-01', '16-1', 5), ('16-1-02', '16-1', 2), ('16-2-01', '16-2', 3)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, Status) VALUES (160, 'DONE'); INSERT INTO WarehouseRequestDetail (WarehouseRequestHeaderID, SalesOrderReleaseID, Qty) VALUES (160, '16-1-01', 2), (160, '16-1-02', 2)")
        Dim id = DravovexCommon.CreateWrhRequestFromSalesOrder(Ledger.Load("OrderProcessing", "SalesOrder", 16), True, 102)
        Assert.Equal({"S:T:NEW:4:16:102"}, Look.Rows(db, "SELECT Type, ShippingListType, Status, PartnersID, SalesOrderHeaderID, WarehouseMasterID FROM WarehouseRequestHeader WHERE WarehouseRequestHeaderID=@PARAM0", id))
        Assert.Equal({"16-1-01:3"}, Look.Rows(db, "SELECT SalesOrderReleaseID, Qty FROM WarehouseRequestDetail WHERE WarehouseRequestHeaderID=@PARAM0", id))
    End Sub

    <Fact>
    Public Sub ATransferBetweenTransitWarehousesIsSentAndReceivedAtOnce()
        db.Sql.ExecuteNonQuery("DELETE FROM ReceiptToRelease; DELETE FROM Receipt; DELETE FROM WarehouseOperations; DELETE FROM LotMaster; DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader; DELETE FROM WHEmplInCharge")
        db.Sql.ExecuteNonQuery("INSERT INTO WHEmplInCharge (WHMasterID, EmployeeID) VALUES (303, @PARAM0)", CommonRes.CurrentUser.EmployeeID)
        db.Sql.ExecuteNonQuery("INSERT INTO LotMaster (LotMasterID, LotNo, EntityType, EntityID, WarehouseMasterID) VALUES (601, 'L1', 'Comp', 'P1', 302)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseOperations (LotMasterID, OperationCode, Qty, SignQty) VALUES (601, 'Recv', 10, 10)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, Type, Date, WarehouseMasterID, NewWarehouseMasterID, GivenBy, RequestFrom) VALUES (12, 'T', '2024-05-02', 302, 303, 1, '1')")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestDetail (WarehouseRequestDetailID, WarehouseRequestHeaderID, EntityType, EntityID, Qty, LotMasterID, MachineMasterID) VALUES (121, 12, 'Comp', 'P1', 4, 601, 6)")
        Dim ds = Ledger.Load("Warehouse", "WarehouseRequest", 12)
        Assert.True(New DravovexCommon().WHRequestPost(ds))
        Assert.Equal({"302:WHSent:-4", "303:WHRecv:4"}, Look.Rows(db, "SELECT l.WarehouseMasterID, o.OperationCode, o.SignQty FROM WarehouseOperations o JOIN LotMaster l ON l.LotMasterID=o.LotMasterID WHERE o.SourceID IS NOT NULL ORDER BY o.WarehouseOperationID"))
        Assert.Equal({"T:303:12:121:P1:6"}, Look.Rows(db, "SELECT r.ReceiptType, r.WarehouseMasterID, r.WarehouseRequestHeaderID, t.WarehouseRequestDetailID, t.EntityID, t.MachineMasterID FROM Receipt r JOIN ReceiptToRelease t ON t.ReceiptID=r.ReceiptID"))
    End Sub

End Class
