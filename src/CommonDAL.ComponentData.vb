' Reads component, attribute, value-set, formula, department, employee and warning data through
' the shared GlobalMSSqlHelper. Placeholders @PARAM0, @PARAM1 and so on are bound in order to the
' extra arguments after the SQL text. Most methods build one SQL string and either return a new
' DataTable or fill one the caller passes in, with a boolean telling the helper whether to load
' schema. A few methods build on others: GetComponentAttributeValueWC scans
' GetCompAttributesWithAdditional, which appends rows from GetComponentAdditionalAttributes, and
' AddOrUpdateFormula loads through GetFormula with schema before writing back with the helper's
' Update. Option Compare Text makes the string comparisons with = and <> below case-insensitive.
Option Compare Text
Imports RKbaseCommon
Imports RKbaseCommon.MSSqlHelper
Partial Public Class CommonDAL
    ''' <summary>
    ''' A null ParentID marks a top-level department, so only those rows are returned, loaded
    ''' without schema.
    ''' </summary>
    Public Shared Function GetMainDepartments() As DataTable
        'read to combobox with all main departments
        Dim sqlMainDep As String = "SELECT * FROM Departments WHERE ParentID is null"
        Return GlobalMSSqlHelper.LoadDataTable(sqlMainDep, False)
    End Function
    Public Shared Function GetMainDepartment(ByVal DepartmentID As Integer) As Integer
        Return CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar("select exact.GetMainDepatment(@PARAM0)", DepartmentID))
    End Function
    Public Shared Function GetUserDepartment(ByVal employeeNo As Integer) As Integer

        ' If a position links to several departments, ExecuteScalar yields only the first row's
        ' DepartmentID, and no ORDER BY fixes which row that is.
        Dim sqlDepartments As String = "SELECT p2d.DepartmentID FROM EmployeeMaster em JOIN PositionToDepartments p2d ON em.PositionID = p2d.PositionID WHERE em.EmployeeNo=@PARAM0 "

        Dim depID As Integer = CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar(sqlDepartments, employeeNo))
        Return depID
    End Function
    Public Shared Function GetCurrentUserDepartment() As Integer
        ' The current user's EmployeeID is converted with CInt and used as the employee number, so
        ' the two must share one numbering.
        Return GetUserDepartment(CInt(CommonRes.CurrentUser.EmployeeID))
    End Function
    Public Shared Function GetUserMainDepartment(ByVal employeeNo As Integer) As Integer


        Dim MainDepartmentID As Integer
        Dim sqlMainDepartment As String
        ' Resolution of the main department is left to the database function;
        ' GetDepartmentEmployees uses the same function when sub-departments are included.
        sqlMainDepartment = "SELECT exact.fGetEmployeeMainDepartment(@PARAM0)"
        MainDepartmentID = CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar(sqlMainDepartment, employeeNo))
        Return MainDepartmentID
    End Function
    ''' <summary>
    ''' Διαβάζει τις παραμέτρους ενός Component
    ''' </summary>
    Public Shared Function GetComponent(ByVal componentID As String, Optional fillSchema As Boolean = False) As DataTable
        ' GetComponentData and the ByRef GetComponent overload send this same query; only the
        ' schema handling differs between them.
        Dim sqlComp As String = "SELECT * FROM Component WHERE ID=@PARAM0"

        Return GlobalMSSqlHelper.LoadDataTable(sqlComp, fillSchema, componentID)
    End Function
    Public Shared Function GetComponentsInFolder(ByVal folderID As Integer, Optional ByVal AllVersions As Boolean = False,
                                                 Optional ByVal Archived As Boolean = True, Optional ByVal Incomplete As Boolean = True, Optional ByVal recursive As Boolean = False) As DataTable
        Dim sqlComp As String
        Dim maxLevelToShowAll As Integer = CommonRes.SettingInt("ComponentBrowser_ShowAllComponentsAfterFolderLevel", -1)
        If recursive Then
            ' Recursive mode keeps every component that fContainedInFolder places under the
            ' folder. OUTER APPLY adds the fFolderLevels columns for each row's own folder, and
            ' both uses of @PARAM0 receive the same folderID.
            sqlComp = "SELECT c.*, f.* FROM Component c 
                    OUTER APPLY exact.fFolderLevels(@PARAM0, c.FolderID) f
                    WHERE exact.fContainedInFolder(@PARAM0, c.ID, 'Comp')=1"
        Else
            ' Non-recursive mode keeps only components whose FolderID is the folder itself.
            sqlComp = "SELECT * FROM Component WHERE FolderID=@PARAM0"
        End If

        ' Each filter is appended with " AND ", which works because both base queries already end
        ' in a WHERE clause. With the defaults, only the version check is added, so
        ' GetComponentsInFolder(5) ends in "WHERE FolderID=@PARAM0 AND
        ' exact.fCheckComponentVersion([ID])=1".
        If AllVersions = False Then
            sqlComp &= " AND exact.fCheckComponentVersion([ID])=1"
        End If

        If Incomplete = False Then
            sqlComp &= " AND exact.fIsComplete([ID])=1"
        End If

        If Archived = False Then
            ' IsNull turns a missing Status into 0, so rows without a status stay in the result
            ' and only rows whose Status is 2 are dropped.
            sqlComp &= " AND IsNull([Status], 0)<>2"
        End If

        Dim dt As DataTable = GlobalMSSqlHelper.LoadDataTable(sqlComp, True, folderID)

        ' CodeAndName is computed here in the client and is not a Component column; it is added
        ' after loading so the loop below can fill it for every row.
        dt.Columns.Add("CodeAndName", GetType(String))

        For Each row As DataRow In dt.Rows

            ' The Contains check covers a result without a Code column. For example, Code "A1" and
            ' Name "Bolt" give "A1", a line break, then "Bolt", while an empty Code gives just
            ' "Bolt".
            If dt.Columns.Contains("Code") AndAlso Not String.IsNullOrEmpty(CommonRes.GetStr(row("Code"))) Then
                row("CodeAndName") = CommonRes.GetStr(row("Code")) & Environment.NewLine & CommonRes.GetStr(row("Name"))
            Else
                row("CodeAndName") = CommonRes.GetStr(row("Name"))
            End If

        Next
        Return dt
    End Function

    Public Shared Function GetComponentsInVirtualFolder(ByVal folderID As Integer, ByVal filter As String, Optional ByVal AllVersions As Boolean = False) As DataTable

        Dim sqlComp As String
        If Not AllVersions Then
            ' The filter text is placed verbatim between the alias c and the WHERE clause, so it
            ' must be SQL that fits there, such as JOIN clauses on alias c. An empty filter leaves
            ' the plain folder query.
            sqlComp = "SELECT * FROM Component c " & filter & "  WHERE c.FolderID=@PARAM0 AND exact.fCheckComponentVersion(c.[ID])=1"
        Else
            sqlComp = "SELECT * FROM Component c " & filter & "  WHERE c.FolderID=@PARAM0"
        End If
        Return GlobalMSSqlHelper.LoadDataTable(sqlComp, True, folderID)
    End Function

    ''' <summary>
    ''' Returns the number of matching components, not a flag. It uses the same filter placement as
    ''' GetComponentsInVirtualFolder but never applies the version check.
    ''' </summary>
    Public Shared Function HasComponentsInVirtualFolder(ByVal folderID As Integer, ByVal filter As String) As Integer
        Dim sqlComp As String
        sqlComp = "SELECT Count(c.ID) FROM Component c " & filter & "  WHERE c.FolderID=@PARAM0"

        Return CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar(sqlComp, folderID))
    End Function

    Public Shared Function GetFolderAttributes(ByVal folderID As Integer, ByVal folderID2 As Integer) As DataSet
        Dim ds As New DataSet
        Dim sqlCmd As String
        ' The procedure gets the two IDs as its named parameters @ID and @ID2, and each result set
        ' it returns becomes one table of the DataSet.
        sqlCmd = "exec exact.ComponentFolderAttr @ID=@PARAM0, @ID2=@PARAM1"
        GlobalMSSqlHelper.FillDataSet(ds, sqlCmd, False, folderID, folderID2)
        ' The loop runs from the last table down, so RemoveAt never shifts a table that is still
        ' to be checked.
        For i As Integer = ds.Tables.Count - 1 To 1 Step -1
            If ds.Tables(i).Rows.Count = 0 Then
                ds.Tables.RemoveAt(i)
            End If
        Next
        Return ds
    End Function

    Public Shared Function GetParentFolderID(ByVal folderID As Integer) As Integer
        Dim sql As String = "SELECT ParentID FROM ComponentFolder WHERE ID=@PARAM0"

        ' The result is converted through CommonRes.GetInt before it is returned.
        Return CommonRes.GetInt(GlobalMSSqlHelper.ExecuteScalar(sql, folderID))
    End Function

    ''' <summary>
    ''' When dt is Nothing, a new table is created and filled with schema, and ByRef hands that
    ''' table back to the caller. A table the caller already holds is filled without schema, so its
    ''' existing columns are kept.
    ''' </summary>
    Public Shared Sub GetComponent(ByRef dt As DataTable, ByVal componentID As String)
        Dim fillSchema As Boolean = False
        If dt Is Nothing Then
            fillSchema = True
            dt = New DataTable
        End If


        Dim sqlComp As String = "SELECT * FROM Component WHERE ID=@PARAM0"
        GlobalMSSqlHelper.FillDataTable(dt, sqlComp, fillSchema, componentID)
    End Sub
    ''' <summary>
    ''' Διαβάζει τις παρμέτρους ενός component σαν DataTable
    ''' </summary>
    Public Shared Function GetCompAttributes(ByVal compID As String, Optional ByVal fillSchema As Boolean = False) As DataTable
        Dim sqlComp As String = "EXEC ComponentAttributes @PARAM0"

        Dim dt As DataTable

        dt = GlobalMSSqlHelper.LoadDataTable(sqlComp, fillSchema, compID)
        ' The table name is fixed here. Marking DoNotClone as Hidden keeps that column out of the
        ' XML written for the table while leaving it readable in code.
        dt.TableName = "ComponentAttr"
        If dt.Columns.Contains("DoNotClone") Then dt.Columns.Item("DoNotClone").ColumnMapping = MappingType.Hidden
        Return dt
    End Function
    Public Shared Function GetCompAlternatives(ByVal compID As String) As DataTable
        Dim sqlComp As String = "SELECT * FROM ComponentAlternatives WHERE MasterComponentID=@PARAM0"

        Return GlobalMSSqlHelper.LoadDataTable(sqlComp, True, compID)
    End Function
    Public Shared Function GetCompPartners(ByVal compID As String) As DataTable
        Dim sqlComp As String = "SELECT * FROM EntityToSupplier WHERE EntityID=@PARAM0"

        Return GlobalMSSqlHelper.LoadDataTable(sqlComp, True, compID)
    End Function
    ''' <summary>
    ''' Διαβάζει τις παρμέτρους ενός component σαν DataTable
    ''' </summary>
    Public Shared Function GetCompAttributesWithAdditional(ByVal compID As String, Optional ByVal fillSchema As Boolean = False) As DataTable
        ' Runs the same procedure as GetCompAttributes but skips its TableName and DoNotClone
        ' handling, and then appends inherited rows to the result.
        Dim sqlComp As String = "EXEC ComponentAttributes @PARAM0"

        Dim dt As DataTable

        dt = GlobalMSSqlHelper.LoadDataTable(sqlComp, fillSchema, compID)


        ' These are attribute values found in the component's tree for attributes the component
        ' does not hold itself.
        Dim dtAdditional As DataTable = GetComponentAdditionalAttributes(compID)

        ' Appended rows get IDs -1, -2, -3 and so on, so they stay distinct from each other and
        ' from stored rows with non-negative IDs. Only AttrID, Value, ID and AttrValueSetID are
        ' set, so dt must already have those columns from the procedure.
        Dim newID As Integer = -1

        For Each r As DataRow In dtAdditional.Rows

            Dim newRow As DataRow = dt.NewRow
            newRow("AttrID") = r("AttrID")
            newRow("Value") = r("Value")
            newRow("ID") = newID
            newRow("AttrValueSetID") = 0
            dt.Rows.Add(newRow)
            newID -= 1
        Next

        Return dt
    End Function

    Public Shared Function GetComponentAdditionalAttributes(ByVal compID As String) As DataTable
        ' ChildAttributes collects the distinct AttrID/Value pairs of the components returned by
        ' fGetCompTreeWithType(@PARAM0, 1), leaving out attributes the component already has. The
        ' join on t keeps only attributes with exactly one non-null value: two children both
        ' holding "10" give one pair and are kept, while "10" and "20" give a count of 2 and are
        ' dropped. OUTER APPLY adds the first matching value-set description, or null when none
        ' matches.
        Dim sqlComp As String = "with ChildAttributes as (select ca.AttrID, ca.Value from exact.fGetCompTreeWithType(@PARAM0, 1) c
