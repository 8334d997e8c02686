' Decides which shop-floor operations of a manufacturing lot may run next, computes how much
' quantity is still open on an operation and whether it counts as closed, and turns a posted
' inventory movement into warehouse lots, warehouse operations or a mirrored department receipt.
' The file also holds simple lookups for folders, instruments, materials, employees, entity types
' and lot qualities. Every query runs through the shared MSSqlHelper.GlobalMSSqlHelper with
' positional @PARAMn arguments, so every method works on the same connection. Option Compare Text
' makes the = string tests here, such as the operation codes and "InCompGo", case-insensitive.
Option Compare Text

Imports System.Text
Imports CsvHelper
Imports RKbaseCommon
Imports Renci.SshNet

Partial Public Class CommonDAL
#Region " Integration "
    ''' <summary>
    ''' Returns the candidate next operations of a lot as rows with OperationDetailID, status, IsQC
    ''' and name. When the route's RandomExec flag is set, the lot's operations are read in OrderNum
    ''' order. Routes with three or fewer operations always defer to exact.fGetNextOper. Otherwise
    ''' the first and last rows are fixed ends, and the choice is made among the middle rows. LotNo
    ''' is only echoed back as a column.
    ''' </summary>
    Public Shared Function GetNextOper(ByVal OperationDetailID As Long, ByVal MfgLotID As Long, ByVal OrderNum As Integer, ByVal LotNo As Integer) As DataRow()
        Dim dt As DataTable
        Dim qry = "select d.RandomExec from RouteDef d,OperationDetail o where o.RouteDefID=d.RouteID and o.ID=@PARAM0"
        ' GetBool turns the scalar RandomExec value into the branch flag, so the "in order" branch
        ' below is the RandomExec = true branch.
        Dim executeInOrder As Boolean = CommonRes.GetBool(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, OperationDetailID))
        Dim dt1 As DataTable
        If executeInOrder Then
            qry = "select o.ID as OperationDetailID,o.MfgLotID,@PARAM0 as LotNo,o.OrderNum,o.Status,o.OperationID,d.IsQC,d.Name,o.IsOptional from OperationDetail o,OperationDef d where o.OperationID=d.OperationID and o.MfgLotID=@PARAM1 " &
            " order by o.OrderNum"
            dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qry, False, LotNo, MfgLotID)
            ' Clone copies only the schema, so ImportRow below can add chosen rows with the same
            ' columns while dt1 starts empty.
            dt1 = dt.Clone
            If dt.Rows.Count <= 3 Then
                qry = "select f.*,d.IsQC,d.Name from exact.fGetNextOper(@PARAM0,@PARAM1,@PARAM2) f,OperationDef d where f.OperationID=d.OperationID"
                dt1 = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qry, False, OperationDetailID, MfgLotID, OrderNum)
            Else
                Dim doImport As Boolean
                ' First operation: every non-optional middle row is offered. Example with 5 rows:
                ' indices 1, 2 and 3 are checked, and rows 0 and 4 never are.
                If OrderNum = 1 Then
                    For i As Integer = 1 To dt.Rows.Count - 2
                        If Not CommonRes.GetBool(dt.Rows(i)("IsOptional")) Then
                            dt1.ImportRow(dt.Rows(i))
                        End If
                    Next
                ElseIf OrderNum > 1 And OrderNum < dt.Rows.Count Then
                    doImport = False
                    For i As Integer = 1 To dt.Rows.Count - 2
                        If Not CommonRes.GetBool(dt.Rows(i)("IsOptional")) Then
                            If CommonRes.InList(CommonRes.GetStr(dt.Rows(i)("Status")), "Close", "CloseUsr", "InCompGo") = False And CommonRes.GetLong(dt.Rows(i)("OperationDetailID")) <> OperationDetailID Then
                                doImport = True
                            End If
                        End If
                    Next
                    If doImport = False Then
                        dt1.ImportRow(dt.Rows(dt.Rows.Count - 1))
                    End If
                End If
                ' Reached with an empty result when every middle row is optional, when a middle
                ' operation is still open, or when OrderNum is 0 or at least the row count.
                ' fGetNextOper is then asked from the last operation, with the row count used as
                ' its order number.
                If dt1.Rows.Count = 0 Then
                    qry = "select f.*,d.IsQC,d.Name from exact.fGetNextOper(@PARAM0,@PARAM1,@PARAM2) f,OperationDef d where f.OperationID=d.OperationID"
                    dt1 = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qry, False, dt.Rows(dt.Rows.Count - 1)("OperationDetailID"), MfgLotID, dt.Rows.Count)
                End If
            End If
        ElseIf Not executeInOrder Then
            qry = "select f.*,d.IsQC,d.Name from exact.fGetNextOper(@PARAM0,@PARAM1,@PARAM2) f,OperationDef d where f.OperationID=d.OperationID"
            dt1 = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qry, False, OperationDetailID, MfgLotID, OrderNum)
        End If
        ' Select with no filter returns every row of dt1 as an array, and the array is empty if
        ' nothing matched.
        Return dt1.Select
    End Function
    ''' <summary>
    ''' Total good quantity reported on the operations that exact.fGetPrevOper lists as preceding
    ''' this one.
    ''' </summary>
    Public Shared Function GetOperPrevQty(ByVal OperationDetailID As Long) As Integer
        Dim qry As String = "select sum(exact.fActGoodQty(f.OperationDetailID)) from exact.fGetPrevOper(@PARAM0,null,null) f"
        Dim res As Integer = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, OperationDetailID))
        Return res
    End Function
    ''' <summary>
    ''' Open quantity left for an operation, taken as the input available from earlier operations
    ''' times MultValue, minus the good, scrap and setup already reported. IsFirst is set true when
    ''' no earlier quantity exists. It is left unchanged when the operation row is not found and 0
    ''' is returned.
    ''' </summary>
    Public Shared Function GetOperBalanceQty(ByVal OperationDetailID As Long, ByRef IsFirst As Boolean) As Integer
        Dim qry As String
        Dim res As Integer = 0
        Dim res2 As Integer = 0
        Dim res3 As Integer = 0
        Dim multValue As Integer
        Dim isOptional As Boolean
        Dim minQty As Double = Double.MaxValue
        qry = "select sum(exact.fActGoodQty(f.OperationDetailID)) from exact.fGetPrevOper(@PARAM0,null,null) f"
        res = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, OperationDetailID))
        ' For RandomExec routes, the other operations of the same lot that are already closed
        ' limit the input. The smallest positive good quantity among them replaces the sum read
        ' above.
        qry = "select o.ID,o.IsOptional,exact.fActGoodQty(o.ID) as GoodQty from OperationDetail o,OperationDetail o2,RouteDef r where o2.ID=@PARAM0 and o2.MfgLotID=o.MfgLotID and o.ID<>o2.ID and o.RouteDefID=r.RouteID and r.RandomExec=1 and isnull(o.Status,'') in ('Close','CloseUsr','InCompGo')"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qry, False, OperationDetailID)
        For Each dr As DataRow In dt.Rows
            ' Zero or negative quantities are skipped, so closed operations with no output do not
            ' force the balance to zero. Example: values 40, 0 and 25 give minQty 25.
            If CommonRes.GetDbl(dr("GoodQty")) > 0 Then minQty = Math.Min(minQty, CommonRes.GetDbl(dr("GoodQty")))
        Next
        ' minQty still holding Double.MaxValue means no closed operation had output, so the
        ' earlier sum is kept. CInt rounds a fractional minimum to the nearest integer.
        If minQty < Double.MaxValue Then res = CInt(minQty)
        ' Each part is wrapped in isnull, so a missing figure counts as 0 instead of making the
        ' whole total null.
        qry = "select isnull(exact.fActGoodQty(@PARAM0),0)+isnull(exact.fActScrapQty(@PARAM0),0)+isnull(exact.fActSetupQty(@PARAM0),0)"
        res2 = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, OperationDetailID))

        Dim operDRw As DataRow
        ExternalFunc.afFileLookUp("OperationDetail", operDRw, "MultValue,IsOptional", "ID", OperationDetailID)
        If operDRw Is Nothing Then Return 0
        multValue = CommonRes.GetInt(operDRw("MultValue"))
        isOptional = CommonRes.GetBool(operDRw("IsOptional"))
        ' A missing or non-positive MultValue is treated as 1, so the multiplication never zeroes
        ' or flips the balance.
        If multValue <= 0 Then multValue = 1
        If res = 0 Then
            IsFirst = True
        Else
            IsFirst = False
        End If
        ' A first or optional operation has no usable input from earlier steps, so its own
        ' ProcessQty is the target. Example for the other branch: res 25, MultValue 2 and 10
        ' already reported give 25*2-10 = 40.
        If res = 0 Or isOptional Then
            qry = "select ProcessQty from OperationDetail where ID=@PARAM0"
            res3 = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, OperationDetailID))
            Return res3 - res2
        Else
            Return res * multValue - res2
        End If
    End Function
    ''' <summary>
    ''' Returns 0 (still open), 1 (complete) or 2 (complete because the previous operation went on
    ''' as incomplete). The DoNotCloseOperDetail global setting forces 0 for every operation.
    ''' </summary>
    Public Shared Function CheckOperIsClose(ByVal OperationDetailID As Long, Optional FirstCall As Boolean = False) As Integer
        Dim qry As String
        Dim res As Integer
        Dim procQty As Integer
        Dim isOptional As Boolean
        If CommonRes.GlobalSettings.Contains("DoNotCloseOperDetail") AndAlso CommonRes.GetBool(CommonRes.GlobalSettings("DoNotCloseOperDetail")) Then
            Return 0
        End If
        qry = "select sum(exact.fActGoodQty(f.OperationDetailID)) from exact.fGetPrevOperInLot(@PARAM0,null,null) f"
        res = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, OperationDetailID))
        ' ExecuteScalar takes the first column of the first row, so only the first previous
        ' operation's status is tested.
        qry = "select f.Status from exact.fGetPrevOperInLot(@PARAM0,null,null) f"
        Dim prevStatus As String = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, OperationDetailID))
        qry = "select exact.fActGoodQty(@PARAM0)"
        Dim curRes As Integer = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, OperationDetailID))

        Dim operDRw As DataRow
        ExternalFunc.afFileLookUp("OperationDetail", operDRw, "RequiredQty,IsOptional", "ID", OperationDetailID)
        procQty = CommonRes.GetInt(operDRw("RequiredQty"))
        isOptional = CommonRes.GetBool(operDRw("IsOptional"))
        qry = "select l.LotQty from MfgLot l,OperationDetail o where o.ID=@PARAM0 and o.MfgLotID=l.MfgLotID"
        Dim lotQty As Integer = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, OperationDetailID))
        ' The quantity target falls back to RequiredQty when earlier operations have no good
        ' output or when this operation is optional.
        If res = 0 Or isOptional Then
            res = procQty
        End If
        qry = "select exact.fActScrapQty(@PARAM0)"
        Dim brak As Integer = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, OperationDetailID))
        qry = "select exact.fActSetupQty(@PARAM0)"
        Dim setup As Integer = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, OperationDetailID))
        ' Worked example: RequiredQty 100, target 100, good 90, scrap 8, setup 2. The total of 100
        ' meets the target, but good is below RequiredQty. The result is 2 if the previous status
        ' is InCompGo, 1 if the lot quantity is 90 or less, and 0 otherwise.
        If curRes >= procQty And (curRes + brak + setup) >= res Then
            Return 1 '" completed, there is nothing more to do"
        ElseIf curRes < procQty And (curRes + brak + setup) >= res And prevStatus = "InCompGo" Then
            Return 2 '"completed but closed because next operation started in incomplete status"
        ElseIf curRes < procQty And (curRes + brak + setup) >= res And curRes >= lotQty Then
            Return 1
        Else
            Return 0 '"execution is not completed , you can perform new execution"
        End If
    End Function
    ''' <summary>
    ''' Posts follow-up records for the first InventoryOperations row of ds according to its
    ''' OperationCode. WHSent and SentToScrap create warehouse-side records, DeptSent creates a
    ''' receipt in the receiving department, and other codes do nothing. Each branch first checks
    ''' for an existing follow-up record that points back to this operation's ID, so a repeated call
    ''' does nothing.
    ''' </summary>
    Public Shared Sub InventoryOperationsPosting(ByVal ds As RKbaseDataSet)
        If ds.SafeGet("InventoryOperations", "OperationCode", 0) = "WHSent" Then
            Dim wrhsRecvCount As Integer = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select count(*) from WarehouseOperations where OperationCode=@PARAM0 and SourceID=@PARAM1", "DeptRecv", ds.SafeGet("InventoryOperations", "ID", 0)))
            If wrhsRecvCount > 0 Then
                Return
            End If
            Dim l As Lot
            Dim whOper As New WHOperation
            Dim prevLotMasterID As Integer = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select LotMasterID from InventoryOperations where ID=@PARAM0", ds.SafeGet("InventoryOperations", "SourceOperID", 0)))
            ' With the ReturnToSameLot setting on, goods go back into the lot used by the source
            ' operation, if it had one. Otherwise a new approved lot is opened in the destination
            ' warehouse.
            If CommonRes.SettingBool("ReturnToSameLot") AndAlso prevLotMasterID > 0 Then
                l = New Lot(prevLotMasterID)
            Else
                l = New Lot
                ' Only when the Company setting equals this value is the lot number generated per
                ' destination warehouse.
                If CommonRes.SettingStr("Company") = "alrenor" Then
                    l.LotNo = GetDefaultLotNo(ds.SafeGet("InventoryOperations", "MoveToWrhID", 0))
                Else
                    l.LotNo = GetDefaultLotNo
                End If
                l.Closed = 0
                l.WHMasterID = ds.SafeGet("InventoryOperations", "MoveToWrhID", 0)
                l.EntityType = ds.SafeGet("InventoryOperations", "EntityType", 0)
                l.EntityID = ds.SafeGet("InventoryOperations", "EntityID", 0)
                l.Status = "APPROVED"
                Dim qry As String = "select exact.fGetInvOperMfgLot(@PARAM0)"
                ' The manufacturing lot of the new lot is derived from the source inventory
                ' operation through exact.fGetInvOperMfgLot.
                l.MfgLotID = CommonRes.GetLong(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, ds.SafeGet("InventoryOperations", "SourceOperID", 0)))
                l.Quality = ds.SafeGet("InventoryOperations", "Quality", 0)
                LotHelper.CreateLot(l, True)
            End If
            whOper.Qty = ds.SafeGet("InventoryOperations", "Qty", 0)
            ' LotMasterID is read after the lot is created or loaded, so CreateLot has to run
            ' before this assignment.
            whOper.LotMasterID = l.LotMasterID
            whOper.OperCode = "DeptRecv"
            whOper.SourceID = ds.SafeGet("InventoryOperations", "ID", 0)
            ' The receipt is posted as confirmed ("1") only when the current user has rights on
            ' the target warehouse. Otherwise it is left pending ("0").
            If CheckUserRightsForWarehouse(l.WHMasterID) Then
                whOper.Status = "1"
            Else
                whOper.Status = "0"
            End If
            whOper.OperDate = ds.SafeGet("InventoryOperations", "Date", 0)
            LotHelper.CreateWHOperation(whOper)
            l.UpdateStatus()
        ElseIf ds.SafeGet("InventoryOperations", "OperationCode", 0) = "DeptSent" Then
            ' The ID is passed as a string here, while the other branches pass the raw value.
            ' Reprocess records also count as an existing receipt.
            Dim deptRecvCount As Integer = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select count(*) from InventoryOperations where (OperationCode='DeptRecv' or OperationCode='Reprocess') and SourceID=@PARAM0", CommonRes.GetStr(ds.SafeGet("InventoryOperations", "ID", 0))))
            If deptRecvCount > 0 Then
                Return
            End If
            ' The manager is built on the global helper's connection and transaction, so the new
            ' receipt is saved inside the caller's open transaction.
            Dim mgr As New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
            mgr.Init("Manufacturing", "InventoryOperations", New CommonCalcs)
            mgr.LoadRecord(0, True)
            mgr.AddNew(True)
            mgr.DS.SafeSet(ds.SafeGet("InventoryOperations", "EntityType", 0), "InventoryOperations", "EntityType", 0)
            mgr.DS.SafeSet(ds.SafeGet("InventoryOperations", "EntityID", 0), "InventoryOperations", "EntityID", 0)
            mgr.DS.SafeSet(ds.SafeGet("InventoryOperations", "UnitCode", 0), "InventoryOperations", "UnitCode", 0)
            ' The receipt is pre-confirmed only when the current employee is the responsible
            ' person for the receiving department.
            If IsEmployeeMOL(ds.SafeGet("InventoryOperations", "MoveToDeptID", 0), CommonRes.CurrentUser.EmployeeID) Then
                mgr.DS.SafeSet("1", "InventoryOperations", "Status", 0)
            Else
                mgr.DS.SafeSet("0", "InventoryOperations", "Status", 0)
            End If
            mgr.DS.SafeSet(ds.SafeGet("InventoryOperations", "Date", 0), "InventoryOperations", "Date", 0)
            mgr.DS.SafeSet(ds.SafeGet("InventoryOperations", "MoveToDeptID", 0), "InventoryOperations", "DepartmentID", 0)
            mgr.DS.SafeSet("DeptRecv", "InventoryOperations", "OperationCode", 0)
            mgr.DS.SafeSet(ds.SafeGet("InventoryOperations", "Qty", 0), "InventoryOperations", "Qty", 0)
            mgr.DS.SafeSet(ds.SafeGet("InventoryOperations", "ID", 0), "InventoryOperations", "SourceID", 0)
            mgr.DS.SafeSet(ds.SafeGet("InventoryOperations", "OperationDetailID", 0), "InventoryOperations", "OperationDetailID", 0)
            Dim qry As String = "select exact.fGetInvOperMfgLot(@PARAM0)"
            mgr.DS.SafeSet(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, ds.SafeGet("InventoryOperations", "SourceOperID", 0)), "InventoryOperations", "MfgLotID", 0)
            mgr.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy", 0)
            mgr.DS.SafeSet(True, "InventoryOperations", "AutoGenerated", 0)
            ' Quality is copied only when positive, so an empty or zero quality keeps whatever
            ' default the new record has.
            If ds.SafeGet("InventoryOperations", "Quality", 0) > 0 Then
                mgr.DS.SafeSet(ds.SafeGet("InventoryOperations", "Quality", 0), "InventoryOperations", "Quality", 0)
            End If
            mgr.Save()
        ElseIf ds.SafeGet("InventoryOperations", "OperationCode", 0) = "SentToScrap" Then
            Dim scrapCount As Integer = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select count(*) from WarehouseOperations where OperationCode='Scrap' and SourceID=@PARAM0", ds.SafeGet("InventoryOperations", "ID", 0)))
            If scrapCount > 0 Then
                Return
            End If
            ' Scrapping always opens a new lot in the target warehouse and ignores
            ' ReturnToSameLot. The goods are first received into it as DeptRecv and then issued as
            ' a pending Scrap operation dated with the corrected server date.
            Dim l As New Lot
            Dim whOper As New WHOperation
            If CommonRes.SettingStr("Company") = "alrenor" Then
                l.LotNo = GetDefaultLotNo(ds.SafeGet("InventoryOperations", "MoveToWrhID", 0))
            Else
                l.LotNo = GetDefaultLotNo
            End If
            l.Closed = 0
            l.WHMasterID = ds.SafeGet("InventoryOperations", "MoveToWrhID", 0)
            l.EntityType = ds.SafeGet("InventoryOperations", "EntityType", 0)
            l.EntityID = ds.SafeGet("InventoryOperations", "EntityID", 0)
            l.Status = "APPROVED"
            Dim qry As String = "select exact.fGetInvOperMfgLot(@PARAM0)"
            l.MfgLotID = CommonRes.GetLong(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, ds.SafeGet("InventoryOperations", "SourceOperID", 0)))
            l.Quality = ds.SafeGet("InventoryOperations", "Quality", 0)
            LotHelper.CreateLot(l, True)
            whOper.Qty = ds.SafeGet("InventoryOperations", "Qty", 0)
            whOper.LotMasterID = l.LotMasterID
            whOper.OperCode = "DeptRecv"
            whOper.SourceID = ds.SafeGet("InventoryOperations", "ID", 0)
            If CheckUserRightsForWarehouse(l.WHMasterID) Then
                whOper.Status = "1"
            Else
                whOper.Status = "0"
            End If
            whOper.OperDate = ds.SafeGet("InventoryOperations", "Date", 0)
            LotHelper.CreateWHOperation(whOper)
            ' The same WHOperation object is refilled for the second posting, and only OperCode,
            ' Status and OperDate actually change.
            whOper.Qty = ds.SafeGet("InventoryOperations", "Qty", 0)
            whOper.LotMasterID = l.LotMasterID
            whOper.OperCode = "Scrap"
            whOper.SourceID = ds.SafeGet("InventoryOperations", "ID", 0)
            whOper.Status = "0"
            whOper.OperDate = TelrariaCommon.GetServerDatePartCorrected
            LotHelper.CreateWHOperation(whOper)
            ' Each employee in charge of the warehouse gets a view warning that names the lot to
            ' be scrapped and links to its LotMaster record.
            For Each dr As DataRow In GetEmployeesInCharge(l.WHMasterID).Rows
                WarningHelper.SendWarning(CommonDAL.WarningType.View, "LotMaster", "Warehouse", "LotMaster.LotMasterID", CommonRes.GetInt(dr("EmployeeID")), CommonDAL.MainDepartments.ECONOMY_DEPT, False, 0, "Партида " & l.LotNo & " е издадена за бракуване.", l.LotMasterID)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the lot's inventory results can still be treated as untouched. It returns
    ''' False when the operation's manufacturing lot has more than one warehouse operation on its
    ''' lots. It also returns False when any inventory operation was sourced from a "Manufac"
    ''' operation of MfgLotID.
    ''' </summary>
    Public Shared Function CheckOperResultInventory(ByVal OperationDetailID As Long, ByVal MfgLotID As Long) As Boolean
        Dim qry As New StringBuilder
        ' The first count finds the lot through OperationDetailID, while the second count uses the
        ' MfgLotID argument directly.
        qry.Append("select count(o.WarehouseOperationID) from WarehouseOperations o, LotMaster l,OperationDetail d where o.LotMasterID=l.LotMasterID and l.MfgLotID=d.MfglotID and d.ID=@PARAM0")
        Dim count As Long = CommonRes.GetLong(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry.ToString, OperationDetailID))
        If count > 1 Then
            Return False
        Else
            qry.Clear()
            qry.Append("select count(i2.ID) from InventoryOperations i1, InventoryOperations i2,OperationDetail o where i1.[ID]=i2.[SourceOperID] and i1.[OperationDetailID]=o.ID and o.MfgLotID=@PARAM0 and i1.OperationCode=@PARAM1")
            count = CommonRes.GetLong(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry.ToString, MfgLotID, "Manufac"))
            If count > 0 Then
                Return False
            Else
                Return True
            End If
        End If
    End Function
