' Builds and saves invoice documents from a cash sale: a regular or advance invoice, or a credit
' memo for a cash sale return. Each function sets up a dataset manager on the global helper's
' connection and transaction, loads record 0 and adds a new record. It then copies header fields
' and detail lines from the cash-sale dataset, sets VAT terms and payment terms, saves, links
' customer payment rows to the new InvoiceID, and finally posts the invoice or updates its status.
' Raw SQL runs through the same global helper that supplies the manager's connection and
' transaction. Option Compare Text makes the string comparisons and Select Case matches here
' case-insensitive, so "Cash" matches "cash"; the Regex checks are not affected.
Option Compare Text
Option Strict Off
Imports CommonModule
Imports System.Data.SqlClient
Imports System.ServiceModel
Imports RKbaseFiscDev.RKbaseDeviceManager
Imports RKbaseCommon.CommonRes
Imports RKbaseControlLib.CommonControls
Imports CsvHelper
Imports CsvHelper.Configuration
Imports Telerik.WinControls.Keyboard.SpecialKeys
Imports Telerik.WinControls.UI.Commands.CommandHelpers
Imports Renci.SshNet
Imports System.Text.RegularExpressions
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports RKbaseCommon
Imports System.Net.Sockets
Imports System.Net.Http
Imports Newtonsoft
Imports Newtonsoft.Json
Imports Itenso.TimePeriod
Imports Formaline
Imports System.Data


Imports CustCommon.CustDal

