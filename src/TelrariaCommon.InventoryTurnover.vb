' Builds inventory-turnover tables from entities that have warehouse lot movements. Each function
' loads candidate entities with one SQL query, then for each row reads the account balance at the
' period end with AccountSaldo and the credited turnover over the preceding year with
' AccountOborot. From these it derives annual consumption and months of stock on hand, then sorts
' that figure into bands. The SKU-category function also fills a wide export layout and ranks rows
' by consumption value into A/B/C/D classes, or N for recent entities. Option Compare Text makes
' every string "=" test below case-insensitive, so "y" or "True" also match.
Option Compare Text

Imports RKbaseCommon

Partial Public Class TelrariaCommon
    ''' <summary>
    ''' Returns one row per entity that has an account key, for the year ending at the first of
    ''' endDate's month. zeroInventory "Y" keeps rows with no stock. adUnit "COM" or "MAN" narrows
    ''' account keys and picks the HFM code. entity is a prefix match and entityType is an exact
    ''' match. excludeAddMaterial and excludeObsolete act only when equal to "true".
    ''' </summary>
    Public Shared Function GetReplenishmentDataSKUCategory(ByVal endDate As DateTime, ByVal zeroInventory As String, ByVal expCenter As String,
                                                         ByVal adUnit As String, ByVal entity As String,
                                                         ByVal excludeAddMaterial As String, ByVal excludeObsolete As String, ByVal entityType As String) As DataTable
        Dim dt0 As New DataTable()
        Dim dt As New DataTable()
        Dim dr As DataRow
        Dim sql As String
        Dim accKey As String
        Dim localBOMID As String
        ' Set below to twelve months before endDate, so both the balance and the consumption
        ' window hang off the normalised endDate.
        Dim startDate As Date
        Dim amtD As Double
        Dim qtyD As Double
        Dim id As Integer
        Dim boolZeroInv As Boolean

        ' Passed to AccountOborot as its level argument for the consumption query.
        Dim lotLevel As Integer = 1

        If zeroInventory = "Y" Then
            boolZeroInv = True
        Else
            boolZeroInv = False
        End If

        ' Snaps endDate to the 1st of its month and starts the window one year earlier, clamped to
        ' 2018-01-01. Example: 2023-03-17 gives 2023-03-01 and a start of 2022-03-01, while
        ' 2018-06-10 gives 2018-06-01 with its start clamped to 2018-01-01. That makes a 151-day
        ' window instead of 365 days. IIf returns Object, and the assignment converts it back to
        ' Date.
        endDate = New Date(endDate.Year, endDate.Month, 1)
        startDate = New Date(endDate.Year - 1, endDate.Month, 1)
        startDate = IIf(startDate < #2018-01-01#, #2018-01-01#, startDate)

        ' Output layout. Many of the later export columns are filled below with fixed text or
        ' empty strings rather than query data.
        dt.Columns.Add("EntityID", GetType(String))
        dt.Columns.Add("SupplierEntityCode", GetType(String))
        dt.Columns.Add("EntityDesc", GetType(String))
        dt.Columns.Add("EntityDescEng", GetType(String))
        dt.Columns.Add("SupplierID", GetType(String))
        dt.Columns.Add("CostPerUnit", GetType(Double))
        dt.Columns.Add("CurrentInventory", GetType(Double))
        dt.Columns.Add("Amount", GetType(Double))
        dt.Columns.Add("ConsumptionPerYear", GetType(Double))
        dt.Columns.Add("ConsumptionPerYearValue", GetType(Double))
        dt.Columns.Add("MinLotQty", GetType(Double))
        dt.Columns.Add("StatusFlag1", GetType(String))
        dt.Columns.Add("StatusFlag2", GetType(String))
        dt.Columns.Add("StatusFlag3", GetType(String))
        dt.Columns.Add("StatusFlag4", GetType(String))
        dt.Columns.Add("StatusFlag5", GetType(String))
        dt.Columns.Add("StatusFlag6", GetType(String))
        dt.Columns.Add("InventoryTurnover", GetType(Double))
        dt.Columns.Add("InventoryTurnoverCat", GetType(String))
        dt.Columns.Add("FirstTransactionDate", GetType(DateTime))
        dt.Columns.Add("LastTransactionDate", GetType(DateTime))
        dt.Columns.Add("FirstTransactionLotMasterID", GetType(Integer))
        dt.Columns.Add("SKUCategory", GetType(String))
        dt.Columns.Add("ConsumptionPerYearPct", GetType(Double))
        dt.Columns.Add("ClassID", GetType(String))
        dt.Columns.Add("IsRoot", GetType(Integer))
        dt.Columns.Add("ProductStatus", GetType(Integer))

        dt.Columns.Add("EndDate", GetType(Date))
        dt.Columns.Add("CompanyHFMCode", GetType(String))
        dt.Columns.Add("SiteId", GetType(String))
        dt.Columns.Add("WarehouseId", GetType(String))
        dt.Columns.Add("ConfigID", GetType(String))
        dt.Columns.Add("SecondaryArticleNumber", GetType(String))
        dt.Columns.Add("EANSingleUnit", GetType(String))
        dt.Columns.Add("UnitCode", GetType(String))
        dt.Columns.Add("P_Pack_Size", GetType(String))
        dt.Columns.Add("SKUCategoryNew", GetType(String))
        dt.Columns.Add("ProductGroup", GetType(String))
        dt.Columns.Add("PIMproductgroup", GetType(String))
        dt.Columns.Add("Purchased", GetType(Boolean))
        dt.Columns.Add("Sold", GetType(String))
        dt.Columns.Add("Produced", GetType(Boolean))
        dt.Columns.Add("Service", GetType(String))
        dt.Columns.Add("ToOrderToStock", GetType(String))
        dt.Columns.Add("ItemGroup", GetType(String))
        dt.Columns.Add("Variant_localID", GetType(String))
        dt.Columns.Add("Active_Inactive", GetType(String))
        dt.Columns.Add("AVGSalesPrice", GetType(String))
        dt.Columns.Add("EMEIA_Platform", GetType(String))
        dt.Columns.Add("Lenght", GetType(String))
        dt.Columns.Add("Width", GetType(String))
        dt.Columns.Add("Height", GetType(String))
        dt.Columns.Add("Weight", GetType(String))
        dt.Columns.Add("SupplierID_BISM", GetType(String))
        dt.Columns.Add("EANOuterBox", GetType(String))
        dt.Columns.Add("EANInner", GetType(String))

        dt.Columns.Add("IsMKS", GetType(String))


        ' v0 takes the first and last warehouse-operation date per entity and type, skipping
        ' 'Mins' and 'Inst'. v1 adds entity details, keeps entities passing
        ' fMatchExpCenter(@PARAM1), and drops account keys starting with 60. The OUTER APPLY takes
        ' the supplier of the latest supplier invoice; with none, SupplierID is 0, the name reads
        ' internal production and Flag4 is 'Manufacture'. IsRoot is 1 when ComponentStructure
        ' lists the component as a ChildID. ProductStatus is NULL for types other than Comp and
        ' Matl.
        sql = "SELECT v1.EntityID, v1.EntityType, v1.EntityDesc,v1.ClassID, " & vbCrLf &
            "isnull(v1.EntityDescEng,v1.EntityDesc) as EntityDescEng," & vbCrLf &
            "v1.MinWHDate FirstTransactionDate,v1.MaxWHDate LastTransactionDate," & vbCrLf &
            "isnull(v2.SupplierID,0) as SupplierLocalNumber," & vbCrLf &
            "isnull(v2.SupplierID,0) as SupplierID2," & vbCrLf &
            "isnull(v2.VendorCode,v1.EntityID) as VendorCode," & vbCrLf &
            "CASE WHEN isnull(v2.SupplierID, 0)=0 THEN 'Telraria internal production' " & vbCrLf &
            "ELSE dbo.Transliterate(ISNULL(p.PartnerNameOriginal, p.PartnerName)) END as SupplierID," & vbCrLf &
            "CASE WHEN v2.SupplierID IS NOT NULL THEN exact.fStandardLeadTimeSupplier(v1.EntityID,v2.SupplierID) " & vbCrLf &
            "ELSE exact.fStandardLeadTime(v1.EntityID,v1.EntityType) END AS LeadTime," & vbCrLf &
            "CASE WHEN v2.SupplierID IS NOT NULL THEN 'Purchase' ELSE 'Manufacture' END as Flag4," & vbCrLf &
            "exact.fEntitySalesUnitPrice(v1.EntityID,DATEADD(year,-1,@PARAM0),@PARAM0) as AVGSalesPrice," & vbCrLf &
            "exact.GetEntityUnitCodeEN(v1.EntityType,v1.EntityID) AS UnitCodeEN," & vbCrLf &
            "v1.ProductGroup, v1.EntityAccKey, v1.IsMKS," & vbCrLf &
            "CASE WHEN DATEADD(MONTH, -12, @PARAM0) > v1.MinWHDate THEN 'N' ELSE 'Y' END as IsNewEntity," & vbCrLf &
            "CASE WHEN isnull(v1.Obsolete,0)=1 THEN 'Obsolete' ELSE 'Active' END AS ActiveStatus, " & vbCrLf &
            "CASE v1.EntityType WHEN 'Comp' THEN v1.[Status]" & vbCrLf &
            "WHEN 'Matl' THEN" & vbCrLf &
            "CASE WHEN isnull(v1.Obsolete,0)=1 THEN 4 ELSE 5 END " & vbCrLf &
            "END AS ProductStatus," & vbCrLf &
            "CASE v1.EntityType WHEN 'Comp' THEN" & vbCrLf &
            "CASE WHEN EXISTS (SELECT * FROM ComponentStructure cs WHERE cs.ChildID=v1.EntityID) THEN 1 ELSE 0 END" & vbCrLf &
            "ELSE 0 END AS IsRoot" & vbCrLf &
            "FROM (SELECT v0.*,pg.Name as ProductGroup,e.ClassID,e.Description as EntityDesc," & vbCrLf &
            "e.DescriptionEng as EntityDescEng, e.EntityAccKey, e.Obsolete ,e.[Status],ISNULL(ca.Value,'N') AS IsMKS " & vbCrLf &
            "FROM (SELECT l.EntityID,l.EntityType,MIN(o.Date) as MinWHDate,MAX(o.Date) as MaxWHDate" & vbCrLf &
            "FROM LotMaster l JOIN WarehouseOperations o ON o.LotMasterID=l.LotMasterID" & vbCrLf &
            "WHERE l.EntityType not IN ('Mins', 'Inst')" & vbCrLf &
            "GROUP BY l.EntityID,l.EntityType) v0 " & vbCrLf &
            "LEFT JOIN vEntities e on e.ID=v0.EntityID" & vbCrLf &
            "LEFT JOIN ProductGroup as pg on pg.ID=exact.fGetProductGroup(v0.EntityID)" & vbCrLf &
            "LEFT JOIN ComponentAttr ca ON ca.ComponentID=v0.EntityID AND ca.AttrID='MASTER'" & vbCrLf &
            "WHERE exact.fMatchExpCenter(@PARAM1, e.IsLion)=1 AND e.EntityAccKey NOT LIKE '60%'" & vbCrLf &
            ") v1" & vbCrLf &
            "OUTER APPLY  (SELECT top 1 m.SupplierID, es.VendorCode FROM SupplierInvoiceMaster m" & vbCrLf &
            "JOIN SupplierInvoiceDetail d on d.SupplierInvoiceID=m.SupplierInvoiceID" & vbCrLf &
            "LEFT JOIN EntityToSupplier es on es.EntityID=d.EntityID and es.SupplierID=m.SupplierID" & vbCrLf &
            "WHERE d.EntityID=v1.EntityID" & vbCrLf &
            "ORDER BY m.InvoiceDate DESC) v2" & vbCrLf &
            "LEFT JOIN Partners p on p.PartnersID=v2.SupplierID " & vbCrLf &
            "LEFT JOIN AccountMaster am ON v1.EntityAccKey=am.AccountKey AND am.Year=DATEPART(YEAR, @PARAM0) AND am.AccountType='A'" & vbCrLf &
            "WHERE isnull(am.Property1, '')<>'64200'  "

        ' Placeholders are numbered by list position: @PARAM0 is the 29th day of the snapped month
        ' and @PARAM1 is expCenter. Optional filters below take @PARAM{Count} before adding their
        ' value, so numbers stay contiguous. With both filters given, entityType becomes @PARAM2
        ' and entity @PARAM3.
        Dim sqlParams As New List(Of Object) From {endDate.AddDays(28), expCenter}

        ' These conditions are appended after the outer WHERE, so they combine with the Property1
        ' test by AND. Any other adUnit value adds no account filter.
        If adUnit = "COM" Then
            sql = sql & " AND v1.EntityAccKey LIKE '3040%' "
        ElseIf adUnit = "MAN" Then
            sql = sql & " AND (v1.EntityAccKey NOT LIKE '304%' OR v1.EntityAccKey LIKE '3041%') "
        End If

        ' Drops account keys under the 3020-06, 3021-06, 3020-08 and 3021-08 prefixes.
        If excludeAddMaterial = "true" Then
            sql = sql & System.Environment.NewLine
            sql = sql & " AND (v1.EntityAccKey not like '3020-06%' AND v1.EntityAccKey not like '3021-06%' AND v1.EntityAccKey not like '3020-08%' AND v1.EntityAccKey not like '3021-08%') "
        End If

        If excludeObsolete = "true" Then
            sql = sql & " AND isnull(v1.Obsolete,0)=0 "
        End If

        If Not String.IsNullOrEmpty(entityType) Then
            sql = sql & System.Environment.NewLine
            ' Uses the current parameter count as the placeholder number, which must be read
            ' before the value is added.
            sql = sql & String.Format(" AND v1.EntityType=@PARAM{0}", sqlParams.Count)
            sqlParams.Add(entityType)
        End If

        If Not String.IsNullOrEmpty(entity) Then
            ' Prefix match: the value is joined with '%', so any % or _ inside entity also acts as
            ' a LIKE wildcard.
            sql = sql & String.Format(" AND v1.EntityID like @PARAM{0} + '%'", sqlParams.Count)
            sqlParams.Add(entity)
        End If

        ' ORDER BY must come last, after every optional filter has been appended.
        sql = sql & " ORDER BY v1.EntityID"

        ShowProgress("Обработка на данните. Моля изчакайте...", 1, id)
        dt0 = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, sqlParams.ToArray())

        Dim GIs As DataTable

        ' The first pass only advances the counter and reports progress every 100 rows. No data is
        ' read or written in it.
        For Each row0 As DataRow In dt0.Rows

            id += 1
            If id Mod 100 = 0 Then ShowProgress("Обработка на данните, стъпка 1. Моля изчакайте...", dt0.Rows.Count, id)

        Next

        ' Reset so step 2 reports its own progress from zero.
        id = 0

        For Each row0 As DataRow In dt0.Rows
            id += 1
            If id Mod 100 = 0 Then ShowProgress("Обработка на данните, стъпка 2. Моля изчакайте...", dt0.Rows.Count, id)
            accKey = CommonRes.GetStr(row0("EntityAccKey"))
            ' Entities without an account key cannot be balanced, so they produce no output row.
            If accKey = vbNullString Then Continue For

            ' After this call, amtD and qtyD are read as the stock value and quantity at endDate.
            AccountDAL.AccountSaldo(accKey, CommonRes.GetStr(row0("EntityID")), endDate, amtD, qtyD, False, 1)
            dr = dt.NewRow
            dr("EntityID") = row0("EntityID")
            dr("SupplierEntityCode") = row0("VendorCode")
            dr("EntityDesc") = row0("EntityDesc")
            dr("ClassID") = row0("ClassID")
            dr("IsRoot") = row0("IsRoot")
            dr("ProductStatus") = row0("ProductStatus")
            dr("EntityDescEng") = row0("EntityDescEng")
            dr("SupplierID") = row0("SupplierID")

            ' Quantities at or below 0.001, including negatives, give zero cost and inventory.
            ' Example: amtD 1234.5 over qtyD 300 gives CostPerUnit 4.115 and CurrentInventory 300.
            If qtyD > 0.001 Then
                dr("CostPerUnit") = ExternalFunc.afRound(amtD / qtyD, 4)
                dr("CurrentInventory") = ExternalFunc.afRound(qtyD, 2)
            Else
                dr("CostPerUnit") = 0
                dr("CurrentInventory") = 0
            End If
            ' Reuses amtD and qtyD. From here qtyD is the credited quantity between startDate and
            ' endDate, which is read as consumption.
            AccountDAL.AccountOborot(accKey, CommonRes.GetStr(row0("EntityID")), startDate, endDate, amtD, qtyD, lotLevel, AccountHelper.CreditStr, Nothing)
            ' Annualises consumption by the window length. 1200 units over a 365-day window stays
            ' 1200, while 302 units over the clamped 151-day window becomes 730.
            dr("ConsumptionPerYear") = ExternalFunc.afRound(qtyD * 365 / (endDate - startDate).TotalDays, 2)
            dr("StatusFlag1") = row0("ActiveStatus")
            dr("StatusFlag2") = row0("EntityType")
            dr("StatusFlag3") = row0("IsNewEntity")
            dr("StatusFlag4") = row0("Flag4")
            dr("StatusFlag5") = accKey
            dr("StatusFlag6") = localBOMID

            dr("FirstTransactionDate") = row0("FirstTransactionDate")
            dr("LastTransactionDate") = row0("LastTransactionDate")

            ' Turnover is months of stock on hand: inventory divided by monthly consumption.
            ' Example: 300 in stock with 1200 a year gives 300 / 100 = 3 months.
            Dim d1 As Double = CommonRes.GetDbl(dr("CurrentInventory"))
            Dim d3 As Double = CommonRes.GetDbl(dr("ConsumptionPerYear")) / 12
            ' New entities, and SupplierID2 values 0, 3197 and 4376, are forced to 0. That places
            ' them in category "0" whatever their stock.
            If CommonRes.GetStr(row0("IsNewEntity")) = "Y" OrElse CommonRes.InList(CommonRes.GetInt(row0("SupplierID2")), 0, 3197, 4376) Then 'NEW ENTITY
                dr("InventoryTurnover") = 0
            Else
                ' With no consumption the turnover is left null, which lands in category "5"
                ' below.
                If d3 = 0 Then
                    dr("InventoryTurnover") = DBNull.Value
                Else
                    dr("InventoryTurnover") = d1 / d3
                End If
            End If

            ' Bands by months of stock: under 6 is "0", under 12 "1", under 24 "2", under 36 "3",
            ' under 60 "4", and anything else or null is "5". Negative turnover also falls in "0".
            ' These are the same bands that GetInventoryTurnoverPOGoods labels in days and years.
            If dr.IsNull("InventoryTurnover") Then
                dr("InventoryTurnoverCat") = "5"
            ElseIf CommonRes.GetDbl(dr("InventoryTurnover")) < 6 Then
                dr("InventoryTurnoverCat") = "0"
            ElseIf CommonRes.GetDbl(dr("InventoryTurnover")) < 12 Then
                dr("InventoryTurnoverCat") = "1"
            ElseIf CommonRes.GetDbl(dr("InventoryTurnover")) < 24 Then
                dr("InventoryTurnoverCat") = "2"
            ElseIf CommonRes.GetDbl(dr("InventoryTurnover")) < 36 Then
                dr("InventoryTurnoverCat") = "3"
            ElseIf CommonRes.GetDbl(dr("InventoryTurnover")) < 60 Then
                dr("InventoryTurnoverCat") = "4"
            Else
                dr("InventoryTurnoverCat") = "5"
            End If

            ' Both values use the rounded cost and quantities stored above.
            ' ConsumptionPerYearValue drives the ABC ranking further down.
            dr("Amount") = CommonRes.GetDbl(dr("CostPerUnit")) * CommonRes.GetDbl(dr("CurrentInventory"))
            dr("ConsumptionPerYearValue") = CommonRes.GetDbl(dr("CostPerUnit")) * CommonRes.GetDbl(dr("ConsumptionPerYear"))
            dr("EndDate") = endDate
            If adUnit = "MAN" Then
                dr("CompanyHFMCode") = "BGO3106"
            Else
                dr("CompanyHFMCode") = "BGO3105"
            End If
            dr("SiteId") = ""
            dr("WarehouseId") = ""
            dr("ConfigID") = ""
            dr("SecondaryArticleNumber") = ""
            dr("EANSingleUnit") = ""
            dr("UnitCode") = row0("UnitCodeEN")
            dr("P_Pack_Size") = ""
            dr("SKUCategoryNew") = ""
            dr("ProductGroup") = row0("ProductGroup")
            dr("PIMproductgroup") = ""

            dr("IsMKS") = row0("IsMKS")

            ' SupplierLocalNumber is compared as Object. Purchased and Produced are always
            ' opposite: 0 means no supplier invoice was found.
            If row0("SupplierLocalNumber") <> 0 Then
                dr("Purchased") = True
            Else
                dr("Purchased") = False
            End If
            dr("Sold") = ""
            If row0("SupplierLocalNumber") = 0 Then
                dr("Produced") = True
            Else
                dr("Produced") = False
            End If

            dr("Service") = "No"
            dr("ToOrderToStock") = ""
            dr("ItemGroup") = ""
            dr("Variant_localID") = ""
            dr("Active_Inactive") = "Active"
            dr("AVGSalesPrice") = row0("AVGSalesPrice")
            dr("EMEIA_Platform") = ""
            dr("Lenght") = ""
            dr("Width") = ""
            dr("Height") = ""
            dr("Weight") = ""
            dr("SupplierID_BISM") = ""
            dr("EANOuterBox") = ""
            dr("EANInner") = ""

            dt.Rows.Add(dr)
        Next

        ' Sums only non-negative consumption values, which matches the rows ranked below.
        Dim amt As Double = CommonRes.GetDbl(dt.Compute("SUM(ConsumptionPerYearValue)", "isnull(ConsumptionPerYearValue,0)>=0"))
        Dim sumTAmt As Double = 0

        ' Walks rows from the highest consumption value down. Edits through the view land on the
        ' underlying rows of dt.
        Dim dvRef As New DataView(dt, "", "ConsumptionPerYearValue DESC", DataViewRowState.CurrentRows)
        Dim lastNFA As String = "A"
        For Each drv As DataRowView In dvRef
            ' Rows with negative value keep a null ConsumptionPerYearPct and SKUCategory.
            If CommonRes.GetDbl(drv("ConsumptionPerYearValue")) < 0 Then Continue For
            ' When amt is 0, every row here is 0 / 0, which yields NaN as a Double.
            drv("ConsumptionPerYearPct") = CommonRes.GetDbl(drv("ConsumptionPerYearValue")) / amt
            ' Entities first moved after startDate get "N". The rest take the class set by the
            ' running total before this row, so the row that crosses a threshold stays in the
            ' earlier class. N rows still add to the running total.
            If CommonRes.GetDate(drv("FirstTransactionDate")) > startDate Then
                drv.Row("SKUCategory") = "N"
            Else
                drv.Row("SKUCategory") = lastNFA
            End If
            sumTAmt = sumTAmt + CommonRes.GetDbl(drv("ConsumptionPerYearValue"))
            ' Example with amt 1000 and values 500, 350, 100, 50, 0, the classes come out A, A, B,
            ' C, C. After 850 the total sits between 80% and 95%, giving B. At 950 the total is no
            ' longer under 95%, giving C. Once a zero-value row has been added, the following rows
            ' get D.
            If sumTAmt <= 0.8 * amt Then
                lastNFA = "A"
            ElseIf sumTAmt > 0.8 * amt AndAlso sumTAmt < 0.95 * amt Then
                lastNFA = "B"
            ElseIf CommonRes.GetDbl(drv("ConsumptionPerYearValue")) > 0.00001 Then
                lastNFA = "C"
            Else
                lastNFA = "D"
            End If
        Next
        ' Without the zero-inventory option, only rows with stock are copied into a new table by
        ' ToTable.
        If boolZeroInv Then Return dt
        Dim dv As New DataView(dt, "CurrentInventory>0", String.Empty, DataViewRowState.CurrentRows)
        Return dv.ToTable

    End Function

    ''' <summary>
    ''' Computes turnover for one entity ID, with no export-centre or account-prefix filters. It
    ''' fills EntityID, CurrentInventory, ConsumptionPerYear, InventoryTurnover and a readable
    ''' InventoryTurnoverCat. v0 groups by ID and type, so one ID can return more than one row.
    ''' </summary>
    Public Shared Function GetInventoryTurnoverPOGoods(ByVal endDate As DateTime, ByVal entityID As String) As DataTable
        Dim dt0 As New DataTable()
        Dim dt As New DataTable()
        Dim dr As DataRow
        Dim sql As String
        Dim accKey As String
        Dim startDate As Date
        Dim amtD As Double
        Dim qtyD As Double
        Dim lotLevel As Integer = 1

        ' Same month snapping and 2018-01-01 clamp as GetReplenishmentDataSKUCategory, so both
        ' functions use the same window.
        endDate = New Date(endDate.Year, endDate.Month, 1)
        startDate = New Date(endDate.Year - 1, endDate.Month, 1)
        startDate = IIf(startDate < #2018-01-01#, #2018-01-01#, startDate)

        dt.Columns.Add("EntityID", GetType(String))
        dt.Columns.Add("CostPerUnit", GetType(Double))
        dt.Columns.Add("CurrentInventory", GetType(Double))
        dt.Columns.Add("Amount", GetType(Double))
        dt.Columns.Add("ConsumptionPerYear", GetType(Double))
        dt.Columns.Add("ConsumptionPerYearValue", GetType(Double))
        dt.Columns.Add("CurrentSO", GetType(Double))
        dt.Columns.Add("InventoryTurnover", GetType(Double))
        dt.Columns.Add("InventoryTurnoverCat", GetType(String))
        dt.Columns.Add("ConsumptionPerYearPct", GetType(Double))

        dt.Columns.Add("EndDate", GetType(Date))

        ' Same entity, supplier and AccountMaster skeleton as the SKU-category query, trimmed to
        ' the fields needed for turnover. The entity is matched exactly through @PARAM1.
        sql = "SELECT v1.EntityID," & vbCrLf &
            "isnull(v2.SupplierID,0) as SupplierID2," & vbCrLf &
            "v1.EntityAccKey," & vbCrLf &
            "CASE WHEN DATEADD(MONTH, -12, @PARAM0) > v1.MinWHDate THEN 'N' ELSE 'Y' END as IsNewEntity" & vbCrLf &
            "FROM (SELECT v0.*,e.EntityAccKey " & vbCrLf &
            "FROM (SELECT l.EntityID,l.EntityType,MIN(o.Date) as MinWHDate" & vbCrLf &
            "FROM LotMaster l JOIN WarehouseOperations o ON o.LotMasterID=l.LotMasterID" & vbCrLf &
            "WHERE l.EntityType not IN ('Mins', 'Inst')" & vbCrLf &
            "GROUP BY l.EntityID,l.EntityType) v0 " & vbCrLf &
            "LEFT JOIN vEntities e on e.ID=v0.EntityID" & vbCrLf &
            "WHERE  e.EntityAccKey NOT LIKE '60%'" & vbCrLf &
            ") v1" & vbCrLf &
            "OUTER APPLY  (SELECT top 1 m.SupplierID, es.VendorCode FROM SupplierInvoiceMaster m" & vbCrLf &
            "JOIN SupplierInvoiceDetail d on d.SupplierInvoiceID=m.SupplierInvoiceID" & vbCrLf &
            "LEFT JOIN EntityToSupplier es on es.EntityID=d.EntityID and es.SupplierID=m.SupplierID" & vbCrLf &
            "WHERE d.EntityID=v1.EntityID" & vbCrLf &
            "ORDER BY m.InvoiceDate DESC) v2" & vbCrLf &
            "LEFT JOIN AccountMaster am ON v1.EntityAccKey=am.AccountKey AND am.Year=DATEPART(YEAR, @PARAM0) AND am.AccountType='A'" & vbCrLf &
            "WHERE isnull(am.Property1, '')<>'64200'   AND v1.EntityID=@PARAM1 ORDER BY v1.EntityID"

        ' Parameters are passed in placeholder order: @PARAM0 is the 29th day of the snapped month
        ' and @PARAM1 is entityID.
        dt0 = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, endDate.AddDays(28), entityID)
        Dim GIs As String

        For Each row0 As DataRow In dt0.Rows
            accKey = CommonRes.GetStr(row0("EntityAccKey"))
            ' As above, rows without an account key are skipped entirely.
            If accKey = vbNullString Then Continue For

            AccountDAL.AccountSaldo(accKey, CommonRes.GetStr(row0("EntityID")), endDate, amtD, qtyD, False, 1)
            dr = dt.NewRow
            dr("EntityID") = row0("EntityID")
            ' Only the balance quantity is kept here; the balance amount is not stored.
            If qtyD > 0.001 Then
                dr("CurrentInventory") = ExternalFunc.afRound(qtyD, 2)
            Else
                dr("CurrentInventory") = 0
            End If

            ' Credited quantity over the window, annualised on the next line just as in the
            ' SKU-category function.
            AccountDAL.AccountOborot(accKey, CommonRes.GetStr(row0("EntityID")), startDate, endDate, amtD, qtyD, lotLevel, AccountHelper.CreditStr, Nothing)
            dr("ConsumptionPerYear") = ExternalFunc.afRound(qtyD * 365 / (endDate - startDate).TotalDays, 2)

            Dim d1 As Double = CommonRes.GetDbl(dr("CurrentInventory"))
            Dim d3 As Double = CommonRes.GetDbl(dr("ConsumptionPerYear")) / 12
            ' Same forced-zero rule for new entities and the listed SupplierID2 values.
            If CommonRes.GetStr(row0("IsNewEntity")) = "Y" OrElse CommonRes.InList(CommonRes.GetInt(row0("SupplierID2")), 0, 3197, 4376) Then
                dr("InventoryTurnover") = 0
            Else
                If d3 = 0 Then
                    dr("InventoryTurnover") = DBNull.Value
                Else
                    dr("InventoryTurnover") = d1 / d3
                End If
            End If

            ' Labels match the numeric bands: under 6 months is "<=180 days", and null turnover
            ' (no consumption) shares ">5 years" with 60 months or more.
            If dr.IsNull("InventoryTurnover") Then
                dr("InventoryTurnoverCat") = ">5 years"
            ElseIf CommonRes.GetDbl(dr("InventoryTurnover")) < 6 Then
                dr("InventoryTurnoverCat") = "<=180 days"
            ElseIf CommonRes.GetDbl(dr("InventoryTurnover")) < 12 Then
                dr("InventoryTurnoverCat") = "181-365 days"
            ElseIf CommonRes.GetDbl(dr("InventoryTurnover")) < 24 Then
                dr("InventoryTurnoverCat") = "1-2 years"
            ElseIf CommonRes.GetDbl(dr("InventoryTurnover")) < 36 Then
                dr("InventoryTurnoverCat") = "2-3 years"
            ElseIf CommonRes.GetDbl(dr("InventoryTurnover")) < 60 Then
                dr("InventoryTurnoverCat") = "3-5 years"
            Else
                dr("InventoryTurnoverCat") = ">5 years"
            End If

            dt.Rows.Add(dr)
        Next
        Return dt
    End Function

End Class
