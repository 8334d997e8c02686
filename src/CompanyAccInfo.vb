Public Class CompanyAccInfo

    Public Shared Function CompanyName(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                       ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select CompanyName from Company where CompanyID=@PARAM0", companyID))
    End Function
    Public Shared Function CompanyCity(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                       ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select City from Company where CompanyID=@PARAM0", companyID))
    End Function
    Public Shared Function CompanyAddress(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                          ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select Address from Company where CompanyID=@PARAM0", companyID))
    End Function
    Public Shared Function CompanyZip(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                      ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select Zip from Company where CompanyID=@PARAM0", companyID))
    End Function
    Public Shared Function CompanyEIK(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                      ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select EIK from Company where CompanyID=@PARAM0", companyID))
    End Function
    Public Shared Function CompanyEIK_DDS(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                          ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select EIK_DDS from Company where CompanyID=@PARAM0", companyID))
    End Function

    ''' <summary>
    ''' The VAT, customs and expense account-key lookups from here on differ only in the column
    ''' named in the SQL. Each has a matching GlobalMSSqlHelper overload further down, and both must
    ''' change together if a column is renamed.
    ''' </summary>
    Public Shared Function SalesVATAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                          ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select SalesVATAccKey from Company where CompanyID=@PARAM0", companyID))
    End Function
    Public Shared Function PurchaseVATAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                             ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select PurchaseVATAccKey from Company where CompanyID=@PARAM0", companyID))
    End Function
    Public Shared Function RCtVOPAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                        ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select RCtVOPAccKey from Company where CompanyID=@PARAM0", companyID))
    End Function

    Public Shared Function RDtVOPAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                        ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select RDtVOPAccKey from Company where CompanyID=@PARAM0", companyID))
    End Function

    Public Shared Function CustomAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                        ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select CustomAccKey from Company where CompanyID=@PARAM0", companyID))
    End Function

    Public Shared Function ImportVATAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                           ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select ImportVATAccKey from Company where CompanyID=@PARAM0", companyID))
    End Function
    Public Shared Function MOSAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                     ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select MOSAccKey from Company where CompanyID=@PARAM0", companyID))
    End Function
    Public Shared Function ExpDistribAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                            ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select ExpDistribAccKey from Company where CompanyID=@PARAM0", companyID))
    End Function
    Public Shared Function RateIncomAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                           ByVal companyID As Integer) As String
        ' The SQL column is RateIncomeAccKey, spelled differently from the method name
        ' RateIncomAccKey, so a text search by one name will not find the other.
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select RateIncomeAccKey from Company where CompanyID=@PARAM0", companyID))
    End Function

    Public Shared Function RateExpenseKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                          ByVal companyID As Integer) As String
        ' The SQL reads RateExpenseAccKey although the method is named RateExpenseKey.
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select RateExpenseAccKey from Company where CompanyID=@PARAM0", companyID))
    End Function
    Public Shared Function ReEvalIncomeAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                              ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select ReEvalIncomeAccKey from Company where CompanyID=@PARAM0", companyID))
    End Function
    Public Shared Function PayableAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                         ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select PayableAccKey from Company where CompanyID=@PARAM0", companyID))
    End Function
    ''' <summary>
    ''' Overload without a company ID: the query has no WHERE clause and no ORDER BY. The value
    ''' comes from whichever Company row the scalar read returns first, and the SQL does not fix
    ''' which row that is when the table holds several companies.
    ''' </summary>
    Public Shared Function PayableAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select PayableAccKey from Company"))
    End Function
    Public Shared Function ReceivableAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                            ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select ReceivableAccKey from Company where CompanyID=@PARAM0", companyID))
    End Function
    ''' <summary>
    ''' Same unfiltered form as the PayableAccKey overload without an ID, here for the
    ''' ReceivableAccKey column.
    ''' </summary>
    Public Shared Function ReceivableAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select ReceivableAccKey from Company"))
    End Function
    Public Shared Function DiscountTakenAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                               ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select DiscountTakenAccKey from Company where CompanyID=@PARAM0", companyID))
    End Function
    ''' <summary>
    ''' Unfiltered form for DiscountTakenAccKey, with the same row choice as the other overloads
    ''' without an ID.
    ''' </summary>
    Public Shared Function DiscountTakenAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select DiscountTakenAccKey from Company"))
    End Function

    Public Shared Function DiscountGivenAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                               ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select DiscountGivenAccKey from Company where CompanyID=@PARAM0", companyID))
    End Function
    ''' <summary>
    ''' Unfiltered form for DiscountGivenAccKey.
    ''' </summary>
    Public Shared Function DiscountGivenAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select DiscountGivenAccKey from Company"))
    End Function
    Public Shared Function CAPurchaseVatAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                               ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select CAPurchaseVatAccKey from Company where CompanyID=@PARAM0", companyID))
    End Function

    ''' <summary>
    ''' Date lookup: GetDate converts the scalar. IsYPClosed compares document dates against this
    ''' value for company 1.
    ''' </summary>
    Public Shared Function ClosedPeriod(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                        ByVal companyID As Integer) As Date
        Return RKbaseCommon.CommonRes.GetDate(sqlHelper.ExecuteScalar("select ClosedPeriod from Company where CompanyID=@PARAM0", companyID))
    End Function

    ''' <summary>
    ''' Fixes the company to ID 1 while still using the caller's helper, unlike ClosedPeriod, which
    ''' always needs an explicit ID.
    ''' </summary>
    Public Shared Function ClosedPeriodDim(ByVal sqlHelper As RKbaseCommon.MSSqlHelper) As Date
        Return ClosedPeriodDim(sqlHelper, 1)
    End Function

    Public Shared Function ClosedPeriodDim(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                           ByVal companyID As Integer) As Date
        Return RKbaseCommon.CommonRes.GetDate(sqlHelper.ExecuteScalar("select ClosedPeriodDim from Company where CompanyID=@PARAM0", companyID))
    End Function

    ''' <summary>
    ''' Not a database read: the rate comes from the application setting named VAT through
    ''' CommonRes.SettingDbl. It is therefore the same for every company and ignores any helper or
    ''' company ID.
    ''' </summary>
    Public Shared ReadOnly Property VATPct() As Double
        Get
            Return RKbaseCommon.CommonRes.SettingDbl("VAT")
        End Get
    End Property

    Public Shared Function ScrapDistribAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                              ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select ScrapDistribAccKey from Company where CompanyID=@PARAM0", companyID))
    End Function

    Public Shared Function ExpAdminAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                          ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select ExpAdminAccKey from Company where CompanyID=@PARAM0", companyID))
    End Function
    Public Shared Function ExpSalesAccKey(ByVal sqlHelper As RKbaseCommon.MSSqlHelper,
                                          ByVal companyID As Integer) As String
        Return RKbaseCommon.CommonRes.GetStr(sqlHelper.ExecuteScalar("select ExpSalesAccKey from Company where CompanyID=@PARAM0", companyID))
    End Function
    ''' <summary>
    ''' Tells whether a document date falls within the closed period of company 1, the only company
    ''' this check consults. Each call issues a fresh ClosedPeriod query through the given helper.
    ''' </summary>
    Public Shared Function IsYPClosed(sqlHelper As RKbaseCommon.MSSqlHelper,
                                DocDate As System.DateTime) As Boolean
        ' The comparison is inclusive: a date equal to the closed-period date counts as closed and
        ' returns True, and only strictly later dates return False. DateTime comparison includes
        ' the time of day. So if the stored date carries no time, a document at 10:00 on that same
        ' day is later and counts as open.
        If DocDate > ClosedPeriod(sqlHelper, 1) Then Return False Else Return True
    End Function

    ''' <summary>
    ''' From here on each overload forwards to its twin that takes a helper, passing
    ''' MSSqlHelper.GlobalMSSqlHelper. These calls therefore all use whatever connection that shared
    ''' helper holds at call time.
    ''' </summary>
    Public Shared Function CompanyName(ByVal companyID As Integer) As String
        Return CompanyName(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    Public Shared Function CompanyCity(ByVal companyID As Integer) As String
        Return CompanyCity(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    Public Shared Function CompanyAddress(ByVal companyID As Integer) As String
        Return CompanyAddress(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    Public Shared Function CompanyZip(ByVal companyID As Integer) As String
        Return CompanyZip(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    Public Shared Function CompanyEIK(ByVal companyID As Integer) As String
        Return CompanyEIK(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    Public Shared Function CompanyEIK_DDS(ByVal companyID As Integer) As String
        Return CompanyEIK_DDS(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function

    Public Shared Function SalesVATAccKey(ByVal companyID As Integer) As String
        Return SalesVATAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    Public Shared Function PurchaseVATAccKey(ByVal companyID As Integer) As String
        Return PurchaseVATAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    Public Shared Function RCtVOPAccKey(ByVal companyID As Integer) As String
        Return RCtVOPAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    Public Shared Function RDtVOPAccKey(ByVal companyID As Integer) As String
        Return RDtVOPAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    Public Shared Function CustomAccKey(ByVal companyID As Integer) As String
        Return CustomAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    Public Shared Function ImportVATAccKey(ByVal companyID As Integer) As String
        Return ImportVATAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    Public Shared Function MOSAccKey(ByVal companyID As Integer) As String
        Return MOSAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    Public Shared Function ExpDistribAccKey(ByVal companyID As Integer) As String
        Return ExpDistribAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    Public Shared Function RateIncomAccKey(ByVal companyID As Integer) As String
        Return RateIncomAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function

    Public Shared Function ReEvalIncomeAccKey(ByVal companyID As Integer) As String
        Return ReEvalIncomeAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    ''' <summary>
    ''' This form filters by company, while PayableAccKey() below runs the unfiltered query.
    ''' </summary>
    Public Shared Function PayableAccKey(ByVal companyID As Integer) As String
        Return PayableAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    ''' <summary>
    ''' Forwards to the unfiltered query, not to company 1.
    ''' </summary>
    Public Shared Function PayableAccKey() As String
        Return PayableAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper)
    End Function
    Public Shared Function RateExpenseKey(ByVal companyID As Integer) As String
        Return RateExpenseKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    ''' <summary>
    ''' Unfiltered on the global helper: it reads ReceivableAccKey from whichever Company row the
    ''' scalar read returns.
    ''' </summary>
    Public Shared Function ReceivableAccKey() As String
        Return ReceivableAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper)
    End Function
    Public Shared Function DiscountTakenAccKey(ByVal companyID As Integer) As String
        Return DiscountTakenAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    Public Shared Function DiscountTakenAccKey() As String
        Return DiscountTakenAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper)
    End Function
    Public Shared Function DiscountGivenAccKey(ByVal companyID As Integer) As String
        Return DiscountGivenAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    Public Shared Function DiscountGivenAccKey() As String
        Return DiscountGivenAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper)
    End Function
    Public Shared Function CAPurchaseVatAccKey(ByVal companyID As Integer) As String
        Return CAPurchaseVatAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function

    ''' <summary>
    ''' Shares the global helper with IsYPClosed's query only when callers pass no other helper
    ''' there.
    ''' </summary>
    Public Shared Function ClosedPeriod(ByVal companyID As Integer) As Date
        Return ClosedPeriod(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    ''' <summary>
    ''' Same company-1 default as ClosedPeriodDim(sqlHelper), but run on the global helper.
    ''' </summary>
    Public Shared Function ClosedPeriodDim() As Date
        Return ClosedPeriodDim(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, 1)
    End Function
    Public Shared Function ClosedPeriodDim(ByVal companyID As Integer) As Date
        Return ClosedPeriodDim(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function

    Public Shared Function ScrapDistribAccKey(ByVal companyID As Integer) As String
        Return ScrapDistribAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function

    Public Shared Function ExpAdminAccKey(ByVal companyID As Integer) As String
        Return ExpAdminAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, companyID)
    End Function
    ''' <summary>
    ''' Unlike its siblings, this overload takes an Object and converts it with CInt before
    ''' forwarding. A numeric string such as "7" becomes 7, and a fractional value rounds to even,
    ''' so 2.5 gives 2. Nothing becomes 0, and non-numeric text throws InvalidCastException.
    ''' </summary>
    Public Shared Function ExpSalesAccKey(ByVal companyID As Object) As String
        Return ExpSalesAccKey(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper, CInt(companyID))
    End Function


End Class
