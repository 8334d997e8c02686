' Posts general-ledger journal entries for two kinds of source document held in an RKbaseDataSet:
' accounting protocols and customer payments. Each method reads row 0 of its master table, plus a
' "VIEW" row of amounts and account keys, and builds JournalHeader objects from debit and credit
' details before saving them. Before posting, stored journal headers with the same reference ID
' and journal code are deleted, so a repost replaces earlier entries instead of adding to them.
' When IsYPClosed reports the period closed, no entries are deleted, Save is not called and the
' method returns False. Option Compare Text makes string tests such as the type codes
' case-insensitive.
Option Compare Text

Imports RKbaseCommon

Imports RKbaseCommon.AccountHelper

Partial Public Class AlrenorCommon
    Inherits TelrariaCommon
    ''' <summary>
    ''' Chooses the posting by the protocol's Type: PCA, MOS, SCS, or any other value. It returns
    ''' False only for a closed period; every other path marks the protocol closed and returns True.
    ''' </summary>
    Public Shared Function ProtocolCounting(ds As RKbaseDataSet) As Boolean
        Dim cmdText As String
        Dim jHeader As JournalHeader
        Dim bfInvJHeader As JournalHeader
        Dim sI As Double
        Dim bfInvCurs As Double
        Dim sCurs As Double

        ' Stays 1 when the protocol row has no CompanyID, so the company-specific accounts below
        ' come from company 1.
        Dim mCompID As Integer = 1
        Dim PrYear As Integer
        Dim PrMonth As Integer
        Dim PrevDay As Date
        If ds.SafeGet("AccProtocol", "CompanyID", 0) <> Nothing Then
            mCompID = ds.SafeGet("AccProtocol", "CompanyID", 0)
        End If
        PrYear = CDate(ds.SafeGet("AccProtocol", "Date", 0)).Year
        PrMonth = CDate(ds.SafeGet("AccProtocol", "Date", 0)).Month
        ' The last day of the protocol's month, used as the cutoff for the balance lookup in the
        ' MOS branch. A protocol dated the 10th of a 30-day month gives day 30 of that month.
        PrevDay = New Date(PrYear, PrMonth, Date.DaysInMonth(PrYear, PrMonth))
        If Not IsYPClosed(ds.SafeGet("AccProtocol", "Date", 0)) Then
            cmdText = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(cmdText, CommonRes.GetStr(ds.SafeGet("AccProtocol", "ID", 0)), "Protocol")
        Else
            Return False
        End If

        ' PCA moves the VAT amount from the company's purchase VAT account to its CA purchase VAT
        ' account, with both sides in one header.
        If ds.SafeGet("AccProtocol", "Type", 0) = "PCA" Then
            jHeader = New JournalHeader("Protocol", ds.SafeGet("AccProtocol", "ID", 0), ds.SafeGet("AccProtocol", "Date", 0), Nothing, ds.SafeGet("AccProtocol", "Notes", 0), "1")
            jHeader.AddDetail(DebitStr, CompanyAccInfo.PurchaseVATAccKey(mCompID), ds.SafeGet("AccProtocol", "VATAmount", 0), ds.SafeGet("AccProtocol", "VATAmount", 0), "", 0, "", Nothing)
            jHeader.AddDetail(CreditStr, CompanyAccInfo.CAPurchaseVatAccKey(mCompID), ds.SafeGet("AccProtocol", "VATAmount", 0), ds.SafeGet("AccProtocol", "VATAmount", 0), "", 0, "", Nothing)
            jHeader.Save()
        ElseIf ds.SafeGet("AccProtocol", "Type", 0) = "MOS" Then
            jHeader = New JournalHeader("Protocol", ds.SafeGet("AccProtocol", "ID", 0), ds.SafeGet("AccProtocol", "Date", 0), Nothing, ds.SafeGet("AccProtocol", "Notes", 0), "1")
            ' MOS debits a fixed account for the protocol total and credits each product account
            ' in the detail rows.
            jHeader.AddDetail(DebitStr, "6140-00001/01", ds.SafeGet("AccProtocol", "Amount", 0), ds.SafeGet("AccProtocol", "Amount", 0), "", 0, "", Nothing)
            For Each row As DataRow In ds.Tables("AccProtocolDetail").Rows
                ' Skips deleted rows and rows without a product account or an amount, so those
                ' rows add no credit.
                If row.RowState = DataRowState.Deleted OrElse ds.SafeGet("ProdAccKey", row) = Nothing OrElse ds.SafeGet("Amount", row) = Nothing Then Continue For
                ' sCurs and sI are passed to AccountSaldo for the product account as of PrevDay,
                ' and are read straight after to value the row.
                AccountDAL.AccountSaldo(ds.SafeGet("ProdAccKey", row), PrevDay, sCurs, sI, True, mCompID, Nothing)
                ' Unit value is balance amount divided by balance quantity, or 0 when the quantity
                ' rounds to zero at 8 decimals. For example, sCurs 1500 and sI 30 give 50 per
                ' unit.
                bfInvCurs = IIf(afRound(sI, 8) = 0, 0, sCurs / sI)
                ' The credit is Qty times the unit value, not the row's Amount. With a unit value
                ' of 50 and Qty 4 the credit is 200, while the debit above uses the protocol's
                ' Amount.
                jHeader.AddDetail(CreditStr, ds.SafeGet("ProdAccKey", row), ds.SafeGet("Qty", row) * bfInvCurs, ds.SafeGet("Qty", row), Nothing, 0, ds.SafeGet("EntityID", row), Nothing)
            Next
            jHeader.Save()
        ElseIf ds.SafeGet("AccProtocol", "Type", 0) = "SCS" Then
            ' SCS saves four separate headers under the same reference ID and "Protocol" code. The
            ' delete at the top therefore removes all four on a repost.
            jHeader = New JournalHeader("Protocol", ds.SafeGet("AccProtocol", "ID", 0), ds.SafeGet("AccProtocol", "Date", 0), Nothing, ds.SafeGet("AccProtocol", "Notes", 0), "1")
            jHeader.AddDetail(DebitStr, "6090-060006/02", ds.SafeGet("AccProtocol", "Amount", 0), ds.SafeGet("AccProtocol", "Amount", 0), "", 0, "", Nothing)
            For Each row As DataRow In ds.Tables("AccProtocolDetail").Rows
                If row.RowState = DataRowState.Deleted OrElse ds.SafeGet("ProdAccKey", row) = Nothing OrElse ds.SafeGet("Amount", row) = Nothing Then Continue For
                ' Each credit here uses the row's own Amount and Qty.
                jHeader.AddDetail(CreditStr, ds.SafeGet("ProdAccKey", row), ds.SafeGet("Amount", row), ds.SafeGet("Qty", row), Nothing, 0, ds.SafeGet("EntityID", row), Nothing)
            Next
            'SPISANI STOKOVI
            jHeader.Save()
            ' The second header credits 6090-060006/02 for the same Amount debited to it in the
            ' first header.
            jHeader = New JournalHeader("Protocol", ds.SafeGet("AccProtocol", "ID", 0), ds.SafeGet("AccProtocol", "Date", 0), Nothing, ds.SafeGet("AccProtocol", "Notes", 0), "1")
            jHeader.AddDetail(DebitStr, "6110-990001/01", ds.SafeGet("AccProtocol", "Amount", 0), ds.SafeGet("AccProtocol", "Amount", 0), "", 0, "", Nothing)
            jHeader.AddDetail(CreditStr, "6090-060006/02", ds.SafeGet("AccProtocol", "Amount", 0), ds.SafeGet("AccProtocol", "Amount", 0), "", 0, "", Nothing)
            jHeader.Save()
            'VO TEKOT MESEC
            jHeader = New JournalHeader("Protocol", ds.SafeGet("AccProtocol", "ID", 0), ds.SafeGet("AccProtocol", "Date", 0), Nothing, ds.SafeGet("AccProtocol", "Notes", 0), "1")
            ' The amount columns carry VATAmount, while the quantity argument carries the protocol
            ' Amount.
            jHeader.AddDetail(DebitStr, "6090-060003/01", ds.SafeGet("AccProtocol", "VATAmount", 0), ds.SafeGet("AccProtocol", "Amount", 0), "", 0, "", Nothing)
            jHeader.AddDetail(CreditStr, CompanyAccInfo.SalesVATAccKey(mCompID), ds.SafeGet("AccProtocol", "VATAmount", 0), ds.SafeGet("AccProtocol", "Amount", 0), "", 0, "", Nothing)
            jHeader.Save()
            'VO OD PRETHODEN MESEC
            jHeader = New JournalHeader("Protocol", ds.SafeGet("AccProtocol", "ID", 0), ds.SafeGet("AccProtocol", "Date", 0), Nothing, ds.SafeGet("AccProtocol", "Notes", 0), "1")
            ' The fourth header credits 6090-060003/01 for the VATAmount debited to it in the
            ' third.
            jHeader.AddDetail(DebitStr, "6140-000001/01", ds.SafeGet("AccProtocol", "VATAmount", 0), ds.SafeGet("AccProtocol", "Amount", 0), "", 0, "", Nothing)
            jHeader.AddDetail(CreditStr, "6090-060003/01", ds.SafeGet("AccProtocol", "VATAmount", 0), ds.SafeGet("AccProtocol", "Amount", 0), "", 0, "", Nothing)
            jHeader.Save()
        Else
            If ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0) = "A" Then
            Else

            End If
            ' The debit of TotalAmt balances the two credits only when it equals Amount plus
            ' VATAmount.
            If ds.SafeGet("AccProtocol", "IncludeSJ", 0) Then
                bfInvJHeader = New JournalHeader("Protocol", ds.SafeGet("AccProtocol", "ID", 0), ds.SafeGet("AccProtocol", "Date", 0), Nothing, "", "1")
                bfInvJHeader.AddDetail(DebitStr, ds.SafeGet("VIEW", "RCtVOPAccKey", 0), ds.SafeGet("VIEW", "TotalAmt", 0), ds.SafeGet("VIEW", "TotalAmt", 0), "", 0, "", Nothing)
                bfInvJHeader.AddDetail(CreditStr, ds.SafeGet("VIEW", "RDtVOPAccKey", 0), ds.SafeGet("AccProtocol", "Amount", 0), ds.SafeGet("VIEW", "RDtVOPQty", 0), "", 0, "", Nothing)
                bfInvJHeader.AddDetail(CreditStr, CompanyAccInfo.SalesVATAccKey(mCompID), ds.SafeGet("AccProtocol", "VATAmount", 0), ds.SafeGet("AccProtocol", "VATAmount", 0), "", 0, "", Nothing)
                bfInvJHeader.Save()
            End If
            ' Posts the mirror of the block above, with sides reversed and purchase VAT instead of
            ' sales VAT. It runs only when DCBase is nonzero, and both blocks can post for one
            ' protocol.
            If ds.SafeGet("AccProtocol", "IncludeDJ", 0) And ds.SafeGet("AccProtocol", "DCBase", 0) <> 0 Then
                bfInvJHeader = New JournalHeader("Protocol", ds.SafeGet("AccProtocol", "ID", 0), ds.SafeGet("AccProtocol", "Date", 0), Nothing, "", "1")
                bfInvJHeader.AddDetail(CreditStr, ds.SafeGet("VIEW", "RCtVOPAccKey", 0), ds.SafeGet("VIEW", "TotalAmt", 0), ds.SafeGet("VIEW", "TotalAmt", 0), "", 0, "", Nothing)
                bfInvJHeader.AddDetail(DebitStr, ds.SafeGet("VIEW", "RDtVOPAccKey", 0), ds.SafeGet("AccProtocol", "Amount", 0), ds.SafeGet("VIEW", "RDtVOPQty", 0), "", 0, "", Nothing)
                bfInvJHeader.AddDetail(DebitStr, CompanyAccInfo.PurchaseVATAccKey(mCompID), ds.SafeGet("AccProtocol", "VATAmount", 0), ds.SafeGet("AccProtocol", "VATAmount", 0), "", 0, "", Nothing)
                bfInvJHeader.Save()
            End If
        End If
        ' Reached on every non-closed path, whichever type was posted.
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update AccProtocol set AccStatus='Close' where ID=@PARAM0", ds.SafeGet("AccProtocol", "ID", 0))
        Return True
    End Function


    ''' <summary>
    ''' Posts a customer payment under the "Payment" code. It returns False when the cash account is
    ''' missing, when a needed client or supplier account is missing, or when the period is closed.
    ''' </summary>
    Public Shared Function CustomerPayCounting(ds As RKbaseDataSet) As Boolean
        Dim bChain As String
        Dim cmdText As String
        Dim jHeader As JournalHeader
        Dim mCompID As Integer = 1
        If ds.SafeGet("CustomerPay", "CompanyID", 0) <> Nothing Then
            mCompID = ds.SafeGet("CustomerPay", "CompanyID", 0)
        End If

        ' The cash or bank account key is required on both branches. It receives the main debit.
        bChain = ds.SafeGet("VIEW", "CashAccKey", 0)
        If (bChain = Nothing) Then
            Return False
        End If

        If ds.SafeGet("CustomerPay", "PaymentType", 0) <> "FAC" Then
            ' The company argument is taken straight from CompanyPay's CompanyID, not from
            ' mCompID, so it is not defaulted to 1.
            jHeader = New JournalHeader("Payment", ds.SafeGet("CustomerPay", "CustomerPayID", 0), ds.SafeGet("CustomerPay", "PaymentDate", 0), Nothing, ds.SafeGet("VIEW", "Reference", 0), ds.SafeGet("CustomerPay", "CompanyID", 0))
            If ds.SafeGet("CustomerPay", "PaymentType", 0) = "cash" Then
                ' For cash the debit is the net of both sides: ClientAmt 1000 and SupplierAmt 200
                ' debit 800.
                jHeader.AddDetail(DebitStr, bChain, ds.SafeGet("VIEW", "ClientAmt", 0) - ds.SafeGet("VIEW", "SupplierAmt", 0), ds.SafeGet("VIEW", "ClientQty", 0) - ds.SafeGet("VIEW", "SupplierQty", 0), ds.SafeGet("CustomerPay", "Notes", 0), 0, "", Nothing)
            Else
                jHeader.AddDetail(DebitStr, bChain, ds.SafeGet("VIEW", "BankAmt", 0), ds.SafeGet("VIEW", "BankQty", 0), "", 0, "", Nothing)
            End If
            ' The client side is credited only when its quantity exceeds 0.001 in either sign. A
            ' missing account then returns False before any old entries are deleted.
            If afABS(ds.SafeGet("VIEW", "ClientQty", 0)) > 0.001 Then
                If ds.SafeGet("VIEW", "ClientAccKey", 0) = Nothing Then
                    Return False
                End If
                jHeader.AddDetail(CreditStr, ds.SafeGet("VIEW", "ClientAccKey", 0), ds.SafeGet("VIEW", "ClientAmt", 0), ds.SafeGet("VIEW", "ClientQty", 0), "", 0, "", Nothing)
            End If
            If afABS(ds.SafeGet("VIEW", "SupplierQty", 0)) > 0.001 Then
                If ds.SafeGet("VIEW", "SupplierAccKey", 0) = Nothing Then
                    Return False
                End If
                jHeader.AddDetail(DebitStr, ds.SafeGet("VIEW", "SupplierAccKey", 0), ds.SafeGet("VIEW", "SupplierAmt", 0), ds.SafeGet("VIEW", "SupplierQty", 0), "", 0, "", Nothing)
            End If
            If ds.SafeGet("CustomerPay", "BankAccountID", 0) <> Nothing And ds.SafeGet("CustomerPay", "BankRate", 0) <> Nothing Then
                ' The difference between the bank amount and the net client amount. For example,
                ' bank 805, client 1000 and supplier 200 give 5, credited to rate income. A
                ' negative difference is debited to rate expense, and anything inside ±0.01 posts
                ' nothing.
                Dim posleden As Double = ds.SafeGet("VIEW", "BankAmt", 0) - (ds.SafeGet("VIEW", "ClientAmt", 0) - ds.SafeGet("VIEW", "SupplierAmt", 0))
                If posleden <= -0.01 Then
                    jHeader.AddDetail(DebitStr, CompanyAccInfo.RateExpenseKey(mCompID), afABS(posleden), afABS(posleden), "", 0, "", Nothing)
                ElseIf posleden >= 0.01 Then
                    jHeader.AddDetail(CreditStr, CompanyAccInfo.RateIncomAccKey(mCompID), afABS(posleden), afABS(posleden), "", 0, "", Nothing)
                End If
            End If
        Else
            If ds.SafeGet("VIEW", "ClientAccKey", 0) = Nothing Then
                Return False
            End If
            jHeader = New JournalHeader("Payment", ds.SafeGet("CustomerPay", "CustomerPayID", 0), ds.SafeGet("CustomerPay", "PaymentDate", 0), Nothing, ds.SafeGet("VIEW", "Reference", 0), ds.SafeGet("CustomerPay", "CompanyID", 0))
            jHeader.AddDetail(CreditStr, ds.SafeGet("VIEW", "ClientAccKey", 0), ds.SafeGet("VIEW", "ClientAmt", 0), ds.SafeGet("VIEW", "ClientQty", 0), "", 0, "", Nothing)
            Dim uplata As Double = ds.SafeGet("VIEW", "BankAmt", 0)
            Dim raska As Double = ds.SafeGet("VIEW", "BankQty", 0)
            ' Splits the bank amount 90/10: the rounded 90% goes to the partner's FactCreditAccKey
            ' and the remainder to the cash account, so the two always sum to BankAmt. For
            ' example, 1000.10 splits into 900.09 and 100.01; quantities are split the same way.
            jHeader.AddDetail(DebitStr, ds.SafeGet("Partners", "FactCreditAccKey", 0), afRound(uplata * 0.9, 2), afRound(raska * 0.9, 2), "", 0, "", Nothing)
            jHeader.AddDetail(DebitStr, bChain, uplata - afRound(uplata * 0.9, 2), raska - afRound(raska * 0.9, 2), "", 0, "", Nothing)
        End If
        ' Old "Payment" entries for this payment are removed before reposting, after the account
        ' checks above, so a Return False leaves them as they were. A closed period returns before
        ' anything is deleted.
        If Not IsYPClosed(ds.SafeGet("CustomerPay", "PaymentDate", 0)) Then
            cmdText = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(cmdText, CommonRes.GetStr(ds.SafeGet("CustomerPay", "CustomerPayID", 0)), "Payment")
        Else
            Return False
        End If

        ' A header holding only the cash debit is not saved, yet the old entries have already been
        ' deleted and True is still returned.
        If jHeader.Details.Count > 1 Then
            jHeader.Save()
        End If
        Return True
    End Function
End Class
