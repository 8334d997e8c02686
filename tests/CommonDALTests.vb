Imports CustCommon

''' <summary>
''' Classes in the "db" collection do not run in parallel with one another. This matters because
''' each test empties and refills shared tables. xUnit hands the shared Database to the constructor.
''' </summary>
<Collection("db")>
Public Class CommonDALTests
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    <Fact>
    Public Sub InClauseListQuotesTextAndSkipsDeletedAndNullRows()
        ' Text items are quoted and an embedded apostrophe is doubled, so O'Neil becomes
        ' 'O''Neil'. An empty list still yields a bracketed list holding one empty text.
        Assert.Equal("IN ('a', 'O''Neil')", CommonDAL.InClauseList(New List(Of String) From {"a", "O'Neil"}))
        Assert.Equal("IN ('')", CommonDAL.InClauseList(New List(Of Integer)))
        Dim dt As New DataTable()
        dt.Columns.Add("ID", GetType(Integer))
        dt.Rows.Add(1)
        dt.Rows.Add(DBNull.Value)
        dt.Rows.Add(3)
        ' AcceptChanges makes the rows Unchanged, so Delete marks row 3 as Deleted instead of
        ' removing it. The table overload then skips that row and the DBNull one, leaving IN (1)
        ' with the number unquoted.
        dt.AcceptChanges()
        dt.Rows(2).Delete()
        Assert.Equal("IN (1)", CommonDAL.InClauseList(Of Integer)(dt, "ID"))
    End Sub

    ' The nearest folder up from the component's own that sets a scrap warehouse, or makes it controllable, decides.
    <Fact>
    Public Sub ProductConsumeRestrTakesTheNearestFolderUpFromTheComponentsOwnThatSetsIt()
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM ComponentFolder WHERE ID IN (501, 502, 503)")
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID, ParentID, SentToScrapWrhID, Controllable) VALUES (501, NULL, 9, 1), (502, 501, 4, 0), (503, 502, NULL, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, FolderID) VALUES ('CR1', 503)")
        ' For "W" the folders are climbed from 503, which sets nothing, to 502, which sets 4, so
        ' folder 501's 9 is never reached. "C" is expected to give -1 for the same component.
        Assert.Equal({4, -1}, {CommonDAL.ProductConsumeRestr("Comp", "CR1", "W"), CommonDAL.ProductConsumeRestr("Comp", "CR1", "C")})
    End Sub

    <Fact>
    Public Sub GetMaxIDCountsOnFromTheHighestNumberOfTheKind()
        db.Sql.ExecuteNonQuery("DELETE FROM Component")
        Assert.Equal("G1", CommonDAL.GetMaxID(CommonDAL.NodeType.Group))
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Name) VALUES ('G7', 'a'), ('G12', 'b'), ('PG.41', 'c'), ('P3', 'd')")
        ' G7 and G12 are compared as numbers, so the next group is G13, not G8. PG.41 counts only
        ' for price groups and P3 only for packs, and Detail yields an empty ID.
        Assert.Equal("G13", CommonDAL.GetMaxID(CommonDAL.NodeType.Group))
        Assert.Equal("PG.42", CommonDAL.GetMaxID(CommonDAL.NodeType.PriceGroup))
        Assert.Equal("P4", CommonDAL.GetMaxID(CommonDAL.NodeType.Pack))
        Assert.Equal("", CommonDAL.GetMaxID(CommonDAL.NodeType.Detail))
    End Sub

    <Fact>
    Public Sub GetEntityAccKeyTakesTheNearestFolderThatHoldsTheKind()
        db.Sql.ExecuteNonQuery("DELETE FROM ComponentFolderAccKeys; DELETE FROM ComponentFolder; DELETE FROM Component")
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID, ParentID) VALUES (1, NULL), (2, 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolderAccKeys (ComponentFolderID, CompanyID, ExpMatlAccKey, ExpMainAccKey) VALUES (1, 1, '601', '602'), (2, 1, NULL, '612'), (1, 2, '701', NULL)")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, FolderID) VALUES ('P1', 2)")
        ' P1 sits in folder 2 under folder 1. ExpMain is found in folder 2; ExpMatl is NULL there
        ' and comes from folder 1. Company 2 has a row only on folder 1, and a kind no folder sets
        ' gives an empty string.
        Assert.Equal("612", CommonDAL.GetEntityAccKey("Comp", "P1", "ExpMain"))
        Assert.Equal("601", CommonDAL.GetEntityAccKey("Comp", "P1", "ExpMatl"))
        Assert.Equal("701", CommonDAL.GetEntityAccKey("Comp", "P1", "ExpMatl", 2))
        Assert.Equal("", CommonDAL.GetEntityAccKey("Comp", "P1", "ExpCoop"))
    End Sub

    <Fact>
    Public Sub ChangeRowStatusMakesEveryRowANewCopy()
        Dim ds As New DataSet()
        Dim dt = ds.Tables.Add("T")
        dt.Columns.Add("A")
        dt.Rows.Add("x")
        dt.Rows.Add("y")
        dt.AcceptChanges()
        dt.Rows(1)("A") = "z"
        ' The unchanged row and the modified one both end Added, and the modified row keeps its
        ' current value z.
        CommonDAL.ChangeRowStatus(ds)
        Assert.All(dt.Rows.Cast(Of DataRow), Sub(r) Assert.Equal(DataRowState.Added, r.RowState))
        Assert.Equal("z", dt.Rows(1)("A"))
    End Sub

    <Fact>
    Public Sub WarehouseRightsBelongToTheEmployeesInCharge()
        db.Sql.ExecuteNonQuery("DELETE FROM WHEmplInCharge; DELETE FROM DepartmentMOL")
        db.Sql.ExecuteNonQuery("INSERT INTO WHEmplInCharge (WHMasterID, EmployeeID) VALUES (5, 1), (5, 2), (6, 3)")
        db.Sql.ExecuteNonQuery("INSERT INTO DepartmentMOL (DepartmentID, EmployeeNo) VALUES (10, 1)")
        ' Warehouse 5 lists employees 1 and 2 and warehouse 6 only employee 3. The IDs read back
        ' are sorted so the check does not rest on the order the rows come in.
        Assert.True(CommonDAL.CheckUserRightsForWarehouse(5))
        Assert.False(CommonDAL.CheckUserRightsForWarehouse(6))
        Assert.Equal({1, 2}, CommonDAL.GetEmployeesInCharge(5).Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).OrderBy(Function(i) i))
        ' Department 10 names only employee 1 as its MOL, so employee 2 is refused.
        Assert.True(CommonDAL.IsEmployeeMOL(10, 1))
        Assert.False(CommonDAL.IsEmployeeMOL(10, 2))
    End Sub
End Class
