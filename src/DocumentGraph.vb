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
    ''' <summary>Every document made in the graph, those still loading their relations too.</summary>
    Friend ReadOnly Property Made As New List(Of Document)

    ''' <summary>
    ''' Walks the graph from the root, each document once: relations run both ways (a cash sale lists
    ''' its invoice), so following Documents alone would go round in circles.
    ''' </summary>
    Public Function FindDocument(id As String, type As DocumentType) As Document
        If RootDocument Is Nothing Then Return Nothing
        Dim seen As New HashSet(Of Document)
        Dim todo As New Queue(Of Document)
        todo.Enqueue(RootDocument)
        While todo.Count > 0
            Dim doc = todo.Dequeue()
            If Not seen.Add(doc) Then Continue While
            If doc.DocumentType = type AndAlso doc.ID = id Then Return doc
            For Each d In doc.Documents
                todo.Enqueue(d)
            Next
        End While
        ' A document still loading its relations is in no list yet: relations that lead back to it find it here.
        Return Made.FirstOrDefault(Function(d) d.DocumentType = type AndAlso d.ID = id)
    End Function
End Class
