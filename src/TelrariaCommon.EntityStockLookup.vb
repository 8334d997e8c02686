' Looks up an entity's description and its quantity on hand as of a cut-off date, using two
' database functions in one query.
Imports Renci.SshNet
Imports RKbaseCommon.MSSqlHelper
Imports RKbaseCommon.STKstd
Imports RKbaseCommon.CommonRes
Imports RKbaseControlLib
Imports Renci.SshNet.Sftp
Imports System.Web.Script.Serialization
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Deployment.Application

Partial Public Class TelrariaCommon

    Private Shared Sub GetEntityDescAndQty(entitiID As String, entityType As String, cutDate As Date, ByRef desc As String, ByRef qty As Double)
        ' Defaults are set first, so callers get Nothing and zero when the query returns no row.
        desc = Nothing
        qty = 0.0

        Dim query As String = "SELECT exact.GetEntityDescription(@PARAM1,@PARAM0),exact.fGetQtyOnHandByDate(@PARAM2,@PARAM0,@PARAM1)"
        Dim dt As DataTable = GlobalMSSqlHelper.LoadDataTable(query, False, entitiID, entityType, cutDate)

        If dt.Rows.Count > 0 Then
            ' Only the first row is read; its two columns map to description and quantity in
            ' select order.
            desc = GetStr(dt.Rows(0)(0))
            qty = GetDbl(dt.Rows(0)(1))
        End If

    End Sub

End Class
