' Models one level in a chain of prices for a sale line: each Price can point through BasePrice to
' the price it is derived from, and DerivedPrice points back up. A level's price is either set
' explicitly or computed from its base. The computation converts currency through BGN rates read
' via the SQL helper, converts units (pieces, kg, m) using the per-piece weight and length, and
' adds a fixed correction amount. Correction percents are compounded separately along the chain
' and applied once in GetGrossPrice. Chain walks follow BasePrice until Nothing, except UnitCode,
' which looks up through DerivedPrice, so the chain must not loop. Option Compare Text makes the
' currency and unit code comparisons below case-insensitive.
Option Compare Text

Imports RKbaseCommon

Public Class Price

#Region "Class Variables"

    ''' <summary>
    ''' Used for the profile-name lookup and the exchange-rate queries, so it must be set before
    ''' either runs.
    ''' </summary>
    Private mSqlHelper As MSSqlHelper
    ''' <summary>
    ''' An explicit price for this level; when set, it overrides any conversion from BasePrice.
    ''' </summary>
    Private mPrice As Decimal?
    Private mBasePrice As Price
    Private mUnitCode As String
    Private mPriceProfileID As Integer?
    ''' <summary>
    ''' Cache for PriceProfileName; it is cleared whenever PriceProfileID changes to a different
    ''' value.
    ''' </summary>
    Private mPriceProfileName As String
    Private mIsPriceFixed As Boolean

#End Region

#Region "Class Properties"

    Public Property PriceProfileDetailID As Integer?

    ''' <summary>
    ''' Returns the same value as AmountCorrectedPrice. Without an explicit value it converts the
    ''' base price, which recurses down the chain and may query rates.
    ''' </summary>
    Public Property Price() As Decimal?
        Get
            If mPrice.HasValue Then Return mPrice
            Return ConvertBasePrice(True)
        End Get
        Set(ByVal value As Decimal?)
            mPrice = value
        End Set
    End Property

    Public ReadOnly Property AmountCorrectedPrice() As Decimal?
        Get
            If mPrice.HasValue Then Return mPrice
            Return ConvertBasePrice(True)
        End Get
    End Property


#Region "Sale Info"

    'текущи
    Public Property Currency As String
    ''' <summary>
    ''' CurrencyRate and UnitRate are written as a side effect of ConvertBasePrice, so they hold
    ''' values only after this level's price has been computed.
    ''' </summary>
    Public Property CurrencyRate As Double?
    Public Property UnitRate As Double?
    Public Property BaseCurrency As String
    Public Property CurrencyPrice As Double
    Public Property ComponentID As String

#End Region

#Region "Profile Info"

    Public Property SaleQty As Double?
    Public Property MinCorrectionPercent As Double?
    Public Property MaxCorrectionPercent As Double?
    Public Property SaleDate As Date?

    Public Property PriceProfileID() As Integer?
        Get
            Return mPriceProfileID
        End Get
        Set(ByVal value As Integer?)
            ' Nullable Equals treats two Nothing values as equal, so setting Nothing over Nothing
            ' keeps the cached name.
            If Not mPriceProfileID.Equals(value) Then
                mPriceProfileName = String.Empty
            End If
            mPriceProfileID = value
        End Set
    End Property

    Public Property WarehouseMasterID As Integer?
    Public Property PartnersID As Integer?
    ''' <summary>
    ''' Loaded lazily. A profile ID is looked up by name, and without one a partner gets a generated
    ''' label with its ID. If the lookup finds no row, the name stays empty and the query runs again
    ''' on the next read.
    ''' </summary>
    Public ReadOnly Property PriceProfileName
        Get
            If String.IsNullOrEmpty(mPriceProfileName) Then
                If PriceProfileID.HasValue Then
                    Dim dt = mSqlHelper.LoadDataTable("SELECT Name FROM PriceProfile WHERE ID=@PARAM0",
                                                      False, PriceProfileID)
                    If dt.Rows.Count > 0 Then
                        mPriceProfileName = CommonRes.GetStr(dt.Rows(0)("Name"))
                    End If
                ElseIf PartnersID.HasValue Then
                    mPriceProfileName = String.Format("Клиентски ценови профил {0}", PartnersID)
                End If
            End If
            Return mPriceProfileName
        End Get
    End Property

#End Region

