' Stand-in for System.IO.Ports.SerialPort, which Mono can't use here: it never raises DataReceived, throws on
' ReceivedBytesThreshold and can't open a pty. It sits in the global namespace, so the programs' unqualified
' "SerialPort" finds it before Imports System.IO.Ports. The line to the device is a local TCP connection:
' port "COMn" is 127.0.0.1, TCP port base + n, base from the environment variable SERIALPORT_TCP_BASE
' (61000 when unset: above Linux's ephemeral ports, which a closed client connection can hold in TIME_WAIT),
' where the device stand-in (GSM modem, alarm receiver) listens. Bytes that arrive are
' buffered and raise DataReceived on the port's reading thread, as the real port raises it on a thread of its own.
Imports System.IO
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Threading

Public Class SerialPort
    Implements IDisposable

    Public Event DataReceived As SerialDataReceivedEventHandler

    Public Property PortName As String = "COM1"
    Public Property Parity As Parity = Parity.None
    Public Property Handshake As Handshake = Handshake.None
    Public Property DtrEnable As Boolean
    Public Property RtsEnable As Boolean
    Public Property ReadBufferSize As Integer = 4096
    Public Property WriteBufferSize As Integer = 2048
    Public Property WriteTimeout As Integer = -1
    Public Property ReceivedBytesThreshold As Integer = 1
    Public Property Encoding As Encoding = New ASCIIEncoding

    Private _baudRate As Integer = 9600
    Private _dataBits As Integer = 8
    Private _stopBits As StopBits = StopBits.One
    Private client As TcpClient
    Private ReadOnly buffer As New List(Of Byte)
    ' A port is held by one SerialPort object at a time, as the system's serial ports are.
    Private Shared ReadOnly held As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private holding As String

    Public Property BaudRate As Integer
        Get
            Return _baudRate
        End Get
        Set(value As Integer)
            If value <= 0 Then Throw New ArgumentOutOfRangeException("BaudRate", "Positive number required.")
            _baudRate = value
        End Set
    End Property

    Public Property DataBits As Integer
        Get
            Return _dataBits
        End Get
        Set(value As Integer)
            If value < 5 OrElse value > 8 Then Throw New ArgumentOutOfRangeException("DataBits", "Argument must be between 5 and 8.")
            _dataBits = value
        End Set
    End Property

    Public Property StopBits As StopBits
        Get
            Return _stopBits
        End Get
        Set(value As StopBits)
            If value < StopBits.One OrElse value > StopBits.OnePointFive Then Throw New ArgumentOutOfRangeException("StopBits", "Enum value was out of legal range.")
            _stopBits = value
        End Set
    End Property

    Public ReadOnly Property IsOpen As Boolean
        Get
            Return client IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property BytesToRead As Integer
        Get
            SyncLock buffer
                Return buffer.Count
            End SyncLock
        End Get
    End Property

    Public Sub Open()
        If IsOpen Then Throw New InvalidOperationException("The port is already open.")
        Dim number As Integer
        If PortName Is Nothing OrElse Not PortName.ToUpperInvariant().StartsWith("COM") OrElse Not Integer.TryParse(PortName.Substring(3), number) Then
            Throw New ArgumentException("The given port name does not start with COM/com or does not resolve to a valid serial port.", "PortName")
        End If
        Dim base As Integer
        If Not Integer.TryParse(Environment.GetEnvironmentVariable("SERIALPORT_TCP_BASE"), base) Then base = 61000
        SyncLock held
            If Not held.Add(PortName) Then Throw New UnauthorizedAccessException("Access to the port '" & PortName & "' is denied.")
        End SyncLock
        Dim line As New TcpClient
        Try
            line.Connect("127.0.0.1", base + number)
        Catch ex As SocketException
            line.Close()
            SyncLock held
                held.Remove(PortName)
            End SyncLock
            Throw New IOException("The port '" & PortName & "' does not exist.", ex)
        End Try
        holding = PortName
        If WriteTimeout > 0 Then line.SendTimeout = WriteTimeout
        SyncLock buffer
            buffer.Clear()
        End SyncLock
        client = line
        Dim reader As New Thread(AddressOf Receive)
        reader.IsBackground = True
        reader.Start(line)
    End Sub

    Public Sub Close()
        Dim line As TcpClient = client
        client = Nothing
        If line IsNot Nothing Then
            line.Close()
            SyncLock held
                held.Remove(holding)
            End SyncLock
        End If
        SyncLock buffer
            Monitor.PulseAll(buffer)
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
    End Sub

    Public Sub Write(ByVal text As String)
        If Not IsOpen Then Throw New InvalidOperationException("The port is closed.")
        Dim bytes As Byte() = Encoding.GetBytes(text)
        client.GetStream().Write(bytes, 0, bytes.Length)
    End Sub

    Public Function ReadExisting() As String
        If Not IsOpen Then Throw New InvalidOperationException("The port is closed.")
        SyncLock buffer
            Dim text As String = Encoding.GetString(buffer.ToArray())
            buffer.Clear()
            Return text
        End SyncLock
    End Function

    ' Waits for the next character, as the real port does with its default infinite ReadTimeout.
    Public Function ReadChar() As Integer
        Dim decoder As Decoder = Encoding.GetDecoder()
        Dim one(0) As Char
        SyncLock buffer
            Do
                If Not IsOpen Then Throw New InvalidOperationException("The port is closed.")
                While buffer.Count > 0
                    Dim b As Byte() = {buffer(0)}
                    buffer.RemoveAt(0)
                    If decoder.GetChars(b, 0, 1, one, 0, False) > 0 Then Return AscW(one(0))
                End While
                Monitor.Wait(buffer)
            Loop
        End SyncLock
    End Function

    Public Sub DiscardInBuffer()
        If Not IsOpen Then Throw New InvalidOperationException("The port is closed.")
        SyncLock buffer
            buffer.Clear()
        End SyncLock
    End Sub

    Private Sub Receive(ByVal state As Object)
        Dim line As TcpClient = DirectCast(state, TcpClient)
        Dim chunk(1023) As Byte
        Try
            Dim stream As NetworkStream = line.GetStream()
            Do
                Dim count As Integer = stream.Read(chunk, 0, chunk.Length)
                If count = 0 Then Exit Do
                Dim waiting As Integer
                SyncLock buffer
                    For i As Integer = 0 To count - 1
                        buffer.Add(chunk(i))
                    Next
                    waiting = buffer.Count
                    Monitor.PulseAll(buffer)
                End SyncLock
                If waiting >= ReceivedBytesThreshold Then
                    ' SerialDataReceivedEventArgs has no public constructor.
                    Dim args As SerialDataReceivedEventArgs = CType(Activator.CreateInstance(GetType(SerialDataReceivedEventArgs), BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Object() {SerialData.Chars}, Nothing), SerialDataReceivedEventArgs)
                    RaiseEvent DataReceived(Me, args)
                End If
            Loop While client Is line
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
        End Try
    End Sub
End Class
