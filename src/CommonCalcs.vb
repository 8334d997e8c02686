Imports RKbaseCommon
Imports RKbaseCommon.CommonRes

''' <summary>
''' None of these members changes the dataset or row passed in.
''' </summary>
Public Class CommonCalcs
    Implements ICalculations

    Public Sub DoCalculation(ByRef ds As RKbaseDataSet, ByVal FieldName As String, ByVal TableName As String, Optional ByRef dr As DataRow = Nothing) Implements ICalculations.DoCalculation
        Try

        Catch ex As Exception
            ' Failures are shown in a message box with the table and field name and are not
            ' rethrown, so callers never receive an exception from this method.
            MsgBox(ex.Message & vbCrLf & TableName & "; " & FieldName,, "DoCalculation")
        End Try
    End Sub

    Public Sub CalculateIndependentFields(ByVal TableName As String, ByRef ds As RKbaseDataSet, ByRef dr As DataRow) Implements ICalculations.CalculateIndependentFields

    End Sub

    Public Sub ReCalculateAll(ByVal TableName As String, ByRef ds As RKbaseDataSet, Optional dr As DataRow = Nothing) Implements ICalculations.ReCalculateAll

    End Sub

    Public Sub CallDE(ByRef ds As RKbaseDataSet, ByVal FieldName As String, ByVal TableName As String, Optional ByRef dr As DataRow = Nothing) Implements ICalculations.CallDE

    End Sub

    Public Sub AfterReport_MyReport(ByVal colFilters As Collection, ByVal Conn As SqlClient.SqlConnection) Implements ICalculations.AfterReport_MyReport
    End Sub

End Class
