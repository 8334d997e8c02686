Imports System.ComponentModel
Imports System.IO.Ports

''' <summary>
''' Settings of the serial port that SerialPortManager opens: port name, baud rate, parity, data and
''' stop bits, the ports present and the baud rates the chosen port supports. Every change raises
''' PropertyChanged with the property's name; SerialPortManager re-reads the supported baud rates when
''' PortName changes.
''' </summary>
Public Class SerialSettings : Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Fields"
    ' Defaults are the usual scale line: COM1, 9600 baud, 8 data bits, no parity, one stop bit.
    Private _portName As String = "COM1"
    Private _portNameCollection As String() = New String() {}
    Private _baudRate As Integer = 9600
    Private _baudRateCollection As New BindingList(Of Integer)
    Private _parity As Parity = Parity.None
    Private _dataBits As Integer = 8
    Private _stopBits As StopBits = StopBits.One
#End Region

    ' Win32 COMMPROP.dwSettableBaud bits and the baud rate each stands for (BAUD_134_5 has no whole
    ' rate and BAUD_USER no fixed one, so neither is listed).
    Private Shared ReadOnly BaudRateBits As Integer(,) = {
        {&H1, 75}, {&H2, 110}, {&H8, 150}, {&H10, 300}, {&H20, 600}, {&H40, 1200}, {&H80, 1800},
        {&H100, 2400}, {&H200, 4800}, {&H400, 7200}, {&H800, 9600}, {&H1000, 14400}, {&H2000, 19200},
        {&H4000, 38400}, {&H8000, 56000}, {&H40000, 57600}, {&H20000, 115200}, {&H10000, 128000}}

#Region "Properties"
    ''' <summary>The port to open, e.g. "COM3" (on Mono a device such as "/dev/ttyUSB0").</summary>
    Public Property PortName() As String
        Get
            Return _portName
        End Get
        Set(value As String)
            If Not String.Equals(_portName, value) Then
                _portName = value
                SendPropertyChangedEvent("PortName")
            End If
        End Set
    End Property

    ''' <summary>The ports present on the machine (SerialPort.GetPortNames).</summary>
    Public Property PortNameCollection() As String()
        Get
            Return _portNameCollection
        End Get
        Set(value As String())
            _portNameCollection = If(value, New String() {})
            SendPropertyChangedEvent("PortNameCollection")
        End Set
    End Property

    Public Property BaudRate() As Integer
        Get
            Return _baudRate
        End Get
        Set(value As Integer)
            If _baudRate <> value Then
                _baudRate = value
                SendPropertyChangedEvent("BaudRate")
            End If
        End Set
    End Property

    ''' <summary>The baud rates the current port supports, filled by UpdateBaudRateCollection.</summary>
    Public ReadOnly Property BaudRateCollection() As BindingList(Of Integer)
        Get
            Return _baudRateCollection
        End Get
    End Property

    Public Property Parity() As Parity
        Get
            Return _parity
        End Get
        Set(value As Parity)
            If _parity <> value Then
                _parity = value
                SendPropertyChangedEvent("Parity")
            End If
        End Set
    End Property

    Public Property DataBits() As Integer
        Get
            Return _dataBits
        End Get
        Set(value As Integer)
            If _dataBits <> value Then
                _dataBits = value
                SendPropertyChangedEvent("DataBits")
            End If
        End Set
    End Property

    Public Property StopBits() As StopBits
        Get
            Return _stopBits
        End Get
        Set(value As StopBits)
            If _stopBits <> value Then
                _stopBits = value
                SendPropertyChangedEvent("StopBits")
            End If
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Fills BaudRateCollection from the port's COMMPROP dwSettableBaud bit mask, in ascending order.
    ''' Example: &amp;H20800 (BAUD_9600 or BAUD_115200) gives 9600 and 115200. When the current BaudRate
    ''' is not among them, it becomes the highest supported rate.
    ''' </summary>
    Public Sub UpdateBaudRateCollection(ByVal possibleBaudRates As Integer)
        Dim rates As New List(Of Integer)
        For i As Integer = 0 To BaudRateBits.GetLength(0) - 1
            If (possibleBaudRates And BaudRateBits(i, 0)) = BaudRateBits(i, 0) Then rates.Add(BaudRateBits(i, 1))
        Next
        rates.Sort()

        _baudRateCollection.Clear()
        For Each baud As Integer In rates
            _baudRateCollection.Add(baud)
        Next

        If rates.Count > 0 AndAlso Not rates.Contains(_baudRate) Then BaudRate = rates(rates.Count - 1)
        SendPropertyChangedEvent("BaudRateCollection")
    End Sub

    Private Sub SendPropertyChangedEvent(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region
End Class
