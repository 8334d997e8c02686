' Derives cost splits from general-ledger journals. DistribCostInfo works out, for one account key
' over a date range, what share of that account's debits is matched by credits in the same
' journals to accounts whose AccountMaster Property1 starts with 23011, 23013, 23015 or 23020, and
' folds in a parent account's shares by building the parent recursively. DistribCostInfoEx instead
' totals such credits for one AD_UNIT value. ChildCostInfo turns a credit amount into cost parts
' using a ProductCostInfo's percentages. All queries run in the constructors through the global
' MSSqlHelper, so each new instance queries the database and its properties hold the results
' afterwards.
Option Compare Text

Imports System.Collections.Generic
Imports RKbaseCommon
Imports RKbaseCommon.CommonRes

''' <summary>
''' Holds one credit amount and scales it by the product's percentage fields. Each part is computed
''' on read, so a change to CreditAmt or ProductInfo changes every part. Example: CreditAmt 1000
''' with MaterialCostPct 0.3 gives MaterialCost 300.
''' </summary>
Public Class ChildCostInfo
    Public Sub New(prod As ProductCostInfo, creditAmt As Double)
        ProductInfo = prod
        Me.CreditAmt = creditAmt
    End Sub

    Public Property ProductInfo As ProductCostInfo
    Public Property CreditAmt As Double

    Public ReadOnly Property MaterialCost As Double
        Get
            Return CreditAmt * ProductInfo.MaterialCostPct
        End Get
    End Property

    Public ReadOnly Property LaborCost As Double
        Get
            Return CreditAmt * ProductInfo.LaborCostPct
        End Get
    End Property

    Public ReadOnly Property CoopCost As Double
        Get
            Return CreditAmt * ProductInfo.CoopCostPct
        End Get
    End Property

    Public ReadOnly Property DistribCost As Double
        Get
            Return CreditAmt * ProductInfo.DistribCostPct
        End Get
    End Property

    ''' <summary>
    ''' Returns the whole credit amount, not the sum of the four parts, so the two agree only when
    ''' the product's four percentages add up to 1.
    ''' </summary>
    Public ReadOnly Property FullCost As Double
        Get
            Return CreditAmt
        End Get
    End Property
End Class

''' <summary>
''' The Pct properties are fractions of the account's qualifying debit total, not values times 100.
''' ParentDistribCost stays Nothing when no other 6110-99 account shares the account's journals, or
''' when that account is already higher in the chain.
''' </summary>
Public Class DistribCostInfo

    Public Property DistribAccKey As String
    Public Property Cost23011Pct As Double
    Public Property Cost23013Pct As Double
    Public Property Cost23014Pct As Double
    Public Property Cost23015Pct As Double
    Public Property Cost23020Pct As Double
    Public Property CompanyID As Integer = 1
    Public Property ParentDistribCost As DistribCostInfo

    ''' <summary>
    ''' Starts a fresh ancestor chain, which the private overload passes down through the recursion.
    ''' </summary>
    Public Sub New(distAccKey As String, startDate As Date, endDate As Date)
        Me.New(distAccKey, startDate, endDate, New List(Of String))
    End Sub

    Private Sub New(distAccKey As String, startDate As Date, endDate As Date, ancestors As List(Of String))
        DistribAccKey = distAccKey
        ' The key is recorded before the parent lookup, which stops a cycle such as A to B to A
        ' from recursing without end.
        ancestors.Add(distAccKey)
        ' The qualifying debits (over 0.001, non-rejected journals, in range) are split two ways.
        ' This query takes journals with no other 6110-99 line. The next query takes journals that
        ' have one, and that amount is also charged at the parent's rates. CompanyID is still its
        ' initial 1 here, because property initializers run before the constructor body.
        Dim sql = "SELECT SUM(d.DebitAmount) FROM GLJournalDetail d JOIN GLJournalHeader h ON h.ID=d.GLJournalHeaderID
        WHERE h.Date BETWEEN @PARAM0 AND @PARAM1 AND d.AccountKey=@PARAM2 AND h.CompanyCode=@PARAM3 
        AND d.DebitAmount>0.001 and isnull(h.Rejected,0)=0 
        AND NOT EXISTS (SELECT NULL FROM GLJournalDetail d2 WHERE d2.GLJournalHeaderID=d.GLJournalHeaderID 
        AND d2.AccountKey LIKE '6110-99%' AND d2.AccountKey<>d.AccountKey)"
        Dim generalInterProject As Double = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, startDate, endDate, distAccKey, CompanyID))
        sql = "SELECT SUM(d.DebitAmount) FROM GLJournalDetail d JOIN GLJournalHeader h ON h.ID=d.GLJournalHeaderID
        WHERE h.Date BETWEEN @PARAM0 AND @PARAM1 AND d.AccountKey=@PARAM2 AND h.CompanyCode=@PARAM3 
        AND d.DebitAmount>0.001 and isnull(h.Rejected,0)=0 
        AND EXISTS (SELECT NULL FROM GLJournalDetail d2 WHERE d2.GLJournalHeaderID=d.GLJournalHeaderID 
        AND d2.AccountKey LIKE '6110-99%' AND d2.AccountKey<>d.AccountKey)"
        Dim parentInterProject As Double = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, startDate, endDate, distAccKey, CompanyID))
        ' With neither kind of debit, the percentages stay 0 and ParentDistribCost stays Nothing.
        ' This also keeps the divisions below off a zero denominator.
        If generalInterProject < 0.001 And parentInterProject < 0.001 Then Return
        sql = "SELECT TOP 1 d0.AccountKey FROM GLJournalDetail d0 
            WHERE d0.AccountKey<>@PARAM2 AND d0.AccountKey LIKE '6110-99%' AND d0.GLJournalHeaderID IN 
            (SELECT DISTINCT h.ID from GLJournalDetail d JOIN GLJournalHeader h ON h.ID=d.GLJournalHeaderID
            WHERE h.Date between @PARAM0 and @PARAM1 and d.AccountKey=@PARAM2 And h.CompanyCode=@PARAM3
            and d.DebitAmount>0.001 and isnull(h.Rejected,0)=0)"
        ' The first other 6110-99 account in this account's journals becomes the parent, built
        ' recursively by this same constructor, unless it is already in this chain of parents.
        Dim parentDistAcc As String = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, startDate, endDate, distAccKey, CompanyID))
        ' In VB, comparing a String with Nothing treats Nothing as empty, so a null result and an
        ' empty result both mean no parent.
        If parentDistAcc <> Nothing AndAlso Not ancestors.Contains(parentDistAcc) Then ParentDistribCost = New DistribCostInfo(parentDistAcc, startDate, endDate, ancestors)
        ' Sums every credit line in the journals that debit this account. It is restricted to
        ' accounts matching the Property1 pattern (@PARAM3) in the end date's year, and the last
        ' argument fills @PARAM4.
        sql = "SELECT sum(d0.CreditAmount) FROM GLJournalDetail d0 
            JOIN AccountMaster am ON d0.AccountKey=am.AccountKey and am.Year=DATEPART(year,@PARAM1) and am.Property1 like @PARAM3
            WHERE abs(d0.CreditAmount)>0.001 and d0.GLJournalHeaderID in 
            (SELECT DISTINCT h.ID from GLJournalDetail d JOIN GLJournalHeader h ON h.ID=d.GLJournalHeaderID
            WHERE h.Date between @PARAM0 and @PARAM1 and d.AccountKey=@PARAM2 And isnull(am.CompanyCode,1)=@PARAM4 
            and d.DebitAmount>0.001 and isnull(h.Rejected,0)=0)"
        Dim distribAmt As Double = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, startDate, endDate, distAccKey, "23011%", CompanyID))
        ' Adds the account's own credits to the parent-linked debits taken at the parent's rate,
        ' then divides by all debits. Example: 400 credited to 23011 accounts, 800 general and 200
        ' parent-linked debits, parent rate 0.5 gives (400 + 200 × 0.5) / 1000 = 0.5. The parent
        ' is fully built before this line, so its rates are ready.
        Cost23011Pct = (distribAmt + parentInterProject * GetDbl(ParentDistribCost?.Cost23011Pct)) / (generalInterProject + parentInterProject)
        distribAmt = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, startDate, endDate, distAccKey, "23013%", CompanyID))
        Cost23013Pct = (distribAmt + parentInterProject * GetDbl(ParentDistribCost?.Cost23013Pct)) / (generalInterProject + parentInterProject)
        distribAmt = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, startDate, endDate, distAccKey, "23015%", CompanyID))
        Cost23015Pct = (distribAmt + parentInterProject * GetDbl(ParentDistribCost?.Cost23015Pct)) / (generalInterProject + parentInterProject)
        distribAmt = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, startDate, endDate, distAccKey, "23020%", CompanyID))
        Cost23020Pct = (distribAmt + parentInterProject * GetDbl(ParentDistribCost?.Cost23020Pct)) / (generalInterProject + parentInterProject)

    End Sub
End Class

''' <summary>
''' Totals adjusted credit amounts for one AD_UNIT value, given as dimensionManCom. It counts only
''' 6-accounts whose Property1 matches each prefix, in non-rejected journals in the range that also
''' touch a 614 or 615 account.
''' </summary>
Public Class DistribCostInfoEx
    Public Sub New(startDate As Date, endDate As Date, dimensionManCom As String)
        Dim sql As String = "SELECT SUM(d.CreditAmountAdjusted) from vGLJournalDetailAttributes_AD_UNIT d 
        JOIN GLJournalHeader h ON h.id=d.GLJournalHeaderID
        JOIN AccountMaster a ON a.AccountKey=d.AccountKey
        WHERE ISNULL(h.Rejected,0)=0 and h.Date BETWEEN @PARAM0 AND @PARAM1
        AND d.AD_UNIT=@PARAM3 AND a.Year=YEAR(@PARAM1) AND d.AccountKey LIKE '6%' AND a.Property1 LIKE @PARAM2
        AND ABS(d.CreditAmount)>0.001 AND h.CompanyCode=@PARAM4
        AND EXISTS (SELECT NULL FROM GLJournalDetail d2 WHERE d2.GLJournalHeaderID=d.GLJournalHeaderID
        AND (d2.AccountKey LIKE '614%' OR d2.AccountKey LIKE '615%'))"
        Cost23011 = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, startDate, endDate, "23011%", dimensionManCom, CompanyID))
        Cost23013 = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, startDate, endDate, "23013%", dimensionManCom, CompanyID))
        Cost23015 = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, startDate, endDate, "23015%", dimensionManCom, CompanyID))
        Cost23020 = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, startDate, endDate, "23020%", dimensionManCom, CompanyID))
        ' The 23022 total also accepts journals that touch a 6110-99 account, so it uses a wider
        ' EXISTS than the other four totals.
        sql = "SELECT SUM(d.CreditAmountAdjusted) from vGLJournalDetailAttributes_AD_UNIT d 
        JOIN GLJournalHeader h ON h.id=d.GLJournalHeaderID
        JOIN AccountMaster a ON a.AccountKey=d.AccountKey
        WHERE ISNULL(h.Rejected,0)=0 and h.Date BETWEEN @PARAM0 AND @PARAM1
        AND d.AD_UNIT=@PARAM3 AND a.Year=YEAR(@PARAM1) AND d.AccountKey LIKE '6%' AND a.Property1 LIKE @PARAM2
        AND ABS(d.CreditAmount)>0.001 AND h.CompanyCode=@PARAM4
        AND EXISTS (SELECT NULL FROM GLJournalDetail d2 WHERE d2.GLJournalHeaderID=d.GLJournalHeaderID
        AND (d2.AccountKey LIKE '614%' OR d2.AccountKey LIKE '615%' OR d2.AccountKey LIKE '6110-99%'))"
        Cost23022 = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, startDate, endDate, "23022%", dimensionManCom, CompanyID))
        ' A zero or negative total is stored as 0.
        Cost23011 = If(Cost23011 > 0, Cost23011, 0)
        Cost23013 = If(Cost23013 > 0, Cost23013, 0)
        Cost23015 = If(Cost23015 > 0, Cost23015, 0)
        Cost23020 = If(Cost23020 > 0, Cost23020, 0)
        Cost23022 = If(Cost23022 > 0, Cost23022, 0)
    End Sub

    Public Property Cost23011 As Double
    Public Property Cost23013 As Double
    Public Property Cost23014 As Double
    Public Property Cost23015 As Double
    Public Property Cost23020 As Double
    Public Property Cost23022 As Double
    ''' <summary>
    ''' The constructor's queries read this before any caller can set it, so they use 1.
    ''' </summary>
    Public Property CompanyID As Integer = 1

End Class
