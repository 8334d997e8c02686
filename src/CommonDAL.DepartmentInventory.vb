' Creates and undoes inventory consumption rows in the InventoryOperations table for manufacturing
' work, all through the shared global SQL helper and its transaction. CheckAsmOperInventory only
' checks whether a department's open stock covers every component of an assembly lot, without
' writing anything. GetInventoryFromDepartment writes negative-quantity rows that draw on earlier
' positive rows, linked by SourceOperID, and posts each one. The three Clear routines delete such
' rows by operation detail, tech order or container. Every write or delete is followed by
' LotHelper.SetInvOperClosedStatus on the source row, so the source's closed flag is handled by
' that one call in both directions.
Option Compare Text

Imports System.Data.SqlClient
Imports RKbaseCommon
Imports System.Data.OleDb
Imports Itenso.TimePeriod
Imports System.Security
Imports CsvHelper
Imports System.ServiceModel
Imports System.Windows.Forms
Partial Public Class CommonDAL

    ''' <summary>
    ''' Returns True only when every component's required quantity is covered by available stock.
    ''' False also covers "not checked": a non-assembly MfgType, the GetAsmInvOnLast setting off, or
    ''' a route position with bit 4 or 8 set. DepartmentID is returned as the department of the
    ''' lot's first operation. Short component IDs are appended to InsuffMatl, so a non-empty value
    ''' passed in also leads to False.
    ''' </summary>
    Public Shared Function CheckAsmOperInventory(OperationDetailID As Long, MfgType As String, ByRef DepartmentID As Integer, ByRef InsuffMatl As String) As Boolean
        If MfgType <> "A" Or Not CommonRes.SettingBool("GetAsmInvOnLast") Then Return False
        Dim MfgLotID As Long
        ExternalFunc.afFileLookUp("OperationDetail", MfgLotID, "MfgLotID", "ID", OperationDetailID)


        Dim dtComp As DataTable, rowComp As DataRow
        Dim tmpQty As Double, AvlQty As Double, MoveQty As Double, NeededQuality As String
        Dim AsmQty As Double

        Dim QualitySQL As String = "select exact.fMfgLotNeededQuality(@PARAM0)"
        ' The scalar goes through GetInt and is then stored as a string, and it is later sent as
        ' the quality ceiling in the component query.
        NeededQuality = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(QualitySQL, MfgLotID))

        Dim FirstOperDetlID As Long
        Dim RoutePos As Integer = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fGetOperRoutePosition(@PARAM0,null)", OperationDetailID))
        If (RoutePos And 4) > 0 Or (RoutePos And 8) > 0 Then Return False
        ' Takes the largest good + setup + scrap total over all operation details of the lot, so
        ' the component demand is sized by the furthest-progressed operation.
        AsmQty = CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select max(isnull(exact.fActGoodQty(ID),0)+isnull(exact.fActSetupQty(ID),0)+isnull(exact.fActScrapQty(ID),0)) from OperationDetail where MfgLotID=@PARAM0", MfgLotID))
        ' The department comes from the machine group of the lowest-OrderNum operation, and the
        ' stock check below is limited to that department.
        DepartmentID = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select top 1 g.DepartmentID from OperationDetail o,OperationDef d,WorkUnitGroups g  where o.OperationID=d.OperationID and d.MachineGroupID=g.ID and o.MfgLotID=@PARAM0 order by OrderNum", MfgLotID)
        FirstOperDetlID = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select top 1 ID from OperationDetail where MfgLotID=@PARAM0 order by OrderNum", MfgLotID)

        Dim CompMfgLot As String = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select m.ComponentFinish from MfgLot m,OperationDetail o where o.MfgLotID=m.MfgLotID and o.[ID]=@PARAM0", OperationDetailID))
        Dim SQLcmd As String = "select * from exact.fGetAssemblyInComponents(@PARAM0,@PARAM1,@PARAM2) order by Serial"
        ' Each returned row gives a ComponentID and the Qty needed for AsmQty assemblies.
        Dim dtAsm As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(SQLcmd, False, MfgLotID, CompMfgLot, AsmQty)
        For Each rowAsm As DataRow In dtAsm.Rows
            tmpQty = CommonRes.GetDbl(rowAsm.Item("Qty"))
            ' Candidates are open, active, positive, original (not derived) stock rows at or below
            ' the needed quality. Rows that better match the lot by fMfgLotCorresp come first,
            ' then higher quality, then the oldest ID.
            SQLcmd = "select *,exact.fMfgLotCorresp(@PARAM2,exact.fGetInvOperMfgLot(ID),'A') as Corr from InventoryOperations where EntityID=@PARAM0 and isnull(Closed,'0')='0' and Status='1' and DepartmentID=@PARAM1 and SignQty>0 and SourceOperID is null and isnull(Quality,0)<=@PARAM3 Order By Corr desc,Quality desc, [ID]"
            dtComp = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(SQLcmd, False, rowAsm.Item("ComponentID"), DepartmentID, MfgLotID, NeededQuality)
            For Each rowComp In dtComp.Rows
                ' MoveQty is computed but never written, because this method only simulates the
                ' draw. Only tmpQty matters.
                AvlQty = LotHelper.GetInvOperAvailableQty(rowComp.Item("ID"))
                If AvlQty > 0.0000001 Then
                    If (tmpQty <= AvlQty) Then MoveQty = tmpQty Else MoveQty = AvlQty
                    tmpQty -= AvlQty
                End If
                ' Example: needing 5 against available 3 then 4 leaves tmpQty at 2, then -2, and
                ' the loop exits. With only the 3 available, 2 remains and the component is
                ' listed.
                If (tmpQty < 0.000001) Then Exit For
            Next
            If (tmpQty > 0.0000001) Then
                InsuffMatl = InsuffMatl & rowAsm("ComponentID") & ", "
            End If
        Next

        If InsuffMatl <> Nothing Then
            ' "C1, C2, " becomes "C1, C2," after Trim and "C1, C2" after TrimEnd.
            InsuffMatl = InsuffMatl.Trim.TrimEnd(","c)
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' Optional integer IDs default to 0 and dates to Date.MinValue, so "&gt; 0" and "= Nothing"
    ''' tests mean "not supplied". Returns False only when the FIFO draw below cannot cover Qty.
    ''' Rows already saved for earlier sources are left in place.
    ''' </summary>
    Public Shared Function GetInventoryFromDepartment(DepartmentID As Integer, EntityID As String, EntityType As String, Qty As Double, _
                                                     OperType As String, SourceID As String, Optional SourceOperID As Integer = Nothing, _
                                                     Optional NeededQuality As Integer = 100, Optional ScrapStatementDetailID As Integer = Nothing, _
                                                     Optional FixedQuality As Boolean = False, Optional WarehouseMasterID As Integer = Nothing, _
                                                     Optional Notes As String = "", Optional TechOrderHeaderID As Integer = Nothing, _
                                                     Optional SalesOrderHeaderID As Integer = Nothing, _
                                                     Optional OperDate As Date = Nothing, Optional OperationDetailID As Long = Nothing, _
                                                     Optional SourceDate As Date = Nothing, Optional AccExpenseCenterID As Integer = Nothing, _
                                                     Optional SourceContainerID As Integer = Nothing) As Boolean
        ' The manager shares the global connection and transaction, so the saves and postings
        ' below take part in whatever transaction the caller opened.
        Dim EntitiyesDS As New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        EntitiyesDS.Init("Manufacturing", "InventoryOperations", New CommonCalcs)
        EntitiyesDS.LoadRecord(0, True)

        Dim EntUnitCode As String
        Dim dtOperations As DataTable, OperSQL As String
        Dim tmpQty As Double, AvlQty As Double, MoveQty As Double, SourceQuality As Object = Nothing
        ' Defaults to the server date, which also caps which stock rows are eligible in the
        ' non-SourceDate query.
        If OperDate = Nothing Then OperDate = TelrariaCommon.GetServerDatePartCorrected()

        EntUnitCode = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.GetEntityUnitCode(@PARAM0,@PARAM1)", EntityType, EntityID)
        ' With an explicit source row, one consumption of the full Qty is written against it
        ' without checking its available quantity.
        If SourceOperID > 0 Then
            EntitiyesDS.AddNew(True)
            EntitiyesDS.DS.SafeSet(EntityType, "InventoryOperations", "EntityType")
            EntitiyesDS.DS.SafeSet(EntityID, "InventoryOperations", "EntityID")
            EntitiyesDS.DS.SafeSet(EntUnitCode, "InventoryOperations", "UnitCode")
            EntitiyesDS.DS.SafeSet("1", "InventoryOperations", "Status")
            EntitiyesDS.DS.SafeSet(OperDate, "InventoryOperations", "Date")
            EntitiyesDS.DS.SafeSet(DepartmentID, "InventoryOperations", "DepartmentID")
            EntitiyesDS.DS.SafeSet(OperType, "InventoryOperations", "OperationCode")
            EntitiyesDS.DS.SafeSet(Qty, "InventoryOperations", "Qty")
            EntitiyesDS.DS.SafeSet(-Qty, "InventoryOperations", "SignQty")
            EntitiyesDS.DS.SafeSet(SourceID, "InventoryOperations", "SourceID")
            ExternalFunc.afFileLookUp("InventoryOperations", SourceQuality, "Quality", "ID", SourceOperID)
            ' Copies the source row's Quality so the consumption carries the same grade as the
            ' stock it draws on.
            EntitiyesDS.DS.SafeSet(SourceQuality, "InventoryOperations", "Quality")
            If OperationDetailID > 0 Then EntitiyesDS.DS.SafeSet(OperationDetailID, "InventoryOperations", "OperationDetailID")
            EntitiyesDS.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy")
            EntitiyesDS.DS.SafeSet(True, "InventoryOperations", "AutoGenerated")
            EntitiyesDS.DS.SafeSet(SourceOperID, "InventoryOperations", "SourceOperID")
            If WarehouseMasterID > 0 Then EntitiyesDS.DS.SafeSet(WarehouseMasterID, "InventoryOperations", "MoveToWrhID")
            EntitiyesDS.DS.SafeSet(Notes, "InventoryOperations", "Notes")
            If TechOrderHeaderID > 0 Then EntitiyesDS.DS.SafeSet(TechOrderHeaderID, "InventoryOperations", "TechOrderHeaderID")
            If SalesOrderHeaderID > 0 Then EntitiyesDS.DS.SafeSet(SalesOrderHeaderID, "InventoryOperations", "SalesOrderHeaderID")
            If ScrapStatementDetailID > 0 Then EntitiyesDS.DS.SafeSet(ScrapStatementDetailID, "InventoryOperations", "ScrapStatementDetailID")
            If AccExpenseCenterID > 0 Then EntitiyesDS.DS.SafeSet(AccExpenseCenterID, "InventoryOperations", "AccExpenseCenterID")
            ' Save must come before the source is closed and before posting, because posting reads
            ' the just-saved record from EntitiyesDS.DS.
            EntitiyesDS.Save()
            LotHelper.SetInvOperClosedStatus(SourceOperID)

            InventoryOperationsPosting(EntitiyesDS.DS)

        Else
            ' Without SourceDate, any stock dated up to OperDate qualifies. With it, only stock of
            ' exactly that date qualifies.
            If SourceDate = Nothing Then
                ' A FixedQuality request below 100 demands that exact grade. Otherwise any grade
                ' up to NeededQuality is taken. A null Quality counts as 1 in both cases.
                If NeededQuality < 100 And FixedQuality Then
                    OperSQL = "select * from InventoryOperations where EntityID=@PARAM0 and isnull(Closed,'0')='0' and Status='1' and DepartmentID=@PARAM1 and SignQty>0 and SourceOperID is null and isnull(Quality,1)=@PARAM2 and Date<=@PARAM3"
                Else
                    OperSQL = "select * from InventoryOperations where EntityID=@PARAM0 and isnull(Closed,'0')='0' and Status='1' and DepartmentID=@PARAM1 and SignQty>0 and SourceOperID is null and isnull(Quality,1)<=@PARAM2 and Date<=@PARAM3"
                End If
                ' SourceContainerID is always passed as @PARAM4, but it is only referenced when
                ' this filter is appended.
                If SourceContainerID > 0 Then OperSQL &= " and ContainerID=@PARAM4"
                ' Ordering by ID makes the draw first-in, first-out.
                OperSQL &= " Order By [ID]"
                dtOperations = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(OperSQL, False, EntityID, DepartmentID, NeededQuality, OperDate, SourceContainerID)
            Else
                If NeededQuality < 100 And FixedQuality Then
                    OperSQL = "select * from InventoryOperations where EntityID=@PARAM0 and isnull(Closed,'0')='0' and Status='1' and DepartmentID=@PARAM1 and SignQty>0 and SourceOperID is null and isnull(Quality,1)=@PARAM2 and Date=@PARAM3"
                Else
                    OperSQL = "select * from InventoryOperations where EntityID=@PARAM0 and isnull(Closed,'0')='0' and Status='1' and DepartmentID=@PARAM1 and SignQty>0 and SourceOperID is null and isnull(Quality,1)<=@PARAM2 and Date=@PARAM3"
                End If
                If SourceContainerID > 0 Then OperSQL &= " and ContainerID=@PARAM4"
                OperSQL &= " Order By [ID]"
                dtOperations = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(OperSQL, False, EntityID, DepartmentID, NeededQuality, SourceDate, SourceContainerID)
            End If

            tmpQty = Qty
            For Each dr As DataRow In dtOperations.Rows
                AvlQty = LotHelper.GetInvOperAvailableQty(dr("ID"))
                ' Rows with no meaningful remaining quantity are skipped without writing anything.
                If AvlQty > 0.0000001 Then
                    ' Example: Qty 10 against available 4, 0 and 8 writes consumptions of 4 and 6.
                    ' The second row is skipped, and tmpQty goes 6, then -2, which stops the loop.
                    If (tmpQty <= AvlQty) Then MoveQty = tmpQty Else MoveQty = AvlQty
                    EntitiyesDS.AddNew(True)
                    EntitiyesDS.DS.SafeSet(EntityType, "InventoryOperations", "EntityType")
                    EntitiyesDS.DS.SafeSet(EntityID, "InventoryOperations", "EntityID")
                    EntitiyesDS.DS.SafeSet(EntUnitCode, "InventoryOperations", "UnitCode")
                    EntitiyesDS.DS.SafeSet("1", "InventoryOperations", "Status")
                    EntitiyesDS.DS.SafeSet(OperDate, "InventoryOperations", "Date")
                    EntitiyesDS.DS.SafeSet(DepartmentID, "InventoryOperations", "DepartmentID")
                    EntitiyesDS.DS.SafeSet(OperType, "InventoryOperations", "OperationCode")
                    EntitiyesDS.DS.SafeSet(MoveQty, "InventoryOperations", "Qty")
                    EntitiyesDS.DS.SafeSet(-MoveQty, "InventoryOperations", "SignQty")
                    If OperationDetailID > 0 Then EntitiyesDS.DS.SafeSet(OperationDetailID, "InventoryOperations", "OperationDetailID")
                    EntitiyesDS.DS.SafeSet(SourceID, "InventoryOperations", "SourceID")
                    EntitiyesDS.DS.SafeSet(dr("Quality"), "InventoryOperations", "Quality")
                    EntitiyesDS.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy")
                    EntitiyesDS.DS.SafeSet(True, "InventoryOperations", "AutoGenerated")
                    ' Linking to the consumed row is what lets the Clear routines find and release
                    ' this consumption later.
                    EntitiyesDS.DS.SafeSet(dr("ID"), "InventoryOperations", "SourceOperID")
                    If WarehouseMasterID > 0 Then EntitiyesDS.DS.SafeSet(WarehouseMasterID, "InventoryOperations", "MoveToWrhID")
                    EntitiyesDS.DS.SafeSet(Notes, "InventoryOperations", "Notes")
                    If TechOrderHeaderID > 0 Then EntitiyesDS.DS.SafeSet(TechOrderHeaderID, "InventoryOperations", "TechOrderHeaderID")
                    If SalesOrderHeaderID > 0 Then EntitiyesDS.DS.SafeSet(SalesOrderHeaderID, "InventoryOperations", "SalesOrderHeaderID")
                    If ScrapStatementDetailID > 0 Then EntitiyesDS.DS.SafeSet(ScrapStatementDetailID, "InventoryOperations", "ScrapStatementDetailID")
                    If AccExpenseCenterID > 0 Then EntitiyesDS.DS.SafeSet(AccExpenseCenterID, "InventoryOperations", "AccExpenseCenterID")
                    EntitiyesDS.Save()
                    LotHelper.SetInvOperClosedStatus(CommonRes.GetInt(dr("ID")))

                    InventoryOperationsPosting(EntitiyesDS.DS)

                    ' The full AvlQty is subtracted, not MoveQty, so tmpQty turns negative on the
                    ' last row, which ends the loop.
                    tmpQty -= AvlQty
                End If
                If (tmpQty < 0.00001) Then Exit For
            Next

            ' The tolerance here, 0.00001, is looser than the 0.0000001 used to decide whether a
            ' row has stock.
            If (tmpQty > 0.00001) Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Deletes the consumption rows tied to an operation detail. The DoNot_ClearOperDetlInventory
    ''' setting turns this into a no-op.
    ''' </summary>
    Public Shared Sub ClearOperDetlInventory(OperationDetailID As Long, Optional OperType As String = "")

        If CommonRes.SettingBool("DoNot_ClearOperDetlInventory") Then Return

        Dim SQLcmd As String, dtComp As DataTable, rowComp As DataRow, SourceOperID As Long
        If OperType = "" Then
            ' With no OperType given, only the ManufacUsed and ManufacComp rows are removed. Other
            ' operation codes on the same detail stay.
            SQLcmd = "select * from InventoryOperations where OperationDetailID=@PARAM0 and OperationCode in ('ManufacUsed','ManufacComp')"
            dtComp = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(SQLcmd, False, OperationDetailID)
        Else
            SQLcmd = "select * from InventoryOperations where OperationDetailID=@PARAM0 and OperationCode=@PARAM1"
            dtComp = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(SQLcmd, False, OperationDetailID, OperType)
        End If

        For Each rowComp In dtComp.Rows
            SourceOperID = CommonRes.GetInt(rowComp.Item("SourceOperID"))
            ' The source ID is read before the delete, because the row holding it is gone
            ' afterwards.
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("delete from InventoryOperations where [ID]=@PARAM0", rowComp.Item("ID"))
            ' Hands the source row to the same closed-status call that GetInventoryFromDepartment
            ' makes after consuming it, now that this consumption no longer exists.
            LotHelper.SetInvOperClosedStatus(SourceOperID)
        Next

    End Sub

    ''' <summary>
    ''' Same delete-then-release loop as ClearOperDetlInventory, keyed by tech order. With no
    ''' OperType it removes every operation code and is not governed by a setting.
    ''' </summary>
    Public Shared Sub ClearTechOrderInventory(TechOrderHeaderID As Integer, Optional OperType As String = "")
        Dim SQLcmd As String, dtComp As DataTable, rowComp As DataRow, SourceOperID As Long
        If OperType = "" Then
            SQLcmd = "select * from InventoryOperations where TechOrderHeaderID=@PARAM0"
            dtComp = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(SQLcmd, False, TechOrderHeaderID)
        Else
            SQLcmd = "select * from InventoryOperations where TechOrderHeaderID=@PARAM0 and OperationCode=@PARAM1"
            dtComp = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(SQLcmd, False, TechOrderHeaderID, OperType)
        End If

        For Each rowComp In dtComp.Rows
            SourceOperID = CommonRes.GetInt(rowComp.Item("SourceOperID"))
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("delete from InventoryOperations where [ID]=@PARAM0", rowComp.Item("ID"))
            LotHelper.SetInvOperClosedStatus(SourceOperID)
        Next

    End Sub

    ''' <summary>
    ''' Removes consumptions tied to one container of an operation detail. With AllContainers, it
    ''' removes those tied to any container, meaning rows with a positive ContainerID.
    ''' </summary>
    Public Shared Sub ClearContainerInventory(OperationDetailID As Long, ContainerID As Integer, Optional AllContainers As Boolean = False)
        Dim SQLcmd As String
        If Not AllContainers Then
            SQLcmd = "select * from InventoryOperations where OperationDetailID=@PARAM0 and ContainerID=@PARAM1"
        Else
            SQLcmd = "select * from InventoryOperations where OperationDetailID=@PARAM0 and isnull(ContainerID,0)>0"
        End If
        Dim dtComp As DataTable, rowComp As DataRow, SourceOperID As Long
        ' ContainerID is passed in both modes, but the AllContainers query has no @PARAM1, so the
        ' value is ignored there.
        dtComp = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(SQLcmd, False, OperationDetailID, ContainerID)

        For Each rowComp In dtComp.Rows
            SourceOperID = CommonRes.GetInt(rowComp.Item("SourceOperID"))
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("delete from InventoryOperations where [ID]=@PARAM0", rowComp.Item("ID"))
            ' Each deleted row's source is handed back to SetInvOperClosedStatus, as in the other
            ' Clear routines.
            LotHelper.SetInvOperClosedStatus(SourceOperID)
        Next
    End Sub

End Class
