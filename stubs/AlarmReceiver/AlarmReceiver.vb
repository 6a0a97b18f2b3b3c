' Stand-in for an alarm receiver (SurGard, FBI, D6500, SIA, Ademco or Silent output) or a voice modem on a serial
' port, the device the SerialPort stand-in talks to: it listens on 127.0.0.1, TCP port SERIALPORT_TCP_BASE (61000
' when unset) + n for "COMn", and sends each line read from standard input as it is written, with \xHH, \r, \n and
' \\ as escapes, e.g. 5011 181234E13001003\x14 or 01010 0001[#1234|NBA01]\x13 or \x10R (a modem's ring).
' Whatever the service writes back is printed the same way after "<< ". At the end of the input it waits 3 s for
' the last answers and ends.
' Usage: mono AlarmReceiver.exe COMn
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

Module AlarmReceiver
    Sub Main(ByVal args As String())
        If args.Length = 0 OrElse Not args(0).ToUpperInvariant().StartsWith("COM") Then
            Console.Error.WriteLine("usage: AlarmReceiver.exe COMn")
            Environment.Exit(2)
        End If
        Dim base As Integer
        If Not Integer.TryParse(Environment.GetEnvironmentVariable("SERIALPORT_TCP_BASE"), base) Then base = 61000
        Dim listener As New TcpListener(IPAddress.Loopback, base + CInt(args(0).Substring(3)))
        listener.Start()
        Console.WriteLine("Alarm receiver on " & args(0) & " (127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port & "), waiting for the port to open")
        Dim line As TcpClient = listener.AcceptTcpClient()
        Console.WriteLine("port opened")
        Dim stream As NetworkStream = line.GetStream()
        Dim reader As New Threading.Thread(Sub()
                                               Dim chunk(1023) As Byte
                                               Try
                                                   Do
                                                       Dim count As Integer = stream.Read(chunk, 0, chunk.Length)
                                                       If count = 0 Then Exit Do
                                                       Console.WriteLine("<< " & Escape(Encoding.GetEncoding(28591).GetString(chunk, 0, count)))
                                                   Loop
                                               Catch ex As Exception
                                               End Try
                                               Console.WriteLine("port closed")
                                           End Sub)
        reader.IsBackground = True
        reader.Start()
        Dim text As String = Console.ReadLine()
        While text IsNot Nothing
            Dim bytes As Byte() = Encoding.GetEncoding(28591).GetBytes(Unescape(text))
            stream.Write(bytes, 0, bytes.Length)
            text = Console.ReadLine()
        End While
        Threading.Thread.Sleep(3000)
    End Sub

    Private Function Unescape(ByVal text As String) As String
        Return Regex.Replace(text, "\\(x[0-9A-Fa-f]{2}|r|n|\\)", Function(m As Match) If(m.Value = "\r", vbCr, If(m.Value = "\n", vbLf, If(m.Value = "\\", "\", ChrW(Convert.ToInt32(m.Value.Substring(2), 16))))))
    End Function

    Private Function Escape(ByVal text As String) As String
        Return Regex.Replace(text.Replace("\", "\\"), "[\x00-\x1F\x7F-\xFF]", Function(m As Match) "\x" & AscW(m.Value(0)).ToString("X2"))
    End Function
End Module
