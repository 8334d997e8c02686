' Stand-in for the ERP's marker of a varchar parameter (RKbaseCommon.StringAsVarChar): a string passed to
' MSSqlHelper that SQL Server should get as varchar, not nvarchar (so an index on a varchar column is used).
' PostgreSQL has one text type: MSSqlHelper passes Value.
Namespace RKbaseCommon

    Public Class StringAsVarChar
        Public ReadOnly Property Value As String

        Public Sub New(ByVal value As String)
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return Value
        End Function
    End Class

End Namespace
