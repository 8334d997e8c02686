' Posts a supplier invoice held in an RKbaseDataSet as accounting journal entries.
' SupplInvoiceCounting is the entry point: it clears any earlier posting, builds the main
' dimension set, obtains a JournalHeader and chooses a posting path from CountingType and
' InvoiceType. The two protected helpers add lines to that same header, taking partner totals from
' the "VIEW" table and per-line values from SupplierInvoiceDetail. The caller saves the header
' afterwards. Option Compare Text makes the string comparisons and the Select Case below
' case-insensitive, so "rejected" also matches "REJECTED".
Option Compare Text
Imports System.Data.SqlClient

Imports RKbaseCommon
Imports RKbaseControlLib
Imports System.Windows.Forms
Imports System.Xml.XPath
Imports RKbaseControlLib.RKDataGridView
Imports Itenso.TimePeriod
Imports CustCommon.CompanySpecifics
Imports RKbaseLibrary
Imports RKbaseFiscDev
Imports System.Linq

Partial Public Class TelrariaCommon

    Inherits CompFuncs
#Region "Protected shared functions"
    ''' <summary>
    ''' Posts an invoice tied to proformas. It credits the supplier account, debits the proforma
    ''' account and then adds the purchase VAT and the detail-level lines. dimPart goes on the
    ''' partner-level lines, while dimGroups is merged into each detail row's own dimensions.
    ''' </summary>
    Protected Shared Sub SupplRelProformCounting(ds As RKbaseDataSet, jh As JournalHeader, dimGroups As JournalDetailAttributeCollection, dimPart As JournalDetailAttributeCollection)
        jh.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "SupplAccKey", 0), ds.SafeGet("VIEW", "SupplAmtCt", 0), ds.SafeGet("VIEW", "SupplQtyCt", 0), Nothing, 0, Nothing, dimPart) 'приходна сметка на партньора
        jh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "SupplProfAccKey", 0), ds.SafeGet("VIEW", "SupplProfAmtDt", 0), ds.SafeGet("VIEW", "SupplProfQtyDt", 0), Nothing, 0, Nothing, dimPart) 'дебит профактура
        ' The purchase VAT debit is skipped for BGNoVAT counting or when DCType is "N". It uses
        ' VATAmtDCBG as both amount and quantity and carries no dimensions.
        If (Not CommonRes.InList(ds.SafeGet("SupplierInvoiceMaster", "CountingType", 0), "BGNoVAT")) And (ds.SafeGet("SupplierInvoiceMaster", "DCType", 0) <> "N") Then
            jh.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.PurchaseVATAccKey(1), ds.SafeGet("VIEW", "VATAmtDCBG", 0), ds.SafeGet("VIEW", "VATAmtDCBG", 0), "", 0, "", Nothing)
        End If 'ddst по дебит

        For Each dr As DataRow In ds.Tables("SupplierInvoiceDetail").Rows
            ' Deleted rows are skipped because reading their current values would throw
            ' DeletedRowInaccessibleException.
            If dr.RowState = DataRowState.Deleted Then
                Continue For
            End If
            Dim dimDetails As JournalDetailAttributeCollection = JournalDetailAttributeCollection.FromXML(CommonRes.GetStr(dr("Dimensions"))) 'дименсии
            dimDetails.MergeDimensions(dimGroups, True) 'към дименсиите се добалят NoDC и VOPDistType от  dimGroups
            ' The tolerance keeps floating-point residue from producing a line. For example, a
            ' ProfAdjAmt of 0.00000005 is ignored, while 0.01 is posted.
            If Math.Abs(CommonRes.GetDbl(dr("ProfAdjAmt"))) > 0.0000001 Then
                jh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("ProdAccKey", dr), ds.SafeGet("ProfAdjAmt", dr), ds.SafeGet("ProfAdjQty", dr), Nothing, ds.SafeGet("AccExpenseCenterID", dr), ds.SafeGet("EntityID", dr), dimDetails)
                If ds.SafeGet("FinishAccKey", dr) <> Nothing Then
                    ' Details.Last is the debit just added, so FinishExpCounting receives that
                    ' exact line.
                    Dim jh1 As JournalDetail = jh.Details.Last
                    FinishExpCounting(jh, jh1, ds.SafeGet("FinishAccKey", dr), 0)
                End If
            End If
            ' This block is independent of the adjustment above, so a NoDC row with a nonzero
            ' ProfAdjAmt yields two debits to ProdAccKey. The second carries VATAmountBGN with
            ' zero quantity.
            If CommonRes.GetBool(dr("NoDC")) Then
                jh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("ProdAccKey", dr), (ds.SafeGet("VATAmountBGN", dr)), 0, Nothing, ds.SafeGet("AccExpenseCenterID", dr), ds.SafeGet("EntityID", dr), dimDetails)
                If ds.SafeGet("FinishAccKey", dr) <> Nothing Then
                    Dim jh1 As JournalDetail = jh.Details.Last
                    FinishExpCounting(jh, jh1, ds.SafeGet("FinishAccKey", dr), 0)
                End If
            End If
        Next

        ' The advance debit is added only when the view holds an advance amount.
        If ds.SafeGet("VIEW", "SupplAdvAmtDt", 0) <> Nothing Then 'дебит аванс
            jh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "SupplAdvAccKey", 0), ds.SafeGet("VIEW", "SupplAdvAmtDt", 0), ds.SafeGet("VIEW", "SupplAdvQtyDt", 0), Nothing, 0, Nothing, dimPart)
        End If


    End Sub
    ''' <summary>
    ''' Posts a plain proforma. It credits the proforma account with the view total and debits each
    ''' detail row's product account with its BGN amount and quantity.
    ''' </summary>
    Protected Shared Sub SupplProformCounting(ds As RKbaseDataSet, jh As JournalHeader, dimGroups As JournalDetailAttributeCollection, dimPart As JournalDetailAttributeCollection)
        jh.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "SupplProfAccKey", 0), ds.SafeGet("VIEW", "SupplProfAmtCt", 0), ds.SafeGet("VIEW", "SupplProfQtyCt", 0), Nothing, 0, Nothing, dimPart) 'приходна сметка на доставчика
        For Each dr As DataRow In ds.Tables("SupplierInvoiceDetail").Rows
            If dr.RowState = DataRowState.Deleted Then
                Continue For
            End If
            ' Rows without a product account are skipped. So are rows where both AmountBGN and Qty
            ' are empty, because a line with neither would carry nothing.
            If ds.SafeGet("ProdAccKey", dr) <> Nothing Then
                Dim dimDetails As JournalDetailAttributeCollection = JournalDetailAttributeCollection.FromXML(CommonRes.GetStr(dr("Dimensions")))
                dimDetails.MergeDimensions(dimGroups, True)
                If (ds.SafeGet("AmountBGN", dr) <> Nothing) OrElse (ds.SafeGet("Qty", dr) <> Nothing) Then
                    jh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("ProdAccKey", dr), ds.SafeGet("AmountBGN", dr), ds.SafeGet("Qty", dr), Nothing, ds.SafeGet("AccExpenseCenterID", dr), ds.SafeGet("EntityID", dr), dimDetails)
                    If ds.SafeGet("FinishAccKey", dr) <> Nothing Then
                        Dim jh1 As JournalDetail = jh.Details.Last
                        FinishExpCounting(jh, jh1, ds.SafeGet("FinishAccKey", dr), 0)
                    End If
                End If
            End If
        Next
        If ds.SafeGet("VIEW", "SupplAdvAmtDt", 0) <> Nothing Then 'дебит аванс
            jh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "SupplAdvAccKey", 0), ds.SafeGet("VIEW", "SupplAdvAmtDt", 0), ds.SafeGet("VIEW", "SupplAdvQtyDt", 0), Nothing, 0, Nothing, dimPart)
        End If


    End Sub
#End Region
#Region "Функции за счетоводно приключване"
    ''' <summary>
    ''' Returns False when the reset fails or the invoice is rejected. The reset runs before the
    ''' rejection check, so a rejected invoice still has its earlier posting cleared.
    ''' </summary>
    Public Shared Function SupplInvoiceCounting(ds As RKbaseDataSet) As Boolean
        If Not SupplInvResetCounting(ds) Then
            Return False
        End If
        If ds.SafeGet("SupplierInvoiceMaster", "SecurityStatus", 0) = "REJECTED" Then
            Return False
        End If
        Dim jh As JournalHeader
        ' The sequence counter handed to DistribInvoice starts at 1.
        Dim index As Integer = 1
        Dim dimMain As JournalDetailAttributeCollection
        Dim combined_dims, dimDetails As JournalDetailAttributeCollection
        Dim disinvoices As Boolean
        ' The main dimensions come from the master's dimension group, overlaid with the
        ' MainDimension XML. They are later merged into every detail row's dimensions.
        dimMain = JournalDetailAttributeCollection.FromDimensionGroup(CommonRes.GetInt(ds.SafeGet("SupplierInvoiceMaster", "DimGroupID", 0)))
        combined_dims = JournalDetailAttributeCollection.FromXML(CommonRes.GetStr(ds.SafeGet("SupplierInvoiceMaster", "MainDimension", 0)))
        dimMain.MergeDimensions(combined_dims, True)
        ' The presence of any row to distribute switches the BG and VOP paths to DistribInvoice in
        ' place of direct posting.
        If ds.Tables.Contains("InvoicesToDist") AndAlso ds.Tables("InvoicesToDist").Rows.Count > 0 Then
            disinvoices = True
        End If
        jh = GetSupplInvMainJHeader(ds)
        Select Case ds.SafeGet("SupplierInvoiceMaster", "CountingType", 0) 'изключено е разпред. на фактури
            ' BG-family invoices branch by type. Advance invoices ("A") go first. Then come
            ' invoice types without distribution, then remaining types as proformas, and finally
            ' distribution.
            Case "BG", "BGNoVAT", "BGCA" 'ф-ри от проф-ри
                If ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0) = "A" Then
                    SupplInvAdvCounting(ds, jh, dimMain)
                ElseIf Not disinvoices AndAlso CommonRes.InList(ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0), "I", "S", "K", "D", "R") Then 'инвоис фактура
                    ' An invoice is posted directly from its head and details when no proforma
                    ' link has AmountCoveredFromInv > 0. Otherwise it is posted against the
                    ' proforma account.
                    If ds.Tables("SupplierInvoiceToProform").Select("AmountCoveredFromInv>0").Length = 0 Then
                        SupplierInvoiceHeadCounting(ds, jh, dimMain)
                        SupplierInvoiceDetailTableCounting(ds, jh, ds.Tables("SupplierInvoiceDetail").Select().ToList(), dimMain)
                    Else
                        SupplRelProformCounting(ds, jh, dimMain, dimMain) ' в разпределение
                    End If
                    jh.Save()
                ElseIf Not disinvoices Then
                    SupplProformCounting(ds, jh, dimMain, dimMain) 'бг профактура
                    jh.Save()
                ElseIf disinvoices Then
                    ''Разпределението по фактури
                    DistribInvoice(ds, index, dimMain)
                End If
                ' AccStatus is set to 'Close' after whichever branch ran. This includes the
                ' distribution branch, which does not save jh here.
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update SupplierInvoiceMaster set AccStatus='Close' where SupplierInvoiceID=@PARAM0", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0))
            Case "VOP", "VOPNoDJ" 'ф-ри за авансово плащане
                ' VOPProtocolProcess runs for every VOP invoice, before the type check.
                VOPProtocolProcess(ds, disinvoices)
                ' Only advance invoices get direct supplier and advance lines here. A non-advance
                ' VOP invoice without distribution adds no lines but is still marked Close.
                If CommonRes.InList(ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0), "A") Then
                    jh.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "SupplAccKey", 0), ds.SafeGet("VIEW", "SupplAmtCt", 0), ds.SafeGet("VIEW", "SupplQtyCt", 0), Nothing, 0, Nothing, dimMain)
                    jh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "SupplAdvAccKey", 0), ds.SafeGet("VIEW", "SupplAdvAmtDt", 0), ds.SafeGet("VIEW", "SupplAdvQtyDt", 0), Nothing, 0, Nothing, dimMain)
                    jh.Save()
                ElseIf disinvoices Then
                    ''Разпределението по фактури
                    DistribInvoice(ds, index, dimMain)
                End If
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update SupplierInvoiceMaster set AccStatus='Close' where SupplierInvoiceID=@PARAM0", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0))
            Case "Import", "FrwDeliv"

                ' ForwDeliveryAmtDt is used as both amount and quantity on the forwarding debit.
                jh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ForwDeliveryAccKey", 0), ds.SafeGet("VIEW", "ForwDeliveryAmtDt", 0), ds.SafeGet("VIEW", "ForwDeliveryAmtDt", 0), Nothing, 0, Nothing, dimMain)
                jh.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "SupplAccKey", 0), ds.SafeGet("VIEW", "SupplAmtCt", 0), ds.SafeGet("VIEW", "SupplQtyCt", 0), Nothing, 0, Nothing, dimMain)
                jh.Save()
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update SupplierInvoiceMaster set AccStatus='Close' where SupplierInvoiceID=@PARAM0", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0))
            Case "MOS"
                ' MOS posts quantities only. The supplier credit has zero amount and quantity, and
                ' each detail debit has zero amount with the row's Qty.
                jh.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "SupplAccKey", 0), 0, 0, Nothing, 0, Nothing, dimMain)
                For Each dr As DataRow In ds.Tables("SupplierInvoiceDetail").Rows
                    If dr.RowState = DataRowState.Deleted Then
                        Continue For
                    End If
                    If ds.SafeGet("ProdAccKey", dr) <> Nothing Then
                        dimDetails = JournalDetailAttributeCollection.FromXML(CommonRes.GetStr(dr("Dimensions"))) 'дименсии
                        dimDetails.MergeDimensions(dimMain, True) 'към дименсиите се добалят NoDC и VOPDistType от  dimGroups
                        jh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("ProdAccKey", dr), 0, ds.SafeGet("Qty", dr), Nothing, ds.SafeGet("AccExpenseCenterID", dr), ds.SafeGet("EntityID", dr), dimDetails)
                    End If
                Next
                jh.Save()
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update SupplierInvoiceMaster set AccStatus='Close' where SupplierInvoiceID=@PARAM0", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0))

        End Select

        ' True is returned for any CountingType, including values matched by no Case. In that case
        ' nothing is posted or saved and AccStatus stays unchanged.
        Return True
    End Function

#End Region
End Class
