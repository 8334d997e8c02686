' Builds report data tables, launches XML reports and rebuilds sales-order product allocations,
' all through the shared global SQL helper. The inventory and price reports first load rows with
' SQL and then fill cost or quantity columns row by row in .NET. GetPriceGroup works with
' CheckAttrCompatibility to pick a price group from attribute rules, and MakeSOAllocations calls
' MakeAllocation once per release. Option Compare Text makes every = and Select Case string test
' here case-insensitive, so "M", "Kg", "open" or "al" match their lower- or upper-case literals.
Option Compare Text

Imports System.Windows.Forms
Imports RKbaseCommon
Imports RKbaseControlLib

Partial Public Class DravovexCommon
    Inherits AlrenorCommon

    ''' <summary>
    ''' Returns the on-hand stock of a folder's components per warehouse at cutDate, priced with
    ''' sale prices from priceProfileID.
    ''' </summary>
    Public Shared Function Report_InventoryValue(warehouseMasterID As Integer?, priceProfileID As Integer, cutDate As Date?, folderID As Integer?, companyID As Integer?) As DataTable
        ' Components are first narrowed to the folder in a table variable. When @PARAM0 is null
        ' every active warehouse is scanned; otherwise only that warehouse is, whether or not it
        ' is inactive. Only rows with Qty above zero are kept, and the totals are per-unit values
        ' times Qty, e.g. NET_WEIGHT 1.2 and Qty 5 give TotalWeight 6.
        Dim sb As String =
            "DECLARE @Component TABLE (ID VARCHAR(25), Description VARCHAR(800), UnitCode VARCHAR(10), NET_WEIGHT FLOAT, LENGTH FLOAT)

INSERT INTO @Component
SELECT c.ID, c.Description, c.UnitCode, c.NET_WEIGHT, c.LENGTH FROM vComponentWithAttributes c
WHERE exact.ContainedInFolder(@PARAM2, c.ID)=1


;WITH inventory AS (SELECT wm.WarehouseMasterID, wm.WarehouseName, 
we.EntityID,
c.UnitCode, c.NET_WEIGHT, c.LENGTH, c.Description,
exact.fGetQtyOnHandWarehouseToDate(@PARAM1, we.EntityID, NULL, wm.WarehouseMasterID, NULL) AS Qty
FROM WarehouseMaster wm
JOIN vWarehouseEntities we ON we.WarehouseMasterID=wm.WarehouseMasterID
JOIN @Component c ON we.EntityID=c.ID
WHERE ((@PARAM0 IS NULL AND ISNULL(wm.Inactive, 0)=0) OR wm.WarehouseMasterID=@PARAM0))

