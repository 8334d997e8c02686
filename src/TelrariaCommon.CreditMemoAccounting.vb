' Posts the accounting journal for a credit or debit memo held in an RKbaseDataSet. When
' IsYPClosed returns False for the invoice date, it deletes any earlier "DCMemo" journal for the
' invoice and builds a new JournalHeader. That journal gets one credit line per live detail row
' and one client debit line, plus a VAT credit line for "BG" only; it is then saved and the
' invoice's AccStatus is set to 'Close'. Dimensions come from the invoice's MainDimension XML when
' that holds entries, otherwise from the customer type and the product account prefix. Option
' Compare Text makes the "=" and Select Case string tests here case-insensitive.
Option Compare Text

Imports RKbaseCommon

Partial Public Class TelrariaCommon

#Region "Counting"


    ''' <summary>
    ''' Returns False, changing nothing, only when IsYPClosed is True for the invoice date;
    ''' otherwise returns True. That includes a CountingType matching no case, where the old journal
    ''' is deleted and no new one is saved.
    ''' </summary>
    Public Shared Function CDMemoCounting(ByVal ds As RKbaseCommon.RKbaseDataSet) As Boolean
        Dim VATAccKey As String
        Dim AmountBGNWithOutVAT_BG As Double
        Dim AmountBGNWithOutVAT_VOD As Double
        Dim amountTail As Double
        Dim savedJournal As JournalHeader
        Dim sqlCommand As String
        ' Becomes -1 for InvoiceType "C", flipping the sign of every amount and quantity posted
        ' below.
        Dim mult As Double = 1

        ' Deleting by ReferenceID and JournalCode before rebuilding means running this again
        ' replaces the memo's journal rather than adding a second one.
        If Not IsYPClosed(ds.SafeGet("InvoiceMaster", "InvoiceDate", 0)) Then
            'Nulirame stariq jurnal
            sqlCommand = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sqlCommand, CommonRes.GetStr(ds.SafeGet("InvoiceMaster", "InvoiceID", 0)), "DCMemo")
        Else
            Return False
        End If

        ' When this collection has entries it is used for every row line and the client line, and
        ' activeDimDetail is never set or read.
        Dim masterDims As JournalDetailAttributeCollection = RKbaseCommon.JournalDetailAttributeCollection.FromXML(CommonRes.GetStr(ds.SafeGet("InvoiceMaster", "MainDimension", 0)))
        Dim secondDetailDims As JournalDetailAttributeCollection = New JournalDetailAttributeCollection
        Dim tmpDimColl As JournalDetailAttributeCollection
        Dim dimMan As JournalDetailAttributeCollection = GetAdUnitDimension("MAN")
        Dim dimCom As JournalDetailAttributeCollection = GetAdUnitDimension("COM")
        Dim activeDimDetail As String
        If masterDims.Count > 0 Then
            secondDetailDims.MergeDimensions(masterDims)
        Else
            ' Customer type "I" selects the MAN dimension and marks it "M"; any other type selects
            ' COM and marks it "C".
            If ds.SafeGet("Partners", "CustomerType", 0) = "I" Then
                secondDetailDims = dimMan
                activeDimDetail = "M"
            Else
                secondDetailDims = dimCom
                activeDimDetail = "C"
            End If
        End If

        If ds.SafeGet("InvoiceMaster", "InvoiceType", 0) = "C" Then mult = -1
        savedJournal = New JournalHeader("DCMemo", ds.SafeGet("InvoiceMaster", "InvoiceID", 0), ds.SafeGet("InvoiceMaster", "InvoiceDate", 0), Nothing, ds.SafeGet("VIEW", "Reference", 0), CType("1", String))

        Select Case ds.SafeGet("InvoiceMaster", "CountingType", 0)

            Case "BG", "BGNoVAT"

                For Each row As DataRow In ds.Tables("InvoiceDetail").Rows
                    If row.RowState = DataRowState.Deleted Then Continue For

                    ' Without master dimensions, rows whose ProdAccKey starts with "702" always
                    ' add to the COM total. Other rows add to it when the active dimension is "C",
                    ' and to amountTail otherwise. For example, with "M" active, rows of 100
                    ' ("702…") and 300 give AmountBGNWithOutVAT_BG = 100 and amountTail = 300.
                    If masterDims.Count > 0 Then
                        tmpDimColl = masterDims
                    Else
                        If CommonRes.GetStr(ds.SafeGet("ProdAccKey", row)).StartsWith("702") Then
                            tmpDimColl = dimCom
                            AmountBGNWithOutVAT_BG += ds.SafeGet("AmountBGN", row)
                        Else
                            tmpDimColl = secondDetailDims
                            If activeDimDetail = "C" Then
                                AmountBGNWithOutVAT_BG += ds.SafeGet("AmountBGN", row)
                            Else
                                amountTail += ds.SafeGet("AmountBGN", row)
                            End If
                        End If
                    End If

                    ' Each row's amount and CorrQty are posted with the sign from mult, tagged
                    ' with the row's EntityID.
                    savedJournal.AddDetail(AccountHelper.CreditStr,
                                           ds.SafeGet("ProdAccKey", row),
                                           mult * ds.SafeGet("AmountBGN", row),
                                           mult * ds.SafeGet("CorrQty", row), , ,
                                           ds.SafeGet("EntityID", row), tmpDimColl)
                Next row

                ' Only when both totals reach 0.01 does the client line carry MAN and COM
                ' together. GetWeights gets the array in the order tail, COM, and indexes 0 and 1
                ' receive those weights in that order. In the example above, that is the weights
                ' for 300 and 100.
                If AmountBGNWithOutVAT_BG >= 0.01 And amountTail >= 0.01 Then
                    Dim weightColl As ArrayList = CommonDAL.GetWeights(New Double() {amountTail, AmountBGNWithOutVAT_BG})
                    secondDetailDims = dimMan
                    secondDetailDims.MergeDimensions(dimCom)
                    secondDetailDims(0).Weight = weightColl(0)
                    secondDetailDims(1).Weight = weightColl(1)
                End If

                ' The client debit takes its account, amount and quantity from the VIEW table, not
                ' from a sum of the rows.
                savedJournal.AddDetail(AccountHelper.DebitStr,
                                       ds.SafeGet("VIEW", "ClientAccKey", 0), mult * ds.SafeGet("VIEW", "ClientAmtDt", 0),
                                       mult * ds.SafeGet("VIEW", "ClientQtyDt", 0), , , ,
                                       secondDetailDims)

                ' Plain "BG" adds a credit to the sales VAT account; VATAmt is passed as both the
                ' amount and the quantity argument.
                If ds.SafeGet("InvoiceMaster", "CountingType", 0) <> "BGNoVAT" Then
                    VATAccKey = CompanyAccInfo.SalesVATAccKey(1)
                    savedJournal.AddDetail(AccountHelper.CreditStr, VATAccKey, mult * ds.SafeGet("InvoiceMaster", "VATAmt", 0),
                                           mult * ds.SafeGet("InvoiceMaster", "VATAmt", 0), "", , "")
                End If
                ' The journal is saved before the invoice is marked closed, so the status update
                ' runs only after Save returns.
                savedJournal.Save()
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update InvoiceMaster set AccStatus='Close' where InvoiceID=@PARAM0",
                                                              ds.SafeGet("InvoiceMaster", "InvoiceID", 0))

            ' Same row classification and weighting as the "BG" branch, with its own COM
            ' accumulator and no VAT line.
            Case "VOD", "Export"
                For Each row As DataRow In ds.Tables("InvoiceDetail").Rows
                    If row.RowState = DataRowState.Deleted Then Continue For

                    If masterDims.Count > 0 Then
                        tmpDimColl = masterDims
                    Else
                        If CommonRes.GetStr(ds.SafeGet("ProdAccKey", row)).StartsWith("702") Then
                            tmpDimColl = dimCom
                            AmountBGNWithOutVAT_VOD += ds.SafeGet("AmountBGN", row)
                        Else
                            tmpDimColl = secondDetailDims
                            If activeDimDetail = "C" Then
                                AmountBGNWithOutVAT_VOD += ds.SafeGet("AmountBGN", row)
                            Else
                                amountTail += ds.SafeGet("AmountBGN", row)
                            End If
                        End If
                    End If

                    savedJournal.AddDetail(AccountHelper.CreditStr,
                                           ds.SafeGet("ProdAccKey", row),
                                           mult * ds.SafeGet("AmountBGN", row),
                                           mult * ds.SafeGet("CorrQty", row), , ,
                                           ds.SafeGet("EntityID", row), tmpDimColl)
                Next row

                If AmountBGNWithOutVAT_VOD >= 0.01 And amountTail >= 0.01 Then
                    Dim weightColl As ArrayList = CommonDAL.GetWeights(New Double() {amountTail, AmountBGNWithOutVAT_VOD})
                    secondDetailDims = dimMan
                    secondDetailDims.MergeDimensions(dimCom)
                    secondDetailDims(0).Weight = weightColl(0)
                    secondDetailDims(1).Weight = weightColl(1)
                End If

                savedJournal.AddDetail(AccountHelper.DebitStr,
                                       ds.SafeGet("VIEW", "ClientAccKey", 0), mult * ds.SafeGet("VIEW", "ClientAmtDt", 0),
                                       mult * ds.SafeGet("VIEW", "ClientQtyDt", 0), , , ,
                                       secondDetailDims)

                savedJournal.Save()
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update InvoiceMaster set AccStatus='Close' where InvoiceID=@PARAM0",
                                                              ds.SafeGet("InvoiceMaster", "InvoiceID", 0))
        End Select

        Return True
    End Function

#End Region

End Class
