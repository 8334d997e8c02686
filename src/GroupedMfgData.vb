' Holds manufacturing lot data and rolls material costs up into per-product cost totals.
' MfgLotData describes a produced lot and its list of MatlData materials. A GroupedMfgData is
' built from a lot, and each material becomes a child entry in MData. The copy constructor
' deep-copies these trees and merges children that share an entity ID. MaterialCost and
' MaterialCostFull recurse through MData, and the shared IsNewProcedure flag chooses the cost
' components for all instances at once. Option Compare Text makes every string = and <> in the
' file case-insensitive.
Option Compare Text

#Region "Manufacture data classes"
Public Class GroupedMfgData
    ''' <summary>
    ''' ID субъекта входящего в партию
    ''' </summary>
    Public EntityID As String
    Public EntityType As String
    Public EntityKey As String
    ''' <summary>
    ''' Количество
    ''' </summary>
    Public Qty As Double
    ''' <summary>
    ''' Счет материала в разрезе лота(партии)
    ''' </summary>
    Public MatlAccKey As String = ""
    ''' <summary>
    '''  Список счетов материалов направляющихся в расход
    ''' </summary>
    Public ProdAccKey As String = ""
#Region "BUL part"
    Public ExpMatlAccKey As String = ""
    ' счет для начисления расходов по распределению
    Public ExpMainAccKey As String = ""
    ''' <summary>
    ''' Счет для начисления з/п с распределением
    ''' </summary>
    Public ExpSalaryAccKey As String = ""
    Public ExpSalaryAccKeys As New List(Of String)
    Public ExpDOOAccKey As String = ""
    Public ExpCoopAccKey As String = ""
    Public IncomeAccKey As String = ""
    Public CoopDirectAccKey As String = ""

#End Region

#Region "UKR part"
    Public ExpDistribAccKey As String = ""
    Public ExpDistribAccKeys As New List(Of String)

    Public ExpSalesAccKey As String = ""
    Public ExpAdminAccKey As String = ""
#End Region

#Region "Zapo part"
    ''' <summary>
    ''' Child entries keyed by entity ID, ignoring case. When this is non-empty, the children
    ''' replace mMaterialCost as the source of MaterialCost.
    ''' </summary>
    Public MData As New Dictionary(Of String, GroupedMfgData)(StringComparer.OrdinalIgnoreCase)
#End Region
    ''' <summary>
    ''' Единица измерения количества
    ''' </summary>
    Public UnitCode As String
    ''' <summary>
    ''' Заработная плата
    ''' </summary>
    Public LabourCost As Double
    ''' <summary>
    ''' Стоимость сырья (и заработная плата) отданного на переработку
    ''' </summary>
    Public CoopCost As Double
    Public CoopCostDirect As Double
    Public CoopCostDist As Double
    Public LabourCostDist As Double
    Public ExpDistribCostDist As Double
    Public IsCoop As Boolean
    Public NetWeight As Double

    ''' <summary>
    ''' The node's own stored cost. MaterialCost reads it only when the node has no children, but
    ''' AccountCost always reads it.
    ''' </summary>
    Protected mMaterialCost As Double

    ''' <summary>
    ''' Shared by all instances, so changing it changes MaterialCost and MaterialCostFull for every
    ''' object already built.
    ''' </summary>
    Public Shared IsNewProcedure As Boolean

    ''' <summary>
    ''' For a node with children the getter sums the children and ignores mMaterialCost, while the
    ''' setter still writes only mMaterialCost. For example, children costing 10 and 5 give 15 even
    ''' after MaterialCost = 3 is set.
    ''' </summary>
    Property MaterialCost() As Double
        Get
            Dim vResult As Double
            If MData.Count > 0 Then
                For Each mdt As GroupedMfgData In MData.Values
                    ' Only children with a material account and no main expense account count. A
                    ' String compared with Nothing matches "", so empty keys count as missing.
                    ' Under the old procedure each child adds its full cost, which includes its
                    ' cooperation cost.
                    If mdt.MatlAccKey <> Nothing AndAlso mdt.ExpMainAccKey = Nothing Then
                        If IsNewProcedure = True Then
                            vResult += mdt.MaterialCost
                        Else
                            vResult += mdt.MaterialCostFull
                        End If
                    End If
                Next
                Return vResult
            Else
                ' The leaf value is rounded to two places; the sum above is not rounded.
                Return RKbaseCommon.ExternalFunc.afRound(mMaterialCost, 2)
            End If
        End Get
        Set(ByVal value As Double)
            mMaterialCost = value
        End Set
    End Property
    ReadOnly Property MaterialCostFull() As Double
        Get
            If IsNewProcedure = True Then
                ' Adds each rounded distributed and direct component plus the unrounded totals of
                ' the LabourCosts and ExpDistribCosts dictionaries. CoopCost and LabourCost
                ' themselves are not part of this total.
                Return RKbaseCommon.ExternalFunc.afRound(MaterialCost, 2) + RKbaseCommon.ExternalFunc.afRound(CoopCostDist, 2) + RKbaseCommon.ExternalFunc.afRound(CoopCostDirect, 2) + RKbaseCommon.ExternalFunc.afRound(LabourCostDist, 2) +
                    RKbaseCommon.ExternalFunc.afRound(ExpDistribCostDist, 2) +
                    LabourCosts.Sum(Function(sg) sg.Value) + ExpDistribCosts.Sum(Function(sg) sg.Value)
            Else
                Return RKbaseCommon.ExternalFunc.afRound(MaterialCost, 2) + RKbaseCommon.ExternalFunc.afRound(CoopCost, 2)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Unlike MaterialCost, this uses the node's own stored cost even when the node has children.
    ''' </summary>
    ReadOnly Property AccountCost() As Double
        Get
            Return RKbaseCommon.ExternalFunc.afRound(mMaterialCost, 2) + RKbaseCommon.ExternalFunc.afRound(CoopCost, 2)
        End Get
    End Property
    ReadOnly Property TotalWeight() As Double
        Get
            ' A net weight within 0.000001 of zero counts as unset, and the quantity itself is
            ' returned. Otherwise, for example, Qty 5 and NetWeight 200 give 5*200/1000 = 1.
            If RKbaseCommon.ExternalFunc.afABS(NetWeight) < 0.000001 Then
                Return Qty
            Else
                Return (Qty * NetWeight) / 1000
            End If
        End Get
    End Property
    ''' <summary>
    ''' Attribute cache for EntityID, filled on the first GetAttributeValue call and never reloaded.
    ''' </summary>
    Protected mAttrData As Dictionary(Of String, String)
    ''' <summary>
    ''' Returns "" for an unknown attribute. Lookups use the dictionary's default case-sensitive
    ''' comparer, not Option Compare Text. After the cache is filled, a node with an empty EntityID
    ''' gets "" for every attribute.
    ''' </summary>
    Public Function GetAttributeValue(ByVal AttrID As String) As String
        If mAttrData Is Nothing Then
            mAttrData = New Dictionary(Of String, String)
            Dim vAttrData As DataTable = CommonDAL.GetCompAttributes(EntityID, False)
            For Each mdt As DataRow In vAttrData.Rows
                ' Add throws if the data source returns the same AttrID twice.
                mAttrData.Add(RKbaseCommon.CommonRes.GetStr(mdt("AttrID")), RKbaseCommon.CommonRes.GetStr(mdt("Value")))
            Next
            If mAttrData.ContainsKey(AttrID) Then
                Return mAttrData.Item(AttrID)
            End If
        Else
            If mAttrData IsNot Nothing AndAlso EntityID <> Nothing Then
                If mAttrData.ContainsKey(AttrID) Then
                    Return mAttrData.Item(AttrID)
                End If
            End If
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Maps each requested attribute name to its value, or to "" if it has none. Passing the same
    ''' name twice makes the second Add throw.
    ''' </summary>
    Public Function GetDimensions(ByVal ParamArray par() As String) As Dictionary(Of String, String)
        Dim vResult As New Dictionary(Of String, String)
        Dim vDimValue As String
        For Each dimatr In par
            vDimValue = GetAttributeValue(dimatr)
            vResult.Add(dimatr, vDimValue)
        Next
        Return vResult
    End Function

