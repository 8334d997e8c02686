Option Compare Text

Partial Public Class Price

    ''' <summary>
    ''' The price at this level, or the converted base price when none is set: the same value as
    ''' Price(), under the name PriceHelper reads and writes.
    ''' </summary>
    Public Property PriceValue As Decimal?
        Get
            Return Me.Price
        End Get
        Set(ByVal value As Decimal?)
            Me.Price = value
        End Set
    End Property

    ''' <summary>
    ''' The unit cost a price lookup under a cost profile gives: the price of this level (see
    ''' PriceValue).
    ''' </summary>
    Public ReadOnly Property UnitCost As Decimal?
        Get
            Return Me.Price
        End Get
    End Property

End Class
