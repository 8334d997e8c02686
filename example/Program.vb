' The host's part, as the ERP does it: settings from the config file, the global SQL helper, then the job
' named on the command line.
'   call Namespace.Class.Member [arg...]                      a Shared member, or one of a new instance (a list
'                                                             argument comma-separated)
'   action Class.Member "<SELECT giving the grid rows>" [Name[:Type]=Value[..End]...]   a grid action, every row selected
'   form FormClass [Member=Value...]                          a form, its properties or fields set, shown as a dialog
'   hook Class.Member FormName DocumentID [arg...] [Table.Field=Value...]   a document hook, given the document the ERP
'                                                             has open, with the fields its form fills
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
                ' Name[:Type]=Value[..Value2]: a Parameter(Of Type) when a type is given (Integer?, Date, ...), else the
                ' text; a period (KDatePeriod) gives its end after "..".
                For Each p In args.Skip(3)
                    Dim name = p.Substring(0, p.IndexOf("="c)), values = p.Substring(p.IndexOf("="c) + 1).Split({".."}, 2, StringSplitOptions.None)
                    Dim type = If(name.Contains(":"), ParameterType(name.Substring(name.IndexOf(":"c) + 1)), Nothing)
                    Dim prm = If(type Is Nothing, New Parameter(), CType(Activator.CreateInstance(GetType(Parameter(Of )).MakeGenericType(type)), Parameter))
                    prm.Name = name.Split(":"c)(0)
                    prm.SetValue(If(type Is Nothing, values(0), Arg(values(0), type)))
                    If values.Length > 1 Then prm.SetValue2(If(type Is Nothing, values(1), Arg(values(1), type)))
                    data.Parameters.Add(prm)
                Next
                Show(Invoke(FindType(args(1).Substring(0, dot)), args(1).Substring(dot + 1), {data}))
            Case "form"
                Dim frm = CType(Activator.CreateInstance(FindType(args(1))), Form)
                For Each p In args.Skip(2)
                    Dim name = p.Split("="c)(0), value = p.Substring(p.IndexOf("="c) + 1)
                    Dim prop = frm.GetType().GetProperty(name)
                    If prop IsNot Nothing Then
                        prop.SetValue(frm, Arg(value, prop.PropertyType))
                    Else
                        Dim field = frm.GetType().GetField(name)
                        field.SetValue(frm, Arg(value, field.FieldType))
                    End If
                Next
                Console.WriteLine(frm.ShowDialog().ToString())
            Case "hook"
                ' The ERP opens the document as its form does (the tables FormTables lists), with the fields its form
                ' computes (Table.Field=Value, on the table's first row), runs the hook on it, and saves the document
                ' when the hook returns True.
                Dim dot = args(1).LastIndexOf("."c)
                Dim dsm As New RKbaseDSManager()
                dsm.Init(CStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT Module FROM FormTables WHERE Form=@PARAM0", args(2))), args(2), New CustCommon.CommonCalcs())
                dsm.LoadRecord(args(3), True)
                Dim isField = Function(a As String) a.IndexOf("="c) > a.IndexOf("."c) AndAlso a.IndexOf("."c) > 0 AndAlso dsm.DS.Tables.Contains(a.Substring(0, a.IndexOf("."c)))
                For Each f In args.Skip(4).Where(isField)
                    Dim eq = f.IndexOf("="c), fdot = f.IndexOf("."c)
                    dsm.DS.SafeSet(f.Substring(eq + 1), f.Substring(0, fdot), f.Substring(fdot + 1, eq - fdot - 1))
                Next
                Dim result = Invoke(FindType(args(1).Substring(0, dot)), args(1).Substring(dot + 1), args.Skip(4).Where(Function(a) Not isField(a)).ToArray(), dsm.DS)
                Show(result)
                If TypeOf result Is Boolean AndAlso CBool(result) Then dsm.Save()
        End Select
        WaitForBackgroundWork()
        Return 0
    End Function

    ''' <summary>
    ''' The ERP stays open while work a job started in the background goes on: so does the example (a minute at most).
    ''' Work queued before a marker of its own has started once the marker runs; then the pool is waited on.
    ''' </summary>
    Private Sub WaitForBackgroundWork()
        Dim max, free, io As Integer
        Dim started As New Threading.ManualResetEvent(False)
        Threading.ThreadPool.QueueUserWorkItem(Sub(state) started.Set())
        started.WaitOne(60000)
        Threading.ThreadPool.GetMaxThreads(max, io)
        For i = 1 To 1200
            Threading.ThreadPool.GetAvailableThreads(free, io)
            If free = max Then Return
            Threading.Thread.Sleep(50)
        Next
    End Sub

    Private Function FindType(name As String) As Type
        Return If(Library.GetType(name), Library.GetType("CustCommon." & name))
    End Function

    ''' <summary>
    ''' Calls the member whose parameters take the arguments (an MSSqlHelper parameter gets the global helper, a
    ''' hook's RKbaseDataSet parameter the document, neither taking an argument); an instance gets the global
    ''' helper's connection. A DataTable or List parameter that no argument fills and that isn't Optional gets an empty one
    ''' (the rows the user deleted: none). ByRef values are printed after.
    ''' </summary>
    Private Function Invoke(t As Type, name As String, args As Object(), Optional ds As RKbaseDataSet = Nothing) As Object
        Dim given = Function(p As ParameterInfo) As Object
                        If p.ParameterType Is GetType(MSSqlHelper) Then Return MSSqlHelper.GlobalMSSqlHelper
                        Return If(ds IsNot Nothing AndAlso p.ParameterType.IsInstanceOfType(ds), ds, Nothing)
                    End Function
        Dim fillable = Function(p As ParameterInfo) p.ParameterType Is GetType(DataTable) OrElse IsList(p.ParameterType)
        For Each m In t.GetMethods().Where(Function(x) x.Name = name)
            Dim ps = m.GetParameters().Where(Function(p) given(p) Is Nothing).ToArray()
            Dim rest = ps.LastOrDefault(Function(p) p.IsDefined(GetType(ParamArrayAttribute), False))
            If ps.Count(Function(p) Not p.IsOptional AndAlso p IsNot rest AndAlso Not fillable(p)) > args.Length OrElse (rest Is Nothing AndAlso ps.Length < args.Length) Then Continue For
            Dim values As Object()
            Try
                values = m.GetParameters().Select(Function(p) As Object
                                                      Dim i = Array.IndexOf(ps, p)
                                                      If given(p) IsNot Nothing Then Return given(p)
                                                      If p Is rest Then
                                                          Dim items = Array.CreateInstance(p.ParameterType.GetElementType(), Math.Max(0, args.Length - i))
                                                          For j = 0 To items.Length - 1
                                                              items.SetValue(Arg(args(i + j), p.ParameterType.GetElementType()), j)
                                                          Next
                                                          Return items
                                                      End If
                                                      If i >= args.Length AndAlso fillable(p) AndAlso Not p.IsOptional Then Return Activator.CreateInstance(p.ParameterType)
                                                      Return If(i < args.Length, Arg(args(i), p.ParameterType), Type.Missing)
                                                  End Function).ToArray()
            Catch ex As FormatException
                Continue For ' the arguments are for another overload (a date where this one takes a number)
            End Try
            Dim target = If(m.IsStatic, Nothing, Activator.CreateInstance(t))
            If target IsNot Nothing Then
                For Each prop In {"Connection", "Transaction"}
                    Dim pi = t.GetProperty(prop)
                    If pi IsNot Nothing AndAlso pi.CanWrite Then pi.SetValue(target, CallByName(MSSqlHelper.GlobalMSSqlHelper, prop, CallType.Get))
                Next
            End If
            Dim result = m.Invoke(target, values)
            For Each p In m.GetParameters().Where(Function(x) x.ParameterType.IsByRef)
                Console.WriteLine("{0} = {1}", p.Name, values(p.Position))
            Next
            ' A table the member filled ("" given for it: an empty one) is printed after the call.
            For Each filled In values.OfType(Of DataTable)().Where(Function(x) x.Rows.Count > 0)
                Show(filled)
            Next
            Return result
        Next
        Throw New MissingMethodException(t.FullName, name)
    End Function

    Private Function Arg(value As Object, type As Type) As Object
        If type.IsByRef Then type = type.GetElementType()
        If type.IsEnum Then Return [Enum].Parse(type, CStr(value), True)
        If type Is GetType(DataTable) AndAlso Equals(value, "") Then Return New DataTable()
        If IsList(type) AndAlso TypeOf value Is String Then
            Dim list = CType(Activator.CreateInstance(type), Collections.IList)
            For Each item In CStr(value).Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                list.Add(Arg(item.Trim(), type.GetGenericArguments()(0)))
            Next
            Return list
        End If
        If (Nullable.GetUnderlyingType(type) IsNot Nothing OrElse Not (type.IsValueType OrElse type Is GetType(String))) AndAlso Equals(value, "") Then Return Nothing
        If type Is GetType(Object) OrElse type.IsInstanceOfType(value) Then Return value
        Return Convert.ChangeType(value, If(Nullable.GetUnderlyingType(type), type), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A parameter's type by its Visual Basic or System name, "?" after it for a nullable one.</summary>
    Private Function ParameterType(name As String) As Type
        Dim vbNames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {{"Integer", "Int32"}, {"Long", "Int64"}, {"Short", "Int16"}, {"Date", "DateTime"}}
        Dim base = name.TrimEnd("?"c)
        Dim t = Type.GetType("System." & If(vbNames.ContainsKey(base), vbNames(base), base), True, True)
        Return If(name.EndsWith("?"), GetType(Nullable(Of )).MakeGenericType(t), t)
    End Function

    Private Function IsList(type As Type) As Boolean
        Return type.IsGenericType AndAlso type.GetGenericTypeDefinition() Is GetType(List(Of ))
    End Function

    Private Sub Show(result As Object)
        If TypeOf result Is DataSet Then
            For Each t As DataTable In CType(result, DataSet).Tables
                Show(t)
            Next
        ElseIf TypeOf result Is Collections.IDictionary Then
            For Each e As Collections.DictionaryEntry In CType(result, Collections.IDictionary)
                Console.WriteLine("{0}{1}{2}", e.Key, vbTab, If(TypeOf e.Value Is Array, String.Join(vbTab, CType(e.Value, Array).Cast(Of Object)), e.Value))
            Next
        ElseIf TypeOf result Is DataTable Then
            Dim dt = CType(result, DataTable)
            Console.WriteLine(String.Join(vbTab, dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
            For Each r As DataRow In dt.Rows
                Console.WriteLine(String.Join(vbTab, r.ItemArray))
            Next
        ElseIf TypeOf result Is Collections.IList Then
            For Each item In CType(result, Collections.IList)
                Show(item)
            Next
        ElseIf result IsNot Nothing AndAlso result.GetType().Assembly Is Library AndAlso Not result.GetType().IsEnum Then
            Dim props = result.GetType().GetProperties().Where(Function(p) p.GetIndexParameters().Length = 0)
            Console.WriteLine(String.Join(vbTab, props.Select(Function(p) p.Name & "=" & Convert.ToString(p.GetValue(result)))))
        Else
            Console.WriteLine(result)
        End If
    End Sub
End Module
