' Shared data-access routines for formulas, component folders, warehouses, partners, employees,
' companies, price lists and barcode lists, all added to the partial CommonDAL class. Each method
' builds SQL text with @PARAMn placeholders and passes the values in the same order to an
' MSSqlHelper, mostly the global one. Scalar results usually go through CommonRes.GetStr, GetInt
' or GetDecimal. The barcode search chains several queries here: it loads the component and its
' attributes, feeds them to a BaseFormulaCalc, then filters the barcode rows through stored
' formulas. Option Compare Text makes every = string comparison in this file case-insensitive,
' which affects the zip and component ID matches below.
Option Compare Text
Imports RKbaseCommon
Imports RKbaseCommon.MSSqlHelper
Partial Public Class CommonDAL

    Public Shared Sub DeleteFormula(id As Integer)
        ' The single argument fills @PARAM0.
        Dim query As String = "DELETE FROM FormulaDef WHERE ID=@PARAM0"
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(query, id)
    End Sub
    ''' <summary>
    ''' Moves each listed formula into folderID. ids needs at least one entry, because an empty list
    ''' leaves the IN list with no members.
    ''' </summary>
    Public Shared Sub SetFormulaFolder(ids As List(Of String), folderID As Integer)
        Dim paramsList As New List(Of Object)
        ' folderID takes slot 0, so the formula IDs are numbered from 1. Example: ids {"A","B"}
        ' with folderID 5 gives parameters [5,"A","B"] and the placeholder list "@PARAM1,@PARAM2".
        paramsList.Add(folderID)
        Dim paramNames As New List(Of String)
        For Each formulaID As String In ids
            ' The placeholder number is read before the Add, so each name matches the index its
            ' value will occupy.
            paramNames.Add("@PARAM" & paramsList.Count)
            paramsList.Add(formulaID)
        Next
        Dim query As String = "UPDATE FormulaDef SET FolderID=@Param0 WHERE ID in (" & String.Join(",", paramNames.ToArray()) & ")"
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(query, paramsList.ToArray())
    End Sub

#Region "Companies/Departments"
    ''' <summary>
    ''' These three lookups return the raw ExecuteScalar object with no conversion, unlike the
    ''' GetStr/GetInt wrappers used further down.
    ''' </summary>
    Public Shared Function GetDepartmentChief(departmentID As Integer)
        Dim query As String = "SELECT DepartmentChief FROM Departments WHERE DepartmentID = @PARAM0"
        Return GlobalMSSqlHelper.ExecuteScalar(query, departmentID)
    End Function
    Public Shared Function GetDepartmentSecretary(departmentID As Integer)
        Dim query As String = "SELECT Secretary FROM Departments WHERE DepartmentID = @PARAM0"
        Return GlobalMSSqlHelper.ExecuteScalar(query, departmentID)
    End Function

    Public Shared Function GetManager(companyID As Integer)
        Dim query As String = "SELECT Manager FROM Company WHERE CompanyID = @PARAM0"
        Return GlobalMSSqlHelper.ExecuteScalar(query, companyID)
    End Function
#End Region


