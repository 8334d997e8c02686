''' <summary>
''' Holds a price change as either a relative change, kept in sync as a percent and a multiplier, or
''' an absolute amount, never both. Setting the percent or multiplier derives the other and clears
''' the amount, and setting the amount clears both relative values. Each effective set raises all
''' three change events, multiplier first.
''' </summary>
Public Class PriceUpdate

    Public Event PercentChanged As EventHandler
    Public Event CoeffChanged As EventHandler
    Public Event AmountChanged As EventHandler

    Private mPercent, mCoeff, mAmount As Decimal?

    Public Property Percent As Decimal?
        Get
            Return mPercent
        End Get
        Set(value As Decimal?)
            ' Because of the HasValue test, a set is never skipped while the field is empty, so
            ' assigning Nothing still clears the other values and raises the events.
            If Not mPercent.HasValue OrElse Not Nullable.Equals(mPercent, value) Then
                mPercent = value

                ' For example, 25 gives (100 + 25) / 100 = 1.25, and Nothing gives a Nothing
                ' multiplier.
                mCoeff = (100.0 + mPercent) / 100.0
                mAmount = Nothing

                RaiseEvent CoeffChanged(Me, EventArgs.Empty)
                RaiseEvent PercentChanged(Me, EventArgs.Empty)
                RaiseEvent AmountChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public Property Coeff As Decimal?
        Get
            Return mCoeff
        End Get
        Set(value As Decimal?)
            If Not mCoeff.HasValue OrElse Not Nullable.Equals(mCoeff, value) Then
                mCoeff = value

                ' This reverses the percent formula, so 1.25 gives (1.25 - 1) * 100 = 25.
                mPercent = (mCoeff - 1) * 100.0
                mAmount = Nothing

                RaiseEvent CoeffChanged(Me, EventArgs.Empty)
                RaiseEvent PercentChanged(Me, EventArgs.Empty)
                RaiseEvent AmountChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public Property Amount As Decimal?
        Get
            Return mAmount
        End Get
        Set(value As Decimal?)
            If Not mAmount.HasValue OrElse Not Nullable.Equals(mAmount, value) Then
                mCoeff = Nothing
                mPercent = Nothing

                mAmount = value

                RaiseEvent CoeffChanged(Me, EventArgs.Empty)
                RaiseEvent PercentChanged(Me, EventArgs.Empty)
                RaiseEvent AmountChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property


    Public Property StartDate As Date
    Public Property CurrencyID As String

End Class
