<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStartPay
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStartPay))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.cmbPaymentType = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtStartDate = New RKbaseControlLib.RKbaseDatePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lkpBankAcc = New RKbaseControlLib.RKbaseLookup()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtIBAN = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtBIC = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtBank = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtRate = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lkCashAcc = New RKbaseControlLib.RKbaseLookupM()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtCashAccName = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        '
        'cmbPaymentType
        '
        Me.cmbPaymentType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPaymentType.FormattingEnabled = True
        resources.ApplyResources(Me.cmbPaymentType, "cmbPaymentType")
        Me.cmbPaymentType.Name = "cmbPaymentType"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'dtStartDate
        '
        Me.dtStartDate._Name = Nothing
        Me.dtStartDate.BackColor = System.Drawing.SystemColors.Window
        Me.dtStartDate.BlockInvalidInput = True
        Me.dtStartDate.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dtStartDate.Caption = Nothing
        Me.dtStartDate.ColorValidationStr = Nothing
        Me.dtStartDate.CommonValidationStr = Nothing
        Me.dtStartDate.ConfirmMode = False
        Me.dtStartDate.DataField = Nothing
        Me.dtStartDate.DBTable = Nothing
        Me.dtStartDate.EditingControlDataGridView = Nothing
        Me.dtStartDate.EditingControlFormattedValue = ""
        Me.dtStartDate.EditingControlRowIndex = 0
        Me.dtStartDate.EditingControlValueChanged = False
        Me.dtStartDate.EditOnlyOnNew = False
        Me.dtStartDate.EnterJump = True
        Me.dtStartDate.JumpToElem = Nothing
        Me.dtStartDate.JumpValidationStr = Nothing
        resources.ApplyResources(Me.dtStartDate, "dtStartDate")
        Me.dtStartDate.MandatoryEntry = False
        Me.dtStartDate.MaxValidDate = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.dtStartDate.MinValidDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.dtStartDate.Name = "dtStartDate"
        Me.dtStartDate.OldValue = "  .  ."
        Me.dtStartDate.ParentCell = Nothing
        Me.dtStartDate.ParentGrid = Nothing
        Me.dtStartDate.ParentHolder = Nothing
        Me.dtStartDate.ReadOnly = False
        Me.dtStartDate.StatusMessage = Nothing
        Me.dtStartDate.SuspendValueChanged = False
        Me.dtStartDate.TimeMode = False
        Me.dtStartDate.TitlePlacement = RKbaseControlLib.TitlePlacements.Top
        Me.dtStartDate.ToColor = Nothing
        Me.dtStartDate.ValidationMsg = Nothing
        Me.dtStartDate.Value = New Date(0L)
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'lkpBankAcc
        '
        Me.lkpBankAcc._Name = Nothing
        Me.lkpBankAcc.BoundColumn = Nothing
        Me.lkpBankAcc.CancelFlag = False
        Me.lkpBankAcc.Caption = Nothing
        Me.lkpBankAcc.ChangeDataOnSelection = False
        Me.lkpBankAcc.ColorValidationStr = Nothing
        Me.lkpBankAcc.ColumnHeaders = Nothing
        Me.lkpBankAcc.ColumnsFormat = Nothing
        Me.lkpBankAcc.CommonValidationStr = Nothing
        Me.lkpBankAcc.Conn = Nothing
        Me.lkpBankAcc.CustomParams = Nothing
        Me.lkpBankAcc.DataField = Nothing
        Me.lkpBankAcc.DataFormat = Nothing
        Me.lkpBankAcc.DBTable = Nothing
        Me.lkpBankAcc.DisplayedFields = Nothing
        Me.lkpBankAcc.DropDownOnly = False
        Me.lkpBankAcc.EditingControlDataGridView = Nothing
        Me.lkpBankAcc.EditingControlFormattedValue = ""
        Me.lkpBankAcc.EditingControlRowIndex = 0
        Me.lkpBankAcc.EditingControlValueChanged = False
        Me.lkpBankAcc.EditOnlyOnNew = False
        Me.lkpBankAcc.EditView = Nothing
        Me.lkpBankAcc.EnabledOnlyOnFilter = False
        Me.lkpBankAcc.EnterJump = True
        Me.lkpBankAcc.EVInputFields = Nothing
        Me.lkpBankAcc.EVInputKeyField = Nothing
        Me.lkpBankAcc.EVOutputFields = Nothing
        Me.lkpBankAcc.Filter = Nothing
        Me.lkpBankAcc.FilterDelegate = Nothing
        Me.lkpBankAcc.IgnoreKeyUp = False
        Me.lkpBankAcc.JumpToElem = Nothing
        Me.lkpBankAcc.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkpBankAcc, "lkpBankAcc")
        Me.lkpBankAcc.MandatoryEntry = False
        Me.lkpBankAcc.MaxListSize = 0
        Me.lkpBankAcc.Mode = RKbaseControlLib.LookupModes.BindingID
        Me.lkpBankAcc.Name = "lkpBankAcc"
        Me.lkpBankAcc.NodeTypeField = Nothing
        Me.lkpBankAcc.OldValue = Nothing
        Me.lkpBankAcc.OleDbConn = Nothing
        Me.lkpBankAcc.OrderBy = Nothing
        Me.lkpBankAcc.ParentCell = Nothing
        Me.lkpBankAcc.ParentChildRelation = Nothing
        Me.lkpBankAcc.ParentHolder = Nothing
        Me.lkpBankAcc.ReadOnly = False
        Me.lkpBankAcc.RowMember = Nothing
        Me.lkpBankAcc.SortDesc = False
        Me.lkpBankAcc.SourceField = Nothing
        Me.lkpBankAcc.SourceTable = Nothing
        Me.lkpBankAcc.StatusMessage = Nothing
        Me.lkpBankAcc.SuspendValueChanged = False
        Me.lkpBankAcc.TableRowMember = Nothing
        Me.lkpBankAcc.TagColumn = Nothing
        Me.lkpBankAcc.TitlePlacement = RKbaseControlLib.TitlePlacements.Top
        Me.lkpBankAcc.ToColor = Nothing
        Me.lkpBankAcc.ValidationMsg = Nothing
        Me.lkpBankAcc.ValidValueCheck = True
        Me.lkpBankAcc.Value2 = Nothing
        Me.lkpBankAcc.ValueCheck = True
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'txtIBAN
        '
        resources.ApplyResources(Me.txtIBAN, "txtIBAN")
        Me.txtIBAN.Name = "txtIBAN"
        Me.txtIBAN.ReadOnly = True
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'txtBIC
        '
        resources.ApplyResources(Me.txtBIC, "txtBIC")
        Me.txtBIC.Name = "txtBIC"
        Me.txtBIC.ReadOnly = True
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'txtBank
        '
        resources.ApplyResources(Me.txtBank, "txtBank")
        Me.txtBank.Name = "txtBank"
        Me.txtBank.ReadOnly = True
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'txtRate
        '
        resources.ApplyResources(Me.txtRate, "txtRate")
        Me.txtRate.Name = "txtRate"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'lkCashAcc
        '
        Me.lkCashAcc._Name = Nothing
        Me.lkCashAcc.BoundColumn = ""
        Me.lkCashAcc.CancelFlag = False
        Me.lkCashAcc.Caption = Nothing
        Me.lkCashAcc.ChangeDataOnSelection = False
        Me.lkCashAcc.ColorValidationStr = Nothing
        Me.lkCashAcc.ColumnHeaders = Nothing
        Me.lkCashAcc.ColumnsFormat = Nothing
        Me.lkCashAcc.CommonValidationStr = Nothing
        Me.lkCashAcc.Conn = Nothing
        Me.lkCashAcc.CustomParams = Nothing
        Me.lkCashAcc.DataField = Nothing
        Me.lkCashAcc.DBTable = Nothing
        Me.lkCashAcc.DisplayedFields = ""
        Me.lkCashAcc.DropDownOnly = False
        Me.lkCashAcc.EditingControlDataGridView = Nothing
        Me.lkCashAcc.EditingControlFormattedValue = ""
        Me.lkCashAcc.EditingControlRowIndex = 0
        Me.lkCashAcc.EditingControlValueChanged = True
        Me.lkCashAcc.EditOnlyOnNew = False
        Me.lkCashAcc.EditView = Nothing
        Me.lkCashAcc.EnabledOnlyOnFilter = False
        Me.lkCashAcc.EnterJump = True
        Me.lkCashAcc.EVInputFields = Nothing
        Me.lkCashAcc.EVInputKeyField = Nothing
        Me.lkCashAcc.EVOutputFields = Nothing
        Me.lkCashAcc.Filter = Nothing
        Me.lkCashAcc.FilterDelegate = Nothing
        Me.lkCashAcc.JumpToElem = Nothing
        Me.lkCashAcc.JumpValidationStr = Nothing
        resources.ApplyResources(Me.lkCashAcc, "lkCashAcc")
        Me.lkCashAcc.MandatoryEntry = False
        Me.lkCashAcc.Mask = ""
        Me.lkCashAcc.Mode = RKbaseControlLib.LookupModes.Caption
        Me.lkCashAcc.Name = "lkCashAcc"
        Me.lkCashAcc.NodeTypeField = Nothing
        Me.lkCashAcc.OldValue = Nothing
        Me.lkCashAcc.OleDbConn = Nothing
        Me.lkCashAcc.ParentCell = Nothing
        Me.lkCashAcc.ParentChildRelation = Nothing
        Me.lkCashAcc.ParentColumn = Nothing
        Me.lkCashAcc.ParentHolder = Nothing
        Me.lkCashAcc.ReadOnly = False
        Me.lkCashAcc.RemoveNonDigits = True
        Me.lkCashAcc.RowMember = ""
        Me.lkCashAcc.SortDesc = False
        Me.lkCashAcc.StatusMessage = Nothing
        Me.lkCashAcc.SuspendValueChanged = False
        Me.lkCashAcc.TableRowMember = Nothing
        Me.lkCashAcc.TagColumn = Nothing
        Me.lkCashAcc.TitlePlacement = RKbaseControlLib.TitlePlacements.Top
        Me.lkCashAcc.ToColor = Nothing
        Me.lkCashAcc.ValidationMsg = Nothing
        Me.lkCashAcc.ValidValueCheck = True
        Me.lkCashAcc.Value2 = Nothing
        Me.lkCashAcc.ValueCheck = True
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'txtCashAccName
        '
        resources.ApplyResources(Me.txtCashAccName, "txtCashAccName")
        Me.txtCashAccName.Name = "txtCashAccName"
        Me.txtCashAccName.ReadOnly = True
        '
        'frmStartPay
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lkCashAcc)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtRate)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtCashAccName)
        Me.Controls.Add(Me.txtBank)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtBIC)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtIBAN)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lkpBankAcc)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.dtStartDate)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmbPaymentType)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStartPay"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents cmbPaymentType As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents dtStartDate As RKbaseControlLib.RKbaseDatePicker
    Friend WithEvents Label2 As Label
    Friend WithEvents lkpBankAcc As RKbaseControlLib.RKbaseLookup
    Friend WithEvents Label3 As Label
    Friend WithEvents txtIBAN As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents txtBIC As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents txtBank As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents txtRate As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents lkCashAcc As RKbaseControlLib.RKbaseLookupM
    Friend WithEvents Label8 As Label
    Friend WithEvents txtCashAccName As TextBox
End Class
