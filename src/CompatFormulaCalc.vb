' Changes the comparison operators of BaseFormulaCalc so they return 1 or 0 as Doubles. A
' comparison where either operand is missing or empty counts as true.
Option Compare Text
Imports RKbaseCommon


Public Class CompatFormulaCalc
    Inherits BaseFormulaCalc

    Public Sub New(ByVal SqlHelper As RKbaseCommon.MSSqlHelper)
        MyBase.New(SqlHelper)
    End Sub


    ''' <summary>
    ''' "}" means &gt;= and "{" means &lt;=. "=" compares the operands as strings formatted with
    ''' formatProvider, and "#" compares their ToString values. Under Option Compare Text both are
    ''' case-insensitive, so "ABC" = "abc" gives 1. For example, "" &gt; 5 gives 1 because of the
    ''' empty operand.
    ''' </summary>
    Protected Overrides Function calc_op(ByVal op As mcSymbol, ByVal operand1 As Object, Optional ByVal operand2 As Object = Nothing) As Object
        Select Case op.Token
            Case "=" : If HaveValues(operand1, operand2) Then Return Convert.ToDouble(Convert.ToString(operand1, formatProvider) = Convert.ToString(operand2, formatProvider)) Else Return 1
            Case ">" : If HaveValues(operand1, operand2) Then Return Convert.ToDouble(CDbl_(operand1) > CDbl_(operand2)) Else Return 1
            Case "<" : If HaveValues(operand1, operand2) Then Return Convert.ToDouble(CDbl_(operand1) < CDbl_(operand2)) Else Return 1
            Case "}" : If HaveValues(operand1, operand2) Then Return Convert.ToDouble(CDbl_(operand1) >= CDbl_(operand2)) Else Return 1
            Case "{" : If HaveValues(operand1, operand2) Then Return Convert.ToDouble(CDbl_(operand1) <= CDbl_(operand2)) Else Return 1
            Case "#" : If HaveValues(operand1, operand2) Then Return Convert.ToDouble(operand1.ToString <> operand2.ToString) Else Return 1
            Case Else : Return MyBase.calc_op(op, operand1, operand2)
        End Select
    End Function

    ''' <summary>
    ''' True only when both operands are non-null and render as non-empty strings.
    ''' </summary>
    Private Function HaveValues(val1 As Object, val2 As Object) As Boolean
        Return Not IsNothing(val1) AndAlso Not String.IsNullOrEmpty(val1.ToString()) AndAlso Not IsNothing(val2) AndAlso Not String.IsNullOrEmpty(val2.ToString())
    End Function

End Class
