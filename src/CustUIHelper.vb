' Helpers for WinForms tree views and grids. Each tree node carries a Tag string of six fields
' separated by "|": id, type, relation id, expanded flag, filter and serial. SetNodeTag builds
' that string, the GetNode* functions read the fields back by position, and SetIcon, the finders
' and SerialNodeSorter all work from them. Other members center or maximize forms, color or reset
' grid rows by a column value, remove grid columns by name, and apply header, visibility and
' read-only settings loaded from tblSys_Fields. Option Compare Text makes every string = and <>
' here case-insensitive, which affects the id and tag searches and the equality mode of ColorGrid.
Option Compare Text

Imports System.Windows.Forms
Imports RKbaseControlLib

Public Class CustUIHelper
    Inherits RKbaseUIHelper

    ''' <summary>
    ''' Orders tree nodes by the serial field of their tags, using the difference of the two serials
    ''' converted to Integer as the sign; for serials 3 and 7, Compare returns -4, so the node with
    ''' serial 3 sorts first.
    ''' </summary>
    Public Class SerialNodeSorter
        Implements IComparer

        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            Dim nx As TreeNode = CType(x, TreeNode)
            Dim ny As TreeNode = CType(y, TreeNode)
            Return CInt(CDbl(GetNodeSerial(nx)) - CDbl(GetNodeSerial(ny)))
        End Function
    End Class

#Region "Const"
    ''' <summary>
    ''' Matches any of three things: a first character that is not a letter or digit, any character
    ''' other than letters, digits, dot, hyphen, underscore or slash, or a last character that is
    ''' not a letter or digit. For example, "AB-12" has no match, while "-AB" and "AB 12" do.
    ''' </summary>
    Public Const COMPONENT_NUMBER_REGEX As String = "^[^0-9a-zA-Z]|[^0-9a-zA-Z.\-_/]|[^0-9a-zA-Z]$"
    Public Shared COMPONENT_NUMBER_ERR As String = My.Resources.CustCommon.ComponentCode
    ''' <summary>
    ''' The getters split on this character and read fields by position, so an id or filter that
    ''' contains "|" shifts every later field.
    ''' </summary>
    Public Const TagSeparator As String = "|"
