' Stand-in for the ERP's drop-down controls (RKbaseControlLib.RKbaseCombo and RKbaseDropDown): plain WinForms
' combo boxes with the host's caption and validation settings. The list is what the caller binds or adds
' (DataSource with DisplayMember/ValueMember, or ListItem entries), or, given a RowMember, the rows of that
' table or view.
Imports System.Windows.Forms
Imports System.Drawing
Namespace RKbaseControlLib

    Public Class RKbaseCombo
        Inherits ComboBox
        Implements IRKbaseEditableControl

        Public Enum PlacementType
            left = 0
            upper = 1
        End Enum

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

        ''' <summary>A read-only drop-down is disabled, so its selection can't be changed.</summary>
        Public Property [ReadOnly] As Boolean Implements IRKbaseEditableControl.ReadOnly
            Get
                Return Not Enabled
            End Get
            Set(ByVal value As Boolean)
                Enabled = Not value
            End Set
        End Property

        Public ReadOnly Property IsEmpty As Boolean Implements IRKbaseEditableControl.IsEmpty
            Get
                Return SelectedIndex < 0 OrElse SelectedValue Is Nothing OrElse IsDBNull(SelectedValue)
            End Get
        End Property

    End Class

    Public Class RKbaseDropDown
        Inherits RKbaseCombo

        Public Property Attribute As String
        Public Property DataFormat As String
        Public Property IgnoreKeyUp As Boolean
        Public Property InGrid As Boolean
        Public Property NameInVW As String

        ''' <summary>The host's spelling of CommonValidationStr.</summary>
        Public Property CommonValidationsStr As String
            Get
                Return CommonValidationStr
            End Get
            Set(ByVal value As String)
                CommonValidationStr = value
            End Set
        End Property

        Private mRowMember As String

        ''' <summary>A table or view: setting it fills the list with its rows (DisplayMember/ValueMember name its columns).</summary>
        Public Property RowMember As String
            Get
                Return mRowMember
            End Get
            Set(ByVal value As String)
                mRowMember = value
                If Not String.IsNullOrEmpty(value) Then
                    DataSource = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM " & value.TrimStart("!"c), False)
                End If
            End Set
        End Property

        ''' <summary>The selected item's value; setting a value selects the item that has it.</summary>
        Public Property SelItemValue As Object
            Get
                Return SelectedValue
            End Get
            Set(ByVal value As Object)
                If value IsNot Nothing Then SelectedValue = value
            End Set
        End Property
    End Class

End Namespace
