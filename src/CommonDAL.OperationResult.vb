' Posts the good output of a manufacturing operation step into stock, first removing the stock
' records an earlier posting for the same lot left behind. It acts only on steps whose route
' position has bit 4 or 8 set, and only when CheckOperResultInventory returns true. The flow
' deletes the existing "Manufac" inventory operations for the lot and the lot created from this
' step. It then reads the route definition to pick the target: a department inventory record, a
' new warehouse lot, or a fallback department or default warehouse. The finished entity and each
' additional component of the lot are posted, each scaled from the same quantity. Option Compare
' Text makes string comparisons here, such as the customer type check, case-insensitive.
Option Compare Text

Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.LanguageRes
Imports RKbaseCommon.RKbaseDSManager
Imports RKbaseCommon.MSSqlHelper
Imports RKbaseControlLib.ControlsRes
Imports RKbaseFiscDev
Imports RKbaseCommon
Imports System.Linq

Partial Public Class CommonDAL
    ''' <summary>
    ''' Quality is written to the records only when it is above zero, so the default 0 leaves that
    ''' field unset. All database work goes through GlobalMSSqlHelper, so it shares that helper's
    ''' connection and current transaction.
    ''' </summary>
    Public Shared Sub PutOperDetlResult(ByVal OperationDetailID As Long, ByVal GoodQty As Integer, ByVal EntityID As String, ByVal RouteDefID As Integer, ByVal MfgLotID As Long, Optional ByVal Quality As Integer = 0)
        Dim s As String
        Dim DT As DataTable
        Dim Row As DataRow
        Dim WrhID As Integer
        ' The route position is queried before the zero-quantity check, so this query runs even
        ' when nothing gets posted. Its bits 4 and 8 decide every branch below.
        Dim OperPosition As Integer = GetInt(GlobalMSSqlHelper.ExecuteScalar("select exact.fGetOperRoutePosition(@PARAM0,null)", OperationDetailID))
        Dim SD As New Dictionary(Of String, Double)
        Dim nextDep As Integer
        Dim nextWrh As Integer
        Dim takeFromStore As Boolean
        ' A zero good quantity posts nothing and leaves existing stock records untouched. A
        ' negative quantity is not stopped here.
        If GoodQty = 0 Then Exit Sub
        If (OperPosition And 4) > 0 Or (OperPosition And 8) > 0 Then
            If CheckOperResultInventory(OperationDetailID, MfgLotID) Then
                Dim MOD_ As Date
                s = "select exact.fActEndTime(@PARAM0)"
                ' The booking date is the step's actual end time, passed through DateCorrected and
                ' cut to the date part. Every record posted below carries this same day.
                MOD_ = TelrariaCommon.DateCorrected(GetDate(GlobalMSSqlHelper.ExecuteScalar(s, OperationDetailID))).Date
                ' This removes the Manufac inventory operations of every operation detail in the
                ' lot, not only this one, so re-posting does not double the stock.
                s = "delete from InventoryOperations from InventoryOperations i,OperationDetail o where i.OperationDetailID=o.ID and o.MfgLotID=@PARAM0 and i.OperationCode=@PARAM1"
                GlobalMSSqlHelper.ExecuteNonQuery(s, MfgLotID, "Manufac")
                Dim LotMasterID As Integer
                s = "select o.LotMasterID from WarehouseOperations o,LotMaster l where o.SourceID=@PARAM0 and l.MfgLotID=@PARAM1 and o.LotMasterID=l.LotMasterID"
                ' The lot previously created from this step is found through its warehouse
                ' operation. Its operations are deleted before the lot itself.
                LotMasterID = CInt(GlobalMSSqlHelper.ExecuteScalar(s, OperationDetailID, MfgLotID))
                s = "delete from WarehouseOperations where LotMasterID=@PARAM0"
                GlobalMSSqlHelper.ExecuteNonQuery(s, LotMasterID)
                s = "delete from LotMaster where LotMasterID=@PARAM0"
                GlobalMSSqlHelper.ExecuteNonQuery(s, LotMasterID)
                s = "select * from RouteDef where [RouteID]=@PARAM0"
                DT = GlobalMSSqlHelper.LoadDataTable(s, False, RouteDefID)
                ' With no route row, nextDep and nextWrh stay 0 and takeFromStore stays False, so
                ' each entity falls through to the fallback branch at the bottom.
                If DT.Rows.Count > 0 Then
                    Row = DT.Rows(0)
                    nextDep = GetInt(Row("MoveToDeptID"))
                    nextWrh = GetInt(Row("MoveToWrhID"))
                    takeFromStore = GetBool(Row("StoreAlways"))
                End If
                ' SD maps each entity to post onto a multiplier of the good quantity: the finished
                ' entity counts once and added components use their Qty. Dictionary.Add throws if
                ' a component ID repeats or equals EntityID.
                SD.Add(EntityID, 1)
                s = "select * from MfgLotAddComp where MfgLotID=@PARAM0"
                Dim adDT As DataTable = GlobalMSSqlHelper.LoadDataTable(s, False, MfgLotID)
                For Each adRow As DataRow In adDT.Rows
                    ' A component Qty of 0 is treated as 1, so that component gets the same
                    ' quantity as the finished entity.
                    SD.Add(GetStr(adRow("AddComponentID")), CDbl(IIf(GetDbl(adRow("Qty")) = 0, 1, GetDbl(adRow("Qty")))))
                Next
                ' The original quantity is kept here because GoodQty is overwritten for each
                ' entity inside the loop.
                Dim qty As Integer = GoodQty
                For Each key As String In SD.Keys
                    Dim EntityType As String = GetProductType(key)
                    ' CInt rounds half to even. With qty 10 and factor 2.5 the entity gets 25;
                    ' with factor 0.25 the product 2.5 becomes 2.
                    GoodQty = CInt(qty * SD(key))
                    ' A target department on the route takes precedence over any warehouse. The
                    ' record is a positive inventory operation, with Qty and SignQty equal, in
                    ' that department.
                    If nextDep > 0 Then
                        ' The manager is built on the helper's connection and transaction. After
                        ' AddNew, row 0 is the new record that the SafeSet calls fill before Save.
                        Dim DS As New RKbaseDSManager(GlobalMSSqlHelper.Connection, GlobalMSSqlHelper.Transaction)
                        DS.Init("Manufacturing", "InventoryOperations", New CommonCalcs)
                        DS.LoadRecord(0, True)
                        DS.AddNew(True)
                        DS.DS.SafeSet(EntityType, "InventoryOperations", "EntityType", 0)
                        DS.DS.SafeSet(key, "InventoryOperations", "EntityID", 0)
                        DS.DS.SafeSet(GetProductUnitCode(EntityType, key), "InventoryOperations", "UnitCode", 0)
                        DS.DS.SafeSet("1", "InventoryOperations", "Status", 0)
                        DS.DS.SafeSet(MOD_, "InventoryOperations", "Date", 0)
                        DS.DS.SafeSet(nextDep, "InventoryOperations", "DepartmentID", 0)
                        DS.DS.SafeSet("Manufac", "InventoryOperations", "OperationCode", 0)
                        DS.DS.SafeSet(GoodQty, "InventoryOperations", "Qty", 0)
                        DS.DS.SafeSet(GoodQty, "InventoryOperations", "SignQty", 0)
                        DS.DS.SafeSet(OperationDetailID, "InventoryOperations", "SourceID", 0)
                        DS.DS.SafeSet(OperationDetailID, "InventoryOperations", "OperationDetailID", 0)
                        DS.DS.SafeSet(CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy", 0)
                        DS.DS.SafeSet(True, "InventoryOperations", "AutoGenerated", 0)
                        If Quality > 0 Then DS.DS.SafeSet(Quality, "InventoryOperations", "Quality", 0)
                        DS.Save()
                    Else
                        ' The warehouse on the route is used only if the route says to store
                        ' always or the step has bit 4 set. Otherwise control goes to the
                        ' fallback.
                        If nextWrh > 0 And (takeFromStore Or (OperPosition And 4) > 0) Then
                            If CurrentClient.Client = RKBaseClients.DL Then
                                ' For the DL client, warehouse 5 is swapped for 34 when the lot's
                                ' customer type is "I". nextWrh keeps the new value for the
                                ' remaining entities.
                                If nextWrh = 5 Then
                                    Dim custType As String = GetStr(GlobalMSSqlHelper.ExecuteScalar("select exact.fGetMfgLotCustomerType(@PARAM0)", MfgLotID))
                                    If custType = "I" Then nextWrh = 34
                                End If
                            End If
                            ' Each posting creates a new lot with a default number, status
                            ' DONOTAPPR and entity type Comp. It then adds a Manufac warehouse
                            ' operation whose SourceID and MfgLotID let the next re-post find and
                            ' delete it.
                            Dim L As New Lot
                            Dim WHO As New WHOperation
                            L.LotNo = GetDefaultLotNo()
                            L.Closed = CStr(0)
                            L.WHMasterID = nextWrh
                            L.EntityType = "Comp"
                            L.EntityID = key
                            L.Status = "DONOTAPPR"
                            L.MfgLotID = MfgLotID
                            L.Quality = Quality
                            LotHelper.CreateLot(L, True)
                            WHO.Qty = GoodQty
                            WHO.LotMasterID = L.LotMasterID
                            WHO.OperCode = "Manufac"
                            WHO.SourceID = OperationDetailID
                            WHO.Status = "0"
                            WHO.OperDate = MOD_
                            LotHelper.CreateWHOperation(WHO)
                        Else
                            Dim FromDep As Integer
                            ' With bit 4 and no route, a configured default production warehouse
                            ' takes precedence. Only when none is set (a value of 0 or less) does
                            ' the department of the last non-QC operation receive the output.
                            If (OperPosition And 4) > 0 And (RouteDefID = 0) Then
                                WrhID = SettingInt("DefaultProdWrhID")
                                If WrhID <= 0 Then
                                    FromDep = GetLastNotQCOperDep(OperationDetailID)
                                Else
                                    FromDep = 0
                                End If
                            Else
                                ' Cooperation lots skip this lookup, so FromDep is not assigned
                                ' here for them.
                                If (OperPosition And 8) > 0 Or (OperPosition And 4) > 0 Then
                                    If Not CheckMfgLotIsCoop(MfgLotID) Then
                                        FromDep = GetNextOperDep(OperationDetailID)
                                        ' The next operation's department receives the output. If
                                        ' there is none, the default production warehouse is used
                                        ' instead.
                                        If FromDep = 0 Then WrhID = SettingInt("DefaultProdWrhID")
                                    End If
                                End If
                            End If
                            ' A department target gets the same inventory record as the route
                            ' department case, with FromDep as DepartmentID.
                            If FromDep > 0 Then
                                Dim DS As New RKbaseDSManager(GlobalMSSqlHelper.Connection, GlobalMSSqlHelper.Transaction)
                                DS.Init("Manufacturing", "InventoryOperations", New CommonCalcs)
                                DS.LoadRecord(0, True)
                                DS.AddNew(True)
                                DS.DS.SafeSet(EntityType, "InventoryOperations", "EntityType", 0)
                                DS.DS.SafeSet(key, "InventoryOperations", "EntityID", 0)
                                DS.DS.SafeSet(GetProductUnitCode(EntityType, key), "InventoryOperations", "UnitCode", 0)
                                DS.DS.SafeSet("1", "InventoryOperations", "Status", 0)
                                DS.DS.SafeSet(MOD_, "InventoryOperations", "Date", 0)
                                DS.DS.SafeSet(FromDep, "InventoryOperations", "DepartmentID", 0)
                                DS.DS.SafeSet("Manufac", "InventoryOperations", "OperationCode", 0)
                                DS.DS.SafeSet(GoodQty, "InventoryOperations", "Qty", 0)
                                DS.DS.SafeSet(GoodQty, "InventoryOperations", "SignQty", 0)
                                DS.DS.SafeSet(OperationDetailID, "InventoryOperations", "SourceID", 0)
                                DS.DS.SafeSet(OperationDetailID, "InventoryOperations", "OperationDetailID", 0)
                                DS.DS.SafeSet(CurrentUser.EmployeeID, "InventoryOperations", "CreatedBy", 0)
                                DS.DS.SafeSet(True, "InventoryOperations", "AutoGenerated", 0)
                                If Quality > 0 Then DS.DS.SafeSet(Quality, "InventoryOperations", "Quality", 0)
                                DS.Save()

                            Else
                                ' When neither a department nor a warehouse was found, this entity
                                ' is not posted anywhere, although its earlier records were
                                ' already deleted above.
                                If WrhID > 0 Then 'Warehousing
                                    Dim L As New Lot
                                    Dim WHO As New WHOperation
                                    L.LotNo = GetDefaultLotNo()
                                    L.Closed = CStr(0)
                                    L.WHMasterID = WrhID
                                    L.EntityType = "Comp"
                                    L.EntityID = key
                                    L.Status = "DONOTAPPR"
                                    L.MfgLotID = MfgLotID
                                    L.Quality = Quality
                                    LotHelper.CreateLot(L, True)
                                    WHO.Qty = GoodQty
                                    WHO.LotMasterID = L.LotMasterID
                                    WHO.OperCode = "Manufac"
                                    WHO.SourceID = OperationDetailID
                                    WHO.Status = "0"
                                    WHO.OperDate = MOD_
                                    LotHelper.CreateWHOperation(WHO)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End If
    End Sub
End Class
