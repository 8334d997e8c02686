''' <summary>
''' Dialog that lets a chosen employee change one component, formula, route or operation. The caller
''' sets EntityID and CurrentEntityType before showing the form, and setting the type also sets the
''' window title. Picking an employee in the lookup fills in that employee's name. On OK, the entity
''' type picks the table and key column, and GrantRights writes a GRANT log row and updates the
''' entity in one transaction.
''' </summary>
Public Class frmGrantRights
    Enum EntityType
        Component
        Formula
        Route
        Operation
    End Enum

    Private mCurrentEntityType As EntityType
    Property EntityID As Object
    Public Property EmployeeID As Integer
        Get
            ' The employee ID is kept only in the lookup's text, so both accessors convert through
            ' a string.
            Return RKbaseCommon.CommonRes.GetInt(lkpPermitChangesTo.Text)
        End Get
        Set(value As Integer)
            lkpPermitChangesTo.Text = value.ToString
        End Set
    End Property

    Public Property CurrentEntityType As EntityType
        Get
            Return mCurrentEntityType
        End Get
        Set(value As EntityType)
            mCurrentEntityType = value
            Select Case mCurrentEntityType
                Case EntityType.Component
                    Me.Text = "Права за редакция на изделие"
                Case EntityType.Formula
                    Me.Text = "Права за редакция на формула"
                Case EntityType.Operation
                    Me.Text = "Права за редакция на операция"
                Case EntityType.Route
                    Me.Text = "Права за редакция на маршрут"
            End Select
        End Set
    End Property

    Private Sub lkpPermitChangesTo_ValueChanged(sender As Object, e As EventArgs) Handles lkpPermitChangesTo.ValueChanged
        Try
            Dim empId = RKbaseCommon.CommonRes.GetInt(lkpPermitChangesTo.Text)
            ' Zero or negative IDs clear the name box without querying the database.
            If empId <= 0 Then
                txtPermitChangesTo.Text = String.Empty
            Else
                txtPermitChangesTo.Text = CommonDAL.GetEmployeeName(empId)
            End If
        Catch ex As Exception
            RKbaseCommon.ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            Select Case CurrentEntityType
                Case EntityType.Component
                    GrantRights("COMP", "Component", "ID")
                Case EntityType.Formula
                    ' Components use the default locked value of False, while formulas, operations
                    ' and routes are set to Locked = True.
                    GrantRights("FORMULA", "FormulaDef", "ID", True)
                Case EntityType.Operation
                    GrantRights("OPER", "OperationDef", "OperationID", True)
                Case EntityType.Route
                    GrantRights("ROUTE", "RouteDef", "RouteID", True)
            End Select
            ' Reached only if GrantRights did not throw, so the dialog closes only after a commit
            ' and stays open on error.
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            RKbaseCommon.ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub GrantRights(type As String, table As String, idColumn As String, Optional locked As Boolean = False)
        RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()
        Try
            ' Parameters bind by argument position, so @PARAM0 is EntityID, @PARAM1 is the current
            ' user and @PARAM2 is the server time.
            Dim sql = "INSERT INTO LogChangesInProd([Type], EntityID, ChangedBy, ChangedOn, CurrentStatus) VALUES('" + type + "', @PARAM0, @PARAM1, @PARAM2, 'GRANT')"
            RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, EntityID, RKbaseCommon.CommonRes.CurrentUser.EmployeeID, RKbaseCommon.CommonRes.GetServerDate())

            ' Here @PARAM0 is EmployeeID, @PARAM1 is EntityID and @PARAM2 is locked. The table and
            ' column names come from the fixed strings in btnOK_Click.
            sql = "UPDATE " + table + " SET Locked=@PARAM2, PermitChangesTo=@PARAM0 WHERE " + idColumn + "=@PARAM1"
            RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, EmployeeID, EntityID, locked)
            RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()
        Catch ex As Exception
            RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
            ' Rethrowing after the rollback lets btnOK_Click show the error and skip setting
            ' DialogResult.
            Throw ex
        End Try
    End Sub
End Class
