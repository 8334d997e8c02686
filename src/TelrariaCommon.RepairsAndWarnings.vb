' Records warehouse movements for receipt rows, generates planned repairs from recurrence
' definitions, finds work days against the Holidays table, raises scheduled warnings, and imports
' and translates product categories. ManageWHOper turns the receipt's ReceiptType into an
' operation code. It then either corrects an existing WarehouseOperations row or builds a new one
' and saves it through LotHelper. RecreateRepairsReccurent writes RepairsPlanned rows and uses
' GetNextWorkDay when only work days are wanted. SendWarningsForRecurrent and
' SendMinStoreQtyWarnings check existing Tasks and Warnings rows before writing new ones. Option
' Compare Text makes the ReceiptType comparisons below case-insensitive, so "c" matches "C".
Option Compare Text

Imports System.Math
Imports System.ServiceModel
Imports CustCommon.CommonDocs
Imports CustCommon.Elements
Imports RKbaseCommon
Imports RKbaseCommon.CommApp
Imports RKbaseCommon.CommonDAL
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.General
Imports RKbaseCommon.MSSqlHelper
Imports RKbaseControlLib.ProgressForm
Imports RKbaseControlLib.RKFile
Imports RKbaseControlLib.RKForm

Partial Public Class TelrariaCommon


    ''' <summary>
    ''' Looks up the operation for this row by operation code, SourceID (the row's
    ''' ReceiptToReleaseID) and lot. If one exists its quantities are corrected; otherwise a new
    ''' operation dated OperDate is created. ReceiptType, ApprovedBy and Date are always read from
    ''' the first row of the Receipt table in ds.
    ''' </summary>
    Protected Sub ManageWHOper(ByVal r As DataRow, ByVal LotID As Integer,
                               ByVal ds As RKbaseDataSet, ByVal OperDate As DateTime)
        Dim sql As String
        Dim i As Integer
        Dim o As New WHOperation(Me.LocalSqlHelper)
        ' ReceiptType maps to operation codes as C→InProcRecv, I→Receipt, M→Manufac, T→WHRecv,
        ' B→Balance, D→DeptRecv. The same mapping is repeated in the create branch, so the two
        ' chains must be changed together.
        If ds.SafeGet("Receipt", "ReceiptType", 0) = "C" Then
            sql = "SELECT WarehouseOperationID FROM WarehouseOperations WHERE OperationCode='InProcRecv' and " &
                    "SourceID=@PARAM0 and LotMasterID=@PARAM1"
        ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "I" Then
            sql = "SELECT WarehouseOperationID FROM WarehouseOperations WHERE OperationCode='Receipt' and " &
                "SourceID=@PARAM0 and LotMasterID=@PARAM1"
        ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "M" Then
            sql = "SELECT WarehouseOperationID FROM WarehouseOperations WHERE OperationCode='Manufac' and " &
                "SourceID=@PARAM0 and LotMasterID=@PARAM1"
        ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "T" Then
            sql = "SELECT WarehouseOperationID FROM WarehouseOperations WHERE OperationCode='WHRecv' and " &
                "SourceID=@PARAM0 and LotMasterID=@PARAM1"
        ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "B" Then
            sql = "SELECT WarehouseOperationID FROM WarehouseOperations WHERE OperationCode='Balance' and " &
                "SourceID=@PARAM0 and LotMasterID=@PARAM1"
        ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "D" Then
            sql = "SELECT WarehouseOperationID FROM WarehouseOperations WHERE OperationCode='DeptRecv' and " &
                "SourceID=@PARAM0 and LotMasterID=@PARAM1"
        End If
        ' A result that GetInt turns into zero or less sends control to the create branch.
        i = GetInt(Me.LocalSqlHelper.ExecuteScalar(sql, GetStr(ds.SafeGet("ReceiptToReleaseID", r)), LotID))
        If i > 0 Then
            'correct qty
            o.WHOperID = i
            o.LotMasterID = LotID
            ' The row's Qty is passed as both arguments. Net weight is changed only when the row's
            ' table has a NetWeight column.
            o.ChangeQty(ds.SafeGet("Qty", r), ds.SafeGet("Qty", r))
            If r.Table.Columns.Contains("NetWeight") Then
                o.ChangeNetWeightQty(ds.SafeGet("NetWeight", r))
            End If
        Else
            ' ContainerQty and NetWeight are optional columns, copied only when the row's table
            ' defines them, so row tables without them still work.
            o.Qty = GetDbl(r("Qty"))
            If r.Table.Columns.Contains("ContainerQty") Then
                o.ContainerQty = GetDbl(r("ContainerQty"))
            End If
            If r.Table.Columns.Contains("NetWeight") Then
                o.NetWeightSignQty = GetDbl(r("NetWeight"))
            End If
            o.LotMasterID = LotID
            If ds.SafeGet("Receipt", "ReceiptType", 0) = "C" Then
                o.OperCode = "InProcRecv"
            ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "I" Then
                o.OperCode = "Receipt"
            ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "M" Then
                o.OperCode = "Manufac"
                ' Only manufacturing operations also carry ReceiptToReleaseID; every type gets it
                ' as SourceID below.
                o.ReceiptToReleaseID = ds.SafeGet("ReceiptToReleaseID", r)
            ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "T" Then
                o.OperCode = "WHRecv"
            ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "B" Then
                o.OperCode = "Balance"
            ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "D" Then
                o.OperCode = "DeptRecv"
            End If
            o.SourceID = ds.SafeGet("ReceiptToReleaseID", r)
            ' New operations are written with status "1" and approval data from the Receipt
            ' header.
            o.Status = "1"
            o.OperDate = OperDate
            o.ApprovedBy = ds.SafeGet("Receipt", "ApprovedBy", 0)
            o.ApprovedOn = ds.SafeGet("Receipt", "Date", 0)
            ' Saving goes through LotHelper with the same LocalSqlHelper used for the lookup.
            LotHelper.CreateWHOperation(Me.LocalSqlHelper, o)
        End If
    End Sub

    ''' <summary>
    ''' Dates the operation with the Receipt header's Date instead of an explicit date.
    ''' </summary>
    Protected Sub ManageWHOper(ByVal r As DataRow, ByVal LotID As Integer,
                            ByVal ds As RKbaseDataSet)
        ManageWHOper(r, LotID, ds, ds.SafeGet("Receipt", "Date", 0))
    End Sub

    ''' <summary>
    ''' Rebuilds planned repairs for recurrence definitions. Deleted IDs lose their uncompleted
    ''' RepairsPlanned rows. Each updated row gets one RepairsPlanned row every RecurrentDays days,
    ''' up to about a year after StartingDate. Completed rows are never deleted. With AddNewOnly
    ''' nothing is deleted, and generation resumes after the latest existing PlanStart.
    ''' </summary>
    Public Sub RecreateRepairsReccurent(ByVal UpdatedRows As List(Of DataRow),
                                        ByVal DeletedRows As List(Of Integer),
                                        Optional AddNewOnly As Boolean = False)
        Dim s As String
        Dim d, max, newEnd As DateTime
        Dim i As Integer
        ' Non-positive IDs are skipped.
        For Each id In DeletedRows
            If id > 0 Then
                s = "delete from RepairsPlanned where RepairsRecurrentID=@PARAM0 and isnull(Completed,0)=0"
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(s, id)
            End If
        Next
        For Each r In UpdatedRows
            If Not AddNewOnly Then
                ' A full rebuild removes only uncompleted rows from StartingDate on, so earlier
                ' and completed rows stay. Generation then restarts at StartingDate.
                s = "delete from RepairsPlanned where RepairsRecurrentID=@PARAM0 and PlanStart>=@PARAM1 and isnull(Completed,0)=0"
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(s, GetInt(r("ID")), GetDate(r("StartingDate")))
                d = GetDate(r("StartingDate"))
            Else
                s = "select max(PlanStart) from RepairsPlanned where RepairsRecurrentID=@PARAM0 and PlanStart between @PARAM1 and @PARAM2"
                ' The search window is StartingDate to StartingDate plus one year. Example:
                ' StartingDate 1 Mar, latest PlanStart 1 Sep and RecurrentDays 30 resume at 1 Oct.
                ' With no earlier row, d stays unset (Nothing) and StartingDate is used.
                d = GetDate(GlobalMSSqlHelper.ExecuteScalar(s, GetInt(r("ID")), GetDate(r("StartingDate")), GetDate(r("StartingDate")).AddYears(1)))
                If d <> Nothing Then
                    d = d.AddDays(GetInt(r("RecurrentDays")))
                Else
                    d = GetDate(r("StartingDate"))
                End If
            End If
            ' Positive RecurrentDays is required because d advances by it each pass; with zero the
            ' loop would never end. Nothing is generated for a start 370 or more days after the
            ' server date.
            If d <> Nothing AndAlso GetInt(r("RecurrentDays")) > 0 AndAlso
                d < GetServerDatePart.AddDays(370) Then
                ' The bound is the later of StartingDate plus one year and d plus one day, so at
                ' least one row is inserted when d already lies past the year. Example:
                ' StartingDate 1 Jan, d 5 Jan of the next year, bound 6 Jan, one insert.
                max = New DateTime(Math.Max(GetDate(r("StartingDate")).AddYears(1).Ticks, d.AddDays(1).Ticks))
                Do While d < max
                    i = 0
                    ' The start moves to the next work day, and that shifted d is also the base
                    ' for the next occurrence, so shifts accumulate. The end then advances one day
                    ' at a time to the next work day, DurationDays times. Example: start Friday,
                    ' DurationDays 1: Saturday, then Monday.
                    If GetBool(r("SkipNonWorkDays")) Then
                        d = GetNextWorkDay(d)
                        newEnd = d
                        Do While i < GetInt(r("DurationDays"))
                            newEnd = newEnd.AddDays(1)
                            newEnd = GetNextWorkDay(newEnd)
                            i += 1
                        Loop
                    Else
                        ' Calendar days are used here; DurationDays 0 gives PlanEnd equal to
                        ' PlanStart.
                        newEnd = d.AddDays(GetInt(r("DurationDays")))
                    End If
                    ' Notes are stored behind a fixed prefix text.
                    GlobalMSSqlHelper.ExecuteNonQuery("insert into RepairsPlanned (MachineMasterID,PlanStart,PlanEnd,
                            RecurrentDays,RepairsRecurrentID,EmployeeID,Notes) values(@PARAM0,@PARAM1,@PARAM2,@PARAM3,@PARAM4,@PARAM5,@PARAM6)",
                        r("MachineMasterID"), d, newEnd, r("RecurrentDays"), r("ID"), r("EmployeeID"),
                        "Периодична поддръжка. " & GetStr(r("Notes")))
                    d = d.AddDays(GetInt(r("RecurrentDays")))
                Loop
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns dt itself if it is a weekday inside no Holidays range, otherwise the first later
    ''' such day. Starting one day back lets the first pass test dt. Weekends are rejected without a
    ''' query; each weekday tested costs one count query, and holiday ranges include both ends.
    ''' </summary>
    Public Shared Function GetNextWorkDay(ByVal dt As DateTime) As DateTime
        Dim res As DateTime = dt.AddDays(-1)
        Dim s As String = "select count(*) from Holidays where HolidayStartDate<=@PARAM0 and HolidayEndDate>=@PARAM0"
        Dim t As Boolean = False
        Do
            res = res.AddDays(1)
            If res.DayOfWeek = DayOfWeek.Saturday Or
                res.DayOfWeek = DayOfWeek.Sunday Then
                t = True
            Else
                t = GetInt(GlobalMSSqlHelper.ExecuteScalar(s, res)) > 0
            End If
        Loop While t
        Return res
    End Function

    ''' <summary>
    ''' Mirror of GetNextWorkDay that walks backwards: returns dt or the nearest earlier weekday
    ''' outside every Holidays range.
    ''' </summary>
    Public Shared Function GetPrevWorkDay(ByVal dt As DateTime) As DateTime
        Dim res As DateTime = dt.AddDays(1)
        Dim s As String = "select count(*) from Holidays where HolidayStartDate<=@PARAM0 and HolidayEndDate>=@PARAM0"
        Dim t As Boolean = False
        Do
            res = res.AddDays(-1)
            If res.DayOfWeek = DayOfWeek.Saturday Or
                res.DayOfWeek = DayOfWeek.Sunday Then
                t = True
            Else
                t = GetInt(GlobalMSSqlHelper.ExecuteScalar(s, res)) > 0
            End If
        Loop While t
        Return res
    End Function

    'tiny function to send warnings for recurents and/or add tasks in the projects for them
    Public Shared Sub SendWarningsForRecurrent()
        ' Picks uncompleted recurrent planned repairs whose PlanStart is within 10 days of the
        ' server date, before or after. The query leaves out repairs that already have a task
        ' tagged with their ID in a project tagged 'R', so creating that task removes the repair
        ' from later runs.
        Dim s As String = "select r.*,m.Description as MachDesc,rr.CreateTask from RepairsPlanned r join " &
            "MachineMaster m on r.MachineMasterID=m.MachineID 
            left join RepairsRecurrent rr on r.RepairsRecurrentID=rr.ID
            where isnull(r.Completed,0)=0 and (abs(DateDiff(day,r.PlanStart,@PARAM0)) between 0 and 10)
            and RepairsRecurrentID is not null and (select count(*) from Projects p,Tasks t where p.Tag='R' and 
            t.ProjectID=p.ProjectID and t.Tag=r.ID)=0"
        Dim t As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(s, False, GetServerDatePart)

        If t.Rows.Count = 0 Then Return
        ' The query text is reused for the latest project tagged 'R'.
        s = "select max(ProjectID) from Projects where Tag='R'"
        Dim prid, task As Integer
        Dim chief As Integer = GetDepartmentChief(CommonDAL.MainDepartments.TECHNICAL_DEPT)
        Dim sd, ed As DateTime

        For Each r As DataRow In t.Rows
            ' The machine's parent task spans the calendar year of PlanStart.
            sd = New Date(GetDate(r("PlanStart")).Year, 1, 1)
            ed = New Date(GetDate(r("PlanStart")).Year, 12, 31)

            If GetBool(r("CreateTask")) Then

                prid = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(s, r("PlanStart")))
                If prid <> 0 Then
                ' There is one parent task per machine in that project, found by Tag =
                ' MachineMasterID. When it is missing it is created under the project's root task
                ' (ParentID null), and OUTPUT inserted.TaskID returns its ID.
                task = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select TaskID from Tasks where ProjectID=@PARAM0 and Tag=@PARAM1", prid, r("MachineMasterID"))

                If task = 0 Then
                    task = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("insert into Tasks (ProjectID,ParentID,Name,Description,ProjectLeader,Priority,Status,
                    PlannedStartDate,PlannedEndDate,StartDate,EndDate,CreatedBy,Tag) output inserted.TaskID 
                    values(@PARAM0,(select TaskID from Tasks where parentID is null and ProjectID=@PARAM0),
                    'Периодични ремонти/обслужване на машина '+@PARAM1,'Периодични ремонти/обслужване на машина '+@PARAM1,
                    @PARAM2,'Нормален','Нов',@PARAM3,@PARAM4,@PARAM3,@PARAM4,@PARAM5,@PARAM6)",
                    prid, r("MachDesc"), r("EmployeeID"), sd, ed, CurrentUser.EmployeeID, r("MachineMasterID"))
                End If

                ' The child task is tagged with the RepairsPlanned ID, which is what the opening
                ' query checks.
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("insert into Tasks (ProjectID,ParentID,Name,Description,ProjectLeader,Priority,Status,
                    PlannedStartDate,PlannedEndDate,CreatedBy,Tag) 
                    values(@PARAM0,@PARAM1,@PARAM2,@PARAM2,@PARAM3,'Нормален','Нов',@PARAM4,@PARAM5,@PARAM6,@PARAM7)",
                        prid, task, r("Notes"), r("EmployeeID"), r("PlanStart"), r("PlanEnd"), CurrentUser.EmployeeID,
                        r("ID"))
                End If
            End If

            ' This runs whether or not CreateTask is set. The warning goes to the repair's
            ' employee only when no MachineMaster warning with the same "MachineMasterID,RepairID"
            ' Params exists for that employee.
            If GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select count(*) from Warnings where ViewName='MachineMaster' and 
                EmplID=@PARAM0 and PARAMS=@PARAM1", r("EmployeeID"), r("MachineMasterID") & "," & GetStr(r("ID")))) = 0 Then
                WarningHelper.SendWarning(WarningType.View, "MachineMaster", "TechEquipment", "MachineMaster.MachineID", r("EmployeeID"),
                           0, False, 0, "Периодичен ремонт/обслужване на машина " & GetStr(r("MachDesc")) &
                           ", от " & GetDate(r("PlanStart")).ToString("d") & " до " & GetDate(r("PlanEnd")).ToString("d"), r("MachineMasterID") & "," & GetStr(r("ID")))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Groups invoices from exact.vInvoiceOverdue by partner and sends one warning to the
    ''' SALES_LIMIT_MAIL role for each partner's lowest overdue InvoiceID. No earlier warnings are
    ''' checked, so every run sends them again.
    ''' </summary>
    Public Shared Sub SendWarningsForSalesLimits()
        Dim s As String = "SELECT im.*,p.PartnerName FROM 
        (SELECT min(i.InvoiceID) as MinInvoiceID,i.PartnersID FROM exact.vInvoiceOverdue i GROUP BY i.PartnersID) v
        JOIN exact.InvoiceMaster im ON im.InvoiceID=v.MinInvoiceID JOIN exact.Partners p ON p.PartnersID=im.PartnersID"
        Dim t As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(s, False)
        For Each r As DataRow In t.Rows
            WarningHelper.SendWarningToRole(CommonDAL.WarningType.View, "Invoice", "OrderProcessing", "InvoiceMaster.InvoiceID",
            "SALES_LIMIT_MAIL", 0, String.Format("Фактура № {0}, за контрагент {1} е с изтекъл срок за плащане.",
                GetStr(r("InvoiceNo")), GetStr(r("PartnerName"))), r("InvoiceID"))
        Next
    End Sub

    Public Shared Sub SendMinStoreQtyWarnings()
        Dim id As Integer
        ' fGetQtyOnHand is evaluated with 'Comp' both for the filter and for the reported
        ' quantity.
        Dim sql As String = "SELECT msq.ID, msq.MinStoreQty, exact.fGetQtyOnHand(msq.ID, 'Comp') QtyOnHand from vMinStoreQty msq
                where exact.fGetQtyOnHand(msq.ID, 'Comp')<msq.MinStoreQty"
        Dim dtStoreQtys As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False)
        Dim empls As List(Of Integer) = CommonDAL.GetEmployeesInRole("MIN_STOREQTYWARN")
        sql = "insert into Warnings(Type, ViewName, Params, SenderID, Status, EmplID, Date, Text, IsRecurring, Priority, ModuleName, Action)
                VALUES(@PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5, @PARAM6, @PARAM7, @PARAM8, @PARAM9, @PARAM10, @PARAM11)"
        ' Every employee in the role is checked against every component, with one count query per
        ' pair. New rows are inserted with IsRecurring true, so they count as the recent warning
        ' that the 7-day check finds on later runs.
        For Each id In empls
            For Each r As DataRow In dtStoreQtys.Rows
                'if the same warning was already sent to this employee in the last 7 days - skip this component
                If GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select count(ID) From Warnings where 
                    ViewName='ComponentDefinition' and isnull(IsRecurring, 0)=1 and EmplID=@PARAM0 and Params=@PARAM1 and Date>@PARAM2", id, r("ID"), GetServerDate.AddDays(-7))) <> 0 Then
                    Continue For
                End If

                ' The parameters give Type 1, Status 0, sender the current user, date the server
                ' time, Priority 0, module BOM and action edit_component.
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, 1, "ComponentDefinition", r("ID"), CurrentUser.EmployeeID, 0, id, GetServerDate, String.Format("'Изделие '{0}' премина под минимално допустимата наличност 
                            (мин. наличност - {1} / текуща наличност - {2})", r("ID"), r("MinStoreQty"), r("QtyOnHand")), True, 0, "BOM", "edit_component")
            Next
        Next
    End Sub

    'Function to import product categories from ProductCodes table
    Public Shared Sub ImportProductCategories()
        ' Builds a four-level category tree from _AAProductCodes. Each distinct Level1 becomes a
        ' root with ParentID null, Levels 2 and 3 nest beneath it, and Level4 leaves store
        ' CategoryID as Code. All inserts share one transaction that is rolled back and the error
        ' rethrown on any failure. Existing categories are not looked up, so each run inserts new
        ' rows.
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM ProductCategory")
        Try
            MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()
            Dim dt1 As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT DISTINCT Level1 FROM _AAProductCodes")
            ' @@IDENTITY returns the new row's ID, which becomes the parent of the next level.
            Dim insertSql1 As String = "insert into ProductCategory(ParentID, Name) VALUES(@PARAM0, @PARAM1);SELECT @@IDENTITY"
            Dim insertSql As String = "insert into ProductCategory(ParentID, Name, Code) VALUES(@PARAM0, @PARAM1, @PARAM2)"
            For Each r1 As DataRow In dt1.Rows
                Dim parent2 As Integer = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(insertSql1, DBNull.Value, GetStr(r1("Level1")).Trim()))
                ' Each level is filtered by all its ancestor values, so the same Level2 text under
                ' two Level1 values becomes two separate nodes.
                Dim dt2 As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT DISTINCT Level2 FROM _AAProductCodes WHERE Level1=@PARAM0", True, r1("Level1"))
                For Each r2 As DataRow In dt2.Rows
                    Dim parent3 As Integer = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(insertSql1, parent2, GetStr(r2("Level2")).Trim()))
                    Dim dt3 As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT DISTINCT Level3 FROM _AAProductCodes WHERE Level2=@PARAM0 and Level1=@PARAM1", True, r2("Level2"), r1("Level1"))
                    For Each r3 As DataRow In dt3.Rows
                        Dim parent4 As Integer = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(insertSql1, parent3, GetStr(r3("Level3")).Trim()))
                        Dim dt4 As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT DISTINCT Level4, CategoryID FROM _AAProductCodes WHERE Level3=@PARAM0 and Level2=@PARAM1 and Level1=@PARAM2", True, r3("Level3"), r2("Level2"), r1("Level1"))
                        For Each r4 As DataRow In dt4.Rows
                            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(insertSql, parent4, GetStr(r4("Level4")).Trim(), GetInt(r4("CategoryID")))
                        Next
                    Next
                Next
            Next
            MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()
        Catch ex As Exception
            MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
            Throw
        End Try
    End Sub

    Public Shared Sub TranslateProductCategories()
        ' Overwrites NameBG on every ProductCategory row with GoogleTranslate of Name from "en" to
        ' "bg". All changes are then written back in a single Update call, outside any
        ' transaction.
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM ProductCategory")
        For Each r As DataRow In dt.Rows
            r("NameBG") = GoogleTranslate("en", "bg", GetStr(r("Name")))
        Next
        MSSqlHelper.GlobalMSSqlHelper.Update(dt)
    End Sub
End Class