#Region "Correction Percent"

    Public Property CorrectionPercent() As Decimal?

    ''' <summary>
    ''' With a partner, only this level's own percent is returned, which may be Nothing. Otherwise
    ''' the compounded percent of the whole chain is returned, which is never Nothing.
    ''' </summary>
    Public Function GetPartnersCorrectionPercent() As Decimal?
        If PartnersID.HasValue Then
            Return CorrectionPercent
        End If
        Return AccruedCorrectionPercent
    End Function

    ''' <summary>
    ''' Compounds the percents of this level and every base level. For example, +10 here and -20
    ''' below gives 100 → 110 → 88, so the result is -12. Levels without a percent are skipped.
    ''' </summary>
    Public ReadOnly Property AccruedCorrectionPercent As Decimal
        Get
            Dim res As Decimal = 100
            Dim c As Price = Me
            While c IsNot Nothing
                If c.CorrectionPercent.HasValue Then
                    res = res + (res * c.CorrectionPercent.Value / 100)
                End If
                c = c.BasePrice
            End While

            Return res - 100
        End Get
    End Property

#End Region

#Region "Correction Amount"

    Public Property CorrectionAmount() As Decimal?

    ''' <summary>
    ''' Converts this level's correction amount from CorrectionCurrency into Currency at SaleDate,
    ''' without a price-list rate. It returns Nothing when there is no partner or the amount is zero
    ''' or missing, and SaleDate must have a value.
    ''' </summary>
    Public Function GetPartnersCorrectionAmount() As Decimal?
        If PartnersID.HasValue Then
            If CorrectionAmount.GetValueOrDefault <> 0 Then
                Return CorrectionAmount.GetValueOrDefault * GetCurrencyRate(CorrectionCurrency, Currency, SaleDate.Value,
                                                                            Nothing)
            End If
        End If
    End Function

    Public Property CorrectionCurrency As String

#End Region

#Region "Base Price List"

    ''' <summary>
    ''' A level is a base (price-list) level exactly when it carries a price list ID.
    ''' </summary>
    Public ReadOnly Property IsBase As Boolean
        Get
            Return PriceListID.HasValue
        End Get
    End Property


    Public Property PriceListID() As Integer?

    Public Property PriceListName As String

    ''' <summary>
    ''' True if this level or any level below it is flagged. IsCurrentPriceFixed reads and writes
    ''' the same field but ignores the chain.
    ''' </summary>
    Public Property IsPriceFixed() As Boolean
        Get
            If BasePrice IsNot Nothing Then
                Return mIsPriceFixed OrElse BasePrice.IsPriceFixed
            Else
                Return mIsPriceFixed
            End If
        End Get
        Set(ByVal value As Boolean)
            mIsPriceFixed = value
        End Set
    End Property

    Public Property IsCurrentPriceFixed As Boolean
        Get
            Return mIsPriceFixed
        End Get
        Set(value As Boolean)
            mIsPriceFixed = value
        End Set
    End Property


    Public Property BasePrice As Price
        Get
            Return mBasePrice
        End Get
        Set(ByVal value As Price)
            ' Keeps the two-way link: the new base gets this level as its DerivedPrice.
            mBasePrice = value
            If value IsNot Nothing Then value.DerivedPrice = Me
        End Set
    End Property

#End Region

    Public Property Notes As String

#Region "Derived Price Group"

    Public Property DerivedPrice As Price

#End Region

#Region "Unit and properties"

    ''' <summary>
    ''' A price-list level with no unit of its own reports the unit of the price derived from it, so
    ''' conversions against it see the derived unit.
    ''' </summary>
    Public Property UnitCode() As String
        Get
            If String.IsNullOrEmpty(mUnitCode) AndAlso IsBase AndAlso DerivedPrice IsNot Nothing Then
                Return DerivedPrice.UnitCode
            End If
            Return mUnitCode
        End Get
        Set(ByVal value As String)
            mUnitCode = value
        End Set
    End Property

    Public ReadOnly Property BaseUnitCode As String
        Get
            If BasePrice IsNot Nothing Then Return BasePrice.UnitCode
            Return UnitCode
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Returns the first non-blank PriceListName found from this level downward, or Nothing if
    ''' there is none.
    ''' </summary>
    Public ReadOnly Property BasePriceListName As String
        Get
            If Not String.IsNullOrWhiteSpace(PriceListName) Then
                Return PriceListName
            ElseIf Not BasePrice Is Nothing Then
                Return BasePrice.BasePriceListName
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Property LengthPerPcs As Double

    Public Property WeightPerPcs As String

    ''' <summary>
    ''' Weight and Length scale the per-piece figures by SaleQty; a missing SaleQty yields Nothing.
    ''' </summary>
    Public ReadOnly Property Weight
        Get
            Return WeightPerPcs * SaleQty
        End Get
    End Property

    Public ReadOnly Property Length
        Get
            Return LengthPerPcs * SaleQty
        End Get
    End Property


#End Region

#Region "Constructors"

    ''' <summary>
    ''' Copies the sale date and quantity from the derived price because ConvertBasePrice needs a
    ''' date on both levels. It does not set derived.BasePrice; that link comes only from the
    ''' BasePrice setter.
    ''' </summary>
    Public Sub New(ByVal derived As Price, ByVal sqlHelper As MSSqlHelper)
        mSqlHelper = sqlHelper
        If (derived IsNot Nothing) Then
            SaleDate = derived.SaleDate
            SaleQty = derived.SaleQty
        End If
        DerivedPrice = derived
    End Sub

