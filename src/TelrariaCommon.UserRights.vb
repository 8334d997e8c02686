' Builds two permission matrices for working employees (item rights and role membership), marks
' operations and the routes that depend on them obsolete or active, merges one component record
' into another, and computes a supplier invoice line's unit cost. Both reports follow the same
' pattern. Each loads a flat rights table, indexes it with a sorted DataView, and adds one string
' column per employee linked to a user account. Each then fills every cell through a lookup helper
' (GetRights or GetRoleRights). Option Compare Text makes every string comparison here
' case-insensitive, so "y" matches "Y" and "r" matches "R".
Option Compare Text

Imports RKbaseCommon
Imports RKbaseControlLib.DB
Imports RKbaseControlLib.Pricing
Imports RKbaseCommon.XML

Partial Public Class TelrariaCommon

#Region "User Management"
    Public Shared Function UserRightsReport(employeeID As Integer?) As DataTable
        Dim sc As New SystemConfiguration
        Dim dt As New DataTable("Result")
        ' Pairs every APPMGR entry with every user. M is the entry of the same MODULE whose
        ' FUNCTION is '0', and its COUNTER keys the module-level rights. Each subquery yields NULL
        ' when no mapping row exists.
        Dim q As String = "SELECT a.COUNTER, U.UserUCode, 
(SELECT um.MenuAllowed FROM appmgr.tblUsers2Menus um WHERE um.UserUCode=U.UserUCode AND um.COUNTER=a.COUNTER) AS AllowedToUser, 
(SELECT TOP 1 gm.MenuAllowed FROM appmgr.tblGroups2Menus gm WHERE gm.GroupUCode=U.GroupUCode AND gm.COUNTER=a.COUNTER) AS AllowedToUserGroup, 
(SELECT TOP 1 gm.Rights FROM appmgr.tblGroups2Modules gm WHERE gm.GroupUCode=U.GroupUCode AND gm.COUNTER=m.COUNTER) AS GroupModuleRights,
(SELECT TOP 1 um.Rights FROM appmgr.tblUsers2Modules um WHERE um.UserUCode=U.UserUCode AND um.COUNTER=m.COUNTER) AS UserModuleRights 
FROM appmgr.APPMGR a
LEFT JOIN appmgr.APPMGR M ON m.MODULE=a.MODULE AND m.[FUNCTION]='0'
CROSS APPLY (SELECT U.GroupUCode, U.UserUCode FROM appmgr.tblUsers u) u"
        Dim rightsTable As DataTable = MSSqlHelper.UserDbGlobalMSSqlHelper.LoadDataTable(q)
        ' Sorted by COUNTER then UserUCode so FindRows in GetRights can look up a (counter, user)
        ' pair. The key order passed there must match this sort order.
        Dim rightsDV As New DataView(rightsTable, String.Empty, "COUNTER,UserUCode", DataViewRowState.CurrentRows)

        dt.Columns.Add("Module", GetType(String))
        dt.Columns.Add("ItemType", GetType(String))
        dt.Columns.Add("ItemTypeDescription", GetType(String))
        dt.Columns.Add("ItemName", GetType(String))

        ' UserUCode and UserName start as placeholders. They are filled below from the user
        ' database, which is read through a separate helper and cannot be joined here.
        q = "SELECT em.EmployeeNo, em.EmployeeName, 0 AS UserUCode, '' AS UserName FROM EmployeeMaster em
