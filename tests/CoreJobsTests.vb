Imports CustCommon
Imports RKbaseCommon

''' <summary>The shared core's jobs: look-ups, numbering, formulas, documents, statuses, costing.</summary>
<Collection("db")>
Partial Public Class CoreJobsTests
    ''' <summary>
    ''' Shared database that every test wipes and refills itself. Each test first deletes the rows
    ''' of the tables it reads, so results never depend on the order in which the tests run.
    ''' </summary>
    Private ReadOnly db As Database

    ''' <summary>
    ''' xUnit hands in the fixture of the "db" collection. All tests in that collection share one
    ''' database, and xUnit does not run them in parallel with each other.
    ''' </summary>
    Public Sub New(db As Database)
        Me.db = db
    End Sub

    Private Sub Exec(sql As String, ParamArray p() As Object)
        db.Sql.ExecuteNonQuery(sql, p)
    End Sub

    <Fact>
    Public Sub ComponentAttributeValueAndItsClassDefault()
        Exec("DELETE FROM ComponentAttr; DELETE FROM Component")
        Exec("INSERT INTO Component (ID, ClassID) VALUES ('P1', 'CLS'), ('CLS', NULL)")
        Exec("INSERT INTO ComponentAttr (ComponentID, AttrID, Value, IsDefaultValue) VALUES ('P1', 'LEN', '12', 0), ('CLS', 'LEN', '10', 1), ('CLS', 'W', '3', 0)")
        ' The lookup is expected to match without regard to case, since "p1"/"len" find the
        ' 'P1'/'LEN' row.
        Assert.Equal("12", CommonDAL.GetComponentAttributeValue("p1", "len"))
        ' P1's own value is ignored here. The default comes from its class CLS, whose LEN row has
        ' IsDefaultValue=1.
        Assert.Equal("10", CommonDAL.GetComponentAttributeDefaultVal("P1", "LEN"))
        ' CLS has a W value, but it is not flagged as a default, so no default is found. After
        ' CommonRes.GetStr the expected result is "".
        Assert.Equal("", CommonRes.GetStr(CommonDAL.GetComponentAttributeDefaultVal("P1", "W")))
    End Sub

    <Fact>
    Public Sub ComponentsInFolderShowCodeAndNameAndCanLeaveArchivedOut()
        Exec("DELETE FROM Component")
        Exec("INSERT INTO Component (ID, Name, Code, FolderID, Status) VALUES ('P1', 'Bolt', 'A12', 4, 0), ('P2', 'Nut', NULL, 4, NULL), ('P3', 'Old', NULL, 4, 2), ('P4', 'Else', NULL, 5, 0)")
        ' With Archived:=False, P3 (Status 2) is left out. P4 lies in folder 5. A null Code gives
        ' the name alone, while a code is put on its own line above the name.
        Dim dt = CommonDAL.GetComponentsInFolder(4, AllVersions:=True, Archived:=False)
        Assert.Equal({"A12" & Environment.NewLine & "Bolt", "Nut"}, dt.Rows.Cast(Of DataRow).OrderBy(Function(r) r("ID")).Select(Function(r) CStr(r("CodeAndName"))))
        ' Without the Archived argument, all three of folder 4's components come back, P3
        ' included.
        Assert.Equal(3, CommonDAL.GetComponentsInFolder(4, AllVersions:=True).Rows.Count)
        Assert.True(CommonDAL.IsComponentExist("P4"))
        Assert.False(CommonDAL.IsComponentExist("P9"))
    End Sub

    <Fact>
    Public Sub QualityControlComesFromTheFolderTreeButNotInAVirtualWarehouse()
        Exec("DELETE FROM Component; DELETE FROM ComponentFolder; DELETE FROM WarehouseMaster")
        Exec("INSERT INTO ComponentFolder (ID, ParentID, Controllable) VALUES (1, NULL, 1), (2, 1, 0), (3, NULL, 0)")
        Exec("INSERT INTO Component (ID, FolderID) VALUES ('QC1', 2), ('FREE', 3)")
        Exec("INSERT INTO WarehouseMaster (WarehouseMasterID, IsVirtual) VALUES (1, 0), (2, 1)")
        ' Folder 2 has Controllable=0, yet its parent folder 1 is controllable. Warehouse 1 is not
        ' virtual, so QC1 is expected to wait for inspection.
        Assert.Equal(CInt(CommonDAL.OTKStatus.WAIT), CommonDAL.GetOTKStatus("Comp", "QC1", 1))
        ' Warehouse 2 is virtual, so the same component needs no inspection there.
        Assert.Equal(CInt(CommonDAL.OTKStatus.None), CommonDAL.GetOTKStatus("Comp", "QC1", 2))
        ' FREE sits in root folder 3, which is not controllable. No warehouse is passed here.
        Assert.Equal(CInt(CommonDAL.OTKStatus.None), CommonDAL.GetOTKStatus("Comp", "FREE"))
    End Sub

    <Fact>
    Public Sub DefaultLotNoCountsOnPerYearAndWarehouse()
        Dim yy = CommonRes.GetServerDatePart().ToString("yy")
        Exec("DELETE FROM LotMaster")
        ' Empty table: the first number is yy/ followed by a five-digit counter. With a warehouse,
        ' the two-digit warehouse ID comes between them.
        Assert.Equal(yy & "/00001", CommonDAL.GetDefaultLotNo())
        Assert.Equal(yy & "/0700001", CommonDAL.GetDefaultLotNo(7))
        ' Each warehouse counts on its own, and so does the group with no warehouse. The '99/…'
        ' row carries another year prefix, which the current-year counter is expected to skip.
        Exec("INSERT INTO LotMaster (LotMasterID, LotNo, WarehouseMasterID) VALUES (1, @PARAM0, 7), (2, @PARAM1, 8), (3, @PARAM2, 1), (4, '99/0799999', 7)",
             yy & "/0700041", yy & "/0800077", yy & "/00009")
        ' Warehouse 7's highest current-year lot is 0700041, so the next is 0700042. Warehouse 8's
        ' 0800077 does not count.
        Assert.Equal(yy & "/0700042", CommonDAL.GetDefaultLotNo(7))
        ' Among the numbers with no warehouse, the highest is 00009, so the next is 00010.
        Assert.Equal(yy & "/00010", CommonDAL.GetDefaultLotNo())
    End Sub

    <Fact>
    Public Sub AFormulaIsAddedUpdatedAndDeleted()
        Exec("DELETE FROM FormulaDef")
        ' An ID of 0 creates a new formula, and the returned new ID is positive.
        Dim id = CommonDAL.AddOrUpdateFormula(0, 3, "Len", "attrvalue(""LEN"")*2", "twice")
        Assert.True(id > 0)
        ' A non-zero ID updates that formula and returns the same ID. Folder 0 is expected to be
        ' stored as NULL, as checked below.
        Assert.Equal(id, CommonDAL.AddOrUpdateFormula(id, 0, "Len2", "1", "d"))
        Dim row = CommonDAL.GetFormula(id).Rows(0)
        Assert.Equal("Len2", row("Name"))
        Assert.True(row.IsNull("FolderID"))
        CommonDAL.DeleteFormula(id)
        Assert.Equal(0, CommonDAL.GetFormula(id).Rows.Count)
    End Sub

    <Fact>
    Public Sub DocumentsAreNumberedAndFoldersInheritTheirRemoteFolder()
        Exec("DELETE FROM Documents; DELETE FROM DocumentFolders")
        Exec("INSERT INTO DocumentFolders (FolderID, ParentFolderID, RemoteFolder, OpenRemotely) VALUES (1, NULL, '/arch', 1), (2, 1, '', 0), (3, 2, NULL, 0)")
        ' Both documents go into folder 3. Their IDs are expected to run on consecutively.
        Dim id1 = CommonDAL.CreateDocument(3, "Drawing", "", 5, Date.Today, "EN")
        Dim id2 = CommonDAL.CreateDocument(3, "Drawing 2", "", 5, Date.Today, "EN")
        Assert.Equal(id1 + 1, id2)
        Assert.True(CommonDAL.IsDocumentExist(id2))
        ' A new document is its own first version, so VersionID equals its ID.
        Assert.Equal(id1, CInt(CommonDAL.GetDocumentMetaData(id1).Rows(0)("VersionID")))
        Dim remote = "", openRemotely = False
        ' Folder 3's RemoteFolder is NULL and folder 2's is ''. Both are passed over, so the ByRef
        ' results come from folder 1: '/arch' with OpenRemotely=1.
        CommonDAL.GetDocFolderRemoteInfo(3, remote, openRemotely)
        Assert.Equal("/arch", remote)
        Assert.True(openRemotely)
        ' Folder 1 is the only folder without a parent.
        Assert.Equal(1, CommonDAL.GetRootFolder())
    End Sub

    <Fact>
    Public Sub EmployeesInARoleComeOnceAndDepartmentsFromThePosition()
        Exec("DELETE FROM appmgr.tblUserRoles; DELETE FROM EmployeeMaster; DELETE FROM PositionToDepartments")
        Exec("INSERT INTO EmployeeMaster (EmployeeNo, EmployeeName, PositionID) VALUES (1, 'A', 10), (2, 'B', 11), (3, 'C', 10)")
        Exec("INSERT INTO PositionToDepartments (PositionID, DepartmentID) VALUES (10, 300), (11, 301)")
        Exec("INSERT INTO appmgr.tblUserRoles (EmployeeID, RoleName) VALUES (1, 'QC'), (2, 'QC'), (3, 'SALES')")
        ' The role name matches regardless of case. Employee 3 holds only SALES, and each employee
        ' is expected once.
        Assert.Equal({1, 2}, CommonDAL.GetEmployeesInRole("qc").OrderBy(Function(i) i))
        ' Employee 2 has position 11, which maps to department 301.
        Assert.Equal(301, CommonDAL.GetUserDepartment(2))
    End Sub

    <Fact>
    Public Sub DefaultWarehouseAndCurrencyRate()
        Exec("DELETE FROM WHEmplInCharge; DELETE FROM WarehouseMaster; DELETE FROM CurrencyRates")
        Exec("INSERT INTO WarehouseMaster (WarehouseMasterID, WarehouseName) VALUES (1, 'Main'), (2, 'Second')")
        Exec("INSERT INTO WHEmplInCharge (WHMasterID, EmployeeID, IsDefault) VALUES (1, 7, 0), (2, 7, 1), (1, 8, 0)")
        ' Employee 7 has two warehouses, and the one flagged IsDefault wins. Employee 8's single
        ' warehouse is used although it is unflagged, and an unknown employee gives 0.
        Assert.Equal(2, CommonDAL.GetDefaultWarehouse(7))
        Assert.Equal(1, CommonDAL.GetDefaultWarehouse(8))
        Assert.Equal(0, CommonDAL.GetDefaultWarehouse(9))
        Assert.Equal("Second", CommonDAL.GetWarehouseName(2))
        Exec("INSERT INTO CurrencyRates (CurrencyID, Date, Rate) VALUES ('EUR', '2024-01-01', 1.95), ('EUR', '2024-02-01', 1.96)")
        ' The rate is the latest one dated on or before the given day. 31 Jan falls under the 1
        ' Jan rate, and "eur" matches 'EUR'.
        Assert.Equal(1.95, CommonDAL.GetCurrencyRate("eur", New Date(2024, 1, 31)))
        Assert.Equal(1.96, CommonDAL.GetCurrencyRate("EUR", New Date(2024, 2, 1)))
    End Sub

    <Fact>
    Public Sub PriceTakesTheTierOfTheQuantityAndFallsBackToTheComponentsCodes()
        Exec("DELETE FROM PriceList2Component; DELETE FROM ComponentAttr; DELETE FROM Component")
        Exec("INSERT INTO PriceList2Component (PriceListID, ComponentID, Price, MinQty, StartDate, EndDate) VALUES " &
             "(1, 'P1', 10, 0, NULL, NULL), (1, 'P1', 8, 100, NULL, NULL), (1, 'P1', 7, 100, '2030-01-01', NULL), (1, 'CLS', 3, NULL, NULL, NULL)")
        Exec("INSERT INTO Component (ID, Code) VALUES ('P1', NULL), ('P2', 'CLS')")
        ' A quantity of 50 reaches only the MinQty 0 tier, so the price is 10.
        Assert.Equal(10D, CommonDAL.FindComponentPrice_Simple(1, "P1", 50, New Date(2024, 5, 1)))
        ' A quantity of 150 reaches the MinQty 100 tier, giving 8. The price of 7 for that tier
        ' only starts in 2030, so on the query date it does not apply.
        Assert.Equal(8D, CommonDAL.FindComponentPrice_Simple(1, "P1", 150, New Date(2024, 5, 1)))
        ' P2 has no price rows of its own. The search falls back to its Code 'CLS', whose row has
        ' a NULL MinQty and a price of 3.
        Assert.Equal(3D, CommonDAL.FindComponentPrice_Simple(1, "P2", 1, New Date(2024, 5, 1)))
        ' Price list 2 has no rows, so the result is 0.
        Assert.Equal(0D, CommonDAL.FindComponentPrice_Simple(2, "P1", 1, New Date(2024, 5, 1)))
    End Sub

    <Fact>
    Public Sub SupplierInvoiceReceivedStatusFollowsTheReceivedQuantities()
        Exec("DELETE FROM ReceiptToRelease; DELETE FROM SupplierInvoiceDetail; DELETE FROM SupplierInvoiceMaster")
        Exec("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, ReceivedStatus) VALUES (1, 'OPEN')")
        Exec("INSERT INTO SupplierInvoiceDetail (SupplierInvoiceDetailID, SupplierInvoiceID, Qty, Status) VALUES (11, 1, 10, 'OPEN'), (12, 1, 5, 'CLOSEUSR')")
        Exec("INSERT INTO ReceiptToRelease (ReceiptToReleaseID, SupplierInvoiceDetailID, Qty) VALUES (1, 11, 4), (2, 11, 6)")
        ' Detail 11 ordered 10 and received 4+6=10, so it closes. Detail 12 keeps its 'CLOSEUSR',
        ' and with nothing left open the header closes.
        CommonDAL.UpdateSIRecvStatus(1)
        Assert.Equal("CLOSE", db.Sql.ExecuteScalar("SELECT Status FROM SupplierInvoiceDetail WHERE SupplierInvoiceDetailID=11"))
        Assert.Equal("CLOSEUSR", db.Sql.ExecuteScalar("SELECT Status FROM SupplierInvoiceDetail WHERE SupplierInvoiceDetailID=12"))
        Assert.Equal("CLOSE", db.Sql.ExecuteScalar("SELECT ReceivedStatus FROM SupplierInvoiceMaster"))
        Exec("DELETE FROM ReceiptToRelease WHERE ReceiptToReleaseID=2")
        ' Once receipt 2 is gone, only 4 of 10 has been received, so the header returns to 'OPEN'.
        CommonDAL.UpdateSIRecvStatus(1)
        Assert.Equal("OPEN", db.Sql.ExecuteScalar("SELECT ReceivedStatus FROM SupplierInvoiceMaster"))
    End Sub

    <Fact>
    Public Sub WeightsWorkingDaysAndWildcards()
        ' Each value is divided by the sum 2+3+5=10, which gives 0.2, 0.3 and 0.5. When the sum is
        ' zero, the expected result is a single 0.
        Assert.Equal(New ArrayList From {0.2, 0.3, 0.5}, CommonDAL.GetWeights(2, 3, 5))
        Assert.Equal(New ArrayList From {0}, CommonDAL.GetWeights(0, 0))
        ' 10 May 2024 is a Friday, so one working day later is Monday the 13th. From Thursday the
        ' 9th, four working days are 10, 13, 14 and 15.
        Assert.Equal(New Date(2024, 5, 13), CommonDAL.AddWorkingDays(New Date(2024, 5, 10), 1))
        Assert.Equal(New Date(2024, 5, 15), CommonDAL.AddWorkingDays(New Date(2024, 5, 9), 4))
        ' Without a wildcard, a trailing % is added. A * becomes % and a ? becomes _, and when a
        ' wildcard is present no % is appended.
        Assert.Equal("AB%", CommonDAL.ProcessWildChars("AB"))
        Assert.Equal("A%B_", CommonDAL.ProcessWildChars("A*B?"))
    End Sub
    <Fact>
    Public Sub ComponentTreeQuantitiesAddUpOverEveryPath()
        Exec("DELETE FROM ComponentStructure; DELETE FROM Component")
        Exec("INSERT INTO Component (ID, Name) VALUES ('A', 'a'), ('B', 'b'), ('C', 'c')")
        Exec("INSERT INTO ComponentStructure (ID, ParentID, ChildID, Quantity) VALUES (1, 'A', 'B', 2), (2, 'A', 'C', 1), (3, 'B', 'C', 3)")
        ' Quantities multiply along each path and add up across paths. A=10 and B=2×10=20. C gets
        ' 1×10 directly plus 3×20 through B, so 70.
        Dim dt = CommonDAL.GetCompTreeWithQty("A", 10)
        Assert.Equal({"A:10", "B:20", "C:70"}, dt.Rows.Cast(Of DataRow).OrderBy(Function(r) r("ID")).Select(Function(r) r("ID") & ":" & CommonRes.GetDbl(r("QtyRequired"))))
    End Sub

    <Fact>
    Public Sub InstrumentAmortizationCountsEveryPieceOfTheTimeCardsInThePeriod()
        Exec("DELETE FROM TimeCard; DELETE FROM OperationDetailToInst")
        Exec("INSERT INTO OperationDetailToInst (OperationDetailID, InstrumentID, Amortization) VALUES (1, 'I1', 0.2), (2, 'I2', 5)")
        Exec("INSERT INTO TimeCard (ID, OperationDetailID, GoodQty, ScrapQty, SetupQty, EndTime) VALUES " &
             "(1, 1, 50, 3, 2, '2024-03-05 14:00'), (2, 1, 10, NULL, NULL, '2024-04-01 08:00'), (3, 2, 100, 0, 0, '2024-03-05 10:00')")
        ' Only I1's cards ending in March count. Card 1 has 50 good, 3 scrap and 2 setup pieces,
        ' so 55×0.2=11. Card 2 ends in April and card 3 belongs to I2.
        Assert.Equal(11.0, CommonDAL.GetInstAmortization("I1", New Date(2024, 3, 1), New Date(2024, 3, 31)), 6)
    End Sub

    <Fact>
    Public Sub ACloneOfASalesOrderIsANewOpenOrderWithRenumberedLines()
        Exec("DELETE FROM SalesOrderRelease; DELETE FROM SalesOrderDetail; DELETE FROM SalesOrderHeader")
        Exec("INSERT INTO SalesOrderHeader (SalesOrderHeaderID, OrderStatus, MasterSystemID) VALUES (40, 'CLOSE', 'X1')")
        Exec("INSERT INTO SalesOrderDetail (SalesOrderDetailID, SalesOrderHeaderID, ComponentID, Status) VALUES ('40-001', 40, 'P1', 'CLOSE')")
        Exec("INSERT INTO SalesOrderRelease (SalesOrderReleaseID, SalesOrderDetailID, ReleaseQty, ManufactStatus) VALUES ('40-001-01', '40-001', 5, 'S'), ('40-001-02', '40-001', 7, 'S')")
        ' The clone is a new header with status 'OPEN' and MasterSystemID cleared. Release IDs are
        ' rebuilt on the new header ID, quantities are kept, and ManufactStatus goes from 'S' to
        ' 'M'.
        Dim id = CommonDAL.CloneSalesOrder(40)
        Assert.NotEqual(40, id)
        Dim head = db.Sql.LoadDataTable("SELECT * FROM SalesOrderHeader WHERE SalesOrderHeaderID=@PARAM0", False, id).Rows(0)
        Assert.Equal("OPEN", head("OrderStatus"))
        Assert.True(head.IsNull("MasterSystemID"))
        Dim rels = db.Sql.LoadDataTable("SELECT r.SalesOrderReleaseID, r.ReleaseQty, r.ManufactStatus FROM SalesOrderRelease r JOIN SalesOrderDetail d ON d.SalesOrderDetailID=r.SalesOrderDetailID WHERE d.SalesOrderHeaderID=@PARAM0 ORDER BY 1", False, id)
        Assert.Equal({id & "-001-01:5:M", id & "-001-02:7:M"}, rels.Rows.Cast(Of DataRow).Select(Function(r) r(0) & ":" & CInt(r(1)) & ":" & r(2)))
    End Sub

    <Fact>
    Public Sub AnOperationHasOneInspectionHeaderAndItsTopRunsCount()
        Exec("DELETE FROM FinalInspectionRun; DELETE FROM FinalInspectionHeader")
        ' Calling it a second time for operation 70 returns the same header instead of creating
        ' another.
        Dim h = CommonDAL.CreateFinalInspectionHeader(70)
        Assert.True(h > 0)
        Assert.Equal(h, CommonDAL.CreateFinalInspectionHeader(70))
        ' Run 1 (ParentID NULL) and run 2 (ParentID 0) are top-level runs, while run 3 hangs under
        ' run 1.
        Exec("INSERT INTO FinalInspectionRun (ID, FinalInspectionHeaderID, RunNo, GoodQty, ParentID) VALUES (1, @PARAM0, 1, 8, NULL), (2, @PARAM0, 2, 5, 0), (3, @PARAM0, 3, 2, 1)", h)
        ' The highest run number includes the child run 3.
        Assert.Equal(3, CommonDAL.GetMaxFinalInspectionRunNo(70))
        ' Good quantity adds only the top-level runs: 8+5=13. Child run 3's 2 pieces are not
        ' counted.
        Assert.Equal(13, CommonDAL.GetOperationGoodQty(70))
        ' Operation 71 has no header or runs, so all its counts are 0.
        Assert.Equal(0, CommonDAL.GetMaxFinalInspectionRunNo(71))
        Assert.Equal({0, 0}, {CommonDAL.GetOperationScrapQty(71), CommonDAL.GetOperationRejectQty(71)})
    End Sub

    <Fact>
    Public Sub SubWorkcentersAreTheDepartmentsGroupsWithinThePrimeGroup()
        Exec("DELETE FROM WorkUnit2Group; DELETE FROM WorkUnitGroups")
        Exec("INSERT INTO WorkUnitGroups (ID, DepartmentID) VALUES (1, 10), (2, 10), (3, 10), (4, 20)")
        Exec("INSERT INTO WorkUnit2Group (GroupID, WorkUnitsID) VALUES (1, 100), (1, 101), (2, 101), (3, 101), (3, 102), (4, 100)")
        ' Group 1 holds units 100 and 101. Group 2 (unit 101 only, same department 10) lies wholly
        ' within it. Group 3 also has 102, and group 4 belongs to department 20.
        Assert.Equal({"2"}, CommonDAL.GetSubWorkcenters("1"))
        Assert.False(CommonDAL.ContainsWorkcenter("1", "4"))
        Assert.False(CommonDAL.ContainsWorkcenter("1", "9"))
    End Sub
    <Fact>
    Public Sub AYearPeriodIsClosedUpToTheFirstCompanysClosedPeriod()
        Exec("DELETE FROM Company")
        Exec("INSERT INTO Company (CompanyID, ClosedPeriod) VALUES (1, '2024-03-31'), (2, '2024-06-30')")
        ' Company 1 is closed up to 31 March. That date is closed, yet 1 April is open although
        ' company 2 is closed to 30 June.
        Assert.True(CompanyAccInfo.IsYPClosed(db.Sql, New Date(2024, 3, 31)))
        Assert.False(CompanyAccInfo.IsYPClosed(db.Sql, New Date(2024, 4, 1)))
        ' This call reads only company 2's own closed period.
        Assert.Equal(New Date(2024, 6, 30), CompanyAccInfo.ClosedPeriod(db.Sql, 2))
    End Sub

    <Fact>
    Public Sub AJournalIsSavedBalancedOnExistingAccountsAndNumbered()
        Dim year = CommonRes.GetServerDatePart().Year
        Exec("DELETE FROM GLJournalDetailAttr; DELETE FROM GLJournalDetail; DELETE FROM GLJournalHeader; DELETE FROM AccountMaster")
        ' All three accounts exist for the current year, which the save checks against. Header
        ' 900's OrderNum 41 sets the next number.
        Exec("INSERT INTO AccountMaster (AccountKey, Year, CompanyCode) VALUES ('411', @PARAM0, 1), ('702', @PARAM0, 1), ('453', @PARAM0, 1)", year)
        Exec("INSERT INTO GLJournalHeader (ID, OrderNum) VALUES (900, 41)")
        Dim jh As New JournalHeader("Invoice", "77", CommonRes.GetServerDatePart(), "sale")
        jh.AddDetail(AccountHelper.DebitStr, "411", 120, 0)
        jh.AddDetail(AccountHelper.CreditStr, "702", 100, 0)
        jh.AddDetail(AccountHelper.CreditStr, "453", 20, 0)
        jh.Save()
        Dim head = db.Sql.LoadDataTable("SELECT * FROM GLJournalHeader WHERE ReferenceID='77'", False).Rows(0)
        ' The new journal takes the next order number after the highest one, 41+1=42.
        Assert.Equal(42, CInt(head("OrderNum")))
        Assert.Equal("Invoice", head("JournalCode"))
        Dim lines = db.Sql.LoadDataTable("SELECT AccountKey, DebitAmount, CreditAmount FROM GLJournalDetail WHERE GLJournalHeaderID=@PARAM0 ORDER BY SortOrder", False, head("ID"))
        ' The lines keep the order they were added in. Debit amounts fill DebitAmount and credit
        ' amounts fill CreditAmount, with 0 on the other side.
        Assert.Equal({"411:120:0", "702:0:100", "453:0:20"}, lines.Rows.Cast(Of DataRow).Select(Function(r) r(0) & ":" & CommonRes.GetDbl(r(1)) & ":" & CommonRes.GetDbl(r(2))))

        Dim unbalanced As New JournalHeader("Invoice", "78", CommonRes.GetServerDatePart())
        unbalanced.AddDetail(AccountHelper.DebitStr, "411", 120, 0)
        unbalanced.AddDetail(AccountHelper.CreditStr, "702", 100, 0)
        ' Debit 120 against credit 100 does not balance, so saving throws.
        Assert.ThrowsAny(Of Exception)(Sub() unbalanced.Save())
        Dim missing As New JournalHeader("Invoice", "79", CommonRes.GetServerDatePart())
        missing.AddDetail(AccountHelper.DebitStr, "411", 10, 0)
        missing.AddDetail(AccountHelper.CreditStr, "999", 10, 0)
        ' Account 999 is not in AccountMaster, so saving throws even though the entry balances.
        Assert.ThrowsAny(Of Exception)(Sub() missing.Save())
        ' Neither failed save leaves a header behind.
        Assert.Equal(0L, CLng(db.Sql.ExecuteScalar("SELECT count(*) FROM GLJournalHeader WHERE ReferenceID IN ('78', '79')")))
    End Sub

    <Fact>
    Public Sub ADistributionAccountSplitsByCategoryAndThroughItsParent()
        Exec("DELETE FROM GLJournalDetail; DELETE FROM GLJournalHeader; DELETE FROM AccountMaster")
        Exec("INSERT INTO AccountMaster (AccountKey, Year, Property1, CompanyCode) VALUES ('602-1', 2024, '23011', 1), ('602-3', 2024, '23013', 1), ('602-5', 2024, '23015', 1)")
        Exec("INSERT INTO GLJournalHeader (ID, Date, CompanyCode) VALUES (1, '2024-03-10', 1), (2, '2024-03-11', 1), (3, '2024-03-12', 1), (4, '2024-05-01', 1)")
        Exec("INSERT INTO GLJournalDetail (ID, GLJournalHeaderID, AccountKey, DebitAmount, CreditAmount) VALUES " &
             "(1, 1, '6110-99-01', 800, 0), (2, 1, '602-1', 0, 400), (3, 1, '602-3', 0, 400), " &
             "(4, 2, '6110-99-01', 200, 0), (5, 2, '6110-99-02', 0, 200), " &
             "(6, 3, '6110-99-02', 100, 0), (7, 3, '602-5', 0, 100), " &
             "(8, 4, '6110-99-01', 500, 0), (9, 4, '602-1', 0, 500)")
        ' In March, account -01 pays 800 to the 602 accounts and 200 to -02, out of 1000 in all.
        ' Property1 gives each 602 account's category. The May entry falls outside the period.
        Dim info As New DistribCostInfo("6110-99-01", New Date(2024, 3, 1), New Date(2024, 3, 31))
        Assert.Equal("6110-99-02", info.ParentDistribCost.DistribAccKey)
        ' 400/1000 goes to the 23011 category through 602-1. Likewise 400/1000 goes to 23013.
        Assert.Equal(0.4, info.Cost23011Pct, 6)
        Assert.Equal(0.4, info.Cost23013Pct, 6)
        ' The 200 moved to parent -02 is split by the parent's own entries, and those go entirely
        ' to 602-5 (23015). That gives 200/1000=0.2.
        Assert.Equal(0.2, info.Cost23015Pct, 6)
        Assert.Equal(0.0, info.Cost23020Pct, 6)
    End Sub

    <Fact>
    Public Sub AlrenorAdjustmentTypeComesFromTheCodeTheProductAttributeOrThePeaGroup()
        Exec("DELETE FROM ComponentEntityGroups; DELETE FROM ComponentAttr; DELETE FROM Component; DELETE FROM ComponentFolder; DELETE FROM ProductCategory")
        Exec("INSERT INTO ProductCategory (ID, Code) VALUES (1, 'COMP')")
        Exec("INSERT INTO ComponentFolder (ID, ParentID, ProductCategoryID) VALUES (1, NULL, 1), (2, 1, NULL)")
        Exec("INSERT INTO Component (ID, FolderID) VALUES ('J1', 2), ('J2', NULL), ('J3', 2)")
        Exec("INSERT INTO ComponentAttr (ComponentID, AttrID, Value) VALUES ('J1', 'LC_PRODUCT', '061'), ('J2', 'LC_PRODUCT', '061')")
        Exec("INSERT INTO ComponentEntityGroups (ComponentID, EntityGroupType, EntityGroupID, IsProposed) VALUES ('J3', 'PEA_CAT', 12, 0)")
        ' "20PKF" is not in Component, so here the type comes from the code alone.
        Assert.Equal("CHP", CostAdjust.GetComponentAlrenorAdjustemntType("20PKF"))
        ' J1 has LC_PRODUCT '061', and its folder 2 inherits the 'COMP' category from parent
        ' folder 1.
        Assert.Equal("JAP", CostAdjust.GetComponentAlrenorAdjustemntType("J1"))
        ' J2 has the same attribute but no folder, so no category is found and the result is "0".
        Assert.Equal("0", CostAdjust.GetComponentAlrenorAdjustemntType("J2"))
        ' J3 has no attribute but belongs to the non-proposed PEA_CAT group 12.
        Assert.Equal("J1", CostAdjust.GetComponentAlrenorAdjustemntType("J3"))
        Dim adj As New CostAdjust("JAP", 2.1, 1)
        adj.MaterialCost("10350001") = 2.5
        adj.MaterialCostFixed("10350001") = 2.1
        ' The adjustment for a key is its material cost minus its fixed cost: 2.5-2.1=0.4.
        Assert.Equal(0.4, adj("10350001"), 6)
        Dim unset As New CostAdjust("JAP", 0, 1)
        ' A key that was never set gives 0.
        Assert.Equal(0.0, unset("10350001"))
    End Sub

    <Fact>
    Public Sub AnInvoicesDocumentGraphReachesItsCashSalesAndTheirRequestsOnce()
        Exec("DELETE FROM WarehouseRequestHeader; DELETE FROM CashSales")
        Exec("INSERT INTO CashSales (ID, InvoiceID) VALUES (31, 5), (32, 5), (33, 6)")
        Exec("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, CashSalesID) VALUES (51, 31), (52, 31), (54, 32)")
        Dim graph As New DocumentGraph()
        ' Building the invoice loads its linked documents into the shared graph. Those are cash
        ' sales 31 and 32; 33 belongs to invoice 6.
        Dim invoice As New Document("5", DocumentType.Invoice, graph)
        Assert.Equal({"31", "32"}, invoice.Documents.Select(Function(d) d.ID).OrderBy(Function(i) i))
        Dim cash = graph.FindDocument("31", DocumentType.CashSale)
        ' Cash sale 31 reaches its own warehouse requests, 51 and 52. Request 54 belongs to 32.
        Assert.Equal({"51", "52"}, cash.Documents.Where(Function(d) d.DocumentType = DocumentType.WarehouseRequest).Select(Function(d) d.ID))
        ' The back-link points to the very same invoice object, not to a copy.
        Assert.Same(invoice, cash.Documents.Single(Function(d) d.DocumentType = DocumentType.Invoice))
        ' Cash sale 33 was never reached from invoice 5, so the graph does not hold it.
        Assert.Null(graph.FindDocument("33", DocumentType.CashSale))
        ' A document's own search goes through the back-links without going round in circles.
        Assert.Equal("32", invoice.FindDocument("54", DocumentType.WarehouseRequest).ParentDocument.ID)
        ' Searching from the invoice and from a cash sale must reach one and the same request
        ' object.
        Assert.Same(invoice.FindDocument("54", DocumentType.WarehouseRequest), cash.FindDocument("54", DocumentType.WarehouseRequest))
        Assert.Null(invoice.FindDocument("33", DocumentType.CashSale))
    End Sub

    <Fact>
    Public Sub DimensionSetsAreEqualWhateverTheirOrderAndCase()
        Dim a As New Dictionary(Of String, String) From {{"AD_UNIT", "u1"}, {"AD_TC", "x"}}
        Dim b As New Dictionary(Of String, String) From {{"AD_TC", "X"}, {"AD_UNIT", "U1"}}
        Dim c As New Dictionary(Of String, String) From {{"AD_UNIT", "u1"}}
        Dim cmp As New DimensionComparer()
        ' Values are compared without regard to case, and the order of entries does not matter, so
        ' a and b count as one.
        Assert.Equal(1, {a, b}.Distinct(cmp).Count())
        ' A set with fewer keys is not equal.
        Assert.Equal(2, {a, c}.Distinct(cmp).Count())
        ' Two sets with the same number of entries still differ when one key differs.
        Assert.False(cmp.Equals(a, New Dictionary(Of String, String) From {{"AD_UNIT", "u1"}, {"AD_PROJECT", "x"}}))
    End Sub
End Class
