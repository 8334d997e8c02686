' Posts general-ledger journals that spread the cost of an additional-expense supplier invoice
' onto the invoices it relates to, and works out each related invoice's share of that cost.
' DistribInvoice builds one SupplInv journal from the current dataset. It loads each related main
' invoice through its own dataset manager on the shared global connection and transaction, and
' saves the journal once at the end. GetTranspAmounts and GetAddExpAmounts split the expense
' invoice's amount and VAT across related invoices in a fixed order, so the last one absorbs
' rounding. Option Compare Text makes string comparisons here, such as DCType against "N",
' case-insensitive.
Option Compare Text
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon
Imports RKbaseCommon.ExternalFunc
Imports RKbaseCommon.ExternalFunc9Doubles
Imports RKbaseCommon.ExternalFunc1Date


Partial Public Class TelrariaCommon

#Region "Orders"

#Region "Invoices"

#End Region

#Region "DirInv"

    ''' <summary>
    ''' Lines are added in order: the supplier credit, an optional purchase VAT debit, an optional
    ''' advance debit, debits for each related invoice, then optional detail-line postings; an
    ''' exception before jh.Save leaves nothing saved.
    ''' </summary>
    Protected Shared Sub DistribInvoice(ds As RKbaseDataSet, companyID As Integer, dimGroups As JournalDetailAttributeCollection)
        Dim jh = New JournalHeader("SupplInv", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0), ds.SafeGet("SupplierInvoiceMaster", "InvoiceDate", 0), companyID:=companyID)

        jh.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "SupplAccKey", 0), ds.SafeGet("VIEW", "SupplAmtCt", 0), ds.SafeGet("VIEW", "SupplQtyCt", 0), EntityID:=Nothing, dimensions:=dimGroups)

        ' The VAT debit is posted only for CountingType BG when DCType is not N, using the
        ' company's purchase VAT account.
        If InList(ds.SafeGet("SupplierInvoiceMaster", "CountingType", 0), "BG") And ds.SafeGet("SupplierInvoiceMaster", "DCType", 0) <> "N" Then
            jh.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.PurchaseVATAccKey(ds.SafeGet("SupplierInvoiceMaster", "CompanyID", 0)), ds.SafeGet("VIEW", "VATAmtDCBG", 0), ds.SafeGet("VIEW", "VATAmtDCBG", 0), "", 0, "", Nothing)
        End If
        ' The advance debit is skipped when SupplAdvAmtDt compares equal to Nothing.
        If ds.SafeGet("VIEW", "SupplAdvAmtDt", 0) <> Nothing Then jh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "SupplAdvAccKey", 0), ds.SafeGet("VIEW", "SupplAdvAmtDt", 0), ds.SafeGet("VIEW", "SupplAdvQtyDt", 0), EntityID:=Nothing, dimensions:=dimGroups)

        For Each dr As DataRow In ds.Tables("InvoicesToDist").Rows
            ' A fresh manager per related invoice reuses the global connection and transaction, so
            ' the main invoice is read inside the same transaction the journal will be saved in.
            Dim dsManager = New RKbaseCommon.RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
            dsManager.Init("Purchasing", "SupplierInvoice", New CommonCalcs)
            dsManager.LoadRecord(dr.Item("MainInvoiceID"), True)

            ' For this client, Import and FrwDeliv main invoices get the whole amount on one
            ' product account instead of a per-line split.
            If CurrentClient.Client = RKBaseClients.MaverextDOO Then
                If InList(dsManager.DS.SafeGet("SupplierInvoiceMaster", "CountingType", 0), "Import", "FrwDeliv") Then
                    Dim distribDims = JournalDetailAttributeCollection.FromDimensionGroup(GetInt(dsManager.DS.SafeGet("SupplierInvoiceMaster", "DimGroupID", 0)))
                    distribDims.MergeDimensions(JournalDetailAttributeCollection.FromXML(GetStr(dsManager.DS.SafeGet("SupplierInvoiceMaster", "MainDimension", 0))), True)
                    'preiskaljame - nomenklaturen qtest moje da niama v tekushtata fakutra
                    Dim qryProd = "SELECT TOP 1 d.AccountKey 
                FROM GLJournalDetail d JOIN GLJournalHeader h ON h.id=d.GLJournalHeaderID 
                WHERE h.ReferenceID=@PARAM0 AND d.AccountKey like '301%'
                AND h.JournalCode in ('SupplInv','DCMemoSupp') AND isnull(h.Rejected,0)=0"
                    ' With several matching journal lines, TOP 1 without ORDER BY leaves the
                    ' choice of account to the database.
                    Dim prodAccKey = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qryProd, GetStr(dsManager.DS.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0))))
                    ' Posted with quantity 0, carrying the main invoice's dimension group merged
                    ' with its main dimension.
                    jh.AddDetail(AccountHelper.DebitStr, prodAccKey, GetDbl(dr.Item("Amount")), 0, , , , distribDims)
                    Continue For
                End If
            End If
            ' Only non-transport detail lines of the main invoice take part, with AmountBGN as the
            ' column passed for the split; each returned row supplies ProdAccKey, _AddAmount and
            ' Dimensions.
            Dim tableAddExp = AddExpDistrib(dsManager.DS.Tables("SupplierInvoiceDetail"), "isnull(IsTransport,0)=0", "AmountBGN", GetDbl(dr.Item("Amount")))
            For Each drAddExp As DataRow In tableAddExp.Rows
                Dim distribDims As JournalDetailAttributeCollection
                distribDims = JournalDetailAttributeCollection.FromXML(GetStr(drAddExp("Dimensions")))
                ' Dimensions are merged in order: the row's own, then the main invoice's dimension
                ' group, then its main dimension.
                distribDims.MergeDimensions(JournalDetailAttributeCollection.FromDimensionGroup(GetInt(dsManager.DS.SafeGet("SupplierInvoiceMaster", "DimGroupID", 0))), True)
                distribDims.MergeDimensions(JournalDetailAttributeCollection.FromXML(GetStr(dsManager.DS.SafeGet("SupplierInvoiceMaster", "MainDimension", 0))), True)
                jh.AddDetail(AccountHelper.DebitStr, GetStr(drAddExp("ProdAccKey")), GetDbl(drAddExp("_AddAmount")), 0, , , ds.SafeGet("EntityID", drAddExp), distribDims)
            Next
        Next

        ' With PartialDistFlag set, the current invoice's own non-transport detail lines are also
        ' posted into the same journal before saving.
        If ds.SafeGet("VIEW", "PartialDistFlag", 0) Then
            SupplierInvoiceDetailTableCounting(ds, jh, ds.Tables("SupplierInvoiceDetail").Select("ISNULL(IsTransport,0)=0").ToList, dimGroups)
        End If

        jh.Save()
    End Sub

    ''' <summary>
    ''' Saves a separate two-line journal copying jh0's header fields that moves jd0's amount plus
    ''' AddAmount from jd0's account to FinishAccKey; e.g. Amount 100 and AddAmount 15 give a 115
    ''' credit and a 115 debit with the same quantity, notes, expense center, entity and dimensions.
    ''' </summary>
    Protected Shared Sub FinishExpCounting(jh0 As JournalHeader, jd0 As JournalDetail, FinishAccKey As String, AddAmount As Double)

        Dim jh = New JournalHeader(jh0.JournalCode, jh0.ReferenceID, jh0.OrderDate, jh0.Description,
                jh0.Reference, jh0.CompanyID)

        jh.AddDetail(AccountHelper.CreditStr, jd0.AccountKey, jd0.Amount + AddAmount, jd0.Qty, jd0.Notes, GetInt(jd0.ExpenseCenterID), jd0.EntityID, dimensions:=jd0.Attributes)
        jh.AddDetail(AccountHelper.DebitStr, FinishAccKey, jd0.Amount + AddAmount, jd0.Qty, jd0.Notes, GetInt(jd0.ExpenseCenterID), jd0.EntityID, dimensions:=jd0.Attributes)

        jh.Save()
    End Sub

    ''' <summary>
    ''' Returns the related invoice's share through the ByRef arguments: AddExpAmtCurr in invoice
    ''' currency, AddExpVat in local money, AddExpVatCurr in invoice currency; if no invoice points
    ''' to AddExpInvID, the arguments are left unchanged.
    ''' </summary>
    Protected Shared Sub GetTranspAmounts(SupplierInvoiceID As Integer, AddExpInvID As Integer, ByRef AddExpAmtCurr As Double, ByRef AddExpVat As Double, ByRef AddExpVatCurr As Double)
        'zachitam razhoda za transport za tazi fakt ot AddExpList i namalqvam obhodnata stoinost sъootvetno
        Dim qry = "select * from SupplierInvoiceMaster where TransportInvoiceID=@PARAM0 order by SupplierInvoiceID"

        Dim drINv As DataRow
        afFileLookUp("SupplierInvoiceMaster", drINv, "InvoiceAmt,VATAmt,CurrencyRate", "SupplierInvoiceID", AddExpInvID)

        Dim tbl = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qry, False, AddExpInvID)

        Dim AddExpVatDDS, AddExpVatDDSCurr, AddExpAmtCurr2, InvVatDDS, InvAmt, InvAmtCurr, AddExpAmtCurr0, AddExpVatCurr0, AddExpVatDDS0 As Double
        Dim iRow As Integer, part As Double

        AddExpVatDDSCurr = GetDbl(drINv("VATAmt"))
        ' Local values are the currency values times CurrencyRate, rounded to 2 decimals.
        AddExpVatDDS = RKbaseCommon.ExternalFunc.afRound(GetDbl(drINv("VATAmt")) * GetDbl(drINv("CurrencyRate")), 2)
        InvAmtCurr = GetDbl(drINv("InvoiceAmt"))
        AddExpAmtCurr2 = RKbaseCommon.ExternalFunc.afRound(GetDbl(drINv("InvoiceAmt")) * GetDbl(drINv("CurrencyRate")), 2)

        AddExpAmtCurr0 = InvAmtCurr
        AddExpVatCurr0 = AddExpVatDDSCurr
        AddExpVatDDS0 = AddExpVatDDS
        ' Every row but the last takes its rounded share and reduces the running remainders. E.g.
        ' InvoiceAmt 200, rate 2 (local 400), VAT 40: TransportAmount 100 gives part 0.25, so 50,
        ' 20 local VAT and 10 VAT, leaving 150, 60 and 30 for the last row.
        For Each dr As DataRow In tbl.Rows
            iRow += 1
            If iRow < tbl.Rows.Count Then
                part = dr("TransportAmount") / AddExpAmtCurr2
                AddExpAmtCurr0 -= RKbaseCommon.ExternalFunc.afRound(InvAmtCurr * part, 2)
                AddExpVatCurr0 -= RKbaseCommon.ExternalFunc.afRound(AddExpVatDDSCurr * part, 2)
                AddExpVatDDS0 -= RKbaseCommon.ExternalFunc.afRound(AddExpVatDDS * part, 2)
                ' Once the requested invoice is reached, its shares are set and the method stops,
                ' so later rows are never reduced.
                If dr("SupplierInvoiceID") = SupplierInvoiceID Then
                    AddExpAmtCurr = RKbaseCommon.ExternalFunc.afRound(InvAmtCurr * part, 2)
                    AddExpVat = RKbaseCommon.ExternalFunc.afRound(AddExpVatDDS * part, 2)
                    AddExpVatCurr = RKbaseCommon.ExternalFunc.afRound(AddExpVatDDSCurr * part, 2)
                    Return
                End If
            Else
                ' The last row takes whatever remains without checking its ID, so an unmatched
                ' SupplierInvoiceID also receives the remainder.
                AddExpAmtCurr = AddExpAmtCurr0
                AddExpVat = AddExpVatDDS0
                AddExpVatCurr = AddExpVatCurr0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same split as GetTranspAmounts, but the related invoices come from AddExpSupplInv ordered by
    ''' MainInvoiceID, and each share is Amount over the expense invoice's amount in local money.
    ''' </summary>
    Protected Shared Sub GetAddExpAmounts(SupplierInvoiceID As Integer, AddExpInvID As Integer, ByRef AddExpAmtCurr As Double, ByRef AddExpVat As Double, ByRef AddExpVatCurr As Double)
        'zachitam razhoda za transport za tazi fakt ot AddExpList i namalqvam obhodnata stoinost sъootvetno
        Dim qry = "select * from AddExpSupplInv where AddExpInvoiceID=@PARAM0 order by MainInvoiceID"

        Dim drINv As DataRow
        afFileLookUp("SupplierInvoiceMaster", drINv, "InvoiceAmt,VATAmt,CurrencyRate", "SupplierInvoiceID", AddExpInvID)

        Dim tbl = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qry, False, AddExpInvID)

        Dim AddExpVatDDS, AddExpVatDDSCurr, AddExpAmtCurr2, InvVatDDS, InvAmt, InvAmtCurr, AddExpAmtCurr0, AddExpVatCurr0, AddExpVatDDS0 As Double
        Dim iRow As Integer, part As Double

        AddExpVatDDSCurr = GetDbl(drINv("VATAmt"))
        AddExpVatDDS = RKbaseCommon.ExternalFunc.afRound(GetDbl(drINv("VATAmt")) * GetDbl(drINv("CurrencyRate")), 2)
        InvAmtCurr = GetDbl(drINv("InvoiceAmt"))
        AddExpAmtCurr2 = RKbaseCommon.ExternalFunc.afRound(GetDbl(drINv("InvoiceAmt")) * GetDbl(drINv("CurrencyRate")), 2)

        AddExpAmtCurr0 = InvAmtCurr
        AddExpVatCurr0 = AddExpVatDDSCurr
        AddExpVatDDS0 = AddExpVatDDS
        For Each dr As DataRow In tbl.Rows
            iRow += 1
            If iRow < tbl.Rows.Count Then
                part = dr("Amount") / AddExpAmtCurr2
                AddExpAmtCurr0 -= RKbaseCommon.ExternalFunc.afRound(InvAmtCurr * part, 2)
                AddExpVatCurr0 -= RKbaseCommon.ExternalFunc.afRound(AddExpVatDDSCurr * part, 2)
                AddExpVatDDS0 -= RKbaseCommon.ExternalFunc.afRound(AddExpVatDDS * part, 2)
                ' Matching is on MainInvoiceID; as above, the last row always gets the remainders
                ' of the rounded earlier shares.
                If dr("MainInvoiceID") = SupplierInvoiceID Then
                    AddExpAmtCurr = RKbaseCommon.ExternalFunc.afRound(InvAmtCurr * part, 2)
                    AddExpVat = RKbaseCommon.ExternalFunc.afRound(AddExpVatDDS * part, 2)
                    AddExpVatCurr = RKbaseCommon.ExternalFunc.afRound(AddExpVatDDSCurr * part, 2)
                    Return
                End If
            Else
                AddExpAmtCurr = AddExpAmtCurr0
                AddExpVat = AddExpVatDDS0
                AddExpVatCurr = AddExpVatCurr0
            End If
        Next
    End Sub

#End Region

#End Region

End Class
