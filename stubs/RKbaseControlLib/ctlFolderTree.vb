' Stand-in for the ERP's folder tree (RKbaseControlLib.ctlFolderTree): a WinForms TreeView of the rows of a
' folder table (TableName; FieldID, FieldParentID, FieldName), read through
' RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper. Adding, renaming and deleting a folder write to that table
' (a new folder's ID is the table's own identity); its context menu offers those and, when
' PropertyMenuVisible (the default), "Properties", which raises PropertyMenuClicked.
Imports System.Windows.Forms

Namespace RKbaseControlLib

    Public Class ctlFolderTree
        Inherits TreeView

        Public Event PropertyMenuClicked(ByVal sender As Object)

        Private ReadOnly mMenu As New ContextMenuStrip()
        Private ReadOnly mPropertyItem As ToolStripMenuItem
        Private mFilter As String

        Public Property TableName As String
        Public Property FieldID As String = "ID"
        Public Property FieldParentID As String = "ParentID"
        Public Property FieldName As String = "Name"
        ''' <summary>Puts all folders under one root node (ID 0).</summary>
        Public Property AddRootNode As Boolean

        Public Sub New()
            HideSelection = False
            mMenu.Items.Add("New folder", Nothing, Sub() AddNewFolderClick())
            mMenu.Items.Add("Rename", Nothing, Sub() RenameFolderClick())
            mMenu.Items.Add("Delete", Nothing, Sub() DeleteFolderClick())
            mPropertyItem = New ToolStripMenuItem("Properties", Nothing, Sub() RaiseEvent PropertyMenuClicked(Me))
            mMenu.Items.Add(mPropertyItem)
            ContextMenuStrip = mMenu
        End Sub

        Public Property PropertyMenuVisible As Boolean
            Get
                Return mPropertyItem.Available
            End Get
            Set(ByVal value As Boolean)
                mPropertyItem.Available = value
            End Set
        End Property

        Private ReadOnly Property Db As RKbaseCommon.MSSqlHelper
            Get
                Return RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper
            End Get
        End Property

        ''' <summary>Reads the folders (filter: an SQL WHERE fragment, Nothing for all) and builds the nodes, keeping the selection.</summary>
        Public Sub BuildTree(ByVal filter As String)
            mFilter = filter
            Dim keep = SelectedID
            Dim sql = String.Format("SELECT {0}, {1}, {2} FROM {3}", FieldID, FieldParentID, FieldName, TableName)
            If Not String.IsNullOrEmpty(filter) Then sql &= " WHERE " & filter
            sql &= " ORDER BY " & FieldName
            Dim dt = Db.LoadDataTable(sql, False)
            BeginUpdate()
            Try
                Nodes.Clear()
                Dim top As TreeNodeCollection = Nodes
                If AddRootNode Then
                    Dim root As New TreeNode(TableName) With {.Tag = 0}
                    Nodes.Add(root)
                    top = root.Nodes
                End If
                Dim byID As New Dictionary(Of String, TreeNode)
                For Each row As DataRow In dt.Rows
                    byID(RKbaseCommon.CommonRes.GetStr(row(0))) = New TreeNode(RKbaseCommon.CommonRes.GetStr(row(2))) With {.Tag = row(0)}
                Next
                For Each row As DataRow In dt.Rows
                    Dim node = byID(RKbaseCommon.CommonRes.GetStr(row(0)))
                    Dim parent As TreeNode = Nothing
                    If byID.TryGetValue(RKbaseCommon.CommonRes.GetStr(row(1)), parent) AndAlso parent IsNot node Then
                        parent.Nodes.Add(node)
                    Else
                        top.Add(node)
                    End If
                Next
                If AddRootNode Then Nodes(0).Expand()
            Finally
                EndUpdate()
            End Try
            If keep <> 0 Then SelectNode(CStr(keep), False)
        End Sub

        ''' <summary>The selected folder's ID, 0 when none (or the root node) is selected.</summary>
        Public Property SelectedID As Integer
            Get
                If SelectedNode Is Nothing Then Return 0
                Return RKbaseCommon.CommonRes.GetInt(SelectedNode.Tag)
            End Get
            Set(ByVal value As Integer)
                SelectNode(CStr(value), False)
            End Set
        End Property

        ''' <summary>Selects the folder with the ID (and expands it when asked).</summary>
        Public Sub SelectNode(ByVal id As String, ByVal expand As Boolean)
            Dim node = FindNode(Nodes, If(id, "").Trim())
            If node Is Nothing Then Return
            SelectedNode = node
            node.EnsureVisible()
            If expand Then node.Expand()
        End Sub

        Private Shared Function FindNode(ByVal nodes As TreeNodeCollection, ByVal id As String) As TreeNode
            For Each n As TreeNode In nodes
                If RKbaseCommon.CommonRes.GetStr(n.Tag) = id Then Return n
                Dim found = FindNode(n.Nodes, id)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        ''' <summary>Asks for a name and adds a folder under the selected one.</summary>
        Public Sub AddNewFolderClick()
            Try
                Dim name = InputBox("Folder name:", "New folder").Trim()
                If name = "" Then Return
                Dim parentID = SelectedID
                Db.ExecuteNonQuery(String.Format("INSERT INTO {0} ({1}, {2}) VALUES (@PARAM0, @PARAM1)", TableName, FieldParentID, FieldName),
                                   If(parentID = 0, CObj(DBNull.Value), parentID), name)
                Dim newID = Db.ExecuteScalar(String.Format("SELECT MAX({0}) FROM {1} WHERE {2}=@PARAM0", FieldID, TableName, FieldName), name)
                BuildTree(mFilter)
                SelectNode(RKbaseCommon.CommonRes.GetStr(newID), True)
            Catch ex As Exception
                RKbaseCommon.ErrHandler.ShowErr(ex, "")
            End Try
        End Sub

        ''' <summary>Asks for a new name of the selected folder and saves it.</summary>
        Public Sub RenameFolderClick()
            Try
                Dim id = SelectedID
                If id = 0 Then Return
                Dim name = InputBox("Folder name:", "Rename folder", SelectedNode.Text).Trim()
                If name = "" OrElse name = SelectedNode.Text Then Return
                Db.ExecuteNonQuery(String.Format("UPDATE {0} SET {1}=@PARAM0 WHERE {2}=@PARAM1", TableName, FieldName, FieldID), name, id)
                SelectedNode.Text = name
            Catch ex As Exception
                RKbaseCommon.ErrHandler.ShowErr(ex, "")
            End Try
        End Sub

        ''' <summary>Deletes the selected folder after asking; a folder with sub-folders is kept.</summary>
        Public Sub DeleteFolderClick()
            Try
                Dim id = SelectedID
                If id = 0 Then Return
                If SelectedNode.Nodes.Count > 0 Then
                    MsgBox("The folder has sub-folders.", MsgBoxStyle.Exclamation)
                    Return
                End If
                If MsgBox("Delete the folder """ & SelectedNode.Text & """?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes Then Return
                Db.ExecuteNonQuery(String.Format("DELETE FROM {0} WHERE {1}=@PARAM0", TableName, FieldID), id)
                SelectedNode.Remove()
            Catch ex As Exception
                RKbaseCommon.ErrHandler.ShowErr(ex, "")
            End Try
        End Sub

        Protected Overrides Sub OnNodeMouseClick(ByVal e As TreeNodeMouseClickEventArgs)
            ' A right click selects the node the context menu is for.
            If e.Button = MouseButtons.Right Then SelectedNode = e.Node
            MyBase.OnNodeMouseClick(e)
        End Sub

    End Class

End Namespace
