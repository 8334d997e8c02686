' Lists approved purchase-request detail lines that are still in status N and were not raised from
' a planned PO, and lets the user pick some of them with a delivery date. Load builds the grid
' columns and then binds the query result. Add checks the due date, keeps the selected grid rows
' in DataGridRowCollection and closes with OK, so the caller reads DataGridRowCollection and
' DueDate only after that result. Remove instead cancels the selected lines at once in the
' database and drops them from the grid.
Option Compare Text
Imports RKbaseControlLib
Imports RKbaseCommon
Public Class frmPORequest
    ''' <summary>
    ''' Stays Nothing until Add succeeds; it then holds the grid's selected rows, not copies of
    ''' their data.
    ''' </summary>
    Private mRowCollection As DataGridViewSelectedRowCollection
    Public Property DataGridRowCollection As DataGridViewSelectedRowCollection
        Get
            Return mRowCollection
        End Get
        Set(value As DataGridViewSelectedRowCollection)
            mRowCollection = value
        End Set
    End Property
    ''' <summary>
    ''' Declared without a type, so it returns the picker value as Object.
    ''' </summary>
    Public ReadOnly Property DueDate
        Get
            Return dpDueDate.Value
        End Get
    End Property
    Private Sub PORequest_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Columns must exist before binding because AutoGenerateColumns is off; binding first
        ' would show an empty grid.
        Try
            InitGrid()
            BindGrid()
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        Try
            ' A value equal to Nothing, the default date, is rejected and the form stays open.
            If DueDate = Nothing Then
                MessageBox.Show("Моля въведете дата за доставка!", "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            AddSelectedRows()
            ' Setting OK before Close lets the caller of ShowDialog tell a real selection from
            ' Cancel.
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub
    Private Sub InitGrid()
        ' Only the columns added below are shown; other query fields such as PORequestDetailID
        ' stay hidden but are still on each bound row for Remove to read.
        grPORequests.AutoGenerateColumns = False
        grPORequests.AllowMultiselect = True


        Dim Col As RKbaseTextColumn

        Col = New RKbaseTextColumn()
        Col.HeaderText = "Иск. #"
        Col.Name = "PORequestMasterID"
        Col.Width = 65
        Col.DataPropertyName = "PORequestMasterID"
        Col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopRight
        grPORequests.Columns.Add(Col)

        Col = New RKbaseTextColumn()
        Col.HeaderText = "Дата"
        Col.Name = "Date"
        Col.Width = 80
        Col.DataPropertyName = "Date"
        grPORequests.Columns.Add(Col)

        Dim rDDC = New RKbaseDropDownColumn
        rDDC.HeaderText = "Тип"
        rDDC.Name = "EntityType"
        rDDC.Width = 70
        rDDC.DataPropertyName = "EntityType"
        ' Stored EntityType codes are matched against the ID column and shown as the Name text.
        rDDC.DataSource = GetEntityType()
        rDDC.DataPropertyName = "EntityType"
        rDDC.DisplayMember = "Name"
        rDDC.ValueMember = "ID"
        grPORequests.Columns.Add(rDDC)

        Col = New RKbaseTextColumn()
        Col.HeaderText = "Идентификатор"
        Col.Name = "EntityID"
        Col.Width = 100
        Col.DataPropertyName = "EntityID"
        grPORequests.Columns.Add(Col)


        Col = New RKbaseTextColumn()
        Col.HeaderText = "Код"
        Col.Name = "EntityCode"
        Col.Width = 100
        Col.DataPropertyName = "EntityCode"
        grPORequests.Columns.Add(Col)

        Col = New RKbaseTextColumn()
        Col.HeaderText = "Описание"
        Col.Name = "EntityDescription"
        Col.Width = 100
        Col.DataPropertyName = "EntityDescription"
        grPORequests.Columns.Add(Col)

        Col = New RKbaseTextColumn()
        Col.HeaderText = "К-во"
        Col.Name = "Qty"
        Col.Width = 60
        Col.DataPropertyName = "Qty"
        grPORequests.Columns.Add(Col)

        Col = New RKbaseTextColumn()
        Col.HeaderText = "Бележки"
        Col.Name = "Notes"
        Col.Width = 100
        Col.DataPropertyName = "Notes"
        grPORequests.Columns.Add(Col)

        Col = New RKbaseTextColumn()
        Col.HeaderText = "Отдел"
        Col.Name = "DepartmentName"
        Col.Width = 100
        Col.DataPropertyName = "DepartmentName"
        grPORequests.Columns.Add(Col)

        Col = New RKbaseTextColumn()
        Col.HeaderText = "Изготвил"
        Col.Name = "CreatedName"
        Col.Width = 100
        Col.DataPropertyName = "CreatedName"
        grPORequests.Columns.Add(Col)

        Col = New RKbaseTextColumn()
        Col.HeaderText = "Одобрил"
        Col.Name = "ApprovedName"
        Col.Width = 100
        Col.DataPropertyName = "ApprovedName"
        grPORequests.Columns.Add(Col)

        rDDC = New RKbaseDropDownColumn
        rDDC.HeaderText = "Статус"
        rDDC.Name = "Status"
        rDDC.Width = 70
        rDDC.DataPropertyName = "Status"
        ' Loaded rows all hold status N because of the query filter.
        rDDC.DataSource = GetStatus()
        rDDC.DataPropertyName = "Status"
        rDDC.DisplayMember = "Name"
        rDDC.ValueMember = "ID"
        grPORequests.Columns.Add(rDDC)


    End Sub
    Private Sub BindGrid()
        grPORequests.DataSource = GetPORequest()
    End Sub
    Private Sub AddSelectedRows()
        ' Selection is captured only here, so rows chosen after an Add would not be seen.
        DataGridRowCollection = grPORequests.SelectedRows
    End Sub
    Private Function GetPORequest() As DataTable
        ' The master Notes is aliased to MasterNotes so the grid's Notes column binds to the
        ' detail notes from pd.*. Inner joins drop lines whose creator, approver or department has
        ' no matching record, and ISNULL makes a null FromPlannedPO count as 0.
        Dim sql As String = "SELECT pm.PORequestMasterID,pm.Date,pm.Notes as MasterNotes," &
                                    "pd.*,createdBy.EmployeeName as CreatedName,approvedBy.EmployeeName as ApprovedName," &
                                    "d.DepartmentName as DepartmentName" &
                                 " FROM PORequestMaster pm " &
                                 "JOIN PORequestDetail pd ON not(pm.ApprovedOn is null) AND  pd.Status='N' " &
                                     " AND pm.PORequestMasterID=pd.PORequestMasterID" &
                                 " JOIN EmployeeMaster createdBy on pm.CreatedBy=createdBy.EmployeeNo" &
                                 " JOIN EmployeeMaster approvedBy on pm.ApprovedBy=approvedBy.EmployeeNo" &
                                 " JOIN Departments d on pm.Department=d.DepartmentID" &
                                 " WHERE isnull(FromPlannedPO,0)=0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False)
        Return dt
    End Function
    ''' <summary>
    ''' Lookup pairing stored status codes with display labels for the Status column.
    ''' </summary>
    Private Function GetStatus() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("ID", GetType(String))
        dt.Columns.Add("Name", GetType(String))
        dt.Rows.Add("Y", "Приет")
        dt.Rows.Add("N", "Неприет")
        dt.Rows.Add("C", "Отказан")
        Return dt
    End Function
    ''' <summary>
    ''' Lookup pairing stored entity type codes with display labels for the EntityType column.
    ''' </summary>
    Private Function GetEntityType() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("ID", GetType(String))
        dt.Columns.Add("Name", GetType(String))
        dt.Rows.Add("Comp", "Изделие")
        dt.Rows.Add("Matl", "Материал")
        dt.Rows.Add("Mats", "Услуга")
        dt.Rows.Add("Inst", "Инструмент")
        dt.Rows.Add("MIns", "Мерител")
        Return dt
    End Function

    Private Sub btnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click
        If MessageBox.Show("Сигурни ли сте, че искате да премахнете избраните редове?", "Искания", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' The Status='N' condition means a line already changed elsewhere is left as it is,
            ' and the update affects zero rows.
            Dim sql As String = "Update PORequestDetail SET Status='C' WHERE Status='N' and PORequestDetailID=@PARAM0"
            Dim dr As DataRow
            For Each dgr As DataGridViewRow In grPORequests.SelectedRows
                ' The bound DataRow gives access to PORequestDetailID, which has no visible
                ' column.
                dr = CType(dgr.DataBoundItem, DataRowView).Row
                ' Marks the in-memory row as cancelled to match the database before the row leaves
                ' the grid.
                dr("Status") = "C"
                ' The detail ID is passed as @PARAM0 rather than written into the SQL text.
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, CommonRes.GetInt(dr("PORequestDetailID")))
                ' The row is removed from the grid only, while the database keeps the line with
                ' status C.
                grPORequests.Rows.Remove(dgr)
            Next
        End If


    End Sub
End Class
