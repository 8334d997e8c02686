' Exports the selected supplier payments to a semicolon-delimited text file for a bank, then marks
' them as exported. SavePayments collects the IDs of rows flagged as selected, warns about
' payments already exported, asks for a file name and passes the IDs to ExportPayments.
' ExportPayments picks a writer by BIC. The writer checks the payments in the database, builds one
' header line and one line per payment, writes the file and stamps the generation time that later
' runs use for the warning. Truncate, ValidateLenght and ToXmlString shape field values.
Option Compare Text

Imports System.Text
Imports System.Windows.Forms
Imports RKbaseCommon
Imports RKbaseCommon.CommonRes

Public Class Banking
    Public Shared Sub SavePayments(ByVal data As ActionData)
        Dim payments As List(Of Integer) = New List(Of Integer)()
        Dim sfdExport As SaveFileDialog
        Dim bicToExport As String

        ' A BankFileGeneratedOn other than DateTime.MinValue counts as already exported, which
        ' triggers the confirmation below.
        Dim anyMarkedWithFile As Boolean = False
        For Each row As DataRowView In data.Data
            If GetBool(row("IsRecordSelected")) Then
                payments.Add(CInt(row("SupplierPayID")))
                If (GetDate(row("BankFileGeneratedOn")) <> DateTime.MinValue) Then
                    anyMarkedWithFile = True
                End If
                ' Overwritten on each selected row, so the BIC of the last selected row in view
                ' order decides the export format.
                bicToExport = GetStr(row("BIC"))
            End If
        Next

        If (payments.Count = 0) Then
            MessageBox.Show("Моля изберете едно или повече плащания!", "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If (anyMarkedWithFile) Then
            ' DefaultButton2 makes No the default, so pressing Enter cancels the export.
            If MsgBox("За някои от избраните плащания вече е бил генериран файл! Сигурни ли сте че желаете да продължите?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Critical, "DraroVo") = MsgBoxResult.No Then
                Exit Sub
            End If
        End If

        sfdExport = New SaveFileDialog()
        sfdExport.DefaultExt = "txt"
        sfdExport.Filter = "Текстов файл (.txt)|*.txt"
        ' Cancelling the dialog ends without a message; exceptions from the export are not caught
        ' here and reach the caller.
        If sfdExport.ShowDialog() = DialogResult.OK Then
            'Export 
            If (ExportPayments(sfdExport.FileName, payments, bicToExport)) Then
                MessageBox.Show("Генерирането на файла завърши успешно.", "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Under Option Compare Text the Select Case match is case-insensitive. An unknown BIC shows a
    ''' message and returns False, so no success message follows.
    ''' </summary>
    Public Shared Function ExportPayments(ByVal fileName As String, ByVal payments As List(Of Integer), ByVal BIC As String) As Boolean
        Select Case BIC
            Case "BPBIBGSF"
                Return ExportPayments_EuroBank(fileName, payments)

            Case Else
                MsgBox("Експорт на плащания за избраната банка не е наличен.", MsgBoxStyle.OkOnly, "DraroVo")
                Return False
        End Select
    End Function

    Private Shared Function ExportPayments_EuroBank(ByVal fileName As String, ByVal payments As List(Of Integer)) As Boolean
        Dim sql As String
        ' The same ID list drives every query and the final UPDATE, so validation, output and
        ' stamping all cover one set of payments.
        Dim inClause As String = CommonDAL.InClauseList(payments)
        Dim total As Decimal
        Dim dtPayments As DataTable, dtHeader As DataTable
        Dim rowData As DataRow
        Dim sb As New StringBuilder()

        sql = "SELECT COUNT(DISTINCT BankAccountID) FROM SupplierPay
WHERE SupplierPayID " & inClause
        ' Both count checks ensure that the TOP 1 row used for the header is valid for every
        ' selected payment. A mixed set throws before anything is written.
        If (GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql)) > 1) Then
            Throw New Exception("Избраните плащания са от повече от една банкова сметка. Платежно нареждане не може да бъде генерирано.")
        End If

        sql = "SELECT COUNT(DISTINCT Currency) FROM SupplierPay
WHERE SupplierPayID " & inClause
        If (GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql)) > 1) Then
            Throw New Exception("Избраните плащания са от повече от една валута. Платежно нареждане не може да бъде генерирано.")
        End If

        sql = "SELECT SUM(TotalPayment) FROM SupplierPay
WHERE SupplierPayID " & inClause
        total = GetDecimal(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql))

        sql = "SELECT TOP 1 ba.BIC, ba.IBAN, sp.Currency, c.CompanyName FROM BankAccounts ba
