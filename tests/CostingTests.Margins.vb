Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon

''' <summary>
''' Every class in the "db" collection gets the one shared Database fixture, and xUnit never runs
''' two tests of a collection at once, so the DELETE-then-INSERT set-ups below can't interleave with
''' another class's on the same tables.
''' </summary>
<Collection("db")>
Public Class CostingTests2
    Private ReadOnly db As Database

    ''' <summary>
    ''' xUnit passes in the collection's Database instance.
    ''' </summary>
    Public Sub New(db As Database)
        Me.db = db
    End Sub

    <Fact>
    Public Sub ProductCostTakesLabourAndTheComponentsCreditedInItsProductionJournalsForTelraria()
        ' ComponentFolder loses only folder 9100, while the other tables are emptied whole, so
        ' rows from earlier tests can't join into P's journals.
        db.Sql.ExecuteNonQuery("DELETE FROM GLJournalDetail; DELETE FROM GLJournalHeader; DELETE FROM Component; DELETE FROM ComponentAttr; DELETE FROM ComponentStructure; DELETE FROM ComponentFolderAccKeys; DELETE FROM ComponentFolder WHERE ID=9100")
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID) VALUES (9100); INSERT INTO ComponentFolderAccKeys (ComponentFolderID, CompanyID, ExpSalaryAccKey) VALUES (9100, 1, '6041')")
        ' P is stocked on 3021 and C on 3011; the structure asks 2 C per P, and the net weights
        ' match the expected scrap: 2 × 1 − 1.5 = 0.5 a piece.
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, FolderID, EntityAccKey) VALUES ('P', 9100, '3021'), ('C', 9100, '3011'); INSERT INTO ComponentStructure (ParentID, ChildID, Quantity) VALUES ('P', 'C', 2); INSERT INTO ComponentAttr (ComponentID, AttrID, Value) VALUES ('P', 'NET_WEIGHT', '1.5'), ('C', 'NET_WEIGHT', '1')")
        ' Only journal 1 lies in March; journal 2's May credit of 5 on C must stay out of C's 70.
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalHeader (ID, Date) VALUES (1, '2024-03-10'), (2, '2024-05-01')")
        ' Journal 1 debits 10 P for 100, and credits 30 on salary account 6041 (no entity) and 20
        ' C for 70, so 100 = 30 + 70.
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalDetail (GLJournalHeaderID, AccountKey, EntityID, DebitAmount, CreditAmount, DebitQty, CreditQty) VALUES (1, '3021', 'P', 100, 0, 10, 0), (1, '6041', NULL, 0, 30, 0, 0), (1, '3011', 'C', 0, 70, 0, 20), (2, '3011', 'C', 0, 5, 0, 1)")
        CommonRes.GlobalSettings("Company") = "telraria"
        ' DeadLockStack is reached through the type, so it outlives a single test; clearing it
        ' keeps whatever an earlier test left from reaching this one.
        ProductCostInfo.DeadLockStack.Clear()
        Dim prods As New Dictionary(Of String, ProductCostInfo)
        Dim p As ProductCostInfo
        Try
            ' The arguments are entity P of type "Comp" on account 3021, the March period, the
            ' empty product map and an empty last string.
            p = New ProductCostInfo("P", "Comp", "3021", #2024-03-01#, #2024-03-31#, prods, "")
        Finally
            ' The setting is removed in Finally, so a throwing constructor doesn't leave it for
            ' later tests.
            CommonRes.GlobalSettings.Remove("Company")
        End Try
        ' the March journal: labour on the salary account, the part as a component; the scrap a piece leaves
        Assert.Equal({100.0, 30.0, 70.0, 0.5}, {p.DebitAmt, p.LaborCostMe, p.Components("C").CreditAmt, p.ScrapReturnWeightPc})
        Assert.Equal("Comp", p.Components("C").ProductInfo.EntityType)
    End Sub
    ' March 2024: part P, made in unit MAN (10 for 100: 30 labour, 70 of component C), sold 2 for 50 to partner 5 on invoice 1 with goods T of the commercial unit
    Private Sub SellThePartMadeInMarch()
        ' GLJournalDetailAttr, where the AD_UNIT tags live, and InvoiceDetail are emptied too, so
        ' only this sale's rows are left for the unit's reports.
        db.Sql.ExecuteNonQuery("DELETE FROM GLJournalDetailAttr; DELETE FROM GLJournalDetail; DELETE FROM GLJournalHeader; DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM Partners; DELETE FROM Component; DELETE FROM ComponentFolderAccKeys; DELETE FROM ComponentFolder WHERE ID=9100")
        ' This is the same folder and salary account 6041 that the costing test above reads its 30
        ' of labour from.
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID) VALUES (9100); INSERT INTO ComponentFolderAccKeys (ComponentFolderID, CompanyID, ExpSalaryAccKey) VALUES (9100, 1, '6041')")
        ' T sits on 3040, not 3021, and the margin report below leaves it out.
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, FolderID, EntityAccKey, Description) VALUES ('P', 9100, '3021', 'Part'), ('T', 9100, '3040', 'Goods'); INSERT INTO Partners (PartnersID) VALUES (5)")
        ' Invoice 1 (type 'I', March 20) sells 2 P for 50 and 1 T for 9, and both lines are marked
        ' "Comp".
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, InvoiceDate, PartnersID, InvoiceType) VALUES (1, '2024-03-20', 5, 'I'); INSERT INTO InvoiceDetail (InvoiceDetailID, InvoiceID, EntityID, EntityType, Qty, AmountBGN) VALUES (1, 1, 'P', 'Comp', 2, 50), (2, 1, 'T', 'Comp', 1, 9)")
        ' The detail IDs are given explicitly so the next statement can tag the lines by ID.
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalHeader (ID, Date) VALUES (1, '2024-03-10'); INSERT INTO GLJournalDetail (ID, GLJournalHeaderID, AccountKey, EntityID, DebitAmount, CreditAmount, DebitQty, CreditQty) VALUES (1, 1, '3021', 'P', 100, 0, 10, 0), (2, 1, '6041', NULL, 0, 30, 0, 0), (3, 1, '3011', 'C', 0, 70, 0, 20)")
        ' All three lines are tagged AD_UNIT=MAN, the unit that MarginData and UpdatePeriod are
        ' asked for.
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalDetailAttr (GLJournalDetailID, AttrID, Value) VALUES (1, 'AD_UNIT', 'MAN'), (2, 'AD_UNIT', 'MAN'), (3, 'AD_UNIT', 'MAN')")
    End Sub

    <Fact>
    Public Sub ManufacturingMarginSetsTheMonthsSalesAgainstTheProductionJournalsOfTheUnit()
        SellThePartMadeInMarch()
        ' Worked: SalesUnitPrice 25 is 50 / 2, and DirectLabor 6 is 30 of labour over 10 made, 3 a
        ' piece, times 2 sold; AmountMfg and QtyMfg are journal 1's debit of 100 for 10.
        Dim dt = ProductCostInfoManCom.MarginData(#2024-03-01#, #2024-03-31#, "MAN")
        ' the manufactured part only (the goods are the commercial unit's): 2 sold at 25, made 10 for 100 with 30 labour
        Assert.Equal({"3021 P Part 50 2 25 100 10 6"}, dt.Rows.Cast(Of DataRow).Select(Function(r) $"{r("AccKey")} {r("EntityID")} {r("EntityDesc")} {r("Sales")} {r("SalesQty")} {r("SalesUnitPrice")} {r("AmountMfg")} {r("QtyMfg")} {r("DirectLabor")}"))
    End Sub

    <Fact>
    Public Sub UpdatePeriodClearsTheUnitsInvoiceLinesOfThePeriodAndWritesTheMarginsPerPieceCostsTimesTheirQuantity()
        SellThePartMadeInMarch()
        ' one more P in March, S of the unit (account 7021: not in the report) in March, P again in April; MAN's March overheads (with a 614 line): 9 variable (23011), 6 fixed (23020), 3 selling (23022)
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, FolderID, EntityAccKey) VALUES ('S', 9100, '7021'); INSERT INTO InvoiceMaster (InvoiceID, InvoiceDate, PartnersID, InvoiceType) VALUES (2, '2024-04-02', 5, 'I'); INSERT INTO InvoiceDetail (InvoiceDetailID, InvoiceID, EntityID, EntityType, Qty, AmountBGN) VALUES (3, 1, 'P', 'Comp', 1, 25), (4, 1, 'S', 'Comp', 1, 4), (5, 2, 'P', 'Comp', 3, 75)")
        ' Every line starts at 1 in all five cost columns, so a kept row reads "1 1 1 1 1" and a
        ' cleared row comes back NULL.
        db.Sql.ExecuteNonQuery("UPDATE InvoiceDetail SET DirectMaterialCost=1, DirectLabourCost=1, VariableProductionCost=1, DirectSellingCost=1, FixedProductionCost=1")
        ' Property1 files accounts 601, 602 and 603 (2024, company 1) under 23011, 23020 and
        ' 23022.
        db.Sql.ExecuteNonQuery("DELETE FROM AccountMaster; INSERT INTO AccountMaster (AccountKey, Year, Property1, CompanyCode) VALUES ('601', 2024, '23011', 1), ('602', 2024, '23020', 1), ('603', 2024, '23022', 1)")
        ' The 6141 debit of 18 carries no AD_UNIT tag; only the three credits of 9, 6 and 3 are
        ' tagged MAN.
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalHeader (ID, Date, CompanyCode) VALUES (2, '2024-03-15', 1); INSERT INTO GLJournalDetail (ID, GLJournalHeaderID, AccountKey, DebitAmount, CreditAmount) VALUES (4, 2, '6141', 18, 0), (5, 2, '601', 0, 9), (6, 2, '602', 0, 6), (7, 2, '603', 0, 3); INSERT INTO GLJournalDetailAttr (GLJournalDetailID, AttrID, Value) VALUES (5, 'AD_UNIT', 'MAN'), (6, 'AD_UNIT', 'MAN'), (7, 'AD_UNIT', 'MAN')")
        Dim grid = ProductCostInfoManCom.MarginData(#2024-03-01#, #2024-03-31#, "MAN")
        ' Period carries two values, the from date through SetValue and the to date through
        ' SetValue2; ADUnit carries one.
        Dim period As New Parameter With {.Name = "Period"}, unit As New Parameter With {.Name = "ADUnit"}
        period.SetValue(#2024-03-01#) : period.SetValue2(#2024-03-31#) : unit.SetValue("MAN")
        Dim data As New ActionData(grid.DefaultView) With {.Parameters = New List(Of Parameter) From {period, unit}}
        ' Every modal window that UpdatePeriod opens is answered Yes. Row 1 sells 2 P, so it gets
        ' twice the per-piece costs: 14, 6, 6, 2, 4. concat_ws skips NULLs, so the cleared row 4
        ' prints only its ID.
        Dialogs.Answering(DialogResult.Yes, Sub() ProductCostInfoManCom.UpdatePeriod(data))
        ' March's 3 P cost 7 material, 3 labour, 3 variable, 1 selling and 2 fixed a piece (overheads / 3 sold); S is cleared; the goods (COM) and April keep theirs
        Assert.Equal({"1 14 6 6 2 4", "2 1 1 1 1 1", "3 7 3 3 1 2", "4", "5 1 1 1 1 1"}, db.Sql.LoadDataTable("SELECT concat_ws(' ', InvoiceDetailID, DirectMaterialCost, DirectLabourCost, VariableProductionCost, DirectSellingCost, FixedProductionCost) FROM InvoiceDetail ORDER BY InvoiceDetailID", False).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
    End Sub

    <Fact>
    Public Sub MarginReportSetsTheSalesCreditedOnIncomeAgainstTheCostOfTheProductsShippedFromTheAccount()
        SellThePartMadeInMarch()
        ' P's income account 7021: 2 sold for 50 in March, shipped from 3021
        db.Sql.ExecuteNonQuery("UPDATE ComponentFolderAccKeys SET IncomeAccKey='7021' WHERE ComponentFolderID=9100; DELETE FROM AccountMaster; INSERT INTO AccountMaster (AccountKey, Year, CompanyCode) VALUES ('7021', 2024, 1)")
        ' On March 20 journal 2 credits income 7021 with 50 for 2 P and ships the same 2 P out of
        ' 3021 for 20.
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalHeader (ID, Date) VALUES (2, '2024-03-20'); INSERT INTO GLJournalDetail (ID, GLJournalHeaderID, AccountKey, EntityID, DebitAmount, CreditAmount, DebitQty, CreditQty) VALUES (4, 2, '7021', 'P', 0, 50, 0, 2), (5, 2, '3021', 'P', 0, 20, 0, 2)")
        CommonRes.GlobalSettings("Company") = "telraria"
        Dim dt As DataTable
        Try
            dt = ProductCostInfo.MarginData("3021", "", #2024-03-01#, #2024-03-31#, 0, "", "")
        Finally
            CommonRes.GlobalSettings.Remove("Company")
        End Try
        ' DirectMatl 14 and DirectLabor 6 are journal 1's 7 and 3 a piece times the 2 sold, not
        ' the 20 credited on shipment.
        Assert.Equal({"3021 P 50 2 14 6"}, dt.Rows.Cast(Of DataRow).Select(Function(r) $"{r("AccKey")} {r("EntityID")} {r("Sales")} {r("SalesQty")} {r("DirectMatl")} {r("DirectLabor")}"))
        ' A company of neither named kind costs with the same credit query.
        dt = ProductCostInfo.MarginData("3021", "", #2024-03-01#, #2024-03-31#, 0, "", "")
        Assert.Equal({"3021 P 50 2 14 6"}, dt.Rows.Cast(Of DataRow).Select(Function(r) $"{r("AccKey")} {r("EntityID")} {r("Sales")} {r("SalesQty")} {r("DirectMatl")} {r("DirectLabor")}"))
    End Sub

    <Fact>
    Public Sub MarginReport2TellsTheSalesToAPartnerWithAnExternalIDAsInternal()
        SellThePartMadeInMarch()
        ' partner 5 has an external ID (and is of customer type I), partner 6 none; P sold in March 2 for 50 to 5 and 1 for 30 to 6, credited to income 7021
        db.Sql.ExecuteNonQuery("UPDATE Partners SET ExternalID='X5', CustomerType='I'; INSERT INTO Partners (PartnersID) VALUES (6); DELETE FROM ProductGroup WHERE ID=9100; INSERT INTO ProductGroup (ID, Name) VALUES (9100, 'Parts'); UPDATE ComponentFolder SET ProductGroupID=9100 WHERE ID=9100")
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, InvoiceDate, PartnersID, InvoiceType) VALUES (2, '2024-03-25', 6, 'I'); INSERT INTO InvoiceDetail (InvoiceDetailID, InvoiceID, EntityID, EntityType, Qty, AmountBGN) VALUES (3, 2, 'P', 'Comp', 1, 30)")
        db.Sql.ExecuteNonQuery("DELETE FROM AccountMaster; INSERT INTO AccountMaster (AccountKey, Year, CompanyCode) VALUES ('7021', 2024, 1)")
        ' Each header's ReferenceID names its invoice under JournalCode 'Invoice', which ties the
        ' income credit of 50 to invoice 1 (partner 5) and the credit of 30 to invoice 2 (partner
        ' 6).
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalHeader (ID, Date, ReferenceID, JournalCode) VALUES (2, '2024-03-20', 1, 'Invoice'), (3, '2024-03-25', 2, 'Invoice'); INSERT INTO GLJournalDetail (ID, GLJournalHeaderID, AccountKey, EntityID, DebitAmount, CreditAmount, DebitQty, CreditQty) VALUES (4, 2, '7021', 'P', 0, 50, 0, 2), (5, 3, '7021', 'P', 0, 30, 0, 1)")
        CommonRes.GlobalSettings("Company") = "telraria"
        Dim dt As DataTable
        Try
            ' Only the two dates are set; the other arguments are empty strings and zeros.
            dt = ProductCostInfo.MarginData2(#2024-03-01#, #2024-03-31#, "", "", 0, "", "", "", 0, "")
        Finally
            CommonRes.GlobalSettings.Remove("Company")
        End Try
        ' a row per customer type: I (external ID) 2 for 50, all of it SalesIg (customer type I), E 1 for 30; P costs 7 material and 3 labour a piece
        Assert.Equal({"E 30 0 30 1 30 7 3", "I 50 50 0 2 25 14 6"}, dt.Rows.Cast(Of DataRow).Select(Function(r) $"{r("CustomerType2")} {r("Sales")} {r("SalesIg")} {r("SalesExt")} {r("SalesQty")} {r("SalesUnitPrice")} {r("DirectMatl")} {r("DirectLabor")}").OrderBy(Function(x) x))
    End Sub
End Class
