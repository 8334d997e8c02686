' Stand-in for the ERP's collection helpers (RKbaseCommon.CollectionUtilities, a module: its members are
' reached wherever RKbaseCommon is imported).
Namespace RKbaseCommon

    Public Module CollectionUtilities

        ''' <summary>The items' texts joined by the separator; valueIfEmpty when there are none.</summary>
        Public Function Concatenate(Of T)(ByVal items As IEnumerable(Of T), ByVal separator As String, ByVal valueIfEmpty As String) As String
            If items Is Nothing OrElse Not items.Any() Then Return valueIfEmpty
            Return String.Join(separator, items.Select(Function(x) CommonRes.GetStr(x)))
        End Function

    End Module

End Namespace
