' Stand-in for the ERP's document manager (RKbaseCommon.RKbaseDSManager). The ERP keeps each form's tables in
' its metadata; here they are rows of the table FormTables (Module, Form, Ord, TableName, SelectSql): the
' first table is the document's header, each SelectSql reads its rows for the document ID @PARAM0. A table
' whose SelectSql reads no table (VIEW) holds the form's own fields and is not saved.
Imports System.Data.SqlClient

Namespace RKbaseCommon

    Public Class RKbaseDSManager

        Public Delegate Sub CountersEventHandler(ByVal sender As Object, ByVal ds As RKbaseDataSet)
        ''' <summary>Raised before a new document is saved, so the caller can number it.</summary>
        Public Event CountersGetting As CountersEventHandler

        Private ReadOnly mHelper As MSSqlHelper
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
            mTables = mHelper.LoadDataTable("SELECT TableName, SelectSql FROM FormTables WHERE Module=@PARAM0 AND Form=@PARAM1 ORDER BY Ord", False, moduleName, formName)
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
            DS.AcceptChanges()
            Return DS.Tables(0).Rows.Count > 0
        End Function

        ''' <summary>Starts a new document: empty tables with one new header row (and one VIEW row).</summary>
        Public Function AddNew(Optional ByVal withDefaults As Boolean = True) As Boolean
            LoadRecord(DBNull.Value)
            RecordID = Nothing
            DS.Tables(0).Rows.Add(DS.Tables(0).NewRow())
            Return True
        End Function

        Private Shared Function IsView(ByVal t As DataRow) As Boolean
            Return Not CStr(t("SelectSql")).ToUpperInvariant().Contains(" FROM ")
        End Function

        ''' <summary>Writes every changed table of the form back to the database.</summary>
        Public Function Save() As Boolean
            If RecordID Is Nothing Then RaiseEvent CountersGetting(Me, DS)
            For Each t As DataRow In mTables.Rows
                If Not IsView(t) Then mHelper.Update(DS.Tables(CStr(t("TableName"))))
            Next
            Return True
        End Function

        Public Function Clone() As RKbaseDSManager
            Dim res As New RKbaseDSManager(mHelper)
            res.Init(ModuleName, FormName, DS.ThisViewCalcs)
            Return res
        End Function

    End Class

End Namespace
