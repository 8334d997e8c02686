Imports CustCommon

Partial Public Class TelrariaTests

    ' ---- Issue 12: month-end, reports and master data (survey G4 J23-J41)

    <Fact>
    Public Sub CalculateSupplierInvoiceDetailUnitCostCountsTheInvoicesServicesWhenAskedTo()
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierInvoiceMaster; DELETE FROM SupplierInvoiceDetail; DELETE FROM CustomsEntryDetail; DELETE FROM AddExpSupplInv")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, CurrencyID, CurrencyRate) VALUES (1, 'BGN', 1);
            INSERT INTO SupplierInvoiceDetail (SupplierInvoiceDetailID, SupplierInvoiceID, EntityType, Qty, UnitPrice, IsTransport) VALUES (11, 1, 'Comp', 10, 20, 0), (12, 1, 'Mats', 1, 20, 0)")
        ' The service line (20) over the 10 pieces of the only goods line: 2 a piece on top of 20.
        Assert.Equal(22.0, CDbl(TelrariaCommon.CalculateSupplierInvoiceDetailUnitCost(11, False, True, False)), 6)
        Assert.Equal(20.0, CDbl(TelrariaCommon.CalculateSupplierInvoiceDetailUnitCost(11, False, False, False)), 6)
    End Sub
End Class
