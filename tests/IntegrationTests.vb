Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports System.Xml.Serialization
Imports CustCommon
Imports CustCommon.CustomsDeclarations
Imports RKbaseCommon

''' <summary>
''' The bank payment order file, the Intrastat declarations, the customs duty spread and the customs and bank
''' statement messages. Files the jobs write go to a temporary folder of the test.
''' </summary>
<Collection("db")>
Public Class IntegrationTests
    Implements IDisposable

    Private ReadOnly db As Database
    ''' <summary>
    ''' Per-test folder for the files the jobs write; Dispose deletes it with everything in it.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "custcommon-integ-" & Guid.NewGuid().ToString("N"))

    Public Sub New(db As Database)
        Me.db = db
        Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>
    ''' Builds a DataView from a spec such as "ID:System.Int32,BIC". The part after ':' goes to
    ''' Type.GetType, and a column without one is a String. Each row array fills the columns in
    ''' order, so it needs one value per column; DBNull.Value marks an empty cell.
    ''' </summary>
    Private Shared Function Grid(columns As String, ParamArray rows()() As Object) As DataView
        Dim dt As New DataTable()
        For Each c In columns.Split(","c)
            Dim nameType = c.Split(":"c)
            dt.Columns.Add(nameType(0), If(nameType.Length > 1, Type.GetType(nameType(1)), GetType(String)))
        Next
        For Each r In rows
            dt.Rows.Add(r)
        Next
        Return dt.DefaultView
    End Function

    Private Sub AddPayments()
        ' Wipes payment details, payments, invoices, bank accounts and companies, then seeds
        ' company 1 with account 7 and suppliers 501 and 502.
        db.Sql.ExecuteNonQuery("DELETE FROM SupplierPayDetl; DELETE FROM SupplierPay; DELETE FROM SupplierInvoiceMaster; DELETE FROM BankAccounts; DELETE FROM Company; DELETE FROM Partners WHERE PartnersID IN (501, 502)")
        db.Sql.ExecuteNonQuery("INSERT INTO Company (CompanyID, CompanyName) VALUES (1, 'Acme Ltd')")
        db.Sql.ExecuteNonQuery("INSERT INTO BankAccounts (BankAccountID, CompanyID, BIC, IBAN) VALUES (7, 1, 'BPBIBGSF', 'BG11BPBI79401234567890')")
        db.Sql.ExecuteNonQuery("INSERT INTO Partners (PartnersID, PartnerName) VALUES (501, 'Supplier One'), (502, 'Supplier Two With A Name Longer Than 35 Letters')")
        ' Payment 801 (BGN 100.5) has no bank file yet and an IBAN with spaces, 802 (BGN 20)
        ' already has one, and 803 is in EUR.
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierPay (SupplierPayID, BankAccountID, Currency, TotalPayment, SupplierID, SupplBankName, SupplBIC, SupplIBAN, BankFileGeneratedOn) VALUES " &
                               "(801, 7, 'BGN', 100.5, 501, 'UBB', 'UBBSBGSF', 'BG80 BNBG 9661 1020 3456 78', NULL), " &
                               "(802, 7, 'BGN', 20, 502, 'DSK', 'STSABGSF', 'BG18RZBB91550123456789', '2024-01-05'), " &
                               "(803, 7, 'EUR', 5, 502, 'DSK', 'STSABGSF', 'BG18RZBB91550123456789', NULL)")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierInvoiceMaster (SupplierInvoiceID, SupplierInvoiceNo) VALUES (901, '17'), (902, '18')")
        ' 801 pays invoices 17 and 18 with 60.25 + 40.25 = 100.5; the other two payments have one
        ' detail each, without an invoice.
        db.Sql.ExecuteNonQuery("INSERT INTO SupplierPayDetl (SupplierPayDetlID, SupplierPayID, Amount, SupplierInvoiceID) VALUES (1, 801, 60.25, 901), (2, 801, 40.25, 902), (3, 802, 20, NULL), (4, 803, 5, NULL)")
    End Sub

    <Fact>
    Public Sub SavePaymentsWritesTheEurobankOrderOfTheSelectedPaymentsAndMarksThem()
        AddPayments()
        Dim file = Path.Combine(dir, "pay.txt")
        ' As shown to the user: 801 and 802 are selected and 803 is not; every row carries the
        ' company's BIC.
        Dim rows = Grid("IsRecordSelected:System.Boolean,SupplierPayID:System.Int32,BankFileGeneratedOn:System.DateTime,BIC",
                        {True, 801, DBNull.Value, "BPBIBGSF"}, {True, 802, #1/5/2024#, "BPBIBGSF"}, {False, 803, DBNull.Value, "BPBIBGSF"})

        ' Payment 802 already has a file: the user goes on, then names the file.
        Using answers As New DialogAnswers(DialogResult.Yes, file, DialogResult.OK)
            Banking.SavePayments(New ActionData(rows))
            ' The two messages are the question about 802's earlier file and one more after
            ' saving.
            Assert.Equal(2, answers.Messages.Count)
        End Using

        Dim bytes = IO.File.ReadAllBytes(file)
        ' The file starts with the UTF-8 byte order mark EF BB BF.
        Assert.Equal(New Byte() {&HEF, &HBB, &HBF}, bytes.Take(3).ToArray())
        ' Lines are split on LF with any trailing CR trimmed, so the check holds for either line
        ' ending.
        Dim lines = IO.File.ReadAllText(file).Split(CChar(vbLf)).Select(Function(l) l.TrimEnd(CChar(vbCr))).ToArray()
        ' Header: today's date, the company's BIC, IBAN and name, the currency, the total 100.50 +
        ' 20.00 = 120.50, and 2 selected payments.
        Assert.Equal("OMP;DP;" & Date.Today.ToString("yyyyMMdd") & ";BPBIBGSF;BG11BPBI79401234567890;Acme Ltd;BGN;120.50;2;;", lines(0))
        ' Detail lines are sorted before the comparison because their order is not pinned. Spaces
        ' are stripped from 801's IBAN, its invoice numbers 17 and 18 are joined after a prefix,
        ' and 502's name is cut to 35 characters.
        Assert.Equal({"DP;Supplier One;UBBSBGSF;BG80BNBG96611020345678;UBB;100.50;ф-ра 17, 18;;;002;;",
                      "DP;Supplier Two With A Name Longer Tha;STSABGSF;BG18RZBB91550123456789;DSK;20.00;;;;002;;"},
                     lines.Skip(1).OrderBy(Function(l) l).ToArray())
        ' Both written payments now carry today's date, including 802, whose earlier date is
        ' replaced.
        Assert.Equal(0L, db.Sql.ExecuteScalar("SELECT count(*) FROM SupplierPay WHERE SupplierPayID IN (801, 802) AND BankFileGeneratedOn < CURRENT_DATE"))
        Assert.Equal(DBNull.Value, db.Sql.ExecuteScalar("SELECT BankFileGeneratedOn FROM SupplierPay WHERE SupplierPayID=803"))
    End Sub

    <Fact>
    Public Sub ExportPaymentsRefusesMixedCurrenciesOtherBanksAndAWrongSupplierIBAN()
        AddPayments()
        Dim file = Path.Combine(dir, "pay.txt")
        ' Mixing 801 in BGN with 803 in EUR throws. Assert.Throws requires exactly
        ' System.Exception, not a subclass.
        Assert.Contains("валута", Assert.Throws(Of Exception)(Function() Banking.ExportPayments(file, New List(Of Integer) From {801, 803}, "BPBIBGSF")).Message)

        Using answers As New DialogAnswers()
            ' A BIC with no matching company account raises no exception: the user is told, and
            ' False is returned.
            Assert.False(Banking.ExportPayments(file, New List(Of Integer) From {801}, "UBBSBGSF"))
            Assert.Contains("не е наличен", Assert.Single(answers.Messages))
        End Using

        ' A shortened IBAN; the error must show it with the spaces removed.
        db.Sql.ExecuteNonQuery("UPDATE SupplierPay SET SupplIBAN='BG80 BNBG 9661' WHERE SupplierPayID=801")
        ' The lowercase BIC must still match BPBIBGSF, so only the IBAN check fails; no file is
        ' written and 801 stays unmarked.
        Assert.Contains("BG80BNBG9661", Assert.Throws(Of Exception)(Function() Banking.ExportPayments(file, New List(Of Integer) From {801}, "bpbibgsf")).Message)
        Assert.False(IO.File.Exists(file))
        Assert.Equal(DBNull.Value, db.Sql.ExecuteScalar("SELECT BankFileGeneratedOn FROM SupplierPay WHERE SupplierPayID=801"))
    End Sub

    Private Shared Function IntrastatRows() As DataView
        ' Two goods lines. The first has a VAT number, deal type "11" and no second quantity; the
        ' second has no VAT number, deal type "2" and 4 supplementary units.
        Return Grid("TariffCode,EIK_DDS,DeliveryCountryCode,OriginCountryCode,DealType,IncotermsCode,TransportID,VehicleCountryCode,AreaCode," &
                    "NetWeight:System.Double,SecondUnitQty:System.Double,AmountBGN:System.Double,StatisticalAmt:System.Double",
                    {"73089098", "DE123456789", "DE", "BG", "11", "FCA", "3", "BG", "BG412", 12.3456, 0, 1000.4, 1010.6},
                    {"94032080", "", "AT", "CN", "2", "DAP", "3", "BG", "BG412", 0.5, 4, 50.5, 0.4})
    End Function

    <Fact>
    Public Sub ConvertToXMLSendsWritesTheDispatchDeclarationOfTheCompany()
        db.Sql.ExecuteNonQuery("DELETE FROM Company")
        ' Company 3 supplies the party data: its EIK becomes the party and PSI ID, and Phone2
        ' becomes the mobile number.
        db.Sql.ExecuteNonQuery("INSERT INTO Company (CompanyID, CompanyName, EIK, Phone1, Phone2, Address, ContactPerson, City, Zip, Email) VALUES " &
                               "(3, 'Acme', '123456789', '02 123', '0888 1', 'ul. Vitosha 1', 'I. Petrov', 'Sofia', '1000', 'a@acme.bg')")
        Dim data As New ActionData(IntrastatRows())
        data.Parameters.Add(New Parameter With {.Name = "Period"})
        ' Any day in March 2024 gives the reference period 2024-03.
        data.Parameters(0).SetValue(#3/15/2024#)
        data.Parameters.Add(New Parameter With {.Name = "CompanyID"})
        data.Parameters(1).SetValue(3)
        Dim file = Path.Combine(dir, "instat.xml")

        Using answers As New DialogAnswers(file)
            ' Returns False even when the file is written; the single message names that file.
            Assert.False(IntrastatXML.ConvertToXMLSends(data))
            Assert.Contains(file, Assert.Single(answers.Messages))
        End Using

        Dim env = XDocument.Load(file).Root.Element("Envelope")
        Assert.Equal("123456789", env.Element("Party").Element("partyId").Value)
        Assert.Equal("0888 1", env.Element("Party").Element("ContactPerson").Element("ContactPersonAddress").Element("mobilePhoneNumber").Value)
        Dim decl = env.Element("Declaration")
        ' Totals match the rounded sums: 12.3456 + 0.5 = 12.8456 gives 12.846, 1000.4 + 50.5 =
        ' 1050.9 gives 1051, and 1010.6 + 0.4 gives 1011. The flow code is D, with 2 lines.
        Assert.Equal({"2024-03", "123456789", "D", "12.846", "1051", "1011", "2"},
                     {"referencePeriod", "PSIId", "flowCode", "totalNetMass", "totalInvoicedAmount", "totalStatisticalValue", "totalNumberDetailedLines"}.Select(Function(n) decl.Element(n).Value))
        Dim items = decl.Elements("Item").ToList()
        ' Per item, net mass keeps 3 decimals (12.346) while amounts are whole numbers (1000,
        ' 1011). A zero second quantity is left empty, and deal type 11 splits into A=1 and B=1.
        Assert.Equal({"1", "73089098", "DE123456789", "DE", "12.346", "1000", "1011", "", "1", "1", "FCA"},
                     {"itemNumber", "CN8", "vinNumber", "MSConsDestCode", "netMass", "invoicedAmount", "statisticalValue", "supplementaryUnit", "natureOfTransactionACode", "natureOfTransactionBCode", "TODCode"}.Select(Function(n) items(0).Descendants(n).Single().Value))
        ' Deal type 2 gives A=2 and an empty B. A statistical value of 0.4 yields an empty
        ' element, while the 4 units are written.
        Assert.Equal({"2", "4", "", "2", ""}, {"itemNumber", "supplementaryUnit", "statisticalValue", "natureOfTransactionACode", "natureOfTransactionBCode"}.Select(Function(n) items(1).Descendants(n).Single().Value))
    End Sub

    <Fact>
    Public Sub ConvertToXMLTransWritesTheGoodsLinesWithTheCorrectedAmountsAndNothingWhenCancelled()
        Dim rows = IntrastatRows()
        ' AmountBGNCorr is the amount this export writes: row 0 gets 900.6, and row 1 stays
        ' DBNull.
        rows.Table.Columns.Add("AmountBGNCorr", GetType(Double))
        rows.Table.Rows(0)("AmountBGNCorr") = 900.6
        Dim file = Path.Combine(dir, "intrans.xml")

        Using answers As New DialogAnswers(file)
            Assert.False(IntrastatXML.ConvertToXMLTrans(New ActionData(rows)))
        End Using
        Dim root = XDocument.Load(file).Root
        Assert.Equal("INTRANS", root.Name.LocalName)
        ' 900.6 rounds to 901. Row 1 gives 0 from its empty correction, not its AmountBGN of 50.5.
        Assert.Equal({"901", "0"}, root.Elements("Item").Select(Function(i) i.Element("invoicedAmount").Value))

        IO.File.Delete(file)
        ' The String cast selects the overload that answers the save dialog with no path, which is
        ' a cancel; then no message is shown and no file is written.
        Using answers As New DialogAnswers(CType(Nothing, String))
            IntrastatXML.ConvertToXMLTrans(New ActionData(rows))
            Assert.Empty(answers.Messages)
        End Using
        Assert.False(IO.File.Exists(file))
    End Sub

    <Fact>
    Public Sub ArticleSpreadsTheDutyAndVATGapsByQuantityWithTheLeftoverCentsOnTheFirstLines()
        ' Going by the asserts, the article's totals are 15 for duty and 3.5 for VAT.
        Dim a As New Article(1, 15D, 3.5D)
        a.Details.Add(New CustomsDetail With {.Qty = 1, .Mito = 5D, .TransportMito = 1D, .TransportVAT = 0.2D})
        a.Details.Add(New CustomsDetail With {.Qty = 1, .TransportMito = 1D, .TransportVAT = 0.2D})
        a.Details.Add(New CustomsDetail With {.Qty = 1})

        ' The duty gap 15 - 5 = 10 over 3 units is 3.333 per unit. Each line gets 3.33, and the
        ' leftover cent goes to the first line.
        a.CalculateMito()
        Assert.Equal({3.34D, 3.33D, 3.33D}, a.Details.Select(Function(d) d.AddMito))
        ' VAT is 20% of each line's duty plus added duty: (5 + 3.34) × 0.2 = 1.668 and 3.33 × 0.2
        ' = 0.666, 3.0 in all. The VAT gap 3.5 - 3.0 = 0.5 gives 0.16 per line, with the two
        ' leftover cents on the first two lines.
        a.CalculateVAT()
        Assert.Equal({1.668D, 0.666D, 0.666D}, a.Details.Select(Function(d) d.VAT))
        Assert.Equal({0.17D, 0.17D, 0.16D}, a.Details.Select(Function(d) d.AddVAT))
        ' Transport sums the lines' transport duty and VAT: 1 + 0.2 + 1 + 0.2 = 2.4.
        Assert.Equal(2.4D, a.Transport)

        ' Lines that already carry more than the totals keep what they have.
        Dim b As New Article(2, 1D, 0D)
        ' Duty of 4 against a total of 1 leaves a negative gap, which is not spread.
        b.Details.Add(New CustomsDetail With {.Qty = 2, .Mito = 4D})
        b.CalculateMito()
        b.CalculateVAT()
        Assert.Equal(0D, b.Details(0).AddMito)
        Assert.Equal(0D, b.Details(0).AddVAT)
    End Sub

    <Fact>
    Public Sub BG415AWritesAndReadsTheCustomsDeclarationMessage()
        ' Arrays hold the repeated groups of the message; only a few fields are filled for the
        ' round trip.
        Dim msg As New BG415A With {.MessageType = "BG415A", .Sender = "ACME", .preparationDateAndTime = "20240315T1000",
            .DECHEA = {New BG415ADECHEA With {.DeclarationType = "EX", .TotalNumberOfItems = "1"}},
            .LODGINGOFFICE = {New BG415ALODGINGOFFICE With {.ReferenceNumber = "BG001000"}},
            .EXPORTER = {New BG415AEXPORTER With {.Name = "Acme", .ADDRESS = {New ADDRESS With {.City = "Sofia", .CountryCode = "BG"}}}},
            .GOODSSHIPMENT = {New BG415AGOODSSHIPMENT With {
                .GOODITEM = {New BG415AGOODSSHIPMENTGOODITEM With {.GoodsItemNo = "1", .StatisticalValue = "1010",
                    .Commodity = {New BG415AGOODSSHIPMENTGOODITEMCommodity With {.GoodDescription = "Steel frames"}}}}}}}
        Dim serializer As New XmlSerializer(GetType(BG415A))
        Dim sw As New StringWriter()
        serializer.Serialize(sw, msg)

        ' The root and child element names come out as the type and property names.
        Dim root = XDocument.Parse(sw.ToString()).Root
        Assert.Equal("BG415A", root.Name.ToString())
        Assert.Equal("EX", root.Element("DECHEA").Element("DeclarationType").Value)
        Assert.Equal("BG001000", root.Element("LODGINGOFFICE").Element("ReferenceNumber").Value)
        Assert.Equal("Sofia", root.Element("EXPORTER").Element("ADDRESS").Element("City").Value)
        Assert.Equal("Steel frames", root.Element("GOODSSHIPMENT").Element("GOODITEM").Element("Commodity").Element("GoodDescription").Value)

        ' Reading the same text back must restore the values, including those nested several
        ' levels deep.
        Dim back = CType(serializer.Deserialize(New StringReader(sw.ToString())), BG415A)
        Assert.Equal("20240315T1000", back.preparationDateAndTime)
        Assert.Equal("1010", back.GOODSSHIPMENT(0).GOODITEM(0).StatisticalValue)
        Assert.Equal("Steel frames", back.GOODSSHIPMENT(0).GOODITEM(0).Commodity(0).GoodDescription)
    End Sub

    ''' <summary>
    ''' A minimal bank-to-customer statement with no namespace: one closing balance and one booked
    ''' debit entry with a remittance text.
    ''' </summary>
    Private Const Statement As String =
        "<Document><BkToCstmrStmt><GrpHdr><MsgId>M1</MsgId><CreDtTm>2024-03-01T10:00:00</CreDtTm></GrpHdr>" &
        "<Stmt><Id>S1</Id><CreDtTm>2024-03-01T10:00:00</CreDtTm><Acct><Id><IBAN>BG11BPBI79401234567890</IBAN></Id><Ccy>BGN</Ccy></Acct>" &
        "<Bal><Tp><CdOrPrtry><Cd>CLBD</Cd></CdOrPrtry></Tp><Amt Ccy=""BGN"">1500.25</Amt><CdtDbtInd>CRDT</CdtDbtInd><Dt><Dt>2024-02-29</Dt></Dt></Bal>" &
        "<Ntry><Amt Ccy=""BGN"">120.50</Amt><CdtDbtInd>DBIT</CdtDbtInd><Sts><Cd>BOOK</Cd></Sts><BookgDt><Dt>2024-02-29</Dt></BookgDt>" &
        "<NtryDtls><TxDtls><Refs><EndToEndId>E2E-1</EndToEndId></Refs><RmtInf><Ustrd>ф-ра 17</Ustrd></RmtInf></TxDtls></NtryDtls></Ntry>" &
        "</Stmt></BkToCstmrStmt></Document>"

    <Fact>
    Public Sub ABankStatementReadsIntoTheCamt053Model()
        Dim doc = CType(New XmlSerializer(GetType(BankingSchemas.Document)).Deserialize(New StringReader(Statement)), BankingSchemas.Document)

        Dim stmt = Assert.Single(doc.BkToCstmrStmt.Stmt)
        Assert.Equal("M1", doc.BkToCstmrStmt.GrpHdr.MsgId)
        ' Choice elements land in Item: the IBAN under Acct/Id, the balance code under
        ' Tp/CdOrPrtry and the entry status under Sts.
        Assert.Equal("BG11BPBI79401234567890", stmt.Acct.Id.Item)
        Dim bal = Assert.Single(stmt.Bal)
        Assert.Equal("CLBD", bal.Tp.CdOrPrtry.Item)
        Assert.Equal(1500.25D, bal.Amt.Value)
        Assert.Equal(BankingSchemas.CreditDebitCode.CRDT, bal.CdtDbtInd)
        Dim entry = Assert.Single(stmt.Ntry)
        Assert.Equal(120.5D, entry.Amt.Value)
        Assert.Equal("BGN", entry.Amt.Ccy)
        Assert.Equal(BankingSchemas.CreditDebitCode.DBIT, entry.CdtDbtInd)
        Assert.Equal("BOOK", entry.Sts.Item)
        ' BookgDt can hold either a date or a date-time; ItemElementName tells which, here Dt.
        Assert.Equal(#2/29/2024#, entry.BookgDt.Item)
        Assert.Equal(BankingSchemas.ItemChoiceType12.Dt, entry.BookgDt.ItemElementName)
        ' The nested Single calls also check that there is exactly one NtryDtls and one TxDtls.
        Dim tx = Assert.Single(Assert.Single(entry.NtryDtls).TxDtls)
        Assert.Equal("E2E-1", tx.Refs.EndToEndId)
        Assert.Equal("ф-ра 17", Assert.Single(tx.RmtInf.Ustrd))
    End Sub
End Class
