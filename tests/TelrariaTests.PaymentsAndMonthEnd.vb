Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon

Partial Public Class TelrariaTests

    ''' <summary>
    ''' Runs the query with positional parameters and flattens the result into one comparable
    ''' string: the values of a row are joined by spaces and the rows by ", ". Decimals are
    ''' formatted "0.##", so 100.00 reads "100" and 15.830 reads "15.83", and the expected strings
    ''' need no trailing zeros.
    ''' </summary>
    Private Function Rows(sql As String, ParamArray p As Object()) As String
        Return String.Join(", ", db.Sql.LoadDataTable(sql, False, p).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray.Select(Function(x) If(TypeOf x Is Decimal, CDec(x).ToString("0.##"), x.ToString())))))
    End Function

    ' ---- A. Entity groups

    <Fact>
    Public Sub RebuildEntityGroupProposedQueryFillsTheGroupAndTheGroupsFilteringOnIt()
        ' Empties every table the rebuild reads or writes, so the expected list holds only the
        ' components and groups inserted below.
        db.Sql.ExecuteNonQuery("DELETE FROM exact.ComponentEntityGroups; DELETE FROM exact.EntityGroup; DELETE FROM exact.EntityGroupType; DELETE FROM exact.EntityGroupDetail; DELETE FROM exact.FormulaDef; DELETE FROM exact.ComponentAttr; DELETE FROM Component")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, ClassID) VALUES ('P1', 'BIKE'), ('P2', 'BIKE'), ('P3', 'PART')")
        db.Sql.ExecuteNonQuery("INSERT INTO exact.ComponentAttr (ComponentID, AttrID, Value) VALUES ('P1', 'COLOR', 'Red'), ('P2', 'COLOR', 'Blue'), ('P3', 'COLOR', 'Red')")
        db.Sql.ExecuteNonQuery("INSERT INTO exact.FormulaDef (ID, Text) VALUES (1, 'classid() = ""BIKE""')")
        db.Sql.ExecuteNonQuery("INSERT INTO exact.EntityGroupType (ID, Status, IsUnique) VALUES (1, 1, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO exact.EntityGroup (ID, Type, Name, Status) VALUES (10, '1', 'Red bikes', 'ACTIVE'), (11, '1', 'Others', 'ACTIVE')")
        ' Group 10: red bikes, and part P3 whatever it is; group 11: what is not in group 10.
        db.Sql.ExecuteNonQuery("INSERT INTO exact.EntityGroupDetail (EntityGroupID, AttrID, AttrValue, FormulaID, ComponentID, FilterEntityGroupID, Condition) VALUES (10, 'COLOR', 'Red', NULL, NULL, NULL, 'Y'), (10, NULL, NULL, 1, NULL, NULL, 'Y'), (10, NULL, NULL, NULL, 'P3', NULL, 'Y'), (11, NULL, NULL, NULL, NULL, 10, 'N')")
        ' Only group 10 is rebuilt. Group 11 appears in the result as well because it filters on
        ' group 10, so rebuilding a group must also refresh the groups that depend on it.
        TelrariaCommon.RebuildEntityGroupProposedQuery(10, True)
        ' P1 is both red and a bike, so it joins group 10. P2 is blue, so it misses group 10 and,
        ' being outside it, lands in group 11. P3 is a red part: the formula row rules it out, but
        ' its own component row puts it in group 10.
        Assert.Equal("10 P1, 10 P3, 11 P2", Rows("SELECT EntityGroupID, ComponentID FROM exact.ComponentEntityGroups WHERE IsProposed = 1 ORDER BY 1, 2"))
        ' P3 enters only through its component row, so the stored proposed query has to name it
        ' explicitly.
        Assert.Contains("c.ID='P3'", CStr(db.Sql.ExecuteScalar("SELECT ProposedQuery FROM exact.EntityGroup WHERE ID = 10")))
        ' The stored query, narrowed to one component, finds only that component's groups.
        db.Sql.ExecuteNonQuery("DELETE FROM exact.ComponentEntityGroups")
        ' After the links are cleared, rebuilding for P2 alone reruns the stored queries narrowed
        ' to P2 and restores only its link to group 11.
        EntityGroupHelper.RebuildComponentEntityGroups(db.Sql, "P2", True)
        Assert.Equal("11 P2", Rows("SELECT EntityGroupID, ComponentID FROM exact.ComponentEntityGroups ORDER BY 1, 2"))
    End Sub

    ' ---- B. Payments

    <Fact>
    Public Sub GenerateSupplierPaymentsRefusesMixedCurrenciesAndChecksWithoutIban()
        ' Starts with no payments and a single bank account (ID 3, BGN), which the payment form is
        ' later pointed at.
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierPayDetl; DELETE FROM SupplierPay; DELETE FROM BankAccounts")
        db.Sql.ExecuteNonQuery("INSERT INTO BankAccounts (BankAccountID, CompanyID, Currency, IBAN, BankName) VALUES (3, 1, 'BGN', 'BG11', 'Bank')")
        ' Builds two payable rows. Acme has an empty IBAN and Beta has BG22. The second row's
        ' currency is a parameter, so one query serves both the mixed-currency case and the
        ' single-currency case.
        Dim sel = "SELECT * FROM (VALUES ('check', 'BGN', 1, '', 'Acme', 9, 1, 33, 'I', 120.0), ('check', @PARAM0, 1, 'BG22', 'Beta', 8, 2, 34, 'I', 80.0)) v(PaymentType, CurrencyID, CompanyID, IBAN, SupplierName, SupplierID, SupplierInvoiceTermsID, SupplierInvoiceID, InvoiceType, AmountToPay)"
        Using answers As New DialogAnswers()
            ' With EUR as the second currency the selection mixes currencies, so the call returns
            ' False and shows exactly one message. The test never has to answer the payment form
            ' here.
            Assert.False(TelrariaCommon.GenerateSupplierPayments(New ActionData(db.Sql.LoadDataTable(sel, False, "EUR").DefaultView)))
            Assert.Contains("различнa валута", answers.Messages.Single())
        End Using
        ' The user picks bank account 3 in the payment form and confirms; Acme has no IBAN.
        Dim formSeen As Boolean
        ' The timer ticks every 50 ms while GenerateSupplierPayments runs, and fills in the first
        ' visible frmStartPay as a user would.
        Using answers As New DialogAnswers(DialogResult.Yes), t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   Dim f = Application.OpenForms.OfType(Of frmStartPay).FirstOrDefault(Function(x) x.Visible)
                                   ' formSeen makes the handler act on a single form only, so
                                   ' later ticks do not click OK a second time.
                                   If f Is Nothing OrElse formSeen Then Return
                                   formSeen = True
                                   Dim bank = f.Controls.Find("lkpBankAcc", True)(0)
                                   ' The lookup is focused before its text is set, and focus moves
                                   ' to OK before the click, in the same order as a user typing
                                   ' the account and moving on.
                                   bank.Focus()
                                   bank.Text = "3"
                                   f.Controls.Find("btnOK", True)(0).Focus()
                                   CType(f.Controls.Find("btnOK", True)(0), Button).PerformClick()
                               End Sub
            t.Start()
            ' Both rows are now in BGN, so the currency check passes. The call still returns False
            ' because Acme has no IBAN.
            Assert.False(TelrariaCommon.GenerateSupplierPayments(New ActionData(db.Sql.LoadDataTable(sel, False, "BGN").DefaultView)))
            Assert.True(formSeen)
            ' The first message is the confirmation counting the 2 documents, which the Yes answer
            ' accepts. The second reports Acme's missing IBAN.
            Assert.Equal(2, answers.Messages.Count)
            Assert.Contains("2 документа", answers.Messages(0))
            Assert.Contains("Липсващ IBAN за доставчик Acme", answers.Messages(1))
        End Using
        ' A refused run writes no SupplierPay rows at all.
        Assert.Equal(0, CInt(db.Sql.ExecuteScalar("SELECT COUNT(*) FROM SupplierPay")))
    End Sub

    ' ---- F. Month-end

    <Fact>
    Public Sub MonthClosePostsTheTurnoverOfTheCorrespondentAccountWithItsQuantity()
        ' Clears the month-end patterns so only pattern 7 exists when MonthClose runs.
        db.Sql.ExecuteNonQuery("DELETE FROM AccOperPatternMain; DELETE FROM AccOperPatternCorresp")
        ' The journal debits 601 with 100 at quantity 5 and credits 401 with 100 at quantity 100.
        Dim j As New JournalHeader("SupplInv", Nothing, Day, "", "X", "1")
        j.AddDetail("D", "601", 100, 5)
        j.AddDetail("C", "401", 100, 100)
        j.Save()
        ' Pattern 7 debits account 9, and its correspondent row below credits 601 with 601's
        ' turnover (amount type S).
        db.Sql.ExecuteNonQuery("INSERT INTO AccOperPatternMain (ID, Recurrence, DbCr, AccountKey) VALUES (7, '0', 'D', '9')")
        db.Sql.ExecuteNonQuery("INSERT INTO AccOperPatternCorresp (AccOperPatternMainID, SumAccountKey, CorrespAccountKey, AmountType, Minus, DbCr) VALUES (7, 601, '601', 'S', 0, 'C')")
        TelrariaCommon.MonthClose(Day.Year, Day.Month, New List(Of Integer) From {7}, 1)
        ' A second close of the same month with the same pattern must leave a single set of lines,
        ' not two.
        TelrariaCommon.MonthClose(Day.Year, Day.Month, New List(Of Integer) From {7}, 1)
        ' The reference is the month-year of Day plus the pattern ID; for March 2026 that is
        ' "03-26-7".
        Dim ref = Day.ToString("MM-yy") & "-7"
        ' 601 is credited 100 and carries the quantity 5 of its own debit turnover. Account 9 is
        ' debited 100 with a quantity of 100.
        Assert.Equal("601 0 100 0 5, 9 100 0 100 0", Rows("SELECT d.AccountKey, coalesce(d.DebitAmount, 0), coalesce(d.CreditAmount, 0), coalesce(d.DebitQty, 0), coalesce(d.CreditQty, 0) FROM GLJournalDetail d JOIN GLJournalHeader h ON h.ID = d.GLJournalHeaderID WHERE h.JournalCode = 'MEFIN' AND h.Reference = @PARAM0 ORDER BY d.AccountKey", ref))
    End Sub

    ''' <summary>
    ''' Revalues the EUR accounts at the month's rate and expects a second run to replace the first
    ''' run's entries, not add to them.
    ''' </summary>
    <Fact>
    Public Sub MonthEndReEvalRevaluesTheCurrencyAccountsAtTheMonthEndRate()
        db.Sql.ExecuteNonQuery("DELETE FROM CurrencyRates")
        ' A single EUR rate of 1.95583 on Day, so 1000 EUR is worth 1955.83.
        db.Sql.ExecuteNonQuery("INSERT INTO CurrencyRates (CurrencyID, Date, Rate) VALUES ('EUR', @PARAM0, 1.95583)", Day)
        ' Only 50201 and 40101 are set up as EUR accounts; account 9 is not, and it does not
        ' appear in the result.
        db.Sql.ExecuteNonQuery("INSERT INTO AccountMaster (AccountKey, Year, CompanyCode, AccountType, Currency) VALUES ('50201', @PARAM0, 1, 'A', 'EUR'), ('40101', @PARAM0, 1, 'A', 'EUR')", Day.Year)
        Dim j As New JournalHeader("SPayment", Nothing, Day, "", "X", "1")
        ' 1000 EUR booked at 1950 on 50201 and at 1940 on 40101, so the two accounts differ from
        ' the month-end value by 5.83 and 15.83.
        j.AddDetail("D", "50201", 1950, 1000)
        j.AddDetail("C", "40101", 1940, 1000)
        j.AddDetail("C", "9", 10, 10)
        j.Save()
        ' Both calls report 2 revalued accounts. The journal below still holds a single set of
        ' lines, so a rerun does not double the postings.
        Assert.Equal(2, TelrariaCommon.MonthEndReEval(Day.Year, Day.Month, 1, Nothing))
        Assert.Equal(2, TelrariaCommon.MonthEndReEval(Day.Year, Day.Month, 1, Nothing))
        ' 50201 is debited 5.83 (1955.83 - 1950) against 724. 40101 is credited 15.83 (1955.83 -
        ' 1940) against 624.
        Assert.Equal("40101 0 15.83, 50201 5.83 0, 624 15.83 0, 724 0 5.83", Rows("SELECT d.AccountKey, coalesce(d.DebitAmount, 0), coalesce(d.CreditAmount, 0) FROM GLJournalDetail d JOIN GLJournalHeader h ON h.ID = d.GLJournalHeaderID WHERE h.JournalCode = 'REEVC' ORDER BY d.AccountKey"))
    End Sub
End Class
