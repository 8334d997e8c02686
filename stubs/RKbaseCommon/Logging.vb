' Stand-in for the ERP's message log (RKbaseCommon.LogMsg) and its client names (RKbaseCommon.Client).
Imports System.IO

Namespace RKbaseCommon

    Public Module Logging
        ''' <summary>Appends a message, with where it comes from, to the error log.</summary>
        Public Sub LogMsg(ByVal message As String, Optional ByVal source As String = "")
            File.AppendAllText(ErrHandler.LogFile, String.Format("{0:s} {1} {2}{3}", Date.Now, source, message, Environment.NewLine))
        End Sub
    End Module

    ''' <summary>Client names under which some forms compare CurrentClient.Client.</summary>
    Public Enum Client
        Amalgam = CommonRes.RKBaseClients.Amalgam
    End Enum

End Namespace
