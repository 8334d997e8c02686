' Posts general-ledger journals for two kinds of purchase document held in an RKbaseDataSet:
' customs declarations and supplier invoices. Each function first clears or resets the document's
' earlier postings. It then builds JournalHeader objects with debit and credit details drawn from
' the dataset's header, detail and VIEW tables, saves them, and in several paths marks the
' document's AccStatus as 'Close' in the database. Option Compare Text makes every string
' comparison here case-insensitive, including the type checks and the Select Case on CountingType.
' Both functions return False when they stop early and True once they reach the end.
Option Compare Text

Imports RKbaseCommon
Imports RKbaseCommon.ArrayHepler

Partial Public Class DravovexCommon
    Inherits AlrenorCommon

    ''' <summary> 
    ''' Счетоводство на митнически декларации 
    ''' </summary> 
    Public Shared Function _CustomsEntryCounting(ByVal ds As RKbaseDataSet) As Boolean

        ' When the year period of the declaration date is closed, nothing is deleted or posted,
        ' and Exit Function leaves the Boolean result at its default of False.
        If TelrariaCommon.IsYPClosed(ds.SafeGet("CustomsEntryHeader", "Date", 0)) = False Then

            'първо вадим старите счетоводни записи по същата декларация 
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(
                "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1",
                CommonRes.GetStr(ds.SafeGet("CustomsEntryHeader", "ID", 0)), "CustEntry")
            ' The transport invoice's journal is keyed by TransportDocID under code "SupplInv", so
            ' it is cleared too. Both deletes run before the type check, so a declaration whose
            ' type is not "I" ends with its old journals removed, none written, and a result of
            ' True.
            If ds.SafeGet("CustomsEntryHeader", "TransportDocID", 0) <> Nothing Then
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(
                    "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1",
                    CommonRes.GetStr(ds.SafeGet("CustomsEntryHeader", "TransportDocID", 0)), "SupplInv")
            End If

            If ds.SafeGet("CustomsEntryHeader", "Type", 0) = "I" Then

                Dim JHead1, JHead2, JHead3 As JournalHeader
                Dim TotalAmount As Double
                Dim DefCustAccKey As Object, SupplierAccKey As String


                JHead1 = New JournalHeader("CustEntry", ds.SafeGet("CustomsEntryHeader", "ID", 0), ds.SafeGet("CustomsEntryHeader", "Date", 0), Nothing,
                                           ds.SafeGet("VIEW", "Reference", 0), "1")

                JHead2 = New JournalHeader("CustEntry", ds.SafeGet("CustomsEntryHeader", "ID", 0), ds.SafeGet("CustomsEntryHeader", "Date", 0), Nothing,
                                           ds.SafeGet("VIEW", "Reference", 0), "1")

                If ds.SafeGet("CustomsEntryHeader", "TransportDocID", 0) <> Nothing Then
                    ' This journal is dated by the supplier invoice date from
                    ' SupplierInvoiceMaster row 0, not by the declaration date.
                    JHead3 = New JournalHeader("SupplInv", ds.SafeGet("CustomsEntryHeader", "TransportDocID", 0), ds.SafeGet("SupplierInvoiceMaster", "InvoiceDate", 0), Nothing,
                                               "", "1")

                    ExternalFunc.afFileLookUp("Partners", DefCustAccKey, "SupplierAccKey", "PartnersID", ds.SafeGet("SupplierInvoiceMaster", "SupplierID", 0))
                    ' The partner's own SupplierAccKey wins, and the global SupplierAccKey setting
                    ' is the fallback. If both are empty, the exception aborts the posting after
                    ' the deletes above have already run.
                    SupplierAccKey = If(CommonRes.GetStr(DefCustAccKey) <> Nothing, CommonRes.GetStr(DefCustAccKey), CommonRes.SettingStr("SupplierAccKey"))
                    If SupplierAccKey = Nothing Then Throw New Exception("Недефинирана сметка на доставчик по транспортна фактура.")
                    ' The supplier is credited with the gross invoice value. For example,
                    ' InvoiceAmt 100, VATAmt 20 and CurrencyRate 1.95583 give 234.70 as the first
                    ' amount and the unconverted 120 as the second.
                    JHead3.AddDetail(AccountHelper.CreditStr, SupplierAccKey,
                                     (ds.SafeGet("SupplierInvoiceMaster", "InvoiceAmt", 0) + ds.SafeGet("SupplierInvoiceMaster", "VATAmt", 0)) * ds.SafeGet("SupplierInvoiceMaster", "CurrencyRate", 0),
                                     ds.SafeGet("SupplierInvoiceMaster", "InvoiceAmt", 0) + ds.SafeGet("SupplierInvoiceMaster", "VATAmt", 0), "", 0, "", Nothing)
                    ' Both amounts of the VAT debit are the converted VAT, for example 20 ×
                    ' 1.95583 = 39.12.
                    JHead3.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.PurchaseVATAccKey(ds.SafeGet("SupplierInvoiceMaster", "CompanyID", 0)),
                                     ds.SafeGet("SupplierInvoiceMaster", "VATAmt", 0) * ds.SafeGet("SupplierInvoiceMaster", "CurrencyRate", 0), ds.SafeGet("SupplierInvoiceMaster", "VATAmt", 0) * ds.SafeGet("SupplierInvoiceMaster", "CurrencyRate", 0), "", 0, "", Nothing)
                End If


                ' Rows with RowState Deleted are skipped because reading their fields would throw.
                ' Only a positive CustomAmount produces a debit, on that row's own product account
                ' and entity.
                For Each row As DataRow In ds.Tables("CustomsEntryDetail").Rows

                    If row.RowState <> DataRowState.Deleted Then
                        If CommonRes.GetDbl(row("CustomAmount")) > 0 Then
                            JHead2.AddDetail(AccountHelper.DebitStr, CommonRes.GetStr(row("ProdAccKey")),
                                             CommonRes.GetDbl(row("CustomAmount")), 0, Nothing, 0, ds.SafeGet("EntityID", row), Nothing)
                        End If
                    End If


                Next

                ' The balancing credit uses the header's TotalCustom rather than the sum of the
                ' debits. The journal is saved only when at least one detail row qualified.
                If JHead2.Details.Count > 0 Then
                    JHead2.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.CustomAccKey(ds.SafeGet("CustomsEntryHeader", "CompanyID", 0)),
                                     ds.SafeGet("CustomsEntryHeader", "TotalCustom", 0), ds.SafeGet("CustomsEntryHeader", "TotalCustom", 0), "", 0, "", Nothing)
                    JHead2.Save()
                End If

                ' Import VAT is moved from the company's import VAT account to its purchase VAT
                ' account, with the same VATAmount on both sides.
                JHead1 = New JournalHeader("CustEntry", ds.SafeGet("CustomsEntryHeader", "ID", 0), ds.SafeGet("CustomsEntryHeader", "Date", 0), Nothing, "", "1")
                JHead1.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.ImportVATAccKey(ds.SafeGet("CustomsEntryHeader", "CompanyID", 0)),
                                 ds.SafeGet("CustomsEntryHeader", "VATAmount", 0), ds.SafeGet("CustomsEntryHeader", "VATAmount", 0), "", 0, "", Nothing)

                JHead1.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.PurchaseVATAccKey(ds.SafeGet("CustomsEntryHeader", "CompanyID", 0)),
                                 ds.SafeGet("CustomsEntryHeader", "VATAmount", 0), ds.SafeGet("CustomsEntryHeader", "VATAmount", 0), "", 0, "", Nothing)

                JHead1.Save()

                ' The declaration is marked Close only for type "I", after the duty and VAT
                ' journals are saved.
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(
                    "update CustomsEntryHeader set AccStatus='Close' where [ID]=@PARAM0", ds.SafeGet("CustomsEntryHeader", "ID", 0))


            End If

        Else

            Exit Function

        End If

        Return True

    End Function

    'Счетоводство на КФВ 
    Public Shared Function SupplInvoiceCounting(ByVal ds As RKbaseDataSet) As Boolean

        ' CompanyID is read once here and passed to the distribution and VOP/Import helpers.
        Dim CompanyID As Integer = ds.SafeGet("SupplierInvoiceMaster", "CompanyID", 0)
        Dim MainDim, MainDimIDColl As JournalDetailAttributeCollection
        Dim DistrInvoice As Boolean

        ' If the reset helper reports False, the function returns False without posting anything.
        If TelrariaCommon.SupplInvResetCounting(ds) = False Then Exit Function

        ' This check runs after the reset call, so a rejected invoice still goes through the reset
        ' but gets no new journal, and the result is False.
        If ds.SafeGet("SupplierInvoiceMaster", "SecurityStatus", 0) = "REJECTED" Then Exit Function

        ' The main dimensions are built in two steps: first the dimension group, then the
        ' MainDimension XML merged into it. MainDimIDColl feeds the detail lines, and the
        ' partner's dimensions merged with it give PartnerAttributes for the supplier-side lines.
        MainDimIDColl = JournalDetailAttributeCollection.FromDimensionGroup(CommonRes.GetInt(ds.SafeGet("SupplierInvoiceMaster", "DimGroupID", 0)))

        MainDim =
            JournalDetailAttributeCollection.FromXML(CommonRes.GetStr(ds.SafeGet("SupplierInvoiceMaster", "MainDimension", 0)))

        MainDimIDColl.MergeDimensions(MainDim, True)

        Dim PartnerAttributes As JournalDetailAttributeCollection = TelrariaCommon.GetPartnerDimension(ds.SafeGet("SupplierInvoiceMaster", "SupplierID", 0))

        PartnerAttributes.MergeDimensions(MainDimIDColl, False)

        ' The invoice counts as distributed only when the optional InvoicesToDist table exists and
        ' has rows.
        If ds.Tables.Contains("InvoicesToDist") AndAlso ds.Tables("InvoicesToDist").Rows.Count > 0 Then DistrInvoice = True

        ' One main journal header comes from the helper and is shared by every branch below.
        Dim JHead As JournalHeader = TelrariaCommon.GetSupplInvMainJHeader(ds)

        ' CountingType values not listed here post nothing and still return True.
        Select Case ds.SafeGet("SupplierInvoiceMaster", "CountingType", 0)
            Case "BG", "BGNoVAT", "BGCA"
                ' Advance invoices (type "A") are handed to SupplInvAdvCounting, and no Save call
                ' follows them in this function.
                If ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0) = "A" Then

                    TelrariaCommon.SupplInvAdvCounting(ds, JHead, PartnerAttributes)

                Else

                    If Not DistrInvoice AndAlso
                       CommonRes.InList(ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0), "I", "S", "K", "D", "R") Then

                        ' Any proforma link row with AmountCoveredFromInv above zero routes
                        ' posting through SupplRelProformCounting instead of head plus detail
                        ' counting. The SupplierInvoiceToProform table must be present in ds.
                        If ds.Tables("SupplierInvoiceToProform").Select("AmountCoveredFromInv>0").Length = 0 Then
                            TelrariaCommon.SupplierInvoiceHeadCounting(ds, JHead, PartnerAttributes)
                            TelrariaCommon.SupplierInvoiceDetailTableCounting(ds, JHead,
                                                                           ds.Tables("SupplierInvoiceDetail").Select().ToList, MainDimIDColl)
                        Else
                            TelrariaCommon.SupplRelProformCounting(ds, JHead, MainDimIDColl, PartnerAttributes)
                        End If

                        JHead.Save()

                    Else

                        If Not DistrInvoice Then

                            TelrariaCommon.SupplProformCounting(ds, JHead, MainDimIDColl, PartnerAttributes)
                            JHead.Save()

                        Else
                            ' The distribution path receives CompanyID and the partner dimensions
                            ' but not JHead, and no Save follows it here.
                            If DistrInvoice Then TelrariaCommon.DistribInvoice(ds, CompanyID, PartnerAttributes)

                        End If

                    End If

                End If

                ' Every BG, BGNoVAT and BGCA path, including the advance and distribution ones,
                ' ends by marking the invoice Close.
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(
                    "update SupplierInvoiceMaster set AccStatus='Close' where SupplierInvoiceID=@PARAM0", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0))

            Case "VOP", "VOPNoDJ", "Import"

                ' VOP, VOPNoDJ and Import posting is delegated to SupplInvVOPImportCounting, and
                ' no Close update is issued here for these types.
                SupplInvVOPImportCounting(ds, CompanyID, DistrInvoice, MainDimIDColl, PartnerAttributes)


            Case "FrwDeliv"

                ' Accounts and amounts come precomputed from VIEW row 0. The credit line passes
                ' SupplQtyCt as its second amount.
                JHead.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ForwDeliveryAccKey", 0), ds.SafeGet("VIEW", "ForwDeliveryAmtDt", 0), ds.SafeGet("VIEW", "ForwDeliveryAmtDt", 0),
                                Nothing, Nothing, Nothing, PartnerAttributes)
                JHead.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "SupplAccKey", 0), ds.SafeGet("VIEW", "SupplAmtCt", 0), ds.SafeGet("VIEW", "SupplQtyCt", 0),
                                Nothing, Nothing, Nothing, PartnerAttributes)
                JHead.Save()

                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(
                    "update SupplierInvoiceMaster set AccStatus='Close' where SupplierInvoiceID=@PARAM0", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0))

            Case "MOS"

                ' For MOS, the supplier credit and each detail debit carry zero as their first
                ' amount, and each debit passes the row's Qty as its second.
                JHead.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "SupplAccKey", 0), 0, 0,
                                Nothing, Nothing, Nothing, PartnerAttributes)

                For Each row As DataRow In ds.Tables("SupplierInvoiceDetail").Rows

                    If row.RowState <> DataRowState.Deleted Then
                        ' Rows without a ProdAccKey are skipped, and each remaining row's own XML
                        ' dimensions are merged with MainDimIDColl before posting.
                        If ds.SafeGet("ProdAccKey", row) <> Nothing Then

                            Dim DetailsAtrributes As JournalDetailAttributeCollection = JournalDetailAttributeCollection.FromXML(CommonRes.GetStr(row("Dimensions")))
                            DetailsAtrributes.MergeDimensions(MainDimIDColl, True)

                            JHead.AddDetail(AccountHelper.DebitStr, ds.SafeGet("ProdAccKey", row), 0, ds.SafeGet("Qty", row),
                                            Nothing, ds.SafeGet("AccExpenseCenterID", row), ds.SafeGet("EntityID", row), DetailsAtrributes)


                        End If
                    End If

                Next

                JHead.Save()


                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(
                    "update SupplierInvoiceMaster set AccStatus='Close' where SupplierInvoiceID=@PARAM0", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0))


        End Select


        ' This return is reached by every CountingType, including unlisted ones.
        Return True


    End Function


End Class
