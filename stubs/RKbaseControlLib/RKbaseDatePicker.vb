' Stand-in for the ERP's date picker (RKbaseControlLib.RKbaseDatePicker): a plain WinForms DateTimePicker
' with the host's caption and validation settings. It can be empty: Value Nothing (or a date outside
' MinValidDate..MaxValidDate, such as New Date(0)) leaves the box blank and reads back as Nothing. TimeMode
' shows the time too. It also serves as the editing control of RKbaseDatePickerColumn.
Imports System.Windows.Forms
Imports System.Drawing

Namespace RKbaseControlLib

    Public Class RKbaseDatePicker
        Inherits DateTimePicker
        Implements IRKbaseEditableControl, IDataGridViewEditingControl

        Private mEmpty As Boolean
        Private mSetting As Boolean
        Private mTimeMode As Boolean

        Public Sub New()
            Format = DateTimePickerFormat.Short
        End Sub

        ' The editable-control settings the host reads when it validates and saves a form.
        Public Property ParentCell As DataGridViewCell Implements IRKbaseEditableControl.ParentCell
        Public Property _Name As String Implements IRKbaseEditableControl._Name
        Public Property Caption As String Implements IRKbaseEditableControl.Caption
        Public Property ValidationMsg As String Implements IRKbaseEditableControl.ValidationMsg
        Public Property EditOnlyOnNew As Boolean Implements IRKbaseEditableControl.EditOnlyOnNew
        Public Property EnterJump As Boolean Implements IRKbaseEditableControl.EnterJump
        Public Property MandatoryEntry As Boolean Implements IRKbaseEditableControl.MandatoryEntry
        Public Property EnabledInput As Boolean = True Implements IRKbaseEditableControl.EnabledInput
        Public Property CommonValidationStr As String Implements IRKbaseEditableControl.CommonValidationStr
        Public Property OldValue As String Implements IRKbaseEditableControl.OldValue
        Public Property StatusMessage As String Implements IRKbaseEditableControl.StatusMessage
        Public Property DBTable As String Implements IRKbaseEditableControl.DBTable
        Public Property DataField As String Implements IRKbaseEditableControl.DataField
        Public Property ColorValidationStr As String Implements IRKbaseEditableControl.ColorValidationStr
        Public Property ToColor As String Implements IRKbaseEditableControl.ToColor
        Public Property JumpValidationStr As String Implements IRKbaseEditableControl.JumpValidationStr
        Public Property JumpToElem As String Implements IRKbaseEditableControl.JumpToElem
        Public Property TitlePlacement As Integer Implements IRKbaseEditableControl.TitlePlacement
        Public Property ParentHolder As RKbaseDynHolder Implements IRKbaseControlWithParent.ParentHolder

        ''' <summary>A read-only picker is disabled.</summary>
        Public Property [ReadOnly] As Boolean Implements IRKbaseEditableControl.ReadOnly
            Get
                Return Not Enabled
            End Get
            Set(ByVal value As Boolean)
                Enabled = Not value
            End Set
        End Property

        Public ReadOnly Property IsEmpty As Boolean Implements IRKbaseEditableControl.IsEmpty
            Get
                Return mEmpty
            End Get
        End Property

        Public Property BlockInvalidInput As Boolean
        Public Property BorderStyle As BorderStyle
        Public Property ConfirmMode As Boolean
        Public Property ParentGrid As DataGridView
        ''' <summary>While set, changes of the value raise no ValueChanged.</summary>
        Public Property SuspendValueChanged As Boolean

        ''' <summary>Shows and edits the time of day as well as the date.</summary>
        Public Property TimeMode As Boolean
            Get
                Return mTimeMode
            End Get
            Set(ByVal value As Boolean)
                mTimeMode = value
                ApplyFormat()
            End Set
        End Property

        Public Property MinValidDate As Date
            Get
                Return MinDate
            End Get
            Set(ByVal value As Date)
                ' DateTimePicker.MinDate throws for a date before DateTimePicker.MinimumDateTime,
                ' but this setter clamps such a date to that minimum instead.
                MinDate = If(value < DateTimePicker.MinimumDateTime, DateTimePicker.MinimumDateTime, value)
            End Set
        End Property

        Public Property MaxValidDate As Date
            Get
                Return MaxDate
            End Get
            Set(ByVal value As Date)
                ' In the same way, a date after DateTimePicker.MaximumDateTime is clamped here,
                ' where the base MaxDate setter would reject it.
                MaxDate = If(value > DateTimePicker.MaximumDateTime, DateTimePicker.MaximumDateTime, value)
            End Set
        End Property

        ''' <summary>The date, Nothing when the picker is empty.</summary>
        Public Shadows Property Value As Date
            Get
                ' The base DateTimePicker.Value has no empty state. Here an empty picker reads
                ' back as Nothing, which for a Date is Date.MinValue.
                If mEmpty Then Return Nothing
                ' Without TimeMode the time of day is dropped, which the base Value would keep.
                Return If(mTimeMode, MyBase.Value, MyBase.Value.Date)
            End Get
            Set(ByVal value As Date)
                mSetting = True
                Try
                    ' DateTimePicker.Value throws ArgumentOutOfRangeException for a date outside
                    ' MinDate..MaxDate, but this setter blanks the picker instead. Nothing
                    ' (Date.MinValue) always takes this branch, because MinDate can never be set
                    ' below DateTimePicker.MinimumDateTime.
                    If value < MinDate OrElse value > MaxDate Then
                        Dim wasEmpty = mEmpty
                        mEmpty = True
                        ApplyFormat()
                        If Not wasEmpty Then OnValueChanged(EventArgs.Empty)
                    Else
                        Dim wasEmpty = mEmpty
                        mEmpty = False
                        ApplyFormat()
                        If MyBase.Value = value Then
                            If wasEmpty Then OnValueChanged(EventArgs.Empty)
                        Else
                            MyBase.Value = value
                        End If
                    End If
                Finally
                    mSetting = False
                End Try
            End Set
        End Property

        Private Sub ApplyFormat()
            If mEmpty Then
                Format = DateTimePickerFormat.Custom
                CustomFormat = " "
            ElseIf mTimeMode Then
                Format = DateTimePickerFormat.Custom
                CustomFormat = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern & " HH:mm"
            Else
                Format = DateTimePickerFormat.Short
            End If
        End Sub

        Protected Overrides Sub OnValueChanged(ByVal e As EventArgs)
            If mEmpty AndAlso Not mSetting Then
                ' The user picked a date in an empty picker.
                mEmpty = False
                ApplyFormat()
            End If
            If EditingControlDataGridView IsNot Nothing Then
                EditingControlValueChanged = True
                EditingControlDataGridView.NotifyCurrentCellDirty(True)
            End If
            If Not SuspendValueChanged Then MyBase.OnValueChanged(e)
        End Sub

        ' The grid's editing control: the cell's value is the date, formatted.
        Public Property EditingControlDataGridView As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Public Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Public Property EditingControlValueChanged As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged

        Public Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
            Get
                If mEmpty Then Return ""
                Return Value.ToString(If(mTimeMode, "g", "d"))
            End Get
            Set(ByVal value As Object)
                Dim d As Date
                If TypeOf value Is Date Then
                    Me.Value = CDate(value)
                ElseIf value IsNot Nothing AndAlso Date.TryParse(value.ToString(), d) Then
                    Me.Value = d
                Else
                    Me.Value = Nothing
                End If
            End Set
        End Property

        Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
            Get
                Return Cursor
            End Get
        End Property

        Public ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
            Get
                Return False
            End Get
        End Property

        Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
            Return EditingControlFormattedValue
        End Function

        Public Sub ApplyCellStyleToEditingControl(ByVal style As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
            Font = style.Font
            CalendarForeColor = style.ForeColor
            CalendarMonthBackground = style.BackColor
        End Sub

        Public Function EditingControlWantsInputKey(ByVal key As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
            Select Case key And Keys.KeyCode
                Case Keys.Left, Keys.Up, Keys.Down, Keys.Right, Keys.Home, Keys.End, Keys.PageDown, Keys.PageUp
                    Return True
                Case Else
                    Return Not dataGridViewWantsInputKey
            End Select
        End Function

        Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
        End Sub

    End Class

End Namespace
