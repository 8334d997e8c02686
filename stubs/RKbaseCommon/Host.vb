' Stand-in for the ERP's smaller host types (RKbaseCommon): the calculations interface a document form calls,
' the host's resource strings.
Imports System.Data.SqlClient

Namespace RKbaseCommon

    ''' <summary>What a document form calls when a field changes or a report has run.</summary>
    Public Interface ICalculations
        Sub DoCalculation(ByRef ds As RKbaseDataSet, ByVal FieldName As String, ByVal TableName As String, Optional ByRef dr As DataRow = Nothing)
        Sub CalculateIndependentFields(ByVal TableName As String, ByRef ds As RKbaseDataSet, ByRef dr As DataRow)
        Sub ReCalculateAll(ByVal TableName As String, ByRef ds As RKbaseDataSet, Optional ByVal dr As DataRow = Nothing)
        Sub CallDE(ByRef ds As RKbaseDataSet, ByVal FieldName As String, ByVal TableName As String, Optional ByRef dr As DataRow = Nothing)
        Sub AfterReport_MyReport(ByVal colFilters As Collection, ByVal Conn As SqlConnection)
    End Interface

    ''' <summary>What the host's warnings indicator calls: the count of new warnings, and the window showing them.</summary>
    Public Interface IWarningMgr
        Event StatusChanged As Action(Of Integer)
        Sub ShowUI()
    End Interface

    ''' <summary>The host's texts, by key: the table HostStrings (Name, Value); the key itself when missing.</summary>
    Public Class CommonResManager
        Public Shared Function GetString(ByVal key As String) As String
            Dim v = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT Value FROM HostStrings WHERE Name=@PARAM0", key))
            Return If(v = "", key, v)
        End Function
    End Class

End Namespace
