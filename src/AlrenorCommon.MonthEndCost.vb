' Computes a month's production costing. It loads the month's manufacturing lots and the materials
' they consumed, groups them per produced entity, and orders the groups so that each producer
' comes before any group that consumes its output. It then spreads cooperation, salary and
' distribution expense turnovers over the groups and rolls weighted average material prices
' forward through that order. MonthEndCost3 drives every step; the ByRef group list it fills and
' the four tables it returns carry the results. Option Compare Text makes every String = and <> in
' the file ignore case, including inside the LINQ lambdas, which matters for the entity and
' account key matches.
Option Compare Text
#Region "Imports"
Imports System.Collections.Specialized
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports RKbaseCommon
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.AccountHelper
Imports RKbaseCommon.MSSqlHelper
Imports RKbaseCommon.ExternalFunc
#End Region

Partial Public Class AlrenorCommon
    Inherits TelrariaCommon

#Region "Counting"
    ''' <summary>
    ''' Returns a DataSet of four tables, in this order: per-entity quantities with average and
    ''' manufactured unit cost; per-entity account assignments; expense summary rows for resold
    ''' purchases; and invoice rows for purchases and own-made sales. It returns Nothing when the
    ''' month's year period is closed, leaving sglots empty. It also returns Nothing when the user
    ''' cancels the cycle-breaking dialog, leaving sglots partly sorted. In both cases the delete
    ''' calls further down never run. yr and mn must form a valid month, because the DateTime
    ''' constructors below throw otherwise. ErrLog is appended to, not reset.
    ''' </summary>
    Public Shared Function MonthEndCost3(ByVal yr As Integer, ByVal mn As Integer, ByVal deleteScrap As Boolean, ByRef sglots As List(Of GroupedMfgData), ByRef ErrLog As String) As DataSet
        Dim dt, dt1 As DataTable
        Dim i As Integer
        Dim strSQL As String
        Dim cnt As Integer
        Dim cnt2 As Integer
        Dim lots As New List(Of MfgLotData)
        ' Holds the pending groups keyed by EntityKey, and the sorting loop also reads them by
        ' position. OrderedDictionary allows both kinds of access. Removing an entry shifts every
        ' later entry down by one index, and the sorting loop depends on that.
        Dim slots As New OrderedDictionary
        Dim lot As MfgLotData
        Dim im As MatlData
        Dim mim As GroupedMfgData
        Dim drs As DataTable
        Dim flt As String
        Dim rows As DataRow()
        Dim mlots As New List(Of DataRow)
        Dim mlotsdic As New Dictionary(Of String, GroupedMfgData)
        Dim mlot, dr As DataRow
        Dim ds As New DataSet
        Dim dtMain, dtMatl, dtAssembly As New DataTable
        Dim sdt As DateTime
        Dim fdt As DateTime
        Dim existsEntity As Boolean
        ' Serves three roles in turn. First it holds the consumption rows per lot ID. After the
        ' first Clear it maps an entity ID to its row in table 0, and after the second Clear it
        ' maps an entity ID to its row in the account table. The first role must still be intact
        ' when phase Ia reads it, so that Clear must stay after phase IIa.
        Dim mlots2dic As New Dictionary(Of String, List(Of DataRow))
        ' Passed unchanged to every account read and description lookup, so the whole run uses a
        ' single value of 1.
        Dim debType As Integer = 1
        Dim accHelper As EntityAccountsHelper
        Dim slot, rlot As GroupedMfgData
        Dim total3, total4 As Integer
        Dim SaldoQty, SaldoCost, rQty, rCost, TotCost, MatlCost As Double
        Dim namt, oamt As Double
        Dim finGoods As Dictionary(Of String, String)
        Dim expMainCosts As Dictionary(Of String, ArrayList)
        Dim MatlQtys As Dictionary(Of String, Double)
        ' Maps a salary account key to a dictionary keyed by a dimension set of LC_PRODUCT and
        ' LC_PACK values. Each dimension set holds {turnover for that set, summed TotalWeight of
        ' the groups sharing it}. The inner dictionaries compare their keys with
        ' DimensionComparer.
        Dim grMValues As Dictionary(Of String, Dictionary(Of Dictionary(Of String, String), Double()))
        Dim sumDct, sumCost As Double
        Dim MValues As Dictionary(Of String, Double())
        Dim CostIn, CostOut As Double
        Dim stock_early As Dictionary(Of String, Double)
        Dim matlValues2 As Dictionary(Of String, Double())
        Dim sglots2 As List(Of GroupedMfgData)
        Dim sglots4 As Dictionary(Of String, List(Of GroupedMfgData))
        Dim mDims As Dictionary(Of String, String)
        Dim dimValues As Dictionary(Of Dictionary(Of String, String), Double())
        Dim costList As ArrayList
        ' Maps (material account key, entity ID) to an ArrayList of {average price, pooled cost,
        ' pooled quantity}. Phase IV creates the entries and phase V updates them as groups
        ' consume and produce. The tuple comparer is case-insensitive.
        Dim matlPrices As Dictionary(Of Tuple(Of String, String), ArrayList)
        Dim tkey As Tuple(Of String, String)
        Dim vals As ArrayList
        Dim errMsg As String
        Dim dt3, dtAcc As DataTable
        Dim recs, recs2, recs3, recs4 As Dictionary(Of String, StockData)
        Dim rec As StockData
        Dim entityKey As String
        Dim coopLots, labLots, distLots As List(Of GroupedMfgData)
        Dim dimCmp As DimensionComparer

        ' The list is replaced before anything else, so results from an earlier call are never
        ' appended to.
        sglots = New List(Of GroupedMfgData)
        ' sdt and fdt are midnight on the first and the last calendar day. They serve as the
        ' period bounds for the lot functions and the account reads.
        sdt = New DateTime(yr, mn, 1)
        fdt = New DateTime(yr, mn, DateTime.DaysInMonth(yr, mn))
        ' Sets a shared flag before any GroupedMfgData is built here. The flag stays set after
        ' this method returns.
        GroupedMfgData.IsNewProcedure = True

            If Not IsYPClosed(sdt) Then
                accHelper = New EntityAccountsHelper()
                ' Selects the period's lots that have no added-component rows and whose finished
                ' component has no LC_CLIENT attribute value. For each lot it returns the period
                ' quantity, cooperation cost and labour cost from the period functions. IsCoop is
                ' 1 when any operation of the lot is marked as cooperation, and NetWeight comes
                ' from the NET_WEIGHT attribute. If a component had several rows for one of these
                ' attributes, the left joins would yield one lot row per attribute value. Lots
                ' with added components are read separately in phase Ia.
                strSQL = "select distinct l.*,exact.fMfgLotActQtyForPeriod(l.MfgLotID,@PARAM0,@PARAM1) as ActQty,
            exact.fGetMfgLotCoopCostPeriod(l.MfgLotID,@PARAM0,@PARAM1) as CoopCost,
            exact.fGetMfgLotLabourCostPeriod(l.MfgLotID,@PARAM0,@PARAM1) as LabourCost,
            (select max(cast (d.IsCoop as int)) from OperationDetail o,OperationDef d where d.OperationID=o.OperationID 
            and o.MfgLotID=l.MfgLotID) as IsCoop,
            caw.Value as NetWeight
            from exact.fGetMfgLotsForPeriod(@PARAM0,@PARAM1) l 
            left join ComponentAttr ca on l.ComponentFinish=ca.ComponentID and ca.AttrID='LC_CLIENT' 
            left join ComponentAttr caw on l.ComponentFinish=caw.ComponentID and caw.AttrID='NET_WEIGHT' 
            where Not exists (Select * from MfgLotAddComp ma where ma.MfgLotID=l.MfgLotID) And ca.Value Is null"

                dt = GlobalMSSqlHelper.LoadDataTable(strSQL, False, sdt, fdt)
                strSQL = "select MfglotID,EntityID,EntityType,UnitCode,SumQty from exact.fGetMonthInventory3(@PARAM0,@PARAM1)"
                ' The parameters go in month, year order here, unlike the date pair above. Each
                ' row is one consumed entity of one lot, with its summed quantity, unit and type.
                drs = GlobalMSSqlHelper.LoadDataTable(strSQL, False, mn, yr)
                For Each dr In drs.Rows
                    i = i + 1
                    ShowProgress("Зареждане ...", drs.Rows.Count, i)
                    ' Rows with no entity or with lot ID 0 are dropped without a message; the
                    ' empty If branch is the skip.
                    If CommonRes.GetStr(dr("EntityID")) = Nothing Or CommonRes.GetLong(dr("MfgLotID")) = 0 Then
                    Else

                        If Not mlots2dic.ContainsKey(dr("MfgLotID")) Then
                            mlots = New List(Of DataRow)
                            mlots.Add(dr)
                            mlots2dic.Add(dr("MfgLotID"), mlots)
                        Else
                            mlots2dic.Item(dr("MfgLotID")).Add(dr)
                        End If
                        ' A null quantity only raises a modal warning that names the entity and
                        ' the lot. The row is still kept, so the run carries on with whatever
                        ' GetDbl makes of the null.
                        If IsDBNull(dr("SumQty")) Then
                            MsgBox("Не е зададена разходна норма за продукт " & CommonRes.GetStr(dr("EntityID")) & ", пр. партида #" & dr("MfgLotID"), MsgBoxStyle.Exclamation, _
                                "RedKey")
                        End If
                    End If
                Next

                i = 0
                For Each mlot In dt.Rows
                    i = i + 1
                    ShowProgress("Обработка I...", dt.Rows.Count, i)
                    If CommonRes.GetDbl(mlot("ActQty")) <= 0 Then Continue For
                    lot = New MfgLotData
                    lot.MfgLotID = mlot("MfgLotID")
                    lot.EntityID = mlot("ComponentFinish")
                    lot.EntityType = "Comp"
                    lot.Qty = CommonRes.GetDbl(mlot("ActQty"))
                    lot.IsCoop = CommonRes.GetBool(mlot("IsCoop"))
                    lot.CoopCost = CommonRes.GetDbl(mlot("CoopCost"))
                    lot.NetWeight = CommonRes.GetDbl(mlot("NetWeight"))
                    If mlots2dic.ContainsKey(mlot("MfgLotID")) Then
                        mlots = mlots2dic.Item(mlot("MfgLotID"))
                        For Each dr In mlots
                            im = New MatlData
                            im.EntityID = dr("EntityID")
                            im.EntityType = dr("EntityType")
                            im.Qty = CommonRes.GetDbl(dr("SumQty"))
                            im.UnitCode = dr("UnitCode")
                            lot.MData.Add(im)
                        Next
                    End If
                    lots.Add(lot)
                Next

                i = 0


                ' Phase II merges the lots into one group per EntityKey. A merge adds Qty,
                ' LabourCost and CoopCost and sums the materials by entity ID; it does not touch
                ' NetWeight or the group's account keys. Account keys are resolved only when a
                ' group or a material entry is first created, so each lookup runs once per group
                ' or material rather than once per lot.
                For Each lot In lots
                    i = i + 1
                    ShowProgress("Обработка II...", lots.Count, i)
                    If slots.Contains(lot.EntityKey) Then
                        slot = slots.Item(lot.EntityKey)
                        slot.Qty += lot.Qty
                        slot.LabourCost += lot.LabourCost
                        slot.CoopCost += lot.CoopCost
                        For Each im In lot.MData
                            If slot.MData.ContainsKey(im.EntityID) Then
                                slot.MData.Item(im.EntityID).Qty += im.Qty
                            Else
                                ' A material first seen in a later lot gets its own GroupedMfgData
                                ' and the same full set of account keys that the new-group branch
                                ' gives to materials.
                                slot.MData.Add(im.EntityID, New GroupedMfgData(im))
                                slot.MData.Item(im.EntityID).MatlAccKey = accHelper.GetEntityMaterialKey(im.EntityType,
                                im.EntityID, 1)
                                slot.MData.Item(im.EntityID).ExpMatlAccKey = accHelper.GetEntityAccKey(im.EntityType,
                                im.EntityID, "ExpMatl")
                                slot.MData.Item(im.EntityID).ExpMainAccKey = accHelper.GetEntityAccKey(im.EntityType,
                                im.EntityID, "ExpMain")
                                slot.MData.Item(im.EntityID).ExpSalaryAccKey = accHelper.GetEntityAccKey(im.EntityType,
                                im.EntityID, "ExpSalary")
                                slot.MData.Item(im.EntityID).ExpSalaryAccKeys = accHelper.GetEntityAccKeys(im.EntityType,
                                im.EntityID, "ExpSalary")
                                slot.MData.Item(im.EntityID).ExpCoopAccKey = accHelper.GetEntityAccKey(im.EntityType,
                                im.EntityID, "ExpCoop")
                                slot.MData.Item(im.EntityID).ProdAccKey = accHelper.GetEntityAccKey(im.EntityType,
                               im.EntityID, "Production")
                                slot.MData.Item(im.EntityID).CoopDirectAccKey = accHelper.GetEntityAccKey(im.EntityType,
                               im.EntityID, "ExpCoopDirect")
                                slot.MData.Item(im.EntityID).ExpDistribAccKey = accHelper.GetEntityAccKey(im.EntityType,
                               im.EntityID, "ExpDistrib")
                                slot.MData.Item(im.EntityID).ExpDistribAccKeys = accHelper.GetEntityAccKeys(im.EntityType,
                               im.EntityID, "ExpDistrib")
                                slot.MData.Item(im.EntityID).ExpSalesAccKey = accHelper.GetEntityAccKey(im.EntityType,
                              im.EntityID, "ExpSales")
                                slot.MData.Item(im.EntityID).ExpAdminAccKey = accHelper.GetEntityAccKey(im.EntityType,
                              im.EntityID, "ExpAdmin")
                            End If
                        Next

                    Else
                        ' The constructor's MData is what the loop below walks. Keys are set on
                        ' the group first and then on each of its material entries.
                        slot = New GroupedMfgData(lot)
                        slot.MatlAccKey = accHelper.GetEntityMaterialKey(lot.EntityType, lot.EntityID, 1)
                        slot.ExpMatlAccKey = accHelper.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpMatl")
                        slot.ExpMainAccKey = accHelper.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpMain")
                        slot.ExpSalaryAccKey = accHelper.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpSalary")
                        slot.ExpSalaryAccKeys = accHelper.GetEntityAccKeys(lot.EntityType, lot.EntityID, "ExpSalary")
                        slot.ExpCoopAccKey = accHelper.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpCoop")
                        slot.ProdAccKey = accHelper.GetEntityAccKey(lot.EntityType, lot.EntityID, "Production")
                        slot.CoopDirectAccKey = accHelper.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpCoopDirect")
                        slot.ExpDistribAccKey = accHelper.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpDistrib")
                        slot.ExpDistribAccKeys = accHelper.GetEntityAccKeys(lot.EntityType, lot.EntityID, "ExpDistrib")
                        slot.ExpSalesAccKey = accHelper.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpSales")
                        slot.ExpAdminAccKey = accHelper.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpAdmin")

                        ' Setting properties on the entries while enumerating Values is allowed,
                        ' because no entry is added or removed during the loop.
                        For Each mim In slot.MData.Values
                            slot.MData.Item(mim.EntityID).MatlAccKey = accHelper.GetEntityMaterialKey(mim.EntityType,
                                mim.EntityID, 1)
                            slot.MData.Item(mim.EntityID).ExpMatlAccKey = accHelper.GetEntityAccKey(mim.EntityType,
                                mim.EntityID, "ExpMatl")
                            slot.MData.Item(mim.EntityID).ExpMainAccKey = accHelper.GetEntityAccKey(mim.EntityType,
                                mim.EntityID, "ExpMain")
                            slot.MData.Item(mim.EntityID).ExpSalaryAccKey = accHelper.GetEntityAccKey(mim.EntityType,
                                mim.EntityID, "ExpSalary")
                            slot.MData.Item(mim.EntityID).ExpSalaryAccKeys = accHelper.GetEntityAccKeys(mim.EntityType,
                                mim.EntityID, "ExpSalary")
                            slot.MData.Item(mim.EntityID).ExpCoopAccKey = accHelper.GetEntityAccKey(mim.EntityType,
                                mim.EntityID, "ExpCoop")
                            slot.MData.Item(mim.EntityID).ProdAccKey = accHelper.GetEntityAccKey(mim.EntityType,
                               mim.EntityID, "Production")
                            slot.MData.Item(mim.EntityID).CoopDirectAccKey = accHelper.GetEntityAccKey(mim.EntityType,
                               mim.EntityID, "ExpCoopDirect")
                            slot.MData.Item(mim.EntityID).ExpDistribAccKey = accHelper.GetEntityAccKey(mim.EntityType,
                               mim.EntityID, "ExpDistrib")
                            slot.MData.Item(mim.EntityID).ExpDistribAccKeys = accHelper.GetEntityAccKeys(mim.EntityType,
                               mim.EntityID, "ExpDistrib")
                            slot.MData.Item(mim.EntityID).ExpSalesAccKey = accHelper.GetEntityAccKey(mim.EntityType,
                               mim.EntityID, "ExpSales")
                            slot.MData.Item(mim.EntityID).ExpAdminAccKey = accHelper.GetEntityAccKey(mim.EntityType,
                               mim.EntityID, "ExpAdmin")
                        Next

                        ' Insertion order decides the scan order of the sorting loop, and
                        ' therefore the final order of groups that do not depend on each other.
                        slots.Add(lot.EntityKey, slot)
                    End If

                Next

                i = 0

                ' total3 is only the progress total. total4 records how many groups were sorted
                ' before each pass, so that a pass which made no progress can be detected.
                total3 = slots.Count

                total4 = sglots.Count
                ' Each pass moves out every pending group whose materials no longer include a
                ' pending group's product. A producer therefore always lands in sglots before any
                ' group that consumes its output. Phase V relies on this order, because it folds
                ' each producer's cost into the material price before a consumer reads that price.
                While slots.Count > 0

                    ShowProgress("Сортиране...", total3, sglots.Count)

                    i = 0
                    ' i is not advanced after a removal, because the next entry shifts into
                    ' position i.
                    While i < slots.Count
                        slot = slots.Item(i)
                        existsEntity = False
                        ' check
                        For Each mim In slot.MData.Values
                            For Each rlot In slots.Values
                                ' AndAlso binds tighter than OrElse. The test therefore reads: the
                                ' material is another pending group's entity and not this group's
                                ' own, OrElse a pending group posts to the same non-empty material
                                ' account as this material while this group's own account differs.
                                ' Example: if A consumes B and B is still pending, A waits. If A
                                ' consumes its own entity, the first half is false for that
                                ' material. When rlot is slot itself, the second half cannot hold,
                                ' since it would need the keys to be equal and unequal at once.
                                If Not (slot.EntityID = mim.EntityID OrElse mim.EntityID <> rlot.EntityID) OrElse _
                                rlot.MatlAccKey <> "" AndAlso rlot.MatlAccKey = mim.MatlAccKey _
                                AndAlso slot.MatlAccKey <> mim.MatlAccKey Then
                                    existsEntity = True
                                    Exit For
                                End If
                            Next
                            If existsEntity Then Exit For
                        Next

                        ' A group with no pending dependency moves from slots to the end of
                        ' sglots.
                        If Not existsEntity Then
                            sglots.Add(slot)
                            slots.Remove(slot.EntityKey)
                        Else
                            i = i + 1
                        End If

                    End While
                    ' A full pass that moved nothing means the remaining groups depend on each
                    ' other in a cycle. The user sees the remaining groups and ticks which ones to
                    ' place next, whatever their dependencies. Pressing OK with nothing ticked
                    ' leaves the count unchanged, so the dialog returns after the next pass.
                    If total4 = sglots.Count Then
                        Dim _frm As frmMonthEndSort = New frmMonthEndSort()
                        Dim drsl As DataTable

                        drsl = New DataTable()

                        drsl.Columns.Add("EntityID", GetType(String))
                        drsl.Columns.Add("EntityKey", GetType(String))
                        drsl.Columns.Add("EntityDesc", GetType(String))
                        drsl.Columns.Add("AccKey", GetType(String))
                        drsl.Columns.Add("AccDesc", GetType(String))
                        drsl.Columns.Add("Selected", GetType(Boolean))

                        For n As Integer = 0 To slots.Count - 1
                            slot = slots.Item(n)
                            dr = drsl.NewRow
                            dr("EntityID") = slot.EntityID
                            dr("EntityDesc") = GetStr(GlobalMSSqlHelper.ExecuteScalar(
                                "SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)",
                                slot.EntityType, slot.EntityID))
                            ' AccKey is filled by a new GetEntityMaterialKey call for the group's
                            ' entity, while AccDesc is looked up from the MatlAccKey already
                            ' stored on the group.
                            dr("AccKey") = GetEntityMaterialKey(slot.EntityType,
                            slot.EntityID, 1)
                            dr("AccDesc") = GetAccDescription(slot.MatlAccKey, yr, debType)
                            dr("EntityKey") = slot.EntityKey
                            drsl.Rows.Add(dr)
                        Next

                        _frm.dgItems.DataSource = drsl
                        Dim dlgRes As DialogResult = _frm.ShowDialog()
                        _frm.Dispose()
                        ' Ticked rows are appended in table order, which follows the order of
                        ' slots. Cancel abandons the whole run before anything is deleted.
                        If dlgRes = DialogResult.OK Then
                            For Each dr In drsl.Rows
                                If GetBool(dr("Selected")) Then
                                    sglots.Add(slots.Item(GetStr(dr("EntityKey"))))
                                    slots.Remove(GetStr(dr("EntityKey")))
                                End If
                            Next
                        Else
                            MonthEndCost3 = Nothing
                            Exit Function
                        End If
                    Else
                        ' The pass made progress, so the next no-progress check compares against
                        ' the new count.
                        total4 = sglots.Count
                    End If
                End While

                ' Uses the same period functions as the first query, but selects the lots that do
                ' have added-component rows, still excluding LC_CLIENT components. CostPct is the
                ' constant 100 on every row.
                strSQL = "select distinct l.MfgLotID,l.ComponentFinish,exact.fMfgLotActQtyForPeriod(l.MfgLotID,@PARAM0,@PARAM1) as ActQty,100 as CostPct,exact.fGetMfgLotCoopCostPeriod(l.MfgLotID,@PARAM0,@PARAM1) as CoopCost,
            exact.fGetMfgLotLabourCostPeriod(l.MfgLotID,@PARAM0,@PARAM1) as LabourCost,            
            (select max(cast (d.IsCoop as int)) from OperationDetail o,OperationDef d where d.OperationID=o.OperationID 
            and o.MfgLotID=l.MfgLotID) as IsCoop,
            caw.Value as NetWeight
            from exact.fGetMfgLotsForPeriod(@PARAM0,@PARAM1) l 
            left join ComponentAttr ca on l.ComponentFinish=ca.ComponentID and ca.AttrID='LC_CLIENT' 
            left join ComponentAttr caw on l.ComponentFinish=caw.ComponentID and caw.AttrID='NET_WEIGHT' 
            where exists (Select * from MfgLotAddComp ma where ma.MfgLotID=l.MfgLotID) And ca.Value Is null"


                dt = GlobalMSSqlHelper.LoadDataTable(strSQL, False, sdt, fdt)
                lots.Clear()
                i = 0
                For Each mlot In dt.Rows
                    i = i + 1
                    ShowProgress("Обработка Ia...", dt.Rows.Count, i)
                    If CommonRes.GetDbl(mlot("ActQty")) <= 0 Then Continue For
                    lot = New MfgLotData
                    lot.MfgLotID = mlot("MfgLotID")
                    lot.EntityID = mlot("ComponentFinish")
                    lot.EntityType = "Comp"
                    lot.Qty = CommonRes.GetDbl(mlot("ActQty"))
                    lot.CoopCost = CommonRes.GetDbl(mlot("CoopCost"))
                    lot.NetWeight = CommonRes.GetDbl(mlot("NetWeight"))
                    If mlots2dic.ContainsKey(mlot("MfgLotID")) Then
                        mlots = mlots2dic.Item(mlot("MfgLotID"))
                        For Each dr In mlots
                            ' A consumption row for the lot's own finished component is skipped,
                            ' so an added-component lot never lists its product among its
                            ' materials.
                            If dr("EntityID") = mlot("ComponentFinish") Then Continue For
                            im = New MatlData
                            im.EntityID = dr("EntityID")
                            im.EntityType = dr("EntityType")
                            ' Because CostPct is always 100 here, the quantity is unchanged: a
                            ' SumQty of 12.5 gives 12.5 × 100 / 100 = 12.5.
                            im.Qty = CommonRes.GetDbl(dr("SumQty")) * CommonRes.GetDbl(mlot("CostPct")) / 100
                            im.UnitCode = dr("UnitCode")
                            lot.MData.Add(im)
                        Next
                    End If
                    lots.Add(lot)

                Next

                i = 0
                ' Phase IIa folds the added-component lots into the list that is already sorted.
                ' The match is on EntityID alone; the first match wins, ignoring case, and only
                ' Qty and materials are added to it. An unmatched lot becomes a new group appended
                ' to the end of sglots with no dependency check, so it is costed after every
                ' sorted group.
                For Each lot In lots
                    i = i + 1

                    ShowProgress("Обработка IIa...", lots.Count, i)
                    slot = Nothing
                    For Each rlot In sglots
                        If rlot.EntityID = lot.EntityID Then slot = rlot : Exit For
                    Next
                    If Not slot Is Nothing Then
                        slot.Qty += lot.Qty
                        For Each im In lot.MData
                            If slot.MData.ContainsKey(im.EntityID) Then
                                slot.MData.Item(im.EntityID).Qty += im.Qty
                            Else
                                slot.MData.Add(im.EntityID, New GroupedMfgData(im))
                                slot.MData.Item(im.EntityID).MatlAccKey = accHelper.GetEntityMaterialKey(im.EntityType,
                                im.EntityID, 1)
                                slot.MData.Item(im.EntityID).ExpMatlAccKey = accHelper.GetEntityAccKey(im.EntityType,
                                im.EntityID, "ExpMatl")
                                slot.MData.Item(im.EntityID).ExpMainAccKey = accHelper.GetEntityAccKey(im.EntityType,
                                im.EntityID, "ExpMain")
                                slot.MData.Item(im.EntityID).ExpSalaryAccKey = accHelper.GetEntityAccKey(im.EntityType,
                                im.EntityID, "ExpSalary")
                                slot.MData.Item(im.EntityID).ExpSalaryAccKeys = accHelper.GetEntityAccKeys(im.EntityType,
                                im.EntityID, "ExpSalary")
                                slot.MData.Item(im.EntityID).ExpCoopAccKey = accHelper.GetEntityAccKey(im.EntityType,
                                im.EntityID, "ExpCoop")
                                slot.MData.Item(im.EntityID).ProdAccKey = accHelper.GetEntityAccKey(im.EntityType,
                                im.EntityID, "Production")
                                slot.MData.Item(im.EntityID).CoopDirectAccKey = accHelper.GetEntityAccKey(im.EntityType,
                                im.EntityID, "ExpCoopDirect")
                                slot.MData.Item(im.EntityID).ExpDistribAccKey = accHelper.GetEntityAccKey(im.EntityType,
                                im.EntityID, "ExpDistrib")
                                slot.MData.Item(im.EntityID).ExpDistribAccKeys = accHelper.GetEntityAccKeys(im.EntityType,
                                im.EntityID, "ExpDistrib")
                                slot.MData.Item(im.EntityID).ExpSalesAccKey = accHelper.GetEntityAccKey(im.EntityType,
                               im.EntityID, "ExpSales")
                                slot.MData.Item(im.EntityID).ExpAdminAccKey = accHelper.GetEntityAccKey(im.EntityType,
                               im.EntityID, "ExpAdmin")
                            End If
                        Next
                    Else
                        slot = New GroupedMfgData(lot)
                        ' The group is added to sglots before its keys are set. The list holds the
                        ' same object, so the keys set below are visible through it.
                        sglots.Add(slot)
                        slot.MatlAccKey = accHelper.GetEntityMaterialKey(lot.EntityType, lot.EntityID, 1)
                        slot.ExpMatlAccKey = accHelper.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpMatl")
                        slot.ExpMainAccKey = accHelper.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpMain")
                        slot.ExpSalaryAccKey = accHelper.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpSalary")
                        slot.ExpSalaryAccKeys = accHelper.GetEntityAccKeys(lot.EntityType, lot.EntityID, "ExpSalary")
                        slot.ExpCoopAccKey = accHelper.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpCoop")
                        slot.ProdAccKey = accHelper.GetEntityAccKey(lot.EntityType, lot.EntityID, "Production")
                        slot.CoopDirectAccKey = accHelper.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpCoopDirect")
                        slot.ExpDistribAccKey = accHelper.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpDistrib")
                        slot.ExpDistribAccKeys = accHelper.GetEntityAccKeys(lot.EntityType, lot.EntityID, "ExpDistrib")
                        slot.ExpSalesAccKey = accHelper.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpSales")
                        slot.ExpAdminAccKey = accHelper.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpAdmin")

                        For Each mim In slot.MData.Values
                            slot.MData.Item(mim.EntityID).MatlAccKey = accHelper.GetEntityMaterialKey(mim.EntityType,
                                mim.EntityID, 1)
                            slot.MData.Item(mim.EntityID).ExpMatlAccKey = accHelper.GetEntityAccKey(mim.EntityType,
                                mim.EntityID, "ExpMatl")
                            slot.MData.Item(mim.EntityID).ExpMainAccKey = accHelper.GetEntityAccKey(mim.EntityType,
                                mim.EntityID, "ExpMain")
                            slot.MData.Item(mim.EntityID).ExpSalaryAccKey = accHelper.GetEntityAccKey(mim.EntityType,
                                mim.EntityID, "ExpSalary")
                            slot.MData.Item(mim.EntityID).ExpSalaryAccKeys = accHelper.GetEntityAccKeys(mim.EntityType,
                                mim.EntityID, "ExpSalary")
                            slot.MData.Item(mim.EntityID).ExpCoopAccKey = accHelper.GetEntityAccKey(mim.EntityType,
                                mim.EntityID, "ExpCoop")
                            slot.MData.Item(mim.EntityID).ProdAccKey = accHelper.GetEntityAccKey(mim.EntityType,
                               mim.EntityID, "Production")
                            slot.MData.Item(mim.EntityID).CoopDirectAccKey = accHelper.GetEntityAccKey(mim.EntityType,
                               mim.EntityID, "ExpCoopDirect")
                            slot.MData.Item(mim.EntityID).ExpDistribAccKey = accHelper.GetEntityAccKey(mim.EntityType,
                               mim.EntityID, "ExpDistrib")
                            slot.MData.Item(mim.EntityID).ExpDistribAccKeys = accHelper.GetEntityAccKeys(mim.EntityType,
                               mim.EntityID, "ExpDistrib")
                            slot.MData.Item(mim.EntityID).ExpSalesAccKey = accHelper.GetEntityAccKey(mim.EntityType,
                               mim.EntityID, "ExpSales")
                            slot.MData.Item(mim.EntityID).ExpAdminAccKey = accHelper.GetEntityAccKey(mim.EntityType,
                               mim.EntityID, "ExpAdmin")
                        Next


                    End If

                Next

                ' Table 0 has one row per distinct entity ID across all groups and their
                ' materials. QtyIn totals what the groups produced and QtyOut what they consumed.
                ' An entity that is both made and used shares one row, and its descriptive columns
                ' come from whichever occurrence created it. Cost and CostMfg are filled later, in
                ' phases VI and VII.
                dt1 = New DataTable
                dt1.Columns.Add("No", GetType(Integer))
                dt1.Columns.Add("EntityID", GetType(String))
                dt1.Columns.Add("EntityType", GetType(String))
                dt1.Columns.Add("Description", GetType(String))
                dt1.Columns.Add("QtyIn", GetType(Double))
                dt1.Columns.Add("QtyOut", GetType(Double))
                dt1.Columns.Add("Cost", GetType(Double))
                dt1.Columns.Add("CostMfg", GetType(Double))
                dt1.Columns.Add("MatlAccKey", GetType(String))
                dt1.Columns.Add("MatlAccKeyDesc", GetType(String))
                dt1.Columns.Add("NetWeight", GetType(Double))
                dt1.Columns.Add("TotalWeight", GetType(Double))
                dt1.Columns.Add("LabourCost", GetType(Double))
                ' From here on mlots2dic maps an entity ID to its row in table 0; the lot
                ' consumption rows are no longer needed.
                mlots2dic.Clear()
                ' Holds the total produced quantity per direct cooperation account, ignoring case.
                ' Phase V prices direct cooperation only for accounts whose total exceeds 0.001.
                ' Example: two groups of 40 and 60 on the same account give it a total of 100.
                Dim coopDirKeys As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
                i = 0

                For Each slot In sglots
                    i += 1
                    ShowProgress("Обработка III 0 ...", sglots.Count, i)
                    If Not mlots2dic.ContainsKey(slot.EntityID) Then
                        dr = dt1.NewRow
                        cnt += 1
                        dr("No") = cnt
                        dr("EntityID") = slot.EntityID
                        dr("EntityType") = slot.EntityType

                        dr("Description") = GetStr(GlobalMSSqlHelper.ExecuteScalar(
                          "SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)",
                            slot.EntityType, slot.EntityID))
                        dr("MatlAccKey") = slot.MatlAccKey

                        dr("MatlAccKeyDesc") = GetAccDescription(slot.MatlAccKey, yr, debType)

                        dr("QtyIn") = slot.Qty
                        dr("LabourCost") = slot.LabourCost
                        dr("NetWeight") = slot.NetWeight
                        dr("TotalWeight") = slot.TotalWeight
                        dt1.Rows.Add(dr)
                        mlots = New List(Of DataRow)
                        mlots.Add(dr)
                        mlots2dic.Add(slot.EntityID, mlots)
                    Else
                        dr = mlots2dic.Item(slot.EntityID)(0)
                        ' The row may have been created by a material occurrence. In that case the
                        ' product adds only its quantity, labour and weight, and NetWeight stays
                        ' empty.
                        dr("QtyIn") = GetDbl(dr("QtyIn")) + slot.Qty
                        dr("LabourCost") = GetDbl(dr("LabourCost")) + slot.LabourCost
                        dr("TotalWeight") = GetDbl(dr("TotalWeight")) + slot.TotalWeight
                    End If

                    If slot.CoopDirectAccKey <> Nothing AndAlso Not coopDirKeys.ContainsKey(slot.CoopDirectAccKey) Then
                        coopDirKeys.Add(slot.CoopDirectAccKey, slot.Qty)
                    ElseIf slot.CoopDirectAccKey <> Nothing Then
                        coopDirKeys(slot.CoopDirectAccKey) += slot.Qty
                    End If
                    For Each mim In slot.MData.Values
                        If Not mlots2dic.ContainsKey(mim.EntityID) Then
                            dr = dt1.NewRow
                            cnt += 1
                            dr("No") = cnt
                            dr("EntityID") = mim.EntityID
                            dr("EntityType") = mim.EntityType

                            dr("Description") = GetStr(GlobalMSSqlHelper.ExecuteScalar(
                              "SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)",
                                mim.EntityType, mim.EntityID))
                            dr("MatlAccKey") = mim.MatlAccKey

                            dr("MatlAccKeyDesc") = GetAccDescription(mim.MatlAccKey, yr, debType)

                            dr("QtyOut") = mim.Qty
                            dt1.Rows.Add(dr)
                            mlots = New List(Of DataRow)
                            mlots.Add(dr)
                            mlots2dic.Add(mim.EntityID, mlots)
                        Else
                            dr = mlots2dic.Item(mim.EntityID)(0)
                            dr("QtyOut") = GetDbl(dr("QtyOut")) + mim.Qty
                        End If

                    Next
                Next

                ' A copy goes into the DataSet, so reassigning dt1 does not affect table 0. Phases
                ' VI and VII write their costs into the copy through ds.Tables(0).
                ds.Tables.Add(dt1.Copy)
                dt1 = New DataTable
                dt1.Columns.Add("No", GetType(Integer))
                dt1.Columns.Add("EntityID", GetType(String))
                dt1.Columns.Add("EntityType", GetType(String))
                dt1.Columns.Add("Description", GetType(String))
                dt1.Columns.Add("QtyIn", GetType(Double))
                dt1.Columns.Add("QtyOut", GetType(Double))
                dt1.Columns.Add("ExpMainAccKey", GetType(String))
                dt1.Columns.Add("ExpMainAccKeyDesc", GetType(String))
                dt1.Columns.Add("ExpMatlAccKey", GetType(String))
                dt1.Columns.Add("ExpMatlAccKeyDesc", GetType(String))
                dt1.Columns.Add("ExpSalaryAccKey", GetType(String))
                dt1.Columns.Add("ExpSalaryAccKeyDesc", GetType(String))
                dt1.Columns.Add("MatlAccKey", GetType(String))
                dt1.Columns.Add("MatlAccKeyDesc", GetType(String))
                dt1.Columns.Add("IncomeAccKey", GetType(String))
                dt1.Columns.Add("IncomeAccKeyDesc", GetType(String))
                dt1.Columns.Add("ExpDistribAccKey", GetType(String))
                dt1.Columns.Add("ExpDistribAccKeyDesc", GetType(String))
                dt1.Columns.Add("ExpAdminAccKey", GetType(String))
                dt1.Columns.Add("ExpAdminAccKeyDesc", GetType(String))
                dt1.Columns.Add("ExpSalesAccKey", GetType(String))
                dt1.Columns.Add("ExpSalesAccKeyDesc", GetType(String))
                dt1.Columns.Add("IsFinGood", GetType(Boolean))
                dt1.Columns.Add("IsPurchase", GetType(Boolean))
                dt1.Columns.Add("Amount", GetType(Double))

                ' Finished goods are the finished components of the lots returned for the month,
                ' with the parameters again in month, year order. They are kept as a
                ' case-insensitive set so IsFinGood can be tested by entity ID.
                strSQL = "select distinct m.ComponentFinish from MfgLot m where m.MfgLotID  in (select MfgLotID from [exact].[fGetFinGoodsMfgLots](@PARAM0,@PARAM1))"
                dt = GlobalMSSqlHelper.LoadDataTable(strSQL, False, mn, yr)
                finGoods = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each dr In dt.Rows
                    If GetStr(dr("ComponentFinish")) <> Nothing AndAlso Not finGoods.ContainsKey(GetStr(dr("ComponentFinish"))) Then finGoods.Add(GetStr(dr("ComponentFinish")), GetStr(dr("ComponentFinish")))
                Next
                Debug.WriteLine("MEC5  " + DateTime.Now.ToString())

                expMainCosts = New Dictionary(Of String, ArrayList)(StringComparer.OrdinalIgnoreCase)
                MatlQtys = New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
                grMValues = New Dictionary(Of String, Dictionary(Of Dictionary(Of String, String), Double()))(StringComparer.OrdinalIgnoreCase)
                MValues = New Dictionary(Of String, Double())(StringComparer.OrdinalIgnoreCase)
                stock_early = New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
                matlValues2 = New Dictionary(Of String, Double())
                sglots4 = New Dictionary(Of String, List(Of GroupedMfgData))(StringComparer.OrdinalIgnoreCase)
                i = 0
                mlots2dic.Clear()
                ' Phase III gathers, per group, the expense turnovers to be spread and the weights
                ' to spread them by, and builds the account table. Each turnover is read only once
                ' per account, and once per dimension set for salary accounts. Later groups on the
                ' same account only add their TotalWeight to the denominator.
                For Each slot In sglots
                    i += 1
                    ShowProgress("Обработка III...", sglots.Count, i)
                    If slot.ExpSalaryAccKeys.Count > 0 Then
                        For Each accKey As String In slot.ExpSalaryAccKeys
                            ' Groups with equal LC_PRODUCT and LC_PACK values share one salary
                            ' turnover and pool their weights. Example: two groups of 100 and 200
                            ' with the same dimensions and a turnover of 900 give the entry {900,
                            ' 300}.
                            If accKey <> Nothing AndAlso Not grMValues.ContainsKey(accKey) Then
                                dimValues = New Dictionary(Of Dictionary(Of String, String), Double())(New DimensionComparer())
                                mDims = slot.GetDimensions(New String() {"LC_PRODUCT", "LC_PACK"})
                                AccountDAL.AccountOborot(accKey, sdt, fdt, rCost, rQty, debType, DebitStr, mDims)
                                dimValues.Add(mDims, New Double() {rCost, slot.TotalWeight})
                                grMValues.Add(accKey, dimValues)
                            ElseIf accKey <> Nothing Then
                                mDims = slot.GetDimensions(New String() {"LC_PRODUCT", "LC_PACK"})
                                If Not grMValues(accKey).ContainsKey(mDims) Then
                                    AccountDAL.AccountOborot(accKey, sdt, fdt, rCost, rQty, debType, DebitStr, mDims)
                                    grMValues(accKey).Add(mDims, New Double() {rCost, slot.TotalWeight})
                                Else
                                    grMValues(accKey)(mDims)(1) += slot.TotalWeight
                                End If
                            End If
                        Next
                    ElseIf slot.ExpSalaryAccKey <> Nothing Then
                        If Not grMValues.ContainsKey(slot.ExpSalaryAccKey) Then
                            dimValues = New Dictionary(Of Dictionary(Of String, String), Double())(New DimensionComparer())
                            mDims = slot.GetDimensions(New String() {"LC_PRODUCT", "LC_PACK"})
                            AccountDAL.AccountOborot(slot.ExpSalaryAccKey, sdt, fdt, rCost, rQty, debType, DebitStr, mDims)
                            dimValues.Add(mDims, New Double() {rCost, slot.TotalWeight})
                            grMValues.Add(slot.ExpSalaryAccKey, dimValues)
                        ElseIf slot.ExpSalaryAccKey <> Nothing Then
                            mDims = slot.GetDimensions(New String() {"LC_PRODUCT", "LC_PACK"})
                            If Not grMValues(slot.ExpSalaryAccKey).ContainsKey(mDims) Then
                                AccountDAL.AccountOborot(slot.ExpSalaryAccKey, sdt, fdt, rCost, rQty, debType, DebitStr, mDims)
                                grMValues(slot.ExpSalaryAccKey).Add(mDims, New Double() {rCost, slot.TotalWeight})
                            Else
                                grMValues(slot.ExpSalaryAccKey)(mDims)(1) += slot.TotalWeight
                            End If
                        End If
                    End If
                    ' Distribution turnovers are gathered only for groups that have a main expense
                    ' account, and they are read without dimensions. matlValues2 uses the default
                    ' String comparer, so its keys match only with the same case.
                    If slot.ExpMainAccKey <> Nothing AndAlso slot.ExpDistribAccKeys.Count > 0 Then
                        For Each dKey As String In slot.ExpDistribAccKeys
                            If Not matlValues2.ContainsKey(dKey) Then
                                AccountDAL.AccountOborot(dKey, sdt, fdt, rCost, rQty, debType, DebitStr, Nothing)
                                matlValues2.Add(dKey, New Double() {rCost, slot.TotalWeight})
                            Else
                                matlValues2(dKey)(1) += slot.TotalWeight
                            End If
                        Next
                    ElseIf slot.ExpMainAccKey <> Nothing AndAlso slot.ExpDistribAccKey <> Nothing Then
                        If Not matlValues2.ContainsKey(slot.ExpDistribAccKey) Then
                            AccountDAL.AccountOborot(slot.ExpDistribAccKey, sdt, fdt, rCost, rQty, debType, DebitStr, Nothing)
                            matlValues2.Add(slot.ExpDistribAccKey, New Double() {rCost, slot.TotalWeight})
                        Else
                            matlValues2(slot.ExpDistribAccKey)(1) += slot.TotalWeight
                        End If
                    End If
                    ' The cooperation turnover is read once per account. Both array slots hold the
                    ' same amount, and the allocation below reads slot 0.
                    If slot.ExpCoopAccKey <> Nothing AndAlso Not MValues.ContainsKey(slot.ExpCoopAccKey) Then
                        AccountDAL.AccountOborot(slot.ExpCoopAccKey, sdt, fdt, rCost, rQty, debType, DebitStr, Nothing)
                        MValues.Add(slot.ExpCoopAccKey, New Double() {rCost, rCost})
                    End If
                    ' The account table gets one row per entity ID. When a group has several
                    ' salary or distribution keys, they are joined with commas and get no
                    ' description. sglots4 collects every group for an entity ID, in sglots order,
                    ' for phase VII.
                    If Not mlots2dic.ContainsKey(slot.EntityID) Then
                        dr = dt1.NewRow
                        cnt2 += 1
                        dr("No") = cnt2
                        dr("EntityID") = slot.EntityID
                        dr("EntityType") = slot.EntityType
                        dr("Description") = GetStr(GlobalMSSqlHelper.ExecuteScalar(
                          "SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)",
                            slot.EntityType, slot.EntityID))
                        dr("ExpMainAccKey") = slot.ExpMainAccKey
                        dr("ExpMainAccKeyDesc") = GetAccDescription(slot.ExpMainAccKey, yr, debType)
                        dr("ExpMatlAccKey") = slot.ExpMatlAccKey
                        dr("ExpMatlAccKeyDesc") = GetAccDescription(slot.ExpMatlAccKey, yr, debType)
                        If slot.ExpSalaryAccKeys IsNot Nothing AndAlso slot.ExpSalaryAccKeys.Count > 0 Then
                            dr("ExpSalaryAccKey") = String.Join(",", slot.ExpSalaryAccKeys.ToArray())
                        Else
                            dr("ExpSalaryAccKey") = slot.ExpSalaryAccKey
                            dr("ExpSalaryAccKeyDesc") = GetAccDescription(slot.ExpSalaryAccKey, yr, debType)
                        End If
                        dr("MatlAccKey") = slot.MatlAccKey
                        dr("MatlAccKeyDesc") = GetAccDescription(GetStr(dr("MatlAccKey")), yr, debType)
                        If slot.ExpDistribAccKeys IsNot Nothing AndAlso slot.ExpDistribAccKeys.Count > 0 Then
                            dr("ExpDistribAccKey") = String.Join(",", slot.ExpDistribAccKeys.ToArray())
                        Else
                            dr("ExpDistribAccKey") = slot.ExpDistribAccKey
                            dr("ExpDistribAccKeyDesc") = GetAccDescription(slot.ExpDistribAccKey, yr, debType)
                        End If
                        dr("ExpSalesAccKey") = slot.ExpSalesAccKey
                        dr("ExpSalesAccKeyDesc") = GetAccDescription(slot.ExpSalesAccKey, yr, debType)
                        dr("ExpAdminAccKey") = slot.ExpAdminAccKey
                        dr("ExpAdminAccKeyDesc") = GetAccDescription(slot.ExpAdminAccKey, yr, debType)
                        dr("QtyIn") = slot.Qty
                        dr("IsFinGood") = finGoods.ContainsKey(slot.EntityID)
                        dt1.Rows.Add(dr)
                        mlots = New List(Of DataRow)
                        mlots.Add(dr)
                        mlots2dic.Add(slot.EntityID, mlots)
                        sglots2 = New List(Of GroupedMfgData)
                        sglots2.Add(slot)
                        sglots4.Add(slot.EntityID, sglots2)
                    Else
                        dr = mlots2dic.Item(slot.EntityID)(0)
                        dr("QtyIn") = GetDbl(dr("QtyIn")) + slot.Qty
                        ' The entity may be missing from sglots4 when its row was first created
                        ' for it as a material, so the list is started here in that case.
                        If sglots4.ContainsKey(slot.EntityID) Then
                            sglots4(slot.EntityID).Add(slot)
                        Else
                            sglots2 = New List(Of GroupedMfgData)
                            sglots2.Add(slot)
                            sglots4.Add(slot.EntityID, sglots2)
                        End If
                    End If
                    ' Material rows carry QtyOut and the material's own account keys. A material
                    ' that is also produced later only gets QtyIn added to this same row.
                    For Each mim In slot.MData.Values
                        If Not mlots2dic.ContainsKey(mim.EntityID) Then
                            dr = dt1.NewRow
                            cnt2 += 1
                            dr("No") = cnt2
                            dr("EntityID") = mim.EntityID
                            dr("EntityType") = mim.EntityType
                            dr("Description") = GetStr(GlobalMSSqlHelper.ExecuteScalar(
                              "SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)",
                                mim.EntityType, mim.EntityID))
                            dr("QtyOut") = mim.Qty
                            dr("ExpMainAccKey") = mim.ExpMainAccKey
                            dr("ExpMainAccKeyDesc") = GetAccDescription(mim.ExpMainAccKey, yr, debType)
                            dr("ExpMatlAccKey") = mim.ExpMatlAccKey
                            dr("ExpMatlAccKeyDesc") = GetAccDescription(mim.ExpMatlAccKey, yr, debType)
                            dr("ExpSalaryAccKey") = mim.ExpSalaryAccKey
                            dr("ExpSalaryAccKeyDesc") = GetAccDescription(mim.ExpSalaryAccKey, yr, debType)
                            dr("MatlAccKey") = mim.MatlAccKey
                            dr("MatlAccKeyDesc") = GetAccDescription(GetStr(dr("MatlAccKey")), yr, debType)
                            dt1.Rows.Add(dr)
                            mlots = New List(Of DataRow)
                            mlots.Add(dr)
                            mlots2dic.Add(mim.EntityID, mlots)
                        Else
                            dr = mlots2dic.Item(mim.EntityID)(0)
                            dr("QtyOut") = GetDbl(dr("QtyOut")) + mim.Qty
                        End If
                    Next
                Next

                ' Spreads each cooperation account's turnover over its groups in proportion to
                ' their own CoopCost. Example: a turnover of 100 and three groups with CoopCost
                ' 10, 20 and 30 (CostIn 60). The first gets round(100 × 10/60, 2) = 16.67, leaving
                ' 83.33. The second gets 33.33, leaving 50.00. The last gets the remaining 50.00,
                ' so the shares add up exactly to 100.
                For Each coopKey As String In MValues.Keys
                    coopLots = sglots.Where(Function(sg) sg.ExpCoopAccKey = coopKey).ToList()
                    CostIn = coopLots.Sum(Function(sg) sg.CoopCost)
                    CostOut = MValues(coopKey)(0)
                    ' When either total is at most 0.001, nothing is allocated and the groups keep
                    ' their prior CoopCostDist.
                    If CostIn > 0.001 And CostOut > 0.001 Then
                        i = 0
                        For Each rlot In coopLots
                            i += 1
                            ' Every group but the last gets its rounded share, capped at the
                            ' amount still left. The last group takes the remainder, which absorbs
                            ' the rounding.
                            If i < coopLots.Count Then
                                namt = ExternalFunc.afRound(MValues(coopKey)(0) * (rlot.CoopCost / CostIn), 2)
                                If namt <= CostOut Then
                                    rlot.CoopCostDist = namt
                                    CostOut -= rlot.CoopCostDist
                                Else
                                    rlot.CoopCostDist = CostOut
                                    CostOut = 0
                                End If
                            Else
                                rlot.CoopCostDist = CostOut
                            End If
                        Next
                    End If
                Next

                ' Spreads each salary turnover per dimension set in proportion to TotalWeight,
                ' using the weights pooled in phase III.
                dimCmp = New DimensionComparer()
                For Each salKey As String In grMValues.Keys
                    For Each dimKey As Dictionary(Of String, String) In grMValues(salKey).Keys
                        ' The first pass covers groups whose single salary key and dimensions
                        ' match, and sets LabourCostDist. Example: a turnover of 900 over weights
                        ' 100 and 200 (sumDct 300). The first group gets round(900 × 100/300, 2) =
                        ' 300 and the last gets 900 − 300 = 600.
                        labLots = sglots.Where(Function(sg) sg.ExpSalaryAccKey = salKey AndAlso dimCmp.Equals(sg.GetDimensions(New String() {"LC_PRODUCT", "LC_PACK"}), dimKey)).ToList()
                        sumDct = grMValues(salKey)(dimKey)(1)
                        sumCost = grMValues(salKey)(dimKey)(0)
                        If sumDct > 0.001 Then
                            i = 0
                            For Each rlot In labLots
                                i += 1
                                If i < labLots.Count Then
                                    rlot.LabourCostDist = ExternalFunc.afRound(grMValues(salKey)(dimKey)(0) * (rlot.TotalWeight / sumDct), 2)
                                    sumCost -= rlot.LabourCostDist
                                Else
                                    rlot.LabourCostDist = sumCost
                                End If
                            Next
                        End If
                        ' The second pass covers groups that list the key in ExpSalaryAccKeys, and
                        ' stores a per-key share in LabourCosts. It uses the same turnover and
                        ' total weight, and again the last group takes the remainder.
                        labLots = sglots.Where(Function(sg) sg.ExpSalaryAccKeys.Contains(salKey) AndAlso dimCmp.Equals(sg.GetDimensions(New String() {"LC_PRODUCT", "LC_PACK"}), dimKey)).ToList()
                        sumDct = grMValues(salKey)(dimKey)(1)
                        sumCost = grMValues(salKey)(dimKey)(0)
                        If sumDct > 0.001 Then
                            i = 0
                            For Each rlot In labLots
                                i += 1
                                If i < labLots.Count Then
                                    If Not rlot.LabourCosts.ContainsKey(salKey) Then rlot.LabourCosts.Add(salKey, 0)
                                    rlot.LabourCosts(salKey) = ExternalFunc.afRound(grMValues(salKey)(dimKey)(0) * (rlot.TotalWeight / sumDct), 2)
                                    sumCost -= rlot.LabourCosts(salKey)
                                Else
                                    If Not rlot.LabourCosts.ContainsKey(salKey) Then rlot.LabourCosts.Add(salKey, 0)
                                    rlot.LabourCosts(salKey) = sumCost
                                End If
                            Next
                        End If
                    Next
                Next

                ' Spreads each distribution turnover by TotalWeight in the same way. It covers
                ' groups with a main expense account, first through the single key and then
                ' through the key list.
                For Each distKey As String In matlValues2.Keys
                    distLots = sglots.Where(Function(sg) sg.ExpMainAccKey <> Nothing AndAlso sg.ExpDistribAccKey = distKey).ToList()
                    sumDct = matlValues2(distKey)(1)
                    oamt = matlValues2(distKey)(0)
                    If sumDct > 0.001 Then
                        i = 0
                        For Each rlot In distLots
                            i += 1
                            If i < distLots.Count Then
                                rlot.ExpDistribCostDist = ExternalFunc.afRound(matlValues2(distKey)(0) * (rlot.TotalWeight / sumDct), 2)
                                oamt -= rlot.ExpDistribCostDist
                            Else
                                rlot.ExpDistribCostDist = oamt
                            End If
                        Next
                    End If
                    ' sumDct still holds this account's weight total from above; only the
                    ' remaining amount oamt is reset for the second pass.
                    distLots = sglots.Where(Function(sg) sg.ExpMainAccKey <> Nothing AndAlso sg.ExpDistribAccKeys.Contains(distKey)).ToList()
                    oamt = matlValues2(distKey)(0)
                    If sumDct > 0.001 Then
                        i = 0
                        For Each rlot In distLots
                            i += 1
                            If i < distLots.Count Then
                                If Not rlot.ExpDistribCosts.ContainsKey(distKey) Then rlot.ExpDistribCosts.Add(distKey, 0)
                                rlot.ExpDistribCosts(distKey) = ExternalFunc.afRound(matlValues2(distKey)(0) * (rlot.TotalWeight / sumDct), 2)
                                oamt -= rlot.ExpDistribCosts(distKey)
                            Else
                                If Not rlot.ExpDistribCosts.ContainsKey(distKey) Then rlot.ExpDistribCosts.Add(distKey, 0)
                                rlot.ExpDistribCosts(distKey) = oamt
                            End If
                        Next
                    End If
                Next

                ' The deletes run only after sorting has succeeded and every allocation is
                ' computed. A closed period or a cancelled dialog therefore never reaches them.
                ' The scrap delete depends on the deleteScrap argument.
                DeleteMECostCounting(yr, mn)
                If deleteScrap Then DeleteMEScrapCounting(yr, mn)
                DeleteMEInprocCounting(yr, mn)
                Debug.WriteLine("MEC6  " + DateTime.Now.ToString())

                ' Phase IV gives every (material account, entity) pair used by a group or its
                ' materials an average price. It reads the balance at the first day plus the
                ' month's turnover, once per pair. Example: a balance of 1000 for 50 units plus a
                ' turnover of 500 for 25 units gives 1500 / 75 = 20.
                costList = New ArrayList
                matlPrices = New Dictionary(Of Tuple(Of String, String), ArrayList)(New TupleComparerStringCI())
                i = 0
                For Each slot In sglots
                    i += 1
                    ShowProgress("Обработка IV...", sglots.Count, i)
                    For Each mim In slot.MData.Values
                        If mim.MatlAccKey = Nothing Then Continue For
                        tkey = New Tuple(Of String, String)(mim.MatlAccKey, mim.EntityID)
                        If Not matlPrices.ContainsKey(tkey) Then
                            AccountDAL.AccountSaldo(mim.MatlAccKey, mim.EntityID, sdt, SaldoCost, SaldoQty, False, debType)
                            AccountDAL.AccountOborot2(mim.MatlAccKey, mim.EntityID, sdt, fdt, rCost, rQty, debType, DebitStr, Nothing)
                            ' IIf evaluates both branches, so the division also runs when the
                            ' pooled quantity is zero. With Double values this yields infinity or
                            ' NaN, which is then discarded in favour of 0.
                            MatlCost = IIf(SaldoQty + rQty > 0, (SaldoCost + rCost) / (SaldoQty + rQty), 0)
                            vals = New ArrayList
                            vals.Add(MatlCost)
                            vals.Add(SaldoCost + rCost)
                            vals.Add(SaldoQty + rQty)
                            matlPrices.Add(tkey, vals)
                            ' A negative pooled cost or quantity adds a line to ErrLog. The price
                            ' is still stored, and the run continues.
                            If SaldoCost + rCost < 0 Or SaldoQty + rQty < 0 Then
                                errMsg = "Невалидно салдо за изделие " + mim.EntityID + " " + mim.MatlAccKey
                                ErrLog = ErrLog + errMsg + vbCrLf
                            End If
                        End If
                    Next
                    If slot.MatlAccKey = Nothing Then Continue For
                    tkey = New Tuple(Of String, String)(slot.MatlAccKey, slot.EntityID)
                    If Not matlPrices.ContainsKey(tkey) Then
                        AccountDAL.AccountSaldo(slot.MatlAccKey, slot.EntityID, sdt, SaldoCost, SaldoQty, False, debType)
                        AccountDAL.AccountOborot2(slot.MatlAccKey, slot.EntityID, sdt, fdt, rCost, rQty, debType, DebitStr, Nothing)
                        MatlCost = IIf(SaldoQty + rQty > 0, (SaldoCost + rCost) / (SaldoQty + rQty), 0)
                        vals = New ArrayList
                        vals.Add(MatlCost)
                        vals.Add(SaldoCost + rCost)
                        vals.Add(SaldoQty + rQty)
                        matlPrices.Add(tkey, vals)
                        If SaldoCost + rCost < 0 Or SaldoQty + rQty < 0 Then
                            errMsg = "Невалидно салдо за изделие " + slot.EntityID + " " + slot.MatlAccKey
                            ErrLog = ErrLog + errMsg + vbCrLf
                        End If
                    End If
                Next
                Debug.WriteLine("MEC7  " + DateTime.Now.ToString())

                i = 0
                ' Phase V walks the groups in sorted order, so a producer's cost reaches the pool
                ' before any consumer of it is priced. Every key read here was created in phase
                ' IV.
                For Each slot In sglots
                    i += 1
                    ShowProgress("Обработка V...", sglots.Count, i)
                    For Each mim In slot.MData.Values
                        If mim.MatlAccKey = Nothing Then Continue For
                        tkey = New Tuple(Of String, String)(mim.MatlAccKey, mim.EntityID)
                        ' Each material is costed at the pool's price at this moment, rounded to 2
                        ' decimals. Example: 4 units at 21 give 84.
                        mim.MaterialCost = ExternalFunc.afRound(mim.Qty * matlPrices(tkey)(0), 2)
                        ' When a group consumes its own entity on its own account, that
                        ' consumption is removed from the pool before the group's production is
                        ' priced. The direct cooperation cost for the material is added in this
                        ' case only.
                        If mim.MatlAccKey = slot.MatlAccKey And mim.EntityID = slot.EntityID Then
                            vals = matlPrices(tkey)
                            ' The direct cooperation price is the account's balance plus turnover
                            ' cost divided by its quantity. It is read anew for every group that
                            ' qualifies and is multiplied by the quantity consumed.
                            If mim.CoopDirectAccKey <> Nothing AndAlso coopDirKeys.ContainsKey(mim.CoopDirectAccKey) AndAlso coopDirKeys(mim.CoopDirectAccKey) > 0.001 Then
                                AccountDAL.AccountSaldo(mim.CoopDirectAccKey, sdt, SaldoCost, SaldoQty, False, debType, Nothing)
                                AccountDAL.AccountOborot(mim.CoopDirectAccKey, sdt, fdt, rCost, rQty, debType, DebitStr, Nothing)
                                If SaldoQty + rQty > 0 Then
                                    mim.CoopCostDirect += ExternalFunc.afRound(mim.Qty * (SaldoCost + rCost) / (SaldoQty + rQty), 2)
                                End If
                            End If
                            ' The pool's price is recomputed to 8 decimals after removing the
                            ' consumed cost and quantity; the same IIf caveat applies when the
                            ' quantity reaches zero.
                            vals(1) -= mim.MaterialCostFull
                            vals(2) -= mim.Qty
                            vals(0) = ExternalFunc.afRound(IIf(vals(2) > 0, vals(1) / vals(2), 0), 8)
                        End If
                    Next
                    If slot.MatlAccKey = Nothing Then Continue For
                    tkey = New Tuple(Of String, String)(slot.MatlAccKey, slot.EntityID)
                    vals = matlPrices(tkey)
                    ' The product is valued at the pool price current at this point, which already
                    ' includes every earlier producer of the same pair.
                    slot.MaterialCost = ExternalFunc.afRound(slot.Qty * vals(0), 2)
                    If slot.CoopDirectAccKey <> Nothing AndAlso coopDirKeys.ContainsKey(slot.CoopDirectAccKey) AndAlso coopDirKeys(slot.CoopDirectAccKey) > 0.001 Then
                        AccountDAL.AccountSaldo(slot.CoopDirectAccKey, sdt, SaldoCost, SaldoQty, False, debType, Nothing)
                        AccountDAL.AccountOborot(slot.CoopDirectAccKey, sdt, fdt, rCost, rQty, debType, DebitStr, Nothing)
                        If SaldoQty + rQty > 0 Then
                            slot.CoopCostDirect += ExternalFunc.afRound(slot.Qty * (SaldoCost + rCost) / (SaldoQty + rQty), 2)
                        End If
                    End If
                    ' The group's production joins the pool, so later consumers see the new
                    ' average. Example: a pool of 1500 for 75 units plus a production with
                    ' MaterialCostFull 600 for 25 units gives 2100 / 100 = 21.
                    vals(1) += slot.MaterialCostFull
                    vals(2) += slot.Qty
                    vals(0) = ExternalFunc.afRound(IIf(vals(2) > 0, vals(1) / vals(2), 0), 8)
                Next
                Debug.WriteLine("MEC8  " + DateTime.Now.ToString())

                i = 0
                strSQL = "select exact.fGetQtyOnHandByDate(@PARAM0,@PARAM1,@PARAM2)"
                ' Phase VI writes each table 0 row's final pool price, to 5 decimals. Every row
                ' with a material account was created from a group or material that phase IV
                ' priced, so the lookup finds its key.
                For Each dr In ds.Tables(0).Rows
                    i += 1
                    ShowProgress("Обработка VI...", ds.Tables(0).Rows.Count, i)
                    If GetStr(dr("MatlAccKey")) <> Nothing Then
                        tkey = New Tuple(Of String, String)(GetStr(dr("MatlAccKey")), GetStr(dr("EntityID")))
                        vals = matlPrices(tkey)
                        MatlCost = vals(0)
                        dr("Cost") = ExternalFunc.afRound(MatlCost, 5)
                    End If
                Next

                i = 0
                ' Phase VII sets CostMfg to MaterialCostFull per unit for each entity that groups
                ' produced. When an entity has several groups, the last one in sglots order wins.
                ' A group with materials but no positive MaterialCostFull yields −1. Example: 600
                ' over 25 units gives 24.
                For Each dr In ds.Tables(0).Rows
                    i += 1
                    ShowProgress("Обработка VII...", ds.Tables(0).Rows.Count, i)
                    If sglots4.ContainsKey(GetStr(dr("EntityID"))) Then
                        For Each rlot In sglots4(GetStr(dr("EntityID")))
                            If rlot.Qty <> 0 And rlot.MData.Count = 0 Then
                                dr("CostMfg") = ExternalFunc.afRound(rlot.MaterialCostFull / rlot.Qty, 5)
                            ElseIf rlot.Qty <> 0 And rlot.MData.Count > 0 Then
                                dr("CostMfg") = ExternalFunc.afRound(IIf(rlot.MaterialCostFull > 0, rlot.MaterialCostFull / rlot.Qty, -1), 5)
                            End If
                        Next
                    End If
                Next

                i = 0
                ' Phase VIII totals the groups per main expense account in an ArrayList laid out
                ' as {MaterialCost, Qty, ExpMatl key, ExpSalary key, ExpCoop key, CoopCostDist,
                ' LabourCostDist, ExpDistrib key}. The key entries come from the first group seen
                ' on that account.
                For Each slot In sglots
                    i += 1
                    ShowProgress("Обработка VIII...", sglots.Count, i)
                    If slot.ExpMainAccKey <> Nothing Then
                        If expMainCosts.ContainsKey(slot.ExpMainAccKey) Then
                            vals = expMainCosts(slot.ExpMainAccKey)
                            vals(0) += slot.MaterialCost
                            vals(1) += slot.Qty
                            vals(5) += slot.CoopCostDist
                            vals(6) += slot.LabourCostDist
                        Else
                            vals = New ArrayList
                            vals.Add(slot.MaterialCost)
                            vals.Add(slot.Qty)
                            vals.Add(slot.ExpMatlAccKey)
                            vals.Add(slot.ExpSalaryAccKey)
                            vals.Add(slot.ExpCoopAccKey)
                            vals.Add(slot.CoopCostDist)
                            vals.Add(slot.LabourCostDist)
                            vals.Add(slot.ExpDistribAccKey)
                            expMainCosts.Add(slot.ExpMainAccKey, vals)
                        End If
                    End If
                Next
                Debug.WriteLine("MEC11  " + DateTime.Now.ToString())

                ' This is the expense summary schema. CostPc is a computed column equal to
                ' FullCost divided by Qty.
                dt3 = New DataTable
                dt3.Columns.Add("AccKey", GetType(String))
                dt3.Columns.Add("AccDesc", GetType(String))
                dt3.Columns.Add("ExpMain", GetType(Double))
                dt3.Columns.Add("ExpMainPct", GetType(Double))
                dt3.Columns.Add("ExpSalary", GetType(Double))
                dt3.Columns.Add("CostDirect", GetType(Double))
                dt3.Columns.Add("ExpDirectPct", GetType(Double))
                dt3.Columns.Add("ExpDistrib", GetType(Double))
                dt3.Columns.Add("Qty", GetType(Double))
                dt3.Columns.Add("FullCost", GetType(Double))
                dt3.Columns.Add("CostPc", GetType(Double)).Expression = "FullCost/Qty"
                dt3.Columns.Add("IsPurchase", GetType(Boolean))
                dt3.Columns.Add("ExpMatl", GetType(Double))
                dt3.Columns.Add("ExpCoop", GetType(Double))
                dt3.Columns.Add("ExpMatlAccKey", GetType(String))
                dt3.Columns.Add("ExpCoopAccKey", GetType(String))
                dt3.Columns.Add("ExpSalaryAccKey", GetType(String))
                dt3.Columns.Add("ExpDistribAccKey", GetType(String))
                dt3.Columns.Add("CoopDirectAccKey", GetType(String))
                ' The account table becomes table 1 as a copy. Clear then removes the rows but
                ' keeps the columns, so dt1 is reused with the same schema for the invoice rows.
                ds.Tables.Add(dt1.Copy)
                dt1.Clear()
                Debug.WriteLine("MEC12  " + DateTime.Now.ToString())

                ' Reads the month's closed, non-rejected invoice lines for supplied components and
                ' for entities that are not components. Credit and debit memos (types C and D)
                ' count their corrected quantity instead of Qty. Lines are grouped per entity,
                ' type, unit and income account, with the highest warehouse account number.
                strSQL = "select d.EntityID,d.EntityType,d.UnitCode,sum(case when i.InvoiceType in ('C','D') then 
            exact.fInvDetlCDMemoCorrQty(d.InvoiceDetailID) else d.Qty end) as SumQty, 
            Max(w.AccNumber) as AccNumber,d.ProdAccKey as IncomeAccKey from InvoiceDetail d join InvoiceMaster i on i.InvoiceID=d.InvoiceID left join Component c on c.ID=d.EntityID left join WarehouseMaster w on i.WarehouseMasterID=w.WarehouseMasterID 
            where (c.SupplierID is not null or d.EntityType<>'Comp') and isnull(i.Rejected,0)=0 and i.AccStatus='Close' and Month(i.InvoiceDate)=@PARAM0 
            and Year(i.InvoiceDate)=@PARAM1 group by d.EntityID,d.EntityType,d.UnitCode,d.ProdAccKey"

                dt = GlobalMSSqlHelper.LoadDataTable(strSQL, False, mn, yr)
                recs = New Dictionary(Of String, StockData)(StringComparer.OrdinalIgnoreCase)
                recs2 = New Dictionary(Of String, StockData)(StringComparer.OrdinalIgnoreCase)
                For Each dr In dt.Rows
                    ' Lines are merged per entity and income account, ignoring case. A repeated
                    ' key adds only its quantity; the first line's accounts stay.
                    entityKey = GetStr(dr("EntityID")) + "-" + GetStr(dr("IncomeAccKey"))
                    If recs.ContainsKey(entityKey) Then
                        recs.Item(entityKey).Qty += GetDbl(dr("SumQty"))
                    Else
                        rec = New StockData
                        rec.EntityID = dr("EntityID")
                        rec.EntityType = dr("EntityType")
                        rec.UnitCode = GetStr(dr("UnitCode"))
                        rec.Qty = GetDbl(dr("SumQty"))
                        rec.ExpMatlAccKey = accHelper.GetEntityAccKey(rec.EntityType, rec.EntityID, "ExpMatl")
                        rec.ExpMainAccKey = accHelper.GetEntityAccKey(rec.EntityType, rec.EntityID, "ExpMain")
                        rec.MatlAccKey = accHelper.GetEntityAccKey(rec.EntityType, rec.EntityID, "Materials")
                        ' The stock account gets the warehouse number of the first line for this
                        ' key.
                        rec.StockAccKey = GetAccKeyWithWrhNumber(accHelper.GetEntityAccKey(rec.EntityType, rec.EntityID, "Stock"), GetInt(dr("AccNumber")))
                        rec.ProdAccKey = accHelper.GetEntityAccKey(rec.EntityType, rec.EntityID, "Production")
                        rec.IncomeAccKey = GetStr(dr("IncomeAccKey"))
                        rec.ExpDistribAccKey = accHelper.GetEntityAccKey(rec.EntityType, rec.EntityID, "ExpDistrib")
                        rec.ExpSalesAccKey = accHelper.GetEntityAccKey(rec.EntityType, rec.EntityID, "ExpSales")
                        rec.ExpAdminAccKey = accHelper.GetEntityAccKey(rec.EntityType, rec.EntityID, "ExpAdmin")
                        recs.Add(entityKey, rec)
                    End If
                Next
                Debug.WriteLine("MEC13  " + DateTime.Now.ToString())

                ' Each record is valued at the month's weighted price on its stock account, or on
                ' its materials account when there is no stock account. A record with neither
                ' keeps its initial AccCost. Records are then summed per main expense account into
                ' recs2.
                For Each rec In recs.Values
                    If rec.StockAccKey <> Nothing Then
                        rec.AccCost = ExternalFunc.afRound(rec.Qty * WeightedPriceMonth(rec.StockAccKey, rec.EntityID, yr, mn, debType), 8)
                    ElseIf rec.MatlAccKey <> Nothing Then
                        rec.AccCost = ExternalFunc.afRound(rec.Qty * WeightedPriceMonth(rec.MatlAccKey, rec.EntityID, yr, mn, debType), 8)
                    End If
                    If rec.ExpMainAccKey <> Nothing Then
                        If recs2.ContainsKey(rec.ExpMainAccKey) Then
                            recs2.Item(rec.ExpMainAccKey).Qty += rec.Qty
                            recs2.Item(rec.ExpMainAccKey).AccCost += rec.AccCost
                        Else
                            ' A new StockData built from the first record on the account is
                            ' stored; later records add their Qty and AccCost to it.
                            recs2.Add(rec.ExpMainAccKey, New StockData(rec))
                        End If
                    End If
                Next
                Debug.WriteLine("MEC14  " + DateTime.Now.ToString())


                ' The purchase rows of table 3 are numbered from 1. MatlAccKey falls back from
                ' stock to materials to production account.
                i = 0
                For Each rec In recs.Values
                    i += 1
                    dr = dt1.NewRow
                    dr("No") = i
                    dr("EntityID") = rec.EntityID
                    dr("EntityType") = rec.EntityType

                    dr("Description") = GetStr(GlobalMSSqlHelper.ExecuteScalar(
                      "SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)",
                        rec.EntityType, rec.EntityID))
                    dr("ExpMainAccKey") = rec.ExpMainAccKey
                    dr("ExpMatlAccKey") = rec.ExpMatlAccKey
                    dr("MatlAccKey") = IIf(rec.StockAccKey <> Nothing, _
                        rec.StockAccKey, IIf(rec.MatlAccKey <> Nothing, rec.MatlAccKey, _
                        rec.ProdAccKey))
                    dr("MatlAccKeyDesc") = GetAccDescription(GetStr(dr("MatlAccKey")), yr, debType)
                    dr("IncomeAccKey") = rec.IncomeAccKey
                    dr("IncomeAccKeyDesc") = GetAccDescription(rec.IncomeAccKey, yr, debType)
                    dr("ExpDistribAccKey") = rec.ExpDistribAccKey
                    dr("ExpSalesAccKey") = rec.ExpSalesAccKey
                    dr("ExpAdminAccKey") = rec.ExpAdminAccKey
                    dr("ExpSalesAccKeyDesc") = GetAccDescription(rec.ExpSalesAccKey, yr, debType)
                    dr("ExpAdminAccKeyDesc") = GetAccDescription(rec.ExpAdminAccKey, yr, debType)
                    dr("QtyOut") = rec.Qty
                    dr("IsPurchase") = True
                    dt1.Rows.Add(dr)
                Next
                Debug.WriteLine("MEC15  " + DateTime.Now.ToString())

                ' There is one summary row per main expense account of the purchases. ExpMain,
                ' ExpMatl and FullCost all carry the same cost rounded to 2 decimals, and the
                ' row's description is set only when the account is found.
                For Each rec In recs2.Values
                    dr = dt3.NewRow
                    dr("AccKey") = rec.ExpMainAccKey
                    dtAcc = AccountDAL.GetAccount(yr, rec.ExpMainAccKey, debType)
                    If dtAcc.Rows.Count > 0 Then dr("AccDesc") = dtAcc.Rows(0)("AccountDescription")
                    dr("ExpMain") = ExternalFunc.afRound(rec.AccCost, 2)
                    dr("ExpMatl") = ExternalFunc.afRound(rec.AccCost, 2)
                    dr("Qty") = rec.Qty
                    dr("FullCost") = dr("ExpMain")
                    dr("ExpMatlAccKey") = rec.ExpMatlAccKey
                    dr("ExpDistribAccKey") = rec.ExpDistribAccKey
                    dr("IsPurchase") = 1
                    dt3.Rows.Add(dr)

                Next
                Debug.WriteLine("MEC16  " + DateTime.Now.ToString())

                ' Reads the month's closed, non-rejected invoice lines for components without a
                ' supplier. Credit memos subtract their amount. The outer apply adds the
                ' assembly's main component and its quantity when the function returns one. Lines
                ' are grouped per entity, type, unit and product account.
                strSQL = "select f.ComponentID as MainCompID,v.EntityID,f.Qty as MainCompQty,v.SumQty, v.EntityType,v.UnitCode,
            v.SumAmt,v.ProdAccKey,v.AccNumber from (select d.EntityID,d.EntityType,d.UnitCode,d.ProdAccKey,
            sum(case i.InvoiceType when 'C' then 
            exact.fInvDetlCDMemoCorrQty(d.InvoiceDetailID) when 'D' then exact.fInvDetlCDMemoCorrQty(d.InvoiceDetailID) else d.Qty end) as SumQty,sum(case when i.InvoiceType ='C' then -AmountBGN else AmountBGN end) as SumAmt, Max(w.AccNumber) as AccNumber from InvoiceDetail d join InvoiceMaster i on i.InvoiceID=d.InvoiceID left join Component c on c.ID=d.EntityID  left join WarehouseMaster w on i.WarehouseMasterID=w.WarehouseMasterID where (c.SupplierID is null and d.EntityType='Comp') and isnull(i.Rejected,0)=0 and Month(i.InvoiceDate)=@PARAM0 and Year(i.InvoiceDate)=@PARAM1 and i.AccStatus='Close' group by d.EntityID,d.EntityType,d.UnitCode,d.ProdAccKey) v  outer apply exact.fGetAssemblyMainComponent(v.EntityID,v.SumQty) f"


                dt = GlobalMSSqlHelper.LoadDataTable(strSQL, False, mn, yr)
                recs3 = New Dictionary(Of String, StockData)(StringComparer.OrdinalIgnoreCase)
                recs4 = New Dictionary(Of String, StockData)(StringComparer.OrdinalIgnoreCase)
                For Each dr In dt.Rows
                    ' Merging again ignores case. A repeated key adds quantity and amount, plus
                    ' the main-component quantity when this line has a main component.
                    entityKey = GetStr(dr("EntityID")) + "-" + GetStr(dr("ProdAccKey"))
                    If recs3.ContainsKey(entityKey) Then
                        recs3.Item(entityKey).Qty += GetDbl(dr("SumQty"))
                        recs3.Item(entityKey).AccCost += GetDbl(dr("SumAmt"))
                        If GetStr(dr("MainCompID")) <> Nothing Then
                            recs3.Item(entityKey).MainCompQty += GetDbl(dr("MainCompQty"))
                        End If
                    Else
                        rec = New StockData
                        rec.EntityID = dr("EntityID")
                        If GetStr(dr("MainCompID")) <> Nothing Then
                            rec.MainCompID = dr("MainCompID")
                            rec.MainCompQty = GetDbl(dr("MainCompQty"))
                        End If
                        rec.EntityType = dr("EntityType")
                        rec.UnitCode = GetStr(dr("UnitCode"))
                        rec.Qty = GetDbl(dr("SumQty"))
                        rec.AccCost = GetDbl(dr("SumAmt"))
                        ' Accounts are resolved for the main component when there is one,
                        ' otherwise for the entity itself.
                        rec.ExpMatlAccKey = accHelper.GetEntityAccKey(rec.EntityType, IIf(rec.MainCompID <> Nothing, rec.MainCompID, rec.EntityID), "ExpMatl")
                        rec.ExpMainAccKey = accHelper.GetEntityAccKey(rec.EntityType, IIf(rec.MainCompID <> Nothing, rec.MainCompID, rec.EntityID), "ExpMain")
                        rec.MatlAccKey = accHelper.GetEntityAccKey(rec.EntityType, IIf(rec.MainCompID <> Nothing, rec.MainCompID, rec.EntityID), "Materials")
                        rec.StockAccKey = accHelper.GetEntityAccKey(rec.EntityType, IIf(rec.MainCompID <> Nothing, rec.MainCompID, rec.EntityID), "Stock")
                        rec.ProdAccKey = accHelper.GetEntityAccKey(rec.EntityType, IIf(rec.MainCompID <> Nothing, rec.MainCompID, rec.EntityID), "Production")
                        rec.ExpDistribAccKey = accHelper.GetEntityAccKey(rec.EntityType, IIf(rec.MainCompID <> Nothing, rec.MainCompID, rec.EntityID), "ExpDistrib")
                        rec.ExpSalesAccKey = accHelper.GetEntityAccKey(rec.EntityType, IIf(rec.MainCompID <> Nothing, rec.MainCompID, rec.EntityID), "ExpSales")
                        rec.ExpAdminAccKey = accHelper.GetEntityAccKey(rec.EntityType, IIf(rec.MainCompID <> Nothing, rec.MainCompID, rec.EntityID), "ExpAdmin")
                        rec.IncomeAccKey = GetStr(dr("ProdAccKey"))
                        ' An empty materials account falls back to the stock account, and then an
                        ' empty production account falls back to the materials account. Swapping
                        ' the two lines would change which key reaches ProdAccKey.
                        If rec.MatlAccKey = Nothing And rec.StockAccKey <> Nothing Then _
                            rec.MatlAccKey = rec.StockAccKey
                        If rec.ProdAccKey = Nothing And rec.MatlAccKey <> Nothing Then _
                           rec.ProdAccKey = rec.MatlAccKey
                        ' The warehouse number of the first line for this key is added to the
                        ' production account.
                        rec.ProdAccKey = GetAccKeyWithWrhNumber(rec.ProdAccKey, GetInt(dr("AccNumber")))
                        recs3.Add(entityKey, rec)
                    End If
                Next
                Debug.WriteLine("MEC17  " + DateTime.Now.ToString())


                ' These columns are added after the purchase rows exist, so those rows hold null
                ' in them.
                dt1.Columns.Add("MainCompID", GetType(String))
                dt1.Columns.Add("MainCompQty", GetType(Double))
                For Each rec In recs3.Values
                    ' i is not reset, so the numbering continues after the purchase rows.
                    i += 1
                    dr = dt1.NewRow
                    dr("No") = i
                    dr("EntityID") = rec.EntityID
                    dr("EntityType") = rec.EntityType

                    dr("Description") = GetStr(GlobalMSSqlHelper.ExecuteScalar(
                      "SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)",
                        rec.EntityType, rec.EntityID))
                    dr("ExpMainAccKey") = rec.ExpMainAccKey
                    dr("ExpMatlAccKey") = rec.ExpMatlAccKey
                    dr("MatlAccKey") = IIf(rec.StockAccKey <> Nothing, _
                        rec.StockAccKey, IIf(rec.MatlAccKey <> Nothing, rec.MatlAccKey, _
                        rec.ProdAccKey))
                    dr("MatlAccKeyDesc") = GetAccDescription(GetStr(dr("MatlAccKey")), yr, debType)
                    dr("IncomeAccKey") = rec.IncomeAccKey
                    dr("IncomeAccKeyDesc") = GetAccDescription(rec.IncomeAccKey, yr, debType)
                    dr("ExpDistribAccKey") = rec.ExpDistribAccKey
                    dr("ExpSalesAccKey") = rec.ExpSalesAccKey
                    dr("ExpAdminAccKey") = rec.ExpAdminAccKey
                    dr("ExpSalesAccKeyDesc") = GetAccDescription(rec.ExpSalesAccKey, yr, debType)
                    dr("ExpAdminAccKeyDesc") = GetAccDescription(rec.ExpAdminAccKey, yr, debType)
                    dr("QtyOut") = rec.Qty
                    dr("IsPurchase") = False
                    dr("Amount") = ExternalFunc.afRound(rec.AccCost, 2)
                    dr("MainCompID") = rec.MainCompID

                    dr("MainCompQty") = rec.MainCompQty
                    dt1.Rows.Add(dr)
                Next
                Debug.WriteLine("MEC18  " + DateTime.Now.ToString())

                ' dt3 is added itself rather than as a copy, giving tables 2 and 3 after the two
                ' added earlier.
                ds.Tables.Add(dt3)
                ds.Tables.Add(dt1.Copy)
                MonthEndCost3 = ds
            Else
                ' A closed year period returns Nothing without reading, deleting or writing
                ' anything.
                MonthEndCost3 = Nothing
            End If

    End Function
#End Region
End Class
