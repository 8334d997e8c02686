Imports RKbaseCommon
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.ExternalFunc

''' <summary>
''' None of the ICalculations members changes the dataset or row passed in; RecalcAmounts does.
''' </summary>
Public Class CommonCalcs
    Implements ICalculations

    ''' <summary>While True the calculations are off: RecalcAmounts leaves the document as it is.</summary>
    Public Property SupressCalcs As Boolean

    ''' <summary>True when the document's prices are calculated in code as its manager fills it, not in the form.</summary>
    Public Property CalculatePricesInDSManager As Boolean

    ''' <summary>
    ''' Recalculates an invoice document's amounts: a line without Amount gets Qty × UnitPrice less its
    ''' DiscountPerCent and DiscountAmt (and AmountBGN at the header's rate), the header InvAmtPlusDisc the lines
    ''' before discount; InvoiceAmt and VATAmt (InvoiceAmt × VATPct) only when not set yet.
    ''' </summary>
    Public Sub RecalcAmounts(ByRef ds As RKbaseDataSet)
        If SupressCalcs Then Exit Sub
        Dim rate As Double = GetDbl(ds.SafeGet("InvoiceMaster", "CurrencyRate"), 1)
        Dim gross, net As Double
        For Each dr As DataRow In ds.Tables("InvoiceDetail").Rows
            If dr.RowState = DataRowState.Deleted Then Continue For
            Dim lineGross As Double = GetDbl(dr("Qty")) * GetDbl(dr("UnitPrice"))
            If IsDBNull(dr("Amount")) Then
                dr("Amount") = afRound(lineGross * (1 - GetDbl(dr("DiscountPerCent")) / 100) - GetDbl(dr("DiscountAmt")), 2)
            End If
            If dr.Table.Columns.Contains("AmountBGN") AndAlso IsDBNull(dr("AmountBGN")) Then dr("AmountBGN") = afRound(GetDbl(dr("Amount")) * rate, 2)
            gross += lineGross
            net += GetDbl(dr("Amount"))
        Next
        ds.SafeSet(afRound(gross, 2), "InvoiceMaster", "InvAmtPlusDisc")
        If ds.SafeGet("InvoiceMaster", "InvoiceAmt") Is Nothing Then ds.SafeSet(afRound(net, 2), "InvoiceMaster", "InvoiceAmt")
        If ds.SafeGet("InvoiceMaster", "VATAmt") Is Nothing Then
            ds.SafeSet(afRound(GetDbl(ds.SafeGet("InvoiceMaster", "InvoiceAmt")) * GetDbl(ds.SafeGet("InvoiceMaster", "VATPct")) / 100, 2), "InvoiceMaster", "VATAmt")
        End If
    End Sub

    Public Sub DoCalculation(ByRef ds As RKbaseDataSet, ByVal FieldName As String, ByVal TableName As String, Optional ByRef dr As DataRow = Nothing) Implements ICalculations.DoCalculation
        Try

        Catch ex As Exception
            ' Failures are shown in a message box with the table and field name and are not
            ' rethrown, so callers never receive an exception from this method.
            MsgBox(ex.Message & vbCrLf & TableName & "; " & FieldName,, "DoCalculation")
        End Try
    End Sub

    Public Sub CalculateIndependentFields(ByVal TableName As String, ByRef ds As RKbaseDataSet, ByRef dr As DataRow) Implements ICalculations.CalculateIndependentFields

    End Sub

    Public Sub ReCalculateAll(ByVal TableName As String, ByRef ds As RKbaseDataSet, Optional dr As DataRow = Nothing) Implements ICalculations.ReCalculateAll

    End Sub

    Public Sub CallDE(ByRef ds As RKbaseDataSet, ByVal FieldName As String, ByVal TableName As String, Optional ByRef dr As DataRow = Nothing) Implements ICalculations.CallDE

    End Sub

    Public Sub AfterReport_MyReport(ByVal colFilters As Collection, ByVal Conn As SqlClient.SqlConnection) Implements ICalculations.AfterReport_MyReport
    End Sub

End Class
