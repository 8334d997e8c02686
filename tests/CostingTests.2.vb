Imports CustCommon
Imports RKbaseCommon

<Collection("db")>
Public Class CostingTests2
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    <Fact>
    Public Sub ProductCostTakesLabourAndTheComponentsCreditedInItsProductionJournalsForTelraria()
        db.Sql.ExecuteNonQuery("DELETE FROM GLJournalDetail; DELETE FROM GLJournalHeader; DELETE FROM Component; DELETE FROM ComponentAttr; DELETE FROM ComponentStructure; DELETE FROM ComponentFolderAccKeys; DELETE FROM ComponentFolder WHERE ID=9100")
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID) VALUES (9100); INSERT INTO ComponentFolderAccKeys (ComponentFolderID, CompanyID, ExpSalaryAccKey) VALUES (9100, 1, '6041')")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, FolderID, EntityAccKey) VALUES ('P', 9100, '3021'), ('C', 9100, '3011'); INSERT INTO ComponentStructure (ParentID, ChildID, Quantity) VALUES ('P', 'C', 2); INSERT INTO ComponentAttr (ComponentID, AttrID, Value) VALUES ('P', 'NET_WEIGHT', '1.5'), ('C', 'NET_WEIGHT', '1')")
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalHeader (ID, Date) VALUES (1, '2024-03-10'), (2, '2024-05-01')")
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalDetail (GLJournalHeaderID, AccountKey, EntityID, DebitAmount, CreditAmount, DebitQty, CreditQty) VALUES (1, '3021', 'P', 100, 0, 10, 0), (1, '6041', NULL, 0, 30, 0, 0), (1, '3011', 'C', 0, 70, 0, 20), (2, '3011', 'C', 0, 5, 0, 1)")
        CommonRes.GlobalSettings("Company") = "telraria"
        ProductCostInfo.DeadLockStack.Clear()
        Dim prods As New Dictionary(Of String, ProductCostInfo)
        Dim p As ProductCostInfo
        Try
            p = New ProductCostInfo("P", "Comp", "3021", #2024-03-01#, #2024-03-31#, prods, "")
        Finally
            CommonRes.GlobalSettings.Remove("Company")
        End Try
        ' the March journal: labour on the salary account, the part as a component; the scrap a piece leaves
        Assert.Equal({100.0, 30.0, 70.0, 0.5}, {p.DebitAmt, p.LaborCostMe, p.Components("C").CreditAmt, p.ScrapReturnWeightPc})
        Assert.Equal("Comp", p.Components("C").ProductInfo.EntityType)
    End Sub
    <Fact>
    Public Sub ManufacturingMarginSetsTheMonthsSalesAgainstTheProductionJournalsOfTheUnit()
        db.Sql.ExecuteNonQuery("DELETE FROM GLJournalDetailAttr; DELETE FROM GLJournalDetail; DELETE FROM GLJournalHeader; DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM Partners; DELETE FROM Component; DELETE FROM ComponentFolderAccKeys; DELETE FROM ComponentFolder WHERE ID=9100")
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID) VALUES (9100); INSERT INTO ComponentFolderAccKeys (ComponentFolderID, CompanyID, ExpSalaryAccKey) VALUES (9100, 1, '6041')")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, FolderID, EntityAccKey, Description) VALUES ('P', 9100, '3021', 'Part'), ('T', 9100, '3040', 'Goods'); INSERT INTO Partners (PartnersID) VALUES (5)")
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, InvoiceDate, PartnersID, InvoiceType) VALUES (1, '2024-03-20', 5, 'I'); INSERT INTO InvoiceDetail (InvoiceDetailID, InvoiceID, EntityID, EntityType, Qty, AmountBGN) VALUES (1, 1, 'P', 'Comp', 2, 50), (2, 1, 'T', 'Comp', 1, 9)")
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalHeader (ID, Date) VALUES (1, '2024-03-10'); INSERT INTO GLJournalDetail (ID, GLJournalHeaderID, AccountKey, EntityID, DebitAmount, CreditAmount, DebitQty, CreditQty) VALUES (1, 1, '3021', 'P', 100, 0, 10, 0), (2, 1, '6041', NULL, 0, 30, 0, 0), (3, 1, '3011', 'C', 0, 70, 0, 20)")
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalDetailAttr (GLJournalDetailID, AttrID, Value) VALUES (1, 'AD_UNIT', 'MAN'), (2, 'AD_UNIT', 'MAN'), (3, 'AD_UNIT', 'MAN')")
        Dim dt = ProductCostInfoManCom.MarginData(#2024-03-01#, #2024-03-31#, "MAN")
        ' the manufactured part only (the goods are the commercial unit's): 2 sold at 25, made 10 for 100 with 30 labour
        Assert.Equal({"3021 P Part 50 2 25 100 10 6"}, dt.Rows.Cast(Of DataRow).Select(Function(r) $"{r("AccKey")} {r("EntityID")} {r("EntityDesc")} {r("Sales")} {r("SalesQty")} {r("SalesUnitPrice")} {r("AmountMfg")} {r("QtyMfg")} {r("DirectLabor")}"))
    End Sub
End Class
