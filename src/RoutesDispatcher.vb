' Loads work centers (machine groups and vendor partners) with their machines from SQL Server,
' loads the hours of open production already queued on each, and estimates the hours a route adds
' per work center. LoadWorkcenters must run first, because LoadCurrentWorkLoad and both Calc
' methods skip any MachineGroupID not found in WorkCenters. CalcRouteSummaryWorkload also writes
' scratch totals (TempWorkLoad, TempWorkLoad2, SetupTempWorkLoad) onto the shared work-center
' objects, so those values reflect only its last call. Option Compare Text makes the = and <>
' string tests here case-insensitive, but the dictionary lookups keep the default case-sensitive
' comparer.
Option Compare Text

Imports RKbaseCommon

Public Class RoutesDispatcher
    ''' <summary>
    ''' Work centers keyed by WorkcenterID: group IDs from WorkUnitGroups and partner IDs for
    ''' vendors share this one key space.
    ''' </summary>
    Protected mWC As New Generic.Dictionary(Of String, ZALDEREXWorkCenter)
    ''' <summary>
    ''' Passed as the extra argument to the machine query in LoadWorkcenters.
    ''' </summary>
    Protected mStartDate As Date
    Protected mWorkLoad As Double
    Protected mSelectedRoutes As New List(Of Route)

    Public Property WorkLoad As Double
        Get
            Return mWorkLoad
        End Get
        Set(value As Double)
            mWorkLoad = value
        End Set
    End Property

    Public Property StartDate As Date
        Get
            Return mStartDate
        End Get
        Set(value As Date)
            mStartDate = value
        End Set
    End Property
    Public Property WorkCenters() As Generic.Dictionary(Of String, ZALDEREXWorkCenter)
        Get
            Return mWC
        End Get
        Set(ByVal value As Generic.Dictionary(Of String, ZALDEREXWorkCenter))
            mWC = value
        End Set
    End Property

    ''' <summary>
    ''' Adds up, over the route's operations on known non-vendor work centers, the centre's current
    ''' WorkLoad, the operation's own hours, and the hours of same-group operations in allChecked,
    ''' then subtracts those in currentChecked. A work center hit by several operations has its
    ''' WorkLoad added once per operation, and its scratch totals restart at each of those
    ''' operations.
    ''' </summary>
    Public Function CalcRouteSummaryWorkload(route As Route, allChecked As List(Of Route), currentChecked As List(Of Route), ByRef TempStoppedCoeff As Double) As Double
        Dim wl As Double
        Dim machCount As Integer
        ' Reset here, so the caller's incoming value is discarded, unlike CalcRouteWorkload, which
        ' keeps it as a floor.
        TempStoppedCoeff = 0

        For Each row As DataRow In route.OperationsDetails.Rows
            If Not WorkCenters.ContainsKey(CommonRes.GetStr(row("MachineGroupID"))) Then
                Continue For
            End If
            Dim WC As ZALDEREXWorkCenter
            WC = WorkCenters(row("MachineGroupID"))
            WC.TempWorkLoad = WC.WorkLoad
            WC.TempWorkLoad2 = 0
            WC.SetupTempWorkLoad = 0

            WC.WorkLoadDetail.Clear()

            If Not WC.IsVendor Then
                Dim wlAdd As Double
                machCount = WC.Machines.Count
                ' Processing time is divided by 3600 and spread over the machines, while setup is
                ' divided by 60 and not spread. Example: ProcessQty 10, TimeToProcess 360, 2
                ' machines, TimeToSetup 30 gives 10*360/3600/2 + 30/60 = 1.0. With zero machines
                ' the Double division gives Infinity or NaN instead of throwing.
                wlAdd = CommonRes.GetInt(row.Item("ProcessQty")) * CommonRes.GetDbl(row.Item("TimeToProcess")) / 3600 / machCount + CommonRes.GetDbl(row.Item("TimeToSetup")) / 60
                wl += WC.WorkLoad + wlAdd
                ' Keeps the highest share of temporarily stopped units across the route's centres.
                ' For example, 1 of 4 stopped gives 0.25.
                TempStoppedCoeff = Math.Max(TempStoppedCoeff, CDbl(WC.NumOfTempStoppedWUs()) / CDbl(WC.Machines.Count))

                ' Hours from every operation in allChecked on the same group go into the total and
                ' into the centre's scratch fields. TempWorkLoad2 holds processing hours not
                ' divided by machine count, and SetupTempWorkLoad holds setup hours.
                For Each prevRoute As Route In allChecked
                    For Each row2 As DataRow In prevRoute.OperationsDetails.Rows
                        ' The group IDs are compared case-insensitively because of Option Compare
                        ' Text.
                        If CommonRes.GetStr(row.Item("MachineGroupID")) = CommonRes.GetStr(row2.Item("MachineGroupID")) Then
                            machCount = WC.Machines.Count
                            wlAdd = CommonRes.GetInt(row2.Item("ProcessQty")) * CommonRes.GetDbl(row2.Item("TimeToProcess")) / 3600 / machCount + CommonRes.GetDbl(row2.Item("TimeToSetup")) / 60
                            wl += wlAdd
                            WC.TempWorkLoad += wlAdd
                            WC.TempWorkLoad2 += CommonRes.GetInt(row2.Item("ProcessQty")) * CommonRes.GetDbl(row2.Item("TimeToProcess")) / 3600
                            WC.SetupTempWorkLoad += CommonRes.GetDbl(row2.Item("TimeToSetup")) / 60
                        End If
                    Next
                Next
                ' currentChecked hours are taken off the total only, not off the scratch fields,
                ' so a route in both lists cancels out of the result but stays counted in
                ' TempWorkLoad.
                For Each prevRoute As Route In currentChecked
                    For Each row2 As DataRow In prevRoute.OperationsDetails.Rows
                        If CommonRes.GetStr(row.Item("MachineGroupID")) = CommonRes.GetStr(row2.Item("MachineGroupID")) Then
                            machCount = WC.Machines.Count
                            wlAdd = CommonRes.GetInt(row2.Item("ProcessQty")) * CommonRes.GetDbl(row2.Item("TimeToProcess")) / 3600 / machCount + CommonRes.GetDbl(row2.Item("TimeToSetup")) / 60
                            wl -= wlAdd
                        End If
                    Next
                Next

            End If
        Next

        Return wl
    End Function

    ''' <summary>
    ''' Sums only the route's own operation hours, using the same formula, without the queued
    ''' WorkLoad and without touching scratch fields. TempStoppedCoeff is not reset, so a caller
    ''' must set it before the call.
    ''' </summary>
    Public Function CalcRouteWorkload(route As Route, ByRef TempStoppedCoeff As Double) As Double
        Dim wl As Double
        Dim machCount As Integer

        For Each row As DataRow In route.OperationsDetails.Rows
            If Not WorkCenters.ContainsKey(CommonRes.GetStr(row("MachineGroupID"))) Then
                Continue For
            End If
            Dim WC As ZALDEREXWorkCenter
            WC = WorkCenters(CommonRes.GetStr(row("MachineGroupID")))
            If Not WC.IsVendor Then
                Dim wlAdd As Double
                machCount = WC.Machines.Count
                wlAdd = CommonRes.GetInt(row.Item("ProcessQty")) * CommonRes.GetDbl(row.Item("TimeToProcess")) / 3600 / machCount + CommonRes.GetDbl(row.Item("TimeToSetup")) / 60
                wl += wlAdd
                TempStoppedCoeff = Math.Max(TempStoppedCoeff, CDbl(WC.NumOfTempStoppedWUs()) / CDbl(WC.Machines.Count))

            End If
        Next

        Return wl
    End Function

    ''' <summary>
    ''' Sums estimated production hours per machine group over active operations of lots in
    ''' progress. WorkLoad gets the per-machine share and WorkLoad2 the total. Example: 12 hours on
    ''' 3 machines gives WorkLoad 4. Centres with no rows keep whatever values they held before.
    ''' </summary>
    Public Sub LoadCurrentWorkLoad()
        Dim strSQL As String = "select d.MachineGroupID,sum(o.EstProdHrs) as ProdHrs from OperationDetail o,OperationDef d,MfgLot l where l.MfgLotID=o.MfgLotID and o.OperationID=d.OperationID " & _
            "and l.LotStatus in ('InProc','InCompGo') and isnull(o.Status,'') in ('','Active','Ready','Started') group by d.MachineGroupID"
        Dim dt As Data.DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSQL, False)

        For Each row As DataRow In dt.Rows
            ' A null or empty MachineGroupID converts to an empty string, which equals Nothing in
            ' VB, so such rows are skipped.
            If CommonRes.GetStr(row("MachineGroupID")) = Nothing Then
                Continue For
            End If
            If Not WorkCenters.ContainsKey(row("MachineGroupID")) Then
                Continue For
            End If
            WorkCenters(row("MachineGroupID")).WorkLoad = CommonRes.GetDbl(row("ProdHrs")) / WorkCenters(row("MachineGroupID")).Machines.Count
            WorkCenters(row("MachineGroupID")).WorkLoad2 = CommonRes.GetDbl(row("ProdHrs"))
        Next
    End Sub


    Public Sub LoadWorkcenters()
        Dim dt As New Data.DataTable
        Dim row As System.Data.DataRow
        Dim col As System.Data.DataColumn
        Dim strSQL As String
        Dim WC As ZALDEREXWorkCenter
        Dim Machines As New Generic.Dictionary(Of String, ZALDEREXMachine)
        Dim oMach As ZALDEREXMachine
        Dim intMachIndex As Integer

        ' Reloading replaces every work-center object, so queued workloads must be loaded again
        ' afterwards.
        Me.WorkCenters.Clear()

        strSQL = "select w.*,d.DepartmentName,d.Shifts,d.StartHour1 as StartTimeShift1,d.StartHour2 as StartTimeShift2,d.StartHour3 as StartTimeShift3  from WorkUnitGroups w,Departments d where w.DepartmentID=d.DepartmentID " & _
                "order by w.DepartmentID,w.[ID]"
        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSQL, False)
        For Each row In dt.Rows
            WC = New ZALDEREXWorkCenter
            WC.WorkcenterID = CommonRes.GetStr(row.Item("ID"))
            WC.IsVendor = CommonRes.GetBool(row.Item("IsVendor"))
            For Each col In dt.Columns
                ' Every column of the group row, including the department shift times, is stored
                ' with its column name.
                WC.WCProperties.Add(row.Item(col.ColumnName), col.ColumnName)
            Next
            Me.WorkCenters.Add(WC.WorkcenterID, WC)
        Next

        ' Machines are ordered by preference within each group. The shared Machines dictionary
        ' makes a work unit belonging to several groups a single object added to each group, with
        ' WorkcenterID set to the first group that reached it.
        strSQL = "select w.[ID],m.* from WorkUnitGroups w,WorkUnits m,WorkUnit2Group wm where wm.GroupID=w.[ID] and wm.WorkUnitsID=m.WorkUnitsID order by w.[ID],wm.Preference"
        dt.Clear()
        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSQL, False, mStartDate)
        For Each WC In WorkCenters.Values
            Dim rows() As Data.DataRow
            rows = dt.Select("[ID]='" & WC.WorkcenterID & "'")
            For Each row In rows
                If Not Machines.TryGetValue(CommonRes.GetStr(row.Item("WorkUnitsID")), oMach) Then
                    ' Index is a 1-based counter over distinct machines, not over group
                    ' memberships.
                    intMachIndex += 1
                    oMach = New ZALDEREXMachine(Nothing)
                    oMach.Index = intMachIndex
                    oMach.MachineID = CommonRes.GetStr(row.Item("WorkUnitsID"))
                    oMach.WorkcenterID = WC.WorkcenterID
                    oMach.TempStopped = CommonRes.GetBool(row.Item("TempStopped"))
                    ' Any status other than "A" (either case, under Option Compare Text) marks the
                    ' machine as permanently stopped.
                    oMach.PermStopped = IIf(CommonRes.GetStr(row.Item("Status")) <> "A", True, False)
                    For Each col In dt.Columns
                        oMach.MachineProperties.Add(row.Item(col.ColumnName), col.ColumnName)
                    Next
                    Machines.Add(oMach.MachineID, oMach)
                End If
                WC.Machines.Add(oMach)
            Next
        Next

        ' Partners that supply cooperation operations become vendor work centers with one shift,
        ' and the Calc methods skip them.
        strSQL = "select distinct p.PartnersID,p.PartnerName,1 as Shifts,null as StartTimeShift1,null as StartTimeShift2,null as StartTimeShift3  from Partners p,OperationDef o,OperationDefToSupplier s where o.OperationID=s.OperationID and s.SupplierID=p.PartnersID and o.IsCoop=1 " & _
                "order by p.PartnersID"
        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSQL, False)
        For Each row In dt.Rows
            WC = New ZALDEREXWorkCenter
            WC.WorkcenterID = CommonRes.GetStr(row.Item("PartnersID"))
            WC.IsVendor = True
            For Each col In dt.Columns
                WC.WCProperties.Add(row.Item(col.ColumnName), col.ColumnName)
            Next

            ' Each vendor gets one placeholder machine with Index 1, so Machines.Count is 1 and
            ' the partner name serves as its Description.
            Dim machine As New ZALDEREXMachine(Nothing)
            machine.Index = 1
            machine.MachineID = CommonRes.GetStr(row.Item("PartnersID"))
            machine.WorkcenterID = WC.WorkcenterID
            machine.MachineProperties.Add(row.Item("PartnerName"), "Description")
            WC.Machines.Add(machine)

            ' Dictionary.Add throws ArgumentException if a partner ID equals a group ID or another
            ' key already loaded.
            WorkCenters.Add(WC.WorkcenterID, WC)

        Next

    End Sub

End Class
