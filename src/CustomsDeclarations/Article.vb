Namespace CustomsDeclarations
Public Class Article

    ''' <summary>
    ''' Part number or BOM number
    ''' </summary>
    Public Property ArticleNo() As Integer

    ''' <summary>
    ''' Mito who will distributed across CustomsDetails accordingly to details qty
    ''' </summary>
    Public Property TotalMito() As Decimal

    ''' <summary>
    ''' VAT (20%) of TotalMito which will distributed across CustomsDetails accordingly to details qty 
    ''' </summary>
    Public Property TotalVAT() As Decimal

    ''' <summary>
    ''' Sum of TransportMito and TransportVAT from all Details
    ''' </summary>
    ReadOnly Property Transport As Decimal
        Get
            Return Details.Sum(Function(d) d.TransportMito + d.TransportVAT)
        End Get
    End Property

    ''' <summary>
    ''' Details with differnt qty which correction (corr) Mito or VAT
    ''' </summary>
    Public Property Details() As List(Of CustomsDetail)

    Public Sub New(ByVal no As Integer, ByVal mito As Decimal, ByVal vat As Decimal)
        Me.Details = New List(Of CustomsDetail)
        Me.ArticleNo = no
        Me.TotalMito = mito
        Me.TotalVAT = vat
    End Sub

    ''' <summary>
    ''' Calculate partial mito for every CustomsDetails accordingly to qty 
    ''' </summary>
    Public Sub CalculateMito()

        ' Only the gap between TotalMito and the Mito the details already carry is spread.
        Dim orgMito As Decimal = Me.Details.Sum(Function(d) d.Mito)
        Dim qty As Integer = Me.Details.Sum(Function(d) d.Qty)
        Dim mito As Decimal = Me.TotalMito - orgMito
        Dim matoPartial As Decimal
        Dim mitoToSplit As Decimal = mito

        ' A gap of zero or less leaves every line unchanged.
        If mitoToSplit > 0 Then
            For Each det As CustomsDetail In Me.Details
                If mito <= 0 Then
                    Exit For
                End If

                'calculate partial
                matoPartial = Math.Round(mitoToSplit * det.Qty / qty, 2)
                ' Capping each share at the remainder keeps the lines from taking more than the
                ' gap in total.
                matoPartial = Math.Min(matoPartial, mito)

                '.AddMito can have correct (+ or -) value
                det.AddMito = det.AddMito + matoPartial

                mito = mito - matoPartial
            Next

            'if any difference add/remove it manually
            For Each det As CustomsDetail In Me.Details
                If mito <= 0 Then
                    Exit For
                End If

                ' Leftover cents go one per line, starting from the first line. In the example
                ' above, the first line ends with 3.34.
                det.AddMito = det.AddMito + 0.01D
                mito = mito - 0.01
            Next
        End If
    End Sub


    ''' <summary>
    ''' Calculate partial VAT for every CustomsDetails accordingly to qty 
    ''' </summary>
    Public Sub CalculateVAT()

        'first calculate fill vat which can have corrections
        For Each det As CustomsDetail In Me.Details
            ' VAT is 20% of each line's full base, including AddMito and corrections, so
            ' CalculateMito must run first.
            det.VAT = (det.Mito + det.AddMito + det.CorrAmount) * 0.2
        Next

        Dim orgVAT As Decimal = Me.Details.Sum(Function(d) d.VAT)
        Dim qty As Integer = Me.Details.Sum(Function(d) d.Qty)
        Dim vat As Decimal = Me.TotalVAT - orgVAT
        Dim vatPartial As Decimal
        Dim vatToSplit As Decimal = vat

        ' A VAT gap of zero or less exits here, so nothing is added.
        For Each det As CustomsDetail In Me.Details
            If vat <= 0 Then
                Exit For
            End If

            'calculate partial
            vatPartial = Math.Round(vatToSplit * det.Qty / qty, 2)
            vatPartial = Math.Min(vatPartial, vat)

            '.AddVAT can have correct (+ or -) value
            det.AddVAT = det.AddVAT + vatPartial

            vat = vat - vatPartial
        Next

        'if any difference add/remove it manuall
        For Each det As CustomsDetail In Me.Details
            If vat <= 0 Then
                Exit For
            End If

            det.AddVAT = det.AddVAT + 0.01D
            vat = vat - 0.01
        Next
    End Sub

End Class
End Namespace
