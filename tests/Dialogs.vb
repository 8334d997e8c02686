Imports System.Windows.Forms

''' <summary>Answers the message boxes a job shows, as the user would.</summary>
Public Module Dialogs
    ''' <summary>Runs the job; every modal window it opens (a message box) is closed with the given answer.</summary>
    Public Sub Answering(ByVal answer As DialogResult, ByVal job As Action)
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList()
                                       f.DialogResult = answer
                                   Next
                               End Sub
            t.Start()
            job()
        End Using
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

    Private Function Controls(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Controls(x)))
    End Function
End Module
