Imports CustCommon
Imports RKbaseCommon

Partial Public Class TelrariaTests

    ' ---- H. Reports

    <Fact>
    Public Sub WorkUnitsStatsReportCountsShiftHoursStopsAndMaintenance()
        ' Empties the calendar, machine and journal tables so the only data is work unit 71 with
        ' machine M71.
        db.Sql.ExecuteNonQuery("DELETE FROM WorkCalendar; DELETE FROM WorkUnits; DELETE FROM Entities2WorkUnits; DELETE FROM MachineMaster; DELETE FROM MachineJournal; DELETE FROM MachineMaintenanceType")
        db.Sql.ExecuteNonQuery("INSERT INTO WorkUnits (WorkUnitsID, DepartmentID) VALUES (71, 7); INSERT INTO MachineMaster (MachineID, Description) VALUES ('M71', 'Press');
            INSERT INTO Entities2WorkUnits (EntityID, WorkUnitsID) VALUES ('M71', 71); INSERT INTO MachineMaintenanceType (Code) VALUES ('CHECK')")
        ' 08:00-16:30 with a 30-minute pause: 8 working hours.
        db.Sql.ExecuteNonQuery("INSERT INTO WorkCalendar (WorkUnitsID, CalendarDate, Shifts, StartHour1, EndHour1, Pause1Start, Pause1Length)
            VALUES (71, @PARAM0, 1, @PARAM1, @PARAM2, @PARAM3, 30)", #2026-03-02#, #2026-03-02 08:00#, #2026-03-02 16:30#, #2026-03-02 12:00#)
        ' Stopped 11:00-13:00 (1.5 h of it working time; the second repair end closes nothing), one signal, a CHECK maintenance 14:00-15:00.
        For Each e In {({"Stop", #2026-03-02 11:00#, ""}), ({"RepEnd", #2026-03-02 13:00#, ""}), ({"RepEnd", #2026-03-02 13:30#, ""}), ({"Signal", #2026-03-02 10:00#, ""}),
                       ({"PlanBegin", #2026-03-02 14:00#, "CHECK"}), ({"PlanEnd", #2026-03-02 15:00#, "CHECK"})}
            ' NULLIF turns the empty maintenance code into NULL, so only the planned rows carry
            ' CHECK.
            db.Sql.ExecuteNonQuery("INSERT INTO MachineJournal (MachineID, ActionType, ActionTime, MaintenanceType) VALUES ('M71', @PARAM0, @PARAM1, NULLIF(@PARAM2, ''))", e(0), e(1), e(2))
        Next

        ' Asks for department 7, which owns work unit 71, over the whole day.
        Dim ds = TelrariaCommon.WorkUnitsStatsReport(7, #2026-03-02#, #2026-03-02 23:59#)

        Dim r = ds.Tables("WorkUnits").Rows.Cast(Of DataRow).Single()
        Assert.Equal(8.0, CDbl(r("WorkingTime")), 6)
        ' The stop runs 11:00-13:00. The 12:00-12:30 pause is taken out, leaving 1.5 hours. The
        ' second RepEnd at 13:30 adds nothing.
        Assert.Equal(1.5, CDbl(r("RepairTime")), 6)
        ' One signal, one stop and one maintenance period are counted.
        Assert.Equal({1, 1, 1}, {CInt(r("NumberOfSignals")), CInt(r("NumberOfStops")), CInt(r("NumberOfMaintenance"))})
        ' The CHECK maintenance lasts 14:00-15:00, one hour; no maintenance lacks a code, so that
        ' total is 0.
        Assert.Equal(1.0, CDbl(r("MaintenanceCheckTime")), 6)
        Assert.Equal(0.0, CDbl(r("MaintenanceNoCodeTime")), 6)
    End Sub

    <Fact>
    Public Sub UserRightsAndRolesReportsShowEachUsersRights()
        ' Clears the menus, rights and roles, and removes employee 901, so the report lists only
        ' the items inserted below.
        db.Sql.ExecuteNonQuery("DELETE FROM appmgr.APPMGR; DELETE FROM appmgr.tblUsers; DELETE FROM appmgr.tblUsers2Menus; DELETE FROM appmgr.tblGroups2Menus;
            DELETE FROM appmgr.tblGroups2Modules; DELETE FROM appmgr.tblUsers2Modules; DELETE FROM EmployeeRole; DELETE FROM appmgr.tblUserRoles WHERE EmployeeID=901;
            DELETE FROM EmployeeMaster WHERE EmployeeNo=901")
        db.Sql.ExecuteNonQuery("INSERT INTO EmployeeMaster (EmployeeNo, EmployeeName, Status) VALUES (901, 'Ivanov', 'Working');
            INSERT INTO appmgr.tblUsers (UserUCode, UserName, GroupUCode, EmployeeID) VALUES (91, 'ivan', 5, 901);
            INSERT INTO appmgr.APPMGR (COUNTER, MODULE, [FUNCTION], MENU, ITEMTYPE) VALUES (1, 'SAL', '0', 'Sales', ''),
                (2, 'SAL', '1', 'Orders', 'VIEW'), (3, 'SAL', '2', 'Invoicing', 'PROGRAM'), (4, 'SAL', '3', 'Turnover', 'REPORT');
            INSERT INTO appmgr.tblGroups2Modules (GroupUCode, COUNTER, Rights) VALUES (5, 1, 'W');
            INSERT INTO appmgr.tblGroups2Menus (GroupUCode, COUNTER, MenuAllowed) VALUES (5, 2, 'Y');
            INSERT INTO appmgr.tblUsers2Menus (UserUCode, COUNTER, MenuAllowed) VALUES (91, 3, 'Y'), (91, 4, 'N');
            INSERT INTO EmployeeRole (ID, Code, Name) VALUES (1, 'BOSS', 'Boss'), (2, 'CLERK', 'Clerk');
            INSERT INTO appmgr.tblUserRoles (EmployeeID, RoleName) VALUES (901, 'CLERK')")

        ' Orders allowed to the group, Invoicing to the user: both take the group's module rights; Turnover is not allowed.
        Dim rights = TelrariaCommon.UserRightsReport(901)
        ' The report has a column named "[901]" for the employee. Orders comes from the group and
        ' Invoicing from the user; both take the group's W right on module SAL. Turnover is denied
        ' to the user ('N') and shows empty. The module row itself is not listed.
        Assert.Equal({"Orders=W", "Invoicing=W", "Turnover="}, rights.Rows.Cast(Of DataRow).Select(Function(x) x("ItemName") & "=" & x("[901]").ToString()).ToArray())

        Dim roles = TelrariaCommon.UserRolesReport(901)
        ' Rows are sorted by code because the report's order is not asserted. CLERK is assigned to
        ' 901 and shows Y; BOSS is not assigned and shows empty.
        Assert.Equal({"BOSS=", "CLERK=Y"}, roles.Rows.Cast(Of DataRow).OrderBy(Function(x) x("Code").ToString()).Select(Function(x) x("Code") & "=" & x("[901]").ToString()).ToArray())
    End Sub

    ' ---- E. Ledger postings

    <Fact>
    Public Sub CashOrderCountingMirrorsAnOutgoingKaoPaymentIntoTheConsolidatingCompany()
        ' For JALTETIA an outgoing KAO payment is also booked in the consolidating company: its KAO account credited, the client account debited.
        db.Sql.ExecuteNonQuery("DELETE FROM CashOrder; UPDATE Company SET ConsolidationCompanyID = 2; INSERT INTO Company (CompanyID) VALUES (2)")
        ' The accounts 412 and 498 must exist in company 2 for the year, or the mirrored lines
        ' could not be posted.
        db.Sql.ExecuteNonQuery("INSERT INTO AccountMaster (AccountKey, Year, CompanyCode) VALUES ('412', @PARAM0, 2), ('498', @PARAM0, 2)", Day.Year)
        db.Sql.ExecuteNonQuery("INSERT INTO CashOrder (ID, Date, Status, Type, PaymentType, CashAccKey, DepartmentID, CompanyID, IsKAOPayment) VALUES (83, @PARAM0, 'CLOSE', 'OUT', 'cash', '501', 4, 1, 1)", Day)
        ' The current client is swapped to JALTETIA and restored in Finally, so later tests do not
        ' run as that client.
        Dim client = CommonRes.CurrentClient
        CommonRes.CurrentClient = New CommonRes.ClientInfo With {.Client = CType(AllClientsEnum.JALTETIA, CommonRes.RKBaseClients)}
        Try
            Dim ds = Doc("Accounting", "CashOrder", 83)
            SetView(ds, {"ClientAccKey", "412", "ClientAmt", 30D, "ClientQty", 30D, "KAOAccKey", "498"})
            ' The form gives 30 to client account 412 and names 498 as the KAO account.
            Assert.True(TelrariaCommon.CashOrderCounting(ds))
        Finally
            CommonRes.CurrentClient = client
        End Try
        ' Company 1 gets the ordinary order lines: 501 credited and 412 debited, with no
        ' reference. Company 2 gets the KAO_Copy lines: 498 credited and 412 debited, each for 30.
        Assert.Equal({"1::C:501:30", "1::D:412:30", "2:KAO_Copy:C:498:30", "2:KAO_Copy:D:412:30"},
                     Look.Rows(db, "SELECT h.CompanyCode, h.Reference, CASE WHEN d.DebitAmount <> 0 THEN 'D' ELSE 'C' END, d.AccountKey, coalesce(nullif(d.DebitAmount, 0), d.CreditAmount) " &
                                   "FROM GLJournalDetail d JOIN GLJournalHeader h ON h.ID = d.GLJournalHeaderID WHERE h.JournalCode = 'CashOrder' AND h.ReferenceID = 83 ORDER BY h.ID, d.ID"))
    End Sub
End Class
