' Stand-in for the ERP's fiscal printer driver (RKbaseFiscDev): a plain device that keeps its fiscal
' journal in a text file instead of printing. The file is the setting FiscPrinter.File (by default
' fiscal-printer.txt in the temporary folder); the device's serial number is the setting
' FiscPrinter.SerialNumber. Each receipt gets the next number after the last one in the journal and a
' unique sale number serial-operator(4)-receipt(7).
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace RKbaseFiscDev

    Public Class FiscalPrinter
        Implements IDisposable

        Private Const RECEIPT_MARK As String = "RECEIPT "

        Private mJournal As String
        Private mOpen As Boolean
        Private mBon As List(Of String)
        Private mBonNo As Integer
        Private mBonTotal As Decimal
        Private mPaid As Decimal
        Private mUniqueSellNo As String = ""

        ''' <summary>The journal file the receipts are written to.</summary>
        Public ReadOnly Property JournalFile As String
            Get
                Return RKbaseCommon.CommonRes.ConfigStr("FiscPrinter.File", Path.Combine(Path.GetTempPath(), "fiscal-printer.txt"))
            End Get
        End Property

        ''' <summary>Opens the device (the journal file); the line parameters are noted in the journal. 0 on success.</summary>
        Public Function InitEx(ByVal baudRate As Integer, ByVal port As Integer, ByVal timeout As Integer, ByVal password As String, ByVal options As String) As Integer
            mJournal = JournalFile
            Dim dir = Path.GetDirectoryName(Path.GetFullPath(mJournal))
            If dir <> "" Then Directory.CreateDirectory(dir)
            mOpen = True
            Append(String.Format(CultureInfo.InvariantCulture, "OPEN {0:s} port {1} baud {2}", Date.Now, port, baudRate))
            Return 0
        End Function

        Public Function GetSerialNumber() As String
            CheckOpen()
            Return RKbaseCommon.CommonRes.ConfigStr("FiscPrinter.SerialNumber", "FP" & Environment.MachineName.ToUpperInvariant())
        End Function

        ''' <summary>
        ''' Opens a receipt and returns its number. uniqueSellNo, when empty, becomes
        ''' serial-operatorNo(4)-receiptNo(7); the text lines are printed under the header.
        ''' </summary>
        Public Function StartBon(ByVal bonType As Integer, ByVal flags As Integer, ByVal operatorNo As Integer, ByVal operatorName As String,
                                 ByVal uniqueSellNo As String, ByVal tillNo As Integer, ByVal ParamArray lines() As String) As Integer
            CheckOpen()
            If mBon IsNot Nothing Then Throw New InvalidOperationException("A receipt is already open.")
            mBonNo = LastReceiptNo() + 1
            mBonTotal = 0
            mPaid = 0
            mUniqueSellNo = If(String.IsNullOrEmpty(uniqueSellNo),
                               GetSerialNumber() & "-" & operatorNo.ToString("0000") & "-" & mBonNo.ToString("0000000"), uniqueSellNo)
            mBon = New List(Of String) From {
                String.Format(CultureInfo.InvariantCulture, "{0}{1} {2:s} type {3} till {4} operator {5} {6} USN {7}",
                              RECEIPT_MARK, mBonNo, Date.Now, bonType, tillNo, operatorNo, operatorName, mUniqueSellNo)}
            For Each l In lines
                If Not String.IsNullOrEmpty(l) Then mBon.Add("  " & l)
            Next
            Return mBonNo
        End Function

        ''' <summary>Sells qty of an article at price in the tax group; returns the line's amount in cents.</summary>
        Public Function AddPLU(ByVal code As String, ByVal name As String, ByVal price As Double, ByVal qty As Double, ByVal taxGroup As Integer) As Integer
            CheckBon()
            Dim amount = Math.Round(CDec(price) * CDec(qty), 2, MidpointRounding.AwayFromZero)
            mBonTotal += amount
            mBon.Add(String.Format(CultureInfo.InvariantCulture, "  {0,-10} {1,-15} {2,10:0.000} x {3,10:0.00} = {4,10:0.00} {5}",
                                   code, name, qty, price, amount, ChrW(AscW("A"c) + taxGroup - 1)))
            Return CInt(amount * 100)
        End Function

        ''' <summary>Pays amount by the payment type; returns what is still to pay in cents (negative: change).</summary>
        Public Function AddPayment(ByVal payType As Integer, ByVal text As String, ByVal amount As Double, ByVal flags As Integer) As Integer
            CheckBon()
            mPaid += Math.Round(CDec(amount), 2, MidpointRounding.AwayFromZero)
            mBon.Add(String.Format(CultureInfo.InvariantCulture, "  PAYMENT {0} {1} {2:0.00}", payType, text, amount))
            Return CInt((mBonTotal - mPaid) * 100)
        End Function

        ''' <summary>Closes the receipt into the journal and returns its number; a receipt not fully paid is refused.</summary>
        Public Function EndBon() As Integer
            CheckBon()
            If mPaid < mBonTotal Then Throw New InvalidOperationException(String.Format(CultureInfo.InvariantCulture,
                "Receipt {0} is not paid: total {1:0.00}, paid {2:0.00}.", mBonNo, mBonTotal, mPaid))
            mBon.Add(String.Format(CultureInfo.InvariantCulture, "  TOTAL {0:0.00} PAID {1:0.00} CHANGE {2:0.00}", mBonTotal, mPaid, mPaid - mBonTotal))
            mBon.Add("END " & mBonNo)
            File.AppendAllLines(mJournal, mBon, Encoding.UTF8)
            mBon = Nothing
            Return mBonNo
        End Function

        ''' <summary>The unique sale number of the last receipt opened.</summary>
        Public ReadOnly Property LastUniqueSellNo As String
            Get
                Return mUniqueSellNo
            End Get
        End Property

        ''' <summary>Closes the device; an open receipt is cancelled.</summary>
        Public Sub Close()
            If Not mOpen Then Return
            If mBon IsNot Nothing Then
                mBon.Add("CANCELLED " & mBonNo)
                File.AppendAllLines(mJournal, mBon, Encoding.UTF8)
                mBon = Nothing
            End If
            Append(String.Format(CultureInfo.InvariantCulture, "CLOSE {0:s}", Date.Now))
            mOpen = False
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        Private Function LastReceiptNo() As Integer
            Dim last = 0
            If File.Exists(mJournal) Then
                For Each l In File.ReadLines(mJournal, Encoding.UTF8)
                    If l.StartsWith(RECEIPT_MARK, StringComparison.Ordinal) Then
                        Dim n As Integer
                        If Integer.TryParse(l.Substring(RECEIPT_MARK.Length).Split(" "c)(0), n) Then last = Math.Max(last, n)
                    End If
                Next
            End If
            Return last
        End Function

        Private Sub Append(ByVal line As String)
            File.AppendAllText(mJournal, line & Environment.NewLine, Encoding.UTF8)
        End Sub

        Private Sub CheckOpen()
            If Not mOpen Then Throw New InvalidOperationException("The fiscal printer is not open (InitEx).")
        End Sub

        Private Sub CheckBon()
            CheckOpen()
            If mBon Is Nothing Then Throw New InvalidOperationException("No receipt is open (StartBon).")
        End Sub

    End Class

End Namespace
