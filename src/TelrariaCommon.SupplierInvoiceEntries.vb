' Posts supplier invoices to the general ledger and keeps a linked VOP accounting protocol in step
' with them. Detail counting adds one debit line per invoice detail row, and head counting adds
' the supplier credit, the VAT debit and the advance debit to the same journal header passed in by
' the caller. VOPProtocolProcess rebuilds the AccProtocol record from the invoice and then runs
' client-specific protocol counting on it. SupplInvResetCounting removes earlier postings before a
' recount, but only while the accounting period is open. Option Compare Text makes literal checks
' such as = "K" or = "N" case-insensitive.
Option Compare Text

Imports RKbaseCommon
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.MSSqlHelper
Imports RKbaseCommon.ExternalFunc

Partial Public Class TelrariaCommon


#Region "Counting"

    ''' <summary>
    ''' Adds a debit per live detail row that has a ProdAccKey, is not transport and has an
    ''' AmountBGN. In VB's loose Object comparison a zero amount also equals Nothing, so such a row
    ''' is skipped. Each row's own Dimensions XML is merged with the dimension groups passed in.
    ''' </summary>
    Protected Shared Sub SupplierInvoiceDetailTableCounting(ByVal ds As RKbaseCommon.RKbaseDataSet, ByVal jh As JournalHeader,
          ByVal tableRows As List(Of DataRow), ByVal dimGroups As JournalDetailAttributeCollection)
        For Each row As DataRow In tableRows
            If row.RowState = DataRowState.Deleted Then
                Continue For
            End If
            Dim attributes As JournalDetailAttributeCollection = RKbaseCommon.JournalDetailAttributeCollection.FromXML(RKbaseCommon.CommonRes.GetStr(row("Dimensions")))
            attributes.MergeDimensions(dimGroups, True)
            If ds.SafeGet("ProdAccKey", row) <> Nothing AndAlso ds.SafeGet("IsTransport", row) = False Then
                Dim vatAmt As Double
                If ds.SafeGet("AmountBGN", row) <> Nothing Then
                    ' VAT is added to the line only when the row is NoDC or the master DCType is
                    ' "N". Otherwise the VAT goes through the separate VAT account line in
                    ' SupplierInvoiceHeadCounting.
                    If ds.SafeGet("NoDC", row) Or ds.SafeGet("SupplierInvoiceMaster", "DCType", 0) = "N" Then
                        vatAmt = ds.SafeGet("VATAmountBGN", row)
                    Else
                        vatAmt = 0
                    End If
                    ' A credit memo ("K") negates amount plus VAT and uses QtyDiff. For example,
                    ' AmountBGN 100 with VAT 20 on a NoDC row gives a debit of -120. A debit memo
                    ' ("D") keeps the sign but also uses QtyDiff, and all other types use Qty.
                    If ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0) = "K" Then
                        jh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("ProdAccKey", row), -(ds.SafeGet("AmountBGN", row) + vatAmt),
                                     ds.SafeGet("QtyDiff", row), Nothing, ds.SafeGet("AccExpenseCenterID", row), ds.SafeGet("EntityID", row), attributes)
                    ElseIf ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0) = "D" Then
                        jh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("ProdAccKey", row), ds.SafeGet("AmountBGN", row) + vatAmt,
                                     ds.SafeGet("QtyDiff", row), Nothing, ds.SafeGet("AccExpenseCenterID", row), ds.SafeGet("EntityID", row), attributes)
                    Else
                        jh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("ProdAccKey", row), ds.SafeGet("AmountBGN", row) + vatAmt,
                                     ds.SafeGet("Qty", row), Nothing, ds.SafeGet("AccExpenseCenterID", row), ds.SafeGet("EntityID", row), attributes)
                    End If
                    ' FinishExpCounting works on the line just added through Details.Last(), so it
                    ' must run directly after the AddDetail above and before any other line is
                    ' added.
                    If ds.SafeGet("FinishAccKey", row) <> Nothing Then
                        Dim jd As JournalDetail = jh.Details.Last()
                        FinishExpCounting(jh, jd, ds.SafeGet("FinishAccKey", row), GetDbl(row("AddAmount")))
                    End If
                    ' AddAmount becomes its own debit with zero quantity and expense center 0. The
                    ' 0.01 threshold ignores rounding residue in either sign.
                    If afABS(GetDbl(row("AddAmount"))) >= 0.01 Then
                        jh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("ProdAccKey", row), ds.SafeGet("AddAmount", row), 0, Nothing, 0,
                                        ds.SafeGet("EntityID", row), attributes)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Creates or rebuilds the VOP protocol for invoice, credit memo and debit memo types,
    ''' excluding Import counting. During distribution it does this only when the VIEW
    ''' PartialDistFlag is set. The manager uses the global helper's connection and transaction, so
    ''' the protocol save joins the invoice's transaction.
    ''' </summary>
    Protected Shared Sub VOPProtocolProcess(ByVal ds As RKbaseCommon.RKbaseDataSet, ByVal isDistrib As Boolean)
        Dim sql As String
        ''skip for some countig Type 10.12.2014
        If RKbaseCommon.CommonRes.InList(ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0), "I", "K", "D") _
           AndAlso ds.SafeGet("SupplierInvoiceMaster", "CountingType", 0) <> "Import" _
           AndAlso (Not isDistrib OrElse ds.SafeGet("VIEW", "PartialDistFlag", 0) = True) Then
            sql = "select ID from AccProtocol where InvoiceID=@PARAM0 and Type='VOP'"
            Dim dataRow As DataRow
            ' GetInt turns a missing row into 0, which sends control to the new-record branch.
            Dim protocolID As Integer = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0)))
            Dim manager As New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
            manager.Init("Accounting", "Protocol", New CommonCalcs())
            ' An existing protocol is reused and all its detail rows are marked deleted, so the
            ' save replaces the old details with the ones built below rather than adding to them.
            If protocolID > 0 Then
                manager.LoadRecord(protocolID, True)
                For Each protocolRow As DataRow In manager.DS.Tables("AccProtocolDetail").Rows
                    protocolRow.Delete()
                Next
            Else
                manager.LoadRecord(0, True)
                manager.AddNew(True)
            End If   ''SupplierInvoiceMaster
            manager.DS.SafeSet(ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0), "AccProtocol", "InvoiceID", 0)
            manager.DS.SafeSet(SupplInvAccDate(ds), "AccProtocol", "Date", 0)
            manager.DS.SafeSet(CompanyAccInfo.VATPct, "AccProtocol", "VATPct", 0)
            manager.DS.SafeSet(ds.SafeGet("SupplierInvoiceMaster", "SupplierID", 0), "AccProtocol", "PartnersID", 0)
            manager.DS.SafeSet(ds.SafeGet("SupplierInvoiceMaster", "CompanyID", 0), "AccProtocol", "CompanyID", 0)
            manager.DS.SafeSet(1, "AccProtocol", "IncludeSJ", 0)
            manager.DS.SafeSet(ds.SafeGet("SupplierInvoiceMaster", "DCType", 0), "AccProtocol", "DCType", 0)
            ' IncludeDJ is left unset for the VOPNoDJ counting type and for DCType "N".
            If Not InList(ds.SafeGet("SupplierInvoiceMaster", "CountingType", 0), "VOPNoDJ") _
               And ds.SafeGet("SupplierInvoiceMaster", "DCType", 0) <> "N" Then
                manager.DS.SafeSet(1, "AccProtocol", "IncludeDJ", 0)
            End If
            manager.DS.SafeSet(ds.SafeGet("SupplierInvoiceMaster", "ProductType", 0), "AccProtocol", "ProductType", 0)
            manager.DS.SafeSet(ds.SafeGet("SupplierInvoiceMaster", "DDSTermsID", 0), "AccProtocol", "DDSTermsID", 0)

            ' The supplier, advance, reverse VOP and forward delivery keys and amounts are copied
            ' into the protocol's VIEW table, so the protocol counting after the save works from
            ' the invoice's figures.
            manager.DS.SafeSet(ds.SafeGet("VIEW", "SupplAccKey", 0), "VIEW", "SupplAccKey", 0)
            manager.DS.SafeSet(ds.SafeGet("VIEW", "SupplQtyCt", 0), "VIEW", "SupplQtyCt", 0)
            manager.DS.SafeSet(ds.SafeGet("VIEW", "SupplAmtCt", 0), "VIEW", "SupplAmtCt", 0)

            manager.DS.SafeSet(ds.SafeGet("VIEW", "SupplAdvAccKey", 0), "VIEW", "SupplAdvAccKey", 0)
            manager.DS.SafeSet(ds.SafeGet("VIEW", "SupplAdvQtyDt", 0), "VIEW", "SupplAdvQtyDt", 0)
            manager.DS.SafeSet(ds.SafeGet("VIEW", "SupplAdvAmtDt", 0), "VIEW", "SupplAdvAmtDt", 0)

            manager.DS.SafeSet(ds.SafeGet("VIEW", "RCtVOPAccKey", 0), "VIEW", "RCtVOPAccKey", 0)
            manager.DS.SafeSet(ds.SafeGet("VIEW", "RCtVOPAmt", 0), "VIEW", "RCtVOPAmt", 0)

            manager.DS.SafeSet(ds.SafeGet("VIEW", "RDtVOPAccKey", 0), "VIEW", "RDtVOPAccKey", 0)
            manager.DS.SafeSet(ds.SafeGet("VIEW", "RDtVOPAmt", 0), "VIEW", "RDtVOPAmt", 0)
            manager.DS.SafeSet(ds.SafeGet("VIEW", "RDtVOPQty", 0), "VIEW", "RDtVOPQty", 0)

            manager.DS.SafeSet(ds.SafeGet("VIEW", "ForwDeliveryAccKey", 0), "VIEW", "ForwDeliveryAccKey", 0)
            manager.DS.SafeSet(ds.SafeGet("VIEW", "ForwDeliveryAmtDt", 0), "VIEW", "ForwDeliveryAmtDt", 0)

            manager.DS.SafeSet(ds.SafeGet("VIEW", "Reference", 0), "VIEW", "Reference", 0)

            manager.DS.SafeSet(ds.SafeGet("SupplierInvoiceMaster", "Notes", 0), "AccProtocol", "Notes", 0)
            manager.DS.SafeSet(ds.SafeGet("SupplierInvoiceMaster", "DimGroupID", 0), "AccProtocol", "DimGroupID", 0)
            manager.DS.SafeSet(ds.SafeGet("SupplierInvoiceMaster", "MainDimension", 0), "AccProtocol", "MainDimension", 0)

            ' The filter is the same as in detail counting, except that ProdAccKey is not required
            ' here. A row without an account still gets a protocol line.
            For Each drInvDetail As DataRow In ds.Tables("SupplierInvoiceDetail").Rows
                If drInvDetail.RowState <> DataRowState.Deleted _
                        AndAlso ds.SafeGet("AmountBGN", drInvDetail) <> Nothing _
                        AndAlso ds.SafeGet("IsTransport", drInvDetail) = False Then
                    dataRow = manager.DS.Tables("AccProtocolDetail").NewRow
                    dataRow.Item("InvoiceDetailID") = drInvDetail.Item("SupplierInvoiceDetailID")
                    dataRow.Item("EntityType") = drInvDetail.Item("EntityType")
                    dataRow.Item("EntityID") = drInvDetail.Item("EntityID")
                    If InList(ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0), "D", "K") Then
                        dataRow.Item("Qty") = drInvDetail.Item("QtyDiff")
                    Else
                        dataRow.Item("Qty") = drInvDetail.Item("Qty")
                    End If
                    ' For "K" the amount is the negated AmountBGN without AddAmount. For every
                    ' other type it is AmountBGN plus AddAmount.
                    dataRow.Item("Amount") = IIf(ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0) = "K",
                                                 -GetDbl(drInvDetail.Item("AmountBGN")),
                                                 drInvDetail.Item("AmountBGN") + GetDbl(drInvDetail.Item("AddAmount")))
                    ' For credit and debit memos the document-currency UnitPrice is converted with
                    ' the master CurrencyRate. For other types the price is derived from the local
                    ' amounts, for example (100 + 5) / 3 = 35.00. A zero Qty leaves UnitPrice
                    ' unset instead of dividing by zero.
                    If InList(ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0), "K", "D") Then
                        If Not IsDBNull(drInvDetail.Item("UnitPrice")) Then
                            dataRow.Item("UnitPrice") = drInvDetail.Item("UnitPrice") * ds.SafeGet("SupplierInvoiceMaster", "CurrencyRate", 0)
                        End If
                    ElseIf drInvDetail.Item("Qty") <> 0 Then
                        dataRow.Item("UnitPrice") = afRound((ds.SafeGet("AmountBGN", drInvDetail) + GetDbl(drInvDetail.Item("AddAmount"))) / drInvDetail.Item("Qty"), 2)
                    End If
                    dataRow.Item("ProdAccKey") = drInvDetail.Item("ProdAccKey")
                    dataRow.Item("FinishAccKey") = drInvDetail.Item("FinishAccKey")
                    dataRow.Item("Dimensions") = drInvDetail.Item("Dimensions")
                    manager.DS.Tables("AccProtocolDetail").Rows.Add(dataRow)
                End If
            Next
            ' The protocol is saved before counting, so the counting routines see the stored
            ' record. Clients not listed below keep the saved protocol but get no protocol
            ' journal.
            manager.Save()
            If CurrentClient.Client = RKBaseClients.Dravovex Then
                DravovexCommon.ProtocolCounting(manager.DS)
            ElseIf CurrentClient.Client = RKBaseClients.Alrenor Then
                AlrenorCommon.ProtocolCounting(manager.DS)
            ElseIf CurrentClient.Client = RKBaseClients.Telraria Then
                ProtocolCounting(manager.DS)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns False and deletes nothing when the year or period of the invoice's accounting date
    ''' is closed for the company. Otherwise it deletes every GL journal header that references this
    ''' invoice under the journal code for its type, and returns True.
    ''' </summary>
    Protected Shared Function SupplInvResetCounting(ByVal ds As RKbaseCommon.RKbaseDataSet) As Boolean
        Dim sql As String
        Dim counting As String
        If Not IsYPClosed(SupplInvAccDate(ds), ds.SafeGet("SupplierInvoiceMaster", "CompanyID", 0)) Then
            sql = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            ' The journal code depends on InvoiceType. Unlisted types fall back to "SupplProf",
            ' the same code used for "C" and "P".
            Select Case ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0)
                Case "I", "A"
                    counting = "SupplInv"
                Case "K", "D"
                    counting = "DCMemoSupp"
                Case "C", "P"
                    counting = "SupplProf"
                Case "S"
                    counting = "Insurance"
                Case "R"
                    counting = "PayRequest"
                Case Else
                    counting = "SupplProf"
            End Select
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, GetStr(ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0)), counting)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Posts an advance invoice: the supplier credit, the advance-account debit and, unless the
    ''' counting type is BGNoVAT, a purchase VAT debit. Unlike the other counting methods, it saves
    ''' the journal itself.
    ''' </summary>
    Protected Shared Sub SupplInvAdvCounting(ByVal ds As RKbaseCommon.RKbaseDataSet, ByVal jh As JournalHeader,
           ByVal dimensions As JournalDetailAttributeCollection)
        jh.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "SupplAccKey", 0), ds.SafeGet("VIEW", "SupplAmtCt", 0),
                     ds.SafeGet("VIEW", "SupplQtyCt", 0), Nothing, 0, Nothing, dimensions)
        jh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "SupplAdvAccKey", 0), ds.SafeGet("VIEW", "SupplAdvAmtDt", 0),
                     ds.SafeGet("VIEW", "SupplAdvQtyDt", 0), Nothing, 0, Nothing, dimensions)
        If Not InList(ds.SafeGet("SupplierInvoiceMaster", "CountingType", 0), "BGNoVAT") Then
            ' The VAT line has no dimensions. VATAmtDCBG is passed both as the amount and in the
            ' quantity position.
            jh.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.PurchaseVATAccKey(ds.SafeGet("SupplierInvoiceMaster", "CompanyID", 0)),
                                         ds.SafeGet("VIEW", "VATAmtDCBG", 0), ds.SafeGet("VIEW", "VATAmtDCBG", 0), "", 0, "", Nothing)
        End If
        jh.Save()
    End Sub

    ''' <summary>
    ''' Adds the header-level lines to a journal that the caller saves. These are the supplier
    ''' credit, an optional VAT debit and an optional advance debit. The detail debits come from
    ''' SupplierInvoiceDetailTableCounting.
    ''' </summary>
    Protected Shared Sub SupplierInvoiceHeadCounting(ByVal ds As RKbaseCommon.RKbaseDataSet, ByVal jh As JournalHeader,
           ByVal dimensions As JournalDetailAttributeCollection)
        Dim companyID As Integer = ds.SafeGet("SupplierInvoiceMaster", "CompanyID", 0)

        jh.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "SupplAccKey", 0), ds.SafeGet("VIEW", "SupplAmtCt", 0),
                    ds.SafeGet("VIEW", "SupplQtyCt", 0), Nothing, 0, Nothing, dimensions)
        ' No VAT line is posted for the BGNoVAT or BGEE counting types, or for DCType "N". In the
        ' DCType "N" case the VAT is already inside each detail debit.
        If Not InList(ds.SafeGet("SupplierInvoiceMaster", "CountingType", 0), "BGNoVAT", "BGEE") _
            And ds.SafeGet("SupplierInvoiceMaster", "DCType", 0) <> "N" Then
            ' Cash-accounting invoices (BGCA) post VAT to the company's cash-accounting purchase
            ' VAT account instead of the normal one. Under either account a credit memo negates
            ' the amount.
            If ds.SafeGet("SupplierInvoiceMaster", "CountingType", 0) <> "BGCA" Then
                If ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0) = "K" Then
                    jh.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.PurchaseVATAccKey(companyID),
                                                     -ds.SafeGet("VIEW", "VATAmtDCBG", 0), -ds.SafeGet("VIEW", "VATAmtDCBG", 0), "", 0, "", Nothing)
                Else
                    jh.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.PurchaseVATAccKey(companyID),
                                                     ds.SafeGet("VIEW", "VATAmtDCBG", 0), ds.SafeGet("VIEW", "VATAmtDCBG", 0), "", 0, "", Nothing)
                End If
            Else
                If ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0) = "K" Then
                    jh.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.CAPurchaseVatAccKey(companyID),
                                    -ds.SafeGet("VIEW", "VATAmtDCBG", 0), -ds.SafeGet("VIEW", "VATAmtDCBG", 0), "", 0, "", Nothing)
                Else
                    jh.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.CAPurchaseVatAccKey(companyID),
                                                     ds.SafeGet("VIEW", "VATAmtDCBG", 0), ds.SafeGet("VIEW", "VATAmtDCBG", 0), "", 0, "", Nothing)
                End If
            End If
        End If
        ' The advance debit is added only when SupplAdvAmtDt is not Nothing. Under loose
        ' comparison this also skips a zero advance.
        If ds.SafeGet("VIEW", "SupplAdvAmtDt", 0) <> Nothing Then
            jh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "SupplAdvAccKey", 0), ds.SafeGet("VIEW", "SupplAdvAmtDt", 0),
                     ds.SafeGet("VIEW", "SupplAdvQtyDt", 0), Nothing, 0, Nothing, dimensions)
        End If
    End Sub

#End Region

End Class
