' Books the material and component consumption for one manufacturing operation as automatically
' generated "ManufacUsed" rows in InventoryOperations. Any earlier consumption for the operation
' is cleared first. Then each material from fGetOperDetlMaterials is drawn from open receipts in
' the operation's department, with one negative-signed row for each receipt it draws from.
' Depending on the manufacturing type and the operation's position bits, it then draws either the
' assembly's incoming components or the lot's starting component in the same way. All saves go
' through one RKbaseDSManager on the global connection and transaction, and shortages are reported
' through InsuffMatl with a False result.
Option Compare Text

Imports RKbaseCommon
Imports CustomerSpecific

Partial Public Class CommonDAL

    ''' <summary>
    ''' Returns True when every required quantity was booked, and False with InsuffMatl naming the
    ''' short item or items. DepartmentID is ByRef because the assembly settings can replace it, and
    ''' the caller then sees the department actually used.
    ''' </summary>
    Public Shared Function GetOperDetlInventory(OperationDetailID As Long, ProcessQty As Double, ByRef DepartmentID As Integer, MfgType As String, pos As Integer, ByRef InsuffMatl As String, Mult As Integer, MfgDate As Date, Optional ConsumeAsmInvOnLastOper As Boolean = False) As Boolean
        Dim dt As New DataTable
        Dim drInv As DataRow
        Dim GetQty As Double
        Dim drComp As DataRow
        Dim NeedQty As Double
        Dim ExpQty As Double
        Dim MfgLotID As Long
        ' Every later lot query is keyed by MfgLotID, so this lookup has to run before any of
        ' them.
        ExternalFunc.afFileLookUp("OperationDetail", MfgLotID, "MfgLotID", "ID", OperationDetailID)
        Dim i As Integer
        Dim sql$ = "select exact.fMfgLotNeededQuality(@PARAM0)"
        ' i is the quality ceiling: in all three inventory queries, receipts whose Quality (null
        ' counted as 0) is above i are skipped.
        i = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, MfgLotID))
        Dim dtComps As DataTable
        Dim AsmDQty As Double
        Dim opdl As Long
        Dim Component As String
        ' Option Compare Text makes these MfgType comparisons case-insensitive, so "a" takes the
        ' assembly paths too.
        If MfgType = "A" And CommonRes.SettingBool("GetAsmInvOnLast") Then
            ' Raises ProcessQty to the largest good+setup+scrap total reported on any operation of
            ' the lot. For example, a ProcessQty of 50 becomes 55 if an operation reported 55.
            AsmDQty = CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select max(isnull(exact.fActGoodQty(ID),0)+isnull(exact.fActSetupQty(ID),0)+isnull(exact.fActScrapQty(ID),0)) from OperationDetail where MfgLotID=@PARAM0", MfgLotID))
            ProcessQty = Math.Max(ProcessQty, AsmDQty)
            ' With this setting the draw comes from the department of the lot's first operation by
            ' OrderNum, not the caller's department.
            DepartmentID = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select top 1 g.DepartmentID from OperationDetail o,OperationDef d,WorkUnitGroups g  where o.OperationID=d.OperationID and d.MachineGroupID=g.ID and o.MfgLotID=@PARAM0 order by OrderNum", MfgLotID)
            opdl = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select top 1 ID from OperationDetail where MfgLotID=@PARAM0 order by OrderNum", MfgLotID)
        ElseIf MfgType = "A" And ConsumeAsmInvOnLastOper Then
            DepartmentID = GetLastNotQCOperDep(OperationDetailID)
        End If
        ' This runs before the zero-quantity exit, so a ProcessQty below 0.001 still clears and
        ' returns True without booking anything.
        ClearOperDetlInventory(OperationDetailID, "")
        If ProcessQty < 0.001 Then Return True
        sql$ = "select * from exact.fGetOperDetlMaterials(@PARAM0)"
        dtComps = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, OperationDetailID)
        ' One manager is reused for every row added below, so all saves share the global
        ' transaction.
        Dim iMgr As New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        iMgr.Init("Manufacturing", "InventoryOperations", New CommonCalcs())
        iMgr.LoadRecord(0, True)
        For Each drComp In dtComps.Rows
            ' The needed amount scales with the rate. For example, an ExpenseRate of 0.25 with a
            ' ProcessQty of 40 needs 10.
            NeedQty = CommonRes.GetDbl(drComp("ExpenseRate")) * ProcessQty
            If NeedQty < 0.0000001 Then Continue For
            ' Only open, active, positive receipts that are not themselves draws (SourceOperID is
            ' null) qualify, and ordering by ID takes the oldest first.
            sql$ = "select * from InventoryOperations where EntityID=@PARAM0 and isnull(Closed,'0')='0' and Status='1' and DepartmentID=@PARAM1 and SignQty>0 and SourceOperID is null and isnull(Quality,0)<=@PARAM2 Order By [ID]"
            dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, drComp("MaterialCode"), DepartmentID, i)
            ' For example, if 10 is needed and the receipts have 4 and 8 available, the first draw
            ' takes 4 (leaving 6) and the second takes 6, leaving 6-8 = -2, which ends the loop.
            For Each drInv In dt.Rows
                ExpQty = LotHelper.GetInvOperAvailableQty(CInt(drInv("ID")))
                If ExpQty > 0.0000001 Then
                    If NeedQty <= ExpQty Then
                        GetQty = NeedQty
                    Else
                        GetQty = ExpQty
                    End If
                    iMgr.AddNew(True)
                    iMgr.DS.SafeSet(drComp("EntityType"), "InventoryOperations", "EntityType", 0)
                    iMgr.DS.SafeSet(drComp("MaterialCode"), "InventoryOperations", "EntityID", 0)
                    iMgr.DS.SafeSet(drComp("UnitCode"), "InventoryOperations", "UnitCode", 0)
                    iMgr.DS.SafeSet("1", "InventoryOperations", "Status", 0)
                    iMgr.DS.SafeSet(MfgDate, "InventoryOperations", "Date", 0)
                    iMgr.DS.SafeSet(DepartmentID, "InventoryOperations", "DepartmentID", 0)
                    iMgr.DS.SafeSet("ManufacUsed", "InventoryOperations", "OperationCode", 0)
                    iMgr.DS.SafeSet(GetQty, "InventoryOperations", "Qty", 0)
                    ' Qty is positive and SignQty negative, so the row counts as an outflow.
                    ' SourceOperID on the next lines ties it to the receipt it drew from.
                    iMgr.DS.SafeSet(-GetQty, "InventoryOperations", "SignQty", 0)
                    iMgr.DS.SafeSet(OperationDetailID, "InventoryOperations", "SourceID", 0)
                    iMgr.DS.SafeSet(OperationDetailID, "InventoryOperations", "OperationDetailID", 0)
                    iMgr.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy", 0)
                    iMgr.DS.SafeSet(True, "InventoryOperations", "AutoGenerated", 0)
                    iMgr.DS.SafeSet(drInv("ID"), "InventoryOperations", "SourceOperID", 0)
                    iMgr.DS.SafeSet(drInv("Quality"), "InventoryOperations", "Quality", 0)
                    iMgr.Save()
                    ' This is called after every draw, including partial ones that leave the
                    ' receipt with quantity remaining.
                    LotHelper.SetInvOperClosedStatus(CommonRes.GetInt(drInv("ID")))
                    ' ExpQty is subtracted rather than GetQty, so NeedQty goes negative once the
                    ' need is covered; only a positive remainder means a shortage.
                    NeedQty -= ExpQty
                End If
                If NeedQty < 0.000001 Then Exit For
            Next
            ' A shortage on a basic material aborts the call. Rows already saved during this call
            ' are not removed here.
            If NeedQty > 0.0000001 And CommonRes.GetBool(drComp("IsBasic")) Then
                InsuffMatl = drComp("MaterialCode")
                Return False 'Insufficient material 
            ElseIf NeedQty > 0.0000001 Then
                ' A non-basic shortage is still booked in full as a row with no SourceOperID, so
                ' it is consumed without a matching receipt.
                iMgr.AddNew(True)
                iMgr.DS.SafeSet(drComp("EntityType"), "InventoryOperations", "EntityType", 0)
                iMgr.DS.SafeSet(drComp("MaterialCode"), "InventoryOperations", "EntityID", 0)
                iMgr.DS.SafeSet(drComp("UnitCode"), "InventoryOperations", "UnitCode", 0)
                iMgr.DS.SafeSet("1", "InventoryOperations", "Status", 0)
                iMgr.DS.SafeSet(MfgDate, "InventoryOperations", "Date", 0)
                iMgr.DS.SafeSet(DepartmentID, "InventoryOperations", "DepartmentID", 0)
                iMgr.DS.SafeSet("ManufacUsed", "InventoryOperations", "OperationCode", 0)
                iMgr.DS.SafeSet(NeedQty, "InventoryOperations", "Qty", 0)
                iMgr.DS.SafeSet(-NeedQty, "InventoryOperations", "SignQty", 0)
                iMgr.DS.SafeSet(OperationDetailID, "InventoryOperations", "SourceID", 0)
                iMgr.DS.SafeSet(OperationDetailID, "InventoryOperations", "OperationDetailID", 0)
                iMgr.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy", 0)
                iMgr.DS.SafeSet(True, "InventoryOperations", "AutoGenerated", 0)
                iMgr.Save()
            End If
        Next
        If MfgType = "A" Then
            ' When either on-last option is active, the components are drawn on the last operation
            ' (or the POS_FINSEC_LASTTOFIN2ND position); otherwise they are drawn on the start
            ' operation. ProcessQty is above 0.001 here because of the earlier return.
            If CBool(IIf(CommonRes.SettingBool("GetAsmInvOnLast") Or ConsumeAsmInvOnLastOper, (pos And MFGOPERpos.POS_LAST) > 0 Or (pos And MFGOPERpos.POS_FINSEC_LASTTOFIN2ND) > 0, (pos And MFGOPERpos.POS_START) > 0)) AndAlso ProcessQty > 0 Then
                ' ComponentFinish of the lot is passed to fGetAssemblyInComponents with
                ' ProcessQty, so the Qty it returns for each component is already the full amount
                ' needed.
                Component = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select m.ComponentFinish from MfgLot m,OperationDetail o where o.MfgLotID=m.MfgLotID and o.[ID]=@PARAM0", OperationDetailID))
                sql$ = "select * from exact.fGetAssemblyInComponents(@PARAM0,@PARAM1,@PARAM2) order by Serial"
                dtComps = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, MfgLotID, Component, ProcessQty)
                For Each drComp In dtComps.Rows
                    NeedQty = CommonRes.GetDbl(drComp("Qty"))
                    ' Receipts that best correspond to this lot come first, then higher quality,
                    ' then older rows.
                    sql$ = "select *,exact.fMfgLotCorresp(@PARAM2,exact.fGetInvOperMfgLot(ID),'A') as Corr from InventoryOperations where EntityID=@PARAM0 and isnull(Closed,'0')='0' and Status='1' and DepartmentID=@PARAM1 and SignQty>0 and SourceOperID is null and isnull(Quality,0)<=@PARAM3 Order By Corr desc,Quality desc, [ID]"
                    dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, drComp("ComponentID"), DepartmentID, MfgLotID, i)
                    For Each drInv In dt.Rows
                        ExpQty = LotHelper.GetInvOperAvailableQty(CInt(drInv("ID")))
                        If ExpQty > 0.0000001 Then
                            If NeedQty <= ExpQty Then
                                GetQty = NeedQty
                            Else
                                GetQty = ExpQty
                            End If
                            iMgr.AddNew(True)
                            iMgr.DS.SafeSet("Comp", "InventoryOperations", "EntityType", 0)
                            iMgr.DS.SafeSet(drComp("ComponentID"), "InventoryOperations", "EntityID", 0)
                            iMgr.DS.SafeSet(drComp("UnitCode"), "InventoryOperations", "UnitCode", 0)
                            iMgr.DS.SafeSet("1", "InventoryOperations", "Status", 0)
                            iMgr.DS.SafeSet(MfgDate, "InventoryOperations", "Date", 0)
                            iMgr.DS.SafeSet(DepartmentID, "InventoryOperations", "DepartmentID", 0)
                            iMgr.DS.SafeSet("ManufacUsed", "InventoryOperations", "OperationCode", 0)
                            iMgr.DS.SafeSet(GetQty, "InventoryOperations", "Qty", 0)
                            iMgr.DS.SafeSet(-GetQty, "InventoryOperations", "SignQty", 0)
                            iMgr.DS.SafeSet(OperationDetailID, "InventoryOperations", "OperationDetailID", 0)
                            iMgr.DS.SafeSet(OperationDetailID, "InventoryOperations", "SourceID", 0)
                            iMgr.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy", 0)
                            iMgr.DS.SafeSet(True, "InventoryOperations", "AutoGenerated", 0)
                            iMgr.DS.SafeSet(drInv("ID"), "InventoryOperations", "SourceOperID", 0)
                            iMgr.DS.SafeSet(drInv("Quality"), "InventoryOperations", "Quality", 0)
                            iMgr.Save()
                            LotHelper.SetInvOperClosedStatus(CommonRes.GetInt(drInv("ID")))
                            NeedQty -= ExpQty
                        End If
                        If NeedQty < 0.000001 Then Exit For
                    Next
                    If NeedQty > 0.0000001 Then
                        ' Shortages are collected instead of returned, so every short component
                        ' gets listed. The names are appended to whatever the caller passed in.
                        InsuffMatl = InsuffMatl & drComp("ComponentID") & ", "
                    End If
                Next
                ' In VB a Nothing string equals "", so an empty InsuffMatl counts as no shortage.
                ' The trims turn "C1, C2, " into "C1, C2".
                If InsuffMatl <> Nothing Then
                    InsuffMatl = InsuffMatl.Trim.TrimEnd(",")
                    Return False
                End If
            End If
        Else
            ' In the non-assembly case the lot's ComponentBegin is read; it is only used on the
            ' start or FIN2ND positions, and only when it is not empty.
            Component = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select m.ComponentBegin from MfgLot m,OperationDetail o where o.MfgLotID=m.MfgLotID and o.[ID]=@PARAM0", OperationDetailID))
            If ((pos And MFGOPERpos.POS_START) > 0 Or (pos And MFGOPERpos.POS_FIN2ND) > 0) And Component <> Nothing Then
                ' The guard prevents division by zero. For example, a ProcessQty of 12 with Mult 4
                ' needs 3, and Mult 0 is treated as 1.
                If Mult <= 0 Then Mult = 1
                NeedQty = Math.Round(ProcessQty / Mult, 5)
                sql$ = "select i.*,exact.fMfgLotCorresp(@PARAM2,exact.fGetInvOperMfgLot(i.ID),null) as Corr from InventoryOperations i where i.EntityID=@PARAM0 and i.Status='1' and isnull(i.Closed,'0')='0' and i.DepartmentID=@PARAM1 and i.SignQty>0 and i.SourceOperID is null and isnull(Quality,0)<=@PARAM3 Order By Corr desc,i.[ID]"
                dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, Component, DepartmentID, MfgLotID, i)
                For Each drInv In dt.Rows
                    ExpQty = LotHelper.GetInvOperAvailableQty(CInt(drInv("ID")))
                    If ExpQty > 0.0000001 Then
                        If NeedQty <= ExpQty Then
                            GetQty = NeedQty
                        Else
                            GetQty = ExpQty
                        End If
                        iMgr.AddNew(True)
                        iMgr.DS.SafeSet("Comp", "InventoryOperations", "EntityType", 0)
                        iMgr.DS.SafeSet(Component, "InventoryOperations", "EntityID", 0)
                        ' Here the unit comes from the receipt row, because this path has no
                        ' component row to take it from.
                        iMgr.DS.SafeSet(drInv("UnitCode"), "InventoryOperations", "UnitCode", 0)
                        iMgr.DS.SafeSet("1", "InventoryOperations", "Status", 0)
                        iMgr.DS.SafeSet(MfgDate, "InventoryOperations", "Date", 0)
                        iMgr.DS.SafeSet(DepartmentID, "InventoryOperations", "DepartmentID", 0)
                        iMgr.DS.SafeSet("ManufacUsed", "InventoryOperations", "OperationCode", 0)
                        iMgr.DS.SafeSet(GetQty, "InventoryOperations", "Qty", 0)
                        iMgr.DS.SafeSet(-GetQty, "InventoryOperations", "SignQty", 0)
                        iMgr.DS.SafeSet(OperationDetailID, "InventoryOperations", "SourceID", 0)
                        iMgr.DS.SafeSet(OperationDetailID, "InventoryOperations", "OperationDetailID", 0)
                        iMgr.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy", 0)
                        iMgr.DS.SafeSet(True, "InventoryOperations", "AutoGenerated", 0)
                        iMgr.DS.SafeSet(drInv("ID"), "InventoryOperations", "SourceOperID", 0)
                        iMgr.DS.SafeSet(drInv("Quality"), "InventoryOperations", "Quality", 0)
                        iMgr.Save()
                        LotHelper.SetInvOperClosedStatus(CommonRes.GetInt(drInv("ID")))
                        NeedQty -= ExpQty
                    End If
                    If NeedQty < 0.000001 Then Exit For
                Next
                ' This path returns at the first shortage and, unlike a non-basic material, books
                ' no unlinked row for the remainder.
                If NeedQty > 0.0000001 Then
                    InsuffMatl = Component
                    Return False 'Insufficient material 
                End If
            End If
        End If
        ' This is reached when nothing was short, or when the component stage was skipped for this
        ' position or type.
        Return True
    End Function


End Class
