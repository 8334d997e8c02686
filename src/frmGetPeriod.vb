''' <summary>
''' Dialog for choosing a date range. DateFrom and DateTo read and write straight through to the
''' embedded period control, which is initialised with "tm" when the form loads.
''' </summary>
Public Class frmGetPeriod
    Public Property DateFrom As Date
        Get
            Return CtlDatePeriod1.DateFrom
        End Get
        Set(value As Date)
            CtlDatePeriod1.DateFrom = value
        End Set
    End Property

    Public Property DateTo As Date
        Get
            Return CtlDatePeriod1.DateTo
        End Get
        Set(value As Date)
            CtlDatePeriod1.DateTo = value
        End Set
    End Property

    Private Sub frmGetPeriod_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CtlDatePeriod1.Init("tm")
    End Sub
End Class
