''' <summary>
''' Gives each accounting document type a fixed short string code, so callers can compare and store
''' types by shared constants instead of repeating literal text.
''' </summary>
Public Class AccDocType
    Public Const Invoice As String = "Invoice"
    ''' <summary>
    ''' The code text is shortened and differs from the constant name, so match on the constant
    ''' rather than retyping the string.
    ''' </summary>
    Public Const SupplInvoice As String = "SupplInv"
    Public Const Protocol As String = "Protocol"
    ''' <summary>
    ''' A single code stands for both debit and credit memos.
    ''' </summary>
    Public Const DebitCreditMemo As String = "DCMemo"
    Public Const DebitCreditMemoSuppl As String = "DCMemoSupp"
    Public Const ProformInvoice As String = "Proform"
    Public Const ProformSupplInvoice As String = "SupplProf"
    Public Const CustomsEntry As String = "CustEntry"
    Public Const Insurance As String = "Insurance"
    Public Const PayRequest As String = "PayRequest"
    Public Const Payment As String = "Payment"
    Public Const SupplPayment As String = "SPayment"
    Public Const VoidSupplPayment As String = "VSPayment"
    Public Const WarehouseRequest As String = "WhRequest"
    Public Const TechOrder As String = "TechOrder"
    Public Const Receipt As String = "Receipt"
    Public Const CashOrder As String = "CashOrder"
    ''' <summary>
    ''' This code is all upper case, unlike the mixed-case codes above.
    ''' </summary>
    Public Const ImportPayRoll As String = "IMPPR"
End Class
