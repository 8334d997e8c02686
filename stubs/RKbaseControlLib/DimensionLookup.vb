' Stand-in for the ERP's dimension look-up (RKbaseControlLib.DimensionLookup): a WinForms text box showing
' a set of analytic dimensions, one "AttrID = Value" a line. SelectedValue holds the set (the host's
' RKbaseCommon.JournalDetailAttributeCollection: a list of items with AttrID and Value).
Imports System.Windows.Forms
Imports System.Drawing

Namespace RKbaseControlLib

    Public Class DimensionLookup
        Inherits TextBox
        Implements IRKbaseEditableControl

        Private mSelectedValue As Object

        Public Event SelectedValueChanged As EventHandler

        ' The editable-control settings the host reads when it validates and saves a form.
        Public Property ParentCell As DataGridViewCell Implements IRKbaseEditableControl.ParentCell
        Public Property _Name As String Implements IRKbaseEditableControl._Name
        Public Property Caption As String Implements IRKbaseEditableControl.Caption
        Public Property ValidationMsg As String Implements IRKbaseEditableControl.ValidationMsg
        Public Property EditOnlyOnNew As Boolean Implements IRKbaseEditableControl.EditOnlyOnNew
        Public Property EnterJump As Boolean Implements IRKbaseEditableControl.EnterJump
        Public Property MandatoryEntry As Boolean Implements IRKbaseEditableControl.MandatoryEntry
        Public Property EnabledInput As Boolean = True Implements IRKbaseEditableControl.EnabledInput
        Public Property CommonValidationStr As String Implements IRKbaseEditableControl.CommonValidationStr
        Public Property OldValue As String Implements IRKbaseEditableControl.OldValue
        Public Property StatusMessage As String Implements IRKbaseEditableControl.StatusMessage
        Public Property DBTable As String Implements IRKbaseEditableControl.DBTable
        Public Property DataField As String Implements IRKbaseEditableControl.DataField
        Public Property ColorValidationStr As String Implements IRKbaseEditableControl.ColorValidationStr
        Public Property ToColor As String Implements IRKbaseEditableControl.ToColor
        Public Property JumpValidationStr As String Implements IRKbaseEditableControl.JumpValidationStr
        Public Property JumpToElem As String Implements IRKbaseEditableControl.JumpToElem
        Public Property TitlePlacement As Integer Implements IRKbaseEditableControl.TitlePlacement
        Public Property ParentHolder As RKbaseDynHolder Implements IRKbaseControlWithParent.ParentHolder

        Public Shadows Property [ReadOnly] As Boolean Implements IRKbaseEditableControl.ReadOnly
            Get
                Return MyBase.ReadOnly
            End Get
            Set(ByVal value As Boolean)
                MyBase.ReadOnly = value
            End Set
        End Property

        Public ReadOnly Property IsEmpty As Boolean Implements IRKbaseEditableControl.IsEmpty
            Get
                Return Count() = 0
            End Get
        End Property

        Public Property Attributes As Object

        ''' <summary>The text shown, for data binding.</summary>
        Public Property BindingText As String
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property

        ''' <summary>The dimensions; setting them shows one "AttrID = Value" a line.</summary>
        Public Property SelectedValue As Object
            Get
                Return mSelectedValue
            End Get
            Set(ByVal value As Object)
                mSelectedValue = value
                Dim lines As New List(Of String)
                Dim items = TryCast(value, IEnumerable)
                If items IsNot Nothing Then
                    For Each item As Object In items
                        lines.Add(RKbaseCommon.CommonRes.GetStr(item.AttrID) & " = " & RKbaseCommon.CommonRes.GetStr(item.Value))
                    Next
                End If
                Text = String.Join(Environment.NewLine, lines)
                RaiseEvent SelectedValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Private Function Count() As Integer
            Dim items = TryCast(mSelectedValue, IEnumerable)
            If items Is Nothing Then Return 0
            Return items.Cast(Of Object).Count()
        End Function

    End Class

End Namespace
