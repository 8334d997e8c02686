Option Compare Text

Imports RKbaseCommon

Partial Public Class DravovexCommon
    Inherits AlrenorCommon

#Region "Product categories"

    ''' <summary>
    ''' True when the product category code lies in one of the categories: the codes are
    ''' hierarchical with "-" after each level ("AL-PR-"), so "AL" holds "AL-" and everything under
    ''' it. A code without the closing "-" is read with it; an empty code is in no category.
    ''' </summary>
    Public Shared Function IsInProductCategory(ByVal categoryCode As String, ByVal ParamArray categories() As String) As Boolean
        Dim code As String = CommonRes.GetStr(categoryCode).Trim()
        If code = String.Empty OrElse categories Is Nothing Then Return False
        If Not code.EndsWith("-") Then code &= "-"
        For Each cat As String In categories
            Dim c As String = CommonRes.GetStr(cat).Trim().TrimEnd("-"c)
            If c = String.Empty Then Continue For
            If code.StartsWith(c & "-", StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

#End Region

#Region "Warehouse requests"

    ''' <summary>
    ''' Fills the net weight of the request's lines before they are saved: quantity times the
    ''' entity's weight per unit (its NET_WEIGHT attribute). Lines of entities without that
    ''' attribute keep the weight they have; deleted lines are skipped.
    ''' </summary>
    Public Shared Sub UpdateWarehouseRequestWeights(ByVal ds As RKbaseDataSet)
        If ds Is Nothing OrElse Not ds.Tables.Contains("WarehouseRequestDetail") Then Return
        Dim dt As DataTable = ds.Tables("WarehouseRequestDetail")
        If Not dt.Columns.Contains("NetWeight") OrElse Not dt.Columns.Contains("EntityID") Then Return
        Dim helper As MSSqlHelper = If(ds.LocalSqlHelper, MSSqlHelper.GlobalMSSqlHelper)
        Dim weights As New Dictionary(Of String, Double?)(StringComparer.OrdinalIgnoreCase)
        For Each r As DataRow In dt.Rows
            If r.RowState = DataRowState.Deleted Then Continue For
            Dim entityID As String = CommonRes.GetStr(r("EntityID"))
            If entityID = String.Empty Then Continue For
            If Not weights.ContainsKey(entityID) Then
                Dim o As Object = helper.ExecuteScalar("SELECT ca.Value FROM ComponentAttr ca WHERE ca.ComponentID=@PARAM0 AND ca.AttrID='NET_WEIGHT'", entityID)
                weights(entityID) = If(o Is Nothing OrElse IsDBNull(o) OrElse CommonRes.GetStr(o).Trim() = String.Empty, CType(Nothing, Double?), CommonRes.GetDbl(o))
            End If
            Dim w As Double? = weights(entityID)
            If Not w.HasValue Then Continue For
            Dim netWeight As Double = Math.Round(CommonRes.GetDbl(r("Qty")) * w.Value, 4)
            If CommonRes.GetDbl(r("NetWeight")) <> netWeight OrElse r.IsNull("NetWeight") Then r("NetWeight") = netWeight
        Next
    End Sub

#End Region

