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
End Class
