' Stand-in for the ERP's parameter name (RKbaseCommon.ParameterName): the type of Parameter.Name, whose text
' callers read as Name.Value; it converts to and from String and compares without regard to case.
Namespace RKbaseCommon

    ''' <summary>A parameter's name: its text is Value; it converts to and from String.</summary>
    Public Class ParameterName
        Public ReadOnly Property Value As String

        Public Sub New(ByVal value As String)
            Me.Value = value
        End Sub

        Public Shared Widening Operator CType(ByVal value As String) As ParameterName
            Return If(value Is Nothing, Nothing, New ParameterName(value))
        End Operator

        Public Shared Widening Operator CType(ByVal name As ParameterName) As String
            Return If(name Is Nothing, Nothing, name.Value)
        End Operator

        Public Shared Operator =(ByVal a As ParameterName, ByVal b As ParameterName) As Boolean
            Return String.Equals(If(a Is Nothing, Nothing, a.Value), If(b Is Nothing, Nothing, b.Value), StringComparison.OrdinalIgnoreCase)
        End Operator

        Public Shared Operator <>(ByVal a As ParameterName, ByVal b As ParameterName) As Boolean
            Return Not a = b
        End Operator

        Public Shared Operator =(ByVal a As ParameterName, ByVal b As String) As Boolean
            Return a = New ParameterName(b)
        End Operator

        Public Shared Operator <>(ByVal a As ParameterName, ByVal b As String) As Boolean
            Return Not a = New ParameterName(b)
        End Operator

        Public Shared Operator =(ByVal a As String, ByVal b As ParameterName) As Boolean
            Return New ParameterName(a) = b
        End Operator

        Public Shared Operator <>(ByVal a As String, ByVal b As ParameterName) As Boolean
            Return Not New ParameterName(a) = b
        End Operator

        Public Shared Operator &(ByVal a As ParameterName, ByVal b As ParameterName) As String
            Return CStr(a) & CStr(b)
        End Operator

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return String.Equals(Value, If(TypeOf obj Is ParameterName, DirectCast(obj, ParameterName).Value, TryCast(obj, String)), StringComparison.OrdinalIgnoreCase)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return StringComparer.OrdinalIgnoreCase.GetHashCode(If(Value, ""))
        End Function

        Public Overrides Function ToString() As String
            Return Value
        End Function
    End Class

End Namespace
