' Turns manufacturing orders into manufacturing lots and their operation details, either saving
' and posting them or collecting their data sets for the caller. CreateMfgLots2 gets runs from
' AnalyseOrders2 and makes a first pass over the orders: it gathers each order's unprocessed runs
' in ascending RunNo order and hands them to AnalyseMfgLots2. GroupMfgLots then merges lots of
' equal route items across runs, and CorrectMfgLots recalculates quantities back from the final
' lots. A second pass rebuilds the same run lists and writes each used lot with its order shares,
' alternatives and extra outputs, plus one operation detail per route operation via
' CreateNewOperDetl. ProcessFlag on the runs is shared state: both passes set it and GroupMfgLots
' clears it between them.
Option Compare Text

Imports RKbaseCommon.CommonRes
Imports RKbaseCommon

Partial Public Class CommonDAL

    ''' <summary>
    ''' When colMfgLot is Nothing, each lot is saved and posted; otherwise its data set is appended
    ''' to the list. colOperDetl works the same way for operation details, and when it is Nothing
    ''' each order is also posted. colAlternatives maps an order ID to alternative component IDs,
    ''' each with the original component IDs it replaces.
    ''' </summary>
    Shared Sub CreateMfgLots2(ByVal Orders As System.Collections.ArrayList, colRoutes As RKbaseDictionary, Optional ByRef colMfgLot As List(Of RKbaseDataSet) = Nothing, Optional ByRef colOperDetl As List(Of RKbaseDataSet) = Nothing, Optional colAlternatives As Dictionary(Of Integer, Dictionary(Of String, List(Of String))) = Nothing)
        'идея состоит в том, чтобы разделить прогоны на мелкие партии, а затем группировать, при необходимости, партии как последовательную головоломку

        'Ordes - список прт или бт, вводим с клавиатуры или березм из Availab
        Dim colParentMfgLot As New System.Collections.Generic.List(Of MfgRun)
        ' A position in colParentMfgLot while the insertion point is searched, not a run ID.
        Dim MaxRunID As Integer

        Dim rw1 As DataRow
        Dim FirstOperation As Boolean

        Dim calcs As New CommonCalcs
        Dim AllRoutes As List(Of MfgRun)
        Dim MfgLots As RKbaseDSManager
        Dim tw1 As RKbaseDSManager
        ' Pre-sizes the caller's list for a large number of operation details.
        If Not colOperDetl Is Nothing Then colOperDetl.Capacity = 20000
        ' Template for operation details, which CreateNewOperDetl clones for each operation. The
        ' MfgLot template below is prepared the same way.
        Dim Oper_ResBDSM = New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        Oper_ResBDSM.Init("Manufacturing", "OperDetail", New CommonCalcs)
        Oper_ResBDSM.LoadRecord(0, True)
        ' The same MfgRun objects serve both passes, GroupMfgLots and CorrectMfgLots, so flags and
        ' lots set on them carry over.
        AllRoutes = AnalyseOrders2(Orders, colRoutes, False)
        Dim MfgLotBDSM As New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        MfgLotBDSM.Init("Manufacturing", "MfgLot", calcs)
        MfgLotBDSM.LoadRecord(0, True)
        ' First pass: builds each order's run list and lets AnalyseMfgLots2 work on it before any
        ' grouping.
        For Each Cur_Order1 As RKbaseDataSet In Orders
            rw1 = Cur_Order1.Tables("MfgOrder").Rows(0)
            colParentMfgLot.Clear()
            For Each Cur_Run1 In AllRoutes
                ' A run can list several orders; ProcessFlag makes only the first order that lists
                ' it take it in this pass.
                If Cur_Run1.Orders.Exist(rw1.Item("MfgOrderID")) And Not Cur_Run1.ProcessFlag Then
                    ' Keeps colParentMfgLot ascending by RunNo, and an equal RunNo goes after the
                    ' existing ones. Example: with runs 1 and 3 in the list, a new run 2 stops the
                    ' loop at 3 with MaxRunID 1, giving 1, 2, 3.
                    If colParentMfgLot.Count = 0 Then
                        colParentMfgLot.Add(Cur_Run1)
                        Cur_Run1.ProcessFlag = True
                    Else
                        MaxRunID = 0
                        FirstOperation = False
                        For Each i_mfgrun As MfgRun In colParentMfgLot
                            If Cur_Run1.RunNo < i_mfgrun.RunNo Then
                                ' Inserting changes the list being iterated, so Exit For must
                                ' follow at once, or the enumerator would throw.
                                colParentMfgLot.Insert(MaxRunID, Cur_Run1)
                                Cur_Run1.ProcessFlag = True
                                FirstOperation = True
                                Exit For
                            End If
                            MaxRunID += 1
                        Next
                        If Not FirstOperation Then
                            colParentMfgLot.Add(Cur_Run1)
                            Cur_Run1.ProcessFlag = True
                        End If
                    End If
                End If
            Next
            ' An order whose runs were all taken by earlier orders is skipped.
            If colParentMfgLot.Count <= 0 Then Continue For
            AnalyseMfgLots2(colParentMfgLot)
        Next

        ' GroupMfgLots also resets every run's ProcessFlag to False, which the second pass needs
        ' to find the runs again, so it must come before that pass.
        GroupMfgLots(AllRoutes)
        CorrectMfgLots(AllRoutes)


        Dim BeginMfgLotID As Integer
        Dim opDL1 As DataTable
        Dim QtyPct As Double
        Dim j As Integer = 0
        Dim Lot1 As MfgLot

        Dim AddCompRW As DataRow
        Dim opRowCount As Integer = 0
        Dim firstRun As Boolean = True

        Dim alternativeChanged As Boolean
        ' Second pass: the same run selection, now writing lots in ascending RunNo order so that a
        ' previous lot already has its MfgLotID when later lots refer to it.
        For Each Cur_Order1 As RKbaseDataSet In Orders
            j += 1
            OnProgresFeedBack(Nothing, New ProgressFeedBackEventArgs(My.Resources.CustCommon.Phase3, Orders.Count, j))
            rw1 = Cur_Order1.Tables("MfgOrder").Rows(0)


            colParentMfgLot.Clear()
            For Each Cur_Run1 As MfgRun In AllRoutes
                If Cur_Run1.Orders.Exist(rw1.Item("MfgOrderID")) And Not Cur_Run1.ProcessFlag Then
                    If colParentMfgLot.Count = 0 Then
                        colParentMfgLot.Add(Cur_Run1)
                        Cur_Run1.ProcessFlag = True
                    Else
                        MaxRunID = 0
                        FirstOperation = False
                        For Each i_mfgrun As MfgRun In colParentMfgLot
                            If Cur_Run1.RunNo < i_mfgrun.RunNo Then
                                colParentMfgLot.Insert(MaxRunID, Cur_Run1)
                                Cur_Run1.ProcessFlag = True
                                FirstOperation = True
                                Exit For
                            End If
                            MaxRunID += 1
                        Next
                        If Not FirstOperation Then
                            colParentMfgLot.Add(Cur_Run1)
                            Cur_Run1.ProcessFlag = True
                        End If
                    End If
                End If
            Next

            If colParentMfgLot.Count <= 0 Then Continue For


            ' Despite its name, this holds the order's MfgOrderID, which is stored on every lot of
            ' the order.
            BeginMfgLotID = CType(rw1.Item("MfgOrderID"), Integer)

            For Each cur_run As MfgRun In colParentMfgLot
                For Each Lot1 In cur_run.MfgLots
                    ' A lot absorbed into a master by GroupMfgLots has UseFlag False and is not
                    ' written; its quantity is carried in the master's MfgOrders.
                    If Not Lot1.UseFlag Then Continue For
                    ' Each lot gets its own clone of the template, so lots never share one data
                    ' set.
                    MfgLots = MfgLotBDSM.Clone()
                    MfgLots.AddNew(True)
                    MfgLots.DS.SafeSet(Lot1.LotNo, "MfgLot", "LotNo", 0)
                    MfgLots.DS.SafeSet(BeginMfgLotID, "VIEW", "MfgOrderID", 0)
                    MfgLots.DS.SafeSet(Lot1.Run.RunNo, "VIEW", "RunNo", 0)
                    MfgLots.DS.SafeSet(Lot1.LotQty, "MfgLot", "LotQty", 0)
                    MfgLots.DS.SafeSet(Lot1.ComponentBegin, "MfgLot", "ComponentBegin", 0)
                    MfgLots.DS.SafeSet(Lot1.ComponentFinish, "MfgLot", "ComponentFinish", 0)
                    MfgLots.DS.SafeSet("InProc", "MfgLot", "LotStatus", 0)
                    MfgLots.DS.SafeSet(Lot1.Run.Route.Type, "VIEW", "MfgType", 0)
                    ' PrevMfgLotID takes the ID given below to the previous lot, or to the master
                    ' lot that absorbed it, when that lot was written earlier in this loop.
                    If Lot1.PrevMfgLot IsNot Nothing Then
                        If Lot1.PrevMfgLot.UseFlag OrElse Lot1.PrevMfgLot.MasterMfgLot Is Nothing Then
                            MfgLots.DS.SafeSet(Lot1.PrevMfgLot.MfgLotID, "MfgLot", "PrevMfgLotID", 0)
                        Else
                            MfgLots.DS.SafeSet(Lot1.PrevMfgLot.MasterMfgLot.MfgLotID, "MfgLot", "PrevMfgLotID", 0)
                        End If
                    End If
                    ' Stored on the MfgLot object so that later lots can use it as their
                    ' PrevMfgLotID.
                    Lot1.MfgLotID = CLng(MfgLots.DS.SafeGet("MfgLot", "MfgLotID", 0))

                    alternativeChanged = False
                    ' Each badge is an ArrayList of order ID and quantity built by GroupMfgLots,
                    ' one per order contributing to the lot.
                    For Each curBadge As ArrayList In Lot1.MfgOrders
                        AddCompRW = MfgLots.DS.Tables("MfgOrder2MfgLot").NewRow
                        MfgLots.DS.SafeSet(curBadge(0), "MfgOrderID", AddCompRW)
                        MfgLots.DS.SafeSet(Lot1.Run.RunNo, "RunNo", AddCompRW)
                        ' This order's share of the lot, as a percentage rounded to 5 decimals.
                        ' Example: a badge quantity of 30 on a LotQty of 120 gives 25.
                        QtyPct = Math.Round(curBadge(1) / Lot1.LotQty * 100, 5)
                        MfgLots.DS.SafeSet(QtyPct, "QtyPct", AddCompRW)
                        MfgLots.DS.Tables("MfgOrder2MfgLot").Rows.Add(AddCompRW)

                        ' Alternative rows are written at most once per lot, for the first badge
                        ' whose order has alternatives. The flag is set only if that order's
                        ' dictionary has at least one entry.
                        If colAlternatives IsNot Nothing AndAlso colAlternatives.ContainsKey(GetInt(AddCompRW("MfgOrderID"))) AndAlso Not alternativeChanged Then
                            For Each key As KeyValuePair(Of String, List(Of String)) In colAlternatives(GetInt(AddCompRW("MfgOrderID")))
                                ' One row per original component that the alternative in key.Key
                                ' replaces.
                                For Each val As String In key.Value
                                    AddCompRW = MfgLots.DS.Tables("MfgAlternativeComp").NewRow
                                    MfgLots.DS.SafeSet(val, "OriginalCompID", AddCompRW)
                                    MfgLots.DS.SafeSet(key.Key, "AlternativeCompID", AddCompRW)
                                    MfgLots.DS.Tables("MfgAlternativeComp").Rows.Add(AddCompRW)
                                Next

                                alternativeChanged = True
                            Next

                        End If


                    Next

                    ' Copies each additional output component of the route with its cost
                    ' percentage.
                    For Each keyvalue As KeyValuePair(Of String, Double) In Lot1.Run.Route.AdditionalOutComponentIDs
                        AddCompRW = MfgLots.DS.Tables("MfgLotAddComp").NewRow

                        AddCompRW.Item("AddComponentID") = keyvalue.Key
                        AddCompRW.Item("CostPct") = keyvalue.Value
                        MfgLots.DS.Tables("MfgLotAddComp").Rows.Add(AddCompRW)
                    Next


                    ' In direct mode, posting follows the save. In collecting mode, ParentPageMgt
                    ' is cleared on the collected data set.
                    If colMfgLot Is Nothing Then
                        MfgLots.Save()
                        MfgLotPosting(MfgLots.DS)
                    Else
                        colMfgLot.Add(MfgLots.DS)
                        MfgLots.DS.ParentPageMgt = Nothing
                    End If

                    ' Operation rows are computed for this lot's quantity and handled in _Order
                    ' sequence.
                    opDL1 = cur_run.Route.RouteOperationsDetails(Lot1.LotQty)
                    ' firstRun starts True for the very first operation of the call and is set
                    ' again for every lot of run 1. It is cleared after one operation, so only
                    ' those operations get the first-operation status check in CreateNewOperDetl.
                    If cur_run.RunNo = 1 Then firstRun = True
                    For Each r2 As DataRow In opDL1.Select("", "_Order")

                        tw1 = CreateNewOperDetl(Oper_ResBDSM, CLng(MfgLots.DS.SafeGet("MfgLot", "MfgLotID", 0)), cur_run.Route, r2, firstRun, calcs)
                        firstRun = False
                        If colOperDetl Is Nothing Then
                            tw1.Save()
                            'проведение
                            If Not OperDetailPosting(tw1.DS, False, False) Then
                                ' If posting fails, the shared transaction is rolled back and an
                                ' exception is raised. The remaining lots and orders are not processed,
                                ' and this order is not posted.
                                MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
                                Throw New InvalidOperationException("Operation detail posting failed.")
                            End If
                        Else
                            colOperDetl.Add(tw1.DS)
                            tw1.DS.ParentPageMgt = Nothing
                        End If

                    Next

                    ' Counts written lots; every tenth lot forces a garbage collection and lets
                    ' the UI process pending messages.
                    opRowCount += 1
                    If opRowCount Mod 10 = 0 Then GC.Collect() : Application.DoEvents()

                Next Lot1

            Next cur_run

            ' The order is posted only in direct mode, after all its lots and operations are
            ' written.
            If colOperDetl Is Nothing Then
                MfgOrderPosting(Cur_Order1)
            End If
        Next Cur_Order1
        GC.Collect()

    End Sub



    ''' <summary>
    ''' Compares by RunNo so that a sort puts lower RunNo first; run 2 against run 5 returns -1.
    ''' </summary>
    Private Shared Function SortRunsDesc(run1 As MfgRun, run2 As MfgRun) As Integer
        If run1.RunNo < run2.RunNo Then
            Return -1
        ElseIf run1.RunNo > run2.RunNo Then
            Return 1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Gives every lot a first badge holding its own order and quantity. A used lot in a non-root
    ''' run then absorbs used lots of later runs in the list that follow an equal route item, as
    ''' long as the total stays within MaxLotQty.
    ''' </summary>
    Private Shared Sub GroupMfgLots(allRuns As List(Of MfgRun))
        'объединение наинизю
        Dim ArrayOne As System.Collections.ArrayList
        Dim enum00 As System.Collections.IDictionaryEnumerator
        Dim q00B As System.Collections.ArrayList
        Dim i, j As Integer
        Dim q1, q3 As MfgRun
        For i = 0 To allRuns.Count - 1
            q1 = allRuns.Item(i)
            ' Clearing ProcessFlag here prepares the runs for the second pass in CreateMfgLots2.
            q1.ProcessFlag = False
            For Each lot0 In q1.MfgLots
                If lot0.ProcessFlag Then Continue For
                '--наименование компонентов в партии
                ArrayOne = New System.Collections.ArrayList
                ' The first value in the run's order dictionary is an ArrayList, and its item 0
                ' becomes the badge's order ID.
                enum00 = CType(q1.Orders.Dictionary.Values.GetEnumerator(), System.Collections.IDictionaryEnumerator)
                enum00.Reset()
                enum00.MoveNext()
                q00B = CType(enum00.Current(), System.Collections.ArrayList)
                ArrayOne.Add(q00B.Item(0))
                ArrayOne.Add(lot0.LotQty)
                lot0.MfgOrders.Add(ArrayOne)
                ' Unused lots still get their own badge but take no part in merging.
                If Not lot0.UseFlag Then Continue For


                ' Only runs after position i are scanned, so the earlier lot becomes the master.
                ' An absorbed lot has UseFlag False and cannot be taken twice.
                For j = i + 1 To allRuns.Count - 1
                    q3 = allRuns.Item(j)
                    For Each lot1 In q3.MfgLots
                        ' Example: with MaxLotQty 100, AllQty 40 and a candidate of 50, the total
                        ' of 90 fits and the lot is merged. A candidate of 70 gives 110 and is
                        ' left alone.
                        If IsEqualRoute(lot0.Run.RouteItem, lot1.Run.RouteItem) AndAlso
                        lot0.AllQty() + lot1.LotQty <= lot0.MaxLotQty AndAlso
                         lot1.UseFlag AndAlso Not q1.IsRoot Then

                            ArrayOne = New System.Collections.ArrayList
                            enum00 = CType(lot1.Run.Orders.Dictionary.Values.GetEnumerator(), System.Collections.IDictionaryEnumerator)
                            enum00.Reset()
                            enum00.MoveNext()
                            q00B = CType(enum00.Current(), System.Collections.ArrayList)
                            ArrayOne.Add(q00B.Item(0))
                            ArrayOne.Add(lot1.LotQty)
                            lot0.MfgOrders.Add(ArrayOne)
                            lot0.CombinedWith.Add(lot1)
                            ' CreateMfgLots2 reads this master link for PrevMfgLotID, and
                            ' CorrectMfgLots uses it to walk back through the lots.
                            lot1.UseFlag = False
                            lot1.MasterMfgLot = lot0

                        End If
                    Next 'by all runs

                Next 'all runs

            Next 'each lot

        Next 'each Min Run
    End Sub

    ''' <summary>
    ''' Recalculates lot quantities starting from the lots of final route items and moving back
    ''' through their predecessors.
    ''' </summary>
    Private Shared Sub CorrectMfgLots(allRuns As List(Of MfgRun))
        Dim LastLotList As New List(Of MfgLot)
        Dim corrLot As MfgLot
        For Each Cur_Run1 In allRuns
            For Each lot0 In Cur_Run1.MfgLots
                ' A route item with no NextRoute is a final step; its lot's master is collected,
                ' and Contains keeps out duplicates.
                If lot0.Run.RouteItem.NextRoute Is Nothing Then
                    If Not LastLotList.Contains(lot0.MasterMfgLot) Then
                        LastLotList.Add(lot0.MasterMfgLot)
                    End If
                End If
            Next
        Next

        ' After each final lot, the loop follows PrevMfgLot to that lot's master and recalculates
        ' it. It stops at a lot with no previous lot or at a previous lot with no master.
        For Each lot0 In LastLotList
            lot0.CalcLotQty()
            If lot0.PrevMfgLot Is Nothing Then Continue For
            corrLot = lot0.PrevMfgLot.MasterMfgLot
            While corrLot IsNot Nothing
                corrLot.CalcLotQty()
                If corrLot.PrevMfgLot IsNot Nothing Then
                    corrLot = corrLot.PrevMfgLot.MasterMfgLot
                Else
                    corrLot = Nothing
                End If
            End While
        Next

    End Sub

    ''' <summary>
    ''' Builds an unsaved operation detail for one route operation row r2 of a lot, and the caller
    ''' saves or collects it. Suppliers, materials and instruments come from the route, filtered to
    ''' r2's OperationID.
    ''' </summary>
    Shared Function CreateNewOperDetl(BaseOperDetl As RKbaseDSManager, MfgLotID As Long, currRoute As Route, r2 As DataRow,
                                firstFlag As Boolean, cc As CommonCalcs) As RKbaseDSManager
        Dim tw1 As RKbaseDSManager
        ' Without a template, a new manager is initialised on the global connection and
        ' transaction; otherwise the template is cloned.
        If BaseOperDetl Is Nothing Then
            tw1 = New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
            tw1.Init("Manufacturing", "OperDetail", cc)
            tw1.LoadRecord(0, True)
        Else
            tw1 = BaseOperDetl.Clone()
        End If

        tw1.AddNew(True)
        tw1.DS.SafeSet(MfgLotID, "OperationDetail", "MfgLotID", 0)
        tw1.DS.SafeSet(r2("_Order"), "OperationDetail", "OrderNum", 0)
        tw1.DS.SafeSet(r2("OperationID"), "OperationDetail", "OperationID", 0)
        tw1.DS.SafeSet(r2("RequiredQty"), "OperationDetail", "RequiredQty", 0)
        tw1.DS.SafeSet(r2("ProcessQty"), "OperationDetail", "ProcessQty", 0)
        tw1.DS.SafeSet(r2("TechnologicalScrapCount"), "OperationDetail", "EstScrapQty", 0)
        tw1.DS.SafeSet(r2("SetupCount"), "OperationDetail", "EstSetupQty", 0)
        tw1.DS.SafeSet(r2("OTK_Count"), "OperationDetail", "EstQCQty", 0)
        ' An Eod of 0.001 or less is replaced by 1. Example: 0 gives 1, while 0.5 stays 0.5.
        tw1.DS.SafeSet(IIf(GetDbl(r2.Item("Eod")) > 0.001, r2.Item("Eod"), 1), "OperationDetail", "Eod", 0)
        Dim flag_SetSANaAktiv As Boolean
        ' For the first operation only, a database function decides whether it may start. If so,
        ' the status becomes Active, or Ready when GenerateOperAsReady is set; otherwise the
        ' status set by AddNew stays.
        If firstFlag Then
            flag_SetSANaAktiv = GetBool(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fCheckFirstOperIsActive(null,@PARAM0)", MfgLotID))

            If flag_SetSANaAktiv And Not SettingBool("GenerateOperAsReady") Then
                tw1.DS.SafeSet("Active", "OperationDetail", "Status", 0)
            ElseIf flag_SetSANaAktiv And SettingBool("GenerateOperAsReady") Then
                tw1.DS.SafeSet("Ready", "OperationDetail", "Status", 0)
            End If
        End If
        Dim supTable As DataTable
        ' Cooperative operations take the supplier, price and delivery days from the route's first
        ' supplier row; with no rows these fields stay unset.
        If GetBool(r2("IsCoop")) Then
            supTable = currRoute.Suppliers
            If supTable.Rows.Count > 0 Then
                tw1.DS.SafeSet(supTable.Rows(0).Item("SupplierID"), "OperationDetail", "EstSupplierID", 0)
                tw1.DS.SafeSet(supTable.Rows(0).Item("Price"), "OperationDetail", "UnitPrice", 0)
                tw1.DS.SafeSet(supTable.Rows(0).Item("Term"), "OperationDetail", "DeliveryDays", 0)

            End If

        End If
        tw1.DS.SafeSet(True, "OperationDetail", "AutoGenerated", 0)
        tw1.DS.SafeSet(GetServerDate(), "OperationDetail", "CreatedOn", 0)
        tw1.DS.SafeSet(CurrentUser.EmployeeID, "OperationDetail", "CreatedBy", 0)

        tw1.DS.SafeSet(r2("TimeToSetup"), "OperationDetail", "EstSetupMin", 0)
        tw1.DS.SafeSet(r2("TimeToProcess"), "OperationDetail", "TimeToProcPc", 0)
        tw1.DS.SafeSet(r2("OTK_time"), "OperationDetail", "TimeToQCPc", 0)
        tw1.DS.SafeSet(r2("TimeToPay"), "OperationDetail", "TimeToPayPc", 0)
        tw1.DS.SafeSet(currRoute.Type, "OperationDetail", "RouteType", 0)
        tw1.DS.SafeSet(currRoute.RouteID, "OperationDetail", "RouteDefID", 0)
        tw1.DS.SafeSet(r2("IsOptional"), "OperationDetail", "IsOptional", 0)
        ' MultValue is written only when it is above 1.
        If GetInt(r2("MultValue")) > 1 Then tw1.DS.SafeSet(r2("MultValue"), "OperationDetail", "MultValue", 0)
        firstFlag = False
        'materials
        Dim r3 As DataRow

        ' Raw materials are written as basic and accessory materials below as not basic, both
        ' keeping their alternate material code.
        Dim currD As DataTable = currRoute.RawMaterials()
        For Each s3 As DataRow In currD.Rows
            If GetBool(s3("Use")) And r2("OperationID") = s3("OperationDefID") Then
                r3 = tw1.DS.Tables("OperationDetailToMatl").NewRow
                r3("MaterialCode") = s3("MaterialCode")
                r3("AlternateToMaterialCode") = s3("AlternateToMaterialCode")
                r3("IsBasic") = True
                r3("ExpenseRate") = s3("ExpenseRate")
                tw1.DS.Tables("OperationDetailToMatl").Rows.Add(r3)
            End If
        Next

        currD = currRoute.AccMaterials
        For Each s3 As DataRow In currD.Rows
            If GetBool(s3("Use")) And r2("OperationID") = s3("OperationDefID") Then
                r3 = tw1.DS.Tables("OperationDetailToMatl").NewRow
                r3("MaterialCode") = s3("MaterialCode")
                r3("AlternateToMaterialCode") = s3("AlternateToMaterialCode")
                r3("IsBasic") = False
                r3("ExpenseRate") = s3("ExpenseRate")
                tw1.DS.Tables("OperationDetailToMatl").Rows.Add(r3)
            End If
        Next
        'instruments

        Dim s4 As DataTable = currRoute.Instruments
        ' Instruments and measurement instruments are copied the same way: only rows with Use set
        ' and a matching operation.
        For Each r4 As DataRow In s4.Rows
            If GetBool(r4("Use")) And r2("OperationID") = r4("OperationDefID") Then
                r3 = tw1.DS.Tables("OperationDetailToInst").NewRow
                r3("InstrumentID") = r4("InstrumentID")
                r3("Amortization") = r4("Amortization")
                tw1.DS.Tables("OperationDetailToInst").Rows.Add(r3)
            End If
        Next

        Dim s5 As DataTable = currRoute.MeasurmentInstruments
        For Each r5 As DataRow In s5.Rows
            If GetBool(r5("Use")) And r2("OperationID") = r5("OperationDefID") Then
                r3 = tw1.DS.Tables("OperationDetailToMInst").NewRow
                r3("MeasurementInstrumentID") = r5("MesurmentInstrumentID")
                tw1.DS.Tables("OperationDetailToMInst").Rows.Add(r3)
            End If
        Next


        Return tw1
    End Function

End Class
