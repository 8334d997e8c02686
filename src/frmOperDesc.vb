' On load, fills the operation details form from the OperationDef row picked by the public
' OperationID, which the caller must set before the form loads.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports RKbaseCommon
Public Class frmOperDesc
    Public OperationID As Integer
    Private Sub frmOperDesc_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The left joins keep the operation row even when a qualification ID has no matching
        ' position, and that name is then null; the folder name comes from a database function
        ' applied to FolderID.
        Dim Query As String = "select o.*,exact.OperationFolderFullName(o.FolderID) as FolderName,p1.PositionName as OperQualName,p2.PositionName as SetupQualName " +
                              "from OperationDef o " +
                              "left join  PositionToDepartments p1 on o.OperationQualificationID=p1.PositionID " +
                              "left join PositionToDepartments p2 on o.SetupQualificationID=p2.PositionID " +
                              "where o.OperationID=@PARAM0"

        Dim MData As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(Query, False, OperationID)
        ' Only the first row is read; if nothing matches, the boxes keep their current contents.
        If MData.Rows.Count > 0 Then
            Dim ORow As DataRow = MData.Rows(0)
            txtOperationName.Text = CommonRes.GetStr(ORow("Name"))
            txtOperNumber.Text = CommonRes.GetStr(ORow("Number"))
            txtOperQual.Text = CommonRes.GetStr(ORow("OperQualName"))
            txtSetupQual.Text = CommonRes.GetStr(ORow("SetupQualName"))
            txtFolder.Text = CommonRes.GetStr(ORow("FolderName"))
            txtOperDescription.Rtf = CommonRes.GetStr(ORow("Description"))
        End If

    End Sub

End Class
