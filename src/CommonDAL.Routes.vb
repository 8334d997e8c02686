Option Compare Text

Imports RKbaseCommon
Imports RKbaseCommon.CommonRes

''' <summary>
''' Routes and manufacturing planning: route definitions and their operation graph (Route, RouteMap), the
''' materials, labour, instruments and suppliers of an operation, the default technology of a component, lot
''' sizes, the split of runs into lots (CreateMfgLots2) and the cost of a lot (MfgOrderCost).
''' </summary>
Partial Public Class CommonDAL

#Region "Routes"

    ''' <summary>The route's definition (RouteDef): Name, FolderID, RouteType (M: made from an input component,
    ''' else assembled from the structure), Rank, RouteOrder (NULL: none), MultipleDetails.</summary>
    Public Shared Function GetRoute(ByVal routeID As Integer) As DataTable
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM RouteDef WHERE RouteID=@PARAM0", False, routeID)
    End Function

    ''' <summary>The routes (RouteDefID) that can't stand in one chain with the route, whichever of the two names
    ''' the other.</summary>
    Public Shared Function GetIncomatibleRoutes(ByVal routeID As Integer) As DataTable
        Dim sql = "SELECT RouteDefID FROM RouteDefIncompatible WHERE RouteID=@PARAM0 " &
                  "UNION SELECT RouteID FROM RouteDefIncompatible WHERE RouteDefID=@PARAM0"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, routeID)
    End Function

    ''' <summary>
    ''' The routes that make the component (RouteDefID, Name, Rank, Text: the filter formula of the link), highest
    ''' Rank first: linked to the component itself, or to its class when the route has no link to the component.
    ''' Left out: routes whose RouteOrder (none: last) comes after routeOrder, the routes of both lists (the chain
    ''' built so far and the routes it excludes) and, when folderID isn't 0, the routes of other folders.
    ''' </summary>
    Public Shared Function GetOutputRoutes(ByVal componentID As String, ByVal routeOrder As Integer, ByVal excludeRouteIDs As List(Of Integer),
                                           ByVal incompatibleRouteIDs As List(Of Integer), ByVal folderID As Integer) As DataTable
        Dim sql = "SELECT r.RouteID AS RouteDefID, r.Name, r.Rank, f.Text FROM RouteDef r " &
                  "JOIN RouteDef2OutComponent r2o ON r2o.RouteDefID=r.RouteID " &
                  "LEFT JOIN FormulaDef f ON f.ID=r2o.Filter_FormulaID " &
                  "WHERE (r2o.ComponentID=@PARAM0 OR (r2o.ComponentID=(SELECT ClassID FROM Component WHERE ID=@PARAM0) " &
                  "AND NOT EXISTS (SELECT * FROM RouteDef2OutComponent d WHERE d.RouteDefID=r.RouteID AND d.ComponentID=@PARAM0))) " &
                  "AND isnull(r.RouteOrder, 2147483647)<=@PARAM1 AND (@PARAM2=0 OR r.FolderID=@PARAM2)"
        Dim skip As New List(Of Integer)
        If excludeRouteIDs IsNot Nothing Then skip.AddRange(excludeRouteIDs)
        If incompatibleRouteIDs IsNot Nothing Then skip.AddRange(incompatibleRouteIDs)
        If skip.Count > 0 Then sql &= " AND r.RouteID NOT IN (" & String.Join(",", skip.Distinct()) & ")"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql & " ORDER BY r.Rank DESC, r.RouteID", False, componentID, routeOrder, folderID)
    End Function

    ''' <summary>
    ''' The edges of the route's graph that leave node currentOperation (a RouteDefToOperDef ID; RM_Operations
    ''' gives the start node), in their order: RouteDefOper2ID (the node reached), its Type (0 operation, 1 end,
    ''' 2 pass-through), its OperationID and FormulaText, the condition of the edge.
    ''' </summary>
    Public Shared Function GetNextOperations(ByVal routeID As Integer, ByVal currentOperation As Integer) As DataTable
        Dim sql = "SELECT s.RouteDefOper2ID, n.Type, n.OperDefID AS OperationID, f.Text AS FormulaText FROM RouteDefStructure s " &
                  "JOIN RouteDefToOperDef n ON n.ID=s.RouteDefOper2ID LEFT JOIN FormulaDef f ON f.ID=s.FormulaID " &
                  "WHERE s.RouteID=@PARAM0 AND s.RouteDefOper1ID=@PARAM1 ORDER BY s.ID"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, routeID, currentOperation)
    End Function

    ''' <summary>
    ''' The pieces the route starts with under the default set-up strategy (Normal: every set-up piece counts,
    ''' whatever strategy the map is set to): the map's count is carried back through the routes above this one,
    ''' then through this route's operations, to the input of its first operation (ProcessQty / MultValue,
    ''' rounded up). The map's strategy is left as it was.
    ''' </summary>
    Public Shared Function CalculateStartCompQty(ByVal route As Route) As Integer
        Dim strategy = route.RouteMap.SetupCountStrategy
        route.RouteMap.SetupCountStrategy = SetupCountStrategyEnum.Normal
        Try
            Return StartCompQty(route)
        Finally
            route.RouteMap.SetupCountStrategy = strategy
        End Try
    End Function

    ''' <summary>The route must deliver what the route above it starts with (the map's count at the top).</summary>
    Private Shared Function StartCompQty(ByVal route As Route) As Integer
        Dim outQty = If(route.Parent Is Nothing, route.RouteMap.ComponentCount, StartCompQty(route.Parent))
        If outQty <= 0 Then Return 0
        Dim opers = route.RouteOperationsDetails(outQty).Select("", "_Order")
        If opers.Length = 0 Then Return outQty
        Return CInt(Math.Ceiling(GetDbl(opers(0)("ProcessQty")) / Math.Max(GetDbl(opers(0)("MultValue")), 1)))
    End Function

#End Region

#Region "Operation definitions"

    ''' <summary>Appends the operation's raw materials (OperationDefToRawMaterial) to dt; see FillOperMaterials.</summary>
    Public Shared Sub GetOperRawMaterials(ByVal dt As DataTable, ByVal OperationID As Integer, ByVal fillSchema As Boolean)
        FillOperMaterials(dt, "OperationDefToRawMaterial", OperationID, fillSchema)
    End Sub

    ''' <summary>Appends the operation's accessory materials (OperationDefToAccMaterial) to dt; see FillOperMaterials.</summary>
    Public Shared Sub GetOperAccMaterials(ByVal dt As DataTable, ByVal OperationID As Integer, ByVal fillSchema As Boolean)
        FillOperMaterials(dt, "OperationDefToAccMaterial", OperationID, fillSchema)
    End Sub

    ''' <summary>
    ''' One row per material link: OperationDefID, MaterialCode, AlternateToMaterialCode, the material's
    ''' Description, UnitCode, Density and UnitWeight, the BarRemnant of the operation's machine group, and the
    ''' use, count and expense rate with their formulas (ComponentUse_FormulaID/_Formula, CompCount/_Formula,
    ''' ExpenseRate/_Formula). The callers evaluate the formulas.
    ''' </summary>
    Private Shared Sub FillOperMaterials(ByVal dt As DataTable, ByVal table As String, ByVal OperationID As Integer, ByVal fillSchema As Boolean)
        Dim sql = "SELECT om.OperationDefID, om.MaterialCode, om.AlternateToMaterialCode, m.Description, m.UnitCode, m.Density, m.UnitWeight, " &
                  "wug.BarRemnant, om.ComponentUse_FormulaID, f1.Text AS ComponentUse_Formula, om.CompCount, f2.Text AS CompCount_Formula, " &
                  "om.ExpenseRate, f3.Text AS ExpenseRate_Formula FROM " & table & " om " &
                  "LEFT JOIN Materials m ON m.MaterialCode=om.MaterialCode LEFT JOIN OperationDef o ON o.OperationID=om.OperationDefID " &
                  "LEFT JOIN WorkUnitGroups wug ON wug.ID=o.MachineGroupID LEFT JOIN FormulaDef f1 ON f1.ID=om.ComponentUse_FormulaID " &
                  "LEFT JOIN FormulaDef f2 ON f2.ID=om.CompCount_FormulaID LEFT JOIN FormulaDef f3 ON f3.ID=om.ExpenseRate_FormulaID " &
                  "WHERE om.OperationDefID=@PARAM0 ORDER BY om.ID"
        MSSqlHelper.GlobalMSSqlHelper.FillDataTable(dt, sql, fillSchema, OperationID)
    End Sub

    ''' <summary>Appends the operation's instruments to dt: OperationDefID, InstrumentID, InstrumentUse_FormulaID/_Formula,
    ''' AmortizationRate/_Formula.</summary>
    Public Shared Sub GetOperInstruments(ByVal dt As DataTable, ByVal OperationID As Integer, ByVal fillSchema As Boolean)
        Dim sql = "SELECT oi.OperationDefID, oi.InstrumentID, oi.InstrumentUse_FormulaID, f1.Text AS InstrumentUse_Formula, " &
                  "oi.AmortizationRate, f2.Text AS AmortizationRate_Formula FROM OperationDefToInstrument oi " &
                  "LEFT JOIN FormulaDef f1 ON f1.ID=oi.InstrumentUse_FormulaID LEFT JOIN FormulaDef f2 ON f2.ID=oi.AmortizationRate_FormulaID " &
                  "WHERE oi.OperationDefID=@PARAM0 ORDER BY oi.ID"
        MSSqlHelper.GlobalMSSqlHelper.FillDataTable(dt, sql, fillSchema, OperationID)
    End Sub

    ''' <summary>Appends the operation's measuring instruments to dt: OperationDefID, MesurmentInstrumentID,
    ''' MeasurmentInstrumentUse_FormulaID/_Formula.</summary>
    Public Shared Sub GetOperationMeasurmentInstruments(ByVal dt As DataTable, ByVal OperationID As Integer, ByVal fillSchema As Boolean)
        Dim sql = "SELECT om.OperationDefID, om.MesurmentInstrumentID, om.MeasurmentInstrumentUse_FormulaID, " &
                  "f.Text AS MeasurmentInstrumentUse_Formula FROM OperationDefToMesurmentInstruments om " &
                  "LEFT JOIN FormulaDef f ON f.ID=om.MeasurmentInstrumentUse_FormulaID WHERE om.OperationDefID=@PARAM0 ORDER BY om.ID"
        MSSqlHelper.GlobalMSSqlHelper.FillDataTable(dt, sql, fillSchema, OperationID)
    End Sub

    ''' <summary>Appends the suppliers of a cooperation operation to dt, in the order they were entered (the
    ''' callers take the first): OperationID, SupplierID, Price, Price_FormulaID, Term, Term_FormulaID.</summary>
    Public Shared Sub GetOperationSuppliers(ByVal dt As DataTable, ByVal OperationID As Integer)
        Dim sql = "SELECT s.OperationID, s.SupplierID, s.Price, s.Price_FormulaID, s.Term, s.Term_FormulaID " &
                  "FROM OperationDefToSupplier s WHERE s.OperationID=@PARAM0 ORDER BY s.ID"
        MSSqlHelper.GlobalMSSqlHelper.FillDataTable(dt, sql, False, OperationID)
    End Sub

    ''' <summary>
    ''' Appends the operation's labour to dt: OperationDefID, TimeToProcess/_Formula, TimeToSetup/_Formula, the
    ''' processing position (OperationQualificationID, ProcessPositionName) with its qualification
    ''' (ProcessQualificationID, ProcessQualificationName, ProcessPayPerSecond) and the set-up position
    ''' (SetupQualificationID, SetupPositionName) with its qualification (SetupQualificationName, SetupPayPerSecond).
    ''' </summary>
    Public Shared Sub GetOperLabor(ByVal dt As DataTable, ByVal OperationID As Integer, ByVal fillSchema As Boolean)
        Dim sql = "SELECT o.OperationID AS OperationDefID, o.TimeToProcess, f1.Text AS TimeToProcess_Formula, o.TimeToSetup, " &
                  "f2.Text AS TimeToSetup_Formula, o.OperationQualificationID, p1.PositionName AS ProcessPositionName, " &
                  "p1.QualificationID AS ProcessQualificationID, q1.QualificationName AS ProcessQualificationName, " &
                  "q1.PerSecond AS ProcessPayPerSecond, o.SetupQualificationID, p2.PositionName AS SetupPositionName, " &
                  "q2.QualificationName AS SetupQualificationName, q2.PerSecond AS SetupPayPerSecond FROM OperationDef o " &
                  "LEFT JOIN FormulaDef f1 ON f1.ID=o.TimeToProcess_FormulaID LEFT JOIN FormulaDef f2 ON f2.ID=o.TimeToSetup_FormulaID " &
                  "LEFT JOIN PositionToDepartments p1 ON p1.PositionID=o.OperationQualificationID " &
                  "LEFT JOIN QualificationPayment q1 ON q1.QualificationID=p1.QualificationID " &
                  "LEFT JOIN PositionToDepartments p2 ON p2.PositionID=o.SetupQualificationID " &
                  "LEFT JOIN QualificationPayment q2 ON q2.QualificationID=p2.QualificationID WHERE o.OperationID=@PARAM0"
        MSSqlHelper.GlobalMSSqlHelper.FillDataTable(dt, sql, fillSchema, OperationID)
    End Sub

    ''' <summary>
    ''' The rule of Route.CalcValue: a stored value wins; only a DBNull value is taken from the formula (an empty
    ''' formula gives 0). The formula may come as a DBNull field too.
    ''' </summary>
    Public Shared Function CalcValue(ByVal value As Object, ByVal formula As Object, ByVal calc As BaseFormulaCalc) As Double
        If value Is DBNull.Value AndAlso Not GetStr(formula) = "" Then Return calc.EvaluateDouble(GetStr(formula))
        Return GetDoubleOrEmpty(value)
    End Function

#End Region

#Region "Planning"

    ''' <summary>
    ''' The pieces the component's default technology (exact.fGetCompTechOperations) starts with to make Qty:
    ''' Qty is carried back from the last operation to the first as Route does under the Normal strategy (scrap
    ''' percent of the pieces rounded, plus the set-up pieces, divided by the multiplication and rounded up). With
    ''' a multiplication of 1 this is the first operation's ProcessQty. Without a technology: Qty.
    ''' </summary>
    Public Shared Function GetProcessQtyByDefaultTechnology(ByVal ComponentID As String, ByVal Qty As Double) As Integer
        Dim sql = "SELECT o.*, f1.Text AS TechnologicalScrap_Formula, f2.Text AS SetupCount_Formula, f3.Text AS Multiplication_Formula " &
                  "FROM exact.fGetCompTechOperations(@PARAM0) t JOIN OperationDef o ON o.OperationID=t.OperationID " &
                  "LEFT JOIN FormulaDef f1 ON f1.ID=o.TechnologicalScrap_FormulaID LEFT JOIN FormulaDef f2 ON f2.ID=o.SetupCount_FormulaID " &
                  "LEFT JOIN FormulaDef f3 ON f3.ID=o.Multiplication_FormulaID ORDER BY t.OrderNum DESC"
        Dim calc As New Lazy(Of BaseFormulaCalc)(Function() CompFormulaCalc(ComponentID, CInt(Math.Ceiling(Qty))))
        Dim reqQty = CInt(Math.Ceiling(Qty))
        For Each r As DataRow In MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, ComponentID).Rows
            Dim scrapCount As Integer = reqQty * (OperValue(r, "TechnologicalScrap", calc) / 100)
            Dim mult = Math.Max(CInt(OperValue(r, "Multiplication", calc)), 1)
            reqQty = CInt(Math.Ceiling((reqQty + scrapCount + CInt(OperValue(r, "SetupCount", calc))) / mult))
        Next
        Return reqQty
    End Function

    ''' <summary>An operation's value by CalcValue; the calculator is made only when a formula is to be evaluated.</summary>
    Private Shared Function OperValue(ByVal r As DataRow, ByVal column As String, ByVal calc As Lazy(Of BaseFormulaCalc)) As Double
        Dim formula = GetStr(r(column & "_Formula"))
        Return CalcValue(r(column), formula, If(r.IsNull(column) AndAlso formula <> "", calc.Value, Nothing))
    End Function

    ''' <summary>A calculator on the component's attributes, as Route makes it for its output component.</summary>
    Private Shared Function CompFormulaCalc(ByVal componentID As String, ByVal lotAmount As Integer) As BaseFormulaCalc
        Dim attrs = GetCompAttributes(componentID, False)
        Dim comp = GetComponent(componentID, False)
        Return New BaseFormulaCalc(MSSqlHelper.GlobalMSSqlHelper) With {
            .AttrData = attrs, .RootAttrData = attrs, .Value_LotAmount = lotAmount, .Value_ComponentCode = componentID,
            .Value_ComponentType = If(comp.Rows.Count > 0, GetInt(comp.Rows(0)("Type")), Integer.MinValue)}
    End Function

    ''' <summary>
    ''' The lot sizes the component is made in, {minimum, maximum} (Component.MinLotQty, MaxLotQty): no minimum
    ''' gives 1, no maximum Double.MaxValue (no limit); a maximum below the minimum is raised to it.
    ''' </summary>
    Public Shared Function GetMinMaxQty(ByVal componentID As String) As Double()
        Dim dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT MinLotQty, MaxLotQty FROM Component WHERE ID=@PARAM0", False, componentID)
        Dim min As Double = 1
        Dim max As Double = Double.MaxValue
        If dt.Rows.Count > 0 Then
            If GetDbl(dt.Rows(0)("MinLotQty")) > 0 Then min = GetDbl(dt.Rows(0)("MinLotQty"))
            If GetDbl(dt.Rows(0)("MaxLotQty")) > 0 Then max = Math.Max(GetDbl(dt.Rows(0)("MaxLotQty")), min)
        End If
        Return New Double() {min, max}
    End Function

    ''' <summary>
    ''' Splits the runs of one order (its route chain, RunNo 1 first) into lots. Every run gets the same number of
    ''' lots, as many as the run that needs most lots to stay within the maximum lot size of its component
    ''' (GetMinMaxQty); a run's quantity is shared out over its lots in whole pieces, larger parts first (250 in 3
    ''' lots: 84, 83, 83). Lot i (LotNo i) of a run takes the output of lot i of the run before it (ParentRun, the
    ''' previous route of the chain), so each lot number is one chain from the first route to the last.
    ''' </summary>
    Public Shared Sub AnalyseMfgLots2(ByVal runs As List(Of MfgRun))
        Dim maxQty = runs.ToDictionary(Function(run) run, Function(run) GetMinMaxQty(run.ComponentFinish)(1))
        Dim lotCount = Math.Max(1, runs.Select(Function(run) CInt(Math.Ceiling(run.RequiredQty() / maxQty(run)))).DefaultIfEmpty(1).Max())
        For Each run In runs.OrderBy(Function(x) x.RunNo)
            run.MfgLots.Clear()
            Dim prevLots = If(run.ParentRun Is Nothing, New List(Of MfgLot), run.ParentRun.MfgLots)
            For i = 0 To lotCount - 1
                Dim lot As New MfgLot With {.LotNo = CStr(i + 1), .LotQty = LotShare(run.RequiredQty(), lotCount, i), .MaxLotQty = maxQty(run),
                                            .Run = run, .ComponentBegin = run.ComponentBegin, .ComponentFinish = run.ComponentFinish}
                If prevLots.Count > 0 Then lot.PrevMfgLot = prevLots(Math.Min(i, prevLots.Count - 1))
                run.MfgLots.Add(lot)
            Next
        Next
    End Sub

    ''' <summary>Part i (from 0) of qty shared out over n lots in whole pieces, the larger parts first.</summary>
    Private Shared Function LotShare(ByVal qty As Double, ByVal n As Integer, ByVal i As Integer) As Double
        Dim total = CLng(Math.Ceiling(qty))
        Return (total * (i + 1) + n - 1) \ n - (total * i + n - 1) \ n
    End Function

#End Region

#Region "Cost"

    ''' <summary>
    ''' The cost of a lot made in Qty pieces. tbOpers: its operations (OperationID, Name, IsCoop, ActQty: the
    ''' good, scrap and set-up pieces of their time cards, TimeToPayPc, PerSecond, UnitPrice, and the computed
    ''' LabourCost = ActQty × TimeToPayPc × PerSecond and SupplierCost = ActQty × UnitPrice). tbMaterials and
    ''' tbSupplierComp: what its operations used (net SignQty, negative, and Amount per EntityID) of materials and
    ''' of bought-in components (Component.SupplierID set); own-made components used count as sub-parts. Stock is
    ''' valued at the UnitCost of the stock lot it was drawn from. LabourAmt sums the own operations' labour,
    ''' SupplCompAmt the cooperation operations' supplier cost and the bought-in components.
    ''' </summary>
    Public Shared Function MfgLotCost(ByVal MfgLotID As Long, ByVal Qty As Double, ByRef tbOpers As DataTable, ByRef tbMaterials As DataTable, ByRef tbSupplierComp As DataTable) As CostData
        Dim cd As New CostData With {.Qty = Qty}
        tbOpers = MfgLotOpers(MfgLotID)
        For Each r As DataRow In tbOpers.Rows
            If GetBool(r("IsCoop")) Then cd.SupplCompAmt += GetDbl(r("SupplierCost")) Else cd.LabourAmt += GetDbl(r("LabourCost"))
        Next
        Dim used = MfgLotUsedStock(MfgLotID)
        tbMaterials = New DataView(used, "Kind='Matl'", "", DataViewRowState.CurrentRows).ToTable("Materials")
        tbSupplierComp = New DataView(used, "Kind='SupplComp'", "", DataViewRowState.CurrentRows).ToTable("SupplierComp")
        cd.RawMatlAmt = GetDbl(used.Compute("Sum(Amount)", "Kind='Matl'"))
        cd.SupplCompAmt += GetDbl(used.Compute("Sum(Amount)", "Kind='SupplComp'"))
        cd.SubPartsAmt = GetDbl(used.Compute("Sum(Amount)", "Kind='SubPart'"))
        Return cd
    End Function

    ''' <summary>The lot's operations with their actual pieces and pay; the cost columns are expressions, so they
    ''' follow ActQty when MfgOrderCost adds up the lots of an order.</summary>
    Private Shared Function MfgLotOpers(ByVal MfgLotID As Long) As DataTable
        Dim sql = "SELECT o.ID, o.OperationID, d.Number, d.Name, d.IsCoop, isnull(o.TimeToPayPc,0) AS TimeToPayPc, " &
                  "isnull(o.UnitPrice,0) AS UnitPrice, isnull(q.PerSecond,0) AS PerSecond, " &
                  "isnull(exact.fActGoodQty(o.ID),0)+isnull(exact.fActScrapQty(o.ID),0)+isnull(exact.fActSetupQty(o.ID),0) AS ActQty " &
                  "FROM OperationDetail o JOIN OperationDef d ON d.OperationID=o.OperationID " &
                  "LEFT JOIN PositionToDepartments p ON p.PositionID=d.OperationQualificationID " &
                  "LEFT JOIN QualificationPayment q ON q.QualificationID=p.QualificationID WHERE o.MfgLotID=@PARAM0 ORDER BY o.OrderNum"
        Dim dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, MfgLotID)
        dt.Columns.Add("LabourCost", GetType(Double), "ActQty*TimeToPayPc*PerSecond")
        dt.Columns.Add("SupplierCost", GetType(Double), "ActQty*UnitPrice")
        Return dt
    End Function

    ''' <summary>What the lot's operations used (ManufacUsed less ManufacComp) per entity, with its Kind (Matl,
    ''' SupplComp, SubPart) and its Amount at the UnitCost of the stock lot drawn from.</summary>
    Private Shared Function MfgLotUsedStock(ByVal MfgLotID As Long) As DataTable
        Dim sql = "SELECT i.EntityID, i.EntityType, sum(i.SignQty) AS SignQty, -sum(i.SignQty*isnull(lm.UnitCost,0)) AS Amount, " &
                  "CASE WHEN i.EntityType<>'Comp' THEN 'Matl' WHEN isnull(c.SupplierID,0)<>0 THEN 'SupplComp' ELSE 'SubPart' END AS Kind " &
                  "FROM InventoryOperations i JOIN OperationDetail o ON o.ID=i.OperationDetailID " &
                  "LEFT JOIN InventoryOperations s ON s.ID=i.SourceOperID " &
                  "LEFT JOIN LotMaster lm ON lm.LotMasterID=isnull(i.LotMasterID, s.LotMasterID) " &
                  "LEFT JOIN Component c ON c.ID=i.EntityID AND i.EntityType='Comp' " &
                  "WHERE o.MfgLotID=@PARAM0 AND i.OperationCode IN ('ManufacUsed','ManufacComp') " &
                  "GROUP BY i.EntityID, i.EntityType, c.SupplierID"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, MfgLotID)
    End Function

#End Region

End Class
