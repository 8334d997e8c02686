' Holds one price-list entry for a component and keeps its price and its converted PriceBGN in
' step through the price list's currency rate. One constructor loads an existing entry by ID from
' PriceList2Component joined with its header. The other builds an entry from given values and
' reads the price list itself only for a missing name or currency. Both end by loading the rate,
' which computes PriceBGN from the already set Price. Setters raise change events for listeners,
' and FuturePrices lists entries of the same list and component from StartDate on.
Imports RKbaseCommon

Public Class PriceEdit
    Public Event FuturePricesChanged As EventHandler
    Public Event PriceChanged As EventHandler
    Public Event PercentChanged As EventHandler
    Public Event PriceBGNChanged As EventHandler

    Public Property ID As Integer?
    Public Property Price As Decimal?
        Get
            Return mPrice
        End Get
        Set(value As Decimal?)
            ' A null old value always passes this check, so assigning Nothing over Nothing still
            ' raises PriceChanged.
            If Not mPrice.HasValue OrElse Not Nullable.Equals(mPrice, value) Then
                mPrice = value
                If CurrencyRate IsNot Nothing Then
                    ' A null Price counts as 0, and the product is rounded to 4 places; for
                    ' example Price 12.5 at rate 1.95583 gives 24.447875, stored as 24.4479.
                    mPriceBGN = Math.Round(Price.GetValueOrDefault * CurrencyRate.GetValueOrDefault, 4)
                    RaiseEvent PriceBGNChanged(Me, EventArgs.Empty)
                End If
                RaiseEvent PriceChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property
    Private mPrice As Decimal?
    Public Property Percent As Decimal?
        Get
            Return mPercent
        End Get
        Set(value As Decimal?)
            If Not mPercent.HasValue OrElse Not Nullable.Equals(mPercent, value) Then
                mPercent = value
                RaiseEvent PercentChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property
    Private mPercent As Decimal?
    Public Property StartDate As Date
        Get
            Return mStartDate
        End Get
        Set(value As Date)
            mStartDate = value
            RaiseEvent FuturePricesChanged(Me, EventArgs.Empty)
        End Set
    End Property
    Private mStartDate As Date

    Public Property PriceListName As String
    Public Property CurrencyID As String
    Public Property CurrencyRate As Decimal?
        Get
            Return mCurrencyRate
        End Get
        Set(value As Decimal?)
            ' A new rate recomputes PriceBGN from the unchanged Price, so only PriceBGNChanged is
            ' raised, never PriceChanged.
            If Not mCurrencyRate.HasValue OrElse mCurrencyRate <> value Then
                mCurrencyRate = value
                If CurrencyRate IsNot Nothing Then
                    mPriceBGN = Math.Round(Price.GetValueOrDefault * CurrencyRate.GetValueOrDefault, 4)
                    RaiseEvent PriceBGNChanged(Me, EventArgs.Empty)
                End If
            End If
        End Set
    End Property
    Private mCurrencyRate As Decimal?
    Public Property PriceBGN As Decimal?
        Get
            Return mPriceBGN
        End Get
        Set(value As Decimal?)
            If Not mPriceBGN.HasValue OrElse Not Nullable.Equals(mPriceBGN, value) Then
                mPriceBGN = value
                If CurrencyRate IsNot Nothing Then
                    ' Writes the field rather than the Price property, so the reverse conversion
                    ' does not trigger a second recomputation of PriceBGN; for example 24.4479 /
                    ' 1.95583 is about 12.5000128, stored as 12.5000.
                    mPrice = Math.Round(mPriceBGN.GetValueOrDefault / CurrencyRate.GetValueOrDefault, 4)
                    RaiseEvent PriceChanged(Me, EventArgs.Empty)
                End If
                RaiseEvent PriceBGNChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property
    Private mPriceBGN As Decimal?

    Public Property ComponentID As String
    Public Property PriceListID As Integer?
    Public Property PartnerComponentCode As String
    Public Property PartnerComponentDescription As String

    Public Property KeepFuturePrices As Boolean = True

    Public ReadOnly Property FuturePrices As DataTable
        Get
            ' ValidTo is the StartDate of the next non-deleted entry for the same list and
            ' component, or null for the latest one. The query runs again on every read.
            Dim sql = "SELECT p2c.ID, 
