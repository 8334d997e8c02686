''' <summary>
''' Dialog that edits a PriceUpdate through data bindings set up on load, and closes with an OK
''' result only once a start date is set.
''' </summary>
Public Class frmPriceUpdate
    Public Property CurrentUpdate As PriceUpdate
    Sub New()
        InitializeComponent()
        CurrentUpdate = New PriceUpdate()
    End Sub
    Private Sub frmPriceUpdate_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The String.Empty null value shows a missing value as a blank box, and OnPropertyChanged
        ' writes each keystroke back into CurrentUpdate.
        txtAmount.DataBindings.Add("Text", CurrentUpdate, "Amount", True, DataSourceUpdateMode.OnPropertyChanged, String.Empty)
        txtCoeff.DataBindings.Add("Text", CurrentUpdate, "Coeff", True, DataSourceUpdateMode.OnPropertyChanged, String.Empty)
        txtPercent.DataBindings.Add("Text", CurrentUpdate, "Percent", True, DataSourceUpdateMode.OnPropertyChanged, String.Empty)
        dpStartDate.DataBindings.Add("Value", CurrentUpdate, "StartDate")
        txtCurrency.DataBindings.Add("Text", CurrentUpdate, "CurrencyID")
    End Sub

    Private Sub bntOK_Click(sender As Object, e As EventArgs) Handles bntOK.Click

        ' If StartDate still equals its type's default value, the warning is shown and
        ' DialogResult stays unset, so the modal form stays open.
        If CurrentUpdate IsNot Nothing AndAlso CurrentUpdate.StartDate = Nothing Then
            MessageBox.Show("Началната дата на валидност е задължителна!", "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            Me.DialogResult = DialogResult.OK
        End If
    End Sub
End Class
