' Computes production cost splits and per-product margin reports from general-ledger journal
' entries and invoice data. A ProductCostInfo reads what was debited to a product account in a
' period. It then walks the credit lines of those same journal entries, sorting them into labour,
' cooperation and distribution costs or into component costs, and builds a ProductCostInfo for
' each component recursively into a dictionary supplied by the caller. Its derived properties
' split the debited amount and the opening balance into cost shares and per-unit figures. The
' shared report functions clear the shared DeadLockStack, load source rows, reuse or build an
' instance per row key, and turn per-unit costs times sold quantity into DataTable rows. Option
' Compare Text makes the =, <> and Select Case string comparisons in this file ignore letter case.
Option Compare Text
Imports RKbaseCommon

''' <summary>
''' Holds one product's ledger figures for a period and derives its cost split; the parameterised
''' constructor fills the figures itself, while the parameterless one leaves everything at defaults
''' (CompanyID 1) for callers that set properties directly.
''' </summary>
Public Class ProductCostInfo
    Public Property EntityID As String
    Public Property EntityType As String
    Public Property EntityDesc As String
    ''' <summary>
    ''' Filled by the constructor through AccountDAL.AccountSaldo with the product account's balance
    ''' at StartDate; the cost properties spread this opening amount with the current period's
    ''' shares.
    ''' </summary>
    Public Property BegSaldoAmt As Double
    Public Property BegSaldoQty As Double
    ''' <summary>
    ''' Passed to AccountDAL.AccountSaldo when the opening balance is read.
    ''' </summary>
    Public Property CompanyID As Integer = 1
    Public Property TotalSalesAmt As Double ' Обща стойност на продажбите за продукт, не само за клиентите
    ''' <summary>
    ''' Sales amount minus the part held in SalesIg; for example SalesAmt 1000 with SalesIg 300
    ''' gives 700.
    ''' </summary>
    Public ReadOnly Property SalesExt As Double
        Get
            Return SalesAmt - SalesIg
        End Get
    End Property
    Public Property SalesIg As Double  'Кредит сметка 4112
    Public Property SalesAmt As Double
    Public Property SalesQty As Double
    ''' <summary>
    ''' Average selling price, SalesAmt / SalesQty; a zero or negative quantity returns 0 instead of
    ''' dividing, e.g. 1500 over 12 units gives 125. It has no As clause, so callers receive it as
    ''' Object.
    ''' </summary>
    Public ReadOnly Property SalesUnitPrice
        Get
            If SalesQty > 0 Then
                Return SalesAmt / SalesQty
            Else
                Return 0
            End If
        End Get
    End Property
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Shared by all instances and all calls: it holds the EntityID+ProductAccKey keys of products
    ''' whose constructors are still running. A component whose key is already here is skipped
    ''' instead of being constructed again, which stops endless recursion when components credit
    ''' each other. The report functions clear it before they start.
    ''' </summary>
    Public Shared DeadLockStack As New Stack(Of String)
    ''' <summary>
    ''' Loads the product's opening balance and production debits for StartDate to EndDate, then
    ''' classifies the credit side of the same journal entries. prods is the caller's cache of
    ''' component instances keyed by entity ID plus account key; new children are added to it, so a
    ''' dictionary shared across a report lets each component be costed once. Empty AccKey or
    ''' IncAccKey leave those keys to the lazy getters.
    ''' </summary>
    Public Sub New(ByVal EntityID0 As String, ByVal EntityType0 As String, ByVal AccKey As String,
                   ByVal StartDate As DateTime, ByVal EndDate As DateTime, ByVal prods As Dictionary(Of String, ProductCostInfo), ByVal IncAccKey As String)
        ' Turns off the shared helper's logging for the many queries that this constructor and its
        ' recursive child constructors issue; nothing here switches it back on.
        MSSqlHelper.Logging = False
        EntityID = EntityID0
        EntityType = EntityType0
        ' In VB string comparison, = Nothing and <> Nothing treat null and "" alike, so an empty
        ' key counts as absent and the lazy getter resolves it later.
        If AccKey <> Nothing Then
            ProductAccKey = AccKey
        End If
        If IncAccKey <> Nothing Then
            IncomeAccKey = IncAccKey
        End If
        ' Reading ProductAccKey here runs its lazy lookup from EntityType and EntityID, which is
        ' why those two are assigned first. If no key is found, the instance keeps zero figures,
        ' and leaving before the Push keeps the stack balanced.
        If ProductAccKey = Nothing Then Exit Sub
        ' Scrap weight per unit of the entity; the reports multiply it by sold quantity to
        ' apportion returned-scrap amounts.
        ScrapReturnWeightPc = GetScrapReturnWeight(EntityID0)
        ' Marks this product as under construction; the Pop after the credit loop removes it, so
        ' the stack holds only the products above the current point of the recursion.
        DeadLockStack.Push(EntityID0 + ProductAccKey)
        AccountDAL.AccountSaldo(ProductAccKey, EntityID0, StartDate, BegSaldoAmt, BegSaldoQty, False, CompanyID)
        ' Sums debit amount and quantity posted to the product account for this entity in the
        ' period, leaving out rejected headers and lines of 0.001 or less in absolute value.
        Dim str As String = "select sum(d.DebitAmount) as amt,sum(d.DebitQty) as qty from GLJournalDetail d,GLJournalHeader h 
            where h.ID=d.GLJournalHeaderID and h.Date between @PARAM0 and @PARAM1 and AccountKey=@PARAM2 
            and ABS(d.DebitAmount)>0.001 and d.EntityID=@PARAM3 AND ISNULL(h.Rejected,0)=0"

        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(str, False, StartDate, EndDate, ProductAccKey, EntityID)
        ' An aggregate without GROUP BY returns exactly one row even when nothing matches, so
        ' Rows(0) exists; the sums are then null and pass through CommonRes.GetDbl.
        DebitQty = CommonRes.GetDbl(dt.Rows(0)!qty)
        DebitAmt = CommonRes.GetDbl(dt.Rows(0)!amt)

        ' The company setting picks the credit query: alrenor's the second, every other company's
        ' the first. Both queries collect the credit lines posted in the same journal entries that
        ' debited this product. The first branch keeps amounts of either sign above 0.001 in
        ' absolute value; the second keeps only positive amounts.
        If CommonRes.SettingStr("Company") <> "alrenor" Then
            ' The LEFT JOIN keeps credit lines whose entity is not a Component; their EntityAccKey
            ' is then null, so below only an account key starting with 30 can still route them to
            ' a child.
            str = "SELECT d0.AccountKey,d0.EntityID,exact.fGetProductType(d0.EntityID) as EntityType, 
            sum(d0.CreditAmount) as CreditAmount,sum(d0.CreditQty) as CreditQty,
            c.EntityAccKey
            FROM GLJournalDetail d0 
            LEFT JOIN Component c ON c.ID=d0.EntityID
            WHERE ABS(d0.CreditAmount)>0.001 and d0.GLJournalHeaderID in 
            (SELECT DISTINCT h.ID FROM GLJournalDetail d JOIN GLJournalHeader h ON h.ID=d.GLJournalHeaderID
            WHERE h.Date between @PARAM0 and @PARAM1 and d.AccountKey=@PARAM2 AND ISNULL(h.Rejected,0)=0 
            AND ABS(d.DebitAmount)>0.001 and d.EntityID=@PARAM3) 
            GROUP BY d0.AccountKey,d0.EntityID,c.EntityAccKey"

            dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(str, False, StartDate, EndDate, ProductAccKey, EntityID)
        Else
            str = "SELECT d0.AccountKey,d0.EntityID,exact.fGetProductType(d0.EntityID) as EntityType, 
            sum(d0.CreditAmount) as CreditAmount,sum(d0.CreditQty) as CreditQty,
            c.EntityAccKey
            FROM GLJournalDetail d0 
            LEFT JOIN Component c ON c.ID=d0.EntityID
            WHERE d0.CreditAmount>0.001 and d0.GLJournalHeaderID in 
            (SELECT DISTINCT h.ID FROM GLJournalDetail d JOIN GLJournalHeader h ON h.ID=d.GLJournalHeaderID
            WHERE h.Date between @PARAM0 and @PARAM1 and d.AccountKey=@PARAM2 AND ISNULL(h.Rejected,0)=0
            and d.DebitAmount>0.001 and d.EntityID=@PARAM3) 
            GROUP BY d0.AccountKey,d0.EntityID,c.EntityAccKey"
            ' In this branch the header subquery looks for debits to ExpMainAccKey when that key
            ' resolves, and to the product account only when it does not.
            If ExpMainAccKey = Nothing Then
                dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(str, False, StartDate, EndDate, ProductAccKey, EntityID)
            Else
                dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(str, False, StartDate, EndDate, ExpMainAccKey, EntityID)
            End If

        End If
        ' Each grouped credit line goes to exactly one bucket: the entity's own salary,
        ' cooperation, direct cooperation and distribution keys are tried first, then the
        ' distribution and salary key lists, and anything left is treated as a component consumed
        ' by this product.
        For Each dr As DataRow In dt.Rows
            Dim s As String = CommonRes.GetStr(dr!AccountKey)
            ' Select Case takes the first matching Case, so a key equal to both SalaryAccKey and
            ' CoopAccKey counts as labour; under Option Compare Text the match ignores letter
            ' case.
            Select Case s
                Case SalaryAccKey
                    LaborCostMe += CommonRes.GetDbl(dr!CreditAmount)
                Case CoopAccKey
                    CoopCostMe += CommonRes.GetDbl(dr!CreditAmount)
                Case CoopDirectAccKey
                    CoopCostDirect += CommonRes.GetDbl(dr!CreditAmount)
                Case ExpDistribAccKey
                    DistribCostMe += CommonRes.GetDbl(dr!CreditAmount)
                Case Else
                    ' The Nothing checks cover the list getters, which return Nothing whenever
                    ' EntityAccountsHelper.GetEntityAccKeys2 does.
                    If DistribAccKeys IsNot Nothing AndAlso DistribAccKeys.Contains(CommonRes.GetStr(dr!AccountKey)) Then
                        DistribCostMe += CommonRes.GetDbl(dr!CreditAmount)
                    ElseIf SalaryAccKeys IsNot Nothing AndAlso SalaryAccKeys.Contains(CommonRes.GetStr(dr!AccountKey)) Then
                        LaborCostMe += CommonRes.GetDbl(dr!CreditAmount)
                    Else
                        ' Credit lines without an entity, or crediting this same entity, are not
                        ' components and are dropped.
                        If CommonRes.GetStr(dr!EntityID) = Nothing OrElse CommonRes.GetStr(dr!EntityID) = EntityID Then Continue For
                        Dim strAccKey As String
                        ' A credited account key starting with 30 becomes the child's product
                        ' account directly; for any other account the child's own EntityAccKey
                        ' from Component is used, and a child with neither is skipped.
                        If CommonRes.GetStr(dr!AccountKey).StartsWith("30") Then
                            strAccKey = CommonRes.GetStr(dr!AccountKey)
                        Else
                            strAccKey = CommonRes.GetStr(dr!EntityAccKey)
                        End If
                        If strAccKey = Nothing Then Continue For
                        Dim prod2 As ProductCostInfo
                        ' Children are looked up by entity ID plus account key, the same key shape
                        ' used by the Push above and the Add below.
                        If Not prods.ContainsKey(CommonRes.GetStr(dr!EntityID) + strAccKey) Then
                            ' A child already under construction higher up this recursion is
                            ' skipped entirely: its credit is not recorded in Components, so that
                            ' part of the debit stays in MaterialCostMe.
                            If DeadLockStack.Contains(CommonRes.GetStr(dr!EntityID) + strAccKey) Then Continue For
                            ' Recursive construction: the child loads its own debits and credits
                            ' with the same period and cache, and can add further descendants to
                            ' prods before this call returns. IncAccKey is empty, so the child
                            ' resolves its income key lazily.
                            prod2 = New ProductCostInfo(CommonRes.GetStr(dr!EntityID), CommonRes.GetStr(dr!EntityType), strAccKey, StartDate, EndDate, prods, "")
                            ' Checked again because the recursive call may already have added this
                            ' key along a deeper path, and Add on an existing key would throw.
                            If Not prods.ContainsKey(prod2.EntityID + prod2.ProductAccKey) Then _
                                prods.Add(prod2.EntityID + prod2.ProductAccKey, prod2)
                        Else
                            prod2 = prods(CommonRes.GetStr(dr!EntityID) + strAccKey)
                        End If
                        ' Components is keyed by child entity ID alone, without regard to case, so
                        ' credits to the same child under different account keys are summed into
                        ' one ChildCostInfo, which keeps the prod2 of the first key seen.
                        If Components.ContainsKey(CStr(dr!EntityID)) Then
                            Components(CommonRes.GetStr(dr!EntityID)).CreditAmt += CommonRes.GetDbl(dr!CreditAmount)
                        Else
                            Components.Add(CommonRes.GetStr(dr!EntityID), New ChildCostInfo(prod2, CommonRes.GetDbl(dr!CreditAmount)))
                        End If
                    End If
            End Select
        Next
        ' Removes the key pushed before the queries, restoring the stack for the caller's loop.
        DeadLockStack.Pop()
        ' Writes a semicolon-separated diagnostic line with unit material cost, debit and opening
        ' figures, and the material split to the debug output.
        Diagnostics.Debug.WriteLine(String.Format("{0};{1:0.00};{2:0.000};{3:0.00};{4:0.000};{5:0.00};{6:0.00};{7:0.00};{8:0.00}",
                                                  EntityID, MaterialCostPc, DebitQty, DebitAmt, BegSaldoQty, BegSaldoAmt, MaterialCostPct, MaterialCostMe, MaterialCostComp))

    End Sub
    ''' <summary>
    ''' Asks the database function exact.fComponentScrapWeight for the entity and converts the
    ''' scalar with CommonRes.GetDbl.
    ''' </summary>
    Protected Function GetScrapReturnWeight(ByVal EntitiID As String) As Double
        Dim scrapQty As Double = CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fComponentScrapWeight(@PARAM0)", EntitiID))
        Return scrapQty
    End Function
    Private mProductAccKey As String
    ''' <summary>
    ''' Lazily resolved product account key: a value set by the constructor is kept; otherwise
    ''' TelrariaCommon.GetEntityMaterialKey is asked with the current EntityType and EntityID. An
    ''' empty result is not cached, so each read while it stays empty repeats the lookup.
    ''' </summary>
    Public Property ProductAccKey As String
        Get
            If mProductAccKey = Nothing Then
                mProductAccKey = TelrariaCommon.GetEntityMaterialKey(EntityType, EntityID, 1)
            End If
            Return mProductAccKey
        End Get
        Set(ByVal value As String)
            mProductAccKey = value
        End Set
    End Property
    Private mSalaryAccKey As String
    ''' <summary>
    ''' The string key getters that follow share one pattern: keep an assigned value, otherwise ask
    ''' CommonDAL.GetEntityAccKey for the entity's key of the named kind, and ask again on every
    ''' read while the answer is empty.
    ''' </summary>
    Public Property SalaryAccKey As String
        Get
            If mSalaryAccKey = Nothing Then
                mSalaryAccKey = CommonDAL.GetEntityAccKey(EntityType, EntityID, "ExpSalary")
            End If
            Return mSalaryAccKey
        End Get
        Set(ByVal value As String)
            mSalaryAccKey = value
        End Set
    End Property
    Private mSalaryAccKeys As List(Of String)
    ''' <summary>
    ''' Unlike the string keys, the lists are cached as soon as the helper returns a non-Nothing
    ''' list, even an empty one.
    ''' </summary>
    Public Property SalaryAccKeys As List(Of String)
        Get
            If mSalaryAccKeys Is Nothing Then
                mSalaryAccKeys = EntityAccountsHelper.GetEntityAccKeys2(EntityType, EntityID, "ExpSalary")
            End If
            Return mSalaryAccKeys
        End Get
        Set(ByVal value As List(Of String))
            mSalaryAccKeys = value
        End Set
    End Property
    Private mDistribAccKeys As List(Of String)
    Public Property DistribAccKeys As List(Of String)
        Get
            If mDistribAccKeys Is Nothing Then
                mDistribAccKeys = EntityAccountsHelper.GetEntityAccKeys2(EntityType, EntityID, "ExpDistrib")
            End If
            Return mDistribAccKeys
        End Get
        Set(ByVal value As List(Of String))
            mDistribAccKeys = value
        End Set
    End Property
    Private mCoopAccKey As String
    Public Property CoopAccKey As String
        Get
            If mCoopAccKey = Nothing Then
                mCoopAccKey = CommonDAL.GetEntityAccKey(EntityType, EntityID, "ExpCoop")
            End If
            Return mCoopAccKey
        End Get
        Set(ByVal value As String)
            mCoopAccKey = value
        End Set
    End Property
    Private mIncomeAccKey As String
    ''' <summary>
    ''' Resolved from the Income kind when the constructor got no IncAccKey; MarginData produces no
    ''' row for a product whose income key stays empty.
    ''' </summary>
    Public Property IncomeAccKey As String
        Get
            If mIncomeAccKey = Nothing Then
                mIncomeAccKey = CommonDAL.GetEntityAccKey(EntityType, EntityID, "Income")
            End If
            Return mIncomeAccKey
        End Get
        Set(ByVal value As String)
            mIncomeAccKey = value
        End Set
    End Property
    Private mCoopDirectAccKey As String
    Public Property CoopDirectAccKey As String
        Get
            If mCoopDirectAccKey = Nothing Then
                mCoopDirectAccKey = CommonDAL.GetEntityAccKey(EntityType, EntityID, "ExpCoopDirect")
            End If
            Return mCoopDirectAccKey
        End Get
        Set(ByVal value As String)
            mCoopDirectAccKey = value
        End Set
    End Property
    Private mExpDistribAccKey As String
    Public Property ExpDistribAccKey As String
        Get
            If mExpDistribAccKey = Nothing Then
                mExpDistribAccKey = CommonDAL.GetEntityAccKey(EntityType, EntityID, "ExpDistrib")
            End If
            Return mExpDistribAccKey
        End Get
        Set(ByVal value As String)
            mExpDistribAccKey = value
        End Set
    End Property
    Private mExpMainAccKey As String
    ''' <summary>
    ''' Read only by the second credit query in the constructor.
    ''' </summary>
    Public Property ExpMainAccKey As String
        Get
            If mExpMainAccKey = Nothing Then
                mExpMainAccKey = CommonDAL.GetEntityAccKey(EntityType, EntityID, "ExpMain")
            End If
            Return mExpMainAccKey
        End Get
        Set(ByVal value As String)
            mExpMainAccKey = value
        End Set
    End Property
    ''' <summary>
    ''' Set once by the constructor from the debit query: the amount and quantity debited to the
    ''' product account in the period, which the cost properties treat as this period's production.
    ''' </summary>
    Public Property DebitQty As Double
    Public Property DebitAmt As Double
    Private mScrapReturnWeightPc As Double
    ''' <summary>
    ''' Filled once by the constructor from GetScrapReturnWeight.
    ''' </summary>
    Public Property ScrapReturnWeightPc As Double
        Get
            Return 0 + mScrapReturnWeightPc
        End Get
        Set(ByVal value As Double)
            mScrapReturnWeightPc = value
        End Set
    End Property
    Public Property ScrapReturnAmount As Double

    ''' <summary>
    ''' Component credits of this product, keyed by child entity ID without regard to case; every
    ''' *Comp property sums one figure over these values.
    ''' </summary>
    Public Property Components As New Dictionary(Of String, ChildCostInfo)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Own material, the opening balance weighted by this period's material share, and the material
    ''' inside components. Example: DebitAmt 1000, labour 200, cooperation 100, distribution 50, and
    ''' components with full cost 400 of which 300 is material, give MaterialCostMe 250 and
    ''' MaterialCostPct 0.55. An opening balance of 200 then adds 110, so MaterialCost is 250 + 110
    ''' + 300 = 660.
    ''' </summary>
    Public ReadOnly Property MaterialCost As Double
        Get
            Return MaterialCostMe + BegSaldoAmt * MaterialCostPct + MaterialCostComp
        End Get
    End Property
    Public ReadOnly Property MaterialCostCorrected As Double
        Get
            Return MaterialCost - ScrapReturnAmount
        End Get
    End Property
    ''' <summary>
    ''' Material cost per unit over produced plus opening quantity. It is 0 unless at least one
    ''' quantity is positive and their sum lies beyond ±0.001. Continuing the example with DebitQty
    ''' 10 and BegSaldoQty 2 gives 660 / 12 = 55, while quantities of 5 and -5 give 0.
    ''' </summary>
    Public ReadOnly Property MaterialCostPc As Double
        Get
            If DebitQty > 0 Or BegSaldoQty > 0 Then
                If Math.Abs(DebitQty + BegSaldoQty) > 0.001 Then Return MaterialCost / (DebitQty + BegSaldoQty)
            End If
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Average book cost per unit from the raw debit and opening amounts, with the same quantity
    ''' guard as MaterialCostPc; e.g. (1000 + 200) / 12 = 100.
    ''' </summary>
    Public ReadOnly Property UnitCost As Double
        Get
            If DebitQty > 0 Or BegSaldoQty > 0 Then
                If Math.Abs(DebitQty + BegSaldoQty) > 0.001 Then
                    Return (DebitAmt + BegSaldoAmt) / (DebitQty + BegSaldoQty)
                End If
            End If
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Same as MaterialCostPc, but after ScrapReturnAmount is subtracted from the material cost.
    ''' </summary>
    Public ReadOnly Property MaterialCostPcCorrected As Double
        Get
            If DebitQty > 0 Or BegSaldoQty > 0 Then
                If Math.Abs(DebitQty + BegSaldoQty) > 0.001 Then Return MaterialCostCorrected / (DebitQty + BegSaldoQty)
            End If
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Own material plus labour, cooperation, distribution and component full cost. MaterialCostMe
    ''' is DebitAmt minus exactly these other terms, so this sum works out to DebitAmt, and the *Pct
    ''' shares below are fractions of the debited amount.
    ''' </summary>
    Private ReadOnly Property FullCostMe As Double
        Get
            Return MaterialCostMe + LaborCostMe + CoopCostMe + DistribCostMe + FullCostComp
        End Get
    End Property
    ''' <summary>
    ''' Material share of this period's production. Without a positive debit quantity and amount it
    ''' returns 1, so an opening balance without new production counts as all material, while the
    ''' labour, cooperation and distribution shares return 0 in that case.
    ''' </summary>
    Public ReadOnly Property MaterialCostPct As Double
        Get
            If DebitQty > 0 AndAlso DebitAmt > 0 Then
                Return (MaterialCostMe + MaterialCostComp) / FullCostMe
            Else
                Return 1
            End If
        End Get
    End Property
    ''' <summary>
    ''' Own material is the residual of the debit after removing component full cost and the
    ''' directly credited labour, cooperation and distribution; in the running example 1000 - 400 -
    ''' 200 - 100 - 50 = 250.
    ''' </summary>
    Public ReadOnly Property MaterialCostMe As Double
        Get
            Return DebitAmt - FullCostComp - LaborCostMe - CoopCostMe - DistribCostMe
        End Get
    End Property
    ''' <summary>
    ''' Sums the MaterialCost of each ChildCostInfo; 0 with no components.
    ''' </summary>
    Public ReadOnly Property MaterialCostComp As Double
        Get
            Dim cost As Double
            If Components.Count > 0 Then
                For Each ch2 As ChildCostInfo In Components.Values
                    cost += ch2.MaterialCost
                Next
            End If
            Return cost
        End Get
    End Property
    ''' <summary>
    ''' Sums the FullCost of each ChildCostInfo; MaterialCostMe removes this total from the debit.
    ''' </summary>
    Public ReadOnly Property FullCostComp As Double
        Get
            Dim cost As Double
            If Components.Count > 0 Then
                For Each ch2 As ChildCostInfo In Components.Values
                    cost += ch2.FullCost
                Next
            End If
            Return cost
        End Get
    End Property
    ''' <summary>
    ''' Own labour, the opening balance times this period's labour share, and the labour inside
    ''' components, built the same way as MaterialCost.
    ''' </summary>
    Public ReadOnly Property LaborCost As Double
        Get
            Return LaborCostMe + BegSaldoAmt * LaborCostPct + LaborCostComp
        End Get
    End Property
    ''' <summary>
    ''' Labour per unit with the same quantity guard as MaterialCostPc.
    ''' </summary>
    Public ReadOnly Property LaborCostPc As Double
        Get
            If DebitQty > 0 Or BegSaldoQty > 0 Then
                If Math.Abs(DebitQty + BegSaldoQty) > 0.001 Then Return LaborCost / (DebitQty + BegSaldoQty)
            End If
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Accumulated by the constructor from credits to SalaryAccKey or to any key in SalaryAccKeys.
    ''' </summary>
    Public Property LaborCostMe As Double
    Public ReadOnly Property LaborCostComp As Double
        Get
            Dim cost As Double
            If Components.Count > 0 Then
                For Each ch2 As ChildCostInfo In Components.Values
                    cost += ch2.LaborCost
                Next
            End If
            Return cost
        End Get
    End Property
    ''' <summary>
    ''' Labour share, own plus components, of the debited amount; 0 without a positive debit
    ''' quantity and amount.
    ''' </summary>
    Public ReadOnly Property LaborCostPct As Double
        Get
            If DebitQty > 0 AndAlso DebitAmt > 0 Then
                Return (LaborCostMe + LaborCostComp) / FullCostMe
            Else
                Return 0
            End If
        End Get
    End Property
    Public Property CoopCostMe As Double
    ''' <summary>
    ''' Cooperation cost counts CoopCostDirect and component cooperation, plus the opening balance
    ''' weighted by CoopCostPct, which also includes both kinds of own cooperation.
    ''' </summary>
    Public ReadOnly Property CoopCost As Double
        Get
            Return CoopCostMe + CoopCostDirect + BegSaldoAmt * CoopCostPct + CoopCostComp
        End Get
    End Property
    Public ReadOnly Property CoopCostPc As Double
        Get
            If DebitQty > 0 Or BegSaldoQty > 0 Then
                If Math.Abs(DebitQty + BegSaldoQty) > 0.001 Then Return CoopCost / (DebitQty + BegSaldoQty)
            End If
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Credits to CoopDirectAccKey collected by the constructor; it appears in the cooperation
    ''' totals and shares but is not among the terms MaterialCostMe subtracts.
    ''' </summary>
    Protected Property CoopCostDirect As Double
    Public ReadOnly Property CoopCostComp As Double
        Get
            Dim cost As Double
            If Components.Count > 0 Then
                For Each ch2 As ChildCostInfo In Components.Values
                    cost += ch2.CoopCost
                Next
            End If
            Return cost
        End Get
    End Property
    ''' <summary>
    ''' Share of direct and regular cooperation plus component cooperation in the debited amount; 0
    ''' without positive debits.
    ''' </summary>
    Public ReadOnly Property CoopCostPct As Double
        Get
            If DebitQty > 0 AndAlso DebitAmt > 0 Then
                Return (CoopCostMe + CoopCostDirect + CoopCostComp) / FullCostMe
            Else
                Return 0
            End If
        End Get
    End Property
    Public Property DistribCostMe As Double
    ''' <summary>
    ''' Distribution cost, built like MaterialCost from own credits, the opening-balance share and
    ''' component distribution.
    ''' </summary>
    Public ReadOnly Property DistribCost As Double
        Get
            Return DistribCostMe + BegSaldoAmt * DistribCostPct + DistribCostComp
        End Get
    End Property
    Public ReadOnly Property DistribCostComp As Double
        Get
            Dim cost As Double
            If Components.Count > 0 Then
                For Each ch2 As ChildCostInfo In Components.Values
                    cost += ch2.DistribCost
                Next
            End If
            Return cost
        End Get
    End Property
    ''' <summary>
    ''' Distribution per unit with the same quantity guard; the reports multiply it by sold quantity
    ''' and then by the DistribCostInfo shares to fill the Cost23011, Cost23013, Cost23015 and
    ''' Cost23020 columns.
    ''' </summary>
    Public ReadOnly Property DistribCostPc As Double
        Get
            If DebitQty > 0 Or BegSaldoQty > 0 Then
                If Math.Abs(DebitQty + BegSaldoQty) > 0.001 Then Return DistribCost / (DebitQty + BegSaldoQty)
            End If
            Return 0
        End Get
    End Property
    Public ReadOnly Property DistribCostPct As Double
        Get
            If DebitQty > 0 AndAlso DebitAmt > 0 Then
                Return (DistribCostMe + DistribCostComp) / FullCostMe
            Else
                Return 0
            End If
        End Get
    End Property
    Public Property Cost23010 As Double
    Public Property Cost23011 As Double
    Public Property Cost23012 As Double
    Public Property Cost23013 As Double
    Public Property Inc23014 As Double
    Public Property Cost23015 As Double
    ''' <summary>
    ''' Sales amount as a fraction of TotalSalesAmt, e.g. 250 of 1000 gives 0.25; 0 when the total
    ''' is not above 0.001.
    ''' </summary>
    Public ReadOnly Property RelativeWeight As Double
        Get
            Return If(TotalSalesAmt > 0.001, SalesAmt / TotalSalesAmt, 0)
        End Get
    End Property
    ''' <summary>
    ''' Builds the margin report from lines of non-rejected P invoices rather than from ledger
    ''' postings, with one source row per class, entity, entity type, income key, account key and
    ''' IsLion flag. For each row it takes sales from the invoices and unit costs from a cached
    ''' ProductCostInfo. A second pass then apportions returned-scrap amounts to the rows and
    ''' recomputes incomes and per-unit price figures.
    ''' </summary>
    Public Shared Function MarginDataIntProt(ByVal StartDate As DateTime, ByVal EndDate As DateTime, ByVal AccKey As String, ByVal EntityID As String,
    ByVal ProjectType As String, ByVal excludeGoods As String, ByVal componentFolderID As Integer) As DataTable
        Dim dataTbl As New DataTable()
        Dim str As String
        Dim dtH As New DataTable()
        Dim prods As New Dictionary(Of String, ProductCostInfo)(StringComparer.OrdinalIgnoreCase)
        Dim prod As ProductCostInfo
        Dim rw As DataRow
        Dim i, crQty As Double
        Dim companyID As Integer = 1
        ' EntityID and AccKey are normalised to "", and a missing ProjectType becomes "a", which
        ' matches neither project filter below, so all projects are included.
        If EntityID = Nothing Then EntityID = ""
        If AccKey = Nothing Then AccKey = ""
        If String.IsNullOrEmpty(ProjectType) Then ProjectType = "a"

        ' Clears the shared recursion stack so that no key left on it can make the constructors
        ' skip components.
        DeadLockStack.Clear()
        dataTbl.Columns.Add("AccKey", GetType(String))
        dataTbl.Columns.Add("IncomeAccKey", GetType(String))
        dataTbl.Columns.Add("ClassID", GetType(String))
        dataTbl.Columns.Add("EntityID", GetType(String))
        dataTbl.Columns.Add("EntityDesc", GetType(String))
        dataTbl.Columns.Add("CustomerType2", GetType(String))
        dataTbl.Columns.Add("Sales", GetType(Double))
        dataTbl.Columns.Add("SalesQty", GetType(Double))
        dataTbl.Columns.Add("SalesUnitPrice", GetType(Double))
        dataTbl.Columns.Add("DirectMatl", GetType(Double))
        dataTbl.Columns.Add("DirectLabor", GetType(Double))
        dataTbl.Columns.Add("CoopCost", GetType(Double))
        dataTbl.Columns.Add("DistribCost", GetType(Double))
        dataTbl.Columns.Add("Cost23011", GetType(Double))
        dataTbl.Columns.Add("Cost23013", GetType(Double))
        dataTbl.Columns.Add("Inc23014", GetType(Double))
        dataTbl.Columns.Add("Cost23015", GetType(Double))
        dataTbl.Columns.Add("Cost23020", GetType(Double))
        dataTbl.Columns.Add("AmountMfg", GetType(Double))
        dataTbl.Columns.Add("QtyMfg", GetType(Double))
        dataTbl.Columns.Add("CoIncome", GetType(Double))
        dataTbl.Columns.Add("GrIncome", GetType(Double))
        dataTbl.Columns.Add("DirectMatlPct", GetType(Double))
        dataTbl.Columns.Add("DirectLaborPct", GetType(Double))
        dataTbl.Columns.Add("Cost23011Pct", GetType(Double))
        dataTbl.Columns.Add("Cost23013Pct", GetType(Double))
        dataTbl.Columns.Add("Inc23014Pct", GetType(Double))
        dataTbl.Columns.Add("Cost23015Pct", GetType(Double))
        dataTbl.Columns.Add("Cost23020Pct", GetType(Double))
        dataTbl.Columns.Add("CoIncomePct", GetType(Double))
        dataTbl.Columns.Add("GrIncomePct", GetType(Double))
        dataTbl.Columns.Add("IsLion", GetType(Boolean))
        dataTbl.Columns.Add("ScrapReturnAmt", GetType(Double))
        dataTbl.Columns.Add("ScrapReturnWeightPc", GetType(Double))
        dataTbl.Columns.Add("PriceListUnitPrice", GetType(Double))
        dataTbl.Columns.Add("UnitPriceDiff", GetType(Double))
        dataTbl.Columns.Add("DL", GetType(Double))
        dataTbl.Columns.Add("DM", GetType(Double))
        dataTbl.Columns.Add("VPC", GetType(Double))
        dataTbl.Columns.Add("DirectMatlOrig", GetType(Double))
        dataTbl.Columns.Add("DirectMatlPctOrig", GetType(Double))
        dataTbl.Columns.Add("HasMfg", GetType(Integer))
        dataTbl.Columns.Add("StartDate", GetType(DateTime))
        dataTbl.Columns.Add("EndDate", GetType(DateTime))
        dataTbl.Columns.Add("PartnerName", GetType(String))
        dataTbl.Columns.Add("ProductGroupID", GetType(Integer))
        dataTbl.Columns.Add("ProductGroup", GetType(String))

        Dim n As Integer

        ' Progress starts with total 1 and n still 0; the loop below reports against the row
        ' count.
        TelrariaCommon.ShowProgress("Обработка на данните. Моля изчакайте...", 1, n)

        Dim prms As New ArrayList
        ' The query's first three parameters are fixed (@PARAM0 start, @PARAM1 end, @PARAM2
        ' account prefix). prmCount therefore starts at 2, and each optional filter increments it
        ' before adding its value, keeping the @PARAMn index equal to the value's position in
        ' prms. With entity "AB" and folder 7, @PARAM3 is "AB%" and @PARAM4 is 7.
        Dim prmCount As Integer = 2
        Dim filter As String = ""

        Dim prmsAcc As New ArrayList
        Dim prmCountAcc As Integer = 2
        Dim filterAcc As String = ""
        ' The inner query keeps distinct lines of non-rejected P invoices in the period whose
        ' component account matches the prefix, and ClassID falls back to the component's own ID.
        ' The outer levels group and sum quantity and amount, add description and product group,
        ' and the inner JOIN to ProductGroup drops entities without a matching group.
        str = "SELECT v3.*,pg.Name AS ProductGroup 
        FROM (SELECT vv.*,exact.GetEntityDescription(vv.EntityType,vv.EntityID) as EntityDesc,
        exact.fGetProductGroup(vv.EntityID) as ProductGroupID
        FROM (SELECT v.ClassID2 AS ClassID,v.EntityID,v.EntityType,v.ProdAccKey AS IncomeAccKey,
        v.EntityAccKey as AccountKey,v.IsLion,sum(v.Qty) as crQty,
        sum(v.AmountBGN) as crAmt
        FROM  
        (SELECT DISTINCT di.*,c.EntityAccKey,c.IsLion,
        isnull(c.ClassID,c.ID) AS ClassID2
        FROM exact.InvoiceDetail di JOIN exact.InvoiceMaster m ON di.InvoiceID=m.InvoiceID
        JOIN Component c ON c.ID=di.EntityID
        JOIN Partners p ON m.PartnersID=p.PartnersID  
        WHERE m.InvoiceDate BETWEEN @PARAM0 and @PARAM1 and isnull(m.Rejected,0)=0 and 
        m.InvoiceType='P' AND c.EntityAccKey LIKE @PARAM2"

        ' excludeGoods "1" drops components whose account starts with 304; other values add no
        ' condition here.
        If excludeGoods = "1" Then
            str &= " and c.EntityAccKey not like '304%'"
        End If

        ' AccKey was turned into "" above, and "" = Nothing is true in VB, so an unspecified
        ' prefix becomes 30 and the LIKE matches keys starting with 30.
        If AccKey = Nothing Then AccKey = "30"
        prms.Add(StartDate)
        prms.Add(EndDate)
        prms.Add(AccKey.Trim + "%")
        prmsAcc.Add(StartDate)
        prmsAcc.Add(EndDate)
        prmsAcc.Add(StartDate.Year)
        If EntityID <> Nothing Then
            prmCount += 1
            prms.Add(EntityID.Trim + "%")
            filter += " and di.EntityID like @PARAM" + prmCount.ToString
        End If
        If componentFolderID > 0 Then
            prmCount += 1
            prms.Add(componentFolderID)
            filter += String.Format(" and exact.ContainedInFolder(@PARAM{0}, c.ID)=1", prmCount)
        End If

        If ProjectType = "m" Then
            filter += " and isnull(c.IsLion,0)=0"
        ElseIf ProjectType = "l" Then
            filter += " and isnull(c.IsLion,0)=1"
        End If
        ' Closes the subqueries after the filters; OPTION (RECOMPILE) makes SQL Server plan the
        ' query for each run's actual parameter values.
        str += filter + ") v GROUP BY v.ClassID2,v.EntityID,v.EntityType,v.ProdAccKey,v.EntityAccKey,v.IsLion
        ) vv) v3 
        JOIN ProductGroup pg on v3.ProductGroupID=pg.ID 
        ORDER BY ProductGroup
        OPTION (RECOMPILE)"

        dtH = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(str, False, prms.ToArray)

        Dim dtDistr2 As DataTable
        ' One DistribCostInfo per distribution account key, created with the first product that
        ' has that key and reused by later rows.
        Dim accDistr As New Dictionary(Of String, DistribCostInfo)

        str = "select sum(di.AmountBGN)  
            from exact.InvoiceDetail di join exact.InvoiceMaster m on di.InvoiceID=m.InvoiceID
            where m.InvoiceType='P' AND m.InvoiceDate BETWEEN @PARAM0 and @PARAM1 and isnull(m.Rejected,0)=0"

        Dim incVPot23014 As Double = CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(str, prmsAcc.ToArray))
        str = "select v.IsLion, sum(exact.fComponentScrapWeight(v.EntityID)*v.CreditQty) as ScrapQty
            from (select di.EntityID,
            SUM(CASE WHEN m.InvoiceType='I' THEN di.Qty ELSE exact.fInvDetlCDMemoCorrQty(di.InvoiceDetailID) END) AS CreditQty, 
            isnull(c.IsLion,0) as IsLion
            from exact.InvoiceDetail di join exact.InvoiceMaster m on di.InvoiceID=m.InvoiceID
            join Component c on c.ID=di.EntityID
            where m.InvoiceType IN ('I','C','D') AND m.InvoiceDate BETWEEN @PARAM0 and @PARAM1 and isnull(m.Rejected,0)=0
             and c.EntityAccKey like '30%' "

        str += "group by di.EntityID,c.IsLion) v group by v.IsLion"

        Dim ScrapQtyGr As Double
        Dim ScrapQtyLion As Double
        Dim dtScrap As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(str, False, prmsAcc.ToArray)
        Dim drs As DataRow()
        ' A missing group leaves its total at 0, which turns off the scrap allocation for that
        ' group below.
        If dtScrap.Rows.Count > 0 Then
            drs = dtScrap.Select("IsLion=0", "")
            If drs.Length > 0 Then
                ScrapQtyGr = drs(0)!ScrapQty
            Else
                ScrapQtyGr = 0
            End If
            drs = dtScrap.Select("IsLion=1", "")
            If drs.Length > 0 Then
                ScrapQtyLion = drs(0)!ScrapQty
            Else
                ScrapQtyLion = 0
            End If
        End If
        Dim sumMatlLion As Double
        Dim sumScrapQtyLion As Double
        Dim sumMatlGr As Double
        Dim sumScrapQtyGr As Double
        Dim cdKey As String = String.Empty
        Dim mfg7096_010002_01 As Double
        Dim sumScrapReturnOriginal As Double

        ' Main pass: one output row per source row with non-zero sales.
        For Each dr As DataRow In dtH.Rows
            n += 1
            TelrariaCommon.ShowProgress("Обработка на данните. Моля изчакайте...", dtH.Rows.Count, n)
            i = 0
            crQty = 0
            ' The cache key joins entity, account and income key. These three-part keys share the
            ' prods dictionary with the two-part keys the constructor uses for components, and an
            ' instance built here is reused when a later row has the same three parts.
            cdKey = CommonRes.GetStr(dr!EntityID) & CommonRes.GetStr(dr!AccountKey) & CommonRes.GetStr(dr!IncomeAccKey)
            If prods.ContainsKey(cdKey) Then
                prod = prods(cdKey)
            Else
                ' Built with the row's account and income keys; construction also recursively
                ' costs the product's components into prods.
                prod = New ProductCostInfo(CommonRes.GetStr(dr!EntityID), CommonRes.GetStr(dr!EntityType),
                                           CommonRes.GetStr(dr!AccountKey), StartDate, EndDate, prods, CommonRes.GetStr(dr!IncomeAccKey))
                If prod.ExpDistribAccKey <> Nothing AndAlso Not accDistr.ContainsKey(prod.ExpDistribAccKey) Then _
                    accDistr.Add(prod.ExpDistribAccKey, New DistribCostInfo(prod.ExpDistribAccKey, StartDate, EndDate))
                prods.Add(cdKey, prod)
            End If
            prod.EntityDesc = CommonRes.GetStr(dr!EntityDesc)
            prod.SalesAmt = CommonRes.GetDbl(dr!crAmt)
            prod.SalesQty = CommonRes.GetDbl(dr!crQty)

            ' Rows with zero sales are skipped, which also keeps every percentage below from
            ' dividing by zero.
            If prod.SalesAmt = 0 Then Continue For

            rw = dataTbl.NewRow
            rw!AccKey = prod.ProductAccKey
            rw!IncomeAccKey = prod.IncomeAccKey
            rw!EntityID = prod.EntityID
            rw!EntityDesc = prod.EntityDesc
            rw!Sales = prod.SalesAmt
            rw!SalesQty = prod.SalesQty
            rw!SalesUnitPrice = prod.SalesUnitPrice
            ' Cooperation per unit times sold quantity; DirectMatl then adds this to material per
            ' unit times quantity, so DirectMatl already includes CoopCost. E.g. MaterialCostPc
            ' 55, CoopCostPc 12 and 10 sold give CoopCost 120 and DirectMatl 670.
            rw!CoopCost = prod.CoopCostPc * prod.SalesQty
            rw!DirectMatl = prod.MaterialCostPc * prod.SalesQty + CommonRes.GetDbl(rw!CoopCost)
            ' Keeps direct material as it was before the scrap deduction in the second pass.
            rw!DirectMatlOrig = rw!DirectMatl
            ' IsLion is set only when true, so other rows hold DBNull in that column; the scrap
            ' weight per unit is stored on both kinds of row for the allocation.
            If CommonRes.GetBool(dr!IsLion) Then
                rw!IsLion = True
                sumMatlLion += rw!DirectMatl
                sumScrapQtyLion += prod.ScrapReturnWeightPc * prod.SalesQty
                rw!ScrapReturnWeightPc = prod.ScrapReturnWeightPc
            Else
                sumMatlGr += rw!DirectMatl
                sumScrapQtyGr += prod.ScrapReturnWeightPc * prod.SalesQty
                rw!ScrapReturnWeightPc = prod.ScrapReturnWeightPc
            End If
            rw!DirectLabor = prod.LaborCostPc * prod.SalesQty
            rw!DistribCost = prod.DistribCostPc * prod.SalesQty
            If prod.ExpDistribAccKey <> Nothing Then
                ' The distribution cost of the sold quantity is split by the shares of the
                ' product's DistribCostInfo and rounded to 2 places; without a distribution key
                ' these columns are 0.
                rw!Cost23011 = ExternalFunc.afRound(prod.DistribCostPc * prod.SalesQty * accDistr(prod.ExpDistribAccKey).Cost23011Pct, 2)
                rw!Cost23015 = ExternalFunc.afRound(prod.DistribCostPc * prod.SalesQty * accDistr(prod.ExpDistribAccKey).Cost23015Pct, 2)
                rw!Cost23020 = ExternalFunc.afRound(prod.DistribCostPc * prod.SalesQty * accDistr(prod.ExpDistribAccKey).Cost23020Pct, 2)
            Else
                rw!Cost23011 = 0
                rw!Cost23015 = 0
                rw!Cost23020 = 0
            End If
            rw!AmountMfg = prod.DebitAmt
            rw!QtyMfg = prod.DebitQty
            ' HasMfg is 1 when the produced quantity, converted by CommonRes.GetInt, is positive.
            If CommonRes.GetInt(rw!QtyMfg) > 0 Then
                rw!HasMfg = 1
            Else
                rw!HasMfg = 0
            End If
            ' Pre-scrap incomes: CoIncome is sales less direct material, labour, Cost23011 and
            ' Cost23015, and GrIncome further deducts Cost23020; the second pass recomputes both.
            rw!CoIncome = rw!Sales - rw!DirectMatl - rw!DirectLabor - rw!Cost23011 - rw!Cost23015
            rw!GrIncome = rw!CoIncome - rw!Cost23020
            ' Late-bound division of row values; Sales is non-zero here because of the skip above.
            rw!DirectLaborPct = rw!DirectLabor / rw!Sales
            rw!DirectMatlPct = rw!DirectMatl / rw!Sales
            rw!DirectMatlPctOrig = rw!DirectMatlPct
            rw!Cost23011Pct = rw!Cost23011 / rw!Sales
            rw!Cost23015Pct = rw!Cost23015 / rw!Sales
            rw!Cost23020Pct = rw!Cost23020 / rw!Sales
            rw!CoIncomePct = rw!CoIncome / rw!Sales
            rw!GrIncomePct = rw!GrIncome / rw!Sales
            rw!StartDate = StartDate
            rw!EndDate = EndDate
            rw!ClassID = dr!ClassID
            rw!ProductGroupID = dr!ProductGroupID
            rw!ProductGroup = dr!ProductGroup
            dataTbl.Rows.Add(rw)
        Next
        ' Credit turnovers of three fixed accounts for the period: the first is later apportioned
        ' to IsLion rows, and the other two are summed, with i reused as the out value, for the
        ' remaining rows.
        AccountDAL.AccountOborot("7096-010002/01", StartDate, EndDate, mfg7096_010002_01, crQty, companyID, AccountHelper.CreditStr, Nothing)
        AccountDAL.AccountOborot("7090-010001/16", StartDate, EndDate, i, crQty, companyID, AccountHelper.CreditStr, Nothing)
        sumScrapReturnOriginal += i
        AccountDAL.AccountOborot("7090-010002/16", StartDate, EndDate, i, crQty, companyID, AccountHelper.CreditStr, Nothing)
        sumScrapReturnOriginal += i
        ' Second pass: each row gets a share of its group's returned-scrap amount in proportion to
        ' its scrap weight sold, ScrapReturnWeightPc × SalesQty, over the group total from the
        ' scrap query, and that share is deducted from DirectMatl. Example: with a group total of
        ' 500, a row with 0.2 per unit and 1000 units has 200, i.e. 40 %, so an amount of 1500
        ' deducts 600.
        For Each dr As DataRow In dataTbl.Rows
            If CommonRes.GetBool(dr!IsLion) And ScrapQtyLion > 0 Then
                ' The column was created as ScrapReturnWeightPc; DataTable column lookup falls
                ' back to a case-insensitive match, so this spelling finds it.
                dr!ScrapReturnAmt = mfg7096_010002_01 * (CommonRes.GetDbl(dr!ScrapReturnWeightPC) * CommonRes.GetDbl(dr!SalesQty) / ScrapQtyLion)
                dr!DirectMatl = CommonRes.GetDbl(dr!DirectMatl) - CommonRes.GetDbl(dr!ScrapReturnAmt)
            ElseIf Not CommonRes.GetBool(dr!IsLion) And ScrapQtyGr > 0 Then
                dr!ScrapReturnAmt = sumScrapReturnOriginal * (CommonRes.GetDbl(dr!ScrapReturnWeightPC) * CommonRes.GetDbl(dr!SalesQty) / ScrapQtyGr)
                dr!DirectMatl = CommonRes.GetDbl(dr!DirectMatl) - CommonRes.GetDbl(dr!ScrapReturnAmt)
            End If
            ' Percentages and incomes are recomputed from the reduced DirectMatl with the same
            ' formulas as in the first pass.
            dr!DirectMatlPct = dr!DirectMatl / dr!Sales
            dr!CoIncome = dr!Sales - dr!DirectMatl - dr!DirectLabor - dr!Cost23011 - dr!Cost23015
            dr!GrIncome = dr!CoIncome - dr!Cost23020
            dr!CoIncomePct = dr!CoIncome / dr!Sales
            dr!GrIncomePct = dr!GrIncome / dr!Sales
            ' Per-unit figures are filled only for rows with a positive quantity; other rows leave
            ' them DBNull.
            If CommonRes.GetDbl(dr!SalesQty) > 0.0001 Then
                dr!DM = CommonRes.GetDbl(dr!DirectMatl) / CommonRes.GetDbl(dr!SalesQty)
                dr!DL = CommonRes.GetDbl(dr!DirectLabor) / CommonRes.GetDbl(dr!SalesQty)
                dr!VPC = CommonRes.GetDbl(dr!Cost23011) / CommonRes.GetDbl(dr!SalesQty)
                ' Material, labour and Cost23011 per unit, marked up by 1.35, compared with the
                ' actual unit price. E.g. 600 + 200 + 100 over 10 units gives 121.5, and a selling
                ' price of 150 makes UnitPriceDiff 28.5.
                dr!PriceListUnitPrice = (CommonRes.GetDbl(dr!DirectMatl) + CommonRes.GetDbl(dr!DirectLabor) + CommonRes.GetDbl(dr!Cost23011)) * 1.35 / CommonRes.GetDbl(dr!SalesQty)
                dr!UnitPriceDiff = CommonRes.GetDbl(dr!SalesUnitPrice) - CommonRes.GetDbl(dr!PriceListUnitPrice)
            End If
        Next
        Return dataTbl
    End Function


    Public Shared Function MarginData2(ByVal StartDate As DateTime, ByVal EndDate As DateTime, ByVal AccKey As String, ByVal EntityID As String,
    ByVal PartnersID As Integer, ByVal MarketType As String, ByVal ProjectType As String, ByVal excludeGoods As String,
    ByVal componentFolderID As Integer, ByVal ad_unit As String) As DataTable
        Dim dataTbl As New DataTable()
        Dim str As String
        Dim dtH As New DataTable()
        Dim prods As New Dictionary(Of String, ProductCostInfo)(StringComparer.OrdinalIgnoreCase)
        Dim prod As ProductCostInfo
        Dim rw As DataRow
        Dim i, crQty As Double
        Dim partnerAccKeys As String = ""
        Dim partnerName As String = ""
        Dim companyID As Integer = 1
        If EntityID = Nothing Then EntityID = ""
        If AccKey = Nothing Then AccKey = ""
        ' MarketType "a" and ProjectType "a" match none of the filters below and so include
        ' everything.
        If String.IsNullOrEmpty(MarketType) Then MarketType = "a"
        If String.IsNullOrEmpty(ProjectType) Then ProjectType = "a"

        DeadLockStack.Clear()
        dataTbl.Columns.Add("AccKey", GetType(String))
        dataTbl.Columns.Add("IncomeAccKey", GetType(String))
        dataTbl.Columns.Add("ClassID", GetType(String))
        dataTbl.Columns.Add("EntityID", GetType(String))
        dataTbl.Columns.Add("EntityDesc", GetType(String))
        dataTbl.Columns.Add("CustomerType2", GetType(String))
        dataTbl.Columns.Add("Sales", GetType(Double))
        dataTbl.Columns.Add("SalesExt", GetType(Double))
        dataTbl.Columns.Add("SalesIg", GetType(Double))
        dataTbl.Columns.Add("SalesQty", GetType(Double))
        dataTbl.Columns.Add("SalesUnitPrice", GetType(Double))
        dataTbl.Columns.Add("DirectMatl", GetType(Double))
        dataTbl.Columns.Add("DirectLabor", GetType(Double))
        dataTbl.Columns.Add("CoopCost", GetType(Double))
        dataTbl.Columns.Add("DistribCost", GetType(Double))
        dataTbl.Columns.Add("Cost23011", GetType(Double))
        dataTbl.Columns.Add("Cost23013", GetType(Double))
        dataTbl.Columns.Add("Inc23014", GetType(Double))
        dataTbl.Columns.Add("Cost23015", GetType(Double))
        dataTbl.Columns.Add("Cost23020", GetType(Double))
        dataTbl.Columns.Add("AmountMfg", GetType(Double))
        dataTbl.Columns.Add("QtyMfg", GetType(Double))
        dataTbl.Columns.Add("CoIncome", GetType(Double))
        dataTbl.Columns.Add("GrIncome", GetType(Double))
        dataTbl.Columns.Add("DirectMatlPct", GetType(Double))
        dataTbl.Columns.Add("DirectLaborPct", GetType(Double))
        dataTbl.Columns.Add("Cost23011Pct", GetType(Double))
        dataTbl.Columns.Add("Cost23013Pct", GetType(Double))
        dataTbl.Columns.Add("Inc23014Pct", GetType(Double))
        dataTbl.Columns.Add("Cost23015Pct", GetType(Double))
        dataTbl.Columns.Add("Cost23020Pct", GetType(Double))
        dataTbl.Columns.Add("CoIncomePct", GetType(Double))
        dataTbl.Columns.Add("GrIncomePct", GetType(Double))
        dataTbl.Columns.Add("IsLion", GetType(Boolean))
        dataTbl.Columns.Add("ScrapReturnAmt", GetType(Double))
        dataTbl.Columns.Add("ScrapReturnWeightPc", GetType(Double))
        dataTbl.Columns.Add("PriceListUnitPrice", GetType(Double))
        dataTbl.Columns.Add("UnitPriceDiff", GetType(Double))
        dataTbl.Columns.Add("DL", GetType(Double))
        dataTbl.Columns.Add("DM", GetType(Double))
        dataTbl.Columns.Add("VPC", GetType(Double))
        dataTbl.Columns.Add("StartDate", GetType(DateTime))
        dataTbl.Columns.Add("EndDate", GetType(DateTime))
        dataTbl.Columns.Add("PartnerName", GetType(String))
        dataTbl.Columns.Add("ProductGroupID", GetType(Integer))
        dataTbl.Columns.Add("ProductGroup", GetType(String))

        Dim n As Integer

        TelrariaCommon.ShowProgress("Обработка на данните. Моля изчакайте...", 1, n)

        ' For a partner, first collects the distinct 411 account keys of its invoice postings in
        ' the period. FOR XML PATH('') concatenates them as ",k1,k2", and Substring(1) drops the
        ' leading comma; with no such postings the empty table is returned at once.
        If PartnersID > 0 Then
            str = "select ','+v.AccountKey as [text()] from (select DISTINCT d.AccountKey
                from exact.GLJournalHeader h,exact.GLJournalDetail d,exact.InvoiceMaster i
                where h.ID=d.GLJournalHeaderID and i.InvoiceID=h.ReferenceID and h.JournalCode in ('Invoice','DCMemo')
                and h.Date BETWEEN @PARAM0 and @PARAM1 and d.AccountKey LIKE '411%'
                and i.PartnersID=@PARAM2) v for xml path('')"
            partnerAccKeys = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(str, StartDate, EndDate, PartnersID))
            If partnerAccKeys = Nothing Then Return dataTbl
            partnerAccKeys = partnerAccKeys.Substring(1)
            ' partnerName is handed to ExternalFunc.afFileLookUp with the Partners table and
            ' PartnersID, and later written to every output row.
            ExternalFunc.afFileLookUp("Partners", partnerName, "PartnerName", "PartnersID", PartnersID)
        End If

        Dim prms As New ArrayList
        Dim prmCount As Integer = 2
        Dim filter As String = ""

        Dim prmsAcc As New ArrayList
        Dim prmCountAcc As Integer = 2
        Dim filterAcc As String = ""
        str = "select v3.*,pg.Name as ProductGroup from (select vv.*,exact.GetEntityDescription(vv.EntityType,vv.EntityID) as EntityDesc,exact.fGetProductGroup(vv.EntityID) as ProductGroupID
            from (select v.ClassID,v.EntityID,v.EntityType,v.AccountKey as IncomeAccKey,v.EntityAccKey as AccountKey,v.IsLion,sum(v.CreditQty) as crQty,
            sum(v.CreditAmount) as crAmt,sum(v.crAmtIg) as crAmtIg,v.CustomerType2
            from  (select distinct d.*,di.EntityType,c.EntityAccKey,c.IsLion,"

        str += "case when p.CustomerType='I' then d.CreditAmount else null end as crAmtIg,isnull(c.ClassID,c.ID) as ClassID, case when isnull(p.ExternalID,'')='' then 'E' else 'I' END as CustomerType2"
        ' Ledger lines are joined on both header and entity, so each invoice line pairs with the
        ' postings for the same entity; DISTINCT d.* keeps each posting once even when an invoice
        ' has several lines for that entity.
        str &= " from exact.InvoiceDetail di join exact.InvoiceMaster m on di.InvoiceID=m.InvoiceID
            join exact.GLJournalHeader h on h.ReferenceID=m.InvoiceID 
            join exact.GLJournalDetail d on d.GLJournalHeaderID=h.ID and d.EntityID=di.EntityID
            join Component c on c.ID=di.EntityID
            join Partners p on m.PartnersID=p.PartnersID  
            where h.Date BETWEEN @PARAM0 and @PARAM1 and isnull(m.Rejected,0)=0 and 
            h.JournalCode in ('Invoice','DCMemo') and isnull(h.Rejected,0)=0 and
            c.EntityAccKey like @PARAM2"
        ' excludeGoods "1" drops accounts starting with 304, and "2" keeps only those.
        If excludeGoods = "1" Then
            str &= " and c.EntityAccKey not like '304%'"
        ElseIf excludeGoods = "2" Then
            str &= " and c.EntityAccKey like '304%'"
        End If
        If AccKey = Nothing Then AccKey = "30"
        prms.Add(StartDate)
        prms.Add(EndDate)
        prms.Add(AccKey.Trim + "%")
        prmsAcc.Add(StartDate)
        prmsAcc.Add(EndDate)
        prmsAcc.Add(StartDate.Year)
        If EntityID <> Nothing Then
            prmCount += 1
            prms.Add(EntityID.Trim + "%")
            filter += " and di.EntityID like @PARAM" + prmCount.ToString
        End If
        If componentFolderID > 0 Then
            prmCount += 1
            prms.Add(componentFolderID)
            filter += String.Format(" and exact.ContainedInFolder(@PARAM{0}, c.ID)=1", prmCount)
        End If
        ' The partner filter goes into the main query and, with its own parameter index after
        ' dates and year, into the income totals below, so Inc23014 is apportioned within that
        ' partner's postings.
        If PartnersID <> 0 Then
            prmCount += 1
            prms.Add(PartnersID)
            filter += " and m.PartnersID=@PARAM" + prmCount.ToString
            prmCountAcc += 1
            prmsAcc.Add(PartnersID)
            filterAcc += " and m.PartnersID=@PARAM" + prmCountAcc.ToString
        End If
        ' Rows pass only when exact.fCheckAdUnit returns 1 for the given value and the line's
        ' invoice, customer type, entity and account.
        If Not String.IsNullOrEmpty(ad_unit) Then
            prmCount += 1
            prms.Add(ad_unit)
            filter += String.Format(" and exact.fCheckAdUnit(@PARAM{0}, m.InvoiceID, p.CustomerType, d.EntityID, c.EntityAccKey)=1", prmCount)
        End If
        ' MarketType d limits the rows to invoices in BGN, and e to invoices in EUR.
        If MarketType = "d" Then
            filter += " and m.CurrencyID='BGN'"
        ElseIf MarketType = "e" Then
            filter += " and m.CurrencyID='EUR'"
        End If
        If ProjectType = "m" Then
            filter += " and isnull(c.IsLion,0)=0"
        ElseIf ProjectType = "l" Then
            filter += " and isnull(c.IsLion,0)=1"
        End If
        str += filter + ") v group by v.ClassID,v.EntityID,v.EntityType,v.AccountKey,v.EntityAccKey,v.IsLion,v.CustomerType2) vv) v3 
        join ProductGroup pg on v3.ProductGroupID=pg.ID order by ProductGroup"
        str += vbCrLf + "OPTION (RECOMPILE)"
        dtH = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(str, False, prms.ToArray)

        Dim dtDistr2 As DataTable
        Dim accDistr As New Dictionary(Of String, DistribCostInfo)

        ' Total credit of invoice postings in the period on accounts whose AccountMaster entry for
        ' StartDate's year has a Property1 other than 23014; with the partner filter appended, it
        ' is that partner's total.
        str = "select sum(v.CreditAmount) from (select distinct d.* 
            from exact.InvoiceDetail di join exact.InvoiceMaster m on di.InvoiceID=m.InvoiceID
            join exact.GLJournalHeader h on h.ReferenceID=m.InvoiceID 
            and h.JournalCode in ('Invoice','DCMemo') and isnull(h.Rejected,0)=0 
            join exact.GLJournalDetail d on d.GLJournalHeaderID=h.ID and d.EntityID=di.EntityID
            join AccountMaster a on d.AccountKey=a.AccountKey 
            where h.Date BETWEEN @PARAM0 and @PARAM1 and isnull(m.Rejected,0)=0
            and a.Year=@PARAM2 and isnull(a.Property1,'')<>'23014'"

        str += filterAcc 'invoice filter;
        str += ") v"
        Dim incVPot23009 As Double = CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(str, prmsAcc.ToArray))

        'Намаление на произведените от 23014
        str = "select sum(v.CreditAmount) from (select distinct d.* 
            from exact.InvoiceDetail di join exact.InvoiceMaster m on di.InvoiceID=m.InvoiceID
            join exact.GLJournalHeader h on h.ReferenceID=m.InvoiceID 
            and h.JournalCode in ('Invoice','DCMemo') and isnull(h.Rejected,0)=0 
            join exact.GLJournalDetail d on d.GLJournalHeaderID=h.ID and d.EntityID=di.EntityID
            join AccountMaster a on d.AccountKey=a.AccountKey 
            where h.Date BETWEEN @PARAM0 and @PARAM1 and isnull(m.Rejected,0)=0
            and a.Year=@PARAM2 And isnull(a.Property1,'')='23014'"

        str += filterAcc 'invoice filter;
        str += ") v"
        ' The same total, restricted to accounts flagged 23014; each row later receives SalesAmt /
        ' incVPot23009 × incVPot23014.
        Dim incVPot23014 As Double = CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(str, prmsAcc.ToArray))

        'Количество на брак, върнат от клиент
        str = "select v.IsLion, sum(exact.fComponentScrapWeight(v.EntityID)*v.CreditQty) as ScrapQty
            from (select d.EntityID,sum(d.CreditQty) as CreditQty, isnull(c.IsLion,0) as IsLion
            from exact.InvoiceDetail di join exact.InvoiceMaster m on di.InvoiceID=m.InvoiceID
            join exact.GLJournalHeader h on h.ReferenceID=m.InvoiceID 
            join exact.GLJournalDetail d on d.GLJournalHeaderID=h.ID and d.EntityID=di.EntityID
            join Component c on c.ID=di.EntityID
            where h.Date BETWEEN @PARAM0 and @PARAM1 and isnull(m.Rejected,0)=0
            and h.JournalCode in ('Invoice','DCMemo') and isnull(h.Rejected,0)=0 and c.EntityAccKey like '30%'"
        ' Same grouping of scrap weight by IsLion as in MarginDataIntProt, but the quantities come
        ' from the credit quantities of the Invoice and DCMemo postings.
        str += "group by d.EntityID,c.IsLion) v group by v.IsLion"
        Dim ScrapQtyGr As Double
        Dim ScrapQtyLion As Double
        Dim dtScrap As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(str, False, prmsAcc.ToArray)
        Dim drs As DataRow()
        If dtScrap.Rows.Count > 0 Then
            drs = dtScrap.Select("IsLion=0", "")
            If drs.Length > 0 Then
                ScrapQtyGr = drs(0)!ScrapQty
            Else
                ScrapQtyGr = 0
            End If
            drs = dtScrap.Select("IsLion=1", "")
            If drs.Length > 0 Then
                ScrapQtyLion = drs(0)!ScrapQty
            Else
                ScrapQtyLion = 0
            End If
        End If
        Dim sumMatlLion As Double
        Dim sumScrapQtyLion As Double
        Dim sumMatlGr As Double
        Dim sumScrapQtyGr As Double
        Dim cdKey As String = String.Empty
        Dim mfg7096_010002_01 As Double
        Dim sumScrapReturnOriginal As Double

        For Each dr As DataRow In dtH.Rows
            n += 1
            TelrariaCommon.ShowProgress("Обработка на данните. Моля изчакайте...", dtH.Rows.Count, n)
            i = 0
            crQty = 0
            cdKey = CommonRes.GetStr(dr!EntityID) & CommonRes.GetStr(dr!AccountKey) & CommonRes.GetStr(dr!IncomeAccKey)
            If prods.ContainsKey(cdKey) Then
                prod = prods(cdKey)
            Else
                prod = New ProductCostInfo(CommonRes.GetStr(dr!EntityID), CommonRes.GetStr(dr!EntityType),
                                           CommonRes.GetStr(dr!AccountKey), StartDate, EndDate, prods, CommonRes.GetStr(dr!IncomeAccKey))
                If prod.ExpDistribAccKey <> Nothing AndAlso Not accDistr.ContainsKey(prod.ExpDistribAccKey) Then _
                    accDistr.Add(prod.ExpDistribAccKey, New DistribCostInfo(prod.ExpDistribAccKey, StartDate, EndDate))
                prods.Add(cdKey, prod)
            End If
            prod.EntityDesc = CommonRes.GetStr(dr!EntityDesc)
            'стойността на са произведени
            'Субконто Класификация=ПРОДУКТ Е32
            str = "Select sum(v.CreditAmount) As crAmt,sum(v.CreditQty) As crQty from 
            (select distinct d.* 
            from exact.InvoiceDetail di join exact.InvoiceMaster m on di.InvoiceID=m.InvoiceID
            join exact.GLJournalHeader h on h.ReferenceID=m.InvoiceID 
            join exact.GLJournalDetail d on d.GLJournalHeaderID=h.ID and d.EntityID=di.EntityID
            where h.Date BETWEEN @PARAM0 and @PARAM1 and isnull(m.Rejected,0)=0
            and h.JournalCode in ('Invoice','DCMemo') and isnull(h.Rejected,0)=0 
            and d.EntityID=@PARAM3 and d.AccountKey=@PARAM4"

            'END Стойността на са произведени

            filter = ""
            prmCount = 4
            prms.Clear()
            prms.Add(StartDate)
            prms.Add(EndDate)
            prms.Add(StartDate.Year)
            prms.Add(prod.EntityID)
            prms.Add(prod.IncomeAccKey)
            If PartnersID <> 0 Then
                prmCount += 1
                filter += " and m.PartnersID=@PARAM" + prmCount.ToString
                prms.Add(PartnersID)
            End If
            If MarketType = "d" Then
                filter += " and m.CurrencyID='BGN'"
            ElseIf MarketType = "e" Then
                filter += " and m.CurrencyID='EUR'"
            End If
            ' Sales figures come straight from the grouped source row and overwrite those of any
            ' reused instance.
            prod.SalesAmt = CommonRes.GetDbl(dr!crAmt)
            prod.SalesQty = CommonRes.GetDbl(dr!crQty)
            prod.SalesIg = CommonRes.GetDbl(dr!crAmtIg)

            If prod.SalesAmt = 0 Then Continue For

            rw = dataTbl.NewRow
            rw!AccKey = prod.ProductAccKey
            rw!IncomeAccKey = prod.IncomeAccKey
            rw!EntityID = prod.EntityID
            rw!EntityDesc = prod.EntityDesc
            ' SalesExt is derived from the SalesAmt and SalesIg just set.
            rw!SalesExt = prod.SalesExt
            rw!SalesIg = prod.SalesIg
            rw!Sales = prod.SalesAmt
            rw!SalesQty = prod.SalesQty
            rw!SalesUnitPrice = prod.SalesUnitPrice
            rw!CoopCost = prod.CoopCostPc * prod.SalesQty
            ' As in MarginDataIntProt, DirectMatl includes CoopCost.
            rw!DirectMatl = prod.MaterialCostPc * prod.SalesQty + CommonRes.GetDbl(rw!CoopCost)
            If CommonRes.GetBool(dr!IsLion) Then
                rw!IsLion = True
                sumMatlLion += rw!DirectMatl
                sumScrapQtyLion += prod.ScrapReturnWeightPc * prod.SalesQty
                rw!ScrapReturnWeightPc = prod.ScrapReturnWeightPc
            Else
                sumMatlGr += rw!DirectMatl
                sumScrapQtyGr += prod.ScrapReturnWeightPc * prod.SalesQty
                rw!ScrapReturnWeightPc = prod.ScrapReturnWeightPc
            End If
            rw!DirectLabor = prod.LaborCostPc * prod.SalesQty
            rw!DistribCost = prod.DistribCostPc * prod.SalesQty
            If prod.ExpDistribAccKey <> Nothing Then
                rw!Cost23011 = ExternalFunc.afRound(prod.DistribCostPc * prod.SalesQty * accDistr(prod.ExpDistribAccKey).Cost23011Pct, 2)
                rw!Cost23013 = ExternalFunc.afRound(prod.DistribCostPc * prod.SalesQty * accDistr(prod.ExpDistribAccKey).Cost23013Pct, 2)
                rw!Cost23015 = ExternalFunc.afRound(prod.DistribCostPc * prod.SalesQty * accDistr(prod.ExpDistribAccKey).Cost23015Pct, 2)
                rw!Cost23020 = ExternalFunc.afRound(prod.DistribCostPc * prod.SalesQty * accDistr(prod.ExpDistribAccKey).Cost23020Pct, 2)
            Else
                rw!Cost23011 = 0
                rw!Cost23013 = 0
                rw!Cost23015 = 0
                rw!Cost23020 = 0
            End If
            ' Apportions the 23014 total by sales: sales of 2000 out of a 100000 total, with 5000
            ' flagged, give 100.
            rw!Inc23014 = ExternalFunc.afRound(prod.SalesAmt / incVPot23009 * incVPot23014, 2)
            rw!AmountMfg = prod.DebitAmt
            rw!QtyMfg = prod.DebitQty
            ' Here CoIncome also deducts Cost23013 and adds the apportioned Inc23014.
            rw!CoIncome = rw!Sales - rw!DirectMatl - rw!DirectLabor - rw!Cost23011 - rw!Cost23013 + rw!Inc23014 - rw!Cost23015
            rw!GrIncome = rw!CoIncome - rw!Cost23020
            rw!DirectLaborPct = rw!DirectLabor / rw!Sales
            rw!DirectMatlPct = rw!DirectMatl / rw!Sales
            rw!Cost23011Pct = rw!Cost23011 / rw!Sales
            rw!Cost23013Pct = rw!Cost23013 / rw!Sales
            rw!Cost23015Pct = rw!Cost23015 / rw!Sales
            rw!Cost23020Pct = rw!Cost23020 / rw!Sales
            rw!Inc23014Pct = rw!Inc23014 / rw!Sales
            rw!CoIncomePct = rw!CoIncome / rw!Sales
            rw!GrIncomePct = rw!GrIncome / rw!Sales
            rw!StartDate = StartDate
            rw!EndDate = EndDate
            rw!PartnerName = partnerName
            rw!CustomerType2 = dr!CustomerType2
            rw!ClassID = dr!ClassID
            rw!ProductGroupID = dr!ProductGroupID
            rw!ProductGroup = dr!ProductGroup
            dataTbl.Rows.Add(rw)
        Next
        'Корекция на суровини, върнати от клиенти
        AccountDAL.AccountOborot("7096-010002/01", StartDate, EndDate, mfg7096_010002_01, crQty, companyID, AccountHelper.CreditStr, Nothing)
        ' Same three turnovers and scrap allocation as in MarginDataIntProt; the accounts are read
        ' for the company and period only, without the partner or market filters.
        AccountDAL.AccountOborot("7090-010001/16", StartDate, EndDate, i, crQty, companyID, AccountHelper.CreditStr, Nothing)
        sumScrapReturnOriginal += i
        AccountDAL.AccountOborot("7090-010002/16", StartDate, EndDate, i, crQty, companyID, AccountHelper.CreditStr, Nothing)
        sumScrapReturnOriginal += i
        ' Recomputes after the scrap deduction with this function's CoIncome formula, which
        ' includes Cost23013 and Inc23014.
        For Each dr As DataRow In dataTbl.Rows
            If CommonRes.GetBool(dr!IsLion) And ScrapQtyLion > 0 Then
                dr!ScrapReturnAmt = mfg7096_010002_01 * (CommonRes.GetDbl(dr!ScrapReturnWeightPC) * CommonRes.GetDbl(dr!SalesQty) / ScrapQtyLion)
                dr!DirectMatl = CommonRes.GetDbl(dr!DirectMatl) - CommonRes.GetDbl(dr!ScrapReturnAmt)
            ElseIf Not CommonRes.GetBool(dr!IsLion) And ScrapQtyGr > 0 Then
                dr!ScrapReturnAmt = sumScrapReturnOriginal * (CommonRes.GetDbl(dr!ScrapReturnWeightPC) * CommonRes.GetDbl(dr!SalesQty) / ScrapQtyGr)
                dr!DirectMatl = CommonRes.GetDbl(dr!DirectMatl) - CommonRes.GetDbl(dr!ScrapReturnAmt)
            End If
            dr!DirectMatlPct = dr!DirectMatl / dr!Sales
            dr!CoIncome = dr!Sales - dr!DirectMatl - dr!DirectLabor - dr!Cost23011 - dr!Cost23013 + dr!Inc23014 - dr!Cost23015
            dr!GrIncome = dr!CoIncome - dr!Cost23020
            dr!CoIncomePct = dr!CoIncome / dr!Sales
            dr!GrIncomePct = dr!GrIncome / dr!Sales
            If CommonRes.GetDbl(dr!SalesQty) > 0.0001 Then
                dr!DM = CommonRes.GetDbl(dr!DirectMatl) / CommonRes.GetDbl(dr!SalesQty)
                dr!DL = CommonRes.GetDbl(dr!DirectLabor) / CommonRes.GetDbl(dr!SalesQty)
                dr!VPC = CommonRes.GetDbl(dr!Cost23011) / CommonRes.GetDbl(dr!SalesQty)
                dr!PriceListUnitPrice = (CommonRes.GetDbl(dr!DirectMatl) + CommonRes.GetDbl(dr!DirectLabor) + CommonRes.GetDbl(dr!Cost23011)) * 1.35 / CommonRes.GetDbl(dr!SalesQty)
                dr!UnitPriceDiff = CommonRes.GetDbl(dr!SalesUnitPrice) - CommonRes.GetDbl(dr!PriceListUnitPrice)
            End If
        Next
        Return dataTbl
    End Function

    ''' <summary>
    ''' Ledger-only margin report: source entities come from credit postings, cost figures from a
    ''' ProductCostInfo keyed by entity ID alone, and sales from account turnovers, either overall
    ''' or per partner receivable key. It produces no scrap allocation and no per-unit price
    ''' columns.
    ''' </summary>
    Public Shared Function MarginData(AccKey As String, EntityID As String, ByVal StartDate As DateTime, ByVal EndDate As DateTime, ByVal PartnersID As Integer, ByVal MarketType As String, ByVal ProjectType As String) As DataTable
        Dim dataTbl As New DataTable()
        Dim str As String
        Dim dtH As New DataTable()
        Dim prods As New Dictionary(Of String, ProductCostInfo)(StringComparer.OrdinalIgnoreCase)
        Dim prod As ProductCostInfo
        Dim i, e70 As Double
        Dim rw As DataRow
        Dim partnerAccKeys As String = ""
        Dim partnerName As String = ""
        Dim companyID As Integer = 1
        If EntityID = Nothing Then EntityID = ""
        If AccKey = Nothing Then AccKey = ""
        DeadLockStack.Clear()
        dataTbl.Columns.Add("AccKey", GetType(String))
        dataTbl.Columns.Add("EntityID", GetType(String))
        dataTbl.Columns.Add("EntityDesc", GetType(String))
        dataTbl.Columns.Add("Sales", GetType(Double))
        dataTbl.Columns.Add("SalesExt", GetType(Double))
        dataTbl.Columns.Add("SalesIg", GetType(Double))
        dataTbl.Columns.Add("SalesQty", GetType(Double))
        dataTbl.Columns.Add("DirectMatl", GetType(Double))
        dataTbl.Columns.Add("DirectLabor", GetType(Double))
        dataTbl.Columns.Add("CoopCost", GetType(Double))
        dataTbl.Columns.Add("DistribCost", GetType(Double))
        dataTbl.Columns.Add("Cost23011", GetType(Double))
        dataTbl.Columns.Add("Cost23013", GetType(Double))
        dataTbl.Columns.Add("Inc23014", GetType(Double))
        dataTbl.Columns.Add("Cost23015", GetType(Double))
        dataTbl.Columns.Add("Cost23020", GetType(Double))
        dataTbl.Columns.Add("AmountMfg", GetType(Double))
        dataTbl.Columns.Add("QtyMfg", GetType(Double))
        dataTbl.Columns.Add("CoIncome", GetType(Double))
        dataTbl.Columns.Add("GrIncome", GetType(Double))
        dataTbl.Columns.Add("DirectMatlPct", GetType(Double))
        dataTbl.Columns.Add("DirectLaborPct", GetType(Double))
        dataTbl.Columns.Add("Cost23011Pct", GetType(Double))
        dataTbl.Columns.Add("Cost23013Pct", GetType(Double))
        dataTbl.Columns.Add("Inc23014Pct", GetType(Double))
        dataTbl.Columns.Add("Cost23015Pct", GetType(Double))
        dataTbl.Columns.Add("Cost23020Pct", GetType(Double))
        dataTbl.Columns.Add("CoIncomePct", GetType(Double))
        dataTbl.Columns.Add("GrIncomePct", GetType(Double))
        dataTbl.Columns.Add("StartDate", GetType(DateTime))
        dataTbl.Columns.Add("EndDate", GetType(DateTime))
        dataTbl.Columns.Add("PartnerName", GetType(String))

        Dim n As Integer

        TelrariaCommon.ShowProgress("Обработка на данните. Моля изчакайте...", 1, n)

        ' Same partner key collection as in MarginData2: the empty table is returned when the
        ' partner has no 411 postings in the period.
        If PartnersID > 0 Then
            str = "select ','+v.AccountKey as [text()] from (select DISTINCT d.AccountKey
                from exact.GLJournalHeader h,exact.GLJournalDetail d,exact.InvoiceMaster i
                where h.ID=d.GLJournalHeaderID and i.InvoiceID=h.ReferenceID and h.JournalCode in ('Invoice','DCMemo')
                and h.Date BETWEEN @PARAM0 and @PARAM1 and d.AccountKey LIKE '411%'
                and i.PartnersID=@PARAM2) v for xml path('')"
            partnerAccKeys = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(str, StartDate, EndDate, PartnersID))
            If partnerAccKeys = Nothing Then Return dataTbl
            partnerAccKeys = partnerAccKeys.Substring(1)
            ExternalFunc.afFileLookUp("Partners", partnerName, "PartnerName", "PartnersID", PartnersID)
        End If

        ' Chooses the source entities. Without a partner, these are entities credited on accounts
        ' starting with AccKey, either all of them or those whose ID starts with EntityID. With a
        ' partner, they are entities credited on 70 accounts in journal entries that also post to
        ' one of the partner's keys, with AccountKey left empty for the loop to resolve. With
        ' neither AccKey nor a partner, dtH stays empty, and so does the result.
        If EntityID = Nothing And AccKey <> Nothing And partnerAccKeys = Nothing Then 'finished goods from divers component folders
            str = "select distinct d.AccountKey,d.EntityID,exact.fGetProductType(d.EntityID) as EntityType,exact.GetEntityDescription(exact.fGetProductType(d.EntityID),d.EntityID) as EntityDesc from GLJournalDetail d join GLJournalHeader h on h.ID=d.GLJournalHeaderID where  h.Date between @PARAM0 and @PARAM1 and d.AccountKey like @PARAM2 and d.CreditAmount>0.001 and d.EntityID is not null"
            dtH = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(str, False, StartDate, EndDate, AccKey.Trim + "%")
        ElseIf EntityID <> Nothing And AccKey <> Nothing And partnerAccKeys = Nothing Then
            str = "select distinct d.AccountKey,d.EntityID,exact.GetEntityDescription(exact.fGetProductType(d.EntityID),d.EntityID) as EntityDesc,exact.fGetProductType(d.EntityID) as EntityType From GLJournalDetail d join GLJournalHeader h on h.ID=d.GLJournalHeaderID where h.Date between @PARAM0 and @PARAM1 and d.AccountKey like @PARAM2 and EntityID like @PARAM3 and d.CreditAmount>0.001 And d.EntityID is not null"
            dtH = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(str, False, StartDate, EndDate, AccKey.ToString.Trim + "%", EntityID.Trim + "%")
        ElseIf partnerAccKeys <> Nothing Then
            ' partnerAccKeys is spliced into an IN list: single quotes are doubled and commas
            ' become ',', so "4111-01,4112-02" turns into ('4111-01','4112-02'). @PARAM3 is
            ' EntityID plus %, which with an empty EntityID matches every entity.
            str = "select distinct d.EntityID,'' as AccountKey,exact.fGetProductType(d.EntityID) as EntityType, exact.GetEntityDescription(exact.fGetProductType(d.EntityID),d.EntityID) as EntityDesc from GLJournalDetail d join GlJournalHeader h on h.ID=d.GLJournalHeaderID join GLJournalDetail d2 on d.GLJournalHeaderID=d2.GLJournalHeaderID where d.AccountKey like '70%' and h.Date between @PARAM0 and @PARAM1 and d.EntityID is not null and d.EntityID like @PARAM3  and isnull(h.Rejected,0)=0 and d2.AccountKey in ('" + partnerAccKeys.Replace("'", "''").Replace(",", "','") + "')"
            dtH = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(str, False, StartDate, EndDate, AccKey.ToString.Trim + "%", EntityID.Trim + "%")
        End If

        ' Case-insensitive here, unlike accDistr in the other report functions.
        Dim accDistr As New Dictionary(Of String, DistribCostInfo)(StringComparer.OrdinalIgnoreCase)

        'Стойности по сметка 7090 - общ доход от дейности
        Dim totalInc As Double
        Dim inc23014 As Double
        ' Totals for the Inc23014 apportionment. Without a partner, these are all non-rejected 70
        ' credits on accounts not flagged 23014, plus the 23014 turnover from
        ' AccountDAL.AccountOborotHFM. With a partner, both sums are limited to journal entries
        ' that also post to the partner's keys.
        If partnerAccKeys = Nothing Then
            str = "select sum(d.CreditAmount) from GLJournalDetail d, GlJournalHeader h,AccountMaster a where h.ID=d.GLJournalHeaderID and d.AccountKey=a.AccountKey and d.AccountKey like '70%' and a.Year=@PARAM2 and isnull(a.Property1,'')<>'23014' And h.Date between @PARAM0 and @PARAM1 and d.EntityID is not null and isnull(h.Rejected,0)=0"
            totalInc = CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(str, StartDate, EndDate, StartDate.Year))
            AccountDAL.AccountOborotHFM("23014", StartDate, EndDate, inc23014, e70, companyID, AccountHelper.CreditStr, Nothing)
        Else
            str = "select sum(d.CreditAmount) from GLJournalDetail d, GlJournalHeader h,AccountMaster a, GLJournalDetail d2 where h.ID=d.GLJournalHeaderID and d.AccountKey=a.AccountKey and d.AccountKey like '70%' and h.Date between @PARAM0 and @PARAM1 and a.Year=@PARAM2 and isnull(a.Property1,'')<>'23014' and d.EntityID is not null and isnull(h.Rejected,0)=0 and d.GLJournalHeaderID=d2.GLJournalHeaderID and d2.AccountKey in ('" + partnerAccKeys.Replace("'", "''").Replace(",", "','") + "')"
            totalInc = CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(str, StartDate, EndDate, StartDate.Year, partnerAccKeys))
            str = "select sum(d.CreditAmount) from GLJournalDetail d, GlJournalHeader h, AccountMaster a,GLJournalDetail d2 where h.ID=d.GLJournalHeaderID and d.AccountKey=a.AccountKey and d.AccountKey like '70%' and a.Year=@PARAM2 and h.Date between @PARAM0 and @PARAM1 and d.EntityID is not null and a.Property1='23014' and isnull(h.Rejected,0)=0 and d.GLJournalHeaderID=d2.GLJournalHeaderID and d2.AccountKey in ('" + partnerAccKeys.Replace("'", "''").Replace(",", "','") + "')"
            inc23014 = CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(str, StartDate, EndDate, StartDate.Year))
        End If

        Dim revenue, revenueAmt, revenuePeriod, revenueQty As Double
        For Each dr As DataRow In dtH.Rows
            n += 1
            TelrariaCommon.ShowProgress("Обработка на данните. Моля изчакайте...", dtH.Rows.Count, n)
            ' Partner rows arrive without an account key. It is resolved from the entity; when
            ' AccKey is given, rows whose key does not start with it are skipped, as are entities
            ' with no key at all.
            If CommonRes.GetStr(dr!AccountKey) = Nothing Then
                dr!AccountKey = TelrariaCommon.GetEntityMaterialKey(CommonRes.GetStr(dr!EntityType), CommonRes.GetStr(dr!EntityID), 1)
                If CommonRes.GetStr(dr!AccountKey) <> Nothing Then
                    If AccKey <> Nothing And Not CommonRes.GetStr(dr!AccountKey).StartsWith(AccKey) Then
                        Continue For
                    End If
                Else
                    Continue For
                End If
            End If
            i = 0
            e70 = 0
            ' Instances are keyed by entity ID only here, so a second source row for the same
            ' entity reuses the first instance, including its account key.
            If prods.ContainsKey(CommonRes.GetStr(dr!EntityID)) Then
                prod = prods(CommonRes.GetStr(dr!EntityID))
            Else
                prod = New ProductCostInfo(CommonRes.GetStr(dr!EntityID), CommonRes.GetStr(dr!EntityType), CommonRes.GetStr(dr!AccountKey), StartDate, EndDate, prods, "")
                If prod.ExpDistribAccKey <> Nothing AndAlso Not accDistr.ContainsKey(prod.ExpDistribAccKey) Then _
                    accDistr.Add(prod.ExpDistribAccKey, New DistribCostInfo(prod.ExpDistribAccKey, StartDate, EndDate))
                prods.Add(CommonRes.GetStr(dr!EntityID), prod)
            End If
            prod.EntityDesc = CommonRes.GetStr(dr!EntityDesc)
            'новата версия за стойността на са произведени от контрагент
            'Субконто Класификация=ПРОДУКТ Е32
            If partnerAccKeys <> Nothing AndAlso prod.IncomeAccKey <> Nothing Then
                ' For each partner key, Account2Account fills revenueAmt and revenueQty for the
                ' entity between 70 and that key. Amounts add up across keys, and keys starting
                ' with 4112 are also added to SalesIg.
                For Each keyPartner As String In partnerAccKeys.Split(","c)
                    AccountDAL.Account2Account("70", prod.EntityID, keyPartner, Nothing, companyID, StartDate, EndDate, revenue, revenuePeriod, revenueAmt, revenueQty)
                    If keyPartner.StartsWith("4112") Then
                        prod.SalesAmt += revenueAmt
                        prod.SalesQty += revenueQty
                        prod.SalesIg += revenueAmt
                    Else
                        prod.SalesAmt += revenueAmt
                        prod.SalesQty += revenueQty
                    End If
                Next
            ElseIf prod.IncomeAccKey <> Nothing Then
                ' Without a partner, sales are the entity's credit turnover on 70, and SalesIg is
                ' the Account2Account amount between 70 and 4112. These are assignments, not +=,
                ' so a reused instance is overwritten.
                AccountDAL.AccountOborot("70", prod.EntityID, StartDate, EndDate, i, e70, companyID, AccountHelper.CreditStr, Nothing)
                prod.SalesAmt = i
                prod.SalesQty = e70
                AccountDAL.Account2Account("70", prod.EntityID, "4112", Nothing, companyID, StartDate, EndDate, revenue, revenueAmt)
                prod.SalesIg = revenueAmt
            Else
                ' A product whose income key cannot be resolved gives no row.
                Continue For
            End If
            ' Zero sales give no row, which keeps the percentage divisions below off zero.
            If prod.SalesAmt = 0 Then Continue For

            rw = dataTbl.NewRow
            rw!AccKey = prod.ProductAccKey
            rw!EntityID = prod.EntityID
            rw!EntityDesc = prod.EntityDesc
            rw!SalesExt = prod.SalesExt
            rw!SalesIg = prod.SalesIg
            rw!Sales = prod.SalesAmt
            rw!SalesQty = prod.SalesQty
            rw!CoopCost = prod.CoopCostPc * prod.SalesQty
            rw!DirectMatl = prod.MaterialCostPc * prod.SalesQty + CommonRes.GetDbl(rw!CoopCost)
            rw!DirectLabor = prod.LaborCostPc * prod.SalesQty
            rw!DistribCost = prod.DistribCostPc * prod.SalesQty
            If prod.ExpDistribAccKey <> Nothing Then
                rw!Cost23011 = ExternalFunc.afRound(prod.DistribCostPc * prod.SalesQty * accDistr(prod.ExpDistribAccKey).Cost23011Pct, 2)
                rw!Cost23013 = ExternalFunc.afRound(prod.DistribCostPc * prod.SalesQty * accDistr(prod.ExpDistribAccKey).Cost23013Pct, 2)
                rw!Cost23015 = ExternalFunc.afRound(prod.DistribCostPc * prod.SalesQty * accDistr(prod.ExpDistribAccKey).Cost23015Pct, 2)
                rw!Cost23020 = ExternalFunc.afRound(prod.DistribCostPc * prod.SalesQty * accDistr(prod.ExpDistribAccKey).Cost23020Pct, 2)
            Else
                rw!Cost23011 = 0
                rw!Cost23013 = 0
                rw!Cost23015 = 0
                rw!Cost23020 = 0
            End If
            ' Same pro-rata rule as MarginData2, with totalInc and inc23014 as the totals.
            rw!Inc23014 = ExternalFunc.afRound(prod.SalesAmt / totalInc * inc23014, 2)
            rw!AmountMfg = prod.DebitAmt
            rw!QtyMfg = prod.DebitQty
            rw!CoIncome = rw!Sales - rw!DirectMatl - rw!DirectLabor - rw!Cost23011 - rw!Cost23013 + rw!Inc23014 - rw!Cost23015
            rw!GrIncome = rw!CoIncome - rw!Cost23020
            rw!DirectLaborPct = rw!DirectLabor / rw!Sales
            rw!DirectMatlPct = rw!DirectMatl / rw!Sales
            rw!Cost23011Pct = rw!Cost23011 / rw!Sales
            rw!Cost23013Pct = rw!Cost23013 / rw!Sales
            rw!Cost23015Pct = rw!Cost23015 / rw!Sales
            rw!Cost23020Pct = rw!Cost23020 / rw!Sales
            rw!Inc23014Pct = rw!Inc23014 / rw!Sales
            rw!CoIncomePct = rw!CoIncome / rw!Sales
            rw!GrIncomePct = rw!GrIncome / rw!Sales
            rw!StartDate = StartDate
            rw!EndDate = EndDate
            rw!PartnerName = partnerName
            dataTbl.Rows.Add(rw)
        Next

        Return dataTbl
    End Function


    ''' <summary>
    ''' Per-child cost table for one level of a bill of materials. Each child of componentID has its
    ''' quantity per parent times qty, its weighted period price, and the cost split of its own
    ''' ProductCostInfo, shown next to the parent's per-unit split applied to the same quantity.
    ''' </summary>
    Public Shared Function BOM_ProductCostInfoReport(ByVal componentID As String, ByVal qty As Double?, ByVal startDate As DateTime, ByVal endDate As DateTime,
                                                  ByVal companyID As Integer) As DataTable
        Dim accKey As String
        Dim cost As Double
        Dim cost2 As Double
        Dim dic As New Dictionary(Of String, ProductCostInfo)
        ' A missing or zero qty means 1, so Quantity equals the structure quantity.
        If qty Is Nothing OrElse qty = 0 Then qty = 1
        DeadLockStack.Clear()

        TelrariaCommon.ShowProgress("Обработка на данните. Моля изчакайте.", 0)
        Dim prod As ProductCostInfo
        Dim prod2 As ProductCostInfo
        Dim i As Integer
        ' Direct children only; cs.Quantity is multiplied by @PARAM1 in SQL, e.g. 3 per parent
        ' with qty 4 gives 12.
        Dim str As String = "SELECT cs.ParentID, cs.ChildID, cs.Quantity * @PARAM1 AS Quantity, c.Description, c.Code 
