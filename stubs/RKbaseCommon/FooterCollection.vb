' Stand-in for the ERP's report footers (RKbaseCommon.FooterCollection): captions with texts shown under a report.
Namespace RKbaseCommon

    Public Class FooterItem
        Public Property Caption As String
        Public Property Text As String
        ''' <summary>The column of the report the footer stands under; empty for the whole report.</summary>
        Public Property ColumnName As String

        Public Sub New(ByVal caption As String, ByVal text As String, Optional ByVal columnName As String = "")
            Me.Caption = caption
            Me.Text = text
            Me.ColumnName = columnName
        End Sub
    End Class

    Public Class FooterCollection
        Inherits List(Of FooterItem)
    End Class

End Namespace
