' Posts supplier invoices to the general ledger. SupplInvoiceCounting resets earlier postings and
' builds a merged dimension set. It then routes by CountingType and InvoiceType to head, detail,
' advance, proforma, distribution or VOP/import posting, saves JournalHeader objects, and marks
' the invoice AccStatus 'Close'. _GetComponentAlrenorAdjustemntType separately maps a component ID
' to an adjustment-type code from fixed IDs, component attributes or a database group. Option
' Compare Text makes every "=" string comparison here case-insensitive, so "bgee" matches "BGEE".
Option Compare Text
Imports RKbaseCommon
Imports RKbaseCommon.FunctionsDB 'Empty, New, Join etc.
Imports CustCommon.TelrariaCommon
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class AlrenorCommon
    Inherits TelrariaCommon

#Region "Posting"

    ''' <summary>
    ''' Checks run in a fixed order and the first match wins: hard-coded component IDs, then
    ''' LC_PRODUCT alone, then LC_PACK together with LC_PRODUCT, then the PEA_CAT group from
    ''' dbo.ComponentEntityGroup. E.g. a component with LC_PRODUCT "020" yields "CHP" whatever its
    ''' pack, and one with LC_PRODUCT "221" and LC_PACK "13" yields "JCH".
    ''' </summary>
    Public Shared Function _GetComponentAlrenorAdjustemntType(ByVal compID As String) As String
        If compID = "30ZGP" Then
            _GetComponentAlrenorAdjustemntType = "P"
        ElseIf compID = "20ZGP" Or compID = "20PKF" Then
            _GetComponentAlrenorAdjustemntType = "CHP"
        ElseIf compID = "10ZGP" Then
            _GetComponentAlrenorAdjustemntType = "SCP"
        ElseIf compID = "40ZGP" Then
            _GetComponentAlrenorAdjustemntType = "APP"
        ElseIf compID = "50ZGP" Then
            _GetComponentAlrenorAdjustemntType = "PLP"
        ElseIf compID = "80ZGP" Then
            _GetComponentAlrenorAdjustemntType = "P" '+LEAFY
        ElseIf CommonRes.InList(CommonDAL.GetComponentAttributeValue(compID, "LC_PRODUCT"), "020", "022", "021", "0217", "0219", "0220") Then
            _GetComponentAlrenorAdjustemntType = "CHP"
        ElseIf CommonRes.InList(CommonDAL.GetComponentAttributeValue(compID, "LC_PACK"), "01", "02", "03", "04", "05", "06", "07", "08", "13", "14", "15", "17", "20", "21", "22", "24", "26", "27", "28", "101", "31", "32", "34", "36") AndAlso _
            CommonRes.InList(CommonDAL.GetComponentAttributeValue(compID, "LC_PRODUCT"), "220", "221", "228") Then
            _GetComponentAlrenorAdjustemntType = "JCH"
        Else
            ' Fallback when no ID or attribute rule matched: group 6, 8 and 7 map to "J3", "J1"
            ' and "J2"; any other integer result gives "0".
            Select Case CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select dbo.ComponentEntityGroup(@PARAM0,'PEA_CAT',null)", compID))
                Case 6
                    _GetComponentAlrenorAdjustemntType = "J3"
                Case 8
                    _GetComponentAlrenorAdjustemntType = "J1"
                Case 7
                    _GetComponentAlrenorAdjustemntType = "J2"
                Case Else
                    _GetComponentAlrenorAdjustemntType = "0"
            End Select
        End If
    End Function

    ''' <summary>
    ''' Returns True once a CountingType branch has run, and also when CountingType matches none of
    ''' them (then nothing is posted and AccStatus is left as is); returns False when the reset
    ''' fails or the invoice is rejected.
    ''' </summary>
    Public Shared Function SupplInvoiceCounting(ByVal ds As RKbaseDataSet) As Boolean
        Dim DimGroupJrnlDt, DimJrnlDt As Object
        Dim mainJrnlHead As JournalHeader
        Dim isDistrib As Boolean
        Dim CompanyID As Integer = 1
        ' The reset runs before the rejection check, so a REJECTED invoice still has its earlier
        ' postings reset but gets no new ones.
        If Not SupplInvResetCounting(ds) Then Exit Function
        If ds.SafeGet("SupplierInvoiceMaster", "SecurityStatus", 0) = "REJECTED" Then Exit Function
        ' Dimension lines of the invoice's dimension group are combined with the MainDimension
        ' XML; the merged collection is then passed to every posting helper below.
        DimGroupJrnlDt = JournalDetailAttributeCollection.FromDimensionGroup(CommonRes.GetInt(ds.SafeGet("SupplierInvoiceMaster", "DimGroupID", 0))) 'dimlines (from DB) for posting
        DimJrnlDt = JournalDetailAttributeCollection.FromXML(CommonRes.GetStr(ds.SafeGet("SupplierInvoiceMaster", "MainDimension", 0))) 'current date dimension (from form or JrnlLine)
        DimGroupJrnlDt.MergeDimensions(DimJrnlDt, True)

        ' Having any InvoicesToDist row routes I/S/K/D/R and P/C invoices to DistribInvoice
        ' instead of direct posting.
        If ds.Tables.Contains("InvoicesToDist") AndAlso ds.Tables("InvoicesToDist").Rows.Count > 0 Then
            isDistrib = True
        End If

        'Insert
        mainJrnlHead = GetSupplInvMainJHeader(ds)
        ' The header above is built for every counting type, but the VOP/Import branch creates its
        ' own header and does not receive this one.
        Dim CountingType = ds.SafeGet("SupplierInvoiceMaster", "CountingType", 0)

        If CountingType = "BG" OrElse CountingType = "BGNoVAT" OrElse CountingType = "BGCA" OrElse CountingType = "BGEE" Then

            ' Type A is checked first, so it is posted as an advance whether or not distribution
            ' rows exist.
            If ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0) = "A" Then
                SupplInvAdvCounting(ds, mainJrnlHead, DimGroupJrnlDt)
            ElseIf Not isDistrib AndAlso CommonRes.InList(ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0), "I", "S", "K", "D", "R") Then

                'is Relat supl. inv.?
                If ds.Tables("SupplierInvoiceToProform").Select("AmountCoveredFromInv>0").Length = 0 Then
                    'supl inv head
                    SupplierInvoiceHeadCounting(ds, mainJrnlHead, DimGroupJrnlDt)
                    'supl inv detail
                    SupplierInvoiceDetailTableCounting(ds, mainJrnlHead, ds.Tables("SupplierInvoiceDetail").Select().ToList, DimGroupJrnlDt)
                Else
                    ' Any SupplierInvoiceToProform row with AmountCoveredFromInv above zero sends
                    ' the invoice here instead of head plus detail posting; the same merged
                    ' collection fills both dimension parameters.
                    SupplRelProformCounting(ds, mainJrnlHead, DimGroupJrnlDt, DimGroupJrnlDt)
                End If

                ' Saved after either path, so head and detail lines, or proforma lines, land in
                ' one journal.
                mainJrnlHead.Save()

                'Fisc Bill
                If ds.SafeGet("SupplierInvoiceMaster", "CountingType", 0) = "BGEE" Then
                    ' An extra 10% of the supplier credit amount, rounded to 2 decimals:
                    ' SupplAmtCt 1234.56 gives 123.456, posted as 123.46.
                    Dim AddEnergyTax As Double = ExternalFunc.afRound(ds.SafeGet("VIEW", "SupplAmtCt", 0) * 0.1, 2)
                    ' A second SupplInv journal with company "1", separate from the main one
                    ' already saved; it holds one credit and one debit of the same amount, so it
                    ' balances.
                    mainJrnlHead = New JournalHeader("SupplInv", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0), SupplInvAccDate(ds), ds.SafeGet("SupplierInvoiceMaster", "Notes", 0), ds.SafeGet("VIEW", "Reference", 0), "1")
                    mainJrnlHead.AddDetail(AccountHelper.CreditStr, "4590-000001/01", AddEnergyTax, AddEnergyTax, "", 0, "", Nothing)
                    mainJrnlHead.AddDetail(AccountHelper.DebitStr, "6090-000027/01", AddEnergyTax, AddEnergyTax, "", 0, "", Nothing)
                    mainJrnlHead.Save()
                End If

            Else
                ' P and C are posted as proformas only without distribution rows; other types
                ' without distribution rows post nothing here but are still closed below.
                If Not isDistrib AndAlso CommonRes.InList(ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0), "P", "C") Then
                    SupplProformCounting(ds, mainJrnlHead, DimGroupJrnlDt, DimGroupJrnlDt)
                    mainJrnlHead.Save()
                ElseIf isDistrib Then
                    DistribInvoice(ds, CompanyID, DimGroupJrnlDt)
                End If
            End If

            ' Runs for every BG-family path, including advances and the cases that posted nothing.
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update SupplierInvoiceMaster set AccStatus='Close' where SupplierInvoiceID=@PARAM0", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0))

        ElseIf CountingType = "VOP" OrElse CountingType = "VOPNoDJ" OrElse CountingType = "Import" Then
            ' VOP, VOPNoDJ and Import delegate entirely, including closing AccStatus.
            SupplInvVOPImportCounting(ds, CompanyID, isDistrib, DimGroupJrnlDt, DimGroupJrnlDt)
        ElseIf CountingType = "FrwDeliv" Then
            ' Forward-delivery posting debits the forward delivery account and credits the
            ' supplier account in the main header.
            mainJrnlHead.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ForwDeliveryAccKey", 0), ds.SafeGet("VIEW", "ForwDeliveryAmtDt", 0), ds.SafeGet("VIEW", "ForwDeliveryAmtDt", 0), "", 0, "", Nothing)
            mainJrnlHead.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "SupplAccKey", 0), ds.SafeGet("VIEW", "SupplAmtCt", 0), ds.SafeGet("VIEW", "SupplQtyCt", 0), "", 0, "", Nothing)
            mainJrnlHead.Save()
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update SupplierInvoiceMaster set AccStatus='Close' where SupplierInvoiceID=@PARAM0", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0))
        ElseIf CountingType = "MOS" Then
            ' The supplier credit carries zero amount and zero quantity; the detail debits below
            ' also carry zero amount and only quantities.
            mainJrnlHead.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "SupplAccKey", 0), 0, 0, "", 0, "", Nothing)
            For Each row As DataRow In ds.Tables("SupplierInvoiceDetail").Rows
                ' Deleted rows and rows without ProdAccKey are skipped; each remaining detail row
                ' adds one debit line with its Qty, expense center and entity.
                If row.RowState <> DataRowState.Deleted AndAlso ds.SafeGet("ProdAccKey", row) <> Nothing Then
                    mainJrnlHead.AddDetail(AccountHelper.DebitStr, ds.SafeGet("ProdAccKey", row), 0, ds.SafeGet("Qty", row), _
                                           Nothing, ds.SafeGet("AccExpenseCenterID", row), ds.SafeGet("EntityID", row), Nothing)
                End If
            Next
            mainJrnlHead.Save()
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update SupplierInvoiceMaster set AccStatus='Close' where SupplierInvoiceID=@PARAM0", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0))
        End If

        Return True

    End Function

    Public Shared Sub SupplInvVOPImportCounting(ByVal ds As RKbaseDataSet, ByVal CompanyID As Integer, ByVal isDistrib As Boolean, ByVal dimGroups As JournalDetailAttributeCollection, ByVal dimPart As JournalDetailAttributeCollection)

        VOPProtocolProcess(ds, isDistrib)

        Dim mainJrnlHead As JournalHeader

        If CommonRes.InList(ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0), "I", "A") Then
            mainJrnlHead = New JournalHeader("SupplInv", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0), SupplInvAccDate(ds), ds.SafeGet("SupplierInvoiceMaster", "Notes", 0), ds.SafeGet("VIEW", "Reference", 0), CompanyID)
        ElseIf CommonRes.InList(ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0), "K", "D") Then
            mainJrnlHead = New JournalHeader("DCMemoSupp", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0), SupplInvAccDate(ds), ds.SafeGet("SupplierInvoiceMaster", "Notes", 0), ds.SafeGet("VIEW", "Reference", 0), CompanyID)
        Else
            Exit Sub
        End If

        If ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0) = "A" Then
            ' Advance posting credits the supplier account and debits the supplier-advance
            ' account, with amounts and quantities read from VIEW.
            mainJrnlHead.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "SupplAccKey", 0), ds.SafeGet("VIEW", "SupplAmtCt", 0), ds.SafeGet("VIEW", "SupplQtyCt", 0), nothing, nothing, nothing, dimPart)
            mainJrnlHead.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "SupplAdvAccKey", 0), ds.SafeGet("VIEW", "SupplAdvAmtDt", 0), ds.SafeGet("VIEW", "SupplAdvQtyDt", 0), nothing, nothing, nothing, dimPart)
            mainJrnlHead.Save()
        Else

            ' Without distribution rows, the supplier credit, per-detail lines and an optional
            ' advance debit are all saved in one journal.
            If Not isDistrib AndAlso CommonRes.InList(ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0), "I", "S", "K", "D", "R") Then
                mainJrnlHead.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "SupplAccKey", 0), ds.SafeGet("VIEW", "SupplAmtCt", 0), ds.SafeGet("VIEW", "SupplQtyCt", 0), nothing, nothing, nothing, dimPart)

                'supl inv detail
                SupplierInvoiceDetailTableCounting(ds, mainJrnlHead, ds.Tables("SupplierInvoiceDetail").Select().ToList, dimGroups)

                ' The advance debit line is added only when SupplAdvAmtDt holds a value.
                If ds.SafeGet("VIEW", "SupplAdvAmtDt", 0) <> Nothing Then
                    mainJrnlHead.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "SupplAdvAccKey", 0), ds.SafeGet("VIEW", "SupplAdvAmtDt", 0), ds.SafeGet("VIEW", "SupplAdvQtyDt", 0), nothing, nothing, nothing, dimPart)
                End If

                mainJrnlHead.Save()

            ElseIf isDistrib Then
                'supl inv detail
                DistribInvoice(ds, CompanyID, dimGroups)
            Else
            End If
        End If

        ' Reached by every I, A, K or D path, distributed or not.
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update SupplierInvoiceMaster set AccStatus='Close' where SupplierInvoiceID=@PARAM0", ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0))
    End Sub

#End Region

End Class
