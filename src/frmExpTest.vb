' Runs a dialog that creates, edits or clones one formula row, lets the user build its expression
' text from tree lists of operators, functions, attributes, attribute values and constants, and
' test-evaluates it. Load runs in a fixed order: the lookup tables and trees are filled first,
' then the formula row is read or created, then controls are set up and bound to that row. Test
' evaluation goes through a CalcExp whose external-function event is answered from the constants
' and attribute tables loaded here, or from values the user types in. Saving writes the row inside
' a transaction, optionally logging a check-in, and copies name, text, description and ID into
' public fields for the caller. The expression box is recolored on every text change and its
' brackets are matched on every caret move, with a shared flag stopping the two handlers from
' re-entering each other.
Option Compare Text

Imports System.Runtime.InteropServices
Imports RKbaseCommon
Imports RKbaseControlLib
Imports System.Text.RegularExpressions

Public Class frmExpTest

    ''' <summary>
    ''' Win32 call that suspends redrawing of the given window; passing 0 turns redrawing back on,
    ''' which the highlight routines do in their Finally blocks.
    ''' </summary>
    Private Declare Function LockWindowUpdate Lib "user32" (ByVal hwndLock As IntPtr) As Long

    ''' <summary>
    ''' Read by LoadData and LoadEntity during Load, so it must be set before the form is shown to
    ''' take effect.
    ''' </summary>
    Private mCloneMode As Boolean
    ''' <summary>
    ''' The caller's value is combined in InitControls with the formula's lock state, so after Load
    ''' it can be True even if the caller set False.
    ''' </summary>
    Private mReadOnly As Boolean
    ''' <summary>
    ''' Zero or negative means a new formula; it is overwritten with the row's ID after each
    ''' successful save.
    ''' </summary>
    Private mFormulaID As Integer

    Public Property CloneMode As Boolean
        Get
            Return mCloneMode
        End Get
        Set(value As Boolean)
            mCloneMode = value
        End Set
    End Property

    Public Property [ReadOnly] As Boolean
        Get
            Return mReadOnly
        End Get
        Set(value As Boolean)
            mReadOnly = value
        End Set
    End Property

    Public Property FormulaID As Integer
        Get
            Return mFormulaID
        End Get
        Set(value As Integer)
            mFormulaID = value
        End Set
    End Property

    ''' <summary>
    ''' These three are output fields, filled from the saved row only when SaveChanges succeeds.
    ''' </summary>
    Public ExpressionText As String = ""
    Public ExpressionName As String = ""
    Public ExpressionDescr As String = ""

    ''' <summary>
    ''' Initial folder for a new formula only; loaded or cloned formulas keep their own FolderID.
    ''' </summary>
    Public FolderID As Integer

    ''' <summary>
    ''' Declared WithEvents so evaluate can call back into m_Calc_CalcExternalFunction for every
    ''' function it does not know itself.
    ''' </summary>
    Private WithEvents m_Calc As New CalcExp
    Private m_BaseCalc As New BaseFormulaCalc(MSSqlHelper.GlobalMSSqlHelper)

    ''' <summary>
    ''' Sorted by ID in LoadStaticData; that sort is what lets txtExp_MouseMove call FindRows with
    ''' an attribute ID.
    ''' </summary>
    Private AttrDetails As DataTable
    Private AttrValueSetValues As DataView
    Private AttrSets As DataView

    Private ConstData As DataTable
    ''' <summary>
    ''' Cache of parameter values typed in during one test run, keyed by the call text;
    ''' btnTest_Click replaces it each run.
    ''' </summary>
    Private ParamData As Hashtable

    Private dtFormula As DataTable
    Private mData As New DataSet

    ''' <summary>
    ''' Order matters: the trees need the static tables, and InitControls and BindControls both read
    ''' dtFormula.Rows(0), which only exists after LoadData.
    ''' </summary>
    Private Sub frmExpTest_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.LoadStaticData()
        Me.LoadData()
        Me.InitControls()
        Me.BindControls()
    End Sub

    Private Sub frmExpTest_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Me.txtExp.Focus()
    End Sub

    Private Sub InitControls()

        ' A locked formula is read-only unless it is permitted to the current user; for example
        ' Locked set and PermitChangesTo 5 stays editable for employee 5 but is read-only for
        ' everyone else or when PermitChangesTo is null.
        mReadOnly = mReadOnly _
            OrElse (CommonRes.GetBool(dtFormula.Rows(0)("Locked")) AndAlso (dtFormula.Rows(0)("PermitChangesTo") Is DBNull.Value OrElse CommonRes.GetInt(dtFormula.Rows(0)("PermitChangesTo")) <> CommonRes.GetInt(CommonRes.CurrentUser.EmployeeID)))

        Dim bCanGrant As Boolean = CommonDAL.CanGrantRights(CInt(CommonRes.CurrentUser.EmployeeID), "Formulas")

        ' The grant button hides once the formula is already permitted to someone (any value above
        ' 0), or when the user can neither grant formula rights nor has UserRights "Y".
        If CommonRes.GetInt(dtFormula.Rows(0)("PermitChangesTo")) > 0 OrElse (Not bCanGrant AndAlso CommonRes.CurrentUser.UserRights <> "Y") Then

            btnGrantRights.Visible = False

        End If

        ' Check-in is offered only to the employee the formula is currently permitted to.
        If dtFormula.Rows(0)("PermitChangesTo") Is DBNull.Value OrElse (CommonRes.GetInt(dtFormula.Rows(0)("PermitChangesTo")) <> CommonRes.GetInt(CommonRes.CurrentUser.EmployeeID)) Then

            btnCheckIn.Visible = False

        End If

        Me.txtExp.ReadOnly = mReadOnly
        Me.txtName.ReadOnly = mReadOnly
        Me.txtDescr.ReadOnly = mReadOnly

        Me.tlFolder.Enabled = Not mReadOnly

        Me.btnOK.Enabled = Not mReadOnly
        Me.btnSave.Enabled = Not mReadOnly

        Me.tvOper.Nodes(0).Expand()
        Me.tvFunc.Nodes(0).Expand()
        Me.tvSpec.Nodes(0).Expand()

        ' Tells the calculator which function names to treat as external, so they are routed to
        ' the CalcExternalFunction event.
        m_Calc.ExternalFunctions = BaseFormulaCalc.ALL_FUNC_NAMES

        RKbaseUIHelper.BindTreeList(Me.tlFolder, CommonDAL.GetAllFormulaFolders, "ID", "Name", "ParentID", dtFormula.Rows(0)("FolderID"))

    End Sub

    ''' <summary>
    ''' Puts dtFormula in mData, so EndCurrentEdit and the HasChanges check in FormClosing cover it.
    ''' </summary>
    Private Sub InitTables()

        mData.Tables.Add(dtFormula)

    End Sub

    Private Sub LoadData()

        'if we have no id then its a new entity
        If FormulaID <= 0 Then

            Me.NewEntity()

            Me.Text = My.Resources.CustCommon.strNewFormualCreate

        ElseIf Not Me.CloneMode Then

            Me.LoadEntity()

            ' Edit and clone both load the stored row; only the title prefix differs here, and
            ' LoadEntity makes the clone-specific changes.
            Me.Text = My.Resources.CustCommon.strEditFormula & dtFormula.Rows(0)("Name")
        Else

            Me.LoadEntity()

            Me.Text = My.Resources.CustCommon.strCloneFormula & dtFormula.Rows(0)("Name")

        End If

        Me.InitTables()

    End Sub

    Private Sub LoadEntity()

        dtFormula = CommonDAL.GetFormula(Me.FormulaID, True)

        If Me.CloneMode Then

            ' SetAdded works only on an unchanged row, so this must run right after the load; the
            ' later Update then inserts the row as a new record instead of updating the source.
            dtFormula.Rows(0).SetAdded()

            ' The copy starts without the source's lock or permitted editor, so InitControls does
            ' not make it read-only.
            dtFormula.Rows(0)("Locked") = DBNull.Value
            dtFormula.Rows(0)("PermitChangesTo") = DBNull.Value

        End If

    End Sub

    Private Sub NewEntity()

        dtFormula = CommonDAL.GetFormula(-1, True)

        ' The new row is appended to whatever the ID -1 query returns; the form reads Rows(0), so
        ' that query is expected to return no rows.
        Dim dr As DataRow = dtFormula.NewRow()

        dr("Name") = ""
        dr("FolderID") = FolderID
        dr("Text") = ""

        dtFormula.Rows.Add(dr)
    End Sub

    Private Sub BindControls()

        ' OnPropertyChanged writes each keystroke to the row at once, so the row and HasChanges
        ' follow the text boxes while typing.
        Me.txtName.DataBindings.Add("Text", dtFormula, "Name", True, DataSourceUpdateMode.OnPropertyChanged)
        Me.txtDescr.DataBindings.Add("Text", dtFormula, "Description", True, DataSourceUpdateMode.OnPropertyChanged)
        Me.txtExp.DataBindings.Add("Text", dtFormula, "Text", True, DataSourceUpdateMode.OnPropertyChanged)

        Me.tlFolder.DataBindings.Add("SelectedValue", dtFormula, "FolderID")

    End Sub

    ''' <summary>
    ''' Any failure while loading lookups or building the trees is shown and Load goes on, leaving
    ''' later trees unfilled.
    ''' </summary>
    Private Sub LoadStaticData()

        Try

            'this table defines the relationship between
            'the attriutes and the vsets
            Me.ConstData = CommonDAL.GetAllFormulaConstants

            Me.AttrDetails = CommonDAL.GetAttributeSetValues
            Me.AttrDetails.DefaultView.Sort = "ID"
            ' Second view over the same attribute values, keyed by value set, used by LoadValues
            ' to list one set's values.
            Me.AttrValueSetValues = New DataView(Me.AttrDetails, "", "AttrValueSetID", DataViewRowState.CurrentRows)

            ' Keyed by attribute ID, used by LoadValueSets to find the value sets of one
            ' attribute.
            Me.AttrSets = New DataView(CommonDAL.GetAttributeSets, "", "AttrID", DataViewRowState.CurrentRows)

            'next we have to bind the data to the vsets

            Me.LoadAttr()
            Me.LoadConst()
            Me.LoadAttrValue()
        Catch ex As Exception
            ErrHandler.ShowErr(ex)
        End Try

    End Sub

    Private Sub LoadAttr()

        'first we need to get the folders, then the attributes then build the folder tree the the atrribute tree
        Dim foldersData As DataTable = CommonDAL.GetAllAttributesFolders
        Dim attrData As DataTable = CommonDAL.GetAllAttributes
        Dim rootNode As TreeNode = Me.tvSpec.Nodes(0).Nodes("attr")

        Dim rootID As Integer
        Dim dr() As DataRow

        ' The root is the folder with no parent; if several exist only the first is used, and if
        ' none exist dr(0) throws into LoadStaticData's handler.
        dr = foldersData.Select("ParentID is null")
        rootID = CInt(dr(0)("ID"))

        Me.LoadAttrData(rootID, rootNode, attrData, foldersData)

    End Sub

    Private Sub LoadAttrValue()

        'first we need to get the folders, then the attributes then build the folder tree the the atrribute tree
        Dim foldersData As DataTable = CommonDAL.GetAllAttributesFolders
        Dim attrData As DataTable = CommonDAL.GetAllAttributes
        Dim rootNode As TreeNode = Me.tvSpec.Nodes(0).Nodes("value")

        Dim rootID As Integer
        Dim dr() As DataRow

        dr = foldersData.Select("ParentID is null")
        rootID = CInt(dr(0)("ID"))

        Me.LoadAttrValueData(rootID, rootNode, attrData, foldersData)

    End Sub

    ''' <summary>
    ''' Builds the tree depth first: child folders sorted by name, each filled recursively, then the
    ''' attributes of this folder, so folders always come before attributes at each level.
    ''' </summary>
    Private Sub LoadAttrData(ByVal folderID As Integer, _
                             ByVal parentNode As TreeNode, _
                             ByVal attrData As DataTable, _
                             ByVal folderData As DataTable)

        Dim folders() As DataRow
        Dim attrs() As DataRow
        Dim folder As DataRow
        Dim attr As DataRow
        Dim node As TreeNode

        'add the folders in our folder
        folders = folderData.Select("ParentID=" & CStr(folderID), "Name asc")
        For Each folder In folders

            node = New TreeNode
            node.Text = folder("Name").ToString
            node.ImageKey = "Folder"
            node.SelectedImageKey = "Folder"

            parentNode.Nodes.Add(node)

            Me.LoadAttrData(CInt(folder("ID")), node, attrData, folderData)

        Next

        'add any attributes in our folder
        attrs = attrData.Select("FolderID=" & CStr(folderID), "Name asc")
        For Each attr In attrs

            node = New TreeNode
            node.Text = attr("Name").ToString & " [" & attr("ID").ToString & "]"
            ' The tag is what a double-click inserts: the ID wrapped in double quotes, so ID 42
            ' inserts "42" with the quotes.
            node.Tag = """" & attr("ID").ToString & """"
            node.ImageKey = "Attr"
            node.SelectedImageKey = "Attr"
            parentNode.Nodes.Add(node)

        Next

    End Sub

    ''' <summary>
    ''' Same folder walk as LoadAttrData, but attribute nodes carry no tag and get their enum value
    ''' sets and values as children instead.
    ''' </summary>
    Private Sub LoadAttrValueData(ByVal folderID As Integer, _
                            ByVal parentNode As TreeNode, _
                            ByVal attrData As DataTable, _
                            ByVal folderData As DataTable)

        Dim folders() As DataRow
        Dim attrs() As DataRow
        Dim folder As DataRow
        Dim attr As DataRow
        Dim node As TreeNode

        'add the folders in our folder
        folders = folderData.Select("ParentID=" & CStr(folderID), "Name asc")
        For Each folder In folders

            node = New TreeNode
            node.Text = folder("Name").ToString
            node.ImageKey = "Folder"
            node.SelectedImageKey = "Folder"

            parentNode.Nodes.Add(node)

            Me.LoadAttrValueData(CInt(folder("ID")), node, attrData, folderData)

        Next

        'add any attributes in our folder
        attrs = attrData.Select("FolderID=" & CStr(folderID), "Name asc")
        For Each attr In attrs

            ' No Tag is set, so double-clicking the attribute itself inserts nothing; only the
            ' value leaves below it insert text.
            node = New TreeNode
            node.Text = attr("Name").ToString & " [" & attr("ID").ToString & "]"
            node.ImageKey = "Folder"
            node.SelectedImageKey = "Folder"
            parentNode.Nodes.Add(node)

            Me.LoadValueSets(CStr(attr("ID")), node)

        Next

    End Sub

    ''' <summary>
    ''' Only value sets flagged IsEnum get a node; other sets of the attribute are skipped.
    ''' </summary>
    Private Sub LoadValueSets(ByVal attrID As String, ByVal parentNode As TreeNode)

        Dim drvList() As DataRowView = AttrSets.FindRows(attrID)
        Dim drv As DataRowView
        Dim node As TreeNode

        For Each drv In drvList

            If Not CommonRes.GetBool(drv("IsEnum")) Then Continue For

            'this is a enum attr we have to show the values
            node = New TreeNode
            node.Text = CStr(drv("Name"))
            node.ImageKey = "Folder"
            node.SelectedImageKey = "Folder"
            parentNode.Nodes.Add(node)
            Me.LoadValues(CStr(drv("ID")), node)

        Next

    End Sub

    ''' <summary>
    ''' Each leaf shows the value with its description in brackets, e.g. Value Red and Description
    ''' Dark give "Red [Dark] ", and its tag is the value's unquoted ID.
    ''' </summary>
    Private Sub LoadValues(ByVal setID As String, ByVal parentNode As TreeNode)

        Dim drvList() As DataRowView = AttrValueSetValues.FindRows(setID)
        Dim drv As DataRowView
        Dim node As TreeNode

        For Each drv In drvList
            'this is a enum attr we have to show the values
            node = New TreeNode
            node.Text = CStr(drv("Value") & IIf(drv("Description").ToString = "", "", " [" & drv("Description") & "] "))
            node.Tag = drv("ID").ToString
            node.ImageKey = "Attr"
            node.SelectedImageKey = "Attr"
            parentNode.Nodes.Add(node)
        Next

    End Sub

    Private Sub LoadConst()

        'first we need to get the folders, then the attributes then build the folder tree the the atrribute tree
        Dim foldersData As DataTable = CommonDAL.GetAllFormulaConstantsFolders
        Dim rootNode As TreeNode = Me.tvSpec.Nodes(0).Nodes("const")

        Dim rootID As Integer
        Dim dr() As DataRow

        dr = foldersData.Select("ParentID is null")
        rootID = CInt(dr(0)("ID"))

        Me.LoadConstData(rootID, rootNode, foldersData)

    End Sub

    ''' <summary>
    ''' Same folder recursion as the attribute trees; constants in each folder are sorted by
    ''' Description rather than by name.
    ''' </summary>
    Private Sub LoadConstData(ByVal folderID As Integer, _
                              ByVal parentNode As TreeNode, _
                              ByVal folderData As DataTable)

        Dim folders() As DataRow
        Dim consts() As DataRow
        Dim folder As DataRow
        Dim constData As DataRow
        Dim node As TreeNode

        'add the folders in our folder
        folders = folderData.Select("ParentID=" & CStr(folderID), "Name asc")
        For Each folder In folders

            node = New TreeNode
            node.Text = folder("Name").ToString
            node.ImageKey = "Folder"
            node.SelectedImageKey = "Folder"

            parentNode.Nodes.Add(node)

            Me.LoadConstData(CInt(folder("ID")), node, folderData)

        Next

        'add any attributes in our folder
        consts = Me.ConstData.Select("FolderID=" & CStr(folderID), "Description asc")
        For Each constData In consts

            node = New TreeNode
            ' For example Description VAT, Name vat and Value 0.2 display as "VAT [vat]=0.2",
            ' while the tag inserts the quoted name "vat".
            node.Text = constData("Description").ToString & " [" & constData("Name").ToString & "]=" & constData("Value").ToString
            node.Tag = """" & constData("Name").ToString & """"
            node.ImageKey = "Const"
            node.SelectedImageKey = "Const"
            parentNode.Nodes.Add(node)

        Next

    End Sub

    Private Sub tvOper_NodeMouseDoubleClick(ByVal sender As Object, _
                                            ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvOper.NodeMouseDoubleClick

        ' Double-clicks do nothing in read-only mode, matching the read-only expression box.
        If mReadOnly Then Return

        Me.InsertExp(CStr(e.Node.Tag))

    End Sub

    Private Sub tvFunc_NodeMouseDoubleClick(ByVal sender As Object, _
                                            ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvFunc.NodeMouseDoubleClick
        If mReadOnly Then Return


        Me.InsertExp(CStr(e.Node.Tag))

    End Sub

    Private Sub tvSpec_NodeMouseDoubleClick(ByVal sender As Object, _
                                            ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvSpec.NodeMouseDoubleClick
        If mReadOnly Then Return

        Me.InsertExp(CStr(e.Node.Tag))

    End Sub

    ''' <summary>
    ''' Inserts the tag at the caret, trims trailing whitespace from the whole text and appends one
    ''' space; e.g. "1 + " with the caret at 4 and "42" in quotes gives "1 + "42" " and the caret at
    ''' 4 + 4 - 1 = 7.
    ''' </summary>
    Private Sub InsertExp(ByVal e As String)

        ' Folder nodes have no Tag, and CStr of Nothing gives Nothing, so they end here.
        If e Is Nothing OrElse e = "" Then Return

        Dim exp As String = Me.txtExp.Text
        Dim ss As Integer = Me.txtExp.SelectionStart

        exp = exp.Insert(ss, e).TrimEnd

        exp &= " " 'for esthetic reasons

        ' Setting Text raises TextChanged, which recolors keywords before the caret is moved.
        Me.txtExp.Text = exp

        Me.txtExp.SelectionStart = ss + e.Length - 1
        Me.txtExp.Focus()

    End Sub

    ''' <summary>
    ''' Returns True to go ahead with the save; when the formula is used anywhere, the usage dialog
    ''' decides.
    ''' </summary>
    Private Function ConfirmChange() As Boolean

        If frmFormulaUse.FindFormula(dtFormula.Rows(0)("ID")).Rows.Count = 0 Then Return True

        Using frm As New frmFormulaUse

        frm.FormulaID = CInt(dtFormula.Rows(0)("ID"))
        frm.ConfirmChangeMode = True
        frm.Init()

        Select Case frm.ShowDialog

            ' Ignore means the user accepts that every use of the formula changes.
            Case Windows.Forms.DialogResult.Ignore

                Return True

            Case Windows.Forms.DialogResult.Abort


                Return False

            ' Any other result marks the row as added, so the next save inserts a new record and,
            ' being Added, skips this check; this save stops by returning False.
            Case Else

                dtFormula.Rows(0).AcceptChanges()
                dtFormula.Rows(0).SetAdded()

                Return False

        End Select
        End Using

    End Function

    'saves the changes
    Private Function SaveChanges(Optional checkIn As Boolean = False) As Boolean

        ' Validation failures stop the save before any database work.
        If Not Me.ValidateChildren Then Return False

        Try

            ' Pushes pending control edits into the row so the similarity check and Update see the
            ' current values.
            Me.EndCurrentEdit()

            If CommonDAL.FindSimilarFormula(
                CommonRes.GetInt(dtFormula.Rows(0)("ID")),
                CommonRes.GetInt(dtFormula.Rows(0)("FolderID")),
                dtFormula.Rows(0)("Name").ToString, dtFormula.Rows(0)("Text").ToString) AndAlso
                MessageBox.Show("Сигурни ли сте че искате да запазите формулата, подобна формула вече съществува.",
                                                "TelrariaERP", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> Windows.Forms.DialogResult.Yes Then Return False

            ' CheckIn writes its log row inside the transaction below, so a later failure or
            ' refusal leaves no log row behind.

            If dtFormula.Rows(0).RowState = DataRowState.Modified AndAlso Not ConfirmChange() Then Return False

            dtFormula.Rows(0)("LastEditOn") = CommonRes.GetServerDate()
            dtFormula.Rows(0)("LastEditBy") = CommonRes.CurrentUser.EmployeeID

            ' The check-in log insert and the formula update commit or roll back together.
            MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()

            If checkIn Then Me.CheckIn()

            MSSqlHelper.GlobalMSSqlHelper.Update(dtFormula)
            MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()

            ExpressionDescr = dtFormula.Rows(0)("Description").ToString
            ExpressionName = dtFormula.Rows(0)("Name").ToString
            ExpressionText = dtFormula.Rows(0)("Text").ToString
            ' The ID is read back after Update, so a new row's ID is copied out as the row holds
            ' it after the update.
            FormulaID = CInt(dtFormula.Rows(0)("ID"))

            Return True

        Catch ex As Exception

            ' Rolls back on any exception, including ones raised before BeginTransaction ran.
            MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
            ErrHandler.ShowErr(ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Ends pending binding edits for every table in mData, so edits still being typed count as
    ''' changes.
    ''' </summary>
    Private Sub EndCurrentEdit()

        If Me.mData Is Nothing Then Return

        For Each dt As DataTable In Me.mData.Tables

            Me.BindingContext(dt).EndCurrentEdit()

        Next

    End Sub


    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click

        Dim res As Object

        Try

            ' An unbalanced expression is rejected before evaluation.
            If Not m_Calc.CheckBrackets(Me.txtExp.Text) Then
                MessageBox.Show(My.Resources.CustCommon.strUnbalancedParanteses, "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            'initiailaze the parameters data
            Me.ParamData = New Hashtable

            res = m_Calc.evaluate(Me.txtExp.Text)

            Me.txtResult.Text = CStr(res)

        Catch ex As Exception

            ErrHandler.ShowErr(ex)

        End Try

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        Try

            If Not mReadOnly Then

                ' An empty name falls back to a resource text, and an empty description then falls
                ' back to the final name.
                dtFormula.Rows(0)("Name") = IIf(String.IsNullOrEmpty(txtName.Text), My.Resources.CustCommon.strFormula, txtName.Text)
                dtFormula.Rows(0)("Description") = IIf(String.IsNullOrEmpty(txtDescr.Text), dtFormula.Rows(0)("Name"), txtDescr.Text)

                If Not Me.SaveChanges() Then Return

                Me.DialogResult = DialogResult.OK
                Me.Close()

            Else

                Me.DialogResult = DialogResult.OK
                Me.Close()

            End If

        Catch ex As Exception
            ErrHandler.ShowErr(ex)
        End Try

    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Try

            If Not mReadOnly Then
                dtFormula.Rows(0)("Name") = IIf(String.IsNullOrEmpty(txtName.Text), My.Resources.CustCommon.strFormula, txtName.Text)
                dtFormula.Rows(0)("Description") = IIf(String.IsNullOrEmpty(txtDescr.Text), dtFormula.Rows(0)("Name"), txtDescr.Text)
            End If

            ' Saves without closing; the result is ignored because SaveChanges already shows its
            ' own errors.
            Me.SaveChanges()

        Catch ex As Exception
            ErrHandler.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' With Option Compare Text the name checks ignore case, so CONSTVALUE and ConstValue both
    ''' match.
    ''' </summary>
    Private Sub m_Calc_CalcExternalFunction(ByVal e As CalcExternalFunctionEventArgs) Handles m_Calc.CalcExternalFunction

        Dim paramName As String
        Dim delim As String = ""

        If e.FuncName = "constvalue" Then
            ' Only the first argument is used by each of these built-ins.
            e.Result = m_BaseCalc.Calc_ConstValue(ConstData, e.FuncArgs(0).ToString)
        ElseIf e.FuncName = "v" Then
            e.Result = m_BaseCalc.Calc_AttrValueByID(AttrDetails, CInt(e.FuncArgs(0).ToString))
        ElseIf e.FuncName = "currencyrate" Then
            e.Result = m_BaseCalc.Calc_CurrencyRate(e.FuncArgs(0).ToString)
        ElseIf e.FuncName = "currencyratebuy" Then
            e.Result = m_BaseCalc.Calc_CurrencyRateBuy(e.FuncArgs(0).ToString)
        ElseIf e.FuncName = "currencyratesell" Then
            e.Result = m_BaseCalc.Calc_CurrencyRateSell(e.FuncArgs(0).ToString)
        Else

            'all other external functions are params
            paramName = e.FuncName & "("

            For Each a As Object In e.FuncArgs
                paramName &= delim & a.ToString
                delim = ", "
            Next

            paramName &= ")"

            If Me.ParamData.ContainsKey(paramName) Then

                ' A parameter that occurs several times in one expression is asked for only once
                ' per test run.
                e.Result = Me.ParamData(paramName)

            Else

                Dim val As String = InputBox(paramName, My.Resources.CustCommon.strEnterFunctionValue)

                ' An empty answer is not cached and leaves Result unset, so the same call prompts
                ' again.
                If val <> "" Then
                    Me.ParamData.Add(paramName, val)
                    e.Result = val
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs on every close, including after OK or Cancel, so unsaved edits always get this prompt.
    ''' </summary>
    Private Sub frmExpTest_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Try

            Me.EndCurrentEdit()
            If mData.HasChanges Then
                Select Case MessageBox.Show(My.Resources.CustCommon.strSaveChanges, "DraroVo", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                    Case Windows.Forms.DialogResult.No
                        Me.DialogResult = Windows.Forms.DialogResult.Cancel
                    Case Windows.Forms.DialogResult.Yes
                        ' A failed save keeps the form open so the edits are not lost.
                        If Not Me.SaveChanges Then e.Cancel = True
                    Case Windows.Forms.DialogResult.Cancel
                        e.Cancel = True
                End Select
            End If

        Catch ex As Exception
            ErrHandler.ShowErr(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Re-entrancy guard: the Select and SelectAll calls inside the highlighters raise
    ''' SelectionChanged and TextChanged events, which return early while this is set.
    ''' </summary>
    Dim mSelectionChangedFlag = False

    ''' <summary>
    ''' Recolors the whole box: all text black, the first unquoted whole-word occurrence of each
    ''' keyword blue, then certain characters red.
    ''' </summary>
    Private Sub ShowKeyWords()

        'don't do anything if the select routine is running
        If mSelectionChangedFlag Then
            Return
        End If

        Dim Keywords As List(Of String)
        Dim keyword As String
        Dim s, i, c As Integer

        Try

            mSelectionChangedFlag = True

            'need to disable the repaint of the textbox,
            'else we'll lose the focus
            LockWindowUpdate(Me.txtExp.Handle)

            ' save the actual cursor selection
            s = Me.txtExp.SelectionStart

            'select all text and color it black
            Me.txtExp.SelectAll()
            Me.txtExp.SelectionColor = Color.Black

            'now go through all keywords and color them in blue
            'search always starts from last pos to prevent endless loops
            'since a keyword like "If" would also colorize the "If" in "Diff"
            c = 0
            ' The keyword list comes from tokenizing the current text, so only keywords the
            ' calculator finds in it are searched for.
            m_Calc.DoTokens(Me.txtExp.Text)
            Keywords = m_Calc.GetKeywords
            ' c is set once here and carries over between keywords, so each keyword's search
            ' starts where the previous one stopped.
            c = 0
            For Each keyword In Keywords
                Do
                    'figure out whether a keyword was found - note that last parameter is "WholeWord" - otherwise
                    'parts of a word (for example if in "Diff") would be viewed as statement as well
                    i = Me.txtExp.Find(keyword, c, RichTextBoxFinds.WholeWord)
                    'exit the loop if last position in the text was reached
                    If c >= Me.txtExp.Text.Length Then
                        Exit Do
                    End If
                    'If a Keyword was found...
                    If i >= 0 Then
                        ' An odd number of double quotes before the match means it lies inside a
                        ' quoted literal, e.g. in "if" + x the if at index 1 has one quote before
                        ' it and stays black.
                        If CommonRes.NumberOfOccurrence(Me.txtExp.Text, """", 0, i) Mod 2 = 0 Then
                            'color it blue
                            Me.txtExp.Select(i, keyword.Length)
                            Me.txtExp.SelectionColor = Color.Blue
                            'set new start position (last found keyword plus length of keyword)
                            c = i + keyword.Length
                            'exit search and continue with next keyword
                            Exit Do
                        Else
                            ' A quoted match is skipped and the search goes on after it.
                            c = i + keyword.Length
                        End If

                        'If no keyword was found, exit current search
                    Else
                        Exit Do
                    End If
                Loop

            Next




            ' Find special character 
            For i = 0 To Me.txtExp.Text.Length - 1
                Dim c1 As Char = Me.txtExp.Text.Chars(i)
                ' Characters whose Asc code is 192 to 255 are colored red.
                If Asc(c1) > 191 And Asc(c1) < 256 Then
                    Me.txtExp.Select(i, 1)
                    Me.txtExp.SelectionColor = Color.Red
                End If
            Next i


            'Restore the cursor selection
            Me.txtExp.SelectionStart = s
            Me.txtExp.SelectionLength = 0

        Catch e As Exception

        Finally

            LockWindowUpdate(0)
            mSelectionChangedFlag = False

        End Try

    End Sub

    ''' <summary>
    ''' Highlights the bracket under the caret and its partner light gray, or marks it pink if no
    ''' partner exists.
    ''' </summary>
    Private Sub ShowRelatedBrackets()
        'ALso, for easy programming of expressions, users must be able 
        'to see which left and right brackets are bounded together, kind 
        'this matching bracket highlighting. Means that when a user puts the 
        'curser on a left bracket, the corresponding right bracket should be highlighted. 
        'And if Experssion is more than one line, when the user clicks on the last line's 
        'right bracket, then the corresponding left bracket must be highlighted.


        Dim s As Integer, c As Integer, i As Integer
        Dim s1 As Integer


        'don't do anything if the select routine is running
        If mSelectionChangedFlag Then
            Return
        End If

        'don't do anything if we selected something
        If Me.txtExp.SelectionType <> 0 Then
            Return
        End If

        Try

            mSelectionChangedFlag = True

            'need to disable the repaint of the textbox,
            'else we'll lose the focus
            LockWindowUpdate(Me.txtExp.Handle)

            'save current selection
            s = Me.txtExp.SelectionStart

            'if we are at the end of the string - do nothing
            If s >= Me.txtExp.Text.Length Then
                ' Return still runs the Finally block, so redraw and the flag are restored.
                Return
            End If

            'process first char
            s1 = s
            Select Case Me.txtExp.Text.Chars(s1)
                Case "(", ")"

                    ' Reset background color to eliminate previous finding
                    Me.txtExp.SelectAll()
                    Me.txtExp.SelectionBackColor = SystemColors.Window


                    'set direction depending on first char
                    i = IIf((Me.txtExp.Text.Chars(s1) = "("), 1, -1)

                    'define search pos, the loop and bracket counter
                    c = s1 + i
                    ' s1 becomes the depth counter; e.g. in "(a(b))" from index 0 it goes 1, 2 at
                    ' index 2, 1 at 4, 0 at 5, leaving c at 6 and the match at c - i = 5.
                    s1 = i

                    'seach the matching bracket
                    Do While c >= 0 And c < Me.txtExp.Text.Length And s1 <> 0
                        If Me.txtExp.Text.Chars(c) = "(" Then s1 += 1
                        If Me.txtExp.Text.Chars(c) = ")" Then s1 -= 1
                        c += i
                    Loop

                    'if we found it...
                    If s1 = 0 Then

                        'mark first bracket
                        Me.txtExp.Select(s, 1)
                        Me.txtExp.SelectionBackColor = Color.LightGray

                        'mark second bracket
                        Me.txtExp.Select(c - i, 1)
                        Me.txtExp.SelectionBackColor = Color.LightGray

                        'if we did not find it...
                    Else

                        'mark first bracket as error
                        Me.txtExp.Select(s, 1)
                        Me.txtExp.SelectionBackColor = Color.LightPink

                    End If

                    'restore previous selection
                    Me.txtExp.SelectionStart = s
                    Me.txtExp.SelectionLength = 0

                Case Else

                    ' Caret off a bracket resets the control's back color; no match is searched.
                    Me.txtExp.BackColor = SystemColors.Window

            End Select

        Catch e As Exception

        Finally

            LockWindowUpdate(0)
            mSelectionChangedFlag = False

        End Try

    End Sub

    ''' <summary>
    ''' Every text change recolors the whole expression, including changes made by InsertExp.
    ''' </summary>
    Private Sub txtExp_TextChanged(sender As Object, e As EventArgs) Handles txtExp.TextChanged

        Me.ShowKeyWords()

    End Sub

    Private Sub txtExp_SelectionChanged(sender As Object, e As EventArgs) Handles txtExp.SelectionChanged

        Me.ShowRelatedBrackets()

    End Sub

    Private Sub txtExp_MouseMove(sender As Object, e As MouseEventArgs) Handles txtExp.MouseMove

        ' Shows the attribute under the mouse when the pointer is inside a V(number) call.
        Dim pos As Integer = Me.txtExp.GetCharIndexFromPosition(e.Location)
        Dim attrID As Integer

        attrID = 0
        Dim regX As Regex = New Regex("\bV\((?<ID>\d+)\)",
                                      RegexOptions.IgnoreCase Or RegexOptions.Multiline)
        Dim ms As MatchCollection = regX.Matches(Me.txtExp.Text)

        For Each m As Match In ms
            ' The pointer must lie strictly inside the match; e.g. V(12) at index 2 with length 5
            ' matches pointer positions 3 to 6.
            If m.Index < pos And (m.Index + m.Length) > pos Then
                attrID = CommonRes.GetInt(m.Groups("ID").Value)
                Exit For
            End If
        Next

        If attrID = 0 Then
            Me.lblAttribute.Text = ""
        Else
            Dim drv() As DataRowView = Me.AttrDetails.DefaultView.FindRows(attrID)
            If drv.Length = 0 Then
                Me.lblAttribute.Text = ""
            Else
                Me.lblAttribute.Text = drv(0)("Value") &
                        IIf(drv(0)("Description").ToString = "", "", " [" & drv(0)("Description") & "]")

            End If
        End If

    End Sub

    Private Sub btnGrantRights_Click(sender As Object, e As EventArgs) Handles btnGrantRights.Click

        Dim frmGrant As New frmGrantRights

        frmGrant.CurrentEntityType = frmGrantRights.EntityType.Formula
        frmGrant.EntityID = FormulaID

        If frmGrant.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' After rights are granted, the button is disabled so it cannot be used again in this
            ' session.
            btnGrantRights.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Must run inside SaveChanges' transaction, before Update, so the log row and the cleared
    ''' PermitChangesTo are committed together.
    ''' </summary>
    Private Sub CheckIn()

        Dim strSQL As String = "INSERT INTO LogChangesInProd([Type], EntityID, ChangedBy, ChangedOn, CurrentStatus) VALUES('FORMULA', @PARAM0, @PARAM1, @PARAM2, 'UPDATE')"

        ' The log time is the local Date.Now, while LastEditOn comes from the server date.
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(strSQL, dtFormula.Rows(0)("ID"), CommonRes.CurrentUser.EmployeeID, Date.Now)

        ' Clearing the permitted editor releases the formula; the Update that follows writes this
        ' value.
        dtFormula.Rows(0)("PermitChangesTo") = DBNull.Value

    End Sub

    Private Sub btnCheckIn_Click(sender As Object, e As EventArgs) Handles btnCheckIn.Click

        If MessageBox.Show("Сигурни ли сте че искате да запишете промените и да върнете изделието от редакция?",
                           "DraroVo", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

            ' Setting DialogResult closes a modal dialog, and this happens only when the save
            ' succeeds.
            If Me.SaveChanges(True) Then Me.DialogResult = Windows.Forms.DialogResult.OK

        End If

    End Sub

    ''' <summary>
    ''' Close still raises FormClosing, which asks about unsaved changes and may keep the form open.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

End Class
