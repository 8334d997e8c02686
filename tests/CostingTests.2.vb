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
End Class
