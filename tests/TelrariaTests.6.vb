Imports CustCommon
Imports RKbaseCommon

Partial Public Class TelrariaTests

    ' ---- Issue 12: month-end, reports and master data (survey G4 J23-J41)

    <Fact>
    Public Sub CalculateSupplierInvoiceDetailUnitCostCountsTheInvoicesServicesWhenAskedTo()
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierInvoiceMaster; DELETE FROM SupplierInvoiceDetail; DELETE FROM CustomsEntryDetail; DELETE FROM AddExpSupplInv")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, CurrencyID, CurrencyRate) VALUES (1, 'BGN', 1);
            INSERT INTO SupplierInvoiceDetail (SupplierInvoiceDetailID, SupplierInvoiceID, EntityType, Qty, UnitPrice, IsTransport) VALUES (11, 1, 'Comp', 10, 20, 0), (12, 1, 'Mats', 1, 20, 0)")
        ' The service line (20) over the 10 pieces of the only goods line: 2 a piece on top of 20.
        Assert.Equal(22.0, CDbl(TelrariaCommon.CalculateSupplierInvoiceDetailUnitCost(11, False, True, False)), 6)
        Assert.Equal(20.0, CDbl(TelrariaCommon.CalculateSupplierInvoiceDetailUnitCost(11, False, False, False)), 6)
    End Sub

    <Fact>
    Public Sub MonthCloseStopsARecurringPatternAtItsSumOverAllMonths()
        db.Sql.ExecuteNonQuery("DELETE FROM AccOperPatternMain; DELETE FROM AccOperPatternCorresp")
        ' 900 of the 1000 were posted last month under the pattern's reference of that month.
        Dim j As New JournalHeader("MEFIN", Nothing, Day.AddDays(-1), "", Day.AddDays(-1).ToString("MM-yy") & "-8", "1")
        j.AddDetail("D", "9", 900, 900)
        j.AddDetail("C", "601", 900, 900)
        j.Save()
        db.Sql.ExecuteNonQuery("INSERT INTO AccOperPatternMain (ID, Recurrence, DbCr, AccountKey, RecurreFrom, RecurrenceSum, RecurrenceAmt) VALUES (8, '1', 'D', '9', @PARAM0, 1000, 300)", Day.AddMonths(-1))
        db.Sql.ExecuteNonQuery("INSERT INTO AccOperPatternCorresp (AccOperPatternMainID, CorrespAccountKey, Minus, DbCr) VALUES (8, '601', 0, 'C')")
        TelrariaCommon.MonthClose(Day.Year, Day.Month, New List(Of Integer) From {8}, 1)
        Assert.Equal("601 0 100, 9 100 0", Rows("SELECT d.AccountKey, coalesce(d.DebitAmount, 0), coalesce(d.CreditAmount, 0) FROM GLJournalDetail d JOIN GLJournalHeader h ON h.ID = d.GLJournalHeaderID WHERE h.Reference = @PARAM0 ORDER BY d.AccountKey", Day.ToString("MM-yy") & "-8"))
    End Sub
End Class
