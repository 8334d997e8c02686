' Builds a month-end cost table for packed products. It loads the production lots of the period
' with their actual quantity and the materials each lot consumed, sums both per finished product,
' and lays them out in reportDt as one product row (QtyIn) followed by its material rows (QtyOut).
' Material rows are priced with weighted period prices. costDt then gets one row per product with
' a labour share split by work hours, main component, label and pack costs, and per-unit and
' per-tonne figures, and one account's debit turnover is spread over the products by produced
' tonnes. mdataDic2 and mdataDic3 are each cleared and reused with a new meaning midway, so the
' phases only work in the order shown. Option Compare Text makes the = string tests below, such as
' the LABEL check and the product-row test, case-insensitive.
Option Compare Text

Imports CustCommon.GridDataAttribute
Imports CustCommon.WSFisc
Imports RKbaseCommon
Imports RKbaseCommon.MSSqlHelper
Imports System.Collections.Specialized
Imports System.Data.SqlClient
Imports RKbaseCommon.ExternalFunc
Imports System.ComponentModel
Imports CsvHelper
Imports RK = RKbaseCommon
Imports CustCommon.JTButil
Imports CustCommon.exactLibrary
Partial Public Class AlrenorCommon
    Inherits TelrariaCommon




    ''' <summary>
    ''' Returns costDt only; reportDt is a working table. folderID 0 turns the folder filter off,
    ''' and any other value keeps only lots whose finished component exact.ContainedInFolder counts
    ''' in that folder. A warning box can appear for each material row, so the call can block on
    ''' user input while it runs.
    ''' </summary>
    Public Shared Function MonthEndPackingReport(ByVal dateFrom As Date, ByVal dateTo As Date, ByVal folderID As Integer) As DataTable

        Dim sql As String
        Dim mfgDT As DataTable

        Dim mfgList As New List(Of MfgLotData)
        ' Keyed by each lot's EntityKey. Being ordered, it yields its groups in first-seen order,
        ' which follows the ComponentFinish ordering of the lot query.
        Dim groupedDic As New OrderedDictionary
        Dim m1 As MfgLotData
        Dim m2 As MatlData

        'spravka
        Dim dt1 As DataTable
        Dim r1 As DataRow

        Dim mdataDr As New List(Of DataRow)
        Dim mdataDic As New Dictionary(Of String, GroupedMfgData)
        Dim mdataDr2 As DataRow
        Dim reportDt As New DataTable
        Dim costDt As New DataTable
        Dim matlmovDt As New DataTable
        ' At first this maps a lot ID, in string form, to that lot's consumed material rows. It is
        ' cleared before the third phase and reused with keys of the form "productID,materialID"
        ' that point at report rows.
        Dim mdataDic2 As New Dictionary(Of String, List(Of DataRow))
        ' At first this maps an EntityID to the first source row seen for it, for looking up
        ' Description, MatlAccKey, LOT_CODE, CategoryCode and the LC_ fields. It is later cleared
        ' and reused to map a product EntityID to its costDt row.
        Dim mdataDic3 As New Dictionary(Of String, DataRow)

        Dim rowno As Integer = 1

        Dim mdataLst As New List(Of GroupedMfgData)

        ' Set before any GroupedMfgData is built below. It is shared, so it stays set for any
        ' later use of that type in the process.
        GroupedMfgData.IsNewProcedure = True

        ShowProgress("Зареждане ...", 0, 0)
        ' Returns one row per lot of the period with its actual quantity for the period. Lots with
        ' rows in MfgLotAddComp, and finished components without an LC_CLIENT attribute, are left
        ' out. The LC_ attributes come from the assembly's main component, while LabelDescription
        ' comes from the finished component itself. CoopCost, LabourCost and IsCoop are selected
        ' as nulls. The @PARAMn markers bind by position to the arguments of the next call.
        sql = "SELECT DISTINCT l.*,exact.fMfgLotActQtyForPeriod(l.MfgLotID,@PARAM0,@PARAM1) as ActQty,