WHERE em.Status='Working'
AND (ISNULL(@PARAM0,0)=0 OR @PARAM0=em.EmployeeNo)
ORDER BY EmployeeName"
        Dim employeesTable As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(q, False, employeeID)
        Dim usersTable As DataTable = MSSqlHelper.UserDbGlobalMSSqlHelper.LoadDataTable("SELECT U.EmployeeID, U.UserUCode, U.UserName FROM appmgr.tblUsers u")
        For Each er As DataRow In employeesTable.Rows
            ' An employee is linked only when exactly one user row carries that EmployeeID. With
            ' zero or several matches UserName stays empty, and the employee gets no column.
            Dim uss As DataRow() = usersTable.Select(String.Format("EmployeeID='{0}'", er("EmployeeNo")))
            If uss.Length = 1 Then
                er("UserUCode") = CommonRes.GetInt(uss(0)("UserUCode"))
                er("UserName") = CommonRes.GetStr(uss(0)("UserName"))
            End If
        Next

        For Each dr As DataRow In employeesTable.Rows
            If String.IsNullOrEmpty(CommonRes.GetStr(dr("UserName"))) Then
                Continue For
            End If

            Dim capt As String = String.Format("{0} ({1})",
                                               CommonRes.GetStr(dr("EmployeeName")),
                                               dr("EmployeeNo"))
            ' EmployeeNo 17 with name "Name" gives column "[17]" with caption "Name (17)".
            dt.Columns.Add(String.Format("[{0}]", dr("EmployeeNo")), GetType(String)).Caption = capt
        Next

        ' The three loops below build rows the same way. Only employees that received a column get
        ' a cell value.
        For Each sm As SystemModule In sc.SystemModules
            For Each sv As SystemView In sm.Views
                Dim row As DataRow = dt.NewRow
                row("Module") = sm.MENU
                row("ItemType") = "View"
                row("ItemTypeDescription") = "Forms"
                row("ItemName") = sv.MENU

                For Each dr As DataRow In employeesTable.Rows
                    Dim k As String = String.Format("[{0}]", dr("EmployeeNo"))
                    ' Employees skipped at the column step have no column, so writing to it would
                    ' throw.
                    If dt.Columns.Contains(k) Then
                        row(k) = GetRights(rightsDV, sv.COUNTER, dr("UserUCode"))
                    End If
                Next
                dt.Rows.Add(row)
            Next

            For Each sp As SystemProgram In sm.Programs
                Dim row As DataRow = dt.NewRow
                row("Module") = sm.MENU
                row("ItemType") = "Program"
                row("ItemTypeDescription") = "Programs"
                row("ItemName") = sp.MENU

                For Each dr As DataRow In employeesTable.Rows
                    Dim k As String = String.Format("[{0}]", dr("EmployeeNo"))
                    If dt.Columns.Contains(k) Then
                        row(k) = GetRights(rightsDV, sp.COUNTER, dr("UserUCode"))
                    End If
                Next
                dt.Rows.Add(row)
            Next

            For Each sr As SystemReport In sm.Reports
                Dim row As DataRow = dt.NewRow
                row("Module") = sm.MENU
                row("ItemType") = "Report"
                row("ItemTypeDescription") = "Reports"
                row("ItemName") = sr.MENU

                For Each dr As DataRow In employeesTable.Rows
                    Dim k As String = String.Format("[{0}]", dr("EmployeeNo"))
                    If dt.Columns.Contains(k) Then
                        row(k) = GetRights(rightsDV, sr.COUNTER, dr("UserUCode"))
                    End If
                Next
                dt.Rows.Add(row)
            Next
        Next
        Return dt
    End Function
    ''' <summary>
    ''' Scans every row for the (counter, user) pair, and the last granting row decides the result.
    ''' A row grants the item when the user or group menu flag is "Y". The group's module rights are
    ''' used unless they are empty or the user's module rights are "R". Otherwise the user's rights
    ''' are used, or "Y" when those are empty. A final "N" becomes empty, as does no grant at all.
    ''' Example: group "N", user empty gives "N", and the cell ends up blank.
    ''' </summary>
    Private Shared Function GetRights(ByVal dv As DataView, ByVal counter As Integer, ByVal userUcode As Integer) As String
        Dim result As String = String.Empty
        For Each fr As DataRowView In dv.FindRows(New Object() {counter, userUcode})
            If CommonRes.GetStr(fr("AllowedToUser")) = "Y" OrElse
                CommonRes.GetStr(fr("AllowedToUserGroup")) = "Y" Then
                ' With user rights "R", the user's "R" wins over any group rights.
                If Not String.IsNullOrEmpty(CommonRes.GetStr(fr("GroupModuleRights"))) _
                    And CommonRes.GetStr(fr("UserModuleRights")) <> "R" Then
                    result = CommonRes.GetStr(fr("GroupModuleRights"))
                Else
                    If Not String.IsNullOrEmpty(CommonRes.GetStr(fr("UserModuleRights"))) Then
                        result = CommonRes.GetStr(fr("UserModuleRights"))
                    Else
                        result = "Y"
                    End If
                End If
            End If
        Next
        If result = "N" Then
            result = String.Empty
        End If
        Return result
    End Function
    ''' <summary>
    ''' Returns the EmployeeRole rows (Code, Name, Description) with one "[EmployeeNo]" column per
    ''' employee linked to a user. A cell is "Y" when the database reports membership. An employeeID
    ''' of 0 includes all working employees.
    ''' </summary>
    Public Shared Function UserRolesReport(employeeID As Integer) As DataTable
        Dim sc As New SystemConfiguration
        Dim dt As New DataTable("Result")
        ' Every working employee is crossed with every role code, and IsInRole is evaluated per
        ' pair in the database.
        Dim q As String = "SELECT em.EmployeeNo, em.EmployeeName, er.Code, exact.IsInRole(em.EmployeeNo, er.Code, 0) IsInRole FROM EmployeeMaster em