#End Region

#Region " InstrumentRepository"
    Public Shared Function GetFolder(ByVal folderID As Integer) As DataTable
        Dim qry As String = "SELECT * FROM ComponentFolder WHERE ID=@PARAM0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qry, False, folderID)
        Return dt
    End Function
    ''' <summary>
    ''' The subquery resolves the parent ID, so the table is empty for a root folder or an unknown
    ''' ID.
    ''' </summary>
    Public Shared Function GetFolderParent(ByVal folderID As Integer) As DataTable
        Dim qry As String = "SELECT * FROM ComponentFolder WHERE ID=(SELECT ParentID FROM ComponentFolder where ID=@PARAM0)"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qry, False, folderID)
        Return dt
    End Function
    Public Shared Function GetInstrumentData(ByVal instrumentID As String) As DataTable
        Dim qry As String = "SELECT * FROM Instruments WHERE InstrumentID=@PARAM0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qry, True, instrumentID)
        Return dt
    End Function
    Public Shared Function GetMeasurementInstrumentData(ByVal instrumentID As String) As DataTable
        Dim qry As String = "SELECT * FROM MeasurementInstruments WHERE ID=@PARAM0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qry, True, instrumentID)
        Return dt
    End Function
    Public Shared Function GetMaterialData(ByVal materialID As String) As DataTable
        Dim qry As String = "SELECT * FROM Materials WHERE MaterialCode=@PARAM0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qry, True, materialID)
        Return dt
    End Function
    ''' <summary>
    ''' EmployeeNo is matched against the integer given, and the name comes back through
    ''' CommonRes.GetStr.
    ''' </summary>
    Public Shared Function GetEmployeeName(ByVal employeeID As Integer) As String
        Dim qry As String = "SELECT EmployeeFullName FROM EmployeeMaster WHERE EmployeeNo=@PARAM0"
        Dim res As String = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, employeeID))
        Return res
    End Function

