Option Compare Text

Imports RKbaseCommon.CommonRes

''' <summary>
''' A group operation (run): one route of the route chain of one or more orders, made together.
''' Orders holds an ArrayList {MfgOrderID, route index, RequiredQty, DueDate} per order, keyed by
''' MfgOrderID, in the order they were added.
''' </summary>
Public Class MfgRun
    Public Property Orders As New RKbaseDictionary
    Public Property RouteItem As RouteListItem
    Public Property ComponentBegin As String
    Public Property ComponentFinish As String
    Public Property MfgType As String
    Public Property RunNo As Integer
    Public Property IsRoot As Boolean
    Public Property ProcessFlag As Boolean
    ''' <summary>The run with which this run's work ends.</summary>
    Public Property ParentRun As MfgRun
    Public Property ChildRuns As New List(Of MfgRun)
    Public Property MfgLots As New List(Of MfgLot)

    Public ReadOnly Property Route As Route
        Get
            Return RouteItem.Route
        End Get
    End Property

    ''' <summary>The quantity the run makes: the RequiredQty of all its orders.</summary>
    Public Function RequiredQty() As Double
        Dim res As Double
        For Each rec As ArrayList In Orders.Dictionary.Values
            res += GetDbl(rec(2))
        Next
        Return res
    End Function
End Class

''' <summary>
''' A manufacturing lot of a run. MfgOrders holds an ArrayList {MfgOrderID, qty} per order whose
''' quantity the lot makes; a lot merged into another (UseFlag False) points at it by MasterMfgLot.
''' </summary>
Public Class MfgLot
    Public Property LotNo As String
    Public Property LotQty As Double
    Public Property MaxLotQty As Double
    Public Property ComponentBegin As String
    Public Property ComponentFinish As String
    Public Property MfgLotID As Long
    Public Property Run As MfgRun
    ''' <summary>The lot of the previous run whose output this lot takes.</summary>
    Public Property PrevMfgLot As MfgLot
    Public Property MfgOrders As New List(Of ArrayList)
    Public Property UseFlag As Boolean = True
    Public Property ProcessFlag As Boolean
    Public Property CombinedWith As New List(Of MfgLot)
    Public Property MasterMfgLot As MfgLot

    Public Sub New()
        MasterMfgLot = Me
    End Sub

    ''' <summary>The quantity of all the orders the lot makes, its own and those of the lots merged into it.</summary>
    Public Function AllQty() As Double
        Return MfgOrders.Sum(Function(o) GetDbl(o(1)))
    End Function

    Public Sub CalcLotQty()
        LotQty = AllQty()
    End Sub
End Class

''' <summary>The routes of one order from its first (RunNo 1) to its last, each linked to its neighbours.</summary>
Public Class RouteList
    Public Property Routes As New List(Of RouteListItem)

    ''' <summary>routes: the order's routes keyed by RunNo (RouteMap.GetRunsComponents).</summary>
    Public Sub New(ByVal routes As RKbaseDictionary)
        Dim prev As RouteListItem = Nothing
        For Each key In routes.Dictionary.Keys.Cast(Of Object).OrderBy(Function(k) GetInt(k))
            Dim item As New RouteListItem With {.Route = CType(routes(key), Route), .PrevRoute = prev}
            If prev IsNot Nothing Then prev.NextRoute = item
            Me.Routes.Add(item)
            prev = item
        Next
    End Sub
End Class

Public Class RouteListItem
    Public Property Route As Route
    Public Property PrevRoute As RouteListItem
    Public Property NextRoute As RouteListItem
End Class

''' <summary>The cost of a lot or an order by kind.</summary>
Public Class CostData
    Public Qty As Double
    Public RawMatlAmt As Double
    Public LabourAmt As Double
    Public SupplCompAmt As Double
    Public SubPartsAmt As Double
End Class
