Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon

''' <summary>
''' Joining the xUnit "db" collection hands the shared Database fixture to the constructor. It also
''' keeps these tests from running in parallel with the other members of that collection, which
''' matters because each test deletes and refills the same tables.
''' </summary>
<Collection("db")>
Public Class AlrenorTests3
    ''' <summary>
    ''' The fixture's connection is used for every setup statement and for the Look.Rows and Ledger
    ''' checks.
    ''' </summary>
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    <Fact>
    Public Sub AComponentsReferencesMoveToTheNewCodeWhoseCodeAndDescriptionAreComposedAgain()
        ' The old and new codes are cleared first, together with their attributes and the order
        ' line, so the test can run again on a database that an earlier run left filled.
        db.Sql.ExecuteNonQuery("DELETE FROM exact.ComponentAttr WHERE ComponentID IN ('A11.OLD', 'A11.NEW'); DELETE FROM Component WHERE ID IN ('A11.OLD', 'A11.NEW'); DELETE FROM SalesOrderDetail WHERE SalesOrderDetailID='A11'")
        ' Only the old component has the description prefixes Box and BoxE and type 1. The new one
        ' has no prefixes and type 2, so the expected row shows which values are carried over.
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Name, Description, Description_Pref, DescriptionEng_Pref, Type) VALUES ('A11.OLD', 'A11.OLD', 'Old', 'Box', 'BoxE', 1), ('A11.NEW', 'A11.NEW', 'New', NULL, NULL, 2)")
        ' COLOR counts toward the code on both components. The new component's SIZE, with
        ' IncludeInCode 0, counts only toward the descriptions.
        db.Sql.ExecuteNonQuery("INSERT INTO exact.ComponentAttr (ComponentID, AttrID, Value, Serial, IncludeInCode) VALUES ('A11.OLD', 'COLOR', 'R', 1, 1), ('A11.NEW', 'COLOR', 'B', 1, 1), ('A11.NEW', 'SIZE', '10', 2, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderDetail (SalesOrderDetailID, ComponentID) VALUES ('A11', 'A11.OLD')")
        AlrenorCommon.UpdateComponentID("A11.OLD", "A11.NEW")
        ' The order line now points at the new code.
        Assert.Equal({"A11.NEW"}, Look.Rows(db, "SELECT ComponentID FROM SalesOrderDetail WHERE SalesOrderDetailID='A11'"))
        Assert.Empty(Look.Rows(db, "SELECT ID FROM exact.ComponentAttr WHERE ComponentID='A11.OLD'"))
        ' Worked through: the name is the new code plus its code attribute B, giving A11.NEW-B.
        ' Each description is the old prefix followed by the values in Serial order, giving Box,
        ' B, 10 and BoxE, B, 10. The type 1 is the old component's, and it replaces the new one's
        ' 2.
        Assert.Equal({"A11.NEW-B:Box, B, 10:BoxE, B, 10:1"}, Look.Rows(db, "SELECT Name, Description, DescriptionEng, Type FROM Component WHERE ID='A11.NEW'"))
        ' A table holding each code once: the rename breaks its key, raises the error and moves nothing.
        db.Sql.ExecuteNonQuery("UPDATE SalesOrderDetail SET ComponentID='A11.OLD' WHERE SalesOrderDetailID='A11'; CREATE TABLE exact.RenameProbe (ComponentID citext PRIMARY KEY); INSERT INTO exact.RenameProbe VALUES ('A11.OLD'), ('A11.NEW')")
        Try
            ' A11.NEW already has a probe row, so moving A11.OLD's row onto it breaks the primary
            ' key and UpdateComponentID must throw.
            Assert.ThrowsAny(Of Exception)(Function() AlrenorCommon.UpdateComponentID("A11.OLD", "A11.NEW"))
            ' The order line was pointed back at A11.OLD just before the call. Finding it still
            ' there shows that the failure undoes the whole rename, including tables that had no
            ' conflict.
            Assert.Equal({"A11.OLD"}, Look.Rows(db, "SELECT ComponentID FROM SalesOrderDetail WHERE SalesOrderDetailID='A11'"))
        Finally
            ' Dropping the probe in Finally removes it even when an assertion fails, so it cannot
            ' block any later rename.
            db.Sql.ExecuteNonQuery("DROP TABLE exact.RenameProbe")
        End Try
    End Sub

    <Fact>
    Public Sub AWriteOffProtocolCreditsTheGoodsAtTheirMonthEndAverageCost()
        ' The account keys given to Ledger.Prepare are the two that appear in the expected
        ' journal.
        Ledger.Prepare(db, "304", "6140-00001/01")
        ' Clearing GLYearEntity leaves the journal entry below as the only stock of account 304,
        ' so no earlier balance enters the average.
        db.Sql.ExecuteNonQuery("DELETE FROM AccProtocolDetail; DELETE FROM AccProtocol; DELETE FROM GLYearEntity")
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalHeader (ID, Date, CompanyCode, Rejected, JournalCode) VALUES (900, CURRENT_DATE, 1, 0, 'Stock')")
        ' 40 units worth 100 on account 304 give an average cost of 100 / 40 = 2.5 per unit.
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalDetail (GLJournalHeaderID, AccountKey, DebitAmount, DebitQty, CreditAmount, CreditQty) VALUES (900, '304', 100, 40, 0, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO AccProtocol (ID, Type, Date, CompanyID, Amount, VATAmount) VALUES (3, 'MOS', CURRENT_DATE, 1, 7.5, 0)")
        ' The protocol writes off 3 units of entity G1 from account 304.
        db.Sql.ExecuteNonQuery("INSERT INTO AccProtocolDetail (AccProtocolID, ProdAccKey, Qty, Amount, EntityID) VALUES (3, '304', 3, 7.5, 'G1')")
        Assert.True(AlrenorCommon.ProtocolCounting(Ledger.Load("Accounting", "Protocol", 3)))
        ' Worked: 3 units × 2.5 = 7.5 is debited to the expense account and credited to 304 with
        ' entity G1 attached.
        Assert.Equal({"D 6140-00001/01 7.5", "C 304 7.5 G1"}, Ledger.Journal(db, "Protocol", "3"))
        ' Counting also closes the protocol.
        Assert.Equal({"Close"}, Look.Rows(db, "SELECT AccStatus FROM AccProtocol"))
    End Sub

    <Fact>
    Public Sub TheContractsReportGetsTheYearOfTheGivenEndDate()
        ' The report log is read from XmlReports.log in the same directory as ErrHandler.LogFile.
        Dim log = IO.Path.Combine(IO.Path.GetDirectoryName(IO.Path.GetFullPath(ErrHandler.LogFile)), "XmlReports.log")
        ' The end date goes in boxed as an Object, and the status goes in as DBNull.Value.
        AlrenorCommon.ShowContractsReport(5, CObj(#6/1/2024#), "P1", DBNull.Value)
        ' Only the last log line belongs to this call. It names Contracts.xml with the parameters,
        ' with the end date of 1 June 2024 reduced to its year 2024 and the DBNull status written
        ' as nothing after Status=.
        Assert.EndsWith("Contracts.xml PartnersID=5 EndDate=2024 LC_PRODUCT=P1 Status=", IO.File.ReadAllLines(log).Last())
        ' ToList copies the open report forms first, because closing a form removes it from
        ' Application.OpenForms and would change the collection during the loop. Closing them
        ' keeps the forms from outliving the test.
        For Each f In Application.OpenForms.OfType(Of RKbaseControlLib.frmRep).ToList()
            f.Close()
        Next
    End Sub

    <Fact>
    Public Sub ARepairRequestIsReceivedIntoTheDepartmentAndUsedOnTheMachine()
        ' Every table the posting reads or writes is emptied, so the expected rows are the only
        ' ones present.
        db.Sql.ExecuteNonQuery("DELETE FROM InventoryOperations; DELETE FROM WarehouseOperations; DELETE FROM LotMaster; DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader; DELETE FROM Departments; DELETE FROM DepartmentMOL; DELETE FROM Warnings")
        db.Sql.ExecuteNonQuery("INSERT INTO Departments (DepartmentID, HasInventoryControl) VALUES (77, 1)")
        ' Lot 501 holds material M1 in warehouse 5, and its one receipt gives it a stock of 10.
        db.Sql.ExecuteNonQuery("INSERT INTO LotMaster (LotMasterID, EntityType, EntityID, WarehouseMasterID) VALUES (501, 'Mats', 'M1', 5)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseOperations (LotMasterID, OperationCode, Qty, SignQty) VALUES (501, 'Recv', 10, 10)")
        ' The request of type R is for department 77, which has HasInventoryControl set, and it
        ' takes from warehouse 5.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, Type, Date, DepartmentID, WarehouseMasterID, GivenBy) VALUES (9, 'R', '2024-05-02', 77, 5, 1)")
        ' The row names both lot 501 and machine 3 and asks for 4.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestDetail (WarehouseRequestDetailID, WarehouseRequestHeaderID, EntityType, EntityID, Qty, LotMasterID, MachineMasterID) VALUES (91, 9, 'Mats', 'M1', 4, 501, 3)")
        Assert.True(New AlrenorCommon().WHRequestPost(Ledger.Load("Warehouse", "WarehouseRequest", 9)))
        ' The lot gives up the 4 in a single WHRequest operation whose SourceID is request row 91.
        Assert.Equal({"WHRequest:-4:91"}, Look.Rows(db, "SELECT OperationCode, SignQty, SourceID FROM WarehouseOperations WHERE SourceID IS NOT NULL"))
        ' Two inventory rows follow in ID order. First the department receives 4 with Status 1 and
        ' Closed 1. Then the RepairUsed row uses the same 4 on the machine; its last column is
        ' True because its SourceOperID is the receipt row's ID, and that column is empty for the
        ' receipt itself.
        Assert.Equal({"WHRecv:77:M1:4:1:1:", "RepairUsed:77:M1:4:1::True"}, Look.Rows(db, "SELECT i.OperationCode, i.DepartmentID, i.EntityID, i.Qty, i.Status, i.Closed, i.SourceOperID=(SELECT min(ID) FROM InventoryOperations) FROM InventoryOperations i ORDER BY i.ID"))
    End Sub

    <Fact>
    Public Sub ARequestRowWithoutALotIsTakenFromTheLotsAndReceivedIntoTheDepartmentOfAnMOL()
        db.Sql.ExecuteNonQuery("DELETE FROM InventoryOperations; DELETE FROM WarehouseOperations; DELETE FROM LotMaster; DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader; DELETE FROM Departments; DELETE FROM DepartmentMOL; DELETE FROM Warnings")
        db.Sql.ExecuteNonQuery("INSERT INTO Departments (DepartmentID, HasInventoryControl) VALUES (77, 1)")
        ' Employee 8 is entered as the department's MOL.
        db.Sql.ExecuteNonQuery("INSERT INTO DepartmentMOL (DepartmentID, EmployeeNo) VALUES (77, 8)")
        ' Lot 501 is APPROVED in OTKStatus and has 10 in stock.
        db.Sql.ExecuteNonQuery("INSERT INTO LotMaster (LotMasterID, EntityType, EntityID, WarehouseMasterID, OTKStatus) VALUES (501, 'Mats', 'M1', 5, 'APPROVED')")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseOperations (LotMasterID, OperationCode, Qty, SignQty) VALUES (501, 'Recv', 10, 10)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, Type, Date, DepartmentID, WarehouseMasterID, GivenBy) VALUES (9, 'R', '2024-05-02', 77, 5, 1)")
        ' This row has no LotMasterID and no MachineMasterID, so the posting has to find the lot
        ' itself.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestDetail (WarehouseRequestDetailID, WarehouseRequestHeaderID, EntityType, EntityID, Qty) VALUES (91, 9, 'Mats', 'M1', 4)")
        Assert.True(New AlrenorCommon().WHRequestPost(Ledger.Load("Warehouse", "WarehouseRequest", 9)))
        ' The posting chose lot 501 and took the 4 from it, tying the operation to row 91.
        Assert.Equal({"WHRequest:501:-4:91"}, Look.Rows(db, "SELECT OperationCode, LotMasterID, SignQty, SourceID FROM WarehouseOperations WHERE SourceID IS NOT NULL"))
        ' Unlike the repair case, only the receipt into department 77 is written, and no
        ' RepairUsed row appears.
        Assert.Equal({"WHRecv:77:M1:4"}, Look.Rows(db, "SELECT OperationCode, DepartmentID, EntityID, Qty FROM InventoryOperations"))
    End Sub

    <Fact>
    Public Sub APackingNoteLineWithoutAReleaseGetsANewReleaseNumberedAfterItsOrderLine()
        db.Sql.ExecuteNonQuery("DELETE FROM GroupPacking; DELETE FROM PackingNoteDetail; DELETE FROM PackingNoteHeader; DELETE FROM SalesOrderRelease; DELETE FROM SalesOrderDetail; DELETE FROM SalesOrderHeader; DELETE FROM DepartmentMOL")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderHeader (SalesOrderHeaderID) VALUES (8)")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderDetail (SalesOrderDetailID, SalesOrderHeaderID) VALUES ('8-1', 8)")
        ' The order line already has blanket release 8-1-01 for 50.
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderRelease (SalesOrderReleaseID, SalesOrderDetailID, ReleaseQty, IsBlanket) VALUES ('8-1-01', '8-1', 50, 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO PackingNoteHeader (ID, Status) VALUES (16, 'APPR')")
        db.Sql.ExecuteNonQuery("INSERT INTO PackingNoteDetail (ID, PackingNoteHeaderID, SalesOrderDetailID, EntityID, Qty, UnitPrice) VALUES (161, 16, '8-1', 'P8', 4, 2.5)")
        db.Sql.ExecuteNonQuery("INSERT INTO GroupPacking (PackingNoteDetailID, EntityID) VALUES (161, 'BOX')")
        ' The empty list passes no releases to the posting.
        Assert.True(New AlrenorCommon().PackingNotePosting(Ledger.Load("OrderProcessing", "PackingNote", 16), New List(Of String)))
        Assert.Equal({"8-1-01:50:1:", "8-1-02:4:0:2.5"}, Look.Rows(db, "SELECT SalesOrderReleaseID, ReleaseQty, IsBlanket, UnitPrice FROM SalesOrderRelease ORDER BY 1"))
        Assert.Equal({"8-1-02"}, Look.Rows(db, "SELECT SalesOrderReleaseID FROM PackingNoteDetail"))
        Assert.Equal({"8-1-02"}, Look.Rows(db, "SELECT SalesOrderReleaseID FROM GroupPacking"))
    End Sub

    <Fact>
    Public Sub AttendanceSumsTheHoursInOfficePerDayAndTheRawMaterialReportCountsEachDocumentOnce()
        db.Sql.ExecuteNonQuery("DELETE FROM EmplInOutEvents; DELETE FROM EmployeeMaster; DELETE FROM ReceiptToRelease; DELETE FROM Receipt; DELETE FROM SupplierInvoiceDetail; DELETE FROM SupplierInvoiceMaster; DELETE FROM SupplierPayDetl; DELETE FROM InvoiceMaster WHERE InvoiceID=21")
        db.Sql.ExecuteNonQuery("INSERT INTO EmployeeMaster (EmployeeNo, EmployeeName) VALUES (41, 'Ann')")
        ' On 4 March the employee is in from 08:00 to 12:00 and from 12:30 to 17:00. On 5 March
        ' there is an IN with no OUT after it.
        db.Sql.ExecuteNonQuery("INSERT INTO EmplInOutEvents (EmployeeNo, EventTime, Direction) VALUES (41, '2024-03-04 08:00', 'IN'), (41, '2024-03-04 12:00', 'OUT'), (41, '2024-03-04 12:30', 'IN'), (41, '2024-03-04 17:00', 'OUT'), (41, '2024-03-05 09:00', 'IN')")
        Dim att = AlrenorCommon.AttendanceListData(#3/4/2024#, #3/5/2024#)
        ' The 8.5 hours are 4 + 4.5 from the two pairs on 4 March. The unmatched IN on 5 March
        ' adds nothing, and the employee yields a single row.
        Assert.Equal({"41:Ann:8.50:0.00:8.5:1"}, att.Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", r.ItemArray)).ToArray())
        db.Sql.ExecuteNonQuery("INSERT INTO Receipt (ReceiptID, Date, SupplierID) VALUES (1, '2024-09-10', 3)")
        ' Supplier invoice 11 totals 120, of which 50 is paid below, leaving 70 due.
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, TaxBase, VATAmt, InvoiceAmt) VALUES (11, 100, 20, 120)")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceDetail (SupplierInvoiceDetailID, SupplierInvoiceID, UnitPrice) VALUES (111, 11, 0.123456789), (112, 11, 0.2)")
        ' Both receipt lines of GR1, for 500 and 200, belong to invoice 11 through their invoice
        ' details.
        db.Sql.ExecuteNonQuery("INSERT INTO ReceiptToRelease (ReceiptToReleaseID, ReceiptID, EntityID, Qty, SupplierInvoiceDetailID) VALUES (1, 1, 'GR1', 500, 111), (2, 1, 'GR1', 200, 112)")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierPayDetl (SupplierPayDetlID, SupplierInvoiceID, Amount) VALUES (1, 11, 50)")
        ' Invoice 21 for 30 to partner 3 also falls in September.
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, InvoiceDate, PartnersID, InvoiceAmt) VALUES (21, '2024-09-12', 3, 30)")
        Dim rep = AlrenorCommon.GetRawMatlSupplReportData("GR1", 0, 3, #9/1/2024#, #9/30/2024#)
        ' The price 0.123456789 comes back rounded to 0.12346. Invoice 11's 120 and 70 due (120 −
        ' 50), and invoice 21's 30, appear only on the first row. So each document is counted once
        ' while both receipt lines are still listed.
        Assert.Equal({"1:500:0.12346:11:120:70:21:30", "2:200:0.2:11:::21:"}, rep.Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", {r("ReceiptToReleaseID"), r("Qty"), r("UnitPrice"), r("SupplierInvoiceID"), r("InvoiceAmt"), r("BalDue"), r("InvoiceID"), r("BalDueInvoice")})).ToArray())
    End Sub

    <Fact>
    Public Sub TheDaysReceivedRawMaterialIsSharedOverTheOperationsByTheirNormsAndAFixedNormTakesItsOwn()
        db.Sql.ExecuteNonQuery("DELETE FROM InventoryOperations; DELETE FROM TimeCard; DELETE FROM OperationDetailToMatl; DELETE FROM OperationDetail WHERE ID IN (101, 102); DELETE FROM MfgLot WHERE MfgLotID IN (101, 102); DELETE FROM WorkUnits WHERE WorkUnitsID=10; DELETE FROM Materials WHERE MaterialCode IN ('RM', 'GLUE')")
        db.Sql.ExecuteNonQuery("INSERT INTO Materials (MaterialCode, UnitCode) VALUES ('RM', 'kg'), ('GLUE', 'kg')")
        db.Sql.ExecuteNonQuery("INSERT INTO WorkUnits (WorkUnitsID, DepartmentID) VALUES (10, 3)")
        db.Sql.ExecuteNonQuery("INSERT INTO MfgLot (MfgLotID, ComponentFinish) VALUES (101, 'P1'), (102, 'P2')")
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDetail (ID, MfgLotID) VALUES (101, 101), (102, 102)")
        ' Operation 101 needs 2 of RM per piece and 102 needs 1. GLUE on 102 has FixedNorm set
        ' with a rate of 3.
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDetailToMatl (OperationDetailID, MaterialCode, ExpenseRate, FixedNorm, Distrib) VALUES (101, 'RM', 2, 0, 1), (102, 'RM', 1, 0, 1), (102, 'GLUE', 3, 1, 1)")
        ' Only cards ending on 3 June count: card 1 makes 25 + 5 = 30 on operation 101 and card 2
        ' makes 30 on 102. Card 3 ends on 4 June and is left out.
        db.Sql.ExecuteNonQuery("INSERT INTO TimeCard (ID, OperationDetailID, WorkUnitsID, GoodQty, ScrapQty, EndTime) VALUES (1, 101, 10, 25, 5, '2024-06-03 10:00'), (2, 102, 10, 30, 0, '2024-06-03 14:00'), (3, 102, 10, 99, 0, '2024-06-04 08:00')")
        ' On 3 June department 3 received 45 of RM and 10 of GLUE.
        db.Sql.ExecuteNonQuery("INSERT INTO InventoryOperations (ID, EntityType, EntityID, DepartmentID, OperationCode, Status, Qty, SignQty, Date) VALUES (501, 'Mats', 'RM', 3, 'WHRecv', '1', 45, 45, '2024-06-03'), (502, 'Mats', 'GLUE', 3, 'WHRecv', '1', 10, 10, '2024-06-03')")
        AlrenorCommon.CalcMaterialConsumForDay(#6/3/2024#)
        ' Worked: the norms ask 30 × 2 = 60 for 101 and 30 × 1 = 30 for 102, 90 in all. The 45
        ' received is shared as 45 × 60 / 90 = 30 and 45 × 30 / 90 = 15. GLUE is not shared; it
        ' takes its fixed 3.
        Assert.Equal({"RM:101:-30", "RM:102:-15", "GLUE:102:-3"}, Look.Rows(db, "SELECT EntityID, OperationDetailID, SignQty FROM InventoryOperations WHERE OperationCode='ManufacUsed' ORDER BY ID"))
        AlrenorCommon.CalcMaterialConsumForDay(#6/3/2024#)
        ' Running the same day again leaves the total at 30 + 15 + 3 = 48, so a recalculation
        ' replaces that day's rows instead of adding to them.
        Assert.Equal({"-48"}, Look.Rows(db, "SELECT sum(SignQty) FROM InventoryOperations WHERE OperationCode='ManufacUsed'"))
    End Sub

    <Fact>
    Public Sub ThePackingReportCostsTheMonthsPackedProductsWithTheirMaterialsAndLabourHours()
        db.Sql.ExecuteNonQuery("DELETE FROM InventoryOperations; DELETE FROM TimeCard; DELETE FROM OperationDetail WHERE ID IN (111, 112); DELETE FROM MfgLot WHERE MfgLotID IN (111, 112); DELETE FROM WorkUnits WHERE WorkUnitsID=30; DELETE FROM ComponentStructure WHERE ParentID='PK1'; DELETE FROM exact.ComponentAttr WHERE ComponentID IN ('PK1', 'PK2', 'BULK'); DELETE FROM Component WHERE ID IN ('PK1', 'PK2', 'BULK')")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Description, UnitCode) VALUES ('PK1', 'Packed', 'pcs'), ('PK2', 'Packed by hand', 'pcs'), ('BULK', 'Bulk', 'kg')")
        ' A piece of PK1 uses 0.5 of BULK, while PK2 has no structure.
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentStructure (ID, ParentID, ChildID, Quantity, Serial) VALUES (111, 'PK1', 'BULK', 0.5, 1)")
        ' BULK carries NET_WEIGHT 250.
        db.Sql.ExecuteNonQuery("INSERT INTO exact.ComponentAttr (ComponentID, AttrID, Value) VALUES ('PK1', 'LC_CLIENT', 'X'), ('PK2', 'LC_CLIENT', 'X'), ('BULK', 'NET_WEIGHT', '250'), ('BULK', 'LOT_CODE', 'MT')")
        db.Sql.ExecuteNonQuery("INSERT INTO WorkUnits (WorkUnitsID, DepartmentID) VALUES (30, 3002)")
        db.Sql.ExecuteNonQuery("INSERT INTO MfgLot (MfgLotID, ComponentFinish, LotStatus) VALUES (111, 'PK1', 'Close'), (112, 'PK2', 'Close')")
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDetail (ID, MfgLotID, OrderNum) VALUES (111, 111, 1), (112, 112, 1)")
        ' Card 11 covers 100 of PK1 in March over four hours, and card 12 falls in April. Card 13
        ' packs 20 of PK2 in March over two hours but names no work unit.
        db.Sql.ExecuteNonQuery("INSERT INTO TimeCard (ID, OperationDetailID, WorkUnitsID, GoodQty, ScrapQty, StartTime, EndTime) VALUES (11, 111, 30, 100, 0, '2024-03-10 06:00', '2024-03-10 10:00'), (12, 111, 30, 40, 0, '2024-04-02 06:00', '2024-04-02 07:00'), (13, 112, NULL, 20, 0, '2024-03-11 06:00', '2024-03-11 08:00')")
        ' BULK drawn for operation 111 is 50 in March and 20 in April.
        db.Sql.ExecuteNonQuery("INSERT INTO InventoryOperations (ID, EntityType, EntityID, OperationCode, SignQty, Date, OperationDetailID) VALUES (1, 'Comp', 'BULK', 'ManufacUsed', -50, '2024-03-10', 111), (2, 'Comp', 'BULK', 'ManufacUsed', -20, '2024-04-02', 111)")
        Dim rep = AlrenorCommon.MonthEndPackingReport(#3/1/2024#, #3/31/2024#, 0)
        ' PK1 shows its 100 packed, the 50 of BULK drawn in March only, the 4 hours from 06:00 to
        ' 10:00 and BULK's net weight of 250. PK2 has no main component, and its card without a
        ' work unit adds no hours.
        Assert.Equal({"PK1:100:BULK:50:4:250", "PK2:20:::0:1000"}, rep.Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", {r("EntityID"), r("Qty"), r("MainCompID"), r("MainCompQty"), r("LabourHrs"), r("NetWeight")})).ToArray())
    End Sub

    <Fact>
    Public Sub MonthEndCostingTakesTheMonthsLotsWithTheMaterialsTheyDrewAndMarksFinishedGoods()
        Ledger.Prepare(db)
        db.Sql.ExecuteNonQuery("DELETE FROM InventoryOperations; DELETE FROM TimeCard; DELETE FROM OperationDetail WHERE ID=131; DELETE FROM MfgLot WHERE MfgLotID=131; DELETE FROM exact.ComponentAttr WHERE ComponentID IN ('P13', 'R13'); DELETE FROM Component WHERE ID IN ('P13', 'R13')")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Description, UnitCode, EntityAccKey) VALUES ('P13', 'Product', 'pcs', '303'), ('R13', 'Raw', 'kg', '302')")
        ' Lot 131 of P13 is closed and dated today, so it falls in the month being costed.
        db.Sql.ExecuteNonQuery("INSERT INTO MfgLot (MfgLotID, ComponentFinish, LotStatus, MfgDate) VALUES (131, 'P13', 'Close', CURRENT_DATE)")
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDetail (ID, MfgLotID, OrderNum) VALUES (131, 131, 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO TimeCard (ID, OperationDetailID, GoodQty, ScrapQty, EndTime) VALUES (13, 131, 10, 0, CURRENT_DATE)")
        ' Today 10 good pieces are made and 5 of R13 are drawn for them.
        db.Sql.ExecuteNonQuery("INSERT INTO InventoryOperations (ID, EntityType, EntityID, OperationCode, SignQty, Date, OperationDetailID) VALUES (13, 'Comp', 'R13', 'ManufacUsed', -5, CURRENT_DATE, 131)")
        Dim sg As List(Of GroupedMfgData) = Nothing, err As String = ""
        ' The current year and month are costed, which matches the CURRENT_DATE rows above.
        Dim res = AlrenorCommon.MonthEndCost3(Date.Today.Year, Date.Today.Month, False, sg, err)
        Assert.Equal("", err)
        ' The first table lists the movements: P13 comes in as 10 and R13 goes out as 5, the drawn
        ' SignQty of −5 turned positive.
        Assert.Equal({"P13:10:", "R13::5"}, res.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", {r("EntityID"), r("QtyIn"), r("QtyOut")})).ToArray())
        ' The second table flags P13, the lot's product, as a finished good and leaves R13's flag
        ' empty.
        Assert.Equal({"P13:True", "R13:"}, res.Tables(1).Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", {r("EntityID"), r("IsFinGood")})).ToArray())
    End Sub

End Class
