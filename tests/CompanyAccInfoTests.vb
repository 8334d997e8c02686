''' <summary>
''' Checks reading the Company row by CompanyID: company 2's name is found, unknown company 3 gives
''' an empty name, and PayableAccKey without an argument yields company 1's key here.
''' </summary>
<Collection("db")>
Public Class CompanyAccInfoTests
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    <Fact>
    Public Sub ReadsTheCompanyRowOfTheGivenCompany()
        db.Sql.ExecuteNonQuery("DELETE FROM Company")
        db.Sql.ExecuteNonQuery("INSERT INTO Company (CompanyID, CompanyName, PayableAccKey) VALUES (1, 'First', '401'), (2, 'Second', '402')")
        Assert.Equal("Second", CustCommon.CompanyAccInfo.CompanyName(2))
        Assert.Equal("", CustCommon.CompanyAccInfo.CompanyName(3))
        Assert.Equal("401", CustCommon.CompanyAccInfo.PayableAccKey())
    End Sub
End Class
