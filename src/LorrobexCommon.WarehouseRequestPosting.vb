' Posts a warehouse request held in an RKbaseDataSet, with a few small lot, operation and
' certificate helpers beside it. WHRequestPost maps the header type to an operation code and walks
' the detail lines. A line with a LotMasterID becomes one warehouse operation on that lot. A line
' without one is spread over matching lots in the source warehouse. For department requests it
' also creates inventory receipt operations and notifies department staff. Transfer requests (type
' T) then create a new lot in the target warehouse and a receipt operation. Option Compare Text
' makes every string = comparison below case-insensitive.
Option Compare Text

Imports CustCommon.Connections
Imports CDBProxy
Imports RKbaseCommon
Imports RKbaseControlLib
Imports System.Data.SqlClient

Partial Public Class LorrobexCommon

    ''' <summary>
    ''' Connection and transaction shared with the rest of the partial class; WHRequestPost hands
    ''' both to its dataset manager and its SqlCommand.
    ''' </summary>
    Protected mConn As SqlConnection
    Protected mTrans As SqlTransaction


    ''' <summary>
    ''' Posts a warehouse request: creates the warehouse operations for its lines and, for transfers, the new lots in the target warehouse
    ''' </summary>
    Public Function WHRequestPost(ds As RKbaseDataSet, Optional skipOpers As Boolean = False) As Boolean
        Dim RecvLotID As Integer
        Dim Trans As SqlTransaction
        Dim OperID As Integer
        Try


            Dim CurrentOper As String
            Dim Conn As SqlConnection
            Dim Comm As SqlCommand
            Dim sql, ConfDate, ApprovedByEmployeeID, UpdateWHQty As String
            Dim dt As New DataTable
            Dim da As New SqlDataAdapter

            Dim r, ro As DataRow
            Dim Qty As Double
            Dim found As Integer


            Dim lt As Lot

            Dim id As Integer
            Dim l As Lot
            Dim WarningString, WarningTitle As String
            Dim newLotID, NewOrderID As Integer


            Dim OneRec As Boolean = True
            Dim QtyDef As Double
            Dim LotMasterID As Integer
            Dim l1 As Lot
            Dim skipInvOper As Boolean
            Dim dsm As RKbaseCommon.RKbaseDSManager
            Dim OperCommand As WHOperation
            Dim ConfirmedFalse As String
            Dim RecvID As Integer

            ' The manager is initialised for the Warehouse/WarehouseOperations view on the shared
            ' connection and transaction, then record 0 is loaded.
            dsm = New RKbaseCommon.RKbaseDSManager(mConn, mTrans)
            dsm.Init("Warehouse", "WarehouseOperations", ds.CommonCalcs)
            dsm.LoadRecord(0, True)


            Comm = New SqlCommand("", mConn, mTrans)

            If ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "R" Then
                CurrentOper = "WHRequest"
            ElseIf ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "S" Then
                If ds.SafeGet("WarehouseRequestHeader", "ShippingListType", 0) = "S" Then
                    CurrentOper = "SalesReq"
                ElseIf ds.SafeGet("WarehouseRequestHeader", "ShippingListType", 0) = "C" Then
                    CurrentOper = "InProcSent"
                ElseIf ds.SafeGet("WarehouseRequestHeader", "ShippingListType", 0) = "R" Then
                    CurrentOper = "Claim"
                Else
                    CurrentOper = "Ship"
                End If
            ElseIf ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "T" Then
                CurrentOper = "WHSent"
            ElseIf ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "I" Then
                CurrentOper = "Ship"
            End If

            For Each r In ds.Tables("WarehouseRequestDetail").Rows
                skipInvOper = False
                ' Deleted rows are skipped because reading the current values of a deleted DataRow
                ' throws.
                If r.RowState = DataRowState.Deleted Then
                    Continue For
                End If


                ' A line naming an exact lot puts its whole quantity on that lot in a single
                ' operation. QtyDef takes that lot's stored quantity so the transfer step can
                ' compare it with the line quantity.
                If ds.SafeGet("LotMasterID", r) <> Nothing Then

                    QtyDef = CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.fGetLotQty(@PARAM0)", ds.SafeGet("LotMasterID", r)))
                    OneRec = True
                    LotMasterID = ds.SafeGet("LotMasterID", r)

                    Dim OperListQty, QtyR As Double

                    OperCommand = New WHOperation
                    OperCommand.Qty = ds.SafeGet("Qty", r)
                    OperCommand.LotMasterID = ds.SafeGet("LotMasterID", r)
                    OperCommand.OperCode = CurrentOper
                    OperCommand.Status = "1"
                    OperCommand.OperDate = ds.SafeGet("WarehouseRequestHeader", "Date", 0)
                    OperCommand.SourceID = ds.SafeGet("WarehouseRequestDetailID", r)
                    OperCommand.ApprovedBy = ds.SafeGet("WarehouseRequestHeader", "GivenBy", 0)
                    OperCommand.ApprovedOn = ds.SafeGet("WarehouseRequestHeader", "Date", 0)
                    OperCommand.TechOrderID = ds.SafeGet("TechOrderID", r)
                    OperCommand.Notes = ds.SafeGet("Notes", r)

                    Dim WHMasterID As Integer
                    LotHelper.CreateWHOperation(OperCommand)

                    ' Inventory receipt operations are made only for WHRequest headers with a
                    ' DepartmentID whose first Departments row has HasInventoryControl set.
                    If CurrentOper = "WHRequest" And ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0) <> Nothing And
           ds.SafeGet("Departments", "HasInventoryControl", 0) Then


                        Dim ConfirmationString, EmplMOL As String
                        Dim dt2 As DataTable
                        Dim ro4 As DataRow

                        ' A line tied to a machine, or the DontApprInvOper setting, counts as
                        ' pre-approved.
                        If CommonRes.GetStr(r("MachineMasterID")) <> Nothing OrElse CommonRes.SettingBool("DontApprInvOper") Then
                            skipInvOper = True
                        End If

                        ' Pre-approved lines, or requests given by an employee that IsEmployeeMOL
                        ' reports for the department, get status "1". Other lines get the
                        ' InvOpersDefStatus setting, which defaults to "0".
                        If (skipInvOper Or CommonDAL.IsEmployeeMOL(ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0), ds.SafeGet("WarehouseRequestHeader", "GivenBy", 0))) Then
                            ConfirmedFalse = "1"
                        Else
                            ConfirmedFalse = CommonRes.SettingStr("InvOpersDefStatus", "0")
                        End If
                        ' The WHRecv operation is created with parent 0. Its ID becomes the parent
                        ' passed to the RepairUsed operation made for machine lines.
                        RecvID = LotHelper.CreateInvOperFromWHOper(ds.LocalSqlHelper, OperCommand, "WHRecv", ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0),
                                                                   CommonRes.GetLong(r("WarehouseRequestDetailID")), ConfirmedFalse, 0)

                        If CommonRes.GetStr(r("MachineMasterID")) <> Nothing Then
                            LotHelper.CreateInvOperFromWHOper(ds.LocalSqlHelper, OperCommand, "RepairUsed", ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0),
                                                                   CommonRes.GetLong(r("WarehouseRequestDetailID")), ConfirmedFalse, RecvID)
                        End If

                        ' The message combines the receipt operation ID and the entity ID. It goes
                        ' to every employee listed in DepartmentMOL for the request's department.
                        ConfirmationString = My.Resources.CustCommon.strOper & RecvID.ToString() & My.Resources.CustCommon.strForReceiving &
                ds.SafeGet("EntityID", r) & My.Resources.CustCommon.strWaitingAppr2

                        dt2 = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select * from DepartmentMOL where DepartmentID=@PARAM0", False, ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0))

                        For Each ro4 In dt2.Rows
                            WarningHelper.SendWarning(CommonDAL.WarningType.View, "InventoryOperations", "Manufacturing", "InventoryOperations.ID", CommonRes.GetInt(ro4("EmployeeNo")), 0, False, 0, ConfirmationString, New Object() {RecvID})
                        Next

                    End If

                Else ' entity

                    ' skipOpers suppresses lot selection and operations only for lines without a
                    ' LotMasterID; lines with one are always posted.
                    If Not skipOpers Then

                        found = 0
                        ro = Nothing

                        dt.Rows.Clear()
                        Dim q As Double
                        ' The requested quantity is rounded to 5 decimals. This keeps repeated
                        ' subtraction in the loop below from leaving a tiny nonzero remainder.
                        q = CDbl(ExternalFunc.afRound(ds.SafeGet("Qty", r), 5))


                        ' Candidate lots must be in the header's warehouse, match the line's
                        ' entity type and ID, and have positive quantity. They must also be open
                        ' and carry one of the three listed OTK statuses.
                        sql = "SELECT * FROM vLotMasterByDate " +
                              "WHERE WarehouseMasterID=@PARAM0 and EntityType=@PARAM1  and EntityID=@PARAM2 and  Qty>0 and isnull(Closed,0)=0 and  OTKStatus IN('APPROVED','DONOTAPPR','APPRCIRC')"

                        If CurrentOper = "InProcSent" Then
                            sql = sql & " and LotStatus='InProc' and IsInProc>0"
                        End If

                        ' With a requested quality, lots of equal or lower quality value, or with
                        ' no quality, qualify. @PARAM3 is passed at the fill even when this clause
                        ' is absent.
                        If ds.SafeGet("Quality", r) <> Nothing Then
                            sql = sql & " and (Quality<=@PARAM3 or Quality is null) "
                        End If

                        ' The WhOperLotPriority setting orders the lots. FIFO, the default, orders
                        ' by LotDate and SMF by ascending Qty. Any other value adds no ORDER BY.
                        If CommonRes.SettingStr("WhOperLotPriority", "FIFO") = "FIFO" Then
                            sql = sql & " ORDER BY LotDate"


                        ElseIf CommonRes.SettingStr("WhOperLotPriority") = "SMF" Then
                            sql = sql & " ORDER BY Qty"
                        End If


                        MSSqlHelper.GlobalMSSqlHelper.FillDataTable(dt, sql, False, ds.SafeGet("WarehouseRequestHeader", "WarehouseMasterID", 0),
                                                                    ds.SafeGet("EntityType", r), ds.SafeGet("EntityID", r), ds.SafeGet("Quality", r))
                        ' The candidate lots must together hold at least the line quantity.
                        ' Otherwise the line is refused before any operation is created for it.
                        Dim lotStock As Double = 0
                        For Each lotRow As DataRow In dt.Rows
                            lotStock += CommonRes.GetDbl(lotRow("Qty"))
                        Next
                        ' Because the lots together hold at least q, the loop below reaches zero
                        ' before found runs past the last row of dt.
                        If CDbl(ExternalFunc.afRound(lotStock, 5)) < q Then
                            Throw New Exception(My.Resources.CustCommon.strNotEnough & CommonRes.GetStr(ds.SafeGet("EntityID", r)))
                        End If
                        ' Each pass takes the next lot in order and books min(q, lot Qty) from it.
                        ' For example, q = 7 with lots of 5 and 4 books 5 then 2, leaving found =
                        ' 2.
                        Do While q > 0

                            ro = dt.Rows(found)
                            OperCommand = New WHOperation
                            OperCommand.Qty = IIf(q < CommonRes.GetDbl(ro("Qty")), q, CommonRes.GetDbl(ro("Qty")))
                            OperCommand.LotMasterID = CommonRes.GetInt(ro("LotMasterID"))
                            OperCommand.OperCode = CurrentOper
                            OperCommand.Status = "1"
                            OperCommand.OperDate = ds.SafeGet("WarehouseRequestHeader", "Date", 0)
                            OperCommand.SourceID = ds.SafeGet("WarehouseRequestDetailID", r)
                            OperCommand.ApprovedBy = ds.SafeGet("WarehouseRequestHeader", "GivenBy", 0)
                            OperCommand.ApprovedOn = ds.SafeGet("WarehouseRequestHeader", "Date", 0)
                            OperCommand.Notes = ds.SafeGet("Notes", r)


                            LotHelper.CreateWHOperation(OperCommand)


                            ' The inventory receipt logic repeats per lot taken, so each split
                            ' part gets its own WHRecv operation and notification.
                            If CurrentOper = "WHRequest" And ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0) <> Nothing And
           ds.SafeGet("Departments", "HasInventoryControl", 0) Then


                                Dim ConfirmationString, EmplMOL As String
                                Dim dt2 As DataTable
                                Dim ro4 As DataRow

                                If CommonRes.GetStr(r("MachineMasterID")) <> Nothing OrElse CommonRes.SettingBool("DontApprInvOper") Then
                                    skipInvOper = True
                                End If

                                ' Unlike the lot branch, the non-MOL status here is fixed at "0".
                                ' AutoConfirmInventoryOperations can then force "1" for every
                                ' case.
                                If skipInvOper Or CommonDAL.IsEmployeeMOL(ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0), ds.SafeGet("WarehouseRequestHeader", "GivenBy", 0)) Then
                                    ConfirmedFalse = "1"
                                Else
                                    ConfirmedFalse = "0"
                                End If


                                If CommonRes.SettingBool("AutoConfirmInventoryOperations") Then
                                    ConfirmedFalse = "1"
                                End If

                                RecvID = LotHelper.CreateInvOperFromWHOper(ds.LocalSqlHelper, OperCommand, "WHRecv", ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0),
                                                                           CommonRes.GetLong(r("WarehouseRequestDetailID")), ConfirmedFalse, 0)


                                If CommonRes.GetStr(r("MachineMasterID")) <> Nothing Then
                                    LotHelper.CreateInvOperFromWHOper(ds.LocalSqlHelper, OperCommand, "RepairUsed", ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0),
                                                                       CommonRes.GetLong(r("WarehouseRequestDetailID")), ConfirmedFalse, RecvID)
                                End If

                                ConfirmationString = My.Resources.CustCommon.strOper & RecvID.ToString() & My.Resources.CustCommon.strForReceiving &
                ds.SafeGet("EntityID", r) & My.Resources.CustCommon.strWaitingAppr2

                                dt2 = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select * from DepartmentMOL where DepartmentID=@PARAM0", False, ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0))

                                For Each ro4 In dt2.Rows
                                    WarningHelper.SendWarning(CommonDAL.WarningType.View, "InventoryOperations", "Manufacturing", "InventoryOperations.ID", CommonRes.GetInt(ro4("EmployeeNo")), 0, False, 0, ConfirmationString, New Object() {RecvID})
                                Next
                            End If

                            ' If the rounded remainder is below the lot's quantity, the lot
                            ' covered it and q becomes 0; otherwise the lot's quantity is
                            ' subtracted. With q = 5 and a lot of 5, the second path applies: 5 −
                            ' 5 = 0.
                            q = IIf(ExternalFunc.afRound(q, 5) < ExternalFunc.afRound(CommonRes.GetDbl(ro("Qty")), 5), 0, (ExternalFunc.afRound(q - CommonRes.GetDbl(ro("Qty")), 5)))


                            found += 1
                        Loop

                        ' With a single lot taken, QtyDef and LotMasterID describe that lot, as in
                        ' the lot branch. With several lots, OneRec is False and ro is left on the
                        ' last lot used.
                        If found = 1 Then
                            OneRec = True

                            QtyDef = CommonRes.GetDbl(ro("Qty"))
                            LotMasterID = CommonRes.GetInt(ro("LotMasterID"))
                        Else
                            OneRec = False
                        End If
                    End If
                End If

                ' Only transfers create a lot in the target warehouse. OneRec and ro carry over
                ' between lines, since they are declared outside the loop.
                If ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "T" AndAlso (OneRec OrElse ro IsNot Nothing) Then

                    l = New Lot()
                    If OneRec Then
                        l1 = New Lot(LotMasterID)

                        ' The source lot number is reused only when the line moves the lot's whole
                        ' quantity and the target warehouse has no lot with that number yet.
                        ' Example: a line of 10 from a lot holding 10 keeps its LotNo, while a
                        ' line of 6 gets a default number.
                        If ExternalFunc.afRound(ds.SafeGet("Qty", r), 5) = ExternalFunc.afRound(QtyDef, 5) AndAlso
                            (Not ChecLotNoExists(l1.LotNo, ds.SafeGet("WarehouseRequestHeader", "NewWarehouseMasterID", 0))) Then
                            l.LotNo = l1.LotNo
                        Else
                            l.LotNo = CommonDAL.GetDefaultLotNo()
                        End If


                        l.Status = l1.Status
                        l.ApprovedBy = l1.ApprovedBy
                        l.ApprovedOn = l1.ApprovedOn
                        l.Quality = l1.Quality
                        l.IncompatibilityID = l1.IncompatibilityID
                        l.MfgLotID = l1.MfgLotID
                    Else
                        ' For a multi-lot transfer, status, approval, quality, incompatibility and
                        ' manufacturing lot are copied from the last source lot consumed.
                        l1 = New Lot(CommonRes.GetInt(ro("LotMasterID")))
                        l.LotNo = CommonDAL.GetDefaultLotNo()
                        l.Status = l1.Status
                        l.ApprovedBy = l1.ApprovedBy
                        l.ApprovedOn = l1.ApprovedOn
                        l.Quality = l1.Quality
                        l.IncompatibilityID = l1.IncompatibilityID
                        l.MfgLotID = l1.MfgLotID
                    End If


                    l.Closed = 0
                    l.Location = Nothing
                    l.WHMasterID = ds.SafeGet("WarehouseRequestHeader", "NewWarehouseMasterID", 0)
                    l.EntityType = CommonRes.GetStr(r("EntityType"))
                    l.EntityID = CommonRes.GetStr(r("EntityID"))


                    ' CreateLot returns a dataset; the new lot's ID is read from the first
                    ' LotMaster row.
                    newLotID = LotHelper.CreateLot(l, True).SafeGet("LotMaster", "LotMasterID", 0)


                    OperCommand = New WHOperation
                    ' The receipt books the full line quantity on the new lot, even when it was
                    ' drawn from several source lots.
                    OperCommand.Qty = ds.SafeGet("Qty", r)
                    OperCommand.LotMasterID = newLotID
                    OperCommand.OperCode = "WHRecv"
                    ' The receipt is confirmed at once only when the requester is the current
                    ' user. Otherwise it stays at "0" and the requester is warned below.
                    OperCommand.Status = IIf(ds.SafeGet("WarehouseRequestHeader", "RequestFrom", 0) = CommonRes.CurrentUser.EmployeeID, "1", "0")
                    OperCommand.OperDate = ds.SafeGet("WarehouseRequestHeader", "Date", 0)
                    OperCommand.SourceID = ds.SafeGet("WarehouseRequestDetailID", r)
                    OperCommand.ApprovedBy = ds.SafeGet("WarehouseRequestHeader", "RequestFrom", 0)
                    OperCommand.ApprovedOn = Nothing
                    OperCommand.Notes = ds.SafeGet("Notes", r)

                    LotHelper.CreateWHOperation(OperCommand)



                    If ds.SafeGet("WarehouseRequestHeader", "RequestFrom", 0) <> CommonRes.CurrentUser.EmployeeID Then
                        Dim DepName As String

                        ' The label depends on entity type; types not listed leave DepName as
                        ' Nothing.
                        Select Case l.EntityType
                            Case "Comp"
                                DepName = "èçäåëèå"
                            Case "Matl", "Mats"
                                DepName = "ìàòåðèàë"
                            Case "Inst"
                                DepName = "èíñòðóìåíò"
                            Case "MIns"
                                DepName = "ìåðèòåë"
                        End Select

                        Dim OrderStr As String = ""
                        ' An order reference is added to the message only when the new lot has a
                        ' manufacturing lot.
                        If l.MfgLotID <> 0 Then
                            OrderStr = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fMfgLotSOStr(@PARAM0)", l.MfgLotID)
                        End If


                        WarningString = My.Resources.CustCommon.strWaitingAppr3 & ds.SafeGet("WarehouseMaster", "WarehouseName", 0) & My.Resources.CustCommon.strFor & DepName & " # " & l.EntityID &
                        IIf(OrderStr <> Nothing, ", êë. ïîðú÷êà " & OrderStr, "") & My.Resources.CustCommon.strBlank
                        WarningHelper.SendWarning(CommonDAL.WarningType.View, "LotMaster", "Warehouse", "LotMaster.LotMasterID", ds.SafeGet("WarehouseRequestHeader", "RequestFrom", 0), 0, True, 0, WarningString, New Object() {newLotID})

                    End If



                    ' A new lot without a status triggers a warning to the quality department,
                    ' worded by entity type.
                    If l.Status = Nothing Then
                        Dim StatusWarning As String

                        Select Case l.EntityType
                            Case "Comp"
                                StatusWarning = My.Resources.CustCommon.strCompID & l.EntityID & My.Resources.CustCommon.strIsMoved
                            Case "Matl", "Mats"
                                StatusWarning = My.Resources.CustCommon.strMatlID & l.EntityID & My.Resources.CustCommon.strIsMoved2
                            Case "Inst"
                                StatusWarning = My.Resources.CustCommon.strInstrID & l.EntityID & My.Resources.CustCommon.strIsMoved2
                            Case "MIns"
                                StatusWarning = My.Resources.CustCommon.strGaugeUD & l.EntityID & My.Resources.CustCommon.strIsMoved2
                        End Select
                        WarningHelper.SendWarning(CommonDAL.WarningType.View, "LotMaster", "Warehouse", "LotMaster.LotMasterID", 0, CommonDAL.MainDepartments.QUALITY_DEPT, False, 0, StatusWarning, New Object() {newLotID})

                    End If




                End If

            Next

            ' Success is always True; failures reach the caller as exceptions, and SqlException is
            ' rethrown from the Catch below.
            Return True

        Catch ex As SqlException
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Counts LotMaster rows with this lot number in the given warehouse and reports whether any
    ''' exist. The transfer step uses it to avoid duplicate lot numbers in the target warehouse.
    ''' </summary>
    Public Shared Function ChecLotNoExists(LotNo As String, WarehouseMasterID As String)

        Dim n As Integer
        n = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select count(*) from LotMaster where LotNo=@PARAM0 and WarehouseMasterID=@PARAM1",
                LotNo, WarehouseMasterID)
        If n > 0 Then
            Return True
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' Opens the Certificate view in QC as a new record, with the detail ID passed through the
    ''' dictionary under Certificate.WarehouseRequestDetailID.
    ''' </summary>
    Public Shared Function CreateCertificate(warehouseRequestDetailID As Integer) As Integer
        Dim d As CommonRes.RKbaseDictionary = New CommonRes.RKbaseDictionary()
        d.Add(warehouseRequestDetailID, "Certificate.WarehouseRequestDetailID")
        frmView.OpenViewAsNew("Certificate", "QC", "Certificate.WarehouseRequestDetailID", d)

    End Function


    ''' <summary>
    ''' Only the lot ID is set on the Lot before UpdateLocation is called with the row's Location
    ''' value.
    ''' </summary>
    Private Shared Sub UpdateLotLocation(r As DataRow, ds As RKbaseDataSet)
        Dim l As Lot
        l = New Lot
        l.LotMasterID = ds.SafeGet("LotMasterID", r)
        l.UpdateLocation(ds.SafeGet("Location", r))
    End Sub


    ''' <summary>
    ''' A WHOperation carrying just the operation ID is enough for DeleteOper to act on.
    ''' </summary>
    Private Shared Sub DeleteWHOper(WHID As Integer)
        Dim oper As WHOperation
        oper = New WHOperation
        oper.WHOperID = WHID
        oper.DeleteOper()
    End Sub


    ''' <summary>
    ''' Links the ReceiptToRelease row named by the data row to the given lot; the scalar returned
    ''' by ExecuteScalar is ignored.
    ''' </summary>
    Private Shared Sub UpdateReceiptLot(r As DataRow, LotID As Integer)
        Dim sql As String
        sql = "UPDATE ReceiptToRelease SET LotMasterID=@PARAM0 WHERE ReceiptToReleaseID=@PARAM1"

        MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, LotID, CommonRes.GetInt(r("ReceiptToReleaseID")))
    End Sub


End Class
