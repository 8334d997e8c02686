' Corrects an existing opening balance in GLYearEntity, or adds a new one, through a dialog. The
' caller fills the public properties before showing the form. On Load, InitControls builds the
' grid, then BindControls copies the properties into the controls and bindings. When AttrKey has
' one segment, BindControls also loads the related multi-dimension rows whose balances match.
' Editing the new quantity rescales the amount and unit price and copies them into those rows, and
' OK saves everything, or after Add inserts a new row once duplicates are checked.
Option Compare Text
Imports RKbaseCommon
Imports RKbaseControlLib
Public Class frmDimBegSldCorrection
    Public Property ID As Integer
    Public Property AccountKey As String
    Public Property AccountDescription As String
    Public Property AttrKey As String
    Public Property Unit As String
    Public Property QtyBal As Double
    Public Property AmountBal As Double
    Public Property AmountBalNew As Double
    Public Property QtyBalNew As Double
    Public Property CurrDate As Date
    Public Property EntityID As String
    Public Property CompanyID As Integer = 1
    Public Property UnitPrice As Double

    ''' <summary>
    ''' Holds the related rows shown in dgDim. It stays empty when AttrKey has several segments, so
    ''' the loops in btnOK_Click and txtQtyNew_TextChanged then run over no rows.
    ''' </summary>
    Dim tb As DataTable
    ''' <summary>
    ''' Stays True only while BindControls runs, so setting txtQtyNew there does not set off the
    ''' recalculation in txtQtyNew_TextChanged.
    ''' </summary>
    Dim mFlag As Boolean
    ''' <summary>
    ''' Set once by btnAdd_Click and never cleared, so OK switches from updating by ID to inserting
    ''' a new row.
    ''' </summary>
    Dim mAddMode As Boolean

    Private Sub frmDimBegSldCorrection_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InitControls()
        BindControls()
    End Sub

    Private Sub BindControls()
        mFlag = True
        txtDate.Text = Me.CurrDate.ToString("d")
        lkpAccKey.BindingText = AccountKey
        txtUnit.Text = Unit
        txtEntityID.Text = EntityID
        lkpDim.SelectedValue = JournalDetailAttributeCollection.FromAttrKey(AttrKey)
        txtQtyOld.Text = Me.QtyBal.ToString("n3")
        txtAmtOld.Text = Me.AmountBal.ToString("n2")
        txtQtyNew.Text = Me.QtyBal.ToString("0.000")
        QtyBalNew = QtyBal
        AmountBalNew = AmountBal
        ' The price is derived only for a quantity not near zero. For example, AmountBal 150 and
        ' QtyBal 3 give 50. Otherwise UnitPrice keeps whatever the caller set.
        If Math.Abs(QtyBal) > 0.000001 Then
            UnitPrice = AmountBal / QtyBal
        End If
        ' With OnPropertyChanged, each keystroke in these text boxes is parsed back into the bound
        ' property.
        txtQtyNew.DataBindings.Add("Text", Me, "QtyBalNew", True, DataSourceUpdateMode.OnPropertyChanged)
        txtAmtNew.DataBindings.Add("Text", Me, "AmountBalNew", True, DataSourceUpdateMode.OnPropertyChanged)
        txtPrice.DataBindings.Add("Text", Me, "UnitPrice", True, DataSourceUpdateMode.OnPropertyChanged, Nothing, "n5")
        tb = New DataTable
        ' The LIKE pattern and the <> test pick keys that contain this AttrKey but are not equal
        ' to it. The balances must agree within 0.000001, and a null CompanyID counts as 1. The
        ' QtyBalNew and AmountBalNew aliases start as copies of the old balances.
        If AttrKey.Split("|"c).Length = 1 Then
            Dim s = "select *,QtyBal as QtyBalNew,AmountBal as AmountBalNew from GLYearEntity 
                where Date=@PARAM0 and AccountKey=@PARAM1 and AttrKey like '%'+@PARAM2+'%' 
                and AttrKey<>@PARAM2 and abs(QtyBal-@PARAM3)<0.000001 and abs(AmountBal-@PARAM4)<0.000001 and isnull(CompanyID,1)=@PARAM5"
            tb = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(s, False, CurrDate, AccountKey, AttrKey, QtyBal, AmountBal, CompanyID)
            dgDim.DataSource = Me.tb
        End If
        mFlag = False
    End Sub

    Private Sub InitControls()
        ' Key, dimension and amount start read-only, and btnAdd_Click unlocks them. The grid
        ' columns bind by name to the fields of the tb query.
        lkpAccKey.ReadOnly = True
        lkpDim.Multiline = True
        lkpDim.ReadOnly = True
        txtAmtNew.ReadOnly = True

        dgDim.ReadOnly = True
        dgDim.AllowNew = False

        Dim col As RKbaseTextColumn
        col = New RKbaseTextColumn
        col.HeaderText = "Измерения"
        col.Name = "AttrKey"
        col.Width = 300
        col.DataPropertyName = "AttrKey"
        dgDim.Columns.Add(col)

        col = New RKbaseTextColumn
        col.HeaderText = "Количество старо"
        col.Name = "QtyBal"
        col.Width = 70
        col.DataPropertyName = "QtyBal"
        col.DefaultCellStyle.Format = "n2"
        dgDim.Columns.Add(col)

        col = New RKbaseTextColumn
        col.HeaderText = "Стойност старо"
        col.Name = "AmountBal"
        col.Width = 70
        col.DataPropertyName = "AmountBal"
        col.DefaultCellStyle.Format = "n2"
        dgDim.Columns.Add(col)

        col = New RKbaseTextColumn
        col.HeaderText = "Количество ново"
        col.Name = "QtyBalNew"
        col.Width = 70
        col.DataPropertyName = "QtyBalNew"
        col.DefaultCellStyle.Format = "n2"
        dgDim.Columns.Add(col)

        col = New RKbaseTextColumn
        col.HeaderText = "Стойност ново"
        col.Name = "AmountBalNew"
        col.Width = 70
        col.DataPropertyName = "AmountBalNew"
        col.DefaultCellStyle.Format = "n2"

        dgDim.Columns.Add(col)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Setting DialogResult to None keeps the dialog open when the user declines or a step
        ' fails.
        If MsgBox("Сигурни ли сте че искате да запишете промените?", MsgBoxStyle.YesNo, "RedKey") <> MsgBoxResult.Yes Then
            Me.DialogResult = System.Windows.Forms.DialogResult.None
            Return
        End If
        Try

            ' In edit mode one UPDATE statement writes the main row by ID and then each related
            ' row inside one transaction. If any statement fails, the Catch rolls back all of
            ' them.
            If Not Me.mAddMode Then
                Dim s = "update GLYearEntity set QtyBal=@PARAM1,AmountBal=@PARAM2 where ID=@PARAM0"
                MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(s, Me.ID, Me.QtyBalNew, Me.AmountBalNew)
                For Each r As DataRow In tb.Rows
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(s, r("ID"), r("QtyBalNew"), r("AmountBalNew"))
                Next
                MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()
            Else
                ' In add mode the key comes from the chosen dimensions, and the INSERT runs
                ' without BeginTransaction.
                Dim attrKey As String = RKbaseCommon.DimensionHelper.GetDimensionsAttrKey(Me.lkpDim.SelectedValue.ToDictionary)
                Dim accKey As String = CStr(Me.lkpAccKey.BindingText)
                ' Keys shorter than 14 characters are rejected before the database is touched.
                If accKey.Length < 14 Then
                    MsgBox("Невалидна счетовoдна сметка.", MsgBoxStyle.OkOnly, "RedKey")
                    Me.DialogResult = System.Windows.Forms.DialogResult.None
                    Return
                End If
                Dim s = "select count(*) from GLYearEntity where AccountKey=@PARAM0 and AttrKey=@PARAM1 and Date=@PARAM2 and isnull(CompanyID,1)=@PARAM3"
                ' Refuses a second balance with the same account, attribute key, date and company,
                ' where a null company counts as 1.
                Dim cnt As Integer = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(s, accKey, attrKey, CurrDate, CompanyID))
                If cnt >= 1 Then
                    MsgBox("Вече съществува начално салдо с тези параметри.", MsgBoxStyle.OkOnly, "RedKey")
                    Me.DialogResult = System.Windows.Forms.DialogResult.None
                    Return
                End If
                ' When the only dimension is AD_ENTITY, its value is also stored in the EntityID
                ' column.
                If Me.lkpDim.SelectedValue.Count = 1 AndAlso lkpDim.SelectedValue(0).AttrID = "AD_ENTITY" Then
                    s = "insert into GLYearEntity (Date,AccountKey,AttrKey,QtyBal,AmountBal,EntityID,CompanyID) 
