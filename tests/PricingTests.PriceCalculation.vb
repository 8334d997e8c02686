Imports CustCommon

<Collection("db")>
Public Class PricingTests2
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    <Fact>
    Public Sub ListPriceIsTheComponentsOrItsGroupsPerUnitPlusItsPricedPartsUnderTheListsFormula()
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM ComponentStructure; DELETE FROM ComponentEntityGroups; DELETE FROM PriceList2Component; DELETE FROM PriceListHeader; DELETE FROM FormulaDef; DELETE FROM appmgr.tblPreferences WHERE Name='PriceListGlobalFormulaOperation'")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Type, ClassID) VALUES ('P1', 2, 'CLS'), ('P2', 2, 'P2'), ('P3', 2, 'P3'), ('P4', 2, 'P4'); INSERT INTO ComponentStructure (ParentID, ChildID, Quantity, AddPrice) VALUES ('P3', 'P2', 2, 1), ('P3', 'P1', 1, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO FormulaDef (ID, Text) VALUES (9, '1.5'); INSERT INTO PriceListHeader (ID, GlobalFormulaID) VALUES (1, NULL), (2, 9)")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceList2Component (PriceListID, ComponentID, Price, PriceQty, StartDate) VALUES (1, 'CLS', 120, 100, '2024-01-01'), (1, 'P2', 10, NULL, '2024-01-01'), (1, 'P2', 12, NULL, '2024-06-01'), (1, 'P3', 5, 1, '2024-01-01'), (2, 'P2', 10, 1, '2024-01-01')")
        Dim price = Function(list As Integer, id As String, sub_ As Boolean) PriceHelper.FindComponentUnitPriceInternal(db.Sql, list, id, #2024-03-01#, False, sub_, True, 1)
        ' the class's price for 100; the price valid on the day; own price and twice the priced part
        Assert.Equal(New Double?() {1.2, 10, 25, 5, Nothing}, {price(1, "P1", False), price(1, "P2", False), price(1, "P3", True), price(1, "P3", False), price(1, "P4", True)})
        ' the list's formula multiplies its price
        Assert.Equal(15.0, price(2, "P2", False))
    End Sub

    <Fact>
    Public Sub LandedUnitCostAddsCustomsAndAShareOfServicesAndExtraInvoices()
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierInvoiceMaster; DELETE FROM SupplierInvoiceDetail; DELETE FROM CustomsEntryDetail; DELETE FROM AddExpSupplInv")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, CurrencyID, CurrencyRate, InvAmtPlusDisc, VATAmt) VALUES (1, 'EUR', 2, 0, 0), (2, 'BGN', 1, 100, 20)")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceDetail (SupplierInvoiceDetailID, SupplierInvoiceID, EntityType, Qty, UnitPrice, IsTransport) VALUES (11, 1, 'Comp', 50, 10, 0), (12, 1, 'Matl', 100, 15, 0), (13, 1, 'Mats', 1, 40, 1), (14, 1, 'Comp', 0, 5, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO CustomsEntryDetail (ID, InvoiceDetailID, Qty, CustomAmount, VATAmount) VALUES (5, 11, 50, 50, 100); INSERT INTO AddExpSupplInv (MainInvoiceID, AddExpInvoiceID, Amount) VALUES (1, 2, 100)")
        ' X 10 EUR at 2, customs 1 a piece, the line's quarter of services 80 BGN and extra invoices 100 BGN over 50
        Dim cost = PriceHelper.CalculateSupplierInvoiceDetailUnitCost(db.Sql, 11, False, False, Nothing)
        Assert.Equal(21.9, cost.Item1, 6)
        Assert.Contains("(UC = X_BGN + T + Add_S + Add_I)", cost.Item2)
        ' with VAT: customs VAT 2 a piece and the extra invoice with its VAT (120)
        Assert.Equal(24.0, PriceHelper.CalculateSupplierInvoiceDetailUnitCost(db.Sql, 11, True, False, Nothing).Item1, 6)
        ' services of the same invoice count the same when taken by type
        Assert.Equal(21.9, PriceHelper.CalculateSupplierInvoiceDetailUnitCost(db.Sql, 11, False, True, Nothing).Item1, 6)
        ' a service line takes no share; no quantity or no line gives 0
        Assert.Equal(80.0, PriceHelper.CalculateSupplierInvoiceDetailUnitCost(db.Sql, 13, False, False, Nothing).Item1, 6)
        Assert.Equal(Tuple.Create(0.0, "Нулево количество във фактурата"), PriceHelper.CalculateSupplierInvoiceDetailUnitCost(db.Sql, 14, False, False, Nothing))
        Assert.Equal(0.0, PriceHelper.CalculateSupplierInvoiceDetailUnitCost(db.Sql, 99, False, False, Nothing).Item1)
    End Sub

    ' A1 bought 10 at 10 BGN in January and 30 at 6 EUR (rate 2, with 30 EUR transport) in February; the rejected
    ' invoice after them counts for nothing. A profile with the one price source asked prices it on 1 March.
    Private Function PurchasePrice(source As String, Optional months As Integer? = Nothing) As Price
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM Partners; DELETE FROM SupplierInvoiceMaster; DELETE FROM SupplierInvoiceDetail; DELETE FROM CustomsEntryDetail; DELETE FROM AddExpSupplInv; DELETE FROM CurrencyRates; DELETE FROM PriceProfile; DELETE FROM PriceProfileDetail; DELETE FROM PriceProfile2PriceList")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, UnitCode) VALUES ('A1', 'бр'); INSERT INTO Partners (PartnersID, PartnerName) VALUES (5, 'Supplier'); INSERT INTO CurrencyRates (CurrencyID, Date, Rate, RateSell) VALUES ('EUR', '2026-02-27', 2.4, 2.5)")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, InvoiceType, InvoiceDate, SupplierID, CompanyID, CurrencyID, CurrencyRate, SecurityStatus) VALUES (1, 'I', '2026-01-10', 5, 1, 'BGN', 1, 'APPROVED'), (2, 'I', '2026-02-20', 5, 1, 'EUR', 2, 'APPROVED'), (3, 'I', '2026-02-25', 5, 1, 'BGN', 1, 'REJECTED')")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceDetail (SupplierInvoiceDetailID, SupplierInvoiceID, EntityID, EntityType, Qty, UnitPrice, IsTransport) VALUES (11, 1, 'A1', 'Comp', 10, 10, 0), (21, 2, 'A1', 'Comp', 30, 6, 0), (22, 2, NULL, 'Mats', 1, 30, 1), (31, 3, 'A1', 'Comp', 1, 100, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceProfile (ID, Name) VALUES (1, 'Purchases'); INSERT INTO PriceProfile2PriceList (PriceProfileID, Serial, SourceType, ParameterF) VALUES (1, 1, @PARAM0, @PARAM1)", source, months)
        Return PriceHelper.FindSalePrice(db.Sql, 1, Nothing, Nothing, "A1", "BGN", #2026-03-01#, 1, Nothing, 1)
    End Function

    <Fact>
    Public Sub SalePriceFromTheLastPurchaseIsTheLatestInvoicesUnitPriceInLeva()
        Dim price = PurchasePrice("LASTPURCHASEPRICE")
        Assert.Equal(12D, price.PriceValue.Value)
        Assert.StartsWith("Фактура 2 от ", price.Notes)
    End Sub

    <Fact>
    Public Sub SalePriceFromThePurchasesOfThePastMonthsIsTheirAveragePriceWeightedByQuantity()
        ' (10 * 10 + 30 * 12) / 40
        Assert.Equal(11.5D, PurchasePrice("PURCHASEPRICEPERIOD", 2).PriceValue.Value)
    End Sub

    <Fact>
    Public Sub SalePriceFromTheLastDeliveryIsItsLandedUnitCostAtTheInvoicesRateOrTheSellRateOfTheDay()
        ' 6 EUR and the transport's 30 EUR over 30 pieces at the invoice's 2, or at the sell rate 2.5
        Assert.Equal({14D, 17.5D}, {PurchasePrice("LASTDELIVEREDVALUE").PriceValue.Value, PurchasePrice("LASTDELIVEREDVALUECUR").PriceValue.Value})
    End Sub
End Class
