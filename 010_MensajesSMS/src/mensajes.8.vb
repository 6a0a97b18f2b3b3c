' Sends alert text messages for a Windows service, either by writing AT commands to GSM modems
' through serialport2, serialport3 and serialport4, or by requesting a URL from one of two web
' gateways. puerto_2 is the worker loop for modem 2. Once a second it checks the license and the
' port configuration, takes the first queued row from sms_msj_2, deletes it, builds an alert text
' and hands it to enviar_msg_2. It then records the text in history and writes a heartbeat into
' control_servicios. The modem senders hold their caller for several seconds per part, so one pass
' of the loop sends at most one queued row. The senders catch their own exceptions and report
' failure by returning False, so ordinary send errors do not reach the loop's handlers.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.ServiceProcess
Imports System.IO.Ports
Imports System.Net
Imports System.Net.Mail
Imports RemotePhoneService
Imports System.Threading
Imports System.Windows.Forms

Partial Public Class mensajes
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Sends one text through the modem on serialport2 in 150-character parts. Each part takes about
    ''' 8 seconds (two 1-second sleeps and a 6-second wait), so a three-part text holds the caller
    ''' for about 24 seconds. Returns True when no write threw. Failures are logged and return False
    ''' instead of raising.
    ''' </summary>
    Private Function enviar_msg_2(ByVal numero As String, ByVal txtSMS As String) As Boolean
        ' All writes happen inside this Try, so an exception from any write skips the remaining
        ' parts. Parts already written have gone to the modem, and the function still returns
        ' False.
        Try
            Dim texto_1 As String
            Dim texto_2 As String
            Dim texto_3 As String
            ' tiempodemora and tiempototal set the wait after each part. The start is Now plus
            ' tiempodemora seconds, an offset far smaller than a millisecond, and the deadline is
            ' that start plus 6 seconds.
            Dim tiempodemora As Double
            Dim tiempototal As Double
            Dim pasa As DateTime
            Dim ahora As DateTime

            ' Texts are split into 150-character parts, each sent as its own SMS. For example, 320
            ' characters become parts of 150, 150 and 20. Every Environment.NewLine in the text
            ' adds two characters to this length. Everything past 300 characters goes into the
            ' third part, which is sent in parts of up to 150 characters.
            If Len(txtSMS) > 150 Then
                ' Worked example for 320 characters: texto_1 takes characters 1 to 150, and
                ' texto_2 takes the remaining 170, starting at position 151.
                texto_1 = Left(txtSMS, 150)
                texto_2 = Mid$(txtSMS, 151, Len(txtSMS) - 150)

                ' The third-part branch runs only when the remainder itself is longer than 150. A
                ' text of 151 to 300 characters goes to the Else branch and is sent as exactly two
                ' parts.
                If Len(texto_2) > 150 Then
                    ' With 470 characters, texto_2 is 320 long, so texto_3 gets its last 170
                    ' characters and texto_2 is cut to 150. The loop below then sends texto_3 as
                    ' 150 and 20, for four messages in all.
                    texto_3 = Mid$(texto_2, 151, Len(texto_2) - 150)
                    texto_2 = Left(texto_2, 150)
                    ' AT+CMGS with the quoted number and a carriage return asks the modem for a
                    ' message body. The modem's reply is never read, so the one-second sleep is
                    ' the only thing that gives it time to show its prompt before the body is
                    ' written.
                    serialport2.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    ' Chr(26), Ctrl+Z, ends the message body and tells the modem to send it.
                    serialport2.Write(texto_1 & Chr(26))
                    Thread.Sleep(1000)
                    ' The modem's replies are discarded unread, so success here only means that no
                    ' write threw. Clearing the buffer keeps old replies from piling up ahead of
                    ' the next part.
                    serialport2.DiscardInBuffer()
                    tiempodemora = 0.000011574074074074073
                    tiempototal = 6
                    pasa = Now()
                    pasa = pasa.AddSeconds(tiempodemora)
                    ahora = pasa.AddSeconds(tiempototal)
                    ' This busy-waits until the deadline, calling Application.DoEvents on every
                    ' pass. The calling thread stays occupied for the full 6 seconds instead of
                    ' sleeping.
                    Do Until Now() > ahora
                        Application.DoEvents()
                    Loop

                    serialport2.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    serialport2.Write(texto_2 & Chr(26))
                    Thread.Sleep(1000)
                    serialport2.DiscardInBuffer()
                    pasa = Now()
                    pasa = pasa.AddSeconds(tiempodemora)
                    ahora = pasa.AddSeconds(tiempototal)
                    Do Until Now() > ahora
                        Application.DoEvents()
                    Loop

                    ' Sends texto_3 in 150-character slices until it is empty. Mid$ from position
                    ' 151 on a string of 150 characters or fewer returns an empty string, which
                    ' ends the loop.
                    Do While Len(texto_3) > 0
                    serialport2.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    serialport2.Write(Left(texto_3, 150) & Chr(26))
                    texto_3 = Mid$(texto_3, 151)
                    Thread.Sleep(1000)
                    serialport2.DiscardInBuffer()
                    pasa = Now()
                    pasa = pasa.AddSeconds(tiempodemora)
                    ahora = pasa.AddSeconds(tiempototal)
                    Do Until Now() > ahora
                        Application.DoEvents()
                    Loop
                    Loop
                Else
                    ' This is the two-part case, 151 to 300 characters. It runs the same sequence
                    ' as above once for texto_1 and once for texto_2, with its own timing
                    ' variables.
                    serialport2.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    serialport2.Write(texto_1 & Chr(26))
                    Thread.Sleep(1000)
                    serialport2.DiscardInBuffer()
                    Dim tiempodemora_1 As Double
                    Dim tiempototal_1 As Double
                    Dim pasa_1 As DateTime
                    Dim ahora_1 As DateTime
                    tiempodemora_1 = 0.000011574074074074073
                    tiempototal_1 = 6
                    pasa_1 = Now()
                    pasa_1 = pasa_1.AddSeconds(tiempodemora_1)
                    ahora_1 = pasa_1.AddSeconds(tiempototal_1)
                    Do Until Now() > ahora_1
                        Application.DoEvents()
                    Loop

                    serialport2.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    serialport2.Write(texto_2 & Chr(26))
                    Thread.Sleep(1000)
                    serialport2.DiscardInBuffer()
                    pasa_1 = Now()
                    pasa_1 = pasa_1.AddSeconds(tiempodemora_1)
                    ahora_1 = pasa_1.AddSeconds(tiempototal_1)
                    Do Until Now() > ahora_1
                        Application.DoEvents()
                    Loop
                End If
            Else
                ' Texts of 150 characters or fewer go out as a single message, including an empty
                ' text. With an empty text, the command is still sent, followed by a bare Ctrl+Z.
                serialport2.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                Thread.Sleep(1000)
                serialport2.Write(txtSMS & Chr(26))
                Thread.Sleep(1000)
                serialport2.DiscardInBuffer()
                Dim tiempodemora_2 As Double
                Dim tiempototal_2 As Double
                Dim pasa_2 As DateTime
                Dim ahora_2 As DateTime
                tiempodemora_2 = 0.000011574074074074073
                tiempototal_2 = 6
                pasa_2 = Now()
                pasa_2 = pasa_2.AddSeconds(tiempodemora_2)
                ahora_2 = pasa_2.AddSeconds(tiempototal_2)
                Do Until Now() > ahora_2
                    Application.DoEvents()
                Loop
            End If
            ' True is set only after the last wait ends, so the caller learns the outcome only
            ' after the full delay of every part.
            enviar_msg_2 = True
        Catch ex As Exception
            ' The message goes to eventlog_sms after passing through valida_textbox, and the raw
            ' message goes to errors_log with this method's name as the source.
            enviar_msg_2 = False
            eventlog_sms.WriteEntry(valida_textbox(ex.Message) & " - enviar_msg_2")
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - enviar_msg_2")
            Err.Clear()
        End Try
    End Function


    ''' <summary>
    ''' Uses the same splitting, pauses, 6-second waits and error handling as enviar_msg_2, but
    ''' writes every command and part to serialport3 and tags its log entries with enviar_msg_3.
    ''' </summary>
    Private Function enviar_msg_3(ByVal numero As String, ByVal txtSMS As String) As Boolean
        Try
            Dim texto_1 As String
            Dim texto_2 As String
            Dim texto_3 As String
            Dim tiempodemora As Double
            Dim tiempototal As Double
            Dim pasa As DateTime
            Dim ahora As DateTime

            If Len(txtSMS) > 150 Then
                texto_1 = Left(txtSMS, 150)
                texto_2 = Mid$(txtSMS, 151, Len(txtSMS) - 150)

                If Len(texto_2) > 150 Then
                    texto_3 = Mid$(texto_2, 151, Len(texto_2) - 150)
                    texto_2 = Left(texto_2, 150)
                    serialport3.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    serialport3.Write(texto_1 & Chr(26))
                    Thread.Sleep(1000)
                    serialport3.DiscardInBuffer()
                    tiempodemora = 0.000011574074074074073
                    tiempototal = 6
                    pasa = Now()
                    pasa = pasa.AddSeconds(tiempodemora)
                    ahora = pasa.AddSeconds(tiempototal)
                    Do Until Now() > ahora
                        Application.DoEvents()
                    Loop

                    serialport3.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    serialport3.Write(texto_2 & Chr(26))
                    Thread.Sleep(1000)
                    serialport3.DiscardInBuffer()
                    pasa = Now()
                    pasa = pasa.AddSeconds(tiempodemora)
                    ahora = pasa.AddSeconds(tiempototal)
                    Do Until Now() > ahora
                        Application.DoEvents()
                    Loop

                    ' As in enviar_msg_2, whatever lies past 300 characters goes out in
                    ' 150-character slices, and each slice is followed by the 6-second wait.
                    Do While Len(texto_3) > 0
                    serialport3.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    serialport3.Write(Left(texto_3, 150) & Chr(26))
                    texto_3 = Mid$(texto_3, 151)
                    Thread.Sleep(1000)
                    serialport3.DiscardInBuffer()
                    pasa = Now()
                    pasa = pasa.AddSeconds(tiempodemora)
                    ahora = pasa.AddSeconds(tiempototal)
                    Do Until Now() > ahora
                        Application.DoEvents()
                    Loop
                    Loop
                Else
                    serialport3.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    serialport3.Write(texto_1 & Chr(26))
                    Thread.Sleep(1000)
                    serialport3.DiscardInBuffer()
                    Dim tiempodemora_1 As Double
                    Dim tiempototal_1 As Double
                    Dim pasa_1 As DateTime
                    Dim ahora_1 As DateTime
                    tiempodemora_1 = 0.000011574074074074073
                    tiempototal_1 = 6
                    pasa_1 = Now()
                    pasa_1 = pasa_1.AddSeconds(tiempodemora_1)
                    ahora_1 = pasa_1.AddSeconds(tiempototal_1)
                    Do Until Now() > ahora_1
                        Application.DoEvents()
                    Loop

                    serialport3.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    serialport3.Write(texto_2 & Chr(26))
                    Thread.Sleep(1000)
                    serialport3.DiscardInBuffer()
                    pasa_1 = Now()
                    pasa_1 = pasa_1.AddSeconds(tiempodemora_1)
                    ahora_1 = pasa_1.AddSeconds(tiempototal_1)
                    Do Until Now() > ahora_1
                        Application.DoEvents()
                    Loop
                End If
            Else
                serialport3.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                Thread.Sleep(1000)
                serialport3.Write(txtSMS & Chr(26))
                Thread.Sleep(1000)
                serialport3.DiscardInBuffer()
                Dim tiempodemora_2 As Double
                Dim tiempototal_2 As Double
                Dim pasa_2 As DateTime
                Dim ahora_2 As DateTime
                tiempodemora_2 = 0.000011574074074074073
                tiempototal_2 = 6
                pasa_2 = Now()
                pasa_2 = pasa_2.AddSeconds(tiempodemora_2)
                ahora_2 = pasa_2.AddSeconds(tiempototal_2)
                Do Until Now() > ahora_2
                    Application.DoEvents()
                Loop
            End If
            ' Returns True only when every write to serialport3 finished without an exception. The
            ' modem's answers are not checked.
            enviar_msg_3 = True
        Catch ex As Exception
            enviar_msg_3 = False
            eventlog_sms.WriteEntry(valida_textbox(ex.Message) & " - enviar_msg_3")
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - enviar_msg_3")
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Same sequence as enviar_msg_2 for the modem on serialport4. Parts, pauses and waits are
    ''' identical, and errors are logged under the name enviar_msg_4.
    ''' </summary>
    Private Function enviar_msg_4(ByVal numero As String, ByVal txtSMS As String) As Boolean
        Try
            Dim texto_1 As String
            Dim texto_2 As String
            Dim texto_3 As String
            Dim tiempodemora As Double
            Dim tiempototal As Double
            Dim pasa As DateTime
            Dim ahora As DateTime

            If Len(txtSMS) > 150 Then
                texto_1 = Left(txtSMS, 150)
                texto_2 = Mid$(txtSMS, 151, Len(txtSMS) - 150)

                If Len(texto_2) > 150 Then
                    texto_3 = Mid$(texto_2, 151, Len(texto_2) - 150)
                    texto_2 = Left(texto_2, 150)
                    serialport4.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    serialport4.Write(texto_1 & Chr(26))
                    Thread.Sleep(1000)
                    serialport4.DiscardInBuffer()
                    tiempodemora = 0.000011574074074074073
                    tiempototal = 6
                    pasa = Now()
                    pasa = pasa.AddSeconds(tiempodemora)
                    ahora = pasa.AddSeconds(tiempototal)
                    Do Until Now() > ahora
                        Application.DoEvents()
                    Loop

                    serialport4.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    serialport4.Write(texto_2 & Chr(26))
                    Thread.Sleep(1000)
                    serialport4.DiscardInBuffer()
                    pasa = Now()
                    pasa = pasa.AddSeconds(tiempodemora)
                    ahora = pasa.AddSeconds(tiempototal)
                    Do Until Now() > ahora
                        Application.DoEvents()
                    Loop

                    ' Leftover text past 300 characters is sent through serialport4 in
                    ' 150-character slices until texto_3 is empty.
                    Do While Len(texto_3) > 0
                    serialport4.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    serialport4.Write(Left(texto_3, 150) & Chr(26))
                    texto_3 = Mid$(texto_3, 151)
                    Thread.Sleep(1000)
                    serialport4.DiscardInBuffer()
                    pasa = Now()
                    pasa = pasa.AddSeconds(tiempodemora)
                    ahora = pasa.AddSeconds(tiempototal)
                    Do Until Now() > ahora
                        Application.DoEvents()
                    Loop
                    Loop
                Else
                    serialport4.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    serialport4.Write(texto_1 & Chr(26))
                    Thread.Sleep(1000)
                    serialport4.DiscardInBuffer()
                    Dim tiempodemora_1 As Double
                    Dim tiempototal_1 As Double
                    Dim pasa_1 As DateTime
                    Dim ahora_1 As DateTime
                    tiempodemora_1 = 0.000011574074074074073
                    tiempototal_1 = 6
                    pasa_1 = Now()
                    pasa_1 = pasa_1.AddSeconds(tiempodemora_1)
                    ahora_1 = pasa_1.AddSeconds(tiempototal_1)
                    Do Until Now() > ahora_1
                        Application.DoEvents()
                    Loop

                    serialport4.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                    Thread.Sleep(1000)
                    serialport4.Write(texto_2 & Chr(26))
                    Thread.Sleep(1000)
                    serialport4.DiscardInBuffer()
                    pasa_1 = Now()
                    pasa_1 = pasa_1.AddSeconds(tiempodemora_1)
                    ahora_1 = pasa_1.AddSeconds(tiempototal_1)
                    Do Until Now() > ahora_1
                        Application.DoEvents()
                    Loop
                End If
            Else
                serialport4.Write("AT+CMGS=" & Chr(34) & numero & Chr(34) & Chr(13))
                Thread.Sleep(1000)
                serialport4.Write(txtSMS & Chr(26))
                Thread.Sleep(1000)
                serialport4.DiscardInBuffer()
                Dim tiempodemora_2 As Double
                Dim tiempototal_2 As Double
                Dim pasa_2 As DateTime
                Dim ahora_2 As DateTime
                tiempodemora_2 = 0.000011574074074074073
                tiempototal_2 = 6
                pasa_2 = Now()
                pasa_2 = pasa_2.AddSeconds(tiempodemora_2)
                ahora_2 = pasa_2.AddSeconds(tiempototal_2)
                Do Until Now() > ahora_2
                    Application.DoEvents()
                Loop
            End If
            ' True means only that no write to serialport4 threw. A part the modem refused is not
            ' detected here.
            enviar_msg_4 = True
        Catch ex As Exception
            enviar_msg_4 = False
            eventlog_sms.WriteEntry(valida_textbox(ex.Message) & " - enviar_msg_4")
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - enviar_msg_4")
            Err.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Sends one text through the first web gateway with an HTTP GET. The response body is ignored:
    ''' True means DownloadString returned, and False means it threw. An HTTP error status also
    ''' makes it throw.
    ''' </summary>
    Private Function enviar_msg_5(ByVal numero As String, ByVal txtSMS As String) As Boolean
        Dim resp As Boolean = False
        Dim wreq = New System.Net.WebClient
        Try
            Dim busq As String = ""
            ' The URL is the plain concatenation of script1, the number, script2, script3 and the
            ' text after borra_space, with no separators added. Example: for number 123, the URL
            ' is script1 & "123" & script2 & script3 & the processed text, so the scripts must
            ' carry their own delimiters.
            busq = script1 & numero & script2 & script3 & borra_space(txtSMS)
            wreq.Headers.Add("user-agent", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.2; .NET CLR 1.0.3705;)")
            wreq.DownloadString(busq)
            ' Setting wreq to Nothing drops the reference without calling Dispose on the
            ' WebClient.
            wreq = Nothing
            resp = True
        Catch ex As Exception
            wreq = Nothing
            resp = False
            EventLog.WriteEntry(Err.Description, "Web Services")
            errors_log(ex.Message, "SMS Mesaje - frm_pri - Envia Web Services")
            Err.Clear()
        End Try
        Return resp
    End Function

    ''' <summary>
    ''' Same as enviar_msg_5, but the URL is built from script1_1, script2_1 and script3_1, and
    ''' failures are logged under the Web Services 2 labels.
    ''' </summary>
    Private Function enviar_msg_6(ByVal numero As String, ByVal txtSMS As String) As Boolean
        Dim resp As Boolean = False
        Dim wreq = New System.Net.WebClient
        Try
            Dim busq As String = ""
            busq = script1_1 & numero & script2_1 & script3_1 & borra_space(txtSMS)
            wreq.Headers.Add("user-agent", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.2; .NET CLR 1.0.3705;)")
            wreq.DownloadString(busq)
            wreq = Nothing
            resp = True
        Catch ex As Exception
            wreq = Nothing
            resp = False
            EventLog.WriteEntry(Err.Description, "Web Services 2")
            errors_log(ex.Message, "SMS Mesaje - frm_pri - Envia Web Services 2")
            Err.Clear()
        End Try
        Return resp
    End Function

    ''' <summary>
    ''' This is the worker loop for modem 2. Each pass handles at most one row of sms_msj_2, then
    ''' sleeps 1 second and writes the heartbeat. With a three-part text, a pass takes roughly 25
    ''' seconds: three 8-second parts plus the pause.
    ''' </summary>
    Private Sub puerto_2()
        Dim id As Double
        Dim msj_op As String
        Dim msj_nomb As String
        Dim msj_num_part As String
        Dim msj_part As String
        Dim msj_tip As String
        Dim msj_desc As String
        Dim msj_fecha As String
        Dim msj_hora As String
        Dim msj_url As String

        ' Declared outside the Try so that the general Catch can close a recordset that a failed
        ' pass left open.
        Dim rst_msgs_2 As ADODB.Recordset = Nothing

        ' OnStop does not end this loop: as a background thread it ends with the service's process.
        Thread.CurrentThread.IsBackground = True
        Try  ' Esto siempre debe quedar asi

            ' Do While 1 does not end by itself. Only an exception leaves it, and the two Catch
            ' blocks below handle that exception.
            Do While 1
                ' Lee el estado de la licencia
                If Not valida_registro Then
                    dbs.Execute("update sms_conf set estado2 = 'False', mensaje2 = 'Registro Tellatra Bloqueado'")
                Else

                    ' Si la configuracion fue exitosa envia los SMS
                    If Not rst_sms_conf.EOF Then
                        ' conf_puerto2 must return True for the port to be used. On False, the
                        ' pass writes an event log entry, so an unconfigured port logs once a
                        ' second.
                        If conf_puerto2(rst_sms_conf) Then
                            ' Revisa y envia los mensajes
                            rst_msgs_2 = New ADODB.Recordset
                            ' Opened read-only, so queue changes are made with separate
                            ' dbs.Execute statements instead of through this recordset.
                            rst_msgs_2.Open("select * from sms_msj_2", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not rst_msgs_2.EOF Then
                                rst_msgs_2.MoveFirst()
                                ' Only the first row is used in each pass, and the rest wait for
                                ' later passes. The select has no ORDER BY, so the order is
                                ' whatever the database returns.
                                id = CDbl(rst_msgs_2.Fields("id").Value.ToString)
                                ' A cuenta of @ marks the placeholder row that this loop inserts
                                ' when the queue is empty. That row is deleted without sending
                                ' anything.
                                If rst_msgs_2.Fields("cuenta").Value.ToString = "@" Then
                                    dbs.Execute("delete from sms_msj_2 where id = " & id)
                                Else
                                    ' Each column goes through lea_text before use. Value.ToString
                                    ' on a DBNull field gives an empty string, so null columns
                                    ' reach lea_text as empty text.
                                    msj_op = lea_text(rst_msgs_2.Fields("cuenta").Value.ToString)
                                    msj_nomb = lea_text(rst_msgs_2.Fields("nom_cuenta").Value.ToString)
                                    msj_num_part = lea_text(rst_msgs_2.Fields("num_part").Value.ToString)
                                    msj_part = lea_text(rst_msgs_2.Fields("particion").Value.ToString)
                                    msj_tip = lea_text(rst_msgs_2.Fields("tipo").Value.ToString)
                                    msj_desc = lea_text(rst_msgs_2.Fields("descripcion").Value.ToString)
                                    msj_fecha = lea_text(rst_msgs_2.Fields("fecha").Value.ToString)
                                    msj_hora = lea_text(rst_msgs_2.Fields("hora").Value.ToString)
                                    msj_url = lea_text(rst_msgs_2.Fields("url").Value.ToString)

                                    ' The alert has seven lines: company header, date - time,
                                    ' account - name, partition number - partition, type,
                                    ' description and url. Example: with a 10-character company
                                    ' and every other field empty, the text is 22 + 3 + 3 + 3
                                    ' characters plus six two-character line breaks, 43 in all, so
                                    ' it goes as one SMS.
                                    Dim msj As String = ""
                                    msj = "ALERTA DE - " & rst_sms_conf.Fields("empresa").Value.ToString
                                    msj = msj & Environment.NewLine & msj_fecha & " - " & msj_hora
                                    msj = msj & Environment.NewLine & msj_op & " - " & msj_nomb
                                    msj = msj & Environment.NewLine & msj_num_part & " - " & msj_part
                                    msj = msj & Environment.NewLine & msj_tip
                                    msj = msj & Environment.NewLine & msj_desc
                                    msj = msj & Environment.NewLine & msj_url

                                    ' The row is deleted before the send. A failed or interrupted
                                    ' send therefore does not leave the row queued for another
                                    ' attempt.
                                    dbs.Execute("delete from sms_msj_2 where id = '" & id & "'")
                                    Try
                                        ' Only num_sms1 is used as the destination. A null or
                                        ' empty value skips the send, but the history entry below
                                        ' is still written.
                                        If IsDBNull(rst_msgs_2.Fields("num_sms1").Value) = False Then
                                            If rst_msgs_2.Fields("num_sms1").Value.ToString <> "" Then
                                                rst_msgs_2.Fields("num_sms1").Value.ToString()

                                                ' The Boolean result is not checked. enviar_msg_2
                                                ' logs its own failures and returns False, so this
                                                ' Catch sees errors raised around the call, such as
                                                ' reading the field.
                                                enviar_msg_2(rst_msgs_2.Fields("num_sms1").Value.ToString, msj)
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ' Now.ToUniversalTime.ToLocalTime gives local time again.
                                        ' History gets the date as yyyy-MM-dd and the time as
                                        ' HH:mm:ss.
                                        carga_hst_db("Error Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), msj & " - " & ex.Message)
                                        Err.Clear()
                                    End Try

                                    ' History records Módem 2 with the text whether or not the
                                    ' send worked. After a failed send it follows the Error Módem
                                    ' 2 entry.
                                    If carga_hst_db("Módem 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), msj) Then
                                    End If

                                End If

                            Else
                                ' When the queue is empty, a placeholder row with cuenta @ is
                                ' inserted, and the next pass deletes it. An idle queue therefore
                                ' alternates between insert and delete every second.
                                dbs.Execute("insert into sms_msj_2(cuenta)values('@')")
                            End If
                            ' The recordset is closed at the end of each pass, so the next pass
                            ' opens a fresh one and sees newly queued rows.
                            If Not rst_msgs_2 Is Nothing Then
                                If rst_msgs_2.State > 0 Then
                                    rst_msgs_2.Close()
                                End If
                                rst_msgs_2 = Nothing
                            End If
                        Else
                            EventLog.WriteEntry("No Está configurado el Puerto 2", "Módem 2")
                        End If
                    End If
                End If
                ' One-second pause between passes. It also applies when the license check fails or
                ' the port is not configured.
                Thread.Sleep(1000)
                Dim rst_serv As New ADODB.Recordset
                Try
                    ' Heartbeat: each pass sets puerto_2 to True in control_servicios, updating
                    ' every row if any exist. This loop does not write False there.
                    rst_serv.Open("select puerto_2 from control_servicios", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst_serv.EOF Then
                        dbs.Execute("update control_servicios set puerto_2 ='True'")
                    Else
                        dbs.Execute("insert into control_servicios(puerto_2) value ('True')")
                    End If
                    If rst_serv.State > 0 Then rst_serv.Close()
                Catch ex As Exception
                    ' Heartbeat errors are swallowed here, so a database error at this step does
                    ' not end the worker loop. It only closes the recordset.
                    Err.Clear()

                    If Not rst_serv Is Nothing Then
                        If rst_serv.State > 0 Then
                            rst_serv.Close()
                        End If
                        rst_serv = Nothing
                    End If
                End Try
            Loop
        Catch ex As ThreadAbortException
            ' An Abort (reset_modem, the end of the process) ends this loop instead of restarting it.
        Catch ex As Exception
            ' Any other exception ends the pass. The recordset is closed and the error logged,
            ' then after 1 second the loop restarts on a new thread, as puerto_5 to puerto_7 do,
            ' and this one ends.
            If Not rst_msgs_2 Is Nothing Then
                If rst_msgs_2.State > 0 Then
                    rst_msgs_2.Close()
                End If
                rst_msgs_2 = Nothing
            End If
            EventLog.WriteEntry(ex.Message, "Módem 2")
            errors_log(ex.Message, "Servicio Mensajes_SMS - mensajes - puerto_2")
            Err.Clear()
            Thread.Sleep(1000)
            inicialize_2()
        End Try


    End Sub

End Class
