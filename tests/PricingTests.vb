Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon

<Collection("db")>
Public Class PricingTests
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    <Fact>
    Public Sub PriceConverterKeepsPiecesMetresAndKilosInStep()
        ' The db collection shares one database across tests, so each test deletes what it reads
        ' before inserting its own rows.
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM exact.ComponentAttr")
        ' Component P1 has a length attribute of 3 and a net weight of 2.
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID) VALUES ('P1'); INSERT INTO exact.ComponentAttr (ComponentID, AttrID, Value) VALUES ('P1', 'LENGTH', '3'), ('P1', 'NET_WEIGHT', '2')")
        Dim dt As New DataTable()
        For Each c In {"ComponentID", "UnitPrice", "PerM", "PerKg", "Len"}
            dt.Columns.Add(c, If(c = "ComponentID", GetType(String), GetType(Double)))
        Next
        Dim r = dt.Rows.Add("P1", 12, DBNull.Value, DBNull.Value, 4)
        ' length from the row, weight from the component
        Dim conv As New PriceConverter("ComponentID", "UnitPrice", "PerM", "PerKg", "Len", Nothing)
        conv.UnitPriceUpdated(r)
        ' 12 per piece over the row's 4 m gives 3 per metre, and over the component's 2 kg gives 6
        ' per kilo; the component's length of 3 is not used.
        Assert.Equal({3.0, 6.0}, {CDbl(r("PerM")), CDbl(r("PerKg"))})
        r("PerKg") = 5
        conv.UnitPricePerKgUpdated(r)
        ' 5 per kilo times 2 kg gives a unit price of 10, which over 4 m is 2.5 per metre.
        Assert.Equal({10.0, 2.5}, {CDbl(r("UnitPrice")), CDbl(r("PerM"))})
        r("PerM") = 4
        conv.UnitPricePerMeterUpdated(r)
        ' 4 per metre times 4 m gives 16, and 16 over 2 kg gives 8 per kilo.
        Assert.Equal({16.0, 8.0}, {CDbl(r("UnitPrice")), CDbl(r("PerKg"))})
        ' no length: the unit price stays
        r("Len") = 0
        r("PerM") = 1
        conv.UnitPricePerMeterUpdated(r)
        ' With a length of 0, the per-metre change leaves the unit price at 16 from the step
        ' before.
        Assert.Equal(16.0, CDbl(r("UnitPrice")))
    End Sub

    <Fact>
    Public Sub DeletePriceMarksTheSelectedRowsOnlyWhenConfirmed()
        Dim grid As New DataTable()
        grid.Columns.Add("ComponentID")
        grid.Columns.Add("RowState")
        grid.Rows.Add("P1", "")
        grid.Rows.Add("P2", "")
        Dim data As New ActionData(grid.DefaultView)
        ' Only the first row stays selected, so the second row must keep an empty RowState in both
        ' runs.
        data.SelectedRows.RemoveAt(1)
        ' Declining the confirmation must leave every RowState unchanged.
        Dialogs.Answering(DialogResult.No, Sub() PriceHelper.DeletePrice(data))
        Assert.Equal({"", ""}, grid.Rows.Cast(Of DataRow).Select(Function(x) x("RowState")))
        Dialogs.Answering(DialogResult.Yes, Sub() PriceHelper.DeletePrice(data))
        Assert.Equal({"DeletePrice", ""}, grid.Rows.Cast(Of DataRow).Select(Function(x) x("RowState")))
    End Sub
End Class
