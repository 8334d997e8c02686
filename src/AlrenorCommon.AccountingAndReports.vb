' Posts two kinds of documents to the general ledger and prepares data and print calls for several
' reports, all as shared members of AlrenorCommon. The counting functions read header values and
' detail rows from an RKbaseDataSet, delete any journal already posted for the same reference and
' journal code, build JournalHeader objects with debit and credit lines, save them, and then set
' the document's AccStatus to 'Close'. Both do nothing when IsYPClosed returns true for the
' document date. The report functions load rows through MSSqlHelper.GlobalMSSqlHelper and then add
' totals, blank repeated amounts or look up accounts row by row. Option Compare Text makes every
' string comparison here case-insensitive, so "c" or "bgnovat" matches its Case label.
Option Compare Text

Imports RKbaseCommon
Imports RKbaseControlLib
Imports RKbaseFiscDev

Partial Public Class AlrenorCommon
    Inherits TelrariaCommon

#Region "Counting Functions"

    ''' <summary>
    ''' счетоводна обработка документи CDMemo
    ''' </summary>
    ''' <param name="ds">RKbaseDataSet</param>
    ''' <returns>true-success,false-fail</returns>
    Public Shared Function CDMemoCounting(ds As RKbaseDataSet) As Boolean
        Dim jrnl As JournalHeader
        Dim str As String
        Dim sign As Double = 1
        Dim lc_CompID As Integer = 1

        ' The company defaults to 1. Comparing an Object with Nothing in VB treats Nothing as the
        ' default value of the other type, so a CompanyID of 0 also keeps company 1.
        If ds.SafeGet("InvoiceMaster", "CompanyID", 0) <> Nothing Then
            lc_CompID = ds.SafeGet("InvoiceMaster", "CompanyID", 0)
        End If

        ' Deleting the earlier DCMemo journal for this InvoiceID first means a repeated run
        ' replaces the posting instead of adding a second one. When the period is closed, Exit
        ' Function returns the Boolean default False, and nothing is deleted or posted.
        If Not IsYPClosed(ds.SafeGet("InvoiceMaster", "InvoiceDate", 0)) Then
            str = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(str, CommonRes.GetStr(ds.SafeGet("InvoiceMaster", "InvoiceID", 0)), "DCMemo")
        Else
            Exit Function
        End If
        ' The dimension attributes come from the invoice's MainDimension XML and are attached only
        ' to the per-row credit lines, not to the client debit or VAT line.
        Dim jda As JournalDetailAttributeCollection = JournalDetailAttributeCollection.FromXML(CommonRes.GetStr(ds.SafeGet("InvoiceMaster", "MainDimension", 0)))

        ' Type "C" flips every amount and quantity below. For example, ClientAmtDt 120 becomes a
        ' debit of -120, and each detail credit turns negative in the same way.
        If ds.SafeGet("InvoiceMaster", "InvoiceType", 0) = "C" Then
            sign = -1
        End If

        'отчитане на документа
        jrnl = New JournalHeader("DCMemo", CStr(ds.SafeGet("InvoiceMaster", "InvoiceID", 0)), CDate(ds.SafeGet("InvoiceMaster", "InvoiceDate", 0)), Nothing, CStr(ds.SafeGet("VIEW", "Reference", 0)), "1")
        ' The counting type picks the entries. For any value not listed in a Case, no journal is
        ' saved and AccStatus is left unchanged, but the old journal is already gone and the
        ' function still returns True.
        Select Case ds.SafeGet("InvoiceMaster", "CountingType", 0)
            Case "BG", "BGNoVAT"
                ' The client account is debited with the document total, and each detail row
                ' credits its product account. With a client total of 120, rows summing to 100 and
                ' VATAmt 20, the debit of 120 meets the credits of 100 and 20.
                jrnl.AddDetail(AccountHelper.DebitStr, CStr(ds.SafeGet("VIEW", "ClientAccKey", 0)), sign * ds.SafeGet("VIEW", "ClientAmtDt", 0), sign * ds.SafeGet("VIEW", "ClientQtyDt", 0))
                For Each drow As DataRow In ds.Tables("InvoiceDetail").Rows
                    ' Rows marked Deleted are skipped because reading their current values from a
                    ' DataRow throws.
                    If drow.RowState <> DataRowState.Deleted Then
                        jrnl.AddDetail(AccountHelper.CreditStr, CStr(ds.SafeGet("ProdAccKey", drow)), sign * ds.SafeGet("AmountBGN", drow), sign * ds.SafeGet("CorrQty", drow), Nothing, 0, CStr(ds.SafeGet("EntityID", drow)), jda)
                    End If
                Next

                ' Only plain "BG" adds the sales VAT credit, and it passes VATAmt as both amount
                ' and quantity. "BGNoVAT" leaves it out.
                If ds.SafeGet("InvoiceMaster", "CountingType", 0) <> "BGNoVAT" Then
                    jrnl.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.SalesVATAccKey(lc_CompID), sign * ds.SafeGet("InvoiceMaster", "VATAmt", 0), sign * ds.SafeGet("InvoiceMaster", "VATAmt", 0))
                End If

                ' The status update runs only after Save returns, so a failing save leaves the
                ' invoice open for another try.
                jrnl.Save()
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update InvoiceMaster set AccStatus='Close' where InvoiceID=@PARAM0", ds.SafeGet("InvoiceMaster", "InvoiceID", 0))

            ' These types post the same client debit and product credits as "BG" but never a VAT
            ' line.
            Case "VOD", "Export", "VOD21", "VOD69", "VODFAC"
                jrnl.AddDetail(AccountHelper.DebitStr, CStr(ds.SafeGet("VIEW", "ClientAccKey", 0)), sign * ds.SafeGet("VIEW", "ClientAmtDt", 0), sign * ds.SafeGet("VIEW", "ClientQtyDt", 0))
                For Each drow As DataRow In ds.Tables("InvoiceDetail").Rows
                    If drow.RowState <> DataRowState.Deleted Then
                        jrnl.AddDetail(AccountHelper.CreditStr, CStr(ds.SafeGet("ProdAccKey", drow)), sign * ds.SafeGet("AmountBGN", drow), sign * ds.SafeGet("CorrQty", drow), Nothing, 0, CStr(ds.SafeGet("EntityID", drow)), jda)
                    End If
                Next

                jrnl.Save()
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update InvoiceMaster set AccStatus='Close' where InvoiceID=@PARAM0", ds.SafeGet("InvoiceMaster", "InvoiceID", 0))
        End Select

        Return True
    End Function

    ''' <summary>
    ''' счетоводна обработка документи Митнически декларации
    ''' </summary>
    ''' <param name="ds">RKbaseDataSet</param>
    ''' <returns>true-success,false-fail</returns>
    Public Shared Function CustomsEntryCounting(ds As RKbaseDataSet) As Boolean
        Dim jrnl_CustEntry As JournalHeader
        Dim jrnl_VAT As JournalHeader
        Dim jrnl_TransportInv As JournalHeader
        Dim acc_SupplInv As Object
        Dim AccKey_Suppl As String
        Dim str As String
        Dim ua As Double
        Dim lc_CompID As Integer = 1

        If ds.SafeGet("CustomsEntryHeader", "CompanyID", 0) <> Nothing Then
            lc_CompID = ds.SafeGet("CustomsEntryHeader", "CompanyID", 0)
        End If

        ' The customs journal and, when a transport document is linked, its SupplInv journal are
        ' both cleared before anything is rebuilt. A closed period returns False with nothing
        ' changed.
        If Not IsYPClosed(ds.SafeGet("CustomsEntryHeader", "Date", 0)) Then
            str = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(str, CommonRes.GetStr(ds.SafeGet("CustomsEntryHeader", "ID", 0)), "CustEntry")
            If ds.SafeGet("CustomsEntryHeader", "TransportDocID", 0) <> Nothing Then
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(str, CommonRes.GetStr(ds.SafeGet("CustomsEntryHeader", "TransportDocID", 0)), "SupplInv")
            End If
        Else
            Exit Function
        End If


        ' Only type "I" posts. Any other type still has its old journals deleted above and returns
        ' True.
        If ds.SafeGet("CustomsEntryHeader", "Type", 0) = "I" Then
            jrnl_CustEntry = New JournalHeader("CustEntry", CStr(ds.SafeGet("CustomsEntryHeader", "ID", 0)), CDate(ds.SafeGet("CustomsEntryHeader", "Date", 0)), Nothing, CStr(ds.SafeGet("VIEW", "Reference", 0)), "1")

            jrnl_VAT = New JournalHeader("CustEntry", CStr(ds.SafeGet("CustomsEntryHeader", "ID", 0)), CDate(ds.SafeGet("CustomsEntryHeader", "Date", 0)), Nothing, CStr(ds.SafeGet("VIEW", "Reference", 0)), "1")

            'счетоводна обработка на документ фактура от доставчик за транспорт
            If ds.SafeGet("CustomsEntryHeader", "TransportDocID", 0) <> Nothing Then
                ' This journal uses the supplier invoice's own date, not the customs entry date,
                ' and an empty reference.
                jrnl_TransportInv = New JournalHeader("SupplInv", CStr(ds.SafeGet("CustomsEntryHeader", "TransportDocID", 0)), CDate(ds.SafeGet("SupplierInvoiceMaster", "InvoiceDate", 0)), Nothing, "", "1")

                ' The supplier's account key is read from Partners by SupplierID. An empty key
                ' stops the whole function with an exception, after the old journals have already
                ' been deleted.
                ExternalFunc.afFileLookUp("Partners", acc_SupplInv, "SupplierAccKey", "PartnersID", ds.SafeGet("SupplierInvoiceMaster", "SupplierID", 0))
                AccKey_Suppl = CommonRes.GetStr(acc_SupplInv)
                If AccKey_Suppl = Nothing Then
                    Throw New Exception("Недефинирана сметка на доставчик по транспортна фактура.")
                End If

                ' The supplier is credited with the gross foreign amount times CurrencyRate, and
                ' the quantity keeps the unconverted gross. For example, InvoiceAmt 1000, VATAmt
                ' 200 and rate 2 give amount 2400 and quantity 1200.
                jrnl_TransportInv.AddDetail(AccountHelper.CreditStr, AccKey_Suppl, (ds.SafeGet("SupplierInvoiceMaster", "InvoiceAmt", 0) + ds.SafeGet("SupplierInvoiceMaster", "VATAmt", 0)) * ds.SafeGet("SupplierInvoiceMaster", "CurrencyRate", 0), ds.SafeGet("SupplierInvoiceMaster", "InvoiceAmt", 0) + ds.SafeGet("SupplierInvoiceMaster", "VATAmt", 0))

                ' Unlike the credit line, both amount and quantity of the VAT debit are converted
                ' by CurrencyRate, so with the figures above both are 400.
                jrnl_TransportInv.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.PurchaseVATAccKey(lc_CompID), ds.SafeGet("SupplierInvoiceMaster", "VATAmt", 0) * ds.SafeGet("SupplierInvoiceMaster", "CurrencyRate", 0), ds.SafeGet("SupplierInvoiceMaster", "VATAmt", 0) * ds.SafeGet("SupplierInvoiceMaster", "CurrencyRate", 0))
            End If

            For Each drow As DataRow In ds.Tables("CustomsEntryDetail").Rows
                If drow.RowState <> DataRowState.Deleted Then
                    ' Only rows with a positive CustomAmount give a debit, with quantity 0. Rows
                    ' with zero or negative duty are left out.
                    If CommonRes.GetDbl(drow("CustomAmount")) > 0 Then
                        jrnl_CustEntry.AddDetail(AccountHelper.DebitStr, CommonRes.GetStr(drow("ProdAccKey")), CommonRes.GetDbl(drow("CustomAmount")), 0, Nothing, 0, CStr(ds.SafeGet("EntityID", drow)))
                    End If
                End If
            Next
            ' The credit takes the header's TotalCustom rather than the sum of the debits added
            ' above, so the two balance only when that total matches the positive row amounts.
            ' With no debit lines, no customs journal is saved.
            If jrnl_CustEntry.Details.Count > 0 Then
                jrnl_CustEntry.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.CustomAccKey(lc_CompID), ds.SafeGet("CustomsEntryHeader", "TotalCustom", 0), ds.SafeGet("CustomsEntryHeader", "TotalCustom", 0))
                jrnl_CustEntry.Save()
            End If

            ' The VAT journal is saved for every type "I" entry, even when VATAmount is 0. It
            ' moves the same amount from the import VAT account to the purchase VAT account.
            jrnl_VAT = New JournalHeader("CustEntry", CStr(ds.SafeGet("CustomsEntryHeader", "ID", 0)), CDate(ds.SafeGet("CustomsEntryHeader", "Date", 0)), Nothing, "", "1")
            jrnl_VAT.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.ImportVATAccKey(lc_CompID), ds.SafeGet("CustomsEntryHeader", "VATAmount", 0), ds.SafeGet("CustomsEntryHeader", "VATAmount", 0))
            jrnl_VAT.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.PurchaseVATAccKey(lc_CompID), ds.SafeGet("CustomsEntryHeader", "VATAmount", 0), ds.SafeGet("CustomsEntryHeader", "VATAmount", 0))
            jrnl_VAT.Save()

            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update CustomsEntryHeader set AccStatus='Close' where [ID]=@PARAM0", ds.SafeGet("CustomsEntryHeader", "ID", 0))
        End If

        Return True
    End Function
