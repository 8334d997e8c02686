' Wraps a SerialPort so that received bytes reach subscribers as NewSerialDataRecieved events
' carrying byte arrays. The constructor picks a port from those present, and a change of PortName
' in the settings queries that port's driver for the baud rates it supports. StartListening builds
' and opens a fresh port from the current settings each time it is called, and StopListening
' assumes it has run at least once.
Imports System.IO.Ports

Public Class SerialPortManager : Implements IDisposable

#Region "Fields/Properties"

    Private _serialPort As SerialPort
    Private _currentSerialSettings As SerialSettings = New SerialSettings()
    Private _latestRecieved As String = String.Empty


#End Region

    ' Constructor for a new serialport manager
    Public Sub New(portName As String)
        ' Set the port's settings
        _currentSerialSettings.PortNameCollection = SerialPort.GetPortNames()
        ' The handler is attached before PortName is assigned below, so that if the assignment
        ' raises PropertyChanged, the baud-rate list is refreshed for the chosen port.
        AddHandler _currentSerialSettings.PropertyChanged, AddressOf _currentSerialSettings_PropertyChanged

        ' With no ports present, PortName stays unset. Otherwise the requested name is used if it
        ' is present, or else the first port found.
        If _currentSerialSettings.PortNameCollection.Length > 0 Then
            If _currentSerialSettings.PortNameCollection.Contains(portName) Then
                _currentSerialSettings.PortName = portName
            Else
                _currentSerialSettings.PortName = _currentSerialSettings.PortNameCollection(0)
            End If
        End If
    End Sub

    Protected Overrides Sub Finalize()
        Dispose(False)
    End Sub

#Region "Events"

    Public Event NewSerialDataRecieved As EventHandler(Of SerialDataEventArgs)
#End Region

#Region "Properties"
    ''' <summary>
    ''' Assigning a new settings object does not attach the PropertyChanged handler to it.
    ''' </summary>
    Public Property CurrentSerialSettings() As SerialSettings
        Get
            Return _currentSerialSettings
        End Get
        Set(value As SerialSettings)
            _currentSerialSettings = value
        End Set
    End Property

#End Region

#Region "Methods"
    Private Sub _currentSerialSettings_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        If e.PropertyName.Equals("PortName") Then
            UpdateBaudRateCollection()
        End If
    End Sub

    ''' <summary>
    ''' SerialPort raises DataReceived on a secondary thread, so subscribers run there too. If Read
    ''' returns fewer bytes than reported, the array is trimmed, for example from 8 bytes down to
    ''' the 5 actually read. Errors are logged rather than passed to the caller.
    ''' </summary>
    Private Sub _serialPort_DataReceived(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs)
        Try
            Dim dataLength As Integer = _serialPort.BytesToRead
            Dim data As Byte() = New Byte(dataLength - 1) {}

            Dim intDataRead As Integer = _serialPort.Read(data, 0, dataLength)

            If intDataRead = 0 Then
                ' Nothing to read
                Return
            End If

            If intDataRead < dataLength Then
                ReDim Preserve data(intDataRead - 1)
            End If

            ' Fire the new SerialData Event
            RaiseEvent NewSerialDataRecieved(Me, New SerialDataEventArgs(data))

        Catch ex As Exception
            RKbaseCommon.ErrHandler.LogErr(ex)
        End Try
    End Sub

    Public Function StartListening() As Boolean

        If _serialPort IsNot Nothing AndAlso _serialPort.IsOpen Then
            ' Close the serial Port
            _serialPort.Close()
        End If

        _serialPort = New SerialPort(_currentSerialSettings.PortName, _currentSerialSettings.BaudRate, _currentSerialSettings.Parity, _currentSerialSettings.DataBits, _currentSerialSettings.StopBits)
        ' RTS and DTR are held low on every new port.
        _serialPort.RtsEnable = False
        _serialPort.DtrEnable = False
        AddHandler _serialPort.DataReceived, AddressOf _serialPort_DataReceived

        ' Open the serial port
        _serialPort.Open()

        ' Open throws on failure rather than returning False.
        Return _serialPort.IsOpen
    End Function

    Public Sub StopListening()
        ' Close the serial port
        _serialPort.Close()
    End Sub

    Private Sub UpdateBaudRateCollection()
        ' Temporarily create a new SerialPort to interogate for available baud rate settings
        Dim tempPort As New SerialPort(_currentSerialSettings.PortName)
        ' The port must be open for its base stream, and the driver data read below, to exist.
        tempPort.Open()

        ' The driver's settable-baud bit mask sits in non-public fields of the stream, so it is
        ' read through reflection.
        Dim commProp As Object = tempPort.BaseStream.[GetType]().GetField("commProp", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance).GetValue(tempPort.BaseStream)

        Dim dwSettableBaud As Integer = CInt(commProp.[GetType]().GetField("dwSettableBaud", System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance).GetValue(commProp))

        tempPort.Close()

        _currentSerialSettings.UpdateBaudRateCollection(dwSettableBaud)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Only an explicit Dispose detaches the event handler. Both paths close the port if it is open
    ''' and dispose it.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If disposing AndAlso _serialPort IsNot Nothing Then
            RemoveHandler _serialPort.DataReceived, AddressOf _serialPort_DataReceived
        End If

        If _serialPort IsNot Nothing Then
            If _serialPort.IsOpen Then
                _serialPort.Close()
            End If
            _serialPort.Dispose()
        End If
    End Sub

#End Region
End Class
