''' <summary>
''' Dialog for editing one price entry. Either Init overload builds a PriceEdit, from an id or from
''' explicit price-list and component values, and then binds the form's controls to that object's
''' properties, so edits flow straight into CurrentEdit. IsSupplierPrice turns the supplier code and
''' description boxes on or off. OK closes the dialog with DialogResult.OK only when a start date is
''' set.
''' </summary>
Public Class frmPriceEdit
    Public Property CurrentEdit As PriceEdit

    Public Sub Init(id As Integer)
        CurrentEdit = New PriceEdit(id)

        BindControls()
    End Sub

    Private mIsSupplierPrice As Boolean
    Public Property IsSupplierPrice As Boolean
        Get
            Return mIsSupplierPrice
        End Get
        Set(value As Boolean)
            mIsSupplierPrice = value
            txtSupplierCode.Enabled = value
            txtSupplierDescription.Enabled = value
        End Set
    End Property

    Public Sub Init(priceListID As Integer, priceListName As String, currency As String, componentID As String, price As Decimal?, percent As Decimal?, startDate As Date?, parnerComponentCode As String, partnerComponentDescription As String)
        CurrentEdit = New PriceEdit(priceListID, priceListName, currency, componentID, price, percent, startDate, parnerComponentCode, partnerComponentDescription)

        BindControls()
    End Sub

    ''' <summary>
    ''' Bindings target whichever CurrentEdit exists at call time, so an Init overload must create
    ''' it first.
    ''' </summary>
    Private Sub BindControls()
        txtComponentID.DataBindings.Add("Text", CurrentEdit, "ComponentID")
        txtCurrency.DataBindings.Add("Text", CurrentEdit, "CurrencyID")
        txtPriceList.DataBindings.Add("Text", CurrentEdit, "PriceListName")
        txtSupplierCode.DataBindings.Add("Text", CurrentEdit, "PartnerComponentCode")
        txtSupplierDescription.DataBindings.Add("Text", CurrentEdit, "PartnerComponentDescription")
        ' With formatting on and String.Empty as the null value, a null price shows as an empty
        ' box; each keystroke updates the source.
        txtPrice.DataBindings.Add("Text", CurrentEdit, "Price", True, DataSourceUpdateMode.OnPropertyChanged, String.Empty)
        txtPercent.DataBindings.Add("Text", CurrentEdit, "Percent", True, DataSourceUpdateMode.OnPropertyChanged, String.Empty)
        dpStartDate.DataBindings.Add("Value", CurrentEdit, "StartDate", True, DataSourceUpdateMode.OnPropertyChanged, String.Empty)
        chbKeepFuture.DataBindings.Add("Checked", CurrentEdit, "KeepFuturePrices")
        dgFuturePrices.DataBindings.Add("DataSource", CurrentEdit, "FuturePrices")
        txtPriceBGN.DataBindings.Add("Text", CurrentEdit, "PriceBGN", True, DataSourceUpdateMode.OnPropertyChanged, String.Empty)
        txtCurrencyRate.DataBindings.Add("Text", CurrentEdit, "CurrencyRate")
    End Sub

    Private Sub bntOK_Click(sender As Object, e As EventArgs) Handles bntOK.Click
        ' Without a start date a warning appears and DialogResult stays unset, so the dialog
        ' remains open.
        If CurrentEdit IsNot Nothing AndAlso CurrentEdit.StartDate = Nothing Then
            MessageBox.Show("Началната дата на валидност е задължителна!", "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