#End Region

    Public Shared Function GetEntityType(entityID As String) As String
        Dim qry = "SELECT exact.GetEntityType(@PARAM0)"
        Dim res As String = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, entityID))
        Return res
    End Function
    ''' <summary>
    ''' When no type is given, it is resolved first with exact.GetEntityType. The description
    ''' function takes the type before the ID.
    ''' </summary>
    Public Shared Function GetEntityDescription(entityID As String, Optional entityType As String = "") As String
        If String.IsNullOrEmpty(entityType) Then entityType = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.GetEntityType(@PARAM0)", entityID))
        Dim qry = "SELECT exact.GetEntityDescription(@PARAM0, @PARAM1)"
        Dim res As String = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, entityType, entityID))
        Return res
    End Function
    ''' <summary>
    ''' Uses the same type resolution as GetEntityDescription, with the argument order of type then
    ''' ID.
    ''' </summary>
    Public Shared Function GetEntityUnitCode(entityID As String, Optional entityType As String = "") As String
        If String.IsNullOrEmpty(entityType) Then entityType = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.GetEntityType(@PARAM0)", entityID))
        Dim qry = "SELECT exact.GetEntityUnitCode(@PARAM0, @PARAM1)"
        Dim res As String = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, entityType, entityID))
        Return res
    End Function
    ''' <summary>
    ''' Fixed list of the four entity type codes with localized display names, in an ID/Name table
    ''' for selection lists.
    ''' </summary>
    Public Shared Function GetEntityTypes()
        Dim dt As New DataTable
        dt.Columns.Add("ID", GetType(String))
        dt.Columns.Add("Name", GetType(String))
        dt.Rows.Add("Comp", My.Resources.CustCommon.strComp)
        dt.Rows.Add("Inst", My.Resources.CustCommon.strInstr)
        dt.Rows.Add("Matl", My.Resources.CustCommon.strMatl2)
        dt.Rows.Add("MIns", My.Resources.CustCommon.strGauge2)

        Return dt
    End Function

    ''' <summary>
    ''' The first row pairs DBNull with an empty name so that a lot quality can be left unset. Codes
    ''' 1 to 3 are shown as Roman numerals.
    ''' </summary>
    Public Shared Function GetLotQualities()
        Dim dt As New DataTable
        dt.Columns.Add("ID", GetType(Integer))
        dt.Columns.Add("Name", GetType(String))
        dt.Rows.Add(DBNull.Value, "")
        dt.Rows.Add(1, "I")
        dt.Rows.Add(2, "II")
        dt.Rows.Add(3, "III")
        Return dt
    End Function

End Class
