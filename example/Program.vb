' The host's part, as the ERP does it: settings from the config file, the global SQL helper, then the job
' named on the command line.
'   call Namespace.Class.Member [arg...]                      a Shared member, or one of a new instance
'   action Class.Member "<SELECT giving the grid rows>" [parameter...]   a grid action, every row selected
'   form FormClass [Property=Value...]                        a form, shown
Imports System.Reflection
Imports System.Windows.Forms
Imports RKbaseCommon

Module Program
    Private ReadOnly Library As Assembly = GetType(CustCommon.CompanyAccInfo).Assembly

    Function Main(args As String()) As Integer
        MSSqlHelper.GlobalMSSqlHelper = New MSSqlHelper(CommonRes.ConfigStr("Conn.ConnectionString"))
        Select Case args(0)
            Case "call"
                Dim dot = args(1).LastIndexOf("."c)
                Show(Invoke(FindType(args(1).Substring(0, dot)), args(1).Substring(dot + 1), args.Skip(2).ToArray()))
            Case "action"
                Dim dot = args(1).LastIndexOf("."c)
                Dim data As New ActionData(MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(args(2), False).DefaultView)
                For Each p In args.Skip(3)
                    data.Parameters.Add(New Parameter With {.Name = p.Split("="c)(0)})
                    data.Parameters.Last().SetValue(p.Substring(p.IndexOf("="c) + 1))
                Next
                Show(Invoke(FindType(args(1).Substring(0, dot)), args(1).Substring(dot + 1), {data}))
            Case "form"
                Dim frm = CType(Activator.CreateInstance(FindType(args(1))), Form)
                For Each p In args.Skip(2)
                    Dim prop = frm.GetType().GetProperty(p.Split("="c)(0))
                    prop.SetValue(frm, Convert.ChangeType(p.Substring(p.IndexOf("="c) + 1), prop.PropertyType))
                Next
                Application.Run(frm)
        End Select
        Return 0
    End Function

    Private Function FindType(name As String) As Type
        Return If(Library.GetType(name), Library.GetType("CustCommon." & name))
    End Function

    ''' <summary>Calls the member whose parameters take the arguments; an instance gets the global helper's connection.</summary>
    Private Function Invoke(t As Type, name As String, args As Object()) As Object
        For Each m In t.GetMethods().Where(Function(x) x.Name = name)
            Dim ps = m.GetParameters()
            If ps.Count(Function(p) Not p.IsOptional) > args.Length OrElse ps.Length < args.Length Then Continue For
            Dim values = ps.Select(Function(p, i) If(i < args.Length, Arg(args(i), p.ParameterType), Type.Missing)).ToArray()
            Dim target = If(m.IsStatic, Nothing, Activator.CreateInstance(t))
            If target IsNot Nothing Then
                For Each prop In {"Connection", "Transaction"}
                    Dim pi = t.GetProperty(prop)
                    If pi IsNot Nothing AndAlso pi.CanWrite Then pi.SetValue(target, CallByName(MSSqlHelper.GlobalMSSqlHelper, prop, CallType.Get))
                Next
            End If
            Return m.Invoke(target, values)
        Next
        Throw New MissingMethodException(t.FullName, name)
    End Function

    Private Function Arg(value As Object, type As Type) As Object
        If type Is GetType(MSSqlHelper) Then Return MSSqlHelper.GlobalMSSqlHelper
        If type.IsByRef Then type = type.GetElementType()
        If type.IsEnum Then Return [Enum].Parse(type, CStr(value), True)
        If type Is GetType(Object) OrElse type.IsInstanceOfType(value) Then Return value
        Return Convert.ChangeType(value, If(Nullable.GetUnderlyingType(type), type), Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Sub Show(result As Object)
        If TypeOf result Is DataSet Then
            For Each t As DataTable In CType(result, DataSet).Tables
                Show(t)
            Next
        ElseIf TypeOf result Is DataTable Then
            Dim dt = CType(result, DataTable)
            Console.WriteLine(String.Join(vbTab, dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
            For Each r As DataRow In dt.Rows
                Console.WriteLine(String.Join(vbTab, r.ItemArray))
            Next
        Else
            Console.WriteLine(result)
        End If
    End Sub
End Module
