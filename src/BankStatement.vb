Option Compare Text

Imports System.Globalization
Imports CsvHelper.Configuration.Attributes

''' <summary>
''' A bank's CSV statement export as LorrobexCommon.GetBankStatement reads it: the checking
''' account's balances on the first and last day, its summary totals, credits and debits, and the
''' money-market account's balances and totals. Each list holds the records of one table of the
''' export.
''' </summary>
Public Class BankStatement
    Public Property CheckingBalancesFirstDay As List(Of BankStatementBalance) = New List(Of BankStatementBalance)
    Public Property CheckingBalancesLastDay As List(Of BankStatementBalance) = New List(Of BankStatementBalance)
    Public Property CheckingTotals As List(Of BankStatementTotal) = New List(Of BankStatementTotal)
    Public Property CheckingCredits As List(Of BankStatementCredit) = New List(Of BankStatementCredit)
    Public Property CheckingDebits As List(Of BankStatementDebit) = New List(Of BankStatementDebit)
    Public Property MMBalancesFirstDay As List(Of BankStatementBalance) = New List(Of BankStatementBalance)
    Public Property MMBalancesLastDay As List(Of BankStatementBalance) = New List(Of BankStatementBalance)
    Public Property MMTotals As List(Of BankStatementTotal) = New List(Of BankStatementTotal)
End Class

' The records map the CSV columns by header name (CsvHelper). Every table starts with the column
' "As of date"; the other headers are not given by the code that reads them, so each property
' accepts the usual spellings and is optional: a column the export lacks leaves it empty instead of
' failing the import, and columns without a property are skipped. Amounts may carry thousands
' separators, a currency sign or parentheses.

''' <summary>One balance line of an account (opening or closing balance of the day).</summary>
Public Class BankStatementBalance
    <Name("As of date", "As Of Date", "AsOfDate", "Date"), [Optional]>
    Public Property AsOfDate As Date?
    <Name("Account", "Account number", "Account Number", "Acct No", "AccountNumber"), [Optional]>
    Public Property Account As String
    <Name("Account name", "Account Name", "Acct Name", "AccountName"), [Optional]>
    Public Property AccountName As String
    <Name("Currency", "Currency code", "Currency Code"), [Optional]>
    Public Property Currency As String
    <Name("Balance type", "Balance Type", "Type", "Description", "BalanceType"), [Optional]>
    Public Property BalanceType As String
    <Name("Amount", "Balance", "Ledger balance", "Ledger Balance"), [Optional], NumberStyles(NumberStyles.Currency Or NumberStyles.AllowExponent)>
    Public Property Amount As Decimal?
End Class

''' <summary>One summary total of an account (for example "Total Checks Paid") with its amount and item count.</summary>
Public Class BankStatementTotal
    <Name("As of date", "As Of Date", "AsOfDate", "Date"), [Optional]>
    Public Property AsOfDate As Date?
    <Name("Account", "Account number", "Account Number", "Acct No", "AccountNumber"), [Optional]>
    Public Property Account As String
    <Name("Summary total", "Summary Total", "SummaryTotal", "Total", "Description"), [Optional]>
    Public Property SummaryTotal As String
    <Name("Amount", "Total amount", "Total Amount"), [Optional], NumberStyles(NumberStyles.Currency Or NumberStyles.AllowExponent)>
    Public Property Amount As Decimal?
    <Name("Item count", "Item Count", "ItemCount", "Items", "Count"), [Optional], NumberStyles(NumberStyles.Currency)>
    Public Property ItemCount As Decimal?
End Class

''' <summary>One credit (money in) of an account.</summary>
Public Class BankStatementCredit
    <Name("As of date", "As Of Date", "AsOfDate", "Date"), [Optional]>
    Public Property [Date] As Date
    <Name("Account", "Account number", "Account Number", "Acct No", "AccountNumber"), [Optional]>
    Public Property Account As String
    <Name("Text", "Transaction", "Description", "Tran Desc", "Transaction description", "Transaction Description"), [Optional]>
    Public Property Text As String
    <Name("Amount", "Credit amount", "Credit Amount", "Credit Amt"), [Optional], NumberStyles(NumberStyles.Currency Or NumberStyles.AllowExponent)>
    Public Property Amount As Decimal?
    <Name("Customer ref", "Customer Ref", "Customer reference", "Customer Reference", "Customer Ref No", "CustomerRef"), [Optional]>
    Public Property CustomerRef As String
    <Name("Bank ref", "Bank Ref", "Bank reference", "Bank Reference", "BankRef"), [Optional]>
    Public Property BankRef As String
End Class

''' <summary>One debit (money out) of an account; a paid check has Text "CHECK PAID" and its number in CustomerRef.</summary>
Public Class BankStatementDebit
    <Name("As of date", "As Of Date", "AsOfDate", "Date"), [Optional]>
    Public Property [Date] As Date
    <Name("Account", "Account number", "Account Number", "Acct No", "AccountNumber"), [Optional]>
    Public Property Account As String
    <Name("Text", "Transaction", "Description", "Tran Desc", "Transaction description", "Transaction Description"), [Optional]>
    Public Property Text As String
    <Name("Amount", "Debit amount", "Debit Amount", "Debit Amt"), [Optional], NumberStyles(NumberStyles.Currency Or NumberStyles.AllowExponent)>
    Public Property Amount As Decimal?
    <Name("Customer ref", "Customer Ref", "Customer reference", "Customer Reference", "Customer Ref No", "CustomerRef"), [Optional]>
    Public Property CustomerRef As String
    <Name("Bank ref", "Bank Ref", "Bank reference", "Bank Reference", "BankRef"), [Optional]>
    Public Property BankRef As String
End Class
