Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon


<Collection("db")>
Partial Public Class LorrobexTests2
    ''' <summary>
    ''' Fixture shared by every class in the "db" collection; xUnit runs that collection's tests one
    ''' at a time, and each test here deletes and reseeds the same tables, so they cannot overlap.
    ''' </summary>
    Private ReadOnly db As Database

    ''' <summary>
    ''' xUnit passes in the single collection fixture instance, so every test in the class works on
    ''' the same database.
    ''' </summary>
    Public Sub New(db As Database)
        Me.db = db
    End Sub

    ''' <summary>
    ''' Flattens a query into one string per row, with the values joined by single spaces so a whole
    ''' row can be asserted at once. Decimals go through Double to drop trailing zeros, so 0.50
    ''' prints as "0.5". A null column prints as an empty string, which leaves doubled or trailing
    ''' spaces such as "2 " or "6    ".
    ''' </summary>
    Private Function Rows(sql As String) As String()
        Return db.Sql.LoadDataTable(sql, False).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray.Select(Function(v) If(TypeOf v Is Decimal, CDbl(v).ToString(), v.ToString())))).ToArray()
    End Function

    <Fact>
    Public Sub ReturnMaterialBooksItOnAnOpenLotOnceOrOnANewDepartmentLot()
        ' Starts from no lots and no bookings, so the new lot created later gets the first lot
        ' number of the year.
        db.Sql.ExecuteNonQuery("DELETE FROM LotMaster; DELETE FROM WarehouseOperations")
        ' Two open lots of M1 at different locations, so the lot is chosen by location as well as
        ' material.
        db.Sql.ExecuteNonQuery("INSERT INTO LotMaster (LotMasterID, EntityID, Location, Closed) VALUES (901, 'M1', 'A', 0), (902, 'M1', 'B', 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseOperations (LotMasterID, OperationCode, Qty, SignQty) VALUES (901, 'Recv', 10, 10), (902, 'Recv', 10, 10)")
        ' Both returns go to location A, so they land on lot 901 and never on 902 at B.
        LorrobexCommon.ReturnMaterial("M1", 3, "A", 55)
        LorrobexCommon.ReturnMaterial("M1", 4, "A", 55)
        ' Only one DeptRecv row remains, with the second quantity 4, so the second return replaced
        ' the first rather than adding 3 + 4 = 7.
        Assert.Equal({"901 4 55"}, Rows("SELECT LotMasterID, Qty, SourceID FROM WarehouseOperations WHERE OperationCode='DeptRecv'"))
        ' Clears the bookings so the next query sees only the booking on the lot created for M2.
        db.Sql.ExecuteNonQuery("DELETE FROM WarehouseOperations WHERE OperationCode='DeptRecv'")
        ' M2 has no lot at all, so a new lot is created at location C.
        LorrobexCommon.ReturnMaterial("M2", 5, "C", 56)
        ' The new lot is in warehouse 2 and numbered two-digit year, a slash and 00001.
        Assert.Equal({$"2 C M2 {Date.Today:yy}/00001 5 56"}, Rows("SELECT l.WarehouseMasterID, l.Location, l.EntityID, l.LotNo, o.Qty, o.SourceID FROM LotMaster l JOIN WarehouseOperations o ON o.LotMasterID=l.LotMasterID WHERE o.OperationCode='DeptRecv'"))
    End Sub

    <Fact>
    Public Sub ARunFromAReceiptMovesThePartsFromTheOperationsDepartmentToQualityControl()
        db.Sql.ExecuteNonQuery("DELETE FROM InventoryOperations; DELETE FROM FinalInspectionRun; DELETE FROM FinalInspectionHeader; DELETE FROM OperationDetail; DELETE FROM MfgLot; DELETE FROM WorkUnits; DELETE FROM MfgOrder2MfgLot")
        ' Lot 70 finishes part F1, and work unit 5 places its operation in department 30.
        db.Sql.ExecuteNonQuery("INSERT INTO MfgLot (MfgLotID, ComponentFinish) VALUES (70, 'F1'); INSERT INTO WorkUnits (WorkUnitsID, DepartmentID) VALUES (5, 30)")
        ' Operation 702 sits between 701 and 703 and is the only one with an estimated work unit,
        ' so 30 is the department the parts leave.
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDetail (ID, MfgLotID, OrderNum, EstWorkUnitsID) VALUES (701, 70, 1, NULL), (702, 70, 2, 5), (703, 70, 3, NULL)")
        ' Ten F1 in department 30, enough stock to move 4 out.
        db.Sql.ExecuteNonQuery("INSERT INTO InventoryOperations (DepartmentID, EntityType, EntityID, Qty, SignQty) VALUES (30, 'Comp', 'F1', 10, 10)")
        ' The quality department comes from this global setting. It is removed in the Finally so
        ' later tests never see 99.
        CommonRes.GlobalSettings("QUALITY_DEPT") = 99
        Dim runID As Integer
        Try
            ' The run for operation 702 moves 4 parts. The returned run ID is stamped as SourceID
            ' on both bookings.
            runID = CommonDAL.CreateFinalInspectionRun_FromReceipt(88, 702, 4)
        Finally
            CommonRes.GlobalSettings.Remove("QUALITY_DEPT")
        End Try
        ' out of department 30 after operation 701, into QC bound for operation 703
        Assert.Equal({$"30 ManufacUsed -4 70 701 702 {runID}", $"99 Manufac 4 70 702 703 {runID}"},
                     Rows("SELECT DepartmentID, OperationCode, SignQty, MfgLotID, SourceOperID, OperationDetailID, SourceID FROM InventoryOperations WHERE SourceID IS NOT NULL ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub CountedContainersGetTheirQuantityAndTheCustomersSamplingSizes()
        db.Sql.ExecuteNonQuery("DELETE FROM FinalInspectionDetail; DELETE FROM FinalInspectionRun; DELETE FROM FinalInspectionHeader; DELETE FROM OperationDetail; DELETE FROM MfgLot; DELETE FROM WorkUnits; DELETE FROM TimeCard; DELETE FROM OperationDef; DELETE FROM EmployeeMaster; DELETE FROM InProcessQCDetail; DELETE FROM InProcessQCHeader; DELETE FROM SamplingPlan; DELETE FROM MajorSamplingRequirements; DELETE FROM MinorSamplingRequirements; DELETE FROM MfgOrder2MfgLot; DELETE FROM MfgOrder2Release; DELETE FROM SalesOrderRelease; DELETE FROM SalesOrderDetail; DELETE FROM SalesOrderHeader")
        ' Sales order header 1 belongs to partner 7. Its detail 11 owns release R1, which starts
        ' the chain from the lot back to the customer.
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderHeader (SalesOrderHeaderID, PartnersID) VALUES (1, 7); INSERT INTO SalesOrderDetail (SalesOrderDetailID, SalesOrderHeaderID) VALUES (11, 1); INSERT INTO SalesOrderRelease (SalesOrderReleaseID, SalesOrderDetailID) VALUES ('R1', 11)")
        ' Manufacturing order 5 makes release R1 and lot 70 (part F1), so lot 70 resolves to
        ' partner 7.
        db.Sql.ExecuteNonQuery("INSERT INTO MfgOrder2Release (MfgOrderID, SalesOrderReleaseID) VALUES (5, 'R1'); INSERT INTO MfgOrder2MfgLot (MfgOrderID, MfgLotID) VALUES (5, 70); INSERT INTO MfgLot (MfgLotID, ComponentFinish) VALUES (70, 'F1')")
        ' Operation 701 is operation 3, done on work unit 5 in department 30.
        db.Sql.ExecuteNonQuery("INSERT INTO WorkUnits (WorkUnitsID, DepartmentID) VALUES (5, 30); INSERT INTO OperationDef (OperationID) VALUES (3); INSERT INTO OperationDetail (ID, MfgLotID, OperationID, OrderNum) VALUES (701, 70, 3, 1)")
        ' Time card 2 is the card the runs are created from, worked on operation 701 by employee
        ' 9.
        db.Sql.ExecuteNonQuery("INSERT INTO EmployeeMaster (EmployeeNo) VALUES (9); INSERT INTO TimeCard (ID, OperationDetailID, OperationID, WorkUnitsID, EmployeeID) VALUES (2, 701, 3, 5, 9)")
        ' For F1 and operation 3 only items 1–3 count. Item 4 is not a final-inspection item, and
        ' item 5 belongs to component F2, so neither gets a detail row.
        db.Sql.ExecuteNonQuery("INSERT INTO InProcessQCHeader (ID, ComponentID) VALUES (900, 'F1'), (901, 'F2'); INSERT INTO InProcessQCDetail (ID, InProcessQCHeaderID, OperationID, FinalInspection, Type) VALUES (1, 900, 3, 1, 'Cr'), (2, 900, 3, 1, 'Mj'), (3, 900, 3, 1, 'Mi'), (4, 900, 3, 0, 'Mj'), (5, 901, 3, 1, 'Cr'); INSERT INTO SamplingPlan (PartnersID) VALUES (7)")
        ' Partner 7's major sizes are 1, 2 and 5 for lots up to 1, 2 and 50, and its minor sizes
        ' are 1 and 3. The partner 0 row must not be picked.
        db.Sql.ExecuteNonQuery("INSERT INTO MajorSamplingRequirements (PartnersID, MaxLotSize, SamplingSize) VALUES (7, 1, 1), (7, 2, 2), (7, 50, 5), (0, 1, 9); INSERT INTO MinorSamplingRequirements (PartnersID, MaxLotSize, SamplingSize) VALUES (7, 1, 1), (7, 50, 3)")
        ' One run is created per list entry. The 0 entry leaves that run's RunQty null.
        Dim runs = CommonDAL.CreateFinalInspectionRun(2, 2, New List(Of Integer) From {3, 0})
        ' The second run shows an empty RunQty, because Rows prints its null as an empty string.
        Assert.Equal({$"{runs(0)} 1 3", $"{runs(1)} 2 "}, Rows("SELECT ID, RunNo, RunQty FROM FinalInspectionRun ORDER BY RunNo"))
        ' the customer's plan: critical on the whole run, major and minor by the first size whose MaxLotSize holds the run
        Assert.Equal({"1 3", "2 5", "3 3"}, Rows($"SELECT InProcessQCDetailID, InspectedQty FROM FinalInspectionDetail WHERE FinalInspectionRunID={runs(0)} ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub ImportTableCopiesAnM2MTableAndThenOnlyItsNewRows()
        db.Sql.ExecuteNonQuery("DELETE FROM Settings; DELETE FROM inonhd; DROP TABLE IF EXISTS exact.m2m_inonhd")
        ' The M2M source connection is this test database's own connection string, so the source
        ' inonhd and the exact.m2m_inonhd copy live side by side.
        db.Sql.ExecuteNonQuery("INSERT INTO Settings (Name, Value) VALUES ('M2M', @PARAM0)", CommonRes.ConfigStr("Conn.ConnectionString"))
        db.Sql.ExecuteNonQuery("INSERT INTO inonhd VALUES ('A', 'B1', 'RM', 10), ('B', 'B2', 'RM', 5)")
        ' The global settings are cleared here and again in the Finally, so no settings cached by
        ' other tests carry over into this one or out of it.
        CommonRes.GlobalSettings = Nothing
        Try
            ' With drop set, the copy is rebuilt and all 2 source rows are copied. The return
            ' value is the number of rows copied.
            Assert.Equal(2, LorrobexCommon.ImportTable("inonhd", True, "", 0))
            db.Sql.ExecuteNonQuery("INSERT INTO inonhd VALUES ('C', 'B1', 'RM', 1)")
            ' without drop: the rows past the largest part number
            Assert.Equal(1, LorrobexCommon.ImportTable("inonhd", False, "fpartno", 0))
            ' The copy now holds both imports: A and B from the first, C from the second.
            Assert.Equal({"A B1 10", "B B2 5", "C B1 1"}, Rows("SELECT fpartno, fbinno, fonhand FROM exact.m2m_inonhd ORDER BY 1"))
        Finally
            ' Removes the M2M setting and the copy whether or not the asserts passed.
            db.Sql.ExecuteNonQuery("DELETE FROM Settings; DROP TABLE IF EXISTS exact.m2m_inonhd")
            CommonRes.GlobalSettings = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub RenamingAClassRenamesItsPartsTheirReferencesCodesAndFolder()
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM ComponentAttr; DELETE FROM MfgLot; DELETE FROM LotMaster; DELETE FROM ComponentFolder WHERE ID=9200")
        ' AB12 is a class row (type 2) and AB12-03 a part of it (type 0). Folder 9200 carries the
        ' class code as its name.
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, ClassID, Type, Description_Pref) VALUES ('AB12', 'AB12', 2, 'Shaft'), ('AB12-03', 'AB12', 0, 'Shaft'); INSERT INTO ComponentFolder (ID, Name) VALUES (9200, 'AB12')")
        ' Lot 1 finishes the part and lot 2 an unrelated 'X', showing that only references to the
        ' renamed codes change.
        db.Sql.ExecuteNonQuery("INSERT INTO MfgLot (MfgLotID, ComponentFinish) VALUES (1, 'AB12-03'), (2, 'X'); INSERT INTO LotMaster (LotMasterID, EntityID) VALUES (1, 'AB12')")
        LorrobexCommon.UpdateComponentID("AB12", "CD34", True)
        ' each part's code and description composed again, with its own prefixes and type
        Assert.Equal({"CD34 CD34 CD34 Shaft 2", "CD34-03 CD34 CD34 Shaft 0"}, Rows("SELECT ID, ClassID, Name, Description, Type FROM Component ORDER BY 1"))
        ' The part's reference on lot 1 follows its new code, CD34-03, while X stays.
        Assert.Equal({"1 CD34-03", "2 X"}, Rows("SELECT MfgLotID, ComponentFinish FROM MfgLot ORDER BY 1"))
        ' The stock lot's EntityID and the folder name both become CD34. The cross join works
        ' because exactly one lot row and one folder row exist.
        Assert.Equal({"CD34 CD34"}, Rows("SELECT l.EntityID, f.Name FROM LotMaster l, ComponentFolder f WHERE f.ID=9200"))
        ' A rename onto a code that is taken raises its error and renames nothing.
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID) VALUES ('EF56')")
        ' EF56 already exists, so the rename must throw.
        Assert.ThrowsAny(Of Exception)(Function() LorrobexCommon.UpdateComponentID("CD34", "EF56", False))
        ' The lot references still read CD34-03, so the failed rename left the data as it was.
        Assert.Equal({"1 CD34-03", "2 X"}, Rows("SELECT MfgLotID, ComponentFinish FROM MfgLot ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub ReturningAMaterialAgainBooksItOnTheLotTheFirstReturnMade()
        ' Clears all lots so M3 has none and the first return must create one.
        db.Sql.ExecuteNonQuery("DELETE FROM LotMaster; DELETE FROM WarehouseOperations")
        ' Both returns are identical. The first creates the lot and the second finds it open.
        LorrobexCommon.ReturnMaterial("M3", 3, "D", 57)
        LorrobexCommon.ReturnMaterial("M3", 3, "D", 57)
        ' the new lot is open, so the second return replaces the first on it
        Assert.Equal({"0 3"}, Rows("SELECT l.Closed, o.Qty FROM LotMaster l JOIN WarehouseOperations o ON o.LotMasterID=l.LotMasterID"))
    End Sub

    <Fact>
    Public Sub MaterialDescriptionsAndCodesSpellTheDimensionsShapeGradeOptionsAndSpecification()
        db.Sql.ExecuteNonQuery("DELETE FROM StandartMaterialMaster; DELETE FROM StandartMaterialOptions; DELETE FROM StandartMaterialTypeOptions; DELETE FROM StandartMaterialType; DELETE FROM StandartMaterialSubType; DELETE FROM StandartMaterialAssortment; DELETE FROM StandartMaterialSpecification; DELETE FROM Materials")
        ' The type, subtype, shape and specification names that the description is spelled from.
        db.Sql.ExecuteNonQuery("INSERT INTO StandartMaterialType VALUES (1, 'Steel'); INSERT INTO StandartMaterialSubType (SubTypeID, Name) VALUES (4, 'A36'); INSERT INTO StandartMaterialAssortment VALUES (2, 'Flat'); INSERT INTO StandartMaterialSpecification VALUES (3, 'ASTM A6')")
        ' Dimensions 1.5 and 0.25, with 0 for the third dimension, which is left out of the text.
        db.Sql.ExecuteNonQuery("INSERT INTO StandartMaterialMaster (ID, MaterialID, TypeID, SubTypeID, AssortmentID, SpecificationID, DimA, DimB, DimC, Tolerance) VALUES (1, 'ST-1', 1, 4, 2, 3, 1.5, 0.25, 0, 0)")
        ' Both options belong to material 1, but only GALV has IncudeInCode set. The Materials row
        ' shares code ST-1, so it receives the same description.
        db.Sql.ExecuteNonQuery("INSERT INTO StandartMaterialTypeOptions (OptionKey, OptionID, Name, IncudeInCode) VALUES (7, 'GALV', 'Galvanized', 1), (8, 'OIL', 'Oiled', 0); INSERT INTO StandartMaterialOptions VALUES (7, 1), (8, 1); INSERT INTO Materials (MaterialCode) VALUES ('ST-1')")
        LorrobexCommon.UpdateMaterialsDescription()
        ' The dimensions are written as inch fractions (1.5 as 1 1/2", 0.25 as 1/4"), followed by
        ' shape, grade and type, then every option by name and the specification.
        Dim text = "1 1/2"" x 1/4"" Flat A36 Steel, Galvanized, Oiled, ASTM A6"
        Assert.Equal({text}, Rows("SELECT Description FROM Materials"))
        Assert.Equal({text}, Rows("SELECT MaterialDescription FROM StandartMaterialMaster"))
        Dim options = db.Sql.LoadDataTable("SELECT * FROM StandartMaterialTypeOptions ORDER BY OptionKey", False)
        ' Dimensions take four decimals and the tolerance follows as ±0.0050. The specification's
        ' space and slash become hyphens, and only GALV is appended, since OIL is not included in
        ' the code.
        Assert.Equal("ST-1.5000±0.0050-Wl0.2500-Tb-A36-ASTM-A-53-GALV", LorrobexCommon.GenerateMaterialCode("ST", "A36", "Tb", "ASTM A/53", 1.5D, 0.25D, 0D, 0.005D, options))
        ' DataTable.Clone copies the columns but no rows, so no option is appended. The empty
        ' specification adds nothing either.
        Assert.Equal("ST-1.0000-0.2500x0.5000-Fl-A36", LorrobexCommon.GenerateMaterialCode("ST", "A36", "Fl", "", 1D, 0.5D, 0D, 0.25D, options.Clone()))
    End Sub

    <Fact>
    Public Sub BarsCountFromPoundsFeetOrPiecesInQuarters()
        ' LB weighs 12 per piece, FT is counted in feet and PC in pieces, while KG has a unit the
        ' conversion does not handle.
        db.Sql.ExecuteNonQuery("DELETE FROM Materials; INSERT INTO Materials (MaterialCode, UnitCode, UnitWeight) VALUES ('LB', 'Lbs', 12), ('FT', 'Ft', 0), ('PC', 'Pcs', 0), ('KG', 'Kg', 1)")
        ' 30 lbs / 12 = 2.5 and 33 ft / 12 = 2.75, printed as whole bars plus quarters. 5.9 pieces
        ' rounds to the nearest quarter, 6. The Kg unit and an unknown code both give "0".
        Assert.Equal({"2 1/2", "2 3/4", "6", "0", "0"}, {LorrobexCommon.ToBars(30, "LB"), LorrobexCommon.ToBars(33, "FT"), LorrobexCommon.ToBars(5.9, "PC"), LorrobexCommon.ToBars(5, "KG"), LorrobexCommon.ToBars(5, "NONE")})
        ' The numeric form matches for pounds and feet, but gives 0 for pieces.
        Assert.Equal({2.5, 2.75, 0.0}, {LorrobexCommon.ToBarsF(30, "LB"), LorrobexCommon.ToBarsF(33, "FT"), LorrobexCommon.ToBarsF(5.9, "PC")})
        ' With the unit passed directly, 5.1 rounds to the nearest quarter, 5, while 5.25 stays 5
        ' 1/4.
        Assert.Equal({"5", "5 1/4"}, {LorrobexCommon.ToBars(5.1, 1, "Pcs"), LorrobexCommon.ToBars(5.25, 1, "Pcs")})
    End Sub

    <Fact>
    Public Sub TimeCardQuantitiesComeFromItsInspectionRunsAndAnOpenCardIsClosed()
        db.Sql.ExecuteNonQuery("DELETE FROM TimeCard; DELETE FROM FinalInspectionRun")
        ' Both cards start at the same time and have no end time yet.
        db.Sql.ExecuteNonQuery("INSERT INTO TimeCard (ID, StartTime) VALUES (5, '2024-03-01 08:00'), (6, '2024-03-01 08:00')")
        ' Runs 1 and 2 belong to card 5, while run 3 belongs to card 6 and must not count.
        db.Sql.ExecuteNonQuery("INSERT INTO FinalInspectionRun (ID, TimeCardID, RunQty, GoodQty, RejectQty, ScrapQty, DateCreated) VALUES (1, 5, 50, 40, 5, 1, '2024-03-01 10:00'), (2, 5, 30, 20, 0, 2, '2024-03-01 12:30'), (3, 6, 9, 9, 0, 0, '2024-03-02')")
        LorrobexCommon.UpdateTimeCardQty(5)
        ' Card 5 gets good 40 + 20 = 60 and scrap 1 + 2 = 3, and its EndTime becomes the later
        ' run's DateCreated. Card 6 is untouched, so every column prints empty.
        Assert.Equal({"5 60 3 15 2024-03-01 12:30", "6    "}, Rows("SELECT ID, GoodQty, ScrapQty, OTKQty, to_char(EndTime, 'YYYY-MM-DD HH24:MI') FROM TimeCard ORDER BY ID"))
    End Sub

    ''' <summary>
    ''' Two accounts' sections. Only the first account's Total Checks Paid (350.50 over 2 checks)
    ''' should be used. Its check 1009 has no grid row, and the second account's 999.00 over 9 must
    ''' be ignored.
    ''' </summary>
    Private Const Statement As String = "Bank: Example Bank,,,,,,
Period: 10/02/23 thru 10/02/23,,,,,,
As of date,Account,Balance type,Amount
10/02/2023,123,Opening ledger,""1,000.00""
As of date,Account,Summary total,Amount,Item count
10/02/2023,123,Total Checks Paid,350.50,2
10/02/2023,123,Total Credits,100.00,1
As of date,Account,Text,Amount,Customer ref
10/02/2023,123,DEPOSIT,100.00,
As of date,Account,Text,Amount,Customer ref
10/02/2023,123,CHECK PAID,200.00,1001
10/02/2023,123,CHECK PAID,150.50,1002
10/02/2023,123,CHECK PAID,10.00,1009
Bank: Money market,,,,,,
As of date,Account,Balance type,Amount
10/02/2023,456,Opening ledger,50.00
As of date,Account,Summary total,Amount,Item count
10/02/2023,456,Total Checks Paid,999.00,9
"

    <Fact>
    Public Sub CashStatementReadsTheChosenFileAndNothingOnCancel()
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "lorrobex-cash.csv")
        ' The literal's line breaks follow the source file's endings, so they are first unified to
        ' LF and then written with the platform newline.
        IO.File.WriteAllText(file, Statement.Replace(vbCrLf, vbLf).Replace(vbLf, Environment.NewLine))
        ' Preset to True so that the False assert proves the call returned False.
        Dim result As Boolean = True
        ' Cancelling the file dialog reads nothing.
        Dialogs.Answering(DialogResult.Cancel, Sub() result = LorrobexCommon.LoadCashStatement(Nothing))
        Assert.False(result)
        result = True
        ' Even a valid statement makes the call return False.
        Dialogs.ChoosingFile(file, DialogResult.OK, Sub() result = LorrobexCommon.LoadCashStatement(Nothing))
        Assert.False(result)
        ' a chosen file that is no statement fails in the reading
        IO.File.WriteAllText(file, "no statement")
        ' The error escapes from inside the file dialog helper, so the assert wraps the whole
        ' dialog call.
        Assert.ThrowsAny(Of Exception)(Sub() Dialogs.ChoosingFile(file, DialogResult.OK, Sub() LorrobexCommon.LoadCashStatement(Nothing)))
    End Sub

    <Fact>
    Public Sub BankStatementMarksThePaidChecksAndCloseChecksClosesThemWhenTheTotalsAgree()
        ' One company row with a closed period.
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierPay; DELETE FROM Company; INSERT INTO Company (CompanyID, ClosedPeriod) VALUES (1, '2023-01-31')")
        ' Three open check payments, matching grid rows 1–3.
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierPay (SupplierPayID, PaymentDate, PaymentType, Status) VALUES (1, '2023-09-28', 'check', 'Open'), (2, '2023-09-28', 'check', 'Open'), (3, '2023-09-29', 'check', 'Open')")
        Dim grid = LorrobexTests.Table(Nothing, "SupplierPay", "SupplierPayID,CheckNo,TotalPayment,IsRecordSelected,ClosedOn", {1, "1001", 200D, False, Date.MinValue})
        ' The first row's ClosedOn starts empty, like the two rows added without it.
        grid.Rows(0)("ClosedOn") = DBNull.Value
        grid.Rows.Add(2, "1002", 150.5D, False)
        grid.Rows.Add(3, "1003", 75D, False)
        ' These prompts receive the statement's checks-paid total and count.
        Dim params = {New Parameter("ChecksPaidAmount", PromptType.Number), New Parameter("ChecksPaidCount", PromptType.Number)}.ToList()
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "lorrobex-statement.csv")
        IO.File.WriteAllText(file, Statement.Replace(vbCrLf, vbLf).Replace(vbLf, Environment.NewLine))
        Dim all As New ActionData(grid.DefaultView) With {.Parameters = params}
        ' Grid rows whose CheckNo appears among the statement's paid checks are selected and given
        ' the statement date as ClosedOn.
        Dialogs.ChoosingFile(file, DialogResult.OK, Sub() LorrobexCommon.LoadBankStatement(all))
        ' the checking account's paid checks only; 1009 is not in the grid
        Assert.Equal({350.5, 2.0}, params.Select(Function(p) CDbl(p.GetValue())))
        ' 1003 is not on the statement, so it stays unselected with no date.
        Assert.Equal({"1001 True 2023-10-02", "1002 True 2023-10-02", "1003 False "},
                     grid.Rows.Cast(Of DataRow).Select(Function(r) $"{r("CheckNo")} {r("IsRecordSelected")} {If(IsDBNull(r("ClosedOn")), "", CDate(r("ClosedOn")).ToString("yyyy-MM-dd"))}"))
        ' a selection that differs from the statement is refused
        Dim result As Boolean = True
        ' All three rows total 200 + 150.5 + 75 = 425.5 over 3 checks, which disagrees with 350.5
        ' over 2, so the close is refused.
        Dialogs.Answering(DialogResult.OK, Sub() result = LorrobexCommon.CloseChecks(all))
        Assert.False(result)
        ' Narrows the view to the two marked rows.
        grid.DefaultView.RowFilter = "IsRecordSelected"
        Dim marked As New ActionData(grid.DefaultView) With {.Parameters = params}
        ' The two marked rows total 350.5 over 2 checks, matching the statement. A Yes reply lets
        ' the close proceed.
        Dialogs.Answering(DialogResult.Yes, Sub() result = LorrobexCommon.CloseChecks(marked))
        Assert.True(result)
        ' Only payments 1 and 2 are closed, dated by the statement. Payment 3 stays open.
        Assert.Equal({"1 Closed 2023-10-02", "2 Closed 2023-10-02", "3 Open "},
                     db.Sql.LoadDataTable("SELECT SupplierPayID, Status, ClosedOn FROM SupplierPay ORDER BY 1", False).Rows.Cast(Of DataRow).Select(Function(r) $"{r(0)} {r(1)} {If(IsDBNull(r(2)), "", CDate(r(2)).ToString("yyyy-MM-dd"))}"))
    End Sub
End Class
