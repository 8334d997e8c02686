' Stand-in for the ERP's report runner (RKbaseControlLib.frmRep). The ERP renders its report definitions
' (ItemProperties Name, Title, Parameter1..n, Copies, Destination 0 preview / 1 print); the renderer can't
' be had, so Execute shows the request: the report's name, title and parameters.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Namespace RKbaseControlLib

    Public Class frmRep
        Inherits Form

        Public ReadOnly Property ItemProperties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public Property Connection As SqlConnection

        Public Sub Execute()
            Text = RKbaseCommon.CommonRes.GetStr(If(ItemProperties.ContainsKey("Title"), ItemProperties("Title"), ItemProperties("Name")))
            Dim list As New ListBox With {.Dock = DockStyle.Fill}
            For Each kv In ItemProperties
                list.Items.Add(kv.Key & " = " & RKbaseCommon.CommonRes.GetStr(kv.Value))
            Next
            Controls.Add(list)
            Show()
        End Sub

    End Class

End Namespace
