' Stand-in for what the ERP hands a grid action (RKbaseCommon.ActionData): the grid's rows as a DataView, the
' selected rows, the current row, the action's parameters and the grid's filters.
Namespace RKbaseCommon

    Public Class ActionData
        Public Property Data As DataView
        Public Property SelectedRows As New List(Of DataRowView)
        Public Property CurrentRow As DataRowView
        Public Property Parameters As New List(Of Parameter)
        Public Property Filters As New Dictionary(Of String, Object)

        Public Sub New()
        End Sub

        ''' <summary>All rows of the view, every one selected, the first current.</summary>
        Public Sub New(ByVal view As DataView)
            Data = view
            SelectedRows = view.Cast(Of DataRowView).ToList()
            CurrentRow = SelectedRows.FirstOrDefault()
        End Sub

        Public Function GetParameter(ByVal name As String) As Parameter
            Return Parameters.FirstOrDefault(Function(p) String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    ''' <summary>A parameter the ERP asks for before it runs an action.</summary>
    Public Class Parameter
        Public Property Name As String
        Public Property Prompt As String
        Public Property Mandatory As Boolean
        Protected mValue As Object

        Public Overridable Function GetValue() As Object
            Return mValue
        End Function

        Public Overridable Sub SetValue(ByVal value As Object)
            mValue = value
        End Sub
    End Class

    Public Class Parameter(Of T)
        Inherits Parameter

        Public Shadows Function GetValue() As T
            Return If(mValue Is Nothing, Nothing, CType(mValue, T))
        End Function
    End Class

End Namespace
