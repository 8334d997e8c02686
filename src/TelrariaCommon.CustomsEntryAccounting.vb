' Posts the general-ledger journals for a customs entry, and for its linked transport invoice,
' from a loaded dataset. Journals already posted under the entry ID and the transport document ID
' are deleted first, so each run replaces them. Import entries then get these journals: goods
' valued from their supplier invoice lines with extra amounts added, customs duty, and a VAT pair
' that is posted and then partly reversed. The transport invoice journal is saved last, and the
' invoice and the entry are both marked closed.
Option Compare Text

Imports RKbaseCommon
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.ExternalFunc

Partial Public Class TelrariaCommon

#Region "Customs Entry Classification"

    Public Shared Function CustomsEntryCounting(ByVal ds As RKbaseDataSet) As Boolean
        ' The period check runs before any deletion, so nothing posted in a closed period is
        ' removed. The caller gets False.
        If IsYPClosed(ds.SafeGet("CustomsEntryHeader", "Date")) Then Return False
        Dim sqlStr As String = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
        ' Deleting first means rerunning the posting replaces the journals instead of duplicating
        ' them. When Type is not import, these deletions still happen, nothing is reposted, and
        ' the function returns True.
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sqlStr, GetStr(ds.SafeGet("CustomsEntryHeader", "ID")), "CustEntry")
        If ds.SafeGet("CustomsEntryHeader", "TransportDocID") <> Nothing Then
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sqlStr, GetStr(ds.SafeGet("CustomsEntryHeader", "TransportDocID")), "SupplInv")
        End If
        ' Header dimensions come from the dimension group merged with the main-dimension XML. The
        ' merged set is put on the credit lines and merged into every detail line's own
        ' dimensions.
        Dim dims As JournalDetailAttributeCollection = JournalDetailAttributeCollection.FromDimensionGroup(GetInt(ds.SafeGet("CustomsEntryHeader", "DimGroupID")))
        Dim md As JournalDetailAttributeCollection = JournalDetailAttributeCollection.FromXML(GetStr(ds.SafeGet("CustomsEntryHeader", "MainDimension")))
        dims.MergeDimensions(md, True)
        Dim oSupplInv As JournalHeader
        Dim oSupplInvCus As JournalHeader
        Dim oTransportInv As JournalHeader

        ' Under Option Compare Text this comparison ignores case, so "i" also selects the import
        ' branch.
        If ds.SafeGet("CustomsEntryHeader", "Type") = "I" Then
            oSupplInv = New JournalHeader("CustEntry", ds.SafeGet("CustomsEntryHeader", "ID"), ds.SafeGet("CustomsEntryHeader", "Date"), Nothing, ds.SafeGet("VIEW", "Reference"), "1")
            oSupplInvCus = New JournalHeader("CustEntry", ds.SafeGet("CustomsEntryHeader", "ID"), ds.SafeGet("CustomsEntryHeader", "Date"), Nothing, ds.SafeGet("VIEW", "Reference"), "1")
            Dim oSii As Object
            Dim TCustom As Double
            Dim lineAmount As Double

            TCustom = 0

            ' The transport invoice is posted again in place of its journals deleted above: its
            ' supplier is credited with the total, its VAT and its net amount (the forwarding
            ' account the goods' extra costs are credited from) are debited.
            If ds.SafeGet("CustomsEntryHeader", "TransportDocID") <> Nothing Then
                Dim oSupplAcc As Object
                oTransportInv = New JournalHeader("SupplInv", GetStr(ds.SafeGet("CustomsEntryHeader", "TransportDocID")), ds.SafeGet("SupplierInvoiceMaster", "InvoiceDate"), Nothing, "", "1")
                afFileLookUp("Partners", oSupplAcc, "SupplierAccKey", "PartnersID", ds.SafeGet("SupplierInvoiceMaster", "SupplierID"))
                oTransportInv.AddDetail(AccountHelper.CreditStr, GetStr(oSupplAcc), (ds.SafeGet("SupplierInvoiceMaster", "InvoiceAmt") + ds.SafeGet("SupplierInvoiceMaster", "VATAmt")) * ds.SafeGet("SupplierInvoiceMaster", "CurrencyRate"), ds.SafeGet("SupplierInvoiceMaster", "InvoiceAmt") + ds.SafeGet("SupplierInvoiceMaster", "VATAmt"), Nothing, 0, Nothing, Nothing)
                oTransportInv.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.PurchaseVATAccKey(1), ds.SafeGet("SupplierInvoiceMaster", "VATAmt") * ds.SafeGet("SupplierInvoiceMaster", "CurrencyRate"), ds.SafeGet("SupplierInvoiceMaster", "VATAmt") * ds.SafeGet("SupplierInvoiceMaster", "CurrencyRate"), Nothing, 0, Nothing, Nothing)
                oTransportInv.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ForwDeliveryAccKey"), ds.SafeGet("SupplierInvoiceMaster", "InvoiceAmt") * ds.SafeGet("SupplierInvoiceMaster", "CurrencyRate"), ds.SafeGet("SupplierInvoiceMaster", "InvoiceAmt") * ds.SafeGet("SupplierInvoiceMaster", "CurrencyRate"), Nothing, 0, Nothing, Nothing)
            End If

            For Each dr As DataRow In ds.Tables("CustomsEntryDetail").Rows
                If dr.RowState <> DataRowState.Deleted Then
                    Dim detDims As JournalDetailAttributeCollection = JournalDetailAttributeCollection.FromXML(GetStr(dr("Dimensions")))
                    detDims.MergeDimensions(dims, True)
                    ' afFileLookUp fills oSii with AccAmount and Qty from the supplier invoice
                    ' line that this customs line refers to.
                    afFileLookUp("SupplierInvoiceDetail", oSii, "AccAmount,Qty", "SupplierInvoiceDetailID", dr("InvoiceDetailID"))
                    If GetDbl(oSii("Qty")) > 0 Then
                        ' Values the customs quantity at the invoice line's unit cost. For
                        ' example, AccAmount 100, invoice Qty 4 and customs Qty 3 give 100/4*3 =
                        ' 75.00. A zero invoice quantity gives 0 and avoids a division by zero.
                        lineAmount = afRound(GetDbl(oSii("AccAmount")) / GetDbl(oSii("Qty")) * GetDbl(dr("Qty")), 2)
                    Else : lineAmount = 0
                    End If


                    TCustom += lineAmount

                    ' Each line debits its product account. TCustom collects the same amounts, so
                    ' the single forwarding credit after the loop can balance them.
                    oSupplInv.AddDetail(AccountHelper.DebitStr, GetStr(dr("ProdAccKey")), lineAmount, GetDbl(dr("Qty")), Nothing, 0, ds.SafeGet("EntityID", dr), detDims)
                    If GetDbl(dr("CustomAmount")) > 0 Then
                        ' Duty goes into a separate journal. Lines with no positive CustomAmount
                        ' add nothing to it.
                        oSupplInvCus.AddDetail(AccountHelper.DebitStr, GetStr(dr("ProdAccKey")), GetDbl(dr("CustomAmount")), 0, Nothing, 0, ds.SafeGet("EntityID", dr), detDims)
                    End If

                    ' Amounts of 0.001 or less are skipped. Larger ones are debited to the product
                    ' account and also added to TCustom.
                    If GetDbl(dr("AddAmount")) > 0.001 Then
                        oSupplInv.AddDetail(AccountHelper.DebitStr, GetStr(dr("ProdAccKey")), GetDbl(dr("AddAmount")), 0, Nothing, 0, ds.SafeGet("EntityID", dr), detDims)
                        TCustom += GetDbl(dr("AddAmount"))
                    End If

                End If
            Next
            ' This credit equals the sum of every debit in this journal, so the goods journal
            ' balances.
            oSupplInv.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "ForwDeliveryAccKey"), TCustom, TCustom, Nothing, 0, Nothing, dims)
            oSupplInv.Save()

            If oSupplInvCus.Details.Count > 0 Then
                ' The customs journal is saved only when at least one line carried duty. Its
                ' credit is the header's TotalCustom, not a sum of the line amounts.
                oSupplInvCus.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.CustomAccKey(1), GetDbl(ds.SafeGet("CustomsEntryHeader", "TotalCustom")), GetDbl(ds.SafeGet("CustomsEntryHeader", "TotalCustom")), Nothing, 0, Nothing, dims)
                oSupplInvCus.Save()
            End If


            'MOS
            oSupplInv = New JournalHeader("CustEntry", ds.SafeGet("CustomsEntryHeader", "ID"), ds.SafeGet("CustomsEntryHeader", "Date"), Nothing, "", "1")
            ' With TotalAmount 1000 and VATAmount 200, this journal credits import VAT with 1200
            ' and debits the MOS account with 1000 and purchase VAT with 200.
            oSupplInv.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.ImportVATAccKey(1), ds.SafeGet("CustomsEntryHeader", "TotalAmount") + ds.SafeGet("CustomsEntryHeader", "VATAmount"), ds.SafeGet("CustomsEntryHeader", "TotalAmount") + ds.SafeGet("CustomsEntryHeader", "VATAmount"), "", 0, "", Nothing)
            oSupplInv.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.MOSAccKey(1), ds.SafeGet("CustomsEntryHeader", "TotalAmount"), ds.SafeGet("CustomsEntryHeader", "TotalAmount"), "", 0, "", Nothing)
            oSupplInv.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.PurchaseVATAccKey(1), ds.SafeGet("CustomsEntryHeader", "VATAmount"), ds.SafeGet("CustomsEntryHeader", "VATAmount"), "", 0, "", Nothing)
            oSupplInv.Save()

            ' The reversal negates TotalAmount on both the MOS and import VAT sides. In the
            ' example, MOS ends at 0, import VAT stays credited with 200, and purchase VAT stays
            ' debited with 200.
            oSupplInv = New JournalHeader("CustEntry", ds.SafeGet("CustomsEntryHeader", "ID"), ds.SafeGet("CustomsEntryHeader", "Date"), "сторно разчети", "", "1")
            oSupplInv.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.MOSAccKey(1), -ds.SafeGet("CustomsEntryHeader", "TotalAmount"), -ds.SafeGet("CustomsEntryHeader", "TotalAmount"), "", 0, "", Nothing)
            oSupplInv.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.ImportVATAccKey(1), -ds.SafeGet("CustomsEntryHeader", "TotalAmount"), -ds.SafeGet("CustomsEntryHeader", "TotalAmount"), "", 0, "", Nothing)
            oSupplInv.Save()

            ' oTransportInv is set only when the entry has a transport document. The invoice is
            ' marked closed, and then its journal is saved.
            If oTransportInv IsNot Nothing Then
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update SupplierInvoiceMaster set AccStatus='Close' where SupplierInvoiceID=@PARAM0", ds.SafeGet("CustomsEntryHeader", "TransportDocID"))
                oTransportInv.Save()
            End If

            ' The entry is marked closed only after all of its journals have been saved.
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update CustomsEntryHeader set AccStatus='Close' where [ID]=@PARAM0", ds.SafeGet("CustomsEntryHeader", "ID"))
        End If

        ' True is returned for every entry whose period is open, whatever its Type.
        Return True
    End Function
#End Region

End Class
