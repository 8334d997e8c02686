' Posts supplier payments to the general ledger, keeps supplier invoice payment status in step
' with payments, and adds helpers for expense distribution, QC lots and rejects, and outbound
' warehouse requests. SupplierPayCounting builds an SPayment journal and, for a voided payment, a
' reversing VSPayment journal; IsYPClosed decides whether old journals may be replaced.
' SIPaymentPost adds each payment line to its invoice's paid amount, logs an SIPay transaction
' row, and calls UpdatePaidStatus to set OPEN or CLOSE from the balance due. CreateShipper saves a
' type "I" warehouse request, records Ship operations for lots, posts it through WHRequestPost and
' then refreshes the sales order releases through UpdateSalesOrder.
Option Compare Text
Imports RKbaseCommon
Imports RKbaseCommon.MSSqlHelper
Imports RKbaseCommon.Common_Enum
Imports RKbaseCommon.CommonRes
Imports System.Data.SqlClient
Imports CustCommon.CommonDAL
Imports CustCommon.LotHelper


Partial Public Class LorrobexCommon
#Region "Supplier Payment"
    ''' <summary>
    ''' Reads only row 0 of SupplierPay, VIEW and BankAccounts. Cash and check payments credit the
    ''' currency's cash account, while other payment types credit the bank account's key.
    ''' </summary>
    Public Shared Function SupplierPayCounting(ByVal ds As RKbaseDataSet) As Boolean
        Dim J As JournalHeader
        Dim PostDate As Date = GetDate(ds.SafeGet("SupplierPay", "PaymentDate", 0))
        Dim AcctKey As String
        If InList(ds.SafeGet("SupplierPay", "PaymentType", 0), "cash", "check") Then
            AcctKey = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select CashAccountKey from Currency where ID=@PARAM0", ds.SafeGet("SupplierPay", "Currency", 0))
        Else
            AcctKey = ds.SafeGet("BankAccounts", "AccountKey", 0)
        End If
        ' Returning here, or at the checks below, happens before the delete, so the payment keeps
        ' its old SPayment journal.
        If AcctKey = Nothing Then Return False
        ' The journal is keyed by SupplierPayID and code SPayment; the credit amount is SupplAmt
        ' for cash or check and BankAmt for other types.
        J = New JournalHeader("SPayment", ds.SafeGet("SupplierPay", "SupplierPayID", 0), PostDate, Nothing, ds.SafeGet("VIEW", "Reference", 0), "1")
        If InList(ds.SafeGet("SupplierPay", "PaymentType", 0), "cash", "check") Then
            J.AddDetail(AccountHelper.CreditStr, AcctKey, ds.SafeGet("VIEW", "SupplAmt", 0), ds.SafeGet("VIEW", "SupplAmt", 0), "", 0, "", Nothing)
        Else
            J.AddDetail(AccountHelper.CreditStr, AcctKey, ds.SafeGet("VIEW", "BankAmt", 0), ds.SafeGet("VIEW", "BankAmt", 0), "", 0, "", Nothing)
        End If

        If ds.SafeGet("VIEW", "SupplAccKey", 0) = Nothing Then Return False
        ' This returns False only when SupplAmt is empty and BankAmt is set: SupplAmt empty with
        ' BankAmt 100 gives False, but both empty passes on to the debit line.
        If ds.SafeGet("VIEW", "SupplAmt", 0) = Nothing AndAlso Not ds.SafeGet("VIEW", "BankAmt", 0) = Nothing Then Return False
        ' The supplier debit always uses SupplAmt, so for a bank payment the credit side (BankAmt)
        ' and the debit side are taken from different fields.
        J.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "SupplAccKey", 0), ds.SafeGet("VIEW", "SupplAmt", 0), ds.SafeGet("VIEW", "SupplAmt", 0), "", 0, "", Nothing)
        ' The old SPayment journal is deleted only while the payment date falls in an open period.
        ' In a closed period nothing is deleted or saved, and False is returned.
        If Not IsYPClosed(PostDate) Then
            Dim sql As String = "DELETE FROM GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, GetStr(ds.SafeGet("SupplierPay", "SupplierPayID", 0)), "SPayment")
        Else
            Return False
        End If
        ' Saving comes after the delete, so the new SPayment journal replaces the previous one
        ' instead of sitting beside it.
        J.Save()

        ' A void adds a second journal, VSPayment, with the sides swapped and dated on VoidOn.
        If GetStr(ds.SafeGet("SupplierPay", "Status", 0)) = "void" Then
            ' Unlike the SPayment step, a closed void period only skips the delete; the new
            ' VSPayment journal is still built and saved.
            If Not IsYPClosed(ds.SafeGet("SupplierPay", "VoidOn", 0)) Then
                Dim sql As String = "DELETE FROM GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, GetStr(ds.SafeGet("SupplierPay", "SupplierPayID", 0)), "VSPayment")
            End If

            If InList(ds.SafeGet("SupplierPay", "PaymentType", 0), "cash", "check") Then
                AcctKey = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select CashAccountKey from Currency where ID=@PARAM0", ds.SafeGet("SupplierPay", "Currency", 0))
            Else
                AcctKey = ds.SafeGet("BankAccounts", "AccountKey", 0)
            End If
            If AcctKey = Nothing Then Return False
            PostDate = GetDate(ds.SafeGet("SupplierPay", "VoidOn", 0))
            J = New JournalHeader("VSPayment", ds.SafeGet("SupplierPay", "SupplierPayID", 0), PostDate, Nothing, ds.SafeGet("VIEW", "Reference", 0), "1")
            If InList(ds.SafeGet("SupplierPay", "PaymentType", 0), "cash", "check") Then
                J.AddDetail(AccountHelper.DebitStr, AcctKey, ds.SafeGet("VIEW", "SupplAmt", 0), ds.SafeGet("VIEW", "SupplAmt", 0), "", 0, "", Nothing)
            Else
                J.AddDetail(AccountHelper.DebitStr, AcctKey, ds.SafeGet("VIEW", "BankAmt", 0), ds.SafeGet("VIEW", "BankAmt", 0), "", 0, "", Nothing)
            End If

            If ds.SafeGet("VIEW", "SupplAccKey", 0) = Nothing Then Return False
            ' This check is stricter than the SPayment one: any empty SupplAmt returns False. That
            ' False comes after the SPayment journal has already been saved.
            If ds.SafeGet("VIEW", "SupplAmt", 0) = Nothing Then Return False
            J.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "SupplAccKey", 0), ds.SafeGet("VIEW", "SupplAmt", 0), ds.SafeGet("VIEW", "SupplAmt", 0), "", 0, "", Nothing)
            J.Save()
        End If
        Return True
    End Function

    ''' <summary>
    ''' UndoTrans is called for SIPay with this payment's ID before the lines are applied again. The
    ''' function returns True whenever no SqlException is thrown.
    ''' </summary>
    Public Function SIPaymentPost(ByVal ds As RKbaseDataSet) As Boolean
        Dim res As Boolean = True
        Dim tran As DataRow

        Try
            InitTrans()
            UndoTrans("SIPay", ds.SafeGet("SupplierPay", "SupplierPayID", 0))
            ' Adds to DirectPaidAmt instead of setting it, treating a null column or amount as 0.
            Dim sqlstr As String = "UPDATE SupplierInvoiceMaster SET DirectPaidAmt=isnull(DirectPaidAmt,0) + isnull(@PARAM0,0) WHERE SupplierInvoiceID=@PARAM1"
            Dim BalDue As String = "SELECT exact.fGetSIBalDue(@PARAM0,0,NULL)"
            For Each row As DataRow In ds.Tables("SupplierPaydetl").Rows
                If Not row.RowState = DataRowState.Deleted Then
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sqlstr, GetDbl(row("Amount")), GetInt(row("SupplierInvoiceID")))
                    UpdatePaidStatus(GetInt(row("SupplierInvoiceID")), GetStr(row("InvoiceType")))

                    tran = mtbTrans.NewRow()
                    tran("Tran ID") = "SIPay"
                    tran("MasterID") = ds.SafeGet("SupplierPay", "SupplierPayID", 0)
                    tran("Quantity") = CommonRes.GetDbl(row("Amount"))
                    tran("SourceID") = CommonRes.GetInt(row("SupplierInvoiceID"))
                    tran("Process Date") = Date.Now
                    AddTrans(tran)
                    res = False
                    ' Continue For means the check below runs only for deleted rows.
                    Continue For

                End If

                ' A deleted row has no current values, so the invoice ID and type come from the
                ' Original version; this recomputes the status of invoices removed from the
                ' payment.
                If row.RowState = DataRowState.Deleted Then
                    UpdatePaidStatus(GetInt(row("SupplierInvoiceID", DataRowVersion.Original)), GetStr(row("InvoiceType", DataRowVersion.Original)))
                End If
            Next
            Return True
        Catch ex As SqlException
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' When iType is empty it is read from the invoice itself.
    ''' </summary>
    Public Shared Sub UpdatePaidStatus(ByVal SIID As Integer, ByVal iType As String)
        If String.IsNullOrEmpty(iType) Then
            iType = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select InvoiceType from SupplierInvoiceMaster where SupplierInvoiceID=@PARAM0", SIID))
        End If
        Dim BalDue As String = "SELECT exact.fGetSIBalDue(@PARAM0,0,NULL)"
        Dim iBalDue As Double = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(BalDue, SIID))
        ' Balance is rounded to 5 places. A non-D invoice stays OPEN with a positive balance, a D
        ' invoice with a negative one; zero closes either. Example: -12.5 gives OPEN for type D
        ' and CLOSE for other types, and 0.000004 rounds to 0 and gives CLOSE.
        If (Math.Round(iBalDue, 5) > 0 AndAlso iType <> "D") OrElse (Math.Round(iBalDue, 5) < 0 AndAlso iType = "D") Then
            ' The PaymentStatus<>'CLOSEUSR' condition leaves invoices in that status unchanged by
            ' either update.
            BalDue = "UPDATE SupplierInvoiceMaster SET PaymentStatus='OPEN' WHERE SupplierInvoiceID=@PARAM0 and PaymentStatus<>'CLOSEUSR'"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(BalDue, SIID)
        Else
            BalDue = "UPDATE SupplierInvoiceMaster SET PaymentStatus='CLOSE' WHERE SupplierInvoiceID=@PARAM0 and PaymentStatus<>'CLOSEUSR'"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(BalDue, SIID)
        End If
    End Sub

    Private Shared Function SupplInvAccDate(ByVal ds As RKbaseDataSet) As Date
        Return GetDate(ds.SafeGet("SupplierInvoiceMaster", "PostDate", 0))
    End Function
    Private Shared Function SupplInvTransAccDate(ByVal ds As RKbaseDataSet) As Date
        Return ds.SafeGet("TransportInvoice", "InvoiceDate", 0)
    End Function

    ''' <summary>
    ''' A date on or before ClosedPeriod(1) counts as closed; a date one day later counts as open.
    ''' </summary>
    Public Shared Function IsYPClosed(ByVal DocDate As Date) As Boolean
        Dim IsClosed As Boolean = DocDate <= CompanyAccInfo.ClosedPeriod(1)
        If IsClosed Then Return True
        Return False
    End Function
