' Imports the selected rows of an import grid as supplier invoices, supplier advance invoices with
' payments, or customer advance invoices with payments, writing through the shared MSSqlHelper
' connection and transaction. Each import method walks actionData.Data and skips rows whose
' IsRecordSelected is false. It resolves the partner with FindPartner, removes any earlier import
' of the same invoice with a Delete helper, then creates the invoice and, where needed, a payment
' with a Create helper. Partners that are not found are gathered into one message shown at the
' end, and CountersGetting supplies invoice counters. Option Compare Text makes the = comparisons
' here, such as the "BGN" test, ignore case.
Option Compare Text

Imports RKbaseCommon
Imports Itenso.TimePeriod
Imports RKbaseFiscDev

Partial Public Class DravovexCommon
    Inherits AlrenorCommon


    ''' <summary>
    ''' Imports each selected row as a supplier invoice, or as an unlinked supplier payment when the
    ''' invoice number starts with "БИ". The new invoice ID is written back into the row's InvoiceID
    ''' column. The function returns False in every case.
    ''' </summary>
    Public Shared Function ImportSupplierInvoices(actionData As ActionData) As Boolean

        Dim supplierID As Integer
        Dim balance As Double
        Dim invoiceDescription As String
        Dim detailDescription As String
        Dim currencyID As String
        Dim invoiceDate As DateTime
        Dim errorMessage As String = String.Empty
        Dim vatPrc As Double = 0.0
        Dim currencyRate As Double = 0.0

        ' Counts the selected rows first so the progress display has a total. recCount then
        ' advances for every selected row, including ones later skipped for an unknown supplier.
        Dim totalRecs As Integer = 0
        For Each dRow As DataRowView In actionData.Data
            If CommonRes.GetBool(dRow("IsRecordSelected")) Then
                totalRecs = totalRecs + 1
            End If
        Next

        Dim recCount As Integer = 0
        _ShowProgressForm()
        For Each dRow As DataRowView In actionData.Data
            ' Each row has its own Try, so an exception is shown through ErrHandler and the loop
            ' goes on with the next row.
            Try
                If CommonRes.GetBool(dRow("IsRecordSelected")) = False Then
                    Continue For
                End If

                recCount = recCount + 1

                TelrariaCommon.ShowProgress("Импортиране на фактури", totalRecs, recCount)

                supplierID = FindPartner(CommonRes.GetStr(dRow("Customer")).Trim(), CommonRes.GetStr(dRow("EIK")).Trim())

                balance = CommonRes.GetDbl(dRow("Balance"))
                currencyID = CommonRes.GetStr(dRow("CurrencyID"))
                invoiceDate = CommonRes.GetDate(dRow("InvoiceDate"))
                currencyRate = CommonRes.GetDbl(dRow("CurrencyRate"))

                ' A supplier that is not found is listed only once, even if it appears on several
                ' rows. The Contains check stops the same line from being appended twice.
                If supplierID <= 0 Then
                    If errorMessage.Contains($"Доставчик {dRow("Customer")} ({dRow("EIK")}) не е намерен") = False Then
                        errorMessage = errorMessage & $"Доставчик {dRow("Customer")} ({dRow("EIK")}) не е намерен" & Environment.NewLine
                    End If
                    Continue For
                End If

                ' Only BGN invoices carry 20% VAT, and every other currency gets 0%.
                If currencyID = "BGN" Then
                    vatPrc = 20.0
                Else
                    vatPrc = 0.0
                End If

                ' "БИ" rows pass invoice ID 0. CreateSupplierPayment then first deletes every
                ' invoice tied to this supplier's IMPORT payments and leaves the new payment
                ' unlinked.
                If CommonRes.GetStr(dRow("InvoiceNo")).Trim().StartsWith("БИ") Then
                    CreateSupplierPayment(supplierID, CommonRes.ConstInt("IMPORT_COMPANY", 0), balance, currencyID, invoiceDate, 0)
                Else
                    ' Clears any earlier import of this invoice number, along with its payments,
                    ' so running the import again does not duplicate it.
                    DeleteSupplierInvoiceAndPayments(CommonRes.GetStr(dRow("InvoiceNo")), supplierID)

                    ' The descriptions are cut to 2000 and 400 characters, and shorter texts are
                    ' kept whole.
                    invoiceDescription = CommonRes.GetStr(dRow("Description")).Substring(0, Math.Min(CommonRes.GetStr(dRow("Description")).Length, 2000))
                    detailDescription = CommonRes.GetStr(dRow("DetailDescription")).Substring(0, Math.Min(CommonRes.GetStr(dRow("DetailDescription")).Length, 400))
                    ' A negative balance becomes a positive amount with type "K", otherwise the
                    ' type is "I". For example, a balance of -50 yields amount 50 with type "K".
                    dRow.Row.Item("InvoiceID") = CreateSupplierInvoice(dRow("InvoiceNo"), CommonRes.ConstInt("IMPORT_COMPANY", 0), supplierID, currencyID, vatPrc,
                            invoiceDescription, Math.Abs(balance), invoiceDate, CommonRes.GetDate(dRow("DueDate")), If(balance < 0, "K", "I"), detailDescription, currencyRate)
                End If


            Catch ex As Exception
                ErrHandler.ShowErr(ex, "")
            End Try
        Next

        _CloseProgressForm()

        ' The message box is shown even when no errors were collected.
        MessageBox.Show(errorMessage)

        Return False
    End Function

    ''' <summary>
    ''' Imports selected rows as supplier advance invoices of type "A". Each advance gets a payment
    ''' linked to the new invoice. "БИ" rows instead get only an unlinked payment, as in
    ''' ImportSupplierInvoices.
    ''' </summary>
    Public Shared Function ImportSupplierAdvances(actionData As ActionData) As Boolean

        Dim supplierID As Integer
        Dim balance As Double
        Dim invoiceDescription As String
        Dim detailDescription As String
        Dim currencyID As String
        Dim invoiceDate As DateTime
        Dim errorMessage As String = String.Empty
        Dim vatPrc As Double = 20.0
        Dim currencyRate As Double

        Dim totalRecs As Integer = 0
        For Each dRow As DataRowView In actionData.Data
            If CommonRes.GetBool(dRow("IsRecordSelected")) Then
                totalRecs = totalRecs + 1
            End If
        Next

        Dim recCount As Integer = 0
        _ShowProgressForm()
        For Each dRow As DataRowView In actionData.Data
            Try
                If CommonRes.GetBool(dRow("IsRecordSelected")) = False Then
                    Continue For
                End If

                recCount = recCount + 1

                TelrariaCommon.ShowProgress("Импортиране на фактури", totalRecs, recCount)

                supplierID = FindPartner(CommonRes.GetStr(dRow("Customer")).Trim(), CommonRes.GetStr(dRow("EIK")).Trim())

                balance = CommonRes.GetDbl(dRow("Balance"))
                currencyID = CommonRes.GetStr(dRow("CurrencyID"))
                invoiceDate = CommonRes.GetDate(dRow("InvoiceDate"))
                currencyRate = CommonRes.GetDbl(dRow("CurrencyRate"))

                If currencyID = "BGN" Then
                    vatPrc = 20.0
                Else
                    vatPrc = 0.0
                End If

                If supplierID <= 0 Then
                    If errorMessage.Contains($"Доставчик {dRow("Customer")} ({dRow("EIK")}) не е намерен") = False Then
                        errorMessage = errorMessage & $"Доставчик {dRow("Customer")} ({dRow("EIK")}) не е намерен" & Environment.NewLine
                    End If
                    Continue For
                End If

                If CommonRes.GetStr(dRow("InvoiceNo")).Trim().StartsWith("БИ") Then
                    CreateSupplierPayment(supplierID, CommonRes.ConstInt("IMPORT_COMPANY", 0), balance, currencyID, invoiceDate, 0)
                Else
                    DeleteSupplierInvoiceAndPayments(CommonRes.GetStr(dRow("InvoiceNo")), supplierID)

                    invoiceDescription = CommonRes.GetStr(dRow("Description")).Substring(0, Math.Min(CommonRes.GetStr(dRow("Description")).Length, 2000))
                    detailDescription = CommonRes.GetStr(dRow("DetailDescription")).Substring(0, Math.Min(CommonRes.GetStr(dRow("DetailDescription")).Length, 400))
                    ' The invoice amount is grossed up by VAT while the payment uses the net
                    ' balance. A BGN balance of 1000 gives a 1200 invoice and a payment detail of
                    ' -1000.
                    dRow.Row.Item("InvoiceID") = CreateSupplierInvoice(dRow("InvoiceNo"), CommonRes.ConstInt("IMPORT_COMPANY", 0), supplierID, currencyID, vatPrc,
                            invoiceDescription, balance * (100.0 + vatPrc) / 100.0, invoiceDate, CommonRes.GetDate(dRow("DueDate")), "A", detailDescription, currencyRate)
                    ' Must follow CreateSupplierInvoice, because the payment links to the
                    ' InvoiceID that call just wrote into the row.
                    CreateSupplierPayment(supplierID, CommonRes.ConstInt("IMPORT_COMPANY", 0), balance, currencyID, invoiceDate, CommonRes.GetLong(dRow.Row.Item("InvoiceID")))
                End If
            Catch ex As Exception
                ErrHandler.ShowErr(ex, "")
            End Try
        Next

        _CloseProgressForm()

        MessageBox.Show(errorMessage)

        Return False
    End Function

    ''' <summary>
    ''' Tries four lookups in turn and stops at the first non-zero ID. The order is EIK, exact
    ''' active name, EIK inside Notes, then name inside Notes. Callers treat a result of zero or
    ''' less as not found.
    ''' </summary>
    Private Shared Function FindPartner(partnerName As String, eik As String) As Integer
        Dim partnersID As Integer

        ' An EIK containing "99999" skips the exact EIK/EIK_DDS lookup. It can still be matched
        ' later through the Notes search if it is longer than four characters.
        If eik.Contains("99999") = False Then
            'Търсим по ЕИК
            partnersID = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT TOP 1 PartnersID FROM Partners WHERE EIK=@PARAM0 OR EIK_DDS=@PARAM0", eik))
        End If


        'Търсим по име
        If partnersID = 0 AndAlso partnerName.Length > 4 Then
            ' Names of four characters or fewer are never searched. The name match also requires
            ' Status 'A'.
            partnersID = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT TOP 1 PartnersID FROM Partners WHERE PartnerName=@PARAM0 AND Status='A'", partnerName))
        End If

        'по ЕИК в бележките на партньорите
        If partnersID = 0 AndAlso eik.Length > 4 Then
            ' The Notes searches are substring matches, and TOP 1 returns an arbitrary one of
            ' several hits.
            partnersID = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT TOP 1 PartnersID FROM Partners WHERE Notes LIKE '%' + @PARAM0 + '%'", eik))
        End If

        'по име в бележките на партньорите
        If partnersID = 0 AndAlso partnerName.Length > 4 Then
            partnersID = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT TOP 1 PartnersID FROM Partners WHERE Notes LIKE '%' + @PARAM0 + '%'", partnerName))
        End If

        Return partnersID

    End Function

    ''' <summary>
    ''' The payment header IDs are captured into a table variable before the detail rows are
    ''' deleted, because that link disappears once the details are gone. Child rows are removed
    ''' before the rows they reference: payment details, then payment headers, then invoice detail,
    ''' then the invoice master.
    ''' </summary>
    Private Shared Sub DeleteInvoiceAndPayments(invoiceNo As Long)
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("DECLARE @DeletePayments TABLE (CustomerPayID int)

    INSERT INTO @DeletePayments
    SELECT DISTINCT d.CustomerPayID FROM CustomerPayDetl d
    WHERE d.InvoiceID=@PARAM0


    DELETE D FROM CustomerPayDetl d
    WHERE d.InvoiceID=@PARAM0

    DELETE p FROM @DeletePayments dp
    JOIN CustomerPay p on p.CustomerPayID=dp.CustomerPayID

    DELETE InvoiceDetail WHERE InvoiceID=@PARAM0

    DELETE InvoiceMaster WHERE InvoiceID=@PARAM0", invoiceNo)
    End Sub

    ''' <summary>
    ''' Matches the number both as given and left-padded with zeros to ten characters. For example,
    ''' "123" also matches "0000000123". The search is limited to this supplier, and each matching
    ''' invoice ID is deleted with its payments.
    ''' </summary>
    Private Shared Sub DeleteSupplierInvoiceAndPayments(invoiceNo As String, partnersID As Integer)
        Dim nonNUllInvoiceNo As String = Right("0000000000" & invoiceNo, 10)
        Dim dtInvoices As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT m.SupplierInvoiceID FROM SupplierInvoiceMaster m 
