Imports CustCommon

<Collection("db")>
Public Class WarningHelperTests
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    ''' <summary>
    ''' Receivers are sorted, so the assertions compare arrays whatever order the rows were inserted
    ''' in.
    ''' </summary>
    Private Function Receivers() As Integer()
        Return db.Sql.LoadDataTable("SELECT EmplID FROM Warnings ORDER BY EmplID", False).Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray()
    End Function

    <Fact>
    Public Sub AWarningGoesToTheEmployeeOrElseToTheDepartment()
        db.Sql.ExecuteNonQuery("DELETE FROM Warnings; DELETE FROM PositionToDepartments; DELETE FROM EmployeeMaster")
        db.Sql.ExecuteNonQuery("INSERT INTO EmployeeMaster (EmployeeNo, EmployeeName, PositionID) VALUES (7, 'A', 1), (8, 'B', 1), (9, 'C', 2)")
        db.Sql.ExecuteNonQuery("INSERT INTO PositionToDepartments (PositionID, DepartmentID) VALUES (1, 30), (2, 31)")
        ' An explicit employee (9) gets the warning alone, even though department 30 holds
        ' employees 7 and 8.
        WarningHelper.SendWarning(CommonDAL.WarningType.View, "LotMaster", "Warehouse", "LotMaster.LotMasterID", 9, 30, False, 0, "text", New Object() {4, 5})
        Assert.Equal({9}, Receivers())
        Dim row = db.Sql.LoadDataTable("SELECT * FROM Warnings", False).Rows(0)
        ' The extra parameters are stored joined by commas.
        Assert.Equal("4,5", row("Params"))
        Assert.Equal(0, CInt(row("Status")))
        db.Sql.ExecuteNonQuery("DELETE FROM Warnings")
        ' With employee 0, the warning falls back to department 30, reached through position 1, so
        ' 7 and 8 receive it and 9 (department 31) does not.
        WarningHelper.SendWarning(CommonDAL.WarningType.View, "LotMaster", "Warehouse", "LotMaster.LotMasterID", 0, 30, False, 0, "text", 4)
        Assert.Equal({7, 8}, Receivers())
    End Sub

    <Fact>
    Public Sub ARoleWarningGoesToTheRoleHolders()
        db.Sql.ExecuteNonQuery("DELETE FROM Warnings; DELETE FROM appmgr.tblUserRoles")
        db.Sql.ExecuteNonQuery("INSERT INTO appmgr.tblUserRoles (EmployeeID, RoleName) VALUES (3, 'SALES_LIMIT_MAIL'), (4, 'OTHER')")
        ' Only employee 3 holds SALES_LIMIT_MAIL, so employee 4 with another role gets nothing.
        WarningHelper.SendWarningToRole(CommonDAL.WarningType.View, "Invoice", "OrderProcessing", "InvoiceMaster.InvoiceID", "SALES_LIMIT_MAIL", 0, "late", 12)
        Assert.Equal({3}, Receivers())
        ' The earlier warning for 3 stays; this call adds rows for 4, the holder of OTHER, and for
        ' 5, the number it was passed.
        WarningHelper.SendWarning("OTHER", CommonDAL.WarningType.Message, "", "", "", 5, "closed", 1)
        Assert.Equal({3, 4, 5}, Receivers())
    End Sub
End Class