FROM ComponentStructure cs 
JOIN Component c ON c.ID=cs.ChildID
WHERE cs.ParentID=@PARAM0"

        Dim dtmp As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(str, False, componentID, qty)
        dtmp.Columns.Add("Matl", GetType(Double))
        dtmp.Columns.Add("Coop", GetType(Double))
        dtmp.Columns.Add("Distrib", GetType(Double))
        dtmp.Columns.Add("Labor", GetType(Double))
        dtmp.Columns.Add("Total", GetType(Double))
        dtmp.Columns.Add("Weight", GetType(Double))
        dtmp.Columns.Add("MatlMain", GetType(Double))
        dtmp.Columns.Add("CoopMain", GetType(Double))
        dtmp.Columns.Add("DistribMain", GetType(Double))
        dtmp.Columns.Add("LaborMain", GetType(Double))
        dtmp.Columns.Add("TotalMain", GetType(Double))

        ' Parent figures are computed once, before the loop: its weighted price cost2 and its
        ' ProductCostInfo prod2, whose construction also fills dic with the parent's components.
        accKey = TelrariaCommon.GetEntityMaterialKey("Comp", componentID, 1)
        cost2 = TelrariaCommon.WeightedPricePeriod(accKey, componentID, startDate, endDate, companyID)
        prod2 = New ProductCostInfo(componentID, "Comp", accKey, startDate, endDate, dic, "")
        i = 0

        For Each dr As DataRow In dtmp.Rows
            TelrariaCommon.ShowProgress("Обработка на данните. Моля изчакайте...", dtmp.Rows.Count, i)
            i += 1
            accKey = TelrariaCommon.GetEntityMaterialKey("Comp", CStr(dr!ChildID), 1)
            cost = TelrariaCommon.WeightedPricePeriod(accKey, CStr(dr!ChildID), startDate, endDate, companyID)
            ' Built with the shared dic, so the components of this child that are already cached
            ' from prod2 or earlier rows are reused. The child instance itself is always
            ' constructed anew.
            prod = New ProductCostInfo(CStr(dr!ChildID), "Comp", accKey, startDate, endDate, dic, "")
            dr!Total = cost * CommonRes.GetDbl(dr!Quantity)
            dr!Matl = prod.MaterialCostPc * CommonRes.GetDbl(dr!Quantity)
            dr!Coop = prod.CoopCostPc * CommonRes.GetDbl(dr!Quantity)
            dr!Distrib = prod.DistribCostPc * CommonRes.GetDbl(dr!Quantity)
            dr!Labor = prod.LaborCostPc * CommonRes.GetDbl(dr!Quantity)
            If cost2 > 0 Then
                ' Child price per thousand of the parent's price: 5 against 20 gives 250; 0 when
                ' the parent's price is not positive.
                dr!Weight = cost / cost2 * 1000
            Else
                dr!Weight = 0
            End If
            ' The *Main columns apply the parent's per-unit values to the child's quantity.
            dr!TotalMain = cost2 * CommonRes.GetDbl(dr!Quantity)
            dr!MatlMain = prod2.MaterialCostPc * CommonRes.GetDbl(dr!Quantity)
            dr!CoopMain = prod2.CoopCostPc * CommonRes.GetDbl(dr!Quantity)
            dr!DistribMain = prod2.DistribCostPc * CommonRes.GetDbl(dr!Quantity)
            dr!LaborMain = prod2.LaborCostPc * CommonRes.GetDbl(dr!Quantity)
        Next
        ' Only the DefaultView is sorted by Weight descending; dtmp.Rows stays in query order, so
        ' callers must read the view to get the sorted order.
        dtmp.DefaultView.Sort = "Weight DESC"
        Return dtmp
    End Function

End Class
