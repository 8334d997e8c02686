' Shows the current user's warnings in a read-only grid and lets the user mark them new or read,
' delete them, or open the program or view each one points to. On load, the grid columns are
' built, the warnings table is filled through CommonDAL.GetWarnings, and then the table is bound
' with a filter that hides deleted rows. Each status change or delete edits the rows behind the
' selected grid rows, writes the whole table back through the global SQL helper's Update, and
' raises ActionTaken. Refresh refills the same table object, so the binding and filter stay in
' place.
Imports CustCommon.CommonDAL
Imports RKbaseCommon.CommonRes
Imports RKbaseControlLib
Public Class frmWarning
    ''' <summary>
    ''' Created once by the first LoadData; while it is Nothing, the next LoadData is treated as the
    ''' first load.
    ''' </summary>
    Dim dtWarnings As DataTable
    ''' <summary>
    ''' Raised after each change that is written to the database: mark new, mark read and delete.
    ''' </summary>
    Event ActionTaken As EventHandler
    Dim db As RKbaseCommon.MSSqlHelper
    ''' <summary>
    ''' Cached bold copy of boldBaseFont, reused across cell paints and disposed when the form is
    ''' disposed.
    ''' </summary>
    Dim boldFont As Font
    Dim boldBaseFont As Font

    Sub New()
        InitializeComponent()
    End Sub

    Sub bi()
        db = RKbaseCommon.MSSqlHelper.CreateInstance()
    End Sub

    ''' <summary>
    ''' Columns are built before binding because AutoGenerateColumns is off, and data is loaded
    ''' before it is bound.
    ''' </summary>
    Private Sub frmWarning_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            InitControls()
            LoadData()
            BindControls()
        Catch ex As Exception
            RKbaseCommon.ErrHandler.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The first call creates the table, passes True and then names the table; later calls pass
    ''' False and refill the existing object. Returns the number of rows with Status 0: statuses
    ''' 0,1,0,1,1 give 2.
    ''' </summary>
    Function LoadData() As Integer
        If dtWarnings Is Nothing Then
            dtWarnings = New DataTable
            CommonDAL.GetWarnings(dtWarnings, True, RKbaseCommon.CommonRes.GetInt(RKbaseCommon.CommonRes.CurrentUser.EmployeeID))
            InitTables()
        Else
            CommonDAL.GetWarnings(dtWarnings, False, RKbaseCommon.CommonRes.GetInt(RKbaseCommon.CommonRes.CurrentUser.EmployeeID))
        End If
        Return CInt(dtWarnings.Compute("Count(ID)", "Status=0"))
    End Function

    Private Sub InitTables()
        dtWarnings.TableName = "Warnings"
        ' Hidden only affects how the table is written as XML; the grid still shows EmployeeName
        ' through its explicit Sender column.
        dtWarnings.Columns("EmployeeName").ColumnMapping = MappingType.Hidden
    End Sub

    Private Sub InitControls()
        InitGrid()
    End Sub

    Private Sub BindControls()
        dgWarnings.DataSource = dtWarnings
        ' Rows flagged Deleted stay in the table but are not shown, which is how recurring
        ' warnings are deleted.
        dgWarnings.Filter = "Deleted is null or Deleted=0"
    End Sub

    Private Sub InitGrid()
        dgWarnings.AutoGenerateColumns = False
        dgWarnings.ReadOnly = True
        dgWarnings.MultiSelect = True

        Dim col As DataGridViewColumn = New RKbaseDatePickerColumn

        col.DataPropertyName = "Date"
        col.Name = My.Resources.CustCommon.strDate
        col.Width = 140
        ' "g" shows the general date with short time.
        col.DefaultCellStyle.Format = "g"
        dgWarnings.Columns.Add(col)

        col = New RKbaseTextColumn

        col.DataPropertyName = "Text"
        col.Name = My.Resources.CustCommon.strMessage
        col.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dgWarnings.Columns.Add(col)

        col = New RKbaseTextColumn

        col.DataPropertyName = "Priority"
        col.Name = My.Resources.CustCommon.strPriority
        col.Width = 70
        dgWarnings.Columns.Add(col)

        col = New RKbaseTextColumn

        col.DataPropertyName = "EmployeeName"
        col.Name = My.Resources.CustCommon.strSender
        col.Width = 150

        dgWarnings.Columns.Add(col)

    End Sub


    ''' <summary>
    ''' Sets Status 0 on the DataRow behind each selected grid row; Update then sends every pending
    ''' change in the table, not only these rows.
    ''' </summary>
    Private Sub SetAsNew()
        For Each selRow As DataGridViewRow In dgWarnings.SelectedRows
            DirectCast(selRow.DataBoundItem, DataRowView).Row("Status") = 0
        Next
        RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Update(dtWarnings)

        RaiseEvent ActionTaken(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Same as SetAsNew but with Status 1; ViewDetails also calls this after opening a warning.
    ''' </summary>
    Private Sub SetAsRead()
        For Each selRow As DataGridViewRow In dgWarnings.SelectedRows
            DirectCast(selRow.DataBoundItem, DataRowView).Row("Status") = 1
        Next
        RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Update(dtWarnings)

        RaiseEvent ActionTaken(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Recurring warnings are only flagged Deleted, so the grid filter hides them; other warnings
    ''' are removed from the binding, so Update deletes them from the database.
    ''' </summary>
    Private Sub Delete()
        For Each selRow As DataGridViewRow In dgWarnings.SelectedRows
            If GetBool(selRow.DataBoundItem("IsRecurring")) Then
                selRow.DataBoundItem("Deleted") = True
            Else
                dgWarnings.BindingData.RemoveAt(selRow.Index)
            End If

        Next
        ' Commits the pending row edit so the Deleted flag is in the table before Update runs.
        dgWarnings.BindingData.EndCurrentEdit()

        RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Update(dtWarnings)
        RaiseEvent ActionTaken(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Acts on the first selected row only. Message warnings only get marked read. Program warnings
    ''' load an IRKbaseAction and show any form it returns. View warnings open a frmView keyed by
    ''' Action and the first Params entry.
    ''' </summary>
    Private Sub ViewDetails()
        If dgWarnings.SelectedRows.Count = 0 Then Exit Sub
        Try
            Dim row As DataRowView = dgWarnings.SelectedRows(0).DataBoundItem
            Dim type = CType(CInt(row("Type")), WarningType)
            Dim params As String() = row("Params").ToString.Split(New Char() {","c})
            Dim viewName As String = row("ViewName").ToString
            Dim moduleName As String = row("ModuleName").ToString
            Dim action As String = row("Action").ToString
            Dim data1 As String = String.Empty
            ' ViewName may carry a second part after a comma: "Orders, 3" gives viewName "Orders"
            ' and data1 "3".
            If viewName.Contains(",") Then
                data1 = viewName.Split(New Char() {","c})(1).Trim
                viewName = viewName.Split(New Char() {","c})(0).Trim
            End If
            Select Case type
                Case WarningType.Message ' formatirat poraka
                Case WarningType.Program ' da se izvrsi program
                    Dim prg = CType(LoadProgram(viewName, moduleName), RKbaseCommon.CommonRes.IRKbaseAction)
                    Dim frm As Form = prg.DoAction(action, params)
                    If frm IsNot Nothing Then frm.Show()
                Case WarningType.View ' da se otvori view
                    Dim objView = CType(LoadView(viewName, moduleName), RKbaseControlLib.frmView)

                    objView.ItemProperties("InputKeyField") = action
                    objView.ItemProperties("InputKeyVal") = params(0)
                    If Not String.IsNullOrEmpty(data1) Then
                        objView.ItemProperties("DATA1") = data1
                        ' Reads SVIEW1 from appmgr.APPMGR for this view name and data1, passed as
                        ' query parameters.
                        objView.ItemProperties("SVIEW1") = GetStr(RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT SVIEW1 FROM appmgr.APPMGR WHERE VIEWNAME=@PARAM0 AND DATA1=@PARAM1", New Object() {viewName, data1}))
                    End If
                    objView.ItemProperties("AUTOSETFILTER") = 0
                    objView.Execute()
            End Select
            ' Runs after every case, so every selected row is marked read, not just the one that
            ' was opened.
            SetAsRead()
        Catch ex As Exception
            RKbaseCommon.ErrHandler.ShowErr(ex)
        End Try
    End Sub

    Private Sub dgWarnings_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles dgWarnings.CellPainting
        Try
            ' Negative indexes are header cells, which have no bound row.
            If e.ColumnIndex < 0 Or e.RowIndex < 0 Then Exit Sub

            If GetInt(DirectCast(dgWarnings.Rows(e.RowIndex).DataBoundItem, DataRowView).Item("Status")) = 0 Then
                Dim cellFont As Font = e.CellStyle.Font
                If cellFont Is Nothing Then Exit Sub
                ' A new bold font is made only when the cell's font object changes, and the old
                ' one is disposed first, so painting does not create a font for each cell.
                If boldFont Is Nothing OrElse cellFont IsNot boldBaseFont Then
                    If boldFont IsNot Nothing Then boldFont.Dispose()
                    boldFont = New Font(cellFont, FontStyle.Bold)
                    boldBaseFont = cellFont
                End If
                e.CellStyle.Font = boldFont
            End If

            ' Recurring warnings are drawn red, and as white on red when selected.
            If GetBool(DirectCast(dgWarnings.Rows(e.RowIndex).DataBoundItem, DataRowView).Item("IsRecurring")) Then
                e.CellStyle.ForeColor = Color.Red
                e.CellStyle.SelectionForeColor = Color.White
                e.CellStyle.SelectionBackColor = Color.Red
            End If

        Catch ex As Exception
            RKbaseCommon.ErrHandler.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Frees the cached bold font.
    ''' </summary>
    Private Sub frmWarning_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        If boldFont IsNot Nothing Then
            boldFont.Dispose()
            boldFont = Nothing
        End If
    End Sub

    Private Sub btnMarkAsNew_Click(sender As Object, e As EventArgs) Handles btnMarkAsNew.Click
        Try
            SetAsNew()
        Catch ex As Exception
            RKbaseCommon.ErrHandler.ShowErr(ex)
        End Try
    End Sub

    Private Sub btnMarkAsRead_Click(sender As Object, e As EventArgs) Handles btnMarkAsRead.Click
        Try
            SetAsRead()
        Catch ex As Exception
            RKbaseCommon.ErrHandler.ShowErr(ex)
        End Try
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        ' The delete runs only if the user confirms with OK.
        If MessageBox.Show(My.Resources.CustCommon.strDelMsg, "DraroVo", MessageBoxButtons.OKCancel) = System.Windows.Forms.DialogResult.OK Then
            Try
                Delete()
            Catch ex As Exception
                RKbaseCommon.ErrHandler.ShowErr(ex)
            End Try
        End If
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        Try
            LoadData()
        Catch ex As Exception
            RKbaseCommon.ErrHandler.ShowErr(ex)
        End Try
    End Sub

    Private Sub btnViewDetails_Click(sender As Object, e As EventArgs) Handles btnViewDetails.Click
        Try
            ViewDetails()
        Catch ex As Exception
            RKbaseCommon.ErrHandler.ShowErr(ex)
        End Try
    End Sub

    Private Sub dgWarninegs_CellMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgWarnings.CellMouseDoubleClick
        Try
            ViewDetails()
        Catch ex As Exception
            RKbaseCommon.ErrHandler.ShowErr(ex)
        End Try
    End Sub


    ''' <summary>
    ''' F5, Delete and Space press the Refresh, Delete and Mark-as-read buttons. The base call still
    ''' runs, so these keys are not consumed here.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, _
    ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Select Case keyData
            Case Keys.F5
                btnRefresh.PerformClick()
            Case Keys.Delete
                btnDelete.PerformClick()
            Case Keys.Space
                btnMarkAsRead.PerformClick()
        End Select
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
