Imports CustCommon
Imports RKbaseCommon

''' <summary>
''' Same xUnit collection as the other database classes, so these never run in parallel with them.
''' </summary>
<Collection("db")>
Public Class PricingTests3
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    Private Function Rows(sql As String) As String()
        ' Runs the query and formats it with the shared overload below.
        Return Rows(db.Sql.LoadDataTable(sql, False))
    End Function

    Private Shared Function Rows(table As DataTable) As String()
        ' Each row becomes its values joined by spaces: dates as yyyy-MM-dd, Decimals through
        ' Double so 14.00 reads "14", and DBNull as an empty string, which is why an open end date
        ' leaves a trailing space as in "P1 14 2024-09-01 ".
        Return table.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray.Select(Function(v) If(TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd"), If(TypeOf v Is Decimal, CDbl(v).ToString(), v.ToString()))))).ToArray()
    End Function

    <Fact>
    Public Sub DatabaseListPriceIsTheGroupsPerUnitUnderTheListsFormulaPlusThePricedParts()
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM ComponentStructure; DELETE FROM ComponentEntityGroups; DELETE FROM EntityGroup; DELETE FROM PriceList2Component; DELETE FROM PriceListHeader; DELETE FROM FormulaDef; DELETE FROM appmgr.tblPreferences WHERE Name='PriceListGlobalFormulaOperation'")
        ' P1 is priced through price group 4, whose group component is G; K is a kit.
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Type, ClassID) VALUES ('P1', 0, 'P1'), ('G', 2, 'G'), ('K', 2, 'K'); INSERT INTO EntityGroup (ID, ComponentID) VALUES (4, 'G'); INSERT INTO ComponentEntityGroups (ComponentID, EntityGroupType, EntityGroupID, IsProposed) VALUES ('P1', 'PriceGroup', 4, 0)")
        ' K holds 3 of P1 with AddPrice 1, and list 1's global formula is the constant 2.
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentStructure (ParentID, ChildID, Quantity, AddPrice) VALUES ('K', 'P1', 3, 1); INSERT INTO FormulaDef (ID, Text) VALUES (9, '2'); INSERT INTO PriceListHeader (ID, GlobalFormulaID) VALUES (1, 9)")
        ' Worked: P1 is 150 / 100 = 1.5 times 2 = 3; K is its own 1 times 2 plus 3 parts at 3 =
        ' 11; the fifth argument True gives 0, since list 1 has no row for P1 itself.
        db.Sql.ExecuteNonQuery("INSERT INTO PriceList2Component (PriceListID, ComponentID, Price, PriceQty, StartDate) VALUES (1, 'G', 150, 100, '2024-01-01'), (1, 'K', 1, 1, '2024-01-01')")
        ' the group's 1.50 a piece doubled; the kit's own 2 and three parts; a direct look-up skips the group
        Assert.Equal({3.0, 11.0, 0.0}, {PriceHelper.FindComponentUnitPrice(db.Sql, 1, "P1", #2024-03-01#, False, False, False),
                     PriceHelper.FindComponentUnitPrice(db.Sql, 1, "K", #2024-03-01#, False, True, False),
                     PriceHelper.FindComponentUnitPrice(db.Sql, 1, "P1", #2024-03-01#, True, False, False)})
    End Sub

    <Fact>
    Public Sub SavePriceEditsAddsRemovesAndDropsListPrices()
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM PriceList2Component; DELETE FROM PriceListHeader; DELETE FROM EntityToSupplier")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID) VALUES ('P1'), ('P2'), ('P3'); INSERT INTO PriceListHeader (ID) VALUES (1)")
        ' P1 costs 10 from January and 14 from September, P2 5, and P3 7, then 8 from May.
        db.Sql.ExecuteNonQuery("INSERT INTO PriceList2Component (ID, PriceListID, ComponentID, Price, StartDate) VALUES (11, 1, 'P1', 10, '2024-01-01'), (12, 1, 'P1', 14, '2024-09-01'), (13, 1, 'P2', 5, '2024-01-01'), (14, 1, 'P3', 7, '2024-01-01'), (15, 1, 'P3', 8, '2024-05-01')")
        Dim grid As New DataTable()
        For Each c In {"ID:Int32", "PriceListID:Int32", "ComponentID:String", "Price:Double", "Percent:Double", "StartDate:DateTime", "KeepFuturePrices:Boolean", "RowState:String", "PartnersID:Int32"}
            ' Each spec is "Name:Type", so "ID:Int32" makes a System.Int32 column.
            grid.Columns.Add(c.Split(":"c)(0), Type.GetType("System." & c.Split(":"c)(1)))
        Next
        ' New price 12 from June on row 11 with KeepFuturePrices: the January price now ends
        ' 2024-05-31 and the new one ends 2024-08-31, the day before the kept September price.
        grid.Rows.Add(11, 1, "P1", 12, 0, "2024-06-01", True, "Modified", DBNull.Value)
        ' Remove ends P2's price the day before 2024-04-01.
        grid.Rows.Add(13, 1, "P2", 5, 0, "2024-04-01", False, "Remove", DBNull.Value)
        ' DeletePrice drops row 15, so P3's January price of 7 becomes open-ended again.
        grid.Rows.Add(15, 1, "P3", 8, 0, "2024-05-01", False, "DeletePrice", 0)
        Assert.True(PriceHelper.SavePriceEdits(New ActionData(grid.DefaultView)))
        ' P1 12 from June to the kept September price; P2 off the list from April; P3's old price holds again
        Assert.Equal({"P1 10 2024-01-01 2024-05-31", "P1 12 2024-06-01 2024-08-31", "P1 14 2024-09-01 ", "P2 5 2024-01-01 2024-03-31", "P3 7 2024-01-01 "},
                     Rows("SELECT ComponentID, Price, StartDate, EndDate FROM PriceList2Component WHERE coalesce(IsDeleted, 0)=0 ORDER BY 1, 3"))
        ' a price for a product that does not exist stops the save
        grid.Rows.Clear()
        ' No ID, and a component absent from Component.
        grid.Rows.Add(DBNull.Value, 1, "P9", 3, 0, "2024-06-01", False, "Modified", DBNull.Value)
        ' The message box is answered OK and the save returns False.
        Dialogs.Answering(Windows.Forms.DialogResult.OK, Sub() Assert.False(PriceHelper.SavePriceEdits(New ActionData(grid.DefaultView))))
        Assert.Equal(0, CInt(db.Sql.ExecuteScalar("SELECT count(*) FROM PriceList2Component WHERE ComponentID='P9'")))
        ' a grid without a supplier column drops a price as well
        grid.Columns.Remove("PartnersID")
        grid.Rows.Clear()
        ' The row now has eight values to match the eight columns left.
        grid.Rows.Add(14, 1, "P3", 7, 0, "2024-01-01", False, "DeletePrice")
        Assert.True(PriceHelper.SavePriceEdits(New ActionData(grid.DefaultView)))
        ' Counted with IsDeleted as 0, so a dropped price may stay in the table as a flagged row.
        Assert.Equal(0, CInt(db.Sql.ExecuteScalar("SELECT count(*) FROM PriceList2Component WHERE ComponentID='P3' AND coalesce(IsDeleted, 0)=0")))
    End Sub
    <Fact>
    Public Sub SalePriceIsTheProfilesListPriceWithItsFolderMarkupAndThePartnersDiscount()
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM ComponentAttr; DELETE FROM ComponentEntityGroups; DELETE FROM PriceList2Component; DELETE FROM PriceListHeader; DELETE FROM PriceProfile; DELETE FROM PriceProfileDetail; DELETE FROM PriceProfile2PriceList; DELETE FROM Partners; DELETE FROM CurrencyRates; DELETE FROM ComponentFolder WHERE ID IN (9004, 9005); DELETE FROM Currency WHERE ID='EUR'; INSERT INTO Currency (ID) VALUES ('EUR')")
        ' A1 lies in folder 9005, a child of 9004, where the profile's markup is set.
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID, ParentID) VALUES (9004, NULL), (9005, 9004); INSERT INTO Component (ID, UnitCode, FolderID) VALUES ('A1', 'бр', 9005)")
        ' List 1 is active, priced in EUR at 2 BGN; list 2 has Status 0.
        db.Sql.ExecuteNonQuery("INSERT INTO PriceListHeader (ID, Name, Type, Status, Currency, BGNRate) VALUES (1, 'Base', 'S', 1, 'EUR', 2), (2, 'Old', 'S', 0, 'BGN', NULL)")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceList2Component (PriceListID, ComponentID, Price, PriceQty, StartDate) VALUES (1, 'A1', 100, 10, '2024-01-01'), (2, 'A1', 1, 1, '2024-01-01')")
        ' Profile 7 names list 2 first by Serial and list 1 second.
        db.Sql.ExecuteNonQuery("INSERT INTO PriceProfile (ID, Name) VALUES (7, 'Retail'); INSERT INTO PriceProfile2PriceList (PriceProfileID, PriceListID, Serial) VALUES (7, 2, 1), (7, 1, 2)")
        ' Worked: list 1 gives 100 / 10 = 10 EUR × 2 = 20 BGN, so list 2's price of 1 is not used;
        ' FindSalePriceValue returns 20 without the folder's 10%, TryFindSalePriceValue 22 with
        ' it, and partner 33, whose profile is 7, gets 22 − 50% = 11.
        db.Sql.ExecuteNonQuery("INSERT INTO PriceProfileDetail (PriceProfileID, ComponentFolderID, CorrectionPercent) VALUES (7, 9004, 10); INSERT INTO PriceProfileDetail (PartnersID, CorrectionPercent) VALUES (33, -50); INSERT INTO Partners (PartnersID, PriceProfileID) VALUES (33, 7)")
        ' 10 EUR a piece at 2 BGN, 10% on the folder, half of it for the partner
        Assert.Equal({20.0, 22.0, 11.0}, {PriceHelper.FindSalePriceValue(db.Sql, 7, Nothing, Nothing, "A1", "BGN", #2024-03-01#, 1, Nothing, 1),
                     PriceHelper.TryFindSalePriceValue(db.Sql, 7, Nothing, Nothing, "A1", "BGN", #2024-03-01#, 1, Nothing, 1),
                     PriceHelper.TryFindSalePriceValue(db.Sql, Nothing, 33, Nothing, "A1", "BGN", #2024-03-01#, 1, Nothing, 1)})
        ' the database's look-up gives the same prices
        Assert.Equal({"22 Base", "11 Base"}, Rows("SELECT round(Price, 2), PriceSource FROM dbo.FindSalePrice(7, NULL, NULL, 'A1', 'BGN', '2024-03-01', 1, NULL, 1) UNION ALL SELECT round(Price, 2), PriceSource FROM dbo.FindSalePrice(NULL, 33, NULL, 'A1', 'BGN', '2024-03-01', 1, NULL, 1)"))
    End Sub
    <Fact>
    Public Sub SalesComparedWithThePartnersListPriceOfTheMainProduction()
        db.Sql.ExecuteNonQuery("DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM Partners; DELETE FROM Component; DELETE FROM PriceList2Component; DELETE FROM PriceListHeader")
        ' IsLion marks L1 apart from P1, and only P1's line appears in the result.
        db.Sql.ExecuteNonQuery("INSERT INTO Partners (PartnersID, PartnerName) VALUES (5, 'Cust'); INSERT INTO Component (ID, IsLion) VALUES ('P1', 0), ('L1', 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceListHeader (ID, Name, PartnersID, Type) VALUES (3, 'Cust list', 5, 'S'); INSERT INTO PriceList2Component (PriceListID, ComponentID, Price, StartDate) VALUES (3, 'P1', 10, '2024-01-01'), (3, 'L1', 10, '2024-01-01')")
        ' Both lines sell at 12 against the list's 10: P1 two pieces, L1 one.
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, InvoiceNo, InvoiceDate, PartnersID, InvoiceType) VALUES (1, 'F1', '2024-03-05', 5, 'I'); INSERT INTO InvoiceDetail (InvoiceDetailID, InvoiceID, EntityID, UnitPrice, Qty) VALUES (1, 1, 'P1', 12, 2), (2, 1, 'L1', 12, 1)")
        ' For P1: list amount 2 × 10 = 20, sold 24, difference 4, and 4 / 20 = 0.2, with HasDiff
        ' 1.
        Dim dt = TelrariaReports.SalesComparePriceListPrice(#2024-03-01#, #2024-03-31#, "m")
        ' only the main production's line: 24 sold against 20 by the list
        Assert.Equal({"P1 Cust list 10 20 4 0.2 1"}, dt.Rows.Cast(Of DataRow).Select(Function(r) $"{r("EntityID")} {r("PriceListName")} {r("PriceListUnitPrice")} {r("PriceListAmount")} {r("AmountDiff")} {Math.Round(CDbl(r("PctDiff")), 6)} {r("HasDiff")}"))
    End Sub

    ' Prices taken from another list times the coefficient: a component on the grid gets the new price, one not on it
    ' becomes a new line of the grid's list (the action's PriceListID parameter).
    <Fact>
    Public Sub ImportPricesFromAnotherListUpdatesTheGridsLinesAndAddsTheMissingOnesToItsList()
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM PriceList2Component; DELETE FROM PriceListHeader")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Description) VALUES ('P1', 'one'), ('P2', 'two'); INSERT INTO PriceListHeader (ID, Name, Currency) VALUES (2, 'source', 'BGN'), (4, 'target', 'BGN')")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceList2Component (ID, PriceListID, ComponentID, EntityType, Price, StartDate) VALUES (101, 2, 'P1', 'Comp', 12, '2026-01-01'), (102, 2, 'P2', 'Comp', 20, '2026-01-01'), (103, 4, 'P1', 'Comp', 10, '2026-01-01')")
        ' The grid holds list 4's one line, P1 at 10, with empty RowState and a null Description.
        Dim grid = db.Sql.LoadDataTable("SELECT PriceListID, ComponentID, CAST(NULL AS citext) AS Description, Price, StartDate, CAST('' AS citext) AS RowState, false AS KeepFuturePrices FROM PriceList2Component WHERE PriceListID = 4", False)
        Dim data As New ActionData(grid.DefaultView)
        data.Parameters.Add(New Parameter(Of Integer?) With {.Name = "PriceListID", .Value = 4})
        ' The second delegate fills the dialog form: date 2026-03-01, source list 2 and
        ' coefficient 1.5, then closes it with OK.
        UserAnswers.Answering(Sub() PriceHelper.ImportPrices(data),
                              Sub(f)
                                  Dim boxes = Dialogs.Controls(f).ToList()
                                  boxes.OfType(Of Windows.Forms.DateTimePicker)().First().Value = #2026-03-01#
                                  boxes.OfType(Of RKbaseControlLib.RKbaseLookup)().First().Text = "2"
                                  boxes.OfType(Of Windows.Forms.TextBox)().First().Text = "1.5"
                                  f.DialogResult = Windows.Forms.DialogResult.OK
                              End Sub)
        ' P1's 12 × 1.5 = 18 replaces the grid price and keeps its null Description, printed
        ' empty; P2's 20 × 1.5 = 30 comes in as a new line with Description "two"; both take the
        ' dialog's date, RowState Modified and KeepFuturePrices True.
        Assert.Equal({"4 P1  18 2026-03-01 Modified True", "4 P2 two 30 2026-03-01 Modified True"}, Rows(grid))
    End Sub
End Class
