' Distributes a day's raw-material receipts over the production that used them, and maintains
' packing notes, component IDs and monthly packing journals. CalcMaterialConsumForDayCid reads the
' day's time cards and groups the quantities by material and by a (department, source container)
' key. It then calls ClearMaterialConsumForDay to remove the earlier postings and writes new
' ManufacUsed inventory operations. Every method works through the shared Data.GlobalMSSqlHelper
' connection, and only UpdateComponentID opens and closes its own transaction. Option Compare Text
' makes the = and <> operators on strings ignore case.
Option Compare Text
Imports System.ServiceModel
Imports Renci.SshNet
Imports CsvHelper
Imports System.IO.File
Imports Data = RKbaseCommon.MSSqlHelper
Imports RKbaseCommon
Imports RKbaseFiscDev.FiscDev
Imports System.Data.SqlClient
Imports Itenso.TimePeriod
Imports CustCommon.Alrenor
Imports CustCommon.IDClass
Imports System.Text.RegularExpressions
Imports System.Math

Partial Public Class AlrenorCommon
    Inherits TelrariaCommon


    Public Shared Sub CalcMaterialConsumForDayCid(day As Date)
        'FINC-3776 проставляется отпуск партий комплектующих по дням изготовления согласно трудозатратам по выпускам
        'FINC-7100 добавляем по контейнерам
        Dim SQL As String
        ' Each dictionary below is keyed by RawMatlID. MaterialBalDict sums the norm quantities of
        ' proportional rows (FixedNorm false) per (department, container). MaterialCorrectDict
        ' sums the fixed-norm rows the same way. MaterialOperDetailDict collects the operation
        ' detail IDs to clear. MaterialDeptDict keeps each distinct (department, container) pair
        ' in the order it is first seen.
        Dim dt As DataTable
        Dim RecvQty As Double
        Dim ConsumedQty As Double
        Dim CurrQty As Double
        Dim MaterialBalQtyDict As Dictionary(Of Tuple(Of Integer, Integer), Double)
        Dim OperationDetailIDList As List(Of Long)
        Dim MaterialBalDict As New Dictionary(Of String, Dictionary(Of Tuple(Of Integer, Integer), Double))
        Dim MaterialCorrectDict As New Dictionary(Of String, Dictionary(Of Tuple(Of Integer, Integer), Double))
        Dim MaterialOperDetailDict As New Dictionary(Of String, List(Of Long))
        Dim MaterialDeptDict As New Dictionary(Of String, List(Of Tuple(Of Integer, Integer)))
        Dim DeptKey As Tuple(Of Integer, Integer)
        Dim tmp As List(Of Tuple(Of Integer, Integer))
        ' Groups the time cards that ended on the day by operation detail, department and source
        ' container, with a null container becoming 0. It then expands each group into raw
        ' materials through fGetComponentRawMaterials2, using good plus scrap quantity, and keeps
        ' only rows with Distrib=1. Sorting by MaxEndTime fills each list in time order.
        SQL = "SELECT v.*,f.RawMatlID as RawMatlID,l.ComponentFinish as CompID,
        l.ComponentFinish as SourceCompID,
        exact.fGetProductType(f.RawMatlID) as EntityType,
        f.NormQty as RawMatlQty,f.FixedNorm,f.Distrib
        FROM 
        (SELECT ISNULL(t.SourceContainerID,0) AS SourceContainerID,t.OperationDetailID,u.DepartmentID,
        sum(t.GoodQty) as GoodQty,
        sum(t.ScrapQty) as ScrapQty,
        max(t.EndTime) as MaxEndTime
        FROM exact.TimeCard t JOIN exact.WorkUnits u ON t.WorkUnitsID=u.WorkUnitsID
        WHERE CAST(t.EndTime AS date)=@PARAM0 
        GROUP BY t.OperationDetailID,u.DepartmentID,t.SourceContainerID
        ) v
        JOIN exact.OperationDetail o ON o.id=v.OperationDetailID
        JOIN exact.MfgLot l ON l.MfgLotID=o.MfgLotID
        LEFT JOIN exact.TimeCard t2 ON t2.ID=v.SourceContainerID
        LEFT JOIN exact.OperationDetail o2 ON o2.id=t2.OperationDetailID
        LEFT JOIN exact.MfgLot l2 ON l2.MfgLotID=o2.MfgLotID
        CROSS APPLY exact.fGetComponentRawMaterials2(l.ComponentFinish,ISNULL(v.GoodQty,0)+ISNULL(v.ScrapQty,0),o.ID) f
        WHERE f.Distrib=1
        ORDER BY v.MaxEndTime"
        ' day.Date drops the time part so that it matches CAST(EndTime AS date).
        dt = Data.GlobalMSSqlHelper.LoadDataTable(SQL, False, day.Date)
        For Each dRow As DataRow In dt.Rows
            ' Tuple equality compares values, so Contains and ContainsKey match any pair with the
            ' same department and container.
            DeptKey = New Tuple(Of Integer, Integer)(CommonRes.GetInt(dRow("DepartmentID")), CommonRes.GetInt(dRow("SourceContainerID")))
            If Not MaterialDeptDict.ContainsKey(CommonRes.GetStr(dRow("RawMatlID"))) Then
                tmp = New List(Of Tuple(Of Integer, Integer))
                tmp.Add(DeptKey)
                MaterialDeptDict.Add(CommonRes.GetStr(dRow("RawMatlID")), tmp)
            Else
                If Not MaterialDeptDict(CommonRes.GetStr(dRow("RawMatlID"))).Contains(DeptKey) Then
                    MaterialDeptDict(CommonRes.GetStr(dRow("RawMatlID"))).Add(DeptKey)
                End If
            End If

            ' Proportional rows feed the denominator for splitting receipts, while fixed-norm rows
            ' feed the amount taken off receipts before splitting.
            If Not CommonRes.GetBool(dRow("FixedNorm")) Then
                If MaterialBalDict.ContainsKey(CommonRes.GetStr(dRow("RawMatlID"))) Then
                    If MaterialBalDict(CommonRes.GetStr(dRow("RawMatlID"))).ContainsKey(DeptKey) Then
                        MaterialBalDict(CommonRes.GetStr(dRow("RawMatlID")))(DeptKey) = MaterialBalDict(CommonRes.GetStr(dRow("RawMatlID")))(DeptKey) + CommonRes.GetDbl(dRow("RawMatlQty"))
                    Else
                        MaterialBalDict(CommonRes.GetStr(dRow("RawMatlID"))).Add(DeptKey, CommonRes.GetDbl(dRow("RawMatlQty")))
                    End If
                Else
                    MaterialBalQtyDict = New Dictionary(Of Tuple(Of Integer, Integer), Double)
                    MaterialBalQtyDict.Add(DeptKey, CommonRes.GetDbl(dRow("RawMatlQty")))
                    MaterialBalDict.Add(CommonRes.GetStr(dRow("RawMatlID")), MaterialBalQtyDict)
                End If
            Else
                If MaterialCorrectDict.ContainsKey(CommonRes.GetStr(dRow("RawMatlID"))) Then
                    If MaterialCorrectDict(CommonRes.GetStr(dRow("RawMatlID"))).ContainsKey(DeptKey) Then
                        MaterialCorrectDict(CommonRes.GetStr(dRow("RawMatlID")))(DeptKey) = MaterialCorrectDict(CommonRes.GetStr(dRow("RawMatlID")))(DeptKey) + CommonRes.GetDbl(dRow("RawMatlQty"))
                    Else
                        MaterialCorrectDict(CommonRes.GetStr(dRow("RawMatlID"))).Add(DeptKey, CommonRes.GetDbl(dRow("RawMatlQty")))
                    End If
                Else
                    MaterialBalQtyDict = New Dictionary(Of Tuple(Of Integer, Integer), Double)
                    MaterialBalQtyDict.Add(DeptKey, CommonRes.GetDbl(dRow("RawMatlQty")))
                    MaterialCorrectDict.Add(CommonRes.GetStr(dRow("RawMatlID")), MaterialBalQtyDict)
                End If
            End If
            If MaterialOperDetailDict.ContainsKey(CommonRes.GetStr(dRow("RawMatlID"))) Then
                MaterialOperDetailDict(CommonRes.GetStr(dRow("RawMatlID"))).Add(CommonRes.GetLong(dRow("OperationDetailID")))
            Else
                OperationDetailIDList = New List(Of Long)
                OperationDetailIDList.Add(CommonRes.GetLong(dRow("OperationDetailID")))
                MaterialOperDetailDict.Add(CommonRes.GetStr(dRow("RawMatlID")), OperationDetailIDList)
            End If
        Next

        '1 clear
        For Each RawMatlID As String In MaterialDeptDict.Keys
            ' Earlier ManufacUsed/ManufacComp postings for these operation details on this date
            ' are deleted first, so running the day again replaces postings rather than adding
            ' duplicates.
            ClearMaterialConsumForDay(RawMatlID, day, MaterialOperDetailDict(RawMatlID))
            For Each st As Tuple(Of Integer, Integer) In MaterialDeptDict(RawMatlID)
                '2 gets received quantities 
                RecvQty = GetMaterialRecvForDayCid(RawMatlID, day, st.Item1, st.Item2)
                ' Fixed-norm consumption is taken from the receipts first, and only the remainder
                ' is shared among the proportional rows.
                If MaterialCorrectDict.ContainsKey(RawMatlID) AndAlso MaterialCorrectDict(RawMatlID).ContainsKey(st) Then
                    RecvQty -= MaterialCorrectDict(RawMatlID)(st)
                End If
                CurrQty = RecvQty
                '3 makes inventoryoperations
                Dim cnt As Integer = 0
                ' Each proportional row gets RecvQty times its norm over the key's total norm,
                ' rounded to 2 places, and the last row gets whatever is left. Example: RecvQty 50
                ' with norms 1 and 3 (total 4) gives the first row 12.5, leaving CurrQty 37.5 for
                ' the second. The rounded shares therefore always sum to RecvQty.
                For Each dRow As DataRow In dt.Select($"RawMatlID='{RawMatlID}' and FixedNorm=0 and DepartmentID={st.Item1} and SourceContainerID={st.Item2}", "MaxEndTime")
                    cnt += 1
                    ' When the key's total norm is 0 or nearly 0, no proportional row is posted,
                    ' which avoids dividing by it. cnt has already been incremented.
                    If MaterialBalDict(RawMatlID)(st) <= 0.000001 Then
                        Continue For
                    End If
                    ' The row count is taken again on each pass, and the row where cnt reaches it
                    ' is the last one by MaxEndTime.
                    If cnt < dt.Select($"RawMatlID='{RawMatlID}' and FixedNorm=0 and DepartmentID={st.Item1} and SourceContainerID={st.Item2}", "MaxEndTime").Count Then
                        ConsumedQty = CDbl(ExternalFunc.afRound(RecvQty * CommonRes.GetDbl(dRow("RawMatlQty")) / MaterialBalDict(RawMatlID)(st), 2))
                        CurrQty -= ConsumedQty
                    Else
                        ConsumedQty = CurrQty
                    End If
                    ' The operation is dated to the row's last end date and is tied to its
                    ' operation detail, the processing day and the source container.
                    CommonDAL.GetInventoryFromDepartment(st.Item1, RawMatlID, CStr(dRow("EntityType")), ConsumedQty, "ManufacUsed", Nothing, 0, 100, 0, False, 0, "", 0, 0, CommonRes.GetDate(dRow("MaxEndTime")).Date, CLng(dRow("OperationDetailID")), day, 0, st.Item2)
                Next
                ' Fixed-norm rows post their own norm quantity exactly, without scaling it to the
                ' receipts.
                For Each dRow As DataRow In dt.Select($"RawMatlID='{RawMatlID}' and FixedNorm=1 and DepartmentID={st.Item1} and SourceContainerID={st.Item2}", "MaxEndTime")
                    CommonDAL.GetInventoryFromDepartment(st.Item1, RawMatlID, CStr(dRow("EntityType")), CommonRes.GetDbl(dRow("RawMatlQty")), "ManufacUsed", Nothing, 0, 100, 0, False, 0, "", 0, 0, CommonRes.GetDate(dRow("MaxEndTime")).Date, CLng(dRow("OperationDetailID")), day, 0, st.Item2)
                Next
            Next

        Next

    End Sub
    ''' <summary>
    ''' For each operation detail, finds the material's ManufacUsed and ManufacComp operations on
    ''' the date. It deletes each one by ID and passes its SourceOperID to
    ''' LotHelper.SetInvOperClosedStatus. CInt needs SourceOperID to be non-null. Deletes are issued
    ''' one at a time, so an error midway leaves the earlier deletes in place.
    ''' </summary>
    Private Shared Sub ClearMaterialConsumForDay(RawMatlID As String, day As Date, opers As List(Of Long))
        Dim SQL As String
        Dim dt As DataTable
        For Each oper As Long In opers
            SQL = "select * from InventoryOperations where OperationCode in ('ManufacUsed','ManufacComp') 
            and EntityID=@PARAM0 and Date=@PARAM1 and OperationDetailID=@PARAM2"
            dt = Data.GlobalMSSqlHelper.LoadDataTable(SQL, False, RawMatlID, day, oper)
            For Each row1 As DataRow In dt.Rows
                Data.GlobalMSSqlHelper.ExecuteNonQuery("delete from InventoryOperations where ID=@PARAM0", row1("ID"))
                LotHelper.SetInvOperClosedStatus(CInt(row1("SourceOperID")))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Copies a packing note header with its details and group-packing rows, and returns the new
    ''' header ID. Rows(0) requires the header to exist; an unknown id throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Shared Function ClonePackingNote(id As Integer) As Integer
        Dim SQL As String
        Dim dtHead, dtDetail, dtGroup As DataTable
        SQL = "SELECT * FROM PackingNoteHeader  WHERE ID=@PARAM0"
        dtHead = Data.GlobalMSSqlHelper.LoadDataTable(SQL, True, id)
        SQL = "SELECT * FROM PackingNoteDetail WHERE PackingNoteHeaderID=@PARAM0"
        dtDetail = Data.GlobalMSSqlHelper.LoadDataTable(SQL, True, id)
        SQL = "SELECT gp.* FROM GroupPacking gp
join PackingNoteDetail pd on pd.ID=gp.PackingNoteDetailID
WHERE pd.PackingNoteHeaderID=@PARAM0"
        dtGroup = Data.GlobalMSSqlHelper.LoadDataTable(SQL, True, id)
        Dim ds As New DataSet()
        ds.Tables.Add(dtHead)
        ds.Tables.Add(dtDetail)
        ds.Tables.Add(dtGroup)
        ' A DataRelation creates a foreign key constraint whose default update rule cascades.
        ' Changing the header ID below therefore also rewrites PackingNoteHeaderID on the detail
        ' rows.
        ds.Relations.Add("HD", dtHead.Columns("ID"), dtDetail.Columns("PackingNoteHeaderID"))
        ds.Relations.Add("DGP", dtDetail.Columns("ID"), dtGroup.Columns("PackingNoteDetailID"))
        Dim newID As Boolean = True
        ' Counter values are drawn until one is found that no existing PackingNoteHeader row uses.
        While newID
            dtHead.Rows(0)("ID") = CommonRes.GetTableCounter("PackingNoteHeader", Data.GlobalMSSqlHelper.Connection, Data.GlobalMSSqlHelper.Transaction)
            newID = CommonRes.GetInt(Data.GlobalMSSqlHelper.ExecuteScalar("select count(ID) from PackingNoteHeader where ID=@PARAM0", dtHead.Rows(0)("ID"))) > 0
        End While
        ' The copy starts as NEW, owned by the current user and stamped with the server time. Its
        ' date, customer PO and detail links to sales order releases are cleared, so it is tied to
        ' no order.
        dtHead.Rows(0)("Status") = "NEW"
        dtHead.Rows(0)("CreatedBy") = CommonRes.CurrentUser.EmployeeID
        dtHead.Rows(0)("CreatedOn") = CommonRes.GetServerDate()
        dtHead.Rows(0)("Date") = DBNull.Value
        dtHead.Rows(0)("CustomerPONo") = DBNull.Value
        For Each row As DataRow In dtDetail.Rows
            row("SalesOrderReleaseID") = DBNull.Value
        Next
        ' Row states are changed only after every edit is made. The header is saved before the
        ' details, and the details before the group rows.
        CommonDAL.ChangeRowStatus(ds)
        Data.GlobalMSSqlHelper.Update(dtHead)
        Data.GlobalMSSqlHelper.Update(dtDetail)
        Data.GlobalMSSqlHelper.Update(dtGroup)
        Return (CommonRes.GetInt(dtHead.Rows(0)("ID")))

    End Function
    ''' <summary>
    ''' Recomputes a header's status from its remaining balance. The balance is the sum, per detail
    ''' line, of max(Qty minus quantity shipped through DONE warehouse requests on the same sales
    ''' order release, 0). A zero balance moves APPR to CLOSE, and any balance moves CLOSE back to
    ''' OPEN. Other statuses are left unchanged.
    ''' </summary>
    Public Shared Sub UpdatePackingNoteStatus(SOReleaseID As String, PackingNoteHeaderID As Integer)
        Dim SQL As String
        Dim cnt As Integer
        If PackingNoteHeaderID > 0 Then
            SQL = "select sum(exact.fMax(p.Qty-isnull(v.ShipQty,0),0)) as HeaderBalQty from exact.PackingNoteDetail p left join
            (select p2.ID,sum(d.Qty) as ShipQty from exact.PackingNoteDetail p2 
            JOIN exact.WarehouseRequestDetail d on p2.SalesOrderReleaseID=d.SalesOrderReleaseID
            join exact.WarehouseRequestHeader h on d.WarehouseRequestHeaderID=h.WarehouseRequestHeaderID
            where h.Status='DONE' and p2.PackingNoteHeaderID=@PARAM0
            group by p2.ID) v on p.ID=v.ID 
            where p.PackingNoteHeaderID=@PARAM0"
            cnt = CommonRes.GetInt(Data.GlobalMSSqlHelper.ExecuteScalar(SQL, PackingNoteHeaderID))
            If cnt = 0 Then
                SQL = "update PackingNoteHeader set Status='CLOSE' where ID=@PARAM0 and Status='APPR'"
                Data.GlobalMSSqlHelper.ExecuteNonQuery(SQL, PackingNoteHeaderID)
            Else
                SQL = "update PackingNoteHeader set Status='OPEN' where ID=@PARAM0 and Status='CLOSE'"
                Data.GlobalMSSqlHelper.ExecuteNonQuery(SQL, PackingNoteHeaderID)
            End If
        Else
            ' An empty SOReleaseID equals vbNullString in VB, so both null and empty skip the
            ' lookup.
            If SOReleaseID <> vbNullString Then
                ' With no ORDER BY, TOP 1 returns any one of the headers that have a detail on
                ' this release.
                SQL = "select top 1 PackingNoteHeaderID from PackingNoteDetail where SalesOrderReleaseID=@PARAM0"
                PackingNoteHeaderID = CommonRes.GetInt(Data.GlobalMSSqlHelper.ExecuteScalar(SQL, SOReleaseID))
                If PackingNoteHeaderID > 0 Then
                    SQL = "select sum(exact.fMax(p.Qty-isnull(v.ShipQty,0),0)) as HeaderBalQty from exact.PackingNoteDetail p left join
            (select p2.ID,sum(d.Qty) as ShipQty from exact.PackingNoteDetail p2 
            JOIN exact.WarehouseRequestDetail d on p2.SalesOrderReleaseID=d.SalesOrderReleaseID
            join exact.WarehouseRequestHeader h on d.WarehouseRequestHeaderID=h.WarehouseRequestHeaderID
            where h.Status='DONE' and p2.PackingNoteHeaderID=@PARAM0
            group by p2.ID) v on p.ID=v.ID 
            where p.PackingNoteHeaderID=@PARAM0"
                    cnt = CommonRes.GetInt(Data.GlobalMSSqlHelper.ExecuteScalar(SQL, PackingNoteHeaderID))
                    If cnt = 0 Then
                        SQL = "update PackingNoteHeader set Status='CLOSE' where ID=@PARAM0 and Status='APPR'"
                        Data.GlobalMSSqlHelper.ExecuteNonQuery(SQL, PackingNoteHeaderID)
                    Else
                        SQL = "update PackingNoteHeader set Status='OPEN' where ID=@PARAM0 and Status='CLOSE'"
                        Data.GlobalMSSqlHelper.ExecuteNonQuery(SQL, PackingNoteHeaderID)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Renames a component from oldID to newID in every referencing table inside one transaction.
    ''' It returns True on success and rethrows on failure, so it never returns False.
    ''' </summary>
    Public Shared Function UpdateComponentID(oldID As String, newID As String) As Boolean
        ' FINC-7296 Обновление ID комплектующих/сырья/товаров
        Dim dtCod, dtCls, dt As DataTable
        ' Builds one UPDATE statement per column whose name matches ComponentID, EntityID,
        ' ComponentFinish or ComponentBegin, in every table except Component and _nkpd2016. Each
        ' statement sets the column from @PARAM0 to @PARAM1.
        Dim SQL1 As String = "select 'update ' + result.table_name + ' set ' + result.column_name  + '=@PARAM1 where ' + result.column_name  + '=@PARAM0' as query from  (
SELECT t.name AS table_name, 
SCHEMA_NAME(schema_id) AS schema_name, 
c.name As column_name 
FROM sys.tables AS t 
INNER Join sys.columns c ON t.OBJECT_ID = c.OBJECT_ID 
WHERE t.name<>'Component' and t.name<>'_nkpd2016' and (c.name LIKE '%ComponentID%' or  c.name like 'EntityID%' or c.name like 'ComponentFinish%'  or  c.name like 'ComponentBegin%')) as result"
        ' Builds the same kind of statements for ClassID columns, also leaving out JobPositions.
        Dim SQL2 As String = "select 'update ' + result.table_name + ' set ' + result.column_name  + '=@PARAM1 where ' + result.column_name  + '=@PARAM0' as query from  (
SELECT t.name AS table_name, 
SCHEMA_NAME(schema_id) AS schema_name, 
c.name AS column_name 
FROM sys.tables AS t 
INNER JOIN sys.columns c ON t.OBJECT_ID = c.OBJECT_ID 
WHERE t.name<>'Component' and t.name<>'_nkpd2016' and t.name<>'JobPositions' and c.name like '%ClassID%') as result"
        Try
            Data.GlobalMSSqlHelper.BeginTransaction()
            dtCod = Data.GlobalMSSqlHelper.LoadDataTable(SQL1, False)
            dtCls = Data.GlobalMSSqlHelper.LoadDataTable(SQL2, False)
            dt = Data.GlobalMSSqlHelper.LoadDataTable("select * from Component where ID=@PARAM0", False, oldID)
            ' The old component's attribute rows are deleted before any renaming.
            Data.GlobalMSSqlHelper.ExecuteNonQuery("DELETE ComponentAttr WHERE ComponentID=@PARAM0", oldID)
            ' If oldID has no Component row, this loop does nothing. Only the attribute delete and
            ' the ClassID updates then take effect.
            For Each row As DataRow In dt.Rows
                For Each col As DataRow In dtCod.Rows
                    ' @PARAM0 is the stored old ID and @PARAM1 is newID.
                    Data.GlobalMSSqlHelper.ExecuteNonQuery(CStr(col("query")), CommonRes.GetStr(row("ID")), newID)
                Next
                Data.GlobalMSSqlHelper.ExecuteNonQuery("EXECUTE [exact].[UpdateOneCompCodeAndDescr] @PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5, @PARAM6", newID, newID, row("Description_Pref"), row("DescriptionEng_Pref"), row("Type"), "-", ", ")
            Next
            For Each col As DataRow In dtCls.Rows
                Data.GlobalMSSqlHelper.ExecuteNonQuery(CStr(col("query")), oldID, newID)
            Next
            Data.GlobalMSSqlHelper.CommitTransaction()
            Return True

        Catch ex As Exception
            ' Any failure undoes every change made so far and reaches the caller.
            Data.GlobalMSSqlHelper.RollbackTransaction()
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Deletes the MEPAC journal headers whose Reference is the month as "MM-YY". For example, yr
    ''' 2024 and mn 3 give "03-24". Substring(2) gives two digits only for a four-digit year.
    ''' </summary>
    Public Shared Sub DeleteMEPackingCounting(yr As Integer, mn As Integer)
        Dim SQL As String
        SQL = "delete from GLJournalHeader where JournalCode='MEPAC' and Reference=@PARAM0"
        Data.GlobalMSSqlHelper.ExecuteNonQuery(SQL, mn.ToString("00") + "-" + yr.ToString.Substring(2))
    End Sub
End Class
