' Stand-in for the ERP's application server: hosts the DraroVo API (CustCommon.DraroVoApi.IDraroVoApi,
' BasicHttpBinding) at http://127.0.0.1:PORT/DraroVoApi, PORT from "-port N" or the appSetting
' DraroVoApi.Port, until it is stopped (Ctrl+C or a kill).
Imports System.ServiceModel
Imports System.Threading
Imports CustCommon.DraroVoApi

Public Module Program

    Public Function Main(ByVal args As String()) As Integer
        Dim port As Integer = RKbaseCommon.CommonRes.ConfigInt("DraroVoApi.Port", 0)
        For i As Integer = 0 To args.Length - 2
            If InList(args(i), "-port", "--port", "/port") Then port = RKbaseCommon.CommonRes.GetInt(args(i + 1))
        Next
        If port <= 0 OrElse port > 65535 Then
            Console.Error.WriteLine("usage: DraroVoApiServer -port N (or the appSetting DraroVoApi.Port)")
            Return 2
        End If

        Dim address As New Uri("http://127.0.0.1:" & port & "/DraroVoApi")
        Dim binding As New BasicHttpBinding(BasicHttpSecurityMode.None)
        binding.MaxReceivedMessageSize = Integer.MaxValue
        binding.MaxBufferSize = Integer.MaxValue
        binding.ReaderQuotas.MaxStringContentLength = Integer.MaxValue
        binding.ReaderQuotas.MaxArrayLength = Integer.MaxValue

        Dim service As New DraroVoApiService(GetType(IDraroVoApi).Assembly)
        Dim host As New ServiceHost(service, address)
        host.AddServiceEndpoint(GetType(IDraroVoApi), binding, "")
        host.Open()
        Console.WriteLine("DraroVoApi listening on " & address.ToString())
        Console.Out.Flush()

        Dim stopped As New ManualResetEvent(False)
        AddHandler Console.CancelKeyPress, Sub(sender, e)
                                               e.Cancel = True
                                               stopped.Set()
                                           End Sub
        stopped.WaitOne()
        host.Close()
        Return 0
    End Function

    Private Function InList(ByVal value As String, ByVal ParamArray names() As String) As Boolean
        Return names.Any(Function(n) String.Equals(value, n, StringComparison.OrdinalIgnoreCase))
    End Function

End Module
