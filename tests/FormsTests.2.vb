Imports System.Windows.Forms
Imports CustCommon

''' <summary>The screens of issue 16, each opened as its caller opens it and its main action done.</summary>
Partial Public Class FormsTests

    <Fact>
    Public Sub FolderPropertiesShowsAndSavesTheMaskOfAMaterialFolder()
        db.Sql.ExecuteNonQuery("DELETE FROM MaterialFolders")
        db.Sql.ExecuteNonQuery("INSERT INTO MaterialFolders (ID, Name, Mask, MaterialsAccKey) VALUES (3, 'Sheets', 'M-###', '302')")
        Using f As New frmFolderProperties With {.FolderID = 3, .Mode = frmFolderProperties.FolderMode.Materials}
            f.Show()
            Application.DoEvents()
            Dim mask = Find(Of TextBox)(f, "txtMaterialMask")
            Assert.Equal("M-###", mask.Text)
            mask.Text = "MS-####"
            Assert.Equal("", ShownErrors(Sub() Find(Of Button)(f, "btnOK").PerformClick()))
        End Using
        Assert.Equal({"MS-####", "302"}, {CStr(db.Sql.ExecuteScalar("SELECT Mask FROM MaterialFolders WHERE ID=3")), CStr(db.Sql.ExecuteScalar("SELECT MaterialsAccKey FROM MaterialFolders WHERE ID=3"))})
    End Sub

    <Fact>
    Public Sub EmployeeRightsListsTheDepartmentAndSavesTheTicks()
        db.Sql.ExecuteNonQuery("DELETE FROM EmployeeMaster; DELETE FROM EmployeeRights; DELETE FROM PositionToDepartments")
        db.Sql.ExecuteNonQuery("INSERT INTO PositionToDepartments (PositionID, DepartmentID) VALUES (1, 9300), (2, 9100)")
        db.Sql.ExecuteNonQuery("INSERT INTO EmployeeMaster (EmployeeNo, EmployeeName, PositionID) VALUES (1, 'Ivan', 1), (2, 'Maria', 1), (3, 'Petar', 2)")
        db.Sql.ExecuteNonQuery("INSERT INTO EmployeeRights (EmployeeID, Operations, Formulas, Routes, Components) VALUES (1, false, true, false, false)")
        Using f As New frmEmployeeRights
            Dim errors = ShownErrors(Sub()
                                         f.Show()
                                         Application.DoEvents()
                                     End Sub)
            Assert.Equal("", errors)
            Dim grid = Find(Of DataGridView)(f, "dgEmployees")
            Dim col = Function(header As String) grid.Columns.Cast(Of DataGridViewColumn).Single(Function(c) c.HeaderText = header).Index
            Assert.Equal({"Ivan", "Maria"}, grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(col("Служител")).Value)))
            Assert.Equal({True, False}, {0, 1}.Select(Function(i) True.Equals(grid.Rows(i).Cells(col("Формули")).FormattedValue)))
            grid.Rows(1).Cells(col("Маршрути")).Value = True
            grid.EndEdit()
            grid.CurrentCell = grid.Rows(0).Cells(0)
            Assert.Equal("", ShownErrors(Sub() Find(Of Button)(f, "btnOK").PerformClick()))
            f.Close()
        End Using
        Dim saved = db.Sql.LoadDataTable("SELECT EmployeeID, Operations, Formulas, Routes, Components FROM EmployeeRights ORDER BY EmployeeID")
        Assert.Equal({"1:False,True,False,False", "2:False,False,True,False"},
                     saved.Rows.Cast(Of DataRow).Select(Function(r) r(0) & ":" & String.Join(",", {1, 2, 3, 4}.Select(Function(i) RKbaseCommon.CommonRes.GetBool(r(i))))))
    End Sub

    <Fact>
    Public Sub GetPeriodKeepsTheDatesTheCallerSet()
        Using f As New frmGetPeriod With {.DateFrom = #2/1/2024#, .DateTo = #2/29/2024#}
            Dim answer = DialogResult.None
            UserAnswers.Answering(Sub() answer = f.ShowDialog(), Sub(d) Find(Of Button)(d, "btnOK").PerformClick())
            Assert.Equal(DialogResult.OK, answer)
            Assert.Equal({#2/1/2024#, #2/29/2024#}, {f.DateFrom, f.DateTo})
        End Using
    End Sub

    <Fact>
    Public Sub FolderEditorEditsTheCategoryPropertiesFromTheTreeMenu()
        db.Sql.ExecuteNonQuery("DELETE FROM ProductCategory")
        db.Sql.ExecuteNonQuery("INSERT INTO ProductCategory (ID, ParentID, Name, NameBG, Code) VALUES (1, NULL, 'Aluminium', 'Алуминий', 'AL')")
        Using f As New frmFolderEditor With {.TreeName = "ProductCategory"}
            f.Show()
            Application.DoEvents()
            Dim tree = Find(Of RKbaseControlLib.ctlFolderTree)(f, "treeFolder")
            tree.SelectedID = 1
            Dim properties = tree.ContextMenuStrip.Items.Cast(Of ToolStripItem).Single(Function(i) i.Text = "Properties")
            Assert.True(properties.Available)
            UserAnswers.Answering(AddressOf properties.PerformClick,
                                  Sub(d)
                                      Dim texts = TextBoxes(d).ToList()
                                      Assert.Equal({"AL", "Алуминий", "", ""}, texts.Select(Function(b) b.Text))
                                      texts(0).Text = "ALU" : texts(2).Text = "Profiles"
                                      d.AcceptButton.PerformClick()
                                  End Sub)
            f.Close()
        End Using
        Dim row = db.Sql.LoadDataTable("SELECT Code, NameBG, Description, Name FROM ProductCategory WHERE ID=1").Rows(0)
        Assert.Equal({"ALU", "Алуминий", "Profiles", "Aluminium"}, row.ItemArray.Select(Function(v) CStr(v)))
    End Sub

    Private Shared Function TextBoxes(c As Control) As IEnumerable(Of TextBox)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) If(TypeOf x Is TextBox, {CType(x, TextBox)}, TextBoxes(x)))
    End Function

    <Fact>
    Public Sub ExpTestListsTheConstantsUnderItsNamedNodes()
        Rows()
        db.Sql.ExecuteNonQuery("DELETE FROM FormulaConst")
        db.Sql.ExecuteNonQuery("INSERT INTO FormulaConst (ID, FolderID, Description, Name, Value) VALUES (1, 1, 'Density', 'RO', '2.7')")
        Using f As New frmExpTest With {.FormulaID = 7}
            Assert.Equal("", ShownErrors(Sub()
                                             f.Show()
                                             Application.DoEvents()
                                         End Sub))
            Dim spec = Find(Of TreeView)(f, "tvSpec").Nodes(0)
            Assert.Equal({"attr", "const", "value"}, spec.Nodes.Cast(Of TreeNode).Select(Function(n) n.Name))
            Dim constant = spec.Nodes("const").Nodes.Cast(Of TreeNode).Single()
            Assert.Equal({"Density [RO]=2.7", """RO"""}, {constant.Text, CStr(constant.Tag)})
            Dim leaf = Find(Of TreeView)(f, "tvOper").Nodes(0).Nodes(0)
            Assert.False(String.IsNullOrEmpty(CStr(leaf.Tag)))
            Dialogs.Answering(DialogResult.No, AddressOf f.Close)
        End Using
    End Sub

    <Fact>
    Public Sub ExpTestSavesANewFormulaWithTheDefaultNameAndGivesItBack()
        Rows()
        Dim name = New Resources.ResourceManager("CustCommon.CustCommon", GetType(CommonDAL).Assembly).GetString("strFormula")
        ' Under Mono the close then asks again (README); the answer No leaves the saved row as it is.
        Using f As New frmExpTest With {.FormulaID = 0, .FolderID = 1}, answers As New DialogAnswers(DialogResult.No)
            f.Show()
            Application.DoEvents()
            Find(Of RichTextBox)(f, "txtExp").Text = "2+5"
            Assert.Equal("", ShownErrors(Sub() Find(Of Button)(f, "btnOK").PerformClick()))
            Assert.Equal({name, name, "2+5"}, {f.ExpressionName, f.ExpressionDescr, f.ExpressionText})
            Assert.Equal(f.FormulaID, db.Sql.ExecuteScalar("SELECT ID FROM FormulaDef WHERE ID<>7"))
        End Using
        Assert.Equal({name, name, "2+5", "1"}, db.Sql.LoadDataTable("SELECT Name, Description, Text, FolderID FROM FormulaDef WHERE ID<>7").Rows(0).ItemArray.Select(Function(v) CStr(v)))
    End Sub

    <Fact>
    Public Sub FormulaBrowserListsAFolderFindsByNameWithTheFolderPathAndHandsBackTheChoice()
        Rows()
        db.Sql.ExecuteNonQuery("INSERT INTO FormulaDefFolder (ID, ParentID, Name) VALUES (2, 1, 'Profiles')")
        db.Sql.ExecuteNonQuery("INSERT INTO FormulaDef (ID, Name, Description, Text, FolderID) VALUES (8, 'Weight', 'kg per m', '2.7*3', 2), (9, 'Width', 'mm', '40', 2)")
        Using host As New Form, lookup As New FormulaLookup
            host.Controls.Add(lookup)
            host.Show()
            Driving(Of frmFormulaDefBrowser)(Sub(f)
                                                 Dim grid = Find(Of DataGridView)(f, "dgData")
                                                 Find(Of RKbaseControlLib.ctlFolderTree)(f, "folderTree").SelectedID = 2
                                                 Assert.Equal({"Weight", "Width"}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Name").Value)))
                                                 Item(Of ToolStripItem)(f, "btnActivateSearch").PerformClick()
                                                 Application.DoEvents()
                                                 Find(Of TextBox)(f, "txtName").Text = "eig"
                                                 Find(Of Button)(f, "btnSearch").PerformClick()
                                                 Assert.True(grid.Columns("Folder").Visible)
                                                 Assert.Equal({"Weight|Formulas\Profiles"}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("Name").Value & "|" & r.Cells("Folder").Value))
                                                 grid.Rows(0).Selected = True
                                                 Find(Of Button)(f, "btnSelect").PerformClick()
                                             End Sub, Sub() Item(Of ToolStripItem)(lookup, "mnuChoseFormula").PerformClick())
            Assert.Equal(8, lookup.SelectedValue)
            Assert.Equal("Weight", lookup.FormulaName)
        End Using
    End Sub
End Class
