' Posts a warehouse request held in an RKbaseDataSet. It first maps the header type to a warehouse
' operation code. It then walks each non-deleted detail row and books stock-out operations, either
' against the lot named on the row or by drawing the requested quantity from available lots in
' priority order. Requests into a department with inventory control also create inventory
' operations and notify the department's responsible employees. Transfers create a matching lot in
' the destination warehouse, with a receiving operation and warnings, and the sales order releases
' and packing notes the request touches get their status refreshed. Option Compare Text makes the
' code-letter and setting string comparisons case-insensitive.
Option Compare Text

Imports System.Data.SqlClient
Imports RKbaseCommon
Imports RKbaseControlLib

Partial Public Class AlrenorCommon
    Inherits TelrariaCommon

    ''' <summary>
    ''' Returns True once every detail row has been booked. Failures, including running out of
    ''' stock, surface as exceptions rather than as False, so callers must handle them to undo
    ''' partial postings.
    ''' </summary>
    Public Function WHRequestPost(ByVal ds As RKbaseDataSet) As Boolean
        Try


            Dim dt As New DataTable, adapter = New SqlClient.SqlDataAdapter, dr As DataRow, dr1 As DataRow, sqlstr As String
            Dim amount As Double, qty As Integer, newLotMasterID As Integer
            Dim invOperID As Integer, adt As DataTable, sOper As String, sMessage As String
            Dim sWarMes As String
            Dim newLM As Lot
            Dim singleLotNo As Boolean = True
            Dim singleLotMasterID As Integer
            Dim singleMultipleQty As Double
            Dim lmSingle As Lot

            Dim drMgr As New RKbaseDSManager(mConn, mTrans)
            drMgr.Init("Warehouse", "WarehouseOperations", ds.CommonCalcs)
            drMgr.LoadRecord(0)
            Dim cmd As SqlCommand
            cmd = New SqlCommand("", mConn, mTrans)

            Dim WHOper As WHOperation
            Dim oper As String
            If ds.SafeGet("WarehouseRequestHeader", "Type") = "R" Then
                oper = "WHRequest"
            ElseIf ds.SafeGet("WarehouseRequestHeader", "Type") = "S" Then
                If ds.SafeGet("WarehouseRequestHeader", "ShippingListType") = "S" Then
                    oper = "SalesReq"
                ElseIf ds.SafeGet("WarehouseRequestHeader", "ShippingListType") = "C" Then
                    oper = "InProcSent"
                ElseIf ds.SafeGet("WarehouseRequestHeader", "ShippingListType") = "R" Then
                    oper = "Claim"
                Else
                    oper = "Ship"
                End If
            ElseIf ds.SafeGet("WarehouseRequestHeader", "Type") = "T" Then
                oper = "WHSent"
            ElseIf ds.SafeGet("WarehouseRequestHeader", "Type") = "I" Then
                oper = "Ship"
            End If

            If ds.SafeGet("WarehouseRequestHeader", "PackingNoteHeaderID") <> Nothing Then
                UpdatePackingNoteStatus(Nothing, ds.SafeGet("WarehouseRequestHeader", "PackingNoteHeaderID"))
            End If

            Dim needApproval As Boolean
            ' needApproval is reset for each detail row, so a repair flag on one row does not
            ' carry into the next.
            For Each dr In ds.Tables("WarehouseRequestDetail").Rows
                needApproval = False
                If dr.RowState <> DataRowState.Deleted Then
                    ' Rows coming from a sales order release get that release's status
                    ' recalculated before any stock is moved.
                    If ds.SafeGet("SalesOrderReleaseID", dr) <> Nothing Then 'sales order release
                        CommonDAL.UpdateSORelStatus(ds.SafeGet("SalesOrderReleaseID", dr))
                        If ds.SafeGet("WarehouseRequestHeader", "PackingNoteHeaderID") = Nothing Then
                            UpdatePackingNoteStatus(ds.SafeGet("SalesOrderReleaseID", dr), 0)
                        End If
                    End If
                    ' A row that names a lot books the whole requested quantity against that lot
                    ' in one operation. The multiple-lot branch below instead searches for stock
                    ' itself.
                    If ds.SafeGet("LotMasterID", dr) <> Nothing Then 'single lot        
                        singleMultipleQty = CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.fGetLotQty(@PARAM0)", ds.SafeGet("LotMasterID", dr)))
                        singleLotNo = True
                        singleLotMasterID = ds.SafeGet("LotMasterID", dr)

                        WHOper = New WHOperation
                        WHOper.Qty = ds.SafeGet("Qty", dr)
                        WHOper.ContainerQty = ds.SafeGet("ContainerQty", dr)
                        WHOper.LotMasterID = ds.SafeGet("LotMasterID", dr)
                        WHOper.OperCode = oper
                        WHOper.Status = "1"
                        WHOper.OperDate = ds.SafeGet("WarehouseRequestHeader", "Date")
                        WHOper.SourceID = ds.SafeGet("WarehouseRequestDetailID", dr)
                        WHOper.ApprovedBy = ds.SafeGet("WarehouseRequestHeader", "GivenBy")
                        WHOper.ApprovedOn = ds.SafeGet("WarehouseRequestHeader", "Date")
                        WHOper.TechOrderID = ds.SafeGet("TechOrderID", dr)
                        WHOper.Notes = ds.SafeGet("Notes", dr)
                        LotHelper.CreateWHOperation(WHOper)

                        'create InventoryOperation
                        If oper = "WHRequest" And ds.SafeGet("WarehouseRequestHeader", "DepartmentID") <> Nothing And ds.SafeGet("Departments", "HasInventoryControl") Then
                            ' Repair rows (a MachineMasterID is present) or the DontApprInvOper
                            ' setting mark the operation as needing approval.
                            If CommonRes.GetStr(dr("MachineMasterID")) <> Nothing OrElse CommonRes.SettingBool("DontApprInvOper") Then 'Operations for repair
                                needApproval = True
                            End If
                            ' Status "1" is used when needApproval is set, when the giver is a
                            ' responsible employee of the department, or for list type M.
                            ' Otherwise the InvOpersDefStatus setting applies, defaulting to "0".
                            If needApproval Or _
                                 CommonDAL.IsEmployeeMOL(ds.SafeGet("WarehouseRequestHeader", "DepartmentID"), ds.SafeGet("WarehouseRequestHeader", "GivenBy")) Or _
                                 ds.SafeGet("WarehouseRequestHeader", "ShippingListType") = "M" Then
                                sOper = "1"
                            Else
                                sOper = CommonRes.SettingStr("InvOpersDefStatus", "0")
                            End If
                            ' Creates the department's receiving inventory operation, linked to
                            ' the detail row ID. Its ID is kept as the parent for a repair
                            ' operation and as the warning target.
                            invOperID = LotHelper.CreateInvOperFromWHOper(ds.LocalSqlHelper, WHOper, "WHRecv", ds.SafeGet("WarehouseRequestHeader", "DepartmentID"), CommonRes.GetLong(dr("WarehouseRequestDetailID")), sOper, 0)
                            ' For repair rows, a RepairUsed operation is chained to the receiving
                            ' one through invOperID, and the receiving operation is then closed.
                            If CommonRes.GetStr(dr("MachineMasterID")) <> Nothing Then
                                LotHelper.CreateInvOperFromWHOper(ds.LocalSqlHelper, WHOper, "RepairUsed", ds.SafeGet("WarehouseRequestHeader", "DepartmentID"), CommonRes.GetLong(dr("WarehouseRequestDetailID")), sOper, invOperID)
                                'set invoper status
                                LotHelper.SetInvOperClosedStatus(invOperID)
                            End If
                            'calc material consumption
                            If ds.SafeGet("WarehouseRequestHeader", "ShippingListType") = "M" Then
                                ' List type M triggers a recalculation of material consumption for
                                ' the request date.
                                CalcMaterialConsumForDay(ds.SafeGet("WarehouseRequestHeader", "Date"))
                            End If

                            sMessage = My.Resources.CustCommon.strOper & invOperID.ToString & My.Resources.CustCommon.strForReceiving & ds.SafeGet("EntityID", dr) & My.Resources.CustCommon.strWaitingAppr2

                            adt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select * from DepartmentMOL where DepartmentID=@PARAM0", False, _
                                                            ds.SafeGet("WarehouseRequestHeader", "DepartmentID"))
                            ' Each responsible employee of the department gets a View warning
                            ' pointing at the new inventory operation. This only happens when the
                            ' DeptMOLInventoryNotification setting is on and the operation was not
                            ' created with status "1".
                            For Each dr1 In adt.Rows
                                If CommonRes.SettingBool("DeptMOLInventoryNotification") AndAlso sOper <> "1" Then
                                    WarningHelper.SendWarning(CommonDAL.WarningType.View, "InventoryOperations", _
                                                                "Manufacturing", "InventoryOperations.ID", _
                                                                CommonRes.GetInt(dr1("EmployeeNo")), 0, False, _
                                                                0, sMessage, {invOperID})
                                End If
                            Next
                        End If
                    Else 'multiple lot   
                        ' qty here is the index of the next candidate lot and ends as the count of
                        ' lots used. dt is reused across rows, so it and dr1 are reset.
                        qty = 0
                        dr1 = Nothing
                        dt.Rows.Clear()
                        amount = ExternalFunc.afRound(ds.SafeGet("Qty", dr), 5)
                        ' Candidate lots must share the header's warehouse and the row's entity.
                        ' They must also have positive quantity, be open, and carry one of the
                        ' listed quality-control statuses.
                        sqlstr = "SELECT * FROM vLotMasterByDate WHERE WarehouseMasterID=@PARAM0 and EntityType=@PARAM1 " &
                            " and EntityID=@PARAM2 and " & _
                            " Qty>0 and isnull(Closed,0)=0 and " & _
                            " OTKStatus IN('APPROVED','DONOTAPPR','APPRCIRC')"
                        ' In-process sending only draws from lots that are currently in process.
                        If oper = "InProcSent" Then
                            sqlstr = sqlstr & " and LotStatus='InProc' and IsInProc>0"
                        End If
                        ' With a requested quality, lots of equal or lower quality value, or with
                        ' no quality, qualify. @PARAM3 is always passed and is simply unused when
                        ' no quality is given.
                        If ds.SafeGet("Quality", dr) <> Nothing Then
                            sqlstr = sqlstr & " and (Quality<=@PARAM3 or Quality is null) "
                        End If
                        ' FIFO, the default when the setting is empty, consumes the oldest lots
                        ' first. SMF consumes the smallest quantities first. Any other value
                        ' leaves the rows unordered.
                        If CommonRes.SettingStr("WhOperLotPriority", "FIFO") = "FIFO" Then
                            sqlstr = sqlstr & " ORDER BY LotDate"
                        ElseIf CommonRes.SettingStr("WhOperLotPriority") = "SMF" Then
                            sqlstr = sqlstr & " ORDER BY Qty"
                        End If

                        MSSqlHelper.GlobalMSSqlHelper.FillDataTable( _
                                dt, _
                                sqlstr, False, _
                                ds.SafeGet("WarehouseRequestHeader", "WarehouseMasterID"), _
                                ds.SafeGet("EntityType", dr), ds.SafeGet("EntityID", dr), ds.SafeGet("Quality", dr))

                        ' Lots are consumed in order until the amount is covered. If the list runs
                        ' out first, the exception aborts the whole posting, after the operations
                        ' already booked in this call.
                        Do While amount > 0
                            If qty >= dt.Rows.Count Then
                                Throw New Exception("Недостатъчна наличност!")
                            End If

                            dr1 = dt.Rows(qty)
                            WHOper = New WHOperation
                            ' Each operation takes the smaller of the remaining amount and the
                            ' lot's quantity. For example, a request of 12.5 over lots of 5 and 10
                            ' books 5 and then 7.5.
                            WHOper.Qty = IIf(amount < CommonRes.GetDbl(dr1("Qty")), amount, CommonRes.GetDbl(dr1("Qty")))
                            WHOper.LotMasterID = CommonRes.GetInt(dr1("LotMasterID"))
                            WHOper.OperCode = oper
                            WHOper.Status = "1"
                            WHOper.OperDate = ds.SafeGet("WarehouseRequestHeader", "Date")
                            WHOper.SourceID = ds.SafeGet("WarehouseRequestDetailID", dr)
                            WHOper.ApprovedBy = ds.SafeGet("WarehouseRequestHeader", "GivenBy")
                            WHOper.ApprovedOn = ds.SafeGet("WarehouseRequestHeader", "Date")
                            WHOper.Notes = ds.SafeGet("Notes", dr)

                            LotHelper.CreateWHOperation(WHOper)
                            'create new inventory operation
                            If oper = "WHRequest" And ds.SafeGet("WarehouseRequestHeader", "DepartmentID") <> Nothing And ds.SafeGet("Departments", "HasInventoryControl") Then
                                If CommonRes.GetStr(dr("MachineMasterID")) <> Nothing OrElse CommonRes.SettingBool("DontApprInvOper") Then 'Operations for repair
                                    needApproval = True
                                End If
                                If needApproval Or _
                                 CommonDAL.IsEmployeeMOL(ds.SafeGet("WarehouseRequestHeader", "DepartmentID"), ds.SafeGet("WarehouseRequestHeader", "GivenBy")) Then
                                    sOper = "1"
                                Else
                                    sOper = "0"
                                End If
                                If CommonRes.SettingBool("AutoConfirmInventoryOperations") Then
                                    sOper = "1"
                                End If
                                invOperID = LotHelper.CreateInvOperFromWHOper(ds.LocalSqlHelper, WHOper, "WHRecv", ds.SafeGet("WarehouseRequestHeader", "DepartmentID"), CommonRes.GetLong(dr("WarehouseRequestDetailID")), sOper, 0)
                                If CommonRes.GetStr(dr("MachineMasterID")) <> Nothing Then
                                    LotHelper.CreateInvOperFromWHOper(ds.LocalSqlHelper, WHOper, "RepairUsed", ds.SafeGet("WarehouseRequestHeader", "DepartmentID"), CommonRes.GetLong(dr("WarehouseRequestDetailID")), sOper, invOperID)
                                    'set invoper status
                                    LotHelper.SetInvOperClosedStatus(invOperID)
                                End If
                                sMessage = My.Resources.CustCommon.strOper & invOperID.ToString & My.Resources.CustCommon.strForReceiving & ds.SafeGet("EntityID", dr) & My.Resources.CustCommon.strWaitingAppr2

                                adt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select * from DepartmentMOL where DepartmentID=@PARAM0", False, _
                                                                ds.SafeGet("WarehouseRequestHeader", "DepartmentID"))
                                For Each drMOL As DataRow In adt.Rows
                                    If CommonRes.SettingBool("DeptMOLInventoryNotification") And sOper <> "1" Then
                                        WarningHelper.SendWarning(CommonDAL.WarningType.View, "InventoryOperations", _
                                                                    "Manufacturing", "InventoryOperations.ID", _
                                                                    CommonRes.GetInt(drMOL("EmployeeNo")), 0, False, _
                                                                    0, sMessage, {invOperID})
                                    End If
                                Next
                            End If
                            ' An amount smaller than the lot's quantity finishes the loop.
                            ' Otherwise the lot's quantity is subtracted. In the example, 12.5
                            ' minus 5 leaves 7.5, then 7.5 < 10 gives 0. An exact match also gives
                            ' 0.
                            amount = IIf(ExternalFunc.afRound(amount, 5) < ExternalFunc.afRound(CommonRes.GetDbl(dr1("Qty")), 5), 0, ExternalFunc.afRound(amount - CommonRes.GetDbl(dr1("Qty")), 5))
                            qty = qty + 1
                        Loop
                        ' A row satisfied from exactly one lot is treated like a single-lot row
                        ' for the transfer below. With several lots, the transfer copies
                        ' attributes from dr1, the last lot used.
                        If qty = 1 Then
                            singleLotNo = True
                            singleMultipleQty = CommonRes.GetDbl(dr1("Qty"))
                            singleLotMasterID = CommonRes.GetInt(dr1("LotMasterID"))
                        Else
                            singleLotNo = False
                        End If
                    End If
                    ' Transfers create a receiving lot in the destination warehouse. If the
                    ' multiple-lot loop never ran (amount not positive), dr1 stays Nothing and
                    ' singleLotNo is False, so no lot is created.
                    If ds.SafeGet("WarehouseRequestHeader", "Type") = "T" AndAlso (singleLotNo OrElse dr1 IsNot Nothing) Then
                        ' The new lot inherits lot number, status, approval, quality,
                        ' incompatibility and manufacturing lot from the source lot.
                        newLM = New Lot
                        If singleLotNo Then
                            lmSingle = New Lot(singleLotMasterID)
                            newLM.LotNo = CType(lmSingle, Lot).LotNo
                            newLM.Status = CType(lmSingle, Lot).Status
                            newLM.ApprovedBy = CType(lmSingle, Lot).ApprovedBy
                            newLM.ApprovedOn = CType(lmSingle, Lot).ApprovedOn
                            newLM.Quality = CType(lmSingle, Lot).Quality
                            newLM.IncompatibilityID = CType(lmSingle, Lot).IncompatibilityID
                            newLM.MfgLotID = CType(lmSingle, Lot).MfgLotID
                        Else
                            lmSingle = New Lot(CommonRes.GetInt(dr1("LotMasterID")))
                            newLM.LotNo = CType(lmSingle, Lot).LotNo
                            newLM.Status = CType(lmSingle, Lot).Status
                            newLM.ApprovedBy = CType(lmSingle, Lot).ApprovedBy
                            newLM.ApprovedOn = CType(lmSingle, Lot).ApprovedOn
                            newLM.Quality = CType(lmSingle, Lot).Quality
                            newLM.IncompatibilityID = CType(lmSingle, Lot).IncompatibilityID
                            newLM.MfgLotID = CType(lmSingle, Lot).MfgLotID
                        End If
                        ' The new lot starts open with no location, in the header's destination
                        ' warehouse (0 if missing), for the row's entity.
                        newLM.Closed = 0
                        newLM.Location = Nothing
                        newLM.WHMasterID = CType(ds.SafeGet("WarehouseRequestHeader", "NewWarehouseMasterID", 0), Integer)
                        newLM.EntityType = CType(CommonRes.GetStr(dr("EntityType")), String)
                        newLM.EntityID = CType(CommonRes.GetStr(dr("EntityID")), String)
                        ' CreateLot returns a dataset, and the new ID is read from its LotMaster
                        ' table, falling back to 0.
                        newLotMasterID = CType(LotHelper.CreateLot(newLM, True).SafeGet("LotMaster", "LotMasterID", 0), Integer)

                        ' The receiving operation covers the row's full quantity, even when it was
                        ' drawn from several source lots.
                        WHOper = New WHOperation
                        WHOper.Qty = ds.SafeGet("Qty", dr)
                        WHOper.LotMasterID = newLotMasterID
                        WHOper.OperCode = "WHRecv"
                        ' It is auto-approved only when the requester is the current user.
                        ' Otherwise it waits, with the requester as the approver.
                        WHOper.Status = IIf(ds.SafeGet("WarehouseRequestHeader", "RequestFrom") = CommonRes.CurrentUser.EmployeeID, "1", "0")
                        WHOper.OperDate = ds.SafeGet("WarehouseRequestHeader", "Date")
                        WHOper.SourceID = ds.SafeGet("WarehouseRequestDetailID", dr)
                        WHOper.ApprovedBy = ds.SafeGet("WarehouseRequestHeader", "RequestFrom")
                        WHOper.ApprovedOn = Nothing
                        WHOper.Notes = ds.SafeGet("Notes", dr)
                        LotHelper.CreateWHOperation(WHOper)

                        ' sPart gets an entity-type label for the message. Entity types other than
                        ' the four listed leave it empty.
                        If ds.SafeGet("WarehouseRequestHeader", "RequestFrom") <> CommonRes.CurrentUser.EmployeeID Then
                            Dim sPart As String
                            Select Case CType(newLM, Lot).EntityType
                                Case "Comp"
                                    sPart = "изделие"
                                Case "Matl", "Mats"
                                    sPart = "материал"
                                Case "Inst"
                                    sPart = "инструмент"
                                Case "MIns"
                                    sPart = "мерител"
                            End Select
                            sWarMes = Nothing
                            ' If the lot has a manufacturing lot, its sales order text is appended
                            ' to the warning.
                            If CType(newLM, Lot).MfgLotID <> Nothing Then
                                sWarMes = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fMfgLotSOStr(@PARAM0)", CType(newLM, Lot).MfgLotID)
                            End If
                            If WHOper.Status <> "1" Then
                                sMessage = My.Resources.CustCommon.strWaitingAppr3 & ds.SafeGet("WarehouseMaster", "WarehouseName") & My.Resources.CustCommon.strFor & sPart & " # " & CType(newLM, Lot).EntityID & IIf(sWarMes <> Nothing, ", кл. поръчка " & sWarMes, "") & My.Resources.CustCommon.strBlank
                                WarningHelper.SendWarning(CommonDAL.WarningType.View, "LotMaster", _
                                                           "Warehouse", "LotMaster.LotMasterID", ds.SafeGet("WarehouseRequestHeader", "RequestFrom"), 0, True, _
                                                           0, sMessage, {newLotMasterID})
                            End If
                        End If
                        Dim sPart1 As String
                        ' A lot copied without a status is reported to the quality department as a
                        ' whole (employee 0) with an entity-specific moved-item message.
                        If CType(newLM, Lot).Status = Nothing Then
                            Select Case CType(newLM, Lot).EntityType
                                Case "Comp"
                                    sPart1 = My.Resources.CustCommon.strCompID & CType(newLM, Lot).EntityID & My.Resources.CustCommon.strIsMoved
                                Case "Matl", "Mats"
                                    sPart1 = My.Resources.CustCommon.strMatlID & CType(newLM, Lot).EntityID & My.Resources.CustCommon.strIsMoved2
                                Case "Inst"
                                    sPart1 = My.Resources.CustCommon.strInstrID & CType(newLM, Lot).EntityID & My.Resources.CustCommon.strIsMoved2
                                Case "MIns"
                                    sPart1 = My.Resources.CustCommon.strGaugeUD & CType(newLM, Lot).EntityID & My.Resources.CustCommon.strIsMoved2
                            End Select

                            WarningHelper.SendWarning(CommonDAL.WarningType.View, "LotMaster", _
                                                      "Warehouse", "LotMaster.LotMasterID", 0, CommonDAL.MainDepartments.QUALITY_DEPT, False, _
                                                      0, sPart1, {newLotMasterID})
                        End If
                    End If
                End If
            Next
            Return True
        Catch ex As SqlException
            Throw ex
        End Try
    End Function
End Class
