' Moves stock quantities between an external M2M on-hand table, lots in department and numbered
' warehouses, and the InventoryOperations department ledger, and converts material quantities into
' bar counts. Final inspection runs drive most of it: FinalInspectionRunPosting takes a run's
' quantity out of the producing department and into the quality department, and
' MoveInventoryFromQC later sends good, scrap and rejected quantities on to the next department or
' into a warehouse. Warehouse moves are lot operations made through LotHelper, while department
' moves are InventoryOperations rows keyed by department and source ID. Rows are cleared by those
' keys before being re-added, so a posting can be repeated without doubling. Option Compare Text
' makes every "=" string test here case-insensitive, which affects unit codes, component types and
' lot locations.
Option Compare Text

Imports System.Data.SqlClient
Imports System.IO

Partial Public Class LorrobexCommon

    ''' <summary>
    ''' Adds qty to the M2M on-hand row for the material in the lot's bin at location 'RM' and logs
    ''' an intran row. It does nothing when the ReceiveInM2M setting is off or no matching on-hand
    ''' row exists, so it never creates an on-hand row.
    ''' </summary>
    Public Shared Sub ReceiveInM2M(materialID As String, qty As Double, lotMasterID As Integer, operationID As Long)
        If Not RKbaseCommon.CommonRes.SettingBool("ReceiveInM2M") Then Exit Sub
        Dim m2m As New RKbaseCommon.FoxProHelper(RKbaseCommon.CommonRes.SettingStr("M2M"))
        Dim sql As String
        ' The operation's order and work-unit IDs are used only to build the transaction comment;
        ' if the operation is not found both stay 0, giving "x0-0".
        Dim dtOper As DataTable = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select EstWorkUnitsID, MfgOrderID from vOperationDetail where ID=@PARAM0", False, operationID)
        Dim estWorkUnitsID As Integer
        Dim mfgOrderID As Integer
        If dtOper.Rows.Count > 0 Then
            estWorkUnitsID = RKbaseCommon.CommonRes.GetInt(dtOper.Rows(0)("EstWorkUnitsID"))
            mfgOrderID = RKbaseCommon.CommonRes.GetInt(dtOper.Rows(0)("MfgOrderID"))
        End If
        ' The lot's Location is used as the M2M bin number (fbinno).
        Dim location As String = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT Location FROM LotMaster WHERE LotMasterID=@PARAM0", lotMasterID)
        Dim dtM2M As DataTable = m2m.LoadDataTable("SELECT * FROM inonhd WHERE fpartno=? and fbinno=? and flocation='RM'", True, materialID.ToUpper, location)
        If dtM2M.Rows.Count = 0 Then Exit Sub

        ' The new on-hand total is computed in memory first; a negative qty can lower it, e.g.
        ' fonhand 10 with qty -12 gives -2, which leads to the delete branch below.
        dtM2M.Rows(0)("fonhand") = RKbaseCommon.CommonRes.GetDbl(dtM2M.Rows(0)("fonhand")) + qty
        Dim runNo As Integer = 192562

        sql = "insert into intran(fdate, fpartno, fcpartrev, ftype, fcomment, ffrombin, ffromloc, fqty, faccno, fcode,fcost, ffromexpdt, ftoexpdt, ffromjob,ffromlot, finspect,flabor,fmatl, fovrhd, ftobin, ftojob, ftoloc, ftolot,ftoso, fctime_ts, fnnewonhd, fnumber) values(?, ?, '', 'A', ?, ?, 'RM', ?, '','', 0, DATE(1899,12,30), DATE(1899,12,30), '','','', 0, 0, 0,'', '', '', '', '',?, 0, ?)"

        ' The "?" placeholders bind by position, in this order: fdate, fpartno, fcomment,
        ' ffrombin, fqty, fctime_ts, fnumber.
        m2m.ExecuteNonQuery(sql, Date.Now, materialID, String.Format("x{0}-{1}", mfgOrderID, estWorkUnitsID), location, qty, Date.Now, runNo)

        ' A positive total is written back; zero or below removes the on-hand row. Both statements
        ' key on the fpartno and fbinno values read from the row itself.
        If RKbaseCommon.CommonRes.GetDbl(dtM2M.Rows(0)("fonhand")) > 0 Then
            sql = "update inonhd set fonhand=? where fpartno=? and fbinno=? and flocation='RM'"
            m2m.ExecuteNonQuery(sql, RKbaseCommon.CommonRes.GetDbl(dtM2M.Rows(0)("fonhand")), dtM2M.Rows(0)("fpartno").ToString(), dtM2M.Rows(0)("fbinno").ToString())
        Else
            sql = "delete from inonhd where fpartno=? and fbinno=? and flocation='RM'"
            m2m.ExecuteNonQuery(sql, dtM2M.Rows(0)("fpartno").ToString(), dtM2M.Rows(0)("fbinno").ToString())
        End If

    End Sub

    ''' <summary>
    ''' Converts qty to a bar count rounded to quarters. Lbs divides by unitWeight and returns "0"
    ''' when unitWeight is 0. Ft divides by unitWeight, or by 12.0 when unitWeight is not positive.
    ''' Pcs keeps qty as it is. Any other code leaves bars at 0.
    ''' </summary>
    Public Shared Function ToBars(qty As Double, unitWeight As Double, unitCode As String) As String
        Dim bars As Double
        Dim strBar As String
        If unitCode = "Lbs" Then
            If unitWeight = 0 Then
                Return "0"
            Else
                bars = qty / unitWeight
            End If
        ElseIf unitCode = "Ft" Then
            If unitWeight > 0 Then
                bars = qty / unitWeight
            Else
                bars = qty / 12.0
            End If
        ElseIf unitCode = "Pcs" Then
            bars = qty
        End If

        ' Rounding of the fraction, with bars = 7 plus the fraction: .85 gives "8", .1 gives "7",
        ' .25 gives "7 1/4", .5 gives "7 1/2", and .75 gives "7 3/4". Fractions from .3 up to .7
        ' all read 1/2, and those from .7 to .8 read 3/4.
        Dim fract As Double = bars - Math.Floor(bars)
        Dim barsInt As Integer = Math.Floor(bars)

        If fract > 0.8 Then
            barsInt += 1
        ElseIf fract < 0.2 Then
            'don't append fraction
        ElseIf fract < 0.3 Then
            strBar &= " 1/4"
        ElseIf fract < 0.7 Then
            strBar &= " 1/2"
        Else
            strBar &= " 3/4"
        End If

        ' When no fraction is appended, strBar is still unset and concatenates as empty, so the
        ' result is just the integer.
        Return barsInt & strBar
    End Function

    ''' <summary>
    ''' Reads the material's UnitWeight and UnitCode and applies the rules above; an unknown
    ''' material code gives "0".
    ''' </summary>
    Public Shared Function ToBars(qty As Double, materialCode As String) As String
        Dim sql As String = "SELECT * FROM Materials WHERE MaterialCode=@PARAM0"
        Dim dt As DataTable = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, materialCode)
        If dt.Rows.Count = 0 Then Return "0"
        Return ToBars(qty, RKbaseCommon.CommonRes.GetDbl(dt.Rows(0)("UnitWeight")), dt.Rows(0)("UnitCode"))
    End Function

    ''' <summary>
    ''' Unrounded bar count using the same Lbs and Ft rules as ToBars; every other unit code yields
    ''' 0.
    ''' </summary>
    Public Shared Function ToBarsF(qty As Double, unitWeight As Double, unitCode As String) As Double
        Dim bars As Double
        If unitCode = "Lbs" Then
            If unitWeight = 0 Then
                Return 0
            Else
                bars = qty / unitWeight
            End If
        ElseIf unitCode = "Ft" Then
            If unitWeight > 0 Then
                bars = qty / unitWeight
            Else
                bars = qty / 12.0
            End If
        End If

        Return bars
    End Function
    ''' <summary>
    ''' Looks up the material as ToBars does and returns zero when the code is not found.
    ''' </summary>
    Public Shared Function ToBarsF(qty As Double, materialCode As String) As Double
        Dim sql As String = "SELECT * FROM Materials WHERE MaterialCode=@PARAM0"
        Dim dt As DataTable = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, materialCode)
        If dt.Rows.Count = 0 Then Return "0"
        Return ToBarsF(qty, dt.Rows(0)("UnitWeight"), dt.Rows(0)("UnitCode"))
    End Function

    ''' <summary>
    ''' Resolves the target folder from the setting named folderName, which holds a folder ID, or
    ''' from the root folder when the name is empty or the setting falls back to that default. It
    ''' creates the Documents record first, then picks a file name not already present, stores that
    ''' name as the Hyperlink, uploads the file, and returns the new document ID.
    ''' </summary>
    Public Shared Function UploadFile(folderName As String, localFile As String) As Integer
        Dim folderID As Integer
        If String.IsNullOrEmpty(folderName) Then
            folderID = CommonDAL.GetRootFolder()
        Else
            folderID = RKbaseCommon.CommonRes.SettingInt(folderName, CommonDAL.GetRootFolder())
        End If

        Dim folderPath As String
        Dim folderRemote As Boolean
        CommonDAL.GetDocFolderRemoteInfo(folderID, folderPath, folderRemote)

        Dim filePath As String = folderPath & Path.GetFileName(localFile)
        Dim docTitle = Path.GetFileName(localFile)
        Dim docID = CommonDAL.CreateDocument(folderID, docTitle, String.Empty, RKbaseCommon.CommonRes.CurrentUser.EmployeeID, Date.Now, "EN")

        ' Each clash appends " (MM-dd-yyyy hh-mm-ss)" with the current time to the name already
        ' tried, so "report.pdf" becomes "report (<time>).pdf". A repeat clash stacks a second
        ' stamp onto the first.
        While FileTransferHelper.FileExists(filePath)
            filePath = folderPath & Path.GetFileNameWithoutExtension(filePath) & $" ({Date.Now:MM-dd-yyyy hh-mm-ss})" & IO.Path.GetExtension(filePath)
        End While

        ' Only the final file name goes into Hyperlink, not the folder path.
        RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("UPDATE Documents SET Hyperlink=@PARAM0 WHERE DocumentID=@PARAM1", Path.GetFileName(filePath), docID)
        FileTransferHelper.UploadFile(filePath, localFile)

        Return docID
    End Function

    ''' <summary>
    ''' Return material not issued to JOB but still on hand in department warehouse
    ''' </summary>
    ''' <param name="materialCode">MaterialCode</param>
    ''' <param name="qty">Quantity to return</param>
    ''' <param name="location">Location</param>
    ''' <param name="sourceID">Source</param>
    Public Shared Function ReturnMaterial(materialCode As String, qty As Double, location As String, sourceID As Integer)
        ' TOP 1 has no ORDER BY, so when several open lots with stock match, the database decides
        ' which lot receives the return.
        Dim sql As String = "select top 1 LotMasterID from vLotMasterQty where Closed=0 and Qty>0 and EntityID=@PARAM0 and Location=@PARAM1"
        Dim lotMasterID As Integer = RKbaseCommon.CommonRes.GetInt(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, materialCode, location))
        If lotMasterID > 0 Then
            ReturnMaterial_ChangeLotQty(lotMasterID, qty, sourceID)
        Else
            ReturnMaterial_CreateLot(materialCode, location, qty, sourceID)
        End If
    End Function

    Private Shared Sub ReturnMaterial_ChangeLotQty(lotMasterID As Integer, qty As Double, sourceID As Integer)
        ' Prior DeptRecv entries for the same lot and source are deleted first, so repeating a
        ' return replaces the earlier quantity rather than adding to it. IsNull lets a null
        ' SourceID match a sourceID of 0.
        Dim sql As String = "DELETE FROM WarehouseOperations WHERE LotMasterID=@PARAM0 and Isnull(SourceID, 0)=@PARAM1 and IsNull(OperationCode, '')='DeptRecv'"
        RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, lotMasterID, sourceID)

        ' The dataset manager is given the global helper's connection and transaction, so its Save
        ' runs on the same connection as the delete above.
        Dim dsm As New RKbaseCommon.RKbaseDSManager(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Connection, RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Transaction)
        dsm.Init("Warehouse", "LotMaster", New CommonCalcs())
        dsm.LoadRecord(lotMasterID, True)

        Dim curQty As Double = dsm.DS.SafeGet("VIEW", "Qty", 0)

        ' The row sets no LotMasterID itself. It goes into the WarehouseOperations table of the
        ' dataset loaded for this lot, and dsm.Save persists it.
        Dim newData As DataRow = dsm.DS.Tables("WarehouseOperations").NewRow
        newData("Date") = DateTime.Now
        newData("OperationCode") = "DeptRecv"
        newData("Qty") = qty
        newData("SourceID") = sourceID
        dsm.DS.Tables("WarehouseOperations").Rows.Add(newData)

        dsm.Save()
    End Sub

    Private Shared Function ReturnMaterial_CreateLot(materialCode As String, location As String, qty As Double, sourceID As Integer) As Integer
        Dim dsm As New RKbaseCommon.RKbaseDSManager(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Connection, RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Transaction)
        dsm.Init("Warehouse", "LotMaster", New CommonCalcs())
        ' Record 0 loads an empty structure; AddNew then starts the new LotMaster row that the
        ' SafeSet calls fill.
        dsm.LoadRecord(0, True)

        dsm.AddNew(True)
        dsm.DS.SafeSet(2, "LotMaster", "WarehouseMasterID", 0)
        dsm.DS.SafeSet(location, "LotMaster", "Location", 0)
        dsm.DS.SafeSet(materialCode, "LotMaster", "EntityID", 0)
        dsm.DS.SafeSet(CommonDAL.GetDefaultLotNo(), "LotMaster", "LotNo", 0)

        Dim newData As DataRow = dsm.DS.Tables("WarehouseOperations").NewRow
        newData("Date") = DateTime.Now
        newData("OperationCode") = "DeptRecv"
        newData("Qty") = qty
        newData("SourceID") = sourceID
        dsm.DS.Tables("WarehouseOperations").Rows.Add(newData)

        dsm.Save()

        ' The new lot's ID is read back from the dataset after Save.
        Return dsm.DS.SafeGet("LotMaster", "LotMasterID", 0)
    End Function


    ''' <summary>
    ''' Posts only runs that have an ID and a positive RunQty. It removes the quantity from the
    ''' producing department before adding it to quality, and each step first clears that
    ''' department's rows for this run, so posting again replaces the earlier entries.
    ''' </summary>
    Public Shared Function FinalInspectionRunPosting(fir As FinalInspectionRun)
        If fir.ID > 0 AndAlso fir.RunQty > 0 Then
            RemoveFinalInspectionRunInventoryFromDepartment(fir)
            MoveFinalInspectionRunInventoryToQC(fir)
        End If
    End Function

    Private Shared Sub MoveFinalInspectionRunInventoryToQC(fir As FinalInspectionRun)
        ' The quality department ID comes from the QUALITY_DEPT setting. The entry is a Manufac
        ' receipt, with the next operation detail passed as operationDetailID and the current one
        ' as the source operation.
        ClearFinalInspectionRunInventory(RKbaseCommon.CommonRes.SettingInt("QUALITY_DEPT"), fir.ID)
        AddDepartmentInventory(RKbaseCommon.CommonRes.SettingInt("QUALITY_DEPT"), "Comp",
                               fir.ComponentFinish, fir.RunQty, fir.EmployeeID, fir.ID, "EA", fir.MfgLotID,
                               fir.Next_OperationDetailID, fir.OperationDetailID, "Manufac", fir.DateCreated, 0)
    End Sub

    Private Shared Sub RemoveFinalInspectionRunInventoryFromDepartment(fir As FinalInspectionRun)
        ClearFinalInspectionRunInventory(fir.DepartmentID, fir.ID)
        ' Logs a ManufacUsed removal in the run's own department, keyed by the run ID.
        RemoveDepartmentInventory(fir.DepartmentID, "Comp", fir.ComponentFinish, fir.RunQty, fir.EmployeeID, fir.ID, "EA", fir.MfgLotID, fir.Prev_OperationDetailID, "ManufacUsed", fir.OperationDetailID, fir.DateCreated)
    End Sub

    ''' <summary>
    ''' Returns early unless the component's Type is 2 and the run's department has a warehouse.
    ''' Otherwise it removes each child listed in ComponentStructure, scaled by the run size, e.g. a
    ''' child Quantity of 3 with RunQty 5 removes 15, from any location.
    ''' </summary>
    Private Shared Sub RemoveAssemblyComponentsFromDepartmentWarehouse(fir As FinalInspectionRun)
        Dim sql As String = "select isnull(Type,0) from Component where ID=@PARAM0"
        Dim type As Integer = RKbaseCommon.CommonRes.GetInt(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, fir.ComponentFinish))
        If type <> 2 Then Exit Sub

        sql = "select WarehouseMasterID from WarehouseMaster WHERE DepartmentID=@PARAM0"
        Dim warehouseMasterID As Integer = RKbaseCommon.CommonRes.GetInt(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, fir.DepartmentID))
        If warehouseMasterID = 0 Then Exit Sub

        sql = "select ChildID, Quantity from ComponentStructure WHERE ParentID=@PARAM0"
        Dim dt As DataTable = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, fir.ComponentFinish)
        For Each row As DataRow In dt.Rows
            RemoveFromWarehouse(warehouseMasterID, fir.DepartmentID, CStr(row("ChildID")), (RKbaseCommon.CommonRes.GetInt(row("Quantity")) * fir.RunQty), "", fir.ID, "1")
        Next
    End Sub

    Public Shared Sub MoveInventoryFromQC(firID As Integer)
        Dim sql As String = "select fir.ID, fir.InspectedBy, fir.DateInspected, fih.OperationDetailID, fir.Status, fir.GoodQty, fir.ScrapQty, fir.RejectQty, fih.ID, od.ID, l.MfgLotID, l.ComponentFinish, l.ComponentBegin, 
