' Posts receipts, production containers and warehouse requests as lot-level warehouse operations.
' It also builds supplier invoices, checks sales lines and produces price reports. ReceiptPosting
' groups the receipt's release rows by entity, quality and lot identifier, finds or creates one
' LotMaster per group, records the operations, and then refreshes purchase-order, operation and
' supplier-invoice statuses. Container posting first deletes a container's earlier ManufacUsed
' operations and consumes materials lot by lot. For end-of-route positions it then replaces the
' Manufac output operations with new ones in found or newly created lots. WHRequestPost draws
' quantities from lots ordered by sales-order match and a configured priority, and for transfers
' opens a copy lot in the target warehouse. Option Compare Text makes every string = and <>
' comparison below case-insensitive.
Option Compare Text
Imports CustCommon.AlrenorCommon
Imports RKbaseCommon
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.CustomFieldsClass
Imports RKbaseCommon.MSSqlHelper
Imports CustCommon.CommonDAL
Partial Public Class RenlalorCommon
    Inherits AlrenorCommon

    ''' <summary>
    ''' Builds or rebuilds a closed supplier invoice of type C that mirrors a receipt, saves it,
    ''' links the receipt and its release rows back to it, and returns the saved SupplierInvoiceID.
    ''' A supplied manager keeps its master row and gets its detail lines rebuilt. Without one, a
    ''' fresh manager is opened on the shared connection and transaction, so the save joins whatever
    ''' transaction the caller has open.
    ''' </summary>
    Public Shared Function CreateSupplInvFromReceipt(dsReceipt As RKbaseDataSet, mgSupplInv As RKbaseDSManager, Optional companyID As Integer = 1) As Integer

        If mgSupplInv Is Nothing Then
            mgSupplInv = New RKbaseDSManager(GlobalMSSqlHelper.Connection, GlobalMSSqlHelper.Transaction)
            mgSupplInv.Init("Purchasing", "SupplierInvoice", New CommonCalcs())
            ' The record is loaded and a new row is added before any SafeSet call, because every
            ' write below targets master row index 0.
            mgSupplInv.LoadRecord(0, True)
            mgSupplInv.AddNew(False)
        Else
            ' Existing detail lines are only marked deleted here, so Save removes them in the
            ' database while the new lines are appended after them.
            For Each drDet As DataRow In mgSupplInv.DS.Tables("SupplierInvoiceDetail").Rows
                drDet.Delete()
            Next
        End If

        Dim drInvoiceDetail As DataRow
        ' This is the fallback invoice number: the supplier's highest existing C-type invoice
        ' number, plus one below. For example, a supplier whose largest C invoice is 41 gets 42.
        Dim invNo As Integer = GetInt(GlobalMSSqlHelper.ExecuteScalar("select max(SupplierInvoiceNo) from SupplierInvoiceMaster 
            where SupplierID=@PARAM0 and InvoiceType='C'", dsReceipt.SafeGet("Receipt", "SupplierID", 0)))

        ' A receipt tied to a scale note reuses the scale-note ID as the invoice number, and the
        ' max+1 sequence is skipped.
        If dsReceipt.SafeGet("Receipt", "ScaleNoteID", 0) <> Nothing Then
            mgSupplInv.DS.SafeSet(dsReceipt.SafeGet("Receipt", "ScaleNoteID", 0), "SupplierInvoiceMaster", "SupplierInvoiceNo", 0)
        Else
            mgSupplInv.DS.SafeSet(invNo + 1, "SupplierInvoiceMaster", "SupplierInvoiceNo", 0)
        End If
        mgSupplInv.DS.SafeSet(companyID, "SupplierInvoiceMaster", "CompanyID", 0)
        mgSupplInv.DS.SafeSet("C", "SupplierInvoiceMaster", "InvoiceType", 0)
        ' The receipt date serves as both the invoice date and the received date. DateReceived is
        ' written again further down with the same value.
        mgSupplInv.DS.SafeSet(dsReceipt.SafeGet("Receipt", "Date", 0), "SupplierInvoiceMaster", "InvoiceDate", 0)
        mgSupplInv.DS.SafeSet(dsReceipt.SafeGet("Receipt", "Date", 0), "SupplierInvoiceMaster", "DateReceived", 0)
        mgSupplInv.DS.SafeSet(dsReceipt.SafeGet("Receipt", "SupplierID", 0), "SupplierInvoiceMaster", "SupplierID", 0)

        ' Terms default to "30" only when the manager does not already carry a terms code, so a
        ' rebuilt invoice keeps its existing terms.
        If mgSupplInv.DS.SafeGet("SupplierInvoiceMaster", "TermsCode", 0) = Nothing Then
            mgSupplInv.DS.SafeSet("30", "SupplierInvoiceMaster", "TermsCode", 0)
        End If

        ' The header is marked CLOSE, matching the CLOSE status given to every detail line in the
        ' loop below.
        mgSupplInv.DS.SafeSet("CLOSE", "SupplierInvoiceMaster", "ReceivedStatus", 0)
        mgSupplInv.DS.SafeSet(dsReceipt.SafeGet("Receipt", "Date", 0), "SupplierInvoiceMaster", "DateReceived", 0)

        ' The scale note supplies up to three unit prices. A receipt without a scale note yields
        ' an empty table, and then no line gets a unit price.
        Dim drScaleNote As DataTable = GlobalMSSqlHelper.LoadDataTable("select * from ScaleNote where ID=@PARAM0", False, dsReceipt.SafeGet("Receipt", "ScaleNoteID", 0))
        Dim i As Integer = 0 'pricing num to use
        For Each drRelease As DataRow In dsReceipt.Tables("ReceiptToRelease").Select("", "ReceiptToReleaseID")
            ' Deleted releases are skipped before i is increased, so they do not use up a price
            ' position.
            If drRelease.RowState = DataRowState.Deleted Then Continue For
            i += 1
            drInvoiceDetail = mgSupplInv.DS.Tables("SupplierInvoiceDetail").NewRow()

            drInvoiceDetail("EntityID") = drRelease("EntityID")
            drInvoiceDetail("EntityType") = drRelease("EntityType")
            ' The line description comes from CommonDAL.GetEntityDescription for the release's
            ' entity ID and type.
            drInvoiceDetail("GoodName") = CommonDAL.GetEntityDescription(drRelease("EntityID"), drRelease("EntityType"))

            drInvoiceDetail("Qty") = drRelease("Qty")
            If drScaleNote.Rows.Count > 0 And i = 1 Then
                drInvoiceDetail("UnitPrice") = drScaleNote.Rows(0)("UnitPrice")
            ElseIf drScaleNote.Rows.Count > 0 And i = 2 Then
                drInvoiceDetail("UnitPrice") = drScaleNote.Rows(0)("UnitPrice2")
            ElseIf drScaleNote.Rows.Count > 0 And i = 3 Then
                drInvoiceDetail("UnitPrice") = drScaleNote.Rows(0)("UnitPrice3")
            End If

            drInvoiceDetail("Status") = "CLOSE"

            mgSupplInv.DS.Tables("SupplierInvoiceDetail").Rows.Add(drInvoiceDetail)
        Next
        ' Save must run before the two updates below, because the invoice ID and the detail IDs
        ' they write are read back from the saved dataset.
        mgSupplInv.Save()

        GlobalMSSqlHelper.ExecuteNonQuery("update Receipt set SupplierInvoiceID=@PARAM1,ReceiptType='I' where ReceiptID=@PARAM0", dsReceipt.SafeGet("Receipt", "ReceiptID", 0), mgSupplInv.DS.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0))

        'Set the SupplierInvoiceDetailID field for the received products(skeleton,scrap,prod, if present) in the table ReceiptToRelease
        Dim k As Integer = 0
        ' The releases are walked again in the same ReceiptToReleaseID order, so the k-th release
        ' is paired by position with the k-th detail row. The detail ID is written both to the
        ' database and to the in-memory release row.
        For Each drRelease As DataRow In dsReceipt.Tables("ReceiptToRelease").Select("", "ReceiptToReleaseID")
            k += 1
            GlobalMSSqlHelper.ExecuteNonQuery("update ReceiptToRelease set SupplierInvoiceDetailID=@PARAM1 where ReceiptToReleaseID=@PARAM0", dsReceipt.SafeGet("ReceiptToReleaseID", drRelease), mgSupplInv.DS.SafeGet("SupplierInvoiceDetail", "SupplierInvoiceDetailID", k - 1))
            drRelease("SupplierInvoiceDetailID") = mgSupplInv.DS.SafeGet("SupplierInvoiceDetail", "SupplierInvoiceDetailID", k - 1)
        Next

        ' The returned ID is the one the manager holds after Save.
        Return mgSupplInv.DS.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0)
    End Function

    Public Function ReceiptPosting(ds As RKbaseDataSet, tblDel As DataTable) As Boolean
        Dim res As Boolean = True
        Dim drRTR As DataRow
        Dim LotMasterID As Integer
        Dim addRTRID As Integer
        Dim mgReceipt As New RKbaseDSManager(Connection, Transaction)
        ' Each key groups the non-rejected, non-Mats release rows as (EntityID, quality with a
        ' blank value turned into 1, value of the lot-identifier column). All rows sharing a key
        ' are posted to one lot.
        Dim dictProdLotsForPosting As New Dictionary(Of Tuple(Of String, Integer, Object), List(Of DataRow)) 'holds key of tuple - current entity, current entity quality and currentInspectedLot (if IsInspection) 
        Dim lotReceiptType As String 'holds the lotIdentifyer for the receipt type of lot - LotNo, VendorLotNo, BatchNo
        ' The receipt type selects the release column that identifies the lot. C and M use LotNo,
        ' while I, T, D and B use VendorLotNo. Any other type leaves lotReceiptType unset.
        If InList(ds.SafeGet("Receipt", "ReceiptType", 0), "C") Then lotReceiptType = "LotNo" Else If InList(ds.SafeGet("Receipt", "ReceiptType", 0), "I", "T", "D") Then lotReceiptType = "VendorLotNo" _
        Else If ds.SafeGet("Receipt", "ReceiptType", 0) = "M" Then lotReceiptType = "LotNo" _
        Else If ds.SafeGet("Receipt", "ReceiptType", 0) = "B" Then lotReceiptType = "VendorLotNo"


        For Each drRTR In ds.Tables("ReceiptToRelease").Rows
            ' Deleted, rejected and Mats rows take no part in lot grouping or supplier linking.
            If Not drRTR.RowState = DataRowState.Deleted AndAlso Not GetBool(drRTR("Rejected")) AndAlso GetStr(drRTR("EntityType")) <> "Mats" Then
                Dim key As Tuple(Of String, Integer, Object)
                ' Example: two rows for entity X with blank quality and VendorLotNo V1 both map to
                ' ("X", 1, "V1") and share one list. A third row with quality 2 starts its own
                ' group.
                key = New Tuple(Of String, Integer, Object)(GetStr(drRTR("EntityID")), IIf(ds.SafeGet("Quality", drRTR) = Nothing, 1, GetInt(drRTR("Quality"))), ds.SafeGet(lotReceiptType, drRTR))
                If dictProdLotsForPosting.ContainsKey(key) Then
                    dictProdLotsForPosting(key).Add(drRTR)
                Else
                    dictProdLotsForPosting.Add(key, New List(Of DataRow)(New DataRow() {drRTR}))
                End If

                ' For invoice receipts, unless DoNotUseEntityToSupplier is set, each row is linked
                ' to an EntityToSupplier record matched on entity, supplier and vendor code. A
                ' missing record is inserted with entity type Comp.
                If Not SettingBool("DoNotUseEntityToSupplier") AndAlso ds.SafeGet("Receipt", "ReceiptType", 0) = "I" Then
                    ' Blank vendor code and vendor description fall back to the entity ID and the
                    ' entity description, so the match above always uses a non-empty code when the
                    ' entity has one.
                    Dim currVendorCode As String = IIf(GetStr(drRTR("VendorCode")) <> Nothing, GetStr(drRTR("VendorCode")), GetStr(drRTR("EntityID")))
                    Dim currVendorDesc As String = IIf(GetStr(drRTR("VendorDesc")) <> Nothing, GetStr(drRTR("VendorDesc")), GetStr(drRTR("EntityDesc")))
                    Dim existingETSID As Integer = GetInt(GlobalMSSqlHelper.ExecuteScalar("select id from EntityToSupplier where EntityID=@PARAM0 and SupplierID=@PARAM1 and VendorCode=@PARAM2", drRTR("EntityID"), ds.SafeGet("Receipt", "SupplierID", 0), currVendorCode))
                    If existingETSID <= 0 Then
                        ' OUTPUT INSERTED.ID returns the new record's identity from the same
                        ' INSERT statement, and the release row is then pointed at it.
                        addRTRID = CInt(GlobalMSSqlHelper.ExecuteScalar("INSERT INTO EntityToSupplier (EntityID,EntityType,SupplierID,VendorCode,VendorDesc)  OUTPUT INSERTED.ID VALUES(@PARAM0,'Comp',@PARAM1,@PARAM2,@PARAM3)", drRTR("EntityID"), ds.SafeGet("Receipt", "SupplierID", 0), currVendorCode, currVendorDesc))
                    Else
                        addRTRID = existingETSID
                    End If
                    GlobalMSSqlHelper.ExecuteNonQuery("update ReceiptToRelease set EntityToSupplierID=@PARAM1 where ReceiptToReleaseID=@PARAM0", drRTR("ReceiptToReleaseID"), addRTRID)
                End If

            End If
        Next


        ' First branch: receipt types I, C, T, D and M that target a warehouse. One lot is
        ' resolved per group, and then every row of the group is posted against it.
        If InList(ds.SafeGet("Receipt", "ReceiptType", 0), "I", "C", "T", "D", "M") AndAlso ds.SafeGet("Receipt", "WarehouseMasterID", 0) <> 0 Then
            For Each currProdLotKey As Tuple(Of String, Integer, Object) In dictProdLotsForPosting.Keys 'holds key of tuple - current entity, current entity quality and currentInspectedLot (if IsInspection)
                LotMasterID = 0
                ' Type M first looks for an existing lot with the same LotNo, warehouse and
                ' entity, taking the lot number from the group's first row.
                If ds.SafeGet("Receipt", "ReceiptType", 0) = "M" Then
                    'Search in LotMaster. If Found, Otherwise create
                    LotMasterID = GlobalMSSqlHelper.ExecuteScalar("SELECT LotMasterID FROM LotMaster 
                                WHERE LotNo=@PARAM0 AND WarehouseMasterID=@PARAM1 AND EntityID=@PARAM2", GetStr(dictProdLotsForPosting(currProdLotKey)(0)("LotNo")), ds.SafeGet("Receipt", "WarehouseMasterID", 0), currProdLotKey.Item1)

                End If
                ' If no lot was found, the group's first row decides the lot. Its own LotMasterID
                ' is reused when it is set. Otherwise AddLot creates a lot in the receipt
                ' warehouse with that row's LotNo and quality.
                If LotMasterID = 0 Then 'some of the scrap or prod lots is in suppliers warehouse - new lot in the new warehouse ID will bee added
                    If GetInt(dictProdLotsForPosting(currProdLotKey)(0)("LotMasterID")) = 0 Then
                        LotMasterID = AddLot(dictProdLotsForPosting(currProdLotKey)(0), ds.SafeGet("Receipt", "WarehouseMasterID", 0), GetStr(dictProdLotsForPosting(currProdLotKey)(0)("LotNo")), GetInt(dictProdLotsForPosting(currProdLotKey)(0)("Quality")))
                    Else
                        LotMasterID = dictProdLotsForPosting(currProdLotKey)(0)("LotMasterID")
                    End If
                End If
                'Bruteforce warehouse operations for all rows which are from the current tuple(EntityID, Quality, inspectedLotNo)
                For Each drRTR In dictProdLotsForPosting(currProdLotKey)
                    ' Each row of the group then gets its warehouse operation, its receipt-lot
                    ' update and its in-memory LotMasterID, all against the same lot. The later
                    ' tblDel check relies on that in-memory column.
                    ManageWHOper(drRTR, LotMasterID, ds)
                    UpdateReceiptLot(drRTR, LotMasterID)
                    ds.SafeSet(LotMasterID, "LotMasterID", drRTR)
                Next
            Next
        ElseIf InList(ds.SafeGet("Receipt", "ReceiptType", 0), "B") AndAlso ds.SafeGet("Receipt", "WarehouseMasterID", 0) <> 0 Then

            For Each currProdLotKey As Tuple(Of String, Integer, Object) In dictProdLotsForPosting.Keys 'holds key of tuple - current entity, current entity quality and currentInspectedLot (if IsInspection)
                ' For B, the third key item (the VendorLotNo value) is used directly as the
                ' LotMasterID. A zero value makes AddLot create a new lot from the group's first
                ' row.
                LotMasterID = currProdLotKey.Item3
                If LotMasterID = 0 Then 'some of the scrap or prod lots is in suppliers warehouse - new lot in the new warehouse ID will bee added
                    LotMasterID = AddLot(dictProdLotsForPosting(currProdLotKey)(0), ds.SafeGet("Receipt", "WarehouseMasterID", 0), GetStr(dictProdLotsForPosting(currProdLotKey)(0)("LotNo")), GetInt(dictProdLotsForPosting(currProdLotKey)(0)("Quality")))
                End If
                'Bruteforce warehouse operations for all rows which are from the current tuple(EntityID, Quality, inspectedLotNo)
                For Each drRTR In dictProdLotsForPosting(currProdLotKey)
                    ' A negative balance quantity is dated no earlier than the lot's first
                    ' incoming operation (SignQty>0). If the lot was first received three days
                    ' after the receipt date, the outflow takes that later day. A lot with no
                    ' incoming operations aborts the posting with an exception.
                    If GetDbl(drRTR("Qty")) < 0.0 Then
                        Dim dat As Date
                        dat = GetDate(GlobalMSSqlHelper.ExecuteScalar("select min(Date) from WarehouseOperations where LotMasterID=@PARAM0 
                                                                            and SignQty>0", LotMasterID))
                        If dat <> Nothing Then
                            ManageWHOper(drRTR, LotMasterID, ds, If(dat > ds.SafeGet("Receipt", "Date", 0), dat, ds.SafeGet("Receipt", "Date", 0)))
                        Else
                            Throw New Exception("Invalid LotMasterID for negative balance operation!")
                        End If
                    Else
                        ManageWHOper(drRTR, LotMasterID, ds)
                    End If

                    UpdateReceiptLot(drRTR, LotMasterID)
                    ds.SafeSet(LotMasterID, "LotMasterID", drRTR)
                Next
            Next
        ElseIf InList(ds.SafeGet("Receipt", "ReceiptType", 0), "I", "C", "T", "D", "M", "B") AndAlso ds.SafeGet("Receipt", "WarehouseMasterID", 0) = Nothing AndAlso ds.SafeGet("Receipt", "DepartmentID", 0) <> 0 AndAlso ds.SafeGet("Receipt", "PutInDepartment", 0) = True Then '=0 nqma swarehouse id, ima department id i ima chekiran PutInDepartment

            If ds.SafeGet("Departments", "HasInventoryControl", 0) Then


                ' Every inventory operation created in this branch is passed "1" as its approval
                ' status.
                Dim autoAprOp As String = "1"

                Dim operCode As String
                Select Case ds.SafeGet("Receipt", "ReceiptType", 0)
                    Case "I"
                        operCode = "PartnerRecv"
                    Case "B"
                        operCode = "Balance"
                    Case Else
                        operCode = "PartnerRecv"
                End Select

                For Each drRTR In ds.Tables("ReceiptToRelease").Rows
                    If drRTR.RowState = DataRowState.Deleted Then Continue For
                    If GetStr(drRTR("EntityType")) = "Mats" Then Continue For
                    ' One inventory operation is created per non-deleted, non-Mats row, carrying
                    ' the row's unit and quantity, the receipt date and notes, and the release ID
                    ' as its source.
                    Dim id As Integer = LotHelper.CreateInvOper(drRTR("EntityID"), drRTR("EntityType"), drRTR("UnitCode"), ds.SafeGet("Receipt", "Date", 0), drRTR("Qty"), operCode, ds.SafeGet("Receipt", "DepartmentID", 0), drRTR("ReceiptToReleaseID"), autoAprOp, 0, GetStr(ds.SafeGet("Receipt", "Notes", 0)))
                Next
            End If
        End If

        ' For every release row, the linked PO release's receive status is refreshed. For type C
        ' receipts, the linked operation is updated with True for accepted rows and False for
        ' rejected ones.
        For Each drRTR In ds.Tables("ReceiptToRelease").Rows
            If ds.SafeGet("POReleaseID", drRTR) <> Nothing Then
                UpdatePORecvStatus(ds.SafeGet("POReleaseID", drRTR))
            End If

            If ds.SafeGet("Receipt", "ReceiptType", 0) = "C" And ds.SafeGet("OperationDetailID", drRTR) <> Nothing And Not GetBool(drRTR("Rejected")) Then
                UpdateOperStatus(ds.SafeGet("OperationDetailID", drRTR), True)
            ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "C" And ds.SafeGet("OperationDetailID", drRTR) <> Nothing Then
                UpdateOperStatus(ds.SafeGet("OperationDetailID", drRTR), False)
            End If

        Next

        ' PO releases of removed rows are refreshed as well, since those rows no longer belong to
        ' this receipt.
        For Each drDel As DataRow In tblDel.Rows 'Update related POReleaseStatus
            Dim POReleaseID As String = GetStr(drDel("POReleaseID"))
            If POReleaseID <> Nothing Then UpdatePORecvStatus(POReleaseID)
        Next

        ' Each removed row that had a lot is undone. If no remaining non-rejected row of the
        ' receipt points at that lot and the removed quantity was positive, the whole lot is
        ' deleted. Otherwise only the removed row's operations on that lot are deleted and the lot
        ' status is recomputed.
        For Each drDel As DataRow In tblDel.Rows
            If GetInt(drDel("LotMasterID")) <> 0 Then
                Dim lotMstID As Integer = GetInt(drDel("LotMasterID"))
                Dim ltm As New Lot(lotMstID)
                Dim curRTRsCnt As Integer
                ' The count is taken from the in-memory release table, using the LotMasterID
                ' values set during posting above.
                curRTRsCnt = GetInt(ds.Tables("ReceiptToRelease").Compute("count(ReceiptToReleaseID)", "isnull(Rejected,0)=0 and LotMasterID=" & lotMstID))
                If curRTRsCnt <= 0 AndAlso GetDbl(drDel("Qty")) > 0.0 Then
                    'If no RTR -> DeleteLot
                    ltm.DeleteLot()
                Else
                    'IF there are RTRs - update operations from Receipt or InprocReceipt
                    Dim sql As String
                    ' Invoice receipts created Receipt operations and all other types InProcRecv,
                    ' so the delete targets the matching operation code for the removed row.
                    If ds.SafeGet("Receipt", "ReceiptType", 0) = "I" Then
                        sql = "DELETE FROM WarehouseOperations WHERE OperationCode='Receipt' and SourceID=@PARAM0 and LotMasterID=@PARAM1"
                    Else
                        sql = "DELETE FROM WarehouseOperations WHERE OperationCode='InProcRecv' and SourceID=@PARAM0 and LotMasterID=@PARAM1"
                    End If
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, GetInt(drDel("ReceiptToReleaseID")), lotMstID)
                    ltm.UpdateStatus()
                End If


                ' A removed row of a type C receipt that carries a manufacturing lot sets its
                ' operation back with UpdateOperStatus False.
                If GetLong(drDel("MfgLotID")) <> 0 And ds.SafeGet("Receipt", "ReceiptType", 0) = "C" Then
                    UpdateOperStatus(GetLong(drDel("OperationDetailID")), False)
                End If

            End If
        Next

        ' For invoice receipts, the receive status of the removed rows' supplier-invoice details
        ' is refreshed first, and then ReceiptToSIPost posts the receipt into supplier invoices.
        If ds.SafeGet("Receipt", "ReceiptType", 0) = "I" Then 'post in SupplierInvoices if ReceiptType=Invoice
            Dim SupplInvDetlID As Integer
            For Each drDel As DataRow In tblDel.Rows
                SupplInvDetlID = GetInt(drDel("SupplierInvoiceDetailID"))
                If SupplInvDetlID <> 0 Then
                    UpdateSIRecvStatusDetl(SupplInvDetlID)
                End If
            Next

            res = ReceiptToSIPost(ds)
        ElseIf ds.SafeGet("Receipt", "ReceiptType", 0) = "C" AndAlso ds.SafeGet("Receipt", "SupplierInvoiceID", 0) <> Nothing Then
            GlobalMSSqlHelper.ExecuteNonQuery("UPDATE SupplierInvoiceMaster SET ReceivedStatus='CLOSEUSR'  WHERE SupplierInvoiceID=@PARAM0", ds.SafeGet("Receipt", "SupplierInvoiceID", 0))
        End If

        ' And evaluates both operands, so ReceiptToPORequestPost runs even when res is already
        ' False.
        res = res And ReceiptToPORequestPost(ds)

        Return res
    End Function


    ''' <summary>
    ''' Builds a production lot number. When the component has a LOT_CODE attribute, the number is
    ''' "L", the manufacture date as ddMMyyyy, an optional "." plus a prefix, then "." plus the
    ''' LOT_CODE. For example, LOT_CODE A7 with no prefix gives L&lt;ddMMyyyy&gt;.A7. Without
    ''' LOT_CODE, the warehouse's default lot number is used.
    ''' </summary>
    Public Shared Function GetProductionLotNo(CompID As String, MfgLotID As Long, MfgDate As Date, WarehouseID As Integer, SourceLotMasterID As Integer) As String
        Dim result As String
        Dim ProdPref As String = ""
        If GetComponentAttributeValue(CompID, "LOT_CODE") <> Nothing Then
            ' The prefix is the AddressNotes of the scale note linked to the source lot, and it is
            ' read only when a source lot is given.
            If SourceLotMasterID > 0 Then
                ProdPref = CStr(GlobalMSSqlHelper.ExecuteScalar("SELECT AddressNotes FROM vScaleNote WHERE LotMasterID=@PARAM0", SourceLotMasterID))
            End If
            result = "L" & MfgDate.ToString("ddMMyyyy") & IIf(ProdPref <> Nothing, "." & ProdPref, "") & "." & GetComponentAttributeValue(CompID, "LOT_CODE")
        Else
            result = GetDefaultLotNo(WarehouseID)
        End If
        ' A prefix ending in a dot would give "X..A7". Replace turns each non-overlapping ".."
        ' into ".", which yields "X.A7".
        Return result.Replace("..", ".")

    End Function

    ''' <summary>
    ''' Posts one production container. It consumes the inputs, records the output at positions
    ''' flagged 4 or 8, and finally closes the operation and activates the next one. A shortage is
    ''' reported only by the exception, and the method otherwise returns True.
    ''' </summary>
    Public Shared Function ContainerPosting(ds As RKbaseDataSet, ContainerID As Integer, ContainerGoodQty As Double, ContainerScrapQty As Double, WarehouseMasterID As Integer, SourceLotMasterID As Integer, ManufacDate As Date, WorkUnitID As Integer, IsFinished As Boolean, PackContainerID As String, QtyPerContainer As Double) As Boolean
        Dim InsuffMatl As String = ""
        Dim dictCompFinish = New Dictionary(Of Integer, Object())
        ' fGetOperRoutePosition returns bit flags. Bits 4 and 8 are tested here and in
        ' PutContainerResult, and bits 1 and 2 are tested in GetContainerInventory.
        Dim OperDetlPos As Integer = GetInt(GlobalMSSqlHelper.ExecuteScalar("select exact.fGetOperRoutePosition(@PARAM0,null)", ds.SafeGet("OperationDetail", "ID", 0)))
        ' Consumption is skipped when the operation has an estimated supplier. Otherwise a
        ' shortage raises an exception whose text includes the material code returned through
        ' InsuffMatl.
        If GetInt(ds.SafeGet("OperationDetail", "EstSupplierID", 0)) = 0 AndAlso Not GetContainerInventory(ds.SafeGet("OperationDetail", "ID", 0), ContainerID, ContainerGoodQty, ContainerScrapQty, WarehouseMasterID, ds.SafeGet("OperationDetail", "RouteType", 0), OperDetlPos, SourceLotMasterID, InsuffMatl, ManufacDate, IsFinished) Then
            Throw New Exception(My.Resources.CustCommon.strNotEnough & InsuffMatl & My.Resources.CustCommon.strInDept & vbNewLine & My.Resources.CustCommon.strSupplWH)
        End If

        If (OperDetlPos And 4) > 0 Or (OperDetlPos And 8) > 0 Then
            Dim PSum As Integer = 0
            ' The MfgLot's ComponentFinish is passed as the entity to produce, together with the
            ' route, the lot's quality and the packing data.
            PutContainerResult(ds.SafeGet("OperationDetail", "ID", 0), ContainerID, ContainerGoodQty, ds.SafeGet("MfgLot", "ComponentFinish", 0), ds.SafeGet("OperationDetail", "RouteDefID", 0), ds.SafeGet("OperationDetail", "MfgLotID", 0), ds.SafeGet("MfgLot", "Quality", 0), ManufacDate, SourceLotMasterID, PackContainerID, QtyPerContainer)
        End If
        ' SetNextOperActive is called with "Close" whether or not output was posted above.
        SetNextOperActive(ds.SafeGet("OperationDetail", "ID", 0), "Close", ds.SafeGet("OperationDetail", "MfgLotID", 0), ds.SafeGet("OperationDetail", "OrderNum", 0), ds.SafeGet("MfgLot", "LotNo", 0))

        Return True
    End Function

    ''' <summary>
    ''' Re-creates the ManufacUsed operations for one container and returns False, with InsuffMatl
    ''' set, when a required quantity cannot be covered. The consumed quantity is good plus scrap,
    ''' e.g. 80 + 20 = 100. Lots are eligible when they are open, in the given warehouse, have
    ''' quality at or below the needed one (null counts as 0), and hold stock as of ManufacDate.
    ''' </summary>
    Public Shared Function GetContainerInventory(OperationDetailID As Long, ContainerID As Integer, ContainerGoodQty As Double, ContainerScrapQty As Double, WarehouseMasterID As Integer, MfgType As String, pos As Integer, SourceLotID As Integer, ByRef InsuffMatl As String, ManufacDate As Date, IsFinished As Boolean) As Boolean
        Dim ContainerQty As Double = ContainerGoodQty + ContainerScrapQty
        Dim tblLotMaster As New DataTable
        ' The time part is stripped so that lot quantities and operation dates are computed for
        ' the whole day. A missing date becomes the server date.
        If ManufacDate <> Nothing Then ManufacDate = ManufacDate.Date Else ManufacDate = GetServerDatePart()
        Dim drLotMaster As DataRow
        Dim drComp As DataRow

        Dim LotQty As Double
        Dim WriteQty As Double
        Dim QtyToWrite As Double
        Dim tblOperDetlMatlls As DataTable
        Dim drMatl As DataRow
        Dim tblComp As DataTable
        Dim sql As String
        Dim WHOper As WHOperation
        Dim CompID As String

        'What is the needed quality
        Dim MfgLotID As Long
        ExternalFunc.afFileLookUp("OperationDetail", MfgLotID, "MfgLotID", "ID", OperationDetailID)

        Dim Quality As Integer
        sql = "select exact.fMfgLotNeededQuality(@PARAM0)"
        ' fMfgLotNeededQuality gives the highest lot quality that may be consumed. It is compared
        ' with isnull(Quality,0)<= in every lot query below.
        Quality = CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar(sql, MfgLotID))

        'Clear existing operations
        ClearContainerInventory(OperationDetailID, ContainerID)

        ' When the container is finished and a source lot is given, that lot's whole current
        ' quantity is written off as ManufacUsed for this container.
        If IsFinished AndAlso SourceLotID > 0 Then
            Dim ltmp As New Lot(SourceLotID)
            Dim doper As New WHOperation
            doper.LotMasterID = SourceLotID
            If ManufacDate <> Nothing Then doper.OperDate = ManufacDate Else doper.OperDate = GetServerDatePart()
            doper.OperCode = "ManufacUsed"
            doper.SourceID = OperationDetailID
            doper.ContainerID = ContainerID
            doper.Qty = ltmp.Qty
            LotHelper.CreateWHOperation(doper)
        End If

        sql = "select * from exact.fGetOperDetlMaterials(@PARAM0)"
        tblOperDetlMatlls = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, OperationDetailID)


        For Each drMatl In tblOperDetlMatlls.Rows
            ' Example: ExpenseRate 0.5 with a container of 80 good plus 20 scrap gives 0.5 × 100 =
            ' 50 to consume.
            QtyToWrite = CommonRes.GetDbl(drMatl("ExpenseRate")) * ContainerQty
            ' fGetLotQtyToDate gives each lot's quantity as of the manufacture date, and ordering
            ' by LotMasterID drains lower-numbered lots first.
            sql = "select *,exact.fGetLotQtyToDate(LotMasterID,@PARAM3) AS CurrQty from vLotMasterByDate where EntityID=@PARAM0 and isnull(Closed,'0')='0' AND WarehouseMasterID=@PARAM1 and isnull(Quality,0)<=@PARAM2 
                Order By LotMasterID"
            tblLotMaster = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, drMatl("MaterialCode"), WarehouseMasterID, Quality, ManufacDate)

            For Each drLotMaster In tblLotMaster.Rows
                LotQty = CommonRes.GetDbl(drLotMaster("CurrQty"))
                ' Lots holding effectively nothing are passed over. Each lot gives the smaller of
                ' what is still needed and what it holds: with 50 needed and lots of 30 and 40,
                ' the operations are 30 and 20.
                If LotQty > 0.0000001 Then
                    If QtyToWrite <= LotQty Then WriteQty = QtyToWrite Else WriteQty = LotQty
                    WHOper = New WHOperation()
                    WHOper.LotMasterID = CommonRes.GetInt(drLotMaster("LotMasterID"))
                    WHOper.Qty = WriteQty
                    If ManufacDate <> Nothing Then WHOper.OperDate = ManufacDate Else WHOper.OperDate = GetServerDatePart()
                    WHOper.OperCode = "ManufacUsed"
                    WHOper.SourceID = OperationDetailID
                    WHOper.ContainerID = ContainerID
                    LotHelper.CreateWHOperation(WHOper)
                    ' LotQty is subtracted instead of WriteQty, so QtyToWrite drops to zero or
                    ' below once it is covered, and the check below then ends the lot loop (50 −
                    ' 30 − 40 = −20).
                    QtyToWrite = QtyToWrite - LotQty
                End If
                If QtyToWrite < 0.000001 Then Exit For
            Next

            ' Only materials flagged IsBasic make the call fail. Other materials may stay partly
            ' unconsumed.
            If QtyToWrite > 0.0000001 And CommonRes.GetBool(drMatl("IsBasic")) Then
                InsuffMatl = drMatl("MaterialCode")
                Return False
            End If
        Next

        ' Assembly routes (MfgType "A") at position bit 1 with a positive quantity consume the
        ' component list that fGetAssemblyInComponents returns for the MfgLot, the ComponentFinish
        ' and the container quantity, in Serial order. Any component that is short fails the call.
        If MfgType = "A" Then
            If (pos And 1) > 0 AndAlso ContainerQty > 0.0 Then
                Dim CompFinish As String = GetStr(GlobalMSSqlHelper.ExecuteScalar("select m.ComponentFinish from MfgLot m,OperationDetail o where o.MfgLotID=m.MfgLotID and o.[ID]=@PARAM0", OperationDetailID))

                sql = "select * from exact.fGetAssemblyInComponents(@PARAM0,@PARAM1,@PARAM2) order by Serial"
                tblComp = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, MfgLotID, CompFinish, ContainerQty)

                For Each drComp In tblComp.Rows
                    ' The component query already scales each Qty to the container quantity, so no
                    ' ExpenseRate multiplication is applied here.
                    QtyToWrite = CommonRes.GetDbl(drComp("Qty"))
                    sql = "select *,exact.fGetLotQtyToDate(LotMasterID,@PARAM3) AS CurrQty from vLotMasterByDate where EntityID=@PARAM0 
                            AND isnull(Closed,'0')='0' AND WarehouseMasterID=@PARAM1 and isnull(Quality,0)<=@PARAM2 
                            ORDER BY LotMasterID"
                    tblLotMaster = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, drComp("ComponentID"), WarehouseMasterID, Quality, ManufacDate)
                    For Each drLotMaster In tblLotMaster.Rows
                        LotQty = CommonRes.GetDbl(drLotMaster("CurrQty"))
                        If LotQty > 0.0000001 Then
                            If QtyToWrite <= LotQty Then WriteQty = QtyToWrite Else WriteQty = LotQty
                            WHOper = New WHOperation()
                            WHOper.LotMasterID = CommonRes.GetInt(drLotMaster("LotMasterID"))
                            WHOper.Qty = WriteQty
                            If ManufacDate <> Nothing Then WHOper.OperDate = ManufacDate Else WHOper.OperDate = GetServerDatePart()
                            WHOper.OperCode = "ManufacUsed"
                            WHOper.SourceID = OperationDetailID
                            WHOper.ContainerID = ContainerID
                            LotHelper.CreateWHOperation(WHOper)
                            QtyToWrite = QtyToWrite - LotQty
                        End If
                        If QtyToWrite < 0.000001 Then Exit For
                    Next
                    If QtyToWrite > 0.0000001 Then
                        InsuffMatl = drComp("ComponentID")
                        Return False
                    End If
                Next
            End If

        Else
            ' Other routes consume ComponentBegin 1:1 with the container quantity on position bit
            ' 1 or 2, from each lot's CurrQty as above.
            CompID = CommonRes.GetStr(GlobalMSSqlHelper.ExecuteScalar("select m.ComponentBegin from MfgLot m,OperationDetail o where o.MfgLotID=m.MfgLotID and o.[ID]=@PARAM0", OperationDetailID))

            ' Consumption here needs bit 1 or 2 of the position and a ComponentBegin on the
            ' MfgLot. A blank ComponentBegin skips it and the call succeeds.
            If ((pos And 1) > 0 Or (pos And 2) > 0) And CompID <> Nothing Then
                QtyToWrite = ContainerQty
                sql = "select *,exact.fGetLotQtyToDate(LotMasterID,@PARAM3) AS CurrQty from vLotMasterByDate where EntityID=@PARAM0 
                            AND isnull(Closed,'0')='0' AND WarehouseMasterID=@PARAM1 and isnull(Quality,0)<=@PARAM2 
                            ORDER BY LotMasterID"

                tblLotMaster = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, CompID, WarehouseMasterID, Quality, ManufacDate)

                For Each drLotMaster In tblLotMaster.Rows
                    LotQty = CommonRes.GetDbl(drLotMaster("CurrQty"))
                    If LotQty > 0.0000001 Then
                        If QtyToWrite <= LotQty Then WriteQty = QtyToWrite Else WriteQty = LotQty
                        WHOper = New WHOperation()
                        WHOper.LotMasterID = CommonRes.GetInt(drLotMaster("LotMasterID"))
                        WHOper.Qty = WriteQty
                        If ManufacDate <> Nothing Then WHOper.OperDate = ManufacDate Else WHOper.OperDate = GetServerDatePart()
                        WHOper.OperCode = "ManufacUsed"
                        WHOper.SourceID = OperationDetailID
                        WHOper.ContainerID = ContainerID
                        LotHelper.CreateWHOperation(WHOper)
                        QtyToWrite = QtyToWrite - LotQty
                    End If
                    If QtyToWrite < 0.000001 Then Exit For
                Next
                ' Unlike materials, any shortage of ComponentBegin fails the call.
                If QtyToWrite > 0.0000001 Then
                    InsuffMatl = CompID
                    Return False
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Deletes ManufacUsed operations one at a time through WHOperation.DeleteOper. By default it
    ''' matches the ContainerID only, whatever the source operation. With AllContainers it matches
    ''' every operation whose SourceID is this operation and whose ContainerID is positive.
    ''' </summary>
    Public Shared Sub ClearContainerInventory(OperationDetailID As Long, ContainerID As Integer, Optional AllContainers As Boolean = False)
        Dim sql As String
        If Not AllContainers Then
            sql = "select * from WarehouseOperations where ContainerID=@PARAM1 and OperationCode='ManufacUsed'"
        Else
            sql = "select * from WarehouseOperations where 
OperationCode='ManufacUsed' AND SourceID=@PARAM0 And ContainerID>0"
        End If
        Dim WHOper As WHOperation
        ' Both values are passed positionally as @PARAM0 and @PARAM1, and each query text uses
        ' only the one it needs.
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, OperationDetailID, ContainerID)
        For Each dr As DataRow In tbl.Rows
            WHOper = New WHOperation(CommonRes.GetInt(dr("WarehouseOperationID")))
            WHOper.DeleteOper()
        Next
    End Sub

    ''' <summary>
    ''' In its own transaction, replaces one lot's ManufacUsed operations for the given TimeCardID,
    ''' which is stored in the ContainerID column, with a single operation for the lot's current
    ''' quantity. Any failure rolls the transaction back and is logged, not rethrown.
    ''' </summary>
    Public Shared Sub FinishSourceLotMaster(LotMasterID As Integer, OperationDetailID As Long, TimeCardID As Integer, ManufacDate As Date)
        Try
            Dim sql As String = "select * from WarehouseOperations where LotMasterID=@PARAM0 AND OperationCode='ManufacUsed' AND ContainerID=@PARAM1"
            Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, LotMasterID, TimeCardID)
            Dim WHOper As WHOperation
            GlobalMSSqlHelper.BeginTransaction()
            For Each dr As DataRow In tbl.Rows
                WHOper = New WHOperation(CommonRes.GetInt(dr("WarehouseOperationID")))
                WHOper.DeleteOper()
            Next
            ' The Lot is constructed only after the deletes, so any quantity it reads from the
            ' database excludes the operations just removed.
            Dim ltmp As New Lot(LotMasterID)
            Dim doper As New WHOperation

            doper.LotMasterID = LotMasterID
            doper.OperDate = ManufacDate
            doper.OperCode = "ManufacUsed"
            doper.SourceID = OperationDetailID
            doper.ContainerID = TimeCardID
            doper.Qty = ltmp.Qty
            LotHelper.CreateWHOperation(doper)
            GlobalMSSqlHelper.CommitTransaction()
        Catch ex As Exception
            GlobalMSSqlHelper.RollbackTransaction()
            ErrHandler.LogErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors ClearContainerInventory for Manufac output operations. One mode selects by
    ''' ContainerID only, and the AllContainers mode selects by source operation with a positive
    ''' container.
    ''' </summary>
    Public Shared Sub ClearContainerResult(OperationDetailID As Long, ContainerID As Integer, Optional AllContainers As Boolean = False)
        Dim sql As String
        Dim tbl As DataTable
        If Not AllContainers Then
            sql = "select * from WarehouseOperations where ContainerID=@PARAM0 and OperationCode='Manufac'"
            tbl = GlobalMSSqlHelper.LoadDataTable(sql, False, ContainerID)
        Else
            sql = "select * from WarehouseOperations WHERE 
OperationCode='Manufac' AND SourceID=@PARAM0 AND ContainerID>0"
            tbl = GlobalMSSqlHelper.LoadDataTable(sql, False, OperationDetailID)
        End If

        Dim WHOper As WHOperation

        For Each dr As DataRow In tbl.Rows
            WHOper = New WHOperation(CommonRes.GetInt(dr("WarehouseOperationID")))
            WHOper.DeleteOper()
        Next

    End Sub

    ''' <summary>
    ''' Replaces a container's output at positions flagged 4 or 8. Earlier Manufac operations are
    ''' cleared. Then the finished entity and each extra component of the MfgLot are posted at
    ''' GoodQty times their factor into a lot matched by MfgLotID, warehouse, lot number and entity,
    ''' or into a new lot.
    ''' </summary>
    Public Shared Sub PutContainerResult(OperationDetailID As Long, ContainerID As Integer, GoodQty As Double, EntityID As String, RouteDefID As Integer, MfgLotID As Long, Optional Quality As Integer = 0, Optional ManufacDate As Date = Nothing, Optional SourceLotMasterID As Integer = 0, Optional PackContainerID As String = "", Optional QtyPerContainer As Double = 0.0)
        Dim sql As String
        Dim tblMfgLotAddComp As DataTable
        Dim drMfgLotAddComp As DataRow
        Dim dctComponent As Dictionary(Of String, Double) = New Dictionary(Of String, Double)
        Dim DeptID, WrhID As Integer
        Dim StoreAlways As Boolean
        Dim ProductType As String
        Dim LotNo As String = ""
        Dim LotMasterID As Integer
        Dim skCnt As Integer
        Dim FinishCompQty As Double
        Dim Pos As Integer = GetInt(GlobalMSSqlHelper.ExecuteScalar("select exact.fGetOperRoutePosition(@PARAM0,null)", OperationDetailID))
        ' The date is truncated to the day and defaults to the server date. The lot number and the
        ' operation dates below are both derived from it.
        If ManufacDate <> Nothing Then ManufacDate = ManufacDate.Date Else ManufacDate = GetServerDatePart()

        If (Pos And 4) > 0 Or (Pos And 8) > 0 Then
            ClearContainerResult(OperationDetailID, ContainerID)
            ' With GoodQty 0 the method stops right after clearing, so posting a zero result
            ' removes the earlier output and creates none.
            If GoodQty = 0 Then Exit Sub 'If no results yet - do not fill MfgLotAddComp
            sql = "select * from RouteDef where [RouteID]=@PARAM0"
            Dim tblRD As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, RouteDefID)
            ' The RouteDef row supplies the target warehouse and the StoreAlways flag. Without
            ' one, bit 4 uses the FinishedWarehouse setting and bit 8 uses
            ' NotYetFinishedWarehouse, both with StoreAlways on.
            If tblRD.Rows.Count > 0 Then
                Dim drRD As DataRow = tblRD.Rows(0)
                DeptID = GetInt(drRD("MoveToDeptID"))
                WrhID = GetInt(drRD("MoveToWrhID"))
                StoreAlways = GetBool(drRD("StoreAlways"))
            Else
                If (Pos And 4) <> 0 Then
                    WrhID = SettingStr("FinishedWarehouse", 0)
                    StoreAlways = True
                ElseIf (Pos And 8) <> 0 Then
                    WrhID = SettingInt("NotYetFinishedWarehouse", 0)
                    StoreAlways = True
                End If
            End If

            ' The finished entity always has factor 1, so it receives exactly the good quantity.
            dctComponent.Add(EntityID, 1.0)

            sql = "select * from MfgLotAddComp where MfgLotID=@PARAM0"
            tblMfgLotAddComp = GlobalMSSqlHelper.LoadDataTable(sql, False, MfgLotID)

            For Each drMfgLotAddComp In tblMfgLotAddComp.Rows
                ' A zero Qty counts as factor 1. With GoodQty 200, an extra component with Qty 0.5
                ' gets 100, and one with Qty 0 gets 200. Dictionary.Add throws ArgumentException
                ' when a component ID repeats, including one equal to the finished entity.
                dctComponent.Add(
                    GetStr(drMfgLotAddComp("AddComponentID")),
                    IIf((GetDbl(drMfgLotAddComp("Qty")) = 0.0), 1, GetDbl(drMfgLotAddComp("Qty"))))
            Next

            ' The original good quantity is kept here because GoodQty is overwritten for each
            ' component in the loop below.
            FinishCompQty = GoodQty

            For Each Component As String In dctComponent.Keys
                skCnt += 1
                ProductType = GetProductType(Component)
                GoodQty = FinishCompQty * dctComponent(Component)
                ' Output is stored only when a warehouse is known and either StoreAlways is on or
                ' the position has bit 4.
                If WrhID > 0 AndAlso (StoreAlways Or (Pos And 4) > 0) Then 'StoreAlways

                    LotNo = ""
                    LotNo = GetProductionLotNo(Component, MfgLotID, ManufacDate, WrhID, SourceLotMasterID)

                    ' The lot is reused only when MfgLotID, warehouse, lot number and entity all
                    ' match, so each component gets its own lot.
                    sql = "select top 1 LotMasterID from LotMaster where MfgLotID=@PARAM0 AND WarehouseMasterID=@PARAM1 and LotNo=@PARAM2 and EntityID=@PARAM3"
                    LotMasterID = GetInt(GlobalMSSqlHelper.ExecuteScalar(sql, MfgLotID, WrhID, LotNo, Component))

                    If LotMasterID > 0 Then
                        Dim ltm As New Lot(LotMasterID)
                        Dim wop As New WHOperation
                        wop.Qty = GoodQty
                        wop.LotMasterID = ltm.LotMasterID
                        wop.OperCode = "Manufac"
                        wop.SourceID = OperationDetailID
                        ' Containers are counted as GoodQty / QtyPerContainer rounded to 5
                        ' decimals, then ceiling: 100 / 30 gives 4. Rounding first stops binary
                        ' noise from adding a container: 1.1 / 0.1 evaluates slightly above 11,
                        ' and without rounding it would give 12.
                        If QtyPerContainer > 0.00001 Then 'QtyPerContainer != 0
                            wop.ContainerQty = Math.Ceiling(Math.Round(GoodQty / QtyPerContainer, 5))
                        Else
                            If ltm.QtyPerContainer > 0.000001 Then
                                wop.ContainerQty = Math.Ceiling(Math.Round(GoodQty / ltm.QtyPerContainer, 5))
                            Else
                                wop.ContainerQty = 1
                            End If
                        End If
                        ' The operation is confirmed when AutoConfirmWHOperations is on. Otherwise
                        ' it is confirmed only when the user has rights on the lot's warehouse and
                        ' the Company setting equals one specific value. In all other cases it
                        ' stays at status 0.
                        If SettingBool("AutoConfirmWHOperations") Then
                            wop.Status = "1"
                        Else
                            If CheckUserRightsForWarehouse(ltm.WHMasterID) AndAlso SettingStr("Company") = "alrenor" Then
                                wop.Status = "1"
                            Else
                                wop.Status = "0"
                            End If
                        End If
                        wop.OperDate = ManufacDate.Date
                        wop.ContainerID = ContainerID
                        LotHelper.CreateWHOperation(wop)
                    Else
                        ' A new lot is opened as an open Comp lot with status DONOTAPPR, carrying
                        ' the MfgLot and the given quality.
                        Dim ltm As New Lot
                        Dim wop As New WHOperation
                        If LotNo <> Nothing Then
                            ltm.LotNo = LotNo
                        Else
                            ltm.LotNo = GetProductionLotNo(Component, MfgLotID, ManufacDate, WrhID, SourceLotMasterID)
                        End If

                        ltm.Closed = 0
                        ltm.WHMasterID = WrhID

                        ltm.EntityType = "Comp"
                        ltm.EntityID = Component
                        ltm.Status = "DONOTAPPR"
                        ltm.MfgLotID = MfgLotID
                        ltm.Quality = Quality

                        ' Nothing for a Double is 0.0, so this branch covers a zero
                        ' QtyPerContainer and takes the per-container quantity from the group
                        ' packing. Unlike the other paths, this division is not rounded before
                        ' Ceiling.
                        If QtyPerContainer = Nothing Then
                            ltm.ContainerID = If(PackContainerID <> "", PackContainerID, FindGroupPackingID(ltm.EntityID))
                            ltm.QtyPerContainer = GetGroupPackQty(ltm.EntityID, ltm.ContainerID)
                            If ltm.QtyPerContainer > 0.00001 Then
                                wop.ContainerQty = Math.Ceiling(GoodQty / ltm.QtyPerContainer)
                            Else
                                wop.ContainerQty = 1
                            End If
                        Else
                            ltm.ContainerID = If(PackContainerID <> "", PackContainerID, FindGroupPackingID(ltm.EntityID))
                            ltm.QtyPerContainer = QtyPerContainer
                            If ltm.QtyPerContainer > 0.00001 Then
                                wop.ContainerQty = Math.Ceiling(Math.Round(GoodQty / ltm.QtyPerContainer, 5))
                            Else
                                wop.ContainerQty = 1
                            End If
                        End If
                        ' The lot is created before the operation is filled, since wop.LotMasterID
                        ' is read from ltm after CreateLot.
                        LotHelper.CreateLot(ltm, True)

                        wop.Qty = GoodQty
                        wop.LotMasterID = ltm.LotMasterID
                        wop.OperCode = "Manufac"
                        wop.SourceID = OperationDetailID

                        If SettingBool("AutoConfirmWHOperations") Then
                            wop.Status = "1"
                        Else
                            If CheckUserRightsForWarehouse(ltm.WHMasterID) AndAlso SettingStr("Company") = "alrenor" Then
                                wop.Status = "1"
                            Else
                                wop.Status = "0"
                            End If
                        End If
                        wop.OperDate = ManufacDate.Date
                        wop.ContainerID = ContainerID
                        LotHelper.CreateWHOperation(wop)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Appends one InvoiceDetail row for each chosen warehouse-request line whose quantity is above
    ''' 0.0001. Each row carries the sales-order release, the request line, the quantity and the
    ''' entity.
    ''' </summary>
    Public Shared Sub FillInvoiceDetailsFromWarehouseRequests(ds As RKbaseDataSet, dtWarehouseRequestDetails As DataTable)
        Dim drInvDetl As DataRow
        For Each drWarehReq As DataRow In dtWarehouseRequestDetails.Rows
            If Not GetBool(drWarehReq("Choose")) Then Continue For
            If GetDbl(drWarehReq("Qty")) <= 0.0001 Then Continue For
            drInvDetl = ds.Tables("InvoiceDetail").NewRow()
            ' The row is added to the table before its fields are set.
            ds.Tables("InvoiceDetail").Rows.Add(drInvDetl)
            drInvDetl("SalesOrderReleaseID") = drWarehReq("SalesOrderReleaseID")
            drInvDetl("WarehouseRequestDetailID") = drWarehReq("WarehouseRequestDetailID")
            drInvDetl("Qty") = GetDbl(drWarehReq("Qty"))
            drInvDetl("EntityID") = GetStr(drWarehReq("EntityID"))
            drInvDetl("EntityType") = GetStr(drWarehReq("EntityType"))
        Next
    End Sub

    ''' <summary>
    ''' Validate invoiceLikeDetails table(warehouseRequestDetail, salesOrderRelease, invoiceDetail)
    ''' </summary>
    ''' <param name="ds">dataset</param>
    ''' <param name="allowBlankPrice">if set true the unitPrice will be inserted with null calue in ds.</param>
    ''' <param name="allowZeroPrice">if set true the unitPrice will be inserted with zero calue in ds.</param>
    ''' <param name="componentsTable">table which rows will be checked for errors.</param>
    ''' <param name="idField">field in componentsTable which contains componentID.</param>
    ''' <param name="qtyField">field in componentsTable which contains qty data. CAN BE NOTHING( for salesOrderRelease)</param>
    ''' <param name="unitPriceField">field in componentsTable which contains unitPrice data.</param>
    ''' <param name="groupField">field in componentsTable which contains group code data.</param>
    ''' <param name="lengthField">field in componentsTable which contains length data.</param>
    ''' <param name="weightFiled">field in componentsTable which contains weight data. CAN BE NOTHING(warehouseRequestDetail)</param>
    ''' <param name="packField">field in componentsTable which contains pack data. CAN BE NOTHING (invoiceDetail, salesOrderRelease)</param>
    ''' <param name="discountPctField">field in componentsTable which contains discountPct data. CAN BE NOTHING(warehouseRequestDetail)</param>
    ''' <param name="discountAmtField">field in componentsTable which contains discountAmt data.CAN BE NOTHING(warehouseRequestDetail)</param>
    ''' <returns>The result messages of the check.</returns>
    Public Shared Function ValidateSales(ds As RKbaseDataSet, allowBlankPrice As Boolean, allowZeroPrice As Boolean, componentsTable As String, idField As String, qtyField As String, unitPriceField As String, groupField As String,
                                        lengthField As String, weightFiled As String, packField As String, discountPctField As String, discountAmtField As String, ByVal partnersID As Integer?, warehouseMasterID As Integer?) As Tuple(Of String, String)


        ' The result tuple holds (errors, warnings). Each message is preceded by a newline, and an
        ' empty string means nothing was found.
        Dim resMsgTpl As Tuple(Of String, String)
        Dim sbErr As String = String.Empty 'should not continue with saving.
        Dim sbWarn As String = String.Empty 'warnings
        Dim sLineSep As String = vbNewLine


        ' Status is loaded once for every component ID in the table, and the view sorted by ID
        ' then serves the per-row FindRows lookups.
        Dim sql As String = "SELECT ID, Status FROM vComponentWithAttributes WHERE ID " + CommonDAL.InClauseList(Of String)(ds.Tables(componentsTable), idField)
        Dim componentTable As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False)
        Dim componentDataView As New DataView(componentTable, "", "ID", DataViewRowState.CurrentRows)
        Dim rowComponent As DataRowView()
        Dim foundComponent As DataRowView
        Dim dctComponentCnt As New Dictionary(Of String, Integer)

        ' Each non-deleted line is checked for quantity, price, discount and archived status.
        ' Errors and warnings are gathered as text and nothing is thrown.
        For Each drComponent As DataRow In ds.Tables(componentsTable).Rows
            If drComponent.RowState = DataRowState.Deleted Then Continue For

            ' Occurrences are counted per component so that duplicates can be reported after the
            ' loop.
            If dctComponentCnt.ContainsKey(drComponent.Item(idField)) Then
                dctComponentCnt(drComponent.Item(idField)) += 1
            Else
                dctComponentCnt.Add(drComponent.Item(idField), 1)
            End If

            'qty check
            If Not String.IsNullOrEmpty(qtyField) AndAlso CommonRes.GetDbl(drComponent(qtyField)) < 0.001 Then
                ' When qtyField is given, a quantity below 0.001, including zero and negatives, is
                ' an error.
                sbErr &= sLineSep & String.Format("Липсва количество за {0}", drComponent.Item(idField))
            End If
            'end qty chk

            'unitPrice
            If Not String.IsNullOrEmpty(unitPriceField) Then
                ' A null price is a warning when allowBlankPrice is set and an error otherwise.
                If drComponent.IsNull(unitPriceField) Then
                    If allowBlankPrice Then
                        sbWarn &= sLineSep & String.Format("Липсва ед. цена за {0}", drComponent.Item(idField))
                    Else
                        sbErr &= sLineSep & String.Format("Липсва ед. цена за {0}", drComponent.Item(idField))
                    End If
                Else 'price is not null
                    ' A zero or negative price is a warning when allowZeroPrice is set and an
                    ' error otherwise.
                    If CommonRes.GetDecimal(drComponent(unitPriceField)) <= Decimal.Zero Then
                        If allowZeroPrice Then
                            sbWarn &= sLineSep & String.Format("Изделие {0} е с нулева цена", drComponent.Item(idField))
                        Else
                            sbErr &= sLineSep & String.Format("Изделие {0} е с нулева цена", drComponent.Item(idField))
                        End If

                    End If
                End If
            End If
            'end unitprice

            'discountpct chk
            If Not String.IsNullOrEmpty(discountPctField) Then
                ' Only a discount above 100 is an error, so exactly 100 passes.
                If CommonRes.GetDbl(drComponent.Item(discountPctField)) > 100 Then
                    sbErr &= sLineSep & String.Format("Изделие {0} е с отстъпка по-голяма от 100%.", drComponent.Item(idField))
                End If

            End If
            'end discountpct chk
            'is not archrived chk
            rowComponent = componentDataView.FindRows(drComponent.Item(idField))
            ' Components missing from vComponentWithAttributes are not flagged. A found component
            ' with Status 2 is an error.
            If rowComponent.Length > 0 Then
                foundComponent = rowComponent(0)
                If CommonRes.GetInt(foundComponent.Item("Status")) = 2 Then
                    sbErr &= sLineSep & String.Format("Изделие {0} е архивно и не може да бъде използвано.", drComponent.Item(idField))
                End If
            End If
            'end not archived chk
        Next

        ' Duplicates are reported as warnings with their count, e.g. a component entered three
        ' times gives one warning showing 3.
        For Each kvpDuplicate As KeyValuePair(Of String, Integer) In dctComponentCnt.Where(Function(d) d.Value > 1)
            sbWarn &= sLineSep & String.Format("Изделие {0} е въведено {1} пъти.", kvpDuplicate.Key, kvpDuplicate.Value)
        Next
        resMsgTpl = New Tuple(Of String, String)(sbErr, sbWarn)
        Return resMsgTpl
    End Function

    ''' <summary>
    ''' Posts each warehouse-request line as an outgoing warehouse operation. The line either uses
    ''' its stated lot or is split across candidate lots. Department receipts are added for
    ''' WHRequest, and a receiving lot is added for transfers. Running out of stock throws and posts
    ''' nothing further.
    ''' </summary>
    Public Function WHRequestPost(ds As RKbaseDataSet) As Boolean
        Dim drWHReq As DataRow
        Dim NewLotMasterID As Integer
        Dim oper As String
        Dim WHOper As WHOperation
        Dim sql As String
        Dim dtmp As New DataTable
        Dim adtmp As New SqlClient.SqlDataAdapter
        Dim drLotMaster As DataRow
        Dim InvOpID As Integer
        Dim autoAprOp As String

        Dim currFinalQty As Double
        Dim currFinalLotMasterID As Integer
        Dim nonComplitePostingFlag As Boolean = True

        Dim newLot As Lot
        Dim sWarn As String
        Dim apprByPassForLot As Boolean = False
        Dim ltm As Lot
        Try
            Dim RKDSMgr As New RKbaseDSManager(mConn, mTrans)
            RKDSMgr.Init("Warehouse", "WarehouseOperations", ds.CommonCalcs)
            RKDSMgr.LoadRecord(0, True)
            Dim comSqlCmd As SqlClient.SqlCommand
            comSqlCmd = New SqlClient.SqlCommand("", mConn, mTrans)
            If ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "R" Then
                oper = "WHRequest"
            ElseIf ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "S" Then
                If ds.SafeGet("WarehouseRequestHeader", "ShippingListType", 0) = "S" Then
                    oper = "SalesReq"
                ElseIf ds.SafeGet("WarehouseRequestHeader", "ShippingListType", 0) = "C" Then
                    oper = "InProcSent"
                ElseIf ds.SafeGet("WarehouseRequestHeader", "ShippingListType", 0) = "R" Then
                    oper = "Claim"
                Else
                    oper = "Ship"
                End If
            ElseIf ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "T" Then
                oper = "WHSent"
            ElseIf ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "I" Then
                oper = "Ship"
            End If

            For Each drWHReq In ds.Tables("WarehouseRequestDetail").Rows

                ' The bypass flag is reset for each line, so a machine line does not carry
                ' auto-approval over to the next.
                apprByPassForLot = False

                If drWHReq.RowState = DataRowState.Deleted Then
                    Continue For
                End If

                ' The linked sales-order release status is refreshed for every non-deleted line.
                If ds.SafeGet("SalesOrderReleaseID", drWHReq) <> Nothing Then
                    UpdateSORelStatus(ds.SafeGet("SalesOrderReleaseID", drWHReq))
                End If

                ' A line with a stated lot posts its whole quantity against that lot in one
                ' operation. The lot's quantity before the operation is remembered in
                ' currFinalQty.
                If ds.SafeGet("LotMasterID", drWHReq) <> Nothing Then
                    currFinalQty = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.fGetLotQty(@PARAM0)", ds.SafeGet("LotMasterID", drWHReq)))
                    nonComplitePostingFlag = True
                    currFinalLotMasterID = ds.SafeGet("LotMasterID", drWHReq)
                    WHOper = New WHOperation()
                    WHOper.Qty = ds.SafeGet("Qty", drWHReq)
                    WHOper.ContainerQty = ds.SafeGet("ContainerQty", drWHReq)
                    WHOper.LotMasterID = ds.SafeGet("LotMasterID", drWHReq)
                    WHOper.OperCode = oper
                    WHOper.Status = "1"
                    WHOper.OperDate = ds.SafeGet("WarehouseRequestHeader", "Date", 0)
                    WHOper.SourceID = ds.SafeGet("WarehouseRequestDetailID", drWHReq)
                    WHOper.ApprovedBy = ds.SafeGet("WarehouseRequestHeader", "GivenBy", 0)
                    WHOper.ApprovedOn = ds.SafeGet("WarehouseRequestHeader", "Date", 0)
                    WHOper.TechOrderID = ds.SafeGet("TechOrderID", drWHReq)
                    WHOper.Notes = ds.SafeGet("Notes", drWHReq)
                    LotHelper.CreateWHOperation(WHOper)

                    ' A WHRequest to a department with inventory control also records a WHRecv
                    ' inventory operation there. A line with a machine gets a linked RepairUsed
                    ' operation, and the first operation is closed.
                    If oper = "WHRequest" And ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0) <> Nothing And ds.SafeGet("Departments", "HasInventoryControl", 0) Then

                        If GetStr(drWHReq("MachineMasterID")) <> Nothing OrElse SettingBool("DontApprInvOper") Then
                            apprByPassForLot = True
                        End If

                        ' Auto-approval applies on bypass (a machine line or DontApprInvOper),
                        ' when the issuer is a materially responsible person of the department, or
                        ' for ShippingListType M. Otherwise InvOpersDefStatus is used, defaulting
                        ' to "0".
                        If apprByPassForLot Or CommonDAL.IsEmployeeMOL(ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0), ds.SafeGet("WarehouseRequestHeader", "GivenBy", 0)) Or ds.SafeGet("WarehouseRequestHeader", "ShippingListType", 0) = "M" Then
                            autoAprOp = "1"
                        Else
                            autoAprOp = SettingStr("InvOpersDefStatus", "0")
                        End If


                        InvOpID = LotHelper.CreateInvOperFromWHOper(ds.LocalSqlHelper, WHOper, "WHRecv", ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0), GetLong(drWHReq("WarehouseRequestDetailID")), autoAprOp, 0)
                        If GetStr(drWHReq("MachineMasterID")) <> Nothing Then
                            LotHelper.CreateInvOperFromWHOper(ds.LocalSqlHelper, WHOper, "RepairUsed", ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0), GetLong(drWHReq("WarehouseRequestDetailID")), autoAprOp, InvOpID)
                            LotHelper.SetInvOperClosedStatus(InvOpID)
                        End If
                    End If
                Else
                    Dim ind As Integer = 0
                    drLotMaster = Nothing
                    dtmp.Rows.Clear()
                    ' Without a stated lot, the wanted quantity is rounded to 5 decimals and drawn
                    ' from the lots returned by the query below.
                    Dim wantedQty As Double = ExternalFunc.afRound(ds.SafeGet("Qty", drWHReq), 5)

                    ' Candidate lots are open, have positive quantity and an accepted status, and
                    ' match the warehouse and entity. SOMatch is 1 for lots of this line's
                    ' sales-order release, which are taken first.
                    sql = "SELECT *,
CASE WHEN SOReleaseID=@PARAM4 THEN 1 ELSE 0 END AS SOMatch
FROM vLotMasterByDate WHERE WarehouseMasterID=@PARAM0 and EntityType=@PARAM1 
AND EntityID=@PARAM2 and  Qty>0 and isnull(Closed,0)=0 and 
OTKStatus IN('APPROVED','DONOTAPPR','APPRCIRC')"

                    ' In-process shipments only draw from lots that are in process.
                    If oper = "InProcSent" Then
                        sql &= " and LotStatus='InProc' and IsInProc>0"
                    End If

                    ' The quality filter is added only when the line states a quality, and a null
                    ' lot quality always passes.
                    If ds.SafeGet("Quality", drWHReq) <> Nothing Then
                        sql &= " and (Quality<=@PARAM3 or Quality is null) "
                    End If

                    ' WhOperLotPriority orders lots after SOMatch. LIFO, the default, sorts newest
                    ' LotDate first, FIFO oldest first, and SMF smallest quantity first. Any other
                    ' value leaves the order unspecified.
                    If SettingStr("WhOperLotPriority", "LIFO") = "LIFO" Then
                        sql &= " ORDER BY SOMatch DESC,LotDate DESC"
                    ElseIf SettingStr("WhOperLotPriority", "LIFO") = "FIFO" Then
                        sql &= " ORDER BY SOMatch DESC,LotDate"
                    ElseIf SettingStr("WhOperLotPriority") = "SMF" Then
                        sql &= " ORDER BY SOMatch DESC,Qty"
                    End If

                    GlobalMSSqlHelper.FillDataTable(dtmp, sql, False, ds.SafeGet("WarehouseRequestHeader", "WarehouseMasterID", 0), ds.SafeGet("EntityType", drWHReq), ds.SafeGet("EntityID", drWHReq), ds.SafeGet("Quality", drWHReq), ds.SafeGet("SalesOrderReleaseID", drWHReq))

                    ' Each lot gives the smaller of the remaining and the lot quantity: wanting 50
                    ' from lots of 30 and 40 posts 30 and then 20. Running past the last lot
                    ' throws the insufficient-stock exception.
                    Do While wantedQty > 0.0
                        If ind >= dtmp.Rows.Count Then
                            Throw New Exception("Недостатъчна наличност!")
                        End If
                        drLotMaster = dtmp.Rows(ind)

                        WHOper = New WHOperation()
                        WHOper.Qty = IIf(wantedQty < CommonRes.GetDbl(drLotMaster("Qty")), wantedQty, CommonRes.GetDbl(drLotMaster("Qty")))
                        WHOper.LotMasterID = CommonRes.GetInt(drLotMaster("LotMasterID"))
                        WHOper.OperCode = oper
                        WHOper.Status = "1"
                        WHOper.OperDate = ds.SafeGet("WarehouseRequestHeader", "Date", 0)
                        WHOper.SourceID = ds.SafeGet("WarehouseRequestDetailID", drWHReq)
                        WHOper.ApprovedBy = ds.SafeGet("WarehouseRequestHeader", "GivenBy", 0)
                        WHOper.ApprovedOn = ds.SafeGet("WarehouseRequestHeader", "Date", 0)
                        WHOper.Notes = ds.SafeGet("Notes", drWHReq)
                        LotHelper.CreateWHOperation(WHOper)

                        If oper = "WHRequest" And ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0) <> Nothing And ds.SafeGet("Departments", "HasInventoryControl", 0) Then

                            If GetStr(drWHReq("MachineMasterID")) <> Nothing OrElse SettingBool("DontApprInvOper") Then
                                apprByPassForLot = True
                            End If

                            ' This path decides approval from bypass or the issuer's role.
                            ' AutoConfirmInventoryOperations then forces approval, and
                            ' InvOpersDefStatus and ShippingListType M play no part here.
                            If apprByPassForLot Or CommonDAL.IsEmployeeMOL(ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0), ds.SafeGet("WarehouseRequestHeader", "GivenBy", 0)) Then
                                autoAprOp = "1"
                            Else
                                autoAprOp = "0"
                            End If

                            If SettingBool("AutoConfirmInventoryOperations") Then
                                autoAprOp = "1"
                            End If

                            InvOpID = LotHelper.CreateInvOperFromWHOper(ds.LocalSqlHelper, WHOper, "WHRecv", ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0), GetLong(drWHReq("WarehouseRequestDetailID")), autoAprOp, 0)
                            If GetStr(drWHReq("MachineMasterID")) <> Nothing Then
                                LotHelper.CreateInvOperFromWHOper(ds.LocalSqlHelper, WHOper, "RepairUsed", ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0), GetLong(drWHReq("WarehouseRequestDetailID")), autoAprOp, InvOpID)
                                LotHelper.SetInvOperClosedStatus(InvOpID)
                            End If

                            ' The warning goes to each materially responsible person of the
                            ' department, but only when DeptMOLInventoryNotification is on and the
                            ' operation was not auto-approved.
                            sWarn = My.Resources.CustCommon.strOper & InvOpID.ToString & My.Resources.CustCommon.strForReceiving & ds.SafeGet("EntityID", drWHReq) & My.Resources.CustCommon.strWaitingAppr2
                            Dim tblDepMol As DataTable = GlobalMSSqlHelper.LoadDataTable("select * from DepartmentMOL where DepartmentID=@PARAM0", False, ds.SafeGet("WarehouseRequestHeader", "DepartmentID", 0))

                            For Each dr As DataRow In tblDepMol.Rows
                                If SettingBool("DeptMOLInventoryNotification") And autoAprOp <> "1" Then
                                    WarningHelper.SendWarning(WarningType.View, "InventoryOperations", "Manufacturing", "InventoryOperations.ID", GetInt(dr("EmployeeNo")), 0, False, 0, sWarn, InvOpID)
                                End If
                            Next dr
                        End If

                        ' Both sides are rounded to 5 decimals. Less wanted than the lot holds
                        ' ends the loop, and otherwise the difference remains: 50 − 30 = 20.
                        wantedQty = CDbl(IIf(ExternalFunc.afRound(wantedQty, 5) < ExternalFunc.afRound(GetDbl(drLotMaster("Qty")), 5), 0, ExternalFunc.afRound(wantedQty - GetDbl(drLotMaster("Qty")), 5)))
                        ind += 1
                    Loop

                    ' With exactly one lot used, the transfer copies that lot. With several, the
                    ' flag is cleared and the last lot used (drLotMaster) is copied.
                    If ind = 1 Then
                        nonComplitePostingFlag = True
                        currFinalQty = GetDbl(drLotMaster("Qty"))
                        currFinalLotMasterID = GetInt(drLotMaster("LotMasterID"))
                    Else
                        nonComplitePostingFlag = False

                    End If
                End If

                ' Transfers (type T) open a new lot in NewWarehouseMasterID. It copies the lot
                ' number, status, approval, quality, incompatibility and MfgLot from the source
                ' lot, and a WHRecv for the line quantity is posted into it.
                If ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "T" AndAlso (nonComplitePostingFlag OrElse drLotMaster IsNot Nothing) Then
                    newLot = New Lot

                    If nonComplitePostingFlag Then
                        ltm = New Lot(currFinalLotMasterID)
                        newLot.LotNo = ltm.LotNo
                        newLot.Status = ltm.Status
                        newLot.ApprovedBy = ltm.ApprovedBy
                        newLot.ApprovedOn = ltm.ApprovedOn
                        newLot.Quality = ltm.Quality
                        newLot.IncompatibilityID = ltm.IncompatibilityID
                        newLot.MfgLotID = ltm.MfgLotID
                    Else
                        ltm = New Lot(GetInt(drLotMaster("LotMasterID")))
                        newLot.LotNo = ltm.LotNo
                        newLot.Status = ltm.Status
                        newLot.ApprovedBy = ltm.ApprovedBy
                        newLot.ApprovedOn = ltm.ApprovedOn
                        newLot.Quality = ltm.Quality
                        newLot.IncompatibilityID = ltm.IncompatibilityID
                        newLot.MfgLotID = ltm.MfgLotID
                    End If
                    newLot.Closed = 0
                    newLot.Location = Nothing
                    newLot.WHMasterID = ds.SafeGet("WarehouseRequestHeader", "NewWarehouseMasterID", 0)
                    newLot.EntityType = GetStr(drWHReq("EntityType"))
                    newLot.EntityID = GetStr(drWHReq("EntityID"))
                    ' The new lot's ID is read from the dataset that CreateLot returns.
                    NewLotMasterID = LotHelper.CreateLot(newLot, True).SafeGet("LotMaster", "LotMasterID", 0)
                    WHOper = New WHOperation()
                    WHOper.Qty = ds.SafeGet("Qty", drWHReq)
                    WHOper.LotMasterID = NewLotMasterID
                    WHOper.OperCode = "WHRecv"
                    WHOper.Status = "1"
                    WHOper.OperDate = ds.SafeGet("WarehouseRequestHeader", "Date", 0)
                    WHOper.SourceID = ds.SafeGet("WarehouseRequestDetailID", drWHReq)
                    WHOper.ApprovedBy = ds.SafeGet("WarehouseRequestHeader", "RequestFrom", 0)
                    WHOper.ApprovedOn = Nothing
                    WHOper.Notes = ds.SafeGet("Notes", drWHReq)
                    LotHelper.CreateWHOperation(WHOper)

                    If ds.SafeGet("WarehouseRequestHeader", "RequestFrom", 0) <> CommonRes.CurrentUser.EmployeeID Then

                        Dim sName As String
                        Select Case newLot.EntityType
                            Case "Comp" : sName = "изделие"
                            Case "Matl", "Mats" : sName = "материал"
                            Case "Inst" : sName = "инструмент"
                            Case "MIns" : sName = "мерител"
                        End Select

                        Dim strSoNum As String
                        If newLot.MfgLotID <> Nothing Then
                            strSoNum = GlobalMSSqlHelper.ExecuteScalar("select exact.fMfgLotSOStr(@PARAM0)", newLot.MfgLotID)
                        End If
                    End If

                End If

            Next drWHReq

            Return True
        Catch ex As SqlClient.SqlException
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Calculates salePrice for each entityID in warehouse request returns datatable with nullvars and calculated price, priceExplanation and currency.
    ''' </summary>
    ''' <param name="folderID"></param>
    ''' <param name="priceProfileID"></param>
    ''' <param name="partnersID"></param>
    ''' <param name="warehouseMasterID"></param>
    ''' <param name="qty"></param>
    ''' <param name="saleDate"></param>
    ''' <param name="currencyID"></param>
    ''' <param name="unitCode"></param>
    ''' <returns>Datatable with fieldnames like "Price_i" where 'i' is the priceProfile ID,
    ''' "Customer_Price" is based on  given partnersID if not null</returns>
    Public Shared Function Report_Prices2(componentID As String, folderID As Integer?, priceProfileID As Integer?, partnersID As Integer?, warehouseMasterID As Integer?, qty As Integer?, saleDate As Date?, currencyID As String, unitCode As String, companyID As Integer?) As DataTable
        Dim resTable As DataTable
        Dim sql As String

        Dim lstPriceProfiles As New List(Of Integer)

        ' A missing company defaults to 1.
        If Not companyID.HasValue Then
            companyID = 1
        End If
        ' A given profile yields a single price column. Otherwise there is one column per row of
        ' PriceProfile.
        If priceProfileID.HasValue Then
            lstPriceProfiles.Add(priceProfileID.Value)
        Else
            Dim tblPriceProfiles As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT ID, Name FROM PriceProfile", False)
            For Each drPriceprofile As DataRow In tblPriceProfiles.Rows
                lstPriceProfiles.Add(CommonRes.GetInt(drPriceprofile("ID")))
            Next
        End If
        ' A blank currency defaults to BGN, and every row's CurrencyID column is filled with it.
        If String.IsNullOrEmpty(currencyID) Then currencyID = "BGN"

        ' Components are filtered by folder (null means all) and by ID prefix (blank means all).
        ' The unit parameter, when given, replaces each component's own unit.
        sql = "SELECT c.ID, c.ClassID, c.Description, ISNULL(@PARAM2, c.UnitCode) AS UnitCode, c.LENGTH, c.NET_WEIGHT
