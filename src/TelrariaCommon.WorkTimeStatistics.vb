' Computes time statistics for work units from the WorkCalendar and MachineJournal tables using
' Itenso.TimePeriod collections, and posts imported amounts as paired journal entries. GetWorkTime
' builds shift ranges minus pauses. GetStoppedTime and GetPlanMaintenanceTime replay journal
' events into closed ranges, seeding their state from the last event before the start date.
' WorkUnitsStatsReport combines them by subtracting stopped or planned periods from working time,
' so each figure is an overlap with working hours. Option Compare Text makes the string
' comparisons here, such as against "CHECK" or "PlanEnd", case-insensitive.
Option Compare Text
Imports RKbaseCommon
Imports RKbaseControlLib
Imports Itenso.TimePeriod
Imports RKbaseFiscDev.Fisc5.FiscDev

Partial Public Class TelrariaCommon


    ''' <summary>
    ''' Chooses a posting template from which account keys are present, testing the branches in
    ''' order so the first match wins. Comparing a String with Nothing treats Nothing as "", so a
    ''' null key and an empty key both count as missing. The reference is month, two-digit year and
    ''' refCode: a toDate in month 3 of a year ending in 24 gives "03-24-" &amp; refCode. Every
    ''' detail posts amt converted to Double.
    ''' </summary>
    Private Shared Sub ImportTeresCounting(expAccKey As String, finAccKey As String, accAccKey As String, accPersAccKey As String, amt As Decimal, dimCode() As String, toDate As Date, importDesc As String, refCode As String)
        Dim attrib As New JournalDetailAttributeCollection()
        Dim jh As JournalHeader
        Dim jrnRef As String = toDate.Month.ToString("00") & "-" & toDate.Year.ToString().Substring(2) & "-" & refCode

        ' Expense is debited against the personal account and then credited back against the
        ' finance account, so the expense nets to zero. The result is a finance debit and a
        ' personal-account credit.
        If expAccKey <> Nothing AndAlso accPersAccKey <> Nothing AndAlso finAccKey <> Nothing Then
            attrib = GetAdUnitDimension(dimCode(1))
            jh = New JournalHeader("IMPPR", Nothing, toDate, importDesc, jrnRef, "1")
            jh.AddDetail(AccountHelper.DebitStr, expAccKey, Convert.ToDouble(amt), Convert.ToDouble(amt), "", 0, "", attrib)
            jh.AddDetail(AccountHelper.CreditStr, accPersAccKey, Convert.ToDouble(amt), Convert.ToDouble(amt), "", 0, "", attrib)
            jh.save()

            jh = New JournalHeader("IMPPR", Nothing, toDate, importDesc, jrnRef, "1")
            jh.AddDetail(AccountHelper.DebitStr, finAccKey, Convert.ToDouble(amt), Convert.ToDouble(amt), "", 0, "", attrib)
            jh.AddDetail(AccountHelper.CreditStr, expAccKey, Convert.ToDouble(amt), Convert.ToDouble(amt), "", 0, "", attrib)
            jh.save()
        ElseIf expAccKey <> Nothing AndAlso accAccKey <> Nothing AndAlso finAccKey <> Nothing Then
            attrib = GetAdUnitDimension(dimCode(1))
            jh = New JournalHeader("IMPPR", Nothing, toDate, importDesc, jrnRef, "1")
            jh.AddDetail(AccountHelper.DebitStr, expAccKey, Convert.ToDouble(amt), Convert.ToDouble(amt), "", 0, "", attrib)
            jh.AddDetail(AccountHelper.CreditStr, accAccKey, Convert.ToDouble(amt), Convert.ToDouble(amt), "", 0, "", attrib)
            jh.save()

            jh = New JournalHeader("IMPPR", Nothing, toDate, importDesc, jrnRef, "1")
            jh.AddDetail(AccountHelper.DebitStr, finAccKey, Convert.ToDouble(amt), Convert.ToDouble(amt), "", 0, "", attrib)
            jh.AddDetail(AccountHelper.CreditStr, expAccKey, Convert.ToDouble(amt), Convert.ToDouble(amt), "", 0, "", attrib)
            jh.save()
        ElseIf expAccKey <> Nothing AndAlso accPersAccKey <> Nothing AndAlso accAccKey <> Nothing Then
            attrib = GetAdUnitDimension(dimCode(1))
            jh = New JournalHeader("IMPPR", Nothing, toDate, importDesc, jrnRef, "1")
            jh.AddDetail(AccountHelper.DebitStr, expAccKey, Convert.ToDouble(amt), Convert.ToDouble(amt), "", 0, "", attrib)
            jh.AddDetail(AccountHelper.CreditStr, accPersAccKey, Convert.ToDouble(amt), Convert.ToDouble(amt), "", 0, "", attrib)
            jh.save()

            jh = New JournalHeader("IMPPR", Nothing, toDate, importDesc, jrnRef, "1")
            jh.AddDetail(AccountHelper.DebitStr, accPersAccKey, Convert.ToDouble(amt), Convert.ToDouble(amt), "", 0, "", attrib)
            jh.AddDetail(AccountHelper.CreditStr, accAccKey, Convert.ToDouble(amt), Convert.ToDouble(amt), "", 0, "", attrib)
            jh.save()
        ElseIf accPersAccKey <> Nothing AndAlso accAccKey <> Nothing Then
            attrib = GetAdUnitDimension(dimCode(4))
            jh = New JournalHeader("IMPPR", Nothing, toDate, importDesc, jrnRef, "1")
            jh.AddDetail(AccountHelper.DebitStr, accPersAccKey, Convert.ToDouble(amt), Convert.ToDouble(amt), "", 0, "", attrib)
            jh.AddDetail(AccountHelper.CreditStr, accAccKey, Convert.ToDouble(amt), Convert.ToDouble(amt), "", 0, "", attrib)
            jh.save()
        ElseIf expAccKey <> Nothing AndAlso accPersAccKey <> Nothing Then
            attrib = GetAdUnitDimension(dimCode(1))
            jh = New JournalHeader("IMPPR", Nothing, toDate, importDesc, jrnRef, "1")
            jh.AddDetail(AccountHelper.DebitStr, expAccKey, Convert.ToDouble(amt), Convert.ToDouble(amt), "", 0, "", attrib)
            jh.AddDetail(AccountHelper.CreditStr, accPersAccKey, Convert.ToDouble(amt), Convert.ToDouble(amt), "", 0, "", attrib)
            jh.save()
        ElseIf expAccKey <> Nothing AndAlso accAccKey <> Nothing Then
            attrib = GetAdUnitDimension(dimCode(1))
            jh = New JournalHeader("IMPPR", Nothing, toDate, importDesc, jrnRef, "1")
            jh.AddDetail(AccountHelper.DebitStr, expAccKey, Convert.ToDouble(amt), Convert.ToDouble(amt), "", 0, "", attrib)
            jh.AddDetail(AccountHelper.CreditStr, accAccKey, Convert.ToDouble(amt), Convert.ToDouble(amt), "", 0, "", attrib)
            jh.save()
        Else
            ' Reached when no branch's key combination is complete, for example when only one key
            ' is given.
            Throw (New Exception("Невалиден шаблон за осчетоводяване." & vbNewLine & importDesc))
        End If
    End Sub

    ''' <summary>
    ''' Collects shift ranges from every working calendar day of the unit in the range, with days
    ''' flagged IsNotWorking excluded. It then subtracts all pause ranges in one call, so a pause
    ''' cuts into whichever shift range it overlaps.
    ''' </summary>
    Public Shared Function GetWorkTime(WorkUnitID As Integer, startDate As Date, endDate As Date) As TimePeriodCollection
        '-- Work Unit Working Calendar for Specified date range
        Dim query As String
        Dim dt As DataTable
        Dim rw As DataRow
        Dim shifts As Integer
        Dim shiftColl As New TimePeriodCollection
        Dim workingTime As New TimePeriodCollection
        Dim pauseColl As New TimePeriodCollection
        Dim subtractor As New TimePeriodSubtractor(Of TimeRange)

        query = "select * from WorkCalendar where CalendarDate between @PARAM0 and @PARAM1 and WorkUnitsID=@PARAM2 
            and isnull(IsNotWorking,0)=0 order by CalendarDate"
        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(query, False, startDate, endDate, WorkUnitID)

        For Each rw In dt.Rows
            ' The Shifts value tells how many numbered StartHourN/EndHourN column pairs are read
            ' for this day.
            shifts = GetInt(rw("Shifts"))
            For i As Integer = 1 To shifts
                shiftColl.Add(New TimeRange(GetDate(rw("StartHour" & i.ToString())), GetDate(rw("EndHour" & i.ToString())), False))
            Next

            ' Up to six pauses are checked, and a pause counts only if its length is at least 1.
            ' For example, a Pause1Length of 30 becomes a 30-minute range from Pause1Start,
            ' because the TimeSpan arguments are hours, minutes and seconds.
            For i As Integer = 1 To 6
                If GetDbl(rw("Pause" & i.ToString() & "Length")) >= 1 Then
                    pauseColl.Add(New TimeRange(GetDate(rw("Pause" & i.ToString() & "Start")), New TimeSpan(0, GetDbl(rw("Pause" & i.ToString() & "Length")), 0), False))
                End If
            Next
        Next

        '-- Compile Period Collection
        workingTime = subtractor.SubtractPeriods(shiftColl, pauseColl)

        Return workingTime
    End Function

    ''' <summary>
    ''' Looks up one day by DepartmentID rather than by work unit, and does not filter on
    ''' IsNotWorking. Only the shift whose number is given is used. If no row exists, both
    ''' collections stay empty and the result is 0.
    ''' </summary>
    Public Shared Function GetWorkHrs(DepartmentID As Integer, Shift As Integer, toDate As Date) As Double
        '-- Department Working Calendar for Specified date
        Dim query As String
        Dim dt As DataTable
        Dim rw As DataRow
        Dim shiftColl As New TimePeriodCollection
        Dim workingTime As New TimePeriodCollection
        Dim pauseColl As New TimePeriodCollection
        Dim subtractor As New TimePeriodSubtractor(Of TimeRange)

        query = "select * from WorkCalendar where CalendarDate = @PARAM0 and DepartmentID=@PARAM1"
        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(query, False, toDate, DepartmentID)
        If dt.Rows.Count > 0 Then
            rw = dt.Rows(0)
            ' Shift selects the column pair, so Shift 2 reads StartHour2 and EndHour2. A shift
            ' number with no such columns fails here.
            shiftColl.Add(New TimeRange(GetDate(rw("StartHour" & Shift.ToString())), GetDate(rw("EndHour" & Shift.ToString())), False))
            For i As Integer = 1 To 6
                If GetDbl(rw("Pause" & i.ToString() & "Length")) >= 1 Then
                    pauseColl.Add(New TimeRange(GetDate(rw("Pause" & i.ToString() & "Start")), New TimeSpan(0, GetDbl(rw("Pause" & i.ToString() & "Length")), 0), False))
                End If
            Next
        End If

        '-- Compile Period Collection
        workingTime = subtractor.SubtractPeriods(shiftColl, pauseColl)

        ' The summed length of the working periods is returned in hours, so 7 h 45 min gives
        ' 7.75 and pauses are not counted.
        Return workingTime.TotalDuration.TotalHours
    End Function
    ''' <summary>
    ''' Replays the Stop, RepBegin and RepEnd events of all machines linked to the unit as a
    ''' two-state machine. sw True means no stop range is open. Stop or RepBegin opens a range,
    ''' RepEnd closes it, and a second opener while a range is already open is ignored. For example,
    ''' a prior Stop followed by RepEnd at 10:00 and Stop at 14:00 yields ranges from startDate to
    ''' 10:00 and from 14:00 to endDate.
    ''' </summary>
    Public Shared Function GetStoppedTime(WorkUnitID As Integer, startDate As Date, endDate As Date) As TimePeriodCollection
        '-- stopped Unit
        Dim query As String
        Dim dt, dt1 As DataTable
        Dim rw As DataRow
        Dim stoppedTime As New TimePeriodCollection
        Dim timeColl As New TimePeriodCollection
        Dim timeRange As New TimeRange
        Dim sw As Boolean

        query = "select j.* from MachineJournal j, Entities2WorkUnits u where j.MachineID=u.EntityID 
            and ActionTime between @PARAM0 and @PARAM1 and u.WorkUnitsID=@PARAM2 and ActionType in ('Stop','RepBegin','RepEnd') order by ActionTime"
        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(query, False, startDate, endDate, WorkUnitID)
        ' Reads the latest event before startDate to learn whether the unit was already stopped
        ' when the period began. endDate is still passed so that WorkUnitID stays at position
        ' @PARAM2.
        query = "select top 1 * from MachineJournal j, Entities2WorkUnits u where j.MachineID=u.EntityID 
            and ActionTime < @PARAM0 and u.WorkUnitsID=@PARAM2 and ActionType in ('Stop','RepBegin','RepEnd') order by ActionTime desc"
        dt1 = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(query, False, startDate, endDate, WorkUnitID)

        sw = True
        If dt1.Rows.Count > 0 AndAlso InList(dt1.Rows(0)("ActionType"), "Stop", "RepBegin") Then
            ' A fresh TimeRange is needed because TimeRange is a reference type. Reusing the
            ' instance already added to stoppedTime would move that stored range when its End is
            ' set later.
            timeRange = New TimeRange
            timeRange.Start = startDate
            sw = False
        End If
        For Each rw In dt.Rows
            If Not sw AndAlso GetStr(rw("ActionType")) = "RepEnd" Then
                timeRange.End = GetDate(rw("ActionTime"))
                stoppedTime.Add(timeRange)
                sw = True
            ElseIf sw And InList(GetStr(rw("ActionType")), "RepBegin", "Stop") Then
                timeRange = New TimeRange
                timeRange.Start = GetDate(rw("ActionTime"))
                sw = False
            End If
        Next
        ' A stop still open after the last event is clipped at endDate.
        If Not sw Then
            timeRange.End = endDate
            stoppedTime.Add(timeRange)
        End If
        Return stoppedTime
    End Function

    ''' <summary>
    ''' Works like GetStoppedTime, but with PlanBegin and PlanEnd events. The default "none" takes
    ''' every maintenance type. Any other value filters on isnull(MaintenanceType,''), so passing ""
    ''' selects entries that have no type. Unlike the stop logic, a PlanBegin that arrives while a
    ''' range is open restarts that range at the later time.
    ''' </summary>
    Public Shared Function GetPlanMaintenanceTime(WorkUnitID As Integer, startDate As Date, endDate As Date, Optional MaintenanceType As String = "none") As TimePeriodCollection
        '-- Plan Maintaince Unit
        Dim query As String
        Dim dt, dt1 As DataTable
        Dim rw As DataRow
        Dim planTime As New TimePeriodCollection
        Dim timeColl As New TimePeriodCollection
        Dim timeRange As New TimeRange
        Dim sw As Boolean

        If MaintenanceType = "none" Then
            query = "select j.* from MachineJournal j, Entities2WorkUnits u where j.MachineID=u.EntityID 
                and ActionTime between @PARAM0 and @PARAM1 and u.WorkUnitsID=@PARAM2 and ActionType in ('PlanBegin','PlanEnd') order by ActionTime"
        Else
            query = "select j.* from MachineJournal j, Entities2WorkUnits u where j.MachineID=u.EntityID 
                and ActionTime between @PARAM0 and @PARAM1 and u.WorkUnitsID=@PARAM2 and isnull(MaintenanceType,'')=@PARAM3 and ActionType in ('PlanBegin','PlanEnd') order by ActionTime"
        End If
        ' @PARAM3 is passed even for the "none" query. There it is simply not referenced.
        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(query, False, startDate, endDate, WorkUnitID, MaintenanceType)
        If MaintenanceType = "none" Then

            query = "select top 1 * from MachineJournal j, Entities2WorkUnits u where j.MachineID=u.EntityID 
                and ActionTime < @PARAM0 and u.WorkUnitsID=@PARAM2 and ActionType in ('PlanBegin','PlanEnd') order by ActionTime desc"
        Else

            query = "select top 1 * from MachineJournal j, Entities2WorkUnits u where j.MachineID=u.EntityID 
                and ActionTime < @PARAM0 and u.WorkUnitsID=@PARAM2 and isnull(MaintenanceType,'')=@PARAM3 and ActionType in ('PlanBegin','PlanEnd') order by ActionTime desc"
        End If
        dt1 = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(query, False, startDate, endDate, WorkUnitID, MaintenanceType)

        sw = True
        ' Text comparison on the late-bound value makes this match regardless of case. If the last
        ' earlier event was PlanBegin, maintenance was already running at startDate.
        If dt1.Rows.Count > 0 AndAlso dt1.Rows(0)("ActionType") = "PlanBegin" Then
            timeRange = New TimeRange
            timeRange.Start = startDate
            sw = False
        End If
        For Each rw In dt.Rows
            If Not sw AndAlso GetStr(rw("ActionType")) = "PlanEnd" Then
                timeRange.End = GetDate(rw("ActionTime"))
                planTime.Add(timeRange)
                sw = True
            ElseIf GetStr(rw("ActionType")) = "PlanBegin" Then
                timeRange = New TimeRange
                timeRange.Start = GetDate(rw("ActionTime"))
                sw = False
            End If
        Next
        If Not sw Then
            timeRange.End = endDate
            planTime.Add(timeRange)
        End If
        Return planTime
    End Function
    ''' <summary>
    ''' Returns a DataSet with two tables. "WorkUnits" has one row per distinct work unit and
    ''' machine pair that has working calendar days in the range. "Maintenance" has one row per such
    ''' row and maintenance code. All figures are computed per work unit, so a unit with several
    ''' machines repeats the same values on each of its rows.
    ''' </summary>
    Public Shared Function WorkUnitsStatsReport(departmentID As Integer, startDate As Date, endDate As Date) As DataSet
        Dim rv As New DataSet
        Dim query As String
        Dim dt, dt2, dt3 As DataTable
        Dim MaintenanceTime As New TimeRange
        Dim rowM As DataRow
        Dim planTime, WorkTime, StoppedTime As New TimePeriodCollection
        Dim subtractor As New TimePeriodSubtractor(Of TimeRange)

        query = "select distinct c.WorkUnitsID,m.MachineID,m.Description from WorkCalendar c, WorkUnits u, Entities2WorkUnits eu,MachineMaster m 
            where c.CalendarDate between @PARAM0 and @PARAM1 and u.DepartmentID=@PARAM2 and eu.WorkUnitsID=u.WorkUnitsID and
            eu.EntityID=m.MachineID 
            and isnull(c.IsNotWorking,0)=0 and u.WorkUnitsID=c.WorkUnitsID"
        dt2 = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(query, False, startDate, endDate, departmentID)
        dt2.TableName = "WorkUnits"

        dt2.Columns.Add("WorkingTime", GetType(Double))
        dt2.Columns.Add("RepairTime", GetType(Double))
        dt2.Columns.Add("NumberOfSignals", GetType(Integer))
        dt2.Columns.Add("NumberOfStops", GetType(Integer))
        dt2.Columns.Add("NumberOfMaintenance", GetType(Integer))
        dt2.Columns.Add("MaintenanceCheckTime", GetType(Double))
        dt2.Columns.Add("MaintenanceCleanTime", GetType(Double))
        dt2.Columns.Add("MaintenanceRepairTime", GetType(Double))
        dt2.Columns.Add("MaintenanceNoCodeTime", GetType(Double))

        dt3 = New DataTable("Maintenance")
        dt3.Columns.Add("WorkUnitsID", GetType(String))
        dt3.Columns.Add("MaintenanceType", GetType(String))
        dt3.Columns.Add("MaintenanceTime", GetType(Double))
        For Each rw As DataRow In dt2.Rows
            planTime.Clear()
            WorkTime = GetWorkTime(GetInt(rw("WorkUnitsID")), startDate, endDate)
            StoppedTime = GetStoppedTime(GetInt(rw("WorkUnitsID")), startDate, endDate)
            rw("WorkingTime") = WorkTime.TotalDuration.TotalHours
            ' Repair hours are working hours minus the working hours left after removing stopped
            ' ranges, which is their overlap. For example, an 8-hour shift with a stop from 10:00
            ' to 11:30 leaves 6.5 hours, so RepairTime is 1.5.
            rw("RepairTime") = GetDbl(rw("WorkingTime")) - subtractor.SubtractPeriods(WorkTime, StoppedTime).TotalDuration.TotalHours

            ' The codes are reloaded for every work unit row. Appending an empty code adds a pass
            ' for entries that have no maintenance type.
            dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select Code from MachineMaintenanceType")
            dt.Rows.Add({""})
            For Each rwMT As DataRow In dt.Rows
                planTime = GetPlanMaintenanceTime(GetInt(rw("WorkUnitsID")), startDate, endDate, GetStr(rwMT("Code")))
                rowM = dt3.NewRow()
                rowM("WorkUnitsID") = rw("WorkUnitsID")
                rowM("MaintenanceType") = rwMT("Code")
                ' Computed as the same overlap as RepairTime, but against the planned maintenance
                ' ranges of this code.
                rowM("MaintenanceTime") = GetDbl(rw("WorkingTime")) - subtractor.SubtractPeriods(WorkTime, planTime).TotalDuration.TotalHours
                dt3.Rows.Add(rowM)

                ' Only CHECK, CLEAN, REPAIR and the empty code fill fixed columns, matched
                ' case-insensitively. Any other code appears only in the Maintenance table.
                If rowM("MaintenanceType") = "CHECK" Then
                    rw("MaintenanceCheckTime") = rowM("MaintenanceTime")
                ElseIf rowM("MaintenanceType") = "CLEAN" Then
                    rw("MaintenanceCleanTime") = rowM("MaintenanceTime")
                ElseIf rowM("MaintenanceType") = "REPAIR" Then
                    rw("MaintenanceRepairTime") = rowM("MaintenanceTime")
                ElseIf rowM("MaintenanceType") = "" Then
                    rw("MaintenanceNoCodeTime") = rowM("MaintenanceTime")
                End If
            Next
            query = "select count(*) from MachineJournal j, Entities2WorkUnits u where j.MachineID=u.EntityID 
                and ActionTime between @PARAM0 and @PARAM1 and u.WorkUnitsID=@PARAM2 and ActionType in ('Signal')"
            rw("NumberOfSignals") = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(query, startDate, endDate, rw("WorkUnitsID"))
            query = "select count(*) from MachineJournal j, Entities2WorkUnits u where j.MachineID=u.EntityID 
                and ActionTime between @PARAM0 and @PARAM1 and u.WorkUnitsID=@PARAM2 and ActionType in ('Stop')"
            rw("NumberOfStops") = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(query, startDate, endDate, rw("WorkUnitsID"))
            query = "select count(*) from MachineJournal j, Entities2WorkUnits u where j.MachineID=u.EntityID 
                and ActionTime between @PARAM0 and @PARAM1 and u.WorkUnitsID=@PARAM2 and ActionType in ('PlanEnd')"
            ' Counts PlanEnd events, so maintenance that has not finished inside the range is not
            ' counted.
            rw("NumberOfMaintenance") = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(query, startDate, endDate, rw("WorkUnitsID"))
        Next

        rv.Tables.Add(dt2)
        rv.Tables.Add(dt3)
        Return rv
    End Function

    ''' <summary>
    ''' Loads the ControlBoard program of the Manufacturing module and runs its "oee_report" action
    ''' with the range, department and work units. Returns Nothing when the program cannot be
    ''' loaded. CType throws if the loaded object does not implement IRKbaseAction.
    ''' </summary>
    Public Shared Function GetOEEReportData(startDate As Date, endDate As Date, departmentID As Integer, workUnitsID As String) As Object
        Dim cbFunc As CommonRes.IRKbaseItemObject = RKbaseCommon.CommonRes.LoadProgram("ControlBoard", "Manufacturing")

        If (cbFunc IsNot Nothing) Then
            Return CType(cbFunc, CommonRes.IRKbaseAction).DoAction("oee_report", startDate, endDate, departmentID, workUnitsID)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Identical to GetOEEReportData except that it invokes the "new_oee_report" action.
    ''' </summary>
    Public Shared Function GetOEEReporNewData(startDate As Date, endDate As Date, departmentID As Integer, workUnitsID As String) As Object
        Dim cbFunc As CommonRes.IRKbaseItemObject = RKbaseCommon.CommonRes.LoadProgram("ControlBoard", "Manufacturing")

        If (cbFunc IsNot Nothing) Then
            Return CType(cbFunc, CommonRes.IRKbaseAction).DoAction("new_oee_report", startDate, endDate, departmentID, workUnitsID)
        End If
        Return Nothing
    End Function

End Class
