' Posts an accounting protocol held in a dataset to the general ledger as one or more balanced
' journals, then marks the protocol closed. The protocol date drives both the closed-period check
' and the month-end date used for balance lookups. Any journals already posted for the protocol
' are deleted before the new ones are built. The protocol Type picks the posting pattern, and each
' pattern reads the AccProtocol header row, the AccProtocolDetail rows or the VIEW summary row.
' Option Compare Text makes the string tests on Type and InvoiceType case-insensitive, so "pca"
' matches "PCA".
Option Compare Text

Imports RKbaseCommon.RKbaseDataSet
Imports RKbaseCommon

Partial Public Class TelrariaCommon

    ''' <summary>
    ''' Returns False, posting nothing and leaving the status unchanged, when the protocol date
    ''' falls in a closed period. Otherwise it returns True after every journal is saved and the
    ''' status is updated.
    ''' </summary>
    Public Shared Function ProtocolCounting(ByVal ds As RKbaseDataSet) As Boolean

        Dim saldo As Double, yearSaldo As Double, vatRate As Double
        Dim year As Integer, month As Integer
        Dim heFrom As JournalHeader
        Dim heTo As JournalHeader
        Dim daFinish As JournalDetailAttributeCollection
        Dim dr As DataRow
        Dim daDimension As RKbaseCommon.JournalDetailAttributeCollection
        Dim daDimSkl As RKbaseCommon.JournalDetailAttributeCollection
        Dim monthenddate As DateTime
        Dim strSql As String
        ' Passed unchanged to AccountSaldo in the MOS branch.
        Dim wayOfPaying As Integer = 1

        year = CType(ds.SafeGet("AccProtocol", "Date", 0), DateTime).Year
        month = CType(ds.SafeGet("AccProtocol", "Date", 0), DateTime).Month
        ' Last day of the protocol's month: for February of a non-leap year, DaysInMonth gives 28.
        ' Only the MOS balance lookup uses it.
        monthenddate = New DateTime(year, month, DateTime.DaysInMonth(year, month))

        ' The delete comes before any Save so that posting the same protocol again replaces its
        ' journals instead of doubling them. Each journal below is built with the same "Protocol"
        ' literal and protocol ID that this delete filters on.
        If Not IsYPClosed(ds.SafeGet("AccProtocol", "Date", 0)) Then
            strSql = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(strSql, RKbaseCommon.CommonRes.GetStr(ds.SafeGet("AccProtocol", "ID", 0)), "Protocol")
        Else
            Return False
        End If

        ' The protocol's dimension group is merged with its MainDimension XML. The result is
        ' attached to the header-level lines and merged into every detail row's own dimensions.
        daDimension = JournalDetailAttributeCollection.FromDimensionGroup(RKbaseCommon.CommonRes.GetInt(ds.SafeGet("AccProtocol", "DimGroupID", 0)))
        daDimSkl = JournalDetailAttributeCollection.FromXML(RKbaseCommon.CommonRes.GetStr(ds.SafeGet("AccProtocol", "MainDimension", 0)))
        daDimension.MergeDimensions(daDimSkl, True)

        If ds.SafeGet("AccProtocol", "Type", 0) = "PCA" Then

            heFrom = New JournalHeader("Protocol", ds.SafeGet("AccProtocol", "ID", 0), CType(ds.SafeGet("AccProtocol", "Date", 0), DateTime), Nothing, ds.SafeGet("AccProtocol", "Notes", 0), "1")
            ' PCA posts VATAmount as both debit and credit, so the journal balances by
            ' construction and carries no dimensions.
            heFrom.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.PurchaseVATAccKey(1), CDbl(ds.SafeGet("AccProtocol", "VATAmount", 0)), CDbl(ds.SafeGet("AccProtocol", "VATAmount", 0)), "", 0, "", Nothing)
            heFrom.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.CAPurchaseVatAccKey(1), CDbl(ds.SafeGet("AccProtocol", "VATAmount", 0)), CDbl(ds.SafeGet("AccProtocol", "VATAmount", 0)), "", 0, "", Nothing)
            heFrom.Save()

        ElseIf ds.SafeGet("AccProtocol", "Type", 0) = "MOS" Then

            heFrom = New JournalHeader("Protocol", ds.SafeGet("AccProtocol", "ID", 0), CType(ds.SafeGet("AccProtocol", "Date", 0), DateTime), Nothing, ds.SafeGet("AccProtocol", "Notes", 0), "1")
            heFrom.AddDetail(AccountHelper.DebitStr, "6140-00001/01", CDbl(ds.SafeGet("AccProtocol", "Amount", 0)), CDbl(ds.SafeGet("AccProtocol", "Amount", 0)), Nothing, 0, Nothing, daDimension)

            ' Deleted rows are skipped because reading their fields would throw. Rows whose
            ' account key or Amount is missing are skipped too; a zero Amount or an empty key
            ' compares equal to Nothing here and is dropped as well.
            For Each dr In ds.Tables("AccProtocolDetail").Rows
                If dr.RowState <> DataRowState.Deleted Then
                    If ds.SafeGet("ProdAccKey", dr) <> Nothing Then
                        If ds.SafeGet("Amount", dr) <> Nothing Then
                            ' yearSaldo and saldo are read right after this call, so they carry
                            ' its results for this row's account at month end. They are not reset
                            ' between rows.
                            Call AccountDAL.AccountSaldo(ds.SafeGet("ProdAccKey", dr), monthenddate, yearSaldo, saldo, True, wayOfPaying, Nothing)

                            ' The ratio is forced to 0 when saldo rounds to zero at 8 decimals.
                            ' IIf evaluates both arms, but Double division by zero yields Infinity
                            ' or NaN rather than throwing, so the guard still returns 0. Example:
                            ' yearSaldo 150 and saldo 10 give 15, and a Qty of 4 is then credited
                            ' as 60.
                            vatRate = IIf(ExternalFunc.afRound(saldo, 8) = 0, 0, yearSaldo / saldo)
                            ' The row's own Dimensions XML comes first, and the protocol-level
                            ' dimensions are merged into it.
                            daFinish = JournalDetailAttributeCollection.FromXML(CommonRes.GetStr(dr("Dimensions")))
                            daFinish.MergeDimensions(daDimension, True)
                            heFrom.AddDetail(AccountHelper.CreditStr, ds.SafeGet("ProdAccKey", dr), CDbl(ds.SafeGet("Qty", dr) * vatRate), CDbl(ds.SafeGet("Qty", dr)), Nothing, 0, ds.SafeGet("EntityID", dr), daFinish)
                        End If
                    End If
                End If
            Next
            heFrom.Save()

        ElseIf ds.SafeGet("AccProtocol", "Type", 0) = "SCS" Then

            ' SCS saves four separate journals. This first one debits the header Amount and
            ' credits each qualifying detail row with its own Amount.
            heFrom = New JournalHeader("Protocol", ds.SafeGet("AccProtocol", "ID", 0), CType(ds.SafeGet("AccProtocol", "Date", 0), DateTime), Nothing, ds.SafeGet("AccProtocol", "Notes", 0), "1")
            heFrom.AddDetail(AccountHelper.DebitStr, "6090-060006/02", CDbl(ds.SafeGet("AccProtocol", "Amount", 0)), CDbl(ds.SafeGet("AccProtocol", "Amount", 0)), Nothing, 0, Nothing, daDimension)
            For Each dr In ds.Tables("AccProtocolDetail").Rows
                If dr.RowState <> DataRowState.Deleted Then
                    If ds.SafeGet("ProdAccKey", dr) <> Nothing Then
                        If ds.SafeGet("Amount", dr) <> Nothing Then
                            daFinish = JournalDetailAttributeCollection.FromXML(CommonRes.GetStr(dr("Dimensions")))
                            daFinish.MergeDimensions(daDimension, True)
                            heFrom.AddDetail(AccountHelper.CreditStr, ds.SafeGet("ProdAccKey", dr), CDbl(ds.SafeGet("Amount", dr)), CDbl(ds.SafeGet("Qty", dr)), Nothing, 0, ds.SafeGet("EntityID", dr), daFinish)
                        End If
                    End If
                End If
            Next
            heFrom.Save()

            heFrom = New JournalHeader("Protocol", ds.SafeGet("AccProtocol", "ID", 0), CType(ds.SafeGet("AccProtocol", "Date", 0), DateTime), Nothing, ds.SafeGet("AccProtocol", "Notes", 0), "1")
            ' A two-line journal that moves the header Amount between two fixed accounts, both
            ' carrying the protocol dimensions.
            heFrom.AddDetail(AccountHelper.DebitStr, "6110-990001/01", CDbl(ds.SafeGet("AccProtocol", "Amount", 0)), CDbl(ds.SafeGet("AccProtocol", "Amount", 0)), Nothing, 0, Nothing, daDimension)
            heFrom.AddDetail(AccountHelper.CreditStr, "6090-060006/02", CDbl(ds.SafeGet("AccProtocol", "Amount", 0)), CDbl(ds.SafeGet("AccProtocol", "Amount", 0)), Nothing, 0, Nothing, daDimension)
            heFrom.Save()

            heFrom = New JournalHeader("Protocol", ds.SafeGet("AccProtocol", "ID", 0), CType(ds.SafeGet("AccProtocol", "Date", 0), DateTime), Nothing, ds.SafeGet("AccProtocol", "Notes", 0), "1")
            ' In these last two SCS journals, VATAmount is the posted amount and Amount fills the
            ' quantity argument.
            heFrom.AddDetail(AccountHelper.DebitStr, "6090-060003/01", CDbl(ds.SafeGet("AccProtocol", "VATAmount", 0)), CDbl(ds.SafeGet("AccProtocol", "Amount", 0)), Nothing, 0, Nothing, daDimension)
            heFrom.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.SalesVATAccKey(1), CDbl(ds.SafeGet("AccProtocol", "VATAmount", 0)), CDbl(ds.SafeGet("AccProtocol", "Amount", 0)), Nothing, 0, Nothing, daDimension)
            heFrom.Save()

            heFrom = New JournalHeader("Protocol", ds.SafeGet("AccProtocol", "ID", 0), CType(ds.SafeGet("AccProtocol", "Date", 0), DateTime), Nothing, ds.SafeGet("AccProtocol", "Notes", 0), "1")
            heFrom.AddDetail(AccountHelper.DebitStr, "6140-000001/01", CDbl(ds.SafeGet("AccProtocol", "VATAmount", 0)), CDbl(ds.SafeGet("AccProtocol", "Amount", 0)), Nothing, 0, Nothing, daDimension)
            heFrom.AddDetail(AccountHelper.CreditStr, "6090-060003/01", CDbl(ds.SafeGet("AccProtocol", "VATAmount", 0)), CDbl(ds.SafeGet("AccProtocol", "Amount", 0)), Nothing, 0, Nothing, daDimension)
            heFrom.Save()

        Else

            ' InvoiceType "A" posts only the supplier credit and the advance debit from the VIEW
            ' row. Any other type also debits every qualifying detail row.
            If ds.SafeGet("SupplierInvoiceMaster", "InvoiceType", 0) = "A" Then

                heFrom = New JournalHeader("Protocol", ds.SafeGet("AccProtocol", "ID", 0), CType(ds.SafeGet("AccProtocol", "Date", 0), DateTime), ds.SafeGet("AccProtocol", "Notes", 0), Nothing, "1")
                heFrom.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "SupplAccKey", 0), CDbl(ds.SafeGet("VIEW", "SupplAmtCt", 0)), CDbl(ds.SafeGet("VIEW", "SupplQtyCt", 0)), Nothing, 0, Nothing, daDimension)
                heFrom.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "SupplAdvAccKey", 0), CDbl(ds.SafeGet("VIEW", "SupplAdvAmtDt", 0)), CDbl(ds.SafeGet("VIEW", "SupplAdvQtyDt", 0)), Nothing, 0, Nothing, daDimension)
                heFrom.Save()
            Else
                heFrom = New JournalHeader("Protocol", ds.SafeGet("AccProtocol", "ID", 0), CType(ds.SafeGet("AccProtocol", "Date", 0), DateTime), ds.SafeGet("AccProtocol", "Notes", 0), Nothing, "1")
                heFrom.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "SupplAccKey", 0), CDbl(ds.SafeGet("VIEW", "SupplAmtCt", 0)), CDbl(ds.SafeGet("VIEW", "SupplQtyCt", 0)), Nothing, 0, Nothing, daDimension)

                For Each dr In ds.Tables("AccProtocolDetail").Rows
                    If dr.RowState <> DataRowState.Deleted Then
                        If ds.SafeGet("ProdAccKey", dr) <> Nothing Then
                            If ds.SafeGet("Amount", dr) <> Nothing Then
                                daFinish = JournalDetailAttributeCollection.FromXML(CommonRes.GetStr(dr("Dimensions")))
                                daFinish.MergeDimensions(daDimension, True)
                                heFrom.AddDetail(AccountHelper.DebitStr, ds.SafeGet("ProdAccKey", dr), CDbl(ds.SafeGet("Amount", dr)), CDbl(ds.SafeGet("Qty", dr)), Nothing, 0, ds.SafeGet("EntityID", dr), daFinish)

                                If ds.SafeGet("FinishAccKey", dr) <> Nothing Then
                                    ' Details.Last is the line AddDetail just appended for this
                                    ' row. It must be taken before the next AddDetail so that
                                    ' FinishExpCounting receives this row's own line.
                                    Dim hdrFrom As JournalDetail = heFrom.Details.Last
                                    FinishExpCounting(heFrom, hdrFrom, ds.SafeGet("FinishAccKey", dr), 0)
                                End If
                            End If
                        End If
                    End If
                Next
                ' The advance debit is added only when the VIEW row has a non-empty, non-zero
                ' advance amount. Otherwise the journal holds just the supplier credit and the row
                ' debits.
                If ds.SafeGet("VIEW", "SupplAdvAmtDt", 0) <> Nothing Then
                    heFrom.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "SupplAdvAccKey", 0), CDbl(ds.SafeGet("VIEW", "SupplAdvAmtDt", 0)), CDbl(ds.SafeGet("VIEW", "SupplAdvQtyDt", 0)), Nothing, 0, Nothing, daDimension)
                End If

                heFrom.Save()
            End If

            ' IncludeSJ adds a separate journal that debits the RCt key, credits the RDt key and
            ' credits sales VAT with the protocol VATAmount.
            If ds.SafeGet("AccProtocol", "IncludeSJ", 0) Then

                heTo = New JournalHeader("Protocol", ds.SafeGet("AccProtocol", "ID", 0), CType(ds.SafeGet("AccProtocol", "Date", 0), DateTime), Nothing, "", "1")

                heTo.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "RCtVOPAccKey", 0), CDbl(ds.SafeGet("VIEW", "RCtVOPAmt", 0)), CDbl(ds.SafeGet("VIEW", "RCtVOPAmt", 0)), "", 0, "", Nothing)
                heTo.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "RDtVOPAccKey", 0), CDbl(ds.SafeGet("VIEW", "RDtVOPAmt", 0)), CDbl(ds.SafeGet("VIEW", "RDtVOPQty", 0)), "", 0, "", Nothing)
                heTo.AddDetail(AccountHelper.CreditStr, CompanyAccInfo.SalesVATAccKey(1), CDbl(ds.SafeGet("AccProtocol", "VATAmount", 0)), CDbl(ds.SafeGet("AccProtocol", "VATAmount", 0)), "", 0, "", Nothing)

                heTo.Save()
            End If

            ' The same three accounts as the IncludeSJ journal, with debit and credit swapped and
            ' purchase VAT used instead of sales VAT. It is posted only when DCBase is non-zero.
            ' VB's And evaluates both conditions.
            If ds.SafeGet("AccProtocol", "IncludeDJ", 0) And ds.SafeGet("AccProtocol", "DCBase", 0) <> 0 Then
                heTo = New JournalHeader("Protocol", ds.SafeGet("AccProtocol", "ID", 0), CType(ds.SafeGet("AccProtocol", "Date", 0), DateTime), Nothing, "", "1")
                heTo.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "RCtVOPAccKey", 0), CDbl(ds.SafeGet("VIEW", "RCtVOPAmt", 0)), CDbl(ds.SafeGet("VIEW", "RCtVOPAmt", 0)), "", 0, "", Nothing)
                heTo.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "RDtVOPAccKey", 0), CDbl(ds.SafeGet("VIEW", "RDtVOPAmt", 0)), CDbl(ds.SafeGet("VIEW", "RDtVOPQty", 0)), "", 0, "", Nothing)
                heTo.AddDetail(AccountHelper.DebitStr, CompanyAccInfo.PurchaseVATAccKey(1), CDbl(ds.SafeGet("AccProtocol", "VATAmount", 0)), CDbl(ds.SafeGet("AccProtocol", "VATAmount", 0)), "", 0, "", Nothing)

                heTo.Save()
            End If

        End If

        ' The status is set only after every Save has run, so an exception from an earlier call
        ' leaves the protocol unclosed.
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update AccProtocol set AccStatus='Close' where ID=@PARAM0", ds.SafeGet("AccProtocol", "ID", 0))
        Return True

    End Function
End Class
