' Binds one of four folder data tables, chosen by Mode, to this form's controls, and writes that
' table back to the database when OK is pressed. BindControls wires only the active mode's
' controls; in Components mode it also fills name text boxes from row 0 and loads the
' account-group drop-downs. SaveChanges validates the controls, ends pending edits, then updates
' the active table inside a transaction, rolling back and showing the error if anything throws.
' The Validated handlers refresh the component name boxes that BindControls first filled, so the
' shown names follow IDs the user edits.
Imports RKbaseCommon

Partial Public Class frmFolderProperties
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Values are implicit after Materials = 0, so Instruments is 1, Mesurments 2 and Components 3.
    ''' </summary>
    Enum FolderMode As Integer
        Materials = 0
        Instruments
        Mesurments
        Components
    End Enum

    ''' <summary>
    ''' Each Add call here creates a new binding, so calling this twice for the same Mode would bind
    ''' the same control property again, which WinForms rejects with an exception.
    ''' </summary>
    Private Sub BindControls()
        Select Case Mode
            Case FolderMode.Instruments
                txtInstrumentMask.DataBindings.Add("Text", mInstrument, "Mask")
                lkMatlAcc3.DataBindings.Add("BindingText", mInstrument, "MaterialsAccKey")
                lkIncomeAcc3.DataBindings.Add("BindingText", mInstrument, "IncomeAccKey")
                lkProdAcc3.DataBindings.Add("BindingText", mInstrument, "ProductionAccKey")
                lkExpMatlAcc3.DataBindings.Add("BindingText", mInstrument, "ExpMatlAccKey")
                lkExpMainAcc3.DataBindings.Add("BindingText", mInstrument, "ExpMainAccKey")
                lkpInstWrhID.DataBindings.Add("Text", mInstrument, "SentToScrapWrhID")
                ' Values are written back to the column when the control validates, which
                ' SaveChanges forces through ValidateChildren.
                lkpProductCategory3.DataBindings.Add("BindingText", mInstrument, "ProductCategoryID", True, DataSourceUpdateMode.OnValidation)
                ' Formatting is enabled so the column value is converted to the Boolean the check
                ' box needs.
                chkInstContr.DataBindings.Add("Checked", mInstrument, "Controllable", True)
                ' The product group control is bound only when the SupportProductGroup setting is
                ' on; otherwise it stays unbound and its column is not edited here.
                If RKbaseCommon.CommonRes.SettingBool("SupportProductGroup") Then
                    lkpProductGroup3.DataBindings.Add("BindingText", mInstrument, "ProductGroupID", True, DataSourceUpdateMode.OnValidation)
                End If

            Case FolderMode.Materials
                txtMaterialMask.DataBindings.Add("Text", mMaterial, "Mask")
                lkMatlAcc2.DataBindings.Add("BindingText", mMaterial, "MaterialsAccKey")
                lkIncomeAcc2.DataBindings.Add("BindingText", mMaterial, "IncomeAccKey")
                lkExpMainAcc2.DataBindings.Add("BindingText", mMaterial, "ExpMainAccKey")
                lkExpMatlAcc2.DataBindings.Add("BindingText", mMaterial, "ExpMatlAccKey")
                lkpMatlWrhID.DataBindings.Add("Text", mMaterial, "SentToScrapWrhID")
                chkMatlContr.DataBindings.Add("Checked", mMaterial, "Controllable", True)
                lkpProductCategory2.DataBindings.Add("BindingText", mMaterial, "ProductCategoryID", True, DataSourceUpdateMode.OnValidation)
                If RKbaseCommon.CommonRes.SettingBool("SupportProductGroup") Then
                    lkpProductGroup2.DataBindings.Add("BindingText", mMaterial, "ProductGroupID", True, DataSourceUpdateMode.OnValidation)
                End If
            Case FolderMode.Mesurments
                lkMatlAcc4.DataBindings.Add("BindingText", mMesurment, "MaterialsAccKey")
                lkIncomeAcc4.DataBindings.Add("BindingText", mMesurment, "IncomeAccKey")
                lkProdAcc4.DataBindings.Add("BindingText", mMesurment, "ProductionAccKey")
                lkExpMatlAcc4.DataBindings.Add("BindingText", mMesurment, "ExpMatlAccKey")
                lkExpMainAcc4.DataBindings.Add("BindingText", mMesurment, "ExpMainAccKey")
                txtMesurmentMask.DataBindings.Add("Text", mMesurment, "Mask")
                lkpMInstWrhID.DataBindings.Add("Text", mMesurment, "SentToScrapWrhID")
                chkMInstContr.DataBindings.Add("Checked", mMesurment, "Controllable", True)
                lkpProductCategory4.DataBindings.Add("BindingText", mMesurment, "ProductCategoryID", True, DataSourceUpdateMode.OnValidation)
                If RKbaseCommon.CommonRes.SettingBool("SupportProductGroup") Then
                    lkpProductGroup4.DataBindings.Add("BindingText", mMesurment, "ProductGroupID", True, DataSourceUpdateMode.OnValidation)
                End If
            ' Components mode binds more account columns than the other modes, and each account
            ' key gets a formula selector beside its lookup.
            Case FolderMode.Components
                lkIncomeAcc1.DataBindings.Add("BindingText", mComponent, "IncomeAccKey")
                lkMatlAcc1.DataBindings.Add("BindingText", mComponent, "MaterialsAccKey")
                lkProdAcc1.DataBindings.Add("BindingText", mComponent, "ProductionAccKey")
                lkStockAcc1.DataBindings.Add("BindingText", mComponent, "StockAccKey")
                lkExpMatlAccKey1.DataBindings.Add("BindingText", mComponent, "ExpMatlAccKey")
                lkExpMainAccKey1.DataBindings.Add("BindingText", mComponent, "ExpMainAccKey")
                lkExpSalaryAccKey.DataBindings.Add("BindingText", mComponent, "ExpSalaryAccKey")
                lkExpCoopAccKey.DataBindings.Add("BindingText", mComponent, "ExpCoopAccKey")
                ' Each formula selector is bound to the column named after its account key plus
                ' "_FormulaID", so IncomeAccKey pairs with IncomeAccKey_FormulaID.
                flIncomeAcc1.DataBindings.Add("SelectedValue", mComponent, "IncomeAccKey_FormulaID")
                flMatlAcc1.DataBindings.Add("SelectedValue", mComponent, "MaterialsAccKey_FormulaID")
                flProdAcc1.DataBindings.Add("SelectedValue", mComponent, "ProductionAccKey_FormulaID")
                flStockAcc1.DataBindings.Add("SelectedValue", mComponent, "StockAccKey_FormulaID")
                flExpMatlAcc1.DataBindings.Add("SelectedValue", mComponent, "ExpMatlAccKey_FormulaID")
                flExpMainAcc1.DataBindings.Add("SelectedValue", mComponent, "ExpMainAccKey_FormulaID")
                flExpSalaryAccKey.DataBindings.Add("SelectedValue", mComponent, "ExpSalaryAccKey_FormulaID")
                flExpCoopAccKey.DataBindings.Add("SelectedValue", mComponent, "ExpCoopAccKey_FormulaID")
                ' The lookup holds only the ID, so the name box is filled here from row 0, and
                ' lkpCompWrhID_Validated refreshes it later; mComponent must have at least one row
                ' or Rows(0) throws.
                lkpCompWrhID.SetBinding(mComponent, "SentToScrapWrhID", "")
                txtWarehouseName.Text = CommonDAL.GetWarehouseName(RKbaseCommon.CommonRes.GetInt(mComponent.Rows(0).Item("SentToScrapWrhID")))
                chkCompContr.DataBindings.Add("Checked", mComponent, "Controllable", True)
                lkpProductCategory.SetBinding(mComponent, "ProductCategoryID", "")
                txtProductCategory.Text = CommonDAL.GetProductCategoryName(RKbaseCommon.CommonRes.GetInt(mComponent.Rows(0).Item("ProductCategoryID")))
                txtFolderID.Text = FolderID
                If RKbaseCommon.CommonRes.SettingBool("SupportProductGroup") Then
                    lkpProductGroup.SetBinding(mComponent, "ProductGroupID", "")
                    txtProductGroup.Text = CommonDAL.GetProductGroupName(RKbaseCommon.CommonRes.GetInt(mComponent.Rows(0).Item("ProductGroupID")))
                End If
                lkpExpDistribAccKey.DataBindings.Add("BindingText", mComponent, "ExpDistribAccKey")
                lkpExpAdminAccKey.DataBindings.Add("BindingText", mComponent, "ExpAdminAccKey")
                lkpExpSalesAccKey.DataBindings.Add("BindingText", mComponent, "ExpSalesAccKey")
                ' One query supplies the account groups for both group drop-downs.
                Dim mGrpList As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select ID,Name from AccGroup", False)
                ' An all-null row lets a group be left empty; DataView sorts nulls first, so the
                ' blank entry is at the top of the ID-sorted list.
                mGrpList.Rows.Add(DBNull.Value, DBNull.Value)
                mGrpList.DefaultView.Sort = "ID"
                drdExpDistribGroup.DataSource = mGrpList
                drdExpDistribGroup.ValueMember = "ID"
                drdExpDistribGroup.DisplayMember = "Name"
                drdExpDistribGroup.DataBindings.Add("SelectedValue", mComponent, "ExpDistribAccGroupID")

                ' The second drop-down gets its own copy, because two controls bound to the same
                ' DataTable share one currency manager in the form's BindingContext and selecting
                ' in one would move the other.
                drdExpSalaryGroup.DataSource = mGrpList.Copy
                drdExpSalaryGroup.ValueMember = "ID"
                drdExpSalaryGroup.DisplayMember = "Name"
                drdExpSalaryGroup.DataBindings.Add("SelectedValue", mComponent, "ExpSalaryAccGroupID")

        End Select

        ' The folder ID is appended to the existing caption, so caption X with FolderID 12 becomes
        ' "X (12)".
        Me.Text = String.Format("{0} ({1})", Me.Text, FolderID)
    End Sub

    ''' <summary>
    ''' Returns True when the active Mode's table was updated and committed, and False after a
    ''' rollback, with the error already shown to the user.
    ''' </summary>
    Private Function SaveChanges() As Boolean

        Dim bResult = True
        Try
            ' Validation must come first: it pushes the values of OnValidation bindings into the
            ' tables and runs the Validated handlers.
            Me.ValidateChildren()
            ' Commits any edit still pending on the current row, so Update sees the user's
            ' changes.
            EndCurrentEdit()


            ' The transaction starts before Update, so a failure during Update can be rolled back
            ' in the Catch.
            MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()

            Select Case Mode
                Case FolderMode.Instruments
                    MSSqlHelper.GlobalMSSqlHelper.Update(mInstrument)
                Case FolderMode.Materials
                    MSSqlHelper.GlobalMSSqlHelper.Update(mMaterial)
                Case FolderMode.Mesurments
                    MSSqlHelper.GlobalMSSqlHelper.Update(mMesurment)
                Case FolderMode.Components
                    MSSqlHelper.GlobalMSSqlHelper.Update(mComponent)
            End Select
            MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()

            bResult = True
        Catch ex As Exception
            MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
            RKbaseCommon.ErrHandler.ShowErr(ex, "")
            bResult = False
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Ends edits on all four tables, whatever the current Mode is.
    ''' </summary>
    Private Sub EndCurrentEdit()
        BindingContext(mInstrument).EndCurrentEdit()
        BindingContext(mMesurment).EndCurrentEdit()
        BindingContext(mMaterial).EndCurrentEdit()
        BindingContext(mComponent).EndCurrentEdit()
    End Sub

    ''' <summary>
    ''' DialogResult is set only on success, so a modal dialog stays open after a failed save and
    ''' the user can correct the values and retry.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If SaveChanges() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Closes the dialog without calling SaveChanges, so nothing is written to the database.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' After the category ID is validated, its text is turned into an integer with GetInt and the
    ''' matching name is looked up; a failed lookup is only reported, because Validated runs after
    ''' validation has already passed.
    ''' </summary>
    Private Sub lkpProductCategory_Validated(sender As Object, e As EventArgs) Handles lkpProductCategory.Validated
        Try
            txtProductCategory.Text = CommonDAL.GetProductCategoryName(RKbaseCommon.CommonRes.GetInt(lkpProductCategory.Text))
        Catch ex As Exception
            RKbaseCommon.ErrHandler.ShowErr(ex, "")
        End Try

    End Sub
    ''' <summary>
    ''' Same pattern as the category handler, applied to the product group lookup and its name box.
    ''' </summary>
    Private Sub lkpProductGroup_Validated(sender As Object, e As EventArgs) Handles lkpProductGroup.Validated
        Try
            txtProductGroup.Text = CommonDAL.GetProductGroupName(RKbaseCommon.CommonRes.GetInt(lkpProductGroup.Text))
        Catch ex As Exception
            RKbaseCommon.ErrHandler.ShowErr(ex, "")
        End Try

    End Sub
    ''' <summary>
    ''' Same pattern again, keeping the warehouse name in step with the ID typed into the lookup.
    ''' </summary>
    Private Sub lkpCompWrhID_Validated(sender As Object, e As EventArgs) Handles lkpCompWrhID.Validated
        Try
            txtWarehouseName.Text = CommonDAL.GetWarehouseName(RKbaseCommon.CommonRes.GetInt(lkpCompWrhID.Text))
        Catch ex As Exception
            RKbaseCommon.ErrHandler.ShowErr(ex, "")
        End Try

    End Sub
End Class