#Region "Reflects part"
    ''' <summary>
    ''' Named cost amounts that MaterialCostFull adds only under the new procedure.
    ''' </summary>
    Public LabourCosts As New Dictionary(Of String, Double)
    Public ExpDistribCosts As New Dictionary(Of String, Double)
#End Region
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Builds a node from a lot, and each material becomes a leaf child keyed by its EntityID. Two
    ''' materials whose IDs differ only in case make Add throw. EntityKey is taken from the lot's
    ''' composite key.
    ''' </summary>
    Public Sub New(ByVal ld As MfgLotData)
        EntityID = ld.EntityID
        EntityType = ld.EntityType
        EntityKey = ld.EntityKey
        Qty = ld.Qty
        MatlAccKey = ld.MatlAccKey
        LabourCost = ld.LabourCost
        CoopCost = ld.CoopCost
        IsCoop = ld.IsCoop
        NetWeight = ld.NetWeight
        For Each mdt As MatlData In ld.MData
            MData.Add(mdt.EntityID, New GroupedMfgData(mdt))
        Next
        ExpDistribAccKeys = New List(Of String)
        ExpSalaryAccKeys = New List(Of String)
    End Sub
    ''' <summary>
    ''' The key lists are copied into new lists, so later edits do not reach the source.
    ''' ExpDistribCostDist, UnitCode, EntityKey and the two cost dictionaries are not copied and
    ''' keep their defaults.
    ''' </summary>
    Public Sub New(ByVal gd As GroupedMfgData)
        EntityID = gd.EntityID
        EntityType = gd.EntityType
        Qty = gd.Qty
        MatlAccKey = gd.MatlAccKey
        ProdAccKey = gd.ProdAccKey
        ExpMatlAccKey = gd.ExpMatlAccKey
        ExpMainAccKey = gd.ExpMainAccKey
        ExpSalaryAccKey = gd.ExpSalaryAccKey
        ExpDOOAccKey = gd.ExpDOOAccKey
        ExpCoopAccKey = gd.ExpCoopAccKey
        IncomeAccKey = gd.IncomeAccKey
        ExpDistribAccKey = gd.ExpDistribAccKey
        ExpSalesAccKey = gd.ExpSalesAccKey
        ExpAdminAccKey = gd.ExpAdminAccKey
        ExpDistribAccKeys = New List(Of String)(gd.ExpDistribAccKeys)
        ExpSalaryAccKeys = New List(Of String)(gd.ExpSalaryAccKeys)
        ' Copies the stored field rather than calling the getter, so the copy keeps its own stored
        ' cost while its children still supply the sum.
        mMaterialCost = gd.mMaterialCost
        LabourCost = gd.LabourCost
        LabourCostDist = gd.LabourCostDist
        CoopCost = gd.CoopCost
        CoopCostDirect = gd.CoopCostDirect
        CoopCostDist = gd.CoopCostDist
        IsCoop = gd.IsCoop
        NetWeight = gd.NetWeight
        CoopDirectAccKey = gd.CoopDirectAccKey
        ' Children are copied recursively. A child whose EntityID matches one already added,
        ' ignoring case, is merged by adding its quantity and costs.
        For Each sumGd As GroupedMfgData In gd.MData.Values
            If MData.ContainsKey(sumGd.EntityID) Then
                MData(sumGd.EntityID).Qty += sumGd.Qty
                ' Reads the getter, which gives the child sum or the rounded stored cost, and
                ' writes the result into the stored field through the setter.
                MData(sumGd.EntityID).MaterialCost += sumGd.MaterialCost
                MData(sumGd.EntityID).CoopCost += sumGd.CoopCost
                MData(sumGd.EntityID).CoopCostDirect += sumGd.CoopCostDirect
                MData(sumGd.EntityID).CoopCostDist += sumGd.CoopCostDist
                MData(sumGd.EntityID).LabourCost += sumGd.LabourCost
                MData(sumGd.EntityID).LabourCostDist += sumGd.LabourCostDist
            Else
                MData.Add(sumGd.EntityID, New GroupedMfgData(sumGd))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Makes a leaf node: the material's account amount becomes its stored cost, and the node has
    ''' no children.
    ''' </summary>
    Public Sub New(ByVal md As MatlData)
        EntityID = md.EntityID
        EntityType = md.EntityType
        Qty = md.Qty
        MatlAccKey = md.MatlAccKey
        mMaterialCost = md.AccCost
        ExpDistribAccKeys = New List(Of String)
        ExpSalaryAccKeys = New List(Of String)
    End Sub

    ''' <summary>
    ''' Nodes match on entity ID (case-insensitive), the cooperation flag and the same set of child
    ''' keys. Quantities and costs are ignored, so nodes with equal IDs and children {A,B} and {b,a}
    ''' match.
    ''' </summary>
    Public Function IsSameAs(ByVal gd As GroupedMfgData) As Boolean
        If EntityID <> gd.EntityID Then Return False
        If IsCoop <> gd.IsCoop Then Return False
        If MData.Count <> gd.MData.Count Then Return False
        For Each key In MData.Keys
            If gd.MData.ContainsKey(key) = False Then Return False
        Next
        Return True
    End Function
