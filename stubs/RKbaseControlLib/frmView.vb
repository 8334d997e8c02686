' Stand-in for the ERP's document view form (RKbaseControlLib.frmView): it opens a form's document through
' RKbaseCommon.RKbaseDSManager (ModuleName, ViewName; the tables that FormTables lists) and shows each of its
' tables in a grid on a tab; Save writes the changes back. ItemProperties are the view's start-up settings:
' InputKeyVal is the ID of the document to open (none: a new document).
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Drawing

Namespace RKbaseControlLib

    Public Class frmView
        Inherits Form

        Private ReadOnly mTabs As New TabControl With {.Dock = DockStyle.Fill}
        Private ReadOnly mSave As New Button With {.Text = "Save", .Dock = DockStyle.Bottom}
        Private mManager As RKbaseCommon.RKbaseDSManager

        Public Property ViewName As String
        Public Property ModuleName As String
        Public Property Connection As SqlConnection
        Public ReadOnly Property ItemProperties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Sub New()
            Size = New Size(900, 600)
            Controls.Add(mTabs)
            Controls.Add(mSave)
            AddHandler mSave.Click, Sub() SaveDocument()
        End Sub

        Public Sub New(ByVal viewName As String, ByVal moduleName As String)
            Me.New()
            Me.ViewName = viewName
            Me.ModuleName = moduleName
        End Sub

        ''' <summary>The document's tables (after Execute).</summary>
        Public ReadOnly Property DS As RKbaseCommon.RKbaseDataSet
            Get
                Return If(mManager Is Nothing, Nothing, mManager.DS)
            End Get
        End Property

        ''' <summary>Opens the document (InputKeyVal, else a new one) and shows the form.</summary>
        Public Sub Execute()
            mManager = If(Connection Is Nothing, New RKbaseCommon.RKbaseDSManager(), New RKbaseCommon.RKbaseDSManager(Connection, Nothing))
            mManager.Init(ModuleName, ViewName)
            Dim key As Object = Nothing
            If ItemProperties.TryGetValue("InputKeyVal", key) AndAlso RKbaseCommon.CommonRes.GetStr(key) <> "" Then
                mManager.LoadRecord(key)
            Else
                mManager.AddNew()
            End If
            Text = If(String.IsNullOrEmpty(ModuleName), ViewName, ModuleName & " - " & ViewName)
            mTabs.TabPages.Clear()
            For Each table As DataTable In mManager.DS.Tables
                Dim page As New TabPage(table.TableName)
                page.Controls.Add(New DataGridView With {.Dock = DockStyle.Fill, .DataSource = table})
                mTabs.TabPages.Add(page)
            Next
            Show()
        End Sub

        Private Sub SaveDocument()
            Try
                Validate()
                For Each table As DataTable In mManager.DS.Tables
                    BindingContext(table).EndCurrentEdit()
                Next
                mManager.Save()
            Catch ex As Exception
                RKbaseCommon.ErrHandler.ShowErr(ex, "")
            End Try
        End Sub


        ''' <summary>
        ''' Opens a module's view on the document whose keyField ("Table.Column") is keyValue: the column is the
        ''' view's document ID (the KeyField of its first table in FormTables), or the document's ID is looked up
        ''' in that table. modal waits until the form is closed; selectedTab is the tab shown first.
        ''' </summary>
        Public Shared Function OpenView(ByVal viewName As String, ByVal moduleName As String, ByVal keyField As String, ByVal keyValue As Object,
                                        Optional ByVal modal As Boolean = False, Optional ByVal selectedTab As Integer = 0,
                                        Optional ByVal state As FormWindowState = FormWindowState.Normal) As frmView
            Dim helper = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper
            Dim head = helper.LoadDataTable("SELECT KeyField FROM FormTables WHERE Module=@PARAM0 AND Form=@PARAM1 ORDER BY Ord", False, moduleName, viewName)
            If head.Rows.Count = 0 Then Throw New InvalidOperationException("No tables are defined for the form " & moduleName & "." & viewName)
            Dim idField = RKbaseCommon.CommonRes.GetStr(head.Rows(0)("KeyField"))
            Dim parts = keyField.Split("."c)
            Dim column = parts(parts.Length - 1)
            Dim id As Object = keyValue
            If parts.Length > 1 AndAlso Not String.Equals(column, idField, StringComparison.OrdinalIgnoreCase) Then
                id = helper.ExecuteScalar(String.Format("SELECT [{0}] FROM [{1}] WHERE [{2}]=@PARAM0", idField, parts(0), column), keyValue)
                If id Is Nothing OrElse IsDBNull(id) Then Throw New InvalidOperationException(String.Format("No {0} = {1}", keyField, keyValue))
            End If
            Dim f As New frmView(viewName, moduleName)
            f.ItemProperties("InputKeyVal") = id
            f.WindowState = state
            f.Execute()
            If selectedTab > 0 AndAlso selectedTab < f.mTabs.TabPages.Count Then f.mTabs.SelectedIndex = selectedTab
            If modal Then
                f.Hide()
                f.ShowDialog()
            End If
            Return f
        End Function

        ''' <summary>
        ''' Opens a module's view on a new document whose fields get the values given, keyed by "Table.Column"
        ''' (keyField among them: the field that ties the new document to its source).
        ''' </summary>
        Public Shared Function OpenViewAsNew(ByVal viewName As String, ByVal moduleName As String, ByVal keyField As String,
                                             ByVal values As RKbaseCommon.CommonRes.RKbaseDictionary) As frmView
            Dim f As New frmView(viewName, moduleName)
            f.Execute()
            If values IsNot Nothing Then
                For Each key As Object In values.Dictionary.Keys
                    Dim parts = CStr(key).Split("."c)
                    Dim table = If(parts.Length > 1, f.DS.Tables(parts(0)), f.DS.Tables(0))
                    Dim column = parts(parts.Length - 1)
                    If table Is Nothing OrElse Not table.Columns.Contains(column) Then Throw New InvalidOperationException(String.Format("The view {0} has no field {1}", viewName, key))
                    If table.Rows.Count = 0 Then table.Rows.Add(table.NewRow())
                    table.Rows(0)(column) = If(values(key), DBNull.Value)
                Next
            End If
            Return f
        End Function

    End Class

End Namespace
