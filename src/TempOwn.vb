Public Class SerialSettings
End Class
Namespace DraroVoApi
Public Enum OperationResultCode
 Success
 UnsuporedPrameterType
 Exception
End Enum
Public Class OperationParameter
 Public Type As String
 Public Value As String
End Class
Public Class DraroVoApiClient
 Implements IDisposable
 Public Function Execute(a As String, b As String, c As String, d As Object, e As OperationParameter()) As Object
  Return Nothing
 End Function
 Public Sub Dispose() Implements IDisposable.Dispose
 End Sub
End Class
End Namespace
Public Class ZALDEREXTask
End Class
