' Creates approved advance invoices from a sales order or a customer payment. It also provides
' shared helpers for closing cash sales, email notifications, entity-code uniqueness messages,
' supplier-invoice accounting dates, closed-period checks and journal headers. Both invoice
' builders run on the global SQL connection and transaction, fill one InvoiceMaster row and one
' InvoiceDetail advance line, and split the gross advance into net and VAT in the same way. The
' payment path also writes the new invoice ID back to the payment and then posts the invoice or
' updates its status. Option Compare Text makes every string =, <> and Select Case comparison here
' case-insensitive.
Option Compare Text
Imports System.Data.SqlClient
Imports System.Data
Imports System.Windows.Forms
Imports RKbaseCommon
Imports RKbaseCommon.ExternalFunc
Imports CustCommon.CommonDAL
Imports System.Text.RegularExpressions
Imports CsvHelper
Imports CsvHelper.Configuration
Imports System.ServiceModel
Imports CustCommon.ServiceReference

Partial Public Class TelrariaCommon


    ''' <summary>
    ''' Builds and saves an advance invoice for the sales order in ds, copying company, partner,
    ''' UNP, order ID, currency and VAT rate from SalesOrderHeader. AdvAmt is the gross amount
    ''' including VAT, and the saved invoice data set is returned.
    ''' </summary>
    Public Shared Function CreateAdvInvoiceFromSO(ds As RKbaseDataSet, handler As RKbaseDSManager.CountersEventHandler, AdvAmt As Double, InvoiceDate As Date, WarehouseID As Integer) As RKbaseDataSet
        Dim dsm As New RKbaseDSManager
        ' The manager takes the global connection and transaction, so the invoice is written
        ' inside whatever transaction is open there.
        dsm.Conn = MSSqlHelper.GlobalMSSqlHelper.Connection
        dsm.Trans = MSSqlHelper.GlobalMSSqlHelper.Transaction
        dsm.Init("OrderProcessing", "Invoice", New CommonCalcs)
        ' The caller's counters handler is attached before the record is loaded, added or saved,
        ' so any CountersGetting raised by those calls reaches it.
        AddHandler dsm.CountersGetting, handler
        dsm.LoadRecord(0, True)
        dsm.AddNew(False)
        dsm.DS.SafeSet("A", "InvoiceMaster", "InvoiceType")
        dsm.DS.SafeSet(ds.SafeGet("SalesOrderHeader", "CompanyID"), "InvoiceMaster", "CompanyID")
        dsm.DS.SafeSet(WarehouseID, "InvoiceMaster", "WarehouseMasterID")
        ' InvoiceDate always comes from the server date; the InvoiceDate argument is stored only
        ' as ApprovedOn below.
        dsm.DS.SafeSet(CommonRes.GetServerDatePart, "InvoiceMaster", "InvoiceDate")
        dsm.DS.SafeSet(ds.SafeGet("SalesOrderHeader", "PartnersID"), "InvoiceMaster", "PartnersID")
        dsm.DS.SafeSet(ds.SafeGet("SalesOrderHeader", "UNP"), "InvoiceMaster", "UNP")
        dsm.DS.SafeSet("APPR", "InvoiceMaster", "Status")
        dsm.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "InvoiceMaster", "ApprovedBy")
        dsm.DS.SafeSet(InvoiceDate, "InvoiceMaster", "ApprovedOn")
        dsm.DS.SafeSet(ds.SafeGet("SalesOrderHeader", "SalesOrderHeaderID"), "InvoiceMaster", "SalesOrderHeaderID")
        dsm.DS.SafeSet(ds.SafeGet("SalesOrderHeader", "CurrencyID"), "InvoiceMaster", "CurrencyID")
        dsm.DS.SafeSet(ds.SafeGet("SalesOrderHeader", "VAT"), "InvoiceMaster", "VATPct")
        ' VAT terms are set only for a zero rate. ID 1 applies when EIK_DDS starts with two
        ' uppercase letters and the partner's country is not България. Otherwise ID 3 applies when
        ' the country is set and its EU flag is false. In every other case DDSTermsID is left
        ' untouched. These checks read the new invoice's data set, not the sales order.
        If dsm.DS.SafeGet("InvoiceMaster", "VATPct") = 0 AndAlso
            CommonRes.GetStr(dsm.DS.SafeGet("InvoiceMaster", "EIK_DDS")) <> Nothing AndAlso
            Regex.IsMatch(CommonRes.GetStr(dsm.DS.SafeGet("InvoiceMaster", "EIK_DDS")), "^[A-Z]{2}") AndAlso
            dsm.DS.SafeGet("Partners", "Country") <> "България" Then
            dsm.DS.SafeSet(1, "InvoiceMaster", "DDSTermsID")
        ElseIf dsm.DS.SafeGet("InvoiceMaster", "VATPct") = 0 AndAlso
            dsm.DS.SafeGet("Partners", "Country") <> Nothing AndAlso
            Not dsm.DS.SafeGet("Country", "EU") Then
            dsm.DS.SafeSet(3, "InvoiceMaster", "DDSTermsID")
        End If
        dsm.DS.SafeSet("100", "InvoiceMaster", "TermsCode")

        ' Net is the gross advance divided by 1 + rate/100, rounded to 2 places, and VAT is the
        ' remainder, so net plus VAT equals AdvAmt exactly. For example, 100 at 20% gives 100/1.2
        ' = 83.333, so 83.33 net and 16.67 VAT. A 0% rate leaves the whole amount as net.
        Dim InvAmt As Double = ExternalFunc.afRound(AdvAmt * (1 / (1 + dsm.DS.SafeGet("InvoiceMaster", "VATPct") / 100)), 2)
        Dim VATAmt = AdvAmt - InvAmt

        ' A single line with quantity 1 carries the net amount, so the line total matches
        ' InvoiceAmt; its EntityID comes from the AdvanceEntityID setting.
        Dim dr = dsm.DS.Tables("InvoiceDetail").NewRow
        dr("EntityID") = CommonRes.SettingStr("AdvanceEntityID")
        dr("Qty") = 1
        dr("UnitPrice") = InvAmt
        dsm.DS.Tables("InvoiceDetail").Rows.Add(dr)

        ' InvAmtPlusDisc equals InvoiceAmt because the advance has no discount line.
        dsm.DS.SafeSet(InvAmt, "InvoiceMaster", "InvoiceAmt")
        dsm.DS.SafeSet(VATAmt, "InvoiceMaster", "VATAmt")
        dsm.DS.SafeSet(InvAmt, "InvoiceMaster", "InvAmtPlusDisc")
        dsm.Save()
        Dim res = dsm.DS
        Return res

    End Function
    ''' <summary>
    ''' Same invoice build as CreateAdvInvoiceFromSO, but sourced from a stored customer payment,
    ''' with the VAT rate supplied by the caller. It also links the invoice to the payment and posts
    ''' it.
    ''' </summary>
    Public Shared Function CreateAdvInvoiceFromPayment(CustomerPayID As Integer, handler As RKbaseDSManager.CountersEventHandler,
                                                       AdvAmt As Double, VATPct As Double, Optional WarehouseID As Integer = 0) As RKbaseDataSet
        Dim dsm As New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        ' Both managers share one connection and transaction, so the payment update and the
        ' invoice save happen in the same transaction.
        Dim dsp As New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        dsp.Init("OrderProcessing", "CustomerPay", New CommonCalcs)
        dsp.LoadRecord(CustomerPayID, True)
        Dim ds = dsp.DS
        dsm.Init("OrderProcessing", "Invoice", New CommonCalcs)
        AddHandler dsm.CountersGetting, handler
        dsm.LoadRecord(0, True)
        dsm.AddNew(False)
        dsm.DS.SafeSet("A", "InvoiceMaster", "InvoiceType")
        dsm.DS.SafeSet(ds.SafeGet("CustomerPay", "CompanyID"), "InvoiceMaster", "CompanyID")
        ' A WarehouseID of 0, the default, means the payment's own warehouse is used.
        If WarehouseID = 0 Then
            WarehouseID = dsp.DS.SafeGet("CustomerPay", "WarehouseMasterID")
        End If
        dsm.DS.SafeSet(WarehouseID, "InvoiceMaster", "WarehouseMasterID")
        dsm.DS.SafeSet(CommonRes.GetServerDatePart, "InvoiceMaster", "InvoiceDate")
        dsm.DS.SafeSet(ds.SafeGet("CustomerPay", "CustomerID"), "InvoiceMaster", "PartnersID")
        dsm.DS.SafeSet(Nothing, "InvoiceMaster", "UNP")
        dsm.DS.SafeSet("APPR", "InvoiceMaster", "Status")
        dsm.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "InvoiceMaster", "ApprovedBy")
        ' Unlike the sales-order path, ApprovedOn here is the server date.
        dsm.DS.SafeSet(CommonRes.GetServerDatePart, "InvoiceMaster", "ApprovedOn")
        dsm.DS.SafeSet(ds.SafeGet("CustomerPay", "Currency"), "InvoiceMaster", "CurrencyID")
        dsm.DS.SafeSet(ds.SafeGet("CustomerPay", "CompanyID"), "InvoiceMaster", "CompanyID")
        dsm.DS.SafeSet(VATPct, "InvoiceMaster", "VATPct")
        If dsm.DS.SafeGet("InvoiceMaster", "VATPct") = 0 AndAlso
            CommonRes.GetStr(dsm.DS.SafeGet("InvoiceMaster", "EIK_DDS")) <> Nothing AndAlso
            Regex.IsMatch(CommonRes.GetStr(dsm.DS.SafeGet("InvoiceMaster", "EIK_DDS")), "^[A-Z]{2}") AndAlso
            dsm.DS.SafeGet("Partners", "Country") <> "България" Then
            dsm.DS.SafeSet(1, "InvoiceMaster", "DDSTermsID")
        ElseIf dsm.DS.SafeGet("InvoiceMaster", "VATPct") = 0 AndAlso
            dsm.DS.SafeGet("Partners", "Country") <> Nothing AndAlso
            Not dsm.DS.SafeGet("Country", "EU") Then
            dsm.DS.SafeSet(3, "InvoiceMaster", "DDSTermsID")
        End If
        ' A PaymentType of "cash", in any letter case, selects the КЕШ terms code; every other
        ' type gets "100".
        If ds.SafeGet("CustomerPay", "PaymentType") = "cash" Then
            dsm.DS.SafeSet("КЕШ", "InvoiceMaster", "TermsCode")
        Else
            dsm.DS.SafeSet("100", "InvoiceMaster", "TermsCode")
        End If
        Dim InvAmt As Double = ExternalFunc.afRound(AdvAmt * (1 / (1 + dsm.DS.SafeGet("InvoiceMaster", "VATPct") / 100)), 2)
        Dim VATAmt = AdvAmt - InvAmt

        Dim dr = dsm.DS.Tables("InvoiceDetail").NewRow
        dr("EntityID") = CommonRes.SettingStr("AdvanceEntityID")
        dr("Qty") = 1
        dr("UnitPrice") = InvAmt
        dsm.DS.Tables("InvoiceDetail").Rows.Add(dr)

        dsm.DS.SafeSet(InvAmt, "InvoiceMaster", "InvoiceAmt")
        dsm.DS.SafeSet(VATAmt, "InvoiceMaster", "VATAmt")
        dsm.DS.SafeSet(InvAmt, "InvoiceMaster", "InvAmtPlusDisc")
        dsm.Save()
        ' InvoiceID is read after dsm.Save, so the stored invoice's ID is what gets written into
        ' CustomerPayDetl before the payment is saved.
        dsp.DS.SafeSet(dsm.DS.SafeGet("InvoiceMaster", "InvoiceID"), "CustomerPayDetl", "InvoiceID")
        dsp.Save()
        ' For the DravoVex client the invoice goes through DravovexCommon.InvoicePosting with an
        ' empty table; other clients only get UpdateInvoiceStatus with the invoice's ID and type.
        If CommonRes.CurrentClient.Client = CommonRes.RKBaseClients.DravoVex Then
            DravovexCommon.InvoicePosting(dsm.DS, New DataTable)
        Else
            UpdateInvoiceStatus(dsm.DS.SafeGet("InvoiceMaster", "InvoiceID"), dsm.DS.SafeGet("InvoiceMaster", "InvoiceType"))
        End If
        Return dsm.DS
    End Function
    ''' <summary>
    ''' Closes an open SALE cash sale once its balance due from exact.fGetCashSalesBalDue is within
    ''' 0.01 of zero in either direction. For example, 0.004 or -0.009 closes it, while 0.01 leaves
    ''' it open. The WHERE clause matches only OPEN rows, so a repeat call changes nothing, and
    ''' FinishedOn takes the database server's GETDATE.
    ''' </summary>
    Public Shared Sub UpdateCashSalesStatus(CashSalesID As Integer)
        Dim balDue = CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fGetCashSalesBalDue(@PARAM0)", CashSalesID))
        Dim sql = "update CashSales set Status='CLOSE',FinishedOn=GETDATE() where  Status='OPEN' and Type='SALE' and ID=@PARAM0"
        If afABS(balDue) < 0.01 Then MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, CashSalesID)
    End Sub

    ''' <summary>
    ''' Copies the value only when both rows' tables have the column; a column missing on either
    ''' side is skipped without error.
    ''' </summary>
    Private Shared Sub CopyColumnIfExists(drSource As DataRow, drDestination As DataRow, columnName As String)
        If drSource.Table.Columns.Contains(columnName) AndAlso drDestination.Table.Columns.Contains(columnName) Then
            drDestination(columnName) = drSource(columnName)
        End If
    End Sub
    ''' <summary>
    ''' Sends a plain-text message through the configured SMTP host and port, without SSL and with a
    ''' 1000 ms timeout, from a fixed sender account. A failed or timed-out send throws from
    ''' smtp.Send.
    ''' </summary>
    Public Shared Sub SendEmailNotification(recepient As String, subject As String, body As String)
        Dim smtp As New System.Net.Mail.SmtpClient

        smtp.Host = RKbaseCommon.CommonRes.ConfigStr("Smtp.Host", "10.16.160.23")
        smtp.Port = RKbaseCommon.CommonRes.ConfigInt("Smtp.Port", 25)
        smtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network
        smtp.EnableSsl = False
        smtp.UseDefaultCredentials = False
        smtp.Credentials = New System.Net.NetworkCredential("notifications@mailhost.example", "<SMTP_PASSWORD>")
        smtp.Timeout = 1000
        smtp.Send("notifications@mailhost.example", recepient, subject, body)
    End Sub
    ''' <summary>
    ''' Same send, but from the caller's sender address. With useDefault the process's default
    ''' credentials are used and senderPassword is ignored; otherwise sender and senderPassword
    ''' authenticate.
    ''' </summary>
    Public Shared Sub SendEmailNotification(sender As String, recepient As String, subject As String, body As String, senderPassword As String, Optional useDefault As Boolean = False)
        Dim smtp As New System.Net.Mail.SmtpClient
        smtp.Host = RKbaseCommon.CommonRes.ConfigStr("Smtp.Host", "10.16.160.23")
        smtp.Port = RKbaseCommon.CommonRes.ConfigInt("Smtp.Port", 25)
        smtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network
        smtp.EnableSsl = False
        If useDefault Then
            smtp.UseDefaultCredentials = True
        Else
            smtp.UseDefaultCredentials = False
            smtp.Credentials = New System.Net.NetworkCredential(sender, senderPassword)
        End If

        smtp.Timeout = 1000
        smtp.Send(sender, recepient, subject, body)


    End Sub
    ''' <summary>
    ''' Maps the code returned by exact.CheckEntityID to a resource message naming the kind of
    ''' entity that already uses this ID.
    ''' </summary>
    Public Shared Function GetEntityNotUniqueMessage(EntityID As String) As String
        Select Case CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.CheckEntityID(@PARAM0)", EntityID))
            ' Case Nothing also matches an empty string, since VB treats Nothing and "" as equal
            ' for strings; both return "".
            Case Nothing
                Return ""
            Case "Comp"
                Return My.Resources.CustCommon.strCompExist
            Case "Matl", "Mats"
                Return My.Resources.CustCommon.strMatlExist
            Case "Inst"
                Return My.Resources.CustCommon.strInstrExist
            Case "MIsn"
                Return My.Resources.CustCommon.strGaugeExist
            Case "Mach"
                Return My.Resources.CustCommon.strMachineExist
            Case "Unit"
                Return My.Resources.CustCommon.strWorkUnitExist
            ' An unrecognised code falls through to the final Return Nothing.
            Case Else

        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' The accounting date for a supplier invoice is VATDate when set, otherwise InvoiceDate;
    ''' GetSupplInvMainJHeader uses it as the journal date.
    ''' </summary>
    Protected Shared Function SupplInvAccDate(ds As RKbaseDataSet) As Date
        If ds.SafeGet("SupplierInvoiceMaster", "VATDate") <> Nothing Then
            Return ds.SafeGet("SupplierInvoiceMaster", "VATDate")
        End If
        Return ds.SafeGet("SupplierInvoiceMaster", "InvoiceDate")
    End Function
    ''' <summary>
    ''' Applies the same VATDate-over-InvoiceDate rule to the TransportInvoice table.
    ''' </summary>
    Protected Shared Function SupplInvTransAccDate(ds As RKbaseDataSet) As Date
        If ds.SafeGet("TransportInvoice", "VATDate") <> Nothing Then
            Return ds.SafeGet("TransportInvoice", "VATDate")
        End If
        Return ds.SafeGet("TransportInvoice", "InvoiceDate")
    End Function
    ''' <summary>
    ''' Returns True only when the supplier invoice is found and its accounting date (VATDate, else
    ''' InvoiceDate) is not in a closed period; an invoice that is not found returns False.
    ''' </summary>
    Private Shared Function CheckAddExpInvoiceToCounting(InvoiceID As Integer) As Boolean
        Dim row As DataRow
        If afFileLookUp("SupplierInvoiceMaster", row, "InvoiceDate,VATDate", "SupplierInvoiceID", InvoiceID) Then
            Dim AccDate As Date
            If row("VATDate") <> Nothing Then
                AccDate = row("VATDate")
            Else
                AccDate = row("InvoiceDate")
            End If
            Return Not IsYPClosed(AccDate)
        End If
        Return False
    End Function

    'Проверка на затворен период
    Public Shared Function IsYPClosed(DocDate As Date) As Boolean
        ' Delegates to CompanyAccInfo with the global SQL helper and passes no company, unlike the
        ' overload below.
        Return CompanyAccInfo.IsYPClosed(MSSqlHelper.GlobalMSSqlHelper, DocDate)
    End Function
    Public Shared Function IsYPClosed(DocDate As Date, CompanyID As Integer) As Boolean
        ' A date equal to ClosedPeriod counts as closed; only a strictly later date is open.
        If DocDate > CompanyAccInfo.ClosedPeriod(CompanyID) Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Returns True when any journal line on an account starting with 302, 303 or 304 has no
    ''' EntityID and a currency other than BGN; an empty detail list gives False. The BGN test
    ''' ignores case, but StartsWith is not affected by Option Compare Text.
    ''' </summary>
    Public Shared Function HasEmptyEntityID(jh As JournalHeader) As Boolean
        For Each det In jh.Details
            If (det.AccountKey.StartsWith("302") OrElse det.AccountKey.StartsWith("303") OrElse det.AccountKey.StartsWith("304")) _
                AndAlso det.EntityID = Nothing AndAlso det.Currency <> "BGN" Then
                Return True
            End If
        Next
        Return False
    End Function
    Protected Shared Function GetSupplInvMainJHeader(ds As RKbaseDataSet) As JournalHeader
        If CommonRes.InList(ds.SafeGet("SupplierInvoiceMaster", "InvoiceType"), "I", "A") Then
            Return New JournalHeader("SupplInv", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID"), SupplInvAccDate(ds), ds.SafeGet("SupplierInvoiceMaster", "Notes"),
                                     ds.SafeGet("VIEW", "Reference"), ds.SafeGet("SupplierInvoiceMaster", "CompanyID"))
        ElseIf ds.SafeGet("SupplierInvoiceMaster", "InvoiceType") = "S" Then
            Return New JournalHeader("Insurance", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID"), SupplInvAccDate(ds), ds.SafeGet("SupplierInvoiceMaster", "Notes"),
                                     ds.SafeGet("VIEW", "Reference"), ds.SafeGet("SupplierInvoiceMaster", "CompanyID"))
        ElseIf ds.SafeGet("SupplierInvoiceMaster", "InvoiceType") = "R" Then
            Return New JournalHeader("PayRequest", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID"), SupplInvAccDate(ds), ds.SafeGet("SupplierInvoiceMaster", "Notes"),
                                     ds.SafeGet("VIEW", "Reference"), ds.SafeGet("SupplierInvoiceMaster", "CompanyID"))
        ElseIf CommonRes.InList(ds.SafeGet("SupplierInvoiceMaster", "InvoiceType"), "K", "D") Then
            Return New JournalHeader("DCMemoSupp", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID"), SupplInvAccDate(ds), ds.SafeGet("SupplierInvoiceMaster", "Notes"),
                                     ds.SafeGet("VIEW", "Reference"), ds.SafeGet("SupplierInvoiceMaster", "CompanyID"))
        Else
            Return New JournalHeader("SupplProf", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID"), SupplInvAccDate(ds), ds.SafeGet("SupplierInvoiceMaster", "Notes"),
                                     ds.SafeGet("VIEW", "Reference"), ds.SafeGet("SupplierInvoiceMaster", "CompanyID"))
        End If
    End Function
End Class
