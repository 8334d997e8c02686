' Posts a warehouse request, turning each of its detail lines into lot movements. It also assigns
' aluminium components to price groups for a report and holds a test method that can run on the
' server or locally. The header Type, and for "S" the ShippingListType, picks one operation code
' for the whole request. Each detail line is taken either from the lot it names or from available
' lots in priority order. For departments with inventory control each movement is mirrored as an
' inventory receipt. Option Compare Text makes every string "=" here case-insensitive, so "r"
' matches "R".
Option Compare Text

Imports RKbaseCommon

Partial Public Class DravovexCommon
    Inherits AlrenorCommon

#Region "Warehouse"
    ''' <summary>
    ''' Reads row 0 of WarehouseRequestHeader and of Departments, plus every WarehouseRequestDetail
    ''' row. Returns True when it finishes; every failure leaves as an exception, including the
    ''' stock-shortage ones thrown below.
    ''' </summary>
    Public Function WHRequestPost(ds As RKbaseDataSet) As Boolean
        Dim sql As String
        Dim dt As New DataTable, da As New System.Data.SqlClient.SqlDataAdapter
        Dim dr As DataRow, drL As DataRow
        Dim notSLQty As Double
        Dim iterator As Integer
        Dim operCode As String
        Dim isSingleLot As Boolean = True
        Dim singleLotQty As Double
        Dim singleLotId As Integer
        Try
            ' This one manager is passed to every CreateWHOperation call in both the single-lot
            ' and the multi-lot paths.
            Dim dManL As New RKbaseDSManager(LocalSqlHelper)
            dManL.Init("Warehouse", "LotMaster", New CommonCalcs)
            If ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "R" Then
                operCode = "WHRequest"
            ElseIf ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "S" Then
                If ds.SafeGet("WarehouseRequestHeader", "ShippingListType", 0) = "S" Then
                    operCode = "SalesReq"
                ElseIf ds.SafeGet("WarehouseRequestHeader", "ShippingListType", 0) = "C" Then
                    operCode = "InProcSent"
                ElseIf ds.SafeGet("WarehouseRequestHeader", "ShippingListType", 0) = "R" Then
                    operCode = "Claim"
                Else
                    operCode = "Ship"
                End If
            ElseIf ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "T" Then
                operCode = "WHSent"
            ElseIf ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "I" Then
                operCode = "Ship"
            End If
            ' Deleted rows and rows whose EntityType is "Mats" get no operation and no stock
            ' check. IsMMaint starts False again for each row.
            For Each dr In ds.Tables("WarehouseRequestDetail").Rows
                Dim IsMMaint = False
                If dr.RowState <> DataRowState.Deleted AndAlso CommonRes.GetStr(dr("EntityType")) <> "Mats" Then
                    ' A row naming a LotMasterID is issued from that one lot; otherwise its
                    ' quantity is spread over matching lots.
                    If ds.SafeGet("LotMasterID", dr) <> Nothing Then
                        ' Stock is checked with a tolerance of 0.000001, so rounding noise does
                        ' not reject the row. Example: Qty 10 against a lot holding 9.5 differs by
                        ' 0.5, so it throws, naming the EntityID.
                        Dim dblLotQty As Double = CommonRes.GetDbl(ds.LocalSqlHelper.ExecuteScalar("SELECT exact.fGetLotQty(@PARAM0)", {ds.SafeGet("LotMasterID", dr)}))
                        If ds.SafeGet("Qty", dr) - dblLotQty > 0.000001 Then Throw New Exception(String.Format("Недостатъчна наличност за продукт {0} !", ds.SafeGet("EntityID", dr)))
                        isSingleLot = True
                        Dim lmI As Integer = CInt(ds.SafeGet("LotMasterID", dr))
                        Dim lo As New WHOperation(LocalSqlHelper)
                        lo.Qty = CDbl(ds.SafeGet("Qty", dr))
                        lo.ContainerQty = ds.SafeGet("ContainerQty", dr)
                        ' The row's NetWeight is stored negated on the operation.
                        lo.NetWeightSignQty = -ds.SafeGet("NetWeight", dr)
                        lo.LotMasterID = CInt(ds.SafeGet("LotMasterID", dr))
                        lo.OperCode = operCode
                        lo.Status = "1"
                        lo.OperDate = CDate(ds.SafeGet("WarehouseRequestHeader", "Date", 0))
                        lo.SourceID = CLng(ds.SafeGet("WarehouseRequestDetailID", dr))
                        lo.ApprovedBy = CInt(ds.SafeGet("WarehouseRequestHeader", "GivenBy", 0))
                        lo.ApprovedOn = CDate(ds.SafeGet("WarehouseRequestHeader", "Date", 0))
                        lo.TechOrderID = CInt(ds.SafeGet("TechOrderID", dr))
                        lo.Notes = CStr(ds.SafeGet("Notes", dr))
                        LotHelper.CreateWHOperation(lo, dManL)

                        ' Only WHRequest operations for a department with HasInventoryControl get
                        ' a mirrored inventory receipt. Plain And evaluates all three operands
                        ' before deciding.
                        If operCode = "WHRequest" And ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0) <> Nothing And ds.SafeGet("Departments", "HasInventoryControl", 0) Then
                            ' A row with a machine, or the DontApprInvOper setting, counts as
                            ' maintenance and is approved straight away below.
                            If CommonRes.GetStr(dr("MachineMasterID")) <> Nothing OrElse CommonRes.SettingBool("DontApprInvOper") Then IsMMaint = True
                            Dim curStatus As String
                            ' Status is "1" for maintenance, for a giver who is a MOL of the
                            ' department, or for ShippingListType "M". Otherwise it comes from the
                            ' InvOpersDefStatus setting, falling back to "0".
                            If IsMMaint Or CommonDAL.IsEmployeeMOL(ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0), ds.SafeGet("WarehouseRequestHeader", "GivenBy", 0)) _
                                Or ds.SafeGet("WarehouseRequestHeader", "ShippingListType", 0) = "M" Then
                                curStatus = "1"
                            Else
                                curStatus = CommonRes.SettingStr("InvOpersDefStatus", "0")
                            End If
                            ' The WHRecv operation is created first because its ID is the parent
                            ' (last argument) of the RepairUsed operation. A parent of 0 means
                            ' none.
                            Dim invOper0ID As Integer = LotHelper.CreateInvOperFromWHOper(ds.LocalSqlHelper, lo, "WHRecv",
                    ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0), CommonRes.GetLong(dr("WarehouseRequestDetailID")), curStatus, 0)

                            ' With a machine, the received goods are at once booked as used for
                            ' repair and the WHRecv operation is closed. Closing needs invOper0ID,
                            ' so it comes last.
                            If CommonRes.GetStr(dr("MachineMasterID")) <> Nothing Then
                                LotHelper.CreateInvOperFromWHOper(ds.LocalSqlHelper, lo, "RepairUsed",
                    ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0), CommonRes.GetLong(dr("WarehouseRequestDetailID")), curStatus, invOper0ID)
                                LotHelper.SetInvOperClosedStatus(LocalSqlHelper, invOper0ID)
                            End If

                            ' The warning text is always built. Each MOL of the department is sent
                            ' a View warning only when DeptMOLInventoryNotification is on and the
                            ' status is not "1", that is, still awaiting approval.
                            Dim strWarning As String = My.Resources.CustCommon.strOper & invOper0ID.ToString & My.Resources.CustCommon.strForReceiving & ds.SafeGet("EntityID", dr) & My.Resources.CustCommon.strWaitingAppr2
                            Dim dtDMOL As DataTable = LocalSqlHelper.LoadDataTable("select * from DepartmentMOL where DepartmentID=@PARAM0", False, ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0))
                            For Each drDMOL As DataRow In dtDMOL.Rows
                                If CommonRes.SettingBool("DeptMOLInventoryNotification") AndAlso curStatus <> "1" Then _
                        WarningHelper.SendWarning(CommonDAL.WarningType.View, "InventoryOperations", "Manufacturing", "InventoryOperations.ID",
                                CommonRes.GetInt(drDMOL("EmployeeNo")), 0, False, 0, strWarning, invOper0ID)
                            Next
                        End If
                    Else
                        ' iterator counts the lots used for this row. unitaryWeight is NetWeight
                        ' per unit, so each lot's share of weight is proportional. Example: Qty 10
                        ' and NetWeight 25 give 2.5; drawing 4 from a lot records -10.
                        iterator = 0
                        notSLQty = ExternalFunc.afRound(ds.SafeGet("Qty", dr), 5)
                        Dim unitaryWeight As Double = If(notSLQty <> 0, ds.SafeGet("NetWeight", dr) / notSLQty, 0)

                        ' Candidate lots must be in the request's warehouse and for the same
                        ' entity. They must also have positive Qty, be not closed, have an
                        ' accepted OTKStatus and a LotDate on or before the request date. A null
                        ' or empty EntityType drops that filter.
                        sql = "SELECT LotMasterID, Qty FROM vLotMasterByDate WHERE WarehouseMasterID=@PARAM0 
AND (isnull(@PARAM1,'')='' OR EntityType=@PARAM1) 
AND EntityID =@PARAM2 and  Qty>0 and isnull(Closed,0)=0 and 
OTKStatus IN('APPROVED','DONOTAPPR','APPRCIRC') AND LotDate<=@PARAM4 "

                        ' In-process shipments may only draw from lots marked in process.
                        If operCode = "InProcSent" Then sql += " and LotStatus='InProc' and IsInProc>0"
                        ' @PARAM3 is used only when this filter is appended, yet Quality is always
                        ' passed at its position.
                        If ds.SafeGet("Quality", dr) <> Nothing Then sql += " and (Quality<=@PARAM3 or Quality is null) "

                        ' The row order decides which lots are drawn first. "LIFO" sorts by
                        ' LotDate descending, "FIFO" (the default) ascending, "SMF" by smallest
                        ' quantity. Any other value adds no ORDER BY.
                        If CommonRes.SettingStr("WhOperLotPriority", "FIFO") = "LIFO" Then
                            sql += " ORDER BY LotDate DESC"
                        ElseIf CommonRes.SettingStr("WhOperLotPriority", "FIFO") = "FIFO" Then
                            sql += " ORDER BY LotDate"
                        ElseIf CommonRes.SettingStr("WhOperLotPriority") = "SMF" Then
                            sql += " ORDER BY Qty"
                        End If

                        ' Arguments fill @PARAM0 through @PARAM4 in order: warehouse, EntityType,
                        ' EntityID, Quality, date.
                        dt = LocalSqlHelper.LoadDataTable(sql, False, ds.SafeGet("WarehouseRequestHeader", "WarehouseMasterID", 0), ds.SafeGet("EntityType", dr), ds.SafeGet("EntityID", dr), ds.SafeGet("Quality", dr), ds.SafeGet("WarehouseRequestHeader", "Date", 0))

                        ' Each lot in turn gives the smaller of the remaining need and its own
                        ' Qty. Running out of rows before the need reaches 0 throws. Example: need
                        ' 7 from lots of 5 and 4 takes 5 then 2, leaving iterator at 2.
                        While notSLQty > 0
                            If iterator >= dt.Rows.Count Then
                                Throw New Exception(String.Format("Недостатъчна наличност за продукт {0} !", ds.SafeGet("EntityID", dr)))
                            End If
                            drL = dt.Rows(iterator)
                            Dim lo As New WHOperation(LocalSqlHelper)
                            ' IIf evaluates both branches and returns an Object, which is
                            ' converted to Double here.
                            lo.Qty = IIf(notSLQty < CommonRes.GetDbl(drL("Qty")), notSLQty, CommonRes.GetDbl(drL("Qty")))
                            lo.NetWeightSignQty = -lo.Qty * unitaryWeight
                            lo.LotMasterID = CommonRes.GetInt(drL("LotMasterID"))
                            lo.OperCode = operCode
                            lo.Status = "1"
                            lo.OperDate = CDate(ds.SafeGet("WarehouseRequestHeader", "Date", 0))
                            lo.SourceID = CLng(ds.SafeGet("WarehouseRequestDetailID", dr))
                            lo.ApprovedBy = CInt(ds.SafeGet("WarehouseRequestHeader", "GivenBy", 0))
                            lo.ApprovedOn = CDate(ds.SafeGet("WarehouseRequestHeader", "Date", 0))
                            ' Unlike the single-lot path, ContainerQty and TechOrderID are not set
                            ' on these operations.
                            lo.Notes = CStr(ds.SafeGet("Notes", dr))
                            LotHelper.CreateWHOperation(lo, dManL)

                            ' The mirroring runs once per lot drawn, so one detail row can yield
                            ' several WHRecv inventory operations.
                            If operCode = "WHRequest" And ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0) <> Nothing And ds.SafeGet("Departments", "HasInventoryControl", 0) Then
                                If CommonRes.GetStr(dr("MachineMasterID")) <> Nothing OrElse CommonRes.SettingBool("DontApprInvOper") Then IsMMaint = True
                                Dim curStatus As String
                                ' These status rules differ from the single-lot path.
                                ' ShippingListType "M" is not considered, the fallback is a fixed
                                ' "0", and AutoConfirmInventoryOperations forces "1".
                                If IsMMaint Or CommonDAL.IsEmployeeMOL(ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0), ds.SafeGet("WarehouseRequestHeader", "GivenBy", 0)) Then
                                    curStatus = "1"
                                Else
                                    curStatus = "0"
                                End If
                                If CommonRes.SettingBool("AutoConfirmInventoryOperations") Then curStatus = "1"
                                Dim invOper0ID As Integer = LotHelper.CreateInvOperFromWHOper(LocalSqlHelper, lo, "WHRecv",
                    ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0), CommonRes.GetLong(dr("WarehouseRequestDetailID")), curStatus, 0)
                                If CommonRes.GetStr(dr("MachineMasterID")) <> Nothing Then
                                    LotHelper.CreateInvOperFromWHOper(LocalSqlHelper, lo, "RepairUsed",
                    ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0), CommonRes.GetLong(dr("WarehouseRequestDetailID")), curStatus, invOper0ID)
                                    LotHelper.SetInvOperClosedStatus(LocalSqlHelper, invOper0ID)
                                End If
                                Dim strWarning As String = My.Resources.CustCommon.strOper & invOper0ID.ToString & My.Resources.CustCommon.strForReceiving & ds.SafeGet("EntityID", dr) & My.Resources.CustCommon.strWaitingAppr2
                                Dim dtDMOL As DataTable = LocalSqlHelper.LoadDataTable("select * from DepartmentMOL where DepartmentID=@PARAM0", False, ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0))
                                For Each drDMOL As DataRow In dtDMOL.Rows
                                    If CommonRes.SettingBool("DeptMOLInventoryNotification") And curStatus <> "1" Then _
                        WarningHelper.SendWarning(CommonDAL.WarningType.View, "InventoryOperations", "Manufacturing", "InventoryOperations.ID",
                                CommonRes.GetInt(drDMOL("EmployeeNo")), 0, False, 0, strWarning, invOper0ID)
                                Next
                            End If
                            ' If the rounded remainder is below the lot's rounded Qty, the need is
                            ' met and becomes 0. Otherwise the lot's Qty is subtracted and rounded
                            ' to 5 places. Example: 7 against 5 leaves 2; 2 against 4 leaves 0; 5
                            ' against 5 leaves 0.
                            notSLQty = IIf(ExternalFunc.afRound(notSLQty, 5) <
                                ExternalFunc.afRound(CommonRes.GetDbl(drL("Qty")), 5), 0,
                                ExternalFunc.afRound(notSLQty - CommonRes.GetDbl(drL("Qty")), 5))
                            iterator += 1
                        End While
                        ' After the loop, iterator equals the number of lots drawn. A quantity of
                        ' 0 skips the loop, so iterator stays 0 and this takes the Else branch.
                        If iterator = 1 Then
                            isSingleLot = True
                            singleLotQty = CommonRes.GetDbl(drL("Qty"))
                            singleLotId = CommonRes.GetInt(drL("LotMasterID"))
                        Else
                            isSingleLot = False
                        End If
                    End If
                End If
            Next 'WarehouseRequestDetail.Row
            ' Transfers ("T") can create and post the receiving side at once.
            If ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "T" Then
                'AutoReceipt
                Dim sqlBefCheck As String = "SELECT count(*) FROM WHEmplInCharge WHERE WHMasterID=@PARAM0 AND EmployeeID=@PARAM1"
                Dim isTransit As Boolean = False
                ' Both the source and the destination warehouse must be in this fixed ID list.
                If CommonRes.InList(ds.SafeGet("WarehouseRequestHeader", "NewWarehouseMasterID", 0), {302, 303, 304, 305, 306}) AndAlso
                        CommonRes.InList(ds.SafeGet("WarehouseRequestHeader", "WarehouseMasterID", 0), {302, 303, 304, 305, 306}) Then isTransit = True
                ' The current user must also be in charge of the destination warehouse
                ' (WHEmplInCharge) or be an administrator.
                If isTransit AndAlso
                        (CommonRes.GetInt(LocalSqlHelper.ExecuteScalar(sqlBefCheck, ds.SafeGet("WarehouseRequestHeader", "NewWarehouseMasterID", 0), CommonRes.CurrentUser.EmployeeID)) > 0 OrElse CommonRes.CurrentUser.IsAdmin) Then
                    ' The receipt manager is given the request's connection and transaction, so
                    ' its save runs on them.
                    Dim dmTelrariaR As New RKbaseDSManager
                    Dim commonTelraria = New TelrariaCommon()
                    dmTelrariaR.Conn = ds.LocalSqlHelper.Connection
                    dmTelrariaR.Trans = ds.LocalSqlHelper.Transaction
                    dmTelrariaR.Init("Warehouse", "Receipt", New CommonCalcs)
                    dmTelrariaR.DS.LocalSqlHelper = LocalSqlHelper
                    ' Loading record 0 and then AddNew starts a blank receipt. SafeSet takes the
                    ' value first, then table, column and row, unlike SafeGet.
                    dmTelrariaR.LoadRecord(0, True)
                    dmTelrariaR.AddNew(True)
                    dmTelrariaR.DS.SafeSet("T", "Receipt", "ReceiptType", 0)
                    dmTelrariaR.DS.SafeSet(ds.SafeGet("WarehouseRequestHeader", "WarehouseRequestHeaderID", 0), "Receipt", "WarehouseRequestHeaderID", 0)
                    dmTelrariaR.DS.SafeSet(ds.SafeGet("WarehouseRequestHeader", "Date", 0), "Receipt", "Date", 0)
                    dmTelrariaR.DS.SafeSet(ds.SafeGet("WarehouseRequestHeader", "NewWarehouseMasterID", 0), "Receipt", "WarehouseMasterID", 0)
                    dmTelrariaR.DS.SafeSet(1, "Receipt", "SupplierID", 0)
                    dmTelrariaR.DS.SafeSet("DONE", "Receipt", "Status", 0)
                    ' The release lines are cleared and refilled with one row per non-deleted
                    ' detail. This includes "Mats" rows, which the posting loop above skipped.
                    dmTelrariaR.DS.Tables("ReceiptToRelease").Rows.Clear()
                    Dim drR As DataRow
                    For Each dr In ds.Tables("WarehouseRequestDetail").Rows
                        If dr.RowState = DataRowState.Deleted Then Continue For
                        drR = dmTelrariaR.DS.Tables("ReceiptToRelease").NewRow
                        drR("WarehouseRequestDetailID") = dr("WarehouseRequestDetailID")
                        drR("EntityID") = dr("EntityID")
                        drR("EntityType") = dr("EntityType")
                        drR("MachineMasterID") = dr("MachineMasterID")
                        drR("Qty") = dr("Qty")
                        dmTelrariaR.DS.Tables("ReceiptToRelease").Rows.Add(drR)
                    Next
                    ' The receipt is saved before ReceiptPosting receives its dataset along with
                    ' an empty DataTable.
                    dmTelrariaR.Save()
                    ReceiptPosting(dmTelrariaR.DS, New DataTable)
                End If
            End If
            Return True
        Catch ex As SqlClient.SqlException
            Throw ex
        End Try
    End Function
#End Region

    ''' <summary>
    ''' The server is tried first. Success returns its value, and an Exception code throws its
    ''' message. Any other code, or a False from TryExecuteOnServer, falls through to the local
    ''' insert.
    ''' </summary>
    Public Shared Function UpdateTest(ByVal intVal As Integer, ByVal dateTimeValue As Date, ByVal dblValue As Double, ByVal longValue As Long, ByVal boolValue As Boolean, ByVal strValue As String, ByVal ds As RKbaseDataSet) As Integer
        Dim ret As ServerOperationResult(Of Integer)

        If ApiClient.TryExecuteOnServer(ret, intVal, dateTimeValue, dblValue, longValue, boolValue, strValue, ds) Then
            If ret.Code = OperationResultCode.Success Then
                Return ret.Value
            ElseIf ret.Code = OperationResultCode.Exception Then
                Throw New Exception(ret.Message)
            End If
        End If
        ' A new helper instance is created for these two statements rather than using the shared
        ' global one.
        Dim ms = MSSqlHelper.CreateInstance

        ' strValue is replaced by the StrValue stored under ID intVal. It is ByVal, so the
        ' caller's argument is not changed.
        strValue = CommonRes.GetStr(ms.ExecuteScalar("SELECT StrValue FROM ApiTest WHERE ID=@PARAM0", intVal))
        ' Inserts an ApiTest row stamped with the current time and returns the new identity
        ' converted to Integer.
        Return CommonRes.GetInt(ms.ExecuteScalar("INSERT INTO ApiTest(Date, IntValue, DblValue, BoolValue, LongValue, DateTimeValue, StrValue) 
VALUES (@PARAM0,@PARAM1,@PARAM2,@PARAM3,@PARAM4,@PARAM5,@PARAM6);SELECT @@IDENTITY", Date.Now, intVal, dblValue, boolValue, longValue, dateTimeValue, strValue))
    End Function

    ''' <summary>
    ''' Returns every AL component with PriceGroupID and PriceGroupDescription set to the first
    ''' compatible type-9 group. Components with no compatible group keep those columns empty
    ''' (DBNull).
    ''' </summary>
    Public Shared Function Report_AluminiumPriceGroups() As DataTable
        Dim sql As String, attrList As String, separator As String, componentId As String
        Dim dtGroups As DataTable, dtCompAttr As DataTable, dtGroupAttr As DataTable
        Dim dvGroupAttr As DataView
        Dim dtResult As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM vComponentWithAttributes WHERE ProductCategoryCode='AL'", False)
        dtResult.Columns.Add("PriceGroupID", GetType(String))
        dtResult.Columns.Add("PriceGroupDescription", GetType(String))
        ' All attributes of every type-9 group are loaded once, with formula text joined in, and
        ' then indexed below.
        dtGroupAttr = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT ca.ComponentID, ca.AttrID, ca.Value, fd.Text FROM ComponentAttr ca
LEFT JOIN FormulaDef fd ON fd.ID=ca.Value_FormulaID
JOIN Component c on c.ID=ca.ComponentID
WHERE c.Type=9", False)
        ' The view is sorted on ComponentID so that FindRows can return one group's attribute rows
        ' by its ID.
        dvGroupAttr = New DataView(dtGroupAttr, "", "ComponentID", DataViewRowState.CurrentRows)
        ' Groups come with the most filled-in attributes first (a Value or a formula). Because the
        ' first compatible group wins, more specific groups are tried before general ones.
        sql = "SELECT c.ID, c.Description,
(SELECT count(*) from ComponentAttr ca WHERE ca.ComponentID=c.ID AND (ISNULL(ca.Value, '')<>'' OR not ca.Value_FormulaID is NULL)) as AttrCount
FROM Component c
WHERE c.Type=9
order BY (SELECT count(*) from ComponentAttr ca WHERE ca.ComponentID=c.ID AND (ISNULL(ca.Value, '')<>'' OR not ca.Value_FormulaID is NULL)) DESC"
        dtGroups = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False)
        For Each drComp As DataRow In dtResult.Rows
            componentId = CStr(drComp("ID"))
            ' The component's own attributes are fetched with one query per component row.
            dtCompAttr = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT ca.AttrID, ca.Value FROM ComponentAttr ca
WHERE ca.ComponentID=@PARAM0", False, componentId)
            attrList = String.Empty
            separator = String.Empty
            For Each drAttr As DataRow In dtCompAttr.Rows
                attrList &= separator & "'" & drAttr("AttrID") & "'"
                separator = ", "
            Next
            For Each drGroup As DataRow In dtGroups.Rows
                ' CheckAttrCompatibility is given the component's attributes and the group's rows.
                ' The first group for which it returns True is assigned, and Exit For stops the
                ' search.
                If CheckAttrCompatibility(dtCompAttr, dvGroupAttr.FindRows(drGroup("ID"))) Then
                    drComp("PriceGroupID") = drGroup("ID")
                    drComp("PriceGroupDescription") = drGroup("Description")
                    Exit For
                End If
            Next
        Next
        Return dtResult
    End Function

End Class
