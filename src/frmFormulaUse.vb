' Lists the database records that refer to one formula, so a user can see where it is used before
' changing it. The Load handler reads the formula's description for the captions, builds the grid
' columns, and binds the grid to a usage table. If Init already filled that table, Load reuses it;
' otherwise Load builds it by calling FindFormula. FindFormula creates a five-column string table
' and runs a fixed sequence of shared helpers over it. Each helper queries one formula-reference
' column and appends one row per match. ConfirmChangeMode decides whether btnSave and btnClone
' stay visible, and each of the three buttons closes the dialog with its own DialogResult.
Imports System.Data.SqlClient
Imports RKbaseControlLib.RKbaseDynHolder
Imports RKbaseControlLib.RKbaseGrid
Imports RKbaseControlLib
Imports RKbaseCommon
Imports RKbaseCommon.MSSqlHelper

Public Class frmFormulaUse
    ''' <summary>
    ''' Id of the formula whose uses are listed. Load and Init both read it, so it must be set
    ''' before either runs; it defaults to 0 otherwise.
    ''' </summary>
    Dim mFormulaID As Integer
    ''' <summary>
    ''' Defaults to False, which hides btnSave and btnClone on load and leaves btnClose as the only
    ''' way to answer.
    ''' </summary>
    Dim mConfirmChangeMode As Boolean
    ''' <summary>
    ''' Stays Nothing until Init or Load fills it. Load queries only while it is Nothing, so a table
    ''' built earlier by Init is bound as is, without a second round of queries.
    ''' </summary>
    Dim mFormulaUsage As DataTable

    ''' <summary>
    ''' Set this before calling Init. Changing it after Init does not rebuild mFormulaUsage, so Load
    ''' would caption the new formula but bind the table built for the old one.
    ''' </summary>
    Public Property FormulaID As Integer
        Get
            Return mFormulaID
        End Get
        Set(value As Integer)
            mFormulaID = value
        End Set
    End Property

    ''' <summary>
    ''' When True, lblWarning keeps its designer text and the two extra buttons stay visible. When
    ''' False, lblWarning shows the formula text and only btnClose remains.
    ''' </summary>
    Public Property ConfirmChangeMode As Boolean
        Get
            Return mConfirmChangeMode
        End Get
        Set(value As Boolean)
            mConfirmChangeMode = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing before Init or Load has run. Afterwards it returns the same table instance
    ''' that the grid is bound to.
    ''' </summary>
    Public ReadOnly Property FormulaUsage As DataTable
        Get
            Return mFormulaUsage
        End Get
    End Property

    ''' <summary>
    ''' The order matters here. The description is read first for the captions, then the columns are
    ''' defined, then the table is built if needed, and only then is it bound. Binding comes last so
    ''' it uses the explicit columns added by InitGrid.
    ''' </summary>
    Private Sub frmFormulaUse_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' If GetFormula returns no row, Rows(0) throws and the Catch shows the error. Nothing
            ' after this line runs, so the grid stays empty and only btnClose stays visible.
            Dim dt As DataTable = CommonDAL.GetFormula(mFormulaID, False)
            ' The closing apostrophe is appended after the description, so the caption ends with
            ' the description in quotes.
            Me.Text = My.Resources.CustCommon.strFormulaUse & dt.Rows(0)("Description") & "'"

            ' The description also goes into the Message column header, so the grid heading names
            ' the formula being searched.
            InitGrid(dt.Rows(0)("Description").ToString)
            ' A table prepared by Init is kept, which lets a caller run the queries once, inspect
            ' FormulaUsage, and then show the form without querying again.
            If mFormulaUsage Is Nothing Then
                mFormulaUsage = FindFormula(mFormulaID)
            End If
            ' In this mode the form only informs: lblWarning repeats the caption text and the user
            ' can only close.
            If Not mConfirmChangeMode Then
                lblWarning.Text = My.Resources.CustCommon.strFormulaUse & dt.Rows(0)("Description") & "'"
                btnSave.Visible = False
                btnClone.Visible = False
            End If
            ' Because AutoGenerateColumns is False, only the five columns from InitGrid appear.
            ' Each one is filled from the table column with the same DataPropertyName.
            dgUsage.DataSource = mFormulaUsage
        Catch ex As Exception
            ' The error is shown and only btnClose stays visible, so the caller cannot receive
            ' Ignore or OK for a list that was not fully loaded.
            ErrHandler.ShowErr(ex, "")
            btnSave.Visible = False
            btnClone.Visible = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds the usage table right away, without showing the form. A caller can check
    ''' FormulaUsage, for example whether it has any rows, before deciding to open the dialog. Load
    ''' then reuses this table.
    ''' </summary>
    Public Sub Init()
        mFormulaUsage = FindFormula(mFormulaID)
    End Sub
    ''' <summary>
    ''' Adds five bound text columns each time it runs, so calling it twice would duplicate them.
    ''' Load calls it once. The grid shows columns in the order they are added here: Message,
    ''' MasterTable, MasterID, DetailTable, DetailID. That differs from the column order in the
    ''' DataTable built by FindFormula.
    ''' </summary>
    Private Sub InitGrid(formulaDescription As String)
        ' Turned off so that binding does not add the table's columns a second time next to the
        ' ones defined below.
        dgUsage.AutoGenerateColumns = False
        Dim CustColumn As New DataGridViewTextBoxColumn
        CustColumn.Name = "Message"
        CustColumn.Width = 600
        CustColumn.DataPropertyName = "Message"
        ' The widest column holds the readable message; the header embeds the formula description
        ' followed by a closing apostrophe.
        CustColumn.HeaderText = My.Resources.CustCommon.strObjectUseFormula + formulaDescription + "'"
        dgUsage.Columns.Add(CustColumn)


        CustColumn = New DataGridViewTextBoxColumn
        CustColumn.Name = "MasterTable"
        CustColumn.Width = 100
        CustColumn.DataPropertyName = "MasterTable"
        CustColumn.HeaderText = "MasterTable"
        dgUsage.Columns.Add(CustColumn)

        CustColumn = New DataGridViewTextBoxColumn
        CustColumn.Name = "MasterID"
        CustColumn.Width = 50
        CustColumn.DataPropertyName = "MasterID"
        CustColumn.HeaderText = "MasterID"
        dgUsage.Columns.Add(CustColumn)

        CustColumn = New DataGridViewTextBoxColumn
        CustColumn.Name = "DetailTable"
        CustColumn.Width = 100
        CustColumn.DataPropertyName = "DetailTable"
        CustColumn.HeaderText = "DetailTable"
        dgUsage.Columns.Add(CustColumn)

        CustColumn = New DataGridViewTextBoxColumn
        CustColumn.Name = "DetailID"
        CustColumn.Width = 50
        CustColumn.DataPropertyName = "DetailID"
        CustColumn.HeaderText = "DetailID"
        dgUsage.Columns.Add(CustColumn)

    End Sub

    ''' <summary>
    ''' Shared, so callers can collect usages without a form instance. There are 31 helper calls,
    ''' each capped at 100 rows, so the table holds at most 3100 rows, grouped in call order. An
    ''' exception in any helper propagates out and the partly filled table is lost. If nothing
    ''' refers to the formula, the result is a table with zero rows.
    ''' </summary>
    Public Shared Function FindFormula(formulaID As Integer) As DataTable
        Dim dt As New DataTable
        ' Every column is String, so integer ids assigned by the helpers are stored as text, for
        ' example 42 becomes "42". Matches on a single table set DetailTable and DetailID to empty
        ' strings.
        dt.Columns.Add("MasterTable", GetType(String))
        dt.Columns.Add("DetailTable", GetType(String))
        dt.Columns.Add("MasterID", GetType(String))
        dt.Columns.Add("DetailID", GetType(String))
        dt.Columns.Add("Message", GetType(String))

        ' The first seven helpers search the formula columns of OperationDef itself. Each one uses
        ' OperationID as the master id.
        FindFormulaEOD(dt, formulaID)
        FindFormulaTTP(dt, formulaID)
        FindFormulaPayableTime(dt, formulaID)
        FindFormulaTechnologicalScrap(dt, formulaID)
        FindFormulaWeight(dt, formulaID)
        FindFormulaTimeToSetup(dt, formulaID)
        FindFormulaSetupCount(dt, formulaID)

        ' These helpers search link tables under an operation. Their rows carry the operation as
        ' master and the link row as detail.
        FindFormulaOperationDefToAccMaterialExpenseRate(dt, formulaID)
        FindFormulaOperationDefToAccMaterialComponentUse(dt, formulaID)
        FindFormulaOperationDefToAccMaterialCompCount(dt, formulaID)

        FindFormulaOperationDefToRawMaterialExpenseRate(dt, formulaID)
        FindFormulaOperationDefToRawMaterialComponentUse(dt, formulaID)
        FindFormulaOperationDefToRawMaterialCompCount(dt, formulaID)

        FindFormulaOperationDefToInstrumentInstrumentUse(dt, formulaID)
        FindFormulaOperationDefToMesurmentInstrumentInstrumentUse(dt, formulaID)
        FindFormulaOperationDefToSupplierPrice(dt, formulaID)
        FindFormulaOperationDefToSupplierTerm(dt, formulaID)

        ' Route usages: route structure transitions, then the in- and out-component filters of
        ' route definitions.
        FindFormulaRouteDef(dt, formulaID)
        FindRouteInComponentFilterFotmula(dt, formulaID)
        FindRouteOutComponentFilterFotmula(dt, formulaID)

        ' The remaining helpers search component classes, component structure, attributes, price
        ' lists and component packing.
        FindFormulaCompGenInfoFilter(dt, formulaID)
        FindFormulaCompGenInfoIncompatibility(dt, formulaID)
        FindCompitabilityFormula(dt, formulaID)
        FindQuantityFormula(dt, formulaID)
        FindAttributeValueFormula(dt, formulaID)
        FindattributeMapFormula(dt, formulaID)
        FindPriceFormulaInPriceList(dt, formulaID)
        FindControlFormulaInPriceList(dt, formulaID)
        FindGlobalFormulaInPriceList(dt, formulaID)
        FindComponentPackingQtyFormula(dt, formulaID)
        FindComponentPackingUseFormula(dt, formulaID)
        Return dt
    End Function

    ''' <summary>
    ''' Setting DialogResult closes a modally shown form and returns Ignore to the caller of
    ''' ShowDialog.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Me.DialogResult = DialogResult.Ignore
    End Sub

    ''' <summary>
    ''' Bound to btnClone despite its name and returns OK. Both this button and btnSave are hidden
    ''' unless ConfirmChangeMode is True.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles btnClone.Click
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Returns Abort. Closing the window with its close box instead yields Cancel, so callers can
    ''' tell the two apart.
    ''' </summary>
    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.DialogResult = DialogResult.Abort
    End Sub