#End Region

    ''' <summary>
    ''' Sets ImageKey and SelectedImageKey to the same key, so a node keeps its icon while selected.
    ''' The key comes from the type field of the Tag. isOption switches to the Option variant only
    ''' for types 1, 6, 0, 2, 5 and 4; type 7 gets the same key either way. A type not listed leaves
    ''' both keys as they were, and a node with an empty Tag reads as type 0.
    ''' </summary>
    Public Shared Sub SetIcon(node As TreeNode, Optional isOption As Boolean = False)
        Dim tp = GetNodeType(node)
        If tp = -1 Then
            ' This icon reflects the expanded state at the time of the call, so it is only current
            ' until the node next expands or collapses and SetIcon runs again.
            If node.IsExpanded Then
                node.SelectedImageKey = "FolderProdOpen"
                node.ImageKey = "FolderProdOpen"
            Else
                node.SelectedImageKey = "FolderProd"
                node.ImageKey = "FolderProd"
            End If
        ElseIf tp = -2 Then
            node.SelectedImageKey = "FolderDef"
            node.ImageKey = "FolderDef"
        ElseIf tp = 1 Then
            If isOption Then
                node.SelectedImageKey = "GroupOption"
                node.ImageKey = "GroupOption"
            Else
                node.SelectedImageKey = "Group"
                node.ImageKey = "Group"
            End If
        ElseIf tp = 6 Then
            If isOption Then
                node.SelectedImageKey = "GroupClassRootOption"
                node.ImageKey = "GroupClassRootOption"
            Else
                node.SelectedImageKey = "GroupClassRoot"
                node.ImageKey = "GroupClassRoot"
            End If
        ElseIf tp = 7 Then
            If isOption Then
                node.SelectedImageKey = "GroupClassFolder"
                node.ImageKey = "GroupClassFolder"
            Else
                node.SelectedImageKey = "GroupClassFolder"
                node.ImageKey = "GroupClassFolder"
            End If
        ElseIf tp = 0 Then
            If isOption Then
                node.SelectedImageKey = "DetailOption"
                node.ImageKey = "DetailOption"
            Else
                node.SelectedImageKey = "Detail"
                node.ImageKey = "Detail"
            End If
        ElseIf tp = 2 Then
            If isOption Then
                node.SelectedImageKey = "NodeOption"
                node.ImageKey = "NodeOption"
            Else
                node.SelectedImageKey = "Node"
                node.ImageKey = "Node"
            End If
        ElseIf tp = 5 Then
            If isOption Then
                node.SelectedImageKey = "NodeDefOption"
                node.ImageKey = "NodeDefOption"
            Else
                node.SelectedImageKey = "NodeDef"
                node.ImageKey = "NodeDef"
            End If
        ElseIf tp = 4 Then
            If isOption Then
                node.SelectedImageKey = "PackOption"
                node.ImageKey = "PackOption"
            Else
                node.SelectedImageKey = "Pack"
                node.ImageKey = "Pack"
            End If
        ElseIf tp = 3 Then
            node.SelectedImageKey = "DetailDef"
            node.ImageKey = "DetailDef"
        ElseIf tp = -3 Then 'Materials
            node.SelectedImageKey = "MaterialsFolder"
            node.ImageKey = "MaterialsFolder"
        ElseIf tp = -4 Then 'Services
            node.SelectedImageKey = "ServicesFolder"
            node.ImageKey = "ServicesFolder"
        ElseIf tp = -6 Then 'MeasurementInstruments
            node.SelectedImageKey = "MeasurementInstrumentFolder"
            node.ImageKey = "MeasurementInstrumentFolder"
        ElseIf tp = -5 Then 'Instruments
            node.SelectedImageKey = "InstrumentsFolder"
            node.ImageKey = "InstrumentsFolder"
        ElseIf tp = 10 Then 'Material
            node.SelectedImageKey = "Material"
            node.ImageKey = "Material"
        ElseIf tp = 11 Then 'Service
            node.SelectedImageKey = "Service"
            node.ImageKey = "Service"
        ElseIf tp = 12 Then 'Instrument
            node.SelectedImageKey = "Instrument"
            node.ImageKey = "Instrument"
        ElseIf tp = 13 Then 'Measurement
            node.SelectedImageKey = "Measurement"
            node.ImageKey = "Measurement"
        ElseIf tp = 9 Then
            node.SelectedImageKey = "Pricegroup"
            node.ImageKey = "Pricegroup"
        End If
    End Sub

    ''' <summary>
    ''' Returns the first Tag field, or "" for a missing node or an empty Tag; a Tag with no
    ''' separator is returned whole. Under VB string comparison a Nothing Tag equals "", so untagged
    ''' nodes also take the early return.
    ''' </summary>
    Public Shared Function GetNodeID(node As TreeNode) As String
        If node Is Nothing Then Return ""
        Dim sTag As String = CType(node.Tag, String)
        If sTag = "" Then Return ""
        Dim aTag() As String = sTag.Split(CType(TagSeparator, Char()))
        Return aTag(0)
    End Function

    ''' <summary>
    ''' Returns the sixth field as text, "" for an empty Tag, and Nothing when the Tag has five or
    ''' fewer fields, so callers that convert the result meet two different empty cases.
    ''' </summary>
    Public Shared Function GetNodeSerial(node As TreeNode) As String
        Dim sTag As String = CType(node.Tag, String)
        If sTag = "" Then
            Return ""
        Else
            Dim aTag() As String = sTag.Split(CType(TagSeparator, Char()))
            If aTag.Length > 5 Then
                Return aTag(5)
            Else
                Return Nothing
            End If
        End If
    End Function

    ''' <summary>
    ''' Parses the second field with CInt; a missing node or an empty Tag gives 0, so untagged nodes
    ''' are treated exactly like type 0.
    ''' </summary>
    Public Shared Function GetNodeType(node As TreeNode) As Integer
        If node Is Nothing Then Return 0
        Dim sTag As String = CType(node.Tag, String)
        If sTag = "" Then Return 0
        Dim aTag() As String = sTag.Split(CType(TagSeparator, Char()))
        Return CInt(aTag(1))
    End Function

    ''' <summary>
    ''' True for the six folder node types; IsComponentFolder below accepts only FolderProd and
    ''' FolderDef, which are two of these.
    ''' </summary>
    Public Shared Function IsFolder(type As CommonDAL.NodeType) As Boolean
        Return type = CommonDAL.NodeType.FolderProd _
            OrElse type = CommonDAL.NodeType.FolderDef _
            OrElse type = CommonDAL.NodeType.FolderMaterial _
            OrElse type = CommonDAL.NodeType.FolderServices _
            OrElse type = CommonDAL.NodeType.FolderInstruments _
            OrElse type = CommonDAL.NodeType.FolderMaesurementInstruments
    End Function

    Public Shared Function IsComponentFolder(type As CommonDAL.NodeType) As Boolean
        Return type = CommonDAL.NodeType.FolderProd OrElse type = CommonDAL.NodeType.FolderDef
    End Function

    ''' <summary>
    ''' Third field as Integer, or -1 when the Tag is empty.
    ''' </summary>
    Public Shared Function GetNodeRelID(node As TreeNode) As Integer
        Dim sTag As String = CType(node.Tag, String)
        If sTag = "" Then Return -1
        Dim aTag() As String = sTag.Split(CType(TagSeparator, Char()))
        Return CInt(aTag(2))
    End Function

    ''' <summary>
    ''' SetNodeTag writes the flag as "True" or "False", which CBool reads back; an empty Tag counts
    ''' as expanded.
    ''' </summary>
    Public Shared Function GetNodeExpanded(node As TreeNode) As Boolean
        Dim sTag As String = CType(node.Tag, String)
        If sTag = "" Then Return True
        Dim aTag() As String = sTag.Split(CType(TagSeparator, Char()))
        Dim b As String = aTag(3)
        Return CBool(b)
    End Function

    Public Shared Function GetNodeFilter(node As TreeNode) As String
        Dim sTag As String = CType(node.Tag, String)
        ' An empty Tag yields the text "True" (CStr of a Boolean), matching the expanded default
        ' above.
        If sTag = "" Then Return CStr(True)
        Dim aTag() As String = sTag.Split(CType(TagSeparator, Char()))
        Return aTag(4)
    End Function

    ''' <summary>
    ''' Builds the Tag in the order id|type|relID|isExpanded|filter|serial; for example ("42", 2, 5,
    ''' True, "x", 3) gives "42|2|5|True|x|3". Every getter reads by position, so this order is what
    ''' they rely on.
    ''' </summary>
    Public Shared Function SetNodeTag(id As String, type As Integer, relID As Integer, isExpanded As Boolean, filter As String, serial As Integer) As String
        Return id & TagSeparator & CInt(type) & TagSeparator & relID & TagSeparator & isExpanded & TagSeparator & filter & TagSeparator & CStr(serial)
    End Function

    ''' <summary>
    ''' Returns the Tag with the sixth field replaced but does not assign it, so the caller must
    ''' store the result in node.Tag. The Tag needs at least five fields, or the indexing throws.
    ''' </summary>
    Public Shared Function SetNodeSerial(node As TreeNode, serial As Integer) As String
        Dim arr = node.Tag.ToString.Split(CType(TagSeparator, Char()))
        Return arr(0) & TagSeparator & arr(1) & TagSeparator & arr(2) & TagSeparator & arr(3) & TagSeparator & arr(4) & TagSeparator & CStr(serial)
    End Function

    Public Shared Sub SetNodeExpanded(node As TreeNode, Optional expanded As Boolean = True)
        ' Rebuilds the whole Tag through the getters with only the expanded flag changed; CInt of
        ' the serial needs the sixth field to hold a number.
        node.Tag = SetNodeTag(GetNodeID(node), GetNodeType(node), GetNodeRelID(node), expanded, GetNodeFilter(node), CInt(GetNodeSerial(node)))
    End Sub

    ''' <summary>
    ''' Depth-first search that tests parentNode itself before its children and returns the first
    ''' node whose id field matches (case-insensitive), or Nothing.
    ''' </summary>
    Public Shared Function FindNodeByID(id As String, parentNode As TreeNode) As TreeNode
        Dim currNode As TreeNode = Nothing
        If id = GetNodeID(parentNode) Then
            currNode = parentNode
        Else
            For Each n As TreeNode In parentNode.Nodes
                currNode = FindNodeByID(id, n)
                If currNode IsNot Nothing Then Exit For
            Next
        End If
        Return currNode
    End Function

    ''' <summary>
    ''' Builds the caption "Name [Description]", or only the name when the description is blank;
    ''' shortText reads the _Pref columns instead. For Name "P-100" and Description
    ''' "Steel&lt;CR&gt;&lt;LF&gt;plate", the result is "P-100 [Steelplate]".
    ''' </summary>
    Public Shared Function MakeComponentNodeText(row As DataRow, Optional shortText As Boolean = False) As String
        Dim s1, s2 As String
        If Not shortText Then
            s1 = "Description" : s2 = "Name"
        Else
            s1 = "Description_Pref" : s2 = "Name_Pref"
        End If
        Dim s = row.Item(s1).ToString.Trim
        If s = "" Then Return row.Item(s2).ToString.Trim
        Dim sb As New Text.StringBuilder(s)
        sb.Replace(vbCrLf, "")
        sb.Replace(vbCr, "")
        sb.Replace(vbLf, "")
        sb.Replace(vbTab, "")
        ' Line breaks and tabs are removed before this check, so the 80-character limit counts the
        ' cleaned text; a longer description is cut to 80 characters followed by "...".
        If sb.Length > 80 Then
            sb.Remove(80, sb.Length - 80)
            sb.Append("...")
        End If
        sb.Insert(0, " [")
        sb.Append("]")
        sb.Insert(0, row.Item(s2).ToString.Trim)
        Return sb.ToString
    End Function

    Public Shared Sub SetLocation(form As Form)
        ' Uses the primary screen's working area. For a 1920x1040 working area and an 800x600
        ' form, Left becomes 560 and Top becomes 220.
        If form.Width > My.Computer.Screen.WorkingArea.Width OrElse form.Height > My.Computer.Screen.WorkingArea.Height Then
            form.WindowState = FormWindowState.Maximized
        Else
            form.Left = CInt((My.Computer.Screen.WorkingArea.Width - form.Width) / 2)
            form.Top = CInt((My.Computer.Screen.WorkingArea.Height - form.Height) / 2)
        End If
    End Sub

    ''' <summary>
    ''' Colors whole rows, or with entireRow False only the cell in column, by the bound
    ''' DataRowView's value in column. With contains True, the test is a case-sensitive substring
    ''' search. Otherwise it is case-insensitive equality, and Xor Not equals inverts it, so equals
    ''' False colors the rows that differ. Rows that do not match keep their current color, so
    ''' earlier coloring stays until RestoreGrid runs.
    ''' </summary>
    Public Shared Sub ColorGrid(grid As RKbaseGrid, c As Color, column As String, value As Object, equals As Boolean, contains As Boolean, Optional entireRow As Boolean = True)
        ' Exits early only when the column is missing and single cells were requested.
        If Not grid.Columns.Contains(column) And Not entireRow Then Exit Sub
        For Each r As DataGridViewRow In grid.Rows
            If contains Then
                If CType(r.DataBoundItem, DataRowView).Item(column).ToString.Contains(value.ToString) Then
                    If entireRow Then
                        r.DefaultCellStyle.BackColor = c
                    Else
                        r.Cells(column).Style.BackColor = c
                    End If
                End If
            Else
                If (CType(r.DataBoundItem, DataRowView).Item(column).ToString = value.ToString) Xor Not equals Then
                    If entireRow Then
                        r.DefaultCellStyle.BackColor = c
                    Else
                        r.Cells(column).Style.BackColor = c
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Resets only the row-level back color; cell styles set by ColorGrid with entireRow False
    ''' remain.
    ''' </summary>
    Public Shared Sub RestoreGrid(grid As RKbaseGrid)
        For Each r As DataGridViewRow In grid.Rows
            r.DefaultCellStyle.BackColor = SystemColors.Window
        Next
    End Sub

    ''' <summary>
    ''' Searches only the descendants of parent, depth-first. It compares the trimmed first Tag
    ''' field with the trimmed tag and skips nodes whose Tag is Nothing or empty. Returns the match
    ''' typed as Object, or Nothing.
    ''' </summary>
    Public Shared Function FindCompNodeByTag(parent As TreeNode, tag As String) As Object
        For Each n As TreeNode In parent.Nodes
            If Not n.Tag Is Nothing AndAlso n.Tag.ToString <> Nothing AndAlso n.Tag.ToString.Split(CChar("|"))(0).Trim = tag.Trim Then Return n
            Dim nn As TreeNode = FindCompNodeByTag(n, tag)
            If Not nn Is Nothing Then Return nn
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Same walk as FindCompNodeByTag, but compares the whole Tag string without trimming.
    ''' </summary>
    Public Shared Function FindNodeByTag(parent As TreeNode, tag As String) As Object
        For Each n As TreeNode In parent.Nodes
            If Not n.Tag Is Nothing AndAlso n.Tag.ToString = tag Then Return n
            Dim nn As TreeNode = FindNodeByTag(n, tag)
            If Not nn Is Nothing Then Return nn
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' All spaces are removed first, so "Qty, Price" names Qty and Price, and a name with inner
    ''' spaces loses them; blank entries and names the grid lacks are skipped.
    ''' </summary>
    Public Shared Sub RemoveGridColumns(dg As DataGridView, columns As String)
        columns = columns.Replace(" ", "")
        Dim arr() As String = columns.Split(CChar(","))
        For Each col As String In arr
            If String.IsNullOrEmpty(col) Then Continue For
            If dg.Columns(col) Is Nothing Then Continue For
            dg.Columns.Remove(col)
        Next
    End Sub

    Public Shared Sub ProcessGrid(dg As DataGridView, sysModule As String, sysProgram As String, Optional sysParent As String = "")
        Try
            Dim str As String = "SELECT * FROM tblSys_Fields WHERE Module=@PARAM0 AND Program=@PARAM1"
            If Not String.IsNullOrEmpty(sysParent) Then str &= " AND Parent=@PARAM2"
            Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(str, False, sysModule, sysProgram, sysParent)
            ' Sorting the view by Name lets FindRows look up each grid column by its Name. The
            ' first hit supplies HeaderText (only when non-empty), Visible and ReadOnly, and
            ' columns without a row keep their settings. Any exception ends the loop, leaving
            ' already processed columns changed.
            dt.DefaultView.Sort = "Name"
            For Each col As DataGridViewColumn In dg.Columns
                If Not String.IsNullOrEmpty(col.Name) Then
                    Dim vs = dt.DefaultView.FindRows(CType(col.Name, Object))
                    If vs.Length > 0 Then
                        If vs(0).Item("Header").ToString <> String.Empty Then
                            col.HeaderText = vs(0).Item("Header").ToString
                        End If
                        col.Visible = CommonRes.GetBool(vs(0).Item("Visible"))
                        col.ReadOnly = CommonRes.GetBool(vs(0).Item("ReadOnly"))
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
End Class
