' StockData carries one entity's quantity, unit, main component, accumulated cost and a set of
' account keys, and its copy constructor clones an existing record. TupleComparerStringCI lets
' pairs of strings act as case-insensitive keys in hashed collections.
Option Explicit On
Option Strict On
Imports RKDLL

Public Class StockData
    Public EntityID, EntityType As String
    Public Qty As Double
    Public StockAccKey As String = "", MatlAccKey As String = ""
    Public ProdAccKey As String = ""
    Public ExpMainAccKey As String = ""
    Public ExpMatlAccKey As String = ""
    Public IncomeAccKey As String = ""
    Public ExpDistribAccKey As String = ""
    ''' <summary>
    ''' Holds several distribution expense keys beside the single ExpDistribAccKey; it starts empty
    ''' rather than Nothing.
    ''' </summary>
    Public ExpDistribAccKeys As New List(Of String)
    Public ExpSalesAccKey As String = ""
    Public ExpAdminAccKey As String = ""
    Public AccCost As Double
    Public UnitCode As String
    Public MainCompID As String
    Public MainCompQty As Double
    Public Sub New()
        'nothing new 2 do (for now)
    End Sub
    ''' <summary>
    ''' Fields are copied one by one, but the key list is rebuilt, so adding keys to the copy leaves
    ''' the source's list unchanged; sd must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal sd As StockData)
        Me.AccCost = sd.AccCost
        Me.MatlAccKey = sd.MatlAccKey
        Me.ExpMatlAccKey = sd.ExpMatlAccKey
        Me.ExpMainAccKey = sd.ExpMainAccKey
        Me.StockAccKey = sd.StockAccKey
        Me.ProdAccKey = sd.ProdAccKey
        Me.IncomeAccKey = sd.IncomeAccKey
        Me.ExpDistribAccKey = sd.ExpDistribAccKey
        Me.ExpDistribAccKeys = New List(Of String)(sd.ExpDistribAccKeys)
        Me.ExpSalesAccKey = sd.ExpSalesAccKey
        Me.ExpAdminAccKey = sd.ExpAdminAccKey
        Me.EntityID = sd.EntityID
        Me.EntityType = sd.EntityType
        Me.Qty = sd.Qty
        Me.UnitCode = sd.UnitCode
        Me.MainCompID = sd.MainCompID
        Me.MainCompQty = sd.MainCompQty
    End Sub
End Class

Public Class TupleComparerStringCI
    Implements IEqualityComparer(Of Tuple(Of String, String))

    ''' <summary>
    ''' Both items must match under ordinal case-insensitive rules, so ("Ab","c") equals ("aB","C").
    ''' </summary>
    Public Overloads Function Equals(x As Tuple(Of String, String), y As Tuple(Of String, String)) As Boolean Implements IEqualityComparer(Of Tuple(Of String, String)).Equals
        Return StringComparer.OrdinalIgnoreCase.Equals(x.Item1, y.Item1) AndAlso StringComparer.OrdinalIgnoreCase.Equals(x.Item2, y.Item2)
    End Function

    ''' <summary>
    ''' XOR keeps equal pairs hashing equal; swapped pairs such as ("a","b") and ("b","a") collide
    ''' but Equals still separates them.
    ''' </summary>
    Public Overloads Function GetHashCode(obj As Tuple(Of String, String)) As Integer Implements IEqualityComparer(Of Tuple(Of String, String)).GetHashCode
        Return StringComparer.OrdinalIgnoreCase.GetHashCode(obj.Item1) Xor StringComparer.OrdinalIgnoreCase.GetHashCode(obj.Item2)
    End Function
End Class