CROSS APPLY (SELECT er.Code FROM EmployeeRole er) er
WHERE em.Status='Working'
AND (ISNULL(@PARAM0,0)=0 OR @PARAM0=em.EmployeeNo)
ORDER BY EmployeeName"
        Dim rightsTable As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(q, False, employeeID)
        ' Sorted by Code then EmployeeNo, matching the key order GetRoleRights passes to FindRows.
        Dim rightsDV As New DataView(rightsTable, String.Empty, "Code,EmployeeNo", DataViewRowState.CurrentRows)
        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT er.Code, er.Name, er.Description FROM EmployeeRole er")

        ' Same user linking as UserRightsReport. Without ORDER BY, the column order follows the
        ' order the database returns.
        q = "SELECT em.EmployeeNo, em.EmployeeName, 
0 AS UserUCode, '' AS UserName FROM EmployeeMaster em
WHERE em.Status='Working'
AND (ISNULL(@PARAM0,0)=0 OR @PARAM0=em.EmployeeNo)"
        Dim employeesTable As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(q, False, employeeID)
        Dim usersTable As DataTable = MSSqlHelper.UserDbGlobalMSSqlHelper.LoadDataTable("SELECT U.EmployeeID, U.UserUCode, U.UserName FROM appmgr.tblUsers u")
        For Each er As DataRow In employeesTable.Rows
            Dim uss As DataRow() = usersTable.Select(String.Format("EmployeeID='{0}'", er("EmployeeNo")))
            If uss.Length = 1 Then
                er("UserUCode") = CommonRes.GetInt(uss(0)("UserUCode"))
                er("UserName") = CommonRes.GetStr(uss(0)("UserName"))
            End If
        Next
        For Each dr As DataRow In employeesTable.Rows
            If String.IsNullOrEmpty(CommonRes.GetStr(dr("UserName"))) Then
                Continue For
            End If

            Dim capt As String = String.Format("{0} ({1})",
                                               CommonRes.GetStr(dr("EmployeeName")),
                                               dr("EmployeeNo"))
            dt.Columns.Add(String.Format("[{0}]", dr("EmployeeNo")), GetType(String)).Caption = capt
        Next

        For Each rr As DataRow In dt.Rows
            For Each dr As DataRow In employeesTable.Rows
                Dim k As String = String.Format("[{0}]", dr("EmployeeNo"))
                If dt.Columns.Contains(k) Then
                    rr(k) = GetRoleRights(rightsDV, rr("Code"), dr("EmployeeNo"))
                End If
            Next
        Next
        Return dt
    End Function

    ''' <summary>
    ''' Returns "Y" if any row for the (code, employee) pair has IsInRole true, otherwise an empty
    ''' string, including when no row matches.
    ''' </summary>
    Private Shared Function GetRoleRights(dv As DataView, code As String, employeeNo As Integer) As String
        For Each fr As DataRowView In dv.FindRows(New Object() {code, employeeNo})
            If CommonRes.GetBool(fr("IsInRole")) Then
                Return "Y"
            End If
        Next
        Return String.Empty
    End Function

