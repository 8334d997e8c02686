' Posts a warehouse request: it turns each live detail row of the request dataset into warehouse
' lot operations, and for internal transfers it also creates a receiving lot in the target
' warehouse. The header's Type and ShippingListType choose one operation code for the whole
' request. Each row then takes one of three paths: an explicitly chosen lot, automatic allocation
' across available lots, or allocation against a sales order release. Inventory operations,
' approval warnings and status updates follow. Option Compare Text makes every string "=" below
' case-insensitive, so "r" matches "R" and "comp" matches "Comp".
Option Compare Text

Imports System.Data.SqlClient
Imports RKbaseCommon

Partial Public Class TelrariaCommon
    ''' <summary>
    ''' Returns True once every row is posted. It returns False when a row's quantity cannot be
    ''' covered by lots, and only the unfinished-manufacturing case fills errMsg. Work done for
    ''' earlier rows is not undone here; it runs inside whatever transaction mConn/mTrans carry.
    ''' </summary>
    Public Function WHRequestPost(ByVal ds As RKbaseDataSet, Optional ByRef errMsg As String = "") As Boolean
        Dim str As String
        Dim cmd As SqlCommand
        Dim dtLots As New DataTable
        Dim daLots As New SqlDataAdapter
        Dim dr, drLot As DataRow
        Dim defStatus As String
        Dim strQC As String


        Try
            Dim dsMgr As New RKbaseDSManager(mConn, mTrans)
            dsMgr.Init("Warehouse", "WarehouseOperations", ds.CommonCalcs)
            dsMgr.LoadRecord(0, True)

            cmd = New SqlCommand("", mConn, mTrans)

            Dim OperCode As String
            If ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "R" Then
                OperCode = "WHRequest" 'материали за производство
            ElseIf ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "S" Then
                If ds.SafeGet("WarehouseRequestHeader", "ShippingListType", 0) = "S" Then
                    OperCode = "SalesReq" 'продукция за клиенти
                ElseIf ds.SafeGet("WarehouseRequestHeader", "ShippingListType", 0) = "C" Then
                    OperCode = "InProcSent" 'изпратени полуфабрикати
                ElseIf ds.SafeGet("WarehouseRequestHeader", "ShippingListType", 0) = "R" Then
                    OperCode = "Claim" 'връщане на рекламация от склад
                Else
                    OperCode = "Ship" 'няма изх-прехвърляне
                End If
            ElseIf ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "T" Then
                OperCode = "WHSent"
            ElseIf ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "I" Then
                OperCode = "Ship"
            End If


            ' The single-lot flag, quantity and ID stay set across detail rows. The
            ' internal-movement block uses them to decide whether the moved lot can keep its lot
            ' number.
            Dim IsSingleLot2 As Boolean = True
            Dim Type3SingleLotQty As Double
            Dim Type3SingleLotID As Integer
            For Each dr In ds.Tables("WarehouseRequestDetail").Rows
                Dim requireDeptApproval As Boolean = False
                ' Deleted rows are skipped because their current values can no longer be read.
                If dr.RowState = DataRowState.Deleted Then Continue For

                ' Path 1: the row names its lot, so one operation covers the whole row quantity.
                If ds.SafeGet("LotMasterID", dr) <> Nothing Then
                    Type3SingleLotQty = CommonRes.GetDbl(LocalSqlHelper.ExecuteScalar("SELECT exact.fGetLotQty(@PARAM0)", ds.SafeGet("LotMasterID", dr)))
                    IsSingleLot2 = True
                    Type3SingleLotID = ds.SafeGet("LotMasterID", dr)


                    Dim oper As New WHOperation
                    oper.Qty = ds.SafeGet("Qty", dr)
                    oper.LotMasterID = ds.SafeGet("LotMasterID", dr)
                    oper.OperCode = OperCode
                    oper.Status = "1"
                    oper.OperDate = ds.SafeGet("WarehouseRequestHeader", "Date", 0)
                    oper.SourceID = ds.SafeGet("WarehouseRequestDetailID", dr)
                    oper.ApprovedBy = ds.SafeGet("WarehouseRequestHeader", "GivenBy", 0)
                    oper.ApprovedOn = ds.SafeGet("WarehouseRequestHeader", "Date", 0)
                    oper.TechOrderID = ds.SafeGet("TechOrderID", dr)
                    oper.Notes = ds.SafeGet("Notes", dr)
                    LotHelper.CreateWHOperation(oper)

                    ' Production requests for a department with inventory control also create a
                    ' department-side inventory operation.
                    If OperCode = "WHRequest" And ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0) <> Nothing And ds.SafeGet("Departments", "HasInventoryControl", 0) Then
                        ' A machine on the row or the DontApprInvOper setting forces status "1",
                        ' as does the giver being a MOL of the department. Otherwise the
                        ' InvOpersDefStatus setting decides, with "0" as its default.
                        If CommonRes.GetStr(dr("MachineMasterID")) <> Nothing OrElse CommonRes.SettingBool("DontApprInvOper") Then requireDeptApproval = True
                        If requireDeptApproval Or (CommonDAL.IsEmployeeMOL(ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0), ds.SafeGet("WarehouseRequestHeader", "GivenBy", 0))) Then
                            defStatus = "1"
                        Else
                            defStatus = CommonRes.SettingStr("InvOpersDefStatus", "0")
                        End If

                        ' Parent 0 makes this WHRecv operation top-level. Its returned ID is used
                        ' to link the RepairUsed operation and to address warnings.
                        Dim idOper As Integer = LotHelper.CreateInvOperFromWHOper(ds.LocalSqlHelper, oper, "WHRecv",
                            ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0),
                            CommonRes.GetLong(dr("WarehouseRequestDetailID")), defStatus, 0)
                        ' For machine repairs, the received material is also booked as used
                        ' against the WHRecv operation, and that operation is then closed.
                        If CommonRes.GetStr(dr("MachineMasterID")) <> Nothing Then
                            LotHelper.CreateInvOperFromWHOper(ds.LocalSqlHelper, oper, "RepairUsed",
                                ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0),
                                CommonRes.GetLong(dr("WarehouseRequestDetailID")), defStatus, idOper)
                            LotHelper.SetInvOperClosedStatus(idOper)
                        End If

                        Dim msg As String
                        msg = My.Resources.CustCommon.strOper & idOper.ToString & My.Resources.CustCommon.strForReceiving & ds.SafeGet("EntityID", dr) & My.Resources.CustCommon.strWaitingAppr2
                        Dim dtDeptMOL As DataTable = LocalSqlHelper.LoadDataTable("select * from DepartmentMOL where DepartmentID=@PARAM0", False, ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0))
                        For Each drDeptMOL As DataRow In dtDeptMOL.Rows
                            ' Each MOL of the department is warned only when the setting is on and
                            ' the operation still needs approval, meaning its status is not "1".
                            If CommonRes.SettingBool("DeptMOLInventoryNotification") AndAlso defStatus <> "1" Then WarningHelper.SendWarning(CommonDAL.WarningType.View, "InventoryOperations", "Manufacturing", "InventoryOperations.ID", CommonRes.GetInt(drDeptMOL("EmployeeNo")), 0, False, 0, msg, idOper)
                        Next
                    End If
                ElseIf (ds.SafeGet("SalesOrderReleaseID", dr) = Nothing OrElse ((ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "T"))) Then
                    Dim iLots As Integer = 0

                    ' dtLots is shared across rows, so lots loaded for an earlier row are cleared
                    ' first.
                    dtLots.Rows.Clear()

                    ' Rounding to 5 decimals keeps floating residue such as 1E-12 from looking
                    ' like quantity still to allocate.
                    Dim dQty As Double = afRound(ds.SafeGet("Qty", dr), 5)
                    ' Only open lots of this warehouse and entity with positive quantity and an
                    ' accepted quality-control status are candidates.
                    str = "SELECT * FROM vLotMasterByDate WHERE WarehouseMasterID=@PARAM0 and EntityType=@PARAM1  and EntityID=@PARAM2 and  Qty>0 and isnull(Closed,0)=0 and  OTKStatus IN('APPROVED','DONOTAPPR','APPRCIRC')"
                    If OperCode = "InProcSent" Then
                        str = str & " and LotStatus='InProc' and IsInProc>0"
                    End If
                    ' A requested quality admits lots of that quality or lower, plus lots with no
                    ' quality set.
                    If ds.SafeGet("Quality", dr) <> Nothing Then
                        str = str & " and (Quality<=@PARAM3 or Quality is null) "
                    End If

                    ' FIFO is the default and takes the oldest lots first. SMF takes the smallest
                    ' lots first. Any other value adds no ORDER BY, so lot order is left to the
                    ' database.
                    If CommonRes.SettingStr("WhOperLotPriority", "FIFO") = "FIFO" Then
                        str = str & " ORDER BY LotDate"
                    ElseIf CommonRes.SettingStr("WhOperLotPriority") = "SMF" Then
                        str = str & " ORDER BY Qty"
                    End If

                    ' Parameters bind by position to @PARAM0..@PARAM3. Quality is passed even when
                    ' the query does not use it.
                    LocalSqlHelper.FillDataTable(dtLots, str, False,
                                      ds.SafeGet("WarehouseRequestHeader", "WarehouseMasterID", 0), ds.SafeGet("EntityType", dr), ds.SafeGet("EntityID", dr), ds.SafeGet("Quality", dr))

                    drLot = Nothing
                    While dQty > 0 AndAlso iLots < dtLots.Rows.Count
                        drLot = dtLots.Rows(iLots)
                        ' A lot with unfinished manufacturing operations stops the whole posting
                        ' with a message naming that lot.
                        If CheckLotForMfgFinished(CommonRes.GetInt(drLot("LotMasterID"))) = False Then
                            errMsg = "Складова партида " & CommonRes.GetStr(drLot("LotNo")) & " има незавършени производствени операции и не може да бъде изписана!"
                            Return False
                        End If
                        Dim oper As New WHOperation
                        ' Each lot gives at most what it holds. For example, with 10 needed and
                        ' lots of 4 and 8, the operations take 4 and then 6.
                        oper.Qty = IIf(dQty < CommonRes.GetDbl(drLot("Qty")), dQty, CommonRes.GetDbl(drLot("Qty")))
                        oper.LotMasterID = CommonRes.GetInt(drLot("LotMasterID"))
                        oper.OperCode = OperCode
                        oper.Status = "1"
                        oper.OperDate = ds.SafeGet("WarehouseRequestHeader", "Date", 0)
                        oper.SourceID = ds.SafeGet("WarehouseRequestDetailID", dr)
                        oper.ApprovedBy = ds.SafeGet("WarehouseRequestHeader", "GivenBy", 0)
                        oper.ApprovedOn = ds.SafeGet("WarehouseRequestHeader", "Date", 0)
                        oper.Notes = ds.SafeGet("Notes", dr)
                        LotHelper.CreateWHOperation(oper)
                        If OperCode = "WHRequest" And ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0) <> Nothing And ds.SafeGet("Departments", "HasInventoryControl", 0) Then
                            If CommonRes.GetStr(dr("MachineMasterID")) <> Nothing OrElse CommonRes.SettingBool("DontApprInvOper") Then requireDeptApproval = True
                            If requireDeptApproval Or (CommonDAL.IsEmployeeMOL(ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0), ds.SafeGet("WarehouseRequestHeader", "GivenBy", 0))) Then
                                defStatus = "1"
                            Else
                                defStatus = "0"
                            End If
                            ' Unlike path 1, the base status here is "0". The
                            ' AutoConfirmInventoryOperations setting can raise it to "1"
                            ' regardless of approval rules.
                            If CommonRes.SettingBool("AutoConfirmInventoryOperations") Then defStatus = "1"

                            Dim idOper As Integer = LotHelper.CreateInvOperFromWHOper(ds.LocalSqlHelper, oper, "WHRecv",
                                ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0),
                                CommonRes.GetLong(dr("WarehouseRequestDetailID")), defStatus, 0)
                            If CommonRes.GetStr(dr("MachineMasterID")) <> Nothing Then
                                LotHelper.CreateInvOperFromWHOper(ds.LocalSqlHelper, oper, "RepairUsed",
                                    ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0),
                                    CommonRes.GetLong(dr("WarehouseRequestDetailID")), defStatus, idOper)
                                LotHelper.SetInvOperClosedStatus(idOper)
                            End If
                            Dim msg As String
                            msg = My.Resources.CustCommon.strOper & idOper.ToString & My.Resources.CustCommon.strForReceiving & ds.SafeGet("EntityID", dr) & My.Resources.CustCommon.strWaitingAppr2
                            Dim dtDeptMOL As DataTable = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select * from DepartmentMOL where DepartmentID=@PARAM0", False, ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0))
                            For Each drDeptMOL As DataRow In dtDeptMOL.Rows
                                If CommonRes.SettingBool("DeptMOLInventoryNotification") And defStatus <> "1" Then WarningHelper.SendWarning(CommonDAL.WarningType.View, "InventoryOperations", "Manufacturing", "InventoryOperations.ID", CommonRes.GetInt(drDeptMOL("EmployeeNo")), 0, False, 0, msg, idOper)
                            Next
                        End If


                        ' The remaining quantity becomes 0 once a lot covers it. Otherwise the lot
                        ' quantity is subtracted. Continuing the example, 10 becomes 6 after the
                        ' 4-lot and 0 after the 8-lot.
                        dQty = IIf(afRound(dQty, 5) < afRound((CommonRes.GetDbl(drLot("Qty"))), 5), 0, afRound(dQty - CommonRes.GetDbl(drLot("Qty")), 5))
                        iLots += 1
                    End While
                    ' Not enough lot quantity fails the posting without a message.
                    If afRound(dQty, 5) > 0 Then
                        Return False
                    End If
                    ' Exactly one lot used lets a transfer keep that lot's number, using its
                    ' pre-posting quantity. Zero lots, which happens when the row quantity was 0,
                    ' leaves drLot Nothing and the flag False, so no transfer lot is made.
                    If iLots = 1 Then
                        IsSingleLot2 = True
                        Type3SingleLotQty = CommonRes.GetDbl(drLot("Qty"))
                        Type3SingleLotID = CommonRes.GetInt(drLot("LotMasterID"))
                    Else
                        IsSingleLot2 = False
                    End If

                Else
                    'sales order release
                    'do once for each release
                    Dim releasedQty As Double = ds.SafeGet("Qty", dr)
                    ' Path 3, sales order release: lots come from the release's own allocation
                    ' function.
                    Dim iLots As Integer = 0
                    Dim soper As WHOperation
                    Dim listOPers As New List(Of WHOperation)
                    Dim qtyToDate As Double
                    listOPers.Clear()
                    If releasedQty > 0 Then
                        ' The small threshold drops lots whose remaining to-date quantity is only
                        ' rounding residue.
                        str = "select * from [exact].[fGetSOLots](@PARAM0,@PARAM1,@PARAM2,@PARAM3,@PARAM4) where QtyToDate>0.000001"
                        dtLots = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(str, False, dr("SalesOrderReleaseID"), dr("EntityType"), dr("EntityID"), ds.SafeGet("WarehouseRequestHeader", "WarehouseMasterID", 0), ds.SafeGet("WarehouseRequestHeader", "Date", 0))

                        While releasedQty > 0 And iLots < dtLots.Rows.Count

                            drLot = dtLots.Rows(iLots)
                            ' A lot can give no more than both its stock and its quantity
                            ' available to date.
                            qtyToDate = Math.Min(CommonRes.GetDbl(drLot("Qty")), (CommonRes.GetDbl(drLot("QtyToDate"))))
                            soper = New WHOperation
                            soper.Qty = IIf(releasedQty < qtyToDate, releasedQty, qtyToDate)
                            soper.LotMasterID = CommonRes.GetInt(drLot("LotMasterID"))
                            soper.OperCode = "SalesReq"
                            soper.OperDate = ds.SafeGet("WarehouseRequestHeader", "Date", 0)
                            soper.SourceID = ds.SafeGet("WarehouseRequestDetailID", dr)
                            soper.Status = "1"
                            listOPers.Add(soper)
                            releasedQty = IIf(afRound(releasedQty, 5) < afRound(qtyToDate, 5), 0, afRound(releasedQty - qtyToDate, 5))

                            iLots += 1
                        End While
                        If afRound(releasedQty, 5) > 0 Then
                            Return False
                        End If
                        For Each soper In listOPers
                            LotHelper.CreateWHOperation(soper)
                        Next
                    End If
                    ' The release status is refreshed even when the released quantity was 0 or
                    ' less and no operations were made.
                    CommonDAL.UpdateSORelStatus(CommonRes.GetStr(dr("SalesOrderReleaseID")))
                End If

                ' Internal movement: the consumed quantity is received into a new lot in the
                ' target warehouse.
                If ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "T" AndAlso (IsSingleLot2 OrElse drLot IsNot Nothing) Then 'Internal movement
                    Dim newLot As New Lot
                    Dim singleLot As Lot
                    If IsSingleLot2 Then
                        singleLot = New Lot(Type3SingleLotID)
                        ' The lot number carries over only when the whole single lot moves and the
                        ' number is not already used in the target warehouse. Otherwise a default
                        ' number is generated.
                        If (afRound(ds.SafeGet("Qty", dr), 5) = afRound(Type3SingleLotQty, 5) AndAlso Not (ChecLotNoExists(singleLot.LotNo, ds.SafeGet("WarehouseRequestHeader", "NewWarehouseMasterID", 0)))) Then
                            newLot.LotNo = singleLot.LotNo
                        Else
                            newLot.LotNo = CommonDAL.GetDefaultLotNo()
                        End If

                        newLot.ApprovedBy = singleLot.ApprovedBy
                        newLot.ApprovedOn = singleLot.ApprovedOn
                        newLot.Quality = singleLot.Quality
                        newLot.IncompatibilityID = singleLot.IncompatibilityID
                        newLot.MfgLotID = singleLot.MfgLotID
                        newLot.UnitCost = singleLot.UnitCost
                    Else
                        ' With several source lots, attributes are copied from the last lot
                        ' consumed, and a new lot number is always used.
                        singleLot = New Lot(CommonRes.GetInt(drLot("LotMasterID")))
                        newLot.LotNo = CommonDAL.GetDefaultLotNo()
                        newLot.ApprovedBy = singleLot.ApprovedBy
                        newLot.ApprovedOn = singleLot.ApprovedOn
                        newLot.Quality = singleLot.Quality
                        newLot.IncompatibilityID = singleLot.IncompatibilityID
                        newLot.MfgLotID = singleLot.MfgLotID
                        newLot.UnitCost = singleLot.UnitCost
                    End If

                    newLot.WHMasterID = ds.SafeGet("WarehouseRequestHeader", "NewWarehouseMasterID", 0)
                    ' The virtual check looks at the source lot's warehouse. Lots coming from a
                    ' virtual warehouse get DONOTAPPR when quality control is pending for the
                    ' entity, and otherwise get no status.
                    Dim isVirt As Boolean = CommonRes.GetBool(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select IsVirtual from WarehouseMaster where WarehouseMasterID=@PARAM0", singleLot.WHMasterID))
                    If isVirt Then
                        newLot.Status = IIf(CommonDAL.GetOTKStatus(CommonRes.GetStr(dr("EntityType")), CommonRes.GetStr(dr("EntityID")), newLot.WHMasterID) = CommonDAL.OTKStatus.WAIT, "DONOTAPPR", Nothing)
                    Else
                        newLot.Status = singleLot.Status
                    End If
                    newLot.Closed = 0
                    newLot.Location = Nothing
                    newLot.EntityType = CommonRes.GetStr(dr("EntityType"))
                    newLot.EntityID = CommonRes.GetStr(dr("EntityID"))

                    ' CreateLot returns a dataset, and the new ID is read from its first LotMaster
                    ' row.
                    Dim newLotMasterID As Integer = LotHelper.CreateLot(newLot, True).SafeGet("LotMaster", "LotMasterID", 0)
                    Dim newOper As New WHOperation
                    newOper.Qty = ds.SafeGet("Qty", dr)
                    newOper.LotMasterID = newLotMasterID
                    newOper.OperCode = "WHRecv"
                    ' The receipt is confirmed at once only when the requester is the current
                    ' user. Otherwise it stays "0" and the requester is warned below.
                    newOper.Status = IIf(ds.SafeGet("WarehouseRequestHeader", "RequestFrom", 0) = CommonRes.CurrentUser.EmployeeID, "1", "0")
                    newOper.OperDate = ds.SafeGet("WarehouseRequestHeader", "Date", 0)
                    newOper.SourceID = ds.SafeGet("WarehouseRequestDetailID", dr)
                    newOper.ApprovedBy = ds.SafeGet("WarehouseRequestHeader", "RequestFrom", 0)
                    newOper.ApprovedOn = Nothing
                    newOper.Notes = ds.SafeGet("Notes", dr)
                    LotHelper.CreateWHOperation(newOper)

                    Dim str3 As String
                    If ds.SafeGet("WarehouseRequestHeader", "RequestFrom", 0) <> CommonRes.CurrentUser.EmployeeID Then
                        ' These labels name the entity kind in the warning. Entity types not
                        ' listed leave str3 Nothing.
                        Select Case newLot.EntityType
                            Case "Comp"
                                str3 = "изделие"
                            Case "Matl", "Mats"
                                str3 = "материал"
                            Case "Inst"
                                str3 = "инструмент"
                            Case "MIns"
                                str3 = "мерител"
                        End Select
                        Dim sOrd As String = Nothing
                        ' A non-zero manufacturing lot lets the warning include the related
                        ' customer order string.
                        If newLot.MfgLotID <> 0L Then
                            sOrd = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fMfgLotSOStr(@PARAM0)", newLot.MfgLotID)
                        End If

                        If newOper.Status <> "1" Then
                            str = My.Resources.CustCommon.strWaitingAppr3 & ds.SafeGet("WarehouseMaster", "WarehouseName", 0) & My.Resources.CustCommon.strFor & str3 & " # " & newLot.EntityID & IIf(sOrd <> Nothing, ", кл. поръчка " & sOrd, "") & My.Resources.CustCommon.strBlank
                            WarningHelper.SendWarning(CommonDAL.WarningType.View, "LotMaster", "Warehouse", "LotMaster.LotMasterID", ds.SafeGet("WarehouseRequestHeader", "RequestFrom", 0), 0, True, 0, str, newLotMasterID)
                        End If
                    End If

                    ' A new lot with no status is reported to the quality control department for
                    ' inspection.
                    If newLot.Status = Nothing Then
                        Select Case newLot.EntityType
                            Case "Comp"
                                strQC = My.Resources.CustCommon.strCompID & newLot.EntityID & My.Resources.CustCommon.strIsMoved
                            Case "Matl", "Mats"
                                strQC = My.Resources.CustCommon.strMatlID & newLot.EntityID & My.Resources.CustCommon.strIsMoved2
                            Case "Inst"
                                strQC = My.Resources.CustCommon.strInstrID & newLot.EntityID & My.Resources.CustCommon.strIsMoved2
                            Case "MIns"
                                strQC = My.Resources.CustCommon.strGaugeUD & newLot.EntityID & My.Resources.CustCommon.strIsMoved2
                        End Select 'строка за отдел контрол на качеството
                        WarningHelper.SendWarning(CommonDAL.WarningType.View, "LotMaster", "Warehouse", "LotMaster.LotMasterID", 0, CommonDAL.MainDepartments.QUALITY_DEPT, False, 0, strQC, newLotMasterID)

                    End If
                End If
                ' Rows that come from a customer receiving protocol refresh that protocol's status
                ' after posting.
                If CommonRes.GetInt(dr("RecProtocolCustDetailID")) <> 0 Then SetRecProtocolCustomerStatus(CommonRes.GetInt(dr("RecProtocolCustomerID")))


            Next
            Return True
        Catch ex As SqlException
            Throw ex
        End Try


    End Function


End Class
