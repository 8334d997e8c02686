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
End Class
