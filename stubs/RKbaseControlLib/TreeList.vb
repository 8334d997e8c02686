' Stand-in for the ERP's tree list (RKbaseControlLib.TreeList): a WinForms TreeView built from the rows of its
' DataSource (IDField, NameField, ParentIDField; a row whose parent is missing is a root), with a bindable
' SelectedValue (the selected node's ID). ReadOnly stops the user from changing the selection.
Imports System.Windows.Forms

Namespace RKbaseControlLib

    Public Class TreeList
        Inherits TreeView

        Private mDataSource As DataTable
        Private mSettingValue As Boolean

        Public Property IDField As String
        Public Property NameField As String
        Public Property ParentIDField As String
        Public Property [ReadOnly] As Boolean

        Public Event SelectedValueChanged As EventHandler

        Public Sub New()
            HideSelection = False
        End Sub

        Public Property DataSource As DataTable
            Get
                Return mDataSource
            End Get
            Set(ByVal value As DataTable)
                mDataSource = value
                BuildTree()
            End Set
        End Property

        ''' <summary>Rebuilds the nodes from the DataSource, keeping the selected value.</summary>
        Public Sub BuildTree()
            Dim keep = SelectedValue
            BeginUpdate()
            Try
                Nodes.Clear()
                If mDataSource Is Nothing OrElse String.IsNullOrEmpty(IDField) Then Return
                Dim byID As New Dictionary(Of String, TreeNode)
                For Each row As DataRow In mDataSource.Rows
                    If row.RowState = DataRowState.Deleted Then Continue For
                    Dim node As New TreeNode(RKbaseCommon.CommonRes.GetStr(row(If(String.IsNullOrEmpty(NameField), IDField, NameField)))) With {.Tag = row(IDField)}
                    byID(RKbaseCommon.CommonRes.GetStr(row(IDField))) = node
                Next
                For Each row As DataRow In mDataSource.Rows
                    If row.RowState = DataRowState.Deleted Then Continue For
                    Dim node = byID(RKbaseCommon.CommonRes.GetStr(row(IDField)))
                    Dim parentKey = If(String.IsNullOrEmpty(ParentIDField), "", RKbaseCommon.CommonRes.GetStr(row(ParentIDField)))
                    Dim parent As TreeNode = Nothing
                    If parentKey <> "" AndAlso byID.TryGetValue(parentKey, parent) AndAlso parent IsNot node Then
                        parent.Nodes.Add(node)
                    Else
                        Nodes.Add(node)
                    End If
                Next
            Finally
                EndUpdate()
            End Try
            SelectedValue = keep
        End Sub

        ''' <summary>The ID of the selected node (Nothing when none); setting it selects that node.</summary>
        Public Property SelectedValue As Object
            Get
                If SelectedNode Is Nothing Then Return Nothing
                Return SelectedNode.Tag
            End Get
            Set(ByVal value As Object)
                mSettingValue = True
                Try
                    Dim key = RKbaseCommon.CommonRes.GetStr(value)
                    SelectedNode = If(key = "", Nothing, FindNode(Nodes, key))
                Finally
                    mSettingValue = False
                End Try
            End Set
        End Property

        Private Shared Function FindNode(ByVal nodes As TreeNodeCollection, ByVal key As String) As TreeNode
            For Each n As TreeNode In nodes
                If RKbaseCommon.CommonRes.GetStr(n.Tag) = key Then Return n
                Dim found = FindNode(n.Nodes, key)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnBeforeSelect(ByVal e As TreeViewCancelEventArgs)
            If [ReadOnly] AndAlso Not mSettingValue Then e.Cancel = True
            MyBase.OnBeforeSelect(e)
        End Sub

        Protected Overrides Sub OnAfterSelect(ByVal e As TreeViewEventArgs)
            MyBase.OnAfterSelect(e)
            RaiseEvent SelectedValueChanged(Me, EventArgs.Empty)
        End Sub

    End Class

End Namespace
