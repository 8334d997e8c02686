<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGrantRights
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGrantRights))
        Me.gbEditRights = New System.Windows.Forms.GroupBox()
        Me.txtPermitChangesTo = New System.Windows.Forms.TextBox()
        Me.lkpPermitChangesTo = New RKbaseControlLib.RKbaseLookup()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.gbEditRights.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbEditRights
        '
        Me.gbEditRights.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbEditRights.Controls.Add(Me.txtPermitChangesTo)
        Me.gbEditRights.Controls.Add(Me.lkpPermitChangesTo)
        Me.gbEditRights.Location = New System.Drawing.Point(12, 12)
        Me.gbEditRights.Name = "gbEditRights"
        Me.gbEditRights.Size = New System.Drawing.Size(369, 48)
        Me.gbEditRights.TabIndex = 36
        Me.gbEditRights.TabStop = False
        Me.gbEditRights.Text = "Служител"
        '
        'txtPermitChangesTo
        '
        Me.txtPermitChangesTo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPermitChangesTo.Location = New System.Drawing.Point(108, 19)
        Me.txtPermitChangesTo.Name = "txtPermitChangesTo"
        Me.txtPermitChangesTo.ReadOnly = True
        Me.txtPermitChangesTo.Size = New System.Drawing.Size(255, 20)
        Me.txtPermitChangesTo.TabIndex = 2
        '
        'lkpPermitChangesTo
        '
        Me.lkpPermitChangesTo._Name = Nothing
        Me.lkpPermitChangesTo.BoundColumn = "EmployeeNo"
        Me.lkpPermitChangesTo.CancelFlag = False
        Me.lkpPermitChangesTo.Caption = Nothing
        Me.lkpPermitChangesTo.ChangeDataOnSelection = False
        Me.lkpPermitChangesTo.ColorValidationStr = Nothing
        Me.lkpPermitChangesTo.ColumnHeaders = Nothing
        Me.lkpPermitChangesTo.ColumnsFormat = Nothing
        Me.lkpPermitChangesTo.CommonValidationStr = Nothing
        Me.lkpPermitChangesTo.Conn = Nothing
        Me.lkpPermitChangesTo.CustomParams = Nothing
        Me.lkpPermitChangesTo.DataField = "EmployeeNo"
        Me.lkpPermitChangesTo.DataFormat = Nothing
        Me.lkpPermitChangesTo.DBTable = "EmployeeMaster"
        Me.lkpPermitChangesTo.DisplayedFields = "EmployeeNo,EmployeeName"
        Me.lkpPermitChangesTo.DropDownOnly = False
        Me.lkpPermitChangesTo.EditingControlDataGridView = Nothing
        Me.lkpPermitChangesTo.EditingControlFormattedValue = ""
        Me.lkpPermitChangesTo.EditingControlRowIndex = 0
        Me.lkpPermitChangesTo.EditingControlValueChanged = False
        Me.lkpPermitChangesTo.EditOnlyOnNew = False
        Me.lkpPermitChangesTo.EditView = Nothing
        Me.lkpPermitChangesTo.EnabledOnlyOnFilter = False
        Me.lkpPermitChangesTo.EnterJump = True
        Me.lkpPermitChangesTo.EVInputFields = Nothing
        Me.lkpPermitChangesTo.EVInputKeyField = Nothing
        Me.lkpPermitChangesTo.EVOutputFields = Nothing
        Me.lkpPermitChangesTo.Filter = Nothing
        Me.lkpPermitChangesTo.FilterDelegate = Nothing
        Me.lkpPermitChangesTo.IgnoreKeyUp = False
        Me.lkpPermitChangesTo.JumpToElem = Nothing
        Me.lkpPermitChangesTo.JumpValidationStr = Nothing
        Me.lkpPermitChangesTo.Location = New System.Drawing.Point(6, 19)
        Me.lkpPermitChangesTo.MandatoryEntry = False
        Me.lkpPermitChangesTo.Mode = RKbaseControlLib.LookupModes.ValueList
        Me.lkpPermitChangesTo.Name = "lkpPermitChangesTo"
        Me.lkpPermitChangesTo.NodeTypeField = Nothing
        Me.lkpPermitChangesTo.OldValue = Nothing
        Me.lkpPermitChangesTo.OleDbConn = Nothing
        Me.lkpPermitChangesTo.ParentCell = Nothing
        Me.lkpPermitChangesTo.ParentChildRelation = Nothing
        Me.lkpPermitChangesTo.ParentHolder = Nothing
        Me.lkpPermitChangesTo.ReadOnly = False
        Me.lkpPermitChangesTo.RowMember = "EmployeeMaster"
        Me.lkpPermitChangesTo.Size = New System.Drawing.Size(96, 20)
        Me.lkpPermitChangesTo.SortDesc = False
        Me.lkpPermitChangesTo.StatusMessage = Nothing
        Me.lkpPermitChangesTo.SuspendValueChanged = False
        Me.lkpPermitChangesTo.TabIndex = 1
        Me.lkpPermitChangesTo.TableRowMember = Nothing
        Me.lkpPermitChangesTo.TagColumn = Nothing
        Me.lkpPermitChangesTo.TitlePlacement = CType(0, Byte)
        Me.lkpPermitChangesTo.ToColor = Nothing
        Me.lkpPermitChangesTo.ValidationMsg = Nothing
        Me.lkpPermitChangesTo.ValidValueCheck = True
        Me.lkpPermitChangesTo.Value2 = Nothing
        Me.lkpPermitChangesTo.ValueCheck = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(225, 69)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 37
        Me.btnOK.Text = "ОК"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(306, 69)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 38
        Me.btnCancel.Text = "Отказ"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmGrantRights
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(393, 98)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.gbEditRights)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGrantRights"
        Me.Text = "Права за редакция"
        Me.gbEditRights.ResumeLayout(False)
        Me.gbEditRights.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gbEditRights As System.Windows.Forms.GroupBox
    Friend WithEvents txtPermitChangesTo As System.Windows.Forms.TextBox
    Friend WithEvents lkpPermitChangesTo As RKbaseControlLib.RKbaseLookup
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
