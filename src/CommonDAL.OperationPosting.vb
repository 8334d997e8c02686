' Posts one operation-detail record held in the dataset, reading the first row of its tables
' through SafeGet. Depending on the status, it clears or rebuilds allocations, draws or
' compensates inventory, moves the status forward, records results, may repost the manufacturing
' lot, and finally activates the next operation. The status is re-read at every stage because
' earlier stages can rewrite it (Ready to Started, Started to Close or InCompGo) in both the
' database and the dataset, so the stages must run in this order. Option Compare Text makes every
' status comparison here case-insensitive.
Option Compare Text

Imports System.Data.SqlClient
Imports Itenso.TimePeriod
Imports System.ServiceModel
Imports CustCommon.Services
Imports RKbaseCommon

Partial Public Class CommonDAL

#Region "Routing"
    ''' <summary>
    ''' Returns True whenever it finishes; any failure comes out as an exception instead.
    ''' NoGetInventory skips every GetOperDetlInventory call, and RecursiveFlag skips the lot status
    ''' update and repost near the end.
    ''' </summary>
    Public Shared Function OperDetailPosting(ds As RKbaseCommon.RKbaseDataSet, Optional ByVal RecursiveFlag As Boolean = False, Optional ByVal NoGetInventory As Boolean = False) As Boolean
        'data preparing
        Dim strErr As String
        ' The Contains check comes before the lookup, so a missing setting falls through to the
        ' normal path instead of failing. When the setting is true, the whole posting is handed to
        ' OperDetailPosting2.
        If CommonRes.GlobalSettings.Contains("SingleMfgLot") AndAlso CommonRes.GetBool(CommonRes.GlobalSettings("SingleMfgLot")) Then
            Return OperDetailPosting2(ds, RecursiveFlag, NoGetInventory)
        End If

        ' Any status past Active has its operation allocation cleared. Nothing or Active instead
        ' clears drawn inventory and allocates again for the current ProcessQty.
        If ds.SafeGet("OperationDetail", "Status", 0) = "Started" _
            Or ds.SafeGet("OperationDetail", "Status", 0) = "Ready" _
            Or ds.SafeGet("OperationDetail", "Status", 0) = "InCompGo" _
            Or ds.SafeGet("OperationDetail", "Status", 0) = "InCompStop" _
            Or ds.SafeGet("OperationDetail", "Status", 0) = "Close" _
            Or ds.SafeGet("OperationDetail", "Status", 0) = "CloseUsr" Then
            ClearOperDetlAllocation(ds.SafeGet("OperationDetail", "ID", 0), "")
        ElseIf ds.SafeGet("OperationDetail", "Status", 0) = Nothing _
            Or ds.SafeGet("OperationDetail", "Status", 0) = "Active" Then
            ClearOperDetlInventory(ds.SafeGet("OperationDetail", "ID", 0), "")
            MakeOperDetlAllocation(ds.SafeGet("OperationDetail", "ID", 0), ds.SafeGet("OperationDetail", "ProcessQty", 0), ds.SafeGet("OperationDetail", "MfgLotID", 0))
        End If

        Dim iActPieces As Integer
        Dim dActTime As DateTime

        Dim dsManager As RKbaseCommon.RKbaseDSManager
        Dim iDepartmentID As Integer


        ' The bit mask returned here drives all later branching. Bits 1 and 2 are always tested as
        ' one pair, and bits 4 and 8 as another. With a mask of 5, the bit-1 branch below wins,
        ' and the bit-4 ElseIf is never reached.
        Dim iLocMask = CommonRes.GetInt(DirectCast(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fGetOperRoutePosition(@PARAM0,null)", ds.SafeGet("OperationDetail", "ID", 0)),
                                                   Object))

        ' This per-route flag is always ORed with the global GetAsmInvOnLast setting. Either one
        ' being true switches assembly inventory handling from the bit-1/2 pair to the bit-4/8
        ' pair.
        Dim ConsumeAsmInvOnLastOper = CommonRes.GetBool(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select ConsumeAsmInvOnLastOper from RouteDef where RouteID=@PARAM0", {ds.SafeGet("OperationDetail", "RouteDefID", 0)}))

        ' Only a Ready, non-cooperative operation draws inventory at this point. The
        ' non-short-circuit And still evaluates every operand.
        If Not NoGetInventory _
            And (ds.SafeGet("OperationDetail", "Status", 0) = "Ready") _
            And (ds.SafeGet("OperationDef", "IsCoop", 0) = False) Then
            ' RouteType M always draws here. Other route types draw only when both bit 1 and bit 2
            ' are clear.
            If (ds.SafeGet("OperationDetail", "RouteType", 0) = "M") Or
                ((iLocMask And 1) = 0 And (iLocMask And 2) = 0) Then
                ' Draws the planned ProcessQty, dated at the corrected server date. A shortage
                ' throws, and the message includes strErr and the department.
                If Not GetOperDetlInventory(ds.SafeGet("OperationDetail", "ID", 0), ds.SafeGet("OperationDetail", "ProcessQty", 0),
                                        ds.SafeGet("WorkUnitGroups", "DepartmentID", 0),
                                        ds.SafeGet("OperationDetail", "RouteType", 0),
                                        iLocMask,
                                        strErr,
                                        ds.SafeGet("OperationDetail", "MultValue", 0),
                                        TelrariaCommon.GetServerDatePartCorrected(),
                                        ConsumeAsmInvOnLastOper) Then
                    Throw New Exception(My.Resources.CustCommon.strNotEnough & strErr & My.Resources.CustCommon.strInDept & " " & ds.SafeGet("WorkUnitGroups", "DepartmentID", 0) _
                                        & vbCrLf & My.Resources.CustCommon.strSupplWH)
                End If
            End If

            ' When time-card rows exist, a Ready operation becomes Started in both the table and
            ' the dataset. The block below then sees Started in the same call.
            If CType(ds, DataSet).Tables("TimeCard").Rows.Count > 0 Then
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update OperationDetail set Status='Started' where ID=@PARAM0", ds.SafeGet("OperationDetail",
                                                                                                                                       "ID",
                                                                                                                                       0))
                ds.SafeSet("Started", "OperationDetail", "Status", 0)
            End If
        End If

        ' Two checks run with different flags. A result of 1 from the first closes the operation;
        ' a result of 2 from the second marks it InCompGo. Any other result leaves it Started.
        If ds.SafeGet("OperationDetail", "Status", 0) = "Started" Then
            If CheckOperIsClose(ds.SafeGet("OperationDetail", "ID", 0), True) = 1 Then
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update OperationDetail set Status='Close' where ID=@PARAM0", ds.SafeGet("OperationDetail",
                                                                                                                                       "ID",
                                                                                                                                       0))
                ds.SafeSet("Close", "OperationDetail", "Status", 0)
            ElseIf CheckOperIsClose(ds.SafeGet("OperationDetail", "ID", 0), False) = 2 Then
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update OperationDetail set Status='InCompGo' where ID=@PARAM0", ds.SafeGet("OperationDetail",
                                                                                                                                       "ID",
                                                                                                                                       0))
                ds.SafeSet("InCompGo", "OperationDetail", "Status", 0)
            End If
        End If

        ' The lot allocation is cleared for RouteType M in any non-Active status. For RouteType A
        ' it is cleared only at finishing statuses, and only when assembly consumption is not
        ' deferred.
        If (iLocMask And 1) > 0 Or (iLocMask And 2) > 0 Then
            If (ds.SafeGet("OperationDetail", "RouteType", 0) = "M") _
                And CommonRes.InList(ds.SafeGet("OperationDetail", "Status", 0), {"Started", "Ready", "InCompGo", "InCompStop", "Close", "CloseUsr"}) Then
                ClearMfgLotAllocation(ds.SafeGet("OperationDetail", "MfgLotID", 0), "")
            ElseIf (ds.SafeGet("OperationDetail", "RouteType", 0) = "A") _
            And Not (CommonRes.SettingBool("GetAsmInvOnLast") Or ConsumeAsmInvOnLastOper) _
            And CommonRes.InList(ds.SafeGet("OperationDetail", "Status", 0), {"InCompGo", "InCompStop", "Close", "CloseUsr"}) Then
                ClearMfgLotAllocation(ds.SafeGet("OperationDetail", "MfgLotID", 0), "")
            End If
        ElseIf (iLocMask And 4) > 0 Or (iLocMask And 8) > 0 Then
            If (ds.SafeGet("OperationDetail", "RouteType", 0) = "A") _
            And (CommonRes.SettingBool("GetAsmInvOnLast") Or ConsumeAsmInvOnLastOper) _
                       And CommonRes.InList(ds.SafeGet("OperationDetail", "Status", 0), {"InCompGo", "InCompStop", "Close", "CloseUsr"}) Then
                ClearMfgLotAllocation(ds.SafeGet("OperationDetail", "MfgLotID", 0), "")
            End If
        End If

        If (ds.SafeGet("OperationDetail", "Status", 0) = "Close" Or ds.SafeGet("OperationDetail", "Status", 0) = "CloseUsr") Or
             ds.SafeGet("OperationDetail", "Status", 0) = "InCompGo" Or
                ds.SafeGet("OperationDetail", "Status", 0) = "InCompStop" Then

            iDepartmentID = ds.SafeGet("WorkUnitGroups", "DepartmentID", 0)
            ' The IIf picks which bit pair authorises the assembly draw. For example, with both
            ' deferral flags false and a mask of 2, it tests (2 And 1) Or (2 And 2), which is
            ' true. The quantity is good plus scrap plus setup, dated at the actual end time.
            If Not NoGetInventory _
                And (ds.SafeGet("OperationDetail", "RouteType", 0) = "A") And
                (IIf(CommonRes.SettingBool("GetAsmInvOnLast") Or ConsumeAsmInvOnLastOper, (iLocMask And 4) > 0 Or (iLocMask And 8) > 0, (iLocMask And 1) > 0 Or (iLocMask And 2) > 0)) Then
                dActTime = TelrariaCommon.DateCorrected(CommonRes.GetDate(DirectCast(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fActEndTime(@PARAM0)", ds.SafeGet("OperationDetail", "ID", 0)),
                                            Object))).Date
                If Not GetOperDetlInventory(ds.SafeGet("OperationDetail", "ID", 0),
                                        ds.SafeGet("VIEW", "ActGoodQty", 0) + ds.SafeGet("VIEW", "ActScrapQty", 0) +
                                            ds.SafeGet("VIEW", "ActSetupQty", 0),
                                        iDepartmentID,
                                        ds.SafeGet("OperationDetail", "RouteType", 0),
                                        iLocMask,
                                        strErr,
                                        ds.SafeGet("OperationDetail", "MultValue", 0),
                                        dActTime,
                                        ConsumeAsmInvOnLastOper) Then
                    Throw New Exception(My.Resources.CustCommon.strNotEnough & strErr & My.Resources.CustCommon.strInDept & " " & iDepartmentID & vbCrLf & My.Resources.CustCommon.strSupplWH)
                End If
            ElseIf Not NoGetInventory _
                AndAlso CommonRes.InList(ds.SafeGet("OperationDetail", "Status", 0), {"InCompGo", "InCompStop"}) _
                AndAlso ds.SafeGet("OperationDetail", "RouteType", 0) = "M" _
                AndAlso ds.SafeGet("OperationDef", "IsCoop", 0) = False Then
                ' A non-cooperative RouteType M operation at InCompGo or InCompStop draws its
                ' actual total (good plus scrap plus setup). It always passes False for the
                ' assembly deferral flag.
                dActTime = TelrariaCommon.DateCorrected(CommonRes.GetDate(DirectCast(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fActEndTime(@PARAM0)", ds.SafeGet("OperationDetail", "ID", 0)),
                                                     Object))).Date
                If Not GetOperDetlInventory(ds.SafeGet("OperationDetail", "ID", 0),
                                        ds.SafeGet("VIEW", "ActGoodQty", 0) + ds.SafeGet("VIEW", "ActScrapQty", 0) +
                                        ds.SafeGet("VIEW", "ActSetupQty", 0),
                                        iDepartmentID,
                                        ds.SafeGet("OperationDetail", "RouteType", 0),
                                        iLocMask,
                                        strErr,
                                        ds.SafeGet("OperationDetail", "MultValue", 0),
                                        dActTime,
                                        False) Then
                    Throw New Exception(My.Resources.CustCommon.strNotEnough & strErr & My.Resources.CustCommon.strInDept & " " & iDepartmentID & vbCrLf & My.Resources.CustCommon.strSupplWH)
                End If

            End If
        End If

        ' A non-optional finished operation records ActGoodQty as its result. InCompStop is
        ' excluded here, so the inner InList check only removes InCompGo. Compensation therefore
        ' happens only for Close or CloseUsr on routes other than A.
        If (ds.SafeGet("OperationDetail", "Status", 0) = "Close" Or
            ds.SafeGet("OperationDetail", "Status", 0) = "CloseUsr" Or
            ds.SafeGet("OperationDetail", "Status", 0) = "InCompGo") And
                ds.SafeGet("OperationDetail", "IsOptional", 0) = False Then
            PutOperDetlResult(ds.SafeGet("OperationDetail", "ID", 0), ds.SafeGet("VIEW", "ActGoodQty", 0), ds.SafeGet("MfgLot", "ComponentFinish", 0), ds.SafeGet("OperationDetail", "RouteDefID", 0), ds.SafeGet("OperationDetail", "MfgLotID", 0), ds.SafeGet("MfgLot", "Quality", 0))
            'Inventory
            If ds.SafeGet("OperationDetail", "RouteType", 0) <> "A" AndAlso Not CommonRes.InList(ds.SafeGet("OperationDetail", "Status", 0), {"InCompGo", "InCompStop"}) Then
                CompensateOperDetlInventory(ds.SafeGet("OperationDetail", "ID", 0), ds.SafeGet("OperationDetail", "ProcessQty", 0), ds.SafeGet("VIEW", "ActGoodQty", 0) + ds.SafeGet("VIEW", "ActScrapQty", 0) + ds.SafeGet("VIEW", "ActSetupQty", 0), ds.SafeGet("WorkUnitGroups", "DepartmentID", 0))
            End If
        ElseIf (ds.SafeGet("OperationDetail", "Status", 0) = "Close" Or
                ds.SafeGet("OperationDetail", "Status", 0) = "CloseUsr" Or
                ds.SafeGet("OperationDetail", "Status", 0) = "InCompGo") And
                ds.SafeGet("OperationDetail", "IsOptional", 0) = True Then

            'get Qtyed of previous operation
            iActPieces = GetOperPrevQty(ds.SafeGet("OperationDetail", "ID", 0))

            ' An optional operation derives its good quantity from the previous operation. For
            ' example, 100 previous pieces minus 3 scrap and 2 setup gives 95.
            PutOperDetlResult(ds.SafeGet("OperationDetail", "ID", 0), iActPieces -
                (ds.SafeGet("VIEW", "ActScrapQty", 0) + ds.SafeGet("VIEW", "ActSetupQty", 0)), ds.SafeGet("MfgLot", "ComponentFinish", 0), ds.SafeGet("OperationDetail", "RouteDefID", 0), ds.SafeGet("OperationDetail", "MfgLotID", 0), ds.SafeGet("MfgLot", "Quality", 0))
            'update alocation ---invctrl only 
            If ds.SafeGet("OperationDetail", "RouteType", 0) <> "A" Then
                ' Unlike the non-optional branch, compensation here also runs at InCompGo.
                CompensateOperDetlInventory(ds.SafeGet("OperationDetail", "ID", 0), ds.SafeGet("OperationDetail", "ProcessQty", 0), ds.SafeGet("VIEW", "ActGoodQty", 0) + ds.SafeGet("VIEW", "ActScrapQty", 0) + ds.SafeGet("VIEW", "ActSetupQty", 0), ds.SafeGet("WorkUnitGroups", "DepartmentID", 0))
            End If
        End If

        ' The lot is touched only when bit 4 or 8 is set, or the status is InCompStop, and the
        ' caller did not pass RecursiveFlag.
        If ds.SafeGet("OperationDetail", "Status", 0) = "Close" Or
            ds.SafeGet("OperationDetail", "Status", 0) = "CloseUsr" Or
            ds.SafeGet("OperationDetail", "Status", 0) = "InCompGo" Or
            ds.SafeGet("OperationDetail", "Status", 0) = "InCompStop" Then
            'put MfgLot to active (child lots)
            If ((iLocMask And 4) > 0 Or (iLocMask And 8) > 0 Or ds.SafeGet("OperationDetail", "Status", 0) = "InCompStop") And Not RecursiveFlag Then

                ' The lot status is set to the operation status text. The lot is then reloaded
                ' through a manager sharing the same connection and transaction, so MfgLotPosting
                ' sees this uncommitted update.
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update MfgLot set LotStatus=@PARAM1 where MfgLotID=@PARAM0", ds.SafeGet("OperationDetail", "MfgLotID", 0), ds.SafeGet("OperationDetail", "Status", 0))
                dsManager = New RKbaseCommon.RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
                dsManager.Init("Manufacturing", "MfgLot", New CommonCalcs)

                dsManager.LoadRecord(ds.SafeGet("OperationDetail", "MfgLotID", 0), True)
                MfgLotPosting(dsManager.DS)
            End If
        End If

        'Set next to active
        SetNextOperActive(ds.SafeGet("OperationDetail", "ID", 0), ds.SafeGet("OperationDetail", "Status", 0),
                            ds.SafeGet("OperationDetail", "MfgLotID", 0), ds.SafeGet("OperationDetail", "OrderNum", 0),
                            ds.SafeGet("MfgLot", "LotNo", 0))

        ' SetNextOperActive above runs for every status, including Active and Nothing. The method
        ' then reports success.
        Return True
    End Function

#End Region

#Region "Workforce"

#End Region


End Class
