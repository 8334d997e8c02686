Option Compare Text

Public Enum DocumentType
    Invoice
    CashSale
    Payment
    WarehouseRequest
End Enum

''' <summary>The documents related to a root document, found through it.</summary>
Public Class DocumentGraph
    Public Property RootDocument As Document

    Public Function FindDocument(id As String, type As DocumentType) As Document
        If RootDocument Is Nothing Then Return Nothing
        Return RootDocument.FindDocument(id, type)
    End Function
End Class
