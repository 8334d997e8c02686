Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon

<Collection("db")>
Public Class DravovexTests2
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    Private Function Rows(sql As String, ParamArray args() As Object) As String()
        Return db.Sql.LoadDataTable(sql, False, args).Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", r.ItemArray.Select(Function(v) If(TypeOf v Is Decimal, CDbl(v).ToString(), v.ToString())))).ToArray()
    End Function

    ''' <summary>What a window says (to show in a failure).</summary>
    Friend Shared Function Texts(c As Control) As String
        Dim msg = c.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(msg Is Nothing, "", CStr(msg.GetValue(c))) & c.Text & " " & String.Join(" ", c.Controls.Cast(Of Control).Select(Function(x) Texts(x)))
    End Function

    <Fact>
    Public Sub InvoicesOfAPeriodArePostedAsInvoicesOrMemos()
        Ledger.Prepare(db, "411", "702", "4532")
        db.Sql.ExecuteNonQuery("DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM Partners")
        db.Sql.ExecuteNonQuery("INSERT INTO Partners (PartnersID, ClientAccKey) VALUES (8, '411')")
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, CompanyID, PartnersID, InvoiceDate, InvoiceType, CountingType, InvoiceAmt, VATAmt, CurrencyRate) VALUES " &
            "(1, 1, 8, CURRENT_DATE, 'I', 'BG', 60, 12, 1), (2, 1, 8, CURRENT_DATE, 'C', 'BG', 10, 2, 1), (3, 2, 8, CURRENT_DATE, 'I', 'BG', 5, 0, 1), (4, 1, 8, CURRENT_DATE - 400, 'I', 'BG', 7, 0, 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceDetail (InvoiceDetailID, InvoiceID, EntityID, ProdAccKey, AmountBGN, Qty, CorrQty) VALUES (1, 1, 'P1', '702', 60, 2, 0), (2, 2, 'P1', '702', 10, 0, 1), (3, 3, 'P1', '702', 5, 1, 0), (4, 4, 'P1', '702', 7, 1, 0)")
        Dim shown As New List(Of String)
        UserAnswers.Answering(Sub() DravovexCommon.CountingInvoicesForPeriod(Date.Today, Date.Today, 1), Sub(f)
                                                                                                          shown.Add(Texts(f)) : IO.File.AppendAllText("/tmp/ad2/msg.txt", Texts(f) & vbLf)
                                                                                                          f.DialogResult = DialogResult.No
                                                                                                      End Sub)
        Assert.Equal("", String.Join("|", shown))
        Assert.Equal({"D 411 72", "C 702 60 P1", "C 4532 12"}, Ledger.Journal(db, "Invoice"))
        Assert.Equal({"D 411 -12", "C 702 -10 P1", "C 4532 -2"}, Ledger.Journal(db, "DCMemo"))
        Assert.Equal({"1:Close", "2:Close", "3:", "4:"}, Rows("SELECT InvoiceID, AccStatus FROM InvoiceMaster ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub InvoicePostingRefreshesItsReleasesAndClosesTheInvoiceUnlessRejected()
        db.Sql.ExecuteNonQuery("DELETE FROM ProductAllocations; DELETE FROM SalesOrderRelease; DELETE FROM SalesOrderDetail; DELETE FROM SalesOrderHeader; DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader; DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM CashSales")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderHeader (SalesOrderHeaderID) VALUES (7)")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderDetail (SalesOrderDetailID, SalesOrderHeaderID, ComponentID, EntityType, Status) VALUES ('7-1', 7, 'P1', 'Comp', 'OPEN'), ('7-2', 7, 'P2', 'Comp', 'OPEN')")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderRelease (SalesOrderReleaseID, SalesOrderDetailID, ReleaseQty) VALUES ('7-1-1', '7-1', 10), ('7-2-1', '7-2', 4)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, Status) VALUES (1, 'DONE')")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestDetail (WarehouseRequestHeaderID, SalesOrderReleaseID, Qty) VALUES (1, '7-1-1', 10), (1, '7-2-1', 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, InvoiceType, InvoiceAmt, VATAmt, PaymentStatus, Rejected) VALUES (1, 'I', 100, 20, 'CLOSE', 0), (2, 'I', 50, 0, 'CLOSE', 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceDetail (InvoiceDetailID, InvoiceID, SalesOrderReleaseID) VALUES (1, 1, '7-1-1')")
        db.Sql.ExecuteNonQuery("INSERT INTO CashSales (ID, InvoiceID) VALUES (1, 2)")
        Dim deleted As New DataTable()
        deleted.Columns.Add("SalesOrderReleaseID")
        deleted.Rows.Add("7-2-1")
        Assert.True(DravovexCommon.InvoicePosting(Ledger.Load("OrderProcessing", "Invoice", 1), deleted))
        Assert.Equal({"7-1:CLOSE", "7-2:OPEN"}, Rows("SELECT SalesOrderDetailID, Status FROM SalesOrderDetail ORDER BY 1"))
        Assert.Equal({"7-2-1:3"}, Rows("SELECT SalesOrderReleaseID, Qty FROM ProductAllocations"))
        Assert.True(DravovexCommon.InvoicePosting(Ledger.Load("OrderProcessing", "Invoice", 2), deleted.Clone()))
        Assert.Equal({"1:OPEN:Close", "2:OPEN:"}, Rows("SELECT InvoiceID, PaymentStatus, AccStatus FROM InvoiceMaster ORDER BY 1"))
        Assert.Equal({"1:"}, Rows("SELECT ID, InvoiceID FROM CashSales"))
    End Sub

    <Fact>
    Public Sub ProtocolCountingPostsTheSalesJournalWithThePartnerAndLeavesSCSOpen()
        Ledger.Prepare(db, "401", "602", "4532")
        db.Sql.ExecuteNonQuery("DELETE FROM AccProtocolDetail; DELETE FROM AccProtocol")
        db.Sql.ExecuteNonQuery("INSERT INTO AccProtocol (ID, Type, Date, CompanyID, PartnersID, Amount, VATAmount, IncludeSJ, IncludeDJ, DCBase) VALUES (1, 'VOP', CURRENT_DATE, 1, 8, 100, 20, 1, 1, 0), (2, 'SCS', CURRENT_DATE, 1, 8, 100, 20, 0, 0, 0)")
        Assert.True(DravovexCommon.ProtocolCounting(Ledger.Load("Accounting", "Protocol", 1, "TotalAmt", 120, "RCtVOPAccKey", "401", "RDtVOPAccKey", "602", "RDtVOPQty", 100)))
        Assert.Equal({"D 401 120", "C 602 100", "C 4532 20"}, Ledger.Journal(db, "Protocol"))
        Assert.Equal({"401:AD_PARTNER=8", "602:AD_PARTNER=8"}, Rows("SELECT d.AccountKey, a.AttrID || '=' || a.Value FROM GLJournalDetailAttr a JOIN GLJournalDetail d ON d.ID=a.GLJournalDetailID ORDER BY 1"))
        UserAnswers.Answering(Sub() Assert.True(DravovexCommon.ProtocolCounting(Ledger.Load("Accounting", "Protocol", 2))), UserAnswers.Reply(DialogResult.OK))
        Assert.Equal({"1:Close", "2:"}, Rows("SELECT ID, AccStatus FROM AccProtocol ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub ASupplierInvoiceIsPostedToSupplierVATAndExpenseWithThePartner()
        Ledger.Prepare(db, "401", "602", "4531")
        db.Sql.ExecuteNonQuery("UPDATE Company SET PurchaseVATAccKey='4531'")
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierInvoiceDetail; DELETE FROM SupplierInvoiceMaster")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, InvoiceType, CountingType, InvoiceDate, CompanyID, SupplierID) VALUES (3, 'I', 'BG', CURRENT_DATE, 1, 8)")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceDetail (SupplierInvoiceID, EntityID, ProdAccKey, AmountBGN, Qty) VALUES (3, 'M1', '602', 100, 4)")
        Assert.True(DravovexCommon.SupplInvoiceCounting(Ledger.Load("Purchasing", "SupplierInvoice", 3, "SupplAccKey", "401", "SupplAmtCt", 120, "SupplQtyCt", 120, "VATAmtDCBG", 20)))
        Assert.Equal({"C 401 120", "D 4531 20", "D 602 100 M1"}, Ledger.Journal(db, "SupplInv"))
        Assert.Equal({"401:AD_PARTNER=8"}, Rows("SELECT d.AccountKey, a.AttrID || '=' || a.Value FROM GLJournalDetailAttr a JOIN GLJournalDetail d ON d.ID=a.GLJournalDetailID ORDER BY 1"))
        Assert.Equal({"Close"}, Rows("SELECT AccStatus FROM SupplierInvoiceMaster"))
    End Sub

    <Fact>
    Public Sub TheCashSalesFooterSumsWeightAndAmountPerProductCategory()
        Dim dt As New DataTable()
        dt.Columns.Add("ProductCategoryCode")
        For Each c In {"Amount", "NetWeight", "Lenght"}
            dt.Columns.Add(c, GetType(Double))
        Next
        dt.Rows.Add("AL", 10, 2, 6)
        dt.Rows.Add("al", 5, 1.5, 6)
        dt.Rows.Add("PVC", 3, 0.25, 1)
        dt.Rows.Add("ACC", 2, DBNull.Value, DBNull.Value)
        dt.Rows.Add(DBNull.Value, 1, 9, 9)
        Dim footer = DravovexCommon.ReportFooter_CashSales(dt, "")
        Assert.Equal({"Алуминий: 3.50 кг / 15.00 лв.", "ПВЦ: 0.25 кг / 3.00 лв.", "Желязо: 0.00 кг / 0.00 лв.", "Аксесоари: 2.00 лв.", "Други: 1.00 лв.", "Общо: 21.00 лв."},
                     footer.Select(Function(f) f.Caption & ": " & f.Text.Trim()).ToArray())
    End Sub
End Class
