' Stand-in for the ERP's document dataset (RKbaseCommon.RKbaseDataSet): a DataSet with safe field access.
Namespace RKbaseCommon

    Public Class RKbaseDataSet
        Inherits DataSet

        ''' <summary>The helper the document is read and saved through.</summary>
        Public Property LocalSqlHelper As MSSqlHelper = MSSqlHelper.GlobalMSSqlHelper
        ''' <summary>The calculations object handed to the manager's Init.</summary>
        Public Property ThisViewCalcs As Object
        Public Property ParentPageMgt As Object
        Public Property ChangeDescription As String = ""
        Public Property Tag As Object

        ''' <summary>
        ''' A field of a row of a table; DBNull when the table, column or row is missing. A NULL field is Nothing: the
        ''' callers test fields with "&lt;&gt; Nothing" and take them as numbers and texts.
        ''' </summary>
        Public Function SafeGet(ByVal table As String, ByVal column As String, Optional ByVal row As Integer = 0) As Object
            If Not Tables.Contains(table) Then Return DBNull.Value
            Dim t = Tables(table)
            If Not t.Columns.Contains(column) OrElse row < 0 OrElse row >= t.Rows.Count Then Return DBNull.Value
            Return SafeGet(column, t.Rows(row))
        End Function

        ''' <summary>A field of a row; DBNull when the row lacks the column, Nothing when the field is NULL.</summary>
        Public Function SafeGet(ByVal column As String, ByVal row As DataRow) As Object
            If row Is Nothing OrElse Not row.Table.Columns.Contains(column) OrElse row.RowState = DataRowState.Deleted Then Return DBNull.Value
            Dim v = row(column)
            Return If(IsDBNull(v), Nothing, v)
        End Function

        ''' <summary>Like SafeGet, with Nothing in place of DBNull.</summary>
        Public Function SafeGet2(ByVal table As String, ByVal column As String, Optional ByVal row As Integer = 0) As Object
            Dim v = SafeGet(table, column, row)
            Return If(IsDBNull(v), Nothing, v)
        End Function

        ''' <summary>The calculations object of the document (the one handed to the manager's Init).</summary>
        Public ReadOnly Property CommonCalcs As Object
            Get
                Return ThisViewCalcs
            End Get
        End Property

        ''' <summary>Sets a field of a row of a table; Nothing is written as DBNull. False when it can't be set.</summary>
        Public Function SafeSet(ByVal value As Object, ByVal table As String, ByVal column As String, Optional ByVal row As Integer = 0) As Boolean
            If Not Tables.Contains(table) OrElse row < 0 OrElse row >= Tables(table).Rows.Count Then Return False
            Return SafeSet(value, column, Tables(table).Rows(row))
        End Function

        Public Function SafeSet(ByVal value As Object, ByVal column As String, ByVal row As DataRow) As Boolean
            If row Is Nothing OrElse Not row.Table.Columns.Contains(column) Then Return False
            If value Is Nothing OrElse (TypeOf value Is Date AndAlso CDate(value) = Date.MinValue) Then value = DBNull.Value
            row(column) = value
            Return True
        End Function

    End Class

End Namespace