null as CoopCost,null as LabourCost,null as IsCoop,a.LC_PRODUCT_Value,a.LC_PRODUCT_Description,
a.LC_PACK_Value,a.LC_PACK_Description,a.LC_YEAR_Value,a.LC_YEAR_Description,a.NET_WEIGHT_Value, 
af.LabelDescription,
exact.GetEntityDescription('Comp',l.ComponentFinish) as Description,
exact.fGetEntityMatlKey(l.ComponentFinish) as MatlAccKey,
exact.fGetProductCategoryCode(l.ComponentFinish) as CategoryCode,ca2.Value as LOT_CODE 
FROM exact.fGetMfgLotsForPeriod(@PARAM0,@PARAM1) l 
OUTER APPLY exact.fGetAssemblyMainComponent(l.ComponentFinish,1) f
LEFT JOIN exact.vComponentWithAttributes a on f.ComponentID=a.ID 
LEFT JOIN exact.vComponentWithAttributes af on af.ID=l.ComponentFinish 
LEFT JOIN exact.ComponentAttr ca on l.ComponentFinish=ca.ComponentID and ca.AttrID='LC_CLIENT'             
LEFT JOIN exact.ComponentAttr ca2 on l.ComponentFinish=ca2.ComponentID and ca2.AttrID='LOT_CODE'
WHERE (ISNULL(@PARAM2,0)=0 OR exact.ContainedInFolder(@PARAM2,l.ComponentFinish)>0) AND
NOT EXISTS (SELECT * FROM MfgLotAddComp ma where ma.MfgLotID=l.MfgLotID) and ca.Value is not null ORDER BY l.ComponentFinish"
        mfgDT = GlobalMSSqlHelper.LoadDataTable(sql, False, dateFrom, dateTo, folderID)

        ' Returns one row per lot and consumed entity with its summed quantity, plus the same
        ' lookup columns as the lot query, so either kind of row can later serve the mdataDic3
        ' lookups.
        sql = "SELECT f.MfglotID,f.EntityID,f.EntityType,f.UnitCode,f.SumQty,exact.GetEntityDescription(f.EntityType,f.EntityID) as Description, 
                exact.fGetEntityMatlKey(f.EntityID) as MatlAccKey,
                exact.fGetProductCategoryCode(f.EntityID) as CategoryCode,ca2.LOT_CODE_Value AS LOT_CODE,
                ca2.LC_PRODUCT_Value,ca2.LC_PRODUCT_Description,
                ca2.LC_PACK_Value,ca2.LC_PACK_Description,ca2.LC_YEAR_Value,ca2.LC_YEAR_Description,
                ca2.NET_WEIGHT_Value, ca2.LabelDescription
                FROM exact.fGetPeriodInventory3(@PARAM0,@PARAM1) f
                LEFT JOIN exact.vComponentWithAttributes ca2 on f.EntityID=ca2.ID"
        dt1 = GlobalMSSqlHelper.LoadDataTable(sql, False, dateFrom, dateTo)

        Dim progress As Integer

        For Each r1 In dt1.Rows
            progress += 1
            ShowProgress("Зареждане ...", dt1.Rows.Count, progress)
            ' Rows without an entity or a lot are dropped here, so they never reach the lookups
            ' below.
            If CommonRes.GetStr(r1("EntityID")) = vbNullString Or CommonRes.GetLong(r1("MfgLotID")) = 0 Then Continue For
            ' mdataDic2 has String keys, so the lot ID is used in its string form. The lookup in
            ' the second phase converts the same way and therefore matches.
            If Not mdataDic2.ContainsKey(r1("MfgLotID")) Then
                mdataDr = New List(Of DataRow)
                mdataDr.Add(r1)
                mdataDic2.Add(r1("MfgLotID"), mdataDr)
            Else
                mdataDic2(r1("MfgLotID")).Add(r1)
            End If

            ' This is only a warning: the row stays in its group and processing goes on, with one
            ' box for each affected row.
            If IsDBNull(r1("SumQty")) Then
                MsgBox("Не е зададена разходна норма за продукт " & CommonRes.GetStr(r1("EntityID")) & ", пр. партида #" & r1("MfgLotID"), MsgBoxStyle.Exclamation, "DraroVo")
            End If

            ' The first row seen wins, so a material used in several lots keeps the attributes of
            ' its first row.
            If Not mdataDic3.ContainsKey(CommonRes.GetStr(r1("EntityID"))) Then
                mdataDic3.Add(CommonRes.GetStr(r1("EntityID")), r1)
            Else
            End If


        Next

        progress = 0

        For Each rm1 As DataRow In mfgDT.Rows
            progress += 1
            ShowProgress("Обработка I...", mfgDT.Rows.Count, progress)
            ' Lots with no positive actual quantity in the period are skipped together with all
            ' their materials.
            If CommonRes.GetDbl(rm1("ActQty")) <= 0.0 Then Continue For
            m1 = New MfgLotData

            m1.MfgLotID = rm1("MfgLotID")
            m1.EntityID = rm1("ComponentFinish")
            m1.EntityType = "Comp"
            m1.Qty = CommonRes.GetDbl(rm1("ActQty")) ' НЕТО КОЛИЧЕСТВО 
            m1.IsCoop = CommonRes.GetBool(rm1("IsCoop"))

            ' A lot with no material rows still enters mfgList, with an empty MData.
            If mdataDic2.ContainsKey(rm1("MfgLotID")) Then
                mdataDr = mdataDic2(rm1("MfgLotID"))
                For Each matlRow As DataRow In mdataDr
                    m2 = New MatlData()
                    m2.EntityID = matlRow("EntityID")
                    m2.EntityType = matlRow("EntityType")
                    m2.Qty = CommonRes.GetDbl(matlRow("SumQty"))
                    m2.UnitCode = matlRow("UnitCode")
                    m1.MData.Add(m2)
                Next
            End If
            mfgList.Add(m1)

            ' Finished products are added after all materials, so an entity that is both keeps its
            ' material row. Both queries carry the same lookup columns, so this does no harm.
            If Not mdataDic3.ContainsKey(CommonRes.GetStr(rm1("ComponentFinish"))) Then
                mdataDic3.Add(CommonRes.GetStr(rm1("ComponentFinish")), rm1)
            Else
            End If

        Next

        progress = 0

        For Each mfg As MfgLotData In mfgList
            progress += 1
            ShowProgress("Обработка II...", mfgList.Count, progress)
            ' Lots with the same EntityKey merge. Two lots of 120 and 80 give Qty 200, and a
            ' material consumed as 5 and 3 gives 8.
            If groupedDic.Contains(mfg.EntityKey) Then

                Dim grData As GroupedMfgData = CType(groupedDic(mfg.EntityKey), GroupedMfgData)

                grData.Qty += mfg.Qty

                For Each m As MatlData In mfg.MData
                    If grData.MData.ContainsKey(m.EntityID) Then
                        grData.MData(m.EntityID).Qty += m.Qty
                    Else
                        grData.MData.Add(m.EntityID, New GroupedMfgData(m))
                        ' Every material here came from a dt1 row that was put into mdataDic3, so
                        ' the lookup finds it.
                        grData.MData(m.EntityID).MatlAccKey = CommonRes.GetStr(mdataDic3(m.EntityID)("MatlAccKey"))
                    End If
                Next

            Else
                ' The loop below relies on this constructor having filled MData from the lot's
                ' materials. It only sets a property on each value, so enumerating Values stays
                ' valid.
                Dim grData As New GroupedMfgData(mfg)

                grData.MatlAccKey = CommonRes.GetStr(mdataDic3(mfg.EntityID)("MatlAccKey"))

                For Each m As GroupedMfgData In grData.MData.Values

                    grData.MData(m.EntityID).MatlAccKey = CommonRes.GetStr(mdataDic3(m.EntityID)("MatlAccKey"))

                Next


                groupedDic.Add(mfg.EntityKey, grData)
            End If
        Next


        ' Copies the groups into a list in insertion order; report row numbers follow this order.
        For Each gr1 As GroupedMfgData In groupedDic.Values
            mdataLst.Add(gr1)
        Next


        ' Product rows use QtyIn and have ParentEntityID equal to EntityID. Material rows use
        ' QtyOut and point ParentEntityID at their product. Later phases tell the two kinds apart
        ' only by that equality.
        reportDt.Columns.Add("No", GetType(Integer))
        reportDt.Columns.Add("EntityID", GetType(String))
        reportDt.Columns.Add("EntityType", GetType(String))
        reportDt.Columns.Add("Description", GetType(String))
        reportDt.Columns.Add("QtyIn", GetType(Double))
        reportDt.Columns.Add("QtyOut", GetType(Double))
        reportDt.Columns.Add("Cost", GetType(Double))
        reportDt.Columns.Add("MatlAccKey", GetType(String))
        reportDt.Columns.Add("MatlAccKeyDesc", GetType(String))
        reportDt.Columns.Add("ExpMatlAccKey", GetType(String))
        reportDt.Columns.Add("ExpMatlAccKeyDesc", GetType(String))
        reportDt.Columns.Add("ExpSalesAccKey", GetType(String))
        reportDt.Columns.Add("ExpSalesAccKeyDesc", GetType(String))
        reportDt.Columns.Add("IsPack", GetType(Boolean))
        reportDt.Columns.Add("ParentEntityID", GetType(String))
        reportDt.Columns.Add("CategoryCode", GetType(String))
        reportDt.Columns.Add("LC_PRODUCT_Description", GetType(String))
        reportDt.Columns.Add("LabelDescription", GetType(String))
        reportDt.Columns.Add("LC_PACK_Description", GetType(String))
        reportDt.Columns.Add("NET_WEIGHT_Value", GetType(String))



        Dim mdataDr1 As DataRow

        mdataDic2.Clear()

        'tuka ot vsichki mg
        Dim rowno1 As Integer

        Dim mdataDic4 As New Dictionary(Of String, Double)

        progress = 0

        For Each gm1 As GroupedMfgData In mdataLst
            progress += 1

            ShowProgress("Обработка III ...", mdataLst.Count, progress)

            ' The Else branch adds to the existing product row when two groups share one EntityID,
            ' so each product has at most one row in reportDt.
            If Not mdataDic2.ContainsKey(gm1.EntityID & "," & gm1.EntityID) Then
                mdataDr2 = reportDt.NewRow
                rowno1 += 1
                mdataDr2("No") = rowno1
                mdataDr2("EntityID") = gm1.EntityID
                mdataDr2("EntityType") = gm1.EntityType
                mdataDr2("Description") = mdataDic3(gm1.EntityID)("Description")

                mdataDr2("LC_PRODUCT_Description") = mdataDic3(gm1.EntityID)("LC_PRODUCT_Description")
                mdataDr2("LabelDescription") = mdataDic3(gm1.EntityID)("LabelDescription")
                mdataDr2("LC_PACK_Description") = mdataDic3(gm1.EntityID)("LC_PACK_Description")
                mdataDr2("NET_WEIGHT_Value") = mdataDic3(gm1.EntityID)("NET_WEIGHT_Value")

                mdataDr2("MatlAccKey") = gm1.MatlAccKey
                mdataDr2("QtyIn") = gm1.Qty
                mdataDr2("ParentEntityID") = gm1.EntityID

                reportDt.Rows.Add(mdataDr2)
                mdataDr = New List(Of DataRow)
                mdataDr.Add(mdataDr2)
                mdataDic2.Add(gm1.EntityID & "," & gm1.EntityID, mdataDr)

            Else
                mdataDr2 = mdataDic2(gm1.EntityID & "," & gm1.EntityID)(0)
                mdataDr2("QtyIn") = CommonRes.GetDbl(mdataDr2("QtyIn")) + gm1.Qty

            End If

            For Each gm2 As GroupedMfgData In gm1.MData.Values
                ' The same material under the same product sums into one row, e.g. QtyOut 8 plus 4
                ' gives 12.
                If Not mdataDic2.ContainsKey(gm1.EntityID & "," & gm2.EntityID) Then
                    mdataDr2 = reportDt.NewRow
                    rowno1 += 1
                    mdataDr2("No") = rowno1
                    mdataDr2("EntityID") = gm2.EntityID
                    mdataDr2("EntityType") = gm2.EntityType
                    mdataDr2("Description") = mdataDic3(gm2.EntityID)("Description")

                    mdataDr2("MatlAccKey") = gm2.MatlAccKey
                    mdataDr2("QtyOut") = gm2.Qty
                    mdataDr2("ParentEntityID") = gm1.EntityID

                    reportDt.Rows.Add(mdataDr2)
                    mdataDr = New List(Of DataRow)
                    mdataDr.Add(mdataDr2)
                    mdataDic2.Add(gm1.EntityID & "," & gm2.EntityID, mdataDr)

                Else
                    mdataDr2 = mdataDic2(gm1.EntityID & "," & gm2.EntityID)(0)
                    mdataDr2("QtyOut") = CommonRes.GetDbl(mdataDr2("QtyOut")) + gm2.Qty
                    mdataDr2("ParentEntityID") = gm1.EntityID

                End If
            Next

        Next

        Dim price As Double


        Dim matlpriceDt As New DataTable

        'nakraia trqq sushtoto obarotka
        progress = 0

        For Each mdataDr2 In reportDt.Rows
            progress += 1
            ShowProgress("Обработка IV ...", reportDt.Rows.Count, progress)
            ' Only material rows are priced. Cost is QtyOut times the weighted period price for
            ' the row's material account key, rounded to 2 places, e.g. 12.5 × 3.456 = 43.20.
            If Not CommonRes.GetStr(mdataDr2("EntityID")) = CommonRes.GetStr(mdataDr2("ParentEntityID")) Then
                price = TelrariaCommon.WeightedPricePeriod(CommonRes.GetStr(mdataDr2("MatlAccKey")), CommonRes.GetStr(mdataDr2("EntityID")), dateFrom, dateTo, 1)
                mdataDr2("Cost") = afRound(CommonRes.GetDbl(mdataDr2("QtyOut")) * price, 2)
                ' A material with a LOT_CODE counts as main component (IsPack False); one without
                ' counts as packaging. Product rows keep Cost, IsPack and CategoryCode empty.
                If Not CommonRes.GetStr(mdataDic3(CommonRes.GetStr(mdataDr2("EntityID")))("LOT_CODE")) = vbNullString Then
                    mdataDr2("IsPack") = False
                Else
                    mdataDr2("IsPack") = True
                End If
                mdataDr2("CategoryCode") = mdataDic3(CommonRes.GetStr(mdataDr2("EntityID")))("CategoryCode")
            End If

        Next

        ' !!!!! OPEX

        Dim workhoursCostDC As New Dictionary(Of String, Double)


        Dim r2 As DataRow


        'vzima hrani plus trudova zaetost
        Dim d1, d2, d3, d4, d5, d6, d7, d8, c1, c2, c3, c4, c5, c6, c7, c8, c9, c10, c11, debit, credit As Double

        Dim workhourDT As DataTable
        Dim workhours As Double


        'workhours
        sql = "select v.ComponentFinish,sum(v.WorkHrs) as WorkHrs 
            from exact.vOperDetlByDateDist v 
            where v.DepartmentID=3002 and v.Date BETWEEN @PARAM0 and @PARAM1
            group by v.ComponentFinish"

        '1. work hours cost
        workhourDT = GlobalMSSqlHelper.LoadDataTable(sql, False, dateFrom, dateTo)

        ' Reads hours per finished component for one department in the period. The GROUP BY yields
        ' one row per component, so Add never meets a duplicate key. Despite its name, the
        ' dictionary holds hours. workhours is their total over all components, which can include
        ' components with no row in the report, so the labour shares of reported products can sum
        ' to less than c2.
        For Each r2 In workhourDT.Rows
            workhoursCostDC.Add(r2("ComponentFinish"), CommonRes.GetDbl(r2("WorkHrs")))
            workhours += CommonRes.GetDbl(r2("WorkHrs"))
        Next

        'zaplata
        AccountDAL.Account2Account("6150-000001/01", "6040-000001/01", rowno, dateFrom, dateTo, d1, c1)
        d2 += d1
        ' vnosimi uslugi
        AccountDAL.Account2Account("6150-000001/01", "6050-000001/01", rowno, dateFrom, dateTo, d1, c1)
        d2 += d1

        ' vnosimi uslugi konsultantski
        AccountDAL.Account2Account("6150-000001/01", "6050-000002/01", rowno, dateFrom, dateTo, d1, c1)
        d2 += d1


        ' nosimi uslugi
        AccountDAL.Account2Account("6150-000001/01", "6051-000001/01", rowno, dateFrom, dateTo, d1, c1)
        d2 += d1


        ' amortizacii
        AccountDAL.Account2Account("6150-000001/01", "6020-000057/01", rowno, dateFrom, dateTo, d1, c1)
        d2 += d1


        'общо ОПЕХ
        c2 = d2
        ' c2 now holds the labour pool used in the fifth phase. mdataDic3 is emptied so it can map
        ' product IDs to cost rows; its entity lookups are not needed after the pricing phase.
        mdataDic3.Clear()

        ' Has one row per product. Amount gathers labour, all material costs and finally the
        ' spread account share. The PerUnit and PerTone columns are filled only for products with
        ' Qty above 0.001.
        costDt.Columns.Add("No", GetType(Integer))
        costDt.Columns.Add("EntityID", GetType(String))
        costDt.Columns.Add("EntityType", GetType(String))
        costDt.Columns.Add("EntityDesc", GetType(String))
        costDt.Columns.Add("Qty", GetType(Double))
        costDt.Columns.Add("Amount", GetType(Double))
        costDt.Columns.Add("MainCompID", GetType(String))
        costDt.Columns.Add("MainCompQty", GetType(Double))
        costDt.Columns.Add("MainCompAmount", GetType(Double))
        costDt.Columns.Add("LabelID", GetType(String))
        costDt.Columns.Add("LabelQty", GetType(Double))
        costDt.Columns.Add("LabelAmount", GetType(Double))
        costDt.Columns.Add("PackQty", GetType(Double))
        costDt.Columns.Add("PackAmount", GetType(Double))
        costDt.Columns.Add("LC_PRODUCT_Description", GetType(String))
        costDt.Columns.Add("LabelDescription", GetType(String))
        costDt.Columns.Add("LC_PACK_Description", GetType(String))
        costDt.Columns.Add("NetWeight", GetType(Double))
        costDt.Columns.Add("PerUnitAmount", GetType(Double))
        costDt.Columns.Add("PerUnitMainCompAmount", GetType(Double))
        costDt.Columns.Add("PerUnitLabelAmount", GetType(Double))
        costDt.Columns.Add("PerUnitPackAmount", GetType(Double))
        costDt.Columns.Add("LabourAmount", GetType(Double))
        costDt.Columns.Add("PerUnitLabourAmount", GetType(Double))
        costDt.Columns.Add("PerToneLabourAmount", GetType(Double))
        costDt.Columns.Add("LabourHrs", GetType(Double))
        costDt.Columns.Add("PerUnitLabourHrs", GetType(Double))
        costDt.Columns.Add("PerToneLabourHrs", GetType(Double))
        costDt.Columns.Add("SalesUnitPrice", GetType(Double))
        costDt.Columns.Add("QtyWeightT", GetType(Double))
        costDt.Columns.Add("OtherPackAmount", GetType(Double))
        costDt.Columns.Add("PerUnitOtherPackAmount", GetType(Double))

        progress = 0


        'zapalneme razhodna tablitsa
        For Each mdataDr1 In reportDt.Rows
            progress += 1
            ShowProgress("Обработка V ...", reportDt.Rows.Count, progress)
            ' Handles product rows only; Qty is the grouped QtyIn.
            If CommonRes.GetStr(mdataDr1("EntityID")) = CommonRes.GetStr(mdataDr1("ParentEntityID")) Then

                mdataDr2 = costDt.NewRow

                mdataDr2("EntityID") = mdataDr1("EntityID")
                mdataDr2("EntityDesc") = mdataDr1("Description")
                mdataDr2("LC_PRODUCT_Description") = mdataDr1("LC_PRODUCT_Description")
                mdataDr2("LabelDescription") = mdataDr1("LabelDescription")
                mdataDr2("LC_PACK_Description") = mdataDr1("LC_PACK_Description")
                ' NetWeight is parsed with the current culture, and an empty or unparsable value
                ' falls back to 1000. c1 is only a scratch output here.
                If Not CommonRes.GetStr(mdataDr1("NET_WEIGHT_Value")) = vbNullString AndAlso
                    Double.TryParse(CommonRes.GetStr(mdataDr1("NET_WEIGHT_Value")), c1) Then
                    mdataDr2("NetWeight") = c1
                Else
                    mdataDr2("NetWeight") = 1000
                End If
                mdataDr2("Qty") = mdataDr1("QtyIn")


                ' Share of the labour pool by hours, e.g. 10,000 × 120 h / 800 h = 1,500.00. Each
                ' share is rounded on its own, so the total can differ from c2 by a few cents.
                ' A product with no row in the work-hours query gets 0 hours and no labour.
                If Not workhoursCostDC.ContainsKey(CommonRes.GetStr(mdataDr2("EntityID"))) Then workhoursCostDC.Add(CommonRes.GetStr(mdataDr2("EntityID")), 0)
                mdataDr2("LabourAmount") = If(workhours > 0.001, afRound(c2 * (workhoursCostDC(mdataDr2("EntityID")) / workhours), 2), 0)
                mdataDr2("LabourHrs") = workhoursCostDC(mdataDr2("EntityID"))
                mdataDr2("Amount") = mdataDr2("LabourAmount")

                costDt.Rows.Add(mdataDr2)
                ' reportDt holds one row per product, so this Add cannot meet a duplicate key.
                mdataDic3.Add(CommonRes.GetStr(mdataDr1("EntityID")), mdataDr2)
            End If

        Next

        'zapalneme materiali po produkti
        progress = 0

        For Each mdataDr1 In reportDt.Rows
            progress += 1
            ShowProgress("Обработка VI ...", reportDt.Rows.Count, progress)
            If Not CommonRes.GetStr(mdataDr1("EntityID")) = CommonRes.GetStr(mdataDr1("ParentEntityID")) Then
                ' Each parent's cost row was added in the previous loop, so the lookup always
                ' finds it.
                mdataDr2 = mdataDic3(CommonRes.GetStr(mdataDr1("ParentEntityID")))
                ' Splits by kind. Non-pack materials go to main component, pack materials with
                ' category LABEL go to label, and other pack goes to pack. MainCompID and LabelID
                ' keep the last matching material seen, while quantities and amounts add up over
                ' all of them.
                If Not CommonRes.GetBool(mdataDr1("IsPack")) Then

                    mdataDr2("MainCompID") = mdataDr1("EntityID")
                    mdataDr2("MainCompQty") = CommonRes.GetDbl(mdataDr2("MainCompQty")) + CommonRes.GetDbl(mdataDr1("QtyOut"))
                    mdataDr2("MainCompAmount") = CommonRes.GetDbl(mdataDr2("MainCompAmount")) + CommonRes.GetDbl(mdataDr1("Cost"))
                ElseIf CommonRes.GetStr(mdataDr1("CategoryCode")) = "LABEL" Then

                    mdataDr2("LabelID") = mdataDr1("EntityID")
                    mdataDr2("LabelQty") = CommonRes.GetDbl(mdataDr2("LabelQty")) + CommonRes.GetDbl(mdataDr1("QtyOut"))
                    mdataDr2("LabelAmount") = CommonRes.GetDbl(mdataDr2("LabelAmount")) + CommonRes.GetDbl(mdataDr1("Cost"))
                    'pak
                Else

                    mdataDr2("PackQty") = CommonRes.GetDbl(mdataDr2("PackQty")) + CommonRes.GetDbl(mdataDr1("QtyOut"))
                    mdataDr2("PackAmount") = CommonRes.GetDbl(mdataDr2("PackAmount")) + CommonRes.GetDbl(mdataDr1("Cost"))

                End If
                ' Amount takes every material cost regardless of kind, on top of the labour
                ' amount.
                mdataDr2("Amount") = CommonRes.GetDbl(mdataDr2("Amount")) + CommonRes.GetDbl(mdataDr1("Cost"))

            End If

        Next


        'vzemane produajbna cena - puna
        progress = 0
        'get UnitPrice

        Dim lastPackRow As DataRow = Nothing
        sql = "select exact.fGetEntityPackUnitPricePeriodBGN(@PARAM0,@PARAM1,@PARAM2)"
        For Each r3 As DataRow In costDt.Rows
            progress += 1
            ShowProgress("Обработка VII ...", costDt.Rows.Count, progress)
            ' Products with Qty at or below 0.001 get no per-unit figures, tonnes or sales price,
            ' and are not counted in d8. E.g. LabourAmount 1,500 over Qty 3,000 gives 0.5 per
            ' unit, and with NetWeight 500 that gives 0.5 × 1,000,000 / 500 = 1,000 per tonne.
            If CommonRes.GetDbl(r3("Qty")) > 0.001 Then
                r3("PerUnitAmount") = (CommonRes.GetDbl(r3("Amount")) / CommonRes.GetDbl(r3("Qty")))
                r3("PerUnitMainCompAmount") = CommonRes.GetDbl(r3("MainCompAmount")) / CommonRes.GetDbl(r3("Qty"))
                r3("PerUnitLabelAmount") = CommonRes.GetDbl(r3("LabelAmount")) / CommonRes.GetDbl(r3("Qty"))
                r3("PerUnitPackAmount") = CommonRes.GetDbl(r3("PackAmount")) / CommonRes.GetDbl(r3("Qty"))
                r3("PerUnitLabourAmount") = CommonRes.GetDbl(r3("LabourAmount")) / CommonRes.GetDbl(r3("Qty"))
                r3("PerToneLabourAmount") = r3("PerUnitLabourAmount") * 1000000 / CommonRes.GetDbl(r3("NetWeight"))
                r3("PerUnitLabourHrs") = CommonRes.GetDbl(r3("LabourHrs")) / CommonRes.GetDbl(r3("Qty"))
                r3("PerToneLabourHrs") = r3("PerUnitLabourHrs") * 1000000 / CommonRes.GetDbl(r3("NetWeight"))

                ' The price window ends at dateTo and starts twelve months before the earlier of
                ' today and dateTo.
                r3("SalesUnitPrice") = GlobalMSSqlHelper.ExecuteScalar(sql, r3("EntityID"), If(Date.Today < dateTo, Date.Today, dateTo).AddMonths(-12), dateTo)

                ' Tonnes are Qty × NetWeight / 1,000,000, e.g. 2,000 × 500 / 1,000,000 = 1.0. d8
                ' sums these for the spread below, and lastPackRow ends as the last row counted.
                r3("QtyWeightT") = CommonRes.GetDbl(r3("Qty")) * CommonRes.GetDbl(r3("NetWeight")) / 1000000
                d8 += r3("QtyWeightT")
                lastPackRow = r3

            End If

        Next

        ' c4 receives the debit turnover of one account for the period and is the amount spread
        ' below. d4 is not used afterwards.
        AccountDAL.AccountOborot("6010-000041/01", dateFrom, dateTo, c4, d4, rowno, AccountHelper.DebitStr, Nothing)

        progress = 0
        ' Each row but the last gets its rounded share, which is taken off objC8. The last row of
        ' costDt above 0.001 units takes whatever is left, so the shares add up to c4. E.g. 100.00 over three
        ' products of 1 t each gives 33.33, 33.33, 33.34. progress counts skipped rows too.
        Dim objC8 As Double
        'shte nameri proizvedenata produkcia v tonove, raztrevovame si po tonove
        'togava shte kanim proporcia
        If c4 >= 0.01 Then
            ' Below 0.01 the spread is skipped entirely and OtherPackAmount stays empty.
            objC8 = c4

            For Each r3 As DataRow In costDt.Rows
                progress += 1
                ShowProgress("Обработка VIII ...", costDt.Rows.Count, progress)
                If CommonRes.GetDbl(r3("Qty")) > 0.001 Then

                    If r3 IsNot lastPackRow Then
                        ' Share by weight: c4 × this row's tonnes / total tonnes d8.
                        c8 = Math.Round(c4 * CommonRes.GetDbl(r3("QtyWeightT")) / d8, 2)
                        objC8 -= c8
                    Else
                        c8 = objC8
                    End If

                    ' PerUnitAmount is recomputed so it now includes labour, materials and this
                    ' share.
                    r3("Amount") = CommonRes.GetDbl(r3("Amount")) + Math.Round(c8, 2)
                    r3("PerUnitAmount") = (CommonRes.GetDbl(r3("Amount")) / CommonRes.GetDbl(r3("Qty")))
                    r3("OtherPackAmount") = Math.Round(c8, 2)
                    r3("PerUnitOtherPackAmount") = (CommonRes.GetDbl(r3("OtherPackAmount")) / CommonRes.GetDbl(r3("Qty")))

                End If

            Next
        End If

        ' Rows with Qty at or below 0.001 come back with labour and material amounts only.
        Return costDt

    End Function

End Class
