' Shows the employees of one department with four right flags in an editable grid and writes the
' edited flags back to the EmployeeRights table. On load the grid columns are built first, then
' the query result is held in dtRights inside ds and marked unchanged, so that ds.HasChanges
' reflects only user edits. Save sends each edited row to AddOrUpdateRights, which reads, changes
' and updates that employee's rights row, then accepts the changes so the close prompt stops
' firing.
Imports System.Data.SqlClient
Imports RKbaseCommon
Imports RKbaseControlLib

Public Class frmEmployeeRights
    Private dtRights As DataTable
    Private ds As DataSet


    Private Sub frmEmployeeRights_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            If ds.HasChanges() Then
                Select Case MessageBox.Show("Искате ли да запазите направените промени?", "DraroVo", MessageBoxButtons.YesNoCancel)
                    Case DialogResult.Yes
                        ' Cancel is set before Save, so if Save throws, the handler catches the
                        ' error and the form stays open; it is reset only once Save completes.
                        e.Cancel = True
                        Call Save()
                        e.Cancel = False
                    Case DialogResult.No
                    Case DialogResult.Cancel
                        e.Cancel = True
                End Select
            End If
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try

    End Sub


    Private Sub frmEmployeeRights_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            InitGrid()
            LoadData()
            ' Binding happens after LoadData because LoadData creates a new dtRights instance.
            dgEmployees.DataSource = dtRights
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try

    End Sub
    Private Sub InitGrid()
        ' With auto-generation off, only the six columns defined here appear, and the extra
        ' columns from er.* stay hidden.
        dgEmployees.AutoGenerateColumns = False
        Dim rkTextColumn As New RKbaseTextColumn()

        rkTextColumn.HeaderText = "#"
        rkTextColumn.DataPropertyName = "EmployeeNo"
        rkTextColumn.Width = 35
        rkTextColumn.ReadOnly = True
        rkTextColumn.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        dgEmployees.Columns.Add(rkTextColumn)

        rkTextColumn = New RKbaseTextColumn()
        rkTextColumn.HeaderText = "Служител"
        rkTextColumn.DataPropertyName = "EmployeeName"
        rkTextColumn.Width = 250
        rkTextColumn.ReadOnly = True

        dgEmployees.Columns.Add(rkTextColumn)

        Dim rkCheckboxColumn As RKbaseCheckBoxColumn

        rkCheckboxColumn = New RKbaseCheckBoxColumn()
        rkCheckboxColumn.HeaderText = "Формули"
        ' The four checkbox columns bind to the flag names that Save and btnRemoveAll read, so
        ' renaming one means changing all three places.
        rkCheckboxColumn.DataPropertyName = "Formulas"
        rkCheckboxColumn.Width = 65
        rkCheckboxColumn.ReadOnly = False
        rkCheckboxColumn.Enabled = True

        dgEmployees.Columns.Add(rkCheckboxColumn)

        rkCheckboxColumn = New RKbaseCheckBoxColumn()
        rkCheckboxColumn.HeaderText = "Операции"
        rkCheckboxColumn.DataPropertyName = "Operations"
        rkCheckboxColumn.Width = 65
        rkCheckboxColumn.ReadOnly = False
        rkCheckboxColumn.Enabled = True

        dgEmployees.Columns.Add(rkCheckboxColumn)

        rkCheckboxColumn = New RKbaseCheckBoxColumn()
        rkCheckboxColumn.HeaderText = "Маршрути"
        rkCheckboxColumn.DataPropertyName = "Routes"
        rkCheckboxColumn.Width = 65
        rkCheckboxColumn.ReadOnly = False
        rkCheckboxColumn.Enabled = True

        dgEmployees.Columns.Add(rkCheckboxColumn)

        rkCheckboxColumn = New RKbaseCheckBoxColumn()
        rkCheckboxColumn.HeaderText = "Изделия"
        rkCheckboxColumn.DataPropertyName = "Components"
        rkCheckboxColumn.Width = 65
        rkCheckboxColumn.ReadOnly = False
        rkCheckboxColumn.Enabled = True

        dgEmployees.Columns.Add(rkCheckboxColumn)

    End Sub
    Private Sub LoadData()

        ' The LEFT JOIN keeps employees who have no rights row yet, with NULL flags. The inner
        ' JOIN limits the list to positions mapped to the filtered department.
        Dim sql As String = "SELECT em.EmployeeNo, em.EmployeeName, er.*" &
                " FROM EmployeeMaster em" &
                " LEFT JOIN EmployeeRights er ON er.EmployeeID=em.EmployeeNo" &
                " JOIN PositionToDepartments pd ON pd.PositionID=em.PositionID" &
                " WHERE pd.DepartmentID=9300" &
                " ORDER BY em.EmployeeName"

        dtRights = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, True)
        ds = New DataSet()
        ds.Tables.Add(dtRights)

        ' This marks every loaded row Unchanged, so Save skips rows the user never touched.
        ds.AcceptChanges()
    End Sub

    Private Sub btnRemoveAll_Click(sender As Object, e As EventArgs) Handles btnRemoveAll.Click
        Try
            If MessageBox.Show("Сигурни ли сте че искате да отнемете всички зададени права?", "DraroVo", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' Only the in-memory rows change here; nothing reaches the database until Save
                ' runs.
                For Each row As DataRow In dtRights.Rows
                    row("Operations") = False
                    row("Formulas") = False
                    row("Routes") = False
                    row("Components") = False
                Next

            End If

        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            Call Save()
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    Private Sub Save()
        For Each row As DataRow In dtRights.Rows
            ' Each edited row causes its own database read and update inside AddOrUpdateRights.
            If row.RowState <> DataRowState.Unchanged Then
                Call AddOrUpdateRights(CommonRes.GetInt(row("EmployeeNo")), CommonRes.GetBool(row("Operations")),
                                        CommonRes.GetBool(row("Formulas")), CommonRes.GetBool(row("Routes")), CommonRes.GetBool(row("Components")))
            End If
        Next

        ' Without this, rows already written would stay Modified, be sent again on the next save,
        ' and still trigger the close prompt.
        ds.AcceptChanges()
    End Sub
    ''' <summary>
    ''' Each employee keeps at most one rights row, and only while at least one flag is true. For
    ''' example, an existing row with all four flags cleared is deleted, and an employee with no row
    ''' and all flags false gets nothing added, so Update runs with no pending changes.
    ''' </summary>
    Private Sub AddOrUpdateRights(employeeNo As Integer, operations As Boolean, formulas As Boolean, routes As Boolean, components As Boolean)
        Dim sql As String = "SELECT * FROM EmployeeRights WHERE EmployeeID=@PARAM0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, True, employeeNo)

        ' Only the first matching row is read or changed.
        If dt.Rows.Count > 0 Then
            If operations OrElse routes OrElse formulas OrElse components Then
                dt.Rows(0)("Operations") = operations
                dt.Rows(0)("Formulas") = formulas
                dt.Rows(0)("Routes") = routes
                dt.Rows(0)("Components") = components
            Else
                dt.Rows(0).Delete()
            End If
        Else
            If operations OrElse routes OrElse formulas OrElse components Then
                Dim newrow As DataRow = dt.NewRow
                newrow("Operations") = operations
                newrow("Formulas") = formulas
                newrow("Routes") = routes
                newrow("Components") = components
                ' EmployeeID is the key the load query joins on em.EmployeeNo.
                newrow("EmployeeID") = employeeNo

                dt.Rows.Add(newrow)
            End If
        End If
        ' Update writes whichever insert, modify or delete is pending on this small table.
        MSSqlHelper.GlobalMSSqlHelper.Update(dt)
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Closing still passes through FormClosing, which offers to save unsaved edits.
        Me.Close()
    End Sub


End Class
