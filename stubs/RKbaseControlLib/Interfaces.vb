' Stand-in for the interfaces of the ERP's control library (RKbaseControlLib) that the project's own controls
' and grid columns implement: an editable control (its caption, validation and data-field settings) and an
' editable grid column.
Imports System.Windows.Forms
Imports System.Drawing
Namespace RKbaseControlLib

    ''' <summary>A control placed in one of the host's dynamic holders.</summary>
    Public Interface IRKbaseControlWithParent
        Property ParentHolder As RKbaseDynHolder
    End Interface

    Public Interface IRKbaseEditableControl
        Inherits IRKbaseControlWithParent
        Property [ReadOnly] As Boolean
        Property ParentCell As DataGridViewCell
        Property _Name As String
        Property Caption As String
        Property ValidationMsg As String
        Property EditOnlyOnNew As Boolean
        Property EnterJump As Boolean
        Property MandatoryEntry As Boolean
        Property EnabledInput As Boolean
        ReadOnly Property IsEmpty As Boolean
        Property CommonValidationStr As String
        Property OldValue As String
        Property StatusMessage As String
        Property DBTable As String
        Property DataField As String
        Property ColorValidationStr As String
        Property ToColor As String
        Property JumpValidationStr As String
        Property JumpToElem As String
        Property TitlePlacement As Integer
    End Interface

    Public Interface IRKbaseEditableColumn
        Property MandatoryEntry As Boolean
        Property ValidationMsg As String
        Property CommonValidationStr As String
        ReadOnly Property ParentGrid As RKbaseGrid
        Property ColorValidationStr As String
        Property ToColor As String
        Function IsValid() As Boolean
        Property Enabled As Boolean
        Property JumpValidationStr As String
        Property JumpToElem As String
        Property StatusMessage As String
    End Interface

End Namespace
