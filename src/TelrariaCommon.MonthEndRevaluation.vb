' Month-end routines for this partial class. MonthEndExp costs one month's material consumption
' into a two-table DataSet, pricing each grouped row with a monthly weighted price. MonthEndReEval
' revalues non-BGN balances on selected account groups at the month-end currency rate. It posts
' each difference through ReevalCounting as a separate two-line journal. Both routines first call
' IsYPClosed with the first day of the month and stop early when it returns True.
Imports RKbaseCommon
Imports RKbaseControlLib
Imports RKbaseFiscDev
Imports System.Windows.Forms
Imports System.Math
Imports System.Collections.Specialized


Partial Public Class TelrariaCommon
    ''' <summary>
    ''' Returns a DataSet whose table 0 holds lot-based consumption and table 1 holds direct
    ''' consumption and scrap. When the period check stops it early, the DataSet has no tables, so
    ''' callers must not index Tables blindly.
    ''' </summary>
    Public Shared Function MonthEndExp(ByVal yr As Integer, ByVal mn As Integer, ByRef sglots As List(Of GroupedMfgData)) As DataSet
        Dim sql As String
        Dim dt As DataTable
        Dim mfglots As List(Of MfgLotData) = New List(Of MfgLotData)
        Dim resdct As OrderedDictionary = New OrderedDictionary
        Dim ml As MfgLotData
        Dim m As MatlData
        Dim cdt As DataTable
        Dim matlaccnode As String
        Dim r As DataRow()
        Dim dct As Dictionary(Of String, GroupedMfgData) = New Dictionary(Of String, GroupedMfgData)
        Dim expR As DataRow
        Dim ds As DataSet
        Dim dtstart, dtend As Date
        Dim dtnz As DataTable = New DataTable
        Dim dtpres As DataTable = New DataTable
        Dim dtnoproiz As DataTable = New DataTable
        Dim sunday As Boolean
        Dim counter As Integer
        ds = New DataSet
        Dim j As Integer = 1
        ' Covers the whole calendar month, so for February of a leap year dtend is the 29th.
        dtstart = New Date(yr, mn, 1)
        dtend = New Date(yr, mn, Date.DaysInMonth(yr, mn))
        If IsYPClosed(dtstart) Then Return ds

        ' Covers consumption on lots whose MfgDate falls in the month and whose status is closed
        ' or incomplete, excluding basic materials. SignQty is negated so that consumption comes
        ' out positive. The LEFT JOIN leaves IsLion null for lots with no finishing component, and
        ' such rows group separately.
        sql = "SELECT i.EntityID,i.EntityType,sum(-i.SignQty) as SumQty,
        exact.GetEntityUnitCode(EntityType,EntityID) as UnitCode,
        exact.GetEntityDescription(EntityType,EntityID) as [Description],c.IsLion 
        FROM InventoryOperations i 
        JOIN OperationDetailToMatl m ON i.OperationDetailID=m.OperationDetailID and i.EntityID=m.MaterialCode
        JOIN OperationDetail o ON m.OperationDetailID=o.ID
        JOIN MfgLot l ON l.MfgLotID=o.MfgLotID
        LEFT JOIN Component c ON c.ID=l.ComponentFinish
        WHERE YEAR(l.MfgDate)=@PARAM0 and MONTH(l.MfgDate)=@PARAM1 
        and l.LotStatus in ('Close','CloseUsr','InCompGo','InCompStop') and  
        isnull(m.IsBasic,0)=0 and i.OperationCode in ('ManufacUsed','ManufacComp')
        AND i.SourceOperID is not NULL
        GROUP BY i.EntityID,i.EntityType,c.IsLion"
        ' yr and mn bind positionally to @PARAM0 and @PARAM1.
        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, yr, mn)
        ' These computed columns are appended after loading and filled row by row below.
        dt.Columns.Add("Cost", GetType(Double))
        dt.Columns.Add("MatlAccKey", GetType(String))
        dt.Columns.Add("MatlAccDesc", GetType(String))
        counter = 0
        For Each expR In dt.Rows
            counter += 1
            ShowProgress("Обработка I...", dt.Rows.Count, counter)
            ' j stays 1 throughout, so every description and price lookup uses that same value.
            expR("MatlAccKey") = GetEntityMaterialKey(CStr(expR("EntityType")), CStr(expR("EntityID")), 1)
            expR("MatlAccDesc") = GetAccDescription(GetStr(expR("MatlAccKey")), yr, j)
            ' Cost is the monthly weighted price times the consumed quantity, e.g. price 2.50 and
            ' SumQty 40 give 100.
            expR("Cost") = WeightedPriceMonth(GetStr(expR("MatlAccKey")), GetStr(expR("EntityID")), yr, mn, j) * GetDbl(expR("SumQty"))
        Next
        ds.Tables.Add(dt)

        ' Covers movements in the date range that belong to no operation detail, scrap statement
        ' or tech order, only for Matl and Comp entities with Status '1'. Rows are grouped per
        ' department and expense center and carry the department's ExpEndAccKey.
        sql = "select i.DepartmentID,i.EntityID,i.EntityType,sum(-i.SignQty) as SumQty,exact.GetEntityUnitCode(EntityType,EntityID) as UnitCode,exact.GetEntityDescription(EntityType,EntityID) as Description,d.ExpEndAccKey,i.AccExpenseCenterID,a.Name as AccExpenseCenterName  from InventoryOperations i join Departments d on i.DepartmentID=d.DepartmentID 
            left join AccExpenseCenter a on i.AccExpenseCenterID=a.ID
            where i.Date>=@PARAM0 and i.Date<=@PARAM1 and i.OperationDetailID is null and i.ScrapStatementDetailID is null and TechOrderHeaderID is null and i.OperationCode in ('ManufacUsed','Scrap','SentToScrap') and i.Status='1' and i.EntityType in ('Matl','Comp') 
            group by i.DepartmentID,i.EntityID,i.EntityType,d.ExpEndAccKey,i.AccExpenseCenterID,a.Name"
        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, dtstart, dtend)
        dt.Columns.Add("Cost", GetType(Double))
        dt.Columns.Add("MatlAccKey", GetType(String))
        dt.Columns.Add("MatlAccDesc", GetType(String))
        dt.Columns.Add("ExpMatlAccKey", GetType(String))
        dt.Columns.Add("ExpMatlAccDesc", GetType(String))
        dt.Columns.Add("ExpEndAccDesc", GetType(String))
        counter = 0
        For Each expR In dt.Rows
            counter += 1
            ShowProgress("Обработка II...", dt.Rows.Count, counter)
            expR("MatlAccKey") = GetEntityMaterialKey(CStr(expR("EntityType")), CStr(expR("EntityID")), 1)
            expR("MatlAccDesc") = GetAccDescription(GetStr(expR("MatlAccKey")), yr, j)
            ' The expense-material key comes from a different lookup than MatlAccKey, so a row can
            ' show two different material accounts.
            expR("ExpMatlAccKey") = CommonDAL.GetEntityAccKey(CStr(expR("EntityType")), CStr(expR("EntityID")), "ExpMatl")
            expR("ExpMatlAccDesc") = GetAccDescription(GetStr(expR("ExpMatlAccKey")), yr, j)
            expR("ExpEndAccDesc") = GetAccDescription(GetStr(expR("ExpEndAccKey")), yr, j)
            expR("Cost") = WeightedPriceMonth(GetStr(expR("MatlAccKey")), GetStr(expR("EntityID")), yr, mn, j) * GetDbl(expR("SumQty"))
        Next
        ds.Tables.Add(dt)


        Return ds
    End Function

    ''' <summary>
    ''' Returns the number of revaluation journals posted. It returns 0 when the period is closed or
    ''' when an exception occurs.
    ''' </summary>
    Public Shared Function MonthEndReEval(ByVal yr As Integer, ByVal mn As Integer, ByVal companyID As Integer, ByVal progress As ToolStripProgressBar) As Integer
        Dim sql As String
        Dim sbal, zagaz, restbal, restqty, mbal, mqty, cbal, cqty, difg, sbal2, qty2 As Double
        ' The journal reference is the two-digit month, a dash and the last two year digits, e.g.
        ' mn=3 gives "03-" plus those digits. Substring(2) expects a year of at least three
        ' digits.
        Dim [cobj] As String = mn.ToString("00") + "-" + yr.ToString.Substring(2)
        Dim dtstart, dtend As Date
        Dim dt As DataTable
        Dim drs As Dictionary(Of String, Double) = New Dictionary(Of String, Double)
        Dim rate As Double
        Dim accobj As String
        Dim counter As Integer

        dtstart = New Date(yr, mn, 1)
        dtend = New Date(yr, mn, Date.DaysInMonth(yr, mn))

        If IsYPClosed(dtstart) Then Return 0
        ' Runs before any posting so that existing revaluation entries for the month are handled
        ' first.
        DeleteReEvalCurrCounting(yr, mn)
        ' Selects type-A accounts of the year under 50, 401, 402, 411 and 412 that are kept in a
        ' currency other than BGN.
        sql = "SELECT * FROM AccountMaster WHERE AccountType='A' AND Year=@PARAM0 AND 
        (AccountKey LIKE '50%' OR AccountKey LIKE '401%' OR AccountKey LIKE '411%' OR AccountKey LIKE '402%' OR AccountKey LIKE '412%')
        AND Currency<>'BGN' ORDER BY AccountKey"
        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, yr)
        ' The bar is reset and sized to one step per account.
        If progress IsNot Nothing Then progress.Value = progress.Minimum : progress.Maximum = dt.Rows.Count
        Try
            For Each dr As DataRow In dt.Rows
                ' DoEvents lets the form repaint during the long loop.
                If progress IsNot Nothing Then progress.Value += 1 : Application.DoEvents()
                accobj = GetStr(dr("AccountKey"))
                ' Rates are cached per currency, so each currency's rate at dtend is fetched once.
                If drs.ContainsKey(GetStr(dr("Currency"))) Then
                    rate = drs.Item(GetStr(dr("Currency")))
                Else
                    rate = CommonDAL.GetCurrencyRate(GetStr(dr("Currency")), dtend)
                    drs.Add(GetStr(dr("Currency")), rate)
                End If
                ' For this client, every non-50 account is split into three portions: the MAN
                ' dimension, the COM dimension and the undimensioned remainder. Each portion is
                ' revalued separately, and its dimension is attached to both journal lines.
                If CurrentClient.Client = RKBaseClients.Priravia _
                    AndAlso Not accobj.StartsWith("50") Then
                    Dim mdim, cdim As JournalDetailAttributeCollection
                    mdim = GetAdUnitDimension("MAN")
                    cdim = GetAdUnitDimension("COM")
                    AccountDAL.AccountSaldo(accobj, dtend, sbal2, qty2, True, companyID, Nothing)
                    AccountDAL.AccountSaldo(accobj, dtend, mbal, mqty, True, companyID, mdim.ToDictionary)
                    AccountDAL.AccountSaldo(accobj, dtend, cbal, cqty, True, companyID, cdim.ToDictionary)
                    Dim ldims(3) As Tuple(Of Double, Double, JournalDetailAttributeCollection)
                    ' The remainder is the total minus both dimension balances, e.g. 1000 − 300 −
                    ' 200 = 500.
                    restbal = Math.Round(sbal2 - cbal - mbal, 2)
                    restqty = Math.Round(qty2 - cqty - mqty, 3)
                    ldims(0) = New Tuple(Of Double, Double, JournalDetailAttributeCollection)(restbal, restqty, Nothing)
                    ldims(1) = New Tuple(Of Double, Double, JournalDetailAttributeCollection)(Math.Round(mbal, 2),
                                                                                             Math.Round(mqty, 3), mdim)
                    ldims(2) = New Tuple(Of Double, Double, JournalDetailAttributeCollection)(Math.Round(cbal, 2),
                                                                                             Math.Round(cqty, 3), cdim)
                    For i = 0 To 2
                        sbal = ldims(i).Item1
                        zagaz = ldims(i).Item2
                        ' For 50, 411 and 402, difg is quantity × rate − book balance. Example:
                        ' 100 units at rate 2 against a balance of 190 give +10, which debits the
                        ' account and credits the income account. A negative difg debits the
                        ' expense account and credits the account instead.
                        If (accobj.StartsWith("50") OrElse accobj.StartsWith("411")) OrElse accobj.StartsWith("402") Then
                            ' Portions with quantity and balance both near zero are skipped, and
                            ' differences under a cent post nothing.
                            If Abs(zagaz) >= 0.001 OrElse Abs(sbal) >= 0.01 Then
                                difg = Round(zagaz * rate - sbal, 2)
                                If difg >= 0.01 Then
                                    ' The account side gets amount difg with quantity 0, so the
                                    ' currency quantity is unchanged. The income side receives
                                    ' difg as its quantity too.
                                    ReevalCounting(dtend, [cobj], accobj, CompanyAccInfo.RateIncomAccKey(companyID), difg, 0, difg, difg, companyID, ldims(i).Item3, ldims(i).Item3)
                                    counter += 1
                                ElseIf difg <= -0.01 Then
                                    ReevalCounting(dtend, [cobj], CompanyAccInfo.RateExpenseKey(companyID), accobj, -difg, -difg, -difg, 0, companyID, ldims(i).Item3, ldims(i).Item3)
                                    counter += 1
                                End If
                            End If
                        Else
                            ' Here difg is negated. Tracing it through, a negative difg posts the
                            ' account debit and income credit, and a positive difg posts the
                            ' expense debit and account credit. That gives the same direction for
                            ' the same quantity × rate − balance as the branch above.
                            If Abs(zagaz) >= 0.001 OrElse Abs(sbal) >= 0.01 Then
                                difg = -Round(zagaz * rate - sbal, 2)
                                If difg <= -0.01 Then
                                    ReevalCounting(dtend, [cobj], accobj, CompanyAccInfo.RateIncomAccKey(companyID), -difg, 0, -difg, -difg, companyID, ldims(i).Item3, ldims(i).Item3)
                                    counter += 1
                                ElseIf difg >= 0.01 Then
                                    ReevalCounting(dtend, [cobj], CompanyAccInfo.RateExpenseKey(companyID), accobj, difg, difg, difg, 0, companyID, ldims(i).Item3, ldims(i).Item3)
                                    counter += 1
                                End If
                            End If
                        End If
                    Next
                Else
                    ' The whole balance is revalued with no dimension filter, and no dimensions
                    ' are passed to the journal.
                    AccountDAL.AccountSaldo(accobj, dtend, sbal, zagaz, True, companyID, Nothing)
                    If (accobj.StartsWith("50") OrElse accobj.StartsWith("411")) OrElse accobj.StartsWith("402") Then
                        If Abs(zagaz) >= 0.001 OrElse Abs(sbal) >= 0.01 Then
                            difg = Round(zagaz * rate - sbal, 2)
                            If difg >= 0.01 Then
                                ReevalCounting(dtend, [cobj], accobj, CompanyAccInfo.RateIncomAccKey(companyID), difg, 0, difg, difg, companyID)
                                counter += 1
                            ElseIf difg <= -0.01 Then
                                ReevalCounting(dtend, [cobj], CompanyAccInfo.RateExpenseKey(companyID), accobj, -difg, -difg, -difg, 0, companyID)
                                counter += 1
                            End If
                        End If
                    Else
                        If Abs(zagaz) >= 0.001 OrElse Abs(sbal) >= 0.01 Then
                            difg = -Round(zagaz * rate - sbal, 2)
                            If difg <= -0.01 Then
                                ReevalCounting(dtend, [cobj], accobj, CompanyAccInfo.RateIncomAccKey(companyID), -difg, 0, -difg, -difg, companyID)
                                counter += 1
                            ElseIf difg >= 0.01 Then
                                ReevalCounting(dtend, [cobj], CompanyAccInfo.RateExpenseKey(companyID), accobj, difg, difg, difg, 0, companyID)
                                counter += 1
                            End If
                        End If
                    End If
                End If
            Next

            ' counter rises once per saved journal.
            Return counter
        Catch ex As Exception
            ' Each journal is saved as soon as it is built, so those posted before the exception
            ' remain. The remaining accounts are not processed.
            ErrHandler.ShowErr(ex, "")
            Return 0
        End Try
    End Function


    ''' <summary>
    ''' Builds one "REEVC" journal with a single debit and a single credit line and saves it
    ''' immediately. Omitted dimension lists go through as Nothing, so the lines carry no
    ''' attributes.
    ''' </summary>
    Private Shared Sub ReevalCounting(ByVal dt As DateTime, ByVal ref As String, ByVal dbAccKey As String, ByVal crAccKey As String,
                                      ByVal dbAmt As Double, ByVal dbQty As Double, ByVal crAmt As Double, ByVal crQty As Double, ByVal companyID As Integer,
                                      Optional dbDim As List(Of JournalDetailAttribute) = Nothing, Optional crDim As List(Of JournalDetailAttribute) = Nothing)
        Dim h As JournalHeader
        h = New JournalHeader("REEVC", Nothing, dt, "Преоценка валути", ref, companyID)
        h.AddDetail(AccountHelper.DebitStr, dbAccKey, dbAmt, dbQty, "", 0, "", dbDim)
        h.AddDetail(AccountHelper.CreditStr, crAccKey, crAmt, crQty, "", 0, "", crDim)
        h.Save()
    End Sub

End Class
