' Stand-in for the ERP's UI helper (RKbaseControlLib.RKbaseUIHelper): binding a combo box or a TreeList to a
' DataTable, and the enumerations its controls use. Inheritable (the project's CustUIHelper adds to it).
Imports System.Windows.Forms

Namespace RKbaseControlLib

    Public Class RKbaseUIHelper

        ''' <summary>Sets a property of a control by name, on the control's own thread.</summary>
        Public Shared Sub SetControlPropertyThreadSafe(ByVal ctl As Control, ByVal propertyName As String, ByVal value As Object)
            If ctl.InvokeRequired Then
                ctl.Invoke(New Action(Of Control, String, Object)(AddressOf SetControlPropertyThreadSafe), ctl, propertyName, value)
            Else
                ctl.GetType().GetProperty(propertyName).SetValue(ctl, value, Nothing)
            End If
        End Sub

        Public Enum KeyboardLayout
            [Default] = 0
            none = 1
        End Enum

        Public Enum TitlePlacementEnum
            placLeft = 0
            placTop = 1
        End Enum

        ''' <summary>Fills the combo box with the table's rows and selects the row whose value is selected (when given).</summary>
        Public Shared Sub BindComboBox(ByVal combo As ComboBox, ByVal table As DataTable, ByVal displayMember As String, ByVal valueMember As String, Optional ByVal selected As Object = Nothing)
            combo.DataSource = Nothing
            combo.DisplayMember = displayMember
            combo.ValueMember = valueMember
            combo.DataSource = table
            If selected IsNot Nothing AndAlso Not IsDBNull(selected) Then
                combo.SelectedValue = selected
            End If
        End Sub

        ''' <summary>Builds the tree of the table's rows (id, name, parent id fields) and selects the node of selected.</summary>
        Public Shared Sub BindTreeList(ByVal tree As TreeList, ByVal table As DataTable, ByVal idField As String, ByVal nameField As String, ByVal parentField As String, Optional ByVal selected As Object = Nothing)
            tree.IDField = idField
            tree.NameField = nameField
            tree.ParentIDField = parentField
            tree.DataSource = table
            tree.SelectedValue = selected
        End Sub

    End Class

End Namespace
