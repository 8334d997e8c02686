' Turns the rows of exact.EntityGroupDetail into T-SQL that lists the components of each entity
' group, and then stores, materializes, accepts and reports on those results.
' BuildSingleEntityGroupQuery puts an optional folder CTE header from FolderTableQueryHeader in
' front of a SELECT. Its WHERE clause comes from BuildSingleEntityGroupWhereClause, which reads
' category, folder, attribute, formula, class, filter-group and component rows, each either
' included (Condition Y) or excluded (N). RebuildEntityGroupProposedQuery saves that text as
' ProposedQuery and can write the selected components as IsProposed=1 rows of
' exact.ComponentEntityGroups, which AcceptProposedEntityGroups copies to their live form. Every
' database call goes through the shared MSSqlHelper.GlobalMSSqlHelper, and Option Compare Text
' makes VB string tests such as op = "N" case-insensitive.
Option Compare Text
Imports Renci.SshNet
Imports System.Text.RegularExpressions
Imports RKbaseCommon.CommonRes
Imports System.Security.Cryptography
Imports RKbaseCommon
Imports System.Linq
Imports RKbaseFiscDev

Partial Public Class TelrariaCommon
    Protected mConn As SqlClient.SqlConnection
    Protected mTrans As SqlClient.SqlTransaction
    Protected mcmdCounters As SqlClient.SqlCommand
    Protected mIsFirstCall As Boolean
    Protected mRecordN As Integer
    Protected Shared kkk As Integer
    Public Const ip As String = "http://localhost:26026"
    Protected mLocalSqlHelper As MSSqlHelper


#Region "Entity Groups queries"
    ''' <summary>
    ''' Returns one statement for every active group of the given type that has at least one detail
    ''' row, or an empty string when there is none. Each group's BuildSingleEntityGroupQuery text is
    ''' joined to the next by a blank-line UNION. Each part tags its rows with its own
    ''' EntityGroupID, so UNION can only merge duplicate rows within one group.
    ''' </summary>
    Public Shared Function BuildEntityGroupQuery(type As String) As String
        Dim result As String = String.Empty
        Dim sep As String = String.Empty

        Dim entityGroupQuery As String = "SELECT * FROM exact.EntityGroup g
    WHERE
    Type=@PARAM0
    AND Status='Active'
    AND EXISTS (SELECT * FROM exact.EntityGroupDetail d WHERE d.EntityGroupID=g.ID)"

        Dim tb As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(entityGroupQuery, False,
                                                                          type)

        For Each dr As DataRow In tb.Rows
            result &= sep & BuildSingleEntityGroupQuery(dr("ID"), dr("Name"))
            ' The separator is set only after the first group, so UNION always stands between two
            ' group statements and never leads.
            sep = String.Format("{0}{1}UNION{2}{3}", Environment.NewLine, Environment.NewLine, Environment.NewLine, Environment.NewLine)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Builds the full statement for one group from four parts: a '--' line with the group name,
    ''' the folder CTE header, the '--SELECT STATEMENT' marker line, and SELECT c.ID plus the group
    ''' ID from exact.Component with the WHERE clause. The header is empty when the group has no
    ''' folder rows and its type has no scope folder. Callers replace the marker with an INSERT INTO
    ''' line, so its text must stay exactly as written. The WHERE clause may refer to the CTE named
    ''' folders, which only this header defines.
    ''' </summary>
    Public Shared Function BuildSingleEntityGroupQuery(groupID As Integer, groupName As String) As String
        Dim result As String = String.Empty
        Dim componentQuery As String = String.Empty

        Dim cond As String = String.Empty
        Dim val As String = String.Empty
        Dim sep As String = String.Empty
        Dim notSql As String = String.Empty
        Dim ind As String = String.Empty
        Dim operationsList As List(Of String) = New List(Of String)({"Y", "N"})
        Dim entityGroupStack As List(Of Integer) = New List(Of Integer)

        Dim scopeQuery As String = "SELECT t.ScopeFolderID FROM exact.EntityGroup g
