Imports CustCommon
Imports RKbaseCommon

''' <summary>Lots, their warehouse operations and the department operations made from them.</summary>
<Collection("db")>
Public Class LotsTests
    Private ReadOnly db As Database

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this setup runs before every test and each
    ''' starts with no lots or operations and the same three folders.
    ''' </summary>
    Public Sub New(db As Database)
        Me.db = db
        db.Sql.ExecuteNonQuery("DELETE FROM InventoryOperations; DELETE FROM WarehouseOperations; DELETE FROM LotMaster; DELETE FROM Component; DELETE FROM ComponentFolder")
        ' Folder 1 is controlled; folder 2 sits under it without its own flag; root folder 3 is
        ' not controlled.
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID, ParentID, Controllable) VALUES (1, NULL, 1), (2, 1, 0), (3, NULL, 0)")
        ' QC1 lies in folder 2, under the controlled folder 1, and FREE in folder 3.
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, FolderID, UnitCode) VALUES ('QC1', 2, 'kg'), ('FREE', 3, 'pc')")
    End Sub

    Private Function NewLot(entityID As String, qty As Double, Optional opDate As Date = Nothing) As Integer
        ' Every lot gets the same LotNo, warehouse 1 and Closed "0".
        Dim l As New Lot() With {.LotNo = "24/0100001", .WHMasterID = 1, .EntityType = "Comp", .EntityID = entityID, .Closed = "0"}
        ' CreateLot fills l.LotMasterID, which the receipt and the return value read.
        LotHelper.CreateLot(l, True)
        ' A zero quantity makes no receipt; when opDate is left out the receipt gets Date's
        ' default value.
        If qty <> 0 Then LotHelper.CreateWHOperation(New WHOperation() With {.LotMasterID = l.LotMasterID, .Qty = qty, .OperCode = "Receipt", .Status = "1", .OperDate = opDate})
        Return l.LotMasterID
    End Function

    <Fact>
    Public Sub ANewLotWaitsForApprovalOnlyWhenItsFolderIsControlledAndCountsWithItsReceipts()
        Dim free = NewLot("FREE", 10)
        NewLot("FREE", 5)
        Dim qc = NewLot("QC1", 7)
        Assert.Equal("DONOTAPPR", db.Sql.ExecuteScalar("SELECT OTKStatus FROM LotMaster WHERE LotMasterID=@PARAM0", free))
        ' QC1's lot has no status yet, waiting for approval, because its folder's parent is
        ' controlled.
        Assert.Equal("", CommonRes.GetStr(db.Sql.ExecuteScalar("SELECT OTKStatus FROM LotMaster WHERE LotMasterID=@PARAM0", qc)))
        ' 10 + 5 from FREE's two lots; QC1's 7 counts for nothing while unapproved.
        Assert.Equal(15.0, LotHelper.GetEntityQty(db.Sql, "Comp", "FREE"))
        Assert.Equal(0.0, LotHelper.GetEntityQty(db.Sql, "Comp", "QC1"))
        ' The lower-case id still finds FREE's two lots.
        Assert.Equal(2, LotHelper.GetEntityActivLot("Comp", "free", 1).Count)
        Dim l As New Lot(free)
        Assert.Equal(10.0, l.Qty)
        Assert.Equal("pc", l.UnitCode)
        Assert.Equal(1, LotHelper.GetWHOperForLot(free).Count)
    End Sub

    <Fact>
    Public Sub ClosingALotBooksItsRestOutOnItsLastMovement()
        Dim id = NewLot("FREE", 12.5, New Date(2024, 3, 4))
        LotHelper.CloseLot(id)
        Dim op = db.Sql.LoadDataTable("SELECT Qty, Date FROM WarehouseOperations WHERE LotMasterID=@PARAM0 AND OperationCode='Balance'", False, id).Rows(0)
        Assert.Equal(-12.5, CommonRes.GetDbl(op("Qty")))
        ' The Balance takes the date of the lot's last movement, the receipt of 2024-03-04.
        Assert.Equal(New Date(2024, 3, 4), op("Date"))
        Assert.Equal(1, CommonRes.GetInt(db.Sql.ExecuteScalar("SELECT Closed FROM LotMaster WHERE LotMasterID=@PARAM0", id)))
        Assert.Equal(0.0, New Lot(id).Qty)

        Dim byUser = NewLot("FREE", 3)
        LotHelper.CloseLotByUser(byUser)
        ' Closing by user marks Closed 2 where CloseLot marks 1.
        Assert.Equal(2, CommonRes.GetInt(db.Sql.ExecuteScalar("SELECT Closed FROM LotMaster WHERE LotMasterID=@PARAM0", byUser)))
    End Sub

    <Fact>
    Public Sub ADepartmentReceiptFromAWarehouseOperationClosesWhenUsedUpAndKeepsWhatWasLeftOnEachDay()
        Dim lotID = NewLot("FREE", 0)
        ' The operation is not saved; it only carries lot, quantity 8 and date into the new
        ' department receipt.
        Dim op As New WHOperation() With {.LotMasterID = lotID, .Qty = 8, .OperDate = New Date(2024, 5, 2)}
        Dim recv = LotHelper.CreateInvOperFromWHOper(op, "DeptRecv", 300, 55, "1")
        Dim row = db.Sql.LoadDataTable("SELECT * FROM InventoryOperations WHERE ID=@PARAM0", False, recv).Rows(0)
        Assert.Equal("FREE", row("EntityID"))
        Assert.Equal("pc", row("UnitCode"))
        Assert.Equal(300, CInt(row("DepartmentID")))
        Assert.Equal(lotID, CInt(row("LotMasterID")))
        Dim used = LotHelper.CreateInvOper("FREE", "Comp", "pc", New Date(2024, 5, 3), 5, "ManufacUsed", 300, 0, "1", recv)
        ' SignQty is set to −Qty by hand so the usage counts as an outflow of 5.
        db.Sql.ExecuteNonQuery("UPDATE InventoryOperations SET SignQty=-Qty WHERE ID=@PARAM0", used)
        Assert.Equal(3.0, LotHelper.GetInvOperAvailableQty2(recv))
        ' Leaving out the usage itself, all 8 are still available.
        Assert.Equal(8.0, LotHelper.GetInvOperAvailableQty(recv, used))
        ' Before the receipt day 0, on it 8, and after the usage on 2024-05-03 8 − 5 = 3.
        Assert.Equal({0.0, 8.0, 3.0}, {LotHelper.GetInvOperAvailableQty(recv, #5/1/2024#), LotHelper.GetInvOperAvailableQty(recv, #5/2/2024#), LotHelper.GetInvOperAvailableQty(recv, #5/3/2024#)})
        LotHelper.SetInvOperClosedStatus(recv)
        ' With 3 still left the receipt stays open.
        Assert.Equal(0, CommonRes.GetInt(db.Sql.ExecuteScalar("SELECT Closed FROM InventoryOperations WHERE ID=@PARAM0", recv)))
        db.Sql.ExecuteNonQuery("UPDATE InventoryOperations SET Qty=8, SignQty=-8 WHERE ID=@PARAM0", used)
        LotHelper.SetInvOperClosedStatus(recv)
        ' Once the usage is 8 nothing is left and the receipt is closed.
        Assert.Equal(1, CommonRes.GetInt(db.Sql.ExecuteScalar("SELECT Closed FROM InventoryOperations WHERE ID=@PARAM0", recv)))
    End Sub
End Class
