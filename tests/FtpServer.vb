Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' A real FTP server for the archive's tests (Debian's python3-pyftpdlib) on 127.0.0.1 at a free port, with one
''' user (User/Password) whose home is the temporary folder Root; stopped, and its folder removed, after the tests.
''' Like the archive's servers (IIS, vsftpd) it answers SIZE in ASCII mode too, which pyftpdlib alone refuses.
''' </summary>
Public Class FtpServer
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "custcommon-ftp-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Port As Integer
    Public Const User As String = "arch"
    Public Const Password As String = "arch-pass"
    Private ReadOnly server As Process
    Private Const Script As String =
        "import sys" & vbLf &
        "from pyftpdlib.authorizers import DummyAuthorizer" & vbLf &
        "from pyftpdlib.handlers import FTPHandler" & vbLf &
        "from pyftpdlib.servers import FTPServer" & vbLf &
        "class Handler(FTPHandler):" & vbLf &
        "    def ftp_SIZE(self, path):" & vbLf &
        "        mode, self._current_type = self._current_type, 'i'" & vbLf &
        "        try:" & vbLf &
        "            return FTPHandler.ftp_SIZE(self, path)" & vbLf &
        "        finally:" & vbLf &
        "            self._current_type = mode" & vbLf &
        "Handler.authorizer = DummyAuthorizer()" & vbLf &
        "Handler.authorizer.add_user(sys.argv[3], sys.argv[4], sys.argv[2], perm='elradfmwMT')" & vbLf &
        "FTPServer(('127.0.0.1', int(sys.argv[1])), Handler).serve_forever()"

    Public Sub New()
        Directory.CreateDirectory(Root)
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        server = Process.Start(New ProcessStartInfo("/usr/bin/python3",
            String.Format("-c ""{0}"" {1} ""{2}"" {3} {4}", Script, Port, Root, User, Password)) With {
            .UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True})
        server.BeginErrorReadLine()
        server.BeginOutputReadLine()
        For i = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", Port)
                    Return
                End Using
            Catch ex As SocketException
                If server.HasExited Then Exit For
                Threading.Thread.Sleep(100)
            End Try
        Next
        Dispose()
        Throw New InvalidOperationException("The FTP server (python3-pyftpdlib) did not start.")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not server.HasExited Then server.Kill()
        server.WaitForExit(10000)
        server.Dispose()
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
    End Sub
End Class
