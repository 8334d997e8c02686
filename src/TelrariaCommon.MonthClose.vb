' Month-end closing: builds journal entries from stored operation patterns, plus helpers for
' dimensions, component cost and account values. MonthClose handles each pattern ID in turn. It
' first deletes that month's earlier MEFIN journals for the pattern, then reads the pattern header
' and its correspondence rows. It either transfers balances or turnovers fetched through
' GetAccountValues into one balancing journal, or posts a capped recurring installment. Option
' Compare Text makes string comparisons case-insensitive, including the Select Case in
' GetAccountValues and the DbCr checks.
Option Compare Text

Imports RKbaseCommon

Partial Public Class TelrariaCommon

    ''' <summary>
    ''' Each dimension helper returns a new collection with one entry for its dimension code. The
    ''' other AddNew arguments are the same in all seven helpers; only the code and the value
    ''' change.
    ''' </summary>
    Public Shared Function GetAdUnitDimension(ByVal value As String) As JournalDetailAttributeCollection
        Dim d As New JournalDetailAttributeCollection
        d.AddNew("AD_UNIT", "", value, "", "", False, 1)
        Return d
    End Function
    Public Shared Function GetProjectDimension(ByVal value As String) As JournalDetailAttributeCollection
        Dim d As New JournalDetailAttributeCollection
        d.AddNew("AD_PROJECT", "", value, "", "", False, 1)
        Return d
    End Function
    ''' <summary>
    ''' The Integer value goes into the same AddNew argument that the String helpers use.
    ''' </summary>
    Public Shared Function GetPartnerDimension(ByVal value As Integer) As JournalDetailAttributeCollection
        Dim d As New JournalDetailAttributeCollection
        d.AddNew("AD_PARTNER", "", value, "", "", False, 1)
        Return d
    End Function
    Public Shared Function GetDepartmentDimension(ByVal value As Integer) As JournalDetailAttributeCollection
        Dim d As New JournalDetailAttributeCollection
        d.AddNew("AD_DEPART", "", value, "", "", False, 1)
        Return d
    End Function
    Public Shared Function GetWarehouseDimension(ByVal value As Integer) As JournalDetailAttributeCollection
        Dim d As New JournalDetailAttributeCollection
        d.AddNew("AD_WRH", "", value, "", "", False, 1)
        Return d
    End Function
    Public Shared Function GetEmployeeDimension(ByVal value As Integer) As JournalDetailAttributeCollection
        Dim d As New JournalDetailAttributeCollection
        d.AddNew("AD_EMPL", "", value, "", "", False, 1)
        Return d
    End Function
    Public Shared Function GetEntityDimension(ByVal value As String) As JournalDetailAttributeCollection
        Dim d As New JournalDetailAttributeCollection
        d.AddNew("AD_ENTITY", "", value, "", "", False, 1)
        Return d
    End Function

    ''' <summary>
    ''' Same cost walk as GetCostByDetl, except that AccData is keyed by the material key alone and
    ''' the price fallback gets the key, year, month and per.
    ''' </summary>
    Private Shared Function GetCostByDetl_old(ByVal CompID As String, ByVal Qty As Double, ByVal AccData As Dictionary(Of String, ArrayList), ByVal yr As Integer, ByVal mn As Integer) As Double
        Dim TreeDT As DataTable
        Dim amt As Double
        Dim key As String
        Dim accvalues As ArrayList
        Dim per As Integer = 1
        Dim price As Double
        ' Returning early on zero quantity skips the tree query and keeps the final division from
        ' dividing by zero.
        If Qty = 0 Then Return 0
        TreeDT = CommonDAL.GetCompTreeWithQty(CompID, Qty)
        For Each dr As DataRow In TreeDT.Rows
            ' Only tree rows of Type 0, or rows with a positive SupplierID, add to the cost. VB's
            ' Or evaluates both sides.
            If dr("Type") = 0 Or CommonRes.GetInt(dr("SupplierID")) > 0 Then
                key = TelrariaCommon.GetEntityMaterialKey("Comp", dr("ID"), 1)
                ' -1 is the failure result. One component with no material key, or with no
                ' positive price, abandons the whole cost.
                If key = Nothing Then Return -1
                If AccData.ContainsKey(key) Then
                    accvalues = AccData(key)
                    ' The first element of the accumulated values is used as the unit price for
                    ' the required quantity.
                    amt += CommonRes.GetDbl(dr("QtyRequired")) * accvalues(0)
                Else
                    price = WeightedPriceMonth(key, yr, mn, per)
                    If price > 0 Then
                        amt += CommonRes.GetDbl(dr("QtyRequired")) * price
                    Else
                        Return -1
                    End If
                End If
            End If
        Next
        ' Gives the cost per unit of the requested quantity. With Qty 10 and rows needing 2 at 5
        ' and 3 at 4, amt is 22 and the result is 2.2.
        Return amt / Qty
    End Function
    ''' <summary>
    ''' AccData is keyed by (material key, tree row ID). Tuple compares by value, so the new Tuple
    ''' built for each row still finds the stored entry.
    ''' </summary>
    Private Shared Function GetCostByDetl(ByVal CompID As String, ByVal Qty As Double, ByVal AccData As Dictionary(Of Tuple(Of String, String), ArrayList), ByVal yr As Integer, ByVal mn As Integer) As Double
        Dim TreeDT As DataTable
        Dim amt As Double
        Dim key As String
        Dim accvalues As ArrayList
        Dim price As Double
        Dim k As Tuple(Of String, String)
        If Qty = 0 Then Return 0
        TreeDT = CommonDAL.GetCompTreeWithQty(CompID, Qty)
        For Each dr As DataRow In TreeDT.Rows
            If dr("Type") = 0 Or CommonRes.GetInt(dr("SupplierID")) > 0 Then
                key = TelrariaCommon.GetEntityMaterialKey("Comp", dr("ID"), 1)
                If key = Nothing Then Return -1
                k = New Tuple(Of String, String)(key, CommonRes.GetStr(dr("ID")))
                If AccData.ContainsKey(k) Then
                    accvalues = AccData(k)
                    amt += CommonRes.GetDbl(dr("QtyRequired")) * accvalues(0)
                Else
                    ' If there is no accumulated entry, the weighted monthly price is taken for
                    ' the key and the row's ComponentID. A price of zero or less ends the
                    ' calculation with -1.
                    price = WeightedPriceMonth(key, dr("ComponentID"), yr, mn, 1)
                    If price > 0 Then
                        amt += CommonRes.GetDbl(dr("QtyRequired")) * price
                    Else
                        Return -1
                    End If
                End If
            End If
        Next
        Return amt / Qty
    End Function
    Public Shared Sub MonthClose(ByVal yr As Integer, ByVal mn As Integer, ByVal patterns As List(Of Integer), ByVal companyID As Integer)
        Dim dfrom As Date = New Date(yr, mn, 1)
        Dim dto As Date = New Date(yr, mn, Date.DaysInMonth(yr, mn))
        Dim Amt As Double
        Dim Qty As Double
        Dim sum As Double
        Dim DBT As DataTable
        Dim JH As JournalHeader
        Dim JD As JournalDetail
        Dim sql, Reference As String
        Dim dimllist As JournalDetailAttributeCollection
        Dim dimpattern As JournalDetailAttributeCollection

        ' A closed period is left untouched: nothing is deleted or posted.
        If IsYPClosed(dfrom) Then Exit Sub
        For Each pattern As Integer In patterns
            ' The reference ties a journal to month, year and pattern. mn 3, pattern 7 and a year
            ' ending in 24 give "03-24-7".
            Reference = mn.ToString("00") & "-" & yr.ToString.Substring(2) & "-" & pattern.ToString
            sql = "delete from GLJournalHeader where JournalCode='MEFIN' and isnull(CompanyCode,1)=@PARAM0 AND Reference=@PARAM1"
            ' Deleting earlier MEFIN journals with this reference makes a rerun replace that
            ' month's output instead of doubling it. The recurring query below then no longer
            ' counts them.
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, companyID, Reference)
            Dim DT As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select * from AccOperPatternMain where ID=@PARAM0", False, pattern)
            For Each drP As DataRow In DT.Rows
                Dim DTC As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select * from AccOperPatternCorresp where AccOperPatternMainID=@PARAM0", False, drP("ID"))
                ' Each pattern row gets a journal dated on the last day of the month.
                JH = New JournalHeader("MEFIN", Nothing, dto, "Приключване на период", Reference, "1")
                sum = 0
                dimllist = JournalDetailAttributeCollection.FromDimensionGroup(CommonRes.GetInt(drP("DimGroupID")))
                dimpattern = JournalDetailAttributeCollection.FromXML(CommonRes.GetStr(drP("MainDimension")))
                ' The group's dimensions are merged with the pattern's own main dimension. The
                ' result is attached to every line the pattern posts.
                dimllist.MergeDimensions(dimpattern, True)
                ' Recurrence 0 transfers account values. Any other value posts a recurring fixed
                ' installment.
                If CommonRes.GetInt(drP("Recurrence")) = 0 Then
                    For Each drC As DataRow In DTC.Rows
                        Dim dbcr As Double
                        ' The Minus flag flips the sign of that correspondence row's amount and
                        ' quantity.
                        If CommonRes.GetBool(drC("Minus")) Then
                            dbcr = -1
                        Else
                            dbcr = 1
                        End If
                        ' With no SumAccountKey, CorrespAccountKey acts as a prefix over that
                        ' year's type 'A' accounts, and each match gets its own line. Otherwise
                        ' the value of SumAccountKey is read, but it is posted to
                        ' CorrespAccountKey.
                        If CommonRes.GetStr(drC("SumAccountKey")) = "" Then
                            sql = "select AccountKey from AccountMaster where Year=@PARAM0 and isnull(CompanyCode,1)=@PARAM2 
                            and AccountType='A' and AccountKey like @PARAM1"
                            DBT = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, yr, CommonRes.GetStr(drC("CorrespAccountKey")) & "%", companyID)
                            For Each DR As DataRow In DBT.Rows
                                ' Amt and Qty are filled by reference. A ValueType code that
                                ' GetAccountValues does not know leaves them as they were.
                                GetAccountValues(CommonRes.GetStr(DR("AccountKey")), CommonRes.GetStr(drC("AmountType")), dfrom, dto, Amt, Qty, companyID)
                                ' Lines whose amount rounds below 0.01 are skipped, so accounts
                                ' with no value add nothing.
                                If ExternalFunc.afABS(ExternalFunc.afRound(Amt, 2)) >= 0.01 Then
                                    JH.AddDetail(CommonRes.GetStr(drC("DbCr")), CommonRes.GetStr(DR("AccountKey")), ExternalFunc.afRound(dbcr * Amt, 2), dbcr * Qty, Nothing, 0, Nothing, dimllist)
                                    ' The sum adds exactly the rounded signed amounts that were
                                    ' posted. The balancing line therefore matches them to the
                                    ' cent.
                                    sum += ExternalFunc.afRound(dbcr * Amt, 2)
                                End If
                            Next
                        Else
                            GetAccountValues(CommonRes.GetStr(drC("SumAccountKey")), CommonRes.GetStr(drC("AmountType")), dfrom, dto, Amt, Qty, companyID)
                            If ExternalFunc.afABS(ExternalFunc.afRound(Amt, 2)) >= 0.01 Then
                                JH.AddDetail(CommonRes.GetStr(drC("DbCr")), CommonRes.GetStr(drC("CorrespAccountKey")), ExternalFunc.afRound(dbcr * Amt, 2), dbcr * Qty, Nothing, 0, Nothing, dimllist)
                                sum += ExternalFunc.afRound(dbcr * Amt, 2)
                            End If
                        End If
                    Next
                    If ExternalFunc.afABS(sum) >= 0.01 Then
                        ' The balancing line goes to the pattern's own account and side. sum is
                        ' passed where the other lines pass both the amount and the quantity.
                        JH.AddDetail(CommonRes.GetStr(drP("DbCr")), CommonRes.GetStr(drP("AccountKey")), sum, sum, Nothing, 0, Nothing, dimllist)
                    End If
                    ' A journal with one line or none is not saved.
                    If JH.Details.Count > 1 Then JH.Save()
                Else
                    For Each drC As DataRow In DTC.Rows
                        Dim dbcr As Double 'за посоките на корр сметки
                        If CommonRes.GetBool(drC("Minus")) Then
                            dbcr = -1
                        Else
                            dbcr = 1
                        End If
                        Dim pcnt As Double 'сумата по счетоводна сметка за периода от датата за подновяване до момента
                        ' The pattern's side decides whether debit or credit amounts are totalled.
                        ' Rejected headers are left out.
                        If drP("DbCr") = AccountHelper.DebitStr Then
                            sql = "select sum(DebitAmount) as Amt from GLJournalDetail d,GLJournalHeader h
                            where d.GLJournalHeaderID=h.ID and h.Date>=@PARAM0 and JournalCode='MEFIN' and Reference like @PARAM1
                            and d.AccountKey=@PARAM2 and isnull(h.Rejected,0)=0"
                        Else
                            sql = "select sum(CreditAmount) as Amt from GLJournalDetail d,GLJournalHeader h
                            where d.GLJournalHeaderID=h.ID and h.Date>=@PARAM0 and JournalCode='MEFIN' and Reference like @PARAM1
                            And d.AccountKey=@PARAM2 and isnull(h.Rejected,0)=0"
                        End If
                        ' The amount already posted counts from RecurreFrom on, over every month's
                        ' entry of the pattern ("MM-yy-pattern"). It includes entries saved earlier
                        ' in this same loop, because each save runs before the next row's query.
                        pcnt = CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, drP("RecurreFrom"), "%-" & pattern.ToString, drP("AccountKey")))
                        Dim rest As Double = 0 'остатъкът
                        ' If more than 0.99 would still remain after a full installment, the full
                        ' RecurrenceAmt is posted; otherwise the remainder is posted. With sum
                        ' 1000 and amount 300: pcnt 600 gives 300, and pcnt 900 gives 100.
                        If CommonRes.GetDbl(drP("RecurrenceSum")) - pcnt - CommonRes.GetDbl(drP("RecurrenceAmt")) > 0.99 Then
                            rest = CommonRes.GetDbl(drP("RecurrenceAmt"))
                        Else
                            rest = CommonRes.GetDbl(drP("RecurrenceSum")) - pcnt
                        End If
                        ' Once pcnt reaches RecurrenceSum, rest is zero or negative and nothing
                        ' more is posted.
                        If rest >= 0.01 Then
                            JH.AddDetail(CommonRes.GetStr(drP("DbCr")), CommonRes.GetStr(drP("AccountKey")), rest, rest, Nothing, 0, Nothing, dimllist)
                            JH.AddDetail(CommonRes.GetStr(drC("DbCr")), CommonRes.GetStr(drC("CorrespAccountKey")), rest, rest, Nothing, 0, Nothing, dimllist)
                            JH.Save()
                            ' With a SumAccountKey, a second journal moves rest from
                            ' CorrespAccountKey to SumAccountKey. It reverses the correspondence
                            ' side and repeats that side on the sum account.
                            If CommonRes.GetStr(drC("SumAccountKey")) <> "" Then
                                JH = New JournalHeader("MEFIN", Nothing, dto, "Приключване на период", Reference, "1")
                                If CommonRes.GetStr(drC("DbCr")) = AccountHelper.DebitStr Then
                                    JH.AddDetail(AccountHelper.CreditStr, CommonRes.GetStr(drC("CorrespAccountKey")), rest, rest, Nothing, 0, Nothing, dimllist)
                                    JH.AddDetail(AccountHelper.DebitStr, CommonRes.GetStr(drC("SumAccountKey")), rest, rest, Nothing, 0, Nothing, dimllist)
                                Else
                                    JH.AddDetail(AccountHelper.DebitStr, CommonRes.GetStr(drC("CorrespAccountKey")), rest, rest, Nothing, 0, Nothing, dimllist)
                                    JH.AddDetail(AccountHelper.CreditStr, CommonRes.GetStr(drC("SumAccountKey")), rest, rest, Nothing, 0, Nothing, dimllist)
                                End If
                                JH.Save()
                            End If

                        End If
                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Maps a value code to an account query, with results returned through amt and qty. B is the
    ''' balance at endDate and S the turnover over the period. BD and BC are the debit and credit
    ''' balances, and SD and SC the debit and credit turnovers.
    ''' </summary>
    Public Shared Sub GetAccountValues(ByVal AccKey As String, ByVal ValueType As String, ByVal startDate As Date, ByVal endDate As Date, ByRef amt As Double, ByRef qty As Double, ByVal companyID As Integer)
        Select Case ValueType
            Case "B"
                AccountDAL.AccountSaldo(AccKey, endDate, amt, qty, True, companyID, Nothing)
            Case "S"
                AccountDAL.AccountOborot(AccKey, startDate, endDate, amt, qty, companyID, "", Nothing)
            Case "BD"
                AccountDAL.AccountDBSaldo(AccKey, endDate, amt, qty, companyID, Nothing)
            Case "BC"
                AccountDAL.AccountCRSaldo(AccKey, endDate, amt, qty, companyID, Nothing)
            Case "SD"
                AccountDAL.AccountOborot(AccKey, startDate, endDate, amt, qty, companyID, AccountHelper.DebitStr, Nothing)
            Case "SC"
                AccountDAL.AccountOborot(AccKey, startDate, endDate, amt, qty, companyID, AccountHelper.CreditStr, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Loads the Accounting program of ExcelReports and passes its "accountvalue" action the code,
    ''' period and unit. That action's result is returned.
    ''' </summary>
    Public Shared Function AccountValue(ByVal code As String, ByVal startDate As Date, ByVal endDate As Date, ByVal unit As String) As Double
        Dim ac As CommonRes.IRKbaseAction = CommonRes.LoadProgram("ExcelReports", "Accounting")
        Return ac.DoAction("accountvalue", code, startDate, endDate, unit)
    End Function

End Class