#End Region

    ''' <summary>
    ''' Returns a copy of the rows matching Filter with an _AddAmount column that spreads AddAmount
    ''' in proportion to AmountFld. Every row but the last is rounded to 2 decimals and the last
    ''' takes the remainder, so the parts add up exactly: amounts 1, 1, 1 with AddAmount 10 give
    ''' 3.33, 3.33, 3.34.
    ''' </summary>
    Public Shared Function AddExpDistrib(ByVal tb As DataTable, ByVal Filter As String, ByVal AmountFld As String, ByVal AddAmount As Double) As DataTable
        Dim tb1 = tb.Clone
        Dim ss1 As Double, ss2 As Double, ss3 As Double, ci As Integer
        Dim rows = tb.Select(Filter)
        For Each r As DataRow In rows
            tb1.ImportRow(r)
        Next
        tb1.Columns.Add("_AddAmount", GetType(Double))
        For Each r As DataRow In rows
            If r.RowState = DataRowState.Deleted Then Continue For
            ' ss3 is the total of AmountFld over the non-deleted matching rows, the denominator of
            ' each share.
            ss3 = ss3 + CommonRes.GetDbl(r(AmountFld))
        Next
        For Each r As DataRow In tb1.Rows
            ss1 = 0
            If Not r.RowState = DataRowState.Deleted Then
                ' With AddAmount zero or negative, or a zero total, every row gets 0.
                If AddAmount > 0 Then
                    If ss3 <> 0 Then
                        ' ci counts rows of the copy, so the row at position rows.Length - 1
                        ' receives the remainder.
                        If ci < rows.Length - 1 Then
                            ss1 = ExternalFunc.afRound(CommonRes.GetDbl(r(AmountFld)) * AddAmount / ss3, 2)
                            ss2 = ss2 + ss1
                        Else
                            ss1 = AddAmount - ss2
                        End If
                    End If
                End If
            End If
            r("_AddAmount") = ss1
            ci = ci + 1
        Next
        Return tb1
    End Function

