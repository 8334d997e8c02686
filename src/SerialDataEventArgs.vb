''' <summary>
''' Event data holding the bytes read from a single serial-port receive.
''' </summary>
Public Class SerialDataEventArgs : Inherits EventArgs
    Public Data As Byte()

    Public Sub New(dataInByteArray As Byte())
        Data = dataInByteArray
    End Sub
End Class
