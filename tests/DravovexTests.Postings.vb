Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon

''' <summary>
''' These tests use the same shared Database fixture and the same one-at-a-time rule as the other
''' "db" classes.
''' </summary>
<Collection("db")>
Public Class DravovexTests2
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    <Fact>
    Public Sub InvoicesOfAPeriodArePostedAsInvoicesOrMemos()
        ' The ledger is prepared with accounts 411, 702 and 4532, the accounts the journal lines
        ' below are checked against.
        Ledger.Prepare(db, "411", "702", "4532")
        db.Sql.ExecuteNonQuery("DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM Partners")
        db.Sql.ExecuteNonQuery("INSERT INTO Partners (PartnersID, ClientAccKey) VALUES (8, '411')")
        ' Of the four invoices, only 1 (type I) and 2 (type C) belong to company 1 and are dated
        ' today; invoice 3 belongs to company 2 and invoice 4 is dated 400 days back.
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, CompanyID, PartnersID, InvoiceDate, InvoiceType, CountingType, InvoiceAmt, VATAmt, CurrencyRate) VALUES " &
            "(1, 1, 8, CURRENT_DATE, 'I', 'BG', 60, 12, 1), (2, 1, 8, CURRENT_DATE, 'C', 'BG', 10, 2, 1), (3, 2, 8, CURRENT_DATE, 'I', 'BG', 5, 0, 1), (4, 1, 8, CURRENT_DATE - 400, 'I', 'BG', 7, 0, 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceDetail (InvoiceDetailID, InvoiceID, EntityID, ProdAccKey, AmountBGN, Qty, CorrQty) VALUES (1, 1, 'P1', '702', 60, 2, 0), (2, 2, 'P1', '702', 10, 0, 1), (3, 3, 'P1', '702', 5, 1, 0), (4, 4, 'P1', '702', 7, 1, 0)")
        ' Said answers No to each window and records one text per window, so an empty list means
        ' no window opened.
        Assert.Empty(Look.Said(Sub() DravovexCommon.CountingInvoicesForPeriod(Date.Today, Date.Today, 1), DialogResult.No))
        ' Invoice 1 debits 411 with 60 + 12 = 72 and credits sales 60 and VAT 12.
        Assert.Equal({"D 411 72", "C 702 60 P1", "C 4532 12"}, Ledger.Journal(db, "Invoice"))
        ' Invoice 2 (type C) posts under DCMemo with the signs turned: −(10 + 2) = −12 on 411.
        Assert.Equal({"D 411 -12", "C 702 -10 P1", "C 4532 -2"}, Ledger.Journal(db, "DCMemo"))
        ' Only the two posted invoices get AccStatus Close; the other two stay empty.
        Assert.Equal({"1:Close", "2:Close", "3:", "4:"}, Look.Rows(db, "SELECT InvoiceID, AccStatus FROM InvoiceMaster ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub InvoicePostingRefreshesItsReleasesAndClosesTheInvoiceUnlessRejected()
        db.Sql.ExecuteNonQuery("DELETE FROM ProductAllocations; DELETE FROM SalesOrderRelease; DELETE FROM SalesOrderDetail; DELETE FROM SalesOrderHeader; DELETE FROM WarehouseRequestDetail; DELETE FROM WarehouseRequestHeader; DELETE FROM InvoiceDetail; DELETE FROM InvoiceMaster; DELETE FROM CashSales")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderHeader (SalesOrderHeaderID) VALUES (7)")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderDetail (SalesOrderDetailID, SalesOrderHeaderID, ComponentID, EntityType, Status) VALUES ('7-1', 7, 'P1', 'Comp', 'OPEN'), ('7-2', 7, 'P2', 'Comp', 'OPEN')")
        db.Sql.ExecuteNonQuery("INSERT INTO SalesOrderRelease (SalesOrderReleaseID, SalesOrderDetailID, ReleaseQty) VALUES ('7-1-1', '7-1', 10), ('7-2-1', '7-2', 4)")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestHeader (WarehouseRequestHeaderID, Status) VALUES (1, 'DONE')")
        ' The DONE warehouse request shipped all 10 of release 7-1-1 but only 1 of the 4 of
        ' release 7-2-1.
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseRequestDetail (WarehouseRequestHeaderID, SalesOrderReleaseID, Qty) VALUES (1, '7-1-1', 10), (1, '7-2-1', 1)")
        ' Both invoices start with PaymentStatus CLOSE; invoice 2 is rejected and is linked to
        ' cash sale 1.
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceMaster (InvoiceID, InvoiceType, InvoiceAmt, VATAmt, PaymentStatus, Rejected) VALUES (1, 'I', 100, 20, 'CLOSE', 0), (2, 'I', 50, 0, 'CLOSE', 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO InvoiceDetail (InvoiceDetailID, InvoiceID, SalesOrderReleaseID) VALUES (1, 1, '7-1-1')")
        db.Sql.ExecuteNonQuery("INSERT INTO CashSales (ID, InvoiceID) VALUES (1, 2)")
        Dim deleted As New DataTable()
        deleted.Columns.Add("SalesOrderReleaseID")
        deleted.Rows.Add("7-2-1")
        Assert.True(DravovexCommon.InvoicePosting(Ledger.Load("OrderProcessing", "Invoice", 1), deleted))
        ' Detail 7-1, fully shipped and invoiced, closes, while 7-2 stays OPEN.
        Assert.Equal({"7-1:CLOSE", "7-2:OPEN"}, Look.Rows(db, "SELECT SalesOrderDetailID, Status FROM SalesOrderDetail ORDER BY 1"))
        ' The allocation left for 7-2-1 is 3, its release of 4 less the 1 shipped.
        Assert.Equal({"7-2-1:3"}, Look.Rows(db, "SELECT SalesOrderReleaseID, Qty FROM ProductAllocations"))
        ' Clone copies the columns but not the row, so invoice 2 is posted with nothing deleted.
        Assert.True(DravovexCommon.InvoicePosting(Ledger.Load("OrderProcessing", "Invoice", 2), deleted.Clone()))
        ' Both invoices come back OPEN for payment, but only invoice 1, which is not rejected,
        ' gets AccStatus Close.
        Assert.Equal({"1:OPEN:Close", "2:OPEN:"}, Look.Rows(db, "SELECT InvoiceID, PaymentStatus, AccStatus FROM InvoiceMaster ORDER BY 1"))
        ' The rejected invoice's cash sale loses its InvoiceID; Look.Rows prints NULL as empty
        ' text.
        Assert.Equal({"1:"}, Look.Rows(db, "SELECT ID, InvoiceID FROM CashSales"))
    End Sub

    <Fact>
    Public Sub ProtocolCountingPostsTheSalesJournalWithThePartnerAndLeavesSCSOpen()
        Ledger.Prepare(db, "401", "602", "4532")
        db.Sql.ExecuteNonQuery("DELETE FROM AccProtocolDetail; DELETE FROM AccProtocol")
        ' Protocol 1 is a VOP with IncludeSJ and IncludeDJ set; protocol 2 is an SCS with both
        ' cleared; each is 100 plus 20 VAT for partner 8.
        db.Sql.ExecuteNonQuery("INSERT INTO AccProtocol (ID, Type, Date, CompanyID, PartnersID, Amount, VATAmount, IncludeSJ, IncludeDJ, DCBase) VALUES (1, 'VOP', CURRENT_DATE, 1, 8, 100, 20, 1, 1, 0), (2, 'SCS', CURRENT_DATE, 1, 8, 100, 20, 0, 0, 0)")
        Assert.True(DravovexCommon.ProtocolCounting(Ledger.Load("Accounting", "Protocol", 1, "TotalAmt", 120, "RCtVOPAccKey", "401", "RDtVOPAccKey", "602", "RDtVOPQty", 100)))
        ' 401 is debited 100 + 20 = 120, which is split into 100 on 602 and 20 of VAT on 4532.
        Assert.Equal({"D 401 120", "C 602 100", "C 4532 20"}, Ledger.Journal(db, "Protocol"))
        ' The 401 and 602 lines both carry partner 8, and the VAT line has no tag.
        Assert.Equal({"401:AD_PARTNER=8", "602:AD_PARTNER=8"}, Look.Rows(db, "SELECT d.AccountKey, a.AttrID || '=' || a.Value FROM GLJournalDetailAttr a JOIN GLJournalDetail d ON d.ID=a.GLJournalDetailID ORDER BY 1"))
        ' The SCS posting gets OK on every window and still returns True.
        UserAnswers.Answering(Sub() Assert.True(DravovexCommon.ProtocolCounting(Ledger.Load("Accounting", "Protocol", 2))), UserAnswers.Reply(DialogResult.OK))
        ' Only protocol 1 is closed; the SCS keeps an empty AccStatus.
        Assert.Equal({"1:Close", "2:"}, Look.Rows(db, "SELECT ID, AccStatus FROM AccProtocol ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub ASupplierInvoiceIsPostedToSupplierVATAndExpenseWithThePartner()
        Ledger.Prepare(db, "401", "602", "4531")
        ' The VAT debit is expected on the company's PurchaseVATAccKey, 4531.
        db.Sql.ExecuteNonQuery("UPDATE Company SET PurchaseVATAccKey='4531'")
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierInvoiceDetail; DELETE FROM SupplierInvoiceMaster")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, InvoiceType, CountingType, InvoiceDate, CompanyID, SupplierID) VALUES (3, 'I', 'BG', CURRENT_DATE, 1, 8)")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceDetail (SupplierInvoiceID, EntityID, ProdAccKey, AmountBGN, Qty) VALUES (3, 'M1', '602', 100, 4)")
        Assert.True(DravovexCommon.SupplInvoiceCounting(Ledger.Load("Purchasing", "SupplierInvoice", 3, "SupplAccKey", "401", "SupplAmtCt", 120, "SupplQtyCt", 120, "VATAmtDCBG", 20)))
        ' Supplier 401 is credited 120, which is 100 of expense on 602 for M1 plus 20 of VAT on
        ' 4531.
        Assert.Equal({"C 401 120", "D 4531 20", "D 602 100 M1"}, Ledger.Journal(db, "SupplInv"))
        ' Only the supplier line carries partner 8.
        Assert.Equal({"401:AD_PARTNER=8"}, Look.Rows(db, "SELECT d.AccountKey, a.AttrID || '=' || a.Value FROM GLJournalDetailAttr a JOIN GLJournalDetail d ON d.ID=a.GLJournalDetailID ORDER BY 1"))
        Assert.Equal({"Close"}, Look.Rows(db, "SELECT AccStatus FROM SupplierInvoiceMaster"))
    End Sub

    <Fact>
    Public Sub TheCashSalesFooterSumsWeightAndAmountPerProductCategory()
        Dim dt As New DataTable()
        dt.Columns.Add("ProductCategoryCode")
        For Each c In {"Amount", "NetWeight", "Lenght"}
            dt.Columns.Add(c, GetType(Double))
        Next
        ' "AL" and "al" fall under the first caption together: 10 + 5 = 15.00 and 2 + 1.5 = 3.50
        ' kg, so the category codes are matched regardless of case.
        dt.Rows.Add("AL", 10, 2, 6)
        dt.Rows.Add("al", 5, 1.5, 6)
        dt.Rows.Add("PVC", 3, 0.25, 1)
        ' ACC has no weight, so its line shows only the amount, 2.00.
        dt.Rows.Add("ACC", 2, DBNull.Value, DBNull.Value)
        ' The row with no category code goes to the fifth caption with its amount of 1.00 only;
        ' its weight of 9 is not shown.
        dt.Rows.Add(DBNull.Value, 1, 9, 9)
        Dim footer = DravovexCommon.ReportFooter_CashSales(dt, "")
        ' The third caption shows 0.00 although no row has its category, and the total of 21.00 is
        ' 10 + 5 + 3 + 2 + 1.
        Assert.Equal({"Алуминий: 3.50 кг / 15.00 лв.", "ПВЦ: 0.25 кг / 3.00 лв.", "Желязо: 0.00 кг / 0.00 лв.", "Аксесоари: 2.00 лв.", "Други: 1.00 лв.", "Общо: 21.00 лв."},
                     footer.Select(Function(f) f.Caption & ": " & f.Text.Trim()).ToArray())
    End Sub

    <Fact>
    Public Sub ATransferReceiptMakesOneLotPerEntityQualityAndVendorLot()
        db.Sql.ExecuteNonQuery("DELETE FROM ReceiptToRelease; DELETE FROM Receipt; DELETE FROM WarehouseOperations; DELETE FROM LotMaster")
        db.Sql.ExecuteNonQuery("INSERT INTO Receipt (ReceiptID, ReceiptType, WarehouseMasterID, Date) VALUES (20, 'T', 3, '2024-05-06')")
        db.Sql.ExecuteNonQuery("INSERT INTO ReceiptToRelease (ReceiptToReleaseID, ReceiptID, EntityType, EntityID, Qty, VendorLotNo, LotNo, Quality, Rejected) VALUES " &
            "(201, 20, 'Comp', 'P1', 5, 'L1', 'L1', NULL, 0), (202, 20, 'Comp', 'P1', 2, 'L1', 'L1', NULL, 0), (203, 20, 'Comp', 'P1', 1, 'L1', 'L1', 2, 0), (204, 20, 'Comp', 'P3', 9, 'L3', 'L3', NULL, 1)")
        Dim deleted As New DataTable()
        ' The table is left empty, so no receipt line counts as removed.
        For Each c In {"POReleaseID", "LotMasterID", "ReceiptToReleaseID", "Qty", "MfgLotID", "OperationDetailID", "SupplierInvoiceDetailID"}
            deleted.Columns.Add(c)
        Next
        UserAnswers.Answering(Sub() Call New DravovexCommon().ReceiptPosting(Ledger.Load("Warehouse", "Receipt", 20), deleted), UserAnswers.Reply(DialogResult.OK))
        ' Each accepted line gets a WHRecv operation for its own quantity at warehouse 3; the
        ' rejected 204 gets neither a lot nor an operation.
        Assert.Equal({"201:L1:3:P1::WHRecv:5", "202:L1:3:P1::WHRecv:2", "203:L1:3:P1:2:WHRecv:1", "204::::::"},
                     Look.Rows(db, "SELECT r.ReceiptToReleaseID, l.LotNo, l.WarehouseMasterID, l.EntityID, l.Quality, o.OperationCode, o.Qty FROM ReceiptToRelease r LEFT JOIN LotMaster l ON l.LotMasterID=r.LotMasterID LEFT JOIN WarehouseOperations o ON o.SourceID=r.ReceiptToReleaseID ORDER BY 1"))
        ' There are two lots: (P1, L1, no quality) for 201 and 202, and (P1, L1, 2) for 203; COUNT
        ' DISTINCT skips 204's NULL.
        Assert.Equal(2, CInt(db.Sql.ExecuteScalar("SELECT COUNT(DISTINCT LotMasterID) FROM ReceiptToRelease")))
    End Sub

    <Fact>
    Public Sub AReceiptLineTheUserRemovedIsLeftOutOfThePosting()
        db.Sql.ExecuteNonQuery("DELETE FROM ReceiptToRelease; DELETE FROM Receipt; DELETE FROM WarehouseOperations; DELETE FROM LotMaster")
        db.Sql.ExecuteNonQuery("INSERT INTO Receipt (ReceiptID, ReceiptType, WarehouseMasterID, Date) VALUES (21, 'T', 3, '2024-05-06')")
        db.Sql.ExecuteNonQuery("INSERT INTO ReceiptToRelease (ReceiptToReleaseID, ReceiptID, EntityType, EntityID, Qty, VendorLotNo, LotNo, Rejected) VALUES " &
            "(211, 21, 'Comp', 'P1', 5, 'L1', 'L1', 0), (212, 21, 'Comp', 'P2', 2, 'L2', 'L2', 0)")
        Dim deleted As New DataTable()
        For Each c In {"POReleaseID", "LotMasterID", "ReceiptToReleaseID", "Qty", "MfgLotID", "OperationDetailID", "SupplierInvoiceDetailID"}
            deleted.Columns.Add(c)
        Next
        ' The removal is given by ReceiptToReleaseID 212 and quantity 2, and the other columns
        ' stay NULL.
        deleted.Rows.Add(Nothing, Nothing, 212, 2)
        Dim ds = Ledger.Load("Warehouse", "Receipt", 21)
        ' The same row is also marked Deleted in the loaded set, so it is removed on both sides.
        ds.Tables("ReceiptToRelease").Select("ReceiptToReleaseID=212")(0).Delete()
        UserAnswers.Answering(Sub() Call New DravovexCommon().ReceiptPosting(ds, deleted), UserAnswers.Reply(DialogResult.OK))
        ' 212 gets no lot and no WHRecv operation, while 211 is posted as usual.
        Assert.Equal({"211:L1:P1:WHRecv:5", "212::::"},
                     Look.Rows(db, "SELECT r.ReceiptToReleaseID, l.LotNo, l.EntityID, o.OperationCode, o.Qty FROM ReceiptToRelease r LEFT JOIN LotMaster l ON l.LotMasterID=r.LotMasterID LEFT JOIN WarehouseOperations o ON o.SourceID=r.ReceiptToReleaseID ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub SelectedSupplierBalancesAreImportedAsInvoicesOfTheSupplierFoundByEIK()
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierInvoiceDetail; DELETE FROM SupplierInvoiceMaster; DELETE FROM Partners")
        db.Sql.ExecuteNonQuery("INSERT INTO Partners (PartnersID, PartnerName, EIK, Status) VALUES (8, 'Acme Ltd', '123', 'A')")
        Dim dt As New DataTable()
        For Each c In {"Customer", "EIK", "CurrencyID", "InvoiceNo", "Description", "DetailDescription"}
            dt.Columns.Add(c)
        Next
        dt.Columns.Add("IsRecordSelected", GetType(Boolean))
        dt.Columns.Add("Balance", GetType(Double))
        dt.Columns.Add("CurrencyRate", GetType(Double))
        dt.Columns.Add("InvoiceDate", GetType(Date))
        dt.Columns.Add("DueDate", GetType(Date))
        dt.Columns.Add("InvoiceID", GetType(Long))
        ' A balance of 120 includes VAT, so the invoice gets 100 plus 20; TermsCode 30 is the
        ' number of days from 10 January to 9 February.
        dt.Rows.Add("Acme Ltd", "123", "BGN", "42", "opening", "balance", True, 120, 1, #1/10/2024#, #2/9/2024#)
        ' A negative balance becomes type K: −60 gives 50 plus 10 of VAT, with terms of 29 days.
        dt.Rows.Add("Acme Ltd", "123", "BGN", "43", "credit", "balance", True, -60, 1, #1/11/2024#, #2/9/2024#)
        ' EIK 777 matches no partner, so no invoice is made and the shown text names "Nobody
        ' (777)".
        dt.Rows.Add("Nobody", "777", "BGN", "44", "", "", True, 5, 1, #1/10/2024#, #2/9/2024#)
        ' This row is not selected, so it is not imported.
        dt.Rows.Add("Acme Ltd", "123", "BGN", "45", "", "", False, 5, 1, #1/10/2024#, #2/9/2024#)
        Dim shown = Look.Said(Sub() DravovexCommon.ImportSupplierInvoices(New ActionData(dt.DefaultView)), DialogResult.OK)
        Assert.Equal({"42:8:I:100:20:2024-01-10:30:opening:balance:100", "43:8:K:50:10:2024-01-11:29:credit:balance:50"},
                     Look.Rows(db, "SELECT m.SupplierInvoiceNo, m.SupplierID, m.InvoiceType, m.InvoiceAmt, m.VATAmt, to_char(m.InvoiceDate, 'YYYY-MM-DD'), m.TermsCode, m.Notes, d.GoodName, d.UnitPrice FROM SupplierInvoiceMaster m JOIN SupplierInvoiceDetail d ON d.SupplierInvoiceID=m.SupplierInvoiceID ORDER BY 1"))
        ' The new SupplierInvoiceID is written back into the first row's InvoiceID.
        Assert.Equal(CLng(db.Sql.ExecuteScalar("SELECT SupplierInvoiceID FROM SupplierInvoiceMaster WHERE SupplierInvoiceNo='42'")), dt.Rows(0)("InvoiceID"))
        Assert.Contains("Nobody (777)", String.Join("", shown))
    End Sub
End Class

''' <summary>What the jobs leave in the database and show on the screen.</summary>
Friend Module Look
    ''' <summary>The rows of a query, each as its values joined by ":".</summary>
    Function Rows(db As Database, sql As String, ParamArray args() As Object) As String()
        ' Decimals go through Double, so 72.00 prints as "72"; dates print as yyyy-MM-dd, and
        ' DBNull prints as empty text.
        Return db.Sql.LoadDataTable(sql, False, args).Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", r.ItemArray.Select(Function(v) If(TypeOf v Is Decimal, CDbl(v).ToString(), If(TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd"), v.ToString()))))).ToArray()
    End Function

    ''' <summary>Runs the job, giving each window it opens the answer; what the windows said (message and texts).</summary>
    Function Said(job As Action, answer As DialogResult) As List(Of String)
        ' The list gets one entry per answered window, in the order the timer found them.
        Dim res As New List(Of String)
        UserAnswers.Answering(job, Sub(f)
                                       res.Add(Texts(f))
                                       f.DialogResult = answer
                                   End Sub)
        Return res
    End Function

    Private Function Texts(c As Control) As String
        ' The private msgbox_text field is read by reflection when the form's type has one; other
        ' controls add nothing for it.
        Dim msg = c.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' The control's own Text and then, recursively, each child's texts are appended, joined by
        ' spaces.
        Return If(msg Is Nothing, "", CStr(msg.GetValue(c))) & c.Text & " " & String.Join(" ", c.Controls.Cast(Of Control).Select(Function(x) Texts(x)))
    End Function
End Module