FROM  vComponentWithAttributes c 
WHERE 
(@PARAM0 is NULL or exact.ContainedInFolder(@PARAM0, c.ID)=1) 
AND (ISNULL(@PARAM1, '')='' OR c.ID LIKE @PARAM1 +'%')"

        resTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, folderID, componentID, unitCode)
        resTable.Columns.Add("CustomerPrice", GetType(Double))
        resTable.Columns.Add("PriceExplanation", GetType(String))
        Dim nPriceProfileID As Integer
        For Each nPriceProfileID In lstPriceProfiles
            ' Each price column is named Price_<profile ID> and captioned with the profile's Name.
            resTable.Columns.Add(String.Format("Price_{0}", nPriceProfileID), GetType(Double)).Caption = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT Name FROM PriceProfile WHERE ID=@PARAM0", nPriceProfileID)
        Next
        resTable.Columns.Add("CurrencyID", GetType(String))


        Dim nRowIndex As Integer = 0
        For Each dr As DataRow In resTable.Rows
            nRowIndex += 1
            TelrariaCommon.ShowProgress("Изчисляване на цени", resTable.Rows.Count, nRowIndex)
            Try
                If partnersID > 0 Then
                    ' The customer price is looked up by partner with no profile and dated today,
                    ' while profile prices below use the server date. Qty is passed as given here
                    ' but defaults to 0 below.
                    Dim saleTableCust As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM dbo.FindSalePrice(@PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5, @PARAM6, @PARAM7, @PARAM8)", False, Nothing, partnersID, warehouseMasterID, dr("ID"), currencyID, saleDate.GetValueOrDefault(Date.Today), qty, unitCode, companyID)
                    If saleTableCust.Rows.Count > 0 Then dr("CustomerPrice") = saleTableCust.Rows(0)("Price")
                End If
                For Each nPriceProfileID In lstPriceProfiles
                    Dim saleTable As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM dbo.FindSalePrice(@PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5, @PARAM6, @PARAM7, @PARAM8)", False, nPriceProfileID, Nothing, warehouseMasterID, dr("ID"), currencyID, saleDate.GetValueOrDefault(CommonRes.GetServerDatePart), qty.GetValueOrDefault, unitCode, companyID)
                    ' Only the first row returned by FindSalePrice is used. An empty result leaves
                    ' that price column null.
                    If saleTable.Rows.Count > 0 Then dr(String.Format("Price_{0}", nPriceProfileID)) = saleTable.Rows(0)("Price")
                Next
                dr("CurrencyID") = currencyID
            Catch ex As Exception
            End Try
        Next
        Return resTable
    End Function

    ''' <summary>
    ''' Runs the ScaleNoteSimple report on the shared connection, with the scale-note ID as its
    ''' first parameter and the destination passed through.
    ''' </summary>
    Public Shared Sub PrintScaleNoteSimple(id As Long, Optional destination As Integer = 0)
        Dim rep As New RKbaseControlLib.frmRep

        rep.ItemProperties("Name") = "ScaleNoteSimple"
        rep.ItemProperties("Title") = "Кантарна бележка"
        rep.ItemProperties("Copies") = 0
        rep.ItemProperties("Destination") = destination
        rep.ItemProperties("Parameter1") = id
        rep.Connection = GlobalMSSqlHelper.Connection
        rep.Execute()
    End Sub

    ''' <summary>
    ''' Approves selected rows in data.selectedREows, acctapprovedby and acctapprovedon fields
    ''' </summary>
    ''' <returns> True if success, false on fail.</returns>
    Public Shared Function ApproveSupplInvoice(data As RKbaseCommon.ActionData) As Boolean
        ' Exiting here returns False, the Boolean default, as do the cancelled confirmation and
        ' the caught database error below.
        If data.SelectedRows.Count = 0 Then
            Exit Function
        End If
        Dim issueDate As Date = GetServerDatePart()
        ' Only administrators or users in the APPROVE_SUPPLINV role may approve.
        If Not CurrentUser.IsAdmin() AndAlso Not CurrentUser.IsInRole("APPROVE_SUPPLINV", False) Then
            MsgBox("Нямате права за одобрение на фактури за плащане!", vbOKOnly, "DraroVo")
            Return False
        End If
        Dim msg As MsgBoxResult = MsgBox(String.Format("Ще бъдат одобрени за плащане {0} документа. " & vbNewLine & "Сигурни ли сте че желаете да продължите?", data.SelectedRows.Count), vbYesNo, "DraroVo")
        If msg <> MsgBoxResult.Yes Then
            Exit Function
        End If

        Dim sql As String
        ' Each approved invoice records the current employee, the server date and SecurityStatus
        ' APPR.
        sql = "UPDATE SupplierInvoiceMaster SET AcctApprovedBy=@PARAM1,AcctApprovedOn=@PARAM2,SecurityStatus='APPR' WHERE SupplierInvoiceID=@PARAM0"

        ' All selected invoices are updated in one transaction. A SqlException rolls back every
        ' update, is logged, and returns False.
        MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()
        Try
            For Each rv As DataRowView In data.SelectedRows
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, rv("SupplierInvoiceID"), CurrentUser.EmployeeID, issueDate)
            Next
            MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()
        Catch ex As SqlClient.SqlException
            MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
            ErrHandler.LogErr(ex)
            Exit Function
        End Try

        Return True
    End Function
End Class
