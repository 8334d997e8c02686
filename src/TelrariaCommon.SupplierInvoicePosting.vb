' Posts supplier invoices, their payments and their goods receipts into the TRANSACT ledger
' through mtbTrans and AddTrans, and keeps the invoice status fields current. Quantity posting
' deletes an invoice's earlier SIQty rows and then spreads each of its lines over matching lines
' of the linked proformas, oldest proforma first. Payment and receipt posting first reverse the
' document's SIPay or RecSI rows with UndoTrans. They then add each line to DirectPaidAmt or
' DirectRecvAmt and write new rows. The three methods that build ledger rows call InitTrans before
' any NewRow, and each calls the CommonDAL status updaters after changing the database.
Imports System.Data.SqlClient
Imports RKbaseCommon
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.MSSqlHelper

Partial Public Class TelrariaCommon
    ''' <summary>
    ''' Returns True when LotMaster already has at least one row with this LotNo in this warehouse,
    ''' and False otherwise.
    ''' </summary>
    Public Shared Function ChecLotNoExists(LotNo As String, WarehouseMasterID As String) ' check ob die LotNo schon existiert
        If CInt(GlobalMSSqlHelper.ExecuteScalar("select count(*) from LotMaster where LotNo=@PARAM0 and WarehouseMasterID=@PARAM1", LotNo, WarehouseMasterID)) > 0 Then Return True Else Return False
    End Function
    Public Function SupplInvAmtPostInvoice(ds As RKbaseDataSet) As Boolean
        Dim dtProforms As New DataTable
        Dim sSQL As String
        Try
            Dim InvoiceAmt As Double = ds.SafeGet("SupplierInvoiceMaster", "InvoiceAmt") + ds.SafeGet("SupplierInvoiceMaster", "VATAmt")
            sSQL = "SELECT sum(Amount) FROM SupplierPayDetl WHERE SupplierInvoiceID=@PARAM0"
            Dim PaidAmt As Double = GetDbl(GlobalMSSqlHelper.ExecuteScalar(sSQL, ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID")))
            Dim AmtToAssign As Double = ds.SafeGet("SupplierInvoiceMaster", "InvoiceAmt") + ds.SafeGet("SupplierInvoiceMaster", "VATAmt") - PaidAmt
            Dim sWC As String = "ProformID<>" & ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID")
            ' Recomputes the paid status of this invoice from the database; this method writes no
            ' ledger rows.
            CommonDAL.UpdatePaidStatus(ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID"))
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Gives each invoice line a share of the open quantity on matching proforma lines. Quantity is
    ''' the share claimed from a proforma line, and Quantity2 is the part of that share already
    ''' covered by receipts booked against the proforma line.
    ''' </summary>
    Public Function SupplInvQtyPostInvoice(ds As RKbaseDataSet) As Boolean
        Dim dtProforms As New DataTable
        Dim sSQL As String
        Try
            ' Must run before mtbTrans.NewRow is used below.
            InitTrans()

            ' The join on sid.SupplierInvoiceID=sip.ProformID returns the proforma's own lines
            ' with the proforma's date. Excluding ProformID equal to this invoice keeps the
            ' invoice from matching against itself.
            sSQL = "SELECT sip.ProformID,sid.SupplierInvoiceDetailID,sid.EntityType,sid.EntityID,sid.Qty, sim.InvoiceDate" &
                " FROM SupplierInvoiceDetail as sid JOIN SupplierInvoiceToProform as sip ON sid.SupplierInvoiceID=sip.ProformID" &
                " JOIN SupplierInvoiceMaster as sim ON sim.SupplierInvoiceID=sid.SupplierInvoiceID" &
                " WHERE sip.InvoiceID=@PARAM0 and sip.ProformID<>@PARAM0 "
            GlobalMSSqlHelper.FillDataTable(dtProforms, sSQL, False, ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID"))
            'Reihenfolge der Zuordnung: nach Datum des Invoice (Lieferschein)
            Dim QtyRemaining As Double
            ' Deleted rows are included so their ledger rows can be removed. Ascending ID order
            ' lets earlier lines of this invoice claim proforma quantity first, which fits the
            ' MasterID<= tie-break in the sums below.
            For Each row As DataRow In ds.Tables("SupplierInvoiceDetail").Select("1=1", "SupplierInvoiceDetailID ASC", DataViewRowState.CurrentRows Or DataViewRowState.Deleted)
                If row.RowState <> DataRowState.Deleted Then
                    ' Clears this line's earlier claims so reposting does not count them twice and
                    ' the sums below see only other lines' claims.
                    sSQL = "DELETE FROM TRANSACT WHERE [Tran ID]='SIQty' AND MasterID=@PARAM0"
                    GlobalMSSqlHelper.ExecuteNonQuery(sSQL, ds.SafeGet("SupplierInvoiceDetailID", row))
                    ' A proforma line matches only when both EntityID and EntityType are equal;
                    ' the values go into a DataTable filter expression.
                    Dim sWC As String = "EntityID='" & ds.SafeGet("EntityID", row) & "' and EntityType='" & ds.SafeGet("EntityType", row) & "'"
                    Dim QtyToAssign As Double = ds.SafeGet("Qty", row)
                    sSQL = "SELECT sum(Qty) FROM ReceiptToRelease WHERE SupplierInvoiceDetailID=@PARAM0"
                    Dim QtyReceived As Double = GetDbl(GlobalMSSqlHelper.ExecuteScalar(sSQL, ds.SafeGet("SupplierInvoiceDetailID", row)))
                    ' This is the line's quantity not yet received directly; it caps the total
                    ' Quantity2 this line can take across all proforma lines.
                    QtyRemaining = ds.SafeGet("Qty", row) - QtyReceived

                    Dim drtransact As DataRow
                    For Each rowProform As DataRow In dtProforms.Select(sWC, "InvoiceDate ASC,SupplierInvoiceDetailID ASC")
                        Dim rowFound As Boolean = False
                        Dim QtyAssigned, QtyAssigned2 As Double
                        sSQL = "SELECT sum(Quantity) FROM TRANSACT as t" &
                            " JOIN SupplierInvoiceDetail as sid ON sid.SupplierInvoiceDetailID=t.MasterID" &
                            " JOIN SupplierInvoiceMaster as sim " &
                            "  ON sim.SupplierInvoiceID=sid.SupplierInvoiceID" &
                            " WHERE [Tran ID]='SIQty' and SourceID=@PARAM0 and" &
                            " (sim.InvoiceDate<@PARAM1 or (sim.InvoiceDate=@PARAM1 and t.MasterID<=@PARAM2)) "
                        ' Sums what invoice lines ordered before or at this one have already
                        ' claimed from this proforma line. An earlier invoice date comes first,
                        ' and on the same date the lower detail ID comes first.
                        QtyAssigned = GetDbl(GlobalMSSqlHelper.ExecuteScalar(sSQL, GetInt(rowProform("SupplierInvoiceDetailID")), ds.SafeGet("SupplierInvoiceMaster", "InvoiceDate"), ds.SafeGet("SupplierInvoiceDetailID", row)))
                        ' When the line needs more than the proforma line has open, it takes all
                        ' the open quantity and carries the rest on. Example: line Qty 10 and
                        ' proforma Qty 6 with 2 claimed gives Quantity 4 and leaves 6. If the next
                        ' proforma line has 8 open, the else branch takes all 6.
                        If QtyToAssign > 0 And GetDbl(rowProform("Qty")) - QtyAssigned > 0 And QtyToAssign > GetDbl(rowProform("Qty")) - QtyAssigned Then
                            rowFound = True
                            drtransact = mtbTrans.NewRow
                            drtransact("Tran ID") = "SIQty"
                            drtransact("Quantity") = GetDbl(rowProform("Qty")) - QtyAssigned
                            drtransact("MasterID") = ds.SafeGet("SupplierInvoiceDetailID", row)
                            drtransact("SourceID") = GetInt(rowProform("SupplierInvoiceDetailID"))
                            drtransact("Process Date") = Date.Now
                            QtyAssigned2 = GetDbl(rowProform("Qty")) - QtyAssigned
                            QtyToAssign = QtyToAssign - GetDbl(rowProform("Qty")) + QtyAssigned
                        ElseIf QtyToAssign > 0 And GetDbl(rowProform("Qty")) - QtyAssigned > 0 Then
                            rowFound = True
                            drtransact = mtbTrans.NewRow
                            drtransact("Tran ID") = "SIQty"
                            drtransact("Quantity") = QtyToAssign
                            drtransact("MasterID") = ds.SafeGet("SupplierInvoiceDetailID", row)
                            drtransact("SourceID") = GetInt(rowProform("SupplierInvoiceDetailID"))
                            drtransact("Process Date") = Date.Now
                            QtyAssigned2 = QtyToAssign
                            QtyToAssign = 0
                        End If
                        ' Applies the same ordering to Quantity2 to find how much of the proforma
                        ' line's received quantity is already passed on.
                        sSQL = "SELECT sum(Quantity2) FROM TRANSACT as t" &
                            " JOIN SupplierInvoiceDetail as sid ON sid.SupplierInvoiceDetailID=t.MasterID" &
                            " JOIN SupplierInvoiceMaster as sim " &
                            "  ON sim.SupplierInvoiceID=sid.SupplierInvoiceID" &
                            " WHERE [Tran ID]='SIQty' and SourceID=@PARAM0 and" &
                            " (sim.InvoiceDate<@PARAM1 or (sim.InvoiceDate=@PARAM1 and t.MasterID<=@PARAM2)) "
                        QtyAssigned = GetDbl(GlobalMSSqlHelper.ExecuteScalar(sSQL, GetInt(rowProform("SupplierInvoiceDetailID")), ds.SafeGet("SupplierInvoiceMaster", "InvoiceDate"), ds.SafeGet("SupplierInvoiceDetailID", row)))
                        sSQL = "SELECT sum(Qty) FROM ReceiptToRelease WHERE SupplierInvoiceDetailID=@PARAM0"
                        ' Reuses QtyReceived for the proforma line's receipts; QtyRemaining keeps
                        ' the value taken from this invoice line.
                        QtyReceived = GetDbl(GlobalMSSqlHelper.ExecuteScalar(sSQL, GetInt(rowProform("SupplierInvoiceDetailID"))))
                        ' Both branches yield the smallest of the received quantity not yet passed
                        ' on, this share and QtyRemaining. Example: proforma received 5 with 1
                        ' passed on, share 4 and QtyRemaining 10 give Quantity2 4, and
                        ' QtyRemaining becomes 6.
                        If QtyAssigned2 > 0 And QtyReceived - QtyAssigned > 0 And QtyRemaining > 0 And rowFound Then
                            If QtyRemaining > (QtyReceived - QtyAssigned) Then
                                drtransact("Quantity2") = Math.Min((QtyReceived - QtyAssigned), QtyAssigned2)
                                QtyRemaining -= Math.Min((QtyReceived - QtyAssigned), QtyAssigned2)
                            Else
                                drtransact("Quantity2") = Math.Min(QtyRemaining, QtyAssigned2)
                                QtyRemaining -= Math.Min(QtyRemaining, QtyAssigned2)
                            End If
                        ElseIf rowFound Then
                            drtransact("Quantity2") = 0
                        End If
                        ' The proforma line and its master get their receipt status refreshed even
                        ' when no row was claimed from them.
                        If rowFound Then AddTrans(drtransact)
                        CommonDAL.UpdateSIRecvStatusDetl(GetInt(rowProform("SupplierInvoiceDetailID")))
                        CommonDAL.UpdateSIRecvStatusMaster(GetInt(rowProform("ProformID")))
                    Next
                    CommonDAL.UpdateSIRecvStatusDetl(ds.SafeGet("SupplierInvoiceDetailID", row))
                Else
                    ' A deleted row can only be read through its Original version, so its old ID
                    ' is taken from there.
                    sSQL = "DELETE FROM TRANSACT WHERE MasterID=@PARAM0 and [Tran ID]='SIQty'"
                    GlobalMSSqlHelper.ExecuteNonQuery(sSQL, GetInt(row("SupplierInvoiceDetailID", DataRowVersion.Original)))
                End If
            Next
            ' Runs once after all lines, so the invoice header reflects every line's refreshed
            ' status.
            CommonDAL.UpdateSIRecvStatusMaster(ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID"))
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reposts a supplier payment. It reverses the payment's SIPay rows, then writes one new row
    ''' per remaining line with the payment as MasterID and the invoice as SourceID.
    ''' </summary>
    Public Function SIPaymentPost(ds As RKbaseDataSet) As Boolean
        Dim sSQL As String
        Dim drTrans As DataRow
        Dim isdeleted As Boolean = True
        Try
            InitTrans()
            'Zuerst alle bestehenden Transakte rückgängig machen
            UndoTrans("SIPay", ds.SafeGet("SupplierPay", "SupplierPayID"), Nothing)
            ' Adds to the stored DirectPaidAmt rather than replacing it; isnull treats a null
            ' column or null amount as zero.
            sSQL = "UPDATE SupplierInvoiceMaster SET DirectPaidAmt=isnull(DirectPaidAmt,0) + isnull(@PARAM0,0) WHERE SupplierInvoiceID=@PARAM1"
            For Each drDetl As DataRow In ds.Tables("SupplierPaydetl").Rows
                If drDetl.RowState <> DataRowState.Deleted Then
                    ' Reduction lines leave DirectPaidAmt alone and refresh the invoice status
                    ' using the line's InvoiceType instead.
                    If Not GetBool(drDetl("IsReduction")) Then
                        GlobalMSSqlHelper.ExecuteNonQuery(sSQL, GetDbl(drDetl("Amount")), GetLong(drDetl("SupplierInvoiceID")))
                        CommonDAL.UpdatePaidStatus(GetLong(drDetl("SupplierInvoiceID")))
                    Else
                        CommonDAL.UpdateInvoiceStatus(GetLong(drDetl("SupplierInvoiceID")), GetStr(drDetl("InvoiceType")))
                    End If
                    ' Every line that is not deleted gets an SIPay row, reductions included.
                    drTrans = mtbTrans.NewRow
                    drTrans("Tran ID") = "SIPay"
                    drTrans("MasterID") = ds.SafeGet("SupplierPay", "SupplierPayID")
                    drTrans("Quantity") = GetDbl(drDetl("Amount"))
                    drTrans("SourceID") = GetLong(drDetl("SupplierInvoiceID"))
                    drTrans("Process Date") = DateTime.Now
                    AddTrans(drTrans)
                    isdeleted = False
                ElseIf drDetl.RowState = DataRowState.Deleted Then
                    ' A removed line only has the paid status of its former invoice refreshed,
                    ' read through the Original version.
                    CommonDAL.UpdatePaidStatus(GetLong(drDetl("SupplierInvoiceID", DataRowVersion.Original)))
                End If
            Next
            Return True
        Catch ex As SqlClient.SqlException
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Reposts a goods receipt against supplier invoice lines. It reverses the receipt's RecSI
    ''' rows, then adds each line's Qty to the invoice line and writes a ledger row for each
    ''' accepted line.
    ''' </summary>
    Public Function ReceiptToSIPost(ds As RKbaseDataSet) As Boolean
        Dim sSQL As String
        Dim drTrans As DataRow
        Try
            InitTrans()
            'Zuerst alle bestehenden Transakte rückgängig machen
            UndoTrans("RecSI", ds.SafeGet("Receipt", "ReceiptID"), Nothing)
            sSQL = "UPDATE SupplierInvoiceDetail SET DirectRecvAmt=isnull(DirectRecvAmt,0) + isnull(@PARAM0,0) WHERE SupplierInvoiceDetailID=@PARAM1"
            For Each drDetl As DataRow In ds.Tables("ReceiptToRelease").Rows
                If drDetl.RowState <> DataRowState.Deleted Then
                    ' Rejected lines still add to DirectRecvAmt and refresh the line status; only
                    ' their ledger row is skipped.
                    GlobalMSSqlHelper.ExecuteNonQuery(sSQL, ds.SafeGet("Qty", drDetl), ds.SafeGet("SupplierInvoiceDetailID", drDetl))
                    CommonDAL.UpdateSIRecvStatusDetl(ds.SafeGet("SupplierInvoiceDetailID", drDetl))
                    If GetBool(drDetl("Rejected")) = False Then
                        drTrans = mtbTrans.NewRow
                        drTrans("Tran ID") = "RecSI"
                        drTrans("MasterID") = ds.SafeGet("Receipt", "ReceiptID")
                        drTrans("Quantity") = GetForParam(ds.SafeGet("Qty", drDetl))
                        drTrans("SourceID") = GetForParam(ds.SafeGet("SupplierInvoiceDetailID", drDetl))
                        drTrans("Process Date") = DateTime.Now
                        AddTrans(drTrans)
                    End If
                ElseIf drDetl.RowState = DataRowState.Deleted Then
                    ' A deleted row's invoice line ID comes from the Original version so that
                    ' line's status can be recomputed without it.
                    CommonDAL.UpdateSIRecvStatusDetl(GetInt(drDetl("SupplierInvoiceDetailID", DataRowVersion.Original)))
                End If
            Next
            ' The header status is refreshed for the invoice named on the receipt table, after all
            ' lines are processed.
            CommonDAL.UpdateSIRecvStatusMaster(ds.SafeGet("RECEIPT", "SupplierInvoiceID"))
            Return True
        Catch ex As SqlClient.SqlException
            Throw ex
        End Try
    End Function

End Class