#Region "QC "
    ''' <summary>
    ''' Creates a lot with a default lot number from the row's location and entity fields, then
    ''' returns the new LotMasterID from the dataset that CreateLot returns.
    ''' </summary>
    Private Shared Function AddLot(ByVal r As DataRow, ByVal WarehouseMasterID As Integer) As Integer
        Dim Lot As New Lot
        Lot.LotNo = CommonDAL.GetDefaultLotNo()
        Lot.Closed = 0
        Lot.Location = GetStr(r("Location"))
        Lot.WHMasterID = WarehouseMasterID
        Lot.EntityType = GetStr(r("EntityType"))
        Lot.EntityID = GetStr(r("EntityID"))

        ' The lot gets status DONOTAPPR when GetOTKStatus returns 0, and no status otherwise.
        Lot.Status = IIf(GetOTKStatus(GetStr(r("EntityType")), GetStr(r("EntityID")), 0) = 0, "DONOTAPPR", Nothing)
        ' In VB a Long compared with Nothing is compared with 0, so a MfgLotID of 0 is stored as
        ' Nothing.
        Lot.MfgLotID = IIf(GetLong(r("MfgLotID")) = Nothing, Nothing, GetLong(r("MfgLotID")))
        Lot.Quality = Nothing
        Dim ds As RKbaseDataSet

        ds = LotHelper.CreateLot(Lot, True)

        Return ds.SafeGet("LotMaster", "LotMasterID", 0)
    End Function

    ''' <summary>
    ''' Creates a QC Reject record linked to the lot on the shared connection and transaction, and
    ''' returns the new reject's ID.
    ''' </summary>
    Public Shared Function CreateReject(ByVal lotMasterID As Integer) As Integer
        Dim rmgr = New RKbaseDSManager(GlobalMSSqlHelper.Connection, GlobalMSSqlHelper.Transaction)
        rmgr.Init("QC", "Reject", New CommonCalcs())
        rmgr.AddNew(False)
        rmgr.DS.SafeSet(lotMasterID, "Reject", "LotMasterID", 0)
        rmgr.Save()

        Return rmgr.DS.SafeGet2("Reject", "ID", 0)
    End Function