#Region "Prices"

    ''' <summary>
    ''' The price of a component in the sale price lists of a price group, looking at the group's
    ''' substitute component first (see the overload with direct).
    ''' </summary>
    Public Shared Function FindComponentPriceInGroup(priceGroupID As Integer, componentID As String, currency As String, [date] As Date) As Double
        Return FindComponentPriceInGroup(priceGroupID, componentID, currency, [date], False)
    End Function

    ''' <summary>
    ''' The price of a component in one price list today, converted from the list's currency into
    ''' <paramref name="currency"/> (the list's BGN rate, or the rate of the day, then BGN to the
    ''' currency); 0 when the list has no price for it.
    ''' </summary>
    Public Shared Function FindComponentPriceDravovex(ByVal priceListID As Integer, ByVal componentID As String, ByVal currency As String) As Double
        Dim cutDate As Date = CommonRes.GetServerDatePart()
        Using MSHH = MSSqlHelper.CreateInstance()
            Dim v As Double = PriceHelper.FindComponentUnitPrice(MSHH, priceListID, componentID, cutDate, False, False, False)
            If v <= 0 Then Return 0
            Dim dt As DataTable = MSHH.LoadDataTable("SELECT h.Currency, h.BGNRate, " &
                "isnull(nullif(h.BGNRate, 0), exact.fCurrencyRate(h.Currency, 'BGN', @PARAM2)) * exact.fCurrencyRate('BGN', @PARAM1, @PARAM2) AS CurrencyRate " &
                "FROM PriceListHeader h WHERE h.ID=@PARAM0", False, priceListID, currency, cutDate)
            If dt.Rows.Count = 0 Then Return v
            Dim hdr As DataRow = dt.Rows(0)
            If CommonRes.GetStr(hdr("Currency")) <> currency Then
                If CommonRes.GetDbl(hdr("BGNRate")) > 0 AndAlso currency = "BGN" Then
                    v *= CommonRes.GetDbl(hdr("BGNRate"))
                Else
                    v *= CommonRes.GetDbl(hdr("CurrencyRate"))
                End If
            End If
            Return v
        End Using
    End Function

#End Region

#Region "Imported invoices"

    ''' <summary>
    ''' Creates a sales invoice for an imported document: the header, numbered with the imported
    ''' invoice number as its InvoiceID, and one line of the net amount (the gross
    ''' <paramref name="amount"/> less <paramref name="vatPct"/> VAT). With
    ''' <paramref name="makeCounting"/> the invoice is also posted. Returns the InvoiceID.
    ''' </summary>
    Private Shared Function CreateInvoice(ByVal invoiceNo As Object, ByVal companyID As Integer, ByVal partnersID As Integer, ByVal currencyID As String,
                                          ByVal vatPct As Double, ByVal description As String, ByVal amount As Double, ByVal invoiceDate As Date,
                                          ByVal dueDate As Date, ByVal warehouseMasterID As Integer, ByVal invoiceType As String,
                                          ByVal detailDescription As String, ByVal makeCounting As Boolean) As Long
        Dim invoiceID As Long = CommonRes.GetLong(invoiceNo)
        If invoiceID <= 0 Then Throw New ArgumentException("Invalid invoice number: " & CommonRes.GetStr(invoiceNo))
        Dim net As Double = Math.Round(amount * 100.0 / (100.0 + vatPct), 2)
        Dim vat As Double = Math.Round(amount - net, 2)

        Dim man As New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        man.Init("OrderProcessing", "Invoice", New CommonCalcs())
        man.LoadRecord(0, True)
        man.AddNew(True)

        Dim ds As RKbaseDataSet = man.DS
        ds.SafeSet(invoiceID, "InvoiceMaster", "InvoiceID", 0)
        ds.SafeSet(companyID, "InvoiceMaster", "CompanyID", 0)
        ds.SafeSet(partnersID, "InvoiceMaster", "PartnersID", 0)
        ds.SafeSet(currencyID, "InvoiceMaster", "CurrencyID", 0)
        ds.SafeSet(RateOf(currencyID, invoiceDate), "InvoiceMaster", "CurrencyRate", 0)
        ds.SafeSet(invoiceDate, "InvoiceMaster", "InvoiceDate", 0)
        ds.SafeSet(warehouseMasterID, "InvoiceMaster", "WarehouseMasterID", 0)
        ds.SafeSet(invoiceType, "InvoiceMaster", "InvoiceType", 0)
        ds.SafeSet(description, "InvoiceMaster", "Notes", 0)
        ds.SafeSet(vatPct, "InvoiceMaster", "VATPct", 0)
        ds.SafeSet(net, "InvoiceMaster", "InvoiceAmt", 0)
        ds.SafeSet(net, "InvoiceMaster", "InvAmtPlusDisc", 0)
        ds.SafeSet(vat, "InvoiceMaster", "VATAmt", 0)
        SetTerms(ds, "InvoiceMaster", invoiceDate, dueDate)

        Dim det As DataRow = ds.Tables("InvoiceDetail").NewRow()
        If det.Table.Columns.Contains("InvoiceID") Then det("InvoiceID") = invoiceID
        det("GoodName") = detailDescription
        det("Qty") = 1
        det("UnitPrice") = net
        ds.Tables("InvoiceDetail").Rows.Add(det)

        man.Save()
        If makeCounting Then InvoicePosting(man.DS, New DataTable)
        Return CommonRes.GetLong(man.DS.SafeGet("InvoiceMaster", "InvoiceID", 0))
    End Function

    ''' <summary>
    ''' Creates a supplier invoice for an imported document: the header with the supplier's invoice
    ''' number and one line of the net amount (the gross <paramref name="amount"/> less
    ''' <paramref name="vatPct"/> VAT). Types: I invoice, K credit note, A advance. A rate of 0
    ''' takes the rate of the invoice date. Returns the SupplierInvoiceID.
    ''' </summary>
    Private Shared Function CreateSupplierInvoice(ByVal invoiceNo As Object, ByVal companyID As Integer, ByVal supplierID As Integer, ByVal currencyID As String,
                                                  ByVal vatPct As Double, ByVal description As String, ByVal amount As Double, ByVal invoiceDate As Date,
                                                  ByVal dueDate As Date, ByVal invoiceType As String, ByVal detailDescription As String,
                                                  ByVal currencyRate As Double) As Long
        Dim net As Double = Math.Round(amount * 100.0 / (100.0 + vatPct), 2)
        Dim vat As Double = Math.Round(amount - net, 2)

        Dim man As New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        man.Init("Purchasing", "SupplierInvoice", New CommonCalcs())
        man.LoadRecord(0, True)
        man.AddNew(False)

        Dim ds As RKbaseDataSet = man.DS
        ds.SafeSet(CommonRes.GetStr(invoiceNo).Trim(), "SupplierInvoiceMaster", "SupplierInvoiceNo", 0)
        ds.SafeSet(companyID, "SupplierInvoiceMaster", "CompanyID", 0)
        ds.SafeSet(supplierID, "SupplierInvoiceMaster", "SupplierID", 0)
        ds.SafeSet(currencyID, "SupplierInvoiceMaster", "CurrencyID", 0)
        ds.SafeSet(If(currencyRate > 0, currencyRate, RateOf(currencyID, invoiceDate)), "SupplierInvoiceMaster", "CurrencyRate", 0)
        ds.SafeSet(invoiceType, "SupplierInvoiceMaster", "InvoiceType", 0)
        ds.SafeSet(invoiceDate, "SupplierInvoiceMaster", "InvoiceDate", 0)
        ds.SafeSet(invoiceDate, "SupplierInvoiceMaster", "DateReceived", 0)
        ds.SafeSet(invoiceDate, "SupplierInvoiceMaster", "VATDate", 0)
        ds.SafeSet(description, "SupplierInvoiceMaster", "Notes", 0)
        ds.SafeSet(net, "SupplierInvoiceMaster", "InvoiceAmt", 0)
        ds.SafeSet(net, "SupplierInvoiceMaster", "InvAmtPlusDisc", 0)
        ds.SafeSet(vat, "SupplierInvoiceMaster", "VATAmt", 0)
        If ds.Tables("SupplierInvoiceMaster").Columns.Contains("VATPct") Then ds.SafeSet(vatPct, "SupplierInvoiceMaster", "VATPct", 0)
        SetTerms(ds, "SupplierInvoiceMaster", invoiceDate, dueDate)

        Dim det As DataRow = ds.Tables("SupplierInvoiceDetail").NewRow()
        det("GoodName") = detailDescription
        det("Qty") = 1
        det("UnitPrice") = net
        ds.Tables("SupplierInvoiceDetail").Rows.Add(det)

        man.Save()
        Return CommonRes.GetLong(man.DS.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0))
    End Function

    ''' <summary>1 for the main currency, else the rate of the day.</summary>
    Private Shared Function RateOf(ByVal currencyID As String, ByVal rateDate As Date) As Double
        If String.IsNullOrEmpty(currencyID) OrElse currencyID = AccountHelper.MainCurrency Then Return 1
        Return CommonDAL.GetCurrencyRate(currencyID, rateDate)
    End Function

    ''' <summary>
    ''' The due date of an imported invoice: in DueDate when the document has that column, and as the
    ''' payment terms in days (TermsCode) from the invoice date. No due date leaves both unset.
    ''' </summary>
    Private Shared Sub SetTerms(ByVal ds As RKbaseDataSet, ByVal table As String, ByVal invoiceDate As Date, ByVal dueDate As Date)
        If dueDate = Date.MinValue Then Return
        If ds.Tables(table).Columns.Contains("DueDate") Then ds.SafeSet(dueDate, table, "DueDate", 0)
        If ds.Tables(table).Columns.Contains("TermsCode") Then
            ds.SafeSet(Math.Max(0, CInt((dueDate.Date - invoiceDate.Date).TotalDays)).ToString(), table, "TermsCode", 0)
        End If
    End Sub

#End Region

#Region "Progress form"

    ''' <summary>Shows the shared progress form (one for the class), creating it when needed.</summary>
    Private Shared Sub _ShowProgressForm()
        If _frmProgress Is Nothing OrElse _frmProgress.IsDisposed Then
            _frmProgress = New RKbaseControlLib.frmProgressForm()
        End If
        If Not _frmProgress.Visible Then _frmProgress.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>Closes the shared progress form, when it is open.</summary>
    Private Shared Sub _CloseProgressForm()
        If _frmProgress Is Nothing Then Return
        If Not _frmProgress.IsDisposed Then
            _frmProgress.Close()
            _frmProgress.Dispose()
        End If
        _frmProgress = Nothing
    End Sub

#End Region

End Class