vNext.Next as Next_OperationDetailID, vNext.DepartmentID as Next_DepartmentID from FinalInspectionRun fir 
join FinalInspectionHeader fih on fir.FinalInspectionHeaderID=fih.ID
join OperationDetail od on od.ID=fih.OperationDetailID
join MfgLot l on l.MfgLotID=od.MfgLotID
left join vNextOperDetails vNext on vNext.OperationDetailID=od.ID
where fir.Status IN ('MVD', 'CLS', 'REJ') and fir.ID=@PARAM0"
        Dim dt As DataTable = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, firID)
        ' Acts only when the run is in status MVD, CLS or REJ and exactly one row matches.
        If dt.Rows.Count <> 1 Then Exit Sub
        Dim row = dt.Rows(0)
        Dim goodQty As Double = RKbaseCommon.CommonRes.GetDbl(row("GoodQty"))
        Dim scrapQty As Double = RKbaseCommon.CommonRes.GetDbl(row("ScrapQty"))
        Dim rejectQty As Double = RKbaseCommon.CommonRes.GetDbl(row("RejectQty"))
        Dim nextDeptID As Integer = RKbaseCommon.CommonRes.GetInt(row("Next_DepartmentID"))
        Dim componentID As String = row("ComponentFinish").ToString
        Dim inspectedBy As Integer = RKbaseCommon.CommonRes.GetInt(row("InspectedBy"))
        Dim operDate As Date = RKbaseCommon.CommonRes.GetDate(row("DateInspected"))
        Dim nextOperationDetailID As Long = RKbaseCommon.CommonRes.GetLong(row("Next_OperationDetailID"))
        Dim operationDetailID As Long = RKbaseCommon.CommonRes.GetLong(row("OperationDetailID"))

        Dim status As String = RKbaseCommon.CommonRes.GetStr(row("Status"))

        ' A run with no good parts sends scrap plus reject out of quality as WHSent, e.g. scrap 2
        ' and reject 3 remove 5.
        If goodQty = 0 AndAlso (scrapQty + rejectQty) > 0 Then
            RemoveDepartmentInventory(RKbaseCommon.CommonRes.SettingInt("QUALITY_DEPT"), "Comp", componentID, scrapQty + rejectQty, inspectedBy, firID, "", row("MfgLotID"), RKbaseCommon.CommonRes.GetLong(row("OperationDetailID")), "WHSent", RKbaseCommon.CommonRes.GetLong(row("Next_OperationDetailID")), operDate)
        Else

            ' When a next department exists, only the good quantity moves: DeptSent out of quality
            ' and DeptRecv into that department. Scrap and reject are not touched in this branch.
            If nextDeptID > 0 Then
                RemoveDepartmentInventory(RKbaseCommon.CommonRes.SettingInt("QUALITY_DEPT"), "Comp", componentID, goodQty, inspectedBy, firID, "", row("MfgLotID"), RKbaseCommon.CommonRes.GetLong(row("OperationDetailID")), "DeptSent", RKbaseCommon.CommonRes.GetLong(row("Next_OperationDetailID")), operDate)
                AddDepartmentInventory(nextDeptID, "Comp", componentID, goodQty, inspectedBy, firID, "", row("MfgLotID"), CLng(row("Next_OperationDetailID")), CLng(row("OperationDetailID")), "DeptRecv", operDate, 0)
            Else
                ' With no next department, the good quantity leaves quality as WHSent and is then
                ' added to a warehouse chosen below.
                RemoveDepartmentInventory(RKbaseCommon.CommonRes.SettingInt("QUALITY_DEPT"), "Comp", componentID, goodQty, inspectedBy, firID, "", row("MfgLotID"), RKbaseCommon.CommonRes.GetLong(row("OperationDetailID")), "WHSent", RKbaseCommon.CommonRes.GetLong(row("Next_OperationDetailID")), operDate)
                Dim compType As String = RKbaseCommon.CommonRes.GetStr(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fComponentTypeStr(@PARAM0)", componentID))

                ' A last operation sends "Component" types (compared case-insensitively) to
                ' warehouse 15 with status "1", and any other type to warehouse 10 with status
                ' taken from the SEND_TO_FINISH_ON_FINAL_STATUS setting. A route that continues
                ' sends the quantity to warehouse 8.
                If nextOperationDetailID = 0 Then ' last operation in route
                    If compType = "Component" Then
                        AddToWarehouse(15, 0, componentID, goodQty, "", firID, "1", operationDetailID)
                    Else
                        AddToWarehouse(10, 0, componentID, goodQty, "", firID, RKbaseCommon.CommonRes.SettingStr("SEND_TO_FINISH_ON_FINAL_STATUS"), operationDetailID)
                    End If
                Else
                    AddToWarehouse(8, 0, componentID, goodQty, "", firID, "1", operationDetailID)
                End If

                ' Scrap leaves quality as a Scrap entry; the reject quantity is not moved in this
                ' branch.
                If scrapQty > 0 Then
                    RemoveDepartmentInventory(RKbaseCommon.CommonRes.SettingInt("QUALITY_DEPT"), "Comp", componentID, scrapQty, inspectedBy, firID, "", row("MfgLotID"), 0, "Scrap", 0, operDate)
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' A warehouseMasterID of 0 is resolved from departmentID, and the method exits if none is
    ''' found. It reuses the first active lot whose Location equals location, or else creates a
    ''' DONOTAPPR lot there. It then records a Manufac operation with the run as container and
    ''' operationDetailID as source.
    ''' </summary>
    Public Shared Sub AddToWarehouse(warehouseMasterID As Integer, departmentID As Integer, componentID As String, qty As Double, location As String, firID As Integer, status As String, operationDetailID As Long, Optional notes As String = "")
        If warehouseMasterID = 0 Then
            warehouseMasterID = RKbaseCommon.CommonRes.GetInt(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT WarehouseMasterID FROM WarehouseMAster WHERE DepartmentID=@PARAM0", departmentID))
            If warehouseMasterID = 0 Then Exit Sub
        End If
        Dim lots As Collection = LotHelper.GetEntityActivLot("Comp", componentID, warehouseMasterID)
        Dim lot As Lot = Nothing
        If lots IsNot Nothing AndAlso lots.Count > 0 Then
            For Each aLot As Lot In lots
                If aLot.Location = location Then
                    lot = aLot
                    Exit For
                End If
            Next
        End If
        If lot Is Nothing Then
            lot = New Lot()
            lot.LotNo = CommonDAL.GetDefaultLotNo()
            lot.WHMasterID = warehouseMasterID
            lot.EntityType = "Comp"
            lot.EntityID = componentID
            lot.Status = "DONOTAPPR"
            lot.Location = location
            lot.OTKNotes = notes
            LotHelper.CreateLot(lot, True)
        End If
        Dim wh = New WHOperation()
        wh.ContainerID = firID
        wh.LotMasterID = lot.LotMasterID
        wh.OperCode = "Manufac"
        wh.SourceID = operationDetailID
        wh.Qty = qty
        wh.Status = status
        wh.Notes = notes
        LotHelper.CreateWHOperation(wh)
    End Sub

    ''' <summary>
    ''' Consumes stock lot by lot. Each pass re-reads the active lots, takes the first one at
    ''' location (any lot when location is empty), and removes the smaller of the remaining qty and
    ''' that lot's Qty. For example, qty 10 against a matching lot of 6 records 6 and leaves 4 for
    ''' the next pass. The loop stops when no lot matches, and any remaining qty is dropped.
    ''' </summary>
    Public Shared Sub RemoveFromWarehouse(warehouseMasterID As Integer, departmentID As Integer, componentID As String, qty As Double, location As String, firID As Integer, status As String, operationDate As Date)
        If warehouseMasterID = 0 Then
            warehouseMasterID = RKbaseCommon.CommonRes.GetInt(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT WarehouseMasterID FROM WarehouseMAster WHERE DepartmentID=@PARAM0", departmentID))
            If warehouseMasterID = 0 Then Exit Sub
        End If
        While qty > 0
            Dim Lot As Lot = Nothing
            Dim lots As Collection = LotHelper.GetEntityActivLot("Comp", componentID, warehouseMasterID)
            If lots IsNot Nothing AndAlso lots.Count > 0 Then
                For Each aLot As Lot In lots
                    If String.IsNullOrEmpty(location) OrElse aLot.Location = location Then
                        Lot = aLot
                        Exit For
                    End If
                Next
            End If
            If Lot Is Nothing Then
                Exit While
            End If
            Dim wh = New WHOperation()
            wh.ContainerID = firID
            wh.LotMasterID = Lot.LotMasterID
            wh.OperCode = "ManufacUsed"
            wh.Qty = Math.Min(qty, Lot.Qty)
            wh.Status = status
            wh.SourceID = firID
            wh.OperDate = operationDate
            LotHelper.CreateWHOperation(wh)
            qty -= wh.Qty
        End While
    End Sub
    ''' <summary>
    ''' Same removal, dated today.
    ''' </summary>
    Public Shared Sub RemoveFromWarehouse(warehouseMasterID As Integer, departmentID As Integer, componentID As String, qty As Double, location As String, firID As Integer, status As String)
        RemoveFromWarehouse(warehouseMasterID, departmentID, componentID, qty, location, firID, status, Date.Today)
    End Sub
    ''' <summary>
    ''' Takes the entity, source operation and lot from one InventoryOperations row of the
    ''' operation, gets the department from fGetOperDepartment, and sums SignQty there. A positive
    ''' balance, e.g. +10 and -4 giving 6, is removed as a Balance entry; zero or negative does
    ''' nothing.
    ''' </summary>
    Public Shared Sub ClearOperationDepartmentInventory(operationDetailID As Long)
        Dim componentID As String = RKbaseCommon.CommonRes.GetStr(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select top 1 EntityID from InventoryOperations where OperationDetailID=@PARAM0", operationDetailID))
        Dim sourceID As String = RKbaseCommon.CommonRes.GetLong(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select top 1 SourceOperID from InventoryOperations where OperationDetailID=@PARAM0", operationDetailID))
        Dim mfgLotID As Integer = RKbaseCommon.CommonRes.GetInt(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select top 1 MfgLotID from InventoryOperations where OperationDetailID=@PARAM0", operationDetailID))
        Dim departmentID As Integer = RKbaseCommon.CommonRes.GetInt(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select  exact.fGetOperDepartment(@PARAM0)", operationDetailID))
        Dim qty As Integer = RKbaseCommon.CommonRes.GetInt(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select sum(SignQty) from InventoryOperations where DepartmentID=@PARAM0 and OperationDetailID=@PARAM1", departmentID, operationDetailID))
        Select Case qty
            Case Is > 0
                RemoveDepartmentInventory(departmentID, "Comp", componentID, qty, RKbaseCommon.CommonRes.CurrentUser.EmployeeID, 0, "EA", mfgLotID, sourceID, "Balance", operationDetailID, Date.Now)
        End Select
    End Sub
    ''' <summary>
    ''' Deletes every row for the department whose SourceID is the run ID, whatever its operation
    ''' code.
    ''' </summary>
    Public Shared Sub ClearFinalInspectionRunInventory(departmentID As Integer, firID As Integer)
        Dim sql As String = "delete InventoryOperations where DepartmentID=@PARAM0 and SourceID=@PARAM1"
        RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, departmentID, firID)
    End Sub

    Public Shared Sub AddDepartmentInventory(departmentID As Integer, entityType As String, entityID As String, qty As Double, employeeNo As Integer, firID As Integer,
                                             unitCode As String, mfgLotID As Integer, operationDetailID As Long, sourceOperID As Long, operationCode As String, operationDate As Date,
                                             moveToDeptID As Integer)
        ' Blank unit and operation codes get defaults: Manufac for the quality department,
        ' DeptRecv for any other.
        If String.IsNullOrEmpty(unitCode) Then unitCode = "EA"
        If String.IsNullOrEmpty(operationCode) Then
            If departmentID = RKbaseCommon.CommonRes.SettingInt("QUALITY_DEPT") Then
                operationCode = "Manufac"
            Else
                operationCode = "DeptRecv"
            End If
        End If
        Dim sql As String = "INSERT INTO InventoryOperations(DepartmentID, EntityType, EntityID, Qty, SignQty, Status, StatusChangedBy, StatusChangedDate, Date, OperationCode, SourceID, AutoGenerated, CreatedBy, 
UnitCode, MfgLotID, OperationDetailID, ContainerID, SourceOperID, MoveToDeptID) 
Values(@PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, 0, @PARAM5, @PARAM6, @PARAM6, @PARAM12, @PARAM7, 1, @PARAM5, @PARAM8, @PARAM9, @PARAM10, @PARAM7, @PARAM11, @PARAM13)"
        ' Arguments bind to @PARAMn by their position in this list, not by column order, so
        ' operationCode must stay 13th (@PARAM12) and moveToDeptID 14th (@PARAM13).
        RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, departmentID, entityType, entityID, qty, qty, employeeNo, operationDate, firID, unitCode, mfgLotID, operationDetailID, sourceOperID, operationCode, moveToDeptID)
    End Sub

End Class
