' Stand-in for the ERP's error handler (RKbaseCommon.ErrHandler): errors are appended to a log file
' (the setting ErrLog, by default CustCommon.err.log in the temporary folder).
Imports System.IO

Namespace RKbaseCommon

    Public Class ErrHandler

        Public Shared ReadOnly Property LogFile As String
            Get
                Return CommonRes.ConfigStr("ErrLog", Path.Combine(Path.GetTempPath(), "CustCommon.err.log"))
            End Get
        End Property

        Public Shared Sub LogErr(ByVal ex As Exception, Optional ByVal text As String = "")
            File.AppendAllText(LogFile, String.Format("{0:s} {1} {2}{3}", Date.Now, text, ex, Environment.NewLine))
        End Sub

        ''' <summary>Logs the error; the host would also show it, here it goes to the error stream.</summary>
        Public Shared Sub ShowErr(ByVal ex As Exception, Optional ByVal text As String = "", Optional ByVal silent As Boolean = False)
            LogErr(ex, text)
            Console.Error.WriteLine(If(text <> "", text & ": ", "") & ex.Message)
        End Sub

    End Class

End Namespace
