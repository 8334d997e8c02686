' Computes per-product manufacturing cost and margin figures for one of two accounting units,
' "COM" or "MAN", and writes the resulting per-piece costs back onto invoice lines. MarginData
' builds the result table, then MarginDataCOM or MarginDataMAN reads the period's sales per
' product. Each creates a ProductCostInfoManCom for every product through the constructor, which
' runs InitCom or InitMan, and adds one row per product with positive sales. InitMan builds cost
' objects for the components credited on a product's production journals, recursively. It shares
' the caller's prods dictionary as a cache and uses DeadLockStack to break cycles. UpdatePeriod
' takes rows of such a table and stores quantity times the per-piece costs on matching invoice
' lines. Option Compare Text makes every =, <> and Select Case string test in the file
' case-insensitive, including the unit and account-key matches.
Option Compare Text

Imports RKbaseCommon
Imports RKbaseControlLib

''' <summary>
''' Cost record for one product, identified by EntityID plus ProductAccKey. The cost fields it fills
''' (DebitAmt, DebitQty, BegSaldoAmt, the cost sums and Components) and the per-piece values the
''' margin methods read, such as MaterialCostPc, UnitCost and RelativeWeight, are not declared here
''' and come from the base ProductCostInfo.
''' </summary>
Public Class ProductCostInfoManCom
    Inherits ProductCostInfo

    ''' <summary>
    ''' Unit the record was built for. It is set from ADUnit0 before any early exit, so it is filled
    ''' even when the record gets no account key and no cost data.
    ''' </summary>
    Public Property ADUnit As String

    ''' <summary>
    ''' AccKey replaces ProductAccKey only when non-empty, because a VB string compared with Nothing
    ''' also matches an empty string. An empty ProductAccKey then ends construction with no cost
    ''' data loaded. For "COM" the opening balance at StartDate is loaded and InitCom runs; every
    ''' other unit goes to InitMan, which may construct further instances recursively with the same
    ''' prods dictionary.
    ''' </summary>
    Public Sub New(EntityID0 As String, EntityType0 As String, AccKey As String, StartDate As DateTime, EndDate As DateTime,
                   prods As Dictionary(Of String, ProductCostInfoManCom), ADUnit0 As String)
        MyBase.New()
        EntityID = EntityID0
        EntityType = EntityType0
        ADUnit = ADUnit0
        If AccKey <> Nothing Then ProductAccKey = AccKey

        If ProductAccKey = Nothing Then Exit Sub

        Dim DimensionCollection = TelrariaCommon.GetAdUnitDimension(ADUnit0)
        DimensionCollection.MergeDimensions(TelrariaCommon.GetEntityDimension(EntityID0), False)
        Dim saldoAmt, saldoQty As Double
        ' Case-insensitive under Option Compare Text, so "com" also takes this branch, while any
        ' other text, including "MAN", goes to InitMan.
        If ADUnit0 = "COM" Then
            AccountDAL.AccountSaldo(ProductAccKey, EntityID0, StartDate, saldoAmt, saldoQty, , CompanyID)
            ' The opening balance is kept only when both amount and quantity are non-negative. A
            ' negative value in either leaves BegSaldoAmt and BegSaldoQty as they were; for
            ' example, amount 120 with quantity -3 is discarded whole.
            If saldoAmt >= 0 AndAlso saldoQty >= 0 Then
                BegSaldoAmt = saldoAmt
                BegSaldoQty = saldoQty
            End If
            InitCom(StartDate, EndDate)
        Else
            InitMan(StartDate, EndDate, prods)
        End If
    End Sub

    ''' <summary>
    ''' Finds the cost basis for a COM product. The most recent approved, non-rejected purchase
    ''' invoice line (type 'P') for the entity dated on or before EndDate supplies DebitQty and
    ''' DebitAmt directly. Only when no such line exists does it fall back to the COM-unit journal
    ''' debits on ProductAccKey, widening the window backwards a month at a time.
    ''' </summary>
    Private Sub InitCom(StartDate As DateTime, EndDate As DateTime)
        Dim sqlstr As String = "SELECT TOP 1 d.* FROM InvoiceDetail d 
        JOIN InvoiceMaster i ON i.InvoiceID=d.InvoiceID 
        WHERE i.InvoiceType='P' AND ISNULL(i.Rejected,0)=0 AND i.Status='APPR' AND i.InvoiceDate<=@PARAM0 AND d.EntityID=@PARAM1
        ORDER BY i.InvoiceDate DESC"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlstr, , EndDate, EntityID)
        Dim cnt As Integer
        ' With a purchase line found, the opening balance is not read again here; the value the
        ' constructor loaded stays.
        If dt.Rows.Count > 0 Then
            DebitQty = CommonRes.GetDbl(dt.Rows(0)("Qty"))
            DebitAmt = CommonRes.GetDbl(dt.Rows(0)("AmountBGN"))
        Else
            ' Reads the same opening balance the constructor read, under the same rule that both
            ' values must be non-negative.
            Dim saldoAmtAcc, saldoQtyAcc As Double
            AccountDAL.AccountSaldo(ProductAccKey, EntityID, StartDate, saldoAmtAcc, saldoQtyAcc, , CompanyID)
            If saldoAmtAcc >= 0 AndAlso saldoQtyAcc >= 0 Then
                BegSaldoAmt = saldoAmtAcc
                BegSaldoQty = saldoQtyAcc
            End If
            ' Runs at most seven queries: cnt goes from 1 to 7, and the loop stops once cnt passes
            ' 6 or a quantity of at least 0.001 is found. Each miss moves StartDate one month
            ' back, so the seventh query covers six extra months; EndDate never moves.
            Do
                cnt = cnt + 1
                ' ABS in the filter keeps negative adjusted debits as well, unlike the MAN query
                ' in InitMan, which keeps only positive ones. An aggregate without GROUP BY
                ' returns one row even when nothing matches, so Rows(0) exists.
                sqlstr = "SELECT SUM(d.DebitAmountAdjusted) AS amt,SUM(d.DebitQtyAdjusted) AS qty FROM GLJournalHeader h 
            JOIN vGLJournalDetailAttributes_AD_UNIT d ON h.ID=d.GLJournalHeaderID 
            WHERE h.Date BETWEEN @PARAM0 AND @PARAM1 AND AccountKey=@PARAM2 AND ISNULL(h.Rejected,0)=0
            AND d.AD_UNIT='COM'
            AND (ABS(ISNULL(d.DebitQtyAdjusted,0))>0.0001 OR ABS(ISNULL(d.DebitAmountAdjusted,0))>0.001) AND d.EntityID=@PARAM3"
                dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlstr, , StartDate, EndDate, ProductAccKey, EntityID)
                DebitQty = CommonRes.GetDbl(dt.Rows(0)("qty"))
                DebitAmt = CommonRes.GetDbl(dt.Rows(0)("amt"))
                ' The shift also happens after the seventh query, but StartDate is a ByVal copy
                ' and is not read after the loop.
                If DebitQty < 0.001 Then StartDate = StartDate.AddMonths(-1)
            Loop While DebitQty < 0.001 AndAlso cnt <= 6

        End If
    End Sub

    ''' <summary>
    ''' Builds the cost of a manufactured product from its own MAN-unit production debits and from
    ''' the credits posted in the same journal entries, which are the labor, cooperation,
    ''' distribution and component costs consumed to make it. The key pushed on DeadLockStack marks
    ''' this product as in progress while its components are built.
    ''' </summary>
    Private Sub InitMan(StartDate As DateTime, EndDate As DateTime, prods As Dictionary(Of String, ProductCostInfoManCom))

        ' The pushed key is EntityID followed by ProductAccKey, the same form used for prods keys
        ' and checked before recursing below.
        DeadLockStack.Push(EntityID + ProductAccKey)

        Dim sqlstr As String
        Dim dt As DataTable
        ''''''''''' Начални К.П. '''''
        Dim saldoAmt, saldoQty As Double
        Dim ProdManCom As ProductCostInfoManCom
        Dim cnt As Integer

        AccountDAL.AccountSaldo(ProductAccKey, EntityID, StartDate, saldoAmt, saldoQty, , CompanyID)

        ' Scrap weight per piece is read here for MarginDataMAN, which multiplies it by sales
        ' quantity to share out the scrap-return pool.
        ScrapReturnWeightPc = GetScrapReturnWeight(EntityID)

        If saldoAmt >= 0 AndAlso saldoQty >= 0 Then
            BegSaldoAmt = saldoAmt
            BegSaldoQty = saldoQty
        End If

        ' The same up-to-seven-query widening as InitCom, but this filter keeps only positive
        ' debit quantity or amount. The StartDate it leaves behind is reused by the credit query
        ' and passed to every child component built below.
        Do
            cnt = cnt + 1
            sqlstr = "SELECT SUM(d.DebitAmountAdjusted) AS amt,SUM(d.DebitQtyAdjusted) AS qty FROM GLJournalHeader h 
            JOIN vGLJournalDetailAttributes_AD_UNIT d ON h.ID=d.GLJournalHeaderID 
            WHERE h.Date BETWEEN @PARAM0 AND @PARAM1 AND AccountKey=@PARAM2 AND ISNULL(h.Rejected,0)=0
            AND d.AD_UNIT='MAN'
            AND (ISNULL(d.DebitQtyAdjusted,0)>0.0001 OR ISNULL(d.DebitAmountAdjusted,0)>0.001) AND d.EntityID=@PARAM3"
            dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlstr, , StartDate, EndDate, ProductAccKey, EntityID)
            DebitQty = CommonRes.GetDbl(dt.Rows(0)("qty"))
            DebitAmt = CommonRes.GetDbl(dt.Rows(0)("amt"))
            ' This runs only when another query follows, so the start stays at the last month
            ' searched.
            If DebitQty < 0.001 AndAlso cnt <= 6 Then StartDate = StartDate.AddMonths(-1)
        Loop While DebitQty < 0.001 AndAlso cnt <= 6

        ''' Вътрешно прихващане на разходи.....
        sqlstr = "SELECT d0.AccountKey,d0.EntityID,exact.fGetProductType(d0.EntityID) as EntityType, SUM(d0.CreditAmountAdjusted) as CreditAmount,
            SUM(d0.CreditQtyAdjusted) as CreditQty, c.EntityAccKey 
            FROM vGLJournalDetailAttributes_AD_UNIT d0 
            LEFT JOIN Component c ON c.ID=d0.EntityID
            WHERE ISNULL(d0.CreditAmount,0)>0.001 and d0.GLJournalHeaderID 
            IN (SELECT h.ID FROM GLJournalHeader h 
            JOIN vGLJournalDetailAttributes_AD_UNIT d ON h.ID=d.GLJournalHeaderID 
            WHERE h.Date BETWEEN @PARAM0 AND @PARAM1 AND d.AccountKey=@PARAM2 AND ISNULL(h.Rejected,0)=0
            AND d.AD_UNIT='MAN'
            AND (ISNULL(d.DebitQtyAdjusted,0)>0.0001 OR ISNULL(d.DebitAmountAdjusted,0)>0.001) AND d.EntityID=@PARAM3) 
            GROUP BY d0.AccountKey,d0.EntityID,c.EntityAccKey"
        ' Selects credit lines above 0.001 from every journal entry that debits this product in
        ' the MAN unit within the widened window, summed per credited account, entity and
        ' component account key. The LEFT JOIN keeps rows with no matching Component, whose
        ' EntityAccKey is then null.
        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlstr, , StartDate, EndDate, ProductAccKey, EntityID)
        Dim ProdCostAccKey As String
        For Each dr As DataRow In dt.Rows
            ' Fixed cost accounts are matched first and their credit amounts added to the matching
            ' sum, case-insensitively. Rows that fall to Case Else are checked against the
            ' optional key lists, and only what remains is handled as a consumed component.
            Select Case CommonRes.GetStr(dr("AccountKey"))
                Case SalaryAccKey
                    LaborCostMe += CommonRes.GetDbl(dr("CreditAmount"))
                Case CoopAccKey
                    CoopCostMe += CommonRes.GetDbl(dr("CreditAmount"))
                Case CoopDirectAccKey
                    CoopCostDirect += CommonRes.GetDbl(dr("CreditAmount"))
                Case ExpDistribAccKey
                    DistribCostMe += CommonRes.GetDbl(dr("CreditAmount"))
                Case Else
                    If DistribAccKeys IsNot Nothing AndAlso DistribAccKeys.Contains(CommonRes.GetStr(dr("AccountKey"))) Then
                        DistribCostMe += CommonRes.GetDbl(dr("CreditAmount"))
                    ElseIf SalaryAccKeys IsNot Nothing AndAlso SalaryAccKeys.Contains(CommonRes.GetStr(dr("AccountKey"))) Then
                        LaborCostMe += CommonRes.GetDbl(dr("CreditAmount"))
                    Else
                        ' Rows with no entity, or whose entity is this product itself, are not
                        ' components and add nothing.
                        If CommonRes.GetStr(dr("EntityID")) = Nothing Then Continue For
                        'MAN - Cистема страници; Заготовка;
                        If CommonRes.GetStr(dr("EntityID")) = EntityID Then Continue For
                        ' This choice decides which prods key, and so which cost record, the
                        ' component credit is linked to; a missing key skips the row.
                        If CommonRes.GetStr(dr("AccountKey")).StartsWith("30") Then
                            'само за готови изделия, които се произвеждат външно
                            ProdCostAccKey = CommonRes.GetStr(dr("AccountKey"))
                        Else
                            'за компонентите от ДСП/ГКК и др.
                            ProdCostAccKey = CommonRes.GetStr(dr("EntityAccKey"))
                        End If
                        If ProdCostAccKey = Nothing Then Continue For
                        ' A cached record is reused when present. Otherwise, a key already on
                        ' DeadLockStack belongs to an ancestor still being built, so the row is
                        ' skipped instead of recursing without end. For example, if A consumes B
                        ' and B consumes A, building B finds A on the stack and leaves A out of
                        ' B's components.
                        If Not prods.ContainsKey(CommonRes.GetStr(dr("EntityID")) + ProdCostAccKey) Then
                            If DeadLockStack.Contains(CommonRes.GetStr(dr("EntityID")) + ProdCostAccKey) Then Continue For
                            ' The child is built with the widened StartDate and the same prods, so
                            ' its own components land in the shared cache. Add is guarded by a
                            ' second ContainsKey, since Dictionary.Add throws on a key already
                            ' present.
                            ProdManCom = New ProductCostInfoManCom(CommonRes.GetStr(dr("EntityID")), CommonRes.GetStr(dr("EntityType")),
                                                                   ProdCostAccKey, StartDate, EndDate, prods, "MAN")
                            If Not prods.ContainsKey(ProdManCom.EntityID & ProdManCom.ProductAccKey) Then _
                                prods.Add(ProdManCom.EntityID & ProdManCom.ProductAccKey, ProdManCom)
                        Else
                            ProdManCom = prods(CommonRes.GetStr(dr("EntityID")) + ProdCostAccKey)
                        End If

                        ' Components is keyed by EntityID alone. Credits for one entity under
                        ' different accounts add to the first entry's CreditAmt while that entry
                        ' keeps its first child record; for example, 100 under account A then 50
                        ' under B gives CreditAmt 150 linked to the A record.
                        If Components.ContainsKey(CType(dr("EntityID"), String)) Then
                            'Само за този, чиято ресурс дирректно влиза в продукта (N компонент от ДСП/ГКК) 
                            Components(CommonRes.GetStr(dr("EntityID"))).CreditAmt += CommonRes.GetDbl(dr("CreditAmount"))
                        Else
                            Components.Add(CommonRes.GetStr(dr("EntityID")), New ChildCostInfo(ProdManCom,
                                                                                               CommonRes.GetDbl(dr("CreditAmount"))))
                        End If
                    End If
            End Select
        Next

        ' Removes the marker pushed on entry, so the product counts as in progress only while its
        ' own component rows are processed.
        DeadLockStack.Pop()
    End Sub


    ''' <summary>
    ''' Връща данни за маржинален доход по продукти
    ''' </summary>
    Public Shared Function MarginData(StartDate As DateTime, EndDate As DateTime, ADUnit As String) As DataTable
        ' Column layout shared by both units. Columns a branch never fills stay DBNull, for
        ' example CoopCost, DirectLabor and the non-Ex Cost230xx columns in the COM branch, and
        ' CustomerType2 and Inc23014Pct in both.
        Dim res As New DataTable
        res.Columns.Add("AccKey", GetType(String))             'Сметка на изделие
        res.Columns.Add("EntityID", GetType(String))
        res.Columns.Add("EntityDesc", GetType(String))
        res.Columns.Add("CustomerType2", GetType(String))
        res.Columns.Add("Sales", GetType(Double))
        res.Columns.Add("SalesQty", GetType(Double))
        res.Columns.Add("SalesUnitPrice", GetType(Double))
        res.Columns.Add("DirectMatl", GetType(Double))
        res.Columns.Add("DirectLabor", GetType(Double))
        res.Columns.Add("CoopCost", GetType(Double))
        res.Columns.Add("DistribCost", GetType(Double))
        res.Columns.Add("Cost23011", GetType(Double))
        res.Columns.Add("Cost23013", GetType(Double))
        res.Columns.Add("Cost23015", GetType(Double))
        res.Columns.Add("Cost23020", GetType(Double))
        res.Columns.Add("Cost23011Ex", GetType(Double))
        res.Columns.Add("Cost23013Ex", GetType(Double))
        res.Columns.Add("Cost23015Ex", GetType(Double))
        res.Columns.Add("Cost23020Ex", GetType(Double))
        res.Columns.Add("Cost23022Ex", GetType(Double))
        res.Columns.Add("AmountMfg", GetType(Double))
        res.Columns.Add("QtyMfg", GetType(Double))
        res.Columns.Add("UnitCost", GetType(Double))
        res.Columns.Add("DirectMatlPct", GetType(Double))
        res.Columns.Add("DirectLaborPct", GetType(Double))
        res.Columns.Add("DirectMatlPc", GetType(Double))
        res.Columns.Add("DirectLaborPc", GetType(Double))
        res.Columns.Add("Cost23011Pct", GetType(Double))
        res.Columns.Add("Cost23013Pct", GetType(Double))
        res.Columns.Add("Inc23014Pct", GetType(Double))
        res.Columns.Add("Cost23015Pct", GetType(Double))
        res.Columns.Add("Cost23020Pct", GetType(Double))
        res.Columns.Add("IsLion", GetType(Boolean))
        res.Columns.Add("ScrapReturnAmt", GetType(Double))
        res.Columns.Add("ScrapReturnWeightPc", GetType(Double))
        res.Columns.Add("VPCPc", GetType(Double))
        res.Columns.Add("FPCPc", GetType(Double))
        res.Columns.Add("SalesExpPc", GetType(Double))

        ' Only "MAN", in any case, selects the MAN path; any other value is handled as COM. The
        ' table is returned from this local, not from the helpers' results, which are Nothing when
        ' a helper stops early.
        If ADUnit = "MAN" Then
            MarginDataMAN(StartDate, EndDate, res)
        Else
            MarginDataCOM(StartDate, EndDate, res)
        End If

        Return res
    End Function

    ''' <summary>
    ''' Builds one row per COM-unit product sold in the period with positive net sales. Two passes
    ''' are needed: the first creates every cost record and sums totalSales. Only then can the
    ''' second set TotalSalesAmt on each record and fill the rows with the allocated Ex costs.
    ''' </summary>
    Private Shared Function MarginDataCOM(StartDate As DateTime, EndDate As DateTime, ByRef res As DataTable) As DataTable
        Dim dt As New DataTable
        Dim prods As New Dictionary(Of String, ProductCostInfoManCom)(StringComparer.OrdinalIgnoreCase)
        Dim prod As ProductCostInfoManCom
        Dim totalSales As Double
        Dim saldoAmt, saldoQty, ExpDirectMatl, ExpDirectLabor As Double
        Dim dr As DataRow
        Dim sqlstr As String = ""
        Dim sqlstr2 As String = ""
        Dim projection As String = ""
        Dim cnt As Integer = 1
        Dim res2 As DataTable
        Dim cnt2 As Integer
        Dim comps As String
        Dim ADUnit As String
        'Правя резултатната таблица. Ако не замразявам кеш за МИ - забавя много?
        TelrariaCommon.ShowProgress("Обработка на данните. Моля изчакайте...", 1, cnt2)

        '''''''''''''''''''''''' НАЧАЛНИ К.П. ''''''''''

        Dim prm As New ArrayList
        Dim typ As Integer = 2
        Dim dstr, dend, cmproj As String
        Dim prevStartDate As DateTime
        dstr = ""
        dend = ""

        ' Net sales per product. Credit notes ('C') have their amount negated, and every type but
        ' 'I' takes its quantity from fInvDetlCDMemoCorrQty. Only components whose account starts
        ' with 30, lines that fCheckAdUnit assigns to COM, and lines not typed 'Mats' count.
        sqlstr &= "SELECT v3.* 
        FROM (SELECT vv.*,exact.GetEntityDescription(vv.EntityType,vv.EntityID) as EntityDesc,
        exact.fGetProductGroup(vv.EntityID) as ProductGroupID
        FROM (SELECT v.EntityID,v.EntityType,v.EntityAccKey as AccountKey,v.IsLion,sum(v.QtyCorr) as crQty,
        sum(v.AmtCorr) as crAmt
        FROM (SELECT DISTINCT di.*,c.EntityAccKey,c.IsLion,
        CASE WHEN m.InvoiceType='I' THEN di.Qty ELSE exact.fInvDetlCDMemoCorrQty(di.InvoiceDetailID) END AS QtyCorr,
        CASE WHEN m.InvoiceType='C' THEN -di.AmountBGN ELSE di.AmountBGN END AS AmtCorr
        FROM InvoiceDetail di JOIN InvoiceMaster m ON di.InvoiceID=m.InvoiceID
        JOIN Component c ON c.ID=di.EntityID
        JOIN Partners p on m.PartnersID=p.PartnersID  
        WHERE m.InvoiceDate BETWEEN @PARAM0 AND @PARAM1 AND isnull(m.Rejected,0)=0 AND
        m.InvoiceType IN ('I','C','D') AND c.EntityAccKey like '30%'
        AND exact.fCheckAdUnit('COM', m.InvoiceID, p.CustomerType, di.EntityID, c.EntityAccKey)=1
        AND di.EntityType<>'Mats'
        ) v GROUP BY v.EntityID,v.EntityType,v.EntityAccKey,v.IsLion) vv) v3"

        ' OPTION (RECOMPILE) makes SQL Server compile a fresh plan on each execution using the
        ' actual date parameters.
        sqlstr &= vbCrLf & "OPTION (RECOMPILE)"

        prm.Add(StartDate)
        prm.Add(EndDate)

        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlstr, , prm.ToArray)
        Dim key As String = String.Empty

        ' Pass one. Constructing a record here runs InitCom, so each new product triggers its own
        ' balance and cost queries before its sales are stored.
        For Each dr In dt.Rows
            cnt2 += 1
            TelrariaCommon.ShowProgress("Обработка на данните I. Моля изчакайте...", dt.Rows.Count, cnt2)
            saldoAmt = 0
            saldoQty = 0
            key = CommonRes.GetStr(dr("EntityID")) & CommonRes.GetStr(dr("AccountKey"))
            If prods.ContainsKey(key) Then
                prod = prods(key)
            Else
                prod = New ProductCostInfoManCom(CommonRes.GetStr(dr("EntityID")), CommonRes.GetStr(dr("EntityType")),
                                                 CommonRes.GetStr(dr("AccountKey")), StartDate, EndDate, prods, "COM")
                prods.Add(key, prod)
            End If
            prod.SalesAmt = CommonRes.GetDbl(dr("CrAmt"))
            prod.SalesQty = CommonRes.GetDbl(dr("CrQty"))
            ' Only positive sales enter totalSales. For example, products with 500, 300 and -40
            ' give 800, and the -40 product also gets no output row in pass two.
            If prod.SalesAmt > 0 Then totalSales += prod.SalesAmt
            prod.EntityDesc = CommonRes.GetStr(dr("EntityDesc"))

        Next
        Dim DistribInfoComEx As New DistribCostInfoEx(StartDate, EndDate, "COM")

        cnt2 = 0
        ' Pass two walks the same rows in the same order. A key missing from prods is reported and
        ' ends the method, leaving in res only the rows added so far.
        For Each dr In dt.Rows
            cnt2 += 1
            TelrariaCommon.ShowProgress("Обработка на данните II. Моля изчакайте...", dt.Rows.Count, cnt2)
            saldoAmt = 0
            saldoQty = 0
            key = CommonRes.GetStr(dr("EntityID")) & CommonRes.GetStr(dr("AccountKey"))
            If prods.ContainsKey(key) Then
                prod = prods(key)
            Else
                MsgBox("Невалиден идентификатор на продукт. Процедурата не може да продължи.", , "DraroVo")
                Exit Function
            End If
            ' Every record gets the complete period total, which is known only after pass one has
            ' finished.
            prod.TotalSalesAmt = totalSales
            prod.EntityDesc = CommonRes.GetStr(dr("EntityDesc"))
            If prod.SalesAmt > 0 Then
                Dim newRow As DataRow = res.NewRow
                newRow("AccKey") = prod.ProductAccKey
                newRow("EntityID") = prod.EntityID
                newRow("EntityDesc") = prod.EntityDesc
                newRow("Sales") = prod.SalesAmt  'NetSalesAmt, където е приспаднат Опаковъчен материал;
                newRow("SalesQty") = prod.SalesQty
                newRow("SalesUnitPrice") = prod.SalesUnitPrice
                newRow("DirectMatl") = prod.MaterialCostPc * prod.SalesQty + CommonRes.GetDbl(newRow("CoopCost"))
                newRow("DirectMatlPct") = newRow("DirectMatl") / newRow("Sales")
                newRow("AmountMfg") = prod.DebitAmt
                newRow("QtyMfg") = prod.DebitQty
                newRow("UnitCost") = prod.UnitCost
                newRow("DirectMatlPct") = newRow("DirectMatl") / newRow("Sales")

                ' Each Ex column shares out the unit-wide total held by DistribInfoComEx in
                ' proportion to the product's RelativeWeight.
                newRow("Cost23011Ex") = DistribInfoComEx.Cost23011 * prod.RelativeWeight
                newRow("Cost23013Ex") = DistribInfoComEx.Cost23013 * prod.RelativeWeight
                newRow("Cost23015Ex") = DistribInfoComEx.Cost23015 * prod.RelativeWeight
                newRow("Cost23020Ex") = DistribInfoComEx.Cost23020 * prod.RelativeWeight
                newRow("Cost23022Ex") = DistribInfoComEx.Cost23022 * prod.RelativeWeight

                ' Per-piece columns are filled only above 0.001 pieces, so a near-zero quantity
                ' leaves them DBNull instead of dividing by it. Here VPCPc sums only the three Ex
                ' shares; for example, 120, 30 and 50 over SalesQty 40 give 5.
                If CommonRes.GetDbl(newRow("SalesQty")) > 0.001 Then
                    newRow("DirectMatlPc") = CommonRes.GetDbl(newRow("DirectMatl")) / CommonRes.GetDbl(newRow("SalesQty"))

                    newRow("VPCPc") = (CommonRes.GetDbl(newRow("Cost23011Ex")) + CommonRes.GetDbl(newRow("Cost23013Ex")) +
                        CommonRes.GetDbl(newRow("Cost23015Ex"))) / CommonRes.GetDbl(newRow("SalesQty"))
                    newRow("FPCPc") = CommonRes.GetDbl(newRow("Cost23020Ex")) / CommonRes.GetDbl(newRow("SalesQty"))
                    newRow("SalesExpPc") = CommonRes.GetDbl(newRow("Cost23022Ex")) / CommonRes.GetDbl(newRow("SalesQty"))
                End If
                res.Rows.Add(newRow)
            End If
        Next

        Return res
    End Function

    ''' <summary>
    ''' The same two-pass build as MarginDataCOM for MAN-unit products. It adds cost columns derived
    ''' from each product's components and distribution account, plus a final pass over the result
    ''' rows that credits a scrap-return share back against direct material.
    ''' </summary>
    Private Shared Function MarginDataMAN(StartDate As DateTime, EndDate As DateTime, ByRef res As DataTable) As DataTable

        Dim dt As New DataTable
        Dim prods As New Dictionary(Of String, ProductCostInfoManCom)(StringComparer.OrdinalIgnoreCase)
        Dim prod As ProductCostInfoManCom
        Dim totalSales As Double
        Dim saldoAmt, saldoQty, ExpDirectMatl, ExpDirectLabor As Double
        Dim dr As DataRow
        Dim sqlstr As String = ""
        Dim sqlstr2 As String = ""
        Dim projection As String = ""
        Dim cnt As Integer = 1
        Dim res2 As DataTable
        Dim cnt2 As Integer
        Dim comps As String
        Dim ADUnit As String
        'Правя резултатната таблица. Ако не замразявам кеш за МИ - забавя много?
        DeadLockStack.Clear()
        TelrariaCommon.ShowProgress("Обработка на данните. Моля изчакайте...", 1, cnt2)

        '''''''''''''''''''''''' НАЧАЛНИ К.П. ''''''''''

        Dim prm As New ArrayList
        Dim typ As Integer = 2
        Dim dstr, dend, cmproj As String
        Dim prevStartDate As DateTime
        dstr = ""
        dend = ""

        ' The same net-sales query as the COM branch, with the unit set to MAN and one product
        ' account left out by name.
        sqlstr &= "SELECT v3.* 
        FROM (SELECT vv.*,exact.GetEntityDescription(vv.EntityType,vv.EntityID) as EntityDesc,
        exact.fGetProductGroup(vv.EntityID) as ProductGroupID
        FROM (SELECT v.EntityID,v.EntityType,v.EntityAccKey as AccountKey,v.IsLion,sum(v.QtyCorr) as crQty,
        sum(v.AmtCorr) as crAmt
        FROM (SELECT DISTINCT di.*,c.EntityAccKey,c.IsLion,
        CASE WHEN m.InvoiceType='I' THEN di.Qty ELSE exact.fInvDetlCDMemoCorrQty(di.InvoiceDetailID) END AS QtyCorr,
        CASE WHEN m.InvoiceType='C' THEN -di.AmountBGN ELSE di.AmountBGN END AS AmtCorr
        FROM InvoiceDetail di JOIN InvoiceMaster m ON di.InvoiceID=m.InvoiceID
        JOIN Component c ON c.ID=di.EntityID
        JOIN Partners p on m.PartnersID=p.PartnersID  
        WHERE m.InvoiceDate BETWEEN @PARAM0 AND @PARAM1 AND isnull(m.Rejected,0)=0 AND
        m.InvoiceType IN ('I','C','D') AND c.EntityAccKey like '30%' AND c.EntityAccKey<>'3020-050003/02' 
        AND exact.fCheckAdUnit('MAN', m.InvoiceID, p.CustomerType, di.EntityID, c.EntityAccKey)=1
        AND di.EntityType<>'Mats'  
        ) v GROUP BY v.EntityID,v.EntityType,v.EntityAccKey,v.IsLion) vv) v3"

        sqlstr &= vbCrLf & "OPTION (RECOMPILE)"

        prm.Add(StartDate)
        prm.Add(EndDate)

        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlstr, , prm.ToArray)
        Dim DistribCostInfoColl As New Dictionary(Of String, DistribCostInfo)
        ' This query gives the total scrap weight sold in the period, split by IsLion. It has no
        ' unit filter and takes only sales invoice types, so sales of every unit count toward the
        ' denominators used at 466 and 539.
        sqlstr = "SELECT v.IsLion, SUM(exact.fComponentScrapWeight(v.EntityID)*v.CreditQty) as ScrapQty
            FROM (SELECT di.EntityID,
            sum(CASE WHEN m.InvoiceType='I' THEN di.Qty ELSE exact.fInvDetlCDMemoCorrQty(di.InvoiceDetailID) END) as CreditQty, 
            isnull(c.IsLion,0) as IsLion
            FROM InvoiceDetail di JOIN exact.InvoiceMaster m ON di.InvoiceID=m.InvoiceID
            JOIN Component c ON c.ID=di.EntityID
            WHERE m.InvoiceDate BETWEEN @PARAM0 and @PARAM1 AND isnull(m.Rejected,0)=0
            AND m.InvoiceType IN ('I','C','D')
            AND c.EntityAccKey like '30%'
            GROUP BY di.EntityID,c.IsLion) v GROUP BY v.IsLion"

        Dim dt2 As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlstr, , prm.ToArray) 'за кеша
        Dim row2() As DataRow
        ' Both totals stay 0 when the query returns no rows, which turns off the scrap-return
        ' share for that group below.
        Dim ScrapQtyNL, ScrapQtyL As Double
        ' dt2.Select picks each group's total by its IsLion value; a group absent from the result
        ' keeps 0.
        If dt2.Rows.Count > 0 Then
            row2 = dt2.Select("IsLion=0", "")
            If row2.Length > 0 Then
                ScrapQtyNL = row2(0)("ScrapQty")
            Else
                ScrapQtyNL = 0
            End If
            row2 = dt2.Select("IsLion=1", "")
            If row2.Length > 0 Then
                ScrapQtyL = row2(0)("ScrapQty")
            Else
                ScrapQtyL = 0
            End If
        End If


        Dim key As String = String.Empty

        'Разходи за предоставена услуга
        Dim ExpDistribTotalL, ExpDistribTotalNL As Double
        ' Credit turnover of one account over the period forms the pool for IsLion products. The
        ' credit turnovers of the next two accounts are added together to form the pool for all
        ' other products.
        AccountDAL.AccountOborot("7096-010002/01", StartDate, EndDate, ExpDistribTotalL, saldoQty, cnt, AccountHelper.CreditStr)

        AccountDAL.AccountOborot("7090-010001/16", StartDate, EndDate, saldoAmt, saldoQty, cnt, AccountHelper.CreditStr)
        ExpDistribTotalNL += saldoAmt
        AccountDAL.AccountOborot("7090-010002/16", StartDate, EndDate, saldoAmt, saldoQty, cnt, AccountHelper.CreditStr)
        ExpDistribTotalNL += saldoAmt

        ' Pass one also registers a DistribCostInfo for each distinct non-empty ExpDistribAccKey.
        ' Each is built once per key and reused by every product that shares it.
        For Each dr In dt.Rows
            cnt2 += 1
            TelrariaCommon.ShowProgress("Обработка на данните I. Моля изчакайте...", dt.Rows.Count, cnt2)
            saldoAmt = 0
            saldoQty = 0
            key = CommonRes.GetStr(dr("EntityID")) & CommonRes.GetStr(dr("AccountKey"))
            If prods.ContainsKey(key) Then
                prod = prods(key)
            Else
                prod = New ProductCostInfoManCom(CommonRes.GetStr(dr("EntityID")), CommonRes.GetStr(dr("EntityType")),
                                                 CommonRes.GetStr(dr("AccountKey")), StartDate, EndDate, prods, "MAN")
                prods.Add(key, prod)
            End If
            If prod.ExpDistribAccKey <> Nothing Then
                If Not DistribCostInfoColl.ContainsKey(prod.ExpDistribAccKey) Then
                    DistribCostInfoColl.Add(prod.ExpDistribAccKey, New DistribCostInfo(prod.ExpDistribAccKey, StartDate, EndDate))
                End If
            End If
            prod.SalesAmt = CommonRes.GetDbl(dr("CrAmt"))
            prod.SalesQty = CommonRes.GetDbl(dr("CrQty"))
            If prod.SalesAmt > 0 Then totalSales += prod.SalesAmt
            prod.EntityDesc = CommonRes.GetStr(dr("EntityDesc"))
            ' Share of the pool by scrap weight. For example, pool 1000, ScrapReturnWeightPc 2,
            ' SalesQty 50 and group total ScrapQtyL 400 give 1000 × 100 / 400 = 250. A group total
            ' of 0 leaves ScrapReturnAmount untouched.
            If CommonRes.GetBool(dr("IsLion")) And ScrapQtyL > 0 Then
                prod.ScrapReturnAmount = ExpDistribTotalL * (prod.ScrapReturnWeightPc * prod.SalesQty / ScrapQtyL)
            ElseIf Not CommonRes.GetBool(dr("IsLion")) And ScrapQtyNL > 0 Then
                prod.ScrapReturnAmount = ExpDistribTotalNL * (prod.ScrapReturnWeightPc * prod.SalesQty / ScrapQtyNL)
            End If
        Next
        Dim DistribInfoEx As New DistribCostInfoEx(StartDate, EndDate, "MAN")

        cnt2 = 0
        ' Pass two: as in the COM branch, an unknown key stops here with a message, and MarginData
        ' still returns the rows already added.
        For Each dr In dt.Rows
            cnt2 += 1
            TelrariaCommon.ShowProgress("Обработка на данните II. Моля изчакайте...", dt.Rows.Count, cnt2)
            saldoAmt = 0
            saldoQty = 0
            key = CommonRes.GetStr(dr("EntityID")) & CommonRes.GetStr(dr("AccountKey"))
            If prods.ContainsKey(key) Then
                prod = prods(key)
            Else
                MsgBox("Невалиден идентификатор на продукт. Процедурата не може да продължи.", , "DraroVo")
                Exit Function
            End If
            prod.TotalSalesAmt = totalSales
            prod.EntityDesc = CommonRes.GetStr(dr("EntityDesc"))
            If prod.SalesAmt > 0 Then
                Dim newRow As DataRow = res.NewRow
                newRow("AccKey") = prod.ProductAccKey
                newRow("EntityID") = prod.EntityID
                newRow("EntityDesc") = prod.EntityDesc
                newRow("Sales") = prod.SalesAmt  'NetSalesAmt, където е приспаднат Опаковъчен материал;
                newRow("SalesQty") = prod.SalesQty
                newRow("SalesUnitPrice") = prod.SalesUnitPrice
                ' CoopCost is added into DirectMatl on the next line, so DirectMatl already
                ' includes cooperation cost before the scrap share is subtracted in the last pass.
                newRow("CoopCost") = prod.CoopCostPc * prod.SalesQty
                newRow("DirectMatl") = prod.MaterialCostPc * prod.SalesQty + CommonRes.GetDbl(newRow("CoopCost"))
                ' IsLion is written only when true; for other products the column stays DBNull,
                ' while the scrap weight is copied in both cases.
                If CommonRes.GetBool(dr("IsLion")) Then
                    newRow("IsLion") = True
                    newRow("ScrapReturnWeightPc") = prod.ScrapReturnWeightPc
                Else
                    newRow("ScrapReturnWeightPc") = prod.ScrapReturnWeightPc
                End If
                newRow("DirectLabor") = prod.LaborCostPc * prod.SalesQty
                newRow("DistribCost") = prod.DistribCostPc * prod.SalesQty
                'Ако е продажба на Трупчета или Трупи, няма расходи за дистрибуция алокирани за Част от сделката
                If prod.ExpDistribAccKey <> Nothing Then
                    ' Splits the product's distribution cost (DistribCostPc × SalesQty) by the
                    ' percentages held in its account's DistribCostInfo, each rounded to 2
                    ' decimals; for example, 4 × 100 × 0.25 gives 100. The dictionary lookup finds
                    ' the key because pass one added an entry for every non-empty
                    ' ExpDistribAccKey.
                    newRow("Cost23011") = ExternalFunc.afRound(prod.DistribCostPc * prod.SalesQty * DistribCostInfoColl(prod.ExpDistribAccKey).Cost23011Pct, 2)
                    newRow("Cost23013") = ExternalFunc.afRound(prod.DistribCostPc * prod.SalesQty * DistribCostInfoColl(prod.ExpDistribAccKey).Cost23013Pct, 2)
                    newRow("Cost23015") = ExternalFunc.afRound(prod.DistribCostPc * prod.SalesQty * DistribCostInfoColl(prod.ExpDistribAccKey).Cost23015Pct, 2)
                    newRow("Cost23020") = ExternalFunc.afRound(prod.DistribCostPc * prod.SalesQty * DistribCostInfoColl(prod.ExpDistribAccKey).Cost23020Pct, 2)
                Else
                    newRow("Cost23011") = 0
                    newRow("Cost23013") = 0
                    newRow("Cost23015") = 0
                    newRow("Cost23020") = 0
                End If
                newRow("AmountMfg") = prod.DebitAmt
                newRow("QtyMfg") = prod.DebitQty
                newRow("UnitCost") = prod.UnitCost
                ' Sales is positive here because only rows with SalesAmt > 0 reach this point.
                ' DirectMatlPct is computed again in the last pass, after the scrap deduction.
                newRow("DirectLaborPct") = newRow("DirectLabor") / newRow("Sales")
                newRow("DirectMatlPct") = newRow("DirectMatl") / newRow("Sales")
                newRow("Cost23011Pct") = newRow("Cost23011") / newRow("Sales")
                newRow("Cost23013Pct") = newRow("Cost23013") / newRow("Sales")
                newRow("Cost23015Pct") = newRow("Cost23015") / newRow("Sales")
                newRow("Cost23020Pct") = newRow("Cost23020") / newRow("Sales")

                newRow("Cost23011Ex") = DistribInfoEx.Cost23011 * prod.RelativeWeight
                newRow("Cost23013Ex") = DistribInfoEx.Cost23013 * prod.RelativeWeight
                newRow("Cost23015Ex") = DistribInfoEx.Cost23015 * prod.RelativeWeight
                newRow("Cost23020Ex") = DistribInfoEx.Cost23020 * prod.RelativeWeight
                newRow("Cost23022Ex") = DistribInfoEx.Cost23022 * prod.RelativeWeight

                res.Rows.Add(newRow)
            End If
        Next
        ' Final pass over the output rows. It recomputes the scrap share from each row's own
        ' columns and subtracts it from DirectMatl; for example, 800 minus 250 leaves 550, and
        ' with Sales 2000 DirectMatlPct becomes 0.275. "ScrapReturnWeightPC" finds the column
        ' because DataTable column names match case-insensitively when no two differ only by case.
        For Each dr In res.Rows
            If CommonRes.GetBool(dr("IsLion")) And ScrapQtyL > 0 Then
                dr("ScrapReturnAmt") = ExpDistribTotalL * (CommonRes.GetDbl(dr("ScrapReturnWeightPC")) *
                                    CommonRes.GetDbl(dr("SalesQty")) / ScrapQtyL)
                dr("DirectMatl") = CommonRes.GetDbl(dr("DirectMatl")) - CommonRes.GetDbl(dr("ScrapReturnAmt"))
            ElseIf Not CommonRes.GetBool(dr("IsLion")) And ScrapQtyNL > 0 Then
                dr("ScrapReturnAmt") = ExpDistribTotalNL * (CommonRes.GetDbl(dr("ScrapReturnWeightPC")) *
                                    CommonRes.GetDbl(dr("SalesQty")) / ScrapQtyNL)
                dr("DirectMatl") = CommonRes.GetDbl(dr("DirectMatl")) - CommonRes.GetDbl(dr("ScrapReturnAmt"))
            End If

            dr("DirectMatlPct") = dr("DirectMatl") / dr("Sales")

            ' Per-piece values are filled only above 0.001 pieces. Here VPCPc and FPCPc add the
            ' account-based columns to the Ex shares; for example, Cost23011 60, Cost23013 20,
            ' Cost23015 0 and Ex shares totalling 20, over SalesQty 10, give VPCPc 10.
            If CommonRes.GetDbl(dr("SalesQty")) > 0.001 Then
                dr("DirectMatlPc") = CommonRes.GetDbl(dr("DirectMatl")) / CommonRes.GetDbl(dr("SalesQty"))
                dr("DirectLaborPc") = CommonRes.GetDbl(dr("DirectLabor")) / CommonRes.GetDbl(dr("SalesQty"))
                dr("VPCPc") = (CommonRes.GetDbl(dr("Cost23011")) + CommonRes.GetDbl(dr("Cost23013")) +
                    CommonRes.GetDbl(dr("Cost23015")) + CommonRes.GetDbl(dr("Cost23011Ex")) + CommonRes.GetDbl(dr("Cost23013Ex")) +
                    CommonRes.GetDbl(dr("Cost23015Ex"))) / CommonRes.GetDbl(dr("SalesQty"))
                dr("FPCPc") = (CommonRes.GetDbl(dr("Cost23020")) + CommonRes.GetDbl(dr("Cost23020Ex"))) / CommonRes.GetDbl(dr("SalesQty"))
                dr("SalesExpPc") = CommonRes.GetDbl(dr("Cost23022Ex")) / CommonRes.GetDbl(dr("SalesQty"))
            End If
        Next

        Return res
    End Function


    ''' <summary>
    ''' Writes quantity-scaled costs from a margin table onto invoice lines for the period and unit
    ''' chosen in actionData. Parameters(0) holds the date range (GetValue is the start, GetValue2
    ''' the end) and Parameters(1) holds the unit. Each row of actionData.Data must carry EntityID
    ''' and the columns DirectMatlPc, DirectLaborPc, VPCPc, SalesExpPc and FPCPc. Returns False on
    ''' every path, including success.
    ''' </summary>
    Public Shared Function UpdatePeriod(actionData As ActionData) As Boolean
        ' Any answer but Yes leaves without touching data.
        If MsgBox("Ще бъдат записани Sales Data Warehouse данните за фактурите за избрания период?",
                  MsgBoxStyle.YesNo, "DraroVo") <> MsgBoxResult.Yes Then Exit Function

        ' First clears the five cost columns on every matching line for the unit in the period.
        ' This filter has no entity or '30%' account condition, so lines of products absent from
        ' actionData.Data end with null costs.
        Dim sqlstr2 As String = "UPDATE d  SET DirectMaterialCost=NULL,DirectLabourCost=NULL,
        VariableProductionCost=NULL,DirectSellingCost=NULL,FixedProductionCost=NULL
        FROM InvoiceDetail d JOIN InvoiceMaster i ON i.InvoiceID=d.InvoiceID
        JOIN Partners p on i.PartnersID=p.PartnersID 
        JOIN Component c ON c.ID=d.EntityID
        WHERE ISNULL(i.Rejected,0)=0 AND i.InvoiceDate BETWEEN @PARAM0 AND @PARAM1
        AND i.InvoiceType IN ('I','C','D') AND d.EntityType<>'Mats'
        AND exact.fCheckAdUnit(@PARAM2, i.InvoiceID, p.CustomerType, d.EntityID, c.EntityAccKey)=1"
        Dim ADUnit As String = CType(actionData.Parameters(1).GetValue, String)
        Dim StartDate0 As DateTime = CType(actionData.Parameters(0).GetValue, Date)
        Dim EndDate0 As DateTime = CType(actionData.Parameters(0).GetValue2, Date)
        ' The clearing runs before the Try block, so an error here reaches the caller without the
        ' error dialog.
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sqlstr2, StartDate0, EndDate0, ADUnit)

        Dim sqlstr2comp As String
        ' Per entity, loads the qualifying lines with the same quantity correction as the margin
        ' queries: 'I' lines use Qty, and other types use fInvDetlCDMemoCorrQty.
        sqlstr2comp = "SELECT CASE WHEN i.InvoiceType='I' THEN d.Qty ELSE exact.fInvDetlCDMemoCorrQty(d.InvoiceDetailID) END AS QtyCorr, 
        d.* FROM InvoiceDetail d 
        JOIN InvoiceMaster i ON i.InvoiceID=d.InvoiceID
        JOIN Partners p on i.PartnersID=p.PartnersID 
        JOIN Component c ON c.ID=d.EntityID
        WHERE ISNULL(i.Rejected,0)=0 AND i.InvoiceDate BETWEEN @PARAM0 AND @PARAM1
        AND i.InvoiceType IN ('I','C','D') AND d.EntityID=@PARAM3 AND d.EntityType<>'Mats'
        AND c.EntityAccKey LIKE '30%'
        AND exact.fCheckAdUnit(@PARAM2, i.InvoiceID, p.CustomerType, d.EntityID, c.EntityAccKey)=1"
        ' Parameter order maps VariableProductionCost to VPCPc, DirectSellingCost to SalesExpPc
        ' and FixedProductionCost to FPCPc in the call below.
        sqlstr2 = "UPDATE InvoiceDetail SET DirectMaterialCost=@PARAM1,DirectLabourCost=@PARAM2,
        VariableProductionCost=@PARAM3,DirectSellingCost=@PARAM4,FixedProductionCost=@PARAM5 WHERE InvoiceDetailID=@PARAM0"

        Dim dt As DataTable
        Dim dr As DataRow
        Dim newCount As Integer

        frmStaticProgressForm.Message = "Обработка на данните... Моля изчакайте."
        frmStaticProgressForm.Animation = frmStaticProgressForm.ProgressImage.Image10
        frmStaticProgressForm.ShowProgress()

        Try
            ' Lines are selected by EntityID only, so if two table rows share an entity under
            ' different accounts, the later row's values are the ones left on those lines.
            For Each dr1 As DataRowView In actionData.Data
                dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sqlstr2comp, , StartDate0, EndDate0, ADUnit,
                                                                 dr1("EntityID"))

                For Each dr In dt.Rows
                    newCount = newCount + 1
                    ' Each cost is line quantity times the per-piece value; for example, QtyCorr
                    ' 10 with DirectMatlPc 5.5 stores 55 as DirectMaterialCost.
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sqlstr2, dr("InvoiceDetailID"),
                                                                  CommonRes.GetDbl(dr("QtyCorr")) * CommonRes.GetDbl(dr1("DirectMatlPc")),
                                                                  CommonRes.GetDbl(dr("QtyCorr")) * CommonRes.GetDbl(dr1("DirectLaborPc")),
                                                                  CommonRes.GetDbl(dr("QtyCorr")) * CommonRes.GetDbl(dr1("VPCPc")),
                                                                  CommonRes.GetDbl(dr("QtyCorr")) * CommonRes.GetDbl(dr1("SalesExpPc")),
                                                                  CommonRes.GetDbl(dr("QtyCorr")) * CommonRes.GetDbl(dr1("FPCPc")))
                Next

            Next

            ' The progress form is closed on both the success and the error path before any
            ' message is shown.
            frmStaticProgressForm.CloseProgress()
            MsgBox("Бяха актуализирани " & newCount.ToString & " записа.", , "DraroVo")
        Catch ex As Exception
            frmStaticProgressForm.CloseProgress()
            ErrHandler.ShowErr(ex)
        End Try

        Return False
    End Function


End Class