JOIN SupplierPay sp ON sp.BankAccountID=ba.BankAccountID
JOIN Company c on c.CompanyID=ba.CompanyID
WHERE sp.SupplierPayID " & inClause
        dtHeader = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False)
        ' No row comes back when the payment's bank account or its company has no match in the
        ' joins.
        If (dtHeader.Rows.Count = 0) Then
            Throw New Exception("Невалидна банкова сметка.")
        End If

        rowData = dtHeader.Rows(0)

        ' Header fields, in order: two fixed tags, today's date as yyyyMMdd, the payer's BIC,
        ' IBAN, company name, currency, total and payment count, then an empty field.
        sb.Append("OMP;")
        sb.Append("DP;")
        sb.Append(String.Format("{0:yyyyMMdd};", DateTime.Today))
        sb.Append(String.Format("{0};", GetStr(rowData("BIC")).Trim()))
        sb.Append(String.Format("{0};", GetStr(rowData("IBAN")).Trim()))
        sb.Append(String.Format("{0};", GetStr(rowData("CompanyName")).Trim()))
        sb.Append(String.Format("{0};", GetStr(rowData("Currency")).Trim()))
        ' Goes through Double so ToXmlString can format it, e.g. 1234.5 becomes "1234.50".
        sb.Append(String.Format("{0};", ToXmlString(Convert.ToDouble(total))))
        sb.Append(String.Format("{0:N0};", payments.Count))
        sb.Append(";")

        sql = "SELECT d.SupplierPayID, SUM(d.Amount) AS Amount, 
exact.fSupplierPayReason(d.SupplierPayID) AS Reason, 
p.PartnerName, sp.SupplBankName, sp.SupplBIC, sp.SupplIBAN FROM SupplierPayDetl d
JOIN SupplierPay sp on sp.SupplierPayID=d.SupplierPayID
JOIN Partners p ON p.PartnersID=sp.SupplierID
WHERE d.SupplierPayID " & inClause & "
GROUP BY d.SupplierPayID, p.PartnerName,
sp.SupplBankName, sp.SupplBIC, sp.SupplIBAN"
        dtPayments = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False)
        ' Reuses rowData. One line per payment, grouped from its detail rows. Each line starts
        ' with a line break, so the file has no trailing newline.
        For Each rowData In dtPayments.Rows
            sb.AppendLine()
            sb.Append("DP;")
            sb.Append(String.Format("{0};", Truncate(GetStr(rowData("PartnerName")), 35)))
            ' Passing 8 as both limits means the BIC must be exactly 8 characters. The IBAN below
            ' must be exactly 22 after spaces are removed. Otherwise an exception stops the export
            ' before the file is written.
            sb.Append(String.Format("{0};", ValidateLenght(GetStr(rowData("SupplBIC")).Trim(), 8, 8)))
            sb.Append(String.Format("{0};", ValidateLenght(GetStr(rowData("SupplIBAN")).Trim().Replace(" ", ""), 22, 22)))
            sb.Append(String.Format("{0};", Truncate(GetStr(rowData("SupplBankName")).Trim(), 35)))
            sb.Append(String.Format("{0};", ToXmlString(Convert.ToDouble(GetDecimal(rowData("Amount"))))))
            sb.Append(String.Format("{0};", Truncate(GetStr(rowData("Reason")).Trim(), 70)))
            sb.Append(";;")
            sb.Append("002;;")
        Next

        ' The file is written before the UPDATE. If the UPDATE fails, the file exists but the
        ' payments are not stamped.
        IO.File.WriteAllText(fileName, sb.ToString(), System.Text.Encoding.UTF8)

        sql = "UPDATE SupplierPay SET BankFileGeneratedOn=GETDATE() WHERE SupplierPayID " & inClause
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql)
        Return True
    End Function

    ''' <summary>
    ''' Null passes through unchecked. The length limits are inclusive, so "ABCDEFGH" passes with 8,
    ''' 8.
    ''' </summary>
    Public Shared Function ValidateLenght(ByVal input As String, ByVal maxLen As Integer, ByVal minLength As Integer) As String
        If (input Is Nothing) Then
            Return input
        End If
        If (input.Length > maxLen) Then
            Throw New Exception(String.Format("String '{0}' exceeds maximum length of {1} characters", input, maxLen))
        End If
        If (input.Length < minLength) Then
            Throw New Exception(String.Format("String '{0}' is below the minimum length of {1} characters", input, minLength))
        End If

        Return input
    End Function

    Public Shared Function ValidateLenght(ByVal input As String, ByVal maxLen As Integer) As String
        Return ValidateLenght(input, maxLen, 0)
    End Function

    Public Shared Function Truncate(ByVal input As String, ByVal maxLength As Integer) As String
        ' Null, empty or a non-positive maxLength returns the input unchanged, e.g.
        ' Truncate("ABCDEF", 3) gives "ABC".
        If (Not String.IsNullOrEmpty(input) AndAlso maxLength > 0 AndAlso input.Length > maxLength) Then
            Return input.Substring(0, maxLength)
        End If
        Return input
    End Function

    Public Shared Function ToXmlString(ByVal d As Double) As String
        ' A new CultureInfo with user overrides off gives a writable format, so the separators can
        ' be set. N2 then rounds to two decimals with a dot and no grouping, e.g. 12345.678 gives
        ' "12345.68".
        Dim nfi As System.Globalization.NumberFormatInfo = New System.Globalization.CultureInfo("en-US", False).NumberFormat
        nfi.NumberDecimalSeparator = "."
        nfi.NumberGroupSeparator = String.Empty
        Return d.ToString("N2", nfi)
    End Function
End Class
