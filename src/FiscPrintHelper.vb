' Prints a fiscal receipt for an invoice on a fiscal printer reached through a late-bound object.
' CreateFiscBonFromInv maps the invoice's terms code to a payment type, then calls InitConn, which
' opens the device and stores its serial number. It then sends each line and one payment, and
' closes the device in a Finally. GetSalesUID builds a sale identifier from that serial and needs
' InitConn to have run first.
Option Compare Text
Imports RKbaseCommon
Public Class FiscPrintHelper
    ''' <summary>
    ''' Values passed to the printer's AddPayment. Only Cash and Card are chosen in this class.
    ''' </summary>
    Private Enum PaymentType
        Cash = 1
        Check = 2
        Talon = 3
        TalonExt = 4
        Pack = 5
        InternalService = 6
        Card = 7
        Reserve = 8
    End Enum

    Private mPrt As Object
    Private mPrtSerialID As String

    Private Sub InitConn()
        ' The printer driver of the host's fiscal device library; each receipt opens and closes it.
        If mPrt Is Nothing Then mPrt = New RKbaseFiscDev.FiscalPrinter()
        Dim ret As Integer = mPrt.InitEx(115200, 0, 0, "", "")
        mPrtSerialID = mPrt.GetSerialNumber()
    End Sub


    Public Sub CreateFiscBonFromInv(ByVal ds As RKbaseCommon.RKbaseDataSet)
        Dim no As Integer
        Dim Price As Double
        Dim BonTotal As Double
        Dim Meno As String
        Dim pType As PaymentType
        Dim fType As Object

        'determine paymenttype
        fType = ds.SafeGet("InvoiceMaster", "TermsCode", 0)
        ' Option Compare Text makes these tests case-insensitive. Any other code stops with a
        ' message before the printer is touched.
        If fType = "КЕШ" OrElse fType = "КНП" Then
            pType = PaymentType.Cash
        ElseIf fType = "ПОС" Then
            pType = PaymentType.Card
        Else
            pType = -1
        End If
        If pType < 0 Then
            MsgBox("Типа на плащане не позволява отпечетване на касов бон.", MsgBoxStyle.OkOnly, "DraroVo")
            Exit Sub
        End If

        ' InitConn sits outside the Try, so Close is only called once the device has been opened.
        InitConn()
        Try
        no = mPrt.StartBon(2, 0, 156, "Operator", "", 1, "", "", "", "", "", "", "", "")
        For Each row As DataRow In ds.Tables("InvoiceDetail").Rows
            If row.RowState = DataRowState.Deleted Then Continue For
            ' Near-zero quantities are skipped, which keeps the price division below from dividing
            ' by zero. Negative quantities still pass.
            If Math.Abs(CommonRES.GetDbl(row("Qty"))) <= 0.000000001 Then Continue For
            ' Unit price is AmountBGN × 1.2 / Qty, rounded to 2 decimals. For 10 over 7 units this
            ' gives 1.71, and BonTotal grows by 1.71 × 7 = 11.97, so the payment matches the
            ' printed lines.
            Price = RKbaseCommon.ExternalFunc.afRound(CommonRES.GetDbl(row("AmountBGN")) * 1.2 / CommonRES.GetDbl(row("Qty")), 2)
            mPrt.AddPLU(CommonRES.GetStr(row("EntityID")), ExternalFunc.afLeft(CommonRES.GetStr(row("EntityDesc")), 15), _
                        Price, CommonRES.GetDbl(row("Qty")), 2)
            BonTotal += Price * CommonRES.GetDbl(row("Qty"))
        Next row

        mPrt.AddPayment(pType, "xxx", BonTotal, 1)
        no = mPrt.EndBon
        Meno = mPrt.LastUniqueSellNo
        Finally
            mPrt.Close()
        End Try
    End Sub

    ''' <summary>
    ''' For example, serial "AB12", employee 7 and a highest logged OrderNum of 41 give
    ''' "AB12-0007-0000042".
    ''' </summary>
    Private Function GetSalesUID() As Object

        Dim strQuery As String = "select max(OrderNum) from  SalesLog where PrtSerialNum=@PARAM0"
        Dim MaxOrderNum As Integer = CommonRES.GetInt(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(strQuery, _
        mPrtSerialID))

        Return mPrtSerialID.ToString + "-" & CommonRES.CurrentUser.EmployeeID.ToString().PadLeft(4, "0"c) & _
            "-" & (MaxOrderNum + 1).ToString("0000000")

    End Function


End Class
