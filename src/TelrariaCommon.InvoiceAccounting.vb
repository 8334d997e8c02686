' Posts a customer invoice to the general ledger and works out the analytic dimensions that split
' an invoice between the MAN and COM ad-unit dimensions. InvoiceCounting reads an already loaded
' invoice data set, deletes the invoice's previous journal, and writes a new journal made of
' client, advance, product and VAT lines. GetInvoiceDimensions loads the invoice itself and
' repeats the same dimension and weight calculation without posting anything.
' GetSupplInvoiceDimensions does the same kind of lookup for supplier invoices. Option Compare
' Text makes the "=" and Select Case string tests below case-insensitive.
Option Compare Text

Imports System.Data.SqlClient
Imports RKbaseCommon
Imports RKbaseCommon.CommonConstants
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.CommonHelper
Imports RKbaseFiscDev

Partial Public Class TelrariaCommon

    ''' <summary>
    ''' Expects ds to hold InvoiceMaster, InvoiceDetail, Partners and VIEW tables, and reads the
    ''' header values from row 0 of each. It returns False without touching the ledger when the
    ''' period is closed, and True otherwise.
    ''' </summary>
    Public Shared Function InvoiceCounting(ds As RKbaseCommon.RKbaseDataSet) As Boolean
        ' The old journal is removed only while the invoice date's period is open, so reposting
        ' replaces the previous entries instead of duplicating them.
        If Not IsYPClosed(ds.SafeGet("InvoiceMaster", "InvoiceDate", 0)) Then
            Dim sql = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, GetStr(ds.SafeGet("InvoiceMaster", "InvoiceID", 0)), "Invoice")
        Else
            ' Exit Function leaves the default return value, so callers see False for a closed
            ' period.
            Exit Function
        End If
        ' When the invoice carries its own main dimensions, they override the customer-type choice
        ' below.
        Dim InvDims As JournalDetailAttributeCollection = JournalDetailAttributeCollection.FromXML(GetStr(ds.SafeGet("InvoiceMaster", "MainDimension", 0)))
        Dim ActDims As New JournalDetailAttributeCollection
        Dim CustomerType As String

        Dim ADUM As JournalDetailAttributeCollection = GetAdUnitDimension("MAN")
        Dim ADUC As JournalDetailAttributeCollection = GetAdUnitDimension("COM")

        If InvDims.Count > 0 Then
            ActDims.MergeDimensions(InvDims)
        Else
            ' A Partners.CustomerType of "I" maps to the MAN dimension and any other value maps to
            ' COM. CustomerType stays unset when the invoice has its own dimensions, and the loop
            ' never reads it in that case.
            If ds.SafeGet("Partners", "CustomerType", 0) = "I" Then
                ActDims = ADUM
                CustomerType = "M"
            Else
                ActDims = ADUC
                CustomerType = "C"
            End If
        End If

        ' One header is created per posting, keyed by the "Invoice" journal code and the
        ' InvoiceID. This is the same pair the delete above uses.
        Dim NewInv As New JournalHeader("Invoice", ds.SafeGet("InvoiceMaster", "InvoiceID", 0), ds.SafeGet("InvoiceMaster", "InvoiceDate", 0), Nothing, ds.SafeGet("VIEW", "Reference", 0), "1")
        Select Case ds.SafeGet("InvoiceMaster", "CountingType", 0)
            Case "BG", "BGNoVAT"
                ' Invoice type "A" posts only the debit to the client account and the credit to
                ' the client advance account, with no product lines.
                If ds.SafeGet("InvoiceMaster", "InvoiceType", 0) = "A" Then
                    NewInv.AddDetail(RKbaseCommon.AccountHelper.DebitStr, ds.SafeGet("VIEW", "ClientAccKey", 0), ds.SafeGet("VIEW", "ClientAmtDt", 0), ds.SafeGet("VIEW", "ClientQtyDt", 0), , , , ActDims)
                    NewInv.AddDetail(RKbaseCommon.AccountHelper.CreditStr, ds.SafeGet("VIEW", "ClientAdvAccKey", 0), ds.SafeGet("VIEW", "ClientAdvAmtCt", 0), ds.SafeGet("VIEW", "ClientAdvQtyCt", 0), , , , ActDims)
                Else
                    ' sumInv collects amounts tagged COM and sumCost collects amounts tagged MAN.
                    ' Both are used to decide whether the client line must be split.
                    Dim sumInv As Double
                    Dim sumCost As Double
                    For Each rr As DataRow In ds.Tables("InvoiceDetail").Rows
                        If rr.RowState <> DataRowState.Deleted Then
                            Dim tmpDims As JournalDetailAttributeCollection
                            If InvDims.Count > 0 Then
                                tmpDims = InvDims
                            ElseIf GetStr(ds.SafeGet("ProdAccKey", rr)).StartsWith("702") Then
                                tmpDims = ADUC
                                sumInv += ds.SafeGet("AmountBGN", rr)
                            Else
                                tmpDims = ActDims
                                ' For a COM customer, every non-702 row also counts toward sumInv,
                                ' so sumCost stays 0 and no split happens.
                                If CustomerType = "C" Then
                                    sumInv += ds.SafeGet("AmountBGN", rr)
                                Else
                                    sumCost += ds.SafeGet("AmountBGN", rr)
                                End If
                            End If
                            NewInv.AddDetail(RKbaseCommon.AccountHelper.CreditStr, ds.SafeGet("ProdAccKey", rr), ds.SafeGet("AmountBGN", rr), ds.SafeGet("Qty", rr), , , ds.SafeGet("EntityID", rr), tmpDims)
                        End If
                    Next
                    ' A split is needed only when both sums reach 0.01. Example: an "I" customer
                    ' with a 702 row of 300 and another row of 100 gives sumInv 300 and sumCost
                    ' 100, so both qualify.
                    If sumInv >= 0.01 And sumCost >= 0.01 Then
                        ' Weights are requested in cost-then-invoice order and assigned by
                        ' position to the first and second entries of the merged MAN+COM
                        ' collection.
                        Dim weights As ArrayList = CommonDAL.GetWeights(New Double() {sumCost, sumInv})
                        ActDims = ADUM
                        ActDims.MergeDimensions(ADUC)
                        ActDims(0).Weight = weights(0)
                        ActDims(1).Weight = weights(1)
                    End If
                    NewInv.AddDetail(RKbaseCommon.AccountHelper.DebitStr, ds.SafeGet("VIEW", "ClientAccKey", 0), ds.SafeGet("VIEW", "ClientAmtDt", 0), ds.SafeGet("VIEW", "ClientQtyDt", 0), , , , ActDims)
                    ' The advance credit line is added only when the advance amount in VIEW is
                    ' negative.
                    If ds.SafeGet("VIEW", "ClientAdvAmtCt", 0) < 0 Then
                        NewInv.AddDetail(RKbaseCommon.AccountHelper.CreditStr, ds.SafeGet("VIEW", "ClientAdvAccKey", 0), ds.SafeGet("VIEW", "ClientAdvAmtCt", 0), ds.SafeGet("VIEW", "ClientAdvQtyCt", 0), , , , ActDims)
                    End If
                End If
                ' BGNoVAT skips the sales VAT line. BG credits VATAmt to the first sales VAT
                ' account with no dimensions.
                If ds.SafeGet("InvoiceMaster", "CountingType", 0) <> "BGNoVAT" Then
                    NewInv.AddDetail(RKbaseCommon.AccountHelper.CreditStr, CompanyAccInfo.SalesVATAccKey(1), ds.SafeGet("InvoiceMaster", "VATAmt", 0), ds.SafeGet("InvoiceMaster", "VATAmt", 0), "", 0, "", Nothing)
                End If
                NewInv.Save()
                ' Marking AccStatus 'Close' happens only after Save, so a failed save leaves the
                ' status unchanged.
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update InvoiceMaster set AccStatus='Close' where InvoiceID=@PARAM0", ds.SafeGet("InvoiceMaster", "InvoiceID", 0))
            ' These counting types build the same lines as BG but never add a VAT line. Any other
            ' CountingType writes no new journal, yet the old one has already been deleted and the
            ' function returns True.
            Case "VOD", "Export", "VOD21", "VOD69"
                If ds.SafeGet("InvoiceMaster", "InvoiceType", 0) = "A" Then
                    NewInv.AddDetail(RKbaseCommon.AccountHelper.DebitStr, ds.SafeGet("VIEW", "ClientAccKey", 0), ds.SafeGet("VIEW", "ClientAmtDt", 0), ds.SafeGet("VIEW", "ClientQtyDt", 0), , , , ActDims)
                    NewInv.AddDetail(RKbaseCommon.AccountHelper.CreditStr, ds.SafeGet("VIEW", "ClientAdvAccKey", 0), ds.SafeGet("VIEW", "ClientAdvAmtCt", 0), ds.SafeGet("VIEW", "ClientAdvQtyCt", 0), , , , ActDims)
                Else
                    Dim sumInv As Double
                    Dim sumCost As Double
                    For Each rr As DataRow In ds.Tables("InvoiceDetail").Rows
                        If rr.RowState <> DataRowState.Deleted Then
                            Dim tmpDims As JournalDetailAttributeCollection
                            If InvDims.Count > 0 Then
                                tmpDims = InvDims
                            ElseIf GetStr(ds.SafeGet("ProdAccKey", rr)).StartsWith("702") Then
                                tmpDims = ADUC
                                sumInv += ds.SafeGet("AmountBGN", rr)
                            Else
                                tmpDims = ActDims
                                If CustomerType = "C" Then
                                    sumInv += ds.SafeGet("AmountBGN", rr)
                                Else
                                    sumCost += ds.SafeGet("AmountBGN", rr)
                                End If
                            End If
                            NewInv.AddDetail(RKbaseCommon.AccountHelper.CreditStr, ds.SafeGet("ProdAccKey", rr), ds.SafeGet("AmountBGN", rr), ds.SafeGet("Qty", rr), , , ds.SafeGet("EntityID", rr), tmpDims)
                        End If
                    Next
                    If sumInv >= 0.01 And sumCost >= 0.01 Then
                        Dim weights As ArrayList = CommonDAL.GetWeights(New Double() {sumCost, sumInv})
                        ActDims = ADUM
                        ActDims.MergeDimensions(ADUC)
                        ActDims(0).Weight = weights(0)
                        ActDims(1).Weight = weights(1)
                    End If
                    NewInv.AddDetail(RKbaseCommon.AccountHelper.DebitStr, ds.SafeGet("VIEW", "ClientAccKey", 0), ds.SafeGet("VIEW", "ClientAmtDt", 0), ds.SafeGet("VIEW", "ClientQtyDt", 0), , , , ActDims)
                    If ds.SafeGet("VIEW", "ClientAdvAmtCt", 0) < 0 Then
                        NewInv.AddDetail(RKbaseCommon.AccountHelper.CreditStr, ds.SafeGet("VIEW", "ClientAdvAccKey", 0), ds.SafeGet("VIEW", "ClientAdvAmtCt", 0), ds.SafeGet("VIEW", "ClientAdvQtyCt", 0), , , , ActDims)
                    End If
                End If
                NewInv.Save()
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update InvoiceMaster set AccStatus='Close' where InvoiceID=@PARAM0", ds.SafeGet("InvoiceMaster", "InvoiceID", 0))
        End Select
        ' True is returned for every counting type once the period check has passed.
        Return True
    End Function

    ''' <summary>
    ''' Reuses the global connection and transaction, so the load sees uncommitted changes made
    ''' within the same transaction.
    ''' </summary>
    Public Shared Function GetInvoiceDimensions(InvoiceID As Long) As JournalDetailAttributeCollection
        Dim InvManager As New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        InvManager.Init("OrderProcessing", "Invoice", New CommonCalcs)
        InvManager.LoadRecord(InvoiceID, True)
        Dim InvDims As JournalDetailAttributeCollection = JournalDetailAttributeCollection.FromXML(GetStr(InvManager.DS.SafeGet("InvoiceMaster", "MainDimension", 0)))
        Dim ActDims As New JournalDetailAttributeCollection
        Dim CustomerType As String
        Dim ADUM As JournalDetailAttributeCollection = GetAdUnitDimension("MAN")
        Dim ADUC As JournalDetailAttributeCollection = GetAdUnitDimension("COM")

        ' The invoice's own MainDimension wins outright, and no weighting is applied to it.
        If InvDims.Count > 0 Then
            Return InvDims
        End If

        If InvManager.DS.SafeGet("Partners", "CustomerType", 0) = "I" Then
            ActDims = ADUM
            CustomerType = "M"
        Else
            ActDims = ADUC
            CustomerType = "C"
        End If

        Dim SumCost, SumInv As Double
        For Each rr As DataRow In InvManager.DS.Tables("InvoiceDetail").Rows
            If rr.RowState <> DataRowState.Deleted Then
                ' Unlike InvoiceCounting, this loop tests ProdAccKey for Nothing before the "702"
                ' prefix check.
                If InvManager.DS.SafeGet("ProdAccKey", rr) <> Nothing AndAlso GetStr(InvManager.DS.SafeGet("ProdAccKey", rr)).StartsWith("702") Then
                    SumInv += InvManager.DS.SafeGet("AmountBGN", rr)
                Else
                    If CustomerType = "C" Then
                        SumInv += InvManager.DS.SafeGet("AmountBGN", rr)
                    Else
                        SumCost += InvManager.DS.SafeGet("AmountBGN", rr)
                    End If
                End If
            End If
        Next

        ' Math.Abs lets credit notes with negative totals be split too, whereas InvoiceCounting
        ' compares the raw sums.
        If Math.Abs(SumInv) >= 0.01 And Math.Abs(SumCost) >= 0.01 Then
            Dim weights As ArrayList = CommonDAL.GetWeights(New Double() {SumCost, SumInv})
            ActDims = ADUM
            ActDims.MergeDimensions(ADUC)
            ActDims(0).Weight = weights(0)
            ActDims(1).Weight = weights(1)
        End If
        ' The result is either a single MAN or COM collection, or the weighted merge of both.
        Return ActDims
    End Function

    ''' <summary>
    ''' Loads the supplier invoice through the same global connection and transaction.
    ''' </summary>
    Public Shared Function GetSupplInvoiceDimensions(InvoiceID As Long) As JournalDetailAttributeCollection
        Dim InvManager As New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        InvManager.Init("Purchasing", "SupplierInvoice", New CommonCalcs)
        InvManager.LoadRecord(InvoiceID, True)
        ' The base dimensions come from the invoice's DimGroupID, and the document's own
        ' MainDimension XML is then merged into them.
        Dim InvDims As JournalDetailAttributeCollection = JournalDetailAttributeCollection.FromDimensionGroup(GetInt(InvManager.DS.SafeGet("SupplierInvoiceMaster", "DimGroupID", 0)))
        Dim DocDims As JournalDetailAttributeCollection = JournalDetailAttributeCollection.FromXML(GetStr(InvManager.DS.SafeGet("SupplierInvoiceMaster", "MainDimension", 0)))
        ' The merge runs in place on InvDims, so the returned collection holds both sources.
        InvDims.MergeDimensions(DocDims, True)
        Return InvDims
    End Function

End Class
