Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Answers the modal dialogs that a job opens on the test's thread, as a user would (Mono's WinForms
''' under Xvfb): a file dialog gets the next path of the queue typed into its file name box (Nothing:
''' Cancel), a message box the next DialogResult of the queue (OK when the queue has none). The texts
''' of the message boxes are kept in Messages.
''' </summary>
Public Class DialogAnswers
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly answers As Queue(Of Object)
    Private WithEvents timer As New Timer With {.Interval = 50}
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    Public Sub New(ParamArray answers() As Object)
        Me.answers = New Queue(Of Object)(answers)
        timer.Start()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs) Handles timer.Tick
        For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible).ToList()
            Select Case f.GetType().Name
                Case "MessageBoxForm"
                    Messages.Add(CStr(f.GetType().GetField("msgbox_text", Flags).GetValue(f)))
                    Dim result = If(answers.Count > 0 AndAlso TypeOf answers.Peek() Is DialogResult, CType(answers.Dequeue(), DialogResult), DialogResult.OK)
                    Dim button = CType(f.GetType().GetField("buttons", Flags).GetValue(f), Button()).FirstOrDefault(Function(b) b IsNot Nothing AndAlso b.DialogResult = result)
                    If button IsNot Nothing Then button.PerformClick() Else f.DialogResult = result
                Case "DialogForm"
                    Dim dialog = TryCast(f.GetType().GetField("owner", Flags).GetValue(f), FileDialog)
                    If dialog Is Nothing Then Continue For
                    Dim path = If(answers.Count > 0, TryCast(answers.Dequeue(), String), Nothing)
                    If path Is Nothing Then
                        f.DialogResult = DialogResult.Cancel
                    Else
                        CType(GetType(FileDialog).GetField("fileNameComboBox", Flags).GetValue(dialog), ComboBox).Text = path
                        CType(GetType(FileDialog).GetField("openSaveButton", Flags).GetValue(dialog), Button).PerformClick()
                    End If
            End Select
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Stop()
        timer.Dispose()
    End Sub
End Class
