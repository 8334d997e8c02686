' Builds an in-memory graph of linked business documents by reading their links from the database.
' The root constructor marks its document as the graph's root. Each document, when constructed,
' runs the queries for its type. For each row it either reuses a document the graph already finds
' or constructs a new one, which loads its own links in turn, so the graph grows depth-first.
' FindDocument walks the Documents lists, and a per-document flag stops it from looping. Under
' Option Compare Text, ID comparisons ignore case.
Option Compare Text

Public Class Document
    Private mID As String
    Public Property ID As String
    Public Property DocumentDate As Date
    Public Property PartnersID As Integer
    Public Property DocumentType As DocumentType
    Public Property ParentDocument As Document
    Public Property Documents As List(Of Document)
    Public Property Graph As DocumentGraph
    ''' <summary>
    ''' True only while this document's FindDocument is descending its children; a nested call that
    ''' reaches this document again searches no further below it.
    ''' </summary>
    Private mSearching As Boolean

    ''' <summary>
    ''' Starts a new graph from this document. Graph, Made and Documents are set before
    ''' LoadReleations runs, because the load methods call Graph.FindDocument and add to Documents,
    ''' and each new child takes its Graph from this document.
    ''' </summary>
    Public Sub New(id As String, type As DocumentType, graph As DocumentGraph)
        Me.ID = id
        Me.DocumentType = type
        Me.Graph = graph
        graph.RootDocument = Me
        graph.Made.Add(Me)
        Documents = New List(Of Document)
        LoadReleations()
    End Sub
    ''' <summary>
    ''' Builds a document that a parent's load method found; it shares the parent's graph and loads
    ''' its own relations recursively before returning.
    ''' </summary>
    Public Sub New(id As String, type As DocumentType, parent As Document)
        Me.ID = id
        Me.DocumentType = type
        Me.ParentDocument = parent
        ' parent must not be Nothing. The caller adds this document to its Documents only after
        ' the constructor returns; lookups made while it loads find it among the graph's Made.
        Me.Graph = parent.Graph
        Graph.Made.Add(Me)
        Documents = New List(Of Document)
        LoadReleations()
    End Sub
    ''' <summary>
    ''' A type with no Case here loads nothing, since there is no Case Else, and its Documents list
    ''' stays empty.
    ''' </summary>
    Private Sub LoadReleations()
        Select Case DocumentType
            Case CustCommon.DocumentType.Invoice
                LoadInvoiceRelations()
            Case CustCommon.DocumentType.CashSale
                LoadCashSalesRelations()
            Case CustCommon.DocumentType.Payment
                LoadPaymentRelations()
            Case CustCommon.DocumentType.WarehouseRequest
                LoadWarehouseRequestRelations()
        End Select
    End Sub
    Private Sub LoadInvoiceRelations()
        Dim select_query As String = "SELECT * FROM CashSales WHERE InvoiceID=@PARAM0"
        ' Each cash sale billed on this invoice becomes a child. Contains compares references,
        ' because Document does not override Equals, so a document the graph returns is listed
        ' once only.
        Dim dt As DataTable = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(select_query, False, {Me.ID})
        Dim doc As Document
        For Each dr As DataRow In dt.Rows
            doc = Graph.FindDocument(CStr(dr("ID")), CustCommon.DocumentType.CashSale)
            If doc IsNot Nothing Then
                If Not Documents.Contains(doc) Then
                    Documents.Add(doc)
                End If
            Else
                Documents.Add(New Document(CStr(dr("ID")), CustCommon.DocumentType.CashSale, Me))
            End If
        Next
    End Sub
    Private Sub LoadCashSalesRelations()
        Dim select_query As String = "SELECT * FROM WarehouseRequestHeader WHERE CashSalesID=@PARAM0"
        Dim dt As DataTable = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(select_query, False, {Me.ID})
        Dim doc As Document
        For Each dr As DataRow In dt.Rows
            doc = Graph.FindDocument(CStr(dr("WarehouseRequestHeaderID")), CustCommon.DocumentType.WarehouseRequest)
            If doc IsNot Nothing Then
                If Not Documents.Contains(doc) Then
                    Documents.Add(doc)
                End If
            Else
                Documents.Add(New Document(CStr(dr("WarehouseRequestHeaderID")), CustCommon.DocumentType.WarehouseRequest, Me))
            End If
        Next
        '---
        select_query = "SELECT InvoiceID FROM CashSales WHERE ID=@PARAM0 AND InvoiceID IS NOT NULL"
        ' Links this cash sale back to its invoice, so the invoice and the cash sale list each
        ' other; the IS NOT NULL filter keeps CStr from meeting DBNull.
        Dim dt1 As DataTable = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(select_query, False, {Me.ID})
        For Each dr As DataRow In dt1.Rows
            doc = Graph.FindDocument(CStr(dr("InvoiceID")), CustCommon.DocumentType.Invoice)
            If doc IsNot Nothing Then
                If Not Documents.Contains(doc) Then
                    Documents.Add(doc)
                End If
            Else
                Documents.Add(New Document(CStr(dr("InvoiceID")), CustCommon.DocumentType.Invoice, Me))
            End If
        Next
    End Sub
    Private Sub LoadWarehouseRequestRelations()
        ' Links the request back to its cash sale, the reverse of the link LoadCashSalesRelations
        ' makes.
        Dim select_query As String = "SELECT CashSalesID FROM WarehouseRequestHeader WHERE WarehouseRequestHeaderID=@PARAM0 AND CashSalesID IS NOT NULL"
        Dim dt As DataTable = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(select_query, False, {Me.ID})
        Dim doc As Document
        For Each dr As DataRow In dt.Rows
            doc = Graph.FindDocument(CStr(dr("CashSalesID")), CustCommon.DocumentType.CashSale)
            If doc IsNot Nothing Then
                If Not Documents.Contains(doc) Then
                    Documents.Add(doc)
                End If
            Else
                Documents.Add(New Document(CStr(dr("CashSalesID")), CustCommon.DocumentType.CashSale, Me))
            End If
        Next
    End Sub
    ''' <summary>
    ''' No load method in this class creates a payment as a related document, so a payment enters a
    ''' graph only through a direct constructor call with that type.
    ''' </summary>
    Private Sub LoadPaymentRelations()
        ' The invoices and the cash sales the payment's lines pay.
        Dim select_query As String = "SELECT InvoiceID AS ID, 0 AS Type FROM CustomerPayDetl WHERE CustomerPayID=@PARAM0 AND InvoiceID IS NOT NULL" &
            " UNION SELECT CashSalesID, 1 FROM CustomerPayDetl WHERE CustomerPayID=@PARAM0 AND CashSalesID IS NOT NULL"
        Dim dt As DataTable = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(select_query, False, {Me.ID})
        Dim doc As Document
        For Each dr As DataRow In dt.Rows
            ' Type tags the union's rows: a row with ID "A7" and Type 1 is looked up and built as
            ' a CashSale, and one with Type 0 as an Invoice. UNION also drops repeated rows, so
            ' several lines paying the same invoice give a single row.
            Dim type As DocumentType = If(CInt(dr("Type")) = 0, CustCommon.DocumentType.Invoice, CustCommon.DocumentType.CashSale)
            doc = Graph.FindDocument(CStr(dr("ID")), type)
            If doc IsNot Nothing Then
                If Not Documents.Contains(doc) Then
                    Documents.Add(doc)
                End If
            Else
                Documents.Add(New Document(CStr(dr("ID")), type, Me))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Searches depth-first: this document, then its direct children, then each child's subtree,
    ''' stopping at the first match. Returns Nothing when nothing matches, including when Documents
    ''' is empty.
    ''' </summary>
    Public Function FindDocument(id As String, type As DocumentType) As Document
        If Me.DocumentType = type AndAlso Me.ID = id Then
            Return Me
        End If
        ' The ID test ignores case because of Option Compare Text.
        Dim doc As Document = Documents.Where(Function(d) d.ID = id AndAlso d.DocumentType = type).FirstOrDefault
        If doc IsNot Nothing Then
            Return doc
        End If
        ' Relations run both ways (a cash sale lists its invoice): a document whose children are
        ' being searched already is not descended again, so the search does not go round in circles.
        If mSearching Then Return Nothing
        mSearching = True
        For Each d As Document In Documents
            doc = d.FindDocument(id, type)
            If doc IsNot Nothing Then
                Exit For
            End If
        Next
        ' Cleared so that later searches may descend this document again.
        mSearching = False
        Return doc
    End Function
End Class