SELECT i.*,
i.NET_WEIGHT * i.Qty AS TotalWeight,
i.LENGTH * i.Qty AS TotalLength
FROM inventory i
WHERE i.Qty>0
"
        ' When no company is given, it is taken from the selected warehouse so that the price
        ' lookup below has a company.
        If Not companyID.HasValue Then
            companyID = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT CompanyID FROM WarehouseMaster WHERE WarehouseMasterID=@PARAM0", warehouseMasterID))
        End If
        ' warehouseMasterID, cutDate and folderID fill @PARAM0, @PARAM1 and @PARAM2 in that order.
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sb, False, warehouseMasterID, cutDate, folderID)
        ' The added columns start as DBNull; the loop below sets only UnitCost, AmountCost and
        ' NoCost.
        dt.Columns.Add("UnitCost", GetType(Double))
        dt.Columns.Add("AmountCost", GetType(Double))
        dt.Columns.Add("Margin", GetType(Double))
        dt.Columns.Add("MarginAmount", GetType(Double))

        dt.Columns.Add("UnitCostPerM", GetType(Double))
        dt.Columns.Add("UnitCostPerKg", GetType(Double))
        dt.Columns.Add("UnderCost", GetType(Integer))
        dt.Columns.Add("NoCost", GetType(Integer))

        dt.Columns.Add("BaseQty", GetType(Double))
        dt.Columns.Add("BaseUnitCode", GetType(String))
        dt.Columns.Add("BaseUnitPrice", GetType(Double))
        dt.Columns.Add("BaseUnitPriceAfterDiscount", GetType(Double))
        dt.Columns.Add("BaseUnitCost", GetType(Double))

        Dim cnt As Integer = 0
        For Each dRow As DataRow In dt.Rows
            cnt += 1
            ' One price lookup per row, in the fixed currency "BGN", at cutDate and in the row's
            ' own unit, with no partner, warehouse or quantity.
            Dim salePrice As Price = PriceHelper.FindSalePrice(MSSqlHelper.GlobalMSSqlHelper, priceProfileID, Nothing, Nothing, dRow("EntityID"), "BGN", cutDate, Nothing, dRow("UnitCode"), companyID)
            Dim basecode As String = salePrice.BaseUnitCode
            Dim baseUnitPrice As Decimal

            If Not salePrice.BasePrice Is Nothing Then
                baseUnitPrice = salePrice.BasePrice.UnitCost.GetValueOrDefault
            End If
            dRow("UnitCost") = salePrice.UnitCost.GetValueOrDefault()
            ' A missing unit cost counts as 0, so e.g. UnitCost 2.5 with Qty 4 gives AmountCost
            ' 10, and no price gives 0.
            dRow("AmountCost") = Convert.ToDouble(salePrice.UnitCost.GetValueOrDefault()) * CommonRes.GetDbl(dRow("Qty"))
            ' Qty is always above zero here, so a zero amount means the price lookup gave no or
            ' zero cost; such rows are flagged with NoCost = 1.
            If CommonRes.GetDecimal(dRow("AmountCost")) = 0 Then
                dRow("NoCost") = 1
            Else
                dRow("NoCost") = 0
            End If

            ' Reports progress after each row as the current count out of the total row count.
            ShowProgress("Зареждане на цени.", dt.Rows.Count, cnt)
        Next

        Return dt
    End Function

    ''' <summary>
    ''' Returns the full price calculation for one component as a table, built by Price.ToDataTable.
    ''' </summary>
    Public Shared Function Report_PriceDetails(componentID As String, priceProfileID As Integer?, partnersID As Integer?, warehouseMasterID As Integer?, qty As Integer?, saleDate As Date?, currencyID As String, unitCode As String, companyID As Integer?) As DataTable
        ' The warning does not stop the method; the price lookup still runs with both values
        ' empty.
        If Not priceProfileID.HasValue AndAlso Not partnersID.HasValue Then MessageBox.Show("Ценови профил или клиент трябва да бъдат избрани задължително!", "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ' An empty sale date becomes today and an empty quantity becomes 0.
        Dim salePrice As Price = PriceHelper.FindSalePrice(MSSqlHelper.GlobalMSSqlHelper, priceProfileID, partnersID, warehouseMasterID, componentID, currencyID, saleDate.GetValueOrDefault(Date.Today), qty.GetValueOrDefault(), unitCode, companyID)
        Return salePrice.ToDataTable()
    End Function

    Public Shared Function Report_SupplierInvoiceUnitCost(supplierInvoiceID As Integer?) As DataTable
        Dim sb As String =
            "SELECT m.SupplierInvoiceID, m.SupplierInvoiceNo, m.InvoiceDate, m.InvoiceType,
d.SupplierInvoiceDetailID, d.EntityID, d.EntityDescription, d.UnitPrice, m.CurrencyID FROM SupplierInvoiceDetail d
JOIN SupplierInvoiceMaster m ON m.SupplierInvoiceID=d.SupplierInvoiceID
WHERE m.SupplierInvoiceID=@PARAM0"

        Dim dtRet As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sb, False, supplierInvoiceID)
        dtRet.Columns.Add("UnitCost", GetType(Decimal))
        For Each dr As DataRow In dtRet.Rows
            ' Each invoice line gets its cost from CalculateSupplierInvoiceDetailUnitCost, one
            ' call per line, with the same three flags every time.
            dr("UnitCost") = CalculateSupplierInvoiceDetailUnitCost(dr("SupplierInvoiceDetailID"), False, True, False)
        Next
        Return dtRet
    End Function

    ''' <summary>
    ''' Returns component stock with one name and quantity column pair for each active warehouse of
    ''' the current user, optionally converted to metres or kilograms.
    ''' </summary>
    Public Shared Function Report_AllWarehouseInventory(cutDate As Date, componentID As String, folderID As Integer, productCategoryCode As Integer, supplierID As Integer, catNo As String, unitCode As String) As DataTable
        Dim sb As String =
            "SELECT 
c.ID, 
c.Description,
c.EntityType, 
c.UnitCode,
c.NET_WEIGHT AS WeightPerPcs,
c.PACK_QTY AS QtyInPack,
pc.ID as ProductCategoryID, 
pc.NameBG AS ProductCategoryName, 
c.LENGTH AS LengthPerPc,
c.Name_Pref AS CatNo,
c.PROF_TYPE_ValueDescription, 
c.PROF_TYPE_Value,
--обединени са pvc-ата, бял, бял K CO-EX и бял S CO-EX
CASE WHEN c.COVER_Value IN ('W', 'WKCOEX', 'WSCOEX') THEN 'W' ELSE c.COVER_Value END AS COVER_Value,
CASE WHEN c.COVER_Value IN ('W', 'WKCOEX', 'WSCOEX') THEN 'Бял' ELSE c.COVER_Description END AS COVER_Description,
c.COLOR_Description,
"
        ' The current employee's active warehouses decide how many columns the query gets; with
        ' none, only the fixed columns are returned.
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT DISTINCT ew.WarehouseMasterID, ew.WarehouseName FROM vWarehouseMaster ew
WHERE EmployeeID=@PARAM0 AND ISNULL(ew.Inactive, 0)=0
ORDER BY ew.WarehouseMasterID", False, CommonRes.CurrentUser.EmployeeID)

        For Each dr As DataRow In dt.Rows
            ' Apostrophes are doubled so the name stays a valid SQL string literal inside the
            ' generated text.
            Dim warehouseName As String = Convert.ToString(dr("WarehouseName")).Replace("'", "''")
            ' Each warehouse adds two columns suffixed with its ID. For warehouse 3 named "Main",
            ' WarehouseName_3 is 'Main' and QtyOnHand_3 is its stock at @PARAM0; a name of 28 or
            ' more characters is replaced by the ID. Each pair ends with a comma, which the fixed
            ' column below closes.
            sb &= String.Format("CASE WHEN LEN('{0}')<28 THEN '{1}' ELSE '{2}' END AS WarehouseName_{3}, 
exact.fGetQtyOnHandWarehouseToDate(@PARAM0, c.ID, NULL, {4}, NULL) AS QtyOnHand_{5},
", warehouseName, warehouseName, dr("WarehouseMasterID"), dr("WarehouseMasterID"), dr("WarehouseMasterID"), dr("WarehouseMasterID"))
        Next

        ' Every filter is skipped when its parameter is null, zero or empty; the catalogue number
        ' is matched as a prefix and the supplier through EntityToSupplier.
        sb &= "
c.COLOR_Value,
c.MinStoreQty
FROM vComponentWithAttributes c
LEFT JOIN ProductCategory pc on pc.ID=c.ProductCategoryID
WHERE 
(ISNULL(@PARAM1, '')='' OR c.ID=@PARAM1)
AND (ISNULL(@PARAM2, 0)=0 OR exact.ContainedInFolder(@PARAM2, c.ID)=1)
AND (ISNULL(@PARAM3, 0)=0 OR pc.ID=@PARAM3)
AND (ISNULL(@PARAM5, '')='' OR c.Name_Pref LIKE @PARAM5 + '%')
AND (ISNULL(@PARAM4, 0)=0 OR EXISTS (SELECT * FROM EntityToSupplier e WHERE e.EntityID=c.ID AND e.SupplierID=@PARAM4))"

        ' cutDate, componentID, folderID, productCategoryCode, supplierID and catNo fill @PARAM0
        ' to @PARAM5 in that order; unitCode is applied only after loading.
        Dim dtResult = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sb, False, cutDate, componentID, folderID, productCategoryCode, supplierID, catNo)
        dtResult.Columns.Add("OutUnitCode", GetType(String))

        Dim correction As Double
        For Each dr As DataRow In dtResult.Rows
            ' "m" multiplies by the per-piece length and "kg" by the per-piece weight, e.g. 10
            ' pieces of length 6 become 60 m; any other unit keeps the stored quantities and unit
            ' code.
            If unitCode = "m" Then
                correction = CommonRes.GetDbl(dr("LengthPerPc"))
                dr("OutUnitCode") = unitCode
            ElseIf unitCode = "kg" Then
                correction = CommonRes.GetDbl(dr("WeightPerPcs"))
                dr("OutUnitCode") = unitCode
            Else
                dr("OutUnitCode") = dr("UnitCode")
                correction = 1
            End If

            ' Only the generated QtyOnHand_ columns are converted, so the fixed columns keep their
            ' values.
            For Each col As DataColumn In dtResult.Columns
                If col.ColumnName.StartsWith("QtyOnHand_") Then
                    dr(col) = dr(col) * correction
                End If
            Next


        Next

        Return dtResult
    End Function

    Public Shared Sub ShowMfgOrderReport(salesOrderHeaderID As Integer, productCategoryID As Integer)
        Dim args As New Dictionary(Of String, Object)
        args.Add("SalesOrderHeader", salesOrderHeaderID)
        ' The category is passed as a string while the order ID stays an integer.
        args.Add("ProductCategoryID", productCategoryID.ToString)

        UICommandsBase.ShowXMLReportNoPrompt("MfgOrder.xml", args)
    End Sub

    Public Shared Sub ShowIntrastatReceivesDetailReport(Period_From As Date, Period_To As Date, CompanyID As Integer, TariffCode As String, Country As String, OriginCountry As String, VehicleCountry As String, IncotermsCode As String, TransportID As String, DealType As String)
        Dim args As New Dictionary(Of String, Object)
        args.Add("Period_From", Period_From)
        args.Add("Period_To", Period_To)
        args.Add("CompanyID", CompanyID)
        args.Add("TariffCode", TariffCode)
        args.Add("Country", Country)
        args.Add("OriginCountry", OriginCountry)
        args.Add("VehicleCountry", VehicleCountry)
        args.Add("IncotermsCode", IncotermsCode)
        args.Add("TransportID", TransportID)
        args.Add("DealType", DealType)

        UICommandsBase.ShowXMLReportNoPrompt("IntrastatReceivesDetail.xml", args)
    End Sub
    Public Shared Sub ShowIntrastatSendsDetailReport(Period_From As Date, Period_To As Date, CompanyID As Integer, PartnersID As Integer, TariffCode As String, Country As String, OriginCountry As String, VehicleCountry As String, IncotermsCode As String, TransportID As String, DealType As String)
        Dim args As New Dictionary(Of String, Object)
        args.Add("Period_From", Period_From)
        args.Add("Period_To", Period_To)
        args.Add("CompanyID", CompanyID)
        args.Add("PartnersID", PartnersID)
        args.Add("TariffCode", TariffCode)
        args.Add("Country", Country)
        ' OriginCountry is passed under the key "DeliveryCountry" for the sends report.
        args.Add("DeliveryCountry", OriginCountry)
        args.Add("VehicleCountry", VehicleCountry)
        args.Add("IncotermsCode", IncotermsCode)
        args.Add("TransportID", TransportID)
        args.Add("DealType", DealType)

        UICommandsBase.ShowXMLReportNoPrompt("IntrastatSendsDetail.xml", args)
    End Sub

    ''' <summary>
    ''' Builds footer lines with totals per product category code from the rows shown; filter is not
    ''' read.
    ''' </summary>
    Public Shared Function ReportFooter_CashSales(data As DataTable, filter As String) As FooterCollection
        Dim ret As New FooterCollection
        Dim cAlAm, cAlNe, cAlLe As Double
        Dim cPvAm, cPvNe, cPvLe As Double
        Dim cTrAm, cTrNe As Double
        Dim cAccAm, cOtherAm As Double
        Dim prCat As String

        For Each dr As DataRow In data.Rows
            prCat = CommonRes.GetStr(dr("ProductCategoryCode"))
            ' Only AL and PVC sum weight, TRE sums weight without length, ACC sums amount only,
            ' and any other or empty code goes to the "Други" amount.
            Select Case prCat
                Case "AL"
                    cAlAm += CommonRes.GetDbl(dr("Amount"))
                    cAlNe += CommonRes.GetDbl(dr("NetWeight"))
                    cAlLe += CommonRes.GetDbl(dr("Lenght"))
                Case "PVC"
                    cPvAm += CommonRes.GetDbl(dr("Amount"))
                    cPvNe += CommonRes.GetDbl(dr("NetWeight"))
                    cPvLe += CommonRes.GetDbl(dr("Lenght"))
                Case "TRE"
                    cTrAm += CommonRes.GetDbl(dr("Amount"))
                    cTrNe += CommonRes.GetDbl(dr("NetWeight"))
                Case "ACC"
                    cAccAm += CommonRes.GetDbl(dr("Amount"))
                Case Else
                    cOtherAm += CommonRes.GetDbl(dr("Amount"))
            End Select
        Next
        ret.Add(New FooterItem("Алуминий", String.Format(" {0:n2} кг / {1:n2} лв.", cAlNe, cAlAm), String.Empty))
        ret.Add(New FooterItem("ПВЦ", String.Format("{0:n2} кг / {1:n2} лв.", cPvNe, cPvAm), String.Empty))
        ret.Add(New FooterItem("Желязо", String.Format("{0:n2} кг / {1:n2} лв.", cTrNe, cTrAm), String.Empty))
        ret.Add(New FooterItem("Аксесоари", String.Format("{0:n2} лв.", cAccAm), String.Empty))
        ret.Add(New FooterItem("Други", String.Format("{0:n2} лв.", cOtherAm), String.Empty))
        ' The grand total adds all five amounts, e.g. AL 100 and PVC 50 with nothing else give
        ' 150.00.
        ret.Add(New FooterItem("Общо", String.Format("{0:n2} лв.", cAlAm + cPvAm + cTrAm + cAccAm + cOtherAm), String.Empty))

        Return ret
    End Function

    ''' <summary>
    ''' Rebuilds every product allocation of the order held in ds from current release balances.
    ''' </summary>
    Public Shared Sub MakeSOAllocations(ds As RKbaseCommon.RKbaseDataSet)
        ' Removes allocations whose release ID starts with the order ID followed by two
        ' dash-separated parts; a missing header ID gives 0.
        Dim sb As String = String.Format("delete ProductAllocations where SalesOrderReleaseID LIKE '{0}-%-%'", Convert.ToString(ds.SafeGet("SalesOrderHeader", "SalesOrderHeaderID", 0)).Replace("'", "''"))
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sb)

        ' BalQty is the release quantity minus what fShipQty reports as shipped, with null shipped
        ' counted as 0, e.g. 10 released and 4 shipped give 6.
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select r.*, d.Status, (r.ReleaseQty-isnull(exact.fShipQty(r.SalesOrderReleaseID),0)) as BalQty, 
            d.IsSet, d.EntityType, d.ComponentID, h.OrderDate 
            from SalesOrderRelease r 
            join SalesOrderDetail d on r.SalesOrderDetailID=d.SalesOrderDetailID 
            join SalesOrderHeader h on h.SalesOrderHeaderID=d.SalesOrderHeaderID
            where h.SalesOrderHeaderID=@PARAM0", False, ds.SafeGet("SalesOrderHeader", "SalesOrderHeaderID", 0))

        Dim ent As String
        For Each dr As DataRow In dt.Rows
            ent = CommonRes.GetStr(dr("EntityType"))
            ' An empty entity type is stored as "Comp".
            If String.IsNullOrEmpty(ent) Then
                ent = "Comp"
            End If
            MakeAllocation(dr("SalesOrderReleaseID"), dr("Status"), dr("BalQty"), ent, dr("ComponentID"))
        Next
    End Sub

    ''' <summary>
    ''' Returns the ID of the first price-group component (Type 9, optionally of classID) whose
    ''' attribute rules the component satisfies, or an empty string.
    ''' </summary>
    Public Shared Function GetPriceGroup(componentID As String, classID As String) As String
        Dim dtI As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM vComponentWithAttributes WHERE ID=@PARAM0", False, componentID)
        ' A component absent from vComponentWithAttributes gets no price group.
        If dtI.Rows.Count = 0 Then Return String.Empty

        Dim sb As String =
            "SELECT ca.ComponentID, ca.AttrID, ca.Value, fd.Text FROM ComponentAttr ca
