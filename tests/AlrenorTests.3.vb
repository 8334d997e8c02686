Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon

<Collection("db")>
Public Class AlrenorTests3
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    <Fact>
    Public Sub AComponentsReferencesMoveToTheNewCodeWhoseCodeAndDescriptionAreComposedAgain()
        db.Sql.ExecuteNonQuery("DELETE FROM exact.ComponentAttr WHERE ComponentID IN ('A11.OLD', 'A11.NEW'); DELETE FROM Component WHERE ID IN ('A11.OLD', 'A11.NEW'); DELETE FROM SalesOrderDetail WHERE SalesOrderDetailID='A11'")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Name, Description, Description_Pref, DescriptionEng_Pref, Type) VALUES ('A11.OLD', 'A11.OLD', 'Old', 'Box', 'BoxE', 1), ('A11.NEW', 'A11.NEW', 'New', NULL, NULL, 2)")
        db.Sql.ExecuteNonQuery("INSERT INTO exact.ComponentAttr (ComponentID, AttrID, Value, Serial, IncludeInCode) VALUES ('A11.OLD', 'COLOR', 'R', 1, 1), ('A11.NEW', 'COLOR', 'B', 1, 1), ('A11.NEW', 'SIZE', '10', 2, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderDetail (SalesOrderDetailID, ComponentID) VALUES ('A11', 'A11.OLD')")
        AlrenorCommon.UpdateComponentID("A11.OLD", "A11.NEW")
        Assert.Equal({"A11.NEW"}, Look.Rows(db, "SELECT ComponentID FROM SalesOrderDetail WHERE SalesOrderDetailID='A11'"))
        Assert.Empty(Look.Rows(db, "SELECT ID FROM exact.ComponentAttr WHERE ComponentID='A11.OLD'"))
        Assert.Equal({"A11.NEW-B:Box, B, 10:BoxE, B, 10:1"}, Look.Rows(db, "SELECT Name, Description, DescriptionEng, Type FROM Component WHERE ID='A11.NEW'"))
    End Sub

    <Fact>
    Public Sub AWriteOffProtocolCreditsTheGoodsAtTheirMonthEndAverageCost()
        Ledger.Prepare(db, "304", "6140-00001/01")
        db.Sql.ExecuteNonQuery("DELETE FROM AccProtocolDetail; DELETE FROM AccProtocol; DELETE FROM GLYearEntity")
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalHeader (ID, Date, CompanyCode, Rejected, JournalCode) VALUES (900, CURRENT_DATE, 1, 0, 'Stock')")
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalDetail (GLJournalHeaderID, AccountKey, DebitAmount, DebitQty, CreditAmount, CreditQty) VALUES (900, '304', 100, 40, 0, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO AccProtocol (ID, Type, Date, CompanyID, Amount, VATAmount) VALUES (3, 'MOS', CURRENT_DATE, 1, 7.5, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO AccProtocolDetail (AccProtocolID, ProdAccKey, Qty, Amount, EntityID) VALUES (3, '304', 3, 7.5, 'G1')")
        Assert.True(AlrenorCommon.ProtocolCounting(Ledger.Load("Accounting", "Protocol", 3)))
        Assert.Equal({"D 6140-00001/01 7.5", "C 304 7.5 G1"}, Ledger.Journal(db, "Protocol", "3"))
        Assert.Equal({"Close"}, Look.Rows(db, "SELECT AccStatus FROM AccProtocol"))
    End Sub

    <Fact>
    Public Sub TheContractsReportGetsTheYearOfTheGivenEndDate()
        Dim log = IO.Path.Combine(IO.Path.GetDirectoryName(IO.Path.GetFullPath(ErrHandler.LogFile)), "XmlReports.log")
        AlrenorCommon.ShowContractsReport(5, CObj(#6/1/2024#), "P1", DBNull.Value)
        Assert.EndsWith("Contracts.xml PartnersID=5 EndDate=2024 LC_PRODUCT=P1 Status=", IO.File.ReadAllLines(log).Last())
        For Each f In Application.OpenForms.OfType(Of RKbaseControlLib.frmRep).ToList()
            f.Close()
        Next
    End Sub

End Class
