Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon

''' <summary>
''' The tests join the xUnit collection "db", so they share its Database fixture and don't run in
''' parallel with other tests of that collection. Rows stay in the database between tests, so the
''' tests delete rows from the tables they seed before inserting their own.
''' </summary>
<Collection("db")>
Public Class DravovexTests3
    Private ReadOnly db As Database

    ''' <summary>
    ''' xUnit supplies the collection's Database instance each time it builds the class for a test.
    ''' </summary>
    Public Sub New(db As Database)
        Me.db = db
    End Sub

    ''' <summary>
    ''' The stock journal below debits account 304 with 150 for 30 units, an average of 5 a unit.
    ''' Writing off 4 units therefore costs 4 × 5 = 20, the amount the protocol detail carries. The
    ''' posting must succeed, give exactly two journal lines and close the protocol.
    ''' </summary>
    <Fact>
    Public Sub AWriteOffProtocolIsPostedAtTheMonthEndAverageCostBeforeItCloses()
        Ledger.Prepare(db, "304", "6140-00001/01")
        ' Clears protocols and GLYearEntity so that only the rows inserted below feed the posting.
        db.Sql.ExecuteNonQuery("DELETE FROM AccProtocolDetail; DELETE FROM AccProtocol; DELETE FROM GLYearEntity")
        ' This journal entry is not rejected, and its single detail gives account 304 a balance of
        ' 150 for 30 units.
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalHeader (ID, Date, CompanyCode, Rejected, JournalCode) VALUES (900, CURRENT_DATE, 1, 0, 'Stock')")
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalDetail (GLJournalHeaderID, AccountKey, DebitAmount, DebitQty, CreditAmount, CreditQty) VALUES (900, '304', 150, 30, 0, 0)")
        ' Protocol 4, of type MOS, is for 20 with no VAT. Its one detail writes off 4 units of
        ' entity G2 from account 304.
        db.Sql.ExecuteNonQuery("INSERT INTO AccProtocol (ID, Type, Date, CompanyID, Amount, VATAmount) VALUES (4, 'MOS', CURRENT_DATE, 1, 20, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO AccProtocolDetail (AccProtocolID, ProdAccKey, Qty, Amount, EntityID) VALUES (4, '304', 4, 20, 'G2')")
        Assert.True(DravovexCommon.ProtocolCounting(Ledger.Load("Accounting", "Protocol", 4)))
        ' The expense account is debited and stock account 304 is credited together with the
        ' entity code, in the form Ledger.Journal renders protocol 4's lines.
        Assert.Equal({"D 6140-00001/01 20", "C 304 20 G2"}, Ledger.Journal(db, "Protocol", "4"))
        ' With the table cleared above, this is the only protocol row, and it must read Close
        ' after posting.
        Assert.Equal({"Close"}, Look.Rows(db, "SELECT AccStatus FROM AccProtocol"))
    End Sub

    ''' <summary>
    ''' A release's open quantity is what was released less what earlier requests already take.
    ''' 16-1-01 has 5 − 2 = 3, and 16-1-02 has 2 − 2 = 0, so it gets no line. 16-2-01 is fully open
    ''' with 3 but is left out; its component D16.B sits in the other category.
    ''' </summary>
    <Fact>
    Public Sub ASalesOrdersOpenBalancesOfTheWarehousesCategoriesBecomeAWarehouseRequest()
        db.Sql.ExecuteNonQuery("DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader; DELETE FROM SalesOrderRelease; DELETE FROM SalesOrderDetail; DELETE FROM SalesOrderHeader; DELETE FROM Component WHERE ID IN ('D16.A', 'D16.B'); DELETE FROM ComponentFolder WHERE ID IN (161, 162); DELETE FROM ProductCategory WHERE ID IN (161, 162)")
        ' Two categories, each with one folder and one component, so the two order lines differ
        ' only in category.
        db.Sql.ExecuteNonQuery("INSERT INTO ProductCategory (ID, Code) VALUES (161, 'ACC-1'), (162, 'PVC-1')")
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID, ProductCategoryID) VALUES (161, 161), (162, 162)")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, FolderID) VALUES ('D16.A', 161), ('D16.B', 162)")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderHeader (SalesOrderHeaderID, PartnersID) VALUES (16, 4)")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderDetail (SalesOrderDetailID, SalesOrderHeaderID, ComponentID, EntityType) VALUES ('16-1', 16, 'D16.A', 'Comp'), ('16-2', 16, 'D16.B', 'Comp')")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderRelease (SalesOrderReleaseID, SalesOrderDetailID, ReleaseQty) VALUES ('16-1-01', '16-1', 5), ('16-1-02', '16-1', 2), ('16-2-01', '16-2', 3)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, Status) VALUES (160, 'DONE'); INSERT INTO WarehouseRequestDetail (WarehouseRequestHeaderID, SalesOrderReleaseID, Qty) VALUES (160, '16-1-01', 2), (160, '16-1-02', 2)")
        ' Sales order 16 is loaded as a dataset and a request is asked for warehouse 102. The
        ' returned id selects the rows checked below.
        Dim id = DravovexCommon.CreateWrhRequestFromSalesOrder(Ledger.Load("OrderProcessing", "SalesOrder", 16), True, 102)
        ' The header is type S, shipping list type T and status NEW, and it carries the order's
        ' partner 4, order id 16 and the warehouse passed in.
        Assert.Equal({"S:T:NEW:4:16:102"}, Look.Rows(db, "SELECT Type, ShippingListType, Status, PartnersID, SalesOrderHeaderID, WarehouseMasterID FROM WarehouseRequestHeader WHERE WarehouseRequestHeaderID=@PARAM0", id))
        Assert.Equal({"16-1-01:3"}, Look.Rows(db, "SELECT SalesOrderReleaseID, Qty FROM WarehouseRequestDetail WHERE WarehouseRequestHeaderID=@PARAM0", id))
    End Sub

    ''' <summary>
    ''' A single post of transfer request 12 must do all of this: give the lot in 302 a sending
    ''' movement of −4, give a lot in 303 a receiving movement of +4, and create a type T receipt
    ''' into 303 linked to the request and its line.
    ''' </summary>
    <Fact>
    Public Sub ATransferBetweenTransitWarehousesIsSentAndReceivedAtOnce()
        db.Sql.ExecuteNonQuery("DELETE FROM ReceiptToRelease; DELETE FROM Receipt; DELETE FROM WarehouseOperations; DELETE FROM LotMaster; DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader; DELETE FROM WHEmplInCharge")
        ' The current user is made responsible for warehouse 303, the warehouse the transfer is
        ' received into.
        db.Sql.ExecuteNonQuery("INSERT INTO WHEmplInCharge (WHMasterID, EmployeeID) VALUES (303, @PARAM0)", CommonRes.CurrentUser.EmployeeID)
        db.Sql.ExecuteNonQuery("INSERT INTO LotMaster (LotMasterID, LotNo, EntityType, EntityID, WarehouseMasterID) VALUES (601, 'L1', 'Comp', 'P1', 302)")
        ' This seeded receipt has no SourceID, so the assertions below, which keep only rows with
        ' a SourceID, leave it out.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseOperations (LotMasterID, OperationCode, Qty, SignQty) VALUES (601, 'Recv', 10, 10)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, Type, Date, WarehouseMasterID, NewWarehouseMasterID, GivenBy, RequestFrom) VALUES (12, 'T', '2024-05-02', 302, 303, 1, '1')")
        ' The line takes 4 from lot 601 and names machine 6, which the receipt link must carry
        ' over.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestDetail (WarehouseRequestDetailID, WarehouseRequestHeaderID, EntityType, EntityID, Qty, LotMasterID, MachineMasterID) VALUES (121, 12, 'Comp', 'P1', 4, 601, 6)")
        Dim ds = Ledger.Load("Warehouse", "WarehouseRequest", 12)
        Assert.True(New DravovexCommon().WHRequestPost(ds))
        ' The join through LotMaster gives the warehouse of each movement's lot. Ordering by id
        ' puts the sending movement before the receiving one.
        Assert.Equal({"302:WHSent:-4", "303:WHRecv:4"}, Look.Rows(db, "SELECT l.WarehouseMasterID, o.OperationCode, o.SignQty FROM WarehouseOperations o JOIN LotMaster l ON l.LotMasterID=o.LotMasterID WHERE o.SourceID IS NOT NULL ORDER BY o.WarehouseOperationID"))
        ' The receipt is type T into 303 for request 12, and its link keeps the request line's id
        ' 121, entity P1 and machine 6.
        Assert.Equal({"T:303:12:121:P1:6"}, Look.Rows(db, "SELECT r.ReceiptType, r.WarehouseMasterID, r.WarehouseRequestHeaderID, t.WarehouseRequestDetailID, t.EntityID, t.MachineMasterID FROM Receipt r JOIN ReceiptToRelease t ON t.ReceiptID=r.ReceiptID"))
    End Sub

    ''' <summary>
    ''' The line has no lot, so its 12 are drawn from P1's lots in warehouse 302 by age of receipt.
    ''' Lot 612, received earlier, gives all of its 10, and lot 611 gives the remaining 2.
    ''' </summary>
    <Fact>
    Public Sub ALineWithoutALotIsShippedFromTheOldestLotsFirst()
        db.Sql.ExecuteNonQuery("DELETE FROM WarehouseOperations; DELETE FROM LotMaster; DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader")
        ' Both lots are open and approved; only their receipt dates below differ.
        db.Sql.ExecuteNonQuery("INSERT INTO LotMaster (LotMasterID, LotNo, EntityType, EntityID, WarehouseMasterID, Closed, OTKStatus) VALUES (611, 'N', 'Comp', 'P1', 302, 0, 'APPROVED'), (612, 'O', 'Comp', 'P1', 302, 0, 'APPROVED')")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseOperations (LotMasterID, OperationCode, Date, Qty, SignQty) VALUES (611, 'Recv', '2024-04-01', 10, 10), (612, 'Recv', '2024-02-01', 10, 10)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, Type, Date, WarehouseMasterID, GivenBy) VALUES (14, 'I', '2024-05-02', 302, 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestDetail (WarehouseRequestDetailID, WarehouseRequestHeaderID, EntityType, EntityID, Qty) VALUES (141, 14, 'Comp', 'P1', 12)")
        Assert.True(New DravovexCommon().WHRequestPost(Ledger.Load("Warehouse", "WarehouseRequest", 14)))
        ' The two shipments add up to 12, and the older lot is emptied first.
        Assert.Equal({"612:Ship:-10", "611:Ship:-2"}, Look.Rows(db, "SELECT LotMasterID, OperationCode, SignQty FROM WarehouseOperations WHERE SourceID IS NOT NULL ORDER BY WarehouseOperationID"))
    End Sub

    ''' <summary>
    ''' Stock on hand at the cut date is reported in metres. Warehouse 51 holds 10 − 3 = 7 pieces.
    ''' Warehouse 52 holds 4, because its receipt of 9 comes after the cut date. At LENGTH 6 these
    ''' become 42 and 24.
    ''' </summary>
    <Fact>
    Public Sub TheInventoryOfEachOfTheUsersWarehousesStandsBesideTheComponentOnTheCutDate()
        db.Sql.ExecuteNonQuery("DELETE FROM WarehouseOperations; DELETE FROM LotMaster; DELETE FROM WHEmplInCharge; DELETE FROM WarehouseMaster WHERE WarehouseMasterID IN (51, 52); DELETE FROM exact.ComponentAttr WHERE ComponentID='D11.P'; DELETE FROM Component WHERE ID='D11.P'")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseMaster (WarehouseMasterID, WarehouseName) VALUES (51, 'North'), (52, 'South')")
        ' Both warehouses are assigned to the current user, and each becomes its own pair of
        ' columns in the report.
        db.Sql.ExecuteNonQuery("INSERT INTO WHEmplInCharge (WHMasterID, EmployeeID) VALUES (51, @PARAM0), (52, @PARAM0)", CommonRes.CurrentUser.EmployeeID)
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Description, UnitCode) VALUES ('D11.P', 'Profile', 'pcs')")
        db.Sql.ExecuteNonQuery("INSERT INTO exact.ComponentAttr (ComponentID, AttrID, Value) VALUES ('D11.P', 'LENGTH', '6'), ('D11.P', 'NET_WEIGHT', '2')")
        db.Sql.ExecuteNonQuery("INSERT INTO LotMaster (LotMasterID, EntityType, EntityID, WarehouseMasterID) VALUES (1101, 'Comp', 'D11.P', 51), (1102, 'Comp', 'D11.P', 52)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseOperations (LotMasterID, OperationCode, Qty, SignQty, Date) VALUES (1101, 'Recv', 10, 10, '2024-02-01'), (1101, 'Ship', 3, -3, '2024-02-10'), (1102, 'Recv', 4, 4, '2024-02-01'), (1102, 'Recv', 9, 9, '2024-03-01')")
        ' The final "m" comes back as OutUnitCode, with quantities turned from pieces into metres.
        Dim dt = DravovexCommon.Report_AllWarehouseInventory(#2/28/2024#, "D11.P", 0, 0, 0, Nothing, "m")
        ' Each warehouse's columns carry its id as a suffix, and the component has a single row.
        Assert.Equal({"D11.P:North:42:South:24:m"}, dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", {r("ID"), r("WarehouseName_51"), r("QtyOnHand_51"), r("WarehouseName_52"), r("QtyOnHand_52"), r("OutUnitCode")})).ToArray())
    End Sub

    ''' <summary>
    ''' Without a cost price, the cost comes from the book value on account 304: 40 for 4 units is
    ''' 10 a piece. The sale of 5 for 100 then costs 50, 10 over NET_WEIGHT 2 is 5 a kg, and the
    ''' margin is 100 − 50 = 50. The rejected invoice gives no row.
    ''' </summary>
    <Fact>
    Public Sub TheTurnoverDetailCostsEachSaleAtTheBookValueWhenNoCostPriceIsFound()
        Ledger.Prepare(db, "304")
        db.Sql.ExecuteNonQuery("DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM Partners WHERE PartnersID=61; DELETE FROM WarehouseMaster WHERE WarehouseMasterID=61; DELETE FROM exact.ComponentAttr WHERE ComponentID='D11.S'; DELETE FROM Component WHERE ID='D11.S'")
        db.Sql.ExecuteNonQuery("UPDATE Company SET CompanyName='Dravovex'")
        db.Sql.ExecuteNonQuery("DELETE FROM ComponentEntityGroups WHERE ComponentID='D11.S'; DELETE FROM ComponentFolder WHERE ID=611; DELETE FROM ProductCategory WHERE ID=611")
        db.Sql.ExecuteNonQuery("INSERT INTO ProductCategory (ID, Code) VALUES (611, 'PVC'); INSERT INTO ComponentFolder (ID, ProductCategoryID) VALUES (611, 611)")
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentEntityGroups (ComponentID, EntityGroupID) VALUES ('D11.S', 612)")
        db.Sql.ExecuteNonQuery("INSERT INTO Partners (PartnersID, PartnerName, DistributorID) VALUES (61, 'Buyer', 7)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseMaster (WarehouseMasterID, WarehouseName) VALUES (61, 'Shop')")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Description, UnitCode, FolderID, ClassID) VALUES ('D11.S', 'Sash', 'pcs', 611, 'SASH')")
        db.Sql.ExecuteNonQuery("INSERT INTO exact.ComponentAttr (ComponentID, AttrID, Value) VALUES ('D11.S', 'NET_WEIGHT', '2')")
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, InvoiceType, InvoiceNo, InvoiceDate, CompanyID, PartnersID, WarehouseMasterID) VALUES (611, 'I', '611', CURRENT_DATE, 1, 61, 61), (612, 'I', '612', CURRENT_DATE, 1, 61, 61)")
        ' Invoice 612 is rejected, so its 9 pieces for 90 must not appear.
        db.Sql.ExecuteNonQuery("UPDATE InvoiceMaster SET Rejected=1 WHERE InvoiceID=612")
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceDetail (InvoiceDetailID, InvoiceID, EntityType, EntityID, Qty, AmountBGN) VALUES (6111, 611, 'Comp', 'D11.S', 5, 100), (6121, 612, 'Comp', 'D11.S', 9, 90)")
        ' This receipt journal debits 304 with 40 for 4 pieces of D11.S, the book value the cost
        ' falls back on.
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalHeader (ID, Date, CompanyCode, Rejected, JournalCode) VALUES (961, CURRENT_DATE, 1, 0, 'Recv')")
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalDetail (GLJournalHeaderID, AccountKey, DebitAmount, DebitQty, CreditAmount, CreditQty, EntityID) VALUES (961, '304', 40, 4, 0, 0, 'D11.S')")
        ' The filter values repeat the ids seeded above: component D11.S, 611, entity group 612,
        ' class SASH and distributor 7. The slots that take the profile id in the cost-profile
        ' test are Nothing here.
        Dim dt As DataTable = DravovexCommon.OborotDetail(Nothing, Date.Today.AddDays(-1), Date.Today, 1, Nothing, 0, 0, "D11.S", 611, 611, 612, Nothing, Nothing, "SASH", 7)
        Assert.Equal({"D11.S:Buyer:Shop:5:100:10:5:50:50"}, dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", {r("EntityID"), r("PartnerName"), r("WarehouseName"), r("Qty"), r("Amount"), r("UnitCost"), r("UnitCostKg"), r("CostAmount"), r("Margin")})).ToArray())
    End Sub

    ''' <summary>
    ''' Each selected rule's CorrectionPerCent is lowered by the entered 2. Row 1 goes from −5 to
    ''' −7, row 2 keeps its NULL, and row 3, which isn't selected, stays at 4.
    ''' </summary>
    <Fact>
    Public Sub TheSelectedPriceRulesDiscountsAreLoweredByTheEnteredPercent()
        db.Sql.ExecuteNonQuery("DELETE FROM PriceProfileDetail")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceProfileDetail (ID, CorrectionPerCent) VALUES (1, -5), (2, NULL), (3, 4)")
        ' The selection handed to the action is a view with only an ID column, holding rows 1 and
        ' 2.
        Dim dt As New DataTable()
        dt.Columns.Add("ID", GetType(Integer))
        dt.Rows.Add(1)
        dt.Rows.Add(2)
        Dim ok As Boolean
        ' The update runs while its prompts are answered in turn: the value 2 is filled in, then
        ' Yes and OK are replied. The method's result is kept in ok.
        UserAnswers.Answering(Sub() ok = DravovexCommon.UpdatePricesCorrections(New ActionData(dt.DefaultView)), UserAnswers.Fill(2D), UserAnswers.Reply(DialogResult.Yes), UserAnswers.Reply(DialogResult.OK))
        Assert.True(ok)
        Assert.Equal({"1:-7", "2:", "3:4"}, Look.Rows(db, "SELECT ID, CorrectionPerCent FROM PriceProfileDetail ORDER BY ID"))
    End Sub

    ''' <summary>
    ''' D10.A's COVER ANOD fits both groups, and it gets D10.G2, the group that names that value.
    ''' D10.B's RAW fits only D10.G1, whose single attribute KIND has no value.
    ''' </summary>
    <Fact>
    Public Sub EachAluminiumProfileGetsTheMostSpecificPriceGroupItsAttributesFit()
        ' Every Type 9 component is deleted, so only the two groups seeded here can be chosen.
        db.Sql.ExecuteNonQuery("DELETE FROM exact.ComponentAttr WHERE ComponentID LIKE 'D10.%'; DELETE FROM Component WHERE ID LIKE 'D10.%'; DELETE FROM Component WHERE Type=9; DELETE FROM ComponentFolder WHERE ID=101; DELETE FROM ProductCategory WHERE ID=101")
        db.Sql.ExecuteNonQuery("INSERT INTO ProductCategory (ID, Code) VALUES (101, 'AL'); INSERT INTO ComponentFolder (ID, ProductCategoryID) VALUES (101, 101)")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Description, FolderID, Type) VALUES ('D10.A', 'Anodised', 101, 1), ('D10.B', 'Raw', 101, 1), ('D10.G1', 'All profiles', NULL, 9), ('D10.G2', 'Anodised profiles', NULL, 9)")
        db.Sql.ExecuteNonQuery("INSERT INTO exact.ComponentAttr (ComponentID, AttrID, Value) VALUES ('D10.A', 'COVER', 'ANOD'), ('D10.B', 'COVER', 'RAW'), ('D10.G1', 'KIND', NULL), ('D10.G2', 'COVER', 'ANOD')")
        Dim dt = DravovexCommon.Report_AluminiumPriceGroups()
        ' The rows are sorted before comparing, so the report's row order doesn't matter.
        Assert.Equal({"D10.A:D10.G2:Anodised profiles", "D10.B:D10.G1:All profiles"}, dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", {r("ID"), r("PriceGroupID"), r("PriceGroupDescription")})).OrderBy(Function(x) x).ToArray())
    End Sub

    ''' <summary>
    ''' One selected advance row is imported. The number "0512345" becomes InvoiceID 512345, of type
    ''' A, for partner 14, whose name and EIK match the row. It goes into warehouse 114, whose
    ''' ExternalID 7 is the last part of AccKey "411, 1, 7". The invoice is for 100 with VAT 20 and
    ''' is settled by a customer payment of −100 marked IMPORT. After the second run there is still
    ''' one invoice and one payment.
    ''' </summary>
    <Fact>
    Public Sub CustomerAdvancesAreImportedAsAdvanceInvoicesPaidAtOnceAndReplacedOnASecondRun()
        db.Sql.ExecuteNonQuery("DELETE FROM CustomerPayDetl; DELETE FROM CustomerPay; DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM Partners WHERE PartnersID=14; DELETE FROM WarehouseMaster WHERE WarehouseMasterID IN (101, 114)")
        db.Sql.ExecuteNonQuery("INSERT INTO Partners (PartnersID, PartnerName, EIK, Status) VALUES (14, 'Buyer Ltd', '555', 'A')")
        ' Only warehouse 114 has an ExternalID, and it is the 7 that ends the row's AccKey.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseMaster (WarehouseMasterID, WarehouseName, ExternalID) VALUES (101, 'Main', NULL), (114, 'Branch', '7')")
        Dim dt As New DataTable()
        For Each c In {"Customer", "EIK", "CurrencyID", "InvoiceNo", "Description", "DetailDescription", "AccKey"}
            dt.Columns.Add(c)
        Next
        dt.Columns.Add("IsRecordSelected", GetType(Boolean))
        dt.Columns.Add("Balance", GetType(Double))
        dt.Columns.Add("InvoiceDate", GetType(Date))
        dt.Columns.Add("DueDate", GetType(Date))
        dt.Columns.Add("InvoiceID", GetType(Long))
        ' The values fill the columns in the order they were added: the seven text columns, then
        ' selection, balance, invoice date and due date. InvoiceID is left empty.
        dt.Rows.Add("Buyer Ltd", "555", "BGN", "0512345", "advance", "goods", "411, 1, 7", True, 100, #1/10/2024#, #1/10/2024#)
        ' Look.Said runs the import and answers its message with OK. The next line repeats the
        ' same import on the same row.
        Look.Said(Sub() DravovexCommon.ImportInvoiceAdvances(New ActionData(dt.DefaultView)), DialogResult.OK)
        Look.Said(Sub() DravovexCommon.ImportInvoiceAdvances(New ActionData(dt.DefaultView)), DialogResult.OK)
        Assert.Equal({"512345:A:14:114:100:20:goods"}, Look.Rows(db, "SELECT m.InvoiceID, m.InvoiceType, m.PartnersID, m.WarehouseMasterID, m.InvoiceAmt, m.VATAmt, d.GoodName FROM InvoiceMaster m JOIN InvoiceDetail d ON d.InvoiceID=m.InvoiceID"))
        Assert.Equal({"14:IMPORT:512345:-100"}, Look.Rows(db, "SELECT p.CustomerID, p.BankStatementNo, d.InvoiceID, d.Amount FROM CustomerPay p JOIN CustomerPayDetl d ON d.CustomerPayID=p.CustomerPayID"))
    End Sub

    ''' <summary>
    ''' Only the receipt of 5 comes before the cut date. 5 pieces at NET_WEIGHT 2 and LENGTH 6 give
    ''' 10 kg and 30 m. NoCost is 1, and the seeded price profile 53 has no price list linked.
    ''' </summary>
    <Fact>
    Public Sub TheInventoryValueListsTheStockOfTheWarehouseWithItsWeightAndLength()
        db.Sql.ExecuteNonQuery("DELETE FROM WarehouseOperations; DELETE FROM LotMaster; DELETE FROM WarehouseMaster WHERE WarehouseMasterID=53; DELETE FROM exact.ComponentAttr WHERE ComponentID='D11.V'; DELETE FROM Component WHERE ID='D11.V'; DELETE FROM ComponentFolder WHERE ID=530; DELETE FROM PriceProfile WHERE ID=53")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceProfile (ID, Name) VALUES (53, 'Cost')")
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID) VALUES (530)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseMaster (WarehouseMasterID, WarehouseName, CompanyID) VALUES (53, 'Yard', 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Description, UnitCode, FolderID) VALUES ('D11.V', 'Bar', 'pcs', 530)")
        db.Sql.ExecuteNonQuery("INSERT INTO exact.ComponentAttr (ComponentID, AttrID, Value) VALUES ('D11.V', 'LENGTH', '6'), ('D11.V', 'NET_WEIGHT', '2')")
        db.Sql.ExecuteNonQuery("INSERT INTO LotMaster (LotMasterID, EntityType, EntityID, WarehouseMasterID) VALUES (1131, 'Comp', 'D11.V', 53)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseOperations (LotMasterID, OperationCode, Qty, SignQty, Date) VALUES (1131, 'Recv', 5, 5, '2024-02-01'), (1131, 'Recv', 7, 7, '2024-04-01')")
        Dim dt = DravovexCommon.Report_InventoryValue(53, 53, #3/1/2024#, 530, 1)
        Assert.Equal({"Yard:D11.V:5:10:30:1"}, dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", {r("WarehouseName"), r("EntityID"), r("Qty"), r("TotalWeight"), r("TotalLength"), r("NoCost")})).ToArray())
    End Sub

    ''' <summary>
    ''' The invoice takes its partner, UNP, company, price list, currency, VAT, terms and order id
    ''' from sales order 15. Its number 7001 comes from the counter handler, and the line's price 7
    ''' and discount 10 come from the order line. The request line of 0 gives no invoice line.
    ''' </summary>
    <Fact>
    Public Sub AShippingNoteBecomesAnInvoiceWithItsOrdersTermsPriceListAndPrices()
        db.Sql.ExecuteNonQuery("DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader; DELETE FROM SalesOrderRelease; DELETE FROM SalesOrderDetail; DELETE FROM SalesOrderHeader")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderHeader (SalesOrderHeaderID, PartnersID, CompanyID, UNP, CurrencyID, Vat, PriceListHeaderID, TermsOfPayment) VALUES (15, 4, 1, 'U15', 'EUR', 20, 2, '45')")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderDetail (SalesOrderDetailID, SalesOrderHeaderID, ComponentID, UnitPrice, Discount) VALUES ('15-1', 15, 'C1', 7, 10)")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderRelease (SalesOrderReleaseID, SalesOrderDetailID, ReleaseQty) VALUES ('15-1-01', '15-1', 5)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, SalesOrderHeaderID, PartnersID, WarehouseMasterID) VALUES (150, 15, 4, 5)")
        ' Two lines for the same release, of 3 and 0; only the 3 reaches the invoice.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestDetail (WarehouseRequestHeaderID, SalesOrderReleaseID, EntityType, EntityID, Qty) VALUES (150, '15-1-01', 'Comp', 'C1', 3), (150, '15-1-01', 'Comp', 'C1', 0)")
        ' The handler fills in the InvoiceNo counter with 7001 and marks the event handled.
        Dim numbering As RKbaseDSManager.CountersEventHandler = Sub(sender, e)
                                                                     e.Counters.Add(New CommonRes.DBCounter With {.CounterName = "InvoiceNo", .CounterVal = 7001})
                                                                     e.Handled = True
                                                                 End Sub
        Dim ds = DravovexCommon.CreateInvoiceFromWarehouseRequest(150, numbering, Nothing)
        ' The new invoice's id is read from the returned dataset and selects the rows asserted
        ' below.
        Dim id = ds.SafeGet("InvoiceMaster", "InvoiceID", 0)
        Assert.Equal({"7001:4:U15:1:2:15:EUR:20:45:NEW"}, Look.Rows(db, "SELECT InvoiceNo, PartnersID, UNP, CompanyID, PriceListHeaderID, SalesOrderHeaderID, CurrencyID, VATPct, TermsCode, Status FROM InvoiceMaster WHERE InvoiceID=@PARAM0", id))
        ' The quantity is the request's 3, not the 5 released on the order.
        Assert.Equal({"1:15-1-01:C1:3:7:10"}, Look.Rows(db, "SELECT LineNo, SalesOrderReleaseID, EntityID, Qty, UnitPrice, DiscountPerCent FROM InvoiceDetail WHERE InvoiceID=@PARAM0", id))
    End Sub

    ''' <summary>
    ''' D10.A's price comes from the list of price group 4. It gets 12 from list 101, not 99 from
    ''' list 102, which has no group. 12 over LENGTH 6 is 2 a metre, and 12 over NET_WEIGHT 2 is 6 a
    ''' kg. D10.B has no price, so it shows 0 and empty fields.
    ''' </summary>
    <Fact>
    Public Sub ThePriceReportGivesEachComponentsGroupPriceAndItsPricePerMetreAndPerKg()
        db.Sql.ExecuteNonQuery("DELETE FROM PriceList2Component; DELETE FROM PriceListHeader; DELETE FROM exact.ComponentAttr WHERE ComponentID LIKE 'D10.%'; DELETE FROM Component WHERE ID LIKE 'D10.%'")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Description, UnitCode) VALUES ('D10.A', 'Profile', 'pcs'), ('D10.B', 'Other', 'pcs')")
        db.Sql.ExecuteNonQuery("INSERT INTO exact.ComponentAttr (ComponentID, AttrID, Value) VALUES ('D10.A', 'LENGTH', '6'), ('D10.A', 'NET_WEIGHT', '2'), ('D10.B', 'ABB', 'XB')")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceListHeader (ID, Currency, Status, Type, PriceGroupID) VALUES (101, 'BGN', 1, 'S', 4), (102, 'BGN', 1, 'S', NULL)")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceList2Component (PriceListID, ComponentID, EntityType, Price, StartDate) VALUES (101, 'D10.A', 'Comp', 12, '2020-01-01'), (102, 'D10.A', 'Comp', 99, '2020-01-01')")
        ' The search text "D10." matches both component ids.
        Dim dt = DravovexCommon.Report_Prices(4, 0, "D10.", "BGN", 0)
        Assert.Equal({"D10.A:12:True:2:6", "D10.B:0:::"}, dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", {r("ID"), r("Price"), r("HasPrice"), r("PricePerMeter"), r("PricePerKg")})).OrderBy(Function(x) x).ToArray())
        ' "XB" appears in D10.B's data only as the value of its ABB attribute, and the search
        ' still finds it.
        Assert.Equal({"D10.B"}, DravovexCommon.Report_Prices(4, 0, "XB", "BGN", 0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ID"))).ToArray())
    End Sub

    <Fact>
    Public Sub ThePriceComparisonCostsEachLineOfTheOrderAtTheCostProfilesPrice()
        db.Sql.ExecuteNonQuery("DELETE FROM SalesOrderRelease; DELETE FROM SalesOrderDetail; DELETE FROM SalesOrderHeader; DELETE FROM PriceList2Component; DELETE FROM PriceListHeader; DELETE FROM PriceProfileDetail; DELETE FROM PriceProfile2PriceList; DELETE FROM PriceProfile WHERE ID=9; DELETE FROM exact.ComponentAttr WHERE ComponentID LIKE 'D7.%'; DELETE FROM Component WHERE ID LIKE 'D7.%'")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Description, UnitCode) VALUES ('D7.A', 'Profile', 'pcs'), ('D7.B', 'Bar', 'pcs')")
        db.Sql.ExecuteNonQuery("INSERT INTO exact.ComponentAttr (ComponentID, AttrID, Value) VALUES ('D7.A', 'LENGTH', '6'), ('D7.A', 'NET_WEIGHT', '1.5'), ('D7.B', 'LENGTH', '6.5')")
        ' The order is CLOSED and has no partner, yet its lines are reported.
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderHeader (SalesOrderHeaderID, CompanyID, CurrencyID, OrderDate, OrderStatus) VALUES (71, 1, 'BGN', '2024-03-01', 'CLOSED')")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderDetail (SalesOrderDetailID, SalesOrderHeaderID, LineNo, ComponentID, UnitPrice, Discount) VALUES ('71-1', 71, 1, 'D7.A', 12, 10), ('71-2', 71, 2, 'D7.B', 13, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderRelease (SalesOrderReleaseID, SalesOrderDetailID, ReleaseQty) VALUES ('71-1-01', '71-1', 10), ('71-2-01', '71-2', 4)")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceListHeader (ID, Name, Type, Status, Currency) VALUES (71, 'Cost', 'S', 1, 'BGN'); INSERT INTO PriceList2Component (PriceListID, ComponentID, Price, StartDate) VALUES (71, 'D7.A', 8, '2024-01-01'), (71, 'D7.B', 15, '2024-01-01')")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceProfile (ID, Name) VALUES (9, 'Cost'); INSERT INTO PriceProfile2PriceList (PriceProfileID, PriceListID, Serial) VALUES (9, 71, 1)")
        Dim dt = DravovexCommon.Report_SalesOrderPriceCompare(71, Nothing, Nothing, Nothing, "", Nothing, Nothing, "A")
        ' 10 at 12 less 10 % is 108, 2 a metre of 6 m; 4 at 13 is 52 against a cost of 60: under cost
        Assert.Equal({"1:D7.A:10:108:2:80:0", "2:D7.B:4:52:2:60:1"}, dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", {r("LineNo"), r("ComponentID"), r("Qty"), r("Amount"), r("UnitPricePerM"), r("AmountCost"), r("UnderCost")})).ToArray())
        ' With partner 4 on the order, the fourth argument acts as a partner filter: 4 keeps both
        ' lines and 5 leaves none.
        db.Sql.ExecuteNonQuery("UPDATE SalesOrderHeader SET PartnersID=4 WHERE SalesOrderHeaderID=71")
        Assert.Equal(2, DravovexCommon.Report_SalesOrderPriceCompare(71, Nothing, Nothing, 4, "", Nothing, Nothing, "A").Rows.Count)
        Assert.Equal(0, DravovexCommon.Report_SalesOrderPriceCompare(71, Nothing, Nothing, 5, "", Nothing, Nothing, "A").Rows.Count)
    End Sub

    ''' <summary>
    ''' Today's invoice id*10+1 to partner id from warehouse id: 5 pieces of the component for 100; price profile id lists
    ''' the component at the price.
    ''' </summary>
    Private Sub SaleOfFivePiecesFor100(id As Integer, componentID As String, price As Decimal)
        ' All invoices are cleared. The partner and warehouse share the id, so for id 62 both are
        ' 62.
        db.Sql.ExecuteNonQuery("DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM Partners WHERE PartnersID=@PARAM0; DELETE FROM WarehouseMaster WHERE WarehouseMasterID=@PARAM0; DELETE FROM exact.ComponentAttr WHERE ComponentID=@PARAM1; DELETE FROM Component WHERE ID=@PARAM1", id, componentID)
        db.Sql.ExecuteNonQuery("DELETE FROM PriceList2Component; DELETE FROM PriceListHeader; DELETE FROM PriceProfileDetail; DELETE FROM PriceProfile2PriceList; DELETE FROM PriceProfile WHERE ID=@PARAM0", id)
        db.Sql.ExecuteNonQuery("INSERT INTO Partners (PartnersID, PartnerName) VALUES (@PARAM0, 'Buyer'); INSERT INTO WarehouseMaster (WarehouseMasterID, WarehouseName) VALUES (@PARAM0, 'Shop')", id)
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Description, UnitCode) VALUES (@PARAM0, 'Sash', 'pcs')", componentID)
        ' For id 62 the invoice's id and number are both 62 × 10 + 1 = 621.
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, InvoiceType, InvoiceNo, InvoiceDate, CompanyID, PartnersID, WarehouseMasterID) VALUES (@PARAM1, 'I', @PARAM1, CURRENT_DATE, 1, @PARAM0, @PARAM0)", id, id * 10 + 1)
        ' The detail id is computed in SQL from the invoice id, so for invoice 621 it is 6211.
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceDetail (InvoiceDetailID, InvoiceID, EntityType, EntityID, Qty, AmountBGN) VALUES (@PARAM1 * 10 + 1, @PARAM1, 'Comp', @PARAM2, 5, 100)", id, id * 10 + 1, componentID)
        ' The price list reuses the id and gives the component the price from a start date long
        ' before today.
        db.Sql.ExecuteNonQuery("INSERT INTO PriceListHeader (ID, Name, Type, Status, Currency) VALUES (@PARAM0, 'Profile', 'S', 1, 'BGN'); INSERT INTO PriceList2Component (PriceListID, ComponentID, Price, StartDate) VALUES (@PARAM0, @PARAM1, @PARAM2, '2020-01-01')", id, componentID, price)
        ' The price profile also reuses the id and lists the price list at serial 1.
        db.Sql.ExecuteNonQuery("INSERT INTO PriceProfile (ID, Name) VALUES (@PARAM0, 'Profile'); INSERT INTO PriceProfile2PriceList (PriceProfileID, PriceListID, Serial) VALUES (@PARAM0, @PARAM0, 1)", id)
    End Sub

    ''' <summary>
    ''' The cost comes from profile 62's price of 12: 5 × 12 = 60 against the invoiced 100, for a
    ''' margin of 40.
    ''' </summary>
    <Fact>
    Public Sub TheTurnoverDetailCostsEachSaleAtTheCostProfilesPriceInItsUnit()
        SaleOfFivePiecesFor100(62, "D11.C", 12)
        ' The value 62 goes into the two slots that the book-value test leaves as Nothing.
        Dim dt As DataTable = DravovexCommon.OborotDetail(Nothing, Date.Today.AddDays(-1), Date.Today, 1, 62, 0, 0, "D11.C", Nothing, Nothing, Nothing, 62, Nothing, Nothing, Nothing)
        Assert.Equal({"D11.C:pcs:5:12:60:40"}, dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", {r("EntityID"), r("UnitCode"), r("Qty"), r("UnitCost"), r("CostAmount"), r("Margin")})).ToArray())
    End Sub

    ''' <summary>
    ''' With 63 also in the next slot, the sale is repriced at the profile's 30 a piece. 5 × 30 =
    ''' 150 replaces the invoiced 100, and 30 over 2 kg gives 15 a kg.
    ''' </summary>
    <Fact>
    Public Sub TheTurnoverDetailRepricesEachSaleAtTheSalesProfileWithItsKgAndMetrePrices()
        SaleOfFivePiecesFor100(63, "D11.K", 30)
        ' Only NET_WEIGHT is added, so the per-kg price is filled and the per-metre price stays
        ' empty.
        db.Sql.ExecuteNonQuery("INSERT INTO exact.ComponentAttr (ComponentID, AttrID, Value) VALUES ('D11.K', 'NET_WEIGHT', '2')")
        Dim dt As DataTable = DravovexCommon.OborotDetail(Nothing, Date.Today.AddDays(-1), Date.Today, 1, 63, 0, 0, "D11.K", Nothing, Nothing, Nothing, 63, 63, Nothing, Nothing)
        ' 30 a piece of 2 kg and no length
        Assert.Equal({"D11.K:30:150:15:"}, dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", {r("EntityID"), r("UnitPrice"), r("Amount"), r("UnitPriceKg"), r("UnitPriceM")})).ToArray())
    End Sub

    ''' <summary>
    ''' The lines' catalogue weights are 4 × 1.5 = 6 kg and 2 × 2.5 = 5 kg. Rounded to the cent,
    ''' their shares of the group amount are 32.73 and 27.27. These add back to the full amount and
    ''' give 8.1825 and 13.635 a piece.
    ''' </summary>
    <Fact>
    Public Sub AnInternalInvoiceFromAShippingNoteIsPricedByItsWeighedGroupAtTheOwnPartnersProfile()
        db.Sql.ExecuteNonQuery("DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader; DELETE FROM GroupedComponentQty; DELETE FROM ComponentEntityGroups; DELETE FROM EntityGroup WHERE ID IN (55, 898)")
        db.Sql.ExecuteNonQuery("DELETE FROM PriceList2Component; DELETE FROM PriceListHeader; DELETE FROM PriceProfileDetail; DELETE FROM PriceProfile2PriceList; DELETE FROM PriceProfile WHERE ID=55; DELETE FROM Partners WHERE PartnersID=1")
        db.Sql.ExecuteNonQuery("DELETE FROM exact.ComponentAttr WHERE ComponentID LIKE 'D5.%'; DELETE FROM Component WHERE ID LIKE 'D5.%'; DELETE FROM ComponentFolder WHERE ID=550; DELETE FROM ProductCategory WHERE ID=550")
        db.Sql.ExecuteNonQuery("INSERT INTO ProductCategory (ID, Code) VALUES (550, 'AL-PR'); INSERT INTO ComponentFolder (ID, ProductCategoryID) VALUES (550, 550)")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Description, FolderID) VALUES ('D5.G', 'Profiles', 550), ('D5.A', 'Profile A', 550), ('D5.B', 'Profile B', 550)")
        db.Sql.ExecuteNonQuery("INSERT INTO exact.ComponentAttr (ComponentID, AttrID, Value) VALUES ('D5.A', 'NET_WEIGHT', '1.5'), ('D5.B', 'NET_WEIGHT', '2.5')")
        ' Group 55 stands for component D5.G, the only component the price list prices. Group 898
        ' has no component, and its links have no group type.
        db.Sql.ExecuteNonQuery("INSERT INTO EntityGroup (ID, ComponentID) VALUES (55, 'D5.G'), (898, NULL)")
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentEntityGroups (ComponentID, EntityGroupType, EntityGroupID, IsProposed) VALUES ('D5.A', 'PriceGroup', 55, 0), ('D5.B', 'PriceGroup', 55, 0), ('D5.A', NULL, 898, 0), ('D5.B', NULL, 898, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceListHeader (ID, Name, Type, Status, Currency) VALUES (55, 'Internal', 'S', 1, 'BGN'); INSERT INTO PriceList2Component (PriceListID, ComponentID, Price, StartDate) VALUES (55, 'D5.G', 5, '2020-01-01')")
        ' Partner 1 carries profile 55, which lists price list 55.
        db.Sql.ExecuteNonQuery("INSERT INTO PriceProfile (ID, Name) VALUES (55, 'Internal'); INSERT INTO PriceProfile2PriceList (PriceProfileID, PriceListID, Serial) VALUES (55, 55, 1); INSERT INTO Partners (PartnersID, PriceProfileID) VALUES (1, 55)")
        ' Weighing 501 records 12 for group component D5.G, and both request lines point to it.
        db.Sql.ExecuteNonQuery("INSERT INTO GroupedComponentQty (ID, WeightedQty, GroupComponentID) VALUES (501, 12, 'D5.G'); INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, WarehouseMasterID) VALUES (55, 5)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestDetail (WarehouseRequestHeaderID, EntityType, EntityID, Qty, GroupedComponentQtyID) VALUES (55, 'Comp', 'D5.A', 4, 501), (55, 'Comp', 'D5.B', 2, 501)")
        ' The returned dataset holds the new invoice, and its InvoiceID selects the lines checked
        ' below.
        Dim ds = DravovexCommon.CreateInvoiceFromWarehouseRequest(55, Nothing, Nothing, True, 1, 55, #3/5/2024#)
        ' 12 kg weighed at 5 a kg is 60, spread over the 11 catalogue kg, the larger line first
        Assert.Equal({"D5.A:4:8.1825", "D5.B:2:13.635"}, Look.Rows(db, "SELECT EntityID, Qty, UnitPrice FROM InvoiceDetail WHERE InvoiceID=@PARAM0 ORDER BY LineNo", ds.SafeGet("InvoiceMaster", "InvoiceID")))
    End Sub

End Class