join ComponentAttr ca on ca.ComponentID=c.ComponentID
where ca.AttrID not IN (select AttrID from ComponentAttr cap where cap.ComponentID=@PARAM0)
group by ca.AttrID, ca.Value)

select cha.*, a.Name, av.Description, av.DescriptionEng
from ChildAttributes cha
join (select AttrID
       from ChildAttributes
       group by AttrID
       having count(Value) = 1
     ) t on t.AttrID = cha.AttrID
Join Attributes a on cha.AttrID=a.ID
OUTER APPLY (select top 1 v.Description, v.DescriptionEng from AttrValueSetValues v where v.AttrID=cha.AttrID and v.Value=cha.Value) av "

        Dim dt As DataTable

        dt = GlobalMSSqlHelper.LoadDataTable(sqlComp, False, compID)

        For Each r As DataRow In dt.Rows
            Dim tmpAttrID As String = CStr(r("AttrID"))
            Dim tmpValue As String = CommonRes.GetStr(r("Value"))
            GetAttrDescriptions(tmpAttrID, tmpValue, r("Description"), r("DescriptionEng"))
        Next
        Return dt
    End Function

    Public Shared Function GetCompAttributesDetails(ByVal compID As String) As DataTable
        ' The LEFT JOIN keeps attributes whose ValueID matches no value-set entry, leaving their
        ' description columns null.
        Dim sqlComp As String = "SELECT ca.*, v.Description, v.DescriptionEng FROM ComponentAttr ca LEFT JOIN AttrValueSetValues v ON ca.ValueID=v.ID WHERE ComponentID=@PARAM0"

        Return GlobalMSSqlHelper.LoadDataTable(sqlComp, False, compID)
    End Function

    Public Shared Function GetComponentAttributeValue(ByVal CompID As String, ByVal AttrID As String) As Object
        Dim sqlStr As String = "select [Value] from ComponentAttr where ComponentID=@PARAM0 and AttrID=@PARAM1"
        ' The raw ExecuteScalar result is returned unconverted, so the caller must handle a
        ' missing row or a null value itself.
        Return GlobalMSSqlHelper.ExecuteScalar(sqlStr, CompID, AttrID)
    End Function
    Public Shared Function GetComponentAttributeValueWC(ByVal CompID As String, ByVal AttrID As String) As Object
        ' DBNull.Value is what comes back when no row matches. The first matching row wins, and
        ' because inherited rows are appended after the component's own, an own value takes
        ' precedence; under Option Compare Text the AttrID match ignores case.
        Dim val As Object = DBNull.Value
        Dim dt As DataTable = GetCompAttributesWithAdditional(CompID)
        For Each r As DataRow In dt.Rows
            If r("AttrID") = AttrID Then
                val = r("Value")
                Exit For
            End If
        Next

        Return val
    End Function
    Public Shared Function GetComponentAttributeDefaultVal(ByVal CompID As String, ByVal AttrID As String) As Object
        Dim sql As String
        ' The value is read from the component's class: attribute rows whose ComponentID equals
        ' the component's ClassID and that are flagged IsDefaultValue=1.
        sql = "select [Value] from ComponentAttr a,Component c where c.[ClassID]=a.[ComponentID] and c.[ID]=@PARAM0 and a.AttrID=@PARAM1 and a.IsDefaultValue=1"
        Return GlobalMSSqlHelper.ExecuteScalar(sql, CompID, AttrID)
    End Function
    'currency
    ''' <summary>
    ''' Διαβάζει Valutes
    ''' </summary>
    Public Shared Function GetCurrency() As DataTable
        Dim sql As String = "SELECT ID, Name FROM Currency"
        Return GlobalMSSqlHelper.LoadDataTable(sql, False)
    End Function
    'formulas
    Public Shared Function GetFormula(ByVal id As Integer, Optional loadSchema As Boolean = False) As DataTable
        ' AddOrUpdateFormula passes loadSchema True here so the returned table can be written
        ' back.
        Dim sql As String = "SELECT * FROM FormulaDef WHERE ID=@PARAM0"
        Return GlobalMSSqlHelper.LoadDataTable(sql, loadSchema, id)
    End Function
    ' child components
    ''' <summary>
    ''' Διαβάζει τα παιδιά ενός component
    ''' </summary>
    ''' <param name="parentID">ID component</param>
    Public Shared Function GetChildComponents(ByVal parentID As String, Optional ByVal fillSchema As Boolean = False) As DataTable
        ' Returns one row per child link, in Serial order. RelID is the ComponentStructure row,
        ' and HasChildren counts the child's own child links, so it is 0 for a leaf.
        Dim sqlRels As String = "SELECT cs.ID as RelID,cs.IsOption as IsOption, cs.Serial as Serial," _
                                & "c.ID as ID,c.Name as Name,c.Description as Description,c.Type as Type," _
                                & "(SELECT count(*) FROM ComponentStructure WHERE ParentID=cs.ChildID) as HasChildren FROM ComponentStructure cs " _
                                & "INNER JOIN Component c ON cs.ChildID=c.ID AND cs.ParentID=@PARAM0 " _
                                & "ORDER BY cs.Serial"

        Return GlobalMSSqlHelper.LoadDataTable(sqlRels, fillSchema, parentID)
    End Function


    ''' <summary>
    ''' Διαβάζει τα παιδιά ενός component
    ''' </summary>
    ''' <param name="parentID">ID component</param>
    Public Shared Function GetChildComponents2(ByVal parentID As String, Optional ByVal fillSchema As Boolean = False) As DataTable

        ' Only links with AddPrice=1 are returned, each with the child ID and the Quantity stored
        ' on the link.
        Dim sqlRels As String = "SELECT c.ID as ID,cs.Quantity FROM ComponentStructure cs " _
                                & "INNER JOIN Component c ON cs.ChildID=c.ID AND cs.ParentID=@PARAM0 WHERE AddPrice=1"

        Return GlobalMSSqlHelper.LoadDataTable(sqlRels, fillSchema, parentID)
    End Function
    ''' <summary>
    ''' Appends the IDs of direct children with Type 0 to dt, then recurses into each child whose
    ''' Type is not 0. A Type 0 component reached through two paths is added twice. No visited set
    ''' is kept, so the structure must not contain cycles.
    ''' </summary>
    Public Shared Sub GetChildComponents(ByVal dt As DataTable, ByVal parentID As String)
        Dim sqlRels As String
        Dim tmp As New DataTable
        sqlRels = "SELECT c.ID as ID FROM ComponentStructure cs " _
                                     & "INNER JOIN Component c ON cs.ChildID=c.ID AND cs.ParentID=@PARAM0 WHERE c.Type=0 "

        GlobalMSSqlHelper.FillDataTable(dt, sqlRels, False, parentID)
        sqlRels = "SELECT c.ID as ID FROM ComponentStructure cs " _
                                     & "INNER JOIN Component c ON cs.ChildID=c.ID AND cs.ParentID=@PARAM0 WHERE c.Type<>0 "
        For Each r As DataRow In GlobalMSSqlHelper.LoadDataTable(sqlRels, False, parentID).Rows
            GetChildComponents(dt, CStr(r("ID")))
        Next

    End Sub

    ''' <summary>
    ''' Fills dt with distinct AttrID/Value pairs of Type 0 components under the groups returned by
    ''' GetChildGroups. When classID is given and at least one such component of that class has an
    ''' attribute, only that class is used. Otherwise, including when classID is empty, all Type 0
    ''' components count.
    ''' </summary>
    Public Shared Sub GetChildComponentAttributes(ByVal dt As DataTable, ByVal parentID As String, Optional ByVal classID As String = "")
        Dim sqlRels As String
        Dim isoknic As Boolean = False
        Dim sqlAttrs, sqlConfirm As String
        sqlAttrs = "select DISTINCT ca.AttrID, ca.Value from Component c " _
            & "join ComponentStructure cs on cs.ChildID=c.ID " _
            & "join ComponentAttr ca on c.ID=ca.ComponentID " _
            & "where cs.ParentID in (select * from exact.GetChildGroups(@PARAM0)) and c.Type=0 and c.ClassID=@PARAM1"

        sqlConfirm = "select TOP 1 ca.AttrID, ca.Value from Component c " _
            & "join ComponentStructure cs on cs.ChildID=c.ID " _
            & "join ComponentAttr ca on c.ID=ca.ComponentID " _
            & "where cs.ParentID in (select * from exact.GetChildGroups(@PARAM0)) and c.Type=0 and c.ClassID=@PARAM1"
        If classID <> "" Then
            ' ExecuteScalar returns the AttrID of the TOP 1 row. A non-empty text result switches
            ' the fill to the class-restricted query.
            isoknic = CommonRes.GetStr(GlobalMSSqlHelper.ExecuteScalar(sqlConfirm, parentID, classID)) <> ""
        End If
        sqlRels = "select DISTINCT ca.AttrID, ca.Value from Component c " _
            & "join ComponentStructure cs on cs.ChildID=c.ID " _
            & "join ComponentAttr ca on c.ID=ca.ComponentID " _
            & "where cs.ParentID in (select * from exact.GetChildGroups(@PARAM0)) and c.Type=0"

        If isoknic Then
            GlobalMSSqlHelper.FillDataTable(dt, sqlAttrs, False, parentID, classID)

        Else
            GlobalMSSqlHelper.FillDataTable(dt, sqlRels, False, parentID)


        End If

    End Sub

    Public Shared Function GetAllClassAttributes(ByVal classID As String) As DataTable
        Dim sqlAttrs As String
        ' NOEXPAND makes SQL Server read the indexed view through its own index instead of
        ' expanding the view's definition.
        sqlAttrs = "select * from vAllClassAttr with (noexpand) where classid=@PARAM0"
        Return GlobalMSSqlHelper.LoadDataTable(sqlAttrs, False, classID)
    End Function

    Public Shared Function GetComponentData(ByVal id As String, Optional ByVal fillSchema As Boolean = False) As DataTable
        Dim sqlComp As String = "SELECT * FROM Component WHERE ID=@PARAM0 "

        Return GlobalMSSqlHelper.LoadDataTable(sqlComp, fillSchema, id)
    End Function
    Public Shared Function GetComponentDataFromCache(ByVal id As String, cacheTimeout As Integer) As DataTable
        Dim sqlComp As String = "SELECT * FROM Component WHERE ID=@PARAM0 "

        ' Same query as GetComponentData, but served through the helper's cache using the given
        ' timeout.
        Return GlobalMSSqlHelper.LoadDataTableFromCache(sqlComp, cacheTimeout, id)
    End Function

    Public Shared Sub GetComponentData(ByVal dt As DataTable, ByVal id As String)
        Dim sqlComp As String = "SELECT * FROM Component WHERE ID=@PARAM0 "

        ' Appends to the caller's table without loading schema, keeping its existing columns.
        GlobalMSSqlHelper.FillDataTable(dt, sqlComp, False, id)
    End Sub
    Public Shared Function GetComponentData(ids As List(Of String), Optional ByVal fillSchema As Boolean = False) As DataTable
        Dim sqlComp As String

        Dim paramNames As New List(Of String)
        For i As Integer = 0 To ids.Count - 1
            paramNames.Add("@PARAM" & i)
        Next

        Dim sqlIDs As String = String.Join(",", paramNames)

        If sqlIDs = "" Then sqlIDs = "''"

        sqlComp = "SELECT * FROM Component WHERE ID IN (" & sqlIDs & ")"

        Return GlobalMSSqlHelper.LoadDataTable(sqlComp, fillSchema, ids.Cast(Of Object)().ToArray())
    End Function


    Public Shared Function GetDirectParentComponentData(ByVal componentID As String) As DataTable
        ' Returns every component that lists componentID as a direct child, one row per structure
        ' link.
        Dim str As String = "SELECT c.* FROM ComponentStructure cs
