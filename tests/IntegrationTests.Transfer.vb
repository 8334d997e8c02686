Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports System.Xml.Serialization
Imports CustCommon
Imports RKbaseCommon

''' <summary>
''' The archive on FTP, the Excel order import and the BriteTec messages, the fiscal receipt and the warnings
''' indicator. The archive is a real FTP server on 127.0.0.1 (FtpServer).
''' </summary>
<Collection("db")>
Public Class TransferIntegrationTests
    Implements IClassFixture(Of FtpServer), IDisposable

    ''' <summary>
    ''' Shared database fixture of the "db" collection; xUnit runs the tests of one collection one
    ''' after another, so the DELETE and INSERT steps below do not race other classes in that
    ''' collection.
    ''' </summary>
    Private ReadOnly db As Database
    ''' <summary>
    ''' One FTP server serves every test of this class (IClassFixture), so files left by one test
    ''' are visible to the next; the transfer test deletes all it creates, as its last assert
    ''' checks.
    ''' </summary>
    Private ReadOnly ftp As FtpServer
    ''' <summary>
    ''' Local scratch folder for the files uploaded and downloaded; it is new for each test instance
    ''' and deleted in Dispose.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "custcommon-integ-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Expected error texts are read from the resource set in CommonDAL's assembly rather than
    ''' written as literals, so the asserts follow the resource text.
    ''' </summary>
    Private Shared ReadOnly Texts As New Resources.ResourceManager("CustCommon.CustCommon", GetType(CommonDAL).Assembly)

    Public Sub New(db As Database, ftp As FtpServer)
        Me.db = db
        Me.ftp = ftp
        Directory.CreateDirectory(dir)
        ' Points the archive at the fixture's port. The settings live in the shared
        ' GlobalSettings, so each test starts with the right login even after an earlier test set
        ' a wrong password.
        CommonRes.GlobalSettings("arch_url_ftp") = "ftp://127.0.0.1:" & ftp.Port & "/"
        CommonRes.GlobalSettings("arch_usr") = FtpServer.User
        CommonRes.GlobalSettings("arch_psw") = FtpServer.Password
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Removes the keys set above plus "Company", which one test sets, so no other class sees
        ' this server's settings or that company.
        For Each key In {"arch_url_ftp", "arch_usr", "arch_psw", "Company"}
            CommonRes.GlobalSettings.Remove(key)
        Next
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub TheArchiveStoresCopiesMovesRenamesReadsAndDeletesFilesOnTheFtpServer()
        ' 70000 bytes is more than 64 KiB. Because i Mod 251 does not repeat at any power-of-two
        ' offset, a lost, repeated or reordered block in the transfer changes the content compared
        ' below.
        Dim content = Enumerable.Range(0, 70000).Select(Function(i) CByte(i Mod 251)).ToArray()
        Dim local = Path.Combine(dir, "a.pdf")
        File.WriteAllBytes(local, content)

        ' Paths use backslashes here and forward slashes later in the test; both forms must reach
        ' the same file on the server.
        FileTransferHelper.CreateDir("docs")
        FileTransferHelper.SaveFile("docs\a.pdf", local)
        Assert.True(FileTransferHelper.FileExists("docs\a.pdf"))
        FileTransferHelper.CopyFile("docs\a.pdf", "docs\b.pdf")
        ' A move onto the same path, written with the other slash, leaves the file.
        FileTransferHelper.MoveFile("docs\b.pdf", "docs/b.pdf")
        ' Moving to the root turns docs/b.pdf into c.pdf. The Rename next keeps the folder, so
        ' a.pdf becomes docs/d.pdf.
        FileTransferHelper.MoveFile("docs\b.pdf", "c.pdf")
        FileTransferHelper.Rename("docs\a.pdf", "d.pdf")
        ' Checked on the server's disk through ftp.Root, not through the library: docs now holds
        ' only d.pdf.
        Assert.Equal({"d.pdf"}, Directory.GetFiles(Path.Combine(ftp.Root, "docs")).Select(Function(f) Path.GetFileName(f)))
        Assert.Equal(content, File.ReadAllBytes(Path.Combine(ftp.Root, "c.pdf")))

        Dim back = Path.Combine(dir, "back.pdf")
        ' Round trip: the downloaded copy must equal the 70000 uploaded bytes exactly.
        FileTransferHelper.GetFile("c.pdf", back)
        Assert.Equal(content, File.ReadAllBytes(back))
        FileTransferHelper.DeleteFile("c.pdf")
        Assert.False(FileTransferHelper.FileExists("c.pdf"))
        ' The company with its own transfer mode logs in with the same settings.
        CommonRes.GlobalSettings("Company") = "telraria"
        ' With Company set, FileExists must still find the file through the same URL and login
        ' settings.
        Assert.True(FileTransferHelper.FileExists("docs/d.pdf"))
        FileTransferHelper.DeleteFile("docs/d.pdf")
        FileTransferHelper.DeleteDir("docs")
        ' Root must end empty, which also leaves nothing behind for the other tests of this class.
        Assert.Empty(Directory.GetFileSystemEntries(ftp.Root))
    End Sub

    <Fact>
    Public Sub TheArchiveTellsAMissingFileOrFolderAndAWrongLogin()
        ' A missing file on download, a missing folder on delete and a bad password each yield
        ' their own resource text. ThrowsAny accepts any exception type, so only the message is
        ' pinned.
        Assert.Equal(Texts.GetString("strFileNotExistUnavailable"), Assert.ThrowsAny(Of Exception)(Sub() FileTransferHelper.GetFile("none.pdf", Path.Combine(dir, "x.pdf"))).Message)
        Assert.Equal(Texts.GetString("strDirNotExistUnavailable"), Assert.ThrowsAny(Of Exception)(Sub() FileTransferHelper.DeleteDir("none")).Message)
        CommonRes.GlobalSettings("arch_psw") = "wrong"
        ' The password stays wrong for the rest of this test; the next test's constructor sets it
        ' back.
        Assert.Equal(Texts.GetString("strWrongUsePass"), Assert.ThrowsAny(Of Exception)(Function() FileTransferHelper.FileExists("none.pdf")).Message)
        ' A refused upload tells the wrong login too (the upload stream was never opened).
        Dim local = Path.Combine(dir, "up.pdf")
        File.WriteAllBytes(local, {1, 2, 3})
        Assert.Equal(Texts.GetString("strWrongUsePass"), Assert.ThrowsAny(Of Exception)(Sub() FileTransferHelper.SaveFile("up.pdf", local)).Message)
    End Sub

    <Fact>
    Public Sub ShowDocumentRefusesAMissingOrUnsavedDocumentAndAUserWithoutReadRights()
        ' Documents 1 and 2 sit in folder 4, and document 1 has no Hyperlink. User 8 has Read 'N'
        ' on folder 4, and user 9 has no rights row at all.
        db.Sql.ExecuteNonQuery("DELETE FROM Documents; DELETE FROM UsersToFoldersRights")
        db.Sql.ExecuteNonQuery("INSERT INTO Documents (DocumentID, VersionID, FolderID, Hyperlink) VALUES (1, 1, 4, NULL), (2, 2, 4, 'a.pdf')")
        db.Sql.ExecuteNonQuery("INSERT INTO UsersToFoldersRights (UserID, FolderID, Read) VALUES (8, 4, 'N')")
        ' The cases are an unknown ID 3, then a document with no stored file, then missing read
        ' rights, both through an 'N' row and through no row.
        Assert.Equal(Texts.GetString("strDocNotExists"), Assert.ThrowsAny(Of Exception)(Sub() FileTransferHelper.ShowDocument(3, 8)).Message)
        Assert.Equal(Texts.GetString("strNotSavedFile"), Assert.ThrowsAny(Of Exception)(Sub() FileTransferHelper.ShowDocument(1, 8)).Message)
        Assert.Equal(Texts.GetString("strNoRightsDoc"), Assert.ThrowsAny(Of Exception)(Sub() FileTransferHelper.ShowDocument(2, 8)).Message)
        Assert.Equal(Texts.GetString("strNoRightsDoc"), Assert.ThrowsAny(Of Exception)(Sub() FileTransferHelper.ShowDocument(2, 9)).Message)
    End Sub

    ''' <summary>
    ''' Clears allocations, releases, details and headers, and only then delivery addresses. It then
    ''' seeds customer 601 with delivery address 31 (ExternalID 11) and components XO-1 and XO-2.
    ''' </summary>
    Private Sub AddCustomer()
        db.Sql.ExecuteNonQuery("DELETE FROM ProductAllocations; DELETE FROM SalesOrderRelease; DELETE FROM SalesOrderDetail; DELETE FROM SalesOrderHeader; DELETE FROM DeliveryAddress")
        db.Sql.ExecuteNonQuery("DELETE FROM Component WHERE ID LIKE 'XO-%'; DELETE FROM Partners WHERE PartnersID=601")
        db.Sql.ExecuteNonQuery("INSERT INTO Partners (PartnersID, PartnerName, NeededQuality) VALUES (601, 'Customer', 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO DeliveryAddress (DeliveryAddressID, PartnersID, City, ExternalID) VALUES (31, 601, 'Sofia', 11)")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Name, Description) VALUES ('XO-1', 'Frame', 'Steel frame'), ('XO-2', 'Bolt', 'M8 bolt')")
    End Sub

    ''' <summary>
    ''' Builds one sheet line as CreateSalesOrder receives it.
    ''' </summary>
    Private Shared Function Item(code As String, qty As Double, price As Double, notes As String) As ExcelOrder.OrderDetailTemplate
        Return New ExcelOrder.OrderDetailTemplate With {.ComponentID = code, .Qty = qty, .UnitPrice = price, .Notes = notes}
    End Function

    <Fact>
    Public Sub CreateSalesOrderSavesTheImportedOrderWithADetailAndAReleasePerLine()
        AddCustomer()
        Dim import As New ExcelOrder()
        ' As the asserts below read it: partner 601, delivery address "31", PO number "PO-77" and
        ' notes "11".
        import.CreateSalesOrder(601, 0, "31", "PO-77", "11", New List(Of ExcelOrder.OrderDetailTemplate) From {
                                Item("XO-1", 12, 15.5, "urgent"), Item("XO-2", 100, 0, "")})

        ' Single() fails unless exactly one header was written. The PO number lands in both
        ' CustomerPONo and PONotes.
        Dim header = db.Sql.LoadDataTable("SELECT * FROM SalesOrderHeader", False).Rows.Cast(Of DataRow).Single()
        Assert.Equal({"601", "31", "NEW", "PO-77", "PO-77", "11", "1"},
                     {"PartnersID", "DeliveryAddressID", "BriteTecStatus", "CustomerPONo", "PONotes", "Notes", "IsImported"}.Select(Function(c) CStr(header(c))))
        Dim id = CInt(header("SalesOrderHeaderID"))
        Dim lines = db.Sql.LoadDataTable("SELECT d.SalesOrderDetailID, d.ComponentID, d.CompDesc, d.UnitPrice, r.SalesOrderReleaseID, r.ReleaseQty FROM SalesOrderDetail d " &
                                         "JOIN SalesOrderRelease r ON r.SalesOrderDetailID = d.SalesOrderDetailID WHERE d.SalesOrderHeaderID=@PARAM0 ORDER BY 1", False, id).Rows
        Assert.Equal(2, lines.Count)
        ' Detail IDs are the header ID plus a three-digit line number, and release IDs add a
        ' two-digit release number: header 5 gives 5-001 and 5-001-01. CompDesc takes the line's
        ' notes when they are given.
        Assert.Equal({id & "-001", "XO-1", "urgent", "15.5", id & "-001-01", "12"}, lines(0).ItemArray.Select(Function(v) CStr(v)))
        ' With empty notes, CompDesc falls back to the component's Description ("M8 bolt"), and a
        ' zero price is stored as NULL.
        Assert.Equal({id & "-002", "XO-2", "M8 bolt", "", id & "-002-01", "100"}, lines(1).ItemArray.Select(Function(v) If(IsDBNull(v), "", CStr(v))))

        ' A line that names no component refuses the whole order, and the user is told.
        Assert.Contains("PO-78", String.Join("", Look.Said(Sub() import.CreateSalesOrder(601, 0, "31", "PO-78", "", New List(Of ExcelOrder.OrderDetailTemplate) From {Item("XO-1", 1, 0, ""), Item("XO-9", 1, 0, "")}), DialogResult.OK)))
        ' Still only the PO-77 header, so even the valid XO-1 line of PO-78 was not saved.
        Assert.Equal(1L, db.Sql.ExecuteScalar("SELECT count(*) FROM SalesOrderHeader"))
    End Sub

    ''' <summary>Runs ExcelOrder.Import as the user does: customer 601, the price list, PO-5; the sheet picked; the sheet's errors (then Cancel).</summary>
    Private Function ImportSheet(sheet As String, priceList As String) As List(Of String)
        ' The sheet is plain text with ';' separators and LF line ends, written to a fixed name in
        ' the test's folder.
        Dim file = Path.Combine(dir, "order.csv")
        IO.File.WriteAllText(file, sheet)
        Dim errors As New List(Of String)
        Dim picked As Boolean
        ' DialogAnswers receives the sheet's path for the import's file picker. The WinForms timer
        ' ticks on the UI thread while Import shows its modal forms, and each tick acts on
        ' whichever visible forms are open.
        Using answers As New DialogAnswers(file), t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible).ToList()
                                       Dim all = Dialogs.Controls(f).ToList()
                                       If TypeOf f Is RKbaseControlLib.ParamPrompt Then
                                           Dim lookups = all.OfType(Of RKbaseControlLib.RKbaseLookup)().ToList()
                                           ' On the parameter prompt, the first lookup is the
                                           ' customer and the second the price list; the first
                                           ' text box takes the PO number.
                                           lookups(0).Text = "601"
                                           lookups(1).Text = priceList
                                           all.OfType(Of TextBox)().First().Text = "PO-5"
                                           all.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
                                       ElseIf TypeOf f Is RKbaseControlLib.frmImportExcel AndAlso Not picked Then
                                           picked = True
                                           all.OfType(Of Button)().First(Function(b) b.Text = "File...").PerformClick()
                                           errors.AddRange(CType(f, RKbaseControlLib.frmImportExcel).Errors)
                                           ' OK is clicked only for a clean sheet; any error
                                           ' cancels, so in that case only the errors come back.
                                           all.OfType(Of Button)().First(Function(b) b.Text = If(errors.Count = 0, "OK", "Cancel")).PerformClick()
                                       ElseIf TypeOf f Is RKbaseControlLib.frmRep Then
                                           ' Report forms are closed so that Import can continue.
                                           f.Close()
                                       End If
                                   Next
                               End Sub
            t.Start()
            ' Import blocks until its forms close, and the timer keeps ticking inside their
            ' message loops.
            Call New ExcelOrder().Import()
        End Using
        Return errors
    End Function

    <Fact>
    Public Sub ImportTakesTheComponentsOfTheChosenPriceList()
        AddCustomer()
        db.Sql.ExecuteNonQuery("DELETE FROM PriceList2Component; DELETE FROM PriceListHeader")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceListHeader (ID, Name, PartnersID) VALUES (41, 'Own', 601), (42, 'Other', NULL)")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceList2Component (PriceListID, ComponentID) VALUES (41, 'XO-1'), (42, 'XO-2')")
        Dim sheet = "ComponentID;Qty" & vbLf & "XO-1;4" & vbLf & "XO-2;2" & vbLf

        ' Only the components of the chosen price list pass; nothing is imported.
        Assert.Equal({"Row 2, Продуктов код: 'XO-1' is not valid (PriceListPartnerComponentID;42)."}, ImportSheet(sheet, "42"))
        Assert.Equal(0L, db.Sql.ExecuteScalar("SELECT count(*) FROM SalesOrderHeader"))
        ' Price list 41 belongs to customer 601 and holds XO-1, so this sheet imports.
        Assert.Empty(ImportSheet("ComponentID;Qty" & vbLf & "XO-1;4" & vbLf, "41"))
        ' Expects one header with delivery address 31, which is the customer's only address, one
        ' detail line and one release of 4.
        Assert.Equal({"XO-1:4:PO-5:31"}, Look.Rows(db, "SELECT d.ComponentID, r.ReleaseQty, h.CustomerPONo, h.DeliveryAddressID FROM SalesOrderHeader h JOIN SalesOrderDetail d ON d.SalesOrderHeaderID=h.SalesOrderHeaderID JOIN SalesOrderRelease r ON r.SalesOrderDetailID=d.SalesOrderDetailID"))
    End Sub

    <Fact>
    Public Sub TheBriteTecMessagesReadThePartnersPriceListAndOrderUpdateAndWriteThePurchaseOrder()
        ' Missing attributes fall back to defaults: A-2 gets price_quantity 0 and
        ' orderableSpecified False. That XmlSerializer flag is True only when orderable was
        ' present.
        Dim pl = CType(New XmlSerializer(GetType(BriteTec.PLI.BriteTec_PriceList)).Deserialize(New StringReader(
            "<BriteTec_PriceList><Head Britetec_PartnerNumber=""4711"" vat_code=""20"" />" &
            "<Article article_number=""A-1"" unit_price=""12.50"" price_quantity=""10"" orderable=""1"" /><Article article_number=""A-2"" /></BriteTec_PriceList>")),
            BriteTec.PLI.BriteTec_PriceList)
        Assert.Equal("4711", pl.Head.Britetec_PartnerNumber)
        Assert.Equal(20, pl.Head.vat_code)
        Assert.Equal({"A-1", "A-2"}, pl.Article.Select(Function(a) a.article_number))
        Assert.Equal({10, 0}, pl.Article.Select(Function(a) a.price_quantity))
        Assert.Equal({True, False}, pl.Article.Select(Function(a) a.orderableSpecified))

        ' The order update keeps confirmed_delivery_date as the text it was given.
        Dim upd = CType(New XmlSerializer(GetType(BriteTec.POU.BRITETECOutgoing)).Deserialize(New StringReader(
            "<BRITETECOutgoing><OrderUpdateHead orderId=""55"" status=""CONFIRMED"" purchase_order_number=""PO-77"" />" &
            "<OrderUpdateLine line_no=""1"" articlenr=""A-1"" quantity=""12"" confirmed_delivery_date=""2024-04-01"" /></BRITETECOutgoing>")),
            BriteTec.POU.BRITETECOutgoing)
        Assert.Equal("55", upd.OrderUpdateHead.orderId)
        Assert.Equal("2024-04-01", Assert.Single(upd.OrderUpdateLine).confirmed_delivery_date)

        ' Only a few fields are set; the asserts check that they are written as attributes of
        ' OrderHead and OrderLine.
        Dim po As New BriteTec.POO.BriteTec_PurchaseOrder With {
            .OrderHead = New BriteTec.POO.BriteTec_PurchaseOrderOrderHead With {.purchase_order_number = "PO-9", .delivery_city = "Sofia"},
            .OrderLine = {New BriteTec.POO.BriteTec_PurchaseOrderOrderLine With {.line_no = "1", .articlenr = "A-1", .quantity = "3"}}}
        Dim sw As New StringWriter()
        Call New XmlSerializer(GetType(BriteTec.POO.BriteTec_PurchaseOrder)).Serialize(sw, po)
        Dim root = XDocument.Parse(sw.ToString()).Root
        Assert.Equal("PO-9", root.Element("OrderHead").Attribute("purchase_order_number").Value)
        Assert.Equal("A-1", root.Element("OrderLine").Attribute("articlenr").Value)
    End Sub

    <Fact>
    Public Sub CreateFiscBonFromInvPrintsTheInvoiceLinesWithVATAndPaysTheTotal()
        ' Only the columns the receipt reads are built: TermsCode on the master, and quantity,
        ' amount, code and description on the lines.
        Dim ds As New RKbaseDataSet()
        ds.Tables.Add("InvoiceMaster").Columns.Add("TermsCode")
        Dim detail = ds.Tables.Add("InvoiceDetail")
        detail.Columns.Add("Qty", GetType(Double))
        detail.Columns.Add("AmountBGN", GetType(Double))
        detail.Columns.Add("EntityID")
        detail.Columns.Add("EntityDesc")
        detail.Rows.Add(7, 10.0, "P1", "Steel frame, painted")
        ' A zero-quantity line, which must not be printed.
        detail.Rows.Add(0, 3.0, "P9", "Nothing sold")
        detail.Rows.Add(2, 5.0, "P2", "Bolt")
        ds.Tables("InvoiceMaster").Rows.Add("БАНК")
        ' Receipts go to a journal file whose path comes from the FiscPrinter.File setting, with a
        ' default in the temp folder.
        Dim journal = CommonRes.ConfigStr("FiscPrinter.File", Path.Combine(Path.GetTempPath(), "fiscal-printer.txt"))
        ' Counting the existing lines first lets the asserts read only what this test appends,
        ' even when the file already holds older receipts.
        Dim before = If(File.Exists(journal), File.ReadAllLines(journal).Length, 0)

        ' A bank transfer is no cash sale: no receipt.
        Using answers As New DialogAnswers()
            Call New FiscPrintHelper().CreateFiscBonFromInv(ds)
            ' Exactly one message is shown, and the line count below shows that nothing was
            ' printed.
            Assert.Single(answers.Messages)
        End Using
        Assert.Equal(before, If(File.Exists(journal), File.ReadAllLines(journal).Length, 0))

        ds.Tables("InvoiceMaster").Rows(0)(0) = "КЕШ"
        Call New FiscPrintHelper().CreateFiscBonFromInv(ds)
        Dim receipt = File.ReadAllLines(journal).Skip(before).ToArray()
        Assert.Equal(2, receipt.Count(Function(l) l.Contains(" x ")))
        ' Unit prices include VAT and are rounded to cents before multiplying. 10.00 plus 20% is
        ' 12.00; divided by 7 that is 1.714, rounded to 1.71, and times 7 gives 11.97. The
        ' description is cut to 15 characters and padded.
        Assert.Contains(receipt, Function(l) l.Contains("P1") AndAlso l.Contains("Steel frame, pa ") AndAlso l.Contains("1.71 =      11.97"))
        Assert.Contains(receipt, Function(l) l.Contains("P2") AndAlso l.Contains("3.00 =       6.00"))
        ' The paid total 17.97 is the sum of the printed line totals 11.97 and 6.00, not of 12.00
        ' and 6.00.
        Assert.Contains("  PAYMENT 1 xxx 17.97", receipt)
        Assert.Contains(receipt, Function(l) l.StartsWith("  TOTAL 17.97 PAID 17.97"))
    End Sub

    <Fact>
    Public Sub TheWarningsIndicatorCountsTheUsersUnreadWarnings()
        db.Sql.ExecuteNonQuery("DELETE FROM Warnings")
        ' For employee 1, two rows have Status 0 with Deleted NULL or 0. The Status 1 row, the
        ' Deleted 1 row and employee 2's row must not be counted.
        db.Sql.ExecuteNonQuery("INSERT INTO Warnings (EmplID, Status, Deleted) VALUES (1, 0, NULL), (1, 0, 0), (1, 1, 0), (1, 0, 1), (2, 0, 0)")
        ' The host makes the indicator by name (it is no public class) and listens to it.
        Dim mgr = CType(Activator.CreateInstance(GetType(CommonDAL).Assembly.GetType("CustCommon.clsWarnings"), True), IWarningMgr)
        Dim counts As New List(Of Integer)
        ' Each StatusChanged call appends its count; the assert expects exactly one call, carrying
        ' 2.
        AddHandler mgr.StatusChanged, Sub(n) counts.Add(n)
        ' Waits up to 10 seconds, pumping the message queue with DoEvents so that a notice raised
        ' on the UI thread can arrive.
        Dim until = Date.Now.AddSeconds(10)
        While counts.Count = 0 AndAlso Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Assert.Equal({2}, counts)
    End Sub
End Class
