Imports System.Diagnostics
Imports RKbaseCommon

''' <summary>A fresh stand-in database for the tests (stubs/db/start.sh), on Conn.ConnectionString of App.config.</summary>
Public Class Database
    ''' <summary>
    ''' Walks up from the test binaries' folder until one holds stubs/db/start.sh, then runs that
    ''' script.
    ''' </summary>
    Public Sub New()
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        While Not IO.File.Exists(IO.Path.Combine(dir, "stubs", "db", "start.sh"))
            dir = IO.Path.GetDirectoryName(dir.TrimEnd(IO.Path.DirectorySeparatorChar))
        End While
        Using p = Process.Start(New ProcessStartInfo("bash", """" & IO.Path.Combine(dir, "stubs", "db", "start.sh") & """ custcommon_test") With {.UseShellExecute = False})
            p.WaitForExit()
            ' A failing script throws, so no test in the collection runs against a half-made
            ' database.
            If p.ExitCode <> 0 Then Throw New InvalidOperationException("stubs/db/start.sh failed")
        End Using
        ' The helper goes into the global slot, which both the code under test and Sql use.
        MSSqlHelper.GlobalMSSqlHelper = New MSSqlHelper(CommonRes.ConfigStr("Conn.ConnectionString"))
    End Sub

    Public ReadOnly Property Sql As MSSqlHelper
        Get
            Return MSSqlHelper.GlobalMSSqlHelper
        End Get
    End Property
End Class

''' <summary>
''' Ties the name "db" to one Database created for all the classes of that collection.
''' </summary>
<CollectionDefinition("db")>
Public Class DatabaseCollection
    Implements ICollectionFixture(Of Database)
End Class