#End Region

#Region "Methods"

#Region "Price conversion"

    ''' <summary>
    ''' Amount corrections are already inside AmountCorrectedPrice through the conversion chain, so
    ''' the percents are applied only here, once. For example, 50 with an accrued -12 gives 50 × 88
    ''' / 100 = 44. Returns Nothing when there is no price.
    ''' </summary>
    Public Function GetGrossPrice() As Decimal?
        If AmountCorrectedPrice.HasValue Then
            Return AmountCorrectedPrice*(100.0 + AccruedCorrectionPercent)/100
        End If
    End Function

    ''' <summary>
    ''' A partner level skips its own gross price and delegates to its base, going deeper while base
    ''' levels also have a partner. The first level without one returns its gross price, and the
    ''' result is Nothing if the chain ends first.
    ''' </summary>
    Public Function GetPartnersGrossPrice() As Decimal?
        If PartnersID.HasValue Then
            If BasePrice Is Nothing Then
                Return Nothing
            End If
            Return BasePrice.GetPartnersGrossPrice
        End If
        Return GetGrossPrice()
    End Function

    Private Function ConvertBasePrice(ByVal includeCorrectionAmount As Boolean) As Decimal?
        ' A missing base or base price gives Nothing rather than an error, so an unpriced chain
        ' yields no price.
        If BasePrice Is Nothing OrElse Not BasePrice.AmountCorrectedPrice.HasValue Then Return Nothing

        Dim curRate As Decimal = 1
        Dim uRate As Decimal = 1
        Dim amountRate As Decimal = 1
        Dim res As Decimal

        If String.IsNullOrEmpty(Currency) OrElse String.IsNullOrEmpty(BasePrice.Currency) Then Throw New Exception("Валутата е задължителна при изчисляване на цена")
        If Not SaleDate.HasValue OrElse Not BasePrice.SaleDate.HasValue Then Throw New Exception(
            "Дата е задължителна при изчисляване на цена")

        ' Converts from the base currency into this level's currency. It passes the nearest price
        ' list ID so that list-specific rates apply.
        curRate = GetCurrencyRate(BasePrice.Currency, Currency, SaleDate.Value, GetSourcePriceListID())
        Me.CurrencyRate = curRate
        ' The unit factor turns a price per base unit into a price per this level's unit.
        uRate = GetUnitRate(UnitCode, BasePrice.UnitCode)
        Me.UnitRate = uRate
        ' Example: a base of 10 per m, with a unit rate of 3 (m per kg) and a currency rate of 2,
        ' gives 60. A correction amount of 5 in this currency then makes 65.
        Dim corrected As Decimal? = BasePrice.AmountCorrectedPrice*uRate*curRate
        res = corrected

        ' A missing CorrectionAmount makes the comparison Nothing, which If treats as false, so no
        ' amount is added.
        If includeCorrectionAmount AndAlso CorrectionAmount <> 0 Then
            If String.IsNullOrEmpty(CorrectionCurrency) Then Throw New Exception(
                "Валутата е задължителна при прилагане на отстъпка по сума")
            amountRate = GetCurrencyRate(CorrectionCurrency, Currency, SaleDate.Value, GetSourcePriceListID())
            res += (CorrectionAmount*amountRate)
        End If

        Return res
    End Function

    ''' <summary>
    ''' Returns the factor that turns an amount in currency1 into currency2 by going through BGN. r1
    ''' is the BGN sell rate of currency1 and r2 the BGN buy rate of currency2. For example, r1 = 2
    ''' and r2 = 4 gives 0.5.
    ''' </summary>
    Private Function GetCurrencyRate(currency1 As String, currency2 As String, ByVal rateDate As Date,
                                     ByVal sourcePriceListID As Integer?) As Decimal
        If currency1 = currency2 Then Return 1

        Dim FROM_CUR_ID As Integer = 2

        Dim r1 As Decimal
        Dim r2 As Decimal
        Dim dt As DataTable
        ' The parameters are bound by position: @PARAM0 is the currency, @PARAM1 the date and
        ' @PARAM2 the source price list. The query prefers the header rate of that price list when
        ' the list is in this currency, then the dated sell or buy function, then the general rate
        ' function.
        Dim Q_GET_EXCH_RATE1 = "SELECT ISNULL((SELECT h.BGNRate FROM PriceListHeader h WHERE h.ID=@PARAM2 AND h.Currency=@PARAM0),
ISNULL(exact.fGetCurencyRateSell(c.ID, @PARAM1), exact.fGetCurencyRate(c.ID, @PARAM1))) AS Rate FROM Currency c
WHERE c.ID=@PARAM0"

        Dim Q_GET_EXCH_RATE2 = "SELECT ISNULL((SELECT h.BGNRateBuy FROM PriceListHeader h WHERE h.ID=@PARAM2 AND h.Currency=@PARAM0),
ISNULL(exact.fGetCurencyRateBuy(c.ID, @PARAM1), exact.fGetCurencyRate(c.ID, @PARAM1))) AS Rate FROM Currency c
WHERE c.ID=@PARAM0"

        If currency1 = "BGN" Then
            r1 = 1
        Else
            dt = mSqlHelper.LoadDataTable(Q_GET_EXCH_RATE1, False, currency1, rateDate, sourcePriceListID)
            If dt.Rows.Count > 0 Then
                r1 = CommonRes.GetDecimal(dt.Rows(0)("Rate"))
            End If
        End If

        ' An unknown currency returns no row and leaves the rate at 0, which is reported here
        ' instead of dividing by zero.
        If r1 = 0 Then Throw New Exception(String.Format("Неуспешно определяне на валутен курс за {0}", currency1))

        If currency2 = "BGN" Then
            r2 = 1
        Else
            dt = mSqlHelper.LoadDataTable(Q_GET_EXCH_RATE2, False, currency2, rateDate, sourcePriceListID)
            If dt.Rows.Count > 0 Then
                r2 = CommonRes.GetDecimal(dt.Rows(0)("Rate"))
            End If
        End If

        If r2 = 0 Then Throw New Exception(String.Format("Неуспешно определяне на валутен курс за {0}", currency2))

        Return (r1/r2)

    End Function

    ''' <summary>
    ''' Returns how many unit2 there are per unit1, so a price per unit2 times the result is a price
    ''' per unit1. unit1 is first turned into pieces, and unit2 must be kg or m unless both units
    ''' are equal. For example, kg against m with 2 kg and 6 m per piece gives 0.5 × 6 = 3.
    ''' </summary>
    Public Function GetUnitRate(ByVal unit1 As String, ByVal unit2 As String) As Decimal
        Dim rate As Decimal = 1
        ' Equal codes, including two empty ones, need no per-piece data.
        If unit1 = unit2 Then Return 1
        Dim unit1ToUnit2 As Double

        If unit1 = "бр" Then
            unit1ToUnit2 = 1
        ElseIf unit1 = "kg" AndAlso WeightPerPcs > 0 Then
            unit1ToUnit2 = 1/WeightPerPcs
        ElseIf unit1 = "m" AndAlso LengthPerPcs > 0 Then
            unit1ToUnit2 = 1/LengthPerPcs
        Else
            Throw New Exception(String.Format("Невъзможна конверсия на {0} към {1}. Component: {2}, Price Group: {3}",
                                               unit2, unit1, ComponentID, If(BasePrice IsNot Nothing, BasePrice.ComponentID, "")))
        End If

        If unit2 = "kg" AndAlso WeightPerPcs > 0 Then
            rate = WeightPerPcs*unit1ToUnit2
        ElseIf unit2 = "m" AndAlso LengthPerPcs > 0 Then
            rate = LengthPerPcs*unit1ToUnit2
        Else
            Throw New Exception(String.Format("Невъзможна конверсия на {0} към {1}. Component: {2}, Price Group: {3}",
                                               unit2, unit1, ComponentID, If(BasePrice IsNot Nothing, BasePrice.ComponentID, "")))
        End If

        If rate = 0 Then Throw New Exception(String.Format("Невъзможна конверсия на {0} към {1}. Component: {2}, Price Group: {3}",
                                               unit2, unit1, ComponentID, If(BasePrice IsNot Nothing, BasePrice.ComponentID, "")))
        Return rate
    End Function

    ''' <summary>
    ''' Builds the description from the root base upward: the base text comes first, then this
    ''' level's price list, percent and amount markup or discount.
    ''' </summary>
    Public Overrides Function ToString() As String

        Dim str As String = String.Empty

        If BasePrice IsNot Nothing Then
            str &= BasePrice.ToString & str
        End If

        If IsBase Then
            str &= String.Format("ЦЛ {0}", PriceListName)
        End If

        If CorrectionPercent.HasValue AndAlso CorrectionPercent <> 0 Then
            If CorrectionPercent > 0 Then
                str &= String.Format(" с надценка {0}% ", CorrectionPercent)
            Else
                str &= String.Format(" с отстъпка {0}% ", Math.Abs(CorrectionPercent.Value))
            End If
        End If

        If CorrectionAmount.HasValue AndAlso CorrectionAmount <> 0 Then
            If CorrectionAmount > 0 Then
                str &= String.Format(" с надценка {0} {1} на {2}", CorrectionAmount, CorrectionCurrency, UnitCode)
            Else
                str &= String.Format(" с отстъпка {0} {1} на {2}", Math.Abs(CorrectionAmount.Value), CorrectionCurrency,
                                     UnitCode)
            End If
        End If

        Return str
    End Function

    ''' <summary>
    ''' Returns the nearest PriceListID from this level downward, or Nothing. It is declared without
    ''' a type, so callers receive an Object.
    ''' </summary>
    Public Function GetSourcePriceListID()
        Dim c As Price = Me
        While c IsNot Nothing
            If c.PriceListID.HasValue Then Return c.PriceListID
            c = c.BasePrice
        End While

        Return Nothing
    End Function

