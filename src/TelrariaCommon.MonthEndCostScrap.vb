' Computes month-end production costs for one month. It reads closed manufacturing lots and the
' materials they consumed, groups them by product, and orders the groups so that a product is
' costed before any group that consumes it. It then spreads salary, cooperation and distribution
' turnover over the groups. Running unit costs per (account, entity) live in one tuple-keyed
' dictionary and are updated group by group in that order, so a consumed semi-product carries the
' cost already assigned to it. The results come back as a DataSet of quantity, production,
' expense-account cost and invoice-sales tables, with the ordered groups returned through sglots.
' A dialog asks the user for help when the ordering cannot go on by itself.
Option Compare Text

Imports System.Net.Mail
Imports System.ServiceModel
Imports CustCommon.RepFiscDev
Imports Itenso.TimePeriod
Imports RKbaseCommon

Partial Public Class TelrariaCommon
#Region "MonthEndCost"
    Public Shared Function MonthEndCost3(ByVal yr As Integer, ByVal mn As Integer, ByVal deleteScrap As Boolean, ByRef sglots As List(Of GroupedMfgData), ByRef ErrLog As String) As DataSet
        Dim sql As String
        Dim dt As DataTable
        Dim lots As New List(Of MfgLotData)
        Dim dic As New Specialized.OrderedDictionary
        Dim lot As MfgLotData
        Dim mlot As GroupedMfgData
        Dim md As MatlData
        Dim ds_stock As DataTable
        Dim EntityKey As String
        Dim dr_stock() As DataRow
        Dim drL As List(Of DataRow) = New List(Of DataRow)
        Dim dr As DataRow
        Dim ds As New DataSet
        Dim dtdet As New DataTable
        Dim dtInc As New DataTable
        Dim dtStock As DataTable = New DataTable
        Dim dateFrom As Date
        Dim dateTo As Date
        Dim ret As Boolean
        ' Output variables of the AccountDAL calls. Every call overwrites them, so each value must
        ' be used before the next call.
        Dim saldoD, saldoK, oborotD, oborotK As Double
        ' At first this holds the consumption rows of each lot id. It is later cleared and reused
        ' as the EntityID-to-row index for tables 0 and 1.
        Dim dicOperMaster As New Dictionary(Of String, List(Of DataRow))(StringComparer.OrdinalIgnoreCase)
        Dim dicGr As Dictionary(Of String, GroupedMfgData) = New Dictionary(Of String, GroupedMfgData)(StringComparer.OrdinalIgnoreCase)
        ' bgnCurr stays 1 and is passed as the same argument to every account key, balance and
        ' turnover call below.
        Dim bgnCurr As Integer = 1
        Dim maxCnt As Integer
        Dim grLot As GroupedMfgData
        Dim cnt As Integer
        Dim sc1 As Integer
        Dim sc2 As Integer
        sglots = New List(Of GroupedMfgData)
        dateFrom = New Date(yr, mn, 1)
        dateTo = New Date(yr, mn, Date.DaysInMonth(yr, mn))
        ' Shared flag on GroupedMfgData, set before any group is built. Nothing in this method
        ' resets it.
        GroupedMfgData.IsNewProcedure = True
        ret = IsYPClosed(dateFrom)
        If ret Then Return Nothing
        Dim acch As EntityAccountsHelper = New EntityAccountsHelper
        ' Selects lots with status Close, CloseUsr or InCompGo whose MfgDate falls in the month
        ' and that have no additional components; lots with additional components are handled
        ' after sorting. IsCoop is the highest IsCoop flag over the lot's operations, so one
        ' cooperative operation marks the whole lot.
        sql = "SELECT DISTINCT l.*,exact.fMfgLotActQty(l.MfgLotID) AS ActQty,exact.fGetMfgLotCoopCost(l.MfgLotID) AS CoopCost,
            exact.fGetMfgLotLabourCost(l.MfgLotID) AS LabourCost,
            (SELECT MAX(CAST(d.IsCoop AS int)) FROM OperationDetail o JOIN OperationDef d ON d.OperationID=o.OperationID
            WHERE o.MfgLotID=l.MfgLotID) as IsCoop 
            FROM exact.MfgLot l 
            WHERE l.LotStatus in ('Close','CloseUsr','InCompGo') 
            AND MONTH(l.MfgDate)=@PARAM0 AND YEAR(l.MfgDate)=@PARAM1 
            AND NOT EXISTS (SELECT * FROM MfgLotAddComp ma WHERE ma.MfgLotID=l.MfgLotID) "
        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, mn, yr)
        ' Consumption rows for the month, normally several per lot: one per consumed entity, with
        ' its unit and summed quantity.
        sql = "select MfglotID,EntityID,EntityType,UnitCode,SumQty from exact.fGetMonthInventory2(@PARAM0,@PARAM1)"
        ds_stock = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, mn, yr)
        cnt = 0
        ' Groups the consumption rows by lot id so each lot loop below can fetch its materials
        ' with a single lookup. The dictionary has string keys, so the lot id is used in its
        ' string form both when inserting and when looking up.
        For Each dr In ds_stock.Rows
            cnt += 1
            ShowProgress("Зареждане ...", ds_stock.Rows.Count, cnt)
            ' Rows with no entity or with lot id 0 are dropped here, so they never become
            ' materials.
            If RKbaseCommon.CommonRes.GetStr(dr("EntityID")) = Nothing Or RKbaseCommon.CommonRes.GetLong(dr("MfgLotID")) = 0 Then
                Continue For
            End If
            If Not dicOperMaster.ContainsKey(dr("MfgLotID")) Then
                drL = New List(Of DataRow)
                drL.Add(dr)
                dicOperMaster.Add(dr("MfgLotID"), drL)
            Else
                dicOperMaster(dr("MfgLotID")).Add(dr)
            End If
            ' A null SumQty only shows a warning box. The row stays grouped and is later read
            ' through GetDbl like any other row.
            If IsDBNull(dr("SumQty")) Then
                MsgBox("Не е зададена разходна норма за продукт " & RKbaseCommon.CommonRes.GetStr(dr("EntityID")) & ", пр. партида #" & dr("MfgLotID"), MsgBoxStyle.Exclamation, "DraroVo")
            End If
        Next
        cnt = 0
        For Each dr_lot As DataRow In dt.Rows
            cnt += 1
            ShowProgress("Обработка I...", dt.Rows.Count, cnt)
            ' A lot without a positive actual quantity is skipped, so it adds neither output nor
            ' materials.
            If RKbaseCommon.CommonRes.GetDbl(dr_lot("ActQty")) <= 0 Then Continue For
            lot = New MfgLotData
            lot.MfgLotID = dr_lot("MfgLotID")
            lot.EntityID = dr_lot("ComponentFinish")
            ' Every lot output is typed as a component, and that type is also used for its account
            ' key lookups.
            lot.EntityType = "Comp"
            lot.Qty = RKbaseCommon.CommonRes.GetDbl(dr_lot("ActQty"))
            lot.IsCoop = RKbaseCommon.CommonRes.GetBool(dr_lot("IsCoop"))
            lot.LabourCost = RKbaseCommon.CommonRes.GetDbl(dr_lot("LabourCost"))
            lot.CoopCost = RKbaseCommon.CommonRes.GetDbl(dr_lot("CoopCost"))
            ' A lot with no consumption rows is still kept, with an empty material list.
            If dicOperMaster.ContainsKey(dr_lot.Item("MfgLotID")) Then
                drL = dicOperMaster.Item(dr_lot.Item("MfgLotID"))
                For Each dr_stock2 As DataRow In drL
                    md = New MatlData
                    md.EntityID = dr_stock2("EntityID")
                    md.EntityType = dr_stock2("EntityType")
                    md.Qty = RKbaseCommon.CommonRes.GetDbl(dr_stock2("SumQty"))
                    md.UnitCode = dr_stock2("UnitCode")
                    lot.MData.Add(md)
                Next
            End If
            lots.Add(lot)
        Next
        cnt = 0
        ' Merges the lots into one group per EntityKey in the ordered dictionary dic. Insertion
        ' order is first-seen order, and the sorting loop scans in that order. Quantity, labour
        ' cost and cooperation cost add up; materials are merged by EntityID.
        For Each lot In lots
            cnt += 1
            ShowProgress("Обработка II...", lots.Count, cnt)
            If dic.Contains(lot.EntityKey) Then
                mlot = dic(lot.EntityKey)
                mlot.Qty += lot.Qty
                mlot.LabourCost += lot.LabourCost
                mlot.CoopCost += lot.CoopCost
                For Each md In lot.MData
                    ' A material already in the group only adds its quantity. Its account keys
                    ' were fetched when it was first seen, so each group looks them up once per
                    ' entity.
                    If mlot.MData.ContainsKey(md.EntityID) Then
                        mlot.MData(md.EntityID).Qty += md.Qty
                    Else
                        ' A newly seen material gets every key the later stages read: the material
                        ' key used for running costs, the expense keys, and the production key.
                        mlot.MData.Add(md.EntityID, New GroupedMfgData(md))
                        mlot.MData(md.EntityID).MatlAccKey = acch.GetEntityMaterialKey(md.EntityType, md.EntityID, bgnCurr)
                        mlot.MData(md.EntityID).ExpMatlAccKey = acch.GetEntityAccKey(md.EntityType, md.EntityID, "ExpMatl")
                        mlot.MData(md.EntityID).ExpMainAccKey = acch.GetEntityAccKey(md.EntityType, md.EntityID, "ExpMain")
                        mlot.MData(md.EntityID).ExpSalaryAccKey = acch.GetEntityAccKey(md.EntityType, md.EntityID, "ExpSalary")
                        mlot.MData(md.EntityID).ExpCoopAccKey = acch.GetEntityAccKey(md.EntityType, md.EntityID, "ExpCoop")
                        mlot.MData(md.EntityID).ProdAccKey = acch.GetEntityAccKey(md.EntityType, md.EntityID, "Production")
                        mlot.MData(md.EntityID).CoopDirectAccKey = acch.GetEntityAccKey(md.EntityType, md.EntityID, "ExpCoopDirect")
                        mlot.MData(md.EntityID).ExpDistribAccKey = acch.GetEntityAccKey(md.EntityType, md.EntityID, "ExpDistrib")
                        mlot.MData(md.EntityID).ExpSalesAccKey = acch.GetEntityAccKey(md.EntityType, md.EntityID, "ExpSales")
                        mlot.MData(md.EntityID).ExpAdminAccKey = acch.GetEntityAccKey(md.EntityType, md.EntityID, "ExpAdmin")
                    End If
                Next
            Else
                ' A new group is built from the lot itself. Its materials are then walked so each
                ' one gets the same keys that a material merged into an existing group receives.
                mlot = New GroupedMfgData(lot)
                mlot.MatlAccKey = acch.GetEntityMaterialKey(lot.EntityType, lot.EntityID, bgnCurr)
                mlot.ExpMatlAccKey = acch.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpMatl")
                mlot.ExpMainAccKey = acch.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpMain")
                mlot.ExpSalaryAccKey = acch.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpSalary")
                mlot.ExpCoopAccKey = acch.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpCoop")
                mlot.ProdAccKey = acch.GetEntityAccKey(lot.EntityType, lot.EntityID, "Production")
                mlot.CoopDirectAccKey = acch.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpCoopDirect")
                mlot.ExpDistribAccKey = acch.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpDistrib")
                mlot.ExpSalesAccKey = acch.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpSales")
                mlot.ExpAdminAccKey = acch.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpAdmin")
                ' Only properties of the values change here, not the dictionary's membership, so
                ' assigning through the indexer while enumerating Values is allowed.
                For Each mdd In mlot.MData.Values
                    mlot.MData(mdd.EntityID).MatlAccKey = acch.GetEntityMaterialKey(mdd.EntityType, mdd.EntityID, bgnCurr)
                    mlot.MData(mdd.EntityID).ExpMatlAccKey = acch.GetEntityAccKey(mdd.EntityType, mdd.EntityID, "ExpMatl")
                    mlot.MData(mdd.EntityID).ExpMainAccKey = acch.GetEntityAccKey(mdd.EntityType, mdd.EntityID, "ExpMain")
                    mlot.MData(mdd.EntityID).ExpSalaryAccKey = acch.GetEntityAccKey(mdd.EntityType, mdd.EntityID, "ExpSalary")
                    mlot.MData(mdd.EntityID).ExpCoopAccKey = acch.GetEntityAccKey(mdd.EntityType, mdd.EntityID, "ExpCoop")
                    mlot.MData(mdd.EntityID).ProdAccKey = acch.GetEntityAccKey(mdd.EntityType, mdd.EntityID, "Production")
                    mlot.MData(mdd.EntityID).CoopDirectAccKey = acch.GetEntityAccKey(mdd.EntityType, mdd.EntityID, "ExpCoopDirect")
                    mlot.MData(mdd.EntityID).ExpDistribAccKey = acch.GetEntityAccKey(mdd.EntityType, mdd.EntityID, "ExpDistrib")
                    mlot.MData(mdd.EntityID).ExpSalesAccKey = acch.GetEntityAccKey(mdd.EntityType, mdd.EntityID, "ExpSales")
                    mlot.MData(mdd.EntityID).ExpAdminAccKey = acch.GetEntityAccKey(mdd.EntityType, mdd.EntityID, "ExpAdmin")
                Next
                dic.Add(lot.EntityKey, mlot)
            End If
        Next
        cnt = 0
        ' Ordering: each pass moves every group that is not waiting on another group into sglots.
        ' maxCnt only scales the progress display.
        maxCnt = dic.Count
        sc1 = sglots.Count
        ' Runs until every group has moved to sglots, either automatically or by the user's choice
        ' in the dialog.
        While dic.Count > 0
            ShowProgress("Сортиране...", maxCnt, sglots.Count)
            cnt = 0
            ' dic(cnt) reads by position. After a Remove, the next group slides into the same
            ' position, so cnt only advances when the current group stays.
            While cnt < dic.Count
                grLot = dic(cnt)
                ret = False
                ' A group is blocked when one of its materials is the product of a group still in
                ' dic, on the same non-empty material key, and the blocked group's own key
                ' differs. A group consuming its own product does not block itself, because its
                ' key equals the material's key. Example: group B uses A, and A's group is still
                ' waiting under A's key, so B stays and A moves first.
                For Each mdd As GroupedMfgData In grLot.MData.Values
                    For Each mlot2 As GroupedMfgData In dic.Values
                        ' Under Option Compare Text this equality ignores case, as do the other
                        ' EntityID comparisons in this method, which matches the case-insensitive
                        ' dictionaries.
                        If mdd.EntityID = mlot2.EntityID Then
                            If mlot2.MatlAccKey <> "" AndAlso mlot2.MatlAccKey = mdd.MatlAccKey AndAlso grLot.MatlAccKey <> mdd.MatlAccKey Then
                                ret = True
                                Exit For
                            End If
                        End If
                    Next
                    If ret Then Exit For
                Next
                ' Unblocked groups are appended in scan order, and that is the order in which
                ' their unit costs are updated later.
                If Not ret Then
                    sglots.Add(grLot)
                    dic.Remove(grLot.EntityKey)
                Else
                    cnt += 1
                End If
            End While
            sc2 = sglots.Count
            ' No group moved during this pass, so the remaining groups wait on each other. The
            ' user picks which ones to place next.
            If sc1 = sc2 Then
                Dim frm As frmMonthEndSort = New frmMonthEndSort
                Dim dtSort As DataTable = New DataTable
                dtSort.Columns.Add("EntityID", GetType(String))
                dtSort.Columns.Add("EntityKey", GetType(String))
                dtSort.Columns.Add("EntityDesc", GetType(String))
                dtSort.Columns.Add("AccKey", GetType(String))
                dtSort.Columns.Add("AccDesc", GetType(String))
                dtSort.Columns.Add("Selected", GetType(Boolean))
                ' EntityDesc comes from one scalar query per group. AccKey is looked up again
                ' here, while AccDesc describes the group's stored MatlAccKey.
                For i = 0 To dic.Count - 1
                    grLot = dic(i)
                    dr = dtSort.NewRow()
                    dr("EntityID") = grLot.EntityID
                    dr("EntityDesc") = RKbaseCommon.CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)", grLot.EntityType, grLot.EntityID))
                    dr("AccKey") = GetEntityMaterialKey(grLot.EntityType, grLot.EntityID, bgnCurr)
                    dr("AccDesc") = GetAccDescription(grLot.MatlAccKey, yr, bgnCurr)
                    dr("EntityKey") = grLot.EntityKey
                    dtSort.Rows.Add(dr)
                Next
                frm.dgItems.DataSource = dtSort
                Dim dlgRes As Windows.Forms.DialogResult = frm.ShowDialog
                frm.Dispose()
                ' Checked rows move in table order, which is dic's order. If OK is pressed with
                ' nothing checked, the next pass again moves nothing and the dialog opens again.
                If dlgRes = Windows.Forms.DialogResult.OK Then
                    For Each dr In dtSort.Rows
                        If RKbaseCommon.CommonRes.GetBool(dr("Selected")) Then
                            sglots.Add(dic(RKbaseCommon.CommonRes.GetStr(dr("EntityKey"))))
                            dic.Remove(RKbaseCommon.CommonRes.GetStr(dr("EntityKey")))
                        End If
                    Next
                Else
                    ' Leaves before any Delete call, but sglots keeps the groups ordered so far.
                    Return Nothing
                End If
            Else
                ' Progress was made, so the next pass compares against the new count.
                sc1 = sglots.Count
            End If
        End While

        ' Lots that have additional components. This query gives each lot's own product with the
        ' share from fGetCostPct. The next query adds its additional components into the same
        ' table, and both kinds of row point to the same consumption rows of the lot.
        sql = "select l.MfgLotID,l.ComponentFinish,exact.fMfgLotActQty(l.MfgLotID) as ActQty,exact.fGetCostPct(l.MfgLotID) as CostPct from exact.MfgLot l where l.LotStatus in ('Close','CloseUsr','InCompGo') and month(l.MfgDate)=@PARAM0 and YEAR(l.MfgDate)=@PARAM1 and exists (select * from MfgLotAddComp ma where ma.MfgLotID=l.MfgLotID) "
        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, mn, yr)
        ' An additional component's quantity is its Qty (1 when null) times the lot's actual
        ' quantity. Example: Qty 2 on a lot that made 50 gives 100.
        sql = "select l.MfgLotID,a.AddComponentID as ComponentFinish,isnull(a.Qty,1)*exact.fMfgLotActQty(l.MfgLotID) as ActQty,a.CostPct from exact.MfgLot l,exact.MfgLotAddComp a where l.MfgLotID=a.MfgLotID and l.LotStatus in ('Close','CloseUsr','InCompGo') and month(l.MfgDate)=@PARAM0 and YEAR(l.MfgDate)=@PARAM1"
        MSSqlHelper.GlobalMSSqlHelper.FillDataTable(dt, sql, False, mn, yr)
        ' The list is reused for this second batch; its earlier entries are already folded into
        ' the groups.
        lots.Clear()
        cnt = 0
        For Each dr_lot As DataRow In dt.Rows
            cnt += 1
            ShowProgress("Обработка Ia...", dt.Rows.Count, cnt)
            If RKbaseCommon.CommonRes.GetDbl(dr_lot("ActQty")) <= 0 Then Continue For
            ' These outputs carry no labour or cooperation cost, so only quantities and materials
            ' reach their groups.
            lot = New MfgLotData
            lot.MfgLotID = dr_lot("MfgLotID")
            lot.EntityID = dr_lot("ComponentFinish")
            lot.EntityType = "Comp"
            lot.Qty = RKbaseCommon.CommonRes.GetDbl(dr_lot("ActQty"))
            ' dicOperMaster still holds the per-lot consumption rows at this point; it is cleared
            ' only when table 0 is built.
            If dicOperMaster.ContainsKey(dr_lot.Item("MfgLotID")) Then
                drL = dicOperMaster.Item(dr_lot.Item("MfgLotID"))
                For Each dr_stock2 In drL
                    ' The output's own entity is not taken as its own material.
                    If dr_stock2("EntityID") = dr_lot("ComponentFinish") Then Continue For
                    md = New MatlData
                    md.EntityID = dr_stock2("EntityID")
                    md.EntityType = dr_stock2("EntityType")
                    ' Each output takes its CostPct share of the lot's consumption. Example: 200
                    ' consumed with CostPct 25 gives 50 on this output.
                    md.Qty = RKbaseCommon.CommonRes.GetDbl(dr_stock2("SumQty")) * RKbaseCommon.CommonRes.GetDbl(dr_lot("CostPct")) / 100
                    md.UnitCode = dr_stock2("UnitCode")
                    lot.MData.Add(md)
                Next
            End If
            lots.Add(lot)
        Next
        cnt = 0
        For Each lot In lots
            cnt += 1
            ShowProgress("Обработка IIa...", lots.Count, cnt)
            mlot = Nothing
            ' Matching is by EntityID against the already sorted groups, and the first match takes
            ' the lot.
            For Each grLot In sglots
                If grLot.EntityID = lot.EntityID Then
                    mlot = grLot
                    Exit For
                End If
            Next
            If Not mlot Is Nothing Then
                mlot.Qty += lot.Qty
                For Each md In lot.MData
                    If mlot.MData.ContainsKey(md.EntityID) Then
                        mlot.MData(md.EntityID).Qty += md.Qty
                    Else
                        mlot.MData.Add(md.EntityID, New GroupedMfgData(md))
                        mlot.MData(md.EntityID).MatlAccKey = acch.GetEntityMaterialKey(md.EntityType, md.EntityID, bgnCurr)
                        mlot.MData(md.EntityID).ExpMatlAccKey = acch.GetEntityAccKey(md.EntityType, md.EntityID, "ExpMatl")
                        mlot.MData(md.EntityID).ExpMainAccKey = acch.GetEntityAccKey(md.EntityType, md.EntityID, "ExpMain")
                        mlot.MData(md.EntityID).ExpSalaryAccKey = acch.GetEntityAccKey(md.EntityType, md.EntityID, "ExpSalary")
                        mlot.MData(md.EntityID).ExpCoopAccKey = acch.GetEntityAccKey(md.EntityType, md.EntityID, "ExpCoop")
                        mlot.MData(md.EntityID).ProdAccKey = acch.GetEntityAccKey(md.EntityType, md.EntityID, "Production")
                        mlot.MData(md.EntityID).CoopDirectAccKey = acch.GetEntityAccKey(md.EntityType, md.EntityID, "ExpCoopDirect")
                        mlot.MData(md.EntityID).ExpDistribAccKey = acch.GetEntityAccKey(md.EntityType, md.EntityID, "ExpDistrib")
                        mlot.MData(md.EntityID).ExpSalesAccKey = acch.GetEntityAccKey(md.EntityType, md.EntityID, "ExpSales")
                        mlot.MData(md.EntityID).ExpAdminAccKey = acch.GetEntityAccKey(md.EntityType, md.EntityID, "ExpAdmin")
                    End If
                Next
            Else
                ' A product not found becomes a new group appended after all sorted groups. It is
                ' costed last and never passes the ordering check.
                mlot = New GroupedMfgData(lot)
                sglots.Add(mlot)
                mlot.MatlAccKey = acch.GetEntityMaterialKey(lot.EntityType, lot.EntityID, bgnCurr)
                mlot.ExpMatlAccKey = acch.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpMatl")
                mlot.ExpMainAccKey = acch.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpMain")
                mlot.ExpSalaryAccKey = acch.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpSalary")
                mlot.ExpCoopAccKey = acch.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpCoop")
                mlot.ProdAccKey = acch.GetEntityAccKey(lot.EntityType, lot.EntityID, "Production")
                mlot.CoopDirectAccKey = acch.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpCoopDirect")
                mlot.ExpDistribAccKey = acch.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpDistrib")
                mlot.ExpSalesAccKey = acch.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpSales")
                mlot.ExpAdminAccKey = acch.GetEntityAccKey(lot.EntityType, lot.EntityID, "ExpAdmin")
                For Each mdd In mlot.MData.Values
                    mlot.MData(mdd.EntityID).MatlAccKey = acch.GetEntityMaterialKey(mdd.EntityType, mdd.EntityID, bgnCurr)
                    mlot.MData(mdd.EntityID).ExpMatlAccKey = acch.GetEntityAccKey(mdd.EntityType, mdd.EntityID, "ExpMatl")
                    mlot.MData(mdd.EntityID).ExpMainAccKey = acch.GetEntityAccKey(mdd.EntityType, mdd.EntityID, "ExpMain")
                    mlot.MData(mdd.EntityID).ExpSalaryAccKey = acch.GetEntityAccKey(mdd.EntityType, mdd.EntityID, "ExpSalary")
                    mlot.MData(mdd.EntityID).ExpCoopAccKey = acch.GetEntityAccKey(mdd.EntityType, mdd.EntityID, "ExpCoop")
                    mlot.MData(mdd.EntityID).ProdAccKey = acch.GetEntityAccKey(mdd.EntityType, mdd.EntityID, "Production")
                    mlot.MData(mdd.EntityID).CoopDirectAccKey = acch.GetEntityAccKey(mdd.EntityType, mdd.EntityID, "ExpCoopDirect")
                    mlot.MData(mdd.EntityID).ExpDistribAccKey = acch.GetEntityAccKey(mdd.EntityType, mdd.EntityID, "ExpDistrib")
                    mlot.MData(mdd.EntityID).ExpSalesAccKey = acch.GetEntityAccKey(mdd.EntityType, mdd.EntityID, "ExpSales")
                    mlot.MData(mdd.EntityID).ExpAdminAccKey = acch.GetEntityAccKey(mdd.EntityType, mdd.EntityID, "ExpAdmin")
                Next
            End If
        Next
        ' Table 0 has one row per entity, whether it is a product, a material or both. Produced
        ' quantity goes to QtyIn and consumed quantity to QtyOut. Cost and CostMfg are filled
        ' later on the copy stored in the DataSet.
        dt = New DataTable
        dt.Columns.Add("No", GetType(Integer))
        dt.Columns.Add("EntityID", GetType(String))
        dt.Columns.Add("EntityType", GetType(String))
        dt.Columns.Add("Description", GetType(String))
        dt.Columns.Add("QtyIn", GetType(Double))
        dt.Columns.Add("QtyOut", GetType(Double))
        dt.Columns.Add("Cost", GetType(Double))
        dt.Columns.Add("CostMfg", GetType(Double))
        dt.Columns.Add("MatlAccKey", GetType(String))
        dt.Columns.Add("MatlAccKeyDesc", GetType(String))
        dt.Columns.Add("Saldo", GetType(Double))
        dt.Columns.Add("LabourCost", GetType(Double))
        dt.Columns.Add("CoopCost", GetType(Double))
        Dim cnt1 As Integer
        Dim cnt2 As Integer
        Dim SubCostFullCost As Double
        Dim dicsum As Dictionary(Of String, Double)
        ' Reused as the EntityID-to-row index. The per-lot grouping is not needed after the loops
        ' above.
        dicOperMaster.Clear()
        dicsum = New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
        cnt = 0
        For Each mlot In sglots
            cnt += 1
            ShowProgress("Обработка III 0 ...", sglots.Count, cnt)
            ' When an entity shows up again, as product or material, its existing row is updated.
            ' The first occurrence fixes the row's description and material key.
            If Not dicOperMaster.ContainsKey(mlot.EntityID) Then
                dr = dt.NewRow
                cnt1 += 1
                dr("No") = cnt1
                dr("EntityID") = mlot.EntityID
                dr("EntityType") = mlot.EntityType
                dr("Description") = RKbaseCommon.CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)", mlot.EntityType, mlot.EntityID))
                dr("MatlAccKey") = mlot.MatlAccKey
                dr("MatlAccKeyDesc") = GetAccDescription(mlot.MatlAccKey, yr, bgnCurr)
                dr("QtyIn") = mlot.Qty
                dr("LabourCost") = mlot.LabourCost
                dr("CoopCost") = mlot.CoopCost
                dt.Rows.Add(dr)
                drL = New List(Of DataRow)
                drL.Add(dr)
                dicOperMaster.Add(mlot.EntityID, drL)
            Else
                dr = dicOperMaster(mlot.EntityID)(0)
                dr("QtyIn") = RKbaseCommon.CommonRes.GetDbl(dr("QtyIn")) + mlot.Qty
                dr("LabourCost") = RKbaseCommon.CommonRes.GetDbl(dr("LabourCost")) + mlot.LabourCost
                dr("CoopCost") = RKbaseCommon.CommonRes.GetDbl(dr("CoopCost")) + mlot.CoopCost
            End If
            ' dicsum totals produced quantity per direct-cooperation account. A total above 0.001
            ' later decides whether that account is charged per unit.
            If mlot.CoopDirectAccKey <> Nothing Then
                If Not dicsum.ContainsKey(mlot.CoopDirectAccKey) Then
                    dicsum.Add(mlot.CoopDirectAccKey, mlot.Qty)
                Else
                    dicsum(mlot.CoopDirectAccKey) += mlot.Qty
                End If
            End If
            For Each mdd As GroupedMfgData In mlot.MData.Values
                If Not dicOperMaster.ContainsKey(mdd.EntityID) Then
                    dr = dt.NewRow
                    cnt1 += 1
                    dr("No") = cnt1
                    dr("EntityID") = mdd.EntityID
                    dr("EntityType") = mdd.EntityType
                    dr("Description") = RKbaseCommon.CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)", mdd.EntityType, mdd.EntityID))
                    dr("MatlAccKey") = mdd.MatlAccKey
                    dr("MatlAccKeyDesc") = GetAccDescription(mdd.MatlAccKey, yr, bgnCurr)
                    dr("QtyOut") = mdd.Qty
                    dt.Rows.Add(dr)
                    drL = New List(Of DataRow)
                    drL.Add(dr)
                    dicOperMaster.Add(mdd.EntityID, drL)
                Else
                    dr = dicOperMaster(mdd.EntityID)(0)
                    dr("QtyOut") = RKbaseCommon.CommonRes.GetDbl(dr("QtyOut")) + mdd.Qty
                End If
            Next
        Next
        ' A copy is stored, so the later Cost and CostMfg updates go through ds.Tables(0), not
        ' through dt.
        ds.Tables.Add(dt.Copy)

        ' Columns for table 1. The same dt is later cleared and refilled with invoice rows, which
        ' is why it is copied into the DataSet before each reuse.
        dt = New DataTable
        dt.Columns.Add("No", GetType(Integer))
        dt.Columns.Add("EntityID", GetType(String))
        dt.Columns.Add("EntityType", GetType(String))
        dt.Columns.Add("Description", GetType(String))
        dt.Columns.Add("QtyIn", GetType(Double))
        dt.Columns.Add("QtyOut", GetType(Double))
        dt.Columns.Add("ExpMainAccKey", GetType(String))
        dt.Columns.Add("ExpMainAccKeyDesc", GetType(String))
        dt.Columns.Add("ExpMatlAccKey", GetType(String))
        dt.Columns.Add("ExpCoopAccKey", GetType(String))
        dt.Columns.Add("ExpSalaryAccKey", GetType(String))
        dt.Columns.Add("MatlAccKey", GetType(String))
        dt.Columns.Add("MatlAccKeyDesc", GetType(String))
        dt.Columns.Add("ProdAccKey", GetType(String))
        dt.Columns.Add("IncomeAccKey", GetType(String))
        dt.Columns.Add("IncomeAccKeyDesc", GetType(String))
        dt.Columns.Add("ExpDistribAccKey", GetType(String))
        dt.Columns.Add("IsFinGood", GetType(Boolean))
        dt.Columns.Add("IsPurchase", GetType(Boolean))
        dt.Columns.Add("Amount", GetType(Double))
        dt.Columns.Add("ExpAdminAccKey", GetType(String))
        dt.Columns.Add("ExpSalesAccKey", GetType(String))
        dt.Columns.Add("CustomerType", GetType(String))

        ' Products of the lots returned by fGetFinGoodsMfgLots. Only membership in this set is
        ' used, to fill IsFinGood.
        sql = "select distinct m.ComponentFinish from MfgLot m where m.MfgLotID  in (select MfgLotID from [exact].[fGetFinGoodsMfgLots](@PARAM0,@PARAM1))"
        dtInc = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, mn, yr)
        Dim fingoods As Dictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each drr As DataRow In dtInc.Rows
            If RKbaseCommon.CommonRes.GetStr(drr("ComponentFinish")) <> Nothing AndAlso Not fingoods.ContainsKey(RKbaseCommon.CommonRes.GetStr(drr("ComponentFinish"))) Then
                fingoods.Add(RKbaseCommon.CommonRes.GetStr(drr("ComponentFinish")), RKbaseCommon.CommonRes.GetStr(drr("ComponentFinish")))
            End If
        Next
        ' Timestamps written to the debug output between stages; they do not affect the results.
        Dim dts = DateTime.Now
        Debug.WriteLine("MEC5  " & dts.ToString)
        ' Per-account accumulators for the later stages. dic4 and dic5 hold salary and cooperation
        ' turnover. dic7 holds totals per main expense account, and dic3 and dic2 hold material
        ' cost per material-expense and distribution account. dic8 holds distribution turnover
        ' with its undistributed rest, and dic9 the groups of each product.
        Dim dic7 As Dictionary(Of String, System.Collections.ArrayList) = New Dictionary(Of String, System.Collections.ArrayList)(StringComparer.OrdinalIgnoreCase)
        Dim dic3 As Dictionary(Of String, Double) = New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
        Dim dic4 As Dictionary(Of String, Double()) = New Dictionary(Of String, Double())(StringComparer.OrdinalIgnoreCase)
        Dim dic5 As Dictionary(Of String, Double()) = New Dictionary(Of String, Double())(StringComparer.OrdinalIgnoreCase)
        Dim dic2 As Dictionary(Of String, Double) = New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
        Dim dic8 As Dictionary(Of String, Double()) = New Dictionary(Of String, Double())
        Dim dic9 As Dictionary(Of String, List(Of GroupedMfgData)) = New Dictionary(Of String, List(Of GroupedMfgData))(StringComparer.OrdinalIgnoreCase)
        Dim li As System.Collections.ArrayList
        Dim lot2 As GroupedMfgData
        cnt = 0
        dicOperMaster.Clear()
        For Each mlot In sglots
            cnt += 1
            ShowProgress("Обработка III...", sglots.Count, cnt)
            ' Each salary account's month debit turnover is read once. Both array slots start with
            ' it, but only slot 0 is read when it is spread.
            If mlot.ExpSalaryAccKey <> Nothing AndAlso Not dic4.ContainsKey(mlot.ExpSalaryAccKey) Then
                AccountDAL.AccountOborot(mlot.ExpSalaryAccKey, dateFrom, dateTo, oborotD, oborotK, bgnCurr, RKbaseCommon.AccountHelper.DebitStr)
                dic4.Add(mlot.ExpSalaryAccKey, {oborotD, oborotD})
            End If
            If mlot.ExpCoopAccKey <> Nothing AndAlso Not dic5.ContainsKey(mlot.ExpCoopAccKey) Then
                AccountDAL.AccountOborot(mlot.ExpCoopAccKey, dateFrom, dateTo, oborotD, oborotK, bgnCurr, RKbaseCommon.AccountHelper.DebitStr)
                dic5.Add(mlot.ExpCoopAccKey, {oborotD, oborotD})
            End If
            For Each mdd As GroupedMfgData In mlot.MData.Values
                ' When a group and one of its materials share a main expense account, both keys
                ' are blanked. An empty string compares equal to Nothing, so that group's row
                ' shows an empty ExpMainAccKey and the group is left out of the main-expense
                ' totals.
                If mlot.ExpMainAccKey <> Nothing AndAlso mlot.ExpMainAccKey = mdd.ExpMainAccKey Then
                    mlot.ExpMainAccKey = ""
                    mdd.ExpMainAccKey = ""
                End If
            Next
            ' One table 1 row per product entity. dic9 collects every group of the entity so
            ' CostMfg can later be set from them.
            If Not dicOperMaster.ContainsKey(mlot.EntityID) Then
                dr = dt.NewRow
                cnt2 += 1
                dr("No") = cnt2
                dr("EntityID") = mlot.EntityID
                dr("EntityType") = mlot.EntityType
                dr("Description") = RKbaseCommon.CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)", mlot.EntityType, mlot.EntityID))
                dr("ExpMainAccKey") = mlot.ExpMainAccKey
                dr("ExpMainAccKeyDesc") = GetAccDescription(mlot.ExpMainAccKey, yr, bgnCurr)
                dr("ExpMatlAccKey") = mlot.ExpMatlAccKey
                dr("ExpSalaryAccKey") = mlot.ExpSalaryAccKey
                dr("ExpCoopAccKey") = mlot.ExpCoopAccKey
                dr("MatlAccKey") = mlot.MatlAccKey
                dr("MatlAccKeyDesc") = GetAccDescription(mlot.MatlAccKey, yr, bgnCurr)
                dr("ProdAccKey") = mlot.ProdAccKey
                dr("ExpDistribAccKey") = mlot.ExpDistribAccKey
                dr("QtyIn") = mlot.Qty
                dr("IsFinGood") = fingoods.ContainsKey(mlot.EntityID)
                dt.Rows.Add(dr)
                drL = New List(Of DataRow)
                drL.Add(dr)
                dicOperMaster.Add(mlot.EntityID, drL)

                Dim gmd As List(Of GroupedMfgData) = New List(Of GroupedMfgData)
                gmd.Add(mlot)
                dic9.Add(mlot.EntityID, gmd)
            Else
                dr = dicOperMaster(mlot.EntityID)(0)
                dr("QtyIn") = RKbaseCommon.CommonRes.GetDbl(dr("QtyIn")) + mlot.Qty
                ' The else branch runs when the entity first entered the table as a material of an
                ' earlier group, so dic9 has no list for it yet.
                If dic9.ContainsKey(mlot.EntityID) Then
                    dic9(mlot.EntityID).Add(mlot)
                Else
                    Dim gmd As List(Of GroupedMfgData) = New List(Of GroupedMfgData)
                    gmd.Add(mlot)
                    dic9.Add(mlot.EntityID, gmd)
                End If

            End If
            ' Material rows here carry only a description and QtyOut; no account keys are written
            ' for them.
            For Each mdd As GroupedMfgData In mlot.MData.Values
                If Not dicOperMaster.ContainsKey(mdd.EntityID) Then
                    dr = dt.NewRow
                    cnt2 += 1
                    dr("No") = cnt2
                    dr("EntityID") = mdd.EntityID
                    dr("EntityType") = mdd.EntityType
                    dr("Description") = RKbaseCommon.CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)", mdd.EntityType, mdd.EntityID))
                    dr("QtyOut") = mdd.Qty
                    dt.Rows.Add(dr)
                    drL = New List(Of DataRow)
                    drL.Add(dr)
                    dicOperMaster.Add(mdd.EntityID, drL)
                Else
                    dr = dicOperMaster(mdd.EntityID)(0)
                    dr("QtyOut") = RKbaseCommon.CommonRes.GetDbl(dr("QtyOut")) + mdd.Qty
                End If
            Next
        Next
        ' Spreads each cooperation account's month debit turnover over its groups in proportion to
        ' CoopCost. Every group but the last gets its rounded share, capped at what is left; the
        ' last takes the rest, so the pieces add up to the turnover. Example: 1000 over CoopCost
        ' 30 and 70 gives 300.00, then 700. If either total is at most 0.001, nothing is assigned.
        For Each ma As String In dic5.Keys
            Dim ll As List(Of GroupedMfgData) = sglots.Where(Function(lg) lg.ExpCoopAccKey = ma).ToList()
            Dim sumcoop As Double = ll.Sum(Function(sg) sg.CoopCost)
            Dim lamt As Double = dic5.Item(ma)(0)
            If sumcoop > 0.001 And lamt > 0.001 Then
                cnt = 0
                For Each mlot In ll
                    cnt += 1
                    If cnt < ll.Count Then
                        Dim totr As Double = afRound(dic5.Item(ma)(0) * (mlot.CoopCost / sumcoop), 2)
                        If totr <= lamt Then
                            mlot.CoopCostDist = totr
                            lamt -= mlot.CoopCostDist
                        Else
                            mlot.CoopCostDist = lamt
                            lamt = 0
                        End If
                    Else
                        mlot.CoopCostDist = lamt
                    End If
                Next
            End If
        Next
        ' Salary turnover is spread by LabourCost, largest first, so the rounding rest lands on
        ' the smallest labour cost. Example: 1000 over 60, 30 and 10 gives 600, 300 and then the
        ' 100 left. The last group is assigned only when something positive remains, and the
        ' turnover itself is not checked.
        For Each ma As String In dic4.Keys
            Dim ll As List(Of GroupedMfgData) = sglots.Where(Function(lg) lg.ExpSalaryAccKey = ma).ToList()
            Dim lll As List(Of GroupedMfgData) = ll.OrderByDescending(Function(lg) lg.LabourCost).ToList()
            Dim sumLabour As Double = lll.Sum(Function(sg) sg.LabourCost)
            Dim lamt As Double = dic4.Item(ma)(0)
            If sumLabour > 0.001 Then
                cnt = 0
                For Each mlot In lll
                    cnt += 1
                    If cnt < lll.Count Then
                        mlot.LabourCostDist = Math.Min(lamt, afRound(dic4.Item(ma)(0) * (mlot.LabourCost / sumLabour), 2))
                        lamt -= mlot.LabourCostDist
                    ElseIf lamt > 0 Then
                        mlot.LabourCostDist = lamt
                    End If
                Next
            End If
        Next
        ' Month records are deleted only after the ordering and distribution steps have succeeded.
        ' Scrap records are deleted only when deleteScrap is True.
        DeleteMECostCounting(yr, mn)
        If deleteScrap Then
            DeleteMEScrapCounting(yr, mn)
        End If
        DeleteMEInprocCounting(yr, mn)
        dts = DateTime.Now
        Debug.WriteLine("MEC6  " & dts.ToString)
        Dim del As System.Collections.ArrayList = New System.Collections.ArrayList
        ' Maps (material key, entity) to a running list of unit cost, debit total and credit
        ' total, compared through TupleComparerStringCI. Later steps add costs to the second item
        ' and quantities to the third.
        Dim dic6d As Dictionary(Of Tuple(Of String, String), System.Collections.ArrayList) = New Dictionary(Of Tuple(Of String, String), System.Collections.ArrayList)(New TupleComparerStringCI)
        Dim sikey As Tuple(Of String, String)
        cnt = 0
        For Each mlot In sglots
            cnt += 1
            ShowProgress("Обработка IV...", sglots.Count, cnt)
            For Each mdd As GroupedMfgData In mlot.MData.Values
                If mdd.MatlAccKey = Nothing Then 'в ME не трябва да попадат продукти, за които не е известен счетоводен ключ
                    Continue For
                End If
                sikey = New Tuple(Of String, String)(mdd.MatlAccKey, mdd.EntityID)
                If Not dic6d.ContainsKey(sikey) Then
                    ' The opening balance at the month's start plus the month's turnover for this
                    ' entity on this key. Unit cost is debit over credit, or 0 when credit is at
                    ' most 0.001. Example: debit 500 and credit 100 give 5.
                    AccountDAL.AccountSaldo(mdd.MatlAccKey, mdd.EntityID, dateFrom, saldoD, saldoK, False, bgnCurr)
                    AccountDAL.AccountOborot2(mdd.MatlAccKey, mdd.EntityID, dateFrom, dateTo, oborotD, oborotK, bgnCurr, RKbaseCommon.AccountHelper.DebitStr)
                    SubCostFullCost = IIf(saldoK + oborotK > 0.001, (saldoD + oborotD) / (saldoK + oborotK), 0)
                    li = New System.Collections.ArrayList
                    li.Add(SubCostFullCost)
                    li.Add(saldoD + oborotD)
                    li.Add(saldoK + oborotK)
                    dic6d.Add(sikey, li)
                    ' Negative totals are only logged to ErrLog; the entry is still stored and
                    ' used.
                    If saldoD + oborotD < 0 Or saldoK + oborotK < 0 Then
                        Dim errstr As String = "Невалидно салдо за изделие " & mdd.EntityID & " " & mdd.MatlAccKey
                        ErrLog &= errstr & vbCrLf
                    End If
                End If
            Next
            ' A product without a material key gets no entry here and is skipped again in the
            ' costing loop, so its MaterialCost is not assigned.
            If mlot.MatlAccKey = Nothing Then 'в ME не трябва да попадат продукти, за които не е известен счетоводен ключ
                Continue For
            End If
            sikey = New Tuple(Of String, String)(mlot.MatlAccKey, mlot.EntityID)
            If Not dic6d.ContainsKey(sikey) Then
                AccountDAL.AccountSaldo(mlot.MatlAccKey, mlot.EntityID, dateFrom, saldoD, saldoK, False, bgnCurr)
                AccountDAL.AccountOborot2(mlot.MatlAccKey, mlot.EntityID, dateFrom, dateTo, oborotD, oborotK, bgnCurr, RKbaseCommon.AccountHelper.DebitStr)
                SubCostFullCost = IIf(saldoK + oborotK > 0.001, (saldoD + oborotD) / (saldoK + oborotK), 0)
                li = New System.Collections.ArrayList
                li.Add(SubCostFullCost)
                li.Add(saldoD + oborotD)
                li.Add(saldoK + oborotK)
                dic6d.Add(sikey, li)
                If saldoD + oborotD < 0 Or saldoK + oborotK < 0 Then
                    Dim errstr As String = "Невалидно салдо за изделие " & mlot.EntityID & " " & mlot.MatlAccKey
                    ErrLog &= errstr & vbCrLf
                End If
            End If
        Next
        dts = DateTime.Now
        Debug.WriteLine("MEC7  " & dts.ToString)
        cnt = 0
        ' Costs the groups in sglots order. A material produced by an earlier group reads the unit
        ' cost that group already folded into dic6d, which is why the ordering loop must run
        ' first.
        For Each mlot In sglots
            cnt += 1
            ShowProgress("Обработка V...", sglots.Count, cnt)
            For Each mdd As GroupedMfgData In mlot.MData.Values
                If mdd.MatlAccKey = Nothing Then 'в ME не трябва да попадат продукти, за които не е известен счетоводен ключ
                    Continue For
                End If
                sikey = New Tuple(Of String, String)(mdd.MatlAccKey, mdd.EntityID)
                ' Quantity times the current unit cost. Every keyed material got an entry in the
                ' loop above, so the lookup finds one.
                mdd.MaterialCost = afRound((mdd.Qty * dic6d(sikey)(0)), 2)
                ' When the material is the group's own product on the same key, it is taken out of
                ' the running totals before the product is added back.
                If mdd.MatlAccKey = mlot.MatlAccKey And mdd.EntityID = mlot.EntityID Then
                    li = dic6d(sikey)
                    ' Direct cooperation is charged per unit at the account's overall
                    ' balance-plus-turnover ratio. This happens only when some group produced
                    ' quantity on that account.
                    If mdd.CoopDirectAccKey <> Nothing AndAlso dicsum.ContainsKey(mdd.CoopDirectAccKey) AndAlso dicsum(mdd.CoopDirectAccKey) > 0.001 Then
                        AccountDAL.AccountSaldo(mdd.CoopDirectAccKey, dateFrom, saldoD, saldoK, False, bgnCurr)
                        AccountDAL.AccountOborot(mdd.CoopDirectAccKey, dateFrom, dateTo, oborotD, oborotK, bgnCurr, RKbaseCommon.AccountHelper.DebitStr)
                        If saldoK + oborotK > 0.001 Then
                            mdd.CoopCostDirect += afRound(mdd.Qty * (saldoD + oborotD) / (saldoK + oborotK), 2)
                        End If
                    End If
                    ' li is the list stored in dic6d, so this changes the shared running totals.
                    ' Example: totals 600 and 120, with 20 self-consumed units costing 100 and no
                    ' other costs, leave 500 and 100, which gives unit cost 5.
                    li(1) -= mdd.MaterialCost + mdd.CoopCostDist + mdd.CoopCostDirect + mdd.LabourCostDist
                    li(2) -= mdd.Qty
                    ' If the credit total drops to zero or below, the previous unit cost is kept.
                    If li(2) > 0 Then
                        li(0) = afRound(IIf(li(2) > 0, li(1) / li(2), 0), 8)
                    End If
                End If
            Next
            If mlot.MatlAccKey = Nothing Then 'в ME не трябва да попадат продукти, за които не е известен счетоводен ключ
                Continue For
            End If
            sikey = New Tuple(Of String, String)(mlot.MatlAccKey, mlot.EntityID)
            li = dic6d(sikey)
            ' The product is valued at the unit cost currently held for its own key, before its
            ' own costs are added.
            mlot.MaterialCost = afRound((mlot.Qty * li(0)), 2)
            If mlot.CoopDirectAccKey <> Nothing AndAlso dicsum.ContainsKey(mlot.CoopDirectAccKey) AndAlso dicsum(mlot.CoopDirectAccKey) > 0.001 Then
                AccountDAL.AccountSaldo(mlot.CoopDirectAccKey, dateFrom, saldoD, saldoK, False, bgnCurr)
                AccountDAL.AccountOborot(mlot.CoopDirectAccKey, dateFrom, dateTo, oborotD, oborotK, bgnCurr, RKbaseCommon.AccountHelper.DebitStr)
                If saldoK + oborotK > 0.001 Then
                    mlot.CoopCostDirect += afRound(mlot.Qty * (saldoD + oborotD) / (saldoK + oborotK), 2)
                End If
            End If
            ' Adds the group's costs and quantity to its key's totals and recomputes the unit cost
            ' to 8 places, or 0 when quantity is at most 0.001. Example: totals 200 and 100 plus a
            ' 50-unit group with costs 100, 20 and 30 give 350 and 150, so 2.33333333. A later
            ' group that consumes this product reads that figure.
            li(1) += mlot.MaterialCost + mlot.CoopCostDist + mlot.CoopCostDirect + mlot.LabourCostDist
            li(2) += mlot.Qty
            li(0) = afRound(IIf(li(2) > 0.001, li(1) / li(2), 0), 8)

        Next

        dts = DateTime.Now
        Debug.WriteLine("MEC8  " & dts.ToString)
        cnt = 0
        sql = "select exact.fGetQtyOnHandByDate(@PARAM0,@PARAM1,@PARAM2)"
        ' Cost is the final running unit cost for the row's first-seen key, rounded to 5 places.
        ' Rows without a material key are left empty.
        For Each drin As DataRow In ds.Tables(0).Rows
            cnt += 1
            ShowProgress("Обработка VI...", ds.Tables(0).Rows.Count, cnt)
            If RKbaseCommon.CommonRes.GetStr(drin("MatlAccKey")) = Nothing Then
                Continue For
            End If
            sikey = New Tuple(Of String, String)(RKbaseCommon.CommonRes.GetStr(drin("MatlAccKey")), RKbaseCommon.CommonRes.GetStr(drin("EntityID")))
            li = dic6d(sikey)
            Dim cos As Double = li(0)
            drin("Cost") = afRound(cos, 5)
        Next
        cnt = 0
        ' CostMfg comes from the entity's groups in dic9. Each qualifying group overwrites it, so
        ' the last one wins. A group with materials gives -1 when its MaterialCostFull is not
        ' positive, and groups with zero quantity are skipped.
        For Each dr In ds.Tables(0).Rows
            cnt += 1
            ShowProgress("Обработка VII...", ds.Tables(0).Rows.Count, cnt)
            If dic9.ContainsKey(RKbaseCommon.CommonRes.GetStr(dr("EntityID"))) Then
                For Each lot2 In dic9.Item(RKbaseCommon.CommonRes.GetStr(dr("EntityID")))
                    If lot2.Qty <> 0 And lot2.MData.Count = 0 Then
                        dr("CostMfg") = afRound(lot2.MaterialCostFull / lot2.Qty, 5)
                    ElseIf lot2.Qty <> 0 And lot2.MData.Count > 0 Then
                        dr("CostMfg") = afRound(IIf(lot2.MaterialCostFull > 0, lot2.MaterialCostFull / lot2.Qty, -1), 5)
                    End If

                Next
            End If
        Next

        'recalc Prodaccount Percentages
        cnt = 0
        ' Totals cost, quantity and distributed cooperation and labour per main expense account in
        ' dic7. The key fields come from the account's first group. Slot 8 is updated to the
        ' latest position and later orders the cost rows. Groups with a blanked main key are
        ' skipped.
        For Each mlot In sglots
            cnt += 1
            ShowProgress("Обработка VIII...", sglots.Count, cnt)
            If mlot.ExpMainAccKey <> Nothing Then
                If dic7.ContainsKey(mlot.ExpMainAccKey) Then
                    li = dic7(mlot.ExpMainAccKey)
                    li(0) += mlot.MaterialCost
                    li(1) += mlot.Qty
                    li(5) += mlot.CoopCostDist
                    li(6) += mlot.LabourCostDist
                    li(8) = cnt
                Else
                    ' Slots: 0 material cost, 1 quantity, 2 material-expense key, 3 salary key, 4
                    ' cooperation key, 5 cooperation distributed, 6 labour distributed, 7
                    ' distribution key, 8 position, 9 main key.
                    li = New System.Collections.ArrayList
                    li.Add(mlot.MaterialCost)
                    li.Add(mlot.Qty)
                    li.Add(mlot.ExpMatlAccKey)
                    li.Add(mlot.ExpSalaryAccKey)
                    li.Add(mlot.ExpCoopAccKey)
                    li.Add(mlot.CoopCostDist)
                    li.Add(mlot.LabourCostDist)
                    li.Add(mlot.ExpDistribAccKey)
                    li.Add(cnt)
                    li.Add(mlot.ExpMainAccKey)
                    dic7.Add(mlot.ExpMainAccKey, li)
                End If
                ' Material cost is also totalled per material-expense account and per distribution
                ' account. Each distribution account's month debit turnover is read once into
                ' dic8, and slot 1 holds the rest not yet distributed.
                If mlot.ExpMatlAccKey <> Nothing Then
                    If dic3.ContainsKey(mlot.ExpMatlAccKey) Then
                        dic3(mlot.ExpMatlAccKey) += mlot.MaterialCost
                    Else
                        dic3.Add(mlot.ExpMatlAccKey, mlot.MaterialCost)
                    End If
                    If dic2.ContainsKey(mlot.ExpDistribAccKey) Then
                        dic2(mlot.ExpDistribAccKey) += mlot.MaterialCost
                    Else
                        dic2.Add(mlot.ExpDistribAccKey, mlot.MaterialCost)
                        AccountDAL.AccountOborot(mlot.ExpDistribAccKey, dateFrom, dateTo, oborotD, oborotK, bgnCurr, RKbaseCommon.AccountHelper.DebitStr)
                        dic8.Add(mlot.ExpDistribAccKey, {oborotD, oborotD})
                    End If
                End If
            Else
                Continue For
            End If
        Next

        dts = DateTime.Now
        Debug.WriteLine("MEC11  " & dts.ToString)
        ' Table 2 has one row per main expense account. CostPc is a DataTable expression column,
        ' FullCost divided by Qty, so the table computes it itself.
        Dim dtCost As DataTable = New DataTable
        dtCost.Columns.Add("AccKey", GetType(String))
        dtCost.Columns.Add("AccDesc", GetType(String))
        dtCost.Columns.Add("ExpMain", GetType(Double))
        dtCost.Columns.Add("ExpMainPct", GetType(Double))
        dtCost.Columns.Add("ExpSalary", GetType(Double))
        dtCost.Columns.Add("CostDirect", GetType(Double))
        dtCost.Columns.Add("ExpDirectPct", GetType(Double))
        dtCost.Columns.Add("ExpDistrib", GetType(Double))
        dtCost.Columns.Add("Qty", GetType(Double))
        dtCost.Columns.Add("FullCost", GetType(Double))
        dtCost.Columns.Add("CostPc", GetType(Double)).Expression = "FullCost/Qty"
        dtCost.Columns.Add("IsPurchase", GetType(Boolean))
        dtCost.Columns.Add("ExpMatl", GetType(Double))
        dtCost.Columns.Add("ExpCoop", GetType(Double))
        dtCost.Columns.Add("ExpMatlAccKey", GetType(String))
        dtCost.Columns.Add("ExpCoopAccKey", GetType(String))
        dtCost.Columns.Add("ExpSalaryAccKey", GetType(String))
        dtCost.Columns.Add("ExpDistribAccKey", GetType(String))
        dtCost.Columns.Add("CoopDirectAccKey", GetType(String))

        Dim MatlExp = 0.0
        Dim MatlPct As Double
        ' Rows come out in order of each account's last group position in sglots.
        Dim dt7 As List(Of System.Collections.ArrayList) = dic7.Values.OrderBy(Function(ac) ac(8)).ToList()
        Dim key7 As String
        For Each li In dt7
            key7 = li(9)
            dr = dtCost.NewRow
            li = dic7(key7)
            dr("AccKey") = key7
            dtStock = AccountDAL.GetAccount(yr, key7, bgnCurr)
            If dtStock.Rows.Count > 0 Then
                dr("AccDesc") = dtStock.Rows(0).Item("AccountDescription")
            End If
            ' Cooperation enters ExpMain only when the account's first group has a cooperation
            ' key. Otherwise ExpCoop is left empty and is read through GetDbl.
            If li(4) <> Nothing Then dr("ExpCoop") = li(5)
            dr("ExpMain") = afRound(li(0), 2) + RKbaseCommon.CommonRes.GetDbl(dr("ExpCoop"))
            dr("ExpMatl") = afRound(li(0), 2)
            MatlExp = 0.0
            If li(2) <> Nothing Then
                MatlExp = dic3.Item(li(2))
            End If
            If li(4) <> Nothing Then
                MatlExp += li(5)
            End If
            ' Compares ExpMain with everything charged to the same material-expense account plus
            ' this account's cooperation share; the result is 100 when that base is not positive.
            ' Example: 300 against 400 gives 75.
            If MatlExp > 0.0 Then
                MatlPct = dr("ExpMain") / MatlExp
            Else
                MatlPct = 1
            End If
            dr("ExpMainPct") = MatlPct * 100
            ' Per-unit direct cost over the account's total quantity.
            dr("CostDirect") = afRound(dr("ExpMain") / li(1), 2)
            ' Distribution turnover is split by this account's share of the material cost on its
            ' distribution account. Example: turnover 500 and material costs 300 and 100 give 75%
            ' and 25%, which is 375 and 125. Each share is subtracted from the rest kept in slot
            ' 1.
            If dic2.Item(li(7)) > 0.0 Then
                dr("ExpDirectPct") = dr("ExpMatl") / dic2.Item(li(7)) * 100
            Else
                dr("ExpDirectPct") = 100
            End If
            dr("ExpDistrib") = afRound(dic8.Item(li(7))(0) * RKbaseCommon.CommonRes.GetDbl(dr("ExpDirectPct")) / 100.0, 2)
            dic8.Item(li(7))(1) -= dr("ExpDistrib")
            dr("Qty") = li(1)
            dr("ExpMatlAccKey") = li(2)
            dr("ExpCoopAccKey") = li(4)
            dr("ExpSalaryAccKey") = li(3)
            dr("ExpDistribAccKey") = li(7)
            dtCost.Rows.Add(dr)
        Next
        ' Salary is added in a second pass, only when the account's first group has a salary key.
        ' FullCost sums main, salary and distribution.
        For Each dr In dtCost.Rows
            li = dic7.Item(dr("AccKey"))
            If li(3) <> Nothing Then
                dr("ExpSalary") = li(6)
            End If
            dr("FullCost") = dr("ExpMain") + RKbaseCommon.CommonRes.GetDbl(dr("ExpSalary")) + RKbaseCommon.CommonRes.GetDbl(dr("ExpDistrib"))
        Next
        ' Any rounding rest on a distribution account goes to the first row of that account with a
        ' positive ExpDistrib. The rest is then zeroed, so later rows get nothing more.
        For Each dr In dtCost.Rows
            li = dic7(dr("AccKey"))
            If dic8.Item(RKbaseCommon.CommonRes.GetStr(dr("ExpDistribAccKey")))(1) <> 0 AndAlso RKbaseCommon.CommonRes.GetDbl(dr("ExpDistrib")) > 0 Then
                dr("ExpDistrib") += dic8.Item(RKbaseCommon.CommonRes.GetStr(dr("ExpDistribAccKey")))(1)
                dic8.Item(RKbaseCommon.CommonRes.GetStr(dr("ExpDistribAccKey")))(1) = 0
            End If
            dr("FullCost") = dr("ExpMain") + RKbaseCommon.CommonRes.GetDbl(dr("ExpSalary")) + RKbaseCommon.CommonRes.GetDbl(dr("ExpDistrib"))
        Next
        ' Table 1 is stored as a copy. dt is then emptied and reused with the same columns for the
        ' invoice rows.
        ds.Tables.Add(dt.Copy)
        dt.Clear()
        dts = DateTime.Now
        Debug.WriteLine("MEC12  " & dts.ToString)
        'popylvane na Stock
        sql = "select d.EntityID,d.EntityType,d.UnitCode,sum(case when i.InvoiceType in ('C','D') then 
            exact.fInvDetlCDMemoCorrQty(d.InvoiceDetailID) else d.Qty end) as SumQty, 
            Max(w.AccNumber) as AccNumber,d.ProdAccKey as IncomeAccKey,isnull(p.CustomerType,'E') as CustomerType
            from InvoiceDetail d join InvoiceMaster i on i.InvoiceID=d.InvoiceID  join Partners p on i.PartnersID=p.PartnersID left join Component c on c.ID=d.EntityID left join WarehouseMaster w on i.WarehouseMasterID=w.WarehouseMasterID 
            where (c.SupplierID is not null or d.EntityType<>'Comp') and isnull(i.Rejected,0)=0 and i.AccStatus='Close' and Month(i.InvoiceDate)=@PARAM0 
            and Year(i.InvoiceDate)=@PARAM1 group by d.EntityID,d.EntityType,d.UnitCode,d.ProdAccKey,isnull(p.CustomerType,'E')"
        ' Selects the month's closed, non-rejected invoice lines for non-component entities or for
        ' components that have a supplier. Lines of invoice types C and D count the quantity from
        ' fInvDetlCDMemoCorrQty, and a missing customer type reads as 'E'.
        dtStock = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, mn, yr)
        Dim dicminv As Dictionary(Of String, StockData) = New Dictionary(Of String, StockData)(StringComparer.OrdinalIgnoreCase)
        Dim dicminvcost As Dictionary(Of String, StockData) = New Dictionary(Of String, StockData)(StringComparer.OrdinalIgnoreCase)
        Dim dsr As StockData
        Dim key As String
        ' Rows are merged per entity, income key and customer type. The query also groups by type
        ' and unit, so several rows can share one key; the first row fixes type, unit and
        ' warehouse number.
        For Each dr In dtStock.Rows
            key = RKbaseCommon.CommonRes.GetStr(dr("EntityID")) & "-" & RKbaseCommon.CommonRes.GetStr(dr("IncomeAccKey")) & "," & RKbaseCommon.CommonRes.GetStr(dr("CustomerType"))
            If dicminv.ContainsKey(key) Then
                dicminv(key).Qty += RKbaseCommon.CommonRes.GetDbl(dr("SumQty"))
            Else
                dsr = New StockData
                dsr.EntityID = dr("EntityID")
                dsr.EntityType = dr("EntityType")
                dsr.UnitCode = RKbaseCommon.CommonRes.GetStr(dr("UnitCode"))
                dsr.Qty = RKbaseCommon.CommonRes.GetDbl(dr("SumQty"))

                dsr.ExpMatlAccKey = acch.GetEntityAccKey(dsr.EntityType, dsr.EntityID, "ExpMatl")
                dsr.ExpMainAccKey = acch.GetEntityAccKey(dsr.EntityType, dsr.EntityID, "ExpMain")
                dsr.MatlAccKey = acch.GetEntityAccKey(dsr.EntityType, dsr.EntityID, "Materials")
                ' The stock key is combined with the warehouse account number of the first row for
                ' this key.
                dsr.StockAccKey = GetAccKeyWithWrhNumber(acch.GetEntityAccKey(dsr.EntityType, dsr.EntityID, "Stock"), RKbaseCommon.CommonRes.GetInt(dr("AccNumber")))
                dsr.ProdAccKey = acch.GetEntityAccKey(dsr.EntityType, dsr.EntityID, "Production")
                dsr.IncomeAccKey = RKbaseCommon.CommonRes.GetStr(dr("IncomeAccKey"))
                dsr.ExpDistribAccKey = acch.GetEntityAccKey(dsr.EntityType, dsr.EntityID, "ExpDistrib")
                dsr.ExpSalesAccKey = acch.GetEntityAccKey(dsr.EntityType, dsr.EntityID, "ExpSales")
                dsr.ExpAdminAccKey = acch.GetEntityAccKey(dsr.EntityType, dsr.EntityID, "ExpAdmin")

                dicminv.Add(key, dsr)
            End If
        Next
        'calc acccost
        dts = DateTime.Now
        Debug.WriteLine("MEC13  " & dts.ToString)
        ' Sold quantity is valued at the month's weighted price on the stock key, or else on the
        ' material key; with neither key, AccCost is not assigned. Costs are also totalled per
        ' main expense account.
        For Each dsr In dicminv.Values
            If dsr.StockAccKey <> Nothing Then
                dsr.AccCost = afRound(dsr.Qty * WeightedPriceMonth(dsr.StockAccKey, dsr.EntityID, yr, mn, bgnCurr), 8)
            ElseIf dsr.MatlAccKey <> Nothing Then
                dsr.AccCost = afRound(dsr.Qty * WeightedPriceMonth(dsr.MatlAccKey, dsr.EntityID, yr, mn, bgnCurr), 8)
            End If
            If dsr.ExpMainAccKey <> Nothing Then
                ' The first item of an account seeds the total through the StockData constructor
                ' that takes another StockData. Later items add their quantity and cost to it.
                If Not dicminvcost.ContainsKey(dsr.ExpMainAccKey) Then
                    dicminvcost.Add(dsr.ExpMainAccKey, New StockData(dsr))
                Else
                    dicminvcost(dsr.ExpMainAccKey).Qty += dsr.Qty
                    dicminvcost(dsr.ExpMainAccKey).AccCost += dsr.AccCost
                End If
            End If
        Next

        dts = DateTime.Now
        Debug.WriteLine("MEC14  " & dts.ToString)
        cnt = 0
        ' Sold purchased items become table 3 rows marked IsPurchase. MatlAccKey falls back from
        ' the stock key to the material key and then to the production key, and ProdAccKey falls
        ' back to that result.
        For Each key In dicminv.Keys
            dsr = dicminv(key)
            cnt += 1
            dr = dt.NewRow
            dr("No") = cnt
            dr("EntityID") = dsr.EntityID
            dr("EntityType") = dsr.EntityType
            dr("Description") = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)", dsr.EntityType, dsr.EntityID))
            dr("ExpMainAccKey") = dsr.ExpMainAccKey
            dr("ExpMatlAccKey") = dsr.ExpMatlAccKey
            dr("MatlAccKey") = IIf(dsr.StockAccKey <> Nothing, dsr.StockAccKey, IIf(dsr.MatlAccKey <> Nothing, dsr.MatlAccKey, dsr.ProdAccKey))
            dr("MatlAccKeyDesc") = GetAccDescription(CommonRes.GetStr(dr("MatlAccKey")), yr, bgnCurr)
            dr("ProdAccKey") = IIf(dsr.ProdAccKey <> Nothing, dsr.ProdAccKey, dr("MatlAccKey"))
            dr("IncomeAccKey") = dsr.IncomeAccKey
            dr("IncomeAccKeyDesc") = GetAccDescription(dsr.IncomeAccKey, yr, bgnCurr)
            dr("ExpDistribAccKey") = dsr.ExpDistribAccKey
            dr("ExpSalesAccKey") = dsr.ExpSalesAccKey
            dr("ExpAdminAccKey") = dsr.ExpAdminAccKey
            dr("QtyOut") = dsr.Qty
            dr("IsPurchase") = True
            ' Customer type is the second comma-separated part of the merge key.
            dr("CustomerType") = key.Split(",")(1)
            dt.Rows.Add(dr)
        Next

        dts = DateTime.Now
        Debug.WriteLine("MEC15  " & dts.ToString)
        ' Main expense accounts of sold purchases that no produced group used get a cost row whose
        ' main, material and full cost all equal the rounded purchase cost.
        For Each dsr In dicminvcost.Values
            If Not dic7.ContainsKey(dsr.ExpMainAccKey) Then
                dr = dtCost.NewRow
                dr("AccKey") = dsr.ExpMainAccKey
                dtStock = AccountDAL.GetAccount(yr, dsr.ExpMainAccKey, bgnCurr)
                If dtStock.Rows.Count > 0 Then
                    dr("AccDesc") = dtStock.Rows(0).Item("AccountDescription")
                End If
                dr("ExpMain") = afRound(dsr.AccCost, 2)
                dr("ExpMatl") = afRound(dsr.AccCost, 2)
                dr("Qty") = dsr.Qty
                dr("FullCost") = dr("ExpMain")
                dr("ExpMatlAccKey") = dsr.ExpMatlAccKey
                dr("ExpDistribAccKey") = dsr.ExpDistribAccKey
                dr("IsPurchase") = 1
                dtCost.Rows.Add(dr)
            End If
        Next
        dts = DateTime.Now
        Debug.WriteLine("MEC16  " & dts.ToString)
        sql = "select d.EntityID,d.EntityType,d.UnitCode,d.ProdAccKey,
            sum(case when i.InvoiceType in ('C','D') then 
            exact.fInvDetlCDMemoCorrQty(d.InvoiceDetailID) else d.Qty end) as SumQty,sum(AmountBGN) as SumAmt, Max(w.AccNumber) as AccNumber,isnull(p.CustomerType,'E') as CustomerType from InvoiceDetail d join InvoiceMaster i on i.InvoiceID=d.InvoiceID  join Partners p on i.PartnersID=p.PartnersID left join Component c on c.ID=d.EntityID  left join WarehouseMaster w on i.WarehouseMasterID=w.WarehouseMasterID where (c.SupplierID is null and d.EntityType='Comp') and isnull(i.Rejected,0)=0 and Month(i.InvoiceDate)=@PARAM0 and Year(i.InvoiceDate)=@PARAM1 and i.AccStatus='Close' group by d.EntityID,d.EntityType,d.UnitCode,d.ProdAccKey,isnull(p.CustomerType,'E')"
        ' Selects the month's closed, non-rejected sales lines of own components that have no
        ' supplier. Quantity is counted the same way as above, and the line amounts are summed.
        dtStock = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, mn, yr)
        Dim dicminv2 As Dictionary(Of String, StockData) = New Dictionary(Of String, StockData)(StringComparer.OrdinalIgnoreCase)
        Dim dicminvcost2 As Dictionary(Of String, StockData) = New Dictionary(Of String, StockData)(StringComparer.OrdinalIgnoreCase)
        For Each dr In dtStock.Rows
            ' Merged per entity, invoice production key and customer type; quantity and amount
            ' both add up.
            key = RKbaseCommon.CommonRes.GetStr(dr("EntityID")) & "-" & RKbaseCommon.CommonRes.GetStr(dr("ProdAccKey")) & "," & RKbaseCommon.CommonRes.GetStr(dr("CustomerType"))
            If dicminv2.ContainsKey(key) Then
                dicminv2(key).Qty += RKbaseCommon.CommonRes.GetDbl(dr("SumQty"))
                dicminv2(key).AccCost += RKbaseCommon.CommonRes.GetDbl(dr("SumAmt"))
            Else
                dsr = New StockData
                dsr.EntityID = dr("EntityID")
                dsr.EntityType = dr("EntityType")
                dsr.UnitCode = RKbaseCommon.CommonRes.GetStr(dr("UnitCode"))
                dsr.Qty = RKbaseCommon.CommonRes.GetDbl(dr("SumQty"))
                dsr.AccCost = RKbaseCommon.CommonRes.GetDbl(dr("SumAmt"))

                dsr.ExpMatlAccKey = acch.GetEntityAccKey(dsr.EntityType, dsr.EntityID, "ExpMatl")
                dsr.ExpMainAccKey = acch.GetEntityAccKey(dsr.EntityType, dsr.EntityID, "ExpMain")
                dsr.MatlAccKey = acch.GetEntityAccKey(dsr.EntityType, dsr.EntityID, "Materials")
                dsr.StockAccKey = acch.GetEntityAccKey(dsr.EntityType, dsr.EntityID, "Stock")
                dsr.ProdAccKey = acch.GetEntityAccKey(dsr.EntityType, dsr.EntityID, "Production")
                dsr.ExpDistribAccKey = acch.GetEntityAccKey(dsr.EntityType, dsr.EntityID, "ExpDistrib")
                dsr.ExpSalesAccKey = acch.GetEntityAccKey(dsr.EntityType, dsr.EntityID, "ExpSales")
                dsr.ExpAdminAccKey = acch.GetEntityAccKey(dsr.EntityType, dsr.EntityID, "ExpAdmin")
                dsr.IncomeAccKey = RKbaseCommon.CommonRes.GetStr(dr("ProdAccKey"))

                'если за компонента няма счетоводна сметка за запаси приравнявам разход-приход на материал-приход
                If dsr.MatlAccKey = Nothing And dsr.StockAccKey <> Nothing Then
                    dsr.MatlAccKey = dsr.StockAccKey
                End If
                ' Without a production key the material key is used, and the first row's warehouse
                ' number is then applied to the result.
                If dsr.ProdAccKey = Nothing And dsr.MatlAccKey <> Nothing Then
                    dsr.ProdAccKey = dsr.MatlAccKey
                End If
                dsr.ProdAccKey = GetAccKeyWithWrhNumber(dsr.ProdAccKey, RKbaseCommon.CommonRes.GetInt(dr("AccNumber")))
                dicminv2.Add(key, dsr)
            End If
        Next
        dts = DateTime.Now
        Debug.WriteLine("MEC17  " & dts.ToString)
        ' Table 3 rows for own components. The material and production columns both take the
        ' adjusted production key, the invoice's key becomes the income key, and Amount carries
        ' the summed line amount. Numbering continues from the purchase rows because cnt is not
        ' reset.
        For Each key In dicminv2.Keys
            dsr = dicminv2(key)
            cnt += 1
            dr = dt.NewRow
            dr("No") = cnt
            dr("EntityID") = dsr.EntityID
            dr("EntityType") = dsr.EntityType
            dr("Description") = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)", dsr.EntityType, dsr.EntityID))
            dr("ExpMainAccKey") = dsr.ExpMainAccKey
            dr("ExpMatlAccKey") = dsr.ExpMatlAccKey
            dr("MatlAccKey") = dsr.ProdAccKey
            dr("MatlAccKeyDesc") = GetAccDescription(dsr.ProdAccKey, yr, bgnCurr)
            dr("ProdAccKey") = dsr.ProdAccKey
            dr("IncomeAccKey") = dsr.IncomeAccKey
            dr("IncomeAccKeyDesc") = GetAccDescription(dsr.IncomeAccKey, yr, bgnCurr)
            dr("ExpDistribAccKey") = dsr.ExpDistribAccKey
            dr("ExpSalesAccKey") = dsr.ExpSalesAccKey
            dr("ExpAdminAccKey") = dsr.ExpAdminAccKey
            dr("QtyOut") = dsr.Qty
            dr("IsPurchase") = False
            dr("Amount") = dsr.AccCost
            dr("CustomerType") = key.Split(",")(1)
            dt.Rows.Add(dr)
        Next
        dts = DateTime.Now
        Debug.WriteLine("MEC18  " & dts.ToString)
        ' Final table order: 0 quantities, 1 production rows, 2 expense-account costs, 3 sales
        ' rows.
        ds.Tables.Add(dtCost)
        ds.Tables.Add(dt.Copy)
        Return ds

    End Function

#End Region
End Class
