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

    End Class

End Namespace
