' Sets up the message channels of the SMS service: up to four serial modems whose settings come
' from columns of a configuration recordset, two script-based channels read from the same
' recordset, and one channel governed by the telefono flag. Each of puerto_conf1 to puerto_conf4
' builds a fresh SerialPort, wires its DataReceived handler, opens it and then runs the matching
' inicia_modem routine. A modem counts as ready only after its AT setup has been written.
' reinicia_modem resets an open modem and reruns that same configuration path with the shared
' rst_sms_conf recordset. Failures are caught in each routine, written to the event log and to
' errors_log, and reported as False.
Imports System.ServiceProcess
Imports System.Configuration.Install

Imports System.IO.Ports
Imports System.Threading
Imports ADODB
Partial Public Class mensajes
    Inherits System.ServiceProcess.ServiceBase


    ''' <summary>
    ''' Runs puerto_2 on a new thread stored in thread_puerto_2, so the caller returns at once while
    ''' that routine keeps running; inicialize_3 to inicialize_7 follow the same pattern for their
    ''' own routines and fields.
    ''' </summary>
    Private Sub inicialize_2()
        thread_puerto_2 = New Thread(AddressOf puerto_2)
        thread_puerto_2.Start()
    End Sub

    Private Sub inicialize_3()
        thread_puerto_3 = New Thread(AddressOf puerto_3)
        thread_puerto_3.Start()
    End Sub

    Private Sub inicialize_4()
        thread_puerto_4 = New Thread(AddressOf puerto_4)
        thread_puerto_4.Start()
    End Sub

    Private Sub inicialize_5()
        thread_puerto_5 = New Thread(AddressOf puerto_5)
        thread_puerto_5.Start()
    End Sub

    Private Sub inicialize_6()
        thread_puerto_6 = New Thread(AddressOf puerto_6)
        thread_puerto_6.Start()
    End Sub

    Private Sub inicialize_7()
        thread_puerto_7 = New Thread(AddressOf puerto_7)
        thread_puerto_7.Start()
    End Sub

    ''' <summary>
    ''' Translates the Spanish parity names stored in the configuration (Par, Impar, Marca, Ninguno,
    ''' Espacio) to Parity values. Matching is exact and case-sensitive, so any other text,
    ''' including an empty field, leaves paridad at its default of zero, which is Parity.None.
    ''' </summary>
    Private Function tip_par(ByVal par As String) As System.IO.Ports.Parity
        Dim paridad As System.IO.Ports.Parity

        Select Case (par)
            Case "Par"
                paridad = Parity.Even
            Case "Impar"
                paridad = Parity.Odd
            Case "Marca"
                paridad = Parity.Mark
            Case "Ninguno"
                paridad = Parity.None
            Case "Espacio"
                paridad = Parity.Space
        End Select

        Return paridad
    End Function

    ''' <summary>
    ''' Returns True only when the puerto2 column names a port, the port opens and inicia_modem_2
    ''' succeeds. The current row of the recordset must supply puerto2, velocidad2, pariedad2,
    ''' num_bits2 and bits2.
    ''' </summary>
    Friend Function puerto_conf2(ByVal rst_serial As Recordset) As Boolean

        ' serialport2 is reassigned on every call; reinicia_modem closes the earlier instance
        ' before it calls this routine again.
        serialport2 = New SerialPort()

        Try
            puerto_conf2 = False
            If Not (serialport2 Is Nothing) Then
                If serialport2.IsOpen = True Then serialport2.Close()
            End If


            ' DBNull and empty text are treated the same way: no handler is attached, no port is
            ' opened and the function returns False.
            If IsDBNull(rst_serial.Fields("puerto2").Value) = False Then
                If rst_serial.Fields("puerto2").Value.ToString <> "" Then
                    AddHandler serialport2.DataReceived, AddressOf SerialPort2_DataReceived

                    ' Field values are assigned through implicit conversions, for example a
                    ' velocidad2 value of "9600" becomes the integer baud rate and a bits2 value
                    ' of "1" becomes StopBits.One. Text that does not convert throws, and the
                    ' Catch returns False.
                    serialport2.PortName = rst_serial.Fields("puerto2").Value.ToString
                    serialport2.BaudRate = rst_serial.Fields("velocidad2").Value.ToString
                    serialport2.Parity = tip_par(rst_serial.Fields("pariedad2").Value.ToString)
                    serialport2.DataBits = rst_serial.Fields("num_bits2").Value.ToString
                    serialport2.StopBits = rst_serial.Fields("bits2").Value.ToString

                    ' A threshold of one byte raises DataReceived as soon as any byte arrives, so
                    ' modem replies reach SerialPort2_DataReceived without waiting for a fuller
                    ' buffer.
                    serialport2.ReceivedBytesThreshold = "1"

                    serialport2.DtrEnable = False

                    serialport2.Handshake = Handshake.None

                    serialport2.ReadBufferSize = "1024"
                    serialport2.WriteBufferSize = "1024"

                    ' A write that cannot finish within 500 ms throws a TimeoutException, which
                    ' ends configuration through the Catch.
                    serialport2.WriteTimeout = "500"

                    serialport2.RtsEnable = True

                    ' Text is encoded with the system's default ANSI code page, which decides how
                    ' accented characters in messages are sent to the modem.
                    serialport2.Encoding = Text.Encoding.Default

                    serialport2.Open()

                    ' An open port whose AT initialisation fails still returns False, and the port
                    ' is left open.
                    If inicia_modem_2() Then
                        puerto_conf2 = True
                    End If

                End If
            End If

        Catch ex As Exception
            puerto_conf2 = False
            eventlog_sms.WriteEntry("Error Puerto Conf Módem 2 - " & ex.Message)

            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - puerto_conf2")

            Err.Clear()

        End Try

    End Function

    ''' <summary>
    ''' Same flow as puerto_conf2, reading the columns suffixed 3 and finishing with inicia_modem_3.
    ''' </summary>
    Friend Function puerto_conf3(ByVal rst_serial As Recordset) As Boolean

        serialport3 = New SerialPort()
        Try
            puerto_conf3 = False
            If Not (serialport3 Is Nothing) Then
                If serialport3.IsOpen = True Then serialport3.Close()
            End If

            If IsDBNull(rst_serial.Fields("puerto3").Value) = False Then
                If rst_serial.Fields("puerto3").Value.ToString <> "" Then
                    AddHandler serialport3.DataReceived, AddressOf SerialPort3_DataReceived

                    serialport3.PortName = rst_serial.Fields("puerto3").Value.ToString
                    serialport3.BaudRate = rst_serial.Fields("velocidad3").Value.ToString
                    serialport3.Parity = tip_par(rst_serial.Fields("pariedad3").Value.ToString)
                    serialport3.DataBits = rst_serial.Fields("num_bits3").Value.ToString
                    serialport3.StopBits = rst_serial.Fields("bits3").Value.ToString

                    serialport3.ReceivedBytesThreshold = "1"

                    serialport3.DtrEnable = False

                    serialport3.Handshake = Handshake.None

                    serialport3.ReadBufferSize = "1024"
                    serialport3.WriteBufferSize = "1024"

                    serialport3.WriteTimeout = "500"

                    serialport3.RtsEnable = True

                    serialport3.Encoding = Text.Encoding.Default

                    serialport3.Open()


                    If inicia_modem_3() Then
                        puerto_conf3 = True
                    End If

                End If
            End If

        Catch ex As Exception
            puerto_conf3 = False

            eventlog_sms.WriteEntry("Error Puerto Conf Módem 3 - " & ex.Message)

            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - puerto_conf3")
            Err.Clear()

        End Try

    End Function

    ''' <summary>
    ''' Same flow as puerto_conf2, reading the columns suffixed 4 and finishing with inicia_modem_4.
    ''' </summary>
    Friend Function puerto_conf4(ByVal rst_serial As Recordset) As Boolean

        serialport4 = New SerialPort()
        Try
            puerto_conf4 = False
            If Not (serialport4 Is Nothing) Then
                If serialport4.IsOpen = True Then serialport4.Close()
            End If

            If IsDBNull(rst_serial.Fields("puerto4").Value) = False Then
                If rst_serial.Fields("puerto4").Value.ToString <> "" Then
                    AddHandler serialport4.DataReceived, AddressOf SerialPort4_DataReceived

                    serialport4.PortName = rst_serial.Fields("puerto4").Value.ToString
                    serialport4.BaudRate = rst_serial.Fields("velocidad4").Value.ToString
                    serialport4.Parity = tip_par(rst_serial.Fields("pariedad4").Value.ToString)
                    serialport4.DataBits = rst_serial.Fields("num_bits4").Value.ToString
                    serialport4.StopBits = rst_serial.Fields("bits4").Value.ToString

                    serialport4.ReceivedBytesThreshold = "1"

                    serialport4.DtrEnable = False

                    serialport4.Handshake = Handshake.None

                    serialport4.ReadBufferSize = "1024"
                    serialport4.WriteBufferSize = "1024"

                    serialport4.WriteTimeout = "500"

                    serialport4.RtsEnable = True

                    serialport4.Encoding = Text.Encoding.Default

                    serialport4.Open()


                    If inicia_modem_4() Then
                        puerto_conf4 = True
                    End If

                End If
            End If

        Catch ex As Exception
            puerto_conf4 = False

            eventlog_sms.WriteEntry("Error Puerto Conf Módem 4 - " & ex.Message)

            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - puerto_conf4")
            Err.Clear()

        End Try

    End Function


    ''' <summary>
    ''' Same flow as puerto_conf2 using the columns suffixed 1. Here the SerialPort is created
    ''' inside the Try, so a failure while constructing it is also caught and reported as False.
    ''' </summary>
    Friend Function puerto_conf1(ByVal rst_serial As Recordset) As Boolean

        Try
            serialport1 = New SerialPort()
            puerto_conf1 = False
            If Not (serialport1 Is Nothing) Then
                If serialport1.IsOpen = True Then serialport1.Close()
            End If


            If IsDBNull(rst_serial.Fields("puerto1").Value) = False Then
                If rst_serial.Fields("puerto1").Value.ToString <> "" Then
                    AddHandler serialport1.DataReceived, AddressOf SerialPort1_DataReceived

                    serialport1.PortName = rst_serial.Fields("puerto1").Value.ToString
                    serialport1.BaudRate = rst_serial.Fields("velocidad1").Value.ToString
                    serialport1.Parity = tip_par(rst_serial.Fields("pariedad1").Value.ToString)
                    serialport1.DataBits = rst_serial.Fields("num_bits1").Value.ToString
                    serialport1.StopBits = rst_serial.Fields("bits1").Value.ToString

                    serialport1.ReceivedBytesThreshold = "1"

                    serialport1.DtrEnable = False

                    serialport1.Handshake = Handshake.None

                    serialport1.ReadBufferSize = "1024"
                    serialport1.WriteBufferSize = "1024"

                    serialport1.WriteTimeout = "500"

                    serialport1.RtsEnable = True

                    serialport1.Encoding = Text.Encoding.Default

                    serialport1.Open()

                    If inicia_modem_1() Then
                        puerto_conf1 = True
                    End If


                End If
            End If

        Catch ex As Exception
            puerto_conf1 = False

            eventlog_sms.WriteEntry("Error Puerto Conf Módem 1 - " & ex.Message)
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - puerto_conf1")
            Err.Clear()

        End Try

    End Function

    ''' <summary>
    ''' Enables the first script channel. It returns True only when a network is available and
    ''' script1 holds text. script2 and script3 are optional and are copied only when present, so a
    ''' missing one leaves its field with whatever value it already had.
    ''' </summary>
    Friend Function puerto_conf5(ByVal rst_serial As Recordset) As Boolean

        Try
            puerto_conf5 = False
            ' Without a network connection none of the script fields are read and the result stays
            ' False.
            If My.Computer.Network.IsAvailable Then
                If IsDBNull(rst_serial.Fields("script1").Value) = False Then
                    If rst_serial.Fields("script1").Value.ToString <> "" Then
                        script1 = rst_serial.Fields("script1").Value.ToString
                        puerto_conf5 = True
                    End If
                End If

                If IsDBNull(rst_serial.Fields("script2").Value) = False Then
                    If rst_serial.Fields("script2").Value.ToString <> "" Then
                        script2 = rst_serial.Fields("script2").Value.ToString
                    End If
                End If

                If IsDBNull(rst_serial.Fields("script3").Value) = False Then
                    If rst_serial.Fields("script3").Value.ToString <> "" Then
                        script3 = rst_serial.Fields("script3").Value.ToString
                    End If
                End If

            End If

        Catch ex As Exception
            puerto_conf5 = False
            eventlog_sms.WriteEntry("Error Puerto Conf Web Service - " & ex.Message)

            errors_log(ex.Message, "SMS Messaje - frm_pri - puerto_conf5")

            Err.Clear()
        End Try

    End Function

    ''' <summary>
    ''' Mirrors puerto_conf5 for the second script set, reading script1_1, script2_1 and script3_1;
    ''' only script1_1 decides the result.
    ''' </summary>
    Friend Function puerto_conf6(ByVal rst_serial As Recordset) As Boolean

        Try
            puerto_conf6 = False
            If My.Computer.Network.IsAvailable Then
                If IsDBNull(rst_serial.Fields("script1_1").Value) = False Then
                    If rst_serial.Fields("script1_1").Value.ToString <> "" Then
                        script1_1 = rst_serial.Fields("script1_1").Value.ToString
                        puerto_conf6 = True
                    End If
                End If

                If IsDBNull(rst_serial.Fields("script2_1").Value) = False Then
                    If rst_serial.Fields("script2_1").Value.ToString <> "" Then
                        script2_1 = rst_serial.Fields("script2_1").Value.ToString
                    End If
                End If

                If IsDBNull(rst_serial.Fields("script3_1").Value) = False Then
                    If rst_serial.Fields("script3_1").Value.ToString <> "" Then
                        script3_1 = rst_serial.Fields("script3_1").Value.ToString
                    End If
                End If

            End If

        Catch ex As Exception
            puerto_conf6 = False
            eventlog_sms.WriteEntry("Error Puerto Conf Web Service - " & ex.Message)

            errors_log(ex.Message, "SMS Messaje - frm_pri - puerto_conf5")

            Err.Clear()
        End Try

    End Function

    ''' <summary>
    ''' The result simply follows the telefono flag: True when it is set, False otherwise or on any
    ''' exception.
    ''' </summary>
    Friend Function puerto_conf7(ByVal rst_serial As Recordset) As Boolean
        Try
            puerto_conf7 = False
            If telefono Then
                puerto_conf7 = True
            End If
        Catch ex As Exception
            puerto_conf7 = False

            System.Diagnostics.EventLog.WriteEntry(ex.Message, "SMS Messaje - frm_pri - puerto_conf7")

            errors_log(ex.Message, "SMS Messaje - frm_pri - puerto_conf7")

            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Resets the modem numbered 1 to 4 by the argument; any other number does nothing. Only a port
    ''' that exists and is open is reset, so a modem whose port never opened is not reconfigured
    ''' here.
    ''' </summary>
    Friend Function reinicia_modem(ByVal modem As Integer) As Boolean

        Try

            If modem = 1 Then

                If Not (serialport1 Is Nothing) Then
                    If serialport1.IsOpen = True Then


                        ' ATZ&F resets the modem and restores its factory settings, which clears
                        ' the text-mode setup; the reconfiguration below sends that setup again
                        ' through inicia_modem_1.
                        serialport1.Write("ATZ&F" & vbCr)

                        ' The sixty-second pause blocks the calling thread while the modem
                        ' restarts, so each reset stalls its caller for more than a minute.
                        System.Threading.Thread.Sleep(60000)

                        ' The port must be closed before puerto_conf1 opens a new SerialPort on
                        ' the same port name, because opening a port that is still held fails.
                        serialport1.Close()

                        ' Reconfigures from the shared rst_sms_conf recordset, so its current row
                        ' must still hold the port 1 settings.
                        puerto_conf1(rst_sms_conf)


                    End If
                End If

            End If


            ' Modems 2 to 4 follow the same reset, wait, close and reconfigure sequence, each with
            ' its own port and puerto_conf routine.
            If modem = 2 Then

                If Not (serialport2 Is Nothing) Then
                    If serialport2.IsOpen = True Then


                        serialport2.Write("ATZ&F" & vbCr)


                        System.Threading.Thread.Sleep(60000)

                        serialport2.Close()

                        puerto_conf2(rst_sms_conf)

                    End If
                End If


            End If

            If modem = 3 Then

                If Not (serialport3 Is Nothing) Then
                    If serialport3.IsOpen = True Then

                        serialport3.Write("ATZ&F" & vbCr)

                        System.Threading.Thread.Sleep(60000)

                        serialport3.Close()
                        puerto_conf3(rst_sms_conf)

                    End If
                End If


            End If


            If modem = 4 Then


                If Not (serialport4 Is Nothing) Then
                    If serialport4.IsOpen = True Then
                        serialport4.Write("ATZ&F" & vbCr)

                        System.Threading.Thread.Sleep(60000)

                        serialport4.Close()
                        puerto_conf4(rst_sms_conf)
                    End If
                End If

            End If

        Catch ex As Exception

            eventlog_sms.WriteEntry("Servicio Mensajes_SMS - mensajes - reinicia_modem - " & ex.Message)

            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - reinicia_modem")

            Err.Clear()

            eventlog_sms.WriteEntry("Reinicia Modem - " & ex.Message)
            ' Any failure during a reset marks all four modem channels as failed in every row of
            ' sms_conf, whichever modem was being reset. Each estado column is set to 'False' and
            ' each mensaje column gets a matching text.
            dbs.Execute("update sms_conf set estado1 = 'False', mensaje1 = 'Falla Puerto 1 - Reinicia Modem', " _
                            & "estado2 = 'False', mensaje2 = 'Falla Puerto 2  - Reinicia Modem'," _
                            & "estado3 = 'False', mensaje3 = 'Falla Puerto 3  - Reinicia Modem'," _
                            & "estado4 = 'False', mensaje4 = 'Falla Puerto 4  - Reinicia Modem'")

        End Try
    End Function

    ''' <summary>
    ''' Puts modem 1 into SMS text mode with AT+CMGF=1 and then sets the text-mode parameters with
    ''' AT+CSMP, pausing one second after each command. Replies are not read here; they arrive
    ''' through the DataReceived handler, so True means only that both commands were written to an
    ''' open port. No ATZ&amp;F reset is sent first, unlike modems 2 to 4.
    ''' </summary>
    Friend Function inicia_modem_1() As Boolean
        Try
            If serialport1.IsOpen Then
                serialport1.Write("AT+CMGF=1" & vbCr)
                System.Threading.Thread.Sleep(1000)
                serialport1.Write("AT+CSMP = 17,167,0,0" & vbCr)
                System.Threading.Thread.Sleep(1000)
                inicia_modem_1 = True
            Else
                inicia_modem_1 = False
            End If
        Catch ex As Exception
            inicia_modem_1 = False
            eventlog_sms.WriteEntry("Módem 1 = " & ex.Message)
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - inicia_modem_1")
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Same as inicia_modem_1, but ATZ&amp;F is sent first to reset the modem, so the sequence
    ''' takes about three seconds.
    ''' </summary>
    Friend Function inicia_modem_2() As Boolean
        Try
            If serialport2.IsOpen Then
                serialport2.Write("ATZ&F" & vbCr)
                System.Threading.Thread.Sleep(1000)
                serialport2.Write("AT+CMGF=1" & vbCr)
                System.Threading.Thread.Sleep(1000)
                serialport2.Write("AT+CSMP = 17,167,0,0" & vbCr)
                System.Threading.Thread.Sleep(1000)
                inicia_modem_2 = True
            Else
                inicia_modem_2 = False
            End If
        Catch ex As Exception
            inicia_modem_2 = False
            eventlog_sms.WriteEntry("Módem 2 = " & ex.Message)
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - inicia_modem2")
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Same sequence as inicia_modem_2 for modem 3. When the port is closed no branch sets the
    ''' result, so the Boolean default False is returned.
    ''' </summary>
    Friend Function inicia_modem_3() As Boolean
        Try
            If serialport3.IsOpen Then
                serialport3.Write("ATZ&F" & vbCr)
                System.Threading.Thread.Sleep(1000)
                serialport3.Write("AT+CMGF=1" & vbCr)
                System.Threading.Thread.Sleep(1000)
                serialport3.Write("AT+CSMP = 17,167,0,0" & vbCr)
                System.Threading.Thread.Sleep(1000)
                inicia_modem_3 = True
            End If
        Catch ex As Exception
            inicia_modem_3 = False
            eventlog_sms.WriteEntry("Módem 3 = " & ex.Message)
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - inicia_modem3")
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Same sequence as inicia_modem_2 for modem 4.
    ''' </summary>
    Friend Function inicia_modem_4() As Boolean
        Try
            If serialport4.IsOpen Then
                serialport4.Write("ATZ&F" & vbCr)
                System.Threading.Thread.Sleep(1000)
                serialport4.Write("AT+CMGF=1" & vbCr)
                System.Threading.Thread.Sleep(1000)
                serialport4.Write("AT+CSMP = 17,167,0,0" & vbCr)
                System.Threading.Thread.Sleep(1000)
                inicia_modem_4 = True
            Else
                inicia_modem_4 = False
            End If
        Catch ex As Exception
            inicia_modem_4 = False
            eventlog_sms.WriteEntry("Módem 4 = " & ex.Message)
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - inicia_modem4")
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Extracts the signal value from a modem reply that contains "CSQ:", returning the number
    ''' after that marker and before the first comma.
    ''' </summary>
    Private Function obtenerCobertura(ByVal texto As String) As Double
        ' Line breaks become spaces, so the whole reply is one line and Mid can run to its end.
        texto = quitarSaltosLinea(texto, " ")

        ' IndexOf is zero-based while Mid is one-based. For "  +CSQ: 15,99    OK  ", IndexOf gives
        ' 3, so indice is 3 + 4 + 1 = 8, the space just after the colon, and Mid yields " 15,99
        ' OK  ". If "CSQ:" is absent, IndexOf returns -1, indice becomes 4 and parsing starts at
        ' the fourth character.
        Dim indice As Integer = texto.IndexOf("CSQ:") + Len("CSQ:") + 1
        Dim cobertura As Double
        ' The part of the leftover text before the comma, such as "15" from "15,99", goes
        ' through the implicit String-to-Double conversion. Text that is not a number
        ' throws to the caller, because this function has no handler.
        cobertura = Trim(Split(Replace(Mid(texto, indice, Len(texto)), "OK", ""), ",")(0))

        Return cobertura
    End Function

    ''' <summary>
    ''' Each LF and each CR is replaced separately, so a CRLF pair turns into two copies of
    ''' caracterReemplazar; with a space, "OK" &amp; vbCrLf becomes "OK" followed by two spaces.
    ''' </summary>
    Private Function quitarSaltosLinea(ByVal texto As String, ByVal caracterReemplazar As String) As String
        Dim textoSinSaltos As String = Replace(Replace(texto, vbLf, caracterReemplazar), vbCr, caracterReemplazar)
        Return textoSinSaltos
    End Function

End Class
