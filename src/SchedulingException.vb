''' <summary>
''' Exception for scheduling failures, carrying a default message or a caller-supplied one.
''' </summary>
Public Class SchedulingException
    Inherits System.Exception

    Public Sub New()
        MyBase.New("Scheduling encountered a problem and cannot continue.")
    End Sub

    Public Sub New(ByVal errorMessage As String)
        MyBase.New(errorMessage)
    End Sub
End Class
