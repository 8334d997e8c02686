' Stand-in for the ERP's SQL helper (RKbaseCommon.MSSqlHelper). The ERP talks to SQL Server; here every
' statement is turned into PostgreSQL by SqlRewrite and run through Npgsql. Connection and Transaction keep
' the SqlClient types that the callers declare: they are tokens that lead back to this helper, not open
' SQL Server connections. fillSchema is optional before the parameters, as callers of the ERP's helper omit it.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Npgsql

Namespace RKbaseCommon

    Public Class MSSqlHelper
        Implements IDisposable

        Private Shared ReadOnly Helpers As New Dictionary(Of SqlConnection, MSSqlHelper)
        Private Shared mGlobal As MSSqlHelper

        Public Shared Property RestrictGlobalSqlHelper As Boolean
        Public Shared Property Logging As Boolean

        Private ReadOnly mConnectionString As String
        Private mConn As NpgsqlConnection
        Private mTrans As NpgsqlTransaction
        Private ReadOnly mToken As New SqlConnection()

        Public Property SelectCommand As New SqlCommand()

        Public Sub New(ByVal connectionString As String)
            mConnectionString = connectionString
            SyncLock Helpers
                Helpers(mToken) = Me
            End SyncLock
        End Sub

        ''' <summary>The helper the host sets at start; by default one on Conn.ConnectionString.</summary>
        Public Shared Property GlobalMSSqlHelper As MSSqlHelper
            Get
                If mGlobal Is Nothing Then mGlobal = New MSSqlHelper(CommonRes.ConfigStr("Conn.ConnectionString", ""))
                Return mGlobal
            End Get
            Set(value As MSSqlHelper)
                mGlobal = value
            End Set
        End Property

        ''' <summary>The users' database: the same database here (schema appmgr).</summary>
        Public Shared ReadOnly Property UserDbGlobalMSSqlHelper As MSSqlHelper
            Get
                Return GlobalMSSqlHelper
            End Get
        End Property

        ''' <summary>A new helper on the global helper's database, with a connection of its own.</summary>
        Public Shared Function CreateInstance() As MSSqlHelper
            Return New MSSqlHelper(GlobalMSSqlHelper.mConnectionString)
        End Function

        ''' <summary>The helper that owns a connection token, or the global one.</summary>
        Public Shared Function FromConnection(ByVal conn As SqlConnection) As MSSqlHelper
            SyncLock Helpers
                If conn IsNot Nothing AndAlso Helpers.ContainsKey(conn) Then Return Helpers(conn)
            End SyncLock
            Return GlobalMSSqlHelper
        End Function

        Public ReadOnly Property Connection As SqlConnection
            Get
                Return mToken
            End Get
        End Property

        ''' <summary>SqlTransaction can't be made outside SqlClient: Nothing, the helper keeps its own.</summary>
        Public ReadOnly Property Transaction As SqlTransaction
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property InTransaction As Boolean
            Get
                Return mTrans IsNot Nothing
            End Get
        End Property

        Private Function Conn() As NpgsqlConnection
            If mConn Is Nothing Then
                mConn = New NpgsqlConnection(ToNpgsql(mConnectionString))
                mConn.Open()
            End If
            Return mConn
        End Function

        ''' <summary>Accepts an Npgsql connection string, or the SQL Server keywords the host's config uses.</summary>
        Private Shared Function ToNpgsql(ByVal cs As String) As String
            Dim b As New System.Data.Common.DbConnectionStringBuilder()
            b.ConnectionString = cs
            Dim names As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
                {"Data Source", "Host"}, {"Server", "Host"}, {"Initial Catalog", "Database"},
                {"User ID", "Username"}, {"UID", "Username"}, {"PWD", "Password"}}
            Dim res As New NpgsqlConnectionStringBuilder()
            For Each key As String In b.Keys
                Dim name = If(names.ContainsKey(key), names(key), key)
                If res.ContainsKey(name) Then res(name) = b(key)
            Next
            Return res.ConnectionString
        End Function

        ''' <summary>
        ''' The command for a statement and its @PARAMn values. A NULL value stands in the text as NULL: SQL Server
        ''' takes an untyped NULL parameter where nothing types it (@PARAM0 IS NULL OR ...), PostgreSQL does not.
        ''' </summary>
        Private Function NewCommand(ByVal sql As String, ByVal p() As Object) As NpgsqlCommand
            Dim text = SqlRewrite.ToPostgres(sql)
            Dim cmd As New NpgsqlCommand(text, Conn(), mTrans)
            If p IsNot Nothing Then
                For i = 0 To p.Length - 1
                    Dim v = ToDbValue(p(i))
                    If IsDBNull(v) Then
                        text = Regex.Replace(text, "@PARAM" & i & "\b", "NULL")
                    Else
                        cmd.Parameters.AddWithValue("PARAM" & i, v)
                    End If
                Next
            End If
            cmd.CommandText = text
            Return cmd
        End Function

        Private Shared Function ToDbValue(ByVal v As Object) As Object
            If v Is Nothing Then Return DBNull.Value
            If TypeOf v Is StringAsVarChar Then Return If(DirectCast(v, StringAsVarChar).Value, CObj(DBNull.Value))
            If TypeOf v Is [Enum] Then Return Convert.ToInt32(v)
            ' SQL Server takes a Boolean as a bit; bit columns are integer here (the few boolean ones take 1/0 too).
            If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
            If TypeOf v Is Char Then Return v.ToString()
            If TypeOf v Is UInteger OrElse TypeOf v Is UShort Then Return Convert.ToInt64(v)
            Return v
        End Function

        Public Function ExecuteScalar(ByVal sql As String, ByVal ParamArray p() As Object) As Object
            Using cmd = NewCommand(sql, p)
                ' As SqlCommand: Nothing when no row comes back, DBNull for a NULL value.
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Function ExecuteNonQuery(ByVal sql As String, ByVal ParamArray p() As Object) As Integer
            Using cmd = NewCommand(sql, p)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' Runs an SqlCommand built by the caller: its text and its named parameters. A stored procedure is a
        ''' function of that name here, given the input parameters by name; its OUTPUT parameters get the values
        ''' of the same-named columns of the row it returns.
        ''' </summary>
        Public Function ExecuteNonQuery(ByVal sqlCmd As SqlCommand) As Integer
            If sqlCmd.CommandType = CommandType.StoredProcedure Then
                Dim prms = sqlCmd.Parameters.Cast(Of SqlParameter).ToList()
                Dim inputs = prms.Where(Function(p) p.Direction = ParameterDirection.Input OrElse p.Direction = ParameterDirection.InputOutput).ToList()
                Dim row = LoadDataTable("SELECT * FROM " & sqlCmd.CommandText & "(" & String.Join(", ", inputs.Select(Function(p, i) p.ParameterName.TrimStart("@"c) & " => @PARAM" & i)) & ")",
                                        False, inputs.Select(Function(p) p.Value).ToArray()).Rows.Cast(Of DataRow).FirstOrDefault()
                For Each p In prms.Where(Function(x) x.Direction <> ParameterDirection.Input)
                    If row IsNot Nothing AndAlso row.Table.Columns.Contains(p.ParameterName.TrimStart("@"c)) Then p.Value = row(p.ParameterName.TrimStart("@"c))
                Next
                Return -1
            End If
            Using cmd As New NpgsqlCommand(SqlRewrite.ToPostgres(sqlCmd.CommandText), Conn(), mTrans)
                For Each prm As SqlParameter In sqlCmd.Parameters
                    cmd.Parameters.AddWithValue(prm.ParameterName.TrimStart("@"c), ToDbValue(prm.Value))
                Next
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function LoadDataTable(ByVal sql As String) As DataTable
            Return LoadDataTable(sql, False)
        End Function

        Public Function LoadDataTable(ByVal sql As String, <[Optional], DefaultParameterValue(False)> ByVal fillSchema As Boolean, ByVal ParamArray p() As Object) As DataTable
            Dim dt As New DataTable()
            FillDataTable(dt, sql, fillSchema, p)
            Return dt
        End Function

        ''' <summary>No cache here: every call reads the database.</summary>
        Public Function LoadDataTableFromCache(ByVal sql As String, ByVal timeout As Integer, ByVal ParamArray p() As Object) As DataTable
            Return LoadDataTable(sql, False, p)
        End Function

        Public Sub FillDataTable(ByVal dt As DataTable, ByVal sql As String, ByVal fillSchema As Boolean, ByVal ParamArray p() As Object)
            Using cmd = NewCommand(sql, p), da As New NpgsqlDataAdapter(cmd)
                If fillSchema Then da.MissingSchemaAction = MissingSchemaAction.AddWithKey
                ' SQL Server reports the columns of an outer-joined table as nullable, so neither their NOT NULL
                ' nor a key holding one of them binds the rows (PostgreSQL gives the base table's).
                Dim outerJoin = Regex.Matches(sql, "\b(LEFT|RIGHT|FULL)\s+(?:OUTER\s+)?JOIN\s+(?:\w+\.)?\[?(\w+)", RegexOptions.IgnoreCase).Cast(Of Match)().ToList()
                If fillSchema AndAlso outerJoin.Count > 0 Then
                    Dim all = outerJoin.Any(Function(m) Not m.Groups(1).Value.Equals("LEFT", StringComparison.OrdinalIgnoreCase))
                    da.FillSchema(dt, SchemaType.Source)
                    Using r = cmd.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                        For Each s As DataRow In r.GetSchemaTable().Rows
                            Dim c = dt.Columns(CStr(s("ColumnName")))
                            If c Is Nothing OrElse Not (all OrElse outerJoin.Any(Function(m) m.Groups(2).Value.Equals(CStr(If(TypeOf s("BaseTableName") Is String, s("BaseTableName"), "")), StringComparison.OrdinalIgnoreCase))) Then Continue For
                            If dt.PrimaryKey.Contains(c) Then dt.PrimaryKey = Nothing
                            For Each u In dt.Constraints.OfType(Of UniqueConstraint)().Where(Function(x) x.Columns.Contains(c)).ToList()
                                dt.Constraints.Remove(u)
                            Next
                            c.AllowDBNull = True
                        Next
                    End Using
                    da.MissingSchemaAction = MissingSchemaAction.Add
                End If
                da.Fill(dt)
            End Using
            dt.ExtendedProperties("SelectSql") = sql
            NameColumnsAsWritten(dt, sql)
        End Sub

        Public Sub FillDataSet(ByVal ds As DataSet, ByVal sql As String, ByVal fillSchema As Boolean, ByVal ParamArray p() As Object)
            Using cmd = NewCommand(sql, p), da As New NpgsqlDataAdapter(cmd)
                If fillSchema Then da.MissingSchemaAction = MissingSchemaAction.AddWithKey
                da.Fill(ds)
            End Using
            For Each dt As DataTable In ds.Tables
                NameColumnsAsWritten(dt, sql)
            Next
        End Sub

        Public Sub FillSchema(ByVal dt As DataTable, ByVal sql As String, Optional ByVal withKey As Boolean = True)
            Using cmd = NewCommand(sql, Nothing), da As New NpgsqlDataAdapter(cmd)
                da.FillSchema(dt, SchemaType.Source)
            End Using
            dt.ExtendedProperties("SelectSql") = sql
            NameColumnsAsWritten(dt, sql)
        End Sub

        ''' <summary>
        ''' PostgreSQL folds unquoted names to lower case; a column whose name is written in the SQL (or is a
        ''' column of the table read) gets that spelling back, as SQL Server would return it.
        ''' </summary>
        Private Sub NameColumnsAsWritten(ByVal dt As DataTable, ByVal sql As String)
            ' New rows number their identity columns below zero, so the keys the database gives back on
            ' Update never meet a key another new row holds.
            For Each c As DataColumn In dt.Columns
                If c.AutoIncrement Then c.AutoIncrementSeed = -1 : c.AutoIncrementStep = -1
            Next
            Dim spelled As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each m As Match In Regex.Matches(sql, "[A-Za-z_][A-Za-z0-9_]*")
                If Not spelled.ContainsKey(m.Value) AndAlso m.Value <> m.Value.ToLowerInvariant() Then spelled(m.Value) = m.Value
            Next
            For Each c As DataColumn In dt.Columns
                If spelled.ContainsKey(c.ColumnName) AndAlso c.ColumnName = c.ColumnName.ToLowerInvariant() AndAlso
                   Not dt.Columns.Cast(Of DataColumn).Any(Function(o) o IsNot c AndAlso o.ColumnName = spelled(c.ColumnName)) Then
                    c.ColumnName = spelled(c.ColumnName)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes the changed rows of a table read by a SELECT from one table back to that table. Hidden
        ''' columns and columns the table lacks are skipped; an inserted row leaves the identity columns to
        ''' the database and gets their values back.
        ''' </summary>
        Public Function Update(ByVal dt As DataTable) As Integer
            Dim table = TableOf(dt)
            Dim cols = TableColumns(table)
            Dim keys = If(dt.PrimaryKey.Length > 0, dt.PrimaryKey.Select(Function(c) c.ColumnName).ToList(), KeyColumns(table))
            Dim usable = dt.Columns.Cast(Of DataColumn).Where(Function(c) c.ColumnMapping <> MappingType.Hidden AndAlso cols.ContainsKey(c.ColumnName)).ToList()
            Dim count = 0
            For Each row As DataRow In dt.Rows.Cast(Of DataRow).ToList()
                Dim prms As New List(Of Object)
                Dim arg = Function(v As Object) As String
                              prms.Add(v)
                              Return "@PARAM" & (prms.Count - 1)
                          End Function
                Dim keyWhere = Function(version As DataRowVersion) String.Join(" AND ", keys.Select(Function(k) k & "=" & arg(row(k, version))))
                Select Case row.RowState
                    Case DataRowState.Added
                        Dim given = usable.Where(Function(c) Not row.IsNull(c) AndAlso Not cols(c.ColumnName)).ToList()
                        Dim sql = If(given.Count = 0, "INSERT INTO " & table & " DEFAULT VALUES RETURNING *",
                            "INSERT INTO " & table & " (" & String.Join(",", given.Select(Function(c) c.ColumnName)) & ") VALUES (" &
                            String.Join(",", given.Select(Function(c) arg(row(c)))) & ") RETURNING *")
                        Dim back = LoadDataTable(sql, False, prms.ToArray())
                        For Each c As DataColumn In back.Columns
                            If dt.Columns.Contains(c.ColumnName) AndAlso (cols(c.ColumnName) OrElse row.IsNull(c.ColumnName)) Then
                                Dim target = dt.Columns(c.ColumnName)
                                Dim wasReadOnly = target.ReadOnly
                                target.ReadOnly = False
                                row(target) = back.Rows(0)(c)
                                target.ReadOnly = wasReadOnly
                            End If
                        Next
                    Case DataRowState.Modified
                        Dim sets = String.Join(",", usable.Where(Function(c) Not keys.Contains(c.ColumnName, StringComparer.OrdinalIgnoreCase) AndAlso Not cols(c.ColumnName)).Select(Function(c) c.ColumnName & "=" & arg(row(c))))
                        If sets <> "" Then ExecuteNonQuery("UPDATE " & table & " SET " & sets & " WHERE " & keyWhere(DataRowVersion.Original), prms.ToArray())
                    Case DataRowState.Deleted
                        ExecuteNonQuery("DELETE FROM " & table & " WHERE " & keyWhere(DataRowVersion.Original), prms.ToArray())
                    Case Else
                        Continue For
                End Select
                count += 1
            Next
            dt.AcceptChanges()
            Return count
        End Function

        Private Shared Function TableOf(ByVal dt As DataTable) As String
            Dim sql = CStr(If(dt.ExtendedProperties("SelectSql"), ""))
            Dim m = Regex.Match(sql, "\bFROM\s+([\w\.\[\]]+)", RegexOptions.IgnoreCase)
            If m.Success Then Return m.Groups(1).Value.Replace("[", "").Replace("]", "")
            Return dt.TableName
        End Function

        ''' <summary>The columns of a table, each with whether the database gives its value (identity).</summary>
        Private Function TableColumns(ByVal table As String) As Dictionary(Of String, Boolean)
            Dim parts = table.Split("."c)
            Dim dt = LoadDataTable("SELECT column_name, is_identity='YES' OR coalesce(column_default,'') LIKE 'nextval%' FROM information_schema.columns " &
                                   "WHERE table_name=lower(@PARAM0) AND (@PARAM1='' OR table_schema=lower(@PARAM1))",
                                   False, parts.Last(), If(parts.Length > 1, parts(0), ""))
            Dim res As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
            For Each r As DataRow In dt.Rows
                res(CStr(r(0))) = CBool(r(1))
            Next
            Return res
        End Function

        ''' <summary>The primary key's columns; without one, the identity columns.</summary>
        Private Function KeyColumns(ByVal table As String) As List(Of String)
            Dim dt = LoadDataTable("SELECT a.attname FROM pg_index i JOIN pg_attribute a ON a.attrelid=i.indrelid AND a.attnum=ANY(i.indkey) WHERE i.indisprimary AND i.indrelid=lower(@PARAM0)::regclass", False, table)
            If dt.Rows.Count = 0 Then dt = LoadDataTable("SELECT attname FROM pg_attribute WHERE attrelid=lower(@PARAM0)::regclass AND attidentity<>''", False, table)
            Return dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToList()
        End Function

        ''' <summary>Adds a parameter to a command the caller builds (SelectCommand).</summary>
        Public Function AddParameter(ByVal cmd As SqlCommand, ByVal name As String, ByVal type As SqlDbType, ByVal size As Integer,
                                     ByVal direction As ParameterDirection, ByVal value As Object) As SqlParameter
            Dim prm = New SqlParameter(name, type)
            If size > 0 Then prm.Size = size
            prm.Direction = direction
            prm.Value = If(value, DBNull.Value)
            cmd.Parameters.Add(prm)
            Return prm
        End Function

        ''' <summary>Starts the helper's transaction; gives the Transaction token back.</summary>
        Public Function BeginTransaction() As SqlTransaction
            If mTrans Is Nothing Then mTrans = Conn().BeginTransaction()
            Return Transaction
        End Function

        Public Sub CommitTransaction()
            If mTrans IsNot Nothing Then mTrans.Commit()
            mTrans = Nothing
        End Sub

        Public Sub RollbackTransaction()
            If mTrans IsNot Nothing Then mTrans.Rollback()
            mTrans = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If mTrans IsNot Nothing Then RollbackTransaction()
            If mConn IsNot Nothing Then mConn.Dispose()
            mConn = Nothing
            SyncLock Helpers
                Helpers.Remove(mToken)
            End SyncLock
        End Sub
    End Class

End Namespace
