Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon

<Collection("db")>
Public Class DravovexTests3
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    <Fact>
    Public Sub AWriteOffProtocolIsPostedAtTheMonthEndAverageCostBeforeItCloses()
        Ledger.Prepare(db, "304", "6140-00001/01")
        db.Sql.ExecuteNonQuery("DELETE FROM AccProtocolDetail; DELETE FROM AccProtocol; DELETE FROM GLYearEntity")
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalHeader (ID, Date, CompanyCode, Rejected, JournalCode) VALUES (900, CURRENT_DATE, 1, 0, 'Stock')")
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalDetail (GLJournalHeaderID, AccountKey, DebitAmount, DebitQty, CreditAmount, CreditQty) VALUES (900, '304', 150, 30, 0, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO AccProtocol (ID, Type, Date, CompanyID, Amount, VATAmount) VALUES (4, 'MOS', CURRENT_DATE, 1, 20, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO AccProtocolDetail (AccProtocolID, ProdAccKey, Qty, Amount, EntityID) VALUES (4, '304', 4, 20, 'G2')")
        Assert.True(DravovexCommon.ProtocolCounting(Ledger.Load("Accounting", "Protocol", 4)))
        Assert.Equal({"D 6140-00001/01 20", "C 304 20 G2"}, Ledger.Journal(db, "Protocol", "4"))
        Assert.Equal({"Close"}, Look.Rows(db, "SELECT AccStatus FROM AccProtocol"))
    End Sub

End Class
