' Posts manufacturing consumption for an operation detail as negative InventoryOperations records
' drawn from open stock receipts, and posts the matching returns. GetContainerInventory works out
' what is needed: first the operation's materials, then either the assembly components or the
' single disassembly input. It draws from matching receipts oldest first and links each draw to
' its receipt through SourceOperID. It reports the new IDs through InvOpers and LotIDs, and stops
' with False and the short item in InsuffMatl when stock runs out. ReturnOperDetlInventory walks
' those linked draws back and writes positive ManufacComp records until the requested quantity is
' covered. Both methods save through an RKbaseDSManager bound to the global helper's connection
' and transaction, so records already saved when a method returns False stay in that transaction
' for the caller to commit or roll back.
Option Compare Text
Imports System.Data.SqlClient
Imports CsvHelper
Imports Itenso.TimePeriod
Imports RKbaseCommon

Partial Public Class CommonDAL
    ''' <summary>
    ''' Returns True when every need that must be covered was covered. pos is a bit mask: 1 enables
    ''' assembly components, 1 or 2 enables the disassembly input, and 4 enables the group-pack
    ''' step. Mult divides the disassembly quantity. GetAvailableOnly turns some shortages from a
    ''' False result into partial draws.
    ''' </summary>
    Public Shared Function GetContainerInventory(OperationDetailID As Long, ContainerID As Integer, ContainerGoodQty As Double, ContainerScrapQty As Double, DepartmentID As Integer, MfgType As String, pos As Integer, ByRef InsuffMatl As String, Mult As Integer, Optional GetAvailableOnly As Boolean = False, Optional ByRef LotIDs As Dictionary(Of Integer, Object()) = Nothing, Optional ManufacDate As Date = #12:00:00 AM#, Optional ByRef InvOpers As List(Of Integer) = Nothing) As Boolean
        Dim LotQty, SubQty, MultQty As Double
        ' Good and scrap pieces both consume stock, so every need is computed from their sum.
        Dim qty = ContainerGoodQty + ContainerScrapQty

        ' LotIDs is always replaced, so it only ever holds lots drawn by this call. InvOpers is
        ' kept when the caller passes one, which lets IDs build up across several calls.
        LotIDs = New Dictionary(Of Integer, Object())
        If InvOpers Is Nothing Then
            InvOpers = New List(Of Integer)
        End If
        Dim dtMaterials As New DataTable
        ' The default Date value counts as "not given" and falls back to today's server date. A
        ' given date is cut to its date part, because it is later compared against receipt dates
        ' with <=.
        If ManufacDate <> CDate(Nothing) Then
            ManufacDate = ManufacDate.Date
        Else
            ManufacDate = CommonRes.GetServerDatePart
        End If

        Dim sql As String = ""

        Dim rwNeed As DataRow
        Dim MfgLotID As Long

        ' Fills MfgLotID from the OperationDetail row; the quality limit and the assembly and
        ' disassembly queries below all depend on it.
        ExternalFunc.afFileLookUp("OperationDetail", MfgLotID, "MfgLotID", "ID", OperationDetailID)

        Dim MfgLotQty As Integer

        sql = "select exact.fMfgLotNeededQuality(@PARAM0)"
        ' Despite its name, this value is used below only as the upper bound on a receipt's
        ' Quality.
        MfgLotQty = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, MfgLotID))

        If ContainerID > 0 Then
            ' Runs only for a positive ContainerID, and before any new consumption records for
            ' that container are written.
            ClearContainerInventory(OperationDetailID, ContainerID, False)
        End If

        sql = "select * from exact.fGetOperDetlMaterials(@PARAM0)"
        Dim dtNeed As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, OperationDetailID)
        ' One manager is reused for every record written below. After each Save, SafeGet on row 0
        ' reads the ID of the record just saved.
        Dim dsMan As New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        dsMan.Init("Manufacturing", "InventoryOperations", New CommonCalcs)
        dsMan.LoadRecord(0, True)

        For Each rwNeed In dtNeed.Rows
            ' ExpenseRate is a per-piece rate. For example, a rate of 0.5 with 6 good and 2 scrap
            ' pieces gives a need of 4.
            SubQty = CommonRes.GetDbl(rwNeed("ExpenseRate")) * qty
            ' Candidate receipts must be open, have Status 1, be in the same department, have a
            ' positive SignQty, not come from another operation, be within the quality limit and
            ' be dated no later than the manufacturing date. Ordering by Date and then ID consumes
            ' the oldest stock first.
            sql = "select * from InventoryOperations where EntityID=@PARAM0 and isnull(Closed,'0')='0' and Status='1' and DepartmentID=@PARAM1 and SignQty>0 and SourceOperID is null and isnull(Quality,0)<=@PARAM2 
                and Date<=@PARAM3 Order By Date,[ID]"
            dtMaterials = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, rwNeed("MaterialCode"), DepartmentID, MfgLotQty, ManufacDate)

            For Each rwFound As DataRow In dtMaterials.Rows
                ' The available amount comes from LotHelper rather than from the row, because
                ' earlier draws may already have reduced it.
                LotQty = LotHelper.GetInvOperAvailableQty(CInt(rwFound("ID")))
                If LotQty > 0.0000001 Then
                    ' Each draw takes the smaller of the remaining need and what the receipt still
                    ' has.
                    If SubQty <= LotQty Then
                        MultQty = SubQty
                    Else
                        MultQty = LotQty
                    End If
                    dsMan.AddNew(True)
                    dsMan.DS.SafeSet(rwNeed("EntityType"), "InventoryOperations", "EntityType", 0)
                    dsMan.DS.SafeSet(rwNeed("MaterialCode"), "InventoryOperations", "EntityID", 0)
                    dsMan.DS.SafeSet(rwNeed("UnitCode"), "InventoryOperations", "UnitCode", 0)
                    dsMan.DS.SafeSet("1", "InventoryOperations", "Status", 0)
                    dsMan.DS.SafeSet(ManufacDate, "InventoryOperations", "Date", 0)
                    dsMan.DS.SafeSet(DepartmentID, "InventoryOperations", "DepartmentID", 0)
                    dsMan.DS.SafeSet("ManufacUsed", "InventoryOperations", "OperationCode", 0)
                    dsMan.DS.SafeSet(MultQty, "InventoryOperations", "Qty", 0)
                    dsMan.DS.SafeSet(-MultQty, "InventoryOperations", "SignQty", 0)
                    dsMan.DS.SafeSet(OperationDetailID, "InventoryOperations", "OperationDetailID", 0)
                    dsMan.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy", 0)
                    dsMan.DS.SafeSet(True, "InventoryOperations", "AutoGenerated", 0)
                    ' SourceOperID ties the draw to its receipt; ReturnOperDetlInventory uses this
                    ' link to send quantities back.
                    dsMan.DS.SafeSet(rwFound("ID"), "InventoryOperations", "SourceOperID", 0)

                    If ContainerID > 0 Then
                        dsMan.DS.SafeSet(ContainerID, "InventoryOperations", "ContainerID", 0)
                    End If

                    dsMan.Save()
                    InvOpers.Add(dsMan.DS.SafeGet("InventoryOperations", "ID", 0))
                    LotHelper.SetInvOperClosedStatus(CommonRes.GetInt(rwFound("ID")))

                    ' The full lot amount is subtracted, not MultQty, so the remainder goes
                    ' negative once a lot covers it. For example, with a need of 7 and lots of 5
                    ' and 4: the first draw takes 5 (remainder 2), the second takes 2 (remainder
                    ' -2), and the loop exits.
                    SubQty -= LotQty
                End If
                If SubQty < 0.000001 Then
                    Exit For
                End If
            Next

            ' A basic material still short fails the whole call, unless GetAvailableOnly is set,
            ' in which case the shortfall is simply left undrawn.
            If SubQty > 0.0000001 And CommonRes.GetBool(rwNeed("IsBasic")) And Not GetAvailableOnly Then
                InsuffMatl = rwNeed("MaterialCode")
                Return False
            ElseIf SubQty > 0.0000001 And Not CommonRes.GetBool(rwNeed("IsBasic")) Then
                dsMan.AddNew(True)
                dsMan.DS.SafeSet(rwNeed("EntityType"), "InventoryOperations", "EntityType", 0)
                dsMan.DS.SafeSet(rwNeed("MaterialCode"), "InventoryOperations", "EntityID", 0)
                dsMan.DS.SafeSet(rwNeed("UnitCode"), "InventoryOperations", "UnitCode", 0)
                dsMan.DS.SafeSet("1", "InventoryOperations", "Status", 0)
                dsMan.DS.SafeSet(ManufacDate, "InventoryOperations", "Date", 0)
                dsMan.DS.SafeSet(DepartmentID, "InventoryOperations", "DepartmentID", 0)
                dsMan.DS.SafeSet("ManufacUsed", "InventoryOperations", "OperationCode", 0)
                dsMan.DS.SafeSet(SubQty, "InventoryOperations", "Qty", 0)
                dsMan.DS.SafeSet(-SubQty, "InventoryOperations", "SignQty", 0)
                dsMan.DS.SafeSet(OperationDetailID, "InventoryOperations", "OperationDetailID", 0)
                dsMan.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy", 0)
                dsMan.DS.SafeSet(True, "InventoryOperations", "AutoGenerated", 0)
                If ContainerID > 0 Then dsMan.DS.SafeSet(ContainerID, "InventoryOperations", "ContainerID", 0)
                dsMan.Save()
                InvOpers.Add(dsMan.DS.SafeGet("InventoryOperations", "ID", 0))
            End If
        Next

        ' Option Compare Text makes this test case-insensitive. Every other MfgType takes the
        ' disassembly branch.
        If MfgType = "A" Then 'Assemblying

            'first take components
            If pos And 1 Then
                ' Components are fetched for the lot's ComponentFinish and the piece count, in
                ' Serial order. Each row's Qty is used as the full need as it stands, with no rate
                ' applied.
                If qty > 0 Then 'Must be at least one item to deduct
                    Dim ComponentFinish As String = CommonRes.GetStr(
                        MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(
                        "select m.ComponentFinish from MfgLot m,OperationDetail o where o.MfgLotID=m.MfgLotID and o.[ID]=@PARAM0",
                        OperationDetailID)
                        )
                    sql = "select * from exact.fGetAssemblyInComponents(@PARAM0,@PARAM1,@PARAM2) order by Serial"
                    Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, MfgLotID, ComponentFinish, qty)
                    For Each rwMSC As DataRow In dt.Rows
                        SubQty = CommonRes.GetDbl(rwMSC("Qty"))
                        ' When the Company setting matches this value, receipts with a higher Corr
                        ' for this manufacturing lot are used first, and date order only breaks
                        ' ties.
                        If CommonRes.SettingStr("Company") = "alrenor" Then
                            sql = "select *,exact.fMfgLotCorresp(@PARAM3,exact.fGetInvOperMfgLot(ID),'A') as Corr from InventoryOperations where EntityID=@PARAM0 and isnull(Closed,'0')='0' and Status='1' and DepartmentID=@PARAM1 and SignQty>0 and SourceOperID is null and isnull(Quality,0)<=@PARAM2 and Date<=@PARAM4 Order By Corr desc,Date,[ID]"
                            dtMaterials = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, rwMSC("ComponentID"), DepartmentID, MfgLotQty, MfgLotID, ManufacDate)
                        Else
                            sql = "select * from InventoryOperations where EntityID=@PARAM0 and isnull(Closed,'0')='0' and Status='1' and DepartmentID=@PARAM1 and SignQty>0 and SourceOperID is null and isnull(Quality,0)<=@PARAM2 and Date<=@PARAM3 Order By Date,[ID]"
                            dtMaterials = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, rwMSC("ComponentID"), DepartmentID, MfgLotQty, ManufacDate)
                        End If

                        For Each rwFound As DataRow In dtMaterials.Rows
                            LotQty = LotHelper.GetInvOperAvailableQty(CInt(rwFound("ID")))
                            If LotQty > 0.0000001 Then
                                If SubQty <= LotQty Then
                                    MultQty = SubQty
                                Else
                                    MultQty = LotQty
                                End If
                                dsMan.AddNew(True)
                                dsMan.DS.SafeSet("Comp", "InventoryOperations", "EntityType", 0)
                                dsMan.DS.SafeSet(rwMSC("ComponentID"), "InventoryOperations", "EntityID", 0)
                                dsMan.DS.SafeSet(rwMSC("UnitCode"), "InventoryOperations", "UnitCode", 0)
                                dsMan.DS.SafeSet("1", "InventoryOperations", "Status", 0)
                                ' ManufacDate was already defaulted at the start, so the first
                                ' branch is the one taken.
                                If ManufacDate <> CDate(Nothing) Then
                                    dsMan.DS.SafeSet(ManufacDate, "InventoryOperations", "Date", 0)
                                Else
                                    dsMan.DS.SafeSet(CommonRes.GetServerDatePart, "InventoryOperations", "Date", 0)
                                End If
                                dsMan.DS.SafeSet(DepartmentID, "InventoryOperations", "DepartmentID", 0)
                                dsMan.DS.SafeSet("ManufacUsed", "InventoryOperations", "OperationCode", 0)
                                dsMan.DS.SafeSet(MultQty, "InventoryOperations", "Qty", 0)
                                dsMan.DS.SafeSet(-MultQty, "InventoryOperations", "SignQty", 0)
                                dsMan.DS.SafeSet(OperationDetailID, "InventoryOperations", "OperationDetailID", 0)
                                dsMan.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy", 0)
                                dsMan.DS.SafeSet(True, "InventoryOperations", "AutoGenerated", 0)
                                dsMan.DS.SafeSet(rwFound("ID"), "InventoryOperations", "SourceOperID", 0)
                                dsMan.DS.SafeSet(ContainerID, "InventoryOperations", "ContainerID", 0)
                                dsMan.Save()
                                LotHelper.SetInvOperClosedStatus(CommonRes.GetInt(rwFound("ID")))
                                ' When the Company setting matches, draws from lot-tracked
                                ' receipts of items with a lot code go into LotIDs, keyed by
                                ' LotMasterID as {quantity, new record ID}. A repeat of the same
                                ' lot adds to that quantity. Only draws that go to neither place
                                ' are added to InvOpers.
                                If CommonRes.SettingStr("Company") = "alrenor" _
                                AndAlso CommonRes.GetInt(rwFound("LotMasterID")) > 0 _
                                AndAlso Not LotIDs.ContainsKey(CommonRes.GetInt(rwFound("LotMasterID"))) _
                                AndAlso AlrenorCommon.HasLotCode(CommonRes.GetStr(rwFound("EntityID"))) Then
                                    LotIDs.Add(CommonRes.GetInt(rwFound("LotMasterID")), {MultQty, dsMan.DS.SafeGet("InventoryOperations", "ID", 0)})
                                ElseIf CommonRes.SettingStr("Company") = "alrenor" _
                            AndAlso CommonRes.GetInt(rwFound("LotMasterID")) > 0 _
                            AndAlso LotIDs.ContainsKey(CommonRes.GetInt(rwFound("LotMasterID"))) Then
                                    LotIDs(CommonRes.GetInt(rwFound("LotMasterID")))(0) += MultQty
                                Else
                                    InvOpers.Add(dsMan.DS.SafeGet("InventoryOperations", "ID", 0))
                                End If
                                SubQty -= LotQty
                            End If
                            If SubQty < 0.000001 Then
                                Exit For
                            End If
                        Next

                        ' A component shortage always fails, even when GetAvailableOnly is set.
                        If SubQty > 0.0000001 Then
                            InsuffMatl = rwMSC("ComponentID")
                            Return False
                        End If
                    Next
                End If
            End If
        Else 'Disassemblying

            ' The lot's ComponentBegin is the single item consumed when disassembling; if it is
            ' empty, nothing is drawn in this branch.
            Dim ComponentBegin As String = CommonRes.GetStr(
                        MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(
                        "select m.ComponentBegin from MfgLot m,OperationDetail o where o.MfgLotID=m.MfgLotID and o.[ID]=@PARAM0",
                        OperationDetailID)
                        )
            ' And binds tighter than Or here, so the block runs when bit 1 or bit 2 of pos is set
            ' and ComponentBegin is non-empty.
            If (pos And 1 Or pos And 2) And ComponentBegin <> Nothing Then
                SubQty = qty

                If Mult <= 0 Then
                    Mult = 1
                End If

                ' One input unit yields Mult pieces, so the need is rounded up. For example, 10
                ' pieces with Mult 4 gives 2.5, which becomes 3; a Mult of zero or less is treated
                ' as 1.
                SubQty = Math.Ceiling(SubQty / Mult)

                ' Receipts are ranked by Corr against this manufacturing lot first, then oldest
                ' first, for every company.
                sql = "select i.*,exact.fMfgLotCorresp(@PARAM2,exact.fGetInvOperMfgLot(i.ID),null) as Corr from InventoryOperations i where i.EntityID=@PARAM0 and i.Status='1' and isnull(i.Closed,'0')='0' and i.DepartmentID=@PARAM1 and i.SignQty>0 and i.SourceOperID is null and isnull(Quality,0)<=@PARAM3 and i.Date<=@PARAM4 Order By Corr desc,Date,i.[ID]"
                dtMaterials = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, ComponentBegin, DepartmentID, MfgLotID, MfgLotQty, ManufacDate)

                For Each rwFound As DataRow In dtMaterials.Rows
                    LotQty = LotHelper.GetInvOperAvailableQty(CInt(rwFound("ID")))
                    If LotQty > 0.0000001 Then
                        If SubQty <= LotQty Then
                            MultQty = SubQty
                        Else
                            MultQty = LotQty
                        End If
                        dsMan.AddNew(True)
                        dsMan.DS.SafeSet("Comp", "InventoryOperations", "EntityType", 0)
                        dsMan.DS.SafeSet(ComponentBegin, "InventoryOperations", "EntityID", 0)
                        dsMan.DS.SafeSet(rwFound("UnitCode"), "InventoryOperations", "UnitCode", 0)
                        dsMan.DS.SafeSet("1", "InventoryOperations", "Status", 0)
                        dsMan.DS.SafeSet(ManufacDate, "InventoryOperations", "Date", 0)
                        dsMan.DS.SafeSet(DepartmentID, "InventoryOperations", "DepartmentID", 0)
                        dsMan.DS.SafeSet("ManufacUsed", "InventoryOperations", "OperationCode", 0)
                        dsMan.DS.SafeSet(MultQty, "InventoryOperations", "Qty", 0)
                        dsMan.DS.SafeSet(-MultQty, "InventoryOperations", "SignQty", 0)
                        dsMan.DS.SafeSet(OperationDetailID, "InventoryOperations", "OperationDetailID", 0)
                        dsMan.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy", 0)
                        dsMan.DS.SafeSet(True, "InventoryOperations", "AutoGenerated", 0)
                        dsMan.DS.SafeSet(rwFound("ID"), "InventoryOperations", "SourceOperID", 0)
                        dsMan.DS.SafeSet(ContainerID, "InventoryOperations", "ContainerID", 0)
                        dsMan.Save()
                        ' Unlike the assembly branch, each disassembly draw goes into InvOpers,
                        ' even when it is also recorded in LotIDs.
                        InvOpers.Add(dsMan.DS.SafeGet("InventoryOperations", "ID", 0))
                        LotHelper.SetInvOperClosedStatus(CommonRes.GetInt(rwFound("ID")))
                        If CommonRes.SettingStr("Company") = "alrenor" _
                            AndAlso CommonRes.GetInt(rwFound("LotMasterID")) > 0 _
                            AndAlso AlrenorCommon.HasLotCode(CommonRes.GetStr(rwFound("EntityID"))) _
                            AndAlso Not LotIDs.ContainsKey(CommonRes.GetInt(rwFound("LotMasterID"))) Then
                            LotIDs.Add(CommonRes.GetInt(rwFound("LotMasterID")), {MultQty, dsMan.DS.SafeGet("InventoryOperations", "ID", 0)})
                        ElseIf CommonRes.SettingStr("Company") = "alrenor" _
                           AndAlso CommonRes.GetInt(rwFound("LotMasterID")) > 0 _
                           AndAlso LotIDs.ContainsKey(CommonRes.GetInt(rwFound("LotMasterID"))) Then
                            LotIDs(CommonRes.GetInt(rwFound("LotMasterID")))(0) += MultQty
                        End If
                        SubQty -= LotQty
                    End If
                    If SubQty < 0.000001 Then
                        Exit For
                    End If
                Next

                If SubQty > 0.0000001 And Not GetAvailableOnly Then
                    InsuffMatl = ComponentBegin
                    Return False
                End If
            End If
        End If

        ' InsuffMatl is cleared first, so after a failure it holds only what GetGroupPacks
        ' reports. This step uses only the good quantity.
        If CommonRes.SettingStr("Company") = "alrenor" Then
            If pos And 4 Then
                InsuffMatl = ""
                If Not AlrenorCommon.GetGroupPacks(OperationDetailID, ContainerID, ContainerGoodQty, DepartmentID, MfgLotQty, InsuffMatl, GetAvailableOnly, ManufacDate) Then
                    Return False
                End If
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' Sends back up to ReturnQty of EntityID that this operation detail consumed, and returns
    ''' False when more than a tiny tolerance could not be returned. With no matching draws and a
    ''' positive ReturnQty it returns False; with ReturnQty of zero or less nothing is written and
    ''' it returns True.
    ''' </summary>
    Public Shared Function ReturnOperDetlInventory(OperationDetailID As Long, EntityID As String, EntityType As String, ReturnQty As Double) As Boolean
        Dim dt As New DataTable
        Dim sql As String
        Dim rw As DataRow
        Dim dtFound As DataTable
        Dim SubQty As Double
        Dim ReturnLeft As Double = ReturnQty
        Dim MfgLotID As Long

        ' Draws are summed per source receipt and walked from the highest SourceOperID down.
        ' Return records written here have no SourceOperID, so they never show up in this query.
        sql = "select EntityType,EntityID,UnitCode,DepartmentID,SourceOperID,sum(abs(SignQty)) as SumQty from InventoryOperations where OperationDetailID=@PARAM0 and EntityID=@PARAM1 and EntityType=@PARAM2 and OperationCode in ('ManufacUsed','ManufacComp') and SignQty<0 and SourceOperID is not null group by EntityType,EntityID,UnitCode,DepartmentID,SourceOperID order by SourceOperID desc"
        dtFound = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, OperationDetailID, EntityID, EntityType)
        Dim rwFound As DataRow
        Dim dsMan As New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        dsMan.Init("Manufacturing", "InventoryOperations", New CommonCalcs)
        dsMan.LoadRecord(0, True)

        For Each rw In dtFound.Rows
            ' For example, if ReturnQty is 8 and the groups sum to 5 and 6, the first return is 5,
            ' leaving 3; the second return is 3, leaving 0, and the loop stops.
            SubQty = Math.Min(CommonRes.GetDbl(rw("SumQty")), ReturnLeft)
            If SubQty > 0 Then
                dsMan.AddNew(True)
                dsMan.DS.SafeSet(rw("EntityType"), "InventoryOperations", "EntityType", 0)
                dsMan.DS.SafeSet(rw("EntityID"), "InventoryOperations", "EntityID", 0)
                dsMan.DS.SafeSet(rw("UnitCode"), "InventoryOperations", "UnitCode", 0)
                dsMan.DS.SafeSet("1", "InventoryOperations", "Status", 0)
                dsMan.DS.SafeSet(TelrariaCommon.GetServerDatePartCorrected(), "InventoryOperations", "Date", 0)
                dsMan.DS.SafeSet(rw("DepartmentID"), "InventoryOperations", "DepartmentID", 0)
                dsMan.DS.SafeSet("ManufacComp", "InventoryOperations", "OperationCode", 0)
                dsMan.DS.SafeSet(SubQty, "InventoryOperations", "Qty", 0)
                ' Returns carry a positive SignQty, so they add the quantity back to stock in the
                ' same department.
                dsMan.DS.SafeSet(SubQty, "InventoryOperations", "SignQty", 0)
                dsMan.DS.SafeSet(OperationDetailID, "InventoryOperations", "SourceID", 0)
                dsMan.DS.SafeSet(OperationDetailID, "InventoryOperations", "OperationDetailID", 0)
                dsMan.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy", 0)
                dsMan.DS.SafeSet(True, "InventoryOperations", "AutoGenerated", 0)
                ' The lot, manufacturing lot and quality are copied from the source receipt so the
                ' returned stock keeps those attributes; when the lookup finds nothing, those
                ' fields are left unset.
                ExternalFunc.afFileLookUp("InventoryOperations", rwFound, "LotMasterID,MfgLotID,Quality", "ID", CommonRes.GetInt(rw("SourceOperID")))
                If Not rwFound Is Nothing Then
                    dsMan.DS.SafeSet(rwFound("LotMasterID"), "InventoryOperations", "LotMasterID", 0)
                    dsMan.DS.SafeSet(rwFound("MfgLotID"), "InventoryOperations", "MfgLotID", 0)
                    dsMan.DS.SafeSet(rwFound("Quality"), "InventoryOperations", "Quality", 0)
                End If
                dsMan.Save()
            End If
            ReturnLeft -= SubQty
            If ReturnLeft <= 0 Then
                Exit For
            End If
        Next

        If ReturnLeft > 0.0000001 Then
            Return False
        End If

        Return True

    End Function

End Class
