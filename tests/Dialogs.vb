Imports System.Windows.Forms

''' <summary>Answers the message boxes a job shows, as the user would.</summary>
Public Module Dialogs
    ''' <summary>Runs the job; every modal window it opens (a message box) is closed with the given answer.</summary>
    Public Sub Answering(ByVal answer As DialogResult, ByVal job As Action)
        UserAnswers.Answering(job, UserAnswers.Reply(answer))
    End Sub

    ''' <summary>Runs the job; a file dialog it opens gets the given file, every other modal window the answer.</summary>
    Public Sub ChoosingFile(ByVal path As String, ByVal answer As DialogResult, ByVal job As Action)
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList()
                                       Dim name = Controls(f).OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                                       If name IsNot Nothing AndAlso f.AcceptButton IsNot Nothing Then
                                           name.Text = path
                                           f.AcceptButton.PerformClick()
                                       Else
                                           f.DialogResult = answer
                                       End If
                                   Next
                               End Sub
            t.Start()
            job()
        End Using
    End Sub

    ''' <summary>The control's controls and theirs, all the way down.</summary>
    Friend Function Controls(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Controls(x)))
    End Function
End Module

''' <summary>Answers the windows a job opens, as the user would.</summary>
Friend Module UserAnswers
    ''' <summary>Runs the job; each modal window it opens gets the next answer (the last one repeats).</summary>
    Sub Answering(job As Action, ParamArray answers() As Action(Of Form))
        Dim answered As New HashSet(Of Form)
        Dim n = 0
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal AndAlso Not answered.Contains(x)).ToList()
                                       answered.Add(f)
                                       answers(Math.Min(n, answers.Length - 1))(f)
                                       n += 1
                                   Next
                               End Sub
            t.Start()
            job()
        End Using
    End Sub

    Function Reply(answer As DialogResult) As Action(Of Form)
        Return Sub(f) f.DialogResult = answer
    End Function

    ''' <summary>Fills the prompt's first editor with the value, then OK.</summary>
    Function Fill(value As Object) As Action(Of Form)
        Return Sub(f)
                   Dim editor = Editors(f).First()
                   If TypeOf editor Is DateTimePicker Then DirectCast(editor, DateTimePicker).Value = CDate(value) Else editor.Text = CStr(value)
                   f.DialogResult = DialogResult.OK
               End Sub
    End Function

    Private Function Editors(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) If(TypeOf x Is TextBox OrElse TypeOf x Is DateTimePicker, {x}, Editors(x)))
    End Function
End Module