Partial Public Class TelrariaCommon
    ''' <summary>
    ''' With IsAdvance set, no sale lines are copied; one line is built from AdvAmt instead, and
    ''' AdvAmt is treated as VAT-inclusive. With CustomerPayID above 0, that payment's details are
    ''' linked to the invoice; with 0, the cash sale's unlinked payment details are linked instead.
    ''' The handler is attached before LoadRecord, AddNew and Save, so it is in place for any
    ''' counter requests they raise.
    ''' </summary>
    Public Shared Function CreateInvoiceFromCashSales(ds As RKbaseDataSet,
                                          handler As RKbaseDSManager.CountersEventHandler, Optional CustomerPayID As Integer = 0, Optional IsAdvance As Boolean = False, Optional AdvAmt As Double = 0) As RKbaseDataSet
        Dim dsm As New RKbaseDSManager()
        dsm.Conn = MSSqlHelper.GlobalMSSqlHelper.Connection
        dsm.Trans = MSSqlHelper.GlobalMSSqlHelper.Transaction
        dsm.Init("OrderProcessing", "Invoice", New CommonCalcs())
        AddHandler dsm.CountersGetting, handler
        dsm.LoadRecord(0)
        dsm.AddNew()

        If IsAdvance Then
            ' Only advance invoices get type "A"; other invoices keep whatever type AddNew gives
            ' them.
            dsm.DS.SafeSet("A", "InvoiceMaster", "InvoiceType")
        End If

        dsm.DS.SafeSet(ds.SafeGet("CashSales", "ID"), "InvoiceMaster", "CashSalesID")
        dsm.DS.SafeSet(ds.SafeGet("CashSales", "CompanyID"), "InvoiceMaster", "CompanyID")
        dsm.DS.SafeSet(ds.SafeGet("CashSales", "WarehouseMasterID"), "InvoiceMaster", "WarehouseMasterID")
        dsm.DS.SafeSet(GetServerDatePart, "InvoiceMaster", "InvoiceDate")
        dsm.DS.SafeSet(ds.SafeGet("CashSales", "PartnersID"), "InvoiceMaster", "PartnersID")
        dsm.DS.SafeSet(ds.SafeGet("CashSales", "UNP"), "InvoiceMaster", "UNP")
        dsm.DS.SafeSet("APPR", "InvoiceMaster", "Status")
        dsm.DS.SafeSet(CurrentUser.EmployeeID, "InvoiceMaster", "ApprovedBy")
        dsm.DS.SafeSet(GetServerDate, "InvoiceMaster", "ApprovedOn")
        dsm.DS.SafeSet(ds.SafeGet("CashSales", "Notes"), "InvoiceMaster", "Notes")
        dsm.DS.SafeSet("BGN", "InvoiceMaster", "CurrencyID")
        dsm.DS.SafeSet(ds.SafeGet("CashSales", "VATPct"), "InvoiceMaster", "VATPct")

        ' EIK_DDS and the partner country are read from the new invoice dataset, not the cash
        ' sale. A zero-VAT invoice whose EIK_DDS starts with two uppercase letters and whose
        ' partner country is not "България" gets terms 1. For example, VATPct 0, EIK_DDS "DE123"
        ' and a foreign country gives 1. A zero-VAT invoice with a country set that is not flagged
        ' EU gets 3. All other invoices keep the default.
        If dsm.DS.SafeGet("InvoiceMaster", "VATPct") = 0 AndAlso _
           GetStr(dsm.DS.SafeGet("InvoiceMaster", "EIK_DDS")) <> vbNullString AndAlso _
           Regex.IsMatch(GetStr(dsm.DS.SafeGet("InvoiceMaster", "EIK_DDS")), "^[A-Z]{2}") AndAlso _
           dsm.DS.SafeGet("Partners", "Country") <> "България" Then
            dsm.DS.SafeSet(1, "InvoiceMaster", "DDSTermsID")
        ElseIf dsm.DS.SafeGet("InvoiceMaster", "VATPct") = 0 AndAlso _
           dsm.DS.SafeGet("Partners", "Country") <> Nothing AndAlso _
            Not dsm.DS.SafeGet("Country", "EU") Then
            dsm.DS.SafeSet(3, "InvoiceMaster", "DDSTermsID")
        End If

        ' Payment types other than these three leave TermsCode unchanged. For an advance paid by
        ' check, the fixed code "100" replaces the sale's own terms.
        Select Case ds.SafeGet("CashSales", "PaymentType")
            Case "cash"
                dsm.DS.SafeSet("КЕШ", "InvoiceMaster", "TermsCode")
            Case "POS"
                dsm.DS.SafeSet("ПОС", "InvoiceMaster", "TermsCode")
            Case "check"
                If Not IsAdvance Then
                    dsm.DS.SafeSet(ds.SafeGet("CashSales", "TermsOfPayment"), "InvoiceMaster", "TermsCode")
                Else
                    dsm.DS.SafeSet("100", "InvoiceMaster", "TermsCode")
                End If
        End Select

        Dim i As Integer
        Dim dr As DataRow
        Dim sSQL As String
        Dim atbl As DataTable = Nothing

        ' Maps a source GroupedComponentQty ID to its copy. Detail lines that share a group then
        ' point to one copied row instead of each inserting their own.
        Dim dictGCQ As New Dictionary(Of Integer, Integer)
        If Not IsAdvance Then
            For Each row As DataRow In ds.Tables("CashSalesDetail").Rows
                ' Skipping deleted rows matters, because reading the fields of a deleted DataRow
                ' throws.
                If row.RowState = DataRowState.Deleted Then Continue For
                dr = dsm.DS.Tables("InvoiceDetail").NewRow
                dr("EntityID") = row("EntityID")
                dr("Qty") = row("Qty")
                If (dr.Table.Columns.Contains("LengthQty") AndAlso row.Table.Columns.Contains("LengthQty")) Then
                    ' Calculations are suppressed only around this assignment, so the copied
                    ' quantity does not trigger the view calculations. Both tables must have the
                    ' column, or it is not copied.
                    dsm.DS.ThisViewCalcs.SupressCalcs = True
                    dr("LengthQty") = row("LengthQty")
                    dsm.DS.ThisViewCalcs.SupressCalcs = False
                End If
                If (dr.Table.Columns.Contains("PackQty") AndAlso row.Table.Columns.Contains("PackQty")) Then
                    dsm.DS.ThisViewCalcs.SupressCalcs = True
                    dr("PackQty") = row("PackQty")
                    dsm.DS.ThisViewCalcs.SupressCalcs = False
                End If
                If (dr.Table.Columns.Contains("GroupedComponentQtyID") AndAlso row.Table.Columns.Contains("GroupedComponentQtyID")) Then
                    ' A zero or empty group ID leaves the invoice line's GroupedComponentQtyID
                    ' unset.
                    If (GetInt(row("GroupedComponentQtyID")) > 0) Then

                        If Not dictGCQ.ContainsKey(row("GroupedComponentQtyID")) Then
                            ' A new counter ID is taken, and the group row is duplicated under it.
                            ' The copy gets SourceID set to the new InvoiceID and SourceType set
                            ' to 'InvoiceMaster'. Arguments bind in order: @PARAM0 is the source
                            ' ID, @PARAM1 the new ID and @PARAM2 the invoice ID.
                            i = GetTableCounter("GroupedComponentQty", dsm.Conn, dsm.Trans)
                            sSQL = "INSERT INTO GroupedComponentQty(ID, WeightedQty, GroupComponentID, PriceListPrice, SourceID, SourceType,DiscountPct,DiscountAmount)" & Environment.NewLine & _
                                "    SELECT @PARAM1, WeightedQty, GroupComponentID, PriceListPrice, @PARAM2, 'InvoiceMaster',DiscountPct,DiscountAmount FROM GroupedComponentQty WHERE ID=@PARAM0"
                            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sSQL, row("GroupedComponentQtyID"), i, dsm.DS.SafeGet("InvoiceMaster", "InvoiceID"))
                            dictGCQ.Add(row("GroupedComponentQtyID"), i)
                        Else
                            i = dictGCQ(row("GroupedComponentQtyID"))
                        End If

                        dr("GroupedComponentQtyID") = i

                    End If
                End If
                ' The unit price is taken net of VAT. The discount amount is converted from gross
                ' to net and rounded to 2 places: DiscountAmt 12 at VATPct 20 gives 12 × 1/1.2 =
                ' 10.00.
                dr("UnitPrice") = GetDbl(row("UnitPriceNoVAT"))
                dr("DiscountPerCent") = GetDbl(row("DiscountPct"))
                dr("DiscountAmt") = afRound(GetDbl(row("DiscountAmt")) * (1.0 / (1.0 + ds.SafeGet("CashSales", "VATPct") / 100)), 2)
                dsm.DS.Tables("InvoiceDetail").Rows.Add(dr)
            Next
        End If

        If Not IsAdvance Then
            ' Loads advance links already recorded for this cash sale. Their amounts are summed
            ' and deducted from the invoice total.
            sSQL = "select * from InvoiceToAdvance where CashSalesID=@PARAM0"
            atbl = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sSQL, False, ds.SafeGet("CashSales", "ID"))

            Dim Adv As Double = 0

            For Each atr As DataRow In atbl.Rows
                dr = dsm.DS.Tables("InvoiceToAdvance").NewRow
                dsm.DS.Tables("InvoiceToAdvance").Rows.Add(dr)
                dr("AdvanceInvoiceID") = atr("AdvanceInvoiceID")
                dr("InvoiceAmt") = atr("InvoiceAmt")
                dr("CashSalesID") = ds.SafeGet("CashSales", "ID")
                Adv += GetDbl(atr("InvoiceAmt"))
            Next
            ' AcceptChanges marks the copied link rows Unchanged. The existing database rows are
            ' given the new InvoiceID after Save instead.
            dsm.DS.Tables("InvoiceToAdvance").AcceptChanges()

            ' If advances total at least 0.01, InvoiceAmt is DCBase minus the advances, and VAT is
            ' left to RecalcAmounts. For example, DCBase 500 with advances of 200 gives 300.
            ' Otherwise the sale's base and VAT amount are copied as they are.
            If Adv >= 0.01 Then
                dsm.DS.SafeSet(ds.SafeGet("VIEW", "DCBase") - Adv, "InvoiceMaster", "InvoiceAmt")
            Else
                dsm.DS.SafeSet(ds.SafeGet("VIEW", "DCBase"), "InvoiceMaster", "InvoiceAmt")
                dsm.DS.SafeSet(ds.SafeGet("CashSales", "VATAmount"), "InvoiceMaster", "VATAmt")
            End If
            dsm.DS.ThisViewCalcs.RecalcAmounts(dsm.DS)
        Else
            Dim AdvWOVAT As Double

            ' The gross advance is split into net and VAT. The VAT is the remainder, so the two
            ' always add back to AdvAmt: 120 at 20% gives 100.00 net and 20.00 VAT. At 0% the
            ' whole amount is net.
            AdvWOVAT = afRound(AdvAmt * (1.0 / (1.0 + ds.SafeGet("CashSales", "VATPct") / 100)), 2)
            Dim AdvVAT As Double = AdvAmt - AdvWOVAT

            dr = dsm.DS.Tables("InvoiceDetail").NewRow
            ' The advance invoice has a single line of quantity 1, using the entity ID from the
            ' AdvanceEntityID setting.
            dr("EntityID") = SettingStr("AdvanceEntityID")
            dr("Qty") = 1
            dr("UnitPrice") = AdvWOVAT
            dsm.DS.Tables("InvoiceDetail").Rows.Add(dr)

            dsm.DS.SafeSet(AdvWOVAT, "InvoiceMaster", "InvoiceAmt")
            dsm.DS.SafeSet(AdvVAT, "InvoiceMaster", "VATAmt")
            dsm.DS.SafeSet(AdvWOVAT, "InvoiceMaster", "InvAmtPlusDisc")

            ' The advance link is written straight to the database before Save. It uses the
            ' InvoiceID already held in the dataset and records the net advance amount.
            sSQL = "insert into InvoiceToAdvance (CashSalesID,AdvanceInvoiceID,InvoiceAmt) values(@PARAM0,@PARAM1,@PARAM2)"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sSQL, ds.SafeGet("CashSales", "ID"), dsm.DS.SafeGet("InvoiceMaster", "InvoiceID"), AdvWOVAT)
        End If

        ' For this one client value, instrument cash sales get a fixed MainDimension entry.
        If CurrentClient.Client = RKBaseClients.DRAVOVEX AndAlso ds.SafeGet("CashSales", "IsInstrument") Then
            dsm.DS.SafeSet("<Dimensions><Dim><Value>I</Value><AttrID>AD_DEAL</AttrID><Weight>0</Weight></Dim></Dimensions>", "InvoiceMaster", "MainDimension")
        End If

        dsm.Save()

        ' atbl stays Nothing for advance invoices. For regular invoices, each link row loaded
        ' earlier is pointed at the saved invoice.
        If Not Nothing Is atbl Then
            For Each atr As DataRow In atbl.Rows
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update InvoiceToAdvance set InvoiceID=@PARAM1 where InvoiceToAdvanceID=@PARAM0", atr("InvoiceToAdvanceID"), dsm.DS.SafeGet("InvoiceMaster", "InvoiceID"))
            Next
        End If

        ' With a payment ID, every detail of that payment is relinked. Without one, only the cash
        ' sale's details that have no invoice yet are linked, so details already tied to another
        ' invoice keep their link.
        If CustomerPayID > 0 Then
            sSQL = "update CustomerPayDetl set InvoiceID=@PARAM1 where CustomerPayID=@PARAM0"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sSQL, CustomerPayID, dsm.DS.SafeGet("InvoiceMaster", "InvoiceID"))
        Else
            sSQL = "update CustomerPayDetl set InvoiceID=@PARAM1 where CashSalesID=@PARAM0 and InvoiceID is null"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sSQL, ds.SafeGet("CashSales", "ID"), dsm.DS.SafeGet("InvoiceMaster", "InvoiceID"))
        End If

        ' DRAVOVEX posts the invoice. Every other client only has its status updated.
        If RKbaseCommon.CommonRes.CurrentClient.Client = RKBaseClients.DRAVOVEX Then
            DravovexCommon.InvoicePosting(dsm.DS, New DataTable)
        Else
            CommonDAL.UpdateInvoiceStatus(dsm.DS.SafeGet("InvoiceMaster", "InvoiceID"), dsm.DS.SafeGet("InvoiceMaster", "InvoiceType"))
        End If
        ' Returns the manager's dataset after saving and posting, so the caller can read the new
        ' InvoiceID.
        Return dsm.DS
    End Function

    ''' <summary>
    ''' Builds a type "C" credit memo for a return cash sale. The memo references the original
    ''' invoice through RefCashSales.InvoiceID, so ds must carry that table. Unlike the invoice
    ''' path, there is no advance handling, no group copying and no suppression of calculations
    ''' while quantities are copied.
    ''' </summary>
    Public Shared Function CreateCreditMemoFromCashSalesReturn(ds As RKbaseDataSet,
                                          handler As RKbaseDSManager.CountersEventHandler, CustomerPayID As Integer) As RKbaseDataSet
        Dim dsm As New RKbaseDSManager()
        dsm.Conn = MSSqlHelper.GlobalMSSqlHelper.Connection
        dsm.Trans = MSSqlHelper.GlobalMSSqlHelper.Transaction
        dsm.Init("OrderProcessing", "CreditDebitMemoNew", New CommonCalcs())
        AddHandler dsm.CountersGetting, handler

        dsm.LoadRecord(0)
        dsm.AddNew()

        dsm.DS.SafeSet("C", "InvoiceMaster", "InvoiceType")
        dsm.DS.SafeSet(ds.SafeGet("CashSales", "CompanyID"), "InvoiceMaster", "CompanyID")
        dsm.DS.SafeSet(ds.SafeGet("CashSales", "ID"), "InvoiceMaster", "CashSalesID")
        dsm.DS.SafeSet(ds.SafeGet("RefCashSales", "InvoiceID"), "InvoiceMaster", "CDMemoInvoiceID")
        dsm.DS.SafeSet(ds.SafeGet("CashSales", "WarehouseMasterID"), "InvoiceMaster", "WarehouseMasterID")
        dsm.DS.SafeSet(GetServerDatePart, "InvoiceMaster", "InvoiceDate")
        dsm.DS.SafeSet(ds.SafeGet("CashSales", "PartnersID"), "InvoiceMaster", "PartnersID")
        dsm.DS.SafeSet(ds.SafeGet("CashSales", "UNP"), "InvoiceMaster", "UNP")
        dsm.DS.SafeSet("APPR", "InvoiceMaster", "Status")
        dsm.DS.SafeSet(CurrentUser.EmployeeID, "InvoiceMaster", "ApprovedBy")
        dsm.DS.SafeSet(GetServerDate, "InvoiceMaster", "ApprovedOn")
        dsm.DS.SafeSet("BGN", "InvoiceMaster", "CurrencyID")
        dsm.DS.SafeSet(ds.SafeGet("CashSales", "VATPct"), "InvoiceMaster", "VATPct")
        If dsm.DS.SafeGet("InvoiceMaster", "VATPct") = 0 AndAlso _
           GetStr(dsm.DS.SafeGet("InvoiceMaster", "EIK_DDS")) <> vbNullString AndAlso _
           Regex.IsMatch(GetStr(dsm.DS.SafeGet("InvoiceMaster", "EIK_DDS")), "^[A-Z]{2}") AndAlso _
           dsm.DS.SafeGet("Partners", "Country") <> "България" Then
            dsm.DS.SafeSet(1, "InvoiceMaster", "DDSTermsID")
        ElseIf dsm.DS.SafeGet("InvoiceMaster", "VATPct") = 0 AndAlso _
           dsm.DS.SafeGet("Partners", "Country") <> Nothing AndAlso _
            Not dsm.DS.SafeGet("Country", "EU") Then
            dsm.DS.SafeSet(3, "InvoiceMaster", "DDSTermsID")
        End If

        Select Case ds.SafeGet("CashSales", "PaymentType")
            Case "cash"
                dsm.DS.SafeSet("КЕШ", "InvoiceMaster", "TermsCode")
            Case "POS"
                dsm.DS.SafeSet("ПОС", "InvoiceMaster", "TermsCode")
            Case "check"
                ' For a check payment, the sale's TermsOfPayment is always used here, since credit
                ' memos have no advance case.
                dsm.DS.SafeSet(ds.SafeGet("CashSales", "TermsOfPayment"), "InvoiceMaster", "TermsCode")
        End Select

        Dim dr As DataRow

        For Each row As DataRow In ds.Tables("CashSalesDetail").Rows
            If row.RowState = DataRowState.Deleted Then Continue For
            dr = dsm.DS.Tables("InvoiceDetail").NewRow
            dr("EntityID") = row("EntityID")
            dr("Qty") = row("Qty")
            If (dr.Table.Columns.Contains("LengthQty") AndAlso row.Table.Columns.Contains("LengthQty")) Then
                dr("LengthQty") = row("LengthQty")
            End If
            If (dr.Table.Columns.Contains("PackQty") AndAlso row.Table.Columns.Contains("PackQty")) Then
                dr("PackQty") = row("PackQty")
            End If
            dr("UnitPrice") = GetDbl(row("UnitPriceNoVAT"))
            ' The net line amount is copied explicitly, rather than left to be computed from price
            ' and quantity.
            dr("Amount") = GetDbl(row("AmountNoVAT"))
            dsm.DS.Tables("InvoiceDetail").Rows.Add(dr)
        Next

        ' Header totals come from the sale's base and VAT amount. RecalcAmounts then runs over the
        ' whole dataset.
        dsm.DS.SafeSet(ds.SafeGet("VIEW", "DCBase"), "InvoiceMaster", "InvoiceAmt")
        dsm.DS.SafeSet(ds.SafeGet("CashSales", "VATAmount"), "InvoiceMaster", "VATAmt")
        dsm.DS.ThisViewCalcs.RecalcAmounts(dsm.DS)

        dsm.Save()

        ' With CustomerPayID of 0, no payment details are linked to the memo.
        If CustomerPayID > 0 Then
            Dim sSQL = "update CustomerPayDetl set InvoiceID=@PARAM1 where CustomerPayID=@PARAM0"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sSQL, CustomerPayID, dsm.DS.SafeGet("InvoiceMaster", "InvoiceID"))
        Else
        End If

        ' Posting or the status update follows the same client check as the invoice path.
        If CurrentClient.Client = RKBaseClients.DRAVOVEX Then
            DravovexCommon.InvoicePosting(dsm.DS, New DataTable)
        Else
            CommonDAL.UpdateInvoiceStatus(dsm.DS.SafeGet("InvoiceMaster", "InvoiceID"), dsm.DS.SafeGet("InvoiceMaster", "InvoiceType"))
        End If

        Return dsm.DS

    End Function

End Class
