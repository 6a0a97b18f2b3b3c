' Runs the polling workers that drain three outgoing-alert tables, sms_msj_5, sms_msj_6 and
' sms_msj_7, one row per pass. Each pass reads the first row and builds a multi-line alert text
' from its fields, each filtered by lea_text. It then deletes the row, sends the text to the
' number in num_sms1 when there is one, and writes a history entry through carga_hst_db. puerto_5
' and puerto_6 do one pass and then call inicialize_5 or inicialize_6, while puerto_7 repeats
' inside its own loop and sends through enviar_msg_7. After each pass a worker sets its own column
' in control_servicios to 'True', and all of them share the connection dbs and the configuration
' recordset rst_sms_conf.
Imports System.Threading

Partial Public Class mensajes
    Inherits System.ServiceProcess.ServiceBase


    Private Sub puerto_5()
        ' num_sms1 stays Nothing when the row has no number, so the history text then starts with
        ' " - ".
        Dim num_sms1, Texto, cuenta, nombre_cuenta, num_part, particion, tipo, descr, fecha, hora, url As String

        Dim rst_web As ADODB.Recordset

        ' Holds the row id; the field value goes through a string into a Double, so a non-numeric
        ' id throws and falls to the outer Catch.
        Dim pos_msj As Double

        ' OnStop does not end this loop: as a background thread it ends with the service's process.
        Thread.CurrentThread.IsBackground = True
        Try
            ' With no network no row is touched; the pass only logs an event, waits and restarts,
            ' so it retries about once a second.
            If My.Computer.Network.IsAvailable = True Then


                ' An empty configuration recordset skips the pass silently; the empresa used in
                ' the alert header comes from its current record.
                If rst_sms_conf.EOF = True Then

                Else

                    ' An empty script1 means this channel is not set up: an event is logged on
                    ' every pass and the queue is left as it is.
                    If script1 = "" Then
                        EventLog.WriteEntry("No Está configurado el Servicio", "Web Service 1")
                    Else

                        rst_web = New ADODB.Recordset

                        ' Read-only: rows are removed with separate DELETE statements through dbs,
                        ' not through this recordset.
                        rst_web.Open("select * from sms_msj_5", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If rst_web.EOF = True Then
                            ' An empty queue gets a placeholder row whose cuenta is '@'; when a
                            ' later pass returns that row first, it is deleted without sending
                            ' anything.
                            dbs.Execute("insert into sms_msj_5(cuenta)values('@')")
                        Else
                            ' Only the first row the SELECT returns is handled per pass; with no
                            ' ORDER BY, which row that is depends on the database.
                            rst_web.MoveFirst()

                            pos_msj = rst_web.Fields("id").Value.ToString

                            If rst_web.Fields("cuenta").Value.ToString = "@" Then
                                dbs.Execute("delete from sms_msj_5 where id = " & pos_msj)
                            Else
                                ' Every field goes through lea_text, so characters outside its
                                ' allowed set, such as accented letters or commas, never reach the
                                ' alert.
                                cuenta = lea_text(rst_web.Fields("cuenta").Value.ToString)
                                nombre_cuenta = lea_text(rst_web.Fields("nom_cuenta").Value.ToString)

                                num_part = lea_text(rst_web.Fields("num_part").Value.ToString)
                                particion = lea_text(rst_web.Fields("particion").Value.ToString)
                                tipo = lea_text(rst_web.Fields("tipo").Value.ToString)
                                descr = lea_text(rst_web.Fields("descripcion").Value.ToString)
                                fecha = lea_text(rst_web.Fields("fecha").Value.ToString)
                                hora = lea_text(rst_web.Fields("hora").Value.ToString)
                                url = lea_text(rst_web.Fields("url").Value.ToString)

                                ' Seven lines: header with the configured company, fecha - hora,
                                ' cuenta - nombre_cuenta, num_part - particion, tipo, descr and
                                ' url.
                                Texto = "ALERTA DE - " & rst_sms_conf.Fields("empresa").Value.ToString & _
                                Environment.NewLine & fecha & " - " & hora & Environment.NewLine & cuenta & _
                                 " - " & nombre_cuenta & Environment.NewLine & num_part & " - " & particion & _
                                 Environment.NewLine & tipo & Environment.NewLine & descr & Environment.NewLine & url

                                ' The row is deleted before sending, so a send that raises is not
                                ' retried; the Catch below records it in history with the error
                                ' message instead.
                                dbs.Execute("delete from sms_msj_5 where id = '" & pos_msj & "'")

                                Try
                                    ' A null or empty num_sms1 skips the send, but the history
                                    ' entry below is still written, with an empty number.
                                    If Not IsDBNull(rst_web.Fields("num_sms1").Value) Then
                                        If Not rst_web.Fields("num_sms1").Value.ToString = "" Then
                                            num_sms1 = rst_web.Fields("num_sms1").Value.ToString

                                            enviar_msg_5(rst_web.Fields("num_sms1").Value.ToString, Texto)
                                        End If
                                    End If

                                Catch ex As Exception
                                    ' Date and time are logged as separate strings, yyyy-MM-dd and
                                    ' HH:mm:ss, in local time.
                                    carga_hst_db("Error Web Service 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), num_sms1 & " - " & Texto & " - " & ex.Message)
                                    Err.Clear()
                                End Try

                                ' Runs after every handled message, even after the error entry
                                ' above, so a failed send leaves two history rows; its Boolean
                                ' result leads to no action.
                                If carga_hst_db("Web Service 1", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), num_sms1 & " - " & Texto) = True Then

                                End If

                            End If

                        End If

                        ' Closed here on the normal path; the outer Catch closes it when an
                        ' exception skips this block.
                        If Not rst_web Is Nothing Then
                            If rst_web.State > 0 Then rst_web.Close()
                            rst_web = Nothing
                        End If

                    End If

                End If

            Else
                EventLog.WriteEntry(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " " & FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime) & "Not Connected Network Service, Verify Connections", "Web Service")
            End If

            ' One-second pause between passes, taken also after a failed network check.
            Thread.Sleep(1000)


            Dim rst_verifica As ADODB.Recordset

            rst_verifica = New ADODB.Recordset

            Try
                ' Heartbeat that marks this worker in control_servicios; any failure here is
                ' swallowed so it cannot stop the cycle.
                rst_verifica.Open("select puerto_5 from control_servicios", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If rst_verifica.EOF = False Then
                    ' With no WHERE clause the flag is set on every row of control_servicios.
                    dbs.Execute("update control_servicios set puerto_5 =" & Chr(39) & "True" & Chr(39))
                Else
                    ' Runs only when control_servicios has no rows yet, creating the first one.
                    dbs.Execute("insert into control_servicios(puerto_5) value (" & Chr(39) & "True" & Chr(39) & ")")
                End If
                If rst_verifica.State > 0 Then rst_verifica.Close()
            Catch ex As Exception
                Err.Clear()
                If Not rst_verifica Is Nothing Then
                    If rst_verifica.State > 0 Then rst_verifica.Close()
                    rst_verifica = Nothing
                End If
            End Try

            ' The next pass is started through inicialize_5 instead of a loop in this method;
            ' inicialize_1 below shows that pattern, creating and starting a new thread on its
            ' worker.
            inicialize_5()

        Catch ex As Exception
            ' rst_web can still be Nothing if the failure came before it was created, hence the
            ' check.
            If Not rst_web Is Nothing AndAlso rst_web.State > 0 Then rst_web.Close()

            EventLog.WriteEntry(ex.Message, "Web Service 1")
            errors_log(ex.Message, "SMS Mesaje - frm_pri - Web Service")

            Err.Clear()

            ' Waits a second before restarting so a fault that repeats on every pass does not
            ' spin.
            Thread.Sleep(1000)

            inicialize_5()
        End Try

    End Sub

    Private Sub puerto_6()
        Dim num_sms1, Texto, cuenta, nombre_cuenta, num_part, particion, tipo, descr, fecha, hora, url As String

        Dim rst_web As ADODB.Recordset

        Dim pos_msj As Double

        ' OnStop does not end this loop: as a background thread it ends with the service's process.
        Thread.CurrentThread.IsBackground = True
        ' Same pass as puerto_5, but for sms_msj_6, gated on script1_1, and logged under "Web
        ' Service 2".
        Try
            If My.Computer.Network.IsAvailable = True Then
                If rst_sms_conf.EOF = True Then

                Else

                    If script1_1 = "" Then
                        EventLog.WriteEntry("No Está configurado el Servicio", "Web Service 2")
                    Else

                        rst_web = New ADODB.Recordset

                        rst_web.Open("select * from sms_msj_6", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If rst_web.EOF = True Then
                            ' Same '@' placeholder scheme as sms_msj_5: inserted when empty,
                            ' deleted unsent when met first.
                            dbs.Execute("insert into sms_msj_6(cuenta)values('@')")
                        Else
                            rst_web.MoveFirst()

                            pos_msj = rst_web.Fields("id").Value.ToString

                            If rst_web.Fields("cuenta").Value.ToString = "@" Then
                                dbs.Execute("delete from sms_msj_6 where id = " & pos_msj)
                            Else
                                cuenta = lea_text(rst_web.Fields("cuenta").Value.ToString)
                                nombre_cuenta = lea_text(rst_web.Fields("nom_cuenta").Value.ToString)

                                num_part = lea_text(rst_web.Fields("num_part").Value.ToString)
                                particion = lea_text(rst_web.Fields("particion").Value.ToString)
                                tipo = lea_text(rst_web.Fields("tipo").Value.ToString)
                                descr = lea_text(rst_web.Fields("descripcion").Value.ToString)
                                fecha = lea_text(rst_web.Fields("fecha").Value.ToString)
                                hora = lea_text(rst_web.Fields("hora").Value.ToString)
                                url = lea_text(rst_web.Fields("url").Value.ToString)

                                Texto = "ALERTA DE - " & rst_sms_conf.Fields("empresa").Value.ToString & _
                                Environment.NewLine & fecha & " - " & hora & Environment.NewLine & cuenta & _
                                 " - " & nombre_cuenta & Environment.NewLine & num_part & " - " & particion & _
                                 Environment.NewLine & tipo & Environment.NewLine & descr & Environment.NewLine & url

                                ' Deleted before the send, so a failed send shows up only as an
                                ' "Error Web Service 2" history entry.
                                dbs.Execute("delete from sms_msj_6 where id = '" & pos_msj & "'")

                                Try

                                    If Not IsDBNull(rst_web.Fields("num_sms1").Value) Then
                                        If Not rst_web.Fields("num_sms1").Value.ToString = "" Then
                                            num_sms1 = rst_web.Fields("num_sms1").Value.ToString

                                            enviar_msg_6(rst_web.Fields("num_sms1").Value.ToString, Texto)
                                        End If
                                    End If

                                Catch ex As Exception
                                    carga_hst_db("Error Web Service 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), num_sms1 & " - " & Texto & " - " & ex.Message)
                                    Err.Clear()
                                End Try

                                If carga_hst_db("Web Service 2", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), num_sms1 & " - " & Texto) = True Then

                                End If

                            End If

                        End If

                        If Not rst_web Is Nothing Then
                            If rst_web.State > 0 Then rst_web.Close()
                            rst_web = Nothing
                        End If

                    End If

                End If

            Else

                EventLog.WriteEntry(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " " & FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime) & "Not Connected Network Service, Verify Connections", "Web Service 2")
            End If

            Thread.Sleep(1000)

            Dim rst_verifica As ADODB.Recordset

            rst_verifica = New ADODB.Recordset

            Try
                rst_verifica.Open("select puerto_6 from control_servicios", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If rst_verifica.EOF = False Then
                    dbs.Execute("update control_servicios set puerto_6 =" & Chr(39) & "True" & Chr(39))
                Else
                    dbs.Execute("insert into control_servicios(puerto_6) value (" & Chr(39) & "True" & Chr(39) & ")")
                End If
                If rst_verifica.State > 0 Then rst_verifica.Close()
            Catch ex As Exception
                Err.Clear()
                If Not rst_verifica Is Nothing Then
                    If rst_verifica.State > 0 Then rst_verifica.Close()
                    rst_verifica = Nothing
                End If
            End Try

            ' Next pass goes through inicialize_6, both after a normal pass and from the Catch
            ' below.
            inicialize_6()

        Catch ex As Exception
            If Not rst_web Is Nothing AndAlso rst_web.State > 0 Then rst_web.Close()

            EventLog.WriteEntry(ex.Message, "Web Service 2")
            errors_log(ex.Message, "SMS Mesaje - frm_pri - Web Service")
            Err.Clear()

            Thread.Sleep(1000)

            inicialize_6()
        End Try

    End Sub


    ''' <summary>
    ''' Sends one SMS through a JustRemotePhone application named "JustPhone" (connect, wait, send,
    ''' disconnect); errors are logged here and do not propagate to the caller.
    ''' </summary>
    Private Function enviar_msg_7(ByVal numero As String, ByVal txtSMS As String) As Boolean
        enviar_msg_7 = False

        Dim idSMSgsm_7 As Guid

        Dim ArrayList_7 As String()
        ' SendSMS takes an array of recipients; here it holds just the one number.
        ArrayList_7 = New String() {numero}
        Dim app_7 As New JustRemotePhone.RemotePhoneService.Application("JustPhone")

        Try


            ' A fresh Guid per call is passed to SendSMS as this message's id.
            idSMSgsm_7 = Guid.NewGuid()

            app_7.BeginConnect(True)

            Dim segundosTimeout As Integer = 3
            Dim segundosEspera As Integer = 1

            ' intervalo is one second divided by 86400, about 0.0000116, which AddSeconds then
            ' treats as seconds, so hora is practically Now and hora_final is about three seconds
            ' later.
            Dim intervalo As Double = segundosEspera / (60 * 60 * 24)
            Dim tiempofinal As Double = segundosTimeout

            Dim hora As DateTime = Now.AddSeconds(intervalo)
            Dim hora_final As DateTime = hora.AddSeconds(tiempofinal)

            ' Busy-waits while pumping Windows Forms messages with DoEvents, giving the connection
            ' begun above about three seconds before SendSMS is called.
            While Now <= hora_final


                Windows.Forms.Application.DoEvents()
            End While

            app_7.Phone.SendSMS(ArrayList_7, txtSMS, idSMSgsm_7)

            ' Disconnects right after sending; the application object is not reused between calls.
            app_7.BeginDisconnect()

            app_7 = Nothing


        Catch ex As Exception
            enviar_msg_7 = False
            EventLog.WriteEntry(Err.Description, "Just Remote Phone")
            errors_log(ex.Message, "SMS Mesaje - frm_pri - Envia Just Remote Phone")
            Try
                ' Disconnect errors are swallowed so cleanup cannot raise a second exception out
                ' of this Catch.
                If Not app_7 Is Nothing Then app_7.BeginDisconnect()
            Catch
            End Try
            app_7 = Nothing
            Err.Clear()
        End Try

    End Function


    Private Sub puerto_7()
        Dim num_sms1, Texto, cuenta, nombre_cuenta, num_part, particion, tipo, descr, fecha, hora, url As String

        Dim rst_web As ADODB.Recordset

        Dim pos_msj As Double

        Dim app As JustRemotePhone.RemotePhoneService.Application

        ' OnStop does not end this loop: as a background thread it ends with the service's process.
        Thread.CurrentThread.IsBackground = True
        Try
            ' Unlike puerto_5 and puerto_6, this worker loops on one thread; inicialize_7 is
            ' reached only when an exception escapes the inner handlers.
            While True


                ' A new application object on every pass; its State is read once to decide whether
                ' the queue is polled.
                app = New JustRemotePhone.RemotePhoneService.Application("JustPhone")

                Try


                    ' When telefono is False the pass does nothing but sleep and write the
                    ' heartbeat.
                    If telefono = True Then

                        ' Only State = 1 lets the queue be read; any other value logs "No Está
                        ' configurado el Servicio" on each pass.
                        If app.State = 1 Then


                            rst_web = New ADODB.Recordset

                            rst_web.Open("select * from sms_msj_7", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                            If rst_web.EOF = True Then
                                dbs.Execute("insert into sms_msj_7(cuenta)values('@')")
                            Else

                                rst_web.MoveFirst()

                                pos_msj = rst_web.Fields("id").Value.ToString

                                If rst_web.Fields("cuenta").Value.ToString = "@" Then
                                    dbs.Execute("delete from sms_msj_7 where id = " & pos_msj)
                                Else
                                    cuenta = lea_text(rst_web.Fields("cuenta").Value.ToString)
                                    nombre_cuenta = lea_text(rst_web.Fields("nom_cuenta").Value.ToString)

                                    num_part = lea_text(rst_web.Fields("num_part").Value.ToString)
                                    particion = lea_text(rst_web.Fields("particion").Value.ToString)
                                    tipo = lea_text(rst_web.Fields("tipo").Value.ToString)
                                    descr = lea_text(rst_web.Fields("descripcion").Value.ToString)
                                    fecha = lea_text(rst_web.Fields("fecha").Value.ToString)
                                    hora = lea_text(rst_web.Fields("hora").Value.ToString)
                                    url = lea_text(rst_web.Fields("url").Value.ToString)

                                    ' Header is fixed text with no company from rst_sms_conf, and
                                    ' each line except the last ends with a space before the line
                                    ' break.
                                    Texto = "ALERTA DE TELLATRA  " & Environment.NewLine & fecha & " - " & hora & _
                                    " " & Environment.NewLine & cuenta & " - " & nombre_cuenta & " " & Environment.NewLine & _
                                    num_part & " - " & particion & " " & Environment.NewLine & tipo & " " & Environment.NewLine & _
                                    descr & " " & Environment.NewLine & url

                                    dbs.Execute("delete from sms_msj_7 where id = '" & pos_msj & "'")

                                    Try

                                        If Not IsDBNull(rst_web.Fields("num_sms1").Value) Then
                                            If Not rst_web.Fields("num_sms1").Value.ToString = "" Then
                                                num_sms1 = rst_web.Fields("num_sms1").Value.ToString

                                                ' The text goes through valida_textbox before
                                                ' sending, while history and the event log get the
                                                ' unfiltered Texto; most send errors are already
                                                ' caught inside enviar_msg_7.
                                                enviar_msg_7(rst_web.Fields("num_sms1").Value.ToString, valida_textbox(Texto))
                                            End If
                                        End If

                                    Catch ex As Exception
                                        carga_hst_db("Error Just Remote Phone", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), num_sms1 & " - " & Texto & " - " & ex.Message)
                                        Err.Clear()
                                    End Try

                                    carga_hst_db("Just Remote Phone", Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), num_sms1 & " - " & Texto)

                                    ' Unlike the other workers, each handled message is also
                                    ' written to the event log.
                                    EventLog.WriteEntry(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " " & FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime) & " " & num_sms1 & " - " & Texto, "Just Remote Phone")

                                End If

                            End If

                            If Not rst_web Is Nothing Then
                                If rst_web.State > 0 Then rst_web.Close()
                                rst_web = Nothing
                            End If
                        Else
                            EventLog.WriteEntry("No Está configurado el Servicio", "Just Remote Phone")

                        End If

                        ' Dropped without any disconnect, since this object is only used to read
                        ' State; enviar_msg_7 opens and closes its own connection.
                        app = Nothing

                    End If

                Catch ex As Exception
                    ' Inner errors are logged and the loop goes on to the sleep and the heartbeat.
                    app = Nothing
                    If Not rst_web Is Nothing AndAlso rst_web.State > 0 Then rst_web.Close()

                    EventLog.WriteEntry(ex.Message, "Just Remote Phone")
                    errors_log(ex.Message, "SMS Mesaje - frm_pri - Just Remote Phone")
                    Err.Clear()

                End Try


                Thread.Sleep(1000)

                Dim rst_verifica As ADODB.Recordset


                rst_verifica = New ADODB.Recordset

                Try
                    rst_verifica.Open("select puerto_7 from control_servicios", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If rst_verifica.EOF = False Then
                        dbs.Execute("update control_servicios set puerto_7 =" & Chr(39) & "True" & Chr(39))
                    Else
                        dbs.Execute("insert into control_servicios(puerto_7) value (" & Chr(39) & "True" & Chr(39) & ")")
                    End If
                    If rst_verifica.State > 0 Then rst_verifica.Close()
                Catch ex As Exception
                    Err.Clear()
                    If Not rst_verifica Is Nothing Then
                        If rst_verifica.State > 0 Then rst_verifica.Close()
                        rst_verifica = Nothing
                    End If
                End Try
            End While

        Catch ex As Exception

            EventLog.WriteEntry(ex.Message, "Just Remote Phone")
            errors_log(ex.Message, "SMS Mesaje - frm_pri - Just Remote Phone")
            Err.Clear()

            Thread.Sleep(1000)

            ' Restarts through inicialize_7 after an error escapes the loop.
            inicialize_7()
        End Try

    End Sub


    ''' <summary>
    ''' With binary string comparison, this keeps only '-', '/', space, digits, ':', '(', ')',
    ''' unaccented ASCII letters and the '. ? = &amp; %' of a map link; everything else is dropped.
    ''' For example, "Sala-1 (Ñ), 10:30" becomes "Sala-1 () 10:30". Empty input returns Nothing,
    ''' which the &amp; concatenations treat as an empty string.
    ''' </summary>
    Private Function lea_text(ByVal text As String) As String
        Dim lee_tex As Integer
        Dim tex As String
        Dim texto_pasar As String

        For lee_tex = 1 To Len(text)

            tex = Mid(text, lee_tex, 1)

            If tex = "-" Then
                texto_pasar = texto_pasar & tex
            ElseIf tex = "/" Then
                texto_pasar = texto_pasar & tex
            ElseIf tex = " " Then
                texto_pasar = texto_pasar & tex
            ElseIf tex > "/" And tex < ";" Then
                texto_pasar = texto_pasar & tex
            ElseIf tex > "'" And tex < "*" Then
                texto_pasar = texto_pasar & tex
            ElseIf tex > "@" And tex < "[" Then
                texto_pasar = texto_pasar & tex
            ElseIf tex > "`" And tex < "{" Then
                texto_pasar = texto_pasar & tex
            ElseIf InStr(".?=&%", tex) > 0 Then
                texto_pasar = texto_pasar & tex
            End If

        Next
        ' texto_pasar starts as Nothing, so input in which no character is kept also returns
        ' Nothing.
        lea_text = texto_pasar
    End Function

    Private Sub inicialize_1()
        ' Replaces the shared thread_puerto_1 reference with a new thread on puerto_1; the
        ' previous Thread object is no longer held here.
        thread_puerto_1 = New Thread(AddressOf puerto_1)
        thread_puerto_1.Start()
    End Sub
End Class