#Region "Individual Use"

    Private Shared Sub FindComponentPackingQtyFormula(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 * FROM Component WHERE PackingQty_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "Component"
            dtRow("MasterID") = row("ID")
            dtRow("DetailTable") = ""
            dtRow("DetailID") = ""
            dtRow("Message") = My.Resources.CustCommon.strQtyForComp & row("Name") & "'"
            dt.Rows.Add(dtRow)
        Next
    End Sub

    ''' <summary>
    ''' Same as the packing quantity case but matches the PackingUse_FormulaID column, with a
    ''' different message prefix.
    ''' </summary>
    Private Shared Sub FindComponentPackingUseFormula(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 * FROM Component WHERE PackingUse_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "Component"
            dtRow("MasterID") = row("ID")
            dtRow("DetailTable") = ""
            dtRow("DetailID") = ""
            dtRow("Message") = My.Resources.CustCommon.strFormualApplicability & row("Name") & "'"
            dt.Rows.Add(dtRow)
        Next
    End Sub

    ''' <summary>
    ''' Matches price formulas on price-list rows. The component name is looked up separately; if
    ''' GetComponent returns no row, the raw ComponentID is shown instead. For example, a missing
    ''' component 17 yields a message containing "17". The price-list name has no such fallback: an
    ''' empty result from GetPriceList makes Rows(0) throw, which ends FindFormula.
    ''' </summary>
    Private Shared Sub FindPriceFormulaInPriceList(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 * FROM PriceList2Component WHERE Price_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            ' The label stored here is "PriceList2Structure", although the query reads
            ' PriceList2Component; the master id is that row's ID.
            dtRow("MasterTable") = "PriceList2Structure"
            dtRow("MasterID") = row("ID")
            dtRow("DetailTable") = ""
            dtRow("DetailID") = ""
            Dim dtName As DataTable = CommonDAL.GetComponent(CStr(row("ComponentID")), False)
            If dtName.Rows.Count > 0 Then
                dtRow("Message") = My.Resources.CustCommon.strPriceOf & CommonDAL.GetComponent(CStr(row("ComponentID")), False).Rows(0)("Name") & My.Resources.CustCommon.strIn & CommonDAL.GetPriceList(CInt(row("PriceListID"))).Rows(0)("Name") & "'."
            Else
                dtRow("Message") = My.Resources.CustCommon.strPriceOf & row("ComponentID") & My.Resources.CustCommon.strIn & CommonDAL.GetPriceList(CInt(row("PriceListID"))).Rows(0)("Name") & "'."
            End If
            dt.Rows.Add(dtRow)
        Next
    End Sub

    ''' <summary>
    ''' Like the price case but for Control_FormulaID, and without the empty-result check. Both the
    ''' component and the price-list lookups index Rows(0) directly, so either missing record
    ''' throws.
    ''' </summary>
    Private Shared Sub FindControlFormulaInPriceList(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 * FROM PriceList2Component WHERE Control_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "PriceList2Structure"
            dtRow("MasterID") = row("ID")
            dtRow("DetailTable") = ""
            dtRow("DetailID") = ""
            dtRow("Message") = My.Resources.CustCommon.strControlFormula & CommonDAL.GetComponent(CStr(row("ComponentID")), False).Rows(0)("Name") & My.Resources.CustCommon.strIn & CommonDAL.GetPriceList(CInt(row("PriceListID"))).Rows(0)("Name") & "'."
            dt.Rows.Add(dtRow)
        Next
    End Sub

    ''' <summary>
    ''' Matches the formula set for a whole price list on its header row; the header's Name goes
    ''' into the message.
    ''' </summary>
    Private Shared Sub FindGlobalFormulaInPriceList(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 * FROM PriceListHeader WHERE GlobalFormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "PriceListHeader"
            dtRow("MasterID") = row("ID")
            dtRow("DetailTable") = ""
            dtRow("DetailID") = ""
            dtRow("Message") = My.Resources.CustCommon.strFormualPriceList & row("Name") & "'"
            dt.Rows.Add(dtRow)
        Next
    End Sub

    ''' <summary>
    ''' The two inner joins supply ParentName and ChildName in the same query. A structure row whose
    ''' parent or child component no longer exists is left out rather than shown.
    ''' </summary>
    Private Shared Sub FindQuantityFormula(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 cs.*, c1.Name as ParentName, c2.Name as ChildName FROM ComponentStructure cs JOIN Component c1 on c1.ID = cs.ParentID JOIN Component c2 on c2.ID = cs.ChildID WHERE cs.Quantity_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "ComponentStructure"
            dtRow("MasterID") = row("ID")
            dtRow("DetailTable") = ""
            dtRow("DetailID") = ""
            dtRow("Message") = My.Resources.CustCommon.strQuantityTo & row("ChildName") & My.Resources.CustCommon.strIn & row("ParentName") & "'."
            dt.Rows.Add(dtRow)
        Next
    End Sub

    ''' <summary>
    ''' The attribute is shown by its raw AttrID. The component name falls back to the raw
    ''' ComponentID when GetComponent returns no row.
    ''' </summary>
    Private Shared Sub FindAttributeValueFormula(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 * FROM ComponentAttr WHERE Value_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "ComponentAttr"
            dtRow("MasterID") = row("ID")
            dtRow("DetailTable") = ""
            dtRow("DetailID") = ""
            Dim dtName As DataTable = CommonDAL.GetComponent(CStr(row("ComponentID")), False)
            If dtName.Rows.Count > 0 Then
                dtRow("Message") = My.Resources.CustCommon.strFormulaAttrValue + row("AttrID").ToString + My.Resources.CustCommon.strForComponent & dtName.Rows(0)("Name") & "'"
            Else
                dtRow("Message") = My.Resources.CustCommon.strFormulaAttrValue + row("AttrID").ToString + My.Resources.CustCommon.strForComponent + row("ComponentID").ToString + "'"
            End If
            dt.Rows.Add(dtRow)
        Next
    End Sub
    ''' <summary>
    ''' Attribute map rows are reported by AttrID alone; no component lookup is made.
    ''' </summary>
    Private Shared Sub FindattributeMapFormula(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 * FROM ComponentAttrMap WHERE AttrValue_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "ComponentAttrMap"
            dtRow("MasterID") = row("ID")
            dtRow("DetailTable") = ""
            dtRow("DetailID") = ""
            dtRow("Message") = My.Resources.CustCommon.strFormulaAttrValue + row("AttrID").ToString + "'"
            dt.Rows.Add(dtRow)
        Next

    End Sub
    ''' <summary>
    ''' Parent and child names are fetched one call each, per row, with Rows(0) taken directly, so a
    ''' missing component throws instead of falling back.
    ''' </summary>
    Private Shared Sub FindCompitabilityFormula(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 * FROM ComponentStructure WHERE Compatibility_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "ComponentStructure"
            dtRow("MasterID") = row("ID")
            dtRow("DetailTable") = ""
            dtRow("DetailID") = ""
            dtRow("Message") = My.Resources.CustCommon.strCompatibilityBetween & CommonDAL.GetComponent(CStr(row("ParentID")), False).Rows(0)("Name") & My.Resources.CustCommon.strAnd & CommonDAL.GetComponent(CStr(row("ChildID")), False).Rows(0)("Name") & "'."
            dt.Rows.Add(dtRow)
        Next

    End Sub

    ''' <summary>
    ''' The first of the OperationDef helpers. The master id is OperationID, not ID, and the message
    ''' is the operation Number, " - '", its Name and a suffix resource that names the matched
    ''' field. This one matches Eod_FormulaID.
    ''' </summary>
    Private Shared Sub FindFormulaEOD(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 * FROM OperationDef WHERE Eod_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "OperationDef"
            dtRow("MasterID") = row("OperationID")
            dtRow("DetailTable") = ""
            dtRow("DetailID") = ""
            dtRow("Message") = My.Resources.CustCommon.strOperation & row("Number") & " - '" & row("Name") & My.Resources.CustCommon.strSumultaneousOper
            dt.Rows.Add(dtRow)
        Next

    End Sub

    ''' <summary>
    ''' Same shape as the Eod case; matches TimeToProcess_FormulaID.
    ''' </summary>
    Private Shared Sub FindFormulaTTP(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 * FROM OperationDef WHERE TimeToProcess_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "OperationDef"
            dtRow("MasterID") = row("OperationID")
            dtRow("DetailTable") = ""
            dtRow("DetailID") = ""
            dtRow("Message") = My.Resources.CustCommon.strOperation & row("Number") & " - '" & row("Name") & My.Resources.CustCommon.strOperTime
            dt.Rows.Add(dtRow)
        Next

    End Sub
    ''' <summary>
    ''' Same shape; matches PayableTime_FormulaID.
    ''' </summary>
    Private Shared Sub FindFormulaPayableTime(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 * FROM OperationDef WHERE PayableTime_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "OperationDef"
            dtRow("MasterID") = row("OperationID")
            dtRow("DetailTable") = ""
            dtRow("DetailID") = ""
            dtRow("Message") = My.Resources.CustCommon.strOperation & row("Number") & " - '" & row("Name") & My.Resources.CustCommon.strNormTime
            dt.Rows.Add(dtRow)
        Next

    End Sub
    ''' <summary>
    ''' Same shape; matches TechnologicalScrap_FormulaID.
    ''' </summary>
    Private Shared Sub FindFormulaTechnologicalScrap(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 * FROM OperationDef WHERE TechnologicalScrap_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "OperationDef"
            dtRow("MasterID") = row("OperationID")
            dtRow("DetailTable") = ""
            dtRow("DetailID") = ""
            dtRow("Message") = My.Resources.CustCommon.strOperation & row("Number") & " - '" & row("Name") & My.Resources.CustCommon.strScrap
            dt.Rows.Add(dtRow)
        Next

    End Sub
    ''' <summary>
    ''' Same shape; matches Weight_FormulaID.
    ''' </summary>
    Private Shared Sub FindFormulaWeight(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 * FROM OperationDef WHERE Weight_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "OperationDef"
            dtRow("MasterID") = row("OperationID")
            dtRow("DetailTable") = ""
            dtRow("DetailID") = ""
            dtRow("Message") = My.Resources.CustCommon.strOperation & row("Number") & " - '" & row("Name") & My.Resources.CustCommon.strSpecifiWeight
            dt.Rows.Add(dtRow)
        Next

    End Sub
    ''' <summary>
    ''' Same shape; matches TimeToSetup_FormulaID.
    ''' </summary>
    Private Shared Sub FindFormulaTimeToSetup(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 * FROM OperationDef WHERE TimeToSetup_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "OperationDef"
            dtRow("MasterID") = row("OperationID")
            dtRow("DetailTable") = ""
            dtRow("DetailID") = ""
            dtRow("Message") = My.Resources.CustCommon.strOperation & row("Number") & " - '" & row("Name") & My.Resources.CustCommon.strAdjustmentTime
            dt.Rows.Add(dtRow)
        Next

    End Sub
    ''' <summary>
    ''' Same shape; matches SetupCount_FormulaID, the last OperationDef column searched.
    ''' </summary>
    Private Shared Sub FindFormulaSetupCount(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 * FROM OperationDef WHERE SetupCount_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "OperationDef"
            dtRow("MasterID") = row("OperationID")
            dtRow("DetailTable") = ""
            dtRow("DetailID") = ""
            dtRow("Message") = My.Resources.CustCommon.strOperation & row("Number") & " - '" & row("Name") & My.Resources.CustCommon.strAdjustmentQty
            dt.Rows.Add(dtRow)
        Next

    End Sub

    ''' <summary>
    ''' The join brings in the owning operation's Name and Number. Being an inner join, it drops
    ''' link rows whose operation is gone. The master is the operation (OperationDefID) and the
    ''' detail is the link row (ID), and MaterialCode comes from the link row. This one matches
    ''' ExpenseRate_FormulaID.
    ''' </summary>
    Private Shared Sub FindFormulaOperationDefToAccMaterialExpenseRate(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 t2.*, t1.Name, t1.Number FROM OperationDefToAccMaterial t2 " +
            " JOIN OperationDef t1 on t1.OperationID = t2.OperationDefID " +
            " WHERE t2.ExpenseRate_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "OperationDef"
            dtRow("MasterID") = row("OperationDefID")
            dtRow("DetailTable") = "OperationDefToAccMaterial"
            dtRow("DetailID") = row("ID")
            dtRow("Message") = My.Resources.CustCommon.strOperation & row("Number") & " - '" & row("Name") & My.Resources.CustCommon.strAuxilMaterial & row("MaterialCode") & My.Resources.CustCommon.strNormrRazhod
            dt.Rows.Add(dtRow)
        Next

    End Sub
    ''' <summary>
    ''' Same join and ids as the expense-rate case; matches ComponentUse_FormulaID.
    ''' </summary>
    Private Shared Sub FindFormulaOperationDefToAccMaterialComponentUse(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100  t2.*, t1.Name, t1.Number FROM OperationDefToAccMaterial t2 " +
            " JOIN OperationDef t1 on t1.OperationID = t2.OperationDefID " +
            " WHERE t2.ComponentUse_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "OperationDef"
            dtRow("MasterID") = row("OperationDefID")
            dtRow("DetailTable") = "OperationDefToAccMaterial"
            dtRow("DetailID") = row("ID")
            dtRow("Message") = My.Resources.CustCommon.strOperation & row("Number") & " - '" & row("Name") & My.Resources.CustCommon.strAuxilMaterial & row("MaterialCode") & My.Resources.CustCommon.strApplicabilityFormula
            dt.Rows.Add(dtRow)
        Next

    End Sub
    ''' <summary>
    ''' Same join and ids; matches CompCount_FormulaID.
    ''' </summary>
    Private Shared Sub FindFormulaOperationDefToAccMaterialCompCount(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 t2.*, t1.Name, t1.Number FROM OperationDefToAccMaterial t2 " +
            " JOIN OperationDef t1 on t1.OperationID = t2.OperationDefID " +
            " WHERE t2.CompCount_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "OperationDef"
            dtRow("MasterID") = row("OperationDefID")
            dtRow("DetailTable") = "OperationDefToAccMaterial"
            dtRow("DetailID") = row("ID")
            dtRow("Message") = My.Resources.CustCommon.strOperation & row("Number") & " - '" & row("Name") & My.Resources.CustCommon.strAuxilMaterial & row("MaterialCode") & My.Resources.CustCommon.strNumber
            dt.Rows.Add(dtRow)
        Next

    End Sub

    ''' <summary>
    ''' Mirrors the auxiliary material trio against OperationDefToRawMaterial, with a different
    ''' material label; this one matches ExpenseRate_FormulaID.
    ''' </summary>
    Private Shared Sub FindFormulaOperationDefToRawMaterialExpenseRate(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 t2.*, t1.Name, t1.Number FROM OperationDefToRawMaterial t2 " +
            " JOIN OperationDef t1 on t1.OperationID = t2.OperationDefID " +
            " WHERE t2.ExpenseRate_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "OperationDef"
            dtRow("MasterID") = row("OperationDefID")
            dtRow("DetailTable") = "OperationDefToRawMaterial"
            dtRow("DetailID") = row("ID")
            dtRow("Message") = My.Resources.CustCommon.strOperation & row("Number") & " - '" & row("Name") & My.Resources.CustCommon.strPrimaryMateial & row("MaterialCode") & My.Resources.CustCommon.strNormrRazhod
            dt.Rows.Add(dtRow)
        Next

    End Sub
    ''' <summary>
    ''' Raw material link rows matched on ComponentUse_FormulaID.
    ''' </summary>
    Private Shared Sub FindFormulaOperationDefToRawMaterialComponentUse(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 t2.*, t1.Name, t1.Number FROM OperationDefToRawMaterial t2 " +
            " JOIN OperationDef t1 on t1.OperationID = t2.OperationDefID " +
            " WHERE t2.ComponentUse_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "OperationDef"
            dtRow("MasterID") = row("OperationDefID")
            dtRow("DetailTable") = "OperationDefToRawMaterial"
            dtRow("DetailID") = row("ID")
            dtRow("Message") = My.Resources.CustCommon.strOperation & row("Number") & " - '" & row("Name") & My.Resources.CustCommon.strPrimaryMateial & row("MaterialCode") & My.Resources.CustCommon.strApplicabilityFormula
            dt.Rows.Add(dtRow)
        Next

    End Sub
    ''' <summary>
    ''' Raw material link rows matched on CompCount_FormulaID.
    ''' </summary>
    Private Shared Sub FindFormulaOperationDefToRawMaterialCompCount(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 t2.*, t1.Name, t1.Number FROM OperationDefToRawMaterial t2 " +
            " JOIN OperationDef t1 on t1.OperationID = t2.OperationDefID " +
            " WHERE t2.CompCount_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "OperationDef"
            dtRow("MasterID") = row("OperationDefID")
            dtRow("DetailTable") = "OperationDefToRawMaterial"
            dtRow("DetailID") = row("ID")
            dtRow("Message") = My.Resources.CustCommon.strOperation & row("Number") & " - '" & row("Name") & My.Resources.CustCommon.strPrimaryMateial & row("MaterialCode") & My.Resources.CustCommon.strNumber
            dt.Rows.Add(dtRow)
        Next

    End Sub
    ''' <summary>
    ''' The instrument is shown by its raw InstrumentID; no name lookup is made.
    ''' </summary>
    Private Shared Sub FindFormulaOperationDefToInstrumentInstrumentUse(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 t2.*, t1.Name, t1.Number FROM OperationDefToInstrument t2 " +
            " JOIN OperationDef t1 on t1.OperationID = t2.OperationDefID " +
            " WHERE t2.InstrumentUse_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "OperationDef"
            dtRow("MasterID") = row("OperationDefID")
            dtRow("DetailTable") = "OperationDefToInstrument"
            dtRow("DetailID") = row("ID")
            dtRow("Message") = My.Resources.CustCommon.strOperation & row("Number") & " - '" & row("Name") & My.Resources.CustCommon.strInstrument & row("InstrumentID") & My.Resources.CustCommon.strApplicabilityFormula
            dt.Rows.Add(dtRow)
        Next

    End Sub

    ''' <summary>
    ''' The table and column names are used exactly as spelled here and must match the schema as
    ''' written. The measuring instrument appears by its raw MesurmentInstrumentID.
    ''' </summary>
    Private Shared Sub FindFormulaOperationDefToMesurmentInstrumentInstrumentUse(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 t2.*, t1.Name, t1.Number FROM OperationDefToMesurmentInstruments t2 " +
            " JOIN OperationDef t1 on t1.OperationID = t2.OperationDefID " +
            " WHERE t2.MeasurmentInstrumentUse_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "OperationDef"
            dtRow("MasterID") = row("OperationDefID")
            dtRow("DetailTable") = "OperationDefToMesurmentInstruments"
            dtRow("DetailID") = row("ID")
            dtRow("Message") = My.Resources.CustCommon.strOperation & row("Number") & " - '" & row("Name") & My.Resources.CustCommon.strGauge & row("MesurmentInstrumentID") & My.Resources.CustCommon.strApplicabilityFormula
            dt.Rows.Add(dtRow)
        Next

    End Sub

    ''' <summary>
    ''' This link table references its operation through OperationID rather than OperationDefID, so
    ''' that column is both the join key and the master id. The second inner join supplies
    ''' SupplierName, so rows with a missing supplier are not listed. This one matches
    ''' Price_FormulaID.
    ''' </summary>
    Private Shared Sub FindFormulaOperationDefToSupplierPrice(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 t2.*, t1.Name, t1.Number, sm.SupplierName FROM OperationDefToSupplier t2 " +
            " JOIN OperationDef t1 on t1.OperationID = t2.OperationID " +
            " JOIN SupplierMaster sm on sm.SupplierID=t2.SupplierID " +
            " WHERE t2.Price_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "OperationDef"
            dtRow("MasterID") = row("OperationID")
            dtRow("DetailTable") = "OperationDefToSupplier"
            dtRow("DetailID") = row("ID")
            dtRow("Message") = My.Resources.CustCommon.strOperation & row("Number") & " - '" & row("Name") & My.Resources.CustCommon.strSupplier & row("SupplierName") & My.Resources.CustCommon.strPriceFormula
            dt.Rows.Add(dtRow)
        Next

    End Sub
    ''' <summary>
    ''' The same joins as the price case, matched on Term_FormulaID. The different order in the
    ''' select list has no effect because columns are read by name.
    ''' </summary>
    Private Shared Sub FindFormulaOperationDefToSupplierTerm(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 t2.*, t1.Name, sm.SupplierName, t1.Number FROM OperationDefToSupplier t2 " +
            " JOIN OperationDef t1 on t1.OperationID = t2.OperationID " +
            " JOIN SupplierMaster sm on sm.SupplierID=t2.SupplierID " +
            " WHERE t2.Term_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "OperationDef"
            dtRow("MasterID") = row("OperationID")
            dtRow("DetailTable") = "OperationDefToSupplier"
            dtRow("DetailID") = row("ID")
            dtRow("Message") = My.Resources.CustCommon.strOperation & row("Number") & " - '" & row("Name") & My.Resources.CustCommon.strSupplier & row("SupplierName") & My.Resources.CustCommon.strTermFormula
            dt.Rows.Add(dtRow)
        Next

    End Sub

    ''' <summary>
    ''' Matches component filters on a route's input side. The route is the master via RouteDefID,
    ''' the link row is the detail, and the component appears by its raw ComponentID.
    ''' </summary>
    Private Shared Sub FindRouteInComponentFilterFotmula(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 r2i.*, r.Name " +
            " FROM RouteDef2InComponent r2i " +
            " JOIN RouteDef r on r.RouteID = r2i.RouteDefID " +
            " WHERE r2i.Filter_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "RouteDef"
            dtRow("MasterID") = row("RouteDefID")
            dtRow("DetailTable") = "RouteDef2InComponent"
            dtRow("DetailID") = row("ID")
            dtRow("Message") = My.Resources.CustCommon.strFilterFormula & row("ComponentID") & My.Resources.CustCommon.strInRoute & row("Name") & "'."
            dt.Rows.Add(dtRow)
        Next

    End Sub


    ''' <summary>
    ''' Mirror of the input-side helper for RouteDef2OutComponent; it builds the same message text.
    ''' </summary>
    Private Shared Sub FindRouteOutComponentFilterFotmula(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 r2o.*, r.Name " +
            " FROM RouteDef2OutComponent r2o " +
            " JOIN RouteDef r on r.RouteID = r2o.RouteDefID " +
            " WHERE r2o.Filter_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "RouteDef"
            dtRow("MasterID") = row("RouteDefID")
            dtRow("DetailTable") = "RouteDef2OutComponent"
            dtRow("DetailID") = row("ID")
            dtRow("Message") = My.Resources.CustCommon.strFilterFormula & row("ComponentID") & My.Resources.CustCommon.strInRoute & row("Name") & "'."
            dt.Rows.Add(dtRow)
        Next

    End Sub

    ''' <summary>
    ''' Matches the formula attached to a transition between two route operations. The LEFT JOINs
    ''' keep a structure row even when its route or either operation cannot be resolved, so such a
    ''' row is still listed, with those names missing from the message.
    ''' </summary>
    Private Shared Sub FindFormulaRouteDef(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 rds.ID, rd.Name as RouteName, od1.Name as Oper1Name, od1.Number as Oper1Number, od2.Name as Oper2Name, od2.Number as Oper2Number" +
            " FROM RouteDefStructure rds" +
            " LEFT JOIN RouteDefToOperDef rdod1 on rdod1.ID = rds.RouteDefOper1ID" +
            " LEFT JOIN OperationDef od1 on od1.OperationID=rdod1.OperDefID" +
            " LEFT JOIN RouteDefToOperDef rdod2 on rdod2.ID = rds.RouteDefOper2ID" +
            " LEFT JOIN OperationDef od2 on od2.OperationID=rdod2.OperDefID" +
            " LEFT JOIN RouteDef rd on rd.RouteID=rds.RouteID" +
            " WHERE FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "RouteDefStructure"
            dtRow("MasterID") = row("ID")
            dtRow("DetailTable") = ""
            dtRow("DetailID") = ""
            dtRow("Message") = My.Resources.CustCommon.strRoute & row("RouteName") & My.Resources.CustCommon.strOperPrehod & row("Oper1Number") & " - '" & row("Oper1Name") & My.Resources.CustCommon.strToOper & row("Oper2Number") & " - '" & row("Oper2Name") & "'"
            dt.Rows.Add(dtRow)
        Next
    End Sub

    ''' <summary>
    ''' Component classes are reported by ClassID, which serves as the master id and also appears in
    ''' the message. This one matches Filter_FormulaID.
    ''' </summary>
    Private Shared Sub FindFormulaCompGenInfoFilter(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 * FROM ComponentGenInfo WHERE Filter_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "ComponentGenInfo"
            dtRow("MasterID") = row("ClassID")
            dtRow("DetailTable") = ""
            dtRow("DetailID") = ""
            dtRow("Message") = My.Resources.CustCommon.strDetailClass & row("ClassID") & My.Resources.CustCommon.strFilterFormulaChoice
            dt.Rows.Add(dtRow)
        Next

    End Sub

    ''' <summary>
    ''' Same as the filter case but matches Incompatibility_FormulaID, with its own message suffix.
    ''' </summary>
    Private Shared Sub FindFormulaCompGenInfoIncompatibility(dt As DataTable, formulaID As Integer)
        Dim sql As String = "SELECT TOP 100 * FROM ComponentGenInfo WHERE Incompatibility_FormulaID=@PARAM0"
        Dim tbl As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, formulaID)
        For Each row As DataRow In tbl.Rows
            Dim dtRow As DataRow = dt.NewRow
            dtRow("MasterTable") = "ComponentGenInfo"
            dtRow("MasterID") = row("ClassID")
            dtRow("DetailTable") = ""
            dtRow("DetailID") = ""
            dtRow("Message") = My.Resources.CustCommon.strDetailClass & row("ClassID") & My.Resources.CustCommon.strIncopatFormula
            dt.Rows.Add(dtRow)
        Next

    End Sub

#End Region
End Class
