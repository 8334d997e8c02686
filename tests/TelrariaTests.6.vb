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

    <Fact>
    Public Sub AmortCountingPostsTheMonthsDepreciationOnTheAssetsOrItsFoldersAccounts()
        db.Sql.ExecuteNonQuery("DELETE FROM DMAFolder; DELETE FROM DMA; DELETE FROM DMAAmort; DELETE FROM DMAExpAccKeys")
        db.Sql.ExecuteNonQuery("INSERT INTO AccountMaster (AccountKey, Year, CompanyCode) SELECT k, @PARAM0, 1 FROM unnest('{241,603,6031,790}'::text[]) k", Day.Year)
        db.Sql.ExecuteNonQuery("INSERT INTO DMAFolder (ID, AmortAccKey, ExpAccKey, EndAccKey) VALUES (1, '241', '603', '790'), (2, NULL, NULL, NULL);
            UPDATE DMAFolder SET ParentID = 1 WHERE ID = 2; INSERT INTO DMA (ID, Number, FolderID, ExpAccKey) VALUES (5, 'A-5', 2, NULL), (6, 'A-6', 1, '6031')")
        db.Sql.ExecuteNonQuery("INSERT INTO DMAAmort (DMAID, Date, Type, Amount) VALUES (5, @PARAM0, 'A', 120), (6, @PARAM0, 'A', 30), (6, @PARAM0, 'S', 99)", Day)
        TelrariaCommon.AmortCounting(Day)
        Assert.Equal("241 0 150, 603 120 120, 6031 30 30, 790 150 0", Rows("SELECT d.AccountKey, sum(coalesce(d.DebitAmount, 0)), sum(coalesce(d.CreditAmount, 0)) FROM GLJournalDetail d JOIN GLJournalHeader h ON h.ID = d.GLJournalHeaderID WHERE h.JournalCode = 'MEAMO' AND h.Reference = @PARAM0 GROUP BY d.AccountKey ORDER BY 1", Day.ToString("MM-yy")))
        ' an asset without all its accounts stops the posting
        db.Sql.ExecuteNonQuery("UPDATE DMAFolder SET EndAccKey = NULL")
        Assert.Contains("A-5,A-6", Assert.Throws(Of Exception)(Sub() TelrariaCommon.AmortCounting(Day)).Message)
    End Sub

    <Fact>
    Public Sub GenerateDimensionsBegSldStoresTheBalanceOfEverySetOfALinesDimensions()
        db.Sql.ExecuteNonQuery("DELETE FROM GLYearEntity; UPDATE Company SET ClosedPeriodDim = @PARAM0", Day.AddDays(-1))
        db.Sql.ExecuteNonQuery("INSERT INTO AccountMaster (AccountKey, Year, CompanyCode) VALUES ('501', @PARAM0, 1)", Day.Year)
        Dim j As New JournalHeader("X", Nothing, Day, "", "X", "1")
        j.AddDetail("D", "501", 100, 0, "", 0, Nothing, JournalDetailAttributeCollection.FromAttrKey("AD_UNIT,MAN|AD_DEPT,7"))
        j.AddDetail("D", "501", 40, 0, "", 0, Nothing, JournalDetailAttributeCollection.FromAttrKey("AD_UNIT,COM"))
        j.AddDetail("C", "411", 140, 0)
        j.Save()
        TelrariaCommon.GenerateDimensionsBegSld(Day.AddDays(5), Nothing)
        Assert.Equal("AD_DEPT,7 100, AD_DEPT,7|AD_UNIT,MAN 100, AD_UNIT,COM 40, AD_UNIT,MAN 100",
                     Rows("SELECT AttrKey, AmountBal FROM GLYearEntity WHERE AccountKey = '501' AND Date = @PARAM0 ORDER BY 1", Day.AddDays(5)))
    End Sub

    <Fact>
    Public Sub WrhInventCompareValuesTheStockInWarehousesDepartmentsAndProductionAtTheAccountsAverage()
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM ComponentFolder; DELETE FROM ComponentFolderAccKeys; DELETE FROM LotMaster; DELETE FROM WarehouseOperations; DELETE FROM InventoryOperations; DELETE FROM MfgLot")
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID, Name) VALUES (1, 'Goods'); INSERT INTO ComponentFolderAccKeys (ComponentFolderID, CompanyID, MaterialsAccKey) VALUES (1, 1, '302');
            INSERT INTO Component (ID, Description, FolderID) VALUES ('P1', 'Steel', 1), ('P2', 'Idle', 1); INSERT INTO LotMaster (LotMasterID, EntityID, EntityType) VALUES (1, 'P1', 'Comp');
            INSERT INTO MfgLot (MfgLotID, LotStatus) VALUES (1, 'InProc')")
        ' 10 in the warehouse; 5 received in a department, of which 2 went into a lot still in process; 4 more next day.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseOperations (LotMasterID, Date, SignQty) VALUES (1, @PARAM0, 10), (1, @PARAM1, 4);
            INSERT INTO InventoryOperations (EntityType, EntityID, OperationCode, Date, SignQty, MfgLotID) VALUES ('Comp', 'P1', 'InProcRecv', @PARAM0, 5, NULL), ('Comp', 'P1', 'ManufacUsed', @PARAM0, -2, 1)", Day, Day.AddDays(1))
        Dim j As New JournalHeader("X", Nothing, Day, "", "X", "1")
        j.AddDetail("D", "302", 150, 15, "", 0, "P1")
        j.AddDetail("C", "401", 150, 0)
        j.Save()
        Dim dt = TelrariaCommon.WrhInventCompare(Day, "Comp", 1, False, Nothing)
        Assert.Equal("P1 10 3 2 302 150 15 150", String.Join(", ", dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ",
            {r("EntityID"), CDbl(r("EndQty")), CDbl(r("EndQtyDept")), CDbl(r("QtyInProc")), r("AccID"), r("AccAmount"), r("AccSaldo"), r("AccAmount2")}))))
    End Sub
End Class
