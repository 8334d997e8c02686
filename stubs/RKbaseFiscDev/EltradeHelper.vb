' Stand-in for the ERP's driver of Eltrade fiscal printers (RKbaseFiscDev.EltradeHelper). The ERP talks to the
' printer's service at the address the caller passes (from the caller's setting); the device can't be had, so
' Status only asks whether anything answers at that address (a TCP connection to its host and port, default
' port 80 for http, 443 for https): ErrCode 0 when it does, else the socket's error code with its message.
Imports System.Net.Sockets

Namespace RKbaseFiscDev

    ''' <summary>The printer's state: ErrCode 0 is ready.</summary>
    Public Class FiscalStatus
        Public Property ErrCode As Integer
        Public Property ErrMessage As String = ""
    End Class

    Public Class EltradeHelper

        Public ReadOnly Property Address As String
        ''' <summary>How long Status waits for the connection, in milliseconds.</summary>
        Public Property Timeout As Integer = 3000

        Public Sub New(ByVal address As String)
            Me.Address = address
        End Sub

        Public ReadOnly Property Status As FiscalStatus
            Get
                Dim host As String, port As Integer
                Try
                    Dim a = If(Address, "").Trim()
                    Dim uri As Uri = Nothing
                    If Not Uri.TryCreate(a, UriKind.Absolute, uri) OrElse uri.Host = "" Then uri = New Uri("http://" & a)
                    host = uri.Host
                    port = uri.Port
                Catch ex As UriFormatException
                    Return New FiscalStatus With {.ErrCode = -1, .ErrMessage = "Invalid address: " & Address}
                End Try
                Using client As New TcpClient()
                    Try
                        Dim connect = client.ConnectAsync(host, port)
                        If Not connect.Wait(Timeout) Then Return New FiscalStatus With {.ErrCode = CInt(SocketError.TimedOut), .ErrMessage = "No answer from " & Address}
                        Return New FiscalStatus()
                    Catch ex As AggregateException When TypeOf ex.InnerException Is SocketException
                        Dim se = DirectCast(ex.InnerException, SocketException)
                        Return New FiscalStatus With {.ErrCode = se.ErrorCode, .ErrMessage = se.Message}
                    Catch ex As SocketException
                        Return New FiscalStatus With {.ErrCode = ex.ErrorCode, .ErrMessage = ex.Message}
                    End Try
                End Using
            End Get
        End Property

    End Class

End Namespace