WHERE m.SupplierID=@PARAM0 AND m.SupplierInvoiceNo IN (@PARAM1, @PARAM2)", False, partnersID, invoiceNo, nonNUllInvoiceNo)

        For Each dRow As DataRow In dtInvoices.Rows
            DeleteSupplierInvoiceAndPayments(dRow("SupplierInvoiceID"))
        Next

    End Sub

    ''' <summary>
    ''' Follows the same capture-then-delete order as DeleteInvoiceAndPayments, using the supplier
    ''' tables keyed by SupplierInvoiceID.
    ''' </summary>
    Private Shared Sub DeleteSupplierInvoiceAndPayments(invoiceID As Long)
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("DECLARE @DeletePayments TABLE (SupplierPayID int)

    INSERT INTO @DeletePayments
    SELECT DISTINCT d.SupplierPayID FROM SupplierPayDetl d
    WHERE d.SupplierInvoiceID=@PARAM0

    DELETE D FROM SupplierPayDetl d
    WHERE d.SupplierInvoiceID=@PARAM0

    DELETE p FROM @DeletePayments dp
    JOIN SupplierPay p on p.SupplierPayID=dp.SupplierPayID

    DELETE SupplierInvoiceDetail WHERE SupplierInvoiceID=@PARAM0

    DELETE SupplierInvoiceMaster WHERE SupplierInvoiceID=@PARAM0", invoiceID)
    End Sub

    ''' <summary>
    ''' Imports selected rows as customer advance invoices of type "A", each with a payment for the
    ''' net balance. Unlike the supplier imports, this loop has no Try block and no progress
    ''' updates, and it returns False.
    ''' </summary>
    Public Shared Function ImportInvoiceAdvances(actionData As ActionData) As Boolean

        Dim partnersID As Integer
        Dim balance As Double
        Dim invoiceDescription As String
        Dim detailDescription As String
        Dim invoiceDate As DateTime
        Dim accountingCode As String
        Dim warehouseMasterID As Integer
        Dim currencyID As String
        Dim accKeys As String()
        Dim errorMessage As String = String.Empty
        Dim vatPrc As Double = 20.0
        Dim invoiceFrame As Integer
        Dim locSQLData As DataTable

        For Each dRow As DataRowView In actionData.Data
            If CommonRes.GetBool(dRow("IsRecordSelected")) = False Then
                Continue For
            End If

            partnersID = FindPartner(CommonRes.GetStr(dRow("Customer")).Trim(), CommonRes.GetStr(dRow("EIK")).Trim())

            balance = CommonRes.GetDbl(dRow("Balance"))
            currencyID = CommonRes.GetStr(dRow("CurrencyID"))
            invoiceDate = CommonRes.GetDate(dRow("InvoiceDate"))
            ' AccKey must hold at least three comma-separated parts, and the third is the
            ' accounting code matched against WarehouseMaster.ExternalID.
            accKeys = CommonRes.GetStr(dRow("AccKey")).Split(","c)
            accountingCode = accKeys(2).Trim()
            warehouseMasterID = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT WarehouseMasterID FROM WarehouseMaster WHERE ExternalID=@PARAM0", accountingCode))
            ' Warehouse 101 is used when the code is "0" or no warehouse matches.
            If accountingCode = "0" Or warehouseMasterID = 0 Then
                warehouseMasterID = 101
            End If

            ' The invoice number is passed where an invoice ID is expected. This deletion runs
            ' before the partner check, so it also happens for rows whose customer is not found.
            DeleteInvoiceAndPayments(CommonRes.GetLong(dRow("InvoiceNo")))

            invoiceDescription = CommonRes.GetStr(dRow("Description")).Substring(0, Math.Min(CommonRes.GetStr(dRow("Description")).Length, 2000))
            detailDescription = CommonRes.GetStr(dRow("DetailDescription")).Substring(0, Math.Min(CommonRes.GetStr(dRow("DetailDescription")).Length, 400))

            ' The frame is the first two characters of the invoice number, converted by
            ' CommonRes.GetInt.
            invoiceFrame = CommonRes.GetInt(CommonRes.GetStr(dRow("InvoiceNo")).Substring(0, Math.Min(CommonRes.GetStr(dRow("InvoiceNo")).Length, 2)))

            If partnersID <= 0 Then
                If errorMessage.Contains($"Клиент {dRow("Customer")} ({dRow("EIK")}) не е намерен") = False Then
                    errorMessage = errorMessage & $"Клиент {dRow("Customer")} ({dRow("EIK")}) не е намерен" & Environment.NewLine
                End If
                Continue For
            End If

            locSQLData = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(
                    "SELECT WarehouseMasterID, InvoiceNumberBase FROM WarehouseMaster WHERE Frame=@PARAM0",
                    False, invoiceFrame)

            ' If no warehouse has this frame, warehouse 101 is tried. The row is skipped with a
            ' message only when neither exists, and that message is not deduplicated.
            If locSQLData.Rows.Count = 0 Then
                locSQLData = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(
                    "SELECT WarehouseMasterID, InvoiceNumberBase FROM WarehouseMaster WHERE WarehouseMasterID=@PARAM0",
                    False, 101)
            End If

            If locSQLData.Rows.Count <= 0 Then
                errorMessage = errorMessage & $"Склад с фрейм {invoiceFrame} не е намерен" & Environment.NewLine
                Continue For
            End If

            ' The invoice uses the warehouse from the accounting code, not the one found by frame.
            ' The amount is grossed up by 20%, so a balance of 500 gives 600.
            dRow.Row.Item("InvoiceID") = CreateInvoice(dRow("InvoiceNo"), CommonRes.ConstInt("IMPORT_COMPANY", 0), partnersID, currencyID, vatPrc,
                    invoiceDescription, balance * (100.0 + vatPrc) / 100.0, invoiceDate, CommonRes.GetDate(dRow("DueDate")), warehouseMasterID, "A", detailDescription, False)

            ' The payment links to the invoice number as its invoice ID, matching the ID used for
            ' deletion above.
            CreatePayment(partnersID, CommonRes.ConstInt("IMPORT_COMPANY", 0), balance, currencyID, invoiceDate, CommonRes.GetLong(dRow("InvoiceNo")), warehouseMasterID)
        Next

        _CloseProgressForm()

        MessageBox.Show(errorMessage)

        Return False
    End Function

    ''' <summary>
    ''' Saves one CustomerPay header with a single detail line of negated amount, marked
    ''' BankStatementNo 'IMPORT'. When invoiceNo is 0, it first deletes every invoice, with its
    ''' payments, tied to this customer's IMPORT payments.
    ''' </summary>
    Private Shared Sub CreatePayment(partnersID As Integer, companyID As String, amount As Double, currencyID As String, payemntDate As Date, invoiceNo As Long, warehouseMasterID As Integer)

        'Ако няма номер на фактура, трием съществуващите плащания
        If invoiceNo = 0 Then

            Dim sql As String = "SELECT DISTINCT cpd.InvoiceID FROM CustomerPay cp
JOIN CustomerPayDetl cpd on cp.CustomerPayID=cpd.CustomerPayID
WHERE cp.CustomerID=@PARAM0 AND cp.BankStatementNo='IMPORT'"

            Dim dtInvoices As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, partnersID)

            For Each dRow As DataRow In dtInvoices.Rows
                DeleteInvoiceAndPayments(CommonRes.GetLong(dRow("InvoiceID")))
            Next
        End If

        ' The data-set manager shares the helper's connection and transaction, so its save runs in
        ' the same transaction as the deletes above.
        Dim man As New RKbaseCommon.RKbaseDSManager
        man.Conn = MSSqlHelper.GlobalMSSqlHelper.Connection
        man.Trans = MSSqlHelper.GlobalMSSqlHelper.Transaction

        man.Init("OrderProcessing", "CustomerPay", New CommonCalcs())
        man.LoadRecord(0, True)

        man.AddNew(True)

        ' Header values go to row 0, the record just added.
        man.DS.SafeSet(partnersID, "CustomerPay", "CustomerID", 0)
        man.DS.SafeSet(payemntDate, "CustomerPay", "PaymentDate", 0)
        man.DS.SafeSet("IMPORT", "CustomerPay", "BankStatementNo", 0)
        man.DS.SafeSet(warehouseMasterID, "CustomerPay", "WarehouseMasterID", 0)
        man.DS.SafeSet(currencyID, "CustomerPay", "Currency", 0)

        man.DS.SafeSet(companyID, "CustomerPay", "CompanyID", 0)

        Dim drCPDetl As DataRow = CType(man.DS, DataSet).Tables("CustomerPayDetl").NewRow

        man.DS.SafeSet(-amount, "Amount", drCPDetl)

        ' With invoiceNo 0 the detail line is left without an InvoiceID, giving an unlinked
        ' payment.
        If invoiceNo > 0 Then
            man.DS.SafeSet(invoiceNo, "InvoiceID", drCPDetl)
        End If

        CType(man.DS, DataSet).Tables("CustomerPayDetl").Rows.Add(drCPDetl)

        man.Save()

    End Sub

    ''' <summary>
    ''' Supplier counterpart of CreatePayment with the same delete-then-create steps. It writes no
    ''' warehouse and uses the Purchasing SupplierPayment set.
    ''' </summary>
    Private Shared Sub CreateSupplierPayment(partnersID As Integer, companyID As String, amount As Double, currencyID As String, paymentDate As Date, invoiceNo As Long)
        ' Returns without doing anything when CommonRes.InList finds the currency among "SHF" and
        ' "TRY".
        If CommonRes.InList(currencyID, "SHF", "TRY") Then Exit Sub
        'Ако няма номер на фактура, трием съществуващите плащания
        If invoiceNo = 0 Then

            Dim sql As String = "SELECT DISTINCT spd.SupplierInvoiceID FROM SupplierPay sp
