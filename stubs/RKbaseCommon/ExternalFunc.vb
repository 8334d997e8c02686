' Stand-in for the ERP's helper functions (RKbaseCommon.ExternalFunc).
Namespace RKbaseCommon

    Public Module ExternalFunc

        ''' <summary>Rounds half away from zero, as the ERP's reports do.</summary>
        Public Function afRound(ByVal value As Object, Optional ByVal digits As Integer = 0) As Double
            Return Math.Round(CommonRes.GetDbl(value), digits, MidpointRounding.AwayFromZero)
        End Function

        Public Function afABS(ByVal value As Object) As Double
            Return Math.Abs(CommonRes.GetDbl(value))
        End Function

        Public Function afValue(ByVal value As Object) As Double
            Return CommonRes.GetDbl(value)
        End Function

        Public Function afLeft(ByVal s As Object, ByVal n As Integer) As String
            Dim str = CommonRes.GetStr(s)
            Return If(str.Length <= n, str, str.Substring(0, n))
        End Function

        ''' <summary>The empty value of a text field.</summary>
        Public Const sNull As String = ""

        ''' <summary>
        ''' Reads fields of the row of a table whose key field has the key value. One field gives its value,
        ''' several (comma-separated) give the DataRow. False when no row is found.
        ''' </summary>
        Public Function afFileLookUp(ByVal table As String, ByRef result As Object, ByVal fields As String, ByVal keyField As String, ByVal keyValue As Object) As Boolean
            Dim dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(String.Format("SELECT {0} FROM {1} WHERE {2}=@PARAM0", fields, table, keyField), False, keyValue)
            If dt.Rows.Count = 0 Then Return False
            result = If(dt.Columns.Count = 1, dt.Rows(0)(0), dt.Rows(0))
            Return True
        End Function

    End Module

End Namespace
