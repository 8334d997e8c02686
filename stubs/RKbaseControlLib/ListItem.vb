' Stand-in for the ERP's list item (RKbaseControlLib.ListItem): a text and a value, for combo boxes bound
' with DisplayMember "ItemText" and ValueMember "ItemVal".
Namespace RKbaseControlLib

    Public Class ListItem
        Public Property ItemText As String
        Public Property ItemVal As Object

        Public Sub New()
        End Sub

        Public Sub New(ByVal text As String, ByVal value As Object)
            ItemText = text
            ItemVal = value
        End Sub

        Public Overrides Function ToString() As String
            Return ItemText
        End Function
    End Class

End Namespace
