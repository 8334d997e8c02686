Option Compare Text

Imports RKbaseCommon

''' <summary>
''' Data layer of the general ledger: the journal orders that JournalHeader loads and saves
''' (GLJournalHeader, GLJournalDetail), the chart of accounts per year and company (AccountMaster)
''' and the account figures the postings and reports read: balances, turnovers, correspondence
''' turnovers and weighted prices.
''' </summary>
''' <remarks>
''' Rules every figure follows:
''' <list type="bullet">
''' <item>Only orders that are not rejected count, of the given company; an order without a company
''' counts as company 1, as everywhere in the journals.</item>
''' <item>An account key selects the account and every account whose key starts with it, so "70"
''' covers all 70... accounts and a full key covers just itself.</item>
''' <item>A balance is debit minus credit, for the amount and for the quantity. It is the opening
''' balance stored in GLYearEntity at the latest balance date before the cut, plus the journal
''' lines dated after that balance date and before the cut.</item>
''' <item>An entity selects the lines of that EntityID. Dimensions select the lines that carry every
''' given attribute with its value (AD_ENTITY is also met by the line's EntityID); their opening
''' balance is the GLYearEntity row whose AttrKey holds exactly those attributes.</item>
''' </list>
''' </remarks>
Public Class AccountDAL

    Private Const EntityAttrID As String = "AD_ENTITY"

#Region "Journal orders (JournalHeader)"

    ''' <summary>
    ''' The header row of an order with the names of its creator and last editor. No row for an
    ''' unknown ID, but the columns are there, so a new order can be added to the table.
    ''' </summary>
    Public Shared Function GetOrderHeader(ByVal id As Integer) As DataTable
        Dim sql As String = "SELECT h.ID, h.OrderNum, h.[Date], h.ReferenceID, h.JournalCode, h.Description, h.Reference, h.Rejected, h.CompanyCode," & vbCrLf &
            "h.CreatedOn, h.CreatedBy, h.ModifiedOn, h.ModifiedBy, e.EmployeeName AS EmployeeName, m.EmployeeName AS ModifiedByName" & vbCrLf &
            "FROM GLJournalHeader h" & vbCrLf &
            "LEFT JOIN EmployeeMaster e ON e.EmployeeNo=h.CreatedBy" & vbCrLf &
            "LEFT JOIN EmployeeMaster m ON m.EmployeeNo=h.ModifiedBy" & vbCrLf &
            "WHERE h.ID=@PARAM0"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, id)
    End Function

    ''' <summary>
    ''' The lines of an order in their sort order, each with the description, unit and currency of
    ''' its account in the order's year and company, and the number of its finishing order.
    ''' </summary>
    Public Shared Function GetOrderDetails(ByVal headerID As Integer) As DataTable
        Dim yr As Integer = 0
        Dim companyID As Integer = 1
        Dim dtH As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT h.[Date], h.CompanyCode FROM GLJournalHeader h WHERE h.ID=@PARAM0", False, headerID)
        If dtH.Rows.Count > 0 Then
            yr = CommonRes.GetDate(dtH.Rows(0)("Date")).Year
            companyID = CompanyOf(dtH.Rows(0)("CompanyCode"))
        End If
        Dim sql As String = "SELECT d.ID, d.GLJournalHeaderID, d.SortOrder, d.AccountKey, d.EntityID, d.Notes, d.ExpenseCenterID," & vbCrLf &
            "d.DebitAmount, d.DebitQty, d.CreditAmount, d.CreditQty, d.FinishAccKey, d.FinishGLJournalHeaderID," & vbCrLf &
            "fh.OrderNum AS FinishGLJournalHeaderNo, a.AccountDescription AS AccountDescription, ISNULL(a.Currency, a.UnitCode) AS Curr_Unit, a.Currency AS Currency" & vbCrLf &
            "FROM GLJournalDetail d" & vbCrLf &
            "LEFT JOIN GLJournalHeader fh ON fh.ID=d.FinishGLJournalHeaderID" & vbCrLf &
            "LEFT JOIN AccountMaster a ON a.AccountKey=d.AccountKey AND a.Year=@PARAM1 AND ISNULL(a.CompanyCode,1)=@PARAM2" & vbCrLf &
            "WHERE d.GLJournalHeaderID=@PARAM0" & vbCrLf &
            "ORDER BY d.SortOrder, d.ID"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, headerID, yr, companyID)
    End Function

    ''' <summary>The number the next order gets: one more than the highest order number.</summary>
    Public Shared Function GetNextOrderNum() As Integer
        Return CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT ISNULL(MAX(OrderNum),0)+1 FROM GLJournalHeader")) 
    End Function

    ''' <summary>
    ''' The account of the chart for one year and company (no row when it is not there):
    ''' AccountDescription, Curr_Unit (the currency, or the unit of a quantity account), Currency,
    ''' UnitCode, AccountType and Property1 (the HFM code).
    ''' </summary>
    Public Shared Function GetAccount(ByVal year As Integer, ByVal accKey As String, ByVal companyID As Integer) As DataTable
        Dim sql As String = "SELECT a.AccountKey, a.Year, a.CompanyCode, a.AccountDescription, a.AccountType, a.Currency, a.UnitCode, a.Property1," & vbCrLf &
            "ISNULL(a.Currency, a.UnitCode) AS Curr_Unit" & vbCrLf &
            "FROM AccountMaster a WHERE a.Year=@PARAM0 AND a.AccountKey=@PARAM1 AND ISNULL(a.CompanyCode,1)=@PARAM2"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, year, CommonRes.GetStr(accKey), CompanyOrDefault(companyID))
    End Function

    ''' <summary>
    ''' An order can be deleted when it exists, its date lies after its company's closed period, and
    ''' it is not the finishing order of another order's line (that one goes with its parent).
    ''' </summary>
    Public Shared Function CanDeleteOrder(ByVal orderID As Integer) As Boolean
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT h.[Date], h.CompanyCode FROM GLJournalHeader h WHERE h.ID=@PARAM0", False, orderID)
        If dt.Rows.Count = 0 Then Return False
        If CommonRes.GetDate(dt.Rows(0)("Date")) <= CompanyAccInfo.ClosedPeriod(MSSqlHelper.GlobalMSSqlHelper, CompanyOf(dt.Rows(0)("CompanyCode"))) Then Return False
        Dim refs As Integer = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(
            "SELECT COUNT(*) FROM GLJournalDetail d WHERE d.FinishGLJournalHeaderID=@PARAM0 AND d.GLJournalHeaderID<>@PARAM0", orderID))
        Return refs = 0
    End Function

    ''' <summary>
    ''' Deletes an order with its lines, their dimensions and the finishing orders its lines made,
    ''' all or nothing.
    ''' </summary>
    Public Shared Sub DeleteOrder(ByVal orderID As Integer)
        Dim helper As MSSqlHelper = MSSqlHelper.GlobalMSSqlHelper
        Dim ids As New List(Of Integer)
        ids.Add(orderID)
        For Each r As DataRow In helper.LoadDataTable("SELECT DISTINCT d.FinishGLJournalHeaderID FROM GLJournalDetail d WHERE d.GLJournalHeaderID=@PARAM0 AND d.FinishGLJournalHeaderID IS NOT NULL", False, orderID).Rows
            If CommonRes.GetInt(r(0)) > 0 AndAlso Not ids.Contains(CommonRes.GetInt(r(0))) Then ids.Add(CommonRes.GetInt(r(0)))
        Next
        Dim ownTrans As Boolean = Not helper.InTransaction
        If ownTrans Then helper.BeginTransaction()
        Try
            For Each id As Integer In ids
                helper.ExecuteNonQuery("DELETE FROM GLJournalDetailAttr WHERE GLJournalDetailID IN (SELECT d.ID FROM GLJournalDetail d WHERE d.GLJournalHeaderID=@PARAM0)", id)
                helper.ExecuteNonQuery("DELETE FROM GLJournalDetail WHERE GLJournalHeaderID=@PARAM0", id)
                helper.ExecuteNonQuery("DELETE FROM GLJournalHeader WHERE ID=@PARAM0", id)
            Next
            If ownTrans Then helper.CommitTransaction()
        Catch
            If ownTrans Then helper.RollbackTransaction()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Marks an order and the finishing orders of its lines as rejected, so no balance counts them
    ''' any more; the lines stay.
    ''' </summary>
    Public Shared Sub RejectOrder(ByVal orderID As Integer)
        Dim sql As String = "UPDATE GLJournalHeader SET Rejected=1, ModifiedOn=@PARAM1, ModifiedBy=@PARAM2" & vbCrLf &
            "WHERE ID=@PARAM0 OR ID IN (SELECT d.FinishGLJournalHeaderID FROM GLJournalDetail d WHERE d.GLJournalHeaderID=@PARAM0)"
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, orderID, CommonRes.GetServerDate(), CommonRes.CurrentUser.EmployeeID)
    End Sub

#End Region

#Region "Balances"

    ''' <summary>
    ''' Balance (debit minus credit) of an account, optionally of the lines with the given
    ''' dimensions: through the end of <paramref name="cutDate"/> when <paramref name="includeDate"/>,
    ''' otherwise before it (the opening balance of that day).
    ''' </summary>
    Public Shared Sub AccountSaldo(ByVal accKey As String, ByVal cutDate As Date, ByRef amount As Double, ByRef qty As Double,
                                   Optional ByVal includeDate As Boolean = False, Optional ByVal companyID As Integer = 1,
                                   Optional ByVal dimensions As Dictionary(Of String, String) = Nothing)
        Saldo(MSSqlHelper.GlobalMSSqlHelper, accKey, Nothing, dimensions, CutOf(cutDate, includeDate), companyID, amount, qty)
    End Sub

    ''' <summary>The balance of one entity (EntityID) on an account; see the other overload.</summary>
    Public Shared Sub AccountSaldo(ByVal accKey As String, ByVal entityID As String, ByVal cutDate As Date, ByRef amount As Double, ByRef qty As Double,
                                   Optional ByVal includeDate As Boolean = False, Optional ByVal companyID As Integer = 1)
        Saldo(MSSqlHelper.GlobalMSSqlHelper, accKey, entityID, Nothing, CutOf(cutDate, includeDate), companyID, amount, qty)
    End Sub

    ''' <summary>
    ''' The debit balance through the end of the day: the balance when it is a debit one, else 0.
    ''' </summary>
    Public Shared Sub AccountDBSaldo(ByVal accKey As String, ByVal cutDate As Date, ByRef amount As Double, ByRef qty As Double,
                                     Optional ByVal companyID As Integer = 1, Optional ByVal dimensions As Dictionary(Of String, String) = Nothing)
        Dim a As Double, q As Double
        Saldo(MSSqlHelper.GlobalMSSqlHelper, accKey, Nothing, dimensions, CutOf(cutDate, True), companyID, a, q)
        If a > 0 Then
            amount = a : qty = q
        Else
            amount = 0 : qty = 0
        End If
    End Sub

    ''' <summary>
    ''' The credit balance through the end of the day, as a positive figure: minus the balance when
    ''' it is a credit one, else 0.
    ''' </summary>
    Public Shared Sub AccountCRSaldo(ByVal accKey As String, ByVal cutDate As Date, ByRef amount As Double, ByRef qty As Double,
                                     Optional ByVal companyID As Integer = 1, Optional ByVal dimensions As Dictionary(Of String, String) = Nothing)
        Dim a As Double, q As Double
        Saldo(MSSqlHelper.GlobalMSSqlHelper, accKey, Nothing, dimensions, CutOf(cutDate, True), companyID, a, q)
        If a < 0 Then
            amount = -a : qty = -q
        Else
            amount = 0 : qty = 0
        End If
    End Sub

#End Region

#Region "Turnovers"

    ''' <summary>
    ''' Turnover of an account from the start of <paramref name="fromDate"/> through the end of
    ''' <paramref name="toDate"/>: the debits for side DebitStr, the credits for CreditStr (both as
    ''' positive figures), debits minus credits for an empty side.
    ''' </summary>
    Public Shared Sub AccountOborot(ByVal accKey As String, ByVal fromDate As Date, ByVal toDate As Date, ByRef amount As Double, ByRef qty As Double,
                                    Optional ByVal companyID As Integer = 1, Optional ByVal side As String = "",
                                    Optional ByVal dimensions As Dictionary(Of String, String) = Nothing)
        Oborot(MSSqlHelper.GlobalMSSqlHelper, LinesFilter.ForAccount(accKey), Nothing, dimensions, fromDate.Date, CutOf(toDate, True), companyID, side, amount, qty)
    End Sub

    ''' <summary>The turnover of one entity (EntityID) on an account; see the other overload.</summary>
    Public Shared Sub AccountOborot(ByVal accKey As String, ByVal entityID As String, ByVal fromDate As Date, ByVal toDate As Date, ByRef amount As Double, ByRef qty As Double,
                                    Optional ByVal companyID As Integer = 1, Optional ByVal side As String = "",
                                    Optional ByVal dimensions As Dictionary(Of String, String) = Nothing)
        Oborot(MSSqlHelper.GlobalMSSqlHelper, LinesFilter.ForAccount(accKey), entityID, dimensions, fromDate.Date, CutOf(toDate, True), companyID, side, amount, qty)
    End Sub

    ''' <summary>
    ''' The entity turnover of an account, as AccountOborot with an entity (the month-end costing
    ''' calls it under this name).
    ''' </summary>
    Public Shared Sub AccountOborot2(ByVal accKey As String, ByVal entityID As String, ByVal fromDate As Date, ByVal toDate As Date, ByRef amount As Double, ByRef qty As Double,
                                     Optional ByVal companyID As Integer = 1, Optional ByVal side As String = "",
                                     Optional ByVal dimensions As Dictionary(Of String, String) = Nothing)
        AccountOborot(accKey, entityID, fromDate, toDate, amount, qty, companyID, side, dimensions)
    End Sub

    ''' <summary>
    ''' Turnover of every account whose HFM code (AccountMaster.Property1, in the year of
    ''' <paramref name="toDate"/>) is <paramref name="hfmCode"/>; sides as in AccountOborot.
    ''' </summary>
    Public Shared Sub AccountOborotHFM(ByVal hfmCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByRef amount As Double, ByRef qty As Double,
                                       Optional ByVal companyID As Integer = 1, Optional ByVal side As String = "",
                                       Optional ByVal dimensions As Dictionary(Of String, String) = Nothing)
        Oborot(MSSqlHelper.GlobalMSSqlHelper, LinesFilter.ForHFM(hfmCode, toDate.Year), Nothing, dimensions, fromDate.Date, CutOf(toDate, True), companyID, side, amount, qty)
    End Sub

    ''' <summary>
    ''' Correspondence turnover of an account with another one from the start of
    ''' <paramref name="fromDate"/> through the end of <paramref name="toDate"/>:
    ''' <paramref name="debitAmount"/> is what the account was debited against credits of the
    ''' correspondent, <paramref name="creditAmount"/> what it was credited against its debits.
    ''' </summary>
    Public Shared Sub Account2Account(ByVal accKey As String, ByVal corrAccKey As String, ByVal companyID As Integer, ByVal fromDate As Date, ByVal toDate As Date,
                                      ByRef debitAmount As Double, ByRef creditAmount As Double)
        Dim dq As Double, cq As Double
        Correspondence(accKey, Nothing, corrAccKey, Nothing, companyID, fromDate, toDate, debitAmount, dq, creditAmount, cq)
    End Sub

    ''' <summary>
    ''' The correspondence turnover of one entity of the account with the correspondent account (and
    ''' its entity, when one is given); amounts as in the other overloads.
    ''' </summary>
    Public Shared Sub Account2Account(ByVal accKey As String, ByVal entityID As String, ByVal corrAccKey As String, ByVal corrEntityID As String,
                                      ByVal companyID As Integer, ByVal fromDate As Date, ByVal toDate As Date,
                                      ByRef debitAmount As Double, ByRef creditAmount As Double)
        Dim dq As Double, cq As Double
        Correspondence(accKey, entityID, corrAccKey, corrEntityID, companyID, fromDate, toDate, debitAmount, dq, creditAmount, cq)
    End Sub

    ''' <summary>
    ''' The correspondence turnover with the quantities of the account's own lines: debit amount and
    ''' quantity, credit amount and quantity.
    ''' </summary>
    Public Shared Sub Account2Account(ByVal accKey As String, ByVal entityID As String, ByVal corrAccKey As String, ByVal corrEntityID As String,
                                      ByVal companyID As Integer, ByVal fromDate As Date, ByVal toDate As Date,
                                      ByRef debitAmount As Double, ByRef debitQty As Double, ByRef creditAmount As Double, ByRef creditQty As Double)
        Correspondence(accKey, entityID, corrAccKey, corrEntityID, companyID, fromDate, toDate, debitAmount, debitQty, creditAmount, creditQty)
    End Sub

#End Region

#Region "Weighted prices"

    ''' <summary>
    ''' Weighted average price of an account for a month: (opening balance + debit turnover of the
    ''' month) / (opening quantity + debit quantity of the month); 0 with no quantity.
    ''' </summary>
    Public Shared Function WeightedPriceMonth(ByVal sqlHelper As MSSqlHelper, ByVal accKey As String, ByVal year As Integer, ByVal month As Integer, ByVal companyID As Integer) As Double
        Dim first As New Date(year, month, 1)
        Return WeightedPrice(sqlHelper, accKey, Nothing, first, first.AddMonths(1).AddDays(-1), companyID)
    End Function

    ''' <summary>The weighted price of one entity of the account for a month.</summary>
    Public Shared Function WeightedPriceMonth(ByVal sqlHelper As MSSqlHelper, ByVal accKey As String, ByVal entityID As String, ByVal year As Integer, ByVal month As Integer, ByVal companyID As Integer) As Double
        Dim first As New Date(year, month, 1)
        Return WeightedPrice(sqlHelper, accKey, entityID, first, first.AddMonths(1).AddDays(-1), companyID)
    End Function

    ''' <summary>The weighted price of one entity of the account for the days from <paramref name="dtFirst"/> through <paramref name="dtLast"/>.</summary>
    Public Shared Function WeightedPricePeriod(ByVal sqlHelper As MSSqlHelper, ByVal accKey As String, ByVal entityID As String, ByVal dtFirst As Date, ByVal dtLast As Date, ByVal companyID As Integer) As Double
        Return WeightedPrice(sqlHelper, accKey, entityID, dtFirst, dtLast, companyID)
    End Function

    Private Shared Function WeightedPrice(ByVal sqlHelper As MSSqlHelper, ByVal accKey As String, ByVal entityID As String, ByVal dtFirst As Date, ByVal dtLast As Date, ByVal companyID As Integer) As Double
        If sqlHelper Is Nothing Then sqlHelper = MSSqlHelper.GlobalMSSqlHelper
        Dim openAmt, openQty, debAmt, debQty As Double
        Saldo(sqlHelper, accKey, If(String.IsNullOrEmpty(entityID), Nothing, entityID), Nothing, dtFirst.Date, companyID, openAmt, openQty)
        Oborot(sqlHelper, LinesFilter.ForAccount(accKey), If(String.IsNullOrEmpty(entityID), Nothing, entityID), Nothing, dtFirst.Date, CutOf(dtLast, True),
               companyID, AccountHelper.DebitStr, debAmt, debQty)
        If openQty + debQty > 0.000001 Then Return (openAmt + debAmt) / (openQty + debQty)
        Return 0
    End Function

#End Region

#Region "Computation"

    ''' <summary>Which accounts the lines of a figure are on.</summary>
    Private Class LinesFilter
        Public AccKey As String
        Public HFMCode As String
        Public HFMYear As Integer

        Public Shared Function ForAccount(ByVal accKey As String) As LinesFilter
            Return New LinesFilter With {.AccKey = CommonRes.GetStr(accKey)}
        End Function

        Public Shared Function ForHFM(ByVal code As String, ByVal year As Integer) As LinesFilter
            Return New LinesFilter With {.HFMCode = CommonRes.GetStr(code), .HFMYear = year}
        End Function

        ''' <summary>The condition on the line alias d, its parameters added to prms.</summary>
        Public Function Sql(ByVal prms As List(Of Object), ByVal companyID As Integer) As String
            If HFMCode IsNot Nothing Then
                Return "EXISTS (SELECT * FROM AccountMaster am WHERE am.AccountKey=d.AccountKey AND am.Year=" & Param(prms, HFMYear) &
                    " AND am.Property1=" & Param(prms, HFMCode) & " AND ISNULL(am.CompanyCode,1)=" & Param(prms, companyID) & ")"
            End If
            Return "d.AccountKey LIKE " & Param(prms, AccKey & "%")
        End Function
    End Class

    ''' <summary>The first moment after the figures: the next day when the day counts, else the day.</summary>
    Private Shared Function CutOf(ByVal d As Date, ByVal includeDate As Boolean) As Date
        Return If(includeDate, d.Date.AddDays(1), d.Date)
    End Function

    Private Shared Function CompanyOrDefault(ByVal companyID As Integer) As Integer
        Return If(companyID = 0, 1, companyID)
    End Function

    Private Shared Function CompanyOf(ByVal o As Object) As Integer
        Return CompanyOrDefault(CommonRes.GetInt(o, 1))
    End Function

    Private Shared Function Param(ByVal prms As List(Of Object), ByVal value As Object) As String
        prms.Add(value)
        Return "@PARAM" & (prms.Count - 1).ToString()
    End Function

    ''' <summary>The conditions that pick the lines of an entity and of the given dimensions.</summary>
    Private Shared Function EntityAndDimensionsSql(ByVal prms As List(Of Object), ByVal entityID As String, ByVal dims As Dictionary(Of String, String)) As String
        Dim sb As New System.Text.StringBuilder()
        If entityID IsNot Nothing Then sb.Append(" AND d.EntityID=" & Param(prms, entityID))
        If dims IsNot Nothing Then
            For Each kv As KeyValuePair(Of String, String) In dims
                Dim attrCond As String = "EXISTS (SELECT * FROM GLJournalDetailAttr da WHERE da.GLJournalDetailID=d.ID AND da.AttrID=" & Param(prms, kv.Key) &
                    " AND da.Value=" & Param(prms, CommonRes.GetStr(kv.Value)) & ")"
                If String.Equals(kv.Key, EntityAttrID, StringComparison.OrdinalIgnoreCase) Then
                    sb.Append(" AND (d.EntityID=" & Param(prms, CommonRes.GetStr(kv.Value)) & " OR " & attrCond & ")")
                Else
                    sb.Append(" AND " & attrCond)
                End If
            Next
        End If
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Sums of the lines in [fromDate, toExclusive): debit and credit amounts and quantities. A
    ''' Nothing fromDate starts at the first journal.
    ''' </summary>
    Private Shared Sub LineSums(ByVal helper As MSSqlHelper, ByVal filter As LinesFilter, ByVal entityID As String, ByVal dims As Dictionary(Of String, String),
                                ByVal fromDate As Date?, ByVal toExclusive As Date, ByVal companyID As Integer,
                                ByRef dAmt As Double, ByRef dQty As Double, ByRef cAmt As Double, ByRef cQty As Double)
        Dim prms As New List(Of Object)
        Dim co As Integer = CompanyOrDefault(companyID)
        Dim sql As String = "SELECT SUM(ISNULL(d.DebitAmount,0)) AS DAmt, SUM(ISNULL(d.DebitQty,0)) AS DQty," &
            " SUM(ISNULL(d.CreditAmount,0)) AS CAmt, SUM(ISNULL(d.CreditQty,0)) AS CQty" & vbCrLf &
            "FROM GLJournalDetail d JOIN GLJournalHeader h ON h.ID=d.GLJournalHeaderID" & vbCrLf &
            "WHERE ISNULL(h.Rejected,0)=0 AND ISNULL(h.CompanyCode,1)=" & Param(prms, co) & " AND " & filter.Sql(prms, co) &
            " AND h.[Date]<" & Param(prms, toExclusive)
        If fromDate.HasValue Then sql &= " AND h.[Date]>=" & Param(prms, fromDate.Value)
        sql &= EntityAndDimensionsSql(prms, entityID, dims)
        Dim dt As DataTable = helper.LoadDataTable(sql, False, prms.ToArray())
        If dt.Rows.Count = 0 Then
            dAmt = 0 : dQty = 0 : cAmt = 0 : cQty = 0
        Else
            dAmt = CommonRes.GetDbl(dt.Rows(0)("DAmt"))
            dQty = CommonRes.GetDbl(dt.Rows(0)("DQty"))
            cAmt = CommonRes.GetDbl(dt.Rows(0)("CAmt"))
            cQty = CommonRes.GetDbl(dt.Rows(0)("CQty"))
        End If
    End Sub

    Private Shared Sub Oborot(ByVal helper As MSSqlHelper, ByVal filter As LinesFilter, ByVal entityID As String, ByVal dims As Dictionary(Of String, String),
                              ByVal fromDate As Date, ByVal toExclusive As Date, ByVal companyID As Integer, ByVal side As String,
                              ByRef amount As Double, ByRef qty As Double)
        Dim dAmt, dQty, cAmt, cQty As Double
        LineSums(helper, filter, entityID, dims, fromDate, toExclusive, companyID, dAmt, dQty, cAmt, cQty)
        If side = AccountHelper.DebitStr Then
            amount = dAmt : qty = dQty
        ElseIf side = AccountHelper.CreditStr Then
            amount = cAmt : qty = cQty
        Else
            amount = dAmt - cAmt : qty = dQty - cQty
        End If
    End Sub

    ''' <summary>
    ''' Balance before <paramref name="cut"/>: the opening balance at the latest balance date before
    ''' the cut plus the lines after that date. With an entity and dimensions, the entity counts as
    ''' the dimension AD_ENTITY.
    ''' </summary>
    Private Shared Sub Saldo(ByVal helper As MSSqlHelper, ByVal accKey As String, ByVal entityID As String, ByVal dims As Dictionary(Of String, String),
                             ByVal cut As Date, ByVal companyID As Integer, ByRef amount As Double, ByRef qty As Double)
        Dim co As Integer = CompanyOrDefault(companyID)
        Dim key As String = CommonRes.GetStr(accKey)
        Dim useDims As Boolean = dims IsNot Nothing AndAlso dims.Count > 0
        If useDims AndAlso entityID IsNot Nothing Then
            dims = New Dictionary(Of String, String)(dims, StringComparer.OrdinalIgnoreCase)
            dims(EntityAttrID) = entityID
            entityID = Nothing
        End If
        Dim openAmt As Double = 0, openQty As Double = 0
        Dim balanceDate As Date? = Nothing
        ' Dimensional balances dated on the last day counted are the ones being made of it
        ' (GenerateDimensionsBegSld writes them as it goes): the opening is the date before.
        Dim o As Object = helper.ExecuteScalar("SELECT MAX(y.[Date]) FROM GLYearEntity y WHERE y.[Date]<@PARAM0 AND ISNULL(y.CompanyID,1)=@PARAM1 AND y.AttrKey IS " &
                                               If(useDims, "NOT NULL", "NULL"), If(useDims, cut.AddDays(-1), cut), co)
        If o IsNot Nothing AndAlso Not IsDBNull(o) Then balanceDate = CommonRes.GetDate(o)
        If balanceDate.HasValue Then
            If useDims Then
                Dim wanted As Dictionary(Of String, String) = ToAttrSet(dims)
                Dim dt As DataTable = helper.LoadDataTable("SELECT y.AttrKey, y.AmountBal, y.QtyBal FROM GLYearEntity y WHERE y.[Date]=@PARAM0 AND ISNULL(y.CompanyID,1)=@PARAM1" &
                                                           " AND y.AttrKey IS NOT NULL AND y.AccountKey LIKE @PARAM2", False, balanceDate.Value, co, key & "%")
                For Each r As DataRow In dt.Rows
                    If SameAttrSet(ParseAttrKey(CommonRes.GetStr(r("AttrKey"))), wanted) Then
                        openAmt += CommonRes.GetDbl(r("AmountBal"))
                        openQty += CommonRes.GetDbl(r("QtyBal"))
                    End If
                Next
            Else
                Dim prms As New List(Of Object)
                Dim sql As String = "SELECT SUM(ISNULL(y.AmountBal,0)) AS Amt, SUM(ISNULL(y.QtyBal,0)) AS Qty FROM GLYearEntity y WHERE y.[Date]=" & Param(prms, balanceDate.Value) &
                    " AND ISNULL(y.CompanyID,1)=" & Param(prms, co) & " AND y.AttrKey IS NULL AND y.AccountKey LIKE " & Param(prms, key & "%")
                If entityID IsNot Nothing Then sql &= " AND y.EntityID=" & Param(prms, entityID)
                Dim dt As DataTable = helper.LoadDataTable(sql, False, prms.ToArray())
                If dt.Rows.Count > 0 Then
                    openAmt = CommonRes.GetDbl(dt.Rows(0)("Amt"))
                    openQty = CommonRes.GetDbl(dt.Rows(0)("Qty"))
                End If
            End If
        End If
        Dim dAmt, dQty, cAmt, cQty As Double
        Dim fromDate As Date? = If(balanceDate.HasValue, CType(balanceDate.Value.Date.AddDays(1), Date?), Nothing)
        LineSums(helper, LinesFilter.ForAccount(key), entityID, If(useDims, dims, Nothing), fromDate, cut, co, dAmt, dQty, cAmt, cQty)
        amount = openAmt + dAmt - cAmt
        qty = openQty + dQty - cQty
    End Sub

    ''' <summary>"AD_ENTITY,X|AD_UNIT,MAN" as attribute → value (the first value of a repeated attribute).</summary>
    Private Shared Function ParseAttrKey(ByVal attrKey As String) As Dictionary(Of String, String)
        Dim res As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each part As String In attrKey.Split("|"c)
            If String.IsNullOrEmpty(part) Then Continue For
            Dim pos As Integer = part.IndexOf(","c)
            Dim id As String = If(pos >= 0, part.Substring(0, pos), part)
            Dim value As String = If(pos >= 0, part.Substring(pos + 1), "")
            If Not res.ContainsKey(id) Then res.Add(id, value)
        Next
        Return res
    End Function

    Private Shared Function ToAttrSet(ByVal dims As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim res As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each kv As KeyValuePair(Of String, String) In dims
            res(kv.Key) = CommonRes.GetStr(kv.Value)
        Next
        Return res
    End Function

    Private Shared Function SameAttrSet(ByVal a As Dictionary(Of String, String), ByVal b As Dictionary(Of String, String)) As Boolean
        If a.Count <> b.Count Then Return False
        For Each kv As KeyValuePair(Of String, String) In a
            If Not b.ContainsKey(kv.Key) OrElse Not String.Equals(b(kv.Key), kv.Value, StringComparison.OrdinalIgnoreCase) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Correspondence of an account with another within each order: a line's amount is shared
    ''' among the other side's lines in proportion to their amounts, so a one-to-many order gives
    ''' each counter line its own amount.
    ''' </summary>
    Private Shared Sub Correspondence(ByVal accKey As String, ByVal entityID As String, ByVal corrAccKey As String, ByVal corrEntityID As String,
                                      ByVal companyID As Integer, ByVal fromDate As Date, ByVal toDate As Date,
                                      ByRef debitAmount As Double, ByRef debitQty As Double, ByRef creditAmount As Double, ByRef creditQty As Double)
        debitAmount = 0 : debitQty = 0 : creditAmount = 0 : creditQty = 0
        Dim acc As String = CommonRes.GetStr(accKey)
        Dim corr As String = CommonRes.GetStr(corrAccKey)
        Dim sql As String = "SELECT d.GLJournalHeaderID, d.AccountKey, d.EntityID, d.DebitAmount, d.DebitQty, d.CreditAmount, d.CreditQty" & vbCrLf &
            "FROM GLJournalDetail d JOIN GLJournalHeader h ON h.ID=d.GLJournalHeaderID" & vbCrLf &
            "WHERE ISNULL(h.Rejected,0)=0 AND ISNULL(h.CompanyCode,1)=@PARAM0 AND h.[Date]>=@PARAM1 AND h.[Date]<@PARAM2" & vbCrLf &
            "AND EXISTS (SELECT * FROM GLJournalDetail x WHERE x.GLJournalHeaderID=d.GLJournalHeaderID AND x.AccountKey LIKE @PARAM3)" & vbCrLf &
            "AND EXISTS (SELECT * FROM GLJournalDetail y WHERE y.GLJournalHeaderID=d.GLJournalHeaderID AND y.AccountKey LIKE @PARAM4)" & vbCrLf &
            "ORDER BY d.GLJournalHeaderID"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, CompanyOrDefault(companyID), fromDate.Date, CutOf(toDate, True), acc & "%", corr & "%")
        Dim isOwn = Function(r As DataRow) CommonRes.GetStr(r("AccountKey")).StartsWith(acc, StringComparison.OrdinalIgnoreCase) AndAlso
                        (String.IsNullOrEmpty(entityID) OrElse String.Equals(CommonRes.GetStr(r("EntityID")), entityID, StringComparison.OrdinalIgnoreCase))
        Dim isCorr = Function(r As DataRow) CommonRes.GetStr(r("AccountKey")).StartsWith(corr, StringComparison.OrdinalIgnoreCase) AndAlso
                        (String.IsNullOrEmpty(corrEntityID) OrElse String.Equals(CommonRes.GetStr(r("EntityID")), corrEntityID, StringComparison.OrdinalIgnoreCase))
        For Each grp In dt.Rows.Cast(Of DataRow)().GroupBy(Function(r) CommonRes.GetInt(r("GLJournalHeaderID")))
            Dim lines As List(Of DataRow) = grp.ToList()
            Dim totalDebit As Double = lines.Sum(Function(r) CommonRes.GetDbl(r("DebitAmount")))
            Dim totalCredit As Double = lines.Sum(Function(r) CommonRes.GetDbl(r("CreditAmount")))
            Dim corrCredit As Double = lines.Where(isCorr).Sum(Function(r) CommonRes.GetDbl(r("CreditAmount")))
            Dim corrDebit As Double = lines.Where(isCorr).Sum(Function(r) CommonRes.GetDbl(r("DebitAmount")))
            For Each r As DataRow In lines.Where(isOwn)
                If Math.Abs(totalCredit) > 0.000001 Then
                    debitAmount += CommonRes.GetDbl(r("DebitAmount")) * corrCredit / totalCredit
                    debitQty += CommonRes.GetDbl(r("DebitQty")) * corrCredit / totalCredit
                End If
                If Math.Abs(totalDebit) > 0.000001 Then
                    creditAmount += CommonRes.GetDbl(r("CreditAmount")) * corrDebit / totalDebit
                    creditQty += CommonRes.GetDbl(r("CreditQty")) * corrDebit / totalDebit
                End If
            Next
        Next
        debitAmount = Math.Round(debitAmount, 2)
        creditAmount = Math.Round(creditAmount, 2)
    End Sub

#End Region

End Class
