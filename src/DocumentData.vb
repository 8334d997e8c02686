Option Compare Text

Namespace DocumentData

    ''' <summary>
    ''' Base of the document models (for example OrderDetail): an object over one DataRow, whose
    ''' properties read and write the row's columns.
    ''' </summary>
    Public Class ModelItem

        Private mDataRow As DataRow

        ''' <summary>
        ''' A model over a new row of an empty table of its own, for building an item before it is
        ''' attached to a document: DataRow can then be set to the document's row.
        ''' </summary>
        Public Sub New()
            Me.New(New DataTable().NewRow())
        End Sub

        ''' <summary>A model over the given row.</summary>
        Public Sub New(ByVal dr As DataRow)
            If dr Is Nothing Then Throw New ArgumentNullException(NameOf(dr))
            mDataRow = dr
        End Sub

        ''' <summary>The row the model reads and writes.</summary>
        Public Property DataRow As DataRow
            Get
                Return mDataRow
            End Get
            Set(value As DataRow)
                If value Is Nothing Then Throw New ArgumentNullException(NameOf(value))
                mDataRow = value
            End Set
        End Property

    End Class

End Namespace
