' Stand-in for the ERP's menu configuration (RKbaseCommon.SystemConfiguration, SystemModule, SystemView,
' SystemProgram, SystemReport). The ERP's menu lives in the users' database, table appmgr.APPMGR: one row per
' menu item (COUNTER, MODULE, FUNCTION, MENU, ITEMTYPE); a module's own row has FUNCTION '0', its items are
' the rows of the same MODULE whose ITEMTYPE is VIEW, PROGRAM or REPORT. A new SystemConfiguration reads them.
Namespace RKbaseCommon

    Public Class SystemConfiguration
        ''' <summary>The modules, in COUNTER order, each with its views, programs and reports.</summary>
        Public ReadOnly Property SystemModules As New List(Of SystemModule)

        Public Sub New()
            Me.New(MSSqlHelper.UserDbGlobalMSSqlHelper)
        End Sub

        Public Sub New(ByVal helper As MSSqlHelper)
            Dim items = helper.LoadDataTable("SELECT COUNTER, MODULE, [FUNCTION], MENU, ITEMTYPE FROM appmgr.APPMGR ORDER BY COUNTER", False)
            For Each r As DataRow In items.Select("[FUNCTION]='0'", "COUNTER")
                Dim m As New SystemModule()
                m.Fill(r)
                SystemModules.Add(m)
            Next
            For Each r As DataRow In items.Rows
                If CommonRes.GetStr(r("FUNCTION")) = "0" Then Continue For
                Dim m = SystemModules.FirstOrDefault(Function(x) String.Equals(x.MODULE, CommonRes.GetStr(r("MODULE")), StringComparison.OrdinalIgnoreCase))
                If m Is Nothing Then Continue For
                Select Case CommonRes.GetStr(r("ITEMTYPE")).ToUpperInvariant()
                    Case "VIEW"
                        Dim v As New SystemView() : v.Fill(r) : m.Views.Add(v)
                    Case "PROGRAM"
                        Dim p As New SystemProgram() : p.Fill(r) : m.Programs.Add(p)
                    Case "REPORT"
                        Dim rp As New SystemReport() : rp.Fill(r) : m.Reports.Add(rp)
                End Select
            Next
        End Sub
    End Class

    ''' <summary>A row of the menu (appmgr.APPMGR).</summary>
    Public MustInherit Class SystemMenuItem
        Public Property COUNTER As Integer
        Public Property [MODULE] As String
        Public Property [FUNCTION] As String
        ''' <summary>The text the menu shows.</summary>
        Public Property MENU As String

        Friend Sub Fill(ByVal r As DataRow)
            COUNTER = CommonRes.GetInt(r("COUNTER"))
            [MODULE] = CommonRes.GetStr(r("MODULE"))
            [FUNCTION] = CommonRes.GetStr(r("FUNCTION"))
            MENU = CommonRes.GetStr(r("MENU"))
        End Sub

        Public Overrides Function ToString() As String
            Return MENU
        End Function
    End Class

    Public Class SystemModule
        Inherits SystemMenuItem
        Public ReadOnly Property Views As New List(Of SystemView)
        Public ReadOnly Property Programs As New List(Of SystemProgram)
        Public ReadOnly Property Reports As New List(Of SystemReport)
    End Class

    Public Class SystemView
        Inherits SystemMenuItem
    End Class

    Public Class SystemProgram
        Inherits SystemMenuItem
    End Class

    Public Class SystemReport
        Inherits SystemMenuItem
    End Class

End Namespace