LEFT JOIN FormulaDef fd ON fd.ID=ca.Value_FormulaID
JOIN Component c on c.ID=ca.ComponentID
WHERE c.Type=9"
        If Not String.IsNullOrEmpty(classID) Then
            sb &= " AND c.ClassID=@PARAM0"
        End If
        Dim dtPgAttr As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sb, False, classID)
        ' Sorting by ComponentID lets FindRows fetch one group's attribute rows by its ID.
        Dim dvPgAttr As New DataView(dtPgAttr, "", "ComponentID", DataViewRowState.CurrentRows)

        sb = "SELECT c.ID, c.Description, c.ClassID, 
(SELECT count(*) from ComponentAttr ca WHERE ca.ComponentID=c.ID AND (ISNULL(ca.Value, '')<>'' OR not ca.Value_FormulaID is NULL)) as AttrCount
FROM Component c
WHERE c.Type=9"
        If Not String.IsNullOrEmpty(classID) Then
            sb &= " AND c.ClassID=@PARAM0"
        End If
        ' Groups with the most set attributes are tried first, so the most specific match wins; a
        ' group with no set attributes passes every check and so matches only when nothing above
        ' it did.
        sb &= " ORDER BY (SELECT count(*) from ComponentAttr ca WHERE ca.ComponentID=c.ID AND (ISNULL(ca.Value, '')<>'' OR not ca.Value_FormulaID is NULL)) DESC"

        Dim dtPg As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sb, False, classID)
        Dim dtCompAttr As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT ca.AttrID, ca.Value FROM ComponentAttr ca
