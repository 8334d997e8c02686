' Posts receipts, invoices, credit/debit memos and customer payments to the general ledger and
' transaction tables, all through the shared MSSqlHelper.GlobalMSSqlHelper connection and its
' transaction. Each counting method deletes the GLJournalHeader rows already stored for the same
' reference and journal code, then builds a JournalHeader from the dataset's first header row and
' its detail rows and saves it. A closed period stops this, either by returning False or by
' throwing. ReceiptToSIPost uses the instance members mtbTrans, mdaTrans, mcmdCounters, mConn and
' mTrans, so InitTrans must run before any AddTrans call. Option Compare Text makes string tests
' such as InvoiceType = "D" and the Select Case labels case-insensitive.
Option Compare Text

Imports Itenso.TimePeriod
Imports System.Data.SqlClient
Imports RKbaseCommon
Imports RKbaseControlLib
Imports System.ServiceModel
Imports System.Windows.Forms

Partial Public Class LorrobexCommon


    ''' <summary>
    ''' Finds the Receipt or InProcRecv warehouse operation whose SourceID is this row's
    ''' ReceiptToReleaseID. If one exists, it is tied to the lot and its quantity is changed to the
    ''' row's Qty, passed as both arguments. If none exists, a new operation is built from the row
    ''' and from the Receipt header and then created.
    ''' </summary>
    Private Shared Sub ManageWHOper(r As DataRow, LotID As Integer, ds As RKbaseDataSet)
        Dim sr As String
        Dim lastOperID As Integer
        Dim lastOper As New WHOperation
        sr = "SELECT WarehouseOperationID FROM WarehouseOperations WHERE (OperationCode='Receipt' or OperationCode='InProcRecv') and SourceID=@PARAM0"
        ' A scalar result of 0 or less sends control to the create branch below.
        lastOperID = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sr, ds.SafeGet("ReceiptToReleaseID", r)))
        If lastOperID > 0 Then
            lastOper.WHOperID = CStr(lastOperID)
            'lock this lot for last operation
            lastOper.LotMasterID = LotID
            lastOper.ChangeQty(CDbl(ds.SafeGet("Qty", r)), CDbl(ds.SafeGet("Qty", r)))
        Else
            lastOper.Qty = CommonRes.GetDbl(r.Item("Qty"))
            lastOper.LotMasterID = LotID
            ' A row that carries an OperationDetailID is recorded as InProcRecv; any other row is
            ' recorded as a plain Receipt.
            If Not ds.SafeGet("OperationDetailID", r) = Nothing Then
                lastOper.OperCode = "InProcRecv"
            Else
                lastOper.OperCode = "Receipt"
            End If
            lastOper.SourceID = CLng(ds.SafeGet("ReceiptToReleaseID", r))
            lastOper.Status = "1"
            ' OperDate and ApprovedOn both come from the first Receipt header row, not from the
            ' detail row r.
            lastOper.OperDate = CDate(ds.SafeGet("Receipt", "Date", 0))
            lastOper.ApprovedBy = CInt(ds.SafeGet("Receipt", "ApprovedBy", 0))
            lastOper.ApprovedOn = CDate(ds.SafeGet("Receipt", "Date", 0))
            LotHelper.CreateWHOperation(lastOper)
        End If
    End Sub

    ''' <summary>
    ''' With Flag set, the operation detail is closed only once its non-rejected receipt quantity
    ''' reaches RequiredQty. For example, RequiredQty 100 with receipts of 60 and 50 gives 110, so
    ''' it closes; if the 50 is rejected, the sum is 60 and nothing changes. Without Flag, the
    ''' detail is set to Started. Both paths save it and post it, passing Flag's meaning as the
    ''' third argument.
    ''' </summary>
    Private Shared Sub UpdateOperStatus(OperDetlID As Long, Flag As Boolean)
        Dim sr As String
        Dim Qty As Integer
        Dim SumQty As Integer

        ' The manager uses the global helper's connection and transaction, so its save commits or
        ' rolls back with the other statements.
        Dim ds As New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        ds.Init("Manufacturing", "OperDetail", New CommonCalcs())

        'If flag then check qty
        If Flag Then
            sr = "select sum(Qty) from ReceiptToRelease where OperationDetailID=@PARAM0 and isnull(Rejected,0)=0"
            SumQty = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sr, OperDetlID))
            ' RequiredQty of the OperationDetail row with this ID is read into Qty for the
            ' comparison below. Qty starts at 0 and is set only here.
            ExternalFunc.afFileLookUp("OperationDetail", Qty, "RequiredQty", "ID", OperDetlID)
            If SumQty >= Qty Then
                ds.LoadRecord(OperDetlID, True)
                ds.DS.SafeSet("Close", "OperationDetail", "Status", 0)
                ds.Save()
                CommonDAL.OperDetailPosting(ds.DS, False, True)
            End If
        Else
            ds.LoadRecord(OperDetlID, True)
            ds.DS.SafeSet("Started", "OperationDetail", "Status", 0)
            ds.Save()
            CommonDAL.OperDetailPosting(ds.DS, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Re-posts a receipt against supplier invoice lines. Each live ReceiptToRelease row adds its
    ''' Qty to DirectRecvAmt and refreshes that line's receive status. Non-rejected rows also write
    ''' one RecSI TRANSACT row each. Deleted rows only have their line's status refreshed. The
    ''' invoice master status is refreshed last.
    ''' </summary>
    Public Function ReceiptToSIPost(ds As RKbaseDataSet) As Boolean
        Dim r As DataRow
        Dim r1 As DataRow
        Dim sr As String
        Try
            ' InitTrans prepares the TRANSACT schema and the adapter commands that AddTrans needs.
            InitTrans()
            UndoTrans("RecSI", CStr(ds.SafeGet("Receipt", "ReceiptID", 0)), Nothing)
            ' Both operands go through isnull, so a NULL column or a NULL Qty adds 0 instead of
            ' turning the total into NULL.
            sr = "UPDATE SupplierInvoiceDetail SET DirectRecvAmt=isnull(DirectRecvAmt,0) + isnull(@PARAM0,0) WHERE SupplierInvoiceDetailID=@PARAM1"
            For Each r1 In ds.Tables("ReceiptToRelease").Rows
                If r1.RowState <> DataRowState.Deleted Then
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sr, ds.SafeGet("Qty", r1), ds.SafeGet("SupplierInvoiceDetailID", r1))
                    CommonDAL.UpdateSIRecvStatusDetl(CInt(ds.SafeGet("SupplierInvoiceDetailID", r1)))
                    If Not CommonRes.GetBool(r1.Item("Rejected")) Then
                        ' r comes from mtbTrans.NewRow because AddTrans adds it to mtbTrans, and
                        ' DataRowCollection.Add rejects a row that belongs to another table.
                        r = mtbTrans.NewRow
                        r("Tran ID") = "RecSI"
                        r("MasterID") = ds.SafeGet("Receipt", "ReceiptID", 0)
                        r("Quantity") = CommonRes.GetForParam(ds.SafeGet("Qty", r1))
                        r("SourceID") = CommonRes.GetForParam(ds.SafeGet("SupplierInvoiceDetailID", r1))
                        r("Process Date") = DateTime.Now
                        AddTrans(r)
                    End If
                ElseIf r1.RowState = DataRowState.Deleted Then
                    ' A deleted row exposes only its Original version; reading the current value
                    ' would throw, so the key is taken from Original.
                    CommonDAL.UpdateSIRecvStatusDetl(CommonRes.GetInt(r1.Item("SupplierInvoiceDetailID", DataRowVersion.Original)))
                End If
            Next
            CommonDAL.UpdateSIRecvStatusMaster(CInt(ds.SafeGet("RECEIPT", "SupplierInvoiceID", 0)))
            Return True
        Catch ex As SqlException
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Memo type "D" debits the client with ClientAmtDt and credits each live detail line's
    ''' InvAmtNoDisc to its product account. Any other type swaps both sides. The discount line's
    ''' side depends on the sign of DiscountAmt: for type D, 10 is credited and -10 is debited as
    ''' 10. A zero discount adds no line.
    ''' </summary>
    Public Shared Function CDMemoCounting(ds As RKbaseDataSet) As Boolean
        Dim journal As JournalHeader
        Dim sr As String
        ' In a closed period the old DCMemo journal is kept, nothing is posted and False is
        ' returned.
        If Not IsYPClosed(CDate(ds.SafeGet("InvoiceMaster", "InvoiceDate", 0))) Then
            sr = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sr, CommonRes.GetStr(ds.SafeGet("InvoiceMaster", "InvoiceID", 0)), "DCMemo")
        Else
            Return False
        End If
        journal = New JournalHeader("DCMemo", CStr(ds.SafeGet("InvoiceMaster", "InvoiceID", 0)), CDate(ds.SafeGet("InvoiceMaster", "InvoiceDate", 0)), "", "", "1")
        If ds.SafeGet("InvoiceMaster", "InvoiceType", 0) = "D" Then
            'clients total with discount
            journal.AddDetail(AccountHelper.DebitStr, CStr(ds.SafeGet("VIEW", "ClientAccKey", 0)), CDbl(ds.SafeGet("VIEW", "ClientAmtDt", 0)), CDbl(ds.SafeGet("VIEW", "ClientAmtDt", 0)))
            'discount given
            If CommonRes.GetDbl(ds.SafeGet("InvoiceMaster", "DiscountAmt", 0)) > 0 Then
                journal.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.DiscountGivenAccKey(), CDbl(ds.SafeGet("InvoiceMaster", "DiscountAmt", 0)), CDbl(ds.SafeGet("InvoiceMaster", "DiscountAmt", 0)))
            ElseIf CommonRes.GetDbl(ds.SafeGet("InvoiceMaster", "DiscountAmt", 0)) < 0 Then
                journal.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.DiscountGivenAccKey(), CDbl(Math.Abs(ds.SafeGet("InvoiceMaster", "DiscountAmt", 0))), CDbl(Math.Abs(ds.SafeGet("InvoiceMaster", "DiscountAmt", 0))))
            End If
            For Each r1 As DataRow In ds.Tables("InvoiceDetail").Rows
                If r1.RowState <> DataRowState.Deleted Then
                    journal.AddDetail(AccountHelper.CreditStr, CStr(ds.SafeGet("ProdAccKey", r1)), CDbl(ds.SafeGet("InvAmtNoDisc", r1)), CDbl(ds.SafeGet("InvAmtNoDisc", r1)))
                End If
            Next
        Else
            'clients total with discount
            journal.AddDetail(AccountHelper.CreditStr, CStr(ds.SafeGet("VIEW", "ClientAccKey", 0)), CDbl(ds.SafeGet("VIEW", "ClientAmtDt", 0)), CDbl(ds.SafeGet("VIEW", "ClientAmtDt", 0)))
            'discount given
            If CommonRes.GetDbl(ds.SafeGet("InvoiceMaster", "DiscountAmt", 0)) > 0 Then
                journal.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.DiscountGivenAccKey(), CDbl(ds.SafeGet("InvoiceMaster", "DiscountAmt", 0)), CDbl(ds.SafeGet("InvoiceMaster", "DiscountAmt", 0)))
            ElseIf CommonRes.GetDbl(ds.SafeGet("InvoiceMaster", "DiscountAmt", 0)) < 0 Then
                journal.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.DiscountGivenAccKey(), CDbl(Math.Abs(ds.SafeGet("InvoiceMaster", "DiscountAmt", 0))), CDbl(Math.Abs(ds.SafeGet("InvoiceMaster", "DiscountAmt", 0))))
            End If
            For Each r1 As DataRow In ds.Tables("InvoiceDetail").Rows
                If r1.RowState <> DataRowState.Deleted Then
                    journal.AddDetail(AccountHelper.DebitStr, CStr(ds.SafeGet("ProdAccKey", r1)), CDbl(ds.SafeGet("InvAmtNoDisc", r1)), CDbl(ds.SafeGet("InvAmtNoDisc", r1)))
                End If
            Next
        End If

        ' The journal is saved only after all lines are added, so any failure before this point
        ' leaves the earlier delete as the only change.
        journal.Save()

        ' Marks the invoice's accounting as closed and records the current employee and time.
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update InvoiceMaster set AccStatus='Close', AccBy=@PARAM1, AccDate=@PARAM2 where InvoiceID=@PARAM0", ds.SafeGet("InvoiceMaster", "InvoiceID", 0), CommonRes.CurrentUser.EmployeeID, DateTime.Now)

        Return True
    End Function

    ''' <summary>
    ''' Removes both the Invoice and the DCMemo journals for the invoice. In a closed period it
    ''' throws instead, leaving both in place.
    ''' </summary>
    Public Shared Sub RemoveInvoiceCounting(invoiceID As Long, invoiceDate As Date)
        Dim sr As String
        If IsYPClosed(invoiceDate) Then
            Throw New Exception("Cannot post to a closed period!")
        Else
            sr = "DELETE FROM GLJournalHeader WHERE ReferenceID=@PARAM0 and (JournalCode=@PARAM1 or JournalCode=@PARAM2)"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sr, invoiceID, "Invoice", "DCMemo")
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds an invoice's journal. RemoveInvoiceCounting runs first, so its closed-period check
    ''' throws before this method's own check is reached. A rejected invoice returns True with its
    ''' journals only removed.
    ''' </summary>
    Public Shared Function InvoiceCounting(ds As RKbaseDataSet) As Boolean
        Dim journal As JournalHeader
        Dim jCode As String
        Dim dtCode As String
        Dim crCode As String
        Dim InvPostDate As Date

        RemoveInvoiceCounting(CLng(ds.SafeGet("InvoiceMaster", "InvoiceID", 0)), CDate(ds.SafeGet("InvoiceMaster", "InvoiceDate", 0)))
        'no posting cancals only removal from counting
        If IsYPClosed(CDate(ds.SafeGet("InvoiceMaster", "InvoiceDate", 0))) Then
            Throw New Exception("Cannot post to a closed period!")
        Else
            If CBool(ds.SafeGet("InvoiceMaster", "Rejected", 0)) Then
                Return True
            End If
            Select Case ds.SafeGet("InvoiceMaster", "InvoiceType", 0)
                Case "I"
                    jCode = "Invoice"
                    dtCode = AccountHelper.DebitStr
                    crCode = AccountHelper.CreditStr
                Case "C"
                    jCode = "DCMemo"
                    dtCode = AccountHelper.CreditStr
                    crCode = AccountHelper.DebitStr
                Case "S"
                    Return False
            End Select
            ' The posting date is PostDate if set, else the first InvoiceDetail row's ShipDate,
            ' else InvoiceDate. For example, with no PostDate but a ShipDate, the ShipDate is
            ' used.
            If ds.SafeGet("InvoiceMaster", "PostDate", 0) <> Nothing Then
                InvPostDate = CommonRes.GetDate(ds.SafeGet("InvoiceMaster", "PostDate", 0))
            ElseIf ds.SafeGet("InvoiceDetail", "ShipDate", 0) <> Nothing Then
                InvPostDate = CommonRes.GetDate(ds.SafeGet("InvoiceDetail", "ShipDate", 0))
            Else
                InvPostDate = CommonRes.GetDate(ds.SafeGet("InvoiceMaster", "InvoiceDate", 0))
            End If
            journal = New JournalHeader(jCode, CStr(ds.SafeGet("InvoiceMaster", "InvoiceID", 0)), InvPostDate, "", "", "1")
            'clients total with discount
            journal.AddDetail(dtCode, CStr(ds.SafeGet("VIEW", "ClientAccKey", 0)), CDbl(ds.SafeGet("VIEW", "ClientAmtDt", 0)), CDbl(ds.SafeGet("VIEW", "ClientAmtDt", 0)))
            'vat
            Dim vatAmt As Double

            vatAmt = CDbl(ds.SafeGet("InvoiceMaster", "VATAmt", 0))
            If vatAmt > 0 Then
                ' VAT is posted to this fixed account key on the product side, and only when it is
                ' positive.
                journal.AddDetail(crCode, "245-247-00", vatAmt, vatAmt)
            End If
            'discount given
            If CommonRes.GetDbl(ds.SafeGet("InvoiceMaster", "DiscountAmt", 0)) > 0 Then
                ' The discount goes on the same side as the client total, and only when it is
                ' positive. Negative discounts are not posted here.
                journal.AddDetail(dtCode, CompanyAccInfo.DiscountGivenAccKey(), CDbl(ds.SafeGet2("InvoiceMaster", "DiscountAmt", 0)), CDbl(ds.SafeGet2("InvoiceMaster", "DiscountAmt", 0)))
            End If
            For Each r1 As DataRow In ds.Tables("InvoiceDetail").Rows
                If r1.RowState <> DataRowState.Deleted Then
                    journal.AddDetail(crCode, CStr(ds.SafeGet("ProdAccKey", r1)), CDbl(ds.SafeGet("Amount", r1)), CDbl(ds.SafeGet("Amount", r1)))
                End If
            Next

            journal.Save()

            ' PostDate and VATDate both get the date that was chosen, so a later re-post finds
            ' PostDate first and keeps the same date.
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update InvoiceMaster set AccStatus='Close', AccBy=@PARAM1, AccDate=@PARAM2, PostDate=@PARAM3, VATDate=@PARAM3 where InvoiceID=@PARAM0", ds.SafeGet("InvoiceMaster", "InvoiceID", 0), CommonRes.CurrentUser.EmployeeID, DateTime.Now, InvPostDate)

            Return True

        End If
    End Function

    ''' <summary>
    ''' Replaces the Payment journal for a customer payment. The cash account comes from the
    ''' payment's bank account, and the other keys come from the first Company row. The receivable
    ''' credit is TotalAmt + TotalDiscount - TotalAdjustment - TotalAdvances. For example, 100, 5, 2
    ''' and 10 give debits 100 + 5 - 2 = 103 and credits 93 + 10 = 103.
    ''' </summary>
    Public Shared Function PaymentCounting(ds As RKbaseDataSet) As Boolean
        Dim journal As JournalHeader
        Dim sr As String
        If Not IsYPClosed(CDate(ds.SafeGet("CustomerPay", "PaymentDate", 0))) Then
            sr = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sr, CommonRes.GetStr(ds.SafeGet("CustomerPay", "CustomerPayID", 0)), "Payment")
        Else
            Return False
        End If
        Dim payDate As Date
        Dim discAcc As String
        Dim advAmt As String

        payDate = CommonRes.GetDate(ds.SafeGet("CustomerPay", "PaymentDate", 0))
        journal = New JournalHeader("Payment", CStr(ds.SafeGet("CustomerPay", "CustomerPayID", 0)), payDate, "", "", "1")

        Dim cashAcc As String
        Dim clientAcc As String
        Dim adjAcc As String
        cashAcc = CStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select AccountKey from BankAccounts where BankAccountID=@PARAM0", ds.SafeGet("CustomerPay", "BankAccountID", 0)))
        clientAcc = CStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select top 1 ReceivableAccKey from Company"))
        adjAcc = CStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select top 1 AdjustmentGivenAccKey from Company"))
        discAcc = CStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select top 1 DiscountGivenAccKey from Company"))

        ' advAmt holds the AdvancePaymentReceivedAccKey account key, which is used for the
        ' advances credit line.
        advAmt = CStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select top 1 AdvancePaymentReceivedAccKey from Company"))

        'clients total
        journal.AddDetail(AccountHelper.DebitStr, cashAcc, CDbl(ds.SafeGet("VIEW", "TotalAmt", 0)), CDbl(ds.SafeGet("VIEW", "TotalAmt", 0)))
        'discount acc
        If CommonRes.GetDbl(ds.SafeGet("VIEW", "TotalDiscount", 0)) > 0 Then
            journal.AddDetail(AccountHelper.DebitStr, discAcc, CDbl(ds.SafeGet("VIEW", "TotalDiscount", 0)), CDbl(ds.SafeGet("VIEW", "TotalDiscount", 0)))
        End If
        'adjust
        If CommonRes.GetDbl(ds.SafeGet("VIEW", "TotalAdjustment", 0)) <> 0 Then
            ' The adjustment is debited with its sign flipped, so a positive adjustment of 2
            ' becomes a debit of -2.
            journal.AddDetail(AccountHelper.DebitStr, adjAcc, CDbl(-ds.SafeGet("VIEW", "TotalAdjustment", 0)), CDbl(-ds.SafeGet("VIEW", "TotalAdjustment", 0)))
        End If
        'client 
        journal.AddDetail(AccountHelper.CreditStr, clientAcc, CDbl(ds.SafeGet("VIEW", "TotalAmt", 0) + ds.SafeGet("VIEW", "TotalDiscount", 0) - ds.SafeGet("VIEW", "TotalAdjustment", 0) - ds.SafeGet("VIEW", "TotalAdvances", 0)), CDbl(ds.SafeGet("VIEW", "TotalAmt", 0) + ds.SafeGet("VIEW", "TotalDiscount", 0) - ds.SafeGet("VIEW", "TotalAdjustment", 0) - ds.SafeGet("VIEW", "TotalAdvances", 0)))
        If CommonRes.GetDbl(ds.SafeGet("VIEW", "TotalAdvances", 0)) > 0 Then
            journal.AddDetail(AccountHelper.CreditStr, advAmt, CDbl(ds.SafeGet("VIEW", "TotalAdvances", 0)), CDbl(ds.SafeGet("VIEW", "TotalAdvances", 0)))
        End If
        journal.Save()
        Return True
    End Function

    ''' <summary>
    ''' Performs the same delete as the start of PaymentCounting, without reposting. In a closed
    ''' period it returns False and deletes nothing.
    ''' </summary>
    Public Shared Function DeletePaymentCounting(ds As RKbaseDataSet) As Boolean
        Dim sr As String
        If Not IsYPClosed(CDate(ds.SafeGet("CustomerPay", "PaymentDate", 0))) Then
            sr = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sr, CommonRes.GetStr(ds.SafeGet("CustomerPay", "CustomerPayID", 0)), "Payment")
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The WHERE 1=2 query returns no rows, so Fill gives mtbTrans only TRANSACT's columns. The
    ''' adapter and the counter command are then bound to mConn and mTrans so their writes join that
    ''' transaction.
    ''' </summary>
    Protected Sub InitTrans()
        Dim sr As String
        sr = "SELECT * FROM TRANSACT WHERE 1=2"
        mtbTrans.TableName = "TRANSACT"
        mdaTrans.SelectCommand = New SqlCommand(sr, mConn, mTrans)
        mdaTrans.Fill(mtbTrans)
        CommonRes.SetUpdateCommands(mdaTrans, mtbTrans, "TRANSACTID", mConn, mTrans)
        mcmdCounters.Connection = mConn
        mcmdCounters.Transaction = mTrans
        mcmdCounters.Parameters("@ownertable").Value = "TRANSACT"

    End Sub

    ''' <summary>
    ''' The next TRANSACT counter value from mcmdCounters becomes the new row's TRANSACTID. Clearing
    ''' the table first leaves r as its only row, so Update sends just this one insert.
    ''' </summary>
    Protected Sub AddTrans(r As DataRow)
        Dim myReader As SqlDataReader
        mcmdCounters.Parameters("@ownertable").Value = "TRANSACT"
        myReader = mcmdCounters.ExecuteReader()
        myReader.Read()
        r("TRANSACTID") = myReader("intCurrentValue")
        myReader.Close()
        mtbTrans.Rows.Clear()
        mtbTrans.Rows.Add(r)
        mdaTrans.Update(mtbTrans)
    End Sub

End Class
