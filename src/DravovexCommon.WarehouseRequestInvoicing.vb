' Creates invoices from warehouse requests and creates warehouse requests from sales orders, all
' through the shared global connection and transaction. For an invoice,
' CreateInvoiceFromWarehouseRequest sets up the master row. It takes values from the request's
' sales order or, in internal mode, from its arguments. It then passes the dataset to one of two
' detail fillers, saves it, runs ApplySort and, in internal mode, stamps the invoice ID back onto
' each request. Both fillers read InvoiceID from the master row for the GroupedComponentQty rows
' they insert, so they must run after AddNew. Both finish by running frmCalcPrice.
' CreateWrhRequestFromSalesOrder works in the other direction: it turns open sales-order releases
' into request lines, then creates price groups, sorts and saves. Under Option Compare Text, the =
' and <> string tests here ignore case.
Option Compare Text
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.rkComponentQtyDAL
Imports RKbaseCommon.rkMaterialsQtyDAL

Partial Public Class DravovexCommon
    Inherits AlrenorCommon

    ''' <summary>
    ''' Returns the saved invoice dataset, or Nothing after an error box if the request or its sales
    ''' order is missing. IsInternal selects where the master values come from; CompanyID,
    ''' PriceListHeaderID and InvoiceDate are read only in internal mode.
    ''' </summary>
    Public Shared Function CreateInvoiceFromWarehouseRequest(warehouseRequestHeaderID As Integer, handler As RKbaseCommon.RKbaseDSManager.CountersEventHandler, addWarehouseRequests As List(Of Integer), Optional IsInternal As Boolean = False, Optional CompanyID As Integer = 0, Optional PriceListHeaderID As Integer = 0, Optional InvoiceDate As Date = Nothing) As RKbaseCommon.RKbaseDataSet
        Dim rq As DataTable = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM WarehouseRequestHeader WHERE WarehouseRequestHeaderID=@PARAM0", False, warehouseRequestHeaderID)
        ' This check runs before any DSManager is built, so a missing request writes nothing.
        If rq.Rows.Count = 0 Then
            MessageBox.Show($"Експедиционната бележка {warehouseRequestHeaderID} не съществува. Фактура не може да бъде създадена.", "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End If
        Dim rqh As DataRow = rq.Rows(0)
        ' The caller's list is changed in place, and the primary ID is added only if it is absent,
        ' so the detail queries see it exactly once; for example, primary 5 with list {7} becomes
        ' {7, 5}.
        If addWarehouseRequests Is Nothing Then addWarehouseRequests = New List(Of Integer)
        If Not addWarehouseRequests.Contains(warehouseRequestHeaderID) Then
            addWarehouseRequests.Add(warehouseRequestHeaderID)
        End If
        Dim obj As New RKbaseCommon.RKbaseDSManager
        Dim dtSO As DataTable
        Dim rqSOid As Integer
        Dim dtRQSO As DataTable
        Dim soh As DataRow
        If Not IsInternal Then
            dtSO = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT DISTINCT SalesOrderHeaderID From WarehouseRequestHeader WHERE WarehouseRequestHeaderID " & CommonDAL.InClauseList(addWarehouseRequests), False)
            ' Customer, currency, VAT and terms all come from the primary request's sales order,
            ' even when the other requests belong to other orders.
            rqSOid = RKbaseCommon.CommonRes.GetInt(rqh("SalesOrderHeaderID"))
            dtRQSO = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM SalesOrderHeader WHERE SalesOrderHeaderID=@PARAM0", False, rqSOid)
            If dtRQSO.Rows.Count = 0 Then
                MessageBox.Show("Експедиционната бележка не е свързана с клиентска поръчка. Фактура не може да бъде създадена.", "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Nothing
            End If
            soh = dtRQSO.Rows(0)
        End If
        ' The DSManager save and the direct ExecuteNonQuery calls below use the same connection
        ' and transaction objects.
        obj.Conn = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Connection
        obj.Trans = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Transaction
        obj.Init("OrderProcessing", "Invoice", New CustCommon.CommonCalcs)
        If Not IsInternal Then
            AddHandler obj.CountersGetting, handler
        Else
            ' In internal mode the handler argument is ignored and the class's own CountersGetting
            ' is attached instead.
            AddHandler obj.CountersGetting, AddressOf CountersGetting
        End If
        obj.LoadRecord(0, True)
        obj.DS.SafeSet(warehouseRequestHeaderID, "VIEW", "WarehouseRequestHeaderID")
        obj.AddNew()
        obj.DS.SafeSet(rqh("WarehouseMasterID"), "InvoiceMaster", "WarehouseMasterID")
        obj.DS.SafeSet(RKbaseCommon.CommonRes.GetServerDatePart, "InvoiceMaster", "InvoiceDate")
        If Not IsInternal Then
            obj.DS.SafeSet(rqh("PartnersID"), "InvoiceMaster", "PartnersID")
            obj.DS.SafeSet(soh("UNP"), "InvoiceMaster", "UNP")
            obj.DS.SafeSet(soh("CompanyID"), "InvoiceMaster", "CompanyID")
            obj.DS.SafeSet(soh("PriceListHeaderID"), "InvoiceMaster", "PriceListHeaderID")
            ' For example, requests {5, 7} both on order 40 give one row, so the invoice links to
            ' order 40; if they are on orders 40 and 41, SalesOrderHeaderID stays unset.
            If dtSO.Rows.Count = 1 Then
                obj.DS.SafeSet(rqSOid, "InvoiceMaster", "SalesOrderHeaderID")
            End If
            obj.DS.SafeSet(soh("CurrencyID"), "InvoiceMaster", "CurrencyID")
            obj.DS.SafeSet(soh("Vat"), "InvoiceMaster", "VATPct")
            obj.DS.SafeSet(soh("TermsOfPayment"), "InvoiceMaster", "TermsCode")
        Else
            ' Internal invoices take fixed partner, currency and terms values instead of a sales
            ' order's.
            obj.DS.SafeSet(1, "InvoiceMaster", "PartnersID")
            obj.DS.SafeSet(InvoiceDate, "InvoiceMaster", "InvoiceDate")
            obj.DS.SafeSet(CompanyID, "InvoiceMaster", "CompanyID")
            obj.DS.SafeSet(PriceListHeaderID, "InvoiceMaster", "PriceListHeaderID")
            obj.DS.SafeSet("BGN", "InvoiceMaster", "CurrencyID") ' BGN
            obj.DS.SafeSet(CompanyAccInfo.VATPct, "InvoiceMaster", "VATPct")
            obj.DS.SafeSet(30, "InvoiceMaster", "TermsCode")
        End If
        obj.DS.SafeSet("NEW", "InvoiceMaster", "Status")
        obj.DS.SafeSet(RKbaseCommon.CommonRes.CurrentUser.EmployeeID, "InvoiceMaster", "ApprovedBy")
        obj.DS.SafeSet(RKbaseCommon.CommonRes.GetServerDate, "InvoiceMaster", "ApprovedOn")
        ' DDSTermsID is chosen only when VAT is 0. It is 1 when EIK_DDS is non-empty, starts with
        ' two capital letters and the partner's country differs from the compared name. Otherwise
        ' it is 3 when a country is set and its EU flag is false; if neither holds, it is left
        ' untouched. The Regex test is case-sensitive despite Option Compare Text, so an "de…"
        ' prefix fails the first branch.
        If obj.DS.SafeGet("InvoiceMaster", "VATPct") = 0 AndAlso GetStr(obj.DS.SafeGet("InvoiceMaster", "EIK_DDS")) <> Nothing AndAlso
            System.Text.RegularExpressions.Regex.IsMatch(GetStr(obj.DS.SafeGet("InvoiceMaster", "EIK_DDS")), "^[A-Z]{2}") AndAlso obj.DS.SafeGet("Partners", "Country") <> "България" Then
            obj.DS.SafeSet(1, "InvoiceMaster", "DDSTermsID")
        ElseIf obj.DS.SafeGet("InvoiceMaster", "VATPct") = 0 AndAlso obj.DS.SafeGet("Partners", "Country") <> Nothing AndAlso
            Not obj.DS.SafeGet("Country", "EU") Then
            obj.DS.SafeSet(3, "InvoiceMaster", "DDSTermsID")
        End If

        If Not IsInternal Then
            ' The external path keeps one invoice line per request line; the internal path sums
            ' lines across requests.
            FillInvoiceDetailsFromWarehouseRequests(obj.DS, addWarehouseRequests)
        Else
            FillInvoiceDetailsFromWarehouseRequestsGrp(obj.DS, addWarehouseRequests)
        End If
        obj.Save()
        ' This runs after Save, so the invoice's detail rows already exist when the procedure
        ' receives its ID.
        RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("EXEC ApplySort @PARAM0, @PARAM1", obj.DS.SafeGet("InvoiceMaster", "InvoiceID"), "InvoiceDetail")
        If IsInternal Then
            ' Every listed request, including the primary one, is marked with the new internal
            ' invoice.
            For Each rqID As Integer In addWarehouseRequests
                RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("UPDATE WarehouseRequestHeader SET InternalInvoiceID=@PARAM1 WHERE WarehouseRequestHeaderID=@PARAM0",
                                                        rqID, obj.DS.SafeGet("InvoiceMaster", "InvoiceID"))
            Next
        End If

        Return obj.DS
    End Function

    ''' <summary>
    ''' Builds one invoice line per positive request line. Lines that are not grouped are priced
    ''' from the sales-order release; grouped lines get invoice-owned copies of their group rows,
    ''' and frmCalcPrice prices them afterwards.
    ''' </summary>
    Public Shared Sub FillInvoiceDetailsFromWarehouseRequests(ds As RKbaseCommon.RKbaseDataSet, addWarehouseRequests As List(Of Integer))
        Dim dt As DataTable = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM WarehouseRequestDetail WHERE WarehouseRequestHeaderID " & CommonDAL.InClauseList(addWarehouseRequests), False)
        Dim NewDetailRow As DataRow
        Dim alreadyAdded As New Dictionary(Of Integer, Integer)
        For Each velR As DataRow In dt.Rows
            If velR.RowState = DataRowState.Deleted Then Continue For
            ' Quantities at or below 0.0001 are skipped, so zero, negative and rounding-residue
            ' lines produce no invoice line.
            If GetDbl(velR("Qty")) <= 0.0001 Then Continue For
            NewDetailRow = ds.Tables("InvoiceDetail").NewRow()
            ds.Tables("InvoiceDetail").Rows.Add(NewDetailRow)
            NewDetailRow("SalesOrderReleaseID") = velR("SalesOrderReleaseID")
            NewDetailRow("WarehouseRequestDetailID") = velR("WarehouseRequestDetailID")
            NewDetailRow("Qty") = GetDbl(velR("Qty"))
            NewDetailRow("EntityID") = GetStr(velR("EntityID"))
            NewDetailRow("EntityType") = GetStr(velR("EntityType"))
            ' Grouped lines get a null price here and are left for frmCalcPrice. Other lines take
            ' price and discount from the matching release and component, or a null price when
            ' none matches.
            If GetInt(velR("GroupedComponentQtyID")) > 0 Then
                NewDetailRow("UnitPrice") = DBNull.Value
            Else
                Dim dtRQSO As DataTable = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT UnitPrice, Discount FROM vSalesOrderRelease 
                WHERE SalesOrderReleaseID=@PARAM0
                AND ComponentID=@PARAM1", False, velR("SalesOrderReleaseID"), velR("EntityID"))
                If dtRQSO.Rows.Count > 0 Then
                    NewDetailRow("UnitPrice") = dtRQSO.Rows(0)("UnitPrice")
                    NewDetailRow("DiscountPerCent") = dtRQSO.Rows(0)("Discount")
                Else
                    NewDetailRow("UnitPrice") = DBNull.Value
                End If
            End If
            ' Group handling runs only when both tables actually have the column.
            If NewDetailRow.Table.Columns.Contains("GroupedComponentQtyID") AndAlso velR.Table.Columns.Contains("GroupedComponentQtyID") Then
                If GetInt(velR("GroupedComponentQtyID")) > 0 Then
                    Dim sqlg As String, gID As Integer
                    ' alreadyAdded maps the request's group ID to the new invoice group ID. Three
                    ' lines sharing group 50 cause one INSERT, and all three receive the same new
                    ' ID.
                    If Not alreadyAdded.ContainsKey(CInt(velR("GroupedComponentQtyID"))) Then
                        gID = RKbaseCommon.CommonRes.GetTableCounter("GroupedComponentQty", RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Connection, RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Transaction)
                        ' The INSERT copies WeightedQty from the request's group and takes
                        ' GroupComponentID from it, falling back to the sales-order detail's
                        ' group. Prices and discounts come from that order group, which the LEFT
                        ' JOINs leave null when it is missing. The row is tagged with the invoice
                        ' ID and 'InvoiceMaster'.
                        sqlg =
