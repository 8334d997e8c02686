' Compares string-to-string dictionaries by content regardless of key order, so dimension sets can
' act as keys in hashed collections.
Option Compare Text

Public Class DimensionComparer
    Implements IEqualityComparer(Of Dictionary(Of String, String))

    Public Overloads Function Equals(x As Dictionary(Of String, String), y As Dictionary(Of String, String)) As Boolean Implements IEqualityComparer(Of Dictionary(Of String, String)).Equals
        ' Equal counts, plus every key of x being found in y with the same value, mean the sets
        ' match. Option Compare Text makes the value comparison ignore case.
        If x.Count <> y.Count Then Return False
        For Each key In x.Keys
            If Not y.ContainsKey(key) OrElse x(key) <> y(key) Then Return False
        Next
        Return True
    End Function

    Public Overloads Function GetHashCode(obj As Dictionary(Of String, String)) As Integer Implements IEqualityComparer(Of Dictionary(Of String, String)).GetHashCode
        Dim hashVal As Integer = 0
        For Each key In obj.Keys
            ' XOR makes the hash independent of enumeration order. Case-insensitive hashing gives
            ' values that differ only in case the same hash.
            hashVal = hashVal Xor StringComparer.OrdinalIgnoreCase.GetHashCode(key) Xor StringComparer.OrdinalIgnoreCase.GetHashCode(obj(key))
        Next
        Return hashVal
    End Function

End Class