JOIN exact.EntityGroupType t ON t.ID=g.Type
WHERE g.ID=@PARAM0"

        ' The header builder uses this scope folder as the only included folder when the group
        ' names no included folder itself. The where clause builder reads the same value again for
        ' its last step.
        Dim scopeFolderID As Integer = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(scopeQuery, groupID))

        result = String.Format("--{0}{1}", groupName, Environment.NewLine)
        result &= FolderTableQueryHeader(groupID, scopeFolderID)
        result &= String.Format("--SELECT STATEMENT{0}", Environment.NewLine)
        result &= String.Format("SELECT c.ID, {0} AS EntityGroupID 
    FROM exact.Component c", groupID) & Environment.NewLine


        ' Each top-level group gets a fresh stack, which the where clause builder fills with the
        ' groups it visits so that a filter-group cycle can be detected.
        componentQuery = BuildSingleEntityGroupWhereClause(groupID, entityGroupStack)

        ' A blank clause falls back on the detail count: a group with no detail rows selects
        ' nothing (1=2), and one with details selects every component (1=1).
        If String.IsNullOrWhiteSpace(componentQuery) Then
            If GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT COUNT(*) FROM exact.EntityGroupDetail 
WHERE EntityGroupID=@PARAM0", groupID)) = 0 Then
                componentQuery = "1=2"
            Else
                componentQuery = "1=1"
            End If

        End If

        If String.IsNullOrWhiteSpace(componentQuery) Then Return result

        ' The parentheses keep the assembled clause, which mixes AND, OR and NOT, together as one
        ' condition.
        Return result & " WHERE (" & componentQuery & ")"
    End Function

    ''' <summary>
    ''' Returns the WHERE condition for one group. Sections run in a fixed order: product
    ''' categories, folders, attributes, formulas, classes, filter groups, components, then the
    ''' scope folder. Where a section splits rows by Condition, it handles Y before N. Categories,
    ''' folders, attributes and formulas are appended with sep as AND terms. A result that stays
    ''' empty becomes 1=2, so a group with no usable rows matches no component.
    ''' </summary>
    Public Shared Function BuildSingleEntityGroupWhereClause(groupID As Integer, entityGroupStack As List(Of Integer)) As String
        ' The caller's list is changed in place, while the recursive calls below pass copies, so
        ' sibling filter groups never see each other on the stack. Example: A filters B and C, and
        ' B filters C. C is walked with [A, B] from B and with [A] from A, and since neither list
        ' holds C, no false cycle is raised.
        entityGroupStack.Add(groupID)
        Dim dt As DataTable
        Dim qry As String
        Dim result As String = String.Empty
        Dim cond As String = String.Empty
        Dim val As String = String.Empty
        Dim sep As String = String.Empty
        Dim operatorIsNot As String = String.Empty
        Dim ind As String = String.Empty

        ' Each later section wraps the whole result built so far. Class uses the group's
        ' ClassIDOperation, filter groups use AND and components use OR (AND when excluded), so
        ' moving a section changes operator precedence.
        Dim operationsList As List(Of String) = New List(Of String)({"Y", "N"})
        'EntityGroupDetail Main WHERE clause Component details
        'ProductCategoryID
        'component folder (specific component)
        'attributes
        'formula
        'Filter Entity groups
        'Component

        qry = "SELECT * FROM exact.EntityGroupDetail d
    WHERE d.EntityGroupID=@PARAM0"

        'Filter by ProductCategoryID
        result = String.Empty
        sep = String.Empty
        For Each op As String In operationsList
            ' For excluded rows the whole OR list gets a NOT in front, so a component is dropped
            ' when it falls into any listed category.
            operatorIsNot = If(op = "N", "NOT ", "")
            val = String.Empty
            cond = String.Empty
            dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM exact.EntityGroupDetail d 
    WHERE d.EntityGroupID=@PARAM0 AND ISNULL(ProductCategoryID, 0)>0 AND Condition=@PARAM1", False, groupID, op)

            If dt.Rows.Count > 0 Then
                val &= operatorIsNot
                ' Two or more rows are wrapped in parentheses and tab-indented, so that NOT and
                ' the following AND apply to the whole OR list. Example: include 3 and 5 and
                ' exclude 7 gives (fGetProductCategory(c.ID)=3 OR fGetProductCategory(c.ID)=5) AND
                ' NOT fGetProductCategory(c.ID)=7.
                If dt.Rows.Count > 1 Then
                    val &= String.Format("{0}(", Environment.NewLine)
                    ind = vbTab
                End If

                For Each dr As DataRow In dt.Rows
                    val &= String.Format("{0}{1}{2}exact.fGetProductCategory(c.ID)={3}", Environment.NewLine, ind, cond, dr("ProductCategoryID"))
                    cond = "OR "
                Next
                If dt.Rows.Count > 1 Then
                    val &= String.Format("{0})", Environment.NewLine)
                    ind = String.Empty
                End If

                result &= String.Format("{0}{1}", sep, val)

                ' sep is set only after a section adds text, so an AND never opens the clause.
                sep = String.Format("{0}AND ", Environment.NewLine)
            End If
        Next

        'Filter by component folder
        Dim cnt As Integer = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT COUNT(*) FROM exact.EntityGroupDetail d 
    WHERE d.EntityGroupID=@PARAM0 AND ISNULL(ComponentFolderID, 0)>0", groupID))
        ' cnt counts folder rows of both conditions. One EXISTS against the folders CTE covers
        ' them all, because FolderTableQueryHeader has already built the included and excluded
        ' folders into that CTE. cnt is read again at the end for the scope folder check.
        If cnt > 0 Then
            result &= String.Format("{0}EXISTS (SELECT * FROM folders WHERE folders.ID=ISNULL(c.FolderID, c.InheritedFolderID))", sep)
            sep = String.Format("{0}AND ", Environment.NewLine)
        End If

        'Filter by attributes
        For Each op As String In operationsList
            operatorIsNot = If(op = "N", " NOT ", "")
            val = String.Empty
            cond = String.Empty
            dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM exact.EntityGroupDetail d 
    WHERE d.EntityGroupID=@PARAM0 AND ISNULL(AttrID, '')<>'' AND Condition=@PARAM1", False, groupID, op)

            If dt.Rows.Count > 0 Then
                'Check if more than one condition is for one and only attribute
                'Get all attributes in different lists
                Dim attributesConditions As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))


                ' Rows are grouped by attribute ID, so several values of one attribute become a
                ' single IN test rather than equality tests that could never all hold together.
                For Each dr As DataRow In dt.Rows
                    If attributesConditions.ContainsKey(GetStr(dr("AttrID"))) Then
                        attributesConditions(GetStr(dr("AttrID"))).Add(GetStr(dr("AttrValue")))
                    Else
                        attributesConditions.Add(GetStr(dr("AttrID")), New List(Of String)({GetStr(dr("AttrValue"))}))
                    End If
                Next

                'For attributes with multiple values create In and for others create =

                For Each item As KeyValuePair(Of String, List(Of String)) In attributesConditions
                    ' Several values mean the attribute must have one of them. A single empty
                    ' value only requires the attribute to exist on the component. A single
                    ' non-empty value needs an exact match. ISNULL turns a missing value into an
                    ' empty string before the comparison.
                    If item.Value.Count > 1 Then
                        'Add IN
                        val &= String.Format("{0}{1}{2}EXISTS (SELECT * FROM exact.ComponentAttr ca WHERE ca.ComponentID=c.ID AND ca.AttrID='{3}' AND ISNULL(ca.Value, '') IN ({4}))",
                            Environment.NewLine, ind, cond, SqlText(item.Key), Concatenate(item.Value.Select(AddressOf SqlText).ToList(), ", ", "''"))
                        ' Included attributes are joined with AND, so every one must match.
                        ' Excluded ones are joined with OR and wrapped in NOT below, so a
                        ' component is dropped when any of them matches.
                        cond = If(op = "N", "OR ", "AND ")
                    ElseIf item.Value.Count = 1 Then
                        If String.IsNullOrEmpty(item.Value(0)) Then
                            val &= String.Format("{0}{1}{2}EXISTS (SELECT * FROM exact.ComponentAttr ca WHERE ca.ComponentID=c.ID AND ca.AttrID='{3}')",
                                Environment.NewLine, ind, cond, SqlText(item.Key))
                        Else
                            val &= String.Format("{0}{1}{2}EXISTS (SELECT * FROM exact.ComponentAttr ca WHERE ca.ComponentID=c.ID AND ca.AttrID='{3}' AND ISNULL(ca.Value, '') = '{4}')",
                            Environment.NewLine, ind, cond, SqlText(item.Key), SqlText(item.Value(0)))
                        End If

                        cond = If(op = "N", "OR ", "AND ")
                    End If
                Next

                ' The NOT goes outside the parentheses, which gives NOT (a OR b) for a set of
                ' excluded attributes.
                result &= String.Format("{0} {1} ({2})", sep, operatorIsNot, val)

                sep = String.Format("{0}AND ", Environment.NewLine)
            End If
        Next


        'Formula
        cond = String.Empty
        val = String.Empty
        ' Formula rows are not split by Condition. Each row's converted text is put in
        ' parentheses, with NOT in front when its Condition is N, and all of them are joined with
        ' AND. The inner join skips rows whose FormulaID has no FormulaDef.
        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT d.*, f.Text AS FormulaText 
FROM exact.EntityGroupDetail d 
JOIN exact.FormulaDef f ON f.ID=d.FormulaID
WHERE d.EntityGroupID=@PARAM0", False, groupID)

        If dt.Rows.Count > 0 Then
            For Each dr As DataRow In dt.Rows
                val &= String.Format("{0}{1}{2}({3})",
                    Environment.NewLine, cond, If(GetStr(dr("Condition")) = "N", " NOT ", ""), FormulaToSQL(GetStr(dr("FormulaText")).Trim()))
                cond = "AND "
            Next

            result &= String.Format("{0}{1}", sep, val)
            sep = String.Format("{0}AND ", Environment.NewLine)
        End If

        'Filter Entity groups
        For Each op As String In operationsList
            operatorIsNot = If(op = "N", " NOT ", "")
            val = String.Empty
            cond = String.Empty

            dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM exact.EntityGroupDetail d 
    WHERE d.EntityGroupID=@PARAM0 AND ISNULL(ClassID, '')<>'' AND Condition=@PARAM1", False, groupID, op)

            If dt.Rows.Count > 0 Then
                val &= operatorIsNot
                Dim classIDs As List(Of String) = New List(Of String)
                ' The group's own operator decides how class rows combine with the result so far,
                ' and it is AND when the column is null.
                Dim classOperation = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT ISNULL(ClassIDOperation, 'AND') FROM exact.EntityGroup 
WHERE ID=@PARAM0", groupID))
                For Each dr As DataRow In dt.Rows
                    ' Class IDs are trimmed and deduplicated, and the section adds nothing when no
                    ' non-empty ID is left.
                    If Not classIDs.Contains(GetStr(dr("ClassID")).Trim()) AndAlso Not String.IsNullOrEmpty(GetStr(dr("ClassID")).Trim()) Then
                        classIDs.Add(GetStr(dr("ClassID")).Trim())
                    End If
                Next
                If classIDs.Count > 0 Then
                    If classIDs.Count > 1 Then
                        val &= String.Format("{0}{1}{2}c.ClassID IN ({3})", Environment.NewLine, ind, cond, Concatenate(classIDs.Select(AddressOf SqlText).ToList(), ", ", "''"))
                    Else
                        val &= String.Format("{0}{1}{2}c.ClassID='{3}'", Environment.NewLine, ind, cond, SqlText(classIDs(0)))
                    End If

                    ' Example with operator OR: result r and included classes K1, K2 give ((r) OR
                    ' c.ClassID IN (...)), so those classes are selected even outside the earlier
                    ' filters. The N pass then wraps this again, using NOT and the same operator.
                    If String.IsNullOrWhiteSpace(result) Then
                        result = val
                    Else
                        result = String.Format("(({0})
{1} {2})", result, classOperation, val)
                    End If
                End If
            End If
        Next

        For Each op As String In operationsList
            operatorIsNot = If(op = "N", "NOT ", "")
            val = String.Empty
            cond = String.Empty
            ' Only filter groups with Status ACTIVE are read, so rows that point at inactive
            ' groups are ignored.
            dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT d.* FROM exact.EntityGroupDetail d 
JOIN exact.EntityGroup g ON g.ID=d.FilterEntityGroupID
WHERE 
d.EntityGroupID=@PARAM0 
AND ISNULL(FilterEntityGroupID, 0)>'' 
AND Condition=@PARAM1 
AND g.Status='ACTIVE'", False, groupID, op)
            Dim filterEGIDs As New List(Of Integer)
            If dt.Rows.Count > 0 Then
                For Each dr As DataRow In dt.Rows
                    ' Throws when a filter group is already in entityGroupStack. Each new filter
                    ' group is walked with a copy of the stack, so a cycle of any length is caught.
                    If entityGroupStack.Contains(GetInt(dr("FilterEntityGroupID"))) Then Throw New Exception("Непозволена цикличност в продуктовите разрези.")

                    If Not filterEGIDs.Contains(GetInt(dr("FilterEntityGroupID"))) Then
                        filterEGIDs.Add(GetInt(dr("FilterEntityGroupID")))
                        ' The returned clause is discarded, because this call only walks the
                        ' filter group's own filter groups to find cycles. The condition itself
                        ' tests stored rows of exact.ComponentEntityGroups, with no IsProposed
                        ' filter, so it depends on that table already holding rows for the filter
                        ' groups.
                        BuildSingleEntityGroupWhereClause(GetInt(dr("FilterEntityGroupID")), New List(Of Integer)(entityGroupStack))
                    End If

                Next
                ' One EXISTS covers every distinct filter group ID. An included component has to
                ' belong to any of them, and an excluded one to none of them.
                val = String.Format("{0} EXISTS (SELECT * FROM exact.ComponentEntityGroups ceg 
WHERE ceg.ComponentID=c.ID AND ceg.EntityGroupID {1})", operatorIsNot, CommonDAL.InClauseList(filterEGIDs))
                If String.IsNullOrWhiteSpace(result) Then
                    result = val
                Else
                    ' Filter groups are always ANDed with what came before, for both Y and N.
                    result = String.Format("({0}) AND {1}", result, val)
                End If
                sep = String.Format("{0}AND ", Environment.NewLine)
            End If
        Next
        'component
        For Each op As String In operationsList
            operatorIsNot = If(op = "N", " NOT ", "")
            val = String.Empty
            cond = String.Empty
            dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM exact.EntityGroupDetail d 
    WHERE d.EntityGroupID=@PARAM0 AND ISNULL(ComponentID, '')<>'' AND Condition=@PARAM1", False, groupID, op)

            If dt.Rows.Count > 0 Then
                val &= operatorIsNot
                If dt.Rows.Count > 1 Then
                    val &= String.Format("{0}(", Environment.NewLine)
                    ind = vbTab
                End If

                For Each dr As DataRow In dt.Rows
                    ' Component IDs become string literals escaped by SqlText. Two or more rows
                    ' are ORed inside parentheses, the same way as categories.
                    val &= String.Format("{0}{1}{2}c.ID='{3}'", Environment.NewLine, ind, cond, SqlText(GetStr(dr("ComponentID"))))
                    cond = "OR "
                Next

                If dt.Rows.Count > 1 Then
                    val &= String.Format("{0})", Environment.NewLine)
                    ind = String.Empty
                End If

                ' Example: an included category 3 plus an included component X1 give
                ' (fGetProductCategory(c.ID)=3) OR (c.ID='X1').
                If String.IsNullOrEmpty(result.Trim()) Then
                    result = val
                Else
                    ' Included component rows are ORed with everything before, so an included
                    ' component ID is selected whatever the other conditions say. Excluded ones are ANDed.
                    result = String.Format("({0}) 
{2} ({1})", result, val, If(op = "N", "AND", "OR"))
                End If

                sep = String.Format("{0}AND ", Environment.NewLine)
            End If
        Next

        ' With no folder rows of its own, the type's scope folder (the "folders" CTE) limits the
        ' whole result, included components too.
        If cnt = 0 AndAlso Not String.IsNullOrEmpty(result.Trim()) AndAlso GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT t.ScopeFolderID FROM exact.EntityGroup g
JOIN exact.EntityGroupType t ON t.ID=g.Type
WHERE g.ID=@PARAM0", groupID)) > 0 Then
            ' This EXISTS works because FolderTableQueryHeader made the scope folder the included
            ' folder of the CTE, reading the same ScopeFolderID.
            result = String.Format("({0}){1}AND EXISTS (SELECT * FROM folders WHERE folders.ID=ISNULL(c.FolderID, c.InheritedFolderID))", result, Environment.NewLine)
        End If

        If String.IsNullOrEmpty(result.Trim()) Then
            result = "1=2"
        End If


        Return result
    End Function

    ''' <summary>
    ''' Collects the group's distinct included (Y) and excluded (N) folder IDs and hands them to
    ''' FolderQueryTable. When no folder is included and the type has a positive scope folder, that
    ''' folder becomes the only included one, and the excluded folders still apply. Example: scope
    ''' 10 with excluded 11 gives included [10] and excluded [11].
    ''' </summary>
    Public Shared Function FolderTableQueryHeader(groupID As Integer, scopeFolderID As Integer) As String
        Dim dt As DataTable
        Dim qry As String
        Dim operationsList As List(Of String) = New List(Of String)({"Y", "N"})

        qry = "SELECT * FROM exact.EntityGroupDetail d
    WHERE d.EntityGroupID=@PARAM0"

        Dim includedFolders As List(Of Integer) = New List(Of Integer)
        Dim excludedFolders As List(Of Integer) = New List(Of Integer)
        For Each op As String In operationsList
            dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM exact.EntityGroupDetail d 
WHERE 
d.EntityGroupID=@PARAM0
AND ISNULL(ComponentFolderID, 0)>0 AND Condition=@PARAM1", False, groupID, op)
            If dt.Rows.Count > 0 Then

                For Each dr As DataRow In dt.Rows
                    'Filter by component folder
                    If op <> "N" AndAlso Not includedFolders.Contains(CInt(dr("ComponentFolderID"))) Then
                        includedFolders.Add(CInt(dr("ComponentFolderID")))
                    End If
                    If op = "N" AndAlso Not excludedFolders.Contains(CInt(dr("ComponentFolderID"))) Then
                        excludedFolders.Add(CInt(dr("ComponentFolderID")))
                    End If

                Next
            End If
        Next

        If scopeFolderID > 0 AndAlso includedFolders.Count = 0 Then
            includedFolders.Add(scopeFolderID)
        End If

        Return FolderQueryTable(includedFolders, excludedFolders)
    End Function

    ''' <summary>
    ''' Returns a ;WITH header that defines folder_structure and folders, or an empty string when
    ''' both lists are empty, in which case the where clause never refers to folders. The leading
    ''' semicolon ends any earlier statement in the same batch, such as the DECLARE that callers put
    ''' first, which a WITH requires.
    ''' </summary>
    Private Shared Function FolderQueryTable(included As List(Of Integer), excluded As List(Of Integer)) As String
        If (included Is Nothing OrElse included.Count = 0) AndAlso (excluded Is Nothing OrElse excluded.Count = 0) Then
            Return String.Empty
        End If

        Dim includedInString As String
        If included Is Nothing OrElse included.Count = 0 Then
            ' With only excluded folders, the search starts from the top-level folders that are not excluded.
            includedInString = String.Format("(SELECT r.ID FROM exact.ComponentFolder r WHERE r.ID NOT IN ({0}) AND NOT EXISTS (SELECT * FROM exact.ComponentFolder p WHERE p.ID=r.ParentID))", Concatenate(excluded, ",", ""))
        Else
            includedInString = String.Format("({0})", Concatenate(included, ",", ""))
        End If

        Dim excludedInString As String
        If excluded Is Nothing OrElse excluded.Count = 0 Then
            ' With nothing excluded the list is (-1), which keeps the NOT IN tests valid SQL.
            excludedInString = "(-1)"
        Else
            excludedInString = String.Format("({0})", Concatenate(excluded, ",", ""))
        End If

        Dim inString As String
        Dim all As List(Of Integer) = New List(Of Integer)
        If included IsNot Nothing Then all.AddRange(included)
        If excluded IsNot Nothing Then all.AddRange(excluded)
        If all Is Nothing OrElse all.Count = 0 Then
            inString = "(-1)"
        Else
            inString = String.Format("({0})", Concatenate(all, ",", ""))
        End If

        ' The recursive CTE starts from the children of the included folders and follows each one
        ' down, but does not go below an excluded folder. folders then removes the excluded
        ' folders themselves and adds the included ones back. Example: included 10 has children 11
        ' (excluded) and 12, and 13 sits under 11. folders then holds 10, 12 and the descendants
        ' of 12, but not 11 or 13.
        Dim withFolderQuery As String = String.Format(";WITH folder_structure 
AS
(SELECT ParentID, ID
	FROM exact.ComponentFolder WHERE ParentID IN {0}
	UNION ALL
	SELECT d.ParentID, s.ID
	FROM folder_structure  d
		JOIN exact.ComponentFolder  s
		ON d.ID = s.ParentID AND s.ParentID NOT IN {1}
), 
folders AS 
(SELECT ID FROM folder_structure
WHERE ID NOT IN {2}
UNION ALL
SELECT ID FROM exact.ComponentFolder WHERE ID IN {3})
", includedInString, excludedInString, excludedInString, includedInString)

        Return withFolderQuery
    End Function

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a '...' SQL literal; Nothing becomes
    ''' an empty string.
    ''' </summary>
    Private Shared Function SqlText(value As String) As String
        If value Is Nothing Then Return String.Empty
        Return value.Replace("'", "''")
    End Function


    ''' <summary>
    ''' Recomputes one group's statement and saves it as ProposedQuery, throwing when the group does
    ''' not exist. When updateComponentEntityGroups is set, the group's IsProposed=1 rows are
    ''' deleted and refilled by running the statement. It then rebuilds each group that uses this
    ''' one as a filter group, because their conditions read this group's stored rows. A cycle among
    ''' active filter groups makes the statement builder throw, which stops the recursion.
    ''' </summary>
    Public Shared Sub RebuildEntityGroupProposedQuery(entityGroupID As Integer, updateComponentEntityGroups As Boolean)
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT Name, Type FROM exact.EntityGroup WHERE ID=@PARAM0", False, entityGroupID)
        If dt.Rows.Count = 0 Then Throw New Exception($"EntityGroup {entityGroupID} not found")
        Dim name = GetStr(dt.Rows(0)("Name"))
        Dim type = GetStr(dt.Rows(0)("Type"))
        Dim statement = BuildSingleEntityGroupQuery(entityGroupID, name)
        If updateComponentEntityGroups Then
            Dim query = "DELETE FROM exact.ComponentEntityGroups WHERE EntityGroupID=@PARAM0 AND IsProposed=1"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(query, entityGroupID)
            query = "DECLARE @Result TABLE (ID VARCHAR(40), EntityGroupID INT)" & Environment.NewLine
            ' Replacing the marker turns the group's SELECT into INSERT INTO @Result, placed after
            ' any CTE header, so the header still feeds the statement that follows it.
            query &= statement.Replace("--SELECT STATEMENT", "INSERT INTO @Result" & Environment.NewLine) & Environment.NewLine
            ' EntityGroupType comes from @PARAM0, the group's Type, while the component and group
            ' IDs come from the statement's own columns.
            query &= "INSERT INTO exact.ComponentEntityGroups(ComponentID, EntityGroupType, EntityGroupID, IsProposed)
SELECT ID, @PARAM0, EntityGroupID, 1 FROM @Result"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(query, type)
        End If
        ' ProposedQuery is saved whether or not the membership rows were refreshed.
        MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("UPDATE exact.EntityGroup SET ProposedQuery=@PARAM1 WHERE ID=@PARAM0", entityGroupID, statement)
        Dim deps As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT DISTINCT EntityGroupID FROM exact.EntityGroupDetail 
WHERE FilterEntityGroupID=@PARAM0", False, entityGroupID)
        For Each dr As DataRow In deps.Rows
            RebuildEntityGroupProposedQuery(GetInt(dr("EntityGroupID")), updateComponentEntityGroups)
        Next
    End Sub

    ''' <summary>
    ''' Returns -1 when the type is not marked IsUnique. Otherwise it returns how many components
    ''' dbo.EntityGroupTypeComponents lists more than once for the type and the proposed flag, so 0
    ''' means every component is in at most one group.
    ''' </summary>
    Public Shared Function ValidateEntityGroups(entityGroupType As String, proposed As Boolean) As Integer
        Dim qry As String
        qry = "SELECT IsUnique FROM exact.EntityGroupType WHERE ID=@PARAM0"
        If Not GetBool(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, entityGroupType)) Then Return -1
        qry = "SELECT COUNT(*) FROM (SELECT eg.ComponentID FROM dbo.EntityGroupTypeComponents(@PARAM0, @PARAM1) eg
GROUP BY eg.ComponentID
HAVING COUNT(*)>1) repeats"
        Return GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qry, entityGroupType, proposed))
    End Function

    ''' <summary>
    ''' In one transaction, copies ProposedQuery to Query for the type's active groups and replaces
    ''' the live (IsProposed=0) membership rows with copies of the proposed ones. Any failure rolls
    ''' back both steps and is shown through ErrHandler.ShowErr rather than rethrown.
    ''' </summary>
    Public Shared Function AcceptProposedEntityGroups(entityGroupType As String) As Integer
        Try
            Dim qry As String = "UPDATE exact.EntityGroup SET Query=ProposedQuery WHERE Type=@PARAM0 AND Status='ACTIVE'"
            MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(qry, entityGroupType)
            ' The DELETE runs before the INSERT so that the newly copied rows, which also carry
            ' IsProposed=0, are not removed. The proposed rows stay in place, so the two sets
            ' match afterwards.
            qry = "DELETE exact.ComponentEntityGroups WHERE IsProposed=0 AND EntityGroupType=@PARAM0

INSERT INTO exact.ComponentEntityGroups(ComponentID, EntityGroupType, EntityGroupID, IsProposed)
SELECT ComponentID, EntityGroupType, EntityGroupID, 0 FROM exact.ComponentEntityGroups WHERE IsProposed=1 AND EntityGroupType=@PARAM0"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(qry, entityGroupType)
            MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()
        Catch ex As Exception
            MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
            ErrHandler.ShowErr(ex, "")
        End Try

    End Function

    Public Shared Function Report_DuplicateEntityGroups(type As String)
        Dim groupsQuery As String = String.Empty
        Dim tb As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM exact.EntityGroup g
    WHERE
    Type=@PARAM0
    AND Status='Active'
    AND EXISTS (SELECT * FROM exact.EntityGroupDetail d WHERE d.EntityGroupID=g.ID)", False, type)
        ' Each group gets its own INSERT, because a group query may begin with a WITH header.
        For Each dr As DataRow In tb.Rows
            groupsQuery &= BuildSingleEntityGroupQuery(dr("ID"), dr("Name")).Replace("--SELECT STATEMENT", "INSERT INTO @groups") & Environment.NewLine
        Next
        ' The LEFT JOIN keeps components that have no product category, while the inner join to
        ' exact.vComponentWithAttributes drops IDs that view does not contain.
        Dim qry As String = String.Format("DECLARE @groups TABLE (ID VARCHAR(40), EntityGroupID int)

{0}

DECLARE @repeats TABLE (ID VARCHAR(40), NumberOfGroups INT)

INSERT INTO @repeats
SELECT ID, COUNT(*) NumberOfGroups FROM @groups g
GROUP BY g.ID
HAVING COUNT(*)>1

SELECT r.ID, ca.Description, eg.ID AS EntityGroupID, eg.Name AS EntityGroupName, ca.ProductCategoryID, 
pc.NameBG AS ProductCategoryName, 
ca.COVER_Description, ca.COLOR_Description  FROM @repeats r
JOIN @groups g on g.ID=r.ID
JOIN exact.EntityGroup eg on eg.ID=g.EntityGroupID
JOIN exact.vComponentWithAttributes ca ON ca.ID=r.ID
LEFT JOIN exact.ProductCategory pc ON ca.ProductCategoryID=pc.ID", groupsQuery)
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qry, False)
    End Function

    Public Shared Sub CreateOrUpdateEntityGroupComponent(ds As RKbaseDataSet)
    End Sub

#End Region
End Class
