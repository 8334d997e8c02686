Imports CustCommon
Imports RKbaseCommon

''' <summary>Lot sizes, the split of an order's runs into lots and the default technology's start quantity.</summary>
<Collection("db")>
Public Class CommonDALRoutesTests
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
        db.Sql.ExecuteNonQuery("DELETE FROM Component WHERE ID LIKE 'RT-%'")
        db.Sql.ExecuteNonQuery("DELETE FROM RouteDef WHERE RouteID BETWEEN 9000 AND 9099")
        db.Sql.ExecuteNonQuery("DELETE FROM RouteDef2OutComponent WHERE RouteDefID BETWEEN 9000 AND 9099")
        db.Sql.ExecuteNonQuery("DELETE FROM RouteDefToOperDef WHERE RouteDefID BETWEEN 9000 AND 9099")
        db.Sql.ExecuteNonQuery("DELETE FROM RouteDefStructure WHERE RouteID BETWEEN 9000 AND 9099")
        db.Sql.ExecuteNonQuery("DELETE FROM OperationDef WHERE OperationID BETWEEN 9100 AND 9199")
    End Sub

    <Fact>
    Public Sub GetMinMaxQtyGivesTheComponentsLotSizesWithOneAndNoLimitWhenUnset()
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, MinLotQty, MaxLotQty) VALUES ('RT-A', 5, 100), ('RT-B', NULL, NULL), ('RT-C', 50, 20)")
        Assert.Equal(New Double() {5, 100}, CommonDAL.GetMinMaxQty("rt-a"))
        Assert.Equal(New Double() {1, Double.MaxValue}, CommonDAL.GetMinMaxQty("RT-B"))
        Assert.Equal(New Double() {50, 50}, CommonDAL.GetMinMaxQty("RT-C"))
        Assert.Equal(New Double() {1, Double.MaxValue}, CommonDAL.GetMinMaxQty("RT-none"))
    End Sub

    <Fact>
    Public Sub AnalyseMfgLots2GivesEveryRunOfTheChainAsManyLotsAsTheTightestMaximumNeeds()
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, MaxLotQty) VALUES ('RT-S', 200), ('RT-F', 100)")
        Dim first = NewRun(1, "RT-RAW", "RT-S", 260)
        Dim last = NewRun(2, "RT-S", "RT-F", 250)
        last.ParentRun = first
        CommonDAL.AnalyseMfgLots2(New List(Of MfgRun) From {first, last})

        Assert.Equal(New Double() {87, 87, 86}, first.MfgLots.Select(Function(l) l.LotQty).ToArray())
        Assert.Equal(New Double() {84, 83, 83}, last.MfgLots.Select(Function(l) l.LotQty).ToArray())
        Assert.Equal(New String() {"1", "2", "3"}, last.MfgLots.Select(Function(l) l.LotNo).ToArray())
        For i = 0 To 2
            Assert.Null(first.MfgLots(i).PrevMfgLot)
            Assert.Same(first.MfgLots(i), last.MfgLots(i).PrevMfgLot)
            Assert.Same(last, last.MfgLots(i).Run)
        Next
        Assert.Equal(200.0, first.MfgLots(0).MaxLotQty)
        Assert.Equal("RT-S", last.MfgLots(2).ComponentBegin)
        Assert.Equal("RT-F", last.MfgLots(2).ComponentFinish)
    End Sub

    <Fact>
    Public Sub AnalyseMfgLots2KeepsARunWithoutMaximumInOneLot()
        Dim run = NewRun(1, "RT-RAW", "RT-U", 75)
        CommonDAL.AnalyseMfgLots2(New List(Of MfgRun) From {run})
        Assert.Equal(75.0, Assert.Single(run.MfgLots).LotQty)
        Assert.Equal(Double.MaxValue, run.MfgLots(0).MaxLotQty)
    End Sub

    <Fact>
    Public Sub GetProcessQtyByDefaultTechnologyCarriesTheQuantityBackThroughScrapSetupAndMultiplication()
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, ClassID) VALUES ('RT-P', NULL), ('RT-Q', 'RT-CLS'), ('RT-N', NULL)")
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDef (OperationID, SetupCount, TechnologicalScrap, Multiplication) VALUES " &
                               "(9101, 2, 0, NULL), (9102, 0, 3, 1), (9103, 0, 50, 1), (9104, 0, 0, 4)")
        ' RT-P: its best-ranked route cuts (2 set-up pieces), passes on and welds (3 % scrap); the other route isn't taken.
        db.Sql.ExecuteNonQuery("INSERT INTO RouteDef (RouteID, Name, RouteType, Rank) VALUES (9001, 'P main', 'A', 5), (9002, 'P other', 'A', 1), (9003, 'Q by class', 'M', 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO RouteDef2OutComponent (ID, RouteDefID, ComponentID) VALUES (9001, 9001, 'RT-P'), (9002, 9002, 'RT-P'), (9003, 9003, 'RT-CLS')")
        AddGraph(9001, 9101, Nothing, 9102)
        AddGraph(9002, 9103)
        AddGraph(9003, 9104)

        Assert.Equal(105, CommonDAL.GetProcessQtyByDefaultTechnology("RT-P", 100))
        Assert.Equal(25, CommonDAL.GetProcessQtyByDefaultTechnology("RT-Q", 100))
        Assert.Equal(100, CommonDAL.GetProcessQtyByDefaultTechnology("RT-N", 99.5))
    End Sub

    Private Shared Function NewRun(runNo As Integer, begin As String, finish As String, qty As Double) As MfgRun
        Dim run As New MfgRun With {.RunNo = runNo, .ComponentBegin = begin, .ComponentFinish = finish}
        run.Orders.Add(New ArrayList From {7, runNo, qty, Date.Today}, 7)
        Return run
    End Function

    ''' <summary>A straight graph for the route: start, one node per operation (Nothing: pass-through), end.</summary>
    Private Sub AddGraph(routeID As Integer, ParamArray operationIDs() As Object)
        Dim nodeID = routeID * 10
        db.Sql.ExecuteNonQuery("INSERT INTO RouteDefToOperDef (ID, RouteDefID, Type) VALUES (@PARAM0, @PARAM1, -1)", nodeID, routeID)
        For Each operationID In operationIDs.Concat(New Object() {"end"})
            nodeID += 1
            Dim type = If(Equals(operationID, "end"), 1, If(operationID Is Nothing, 2, 0))
            db.Sql.ExecuteNonQuery("INSERT INTO RouteDefToOperDef (ID, RouteDefID, OperDefID, Type) VALUES (@PARAM0, @PARAM1, @PARAM2, @PARAM3)",
                                   nodeID, routeID, If(type = 0, operationID, Nothing), type)
            db.Sql.ExecuteNonQuery("INSERT INTO RouteDefStructure (ID, RouteID, RouteDefOper1ID, RouteDefOper2ID) VALUES (@PARAM0, @PARAM1, @PARAM2, @PARAM3)",
                                   nodeID, routeID, nodeID - 1, nodeID)
        Next
    End Sub
End Class
