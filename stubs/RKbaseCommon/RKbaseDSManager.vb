' Stand-in for the ERP's document manager (RKbaseCommon.RKbaseDSManager). The ERP keeps each form's tables in
' its metadata; here they are rows of the table FormTables (Module, Form, Ord, TableName, SelectSql, KeyField,
' CounterField): the first table is the document's header, each SelectSql reads its rows for the document ID
' @PARAM0. KeyField is the column holding the document ID (the header's gets a new ID from the table counter
' on AddNew; the other tables' get the header's on Save); CounterField is a number the document gets on its
' first Save. A table whose SelectSql reads no table (VIEW) holds the form's own fields and is not saved.
' ParentTable/ParentKey relate a table's rows to the form's table they belong to (the relation
' <ParentTable>To<TableName>, on the column ParentKey of both); such a table's own key (its CounterField) is
' numbered on Save for each new row: the parent's key, "-", and the next free two-digit number.
Imports System.Data.SqlClient

Namespace RKbaseCommon

    Public Class RKbaseDSManager

        Public Delegate Sub CountersEventHandler(ByVal sender As Object, ByVal e As CountersEventArgs)
        ''' <summary>Raised for each numbered table of a new document before it is saved, so the caller can number it.</summary>
        Public Event CountersGetting As CountersEventHandler

        ''' <summary>The connection the manager works on (the token of an MSSqlHelper).</summary>
        Public Property Conn As SqlConnection
            Get
                Return mHelper.Connection
            End Get
            Set(value As SqlConnection)
                mHelper = MSSqlHelper.FromConnection(value)
                DS.LocalSqlHelper = mHelper
            End Set
        End Property

        Public Property Trans As SqlTransaction

        Private mHelper As MSSqlHelper
        Private mTables As DataTable
        Public Property DS As RKbaseDataSet
        Public Property ModuleName As String
        Public Property FormName As String
        Public Property RecordID As Object

        Public Sub New()
            Me.New(MSSqlHelper.GlobalMSSqlHelper)
        End Sub

        Public Sub New(ByVal conn As SqlConnection, ByVal trans As SqlTransaction)
            Me.New(MSSqlHelper.FromConnection(conn))
        End Sub

        Public Sub New(ByVal helper As MSSqlHelper)
            mHelper = helper
            DS = New RKbaseDataSet With {.LocalSqlHelper = helper}
        End Sub

        Public Sub Init(Optional ByVal moduleName As String = "", Optional ByVal formName As String = "", Optional ByVal calcs As Object = Nothing)
            Me.ModuleName = moduleName
            Me.FormName = formName
            DS.ThisViewCalcs = calcs
            mTables = mHelper.LoadDataTable("SELECT TableName, SelectSql, KeyField, CounterField, ParentTable, ParentKey FROM FormTables WHERE Module=@PARAM0 AND Form=@PARAM1 ORDER BY Ord", False, moduleName, formName)
            If mTables.Rows.Count = 0 Then Throw New InvalidOperationException("No tables are defined for the form " & moduleName & "." & formName)
        End Sub

        ''' <summary>Reads every table of the form for the document ID (no rows for 0, only the layout).</summary>
        Public Function LoadRecord(ByVal id As Object, Optional ByVal firstLoad As Boolean = False) As Boolean
            RecordID = id
            DS.Clear()
            For Each t As DataRow In mTables.Rows
                Dim name = CStr(t("TableName"))
                Dim dt = If(DS.Tables.Contains(name), DS.Tables(name), DS.Tables.Add(name))
                mHelper.FillDataTable(dt, CStr(t("SelectSql")), True, id)
                If IsView(t) AndAlso dt.Rows.Count = 0 Then dt.Rows.Add(dt.NewRow())
            Next
            For Each t As DataRow In mTables.Rows
                If IsNumberedChild(t) Then Relate(t)
            Next
            DS.AcceptChanges()
            Return DS.Tables(0).Rows.Count > 0
        End Function

        ''' <summary>Starts a new document: empty tables with one new header row (and one VIEW row).</summary>
        Public Function AddNew(Optional ByVal withDefaults As Boolean = True) As Boolean
            LoadRecord(DBNull.Value)
            RecordID = Nothing
            Dim head = DS.Tables(0).NewRow()
            Dim key = CommonRes.GetStr(mTables.Rows(0)("KeyField"))
            If key <> "" AndAlso head.Table.Columns.Contains(key) AndAlso Not head.Table.Columns(key).AutoIncrement Then
                head(key) = CommonRes.GetTableCounter(head.Table.TableName, mHelper.Connection, Nothing)
            End If
            ' The form's defaults: the header table's column defaults (an invoice is of type 'I' until told otherwise).
            If withDefaults Then
                For Each c As DataRow In mHelper.LoadDataTable("SELECT column_name, column_default FROM information_schema.columns WHERE table_name = lower(@PARAM0) AND table_schema = ANY (current_schemas(false)) AND column_default IS NOT NULL AND column_default NOT LIKE 'nextval(%'", False, head.Table.TableName).Rows
                    If head.Table.Columns.Contains(CStr(c(0))) AndAlso head.IsNull(CStr(c(0))) Then head(CStr(c(0))) = mHelper.ExecuteScalar("SELECT " & CStr(c(1)))
                Next
            End If
            DS.Tables(0).Rows.Add(head)
            Return True
        End Function

        Private Shared Function IsNumberedChild(ByVal t As DataRow) As Boolean
            Return CommonRes.GetStr(t("ParentTable")) <> ""
        End Function

        ''' <summary>The relation to the parent table; the own key is left empty on new rows until Save numbers it.</summary>
        Private Sub Relate(ByVal t As DataRow)
            Dim child = DS.Tables(CStr(t("TableName"))), parent = DS.Tables(CStr(t("ParentTable"))), key = CStr(t("ParentKey"))
            Dim name = parent.TableName & "To" & child.TableName
            If Not DS.Relations.Contains(name) Then DS.Relations.Add(name, parent.Columns(key), child.Columns(key), False)
            Dim own = CommonRes.GetStr(t("CounterField"))
            If own = "" OrElse Not child.Columns.Contains(own) Then Return
            If child.PrimaryKey.Contains(child.Columns(own)) Then child.PrimaryKey = New DataColumn() {}
            child.Columns(own).AllowDBNull = True
        End Sub

        ''' <summary>Numbers the new rows of a related table: parent key, "-", the next two-digit number not yet taken.</summary>
        Private Sub NumberChildRows(ByVal t As DataRow, ByVal dt As DataTable)
            Dim own = CommonRes.GetStr(t("CounterField")), key = CStr(t("ParentKey"))
            If own = "" OrElse Not dt.Columns.Contains(own) Then Return
            For Each r As DataRow In dt.Rows
                If r.RowState <> DataRowState.Added OrElse Not r.IsNull(own) Then Continue For
                Dim n = 0, id As String
                Do
                    n += 1
                    id = CommonRes.GetStr(r(key)) & "-" & n.ToString("00")
                Loop While dt.Select(own & "='" & id.Replace("'", "''") & "'").Length > 0 OrElse
                    CommonRes.GetInt(mHelper.ExecuteScalar("SELECT COUNT(*) FROM " & dt.TableName & " WHERE " & own & "=@PARAM0", id)) > 0
                r(own) = id
            Next
        End Sub

        Private Shared Function IsView(ByVal t As DataRow) As Boolean
            Return Not CStr(t("SelectSql")).ToUpperInvariant().Contains(" FROM ")
        End Function

        ''' <summary>Writes every changed table of the form back to the database.</summary>
        Public Function Save() As Boolean
            If RecordID Is Nothing Then Number()
            Dim headKey = CommonRes.GetStr(mTables.Rows(0)("KeyField"))
            For Each t As DataRow In mTables.Rows
                If IsView(t) Then Continue For
                Dim dt = DS.Tables(CStr(t("TableName")))
                Dim key = CommonRes.GetStr(t("KeyField"))
                If dt IsNot DS.Tables(0) AndAlso key <> "" AndAlso dt.Columns.Contains(key) Then
                    For Each r As DataRow In dt.Rows
                        If r.RowState <> DataRowState.Deleted AndAlso r.IsNull(key) Then r(key) = DS.Tables(0).Rows(0)(headKey)
                    Next
                End If
                If IsNumberedChild(t) Then NumberChildRows(t, dt)
                mHelper.Update(dt)
            Next
            If headKey <> "" Then RecordID = DS.Tables(0).Rows(0)(headKey)
            ' A look-up still empty (no KeyField, such as the partner of a new document) is read for the saved document.
            For Each t As DataRow In mTables.Rows
                Dim dt = DS.Tables(CStr(t("TableName")))
                If IsView(t) OrElse dt Is DS.Tables(0) OrElse CommonRes.GetStr(t("KeyField")) <> "" OrElse dt.Rows.Count > 0 OrElse RecordID Is Nothing Then Continue For
                mHelper.FillDataTable(dt, CStr(t("SelectSql")), True, RecordID)
                dt.AcceptChanges()
            Next
            Return True
        End Function

        Public Function Clone() As RKbaseDSManager
            Dim res As New RKbaseDSManager(mHelper)
            res.Init(ModuleName, FormName, DS.ThisViewCalcs)
            Return res
        End Function

        ''' <summary>
        ''' Numbers a new document: each table whose CounterField is empty asks the CountersGetting
        ''' handler; what the handler doesn't give comes from the table's counter.
        ''' </summary>
        Private Sub Number()
            For Each t As DataRow In mTables.Rows
                Dim field = CommonRes.GetStr(t("CounterField"))
                Dim dt = DS.Tables(CStr(t("TableName")))
                If field = "" OrElse IsNumberedChild(t) OrElse dt.Rows.Count = 0 OrElse Not dt.Columns.Contains(field) OrElse Not dt.Rows(0).IsNull(field) Then Continue For
                Dim e As New CountersEventArgs With {.TableName = dt.TableName}
                RaiseEvent CountersGetting(Me, e)
                If e.Handled Then
                    For Each c As CommonRes.DBCounter In e.Counters
                        If dt.Columns.Contains(c.CounterName) Then dt.Rows(0)(c.CounterName) = c.CounterVal
                    Next
                End If
                If dt.Rows(0).IsNull(field) Then dt.Rows(0)(field) = CommonRes.GetTableCounter(dt.TableName & "." & field, mHelper.Connection, Nothing)
            Next
        End Sub

    End Class

    Public Class CountersEventArgs
        Inherits EventArgs
        Public Property TableName As String
        Public Property Handled As Boolean
        ''' <summary>The DBCounter values the handler gives, keyed by counter name.</summary>
        Public Property Counters As New Collection()
    End Class

End Namespace
