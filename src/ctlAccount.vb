' User control that shows an account's opening and closing balances and its debit and credit
' turnover, each as a quantity and an amount, for a date range. LoadData first looks up the
' account row, clears every field if none exists, and otherwise fills the fields from four
' AccountDAL calls.
Imports RKbaseCommon

Public Class ctlAccount
    Public Property AccountKey As String
    Public Property StartDate As Date
    Public Property EndDate As Date
    ''' <summary>
    ''' Defaults to 1 and is passed to every lookup in LoadData, so set it before calling.
    ''' </summary>
    Public Property CompanyID As Integer = 1
    Public Sub LoadData(accountKey As String, startDate As Date, endDate As Date)

        ' Only the start date's year is used to find the account row.
        Dim dt As DataTable = AccountDAL.GetAccount(startDate.Year, accountKey, CompanyID)

        ' With no account row, all nine boxes are blanked rather than showing zeros.
        If dt.Rows.Count = 0 Then
            txtStartSaldoQty.Text = ""
            txtStartSaldoBGN.Text = ""
            txtEndSaldoQty.Text = ""
            txtEndSaldoBGN.Text = ""
            txtDbQty.Text = ""
            txtDbBGN.Text = ""
            txtCrQty.Text = ""
            txtCrBGN.Text = ""
            txtUnitCode.Text = ""
        Else
            Dim startSaldoQty As Double
            Dim EndSaldoQty As Double
            Dim CrQty As Double
            Dim CrBGN As Double
            Dim DbQty As Double
            Dim DbBGN As Double
            Dim StartSaldoBGN As Double
            Dim EndSaldoBGN As Double
            AccountDAL.AccountSaldo(accountKey, startDate, StartSaldoBGN, startSaldoQty, False, CompanyID, Nothing)
            AccountDAL.AccountSaldo(accountKey, endDate, EndSaldoBGN, EndSaldoQty, True, CompanyID, Nothing)
            AccountDAL.AccountOborot(accountKey, startDate, endDate, CrBGN, CrQty, CompanyID, AccountHelper.CreditStr, Nothing)
            AccountDAL.AccountOborot(accountKey, startDate, endDate, DbBGN, DbQty, CompanyID, AccountHelper.DebitStr, Nothing)
            ' "n2" gives group separators and two decimals in the current culture, e.g. 1234.5
            ' becomes "1,234.50" under en-US.
            txtStartSaldoQty.Text = String.Format("{0:n2}", startSaldoQty)
            txtStartSaldoBGN.Text = String.Format("{0:n2}", StartSaldoBGN)
            txtEndSaldoQty.Text = String.Format("{0:n2}", EndSaldoQty)
            txtEndSaldoBGN.Text = String.Format("{0:n2}", EndSaldoBGN)
            txtDbQty.Text = String.Format("{0:n2}", DbQty)
            txtDbBGN.Text = String.Format("{0:n2}", DbBGN)
            txtCrQty.Text = String.Format("{0:n2}", CrQty)
            txtCrBGN.Text = String.Format("{0:n2}", CrBGN)
            ' The unit code comes from the first returned row only.
            txtUnitCode.Text = CommonRes.GetStr(dt.Rows(0)("Curr_Unit"))
        End If

    End Sub
End Class
