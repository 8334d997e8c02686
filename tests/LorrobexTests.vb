Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon

''' <summary>
''' Classes in the same xUnit collection never run in parallel, which these tests need because each
''' one deletes and refills shared tables before it asserts.
''' </summary>
<Collection("db")>
Public Class LorrobexTests
    Private ReadOnly db As Database

    ''' <summary>
    ''' Nothing is reset here, so each test clears the tables it reads itself.
    ''' </summary>
    Public Sub New(db As Database)
        Me.db = db
    End Sub

    ''' <summary>A table of the given columns and rows, added to ds when one is given.</summary>
    Friend Shared Function Table(ds As DataSet, name As String, columns As String, ParamArray rows As Object()()) As DataTable
        Dim dt As New DataTable(name)
        ' Names are split on commas only and trimmed when the column is added, so "A, B" and "A,B"
        ' give the same columns.
        Dim names = columns.Split(","c)
        For i = 0 To names.Length - 1
            ' typed as the first row's value
            Dim v = If(rows.Length > 0, rows(0)(i), Nothing)
            ' With no rows, or a Nothing or DBNull first value, the column is String; otherwise it
            ' takes the runtime type of the first row's value, e.g. {12, #2024-02-10#, "bank"}
            ' gives Int32, DateTime and String columns, and later rows must fit those types.
            dt.Columns.Add(names(i).Trim(), If(v Is Nothing OrElse IsDBNull(v), GetType(String), v.GetType()))
        Next
        For Each r In rows
            dt.Rows.Add(r)
        Next
        ' With ds Nothing the table stands alone, as the MfgOrder grid does when only its
        ' DefaultView is wrapped in ActionData.
        If ds IsNot Nothing Then ds.Tables.Add(dt)
        Return dt
    End Function

    ''' <summary>
    ''' The assertions compare COUNT(*) results with Long values such as 0L, so they rely on the
    ''' provider returning counts as Int64.
    ''' </summary>
    Private Function Scalar(sql As String, ParamArray p As Object()) As Object
        Return db.Sql.ExecuteScalar(sql, p)
    End Function

    Private Sub Accounts(ParamArray keys As String())
        ' Clearing first leaves exactly the given keys, each with Year 2024 and CompanyCode 1, the
        ' year of the documents these tests post.
        db.Sql.ExecuteNonQuery("DELETE FROM AccountMaster")
        For Each k In keys
            db.Sql.ExecuteNonQuery("INSERT INTO AccountMaster (AccountKey, Year, CompanyCode) VALUES (@PARAM0, 2024, 1)", k)
        Next
    End Sub

    <Fact>
    Public Sub MergeComponentsRepointsEveryReferenceAndDropsTheOldPart()
        ' MergedComponents is cleared as well, since the merge writes the row there that the last
        ' assertion reads.
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM ComponentStructure; DELETE FROM exact.ComponentAttr; DELETE FROM MfgLot; DELETE FROM MergedComponents")
        ' Lot 2 points at Q, so the test also checks that a reference to another part is left
        ' alone.
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID) VALUES ('P1'), ('P2'); INSERT INTO MfgLot (MfgLotID, ComponentFinish) VALUES (1, 'P1'), (2, 'Q')")
        ' P1 sits on both sides of the structure, as the child of A and as the parent of X, and
        ' has one attribute row.
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentStructure (ID, ParentID, ChildID) VALUES (1, 'A', 'P1'), (2, 'P1', 'X'); INSERT INTO exact.ComponentAttr (ComponentID, AttrID) VALUES ('P1', 'LENGTH')")
        Assert.True(LorrobexCommon.MergeComponents("P1", "P2"))
        Assert.Equal(0L, Scalar("SELECT COUNT(*) FROM Component WHERE ID='P1'"))
        Assert.Equal("P2", Scalar("SELECT ComponentFinish FROM MfgLot WHERE MfgLotID=1"))
        Assert.Equal("Q", Scalar("SELECT ComponentFinish FROM MfgLot WHERE MfgLotID=2"))
        ' AND binds tighter than OR, so this counts the two repointed rows P2→X and A→P2 together.
        Assert.Equal(2L, Scalar("SELECT COUNT(*) FROM ComponentStructure WHERE ParentID='P2' AND ChildID='X' OR ParentID='A' AND ChildID='P2'"))
        ' P1's attribute row is removed, not moved onto P2, which had none.
        Assert.Equal(0L, Scalar("SELECT COUNT(*) FROM exact.ComponentAttr"))
        ' The log keeps the surviving part in ComponentID1 and the dropped one in ComponentID2.
        Assert.Equal("P1", Scalar("SELECT ComponentID2 FROM MergedComponents WHERE ComponentID1='P2'"))
    End Sub

    <Fact>
    Public Sub MergeComponentsRaisesTheErrorOfAFailedMergeAndKeepsBothParts()
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM MergedComponents; INSERT INTO Component (ID) VALUES ('P1'), ('P2')")
        ' A table holding each part once: moving P1's row onto P2 breaks its key.
        db.Sql.ExecuteNonQuery("CREATE TABLE exact.MergeProbe (ComponentID citext PRIMARY KEY); INSERT INTO exact.MergeProbe VALUES ('P1'), ('P2')")
        Try
            ' The failure comes out of MergeComponents as an exception, not as a False result.
            Assert.ThrowsAny(Of Exception)(Function() LorrobexCommon.MergeComponents("P1", "P2"))
            ' Both parts still exist, so P1 is not deleted once a repointing step fails.
            Assert.Equal(2L, Scalar("SELECT COUNT(*) FROM Component WHERE ID IN ('P1', 'P2')"))
        Finally
            ' Dropping the probe in Finally keeps it from failing merges in other tests, even when
            ' an assertion here throws first.
            db.Sql.ExecuteNonQuery("DROP TABLE exact.MergeProbe")
        End Try
    End Sub

    <Fact>
    Public Sub PackingNoteTakesTheLotsInTurnAndReportsAShortage()
        db.Sql.ExecuteNonQuery("DELETE FROM LotMaster; DELETE FROM WarehouseOperations; DELETE FROM PackingNotesDetails; DELETE FROM PackingNotes")
        ' Lots 1 and 2 are in warehouse 5 and lot 3 in warehouse 6.
        db.Sql.ExecuteNonQuery("INSERT INTO LotMaster (LotMasterID, EntityType, EntityID, WarehouseMasterID) VALUES (1, 'Comp', 'P1', 5), (2, 'Comp', 'P1', 5), (3, 'Comp', 'P1', 6)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseOperations (LotMasterID, OperationCode, Qty, SignQty) VALUES (1, 'Recv', 6, 6), (2, 'Recv', 8, 8), (3, 'Recv', 50, 50)")
        ' Detail 7 asks for 10 of P1, and a Sales row of 99 already points at it; the expected 1:6
        ' and 2:4 show that row is replaced and does not lower lot 1's stock.
        db.Sql.ExecuteNonQuery("INSERT INTO PackingNotesDetails (ID, PackingNotesID, Qty, SalesOrderReleaseID, ComponentID) VALUES (7, 3, 10, 'R1', 'P1'); INSERT INTO WarehouseOperations (LotMasterID, OperationCode, Qty, SourceID) VALUES (1, 'Sales', 99, 7)")
        ' The note ships from warehouse 5, which keeps lot 3's 50 pieces out of reach.
        db.Sql.ExecuteNonQuery("INSERT INTO PackingNotes (ID, WarehouseMasterID, ShipDate) VALUES (3, 5, '2024-03-01')")
        Dim ds = Ledger.Load("OrderProcessing", "PackingNotes", 3)
        Dim msg As String = ""
        Assert.True(LorrobexCommon.PackingNoteGetInventory(ds, msg))
        Dim sales = db.Sql.LoadDataTable("SELECT LotMasterID, Qty FROM WarehouseOperations WHERE OperationCode='Sales' AND SourceID=7 ORDER BY LotMasterID", False)
        ' 10 is taken in lot order: all 6 of lot 1, then 4 of lot 2's 8.
        Assert.Equal({"1:6", "2:4"}, sales.Rows.Cast(Of DataRow).Select(Function(r) $"{r(0)}:{CDbl(r(1))}"))
        ' 15 is more than the 6 + 8 = 14 held in warehouse 5.
        ds.Tables("PackingNotesDetails").Rows(0)("Qty") = 15
        Assert.False(LorrobexCommon.PackingNoteGetInventory(ds, msg))
        Assert.Contains("P1", msg)
        ' No Sales row is left at all: the shortage also takes away the 6 and 4 booked by the
        ' first call.
        Assert.Equal(0L, Scalar("SELECT COUNT(*) FROM WarehouseOperations WHERE OperationCode='Sales'"))
    End Sub

    <Fact>
    Public Sub SupplierPaymentPostsTheJournalAndItsReversalWhenVoid()
        db.Sql.ExecuteNonQuery("DELETE FROM Company; DELETE FROM GLJournalHeader")
        ' The closed period ends before both the payment on 2024-02-10 and its voiding on
        ' 2024-02-20.
        db.Sql.ExecuteNonQuery("INSERT INTO Company (CompanyID, ClosedPeriod) VALUES (1, '2023-12-31')")
        Accounts("503", "401")
        Dim ds As New RKbaseDataSet()
        Table(ds, "SupplierPay", "SupplierPayID,PaymentDate,PaymentType,Currency,Status,VoidOn", {12, #2024-02-10#, "bank", "BGN", "void", #2024-02-20#})
        Table(ds, "BankAccounts", "AccountKey", {"503"})
        ' One VIEW row: 100 paid from bank account 503 and 100 set against supplier account 401.
        Table(ds, "VIEW", "Reference,BankAmt,SupplAmt,SupplAccKey", {"R", 100, 100, "401"})
        Assert.True(LorrobexCommon.SupplierPayCounting(ds))
        ' Lines are sorted by journal and account; a null or zero debit is printed as a credit of
        ' CreditAmount.
        Dim lines = db.Sql.LoadDataTable("SELECT h.JournalCode, d.AccountKey, d.DebitAmount, d.CreditAmount FROM GLJournalHeader h JOIN GLJournalDetail d ON d.GLJournalHeaderID=h.ID WHERE h.ReferenceID='12' ORDER BY h.JournalCode, d.AccountKey", False)
        ' SPayment debits the supplier and credits the bank; the void's VSPayment mirrors both
        ' with the same 100.
        Assert.Equal({"SPayment 401 D100", "SPayment 503 C100", "VSPayment 401 C100", "VSPayment 503 D100"},
                     lines.Rows.Cast(Of DataRow).Select(Function(r) $"{r(0)} {r(1)} {If(IsDBNull(r(2)) OrElse CDbl(r(2)) = 0, "C" & CDbl(r(3)), "D" & CDbl(r(2)))}"))
        ' posting again replaces the journals
        LorrobexCommon.SupplierPayCounting(ds)
        Assert.Equal(2L, Scalar("SELECT COUNT(*) FROM GLJournalHeader WHERE ReferenceID='12'"))
        ' once the period is closed, posting again adds nothing
        db.Sql.ExecuteNonQuery("UPDATE Company SET ClosedPeriod='2024-02-29'")
        ' With ClosedPeriod at 2024-02-29 both dates are closed: the call returns False rather
        ' than throwing, and the earlier two journals stay.
        Assert.False(LorrobexCommon.SupplierPayCounting(ds))
        Assert.Equal(2L, Scalar("SELECT COUNT(*) FROM GLJournalHeader WHERE ReferenceID='12'"))
    End Sub

    <Fact>
    Public Sub CustomerPaymentPostsTheFormsTotalsWithDiscountAdjustmentAndAdvance()
        Ledger.Prepare(db, "503", "609", "709", "411", "412")
        ' Receivable 411, discount 609, adjustment 709 and advances 412 are the accounts the
        ' expected journal uses.
        db.Sql.ExecuteNonQuery("UPDATE Company SET ReceivableAccKey='411', DiscountGivenAccKey='609', AdjustmentGivenAccKey='709', AdvancePaymentReceivedAccKey='412'")
        db.Sql.ExecuteNonQuery("DELETE FROM CustomerPay; DELETE FROM BankAccounts")
        db.Sql.ExecuteNonQuery("INSERT INTO BankAccounts (BankAccountID, AccountKey) VALUES (3, '503'); INSERT INTO CustomerPay (CustomerPayID, PaymentDate, BankAccountID) VALUES (15, CURRENT_DATE, 3)")
        ' Form totals: paid 100, discount 5, adjustment 2, advances 30.
        Dim ds = Ledger.Load("OrderProcessing", "CustomerPay", 15, "TotalAmt", 100, "TotalDiscount", 5, "TotalAdjustment", 2, "TotalAdvances", 30)
        ' The setting lives only for the posting; Finally removes it so it does not stay set for
        ' other tests.
        CommonRes.GlobalSettings("AllowMultipleDebitCredit") = True
        Try
            ' Worked: 411 is credited 100 + 5 − 2 − 30 = 73 and 412 gets the 30, so credits of 103
            ' equal debits of 100 + 5 + (−2).
            Assert.True(LorrobexCommon.PaymentCounting(ds))
        Finally
            CommonRes.GlobalSettings.Remove("AllowMultipleDebitCredit")
        End Try
        ' the client is credited with the cash and the discount less the adjustment and the advance
        Assert.Equal({"D 503 100", "D 609 5", "D 709 -2", "C 411 73", "C 412 30"}, Ledger.Journal(db, "Payment", "15"))
    End Sub

    <Fact>
    Public Sub InvoiceCountingPostsClientVatAndProductsAndRefusesAClosedPeriod()
        db.Sql.ExecuteNonQuery("DELETE FROM Company; DELETE FROM GLJournalHeader; DELETE FROM InvoiceMaster")
        ' Only days up to 2023-12-31 are closed, so the February invoice may post.
        db.Sql.ExecuteNonQuery("INSERT INTO Company (CompanyID, ClosedPeriod) VALUES (1, '2023-12-31'); INSERT INTO InvoiceMaster (InvoiceID) VALUES (40)")
        Accounts("411", "702", "703", "245-247-00")
        Dim ds As New RKbaseDataSet()
        Table(ds, "InvoiceMaster", "InvoiceID,InvoiceDate,InvoiceType,Rejected,PostDate,VATAmt,DiscountAmt", {40, #2024-02-01#, "I", False, DBNull.Value, 20, 0})
        Table(ds, "InvoiceDetail", "ShipDate,ProdAccKey,Amount", {#2024-02-05#, "702", 60}, {#2024-02-06#, "703", 40})
        ' The client's 120 is the lines' 60 + 40 plus VAT 20.
        Table(ds, "VIEW", "ClientAccKey,ClientAmtDt", {"411", 120})
        Assert.True(LorrobexCommon.InvoiceCounting(ds))
        ' Each line's debit minus credit, nulls as 0, so credits come out negative.
        Dim lines = db.Sql.LoadDataTable("SELECT d.AccountKey, coalesce(d.DebitAmount,0) - coalesce(d.CreditAmount,0) FROM GLJournalHeader h JOIN GLJournalDetail d ON d.GLJournalHeaderID=h.ID WHERE h.ReferenceID='40' AND h.JournalCode='Invoice' ORDER BY d.AccountKey", False)
        ' Client debited 120; products credited 60 and 40; VAT credited 20 to 245-247-00.
        Assert.Equal({"245-247-00:-20", "411:120", "702:-60", "703:-40"}, lines.Rows.Cast(Of DataRow).Select(Function(r) $"{r(0)}:{CDbl(r(1))}"))
        ' PostDate becomes the earlier shipping date, 2024-02-05, not InvoiceDate 2024-02-01.
        Assert.Equal(#2024-02-05#, CDate(Scalar("SELECT PostDate FROM InvoiceMaster WHERE InvoiceID=40")))
        Assert.Equal("Close", Scalar("SELECT AccStatus FROM InvoiceMaster WHERE InvoiceID=40"))
        ds.Tables("InvoiceMaster").Rows(0)("InvoiceDate") = #2023-12-20#
        ' A date inside the closed period makes InvoiceCounting throw, unlike SupplierPayCounting,
        ' which returns False.
        Assert.ThrowsAny(Of Exception)(Function() LorrobexCommon.InvoiceCounting(ds))
    End Sub

    <Fact>
    Public Sub CDMemoCountingReversesTheClientAndTheLinesBeforeDiscount()
        Ledger.Prepare(db, "411", "702", "703")
        db.Sql.ExecuteNonQuery("DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster")
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, InvoiceDate, InvoiceType) VALUES (41, CURRENT_DATE, 'C')")
        ' InvAmtNoDisc holds the line amounts before discount: 30 and 20.
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceDetail (InvoiceDetailID, InvoiceID, ProdAccKey, InvAmtNoDisc) VALUES (411, 41, '702', 30), (412, 41, '703', 20)")
        Assert.True(LorrobexCommon.CDMemoCounting(Ledger.Load("OrderProcessing", "CreditDebitMemoNew", 41, "ClientAccKey", "411", "ClientAmtDt", 50)))
        ' The client account is credited 50 and each product account debited with its line amount
        ' before discount.
        Assert.Equal({"C 411 50", "D 702 30", "D 703 20"}, Ledger.Journal(db, "DCMemo", "41"))
    End Sub

    <Fact>
    Public Sub CloseMfgOrdersClosesTheSelectedOrdersOnlyWhenConfirmed()
        db.Sql.ExecuteNonQuery("DELETE FROM MfgOrder; INSERT INTO MfgOrder (MfgOrderID, OrderStatus) VALUES (1, 'Open'), (2, 'Open'), (3, 'Open')")
        ' The grid holds orders 1 and 2 only; order 3 stays Open throughout.
        Dim grid = Table(Nothing, "MfgOrder", "MfgOrderID", {1}, {2})
        Dim result As Boolean
        ' The confirmation is answered No: the call returns False and changes no order.
        Dialogs.Answering(DialogResult.No, Sub() result = LorrobexCommon.CloseMfgOrders(New ActionData(grid.DefaultView)))
        Assert.False(result)
        Assert.Equal(0L, Scalar("SELECT COUNT(*) FROM MfgOrder WHERE OrderStatus='CloseUsr'"))
        ' Answered Yes, only the grid's orders move to CloseUsr.
        Dialogs.Answering(DialogResult.Yes, Sub() result = LorrobexCommon.CloseMfgOrders(New ActionData(grid.DefaultView)))
        Assert.True(result)
        Assert.Equal("1,2", String.Join(",", db.Sql.LoadDataTable("SELECT MfgOrderID FROM MfgOrder WHERE OrderStatus='CloseUsr' ORDER BY 1", False).Rows.Cast(Of DataRow).Select(Function(r) r(0))))
    End Sub

    <Fact>
    Public Sub IssueInM2MBooksTheStockOfTheLotsBinAndDropsAnEmptyBin()
        db.Sql.ExecuteNonQuery("DELETE FROM Settings; DELETE FROM inonhd; DELETE FROM intran; DELETE FROM LotMaster; DELETE FROM OperationDetail; DELETE FROM MfgOrder2MfgLot")
        ' The M2M connection string is taken from this application's own configuration, and the
        ' stock tables are then read back through the same database.
        db.Sql.ExecuteNonQuery("INSERT INTO Settings (Name, Value) VALUES ('IssueInM2M', '1'), ('M2M', @PARAM0)", CommonRes.ConfigStr("Conn.ConnectionString"))
        ' MAT1 holds 10 in bins B1 and B2 of location RM and 3 in B1 of FG; lot 1 is located in
        ' bin B1.
        db.Sql.ExecuteNonQuery("INSERT INTO inonhd VALUES ('MAT1', 'B1', 'RM', 10), ('MAT1', 'B2', 'RM', 10), ('MAT1', 'B1', 'FG', 3); INSERT INTO LotMaster (LotMasterID, Location) VALUES (1, 'B1')")
        ' Operation detail 50 belongs to lot 9 with EstWorkUnitsID 7, and lot 9 to order 120;
        ' these make the transaction comment x120-7.
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDetail (ID, MfgLotID, EstWorkUnitsID) VALUES (50, 9, 7); INSERT INTO MfgOrder2MfgLot (MfgOrderID, MfgLotID) VALUES (120, 9)")
        ' Reset here and again in Finally, around the calls that read the Settings rows written
        ' above.
        CommonRes.GlobalSettings = Nothing
        Try
            ' The part is matched regardless of case; −4 comes off lot 1's bin B1 in RM only: 10 →
            ' 6, with B2 unchanged.
            LorrobexCommon.IssueInM2M("mat1", -4, 1, 50)
            Assert.Equal(6D, Scalar("SELECT fonhand FROM inonhd WHERE fbinno='B1' AND flocation='RM'"))
            Assert.Equal(10D, Scalar("SELECT fonhand FROM inonhd WHERE fbinno='B2'"))
            Assert.Equal("x120-7 -4", Scalar("SELECT fcomment || ' ' || fqty::float8 FROM intran"))
            ' The other −6 brings B1 in RM to 0, and the empty row is deleted rather than kept at
            ' zero.
            LorrobexCommon.IssueInM2M("mat1", -6, 1, 50)
            Assert.Equal(0L, Scalar("SELECT COUNT(*) FROM inonhd WHERE fbinno='B1' AND flocation='RM'"))
            ' the bin's stock in another location is left as it was
            Assert.Equal(3D, Scalar("SELECT fonhand FROM inonhd WHERE fbinno='B1' AND flocation='FG'"))
        Finally
            db.Sql.ExecuteNonQuery("DELETE FROM Settings")
            CommonRes.GlobalSettings = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub ReceiveInM2MBooksTheStockOfTheLotsRMBinAndLeavesItsOtherLocations()
        db.Sql.ExecuteNonQuery("DELETE FROM Settings; DELETE FROM inonhd; DELETE FROM intran; DELETE FROM LotMaster")
        db.Sql.ExecuteNonQuery("INSERT INTO Settings (Name, Value) VALUES ('ReceiveInM2M', '1'), ('M2M', @PARAM0)", CommonRes.ConfigStr("Conn.ConnectionString"))
        db.Sql.ExecuteNonQuery("INSERT INTO inonhd VALUES ('MAT1', 'B1', 'RM', 10), ('MAT1', 'B1', 'FG', 3); INSERT INTO LotMaster (LotMasterID, Location) VALUES (1, 'B1')")
        CommonRes.GlobalSettings = Nothing
        Try
            ' +5 books into RM only: 10 → 15, while FG stays 3.
            LorrobexCommon.ReceiveInM2M("mat1", 5, 1, 50)
            Assert.Equal({"FG:3", "RM:15"}, Look.Rows(db, "SELECT flocation, fonhand FROM inonhd ORDER BY 1"))
            ' −15 empties RM, whose row is dropped.
            LorrobexCommon.ReceiveInM2M("mat1", -15, 1, 50)
            Assert.Equal({"FG:3"}, Look.Rows(db, "SELECT flocation, fonhand FROM inonhd ORDER BY 1"))
        Finally
            db.Sql.ExecuteNonQuery("DELETE FROM Settings")
            CommonRes.GlobalSettings = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub RemoveWHOperationFromRequestBalancesAClosedLotAndRecountsTheRequestLine()
        db.Sql.ExecuteNonQuery("DELETE FROM LotMaster; DELETE FROM WarehouseOperations; DELETE FROM WarehouseRequestDetail")
        ' The counter is put at 500, above the IDs 100 and 101 written by hand, since the removal
        ' adds a Balance operation.
        db.Sql.ExecuteNonQuery("INSERT INTO TableCounters VALUES ('WarehouseOperations', 500) ON CONFLICT (TableName) DO UPDATE SET Counter = 500")
        db.Sql.ExecuteNonQuery("INSERT INTO LotMaster (LotMasterID, Closed) VALUES (1, 1); INSERT INTO WarehouseRequestDetail (WarehouseRequestDetailID, Qty) VALUES (30, 7)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseOperations (WarehouseOperationID, LotMasterID, OperationCode, Qty, SignQty, SourceID) VALUES (100, 1, 'WHRequest', 5, 5, 30), (101, 1, 'WHRequest', 2, 2, 30)")
        LorrobexCommon.RemoveWHOperationFromRequest(100)
        Assert.Equal(0L, Scalar("SELECT COUNT(*) FROM WarehouseOperations WHERE WarehouseOperationID=100"))
        ' Removing the +5 from the closed lot adds a Balance row of −5 on it.
        Assert.Equal(-5D, Scalar("SELECT SignQty FROM WarehouseOperations WHERE OperationCode='Balance' AND LotMasterID=1"))
        ' The request line is recounted from what remains: 7 → 2, the quantity of operation 101.
        Assert.Equal(2D, Scalar("SELECT Qty FROM WarehouseRequestDetail WHERE WarehouseRequestDetailID=30"))
    End Sub
End Class
