' Stand-in for a GSM modem on a serial port, the device the SerialPort stand-in talks to: it listens on
' 127.0.0.1, TCP port SERIALPORT_TCP_BASE (61000 when unset) + n for "COMn", and answers the AT dialogue in text
' mode: AT..., AT+CREG? (registered, 0,1), AT+CSQ, AT+CMGS="number" then the text ended by Ctrl+Z
' (+CMGS: n / OK, or the reply given with --cmgs-reply, e.g. "+CMS ERROR: 500"); ESC drops the text.
' Every command line and every SMS is recorded, one line each, in the log file (default
' /tmp/GsmModem_COMn.log): the command as received, and "SMS<tab>number<tab>text" with CR/LF written as \r \n.
' Usage: mono GsmModem.exe COMn [--cmgs-reply "<reply>"] [--log <file>]
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module GsmModem
    Private logFile As String
    Private cmgsReply As String = ""
    Private sent As Integer

    Sub Main(ByVal args As String())
        If args.Length = 0 OrElse Not args(0).ToUpperInvariant().StartsWith("COM") Then
            Console.Error.WriteLine("usage: GsmModem.exe COMn [--cmgs-reply ""<reply>""] [--log <file>]")
            Environment.Exit(2)
        End If
        logFile = "/tmp/GsmModem_" & args(0).ToUpperInvariant() & ".log"
        For i As Integer = 1 To args.Length - 2
            If args(i) = "--cmgs-reply" Then cmgsReply = args(i + 1)
            If args(i) = "--log" Then logFile = args(i + 1)
        Next
        Dim base As Integer
        If Not Integer.TryParse(Environment.GetEnvironmentVariable("SERIALPORT_TCP_BASE"), base) Then base = 61000
        Dim listener As New TcpListener(IPAddress.Loopback, base + CInt(args(0).Substring(3)))
        listener.Start()
        Console.WriteLine("GSM modem on " & args(0) & " (127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port & "), log " & logFile)
        Do
            Dim line As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(AddressOf Serve)
            worker.IsBackground = True
            worker.Start(line)
        Loop
    End Sub

    Private Sub Serve(ByVal state As Object)
        Using line As TcpClient = DirectCast(state, TcpClient)
            Dim stream As NetworkStream = line.GetStream()
            Dim latin As Encoding = Encoding.GetEncoding("ISO-8859-1")
            Dim pending As New StringBuilder
            Dim number As String = Nothing
            Dim chunk(1023) As Byte
            Try
                Do
                    Dim count As Integer = stream.Read(chunk, 0, chunk.Length)
                    If count = 0 Then Exit Do
                    For Each c As Char In latin.GetString(chunk, 0, count)
                        If number IsNot Nothing Then
                            ' Text mode after AT+CMGS: the text ends with Ctrl+Z (send) or ESC (drop).
                            If c = ChrW(26) Then
                                Record("SMS" & vbTab & number & vbTab & pending.ToString().Replace(vbCr, "\r").Replace(vbLf, "\n"))
                                Thread.Sleep(300)
                                If cmgsReply <> "" Then
                                    Send(stream, vbCrLf & cmgsReply & vbCrLf)
                                Else
                                    Send(stream, vbCrLf & "+CMGS: " & Interlocked.Increment(sent) & vbCrLf & vbCrLf & "OK" & vbCrLf)
                                End If
                                number = Nothing
                                pending.Clear()
                            ElseIf c = ChrW(27) Then
                                Send(stream, vbCrLf & "OK" & vbCrLf)
                                number = Nothing
                                pending.Clear()
                            Else
                                pending.Append(c)
                            End If
                        ElseIf c = vbCr Then
                            Dim command As String = pending.ToString().Trim()
                            pending.Clear()
                            If command <> "" Then
                                Record(command)
                                number = Reply(stream, command)
                            End If
                        ElseIf c <> vbLf Then
                            pending.Append(c)
                        End If
                    Next
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    ' Answers one command line; returns the number when it opens the text of an SMS.
    Private Function Reply(ByVal stream As NetworkStream, ByVal command As String) As String
        Dim upper As String = command.ToUpperInvariant().Replace(" ", "")
        If upper.StartsWith("AT+CMGS=") Then
            Send(stream, vbCrLf & "> ")
            Return command.Substring(command.IndexOf("=") + 1).Trim().Trim(""""c)
        ElseIf upper = "AT+CREG?" Then
            Send(stream, vbCrLf & "+CREG: 0,1" & vbCrLf & vbCrLf & "OK" & vbCrLf)
        ElseIf upper = "AT+CSQ" Then
            Send(stream, vbCrLf & "+CSQ: 20,99" & vbCrLf & vbCrLf & "OK" & vbCrLf)
        ElseIf upper.StartsWith("AT") Then
            Send(stream, vbCrLf & "OK" & vbCrLf)
        Else
            Send(stream, vbCrLf & "ERROR" & vbCrLf)
        End If
        Return Nothing
    End Function

    Private Sub Send(ByVal stream As NetworkStream, ByVal text As String)
        Dim bytes As Byte() = Encoding.GetEncoding("ISO-8859-1").GetBytes(text)
        stream.Write(bytes, 0, bytes.Length)
    End Sub

    Private Sub Record(ByVal entry As String)
        SyncLock logFile
            File.AppendAllText(logFile, entry & vbLf)
        End SyncLock
    End Sub
End Module