#End Region

    ''' <summary>
    ''' Възвръща данни за отчет Справка за работно време
    ''' </summary>
    ''' <param name="startDate">дата от</param>
    ''' <param name="endDate">дата до</param>
    ''' <returns>datatable</returns>
    Public Shared Function AttendanceListData(startDate As Date, endDate As Date) As DataTable
        Dim dtbDates As New DataTable
        ' One row is loaded per date that exact.fRangeDate returns for the range; each becomes a
        ' pivot column below.
        dtbDates = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select [Date] from exact.fRangeDate(@PARAM0,@PARAM1,'DD',1)", False, startDate, endDate)
        Dim query As String = "SELECT EmployeeNo, EmployeeName"
        Dim dtb As DataTable
        Dim totalHours As Double
        Dim totalDays As Integer

        For Each drow As DataRow In dtbDates.Rows
            ' Each date becomes a column named yyyy-MM-dd that sums InOfficeHrs for the rows whose
            ' PivotDate text matches that string. A range giving three dates adds three such
            ' columns after EmployeeNo and EmployeeName.
            query = query & "," & vbCrLf & String.Format(" sum(case PivotDate when '{0:yyyy-MM-dd}' then x.InOfficeHrs end) as [{1:yyyy-MM-dd}]", drow("Date"), drow("Date"))
        Next

        ' Every employee is paired with every date, and the per-day hours function is applied to
        ' each pair. convert style 120 cut to CHAR(10) yields yyyy-mm-dd, which must stay
        ' identical to the format used in the column expressions or no value will match.
        query &= "from (select e.EmployeeNo, e.EmployeeName, d.Date, f.InOfficeHrs, f.ErrCode, convert(CHAR(10), d.Date, 120) PivotDate" & vbCrLf &
            "from EmployeeMaster e                  " & vbCrLf &
            "cross join (select [Date] from exact.fRangeDate(@PARAM0,@PARAM1,'DD',1)) d " & vbCrLf &
            "cross apply  [exact].[fEmplInOfficeHrs](EmployeeNo, d.Date) f) x group by EmployeeNo,EmployeeName " & vbCrLf &
            "order BY x.EmployeeNo"

        ' The same two dates fill both @PARAM0 and @PARAM1 in the derived table.
        dtb = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(query, False, startDate, endDate)
        dtb.Columns.Add("TotalHours", GetType(Double))
        dtb.Columns.Add("TotalDays", GetType(Integer))

        For Each drow As DataRow In dtb.Rows
            totalHours = 0
            totalDays = 0
            ' The two total columns were added last, so the range 2 to Count-3 covers only the
            ' date columns. With three dates there are seven columns, and the loop reads columns 2
            ' to 4.
            For col As Integer = 2 To dtb.Columns.Count - 3
                totalHours += CommonRes.GetDbl(drow(col))
                ' A day counts toward TotalDays only when its hours exceed zero. TotalHours still
                ' adds every value, including negative ones.
                If CommonRes.GetDbl(drow(col)) > 0 Then
                    totalDays += 1
                End If
            Next
            drow("TotalHours") = totalHours
            drow("TotalDays") = totalDays
        Next

        Return dtb
    End Function

    ''' <summary>
    ''' Показва кантарна бележка
    ''' </summary>
    ''' <param name="id">Код на кантарната бележка</param>
    ''' <param name="destination">0-preview, 1-print, 2-export to excel</param>
    Public Shared Sub PrintScaleNote(id As Long, Optional destination As Integer = 0)
        ' The report is selected by name in ItemProperties, given the id as Parameter1, and run on
        ' the shared global connection. Destination is passed through unchanged from the caller.
        Dim frm As New frmRep

        frm.ItemProperties("Name") = "ScaleNote"
        frm.ItemProperties("Title") = "Кантарна бележка"
        frm.ItemProperties("Copies") = 0
        frm.ItemProperties("Destination") = destination '0-Preview, 1-Print
        frm.ItemProperties("Parameter1") = id
        frm.Connection = MSSqlHelper.GlobalMSSqlHelper.Connection
        frm.Execute()
    End Sub

    ''' <summary>
    ''' Показва амбалажни бележки
    ''' </summary>
    ''' <param name="id">Код на амбалажната бележка</param>
    ''' <param name="destination">0-preview, 1-print, 2-export to excel</param>
    Public Shared Sub PrintScaleNoteContainer(id As Long, Optional destination As Integer = 0)
        ' This matches PrintScaleNote except for the report name and title.
        Dim frm As New frmRep

        frm.ItemProperties("Name") = "ScaleNoteContainer"
        frm.ItemProperties("Title") = "Амбалажна бележка"
        frm.ItemProperties("Copies") = 0
        frm.ItemProperties("Destination") = destination '0-Preview, 1-Print
        frm.ItemProperties("Parameter1") = id
        frm.Connection = MSSqlHelper.GlobalMSSqlHelper.Connection
        frm.Execute()
    End Sub

    ''' <summary>
    ''' The note number is also placed into the report title, so the title changes with each id.
    ''' </summary>
    Public Shared Sub PrintPackingNote(id As Integer, Optional destination As Integer = 0)
        Dim frm As New frmRep

        frm.ItemProperties("Name") = "PackingNote"
        frm.ItemProperties("Title") = String.Format("Заявка за заготовка №{0}", id)
        frm.ItemProperties("Copies") = 0
        frm.ItemProperties("Destination") = destination '0-Preview, 1-Print
        frm.ItemProperties("Parameter1") = id
        frm.Connection = MSSqlHelper.GlobalMSSqlHelper.Connection
        frm.Execute()
    End Sub


    ''' <summary>
    ''' Показва сертификат за качество на готова продукция
    ''' </summary>
    ''' <param name="destination">0-preview, 1-print, 2-export to excel</param>
    Public Shared Sub PrintCertificate(id As Long, Optional destination As Integer = 0)
        Dim frm As New frmRep

        ' The certificate id goes in through Parameter1, as in the other print subs.
        frm.ItemProperties("Name") = "QualityCert"
        frm.ItemProperties("Title") = "Сертификат за качество"
        frm.ItemProperties("Copies") = 0
        frm.ItemProperties("Destination") = destination '0-Preview, 1-Print

        frm.ItemProperties("Parameter1") = id
        frm.Connection = MSSqlHelper.GlobalMSSqlHelper.Connection

        frm.Execute()
    End Sub


    ''' <summary>
    ''' Възвръща данни за отчет Доставки на суров материал
    ''' </summary>
    ''' <param name="entityID">партида(грозде)</param>
    ''' <param name="folderID">Текуща папка(реколта)</param>
    ''' <param name="partnerID">контрагентка- 0: всички</param>
    ''' <param name="startDate">дата от</param>
    ''' <param name="endDate">дата до</param>
    ''' <returns>datatable</returns>
    Public Shared Function GetRawMatlSupplReportData(entityID As String, folderID As Integer, partnerID As Integer, startDate As Date, endDate As Date) As DataTable
        Dim query As String
        Dim dtb As DataTable
        Dim dctInvoice As New Dictionary(Of Integer, Integer)
        Dim dctSupplierInvoice As New Dictionary(Of Integer, Integer)
        Dim dctReceiptToRelease As New Dictionary(Of Integer, Integer)

        query = "select * from fRawMatlSuppl_Report(@PARAM0,@PARAM1,@PARAM2,@PARAM3,@PARAM4)"
        ' folderID goes through CommonRes.GetForParam, while the other four arguments are passed
        ' as given.
        dtb = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(query, False, entityID, CommonRes.GetForParam(folderID), partnerID, startDate, endDate)

        ' Rows repeat the same invoice, supplier invoice or receipt. Only the first row seen for
        ' each ID keeps its amount columns, and later rows are set to DBNull. For example, two
        ' rows with InvoiceID 7 keep BalDueInvoice only on the first. The result depends on row
        ' order, and an ID of 0 is never tracked.
        For Each drow As DataRow In dtb.Rows
            If CommonRes.GetInt(drow("InvoiceID")) <> 0 Then
                If dctInvoice.ContainsKey(CommonRes.GetInt(drow("InvoiceID"))) Then
                    drow("BalDueInvoice") = DBNull.Value
                    drow("DirectPaydInvoice") = DBNull.Value
                Else
                    dctInvoice.Add(CommonRes.GetInt(drow("InvoiceID")), 1)
                End If
            End If

            If CommonRes.GetInt(drow("SupplierInvoiceID")) <> 0 Then
                If dctSupplierInvoice.ContainsKey(CommonRes.GetInt(drow("SupplierInvoiceID"))) Then
                    drow("Amount") = DBNull.Value
                    drow("DirectPayd") = DBNull.Value
                    drow("BalDue") = DBNull.Value
                    drow("VATAmt") = DBNull.Value
                    drow("InvoiceAmt") = DBNull.Value
                Else
                    dctSupplierInvoice.Add(CommonRes.GetInt(drow("SupplierInvoiceID")), 1)
                End If
            End If

            If CommonRes.GetInt(drow("ReceiptToReleaseID")) <> 0 Then
                If dctReceiptToRelease.ContainsKey(CommonRes.GetInt(drow("ReceiptToReleaseID"))) Then
                    drow("Qty") = DBNull.Value
                    drow("UnitCode") = DBNull.Value
                    drow("UnitPrice") = DBNull.Value
                    drow("ProductAmt") = DBNull.Value
                Else
                    dctReceiptToRelease.Add(CommonRes.GetInt(drow("ReceiptToReleaseID")), 1)
                End If
            End If

            ' This runs after the blanking above and rounds a non-zero UnitPrice to five decimals.
            If CommonRes.GetDbl(drow("UnitPrice")) <> 0 Then
                drow("UnitPrice") = Math.Round(CommonRes.GetDbl(drow("UnitPrice")), 5)
            End If
        Next

        Return dtb
    End Function

    ''' <summary>
    ''' Възвръща данни за отчет Справка за непогасени задължения
    ''' </summary>
    ''' <param name="partnerID">код на контрагент</param>
    ''' <param name="cutDate">дата на справката</param>
    ''' <param name="currency">валута на отчета</param>
    ''' <returns>datatable</returns>
    Public Shared Function GetAPAgingCompareReportData(partnerID As Integer, cutDate As Date, currency As String) As DataTable
        Dim lc_Query As String
        Dim dtb As DataTable
        Dim dctPartners As New Dictionary(Of Integer, Integer)
        Dim Dt As Double
        Dim Ct As Double
        Dim lc_ComapanyID As Integer = 1

        lc_Query = "exec [exact].[APAging_Filtered] @PARAM0,@PARAM1,@PARAM2"
        ' The procedure's parameters are cutDate, partnerID and currency, in that order.
        dtb = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(lc_Query, False, cutDate, partnerID, currency)

        dtb.Columns.Add("AccKey", GetType(String))
        dtb.Columns.Add("AccDesc", GetType(String))
        dtb.Columns.Add("AccSaldo", GetType(Double))

        Dim lc_AccKey As Object
        For Each drow As DataRow In dtb.Rows
            ' Each row's supplier account key is looked up in Partners by SupplierID and then
            ' described for the year of cutDate under company 1.
            ExternalFunc.afFileLookUp("Partners", lc_AccKey, "SupplierAccKey", "PartnersID", drow("SupplierID"))

            drow("AccKey") = lc_AccKey
            drow("AccDesc") = GetAccDescription(CommonRes.GetStr(lc_AccKey), cutDate.Year, lc_ComapanyID)

            ' AccSaldo stores the negated Dt value as it stands after the AccountSaldo call for
            ' that account and cut date. Ct is not used.
            AccountDAL.AccountSaldo(CommonRes.GetStr(drow("AccKey")), cutDate, Dt, Ct, True, lc_ComapanyID)
            drow("AccSaldo") = -Dt
        Next

        Return dtb
    End Function

    Public Shared Sub WHRecUsedInReport_ParamValueChanged(prompt As ParamPrompt, par As Parameter, newValue As Object, oldValue As Object)
        Dim reportflt As Parameter

        ' Choosing a value here filters the parameter at index 1 to that WarehouseRequestHeaderID.
        ' A value equal to Nothing under VB comparison, including 0 or an empty string, clears the
        ' filter.
        reportflt = prompt.Parameters(1)

        If newValue <> Nothing Then
            reportflt.Filter = "WarehouseRequestHeaderID=" & newValue.ToString
        Else
            reportflt.Filter = ""
        End If

    End Sub

    ''' <summary>
    ''' конр. лист -формиране на заявление
    ''' </summary>
    ''' <param name="partnersID">код на партньор</param>
    ''' <param name="endDate">дата на отчета</param>
    ''' <param name="lc_product">продукт</param>
    ''' <param name="lc_pack">опаковка</param>
    Public Shared Sub ShowContractsReport(partnersID As Integer, endDate As Object, lc_product As Object, lc_pack As Object)
        ' The loosely typed arguments are converted through CommonRes to a date and strings before
        ' the call is passed to the typed ShowContractsReport.
        ShowContractsReport(partnersID, CommonRes.GetDate(endDate), CommonRes.GetStr(lc_product), CommonRes.GetStr(lc_pack))
    End Sub

End Class
