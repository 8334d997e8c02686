' Posts a receipt held in an RKbaseDataSet. For each accepted ReceiptToRelease row it records
' grouping keys and, on non-"C" receipts, links the entity to the supplier. It then finds or
' creates one lot per group, adds warehouse operations and writes the lot id back to the database
' and the dataset. After that it refreshes PO, operation-detail and supplier-invoice statuses, and
' undoes lots or warehouse operations for rows in tblDel. Option Compare Text makes every = and <>
' on strings here case-insensitive, so a ReceiptType of "c" takes the same paths as "C".
Option Compare Text

Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Math
Imports RKbaseCommon
Imports Renci.SshNet

Partial Public Class TelrariaCommon

    ''' <summary>
    ''' Returns False when ReceiptToSIPost (type "I" only) or ReceiptToPORequestPost returns False;
    ''' lot assignment always runs before the status updates so that those see the new LotMasterID
    ''' values.
    ''' </summary>
    Public Function ReceiptPosting(ByVal ds As RKbaseDataSet, ByVal tblDel As DataTable) As Boolean
        Dim r As DataRow, rTo As DataRow
        Dim IsSuccess As Boolean = True

        Dim LotID, vendDetID As Integer

        Dim POReleaseID As String

        Dim EntityID As String
        Dim VendorCode As String
        Dim VendorDescr As String

        Dim dsm As New RKbaseDSManager(Connection, Transaction)
        Dim rLt() As DataRow

        ' These three collections are parallel: entry k of each comes from the same accepted row,
        ' and the grouping loops read all three by that shared 1-based index.
        Dim POHeaderArr As New Collection
        Dim EntitiesArr As New Collection
        Dim LocationArr As New Collection

        Dim k As Integer
        Dim CntArr As Integer
        Dim EntityTitle As String

        'Performs post Receiving
        'Data to track lots and create WHOper are loaded in POHeaderArr, EntitiesArr, LocationArr
        ' --------------------------------------------

        'For lot tracking and WHOper creating
        '  ------------------------------------------
        If ds.SafeGet("Receipt", "ReceiptType", 0) = "C" Then
            ' The chosen column name is both the lot grouping key and text spliced into the Select
            ' and Compute filters below.
            EntityTitle = "MfgLotID"
        Else
            EntityTitle = "VendorLotNo"
        End If
        For Each r In ds.Tables("ReceiptToRelease").Rows
            ' AndAlso keeps deleted rows from being read, since reading a field of a deleted
            ' DataRow throws.
            If Not r.RowState = DataRowState.Deleted AndAlso Not GetBool(r("Rejected")) Then
                ' Adding with no key appends, so a key repeated by several rows appears once per
                ' row.
                POHeaderArr.Add(ds.SafeGet("SupplierInvoiceDetailID", r), Nothing, Nothing, Nothing)

                EntitiesArr.Add(ds.SafeGet("EntityID", r), Nothing, Nothing, Nothing)
                LocationArr.Add(ds.SafeGet(EntityTitle, r), Nothing, Nothing, Nothing)
                If ds.SafeGet("Receipt", "ReceiptType", 0) <> "C" Then
                    ' In VB an empty string equals Nothing, so a blank VendorCode falls back to
                    ' EntityID; IIf evaluates both branches before choosing.
                    VendorCode = IIf(Not GetStr(r("VendorCode")) = Nothing, GetStr(r("VendorCode")), r("EntityID"))
                    VendorDescr = IIf(Not GetStr(r("VendorDesc")) = Nothing, GetStr(r("VendorDesc")), r("EntityDesc"))
                    EntityID = r("EntityID")
                    ' A newly inserted link also comes back as 0, so EntityToSupplierID is written
                    ' as 0 in that case.
                    vendDetID = UpdateEntityToSupplier(EntityID, CInt(ds.SafeGet("Receipt", "SupplierID", 0)), VendorCode, VendorDescr)
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update ReceiptToRelease set EntityToSupplierID=@PARAM1 where ReceiptToReleaseID=@PARAM0", r("ReceiptToReleaseID"), vendDetID)
                End If

                ' The column check lets datasets without RecProtocolSupplierID skip this step.
                If r.Table.Columns.Contains("RecProtocolSupplierID") AndAlso GetInt(r("RecProtocolSupplierID")) <> 0 Then
                    SetRecProtocolSupplierStatus(GetInt(r("RecProtocolSupplierID")))
                End If

            End If
        Next
        'Create new lot
        If ds.SafeGet("Receipt", "ReceiptType", 0) = "C" And ds.Tables("ReceiptToRelease").Rows.Count > 0 And ds.SafeGet("Receipt", "WarehouseMasterID", 0) <> 0 Then
            CntArr = EntitiesArr.Count

            For k = 1 To CntArr
                ' isnull(col,'') lets a null lot value match an empty one; the group holds every
                ' accepted row sharing the entity and lot value.
                rLt = ds.Tables("ReceiptToRelease").Select("EntityID='" & EntitiesArr(k) & "' and isnull(" & EntityTitle & ",'')='" & LocationArr(k) & "' and isnull(Rejected,0)=0")
                ' Zero means no row in the group has a lot yet. Example: two rows for the same
                ' entity with MfgLotID 5 and no lot give 0, so one lot is created and both rows
                ' get it.
                LotID = GetInt(ds.Tables("ReceiptToRelease").Compute("max(LotMasterID)", "EntityID='" & EntitiesArr(k) & "' and isnull(" & EntityTitle & ",'')='" & LocationArr(k) & "' and not isnull(LotMasterID,0)=0 and isnull(Rejected,0)=0"))

                If LotID = 0 Then
                    ' The group's first row supplies location, entity, container and MfgLotID for
                    ' the new lot.
                    LotID = AddLot(rLt(0), CInt(ds.SafeGet("Receipt", "WarehouseMasterID", 0)))
                Else
                    UpdateLotLocation(rLt(0), ds)
                End If

                For Each rTo In rLt
                    ' For a repeated key, a later pass finds the LotMasterID set here by SafeSet
                    ' and takes the UpdateLotLocation path instead of creating a second lot.
                    ManageWHOper(rTo, LotID, ds)
                    UpdateReceiptLot(rTo, LotID)
                    ' Writing the id into the dataset, not just the database, is what the later
                    ' Compute calls depend on.
                    ds.SafeSet(LotID, "LotMasterID", rTo)
                Next
            Next
        ElseIf ds.Tables("ReceiptToRelease").Rows.Count > 0 And ds.SafeGet("Receipt", "WarehouseMasterID", 0) <> 0 Then
            ' Non-"C" receipts group by invoice detail instead of entity; that id is numeric, so
            ' the filter leaves it unquoted.
            CntArr = POHeaderArr.Count

            For k = 1 To CntArr
                rLt = ds.Tables("ReceiptToRelease").Select("SupplierInvoiceDetailID=" & POHeaderArr(k) & " and isnull(" & EntityTitle & ",'')='" & LocationArr(k) & "'  and isnull(Rejected,0)=0")
                LotID = GetInt(ds.Tables("ReceiptToRelease").Compute("max(LotMasterID)", "SupplierInvoiceDetailID=" & POHeaderArr(k) & " and isnull(" & EntityTitle & ",'')='" & LocationArr(k) & "' and not isnull(LotMasterID,0)=0 and isnull(Rejected,0)=0"))

                If LotID = 0 Then
                    LotID = AddLot(rLt(0), CInt(ds.SafeGet("Receipt", "WarehouseMasterID", 0)))
                Else
                    UpdateLotLocation(rLt(0), ds)
                End If

                For Each rTo In rLt
                    'Adds if needs WHOper
                    ManageWHOper(rTo, LotID, ds)
                    UpdateReceiptLot(rTo, LotID)
                    ds.SafeSet(LotID, "LotMasterID", rTo)
                Next
            Next


        End If
        'Status updating after receiving
        '  ------------------------------------------
        For Each rTo In ds.Tables("ReceiptToRelease").Rows
            If ds.SafeGet("POReleaseID", rTo) <> Nothing Then CommonDAL.UpdatePORecvStatus(ds.SafeGet("POReleaseID", rTo))
            ' A default supplier is set only for accepted, non-"Comp" rows with no MfgLotID on
            ' non-"C" receipts.
            If Not rTo.RowState = DataRowState.Deleted AndAlso GetLong(rTo("MfgLotID")) = 0 AndAlso ds.SafeGet("Receipt", "ReceiptType", 0) <> "C" AndAlso Not GetStr(rTo("EntityType")) = "Comp" AndAlso Not GetBool(rTo("Rejected")) Then
                CommonDAL.SetEntityDefSuppl(GetStr(rTo("EntityType")), GetStr(rTo("EntityID")), CInt(ds.SafeGet("Receipt", "SupplierID", 0)))
            End If
            ' On "C" receipts an accepted row may close its operation detail, while a rejected one
            ' sets it back to Started.
            If ds.SafeGet("Receipt", "ReceiptType", 0) = "C" AndAlso ds.SafeGet("OperationDetailID", rTo) <> Nothing AndAlso Not GetBool(rTo("Rejected")) Then
                UpdateOperStatus(ds.SafeGet("OperationDetailID", rTo), True)
            ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "C" And ds.SafeGet("OperationDetailID", rTo) <> Nothing Then
                UpdateOperStatus(ds.SafeGet("OperationDetailID", rTo), False)
            End If
        Next

        For Each rTo In tblDel.Rows
            POReleaseID = GetStr(rTo("POReleaseID"))
            If Not POReleaseID = Nothing Then CommonDAL.UpdatePORecvStatus(POReleaseID)
        Next
        ''Restores lot after existing rollback
        For Each rTo In tblDel.Rows
            ' A row removed from the receipt that had a lot either leaves the lot in place or
            ' deletes it.
            If Not GetInt(rTo("LotMasterID")) = 0 Then
                LotID = GetInt(rTo("LotMasterID"))
                Dim ll As New Lot(LotID)
                Dim Cnt As Integer = GetInt(ds.Tables("ReceiptToRelease").Compute("count(ReceiptToReleaseID)", "isnull(Rejected,0)=0 and LotMasterID=" & LotID))
                ' Example: lot 7 shared by two rows, one deleted, gives Cnt 1, so only the deleted
                ' row's warehouse operation is removed; with Cnt 0 the whole lot goes.
                If Cnt > 0 Then
                    Dim sql As String
                    If ds.SafeGet("Receipt", "ReceiptType", 0) = "I" Then
                        sql = "DELETE FROM WarehouseOperations WHERE OperationCode='Receipt' and SourceID=@PARAM0"
                    Else
                        sql = "DELETE FROM WarehouseOperations WHERE OperationCode='InProcRecv' and SourceID=@PARAM0"
                    End If
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, GetInt(rTo("ReceiptToReleaseID")))
                Else
                    ll.DeleteLot()
                End If
                ' And, unlike AndAlso, evaluates both sides.
                If Not GetLong(rTo("MfgLotID")) = 0 And ds.SafeGet("Receipt", "ReceiptType", 0) = "C" Then
                    UpdateOperStatus(GetLong(rTo("OperationDetailID")), False)
                End If
            End If
        Next
        If ds.SafeGet("Receipt", "ReceiptType", 0) = "I" Then
            Dim SupplierInvDetlID As Integer
            For Each rTo In tblDel.Rows
                SupplierInvDetlID = GetInt(rTo("SupplierInvoiceDetailID"))
                If Not SupplierInvDetlID = Nothing Then CommonDAL.UpdateSIRecvStatusDetl(SupplierInvDetlID)
            Next
            IsSuccess = ReceiptToSIPost(ds)
        ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "C" AndAlso ds.SafeGet("Receipt", "SupplierInvoiceID", 0) <> Nothing Then
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("UPDATE SupplierInvoiceMaster SET ReceivedStatus='CLOSEUSR' " &
            " WHERE SupplierInvoiceID=@PARAM0", ds.SafeGet("Receipt", "SupplierInvoiceID", 0))
        End If
        ' And runs ReceiptToPORequestPost even when IsSuccess is already False.
        IsSuccess = IsSuccess And ReceiptToPORequestPost(ds)
        Return IsSuccess
    End Function


    'returns the id of the found record in EntityToSupplier, or 0
    Public Shared Function UpdateEntityToSupplier(ByVal entityID As String, ByVal supplierID As Integer, ByVal vendorCode As String, ByVal vendorDescription As String, Optional ByRef relationType As String = Nothing) As Integer

        ' This returns 0 when the setting disables supplier links.
        If CommonRes.SettingBool("DoNotUseEntityToSupplier") Then Return 0

        ' Replaces the id with the one stored in Component, or an empty string when no Component
        ' has that id, which returns 0 below.
        entityID = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT ID FROM Component WHERE ID=@PARAM0", entityID))

        If String.IsNullOrEmpty(entityID) Then Return 0

        ' Under Option Compare Text this copies entityID's exact casing, e.g. vendorCode "ab12"
        ' becomes "AB12" when entityID is "AB12".
        If entityID = vendorCode Then vendorCode = entityID

        Dim result As Integer
        ' For one specific Company setting the lookup also requires a matching VendorCode.
        If CommonRes.SettingStr("Company") = "Raltenor" Then
            result = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT TOP 1 ID from EntityToSupplier where SupplierID=@PARAM0 and " &
                             "EntityID=@PARAM1 and VendorCode=@PARAM2", supplierID, entityID, vendorCode))
        Else
            result = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT TOP 1 ID from EntityToSupplier where SupplierID=@PARAM0 and " &
                             "EntityID=@PARAM1", supplierID, entityID))
        End If

        ' With a blank vendor code an existing link is left unchanged, and a missing one is
        ' inserted while 0 is still returned.
        If String.IsNullOrEmpty(vendorCode) Then
            If result = 0 Then
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("insert into EntityToSupplier (EntityID,EntityType,SupplierID,VendorCode,VendorDesc,RelationType) " &
                                              "values(@PARAM0, 'Comp', @PARAM1, @PARAM2, @PARAM3, @PARAM4" & ")", entityID, supplierID, vendorCode, vendorDescription, relationType)
            End If
            Return result
        End If
        If result > 0 Then
            ' The ISNULL filter means only a link whose VendorCode is blank gets filled; a link
            ' that already has a vendor code keeps it.
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update EntityToSupplier set VendorCode=@PARAM2, VendorDesc=@PARAM3, RelationType=@PARAM4
                where ISNULL(VendorCode,'')='' AND  SupplierID=@PARAM0 and EntityID=@PARAM1 and ID=@PARAM5",
                    supplierID, entityID, vendorCode, vendorDescription, relationType, result)
            Return result
        End If

        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("insert into EntityToSupplier (EntityID,EntityType,SupplierID,VendorCode,VendorDesc,RelationType) " &
                                                      "values(@PARAM0,'Comp',@PARAM1,@PARAM2,@PARAM3,@PARAM4" & ")", entityID, supplierID, vendorCode, vendorDescription, relationType)
        Return result
    End Function


    Protected Sub UpdateOperStatus(ByVal OperDetlID As Long, ByVal Flag As Boolean)
        Dim dsm As New RKbaseDSManager(LocalSqlHelper.Connection, LocalSqlHelper.Transaction)
        dsm.Init("Manufacturing", "OperDetail", New CommonCalcs)
        ' Sharing LocalSqlHelper keeps the load, save and posting on the caller's connection and
        ' transaction.
        dsm.DS.LocalSqlHelper = LocalSqlHelper


        If Flag Then
            Dim sql As String = "select sum(Qty) from ReceiptToRelease where OperationDetailID=@PARAM0 and isnull(Rejected,0)=0"
            ' Sums only accepted receipt quantities for this operation detail.
            Dim q As Integer = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, OperDetlID))
            Dim lotQty As Integer
            afFileLookUp("OperationDetail", lotQty, "RequiredQty", "ID", OperDetlID)
            'If received qty >= required qty of the operation detail, the operation detail is closed
            If Not q < lotQty Then
                dsm.LoadRecord(OperDetlID, True)
                dsm.DS.SafeSet("Close", "OperationDetail", "Status", 0)
                dsm.Save()
                CommonDAL.OperDetailPosting(dsm.DS, False, True)
            End If
        Else
            ' The False path always sets Started and posts, whatever quantity has been received.
            dsm.LoadRecord(OperDetlID, True)
            dsm.DS.SafeSet("Started", "OperationDetail", "Status", 0)
            dsm.Save()
            CommonDAL.OperDetailPosting(dsm.DS, False, False)
        End If

    End Sub


    'Adds lot
    Protected Function AddLot(ByVal r As DataRow, ByVal WarehouseMasterID As Integer, Optional ByVal LotNo As String = "") As Integer
        Dim dsLot As RKbaseDataSet
        Dim l As New Lot

        ' An empty LotNo asks CommonDAL for a default lot number.
        If LotNo = "" Then
            l.LotNo = CommonDAL.GetDefaultLotNo()
        Else
            l.LotNo = LotNo
        End If
        l.Closed = "0"
        l.Location = GetStr(r("Location"))
        l.WHMasterID = WarehouseMasterID
        l.EntityType = GetStr(r("EntityType"))
        l.EntityID = GetStr(r("EntityID"))
        ' A GetOTKStatus result of 0 marks the lot DONOTAPPR; any other result leaves Status as
        ' Nothing.
        l.Status = IIf(CommonDAL.GetOTKStatus(GetStr(r("EntityType")), GetStr(r("EntityID")), WarehouseMasterID) = 0, "DONOTAPPR", Nothing)
        ' Stores Nothing instead of 0 when the row has no MfgLotID.
        l.MfgLotID = IIf(GetLong(r("MfgLotID")) = 0, Nothing, GetLong(r("MfgLotID")))
        l.Quality = 0
        l.ContainerID = GetStr(r("ContainerID"))
        l.QtyPerContainer = GetDbl(r("QtyPerContainer"))
        dsLot = LotHelper.CreateLot(l, True)

        ' Returns 0 when the created dataset has no LotMaster row.
        Return dsLot.SafeGet("LotMaster", "LotMasterID", 0)
    End Function

    Protected Sub UpdateLotLocation(ByVal r As DataRow, ByVal ds As RKbaseDataSet)
        Dim dsLot As New Lot
        ' The lot is identified by the row's LotMasterID and gets the row's Location.
        dsLot.LotMasterID = ds.SafeGet("LotMasterID", r)
        dsLot.UpdateLocation(ds.SafeGet("Location", r))
    End Sub
    Protected Sub DeleteWHOper(ByVal WHID As Integer)
        Dim w As New WHOperation
        w.WHOperID = WHID
        w.DeleteOper()
    End Sub

    Protected Sub UpdateReceiptLot(ByVal r As DataRow, ByVal LotID As Integer)
        Dim sql As String
        sql = "UPDATE ReceiptToRelease SET LotMasterID=@PARAM0" &
             " WHERE ReceiptToReleaseID=@PARAM1"
        ' ExecuteScalar runs the UPDATE; its return value is ignored.
        LocalSqlHelper.ExecuteScalar(sql, LotID, GetInt(r("ReceiptToReleaseID")))
    End Sub


End Class