values(@PARAM0,@PARAM1,@PARAM2,@PARAM3,@PARAM4,@PARAM5,@PARAM6)"
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(s, CurrDate, accKey, attrKey, Me.QtyBalNew, Me.AmountBalNew, Me.lkpDim.SelectedValue(0).Value, CompanyID)
                Else
                    s = "insert into GLYearEntity (Date,AccountKey,AttrKey,QtyBal,AmountBal,CompanyID) 
values(@PARAM0,@PARAM1,@PARAM2,@PARAM3,@PARAM4,@PARAM5)"
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(s, CurrDate, accKey, attrKey, Me.QtyBalNew, Me.AmountBalNew, CompanyID)
                End If
            End If
        Catch ex As Exception
            MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
            ErrHandler.LogErr(ex)
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End Try
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        If Me.mAddMode Then
            Return
        End If
        Me.lkpAccKey.ReadOnly = False
        Me.lkpDim.ReadOnly = False
        Me.mAddMode = True
        ' Empties the related rows, so the grid shows no rows for the new standalone balance.
        If Me.dgDim.DataSource IsNot Nothing Then CType(Me.dgDim.DataSource, DataTable).Clear()
        Me.QtyBalNew = 0
        Me.AmountBalNew = 0
        Me.txtQtyOld.Text = Nothing
        Me.txtAmtOld.Text = Nothing
        Me.txtQtyNew.Text = CStr(0.0)
        Me.txtAmtNew.Text = CStr(0.0)
        Me.txtAmtNew.ReadOnly = False
        Me.btnAdd.Enabled = False
    End Sub

    ''' <summary>
    ''' Also fires for txtEntityID. If the parse fails, newQty stays 0.
    ''' </summary>
    Private Sub txtQtyNew_TextChanged(sender As Object, e As EventArgs) Handles txtEntityID.TextChanged, txtQtyNew.TextChanged
        If Me.mFlag Then
            Return
        End If
        Dim newQty As Double
        If Me.mAddMode Then
            ' In add mode, only an account with unit BGN gets an automatic amount, equal to the
            ' quantity. For example, 120.5 gives an amount of 120.5 and a price of 1.
            If Me.txtUnit.Text = "BGN" Then
                If Double.TryParse(Me.txtQtyNew.Text, newQty) Then
                    Me.AmountBalNew = newQty
                ElseIf Me.txtQtyNew.Text = Nothing Then
                    Me.txtAmtNew.Text = Nothing
                End If
            End If
        Else
            ' Edit mode scales at the old average price, rounded to 2 decimals. For example,
            ' QtyBal 4 and AmountBal 10 with a new quantity of 6 give 15.00. Every related row
            ' receives the same new quantity and amount.
            If Double.TryParse(Me.txtQtyNew.Text, newQty) And ExternalFunc.afABS(Me.QtyBal) > 0.000001 Then
                Me.AmountBalNew = ExternalFunc.afRound(newQty * (Me.AmountBal / Me.QtyBal), 2)
                For Each r As DataRow In Me.tb.Rows
                    r("QtyBalNew") = newQty
                    r("AmountBalNew") = Me.AmountBalNew
                Next
            End If
        End If
        ' Leaves UnitPrice as it was when the quantity is zero or did not parse.
        If Math.Abs(newQty) > 0.000001 Then
            UnitPrice = Me.AmountBalNew / newQty
        End If
    End Sub

    Private Sub lkpAccKey_Validated(sender As Object, e As EventArgs) Handles lkpAccKey.Validated
        ' The unit is looked up only for a key of exactly 14 characters, using the chart of
        ' accounts for CurrDate's year. The account's Currency is preferred, and UnitCode is used
        ' when Currency is null.
        If CommonRes.GetStr(lkpAccKey.BindingText) <> Nothing AndAlso CommonRes.GetStr(lkpAccKey.BindingText).Length = 14 Then
            txtUnit.Text = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select isnull(Currency,UnitCode) from AccountMaster where AccountKey=@PARAM0 and Year=@PARAM1 And isnull(CompanyCode,1)=@PARAM2 ", lkpAccKey.BindingText, CurrDate.Year, CompanyID))
        Else
            txtUnit.Text = Nothing
        End If
    End Sub
End Class
