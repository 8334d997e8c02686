' Posts ledger journals for a closed production order, sums two sets of monthly sales and delivery
' figures, and spreads an extra amount across filtered rows. TechOrderCounting reads the header,
' VIEW and vTechOrderInventory tables of one dataset. It clears earlier journals for the order,
' builds one or more JournalHeader objects whose shape depends on AccType, saves them, and then
' marks the order as accounted. DDSReport runs two aggregate queries for the month of a given date
' and copies each sum into a dictionary keyed by its field code. AddExpDistrib returns a copy of
' the matching rows with a new column holding each row's proportional share, with the rounding
' remainder placed on the last row.
Option Compare Text

Imports RKbaseCommon
Imports RKbaseControlLib
Imports System.Windows.Forms
Imports RKbaseFiscDev

Partial Public Class TelrariaCommon

    Public Shared Function TechOrderCounting(ds As RKbaseDataSet) As Boolean
        ' When IsYPClosed reports the closing date's period as closed, the method returns False at
        ' once, with no deletion, posting or status change. Otherwise it deletes journals already
        ' posted under this order ID and the TechOrder code, so running it again replaces the
        ' entries instead of duplicating them.
        If Not IsYPClosed(CDate(ds.SafeGet("TechOrderHeader", "ClosedOn", 0))) Then
            Dim cmd As String = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(cmd, CommonRes.GetStr(ds.SafeGet("TechOrderHeader", "ID", 0)), "TechOrder")
        Else
            Return False
        End If
        Dim ja As JournalDetailAttributeCollection
        ' Without a stored MainDimension, the attribute set from GetAdUnitDimension("MAN") is
        ' used; the same ja is attached to every detail line below.
        If ds.SafeGet("TechOrderHeader", "MainDimension", 0) = Nothing Then
            ja = GetAdUnitDimension("MAN")
        Else
            ja = JournalDetailAttributeCollection.FromXML(CommonRes.GetStr(ds.SafeGet("TechOrderHeader", "MainDimension", 0)))
        End If
        Dim pd As DateTime = CommonRes.GetDate(ds.SafeGet("TechOrderHeader", "ClosedOn", 0))
        Dim mjh As JournalHeader
        ' Journals are dated on the last day of the closing month, so a closing on the 14th of
        ' February in a leap year posts on the 29th.
        Dim jdate As DateTime = New DateTime(pd.Year, pd.Month, DateTime.DaysInMonth(pd.Year, pd.Month))
        ' AccType 1 posts in up to three steps. Materials outside account 303 are credited against
        ' the expense account, the expense is then moved to DistAccKey, and finally the 303
        ' materials plus the expense are capitalised into ProdAccKey.
        If ds.SafeGet("VIEW", "AccType", 0) = 1 And ds.SafeGet("VIEW", "ExpAccKey", 0) <> Nothing Then
            mjh = New JournalHeader("TechOrder", ds.SafeGet("TechOrderHeader", "ID", 0), jdate, ds.SafeGet("TechOrderHeader", "CompDesc", 0), "", "1")
            Dim cpdrs As DataRow
            For Each cpdrs In ds.Tables("vTechOrderInventory").Rows
                If cpdrs.RowState <> DataRowState.Deleted Then
                    If Not CommonRes.GetStr(cpdrs("MatlAccKey")).StartsWith("303") Then
                        mjh.AddDetail(AccountHelper.CreditStr, cpdrs("MatlAccKey"), ds.SafeGet("MatlAmt", cpdrs), ds.SafeGet("Qty", cpdrs), Nothing, 0, cpdrs("EntityID"), ja)
                    End If
                End If
            Next
            mjh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ExpAccKey", 0), ds.SafeGet("VIEW", "ExpAmt", 0), ds.SafeGet("VIEW", "ExpAmt", 0), Nothing, 0, Nothing, ja)

            ' The expense debit is always present, so a count above one means at least one
            ' material credit was added; a journal holding only the debit is not saved.
            If mjh.Details.Count > 1 Then
                mjh.Save()

            End If
            If ds.SafeGet("VIEW", "DistAccKey", 0) <> Nothing Then
                mjh = New JournalHeader("TechOrder", ds.SafeGet("TechOrderHeader", "ID", 0), jdate, Nothing, "", "1")
                mjh.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "ExpAccKey", 0), ds.SafeGet("VIEW", "ExpAmt", 0), ds.SafeGet("VIEW", "ExpAmt", 0), Nothing, 0, Nothing, ja)
                mjh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "DistAccKey", 0), ds.SafeGet("VIEW", "ExpAmt", 0), ds.SafeGet("VIEW", "ExpAmt", 0), Nothing, 0, Nothing, ja)
                mjh.Save()
            End If

            If ds.SafeGet("VIEW", "ProdAccKey", 0) <> Nothing Then
                Dim edrs As DataRow
                Dim ematlcost As Double
                mjh = New JournalHeader("TechOrder", ds.SafeGet("TechOrderHeader", "ID", 0), jdate, Nothing, "", "1")
                ' This second pass over the inventory rows takes exactly the 303 rows that the
                ' first pass skipped, so each material row is credited once.
                For Each edrs In ds.Tables("vTechOrderInventory").Rows
                    If edrs.RowState <> DataRowState.Deleted Then
                        If CommonRes.GetStr(edrs("MatlAccKey")).StartsWith("303") Then
                            mjh.AddDetail(AccountHelper.CreditStr, edrs("MatlAccKey"), ds.SafeGet("MatlAmt", edrs), ds.SafeGet("Qty", edrs), Nothing, 0, edrs("EntityID"), ja)
                            ' ematlcost lets the product debit balance the credits. For example,
                            ' ExpAmt 100 with 303 rows of 30 and 20 gives credits of 30, 20 and
                            ' 100 and a debit of 150.
                            ematlcost += ds.SafeGet("MatlAmt", edrs)
                        End If
                    End If
                Next
                mjh.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "DistAccKey", 0), ds.SafeGet("VIEW", "ExpAmt", 0), ds.SafeGet("VIEW", "ExpAmt", 0), Nothing, 0, Nothing, ja)

                mjh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ProdAccKey", 0), ds.SafeGet("VIEW", "ExpAmt", 0) + ematlcost, ds.SafeGet("TechOrderHeader", "GoodQty", 0), Nothing, 0, ds.SafeGet("TechOrderHeader", "BaseCompID", 0), ja)
                mjh.Save()

            End If

        ElseIf ds.SafeGet("VIEW", "AccType", 0) = 2 And ds.SafeGet("VIEW", "ExpAccKey", 0) <> Nothing Then
            ' AccType 2 credits every material row to production and debits ProdAccKey with
            ' ExpAmt. It then reverses that amount from production into the expense account and,
            ' if a distribution account exists, moves it on to DistAccKey.
            mjh = New JournalHeader("TechOrder", ds.SafeGet("TechOrderHeader", "ID", 0), jdate, ds.SafeGet("TechOrderHeader", "CompDesc", 0), "", "1")
            For Each cpdrs As DataRow In ds.Tables("vTechOrderInventory").Rows
                If cpdrs.RowState <> DataRowState.Deleted Then
                    mjh.AddDetail(AccountHelper.CreditStr, cpdrs("MatlAccKey"), ds.SafeGet("MatlAmt", cpdrs), ds.SafeGet("Qty", cpdrs), Nothing, 0, cpdrs("EntityID"), ja)
                End If
            Next
            mjh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ProdAccKey", 0), ds.SafeGet("VIEW", "ExpAmt", 0), ds.SafeGet("TechOrderHeader", "GoodQty", 0), Nothing, 0, ds.SafeGet("TechOrderHeader", "BaseCompID", 0), ja)

            If mjh.Details.Count > 1 Then
                mjh.Save()

            End If

            If ds.SafeGet("VIEW", "ProdAccKey", 0) <> Nothing Then
                mjh = New JournalHeader("TechOrder", ds.SafeGet("TechOrderHeader", "ID", 0), jdate, Nothing, "", "1")
                mjh.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "ProdAccKey", 0), ds.SafeGet("VIEW", "ExpAmt", 0), ds.SafeGet("TechOrderHeader", "GoodQty", 0), Nothing, 0, Nothing, ja)
                mjh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ExpAccKey", 0), ds.SafeGet("VIEW", "ExpAmt", 0), ds.SafeGet("VIEW", "ExpAmt", 0), Nothing, 0, Nothing, ja)
                mjh.Save()
            End If

            If ds.SafeGet("VIEW", "DistAccKey", 0) <> Nothing Then
                mjh = New JournalHeader("TechOrder", ds.SafeGet("TechOrderHeader", "ID", 0), jdate, Nothing, "", "1")
                mjh.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "ExpAccKey", 0), ds.SafeGet("VIEW", "ExpAmt", 0), ds.SafeGet("VIEW", "ExpAmt", 0), Nothing, 0, Nothing, ja)
                mjh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "DistAccKey", 0), ds.SafeGet("VIEW", "ExpAmt", 0), ds.SafeGet("VIEW", "ExpAmt", 0), Nothing, 0, Nothing, ja)
                mjh.Save()
            End If
        Else

            ' Any other AccType, or a missing expense account, gives a single journal of all
            ' material credits against one production debit. It is saved without the detail-count
            ' check.
            mjh = New JournalHeader("TechOrder", ds.SafeGet("TechOrderHeader", "ID", 0), jdate, ds.SafeGet("TechOrderHeader", "CompDesc", 0), "", "1")
            For Each cpdrs As DataRow In ds.Tables("vTechOrderInventory").Rows
                If cpdrs.RowState <> DataRowState.Deleted Then
                    mjh.AddDetail(AccountHelper.CreditStr, cpdrs("MatlAccKey"), ds.SafeGet("MatlAmt", cpdrs), ds.SafeGet("Qty", cpdrs), Nothing, 0, cpdrs("EntityID"), ja)
                End If
            Next
            mjh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ProdAccKey", 0), ds.SafeGet("VIEW", "ExpAmt", 0), ds.SafeGet("TechOrderHeader", "GoodQty", 0), Nothing, 0, ds.SafeGet("TechOrderHeader", "BaseCompID", 0), ja)
            mjh.Save()
        End If
        ' The order is flagged as accounted only after every journal above has been saved.
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update TechOrderHeader set AccStatus=1 where ID=@PARAM0", ds.SafeGet("TechOrderHeader", "ID", 0))
        Return True
    End Function

    ''' <summary>
    ''' Both queries filter on month and year of Period, so any day inside a month gives the same
    ''' figures.
    ''' </summary>
    Public Shared Function DDSReport(ByVal Period As DateTime) As Dictionary(Of String, Object)
        Dim result As New Dictionary(Of String, Object)
        'Sumar
        Dim cmd As String
        ' isnull on DOVOP and DO82 keeps a null in one column from dropping the other column's
        ' value out of F12 for that row.
        cmd = "select sum(DOTotal) as F01,sum(DDSTotal) as F20,sum(DOWithDDS) as F11,sum(DDSBG) as F21,sum(isnull(DOVOP,0)+isnull(DO82,0)) as F12,sum(DDSVOP) as F22,sum(DDSOthers) as F23, " &
            "sum(DO7) as F13,sum(DDS7) as F24,sum(DOExport) as F14,sum(DOVOD) as F15, sum(DO173) as F16,sum(DOVOD21) as F17,sum(DOVOD69) as F18,sum(DOFree) as F19 " &
            " from vDDSJSales where month(Date)=month(@PARAM0) and year(Date)=year(@PARAM0)"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(cmd, False, Period)
        ' An aggregate with no GROUP BY returns exactly one row even when no sales match, with
        ' null sums. That makes Rows(0) always present, and every value passes through
        ' CommonRes.GetDbl.
        Dim sumRow As DataRow = dt.Rows(0)
        ' F41 rounds each row's DDSWithDC to two decimals before summing, so it can differ from
        ' the rounded total of the raw values.
        cmd = "select sum(DONoDC) as F30,sum(DOWithDC) as F31,sum(DOPartDC) as F32,sum(round(DDSWithDC, 2)) as F41,sum(DDSPartDC) as F42,sum(AnualAdj) as F43 " &
            " from vDDSJDelivBase where month(Date)=month(@PARAM0) and year(Date)=year(@PARAM0)"
        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(cmd, False, Period)
        Dim delivRow As DataRow = dt.Rows(0)
        result.Add("F01", CommonRes.GetDbl(sumRow("F01")))
        result.Add("F20", CommonRes.GetDbl(sumRow("F20")))
        result.Add("F11", CommonRes.GetDbl(sumRow("F11")))
        result.Add("F21", CommonRes.GetDbl(sumRow("F21")))
        result.Add("F12", CommonRes.GetDbl(sumRow("F12")))
        result.Add("F22", CommonRes.GetDbl(sumRow("F22")))
        result.Add("F23", CommonRes.GetDbl(sumRow("F23")))
        result.Add("F13", CommonRes.GetDbl(sumRow("F13")))
        result.Add("F24", CommonRes.GetDbl(sumRow("F24")))
        result.Add("F14", CommonRes.GetDbl(sumRow("F14")))
        result.Add("F15", CommonRes.GetDbl(sumRow("F15")))
        result.Add("F16", CommonRes.GetDbl(sumRow("F16")))
        result.Add("F17", CommonRes.GetDbl(sumRow("F17")))
        result.Add("F18", CommonRes.GetDbl(sumRow("F18")))
        result.Add("F19", CommonRes.GetDbl(sumRow("F19")))
        result.Add("F30", CommonRes.GetDbl(delivRow("F30")))
        result.Add("F31", CommonRes.GetDbl(delivRow("F31")))
        result.Add("F32", CommonRes.GetDbl(delivRow("F32")))
        result.Add("F41", CommonRes.GetDbl(delivRow("F41")))
        result.Add("F42", CommonRes.GetDbl(delivRow("F42")))
        result.Add("F43", CommonRes.GetDbl(delivRow("F43")))


        Return result
    End Function

    ''' <summary>
    ''' An AddAmount smaller than 0.01 in magnitude returns a new DataTable with no columns, not a
    ''' copy of tb's schema.
    ''' </summary>
    Public Shared Function AddExpDistrib(tb As DataTable, Filter As String, AmountFld As String, AddAmount As Double) As DataTable
        If Math.Abs(AddAmount) < 0.01 Then Return New DataTable
        ' Clone copies only the schema; the selected rows are imported afterwards, so tb itself is
        ' never changed.
        Dim result As DataTable = tb.Clone
        Dim dra() As DataRow = tb.Select(Filter)
        Dim dr As DataRow
        For Each dr In dra
            result.ImportRow(dr)
        Next
        ' The share column is added after the import, so each imported row holds DBNull there
        ' until the loop below fills it.
        result.Columns.Add("_AddAmount", GetType(Double))
        Dim sum As Double
        Dim cnt As Integer
        ' The base total comes from the selected source rows, which are the same rows, in the same
        ' order, as result.
        For Each dr In dra
            If dr.RowState <> DataRowState.Deleted Then
                sum += CommonRes.GetDbl(dr(AmountFld))
            End If
        Next
        Dim addsum As Double
        Dim addlast As Double
        For Each dr In result.Rows
            addlast = 0
            If dr.RowState <> DataRowState.Deleted Then
                ' Only a positive AddAmount with a nonzero base total is distributed; otherwise
                ' every row gets 0.
                If (AddAmount > 0) Then
                    If sum <> 0 Then
                        ' All rows except the last get their share rounded to two places, and the
                        ' last takes the remainder, so the shares add up to exactly AddAmount.
                        ' Amounts 1, 1, 1 sharing 10 give 3.33, 3.33 and 3.34.
                        If cnt < dra.Length - 1 Then
                            addlast = CDbl(ExternalFunc.afRound(CommonRes.GetDbl(dr(AmountFld)) * AddAmount / sum, 2))
                            addsum += addlast
                        Else
                            addlast = AddAmount - addsum
                        End If
                    End If
                End If
            End If
            dr("_AddAmount") = addlast
            ' cnt rises for every row, so its value matches the row's position in dra when finding
            ' the last row.
            cnt += 1
        Next
        Return result
    End Function

End Class
