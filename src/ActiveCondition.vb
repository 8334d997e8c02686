' Holds one entity's identity, legal form, address and managers with a success flag, normalizing
' the country's capitalization and joining managers into one text block.
Imports System.Text

Public Class ActiveCondition
    Property IsSuccess As Boolean
    Property EIK As String
    Property Name As String
    Property FullName As String
    Property FullLegalForm As String
    Property LegalForm As String
    Property LatinLegalForm As String
    Property LegalFormCode As String
    Property LatinName As String
    Property FullLatinName As String

    Private mCountry As String
    Property Country As String
        Get
            ' Falls back to "България" until a non-empty country is stored.
            Return If(String.IsNullOrEmpty(mCountry), "България", mCountry)
        End Get
        Set(value As String)
            ' Null or empty input is ignored, keeping the old value; "FRANCE" is stored as
            ' "France".
            If Not String.IsNullOrEmpty(value) Then mCountry = value.Substring(0, 1).ToUpper + value.Substring(1).ToLower
        End Set
    End Property

    Property Region As String
    Property Municipality As String
    Property City As String
    Property Address As String
    Property ZIP As String
    Property Phone As String

    Property Managers As List(Of String) = New List(Of String)

    Public ReadOnly Property ManagersString As String
        Get
            Dim sb = New StringBuilder
            ' Each manager ends with a line break, including the last; an empty list gives "".
            For Each strImeMng In Managers
                sb.AppendLine(strImeMng)
            Next
            Return sb.ToString
        End Get
    End Property
End Class
