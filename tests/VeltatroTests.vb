Imports CustCommon

<Collection("db")>
Public Class VeltatroTests
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    ' A BriteTec specification: 107 fields, the given ones set (index 0 Description, 1 Production_comment,
    ' 10.. Components, 34.. Qty, 82.. Phase).
    Private Shared Function Spec(ParamArray fields As Object()) As String
        ' VB array bounds are inclusive, so this holds 107 fields (0 to 106), and fields that are
        ' not given stay Nothing.
        Dim data(106) As String
        ' Arguments come as index/value pairs, so the loop steps by two, reading the index at i
        ' and its value at i + 1.
        For i = 0 To fields.Length - 1 Step 2
            data(CInt(fields(i))) = CStr(fields(i + 1))
        Next
        ' Unset fields turn into empty strings, so every specification has 107 pipe-separated
        ' slots; Spec(0, "A") gives "A" followed by 106 pipes.
        Return String.Join("|", data.Select(Function(x) If(x, "")))
    End Function

    <Fact>
    Public Sub GetComponentIDCreatesTheComponentItsBomAndRouteOnceAndRefusesAnUnknownPart()
        ' Every table that component creation writes to is emptied, so the expected IDs, counts
        ' and route rows depend only on the rows inserted below.
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM ComponentStructure; DELETE FROM exact.ComponentAttr; DELETE FROM EntityToSupplier; DELETE FROM BritetecSwap; DELETE FROM OperationDef; DELETE FROM RouteDef; DELETE FROM RouteDefToOperDef; DELETE FROM RouteDefStructure; DELETE FROM RouteDef2OutComponent; DELETE FROM RouteDefFolder")
        ' The expected new ID, CH.11, is one past the highest existing counter for class CH (10),
        ' not one past the last inserted row (CH.9).
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, ClassID, ClassCounter, FolderID) VALUES ('CH.10', 'CH', 10, 78), ('CH.9', 'CH', 9, 77), ('P1', NULL, NULL, 1), ('P2', NULL, NULL, 1), ('P2N', NULL, NULL, 1)")
        ' The supplier code V2 leads to part P2, and the swap row replaces P2 with P2N in the BOM.
        db.Sql.ExecuteNonQuery("INSERT INTO EntityToSupplier (EntityID, VendorCode, SupplierID) VALUES ('P2', 'V2', 6007); INSERT INTO BritetecSwap VALUES ('P2', 'P2N')")
        ' Operations 500 and 501 are inserted out of order and must be routed by Number ('10'
        ' before '20'); 502 belongs to another phase and must not appear.
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDef (OperationID, Number, LION_Route) VALUES (501, '20', 'CUT'), (500, '10', 'CUT'), (502, '5', 'PAINT')")
        ' Quantities are given for 2 pieces, so the BOM should hold 4 / 2 = 2 of P1 and 2.5 / 2 =
        ' 1.25 of the part found by "V 2".
        Dim spec1 = Spec(0, "Chair", 1, "red", 10, "P1", 11, "V 2", 34, "4", 35, "2.5", 82, "CUT")
        Dim id = New VeltatroComponent("CH", 2, spec1).GetComponentID()
        Assert.Equal("CH.11", id)
        Assert.Equal("Chair 77 1", db.Sql.ExecuteScalar("SELECT Description || ' ' || FolderID || ' ' || IsLion FROM Component WHERE ID='CH.11'"))
        ' quantities per one piece; a part found by its BriteTec code and then swapped
        Dim bom = db.Sql.LoadDataTable("SELECT ChildID, Quantity FROM ComponentStructure WHERE ParentID='CH.11' ORDER BY Serial", False)
        Assert.Equal({"P1 2", "P2N 1.25"}, bom.Rows.Cast(Of DataRow).Select(Function(r) $"{r(0)} {CDbl(r(1))}"))
        Assert.Equal("red", db.Sql.ExecuteScalar("SELECT Value FROM exact.ComponentAttr WHERE ComponentID='CH.11' AND AttrID='LION_PRCOM'"))
        ' route: start, null operation, the phase's operations by number, end, linked in turn
        Dim route = db.Sql.LoadDataTable("SELECT t.Type, t.OperDefID FROM RouteDef r JOIN RouteDefToOperDef t ON t.RouteDefID=r.RouteID WHERE r.Name='CH.11' ORDER BY t.ID", False)
        ' Type -1 is the start node with no operation, 65874 is the null operation, and type 1 is
        ' the end node.
        Assert.Equal({"-1:", "0:65874", "0:500", "0:501", "1:"}, route.Rows.Cast(Of DataRow).Select(Function(r) $"{r(0)}:{r(1)}"))
        ' Five route nodes linked in sequence give four structure rows.
        Assert.Equal(4L, db.Sql.ExecuteScalar("SELECT COUNT(*) FROM RouteDefStructure s JOIN RouteDef r ON r.RouteID=s.RouteID WHERE r.Name='CH.11'"))
        Assert.Equal("CH.11", db.Sql.ExecuteScalar("SELECT o.ComponentID FROM RouteDef2OutComponent o JOIN RouteDef r ON r.RouteID=o.RouteDefID JOIN RouteDefFolder f ON f.FolderID=r.FolderID WHERE f.FolderName='CH' AND f.ParentFolderID=3581"))
        ' the same specification gives the same component
        Assert.Equal("CH.11", New VeltatroComponent("CH", 2, spec1).GetComponentID())
        ' Three CH components means CH.9, CH.10 and CH.11: the repeated call created nothing.
        Assert.Equal(3L, db.Sql.ExecuteScalar("SELECT COUNT(*) FROM Component WHERE ClassID='CH'"))
        ' "NOPE" matches no part, so the call must fail and name that code in its message.
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() New VeltatroComponent("CH", 1, Spec(0, "Stool", 10, "NOPE", 34, "1")).GetComponentID())
        Assert.Contains("NOPE", ex.Message)
        ' The count is unchanged, so the failed call left no component behind.
        Assert.Equal(3L, db.Sql.ExecuteScalar("SELECT COUNT(*) FROM Component WHERE ClassID='CH'"))
    End Sub
End Class