WHERE ca.ComponentID=@PARAM0", False, componentID)

        Dim s As String = String.Empty
        Dim ap As String = String.Empty
        For Each dr As DataRow In dtCompAttr.Rows
            s &= ap & "'" & dr("AttrID") & "'"
            ap = ", "
        Next

        For Each dr As DataRow In dtPg.Rows
            ' The first compatible group ends the search.
            If CheckAttrCompatibility(dtCompAttr, dvPgAttr.FindRows(dr("ID"))) Then
                Return dr("ID")
            End If
        Next

        Return String.Empty
    End Function

    ''' <summary>
    ''' A component is compatible when every group attribute with a value exists on it with that
    ''' same value and every group attribute with formula text evaluates to true over its
    ''' attributes; attributes with neither are ignored.
    ''' </summary>
    Private Shared Function CheckAttrCompatibility(dtComponentAttr As DataTable, dtPriceGroupAttr() As DataRowView) As Boolean
        Dim dvComponentAttr As New DataView(dtComponentAttr, "", "AttrID,Value", DataViewRowState.CurrentRows)
        For Each dr As DataRowView In dtPriceGroupAttr
            If Not String.IsNullOrEmpty(CommonRes.GetStr(dr("Value"))) Then
                ' The view is sorted by AttrID and Value, so Find looks up the exact pair and
                ' returns a negative index when it is absent.
                If dvComponentAttr.Find(New Object() {dr("AttrID"), dr("Value")}) < 0 Then
                    Return False
                End If
            ElseIf Not String.IsNullOrEmpty(CommonRes.GetStr(dr("Text"))) Then
                ' A new calculator per formula evaluates the text against the component's
                ' attribute rows.
                Dim fc As New BaseFormulaCalc(MSSqlHelper.GlobalMSSqlHelper)
                fc.AttrData = dtComponentAttr
                If Not fc.EvaluateBool(CommonRes.GetStr(dr("Text"))) Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    Public Shared Sub MakeAllocation(SOReleaseID As String, status As String, BalQty As Double, EntityType As String, EntityID As String)
        ' The release's old allocation is always removed first, so repeated calls never leave
        ' duplicates and non-open releases end with none.
        Dim sb As String = "delete ProductAllocations where SalesOrderReleaseID=@PARAM0"
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sb, SOReleaseID)
        ' Only open releases are allocated, with their remaining balance as the quantity.
        If status = "OPEN" Then
            sb = "insert into ProductAllocations(SalesOrderReleaseID, Qty, EntityType, EntityID)
VALUES(@PARAM0,@PARAM1,@PARAM2,@PARAM3)"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sb, SOReleaseID, BalQty, EntityType, EntityID)
        End If
    End Sub

End Class