End Class
Public Class MatlData
    ''' <summary>
    ''' Материал вошедший в состав партии (full)
    ''' </summary>
    Public EntityID As String
    Public EntityType As String
    Public Qty As Double
    Public MatlAccKey As String = ""
    ''' <summary>
    ''' Сумма счета материала в разрезе лота(партии)
    ''' </summary>
    Public AccCost As Double
    Public UnitCode As String
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Copies all six fields.
    ''' </summary>
    Public Sub New(ByVal md As MatlData)
        AccCost = md.AccCost
        MatlAccKey = md.MatlAccKey
        EntityID = md.EntityID
        EntityType = md.EntityType
        Qty = md.Qty
        UnitCode = md.UnitCode
    End Sub
End Class
Public Class MfgLotData
    Public MfgLotID As Long
    ''' <summary>
    ''' ID объекта учета (товар) имеющего партии (производимого)
    ''' </summary>
    Public EntityID As String
    Public EntityType As String
    ''' <summary>
    ''' Количество в лоте
    ''' </summary>
    Public Qty As Integer
    ''' <summary>
    ''' Счет материала в разрезе лота(партии)
    ''' </summary>
    Public MatlAccKey As String = ""
    ''' <summary>
    ''' Список материалов вошедших в состав (full) партии -> ld.MData()
    ''' </summary>
    Public MData As New List(Of MatlData)
    ''' <summary>
    ''' Номер прогона технологического маршрута
    ''' </summary>
    Public RunNo As Integer
    Public LabourCost As Double
    Public CoopCost As Double
    Public IsCoop As Boolean
    Public NetWeight As Double
    Public ManComDimension As String

    ''' <summary>
    ''' Cache of the base key, built on the first EntityKey read once it is non-empty. Later changes
    ''' to EntityID or MData do not change it.
    ''' </summary>
    Private mEntityKey As String
    Public ReadOnly Property EntityKey() As String
        Get
            If mEntityKey = Nothing Then
                mEntityKey = EntityID
                For Each mdt As MatlData In MData
                    mEntityKey += "-" & mdt.EntityID
                Next
            End If
            ' The suffixes are added on every read, so changes to IsCoop and ManComDimension do
            ' show. For example, EntityID "p1" with materials "m1" and "m2", IsCoop True and
            ' ManComDimension "X" give "P1-M1-M2 C X".
            Return mEntityKey.ToUpperInvariant & IIf(IsCoop = True, " C", "") & IIf(ManComDimension <> "", " " & ManComDimension, "")
        End Get
    End Property
End Class
#End Region
