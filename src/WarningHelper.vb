Imports RKbaseCommon

''' <summary>
''' Writes warnings into the Warnings table that frmWarning and CommonDAL.GetWarnings read: one row per
''' receiver, unread (Status 0). ViewName and ModuleName say what frmWarning opens, Action is the key
''' field it filters on and Params the record keys, comma-separated.
''' </summary>
Public Class WarningHelper

    ''' <summary>
    ''' To one employee, or, when employeeID is 0, to every employee of the department (with its
    ''' sub-departments).
    ''' </summary>
    Public Shared Sub SendWarning(ByVal type As CommonDAL.WarningType, ByVal viewName As String, ByVal moduleName As String, ByVal action As String,
                                  ByVal employeeID As Integer, ByVal departmentID As Integer, ByVal isRecurring As Boolean, ByVal priority As Integer,
                                  ByVal text As String, ByVal params As Object)
        Dim receivers As New List(Of Integer)
        If employeeID > 0 Then
            receivers.Add(employeeID)
        ElseIf departmentID > 0 Then
            For Each r As DataRow In CommonDAL.GetDepartmentEmployees(departmentID, True).Rows
                If Not receivers.Contains(CommonRes.GetInt(r("EmployeeNo"))) Then receivers.Add(CommonRes.GetInt(r("EmployeeNo")))
            Next
        End If
        Insert(receivers, type, viewName, moduleName, action, isRecurring, priority, text, params)
    End Sub

    ''' <summary>A notice named by its code: to the employee, and to the users holding the role of that name.</summary>
    Public Shared Sub SendWarning(ByVal code As String, ByVal type As CommonDAL.WarningType, ByVal viewName As String, ByVal moduleName As String,
                                  ByVal action As String, ByVal employeeID As Integer, ByVal text As String, ByVal params As Object)
        Dim receivers = RoleMembers(code)
        If employeeID > 0 AndAlso Not receivers.Contains(employeeID) Then receivers.Insert(0, employeeID)
        Insert(receivers, type, viewName, moduleName, action, False, 0, text, params)
    End Sub

    ''' <summary>To every user holding the role.</summary>
    Public Shared Sub SendWarningToRole(ByVal type As CommonDAL.WarningType, ByVal viewName As String, ByVal moduleName As String, ByVal action As String,
                                        ByVal role As String, ByVal priority As Integer, ByVal text As String, ByVal params As Object)
        Insert(RoleMembers(role), type, viewName, moduleName, action, False, priority, text, params)
    End Sub

    Private Shared Function RoleMembers(ByVal role As String) As List(Of Integer)
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT EmployeeID FROM appmgr.tblUserRoles WHERE RoleName=@PARAM0 ORDER BY EmployeeID", False, role) _
            .Rows.Cast(Of DataRow).Select(Function(r) CommonRes.GetInt(r(0))).ToList()
    End Function

    Private Shared Sub Insert(ByVal receivers As List(Of Integer), ByVal type As CommonDAL.WarningType, ByVal viewName As String, ByVal moduleName As String,
                              ByVal action As String, ByVal isRecurring As Boolean, ByVal priority As Integer, ByVal text As String, ByVal params As Object)
        Dim keys = If(TypeOf params Is String OrElse Not TypeOf params Is IEnumerable, CommonRes.GetStr(params),
                      String.Join(",", CType(params, IEnumerable).Cast(Of Object).Select(Function(o) CommonRes.GetStr(o))))
        For Each emplID In receivers
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("INSERT INTO Warnings (Date, SenderID, EmplID, Type, ViewName, ModuleName, Action, Params, Text, Priority, Status, IsRecurring, Deleted) " &
                "VALUES (GETDATE(), @PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5, @PARAM6, @PARAM7, @PARAM8, 0, @PARAM9, 0)",
                CommonRes.CurrentUser.EmployeeID, emplID, CInt(type), viewName, moduleName, action, keys, text, priority, If(isRecurring, 1, 0))
        Next
    End Sub

End Class