"INSERT INTO GroupedComponentQty(ID, WeightedQty, GroupComponentID, PriceListPrice, DiscountPct, DiscountAmount, SourceID, SourceType)
SELECT TOP 1 @PARAM1, g1.WeightedQty, ISNULL(g1.GroupComponentID, g2.GroupComponentID), g2.PriceListPrice, g2.DiscountPct, g2.DiscountAmount, @PARAM2, 'InvoiceMaster' FROM WarehouseRequestDetail wrd
JOIN GroupedComponentQty g1 on g1.ID=wrd.GroupedComponentQtyID
LEFT JOIN SalesOrderRelease sor on sor.SalesOrderReleaseID=wrd.SalesOrderReleaseID
LEFT JOIN SalesOrderDetail sod on sod.SalesOrderDetailID=sor.SalesOrderDetailID
LEFT JOIN GroupedComponentQty g2 on g2.ID=sod.GroupedComponentQtyID
WHERE wrd.WarehouseRequestDetailID=@PARAM0"


                        RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sqlg, velR("WarehouseRequestDetailID"), gID, ds.SafeGet("InvoiceMaster", "InvoiceID"))

                        alreadyAdded.Add(CInt(velR("GroupedComponentQtyID")), gID)
                    Else
                        gID = alreadyAdded.Item(CInt(velR("GroupedComponentQtyID")))
                    End If
                    NewDetailRow("GroupedComponentQtyID") = gID
                End If
            End If
        Next

        ' frmCalcPrice is given the invoice's table and field names, computes prices at 5 decimal
        ' places from the configured price list, then persists its groups.
        Dim frmCalcPriceForm As New frmCalcPrice
        frmCalcPriceForm.DS = ds
        frmCalcPriceForm.MasterTableName = "InvoiceMaster"
        frmCalcPriceForm.MasterTablePK = "InvoiceID"
        frmCalcPriceForm.DetailTableName = "InvoiceDetail"
        frmCalcPriceForm.ComponentIDField = "EntityID"
        frmCalcPriceForm.ComponentDescriptionField = "EntityDesc"
        frmCalcPriceForm.UnitPriceField = "UnitPrice"
        frmCalcPriceForm.QtyField = "Qty"
        frmCalcPriceForm.CalculatePrices = True
        frmCalcPriceForm.PriceGroupID = RKbaseCommon.CommonRes.GetInt(ds.SafeGet("InvoiceMaster", "PriceGroupID"))
        frmCalcPriceForm.PriceListID = SettingInt("DefaultAlumniniumPriceList")
        frmCalcPriceForm.Currency = GetStr(ds.SafeGet("InvoiceMaster", "CurrencyID"))
        frmCalcPriceForm.PriceGroupComponentIDField = "PriceGroupedComponentQtyID"
        frmCalcPriceForm.WeightGroupComponentIDField = "WeightGroupedComponentQtyID"
        frmCalcPriceForm.UnitPricePrecision = 5
        frmCalcPriceForm.CalculateAndSave()
        frmCalcPriceForm.SaveGroups()
    End Sub

    ''' <summary>
    ''' Internal variant: sums quantities across all listed requests per entity, type and group
    ''' component. It keeps only entities for which IsComponentInEntityGroup(…, 898, null) returns
    ''' 1, and it keeps no release or request-line IDs.
    ''' </summary>
    Public Shared Sub FillInvoiceDetailsFromWarehouseRequestsGrp(ds As RKbaseCommon.RKbaseDataSet, addWarehouseRequests As List(Of Integer))
        ' For example, two requests each with 4 of entity X in group component G yield one line of
        ' 8.
        Dim sql As String = "SELECT d.EntityID,d.EntityType,sum(Qty) as Qty,GroupComponentID 
        FROM WarehouseRequestDetail d LEFT JOIN GroupedComponentQty g ON g.ID=d.GroupedComponentQtyID  
        WHERE dbo.IsComponentInEntityGroup(d.EntityID,898,null)=1 AND d.WarehouseRequestHeaderID " & CommonDAL.InClauseList(addWarehouseRequests)
        sql &= " GROUP BY d.EntityID,d.EntityType,g.GroupComponentID"
        Dim dt As DataTable = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False)
        ' The DISTINCT on the group row counts a group shared by several lines only once. Groups
        ' 50 (weight 10, on three lines) and 51 (weight 5) under one component give 15.
        sql = "SELECT v.GroupComponentID,SUM(v.WeightedQty) AS WeightedQty FROM (SELECT DISTINCT g.ID,g.GroupComponentID,g.WeightedQty  
        FROM WarehouseRequestDetail d JOIN GroupedComponentQty g ON g.ID=d.GroupedComponentQtyID  
        WHERE d.WarehouseRequestHeaderID " & CommonDAL.InClauseList(addWarehouseRequests)
        sql &= ") v GROUP BY v.GroupComponentID"
        Dim dtg As DataTable = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False)
        Dim NewDetailRow As DataRow, weightedQty As Double
        ' Keyed by group component rather than group row, so all lines of a component share one
        ' new group.
        Dim alreadyAdded As New Dictionary(Of String, Integer)
        ds.ThisViewCalcs.CalculatePricesInDSManager = True
        For Each velR As DataRow In dt.Rows
            If CommonRes.GetDbl(velR("Qty")) <= 0.0001 Then Continue For
            NewDetailRow = ds.Tables("InvoiceDetail").NewRow()
            ds.Tables("InvoiceDetail").Rows.Add(NewDetailRow)
            NewDetailRow("Qty") = CommonRes.GetDbl(velR("Qty"))
            NewDetailRow("EntityID") = CommonRes.GetStr(velR("EntityID"))
            NewDetailRow("EntityType") = CommonRes.GetStr(velR("EntityType"))
            ' Lines whose group component is empty or null get no group ID, since VB treats
            ' Nothing and "" as equal.
            If CommonRes.GetStr(velR("GroupComponentID")) <> Nothing Then
                Dim sqlg As String, gID As Integer
                If Not alreadyAdded.ContainsKey(CStr(velR("GroupComponentID"))) Then
                    gID = RKbaseCommon.CommonRes.GetTableCounter("GroupedComponentQty", RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Connection, RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Transaction)
                    sqlg =
"INSERT INTO GroupedComponentQty(ID, WeightedQty, GroupComponentID, SourceID, SourceType)
                                VALUES(@PARAM0,@PARAM1,@PARAM2,@PARAM3,@PARAM4)"
                    ' Doubling apostrophes keeps the DataTable filter valid for IDs containing
                    ' quotes; the first matching summed weight is used.
                    weightedQty = CDbl(dtg.Select("GroupComponentID='" & Replace(CommonRes.GetStr(velR("GroupComponentID")), "'", "''") & "'")(0)("WeightedQty"))
                    RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sqlg, gID, weightedQty, CommonRes.GetStr(velR("GroupComponentID")), ds.SafeGet("InvoiceMaster", "InvoiceID"), "InvoiceMaster")
                    alreadyAdded.Add(CStr(velR("GroupComponentID")), gID)
                Else
                    gID = alreadyAdded.Item(CStr(velR("GroupComponentID")))
                End If
                NewDetailRow("GroupedComponentQtyID") = gID
            End If
        Next

        Dim frmCalcPriceForm As New frmCalcPrice
        frmCalcPriceForm.DS = ds
        frmCalcPriceForm.MasterTableName = "InvoiceMaster"
        frmCalcPriceForm.MasterTablePK = "InvoiceID"
        frmCalcPriceForm.DetailTableName = "InvoiceDetail"
        frmCalcPriceForm.ComponentIDField = "EntityID"
        frmCalcPriceForm.ComponentDescriptionField = "EntityDesc"
        frmCalcPriceForm.UnitPriceField = "UnitPrice"
        frmCalcPriceForm.QtyField = "Qty"
        frmCalcPriceForm.CalculatePrices = True
        frmCalcPriceForm.PriceGroupID = CommonRes.GetInt(ds.SafeGet("InvoiceMaster", "PriceGroupID"))
        frmCalcPriceForm.PriceListID = SettingInt("DefaultAlumniniumPriceList")
        frmCalcPriceForm.Currency = CommonRes.GetStr(ds.SafeGet("InvoiceMaster", "CurrencyID"))
        ' PartnersID and InvoiceDate go through GetStr before CInt and CDate, so the date is
        ' parsed with the current culture's format.
        frmCalcPriceForm.PartnersID = CInt(CommonRes.GetStr(ds.SafeGet("InvoiceMaster", "PartnersID")))
        frmCalcPriceForm.Date = CDate(CommonRes.GetStr(ds.SafeGet("InvoiceMaster", "InvoiceDate")))
        frmCalcPriceForm.PriceGroupComponentIDField = "PriceGroupedComponentQtyID"
        frmCalcPriceForm.WeightGroupComponentIDField = "WeightGroupedComponentQtyID"
        frmCalcPriceForm.UnitPricePrecision = 5
        ' Price profile, partner and date are set only in this grouped path, unlike the other
        ' filler.
        frmCalcPriceForm.UsePriceProfile = True
        frmCalcPriceForm.CalculateAndSave()
        frmCalcPriceForm.SaveGroups()
    End Sub

    ''' <summary>
    ''' Returns the new request's header ID, or 0 when no release qualifies; in that case nothing is
    ''' saved. An internal order makes a type "T" request carrying the order's warehouse as
    ''' NewWarehouseMasterID; any other order makes type "S" with ShippingListType "T".
    ''' </summary>
    Public Shared Function CreateWrhRequestFromSalesOrder(ds As RKbaseCommon.RKbaseDataSet, OpenAsWaiting As Boolean, warehouseMasterID As Integer) As Integer
        Dim obj As New RKbaseCommon.RKbaseDSManager
        Dim NewDetailRow As DataRow
        Dim ParentSORelease As DataRow
        Dim pCategoryID As Integer
        Dim pCategoryCode As String
        Dim alreadyAdded As New Dictionary(Of Integer, Integer)
        obj.Conn = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Connection
        obj.Trans = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Transaction
        obj.Init("Warehouse", "WarehouseRequest", New CustCommon.CommonCalcs)
        obj.LoadRecord(0, True)
        obj.AddNew()
        obj.DS.SafeSet(warehouseMasterID, "WarehouseRequestHeader", "WarehouseMasterID")
        obj.DS.SafeSet(ds.SafeGet("SalesOrderHeader", "SalesOrderHeaderID"), "WarehouseRequestHeader", "SalesOrderHeaderID")
        obj.DS.SafeSet(RKbaseCommon.CommonRes.GetServerDatePart, "WarehouseRequestHeader", "Date")
        If GetBool(ds.SafeGet("SalesOrderHeader", "InternalOrder")) Then
            obj.DS.SafeSet("T", "WarehouseRequestHeader", "Type")
            obj.DS.SafeSet(ds.SafeGet("SalesOrderHeader", "WarehouseMasterID"), "WarehouseRequestHeader", "NewWarehouseMasterID")
        Else
            obj.DS.SafeSet("S", "WarehouseRequestHeader", "Type")
            obj.DS.SafeSet("T", "WarehouseRequestHeader", "ShippingListType")
        End If
        obj.DS.SafeSet(ds.SafeGet("SalesOrderHeader", "PartnersID"), "WarehouseRequestHeader", "PartnersID")
        If OpenAsWaiting Then
            obj.DS.SafeSet("NEW", "WarehouseRequestHeader", "Status")
        Else
            obj.DS.SafeSet("DONE", "WarehouseRequestHeader", "Status")
        End If
        Dim loopCount As Integer = 0
        For Each velR As DataRow In ds.Tables("SalesOrderRelease").Rows
            ' Only releases with a positive remaining balance produce request lines.
            If velR.RowState = DataRowState.Deleted OrElse CommonRes.GetDecimal(velR("BalQty")) <= 0 Then Continue For
            ParentSORelease = velR.GetParentRow("SalesOrderDetailToSalesOrderRelease")
            ' Releases without a parent detail, or whose detail is of type "Mats", are skipped.
            If ParentSORelease Is Nothing OrElse CommonRes.GetStr(ParentSORelease("EntityType")) = "Mats" Then Continue For

            pCategoryID = CommonRes.GetInt(ParentSORelease("ProductCategoryID"))
            pCategoryCode = CommonRes.GetStr(ParentSORelease("ProductCategoryCode"))
            ' The code is normalised to end in "-" before the category tests, so "AL" becomes
            ' "AL-" and "AL-" is unchanged.
            If Not pCategoryCode.EndsWith("-") Then pCategoryCode &= "-"
            ' Warehouses 101, 102 and 202 each accept only their listed categories; 101 also
            ' accepts category ID 12. Any other warehouse accepts every release.
            If warehouseMasterID = 101 AndAlso Not IsInProductCategory(pCategoryCode, {"AL", "PVC", "MET"}) AndAlso pCategoryID <> 12 Then
                Continue For 'MET = metalni detaili, napr. kontakti - kodirani kato accessory zatova go pishem ot tuk
            ElseIf warehouseMasterID = 102 AndAlso Not IsInProductCategory(pCategoryCode, "ACC") Then
                Continue For
            ElseIf warehouseMasterID = 202 AndAlso Not IsInProductCategory(pCategoryCode, "AL") Then
                Continue For
            End If

            NewDetailRow = obj.DS.Tables("WarehouseRequestDetail").NewRow()
            NewDetailRow("SalesOrderReleaseID") = velR("SalesOrderReleaseID")
            ' The requested quantity is the release's outstanding balance, not its ordered
            ' quantity.
            NewDetailRow("Qty") = CommonRes.GetDecimal(velR("BalQty"))
            obj.DS.Tables("WarehouseRequestDetail").Rows.Add(NewDetailRow)
            loopCount += 1
        Next
        If loopCount = 0 Then Return 0
        ' Groups are created and lines sorted before Save, so both are persisted with the request.
        CreatePriceGroupsForWarehouseRequest(obj.DS)
        ApplySort(obj.DS.Tables("WarehouseRequestDetail"), False)
        obj.Save()

        Return CommonRes.GetInt(obj.DS.SafeGet("WarehouseRequestHeader", "WarehouseRequestHeaderID"))
    End Function

    ''' <summary>
    ''' Runs frmCalcPrice with prices hidden and price calculation off, using Init and then
    ''' SaveGroups, so only the group rows for the request's lines are built.
    ''' </summary>
    Public Shared Sub CreatePriceGroupsForWarehouseRequest(ds As RKbaseCommon.RKbaseDataSet)
        Dim obj As New frmCalcPrice
        obj.HidePrice = True
        obj.DS = ds
        obj.MasterTableName = "WarehouseRequestHeader"
        obj.MasterTablePK = "WarehouseRequestHeaderID"
        obj.DetailTableName = "WarehouseRequestDetail"
        obj.ComponentIDField = "EntityID"
        obj.ComponentDescriptionField = "EntityDesc"
        obj.QtyField = "Qty"
        obj.CalculatePrices = False
        obj.Init()
        obj.SaveGroups()
    End Sub

End Class
