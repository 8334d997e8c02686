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

        ''' <summary>A field of a row of a table; Nothing when it is NULL or the table, column or row is missing (callers compare it with = Nothing).</summary>
        Public Function SafeGet(ByVal table As String, ByVal column As String, Optional ByVal row As Integer = 0) As Object
            If Not Tables.Contains(table) Then Return Nothing
            Dim t = Tables(table)
            If Not t.Columns.Contains(column) OrElse row < 0 OrElse row >= t.Rows.Count Then Return Nothing
            If t.Rows(row).RowState = DataRowState.Deleted Then Return Nothing
            Return SafeGet(column, t.Rows(row))
        End Function

        ''' <summary>A field of a row; Nothing when it is NULL or the row lacks the column.</summary>
        Public Function SafeGet(ByVal column As String, ByVal row As DataRow) As Object
            If row Is Nothing OrElse Not row.Table.Columns.Contains(column) OrElse row.RowState = DataRowState.Deleted Then Return Nothing
            Dim v = row(column)
            Return If(IsDBNull(v), Nothing, v)
        End Function

        ''' <summary>Like SafeGet.</summary>
        Public Function SafeGet2(ByVal table As String, ByVal column As String, Optional ByVal row As Integer = 0) As Object
            Return SafeGet(table, column, row)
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