#Region "Components"
    ''' <summary>
    ''' Returns the direct children of one folder. The cast makes the folder ID varchar so it can be
    ''' UNIONed with component IDs.
    ''' </summary>
    Public Shared Function GetChildFolders(parentID As Integer, Optional foldersOnly As Boolean = False) As DataTable
        ' HasChildren adds the subfolder count to the count of components of the FOLDER type
        ' stored in the folder. Hidden folders, and folders with a NULL Hidden value, are handled
        ' through IsNull, so NULL counts as visible.
        Dim query As String = "SELECT cast(f.ID as varchar) as ID,f.Name as Name,'' as Description,f.Type as Type" & _
            ",(SELECT count(*) FROM ComponentFolder WHERE ParentID=f.ID)+(SELECT count(*) FROM Component WHERE FolderID=f.ID AND Type=" & ComponentTypeENUM.FOLDER & ") as HasChildren" & _
            " FROM ComponentFolder f WHERE f.ParentID=@PARAM0 AND IsNull(f.Hidden,0)=0"
        If Not foldersOnly Then
            ' Component rows count only GROUP-type children through ComponentStructure. UNION also
            ' drops exact duplicate rows.
            query = query & "UNION" & _
            " SELECT c.ID as ID,c.Name as Name,c.Description as Description,c.Type as Type" & _
            ",(SELECT count(*) FROM ComponentStructure cs INNER JOIN Component c1 ON cs.ParentID=c.ID AND cs.ChildID=c1.ID AND c1.Type=" & ComponentTypeENUM.GROUP & ") as HasChildren" & _
            " FROM Component c WHERE c.FolderID=@PARAM0 AND c.Type=" & ComponentTypeENUM.FOLDER & " "

        End If
        ' This ORDER BY applies to the whole combined result, not just the last SELECT.
        query = query & "ORDER BY Type, Name"
        Return GlobalMSSqlHelper.LoadDataTable(query, False, parentID)
    End Function
    ''' <summary>
    ''' Shorthand that includes component rows.
    ''' </summary>
    Public Shared Function GetAllChildFolders(types As List(Of Integer)) As DataTable
        Return GetAllChildFolders(False, types)
    End Function

    ''' <summary>
    ''' Loads the whole folder tree in one pass, carrying ParentID so the caller can rebuild the
    ''' hierarchy.
    ''' </summary>
    Public Shared Function GetAllChildFolders(foldersOnly As Boolean, types As List(Of Integer)) As DataTable
        Dim query As String = "SELECT cast(f.ID as varchar) as ID,f.Name as Name,'' as Description,f.Type as Type, f.ParentID, " & vbCrLf & _
            "(SELECT count(*) FROM ComponentFolder WHERE ParentID=f.ID)+" & vbCrLf & _
            "(SELECT count(*) FROM Component WHERE FolderID=f.ID AND Type=" & ComponentTypeENUM.FOLDER & ") as HasChildren " & vbCrLf & _
            "FROM ComponentFolder f WHERE IsNull(f.Hidden,0)=0"
        ' The types filter is appended only to the folder half. Component rows are always limited
        ' to the FOLDER type.
        If types IsNot Nothing AndAlso types.Count > 0 Then
            query = query & " AND f.Type " & InClauseList(Of Integer)(types)
        End If

        If Not foldersOnly Then
            query = query & "UNION" & _
            " SELECT c.ID as ID,c.Name as Name,c.Description as Description,c.Type as Type, c.FolderID as ParentID" & _
            ", (SELECT count(*) FROM ComponentStructure cs INNER JOIN Component c1 ON cs.ParentID=c.ID AND cs.ChildID=c1.ID AND c1.Type=" & ComponentTypeENUM.GROUP & ") as HasChildren" & _
            " FROM Component c WHERE c.Type=" & ComponentTypeENUM.FOLDER & " "
        End If
        ' The union is wrapped in a derived table so the CASE ranking can sort the combined rows.
        ' The ranks are -2→0, -1→1, -3→2, -4→3, -5→4, -6→5, and any other type gets 4, ties broken
        ' by Name. So a row of Type 7 sorts together with Type -5 and ahead of Type -6.
        query = String.Format("SELECT * FROM ({0}) a " & vbCrLf & _
            "ORDER BY CASE WHEN Type=-2 THEN 0" & vbCrLf & _
            "WHEN Type=-1 THEN 1" & vbCrLf & _
            "WHEN Type=-3 THEN 2" & vbCrLf & _
            "WHEN Type=-4 THEN 3" & vbCrLf & _
            "WHEN Type=-5 THEN 4" & vbCrLf & _
            "WHEN Type=-6 THEN 5" & vbCrLf & _
            "ELSE 4 END, Name", query)

        Return GlobalMSSqlHelper.LoadDataTable(query, False)
    End Function

    ''' <summary>
    ''' Folder rows compute HasChildren from real counts. Component rows are given a constant 1 and
    ''' are matched on the literal type 6 rather than the enum.
    ''' </summary>
    Public Shared Function GetAllFolders(Optional foldersOnly As Boolean = False) As DataTable
        Dim query As String = "(SELECT cast(f.ID as varchar) as ID,f.Name as Name, f.ParentID,'' as Description,f.Type as Type" & _
            ",(SELECT count(*) " & vbCrLf & _
            "FROM ComponentFolder WHERE ParentID=f.ID)+(SELECT count(*) FROM Component WHERE FolderID=f.ID AND Type=6) as HasChildren" & _
            " FROM ComponentFolder f WHERE IsNull(f.Hidden,0)=0 )" & vbCrLf

        If Not foldersOnly Then
            query = query & "UNION" & vbCrLf & _
            "SELECT c.ID as ID,c.Name as Name, c.FolderID as ParentID ,c.Description as Description, c.Type as Type, 1 as HasChildren " & vbCrLf & _
            "FROM Component c WHERE c.Type=6"
        End If
        query = query & " Order By Name"
        Return GlobalMSSqlHelper.LoadDataTable(query, False)
    End Function

    Public Shared Function GetChildGroups(parentID As String) As DataTable
        ' HasChildren counts the GROUP-type children of each returned child (the grandchildren of
        ' parentID). The result follows the ComponentStructure Serial order.
        Dim query As String = "SELECT c.ID as ID,c.Name as Name,c.Description as Description,c.Type as Type, @PARAM0 as ParentID" & _
            ",(SELECT count(*) FROM ComponentStructure cs1 INNER JOIN Component c1 ON cs1.ChildID=c1.ID AND cs1.ParentID=cs.ChildID AND c1.Type=" & ComponentTypeENUM.GROUP & ") as HasChildren" & _
            " FROM ComponentStructure cs INNER JOIN Component c ON cs.ChildID=c.ID AND cs.ParentID=@PARAM0 AND c.Type=" & ComponentTypeENUM.GROUP & " ORDER BY cs.Serial"
        Return GlobalMSSqlHelper.LoadDataTable(query, False, parentID)
    End Function
#End Region


#Region "Warehouses"
    ''' <summary>
    ''' Uses the current user's employee and maps a result of 0 to Nothing, so callers can test for
    ''' "no warehouse".
    ''' </summary>
    Public Shared Function GetDefaultWarehouse() As Integer?
        Dim warehouseMasterID As Integer = GetDefaultWarehouse(CommonRes.CurrentUser.EmployeeID)
        If warehouseMasterID = 0 Then
            Return Nothing
        Else
            Return warehouseMasterID
        End If
    End Function
    ''' <summary>
    ''' The Object argument is passed on to the helper-taking overload, which expects an Integer, so
    ''' it must convert to Integer.
    ''' </summary>
    Public Shared Function GetDefaultWarehouse(employeeID As Object) As Integer
        Return GetDefaultWarehouse(GlobalMSSqlHelper, employeeID)
    End Function

    Public Shared Function GetDefaultWarehouse(employeeID As Integer) As Integer
        Return GetDefaultWarehouse(GlobalMSSqlHelper, employeeID)

    End Function

    Public Shared Function GetDefaultWarehouse(sqlHelper As MSSqlHelper, employeeID As Integer) As Integer
        ' Sorting IsDefault descending makes TOP 1 prefer a flagged default. An employee with no
        ' flagged row still gets one of their warehouses.
        Dim query As String = "SELECT  TOP 1 WarehouseMasterID FROM vWarehouseMaster WHERE EmployeeID = @PARAM0 order by IsDefault desc"
        Return CommonRes.GetInt(sqlHelper.ExecuteScalar(query, employeeID))
    End Function

    Public Shared Function GetWarehouseByEmpIsDefault(employeeID As Object) As DataTable
        ' Only rows whose IsDefault is non-zero are returned; a NULL IsDefault counts as zero.
        Dim query As String = "SELECT  vm.WarehouseMasterID,vm.WarehouseName,vm.EmployeeID,vm.IsDefault FROM vWarehouseMaster as vm 
            WHERE vm.EmployeeID = @PARAM0  and isnull(vm.IsDefault,0)<>0
            order by vm.IsDefault desc"
        Return GlobalMSSqlHelper.LoadDataTable(query, False, employeeID)
    End Function

    Public Shared Function GetWarehouseName(warehouseMasterID As Integer)
        Dim query As String = "SELECT WarehouseName FROM WarehouseMaster WHERE WarehouseMasterID=@PARAM0"
        Return CommonRes.GetStr(GlobalMSSqlHelper.ExecuteScalar(query, warehouseMasterID))
    End Function
#End Region

#Region "Partners"
    Public Shared Function GetPartnerName(ID As Integer) As String
        Dim query As String = "SELECT PartnerName From Partners WHERE PartnersID=@PARAM0"
        Return CommonRes.GetStr(GlobalMSSqlHelper.ExecuteScalar(query, ID))
    End Function

    Public Shared Function GetPartnerBritetecID(ID As Integer) As String
        Dim query As String = "SELECT BritetecID From Partners WHERE PartnersID=@PARAM0"
        Return CommonRes.GetStr(GlobalMSSqlHelper.ExecuteScalar(query, ID))
    End Function

    ''' <summary>
    ''' Accepts either a country ID or an English name, and returns the English name in both cases.
    ''' </summary>
    Public Shared Function GetCountryEng(country As String) As String
        Dim query As String = "SELECT EnglishName FROM Country WHERE ID=@PARAM0 or EnglishName=@PARAM0"
        Return CommonRes.GetStr(GlobalMSSqlHelper.ExecuteScalar(query, country))
    End Function

    ''' <summary>
    ''' Returns the DeliveryAddressID of the partner's first address whose ZIP matches, or an empty
    ''' string. The match ignores spaces and, because of Option Compare Text, letter case: "1234 ab"
    ''' matches "1234AB".
    ''' </summary>
    Public Shared Function GetPartnersAddressByZip(partnersID As Integer, zip As String) As Object
        Dim getPartnersDt As String = "SELECT DeliveryAddressID, ZIP FROM DeliveryAddress WHERE PartnersID=@PARAM0"
        Dim dt As DataTable = GlobalMSSqlHelper.LoadDataTable(getPartnersDt, False, partnersID)
        ' A Nothing zip becomes empty, so it matches addresses whose ZIP is blank or only spaces.
        If zip Is Nothing Then zip = String.Empty
        Dim partnerZip As String
        For Each r As DataRow In dt.Rows
            ' The DataRow lookup finds the column selected as ZIP because DataTable column names
            ' are matched case-insensitively.
            partnerZip = CommonRes.GetStr(r("Zip"))
            partnerZip = partnerZip.Replace(" ", "")
            If partnerZip = zip.Replace(" ", "") Then
                Return CommonRes.GetStr(r("DeliveryAddressID"))
            End If
        Next
        Return String.Empty
    End Function

    Public Shared Function GetBritetecPartner(britetecID As Integer) As Integer
        Return CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar("SELECT PartnersID FROM PArtners WHERE BritetecID=@PARAM0", britetecID))
    End Function

    Public Shared Function GetPartnerDefaultTermsOfPayment(partnersID As Integer) As String
        Return CommonRes.GetStr(GlobalMSSqlHelper.ExecuteScalar("select DefaultTermsOfPayment from Partners WHERE PartnersID=@PARAM0", partnersID))
    End Function

    Public Shared Function GetSalesPriceListForPartner(partnersID As Integer) As Integer
        ' A NULL Type counts as 'S', so untyped price lists are treated as sales lists. TOP 1 has
        ' no ORDER BY, so with several matches any one of them may be returned.
        Return CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar("select top 1 ID From PriceListHeader where PartnersID=@PARAM0 and isnull(Type,'S')='S'", partnersID))
    End Function

    Public Shared Function GetPurchasePriceListForPartner(partnersID As Integer) As Integer
        ' Only lists explicitly typed 'P' match here.
        Return CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar("select top 1 ID From PriceListHeader where PartnersID=@PARAM0 and isnull(Type,'S')='P'", partnersID))
    End Function
#End Region

#Region "Employees"
    Public Shared Function GetEmployees() As DataTable
        Dim query As String = "SELECT [EmployeeNo] as ID, [EmployeeName] as Name FROM EmployeeMaster ORDER BY Name"
        Return GlobalMSSqlHelper.LoadDataTable(query, False, Nothing)
    End Function
#End Region

#Region "Companies"
    Public Shared Function GetCompanies() As DataTable
        Return GlobalMSSqlHelper.LoadDataTable("select * from Company order by CompanyID", False)
    End Function
#End Region
#Region "Employee Invoices"

    Public Shared Function GetCompaniesForEmplInvoices() As DataTable
        Dim query As String
        ' Admins and holders of VIEW_ALL_INVOICES see every company. Other users see only
        ' companies reachable through their own invoice frames.
        If CommonRes.CurrentUser.IsAdmin OrElse CommonRes.CurrentUser.IsInRole("VIEW_ALL_INVOICES", False) Then
            query = "SELECT CompanyID, CompanyName FROM Company"
        Else
            ' The first part covers frames in active warehouses where the user is in charge. The
            ' second covers frames with no Frame value that are assigned directly to the user's
            ' employee ID.
            query = "SELECT DISTINCT f.CompanyID, c.CompanyName FROM InvoiceFrame f
                JOIN Company c ON c.CompanyID=f.CompanyID
                JOIN WarehouseMaster w on f.WarehouseMasterID=w.WarehouseMasterID
                JOIN WHEmplInCharge e on e.WHMasterID=w.WarehouseMasterID
                WHERE isnull(w.Inactive, 0)=0 AND e.EmployeeID=@PARAM0
                UNION SELECT DISTINCT f2.CompanyID, c2.CompanyName FROM InvoiceFrame f2 JOIN Company c2 ON c2.CompanyID=f2.CompanyID
                WHERE f2.Frame IS NULL AND f2.EmployeeID=@PARAM0"
        End If
        ' The employee ID is passed in both branches; the unrestricted query simply has no
        ' placeholder for it.
        Return GlobalMSSqlHelper.LoadDataTable(query, False, CommonRes.CurrentUser.EmployeeID)
    End Function
#End Region

#Region "Pricing Module Functions"
    ''' <summary>
    ''' Returns the most specific price row for the component: MinQty not above Qty, date inside the
    ''' row's range (NULL ends are open), then the highest MinQty, latest StartDate and latest
    ''' EndDate. Example: with Qty 10 and rows MinQty 0→5.00, 5→4.50, 20→4.00, the result is 4.50.
    ''' </summary>
    Public Shared Function FindComponentPrice_Simple(priceListID As Integer, componentID As String, Qty As Double, priceDate As Date) As Decimal
        Dim query As String = "select top 1 isnull(p2c.Price, 0) Price from PriceList2Component p2c 
    where p2c.PriceListID=@PARAM0 AND p2c.ComponentID=@PARAM1
    and isnull(p2c.MinQty, 0)<=@PARAM2 and (p2c.StartDate is null or p2c.StartDate<=@PARAM3) and (p2c.EndDate is null or p2c.EndDate>=@PARAM3)
    order BY isnull(p2c.MinQty, 0) DESC, StartDate desc, EndDate desc"
        Dim price As Decimal = CommonRes.GetDecimal(GlobalMSSqlHelper.ExecuteScalar(query, priceListID, componentID, Qty, priceDate))
        ' A zero result covers both "no row" and "zero price", so either case moves on to the
        ' fallback.
        If price > 0 Then Return price

        ' Fallback: each code value from vComponentCodes is tried in turn as the ComponentID in
        ' the same query, and the first positive price wins. If none is positive, the last value
        ' tried is returned.
        Dim qryClass As String = "SELECT Value FROM vComponentCodes WHERE ComponentID=@PARAM0"
        Dim dtClass As DataTable = GlobalMSSqlHelper.LoadDataTable(qryClass, False, componentID)
        For Each rClass As DataRow In dtClass.Rows
            price = CommonRes.GetDecimal(GlobalMSSqlHelper.ExecuteScalar(query, priceListID, rClass("Value"), Qty, priceDate))
            If price > 0 Then Return price
        Next
        Return price
    End Function
    ''' <summary>
    ''' Returns the first price-list folder linked to any of the component's folders from
    ''' exact.fGetComponentFolders. Failing that, it returns the list's root folder, the one with a
    ''' NULL ParentID.
    ''' </summary>
    Public Shared Function FindPriceListFolder_Dravovex(componentID As String, priceListID As Integer) As Integer
        Dim query As String = "SELECT TOP 1 plf.ID FROM exact.fGetComponentFolders(@PARAM0) cf 
JOIN PriceListFolders plf on plf.ComponentFolderID=cf.ID
WHERE plf.PriceListID=@PARAM1"
        Dim folderID As Integer = CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar(query, componentID, priceListID))
        If folderID > 0 Then Return folderID

        query = "SELECT TOP 1 ID FROM PriceListFolders WHERE PriceListID=@PARAM0 AND ParentID IS NULL"
        Return CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar(query, priceListID))
    End Function




    Public Shared Function FindComponentBarcode(componentID As String, partnersID As Integer) As List(Of CommonDAL.ComponentBarcode)
        ' Searches without a barcode filter.
        Return FindComponentBarcode(componentID, String.Empty, partnersID)
    End Function

    Public Shared Function FindComponentBarcode(componentID As String, barcode As String, partnersID As Integer) As List(Of CommonDAL.ComponentBarcode)
        ' TOP 1 has no ORDER BY, so with several barcode headers any one of them may be used.
        Dim query As String = "select top 1 ID from ComponentBarcodeHeader"
        Dim ID As Integer = CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar(query))
        Return FindComponentBarcode(ID, componentID, barcode, partnersID)
    End Function

    ''' <summary>
    ''' Produces one ComponentBarcode for each matching row. Rows stored for the component itself
    ''' are taken as they are. Rows stored for its class are taken only when their control formula
    ''' is empty or evaluates to true.
    ''' </summary>
    Public Shared Function FindComponentBarcode(barcodeHeaderID As Integer, componentID As String, barcode As String, partnersID As Integer) As List(Of CommonDAL.ComponentBarcode)
        Dim result As New List(Of CommonDAL.ComponentBarcode)
        Dim formulaCalc As New BaseFormulaCalc(GlobalMSSqlHelper)
        Dim p2cHeader As DataTable = GetComponentBarcodeHeader(barcodeHeaderID)

        Dim attributes As DataTable = GetCompAttributesDetails(componentID)
        Dim component As DataTable = GetComponentData(componentID, False)

        ' Attributes and component fields are loaded into the calculator before any formula is
        ' evaluated, so description and control formulas can refer to them.
        formulaCalc.AttrData = attributes
        Dim p2c As DataTable = FindComponentInBarcodeList(barcodeHeaderID, componentID, barcode, partnersID)
        If component.Rows.Count > 0 Then
            formulaCalc.Value_ComponentCode = component.Rows(0)("Name").ToString()
            formulaCalc.Value_ComponentDesription = component.Rows(0)("Description").ToString()
            formulaCalc.Value_ComponentDesription2 = component.Rows(0)("DescriptionEng").ToString()
            formulaCalc.Value_ComponentType = CommonRes.GetInt(component.Rows(0)("Type"))
            ' The class fallback runs only when the component exists and has no rows of its own.
            If p2c.Rows.Count = 0 Then
                p2c = FindComponentInBarcodeList(barcodeHeaderID, component.Rows(0)("ClassID").ToString(), barcode, partnersID)
            End If
        End If
        For Each pItem As DataRow In p2c.Rows
            Dim itm As CommonDAL.ComponentBarcode
            ' This string comparison is case-insensitive because of Option Compare Text. Direct
            ' rows skip the control formula, and ClassID is set to the component itself.
            If pItem("ComponentID") = componentID Then
                itm = New CommonDAL.ComponentBarcode
                itm.ComponentID = componentID
                itm.ClassID = componentID
                itm.Barcode = CommonRes.GetStr(pItem("Barcode"))
                itm.LabelProperty1 = CommonRes.GetStr(pItem("LabelProperty1"))
                itm.LabelProperty2 = CommonRes.GetStr(pItem("LabelProperty2"))
                itm.LabelProperty3 = CommonRes.GetStr(pItem("LabelProperty3"))
                itm.LabelProperty4 = CommonRes.GetStr(pItem("LabelProperty4"))
                itm.LabelProperty5 = CommonRes.GetStr(pItem("LabelProperty5"))
                itm.LabelComponentID = CommonRes.GetStr(pItem("LabelComponentID"))

                ' A non-NULL formula ID means the description is computed by the formula joined in
                ' FindComponentInBarcodeList. Otherwise the stored text is used.
                If pItem.IsNull("Description_FormulaID") Then
                    itm.Description = CommonRes.GetStr(pItem("Description"))
                Else
                    itm.Description = formulaCalc.EvaluateString(pItem("DescriptionFormula").ToString())
                End If
                If pItem.IsNull("Description2_FormulaID") Then
                    itm.Description2 = CommonRes.GetStr(pItem("Description2"))
                Else
                    itm.Description2 = formulaCalc.EvaluateString(pItem("Description2Formula").ToString())
                End If
                result.Add(itm)
                Continue For
            End If

            ' The variables are cleared for each row, so one class row's control values never
            ' reach the next row's formulas.
            formulaCalc.Variables.Clear()
            formulaCalc.Variables.Add("_cv1", pItem("Control_Value1").ToString())
            formulaCalc.Variables.Add("_cv2", pItem("Control_Value2").ToString())
            formulaCalc.Variables.Add("_cv3", pItem("Control_Value3").ToString())
            formulaCalc.Variables.Add("_cv4", pItem("Control_Value4").ToString())
            formulaCalc.Variables.Add("_cv5", pItem("Control_Value5").ToString())

            If pItem("ControlFormula").ToString() = String.Empty OrElse formulaCalc.EvaluateBool(pItem("ControlFormula").ToString()) Then
                itm = New CommonDAL.ComponentBarcode
                ' For class rows, ClassID records the matched class, while ComponentID still names
                ' the requested component.
                itm.ClassID = pItem("ComponentID")
                itm.ComponentID = componentID
                itm.Barcode = CommonRes.GetStr(pItem("Barcode"))
                itm.LabelProperty1 = CommonRes.GetStr(pItem("LabelProperty1"))
                itm.LabelProperty2 = CommonRes.GetStr(pItem("LabelProperty2"))
                itm.LabelProperty3 = CommonRes.GetStr(pItem("LabelProperty3"))
                itm.LabelProperty4 = CommonRes.GetStr(pItem("LabelProperty4"))
                itm.LabelProperty5 = CommonRes.GetStr(pItem("LabelProperty5"))
                itm.LabelComponentID = CommonRes.GetStr(pItem("LabelComponentID"))
                If pItem.IsNull("Description_FormulaID") Then
                    itm.Description = CommonRes.GetStr(pItem("Description"))
                Else
                    itm.Description = formulaCalc.EvaluateString(pItem("DescriptionFormula").ToString())
                End If
                If pItem.IsNull("Description2_FormulaID") Then
                    itm.Description2 = CommonRes.GetStr(pItem("Description2"))
                Else
                    itm.Description2 = formulaCalc.EvaluateString(pItem("Description2Formula").ToString())
                End If
                result.Add(itm)
            End If

        Next
        Return result
    End Function

    ''' <summary>
    ''' LEFT JOINs keep rows that have no control or price formula, with NULL formula text.
    ''' </summary>
    Public Shared Function FindComponentInPriceList(priceListID As Integer, componentID As String) As DataTable
        Dim query As String = "SELECT p2c.*, f1.Text as ControlFormula, f2.Text as PriceFormula" & _
        " FROM PriceList2Component p2c" & _
        " LEFT JOIN FormulaDef f1 on f1.ID=p2c.Control_FormulaID" & _
        " LEFT JOIN FormulaDef f2 on f2.ID=p2c.Price_FormulaID" & _
        " WHERE PriceListID=@PARAM0 and ComponentID=@PARAM1"
        Return GlobalMSSqlHelper.LoadDataTable(query, False, priceListID, componentID)
    End Function

    ''' <summary>
    ''' Runs the same query as FindComponentInPriceList, but served through the helper's cache with
    ''' the given timeout.
    ''' </summary>
    Public Shared Function FindComponentInPriceListFromChache(priceListID As Integer, componentID As String, cacheTimeout As Integer) As DataTable
        Dim query As String = "SELECT p2c.*, f1.Text as ControlFormula, f2.Text as PriceFormula" & _
        " FROM PriceList2Component p2c" & _
        " LEFT JOIN FormulaDef f1 on f1.ID=p2c.Control_FormulaID" & _
        " LEFT JOIN FormulaDef f2 on f2.ID=p2c.Price_FormulaID" & _
        " WHERE PriceListID=@PARAM0 and ComponentID=@PARAM1"
        Return GlobalMSSqlHelper.LoadDataTableFromCache(query, cacheTimeout, priceListID, componentID)
    End Function

    ''' <summary>
    ''' The INNER JOIN drops rows whose folder is missing. The formula texts are joined in so
    ''' callers need no further lookups.
    ''' </summary>
    Public Shared Function FindComponentInBarcodeList(barcodeHeaderID As Integer, componentID As String, barcode As String, partnersID As Integer) As DataTable
        Dim query As String = "SELECT p2c.*, f1.Text as ControlFormula, f2.Text as DescriptionFormula, f3.Text as Description2Formula " & vbCrLf &
            "FROM ComponentBarcode2Component p2c " & vbCrLf &
            "JOIN ComponentBarcodeFolders f on p2c.FolderID=f.ID" & vbCrLf &
            "LEFT JOIN FormulaDef f1 on f1.ID=p2c.Control_FormulaID " & vbCrLf &
            "LEFT JOIN FormulaDef f2 on f2.ID=p2c.Description_FormulaID " & vbCrLf &
            "LEFT JOIN FormulaDef f3 on f3.ID=p2c.Description2_FormulaID " & vbCrLf &
            "WHERE ComponentBarcodeHeaderID=@PARAM0 " & vbCrLf &
            "And ComponentID=@PARAM1 " & vbCrLf &
            "And IsNull(@PARAM2,'') IN ('', p2c.Barcode)" & vbCrLf & _
            "AND (ISNULL(@PARAM3, 0)=0 OR ISNULL(exact.fComponentBarcodeFolderPartnersID(f.ID), 0)=Isnull((select distinct c.PartnersID from ComponentBarcodeFolders as c where c.PartnersID=@PARAM3),0))"
        Return GlobalMSSqlHelper.LoadDataTable(query, False, barcodeHeaderID, componentID, barcode, partnersID)
    End Function

    ''' <summary>
    ''' Returns every discount tier reached by Qty, highest MinQuantity first, so the first row is
    ''' the largest threshold reached.
    ''' </summary>
    Public Shared Function FindComponentInPriceListDiscounts(priceListID As Integer, componentID As String, Qty As Double) As DataTable
        Dim query As String = "SELECT pd.*, f1.Text as MatchFormula, f2.Text as GroupFormula" & _
        " FROM PriceListDiscount pd" & _
        " LEFT JOIN FormulaDef f1 on f1.ID=pd.Match_FormulaID" & _
        " LEFT JOIN FormulaDef f2 on f2.ID=pd.Group_FormulaID" & _
        " WHERE PriceListID=@PARAM0 and ComponentID=@PARAM1 and pd.MinQuantity<=@PARAM2 " & _
        " ORDER by pd.MinQuantity desc"
        Return GlobalMSSqlHelper.LoadDataTable(query, False, priceListID, componentID, Qty)
    End Function

    Public Shared Function GetPriceLists() As DataTable
        ' Status 0 and an empty type mean no filtering.
        Return GetPriceLists(0, String.Empty)
    End Function

    Public Shared Function GetPriceLists(status As Integer) As DataTable
        Return GetPriceLists(status, String.Empty)
    End Function
    Public Shared Function GetPriceLists(type As String) As DataTable
        Return GetPriceLists(0, type)
    End Function

    ''' <summary>
    ''' The WHERE clause is built up from the filters that are set. Each placeholder is numbered
    ''' from paramsList.Count, so its number matches the value's position in the parameter array.
    ''' </summary>
    Public Shared Function GetPriceLists(status As Integer, type As String) As DataTable
        Dim select_from As String = ""
        Dim where As String = ""
        Dim _and As String = ""
        Dim paramsList As New List(Of Object)
        If status > 0 Then
            where = where + _and + "pl.Status=@PARAM" & paramsList.Count
            paramsList.Add(status)
            _and = " and "
        End If
        If Not String.IsNullOrEmpty(type) Then
            where = where + _and + "pl.Type=@PARAM" & paramsList.Count
        End If
        If where <> "" Then
            where = " WHERE " & where
            paramsList.Add(type)
            _and = " and "
        End If
        Dim orderBy As String = "Type, Name, Status, Date desc"
        ' Name2 adds the partner ID in brackets when one is set. Example: Name "Retail" with
        ' PartnersID 15 gives "Retail (15)".
        select_from = "SELECT Name + 
(case when isnull(PartnersID,0)=0 then '' else ' (' + convert(varchar, PartnersID) + ')' end) +
(case when ISNULL(Type, 'S')='P' then '' ELSE '' end) as Name2, *  FROM PriceListHeader pl " & where & " Order By " & orderBy
        Return GlobalMSSqlHelper.LoadDataTable(select_from, True, paramsList.ToArray())
    End Function

    ''' <summary>
    ''' A status above 0 filters by status. The newest headers come first.
    ''' </summary>
    Public Shared Function GetComponentBarcodeHeaders(Optional status As Integer = 0) As DataTable
        Dim select_from As String = ""
        Dim where As String = ""
        Dim _and As String = ""
        Dim paramsList As New List(Of Object)
        If status > 0 Then
            where = where + _and + "pl.Status=@PARAM" & paramsList.Count
            paramsList.Add(status)
            _and = " and "
        End If
        If where <> "" Then where = " WHERE " & where
        select_from = "SELECT * FROM ComponentBarcodeHeader pl " & where & " Order By Date Desc"
        Return GlobalMSSqlHelper.LoadDataTable(select_from, True, paramsList.ToArray())
    End Function

    ''' <summary>
    ''' Loads a single price-list header by ID. A missing ID gives an empty table.
    ''' </summary>
    Public Shared Function GetPriceList(priceListID As Integer) As DataTable
        Dim query As String = "SELECT * FROM PriceListHeader WHERE ID=@PARAM0"
        Return GlobalMSSqlHelper.LoadDataTable(query, True, priceListID)
    End Function

    ''' <summary>
    ''' Loads a single barcode header by ID, in the same way as GetPriceList.
    ''' </summary>
    Public Shared Function GetComponentBarcodeHeader(componentBarcodeHeaderID As Integer) As DataTable
        Dim query As String = "SELECT * FROM ComponentBarcodeHeader WHERE ID=@PARAM0"
        Return GlobalMSSqlHelper.LoadDataTable(query, True, componentBarcodeHeaderID)
    End Function

#End Region
End Class
