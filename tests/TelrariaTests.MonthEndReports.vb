Imports CustCommon
Imports RKbaseCommon

Partial Public Class TelrariaTests

    ' ---- Month-end, reports and master data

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
        ' Both pattern tables are emptied, so pattern 8 inserted below is the only one.
        db.Sql.ExecuteNonQuery("DELETE FROM AccOperPatternMain; DELETE FROM AccOperPatternCorresp")
        ' 900 of the 1000 were posted last month under the pattern's reference of that month.
        Dim j As New JournalHeader("MEFIN", Nothing, Day.AddDays(-1), "", Day.AddDays(-1).ToString("MM-yy") & "-8", "1")
        ' Last month's entry debits 9 and credits 601 by 900, the same sides as pattern 8. That
        ' leaves 100 of its 1000 sum unposted.
        j.AddDetail("D", "9", 900, 900)
        j.AddDetail("C", "601", 900, 900)
        j.Save()
        ' Pattern 8 recurs from a month back with 300 a month and a total of 1000. A full 300 this
        ' month would bring the posted total to 1200, so the close must cut it to 1000 − 900 =
        ' 100.
        db.Sql.ExecuteNonQuery("INSERT INTO AccOperPatternMain (ID, Recurrence, DbCr, AccountKey, RecurreFrom, RecurrenceSum, RecurrenceAmt) VALUES (8, '1', 'D', '9', @PARAM0, 1000, 300)", Day.AddMonths(-1))
        db.Sql.ExecuteNonQuery("INSERT INTO AccOperPatternCorresp (AccOperPatternMainID, CorrespAccountKey, Minus, DbCr) VALUES (8, '601', 0, 'C')")
        ' Only the pattern IDs in the list are closed, so pattern 8 alone is posted for this year
        ' and month.
        TelrariaCommon.MonthClose(Day.Year, Day.Month, New List(Of Integer) From {8}, 1)
        ' The month's entry is found by its reference, month-year followed by the pattern ID. The
        ' expected rows show the capped 100 debited to 9 and credited to 601, not the pattern's
        ' 300.
        Assert.Equal("601 0 100, 9 100 0", Rows("SELECT d.AccountKey, coalesce(d.DebitAmount, 0), coalesce(d.CreditAmount, 0) FROM GLJournalDetail d JOIN GLJournalHeader h ON h.ID = d.GLJournalHeaderID WHERE h.Reference = @PARAM0 ORDER BY d.AccountKey", Day.ToString("MM-yy") & "-8"))
    End Sub

    <Fact>
    Public Sub AmortCountingPostsTheMonthsDepreciationOnTheAssetsOrItsFoldersAccountsSplitByWeight()
        ' Emptying the folder, asset, amortisation and extra-expense tables leaves only the two
        ' assets set up below.
        db.Sql.ExecuteNonQuery("DELETE FROM DMAFolder; DELETE FROM DMA; DELETE FROM DMAAmort; DELETE FROM DMAExpAccKeys")
        ' Opens 241, 603, 6031, 6032 and 790 in this year's chart for company 1, the accounts the
        ' amortisation entry posts to.
        db.Sql.ExecuteNonQuery("INSERT INTO AccountMaster (AccountKey, Year, CompanyCode) SELECT k, @PARAM0, 1 FROM unnest('{241,603,6031,6032,790}'::text[]) k", Day.Year)
        ' Folder 2 has no accounts of its own and sits under folder 1. Asset 5 has no expense
        ' account, so it can only get accounts through the folder chain. Asset 6 has its own
        ' expense account 6031 and an extra key 6032 with weight 40.
        db.Sql.ExecuteNonQuery("INSERT INTO DMAFolder (ID, AmortAccKey, ExpAccKey, EndAccKey) VALUES (1, '241', '603', '790'), (2, NULL, NULL, NULL);
            UPDATE DMAFolder SET ParentID = 1 WHERE ID = 2; INSERT INTO DMA (ID, Number, FolderID, ExpAccKey) VALUES (5, 'A-5', 2, NULL), (6, 'A-6', 1, '6031');
            INSERT INTO DMAExpAccKeys (DMAID, AccKey, Weight) VALUES (6, '6032', 40)")
        ' Of the three rows, only the two of type 'A' reach the ledger: 120 + 30 = 150 is credited
        ' to 241, and the 99 of type 'S' shows up in no total.
        db.Sql.ExecuteNonQuery("INSERT INTO DMAAmort (DMAID, Date, Type, Amount) VALUES (5, @PARAM0, 'A', 120), (6, @PARAM0, 'A', 30), (6, @PARAM0, 'S', 99)", Day)
        TelrariaCommon.AmortCounting(Day)
        ' Asset 5's 120 goes on folder 1's 603. Asset 6's 30 is split 40 % to 6032 (12) and the
        ' remaining 60 % to its own 6031 (18). Each expense account is both debited and credited
        ' by its share, and 790 is debited the full 150.
        Assert.Equal("241 0 150, 603 120 120, 6031 18 18, 6032 12 12, 790 150 0", Rows("SELECT d.AccountKey, sum(coalesce(d.DebitAmount, 0)), sum(coalesce(d.CreditAmount, 0)) FROM GLJournalDetail d JOIN GLJournalHeader h ON h.ID = d.GLJournalHeaderID WHERE h.JournalCode = 'MEAMO' AND h.Reference = @PARAM0 GROUP BY d.AccountKey ORDER BY 1", Day.ToString("MM-yy")))
        ' an asset without all its accounts stops the posting
        db.Sql.ExecuteNonQuery("UPDATE DMAFolder SET EndAccKey = NULL")
        ' Once the end account is gone, neither asset has all its accounts: A-5 through its parent
        ' folder and A-6 directly. The message lists both numbers, joined by a comma.
        Assert.Contains("A-5,A-6", Assert.Throws(Of Exception)(Sub() TelrariaCommon.AmortCounting(Day)).Message)
        ' and the month's earlier postings stay
        Assert.Equal("241 0 150, 603 120 120, 6031 18 18, 6032 12 12, 790 150 0", Rows("SELECT d.AccountKey, sum(coalesce(d.DebitAmount, 0)), sum(coalesce(d.CreditAmount, 0)) FROM GLJournalDetail d JOIN GLJournalHeader h ON h.ID = d.GLJournalHeaderID WHERE h.JournalCode = 'MEAMO' AND h.Reference = @PARAM0 GROUP BY d.AccountKey ORDER BY 1", Day.ToString("MM-yy")))
    End Sub

    <Fact>
    Public Sub GenerateDimensionsBegSldStoresTheBalanceOfEverySetOfALinesDimensions()
        ' The dimension table is emptied, and the dimension close is set to yesterday, so today's
        ' journal falls after it.
        db.Sql.ExecuteNonQuery("DELETE FROM GLYearEntity; UPDATE Company SET ClosedPeriodDim = @PARAM0", Day.AddDays(-1))
        db.Sql.ExecuteNonQuery("INSERT INTO AccountMaster (AccountKey, Year, CompanyCode) VALUES ('501', @PARAM0, 1)", Day.Year)
        Dim j As New JournalHeader("X", Nothing, Day, "", "X", "1")
        ' The first line carries two attributes in the order AD_UNIT then AD_DEPT. The second line
        ' carries one attribute with another unit value.
        j.AddDetail("D", "501", 100, 0, "", 0, Nothing, JournalDetailAttributeCollection.FromAttrKey("AD_UNIT,MAN|AD_DEPT,7"))
        j.AddDetail("D", "501", 40, 0, "", 0, Nothing, JournalDetailAttributeCollection.FromAttrKey("AD_UNIT,COM"))
        j.AddDetail("C", "411", 140, 0)
        j.Save()
        ' The balance is generated for a date five days ahead, after today's journal.
        TelrariaCommon.GenerateDimensionsBegSld(Day.AddDays(5), Nothing)
        ' Each line's attributes yield a row for every attribute alone and one for the pair. The
        ' pair key is ordered by attribute name (AD_DEPT before AD_UNIT), whatever order the line
        ' gave. Equal keys are summed by amount, so MAN and DEPT 7 each hold 100 and COM holds 40.
        Assert.Equal("AD_DEPT,7 100, AD_DEPT,7|AD_UNIT,MAN 100, AD_UNIT,COM 40, AD_UNIT,MAN 100",
                     Rows("SELECT AttrKey, AmountBal FROM GLYearEntity WHERE AccountKey = '501' AND Date = @PARAM0 ORDER BY 1", Day.AddDays(5)))
    End Sub

    <Theory, InlineData(CommonRes.RKBaseClients.None), InlineData(CommonRes.RKBaseClients.Dalraren)>
    Public Sub WrhInventCompareValuesTheStockInWarehousesDepartmentsAndProductionAtTheAccountsAverage(client As CommonRes.RKBaseClients)
        ' These deletes leave P1's lot, moves and process lot as the only stock the comparison can
        ' see.
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM ComponentFolder; DELETE FROM ComponentFolderAccKeys; DELETE FROM LotMaster; DELETE FROM WarehouseOperations; DELETE FROM InventoryOperations; DELETE FROM MfgLot")
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID, Name) VALUES (1, 'Goods'); INSERT INTO ComponentFolderAccKeys (ComponentFolderID, CompanyID, MaterialsAccKey) VALUES (1, 1, '302');
            INSERT INTO Component (ID, Description, FolderID) VALUES ('P1', 'Steel', 1), ('P2', 'Idle', 1); INSERT INTO LotMaster (LotMasterID, EntityID, EntityType) VALUES (1, 'P1', 'Comp');
            INSERT INTO MfgLot (MfgLotID, LotStatus) VALUES (1, 'InProc')")
        ' 10 in the warehouse; 5 received in a department, of which 2 went into a lot still in process; 4 more next day.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseOperations (LotMasterID, Date, SignQty) VALUES (1, @PARAM0, 10), (1, @PARAM1, 4);
            INSERT INTO InventoryOperations (EntityType, EntityID, OperationCode, Date, SignQty, MfgLotID) VALUES ('Comp', 'P1', 'InProcRecv', @PARAM0, 5, NULL), ('Comp', 'P1', 'ManufacUsed', @PARAM0, -2, 1)", Day, Day.AddDays(1))
        ' The purchase books 150 on account 302 for 15 pieces of P1, so the account's average is
        ' 10 a piece.
        Dim j As New JournalHeader("X", Nothing, Day, "", "X", "1")
        j.AddDetail("D", "302", 150, 15, "", 0, "P1")
        j.AddDetail("C", "401", 150, 0)
        j.Save()
        ' Dalraren takes the stock from exact.fInventoryRepSum3, the others from exact.procInventoryRepByDateSum2.
        Dim host = CommonRes.CurrentClient, dt As DataTable
        ' The client setting is shared, so it is swapped in for the call only. The Finally puts
        ' the host's client back even when the report throws, keeping later tests on their own
        ' client.
        CommonRes.CurrentClient = New CommonRes.ClientInfo With {.Client = client}
        Try
            dt = TelrariaCommon.WrhInventCompare(Day, "Comp", 1, False, Nothing)
        Finally
            CommonRes.CurrentClient = host
        End Try
        ' Only stock up to Day counts, so the 4 pieces of the next day are left out of the
        ' warehouse's 10. The department holds 5 − 2 = 3, and 2 sit in the open lot. P2 has no
        ' movements and gives no row. The expected 150 of the last column equals the 15 pieces (10
        ' + 3 + 2) at the account's average of 10.
        Assert.Equal("P1 10 3 2 302 150 15 150", String.Join(", ", dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ",
            {r("EntityID"), CDbl(r("EndQty")), CDbl(r("EndQtyDept")), CDbl(r("QtyInProc")), r("AccID"), r("AccAmount"), r("AccSaldo"), r("AccAmount2")}))))
    End Sub

    <Fact>
    Public Sub MergeComponentsMovesEveryReferenceToTheKeptComponent()
        ' Clears every table the checks below read, plus any earlier material M9, so that only the
        ' codes set up here exist.
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM ComponentStructure; DELETE FROM ComponentAttr; DELETE FROM InvoiceDetail; DELETE FROM Materials WHERE MaterialCode = 'M9'")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID) VALUES ('K1'), ('D1'); INSERT INTO ComponentStructure (ParentID, ChildID, Quantity) VALUES ('D1', 'X', 1), ('Y', 'D1', 2);
            INSERT INTO InvoiceDetail (InvoiceDetailID, EntityID) VALUES (1, 'D1'); INSERT INTO ComponentAttr (ComponentID, AttrID, Value) VALUES ('D1', 'A', '1'), ('K1', 'A', '2');
            INSERT INTO Materials (MaterialCode) VALUES ('M9')")
        ' The first code is kept and the second is merged into it. True reports a completed merge.
        Assert.True(TelrariaCommon.MergeComponents("K1", "D1"))
        Assert.Equal("K1", Rows("SELECT ID FROM Component"))
        ' D1 is replaced on both sides of the structure: as the parent of X and as the child of Y.
        Assert.Equal("K1 X, Y K1", Rows("SELECT ParentID, ChildID FROM ComponentStructure ORDER BY 1"))
        Assert.Equal("K1", Rows("SELECT EntityID FROM InvoiceDetail"))
        ' Both components had attribute A. Only K1's row with its value 2 survives, so the kept
        ' component's value wins the clash.
        Assert.Equal("K1 2", Rows("SELECT ComponentID, Value FROM ComponentAttr"))
        ' a code in use is named by what uses it
        Assert.Equal({"Вече съществува изделие с този код.", "Вече съществува материал с този код.", ""},
                     {TelrariaCommon.GetEntityNotUniqueMessage("K1"), TelrariaCommon.GetEntityNotUniqueMessage("M9"), TelrariaCommon.GetEntityNotUniqueMessage("D1")})
    End Sub

    <Fact>
    Public Sub MergeComponentsRaisesTheErrorOfAFailedMergeAndKeepsBothComponents()
        db.Sql.ExecuteNonQuery("DELETE FROM Component; INSERT INTO Component (ID) VALUES ('K1'), ('D1')")
        ' A table holding each component once: moving D1's row onto K1 breaks its key.
        db.Sql.ExecuteNonQuery("CREATE TABLE exact.MergeProbe (ComponentID citext PRIMARY KEY); INSERT INTO exact.MergeProbe VALUES ('K1'), ('D1')")
        Try
            ' The probe table exists only in this test, so the error comes from the merge reaching
            ' a table that no other test has. Any exception type is accepted.
            Assert.ThrowsAny(Of Exception)(Function() TelrariaCommon.MergeComponents("K1", "D1"))
            ' Both rows are still in Component after the error, so the failed merge leaves no
            ' partial change behind.
            Assert.Equal("D1, K1", Rows("SELECT ID FROM Component ORDER BY ID"))
        Finally
            ' Dropping the probe in Finally keeps it from breaking merges in later tests, even
            ' when an assertion above fails.
            db.Sql.ExecuteNonQuery("DROP TABLE exact.MergeProbe")
        End Try
    End Sub

    <Fact>
    Public Sub SendWarningsForRecurrentAddsTheMachinesTaskAndWarnsTheEmployeeOnce()
        db.Sql.ExecuteNonQuery("DELETE FROM MachineMaster; DELETE FROM RepairsRecurrent; DELETE FROM RepairsPlanned; DELETE FROM Projects; DELETE FROM Tasks; DELETE FROM Warnings")
        ' Plan 8 starts in two days, and plan 9 starts in forty days. Only plan 8 ends up with a
        ' task. Project 1 with its root task 100 is where the machine's task is placed.
        db.Sql.ExecuteNonQuery("INSERT INTO MachineMaster (MachineID, Description) VALUES ('12', 'Press'); INSERT INTO RepairsRecurrent (ID, CreateTask) VALUES (3, 1);
            INSERT INTO RepairsPlanned (ID, RepairsRecurrentID, PlanStart, PlanEnd, EmployeeID, Notes, MachineMasterID) VALUES (8, 3, CURRENT_DATE + 2, CURRENT_DATE + 3, 7, 'oil', '12'), (9, 3, CURRENT_DATE + 40, CURRENT_DATE + 41, 7, 'later', '12');
            INSERT INTO Projects (ProjectID, Tag) VALUES (1, 'R'); INSERT INTO Tasks (TaskID, ProjectID, Name) VALUES (100, 1, 'root')")
        ' The second call must add nothing, because the checks below expect a single task per
        ' level and a single warning.
        TelrariaCommon.SendWarningsForRecurrent()
        TelrariaCommon.SendWarningsForRecurrent()
        ' the machine's task under the project's root, the plan's task under it; one warning
        Assert.Equal("root 12 7, 12 8 7", Rows("SELECT coalesce(p.Tag, p.Name), t.Tag, t.ProjectLeader FROM Tasks t JOIN Tasks p ON p.TaskID = t.ParentID ORDER BY t.TaskID"))
        ' Employee 7 of the plan gets exactly one warning, naming the MachineMaster view, even
        ' after two runs.
        Assert.Equal("7 MachineMaster", Rows("SELECT EmplID, ViewName FROM Warnings"))
    End Sub

    <Fact>
    Public Sub SendWarningsForRecurrentWarnsOnceOfAPlanThatMakesNoTask()
        db.Sql.ExecuteNonQuery("DELETE FROM MachineMaster; DELETE FROM RepairsRecurrent; DELETE FROM RepairsPlanned; DELETE FROM Warnings")
        ' Recurrence 3 has CreateTask set to 0, so plan 345 gets a warning but no task.
        db.Sql.ExecuteNonQuery("INSERT INTO MachineMaster (MachineID, Description) VALUES ('12', 'Press'); INSERT INTO RepairsRecurrent (ID, CreateTask) VALUES (3, 0);
            INSERT INTO RepairsPlanned (ID, RepairsRecurrentID, PlanStart, PlanEnd, EmployeeID, MachineMasterID) VALUES (345, 3, CURRENT_DATE + 2, CURRENT_DATE + 3, 7, '12')")
        ' The two runs check that a plan without a task is still warned of only once.
        TelrariaCommon.SendWarningsForRecurrent()
        TelrariaCommon.SendWarningsForRecurrent()
        ' The warning's parameters are the machine ID and the plan ID, joined by a comma.
        Assert.Equal("7 12,345", Rows("SELECT EmplID, Params FROM Warnings"))
    End Sub

    <Fact>
    Public Sub GrivenProdSordReportSumsTheDepartmentsProductionPerSortAndInternalCircGoodsReportItsMargin()
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM ComponentFolder; DELETE FROM ComponentFolderAccKeys; DELETE FROM LotMaster; DELETE FROM WarehouseOperations; DELETE FROM TimeCard; DELETE FROM WorkUnits;
            DELETE FROM Partners; DELETE FROM InvoiceMaster; DELETE FROM InvoiceDetail; DELETE FROM PriceList2Component; DELETE FROM ComponentAttr")
        ' Work unit 1 is in department 7 and work unit 2 is in department 8. Time cards 51 and 52
        ' tie each lot's manufacturing to them, both for employee 4. Lot 1 is sort 1 and lot 2 is
        ' sort 2.
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID, Name) VALUES (1, 'Goods'); INSERT INTO ComponentFolderAccKeys (ComponentFolderID, CompanyID, MaterialsAccKey) VALUES (1, 1, '303');
            INSERT INTO Component (ID, Description, FolderID) VALUES ('P1', 'Chair', 1); INSERT INTO WorkUnits (WorkUnitsID, DepartmentID) VALUES (1, 7), (2, 8);
            INSERT INTO TimeCard (ID, OperationDetailID, WorkUnitsID, EmployeeID) VALUES (1, 51, 1, 4), (2, 52, 2, 4);
            INSERT INTO LotMaster (LotMasterID, EntityID, EntityType, Quality) VALUES (1, 'P1', 'Comp', 1), (2, 'P1', 'Comp', 2)")
        ' sort 1: 5 + 2 made in department 7; sort 2: 3 in department 8; one out of the period
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseOperations (LotMasterID, OperationCode, SourceID, Date, SignQty) VALUES (1, 'Manufac', 51, @PARAM0, 5), (1, 'Manufac', 51, @PARAM0, 2),
            (2, 'Manufac', 52, @PARAM0, 3), (1, 'Manufac', 51, @PARAM1, 9), (1, 'Ship', NULL, @PARAM0, -1)", Day, Day.AddMonths(1))
        ' Renders the named columns of each row as decimals with up to two places, space-joined,
        ' with rows joined by ", ", so results can be compared as one string.
        Dim rows = Function(dt As DataTable, cols As String()) String.Join(", ", dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", cols.Select(Function(c) CDec(r(c)).ToString("0.##")))))
        ' With 4 as the last argument, which matches the employee on both time cards, both
        ' departments count. Sort 1 sums 5 + 2 = 7 and sort 2 gives 3. The next month's 9 and the
        ' shipment of −1 are left out.
        Assert.Equal("1 7, 2 3", rows(TelrariaCommon.GrivenProdSordReport(Day, Day.AddDays(27), 0, 0, 4), {"Quality", "Qty"}))
        ' With 7 in the fourth argument only department 7's time card counts, leaving sort 1 with
        ' its 7.
        Assert.Equal("1 7", rows(TelrariaCommon.GrivenProdSordReport(Day, Day.AddDays(27), 0, 7, 0), {"Quality", "Qty"}))

        ' 4 chairs sold for 100 less 10 discount at rate 1; the production price 20 (DM 10, DL 5, VPC 2)
        db.Sql.ExecuteNonQuery("INSERT INTO Partners (PartnersID, PartnerName) VALUES (1, 'Acme'); INSERT INTO InvoiceMaster (InvoiceID, InvoiceType, InvoiceDate, PartnersID, CurrencyRate) VALUES (1, 'I', @PARAM0, 1, 1);
            INSERT INTO InvoiceDetail (InvoiceDetailID, InvoiceID, EntityID, EntityType, Qty, UnitPrice, Amount, DiscountAmt) VALUES (1, 1, 'P1', 'Comp', 4, 25, 100, 10);
            INSERT INTO PriceList2Component (ID, PriceListID, ComponentID, Price, DM, DL, VPC) VALUES (901, 83, 'P1', 20, 10, 5, 2)", Day)
        ' The expected values fit as follows: 90 = 100 − 10 at rate 1; 80 = 4 × the list price 20;
        ' 3 = 20 − (10 + 5 + 2); 10 = 90 − 80; and 0.13 is 10 / 80 = 0.125 shown to two places.
        Assert.Equal("90 80 3 10 0.13", rows(TelrariaCommon.InternalCircGoodsReport(Day, Day.AddDays(27), 83, 0), {"AmountBGN", "ManAmount", "Markup", "ComMarkup", "ComMargin"}))
    End Sub

    <Fact>
    Public Sub FindComponentPriceInPriceListConvertsTheListsPriceToTheCurrencyAsked()
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM PriceListHeader; DELETE FROM PriceList2Component; DELETE FROM CurrencyRates")
        ' All three lists price P1 at 10 EUR. They differ only in their stored BGN rate: none, 2,
        ' or 0.
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Type) VALUES ('P1', 2); INSERT INTO PriceListHeader (ID, Name, Currency, BGNRate) VALUES (5, 'EUR list', 'EUR', NULL), (6, 'Fixed', 'EUR', 2), (7, 'Zero rate', 'EUR', 0);
            INSERT INTO PriceList2Component (ID, PriceListID, ComponentID, Price, StartDate) VALUES (902, 5, 'P1', 10, @PARAM0), (903, 6, 'P1', 10, @PARAM0), (904, 7, 'P1', 10, @PARAM0);
            INSERT INTO CurrencyRates (CurrencyID, Date, Rate) VALUES ('EUR', @PARAM0, 1.95583), ('USD', @PARAM0, 1.7)", Day.AddDays(-10))
        ' 10 EUR in USD through BGN; in BGN at the list's own rate; in its own currency as it is
        Assert.Equal(10 * 1.95583 / 1.7, TelrariaCommon.FindComponentPriceInPriceList(5, "P1", "USD", Day, True), 6)
        ' List 6's own rate of 2 is used instead of the day's 1.95583, giving 10 × 2 = 20.
        Assert.Equal(20.0, TelrariaCommon.FindComponentPriceInPriceList(6, "P1", "BGN", Day, True), 6)
        ' When asked for the list's own currency, the price comes back unconverted as 10.
        Assert.Equal(10.0, TelrariaCommon.FindComponentPriceInPriceList(5, "P1", "EUR", Day, False), 6)
        ' a stored rate of zero counts as none: the rate of the day
        Assert.Equal(10 * 1.95583 / 1.7, TelrariaCommon.FindComponentPriceInPriceList(7, "P1", "USD", Day, True), 6)
    End Sub

    <Fact>
    Public Sub MonthEndCostCostsTheMonthsLotsFromTheMaterialsTheyDrew()
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM ComponentFolder; DELETE FROM ComponentFolderAccKeys; DELETE FROM MfgLot; DELETE FROM MfgLotAddComp; DELETE FROM OperationDef;
            DELETE FROM OperationDetail; DELETE FROM TimeCard; DELETE FROM InventoryOperations; DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster")
        ' Folder 1 holds the product P1 with its production and expense accounts. Folder 2 holds
        ' the material M1 with materials account 302, the account the purchase below is booked on.
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID, Name) VALUES (1, 'Products'), (2, 'Materials');
            INSERT INTO ComponentFolderAccKeys (ComponentFolderID, CompanyID, ProductionAccKey, ExpMatlAccKey, ExpMainAccKey, ExpSalaryAccKey, ExpCoopAccKey) VALUES (1, 1, '303', '601', '602', '611', '702');
            INSERT INTO ComponentFolderAccKeys (ComponentFolderID, CompanyID, MaterialsAccKey) VALUES (2, 1, '302');
            INSERT INTO Component (ID, Description, FolderID, UnitCode) VALUES ('P1', 'Chair', 1, 'pcs'), ('M1', 'Wood', 2, 'kg');
            INSERT INTO MfgLot (MfgLotID, LotStatus, MfgDate, ComponentFinish) VALUES (1, 'Close', @PARAM0, 'P1'), (2, 'InProc', @PARAM0, 'P1');
            INSERT INTO OperationDef (OperationID, IsCoop) VALUES (1, 0); INSERT INTO OperationDetail (ID, MfgLotID, OrderNum, OperationID, TimeToPayPc) VALUES (11, 1, 1, 1, 60);
            INSERT INTO TimeCard (ID, OperationDetailID, GoodQty, ScrapQty) VALUES (1, 11, 10, 0);
            INSERT INTO InventoryOperations (EntityType, EntityID, OperationCode, Date, SignQty, MfgLotID) VALUES ('Comp', 'M1', 'ManufacUsed', @PARAM0, -20, 1), ('Comp', 'M1', 'ManufacUsed', @PARAM0, -5, 2)", Day.AddDays(3))
        ' 30 kg of wood bought for 90: 3 a kg
        Dim j As New JournalHeader("X", Nothing, Day, "", "X", "1")
        ' An amount of 90 with a quantity of 30 on 302 gives the wood its price of 3 a kg.
        j.AddDetail("D", "302", 90, 30, "", 0, "M1")
        j.AddDetail("C", "401", 90, 0)
        j.Save()
        ' lots and log start as Nothing and are filled by the month-end procedure through its
        ' arguments.
        Dim lots As List(Of GroupedMfgData) = Nothing
        Dim log As String = Nothing
        Dim ds As DataSet
        Try
            ' Lot 1 is closed and lot 2 is still in process. Only the closed lot appears in lots,
            ' although lot 2 also drew 5 kg.
            ds = TelrariaCommon.MonthEndCost3(Day.Year, Day.Month, False, lots, log)
        Finally
            GroupedMfgData.IsNewProcedure = False  ' the procedure leaves its shared flag set
        End Try
        ' the closed lot: 10 chairs from 20 kg of wood at 3
        Assert.Equal("P1 10 600", String.Join(", ", lots.Select(Function(g) g.EntityID & " " & g.Qty & " " & g.LabourCost)))
        ' Single fails unless exactly one costed row for P1 exists.
        Dim r = ds.Tables(0).Rows.Cast(Of DataRow).Single(Function(x) CStr(x("EntityID")) = "P1")
        ' The material cost of 20 kg × 3 = 60, spread over 10 good chairs, gives 6 a chair.
        Assert.Equal(6.0, CDbl(r("Cost")), 6)
        ' the old procedure costs the same
        ds = TelrariaCommon.MonthEndCost(Day.Year, Day.Month, lots)
        ' The older procedure is fed the lots grouped by MonthEndCost3 and must reach the same 6.
        Assert.Equal(6.0, CDbl(ds.Tables(0).Rows.Cast(Of DataRow).Single(Function(x) CStr(x("EntityID")) = "P1")("Cost")), 6)
    End Sub

    <Fact>
    Public Sub MonthEndCostWarnsOfAnAdditionalComponentLotsMaterialWithNoNormAndCostsTheLot()
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM ComponentFolder; DELETE FROM ComponentFolderAccKeys; DELETE FROM MfgLot; DELETE FROM MfgLotAddComp; DELETE FROM OperationDef;
            DELETE FROM OperationDetail; DELETE FROM TimeCard; DELETE FROM InventoryOperations; DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster")
        ' Lot 3 makes 5 chairs and a stool (40 % of its cost); the wood it drew has no quantity (no norm).
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Description, UnitCode) VALUES ('P1', 'Chair', 'pcs'), ('P2', 'Stool', 'pcs'), ('M1', 'Wood', 'kg');
            INSERT INTO MfgLot (MfgLotID, LotStatus, MfgDate, ComponentFinish) VALUES (3, 'Close', @PARAM0, 'P1'); INSERT INTO MfgLotAddComp (MfgLotID, AddComponentID, Qty, CostPct) VALUES (3, 'P2', 1, 40);
            INSERT INTO OperationDef (OperationID, IsCoop) VALUES (1, 0); INSERT INTO OperationDetail (ID, MfgLotID, OrderNum, OperationID) VALUES (31, 3, 1, 1);
            INSERT INTO TimeCard (ID, OperationDetailID, GoodQty, ScrapQty) VALUES (3, 31, 5, 0);
            INSERT INTO InventoryOperations (EntityType, EntityID, OperationCode, Date, SignQty, MfgLotID) VALUES ('Comp', 'M1', 'ManufacUsed', @PARAM0, NULL, 3)", Day.AddDays(3))
        ' As in the test above, lots and log are filled by MonthEndCost3.
        Dim lots As List(Of GroupedMfgData) = Nothing
        Dim log As String = Nothing
        ' The messages the procedures raise are collected in answers and checked once both runs
        ' are done.
        Using answers As New DialogAnswers()
            Try
                ' The missing norm does not stop the run: a data set still comes back.
                Assert.NotNull(TelrariaCommon.MonthEndCost3(Day.Year, Day.Month, False, lots, log))
            Finally
                GroupedMfgData.IsNewProcedure = False
            End Try
            ' P2 gets 1 per chair × 5 good chairs = 5, the same count as the 5 chairs of P1.
            Assert.Equal("P1 5, P2 5", String.Join(", ", lots.Select(Function(g) g.EntityID & " " & g.Qty).OrderBy(Function(x) x)))
            Assert.NotNull(TelrariaCommon.MonthEndCost(Day.Year, Day.Month, lots))
            ' Running the older procedure on the same lots leaves their entities and quantities
            ' unchanged.
            Assert.Equal("P1 5, P2 5", String.Join(", ", lots.Select(Function(g) g.EntityID & " " & g.Qty).OrderBy(Function(x) x)))
            ' The first collected message names M1, the material drawn without a quantity.
            Assert.Contains("Не е зададена разходна норма за продукт M1", answers.Messages.First())
        End Using
    End Sub

    <Fact>
    Public Sub DMEstimateValuesTheMaterialsOfTheOpenOrdersAtTheirWeightedPrice()
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM ComponentFolder; DELETE FROM ComponentFolderAccKeys; DELETE FROM ComponentStructure; DELETE FROM CurrencyRates;
            DELETE FROM SalesOrderHeader; DELETE FROM SalesOrderDetail; DELETE FROM SalesOrderRelease")
        ' Order 2 is closed, so only order 1's release of 5 chairs, made five days from Day, falls
        ' in the estimate. Each chair takes 2 of M1.
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID, Name) VALUES (1, 'Products'); INSERT INTO ComponentFolderAccKeys (ComponentFolderID, CompanyID, ProductionAccKey) VALUES (1, 1, '303');
            INSERT INTO Component (ID, Description, FolderID, SupplierID) VALUES ('P1', 'Chair', 1, NULL), ('M1', 'Wood', 1, 3); INSERT INTO ComponentStructure (ParentID, ChildID, Quantity) VALUES ('P1', 'M1', 2);
            INSERT INTO CurrencyRates (CurrencyID, Date, Rate) VALUES ('EUR', @PARAM0, 2);
            INSERT INTO SalesOrderHeader (SalesOrderHeaderID, OrderStatus, SecurityStatus, OrderDate, CurrencyID) VALUES (1, 'OPEN', 'APPR', @PARAM0, 'EUR'), (2, 'CLOSED', 'APPR', @PARAM0, 'EUR');
            INSERT INTO SalesOrderDetail (SalesOrderDetailID, SalesOrderHeaderID, ComponentID, UnitPrice, Status) VALUES ('1', 1, 'P1', 20, 'OPEN'), ('2', 2, 'P1', 20, 'OPEN');
            INSERT INTO SalesOrderRelease (SalesOrderReleaseID, SalesOrderDetailID, ReleaseQty, ProductDate) VALUES ('1', '1', 5, @PARAM1), ('2', '2', 7, @PARAM1)", Day.AddMonths(-1), Day.AddDays(5))
        ' 30 kg of wood bought last month for 90: 3 a kg
        Dim j As New JournalHeader("X", Nothing, Day.AddMonths(-1), "", "X", "1")
        j.AddDetail("D", "302", 90, 30, "", 0, "M1")
        j.AddDetail("C", "401", 90, 0)
        j.Save()
        ' 5 chairs of the open order need 10 kg: 30; sold for 5 x 20 EUR at 2 (the summary's material is in ID: its EntityID stays empty)
        Dim dt = TelrariaCommon.DMEstimate(Day, Day.AddDays(27), Nothing, Nothing)
        ' 5 chairs × 2 = 10 kg, at 3 a kg = 30. 302 is the account the wood was bought on, not
        ' folder 1's 303. Sales are 5 × 20 EUR at rate 2 = 200.
        Assert.Equal("M1 10 302 3 30 200", String.Join(", ", dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", {r("ID"), r("Qty"), r("AccKey"), r("UnitCost"), r("Amount"), r("TotalSales")}))))
        ' P1 has no operations, so the labour estimate shows its 5 chairs with no pay.
        Assert.Equal("P1 5 0", String.Join(", ", TelrariaCommon.LaborEstimate(Day, Day.AddDays(27), Nothing, Nothing).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", {r("ComponentID"), r("Qty"), r("TotalPay")}))))
    End Sub

    <Fact>
    Public Sub GetReplenishmentDataShowsStockConsumptionOrdersAndSupplierOfEachItem()
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM ComponentFolder; DELETE FROM ComponentFolderAccKeys; DELETE FROM LotMaster; DELETE FROM WarehouseOperations; DELETE FROM Partners;
            DELETE FROM SupplierInvoiceMaster; DELETE FROM SupplierInvoiceDetail; DELETE FROM EntityToSupplier; DELETE FROM SalesOrderHeader; DELETE FROM SalesOrderDetail; DELETE FROM SalesOrderRelease; DELETE FROM ComponentStructure")
        ' The warehouse holds 30 of M1 in Main. Partner 9 is both the supplier on the last invoice
        ' and the supplier with vendor code W-1 and lead time 14. The open order wants 3, due ten
        ' days from Day.
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID, Name) VALUES (1, 'Stock'); INSERT INTO ComponentFolderAccKeys (ComponentFolderID, CompanyID, MaterialsAccKey) VALUES (1, 1, '302');
            INSERT INTO Component (ID, Description, FolderID, Status) VALUES ('M1', 'Wood', 1, 1);
            DELETE FROM WarehouseMaster WHERE WarehouseMasterID = 31; INSERT INTO WarehouseMaster (WarehouseMasterID, WarehouseName) VALUES (31, 'Main');
            INSERT INTO LotMaster (LotMasterID, EntityID, EntityType, WarehouseMasterID) VALUES (1, 'M1', 'Comp', 31); INSERT INTO WarehouseOperations (LotMasterID, OperationCode, Date, SignQty) VALUES (1, 'Receipt', @PARAM0, 30);
            INSERT INTO Partners (PartnersID, PartnerName) VALUES (9, 'Дървар'); INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, SupplierID, InvoiceDate) VALUES (1, 9, @PARAM0);
            INSERT INTO SupplierInvoiceDetail (SupplierInvoiceDetailID, SupplierInvoiceID, EntityID) VALUES (1, 1, 'M1'); INSERT INTO EntityToSupplier (EntityID, SupplierID, VendorCode, LeadTime) VALUES ('M1', 9, 'W-1', 14);
            INSERT INTO SalesOrderHeader (SalesOrderHeaderID, OrderStatus, SecurityStatus) VALUES (1, 'OPEN', 'APPR'); INSERT INTO SalesOrderDetail (SalesOrderDetailID, SalesOrderHeaderID, ComponentID, Status) VALUES ('1', 1, 'M1', 'Open');
            INSERT INTO SalesOrderRelease (SalesOrderReleaseID, SalesOrderDetailID, ReleaseQty, ProductDate) VALUES ('1', '1', 3, @PARAM1)", Day.AddDays(-200), Day.AddDays(10))
        ' 30 bought for 90, 10 of them used since
        Dim j As New JournalHeader("X", Nothing, Day.AddDays(-200), "", "X", "1")
        j.AddDetail("D", "302", 90, 30, "", 0, "M1")
        j.AddDetail("C", "401", 90, 0)
        j.Save()
        j = New JournalHeader("X", Nothing, Day.AddDays(-100), "", "Y", "1")
        ' Issuing 10 of the 30 within the past year leaves 20 on the account and makes the year's
        ' consumption 10.
        j.AddDetail("C", "302", 30, 10, "", 0, "M1")
        j.AddDetail("D", "601", 30, 0)
        j.Save()
        ' The arguments pick the branch run by the test: Day as the reference date and the flags
        ' as given.
        Dim dt = TelrariaCommon.GetReplenishmentData(Day, "Y", "MAN", "MAN", Nothing, "N", "N", False, True)
        ' Stock shows 20, as left on account 302, not the warehouse's 30. The cost is 90 / 30 = 3.
        ' The supplier column carries partner 9's name in Latin letters, and status 1 shows as
        ' Active.
        Assert.Equal("M1 W-1 Darvar 3 20 10 3 14 Active Main", String.Join(", ", dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ",
            {r("EntityID"), r("SupplierEntityCode"), r("SupplierID"), r("CostPerUnit"), r("CurrentInventory"), r("ConsumptionPerYear"), r("CurrentSO"), r("LeadTime"), r("StatusFlag1"), r("Warehouse")}))))
    End Sub

    ' A sales order on cash terms is paid in cash without a bank account; on other terms by check on the order's bank account.
    <Fact>
    Public Sub CreatePaymentFromSOPaysInCashWhenTheOrdersTermsAreCash()
        db.Sql.ExecuteNonQuery("DELETE FROM CustomerPayDetl; DELETE FROM CustomerPay; DELETE FROM SalesOrderHeader; DELETE FROM TermsOfPayCustomer")
        db.Sql.ExecuteNonQuery("INSERT INTO TermsOfPayCustomer (TermsCode, PaymentType) VALUES ('CASH', 'cash'), ('BANK30', 'check')")
        ' Both orders belong to customer 5 and bank account 3. They differ only in their payment
        ' terms.
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderHeader (SalesOrderHeaderID, PartnersID, CompanyID, CurrencyID, BankAccountID, TermsOfPayment) VALUES (71, 5, 1, 'BGN', 3, 'CASH'), (72, 5, 1, 'BGN', 3, 'BANK30')")
        For Each id In {71, 72}
            ' Each order is loaded as a ledger object and paid 40 on Day.
            TelrariaCommon.CreatePaymentFromSO(Ledger.Load("OrderProcessing", "SalesOrder", id), 40, Day, 0)
        Next
        ' The double space after cash is the empty bank account of the cash payment. The check
        ' keeps the order's account 3.
        Assert.Equal("cash  5 71 40, check 3 5 72 40", Rows("SELECT p.PaymentType, p.BankAccountID, p.CustomerID, d.SalesOrderHeaderID, d.Amount FROM CustomerPay p JOIN CustomerPayDetl d ON d.CustomerPayID = p.CustomerPayID ORDER BY d.SalesOrderHeaderID"))
    End Sub
End Class