JOIN SupplierPayDetl spd on sp.SupplierPayID=spd.SupplierPayID
WHERE sp.SupplierID=@PARAM0 AND sp.BankStatementNo='IMPORT'"

            Dim dtInvoices As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, partnersID)

            For Each dRow As DataRow In dtInvoices.Rows
                DeleteSupplierInvoiceAndPayments(CommonRes.GetInt(dRow("SupplierInvoiceID")))
            Next
        End If

        Dim man As New RKbaseCommon.RKbaseDSManager
        man.Conn = MSSqlHelper.GlobalMSSqlHelper.Connection
        man.Trans = MSSqlHelper.GlobalMSSqlHelper.Transaction

        man.Init("Purchasing", "SupplierPayment", New CommonCalcs())
        man.LoadRecord(0, True)

        man.AddNew(True)

        man.DS.SafeSet(partnersID, "SupplierPay", "SupplierID", 0)
        man.DS.SafeSet(paymentDate, "SupplierPay", "PaymentDate", 0)
        man.DS.SafeSet("IMPORT", "SupplierPay", "BankStatementNo", 0)
        man.DS.SafeSet(currencyID, "SupplierPay", "Currency", 0)
        man.DS.SafeSet(companyID, "SupplierPay", "CompanyID", 0)

        Dim drSPDetl As DataRow = CType(man.DS, DataSet).Tables("SupplierPayDetl").NewRow

        man.DS.SafeSet(-amount, "Amount", drSPDetl)

        If invoiceNo > 0 Then
            man.DS.SafeSet(invoiceNo, "SupplierInvoiceID", drSPDetl)
        End If

        CType(man.DS, DataSet).Tables("SupplierPayDetl").Rows.Add(drSPDetl)

        man.Save()

    End Sub

    ''' <summary>
    ''' Supplies the InvoiceMaster counter from the exact.MaintainTableCountersFrame procedure for
    ''' the class's Frame. The procedure's current value is offset by InvoiceNumberBase: a value of
    ''' 42 with a base of 1000000 gives 1000042. The event is marked handled only when the procedure
    ''' returns a row.
    ''' </summary>
    Private Shared Sub CountersGetting(sender As Object, e As CountersEventArgs)

        If e.TableName = "InvoiceMaster" Then
            Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("exec exact.MaintainTableCountersFrame @PARAM0,@PARAM1", False, "InvoiceMaster", Frame)
            If dt.Rows.Count > 0 Then
                Dim cntr As CommonRes.DBCounter = New CommonRes.DBCounter() With {.CounterName = dt.Rows(0)("txtCounterName").ToString(), .CounterVal = CommonRes.GetInt(dt.Rows(0)("intCurrentValue")) + InvoiceNumberBase}
                e.Counters.Add(cntr, dt.Rows(0)("txtCounterName").ToString, Nothing, Nothing)
                e.Handled = True
            End If
        End If
    End Sub
End Class
