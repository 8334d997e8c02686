' Collects the start of a payment: its type (check, cash or POS), date, a bank or cash account and
' an exchange rate. The caller sets CompanyID, Currency and optionally PaymentType before Load,
' which binds the type list and filters the bank lookup by company. Validating either account
' lookup loads its details from the database and stores that account's currency in mCurr. The OK
' handler then compares mCurr with Currency to decide whether a rate is required. With Option
' Compare Text, string comparisons such as the "cash" checks ignore case.
Option Compare Text

Public Class frmStartPay

    Public Property Currency As String
    Public Property CompanyID As Integer
    Private mPaymentType As String = "check"
    Private mCurr As String
    Public Property PaymentType As String
        Get
            ' Returns Nothing when no item is selected.
            Return CType(cmbPaymentType.SelectedItem, RKbaseControlLib.ListItem)?.ItemVal
        End Get
        Set(value As String)
            mPaymentType = value
            cmbPaymentType.SelectedValue = value
        End Set
    End Property

    Public ReadOnly Property PaymentDate As Date
        Get
            Return dtStartDate.Value
        End Get
    End Property

    Public ReadOnly Property BankAccountID As Integer
        Get
            Dim res As Integer
            ' Lookup text that is empty or not numeric yields 0.
            If Integer.TryParse(lkpBankAcc.Text, res) Then
                Return res
            End If
            Return 0
        End Get
    End Property

    Public ReadOnly Property CashAccKey As String
        Get
            Return RKbaseCommon.CommonRes.GetStr(lkCashAcc.BindingText)
        End Get
    End Property

    Public ReadOnly Property BankRate As Double
        Get
            Dim res As Double
            ' Text that is not a number, such as "abc", yields 0.0.
            If Double.TryParse(txtRate.Text, res) Then
                Return res
            End If
            Return 0.0
        End Get
    End Property

    Private Sub frmStartPay_Load(sender As Object, e As EventArgs) Handles Me.Load
        cmbPaymentType.DisplayMember = "ItemText"
        cmbPaymentType.ValueMember = "ItemVal"
        cmbPaymentType.DataSource = New List(Of RKbaseControlLib.ListItem) From {
            New RKbaseControlLib.ListItem(My.Resources.CustCommon.Check, "check"),
            New RKbaseControlLib.ListItem(My.Resources.CustCommon.Cash, "cash"),
            New RKbaseControlLib.ListItem(My.Resources.CustCommon.POS, "POS")
        }
        cmbPaymentType.SelectedValue = mPaymentType
        ' The date defaults to today except for one client setting, where the designer value
        ' stays.
        If RKbaseCommon.CommonRes.CurrentClient.Client <> RKbaseCommon.Client.Amalgam Then dtStartDate.Value = Date.Today
        lkpBankAcc.RowMember = "BankAccounts"
        lkpBankAcc.DisplayedFields = "BankAccountID,Currency,IBAN,BankName"
        lkpBankAcc.ColumnHeaders = My.Resources.CustCommon.Headers
        lkpBankAcc.BoundColumn = "BankAccountID"
        ' Shows only active accounts of the company; CompanyID must be set before Load, or the
        ' filter uses 0.
        lkpBankAcc.Filter = $"CompanyID={CompanyID} AND ISNULL(Inactive,0)=0"
        lkCashAcc.CompanyID = CompanyID
    End Sub

    Private Sub cmbPaymentType_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cmbPaymentType.SelectionChangeCommitted
        ' Check and POS both take this branch, so they enable the bank lookup and clear the cash
        ' account.
        If cmbPaymentType.SelectedValue <> "cash" Then
            lkpBankAcc.ReadOnly = False
            lkCashAcc.ReadOnly = True
            txtCashAccName.Text = ""
            lkCashAcc.Text = ""
        Else
            lkpBankAcc.ReadOnly = True
            lkCashAcc.ReadOnly = False
            lkpBankAcc.Text = ""
            txtBank.Text = ""
            txtBIC.Text = ""
            txtIBAN.Text = ""
        End If
    End Sub

    Private Sub lkpBankAcc_Validated(sender As Object, e As EventArgs) Handles lkpBankAcc.Validated
        Dim dt As New DataTable
        ' A found row fills the bank details and mCurr; no row clears them and the rate.
        dt = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select * from BankAccounts where BankAccountID=@PARAM0", False, lkpBankAcc.Text)
        If dt.Rows.Count > 0 Then
            txtBank.Text = RKbaseCommon.CommonRes.GetStr(dt.Rows(0)("BankName"))
            txtBIC.Text = RKbaseCommon.CommonRes.GetStr(dt.Rows(0)("BIC"))
            txtIBAN.Text = RKbaseCommon.CommonRes.GetStr(dt.Rows(0)("IBAN"))
            mCurr = RKbaseCommon.CommonRes.GetStr(dt.Rows(0)("Currency"))
        Else
            txtBank.Text = ""
            txtBIC.Text = ""
            txtIBAN.Text = ""
            txtRate.Text = ""
            mCurr = Nothing
        End If
    End Sub

    Private Sub lkpCashAcc_Validated(sender As Object, e As EventArgs) Handles lkCashAcc.Validated
        Dim dt As New DataTable
        ' The account is looked up for the payment date's year, so a later change of year is not
        ' re-queried.
        dt = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select * from AccountMaster where AccountKey=@PARAM0 and Year=@PARAM1", False, lkCashAcc.Text, dtStartDate.Value.Year)
        If dt.Rows.Count > 0 Then
            txtCashAccName.Text = RKbaseCommon.CommonRes.GetStr(dt.Rows(0)("AccountDescription"))
            ' mCurr is shared with the bank handler, so the most recently validated account sets
            ' it; a missing cash account leaves it unchanged.
            mCurr = RKbaseCommon.CommonRes.GetStr(dt.Rows(0)("Currency"))
        Else
            txtCashAccName.Text = ""
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Only the first failing check is shown, and setting DialogResult to None keeps the dialog
        ' from closing with that result.
        If PaymentType <> "cash" AndAlso lkpBankAcc.Text = Nothing Then
            MsgBox("Необходимо е да бъде въведена банкова сметка.",, "DraroVo")
            Me.DialogResult = DialogResult.None
        ElseIf PaymentType = "cash" AndAlso RKbaseCommon.CommonRes.GetStr(lkCashAcc.BindingText) = Nothing Then
            MsgBox("Необходимо е да бъде въведена каса.",, "DraroVo")
            Me.DialogResult = DialogResult.None
        ElseIf lkpBankAcc.Text <> Nothing And mCurr <> Currency Then
            Dim res As Double
            If txtRate.Text = Nothing Or Not Double.TryParse(txtRate.Text, res) Then
                MsgBox("Необходимо е да бъде въведен обменен курс.",, "DraroVo")
                Me.DialogResult = DialogResult.None
            End If
        ElseIf dtStartDate.Value = Nothing Then
            MsgBox("Необходимо е да бъде въведена дата на плащане.",, "DraroVo")
            Me.DialogResult = DialogResult.None
        End If
    End Sub
End Class
