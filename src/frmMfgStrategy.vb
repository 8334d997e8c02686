' Lets the user pick a manufacturing lot strategy and a setup count strategy. On load, both combo
' boxes are bound to lists from CommonDAL, with the public fields' values preselected. OK copies
' the selections back into those fields, so callers set them before showing the form and read them
' afterwards.
Imports RKbaseCommon
Imports RKbaseControlLib

Public Class frmMfgStrategy
    Public SetupCountStrategy As CommonDAL.SetupCountStrategyEnum = CommonDAL.SetupCountStrategyEnum.Normal
    Public MfgLotStrategy As String = CommonRes.MfgLotStrategy

    Private Sub frmMfgStrategy_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            InitControls()
        Catch ex As Exception
            ShowErr(ex, "")
        End Try
    End Sub


    Private Sub InitControls()
        RKbaseUIHelper.BindComboBox(cboMfgLotStrategy, CommonDAL.GetMfgLotStrategy, "Name", "ID", MfgLotStrategy)
        RKbaseUIHelper.BindComboBox(cboSetupCountStrategy, CommonDAL.GetSetupCountStrategy, "Name", "ID", SetupCountStrategy)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' SelectedValue holds the bound "ID" column value, which is cast here to the enum.
        SetupCountStrategy = CType(cboSetupCountStrategy.SelectedValue, CommonDAL.SetupCountStrategyEnum)
        MfgLotStrategy = cboMfgLotStrategy.SelectedValue
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
