' Stand-in for the ERP's input dialog (RKbaseControlLib.frmInputBox): a small WinForms dialog asking for one
' value. InputDataType picks the editor ("DateTime"/"Date": a date picker; "Integer", "Double", "Decimal" or
' anything else: a text box); InputValue is shown first and, after OK, holds the value entered, converted
' to that type.
Imports System.Windows.Forms
Imports System.Drawing

Namespace RKbaseControlLib

    Public Class frmInputBox
        Inherits Form

        Private ReadOnly lblPrompt As New Label With {.AutoSize = True, .Location = New Point(12, 12)}
        Private ReadOnly txtValue As New TextBox With {.Location = New Point(12, 36), .Width = 260}
        Private ReadOnly dtValue As New DateTimePicker With {.Location = New Point(12, 36), .Width = 160, .Format = DateTimePickerFormat.Short, .Visible = False}
        Private ReadOnly btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(116, 72)}
        Private ReadOnly btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(197, 72)}

        Public Property InputDataType As String = "String"
        Public Property InputValue As Object

        Public Sub New()
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MaximizeBox = False
            MinimizeBox = False
            ClientSize = New Size(284, 108)
            Controls.AddRange(New Control() {lblPrompt, txtValue, dtValue, btnOK, btnCancel})
            AcceptButton = btnOK
            CancelButton = btnCancel
        End Sub

        Public Property Prompt As String
            Get
                Return lblPrompt.Text
            End Get
            Set(ByVal value As String)
                lblPrompt.Text = value
            End Set
        End Property

        Private ReadOnly Property IsDate As Boolean
            Get
                Return String.Equals(InputDataType, "DateTime", StringComparison.OrdinalIgnoreCase) OrElse
                       String.Equals(InputDataType, "Date", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            dtValue.Visible = IsDate
            txtValue.Visible = Not IsDate
            If IsDate Then
                Dim d = RKbaseCommon.CommonRes.GetDate(InputValue)
                If d >= dtValue.MinDate AndAlso d <= dtValue.MaxDate Then dtValue.Value = d
            Else
                txtValue.Text = RKbaseCommon.CommonRes.GetStr(InputValue)
            End If
        End Sub

        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            If DialogResult = DialogResult.OK Then
                Try
                    InputValue = ReadValue()
                Catch ex As FormatException
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                    e.Cancel = True
                End Try
            End If
            MyBase.OnFormClosing(e)
        End Sub

        Private Function ReadValue() As Object
            If IsDate Then Return dtValue.Value.Date
            Dim s = txtValue.Text.Trim()
            Select Case If(InputDataType, "").ToLowerInvariant()
                Case "integer", "int", "int32"
                    Return Integer.Parse(s)
                Case "double"
                    Return Double.Parse(s)
                Case "decimal"
                    Return Decimal.Parse(s)
                Case Else
                    Return txtValue.Text
            End Select
        End Function

    End Class

End Namespace
