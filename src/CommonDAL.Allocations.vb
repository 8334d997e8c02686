' Keeps the ProductAllocations table in step with sales order releases, manufacturing orders and
' lots, operation details and tech orders, and sets ManufactStatus on sales order releases. Most
' Make routines first delete the owner's existing allocation rows, inline or through a matching
' Clear routine, then insert fresh ones, so calling them again rebuilds rows instead of adding to
' them. Manufacturing allocations cascade from order to lots, from each lot to its components, and
' from the lot's active operation details to their materials. MfgOrderPosting and MakeSOAllocation
' are the dataset-driven entry points. Option Compare Text makes literal string tests such as
' Status = "B" or EntityType = "Comp" case-insensitive.
Option Compare Text

Imports RKbaseCommon
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.MSSqlHelper
Imports RKbaseCommon.BaseLib
Imports RKbaseCommon.RKbaseDataSet
Imports System.Data.SqlClient

Partial Public Class CommonDAL

    ''' <summary>
    ''' Inserts one lot-linked allocation row for a release without deleting earlier rows. A Quality
    ''' of 0 is stored as NULL.
    ''' </summary>
    Public Shared Sub MakeSOReleaseMfgAllocation(SOReleaseID As String, BalQty As Integer, EntityType As String, EntityID As String, Optional MfgLotID As Int64 = 0, Optional Quality As Integer = 0)
        If MfgLotID > 0 Then
            GlobalMSSqlHelper.ExecuteNonQuery("insert into ProductAllocations (SalesOrderReleaseID,MfgLotID,Qty,EntityType,EntityID,Quality) values(@PARAM0,@PARAM1,@PARAM2,@PARAM3,@PARAM4,@PARAM5)", SOReleaseID, MfgLotID, BalQty, EntityType, EntityID, IIf(Quality = 0, DBNull.Value, Quality))
        Else
            ' With no lot given, takes whichever lot the server returns first among the lots of
            ' any manufacturing order linked to this release. If the lookup gives no positive ID,
            ' nothing is inserted.
            MfgLotID = GetInt(GlobalMSSqlHelper.ExecuteScalar("select top 1 ml.MfgLotID from MfgOrder2Release mr,MfgOrder2MfgLot ml where mr.MfgOrderID=ml.MfgOrderID and mr.SalesOrderReleaseID=@PARAM0", SOReleaseID))
            If MfgLotID > 0 Then
                GlobalMSSqlHelper.ExecuteNonQuery("insert into ProductAllocations (SalesOrderReleaseID,MfgLotID,Qty,EntityType,EntityID,Quality) values(@PARAM0,@PARAM1,@PARAM2,@PARAM3,@PARAM4,@PARAM5)", SOReleaseID, MfgLotID, BalQty, EntityType, EntityID, IIf(Quality = 0, DBNull.Value, Quality))
            End If
        End If
    End Sub
    Public Shared Sub MakeSOAllocation(ds As RKbaseDataSet)
        Dim str As String
        Dim dr As DataRow()
        ' BalQty is the release quantity still unshipped, with a null shipped figure counted as 0.
        ' For example, ReleaseQty 10 with 4 shipped gives 6. Because of the left join, a release
        ' with several allocation rows appears once per row, and one with none appears once with a
        ' null AllocQty.
        Dim dtSalesOrder As DataTable = GlobalMSSqlHelper.LoadDataTable("select r.*,d.Status,(r.ReleaseQty-isnull(exact.fShipQty(r.SalesOrderReleaseID),0)) as BalQty,d.IsSet,d.EntityType,d.ComponentID,a.Qty as AllocQty from SalesOrderRelease r join SalesOrderDetail d on r.SalesOrderDetailID=d.SalesOrderDetailID left join ProductAllocations a on r.SalesOrderReleaseID=a.SalesOrderReleaseID where d.SalesOrderHeaderID=@PARAM0", False, ds.SafeGet("SalesOrderHeader", "SalesOrderHeaderID", 0))
        ' Overwrites the stored AllocQty with the value from the in-memory SalesOrderRelease
        ' table, so unsaved edits win. Releases absent from the dataset keep their database value.
        For Each dr0 As DataRow In dtSalesOrder.Rows
            dr = ds.Tables("SalesOrderRelease").Select("SalesOrderReleaseID='" & GetStr(dr0("SalesOrderReleaseID")) & "'")
            If dr.Length > 0 Then
                dr0("AllocQty") = dr(0)("AllocQty")
            End If
        Next
        str = ""
        ' Set lines are skipped. Closed lines lose all their allocations. Every other line is
        ' rebuilt by MakeAllocation using the first Partners row's NeededQuality.
        For Each drpr As DataRow In dtSalesOrder.Rows
            If Not GetBool(drpr("IsSet")) Then
                If InList(GetStr(drpr("Status")), "Close", "CloseUsr") Then
                    ClearSOReleaseAllocation(drpr("SalesOrderReleaseID"))
                Else
                    MakeAllocation(drpr("SalesOrderReleaseID"), GetDbl(drpr("AllocQty")), GetDbl(drpr("BalQty")), GetStr(drpr("ManufactStatus")), drpr("EntityType"), drpr("ComponentID"), str, ds.SafeGet("Partners", "NeededQuality", 0))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' A MfgLotID of 0 or less removes every allocation row of the release, whatever its lot.
    ''' </summary>
    Public Shared Sub ClearSOReleaseAllocation(SalesOrderReleaseID As String, Optional MfgLotID As Int64 = 0)
        Dim dbStr As String
        If MfgLotID > 0 Then
            dbStr = "delete from ProductAllocations where SalesOrderReleaseID=@PARAM0 and MfgLotID=@PARAM1"
            GlobalMSSqlHelper.ExecuteNonQuery(dbStr, SalesOrderReleaseID, MfgLotID)
        Else
            dbStr = "delete from ProductAllocations where SalesOrderReleaseID=@PARAM0"
            GlobalMSSqlHelper.ExecuteNonQuery(dbStr, SalesOrderReleaseID)
        End If
    End Sub
    ''' <summary>
    ''' Replaces a release's allocation rows with at most one row of AllocQty and derives
    ''' ManufactStatus. The result is "S" when the allocation covers the balance or the component
    ''' has a supplier, and "M" otherwise. NewStatus is written only when the status is actually
    ''' updated.
    ''' </summary>
    Public Shared Sub MakeAllocation(SOReleaseID As String, AllocQty As Double, BalQty As Double, Status As String, EntityType As String, EntityID As String, ByRef NewStatus As String, Optional Quality As Integer = 0)
        Dim intSupplierID As Int32

        GlobalMSSqlHelper.ExecuteNonQuery("delete from ProductAllocations where [SalesOrderReleaseID]=@PARAM0", SOReleaseID)
        If AllocQty > 0 Then
            ' A Quality of 0 or 100 is stored as NULL.
            GlobalMSSqlHelper.ExecuteNonQuery("insert into ProductAllocations (SalesOrderReleaseID,Qty,EntityType,EntityID,Quality) values(@PARAM0,@PARAM1,@PARAM2,@PARAM3,@PARAM4)", SOReleaseID, AllocQty, EntityType, EntityID, IIf(Quality = 0 Or Quality = 100, DBNull.Value, Quality))
            ' Worked examples: AllocQty 6 against BalQty 6 with status "" gives "S". AllocQty 4
            ' against 6 on a "Comp" whose SupplierID is 12 also gives "S". With SupplierID 0 the
            ' result is "M". A "B" status never takes the full-coverage path.
            If AllocQty >= BalQty AndAlso Status <> "B" Then
                GlobalMSSqlHelper.ExecuteNonQuery("update SalesOrderRelease set ManufactStatus='S' where SalesOrderReleaseID=@PARAM0", SOReleaseID)
                NewStatus = "S"
            Else
                If EntityType = "Comp" Then
                    intSupplierID = GetInt(GlobalMSSqlHelper.ExecuteScalar("select SupplierID from Component where ID=@PARAM0", EntityID))
                    If intSupplierID > 0 Then
                        GlobalMSSqlHelper.ExecuteNonQuery("update SalesOrderRelease set ManufactStatus='S' where SalesOrderReleaseID=@PARAM0", SOReleaseID)
                        NewStatus = "S"
                    Else
                        GlobalMSSqlHelper.ExecuteNonQuery("update SalesOrderRelease set ManufactStatus='M' where SalesOrderReleaseID=@PARAM0", SOReleaseID)
                        NewStatus = "M"
                    End If
                Else
                    GlobalMSSqlHelper.ExecuteNonQuery("update SalesOrderRelease set ManufactStatus='M' where SalesOrderReleaseID=@PARAM0", SOReleaseID)
                    NewStatus = "M"
                End If
            End If
        Else
            ' With nothing allocated, only an "S" or empty status is reset to "M". Any other
            ' status is left unchanged.
            If Status = "S" Or Status = "" Then
                GlobalMSSqlHelper.ExecuteNonQuery("update SalesOrderRelease set ManufactStatus='M' where SalesOrderReleaseID=@PARAM0", SOReleaseID)
                NewStatus = "M"
            End If
        End If

    End Sub
    ''' <summary>
    ''' Clears only this lot's rows for this entity, so other component and material rows of the lot
    ''' survive. A zero or negative quantity therefore just removes the entity's row.
    ''' </summary>
    Public Shared Sub MakeAllocationMfg(MfgLotID As Int64, AllocQty As Double, EntityType As String, EntityID As String)
        Dim dbStr As String
        Dim intNeededQuality As Integer

        ClearMfgLotAllocation(MfgLotID, EntityID)
        dbStr = "select exact.fMfgLotNeededQuality(@PARAM0)"
        ' Only the last two digits of the needed quality are kept. For example, 250 becomes 50 and
        ' 100 becomes 0, which is stored as NULL.
        intNeededQuality = GetInt(GlobalMSSqlHelper.ExecuteScalar(dbStr, MfgLotID)) Mod 100
        If AllocQty > 0 Then
            GlobalMSSqlHelper.ExecuteNonQuery("insert into ProductAllocations (MfgLotID,Qty,EntityType,EntityID,Quality) values(@PARAM0,@PARAM1,@PARAM2,@PARAM3,@PARAM4)", MfgLotID, AllocQty, EntityType, EntityID, IIf(intNeededQuality = 0, DBNull.Value, intNeededQuality))
        End If

    End Sub

    ''' <summary>
    ''' Replaces the row keyed by order and release. The insert happens even when Qty is 0.
    ''' </summary>
    Public Shared Sub MakeMfgOrderCloseAllocation(MfgOrderID As Integer, SalesOrderReleaseID As String, Qty As Integer, EntityType As String, EntityID As String, Optional Quality As Integer = 0)
        Dim dbstr As String
        dbstr = "delete from ProductAllocations where [MfgOrderID]=@PARAM0 and SalesOrderReleaseID=@PARAM1"
        GlobalMSSqlHelper.ExecuteNonQuery(dbstr, MfgOrderID, SalesOrderReleaseID)
        ' This row carries MfgOrderID but no MfgLotID, so the lot-based clear routines never
        ' remove it.
        GlobalMSSqlHelper.ExecuteNonQuery("insert into ProductAllocations (MfgOrderID,SalesOrderReleaseID,Qty,EntityType,EntityID,Quality) values(@PARAM0,@PARAM1,@PARAM2,@PARAM3,@PARAM4,@PARAM5)",
                     MfgOrderID, SalesOrderReleaseID, Qty, EntityType, EntityID, IIf(Quality = 0, DBNull.Value, Quality))
    End Sub
    Public Shared Sub MakeMfgOrderAllocation(MfgOrderID As Integer, OrderType As String, EntityID As String, Optional Quality As Integer = 0)
        Dim dbStr As String
        Dim dtMfgOrderLots As DataTable
        ' Clears every lot of the order first. Each lot is then rebuilt, and a null MfgType is
        ' treated as "M".
        ClearMfgOrderAllocation(MfgOrderID)
        dbStr = "select l.*,exact.fMfgLotNeededQuality(l.MfgLotID) as NeededQuality,exact.fGetMfgLotMfgType(l.MfgLotID) as MfgType from MfgLot l,MfgOrder2MfgLot ml where l.MfgLotID=ml.MfgLotID and ml.MfgOrderID=@PARAM0"
        dtMfgOrderLots = GlobalMSSqlHelper.LoadDataTable(dbStr, False, MfgOrderID)
        For Each drLot As DataRow In dtMfgOrderLots.Rows
            MakeMfgLotAllocation(drLot("MfgLotID"), MfgOrderID, IIf(IsDBNull(drLot("MfgType")), "M", drLot("MfgType")), GetStr(drLot("ComponentFinish")), GetStr(drLot("ComponentBegin")), GetInt(drLot("LotQty")))
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds every allocation of one lot. The initial clear removes component rows and
    ''' operation-detail rows alike, because both carry the MfgLotID.
    ''' </summary>
    Public Shared Sub MakeMfgLotAllocation(MfgLotID As Int64, MfgOrderID As Integer, MfgType As String, ComponentFinish As String, ComponentBegin As String, LotQty As Integer)
        Dim dbStr As String
        Dim dtMatl As DataTable
        Dim drM As DataRow
        Dim intQty As Integer


        ClearMfgLotAllocation(MfgLotID)
        If MfgType = "A" Then
            ' For assemblies, each input component gets its own row, with quantities computed for
            ' the process quantity derived from LotQty.
            dbStr = "select ComponentID,Qty,Serial from exact.fGetAssemblyInComponents(@PARAM0,@PARAM1,@PARAM2)"
            dtMatl = GlobalMSSqlHelper.LoadDataTable(dbStr, False, MfgLotID, ComponentFinish, GetProcessQtyByDefaultTechnology(ComponentFinish, LotQty))
            For Each drM In dtMatl.Rows
                intQty = GetInt(drM("Qty"))
                MakeAllocationMfg(MfgLotID, intQty, "Comp", drM("ComponentID"))
            Next
        ElseIf MfgType = "M" Then
            ' Comparing a String with Nothing in VB treats Nothing as "", so an empty start
            ' component adds no row.
            If ComponentBegin <> Nothing Then
                intQty = GetInt(GlobalMSSqlHelper.ExecuteScalar("select exact.fGetMfgLotStartCompQty(@PARAM0)", MfgLotID))
                MakeAllocationMfg(MfgLotID, intQty, "Comp", ComponentBegin)
            End If
        End If


        dbStr = "select d.[ID],d.[ProcessQty],d.[MfgLotID],d.Status from OperationDetail d where d.MfgLotID=@PARAM0"
        dtMatl = GlobalMSSqlHelper.LoadDataTable(dbStr, False, MfgLotID)
        For Each drM In dtMatl.Rows
            ' Only operation details with an empty or "Active" status get material rows. Other
            ' operations of the lot stay unallocated after the clear above.
            If InList(GetStr(drM("Status")), "", "Active") Then
                MakeOperDetlAllocation(drM("ID"), drM("ProcessQty"), drM("MfgLotID"))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Each material's quantity is ExpenseRate times ProcessQty; for example, 0.25 × 40 gives 10.
    ''' Existing rows for the operation detail are cleared first, so the routine can also be called
    ''' on its own.
    ''' </summary>
    Public Shared Sub MakeOperDetlAllocation(OperationDetailID As Int64, ProcessQty As Integer, MfgLotID As Int64)
        Dim dbStr As String
        Dim dtMatl As DataTable
        Dim dr As DataRow
        Dim dblQty As Double

        dbStr = "select * from exact.fGetOperDetlMaterials(@PARAM0)"
        ClearOperDetlAllocation(OperationDetailID)
        dtMatl = GlobalMSSqlHelper.LoadDataTable(dbStr, False, OperationDetailID)
        For Each dr In dtMatl.Rows
            dblQty = GetDbl(dr("ExpenseRate")) * ProcessQty
            GlobalMSSqlHelper.ExecuteNonQuery("insert into ProductAllocations (MfgLotID,OperationDetailID,Qty,EntityType,EntityID) values(@PARAM0,@PARAM1,@PARAM2,@PARAM3,@PARAM4)", MfgLotID, OperationDetailID, dblQty, dr("EntityType"), dr("MaterialCode"))
        Next
    End Sub
    ''' <summary>
    ''' An empty EntityID removes every row of the operation detail.
    ''' </summary>
    Public Shared Sub ClearOperDetlAllocation(OperationDetailID As Int64, Optional EntityID As String = "")
        If EntityID <> "" Then
            GlobalMSSqlHelper.ExecuteNonQuery("delete from ProductAllocations where [OperationDetailID]=@PARAM0 and EntityID=@PARAM1", OperationDetailID, EntityID)
        Else
            GlobalMSSqlHelper.ExecuteNonQuery("delete from ProductAllocations where [OperationDetailID]=@PARAM0", OperationDetailID)
        End If
    End Sub

    Public Shared Sub MakeTechOrderAllocation(TechOrderHeaderID As Integer, dtMatl As DataTable)
        ClearTechOrderAllocation(TechOrderHeaderID)
        For Each drM As DataRow In dtMatl.Rows
            ' Rows in Deleted state are skipped because reading their current values throws.
            If drM.RowState <> DataRowState.Deleted Then
                GlobalMSSqlHelper.ExecuteNonQuery("insert into ProductAllocations (Qty,EntityType,EntityID,TechOrderHeaderID) values(@PARAM0,@PARAM1,@PARAM2,@PARAM3)", GetDbl(drM("Qty")), drM("EntityType"), drM("EntityID"), TechOrderHeaderID)
            End If
        Next
    End Sub
    Public Shared Sub ClearTechOrderAllocation(TechOrderHeaderID As Integer)
        GlobalMSSqlHelper.ExecuteNonQuery("delete from ProductAllocations where TechOrderHeaderID=@PARAM0", TechOrderHeaderID)
    End Sub
    Public Shared Sub ClearMfgLotAllocation(MfgLotID As Int64, Optional EntityID As String = "")
        If EntityID <> "" Then
            GlobalMSSqlHelper.ExecuteNonQuery("delete from ProductAllocations where [MfgLotID]=@PARAM0 and EntityID=@PARAM1", MfgLotID, EntityID)
        Else
            GlobalMSSqlHelper.ExecuteNonQuery("delete from ProductAllocations where [MfgLotID]=@PARAM0", MfgLotID)
        End If
    End Sub
    ''' <summary>
    ''' Deletes by each linked lot, so rows stored only against the MfgOrderID are not touched.
    ''' </summary>
    Public Shared Sub ClearMfgOrderAllocation(MfgOrderID As Integer, Optional EntityID As String = "")
        Dim dtMfgOrderLots As DataTable
        dtMfgOrderLots = GlobalMSSqlHelper.LoadDataTable("select * from MfgOrder2MfgLot where MfgOrderID=@PARAM0", False, MfgOrderID)
        For Each drLot As DataRow In dtMfgOrderLots.Rows
            ClearMfgLotAllocation(drLot("MfgLotID"), EntityID)
        Next
    End Sub
    ''' <summary>
    ''' Walks MfgOrderRelations depth-first, giving every descendant order the same priority.
    ''' </summary>
    Public Shared Sub UpdateMfgOrderChildsPriority(MfgOrderID As Integer, Priority As Integer)
        Dim dbStr As String
        Dim dtChilds As DataTable
        dbStr = "select * from MfgOrderRelations where ParentID=@PARAM0"
        dtChilds = GlobalMSSqlHelper.LoadDataTable(dbStr, False, MfgOrderID)
        For Each drChild As DataRow In dtChilds.Rows
            dbStr = "update MfgOrder set Priority=@PARAM1 where MfgOrderID=@PARAM0"
            GlobalMSSqlHelper.ExecuteNonQuery(dbStr, drChild("ChildID"), Priority)
            UpdateMfgOrderChildsPriority(drChild("ChildID"), Priority)
        Next
    End Sub
    ''' <summary>
    ''' Reads the first MfgOrder row. "InProc" rebuilds allocations, pushes the priority down to
    ''' child orders and marks the lots in process. "Close" and "CloseUsr" refresh the status of
    ''' each linked release.
    ''' </summary>
    Public Shared Sub MfgOrderPosting(ds As RKbaseDataSet)
        If ds.SafeGet("MfgOrder", "OrderStatus", 0) = "InProc" Then
            MakeMfgOrderAllocation(ds.SafeGet("MfgOrder", "MfgOrderID", 0), ds.SafeGet("MfgOrder", "MfgType", 0), ds.SafeGet("MfgOrder", "EntityID", 0))
            UpdateMfgOrderChildsPriority(ds.SafeGet("MfgOrder", "MfgOrderID", 0), ds.SafeGet("MfgOrder", "Priority", 0))
            SetInProcOrderLots(ds.SafeGet("MfgOrder", "MfgOrderID", 0), "InProc")
        ElseIf ds.SafeGet("MfgOrder", "OrderStatus", 0) = "Close" Or ds.SafeGet("MfgOrder", "OrderStatus", 0) = "CloseUsr" Then
            For Each drMfgOrd As DataRow In ds.Tables("MfgOrder2Release").Rows
                UpdateSORelStatus(GetStr(drMfgOrd("SalesOrderReleaseID")))
            Next
        End If
        ' Runs as a separate test, so "CloseUsr" also gets the release updates above before its
        ' lots are closed.
        If ds.SafeGet("MfgOrder", "OrderStatus", 0) = "CloseUsr" Then
            CloseMfgOrderLots(ds.SafeGet("MfgOrder", "MfgOrderID", 0), "CloseUsr")
        End If
    End Sub
End Class
