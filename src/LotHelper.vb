' Reads and writes warehouse lots (LotMaster), their warehouse operations and the inventory
' operations built from them. Most public members come in pairs: one takes an explicit MSSqlHelper
' and the other forwards to MSSqlHelper.GlobalMSSqlHelper. A lot counts as active only when
' Closed=0 and OTKStatus is APPROVED or DONOTAPPR, a filter shared by the quantity and lot
' queries. Closing a lot or rejecting part of it posts a negative "Balance" warehouse operation
' through CreateWHOperation and then updates the lot. Option Compare Text makes the string tests
' on statuses and entity types below case-insensitive.
Option Compare Text
Imports System.Data.SqlClient
Imports RKbaseCommon
Public Class LotHelper

    Public Shared Function GetEntityQty(ByVal sqlHelper As MSSqlHelper, ByVal EntityType As String, ByVal EntityID As String) As Double

        ' Sums QTY over the entity's active lots only. SQL SUM yields NULL when no lot matches,
        ' and that result is passed through CommonRes.GetDbl like any other.
        Dim SQLStr As String = "SELECT SUM(QTY) FROM vLotMasterQty  WHERE Closed=0 and (OTKStatus='APPROVED' or OTKStatus='DONOTAPPR')  and EntityType=@PARAM0 and EntityID=@PARAM1"
        Return CommonRes.GetDbl(sqlHelper.ExecuteScalar(SQLStr, New Object() {EntityType, EntityID}))

    End Function

    ''' <summary>
    ''' Wraps each active lot row of the entity in a Lot object, in the order the query returns
    ''' them. The collection is empty when nothing matches.
    ''' </summary>
    Public Shared Function GetEntityActivLot(ByVal sqlHelper As MSSqlHelper, ByVal EntityType As String, ByVal EntityID As String) As Collection
        Dim c As New Collection
        Dim SQLStr As String
        Dim dt As New DataTable
        Dim L As Lot
        SQLStr = "SELECT * FROM LotMaster WHERE EntityID=@PARAM0 and EntityType=@PARAM1 and Closed=0 and (OTKStatus='APPROVED' or OTKStatus='DONOTAPPR') "
        ' The values are bound in the order given, so EntityID fills @PARAM0 and EntityType fills
        ' @PARAM1, matching the WHERE clause.
        sqlHelper.FillDataTable(dt, SQLStr, False, EntityID, EntityType)

        For Each r As DataRow In dt.Rows
            L = New Lot(sqlHelper, r)
            c.Add(L)
        Next
        Return c

    End Function

    Public Shared Function GetEntityActivLot(ByVal EntityType As String, ByVal EntityID As String, WarehouseID As Integer) As Collection

        Return GetEntityActivLot(MSSqlHelper.GlobalMSSqlHelper, EntityType, EntityID, WarehouseID)

    End Function

    Public Shared Function GetEntityActivLot(ByVal sqlHelper As MSSqlHelper, ByVal EntityType As String, ByVal EntityID As String, WarehouseID As Integer) As Collection
        Dim c As New Collection
        Dim SQLStr As String
        Dim dt As New DataTable
        Dim L As Lot
        SQLStr = "SELECT * FROM LotMaster WHERE EntityID=@PARAM0 and EntityType=@PARAM1 and WarehouseMasterID=@PARAM2  and Closed=0 and (OTKStatus='APPROVED' or OTKStatus='DONOTAPPR')"
        sqlHelper.FillDataTable(dt, SQLStr, False, EntityID, EntityType, WarehouseID)

        For Each r As DataRow In dt.Rows
            L = New Lot(sqlHelper, r)
            c.Add(L)
        Next
        Return c

    End Function

    Public Shared Function GetWHOperForLot(ByVal LotID As Integer) As Collection

        Return GetWHOperForLot(MSSqlHelper.GlobalMSSqlHelper, LotID)

    End Function
    Public Shared Function GetWHOperForLot(ByVal sqlHelper As MSSqlHelper, ByVal LotID As Integer) As Collection
        Dim c As New Collection
        Dim SQLStr As String
        Dim dt As New DataTable
        Dim L As WHOperation
        ' Only operations with Status '1' are returned. CloseLot relies on this when it looks for
        ' the latest operation date.
        SQLStr = "SELECT * FROM WarehouseOperations WHERE LotMasterID=@PARAM0 and Status='1' "
        sqlHelper.FillDataTable(dt, SQLStr, False, LotID)

        For Each r As DataRow In dt.Rows
            L = New WHOperation(r)
            c.Add(L)
        Next
        Return c

    End Function

    Public Shared Function CreateLot(ByVal L As Lot, ByVal FillAllFields As Boolean) As RKbaseDataSet
        Return CreateLot(MSSqlHelper.GlobalMSSqlHelper, L, FillAllFields)
    End Function

    ''' <summary>
    ''' Adds one LotMaster row through a data set manager and saves it. With FillAllFields False,
    ''' only warehouse, location, entity and the optional ContainerNo/UnitCost columns are written.
    ''' </summary>
    Public Shared Function CreateLot(ByVal sqlHelper As MSSqlHelper, ByVal L As Lot, ByVal FillAllFields As Boolean) As RKbaseDataSet
        Dim mg As New RKbaseDSManager(sqlHelper)
        mg.Init("Warehouse", "LotMaster", New CommonCalcs)
        mg.LoadRecord(0, True)
        mg.AddNew(True)
        ' The new ID is read back into the caller's Lot after AddNew and before Save. The caller
        ' therefore sees whatever the data set holds for the new row at that point.
        L.LotMasterID = mg.DS.SafeGet("LotMaster", "LotMasterID", 0)
        If FillAllFields Then

            mg.DS.SafeSet(L.LotNo, "LotMaster", "LotNo", 0)
            mg.DS.SafeSet(L.WHMasterID, "LotMaster", "WarehouseMasterID", 0)
            mg.DS.SafeSet(L.Location, "LotMaster", "Location", 0)
            mg.DS.SafeSet(L.EntityType, "LotMaster", "EntityType", 0)
            mg.DS.SafeSet(L.EntityID, "LotMaster", "EntityID", 0)
            ' For a String, "= Nothing" is also true for "". A blank status falls back to the OTK
            ' lookup, which gives "DONOTAPPR" when the result is OTKStatus.None and "" otherwise.
            ' A lot saved with "" is not matched by the active-lot queries above.
            If L.Status = Nothing Then
                mg.DS.SafeSet(IIf(CommonDAL.GetOTKStatus(L.EntityType, L.EntityID, L.WHMasterID) = OTKStatus.None, "DONOTAPPR", ""), "LotMaster", "OTKStatus", 0)
            Else
                mg.DS.SafeSet(L.Status, "LotMaster", "OTKStatus", 0)
            End If
            mg.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "LotMaster", "CreatedBy", 0)
            ' Zero in ApprovedBy, Quality and MfgLotID, and an unset ApprovedOn, are treated as
            ' "not given" and written as Nothing instead of the raw value.
            mg.DS.SafeSet(IIf(L.ApprovedBy <> 0, L.ApprovedBy, Nothing), "LotMaster", "OTKApprovedBy", 0)
            mg.DS.SafeSet(IIf(L.ApprovedOn <> Nothing, L.ApprovedOn, Nothing), "LotMaster", "OTKApprovedOn", 0)
            mg.DS.SafeSet(L.OTKNotes, "LotMaster", "OTKNotes", 0)
            mg.DS.SafeSet(L.IncompatibilityID, "LotMaster", "IncompatibilityID", 0)
            mg.DS.SafeSet(IIf(L.Quality = 0, Nothing, L.Quality), "LotMaster", "Quality", 0)
            mg.DS.SafeSet(L.Closed, "LotMaster", "Closed", 0)
            mg.DS.SafeSet(L.ContainerID, "LotMaster", "ContainerID", 0)
            mg.DS.SafeSet(L.QtyPerContainer, "LotMaster", "QtyPerContainer", 0)
            mg.DS.SafeSet(L.QualityNotes, "LotMaster", "QualityNotes", 0)
            mg.DS.SafeSet(IIf(L.MfgLotID = 0, Nothing, L.MfgLotID), "LotMaster", "MfgLotID", 0)
            ' ContainerNo and UnitCost are written only when the loaded LotMaster table has those
            ' columns, so the method works against either table shape.
            If mg.DS.Tables("LotMaster").Columns.Contains("ContainerNo") Then
                mg.DS.SafeSet(L.ContainerNo, "LotMaster", "ContainerNo", 0)
            End If
            If mg.DS.Tables("LotMaster").Columns.Contains("UnitCost") Then
                mg.DS.SafeSet(L.UnitCost, "LotMaster", "UnitCost", 0)
            End If
        Else
            mg.DS.SafeSet(L.WHMasterID, "LotMaster", "WarehouseMasterID", 0)
            mg.DS.SafeSet(L.Location, "LotMaster", "Location", 0)
            mg.DS.SafeSet(L.EntityType, "LotMaster", "EntityType", 0)
            mg.DS.SafeSet(L.EntityID, "LotMaster", "EntityID", 0)
            If mg.DS.Tables("LotMaster").Columns.Contains("ContainerNo") Then
                mg.DS.SafeSet(L.ContainerNo, "LotMaster", "ContainerNo", 0)
            End If
            If mg.DS.Tables("LotMaster").Columns.Contains("UnitCost") Then
                mg.DS.SafeSet(L.UnitCost, "LotMaster", "UnitCost", 0)
            End If
        End If
        mg.Save()
        Return mg.DS
    End Function
    ''' <summary>
    ''' Appends one row to WarehouseOperations in a manager already initialised on the
    ''' Warehouse/LotMaster set, then saves and returns the data set. Optional foreign keys and
    ''' dates are set only when they are positive or non-empty, and unset columns are left to the
    ''' new row's defaults.
    ''' </summary>
    Public Shared Function CreateWHOperation(ByVal WHOper As WHOperation, ByVal mgWHOper As RKbaseDSManager) As RKbaseDataSet
        Dim r As DataRow
        ' Loads the operation's lot, whose QtyPerContainer is read below when no container count
        ' is given.
        mgWHOper.LoadRecord(WHOper.LotMasterID, True)
        r = mgWHOper.DS.Tables("WarehouseOperations").NewRow
        r("Qty") = WHOper.Qty
        r("OperationCode") = WHOper.OperCode
        r("SourceID") = WHOper.SourceID
        r("Status") = WHOper.Status
        r("Notes") = WHOper.Notes
        ' An explicit ContainerQty wins. Otherwise it is derived from the lot's QtyPerContainer,
        ' rounded up on the absolute quantity. For example, Qty -25 with 10 per container gives
        ' Ceiling(2.5) = 3. If neither is above its small threshold, the column is left unset.
        If WHOper.ContainerQty > 0.0000001 Then
            r("ContainerQty") = WHOper.ContainerQty
        ElseIf mgWHOper.DS.SafeGet("LotMaster", "QtyPerContainer", 0) > 0.00001 Then
            r("ContainerQty") = Math.Ceiling(Math.Abs(WHOper.Qty) / mgWHOper.DS.SafeGet("LotMaster", "QtyPerContainer", 0))
        End If
        If WHOper.ContainerID > 0 Then
            r("ContainerID") = WHOper.ContainerID
        End If
        If WHOper.TechOrderID > 0 Then
            r("TechOrderID") = WHOper.TechOrderID
        End If
        If WHOper.ScrapStDetlID > 0 Then
            r("ScrapStatementDetailID") = WHOper.ScrapStDetlID
        End If
        If WHOper.OperDate <> Nothing Then
            r("Date") = WHOper.OperDate
        End If
        If ExternalFunc.afABS(WHOper.NetWeightSignQty) > 0.0000001 Then
            r("NetWeightSignQty") = WHOper.NetWeightSignQty
        End If
        If WHOper.SimpleMfgOrderID > 0 Then
            r("SimpleMfgOrderID") = WHOper.SimpleMfgOrderID
        End If
        ' ReceiptToReleaseID is also guarded on the column existing in the loaded table.
        If WHOper.ReceiptToReleaseID > 0 AndAlso r.Table.Columns.Contains("ReceiptToReleaseID") Then
            r("ReceiptToReleaseID") = WHOper.ReceiptToReleaseID
        End If
        If WHOper.WarehouseRequestDetailID > 0 Then
            r("WarehouseRequestDetailID") = WHOper.WarehouseRequestDetailID
        End If
        ' An operation created with Status "1" always records who changed the status and when. It
        ' defaults to the current user and the server date when ApprovedBy is 0 or ApprovedOn is
        ' unset. Any other status writes ApprovedBy as given, even 0.
        If WHOper.Status = "1" Then
            r("StatusChangedBy") = IIf(WHOper.ApprovedBy = 0, CommonRes.CurrentUser.EmployeeID, WHOper.ApprovedBy)
            r("StatusChangedDate") = IIf(WHOper.ApprovedOn = Nothing, CommonRes.GetServerDatePart(mgWHOper.DS.LocalSqlHelper), WHOper.ApprovedOn)
        Else
            r("StatusChangedBy") = WHOper.ApprovedBy
            If WHOper.ApprovedOn <> Nothing Then
                r("StatusChangedDate") = WHOper.ApprovedOn
            End If
        End If
        mgWHOper.DS.Tables("WarehouseOperations").Rows.Add(r)
        mgWHOper.Save()
        Return mgWHOper.DS
    End Function

    Public Shared Function CreateWHOperation(ByVal WHOper As WHOperation) As RKbaseDataSet
        Return CreateWHOperation(MSSqlHelper.GlobalMSSqlHelper, WHOper)
    End Function

    ''' <summary>
    ''' Builds a fresh manager for each call, so every operation is saved on its own.
    ''' </summary>
    Public Shared Function CreateWHOperation(ByVal sqlHelper As MSSqlHelper, ByVal WHOper As WHOperation) As RKbaseDataSet
        Dim mgWHOper As New RKbaseDSManager(sqlHelper)
        mgWHOper.Init("Warehouse", "LotMaster", New CommonCalcs)
        Return CreateWHOperation(WHOper, mgWHOper)
    End Function

    ''' <summary>
    ''' Moves a lot, or the given Qty of it (0 meaning the call passes 0 to ChangeStore), to another
    ''' warehouse. It notifies quality and the target warehouse's staff and returns the new
    ''' operation ID. Any exception is logged and -1 is returned instead.
    ''' </summary>
    Public Shared Function ChangeLotWarehouse(ByVal sqlHelper As MSSqlHelper, ByVal LotID As Integer, ByVal NewWHID As Integer, Optional ByVal NewLocation As String = "", Optional ByVal Qty As Double = 0) As Integer

        Dim WHOperID As Integer
        Dim msg$, str1$, parStr$
        Dim l As New Lot(LotID)
        Dim dtWHEmpl As New DataTable
        Dim dr As DataRow
        Dim IsApprovingEmp As Boolean = True

        Try

            ' IsApprovingEmp stays True unless the current user is one of the target warehouse's
            ' employees in charge. The value decides both the ChangeStore argument and whether
            ' those employees get a warning.
            sqlHelper.FillDataTable(dtWHEmpl, "SELECT EmployeeID FROM WHEmplInCharge WHERE WHMasterID=@PARAM0", False, NewWHID)
            For Each dr In dtWHEmpl.Rows
                If GetInt(dr("EmployeeID")) = CommonRes.CurrentUser.EmployeeID Then IsApprovingEmp = False
            Next

            If Qty = 0 Then
                WHOperID = l.ChangeStore(NewWHID, NewLocation, IsApprovingEmp, 0)
            Else
                WHOperID = l.ChangeStore(NewWHID, NewLocation, IsApprovingEmp, Qty)
            End If


            ' A blank lot status sends a View warning to the quality department with a text chosen
            ' by entity type. For any type outside the four cases, msg stays Nothing.
            If l.Status = "" Then
                Select Case l.EntityType
                    Case "Comp"
                        msg = "Изделие No " & l.EntityID & " е преместено в друг склад и чака одобрение."
                    Case "Matl", "Mats"
                        msg = "Материал No " & l.EntityID & " е преместен в друг склад и чака одобрение."
                    Case "Inst"
                        msg = "Инструмент No " & l.EntityID & " е преместен в друг склад и чака одобрение."
                    Case "MIns"
                        msg = "Мерител No " & l.EntityID & " е преместен в друг склад и чака одобрение."
                End Select

                WarningHelper.SendWarning(CommonDAL.WarningType.View, "LotMaster", "Warehouse", "LotMaster.LotMasterID", 0, CommonDAL.MainDepartments.QUALITY_DEPT, False, 0, msg, WHOperID)
            End If

            If IsApprovingEmp Then
                str1 = GetStr(sqlHelper.ExecuteScalar("SELECT WarehouseName FROM WarehouseMaster WHERE WarehouseMasterID=@PARAM0", NewWHID))
                parStr = "Чака одобрение операция по преместването в склад '" & str1 & "' за партида No " & l.LotNo
                ' Every employee in charge of the target warehouse gets an individual warning tied
                ' to the new operation ID.
                For Each dr In dtWHEmpl.Rows
                    WarningHelper.SendWarning(CommonDAL.WarningType.View, "LotMaster", "Warehouse", "LotMaster.LotMasterID", GetInt(dr("EmployeeID")), 0, True, 0, parStr, WHOperID)
                Next
            End If


            Return WHOperID
        Catch ex As Exception
            LogErr(ex)
            Return -1
        End Try
    End Function

    Public Shared Function CheckLotForReceiptChange(ByVal l As Lot, ByVal ReceiptID As Integer) As Boolean
        Return CheckLotForReceiptChange(MSSqlHelper.GlobalMSSqlHelper, l, ReceiptID)
    End Function
    ''' <summary>
    ''' Returns True when every operation on the lot is a receipt-type operation (Receipt,
    ''' InProcRecv, Manufac, WHRecv, Balance, DeptRecv) linked through SourceID to a
    ''' ReceiptToRelease row of this ReceiptID. One other operation makes the count positive and the
    ''' result False.
    ''' </summary>
    Public Shared Function CheckLotForReceiptChange(ByVal sqlHelper As MSSqlHelper, ByVal l As Lot, ByVal ReceiptID As Integer) As Boolean
        Dim qstr As String
        Dim rowsCount As Integer

        qstr = "SELECT count(*) FROM WarehouseOperations WHERE NOT WarehouseOperationID in (SELECT WarehouseOperationID FROM WarehouseOperations as who JOIN ReceiptToRelease as rr ON who.SourceID=rr.ReceiptToReleaseID and  who.OperationCode in ('Receipt' , 'InProcRecv', 'Manufac','WHRecv','Balance', 'DeptRecv') and rr.ReceiptID=@PARAM1 WHERE who.LotMasterID=@PARAM0) and LotMasterID=@PARAM0"
        rowsCount = GetInt(sqlHelper.ExecuteScalar(qstr, l.LotMasterID, ReceiptID))
        If rowsCount <= 0 Then
            CheckLotForReceiptChange = True
        Else
            CheckLotForReceiptChange = False
        End If
    End Function

    Public Shared Sub CloseLot(ByVal LotID As Integer, ByVal Tran As System.Data.SqlClient.SqlTransaction)
        CloseLot(MSSqlHelper.GlobalMSSqlHelper, LotID, Tran)
    End Sub
    ''' <summary>
    ''' Writes the lot's remaining quantity off with a Balance operation and sets Closed='1'. A lot
    ''' whose quantity rounds to 0 at 5 decimals, or that is already closed with '1', is left
    ''' untouched.
    ''' </summary>
    Public Shared Sub CloseLot(ByVal sqlHelper As MSSqlHelper, ByVal LotID As Integer, ByVal Tran As System.Data.SqlClient.SqlTransaction)
        Dim l As New Lot(sqlHelper, LotID)
        If ExternalFunc.afRound(l.Qty, 5) = 0 Or l.Closed = "1" Then Exit Sub

        ' d starts at DateTime.MinValue and ends as the latest date among the lot's Status '1'
        ' operations. It is used to date the closing operation.
        Dim op As WHOperation, d As DateTime
        For Each op In GetWHOperForLot(sqlHelper, LotID)
            If op.Status = "1" And op.OperDate > d Then d = op.OperDate
        Next
        op = New WHOperation(sqlHelper)
        ' Negating both the quantity and the net weight takes the lot's balance to zero.
        op.Qty = -l.Qty
        op.NetWeightSignQty = -l.NetWeightQty
        op.OperCode = "Balance"
        op.LotMasterID = LotID
        If d >= Nothing Then op.OperDate = d
        ' Tran is only tested for Nothing. When no outer transaction is given, this method begins,
        ' commits and rolls back its own transaction on sqlHelper.
        If Tran Is Nothing Then sqlHelper.BeginTransaction()
        l.UpdateStatus()

        Try
            CreateWHOperation(sqlHelper, op)
            sqlHelper.ExecuteNonQuery("update LotMaster set Closed='1' where LotMasterID=@PARAM0", LotID)
            If Tran Is Nothing Then sqlHelper.CommitTransaction()

        Catch ex As Exception
            ' With an outer transaction the error is rethrown so the caller decides on rollback.
            ' Otherwise the local transaction is rolled back and the message is shown to the user
            ' instead of propagating.
            If Tran IsNot Nothing Then Throw
            sqlHelper.RollbackTransaction()

            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "DraroVo")
        End Try
    End Sub

    Public Shared Sub CloseLot(ByVal LotID As Integer)
        CloseLot(MSSqlHelper.GlobalMSSqlHelper, LotID, Nothing)
    End Sub
    Public Shared Sub CloseLot(ByVal sqlHelper As MSSqlHelper, ByVal LotID As Integer)
        CloseLot(sqlHelper, LotID, Nothing)
    End Sub

    Public Shared Sub CloseLotByUser(ByVal LotID As Integer)
        CloseLotByUser(MSSqlHelper.GlobalMSSqlHelper, LotID)
    End Sub
    ''' <summary>
    ''' Like CloseLot but marks the lot Closed='2'. It runs without a transaction, without dating
    ''' the operation and without calling UpdateStatus.
    ''' </summary>
    Public Shared Sub CloseLotByUser(ByVal sqlHelper As MSSqlHelper, ByVal LotID As Integer)
        Dim l As New Lot(sqlHelper, LotID)
        If ExternalFunc.afRound(l.Qty, 5) = 0 Or l.Closed = "1" Then Exit Sub
        Dim op As WHOperation
        op = New WHOperation(sqlHelper)
        op.Qty = -l.Qty
        op.NetWeightSignQty = -l.NetWeightQty
        op.OperCode = "Balance"
        op.LotMasterID = LotID
        CreateWHOperation(sqlHelper, op)
        sqlHelper.ExecuteNonQuery("update LotMaster set Closed='2' where LotMasterID=@PARAM0", LotID)
    End Sub

    Public Shared Sub RejectQtyToDate(ByVal LotID As Integer, ByVal Qty As Double, ByVal NetWeightQty As Double, ToDate As DateTime, SourceID As String)
        RejectQtyToDate(MSSqlHelper.GlobalMSSqlHelper, LotID, Qty, NetWeightQty, ToDate, SourceID)
    End Sub
    ''' <summary>
    ''' Posts a Balance operation for just the given Qty and NetWeightQty, dated ToDate, then
    ''' refreshes the lot status. It uses the same guard on zero quantity and Closed='1' as
    ''' CloseLot.
    ''' </summary>
    Public Shared Sub RejectQtyToDate(ByVal sqlHelper As MSSqlHelper, ByVal LotID As Integer, ByVal Qty As Double, ByVal NetWeightQty As Double, ToDate As DateTime, SourceID As String)
        Dim l As New Lot(sqlHelper, LotID)
        If ExternalFunc.afRound(l.Qty, 5) = 0 Or l.Closed = "1" Then Exit Sub
        Dim op As WHOperation
        op = New WHOperation(sqlHelper)
        op.OperDate = ToDate
        op.Qty = -Qty
        op.NetWeightSignQty = -NetWeightQty
        op.OperCode = "Balance"
        op.LotMasterID = LotID
        ' An empty or missing SourceID leaves the source fields unset. Otherwise it must convert
        ' to Long: for example, "42" gives SourceID 42 and Notes "R42".
        If SourceID = Nothing Then
        Else
            op.SourceID = CLng(SourceID)
            op.Notes = "R" & SourceID
        End If
        CreateWHOperation(sqlHelper, op)
        l.UpdateStatus()
    End Sub

    Public Shared Function CreateInvOperFromWHOper(ByVal WHOper As WHOperation, ByVal OperCode$, ByVal DepartmentID As Integer, ByVal Source As Long, Optional ByVal OperStatus As String = "0", Optional SourceOperID As Integer = 0) As Integer
        Return CreateInvOperFromWHOper(MSSqlHelper.GlobalMSSqlHelper, WHOper, OperCode, DepartmentID, Source, OperStatus, SourceOperID)
    End Function
    Public Shared Function CreateInvOperFromWHOper(ByVal sqlHelper As MSSqlHelper, ByVal WHOper As WHOperation, ByVal OperCode$, ByVal DepartmentID As Integer, ByVal Source As Long, Optional ByVal OperStatus As String = "0", Optional SourceOperID As Integer = 0) As Integer
        Dim mgInvOper As New RKbaseDSManager(sqlHelper)
        Dim l As Lot = New Lot(sqlHelper, WHOper.LotMasterID)
        mgInvOper.Init("Manufacturing", "InventoryOperations", New CommonCalcs)
        mgInvOper.LoadRecord(0, True)
        mgInvOper.AddNew(False)

        mgInvOper.DS.SafeSet(l.EntityType, "InventoryOperations", "EntityType", 0)
        mgInvOper.DS.SafeSet(l.EntityID, "InventoryOperations", "EntityID", 0)
        mgInvOper.DS.SafeSet(l.UnitCode, "InventoryOperations", "UnitCode", 0)
        mgInvOper.DS.SafeSet(OperStatus, "InventoryOperations", "Status", 0)
        mgInvOper.DS.SafeSet(WHOper.OperDate, "InventoryOperations", "Date", 0)
        mgInvOper.DS.SafeSet(DepartmentID, "InventoryOperations", "DepartmentID", 0)
        mgInvOper.DS.SafeSet(OperCode, "InventoryOperations", "OperationCode", 0)
        mgInvOper.DS.SafeSet(WHOper.Qty, "InventoryOperations", "Qty", 0)
        ' Quality and SourceOperID are written only when positive, so zero means "not set".
        If l.Quality > 0 Then
            mgInvOper.DS.SafeSet(l.Quality, "InventoryOperations", "Quality", 0)
        End If
        mgInvOper.DS.SafeSet(Source, "InventoryOperations", "SourceID", 0)
        If SourceOperID > 0 Then
            mgInvOper.DS.SafeSet(SourceOperID, "InventoryOperations", "SourceOperID", 0)
        End If

        mgInvOper.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy", 0)
        mgInvOper.DS.SafeSet(True, "InventoryOperations", "AutoGenerated", 0)
        mgInvOper.DS.SafeSet(WHOper.LotMasterID, "InventoryOperations", "LotMasterID", 0)

        mgInvOper.Save()
        ' The ID is read after Save, so it reflects the saved row.
        CreateInvOperFromWHOper = CInt(mgInvOper.DS.SafeGet("InventoryOperations", "ID", 0))
    End Function


    Public Shared Function CreateInvOper(ByVal EntityID As String, ByVal EntityType As String, ByVal UnitCode As String, ByVal OperDate As DateTime, ByVal Qty As Double,
 ByVal OperCode$, ByVal DepartmentID As Integer, ByVal Source As Long, ByVal OperStatus As String, ByVal SourceOperID As Integer) As Integer
        Return CreateInvOper(MSSqlHelper.GlobalMSSqlHelper, EntityID, EntityType, UnitCode, OperDate, Qty, OperCode, DepartmentID, Source, OperStatus, SourceOperID)
    End Function

    Public Shared Function CreateInvOper(ByVal EntityID As String, ByVal EntityType As String, ByVal UnitCode As String, ByVal OperDate As DateTime, ByVal Qty As Double,
 ByVal OperCode$, ByVal DepartmentID As Integer, ByVal Source As Long, ByVal OperStatus As String, ByVal SourceOperID As Integer, ByVal Notes As String) As Integer
        Return CreateInvOper(MSSqlHelper.GlobalMSSqlHelper, EntityID, EntityType, UnitCode, OperDate, Qty, OperCode, DepartmentID, Source, OperStatus, SourceOperID, Notes)
    End Function

    Public Shared Function CreateInvOper(ByVal sqlHelper As MSSqlHelper, ByVal EntityID As String, ByVal EntityType As String, ByVal UnitCode As String, ByVal OperDate As DateTime, ByVal Qty As Double,
ByVal OperCode$, ByVal DepartmentID As Integer, ByVal Source As Long, ByVal OperStatus As String, ByVal SourceOperID As Integer) As Integer
        ' Forwards with Notes = Nothing.
        Return CreateInvOper(sqlHelper, EntityID, EntityType, UnitCode, OperDate, Qty, OperCode, DepartmentID, Source, OperStatus, SourceOperID, Nothing)
    End Function

    ''' <summary>
    ''' Same row as CreateInvOperFromWHOper, but every value comes from the arguments, with no lot
    ''' lookup and no Quality column.
    ''' </summary>
    Public Shared Function CreateInvOper(ByVal sqlHelper As MSSqlHelper, ByVal EntityID As String, ByVal EntityType As String, ByVal UnitCode As String, ByVal OperDate As DateTime, ByVal Qty As Double,
ByVal OperCode$, ByVal DepartmentID As Integer, ByVal Source As Long, ByVal OperStatus As String, ByVal SourceOperID As Integer, ByVal Notes As String) As Integer
        Dim mgInvOper As New RKbaseDSManager(sqlHelper)
        mgInvOper.Init("Manufacturing", "InventoryOperations", New CommonCalcs)
        mgInvOper.LoadRecord(0, True)
        mgInvOper.AddNew(False)

        mgInvOper.DS.SafeSet(EntityType, "InventoryOperations", "EntityType", 0)
        mgInvOper.DS.SafeSet(EntityID, "InventoryOperations", "EntityID", 0)
        mgInvOper.DS.SafeSet(UnitCode, "InventoryOperations", "UnitCode", 0)
        mgInvOper.DS.SafeSet(OperStatus, "InventoryOperations", "Status", 0)
        mgInvOper.DS.SafeSet(OperDate, "InventoryOperations", "Date", 0)
        mgInvOper.DS.SafeSet(DepartmentID, "InventoryOperations", "DepartmentID", 0)
        mgInvOper.DS.SafeSet(OperCode, "InventoryOperations", "OperationCode", 0)
        mgInvOper.DS.SafeSet(Qty, "InventoryOperations", "Qty", 0)
        mgInvOper.DS.SafeSet(Source, "InventoryOperations", "SourceID", 0)
        If SourceOperID > 0 Then
            mgInvOper.DS.SafeSet(SourceOperID, "InventoryOperations", "SourceOperID", 0)
        End If
        mgInvOper.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy", 0)

        mgInvOper.DS.SafeSet(True, "InventoryOperations", "AutoGenerated", 0)
        mgInvOper.DS.SafeSet(Notes, "InventoryOperations", "Notes", 0)

        mgInvOper.Save()
        CreateInvOper = CInt(mgInvOper.DS.SafeGet("InventoryOperations", "ID", 0))
    End Function


    Public Shared Function GetInvOperAvailableQty(ByVal InvOperID As Integer) As Double
        Return GetInvOperAvailableQty(MSSqlHelper.GlobalMSSqlHelper, InvOperID)
    End Function
    Public Shared Function GetInvOperAvailableQty(ByVal sqlHelper As MSSqlHelper, ByVal InvOperID As Integer) As Double
        ' Asks the database function with 0 as its second argument. GetInvOperAvailableQty2 calls
        ' the ...2 variant instead, and the CurrOperID overload passes that ID in place of the 0.
        Dim q$ = "select exact.fGetInvOperAvailableQty(@PARAM0,0)"
        Return CommonRes.GetDbl(sqlHelper.ExecuteScalar(q, InvOperID))
    End Function

    Public Shared Function GetInvOperAvailableQty2(ByVal InvOperID As Integer) As Double
        Return GetInvOperAvailableQty2(MSSqlHelper.GlobalMSSqlHelper, InvOperID)
    End Function
    Public Shared Function GetInvOperAvailableQty2(ByVal sqlHelper As MSSqlHelper, ByVal InvOperID As Integer) As Double
        Dim q$ = "select exact.fGetInvOperAvailableQty2(@PARAM0,0)"
        Return CommonRes.GetDbl(sqlHelper.ExecuteScalar(q, InvOperID))
    End Function

    Public Shared Function GetInvOperAvailableQty(ByVal InvOperID As Integer, ByVal CurrOperID As Integer) As Double
        Return GetInvOperAvailableQty(MSSqlHelper.GlobalMSSqlHelper, InvOperID, CurrOperID)
    End Function
    Public Shared Function GetInvOperAvailableQty(ByVal sqlHelper As MSSqlHelper, ByVal InvOperID As Integer, ByVal CurrOperID As Integer) As Double
        Dim q$ = "select exact.fGetInvOperAvailableQty2(@PARAM0,@PARAM1)"
        Return CommonRes.GetDbl(sqlHelper.ExecuteScalar(q, InvOperID, CurrOperID))
    End Function


    Public Shared Function GetInvOperAvailableQty(ByVal sqlHelper As MSSqlHelper, ByVal InvOperID As Integer, ByVal CurrDate As DateTime) As Double
        Dim q$ = "select exact.fGetInvOperAvailQtyByDate(@PARAM0,@PARAM1,0)"
        ' The arguments are bound in the order CurrDate, InvOperID, so the date fills @PARAM0 and
        ' the operation ID fills @PARAM1.
        Return CommonRes.GetDbl(sqlHelper.ExecuteScalar(q, CurrDate, InvOperID))
    End Function

    Public Shared Function GetInvOperAvailableQty(ByVal InvOperID As Integer, ByVal CurrDate As DateTime) As Double
        Return GetInvOperAvailableQty(MSSqlHelper.GlobalMSSqlHelper, InvOperID, CurrDate)
    End Function

    Public Shared Sub SetInvOperClosedStatus(ByVal InvOperID As Integer)
        SetInvOperClosedStatus(MSSqlHelper.GlobalMSSqlHelper, InvOperID)
    End Sub
    ''' <summary>
    ''' Sets Closed to 1 when the available quantity from the ...2 function is below 0.00001,
    ''' including negative values. Otherwise it sets Closed to 0. For example, 0.000005 closes the
    ''' operation, while 0.0001 reopens it.
    ''' </summary>
    Public Shared Sub SetInvOperClosedStatus(ByVal sqlHelper As MSSqlHelper, ByVal InvOperID As Integer)
        Dim q As String, d As Double

        q = "update InventoryOperations set Closed=@PARAM1 where [ID]=@PARAM0"
        d = GetInvOperAvailableQty2(sqlHelper, InvOperID)
        If d < 0.00001 Then
            sqlHelper.ExecuteNonQuery(q, InvOperID, 1)
        Else
            sqlHelper.ExecuteNonQuery(q, InvOperID, 0)
        End If
    End Sub

End Class
