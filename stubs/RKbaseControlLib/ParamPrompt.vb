' Stand-in for the ERP's parameter prompt (RKbaseControlLib.ParamPrompt): a WinForms dialog with one editor
' per RKbaseCommon.Parameter in Parameters (its Prompt, else its Name, as the label; a date picker for a Date
' value, a check box for a Boolean, a look-up of its RowMember's rows for a look-up parameter, else a text
' box). OK writes the entered values back into the parameters (SetValue), in the parameter's type (empty is
' Nothing); a mandatory parameter left empty keeps the dialog open.
Imports System.Windows.Forms
Imports System.Drawing

Namespace RKbaseControlLib

    Public Class ParamPrompt
        Inherits Form

        Public Event ParamValueChanged(ByVal prompt As ParamPrompt, ByVal par As RKbaseCommon.Parameter, ByVal newValue As Object, ByVal oldValue As Object)

        Private ReadOnly mTable As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True, .Padding = New Padding(8)}
        Private ReadOnly mEditors As New Dictionary(Of RKbaseCommon.Parameter, Control)
        ''' <summary>The end of a period (KDatePeriod) parameter.</summary>
        Private ReadOnly mEnds As New Dictionary(Of RKbaseCommon.Parameter, DateTimePicker)

        Public ReadOnly Property Parameters As New List(Of RKbaseCommon.Parameter)
        ''' <summary>A text shown above the parameters.</summary>
        Public Property PromptText As String = ""
        ''' <summary>Whether earlier entries are offered; this prompt keeps none.</summary>
        Public Property HistoryVisible As Boolean

        Public Sub New()
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MaximizeBox = False
            MinimizeBox = False
            ClientSize = New Size(420, 120)
            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
            Dim btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
            Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
            buttons.Controls.Add(btnCancel)
            buttons.Controls.Add(btnOK)
            Controls.Add(mTable)
            Controls.Add(buttons)
            AcceptButton = btnOK
            CancelButton = btnCancel
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            mTable.Controls.Clear()
            mEditors.Clear()
            mEnds.Clear()
            mTable.RowCount = Parameters.Count + 1
            If PromptText <> "" Then
                Dim text As New Label With {.AutoSize = True, .Text = PromptText}
                mTable.Controls.Add(text, 0, 0)
                mTable.SetColumnSpan(text, 2)
            End If
            For i = 0 To Parameters.Count - 1
                Dim p = Parameters(i)
                Dim label As New Label With {.AutoSize = True, .Anchor = AnchorStyles.Left,
                    .Text = If(String.IsNullOrEmpty(p.Prompt), p.Name, p.Prompt) & If(p.Mandatory, " *", "")}
                Dim editor = MakeEditor(p)
                mTable.Controls.Add(label, 0, i + 1)
                mTable.Controls.Add(editor, 1, i + 1)
                mEditors(p) = editor
            Next
            ClientSize = New Size(420, Math.Min(600, 90 + 30 * Parameters.Count))
        End Sub

        Private Function MakeEditor(ByVal p As RKbaseCommon.Parameter) As Control
            Dim value = p.GetValue()
            Dim editor As Control
            Dim isDate = TypeOf value Is Date OrElse {RKbaseCommon.PromptType.Date, RKbaseCommon.PromptType.Date1, RKbaseCommon.PromptType.DateOnly, RKbaseCommon.PromptType.DateCalendar, RKbaseCommon.PromptType.KDatePeriod}.Contains(p.PromptType)
            If p.DropDownItems.Count > 0 Then
                Dim box As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 260}
                box.Items.AddRange(p.DropDownItems.ToArray())
                box.SelectedItem = p.DropDownItems.FirstOrDefault(Function(i) Object.Equals(RKbaseCommon.CommonRes.GetStr(i.Value), RKbaseCommon.CommonRes.GetStr(value)))
                AddHandler box.SelectedIndexChanged, Sub() Changed(p, EditorValue(box))
                editor = box
            ElseIf isDate Then
                Dim picker As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 160}
                Dim d = RKbaseCommon.CommonRes.GetDate(value)
                If d >= picker.MinDate AndAlso d <= picker.MaxDate Then picker.Value = d
                AddHandler picker.ValueChanged, Sub() Changed(p, picker.Value)
                editor = picker
                If p.PromptType = RKbaseCommon.PromptType.KDatePeriod Then
                    Dim last As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 160}
                    Dim d2 = RKbaseCommon.CommonRes.GetDate(p.GetValue2())
                    If d2 >= last.MinDate AndAlso d2 <= last.MaxDate Then last.Value = d2
                    mEnds(p) = last
                    Dim pair As New FlowLayoutPanel With {.AutoSize = True}
                    pair.Controls.Add(picker)
                    pair.Controls.Add(last)
                    Return pair
                End If
            ElseIf Not String.IsNullOrEmpty(p.RowMember) Then
                Dim lookup As New RKbaseLookup With {.Width = 260, .RowMember = p.RowMember, .Filter = p.Filter, .Text = RKbaseCommon.CommonRes.GetStr(value)}
                AddHandler lookup.ValueChanged, Sub() Changed(p, EditorValue(lookup))
                editor = lookup
            ElseIf TypeOf value Is Boolean OrElse p.PromptType = RKbaseCommon.PromptType.Checkbox Then
                Dim box As New CheckBox With {.Checked = RKbaseCommon.CommonRes.GetBool(value), .AutoSize = True}
                AddHandler box.CheckedChanged, Sub() Changed(p, box.Checked)
                editor = box
            Else
                Dim box As New TextBox With {.Text = RKbaseCommon.CommonRes.GetStr(value), .Width = 260}
                AddHandler box.TextChanged, Sub() Changed(p, box.Text)
                editor = box
            End If
            Return editor
        End Function

        Private Sub Changed(ByVal p As RKbaseCommon.Parameter, ByVal newValue As Object)
            RaiseEvent ParamValueChanged(Me, p, newValue, p.GetValue())
        End Sub

        Private Shared Function EditorValue(ByVal editor As Control) As Object
            If TypeOf editor Is FlowLayoutPanel Then editor = editor.Controls(0)
            If TypeOf editor Is DateTimePicker Then Return DirectCast(editor, DateTimePicker).Value.Date
            If TypeOf editor Is CheckBox Then Return DirectCast(editor, CheckBox).Checked
            If TypeOf editor Is RKbaseLookup Then Return If(DirectCast(editor, RKbaseLookup).SelectedValue, editor.Text)
            If TypeOf editor Is ComboBox Then Return If(TryCast(DirectCast(editor, ComboBox).SelectedItem, RKbaseCommon.DropDownItem)?.Value, "")
            Return editor.Text
        End Function

        ''' <summary>The value in the type of a Parameter(Of T): empty text is Nothing.</summary>
        Private Shared Function InType(ByVal p As RKbaseCommon.Parameter, ByVal v As Object) As Object
            If Not p.GetType().IsGenericType OrElse v Is Nothing Then Return v
            Dim t = p.GetType().GetGenericArguments()(0)
            t = If(Nullable.GetUnderlyingType(t), t)
            If TypeOf v Is String AndAlso t IsNot GetType(String) AndAlso CStr(v).Trim() = "" Then Return Nothing
            Return If(TypeOf v Is IConvertible AndAlso t IsNot GetType(Object), Convert.ChangeType(v, t), v)
        End Function

        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            If DialogResult = DialogResult.OK Then
                For Each p In Parameters
                    Dim v = EditorValue(mEditors(p))
                    If p.Mandatory AndAlso RKbaseCommon.CommonRes.GetStr(v).Trim() = "" Then
                        MsgBox(If(String.IsNullOrEmpty(p.Prompt), p.Name, p.Prompt) & ": " & ControlsRes.MandatoryEntryMsg, MsgBoxStyle.Exclamation)
                        mEditors(p).Focus()
                        e.Cancel = True
                        Exit For
                    End If
                Next
                If Not e.Cancel Then
                    For Each p In Parameters
                        p.SetValue(InType(p, EditorValue(mEditors(p))))
                        If mEnds.ContainsKey(p) Then p.SetValue2(mEnds(p).Value.Date)
                    Next
                End If
            End If
            MyBase.OnFormClosing(e)
        End Sub

    End Class

End Namespace
