' Builds and queries a tree of production routes for one component. Init loads the root routes,
' keeps those whose formula text is empty or evaluates true against the component's attributes,
' and drops dead routes at every level. Lookups walk the flattened tree in DescendantRoutes. Each
' resource query starts at a chosen route and merges its table with those of its ancestors up to
' the root, and run and operation collection climb the same Parent links. Option Compare Text
' makes every string "=" here case-insensitive, including the HashCode match in FindRoute.
Option Compare Text
Option Strict Off
Option Explicit On

Imports CommonDAL
Imports RKbaseCommon.CommonRes
Imports CustCommon.CommonDAL
Imports RKbaseCommon.MSSqlHelper
Public Class RouteMap
    ''' <summary>
    ''' Raised only by the ComponentCount setter, after every route has already received the new
    ''' count.
    ''' </summary>
    Public Event OnComponentCountChanged As EventHandler
    Private mComponentID As String
    ''' <summary>
    ''' Holds only the top-level routes; deeper routes are reached through each Route's own Routes
    ''' list.
    ''' </summary>
    Private mRoutes As List(Of Route)
    Private mComponentCount As Integer
    Private mParentComponentID As Integer?
    Private mRootComponentID As Integer?
    Private mSOHeaderID As Integer
    Private mSOReleaseID As String
    ''' <summary>
    ''' Filled by InitMatchByList and exposed read-only as DontMatch.
    ''' </summary>
    Private mMatchByList As List(Of String)
    Private mOrderComponentID As Integer
    Private mSelectedRoute As Route
    Private mMaxRouteCount As Integer
    Private mMinRouteCount As Integer
    Private mSetupCountStrategy As SetupCountStrategyEnum
    Public Property SetupCountStrategy As SetupCountStrategyEnum
        Get
            Return mSetupCountStrategy
        End Get
        Set(value As SetupCountStrategyEnum)
            mSetupCountStrategy = value
        End Set
    End Property

    ''' <summary>
    ''' Zoznam trás
    ''' </summary>
    Public ReadOnly Property Routes As List(Of Route)
        Get
            Return mRoutes
        End Get
    End Property
    ReadOnly Property ComponentID As String
        Get
            Return mComponentID
        End Get
    End Property

    Property ParentComponentID As Integer?
        Get
            Return mParentComponentID
        End Get
        Set(value As Integer?)
            mParentComponentID = value
        End Set
    End Property


    'Kod najzákladnejšieho rodiča
    Property RootComponentID As Integer?
        Get
            Return mRootComponentID
        End Get
        Set(value As Integer?)
            mRootComponentID = value
        End Set
    End Property

    Property OrderComponentID As Integer
        Get
            Return mOrderComponentID
        End Get
        Set(value As Integer)
            mOrderComponentID = value
        End Set
    End Property

    Property SOHeaderID As Integer
        Get
            Return mSOHeaderID
        End Get
        Set(value As Integer)
            mSOHeaderID = value
        End Set
    End Property


    Property SOReleaseID As String
        Get
            Return mSOReleaseID
        End Get
        Set(value As String)
            mSOReleaseID = value
        End Set
    End Property

    'pocet komponent komp
    Property ComponentCount As Integer
        Get
            Return mComponentCount
        End Get
        Set(value As Integer)
            ' Routes are updated before the field and the event, so handlers already see the new
            ' count on every route; DescendantRoutes builds a fresh list on each access.
            For Each route As Route In DescendantRoutes
                route.ComponentCount = value
            Next
            mComponentCount = value
            RaiseEvent OnComponentCountChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public ReadOnly Property DontMatch As List(Of String)
        Get
            Return mMatchByList
        End Get
    End Property

    ''' <summary>
    ''' Depth-first pre-order listing, rebuilt on every call: each root is followed by whatever its
    ''' DescendantRoutes returns. For example, root A with child A1 and root B gives A, A1, B.
    ''' </summary>
    Public ReadOnly Property DescendantRoutes As List(Of Route)
        Get
            Dim result As New List(Of Route)
            For Each route As Route In Routes
                result.Add(route)
                result.AddRange(route.DescendantRoutes)
            Next route
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Leaf routes only, meaning descendants with no child routes, in the same order as
    ''' DescendantRoutes.
    ''' </summary>
    Public ReadOnly Property BaseRoutes As List(Of Route)
        Get
            Dim result As New List(Of Route)
            For Each route As Route In DescendantRoutes
                If route.Routes.Count = 0 Then
                    result.Add(route)
                End If
            Next route
            Return result
        End Get
    End Property

    Public Property SimpleRouting As Boolean = False

    Public Sub New(ByVal componentID As String, componentCount As Integer)
        Init(componentID, componentCount)
    End Sub

    Public Sub New(componentID As String, componentCount As Integer, simpleRouting As Boolean)
        ' Set before Init so the flag already holds while Init builds routes, each of which is
        ' handed this map.
        Me.SimpleRouting = simpleRouting
        Init(componentID, componentCount)
    End Sub

    Private Sub Init(componentID As String, componentCount As Integer)
        Dim dt As DataTable
        Dim obj As Route
        ' Evaluates each route's formula text against the component's attributes loaded just
        ' below.
        Dim calc As BaseFormulaCalc = New BaseFormulaCalc(GlobalMSSqlHelper)

        InitMatchByList()

        If SettingBool("RouteMap_UseAdditionalAttributes") Then
            calc.AttrData = GetCompAttributesWithAdditional(componentID, False) 'Atributy používateľa zadané na obrazovke Príprava výroby použité vo vzorcoch
        Else
            calc.AttrData = GetCompAttributes(componentID, False) 'Atributy používateľa zadané na obrazovke Príprava výroby použité vo vzorcoch
        End If

        mComponentCount = componentCount
        mComponentID = componentID
        dt = GetOutputRoutes(mComponentID, Integer.MaxValue, Nothing, Nothing, 0) 'Vątvy s koreąom v komponente ID
        ' Shared counter on Route; resetting it here restarts numbering for the routes this map
        ' creates.
        Route.NextID = 0 'Inicializácia poradového čísla
        mRoutes = New List(Of Route)
        For Each dr As DataRow In dt.Rows
            ' An empty formula text makes the route unconditional. Otherwise the formula must
            ' evaluate true or the route is skipped.
            If dr("Text").ToString() = "" OrElse calc.EvaluateBool(dr("Text")) Then 'Textové vyjadrenie vzorca použitého vo vetve
                obj = New Route(Me.mComponentID, CInt(dr("RouteDefID")), Nothing, Me) 'Tvorba prvého záznamu
                ' Dead routes are dropped at root level here. Deeper levels are pruned by
                ' ClearDeadRoutes only after all roots exist.
                If Not obj.IsDead Then mRoutes.Add(obj)
            End If
        Next dr

        For Each route As Route In Routes
            route.ClearDeadRoutes()
        Next
    End Sub

    ''' <summary>
    ''' Linear search over the flattened tree. Returns the first match in pre-order, or Nothing when
    ''' no hash matches.
    ''' </summary>
    Public Function FindRoute(hashCode As String) As Route
        For Each route As Route In DescendantRoutes
            If route.HashCode = hashCode Then
                Return route
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches by hash, so the result can be a different instance from the argument; a Nothing
    ''' argument throws on the HashCode access.
    ''' </summary>
    Public Function FindRoute(route As Route) As Route
        Return FindRoute(route.HashCode)
    End Function

    ''' <summary>
    ''' Every resource query follows the same pattern: an empty named table absorbs the start
    ''' route's table, then its parent's, and so on up to the root. DataTable.Merge takes its schema
    ''' from the first merged table.
    ''' </summary>
    Public Function MeasurmentInstruments(startRoute As Route) As DataTable
        Dim dtMeasurmentInstruments As New DataTable("MeasurmentInstruments")
        CollectMeasurmentInstruments(startRoute, dtMeasurmentInstruments)
        Return dtMeasurmentInstruments
    End Function


    ''' <summary>
    ''' Recursion stops at the root, where Parent is Nothing; depth equals the route's distance from
    ''' the root.
    ''' </summary>
    Private Sub CollectMeasurmentInstruments(route As Route, dtMeasurmentInstruments As DataTable)
        dtMeasurmentInstruments.Merge(route.MeasurmentInstruments)
        If route.Parent IsNot Nothing Then
            CollectMeasurmentInstruments(route.Parent, dtMeasurmentInstruments)
        End If
    End Sub

    Public Function RawMaterials(startRoute As Route) As DataTable
        Dim dtRawMaterials As New DataTable("RawMaterials")
        CollectRawMaterials(startRoute, dtRawMaterials)
        Return dtRawMaterials
    End Function
    Private Sub CollectRawMaterials(route As Route, dtRawMaterials As DataTable)
        dtRawMaterials.Merge(route.RawMaterials)
        If route.Parent IsNot Nothing Then
            CollectRawMaterials(route.Parent, dtRawMaterials)
        End If
    End Sub

    Public Function Labor(startRoute As Route) As DataTable
        Dim dtLabor As New DataTable("Labor")
        CollectLabor(startRoute, dtLabor)
        Return dtLabor
    End Function
    Private Sub CollectLabor(route As Route, dtLabor As DataTable)
        dtLabor.Merge(route.Labor)
        If route.Parent IsNot Nothing Then
            CollectLabor(route.Parent, dtLabor)
        End If
    End Sub

    Public Function AccMaterials(startRoute As Route) As DataTable
        Dim dtAccMaterials As New DataTable("AccMaterials")
        CollectAccMaterials(startRoute, dtAccMaterials)
        Return dtAccMaterials
    End Function

    Private Sub CollectAccMaterials(route As Route, dtAccMaterials As DataTable)
        dtAccMaterials.Merge(route.AccMaterials)
        If route.Parent IsNot Nothing Then
            CollectAccMaterials(route.Parent, dtAccMaterials)
        End If
    End Sub


    Public Function Machines(startRoute As Route) As DataTable
        Dim dtMachines As New DataTable("Machines")
        ColectMachines(startRoute, dtMachines)
        Return dtMachines
    End Function
    Private Sub ColectMachines(route As Route, dtMachines As DataTable)
        dtMachines.Merge(route.Machines)
        If route.Parent IsNot Nothing Then
            ColectMachines(route.Parent, dtMachines)
        End If
    End Sub

    Public Function Instruments(startRoute As Route) As DataTable
        Dim dtInstruments As New DataTable("Instruments")
        CollectInstruments(startRoute, dtInstruments)
        Return dtInstruments
    End Function


    Private Sub CollectInstruments(route As Route, dtInstruments As DataTable)
        dtInstruments.Merge(route.Instruments)
        If route.Parent IsNot Nothing Then
            CollectInstruments(route.Parent, dtInstruments)
        End If
    End Sub

    Public Function Suppliers(startRoute As Route) As DataTable
        Dim dtSuppliers As New DataTable("Suppliers")
        CollectSuppliers(startRoute, dtSuppliers)
        Return dtSuppliers
    End Function


    Private Sub CollectSuppliers(route As Route, dtSuppliers As DataTable)
        dtSuppliers.Merge(route.Suppliers)
        If route.Parent IsNot Nothing Then
            CollectSuppliers(route.Parent, dtSuppliers)
        End If
    End Sub

    ''' <summary>
    ''' Only the DefaultView is sorted by _Order; the Rows collection keeps its order, so callers
    ''' needing order use Select with a sort.
    ''' </summary>
    Public Function Operations(startRoute As Route) As DataTable
        Dim dtOperations As DataTable
        dtOperations = startRoute.OperationsDetails
        dtOperations.DefaultView.Sort = "_Order Asc"
        Return dtOperations
    End Function

    ''' <summary>
    ''' Concatenates operations from this route up to the root, renumbering _Order so each
    ''' ancestor's operations follow its child's. Example: a route with orders 1..3 keeps 1..3, and
    ''' a parent with orders 1..2 is shifted by 3 to 4..5.
    ''' </summary>
    Public Function CollectOperations(route As Route, Optional order As Integer = 0) As DataTable
        ' Works on a copy, so the offsets never touch the route's own OperationsData.
        Dim ops As DataTable = route.OperationsData.Copy()
        For Each r As DataRow In ops.Rows
            r("_Order") = GetInt(r("_Order")) + order
        Next

        ''Záver
        order = order + ops.Rows.Count
        If route.Parent IsNot Nothing Then
            ops.Merge(CollectOperations(route.Parent, order))
            ' Set only on routes that have a parent; the root is never marked here.
            route.OperationsCollected = True
        End If
        Return ops
    End Function


    ''' <summary>
    ''' Returns one row per route from the start up to the root, with RunNo 1 at the start and
    ''' rising toward the root; colRoutes receives each route with its run number.
    ''' </summary>
    Public Function GetRunsComponents(StartRoute As Route, ByRef colRoutes As RKbaseDictionary) As DataTable

        Return CollectRunsComponents(StartRoute, 0, colRoutes)
    End Function

    Private Function CollectRunsComponents(StartRoute As Route, RouteNo As Integer, ByRef colRoutes As RKbaseDictionary) As DataTable

        Dim dt As New DataTable()
        Dim dr As DataRow
        Dim outqty As Integer, inpCompID As String = ""
        Dim outCompID As String = ""
        dt.Columns.Add("RunNo", GetType(Integer))
        dt.Columns.Add("ComponentBegin", GetType(String))
        dt.Columns.Add("ComponentFinish", GetType(String))
        dt.Columns.Add("RequiredQty", GetType(Integer))


        ' The root's run goes from its first in-component to its first out-component, sized by its
        ' last operation's RequiredQty. A child's run ends at the parent's first in-component and
        ' is sized by the parent's first operation's ProcessQty. Example: start S under root P
        ' gives (1, S.in, P.in, P first ProcessQty) and (2, P.in, P.out, P last RequiredQty).
        If StartRoute.Parent Is Nothing Then

            ' Missing component rows leave the ID as "" rather than failing.
            If StartRoute.OutComponentsData.Rows.Count > 0 Then outCompID = StartRoute.OutComponentsData.Rows(0)("ID")
            If StartRoute.InComponentsData.Rows.Count > 0 Then inpCompID = StartRoute.InComponentsData.Rows(0)("ID")
            ' Throws if the route has no operations, because GetLastOperationData indexes element
            ' 0 of an empty array.
            outqty = CInt(GetLastOperationData(StartRoute)("RequiredQty"))
            dt.Rows.Add(RouteNo + 1, inpCompID, outCompID, outqty)
            colRoutes.Add(StartRoute, RouteNo + 1)
        Else
            If StartRoute.Parent.InComponentsData.Rows.Count > 0 Then outCompID = StartRoute.Parent.InComponentsData.Rows(0)("ID")
            If StartRoute.InComponentsData.Rows.Count > 0 Then inpCompID = StartRoute.InComponentsData.Rows(0)("ID")
            outqty = CInt(GetFirstOperationData(StartRoute.Parent)("ProcessQty"))
            dt.Rows.Add(RouteNo + 1, inpCompID, outCompID, outqty)
            colRoutes.Add(StartRoute, RouteNo + 1)
            dt.Merge(CollectRunsComponents(StartRoute.Parent, RouteNo + 1, colRoutes))


        End If

        Return dt
    End Function

    ''' <summary>
    ''' Declared As Object but passed late-bound to Operations(Route), so a non-Route argument fails
    ''' at run time. The empty filter selects all rows; element 0 is the lowest _Order, and an empty
    ''' table throws.
    ''' </summary>
    Public Function GetFirstOperationData(route As Object) As DataRow

        Return Operations(route).Select("", "_Order")(0)

    End Function

    Public Function GetLastOperationData(route As Object) As DataRow

        ' Same as GetFirstOperationData with the sort reversed, so element 0 is the highest
        ' _Order.
        Return Operations(route).Select("", "_Order desc")(0)

    End Function

    Private Sub InitMatchByList()
        Dim dt As DataTable
        Dim sql As String

        ' Attributes are selected by their MatchBy flag rather than by fixed IDs.
        sql = "SELECT ID FROM Attributes WHERE MatchBy=0" 'aby nezmenilo svoj význam v prípade že sa menia ID atribútov
        Me.mMatchByList = New List(Of String)
        dt = GlobalMSSqlHelper.LoadDataTable(sql, False)
        For Each dr As DataRow In dt.Rows
            ' dr("ID") is converted to String implicitly under Option Strict Off.
            mMatchByList.Add(dr("ID"))
        Next dr
    End Sub
End Class
