' Posts manufacturing lot status changes and carries their effects to allocations, operations and
' orders. MfgLotPosting reads a lot's LotStatus. An in-process lot has its allocation rebuilt. A
' finished lot has its allocation cleared, its MfgDate set and the first operation of related
' run-1 lots activated. Once every lot of an order is finished, the order is closed and posted.
' CloseMfgOrderLots and SetInProcOrderLots set lot statuses for an order and post each lot, while
' CloseMfgLotOpers closes open operations through OperDetailPosting. Every query and DS manager
' uses GlobalMSSqlHelper's shared connection and transaction, so all changes land in the caller's
' transaction.
Option Compare Text
Option Strict Off

Imports RKbaseCommon
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.MSSqlHelper


Partial Public Class CommonDAL

    ''' <summary>
    ''' Expects ds to hold one lot, and reads row 0 of the MfgLot, MfgOrder2MfgLot, VIEW and
    ''' OperationDetail tables.
    ''' </summary>
    Public Shared Sub MfgLotPosting(ds As RKbaseDataSet)

        Dim Master As Boolean

        ' A lot with no MfgOrder2MfgLot rows skips allocation here, even when it is InProc.
        If ds.SafeGet("MfgLot", "LotStatus", 0) = "InProc" AndAlso ds.Tables("MfgOrder2MfgLot").Rows.Count > 0 Then
            'ако има Малки операции може да има, а може и да няма
            If ds.SafeGet("VIEW", "MfgType", 0) = "A" Then
                ' For MfgType "A", any operation already in a finished status sets Master, which
                ' stops the allocation from being rebuilt.
                If ds.Tables("OperationDetail").Compute("Count(ID)", "Status in ('Close','CloseUsr','InCompGo','InCompStop')") > 0 Then Master = True
            End If
            If Not Master Then
                ' Only the order in row 0 is passed, even if the lot belongs to several orders.
                CommonDAL.MakeMfgLotAllocation(ds.SafeGet("MfgLot", "MfgLotID", 0), ds.SafeGet("MfgOrder2MfgLot", "MfgOrderID", 0), ds.SafeGet("VIEW", "MfgType", 0), ds.SafeGet("MfgLot", "ComponentFinish", 0), ds.SafeGet("MfgLot", "ComponentBegin", 0), ds.SafeGet("MfgLot", "LotQty", 0))
            End If
        ElseIf InList(ds.SafeGet("MfgLot", "LotStatus", 0), "Close", "CloseUsr", "InCompGo", "InCompStop") Then
            CommonDAL.ClearMfgLotAllocation(ds.SafeGet("MfgLot", "MfgLotID", 0), "")
            Dim qry As String
            Dim mfgDate As Date
            ' For VelreTor the date is read first so DateCorrected can adjust it before writing;
            ' other clients set it directly in SQL.
            If CurrentClient.Client = RKBaseClients.VelreTor Then
                qry = "select exact.fMfgLotMfgDate(@PARAM0)"
                mfgDate = GetDate(GlobalMSSqlHelper.ExecuteScalar(qry, ds.SafeGet("MfgLot", "MfgLotID", 0)))
                ' If GetDate returns the default Date, no date is written.
                If mfgDate <> Nothing Then
                    mfgDate = TelrariaCommon.DateCorrected(mfgDate)
                    GlobalMSSqlHelper.ExecuteNonQuery("update MfgLot set MfgDate=@PARAM1 where MfgLotID=@PARAM0", ds.SafeGet("MfgLot", "MfgLotID", 0), mfgDate)
                End If
            Else
                qry = "update MfgLot set MfgDate=exact.fMfgLotMfgDate(MfgLotID) where MfgLotID=@PARAM0"
                GlobalMSSqlHelper.ExecuteNonQuery(qry, ds.SafeGet("MfgLot", "MfgLotID", 0))
            End If
            'Ако е първата образувала се партида, първата операция да става Active
            qry = "select ml2.MfgLotID from MfgOrder2MfgLot ml,MfgOrderRelations mr,MfgOrder2MfgLot ml2 where ml.MfgLotID=@PARAM0 and mr.ChildID=ml.MfgOrderID  and mr.ParentID=ml2.MfgOrderID and ml2.RunNo=1"
            ' Finds the RunNo 1 lots of the parent orders (MfgOrderRelations.ParentID) of this
            ' lot's orders.
            Dim dt As DataTable = GlobalMSSqlHelper.LoadDataTable(qry, False, ds.SafeGet("MfgLot", "MfgLotID", 0))
            qry = "update OperationDetail set Status='Active' where MfgLotID=@PARAM0 and OrderNum=1 and isnull(Status,'')=''"
            Dim ready As Boolean
            For Each dr As DataRow In dt.Rows
                ' The first operation of a parent lot becomes Active only when
                ' fCheckFirstOperIsActive returns true. Operations that already have a status are
                ' left as they are.
                ready = GetBool(GlobalMSSqlHelper.ExecuteScalar("select exact.fCheckFirstOperIsActive(null,@PARAM0)", dr("MfgLotID")))
                If ready Then GlobalMSSqlHelper.ExecuteNonQuery(qry, dr("MfgLotID"))
            Next
        End If

        'Close second level operations if MfgLot is closed
        If ds.SafeGet("MfgLot", "LotStatus", 0) = "CloseUsr" Then
            ' Uses the default range, so every open operation of the lot takes the status CloseUsr
            ' with master set to True.
            CloseMfgLotOpers(ds.SafeGet("MfgLot", "MfgLotID", 0), "CloseUsr")
        End If

        ' LotStatus is read again here, so lots closed by CloseMfgOrderLots also reach the order
        ' check.
        If InList(ds.SafeGet("MfgLot", "LotStatus", 0), "CloseUsr", "Close", "InCompGo", "InCompStop") Then
            'change order status if all lots closed
            Dim qry As String = "select distinct MfgOrderID from MfgOrder2MfgLot where MfgLotID=@PARAM0"
            Dim dt As DataTable = GlobalMSSqlHelper.LoadDataTable(qry, False, ds.SafeGet("MfgLot", "MfgLotID", 0))
            ' A count of zero means no lot of that order is left in an unfinished status, with
            ' null counted as unfinished.
            qry = "select count(*) from MfgLot l,MfgOrder2MfgLot m where m.MfgOrderID=@PARAM0 and l.MfgLotID=m.MfgLotID and isnull(l.LotStatus,'') not in ('Close','CloseUsr','InCompGo','InCompStop')"
            Dim dsm As New RKbaseDSManager
            Dim firstRec As Boolean = True
            ' Binding to the shared connection and transaction lets the loaded orders see the
            ' updates made above in the same transaction.
            dsm = New RKbaseDSManager(GlobalMSSqlHelper.Connection, GlobalMSSqlHelper.Transaction)
            dsm.Init("Manufacturing", "MfgOrder", New CommonCalcs())
            For Each dr As DataRow In dt.Rows
                If GetInt(GlobalMSSqlHelper.ExecuteScalar(qry, dr("MfgOrderID"))) = 0 Then
                    ' Orders already in CloseUsr keep that status, but they are still loaded and
                    ' posted.
                    GlobalMSSqlHelper.ExecuteScalar("update MfgOrder set OrderStatus='Close' where MfgOrderID=@PARAM0 and OrderStatus<>'CloseUsr'", dr("MfgOrderID"))
                    ' firstRec is True only on the first LoadRecord of the loop.
                    dsm.LoadRecord(dr("MfgOrderID"), firstRec)
                    firstRec = False
                    MfgOrderPosting(dsm.DS)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Checks the last operation of the order's highest-RunNo lot. If its machine group has
    ''' LaborReporting false, that operation is marked IsOptional. When no group is found, isnull
    ''' yields 1, so the operation stays mandatory.
    ''' </summary>
    Public Shared Sub MarkLastOperationOptional(mfgOrderID As Integer)
        'Ако последната операция е от вида "чакане" (напр. 'механична обработка на блокове и работи') или подобна
        'маркирай опирацията като IsOptional.
        Dim Qry As String = "select top 1 od.ID, isnull(wug.LaborReporting,1) LaborReporting FROM OperationDetail od
join MfgLot l on l.MfgLotID=od.MfgLotID
join MfgOrder2MfgLot m2l on m2l.MfgLotID=l.MfgLotID
join OperationDef o on o.OperationID=od.OperationID
left join WorkUnitGroups wug on wug.ID=o.MachineGroupID
where m2l.MfgOrderID=@PARAM0
order by m2l.RunNo desc, od.OrderNum DESC"
        Dim dt As DataTable = GlobalMSSqlHelper.LoadDataTable(Qry, False, mfgOrderID)
        ' Because of top 1 the table has zero or one row, and an order with no operations is left
        ' unchanged.
        If dt.Rows.Count = 1 AndAlso Not GetBool(dt.Rows(0)("LaborReporting")) Then
            GlobalMSSqlHelper.ExecuteNonQuery("update OperationDetail set IsOptional=1 where ID=@PARAM0", dt.Rows(0)("ID"))
        End If

    End Sub

    ''' <summary>
    ''' With StartNum and EndNum both 0, every open operation is closed and posted with master True.
    ''' Otherwise only operations with OrderNum from StartNum to EndNum inclusive are closed, with
    ''' master False. For example, StartNum=3 with EndNum=0 selects nothing.
    ''' </summary>
    Public Shared Sub CloseMfgLotOpers(MfgLotID As Long, Status As String, Optional StartNum As Integer = 0, Optional EndNum As Integer = 0)

        'Затварят се всички отворени операции за партидата
        'В този случай не е нужно да се коригира нищо в Allocation
        Dim dsm As New RKbaseDSManager(GlobalMSSqlHelper.Connection, GlobalMSSqlHelper.Transaction)
        dsm.Init("Manufacturing", "OperDetail", New CommonCalcs())
        Dim first As Boolean = True

        Dim dt As DataTable
        Dim master As Boolean
        If StartNum = 0 And EndNum = 0 Then
            ' An open operation here is one whose status is null, empty, Active or Ready.
            dt = GlobalMSSqlHelper.LoadDataTable("select * from OperationDetail where MfgLotID=@PARAM0 and (isnull(Status,'') in ('','Active','Ready'))", False, MfgLotID)
            master = True
        Else
            dt = GlobalMSSqlHelper.LoadDataTable("select * from OperationDetail where MfgLotID=@PARAM0 and (isnull(Status,'') in ('','Active','Ready')) and OrderNum>=@PARAM1 and OrderNum<=@PARAM2", False, MfgLotID, StartNum, EndNum)
        End If

        For Each dr As DataRow In dt.Rows
            dsm.LoadRecord(dr("ID"), first)
            first = False
            dsm.DS.SafeSet(Status, "OperationDetail", "Status", 0)
            dsm.Save()
            ' Each operation is saved before it is posted. A failed posting throws and stops the
            ' loop, so the operations already handled remain saved in the caller's transaction.
            If Not OperDetailPosting(dsm.DS, master, False) Then Throw New Exception("OperationDetail #" & dsm.DS.SafeGet("OperationDetail", "ID", 0) & " posting fails")
        Next

    End Sub

    ''' <summary>
    ''' Closes the order's lots that have an empty or InProc status. Each lot is posted, which can
    ''' close the order once its last lot is finished.
    ''' </summary>
    Public Shared Sub CloseMfgOrderLots(MfgOrderID As Long, Status As String)

        Dim dsm As New RKbaseDSManager(GlobalMSSqlHelper.Connection, GlobalMSSqlHelper.Transaction)
        dsm.Init("Manufacturing", "MfgLot", New CommonCalcs())
        Dim first As Boolean = True
        Dim dt As DataTable = GlobalMSSqlHelper.LoadDataTable("select m.MfgLotID,m.LotStatus from MfgOrder2MfgLot ml,MfgLot m where ml.MfgLotID=m.MfgLotID and ml.MfgOrderID=@PARAM0 and (isnull(LotStatus,'') in ('','InProc'))", False, MfgOrderID)
        For Each dr As DataRow In dt.Rows
            dsm.LoadRecord(dr("MfgLotID"), first)
            first = False
            ' A lot linked to more than one order raises an error instead of being closed through
            ' this order.
            If dsm.DS.Tables("MfgOrder2MfgLot").Rows.Count > 1 And (dsm.DS.SafeGet("MfgLot", "LotStatus", 0) = "InProc" Or dsm.DS.SafeGet("MfgLot", "LotStatus", 0) = "Started" Or dsm.DS.SafeGet("MfgLot", "LotStatus", 0) = "InCompGo" Or dsm.DS.SafeGet("MfgLot", "LotStatus", 0) = "") Then
                Throw New InvalidOperationException("Партида # " & dsm.DS.SafeGet("MfgLot", "MfgLotID", 0) & " участва в друга производствена поръчка и трябва да бъде затворена индивидуално.")
            End If
            dsm.DS.SafeSet(Status, "MfgLot", "LotStatus", 0)
            dsm.Save()
            MfgLotPosting(dsm.DS)
        Next

    End Sub

    ''' <summary>
    ''' Only lots with an empty status receive Status. Each is posted, so Status "InProc" leads
    ''' MfgLotPosting to rebuild the lot's allocation.
    ''' </summary>
    Public Shared Sub SetInProcOrderLots(MfgOrderID As Long, Status As String)

        Dim dsm As New RKbaseDSManager(GlobalMSSqlHelper.Connection, GlobalMSSqlHelper.Transaction)
        dsm.Init("Manufacturing", "MfgLot", New CommonCalcs())
        Dim first As Boolean = True
        For Each dr As DataRow In GlobalMSSqlHelper.LoadDataTable("select m.MfgLotID,m.LotStatus from MfgOrder2MfgLot ml,MfgLot m where ml.MfgLotID=m.MfgLotID and ml.MfgOrderID=@PARAM0 and (isnull(LotStatus,'')='')", False, MfgOrderID).Rows
            dsm.LoadRecord(dr("MfgLotID"), first)
            first = False
            dsm.DS.SafeSet(Status, "MfgLot", "LotStatus", 0)
            dsm.Save()
            MfgLotPosting(dsm.DS)
        Next

    End Sub

End Class
