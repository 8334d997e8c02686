Imports System.Diagnostics
Imports CustCommon.DraroVoApi
Imports RKbaseCommon

''' <summary>
''' The DraroVo API round trip: the service reference (DraroVoApiClient, address DraroVoApi.Address of
''' App.config) against the application server stand-in (stubs/DraroVoApiServer), started on that port.
''' </summary>
<Collection("db")>
Public Class ApiClientTests
    Implements IClassFixture(Of DraroVoApiServer)

    Private ReadOnly db As Database
    Private ReadOnly server As DraroVoApiServer

    Public Sub New(db As Database, server As DraroVoApiServer)
        Me.db = db
        Me.server = server
    End Sub

    ''' <summary>
    ''' Each call opens its own service client, disposed on return. It sends the configured
    ''' connection string, an empty string and the current user along with the member name and its
    ''' parameters.
    ''' </summary>
    Private Function Execute(ByVal methodName As String, ByVal ParamArray parameters As OperationParameter()) As OperationResult
        Using client As New DraroVoApiClient()
            Return client.Execute(methodName, CommonRes.ConfigStr("Conn.ConnectionString"), "", CommonRes.CurrentUser, parameters)
        End Using
    End Function

    <Fact>
    Public Sub RunsTheMemberOnTheServerAgainstTheDatabaseSent()
        db.Sql.ExecuteNonQuery("DELETE FROM Company")
        db.Sql.ExecuteNonQuery("INSERT INTO Company (CompanyID, CompanyName) VALUES (1, 'First'), (2, 'Second')")

        ' Parameters travel as a type name and a string value; "Int32" with "2" selects company 2.
        Dim r = Execute("CustCommon.CompanyAccInfo.CompanyName", New OperationParameter With {.Type = "Int32", .Value = "2"})

        Assert.Equal(OperationResultCode.Success, r.Code)
        Assert.Equal("Second", r.Value)
    End Sub

    <Fact>
    Public Sub ReturnsTheMembersExceptionAndRefusesUnknownTypes()
        ' The member's ArgumentException is expected back as an Exception result, with its message
        ' in Message and its type name in Details.
        Dim r = Execute("CustCommon.ZALDEREXTask.set_Method", New OperationParameter With {.Type = "String", .Value = "x"})
        Assert.Equal(OperationResultCode.Exception, r.Code)
        Assert.Contains("a, b, c or d", r.Message)
        Assert.Contains("ArgumentException", r.Details)

        ' A Guid parameter is expected to be refused with UnsuporedPrameterType.
        r = Execute("CustCommon.CompanyAccInfo.CompanyName", New OperationParameter With {.Type = "Guid", .Value = Guid.Empty.ToString()})
        Assert.Equal(OperationResultCode.UnsuporedPrameterType, r.Code)
    End Sub

    <Fact>
    Public Sub UpdateTestRunsOnTheServerThroughApiClient()
        db.Sql.ExecuteNonQuery("DELETE FROM ApiTest")
        db.Sql.ExecuteNonQuery("INSERT INTO ApiTest (ID, StrValue) VALUES (5, 'stored')")

        ' TryServerCalls (App.config) sends the call to the server, which runs it on the database it is given.
        Dim id = DravovexCommon.UpdateTest(5, #3/1/2024 10:30:00 AM#, 2.5, 7L, True, "given", Nothing)

        ' The server's log is expected to record the call as a success returning the same ID.
        Assert.Contains(server.Calls, Function(l) l.Contains("CustCommon.DravovexCommon.UpdateTest -> Success " & id))
        Dim row = db.Sql.LoadDataTable("SELECT * FROM ApiTest WHERE ID=@PARAM0", False, id).Rows(0)
        ' Expected: the values passed are stored, with True as 1, while StrValue stays "stored"
        ' though "given" was passed.
        Assert.Equal({"5", "2.5", "1", "7", "stored"}, {"IntValue", "DblValue", "BoolValue", "LongValue", "StrValue"}.Select(Function(c) CStr(row(c))))
        Assert.Equal(#3/1/2024 10:30:00 AM#, row("DateTimeValue"))
    End Sub
End Class

''' <summary>The application server stand-in, started for the tests of a class and stopped after them.</summary>
Public Class DraroVoApiServer
    Implements IDisposable

    Private ReadOnly server As Process
    ''' <summary>The server's log: one line per call, "time member -> code value".</summary>
    Public ReadOnly Calls As New Concurrent.ConcurrentQueue(Of String)

    Public Sub New()
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        Dim exe = IO.Path.Combine(dir, "DraroVoApiServer.exe")
        ' The port comes from the configured DraroVoApi.Address, so the server listens where the
        ' client calls.
        Dim port = New Uri(CommonRes.ConfigStr("DraroVoApi.Address")).Port
        ' Under Mono the exe is started through mono, with its quoted path as mono's first
        ' argument.
        Dim onMono = Type.GetType("Mono.Runtime") IsNot Nothing
        Dim psi As New ProcessStartInfo(If(onMono, "mono", exe), If(onMono, """" & exe & """ ", "") & "-port " & port) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = dir}
        server = Process.Start(psi)
        Dim ready = server.StandardOutput.ReadLineAsync()
        ' Start-up waits at most 60 s for the first output line, and that line must contain
        ' "listening". Otherwise the process is stopped and the fixture fails, so no test of the
        ' class runs.
        If Not ready.Wait(60000) OrElse ready.Result Is Nothing OrElse Not ready.Result.Contains("listening") Then
            Dispose()
            Throw New InvalidOperationException("DraroVoApiServer did not start.")
        End If
        ' Its log of calls is read on (so that the pipe never fills) and kept.
        Threading.Tasks.Task.Run(Sub()
                                     Dim line = server.StandardOutput.ReadLine()
                                     While line IsNot Nothing
                                         Calls.Enqueue(line)
                                         line = server.StandardOutput.ReadLine()
                                     End While
                                 End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The process is killed only if still running, and the wait for its exit is bounded at 10
        ' s.
        If Not server.HasExited Then server.Kill()
        server.WaitForExit(10000)
        server.Dispose()
    End Sub
End Class
