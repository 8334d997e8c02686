' Stand-in for the ERP's UI commands (RKbaseControlLib.UICommandsBase). ShowXMLReportNoPrompt runs one of the
' ERP's XML report definitions with the given parameters and no prompt; the renderer can't be had, so the
' request (the definition's file and each parameter) is logged to the error log's folder (XmlReports.log
' beside ErrHandler.LogFile) and shown through the report-runner stand-in frmRep.
Imports System.IO

Namespace RKbaseControlLib

    Public Class UICommandsBase

        Public Shared Sub ShowXMLReportNoPrompt(ByVal reportFile As String, ByVal params As Dictionary(Of String, Object))
            Dim log = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(RKbaseCommon.ErrHandler.LogFile)), "XmlReports.log")
            Dim text = String.Format("{0:s} {1}", Date.Now, reportFile)
            If params IsNot Nothing Then
                For Each kv In params
                    text &= String.Format(" {0}={1}", kv.Key, RKbaseCommon.CommonRes.GetStr(kv.Value))
                Next
            End If
            File.AppendAllText(log, text & Environment.NewLine)
            Dim rep As New frmRep()
            rep.ItemProperties("Name") = reportFile
            If params IsNot Nothing Then
                For Each kv In params
                    rep.ItemProperties(kv.Key) = kv.Value
                Next
            End If
            rep.Execute()
        End Sub

    End Class

End Namespace
