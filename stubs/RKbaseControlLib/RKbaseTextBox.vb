' Stand-in for the ERP's text box (RKbaseControlLib.RKbaseTextBox): a plain WinForms TextBox with the host's
' caption, validation and hot-link settings. HorizontalAlign takes the alignment of any of the enumerations
' the designers use and aligns the text.
Imports System.Windows.Forms
Imports System.Drawing
Namespace RKbaseControlLib

    Public Class RKbaseTextBox
        Inherits TextBox
        Implements IRKbaseEditableControl

        Public Enum HorizontalAlignEnum
            Left = 0
            Right = 1
            Center = 2
        End Enum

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
                Return Text.Trim() = ""
            End Get
        End Property

        Public Property Command As String
        Public Property CommandParameter As String
        Public Property DataFormat As String
        Public Property HotLinkType As HotLinkTypeEnum
        Public Property IgnoreKeyUp As Boolean
        Public Property InGrid As Boolean
        Public Property Label As Label
        Public Property MonthFirst As Boolean
        Public Property NameInVW As String
        Public Property Rtf As Boolean
        Public Property SaveToLog As Boolean
        Public Property StrongFormated As Boolean
        Public Property SupressStatusMsg As Boolean

        Private mHorizontalAlign As Object = HorizontalAlignEnum.Left

        ''' <summary>
        ''' The alignment, given as RKbaseTextBox.HorizontalAlignEnum, WinForms HorizontalAlignment or the web
        ''' HorizontalAlign: its name (Left, Right, Center) sets TextAlign.
        ''' </summary>
        Public Property HorizontalAlign As Object
            Get
                Return mHorizontalAlign
            End Get
            Set(ByVal value As Object)
                mHorizontalAlign = value
                Select Case If(value Is Nothing, "", value.ToString())
                    Case "Right"
                        TextAlign = HorizontalAlignment.Right
                    Case "Center"
                        TextAlign = HorizontalAlignment.Center
                    Case Else
                        TextAlign = HorizontalAlignment.Left
                End Select
            End Set
        End Property

    End Class

End Namespace
