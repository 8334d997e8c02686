Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon

Partial Public Class TelrariaTests

    ''' <summary>Answers every message box the job shows on this thread with the given button.</summary>
    Private Shared Function Answering(result As DialogResult) As IDisposable
        ' A WinForms timer ticks through this thread's message loop, which a modal dialog keeps
        ' running, so the handler can close the dialog while the job waits on it.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               ' ToList takes a snapshot first, because setting DialogResult
                               ' closes the form and changes Application.OpenForms during the
                               ' loop.
                               For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList()
                                   f.DialogResult = result
                               Next
                           End Sub
        t.Start()
        ' The timer is the IDisposable that is returned; disposing it at the end of a Using block
        ' stops the answering.
        Return t
    End Function

    ''' <summary>Grid rows as the host hands them to an action: every row selected.</summary>
    Private Function Grid(sql As String) As ActionData
        Return New ActionData(db.Sql.LoadDataTable(sql, False).DefaultView)
    End Function

    Private Sub Setting(name As String, value As String)
        ' Deleting before inserting keeps a single row per setting name.
        db.Sql.ExecuteNonQuery("DELETE FROM Settings WHERE Name = @PARAM0; INSERT INTO Settings (Name, Value) VALUES (@PARAM0, @PARAM1)", name, value)
        ' GlobalSettings is cleared after the write, so whatever it held from before is dropped.
        CommonRes.GlobalSettings = Nothing
    End Sub

    ' ---- A. Entity groups

    Private Sub EntityGroups()
        db.Sql.ExecuteNonQuery("DELETE FROM exact.ComponentEntityGroups; DELETE FROM exact.EntityGroup; DELETE FROM exact.EntityGroupType")
        ' Type 1 is marked unique and type 2 is not.
        db.Sql.ExecuteNonQuery("INSERT INTO exact.EntityGroupType (ID, IsUnique) VALUES (1, 1), (2, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO exact.EntityGroup (ID, Type, Code, Name, Status) VALUES (1, '1', 'A', 'Frames', 'ACTIVE'), (2, '1', 'B', 'Wheels', 'ACTIVE'), (3, '2', 'T', 'Red', 'ACTIVE')")
        ' P1 is proposed for groups 1 and 2 of type 1 and accepted (IsProposed 0) in group 1 of
        ' type 1 and group 3 of type 2; P2 is only proposed for group 1.
        db.Sql.ExecuteNonQuery("INSERT INTO exact.ComponentEntityGroups (ComponentID, EntityGroupType, EntityGroupID, IsProposed) VALUES ('P1', '1', 1, 1), ('P1', '1', 2, 1), ('P2', '1', 1, 1), ('P1', '1', 1, 0), ('P1', '2', 3, 0)")
    End Sub

    <Fact>
    Public Sub ValidateEntityGroupsCountsTheComponentsInSeveralGroupsOfAUniqueType()
        EntityGroups()
        ' With True, P1 counts because it is in both groups 1 and 2 of unique type 1, giving 1.
        Assert.Equal(1, TelrariaCommon.ValidateEntityGroups("1", True))
        ' With False, P1 is accepted in only one group of type 1, giving 0.
        Assert.Equal(0, TelrariaCommon.ValidateEntityGroups("1", False))
        ' Type 2 is not unique, so -1 comes back instead of a count.
        Assert.Equal(-1, TelrariaCommon.ValidateEntityGroups("2", False))
    End Sub

    <Fact>
    Public Sub ComponentEntityGroupsListsTheAcceptedGroupsOfAComponent()
        EntityGroups()
        Dim all = EntityGroupHelper.ComponentEntityGroups(db.Sql, "P1", "", Nothing)
        ' With an empty type and Nothing, only the accepted rows are listed: groups 1 and 3, each
        ' with its type, code and name.
        Assert.Equal("1 1 A Frames, 3 2 T Red", String.Join(", ", all.OrderBy(Function(g) g.EntityGroupID).Select(Function(g) $"{g.EntityGroupID} {g.EntityGroupType} {g.EntityGroupCode} {g.EntityGroupName}")))
        ' With type 1 and True, the proposed rows give groups 1 and 2.
        Assert.Equal({1, 2}, EntityGroupHelper.ComponentEntityGroups(db.Sql, "P1", "1", True).Select(Function(g) g.EntityGroupID).OrderBy(Function(i) i))
    End Sub

    ' ---- B. Payments

    <Fact>
    Public Sub ManageSupplPaymentsKeepsOneAutomaticCashPaymentPerInvoice()
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierPayDetl; DELETE FROM SupplierPay; DELETE FROM SupplierInvoiceDetail; DELETE FROM SupplierInvoiceMaster; DELETE FROM Currency")
        db.Sql.ExecuteNonQuery("INSERT INTO Currency (ID, CashAccountKey) VALUES ('BGN', '501')")
        ' Invoice 33 totals 120 (100 plus VAT of 20) in BGN, whose cash account is 501.
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, TermsCode, InvoiceType, InvoiceDate, SupplierID, CurrencyID, CompanyID, InvoiceAmt, VATAmt, InvAmtPlusDisc, PaymentStatus) VALUES (33, 'КК', 'I', @PARAM0, 9, 'BGN', 1, 100, 20, 120, 'OPEN')", Day)
        Dim ds = Doc("Purchasing", "SupplierInvoice", 33)
        ds.Tables("SupplierInvoiceMaster").Columns("VATAmt").ColumnName = "VatAmt"
        TelrariaCommon.ManageSupplPayments(ds)
        ' A second call must not add a second payment.
        TelrariaCommon.ManageSupplPayments(ds)
        Dim pays = db.Sql.LoadDataTable("SELECT p.PaymentType, p.Origin, p.SupplierID, d.Amount FROM SupplierPay p JOIN SupplierPayDetl d ON d.SupplierPayID = p.SupplierPayID", False)
        ' One automatic (origin A) cash payment to supplier 9 covers the whole 120.
        Assert.Equal("cash A 9 120", String.Join(";", pays.Rows.Cast(Of DataRow).Select(Function(r) $"{r(0)} {r(1)} {r(2)} {CDec(r(3)):0.##}")))
        ' The full payment closes the invoice.
        Assert.Equal("CLOSE", db.Sql.ExecuteScalar("SELECT PaymentStatus FROM SupplierInvoiceMaster"))
        ' Terms that are no longer paid in cash remove the automatic payment.
        ds.Tables("SupplierInvoiceMaster").Rows(0)("TermsCode") = "БАНКА"
        TelrariaCommon.ManageSupplPayments(ds)
        ' The automatic payment is deleted and the invoice reopens.
        Assert.Equal(0, CInt(db.Sql.ExecuteScalar("SELECT COUNT(*) FROM SupplierPay")))
        Assert.Equal("OPEN", db.Sql.ExecuteScalar("SELECT PaymentStatus FROM SupplierInvoiceMaster"))
    End Sub

    <Fact>
    Public Sub CreatePaymentFromInvoiceRecordsAnAutomaticPosPayment()
        db.Sql.ExecuteNonQuery("DELETE FROM CustomerPayDetl; DELETE FROM CustomerPay; DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster")
        ' Invoice 504 is 50 plus VAT of 10, for partner 7 on bank account 3.
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, InvoiceType, InvoiceDate, TermsCode, PartnersID, CurrencyID, CompanyID, BankAccountID, InvoiceAmt, VATAmt, PaymentStatus) VALUES (504, 'I', @PARAM0, 'ПОС', 7, 'BGN', 1, 3, 50, 10, 'OPEN')", Day)
        ' The caller supplies the amount of 60, and the returned DataSet carries the new payment's
        ' id.
        Dim pay = TelrariaCommon.CreatePaymentFromInvoice(Doc("OrderProcessing", "Invoice", 504), 60, Nothing)
        Dim id = pay.SafeGet("CustomerPay", "CustomerPayID")
        Dim row = db.Sql.LoadDataTable("SELECT p.PaymentType, p.PaymentDate, p.CustomerID, p.Origin, p.BankAccountID, d.InvoiceID, d.DocType, d.Amount FROM CustomerPay p JOIN CustomerPayDetl d ON d.CustomerPayID = p.CustomerPayID WHERE p.CustomerPayID = @PARAM0", False, id).Rows(0)
        ' The expected values are type POS, the invoice date, customer 7 from PartnersID, origin
        ' A, no bank account despite the invoice's 3, and one detail of 60 for invoice 504 of type
        ' I. Decimals are formatted with 0.##, so 60.00 reads as 60.
        Assert.Equal({"POS", Day.ToString(), "7", "A", "", "504", "I", "60"}, row.ItemArray.Select(Function(x) If(TypeOf x Is Decimal, CDec(x).ToString("0.##"), x.ToString())).ToArray())
        ' Paying the full 60 closes the invoice.
        Assert.Equal("CLOSE", db.Sql.ExecuteScalar("SELECT PaymentStatus FROM InvoiceMaster WHERE InvoiceID = 504"))
    End Sub

    ' ---- E. VAT return

    <Fact>
    Public Sub DDSReportSumsTheMonthsVatJournals()
        db.Sql.ExecuteNonQuery("DELETE FROM InvoiceMaster; DELETE FROM SupplierInvoiceMaster")
        ' Invoices 1 and 2 count (Rejected is 0 or NULL); invoice 3 is rejected, and invoice 4
        ' lies in the month before.
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, InvoiceDate, TaxBase, VATAmount, Rejected) VALUES (1, @PARAM0, 100, 20, 0), (2, @PARAM0, 50, 10, NULL), (3, @PARAM0, 70, 14, 1), (4, @PARAM1, 999, 99, 0)", Day, Day.AddMonths(-1))
        ' There are two purchase invoices, each with a base of 10 and VAT of 2.004.
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, InvoiceDate, TaxBase, VATAmt) VALUES (1, @PARAM0, 10, 2.004), (2, @PARAM0, 10, 2.004)", Day)
        ' The report date is three days later in the same month as the rows.
        Dim r = TelrariaCommon.DDSReport(Day.AddDays(3))
        ' The sales base is 100 + 50 = 150.
        Assert.Equal(150.0, r("F01"))
        ' The sales VAT is 20 + 10 = 30.
        Assert.Equal(30.0, r("F20"))
        Assert.Equal(0.0, r("F12"))
        ' The purchase base is 10 + 10 = 20.
        Assert.Equal(20.0, r("F31"))
        ' The purchase VAT of 2.004 + 2.004 comes out as 4.0, not 4.008.
        Assert.Equal(4.0, r("F41"))
    End Sub

    ' ---- C. Sales documents

    <Fact>
    Public Sub UpdateCashSalesStatusClosesAPaidSale()
        db.Sql.ExecuteNonQuery("DELETE FROM CashSales; DELETE FROM CustomerPayDetl")
        db.Sql.ExecuteNonQuery("INSERT INTO CashSales (ID, Type, Status, Amount) VALUES (1, 'SALE', 'OPEN', 50), (2, 'SALE', 'OPEN', 50)")
        ' Sale 1 is paid 49.995 of 50, and sale 2 only 20.
        db.Sql.ExecuteNonQuery("INSERT INTO CustomerPayDetl (CashSalesID, Amount) VALUES (1, 49.995), (2, 20)")
        TelrariaCommon.UpdateCashSalesStatus(1)
        TelrariaCommon.UpdateCashSalesStatus(2)
        ' A shortfall of 0.005 still closes sale 1, while sale 2 stays open.
        Assert.Equal("CLOSE OPEN", String.Join(" ", db.Sql.LoadDataTable("SELECT Status FROM CashSales ORDER BY ID", False).Rows.Cast(Of DataRow).Select(Function(x) x(0))))
    End Sub

    ' ---- I. Master data

    <Fact>
    Public Sub AddToManPriceListAddsThePricedProductsMissingFromTheList()
        ' Price list 5 is the list the method fills.
        Setting("ManPriceList", "5")
        db.Sql.ExecuteNonQuery("DELETE FROM PriceList2Component; DELETE FROM PriceListFolders")
        ' Folder 40 is the list's root and folder 41 is a subfolder.
        db.Sql.ExecuteNonQuery("INSERT INTO PriceListFolders (ID, ParentID, PriceListID) VALUES (40, NULL, 5), (41, 40, 5)")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceList2Component (PriceListID, ComponentID, Price) VALUES (5, 'P1', 3)")
        ' P1 is already on the list, P2 is new with a price of 8 and DM, DL and VPC of 2, 3 and 4,
        ' and P3 has a zero price.
        Dim grid = Me.Grid("SELECT * FROM (VALUES ('P1', 9.0, 1.0, 1.0, 1.0), ('P2', 8.0, 2.0, 3.0, 4.0), ('P3', 0.0, 0.0, 0.0, 0.0)) v(EntityID, PriceListUnitPrice, DM, DL, VPC)")
        Using Answering(DialogResult.Yes)
            TelrariaCommon.AddToManPriceList(grid)
        End Using
        Dim rows = db.Sql.LoadDataTable("SELECT ComponentID, FolderID, Price, DL FROM PriceList2Component ORDER BY ComponentID", False)
        ' P1 keeps its price of 3 and gets no folder; P2 is added in root folder 40 at 8 with DL
        ' 3; P3 is not added. Null columns are dropped before the values are joined.
        Assert.Equal("P1 3, P2 40 8 3", String.Join(", ", rows.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray.Where(Function(x) Not IsDBNull(x)).Select(Function(x) If(TypeOf x Is Decimal, CDec(x).ToString("0.##"), CStr(x)))))))
    End Sub

    <Fact>
    Public Sub StopProductsSimpleArchivesTheSelectedProductsAndLogsIt()
        db.Sql.ExecuteNonQuery("DELETE FROM LogChangesInProd; DELETE FROM Component")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Status) VALUES ('P1', '1'), ('P2', '1')")
        ' Only P1 has IsRecordSelected set.
        Dim grid = Me.Grid("SELECT * FROM (VALUES ('P1', 'Comp', 1), ('P2', 'Comp', 0)) v(EntityID, EntityType, IsRecordSelected)")
        Using Answering(DialogResult.Yes)
            Assert.True(TelrariaCommon.StopProductsSimple(grid))
        End Using
        ' P1 moves to status 2 and P2 stays at 1.
        Assert.Equal("2 1", String.Join(" ", db.Sql.LoadDataTable("SELECT Status FROM Component ORDER BY ID", False).Rows.Cast(Of DataRow).Select(Function(x) x(0))))
        ' There is one log row, for P1 with the status Stop.
        Assert.Equal("P1 Stop", String.Join(";", db.Sql.LoadDataTable("SELECT EntityID || ' ' || CurrentStatus FROM LogChangesInProd", False).Rows.Cast(Of DataRow).Select(Function(x) x(0))))
    End Sub

    <Fact>
    Public Sub UpdateObsoleteOpersClosesTheRoutesLeftWithoutActiveOperations()
        db.Sql.ExecuteNonQuery("DELETE FROM RouteDefStructure; DELETE FROM RouteDefToOperDef; DELETE FROM RouteDef; DELETE FROM OperationDef")
        ' Operation 1 belongs to machine group 7, and operation 2 to group 8.
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDef (OperationID, MachineGroupID, Status) VALUES (1, 7, 'A'), (2, 8, 'A')")
        db.Sql.ExecuteNonQuery("INSERT INTO RouteDef (RouteID, Status) VALUES (10, 'A'), (20, 'A')")
        ' Route 10: start -> op 1 -> end; route 20: start -> op 1 or op 2 (two ways) -> end.
        db.Sql.ExecuteNonQuery("INSERT INTO RouteDefToOperDef (ID, RouteDefID, Type, OperDefID) VALUES (100, 10, -1, NULL), (101, 10, 0, 1), (200, 20, -1, NULL), (201, 20, 0, 1), (202, 20, 0, 2)")
        ' Route 10 leads from its start node only to operation 1; route 20 leads to operation 1 or
        ' operation 2.
        db.Sql.ExecuteNonQuery("INSERT INTO RouteDefStructure (RouteID, RouteDefOper1ID, RouteDefOper2ID) VALUES (10, 100, 101), (20, 200, 201), (20, 200, 202)")
        ' Closing group 7 sets operation 1 to C. Route 10 is left with no active operation and
        ' becomes C, while route 20 keeps operation 2 and stays A.
        TelrariaCommon.UpdateObsoleteOpers("7", True)
        ' UNION ALL lists operation 1's status first, then the routes by id.
        Assert.Equal("C C A", String.Join(" ", db.Sql.LoadDataTable("SELECT Status FROM OperationDef WHERE OperationID = 1 UNION ALL SELECT Status FROM (SELECT Status FROM RouteDef ORDER BY RouteID) r", False).Rows.Cast(Of DataRow).Select(Function(x) x(0))))
        TelrariaCommon.UpdateObsoleteOpers("7", False)
        ' Reopening group 7 brings route 10 back to A.
        Assert.Equal("A A", String.Join(" ", db.Sql.LoadDataTable("SELECT Status FROM RouteDef ORDER BY RouteID", False).Rows.Cast(Of DataRow).Select(Function(x) x(0))))
    End Sub

    ' ---- J. Maintenance planning and notifications

    <Fact>
    Public Sub RecreateRepairsReccurentPlansAYearOfWorkingDays()
        db.Sql.ExecuteNonQuery("DELETE FROM RepairsPlanned; DELETE FROM Holidays")
        ' DayOfWeek counts Sunday as 0, so adding 13 minus it always lands on the Saturday of the
        ' next week; from a Wednesday that is 10 days ahead.
        Dim start = Today.AddDays(7 - Today.DayOfWeek + 6)  ' a Saturday
        ' The Monday after that Saturday is a holiday.
        db.Sql.ExecuteNonQuery("INSERT INTO Holidays (HolidayStartDate, HolidayEndDate) VALUES (@PARAM0, @PARAM0)", start.AddDays(2))
        ' There is a completed plan and an open plan, both 30 days later.
        db.Sql.ExecuteNonQuery("INSERT INTO RepairsPlanned (RepairsRecurrentID, PlanStart, Completed) VALUES (3, @PARAM0, 1), (3, @PARAM0, 0)", start.AddDays(30))
        ' One recurrence runs every 91 days from the Saturday, skips non-working days and lasts
        ' one day, for machine 6 and employee 2.
        Dim rec = db.Sql.LoadDataTable("SELECT 3 AS ID, @PARAM0::timestamp AS StartingDate, 91 AS RecurrentDays, 1 AS SkipNonWorkDays, 1 AS DurationDays, 6 AS MachineMasterID, 2 AS EmployeeID, 'oil' AS Notes", False, start)
        Call New TelrariaCommon().RecreateRepairsReccurent(rec.Rows.Cast(Of DataRow).ToList(), New List(Of Integer))
        ' Only open plans are read; the old open one at day 30 is no longer among them, since the
        ' second plan starts at day 94.
        Dim plans = db.Sql.LoadDataTable("SELECT PlanStart, PlanEnd FROM RepairsPlanned WHERE coalesce(Completed, 0) = 0 ORDER BY PlanStart", False)
        ' Saturday and Sunday are skipped, Monday is a holiday: Tuesday to Wednesday, then every 91 days from there.
        Assert.Equal(4, plans.Rows.Count)
        Assert.Equal(start.AddDays(3), plans.Rows(0)(0))
        Assert.Equal(start.AddDays(4), plans.Rows(0)(1))
        ' The second plan counts 91 days from the moved start (3 + 91 = 94), which is again a
        ' Tuesday, not from the original Saturday.
        Assert.Equal(start.AddDays(3 + 91), plans.Rows(1)(0))
        ' The completed plan survives the recreation.
        Assert.Equal(1, CInt(db.Sql.ExecuteScalar("SELECT COUNT(*) FROM RepairsPlanned WHERE Completed = 1")))
    End Sub

    <Fact>
    Public Sub SendMinStoreQtyWarningsWarnsTheRoleOnceAWeek()
        db.Sql.ExecuteNonQuery("DELETE FROM Warnings; DELETE FROM WarehouseOperations; DELETE FROM LotMaster; DELETE FROM Component; DELETE FROM EmployeeMaster; DELETE FROM appmgr.tblUserRoles")
        ' Only employee 4 holds the MIN_STOREQTYWARN role.
        db.Sql.ExecuteNonQuery("INSERT INTO EmployeeMaster (EmployeeNo) VALUES (4), (5)")
        db.Sql.ExecuteNonQuery("INSERT INTO appmgr.tblUserRoles (EmployeeID, RoleName) VALUES (4, 'MIN_STOREQTYWARN')")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, MinStoreQty) VALUES ('P1', 10), ('P2', 10)")
        db.Sql.ExecuteNonQuery("INSERT INTO LotMaster (LotMasterID, EntityType, EntityID) VALUES (1, 'Comp', 'P1'), (2, 'Comp', 'P2')")
        ' P1's stock of 4 is below its minimum of 10, while P2's 12 is not.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseOperations (LotMasterID, SignQty) VALUES (1, 4), (2, 12)")
        TelrariaCommon.SendMinStoreQtyWarnings()
        ' The second call adds no further warning.
        TelrariaCommon.SendMinStoreQtyWarnings()
        ' There is one warning, to employee 4, with P1 as its parameter.
        Assert.Equal("4 P1", String.Join(";", db.Sql.LoadDataTable("SELECT EmplID || ' ' || Params FROM Warnings", False).Rows.Cast(Of DataRow).Select(Function(x) x(0))))
    End Sub

    ' ---- K. Shared services

    <Fact>
    Public Sub DateCorrectedMovesLateWorkOnTheLastDayIntoTheNextMonth()
        db.Sql.ExecuteNonQuery("DELETE FROM exact.FormulaConst")
        ' A break hour of 18.5 acts as 18:30, as the cases below show.
        db.Sql.ExecuteNonQuery("INSERT INTO exact.FormulaConst (ID, Name, Value) VALUES (1, 'EOM_BreakHour', '18.5'), (2, 'EOM_RemoveDays', '1')")
        ' A minute after 18:30 on the day before the month's last day, the date moves to midnight
        ' on the first day of the next month.
        Assert.Equal(#2/1/2024#, TelrariaCommon.DateCorrected(#1/30/2024 6:31:00 PM#))
        ' A minute before 18:30 the date stays as it is.
        Assert.Equal(#1/30/2024 6:29:00 PM#, TelrariaCommon.DateCorrected(#1/30/2024 6:29:00 PM#))
        ' Late on the month's last day itself, the date is not moved.
        Assert.Equal(#1/31/2024 11:00:00 PM#, TelrariaCommon.DateCorrected(#1/31/2024 11:00:00 PM#))
    End Sub

    <Fact>
    Public Sub YearPeriodsStepOverTheYearEnd()
        Dim tc As New TelrariaCommon()
        ' January steps back to December of the year before.
        Assert.Equal("2023-12", tc.PrevYP("2024-01"))
        ' December steps forward to January of the next year.
        Assert.Equal("2025-01", tc.NextYP("2024-12"))
        ' Within a year only the month advances.
        Assert.Equal("2024-06", tc.NextYP("2024-05"))
    End Sub
End Class
