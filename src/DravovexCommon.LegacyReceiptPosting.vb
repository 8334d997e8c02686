' Posts a receipt held in an RKbaseDataSet: it links lines to supplier codes, groups accepted
' lines into warehouse lots and refreshes the statuses of purchase orders, operations and supplier
' invoices. The first loop collects grouping keys for each accepted line into parallel lists. A
' branch chosen by ReceiptType then assigns lot IDs through AddLot, UpdateLotLocation,
' ManageWHOper and UpdateReceiptLot. Later loops handle statuses for current lines and for the
' deleted lines in tblDel. The result combines the supplier-invoice and PO-request postings.
' Option Compare Text makes literal comparisons such as ReceiptType = "c" or "mats"
' case-insensitive.
Option Compare Text

Imports RKbaseCommon.RKbaseDAL
Imports RKbaseCommon.RKbaseDSManager
Imports CustCommon.CommonDAL
Imports System.ServiceModel
Imports RKbaseCommon
Imports RKbaseCommon.ContextSten

Imports RKbaseCommon.SystemEnum
Imports RKbaseCommon.MSSqlHelper
Imports System.ServiceModel.Description
Imports System.Security.Cryptography
Imports CsvHelper
Imports RKbaseCommon.RKbaseCommonDAL
Imports RenciSshNetSample
Imports FiscDev
Imports System.Windows.Forms
Imports TimePeriodLib

