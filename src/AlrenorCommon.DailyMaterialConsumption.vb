' Works out how much raw material manufacturing operations use and posts that use as inventory
' withdrawals. CalcMaterialConsumForDay drives the daily path: it groups the day's timecard output
' by raw material and department, reads what each department received through
' GetMaterialRecvForDay, and splits that amount across operations. The other functions are
' standalone lookups that map dates to dummy lot numbers and shifts. Option Compare Text makes
' every string comparison and ordering below case-insensitive.
Option Compare Text

Imports System.ServiceModel
Imports RKbaseCommon
Imports RKbaseControlLib
Imports Utils
Imports CsvHelper
Imports Auth

Partial Public Class AlrenorCommon
    Inherits TelrariaCommon

    ''' <summary>
    ''' Result per operation ID is a three-slot array: [0] is this operation's share of the material
    ''' quantity across all open operations, [1] comes from GetMaterialConsum, and [2] is the summed
    ''' QtyMax. Returns an empty dictionary when no operation is Ready or Started.
    ''' </summary>
    Public Shared Function GetCurrentMfgOperationsForMaterial(ByVal MaterialID As String) As Dictionary(Of Long, Double())
		Dim sql As String, dt, dt2 As DataTable
        Dim RowsProcessed As Double
        Dim res As New Dictionary(Of Long, Double())
        sql = "select l.ComponentFinish,o.* from OperationDetail o,MfgLot l where l.MfgLotID=o.MfgLotID and o.Status in ('Ready','Started')"
        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False)
        If dt.Rows.Count <= 0 Then Return res

        sql = "select * from exact.fGetComponentTreeGrouped(@PARAM0,@PARAM1)"
        For Each row As DataRow In dt.Rows
            If Not HasLotCode(CStr(row("ComponentFinish"))) Then Continue For
            ' Expands the finished component's tree for the operation's ProcessQty; each returned
            ' row is a component with its Qty and QtyMax.
            dt2 = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, row("ComponentFinish"), row("ProcessQty"))
            For Each row2 As DataRow In dt2.Rows
                ' Under Option Compare Text this match ignores case.
                If CommonDAL.GetComponentAttributeValue(CommonRes.GetStr(row2("ComponentID")), "MATERIAL") = MaterialID Then
                    If res.ContainsKey(CommonRes.GetLong(row("ID"))) Then
                        res(CommonRes.GetLong(row("ID")))(0) += CommonRes.GetDbl(row2("Qty"))
                        res(CommonRes.GetLong(row("ID")))(2) += CommonRes.GetDbl(row2("QtyMax"))
                    Else
                        ' Slot 1 stays 0 here and is only filled in the second loop.
                        res.Add(CommonRes.GetLong(row("ID")), New Double() {CommonRes.GetDbl(row2("Qty")), 0, CommonRes.GetDbl(row2("QtyMax"))})
                    End If
                    ' The total spans every matching operation, so the later division turns slot 0
                    ' into fractions that add up to 1. For example, Qty 30 and 10 become 0.75 and
                    ' 0.25.
                    RowsProcessed += CommonRes.GetDbl(row2("Qty"))
                End If
            Next
        Next

        ' Only the array contents change, not the keys, so walking the keys by index while
        ' updating is allowed.
        For i As Integer = 0 To res.Keys.Count - 1
            Dim OpID As Long = res.Keys(i)
            res(OpID)(0) /= RowsProcessed
            res(OpID)(1) = GetMaterialConsum(OpID, MaterialID)
        Next

        Return res
    End Function

    Public Shared Function GetMaterialConsum(ByVal OperationID As Long, ByVal EntityID As String) As Double
        Dim sql As String = "select exact.fGetMaterialConsum(@PARAM0,@PARAM1)"
        Return CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, OperationID, EntityID))
    End Function

    ''' <summary>
    ''' Sums the available quantity of the day's warehouse and department receive and send
    ''' operations for one material in one department.
    ''' </summary>
    Public Shared Function GetMaterialRecvForDay(ByVal RawMatlID As String, day As Date, DepartmentID As Integer) As Double
        Dim sql As String = "select sum(exact.fGetInvOperAvailableQty2(ID,null)) from InventoryOperations where Date=@PARAM0 and EntityID=@PARAM1 
             and DepartmentID=@PARAM2 and OperationCode in ('WHRecv','DeptRecv','WHSent','DeptSent')"
        Return CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, day, RawMatlID, DepartmentID))
    End Function

    ''' <summary>
    ''' Same sum but limited to one container, where a null ContainerID matches 0, and Manufac
    ''' operations are included too.
    ''' </summary>
    Public Shared Function GetMaterialRecvForDayCid(ByVal RawMatlID As String, day As Date, DepartmentID As Integer, SourceContainerID As Integer) As Double
        Dim sql As String = "select sum(exact.fGetInvOperAvailableQty2(ID,null)) from InventoryOperations where Date=@PARAM0 and EntityID=@PARAM1 
             and DepartmentID=@PARAM2 and ISNULL(ContainerID,0)=@PARAM3 and OperationCode in ('WHRecv','DeptRecv','WHSent','DeptSent','Manufac')"
        Return CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, day, RawMatlID, DepartmentID, SourceContainerID))
    End Function

    ''' <summary>
    ''' Maps a year letter to a year using only its first character. Letters before "P" count from
    ''' A=2009 and the rest from A=2008, so "C" gives 2011 and "Q" gives 2024, while "O" and "P"
    ''' both give 2023.
    ''' </summary>
    Public Shared Function GetDummyLotNo(ByVal ComponentID As String, ByVal LCYear As String, Day As Integer) As Integer
        Dim yr As Integer
        If LCYear < "P" Then
            yr = Asc(LCYear) - Asc("A") + 2009
        Else
            yr = Asc(LCYear) - Asc("A") + 2008
        End If
        Return GetDummyLotNo(ComponentID, yr, Day)
    End Function

    ''' <summary>
    ''' Day is a 1-based day of the year. The lot number counts months from the material's first
    ''' ManufacUsed month in that year. Example: first use in March, Day 100 of 2023 is 10 April, so
    ''' 4 - 3 + 1 = 2. Returns 1 when no date is found.
    ''' </summary>
    Public Shared Function GetDummyLotNo(ByVal ComponentID As String, ByVal yr As Integer, Day As Integer) As Integer
        Dim sql As String
        Dim retval As Integer = 1

        sql = "select min([Date]) from InventoryOperations where EntityID=exact.fGetComponentRawMaterial(@PARAM0) 
            and OperationCode='ManufacUsed' and year(Date)=@PARAM1"

        Dim mindate As Date = CommonRes.GetDate(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, ComponentID, yr))
        ' The comparison is against the default Date value, so any date returned by the query
        ' counts as found.
        If mindate <> Nothing Then
            Dim dt As New Date(yr, 1, 1)
            dt = dt.AddDays(Day - 1)
            retval = dt.Month - mindate.Month + 1
        End If
        Return retval

    End Function

    ''' <summary>
    ''' Returns 0 when there is no calendar row or only one shift. Otherwise each shift end gets a
    ''' 1.5-hour margin, and the first shift whose extended end is at or after the time of day wins.
    ''' With ends 14:00 and 22:00, 15:00 gives shift 1 and 16:00 gives shift 2. A time past every
    ''' end returns the last shift with an end hour.
    ''' </summary>
    Public Shared Function GetShift(ByVal WorkUnitID As String, ByVal ManufacDate As Date) As Integer
        Dim sql As String
        Dim shift As Integer = 0
        Dim dt As DataTable
        Dim row As DataRow

        sql = "select * from WorkCalendar where WorkUnitsID=@PARAM0 and CalendarDate=@PARAM1"
        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, WorkUnitID, ManufacDate.Date)
        If dt.Rows.Count > 0 AndAlso CommonRes.GetInt(dt.Rows(0)("Shifts")) > 1 Then
            row = dt.Rows(0)
            For i As Integer = 1 To CommonRes.GetInt(row("Shifts"))
                Dim start As Date = CommonRes.GetDate(row("EndHour" & i.ToString))
                If start <> Nothing Then
                    start = start.AddHours(1.5)
                    If ManufacDate.TimeOfDay <= start.TimeOfDay Then Return i
                    shift = i
                End If
            Next
        End If

        Return shift
    End Function

    ''' <summary>
    ''' Reads the day's timecard output per operation and department and expands it to raw materials
    ''' flagged Distrib. For each material and department, what was received is spread over the
    ''' variable-norm operations, and each fixed-norm operation posts its own norm.
    ''' </summary>
    Public Shared Sub CalcMaterialConsumForDay(ByVal day As Date)
        Dim sql As String, dtOrig As DataTable, row As DataRow, lastrows() As DataRow
        Dim consums As New Dictionary(Of String, Dictionary(Of Integer, Double))
        Dim initvals As New Dictionary(Of String, Dictionary(Of Integer, Double))

        ' Good plus scrap quantity, with nulls counted as 0, drives the raw-material expansion.
        ' Rows come ordered by the latest timecard end.
        sql = "select v.*,f.RawMatlID as RawMatlID,l.ComponentFinish as CompID,
            exact.fGetProductType(f.RawMatlID) as EntityType,
            f.NormQty as RawMatlQty,f.FixedNorm,f.Distrib
            from 
			(select t.OperationDetailID,u.DepartmentID,exact.fActGoodQtyForDay(t.OperationDetailID,@PARAM0) as GoodQty,
            exact.fActScrapQtyForDay(t.OperationDetailID,@PARAM0) as ScrapQty,max(t.EndTime) as MaxEndTime
            from exact.TimeCard t join WorkUnits u on t.WorkUnitsID=u.WorkUnitsID
            where cast(t.EndTime as date)=@PARAM0 group by t.OperationDetailID,u.DepartmentID) v
            join OperationDetail o on o.id=v.OperationDetailID
            join MfgLot l on l.MfgLotID=o.MfgLotID 
			cross apply exact.fGetComponentRawMaterials2(l.ComponentFinish,isnull(v.GoodQty,0)+isnull(v.ScrapQty,0),o.ID) f
            where f.Distrib=1
            order by v.MaxEndTime"

        dtOrig = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, day.Date)

        Dim ReceivedQty As Double
        Dim ActualConsum As Double
        Dim AvailableQty As Double
        Dim rowcnt As Integer
        Dim cons As Dictionary(Of Integer, Double)
        Dim operids As List(Of Long)
        Dim LastOperationID As New Dictionary(Of String, List(Of Long))
        Dim dep As New Dictionary(Of String, List(Of Integer))

        ' This pass builds four maps keyed by raw material: the departments involved, the summed
        ' variable norms, the summed fixed norms, and every operation ID in row order, with
        ' repeats kept.
        For Each row In dtOrig.Rows
            If Not dep.ContainsKey(CommonRes.GetStr(row("RawMatlID"))) Then
                Dim depl As New List(Of Integer)
                depl.Add(CommonRes.GetInt(row("DepartmentID")))
                dep.Add(CommonRes.GetStr(row("RawMatlID")), depl)
            Else
                If Not dep(CommonRes.GetStr(row("RawMatlID"))).Contains(CommonRes.GetInt(row("DepartmentID"))) Then
                    dep(CommonRes.GetStr(row("RawMatlID"))).Add(CommonRes.GetInt(row("DepartmentID")))
                End If
            End If
            ' FixedNorm false feeds consums and true feeds initvals, so each row counts toward
            ' exactly one of them.
            If CommonRes.GetBool(row("FixedNorm")) = False Then
                If consums.ContainsKey(CommonRes.GetStr(row("RawMatlID"))) Then
                    If consums(CommonRes.GetStr(row("RawMatlID"))).ContainsKey(CommonRes.GetInt(row("DepartmentID"))) Then
                        consums(CommonRes.GetStr(row("RawMatlID")))(CommonRes.GetInt(row("DepartmentID"))) _
                            += CommonRes.GetDbl(row("RawMatlQty"))
                    Else
                        consums(CommonRes.GetStr(row("RawMatlID"))).Add(CommonRes.GetInt(row("DepartmentID")), CommonRes.GetDbl(row("RawMatlQty")))
                    End If
                Else
                    cons = New Dictionary(Of Integer, Double)
                    cons.Add(CommonRes.GetInt(row("DepartmentID")), CommonRes.GetDbl(row("RawMatlQty")))
                    consums.Add(CommonRes.GetStr(row("RawMatlID")), cons)
                End If
            Else
                If initvals.ContainsKey(CommonRes.GetStr(row("RawMatlID"))) Then
                    If initvals(CommonRes.GetStr(row("RawMatlID"))).ContainsKey(CommonRes.GetInt(row("DepartmentID"))) Then
                        initvals(CommonRes.GetStr(row("RawMatlID")))(CommonRes.GetInt(row("DepartmentID"))) _
                            += CommonRes.GetDbl(row("RawMatlQty"))
                    Else
                        initvals(CommonRes.GetStr(row("RawMatlID"))).Add(CommonRes.GetInt(row("DepartmentID")), CommonRes.GetDbl(row("RawMatlQty")))
                    End If
                Else
                    cons = New Dictionary(Of Integer, Double)
                    cons.Add(CommonRes.GetInt(row("DepartmentID")), CommonRes.GetDbl(row("RawMatlQty")))
                    initvals.Add(CommonRes.GetStr(row("RawMatlID")), cons)
                End If
            End If
            If LastOperationID.ContainsKey(CommonRes.GetStr(row("RawMatlID"))) Then
                LastOperationID(CommonRes.GetStr(row("RawMatlID"))).Add(CommonRes.GetLong(row("OperationDetailID")))
            Else
                operids = New List(Of Long)
                operids.Add(CommonRes.GetLong(row("OperationDetailID")))
                LastOperationID.Add(CommonRes.GetStr(row("RawMatlID")), operids)
            End If
        Next

        For Each key As String In dep.Keys
            ' Runs once per material, before any of its postings, and gets every operation ID
            ' collected for that material.
            ClearMaterialConsumForDay(key, day, LastOperationID(key))
            For Each DepartmentID As Integer In dep(key)
                ReceivedQty = GetMaterialRecvForDay(key, day, DepartmentID)
                If initvals.ContainsKey(key) AndAlso initvals(key).ContainsKey(DepartmentID) Then
                    ' Fixed-norm needs are taken off first, so only the rest is shared out. For
                    ' example, 100 received minus 20 fixed leaves 80.
                    ReceivedQty -= initvals(key)(DepartmentID)
                End If
                AvailableQty = ReceivedQty
                rowcnt = 0
                ' Sorting by MaxEndTime makes the final row the latest-finishing operation, which
                ' takes the remainder. consums is only read inside the loop, and a row here means
                ' a variable-norm entry exists for this key.
                lastrows = dtOrig.Select("RawMatlID='" & key & "'  and FixedNorm=0 and DepartmentID=" & DepartmentID.ToString, "MaxEndTime")
                For Each row In lastrows
                    rowcnt += 1
                    ' Operations are skipped when the department's summed variable norm is
                    ' effectively zero.
                    If consums(key)(DepartmentID) > 0.000001 Then
                        If rowcnt < lastrows.Count Then
                            ' Each share is proportional to the row's norm, rounded to 2 places.
                            ' With 80 to share and norms 30 and 10, the first gets 60, and the
                            ' last takes the 20 left over, so rounding never changes the total
                            ' posted.
                            ActualConsum = CDbl(afRound(ReceivedQty * CommonRes.GetDbl(row("RawMatlQty")) / consums(key)(DepartmentID), 2))
                            AvailableQty -= ActualConsum
                        Else
                            ActualConsum = AvailableQty
                        End If
                        ' Posts a ManufacUsed withdrawal dated to the operation's last end date
                        ' and tied to its operation ID and the calculation day.
                        CommonDAL.GetInventoryFromDepartment(DepartmentID, key, CStr(row("EntityType")), ActualConsum, "ManufacUsed",
                            Nothing, 0, 100, 0, False, 0, "", 0, 0,
                            CommonRes.GetDate(row("MaxEndTime")).Date, CLng(row("OperationDetailID")), day, 0, 0)
                    End If
                Next
                ' Fixed-norm rows post their full norm whatever was received.
                lastrows = dtOrig.Select("RawMatlID='" & key & "'  and FixedNorm=1 and DepartmentID=" & DepartmentID.ToString, "MaxEndTime")
                For Each row In lastrows
                    CommonDAL.GetInventoryFromDepartment(DepartmentID, key, CStr(row("EntityType")), CommonRes.GetDbl(row("RawMatlQty")), "ManufacUsed",
                        Nothing, 0, 100, 0, False, 0, "", 0, 0,
                        CommonRes.GetDate(row("MaxEndTime")).Date, CLng(row("OperationDetailID")), day, 0, 0)
                Next
            Next
        Next

    End Sub


End Class