#End Region

#Region "To Datatable"

    ''' <summary>
    ''' Produces one row per level, from this level down to the root base.
    ''' </summary>
    Public Function ToDataTable() As DataTable
        Dim dt As New DataTable("Price")
        dt.Columns.Add("Price", GetType(Decimal))
        dt.Columns.Add("GrossPrice", GetType(Decimal))
        dt.Columns.Add("CorrectionPercent", GetType(Decimal))
        dt.Columns.Add("CorrectionAmount", GetType(Decimal))
        dt.Columns.Add("CorrectionCurrency", GetType(String))
        dt.Columns.Add("AccruedCorrectionPercent", GetType(Decimal))
        dt.Columns.Add("AccruedCorrectionAmount", GetType(Decimal))
        dt.Columns.Add("ComponentID", GetType(String))
        dt.Columns.Add("SaleQty", GetType(Decimal))
        dt.Columns.Add("SaleDate", GetType(Date))
        dt.Columns.Add("Notes", GetType(String))
        dt.Columns.Add("PriceListName", GetType(String))
        dt.Columns.Add("PriceProfileName", GetType(String))
        dt.Columns.Add("Currency", GetType(String))
        dt.Columns.Add("CurrencyRate", GetType(Decimal))
        dt.Columns.Add("UnitCode", GetType(String))
        dt.Columns.Add("UnitRate", GetType(Decimal))

        Dim currentPrice As Price = Me

        While currentPrice IsNot Nothing
            Dim r As DataRow = dt.NewRow
            ' Reading the gross price and Price first runs the conversion, which fills
            ' CurrencyRate and UnitRate before they are written below.
            Dim grossPrice As Decimal? = currentPrice.GetGrossPrice
            r("Price") = currentPrice.Price.GetValueOrDefault
            If grossPrice.HasValue Then r("GrossPrice") = grossPrice.Value
            r("CorrectionPercent") = currentPrice.CorrectionPercent.GetValueOrDefault
            r("CorrectionAmount") = currentPrice.CorrectionAmount.GetValueOrDefault
            r("CorrectionCurrency") = currentPrice.CorrectionCurrency
            r("AccruedCorrectionPercent") = currentPrice.AccruedCorrectionPercent
            r("ComponentID") = currentPrice.ComponentID
            r("SaleQty") = currentPrice.SaleQty
            r("SaleDate") = currentPrice.SaleDate
            r("PriceListName") = currentPrice.PriceListName
            r("PriceProfileName") = currentPrice.PriceProfileName
            r("Currency") = currentPrice.Currency
            ' Rates that are 1 or missing are stored as DBNull, so only real conversions show up.
            r("CurrencyRate") = If(currentPrice.CurrencyRate.GetValueOrDefault(1) <> 1, currentPrice.CurrencyRate, DBNull.Value)
            r("UnitCode") = currentPrice.UnitCode
            r("UnitRate") = If(currentPrice.UnitRate.GetValueOrDefault(1) <> 1, currentPrice.UnitRate, DBNull.Value)
            r("Notes") = currentPrice.Notes
            dt.Rows.Add(r)
            currentPrice = currentPrice.BasePrice
        End While

        Return dt
    End Function

#End Region

#End Region

End Class
