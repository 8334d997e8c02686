' Computes production costs and material requirements from SQL Server data loaded through
' MSSqlHelper.GlobalMSSqlHelper. Lot-level labour and cooperation costs come from per-operation
' actual quantities. Order-level cost is built lot by lot through MfgLotCost, which also feeds
' operation, material and supplier-component tables that are merged across lots. Component trees
' are walked recursively to roll up required quantities. GetCompRawMatl expands a tree into raw
' materials, purchased components and labour using the first base route of each node's RouteMap.
' CompareRoutes supplies a sort order for Route objects.
Option Compare Text
Imports RKbaseCommon.SQL_Command_Type
Imports RKbaseCommon
Imports RKbaseCommon.CommonRes
Imports ImportDocsMethods
Imports Renci.SshNet
Imports RKbaseControlLib
Imports RKbaseFiscDev
Imports Itenso.TimePeriod
Partial Public Class CommonDAL
    ''' <summary>
    ''' Both outputs are reset first, so values the caller passes in are discarded. ActQty per
    ''' operation is good + scrap + setup quantity, and rows follow OrderNum.
    ''' </summary>
    Public Shared Sub MfgLotLabourCoopCost(ByVal MfgLotID As Int64, ByRef LabourCost As Double, ByRef CoopCost As Double)
        LabourCost = 0
        CoopCost = 0
        Dim MfgLotQty = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fMfgLotActGoodQty(@PARAM0)", MfgLotID))
        Dim sqlText As String = "select o.ID,o.OperationID,d.Number,d.Name,d.IsQC,d.IsCoop,o.RouteType,o.TimeToProcPc,o.TimeToPayPC,p.QualificationID,o.UnitPrice,q.PerSecond," &
            "(isnull(exact.fActGoodQty(o.ID),0)+isnull(exact.fActScrapQty(o.ID),0)+isnull(exact.fActSetupQty(o.ID),0)) as ActQty" &
            " from exact.OperationDetail o join exact.OperationDef d on o.OperationID=d.OperationID left join exact.PositionToDepartments p" &
            " on d.OperationQualificationID=p.PositionID left join exact.QualificationPayment q on p.QualificationID=q.QualificationID" &
            " where o.MfgLotID=@PARAM0 order by OrderNum"
        Dim dtOpers = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlText, False, MfgLotID)
        ' The expression columns are computed by the DataTable itself from each row's values and
        ' are not written back to the database.
        dtOpers.Columns.Add("PayHours", GetType(Double))
        dtOpers.Columns("PayHours").Expression = "ActQty*TimeToPayPc/3600"
        dtOpers.Columns.Add("LabourCost", GetType(Double))
        dtOpers.Columns("LabourCost").Expression = "ActQty*TimeToPayPc*PerSecond"
        dtOpers.Columns.Add("SupplierCost", GetType(Double))
        dtOpers.Columns("SupplierCost").Expression = "ActQty*UnitPrice"

        Dim Routetype As String = If(dtOpers.Rows.Count > 0, GetStr(dtOpers.Rows(0)("RouteType")), "")
        For Each r As DataRow In dtOpers.Rows
            ' Non-cooperation operations accumulate ActQty × TimeToPayPc × PerSecond, e.g. 100 ×
            ' 30 × 0.002 = 6. Cooperation operations take the SupplierCost expression instead,
            ' e.g. 100 × 1.5 UnitPrice = 150.
            If Not GetBool(r("IsCoop")) Then
                LabourCost = LabourCost + GetDbl(r("ActQty")) * GetDbl(r("TimeToPayPc")) * GetDbl(r("PerSecond"))
            Else
                CoopCost = CoopCost + GetDbl(r("SupplierCost"))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Only the lots of the latest run (highest RunNo) of the order are costed. Each lot's cost is
    ''' weighted by its QtyPct, and its detail tables are merged into the ByRef tables. If a caller
    ''' passes tables that are already filled, new rows are added to them rather than replacing
    ''' them.
    ''' </summary>
    Public Shared Function MfgOrderCost(ByVal MfgOrderID As Integer, ByRef tbOpers As DataTable, ByRef tbMaterials As DataTable, ByRef tbSupplierComp As DataTable) As CostData
        Dim td = New CostData
        'Get last MfdLot
        Dim sqlText As String = "select * from MfgOrder2MfgLot where MfgOrderID=@PARAM0 and RunNo=(select max(RunNo) from MfgOrder2MfgLot where MfgOrderID=@PARAM0)"
        Dim tbMfgLots = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlText, False, MfgOrderID)
        Dim tbOpers1 As DataTable = Nothing
        Dim tbMaterials1 As DataTable = Nothing
        Dim tbSupplierComp1 As DataTable = Nothing
        For Each r As DataRow In tbMfgLots.Rows
            ' The lot's actual good quantity is the quantity handed to MfgLotCost.
            Dim Qty = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fMfgLotActGoodQty(@PARAM0)", r("MfgLotID")))
            Dim cd = MfgLotCost(CLng(r("MfgLotID")), Qty, tbOpers1, tbMaterials1, tbSupplierComp1)
            Dim dr() As DataRow
            ' On the first lot the ByRef table is a copy. Later lots either import unseen
            ' operations or add ActQty to the existing row with the same OperationID.
            If tbOpers Is Nothing Then 'Если это тбОпс. уже был расчитан то нужно не затирая добавить/обновить данные
                tbOpers = tbOpers1.Copy
            Else
                For Each r2 As DataRow In tbOpers1.Rows
                    dr = tbOpers.Select("OperationID=" & r2("OperationID"))
                    If dr.Length = 0 Then
                        tbOpers.ImportRow(r2)
                    Else
                        dr(0)("ActQty") = CommonRes.GetDbl(dr(0)("ActQty")) + CommonRes.GetDbl(r2("ActQty"))
                    End If
                Next
            End If
            ' Materials are keyed by EntityID. For an EntityID already present only SignQty is
            ' summed, and the other columns keep the first lot's values.
            If tbMaterials Is Nothing Then 'Если это тбМатериалс уже был расчитан то нужно не затирая добавить/обновить данные
                tbMaterials = tbMaterials1.Copy
            Else
                For Each r2 As DataRow In tbMaterials1.Rows
                    dr = tbMaterials.Select("EntityID='" & r2("EntityID") & "'")
                    If dr.Length = 0 Then
                        tbMaterials.ImportRow(r2)
                    Else
                        dr(0)("SignQty") = CommonRes.GetDbl(dr(0)("SignQty")) + CommonRes.GetDbl(r2("SignQty"))
                    End If
                Next
            End If
            ' Supplier components are merged the same way as materials: by EntityID, summing
            ' SignQty.
            If tbSupplierComp Is Nothing Then 'Если это tbSupplierComp1 уже был расчитан то нужно не затирая добавить/обновить данные
                tbSupplierComp = tbSupplierComp1.Copy
            Else
                For Each r2 As DataRow In tbSupplierComp1.Rows
                    dr = tbSupplierComp.Select("EntityID='" & r2("EntityID") & "'")
                    If dr.Length = 0 Then
                        tbSupplierComp.ImportRow(r2)
                    Else
                        dr(0)("SignQty") = CommonRes.GetDbl(dr(0)("SignQty")) + CommonRes.GetDbl(r2("SignQty"))
                    End If
                Next
            End If
            ' Each amount is scaled by the lot's share. For example, lots with QtyPct 60 and 40
            ' and LabourAmt 100 and 50 give 60 + 20 = 80.
            td.Qty = td.Qty + cd.Qty * CommonRes.GetDbl(r("QtyPct")) / 100
            td.RawMatlAmt = td.RawMatlAmt + cd.RawMatlAmt * CommonRes.GetDbl(r("QtyPct")) / 100
            td.LabourAmt = td.LabourAmt + cd.LabourAmt * CommonRes.GetDbl(r("QtyPct")) / 100
            td.SupplCompAmt = td.SupplCompAmt + cd.SupplCompAmt * CommonRes.GetDbl(r("QtyPct")) / 100
            td.SubPartsAmt = td.SubPartsAmt + cd.SubPartsAmt * CommonRes.GetDbl(r("QtyPct")) / 100

        Next

        Return td
    End Function

    ''' <summary>
    ''' Sums Amortization × (good + scrap + setup) over every time card on an operation detail
    ''' linked to the instrument, e.g. 0.5 × 40 pieces = 20. EndTime is cast to a date, so both
    ''' bounds are inclusive whole days.
    ''' </summary>
    Public Shared Function GetInstAmortization(ByVal InstID As String, ByVal StartDate As Date, ByVal EndDate As Date) As Double
        Dim sqlText As String = "select sum(oi.Amortization*(isnull(t.GoodQty,0)+isnull(t.ScrapQty,0)+isnull(t.SetupQty,0)))" &
            " from TimeCard t,OperationDetailToInst oi where oi.InstrumentID=@PARAM0 and t.OperationDetailID=oi.OperationDetailID" &
            " and cast(t.EndTime as Date)>=@PARAM1 and cast(t.EndTime as Date)<=@PARAM2"
        Return GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sqlText, InstID, StartDate, EndDate))
    End Function

    ''' <summary>
    ''' A Comparison for sorting Routes. Lower Level comes first. Within a level, routes with input
    ''' components come before those without. Ties are then broken by higher Rank first, then higher
    ''' OperationsRank first. The result is 0 only when all of these are equal.
    ''' </summary>
    Public Shared Function CompareRoutes(x As Route, y As Route) As Integer
        If x.Level < y.Level Then
            Return -1
        ElseIf x.Level > y.Level Then
            Return 1
        Else
            If x.InComponents.Count > 0 And y.InComponents.Count = 0 Then
                Return -1
            ElseIf x.InComponents.Count = 0 And y.InComponents.Count > 0 Then
                Return 1
            End If
            If x.Rank > y.Rank Then
                Return -1
            ElseIf x.Rank < y.Rank Then
                Return 1
            Else
                If x.OperationsRank > y.OperationsRank Then
                    Return -1
                ElseIf x.OperationsRank < y.OperationsRank Then
                    Return 1
                Else
                    Return 0
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Only "Matl" and "Comp" query a table. Any other EntityType reaches End Function and returns
    ''' the Double default of 0, as does a missing record if GetDbl maps it to 0.
    ''' </summary>
    Public Shared Function GetMinStoreQty(ByVal EntityType As String, ByVal EntityID As String) As Double
        Dim sqlText As String = ""
        If EntityType = "Matl" Then
            sqlText = "select MinStoreQty from Materials where MaterialCode=@PARAM0"
            Return GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sqlText, EntityID))
        ElseIf EntityType = "Comp" Then
            sqlText = "select MinStoreQty from Component where ID=@PARAM0"
            Return GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sqlText, EntityID))
        End If
    End Function

    ''' <summary>
    ''' Returns the grouped tree of ComponentID with QtyRequired summed per component. Children are
    ''' scaled by the process quantity that GetProcessQtyByDefaultTechnology yields, not by the
    ''' requested Qty.
    ''' </summary>
    Public Shared Function GetCompTreeWithCorrQty(ByVal ComponentID As String, ByVal Qty As Integer) As DataTable
        Dim td As New DataTable
        ' QtyRequired starts at 0 in every row, so each component's total is built only from the
        ' additions below.
        Dim sqlText = "select f.*,c.SupplierID,c.ID,c.Name,c.description,c.Type,0 as QtyRequired from exact.fGetComponentTreeGrouped(@PARAM0,@PARAM1) f,Component c where c.[ID]=f.ComponentID"
        td = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlText, False, ComponentID, Qty)
        sqlText = "select * from ComponentStructure where ParentID=@PARAM0"
        Dim tb = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlText, False, ComponentID)
        ' A component with no children (a leaf) just records its own Qty and stops the recursion.
        If tb.Rows.Count = 0 Then
            Dim tr = td.Select("ComponentID='" & ComponentID & "'")(0)
            tr("QtyRequired") = CommonRes.GetDbl(tr("QtyRequired")) + Qty
            Return td
        End If
        ' For example, Qty 10 with a process quantity of 12 and a child Quantity of 2 requests 24
        ' of that child. The product is converted to Integer for the Qty parameter.
        Dim ProcessQty = GetProcessQtyByDefaultTechnology(ComponentID, Qty)
        Dim tr2 = td.Select("ComponentID='" & ComponentID & "'")(0)
        tr2("QtyRequired") = CommonRes.GetDbl(tr2("QtyRequired")) + Qty
        For Each r As DataRow In tb.Rows
            ' Every row of the child's tree must also exist in this tree's grouped result.
            ' Otherwise Select(...)(0) finds no row and indexing throws.
            Dim tb2 = GetCompTreeWithCorrQty(r("ChildID"), ProcessQty * r("Quantity"))
            For Each r2 As DataRow In tb2.Rows
                Dim tr3 = td.Select("ComponentID='" & r2("ID") & "'")(0)
                tr3("QtyRequired") = CommonRes.GetDbl(tr3("QtyRequired")) + r2("QtyRequired")
            Next
        Next
        Return td
    End Function

    ''' <summary>
    ''' Same roll-up as GetCompTreeWithCorrQty, but children are scaled by the requested Qty
    ''' directly. For example, Qty 5 with a child Quantity of 3 gives 15 of the child, and a
    ''' grandchild Quantity of 2 under it adds 30.
    ''' </summary>
    Public Shared Function GetCompTreeWithQty(ByVal ComponentID As String, ByVal Qty As Integer) As DataTable
        Dim td As New DataTable
        Dim sqlText = "select f.*,c.SupplierID,c.ID,c.Name,c.description,c.Type,0 as QtyRequired from exact.fGetComponentTreeGrouped(@PARAM0,@PARAM1) f,Component c where c.[ID]=f.ComponentID"
        td = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlText, False, ComponentID, Qty)
        sqlText = "select * from ComponentStructure where ParentID=@PARAM0"
        Dim tb = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlText, False, ComponentID)
        If tb.Rows.Count = 0 Then
            Dim tr = td.Select("ComponentID='" & ComponentID & "'")(0)
            tr("QtyRequired") = CommonRes.GetDbl(tr("QtyRequired")) + Qty
            Return td
        End If
        Dim tr2 = td.Select("ComponentID='" & ComponentID & "'")(0)
        tr2("QtyRequired") = CommonRes.GetDbl(tr2("QtyRequired")) + Qty
        For Each r As DataRow In tb.Rows
            Dim tb2 = GetCompTreeWithQty(r("ChildID"), Qty * r("Quantity"))
            For Each r2 As DataRow In tb2.Rows
                Dim tr3 = td.Select("ComponentID='" & r2("ID") & "'")(0)
                tr3("QtyRequired") = CommonRes.GetDbl(tr3("QtyRequired")) + r2("QtyRequired")
            Next
        Next
        Return td
    End Function

    ''' <summary>
    ''' Builds a DataSet with a RawMaterial table and a Labor table for CompID at Qty. Each node of
    ''' the component tree contributes through its first base route. A node with no route
    ''' contributes only when it has a supplier.
    ''' </summary>
    Public Shared Function GetCompRawMatl(ByVal CompID As String, ByVal Qty As Double, ByVal IncludeComp As Boolean, ByVal CalulateLabor As Boolean) As DataSet
        Dim ds = New DataSet
        Dim tbMatl = New DataTable("RawMaterial")
        tbMatl.Columns.Add("EntityID", GetType(String))
        tbMatl.Columns.Add("EntityType", GetType(String))
        tbMatl.Columns.Add("Qty", GetType(Double))
        tbMatl.Columns.Add("UnitCode", GetType(String))
        tbMatl.Columns.Add("EntityDesc", GetType(String))
        tbMatl.Columns.Add("IsMaster", GetType(Boolean))
        ds.Tables.Add(tbMatl)
        Dim tbLabor = New DataTable("Labor")
        tbLabor.Columns.Add("TimeToProcess", GetType(Double))
        tbLabor.Columns.Add("TotalTimeToProcess", GetType(Double))
        tbLabor.Columns.Add("OperationQualificationID", GetType(String))
        tbLabor.Columns.Add("ProcessPositionName", GetType(String))
        tbLabor.Columns.Add("ProcessQualificationID", GetType(String))
        tbLabor.Columns.Add("ProcessQualificationName", GetType(String))
        tbLabor.Columns.Add("ProcessPayPerSecond", GetType(Double))
        tbLabor.Columns.Add("ProcessPay", GetType(Double))
        tbLabor.Columns.Add("SetupQualificationID", GetType(String))
        tbLabor.Columns.Add("SetupPositionName", GetType(String))
        tbLabor.Columns.Add("SetupQualificationName", GetType(String))
        tbLabor.Columns.Add("TimeToSetup", GetType(Double))
        tbLabor.Columns.Add("SetupPayPerSecond", GetType(Double))
        tbLabor.Columns.Add("SetupPay", GetType(Double))
        tbLabor.Columns.Add("TotalLabor", GetType(Double))
        ds.Tables.Add(tbLabor)
        Dim sqlText = "select f.*,c.SupplierID,c.Name as EntityCode,c.Description as EntityDesc,c.UnitCode from exact.fGetComponentTree(@PARAM0,@PARAM1) f,Component c where c.[ID]=f.ComponentID"
        Dim tb = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlText, False, CompID, Qty)

        For Each r As DataRow In tb.Rows
            ' Only the root node (Depth 0) is added as the master row, and only when IncludeComp
            ' is set.
            If GetInt(r("Depth")) = 0 And IncludeComp Then
                Dim nr As DataRow = tbMatl.NewRow
                nr("EntityID") = r("ComponentID")
                nr("EntityType") = "Comp"
                nr("Qty") = r("Qty")
                nr("UnitCode") = r("UnitCode")
                nr("EntityDesc") = r("EntityDesc")
                nr("IsMaster") = True
                tbMatl.Rows.Add(nr)
            End If
            Dim rm = New RouteMap(r("ComponentID"), r("Qty"))
            ' With SetupCountStrategy set to Zero, setup quantities are left out of the route's
            ' process quantities, as the enum name indicates.
            rm.SetupCountStrategy = SetupCountStrategyEnum.Zero
            Dim r1 = rm.BaseRoutes
            If r1.Count > 0 Then
                ' Only the first base route is expanded. Materials marked Use that are not
                ' alternates become rows sized by the operation's ProcessQty × ExpenseRate, e.g.
                ' 50 × 0.2 = 10.
                For Each rr As DataRow In rm.RawMaterials(r1(0)).Rows
                    If GetBool(rr("Use")) AndAlso GetStr(rr("AlternateToMaterialCode")) = "" Then
                        ' The material's OperationDefID must match an operation of the route, or
                        ' indexing the empty Select result throws.
                        Dim tr = rm.Operations(r1(0)).Select("OperationID=" & GetStr(rr("OperationDefID")))(0)
                        Dim nr = tbMatl.NewRow
                        nr("EntityID") = rr("MaterialCode")
                        nr("EntityType") = "Matl"
                        nr("Qty") = GetDbl(tr("ProcessQty")) * GetDbl(rr("ExpenseRate"))
                        nr("UnitCode") = rr("UnitCode")
                        nr("EntityDesc") = rr("Description")
                        tbMatl.Rows.Add(nr)
                    End If
                Next

                ' Each labour row is tied to its operation's ProcessQty. TotalTimeToProcess =
                ' TimeToProcess × ProcessQty.
                If CalulateLabor Then
                    For Each rr As DataRow In rm.Labor(r1(0)).Rows
                        Dim tr = rm.Operations(r1(0)).Select("OperationID=" & GetStr(rr("OperationDefID")))(0)
                        Dim nr As DataRow = tbLabor.NewRow
                        nr("TimeToProcess") = rr("TimeToProcess")
                        nr("TotalTimeToProcess") = GetDbl(rr("TimeToProcess")) * GetDbl(tr("ProcessQty"))
                        nr("OperationQualificationID") = rr("OperationQualificationID")
                        nr("ProcessPositionName") = rr("ProcessPositionName")
                        nr("ProcessQualificationID") = rr("ProcessQualificationID")
                        nr("ProcessQualificationName") = rr("ProcessQualificationName")
                        nr("ProcessPayPerSecond") = rr("ProcessPayPerSecond")
                        nr("SetupQualificationID") = rr("SetupQualificationID")
                        nr("SetupPositionName") = rr("SetupPositionName")
                        nr("SetupQualificationID") = rr("SetupQualificationID")
                        nr("SetupQualificationName") = rr("SetupQualificationName")
                        nr("SetupPayPerSecond") = rr("SetupPayPerSecond")
                        ' TimeToSetup is multiplied by 60 before the per-second rate is applied.
                        ' For example, 15 × 60 × 0.01 = 9 SetupPay. With TimeToProcess 30 and
                        ' ProcessQty 50, ProcessPay = 30 × 0.01 × 50 = 15, giving TotalLabor 24.
                        nr("SetupPay") = GetDbl(rr("TimeToSetup")) * 60 * GetDbl(rr("SetupPayPerSecond"))
                        nr("ProcessPay") = GetDbl(rr("TimeToProcess")) * GetDbl(rr("ProcessPayPerSecond")) * GetDbl(tr("ProcessQty"))
                        nr("TotalLabor") = GetDbl(nr("SetupPay")) + GetDbl(nr("ProcessPay"))
                        tbLabor.Rows.Add(nr)
                    Next
                End If

                ' For a route of Type "M", each input component is listed with the route's
                ' StartComponentCount as its quantity, not the tree quantity.
                If r1(0).Type = "M" Then
                    For Each rr As DataRow In r1(0).InComponentsData.Rows
                        Dim nr As DataRow = tbMatl.NewRow
                        nr("EntityID") = rr("ID")
                        nr("EntityType") = "Comp"
                        nr("Qty") = r1(0).StartComponentCount
                        nr("UnitCode") = rr("UnitCode")
                        nr("EntityDesc") = rr("Description")
                        tbMatl.Rows.Add(nr)
                    Next
                End If
            Else
                ' Nodes without a base route are listed at their tree quantity only when
                ' SupplierID is positive. Any other node adds nothing.
                If GetInt(r("SupplierID")) > 0 Then
                    Dim nr As DataRow = tbMatl.NewRow
                    nr("EntityID") = r("ComponentID")
                    nr("EntityType") = "Comp"
                    nr("Qty") = r("Qty")
                    nr("UnitCode") = r("UnitCode")
                    nr("EntityDesc") = r("EntityDesc")
                    tbMatl.Rows.Add(nr)
                End If
            End If
        Next
        Return ds
    End Function

End Class
