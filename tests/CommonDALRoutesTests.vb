Imports CustCommon
Imports RKbaseCommon

''' <summary>Lot sizes, the split of an order's runs into lots and the default technology's start quantity.</summary>
<Collection("db")>
Public Class CommonDALRoutesTests
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
        ' xUnit builds a new instance for each test, so this cleanup runs before every test. Test
        ' data keeps to components starting with RT-, routes 9000–9099 and operations 9100–9199.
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
        ' The lookup ignores case: "rt-a" finds RT-A.
        Assert.Equal(New Double() {5, 100}, CommonDAL.GetMinMaxQty("rt-a"))
        ' Unset limits give 1 and Double.MaxValue, and an unknown component gives the same.
        Assert.Equal(New Double() {1, Double.MaxValue}, CommonDAL.GetMinMaxQty("RT-B"))
        ' A minimum above the maximum (50 over 20) raises the maximum to 50.
        Assert.Equal(New Double() {50, 50}, CommonDAL.GetMinMaxQty("RT-C"))
        Assert.Equal(New Double() {1, Double.MaxValue}, CommonDAL.GetMinMaxQty("RT-none"))
    End Sub

    <Fact>
    Public Sub AnalyseMfgLots2GivesEveryRunOfTheChainAsManyLotsAsTheTightestMaximumNeeds()
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, MaxLotQty) VALUES ('RT-S', 200), ('RT-F', 100)")
        ' RT-S allows 200, so 260 needs 2 lots; RT-F allows 100, so 250 needs 3. The larger count,
        ' 3, is expected for both runs.
        Dim first = NewRun(1, "RT-RAW", "RT-S", 260)
        Dim last = NewRun(2, "RT-S", "RT-F", 250)
        last.ParentRun = first
        CommonDAL.AnalyseMfgLots2(New List(Of MfgRun) From {first, last})

        ' Worked: 260 / 3 leaves 2 over, which go to the first lots: 87, 87, 86. 250 / 3 leaves 1
        ' over: 84, 83, 83.
        Assert.Equal(New Double() {87, 87, 86}, first.MfgLots.Select(Function(l) l.LotQty).ToArray())
        Assert.Equal(New Double() {84, 83, 83}, last.MfgLots.Select(Function(l) l.LotQty).ToArray())
        Assert.Equal(New String() {"1", "2", "3"}, last.MfgLots.Select(Function(l) l.LotNo).ToArray())
        For i = 0 To 2
            Assert.Null(first.MfgLots(i).PrevMfgLot)
            ' Each lot of the later run points to the lot at the same position in its parent run;
            ' the first run's lots have no predecessor.
            Assert.Same(first.MfgLots(i), last.MfgLots(i).PrevMfgLot)
            Assert.Same(last, last.MfgLots(i).Run)
        Next
        ' Each lot keeps its own run's component maximum, 200 for RT-S.
        Assert.Equal(200.0, first.MfgLots(0).MaxLotQty)
        Assert.Equal("RT-S", last.MfgLots(2).ComponentBegin)
        Assert.Equal("RT-F", last.MfgLots(2).ComponentFinish)
    End Sub

    <Fact>
    Public Sub AnalyseMfgLots2KeepsARunWithoutMaximumInOneLot()
        ' RT-U has no component row, so its maximum is unlimited and 75 stays in one lot.
        Dim run = NewRun(1, "RT-RAW", "RT-U", 75)
        CommonDAL.AnalyseMfgLots2(New List(Of MfgRun) From {run})
        Assert.Equal(75.0, Assert.Single(run.MfgLots).LotQty)
        Assert.Equal(Double.MaxValue, run.MfgLots(0).MaxLotQty)
    End Sub

    <Fact>
    Public Sub GetProcessQtyByDefaultTechnologyCarriesTheQuantityBackThroughScrapSetupAndMultiplication()
        ' RT-Q has a route only through its class RT-CLS, and RT-N has no route at all.
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, ClassID) VALUES ('RT-P', NULL), ('RT-Q', 'RT-CLS'), ('RT-N', NULL)")
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDef (OperationID, SetupCount, TechnologicalScrap, Multiplication) VALUES " &
                               "(9101, 2, 0, NULL), (9102, 0, 3, 1), (9103, 0, 50, 1), (9104, 0, 0, 4)")
        ' RT-P: its best-ranked route cuts (2 set-up pieces), passes on and welds (3 % scrap); the other route isn't taken.
        db.Sql.ExecuteNonQuery("INSERT INTO RouteDef (RouteID, Name, RouteType, Rank) VALUES (9001, 'P main', 'A', 5), (9002, 'P other', 'A', 1), (9003, 'Q by class', 'M', 1)")
        ' Rank 5 is preferred over rank 1 for RT-P, so route 9002's 50 % scrap is never applied.
        db.Sql.ExecuteNonQuery("INSERT INTO RouteDef2OutComponent (ID, RouteDefID, ComponentID) VALUES (9001, 9001, 'RT-P'), (9002, 9002, 'RT-P'), (9003, 9003, 'RT-CLS')")
        AddGraph(9001, 9101, Nothing, 9102)
        AddGraph(9002, 9103)
        AddGraph(9003, 9104)

        ' Worked: 100 × 1.03 for the weld's 3 % scrap is 103, plus the cut's 2 set-up pieces gives
        ' 105.
        Assert.Equal(105, CommonDAL.GetProcessQtyByDefaultTechnology("RT-P", 100))
        ' The class route's Multiplication of 4 turns 100 into 100 / 4 = 25.
        Assert.Equal(25, CommonDAL.GetProcessQtyByDefaultTechnology("RT-Q", 100))
        ' Without a route, 99.5 is expected back as 100.
        Assert.Equal(100, CommonDAL.GetProcessQtyByDefaultTechnology("RT-N", 99.5))
    End Sub

    <Fact>
    Public Sub RoutesDispatcherAddsARoutesHoursToTheLoadOfItsOwnCentresAndTellsTheStoppedShare()
        db.Sql.ExecuteNonQuery("DELETE FROM WorkUnit2Group; DELETE FROM WorkUnits; DELETE FROM WorkUnitGroups; DELETE FROM OperationDefToSupplier; DELETE FROM OperationDetail; DELETE FROM MfgLot; DELETE FROM Departments WHERE DepartmentID=95")
        db.Sql.ExecuteNonQuery("INSERT INTO Departments (DepartmentID, DepartmentName, Shifts) VALUES (95, 'Press shop', 2)")
        ' Group 61 is the vendor centre; both groups belong to department 95 with 2 shifts.
        db.Sql.ExecuteNonQuery("INSERT INTO WorkUnitGroups (ID, DepartmentID, IsVendor) VALUES (60, 95, 0), (61, 95, 1)")
        ' Press 601 is temporarily stopped and 602 runs; they are the two units of group 60.
        db.Sql.ExecuteNonQuery("INSERT INTO WorkUnits (WorkUnitsID, TempStopped, Status) VALUES (601, 1, 'A'), (602, 0, 'A'), (611, 0, 'A')")
        db.Sql.ExecuteNonQuery("INSERT INTO WorkUnit2Group (GroupID, WorkUnitsID, Preference) VALUES (60, 601, 1), (60, 602, 2), (61, 611, 1)")
        ' Press (group 60): 30 s a piece, 45 min set-up; painting is done by the vendor centre 61.
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDef (OperationID, MachineGroupID, TimeToProcess, TimeToSetup, SetupCount, TechnologicalScrap, Multiplication) VALUES (9110, 60, 30, 45, 0, 0, 1), (9111, 61, 60, 10, 0, 0, 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID) VALUES ('RT-W')")
        db.Sql.ExecuteNonQuery("INSERT INTO RouteDef (RouteID, Name, RouteType, Rank) VALUES (9010, 'W', 'M', 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO RouteDef2OutComponent (ID, RouteDefID, ComponentID) VALUES (9010, 9010, 'RT-W')")
        AddGraph(9010, 9110, 9111)
        ' 10 hours still to do on the presses in a lot in process.
        db.Sql.ExecuteNonQuery("INSERT INTO MfgLot (MfgLotID, LotStatus) VALUES (1, 'InProc'), (2, 'Closed')")
        ' Only lot 1 is in process; lot 2 is Closed and its 50 hours don't count.
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDetail (ID, MfgLotID, OperationID, Status, EstProdHrs) VALUES (1, 1, 9110, 'Ready', 10), (2, 2, 9110, NULL, 50)")

        Dim route = New RouteMap("RT-W", 120).BaseRoutes(0)
        Dim dispatcher As New RoutesDispatcher()
        dispatcher.LoadWorkcenters()
        dispatcher.LoadCurrentWorkLoad()
        Assert.True(dispatcher.WorkCenters("61").IsVendor)
        ' The test expects 5 for the presses from lot 1's 10 open hours.
        Assert.Equal(5.0, dispatcher.WorkCenters("60").WorkLoad)
        Dim stopped As Double
        ' 120 pieces × 30 s over 2 presses and 45 min set-up: 0.5 + 0.75 hours; 1 press of 2 stopped.
        Assert.Equal(1.25, dispatcher.CalcRouteWorkload(route, stopped))
        Assert.Equal(0.5, stopped)
        ' The summary adds the route's 1.25 hours to the existing 5. Operation 9111 on vendor
        ' centre 61 adds to neither figure.
        Assert.Equal(5.0 + 1.25, dispatcher.CalcRouteSummaryWorkload(route, New List(Of Route), New List(Of Route), stopped))
    End Sub

    ' A route's input named by its class is the class's component that has the output's values of the attributes the
    ' class's components have values of.
    <Fact>
    Public Sub AnInputNamedByItsClassIsTheClasssComponentWithTheOutputsValues()
        db.Sql.ExecuteNonQuery("DELETE FROM ComponentAttr WHERE ComponentID LIKE 'RT-%'; DELETE FROM RouteDef2InComponent WHERE RouteDefID BETWEEN 9000 AND 9099")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Type, ClassID) VALUES ('RT-OUT', 0, NULL), ('RT-PIPE', 1, NULL), ('RT-P1', 0, 'RT-PIPE'), ('RT-P2', 0, 'RT-PIPE')")
        ' COLOR is the only attribute both RT-P1 and RT-P2 have, so only it is compared. The
        ' output's blue picks RT-P2, and its LEN of 6 against the output's 5 does not rule it out.
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentAttr (ComponentID, AttrID, Value) VALUES ('RT-OUT', 'COLOR', 'blue'), ('RT-OUT', 'LEN', '5'), " &
                               "('RT-P1', 'COLOR', 'red'), ('RT-P2', 'COLOR', 'blue'), ('RT-P2', 'LEN', '6')")
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDef (OperationID) VALUES (9120)")
        db.Sql.ExecuteNonQuery("INSERT INTO RouteDef (RouteID, Name, RouteType, Rank) VALUES (9020, 'cut', 'M', 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO RouteDef2OutComponent (ID, RouteDefID, ComponentID) VALUES (9020, 9020, 'RT-OUT'); INSERT INTO RouteDef2InComponent (ID, RouteDefID, ComponentID) VALUES (9020, 9020, 'RT-PIPE')")
        AddGraph(9020, 9120)
        ' The class RT-PIPE named as input is expected to be replaced by the single matching
        ' component.
        Assert.Equal({"RT-P2"}, New RouteMap("RT-OUT", 1).BaseRoutes(0).InComponents)
    End Sub

    ' A supplier's missing price and term come from their formulas.
    <Fact>
    Public Sub ASuppliersMissingTermComesFromItsFormula()
        db.Sql.ExecuteNonQuery("DELETE FROM OperationDefToSupplier; DELETE FROM FormulaDef WHERE ID IN (9801, 9802)")
        db.Sql.ExecuteNonQuery("INSERT INTO FormulaDef (ID, Text) VALUES (9801, '12'), (9802, '5')")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID) VALUES ('RT-S')")
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDef (OperationID) VALUES (9130)")
        ' Price and Term are NULL, so they are expected to come from formulas 9801 and 9802, whose
        ' texts are 12 and 5.
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDefToSupplier (ID, OperationID, SupplierID, Price, Price_FormulaID, Term, Term_FormulaID) VALUES (9130, 9130, 7, NULL, 9801, NULL, 9802)")
        db.Sql.ExecuteNonQuery("INSERT INTO RouteDef (RouteID, Name, RouteType, Rank) VALUES (9030, 'S', 'M', 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO RouteDef2OutComponent (ID, RouteDefID, ComponentID) VALUES (9030, 9030, 'RT-S')")
        AddGraph(9030, 9130)
        Dim r = New RouteMap("RT-S", 1).BaseRoutes(0).Suppliers.Rows(0)
        Assert.Equal({12.0, 5.0}, {CDbl(r("Price")), CDbl(r("Term"))})
    End Sub

    ''' <summary>
    ''' Builds a run whose only order, under key 7, carries the run number and the quantity that the
    ''' lot split shares out.
    ''' </summary>
    Private Shared Function NewRun(runNo As Integer, begin As String, finish As String, qty As Double) As MfgRun
        Dim run As New MfgRun With {.RunNo = runNo, .ComponentBegin = begin, .ComponentFinish = finish}
        run.Orders.Add(New ArrayList From {7, runNo, qty, Date.Today}, 7)
        Return run
    End Function

    ''' <summary>A straight graph for the route: start, one node per operation (Nothing: pass-through), end.</summary>
    Private Sub AddGraph(routeID As Integer, ParamArray operationIDs() As Object)
        ' Node IDs start at routeID × 10, e.g. AddGraph(9001, 9101, Nothing, 9102) gives start
        ' 90010, operation 90011, pass-through 90012, operation 90013 and end 90014. At most 8
        ' operations fit before the next route's start ID.
        Dim nodeID = routeID * 10
        db.Sql.ExecuteNonQuery("INSERT INTO RouteDefToOperDef (ID, RouteDefID, Type) VALUES (@PARAM0, @PARAM1, -1)", nodeID, routeID)
        For Each operationID In operationIDs.Concat(New Object() {"end"})
            nodeID += 1
            ' Node types here are -1 start, 0 operation, 2 pass-through and 1 end. Only operation
            ' nodes carry an OperDefID.
            Dim type = If(Equals(operationID, "end"), 1, If(operationID Is Nothing, 2, 0))
            db.Sql.ExecuteNonQuery("INSERT INTO RouteDefToOperDef (ID, RouteDefID, OperDefID, Type) VALUES (@PARAM0, @PARAM1, @PARAM2, @PARAM3)",
                                   nodeID, routeID, If(type = 0, operationID, Nothing), type)
            ' Each edge shares its ID with the node it enters and links it from the node created
            ' just before.
            db.Sql.ExecuteNonQuery("INSERT INTO RouteDefStructure (ID, RouteID, RouteDefOper1ID, RouteDefOper2ID) VALUES (@PARAM0, @PARAM1, @PARAM2, @PARAM3)",
                                   nodeID, routeID, nodeID - 1, nodeID)
        Next
    End Sub
End Class
