<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmPriceUpdate
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPriceUpdate))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtAmount = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.dpStartDate = New RKbaseControlLib.RKbaseDatePicker()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.bntOK = New System.Windows.Forms.Button()
        Me.txtCurrency = New RKbaseControlLib.RKbaseTextBox()
        Me.txtCoeff = New System.Windows.Forms.TextBox()
        Me.txtPercent = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 5
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 13.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.txtAmount, 2, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.dpStartDate, 2, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel1, 0, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.txtCurrency, 3, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.txtCoeff, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.txtPercent, 2, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 9
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(319, 165)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label1.Location = New System.Drawing.Point(13, 17)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3, 0, 3, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Процент"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label2.Location = New System.Drawing.Point(13, 43)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3, 0, 3, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(76, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Кеофициент"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label3.Location = New System.Drawing.Point(13, 69)
        Me.Label3.Margin = New System.Windows.Forms.Padding(3, 0, 3, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(76, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Сума"
        '
        'txtAmount
        '
        Me.txtAmount.Location = New System.Drawing.Point(95, 65)
        Me.txtAmount.Name = "txtAmount"
        Me.txtAmount.Size = New System.Drawing.Size(100, 20)
        Me.txtAmount.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label4.Location = New System.Drawing.Point(13, 97)
        Me.Label4.Margin = New System.Windows.Forms.Padding(3, 0, 3, 6)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(76, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Начална дата"
        '
        'dpStartDate
        '
        Me.dpStartDate._Name = Nothing
        Me.dpStartDate.BackColor = System.Drawing.SystemColors.Window
        Me.dpStartDate.BlockInvalidInput = True
        Me.dpStartDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dpStartDate.Caption = Nothing
        Me.dpStartDate.ColorValidationStr = Nothing
        Me.dpStartDate.CommonValidationStr = Nothing
        Me.dpStartDate.ConfirmMode = False
        Me.dpStartDate.DataField = Nothing
        Me.dpStartDate.DBTable = Nothing
        Me.dpStartDate.EditingControlDataGridView = Nothing
        Me.dpStartDate.EditingControlFormattedValue = ""
        Me.dpStartDate.EditingControlRowIndex = 0
        Me.dpStartDate.EditingControlValueChanged = False
        Me.dpStartDate.EditOnlyOnNew = False
        Me.dpStartDate.EnterJump = True
        Me.dpStartDate.JumpToElem = Nothing
        Me.dpStartDate.JumpValidationStr = Nothing
        Me.dpStartDate.Location = New System.Drawing.Point(96, 92)
        Me.dpStartDate.MandatoryEntry = False
        Me.dpStartDate.Margin = New System.Windows.Forms.Padding(4)
        Me.dpStartDate.MaximumSize = New System.Drawing.Size(200, 30)
        Me.dpStartDate.MaxValidDate = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.dpStartDate.MinValidDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.dpStartDate.Name = "dpStartDate"
        Me.dpStartDate.OldValue = Nothing
        Me.dpStartDate.ParentCell = Nothing
        Me.dpStartDate.ParentGrid = Nothing
        Me.dpStartDate.ParentHolder = Nothing
        Me.dpStartDate.ReadOnly = False
        Me.dpStartDate.Size = New System.Drawing.Size(100, 20)
        Me.dpStartDate.StatusMessage = Nothing
        Me.dpStartDate.SuspendValueChanged = False
        Me.dpStartDate.TabIndex = 3
        Me.dpStartDate.TimeMode = False
        Me.dpStartDate.TitlePlacement = CType(0, Byte)
        Me.dpStartDate.ToColor = Nothing
        Me.dpStartDate.ValidationMsg = Nothing
        Me.dpStartDate.Value = New Date(CType(0, Long))
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoSize = True
        Me.FlowLayoutPanel1.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TableLayoutPanel1.SetColumnSpan(Me.FlowLayoutPanel1, 5)
        Me.FlowLayoutPanel1.Controls.Add(Me.bntOK)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(3, 133)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(313, 29)
        Me.FlowLayoutPanel1.TabIndex = 7
        '
        'bntOK
        '
        Me.bntOK.Location = New System.Drawing.Point(235, 3)
        Me.bntOK.Name = "bntOK"
        Me.bntOK.Size = New System.Drawing.Size(75, 23)
        Me.bntOK.TabIndex = 0
        Me.bntOK.Text = "Запис"
        Me.bntOK.UseVisualStyleBackColor = True
        '
        'txtCurrency
        '
        Me.txtCurrency._Name = Nothing
        Me.txtCurrency.BackColor = System.Drawing.SystemColors.Control
        Me.txtCurrency.Caption = Nothing
        Me.txtCurrency.ColorValidationStr = Nothing
        Me.txtCurrency.Command = Nothing
        Me.txtCurrency.CommandParameter = Nothing
        Me.txtCurrency.CommonValidationStr = Nothing
        Me.txtCurrency.DataField = Nothing
        Me.txtCurrency.DataFormat = Nothing
        Me.txtCurrency.DBTable = Nothing
        Me.txtCurrency.EditOnlyOnNew = False
        Me.txtCurrency.EnabledInput = False
        Me.txtCurrency.EnterJump = True
        Me.txtCurrency.HorizontalAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtCurrency.HotLinkType = RKbaseControlLib.HotLinkTypeEnum.Dialog
        Me.txtCurrency.IgnoreKeyUp = False
        Me.txtCurrency.InGrid = False
        Me.txtCurrency.JumpToElem = Nothing
        Me.txtCurrency.JumpValidationStr = Nothing
        Me.txtCurrency.Label = Nothing
        Me.txtCurrency.Location = New System.Drawing.Point(203, 65)
        Me.txtCurrency.MandatoryEntry = False
        Me.txtCurrency.MonthFirst = False
        Me.txtCurrency.Name = "txtCurrency"
        Me.txtCurrency.NameInVW = Nothing
        Me.txtCurrency.OldValue = Nothing
        Me.txtCurrency.ParentCell = Nothing
        Me.txtCurrency.ParentHolder = Nothing
        Me.txtCurrency.ReadOnly = True
        Me.txtCurrency.Rtf = False
        Me.txtCurrency.SaveToLog = False
        Me.txtCurrency.Size = New System.Drawing.Size(100, 20)
        Me.txtCurrency.StatusMessage = Nothing
        Me.txtCurrency.StrongFormated = False
        Me.txtCurrency.SupressStatusMsg = False
        Me.txtCurrency.TabIndex = 8
        Me.txtCurrency.TabStop = False
        Me.txtCurrency.TitlePlacement = CType(0, Byte)
        Me.txtCurrency.ToColor = Nothing
        Me.txtCurrency.ValidationMsg = Nothing
        '
        'txtCoeff
        '
        Me.txtCoeff.Location = New System.Drawing.Point(95, 39)
        Me.txtCoeff.Name = "txtCoeff"
        Me.txtCoeff.Size = New System.Drawing.Size(100, 20)
        Me.txtCoeff.TabIndex = 1
        '
        'txtPercent
        '
        Me.txtPercent.Location = New System.Drawing.Point(95, 13)
        Me.txtPercent.Name = "txtPercent"
        Me.txtPercent.Size = New System.Drawing.Size(100, 20)
        Me.txtPercent.TabIndex = 0
        '
        'frmPriceUpdate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(319, 165)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPriceUpdate"
        Me.Text = "Индексация на цени"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents txtAmount As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents dpStartDate As RKbaseControlLib.RKbaseDatePicker
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents bntOK As Button
    Friend WithEvents txtCurrency As RKbaseControlLib.RKbaseTextBox
    Friend WithEvents txtCoeff As TextBox
    Friend WithEvents txtPercent As TextBox
End Class
