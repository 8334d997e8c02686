Imports System.Windows.Forms
Imports CustCommon

''' <summary>The customer screens, each opened as its caller opens it and its main action done.</summary>
Partial Public Class FormsTests

    <Fact>
    Public Sub FolderPropertiesShowsAndSavesTheMaskOfAMaterialFolder()
        db.Sql.ExecuteNonQuery("DELETE FROM MaterialFolders")
        ' Material folder 3 has mask M-### and account key 302.
        db.Sql.ExecuteNonQuery("INSERT INTO MaterialFolders (ID, Name, Mask, MaterialsAccKey) VALUES (3, 'Sheets', 'M-###', '302')")
        ' Materials mode makes the screen read and write MaterialFolders.
        Using f As New frmFolderProperties With {.FolderID = 3, .Mode = frmFolderProperties.FolderMode.Materials}
            f.Show()
            Application.DoEvents()
            Dim mask = Find(Of TextBox)(f, "txtMaterialMask")
            Assert.Equal("M-###", mask.Text)
            mask.Text = "MS-####"
            ' OK saves the folder without writing anything to the error stream.
            Assert.Equal("", ShownErrors(Sub() Find(Of Button)(f, "btnOK").PerformClick()))
        End Using
        ' The new mask is stored, and the account key, which was not edited, comes back unchanged.
        Assert.Equal({"MS-####", "302"}, {CStr(db.Sql.ExecuteScalar("SELECT Mask FROM MaterialFolders WHERE ID=3")), CStr(db.Sql.ExecuteScalar("SELECT MaterialsAccKey FROM MaterialFolders WHERE ID=3"))})
    End Sub

    <Fact>
    Public Sub EmployeeRightsListsTheDepartmentAndSavesTheTicks()
        db.Sql.ExecuteNonQuery("DELETE FROM EmployeeMaster; DELETE FROM EmployeeRights; DELETE FROM PositionToDepartments")
        ' Position 1 belongs to department 9300 and position 2 to 9100.
        db.Sql.ExecuteNonQuery("INSERT INTO PositionToDepartments (PositionID, DepartmentID) VALUES (1, 9300), (2, 9100)")
        ' Employees 1 and 2 hold position 1; employee 3 holds position 2.
        db.Sql.ExecuteNonQuery("INSERT INTO EmployeeMaster (EmployeeNo, EmployeeName, PositionID) VALUES (1, 'Ivan', 1), (2, 'Maria', 1), (3, 'Petar', 2)")
        ' Only employee 1 has a rights row, with Formulas as its only tick.
        db.Sql.ExecuteNonQuery("INSERT INTO EmployeeRights (EmployeeID, Operations, Formulas, Routes, Components) VALUES (1, false, true, false, false)")
        Using f As New frmEmployeeRights
            ' Show and the first message loop run inside ShownErrors, so an error while the grid
            ' loads surfaces as captured text.
            Dim errors = ShownErrors(Sub()
                                         f.Show()
                                         Application.DoEvents()
                                     End Sub)
            Assert.Equal("", errors)
            Dim grid = Find(Of DataGridView)(f, "dgEmployees")
            ' Gives a column's index by its header text. Single fails when no column, or more than
            ' one, carries that header.
            Dim col = Function(header As String) grid.Columns.Cast(Of DataGridViewColumn).Single(Function(c) c.HeaderText = header).Index
            ' Only employees 1 and 2 are listed; employee 3's position is in department 9100. The
            ' new-row placeholder at the end is skipped.
            Assert.Equal({"Ivan", "Maria"}, grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(col("Служител")).Value)))
            ' Comparing with True.Equals counts DBNull or any non-True value as unticked. So
            ' employee 2, who has no rights row, reads False.
            Assert.Equal({True, False}, {0, 1}.Select(Function(i) True.Equals(grid.Rows(i).Cells(col("Формули")).FormattedValue)))
            ' Employee 2 is given the tick in the column headed Маршрути.
            grid.Rows(1).Cells(col("Маршрути")).Value = True
            grid.EndEdit()
            ' EndEdit closes the cell's edit. Moving the current cell to another row then pushes
            ' the edited row into its data source before OK reads it.
            grid.CurrentCell = grid.Rows(0).Cells(0)
            Assert.Equal("", ShownErrors(Sub() Find(Of Button)(f, "btnOK").PerformClick()))
            f.Close()
        End Using
        ' Employee 1 keeps its ticks, and employee 2 now has a row with Routes alone. GetBool
        ' turns each stored value into a Boolean for the comparison.
        Dim saved = db.Sql.LoadDataTable("SELECT EmployeeID, Operations, Formulas, Routes, Components FROM EmployeeRights ORDER BY EmployeeID")
        Assert.Equal({"1:False,True,False,False", "2:False,False,True,False"},
                     saved.Rows.Cast(Of DataRow).Select(Function(r) r(0) & ":" & String.Join(",", {1, 2, 3, 4}.Select(Function(i) RKbaseCommon.CommonRes.GetBool(r(i))))))
    End Sub

    <Fact>
    Public Sub GetPeriodKeepsTheDatesTheCallerSet()
        ' The caller sets the range before calling ShowDialog.
        Using f As New frmGetPeriod With {.DateFrom = #2/1/2024#, .DateTo = #2/29/2024#}
            Dim answer = DialogResult.None
            ' The dialog runs modally, and its OK button is pressed from inside it.
            UserAnswers.Answering(Sub() answer = f.ShowDialog(), Sub(d) Find(Of Button)(d, "btnOK").PerformClick())
            Assert.Equal(DialogResult.OK, answer)
            ' The range comes back as the caller set it, not replaced by the current month the
            ' screen offers by default.
            Assert.Equal({#2/1/2024#, #2/29/2024#}, {f.DateFrom, f.DateTo})
        End Using
    End Sub

    <Fact>
    Public Sub FolderEditorEditsTheCategoryPropertiesFromTheTreeMenu()
        db.Sql.ExecuteNonQuery("DELETE FROM ProductCategory")
        ' Category 1 has Code AL, Name and NameBG; its Description is not set.
        db.Sql.ExecuteNonQuery("INSERT INTO ProductCategory (ID, ParentID, Name, NameBG, Code) VALUES (1, NULL, 'Aluminium', 'Алуминий', 'AL')")
        Using f As New frmFolderEditor With {.TreeName = "ProductCategory"}
            f.Show()
            Application.DoEvents()
            Dim tree = Find(Of RKbaseControlLib.ctlFolderTree)(f, "treeFolder")
            ' Selecting node 1 is what lets the context menu's Properties item act on that
            ' category.
            tree.SelectedID = 1
            Dim properties = tree.ContextMenuStrip.Items.Cast(Of ToolStripItem).Single(Function(i) i.Text = "Properties")
            ' The Properties item is offered while a category is selected.
            Assert.True(properties.Available)
            UserAnswers.Answering(AddressOf properties.PerformClick,
                                  Sub(d)
                                      ' The dialog's text boxes are collected depth first, in the
                                      ' order of each Controls collection.
                                      Dim texts = TextBoxes(d).ToList()
                                      ' Code and NameBG come filled in; the third and fourth boxes
                                      ' start empty.
                                      Assert.Equal({"AL", "Алуминий", "", ""}, texts.Select(Function(b) b.Text))
                                      ' The Code box and the third box are changed; the saved row
                                      ' shows the third one is Description.
                                      texts(0).Text = "ALU" : texts(2).Text = "Profiles"
                                      d.AcceptButton.PerformClick()
                                  End Sub)
            f.Close()
        End Using
        Dim row = db.Sql.LoadDataTable("SELECT Code, NameBG, Description, Name FROM ProductCategory WHERE ID=1").Rows(0)
        ' Code and Description carry the edits and NameBG is kept. Name stays Aluminium even
        ' though the fourth box was shown empty and left so.
        Assert.Equal({"ALU", "Алуминий", "Profiles", "Aluminium"}, row.ItemArray.Select(Function(v) CStr(v)))
    End Sub

    Private Shared Function TextBoxes(c As Control) As IEnumerable(Of TextBox)
        ' Walks the control tree depth first. A TextBox is taken as it is and its own children are
        ' not searched; any other control is searched through.
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) If(TypeOf x Is TextBox, {CType(x, TextBox)}, TextBoxes(x)))
    End Function

    <Fact>
    Public Sub ExpTestListsTheConstantsUnderItsNamedNodes()
        ' Seeds formula 7 and the folders the screen reads.
        Rows()
        db.Sql.ExecuteNonQuery("DELETE FROM FormulaConst")
        ' One constant in folder 1, with a description, a name and a value.
        db.Sql.ExecuteNonQuery("INSERT INTO FormulaConst (ID, FolderID, Description, Name, Value) VALUES (1, 1, 'Density', 'RO', '2.7')")
        Using f As New frmExpTest With {.FormulaID = 7}
            Assert.Equal("", ShownErrors(Sub()
                                             f.Show()
                                             Application.DoEvents()
                                         End Sub))
            Dim spec = Find(Of TreeView)(f, "tvSpec").Nodes(0)
            ' The spec root has three children named attr, const and value, in that order.
            Assert.Equal({"attr", "const", "value"}, spec.Nodes.Cast(Of TreeNode).Select(Function(n) n.Name))
            Dim constant = spec.Nodes("const").Nodes.Cast(Of TreeNode).Single()
            ' A constant shows as its description, its name in brackets and its value. Its tag is
            ' its name in double quotes.
            Assert.Equal({"Density [RO]=2.7", """RO"""}, {constant.Text, CStr(constant.Tag)})
            Dim leaf = Find(Of TreeView)(f, "tvOper").Nodes(0).Nodes(0)
            ' The first leaf of the operations tree carries a non-empty tag.
            Assert.False(String.IsNullOrEmpty(CStr(leaf.Tag)))
            ' Closing is answered No to the screen's question.
            Dialogs.Answering(DialogResult.No, AddressOf f.Close)
        End Using
    End Sub

    <Fact>
    Public Sub ExpTestSavesANewFormulaWithTheDefaultNameAndGivesItBack()
        Rows()
        ' The default name is read from the library's own resources, so the assertions follow
        ' whatever text the resource holds.
        Dim name = New Resources.ResourceManager("CustCommon.CustCommon", GetType(CommonDAL).Assembly).GetString("strFormula")
        ' Under Mono the close then asks again (README); the answer No leaves the saved row as it is.
        Using f As New frmExpTest With {.FormulaID = 0, .FolderID = 1}, answers As New DialogAnswers(DialogResult.No)
            f.Show()
            Application.DoEvents()
            ' FormulaID 0 makes a new formula in folder 1; its text is typed before OK.
            Find(Of RichTextBox)(f, "txtExp").Text = "2+5"
            Assert.Equal("", ShownErrors(Sub() Find(Of Button)(f, "btnOK").PerformClick()))
            ' With no name or description given, both take the default text.
            Assert.Equal({name, name, "2+5"}, {f.ExpressionName, f.ExpressionDescr, f.ExpressionText})
            ' After saving, FormulaID holds the ID of the new row, the only one besides formula 7.
            Assert.Equal(f.FormulaID, db.Sql.ExecuteScalar("SELECT ID FROM FormulaDef WHERE ID<>7"))
        End Using
        ' The stored row holds the same texts and the folder given through FolderID.
        Assert.Equal({name, name, "2+5", "1"}, db.Sql.LoadDataTable("SELECT Name, Description, Text, FolderID FROM FormulaDef WHERE ID<>7").Rows(0).ItemArray.Select(Function(v) CStr(v)))
    End Sub

    <Fact>
    Public Sub ExpTestChecksInAUsedFormulaOnlyWhenItsUsagesAreConfirmed()
        Rows()
        db.Sql.ExecuteNonQuery("DELETE FROM LogChangesInProd")
        ' Formula 7 is locked, with changes permitted to employee 1.
        db.Sql.ExecuteNonQuery("UPDATE FormulaDef SET Locked = 1, PermitChangesTo = '1' WHERE ID = 7")
        ' Operation 3 uses formula 7 as its Eod_FormulaID, so the check-in has a usage to show.
        db.Sql.ExecuteNonQuery("UPDATE OperationDef SET Eod_FormulaID = 7 WHERE OperationID = 3")
        ' The user checks the edited formula in, closes the list of its usages, then discards the edit.
        Using f As New frmExpTest With {.FormulaID = 7}, answers As New DialogAnswers(DialogResult.Yes, DialogResult.No), t As New Timer With {.Interval = 50}
            ' Every 50 ms the timer closes any visible frmFormulaUse, which the check-in waits on.
            AddHandler t.Tick, Sub()
                                   For Each u In Application.OpenForms.OfType(Of frmFormulaUse).Where(Function(x) x.Visible).ToList()
                                       Find(Of Button)(u, "btnClose").PerformClick()
                                   Next
                               End Sub
            t.Start()
            f.Show()
            Application.DoEvents()
            Find(Of RichTextBox)(f, "txtExp").Text = "2*4"
            Find(Of Button)(f, "btnCheckIn").PerformClick()
            ' The check-in does not end the screen with OK.
            Assert.NotEqual(DialogResult.OK, f.DialogResult)
            f.Close()
        End Using
        ' No change is logged, and the stored text is still 2*3, since the edit was discarded.
        Assert.Equal(0, CInt(db.Sql.ExecuteScalar("SELECT COUNT(*) FROM LogChangesInProd")))
        Assert.Equal("2*3", CStr(db.Sql.ExecuteScalar("SELECT Text FROM FormulaDef WHERE ID = 7")))
    End Sub

    <Fact>
    Public Sub FormulaBrowserListsAFolderFindsByNameWithTheFolderPathAndHandsBackTheChoice()
        Rows()
        ' Folder 2, Profiles, sits under the root formula folder 1.
        db.Sql.ExecuteNonQuery("INSERT INTO FormulaDefFolder (ID, ParentID, Name) VALUES (2, 1, 'Profiles')")
        ' Two formulas in folder 2; only one has "eig" in its name.
        db.Sql.ExecuteNonQuery("INSERT INTO FormulaDef (ID, Name, Description, Text, FolderID) VALUES (8, 'Weight', 'kg per m', '2.7*3', 2), (9, 'Width', 'mm', '40', 2)")
        Using host As New Form, lookup As New FormulaLookup
            host.Controls.Add(lookup)
            host.Show()
            ' The browser opens when the lookup's menu item is clicked, and the user's part is
            ' played on it once.
            Driving(Of frmFormulaDefBrowser)(Sub(f)
                                                 Dim grid = Find(Of DataGridView)(f, "dgData")
                                                 ' Choosing folder 2 lists exactly its two formulas.
                                                 Find(Of RKbaseControlLib.ctlFolderTree)(f, "folderTree").SelectedID = 2
                                                 Assert.Equal({"Weight", "Width"}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Name").Value)))
                                                 ' The search panel is opened and the loop run before
                                                 ' its fields are used.
                                                 Item(Of ToolStripItem)(f, "btnActivateSearch").PerformClick()
                                                 Application.DoEvents()
                                                 Find(Of TextBox)(f, "txtName").Text = "eig"
                                                 Find(Of Button)(f, "btnSearch").PerformClick()
                                                 ' Search results show the Folder column, which the
                                                 ' folder listing does not need.
                                                 Assert.True(grid.Columns("Folder").Visible)
                                                 ' Only Weight matches, and its folder path runs from
                                                 ' the root Formulas to Profiles.
                                                 Assert.Equal({"Weight|Formulas\Profiles"}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("Name").Value & "|" & r.Cells("Folder").Value))
                                                 grid.Rows(0).Selected = True
                                                 Find(Of Button)(f, "btnSelect").PerformClick()
                                             End Sub, Sub() Item(Of ToolStripItem)(lookup, "mnuChoseFormula").PerformClick())
            ' The chosen row's ID 8 and its name come back to the lookup.
            Assert.Equal(8, lookup.SelectedValue)
            Assert.Equal("Weight", lookup.FormulaName)
        End Using
    End Sub

    ''' <summary>Two profiles of one aluminium price group (G1, 5.00 a kg on list 3), 1.5 and 2.5 kg a piece; glass in the same group.</summary>
    Private Sub PriceGroupRows()
        ' Empties every table the price-group code reads or writes, the customer discounts
        ' included.
        db.Sql.ExecuteNonQuery("DELETE FROM Component; DELETE FROM ComponentAttr; DELETE FROM ComponentFolder; DELETE FROM ProductCategory; DELETE FROM EntityGroup; " &
                               "DELETE FROM ComponentEntityGroups; DELETE FROM GroupedComponentQty; DELETE FROM WarehouseRequestDetail; DELETE FROM PriceList2Component; " &
                               "DELETE FROM PriceListHeader; DELETE FROM CustomerDiscount")
        ' Categories AL-PR (ID 5) and GL (ID 6); folder 20 is in the first and folder 21 in the
        ' second.
        db.Sql.ExecuteNonQuery("INSERT INTO ProductCategory (ID, Code) VALUES (5, 'AL-PR'), (6, 'GL'); INSERT INTO ComponentFolder (ID, ProductCategoryID) VALUES (20, 5), (21, 6)")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Description, FolderID) VALUES ('G1', 'Profiles group', 20), ('P1', 'Profile 1', 20), ('P2', 'Profile 2', 20), ('S1', 'Glass', 21)")
        ' Entity group 7, of component G1, holds both profiles and the glass as price-group
        ' members.
        db.Sql.ExecuteNonQuery("INSERT INTO EntityGroup (ID, ComponentID) VALUES (7, 'G1'); INSERT INTO ComponentEntityGroups (ComponentID, EntityGroupType, EntityGroupID, IsProposed) VALUES ('P1', 'PriceGroup', 7, 0), ('P2', 'PriceGroup', 7, 0), ('S1', 'PriceGroup', 7, 0)")
        ' Net weights are 1.5 and 2.5 for the profiles and 9 for the glass.
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentAttr (ID, ComponentID, AttrID, Value) VALUES (1, 'P1', 'NET_WEIGHT', '1.5'), (2, 'P2', 'NET_WEIGHT', '2.5'), (3, 'S1', 'NET_WEIGHT', '9')")
        ' List 3 prices G1 at 5 and names itself price group 3.
        db.Sql.ExecuteNonQuery("INSERT INTO PriceListHeader (ID, Name, Currency, BGNRate, PriceGroupID) VALUES (3, 'Aluminium', 'BGN', 1, 3); INSERT INTO PriceList2Component (PriceListID, ComponentID, Price, StartDate) VALUES (3, 'G1', 5, '2020-01-01')")
        ' The default aluminium price list is set to 3, under the setting name as the code spells
        ' it.
        RKbaseCommon.CommonRes.GlobalSettings("DefaultAlumniniumPriceList") = "3"
    End Sub

    <Fact>
    Public Sub CalcPriceGroupsTheWarehouseRequestLinesOfAnAluminiumPriceGroup()
        PriceGroupRows()
        Dim ds As New RKbaseCommon.RKbaseDataSet()
        ds.Tables.Add("WarehouseRequestHeader").Columns.Add("WarehouseRequestHeaderID", GetType(Integer))
        ' Request header 40 is the source the group row must point at.
        ds.Tables(0).Rows.Add(40)
        With ds.Tables.Add("WarehouseRequestDetail").Columns
            .Add("EntityID", GetType(String)) : .Add("EntityDesc", GetType(String)) : .Add("Qty", GetType(Decimal)) : .Add("GroupedComponentQtyID", GetType(Integer))
        End With
        ' Three lines: 3 of P1, 4 of P2 and 1 of S1, with no description and no group.
        For Each line In {({"P1", 3}), ({"P2", 4}), ({"S1", 1})}
            ds.Tables(1).Rows.Add(line(0), Nothing, line(1))
        Next
        Using New Form() ' Mono's first window speaks on the error stream
        End Using
        ' Grouping must finish without writing to the error stream.
        Assert.Equal("", ShownErrors(Sub() DravovexCommon.CreatePriceGroupsForWarehouseRequest(ds)))
        ' Single fails if grouping made no row or more than one.
        Dim group = db.Sql.LoadDataTable("SELECT ID, GroupComponentID, SourceID, SourceType FROM GroupedComponentQty").Rows.Cast(Of DataRow).Single()
        ' The one row points at G1 and at request header 40 of WarehouseRequestHeader.
        Assert.Equal({"G1", "40", "WarehouseRequestHeader"}, {CStr(group(1)), CStr(group(2)), CStr(group(3))})
        ' the profiles go into the group, the glass of the same price group is no aluminium
        Assert.Equal({group(0), group(0), DBNull.Value}, ds.Tables(1).Rows.Cast(Of DataRow).Select(Function(r) r("GroupedComponentQtyID")))
    End Sub

    <Fact>
    Public Sub CalcPriceSpreadsTheWeighedGroupPriceLessTheCustomersDiscountOverTheLinesByCatalogueWeight()
        PriceGroupRows()
        ' Customer 8 has 3 % and 0.20 for folder 20. Customer 9's row has no folder and belongs to
        ' another customer.
        db.Sql.ExecuteNonQuery("INSERT INTO CustomerDiscount (PartnersID, ComponentFolderID, DiscountPerCent, DiscountAmt) VALUES (8, 20, 3, 0.2), (9, NULL, 10, 1)")
        Dim ds As New RKbaseCommon.RKbaseDataSet()
        ds.Tables.Add("InvoiceMaster").Columns.Add("InvoiceID", GetType(Integer))
        ds.Tables(0).Rows.Add(900)
        With ds.Tables.Add("InvoiceDetail").Columns
            .Add("EntityID", GetType(String)) : .Add("EntityDesc", GetType(String)) : .Add("Qty", GetType(Decimal)) : .Add("GroupedComponentQtyID", GetType(Integer))
            .Add("UnitPrice", GetType(Decimal)) : .Add("DiscountPerCent", GetType(Decimal))
        End With
        ' Two lines, 3 of P1 and 4 of P2, with no price yet.
        ds.Tables(1).Rows.Add("P1", Nothing, 3) : ds.Tables(1).Rows.Add("P2", Nothing, 4)
        ' as the invoice callers set it, for the invoice's customer 8
        Using f As New frmCalcPrice With {.DS = ds, .MasterTableName = "InvoiceMaster", .MasterTablePK = "InvoiceID", .DetailTableName = "InvoiceDetail",
                                          .ComponentIDField = "EntityID", .ComponentDescriptionField = "EntityDesc", .UnitPriceField = "UnitPrice", .QtyField = "Qty",
                                          .CalculatePrices = True, .Currency = "BGN", .UnitPricePrecision = 5, .PartnersID = 8, .DiscountPctField = "DiscountPerCent", .ShowAdjustWeight = True}
            ' The price group and price list are set after construction, before Show.
            f.PriceGroupID = 3
            f.PriceListID = 3
            f.Show()
            Application.DoEvents()
            Dim group = f.PriceGroups.Rows(0)
            ' 3 x 1.5 kg and 4 x 2.5 kg in the catalogue; the list's 5.00 a kg, the customer's 3 % and 0.20 a kg
            Assert.Equal({"G1", "14.5", "5", "3", "0.2"}, {CStr(group("GroupComponentID")), CDbl(group("CalculatedWeight")).ToString(), CDbl(group("PriceListPrice")).ToString(), CDbl(group("DiscountPct")).ToString(), CDbl(group("DiscountAmount")).ToString()})
            ' The weighed 15 kg replaces the catalogue's 14.5.
            group("WeightedQty") = 15
            ' (15 − 14.5) / 14.5 × 100 = 3.448, which rounds to 3.45 %.
            Assert.Equal(3.45, Math.Round(CDbl(group("WeightedQtyPct")), 2))
            ' OK must write the line prices and save the group row without reporting errors.
            Assert.Equal("", ShownErrors(Sub() Find(Of Button)(f, "btnOK").PerformClick()))
            Assert.Equal(DialogResult.OK, f.DialogResult)
        End Using
        ' 15 kg at 4.80 is 72.00, spread by catalogue weight (4.80 x 15 / 14.5 a catalogue kg), the larger line first, its rounding carried on
        Assert.Equal({"P1 7.44667 3", "P2 12.415 3"}, ds.Tables(1).Rows.Cast(Of DataRow).Select(Function(r) $"{r("EntityID")} {CDbl(r("UnitPrice"))} {CDbl(r("DiscountPerCent"))}"))
        ' In the expected line prices, 4.80 is 5.00 less 0.20 a kg, and the 3 % goes into each
        ' line's DiscountPerCent instead. P2's 10 of 14.5 catalogue kg take 72.00 × 10 / 14.5 =
        ' 49.655, which 4 pieces at 12.415 make 49.66. P1 takes the remaining 22.34, or 7.44667 a
        ' piece. The saved group row keeps the weighed 15, both discounts and invoice 900 as its
        ' source.
        Assert.Equal("15 5 3 0.2 900 InvoiceMaster", String.Join(" ", db.Sql.LoadDataTable("SELECT WeightedQty, PriceListPrice, DiscountPct, DiscountAmount, SourceID, SourceType FROM GroupedComponentQty").Rows(0).ItemArray.Select(Function(v) If(TypeOf v Is Decimal, CDbl(v).ToString(), v.ToString()))))
    End Sub
End Class
