Imports System.Windows.Forms
Imports CustCommon
Imports RKbaseCommon

<Collection("db")>
Public Class DravovexTests
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    Private Function Ints(sql As String) As Integer()
        Return db.Sql.LoadDataTable(sql, False).Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray()
    End Function

    <Fact>
    Public Sub SupplierPaymentsJoinAndLeaveTheApprovalList()
        db.Sql.ExecuteNonQuery("DELETE FROM SupplInvTermsApprovement")
        db.Sql.ExecuteNonQuery("INSERT INTO SupplInvTermsApprovement (SupplierInvoiceTermsID, CreatedOn, CreatedBy) VALUES (5, '2020-01-01', 9)")
        Dim dt As New DataTable()
        dt.Columns.Add("SupplierInvoiceTermsID", GetType(Integer))
        dt.Rows.Add(5)
        dt.Rows.Add(6)
        Dim ok As Boolean
        UserAnswers.Answering(Sub() ok = DravovexCommon.CreateSupplPayApprovement(New ActionData(dt.DefaultView)), UserAnswers.Reply(DialogResult.Yes))
        Assert.True(ok)
        Assert.Equal({5, 6}, Ints("SELECT SupplierInvoiceTermsID FROM SupplInvTermsApprovement WHERE CreatedBy=1 AND CreatedOn=CURRENT_DATE ORDER BY 1"))
        dt.Rows.RemoveAt(1)
        UserAnswers.Answering(Sub() ok = DravovexCommon.RemoveSupplPayApprovement(New ActionData(dt.DefaultView)), UserAnswers.Reply(DialogResult.Yes))
        Assert.True(ok)
        Assert.Equal({6}, Ints("SELECT SupplierInvoiceTermsID FROM SupplInvTermsApprovement"))
        UserAnswers.Answering(Sub() ok = DravovexCommon.RemoveSupplPayApprovement(New ActionData(dt.DefaultView)), UserAnswers.Reply(DialogResult.No))
        Assert.False(ok)
    End Sub

    <Fact>
    Public Sub NewComponentIDsCountOnFromTheMaskOrTheType()
        db.Sql.ExecuteNonQuery("DELETE FROM Component")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, Type) VALUES ('AB041', 1), ('AB007', 1), ('120007', 12), ('12ABCD', 12), ('130099', 13)")
        Assert.Equal("AB042", DravovexCommon.GetDefaultEntityID(1, "AB"))
        Assert.Equal("XY001", DravovexCommon.GetDefaultEntityID(1, "XY"))
        Assert.Equal("120008", DravovexCommon.GetDefaultEntityID(12))
        Assert.Equal("140001", DravovexCommon.GetDefaultEntityID(14))
    End Sub

    <Fact>
    Public Sub PurchasePricesGoIntoTheSuppliersActivePriceList()
        db.Sql.ExecuteNonQuery("DELETE FROM PriceList2Component; DELETE FROM PriceListFolders; DELETE FROM PriceListHeader; DELETE FROM Component; DELETE FROM ComponentFolder")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceListHeader (ID, Status, Type, Currency, PartnersID) VALUES (1, 1, 'P', 'EUR', 10), (2, 0, 'P', 'BGN', 10), (3, 1, 'S', 'BGN', 10)")
        db.Sql.ExecuteNonQuery("INSERT INTO ComponentFolder (ID, ParentID) VALUES (1, NULL), (2, 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO Component (ID, FolderID) VALUES ('P1', 2), ('P2', 2)")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceListFolders (ID, ParentID, PriceListID, ComponentFolderID) VALUES (100, NULL, 1, NULL), (101, 100, 1, 1)")
        db.Sql.ExecuteNonQuery("INSERT INTO PriceList2Component (PriceListID, FolderID, ComponentID, Price) VALUES (1, 100, 'P1', 1)")
        Dim dt As New DataTable()
        For Each c In {"EntityID", "CurrencyID", "PartnerName"}
            dt.Columns.Add(c)
        Next
        dt.Columns.Add("SupplierID", GetType(Integer))
        dt.Columns.Add("UnitPrice", GetType(Decimal))
        dt.Rows.Add("P1", "EUR", "S", 10, 2.5D)
        dt.Rows.Add("P2", "EUR", "S", 10, 4D)
        dt.Rows.Add("P2", "BGN", "S", 10, 9D)
        Dim ok As Boolean
        UserAnswers.Answering(Sub() ok = DravovexCommon.UpdatePurchasePrices(New ActionData(dt.DefaultView)), UserAnswers.Reply(DialogResult.OK))
        Assert.True(ok)
        Dim res = db.Sql.LoadDataTable("SELECT PriceListID, FolderID, ComponentID, Price FROM PriceList2Component ORDER BY ComponentID", False).Rows.Cast(Of DataRow).Select(Function(r) $"{r(0)}/{r(1)}/{r(2)}/{CDbl(r(3))}")
        Assert.Equal({"1/100/P1/2.5", "1/101/P2/4"}, res)
    End Sub

    <Fact>
    Public Sub CashOrderNotesAreReplacedKeepingTheFirstNotes()
        db.Sql.ExecuteNonQuery("DELETE FROM CashOrder")
        db.Sql.ExecuteNonQuery("INSERT INTO CashOrder (ID, Notes, Notes2) VALUES (1, 'a', NULL), (2, 'b', 'first'), (3, 'c', NULL)")
        Dim dt As New DataTable()
        dt.Columns.Add("DocType")
        dt.Columns.Add("DocID", GetType(Integer))
        dt.Rows.Add("CashOrder", 1)
        dt.Rows.Add("cashorder", 2)
        dt.Rows.Add("Invoice", 3)
        Dim ok As Boolean
        UserAnswers.Answering(Sub() ok = DravovexCommon.UpdateCashOrderNotes(New ActionData(dt.DefaultView)), UserAnswers.Fill("new"), UserAnswers.Reply(DialogResult.Yes))
        Assert.True(ok)
        Dim res = db.Sql.LoadDataTable("SELECT ID, Notes, Notes2 FROM CashOrder ORDER BY ID", False).Rows.Cast(Of DataRow).Select(Function(r) $"{r(0)}:{r(1)}:{r(2)}")
        Assert.Equal({"1:new:a", "2:new:first", "3:c:"}, res)
    End Sub

    <Fact>
    Public Sub ScheduleTypeComesFromTheOnlyScheduleRoleHeld()
        db.Sql.ExecuteNonQuery("DELETE FROM appmgr.tblUserRoles")
        Assert.Null(DravovexCommon.DefaultScheduleType())
        db.Sql.ExecuteNonQuery("INSERT INTO appmgr.tblUserRoles (EmployeeID, RoleName) VALUES (1, 'MFG_SCHEDULE_OPER')")
        Assert.Equal("mfg", DravovexCommon.DefaultScheduleType())
        db.Sql.ExecuteNonQuery("INSERT INTO appmgr.tblUserRoles (EmployeeID, RoleName) VALUES (1, 'SHIP_SCHEDULE_OPER')")
        Assert.Null(DravovexCommon.DefaultScheduleType())
    End Sub
End Class
