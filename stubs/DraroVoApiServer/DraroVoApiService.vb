' Stand-in for the ERP application server's DraroVo API service: runs the member ApiClient names
' ("Namespace.Class.Member", found by reflection in the CustCommon assembly) with the arguments turned
' back from their OperationParameters, on a global SQL helper made from the connection string received,
' as the user received. The result goes back as text with Code Success; an error as Code Exception with
' its message, stack trace and details; an argument type it can't read as Code UnsuporedPrameterType.
' Calls are served one at a time (the SQL helper and the current user are global).
Imports System.Globalization
Imports System.Reflection
Imports System.ServiceModel
Imports System.Web.Script.Serialization
Imports CustCommon.DraroVoApi
Imports RKbaseCommon

<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Single)>
Public Class DraroVoApiService
    Implements IDraroVoApi

    Private ReadOnly mAssembly As Assembly
    Private mConnectionString As String

    Public Sub New(ByVal custCommon As Assembly)
        mAssembly = custCommon
    End Sub

    ''' <summary>An argument whose type name the server doesn't know.</summary>
    Private Class UnsupportedParameterException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Function Execute(ByVal methodName As String, ByVal connectionString As String, ByVal usersConnectionString As String,
                            ByVal user As CommonRes.UserInfo, ByVal parameters As OperationParameter()) As OperationResult Implements IDraroVoApi.Execute
        Dim result As New OperationResult
        Try
            Dim args = (If(parameters, New OperationParameter() {})).Select(AddressOf ParameterValue).ToArray()
            UseConnection(connectionString)
            If user IsNot Nothing Then CommonRes.CurrentUser = user
            result.Value = ResultText(Invoke(methodName, args))
            result.Code = OperationResultCode.Success
            result.Message = ""
        Catch ex As UnsupportedParameterException
            result.Code = OperationResultCode.UnsuporedPrameterType
            result.Message = ex.Message
        Catch ex As Exception
            If TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing Then ex = ex.InnerException
            ' A member that failed inside its own transaction leaves it open on the global helper.
            If MSSqlHelper.GlobalMSSqlHelper.InTransaction Then MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
            ErrHandler.LogErr(ex, methodName)
            result.Code = OperationResultCode.Exception
            result.Message = ex.Message
            result.StackTrace = ex.StackTrace
            result.Details = ex.ToString()
        End Try
        Console.WriteLine("{0:s} {1} -> {2} {3}", Date.Now, methodName, result.Code, If(result.Code = OperationResultCode.Success, result.Value, result.Message))
        Return result
    End Function

    ''' <summary>
    ''' The global SQL helper on the connection string of the call; a new one (and the company's settings
    ''' read afresh) only when it differs from the last call's. The users' database is the same database
    ''' in the stand-in (schema appmgr), so the users' connection string needs no helper of its own.
    ''' </summary>
    Private Sub UseConnection(ByVal connectionString As String)
        If String.IsNullOrEmpty(connectionString) Then Throw New ArgumentException("The call carries no connection string.")
        If connectionString = mConnectionString Then Return
        Dim old = MSSqlHelper.GlobalMSSqlHelper
        MSSqlHelper.GlobalMSSqlHelper = New MSSqlHelper(connectionString)
        If mConnectionString IsNot Nothing Then old.Dispose()
        CommonRes.GlobalSettings = Nothing
        mConnectionString = connectionString
    End Sub

    ''' <summary>The argument an OperationParameter carries: the inverse of ApiClient.GetParamValue.</summary>
    Private Function ParameterValue(ByVal p As OperationParameter) As Object
        Dim inv = CultureInfo.InvariantCulture
        Select Case p.Type
            Case "Object"
                Return Nothing
            Case "Boolean"
                Return p.Value = "1" OrElse String.Equals(p.Value, "True", StringComparison.OrdinalIgnoreCase)
            Case "String"
                Return p.Value
            Case "DateTime"
                Return Date.Parse(p.Value, inv, DateTimeStyles.RoundtripKind)
            Case "RKbaseDataSet"
                Return DataSetFromJson(p.Value)
            Case "Int16", "Int32", "Int64", "Double", "Single", "Byte", "SByte", "UInt16", "UInt32", "UInt64", "Char", "Decimal"
                Return Convert.ChangeType(p.Value, System.Type.GetType("System." & p.Type), inv)
            Case Else
                Throw New UnsupportedParameterException("Unsuported parameter type: " & p.Type)
        End Select
    End Function

    ''' <summary>
    ''' A dataset sent as JSON ({"Table": [{"Column": value, ...}, ...], ...}, CommonRes.JSONSerialize) as an
    ''' RKbaseDataSet with unchanged rows. Column types come from the values: whole numbers Int32 (Int64
    ''' when one needs it), other numbers Decimal, true/false Boolean, dates DateTime (local time), text
    ''' String; a column with no value at all is Object.
    ''' </summary>
    Private Function DataSetFromJson(ByVal json As String) As RKbaseDataSet
        Dim ds As New RKbaseDataSet()
        If String.IsNullOrEmpty(json) Then Return ds
        Dim tables = CType(New JavaScriptSerializer() With {.MaxJsonLength = Integer.MaxValue}.DeserializeObject(json), Dictionary(Of String, Object))
        For Each t In tables
            Dim dt = ds.Tables.Add(t.Key)
            Dim rows = CType(If(t.Value, New Object() {}), Object()).Cast(Of Dictionary(Of String, Object)).ToList()
            Dim columns = rows.SelectMany(Function(r) r.Keys).Distinct().ToList()
            For Each c In columns
                Dim values = rows.Where(Function(r) r.ContainsKey(c) AndAlso r(c) IsNot Nothing).Select(Function(r) r(c)).ToList()
                dt.Columns.Add(c, ColumnType(values))
            Next
            For Each r In rows
                Dim row = dt.NewRow()
                For Each kv In r
                    If kv.Value Is Nothing Then
                        row(kv.Key) = DBNull.Value
                    ElseIf TypeOf kv.Value Is Date Then
                        row(kv.Key) = If(CDate(kv.Value).Kind = DateTimeKind.Utc, CDate(kv.Value).ToLocalTime(), kv.Value)
                    ElseIf dt.Columns(kv.Key).DataType Is GetType(String) Then
                        row(kv.Key) = Convert.ToString(kv.Value, CultureInfo.InvariantCulture)
                    Else
                        row(kv.Key) = kv.Value
                    End If
                Next
                dt.Rows.Add(row)
            Next
        Next
        ds.AcceptChanges()
        Return ds
    End Function

    Private Shared Function ColumnType(ByVal values As List(Of Object)) As Type
        If values.Count = 0 Then Return GetType(Object)
        If values.All(Function(v) TypeOf v Is Boolean) Then Return GetType(Boolean)
        If values.All(Function(v) TypeOf v Is Date) Then Return GetType(Date)
        If values.All(Function(v) TypeOf v Is Integer) Then Return GetType(Integer)
        If values.All(Function(v) TypeOf v Is Integer OrElse TypeOf v Is Long) Then Return GetType(Long)
        If values.All(Function(v) TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Decimal OrElse TypeOf v Is Double) Then Return GetType(Decimal)
        Return GetType(String)
    End Function

    ''' <summary>
    ''' Runs the member: the type is the text before the last dot (nested types with "+"), the member the
    ''' rest. Of its overloads the one whose parameters take the arguments is called (missing trailing
    ''' arguments from optional parameters); an instance member on a new object of the class.
    ''' </summary>
    Private Function Invoke(ByVal methodName As String, ByVal args As Object()) As Object
        Dim dot = If(methodName, "").LastIndexOf("."c)
        If dot <= 0 Then Throw New ArgumentException("Not a member name: " & methodName)
        Dim typeName = methodName.Substring(0, dot)
        Dim memberName = methodName.Substring(dot + 1)
        Dim t = mAssembly.GetType(typeName, False, True)
        If t Is Nothing Then Throw New MissingMemberException("No class " & typeName & " in " & mAssembly.GetName().Name & ".")

        Const flags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.FlattenHierarchy
        Dim candidates = t.GetMethods(flags).Where(Function(m) String.Equals(m.Name, memberName, StringComparison.OrdinalIgnoreCase) AndAlso Not m.IsGenericMethodDefinition).ToList()
        If candidates.Count = 0 Then Throw New MissingMemberException("No member " & memberName & " in " & typeName & ".")

        ' Of the overloads that take the arguments, the one with the most arguments of exactly its types.
        Dim best As MethodInfo = Nothing
        Dim bestArgs As Object() = Nothing
        Dim bestScore As Integer = -1
        For Each m In candidates
            Dim ps = m.GetParameters()
            Dim callArgs = BindArguments(ps, args)
            If callArgs Is Nothing Then Continue For
            Dim score = Enumerable.Range(0, args.Length).Count(Function(i) args(i) IsNot Nothing AndAlso
                (If(ps(i).ParameterType.IsByRef, ps(i).ParameterType.GetElementType(), ps(i).ParameterType) Is args(i).GetType()))
            If score > bestScore Then
                best = m
                bestArgs = callArgs
                bestScore = score
            End If
        Next
        If best Is Nothing Then
            Throw New MissingMethodException("No overload of " & methodName & " takes (" &
                                             String.Join(", ", args.Select(Function(a) If(a Is Nothing, "Nothing", a.GetType().Name))) & ").")
        End If
        Dim target As Object = Nothing
        If Not best.IsStatic Then target = Activator.CreateInstance(t, True)
        Return best.Invoke(target, bestArgs)
    End Function

    ''' <summary>The arguments converted to the parameters' types, or Nothing when they don't fit.</summary>
    Private Shared Function BindArguments(ByVal ps As ParameterInfo(), ByVal args As Object()) As Object()
        If args.Length > ps.Length Then Return Nothing
        Dim result(ps.Length - 1) As Object
        For i As Integer = 0 To ps.Length - 1
            If i >= args.Length Then
                If Not ps(i).IsOptional Then Return Nothing
                result(i) = ps(i).DefaultValue
                Continue For
            End If
            Dim pt = ps(i).ParameterType
            If pt.IsByRef Then pt = pt.GetElementType()
            Dim converted As Object = Nothing
            If Not TryConvert(args(i), pt, converted) Then Return Nothing
            result(i) = converted
        Next
        Return result
    End Function

    Private Shared Function TryConvert(ByVal value As Object, ByVal target As Type, ByRef converted As Object) As Boolean
        Dim underlying = Nullable.GetUnderlyingType(target)
        If value Is Nothing Then
            converted = Nothing
            Return Not target.IsValueType OrElse underlying IsNot Nothing
        End If
        If underlying IsNot Nothing Then target = underlying
        If target.IsInstanceOfType(value) Then
            converted = value
            Return True
        End If
        Try
            If target.IsEnum Then
                converted = [Enum].ToObject(target, value)
            ElseIf TypeOf value Is IConvertible AndAlso (target.IsPrimitive OrElse target Is GetType(Decimal) OrElse target Is GetType(Date) OrElse target Is GetType(String)) Then
                converted = Convert.ChangeType(value, target, CultureInfo.InvariantCulture)
            Else
                Return False
            End If
            Return True
        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The result as text, read back by ServerOperationResult.SetValue: numbers and dates invariant
    ''' (dates round-trip "o"), a table or dataset as JSON, Nothing and DBNull as Nothing.
    ''' </summary>
    Private Shared Function ResultText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
        If TypeOf value Is Date Then Return CDate(value).ToString("o", CultureInfo.InvariantCulture)
        If TypeOf value Is Double Then Return CDbl(value).ToString("R", CultureInfo.InvariantCulture)
        If TypeOf value Is Single Then Return CSng(value).ToString("R", CultureInfo.InvariantCulture)
        If TypeOf value Is DataSet OrElse TypeOf value Is DataTable Then Return CommonRes.JSONSerialize(value)
        If TypeOf value Is IConvertible Then Return Convert.ToString(value, CultureInfo.InvariantCulture)
        Return CommonRes.JSONSerialize(value)
    End Function

End Class