JOIN Component c on c.ID=cs.ParentID
WHERE cs.ChildID=@PARAM0"

        Return GlobalMSSqlHelper.LoadDataTable(str, False, componentID)
    End Function
    '''''''''''''''''''''''''''''''''''
    '
    '	ATTRIBUTE SET VALUES
    '
    '''''''''''''''''''''''''''''''''''
    Public Shared Function GetAttributeSetValues() As DataTable
        Dim sql As String = "SELECT * FROM AttrValueSetValues"
        Return GlobalMSSqlHelper.LoadDataTable(sql, True)
    End Function

    Public Shared Function GetAttributeSetValues(ByVal attrSetID As Integer) As DataTable
        Dim sql As String = "SELECT * FROM AttrValueSetValues WHERE AttrValueSetID=@PARAM0"
        Return GlobalMSSqlHelper.LoadDataTable(sql, True, attrSetID)
    End Function
    Public Shared Function GetAttributeSetValue(ByVal id As Integer) As DataTable
        Dim sql As String = "SELECT * FROM AttrValueSetValues WHERE ID=@PARAM0"
        Return GlobalMSSqlHelper.LoadDataTable(sql, False, id)
    End Function

    Public Shared Sub GetAttributeSetValues(ByVal dt As DataTable, ByVal attrSetID As Integer)
        Dim sql As String = "SELECT * FROM AttrValueSetValues WHERE AttrValueSetID=@PARAM0"
        ' Schema is loaded even into a table the caller supplies.
        GlobalMSSqlHelper.FillDataTable(dt, sql, True, attrSetID)
    End Sub

    Public Shared Function GetAttributeSetValues(ByVal attrSetID As Integer, ByVal value As String) As DataTable
        Dim sql As String = "SELECT * FROM AttrValueSetValues WHERE AttrValueSetID=@PARAM0 and Value=@PARAM1"
        Return GlobalMSSqlHelper.LoadDataTable(sql, True, attrSetID, value)
    End Function

    Public Shared Function GetAttributeValues(ByVal attrSetID As String, ByVal value As String) As DataTable
        ' The argument named attrSetID is matched against the AttrID column, not AttrValueSetID.
        Dim sql As String = "SELECT * FROM AttrValueSetValues WHERE AttrID=@PARAM0 and Value=@PARAM1"
        Return GlobalMSSqlHelper.LoadDataTable(sql, True, attrSetID, value)
    End Function
    '''''''''''''''''''''''''''''''''''
    '
    '	ATTRIBUTE SETS
    '
    '''''''''''''''''''''''''''''''''''
    Public Shared Function GetAttributeSets() As DataTable
        Dim sql As String = "SELECT * FROM AttrValueSets"
        Return GlobalMSSqlHelper.LoadDataTable(sql, True)
    End Function

    Public Shared Function GetAttributeSets(ByVal attrID As String) As DataTable
        Dim sql As String = "SELECT * FROM AttrValueSets WHERE AttrID=@PARAM0"
        Return GlobalMSSqlHelper.LoadDataTable(sql, True, attrID)
    End Function
    Public Shared Function GetAttributeSet(ByVal id As String) As DataTable
        Dim sql As String = "SELECT * FROM AttrValueSets WHERE ID=@PARAM0"
        Return GlobalMSSqlHelper.LoadDataTable(sql, False, id)
    End Function

    '''''''''''''''''''''''''''''''''''
    '
    '	ATTRIBUTEs
    '
    '''''''''''''''''''''''''''''''''''
    Public Shared Function GetAttribute(ByVal id As String) As DataTable
        Dim sql As String = "SELECT * FROM Attributes WHERE ID=@PARAM0"
        Return GlobalMSSqlHelper.LoadDataTable(sql, False, id)
    End Function
    Public Shared Function IsCompatibilityAttribute(ByVal attrID As String) As Boolean
        Return CommonRes.GetBool(GlobalMSSqlHelper.ExecuteScalar("select IsCompatibility from Attributes where ID=@PARAM0", attrID))

    End Function
    ''' <summary>
    ''' Επιστρέφει τα warnings του employee empID
    ''' </summary>
    ''' <param name="dt">Table</param>
    ''' <param name="empID">id του Employee</param>
    Public Shared Sub GetWarnings(ByVal dt As DataTable, ByVal fillSchema As Boolean, ByVal empID As Integer)
        ' The LEFT JOIN keeps warnings whose SenderID matches no employee, leaving EmployeeName
        ' null.
        Dim sql As String = "SELECT w.*, e.EmployeeName FROM Warnings w LEFT JOIN EmployeeMaster e on e.EmployeeNo=w.SenderID "
        Dim sqlWhere As String = "WHERE IsNull(w.Deleted,0)=0"

        ' An empID of 0 or less adds no filter, so all warnings not marked deleted are returned
        ' newest first. A null Deleted counts as not deleted.
        If empID > 0 Then sqlWhere &= " AND EmplID=@PARAM0"

        sql &= sqlWhere
        sql &= " order by Date Desc"
        GlobalMSSqlHelper.FillDataTable(dt, sql, fillSchema, empID)
    End Sub

    Public Shared Function GetDepartmentEmployees(departmentID As Integer, includeSubDepartments As Boolean) As DataTable
        Dim WhereClause As String

        ' With sub-departments, each employee's main department, as given by
        ' fGetEmployeeMainDepartment, is compared with departmentID. Without them, the position's
        ' department must equal departmentID exactly.
        If includeSubDepartments Then
            WhereClause = " WHERE exact.fGetEmployeeMainDepartment(e.EmployeeNo)=@PARAM0 "
        Else
            WhereClause = " WHERE p2d.DepartmentID = @PARAM0 "
        End If

        Dim strSQL As String = "SELECT [EmployeeNo] FROM EMployeeMaster e " &
                               "JOIN PositionToDepartments p2d on p2d.PositionID=e.PositionID " & WhereClause

        Return GlobalMSSqlHelper.LoadDataTable(strSQL, False, departmentID)
    End Function
    Public Shared Function GetEmployeesInRole(ByVal roleName As String) As List(Of Integer)
        ' Duplicate employee numbers are skipped, and the list keeps the order in which they first
        ' appear.
        Dim sql As String = "SELECT EmployeeNo FROM EmployeeMaster WHERE exact.IsInRole(EmployeeNo, @PARAM0, 0)=1"

        Dim dt As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, roleName)
        Dim plist As New List(Of Integer)

        For Each row As DataRow In dt.Rows
            If Not plist.Contains(CommonRes.GetInt(row("EmployeeNo"))) Then
                plist.Add(CommonRes.GetInt(row("EmployeeNo")))
            End If
        Next

        Return plist
    End Function

    Public Shared Function GetEmployeesInRoleFiltered(ByVal roleName As String, ByVal attributes As JournalDetailAttributeCollection) As List(Of Integer)
        ' @PARAM0 serves both as the role code and as the IsInRole argument. Only employees with
        ' an EmployeeRoleToEmployee link for that role appear, each with the Attributes XML of
        ' that link.
        Dim sql As String = "SELECT em.EmployeeNo, e2r.Attributes FROM EmployeeMaster em
JOIN EmployeeRole er on er.Code=@PARAM0
JOIN EmployeeRoleToEmployee e2r on e2r.EmployeeNo=em.EmployeeNo AND e2r.EmployeeRoleID=er.ID
WHERE exact.IsInRole(em.EmployeeNo, @PARAM0, 0)=1"
        Dim dt As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, roleName)
        Dim plist As New List(Of Integer)
        Dim isOK As Boolean = True
        For Each row As DataRow In dt.Rows
            isOK = True
            ' A null or empty filter accepts every row. Otherwise each requested attribute needs
            ' an entry with the same ID and Value in the row's XML, so the filter {A=1, B=2}
            ' rejects a row holding only {A=1}.
            If attributes IsNot Nothing AndAlso attributes.Count > 0 Then
                Dim itemAttributes As JournalDetailAttributeCollection
                itemAttributes = JournalDetailAttributeCollection.FromXML(CommonRes.GetStr(row("Attributes")))

                For Each att As JournalDetailAttribute In attributes
                    If itemAttributes.Where(Function(ia) ia.ID = att.ID AndAlso ia.Value = att.Value).Count = 0 Then
                        isOK = False
                    End If
                Next
            End If


            ' Several role links for one employee still add that employee once.
            If isOK AndAlso Not plist.Contains(CommonRes.GetInt(row("EmployeeNo"))) Then
                plist.Add(CommonRes.GetInt(row("EmployeeNo")))
            End If
        Next

        Return plist
    End Function
    Public Shared Function GetClassAttrDetails(ByVal id As String) As DataTable
        Dim sql As String = ""
        ' Value_Formula carries the formula text, and the LEFT JOIN leaves it null for attributes
        ' without a formula.
        sql = "SELECT ca.*, f.Text as Value_Formula FROM ComponentAttr ca " _
            & " LEFT JOIN FormulaDef f on f.ID=ca.Value_FormulaID " _
            & " WHERE ComponentID=@PARAM0 "
        Return GlobalMSSqlHelper.LoadDataTable(sql, False, id)
    End Function
    Public Shared Function GetFormulas(ByVal folderID As Integer) As DataTable
        ' The Folder column is computed per row by the database function, and rows are ordered by
        ' formula name.
        Dim sql As String = "SELECT *, exact.FormulaFolderFullName(FolderID) as Folder FROM FormulaDef WHERE FolderID=@PARAM0 Order by FormulaDef.Name"
        Return GlobalMSSqlHelper.LoadDataTable(sql, False, folderID)
    End Function
    Public Shared Function GetFoundFormulas(ByVal name As String, desc As String, text As String, Optional ByVal top As Integer = 100) As DataTable
        Dim whereClause As String = ""
        Dim sqlCmd As String
        Dim whereAnd As String = ""
        Dim params As New ArrayList(3)

        ' Each search text becomes a "%text%" LIKE pattern. Its placeholder number is taken from
        ' params.Count before the Add, so numbering follows the order of the filters used. For
        ' example, name "", desc "pump" and text "x" give "f.Description like @PARAM0 and f.Text
        ' like @PARAM1". With all three empty, there is no WHERE clause and the first top formulas
        ' are returned.
        sqlCmd = "SELECT TOP " & top & " f.*, exact.[FormulaFolderFullName](f.FolderID) as Folder FROM FormulaDef f "

        If name <> "" Then
            whereClause &= whereAnd & "f.Name like @PARAM" & params.Count
            params.Add("%" & name & "%")
            whereAnd = " and "
        End If

        If desc <> "" Then
            whereClause &= whereAnd & "f.Description like @PARAM" & params.Count
            params.Add("%" & desc & "%")
            whereAnd = " and "
        End If

        If text <> "" Then
            whereClause &= whereAnd & "f.Text like @PARAM" & params.Count
            params.Add("%" & text & "%")
            whereAnd = " and "
        End If

        If whereClause <> "" Then sqlCmd &= " where " & whereClause

        Return GlobalMSSqlHelper.LoadDataTable(sqlCmd, False, params.ToArray)

    End Function
    Public Shared Function AddOrUpdateFormula(ByVal id As Integer, ByVal folderID As Integer, ByVal name As String, ByVal exp As String, ByVal descr As String) As Integer
        Dim dt As DataTable, row As DataRow
        ' Loading with schema lets the helper's Update write the table back. An id with no stored
        ' row, such as 0, produces a new row instead.
        dt = GetFormula(id, True)
        If dt.Rows.Count > 0 Then
            row = dt.Rows(0)
        Else
            row = dt.NewRow
        End If
        row("Name") = name
        row("Text") = exp
        row("Description") = descr
        ' A folderID of 0 or less stores a null FolderID.
        If folderID > 0 Then
            row("FolderID") = folderID
        Else
            row("FolderID") = DBNull.Value
        End If
        ' Only a new row is still Detached, so an existing row is never added twice.
        If row.RowState = DataRowState.Detached Then dt.Rows.Add(row)
        GlobalMSSqlHelper.Update(dt)

        ' The ID is read after Update, so for a new row the returned value depends on Update
        ' writing the generated key back into the row.
        Return CInt(row("ID"))
    End Function

End Class
