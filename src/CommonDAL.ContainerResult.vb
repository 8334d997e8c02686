' Records the good quantity produced in one container on a manufacturing operation as inventory
' and warehouse postings. PutContainerResult first removes earlier Manufac postings for that
' container and lot. Then, for the main product and each additional component of the manufacturing
' lot, it books the quantity into a department, into one or several lots of a final warehouse, or
' into the department of the next operation. The route definition and a route-position flag value
' decide which path is taken. Small query helpers supply department and cooperation checks, and
' SetNextOperActive separately moves the operations that follow a given one to a new status.
' Option Compare Text makes every string comparison here case-insensitive, including the Company
' setting checks.
Option Compare Text

Imports System.Data.SqlClient
Imports CsvHelper
Imports RKbaseCommon
Imports RKbaseControlLib

Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.MSSqlHelperWithAccess

Partial Public Class CommonDAL


#Region "Създаване и обновяване на записи"

    ''' <summary>
    ''' LotIDs maps a source LotMasterID to an array whose element 0 is a quantity weight and
    ''' element 1 an InventoryOperations ID. Shift and QtyPerContainer only feed lot numbering and
    ''' packing. InvOpers lists inventory operations whose SourceID is pointed at the lot created or
    ''' found for the main product.
    ''' </summary>
    Public Shared Sub PutContainerResult(ByVal OperationDetailID As Long, ByVal ContainerID As Integer, ByVal GoodQty As Integer, EntityID As String, ByVal RouteDefID As Integer, ByVal MfgLotID As Long,
                                         Optional ByVal Quality As Integer = 0, Optional ByVal ManufacDate As Date = Nothing, Optional ByRef LotIDs As Dictionary(Of Integer, Object()) = Nothing, _
                                         Optional ByVal Shift As Integer = 0, Optional ByVal QtyPerContainer As Double = 0, Optional InvOpers As List(Of Integer) = Nothing)
        Dim sqlstr As String
        Dim ds As DataTable
        Dim dr As DataRow
        Dim PropDeptID As Integer
        Dim StoreAlways As Boolean
        Dim FinalWrhID As Integer
        Dim FinalLotLicNo As Integer
        Dim EntityList As New Dictionary(Of String, Double)
        Dim ProdType As String
        Dim NewMgr As RKbaseDSManager
        Dim LotNo As String = ""
        Dim newLot As Lot
        Dim newOper As WHOperation
        Dim TotalLotQty As Double
        Dim RemainingQty As Integer
        Dim LotCount As Integer
        Dim LotQuantity As Double
        Dim lotnoinreal As String = ""
        ' The route-position value is used only as bit flags, and only bits 4 and 8 are tested.
        ' When neither bit is set, the sub does nothing apart from normalising the date.
        Dim FCport As Integer = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fGetOperRoutePosition(@PARAM0,null)", OperationDetailID))
        ' A given date loses its time part, and a missing date falls back to the server date.
        ' Every posting below then carries a date with no time.
        If ManufacDate <> Nothing Then ManufacDate = ManufacDate.Date Else ManufacDate = GetServerDatePart()
        ' Without inventory operations given, none are linked to the lot.
        If InvOpers Is Nothing Then InvOpers = New List(Of Integer)
        ' Deleting the previous Manufac inventory operations and warehouse operations for this
        ' container first makes the call repeatable. Calling it again for the same container
        ' replaces the earlier result instead of adding to it.
        If (FCport And 4) > 0 Or (FCport And 8) > 0 Then
            'del all inv oper for mfglot
            sqlstr = "delete from InventoryOperations " & _
                     "from InventoryOperations i,OperationDetail o where i.OperationDetailID=o.ID and o.MfgLotID=@PARAM0 and i.OperationCode=@PARAM1 and i.ContainerID=@PARAM2"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sqlstr, MfgLotID, "Manufac", ContainerID)
            'del all WH oper by existing InvOper anmd lotmasterID
            sqlstr = "select o.LotMasterID from WarehouseOperations o,LotMaster l where o.SourceID=@PARAM0 and l.MfgLotID=@PARAM1 and o.ContainerID=@PARAM2 and o.LotMasterID=l.LotMasterID"
            ds = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlstr, False, OperationDetailID, MfgLotID, ContainerID)
            sqlstr = "delete from WarehouseOperations where LotMasterID=@PARAM0 and ContainerID=@PARAM1"
            For Each dr In ds.Rows
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sqlstr, dr("LotMasterID"), ContainerID)
            Next
            ' A zero quantity therefore only clears earlier results. It also skips the consumption
            ' recalculation at the end.
            If GoodQty = 0 Then
                Exit Sub
            End If

            ' Събираме от плана по какъв сорс е създадена операцията на пристигане - за да знаем към какъв отдел да мръднем след това
            sqlstr = "select * from RouteDef where [RouteID]=@PARAM0"
            ds = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlstr, False, RouteDefID)
            ' The route definition supplies the target department, the final warehouse and
            ' StoreAlways. Without a route row, the flag bit picks a warehouse setting and storing
            ' is forced on.
            If ds.Rows.Count > 0 Then
                dr = ds.Rows(0)
                PropDeptID = GetInt(dr("MoveToDeptID"))
                FinalWrhID = GetInt(dr("MoveToWrhID"))
                StoreAlways = GetBool(dr("StoreAlways"))
            Else
                If FCport And 4 Then
                    FinalWrhID = SettingStr("FinishedWarehouse", 0)
                    StoreAlways = 1
                ElseIf FCport And 8 Then
                    FinalWrhID = SettingInt("NotYetFinishedWarehouse", 0)
                    StoreAlways = 1
                End If

            End If
            'create inetentory oper manufacure
            EntityList.Add(EntityID, 1)
            'add addcomponents to entitylist
            sqlstr = "select * from MfgLotAddComp where MfgLotID=@PARAM0"
            ds = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlstr, False, MfgLotID)
            For Each dr In ds.Rows
                ' A zero component quantity is treated as 1, so the component receives the full
                ' produced quantity.
                EntityList.Add(GetStr(dr("AddComponentID")), IIf(GetDbl(dr("Qty")) = 0, 1, GetDbl(dr("Qty"))))
            Next

            ' GoodQty is overwritten for each entity, so the original container quantity is kept
            ' here.
            Dim tempgQty As Integer = GoodQty
            Dim EntityItem, LotCode As String

            Dim ContainerCodeMtLotNo As String = ""

            Dim EntityCount As Integer = 0

            For Each EntityItem In EntityList.Keys
                EntityCount += 1

                ProdType = GetProductType(EntityItem)
                ' The Double product is assigned to an Integer, so VB rounds it with banker's
                ' rounding. For example, a component factor of 0.5 with 5 produced gives 2.5,
                ' which becomes 2.
                GoodQty = EntityList(EntityItem) * tempgQty

                ' For this Company setting, the lot code comes from the component's LOT_CODE
                ' attribute. A SEMI category product without that attribute gets a fixed code. A
                ' non-empty LotCode later switches lot lookup to matching by a generated lot
                ' number.
                If (SettingStr("Company") = "alrenor") Then
                    LotCode = GetStr(GetComponentAttributeValue(EntityItem, "LOT_CODE"))
                    If (LotCode = Nothing) Then

                        If (GetProductCategoryCode(EntityItem) = "SEMI") Then
                            LotCode = "ZGP"
                        End If
                    End If
                End If
                ' Branch choice per entity: a route department wins. Otherwise, the final
                ' warehouse is used when StoreAlways or bit 4 allows it, either as a single lot or
                ' split over LotIDs. Otherwise the quantity may move to the next operation's
                ' department.
                If PropDeptID > 0 Then
                    ContainerCodeMtLotNo = ""
                    If (SettingStr("Company") = "Rentelio") Then
                        LotCode = GetStr(GetComponentAttributeValue(EntityItem, "LOT_CODE"))
                        If (LotCode = "MT") Then
                            ' For lot code MT, the ContainerCode of the TimeCard row whose ID is
                            ' ContainerID is stored in the inventory operation's Notes.
                            ContainerCodeMtLotNo = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT ContainerCode FROM TimeCard WHERE ID=@PARAM0", ContainerID))

                        End If
                    End If


                    ' The manager reuses the global connection and transaction, so this inventory
                    ' record is saved inside the same transaction as the deletes above.
                    NewMgr = New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
                    NewMgr.Init("Manufacturing", "InventoryOperations", New CommonCalcs)
                    NewMgr.LoadRecord(0, True)
                    NewMgr.AddNew()
                    NewMgr.DS.SafeSet(ProdType, "InventoryOperations", "EntityType")
                    NewMgr.DS.SafeSet(EntityItem, "InventoryOperations", "EntityID")
                    NewMgr.DS.SafeSet(GetProductUnitCode(ProdType, EntityItem), "InventoryOperations", "UnitCode")
                    NewMgr.DS.SafeSet("1", "InventoryOperations", "Status")
                    NewMgr.DS.SafeSet(ManufacDate, "InventoryOperations", "Date")
                    NewMgr.DS.SafeSet(PropDeptID, "InventoryOperations", "DepartmentID")
                    NewMgr.DS.SafeSet("Manufac", "InventoryOperations", "OperationCode")
                    NewMgr.DS.SafeSet(GoodQty, "InventoryOperations", "Qty")
                    ' Qty and SignQty are both the positive produced quantity, so the operation
                    ' books stock into the department.
                    NewMgr.DS.SafeSet(GoodQty, "InventoryOperations", "SignQty")
                    If (SettingStr("Company") = "Rentelio") Then
                        If (ContainerCodeMtLotNo <> Nothing) Then
                            NewMgr.DS.SafeSet(ContainerCodeMtLotNo, "InventoryOperations", "Notes")


                        End If
                    End If

                    NewMgr.DS.SafeSet(OperationDetailID, "InventoryOperations", "OperationDetailID")
                    NewMgr.DS.SafeSet(ContainerID, "InventoryOperations", "ContainerID")
                    NewMgr.DS.SafeSet(CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy")
                    NewMgr.DS.SafeSet(True, "InventoryOperations", "AutoGenerated")
                    If Quality > 0 Then
                        NewMgr.DS.SafeSet(Quality, "InventoryOperations", "Quality")
                    End If
                    NewMgr.Save()
                    'create warehouse operation if is issetfinalwarahouse

                ElseIf FinalWrhID > 0 AndAlso (StoreAlways Or (FCport And 4) > 0) AndAlso (LotIDs Is Nothing OrElse LotIDs.Count = 0) Then

                    'Lot licence numer - открива се или създава....
                    LotNo = ""
                    ' Single-lot path. Without a lot code, the first lot of this manufacturing
                    ' lot, warehouse and entity is reused. With a lot code, the lot number from
                    ' the company helper must also match.
                    If LotCode = Nothing Then
                        sqlstr = "select top 1 LotMasterID from LotMaster where MfgLotID=@PARAM0 AND WarehouseMasterID=@PARAM1 and EntityID=@PARAM2"
                        FinalLotLicNo = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sqlstr, MfgLotID, FinalWrhID, EntityItem))
                    Else
                        ' alrenor lotno by cod 
                        LotNo = AlrenorCommon.GetProductionLotNo(EntityItem, MfgLotID, ManufacDate, Shift, FinalWrhID, "")
                        sqlstr = "select top 1 LotMasterID from LotMaster where MfgLotID=@PARAM0 AND WarehouseMasterID=@PARAM1 and LotNo=@PARAM2 and EntityID=@PARAM3"
                        FinalLotLicNo = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sqlstr, MfgLotID, FinalWrhID, LotNo, EntityItem))

                    End If
                    If FinalLotLicNo > 0 Then
                        newLot = New Lot(FinalLotLicNo)
                        newOper = New WHOperation
                        newOper.Qty = GoodQty
                        newOper.LotMasterID = newLot.LotMasterID
                        newOper.OperCode = "Manufac"
                        newOper.SourceID = OperationDetailID
                        ' The small threshold keeps the division away from a zero pack size.
                        ' Packages round up, so 25 units at 10 per container gives 3.
                        If newLot.QtyPerContainer > 0.00001 Then
                            newOper.ContainerQty = Math.Ceiling(GoodQty / newLot.QtyPerContainer)
                        End If
                        ' The warehouse operation is confirmed (status 1) when auto-confirm is on.
                        ' It is also confirmed when the user has rights to the lot's warehouse
                        ' under the one Company setting; otherwise it stays 0.
                        If SettingBool("AutoConfirmWHOperations") Then
                            newOper.Status = "1"
                        Else
                            If CheckUserRightsForWarehouse(newLot.WHMasterID) AndAlso SettingStr("Company") = "alrenor" Then
                                newOper.Status = "1"
                            Else
                                newOper.Status = "0"
                            End If
                        End If
                        newOper.OperDate = ManufacDate.Date
                        newOper.ContainerID = ContainerID
                        LotHelper.CreateWHOperation(newOper)
                    Else
                        newLot = New Lot
                        newOper = New WHOperation
                        ' A new lot takes the generated lot number when there is one. Otherwise it
                        ' takes a default number, which is per warehouse only for the one Company
                        ' setting.
                        If LotNo <> Nothing Then
                            newLot.LotNo = LotNo
                        Else
                            If SettingStr("Company") = "alrenor" Then
                                newLot.LotNo = GetDefaultLotNo(FinalWrhID)
                            Else
                                newLot.LotNo = GetDefaultLotNo()
                            End If

                        End If

                        newLot.Closed = 0
                        newLot.WHMasterID = FinalWrhID
                        newLot.EntityType = "Comp"
                        newLot.EntityID = EntityItem
                        ' New lots start with status DONOTAPPR, and the warnings sent below ask
                        ' the warehouse staff to approve them.
                        newLot.Status = "DONOTAPPR"
                        newLot.MfgLotID = MfgLotID
                        newLot.Quality = Quality
                        If LotCode <> Nothing Then
                            ' Packing data is filled only for lot-coded products. A
                            ' QtyPerContainer argument of 0 means the group pack quantity is
                            ' looked up instead of taken from the caller.
                            If QtyPerContainer = 0 Then
                                newLot.ContainerID = FindGroupPackingID(newLot.EntityID)
                                newLot.QtyPerContainer = GetGroupPackQty(newLot.EntityID, newLot.ContainerID)
                                If newLot.QtyPerContainer > 0.00001 Then
                                    newOper.ContainerQty = Math.Ceiling(GoodQty / newLot.QtyPerContainer)
                                End If
                            Else
                                newLot.ContainerID = FindGroupPackingID(newLot.EntityID)
                                newLot.QtyPerContainer = QtyPerContainer
                                If newLot.QtyPerContainer > 0.00001 Then
                                    newOper.ContainerQty = Math.Ceiling(GoodQty / newLot.QtyPerContainer)
                                End If
                            End If


                        End If


                        ' CreateLot must run before the warehouse operation is built, because the
                        ' operation reads newLot.LotMasterID.
                        LotHelper.CreateLot(newLot, True)
                        newOper.Qty = GoodQty
                        newOper.LotMasterID = newLot.LotMasterID
                        newOper.OperCode = "Manufac"
                        newOper.SourceID = OperationDetailID
                        If SettingBool("AutoConfirmWHOperations") Then
                            newOper.Status = "1"
                        Else
                            If CheckUserRightsForWarehouse(newLot.WHMasterID) AndAlso SettingStr("Company") = "alrenor" Then
                                newOper.Status = "1"
                            Else
                                newOper.Status = "0"
                            End If
                        End If

                        newOper.OperDate = ManufacDate.Date
                        newOper.ContainerID = ContainerID
                        LotHelper.CreateWHOperation(newOper)
                    End If
                    ' Only the first entity, which is the main product, links the given inventory
                    ' operations to its lot.
                    If EntityCount = 1 Then
                        For Each InvOperID As Integer In InvOpers
                            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update InventoryOperations set SourceID=@PARAM1 where ID=@PARAM0", InvOperID, newLot.LotMasterID)
                        Next
                    End If
                    ' Every employee in charge of the lot's warehouse gets a view warning naming
                    ' the lot. This happens whether the lot was reused or newly created.
                    For Each dr In GetEmployeesInCharge(newLot.WHMasterID).Rows
                        WarningHelper.SendWarning(WarningType.View, "LotMaster", "Warehouse", "LotMaster.LotMasterID", GetInt(dr("EmployeeID")) _
                                                   , 0, False, 0, "Произведена продукция в партида " & newLot.LotNo & " чака одобрение.", newLot.LotMasterID)
                    Next
                ElseIf FinalWrhID > 0 AndAlso (StoreAlways Or (FCport And 4) > 0) AndAlso (LotIDs IsNot Nothing AndAlso LotIDs.Count > 0) Then

                    ' Split path. The produced quantity is shared over the given lots in
                    ' proportion to element 0 of each LotIDs entry.
                    TotalLotQty = 0
                    For Each LotKey As Integer In LotIDs.Keys
                        TotalLotQty += LotIDs(LotKey)(0)
                    Next

                    RemainingQty = GoodQty
                    LotCount = 0
                    For Each LotMasterID As Integer In LotIDs.Keys
                        LotCount += 1
                        LotNo = ""

                        ' The source lot's LotNo is passed to the lot number helper, so each
                        ' source lot can map to its own production lot.
                        lotnoinreal = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select LotNo from LotMaster where LotMasterID=@PARAM0", LotMasterID))

                        If LotCode = Nothing Then
                            sqlstr = "select top 1 LotMasterID from LotMaster where MfgLotID=@PARAM0 AND WarehouseMasterID=@PARAM1 and EntityID=@PARAM2"
                            FinalLotLicNo = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sqlstr, MfgLotID, FinalWrhID, EntityItem))
                        Else
                            ' alrenor lotno by cod 
                            LotNo = AlrenorCommon.GetProductionLotNo(EntityItem, MfgLotID, ManufacDate, Shift, FinalWrhID, lotnoinreal)
                            sqlstr = "select top 1 LotMasterID from LotMaster where MfgLotID=@PARAM0 AND WarehouseMasterID=@PARAM1 and LotNo=@PARAM2 and EntityID=@PARAM3"
                            FinalLotLicNo = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sqlstr, MfgLotID, FinalWrhID, LotNo, EntityItem))
                        End If


                        ' When all weights are zero, each share is 0 and the last lot receives the
                        ' whole quantity through RemainingQty.
                        If TotalLotQty <> 0 Then
                            LotQuantity = LotIDs(LotMasterID)(0) / TotalLotQty
                        Else
                            LotQuantity = 0
                        End If

                        If FinalLotLicNo > 0 Then
                            newLot = New Lot(FinalLotLicNo)
                            newOper = New WHOperation

                            ' Every lot but the last gets a rounded share, and the last gets what
                            ' remains, so the parts always add up to GoodQty. Weights 30 and 70
                            ' with 25 produced give Math.Round(7.5) = 8 and then 17.
                            If LotCount < LotIDs.Keys.Count Then
                                newOper.Qty = Math.Round(LotQuantity * GoodQty)
                                RemainingQty = RemainingQty - newOper.Qty
                            Else
                                newOper.Qty = RemainingQty
                            End If



                            newOper.LotMasterID = newLot.LotMasterID
                            newOper.OperCode = "Manufac"
                            newOper.SourceID = OperationDetailID
                            If newLot.QtyPerContainer > 0.00001 Then
                                newOper.ContainerQty = Math.Ceiling(newOper.Qty / newLot.QtyPerContainer)
                            End If
                            If SettingBool("AutoConfirmWHOperations") Then
                                newOper.Status = "1"
                            Else
                                If CheckUserRightsForWarehouse(newLot.WHMasterID) AndAlso SettingStr("Company") = "alrenor" Then
                                    newOper.Status = "1"
                                Else
                                    newOper.Status = "0"
                                End If
                            End If
                            newOper.OperDate = ManufacDate.Date
                            newOper.ContainerID = ContainerID
                            LotHelper.CreateWHOperation(newOper)
                        Else
                            newLot = New Lot
                            newOper = New WHOperation
                            If LotNo <> Nothing Then
                                newLot.LotNo = LotNo
                            Else
                                If SettingStr("Company") = "alrenor" Then
                                    newLot.LotNo = GetDefaultLotNo(FinalWrhID)
                                Else
                                    newLot.LotNo = GetDefaultLotNo()
                                End If
                            End If
                            newLot.Closed = 0
                            newLot.WHMasterID = FinalWrhID
                            newLot.EntityType = "Comp"
                            newLot.EntityID = EntityItem
                            newLot.Status = "DONOTAPPR"
                            newLot.MfgLotID = MfgLotID
                            newLot.Quality = Quality
                            ' In this path the pack quantity always comes from the group packing
                            ' lookup, even when a QtyPerContainer argument is passed.
                            If LotCode <> Nothing Then
                                newLot.ContainerID = FindGroupPackingID(newLot.EntityID)
                                newLot.QtyPerContainer = GetGroupPackQty(newLot.EntityID, newLot.ContainerID)

                            End If

                            LotHelper.CreateLot(newLot, True)
                            If LotCount < LotIDs.Keys.Count Then
                                newOper.Qty = Math.Round(LotQuantity * GoodQty)
                                RemainingQty = RemainingQty - newOper.Qty
                            Else
                                newOper.Qty = RemainingQty
                            End If
                            If newLot.QtyPerContainer > 0.00001 Then
                                newOper.ContainerQty = Math.Ceiling(newOper.Qty / newLot.QtyPerContainer)
                            End If
                            newOper.LotMasterID = newLot.LotMasterID
                            newOper.OperCode = "Manufac"
                            newOper.SourceID = OperationDetailID
                            If SettingBool("AutoConfirmWHOperations") Then
                                newOper.Status = "1"
                            Else
                                If CheckUserRightsForWarehouse(newLot.WHMasterID) AndAlso SettingStr("Company") = "alrenor" Then
                                    newOper.Status = "1"
                                Else
                                    newOper.Status = "0"
                                End If
                            End If
                            newOper.OperDate = ManufacDate.Date
                            newOper.ContainerID = ContainerID
                            LotHelper.CreateWHOperation(newOper)

                        End If


                        For Each dr In GetEmployeesInCharge(newLot.WHMasterID).Rows
                            WarningHelper.SendWarning(WarningType.View, "LotMaster", "Warehouse", "LotMaster.LotMasterID", GetInt(dr("EmployeeID")) _
                                                       , 0, False, 0, "Произведена продукция в партида " & newLot.LotNo & " чака одобрение.", newLot.LotMasterID)
                        Next

                        ' For the main product, the source lot's inventory operation (element 1)
                        ' is pointed at the new lot. The InvOpers rows are updated once per lot,
                        ' so they end with the SourceID of the last lot processed.
                        If EntityCount = 1 Then
                            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update InventoryOperations set SourceID=@PARAM1 where ID=@PARAM0", LotIDs(LotMasterID)(1), newLot.LotMasterID)

                            For Each InvOperID As Integer In InvOpers
                                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update InventoryOperations set SourceID=@PARAM1 where ID=@PARAM0", InvOperID, newLot.LotMasterID)
                            Next
                        End If
                    Next

                Else
                    ' Fallback path: with bit 4, nothing is booked. With bit 8, a lot without any
                    ' cooperation operation books the quantity into the next operation's
                    ' department. DeptID stays 0 otherwise, which skips the posting.
                    Dim DeptID As Integer
                    If FCport And 4 Then
                        'ситуация 2
                        'Do Nothing
                    ElseIf FCport And 8 Then
                        'ситуация 1, операцията е създадена на пристигане
                        If Not CheckMfgLotIsCoop(MfgLotID) Then
                            DeptID = GetNextOperDep(OperationDetailID)
                        End If
                    End If
                    If DeptID > 0 Then
                        NewMgr = New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
                        NewMgr.Init("Manufacturing", "InventoryOperations", New CommonCalcs)
                        NewMgr.LoadRecord(0, True)
                        NewMgr.AddNew()
                        NewMgr.DS.SafeSet(ProdType, "InventoryOperations", "EntityType")
                        NewMgr.DS.SafeSet(EntityItem, "InventoryOperations", "EntityID")
                        NewMgr.DS.SafeSet(GetProductUnitCode(ProdType, EntityItem), "InventoryOperations", "UnitCode")
                        NewMgr.DS.SafeSet("1", "InventoryOperations", "Status")
                        NewMgr.DS.SafeSet(ManufacDate, "InventoryOperations", "Date")
                        NewMgr.DS.SafeSet(DeptID, "InventoryOperations", "DepartmentID")
                        NewMgr.DS.SafeSet("Manufac", "InventoryOperations", "OperationCode")
                        NewMgr.DS.SafeSet(GoodQty, "InventoryOperations", "Qty")
                        NewMgr.DS.SafeSet(GoodQty, "InventoryOperations", "SignQty")
                        NewMgr.DS.SafeSet(OperationDetailID, "InventoryOperations", "OperationDetailID")
                        NewMgr.DS.SafeSet(CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy")
                        NewMgr.DS.SafeSet(True, "InventoryOperations", "AutoGenerated")
                        NewMgr.DS.SafeSet(ContainerID, "InventoryOperations", "ContainerID")
                        If Quality > 0 Then
                            NewMgr.DS.SafeSet(Quality, "InventoryOperations", "Quality")
                        End If
                        NewMgr.Save()
                    End If
                End If
            Next

            ' After all postings, material consumption for the manufacturing date is recalculated
            ' for two Company settings. The lower-case value still matches a differently cased
            ' setting because of Option Compare Text.
            If (SettingStr("Company") = "alrenor") Then
                AlrenorCommon.CalcMaterialConsumForDay(ManufacDate)
            ElseIf (SettingStr("Company") = "rentelio") Then
                AlrenorCommon.CalcMaterialConsumForDayRentelio(ManufacDate)

            End If


        End If

    End Sub
    '---------------------------------

    Public Shared Function GetLastNotQCOperDep(ByVal OperationDetailID As Long) As Integer
        ' Returns the department of the non-QC operation with the highest OrderNum at or before the
        ' given one in the same manufacturing lot, or 0 when there is none.
        Dim sqlstr As String = "select top 1 g.DepartmentID from WorkUnitGroups g,OperationDef d,OperationDetail o1,OperationDetail o2 " & _
                               "where o2.OrderNum<=o1.OrderNum and o1.MfgLotID=o2.MfgLotID and isnull(d.IsQC,0)=0 " & _
                               "and o1.ID=@PARAM0 and o2.OperationID=d.OperationID and d.MachineGroupID=g.ID order by o2.OrderNum desc"
        Return GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sqlstr, OperationDetailID))
    End Function
    Public Shared Function GetNextOperDep(ByVal OperationDetailID As Long) As Integer
        Dim sqlstr As String = "select top 1 g.DepartmentID from WorkUnitGroups g,OperationDef d,OperationDetail o1,exact.fGetNextOper(@PARAM0,null,null) f " & _
                               "where f.OperationDetailID=o1.[ID] and o1.OperationID=d.OperationID and d.MachineGroupID=g.[ID]"
        Return GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sqlstr, OperationDetailID))
    End Function


    ''' <summary>
    ''' Returns True when any operation of the manufacturing lot uses a definition flagged IsCoop.
    ''' PutContainerResult then skips moving stock to the next department.
    ''' </summary>
    Public Shared Function CheckMfgLotIsCoop(MfgLotID As Long) As Boolean
        Dim sqlstr As String = "select count(*) from OperationDetail o,OperationDef d where o.MfgLotID=@PARAM0 and d.OperationID=o.OperationID and d.IsCoop=1"
        Return GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sqlstr, MfgLotID)) > 0
    End Function

    ''' <summary>
    ''' For each row from GetNextOper, it loads that operation detail into one manager and writes a
    ''' status only when needed. When it does, it saves and reposts the record through
    ''' OperDetailPosting.
    ''' </summary>
    Public Shared Sub SetNextOperActive(ByVal OperationDetailID As Long, ByVal Status As String, ByVal MfgLotID As Long, ByVal OrderNum As Integer, ByVal LotNo As Integer)
        Dim sqlstr As String = "update OperationDetail set Status=@PARAM1 where ID=@PARAM0"
        Dim NewMgr As New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        NewMgr.Init("Manufacturing", "OperDetail", New CommonCalcs)
        Dim FirstOper As Boolean = True
        Dim WasWritten As Boolean
        Dim Dr As DataRow
        For Each Dr In GetNextOper(OperationDetailID, MfgLotID, OrderNum, LotNo)
            ' The second LoadRecord argument is True only on the first row, and the same manager
            ' is reused for the later rows.
            NewMgr.LoadRecord(Dr("OperationDetailID"), FirstOper)
            FirstOper = False
            WasWritten = False
            ' A closing status (Close, CloseUsr or InCompGo) wakes only following operations that
            ' have no status yet. Those in the same manufacturing lot become Ready, and those in
            ' another lot become Active.
            If Status = "Close" Or Status = "CloseUsr" Or Status = "InCompGo" Then
                If GetStr(Dr("Status")) = Nothing Then
                    If Dr("MfgLotID") = MfgLotID Then
                        NewMgr.DS.SafeSet("Ready", "OperationDetail", "Status")
                        WasWritten = True
                    Else
                        NewMgr.DS.SafeSet("Active", "OperationDetail", "Status")
                        WasWritten = True
                    End If
                    If GetBool(Dr("IsQC")) Then
                    End If
                End If
            ElseIf GetStr(Dr("Status")) = "Active" Or GetStr(Dr("Status")) = "Ready" Then
                ' For any other status, a following operation that is already Active or Ready is
                ' saved and reposted without a new status value.
                WasWritten = True
            End If
            If WasWritten Then
                NewMgr.Save()
                OperDetailPosting(NewMgr.DS, False, False)
            End If
        Next
    End Sub

#End Region

End Class
