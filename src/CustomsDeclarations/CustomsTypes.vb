Namespace CustomsDeclarations
Public Class CustomsDetail

    ''' <summary>
    ''' Quantity of the line. Article spreads the gaps of TotalMito and TotalVAT by this share
    ''' (Qty / sum of Qty), so it is a whole number like the sums Article builds from it.
    ''' </summary>
    Public Property Qty() As Integer

    ''' <summary>
    ''' Mito (customs duty) the line already carries before Article.CalculateMito
    ''' </summary>
    Public Property Mito() As Decimal

    ''' <summary>
    ''' Mito added to the line: its share of (TotalMito - sum of Mito), plus any correction
    ''' (+ or -) the caller puts in beforehand
    ''' </summary>
    Public Property AddMito() As Decimal

    ''' <summary>
    ''' Correction amount that belongs to the VAT base of the line
    ''' </summary>
    Public Property CorrAmount() As Decimal

    ''' <summary>
    ''' VAT of the line: Article.CalculateVAT sets it to (Mito + AddMito + CorrAmount) * 20%
    ''' </summary>
    Public Property VAT() As Decimal

    ''' <summary>
    ''' VAT added to the line: its share of (TotalVAT - sum of VAT), plus any correction
    ''' (+ or -) the caller puts in beforehand
    ''' </summary>
    Public Property AddVAT() As Decimal

    ''' <summary>
    ''' Mito of the transport cost that falls on the line (summed in Article.Transport)
    ''' </summary>
    Public Property TransportMito() As Decimal

    ''' <summary>
    ''' VAT of the transport cost that falls on the line (summed in Article.Transport)
    ''' </summary>
    Public Property TransportVAT() As Decimal

End Class
End Namespace
