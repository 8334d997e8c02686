' Works out component sale prices and supporting price-list data. It first settles on a price
' profile from an explicit ID, a warehouse or a partner. It then tries the configured price
' sources in priority order (price lists, accounting values, purchase history, entity-group sums,
' subcomponent sums) until one gives a value, and stacks profile and warehouse corrections as a
' chain of Price objects linked through BasePrice. FindSalePrice is the core and calls itself for
' source, parent and price-group profiles; FindSalePriceValue, TryFindSalePrice and
' TryFindSalePriceValue wrap it. A separate family evaluates price-list rows with control, price
' and global formulas, and CalculateSupplierInvoiceDetailUnitCost builds a landed unit cost with a
' text breakdown. The grid actions mark rows with a RowState string, and SavePriceEdits replays
' those marks in one transaction; Option Compare Text makes the string = and <> tests in this file
' case-insensitive.
Option Compare Text
Imports RKbaseCommon
Imports RKbaseControlLib
Imports System.Windows.Forms
Public Class PriceHelper
    ''' <summary>
    ''' Returns PriceValue of the Price built by FindSalePrice as a Double. Both a Nothing result
    ''' and a Nothing PriceValue give 0.0. Exceptions from FindSalePrice, such as a missing currency
    ''' or an unknown component, reach the caller, unlike in TryFindSalePriceValue.
    ''' </summary>
    Public Shared Function FindSalePriceValue(ByVal sqlHelper As MSSqlHelper, ByVal priceProfileID As Integer?, ByVal partnersID As Integer?, ByVal warehouseMasterID As Integer?, ByVal componentID As String,
                                         ByVal currency As String, ByVal saleDate As Date?, ByVal saleQty As Double?, ByVal unitCode As String, ByVal companyID As Integer?) As Double
        Dim salePrice = FindSalePrice(sqlHelper, priceProfileID, partnersID, warehouseMasterID, componentID, currency, saleDate, saleQty, unitCode, companyID)
        If salePrice IsNot Nothing Then
            Return Convert.ToDouble(salePrice.PriceValue.GetValueOrDefault())
        End If
        Return 0.0
    End Function
    ''' <summary>
    ''' Unlike FindSalePriceValue, this reads GetGrossPrice instead of PriceValue. It goes through
    ''' TryFindSalePrice, so any exception during resolution becomes 0.0. The SUBCOMPONENTS source
    ''' relies on this so that one child that cannot be priced counts as zero instead of aborting
    ''' the parent's price.
    ''' </summary>
    Public Shared Function TryFindSalePriceValue(ByVal sqlHelper As MSSqlHelper, ByVal priceProfileID As Integer?, ByVal partnersID As Integer?, ByVal warehouseMasterID As Integer?, ByVal componentID As String,
                                         ByVal currency As String, ByVal saleDate As Date?, ByVal saleQty As Double?, ByVal unitCode As String, ByVal companyID As Integer?) As Double
        Dim salePrice = TryFindSalePrice(sqlHelper, priceProfileID, partnersID, warehouseMasterID, componentID, currency, saleDate, saleQty, unitCode, companyID)
        If salePrice IsNot Nothing Then
            Return CommonRes.GetDbl(salePrice.GetGrossPrice())
        End If
        Return 0.0
    End Function
    ''' <summary>
    ''' Resolves a profile, then a base price, then corrections, and returns the outermost Price of
    ''' the chain. The profile comes from priceProfileID, from the warehouse when
    ''' WarehouseMaster.UsePriceProfile is set, or from the partner. The base price is inherited
    ''' from a source profile, taken from a price-group component, or read from the first price
    ''' source that yields a value; a parent profile is the last fallback. Corrections come from the
    ''' profile details and, when present, from the warehouse or partner details as an outer
    ''' wrapper. Input errors raise plain exceptions.
    ''' </summary>
    Public Shared Function FindSalePrice(ByVal sqlHelper As MSSqlHelper, ByVal priceProfileID As Integer?, ByVal partnersID As Integer?, ByVal warehouseMasterID As Integer?, ByVal componentID As String,
                                         ByVal currency As String, ByVal saleDate As Date?, ByVal saleQty As Double?, ByVal unitCode As String, ByVal companyID As Integer?) As Price
        ' Currency is validated before any database access, because every later lookup and the
        ' Price object depend on it. Nothing and "" both throw.
        If String.IsNullOrEmpty(currency) Then
            Throw New Exception("Опреденяне на цена: Задължителна валута")
        End If
        ' At least one of profile, partner or warehouse must be non-zero. Nothing counts as 0
        ' through GetValueOrDefault, so a call with all three Nothing throws here.
        If priceProfileID.GetValueOrDefault() = 0 AndAlso partnersID.GetValueOrDefault() = 0 AndAlso warehouseMasterID.GetValueOrDefault() = 0 Then
            Throw New Exception("Опреденяне на цена: Клиент или ценови профил или склад са задължителни параметри")
        End If

        Dim calc As Price = Nothing
        Dim usePriceProfile = False
        Dim priceProfileItem As DataTable
        Dim priceListID As Integer?

        ' Warehouse path. The UsePriceProfile flag decides whether warehouse-level price profile
        ' details apply at all. When it is false, control falls through to the partner path below.
        If warehouseMasterID.GetValueOrDefault() > 0 Then
            usePriceProfile = CommonRes.GetBool(sqlHelper.ExecuteScalar("SELECT UsePriceProfile FROM WarehouseMaster WHERE WarehouseMasterID=@PARAM0", warehouseMasterID))
            If usePriceProfile Then
                If partnersID.GetValueOrDefault() > 0 Then
                    ' Partner-specific details for this warehouse are tried first. Arguments are
                    ' partner, no profile, warehouse, component, quantity and date, in the order
                    ' of the function's parameters.
                    priceProfileItem = sqlHelper.LoadDataTable("SELECT * FROM exact.fGetPriceProfileDetails(@PARAM0, NULL, @PARAM1, @PARAM2, @PARAM3, @PARAM4)", False, partnersID, warehouseMasterID, componentID, saleQty, saleDate)
                End If
                ' Falls back to warehouse-only details when there was no partner or the partner
                ' query returned no rows. The result is kept in priceProfileItem and later wraps
                ' the price with warehouse corrections.
                If priceProfileItem Is Nothing OrElse priceProfileItem.Rows.Count = 0 Then
                    priceProfileItem = sqlHelper.LoadDataTable("SELECT * FROM exact.fGetPriceProfileDetails(NULL, NULL, @PARAM0, @PARAM1, @PARAM2, @PARAM3)", False, warehouseMasterID, componentID, saleQty, saleDate)
                End If

                ' A PriceListID on the first detail row pins one price list. This changes which
                ' source query runs and makes the resulting price fixed.
                If priceProfileItem.Rows.Count > 0 Then
                    If Not priceProfileItem.Rows(0).IsNull("PriceListID") Then
                        priceListID = CommonRes.GetInt(priceProfileItem.Rows(0)("PriceListID"))
                    End If
                End If

                ' A caller-supplied positive profile always wins. Otherwise the detail's
                ' SourcePriceProfileID is used, and then the warehouse's own PriceProfileID, which
                ' SQL replaces with a fixed default when the column is null.
                If priceProfileID.GetValueOrDefault() <= 0 Then
                    If priceProfileItem.Rows.Count > 0 AndAlso Not priceProfileItem.Rows(0).IsNull("SourcePriceProfileID") Then
                        priceProfileID = CommonRes.GetInt(priceProfileItem.Rows(0)("SourcePriceProfileID"))
                    Else
                        priceProfileID = CommonRes.GetInt(sqlHelper.ExecuteScalar("SELECT ISNULL(PriceProfileID, 2) FROM WarehouseMaster WHERE WarehouseMasterID=@PARAM0", warehouseMasterID))
                    End If
                End If
            End If
        End If

        ' Partner path. It runs when no warehouse was given or the warehouse does not use price
        ' profiles. It replaces priceProfileItem, so these partner details become the outer
        ' correction layer later.
        If Not usePriceProfile AndAlso partnersID.GetValueOrDefault() > 0 Then
            priceProfileItem = sqlHelper.LoadDataTable("SELECT * FROM exact.fGetPriceProfileDetails(@PARAM0, NULL, @PARAM1, @PARAM2, @PARAM3, @PARAM4)", False, partnersID, warehouseMasterID, componentID, saleQty, saleDate)
            If priceProfileItem.Rows.Count > 0 Then
                If Not priceProfileItem.Rows(0).IsNull("PriceListID") Then
                    priceListID = CommonRes.GetInt(priceProfileItem.Rows(0)("PriceListID"))
                End If
            End If

            If priceProfileID.GetValueOrDefault() <= 0 Then
                If priceProfileItem.Rows.Count > 0 AndAlso Not priceProfileItem.Rows(0).IsNull("SourcePriceProfileID") Then
                    priceProfileID = CommonRes.GetInt(priceProfileItem.Rows(0)("SourcePriceProfileID"))
                Else
                    ' The last fallback is the partner's PriceProfileID, or the
                    ' DefaultBasePriceProfile setting (0 when unset) when the partner has none. A
                    ' result of 0 here leads to the exception just below unless a price list was
                    ' pinned.
                    priceProfileID = CommonRes.GetInt(sqlHelper.ExecuteScalar("SELECT ISNULL(PriceProfileID, @PARAM1) FROM Partners WHERE PartnersID=@PARAM0", partnersID, CommonRes.SettingInt("DefaultBasePriceProfile", 0)))
                End If
            End If
        End If
        ' Fails only when neither a profile nor a pinned price list could be found. For example, a
        ' partner with no profile, no matching details and DefaultBasePriceProfile unset ends
        ' here.
        If priceProfileID.GetValueOrDefault() = 0 AndAlso Not priceListID.HasValue Then
            Throw New Exception(String.Format("Опреденяне на цена: Невъзможно определяне на ценови профил за клиент {0}", partnersID))
        End If

        ' Details of the resolved profile for this component, quantity and date. The first row's
        ' SourcePriceProfileID decides whether to inherit, and every row feeds the correction
        ' fields at the end.
        Dim priceProfileDetails = sqlHelper.LoadDataTable("SELECT * FROM exact.fGetPriceProfileDetails(NULL, @PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4)", False, priceProfileID, warehouseMasterID, componentID, saleQty, saleDate)

        ' calc is the root of the Price chain built here. Later steps either set its BasePrice or
        ' wrap it in an outer Price.
        calc = New Price(Nothing, sqlHelper)
        calc.Currency = currency
        calc.ComponentID = componentID
        calc.PriceProfileID = priceProfileID
        ' A missing or zero quantity becomes 1. The changed saleQty is also passed to the
        ' recursive calls and to the warehouse wrapper, so every level prices one unit in that
        ' case.
        If saleQty.GetValueOrDefault() = 0 Then
            saleQty = 1
        End If
        calc.SaleQty = saleQty
        calc.SaleDate = saleDate
        ' LengthPerPcs and WeightPerPcs are parsed from text attributes by exact.ParseFloat. They
        ' are handed to the Price object, presumably for unit conversions between length, weight
        ' and pieces.
        Dim compInfo = sqlHelper.LoadDataTable("SELECT exact.ParseFloat(LENGTH) AS LengthPerPcs, 
exact.ParseFloat(NET_WEIGHT) AS WeightPerPcs, 
UnitCode 
FROM vComponentWithAttributes WHERE ID=@PARAM0", False, componentID)
        ' An unknown component aborts the whole calculation, including any outer recursive call
        ' that reached it. TryFindSalePrice turns that into Nothing.
        If compInfo.Rows.Count = 0 Then
            Throw New Exception("Опреденяне на цена: Изделието не съществува")
        End If
        ' An explicit unit from the caller wins. Otherwise the component's own UnitCode is used,
        ' so the result is priced per stock unit.
        If String.IsNullOrEmpty(unitCode) Then
            unitCode = CommonRes.GetStr(compInfo.Rows(0)("UnitCode"))
        End If
        calc.UnitCode = unitCode
        calc.LengthPerPcs = CommonRes.GetDbl(compInfo.Rows(0)("LengthPerPcs"))
        calc.WeightPerPcs = CommonRes.GetDbl(compInfo.Rows(0)("WeightPerPcs"))

        'проверяваме дали не трябва да вземем цена от по-горно ниво на ценовите профили
        If priceProfileDetails.Rows.Count > 0 AndAlso Not priceProfileDetails.Rows(0).IsNull("SourcePriceProfileID") Then
            ' Inherits the full price from the source profile by recursion with no partner, so
            ' partner-level lookups are not repeated at the source level. The source's result
            ' becomes BasePrice of calc. This profile's own price sources and parent are skipped,
            ' but its detail corrections still apply below.
            Dim sourcePriceProfileID = CommonRes.GetInt(priceProfileDetails.Rows(0)("SourcePriceProfileID"))
            Dim foundBasePrice = FindSalePrice(sqlHelper, sourcePriceProfileID, Nothing, warehouseMasterID, componentID, currency, saleDate, saleQty, unitCode, companyID)
            If foundBasePrice IsNot Nothing Then
                calc.BasePrice = foundBasePrice
            End If
        Else
            ' The profile's Type decides calcByPricelist. With Type "P" and a partner given,
            ' price-list sources further down are used only when their PartnersID equals that
            ' partner.
            Dim priceProfile As DataTable = sqlHelper.LoadDataTable("SELECT * FROM PriceProfile WHERE ID=@PARAM0", False, priceProfileID)
            Dim calcByPricelist As Boolean = False
            If priceProfile IsNot Nothing AndAlso priceProfile.Rows.Count > 0 AndAlso CommonRes.GetStr(priceProfile.Rows(0)("Type")).ToUpper() = "P" Then
                calcByPricelist = True
            End If

            'проверяваме дали не можем да си изчислим цената от докомпоненти
            Dim compPriceGroupComponentID = GetPriceGroupComponentID(sqlHelper, componentID)

            ' When the component belongs to a price group, the group's representative component is
            ' priced first and its price is used as the base.
            If Not String.IsNullOrEmpty(compPriceGroupComponentID) Then
                Dim dtCompDetail As DataTable = sqlHelper.LoadDataTable("SELECT ID, UnitCode FROM Component WHERE ID=@PARAM0", False, compPriceGroupComponentID)
                If dtCompDetail.Rows.Count > 0 Then
                    Dim detailCoponentUnitCode = CommonRes.GetStr(dtCompDetail.Rows(0)("UnitCode"))
                    ' The sale quantity is converted into the group component's unit by
                    ' multiplying by GetUnitRate. For example, 10 units at a rate of 0.5 become 5,
                    ' so quantity-dependent rows of the group component are matched correctly.
                    Dim saleQtyInDetailCompUnit As Double = calc.SaleQty * calc.GetUnitRate(calc.UnitCode, detailCoponentUnitCode)
                    ' Recursive call with the same profile, partner and warehouse. If the group
                    ' component has its own price group, resolution continues another level down.
                    Dim detailComponentPrice = FindSalePrice(sqlHelper, priceProfileID, partnersID, warehouseMasterID, dtCompDetail.Rows(0)("ID"), currency, saleDate, saleQtyInDetailCompUnit, detailCoponentUnitCode, companyID)
                    If detailComponentPrice IsNot Nothing AndAlso detailComponentPrice.PriceValue IsNot Nothing Then
                        'ако го има компонента в детайлна група, то използваме неговата цена плюс всички разходи за това изделие
                        If compInfo.Rows.Count = 1 Then 'само ако изделието е единично
                            calc.BasePrice = detailComponentPrice
                        End If
                    End If
                End If
            End If


            ' The price sources are consulted only when neither a source profile nor a price group
            ' produced a value. The first source that succeeds sets BasePrice and stops the loop.
            If calc.PriceValue Is Nothing Then

                Dim priceSourcesFilter As String

                ' A pinned price list is used when its header is active (Status 1) or approved
                ' (Status 2) with the sale date between ApprovedOn and ValidTo. @PARAM4 is
                ' priceListID and @PARAM1 is saleDate, in the parameter order of the LoadDataTable
                ' call below.
                If priceListID.HasValue AndAlso priceListID > 0 Then
                    priceSourcesFilter = 
"SELECT h.ID AS PriceListID, h.Name, h.Currency, ISNULL(CostMarginPct, 0) AS CostMarginPct, 'PriceList' AS SourceType
FROM PriceListHeader h
WHERE 
(h.Status = 1 OR (Status = 2 AND ApprovedOn<=@PARAM1 AND @PARAM1<=h.ValidTo))
AND h.ID=@PARAM4"
                Else
                    ' UsePurchasePrice switches to purchase price lists (Type 'P') flagged
                    ' UseForPricing that contain the component. Lists in the requested currency
                    ' are ordered first.
                    If priceProfileDetails.Rows.Count > 0 AndAlso CommonRes.GetBool(priceProfileDetails.Rows(0)("UsePurchasePrice")) Then
                        priceSourcesFilter = 
"SELECT h.ID AS PriceListID, h.Name, h.Currency, ISNULL(CostMarginPct, 0) AS CostMarginPct, 'PriceList' AS SourceType
FROM PriceListHeader h
WHERE 
(h.Status = 1 OR (Status = 2 AND ApprovedOn<=@PARAM1 AND @PARAM1<=h.ValidTo))
AND h.Type ='P' 
AND ISNULL(UseForPricing, 0)=1
AND EXISTS (SELECT * FROM PriceList2Component p2c WHERE p2c.PriceListID=h.ID AND p2c.ComponentID=@PARAM3)
ORDER BY CASE WHEN h.Currency=@PARAM2 THEN 0 ELSE 1 END"
                    Else
                        ' Default case: the profile's configured sources, ordered by Serial.
                        ' Within equal Serial, a source whose partner matches comes first; that
                        ' partner is the caller's partnersID or, when it is null, the component's
                        ' SupplierID. Lists in the requested currency come next.
                        priceSourcesFilter = 
"SELECT * FROM exact.fGetPriceProfilePriceSources(@PARAM0, @PARAM1, @PARAM2, @PARAM3) h
ORDER BY h.Serial, 
CASE WHEN h.PartnersID=ISNULL(@PARAM5, (SELECT ISNULL(SupplierID, 0) FROM Component WHERE ID=@PARAM3)) THEN 0 ELSE 1 END,
CASE WHEN h.Currency=@PARAM2 THEN 0 ELSE 1 END"
                    End If
                End If

                ' One parameter list serves all three query shapes: 0 profile, 1 date, 2 currency,
                ' 3 component, 4 pinned price list, 5 partner. Each query uses only some of them,
                ' so the positions must not be reordered.
                Dim priceSources = sqlHelper.LoadDataTable(priceSourcesFilter, False, priceProfileID, saleDate, currency, componentID, priceListID, partnersID)
                ' Sources are tried in query order, which acts as priority. A source that yields
                ' nothing usable (non-positive value, no rows, zero sum) is skipped, and the first
                ' usable one sets BasePrice and exits with Exit For.
                For Each priceSource As DataRow In priceSources.Rows
                    Dim sourceType = CommonRes.GetStr(priceSource("SourceType"))
                    Select Case sourceType.ToUpper()
                        ' Accounting value of the component at the sale date, optionally per
                        ' company, stored in BGN. IsPriceFixed False lets the profile detail
                        ' corrections apply afterwards.
                        Case "ACCOUNTVALUE"
                            Dim accValue As Decimal = CommonRes.GetDecimal(sqlHelper.ExecuteScalar("SELECT exact.fGetEntityAccValue(@PARAM0, @PARAM1, @PARAM2)", componentID, saleDate, companyID))
                            If accValue > 0 Then
                                calc.BasePrice = New Price(calc, sqlHelper)
                                calc.BasePrice.SaleDate = saleDate
                                calc.BasePrice.PriceValue = accValue
                                calc.BasePrice.Currency = "BGN"
                                calc.BasePrice.UnitCode = unitCode
                                calc.BasePrice.PriceListName = "Счетоводна стойност"
                                calc.IsPriceFixed = False
                                Exit For
                            End If
                        Case "ACCOUNTVALUEPERIOD"
                            ' Accounting value over a window of ParameterF months (1 when unset)
                            ' ending at the sale date. For example, ParameterF 3 covers the three
                            ' months before saleDate; Notes records the month count.
                            Dim accValue As Decimal = CommonRes.GetDecimal(sqlHelper.ExecuteScalar("SELECT exact.fAccValueForPeriod(@PARAM0, DATEADD(MONTH, -@PARAM2, @PARAM1),  @PARAM1, @PARAM3)",
                                                                                                   componentID, saleDate, CommonRes.GetInt(priceSource("ParameterF"), 1), companyID))
                            If accValue > 0 Then
                                calc.Notes = String.Format("{0} месец(а)", CommonRes.GetInt(priceSource("ParameterF"), 1))
                                calc.BasePrice = New Price(calc, sqlHelper)
                                calc.BasePrice.SaleDate = saleDate
                                calc.BasePrice.PriceValue = accValue
                                calc.BasePrice.Currency = "BGN"
                                calc.BasePrice.UnitCode = unitCode
                                calc.BasePrice.PriceListName = "Счетоводна стойност период"
                                calc.IsPriceFixed = False
                                Exit For
                            End If
                        Case "LASTPURCHASEPRICE"
                            ' Last price paid up to the sale date. Notes carries the supplier
                            ' invoice ID and date so the user can trace the source, and the value
                            ' is read from UnitPriceBGN.
                            Dim lastPurchasePriceInDb = sqlHelper.LoadDataTable("SELECT * FROM exact.fLastPricePaidToDate(@PARAM0, @PARAM1, @PARAM2)", False, componentID, saleDate, companyID)
                            If lastPurchasePriceInDb.Rows.Count > 0 Then
                                calc.Notes = String.Format("Фактура {0} от {1:d}", lastPurchasePriceInDb.Rows(0)("SupplierInvoiceID"), lastPurchasePriceInDb.Rows(0)("InvoiceDate"))
                                calc.BasePrice = New Price(calc, sqlHelper)
                                calc.BasePrice.SaleDate = saleDate
                                calc.BasePrice.PriceValue = CommonRes.GetDecimal(lastPurchasePriceInDb.Rows(0)("UnitPriceBGN"))
                                calc.BasePrice.Currency = "BGN"
                                calc.BasePrice.UnitCode = unitCode
                                calc.BasePrice.PriceListName = "Последна покупна цена"
                                calc.IsPriceFixed = False
                                Exit For
                            End If
                        Case "PURCHASEPRICEPERIOD"
                            ' Weighted average purchase price over the ParameterF-month window,
                            ' built like the accounting-period case. The label uses
                            ' saleDate.Value, which throws InvalidOperationException when saleDate
                            ' is Nothing and a value was found.
                            Dim accValue As Decimal = CommonRes.GetDecimal(sqlHelper.ExecuteScalar("SELECT exact.fAvgPurchasePricePeriod(@PARAM0, DATEADD(MONTH, -@PARAM2, @PARAM1),  @PARAM1, @PARAM3)",
                                                                                                   componentID, saleDate, CommonRes.GetInt(priceSource("ParameterF"), 1), companyID))
                            If accValue > 0 Then
                                calc.Notes = String.Format("{0} месец(а)", CommonRes.GetInt(priceSource("ParameterF"), 1))
                                calc.BasePrice = New Price(calc, sqlHelper)
                                calc.BasePrice.SaleDate = saleDate
                                calc.BasePrice.PriceValue = accValue
                                calc.BasePrice.Currency = "BGN"
                                calc.BasePrice.UnitCode = unitCode
                                calc.BasePrice.PriceListName = String.Format("Среднопретеглена покупна цена за периода от {0:d} до {1:d}", saleDate.Value.AddMonths(-CommonRes.GetInt(priceSource("ParameterF"), 1)), saleDate.Value)
                                calc.IsPriceFixed = False
                                Exit For
                            End If
                        Case "LASTDELIVEREDVALUE"
                            ' Unit cost from the most recent non-rejected incoming invoice ('I')
                            ' dated on or before the sale date, with a company filter only when
                            ' companyID is given. Ties on date are broken by the higher invoice
                            ' ID. The cost function's last argument is NULL here.
                            Dim dt As DataTable = sqlHelper.LoadDataTable("SELECT TOP 1 m.SupplierInvoiceID, 
m.SupplierInvoiceNo, p.PartnersID, p.PartnerName, m.InvoiceDate,
dbo.SupplierInvoiceDetailUnitCost(d.SupplierInvoiceDetailID, 0, 0, NULL) UnitCost
FROM SupplierInvoiceMaster m
JOIN SupplierInvoiceDetail d ON d.SupplierInvoiceID=m.SupplierInvoiceID
JOIN Partners p ON p.PartnersID=m.SupplierID
WHERE d.EntityID=@PARAM0
AND m.InvoiceType='I'
AND m.SecurityStatus <> 'REJECTED'
AND m.InvoiceDate<=@PARAM1
AND (@PARAM2 IS NULL OR @PARAM2=m.CompanyID)
ORDER BY m.InvoiceDate DESC, m.SupplierInvoiceID DESC",
                                                           False, componentID, saleDate, companyID)
                            If dt.Rows.Count > 0 Then
                                calc.BasePrice = New Price(calc, sqlHelper)
                                calc.BasePrice.SaleDate = saleDate
                                calc.BasePrice.PriceValue = CommonRes.GetDecimal(dt.Rows(0)("UnitCost"))
                                calc.BasePrice.Currency = "BGN"
                                calc.BasePrice.UnitCode = unitCode
                                calc.BasePrice.PriceListName = String.Format("Последна доставна стойност. Фактура {0} от {1:d}. Доставчик: {2} ", CommonRes.GetLong(dt.Rows(0)("SupplierInvoiceID")),
                                                                        CommonRes.GetDate(dt.Rows(0)("InvoiceDate")),
                                                                        CommonRes.GetStr(dt.Rows(0)("PartnerName")))
                                calc.IsPriceFixed = False

                                Exit For
                            End If
                        Case "LASTDELIVEREDVALUECUR"
                            ' Same query as LASTDELIVEREDVALUE, except that the sale date is
                            ' passed as the last argument to SupplierInvoiceDetailUnitCost. Both
                            ' cases show the same label text.
                            Dim dt As DataTable = sqlHelper.LoadDataTable("SELECT TOP 1 m.SupplierInvoiceID, 
m.SupplierInvoiceNo, p.PartnersID, p.PartnerName, m.InvoiceDate,
dbo.SupplierInvoiceDetailUnitCost(d.SupplierInvoiceDetailID, 0, 0, @PARAM1) UnitCost
FROM SupplierInvoiceMaster m
JOIN SupplierInvoiceDetail d ON d.SupplierInvoiceID=m.SupplierInvoiceID
JOIN Partners p ON p.PartnersID=m.SupplierID
WHERE d.EntityID=@PARAM0
AND m.InvoiceType='I'
AND m.SecurityStatus <> 'REJECTED'
AND m.InvoiceDate<=@PARAM1
AND (@PARAM2 IS NULL OR @PARAM2=m.CompanyID)
ORDER BY m.InvoiceDate DESC, m.SupplierInvoiceID DESC",
                                                           False, componentID, saleDate, companyID)
                            If dt.Rows.Count > 0 Then
                                calc.BasePrice = New Price(calc, sqlHelper)
                                calc.BasePrice.SaleDate = saleDate
                                calc.BasePrice.PriceValue = CommonRes.GetDecimal(dt.Rows(0)("UnitCost"))
                                calc.BasePrice.Currency = "BGN"
                                calc.BasePrice.UnitCode = unitCode
                                calc.BasePrice.PriceListName = String.Format("Последна доставна стойност. Фактура {0} от {1:d}. Доставчик: {2} ", CommonRes.GetLong(dt.Rows(0)("SupplierInvoiceID")),
                                                                        CommonRes.GetDate(dt.Rows(0)("InvoiceDate")),
                                                                        CommonRes.GetStr(dt.Rows(0)("PartnerName")))
                                calc.IsPriceFixed = False

                                Exit For
                            End If
                        Case "ENTITYGROUPS"
                            ' ENTITYGROUPS sums the prices of group components, one for each
                            ' entity group type marked IncludeInPrice, priced from this source's
                            ' price list. The label lists each addend, e.g. "10 BGN (A) + 5 BGN
                            ' (B)" for a total of 15.
                            Dim totalPrice As Decimal = 0
                            Dim totalPriceStr As String = String.Empty
                            Dim currentPriceSep As String = String.Empty
                            priceSourcesFilter = 
"DECLARE @Groups TABLE (ID INT)
INSERT INTO @Groups
SELECT dbo.ComponentEntityGroup(@PARAM0, egt.ID, NULL)  ID
FROM EntityGroupType egt
WHERE ISNULL(egt.IncludeInPrice, 0)=1

SELECT eg.ComponentID, eg.Name, dbo.FindComponentUnitPrice(@PARAM1, eg.ComponentID, @PARAM2, 1, 0, 0) AS Price FROM EntityGroup eg 
JOIN @Groups g ON g.ID=eg.ID"

                            ' Parameters: 0 component, 1 the source row's PriceListID, 2 sale
                            ' date. This reuses priceSourcesFilter, which is harmless because the
                            ' outer query has already run.
                            Dim groupPriceData = sqlHelper.LoadDataTable(priceSourcesFilter, False, componentID, priceSource("PriceListID"), saleDate)
                            Dim priceIsOK As Boolean
                            For Each dr As DataRow In groupPriceData.Rows
                                priceIsOK = True
                                totalPrice += CommonRes.GetDecimal(dr("Price"))
                                totalPriceStr += currentPriceSep + String.Format("{0} {1} ({2})", CommonRes.GetDecimal(dr("Price")), CommonRes.GetStr(priceSource("Currency")), CommonRes.GetStr(dr("Name")))
                                currentPriceSep = " + "
                            Next
                            ' The source counts as found once at least one group row has been
                            ' read, even when the prices sum to zero.
                            If priceIsOK Then
                                calc.BasePrice = New Price(calc, sqlHelper)
                                calc.BasePrice.SaleDate = saleDate
                                calc.BasePrice.PriceValue = totalPrice
                                calc.BasePrice.Currency = CommonRes.GetStr(priceSource("Currency"))
                                calc.BasePrice.UnitCode = unitCode
                                calc.BasePrice.PriceListName = totalPriceStr
                                calc.IsPriceFixed = False
                                Exit For
                            End If
                        Case "SUBCOMPONENTS"
                            ' SUBCOMPONENTS sums child price times quantity over structure lines
                            ' flagged AddPrice. compInfo is reused for the child list; the
                            ' component's own attributes were already copied into calc.
                            Dim sumPrice As Decimal
                            Dim subPriceListName As String = String.Empty
                            Dim separator As String = String.Empty
                            priceSourcesFilter = 
"SELECT cs.ChildID, cs.Quantity, f.Text AS Quantity_FormulaText FROM ComponentStructure cs
LEFT JOIN FormulaDef f ON f.ID=cs.Quantity_FormulaID
WHERE cs.ParentID=@PARAM0 AND ISNULL(cs.AddPrice, 0)=1"

                            compInfo = sqlHelper.LoadDataTable(priceSourcesFilter, False, componentID)
                            For Each drInfo As DataRow In compInfo.Rows
                                Dim qty2 As Decimal = 0
                                ' A quantity formula is evaluated with the stored quantity
                                ' available as Value_QtyInParent. Without a formula, the stored
                                ' quantity is used as is.
                                If Not String.IsNullOrEmpty(CommonRes.GetStr(drInfo("Quantity_FormulaText"))) Then
                                    Dim calcQ As New BaseFormulaCalc(sqlHelper)
                                    calcQ.Value_QtyInParent = CommonRes.GetDecimal(drInfo("Quantity"))
                                    qty2 = calcQ.EvaluateDouble(CommonRes.GetStr(drInfo("Quantity_FormulaText")))
                                Else
                                    qty2 = CommonRes.GetDecimal(drInfo("Quantity"))
                                End If
                                ' Each child is priced through TryFindSalePriceValue with the same
                                ' profile and partner, but with no quantity and no unit, so the
                                ' child defaults to one unit in its own unit. A child that cannot
                                ' be priced contributes 0.
                                Dim unitPrice As Decimal = TryFindSalePriceValue(sqlHelper, priceProfileID, partnersID, warehouseMasterID, drInfo("ChildID"), currency, saleDate, Nothing, Nothing, companyID)
                                sumPrice += unitPrice * qty2
                                ' Breakdown line for each child. For example, quantity 2 at 3.5
                                ' gives "2.0000 * 3.500 = 7.00 EUR (child)". With quantity 1 only
                                ' the unit price, currency and child ID are shown.
                                If qty2 <> 1 Then
                                    subPriceListName += String.Format("{0}{1:n4} * {2:n3} =    {3:n2} {4} ({5})", separator, CommonRes.GetDecimal(qty2), unitPrice, CommonRes.GetDecimal(qty2) * unitPrice, currency, drInfo("ChildID"))
                                Else
                                    subPriceListName += String.Format("{0}{1:n3} {2} ({3})", separator, unitPrice, currency, drInfo("ChildID"))
                                End If
                                separator = Environment.NewLine
                            Next
                            subPriceListName = "Сума от цените на компонентите си: " + Environment.NewLine + subPriceListName

                            ' A zero total skips this source and the loop moves on. The currency
                            ' is the source row's Currency, not the requested one.
                            If sumPrice <> 0 Then
                                calc.BasePrice = New Price(calc, sqlHelper)
                                calc.BasePrice.SaleDate = saleDate
                                calc.BasePrice.PriceValue = sumPrice
                                calc.BasePrice.Currency = CommonRes.GetStr(priceSource("Currency"))
                                calc.BasePrice.UnitCode = unitCode
                                calc.BasePrice.PriceListName = subPriceListName
                                calc.IsPriceFixed = False
                                Exit For
                            End If
                        Case Else


                            ' Remaining source types are price lists. The DELIVERYPRICELISTS and
                            ' DELIVERYPRICELISTSAL types add the source's CostMarginPct on top of
                            ' the list price.
                            Dim calcMarginPct As Boolean = sourceType.ToUpper() = "DELIVERYPRICELISTS" OrElse sourceType.ToUpper() = "DELIVERYPRICELISTSAL"
                            If CommonRes.GetInt(priceSource("PriceListID")) > 0 Then
                                ' When the profile is of type "P" and a partner was given, only
                                ' sources whose PartnersID equals the partner qualify. Otherwise
                                ' every price-list source is eligible.
                                If Not calcByPricelist OrElse Not partnersID.HasValue OrElse CommonRes.GetInt(priceSource("PartnersID")) = partnersID Then
                                    Dim accValue As Decimal
                                    ' The price comes from the database function with directPrice
                                    ' True, no subcomponent prices and no class-based price group.
                                    accValue = FindComponentUnitPrice(sqlHelper, priceSource("PriceListID"), componentID, saleDate,
                                                                     True, False, False)
                                    If accValue > 0 Then
                                        calc.BasePrice = New Price(calc, sqlHelper)
                                        calc.BasePrice.SaleDate = saleDate
                                        If calcMarginPct Then
                                            ' Margin example: a list price of 100 with
                                            ' CostMarginPct 15 gives 100 × 115 / 100 = 115.
                                            calc.BasePrice.PriceValue = CDbl(accValue) * (100 + CommonRes.GetDbl(priceSource("CostMarginPct"))) / 100.0
                                        Else
                                            calc.BasePrice.PriceValue = accValue
                                        End If
                                        calc.BasePrice.Currency = CommonRes.GetStr(priceSource("Currency"))
                                        If Not priceSource.IsNull("PriceListID") Then
                                            calc.BasePrice.PriceListID = CommonRes.GetInt(priceSource("PriceListID"))
                                        Else
                                            calc.BasePrice.UnitCode = unitCode
                                        End If
                                        calc.BasePrice.PriceListName = CommonRes.GetStr(priceSource("Name"))
                                        ' The price is fixed only when a price list was pinned
                                        ' through the profile details. A fixed price skips the
                                        ' profile detail corrections below.
                                        calc.IsPriceFixed = priceListID.HasValue
                                        If calcMarginPct AndAlso CommonRes.GetDbl(priceSource("CostMarginPct")) > 0 Then
                                            calc.BasePrice.Notes = String.Format("Коеф. надценка за доставка - {0:n2}%. {1:n2} + {2:n2}% = {3:n2}", CommonRes.GetDbl(priceSource("CostMarginPct")),
                                                                                 accValue, CommonRes.GetDbl(priceSource("CostMarginPct")), calc.BasePrice.PriceValue)
                                        End If
                                        Exit For
                                    End If
                                End If

                            End If
                    End Select
                Next
            End If
            ' With still no price, the parent profile is tried recursively with no partner. Its
            ' whole result becomes the base, so the parent's corrections sit under this profile's
            ' corrections.
            If (calc.PriceValue Is Nothing) AndAlso (priceProfile.Rows.Count > 0 AndAlso Not priceProfile.Rows(0).IsNull("ParentPriceProfileID")) Then
                Dim foundBasePrice = FindSalePrice(sqlHelper, priceProfile.Rows(0)("ParentPriceProfileID"), Nothing, warehouseMasterID, componentID, currency, saleDate, saleQty, unitCode, companyID)
                If foundBasePrice IsNot Nothing Then
                    calc.BasePrice = foundBasePrice
                End If
            End If
        End If

        ' Correction fields are copied from each detail row in turn. When several rows exist, the
        ' values of the last row remain.
        If Not calc.IsPriceFixed Then
            For Each drPriceProfileDetail As DataRow In priceProfileDetails.Rows
                calc.PriceProfileDetailID = CommonRes.GetInt(drPriceProfileDetail("PriceProfileDetailID"))
                calc.CorrectionAmount = CommonRes.GetDecimal(drPriceProfileDetail("CorrectionAmount"))
                calc.CorrectionCurrency = CommonRes.GetStr(drPriceProfileDetail("CorrectionCurrency"))
                calc.CorrectionPercent = CommonRes.GetDecimal(drPriceProfileDetail("CorrectionPercent"))
            Next
        End If

        ' Warehouse or partner details wrap calc in an outer Price, and calc becomes its
        ' BasePrice. This runs for non-fixed prices or when IsCurrentPriceFixed is set. As above,
        ' the last detail row's correction values remain.
        If Not calc.IsPriceFixed OrElse calc.IsCurrentPriceFixed Then
            If priceProfileItem IsNot Nothing AndAlso priceProfileItem.Rows.Count > 0 Then
                Dim calcByWarehouse As New Price(Nothing, sqlHelper)
                calcByWarehouse.BasePrice = calc
                calcByWarehouse.Currency = currency
                calcByWarehouse.ComponentID = componentID
                calcByWarehouse.SaleQty = saleQty
                calcByWarehouse.SaleDate = saleDate
                calcByWarehouse.PartnersID = partnersID
                calcByWarehouse.UnitCode = unitCode

                For Each drPriceProfileDetail As DataRow In priceProfileItem.Rows
                    calcByWarehouse.PriceProfileDetailID = CommonRes.GetInt(drPriceProfileDetail("PriceProfileDetailID"))
                    calcByWarehouse.CorrectionAmount = CommonRes.GetDecimal(drPriceProfileDetail("CorrectionAmount"))
                    calcByWarehouse.CorrectionCurrency = CommonRes.GetStr(drPriceProfileDetail("CorrectionCurrency"))
                    calcByWarehouse.CorrectionPercent = CommonRes.GetDecimal(drPriceProfileDetail("CorrectionPercent"))
                    calcByWarehouse.MinCorrectionPercent = CommonRes.GetDecimal(drPriceProfileDetail("MinCorrectionPercent"))
                    calcByWarehouse.MaxCorrectionPercent = CommonRes.GetDecimal(drPriceProfileDetail("MaxCorrectionPercent"))
                Next
                ' From here on calc is the wrapper, so the caller receives the outer layer and
                ' reaches the inner price through BasePrice.
                calc = calcByWarehouse
            End If
        End If


        ' Walks the chain from the outside in and collects each level's PriceProfileDetailID. If a
        ' level's BasePrice carries a detail ID already seen at this or an outer level, that
        ' level's corrections are cleared. For example, a wrapper with detail 7 over a base with
        ' detail 7 applies detail 7 only once, at the inner level.
        Dim iterPrice As Price = calc
        Dim purePriceProfileDetailsList As New List(Of Integer)
        While iterPrice IsNot Nothing
            If iterPrice.PriceProfileDetailID.HasValue Then
                purePriceProfileDetailsList.Add(iterPrice.PriceProfileDetailID.Value)
            End If
            If iterPrice.BasePrice IsNot Nothing Then
                If (purePriceProfileDetailsList.Contains(iterPrice.BasePrice.PriceProfileDetailID.GetValueOrDefault())) Then
                    iterPrice.CorrectionAmount = Nothing
                    iterPrice.CorrectionPercent = Nothing
                    iterPrice.CorrectionCurrency = Nothing
                End If
            End If
            iterPrice = iterPrice.BasePrice
        End While
        Return calc
    End Function

    ''' <summary>
    ''' Same arguments as FindSalePrice. Any exception is swallowed and turned into Nothing, so
    ''' callers must treat Nothing both as "not found" and as "failed".
    ''' </summary>
    Public Shared Function TryFindSalePrice(ByVal sqlHelper As MSSqlHelper, ByVal priceProfileID As Integer?, ByVal partnersID As Integer?, ByVal warehouseMasterID As Integer?, ByVal componentID As String, ByVal currency As String, ByVal saleDate As Date?, ByVal saleQty As Double?, ByVal unitCode As String, ByVal companyID As Integer?) As Price
        Try
            Return FindSalePrice(sqlHelper, priceProfileID, partnersID, warehouseMasterID, componentID, currency, saleDate, saleQty, unitCode, companyID)
        Catch ex As Exception
            'momentalno prosto vry6tame null, vypro6to, deto go izpolzva blokira da si napravi 2 vyzova za cena
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the price-group component from dbo.GetComponentPriceGroup, or an empty string when
    ''' the query returns no row. An empty result tells FindSalePrice that no price-group step
    ''' applies.
    ''' </summary>
    Private Shared Function GetPriceGroupComponentID(ByVal sqlHelper As MSSqlHelper, ByVal componentID As String) As String
        Dim dt As DataTable = sqlHelper.LoadDataTable("SELECT dbo.GetComponentPriceGroup(@PARAM0) AS ComponentID", False, componentID)
        If dt.Rows.Count > 0 Then
            Return CommonRes.GetStr(dt.Rows(0)("ComponentID"))
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Thin wrapper over the database function dbo.FindComponentUnitPrice with the same flags.
    ''' FindSalePrice uses it for price-list sources.
    ''' </summary>
    Public Shared Function FindComponentUnitPrice(ByVal sqlHelper As MSSqlHelper, ByVal priceListID As Integer, ByVal componentID As String, ByVal cutDate As Date,
                                                  ByVal directPrice As Boolean, ByVal includeSubcomponentPrices As Boolean, ByVal useClassAsPriceGroup As Boolean) As Double
        Const query = "SELECT dbo.FindComponentUnitPrice(@PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5)"
        Return CommonRes.GetDbl(sqlHelper.ExecuteScalar(query, priceListID, componentID, cutDate, directPrice, includeSubcomponentPrices, useClassAsPriceGroup))
    End Function
    ''' <summary>
    ''' Computes a unit price in code. Steps: an optional sum of subcomponent prices, a price-list
    ''' row for the component or its price group, selection of the first matching row (with control
    ''' formulas where present), division by PriceQty plus the row's price formula, the price list's
    ''' global formula, and finally the subcomponent sum added on.
    ''' </summary>
    Public Shared Function FindComponentUnitPriceInternal(ByVal msSql As MSSqlHelper, ByVal priceListID As Integer, ByVal componentID As String, ByVal cutDate As Date,
                                                  ByVal directPrice As Boolean, ByVal includeSubcomponentPrices As Boolean, ByVal useClassIdAsPriceGroup As Boolean, ByVal qty As Double) As Double?
        Dim prices As DataTable
        Dim firstPrice As DataRow = Nothing
        Dim result As Double
        Dim priceGroupComponentID As String = String.Empty
        Dim formulaCalc As BaseFormulaCalc = New BaseFormulaCalc(msSql)
        formulaCalc.CurrencyDate = cutDate
        Dim subPrice As Double? = Nothing
        ' The subcomponent sum is computed first because the early returns below hand it back when
        ' the component itself has no price rows. Recursion uses qty 0 for children.
        If includeSubcomponentPrices Then
            subPrice = FindSubcomponentUnitPrice(msSql, priceListID, componentID, cutDate, directPrice, useClassIdAsPriceGroup)
        End If
        Dim dtCompInfo As DataTable = msSql.LoadDataTable("SELECT Type, ClassID FROM Component WHERE ID=@PARAM0", False, componentID)
        Dim compType As Integer
        Dim compClassID As String
        ' A component missing from Component is treated as type 2 and uses its own ID as class.
        ' This lets IDs that are classes or groups still be priced.
        If dtCompInfo.Rows.Count = 0 Then
            compType = 2
            compClassID = componentID
        Else
            compType = CommonRes.GetInt(dtCompInfo.Rows(0)("Type"))
            compClassID = CommonRes.GetStr(dtCompInfo.Rows(0)("ClassID"))
        End If

        ' Components of type 9 and direct-price requests skip price-group resolution.
        ' useClassIdAsPriceGroup falls back to the ClassID only when no group was found.
        If compType <> 9 AndAlso Not directPrice Then
            priceGroupComponentID = GetComponentPriceGroupInternal(msSql, componentID)
            If useClassIdAsPriceGroup AndAlso String.IsNullOrWhiteSpace(priceGroupComponentID) Then
                priceGroupComponentID = compClassID
            End If
        End If
        If String.IsNullOrWhiteSpace(priceGroupComponentID) Then
            priceGroupComponentID = componentID
        End If
        ' Rows for the component itself take precedence. Group rows are looked up only when the
        ' component has none, and with no rows at all the subcomponent sum (possibly Nothing) is
        ' returned.
        prices = FindComponentInPriceList(msSql, priceListID, componentID, cutDate, qty)
        If prices.Rows.Count = 0 Then
            If Not String.IsNullOrWhiteSpace(priceGroupComponentID) Then
                prices = FindComponentInPriceList(msSql, priceListID, priceGroupComponentID, cutDate, qty)
                If prices.Rows.Count = 0 Then
                    Return subPrice
                End If
            Else
                Return subPrice
            End If
        End If
        Dim hasFormula As Boolean = False
        ' If any candidate row has a control or price formula, the component's data and attributes
        ' are loaded into formulaCalc once, before rows are evaluated.
        For Each dr As DataRow In prices.Rows
            If Not String.IsNullOrWhiteSpace(CommonRes.GetStr(dr("ControlFormula"))) OrElse Not String.IsNullOrWhiteSpace(CommonRes.GetStr(dr("PriceFormula"))) Then
                hasFormula = True
            End If
        Next
        If hasFormula Then
            Dim dt As DataTable = msSql.LoadDataTable("SELECT * FROM Component WHERE ID=@PARAM0", False, componentID)
            Dim _compAttrs As DataTable = GetCompAttributes(msSql, componentID)
            formulaCalc.AttrData = _compAttrs
            formulaCalc.Value_ClassID = CommonRes.GetStr(dt.Rows(0)("ClassID"))
            formulaCalc.Value_ComponentCode = CommonRes.GetStr(dt.Rows(0)("Name"))
            formulaCalc.Value_ComponentDesription = CommonRes.GetStr(dt.Rows(0)("Description"))
            formulaCalc.Value_ComponentDesription2 = CommonRes.GetStr(dt.Rows(0)("DescriptionEng"))
            formulaCalc.Value_ComponentType = CommonRes.GetInt(dt.Rows(0)("Type"))
        End If

        ' A row whose ComponentID is the component or its group is taken at once. Any other row
        ' qualifies only when formulas exist and its ControlFormula is empty or true, evaluated
        ' with Control_Value1..5 exposed as _cv1.._cv5. When no row qualifies, result stays 0.
        For Each dr As DataRow In prices.Rows
            If CommonRes.GetStr(dr("ComponentID")) = componentID OrElse CommonRes.GetStr(dr("ComponentID")) = priceGroupComponentID Then
                firstPrice = dr
                Exit For
            Else
                If hasFormula Then
                    formulaCalc.Variables.Clear()
                    formulaCalc.Variables.Add("_cv1", dr("Control_Value1").ToString)
                    formulaCalc.Variables.Add("_cv2", dr("Control_Value2").ToString)
                    formulaCalc.Variables.Add("_cv3", dr("Control_Value3").ToString)
                    formulaCalc.Variables.Add("_cv4", dr("Control_Value4").ToString)
                    formulaCalc.Variables.Add("_cv5", dr("Control_Value5").ToString)

                    If String.IsNullOrWhiteSpace(CommonRes.GetStr(dr("ControlFormula"))) OrElse formulaCalc.EvaluateBool(CommonRes.GetStr(dr("ControlFormula"))) Then
                        firstPrice = dr
                        Exit For
                    End If
                End If
            End If
        Next

        If firstPrice IsNot Nothing Then
            ' The price is stored per PriceQty. For example, Price 50 for PriceQty 10 gives 5 per
            ' unit. A PriceQty of 0 counts as 1, and the row's price formula result is added to
            ' the per-unit value.
            Dim priceQty As Integer = CommonRes.GetDbl(firstPrice("PriceQty"))
            If priceQty = 0 Then
                priceQty = 1
            End If
            result += CommonRes.GetDoubleOrEmpty(firstPrice("Price")) / priceQty
            If Not String.IsNullOrWhiteSpace(CommonRes.GetStr(firstPrice("PriceFormula"))) Then
                result += formulaCalc.EvaluateDouble(CommonRes.GetStr(firstPrice("PriceFormula")))
            End If
        End If
        ' The price list's global formula adjusts the result using the operator from the
        ' PriceListGlobalFormulaOperation preference, "*" by default. For example, 5 with a
        ' formula value of 1.2 and "*" becomes 6. An unrecognised operator leaves the result
        ' unchanged.
        Dim globalFormula As String = CommonRes.GetStr(msSql.ExecuteScalar("SELECT f.Text FROM PriceListHeader h
JOIN FormulaDef f ON f.ID=h.GlobalFormulaID
WHERE h.ID=@PARAM0", priceListID))
        If Not String.IsNullOrWhiteSpace(globalFormula) Then
            Dim globalOperation As String = CommonRes.GetStr(msSql.ExecuteScalar("SELECT Value FROM appmgr.tblPreferences WHERE Name='PriceListGlobalFormulaOperation'"))
            If String.IsNullOrWhiteSpace(globalOperation) Then
                globalOperation = "*"
            End If
            If Not String.IsNullOrWhiteSpace(globalFormula) Then
                If globalOperation = "*" Then
                    result *= formulaCalc.EvaluateDouble(globalFormula)
                ElseIf globalOperation = "+" Then
                    result += formulaCalc.EvaluateDouble(globalFormula)
                ElseIf globalOperation = "-" Then
                    result -= formulaCalc.EvaluateDouble(globalFormula)
                ElseIf globalOperation = "/" Then
                    result /= formulaCalc.EvaluateDouble(globalFormula)
                End If
            End If
        End If
        ' The subcomponent sum is added after the global formula, so the global formula does not
        ' scale it. For example, 6 plus 4 from children returns 10.
        If subPrice.HasValue Then
            result += subPrice.Value
        End If
        Return result
    End Function
    ''' <summary>
    ''' Sums quantity × unit price over children flagged AddPrice, recursing with
    ''' includeSubcomponentPrices True so grandchildren are included. Children with no price are
    ''' skipped, and Nothing is returned when no child had a price.
    ''' </summary>
    Public Shared Function FindSubcomponentUnitPrice(ByVal msSql As MSSqlHelper, ByVal priceListID As Integer, ByVal componentID As String, ByVal cutDate As Date, ByVal directPrice As Boolean, ByVal useClassIdAsPriceGroup As Boolean) As Double?
        Dim dt As DataTable = GetChildComponentsWithIncludedPrices(msSql, componentID)
        Dim result As Double?
        Dim qty As Double = 1
        Dim subPrice As Double?
        For Each dr As DataRow In dt.Rows
            qty = CommonRes.GetDbl(dr("Quantity"))
            subPrice = FindComponentUnitPriceInternal(msSql, priceListID, CommonRes.GetStr(dr("ID")), cutDate, directPrice, True, useClassIdAsPriceGroup, 0)
            If subPrice.HasValue Then
                result = result.GetValueOrDefault() + qty * subPrice.Value
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' Attribute rows of one component from exact.ComponentAttr. FindComponentUnitPriceInternal
    ''' assigns them to formulaCalc.AttrData before evaluating price-list formulas.
    ''' </summary>
    Public Shared Function GetCompAttributes(ByVal msSql As MSSqlHelper, ByVal compID As String) As DataTable
        Const compAttrQuery = "select * from exact.ComponentAttr where ComponentID=@PARAM0"
        Return msSql.LoadDataTable(compAttrQuery, False, compID)
    End Function

    ''' <summary>
    ''' Child components whose structure line has AddPrice set, with the quantity from that line.
    ''' FindSubcomponentUnitPrice relies on the ID and Quantity columns.
    ''' </summary>
    Public Shared Function GetChildComponentsWithIncludedPrices(ByVal sqlHelper As MSSqlHelper, ByVal parentID As String) As DataTable
        Const query As String = "SELECT c.ID as ID,cs.Quantity 
FROM ComponentStructure cs INNER JOIN Component c ON cs.ChildID=c.ID AND cs.ParentID=@PARAM0 
WHERE ISNULL(AddPrice, 0)=1"
        Return sqlHelper.LoadDataTable(query, False, parentID)
    End Function

    ''' <summary>
    ''' Price rows valid at cutDate for the given quantity, from exact.fPriceToDateForComponent. The
    ''' texts of the control and price formulas are joined in as ControlFormula and PriceFormula.
    ''' </summary>
    Public Shared Function FindComponentInPriceList(ByVal sqlHelper As MSSqlHelper, ByVal priceListID As Integer, ByVal componentID As String, ByVal cutDate As Date, ByVal qty As Double) As DataTable
        Const query As String = "SELECT p2c.*, f1.Text as ControlFormula, f2.Text as PriceFormula 
        FROM exact.fPriceToDateForComponent(@PARAM0, @PARAM1, @PARAM2, @PARAM3) p2c
        LEFT JOIN FormulaDef f1 on f1.ID=p2c.Control_FormulaID
        LEFT JOIN FormulaDef f2 on f2.ID=p2c.Price_FormulaID"

        Return sqlHelper.LoadDataTable(query, False, priceListID, componentID, cutDate, qty)
    End Function

    ''' <summary>
    ''' Tries the overload with matchByClass True first and the False one only when the first
    ''' returns an empty string.
    ''' </summary>
    Public Shared Function GetComponentPriceGroupInternal(ByVal msSql As MSSqlHelper, ByVal componentID As String) As String
        Dim priceGroup As String = GetComponentPriceGroupInternal(msSql, componentID, True)
        If String.IsNullOrEmpty(priceGroup) Then
            priceGroup = GetComponentPriceGroupInternal(msSql, componentID, False)
        End If
        Return priceGroup
    End Function

    ''' <summary>
    ''' Returns the first non-proposed PriceGroup membership of the component. Components of type 9
    ''' never match, and an empty string comes back when nothing is found.
    ''' </summary>
    Public Shared Function GetComponentPriceGroupInternal(ByVal msSql As MSSqlHelper, ByVal componentID As String, ByVal matchByClass As Boolean) As String
        Const query As String = "SELECT TOP 1 pg.ID FROM ComponentEntityGroups g 
JOIN EntityGroup eg on eg.ID=g.EntityGroupID
JOIN Component pg on pg.ID=eg.ComponentID
JOIN Component c on c.ID=@PARAM0
WHERE c.Type<>9 AND g.ComponentID=@PARAM0 AND g.EntityGroupType='PriceGroup' AND g.IsProposed=0"
        Return CommonRes.GetStr(msSql.ExecuteScalar(query, componentID))
    End Function

    ''' <summary>
    ''' CROSS APPLY returns only active headers of the given type that have a price for the
    ''' component at priceToDate. OUTER APPLY (allPricesLists) returns every active header of that
    ''' type, with null price columns where the component is absent.
    ''' </summary>
    Public Shared Function FindComponentPriceListPrices(ByVal sqlHelper As MSSqlHelper, ByVal componentID As String, ByVal priceToDate As Date, ByVal priceListType As String, ByVal allPricesLists As Boolean) As DataTable
        Dim query As String
        Dim joinType As String = "CROSS"
        If allPricesLists Then
            joinType = "OUTER"
        End If
        query = String.Format("SELECT h.ID as PriceListHeaderID, h.Name, h.Currency, cp.Price, cp.StartDate, cp.ValidTo, @PARAM0 AS ComponentID  FROM PriceListHeader h 
{0} APPLY (SELECT p.* FROM exact.fPricesToDate(@PARAM1) p
WHERE p.PriceListID=h.ID AND p.ComponentID=@PARAM0) cp
WHERE h.Status=1 AND h.Type=@PARAM2", joinType)

        Return sqlHelper.LoadDataTable(query, False, componentID, priceToDate, priceListType)
    End Function

    ''' <summary>
    ''' Entries of the component in active sale price lists (Type 'S', Status 1). This is the only
    ''' call here that passes True as the second LoadDataTable argument.
    ''' </summary>
    Public Shared Function FindComponentActiveSalePrices(ByVal sqlHelper As MSSqlHelper, ByVal componentID As String) As DataTable
        Const query As String = "SELECT p2c.* FROM PriceList2Component p2c
    JOIN PriceListHeader h ON h.ID=p2c.PriceListID
    WHERE 
    p2c.ComponentID=@PARAM0
    AND h.Type='S' 
    AND h.Status=1"
        Return sqlHelper.LoadDataTable(query, True, componentID)
    End Function

    ''' <summary>
    ''' Landed unit cost of one supplier invoice line: UC = X_BGN + T (+ VAT) + Add_S + Add_I. It
    ''' returns the value together with a multi-line breakdown using the same symbols. A
    ''' non-positive ID, or no single matching detail row, gives (0, empty).
    ''' </summary>
    Public Shared Function CalculateSupplierInvoiceDetailUnitCost(ByVal sqlHelper As MSSqlHelper, ByVal supplierInvoiceDetailID As Integer, ByVal includeVAT As Boolean, ByVal awaysIncludeSameInvoiceServices As Boolean, ByVal currencyRateDate As DateTime?) As Tuple(Of Double, String)
        If supplierInvoiceDetailID <= 0 Then
            Return New Tuple(Of Double, String)(0, String.Empty)
        End If
        Dim result As Double
        Dim x_bgn As Decimal
        Dim entityType As String
        Dim x_curr As Decimal
        Dim customAmount As Decimal = 0
        Dim vatAmount As Decimal = 0
        Dim customEntryDetailID As Integer

        Dim cr As Decimal
        Dim servs As Decimal
        Dim servsBGN As Decimal
        Dim g_t As Decimal
        Dim currencyID As String
        Dim query As String
        ' Customs entry linked to the invoice line. It supplies the per-unit duty and VAT below.
        customEntryDetailID = CommonRes.GetInt(sqlHelper.ExecuteScalar("SELECT ID FROM CustomsEntryDetail WHERE InvoiceDetailID=@PARAM0", supplierInvoiceDetailID))

        query = "SELECT SupplierInvoiceID, UnitPrice, EntityType FROM SupplierInvoiceDetail WHERE SupplierInvoiceDetailID=@PARAM0"
        Dim dt As DataTable = sqlHelper.LoadDataTable(query, False, supplierInvoiceDetailID)
        If dt.Rows.Count <> 1 Then
            Return New Tuple(Of Double, String)(0, String.Empty)
        End If
        Dim supplierInvoiceID As Integer = CommonRes.GetInt(dt.Rows(0)("SupplierInvoiceID"))
        x_curr = CommonRes.GetDecimal(dt.Rows(0)("UnitPrice"))
        entityType = CommonRes.GetStr(dt.Rows(0)("EntityType"))
        ' The currency rate is the invoice's stored rate (null becomes 1), or the sell rate at
        ' currencyRateDate when a date is given. That date is passed as @PARAM1 in both cases but
        ' used only by the second query.
        If Not currencyRateDate.HasValue Then
            query = "SELECT isnull(CurrencyRate, 1) FROM SupplierInvoiceMaster WHERE SupplierInvoiceID=@PARAM0"
        Else
            query = "SELECT exact.fGetCurencyRateSell(m.CurrencyID, @PARAM1) FROM SupplierInvoiceMaster m
WHERE m.SupplierInvoiceID=@PARAM0"
        End If
        cr = CommonRes.GetDecimal(sqlHelper.ExecuteScalar(query, supplierInvoiceID, currencyRateDate))
        query = "SELECT CurrencyID FROM SupplierInvoiceMaster WHERE SupplierInvoiceID=@PARAM0"
        currencyID = CommonRes.GetStr(sqlHelper.ExecuteScalar(query, supplierInvoiceID))

        ' Converts the invoice unit price to BGN. For example, 10 at a rate of 2 gives 20.
        x_bgn = x_curr * cr
        If customEntryDetailID >= 0 Then
            ' Duty and VAT per unit are the customs entry amounts divided by that entry's Qty.
            query = "SELECT ced.CustomAmount / ced.Qty FROM CustomsEntryDetail ced WHERE ced.ID=@PARAM0"
            customAmount = CommonRes.GetDecimal(sqlHelper.ExecuteScalar(query, customEntryDetailID))
            query = "SELECT ced.VATAmount / ced.Qty FROM CustomsEntryDetail ced WHERE ced.ID=@PARAM0"
            vatAmount = CommonRes.GetDecimal(sqlHelper.ExecuteScalar(query, customEntryDetailID))
        End If
        ' With awaysIncludeSameInvoiceServices, the service total St is the other 'Mats' lines of
        ' the invoice (only when this line is not 'Mats'), and the goods total Gt is the 'Comp'
        ' and 'Matl' lines. Otherwise St is the other transport lines and Gt the non-transport
        ' lines.
        If awaysIncludeSameInvoiceServices Then
            If entityType <> "Mats" Then
                query = "SELECT SUM(Qty * UnitPrice) FROM SupplierInvoiceDetail 
    WHERE SupplierInvoiceID=@PARAM0 AND EntityType='Mats' AND SupplierInvoiceDetailID<>@PARAM1"
                servs = CommonRes.GetDecimal(sqlHelper.ExecuteScalar(query, supplierInvoiceID, supplierInvoiceDetailID))
                servsBGN = servs * cr
            End If
            query = "SELECT SUM(Qty * UnitPrice) FROM SupplierInvoiceDetail 
    WHERE SupplierInvoiceID=@PARAM0 AND EntityType IN ('Comp', 'Matl')"
            g_t = CommonRes.GetDecimal(sqlHelper.ExecuteScalar(query, supplierInvoiceID))
        Else
            query = "SELECT SUM(Qty * UnitPrice) FROM SupplierInvoiceDetail 
    WHERE SupplierInvoiceID=@PARAM0 AND ISNULL(IsTransport, 0)=1 AND SupplierInvoiceDetailID<>@PARAM1"

            servs = CommonRes.GetDecimal(sqlHelper.ExecuteScalar(query, supplierInvoiceID, supplierInvoiceDetailID))
            servsBGN = servs * cr

            query = "SELECT SUM(Qty * UnitPrice) FROM SupplierInvoiceDetail 
    WHERE SupplierInvoiceID=@PARAM0 AND ISNULL(IsTransport, 0)=0"

            g_t = CommonRes.GetDecimal(sqlHelper.ExecuteScalar(query, supplierInvoiceID))
        End If

        ' P is this line's amount in invoice currency and Q its quantity. A zero quantity stops
        ' here with a message, since later steps divide by Q.
        query = "SELECT Qty * UnitPrice FROM SupplierInvoiceDetail 
WHERE SupplierInvoiceDetailID=@PARAM0"
        Dim p As Decimal = CommonRes.GetDecimal(sqlHelper.ExecuteScalar(query, supplierInvoiceDetailID))

        query = "SELECT Qty FROM SupplierInvoiceDetail 
WHERE SupplierInvoiceDetailID=@PARAM0"
        Dim q As Decimal = CommonRes.GetDecimal(sqlHelper.ExecuteScalar(query, supplierInvoiceDetailID))

        If q = 0 Then
            Return New Tuple(Of Double, String)(0, "Нулево количество във фактурата")
        End If
        Dim c As Decimal
        ' C is this line's share of the extra costs. 'Mats' lines get no share. Others get P/Gt,
        ' or 1 when Gt is not positive. For example, P 250 of Gt 1000 gives C 0.25.
        If entityType = "Mats" Then
            c = 0
        Else
            If g_t > 0 Then
                c = p / g_t
            Else
                c = 1
            End If
        End If


        ' It is the total of the additional expense invoices linked to this invoice. With VAT it
        ' is their gross amount times each invoice's rate; without VAT it is the linked Amount.
        If includeVAT Then
            query = "SELECT sum((m.InvAmtPlusDisc + m.VATAmt) * isnull(m.CurrencyRate, 0)) FROM AddExpSupplInv a
    JOIN SupplierInvoiceMaster m on m.SupplierInvoiceID=a.AddExpInvoiceID
    WHERE a.MainInvoiceID=@PARAM0"
        Else
            query = "SELECT sum(a.Amount) FROM AddExpSupplInv a
    JOIN SupplierInvoiceMaster m on m.SupplierInvoiceID=a.AddExpInvoiceID
    WHERE a.MainInvoiceID=@PARAM0"
        End If
        Dim it As Decimal = CommonRes.GetDecimal(sqlHelper.ExecuteScalar(query, supplierInvoiceID))

        Dim add_i As Decimal
        Dim add_s As Decimal

        ' Worked example: It 100, C 0.25, Q 10 gives Add_I 2.5. St_BGN 40 gives Add_S 1. With
        ' X_BGN 20 and duty 0.5, UC without VAT is 24.
        add_i = it * c / q
        add_s = servsBGN * c / q
        Dim add_all As Decimal = add_i + add_s

        If includeVAT Then
            result = x_bgn + customAmount + vatAmount + add_all
        Else
            result = x_bgn + customAmount + add_all

        End If


        ' The breakdown reports every intermediate value under the symbol used in the formula, so
        ' a user can check the result line by line.
        Dim sb As New Text.StringBuilder
        sb.AppendLine(String.Format("(X) - Единична цена по фактура: {0:n4} {1}", x_curr, currencyID))
        If currencyRateDate.HasValue Then
            sb.AppendLine(String.Format("(Cr) - Валутен курс прдава на {0} към {1:d}: {2:n5} лв.", currencyID, currencyRateDate, cr))
        Else
            sb.AppendLine(String.Format("(Cr) - Валутен курс на {0} от фактура: {1:n5} лв.", currencyID, cr))
        End If
        sb.AppendLine(String.Format("(X_BGN) - Единична цена по фактура (лв.): {0:n4} лв.", x_bgn))
        sb.AppendLine(String.Format("(T) - Мито на брой: {0:n4} лв.", customAmount))
        If includeVAT Then
            sb.AppendLine(String.Format("(VAT) - ДДС на брой: {0:n4} лв.", vatAmount))
        End If
        If servs <> 0 AndAlso entityType <> "Mats" Then
            sb.AppendLine(String.Format("(St) - Общо разходи за услуги описани във фактурата: {0:n2} {1}", servs, currencyID))
            sb.AppendLine(String.Format("(St_BGN) - Общо разходи за услуги описани във фактурата (лв.): {0:n2} лв.", servsBGN))
        End If
        sb.AppendLine(String.Format("(It) - Общо разходи по допълнителни фактури (лв.): {0:n2} лв.", it))
        sb.AppendLine(String.Format("(Gt) - Обща стойност на продуктите във фактурата: {0:n2} {1}", g_t, currencyID))
        sb.AppendLine(String.Format("(P) - Сума на продукта във фактурата: {0:n2} {1}", p, currencyID))
        sb.AppendLine(String.Format("(C = P/Gt) - Коефициент за разпределени на допълнителните разходи: {0:n6}", c))
        sb.AppendLine(String.Format("(Q) - Количество на продукта във фактурата: {0:n0}", q))
        sb.AppendLine(String.Format("(St_BGN * C) - Разпределена сума от услуги върху цялото количество({0}): {1:n3} лв.", q, servsBGN * c))
        sb.AppendLine(String.Format("(Add_S = St_BGN * C / Q) - Разпределена стойност от услуги върху един брой: {0:n4} лв.", add_s))

        sb.AppendLine(String.Format("(It * C) - Разпределена сума от допълнителни фактури върху цялото количество({0}): {1:n3} лв.", q, it * c))
        sb.AppendLine(String.Format("(Add_I = It * C / Q) - Разпределена стойност от допълнителни фактури върху един брой: {0:n4} лв.", add_i))

        If includeVAT Then
            sb.AppendLine(String.Format("(UC = X_BGN + T + VAT + Add_S + Add_I) - Себестойност на брой: {0:n6} лв.", result))
        Else
            sb.AppendLine(String.Format("(UC = X_BGN + T + Add_S + Add_I) - Себестойност на брой: {0:n6} лв.", result))
        End If
        Return New Tuple(Of Double, String)(result, sb.ToString())
    End Function

    ''' <summary>
    ''' Calls the AddPrice stored procedure and returns its result table; SavePriceEdits expects one
    ''' row with Result and Message. A percent of 0 or Nothing is sent as DBNull. priceQty reaches
    ''' the procedure only when the Client setting equals one specific value, because only then is
    ''' an eighth placeholder appended.
    ''' </summary>
    Public Shared Function AddPrice(ByVal sqlHelper As MSSqlHelper, ByVal priceListID As Integer, ByVal componentID As String, ByVal price As Double, ByVal percent As Double?, ByVal startDate As Date?,
                                    ByVal keepFuturePrices As Boolean, ByVal employeeNo As Integer, ByVal priceQty As Integer?) As DataTable
        Dim query As String
        query = "EXEC AddPrice @PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5, @PARAM6"
        Dim hideImportColumns As Boolean
        hideImportColumns = CommonRes.SettingStr("Client") = "Telraria"
        If hideImportColumns Then
            query += ", @PARAM7"
        End If
        Return sqlHelper.LoadDataTable(query, False, priceListID, componentID, price, If(percent.GetValueOrDefault() = 0, DBNull.Value, percent.GetValueOrDefault()), startDate, keepFuturePrices, employeeNo, priceQty)
    End Function

    ''' <summary>
    ''' Removes a component from a price list from startDate on through the
    ''' RemoveComponentFromPriceList procedure. The fixed 0 fills the procedure's fourth argument.
    ''' </summary>
    Public Shared Sub RemoveComponentFromPriceList(ByVal sqlHelper As MSSqlHelper, ByVal priceListID As Integer, ByVal componentID As String, ByVal startDate As Date, ByVal employeeNo As Integer)
        sqlHelper.ExecuteNonQuery("EXEC RemoveComponentFromPriceList @PARAM0, @PARAM1, @PARAM2, 0, @PARAM3", priceListID, componentID, startDate, employeeNo)
    End Sub

    ''' <summary>
    ''' Both checks must pass. Every price-group attribute with a non-empty Value must be found in
    ''' dvComponentAttr, whose Find needs the view sorted on the attribute ID and value columns.
    ''' Every non-empty Text formula must evaluate true. An empty attribute list gives True.
    ''' </summary>
    Private Shared Function CheckAttrCompatibility(ByVal calc As BaseFormulaCalc, ByVal dvComponentAttr As DataView, ByVal dtPriceGroupAttr() As DataRowView) As Boolean
        For Each dr As DataRowView In dtPriceGroupAttr
            'ima takiva atributi vav formulata
            If Not String.IsNullOrEmpty(CommonRes.GetStr(dr("Value"))) Then
                If dvComponentAttr.Find(New Object() {dr("AttrID"), dr("Value")}) < 0 Then
                    Return False
                End If
            End If
        Next
        For Each dr As DataRowView In dtPriceGroupAttr
            If Not String.IsNullOrEmpty(CommonRes.GetStr(dr("Text"))) Then
                If Not calc.EvaluateBool(CommonRes.GetStr(dr("Text"))) Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Opens the price edit dialog for the current row and, on OK, writes the edited values back
    ''' and sets RowState to "Modified" for SavePriceEdits. Nothing is saved here, and the function
    ''' returns False on every path.
    ''' </summary>
    Public Shared Function EditPrice(ByVal actionData As ActionData) As Boolean
        If actionData.CurrentRow Is Nothing Then
            Return False
        End If
        Dim priceID As Integer = CommonRes.GetInt(actionData.CurrentRow("ID"))
        Dim priceListID As Integer = CommonRes.GetInt(actionData.CurrentRow("PriceListID"))
        Dim classID As String, currencyID As String, componentID As String = CommonRes.GetStr(actionData.CurrentRow("ComponentID"))
        Dim sDate As Date
        Dim dPrice As Decimal = CommonRes.GetDecimal(actionData.CurrentRow("Price"))
        Dim dPercent As Decimal = CommonRes.GetDecimal(actionData.CurrentRow("Percent"))
        Dim _keepPriceInDate As Boolean = False
        Dim partnerComponentCode As String = Nothing
        Dim partnerComponentDescription As String = Nothing
        Dim partnersID As Integer = Nothing
        ' The partner columns are optional, so the same action works on price grids with and
        ' without supplier data.
        If actionData.CurrentRow.DataView.Table.Columns.Contains("PartnerComponentCode") Then
            partnerComponentCode = CommonRes.GetStr(actionData.CurrentRow("PartnerComponentCode"))
        End If
        If actionData.CurrentRow.DataView.Table.Columns.Contains("PartnerComponentDescription") Then
            partnerComponentDescription = CommonRes.GetStr(actionData.CurrentRow("PartnerComponentDescription"))
        End If
        If actionData.CurrentRow.DataView.Table.Columns.Contains("PartnersID") Then
            partnersID = CommonRes.GetInt(actionData.CurrentRow("PartnersID"))
        End If


        ' The start date comes from the first modified row that has one, so a series of edits in
        ' one session shares a start date. Otherwise the current row's own StartDate is used.
        For Each dvRow As DataRowView In actionData.Data
            If dvRow.Row.RowState = DataRowState.Modified Then
                If Not dvRow.Row.IsNull("StartDate") Then
                    _keepPriceInDate = True
                    sDate = CommonRes.GetDate(dvRow("StartDate"))
                    Exit For
                End If
            End If
        Next
        If Not _keepPriceInDate AndAlso Not actionData.CurrentRow.Row.IsNull("StartDate") Then
            sDate = CommonRes.GetDate(actionData.CurrentRow("StartDate"))
        End If

        Dim dlg As New frmPriceEdit
        dlg.Init(priceListID, classID, currencyID, componentID, dPrice, dPercent, sDate,
                 partnerComponentCode, partnerComponentDescription)
        ' A positive PartnersID marks the price as a supplier price in the dialog.
        If partnersID > 0 Then
            dlg.IsSupplierPrice = True
        End If

        ' PriceBGN is written back only when the grid has that column. KeepFuturePrices is always
        ' written, because AddPrice reads it on save.
        If dlg.ShowDialog() = DialogResult.OK Then
            actionData.CurrentRow("Price") = dlg.CurrentEdit.Price
            actionData.CurrentRow("Percent") = dlg.CurrentEdit.Percent
            actionData.CurrentRow("StartDate") = dlg.CurrentEdit.StartDate
            actionData.CurrentRow("RowState") = "Modified"
            If actionData.CurrentRow.DataView.Table.Columns.Contains("PartnerComponentCode") Then
                actionData.CurrentRow("PartnerComponentCode") = dlg.CurrentEdit.PartnerComponentCode
            End If
            If actionData.CurrentRow.DataView.Table.Columns.Contains("PartnerComponentDescription") Then
                actionData.CurrentRow("PartnerComponentDescription") = dlg.CurrentEdit.PartnerComponentDescription
            End If
            If actionData.CurrentRow.DataView.Table.Columns.Contains("PriceBGN") Then
                actionData.CurrentRow("PriceBGN") = dlg.CurrentEdit.PriceBGN
            End If
            actionData.CurrentRow("KeepFuturePrices") = dlg.CurrentEdit.KeepFuturePrices
        End If
        Return False
    End Function
    ''' <summary>
    ''' After confirmation, marks every selected row "DeletePrice". SavePriceEdits later removes
    ''' each by its price ID and deletes its supplier link. It returns False on every path.
    ''' </summary>
    Public Shared Function DeletePrice(ByVal actionData As ActionData) As Boolean
        If actionData.SelectedRows.Count = 0 Then
            MessageBox.Show("Няма избрани продукти.", "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        If MessageBox.Show(String.Format("Сигурни ли сте, че желаете да премахнете {0} цени от ценовата листа?", actionData.SelectedRows.Count), "DraroVo", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
            For Each dvRow As DataRowView In actionData.SelectedRows
                dvRow("RowState") = "DeletePrice"
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' After confirmation, asks for a mandatory removal date. Selected rows are marked "Remove"
    ''' with that date in StartDate, which SavePriceEdits passes to RemoveComponentFromPriceList.
    ''' </summary>
    Public Shared Function RemoveComponent(ByVal actionData As ActionData) As Boolean
        If actionData.SelectedRows.Count = 0 Then
            MessageBox.Show("Няма избрани продукти.", "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        If MessageBox.Show(String.Format("Сигурни ли сте, че желаете да премахнете {0} продукта от ценовата листа?", actionData.SelectedRows.Count), "DraroVo", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
            Dim pp As New ParamPrompt
            Dim removeDate As New Parameter(Of Date) With {.Name = "RemoveFrom", .PromptType = PromptType.Date, .Prompt = "Премахни от", .Mandatory = True}
            pp.Parameters.Add(removeDate)
            If pp.ShowDialog = DialogResult.OK Then
                For Each dvRow As DataRowView In actionData.SelectedRows
                    dvRow("RowState") = "Remove"
                    dvRow("StartDate") = removeDate.GetValue
                Next
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Bulk update of the selected prices. An Amount is added to the price, or, when no Amount is
    ''' set, the price is multiplied by Coeff. Every row gets the dialog's start date and
    ''' KeepFuturePrices True.
    ''' </summary>
    Public Shared Function UpdatePrices(ByVal actionData As ActionData) As Boolean
        If actionData.SelectedRows.Count = 0 Then
            MessageBox.Show("Няма избрани продукти.", "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        Dim dlg As New frmPriceUpdate
        ' The first selected row's currency is given to the dialog, so the amount is read in that
        ' currency.
        dlg.CurrentUpdate.CurrencyID = actionData.SelectedRows(0)("Currency")
        If dlg.ShowDialog = DialogResult.OK Then
            For Each dvRow As DataRowView In actionData.SelectedRows
                dvRow("RowState") = "Modified"
                dvRow("StartDate") = dlg.CurrentUpdate.StartDate
                dvRow("KeepFuturePrices") = True
                If dlg.CurrentUpdate.Amount.HasValue Then
                    dvRow("Price") = CommonRes.GetDbl(dvRow("Price")) + CDbl(dlg.CurrentUpdate.Amount.Value)
                ElseIf dlg.CurrentUpdate.Coeff.HasValue Then
                    ' Rounding keeps at least the old price's decimal places and never fewer than
                    ' 2. For example, 10.5 × 1.1 rounds to 2 places, giving 11.55.
                    Dim nr As Integer = Math.Max(GetPrecision(CommonRes.GetDbl(dvRow("Price"))), 2)
                    dvRow("Price") = Math.Round(CommonRes.GetDbl(dvRow("Price")) * CDbl(dlg.CurrentUpdate.Coeff.Value), nr)
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Excel import without a source price list. Each imported ComponentID updates its first
    ''' matching grid row, or adds a new "Modified" row when the component exists and the
    ''' PriceListID parameter is positive.
    ''' </summary>
    Public Shared Function ImportPrices_old(ByVal actionData As ActionData) As Boolean
        Dim dlg As New frmImportExcel
        Dim PriceListID = actionData.Parameters.Where(Function(x) x.Name.Value = "PriceListID").FirstOrDefault()
        Dim pListID As Integer? = DirectCast(PriceListID, Parameter(Of Integer?))?.GetValue

        Dim compCol As New ColumnDefinition("ComponentID", MappingColumnType.StringType, "Продукт", True) With {.Validation = "ComponentExists"}
        ' The currency column is checked against the target price list's currency through
        ' ValidateCurrency.
        Dim currencyCol As New ColumnDefinition("Currency", MappingColumnType.StringType, "Валута") With {.CustomValidation = AddressOf ValidateCurrency, .ValidationParameter = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT Currency FROM PriceListHeader WHERE ID=@PARAM0", pListID))}

        dlg.ColumnDefinitions.Add(compCol)
        dlg.ColumnDefinitions.Add(New ColumnDefinition("UnitPrice", MappingColumnType.NumberType, "Ед. Цена", True))
        dlg.ColumnDefinitions.Add(currencyCol)
        Dim pp As New ParamPrompt
        Dim sDate As New Parameter(Of Date) With {.Name = "ValidFrom", .PromptType = PromptType.Date, .Prompt = "Валидни от", .Mandatory = True}
        pp.Parameters.Add(sDate)

        ' The view is sorted by ComponentID so FindRows can look rows up. It keeps the grid's
        ' RowFilter, so only rows visible under that filter are matched.
        Dim newView As New DataView(actionData.Data.Table, actionData.Data.RowFilter, "ComponentID", DataViewRowState.CurrentRows)
        Dim foundRows As DataRowView() = Nothing
        If pp.ShowDialog() = DialogResult.OK Then
            If dlg.ShowDialog() = DialogResult.OK Then

                For Each dr As DataRow In dlg.Result.Rows
                    foundRows = newView.FindRows(dr("ComponentID"))
                    If foundRows.Length > 0 Then
                        foundRows(0).Row("RowState") = "Modified"
                        foundRows(0).Row("StartDate") = sDate.GetValue()
                        foundRows(0).Row("KeepFuturePrices") = True
                        foundRows(0).Row("Price") = dr("UnitPrice")
                    Else
                        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM Component WHERE ID=@PARAM0", False, dr("ComponentID"))
                        If dt.Rows.Count > 0 AndAlso pListID.GetValueOrDefault() > 0 Then
                            Dim newRow As DataRow = actionData.Data.Table.NewRow()
                            newRow("PriceListID") = pListID.GetValueOrDefault()
                            newRow("ComponentID") = dt.Rows(0)("ID")
                            newRow("Description") = dt.Rows(0)("Description")
                            newRow("RowState") = "Modified"
                            newRow("KeepFuturePrices") = True
                            newRow("Price") = dr("UnitPrice")
                            newRow("StartDate") = sDate.GetValue()
                            actionData.Data.Table.Rows.Add(newRow)
                        End If
                    End If
                Next
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same as ImportPrices_old, with two more options. Prices can be copied from another price
    ''' list with a coefficient, and "Само съществуващи" (DoNotAdd) limits the import to rows
    ''' already in the grid.
    ''' </summary>
    Public Shared Function ImportPrices(ByVal actionData As ActionData) As Boolean
        Dim PriceListID = actionData.Parameters.Where(Function(x) x.Name.Value = "PriceListID").FirstOrDefault()
        Dim pListID As Integer? = DirectCast(PriceListID, Parameter(Of Integer?))?.GetValue

        Dim dlg As New frmImportExcel

        Dim compCol As New ColumnDefinition("ComponentID", MappingColumnType.StringType, "Продукт", True) With {.Validation = "ComponentExists"}


        Dim currencyCol As New ColumnDefinition("Currency", MappingColumnType.StringType, "Валута") With {.CustomValidation = AddressOf ValidateCurrency, .ValidationParameter = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT Currency FROM PriceListHeader WHERE ID=@PARAM0", pListID))}

        dlg.ColumnDefinitions.Add(compCol)
        dlg.ColumnDefinitions.Add(New ColumnDefinition("UnitPrice", MappingColumnType.NumberType, "Ед. Цена", True))
        dlg.ColumnDefinitions.Add(currencyCol)
        Dim pp As New ParamPrompt
        Dim sDate As New Parameter(Of Date) With {.Name = "ValidFrom", .PromptType = PromptType.Date, .Prompt = "Валидни от", .Mandatory = True}
        pp.Parameters.Add(sDate)
        Dim ppriceList As New Parameter(Of Integer?) With {.Name = "PriceList", .PromptType = PromptType.LookupSparse, .RowMember = "!PriceList", .Prompt = "ЦЛ източник", .Mandatory = False}
        pp.Parameters.Add(ppriceList)
        Dim pCoeff As New Parameter(Of Double) With {.Name = "Coeff", .PromptType = PromptType.Number, .Prompt = "Коефициент", .Mandatory = False, .Value = 1}
        pp.Parameters.Add(pCoeff)

        Dim pNotAdd As New Parameter(Of Boolean) With {.Name = "DoNotAdd", .PromptType = PromptType.Checkbox, .Prompt = "Само съществуващи", .Mandatory = False, .Value = False}
        pp.Parameters.Add(pNotAdd)

        Dim newView As New DataView(actionData.Data.Table, actionData.Data.RowFilter, "ComponentID", DataViewRowState.CurrentRows)
        Dim foundRows As DataRowView() = Nothing
        If pp.ShowDialog() = DialogResult.OK Then
            Dim priceSourcePriceList As Integer = CommonRes.GetInt(ppriceList.GetValue())
            Dim importData As DataTable
            ' With a source list chosen, the Excel dialog is skipped. Prices valid at the
            ' ValidFrom date are read and multiplied by the coefficient (null becomes 1), e.g. 20
            ' × 1.1 gives 22.
            If priceSourcePriceList > 0 Then
                Dim fts As String = "SELECT p.ComponentID, p.Price * ISNULL(@PARAM2, 1) AS UnitPrice  FROM exact.fPricesToDate(@PARAM1) p
WHERE p.PriceListID=@PARAM0"
                importData = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(fts, False, priceSourcePriceList, sDate.GetValue(), pCoeff.GetValue)
            Else
                If dlg.ShowDialog() = DialogResult.OK Then
                    importData = dlg.Result
                Else
                    Return False
                End If
            End If

            For Each dr As DataRow In importData.Rows
                foundRows = newView.FindRows(dr("ComponentID"))
                If foundRows.Length > 0 Then
                    foundRows(0).Row("RowState") = "Modified"
                    foundRows(0).Row("StartDate") = sDate.GetValue()
                    foundRows(0).Row("KeepFuturePrices") = True
                    foundRows(0).Row("Price") = dr("UnitPrice")
                Else
                    ' Without DoNotAdd, unmatched components that exist in Component are added as
                    ' new rows for the target price list.
                    If Not CommonRes.GetBool(pNotAdd.GetValue()) Then
                        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM Component WHERE ID=@PARAM0", False, dr("ComponentID"))
                        If dt.Rows.Count > 0 AndAlso pListID.GetValueOrDefault() > 0 Then
                            Dim newRow As DataRow = actionData.Data.Table.NewRow()
                            newRow("PriceListID") = pListID.GetValueOrDefault()
                            newRow("ComponentID") = dt.Rows(0)("ID")
                            newRow("Description") = dt.Rows(0)("Description")
                            newRow("RowState") = "Modified"
                            newRow("KeepFuturePrices") = True
                            newRow("Price") = dr("UnitPrice")
                            newRow("StartDate") = sDate.GetValue()
                            actionData.Data.Table.Rows.Add(newRow)
                        End If
                    End If
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' An empty message means the value is valid. Under Option Compare Text, currencies differing
    ''' only in letter case are accepted.
    ''' </summary>
    Private Shared Function ValidateCurrency(ByVal value As Object, ByVal parameter As Object) As ValidationResult
        If value.ToString <> parameter.ToString Then
            Return New ValidationResult(String.Format("Несъответстваща валута '{0}'", value))
        End If
        Return New ValidationResult(String.Empty)
    End Function

    ''' <summary>
    ''' Counts decimal places by scaling with powers of ten until the value is integral. For
    ''' example, 12.345 becomes integral at 10^3, giving 3, and a whole number gives 0.
    ''' </summary>
    Private Shared Function GetPrecision(ByVal x As Double) As Integer
        Dim nr As Integer = 0
        While x * Math.Pow(10, nr) <> Math.Round(x * Math.Pow(10, nr))
            nr += 1
        End While
        Return nr
    End Function

    ''' <summary>
    ''' Replays the RowState marks of every row in one transaction. "Remove" removes the component,
    ''' "Modified" calls AddPrice and upserts the supplier link, "DeletePrice" removes the price and
    ''' its link. Any exception rolls back all rows and shows the error, and the function returns
    ''' False.
    ''' </summary>
    Public Shared Function SavePriceEdits(ByVal actionData As ActionData) As Boolean
        Try
            MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()
            Dim dt As DataTable
            For Each dr As DataRow In actionData.Data.Table.Rows
                ' Rows marked "Deleted" are skipped.
                If dr("RowState") = "Deleted" Then
                Else
                    If dr("RowState") = "Remove" Then
                        ' CInt, CStr and CDate throw on DBNull. The Catch below turns that into a
                        ' rollback.
                        RemoveComponentFromPriceList(MSSqlHelper.GlobalMSSqlHelper, CInt(dr("PriceListID")), CStr(dr("ComponentID")), CDate(dr("StartDate")), CInt(CommonRes.CurrentUser.EmployeeID))
                    ElseIf dr("RowState") = "Modified" Then
                        Dim dtChange As DataTable
                        ' priceQty is passed as Nothing, so quantity-based pricing is not set by
                        ' grid edits.
                        dtChange = AddPrice(MSSqlHelper.GlobalMSSqlHelper, CommonRes.GetInt(dr("PriceListID")), CommonRes.GetStr(dr("ComponentID")), CommonRes.GetDbl(dr("Price")),
                                         CommonRes.GetDbl(dr("Percent")), CommonRes.GetDate(dr("StartDate")), CommonRes.GetBool(dr("KeepFuturePrices")), CommonRes.GetInt(CommonRes.CurrentUser.EmployeeID), Nothing)

                        ' The supplier code and description are stored only for rows with a
                        ' positive PartnersID and both partner columns present. The COUNT query
                        ' decides between update and insert, with @PARAM0 the supplier and @PARAM1
                        ' the component.
                        If dr.Table.Columns.Contains("PartnersID") AndAlso
                           CommonRes.GetInt(dr("PartnersID")) > 0 AndAlso dr.Table.Columns.Contains("PartnerComponentCode") _
                           AndAlso dr.Table.Columns.Contains("PartnerComponentDescription") _
                           Then

                            If CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT COUNT(*) FROM EntityToSupplier 
WHERE EntityID=@PARAM1 AND SupplierID=@PARAM0", dr("PartnersID"), dr("ComponentID"))) > 0 Then
                                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("UPDATE EntityToSupplier SET 
VendorCode=@PARAM2, 
VendorDesc=@PARAM3
WHERE
SupplierID=@PARAM0
AND EntityID=@PARAM1", dr("PartnersID"), dr("ComponentID"), dr("PartnerComponentCode"), dr("PartnerComponentDescription"))
                            Else
                                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("INSERT INTO EntityToSupplier(SupplierID, EntityID, VendorCode, VendorDesc) 
VALUES(@PARAM0, @PARAM1, @PARAM2, @PARAM3)", dr("PartnersID"), dr("ComponentID"), dr("PartnerComponentCode"), dr("PartnerComponentDescription"))
                            End If

                        End If

                        ' The AddPrice result is checked after the supplier link is written. A
                        ' missing or unsuccessful result throws, and the rollback undoes both the
                        ' price and the link.
                        If dtChange.Rows.Count <> 1 Then
                            Throw New Exception("Възникна грешка, актуализациите не са записани!")
                        End If
                        If CommonRes.GetStr(dtChange.Rows(0)("Result")) <> "Success" Then
                            Throw New Exception(CommonRes.GetStr(dtChange.Rows(0)("Message")))
                        End If
                    ElseIf (dr("RowState") = "DeletePrice") Then
                        ' The single price row is removed by its ID, with the current employee
                        ' passed as the last argument.
                        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("EXEC RemovePrice @PARAM0, NULL, NULL, @PARAM1", False, dr("ID"), CommonRes.CurrentUser.EmployeeID)
                        ' The supplier link is removed only when the table has a PartnersID
                        ' column.
                        If dr.Table.Columns.Contains("PartnersID") Then
                            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("DELETE EntityToSupplier WHERE SupplierID=@PARAM0 AND EntityID=@PARAM1", dr("PartnersID"), dr("ComponentID"))
                        End If
                    End If
                End If
            Next
            ' AcceptChanges runs only after the commit, so after a failure the rows keep their
            ' RowState marks and pending values and can be saved again.
            MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()
            actionData.Data.Table.AcceptChanges()
            Return True
        Catch ex As Exception
            MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
            ErrHandler.ShowErr(ex, "")
        End Try
        Return False
    End Function
End Class
