' Models one alternative way of producing a component as a node in a route tree owned by a
' RouteMap, and computes that route's quantities, times and resources. The constructor loads the
' route definition and then walks its operation graph through Operations, InitOperationList and
' ProccessCurrentOper. Each branch in the graph spawns a sibling clone, and a finished 'M' route
' creates child routes for its input components through GetRoutes, so building one route
' recursively builds everything below it. Most data (input components, operations, operation
' details, resource tables and the formula calculator) is loaded on first access and cached in
' fields. CalcOperationDetails visits operations in descending _Order and turns a required output
' quantity into per-operation process quantities and times, evaluating formulas with the
' FormulaCalc of the route that owns each row. Option Compare Text makes string comparisons such
' as the route type check against "M" case-insensitive.
Option Compare Text
Imports RKbaseCommon
Imports RKbaseCommon.MSSqlHelper
Public Class Route
    ''' <summary>
    ''' Shared counter for ID: each constructor takes the current value and then increments it, so
    ''' IDs rise in creation order across all routes, clones included.
    ''' </summary>
    Public Shared NextID As Integer = 0

    ''' <summary>
    ''' Raised by the ComponentCount setter only after the operation details have been recalculated
    ''' for the new quantity.
    ''' </summary>
    Public Event ComponentCountChanged As EventHandler

    Private mComponentID As String
    Private mRouteID As Integer
    Private mRouteData As DataTable
    ''' <summary>
    ''' Nothing for a top-level route, which is then held in mMap.Routes instead of a parent's
    ''' Routes.
    ''' </summary>
    Private mParent As Route
    Private mMap As RouteMap
    ''' <summary>
    ''' Children of this route: routes built by GetRoutes for its input components, plus surviving
    ''' branch clones that those children add here through their Parent.
    ''' </summary>
    Private mRoutes As List(Of Route)
    ''' <summary>
    ''' Input component IDs, filled lazily by InComponents and reloaded whenever the list is empty.
    ''' </summary>
    Private mInComponents As List(Of String)
    Private mInComponentsData As DataTable
    Private mOutComponentsData As DataTable

    ''' <summary>
    ''' Operation IDs in the order the graph walk reached them; position + 1 becomes the _Order
    ''' column in OperationsData.
    ''' </summary>
    Private mOperations As List(Of Integer)
    Private mOperationsData As DataTable
    ''' <summary>
    ''' Snapshot copy of OperationsData taken right after the first load.
    ''' </summary>
    Private mRouteOperationsData As DataTable
    Private mOperationDetails As DataTable
    ''' <summary>
    ''' Lot quantity; CalcOperationDetails overwrites it with the quantity needed before the first
    ''' operation.
    ''' </summary>
    Private mComponentCount As Integer

    Private mFormulaCalc As BaseFormulaCalc

    Private dtRawMaterials As DataTable
    Private dtLabor As DataTable
    Private dtAccMaterials As DataTable
    Private dtMachines As DataTable
    Private dtInstruments As DataTable
    Private dtMeasurmentInstruments As DataTable
    Private dtSuppliers As DataTable
    Private dtRouteStructure As DataTable
    ''' <summary>
    ''' Cached table of calculated details for every row CollectOperations returns for this route;
    ''' replaced by the ComponentCount setter.
    ''' </summary>
    Private dtOperationDetails As DataTable

    Private mMultipleDetails As Boolean = False
    ''' <summary>
    ''' Integer.MaxValue means the definition has no RouteOrder; the RouteOrder getter reports it as
    ''' 0.
    ''' </summary>
    Private mRouteOrder As Integer = Integer.MaxValue
    Private mRouteType As String
    Private mOperartionCounter As Integer
    ''' <summary>
    ''' Route definition IDs inherited from the parent plus this route's own incompatible routes;
    ''' handed to GetOutputRoutes when child routes are searched.
    ''' </summary>
    Private mIncompatibleRoutes As List(Of Integer)
    Private mOperationsCollected As Boolean = False
    Private mUseRoute As Boolean = False

    Private mStartComponentCount As Nullable(Of Integer)
    Private mLevel As Integer

    Public ID As Integer
    ''' <summary>
    ''' Stays True until ProccessCurrentOper reaches an end operation (Type 1); Detach sets it back
    ''' to True.
    ''' </summary>
    Public IsDead As Boolean = True
    Private mRank As Integer
    ''' <summary>
    ''' -1 marks OperationsRank as not yet computed.
    ''' </summary>
    Private mOperationsRank As Integer = -1

    ''' <summary>
    ''' Extra output component IDs mapped to their CostPct; filled only for routes with
    ''' MultipleDetails.
    ''' </summary>
    Private mAdditionalOutComponentIDs As Dictionary(Of String, Double)

    ' Constructor used to create clone of existing parent route
    Private Sub New(ByVal route As Route, ByVal addToParent As Boolean)
        ' Clone constructor: copies the source route into a new node with its own ID. DataTables
        ' are duplicated with Copy and lists are new List instances, but the Route objects inside
        ' mRoutes are the same instances. Fields not copied here (IsDead, FormulaCalc, cached
        ' resource tables, operation rank, additional outputs) start at their defaults, so a clone
        ' begins dead and recalculates lazily.
        ID = NextID
        NextID = NextID + 1

        mComponentID = route.mComponentID
        mRouteID = route.mRouteID
        mLevel = route.Level
        If route.mRouteData Is Nothing Then
            mRouteData = Nothing
        Else
            mRouteData = route.mRouteData.Copy
        End If
        mParent = route.mParent
        mIncompatibleRoutes = New List(Of Integer)(route.mIncompatibleRoutes)
        mRank = route.Rank
        mMap = route.mMap
        ' With addToParent True the clone registers itself next to the source, in the parent's
        ' Routes or the map's Routes. InitOperationList passes False and adds the clone itself
        ' only if it survives its branch.
        If addToParent = True Then
            If Not route.mParent Is Nothing Then
                route.mParent.Routes.Add(Me)
            Else
                route.mMap.Routes.Add(Me)
            End If
        End If

        mRoutes = New List(Of Route)(route.mRoutes)
        mInComponents = New List(Of String)(route.InComponents)
        If route.mInComponentsData Is Nothing Then
            mInComponentsData = Nothing
        Else
            mInComponentsData = route.mInComponentsData.Copy
        End If

        If route.mOutComponentsData Is Nothing Then
            mOutComponentsData = Nothing
        Else
            mOutComponentsData = route.mOutComponentsData.Copy
        End If
        mOperations = New List(Of Integer)(route.mOperations)

        If route.mOperationsData Is Nothing Then
            mOperationsData = Nothing
        Else
            mOperationsData = route.mOperationsData.Copy
        End If

        If route.mOperationDetails Is Nothing Then
            mOperationDetails = Nothing
        Else
            mOperationDetails = route.mOperationDetails.Copy
        End If

        mComponentCount = route.mComponentCount
        mRouteOrder = route.mRouteOrder
        mRouteType = route.mRouteType
        mMultipleDetails = route.mMultipleDetails
    End Sub

    ''' <summary>
    ''' Loads the definition row and immediately walks the operation graph, which may add sibling
    ''' clones to the parent or map and, for 'M' routes, construct child routes recursively.
    ''' GetRoute must return at least one row, since Rank, RouteOrder, RouteType and MultipleDetails
    ''' are all read from row 0.
    ''' </summary>
    Public Sub New(ByVal componentID As String, ByVal routeID As Integer, ByVal parent As Route, ByVal map As RouteMap)
        ID = NextID
        NextID = NextID + 1

        mRouteID = routeID

        mRouteData = CommonDAL.GetRoute(mRouteID)
        mComponentID = componentID
        mRoutes = New List(Of Route)
        mParent = parent
        mMap = map
        Rank = CommonRes.GetInt(mRouteData.Rows(0)("Rank"))
        ' A child starts from all of its parent's incompatible routes and adds its own, so an
        ' exclusion made anywhere above stays in force below. A top-level route keeps the default
        ' Level 0.
        If Not parent Is Nothing Then
            mIncompatibleRoutes = New List(Of Integer)(parent.mIncompatibleRoutes)
            mLevel = parent.Level + 1
        Else
            mIncompatibleRoutes = New List(Of Integer)
        End If
        For Each dr As DataRow In CommonDAL.GetIncomatibleRoutes(routeID).Rows
            mIncompatibleRoutes.Add(dr("RouteDefID"))
        Next
        ' A missing RouteOrder is stored as the MaxValue sentinel rather than 0.
        If mRouteData.Rows(0).IsNull("RouteOrder") Then
            mRouteOrder = Integer.MaxValue
        Else
            mRouteOrder = CommonRes.GetInt(mRouteData.Rows(0)("RouteOrder"))
        End If
        mRouteType = mRouteData.Rows(0)("RouteType").ToString
        mMultipleDetails = CommonRes.GetBool(mRouteData.Rows(0)("MultipleDetails"))
        ' Must run last: walking the graph reads mRouteType, mRouteOrder, mIncompatibleRoutes,
        ' mRouteData and mMap, which are all set above.
        Operations()
    End Sub



    ''' <summary>
    ''' FolderName runs a database query on each call while route data is present, so ToString does
    ''' as well.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return FolderName
    End Function

    Public Property RouteOrder As Integer
        Get
            ' Hides the MaxValue sentinel from callers; internally the raw value is still passed
            ' to GetOutputRoutes.
            If mRouteOrder < Integer.MaxValue Then
                Return mRouteOrder
            End If
            Return 0
        End Get
        Set(ByVal value As Integer)
            mRouteOrder = value
        End Set
    End Property

    Public ReadOnly Property StartComponentText As String
        Get
            ' For 'M' routes shows the first loaded input component ID, or a resource text when
            ' there is none; other route types show a resource text. Reading InComponentsData can
            ' trigger queries and the operation details calculation.
            If Type = "M" Then
                If InComponentsData.Rows.Count > 0 Then
                    Return InComponentsData.Rows(0)("ID")
                End If
                Return My.Resources.CustCommon.strMatl2
            End If
            Return My.Resources.CustCommon.strAssembly
        End Get
    End Property

    Public ReadOnly Property StartComponentID As String
        Get
            ' Same choice as StartComponentText, but with an empty string wherever that property
            ' falls back to a resource text.
            If Type = "M" Then
                If InComponentsData.Rows.Count > 0 Then
                    Return InComponentsData.Rows(0)("ID")
                End If
                Return ""
            Else
                Return ""
            End If
        End Get
    End Property


    Public ReadOnly Property RoutesCount As Integer
        Get
            ' Ancestors plus this route; e.g. a route two levels below a top-level route has two
            ' ancestors, giving 3.
            Return ParentRoutes.Count + 1
        End Get
    End Property

    Public Property Level As Integer
        Get
            Return mLevel
        End Get
        Set(Value As Integer)
            mLevel = Value
        End Set
    End Property

    Public Property OperationsCollected As Boolean
        Get
            Return mOperationsCollected
        End Get
        Set(ByVal value As Boolean)
            mOperationsCollected = value
        End Set
    End Property

    Public ReadOnly Property Type As String
        Get
            Return Me.mRouteType
        End Get
    End Property
    Public ReadOnly Property IncompatibleRoutes As List(Of Integer)
        Get
            Return mIncompatibleRoutes
        End Get
    End Property
    Public ReadOnly Property Parent() As Route
        Get
            Return mParent
        End Get
    End Property
    Public ReadOnly Property RouteMap() As RouteMap
        Get
            Return mMap
        End Get
    End Property
    Public ReadOnly Property Routes() As List(Of Route)
        Get
            Return mRoutes
        End Get
    End Property
    Public ReadOnly Property RouteID As Integer
        Get
            Return mRouteID
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return CType(mRouteData.Rows(0)("Name"), String)
        End Get
    End Property
    Public ReadOnly Property FullName() As String
        Get
            ' Own name first, then the ancestors: "Cut" under "Weld" under "Assemble" gives "Cut
            ' -> Weld -> Assemble".
            If Not Parent Is Nothing Then
                Return Name & " -> " & Parent.FullName
            Else
                Return Name
            End If
        End Get
    End Property
    Public ReadOnly Property FolderName() As String
        Get
            ' Not cached: every call queries RouteDefFolder by this route's FolderID. It falls
            ' back to FullName only when there is no definition row.
            If Not mRouteData Is Nothing AndAlso mRouteData.Rows.Count > 0 Then
                Return GlobalMSSqlHelper.ExecuteScalar("SELECT FolderName FROM RouteDefFolder WHERE FolderID=@PARAM0", mRouteData.Rows(0)("FolderID"))
            Else
                Return FullName
            End If
        End Get
    End Property

    Public Property Rank As Integer
        Get
            Return mRank
        End Get
        Set(ByVal Value As Integer)
            mRank = Value
        End Set
    End Property

    ''' <summary>
    ''' Sums Rank over every row of OperationsDetails, which covers all collected operations and not
    ''' only this route's, and caches the total. Later recalculation of the details does not refresh
    ''' it.
    ''' </summary>
    Public ReadOnly Property OperationsRank
        Get
            If mOperationsRank = -1 Then
                mOperationsRank = 0
                For Each dr As DataRow In OperationsDetails.Rows
                    mOperationsRank += CommonRes.GetInt(dr("Rank"))
                Next
            End If
            Return mOperationsRank
        End Get
    End Property

    Public ReadOnly Property TotalRoutesRank As Integer
        Get
            ' Sum of Rank from this route up to the root.
            Dim Result As Integer = 0
            Dim r As Route = Me
            While Not r Is Nothing
                Result += r.Rank
                r = r.Parent
            End While
            Return Result
        End Get
    End Property

    Public ReadOnly Property TotalOperationsRanks As Integer
        Get
            ' Same upward walk as TotalRoutesRank, but it forces each ancestor's OperationsDetails
            ' to be computed.
            Dim Result As Integer = 0
            Dim r As Route = Me
            While Not r Is Nothing
                Result += r.OperationsRank
                r = r.Parent
            End While
            Return Result
        End Get
    End Property

    Public ReadOnly Property FullRank As String
        Get
            Return String.Format("{0}.{1}.{2}.{3}", Level + 1, RouteOrder, TotalRoutesRank, TotalOperationsRanks)
        End Get
    End Property


    Public ReadOnly Property DescendantRoutes As List(Of Route)
        Get
            ' Depth-first pre-order: each child is followed by all of its descendants before the
            ' next child. The list is rebuilt on every call.
            Dim Result As New List(Of Route)
            For Each r As Route In Routes
                Result.Add(r)
                Result.AddRange(r.DescendantRoutes)
            Next
            Return Result
        End Get
    End Property
    Public ReadOnly Property FolderID As Integer
        Get
            Return CommonRes.GetInt(mRouteData.Rows(0)("FolderID"))
        End Get
    End Property
    Public ReadOnly Property ParentRoutes As List(Of Route)
        Get
            ' Nearest parent first, root last; empty for a top-level route.
            Dim Result As New List(Of Route)
            If Parent Is Nothing Then Return Result
            Result.Add(Parent)
            Result.AddRange(Parent.ParentRoutes)
            Return Result
        End Get
    End Property
    Public ReadOnly Property HashCode As String
        Get
            ' Key made of each route ID with its operation IDs in _Order, walking to the root. For
            ' example, route 12 with operations 4 then 7 under route 3 with operation 1 gives
            ' "12(4,7),3(1)", and a route without operations gives "12()".
            Dim Result As String = ""
            Dim Comma As String = ""
            Result &= RouteID & "("
            For Each dr As DataRow In OperationsData.Select("", "_Order")
                Result &= Comma & dr("OperationID").ToString
                Comma = ","
            Next
            Result &= ")"
            If Not Parent Is Nothing Then
                Result &= "," & Parent.HashCode
            End If
            Return Result
        End Get
    End Property

    Public ReadOnly Property InComponents() As List(Of String)
        Get
            ' An empty list also triggers a reload, so a route that has no inputs repeats these
            ' queries on every access.
            If mInComponents Is Nothing OrElse mInComponents.Count = 0 Then
                Dim UseProductCodes As New List(Of String)
                mInComponents = New List(Of String)
                ' 'M' routes take their inputs from the RouteDef2InComponent definitions. Other
                ' routes use the ComponentStructure children of mComponentID.
                If mRouteType = "M" Then
                    Dim sSQL As String
                    Dim dtComponent As DataTable
                    Dim dt As DataTable

                    sSQL = "SELECT r2c.*, c.*,f.Text,eg.ID as EntityGroupID " &
                           "FROM RouteDef2InComponent r2c " &
                           "JOIN Component c ON c.ID=r2c.ComponentID " &
                           "LEFT JOIN FormulaDef f on f.ID=r2c.Filter_FormulaID  " &
                           "LEFT JOIN EntityGroup eg on eg.ComponentID=r2c.ComponentID " &
                           "WHERE RouteDefID=@PARAM0 "
                    dt = GlobalMSSqlHelper.LoadDataTable(sSQL, True, mRouteID)
                    For Each drInComp2Route As DataRow In dt.Rows
                        dtComponent = CommonDAL.GetComponent(CType(drInComp2Route("ComponentID"), String), False)
                        ' Definitions that point to a missing component are skipped.
                        If dtComponent.Rows.Count = 0 Then Continue For
                        ' A component whose Type is neither 0 nor 2 is resolved to one concrete
                        ' component: through its entity group when one is linked, otherwise by
                        ' class match with the definition's filter formula. The resolver may
                        ' return Nothing, which is added as is.
                        If Not (CommonRes.GetInt(dtComponent.Rows(0)("Type")) = 0 OrElse
                            CommonRes.GetInt(dtComponent.Rows(0)("Type")) = 2) Then
                            If CommonRes.GetInt(drInComp2Route("EntityGroupID")) <> 0 Then
                                mInComponents.Add(BestMatchInEntityGroup(CommonRes.GetInt(drInComp2Route("EntityGroupID"))))
                            Else
                                mInComponents.Add(BestMatchInGroup(drInComp2Route("ComponentID").ToString, drInComp2Route("Text").ToString))
                            End If
                        Else
                            ' Type 0 and 2 components are concrete candidates, collected here and
                            ' reduced to a single entry after the loop.
                            UseProductCodes.Add(CType(drInComp2Route("ComponentID"), String))
                        End If
                    Next
                    ' All concrete candidates together contribute one input chosen by BestMatch;
                    ' e.g. three concrete definitions add one ID, not three.
                    If UseProductCodes.Count > 0 Then
                        mInComponents.Add(BestMatch(UseProductCodes))
                    End If
                Else
                    Dim sSQL As String
                    Dim dt As DataTable

                    sSQL = "SELECT ChildID FROM ComponentStructure WHERE ParentID=@PARAM0"
                    dt = GlobalMSSqlHelper.LoadDataTable(sSQL, False, mComponentID)
                    For Each dr As DataRow In dt.Rows
                        mInComponents.Add(CType(dr("ChildID"), String))
                    Next
                End If
            End If
            Return mInComponents
        End Get
    End Property
    Public ReadOnly Property InComponentsData() As DataTable
        Get
            If mInComponentsData Is Nothing Then
                Dim sSQL As String
                Dim s As String = String.Empty
                Dim s1 As String = String.Empty
                Dim sqlParams As New List(Of Object)
                mInComponentsData = New DataTable("InComponents")

                ' mRouteID occupies @PARAM0, which this query does not reference, so the IN
                ' placeholders start at @PARAM1; two inputs give "ID in (@PARAM1, @PARAM2)".
                sqlParams.Add(mRouteID)
                For Each InCom As String In InComponents
                    s &= String.Format("{0}@PARAM{1}", s1, sqlParams.Count)
                    ' Nothing entries, which unresolved group inputs can produce, are sent as an
                    ' empty string.
                    sqlParams.Add(If(InCom, ""))
                    s1 = ", "
                Next
                ' With no inputs, an empty table without columns is cached and returned, so later
                ' calls never get the ComponentCount column.
                If String.IsNullOrEmpty(s) Then Return mInComponentsData
                sSQL = "SELECT * FROM Component where ID in (" & s & ")"
                GlobalMSSqlHelper.FillDataTable(mInComponentsData, sSQL, False, sqlParams.ToArray)
                mInComponentsData.Columns.Add("ComponentCount", GetType(Integer))
                For Each dr As DataRow In mInComponentsData.Rows
                    ' Per input: structure quantity of this input in the output component times
                    ' ProcessQty of the first OperationsDetails row; e.g. quantity 2 and
                    ' ProcessQty 50 give 100. Reading OperationsDetails here can start the full
                    ' operation calculation.
                    dr("ComponentCount") = CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar("SELECT sum(Quantity) * @PARAM2 FROM ComponentStructure WHERE ParentID=@PARAM0 AND ChildID=@PARAM1", OutComponentID, dr("ID"), OperationsDetails.Rows(0)("ProcessQty")))
                Next
            End If
            Return mInComponentsData
        End Get
    End Property
    Public ReadOnly Property OutComponentsData() As DataTable
        Get
            ' Loaded once from the Component row for mComponentID and renamed so it can be told
            ' apart from InComponents.
            If mOutComponentsData Is Nothing Then
                Dim sSQL As String
                sSQL = "SELECT * FROM Component WHERE ID=@PARAM0"
                mOutComponentsData = GlobalMSSqlHelper.LoadDataTable(sSQL, False, mComponentID)
                mOutComponentsData.TableName = "OutComponents"
            End If
            Return mOutComponentsData
        End Get
    End Property
    Public ReadOnly Property OutComponentID() As String
        Get
            Return mComponentID
        End Get
    End Property

    Public ReadOnly Property AdditionalOutComponentIDs As Dictionary(Of String, Double)
        Get
            ' Built once; routes without MultipleDetails always get an empty dictionary.
            If mAdditionalOutComponentIDs Is Nothing Then
                mAdditionalOutComponentIDs = New Dictionary(Of String, Double)
                If mMultipleDetails Then
                    Dim sSQL As String
                    Dim dt As DataTable
                    Dim BestMatch As String

                    sSQL = "SELECT c.Type, r2o.*, f.Text FROM RouteDef2OutComponent r2o " & "JOIN Component c ON c.ID=r2o.ComponentID " & "LEFT JOIN FormulaDef f ON f.ID = r2o.Filter_FormulaID " & "WHERE RouteDefID=@PARAM0"

                    dt = GlobalMSSqlHelper.LoadDataTable(sSQL, False, mRouteID)
                    For Each dr As DataRow In dt.Rows
                        ' Non-concrete types are resolved by class match with the definition's
                        ' filter. Unresolved results and results equal to the main output are
                        ' skipped.
                        If Not (CommonRes.GetInt(dr("Type")) = 0 OrElse CommonRes.GetInt(dr("Type")) = 2) Then
                            BestMatch = BestMatchInGroup(dr("ComponentID").ToString, dr("Text").ToString)
                            If Not BestMatch Is Nothing AndAlso Not BestMatch = OutComponentID Then mAdditionalOutComponentIDs.Add(BestMatch, CommonRes.GetDbl(dr("CostPct")))
                        Else
                            ' Concrete components are used directly unless they are the main
                            ' output. A component that appears twice makes Dictionary.Add throw.
                            If Not CommonRes.GetStr(dr("ComponentID")) = OutComponentID Then mAdditionalOutComponentIDs.Add(CType(dr("ComponentID"), String), CommonRes.GetDbl(dr("CostPct")))
                        End If
                    Next
                End If
            End If
            Return mAdditionalOutComponentIDs
        End Get
    End Property

    Public Function Operations() As List(Of Integer)
        ' Only the first call walks the graph, starting from the operation that RM_Operations
        ' returns. Clones copy mOperations, so they never restart the walk.
        If mOperations Is Nothing Then
            mOperations = New List(Of Integer)
            Dim sSQL = "EXEC RM_Operations @PARAM0"
            Me.InitOperationList(CInt(GlobalMSSqlHelper.ExecuteScalar(sSQL, RouteID)))
        End If
        Return mOperations
    End Function

    Public Sub InitOperationList(ByVal currentOperation As Integer)
        ' Rows after the first are alternative branches. Each gets a clone carrying the operations
        ' gathered so far, follows its own branch, and joins this route's parent or the map only
        ' if it reaches an end operation. This route then continues with row 0. Example: after
        ' operation A the graph offers B and C, giving this route A,B… and a sibling A,C…. With no
        ' rows the walk just stops.
        Dim dt As DataTable = CommonDAL.GetNextOperations(RouteID, currentOperation)
        If dt.Rows.Count > 0 Then
            ' Clones are made before row 0 is processed, so they do not inherit operations added
            ' along the first branch.
            For i As Integer = 1 To dt.Rows.Count - 1
                Dim r As New Route(Me, False)
                r.ProccessCurrentOper(dt.Rows(i))
                If Not r.IsDead Then
                    If (Not Parent Is Nothing) Then
                        Parent.Routes.Add(r)
                    Else
                        RouteMap.Routes.Add(r)
                    End If
                End If
            Next
            ProccessCurrentOper(dt.Rows(0))
        End If
    End Sub

    Public Sub ProccessCurrentOper(ByVal dr As DataRow)
        ' A non-empty condition formula that evaluates False detaches and kills the route. For a
        ' clone not yet added anywhere this only sets IsDead, which InitOperationList then checks.
        If Not dr.IsNull("FormulaText") AndAlso Not dr("FormulaText").ToString = "" AndAlso Not FormulaCalc.EvaluateBool(dr("FormulaText")) Then
            Detach()
            Exit Sub
        End If
        ' Type 0 is a real operation: it is recorded and the walk follows its successor.
        If CommonRes.GetInt(dr("Type")) = 0 Then
            mOperations.Add(CommonRes.GetInt(dr("OperationID")))
            InitOperationList(CommonRes.GetInt(dr("RouteDefOper2ID")))
        End If
        ' Type 2 is followed without recording an operation.
        If CommonRes.GetInt(dr("Type")) = 2 Then
            InitOperationList(CommonRes.GetInt(dr("RouteDefOper2ID")))
        End If
        ' Type 1 ends the walk and makes the route live. 'M' routes then build child routes for
        ' their inputs, while other routes only fill the InComponents cache.
        If CommonRes.GetInt(dr("Type")) = 1 Then
            IsDead = False
            If mRouteType = "M" Then
                GetRoutes()
            Else
                Dim lst As List(Of String) = Me.InComponents
            End If
        End If
    End Sub

    Public Sub ClearDeadRoutes()
        Dim i As Integer
        ' Removes dead children and recurses into the survivors. The index steps back after a
        ' removal so the element that slides into position i is still checked.
        While i < Routes.Count
            If Routes(i).IsDead Then
                Routes.Remove(Routes(i))
                i = i - 1
            Else
                Routes(i).ClearDeadRoutes()
            End If
            i = i + 1
        End While
    End Sub

    Public Sub Detach()
        If Not Parent Is Nothing Then
            ' List.Remove simply returns False when the route is not in the list, as happens for
            ' clones that were never added.
            Parent.Routes.Remove(Me)
        Else
            RouteMap.Routes.Remove(Me)
        End If
        IsDead = True
    End Sub

    Public ReadOnly Property OperationsData As DataTable
        Get
            ' Loads the OperationDef rows for this route's operations with their formula texts and
            ' qualifications, plus Rank and IsOptional from this route's link table. Every row is
            ' stamped with route ID, name and level.
            If mOperationsData Is Nothing Then
                Dim sSQLOpers As String

                Dim s As String = ""
                Dim Comma As String = ""

                For Each oper As Integer In Operations()
                    s = s & Comma & CStr(oper)
                    Comma = ","
                Next
                ' An empty operation list becomes "-1" so the IN clause stays well-formed and
                ' returns no rows.
                If String.IsNullOrEmpty(s) Then s = "-1"
                sSQLOpers = "select @PARAM0 as RouteID, @PARAM1 as RouteName, @PARAM2 as Level, o.*, f1.Text as Eod_Formula, f2.Text as TimeToProcess_Formula, " & " f3.Text as TimeToSetup_Formula , f4.Text as SetupCount_Formula, f5.Text as TechnologicalScrap_Formula, " & "f6.Text as PayableTime_Formula, f7.Text as Multiplication_Formula," & "q1.QualificationID as OperationQualification, q2.QualificationID as SetupQualification," & " 0 as _Order, r2o.Rank, r2o.IsOptional from OperationDef o left join FormulaDef f1 on o.Eod_FormulaID=f1.ID left" & " join FormulaDef f2 on o.TimeToProcess_FormulaID=f2.ID left join FormulaDef f3 on o.TimeToSetup_FormulaID=f3.ID left join FormulaDef f4 on " & "o.SetupCount_FormulaID=f4.ID left join FormulaDef f5 on o.TechnologicalScrap_FormulaID=f5.ID left join FormulaDef f6 on" & " o.PayableTime_FormulaID=f6.ID left join FormulaDef f7 on o.Multiplication_FormulaID=f7.ID left join PositionToDepartments as q1" & " on o.OperationQualificationID=q1.PositionID left join PositionToDepartments as q2 on o.SetupQualificationID=q2.PositionID left" & " join RouteDefToOperDef r2o on r2o.RouteDefID=@PARAM0 and r2o.OperDefID=o.OperationID where o.OperationID in (" & s & ")order by o.Number"
                mOperationsData = GlobalMSSqlHelper.LoadDataTable(sSQLOpers, False, RouteID, Name, Level)
                For Each dr As DataRow In mOperationsData.Rows
                    ' _Order is the 1-based position in walk order (the third operation reached
                    ' gets 3), while the query itself sorts by o.Number.
                    dr("_Order") = Operations.IndexOf(CInt(dr("OperationID"))) + 1
                Next
                ' RouteOperationsData keeps this untouched copy, taken only at first load.
                mRouteOperationsData = mOperationsData.Copy
            End If
            Return mOperationsData
        End Get
    End Property
    Public ReadOnly Property RouteOperationsData As DataTable
        Get
            Return mRouteOperationsData
        End Get
    End Property


    Public Property ComponentCount() As Integer
        Get
            Return mComponentCount
        End Get
        Set(ByVal value As Integer)
            mComponentCount = value
            If Not FormulaCalc Is Nothing Then
                FormulaCalc.Value_LotAmount = value
            End If
            ' Recalculates all operation details for the new quantity. CalcOperationDetails ends
            ' by replacing mComponentCount with the quantity needed before the first operation, so
            ' afterwards the getter no longer returns the value just set.
            dtOperationDetails = CalcOperationDetails(True, value)
            RaiseEvent ComponentCountChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public ReadOnly Property StartComponentCount As Integer
        Get
            ' ProcessQty of the first row of the map's operation table for this route divided by
            ' its MultValue, rounded up; e.g. 101 and 4 give 26.
            Return CInt(Math.Ceiling(CDbl(RouteMap.Operations(Me).Rows(0)("ProcessQty")) / CDbl(RouteMap.Operations(Me).Rows(0)("MultValue"))))
        End Get
    End Property

    Public Function CalcStartCompCountByDefaultStrategy() As Integer
        Return CommonDAL.CalculateStartCompQty(Me)
    End Function

    Public Property FormulaCalc As BaseFormulaCalc
        Get
            ' Built on first use from this component's attributes, the map root component's
            ' attributes (with additional attributes when the setting is on), the current lot
            ' amount and the component type. Later callers overwrite Value_LotAmount, so its value
            ' depends on whoever set it last.
            If mFormulaCalc Is Nothing Then
                Dim tblAttrs As DataTable
                Dim tblRootAttrs As DataTable
                Dim tblCompData As DataTable

                If CommonRes.SettingBool("RouteMap_UseAdditionalAttributes") Then
                    tblAttrs = CommonDAL.GetCompAttributesWithAdditional(mComponentID, False)
                    tblRootAttrs = CommonDAL.GetCompAttributesWithAdditional(RouteMap.ComponentID, False)
                Else
                    tblAttrs = CommonDAL.GetCompAttributes(mComponentID, False)
                    tblRootAttrs = CommonDAL.GetCompAttributes(RouteMap.ComponentID, False)
                End If
                tblCompData = CommonDAL.GetComponent(mComponentID, False)

                mFormulaCalc = New BaseFormulaCalc(GlobalMSSqlHelper)
                mFormulaCalc.AttrData = tblAttrs
                mFormulaCalc.Value_LotAmount = mComponentCount
                mFormulaCalc.Value_ComponentCode = mComponentID
                If tblCompData.Rows.Count > 0 Then
                    mFormulaCalc.Value_ComponentType = CommonRes.GetInt(tblCompData.Rows(0)("Type"))
                End If
                mFormulaCalc.RootAttrData = tblRootAttrs
            End If
            Return mFormulaCalc
        End Get
        Set(ByVal value As BaseFormulaCalc)
            mFormulaCalc = value
        End Set
    End Property

    Private Sub GetRoutes()
        Dim dt As DataTable
        ' For each input component, fetches candidate routes that output it and adds as a child
        ' each one whose filter formula is empty or true for that component's attributes. The
        ' child's constructor walks its own operations, so the tree grows recursively from here.
        Dim fc As New BaseFormulaCalc(GlobalMSSqlHelper)
        Dim r As Route
        Dim ids As New Generic.List(Of Integer)

        For Each InCom As String In InComponents
            ' ids holds this route's and its ancestors' definition IDs. Because it is declared
            ' outside the loop, entries added for earlier inputs remain in it.
            r = mParent
            ids.Add(mRouteID)
            Do While Not r Is Nothing
                ids.Add(r.mRouteID)
                r = r.mParent
            Loop

            ' The folder restriction is passed only when the map uses simple routing; otherwise 0
            ' is sent.
            dt = CommonDAL.GetOutputRoutes(InCom, mRouteOrder, ids, mIncompatibleRoutes, IIf(mMap.SimpleRouting, mRouteData.Rows(0)("FolderID"), 0))
            fc.AttrData = CommonDAL.GetCompAttributes(InCom, False)
            For Each drRouteTo As DataRow In dt.Rows
                ' The empty-Text check comes first, so routes without a formula are added without
                ' evaluating anything.
                If drRouteTo("Text").ToString = "" OrElse fc.EvaluateBool(drRouteTo("Text")) Then
                    Me.mRoutes.Add(New Route(InCom, drRouteTo("RouteDefID"), Me, mMap))
                End If
            Next
        Next
    End Sub

    Private Function BestMatch(ByVal components As Generic.List(Of String)) As String
        ' Scores each candidate by how many attribute/value pairs of mComponentID it also carries
        ' and returns the highest. Only a strictly higher score replaces the choice, so ties keep
        ' the earliest candidate, and with no matches at all the first candidate is returned.
        ' Example: A 2, B 3, C 3 gives B.
        Dim dtBase As DataTable = CommonDAL.GetCompAttributes(mComponentID, False)
        Dim dt As DataTable
        Dim matches As Integer
        Dim max_matches As Integer
        Dim max_index As Integer
        Dim i As Integer

        For Each OutComponentID As String In components
            dt = CommonDAL.GetCompAttributes(OutComponentID, False)
            matches = 0
            For Each dr As DataRow In dtBase.Rows
                If dt.Select("AttrID='" & dr("AttrID") & "' AND Value='" & dr("Value") & "'").Length > 0 Then
                    matches += 1
                End If
            Next
            If matches > max_matches Then
                max_matches = matches
                max_index = i
            End If
            i += 1
        Next
        Return components(max_index)
    End Function

    ''' <summary>
    ''' Counters shared by all routes: the number of BestMatchInGroup calls and their total elapsed
    ''' milliseconds, updated in its Finally block.
    ''' </summary>
    Public Shared BestMatchInGroupCount As Integer
    Public Shared BestMatchInGroupTime As Integer
    Private Function BestMatchInGroup(ByVal groupID As String, Optional ByVal filter As String = "") As String
        Dim StartTime = Date.Now
        Try

            ' Finds a concrete component in the class groupID that carries the same values as
            ' mComponentID for every attribute that qualifies. It returns Nothing when no
            ' component fits or when any exception is caught.
            Dim dtBase As DataTable = CommonDAL.GetCompAttributes(mComponentID, False)
            Dim dtAllAttrs As DataTable

            Dim q As New CompatFormulaCalc(GlobalMSSqlHelper)
            Dim par As DataTable = New DataTable
            par.Columns.Add("AttrID")
            par.Columns.Add("Value")

            dtAllAttrs = CommonDAL.GetAllClassAttributes(groupID)
            ' The sort must list the same columns, in the same order, as the key array given to
            ' Find: AttrID, then Value.
            dtAllAttrs.DefaultView.Sort = "AttrID,Value"

            Dim WHERE0 As String
            Dim JOIN As String = ""
            Dim and_ As String = ""
            Dim sqlParams As New List(Of Object)
            sqlParams.Add(groupID)

            Dim cntr As Integer = 1
            ' An attribute adds a JOIN only if it is not in DontMatch, its pair exists among the
            ' class attributes, and the filter holds when evaluated on that single attribute.
            ' @PARAM0 is the group; the first accepted attribute uses @PARAM1/@PARAM2, the second
            ' @PARAM3/@PARAM4.
            For Each dr As DataRow In dtBase.Rows
                Dim foundRows(1) As Object

                foundRows(0) = dr("AttrID")
                foundRows(1) = dr("Value")

                par.Rows.Clear()
                par.Rows.Add(foundRows(0), foundRows(1))
                q.AttrData = par

                If Not Me.RouteMap.DontMatch.Contains(CStr(foundRows(0))) AndAlso dtAllAttrs.DefaultView.Find(foundRows) >= 0 AndAlso (filter = "" OrElse q.EvaluateBool(filter)) Then
                    JOIN = JOIN & "JOIN ComponentAttr ca" & cntr & " ON ca" & cntr & ".ComponentID=c.ID"
                    JOIN &= " and  ca" & cntr & ".AttrID=@PARAM" & sqlParams.Count _
                            & " and ca" & cntr & ".Value=@PARAM" & (sqlParams.Count + 1) & " "
                    sqlParams.Add(dr("AttrID").ToString)
                    sqlParams.Add(dr("Value").ToString)
                    JOIN &= " and ca" & cntr & ".ClassID=@PARAM0 " & vbCrLf
                    and_ = " and"
                    cntr += 1
                End If
            Next

            ' Only concrete types 0 and 2 in the class are candidates, and only when the version
            ' check function returns 1.
            WHERE0 = " where (c.Type=0 or c.Type=2) and c.ClassID=@PARAM0 AND exact.fCheckComponentVersion(c.[ID])=1"

            Dim sSQL As String
            Dim dt As DataTable
            sSQL = "SELECT c.ID, c.Name, c.Description, c.Type FROM Component c " & JOIN & WHERE0
            dt = GlobalMSSqlHelper.LoadDataTable(sSQL, False, sqlParams.ToArray)

            ' Without a filter the first row wins. With a filter, the first candidate whose full
            ' attribute set satisfies it wins; otherwise execution falls through and Nothing is
            ' returned.
            If filter = "" Then
                If dt.Rows.Count > 0 Then
                    Return CType(dt.Rows(0)("ID"), String)
                End If
            Else
                For Each dr As DataRow In dt.Rows
                    q.AttrData = CommonDAL.GetCompAttributes(CType(dr("ID"), String), False)
                    If q.EvaluateBool(filter) Then
                        Return CType(dr("ID"), String)
                    End If
                Next
            End If
        Catch ex As Exception

        Finally
            ' Finally runs on every path, including the early Returns, so each call is counted and
            ' timed.
            BestMatchInGroupCount += 1
            BestMatchInGroupTime += (Date.Now - StartTime).TotalMilliseconds
        End Try
    End Function

    Private Function BestMatchInEntityGroup(ByVal entityGroupID As Integer, Optional ByVal filter As String = "") As String

        ' Candidates are members of the entity group that share mComponentID's class, excluding
        ' mComponentID itself. The winner shares the most values on attributes with MatchBy=1.
        ' Because max starts at 0 and only a larger count replaces the choice, a candidate needs
        ' at least one match and ties keep the first one.
        Dim q As New CompatFormulaCalc(GlobalMSSqlHelper)
        Dim sSQL As String
        Dim dtComp As DataTable
        Dim foundComp As New List(Of String)
        Dim foundFiltredComp As New List(Of String)
        Dim cntr As Integer
        Dim max As Integer

        sSQL = "SELECT f.ComponentID,c.ClassID FROM dbo.EntityGroupComponents(@PARAM0,NULL) f " & vbCrLf &
               "JOIN Component c ON c.ID=f.ComponentID " & vbCrLf &
               "JOIN Component c0 ON c0.ClassID=c.ClassID WHERE c0.ID=@PARAM1 AND c.ID<>@PARAM1"
        dtComp = GlobalMSSqlHelper.LoadDataTable(sSQL, False, entityGroupID, mComponentID)


        sSQL = "SELECT count(*) from ComponentAttr ca1 " &
               "JOIN ComponentAttr ca2 ON ca1.AttrID=ca2.AttrID AND ca1.Value=ca2.Value " & vbCrLf &
               "JOIN Attributes a ON ca1.AttrID=a.ID WHERE ca1.ComponentID=@PARAM0 AND ca2.ComponentID=@PARAM1 AND a.MatchBy=1"
        For Each drComp As DataRow In dtComp.Rows
            cntr = CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar(sSQL, mComponentID, drComp("ComponentID")))
            If cntr > max Then
                foundComp.Clear()
                foundComp.Add(drComp("ComponentID"))
                max = cntr
            End If
        Next
        If foundComp.Count = 0 Then
            Return Nothing
        End If
        ' Without a filter the chosen candidate is returned. A warning message box is shown first
        ' if more than one candidate remains.
        If filter = "" Then
            If foundComp.Count > 1 Then MsgBox(String.Format("Маршрутът за изделие {0} връща повече от едно входно изделие.", mComponentID), MsgBoxStyle.Exclamation, "DraroVo")
            Return foundComp(0)
        End If
        ' With a filter, the chosen candidate is tested against its own attributes; if it fails,
        ' Nothing is returned.
        For Each s As String In foundComp
            q.AttrData = CommonDAL.GetCompAttributes(s, False)
            If q.EvaluateBool(filter) Then foundFiltredComp.Add(s)
        Next

        If foundFiltredComp.Count = 0 Then
            Return Nothing
        End If

        If foundFiltredComp.Count > 1 Then MsgBox(String.Format("Маршрутът за изделие {0} връща повече от едно входно изделие!", mComponentID), MsgBoxStyle.Exclamation, "DraroVo")
        Return foundComp(0)

    End Function

    Public ReadOnly Property OperationsDetails() As DataTable
        Get
            ' First access seeds mComponentCount from the map's ComponentCount and calculates all
            ' operations. CalcOperationDetails then replaces mComponentCount with the starting
            ' quantity.
            If dtOperationDetails Is Nothing Then
                Dim oneComponentMinutes As Double = 1
                mComponentCount = Me.RouteMap.ComponentCount
                dtOperationDetails = CalcOperationDetails(True, mComponentCount)
            End If
            Return dtOperationDetails
        End Get
    End Property

    Public Function MultAfter() As Integer
        ' MultAfter of the last row of this route's own details, taken in table order, not _Order
        ' order.
        Return RouteOperationsDetails(0).Rows(RouteOperationsDetails(0).Rows.Count - 1)("MultAfter")
    End Function

    Public Function RouteOperationsDetails(Optional CompCount As Integer = 0) As DataTable
        Dim dvDet As DataView

        ' A positive CompCount gives a fresh calculation limited to this route that leaves the
        ' cache and mComponentCount untouched. Otherwise the cached full table is filtered by
        ' RouteID, and ToTable returns a copy, so edits to the result do not reach the cache.
        If CompCount > 0 Then
            Return CalcOperationDetails(False, CompCount, False)
        Else
            If dtOperationDetails Is Nothing Then
                If mComponentCount = 0 Then mComponentCount = RouteMap.ComponentCount
                dtOperationDetails = CalcOperationDetails(True, RouteMap.ComponentCount)
            End If
            dvDet = New DataView(dtOperationDetails, "RouteID='" & RouteID & "'", "", DataViewRowState.CurrentRows)
            Return dvDet.ToTable
        End If
    End Function

    Private Function CalcOperationDetails(ByVal allOperations As Boolean, ByVal reqQty As Integer, Optional SetComponentCount As Boolean = True) As DataTable
        ' Computes process data for the operations CollectOperations returns, starting from reqQty
        ' finished pieces. The output quantity of each operation becomes the required quantity of
        ' the one before it, and each row gets its eod, times, scrap, quantities, inspection count
        ' and multiplication.
        If Not FormulaCalc Is Nothing Then
            FormulaCalc.Value_LotAmount = reqQty
        End If
        Dim OTK_Count As Integer
        Dim dt As DataTable
        Dim dv As DataView
        Dim eod As Integer
        Dim processQty As Integer
        Dim requiredQty As Integer
        Dim technologicalScrap As Double
        Dim technologicalScrapCount As Integer
        Dim SetupCount As Integer
        Dim multValue As Integer
        Dim timeToSetup As Double
        Dim processTime As Double
        Dim totalTime As Double
        Dim timeToProcess As Double
        Dim timeToPay As Double
        Dim usePayableTime As Boolean
        Dim r As Route
        Dim d As Double

        ' allOperations keeps every collected row; otherwise only the rows whose RouteID is this
        ' route are calculated.
        If allOperations Then
            dt = Me.RouteMap.CollectOperations(Me, 0)
        Else
            Dim dv2 As DataView
            Dim dt2 As DataTable

            dt2 = Me.RouteMap.CollectOperations(Me, 0)
            dv2 = dt2.DefaultView
            dv2.RowFilter = "RouteID='" & RouteID & "'"
            dt = dv2.ToTable
        End If
        dt.Columns.Add("TotalTime", GetType(Double))
        dt.Columns.Add("ProcessTime", GetType(Double))
        dt.Columns.Add("TechnologicalScrapCount", GetType(Integer))
        dt.Columns.Add("ProcessQty", GetType(Integer))
        dt.Columns.Add("RequiredQty", GetType(Integer))
        dt.Columns.Add("MultValue", GetType(Integer))
        dt.Columns.Add("TimeToPay", GetType(Double))
        dt.Columns.Add("MultAfter", GetType(Double))
        dt.Columns.Add("WorkCenter_WorkLoad", GetType(Double))
        dt.Columns.Add("WorkCenter_StoppedCoeff", GetType(Double))

        ' Descending _Order means the last operation is processed first, so the quantity flows
        ' backward toward the start of the route.
        dv = New DataView(dt, "", "_Order Desc", DataViewRowState.CurrentRows)
        For Each dr As DataRowView In dv
            ' Each row's formulas run in the FormulaCalc of the route that owns it, either this
            ' route or an ancestor matched by RouteID. r is reused while consecutive rows share a
            ' RouteID.
            If r Is Nothing OrElse Not r.RouteID = CommonRes.GetInt(dr("RouteID")) Then
                If CommonRes.GetInt(dr("RouteID")) = RouteID Then
                    r = Me
                Else
                    r = Nothing
                    For Each _r As Route In ParentRoutes
                        If _r.RouteID = CommonRes.GetInt(dr("RouteID")) Then
                            r = _r
                            Exit For
                        End If
                    Next
                End If
            End If
            eod = CInt(r.CalcValue(dr("Eod"), dr("Eod_Formula").ToString))
            ' Eod and multiplication are clamped to at least 1, which keeps the divisions below
            ' from dividing by zero.
            If eod <= 0 Then eod = 1

            multValue = CInt(r.CalcValue(dr("Multiplication"), dr("Multiplication_Formula").ToString))
            If multValue <= 0 Then multValue = 1

            usePayableTime = CommonRes.GetBool(dr("UseProcessAsPayableTime"))

            timeToProcess = r.CalcValue(dr("TimeToProcess"), dr("TimeToProcess_Formula").ToString)
            If usePayableTime Then
                timeToPay = timeToProcess
            Else
                timeToPay = r.CalcValue(dr("PayableTime"), dr("PayableTime_Formula").ToString)
            End If

            timeToSetup = r.CalcValue(dr("TimeToSetup"), dr("TimeToSetup_Formula").ToString)

            SetupCount = CInt(r.CalcValue(dr("SetupCount"), dr("SetupCount_Formula").ToString))

            technologicalScrap = r.CalcValue(dr("TechnologicalScrap"), dr("TechnologicalScrap_Formula").ToString)

            requiredQty = reqQty

            ' Example: reqQty 100, 5% scrap gives 5 scrap pieces; with 2 setups (Normal),
            ' processQty is 107. With eod 10 and 0.5 per piece, processTime =
            ' Ceiling(105/10)*0.5*10 = 55, and a setup time of 1 gives totalTime 60 + 55 = 115.
            technologicalScrapCount = requiredQty * (technologicalScrap / 100)
            processQty = requiredQty + technologicalScrapCount + SetupCountCorrected(SetupCount)
            processTime = Math.Ceiling((processQty - SetupCountCorrected(SetupCount)) / eod) * timeToProcess * eod

            totalTime = timeToSetup * 60 + processTime
            OTK_Count = CalcOTK(requiredQty, CommonRes.GetInt(dr("OTK_Count")), CommonRes.GetInt(dr("OTK_Percent")), CommonRes.GetInt(dr("OTK_MinCount")))
            ' Becomes the required quantity of the previous operation: in the example above,
            ' multValue 4 gives Ceiling(107/4) = 27.
            reqQty = Math.Ceiling((technologicalScrapCount + requiredQty + SetupCountCorrected(SetupCount)) / multValue)

            ' Zero and negative results are stored as DBNull; MultValue is written directly
            ' because it is always at least 1.
            dr("Eod") = PositiveNumberToDBValue(eod)
            dr("TimeToSetup") = PositiveNumberToDBValue(timeToSetup)
            dr("TimeToProcess") = PositiveNumberToDBValue(timeToProcess)
            dr("SetupCount") = PositiveNumberToDBValue(SetupCount)
            dr("TechnologicalScrap") = PositiveNumberToDBValue(technologicalScrap)
            dr("TimeToPay") = PositiveNumberToDBValue(timeToPay)
            dr("ProcessTime") = PositiveNumberToDBValue(processTime)
            dr("TotalTime") = PositiveNumberToDBValue(totalTime)
            dr("TechnologicalScrapCount") = PositiveNumberToDBValue(technologicalScrapCount)
            dr("RequiredQty") = PositiveNumberToDBValue(requiredQty)
            dr("ProcessQty") = PositiveNumberToDBValue(processQty)
            dr("OTK_Count") = PositiveNumberToDBValue(OTK_Count)
            dr("MultValue") = multValue
        Next
        ' After the loop reqQty is the quantity needed before the first visited operation, which
        ' becomes the route's ComponentCount.
        If SetComponentCount Then
            mComponentCount = reqQty
        End If

        ' MultAfter is the product of the MultValues of the rows visited before this row: with
        ' values 2 then 3, the rows get 1, 2 and then 6.
        d = 1
        For i As Integer = 0 To dv.Count - 1
            With dv(i)
                .Item("MultAfter") = d
                d *= .Item("MultValue")
            End With
        Next

        Return dt
    End Function

    Private Function SetupCountCorrected(ByVal SetupCount As Integer)
        ' Example for 5 setups: Normal 5, Optimistic Round(2.5)=2, Risky 1, Zero 0. Optimistic
        ' turns 1 setup into Max(Round(0.5), 1) = 1, and an unlisted strategy keeps the original
        ' count.
        Select Case RouteMap.SetupCountStrategy
            Case CommonDAL.SetupCountStrategyEnum.Normal
                Return SetupCount
            Case CommonDAL.SetupCountStrategyEnum.Optimistic
                Return IIf(SetupCount <= 0, 0, Math.Max(Math.Round(SetupCount / 2), 1))
            Case CommonDAL.SetupCountStrategyEnum.Risky
                Return IIf(SetupCount > 0, 1, 0)
            Case CommonDAL.SetupCountStrategyEnum.Zero
                Return 0
        End Select
        Return SetupCount
    End Function

    Private Function PositiveNumberToDBValue(ByVal value As Double)
        ' Maps zero and negative values to DBNull so they show as empty cells.
        If value <= 0 Then Return DBNull.Value
        Return value
    End Function

    Public ReadOnly Property RawMaterials As DataTable
        Get
            ' Loaded operation by operation, each after SetOperationParams sets that operation's
            ' lot amount. The detail formulas in CalcMaterialDetails run after the loop, so they
            ' see the lot amount of the last operation in the list.
            If dtRawMaterials Is Nothing Then
                dtRawMaterials = New DataTable("RawMaterials")
                For Each OperationID As Integer In Operations()
                    SetOperationParams(OperationID)
                    CommonDAL.GetOperRawMaterials(dtRawMaterials, OperationID, False)
                Next
                dtRawMaterials.Columns.Add("Use", GetType(Boolean))
                CalcMaterialDetails(dtRawMaterials)
            End If
            Return dtRawMaterials
        End Get
    End Property

    Public ReadOnly Property Labor As DataTable
        Get
            ' Same per-operation loading as RawMaterials, followed by formula fill-in for missing
            ' labor times.
            If dtLabor Is Nothing Then
                dtLabor = New DataTable("Labor")
                For Each OperationID As Integer In Operations()
                    SetOperationParams(OperationID)
                    CommonDAL.GetOperLabor(dtLabor, OperationID, False)
                Next
                CalcLaborDetails(dtLabor)
            End If
            Return dtLabor
        End Get
    End Property

    Public ReadOnly Property AccMaterials As DataTable
        Get
            ' Same loading pattern as RawMaterials, with a Use column decided by each row's
            ' condition formula.
            If dtAccMaterials Is Nothing Then
                dtAccMaterials = New DataTable("AccMaterials")
                For Each OperationID As Integer In Operations()
                    SetOperationParams(OperationID)
                    CommonDAL.GetOperAccMaterials(dtAccMaterials, OperationID, False)
                Next
                dtAccMaterials.Columns.Add("Use", GetType(Boolean))
                CalcMaterialDetails(dtAccMaterials)
            End If
            Return dtAccMaterials
        End Get
    End Property

    Public ReadOnly Property Machines As DataTable
        Get
            ' Collects every work unit of each operation's machine group; no formulas are
            ' evaluated for these rows.
            If dtMachines Is Nothing Then
                dtMachines = New DataTable("Machines")
                For Each OperationID As Integer In Operations()
                    SetOperationParams(OperationID)
                    GetOperMachines(dtMachines, OperationID)
                Next
            End If
            Return dtMachines
        End Get
    End Property

    Private Sub GetOperMachines(ByVal dt As DataTable, ByVal operationID As Integer)
        ' Appends to the given table, so rows for all operations accumulate in one table.
        Dim sSQL As String = "SELECT od.OperationID, wu.*, d.DepartmentName FROM OperationDef od " & "JOIN WorkUnitGroups wug ON wug.ID=od.MachineGroupID " & "JOIN WorkUnit2Group w2g on w2g.GroupID=wug.ID " & "JOIN WorkUnits wu on wu.WorkUnitsID=w2g.WorkUnitsID " & "JOIN Departments d on d.DepartmentID=wug.DepartmentID " & "WHERE od.OperationID=@PARAM0"
        GlobalMSSqlHelper.FillDataTable(dt, sSQL, False, operationID)
    End Sub

    Public ReadOnly Property Instruments As DataTable
        Get
            ' Adds Use and Amortization columns, which CalcInstrumentsDetails fills after all
            ' operations are loaded.
            If dtInstruments Is Nothing Then
                dtInstruments = New DataTable("Instruments")
                For Each OperationID As Integer In Operations()
                    SetOperationParams(OperationID)
                    CommonDAL.GetOperInstruments(dtInstruments, OperationID, False)
                Next
                dtInstruments.Columns.Add("Use", GetType(Boolean))
                dtInstruments.Columns.Add("Amortization", GetType(Double))
                CalcInstrumentsDetails(dtInstruments)
            End If
            Return dtInstruments
        End Get
    End Property


    Public ReadOnly Property MeasurmentInstruments As DataTable
        Get
            ' Adds a Use column that is decided by each instrument's condition formula.
            If dtMeasurmentInstruments Is Nothing Then
                dtMeasurmentInstruments = New DataTable("MeasurmentInstruments")
                For Each OperationID As Integer In Operations()
                    SetOperationParams(OperationID)
                    CommonDAL.GetOperationMeasurmentInstruments(dtMeasurmentInstruments, OperationID, False)
                Next
                dtMeasurmentInstruments.Columns.Add("Use", GetType(Boolean))
                CalcMeasuementInstrumentsDetails(dtMeasurmentInstruments)
            End If
            Return dtMeasurmentInstruments
        End Get
    End Property


    Public ReadOnly Property Suppliers As DataTable
        Get
            ' Missing prices and terms are filled from formulas after all operations are loaded.
            If dtSuppliers Is Nothing Then
                dtSuppliers = New DataTable("Suppliers")
                For Each OperationID As Integer In Operations()
                    SetOperationParams(OperationID)
                    CommonDAL.GetOperationSuppliers(dtSuppliers, OperationID)
                Next
                CalcSupplierDetails(dtSuppliers)
            End If
            Return dtSuppliers
        End Get
    End Property
    Private Sub SetOperationParams(ByVal operationID As Integer)
        Dim drOperDets() As DataRow
        ' When the operation has no detail row, the lot amount keeps its previous value.
        drOperDets = OperationsDetails.Select("OperationID=" & operationID)

        If drOperDets.Length > 0 Then
            FormulaCalc.Value_LotAmount = CommonRes.GetInt(drOperDets(0)("ProcessQty"))
        End If
    End Sub


    Private Sub CalcSupplierDetails(ByVal dt As DataTable)
        For Each dr As DataRow In dt.Rows
            ' Fills Price and Term only when they are empty and a formula is linked. The linked
            ' formula must exist, since its text is read from row 0.
            If dr.IsNull("Price") AndAlso Not dr.IsNull("Price_FormulaID") Then
                dr("Price") = FormulaCalc.EvaluateDouble(CommonDAL.GetFormula(CType(dr("Price_FormulaID"), Integer), False).Rows(0)("Text").ToString)
            End If
            If dr.IsNull("Term") AndAlso Not dr.IsNull("Term_FormulaID") Then
                dr("Term") = FormulaCalc.EvaluateDouble(CommonDAL.GetFormula(CType(dr("Term_FormulaID"), Integer), False).Rows(0)("Text").ToString)
            End If
        Next
    End Sub
    Private Sub CalcMaterialDetails(ByVal dt As DataTable)
        For Each dr As DataRow In dt.Rows
            ' Loads the row's material values into the formula context before evaluating, so the
            ' formulas for Use, CompCount and ExpenseRate see this material.
            FormulaCalc.Value_MaterialID = dr("MaterialCode").ToString
            FormulaCalc.Value_Density = CommonRes.GetDbl(dr("Density"))

            FormulaCalc.Value_MaterialDimensions = dr("Density").ToString
            FormulaCalc.Value_MaterialUnitWeight = CommonRes.GetDbl(dr("UnitWeight"))
            FormulaCalc.Value_MaterialUnitCode = dr("UnitCode").ToString
            If dr.Table.Columns.Contains("BarRemnant") Then FormulaCalc.Value_WorkUnitGroupBarRemnant = CommonRes.GetDbl(dr("BarRemnant"))
            ' Use is True when no condition formula is linked or when it evaluates True.
            If dr.IsNull("ComponentUse_FormulaID") OrElse
                    FormulaCalc.EvaluateBool(dr("ComponentUse_Formula").ToString) Then
                dr("Use") = True
            Else
                dr("Use") = False
            End If
            ' Explicit values win; a formula fills the value only when it is empty.
            If dr.IsNull("CompCount") AndAlso Not dr.IsNull("CompCount_Formula") Then
                dr("CompCount") = FormulaCalc.EvaluateDouble(dr("CompCount_Formula").ToString)
            End If
            If dr.IsNull("ExpenseRate") AndAlso Not dr.IsNull("ExpenseRate_Formula") Then
                dr("ExpenseRate") = FormulaCalc.EvaluateDouble(dr("ExpenseRate_Formula").ToString)
            End If
        Next
    End Sub
    Private Sub CalcLaborDetails(ByVal dt As DataTable)
        For Each dr As DataRow In dt.Rows
            ' Explicit times win; formulas fill only empty times.
            If dr.IsNull("TimeToProcess") AndAlso Not dr.IsNull("TimeToProcess_Formula") Then
                dr("TimeToProcess") = FormulaCalc.EvaluateDouble(dr("TimeToProcess_Formula").ToString)
            End If

            If dr.IsNull("TimeToSetup") AndAlso Not dr.IsNull("TimeToSetup_Formula") Then
                dr("TimeToSetup") = FormulaCalc.EvaluateDouble(dr("TimeToSetup_Formula").ToString)
            End If
        Next
    End Sub
    Private Sub CalcInstrumentsDetails(ByVal dt As DataTable)
        For Each dr As DataRow In dt.Rows
            ' Use is True when no condition formula is linked or when it evaluates True.
            If dr.IsNull("InstrumentUse_FormulaID") OrElse
                    FormulaCalc.EvaluateBool(dr("InstrumentUse_Formula").ToString) Then
                dr("Use") = True
            Else
                dr("Use") = False
            End If

            ' Amortization takes the explicit rate, or the formula result when the rate is DBNull.
            dr("Amortization") = CalcValue(dr("AmortizationRate"), dr("AmortizationRate_Formula").ToString)
        Next
    End Sub
    Private Sub CalcMeasuementInstrumentsDetails(ByVal dt As DataTable)
        For Each dr As DataRow In dt.Rows
            ' Use is True when no condition formula is linked or when it evaluates True.
            If dr.IsNull("MeasurmentInstrumentUse_FormulaID") OrElse
                    FormulaCalc.EvaluateBool(dr("MeasurmentInstrumentUse_Formula").ToString) Then
                dr("Use") = True
            Else
                dr("Use") = False
            End If

        Next
    End Sub

    Private Function CalcOTK(ByVal batch As Integer, ByVal count As Integer, ByVal percent As Integer, ByVal min As Integer) As Integer
        ' A fixed count takes precedence, capped at the batch size. Otherwise a percentage is used
        ' with a floor of Max(min, 1): batch 200, 5% and min 3 give Max(10, 3) = 10. All three at
        ' or below zero means no inspection.
        If count <= 0 And percent <= 0 And min <= 0 Then Return 0
        If count > 0 Then
            Return CInt(Math.Min(batch, count))
        Else
            Return CInt(Math.Max(batch * percent / 100, Math.Max(min, 1)))
        End If
    End Function

    Public Function CalcValue(ByVal value As Object, ByVal formula As String) As Double
        ' A stored value wins; only DBNull with a non-empty formula is evaluated, in this route's
        ' FormulaCalc.
        If value Is DBNull.Value AndAlso Not formula = "" Then
            Return FormulaCalc.EvaluateDouble(formula)
        Else
            Return CommonRes.GetDoubleOrEmpty(value)
        End If
    End Function

    Public Function RequiredQty() As Integer

        ' Takes the RequiredQty of this route's highest _Order row, the last operation, which is
        ' the quantity the route must deliver.
        Dim max As Integer = RouteOperationsDetails(0).Compute("Max(_Order)", "")
        Dim s1 As Integer = CommonRes.GetInt(RouteOperationsDetails(0).Select("_Order=" & max.ToString)(0)("RequiredQty"))
        Return s1

    End Function

    Public Test As Integer
End Class
