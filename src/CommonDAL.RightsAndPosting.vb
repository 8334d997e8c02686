Option Compare Text

Imports RKbaseCommon
Imports RKbaseCommon.CommonRes

Partial Public Class CommonDAL

    ''' <summary>Is the employee a materially responsible person (DepartmentMOL) of the department?</summary>
    Public Shared Function IsEmployeeMOL(ByVal DepartmentID As Object, ByVal EmployeeID As Object) As Boolean
        Return GetInt(GlobalMSSqlHelper.ExecuteScalar("SELECT COUNT(*) FROM DepartmentMOL WHERE DepartmentID=@PARAM0 AND EmployeeNo=@PARAM1",
                                                      GetInt(DepartmentID), GetInt(EmployeeID))) > 0
    End Function

    ''' <summary>The employees in charge of the warehouse (WHEmplInCharge), column EmployeeID.</summary>
    Public Shared Function GetEmployeesInCharge(ByVal WHMasterID As Integer) As DataTable
        Return GlobalMSSqlHelper.LoadDataTable("SELECT EmployeeID FROM WHEmplInCharge WHERE WHMasterID=@PARAM0", False, WHMasterID)
    End Function

    ''' <summary>May the current user confirm operations of the warehouse: is the user in charge of it?</summary>
    Public Shared Function CheckUserRightsForWarehouse(ByVal WHMasterID As Integer) As Boolean
        Return GetEmployeesInCharge(WHMasterID).Rows.Cast(Of DataRow).Any(Function(r) GetInt(r("EmployeeID")) = CurrentUser.EmployeeID)
    End Function

    ''' <summary>Marks every row of every table as new, so that Update inserts the rows as copies.</summary>
    Public Shared Sub ChangeRowStatus(ByVal ds As DataSet)
        ds.AcceptChanges()
        For Each dt As DataTable In ds.Tables
            For Each r As DataRow In dt.Rows
                r.SetAdded()
            Next
        Next
    End Sub

    ''' <summary>Makes the supplier the default supplier of a material, instrument or measuring instrument.</summary>
    Public Shared Sub SetEntityDefSuppl(ByVal EntityType As String, ByVal EntityID As String, ByVal SupplierID As Integer)
        Dim sql As String
        Select Case EntityType
            Case "Matl", "Mats"
                sql = "UPDATE Materials SET SupplierID=@PARAM1 WHERE MaterialCode=@PARAM0"
            Case "Inst"
                sql = "UPDATE Instruments SET SupplierID=@PARAM1 WHERE InstrumentID=@PARAM0"
            Case "MInst"
                sql = "UPDATE MeasurementInstruments SET SupplierID=@PARAM1 WHERE ID=@PARAM0"
            Case Else
                sql = "UPDATE Component SET SupplierID=@PARAM1 WHERE ID=@PARAM0"
        End Select
        GlobalMSSqlHelper.ExecuteNonQuery(sql, EntityID, SupplierID)
    End Sub

    ''' <summary>
    ''' The account key of a kind (ExpMatl, ExpMain, ExpSalary, ExpCoop, Production, ExpCoopDirect, ...)
    ''' that the entity's folder, or the nearest folder above it, holds for the company (without one, for
    ''' the first company that has it).
    ''' </summary>
    Public Shared Function GetEntityAccKey(ByVal EntityType As String, ByVal EntityID As String, ByVal kind As String, Optional ByVal CompanyID As Integer = 0) As String
        Return GetStr(GlobalMSSqlHelper.ExecuteScalar("SELECT exact.fGetEntityAccKey(@PARAM0, @PARAM1, @PARAM2, @PARAM3)", EntityType, EntityID, kind, If(CompanyID = 0, Nothing, CObj(CompanyID))))
    End Function

    ''' <summary>
    ''' Posts one container of an operation: takes its materials from the department's stock, records
    ''' its output when the route position has bit 4 or 8, then moves the route on with the status.
    ''' A shortage throws; otherwise the result is True.
    ''' </summary>
    Public Shared Function ContainerPosting(ByVal ds As RKbaseDataSet, ByVal ContainerID As Integer, ByVal ContainerGoodQty As Double, ByVal ContainerScrapQty As Double,
                                            ByVal Status As String, ByVal ManufacDate As Date?, ByVal Shift As Integer, ByVal QtyPerContainer As Double) As Boolean
        Dim OperationDetailID = GetLong(ds.SafeGet("OperationDetail", "ID", 0))
        Dim InsuffMatl As String = ""
        Dim LotIDs As New Dictionary(Of Integer, Object())
        Dim InvOpers As New List(Of Integer)
        Dim mfgDate = If(ManufacDate, GetServerDatePart())
        Dim pos = GetInt(GlobalMSSqlHelper.ExecuteScalar("select exact.fGetOperRoutePosition(@PARAM0,null)", OperationDetailID))
        If Not GetContainerInventory(OperationDetailID, ContainerID, ContainerGoodQty, ContainerScrapQty, GetInt(ds.SafeGet("WorkUnitGroups", "DepartmentID", 0)),
                                     GetStr(ds.SafeGet("OperationDetail", "RouteType", 0)), pos, InsuffMatl, GetInt(ds.SafeGet("OperationDetail", "MultValue", 0)),
                                     False, LotIDs, mfgDate, InvOpers) Then
            Throw New Exception(My.Resources.CustCommon.strNotEnough & InsuffMatl & My.Resources.CustCommon.strInDept & vbNewLine & My.Resources.CustCommon.strSupplWH)
        End If
        If (pos And MFGOPERpos.POS_LAST) > 0 Or (pos And MFGOPERpos.POS_FINSEC_LASTTOFIN2ND) > 0 Then
            PutContainerResult(OperationDetailID, ContainerID, CInt(ContainerGoodQty), GetStr(ds.SafeGet("MfgLot", "ComponentFinish", 0)),
                               GetInt(ds.SafeGet("OperationDetail", "RouteDefID", 0)), GetLong(ds.SafeGet("OperationDetail", "MfgLotID", 0)),
                               GetInt(ds.SafeGet("MfgLot", "Quality", 0)), mfgDate, LotIDs, Shift, QtyPerContainer, InvOpers)
        End If
        SetNextOperActive(OperationDetailID, Status, GetLong(ds.SafeGet("OperationDetail", "MfgLotID", 0)), GetInt(ds.SafeGet("OperationDetail", "OrderNum", 0)),
                          GetInt(ds.SafeGet("MfgLot", "LotNo", 0)))
        Return True
    End Function

    ''' <summary>
    ''' The posting used when the setting SingleMfgLot is on (each order made as one lot). The code names
    ''' no step that differs for a single lot, so the operation is posted by the common steps, with the
    ''' setting set aside for the call.
    ''' </summary>
    Public Shared Function OperDetailPosting2(ByVal ds As RKbaseDataSet, ByVal RecursiveFlag As Boolean, ByVal NoGetInventory As Boolean) As Boolean
        Dim singleLot = GlobalSettings("SingleMfgLot")
        GlobalSettings.Remove("SingleMfgLot")
        Try
            Return OperDetailPosting(ds, RecursiveFlag, NoGetInventory)
        Finally
            GlobalSettings("SingleMfgLot") = singleLot
        End Try
    End Function

    Partial Public Class ComponentBarcode
        Public Property LabelProperty5 As String
        Public Property LabelComponentID As String
    End Class

End Class
