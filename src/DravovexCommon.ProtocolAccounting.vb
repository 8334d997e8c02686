' Posts one accounting protocol, held in the dataset's AccProtocol row 0 and its AccProtocolDetail
' rows, to the general ledger. ProtocolCounting first works out the company, the month-end cut-off
' and the dimension sets. If the period is not closed, it deletes the protocol's earlier journals
' and builds JournalHeader entries chosen by the protocol Type, then sets AccStatus to 'Close'.
' Option Compare Text makes the Type string checks below case-insensitive.
Option Compare Text

Imports System.Data.SqlClient
Imports RKbaseCommon
Imports System.IO.Compression

Partial Public Class DravovexCommon : Inherits AlrenorCommon

    ''' <summary>
    ''' Returns False only when IsYPClosed reports the protocol date's period as closed. Every other
    ''' path returns True, including SCS, which posts nothing.
    ''' </summary>
    Public Shared Function ProtocolCounting(ByVal ds As RKbaseDataSet) As Boolean
        Dim companyID As Integer = 1
        ' The default of 1 stays unless CompanyID compares unequal to Nothing; under late binding
        ' a stored 0 also compares equal, so it keeps 1.
        If ds.SafeGet("AccProtocol", "CompanyID", 0) <> Nothing Then companyID = ds.SafeGet("AccProtocol", "CompanyID", 0)

        Dim Year As Integer = CDate(ds.SafeGet("AccProtocol", "Date", 0)).Year
        Dim Month As Integer = CDate(ds.SafeGet("AccProtocol", "Date", 0)).Month
        ' This is the last calendar day of the protocol month; a February date in a leap year
        ' gives day 29. The MOS branch uses it as the cut-off for account balances.
        Dim LastDayOfMonth As New Date(Year, Month, Date.DaysInMonth(Year, Month))

        Dim HeaderDimensions As JournalDetailAttributeCollection = JournalDetailAttributeCollection.FromDimensionGroup(CommonRes.GetInt(ds.SafeGet("AccProtocol", "DimGroupID", 0)))
        Dim HeaderComments As JournalDetailAttributeCollection = JournalDetailAttributeCollection.FromXML(CommonRes.GetStr(ds.SafeGet("AccProtocol", "MainDimension", 0)))
        ' Comment dimensions from the MainDimension XML are merged into the group's dimensions.
        ' That combined set is then merged into the partner dimension, which only the IncludeSJ
        ' and IncludeDJ journals use.
        HeaderDimensions.MergeDimensions(HeaderComments, True)
        Dim PartnerDim As JournalDetailAttributeCollection = GetPartnerDimension(CInt(ds.SafeGet("AccProtocol", "PartnersID", 0)))
        PartnerDim.MergeDimensions(HeaderDimensions, False)

        ' For a closed period it returns before the delete, so posted journals stay untouched.
        ' Otherwise it removes every journal this protocol posted earlier, so reposting replaces
        ' entries instead of duplicating them.
        If Not IsYPClosed(CDate(ds.SafeGet("AccProtocol", "Date", 0))) Then
            Dim str As String = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(str, CommonRes.GetStr(ds.SafeGet("AccProtocol", "ID", 0)), "Protocol")
        Else
            Return False
        End If

        If ds.SafeGet("AccProtocol", "Type", 0) = "PCA" Then
            Dim jh1 As New JournalHeader("Protocol", CStr(ds.SafeGet("AccProtocol", "ID", 0)), CDate(ds.SafeGet("AccProtocol", "Date", 0)), Nothing, CStr(ds.SafeGet("AccProtocol", "Notes", 0)), "1")
            ' For PCA, the VAT amount moves from the purchase VAT account to the CA purchase VAT
            ' account with equal debit and credit.
            jh1.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.PurchaseVATAccKey(companyID), CType(ds.SafeGet("AccProtocol", "VATAmount", 0), Double), CType(ds.SafeGet("AccProtocol", "VATAmount", 0), Double), "", 0, "")
            jh1.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.CAPurchaseVatAccKey(companyID), CType(ds.SafeGet("AccProtocol", "VATAmount", 0), Double), CType(ds.SafeGet("AccProtocol", "VATAmount", 0), Double), "", 0, "")
            jh1.Save()
        ElseIf ds.SafeGet("AccProtocol", "Type", 0) = "MOS" Then
            Dim jh1 As New JournalHeader("Protocol", CStr(ds.SafeGet("AccProtocol", "ID", 0)), CDate(ds.SafeGet("AccProtocol", "Date", 0)), Nothing, CStr(ds.SafeGet("AccProtocol", "Notes", 0)), "1")

            ' For MOS, the fixed account is debited with the total Amount, and each detail product
            ' account is credited at its average cost.
            jh1.AddDetail(AccountHelper.DebitStr, "6140-00001/01", CType(ds.SafeGet("AccProtocol", "Amount", 0), Double), CType(ds.SafeGet("AccProtocol", "Amount", 0), Double), "", 0, "")
            Dim saldo As Double
            Dim qty As Double
            For Each dr As DataRow In ds.Tables("AccProtocolDetail").Rows
                If dr.RowState <> DataRowState.Deleted Then
                    ' Deleted rows, and rows whose ProdAccKey or Amount equals Nothing, are
                    ' skipped. The credit itself uses Qty, not Amount.
                    If ds.SafeGet("ProdAccKey", dr) <> Nothing Then
                        If ds.SafeGet("Amount", dr) <> Nothing Then
                            ' AccountSaldo fills saldo and qty by reference as of month end. With
                            ' saldo 150 and qty 10, exitRate is 15, so a row with Qty 4 credits
                            ' 60. IIf evaluates saldo / qty even when qty rounds to zero, but that
                            ' Double result is discarded and the rate becomes 0.
                            AccountDAL.AccountSaldo(CStr(ds.SafeGet("ProdAccKey", dr)), LastDayOfMonth, saldo, qty, True, companyID, Nothing)
                            Dim exitRate As Double = CType(IIf(ExternalFunc.afRound(qty, 8) = 0, 0, saldo / qty), Double)
                            jh1.AddDetail(AccountHelper.CreditStr, CStr(ds.SafeGet("ProdAccKey", dr)), CDbl(ds.SafeGet("Qty", dr) * exitRate), CType(ds.SafeGet("Qty", dr), Double), Nothing, 0, CStr(ds.SafeGet("EntityID", dr)))
                        End If
                    End If
                End If
            Next
            jh1.Save()
        Else
            If ds.SafeGet("AccProtocol", "Type", 0) = "SCS" Then
                ' Returns before the status update at the end, so AccStatus is not set, although
                ' the delete above has already run.
                MsgBox("Не е наличен шаблон за осчетоводяване на този тип протокол!", MsgBoxStyle.OkOnly, "RedKey")
                Return True
            End If

            ' Sales journal: TotalAmt is debited to RCtVOPAccKey, Amount is credited to
            ' RDtVOPAccKey, and VATAmount is credited to sales VAT.
            If CType(ds.SafeGet("AccProtocol", "IncludeSJ", 0), Boolean) Then
                Dim jh1 As New JournalHeader("Protocol", CStr(ds.SafeGet("AccProtocol", "ID", 0)), CDate(ds.SafeGet("AccProtocol", "Date", 0)), Nothing, "", "1")
                jh1.AddDetail(AccountHelper.DebitStr, CStr(ds.SafeGet("VIEW", "RCtVOPAccKey", 0)), CDbl(ds.SafeGet("VIEW", "TotalAmt", 0)), CDbl(ds.SafeGet("VIEW", "TotalAmt", 0)), Nothing, 0, Nothing, PartnerDim)
                jh1.AddDetail(AccountHelper.CreditStr, CStr(ds.SafeGet("VIEW", "RDtVOPAccKey", 0)), CDbl(ds.SafeGet("AccProtocol", "Amount", 0)), CDbl(ds.SafeGet("VIEW", "RDtVOPQty", 0)), Nothing, 0, Nothing, PartnerDim)
                jh1.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.SalesVATAccKey(companyID), CType(ds.SafeGet("AccProtocol", "VATAmount", 0), Double), CType(ds.SafeGet("AccProtocol", "VATAmount", 0), Double), "", 0, "")
                jh1.Save()
            End If

            ' This purchase journal mirrors the sales one with sides swapped and purchase VAT, and
            ' needs a nonzero DCBase. Because And does not short-circuit, both fields are read.
            If ds.SafeGet("AccProtocol", "IncludeDJ", 0) _
                And ds.SafeGet("AccProtocol", "DCBase", 0) <> 0 Then
                Dim jh1 As New JournalHeader("Protocol", CStr(ds.SafeGet("AccProtocol", "ID", 0)), CDate(ds.SafeGet("AccProtocol", "Date", 0)), Nothing, "", "1")
                jh1.AddDetail(AccountHelper.CreditStr, CStr(ds.SafeGet("VIEW", "RCtVOPAccKey", 0)), CDbl(ds.SafeGet("VIEW", "TotalAmt", 0)), CDbl(ds.SafeGet("VIEW", "TotalAmt", 0)), Nothing, 0, Nothing, PartnerDim)
                jh1.AddDetail(AccountHelper.DebitStr, CStr(ds.SafeGet("VIEW", "RDtVOPAccKey", 0)), CDbl(ds.SafeGet("AccProtocol", "Amount", 0)), CDbl(ds.SafeGet("VIEW", "RDtVOPQty", 0)), Nothing, 0, Nothing, PartnerDim)
                jh1.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.PurchaseVATAccKey(companyID), CType(ds.SafeGet("AccProtocol", "VATAmount", 0), Double), CType(ds.SafeGet("AccProtocol", "VATAmount", 0), Double), "", 0, "")
                jh1.Save()
            End If
        End If

        ' Reached for PCA, MOS and the sales/purchase types, even when neither include flag is set
        ' and no journal was saved.
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update AccProtocol set AccStatus='Close' where ID=@PARAM0",
                                                      ds.SafeGet("AccProtocol", "ID", 0))

        Return True
    End Function


End Class
