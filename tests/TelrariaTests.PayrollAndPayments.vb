Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon

Partial Public Class TelrariaTests

    ' ---- G. Payroll import

    ''' <summary>Runs an import menu command as the user would: the month in the prompt, the sheet in the import dialog.</summary>
    Private Sub RunImport(job As Action, sheet As String, month As Date)
        ' The sheet goes to a fixed temp file whose path is handed to DialogAnswers for the file
        ' dialog.
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "teres-test.txt")
        IO.File.WriteAllText(path, sheet)
        Dim picked As Boolean
        ' The timer handles each dialog the import opens. It fills the month prompt and clicks OK,
        ' and it picks the file in the import dialog once, guarded by picked.
        Using answers As New DialogAnswers(path, DialogResult.Yes), t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   ' ToList takes a snapshot, because clicking OK closes forms and
                                   ' would change OpenForms while it is being enumerated.
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible).ToList()
                                       Dim buttons = Dialogs.Controls(f).OfType(Of Button)().ToList()
                                       If TypeOf f Is RKbaseControlLib.ParamPrompt Then
                                           Dialogs.Controls(f).OfType(Of DateTimePicker)().First().Value = month
                                           buttons.First(Function(b) b.Text = "OK").PerformClick()
                                       ElseIf TypeOf f Is RKbaseControlLib.frmImportExcel AndAlso Not picked Then
                                           picked = True
                                           buttons.First(Function(b) b.Text = "File...").PerformClick()
                                           buttons.First(Function(b) b.Text = "OK").PerformClick()
                                       End If
                                   Next
                               End Sub
            t.Start()
            job()
            ' The import counts as done only if the last message reports a successful import.
            Assert.Contains("Бяха импортирани успешно", answers.Messages.Last())
        End Using
    End Sub

    <Fact>
    Public Sub ImportTERESPostsThePayrollAndReplacesItOnARerun()
        ' Clears the import codes, the patterns and the departments, so department 5 and code N1
        ' below are the only ones known.
        db.Sql.ExecuteNonQuery("DELETE FROM ImportTERESCodes; DELETE FROM ImportTERESPattern; DELETE FROM Departments")
        db.Sql.ExecuteNonQuery("INSERT INTO Departments (DepartmentID) VALUES (5)")
        ' Pay code N1, for the TERES product, takes its amount from column 7 and uses account
        ' group 1 for every account type.
        db.Sql.ExecuteNonQuery("INSERT INTO ImportTERESCodes (ProductCode, NRCode, PersonalColumnNo, ExpAccountGroup, FinAccountGroup, AccAccountGroup, AccPersAccountGroup) VALUES ('TERES', 'N1', 7, 1, 1, 1, 1)")
        ' For department 5, index 100 and selector S1, the EXP pattern maps to 601, FIN to 9 and
        ' ACCP to 602, all with dimension U5.
        db.Sql.ExecuteNonQuery("INSERT INTO ImportTERESPattern (ProductCode, DepartmentID, IndexHFM, DimSelector1, AccountType, AccountGroupNo, AccountKey, DimensionCode) VALUES ('TERES', 5, 100, 'S1', 'EXP', 1, '601', 'U5'), ('TERES', 5, 100, 'S1', 'FIN', 1, '9', 'U5'), ('TERES', 5, 100, 'S1', 'ACCP', 1, '602', 'U5')")
        ' Two heading rows, then: department, service index, -, selector 1, selector 2, pay code, amount (column 7).
        Dim sheet = "Dept" & vbTab & "HFM" & vbLf & "-" & vbLf & "5" & vbTab & "100" & vbTab & vbTab & "S1" & vbTab & "S2" & vbTab & "N1" & vbTab & "1000" & vbLf
        ' Both runs import the same sheet for the same month.
        RunImport(AddressOf TelrariaCommon.ImportTERES, sheet, Day)
        RunImport(AddressOf TelrariaCommon.ImportTERES, sheet, Day)
        ' The four lines appear once, with reference MM-yy-PC1 and dimension U5 on each, so the
        ' second import replaced the first instead of adding to it.
        Assert.Equal("601 1000 0 U5, 602 0 1000 U5, 9 1000 0 U5, 601 0 1000 U5", Rows("SELECT d.AccountKey, coalesce(d.DebitAmount, 0), coalesce(d.CreditAmount, 0), a.Value FROM GLJournalDetail d JOIN GLJournalHeader h ON h.ID = d.GLJournalHeaderID LEFT JOIN GLJournalDetailAttr a ON a.GLJournalDetailID = d.ID WHERE h.JournalCode = 'IMPPR' AND h.Reference = @PARAM0 ORDER BY h.ID, d.ID", Day.ToString("MM-yy") & "-PC1"))
    End Sub

    ' ---- B. Payments

    <Fact>
    Public Sub CreatePaymentFromBankStatementPaysTheSelectedInvoicesAndKeepsThePartnersIban()
        ' Clears payments, invoices and the partners' bank accounts, so the status and IBAN checks
        ' below see only this test's rows.
        db.Sql.ExecuteNonQuery("DELETE FROM CustomerPayDetl; DELETE FROM CustomerPay; DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM PartnersBankAccounts")
        ' Invoice 505 is due 120 (100 + 20 VAT) and invoice 506 is due 60 (50 + 10 VAT).
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, InvoiceType, InvoiceDate, PartnersID, CurrencyID, CompanyID, InvoiceAmt, VATAmt, PaymentStatus) VALUES (505, 'I', @PARAM0, 7, 'BGN', 1, 100, 20, 'OPEN'), (506, 'I', @PARAM0, 7, 'BGN', 1, 50, 10, 'OPEN')", Day)
        ' The selection pays 505 in full (120) and only 40 of 506's 60.
        Dim sel = db.Sql.LoadDataTable("SELECT * FROM (VALUES (505, 'I', 120.0, 0), (506, 'I', 40.0, 0)) v(InvoiceID, InvoiceType, BalDue, CashSalesID)", False)
        Dim pay = TelrariaCommon.CreatePaymentFromBankStatement(3, Day, 7, "BGN", 0, sel.Rows.Cast(Of Object).ToList(), "REF-1", 1, "12", False)
        Dim id = pay.SafeGet("CustomerPay", "CustomerPayID")
        ' The payment header records the check type, customer 7, bank account 3, origin A and the
        ' bank reference.
        Assert.Equal("check 7 3 A REF-1", Rows("SELECT PaymentType, CustomerID, BankAccountID, Origin, BankReference FROM CustomerPay WHERE CustomerPayID = @PARAM0", id))
        Assert.Equal("505 120, 506 40", Rows("SELECT InvoiceID, Amount FROM CustomerPayDetl WHERE CustomerPayID = @PARAM0 ORDER BY InvoiceID", id))
        ' 505 is fully paid and is closed. 506 still has 20 open and stays OPEN.
        Assert.Equal("CLOSE OPEN", String.Join(" ", db.Sql.LoadDataTable("SELECT PaymentStatus FROM InvoiceMaster ORDER BY InvoiceID", False).Rows.Cast(Of DataRow).Select(Function(r) r(0))))
        TelrariaCommon.UpdatePartnersBankAccounts("BG80", "BIC1", "Bank", "BGN", 7)
        ' The same IBAN arrives again with a different BIC, bank name and currency.
        TelrariaCommon.UpdatePartnersBankAccounts("BG80", "BIC2", "Other", "EUR", 7)
        ' A single row remains, keeping BIC1 and still active, so a known IBAN is neither
        ' duplicated nor overwritten.
        Assert.Equal("BG80 BIC1 1", Rows("SELECT IBAN, BIC, Active FROM PartnersBankAccounts WHERE PartnersID = 7"))
    End Sub
End Class