p2c.ComponentID, 
p2c.PriceListID,
p2c.Price, 
p2c.[Percent],
p2c.StartDate,
CAST(ISNULL(p2c.IsDeleted, 0) AS VARCHAR(1)) AS IsDeleted,
ISNULL(p2c.LastEditOn, p2c.CreatedOn) AS LastEditOn, 
em.EmployeeName AS LastEditByEmployeeName, 
(SELECT TOP 1 next_price.StartDate FROM PriceList2Component next_price
WHERE 
next_price.PriceListID=p2c.PriceListID 
AND ISNULL(p2c.IsDeleted, 0)=0
AND next_price.ComponentID=p2c.ComponentID 
AND next_price.StartDate>p2c.StartDate
AND ISNULL(next_price.IsDeleted, 0)=0
ORDER BY next_price.StartDate) AS ValidTo
FROM PriceList2Component p2c
LEFT JOIN EmployeeMaster em ON em.EmployeeNo=ISNULL(p2c.LastEditBy, p2c.CreatedBy)
WHERE 
p2c.PriceListID=@PARAM0
AND p2c.ComponentID=@PARAM1
AND p2c.StartDate>=@PARAM2
AND ISNULL(p2c.IsDeleted, 0)=0
ORDER BY StartDate, ISNULL(p2c.LastEditOn, p2c.CreatedOn)"
            ' The three values fill @PARAM0, @PARAM1 and @PARAM2 in the order given.
            Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, PriceListID, ComponentID, StartDate)
        End Get
    End Property

    Public Sub New(ByVal id As Integer)
        Dim sql = "SELECT p2c.ID, p2c.ComponentID, p2c.PriceListID, p2c.Price, p2c.[Percent], p2c.StartDate,
h.Currency, h.Name AS PriceListName
FROM PriceList2Component p2c
JOIN PriceListHeader h ON h.ID=p2c.PriceListID
WHERE p2c.ID=@PARAM0"
        Dim dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, id)
        ' When no row matches, ID stays Nothing and no rate is loaded, so every other value keeps
        ' its default.
        If dt.Rows.Count > 0 Then
            Me.ID = id
            ComponentID = CommonRes.GetStr(dt.Rows(0)("ComponentID"))
            CurrencyID = CommonRes.GetStr(dt.Rows(0)("Currency"))
            ' The rate is still unset here, so PriceBGN is only computed once LoadCurrencyRate
            ' runs at the end.
            Price = CommonRes.GetDecimal(dt.Rows(0)("Price"))
            Percent = CommonRes.GetDecimal(dt.Rows(0)("Percent"))
            PriceListID = CommonRes.GetInt(dt.Rows(0)("PriceListID"))
            PriceListName = CommonRes.GetStr(dt.Rows(0)("PriceListName"))
            StartDate = CommonRes.GetDate(dt.Rows(0)("StartDate"))
            LoadCurrencyRate()
        End If
    End Sub

    Public Sub New(ByVal priceListID As Integer, ByVal priceListName As String, ByVal currency As String, ByVal componentID As String, ByVal price? As Decimal, ByVal percent? As Decimal, ByVal startDate? As Date, ByVal parnerComponentCode As String, partnerComponentDescription As String)
        Me.PriceListID = priceListID
        ' The table is shared by both branches, so the price list is fetched at most once even
        ' when name and currency are both missing.
        Dim dt As DataTable = Nothing
        If Not String.IsNullOrWhiteSpace(priceListName) Then
            Me.PriceListName = priceListName
        Else
            If dt Is Nothing Then dt = CommonDAL.GetPriceList(priceListID)
            If dt.Rows.Count > 0 Then Me.PriceListName = CommonRes.GetStr(dt.Rows(0)("Name"))
        End If
        If Not String.IsNullOrWhiteSpace(currency) Then
            Me.CurrencyID = currency
        Else
            If dt Is Nothing Then dt = CommonDAL.GetPriceList(priceListID)
            If dt.Rows.Count > 0 Then CurrencyID = CommonRes.GetStr(dt.Rows(0)("Currency"))
        End If
        Me.ComponentID = componentID
        Me.Price = price
        Me.Percent = percent
        ' startDate must have a value, because reading Value from an empty nullable throws.
        Me.StartDate = startDate.Value
        Me.PartnerComponentCode = parnerComponentCode
        Me.PartnerComponentDescription = partnerComponentDescription
        LoadCurrencyRate()
    End Sub

    ''' <summary>
    ''' Needs PriceListID already set. Setting CurrencyRate then recomputes PriceBGN from the
    ''' current Price, which is why both constructors call this last.
    ''' </summary>
    Private Sub LoadCurrencyRate()
        Dim sql = "SELECT exact.fPriceListCurrencyRate(@PARAM0)"
        CurrencyRate = CommonRes.GetDecimal(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, PriceListID))
    End Sub
End Class