Partial Public Class DravovexCommon
    Inherits AlrenorCommon
    ''' <summary>
    ''' Returns False if ReceiptToPORequestPost fails, or if ReceiptToSIPost fails for type "I";
    ''' otherwise True. tblDel must carry the columns read from deleted lines (POReleaseID,
    ''' LotMasterID, Qty, ReceiptToReleaseID, MfgLotID, OperationDetailID, SupplierInvoiceDetailID).
    ''' </summary>
    Public Function ReceiptPosting_Old(ds As RKbaseDataSet, tblDel As DataTable) As Boolean


        Dim dr As DataRow, drDel As DataRow
        Dim ReceiptPostingSuccess As Boolean = True

        Dim LotID As Integer
        Dim strSQLQuery As String
        Dim EntityToSupplierID As Integer
        Dim VendorCode As String
        Dim VendorDesc As String
        Dim dsManager As New RKbaseDSManager(Connection, Transaction)
        Dim drsLotNrs() As DataRow
        Dim quality As New List(Of Integer), EntityRel As New List(Of String)
        Dim j As Integer
        '21.09.2020 - поиск партии внутри отгрузки - по EntityId + Quality + (ReferenceID | MfgLotID | LotMasterID)
        Dim rel As New List(Of ArrayList) 'EntityId Quality EntityRel
        ' The column that decides which lot a line belongs to depends on the receipt type; for any
        ' other type it stays Nothing.
        Dim ReferenceFldName As String
        If ds.SafeGet("Receipt", "ReceiptType", 0) = "C" Then
            ReferenceFldName = "MfgLotID" 'or MfgLotID or LotMasterID 
        ElseIf CommonRes.InList(ds.SafeGet("Receipt", "ReceiptType", 0), {"I", "T", "D"}) Then
            ReferenceFldName = "VendorLotNo"
        ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "M" Then
            ReferenceFldName = "MfgLotID" 'or MfgLotID or LotMasterID 
        ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "B" Then
            ReferenceFldName = "LotMasterID" 'or MfgLotID or LotMasterID 
        End If


        For Each dr In ds.Tables("ReceiptToRelease").Rows
            ' Deleted and rejected lines get no lot and no supplier link.
            If dr.RowState <> DataRowState.Deleted AndAlso Not CommonRes.GetBool(dr("Rejected")) Then
                quality.Add(ds.SafeGet("SupplierInvoiceDetailID", dr))
                ' An empty Quality counts as 1, which matches the isnull(Quality,1) filters used
                ' later.
                rel.Add(New ArrayList({ds.SafeGet("EntityID", dr), IIf(ds.SafeGet("Quality", dr) = Nothing, 1, CommonRes.GetInt(dr("Quality"))), CommonRes.GetStr(dr("EntityType"))}))
                ' Quotes are doubled because this value is later embedded in DataTable.Select and
                ' Compute filter strings.
                EntityRel.Add(CommonRes.GetStr(ds.SafeGet(ReferenceFldName, dr)).Replace("'", "''"))
                ' Supplier codes are linked only for type "I" receipts, and only when the
                ' DoNotUseEntityToSupplier setting is off.
                If Not CommonRes.SettingBool("DoNotUseEntityToSupplier") Then
                    If ds.SafeGet("Receipt", "ReceiptType", 0) = "I" Then

                        ' A blank vendor code falls back to the EntityID, and a blank description
                        ' falls back to EntityDesc.
                        VendorCode = IIf(CommonRes.GetStr(dr("VendorCode")) <> Nothing, CommonRes.GetStr(dr("VendorCode")), CommonRes.GetStr(dr("EntityID")))
                        VendorDesc = IIf(CommonRes.GetStr(dr("VendorDesc")) <> Nothing, CommonRes.GetStr(dr("VendorDesc")), CommonRes.GetStr(dr("EntityDesc")))

                        ' A supplier code row is inserted only when none exists for this entity,
                        ' supplier and code. Otherwise the line is linked to the existing row.
                        EntityToSupplierID = CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar("select id from EntityToSupplier where EntityID=@PARAM0 and SupplierID=@PARAM1 and VendorCode=@PARAM2", dr("EntityID"), ds.SafeGet("Receipt", "SupplierID", 0), VendorCode))
                        If EntityToSupplierID <= 0 Then
                            ' The new ID comes from the table counter under the helper's
                            ' connection and transaction, and the row is always typed 'Comp'.
                            EntityToSupplierID = CommonRes.GetTableCounter("EntityToSupplier", GlobalMSSqlHelper.Connection, GlobalMSSqlHelper.Transaction)
                            GlobalMSSqlHelper.ExecuteNonQuery("insert into EntityToSupplier (ID,EntityID,EntityType,SupplierID,VendorCode,VendorDesc) values(@PARAM0,@PARAM1,'Comp',@PARAM2,@PARAM3,@PARAM4)", EntityToSupplierID, dr("EntityID"), ds.SafeGet("Receipt", "SupplierID", 0), VendorCode, VendorDesc)
                        End If
                        GlobalMSSqlHelper.ExecuteNonQuery("update ReceiptToRelease set EntityToSupplierID=@PARAM1 where ReceiptToReleaseID=@PARAM0", dr("ReceiptToReleaseID"), EntityToSupplierID)
                    End If
                End If

            End If
        Next
        ' Lots are built only when the receipt has lines and a nonzero WarehouseMasterID.
        If (CommonRes.InList(ds.SafeGet("Receipt", "ReceiptType", 0), {"C", "T", "B", "D"}) And ds.Tables("ReceiptToRelease").Rows.Count > 0) And ds.SafeGet("Receipt", "WarehouseMasterID", 0) <> 0 Then
            For j = 0 To rel.Count - 1
                ' Lines of type "Mats" are not lotted here.
                If rel(j)(2) = "Mats" Then
                    Continue For
                End If
                ' This selects every accepted line that shares the entity, reference value and
                ' quality of line j; these lines form one lot.
                drsLotNrs = ds.Tables("ReceiptToRelease").Select("EntityID='" & CommonRes.GetStr(rel(j)(0)).Replace("'", "''") & "' and isnull(" & ReferenceFldName & ",'')='" & EntityRel(j) & "' and isnull(Rejected,0)=0 and isnull(Quality,1)=" & rel(j)(1))
                ' This is the largest LotMasterID already set within the group, or 0. If two lines
                ' share a group, pass j=0 creates the lot and writes it into both lines, so pass
                ' j=1 finds that ID and only updates the location instead of creating a second
                ' lot.
                LotID = CommonRes.GetInt(ds.Tables("ReceiptToRelease").Compute("max(LotMasterID)", "EntityID='" & CommonRes.GetStr(rel(j)(0)).Replace("'", "''") & "' and isnull(" & ReferenceFldName & ",'')='" & EntityRel(j) & "' and not isnull(LotMasterID,0)=0 and isnull(Rejected,0)=0 
                        and isnull(Quality,1)=" & rel(j)(1)))
                If LotID = 0 Then
                    ' A new lot takes its LotNo and Quality from the first line of the group.
                    LotID = AddLot(drsLotNrs(0), ds.SafeGet("Receipt", "WarehouseMasterID", 0), CommonRes.GetStr(drsLotNrs(0)("LotNo")), CommonRes.GetInt(drsLotNrs(0)("Quality")))
                Else
                    UpdateLotLocation(drsLotNrs(0), ds)
                End If
                For Each dr In drsLotNrs

                    ' For each line of the group, this records the warehouse operation, updates
                    ' the receipt line, and writes LotID back into the dataset so that later
                    ' passes see it.
                    ManageWHOper(dr, LotID, ds)
                    UpdateReceiptLot(dr, LotID)
                    ds.SafeSet(LotID, "LotMasterID", dr)
                Next
            Next
        ElseIf (ds.SafeGet("Receipt", "ReceiptType", 0) = "I" And ds.Tables("ReceiptToRelease").Rows.Count > 0) And ds.SafeGet("Receipt", "WarehouseMasterID", 0) <> 0 Then

            ' Type "I" follows the same grouping as the branch above.
            For j = 0 To rel.Count - 1
                If rel(j)(2) = "Mats" Then
                    Continue For
                End If
                drsLotNrs = ds.Tables("ReceiptToRelease").Select("EntityID='" & CommonRes.GetStr(rel(j)(0)).Replace("'", "''") & "' and isnull(" & ReferenceFldName & ",'')='" & EntityRel(j) & "' and isnull(Rejected,0)=0 and isnull(Quality,1)=" & rel(j)(1))
                LotID = CommonRes.GetInt(ds.Tables("ReceiptToRelease").Compute("max(LotMasterID)", "EntityID='" & CommonRes.GetStr(rel(j)(0)).Replace("'", "''") & "' and isnull(" & ReferenceFldName & ",'')='" & EntityRel(j) & "' and not isnull(LotMasterID,0)=0 and isnull(Rejected,0)=0 
                        and isnull(Quality,1)=" & rel(j)(1)))
                If LotID = 0 Then
                    LotID = AddLot(drsLotNrs(0), ds.SafeGet("Receipt", "WarehouseMasterID", 0), CommonRes.GetStr(drsLotNrs(0)("LotNo")), CommonRes.GetInt(drsLotNrs(0)("Quality")))
                Else
                    UpdateLotLocation(drsLotNrs(0), ds)
                End If

                For Each dr In drsLotNrs

                    ManageWHOper(dr, LotID, ds)
                    UpdateReceiptLot(dr, LotID)
                    ds.SafeSet(LotID, "LotMasterID", dr)
                Next
            Next

        ElseIf (ds.SafeGet("Receipt", "ReceiptType", 0) = "M" And ds.Tables("ReceiptToRelease").Rows.Count > 0) And ds.SafeGet("Receipt", "WarehouseMasterID", 0) <> 0 Then
            For j = 0 To rel.Count - 1
                If rel(j)(2) = "Mats" Then
                    Continue For
                End If
                drsLotNrs = ds.Tables("ReceiptToRelease").Select("EntityID='" & CommonRes.GetStr(rel(j)(0)).Replace("'", "''") & "' and isnull(" & ReferenceFldName & ",'')='" & EntityRel(j) & "' and isnull(Rejected,0)=0 
                         and isnull(Quality,1)=" & rel(j)(1))
                ' Type "M" looks up an existing lot in the database by LotNo, warehouse and
                ' entity, not in the dataset, and does not update the lot location.
                LotID = GlobalMSSqlHelper.ExecuteScalar("select LotMasterID from LotMaster where LotNo=@PARAM0 and WarehouseMasterID=@PARAM1 and EntityID=@PARAM2", drsLotNrs(0)("LotNo"), ds.SafeGet("Receipt", "WarehouseMasterID", 0), rel(j)(0))

                If LotID = 0 Then
                    LotID = AddLot(drsLotNrs(0), ds.SafeGet("Receipt", "WarehouseMasterID", 0), CommonRes.GetStr(drsLotNrs(0)("LotNo")), CommonRes.GetInt(drsLotNrs(0)("Quality")))
                End If
                For Each dr In drsLotNrs

                    ManageWHOper(dr, LotID, ds)
                    UpdateReceiptLot(dr, LotID)
                    ds.SafeSet(LotID, "LotMasterID", dr)
                Next
            Next
        End If
        ' Every line with a POReleaseID has its PO receiving status recalculated.
        For Each dr In ds.Tables("ReceiptToRelease").Rows
            If ds.SafeGet("POReleaseID", dr) <> Nothing Then CommonDAL.UpdatePORecvStatus(ds.SafeGet("POReleaseID", dr))

            ' For accepted type "I" lines with no MfgLotID whose entity is not "Comp", the
            ' receipt's supplier becomes the entity's default supplier.
            If dr.RowState <> DataRowState.Deleted AndAlso CommonRes.GetLong(dr("MfgLotID")) = Nothing _
                AndAlso ds.SafeGet("Receipt", "ReceiptType", 0) = "I" _
                AndAlso CommonRes.GetStr(dr("EntityType")) <> "Comp" AndAlso Not CommonRes.GetBool(dr("Rejected")) Then
                CommonDAL.SetEntityDefSuppl(CommonRes.GetStr(dr("EntityType")), CommonRes.GetStr(dr("EntityID")), ds.SafeGet("Receipt", "SupplierID", 0))
            End If
            ' For type "C", the linked operation is marked True when the line is accepted and
            ' False when it is rejected.
            If ds.SafeGet("Receipt", "ReceiptType", 0) = "C" AndAlso ds.SafeGet("OperationDetailID", dr) <> Nothing AndAlso Not CommonRes.GetBool(dr("Rejected")) Then
                UpdateOperStatus(ds.SafeGet("OperationDetailID", dr), True)
            ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "C" And ds.SafeGet("OperationDetailID", dr) <> Nothing Then
                UpdateOperStatus(ds.SafeGet("OperationDetailID", dr), False)
            End If
        Next
        For Each drDel In tblDel.Rows
            ' strSQLQuery is reused here to hold the deleted line's POReleaseID.
            strSQLQuery = CommonRes.GetStr(drDel("POReleaseID"))
            If strSQLQuery <> Nothing Then CommonDAL.UpdatePORecvStatus(strSQLQuery)
        Next


        'если это удалился ReceiptToRelease , то удаляем лот

        For Each drDel In tblDel.Rows

            If CommonRes.GetInt(drDel("LotMasterID")) <> Nothing Then
                LotID = CommonRes.GetInt(drDel("LotMasterID"))
                Dim Lot As New Lot(LotID)

                ' This counts the accepted lines that still point to the lot. If none are left and
                ' the deleted line had a positive Qty, the whole lot is removed. Otherwise only
                ' the warehouse operation for that line is deleted ('Receipt' for type "I",
                ' 'InProcRecv' for other types) and the lot status is recalculated.
                Dim LotCount As Integer = CommonRes.GetInt(ds.Tables("ReceiptToRelease").Compute("count(ReceiptToReleaseID)", "isnull(Rejected,0)=0 and LotMasterID=" & LotID))
                If LotCount <= 0 AndAlso CommonRes.GetDbl(drDel("Qty")) > 0 Then
                    Lot.DeleteLot()
                Else
                    Dim delStr As String
                    If ds.SafeGet("Receipt", "ReceiptType", 0) = "I" Then
                        delStr = "DELETE FROM WarehouseOperations WHERE OperationCode='Receipt' and SourceID=@PARAM0 and LotMasterID=@PARAM1"
                    Else
                        delStr = "DELETE FROM WarehouseOperations WHERE OperationCode='InProcRecv' and SourceID=@PARAM0 and LotMasterID=@PARAM1"
                    End If
                    GlobalMSSqlHelper.ExecuteNonQuery(delStr, CommonRes.GetInt(drDel("ReceiptToReleaseID")), LotID)
                    Lot.UpdateStatus()
                End If
                ' Deleting a type "C" line that has an MfgLotID resets its operation to False.
                If CommonRes.GetLong(drDel("MfgLotID")) <> Nothing And ds.SafeGet("Receipt", "ReceiptType", 0) = "C" Then UpdateOperStatus(CommonRes.GetLong(drDel("OperationDetailID")), False)

            End If
        Next


        ' For type "I", supplier-invoice detail statuses are refreshed for the deleted lines
        ' before the invoice posting runs.
        If ds.SafeGet("Receipt", "ReceiptType", 0) = "I" Then
            For Each drDel In tblDel.Rows
                Dim SupplierInvoiceDetailID As Integer
                SupplierInvoiceDetailID = CommonRes.GetInt(drDel("SupplierInvoiceDetailID"))
                If SupplierInvoiceDetailID <> 0 Then CommonDAL.UpdateSIRecvStatusDetl(SupplierInvoiceDetailID)
            Next
            ReceiptPostingSuccess = ReceiptToSIPost(ds)
        ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "C" AndAlso (ds.SafeGet("Receipt", "SupplierInvoiceID", 0) <> Nothing) Then
            ' A type "C" receipt with a supplier invoice marks that invoice as received with
            ' CLOSEUSR.
            GlobalMSSqlHelper.ExecuteNonQuery("UPDATE SupplierInvoiceMaster SET ReceivedStatus='CLOSEUSR'  WHERE SupplierInvoiceID=@PARAM0", ds.SafeGet("Receipt", "SupplierInvoiceID", 0))
        End If
        ' And is used instead of AndAlso, so the PO-request posting still runs when the invoice
        ' posting has failed.
        ReceiptPostingSuccess = ReceiptPostingSuccess And ReceiptToPORequestPost(ds)
        Return ReceiptPostingSuccess
    End Function
End Class