#End Region

    ''' <summary>
    ''' Mark operations as obsolete (or active again) for all operations of selected machine group
    ''' </summary>
    ''' <param name="MachineGroupID">Machine group ID</param>
    Public Shared Sub UpdateObsoleteOpers(MachineGroupID As String, IsObsolete As Boolean)

        ' For each operation in the group, obsoleting sets Status 'C'. Reactivating sets 'A' only
        ' on operations currently 'C', leaving other statuses alone. Operation statuses change
        ' before the route check, so CheckRouteIsObsolete sees the new values. When obsoleting, a
        ' route that is not obsolete is left unchanged.
        Dim query As String = "select OperationID from OperationDef where MachineGroupID=@PARAM0"
        Dim opers As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(query, False, MachineGroupID)
        For Each row As DataRow In opers.Rows
            If IsObsolete Then
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update OperationDef set Status='C' where OperationID=@PARAM0", row("OperationID"))
            Else
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update OperationDef set Status='A' where OperationID=@PARAM0 and Status='C'", row("OperationID"))
            End If

            ' Only routes that use the operation as a mandatory step are considered (IsOptional
            ' NULL or 0).
            Dim tblRoutes As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select distinct RouteDefID from RouteDefToOperDef where OperDefID=@PARAM0 
            and isnull(IsOptional,0)=0", False, row("OperationID"))
            For Each rw As DataRow In tblRoutes.Rows
                If CheckRouteIsObsolete(CommonRes.GetInt(rw("RouteDefID"))) Then
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update RouteDef set Status='C' where RouteID=@PARAM0", rw("RouteDefID"))
                Else
                    If Not IsObsolete Then
                        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update RouteDef set Status='A' where RouteID=@PARAM0 and Status='C'", rw("RouteDefID"))
                    End If
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Checks each distinct RouteDefOper1ID step of the route by counting its successor links
    ''' (RouteDefOper2ID) whose operation is not 'C'. The left join makes a link with no matching
    ''' operation count as active, since '' &lt;&gt; 'C'. Any step with zero active successors makes
    ''' the route obsolete. A route with no structure rows returns False. Example: a step with two
    ''' successors, both 'C', counts 0 and returns True.
    ''' </summary>
    Public Shared Function CheckRouteIsObsolete(ByVal RouteDefID As Integer) As Boolean
        Dim query As String = "select distinct RouteDefOper1ID from RouteDefStructure where RouteID=@PARAM0"
        Dim tblRtOp As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(query, False, RouteDefID)
        query = "select count(*) from RouteDefStructure rs join RouteDefToOperDef rd on rs.RouteDefOper2ID=rd.ID 
        left join OperationDef d on rd.OperDefID=d.OperationID
        where rs.RouteDefOper1ID=@PARAM0 and isnull(d.Status,'')<>'C'"
        For Each rw As DataRow In tblRtOp.Rows
            If Not CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(query, rw("RouteDefOper1ID"))) > 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Moves every reference from deleteID onto keepID, then deletes deleteID, all in one
    ''' transaction.
    ''' </summary>
    Public Shared Function MergeComponents(ByVal keepID As String, ByVal deleteID As String) As Boolean
        Try
            Dim tb As DataTable
            Dim q As String
            MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()

            ' Generates one UPDATE per column whose name matches the patterns, in non-temporal
            ' tables other than Component. Example: column ComponentID in table T gives "update T
            ' set ComponentID=@PARAM1 where ComponentID=@PARAM0". The statement is built from the
            ' table name without its schema.
            q = "select 'update ' + result.table_name + ' set ' + result.column_name  + '=@PARAM1 where ' + result.column_name  + '=@PARAM0' as query from  (
SELECT t.name AS table_name, 
SCHEMA_NAME(schema_id) AS schema_name, 
c.name AS column_name 
FROM sys.tables AS t 
INNER JOIN sys.columns c ON t.OBJECT_ID = c.OBJECT_ID 
WHERE t.name<>'Component' and  t.temporal_type=0 and (c.name LIKE '%ComponentID%' or  c.name like 'EntityID%' or c.name like 'ComponentFinish%'  or  c.name like 'ComponentBegin%')) as result"
            tb = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(q)


            ' ComponentAttr and ComponentFavorites rows of deleteID are removed before the
            ' generated updates run, so they are discarded rather than moved to keepID.
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("DELETE ComponentAttr WHERE ComponentID=@PARAM0", deleteID)

            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("DELETE ComponentFavorites WHERE ComponentID=@PARAM0", deleteID)

            For Each r As DataRow In tb.Rows
                ' Parameter order here is @PARAM0 = deleteID and @PARAM1 = keepID, matching the
                ' generated text.
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(CStr(r("query")), deleteID, keepID)
            Next

            ' Parameter order is reversed here: @PARAM0 = keepID, @PARAM1 = deleteID. ParentID and
            ' ChildID match none of the column patterns, so they are updated explicitly.
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("Update ComponentStructure Set ParentID=@PARAM0 WHERE ParentID=@PARAM1", keepID, deleteID)

            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("Update ComponentStructure Set ChildID=@PARAM0 WHERE ChildID=@PARAM1", keepID, deleteID)

            ' The Component row goes last, after every reference has been repointed.
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("DELETE Component WHERE ID=@PARAM0", deleteID)


            MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()
            ' Only success returns; failures propagate as exceptions, so False is never returned.
            Return True
        Catch ex As Exception
            ' Any failure undoes the whole merge, including the deletes, and reaches the caller.
            MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
            Throw
        End Try
    End Function

    Public Shared Function CalculateSupplierInvoiceDetailUnitCost(ByVal supplierInvoiceDetailID As Integer, ByVal includeVAT As Boolean, ByVal alwaysIncludeSameInvoiceServices As Boolean, ByVal showExplanation As Boolean) As Object
        ' Passes Nothing as the currency rate date.
        Return CalculateSupplierInvoiceDetailUnitCost(supplierInvoiceDetailID, includeVAT, alwaysIncludeSameInvoiceServices, showExplanation, Nothing)
    End Function

    Public Shared Function CalculateSupplierInvoiceDetailUnitCost(ByVal supplierInvoiceDetailID As Integer, ByVal includeVAT As Boolean, ByVal alwaysIncludeSameInvoiceServices As Boolean, ByVal showExplanation As Boolean, ByVal currencyRateDate As Date?) As Object

        ' PriceHelper returns the unit cost with an explanation text. currencyRateDate is passed
        ' through unchanged, including Nothing.
        Dim TupleUnitCost As Tuple(Of Double, String) = PriceHelper.CalculateSupplierInvoiceDetailUnitCost(MSSqlHelper.GlobalMSSqlHelper, supplierInvoiceDetailID, includeVAT, alwaysIncludeSameInvoiceServices, currencyRateDate)

        If showExplanation Then
            ' Shows a modal message box that blocks until dismissed, so showExplanation should
            ' stay False outside an interactive UI.
            MessageBox.Show(TupleUnitCost.Item2, "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        ' Only the cost is returned, as a Double boxed in Object. The explanation is dropped.
        Return TupleUnitCost.Item1

    End Function

End Class
