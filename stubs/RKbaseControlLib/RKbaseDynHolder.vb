' Stand-in for the ERP's dynamic control holder (RKbaseControlLib.RKbaseDynHolder): a panel that holds
' editable controls; the controls' ParentHolder points at it.
Imports System.Windows.Forms
Imports System.Drawing
Namespace RKbaseControlLib

    Public Class RKbaseDynHolder
        Inherits Panel

        Public Enum PlacementType
            left = 0
            upper = 1
        End Enum

        ''' <summary>The editable controls held, at any depth.</summary>
        Public Function EditableControls() As List(Of IRKbaseEditableControl)
            Dim result As New List(Of IRKbaseEditableControl)
            Dim walk As Action(Of Control) = Nothing
            walk = Sub(parent As Control)
                       For Each c As Control In parent.Controls
                           If TypeOf c Is IRKbaseEditableControl Then result.Add(DirectCast(c, IRKbaseEditableControl))
                           walk(c)
                       Next
                   End Sub
            walk(Me)
            Return result
        End Function
    End Class

End Namespace