#End Region
#Region "Sales Order"

    ''' <summary>
    ''' Only type "I" requests touch sales orders; each detail row's SalesOrderReleaseID is passed
    ''' as a string.
    ''' </summary>
    Public Shared Sub UpdateSalesOrder(ByVal ds As RKbaseDataSet)
        If ds.SafeGet("WarehouseRequestHeader", "Type", 0) = "I" Then
            For Each r As DataRow In ds.Tables("WarehouseRequestDetail").Rows
                UpdateSORelStatus(r("SalesOrderReleaseID").ToString)
            Next
        End If
    End Sub
#End Region

#Region "WH request"
    Public Shared Function CreateShipper(ByVal partnersID As Integer, ByVal deliveryAddressID As String, ByVal shipVia As String, ByVal shipViaDesc As String,
                                         ByVal incotermsCode As String, ByVal incotermsDesc As String, ByVal shippingInstructions As String,
                                         ByVal termsOfPayment As String, ByVal releases As List(Of KeyValuePair(Of String, Integer)),
                                         ByVal lots As List(Of KeyValuePair(Of Integer, Double))) As Integer
        Dim poster As New LorrobexCommon
        Dim mgr = New RKbaseDSManager(GlobalMSSqlHelper.Connection, GlobalMSSqlHelper.Transaction)
        mgr.Init("Warehouse", "WarehouseRequest", New CommonCalcs())
        mgr.LoadRecord(0, True)
        mgr.AddNew(False)
        mgr.DS.SafeSet("I", "WarehouseRequestHeader", "Type", 0)
        mgr.DS.SafeSet(partnersID, "WarehouseRequestHeader", "PartnersID", 0)
        mgr.DS.SafeSet(shipVia, "WarehouseRequestHeader", "ShipVia", 0)
        mgr.DS.SafeSet(shipViaDesc, "WarehouseRequestHeader", "ShipViaDesc", 0)
        mgr.DS.SafeSet(incotermsCode, "WarehouseRequestHeader", "IncotermsCode", 0)
        mgr.DS.SafeSet(incotermsDesc, "WarehouseRequestHeader", "IncotermsDesc", 0)
        mgr.DS.SafeSet(deliveryAddressID, "WarehouseRequestHeader", "DeliveryAddressID", 0)
        mgr.DS.SafeSet("NEW", "WarehouseRequestHeader", "Status", 0)
        mgr.DS.SafeSet(10, "WarehouseRequestHeader", "WarehouseMasterID", 0)

        Dim r As DataRow
        For Each p In releases
            r = mgr.DS.Tables("WarehouseRequestDetail").NewRow
            r("SalesOrderReleaseID") = p.Key
            r("Qty") = p.Value
            mgr.DS.Tables("WarehouseRequestDetail").Rows.Add(r)
        Next
        ' Saving before the lot loop gives the detail row its WarehouseRequestDetailID, which the
        ' operations use as SourceID.
        mgr.Save()
        Dim hasLots As Boolean = False
        If lots IsNot Nothing Then
            For Each p In lots
                Dim oper = New WHOperation
                oper.LotMasterID = p.Key
                oper.Qty = p.Value
                oper.Status = "1"
                oper.OperCode = "Ship"
                ' Every lot operation takes SourceID from detail row 0, whatever release the lot
                ' belongs to.
                oper.SourceID = mgr.DS.SafeGet("WarehouseRequestDetail", "WarehouseRequestDetailID", 0)
                LotHelper.CreateWHOperation(oper)
                Dim row As DataRow
                ' Each created operation is also added to the dataset's WarehouseOperations table,
                ' so WHRequestPost sees the lots.
                row = mgr.DS.Tables("WarehouseOperations").NewRow
                row("WarehouseOperationID") = oper.WHOperID
                row("LotMasterID") = oper.LotMasterID
                row("SourceID") = oper.SourceID
                row("OperationCode") = oper.OperCode
                row("Qty") = oper.Qty
                mgr.DS.Tables("WarehouseOperations").Rows.Add(row)
                hasLots = True
            Next
        End If
        ' The poster uses the helper's connection and transaction, so posting runs in the same
        ' transaction as the saves above.
        poster.Connection = GlobalMSSqlHelper.Connection
        poster.Transaction = GlobalMSSqlHelper.Transaction

        poster.WHRequestPost(mgr.DS, hasLots)
        ' The header Type was set to "I" above, so this call always updates the releases.
        UpdateSalesOrder(mgr.DS)
        Return mgr.DS.SafeGet("WarehouseRequestHeader", "WarehouseRequestHeaderID", 0)
    End Function
#End Region

End Class
