Option Compare Text

Imports RKbaseCommon

Partial Public Class LorrobexCommon

    ''' <summary>
    ''' Posts a receipt (the host's receipt hook): a lot per group of accepted lines (type C
    ''' receipts group by entity and manufacturing lot, the others by supplier invoice line and
    ''' vendor lot), reusing a lot a line of the group already has; a receipt warehouse operation
    ''' per line; the receipt status of the purchase order releases; on type C receipts the
    ''' operation is closed when all is received, or set back to Started for rejected lines. Lines
    ''' removed from the receipt (<paramref name="tblDel"/>) lose their warehouse operation, or
    ''' their lot when no other line uses it. Then the supplier invoice (type I) and the purchase
    ''' requests are updated. Connection and Transaction must be set, as for ReceiptToSIPost.
    ''' </summary>
    Public Function ReceiptPosting(ByVal ds As RKbaseDataSet, ByVal tblDel As DataTable) As Boolean
        Dim receiptType As String = CommonRes.GetStr(ds.SafeGet("Receipt", "ReceiptType", 0))
        Dim warehouseMasterID As Integer = CommonRes.GetInt(ds.SafeGet("Receipt", "WarehouseMasterID", 0))
        Dim releases As DataTable = ds.Tables("ReceiptToRelease")
        Dim isSuccess As Boolean = True

        ' Lots and warehouse operations of the accepted lines, one pass per group.
        If warehouseMasterID <> 0 Then
            Dim groupKeyOf As Func(Of DataRow, String)
            If receiptType = "C" Then
                groupKeyOf = Function(r) CommonRes.GetStr(r("EntityID")) & "|" & CommonRes.GetStr(r("MfgLotID"))
            Else
                groupKeyOf = Function(r) CommonRes.GetStr(r("SupplierInvoiceDetailID")) & "|" & CommonRes.GetStr(r("VendorLotNo"))
            End If
            Dim groups As New Dictionary(Of String, List(Of DataRow))
            Dim order As New List(Of String)
            For Each r As DataRow In releases.Rows
                If r.RowState = DataRowState.Deleted OrElse CommonRes.GetBool(r("Rejected")) Then Continue For
                Dim key As String = groupKeyOf(r)
                If Not groups.ContainsKey(key) Then
                    groups.Add(key, New List(Of DataRow))
                    order.Add(key)
                End If
                groups(key).Add(r)
            Next
            For Each key As String In order
                Dim rows As List(Of DataRow) = groups(key)
                Dim lotID As Integer = rows.Select(Function(r) CommonRes.GetInt(r("LotMasterID"))).DefaultIfEmpty(0).Max()
                If lotID = 0 Then
                    lotID = AddLot(rows(0), warehouseMasterID)
                Else
                    Dim withLot As DataRow = rows.First(Function(r) CommonRes.GetInt(r("LotMasterID")) = lotID)
                    UpdateLotLocation(withLot, ds)
                End If
                For Each r As DataRow In rows
                    ManageWHOper(r, lotID, ds)
                    UpdateReceiptLot(r, lotID)
                    ds.SafeSet(lotID, "LotMasterID", r)
                Next
            Next
        End If

        ' Statuses of the lines still on the receipt.
        For Each r As DataRow In releases.Rows
            If r.RowState = DataRowState.Deleted Then Continue For
            If CommonRes.GetStr(r("POReleaseID")) <> String.Empty Then CommonDAL.UpdatePORecvStatus(CommonRes.GetStr(r("POReleaseID")))
            If receiptType = "C" AndAlso CommonRes.GetLong(r("OperationDetailID")) <> 0 Then
                UpdateOperStatus(CommonRes.GetLong(r("OperationDetailID")), Not CommonRes.GetBool(r("Rejected")))
            End If
        Next

        ' Lines removed from the receipt.
        If tblDel IsNot Nothing Then
            For Each r As DataRow In tblDel.Rows
                If CommonRes.GetStr(r("POReleaseID")) <> String.Empty Then CommonDAL.UpdatePORecvStatus(CommonRes.GetStr(r("POReleaseID")))
                Dim lotID As Integer = CommonRes.GetInt(r("LotMasterID"))
                If lotID <> 0 Then
                    Dim stillUsed As Integer = releases.Rows.Cast(Of DataRow)().Count(Function(x) x.RowState <> DataRowState.Deleted AndAlso
                        Not CommonRes.GetBool(x("Rejected")) AndAlso CommonRes.GetInt(x("LotMasterID")) = lotID)
                    If stillUsed > 0 Then
                        Dim operID As Integer = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(
                            "SELECT WarehouseOperationID FROM WarehouseOperations WHERE (OperationCode='Receipt' OR OperationCode='InProcRecv') AND SourceID=@PARAM0",
                            CommonRes.GetInt(r("ReceiptToReleaseID"))))
                        If operID > 0 Then DeleteWHOper(operID)
                    Else
                        Dim l As New Lot(lotID)
                        l.DeleteLot()
                    End If
                    If receiptType = "C" AndAlso CommonRes.GetLong(r("OperationDetailID")) <> 0 Then
                        UpdateOperStatus(CommonRes.GetLong(r("OperationDetailID")), False)
                    End If
                End If
                If receiptType = "I" AndAlso CommonRes.GetInt(r("SupplierInvoiceDetailID")) <> 0 Then
                    CommonDAL.UpdateSIRecvStatusDetl(CommonRes.GetInt(r("SupplierInvoiceDetailID")))
                End If
            Next
        End If

        If receiptType = "I" Then isSuccess = ReceiptToSIPost(ds)
        isSuccess = isSuccess And ReceiptToPORequestPost(ds)
        Return isSuccess
    End Function

End Class
