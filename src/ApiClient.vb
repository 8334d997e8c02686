' Forwards the calling method to a remote server instead of running it locally. TryExecuteOnServer
' finds its caller on the stack and turns each argument into a typed string parameter through
' GetParamValue. It then sends these with both connection strings and the current user through
' DraroVoApiClient. The reply is copied into a ServerOperationResult, whose SetValue converts the
' returned string to T. True is returned only for a positive server code; every other path,
' including caught exceptions, returns False.
Option Compare Text

Imports CustCommon.DraroVoApi

Module ApiClient
    ''' <summary>
    ''' Pokusaj izvrsavanja metode servera
    ''' </summary>
    ''' <param name="result">Rezultata operacije na serveru</param>
    ''' <param name="parameters">parametri servera</param>
    Public Function TryExecuteOnServer(Of T)(ByRef result As ServerOperationResult(Of T), ByVal ParamArray parameters As Object()) As Boolean
        Try

            ' No request is made when the ServerCall flag is on or TryServerCalls is off; both
            ' flags default to False when missing.
            If RKbaseCommon.CommonRes.ConfigBool("ServerCall", False) OrElse Not RKbaseCommon.CommonRes.ConfigBool("TryServerCalls", False) Then
                Return False
            End If

            Dim callStack = New StackTrace()

            ' Frame 1 is the direct caller, and its full type name plus method name becomes the
            ' server operation name, so this must be called from the method being forwarded
            ' itself.
            Dim callerFrame = callStack.GetFrame(1)

            Dim method = callerFrame.GetMethod()
            Dim methodName As String = method.DeclaringType.FullName + "." + method.Name

            Dim param As OperationParameter
            Dim paramList As List(Of OperationParameter) = New List(Of OperationParameter)
            For Each parameter In parameters
                If parameter Is Nothing Then
                    param = New OperationParameter
                    param.Type = GetType(Object).Name
                    param.Value = Nothing
                    paramList.Add(param)
                ElseIf parameter.GetType().IsPrimitive OrElse parameter.GetType().Name = "DateTime" OrElse parameter.GetType().Name = "String" OrElse parameter.GetType().Name = "RKbaseDataSet" Then
                    param = New OperationParameter
                    param.Type = parameter.GetType().Name
                    param.Value = GetParamValue(parameter)
                    paramList.Add(param)
                Else
                    result.Code = OperationResultCode.UnsuporedPrameterType
                    result.Message = $"Unsuported parameter type: {parameter.GetType().Name}"
                    Return False
                End If
            Next

            Using client = New DraroVoApiClient()
                Dim response = client.Execute(methodName, RKbaseCommon.CommonRes.ConfigStr("Conn.ConnectionString", ""),
                             RKbaseCommon.CommonRes.ConfigStr("ConnUsers.ConnectionString", ""), RKbaseCommon.CommonRes.CurrentUser,
                             paramList.ToArray())

                result.SetValue(response.Value)
                result.Message = response.Message
                result.Code = response.Code
                result.StackTrace = response.StackTrace
                result.Details = response.Details

                ' Any positive code is normalised to Success. An Exception code is rethrown so the
                ' catch below logs it, and the function then returns False.
                If response.Code > 0 Then
                    result.Code = OperationResultCode.Success
                    Return True
                Else
                    If result.Code = OperationResultCode.Exception Then
                        Throw New Exception(result.Message)
                    Else
                        Return False
                    End If
                End If
            End Using
        Catch ex As Exception
            RKbaseCommon.ErrHandler.LogErr(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a culture-neutral text form. Floats have commas replaced by dots, so 2.5 formatted as
    ''' "2,5" is sent as "2.5". DateTime uses the round-trip "o" format, Boolean becomes "1" or "0",
    ''' and datasets become JSON. Unlisted names give an empty string.
    ''' </summary>
    Private Function GetParamValue(ByVal sourceParam As Object) As String
        Dim paramType As Object = sourceParam.GetType.Name
        Dim paramValue As String = String.Empty
        ' Option Compare Text makes these name matches case-insensitive.
        Select Case paramType
            Case "Int16", "Int32", "Int64", "Byte", "SByte", "UInt16", "UInt32", "UInt64", "Char"
                paramValue = sourceParam.ToString
            Case "Double", "Single"
                paramValue = sourceParam.ToString
                paramValue = paramValue.Replace(",", ".")
                paramValue = paramValue.Replace(" ", "")
            Case "DateTime"
                paramValue = String.Format("{0:o}", sourceParam)
            Case "Boolean"
                If CBool(sourceParam) Then paramValue = "1" Else paramValue = "0"
            Case "String"
                paramValue = CStr(sourceParam)
            Case "RKbaseDataSet"
                paramValue = RKbaseCommon.CommonRes.JSONSerialize(sourceParam)
        End Select
        Return paramValue
    End Function
End Module

''' <summary>
''' Rezultat operacije na serveru
''' </summary>
Structure ServerOperationResult(Of T)
    Property Code As OperationResultCode
    Property Value As T
    Property Message As String
    Property Details As String
    Property StackTrace As String

    ''' <summary>
    ''' Postavlja vrednost
    ''' </summary>
    ''' <param name="value">string koji se konvertzje u T</param>
    Public Sub SetValue(ByVal value As String)
        ' A Nothing reply leaves Value unchanged. Double and Decimal go through the common parsers
        ' with 0 as the fallback. Other types use Convert.ChangeType, which throws on
        ' unconvertible text; TryExecuteOnServer catches that and returns False.
        If value IsNot Nothing Then
            If GetType(T) Is GetType(Double) Then
                Me.Value = CType(Convert.ChangeType(RKbaseCommon.CommonRes.ParseDouble(value, 0), GetType(T)), T)
            ElseIf GetType(T) Is GetType(Decimal) Then
                Me.Value = CType(Convert.ChangeType(RKbaseCommon.CommonRes.ParseDecimal(value, 0D), GetType(T)), T)
            Else
                Me.Value = CType(Convert.ChangeType(value, GetType(T)), T)
            End If
        End If
    End Sub
End Structure
