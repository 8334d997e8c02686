Imports System.Reflection
Imports System.Windows.Forms
Imports CustCommon

''' <summary>Every screen of the library can be created and shown, with its look-ups read from the database.</summary>
<Collection("db")>
Partial Public Class FormsTests
    ''' <summary>
    ''' The shared Database fixture; the tests in the partial file use it too.
    ''' </summary>
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
        ' DocumentLookup watches the user's Desktop; a machine without one gets the folder.
        IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop, Environment.SpecialFolderOption.DoNotVerify))
    End Sub

    ''' <summary>
    ''' Yields, as one-element argument rows, the full name of each non-abstract Form or UserControl
    ''' of the CustCommon assembly. Only types with a parameterless constructor, public or not, are
    ''' included, since OpensAndCloses creates them through Activator.
    ''' </summary>
    Public Shared Function Screens() As IEnumerable(Of Object())
        Return GetType(CustCommon.CommonDAL).Assembly.GetTypes().
            Where(Function(t) Not t.IsAbstract AndAlso (GetType(Form).IsAssignableFrom(t) OrElse GetType(UserControl).IsAssignableFrom(t)) AndAlso
                              t.GetConstructor(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing, Type.EmptyTypes, Nothing) IsNot Nothing).
            Select(Function(t) New Object() {t.FullName})
    End Function

    ''' <summary>What the code's own callers set before they show a screen.</summary>
    Private Shared ReadOnly Callers As New Dictionary(Of String, Action(Of Control)) From {
        {"frmCalcPrice", Sub(c) CalcPrice(CType(c, frmCalcPrice))},
        {"frmDimBegSldCorrection", Sub(c)
                                       ' The balance correction screen is given an account key, an
                                       ' AD_ENTITY attribute, quantity 10, amount 25, a date, a
                                       ' unit and entity P1 before it shows.
                                       With CType(c, frmDimBegSldCorrection)
                                           .ID = 1 : .AccountKey = "30200000000001" : .AttrKey = "AD_ENTITY=P1" : .Unit = "kg"
                                           .QtyBal = 10 : .AmountBal = 25 : .CurrDate = #1/1/2024# : .EntityID = "P1"
                                       End With
                                   End Sub},
        {"frmExpTest", Sub(c) CType(c, frmExpTest).FormulaID = 7},
        {"frmFolderEditor", Sub(c) CType(c, frmFolderEditor).TreeName = "ProductCategory"},
        {"frmFolderProperties", Sub(c)
                                    ' Folder 5 is the component folder that Rows seeds.
                                    CType(c, frmFolderProperties).FolderID = 5
                                    CType(c, frmFolderProperties).Mode = frmFolderProperties.FolderMode.Components
                                End Sub},
        {"frmFolderPropertiesNew", Sub(c)
                                       ' The new folder screen gets the same seeded folder 5 in
                                       ' components mode.
                                       CType(c, frmFolderPropertiesNew).FolderID = 5
                                       CType(c, frmFolderPropertiesNew).Mode = frmFolderPropertiesNew.FolderMode.Components
                                   End Sub},
        {"frmFormulaUse", Sub(c) CType(c, frmFormulaUse).FormulaID = 7},
        {"frmGrantRights", Sub(c)
                               ' Rights are granted on formula 7, which Rows seeds.
                               CType(c, frmGrantRights).CurrentEntityType = frmGrantRights.EntityType.Formula
                               CType(c, frmGrantRights).EntityID = 7
                           End Sub},
        {"frmMonthEndSort", Sub(c) Find(Of DataGridView)(c, "dgItems").DataSource = SortItems()},
        {"frmOperDesc", Sub(c) CType(c, frmOperDesc).OperationID = 3},
        {"frmPriceEdit", Sub(c) CType(c, frmPriceEdit).Init(4, Nothing, Nothing, "P1", 10D, Nothing, #1/1/2024#, Nothing, Nothing)},
        {"frmPriceUpdate", Sub(c) CType(c, frmPriceUpdate).CurrentUpdate.CurrencyID = "EUR"},
        {"frmStartPay", Sub(c)
                            ' Currency BGN and company 1 match bank account 10 of Rows.
                            CType(c, frmStartPay).Currency = "BGN"
                            CType(c, frmStartPay).CompanyID = 1
                        End Sub}}

    ''' <summary>The rows the screens read when they open.</summary>
    Private Sub Rows()
        ' Empties each table the screens read when they open. The inserts below add only the rows
        ' those look-ups and trees use.
        db.Sql.ExecuteNonQuery("DELETE FROM ComponentFolder; DELETE FROM ComponentFolderAccKeys; DELETE FROM Company; DELETE FROM AccGroup; " &
                               "DELETE FROM WarehouseMaster; DELETE FROM ProductGroup; DELETE FROM ProductCategory; DELETE FROM EmployeeMaster; " &
                               "DELETE FROM BankAccounts; DELETE FROM FormulaDef; DELETE FROM FormulaDefFolder; DELETE FROM OperationDef; " &
                               "DELETE FROM OperationDefFolder; DELETE FROM PositionToDepartments; DELETE FROM PriceListHeader; DELETE FROM GLYearEntity; " &
                               "DELETE FROM AttributeFolders; DELETE FROM FormulaConstFolder")
        db.Sql.ExecuteNonQuery("INSERT INTO AttributeFolders (ID, ParentID, Name) VALUES (1, NULL, 'Attributes')")
        db.Sql.ExecuteNonQuery("INSERT INTO FormulaConstFolder (ID, ParentID, Name) VALUES (1, NULL, 'Constants')")
        ' Component folder 5 sends scrap to warehouse 2, which its screen shows as Scrap.
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID, Name, SentToScrapWrhID, ProductCategoryID, ProductGroupID, IsConfig) VALUES (5, 'Profiles', 2, 1, 1, 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO Company (CompanyID, CompanyName) VALUES (1, 'First'), (2, 'Second')")
        db.Sql.ExecuteNonQuery("INSERT INTO AccGroup (ID, Name) VALUES (1, 'Distribution')")
        db.Sql.ExecuteNonQuery("INSERT INTO WarehouseMaster (WarehouseMasterID, WarehouseName) VALUES (1, 'Main'), (2, 'Scrap')")
        db.Sql.ExecuteNonQuery("INSERT INTO ProductGroup (ID, Name, NameBG) VALUES (1, 'Doors', 'Врати'), (2, 'Windows', 'Прозорци')")
        db.Sql.ExecuteNonQuery("INSERT INTO ProductCategory (ID, ParentID, Name, NameBG, Code) VALUES (1, NULL, 'Aluminium', 'Алуминий', 'AL')")
        db.Sql.ExecuteNonQuery("INSERT INTO EmployeeMaster (EmployeeNo, EmployeeName, EmployeeFullName) VALUES (1, 'Ivan', 'Ivan Petrov'), (2, 'Maria', 'Maria Ivanova')")
        ' Only account 10 is active, in BGN and of company 1. Account 11 is inactive and account
        ' 12 belongs to company 2.
        db.Sql.ExecuteNonQuery("INSERT INTO BankAccounts (BankAccountID, CompanyID, Currency, BankName, Inactive) VALUES (10, 1, 'BGN', 'First bank', 0), (11, 1, 'EUR', 'Old bank', 1), (12, 2, 'BGN', 'Other', 0)")
        db.Sql.ExecuteNonQuery("INSERT INTO FormulaDefFolder (ID, ParentID, Name) VALUES (1, NULL, 'Formulas')")
        ' Formula 7, with text 2*3, is the one the formula screens and the lookup open.
        db.Sql.ExecuteNonQuery("INSERT INTO FormulaDef (ID, Name, Description, Text, FolderID) VALUES (7, 'Length', 'Length in m', '2*3', 1)")
        ' Folder 2 sits under folder 1, and operation 3 below is in folder 2.
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDefFolder (FolderID, ParentFolderID, FolderName) VALUES (1, NULL, 'Cutting'), (2, 1, 'Saws')")
        db.Sql.ExecuteNonQuery("INSERT INTO PositionToDepartments (PositionID, PositionName) VALUES (1, 'Cutter')")
        ' Operation 3's description is RTF text.
        db.Sql.ExecuteNonQuery("INSERT INTO OperationDef (OperationID, Number, Name, FolderID, OperationQualificationID, Description) VALUES (3, '010', 'Cut', 2, 1, '{\rtf1 Cut to length}')")
        ' Price list 4, in EUR with its BGNRate, is the list the price screens use.
        db.Sql.ExecuteNonQuery("INSERT INTO PriceListHeader (ID, Name, Currency, BGNRate) VALUES (4, 'Retail', 'EUR', 1.95583)")
    End Sub

    <Theory>
    <MemberData(NameOf(Screens))>
    Public Sub OpensAndCloses(typeName As String)
        Rows()
        ' The name comes from Screens, and the assembly resolves it back to the type.
        Dim t = GetType(CustCommon.CommonDAL).Assembly.GetType(typeName)
        ' Passing True lets Activator use a non-public constructor, which Screens admits.
        Dim ctl = CType(Activator.CreateInstance(t, True), Control)
        ' Callers is keyed by the short type name; screens without an entry open with their
        ' defaults.
        If Callers.ContainsKey(t.Name) Then Callers(t.Name)(ctl)
        ' A Form is shown as itself; a UserControl is placed on a new plain form.
        Dim host As Form = If(TryCast(ctl, Form), New Form())
        If host IsNot ctl Then host.Controls.Add(ctl)
        Dim errors = ShownErrors(Sub()
                                     ' Any question raised while the screen shows or closes is
                                     ' answered No.
                                     Dialogs.Answering(DialogResult.No, Sub()
                                                                            host.Show()
                                                                            Application.DoEvents()
                                                                            ' The screen must actually be visible after the
                                                                            ' message loop has run once.
                                                                            Assert.True(ctl.Visible)
                                                                            host.Close()
                                                                        End Sub)
                                 End Sub)
        ' The host is disposed before the error check, so it is gone even when the screen reported
        ' errors.
        host.Dispose()
        ' Any text written through ErrHandler.ShowErr to the error stream fails the screen.
        Assert.Equal("", errors)
    End Sub

    <Fact>
    Public Sub LookUpsListTheirRowsFromTheDatabase()
        Rows()
        ' Folder 5 in components mode has scrap warehouse 2.
        Using f As New frmFolderProperties With {.FolderID = 5, .Mode = frmFolderProperties.FolderMode.Components}
            f.Show()
            Application.DoEvents()
            ' The tpOther tab is selected and the loop run, so its look-ups are filled before they
            ' are read.
            f.TabFolders.SelectedTab = f.TabFolders.TabPages("tpOther")
            Application.DoEvents()
            ' Both seeded warehouses are offered.
            Assert.Equal({"1", "2"}, Items(Find(Of ComboBox)(f, "lkpCompWrhID"), "WarehouseMasterID"))
            ' The warehouse name box follows the folder's scrap warehouse 2.
            Assert.Equal("Scrap", Find(Of Control)(f, "txtWarehouseName").Text)
            Dialogs.Answering(DialogResult.No, AddressOf f.Close)
        End Using
        ' Company 1 and BGN are set before Show, as Callers does for this screen.
        Using f As New frmStartPay With {.CompanyID = 1, .Currency = "BGN"}
            f.Show()
            Application.DoEvents()
            ' Only bank account 10 is offered: 11 is inactive and 12 belongs to company 2.
            Assert.Equal({"10"}, Items(Find(Of ComboBox)(f, "lkpBankAcc"), "BankAccountID"))
            Find(Of RKbaseControlLib.RKbaseLookup)(f, "lkpBankAcc").Text = "10"
            ' ValidateChildren runs the lookup's validation, which fills in the bank name.
            f.ValidateChildren()
            Assert.Equal("First bank", Find(Of Control)(f, "txtBank").Text)
            Dialogs.Answering(DialogResult.No, AddressOf f.Close)
        End Using
        Using f As New frmGrantRights
            f.Show()
            Application.DoEvents()
            ' Both seeded employees are listed.
            Assert.Equal({"1", "2"}, Items(Find(Of ComboBox)(f, "lkpPermitChangesTo"), "EmployeeNo"))
            f.EmployeeID = 2
            ' Setting EmployeeID shows employee 2's full name from EmployeeFullName.
            Assert.Equal("Maria Ivanova", Find(Of Control)(f, "txtPermitChangesTo").Text)
            Dialogs.Answering(DialogResult.No, AddressOf f.Close)
        End Using
    End Sub

    ' ---- the screens' own rules ----

    <Fact>
    Public Sub PriceUpdateIndexesByPercentOrAddsAFixedAmount()
        ' PriceRows gives two EUR rows on list 4, priced 1.234 and 5.
        Dim prices = PriceRows()
        ' Driving waits for the frmPriceUpdate that UpdatePrices opens and plays the user's part
        ' on it.
        Driving(Of frmPriceUpdate)(Sub(f)
                                       ' The currency is taken from the rows handed over.
                                       Assert.Equal("EUR", Find(Of Control)(f, "txtCurrency").Text)
                                       Find(Of Control)(f, "txtPercent").Text = "10"
                                       ' A 10 % index becomes a factor of 1.1.
                                       Assert.Equal(1.1D, f.CurrentUpdate.Coeff)
                                       ' Focus moves onto the date picker, its value is set, and
                                       ' focus moves to OK, as a user's tabbing would. The
                                       ' picker's leave and validation therefore run before the
                                       ' click.
                                       Find(Of DateTimePicker)(f, "dpStartDate").Focus()
                                       Find(Of DateTimePicker)(f, "dpStartDate").Value = #3/1/2024#
                                       Find(Of Button)(f, "bntOK").Focus()
                                       Find(Of Button)(f, "bntOK").PerformClick()
                                   End Sub, Sub() PriceHelper.UpdatePrices(New RKbaseCommon.ActionData(prices.DefaultView)))
        ' 1.234 × 1.1 = 1.3574, kept as 1.357; 5 × 1.1 = 5.5.
        Assert.Equal({1.357, 5.5}, prices.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("Price"))))
        ' Row 0's start date follows the date chosen.
        Assert.Equal(#3/1/2024#, prices.Rows(0)("StartDate"))
        ' Changed rows get Modified in their RowState column.
        Assert.Equal("Modified", prices.Rows(1)("RowState"))
        Driving(Of frmPriceUpdate)(Sub(f)
                                       ' An amount given in place of a percent leaves Coeff as
                                       ' Nothing.
                                       Find(Of Control)(f, "txtAmount").Text = "0.5"
                                       Assert.Null(f.CurrentUpdate.Coeff)
                                       Find(Of DateTimePicker)(f, "dpStartDate").Focus()
                                       Find(Of DateTimePicker)(f, "dpStartDate").Value = #3/1/2024#
                                       Find(Of Button)(f, "bntOK").Focus()
                                       Find(Of Button)(f, "bntOK").PerformClick()
                                   End Sub, Sub() PriceHelper.UpdatePrices(New RKbaseCommon.ActionData(prices.DefaultView)))
        ' The 0.5 is added to each price left by the first run: 1.357 + 0.5 and 5.5 + 0.5.
        Assert.Equal({1.857, 6.0}, prices.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("Price"))))
    End Sub

    <Fact>
    Public Sub PriceEditTakesThePriceInBgnAndTheKeepFuturePricesChoice()
        Rows()
        db.Sql.ExecuteNonQuery("DELETE FROM PriceList2Component")
        ' P1 has two prices on list 4, one starting later; P2 has one.
        db.Sql.ExecuteNonQuery("INSERT INTO PriceList2Component (PriceListID, ComponentID, Price, StartDate) VALUES (4, 'P1', 10, '2024-01-01'), (4, 'P1', 12, '2024-06-01'), (4, 'P2', 9, '2024-06-01')")
        Dim prices = PriceRows()
        prices.Columns.Add("PriceBGN", GetType(Decimal))
        ' AcceptChanges makes the rows start unchanged, with the added PriceBGN column.
        prices.AcceptChanges()
        Dim data As New RKbaseCommon.ActionData(prices.DefaultView)
        ' The edit applies to row 0, P1.
        data.CurrentRow = prices.DefaultView(0)
        Driving(Of frmPriceEdit)(Sub(f)
                                     Dim future = CType(Find(Of RKbaseControlLib.RKbaseGrid)(f, "dgFuturePrices").DataSource, DataTable)
                                     ' The grid lists both of P1's list-4 start dates and none of
                                     ' P2's.
                                     Assert.Equal({#1/1/2024#, #6/1/2024#}, future.Rows.Cast(Of DataRow).Select(Function(r) CDate(r("StartDate"))))
                                     ' The price is entered in BGN.
                                     Find(Of Control)(f, "txtPriceBGN").Text = "3.91166"
                                     Find(Of CheckBox)(f, "chbKeepFuture").Focus()
                                     ' Unticking the box keeps no future prices.
                                     Find(Of CheckBox)(f, "chbKeepFuture").Checked = False
                                     Find(Of Button)(f, "bntOK").Focus()
                                     Find(Of Button)(f, "bntOK").PerformClick()
                                 End Sub, Sub() PriceHelper.EditPrice(data))
        ' 3.91166 divided by list 4's BGNRate of 1.95583 gives the expected price 2.
        Assert.Equal(2D, prices.Rows(0)("Price"))
        Assert.Equal(3.91166D, prices.Rows(0)("PriceBGN"))
        ' KeepFuturePrices follows the unticked box.
        Assert.Equal(False, prices.Rows(0)("KeepFuturePrices"))
        Assert.Equal("Modified", prices.Rows(0)("RowState"))
    End Sub

    <Fact>
    Public Sub GetPeriodOffersThisMonthAndGivesBackTheChosenRange()
        Using f As New frmGetPeriod
            f.Show()
            ' Without caller dates, the screen offers the current month, from its first day.
            Assert.Equal(New Date(Today.Year, Today.Month, 1), f.DateFrom)
            ' The end date is the last day of the month: the day before the next month's first.
            Assert.Equal(New Date(Today.Year, Today.Month, 1).AddMonths(1).AddDays(-1), f.DateTo)
            Dim period = Find(Of RKbaseControlLib.ctlDatePeriod)(f, "CtlDatePeriod1")
            period.DateFrom = #2/1/2024#
            ' Setting the period control changes the form's own values at once, without pressing
            ' OK.
            period.DateTo = #2/29/2024#
            Assert.Equal(#2/1/2024#, f.DateFrom)
            Assert.Equal(#2/29/2024#, f.DateTo)
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub MfgStrategyOffersTheSettingAndGivesBackTheChoice()
        ' The global setting is what the lot strategy box starts with.
        RKbaseCommon.CommonRes.GlobalSettings("MfgLotStrategy") = "MaterialSafe"
        Using f As New frmMfgStrategy
            f.Show()
            Dim lots = Find(Of ComboBox)(f, "cboMfgLotStrategy")
            Assert.Equal("MaterialSafe", lots.SelectedValue)
            lots.SelectedValue = "OrderSafe"
            ' The setup count box holds the enum's integer value.
            Find(Of ComboBox)(f, "cboSetupCountStrategy").SelectedValue = CInt(CommonDAL.SetupCountStrategyEnum.Risky)
            Find(Of Button)(f, "btnOK").PerformClick()
            ' After OK, both choices come back through the form's properties.
            Assert.Equal("OrderSafe", f.MfgLotStrategy)
            Assert.Equal(CommonDAL.SetupCountStrategyEnum.Risky, f.SetupCountStrategy)
        End Using
        ' The setting is removed so later tests read no leftover value.
        RKbaseCommon.CommonRes.GlobalSettings.Remove("MfgLotStrategy")
    End Sub

    <Fact>
    Public Sub MonthEndSortWritesTheTicksIntoTheCallersTable()
        Dim items = SortItems()
        Using f As New frmMonthEndSort
            Dim grid = Find(Of DataGridView)(f, "dgItems")
            ' The caller binds its table before Show, as Callers does for this screen.
            grid.DataSource = items
            f.Show()
            Application.DoEvents()
            ' Only these columns are visible, with the headers as they stand; one header is empty.
            Assert.Equal({"Извади", "Продукт #", "Описание", "С-ка материали", "", "#"}, grid.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).Select(Function(c) c.HeaderText))
            Dim tick = grid.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.HeaderText = "Извади")
            ' The tick column is a checkbox column that the user can edit.
            Assert.IsType(Of DataGridViewCheckBoxColumn)(tick)
            Assert.False(tick.ReadOnly)
            grid.Rows(1).Cells(tick.Index).Value = True
            ' EndEdit commits the tick to the bound row.
            grid.EndEdit()
            f.Close()
        End Using
        ' Row 0, never ticked, keeps a null Selected, while row 1 holds True in the caller's own
        ' table.
        Assert.True(items.Rows(0).IsNull("Selected"))
        Assert.Equal(True, items.Rows(1)("Selected"))
    End Sub

    <Fact>
    Public Sub WarningsAreMarkedReadOrNewForTheUser()
        db.Sql.ExecuteNonQuery("DELETE FROM Warnings")
        ' Employee 1 has a new warning 1 and a read warning 2; warning 3 belongs to employee 2.
        db.Sql.ExecuteNonQuery("INSERT INTO Warnings (ID, EmplID, SenderID, Date, Text, Status) VALUES (1, 1, 2, '2024-01-02', 'Stock low', 0), (2, 1, 2, '2024-01-01', 'Order late', 1), (3, 2, 1, '2024-01-01', 'Not mine', 0)")
        Using f As New frmWarning
            f.Show()
            Application.DoEvents()
            ' LoadData returns how many of the current employee's warnings are new: just warning
            ' 1.
            Assert.Equal(1, f.LoadData())
            Dim grid = Find(Of DataGridView)(f, "dgWarnings")
            grid.ClearSelection()
            grid.Rows(0).Selected = True
            ' Marking as read writes Status 1 for the selected warning.
            Item(Of ToolStripItem)(f, "btnMarkAsRead").PerformClick()
            Assert.Equal(1, db.Sql.ExecuteScalar("SELECT Status FROM Warnings WHERE ID=1"))
            ' After that, none of the employee's warnings is new.
            Assert.Equal(0, f.LoadData())
            grid.ClearSelection()
            ' The second row is warning 2, which is marked new again.
            grid.Rows(1).Selected = True
            Item(Of ToolStripItem)(f, "btnMarkAsNew").PerformClick()
            Assert.Equal(0, db.Sql.ExecuteScalar("SELECT Status FROM Warnings WHERE ID=2"))
            ' Warning 3, of employee 2, still has Status 0.
            Assert.Equal(0, db.Sql.ExecuteScalar("SELECT Status FROM Warnings WHERE ID=3"))
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub FormulaLookupShowsTheFormulaOfAnIdAndRemovesIt()
        Rows()
        Using host As New Form, f As New FormulaLookup
            host.Controls.Add(f)
            host.Show()
            ' Setting an ID loads the formula's name, text and description.
            f.SelectedValue = 7
            Assert.Equal({"Length", "2*3", "Length in m"}, {f.FormulaName, f.FormulaText, f.FormulaDescription})
            ' A string ID is taken as the integer 7.
            f.SelectedValue = "7"
            Assert.Equal(7, f.SelectedValue)
            Item(Of ToolStripItem)(f, "mnuRemoveFormula").PerformClick()
            ' Removing the formula leaves DBNull and an empty text.
            Assert.Equal(DBNull.Value, f.SelectedValue)
            Assert.Equal("", f.FormulaText)
        End Using
    End Sub

    <Fact>
    Public Sub DocumentLookupShowsTheDocumentOfAnId()
        db.Sql.ExecuteNonQuery("DELETE FROM Documents")
        db.Sql.ExecuteNonQuery("INSERT INTO Documents (DocumentID, VersionID, Title, Description, Hyperlink) VALUES (12, 1, 'Invoice', 'Invoice 12', 'ftp://docs/12.pdf')")
        Using host As New Form, d As New DocumentLookup
            host.Controls.Add(d)
            host.Show()
            ' A string ID loads the document's title, description and hyperlink.
            d.SelectedValue = "12"
            Assert.Equal({"Invoice", "Invoice 12", "ftp://docs/12.pdf"}, {d.DocumentTitle, d.DocumentDescription, d.DocumentHyperlink})
            ' A value that matches no document stays as given, and the fields are cleared.
            d.SelectedValue = "abc"
            Assert.Equal("abc", d.SelectedValue)
            Assert.Equal("", d.DocumentTitle)
        End Using
        ' A watch folder that does not exist leaves the control watching nothing.
        RKbaseCommon.CommonRes.SaveValueInRegistry("DocumentLookup", "WatchFolder", IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N")))
        ' The Finally removes the registry value, so no later DocumentLookup reads it.
        Try
            Using d As New DocumentLookup
                ' Turning ReadOnly off, which lets a control take watched files, must not throw
                ' while the folder is missing.
                d.ReadOnly = False
            End Using
        Finally
            Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\RKbase\DocumentLookup", True).DeleteValue("WatchFolder")
        End Try
    End Sub

    <Fact>
    Public Sub DocumentLookupTakesAPdfOfTheWatchedFolderIntoAnEmptyControlAndDeletesItOnceUploaded()
        db.Sql.ExecuteNonQuery("DELETE FROM Documents")
        db.Sql.ExecuteNonQuery("INSERT INTO Documents (DocumentID, VersionID, Title) VALUES (12, 1, 'Invoice')")
        Using host As New Form, d As New DocumentLookup
            ' Watching shows the control with the focus, so it watches the Desktop.
            Watching(host, d)
            ' A control holding a document skips the file, and an upload that fails (no archive set) keeps it.
            d.SelectedValue = 12
            ' The control holds document 12, so this pdf is skipped.
            Dim held = PdfArrives("held")
            ' Five seconds outlast the 3 s after which an uploaded file is deleted.
            Pump(5)
            ' Once cleared, the control takes the next pdf, but with no archive setting the upload
            ' fails.
            d.Clear()
            Dim failed = PdfArrives("failed")
            ' The failed upload reports through the error stream; the text is not checked.
            ShownErrors(Sub() Pump(5))
            Assert.Equal(DBNull.Value, d.SelectedValue)
            ' Both files are still on the Desktop, so they are removed here.
            Assert.Equal({True, True}, {IO.File.Exists(held), IO.File.Exists(failed)})
            IO.File.Delete(held) : IO.File.Delete(failed)
        End Using
    End Sub

    <Fact>
    Public Sub DocumentLookupUploadsAWatchedPdfOnlyWhenEditableAndDeletesThatFileAlone()
        db.Sql.ExecuteNonQuery("DELETE FROM Documents; DELETE FROM DocumentFolders")
        ' A pdf outside the watched folder, used for the drag and drop.
        Dim dropped = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".pdf")
        IO.File.WriteAllBytes(dropped, {4, 5, 6})
        Using ftp As New FtpServer, host As New Form, d As New DocumentLookup
            ' The archive settings point at the local FtpServer, with its user and password.
            RKbaseCommon.CommonRes.GlobalSettings("arch_url_ftp") = "ftp://127.0.0.1:" & ftp.Port & "/"
            RKbaseCommon.CommonRes.GlobalSettings("arch_usr") = FtpServer.User
            RKbaseCommon.CommonRes.GlobalSettings("arch_psw") = FtpServer.Password
            Try
                Watching(host, d)
                Dim scanned = PdfArrives("scanned")
                ' Waits up to 3 s until the scanned file is taken and the control holds a
                ' document.
                Pump(3, Function() Not IsDBNull(d.SelectedValue))
                ' The user drops a file of another folder on the control, which holds a document now: it is skipped and kept.
                GetType(Control).GetMethod("OnDragDrop", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(d, {New DragEventArgs(New DataObject(DataFormats.FileDrop, {dropped}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)})
                Pump(5)
                ' Only the scanned file reached the archive root.
                Assert.Equal({IO.Path.GetFileName(scanned)}, IO.Directory.GetFiles(ftp.Root).Select(Function(f) IO.Path.GetFileName(f)))
                ' The scanned file was deleted after its upload; the dropped one is kept.
                Assert.Equal({False, True}, {IO.File.Exists(scanned), IO.File.Exists(dropped)})
                ' A read-only control takes no file of the folder; made editable again, it does.
                d.Clear()
                ' While read-only, the control ignores files arriving in the folder.
                d.ReadOnly = True
                Dim kept = PdfArrives("readonly")
                Pump(5)
                Assert.Equal({True, True}, {IsDBNull(d.SelectedValue), IO.File.Exists(kept)})
                IO.File.Delete(kept)
                d.ReadOnly = False
                Dim taken = PdfArrives("editable")
                Pump(5)
                ' Editable again, the control takes the pdf, holds a document and deletes the
                ' file.
                Assert.Equal({False, False}, {IsDBNull(d.SelectedValue), IO.File.Exists(taken)})
            Finally
                ' The archive settings are removed even when an assertion fails.
                For Each key In {"arch_url_ftp", "arch_usr", "arch_psw"}
                    RKbaseCommon.CommonRes.GlobalSettings.Remove(key)
                Next
                IO.File.Delete(dropped)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AccountControlShowsBalancesAndTurnoversOfThePeriod()
        db.Sql.ExecuteNonQuery("DELETE FROM AccountMaster; DELETE FROM GLJournalDetail; DELETE FROM GLJournalHeader; DELETE FROM GLYearEntity")
        ' Account 304 exists only for year 2024, with unit kg.
        db.Sql.ExecuteNonQuery("INSERT INTO AccountMaster (AccountKey, Year, CompanyCode, AccountDescription, UnitCode) VALUES ('304', 2024, 1, 'Goods', 'kg')")
        ' Header 3 is rejected, so its 999 and 99 must not count.
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalHeader (ID, Date, CompanyCode, Rejected) VALUES (1, '2024-01-10', 1, 0), (2, '2024-02-05', 1, 0), (3, '2024-02-06', 1, 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO GLJournalDetail (GLJournalHeaderID, AccountKey, DebitAmount, DebitQty, CreditAmount, CreditQty) VALUES " &
                               "(1, '304', 100, 10, 0, 0), (2, '304', 50, 5, 0, 0), (2, '304', 0, 0, 30, 3), (3, '304', 999, 99, 0, 0)")
        Using host As New Form, a As New ctlAccount
            host.Controls.Add(a)
            host.Show()
            ' Header 1's entries, before the period, make the start balance 100 and 10. Header 2's
            ' give debit 50 and credit 30. The end is 100 + 50 − 30 = 120 and 10 + 5 − 3 = 12.
            a.LoadData("304", #2/1/2024#, #2/29/2024#)
            Dim texts = {"txtStartSaldoBGN", "txtStartSaldoQty", "txtDbBGN", "txtCrBGN", "txtEndSaldoBGN", "txtEndSaldoQty", "txtUnitCode"}.Select(Function(n) Find(Of Control)(a, n).Text)
            ' Numbers are formatted n2 in the current culture, on both sides of the comparison.
            Assert.Equal({100.0.ToString("n2"), 10.0.ToString("n2"), 50.0.ToString("n2"), 30.0.ToString("n2"), 120.0.ToString("n2"), 12.0.ToString("n2"), "kg"}, texts)
            a.LoadData("304", #2/1/2023#, #2/28/2023#)
            ' A year without an AccountMaster row leaves the end balance blank.
            Assert.Equal("", Find(Of Control)(a, "txtEndSaldoBGN").Text)
        End Using
    End Sub

    ' ---- helpers ----

    ''' <summary>The control on the shown form has the focus, so it watches its folder (the Desktop).</summary>
    Private Shared Sub Watching(host As Form, d As DocumentLookup)
        host.Controls.Add(d)
        ' Mono's watcher tells a file renamed into the folder as created: the control reacts to created files.
        RKbaseCommon.CommonRes.SaveValueInRegistry("DocumentLookup", "Mode", "create")
        host.Show()
        ' Focus is what sets the control watching its folder, as the summary says.
        d.Focus()
        Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\RKbase\DocumentLookup", True).DeleteValue("Mode")
    End Sub

    ''' <summary>A pdf renamed into the watched folder (the Desktop), as a browser saves one.</summary>
    Private Shared Function PdfArrives(name As String) As String
        ' A unique name on the Desktop; DoNotVerify gives the path even where the folder was never
        ' made.
        Dim path = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop, Environment.SpecialFolderOption.DoNotVerify), name & Guid.NewGuid().ToString("N") & ".pdf")
        ' The bytes go to a .part file first, and the rename brings the whole pdf into the folder
        ' in one step, so the control sees a finished file.
        IO.File.WriteAllBytes(path & ".part", {1, 2, 3})
        IO.File.Move(path & ".part", path)
        Return path
    End Function

    ''' <summary>Lets the screen work for the seconds given (the control deletes an uploaded file after 3 s), or until done.</summary>
    Private Shared Sub Pump(seconds As Integer, Optional done As Func(Of Boolean) = Nothing)
        Dim until = Date.Now.AddSeconds(seconds)
        ' The loop stops at the deadline or once done returns True; with no done, it runs the full
        ' time.
        While Date.Now < until AndAlso (done Is Nothing OrElse Not done())
            ' DoEvents lets the screen's queued messages and timers run between 20 ms sleeps.
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    Private Shared Function Find(Of T As Control)(parent As Control, name As String) As T
        ' Searches all descendants; Single fails when the name is missing or used more than once.
        Return CType(parent.Controls.Find(name, True).Single(), T)
    End Function

    Private Shared Function Items(box As ComboBox, column As String) As String()
        ' Reads the column from each DataRowView item; a box bound to another item type fails the
        ' cast.
        Return box.Items.Cast(Of DataRowView).Select(Function(r) CStr(r(column))).ToArray()
    End Function

    ''' <summary>Runs the job and gives what the screens reported through ErrHandler.ShowErr (the error stream).</summary>
    Private Shared Function ShownErrors(job As Action) As String
        ' The error stream is swapped for a StringWriter and restored in Finally, so a failing job
        ' does not leave Console.Error captured.
        Dim old = Console.Error
        Dim sw As New IO.StringWriter()
        Console.SetError(sw)
        Try
            job()
        Finally
            Console.SetError(old)
        End Try
        Return sw.ToString()
    End Function

    ''' <summary>A menu or tool-strip item of a screen.</summary>
    Private Shared Function Item(Of T As ToolStripItem)(owner As Control, name As String) As T
        ' The item is read through a property of that name, public or not, on the screen's own
        ' type. A name with no such property gives a NullReferenceException.
        Return CType(owner.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(owner), T)
    End Function

    ''' <summary>Runs the job; when it opens a screen of type T, the user's part is played on it once.</summary>
    Private Shared Sub Driving(Of T As Form)(user As Action(Of T), job As Action)
        ' Forms of type T already driven are recorded here, so each gets the user's part only
        ' once, however many ticks pass.
        Dim done As New HashSet(Of Form)
        Dim failure As Exception = Nothing
        ' A Forms timer ticks on the UI thread, also inside the modal loop of a dialog that job
        ' opens. The user's part therefore runs while job is still blocked in that dialog.
        Using tm As New Timer With {.Interval = 50}
            AddHandler tm.Tick, Sub()
                                    ' Any other modal form is an unexpected message. Its texts are
                                    ' kept for the failure, and it is closed with OK so the job
                                    ' can go on.
                                    For Each box In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal AndAlso Not TypeOf x Is T).ToList()
                                        failure = New Exception("Unexpected message: " & String.Join(" ", box.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                        box.DialogResult = DialogResult.OK
                                    Next
                                    For Each f In Application.OpenForms.OfType(Of T).Where(Function(x) x.Visible AndAlso Not done.Contains(x)).ToList()
                                        done.Add(f)
                                        ' A failing user part is stored and its form closed with
                                        ' Cancel, so job returns instead of waiting.
                                        Try
                                            user(f)
                                        Catch ex As Exception
                                            failure = ex
                                            f.DialogResult = DialogResult.Cancel
                                        End Try
                                    Next
                                End Sub
            tm.Start()
            job()
        End Using
        ' The last failure caught is raised once job returns, wrapped with the screen type's name.
        If failure IsNot Nothing Then Throw New Exception("While the user worked on " & GetType(T).Name, failure)
        ' Driven forms that are still open are disposed.
        For Each f In done.Where(Function(x) Not x.IsDisposed)
            f.Dispose()
        Next
        ' A job that never opened a T fails here.
        Assert.NotEmpty(done)
    End Sub

    ''' <summary>Two price-list rows as the price grid hands them over.</summary>
    Private Shared Function PriceRows() As DataTable
        ' Two rows on list 4 in EUR. Percent is null, and RowState and KeepFuturePrices are left
        ' unset for the code to fill.
        Dim dt As New DataTable()
        dt.Columns.Add("ID", GetType(Integer)) : dt.Columns.Add("PriceListID", GetType(Integer)) : dt.Columns.Add("ComponentID", GetType(String))
        dt.Columns.Add("Currency", GetType(String)) : dt.Columns.Add("Price", GetType(Decimal)) : dt.Columns.Add("Percent", GetType(Decimal))
        dt.Columns.Add("StartDate", GetType(Date)) : dt.Columns.Add("RowState", GetType(String)) : dt.Columns.Add("KeepFuturePrices", GetType(Boolean))
        dt.Rows.Add(1, 4, "P1", "EUR", 1.234D, DBNull.Value, #1/1/2024#)
        dt.Rows.Add(2, 4, "P2", "EUR", 5D, DBNull.Value, #1/1/2024#)
        Return dt
    End Function

    ''' <summary>
    ''' Five text columns and a Selected column that is left null in each row.
    ''' </summary>
    Private Shared Function SortItems() As DataTable
        Dim dt As New DataTable()
        For Each c In {"EntityID", "EntityKey", "EntityDesc", "AccKey", "AccDesc"}
            dt.Columns.Add(c, GetType(String))
        Next
        dt.Columns.Add("Selected", GetType(Boolean))
        dt.Rows.Add("P1", "K1", "Profile", "302", "Materials")
        dt.Rows.Add("P2", "K2", "Door", "302", "Materials")
        Return dt
    End Function

    ''' <summary>frmCalcPrice as DravovexCommon's invoice and warehouse-request callers set it, on a request without lines.</summary>
    Private Shared Sub CalcPrice(f As frmCalcPrice)
        ' Request header 1 with no detail lines; the detail table has the columns that the field
        ' names below point at.
        Dim ds As New RKbaseCommon.RKbaseDataSet()
        ds.Tables.Add("WarehouseRequestHeader").Columns.Add("WarehouseRequestHeaderID", GetType(Integer))
        ds.Tables(0).Rows.Add(1)
        With ds.Tables.Add("WarehouseRequestDetail").Columns
            .Add("EntityID", GetType(String)) : .Add("EntityDesc", GetType(String)) : .Add("Qty", GetType(Decimal))
            .Add("UnitPrice", GetType(Decimal)) : .Add("GroupedComponentQtyID", GetType(Integer))
        End With
        ' The screen gets the data set and the names of its master, key, detail and field columns.
        f.DS = ds
        f.MasterTableName = "WarehouseRequestHeader" : f.MasterTablePK = "WarehouseRequestHeaderID" : f.DetailTableName = "WarehouseRequestDetail"
        f.ComponentIDField = "EntityID" : f.ComponentDescriptionField = "EntityDesc" : f.QtyField = "Qty" : f.UnitPriceField = "UnitPrice"
    End Sub
End Class
