' Checks and prepares up to four serial GSM modems, and sends SMS text through the first one. Each
' conf_puertoN probes its own port with AT, AT+CREG? and AT+CSQ, and writes the outcome to the
' estadoN and mensajeN columns of sms_conf through the shared dbs connection. It then unlocks the
' SIM with the PIN held in the recordset's pin_codN field. Every exchange writes a command, sleeps
' so the modem can answer, then reads or discards the input buffer, so each call blocks for
' several seconds. Failures are caught, logged to eventlog_sms and errors_log, and returned as
' False.
Imports System.IO.Ports
Imports System.Threading
Imports System.Windows.Forms


Partial Public Class mensajes
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Probes modem 1 on serialport1 and stores its status for the language in idioma. Returns True
    ''' once the probes have run on an open port, whatever the modem answered, so callers must read
    ''' sms_conf to learn whether the modem is usable.
    ''' </summary>
    Private Function conf_puerto1(rst_serial As ADODB.Recordset) As Boolean
        Try
            ' When the port is closed, nothing is written and the loop repeats for as long as
            ' puerto_conf1 returns True. A False from it ends the loop, and the method then
            ' returns False.
            Do
                If serialport1.IsOpen Then
                    ' Chr(13) ends the command line. The one-second sleep gives the modem time to
                    ' answer before ReadExisting takes whatever has arrived in the buffer.
                    serialport1.Write("AT" & Chr(13))
                    Thread.Sleep(1000)
                    ' Any reply containing "OK" counts as success, wherever it appears in the
                    ' buffered text.
                    If (serialport1.ReadExisting.IndexOf("OK") >= 0) Then

                        ' Only the exact value "English" selects the English texts. Any other
                        ' value, Nothing included, selects the Spanish ones.
                        If idioma = "English" Then
                            ' The UPDATE has no WHERE clause, so it sets these columns on every
                            ' row of sms_conf.
                            dbs.Execute("update sms_conf set estado1 = 'True', mensaje1 = 'Modem 1 OK'")
                        Else
                            dbs.Execute("update sms_conf set estado1 = 'True', mensaje1 = 'Modem 1 Iniciado OK'")
                        End If

                    Else

                        If idioma = "English" Then
                            dbs.Execute("update sms_conf set estado1 = 'False', mensaje1 = 'Modem 1 Fail'")
                        Else
                            dbs.Execute("update sms_conf set estado1 = 'False', mensaje1 = 'Modem 1 No Iniciado'")
                        End If

                    End If
                    ' Leftover bytes are cleared before the next command, so the next IndexOf
                    ' cannot match text from the AT reply.
                    serialport1.DiscardInBuffer()
                    serialport1.Write("AT+CREG?" & Chr(13))
                    Thread.Sleep(1000)
                    ' This result overwrites what the AT check just stored, so after the call
                    ' estado1 and mensaje1 show the registration check alone. A reply such as
                    ' "+CREG: 0,1" passes. Any reply without the substring "0,1" is stored as a
                    ' failure.
                    If (serialport1.ReadExisting.IndexOf("0,1") >= 0) Then
                        If idioma = "English" Then
                            dbs.Execute("update sms_conf set estado1 = 'True', mensaje1 = 'Modem 1 OK'")
                        Else
                            dbs.Execute("update sms_conf set estado1 = 'True', mensaje1 = 'Modem 1 Iniciado OK'")
                        End If
                    Else

                        If idioma = "English" Then
                            dbs.Execute("update sms_conf set estado1 = 'False', mensaje1 = 'Modem 1 Fail'")
                        Else
                            dbs.Execute("update sms_conf set estado1 = 'False', mensaje1 = 'Modem 1 No Iniciado'")
                        End If

                    End If
                    serialport1.DiscardInBuffer()
                    ' The signal-quality reply is read from the port and then dropped, and
                    ' DiscardInBuffer clears anything still arriving.
                    serialport1.Write("AT+CSQ" & Chr(13))
                    Thread.Sleep(1000)
                    serialport1.ReadExisting().IndexOf("+CSQ: ")
                    serialport1.DiscardInBuffer()

                    ' The PIN is sent only when pin_cod1 is neither DBNull nor an empty string.
                    ' The modem's answer is discarded after one second, so a wrong PIN is not
                    ' detected here.
                    If Not IsDBNull(rst_serial.Fields.Item("pin_cod1").Value) Then
                        If rst_serial.Fields.Item("pin_cod1").Value.ToString <> "" Then
                            serialport1.Write("AT+CPIN=" & rst_serial.Fields.Item("pin_cod1").Value.ToString & Chr(13))
                            Thread.Sleep(1000)
                            serialport1.DiscardInBuffer()
                        End If
                    End If
                    ' Leaves the loop after the first pass on an open port. puerto_conf1 is not
                    ' consulted in that case.
                    Return True
                End If
            Loop While puerto_conf1(rst_serial)
            Return False
        Catch ex As Exception
            ' Sets the return value to False before logging. Err.Clear resets the Visual Basic Err
            ' object so no error state lingers after the handler.
            conf_puerto1 = False
            eventlog_sms.WriteEntry(valida_textbox(ex.Message) & " - Config Modem 1")
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - conf_puerto1")
            Err.Clear()
        End Try
    End Function


    ''' <summary>
    ''' Runs the same probe sequence as conf_puerto1, but on serialport2, writing estado2 and
    ''' mensaje2 and taking the PIN from pin_cod2. Retries go through puerto_conf2.
    ''' </summary>
    Private Function conf_puerto2(rst_serial As ADODB.Recordset) As Boolean
        Try
            Do
                If serialport2.IsOpen Then
                    serialport2.Write("AT" & Chr(13))
                    Thread.Sleep(1000)
                    ' Succeeds if "OK" appears anywhere in what arrived within one second. A
                    ' slower reply reads as a failure.
                    If (serialport2.ReadExisting.IndexOf("OK") >= 0) Then

                        If idioma = "English" Then
                            dbs.Execute("update sms_conf set estado2 = 'True', mensaje2 = 'Modem 2 OK'")
                        Else
                            dbs.Execute("update sms_conf set estado2 = 'True', mensaje2 = 'Modem 2 Iniciado OK'")
                        End If

                    Else

                        If idioma = "English" Then
                            dbs.Execute("update sms_conf set estado2 = 'False', mensaje2 = 'Modem 2 Fail'")
                        Else
                            dbs.Execute("update sms_conf set estado2 = 'False', mensaje2 = 'Modem 2 No Iniciado'")
                        End If

                    End If
                    serialport2.DiscardInBuffer()
                    serialport2.Write("AT+CREG?" & Chr(13))
                    Thread.Sleep(1000)
                    ' Overwrites the AT result for modem 2, so the stored status reflects
                    ' registration only.
                    If (serialport2.ReadExisting.IndexOf("0,1") >= 0) Then
                        If idioma = "English" Then
                            dbs.Execute("update sms_conf set estado2 = 'True', mensaje2 = 'Modem 2 OK'")
                        Else
                            dbs.Execute("update sms_conf set estado2 = 'True', mensaje2 = 'Modem 2 Iniciado OK'")
                        End If

                    Else

                        If idioma = "English" Then
                            dbs.Execute("update sms_conf set estado2 = 'False', mensaje2 = 'Modem 2 Fail'")
                        Else
                            dbs.Execute("update sms_conf set estado2 = 'False', mensaje2 = 'Modem 2 No Iniciado'")
                        End If

                    End If
                    serialport2.DiscardInBuffer()
                    serialport2.Write("AT+CSQ" & Chr(13))
                    Thread.Sleep(1000)
                    serialport2.ReadExisting().IndexOf("+CSQ: ")
                    serialport2.DiscardInBuffer()

                    ' The PIN is skipped when pin_cod2 is null or empty. Otherwise AT+CPIN is
                    ' written and its reply thrown away.
                    If Not IsDBNull(rst_serial.Fields.Item("pin_cod2").Value) Then
                        If rst_serial.Fields.Item("pin_cod2").Value.ToString <> "" Then
                            serialport2.Write("AT+CPIN=" & rst_serial.Fields.Item("pin_cod2").Value.ToString & Chr(13))
                            Thread.Sleep(1000)
                            serialport2.DiscardInBuffer()
                        End If
                    End If
                    ' True only means the port was open and no exception occurred. It does not
                    ' mean the modem answered OK.
                    Return True
                End If
            Loop While puerto_conf2(rst_serial)
            Return False
        Catch ex As Exception
            ' The port-2 error handler logs with its own suffix and source label, so entries can
            ' be told apart from the other modems.
            conf_puerto2 = False
            eventlog_sms.WriteEntry(valida_textbox(ex.Message) & " - Módem Config 2")
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - conf_puerto2")
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Repeats the probe sequence for modem 3: serialport3, columns estado3 and mensaje3, PIN from
    ''' pin_cod3, and retries while puerto_conf3 returns True.
    ''' </summary>
    Private Function conf_puerto3(rst_serial As ADODB.Recordset) As Boolean

        Try
            Do
                If serialport3.IsOpen Then
                    serialport3.Write("AT" & Chr(13))
                    Thread.Sleep(1000)
                    ' The AT reply decides the first status write for modem 3. The AT+CREG? check
                    ' below replaces it.
                    If (serialport3.ReadExisting.IndexOf("OK") >= 0) Then

                        If idioma = "English" Then
                            dbs.Execute("update sms_conf set estado3 = 'True', mensaje3 = 'Modem 3 OK'")
                        Else
                            dbs.Execute("update sms_conf set estado3 = 'True', mensaje3 = 'Modem 3 Iniciado OK'")
                        End If

                    Else

                        If idioma = "English" Then
                            dbs.Execute("update sms_conf set estado3 = 'False', mensaje3= 'Modem 3 Fail'")
                        Else
                            dbs.Execute("update sms_conf set estado3 = 'False', mensaje3 = 'Modem 3 No Iniciado'")
                        End If

                    End If

                    serialport3.DiscardInBuffer()
                    serialport3.Write("AT+CREG?" & Chr(13))
                    Thread.Sleep(1000)
                    ' The substring "0,1" in the registration reply marks modem 3 as ready. Its
                    ' absence stores the failure text instead.
                    If (serialport3.ReadExisting.IndexOf("0,1") >= 0) Then
                        If idioma = "English" Then
                            dbs.Execute("update sms_conf set estado3 = 'True', mensaje3 = 'Modem 3 OK'")
                        Else
                            dbs.Execute("update sms_conf set estado3 = 'True', mensaje3 = 'Modem 3 Iniciado OK'")
                        End If

                    Else

                        If idioma = "English" Then
                            dbs.Execute("update sms_conf set estado3 = 'False', mensaje3= 'Modem 3 Fail'")
                        Else
                            dbs.Execute("update sms_conf set estado3 = 'False', mensaje3 = 'Modem 3 No Iniciado'")
                        End If

                    End If

                    serialport3.DiscardInBuffer()
                    serialport3.Write("AT+CSQ" & Chr(13))
                    Thread.Sleep(1000)
                    serialport3.ReadExisting().IndexOf("+CSQ: ")
                    serialport3.DiscardInBuffer()

                    ' The PIN comes from the same recordset row the caller passed in. An empty or
                    ' null pin_cod3 leaves the SIM untouched.
                    If Not IsDBNull(rst_serial.Fields.Item("pin_cod3").Value) Then
                        If rst_serial.Fields.Item("pin_cod3").Value.ToString <> "" Then
                            serialport3.Write("AT+CPIN=" & rst_serial.Fields.Item("pin_cod3").Value.ToString & Chr(13))
                            Thread.Sleep(1000)
                            serialport3.DiscardInBuffer()
                        End If
                    End If
                    Return True

                End If
            Loop While puerto_conf3(rst_serial)
            Return False
        Catch ex As Exception
            ' The exception message goes through valida_textbox before reaching the event log,
            ' while errors_log receives it unchanged.
            conf_puerto3 = False
            eventlog_sms.WriteEntry(valida_textbox(ex.Message) & " - Conf Módem 3")
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - conf_puerto3")
            Err.Clear()
        End Try
    End Function


    ''' <summary>
    ''' Repeats the probe sequence for modem 4: serialport4, columns estado4 and mensaje4, PIN from
    ''' pin_cod4, and retries through puerto_conf4.
    ''' </summary>
    Private Function conf_puerto4(rst_serial As ADODB.Recordset) As Boolean

        Try
            Do
                If serialport4.IsOpen Then
                    serialport4.Write("AT" & Chr(13))
                    Thread.Sleep(1000)
                    ' Each probe blocks for one second, so one pass over an open port takes at
                    ' least three seconds, or four when a PIN is sent.
                    If (serialport4.ReadExisting.IndexOf("OK") >= 0) Then
                        If idioma = "English" Then
                            dbs.Execute("update sms_conf set estado4 = 'True', mensaje4 = 'Modem 4 OK'")
                        Else
                            dbs.Execute("update sms_conf set estado4 = 'True', mensaje4= 'Modem 4 Iniciado OK'")
                        End If
                    Else

                        If idioma = "English" Then
                            dbs.Execute("update sms_conf set estado4 = 'False', mensaje4= 'Modem 4 Fail'")
                        Else
                            dbs.Execute("update sms_conf set estado4 = 'False', mensaje4 = 'Modem 4 No Iniciado'")
                        End If

                    End If
                    serialport4.DiscardInBuffer()
                    serialport4.Write("AT+CREG?" & Chr(13))
                    Thread.Sleep(1000)
                    ' As with the other modems, this second write decides the final estado4 value.
                    If (serialport4.ReadExisting.IndexOf("0,1") >= 0) Then

                        If idioma = "English" Then
                            dbs.Execute("update sms_conf set estado4 = 'True', mensaje4 = 'Modem 4 OK'")
                        Else
                            dbs.Execute("update sms_conf set estado4 = 'True', mensaje4= 'Modem 4 Iniciado OK'")
                        End If

                    Else

                        If idioma = "English" Then
                            dbs.Execute("update sms_conf set estado4 = 'False', mensaje4= 'Modem 4 Fail'")
                        Else
                            dbs.Execute("update sms_conf set estado4 = 'False', mensaje4 = 'Modem 4 No Iniciado'")
                        End If

                    End If
                    serialport4.DiscardInBuffer()
                    serialport4.Write("AT+CSQ" & Chr(13))
                    Thread.Sleep(1000)
                    serialport4.ReadExisting().IndexOf("+CSQ: ")
                    serialport4.DiscardInBuffer()

                    ' Both the DBNull check and the empty-string check must pass before AT+CPIN is
                    ' sent to modem 4.
                    If Not IsDBNull(rst_serial.Fields.Item("pin_cod4").Value) Then

                        If rst_serial.Fields.Item("pin_cod4").Value.ToString <> "" Then
                            serialport4.Write("AT+CPIN=" & rst_serial.Fields.Item("pin_cod4").Value.ToString & Chr(13))
                            Thread.Sleep(1000)
                            serialport4.DiscardInBuffer()
                        End If

                    End If
                    Return True

                End If
            Loop While puerto_conf4(rst_serial)
            Return False
        Catch ex As Exception
            ' Returns False on any exception, including failures raised by dbs.Execute, not only
            ' serial errors.
            conf_puerto4 = False
            eventlog_sms.WriteEntry(valida_textbox(ex.Message) & " - Módem 4")
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - conf_puerto4")
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Sends txtSMS to numero through modem 1 as one or more messages, with a 6-second wait
    ''' after each. True only means every write finished without an exception, since the modem
    ''' replies are discarded unread.
    ''' </summary>
    Private Function enviar_msg_1(numero As String, txtSMS As String) As Boolean
        Try
            Dim sms_1, sms_2, sms_3 As String

            ' Texts of up to 150 characters are sent as a single message in the final Else branch.
            ' Longer texts go through one of the splitting paths below.
            If Len(txtSMS) > 150 Then 'mensaje mayor al permitido por cada SMS envio 2

                sms_1 = Left(txtSMS, 150)
                ' sms_2 holds everything after character 150. For a 220-character text, sms_1 gets
                ' characters 1 to 150 and sms_2 gets the remaining 70.
                sms_2 = Mid(txtSMS, 151, Len(txtSMS) - 150)

                If Len(sms_2) > 150 Then 'mensaje mayor al permitido por cada SMS

                    ' sms_3 must be taken before sms_2 is cut to 150 characters. Everything past
                    ' character 300 goes into sms_3 and is sent in parts of up to 150 characters. For
                    ' example, a 500-character text is sent as parts of 150, 150, 150 and 50 characters.
                    sms_3 = Mid(sms_2, 151, Len(sms_2) - 150)
                    sms_2 = Left(sms_2, 150)

                    ' AT+CMGS carries the quoted number and a carriage return. The one-second
                    ' sleep lets the modem become ready for the message body before it is written.
                    serialport1.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    ' Chr(26), Ctrl+Z, ends the message body and tells the modem to send it. The
                    ' reply is discarded one second later, unread.
                    serialport1.Write(sms_1 & Chr(26))
                    Thread.Sleep(1000)
                    serialport1.DiscardInBuffer()

                    'espera de 6 segundos
                    Dim Espera_ = Now
                    ' The wait ends six seconds after Now. The tiny offset added first changes the
                    ' deadline by far less than a millisecond.
                    Dim Espera = 1.1574074074074073# / 100000
                    Dim cantidad As Double = 6
                    Espera_ = Espera_.AddSeconds(Espera)
                    Dim EsperaTemp = Espera_.AddSeconds(cantidad)

                    'Comparacion para ver si ya han pasado 6 segundos
                    Do While Now <= EsperaTemp
                        ' Busy-polls the clock and calls Application.DoEvents on each pass until
                        ' the deadline passes, so the thread stays occupied for the whole pause.
                        Application.DoEvents()
                    Loop

                    serialport1.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    serialport1.Write(sms_2 & Chr(26))
                    Thread.Sleep(1000)
                    serialport1.DiscardInBuffer()

                    'espera de 6 segundos
                    Espera_ = Now
                    Espera = 1.1574074074074073# / 100000
                    cantidad = 6
                    Espera_ = Espera_.AddSeconds(Espera)
                    EsperaTemp = Espera_.AddSeconds(cantidad)

                    'Comparacion para ver si ya han pasado 6 segundos
                    Do While Now <= EsperaTemp
                        Application.DoEvents()
                    Loop

                    ' Sends the text past character 300 one part at a time. Each part gets its own
                    ' AT+CMGS command, its own one-second sleeps and its own six-second pause.
                    Do While Len(sms_3) > 0
                    serialport1.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    serialport1.Write(Left(sms_3, 150) & Chr(26))
                    ' Mid with only a start position keeps the text after the part just sent. Once
                    ' fewer than 151 characters remain, it returns an empty string, which ends the
                    ' loop.
                    sms_3 = Mid(sms_3, 151)
                    Thread.Sleep(1000)
                    serialport1.DiscardInBuffer()


                    'espera de 6 segundos
                    Espera_ = Now
                    Espera = 1.1574074074074073# / 100000
                    cantidad = 6
                    Espera_ = Espera_.AddSeconds(Espera)
                    EsperaTemp = Espera_.AddSeconds(cantidad)

                    'Comparacion para ver si ya han pasado 6 segundos
                    Do While Now <= EsperaTemp
                        Application.DoEvents()
                    Loop
                    Loop
                Else


                    ' Reached for texts of 151 to 300 characters, where sms_2 already fits in one
                    ' part. Exactly two messages are sent, each followed by a six-second pause.
                    serialport1.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    serialport1.Write(sms_1 & Chr(26))
                    Thread.Sleep(1000)
                    serialport1.DiscardInBuffer()

                    'espera de 6 segundos

                    Dim Espera_ = Now
                    Dim Espera = 1.1574074074074073# / 100000
                    Dim cantidad As Double = 6
                    Espera_ = Espera_.AddSeconds(Espera)
                    Dim EsperaTemp = Espera_.AddSeconds(cantidad)

                    'Comparacion para ver si ya han pasado 6 segundos
                    Do While Now <= EsperaTemp
                        Application.DoEvents()
                    Loop

                    serialport1.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    ' For a 300-character text, sms_2 is exactly 150 characters, so this branch
                    ' sends it without needing sms_3.
                    serialport1.Write(sms_2 & Chr(26))
                    Thread.Sleep(1000)
                    serialport1.DiscardInBuffer()

                    'espera de 6 segundos
                    Espera_ = Now
                    Espera = 1.1574074074074073# / 100000
                    cantidad = 6
                    Espera_ = Espera_.AddSeconds(Espera)
                    EsperaTemp = Espera_.AddSeconds(cantidad)

                    'Comparacion para ver si ya han pasado 6 segundos
                    Do While Now <= EsperaTemp
                        Application.DoEvents()
                    Loop

                End If
            Else

                ' Short texts skip the splitting and are sent whole, followed by the same
                ' six-second pause as each part of a long text.
                serialport1.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                Thread.Sleep(1000)
                serialport1.Write(txtSMS & Chr(26))
                Thread.Sleep(1000)
                serialport1.DiscardInBuffer()

                'espera de 6 segundos
                Dim Espera_ = Now
                Dim Espera = 1.1574074074074073# / 100000
                Dim cantidad As Double = 6
                Espera_ = Espera_.AddSeconds(Espera)
                Dim EsperaTemp = Espera_.AddSeconds(cantidad)

                'Comparacion para ver si ya han pasado 6 segundos
                Do While Now <= EsperaTemp
                    Application.DoEvents()
                Loop

            End If

            ' Reached after every part has been written. A 500-character text therefore takes
            ' roughly four rounds of eight seconds before the method returns.
            Return True
        Catch ex As Exception
            ' Any exception during a write stops the sending at that point. Parts already written
            ' stay sent, and the caller only gets False.
            enviar_msg_1 = False
            eventlog_sms.WriteEntry(valida_textbox(ex.Message) & " - enviar_msg_1")
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - enviar_msg_1")
            Err.Clear()
        End Try
    End Function


End Class
