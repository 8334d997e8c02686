Imports System.Runtime.Serialization

''' <summary>
''' A tree node as a form's resources hold it (the trees of frmExpTest): it keeps its Name, Tag and image
''' keys, which Mono's TreeNode does not read back from a serialized node.
''' </summary>
<Serializable>
Public Class ResourceTreeNode
    Inherits TreeNode
    Implements ISerializable

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        Text = info.GetString("Text")
        Name = info.GetString("Name")
        Tag = info.GetValue("Tag", GetType(Object))
        ImageKey = info.GetString("ImageKey")
        SelectedImageKey = info.GetString("SelectedImageKey")
        For i = 0 To info.GetInt32("ChildCount") - 1
            Nodes.Add(CType(info.GetValue("children" & i, GetType(ResourceTreeNode)), TreeNode))
        Next
    End Sub

    Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        info.AddValue("Text", Text)
        info.AddValue("Name", Name)
        info.AddValue("Tag", Tag)
        info.AddValue("ImageKey", ImageKey)
        info.AddValue("SelectedImageKey", SelectedImageKey)
        info.AddValue("ChildCount", Nodes.Count)
        For i = 0 To Nodes.Count - 1
            info.AddValue("children" & i, Nodes(i), GetType(ResourceTreeNode))
        Next
    End Sub
End Class
