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
End Module
