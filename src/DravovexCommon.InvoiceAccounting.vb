' Holds the invoice accounting helpers of the shared DravovexCommon class: printing an invoice,
' checking whether a payment type fits an invoice, posting an invoice's side effects, and building
' general-ledger journals for invoices and debit/credit memos. The posting and counting methods
' read an RKbaseDataSet whose InvoiceMaster row 0 carries the header, whose InvoiceDetail rows
' carry the lines and whose VIEW row 0 carries the client account keys and amounts. Each counting
' method first deletes the invoice's previous journal, then builds dimension collections, adds a
' client debit and the credit lines, saves the journal and marks the invoice AccStatus 'Close'.
' Option Compare Text makes every string comparison here, including "cash", "A", "C" and each
' Select Case label, case-insensitive.
Option Compare Text

Imports CustCommon.CommonDAL
Imports RKbaseControlLib
Imports RKbaseCommon
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.ExternalFunc
Imports RKbaseCommon.ErrHandler

Partial Public Class DravovexCommon
    Inherits AlrenorCommon

    ''' <summary>
    ''' Opens the report named "Invoice" on the global SQL connection, passing the invoice ID as
    ''' Parameter1 and fixed values for the other parameters and COPIES1; what those fixed values do
    ''' is decided inside the report.
    ''' </summary>
    Public Shared Sub PrintInvoice(invoiceID As Long)
        Dim frmReport As New RKbaseControlLib.frmRep
        frmReport.Connection = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Connection
        frmReport.ItemProperties("Name") = "Invoice"
        frmReport.ItemProperties("Title") = "Фактура"
        frmReport.ItemProperties("Parameter1") = invoiceID
        frmReport.ItemProperties("Parameter2") = "BG"
        frmReport.ItemProperties("Parameter3") = 1
        frmReport.ItemProperties("Parameter4") = 0
        frmReport.ItemProperties("COPIES1") = 0
        frmReport.Execute()
    End Sub

    ''' <summary>
    ''' Returns True at once when the requested type is cash. Otherwise it reads the invoice's
    ''' payment terms and returns False only when those terms are cash. For example, requesting
    ''' "bank" for an invoice on cash terms gives False, and any other terms value gives True.
    ''' </summary>
    Public Shared Function CheckPaymentType(ByVal PaymentType As String, InvoiceID As Long) As Boolean
        If PaymentType = "cash" Then
            Return True
        End If

        ' The InvoiceID test sits in the ON clause of an inner join, so it filters the result just
        ' as a WHERE clause would.
        Dim q = "select t.PaymentType from InvoiceMaster i join TermsOfPayCustomer t on i.TermsCode=t.TermsCode and i.InvoiceID=@PARAM0"
        Dim retval As String = GetStr(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(q, InvoiceID))
        If retval = "cash" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Runs the database side effects of saving an invoice. Any exception is logged and turns into
    ''' a False result instead of reaching the caller.
    ''' </summary>
    Public Shared Function InvoicePosting(ds As RKbaseCommon.RKbaseDataSet, tblDel As DataTable) As Boolean
        Try
            For Each dr As DataRow In ds.Tables("InvoiceDetail").Rows
                ' Reading the current values of a Deleted DataRow throws, so those rows are
                ' skipped here; removed lines reach the status refresh through tblDel instead.
                If dr.RowState <> DataRowState.Deleted Then
                    If ds.SafeGet("SalesOrderReleaseID", dr) <> Nothing Then
                        UpdateSORelStatus(ds.SafeGet("SalesOrderReleaseID", dr))
                    End If
                End If
            Next
            ' tblDel holds the detail lines removed from the invoice, so the releases they pointed
            ' to are recalculated too, not just those still on the invoice.
            For Each dr As DataRow In tblDel.Rows
                If GetStr(dr("SalesOrderReleaseID")) <> Nothing Then
                    UpdateSORelStatus(GetStr(dr("SalesOrderReleaseID")))
                End If
            Next
            ' The invoice status is refreshed only after every release status above has been
            ' updated.
            UpdateInvoiceStatus(ds.SafeGet("InvoiceMaster", "InvoiceID", 0), CStr(ds.SafeGet("InvoiceMaster", "InvoiceType", 0)))
            ' For a rejected invoice, cash-sale records that point to it are unlinked.
            If CBool(ds.SafeGet("InvoiceMaster", "Rejected", 0)) Then
                Dim q2 = "update CashSales set InvoiceID=null where InvoiceID=@PARAM0"
                RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(q2, ds.SafeGet("InvoiceMaster", "InvoiceID", 0))
            End If
            ' The Rejected filter keeps a rejected invoice's AccStatus unchanged, while every
            ' other invoice is closed here.
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update InvoiceMaster set AccStatus='Close' where InvoiceID=@PARAM0 and isnull(Rejected,0)=0", ds.SafeGet("InvoiceMaster", "InvoiceID", 0))
            Return True
        Catch ex As Exception
            LogErr(ex)
            Return False
        End Try
    End Function


   ''' <summary>
   ''' Rebuilds the "Invoice" journal for the dataset's invoice. If IsYPClosed reports the invoice
   ''' date as closed, Exit Function returns the Boolean default False and nothing is deleted or
   ''' posted.
   ''' </summary>
   Public Shared Function InvoiceCounting(ds As RKbaseCommon.RKbaseDataSet) As Boolean

        If Not IsYPClosed(ds.SafeGet("InvoiceMaster", "InvoiceDate", 0)) Then
            ' The old journal is deleted before the new one is built, so running the method again
            ' replaces the posting rather than doubling it.
            Dim q = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(q, GetStr(ds.SafeGet("InvoiceMaster", "InvoiceID", 0)), "Invoice")
        Else
            Exit Function
        End If

        ' The header dimensions come from the MainDimension XML. The line dimensions copy them
        ' only when there are any, and both collections then take the partner and warehouse
        ' dimensions.
        Dim jdaHead As JournalDetailAttributeCollection = JournalDetailAttributeCollection.FromXML(GetStr(ds.SafeGet("InvoiceMaster", "MainDimension", 0)))
        Dim jdaLine As New JournalDetailAttributeCollection
        Dim jdaPartner As JournalDetailAttributeCollection = GetPartnerDimension(ds.SafeGet("InvoiceMaster", "PartnersID", 0))
        Dim jdaWarehouse As JournalDetailAttributeCollection = GetWarehouseDimension(ds.SafeGet("InvoiceMaster", "WarehouseMasterID", 0))

        ' jdaLine copies jdaHead before the partner and warehouse dimensions are merged into
        ' jdaHead, so each collection receives those two sources through its own merge.
        If jdaHead.Count > 0 Then jdaLine.MergeDimensions(jdaHead, False)
        jdaHead.MergeDimensions(jdaPartner, False)
        jdaHead.MergeDimensions(jdaWarehouse, False)
        jdaLine.MergeDimensions(jdaPartner, False)
        jdaLine.MergeDimensions(jdaWarehouse, False)

        'Generating journal header
        Dim jHead As New JournalHeader("Invoice", CStr(ds.SafeGet("InvoiceMaster", "InvoiceID", 0)), CDate(ds.SafeGet("InvoiceMaster", "InvoiceDate", 0)), Nothing, CStr(ds.SafeGet("VIEW", "Reference", 0)), CStr(ds.SafeGet("InvoiceMaster", "CompanyID", 0)))

        ' A CountingType that matches neither Case posts nothing and leaves AccStatus unchanged,
        ' yet the old journal is already deleted and the method still returns True.
        Select Case ds.SafeGet("InvoiceMaster", "CountingType", 0)
            Case "BG", "BGNoVAT"
                ' Type "A" posts only the client debit against the advance-account credit, with no
                ' product lines.
                If ds.SafeGet("InvoiceMaster", "InvoiceType", 0) = "A" Then
                    jHead.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ClientAccKey", 0), CDbl(ds.SafeGet("VIEW", "ClientAmtDt", 0)), CDbl(ds.SafeGet("VIEW", "ClientQtyDt", 0)), Nothing, 0, Nothing, jdaHead)
                    jHead.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "ClientAdvAccKey", 0), CDbl(ds.SafeGet("VIEW", "ClientAdvAmtCt", 0)), CDbl(ds.SafeGet("VIEW", "ClientAdvQtyCt", 0)), Nothing, 0, Nothing, jdaHead)
                Else
                    jHead.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ClientAccKey", 0), CDbl(ds.SafeGet("VIEW", "ClientAmtDt", 0)), CDbl(ds.SafeGet("VIEW", "ClientQtyDt", 0)), Nothing, 0, Nothing, jdaHead)
                    ' Outside type "A", the advance credit is added only when ClientAdvAmtCt is
                    ' negative.
                    If ds.SafeGet("VIEW", "ClientAdvAmtCt", 0) < 0 Then
                        jHead.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "ClientAdvAccKey", 0), CDbl(ds.SafeGet("VIEW", "ClientAdvAmtCt", 0)), CDbl(ds.SafeGet("VIEW", "ClientAdvQtyCt", 0)), Nothing, 0, Nothing, jdaHead)
                    End If

                    For Each dr As DataRow In ds.Tables("InvoiceDetail").Rows
                        If dr.RowState <> DataRowState.Deleted Then
                            ' Each live detail line credits its product account with AmountBGN and
                            ' Qty, tagged with its EntityID and the line dimensions.
                            jHead.AddDetail(AccountHelper.CreditStr, ds.SafeGet("ProdAccKey", dr), CDbl(ds.SafeGet("AmountBGN", dr)), CDbl(ds.SafeGet("Qty", dr)), Nothing, 0, CStr(ds.SafeGet("EntityID", dr)), jdaLine)
                        End If
                    Next
                End If

                ' In the BG branch, VATAmt is used as it is, without currency conversion, for both
                ' amount and quantity; "BGNoVAT" skips the VAT line.
                If ds.SafeGet("InvoiceMaster", "CountingType", 0) <> "BGNoVAT" Then
                    jHead.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.SalesVATAccKey(ds.SafeGet("InvoiceMaster", "CompanyID", 0)), CDbl(ds.SafeGet("InvoiceMaster", "VATAmt", 0)), CDbl(ds.SafeGet("InvoiceMaster", "VATAmt", 0)), "", 0, "", Nothing)
                End If

                ' The journal is saved before AccStatus is closed, so an exception in Save leaves
                ' the invoice open.
                jHead.Save()
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update InvoiceMaster set AccStatus='Close' where InvoiceID=@PARAM0", ds.SafeGet("InvoiceMaster", "InvoiceID", 0))
            Case "VOD", "Export", "VOD21", "VOD69"
                If ds.SafeGet("InvoiceMaster", "InvoiceType", 0) = "A" Then
                    jHead.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ClientAccKey", 0), CDbl(ds.SafeGet("VIEW", "ClientAmtDt", 0)), CDbl(ds.SafeGet("VIEW", "ClientQtyDt", 0)), Nothing, 0, Nothing, jdaHead)
                    jHead.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "ClientAdvAccKey", 0), CDbl(ds.SafeGet("VIEW", "ClientAdvAmtCt", 0)), CDbl(ds.SafeGet("VIEW", "ClientAdvQtyCt", 0)), Nothing, 0, Nothing, jdaHead)
                Else
                    jHead.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ClientAccKey", 0), CDbl(ds.SafeGet("VIEW", "ClientAmtDt", 0)), CDbl(ds.SafeGet("VIEW", "ClientQtyDt", 0)), Nothing, 0, Nothing, jdaHead)
                    If ds.SafeGet("VIEW", "ClientAdvAmtCt", 0) < 0 Then
                        jHead.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "ClientAdvAccKey", 0), CDbl(ds.SafeGet("VIEW", "ClientAdvAmtCt", 0)), CDbl(ds.SafeGet("VIEW", "ClientAdvQtyCt", 0)), Nothing, 0, Nothing, jdaHead)
                    End If

                    For Each dr As DataRow In ds.Tables("InvoiceDetail").Rows
                        If dr.RowState <> DataRowState.Deleted Then
                            jHead.AddDetail(AccountHelper.CreditStr, ds.SafeGet("ProdAccKey", dr), CDbl(ds.SafeGet("AmountBGN", dr)), CDbl(ds.SafeGet("Qty", dr)), Nothing, 0, CStr(ds.SafeGet("EntityID", dr)), jdaLine)
                        End If
                    Next
                End If

                ' VAT is posted only when VATPct is above the 0.000001 threshold, which avoids a
                ' line for a zero or near-zero rate stored as a double.
                If ds.SafeGet("InvoiceMaster", "VATPct", 0) > 0.000001 Then
                    ' The VAT amount is VATAmt times CurrencyRate passed through afRound with 2.
                    ' For example, 100 × 1.95583 gives 195.583 before that rounding.
                    jHead.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.SalesVATAccKey(ds.SafeGet("InvoiceMaster", "CompanyID", 0)), CDbl(afRound(ds.SafeGet("InvoiceMaster", "VATAmt", 0) * ds.SafeGet("InvoiceMaster", "CurrencyRate", 0), 2)), CDbl(afRound(ds.SafeGet("InvoiceMaster", "VATAmt", 0) * ds.SafeGet("InvoiceMaster", "CurrencyRate", 0), 2)), "", 0, "", Nothing)
                End If

                jHead.Save()
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update InvoiceMaster set AccStatus='Close' where InvoiceID=@PARAM0", ds.SafeGet("InvoiceMaster", "InvoiceID", 0))
        End Select

        Return True
    End Function

   ''' <summary>
   ''' Rebuilds the "DCMemo" journal in the same way as InvoiceCounting, but with no advance lines,
   ''' with CorrQty as the line quantity and with every amount multiplied by mult. A closed period
   ''' returns False with no changes.
   ''' </summary>
   Public Shared Function CDMemoCounting(ds As RKbaseCommon.RKbaseDataSet) As Boolean
        Dim mult As Double = 1
        If Not IsYPClosed(ds.SafeGet("InvoiceMaster", "InvoiceDate", 0)) Then
            Dim q = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(q, GetStr(ds.SafeGet("InvoiceMaster", "InvoiceID", 0)), "DCMemo")
        Else
            Exit Function
        End If

        Dim jdaHead As JournalDetailAttributeCollection = JournalDetailAttributeCollection.FromXML(GetStr(ds.SafeGet("InvoiceMaster", "MainDimension", 0)))
        Dim jdaLine As New JournalDetailAttributeCollection
        Dim jdaPartner As JournalDetailAttributeCollection = GetPartnerDimension(ds.SafeGet("InvoiceMaster", "PartnersID", 0))
        Dim jdaWarehouse As JournalDetailAttributeCollection = GetWarehouseDimension(ds.SafeGet("InvoiceMaster", "WarehouseMasterID", 0))

        If jdaHead.Count > 0 Then jdaLine.MergeDimensions(jdaHead, False)
        jdaHead.MergeDimensions(jdaPartner, False)
        jdaHead.MergeDimensions(jdaWarehouse, False)
        jdaLine.MergeDimensions(jdaPartner, False)
        jdaLine.MergeDimensions(jdaWarehouse, False)

        ' A type "C" memo flips the sign of every line. For example, a client amount of 120 with a
        ' product line of 100 and VAT of 20 posts a debit of -120 and credits of -100 and -20,
        ' which still balances.
        If ds.SafeGet("InvoiceMaster", "InvoiceType", 0) = "C" Then mult = -1
        'Generating journal header
        Dim jHead As New JournalHeader("DCMemo", CStr(ds.SafeGet("InvoiceMaster", "InvoiceID", 0)), CDate(ds.SafeGet("InvoiceMaster", "InvoiceDate", 0)), Nothing, CStr(ds.SafeGet("VIEW", "Reference", 0)), CStr(ds.SafeGet("InvoiceMaster", "CompanyID", 0)))

        Select Case ds.SafeGet("InvoiceMaster", "CountingType", 0)
            Case "BG", "BGNoVAT"
                jHead.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ClientAccKey", 0), mult * ds.SafeGet("VIEW", "ClientAmtDt", 0), mult * ds.SafeGet("VIEW", "ClientQtyDt", 0), Nothing, 0, Nothing, jdaHead)

                For Each dr As DataRow In ds.Tables("InvoiceDetail").Rows
                    If dr.RowState <> DataRowState.Deleted Then
                        ' CorrQty, not Qty, is the quantity posted for memo lines.
                        jHead.AddDetail(AccountHelper.CreditStr, ds.SafeGet("ProdAccKey", dr), mult * ds.SafeGet("AmountBGN", dr), mult * ds.SafeGet("CorrQty", dr), Nothing, 0, CStr(ds.SafeGet("EntityID", dr)), jdaLine)
                    End If
                Next
                If ds.SafeGet("InvoiceMaster", "CountingType", 0) <> "BGNoVAT" Then
                    jHead.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.SalesVATAccKey(ds.SafeGet("InvoiceMaster", "CompanyID", 0)), mult * ds.SafeGet("InvoiceMaster", "VATAmt", 0), mult * ds.SafeGet("InvoiceMaster", "VATAmt", 0), "", 0, "", Nothing)
                End If

                jHead.Save()
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update InvoiceMaster set AccStatus='Close' where InvoiceID=@PARAM0", ds.SafeGet("InvoiceMaster", "InvoiceID", 0))
            ' This branch posts a VAT line only when VATPct is above zero.
            Case "VOD", "Export", "VOD21", "VOD69"
                jHead.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ClientAccKey", 0), mult * ds.SafeGet("VIEW", "ClientAmtDt", 0), mult * ds.SafeGet("VIEW", "ClientQtyDt", 0), Nothing, 0, Nothing, jdaHead)

                For Each dr As DataRow In ds.Tables("InvoiceDetail").Rows
                    If dr.RowState <> DataRowState.Deleted Then
                        jHead.AddDetail(AccountHelper.CreditStr, ds.SafeGet("ProdAccKey", dr), mult * ds.SafeGet("AmountBGN", dr), mult * ds.SafeGet("CorrQty", dr), Nothing, 0, CStr(ds.SafeGet("EntityID", dr)), jdaLine)
                    End If
                Next

                If ds.SafeGet("InvoiceMaster", "VATPct", 0) > 0.000001 Then
                    ' The converted VAT amount gets the memo sign after the call to afRound, so
                    ' positive and negative memos use the same absolute VAT value.
                    jHead.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.SalesVATAccKey(ds.SafeGet("InvoiceMaster", "CompanyID", 0)), mult * CDbl(afRound(ds.SafeGet("InvoiceMaster", "VATAmt", 0) * ds.SafeGet("InvoiceMaster", "CurrencyRate", 0), 2)), mult * CDbl(afRound(ds.SafeGet("InvoiceMaster", "VATAmt", 0) * ds.SafeGet("InvoiceMaster", "CurrencyRate", 0), 2)), "", 0, "", Nothing)
                End If

                ' Saving comes before the status update here as well, so AccStatus becomes 'Close'
                ' only after the journal is stored.
                jHead.Save()
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update InvoiceMaster set AccStatus='Close' where InvoiceID=@PARAM0", ds.SafeGet("InvoiceMaster", "InvoiceID", 0))
        End Select

        ' Reached only when the period is open. A CountingType outside both Case lists also
        ' arrives here, having deleted the old journal without writing a new one.
        Return True
    End Function

End Class
