' Computes a month's manufacturing cost run. It loads the month's closed production lots and the
' materials each lot consumed, and groups them by produced item. It then orders the groups so that
' an item is costed before any group that consumes it. Materials are priced from account balances
' and monthly debit turnover, and each group's cost is rolled back into its own account's running
' average. Lots with additional components are costed afterwards by splitting their consumption by
' cost percentage, and expense accounts (main, salary, cooperation, distribution) are then
' allocated across main expense keys before purchased and warehouse-less sold items are appended.
' Option Compare Text makes every = and <> between strings in this file ignore case.
Option Compare Text

Imports System.Data.SqlClient
Imports CsvHelper
Imports System.Math
Imports System.Collections.Specialized
Imports Renci.SshNet
Imports RKbaseCommon
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.ExternalFunc
Imports RKbaseCommon.Resources

Partial Public Class TelrariaCommon

    ''' <summary>
    ''' Returns a DataSet with four tables in this order: per-entity quantities and unit costs,
    ''' per-group account keys with produced and consumed quantities, the expense allocation per
    ''' main expense account, and purchase and sale rows. sglots receives the groups in costing
    ''' order and is reset to an empty list before anything else. The result is Nothing when the
    ''' month is closed or when the user cancels the ordering dialog. In the first case sglots is
    ''' empty, in the second it is partly filled, and in both DeleteMECostCounting has not been
    ''' called.
    ''' </summary>
    Public Shared Function MonthEndCost(ByVal yr As Integer, ByVal mn As Integer,
                                        ByRef sglots As List(Of GroupedMfgData)) As DataSet
        ' Company number passed to every account balance, turnover and description lookup below.
        Dim companyID As Integer = 1
        ' Maps a lot ID, converted to a string key, to the inventory rows consumed by that lot. It
        ' is cleared before the first output table is built and then reused to map an EntityID to
        ' its single output row.
        Dim ListMLInv As New Dictionary(Of String, List(Of DataRow))

        sglots = New List(Of GroupedMfgData)

        ' The period is checked by the first day of the month; a closed month stops the run before
        ' any query.
        If IsYPClosed(New Date(yr, mn, 1)) Then
            Return Nothing
        End If

        Dim qrystr As String

        ' Picks lots closed in the month (one of the three listed statuses, MfgDate in the given
        ' month and year) that have no additional components. Each comes with its actual quantity
        ' and an IsCoop value that is 1 when any of its operations has a definition flagged
        ' IsCoop. Lots with additional components are loaded separately further down.
        qrystr =
            "select distinct l.*,exact.fMfgLotActQty(l.MfgLotID) as ActQty,
            (select max(cast (d.IsCoop as int)) from OperationDetail o,OperationDef d where d.OperationID=o.OperationID 
            and o.MfgLotID=l.MfgLotID) as IsCoop from exact.MfgLot l where l.LotStatus in ('Close','CloseUsr','InCompGo') and month(l.MfgDate)=@PARAM0 and YEAR(l.MfgDate)=@PARAM1 and not exists (select * from MfgLotAddComp ma where ma.MfgLotID=l.MfgLotID) "
        ' The trailing arguments fill @PARAM0 and @PARAM1 in order, so the month goes before the
        ' year here and in the later month and year queries.
        Dim dt1 As DataTable = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qrystr, False, mn, yr)

        qrystr =
            "select MfglotID,EntityID,EntityType,UnitCode,SumQty from exact.fGetMonthInventory2(@PARAM0,@PARAM1)"
        ' One row per lot and consumed entity for the month, with summed quantity and unit.
        Dim dtg As DataTable = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qrystr, False, mn, yr)

        Dim rowidx As Integer = 0
        For Each row As DataRow In dtg.Rows
            rowidx += 1
            ShowProgress("Зареждане ...", dtg.Rows.Count, rowidx)

            ' Rows without an entity or with a zero lot ID are dropped. Every other row is kept,
            ' including one with a null quantity, which only triggers the warning below.
            If CommonRes.GetStr(row("EntityID")) = Nothing Or CommonRes.GetLong(row("MfgLotID")) = 0 Then Continue For

            ' Rows are grouped per lot in arrival order.
            If Not ListMLInv.ContainsKey(row("MfgLotID")) Then
                Dim lst As New List(Of DataRow)
                lst.Add(row)
                ListMLInv.Add(row("MfgLotID"), lst)
            Else
                ListMLInv(row("MfgLotID")).Add(row)
            End If

            ' The warning names the entity and the lot and is shown once per such row; the row has
            ' already been added to the lot's list.
            If IsDBNull(row("SumQty")) Then
                MsgBox("Не е зададена разходна норма за продукт " & CommonRes.GetStr(row("EntityID")) &
                       ", пр. партида #" & row("MfgLotID"), MsgBoxStyle.Exclamation, "RedKey")
            End If
        Next

        ' lst1 holds one record per lot. htb keeps insertion order, groups the records per
        ' EntityKey, and is later drained into sglots.
        Dim lst1 As New List(Of MfgLotData)
        Dim md1 As MfgLotData
        Dim md2 As MatlData
        Dim lstdr As New List(Of DataRow)
        Dim htb As New OrderedDictionary
        Dim ggd As GroupedMfgData
        Dim gmd As GroupedMfgData
        Dim dr1 As DataRow
        Dim ds As New DataSet
        Dim dtwip2 As New DataTable
        Dim dtwip1 As New DataTable
        rowidx = 0
        ' Only lots with a positive actual quantity become records. A lot with zero or negative
        ' quantity is left out entirely, together with its materials.
        For Each row As DataRow In dt1.Rows
            rowidx += 1
            ShowProgress("Обработка I...", dt1.Rows.Count, rowidx)

            If CommonRes.GetDbl(row("ActQty")) <= 0 Then Continue For
            md1 = New MfgLotData
            md1.MfgLotID = row("MfgLotID")
            md1.EntityID = row("ComponentFinish")
            ' Produced items are always treated as components here.
            md1.EntityType = "Comp"
            md1.Qty = CommonRes.GetDbl(row("ActQty"))
            md1.IsCoop = CommonRes.GetBool(row("IsCoop"))

            ' A lot with no inventory rows still becomes a record, with an empty material list.
            If ListMLInv.ContainsKey(row("MfgLotID")) Then
                lstdr = ListMLInv(row("MfgLotID"))
                For Each row2 As DataRow In lstdr
                    md2 = New MatlData
                    md2.EntityID = row2("EntityID")
                    md2.EntityType = row2("EntityType")
                    md2.Qty = CommonRes.GetDbl(row2("SumQty"))
                    md2.UnitCode = row2("UnitCode")
                    md1.MData.Add(md2)
                Next
            End If

            lst1.Add(md1)
        Next

        rowidx = 0
        ' Merges lots that produce the same EntityKey. Their quantities add up and each material's
        ' quantity is summed by EntityID, so two lots consuming 5 and 7 of one material give a
        ' single entry of 12.
        For Each md1 In lst1
            rowidx += 1
            ShowProgress("Обработка II...", lst1.Count, rowidx)

            If htb.Contains(md1.EntityKey) Then
                ggd = htb(md1.EntityKey)
                ggd.Qty += md1.Qty
                For Each md2 In md1.MData
                    ' Account keys for a material are looked up only once per group, when that
                    ' material first appears in it.
                    If ggd.MData.ContainsKey(md2.EntityID) Then
                        ggd.MData(md2.EntityID).Qty += md2.Qty
                    Else
                        ggd.MData.Add(md2.EntityID, New GroupedMfgData(md2))
                        ' The material key comes from GetEntityMaterialKey, and the other six keys
                        ' come from CommonDAL.GetEntityAccKey by category name. MatlAccKey and
                        ' CoopDirectAccKey drive the costing below, and the expense keys drive the
                        ' allocation.
                        ggd.MData(md2.EntityID).MatlAccKey = GetEntityMaterialKey(md2.EntityType, md2.EntityID, 1)
                        ggd.MData(md2.EntityID).ExpMatlAccKey = CommonDAL.GetEntityAccKey(md2.EntityType, md2.EntityID,
                                                                                          "ExpMatl")
                        ggd.MData(md2.EntityID).ExpMainAccKey = CommonDAL.GetEntityAccKey(md2.EntityType, md2.EntityID,
                                                                                          "ExpMain")
                        ggd.MData(md2.EntityID).ExpSalaryAccKey = CommonDAL.GetEntityAccKey(md2.EntityType,
                                                                                            md2.EntityID, "ExpSalary")
                        ggd.MData(md2.EntityID).ExpCoopAccKey = CommonDAL.GetEntityAccKey(md2.EntityType, md2.EntityID,
                                                                                          "ExpCoop")
                        ggd.MData(md2.EntityID).ProdAccKey = CommonDAL.GetEntityAccKey(md2.EntityType, md2.EntityID,
                                                                                       "Production")
                        ggd.MData(md2.EntityID).CoopDirectAccKey = CommonDAL.GetEntityAccKey(md2.EntityType, md2.EntityID,
                                                                                             "ExpCoopDirect")
                    End If
                Next
            Else
                ' The constructor receives the whole lot record. The loop after it assigns account
                ' keys to every material that the constructor placed in MData.
                ggd = New GroupedMfgData(md1)
                ggd.MatlAccKey = GetEntityMaterialKey(md1.EntityType, md1.EntityID, 1)
                ggd.ExpMatlAccKey = CommonDAL.GetEntityAccKey(md1.EntityType, md1.EntityID, "ExpMatl")
                ggd.ExpMainAccKey = CommonDAL.GetEntityAccKey(md1.EntityType, md1.EntityID, "ExpMain")
                ggd.ExpSalaryAccKey = CommonDAL.GetEntityAccKey(md1.EntityType, md1.EntityID, "ExpSalary")
                ggd.ExpCoopAccKey = CommonDAL.GetEntityAccKey(md1.EntityType, md1.EntityID, "ExpCoop")
                ggd.ProdAccKey = CommonDAL.GetEntityAccKey(md1.EntityType, md1.EntityID, "Production")
                ggd.CoopDirectAccKey = CommonDAL.GetEntityAccKey(md1.EntityType, md1.EntityID, "ExpCoopDirect")

                ' Only properties of existing entries are written, so the Values collection being
                ' iterated is not altered.
                For Each gmd In ggd.MData.Values
                    ggd.MData(gmd.EntityID).MatlAccKey = GetEntityMaterialKey(gmd.EntityType, gmd.EntityID, 1)
                    ggd.MData(gmd.EntityID).ExpMatlAccKey = CommonDAL.GetEntityAccKey(gmd.EntityType, gmd.EntityID,
                                                                                      "ExpMatl")
                    ggd.MData(gmd.EntityID).ExpMainAccKey = CommonDAL.GetEntityAccKey(gmd.EntityType, gmd.EntityID,
                                                                                      "ExpMain")
                    ggd.MData(gmd.EntityID).ExpSalaryAccKey = CommonDAL.GetEntityAccKey(gmd.EntityType, gmd.EntityID,
                                                                                        "ExpSalary")
                    ggd.MData(gmd.EntityID).ExpCoopAccKey = CommonDAL.GetEntityAccKey(gmd.EntityType, gmd.EntityID,
                                                                                      "ExpCoop")
                    ggd.MData(gmd.EntityID).ProdAccKey = CommonDAL.GetEntityAccKey(gmd.EntityType, gmd.EntityID,
                                                                                   "Production")
                    ggd.MData(gmd.EntityID).CoopDirectAccKey = CommonDAL.GetEntityAccKey(gmd.EntityType, gmd.EntityID,
                                                                                         "ExpCoopDirect")
                Next

                htb.Add(md1.EntityKey, ggd)
            End If
        Next
        ' Orders groups so that a producer comes before its consumers. Each pass walks the pending
        ' groups by position. A group moves to sglots only when none of its materials is the
        ' product of another pending group, and none shares a material account with another
        ' pending group's product (unless that account is the group's own). Example: A makes X
        ' from Y and B makes Y; A is blocked by B, B moves, and the next pass moves A, giving B
        ' then A.
        rowidx = 0
        Dim gcount1 As Integer = htb.Count
        ' Number of ordered groups after the previous pass, used to detect a pass that moved
        ' nothing; it starts at zero because sglots was just reset.
        Dim gcount2 As Integer = sglots.Count
        Dim swl As Boolean
        ' Ends when every group has moved to sglots; the other exit is a cancelled dialog.
        Do While htb.Count > 0
            ShowProgress("Сортиране...", gcount1, sglots.Count)
            rowidx = 0
            Do While rowidx < htb.Count
                ' The integer indexer reads by position in insertion order.
                ggd = htb(rowidx)
                swl = False
                For Each gmd In ggd.MData.Values
                    For Each ggd2 As GroupedMfgData In htb.Values
                        ' A group never blocks itself. The first test excludes materials equal to
                        ' its own product, and the second requires the material's account to
                        ' differ from the group's own.
                        If (ggd.EntityID <> gmd.EntityID AndAlso gmd.EntityID = ggd2.EntityID) OrElse
                           (ggd2.MatlAccKey <> "" AndAlso ggd2.MatlAccKey = gmd.MatlAccKey AndAlso
                            ggd.MatlAccKey <> gmd.MatlAccKey) Then
                            swl = True
                            Exit For
                        End If
                    Next
                    If swl = True Then Exit For
                Next
                ' Removing the current entry shifts the next one into the same position, so the
                ' index only advances when the group stays.
                If swl = False Then
                    sglots.Add(ggd)
                    htb.Remove(ggd.EntityKey)
                Else
                    rowidx += 1
                End If
            Loop
            ' A full pass moved nothing, so the remaining groups depend on one another in a loop.
            ' The user then picks from a grid which of them to cost next.
            If gcount2 = sglots.Count Then
                Dim frmsort As New frmMonthEndSort
                Dim dtsort As New DataTable
                dtsort.Columns.Add("EntityID", GetType(String))
                dtsort.Columns.Add("EntityKey", GetType(String))
                dtsort.Columns.Add("EntityDesc", GetType(String))
                dtsort.Columns.Add("AccKey", GetType(String))
                dtsort.Columns.Add("AccDesc", GetType(String))
                dtsort.Columns.Add("Selected", GetType(Boolean))

                ' One grid row per pending group, in the current pending order.
                For idx As Integer = 0 To htb.Count - 1
                    ggd = htb(idx)
                    dr1 = dtsort.NewRow
                    dr1("EntityID") = ggd.EntityID
                    dr1("EntityDesc") =
                        GetStr(
                            MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)",
                                                                        ggd.EntityType, ggd.EntityID))
                    dr1("AccKey") = GetEntityMaterialKey(ggd.EntityType, ggd.EntityID, 1)
                    dr1("AccDesc") = GetAccDescription(ggd.MatlAccKey, yr, companyID)
                    dr1("EntityKey") = ggd.EntityKey
                    dtsort.Rows.Add(dr1)
                Next

                ' The Selected column is read back from dtsort after the dialog closes; only the
                ' table is needed once the form is disposed.
                CType(frmsort.dgItems, DataGridView).DataSource = dtsort

                Dim dlgres As DialogResult = frmsort.ShowDialog()
                frmsort.Dispose()
                ' Selected groups are appended in grid order. If OK is pressed with nothing
                ' selected, nothing moves, the next pass again finds no candidate, and the dialog
                ' reappears. Cancel abandons the whole run.
                If dlgres = DialogResult.OK Then
                    For Each row As DataRow In dtsort.Rows
                        If GetBool(row("Selected")) = True Then
                            sglots.Add(htb(GetStr(row("EntityKey"))))
                            htb.Remove(GetStr(row("EntityKey")))
                        End If
                    Next
                Else
                    Return Nothing
                End If
            Else
                ' Progress was made, so the next pass compares against the new count.
                gcount2 = sglots.Count
            End If
        Loop

        ' Second lot set: same status and month filter, but only lots that do have additional
        ' components. Each comes with its main product and a cost percentage from fGetCostPct.
        qrystr =
            "select l.MfgLotID,l.ComponentFinish,exact.fMfgLotActQty(l.MfgLotID) as ActQty,exact.fGetCostPct(l.MfgLotID) as CostPct from exact.MfgLot l where l.LotStatus in ('Close','CloseUsr','InCompGo') and month(l.MfgDate)=@PARAM0 and YEAR(l.MfgDate)=@PARAM1 and exists (select * from MfgLotAddComp ma where ma.MfgLotID=l.MfgLotID) "
        dt1 = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qrystr, False, mn, yr)

        ' One row per additional component of those lots. The quantity is the component's per-lot
        ' quantity (1 when null) times the lot's actual quantity, so Qty 2 on a lot with actual
        ' quantity 50 gives 100. CostPct comes from the component row.
        qrystr =
            "select l.MfgLotID,a.AddComponentID as ComponentFinish,isnull(a.Qty,1)*exact.fMfgLotActQty(l.MfgLotID) as ActQty,a.CostPct from exact.MfgLot l,exact.MfgLotAddComp a where l.MfgLotID=a.MfgLotID and l.LotStatus in ('Close','CloseUsr','InCompGo') and month(l.MfgDate)=@PARAM0 and YEAR(l.MfgDate)=@PARAM1"
        ' The rows are loaded into dt1 itself, so the loop below handles each lot's main product
        ' and its additional components together.
        RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.FillDataTable(dt1, qrystr, False, mn, yr)

        ' lst1 is reused; the records from the first pass already live in sglots.
        lst1.Clear()

        rowidx = 0
        For Each row As DataRow In dt1.Rows
            rowidx += 1
            ShowProgress("Обработка Ia...", dt1.Rows.Count, rowidx)

            If CommonRes.GetDbl(row("ActQty")) <= 0 Then Continue For
            md1 = New MfgLotData
            md1.MfgLotID = row("MfgLotID")
            md1.EntityID = row("ComponentFinish")
            ' IsCoop is not set for these records.
            md1.EntityType = "Comp"
            md1.Qty = CommonRes.GetDbl(row("ActQty"))

            ' Every output of a lot receives the lot's whole material list, scaled by its own
            ' CostPct as a percentage. Example: 200 units consumed with CostPct 25 gives 50 units
            ' charged to this output.
            If ListMLInv.ContainsKey(row("MfgLotID")) Then
                lstdr = ListMLInv(row("MfgLotID"))

                For Each row2 As DataRow In lstdr
                    md2 = New MatlData
                    md2.EntityID = row2("EntityID")
                    md2.EntityType = row2("EntityType")
                    md2.Qty = CommonRes.GetDbl(row2("SumQty")) * CommonRes.GetDbl(row("CostPct")) / 100
                    md2.UnitCode = row2("UnitCode")
                    md1.MData.Add(md2)
                Next
            End If

            lst1.Add(md1)
        Next

        rowidx = 0
        For Each md1 In lst1
            rowidx += 1
            ShowProgress("Обработка IIa...", lst1.Count, rowidx)

            ' Groups are matched by EntityID against the already ordered sglots rather than by
            ' EntityKey, so an output joins the first existing group for that item.
            ggd = Nothing

            For Each g As GroupedMfgData In sglots
                If g.EntityID = md1.EntityID Then
                    ggd = g
                    Exit For
                End If
            Next

            ' An existing group merges quantity and materials exactly as in the first grouping
            ' pass.
            If ggd IsNot Nothing Then
                ggd.Qty += md1.Qty
                For Each md2 In md1.MData
                    If ggd.MData.ContainsKey(md2.EntityID) Then
                        ggd.MData(md2.EntityID).Qty += md2.Qty
                    Else
                        ggd.MData.Add(md2.EntityID, New GroupedMfgData(md2))
                        ggd.MData(md2.EntityID).MatlAccKey = GetEntityMaterialKey(md2.EntityType, md2.EntityID, 1)
                        ggd.MData(md2.EntityID).ExpMatlAccKey = CommonDAL.GetEntityAccKey(md2.EntityType, md2.EntityID,
                                                                                          "ExpMatl")
                        ggd.MData(md2.EntityID).ExpMainAccKey = CommonDAL.GetEntityAccKey(md2.EntityType, md2.EntityID,
                                                                                          "ExpMain")
                        ggd.MData(md2.EntityID).ExpSalaryAccKey = CommonDAL.GetEntityAccKey(md2.EntityType,
                                                                                            md2.EntityID, "ExpSalary")
                        ggd.MData(md2.EntityID).ExpCoopAccKey = CommonDAL.GetEntityAccKey(md2.EntityType, md2.EntityID,
                                                                                          "ExpCoop")
                        ggd.MData(md2.EntityID).ProdAccKey = CommonDAL.GetEntityAccKey(md2.EntityType, md2.EntityID,
                                                                                       "Production")
                        ggd.MData(md2.EntityID).CoopDirectAccKey = CommonDAL.GetEntityAccKey(md2.EntityType, md2.EntityID,
                                                                                             "ExpCoopDirect")
                    End If
                Next
            Else
                ' New items are appended to the end of sglots without the dependency check, so
                ' they are costed after every group ordered above.
                ggd = New GroupedMfgData(md1)
                sglots.Add(ggd)
                ggd.MatlAccKey = GetEntityMaterialKey(md1.EntityType, md1.EntityID, 1)
                ggd.ExpMatlAccKey = CommonDAL.GetEntityAccKey(md1.EntityType, md1.EntityID, "ExpMatl")
                ggd.ExpMainAccKey = CommonDAL.GetEntityAccKey(md1.EntityType, md1.EntityID, "ExpMain")
                ggd.ExpSalaryAccKey = CommonDAL.GetEntityAccKey(md1.EntityType, md1.EntityID, "ExpSalary")
                ggd.ExpCoopAccKey = CommonDAL.GetEntityAccKey(md1.EntityType, md1.EntityID, "ExpCoop")
                ggd.ProdAccKey = CommonDAL.GetEntityAccKey(md1.EntityType, md1.EntityID, "Production")
                ggd.CoopDirectAccKey = CommonDAL.GetEntityAccKey(md1.EntityType, md1.EntityID, "ExpCoopDirect")

                For Each gmd In ggd.MData.Values
                    ggd.MData(gmd.EntityID).MatlAccKey = GetEntityMaterialKey(gmd.EntityType, gmd.EntityID, 1)
                    ggd.MData(gmd.EntityID).ExpMatlAccKey = CommonDAL.GetEntityAccKey(gmd.EntityType, gmd.EntityID,
                                                                                      "ExpMatl")
                    ggd.MData(gmd.EntityID).ExpMainAccKey = CommonDAL.GetEntityAccKey(gmd.EntityType, gmd.EntityID,
                                                                                      "ExpMain")
                    ggd.MData(gmd.EntityID).ExpSalaryAccKey = CommonDAL.GetEntityAccKey(gmd.EntityType, gmd.EntityID,
                                                                                        "ExpSalary")
                    ggd.MData(gmd.EntityID).ExpCoopAccKey = CommonDAL.GetEntityAccKey(gmd.EntityType, gmd.EntityID,
                                                                                      "ExpCoop")
                    ggd.MData(gmd.EntityID).ProdAccKey = CommonDAL.GetEntityAccKey(gmd.EntityType, gmd.EntityID,
                                                                                   "Production")
                    ggd.MData(gmd.EntityID).CoopDirectAccKey = CommonDAL.GetEntityAccKey(gmd.EntityType, gmd.EntityID,
                                                                                         "ExpCoopDirect")
                Next
            End If
        Next

        ' First result table: one row per distinct entity across all groups, whether produced
        ' (QtyIn) or consumed (QtyOut). Cost, CostMfg and Saldo are filled in after costing.
        Dim dtexp As New DataTable
        dtexp.Columns.Add("No", GetType(Integer))
        dtexp.Columns.Add("EntityID", GetType(String))
        dtexp.Columns.Add("EntityType", GetType(String))
        dtexp.Columns.Add("Description", GetType(String))
        dtexp.Columns.Add("QtyIn", GetType(Double))
        dtexp.Columns.Add("QtyOut", GetType(Double))
        dtexp.Columns.Add("Cost", GetType(Double))
        dtexp.Columns.Add("CostMfg", GetType(Double))
        dtexp.Columns.Add("CostByDetl", GetType(Double))
        dtexp.Columns.Add("CostByDetlSum", GetType(Double))
        dtexp.Columns.Add("MatlAccKey", GetType(String))
        dtexp.Columns.Add("MatlAccKeyDesc", GetType(String))
        dtexp.Columns.Add("Saldo", GetType(Double))

        Dim rowdr As DataRow
        Dim lstdr1 As List(Of DataRow)
        Dim i As Integer = 0

        ' From here on the dictionary maps an EntityID to its single row, so a repeated entity
        ' adds to that row's quantities.
        ListMLInv.Clear()
        ' Total produced quantity per direct cooperation account. It serves later as the divisor
        ' when spreading that account's monthly amount over groups.
        Dim htbCoopDirect As New Dictionary(Of String, Double)

        For Each g As GroupedMfgData In sglots
            ' An entity that is both produced and consumed shares one row, carrying both QtyIn and
            ' QtyOut.
            If Not ListMLInv.ContainsKey(g.EntityID) Then
                rowdr = dtexp.NewRow

                i += 1
                rowdr("No") = i
                rowdr("EntityID") = g.EntityID
                rowdr("EntityType") = g.EntityType
                rowdr("Description") =
                    GetStr(
                        RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)",
                                                                                 g.EntityType, g.EntityID))

                rowdr("MatlAccKey") = g.MatlAccKey
                rowdr("MatlAccKeyDesc") = GetAccDescription(g.MatlAccKey, yr, companyID)

                rowdr("QtyIn") = g.Qty

                dtexp.Rows.Add(rowdr)

                lstdr1 = New List(Of DataRow)
                lstdr1.Add(rowdr)
                ListMLInv.Add(g.EntityID, lstdr1)
            Else
                rowdr = ListMLInv(g.EntityID)(0)

                rowdr("QtyIn") = CommonRes.GetDbl(rowdr("QtyIn")) + g.Qty
            End If

            ' Example: two groups of 30 and 70 units on one cooperation account give a total of
            ' 100.
            If g.CoopDirectAccKey <> Nothing AndAlso Not htbCoopDirect.ContainsKey(g.CoopDirectAccKey) Then
                htbCoopDirect.Add(g.CoopDirectAccKey, g.Qty)
            ElseIf g.CoopDirectAccKey <> Nothing Then
                htbCoopDirect(g.CoopDirectAccKey) += g.Qty
            End If

            For Each g1 As GroupedMfgData In g.MData.Values
                If Not ListMLInv.ContainsKey(g1.EntityID) Then
                    rowdr = dtexp.NewRow

                    i += 1
                    rowdr("No") = i
                    rowdr("EntityID") = g1.EntityID
                    rowdr("EntityType") = g1.EntityType
                    rowdr("Description") =
                        GetStr(
                            RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)",
                                                                                     g1.EntityType, g1.EntityID))

                    rowdr("MatlAccKey") = g1.MatlAccKey
                    rowdr("MatlAccKeyDesc") = GetAccDescription(g1.MatlAccKey, yr, companyID)

                    rowdr("QtyOut") = g1.Qty

                    dtexp.Rows.Add(rowdr)

                    lstdr1 = New List(Of DataRow)
                    lstdr1.Add(rowdr)
                    ListMLInv.Add(g1.EntityID, lstdr1)
                Else
                    rowdr = ListMLInv(g1.EntityID)(0)

                    rowdr("QtyOut") = CommonRes.GetDbl(rowdr("QtyOut")) + g1.Qty
                End If
            Next
        Next

        ' The copy becomes table 0 of the result.
        ds.Tables.Add(dtexp.Copy)

        ' Second table: one row per entity with its expense, material and production account keys.
        ' IsFinGood marks products found among the month's finished-goods lots.
        dtexp = New DataTable
        dtexp.Columns.Add("No", GetType(Integer))
        dtexp.Columns.Add("EntityID", GetType(String))
        dtexp.Columns.Add("EntityType", GetType(String))
        dtexp.Columns.Add("Description", GetType(String))
        dtexp.Columns.Add("QtyIn", GetType(Double))
        dtexp.Columns.Add("QtyOut", GetType(Double))
        dtexp.Columns.Add("ExpMainAccKey", GetType(String))
        dtexp.Columns.Add("ExpMainAccKeyDesc", GetType(String))
        dtexp.Columns.Add("ExpMatlAccKey", GetType(String))
        dtexp.Columns.Add("ExpCoopAccKey", GetType(String))
        dtexp.Columns.Add("ExpSalaryAccKey", GetType(String))
        dtexp.Columns.Add("MatlAccKey", GetType(String))
        dtexp.Columns.Add("MatlAccKeyDesc", GetType(String))
        dtexp.Columns.Add("ProdAccKey", GetType(String))

        dtexp.Columns.Add("IncomeAccKey", GetType(String))
        dtexp.Columns.Add("IncomeAccKeyDesc", GetType(String))
        dtexp.Columns.Add("IsFinGood", GetType(Boolean))
        dtexp.Columns.Add("IsPurchase", GetType(Boolean))

        dtexp.Columns.Add("Amount", GetType(Double))

        ' Distinct finished items of the lots that fGetFinGoodsMfgLots returns for the month.
        qrystr = "select distinct m.ComponentFinish from MfgLot m where m.MfgLotID  in (select MfgLotID from [exact].[fGetFinGoodsMfgLots](@PARAM0,@PARAM1))"
        Dim dtfingoods As DataTable = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qrystr, False, mn, yr)

        ' Used only as a set; each value repeats its key.
        Dim htbfingoods As New Dictionary(Of String, String)

        For Each rowfin As DataRow In dtfingoods.Rows
            If CommonRes.GetStr(rowfin("ComponentFinish")) <> Nothing _
                AndAlso Not htbfingoods.ContainsKey(CommonRes.GetStr(rowfin("ComponentFinish"))) Then

                htbfingoods.Add(CommonRes.GetStr(rowfin("ComponentFinish")), CommonRes.GetStr(rowfin("ComponentFinish")))
            End If
        Next

        ' Debug timestamps mark each stage of the run.
        Debug.WriteLine("MEC5  " & Date.Now.ToString)

        rowidx = 0
        Dim j As Integer = 0
        ListMLInv.Clear()
        For Each g As GroupedMfgData In sglots
            rowidx += 1
            ShowProgress("Обработка III...", sglots.Count, rowidx)

            ' When a group consumes a material booked to its own main expense account, the group
            ' loses its main and material expense keys, and the first such material loses its main
            ' key. These are the sglots objects themselves, so the change carries into the expense
            ' allocation below.
            For Each g1 As GroupedMfgData In g.MData.Values
                If g.ExpMainAccKey <> Nothing AndAlso g.ExpMainAccKey = g1.ExpMainAccKey Then
                    g.ExpMainAccKey = ""
                    g.ExpMatlAccKey = ""
                    g1.ExpMainAccKey = ""

                    Exit For
                End If
            Next

            If Not ListMLInv.ContainsKey(g.EntityID) Then
                rowdr = dtexp.NewRow

                j += 1
                rowdr("No") = j
                rowdr("EntityID") = g.EntityID
                rowdr("EntityType") = g.EntityType
                rowdr("Description") =
                    GetStr(
                        RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)",
                                                                                 g.EntityType, g.EntityID))

                ' Written after the clearing above, so a cleared key shows as empty here.
                rowdr("ExpMainAccKey") = g.ExpMainAccKey
                rowdr("ExpMainAccKeyDesc") = GetAccDescription(g.ExpMainAccKey, yr, companyID)

                rowdr("ExpMatlAccKey") = g.ExpMatlAccKey
                rowdr("ExpSalaryAccKey") = g.ExpSalaryAccKey
                rowdr("ExpCoopAccKey") = g.ExpCoopAccKey

                rowdr("MatlAccKey") = g.MatlAccKey
                rowdr("MatlAccKeyDesc") = GetAccDescription(g.MatlAccKey, yr, companyID)

                rowdr("ProdAccKey") = g.ProdAccKey

                rowdr("QtyIn") = g.Qty
                rowdr("IsFinGood") = htbfingoods.ContainsKey(g.EntityID)

                dtexp.Rows.Add(rowdr)

                lstdr1 = New List(Of DataRow)
                lstdr1.Add(rowdr)
                ListMLInv.Add(g.EntityID, lstdr1)
            Else
                rowdr = ListMLInv(g.EntityID)(0)

                rowdr("QtyIn") = CommonRes.GetDbl(rowdr("QtyIn")) + g.Qty
            End If

            ' Materials get only a description and QtyOut in this table; their account columns
            ' stay empty.
            For Each g1 As GroupedMfgData In g.MData.Values
                If Not ListMLInv.ContainsKey(g1.EntityID) Then
                    rowdr = dtexp.NewRow

                    j += 1
                    rowdr("No") = j
                    rowdr("EntityID") = g1.EntityID
                    rowdr("EntityType") = g1.EntityType
                    rowdr("Description") =
                        GetStr(
                            RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)",
                                                                                     g1.EntityType, g1.EntityID))

                    rowdr("QtyOut") = g1.Qty

                    dtexp.Rows.Add(rowdr)

                    lstdr1 = New List(Of DataRow)
                    lstdr1.Add(rowdr)
                    ListMLInv.Add(g1.EntityID, lstdr1)
                Else
                    rowdr = ListMLInv(g1.EntityID)(0)

                    rowdr("QtyOut") = CommonRes.GetDbl(rowdr("QtyOut")) + g1.Qty
                End If
            Next
        Next

        ' Reached only after the ordering has succeeded, and before any costing.
        Call DeleteMECostCounting(yr, mn)

        Debug.WriteLine("MEC6  " & Date.Now.ToString)

        ' htb3 maps a material account key to a three-item list of unit price, amount and
        ' quantity. It is the running average pool that the costing pass updates in sglots order.
        Dim ssdr As New ArrayList
        Dim htb3 As New Dictionary(Of String, ArrayList)

        Dim mult As Double
        Dim fullamt, oppenning, oppenningQty, ostatnyt, ostatnyk As Double
        Dim finacc As DataTable

        rowidx = 0
        ' Registers every account used by a material or a product of any group, reading each
        ' account's figures once.
        For Each grouped As GroupedMfgData In sglots
            rowidx += 1
            ShowProgress("Обработка IV...", sglots.Count, rowidx)

            For Each datamatl As GroupedMfgData In grouped.MData.Values
                If datamatl.MatlAccKey = Nothing Then Continue For

                If Not htb3.ContainsKey(datamatl.MatlAccKey) Then
                    ' Opening balance at the first day of the month plus debit turnover for the
                    ' whole month, returned through the variables passed in.
                    AccountDAL.AccountSaldo(datamatl.MatlAccKey, New Date(yr, mn, 1), oppenning, oppenningQty, False,
                                            companyID, Nothing)
                    AccountDAL.AccountOborot(datamatl.MatlAccKey, New Date(yr, mn, 1),
                                             New Date(yr, mn, Date.DaysInMonth(yr, mn)), ostatnyt, ostatnyk, companyID,
                                             RKbaseCommon.AccountHelper.DebitStr, Nothing)

                    ' Average price is (opening amount + debit amount) / (opening qty + debit
                    ' qty), or 0 when that quantity is not positive. Example: 1000 for 100 units
                    ' at opening plus 500 for 50 units of debit gives 1500 / 150 = 10.
                    mult = IIf(oppenningQty + ostatnyk > 0, (oppenning + ostatnyt) / (oppenningQty + ostatnyk), 0)
                    ssdr = New ArrayList()
                    ssdr.Add(mult)
                    ssdr.Add(oppenning + ostatnyt)
                    ssdr.Add(oppenningQty + ostatnyk)

                    htb3.Add(datamatl.MatlAccKey, ssdr)
                End If
            Next

            ' A group without a material account gets no pool of its own; its materials were still
            ' registered above.
            If grouped.MatlAccKey = Nothing Then Continue For

            If Not htb3.ContainsKey(grouped.MatlAccKey) Then
                AccountDAL.AccountSaldo(grouped.MatlAccKey, New Date(yr, mn, 1), oppenning, oppenningQty, False,
                                        companyID, Nothing)
                AccountDAL.AccountOborot(grouped.MatlAccKey, New Date(yr, mn, 1),
                                         New Date(yr, mn, Date.DaysInMonth(yr, mn)), ostatnyt, ostatnyk, companyID,
                                         RKbaseCommon.AccountHelper.DebitStr, Nothing)

                mult = IIf(oppenningQty + ostatnyk > 0, (oppenning + ostatnyt) / (oppenningQty + ostatnyk), 0)
                ssdr = New ArrayList()
                ssdr.Add(mult)
                ssdr.Add(oppenning + ostatnyt)
                ssdr.Add(oppenningQty + ostatnyk)

                htb3.Add(grouped.MatlAccKey, ssdr)
            End If
        Next

        Debug.WriteLine("MEC7  " & Date.Now.ToString)

        ' Costing pass in sglots order. Each material is charged at its account's current price. A
        ' group's product is then charged at its own account's price and added back into that
        ' pool, so any later consumer of that account sees the updated price.
        rowidx = 0
        For Each grouped As GroupedMfgData In sglots
            rowidx += 1
            ShowProgress("Обработка V...", sglots.Count, rowidx)

            For Each datamatl As GroupedMfgData In grouped.MData.Values
                If datamatl.MatlAccKey = Nothing Then
                    Continue For
                End If

                ' Rounded to 2 decimals, so 30 units at a price of 10 gives 300.
                datamatl.MaterialCost = afRound(datamatl.Qty * htb3(datamatl.MatlAccKey)(0), 2)
                ' A material drawn from the group's own account leaves the pool before the product
                ' is added. With the pool at 1500 for 150, consuming 30 at 10 leaves 1200 for 120,
                ' still priced at 10.
                If datamatl.MatlAccKey = grouped.MatlAccKey Then
                    ssdr = htb3(datamatl.MatlAccKey)

                    ' Direct cooperation cost spreads the account's opening plus debit amount by
                    ' quantity over all groups using that key. Example: 600 on the account, 200
                    ' units produced against it and 50 units here gives 150. The 0.001 guard keeps
                    ' the divisor away from zero.
                    If datamatl.CoopDirectAccKey <> Nothing AndAlso htbCoopDirect.ContainsKey(datamatl.CoopDirectAccKey) _
                        AndAlso htbCoopDirect(datamatl.CoopDirectAccKey) > 0.001 Then

                        AccountDAL.AccountSaldo(datamatl.CoopDirectAccKey, New Date(yr, mn, 1), oppenning, oppenningQty,
                                                False, companyID, Nothing)
                        AccountDAL.AccountOborot(datamatl.CoopDirectAccKey, New Date(yr, mn, 1),
                                                 New Date(yr, mn, Date.DaysInMonth(yr, mn)), ostatnyt, ostatnyk, companyID,
                                                 RKbaseCommon.AccountHelper.DebitStr, Nothing)
                        datamatl.CoopCost = afRound((datamatl.Qty * (oppenning + ostatnyt) / htbCoopDirect(datamatl.CoopDirectAccKey)), 2)
                    End If

                    ' ArrayList items are Object, so this arithmetic is late-bound on the boxed
                    ' doubles.
                    ssdr(1) -= datamatl.MaterialCost + datamatl.CoopCost
                    ssdr(2) -= datamatl.Qty
                    ' The price is kept at 8 decimals, and becomes 0 once the pool quantity drops
                    ' to zero or below.
                    ssdr(0) = afRound(IIf(ssdr(2) > 0, ssdr(1) / ssdr(2), 0), 8)
                End If
            Next

            If grouped.MatlAccKey = Nothing Then Continue For

            ' Read after the material loop, so the product uses the price left after its own
            ' materials were withdrawn.
            ssdr = htb3(grouped.MatlAccKey)

            grouped.MaterialCost = afRound(grouped.Qty * ssdr(0), 2)

            If grouped.CoopDirectAccKey <> Nothing AndAlso htbCoopDirect.ContainsKey(grouped.CoopDirectAccKey) AndAlso
                htbCoopDirect(grouped.CoopDirectAccKey) > 0.001 Then

                AccountDAL.AccountSaldo(grouped.CoopDirectAccKey, New Date(yr, mn, 1), oppenning, oppenningQty, False,
                                        companyID, Nothing)
                AccountDAL.AccountOborot(grouped.CoopDirectAccKey, New Date(yr, mn, 1),
                                         New Date(yr, mn, Date.DaysInMonth(yr, mn)), ostatnyt, ostatnyk, companyID,
                                         RKbaseCommon.AccountHelper.DebitStr, Nothing)
                grouped.CoopCost = afRound(grouped.Qty * (oppenning + ostatnyt) / htbCoopDirect(grouped.CoopDirectAccKey), 2)

            End If

            ' Adds the product's cost and quantity to its pool. Example: with the pool at 1200 for
            ' 120, 50 units at 10 give 500, plus a cooperation cost of 150; the pool becomes 1850
            ' for 170, priced at 10.88235294.
            ssdr(1) = ssdr(1) + grouped.MaterialCost + grouped.CoopCost
            ssdr(2) += grouped.Qty
            ssdr(0) = afRound(IIf(ssdr(2) > 0, ssdr(1) / ssdr(2), 0), 8)
        Next

        Debug.WriteLine("MEC8  " & Date.Now.ToString)

        rowidx = 0

        ' Sums on-hand quantity per material account.
        Dim kub As Dictionary(Of String, Double)

        qrystr = "select exact.fGetQtyOnHandByDate(@PARAM0,@PARAM1,@PARAM2)"
        kub = New Dictionary(Of String, Double)

        ' Fills Cost and Saldo in table 0 for each row with a material account. htb3 holds each
        ' such key, since all of them came from groups registered above.
        For Each row3 As DataRow In ds.Tables(0).Rows
            rowidx += 1
            ShowProgress("Обработка VI...", ds.Tables(0).Rows.Count, rowidx)

            If CommonRes.GetStr(row3("MatlAccKey")) <> Nothing Then
                ssdr = htb3(row3("MatlAccKey"))
                mult = ssdr(0)

                row3("Cost") = afRound(mult, 5)
                ' Quantity on hand at the first day of the month for this entity.
                row3("Saldo") = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qrystr, New Date(yr, mn, 1), row3("EntityID"),
                                                                            row3("EntityType"))

                If kub.ContainsKey(row3("MatlAccKey")) Then
                    kub(row3("MatlAccKey")) += row3("Saldo")
                Else
                    kub.Add(row3("MatlAccKey"), row3("Saldo"))
                End If
            End If
        Next

        ' Replaces each row's own on-hand quantity with the total for its account, so every entity
        ' on one account shows the same Saldo.
        rowidx = 0
        For Each row3 As DataRow In ds.Tables(0).Rows
            rowidx += 1
            ShowProgress("Обработка VII...", ds.Tables(0).Rows.Count, rowidx)

            If CommonRes.GetStr(row3("MatlAccKey")) <> Nothing Then
                row3("Saldo") = kub(row3("MatlAccKey"))
            End If

            ' CostMfg is the group's full material cost per unit. A group that has materials but
            ' no positive full cost gets -1. When several groups share the EntityID, the last
            ' match in sglots wins.
            For Each grouped As GroupedMfgData In sglots
                If grouped.EntityID = row3("EntityID") And grouped.Qty <> 0 And grouped.MData.Count = 0 Then
                    row3("CostMfg") = afRound(grouped.MaterialCostFull / grouped.Qty, 5)
                ElseIf grouped.EntityID = row3("EntityID") And grouped.Qty <> 0 And grouped.MData.Count > 0 Then
                    row3("CostMfg") = afRound(IIf(grouped.MaterialCostFull > 0, grouped.MaterialCostFull / grouped.Qty, -1), 5)
                End If
            Next
        Next

        Debug.WriteLine("MEC9  " & Date.Now.ToString)

        ' Per main expense key: item 0 is total full material cost, 1 total quantity, 2 the
        ' material expense key, 3 the salary key and 4 the cooperation key, with the keys taken
        ' from the first group. Item 5 is appended later with the cooperation share.
        Dim htbExpMain As New Dictionary(Of String, ArrayList)
        ' Full material cost per material expense key; totExpMatl is the grand total behind the
        ' distribution percentage.
        Dim htbExpMatl As New Dictionary(Of String, Double)
        ' For each salary or cooperation account, item 0 is the month's debit turnover. Item 1 is
        ' the amount still unallocated, reduced as rows take their rounded shares.
        Dim htbExpSalary As New Dictionary(Of String, Double())
        Dim htbExpCoop As New Dictionary(Of String, Double())

        ' Item 0 is the total distribution turnover and item 1 the remainder still to allocate.
        Dim dblExpDistrib() As Double = {0, 0, 0}

        Debug.WriteLine("MEC10  " & Date.Now.ToString)

        rowidx = 0
        Dim totExpMatl, toExpSalary, toExpCoop As Double
        For Each group As GroupedMfgData In sglots
            rowidx += 1
            ShowProgress("Обработка VIII...", sglots.Count, rowidx)

            ' A group whose main key was cleared above contributes to none of the expense totals,
            ' since "" and Nothing compare equal for strings.
            If group.ExpMainAccKey = Nothing Then Continue For
            If Not htbExpMain.ContainsKey(group.ExpMainAccKey) Then
                ssdr = New ArrayList()
                ssdr.Add(group.MaterialCostFull)
                ssdr.Add(group.Qty)
                ssdr.Add(group.ExpMatlAccKey)
                ssdr.Add(group.ExpSalaryAccKey)
                ssdr.Add(group.ExpCoopAccKey)

                htbExpMain.Add(group.ExpMainAccKey, ssdr)
            Else
                ssdr = htbExpMain(group.ExpMainAccKey)
                ssdr(0) += group.MaterialCostFull
                ssdr(1) += group.Qty
            End If

            If group.ExpMatlAccKey <> Nothing Then
                If htbExpMatl.ContainsKey(group.ExpMatlAccKey) Then
                    htbExpMatl(group.ExpMatlAccKey) += group.MaterialCostFull
                Else
                    htbExpMatl.Add(group.ExpMatlAccKey, group.MaterialCostFull)
                End If

                totExpMatl += group.MaterialCostFull
            End If

            ' Each salary or cooperation account is read once, however many groups point to it.
            If group.ExpSalaryAccKey <> Nothing AndAlso Not htbExpSalary.ContainsKey(group.ExpSalaryAccKey) Then
                AccountDAL.AccountOborot(group.ExpSalaryAccKey, New Date(yr, mn, 1),
                                         New Date(yr, mn, Date.DaysInMonth(yr, mn)), ostatnyt, ostatnyk, companyID,
                                         RKbaseCommon.AccountHelper.DebitStr, Nothing)

                htbExpSalary.Add(group.ExpSalaryAccKey, {ostatnyt, ostatnyt})
                toExpSalary += ostatnyt

            End If

            If group.ExpCoopAccKey <> Nothing AndAlso Not htbExpCoop.ContainsKey(group.ExpCoopAccKey) Then
                AccountDAL.AccountOborot(group.ExpCoopAccKey, New Date(yr, mn, 1), New Date(yr, mn, Date.DaysInMonth(yr, mn)),
                                         ostatnyt, ostatnyk, companyID, RKbaseCommon.AccountHelper.DebitStr, Nothing)

                htbExpCoop.Add(group.ExpCoopAccKey, {ostatnyt, ostatnyt})
                toExpCoop += ostatnyt
            End If
        Next

        Debug.WriteLine("MEC11  " & Date.Now.ToString)

        ' Total debit turnover of the distribution account for the month.
        AccountDAL.AccountOborot(CompanyAccInfo.ExpDistribAccKey(1), New Date(yr, mn, 1),
                                 New Date(yr, mn, Date.DaysInMonth(yr, mn)), ostatnyt, ostatnyk, companyID,
                                 RKbaseCommon.AccountHelper.DebitStr, Nothing)

        dblExpDistrib(0) = ostatnyt
        dblExpDistrib(1) = ostatnyt

        Dim dtexp1 As New DataTable
        dtexp1.Columns.Add("AccKey", GetType(String))
        dtexp1.Columns.Add("AccDesc", GetType(String))
        dtexp1.Columns.Add("ExpMain", GetType(Double))
        dtexp1.Columns.Add("ExpMainPct", GetType(Double))
        dtexp1.Columns.Add("ExpSalary", GetType(Double))
        dtexp1.Columns.Add("CostDirect", GetType(Double))
        dtexp1.Columns.Add("ExpDirectPct", GetType(Double))
        dtexp1.Columns.Add("ExpDistrib", GetType(Double))
        dtexp1.Columns.Add("Qty", GetType(Double))
        dtexp1.Columns.Add("FullCost", GetType(Double))
        ' CostPc is computed by the table itself from FullCost/Qty.
        dtexp1.Columns.Add("CostPc", GetType(Double)).Expression = "FullCost/Qty"
        dtexp1.Columns.Add("IsPurchase", GetType(Boolean))
        dtexp1.Columns.Add("ExpMatl", GetType(Double))
        dtexp1.Columns.Add("ExpCoop", GetType(Double))

        dtexp1.Columns.Add("ExpMatlAccKey", GetType(String))
        dtexp1.Columns.Add("ExpCoopAccKey", GetType(String))
        dtexp1.Columns.Add("ExpSalaryAccKey", GetType(String))
        dtexp1.Columns.Add("ExpDistribAccKey", GetType(String))
        dtexp1.Columns.Add("CoopDirectAccKey", GetType(String))

        ' First allocation pass, with one row per main expense key.
        For Each acc As String In htbExpMain.Keys
            rowdr = dtexp1.NewRow

            ssdr = htbExpMain(acc)

            rowdr("AccKey") = acc

            finacc = AccountDAL.GetAccount(yr, acc, companyID)

            If finacc.Rows.Count > 0 Then rowdr("AccDesc") = finacc.Rows(0)("AccountDescription")

            If ssdr(2) <> Nothing AndAlso htbExpMatl(ssdr(2)) > 0 Then
                mult = ssdr(0) / htbExpMatl(ssdr(2))
            Else
                mult = 1
            End If

            ' The cooperation share is the key's material cost over the total material cost of all
            ' main keys that use the same cooperation account. Example: a cooperation turnover of
            ' 1000 split between keys with 300 and 700 gives 300 and 700.
            fullamt = 0
            For Each acc1 As String In htbExpMain.Keys
                If ssdr(4) <> Nothing AndAlso htbExpMain(acc1)(4) = ssdr(4) Then
                    fullamt += htbExpMain(acc1)(0)
                End If
            Next

            If ssdr(4) <> Nothing AndAlso fullamt > 0 Then
                mult = ssdr(0) / fullamt
            Else
                mult = 1
            End If

            If ssdr(4) <> Nothing Then
                rowdr("ExpCoop") = afRound(htbExpCoop(ssdr(4))(0) * mult, 2)
                ' Each rounded share reduces the unallocated cooperation remainder.
                htbExpCoop(ssdr(4))(1) -= rowdr("ExpCoop")
            End If

            ' Stored as item 5 so the salary pass can weight by material plus cooperation cost.
            ssdr.Add(GetDbl(rowdr("ExpCoop")))

            ' Main expense is the rounded material cost plus the cooperation share.
            rowdr("ExpMain") = afRound(ssdr(0), 2) + GetDbl(rowdr("ExpCoop"))

            rowdr("ExpMatl") = afRound(ssdr(0), 2)

            ' Percentage of the key's main expense against its material expense total plus its
            ' cooperation turnover; 100 when that sum is not positive.
            fullamt = 0
            If ssdr(2) <> Nothing Then fullamt = htbExpMatl(ssdr(2))
            If ssdr(4) <> Nothing Then fullamt += htbExpCoop(ssdr(4))(0)

            If fullamt > 0 Then
                mult = rowdr("ExpMain") / fullamt
            Else
                mult = 1
            End If

            rowdr("ExpMainPct") = mult * 100
            ' Main expense per unit of the key's total quantity.
            rowdr("CostDirect") = afRound(rowdr("ExpMain") / ssdr(1), 2)
            ' The distribution weight is the key's share of all material cost; with no material
            ' cost at all, each row takes 100.
            If totExpMatl > 0 Then
                rowdr("ExpDirectPct") = rowdr("ExpMatl") / totExpMatl * 100
            Else
                rowdr("ExpDirectPct") = 100
            End If

            ' Example: a distribution total of 900 and a 30 percent weight give 270.
            rowdr("ExpDistrib") = afRound(dblExpDistrib(0) * GetDbl(rowdr("ExpDirectPct")) / 100, 2)
            dblExpDistrib(1) -= rowdr("ExpDistrib")

            rowdr("Qty") = ssdr(1)
            rowdr("ExpMatlAccKey") = ssdr(2)
            rowdr("ExpCoopAccKey") = ssdr(4)
            rowdr("ExpSalaryAccKey") = ssdr(3)
            rowdr("ExpDistribAccKey") = CompanyAccInfo.ExpDistribAccKey(1)

            dtexp1.Rows.Add(rowdr)

        Next

        ' Second pass: salary is spread by material plus cooperation cost among keys sharing a
        ' salary account, and FullCost is totalled. Example: a salary of 500 over keys weighing
        ' 400 and 100 gives 400 and 100.
        For Each rowdr In dtexp1.Rows
            ssdr = htbExpMain(rowdr("AccKey"))

            fullamt = 0

            For Each acc1 As String In htbExpMain.Keys
                If ssdr(3) <> Nothing AndAlso htbExpMain(acc1)(3) = ssdr(3) Then
                    fullamt += htbExpMain(acc1)(0) + htbExpMain(acc1)(5)
                End If
            Next

            If ssdr(3) <> Nothing AndAlso fullamt > 0 Then
                mult = (ssdr(0) + ssdr(5)) / fullamt
            Else
                mult = 1
            End If

            If ssdr(3) <> Nothing Then
                rowdr("ExpSalary") = afRound(htbExpSalary(ssdr(3))(0) * mult, 2)
                htbExpSalary(ssdr(3))(1) -= rowdr("ExpSalary")
            End If

            rowdr("FullCost") = rowdr("ExpMain") + GetDbl(rowdr("ExpSalary")) + GetDbl(rowdr("ExpDistrib"))
        Next

        ' Third pass: any rounding remainder of cooperation, salary or distribution is added once
        ' to the first row with a positive amount of that kind. This makes the rows add up to the
        ' account turnovers. Example: 100 split three ways gives 33.33 each, and the 0.01 left
        ' goes to the first row, making it 33.34.
        For Each rowdr In dtexp1.Rows
            ssdr = htbExpMain(rowdr("AccKey"))

            If ssdr(4) <> Nothing AndAlso htbExpCoop(ssdr(4))(1) <> 0 AndAlso GetDbl(rowdr("ExpCoop")) > 0 Then
                rowdr("ExpCoop") += htbExpCoop(ssdr(4))(1)
                rowdr("ExpMain") += htbExpCoop(ssdr(4))(1)
                htbExpCoop(ssdr(4))(1) = 0
            End If

            If ssdr(3) <> Nothing AndAlso htbExpSalary(ssdr(3))(1) <> 0 AndAlso GetDbl(rowdr("ExpSalary")) > 0 Then
                rowdr("ExpSalary") += htbExpSalary(ssdr(3))(1)
                htbExpSalary(ssdr(3))(1) = 0
            End If

            If dblExpDistrib(1) <> 0 AndAlso GetDbl(rowdr("ExpDistrib")) > 0 Then
                rowdr("ExpDistrib") += dblExpDistrib(1)
                dblExpDistrib(1) = 0
            End If
            rowdr("FullCost") = rowdr("ExpMain") + GetDbl(rowdr("ExpSalary")) + GetDbl(rowdr("ExpDistrib"))
        Next

        ' Second table is added; dtexp is cleared but keeps its columns for the purchase and sale
        ' rows.
        ds.Tables.Add(dtexp.Copy)
        dtexp.Clear()

        Debug.WriteLine("MEC12  " & Date.Now.ToString)

        'ИНВЕНТАРИЗАЦИЯ НА ЗАКУПЕНИ ПРОДУКТИ
        qrystr = "select d.EntityID,d.EntityType,d.UnitCode,sum(case when i.InvoiceType in ('C','D') then 
            exact.fInvDetlCDMemoCorrQty(d.InvoiceDetailID) else d.Qty end) as SumQty, 
            Max(w.AccNumber) as AccNumber,d.ProdAccKey as IncomeAccKey from InvoiceDetail d join InvoiceMaster i on i.InvoiceID=d.InvoiceID left join Component c on c.ID=d.EntityID left join WarehouseMaster w on i.WarehouseMasterID=w.WarehouseMasterID 
            where (c.SupplierID is not null or d.EntityType<>'Comp') and isnull(i.Rejected,0)=0 and i.AccStatus='Close' and Month(i.InvoiceDate)=@PARAM0 
            and Year(i.InvoiceDate)=@PARAM1 group by d.EntityID,d.EntityType,d.UnitCode,d.ProdAccKey"
        ' Lines of closed, non-rejected invoices in the month for components with a supplier or
        ' for non-component entities. Credit and debit notes contribute their corrected quantity.
        dt1 = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qrystr, False, mn, yr)

        Dim sd As StockData
        Dim htbInvMaterial As New Dictionary(Of String, StockData)
        Dim htbInvStock As New Dictionary(Of String, StockData)

        Dim dictkey As String

        For Each row2 As DataRow In dt1.Rows
            ' Keyed by entity and income account, so one item booked to two income accounts gives
            ' two entries.
            dictkey = CommonRes.GetStr(row2("EntityID")) & "-" & CommonRes.GetStr(row2("IncomeAccKey"))
            If (htbInvMaterial.ContainsKey(dictkey)) Then
                htbInvMaterial(dictkey).Qty += CommonRes.GetDbl(row2("SumQty"))
            Else
                sd = New StockData
                sd.EntityID = row2("EntityID")
                sd.EntityType = row2("EntityType")
                sd.UnitCode = CommonRes.GetStr(row2("UnitCode"))
                sd.Qty = CommonRes.GetDbl(row2("SumQty"))
                sd.ExpMatlAccKey = CommonDAL.GetEntityAccKey(sd.EntityType, sd.EntityID, "ExpMatl")
                sd.ExpMainAccKey = CommonDAL.GetEntityAccKey(sd.EntityType, sd.EntityID, "ExpMain")
                sd.MatlAccKey = CommonDAL.GetEntityAccKey(sd.EntityType, sd.EntityID, "Materials")
                ' The stock account key is adjusted with the warehouse's account number through
                ' GetAccKeyWithWrhNumber.
                sd.StockAccKey = GetAccKeyWithWrhNumber(CommonDAL.GetEntityAccKey(sd.EntityType, sd.EntityID, "Stock"),
                                                        CommonRes.GetInt(row2("AccNumber")))
                sd.ProdAccKey = CommonDAL.GetEntityAccKey(sd.EntityType, sd.EntityID, "Production")
                sd.IncomeAccKey = CommonRes.GetStr(row2("IncomeAccKey"))
                htbInvMaterial.Add(dictkey, sd)
            End If
        Next

        Debug.WriteLine("MEC13  " & Date.Now.ToString)

        ' Cost uses the month's weighted price of the stock account, or of the material account
        ' when there is no stock key; with neither key, no cost is assigned here.
        For Each stockData As StockData In htbInvMaterial.Values
            If stockData.StockAccKey <> Nothing Then
                stockData.AccCost = afRound(stockData.Qty * WeightedPriceMonth(stockData.StockAccKey, yr, mn, companyID), 8)
            ElseIf stockData.MatlAccKey <> Nothing Then
                stockData.AccCost = afRound(stockData.Qty * WeightedPriceMonth(stockData.MatlAccKey, yr, mn, companyID), 8)
            End If

            ' Totals per main expense key. The first item seeds a new StockData built from it, so
            ' later additions change that new object and not the entry in htbInvMaterial.
            If stockData.ExpMainAccKey <> Nothing Then
                If htbInvStock.ContainsKey(stockData.ExpMainAccKey) Then
                    htbInvStock(stockData.ExpMainAccKey).Qty += stockData.Qty
                    htbInvStock(stockData.ExpMainAccKey).AccCost += stockData.AccCost
                Else
                    htbInvStock.Add(stockData.ExpMainAccKey, New StockData(stockData))
                End If
            End If
        Next

        Debug.WriteLine("MEC14  " & Date.Now.ToString)

        rowidx = 0
        ' One purchase row per item; numbering restarts at 1 here.
        For Each stockData As StockData In htbInvMaterial.Values
            rowidx += 1
            rowdr = dtexp.NewRow
            rowdr("No") = rowidx

            rowdr("EntityID") = stockData.EntityID
            rowdr("EntityType") = stockData.EntityType

            rowdr("Description") =
                GetStr(
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)",
                                                                stockData.EntityType, stockData.EntityID))

            rowdr("ExpMainAccKey") = stockData.ExpMainAccKey
            rowdr("ExpMatlAccKey") = stockData.ExpMatlAccKey

            ' MatlAccKey falls back from the stock key to the material key to the production key,
            ' and ProdAccKey falls back to that result.
            rowdr("MatlAccKey") =
                IIf(stockData.StockAccKey <> Nothing, stockData.StockAccKey,
                    IIf(stockData.MatlAccKey <> Nothing, stockData.MatlAccKey, stockData.ProdAccKey))
            rowdr("MatlAccKeyDesc") = GetAccDescription(CommonRes.GetStr(rowdr("MatlAccKey")), yr, companyID)

            rowdr("ProdAccKey") = IIf(stockData.ProdAccKey <> Nothing, stockData.ProdAccKey, CommonRes.GetStr(rowdr("MatlAccKey")))

            rowdr("IncomeAccKey") = stockData.IncomeAccKey
            rowdr("IncomeAccKeyDesc") = GetAccDescription(stockData.IncomeAccKey, yr, companyID)

            rowdr("QtyOut") = stockData.Qty
            rowdr("IsPurchase") = True

            dtexp.Rows.Add(rowdr)
        Next

        Debug.WriteLine("MEC15  " & Date.Now.ToString)

        ' One allocation row per main expense key of purchases, carrying only the material cost;
        ' salary and distribution stay empty.
        For Each stockData As StockData In htbInvStock.Values
            rowdr = dtexp1.NewRow
            rowdr("AccKey") = stockData.ExpMainAccKey
            finacc = AccountDAL.GetAccount(yr, stockData.ExpMainAccKey, companyID)
            If finacc.Rows.Count > 0 Then rowdr("AccDesc") = finacc.Rows(0)("AccountDescription")

            rowdr("ExpMain") = afRound(stockData.AccCost, 2)
            rowdr("ExpMatl") = afRound(stockData.AccCost, 2)
            rowdr("Qty") = stockData.Qty
            rowdr("FullCost") = rowdr("ExpMain")

            rowdr("ExpMatlAccKey") = stockData.ExpMatlAccKey
            rowdr("ExpDistribAccKey") = CompanyAccInfo.ExpDistribAccKey(1)
            rowdr("IsPurchase") = 1

            dtexp1.Rows.Add(rowdr)
        Next

        Debug.WriteLine("MEC16  " & Date.Now.ToString)

        'ПРОДАДЕНИ ПО ФАКТУРИ БЕЗ СКЛАД
        qrystr = "select d.EntityID,d.EntityType,d.UnitCode,d.ProdAccKey,
            sum(case when i.InvoiceType in ('C','D') then 
            exact.fInvDetlCDMemoCorrQty(d.InvoiceDetailID) else d.Qty end) as SumQty,sum(AmountBGN) as SumAmt, Max(w.AccNumber) as AccNumber from InvoiceDetail d join InvoiceMaster i on i.InvoiceID=d.InvoiceID left join Component c on c.ID=d.EntityID  left join WarehouseMaster w on i.WarehouseMasterID=w.WarehouseMasterID where (c.SupplierID is null and d.EntityType='Comp') and isnull(i.Rejected,0)=0 and Month(i.InvoiceDate)=@PARAM0 and Year(i.InvoiceDate)=@PARAM1 and i.AccStatus='Close' group by d.EntityID,d.EntityType,d.UnitCode,d.ProdAccKey"
        ' Components without a supplier sold on closed invoices of the month. SumAmt is the summed
        ' invoice amount and becomes the row's Amount.
        dt1 = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qrystr, False, mn, yr)

        Dim htbInvComponent As New Dictionary(Of String, StockData)
        Dim htbExpComponent As New Dictionary(Of String, StockData)

        For Each row2 As DataRow In dt1.Rows
            ' Keyed by entity and the invoice line's production account.
            dictkey = CommonRes.GetStr(row2("EntityID")) & "-" & CommonRes.GetStr(row2("ProdAccKey"))
            If (htbInvComponent.ContainsKey(dictkey)) Then
                htbInvComponent(dictkey).Qty += CommonRes.GetDbl(row2("SumQty"))
                htbInvComponent(dictkey).AccCost += CommonRes.GetDbl(row2("SumAmt"))
            Else
                sd = New StockData
                sd.EntityID = row2("EntityID")
                sd.EntityType = row2("EntityType")
                sd.UnitCode = CommonRes.GetStr(row2("UnitCode"))
                sd.Qty = CommonRes.GetDbl(row2("SumQty"))
                sd.AccCost = CommonRes.GetDbl(row2("SumAmt"))
                sd.ExpMatlAccKey = CommonDAL.GetEntityAccKey(sd.EntityType, sd.EntityID, "ExpMatl")
                sd.ExpMainAccKey = CommonDAL.GetEntityAccKey(sd.EntityType, sd.EntityID, "ExpMain")
                sd.MatlAccKey = CommonDAL.GetEntityAccKey(sd.EntityType, sd.EntityID, "Materials")
                sd.StockAccKey = CommonDAL.GetEntityAccKey(sd.EntityType, sd.EntityID, "Stock")
                sd.ProdAccKey = CommonDAL.GetEntityAccKey(sd.EntityType, sd.EntityID, "Production")
                sd.IncomeAccKey = CommonRes.GetStr(row2("ProdAccKey"))

                ' Key fallbacks: a missing material key takes the stock key, and a missing
                ' production key then takes the material key. The warehouse number is applied to
                ' the production key last.
                If sd.MatlAccKey = Nothing And sd.StockAccKey <> Nothing Then sd.MatlAccKey = sd.StockAccKey
                If sd.ProdAccKey = Nothing And sd.MatlAccKey <> Nothing Then sd.ProdAccKey = sd.MatlAccKey

                sd.ProdAccKey = GetAccKeyWithWrhNumber(sd.ProdAccKey, CommonRes.GetInt(row2("AccNumber")))

                htbInvComponent.Add(dictkey, sd)
            End If
        Next

        Debug.WriteLine("MEC17  " & Date.Now.ToString)

        ' rowidx is not reset, so numbering continues after the purchase rows.
        For Each stockData As StockData In htbInvComponent.Values
            rowidx += 1
            rowdr = dtexp.NewRow
            rowdr("No") = rowidx

            rowdr("EntityID") = stockData.EntityID
            rowdr("EntityType") = stockData.EntityType

            rowdr("Description") =
                GetStr(
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)",
                                                                stockData.EntityType, stockData.EntityID))

            rowdr("ExpMainAccKey") = stockData.ExpMainAccKey
            rowdr("ExpMatlAccKey") = stockData.ExpMatlAccKey

            ' Both MatlAccKey and ProdAccKey show the warehouse-adjusted production key.
            rowdr("MatlAccKey") = stockData.ProdAccKey
            rowdr("MatlAccKeyDesc") = GetAccDescription(stockData.ProdAccKey, yr, companyID)

            rowdr("ProdAccKey") = stockData.ProdAccKey

            rowdr("IncomeAccKey") = stockData.IncomeAccKey
            rowdr("IncomeAccKeyDesc") = GetAccDescription(stockData.IncomeAccKey, yr, companyID)

            rowdr("QtyOut") = stockData.Qty
            rowdr("IsPurchase") = False
            rowdr("Amount") = stockData.AccCost

            dtexp.Rows.Add(rowdr)
        Next

        Debug.WriteLine("MEC18  " & Date.Now.ToString)

        ' Result order: 0 is quantities and costs per entity, 1 the group account keys, 2 the
        ' expense allocation, and 3 the purchase and sale rows.
        ds.Tables.Add(dtexp1)
        ds.Tables.Add(dtexp.Copy)

        Return ds

    End Function

End Class
