' Shared data-access helpers for a partial class. They generate the next ID for some component
' kinds, build SQL IN lists, walk folder hierarchies to find inherited settings, and check for or
' load documents, components and folders. They also build small in-memory code/name tables for
' list controls. Database calls go through the shared MSSqlHelper.GlobalMSSqlHelper, and each call
' passes its trailing arguments in the same order as the @PARAMn placeholders in its SQL. Option
' Compare Text makes the string comparisons and Select Case tests in this file case-insensitive,
' so "w" matches "W" and "matl" matches "Matl".
Option Compare Text

Imports RKbaseCommon
Imports System.Data.SqlClient
Imports RKbaseCommon.CommonRes
Imports System.Text

Partial Public Class CommonDAL

    ''' <summary>
    ''' Returns the next free ID for Pack, Group or PriceGroup by taking the largest numeric suffix
    ''' among Component IDs with that prefix and adding one. For example, if the highest Group ID is
    ''' G17, the result is "G18". Any other node type returns "" without touching the database. The
    ''' suffix is not zero-padded, because every supported case replaces the pattern with a plain
    ''' "{0}" form.
    ''' </summary>
    Public Shared Function GetMaxID(ByVal type As NodeType) As String
        Dim res, strSql, prefix As String
        Dim pattern As Object = "{0:00000}"
        Try
            Select Case type
                Case CommonDAL.NodeType.Pack
                    prefix = "P"
                    pattern = "P{0}"
                Case CommonDAL.NodeType.Group
                    prefix = "G"
                    pattern = "G{0}"
                Case CommonDAL.NodeType.PriceGroup
                    prefix = "PG."
                    pattern = "PG.{0}"
                Case Else
                    Return ""
            End Select

            ' LIKE @PARAM0 + '%' selects the IDs that start with the prefix, and RIGHT(...)
            ' removes the prefix's length so only the suffix is parsed.
            strSql = "SELECT MAX(exact.ParseFloat(RIGHT(c.ID, LEN(c.ID)-LEN(@PARAM0)))) FROM Component c WHERE c.ID LIKE @PARAM0 + '%'"
            Dim maxObj As Object = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(strSql, prefix)
            ' When no ID matches, MAX returns NULL, so counting starts at 0 and the first ID
            ' becomes P1, G1 or PG.1.
            Dim maxVal As Integer = If(maxObj Is Nothing OrElse IsDBNull(maxObj), 0, CInt(maxObj))
            res = String.Format(CStr(pattern), maxVal + 1)
        Catch ex As Exception
            ' Any exception also yields "", so callers cannot tell a failed query from an
            ' unsupported node type.
            res = ""
        End Try

        Return res
    End Function

    ''' <summary>
    ''' True when at least one OperationDefToRawMaterial row uses this material code.
    ''' </summary>
    Public Shared Function IsRawMaterial(ByVal MaterialCode As String) As Boolean
        Return MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select count(*) from OperationDefToRawMaterial where MaterialCode=@PARAM0", MaterialCode) > 0
    End Function

    ''' <summary>
    ''' Collects the column's values as T from the table's rows and hands them to the list overload.
    ''' Deleted rows are skipped because reading their current value throws in ADO.NET. Null cells
    ''' are skipped, so they never appear in the IN list.
    ''' </summary>
    Public Shared Function InClauseList(Of T)(ByVal dataTable As DataTable, ByVal columnName As String) As String
        Dim resList = New List(Of T)()

        For Each row As DataRow In dataTable.Rows
            ' CType requires the column's values to convert to T; a mismatch throws here.
            If Not (row.RowState = DataRowState.Deleted OrElse row.IsNull(columnName)) Then resList.Add(CType(row(columnName), T))
        Next

        Return CommonDAL.InClauseList(resList)
    End Function

    ''' <summary>
    ''' Builds text such as IN ('A', 'O''B') for strings or IN (1, 2) for other types. Single quotes
    ''' inside values are doubled so they stay inside the literal.
    ''' </summary>
    Public Shared Function InClauseList(Of T)(ByVal list As List(Of T)) As String
        Dim inList = String.Empty
        Dim delimiterCondition = String.Empty
        Dim enclosedSymbol = String.Empty

        ' Only T exactly equal to String gets quotes; every other type is written bare through
        ' ToString.
        If GetType(T) Is GetType(String) Then enclosedSymbol = "'"

        If list.Count = 0 Then
            ' An empty list gives IN (''), which keeps the statement syntactically valid where IN
            ' () would not be.
            inList = "''"
        Else
            For Each item As T In list
                inList &= delimiterCondition & enclosedSymbol & item.ToString().Replace("'", "''") & enclosedSymbol
                ' The separator is set after the first item, so the first value has no leading
                ' comma.
                delimiterCondition = ", "
            Next
        End If

        Return String.Format("IN ({0})", inList)
    End Function

    ''' <summary>
    ''' Builds the same IN text as the generic overload, straight from a DataTable column. Quoting
    ''' is decided by the column's DataType rather than a type argument. Null cells are not skipped:
    ''' DBNull.ToString gives empty text.
    ''' </summary>
    Public Shared Function InClauseList(ByVal dt As DataTable, ByVal columnName As String) As String
        Dim inList = String.Empty
        Dim delimiterCondition = String.Empty
        Dim enclosedSymbol = String.Empty

        If dt.Columns(columnName).DataType Is GetType(String) Then enclosedSymbol = "'"

        ' An empty table gives IN ('') for the same reason as in the list overload.
        If dt.Rows.Count = 0 Then
            inList = "''"
        Else
            For Each row As DataRow In dt.Rows
                inList &= delimiterCondition & enclosedSymbol & row(columnName).ToString().Replace("'", "''") & enclosedSymbol
                delimiterCondition = ", "
            Next
        End If

        Return String.Format("IN ({0})", inList)
    End Function

    ''' <summary>
    ''' Looks up the folder of an entity, then climbs its parent chain until a folder supplies a
    ''' setting. RestrType "W" returns the first non-zero SentToScrapWrhID found, or 0. RestrType
    ''' "C" returns the Controllable flag as an Integer. Any other RestrType or EntityType returns
    ''' 0, because res and the loop values keep their defaults.
    ''' </summary>
    Public Shared Function ProductConsumeRestr(ByVal EntityType As String, ByVal EntityID As String, ByVal RestrType As String) As Integer
        Dim res As Integer
        Dim EntityFolder As Integer = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fGetProductFolder(@PARAM0,@PARAM1)", EntityID, EntityType))
        Dim OutValue As Integer
        Dim LogValue As Boolean
        Dim objDataRow As DataRow
        If RestrType = "W" Then
            Select Case EntityType
                Case "Matl"
                    ' The nearest folder with a setting wins. For example, folder 7 (warehouse 0,
                    ' parent 3) leads to folder 3 (warehouse 12), so the result is 12. The loop
                    ' ends when the next ParentID reads as 0 or less, or when a warehouse is
                    ' found.
                    Do Until EntityFolder <= 0 Or OutValue <> 0
                        ' The row read on the next lines comes from this lookup, keyed on the
                        ' folder ID just computed.
                        ExternalFunc.afFileLookUp("MaterialFolders", objDataRow, "ParentID,SentToScrapWrhID", "ID", EntityFolder)
                        EntityFolder = GetInt(objDataRow("ParentID"))
                        OutValue = GetInt(objDataRow("SentToScrapWrhID"))
                    Loop
                Case "Comp"
                    Do Until EntityFolder <= 0 Or OutValue <> 0
                        ExternalFunc.afFileLookUp("ComponentFolder", objDataRow, "ParentID,SentToScrapWrhID", "ID", EntityFolder)
                        EntityFolder = GetInt(objDataRow("ParentID"))
                        OutValue = GetInt(objDataRow("SentToScrapWrhID"))
                    Loop
                Case "Inst"
                    Do Until EntityFolder <= 0 Or OutValue <> 0
                        ' Instrument types are keyed on InstrumentTypeID rather than ID.
                        ExternalFunc.afFileLookUp("InstrumentType", objDataRow, "ParentID,SentToScrapWrhID", "InstrumentTypeID", EntityFolder)
                        EntityFolder = GetInt(objDataRow("ParentID"))
                        OutValue = GetInt(objDataRow("SentToScrapWrhID"))
                    Loop
                Case "MIns"
                    Do Until EntityFolder <= 0 Or OutValue <> 0
                        ExternalFunc.afFileLookUp("MeasurementInstrumentType", objDataRow, "ParentID,SentToScrapWrhID", "ID", EntityFolder)
                        EntityFolder = GetInt(objDataRow("ParentID"))
                        OutValue = GetInt(objDataRow("SentToScrapWrhID"))
                    Loop
            End Select
            res = OutValue
        ElseIf RestrType = "C" Then
            Select Case EntityType
                Case "Matl"
                    ' LogValue is Boolean, so the loop stops at the first folder whose
                    ' Controllable is non-zero.
                    Do Until EntityFolder <= 0 Or LogValue <> 0
                        ExternalFunc.afFileLookUp("MaterialFolders", objDataRow, "ParentID,Controllable", "ID", EntityFolder)
                        EntityFolder = GetInt(objDataRow("ParentID"))
                        LogValue = GetInt(objDataRow("Controllable")) <> 0
                    Loop
                Case "Comp"
                    Do Until EntityFolder <= 0 Or LogValue <> 0
                        ExternalFunc.afFileLookUp("ComponentFolder", objDataRow, "ParentID,Controllable", "ID", EntityFolder)
                        EntityFolder = GetInt(objDataRow("ParentID"))
                        LogValue = GetInt(objDataRow("Controllable")) <> 0
                    Loop
                Case "Inst"
                    Do Until EntityFolder <= 0 Or LogValue <> 0
                        ExternalFunc.afFileLookUp("InstrumentType", objDataRow, "ParentID,Controllable", "InstrumentTypeID", EntityFolder)
                        EntityFolder = GetInt(objDataRow("ParentID"))
                        LogValue = GetInt(objDataRow("Controllable")) <> 0
                    Loop
                Case "MIns"
                    Do Until EntityFolder <= 0 Or LogValue <> 0
                        ExternalFunc.afFileLookUp("MeasurementInstrumentType", objDataRow, "ParentID,Controllable", "ID", EntityFolder)
                        EntityFolder = GetInt(objDataRow("ParentID"))
                        LogValue = GetInt(objDataRow("Controllable")) <> 0
                    Loop
            End Select
            ' In VB, CInt(True) is -1, so a controllable result comes back as -1, not 1. A
            ' non-controllable result is 0.
            res = CInt(LogValue)
        End If
        Return res
    End Function

    ''' <summary>
    ''' The chief of the technical department may always grant rights. Anyone else needs the
    ''' EmployeeRights column named by entityType to be true. That name is placed straight into the
    ''' SQL text, so it must be a real column of EmployeeRights.
    ''' </summary>
    Public Shared Function CanGrantRights(ByVal employeeNo As Integer, ByVal entityType As String) As Boolean
        If employeeNo = GetDepartmentChief(MainDepartments.TECHNICAL_DEPT) Then Return True
        Dim strSql As String = "SELECT " & entityType & " FROM EmployeeRights WHERE EmployeeID=@PARAM0"
        Return GetBool(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(strSql, employeeNo))
    End Function

    ''' <summary>
    ''' Fixed lot-strategy choices. ID holds the code that is stored, and Name holds the display
    ''' text.
    ''' </summary>
    Public Shared Function GetMfgLotStrategy() As System.Data.DataTable

        Dim dt As DataTable = New DataTable
        dt.Columns.Add("ID", GetType(String))
        dt.Columns.Add("Name", GetType(String))

        dt.Rows.Add("OrderSafe", "Приоритет на поръчката")
        dt.Rows.Add("MaterialSafe", "Приоритет на материала")

        Return dt

    End Function

    ''' <summary>
    ''' ID is typed Integer, so the enum members are stored as their numeric values.
    ''' </summary>
    Public Shared Function GetSetupCountStrategy() As System.Data.DataTable

        Dim dt As DataTable = New DataTable
        dt.Columns.Add("ID", GetType(Integer))
        dt.Columns.Add("Name", GetType(String))

        dt.Rows.Add(SetupCountStrategyEnum.Normal, "Нормална")
        dt.Rows.Add(SetupCountStrategyEnum.Optimistic, "Оптимистична")
        dt.Rows.Add(SetupCountStrategyEnum.Risky, "Рискова")
        dt.Rows.Add(SetupCountStrategyEnum.Zero, "Нулева")

        Return dt

    End Function

    ''' <summary>
    ''' The first row is blank so a bound list can show "no status". The columns are named ItemVal
    ''' and ItemText, not ID and Name as in the other lists, so bindings must use these names.
    ''' </summary>
    Public Shared Function GetMfgStatus() As System.Data.DataTable
        Dim res As New DataTable
        res.Columns.Add("ItemVal", GetType(String))
        res.Columns.Add("ItemText", GetType(String))

        res.Rows.Add(New Object() {"", ""})
        res.Rows.Add(New Object() {"Active", My.Resources.CustCommon.strActive})
        res.Rows.Add(New Object() {"Ready", My.Resources.CustCommon.strReady})
        res.Rows.Add(New Object() {"Started", My.Resources.CustCommon.strStarted})
        res.Rows.Add(New Object() {"Close", My.Resources.CustCommon.strClosed})
        res.Rows.Add(New Object() {"CloseUsr", My.Resources.CustCommon.strClsUsr})

        Return res
    End Function

    ''' <summary>
    ''' Month numbers 1 to 12 with names in the application's current culture, so the text differs
    ''' between locales while Num stays fixed.
    ''' </summary>
    Public Shared Function GetMonths() As DataTable
        Dim res As New DataTable

        res.Columns.Add("Num", GetType(Integer))
        res.Columns.Add("Name", GetType(String))
        For i As Integer = 1 To 12
            res.Rows.Add(New Object() {i, Windows.Forms.Application.CurrentCulture.DateTimeFormat.GetMonthName(i)})
        Next

        Return res
    End Function

    ''' <summary>
    ''' Turns amounts into fractions of their total. For example, (1, 3) gives 0.25 and 0.75. A zero
    ''' total, whether from no arguments or from values such as (2, -2), gives a single 0 instead of
    ''' one entry per input.
    ''' </summary>
    Public Shared Function GetWeights(ByVal ParamArray amt() As Double) As ArrayList
        Dim res As New ArrayList
        Dim tot As Double
        For Each d As Double In amt
            tot += d
        Next
        If tot <> 0 Then
            For Each d As Double In amt
                res.Add(d / tot)
            Next
        Else
            res.Add(0)
        End If

        Return res
    End Function

    ''' <summary>
    ''' Lists every component node type, with the enum stored as an Integer ID and a localized name
    ''' from CommonResManager.
    ''' </summary>
    Public Shared Function GetComponentTypes() As DataTable
        Dim res As New DataTable
        res.Columns.Add("ID", GetType(Integer))
        res.Columns.Add("Name", GetType(String))

        res.Rows.Add(New Object() {NodeType.Detail, CommonResManager.GetString("strPart")})
        res.Rows.Add(New Object() {NodeType.Node, CommonResManager.GetString("strAssembly")})
        res.Rows.Add(New Object() {NodeType.Group, CommonResManager.GetString("strGroup")})
        res.Rows.Add(New Object() {NodeType.Pack, CommonResManager.GetString("strPackage")})
        res.Rows.Add(New Object() {NodeType.GroupClassRoot, CommonResManager.GetString("strClassParts")})
        res.Rows.Add(New Object() {NodeType.GroupClassFolder, CommonResManager.GetString("strFolderParts")})
        res.Rows.Add(New Object() {NodeType.NodeDef, CommonResManager.GetString("strAsmDef")})
        res.Rows.Add(New Object() {NodeType.DetailDef, CommonResManager.GetString("strPartDef")})
        res.Rows.Add(New Object() {NodeType.PriceGroup, CommonResManager.GetString("strPriceGroup")})
        res.Rows.Add(New Object() {NodeType.Material, CommonResManager.GetString("strMaterial")})
        res.Rows.Add(New Object() {NodeType.Service, CommonResManager.GetString("strService")})
        res.Rows.Add(New Object() {NodeType.Instrument, CommonResManager.GetString("strInstrument")})
        res.Rows.Add(New Object() {NodeType.MeasurementInstrument, CommonResManager.GetString("strMeasurementInstrument")})


        Return res
    End Function

    ''' <summary>
    ''' Filters the same list using the bits of a flags value. The ProductGraph bit adds the nine
    ''' product-structure types, and each other bit adds one type. Combined flags add all the
    ''' matching groups, in the same order as GetComponentTypes. A value with none of these bits set
    ''' returns an empty table that still has both columns.
    ''' </summary>
    Public Shared Function GetComponentTypesFiltered(ByVal entityType As RKbaseCommon.CommonRes.EntityType) As DataTable
        Dim res As New DataTable
        res.Columns.Add("ID", GetType(Integer))
        res.Columns.Add("Name", GetType(String))

        If (entityType And RKbaseCommon.CommonRes.EntityType.ProductGraph) > 0 Then
            res.Rows.Add(New Object() {NodeType.Detail, CommonResManager.GetString("strPart")})
            res.Rows.Add(New Object() {NodeType.Node, CommonResManager.GetString("strAssembly")})
            res.Rows.Add(New Object() {NodeType.Group, CommonResManager.GetString("strGroup")})
            res.Rows.Add(New Object() {NodeType.Pack, CommonResManager.GetString("strPackage")})
            res.Rows.Add(New Object() {NodeType.GroupClassRoot, CommonResManager.GetString("strClassParts")})
            res.Rows.Add(New Object() {NodeType.GroupClassFolder, CommonResManager.GetString("strFolderParts")})
            res.Rows.Add(New Object() {NodeType.NodeDef, CommonResManager.GetString("strAsmDef")})
            res.Rows.Add(New Object() {NodeType.DetailDef, CommonResManager.GetString("strPartDef")})
            res.Rows.Add(New Object() {NodeType.PriceGroup, CommonResManager.GetString("strPriceGroup")})
        End If

        If (entityType And RKbaseCommon.CommonRes.EntityType.Material) > 0 Then res.Rows.Add(New Object() {NodeType.Material, CommonResManager.GetString("strMaterial")})
        If (entityType And RKbaseCommon.CommonRes.EntityType.Service) > 0 Then res.Rows.Add(New Object() {NodeType.Service, CommonResManager.GetString("strService")})
        If (entityType And RKbaseCommon.CommonRes.EntityType.Instrument) > 0 Then res.Rows.Add(New Object() {NodeType.Instrument, CommonResManager.GetString("strInstrument")})
        If (entityType And RKbaseCommon.CommonRes.EntityType.MeasInst) > 0 Then res.Rows.Add(New Object() {NodeType.MeasurementInstrument, CommonResManager.GetString("strMeasurementInstrument")})

        Return res
    End Function

    ''' <summary>
    ''' Component status codes 0 to 3 with localized names; the numbers are what the ID column binds
    ''' to.
    ''' </summary>
    Public Shared Function GetComponentStatus() As DataTable
        Dim res As New DataTable
        res.Columns.Add("ID", GetType(Integer))
        res.Columns.Add("Name", GetType(String))

        res.Rows.Add(New Object() {0, CommonResManager.GetString("strCompStatusProd")})
        res.Rows.Add(New Object() {1, CommonResManager.GetString("strCompStatusDev")})
        res.Rows.Add(New Object() {2, CommonResManager.GetString("strCompStatusArch")})
        res.Rows.Add(New Object() {3, CommonResManager.GetString("strCompStatusRet")})

        Return res
    End Function

    ''' <summary>
    ''' Returns every column for one document. The table is empty when the ID is not found.
    ''' </summary>
    Public Shared Function GetDocumentMetaData(ByVal id As Integer) As DataTable
        Dim strSql As String
        strSql = "SELECT * FROM Documents WHERE DocumentID=@PARAM0"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSql, False, id)
    End Function

    ''' <summary>
    ''' Matches on VersionID, not DocumentID, so this finds a row that carries the given version
    ''' number.
    ''' </summary>
    Public Shared Function IsVersionExist(ByVal id As Integer) As Boolean
        Dim strSql As String
        strSql = "SELECT VersionID FROM Documents WHERE VersionID=@PARAM0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSql, False, id)
        Return (dt.Rows.Count > 0)
    End Function

    Public Shared Function IsDocumentExist(ByVal id As Integer) As Boolean
        Dim strSql As String
        strSql = "SELECT DocumentID FROM Documents WHERE DocumentID=@PARAM0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSql, False, id)
        Return (dt.Rows.Count > 0)
    End Function

    Public Shared Function IsComponentExist(ByVal id As String) As Boolean
        Dim strSql As String
        strSql = "SELECT ID FROM Component WHERE ID=@PARAM0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSql, False, id)
        Return (dt.Rows.Count > 0)
    End Function


    ''' <summary>
    ''' Same check as IsComponentExist, but run against the vEntities view instead of the Component
    ''' table.
    ''' </summary>
    Public Shared Function IsEntityExist(ByVal id As String) As Boolean
        Dim strSql As String
        strSql = "SELECT ID FROM vEntities WHERE ID=@PARAM0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSql, False, id)
        Return (dt.Rows.Count > 0)
    End Function

    ''' <summary>
    ''' Finds the remote folder for a document folder, inheriting from ancestors when a folder
    ''' leaves RemoteFolder empty. Both ByRef values are overwritten at each level. For example, if
    ''' folder 5 has an empty RemoteFolder and parent 2 has one, both results come from folder 2. If
    ''' the walk reaches a folder with no parent and still has no path, remoteFolder is "" and
    ''' openRemotely comes from that top folder. If folderID has no row, the caller's values are
    ''' left unchanged.
    ''' </summary>
    Public Shared Sub GetDocFolderRemoteInfo(ByVal folderID As Integer, ByRef remoteFolder As String, ByRef openRemotely As Boolean)
        Dim strSQL As String = "SELECT * FROM DocumentFolders WHERE FolderID=@PARAM0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSQL, False, folderID)
        If dt.Rows.Count > 0 Then
            ' A NULL RemoteFolder becomes "" through ToString and is treated like an empty path.
            remoteFolder = dt.Rows(0)("RemoteFolder").ToString
            openRemotely = GetInt(dt.Rows(0)("OpenRemotely")) <> 0
            If (remoteFolder = "") AndAlso (Not dt.Rows(0).IsNull("ParentFolderID")) Then
                GetDocFolderRemoteInfo(GetInt(dt.Rows(0)("ParentFolderID")), remoteFolder, openRemotely)
            Else
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Takes the next Documents counter on the shared helper's connection and transaction, so it
    ''' joins whatever transaction is open. The ID is written as both DocumentID and VersionID, so
    ''' IsVersionExist with the returned ID finds the new row.
    ''' </summary>
    Public Shared Function CreateDocument(ByVal folderID As Integer, ByVal title As String, ByVal description As String, ByVal createdBy As Integer, ByVal createdOn As Date, ByVal language As String) As Integer
        Dim documentID As Integer = GetTableCounter("Documents", MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        Dim strSQL As String = "INSERT INTO Documents(DocumentID,VersionID,Title,Description,CreatedBy,CreatedOn,DocumentLanguage,FolderID) VALUES(@PARAM0, @PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5, @PARAM6)"
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(strSQL, documentID, title, description, createdBy, createdOn, language, folderID)
        Return documentID
    End Function

    Public Shared Function GetRootFolder() As Integer
        ' isnull(..., -1)=-1 treats both a NULL parent and -1 as a root. TOP 1 has no ORDER BY, so
        ' with several roots the one returned is not fixed.
        Dim strSQL As String = "SELECT top 1 * FROM exact.DocumentFolders WHERE isnull(ParentFolderID, -1)=-1"
        Return CInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(strSQL))
    End Function

    Public Shared Function GetUserRights(ByVal employeeID As Integer, ByVal folderID As Integer) As DataTable
        ' Only rights stored directly on this folder are returned; nothing here looks at parent
        ' folders. An empty table means no direct entry.
        Dim strSQL As String = "SELECT * FROM UsersToFoldersRights WHERE UserID=@PARAM0 AND FolderID=@PARAM1"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSQL, False, employeeID, folderID)
        Return dt
    End Function

    Public Shared Function GetAllAttrValueSets() As DataTable
        Dim strSql As String
        strSql = "SELECT * FROM AttrValueSets ORDER BY Name"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSql, False)
    End Function

    Public Shared Function GetAllAttributes() As DataTable
        Dim strSql As String
        strSql = "SELECT * FROM Attributes ORDER BY Name"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSql, False)
    End Function

    ''' <summary>
    ''' Unlike the attribute loaders above, this one and the folder loaders below apply no ORDER BY.
    ''' </summary>
    Public Shared Function GetAllFormulaConstants() As DataTable
        Dim strSql As String
        strSql = "SELECT * FROM FormulaConst"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSql, False)
    End Function

    Public Shared Function GetAllFormulaConstantsFolders() As DataTable
        Dim strSql As String
        strSql = "SELECT * FROM FormulaConstFolder"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSql, False)
    End Function

    Public Shared Function GetAllFormulaFolders() As DataTable
        Dim strSql As String
        strSql = "SELECT * FROM FormulaDefFolder"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSql, False)
    End Function

    Public Shared Function GetAllAttributesFolders() As DataTable
        Dim strSql As String
        strSql = "SELECT * FROM AttributeFolders"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSql, False)
    End Function

    ''' <summary>
    ''' Document type codes with localized names; the codes are what gets stored.
    ''' </summary>
    Public Shared Function GetDocTypes() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("ID", GetType(String))
        dt.Columns.Add("Name", GetType(String))

        dt.Rows.Add(New Object() {"plan", CommonResManager.GetString("strPlan")})
        dt.Rows.Add(New Object() {"draft", CommonResManager.GetString("strDraft")})
        dt.Rows.Add(New Object() {"stand", CommonResManager.GetString("strStandart")})
        dt.Rows.Add(New Object() {"patent", CommonResManager.GetString("strPatent")})
        dt.Rows.Add(New Object() {"3DPart", CommonResManager.GetString("str3DPart")})
        dt.Rows.Add(New Object() {"3DSB", CommonResManager.GetString("str3DSB")})

        Return dt
    End Function

    ''' <summary>
    ''' File-format codes with fixed English descriptions that are not localized. "pbd" covers
    ''' documents that exist only on paper.
    ''' </summary>
    Public Shared Function GetDocFormats() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("ID", GetType(String))
        dt.Columns.Add("Name", GetType(String))

        dt.Rows.Add(New Object() {"dwg", "AutoCad file, *.dwg"})
        dt.Rows.Add(New Object() {"sol", "SolidWorks file"})
        dt.Rows.Add(New Object() {"inv", "Inventor file"})
        dt.Rows.Add(New Object() {"pdf", "PDF File, *.pdf"})
        dt.Rows.Add(New Object() {"doc", "Word file, *.doc"})
        dt.Rows.Add(New Object() {"xls", "Excel file, *.xls"})
        dt.Rows.Add(New Object() {"ppt", "Presentation, *.ppt"})
        dt.Rows.Add(New Object() {"mdb", "Access file, *.mdb"})
        dt.Rows.Add(New Object() {"jpg", "Image file, *.jpg"})
        dt.Rows.Add(New Object() {"txt", "Text file, *.txt"})
        dt.Rows.Add(New Object() {"pbd", "Paper Based Document"}) 'Paper Based Document for Documents archived on Paper

        Return dt
    End Function

    ''' <summary>
    ''' Runs the same query as GetDocumentMetaData.
    ''' </summary>
    Public Shared Function GetDocument(ByVal documentID As Integer) As DataTable
        Dim strSQL As String = "SELECT * FROM Documents WHERE DocumentID=@PARAM0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSQL, False, documentID)
        Return dt
    End Function

    ''' <summary>
    ''' Flattens a self-referencing table into rows ordered like a tree, with names indented by
    ''' depth, for use in a list control. If there is exactly one root, its descendants are added
    ''' depth-first. The root row itself is not added, and its children get level 0. With zero or
    ''' several roots, only the roots are copied, with no children and no indentation.
    ''' </summary>
    Public Shared Function GetTableAsTree(ByVal tableName As String, ByVal idField As String, ByVal parentField As String, ByVal nameField As String, Optional ByVal addEmptyItem As Boolean = True) As DataTable
        Dim dt As New DataTable
        Dim strSQL As String = "select " & idField & "," & parentField & "," & nameField & ",0 as _Level from " & tableName & " where " & parentField & " is null"
        Dim dtID As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSQL, False)

        dt.Columns.Add(idField, GetType(String))
        dt.Columns.Add(parentField, GetType(String))
        dt.Columns.Add(nameField, GetType(String))
        dt.Columns.Add("_Level", GetType(Integer))

        ' The optional blank row sits at level 0, so the indentation pass leaves it empty.
        If addEmptyItem Then dt.Rows.Add(New Object() {"", "", "", 0})

        If dtID.Rows.Count = 1 Then
            GetTableAsTree_(dt, CStr(dtID.Rows.Item(0).Item(idField)), 0, tableName, idField, parentField, nameField)
            For Each r As DataRow In dt.Rows
                ' Adds five spaces per level. A row at _Level 2 gets ten leading spaces, and level
                ' 0 rows are unchanged.
                r(nameField) = StrDup(5 * r.Item("_Level"), " ") & r.Item(nameField)
            Next
        Else
            For Each r As DataRow In dtID.Rows
                ' ItemArray lines up because the root query selects id, parent, name and _Level in
                ' the same order as the columns added above.
                dt.Rows.Add(r.ItemArray)
            Next
        End If

        Return dt
    End Function

    ''' <summary>
    ''' Adds the children of parentID, ordered by name, and puts each child's whole subtree right
    ''' after it. This gives a pre-order listing. The level passed in is written into the SELECT as
    ''' the _Level literal. It is then incremented before recursing, so children of the root are
    ''' level 0 and their children level 1.
    ''' </summary>
    Public Shared Sub GetTableAsTree_(ByVal data As DataTable, ByVal parentID As String, ByVal level As Integer, ByVal tableName As String, ByVal idField As String, ByVal parentField As String, ByVal nameField As String)
        Dim strSQL As String = "select " & idField & "," & parentField & "," & nameField & "," & CStr(level) & " as _Level from " & tableName & " where " & parentField & "=@Param0 order by " & nameField
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSQL, False, parentID)

        level += 1
        For Each r As DataRow In dt.Rows
            data.Rows.Add(r.ItemArray)
            GetTableAsTree_(data, CStr(r.Item(idField)), level, tableName, idField, parentField, nameField)
        Next
    End Sub

    ''' <summary>
    ''' Two-row Boolean list, False first, so a combo can bind yes/no choices to custom captions.
    ''' </summary>
    Public Shared Function GetBooleanDataSource(ByVal trueName As String, ByVal falseName As String) As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("ID", GetType(Boolean))
        dt.Columns.Add("Name", GetType(String))
        dt.Rows.Add(False, falseName)
        dt.Rows.Add(True, trueName)
        Return dt
    End Function

End Class
