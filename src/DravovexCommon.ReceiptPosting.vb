Option Compare Text

Imports RKbaseCommon
Imports RKbaseCommon.MSSqlHelper
Imports RKbaseCommon.CommonRes
Imports System.Math
Imports RKbaseControlLib
Imports System.Windows.Forms
Imports CsvHelper
Imports Renci.SshNet
Imports System.ServiceModel
Imports Itenso.TimePeriod
Imports System.Drawing.Printing

Partial Public Class DravovexCommon : Inherits AlrenorCommon


#Region "10 New. Receipt"

    ''' <summary>
    ''' tblDel holds the removed ReceiptToRelease rows; they are read for POReleaseID, LotMasterID,
    ''' Qty, MfgLotID and invoice detail IDs to reverse their effects after the live rows are
    ''' posted.
    ''' </summary>
    Public Function ReceiptPosting(ByVal ds As RKbaseDataSet, ByVal tblDel As DataTable) As Boolean
        Dim rowRecTORel, rowDel As DataRow
        Dim isLotMasterID As Boolean = True
        Dim idLot As Integer
        Dim lot As Lot
        Dim idSupplier As String
        Dim i As Integer
        Dim dPlan As DateTime
        Dim VendorCode As String
        Dim VendorDesc As String
        Dim idSupplierInvoiceMaster As Integer
        Dim OperationCode As String
        ' Rows sharing a key land in one list, and each list later receives a single lot.
        Dim lotMasterDataDict As New Dictionary(Of Tuple(Of String, Integer, Object), List(Of DataRow))
        Dim ReceiptType As String = Nothing
        Dim key As Tuple(Of String, Integer, Object)

        ' ReceiptType names the row column used as the key's third part: C and M use MfgLotID, I,
        ' T and D use VendorLotNo, and B uses LotMasterID.
        If InList(ds.SafeGet("Receipt", "ReceiptType", 0), "C", "M") Then
            ReceiptType = "MfgLotID"
        ElseIf InList(ds.SafeGet("Receipt", "ReceiptType", 0), "I", "T", "D") Then
            ReceiptType = "VendorLotNo"
        ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "B" Then
            ReceiptType = "LotMasterID"
        End If

        For Each rowRecTORel In ds.Tables("ReceiptToRelease").Rows
            ' Only non-deleted, non-rejected rows whose EntityType is not "Mats" are grouped.
            If rowRecTORel.RowState <> DataRowState.Deleted _
                AndAlso Not GetBool(rowRecTORel("Rejected")) _
                AndAlso GetStr(rowRecTORel("EntityType")) <> "Mats" Then
                ' Quality defaults to 1 when the row has none. For example, two rows for entity
                ' A100 with no quality and VendorLotNo V7 both get key (A100, 1, V7) and share a
                ' lot.
                key = New Tuple(Of String, Integer, Object)(GetStr(rowRecTORel("EntityID")), IIf(ds.SafeGet("Quality", rowRecTORel) = Nothing, 1, GetInt(rowRecTORel("Quality"))), ds.SafeGet(ReceiptType, rowRecTORel))
                If lotMasterDataDict.ContainsKey(key) Then
                    lotMasterDataDict(key).Add(rowRecTORel)
                Else
                    lotMasterDataDict.Add(key, New List(Of DataRow) From {rowRecTORel})
                End If
                If Not SettingBool("DoNotUseEntityToSupplier") Then
                    If ds.SafeGet("Receipt", "ReceiptType", 0) = "I" Then
                        VendorCode = IIf(GetStr(rowRecTORel("VendorCode")) <> Nothing, GetStr(rowRecTORel("VendorCode")), GetStr(rowRecTORel("EntityID")))
                        VendorDesc = IIf(GetStr(rowRecTORel("VendorDesc")) <> Nothing, GetStr(rowRecTORel("VendorDesc")), GetStr(rowRecTORel("EntityDesc")))
                        i = GetInt(GlobalMSSqlHelper.ExecuteScalar("select id from EntityToSupplier where EntityID=@PARAM0 and SupplierID=@PARAM1 and VendorCode=@PARAM2",
                                   rowRecTORel("EntityID"), ds.SafeGet("Receipt", "SupplierID", 0), VendorCode))
                        ' When no record matches, a new ID from the table counter is inserted with
                        ' EntityType 'Comp'.
                        If i <= 0 Then
                            i = GetTableCounter("EntityToSupplier", GlobalMSSqlHelper.Connection, GlobalMSSqlHelper.Transaction)
                            LocalSqlHelper.ExecuteNonQuery("insert into EntityToSupplier (ID,EntityID,EntityType,SupplierID,VendorCode,VendorDesc) values(@PARAM0,@PARAM1,'Comp',@PARAM2,@PARAM3,@PARAM4)",
                                        i, rowRecTORel("EntityID"), ds.SafeGet("Receipt", "SupplierID", 0), VendorCode, VendorDesc)
                        End If
                        ' The release row is pointed at the matched or newly created record.
                        LocalSqlHelper.ExecuteNonQuery("update ReceiptToRelease set EntityToSupplierID=@PARAM1 where ReceiptToReleaseID=@PARAM0", rowRecTORel("ReceiptToReleaseID"), i)
                    End If
                End If
            End If
        Next

        If InList(ds.SafeGet("Receipt", "ReceiptType", 0), "I", "C", "T", "D", "M") AndAlso ds.SafeGet("Receipt", "WarehouseMasterID", 0) <> 0 Then
            For Each key In lotMasterDataDict.Keys
                ' The group's first row decides the lot. A zero LotMasterID creates a lot from
                ' that row's LotNo and Quality; otherwise its existing lot is reused for the whole
                ' group.
                If GetInt(lotMasterDataDict(key)(0)("LotMasterID")) = 0 Then
                    idLot = AddLot(lotMasterDataDict(key)(0), ds.SafeGet("Receipt", "WarehouseMasterID", 0), GetStr(lotMasterDataDict(key)(0)("LotNo")), GetInt(lotMasterDataDict(key)(0)("Quality")))
                Else
                    idLot = lotMasterDataDict(key)(0)("LotMasterID")
                End If
                For Each rowRecTORel In lotMasterDataDict(key)
                    ' The warehouse operation is written first, then the receipt lot link. Setting
                    ' LotMasterID in the dataset lets the count further down find the row by lot.
                    ManageWHOper(rowRecTORel, idLot, ds)
                    UpdateReceiptLot(rowRecTORel, idLot)
                    ds.SafeSet(idLot, "LotMasterID", rowRecTORel)
                Next
            Next
        ElseIf InList(ds.SafeGet("Receipt", "ReceiptType", 0), "B") AndAlso ds.SafeGet("Receipt", "WarehouseMasterID", 0) <> 0 Then
            For Each key In lotMasterDataDict.Keys
                ' For type B the key already carries the row's LotMasterID, so a zero value means
                ' the group has no lot yet.
                idLot = key.Item3
                If idLot = 0 Then
                    idLot = AddLot(lotMasterDataDict(key)(0), ds.SafeGet("Receipt", "WarehouseMasterID", 0), GetStr(lotMasterDataDict(key)(0)("LotNo")), GetInt(lotMasterDataDict(key)(0)("Quality")))
                End If
                For Each rowRecTORel In lotMasterDataDict(key)
                    ' Negative quantities are dated at the later of the lot's earliest positive
                    ' warehouse operation and the receipt date. For example, a lot first received
                    ' on the 5th with a receipt dated the 3rd books the outflow on the 5th. A lot
                    ' with no positive operation throws.
                    If GetDbl(rowRecTORel("Qty")) < 0 Then
                        dPlan = GetDate(LocalSqlHelper.ExecuteScalar("select min(Date) from WarehouseOperations where LotMasterID=@PARAM0 
                                                                            and SignQty>0", idLot))
                        If dPlan <> Nothing Then
                            ManageWHOper(rowRecTORel, idLot, ds, If(dPlan > ds.SafeGet("Receipt", "Date", 0), dPlan, ds.SafeGet("Receipt", "Date", 0)))
                        Else
                            Throw New Exception("Invalid LotMasterID for negative balance operation!")
                        End If
                    Else
                        ManageWHOper(rowRecTORel, idLot, ds)
                    End If

                    UpdateReceiptLot(rowRecTORel, idLot)
                    ds.SafeSet(idLot, "LotMasterID", rowRecTORel)
                Next
            Next
        End If

        ' Every row's PO release receive status is refreshed here, rejected or not.
        For Each rowRecTORel In ds.Tables("ReceiptToRelease").Rows
            If ds.SafeGet("POReleaseID", rowRecTORel) <> Nothing Then
                CommonDAL.UpdatePORecvStatus(LocalSqlHelper, ds.SafeGet("POReleaseID", rowRecTORel))
            End If

            ' For type C, accepted rows mark their operation detail done (True), while rejected
            ' rows reset it (False).
            If ds.SafeGet("Receipt", "ReceiptType", 0) = "C" AndAlso ds.SafeGet("OperationDetailID", rowRecTORel) <> Nothing AndAlso Not GetBool(rowRecTORel("Rejected")) Then
                UpdateOperStatus(ds.SafeGet("OperationDetailID", rowRecTORel), True)
            ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "C" And ds.SafeGet("OperationDetailID", rowRecTORel) <> Nothing Then
                UpdateOperStatus(ds.SafeGet("OperationDetailID", rowRecTORel), False)
            End If
        Next

        ' PO releases of deleted rows are refreshed as well.
        For Each rowDel In tblDel.Rows
            idSupplier = GetStr(rowDel("POReleaseID"))
            If idSupplier <> Nothing Then
                CommonDAL.UpdatePORecvStatus(LocalSqlHelper, idSupplier)
            End If
        Next

        For Each rowDel In tblDel.Rows
            If GetInt(rowDel("LotMasterID")) <> 0 Then
                idLot = GetInt(rowDel("LotMasterID"))
                lot = New Lot(idLot)
                ' This counts the remaining non-rejected rows still on the deleted row's lot.
                Dim count As Integer = GetInt(ds.Tables("ReceiptToRelease").Compute("count(ReceiptToReleaseID)", "isnull(Rejected,0)=0 and LotMasterID=" & idLot))
                ' The lot is removed only when no rows remain and the deleted quantity was
                ' positive. Otherwise only that row's warehouse operation is deleted ('Receipt'
                ' for type I, 'InProcRecv' otherwise), and the lot status is recomputed.
                If count <= 0 AndAlso GetDbl(rowDel("Qty")) > 0 Then
                    lot.DeleteLot()
                Else
                    If ds.SafeGet("Receipt", "ReceiptType", 0) = "I" Then
                        OperationCode = "DELETE FROM WarehouseOperations WHERE OperationCode='Receipt' and SourceID=@PARAM0 and LotMasterID=@PARAM1"
                    Else
                        OperationCode = "DELETE FROM WarehouseOperations WHERE OperationCode='InProcRecv' and SourceID=@PARAM0 and LotMasterID=@PARAM1"
                    End If
                    GlobalMSSqlHelper.ExecuteNonQuery(OperationCode, GetInt(rowDel("ReceiptToReleaseID")), idLot)
                    lot.UpdateStatus()
                End If

                ' For type C, deleting a manufactured-lot row reopens its operation detail.
                If GetLong(rowDel("MfgLotID")) <> 0 And ds.SafeGet("Receipt", "ReceiptType", 0) = "C" Then
                    UpdateOperStatus(GetLong(rowDel("OperationDetailID")), False)
                End If
            End If
        Next
        ' For type I, the supplier invoice detail statuses of deleted rows are refreshed before
        ' ReceiptToSIPost supplies the first part of the result.
        If ds.SafeGet("Receipt", "ReceiptType", 0) = "I" Then

            For Each rowDel In tblDel.Rows
                idSupplierInvoiceMaster = GetInt(rowDel("SupplierInvoiceDetailID"))
                If idSupplierInvoiceMaster <> 0 Then
                    CommonDAL.UpdateSIRecvStatusDetl(idSupplierInvoiceMaster)
                End If
            Next
            isLotMasterID = ReceiptToSIPost(ds)
        ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "C" AndAlso ds.SafeGet("Receipt", "SupplierInvoiceID", 0) <> Nothing Then
            GlobalMSSqlHelper.ExecuteNonQuery("UPDATE SupplierInvoiceMaster SET ReceivedStatus='CLOSEUSR'  WHERE SupplierInvoiceID=@PARAM0", ds.SafeGet("Receipt", "SupplierInvoiceID", 0))
        End If
        ' Plain And evaluates both sides, so ReceiptToPORequestPost runs even when the invoice
        ' posting returned False.
        isLotMasterID = isLotMasterID And ReceiptToPORequestPost(ds)
        Return isLotMasterID
    End Function

#End Region




End Class
