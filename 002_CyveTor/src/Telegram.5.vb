' Runs a WhatsApp dispatch loop inside a Windows service class, plus a starter for the Telegram
' worker thread. The loop reads one queued row at a time from the whats_msj table and copies its
' fields into an object array. It deletes the row, then passes the array to envia_msg_whats_api on
' a new thread, so each message is sent without blocking polling. Every pass also refreshes a
' liveness flag in control_servicios and, every 50000 passes, queues an "@" heartbeat row that the
' loop later consumes. If an error escapes the loop, the thread logs it and restarts the loop
' through inicia_whats_api.
Imports System
Imports ADODB
Imports System.ServiceProcess
Imports System.Configuration.Install
Imports System.Threading
Imports System.Web.Script.Serialization
Imports System.Net.Http
Imports Newtonsoft.Json


Partial Public Class Telegram
    Inherits System.ServiceProcess.ServiceBase


    ''' <summary>
    ''' Endless polling loop. It fetches at most one pending WhatsApp row per pass and pauses 500 ms
    ''' between passes, so the queue drains at no more than about two messages per second.
    ''' </summary>
    Private Sub whats_api_send()
        Dim rs_whats_api_env As Recordset = Nothing
        ' Pass counter that drives the heartbeat. It returns to zero when a heartbeat is queued
        ' and again when an "@" row is consumed.
        Dim i As Double = 0
        Try
            While (1 = 1)


                If My.Computer.Network.IsAvailable Then
                    Try

                        rs_whats_api_env = New Recordset
                        rs_whats_api_env.Open("select * from whats_msj where service = 'Whatsapp' limit 1", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If rs_whats_api_env.EOF = False Then
                            Try
                                Dim id_db As Double = rs_whats_api_env.Fields.Item("id").Value.ToString
                                ' An account of "@" marks a heartbeat row queued by this loop. It
                                ' is deleted without sending, and the counter is reset.
                                If rs_whats_api_env.Fields.Item("cuenta").Value.ToString = "@" Then
                                    dbs.Execute("delete from whats_msj where id = " & id_db)
                                    i = 0
                                    GoTo siguiente
                                End If
                                ' The array has indices 0 to 14, and 0 to 13 are filled.
                                ' envia_msg_whats_api reads these fields by position, so the order
                                ' set here must match that method.
                                Dim xDatos(14) As Object
                                xDatos(0) = rs_whats_api_env.Fields.Item("tipo").Value.ToString
                                xDatos(1) = rs_whats_api_env.Fields.Item("cuenta").Value.ToString
                                xDatos(2) = rs_whats_api_env.Fields.Item("nom_cuenta").Value.ToString
                                xDatos(3) = rs_whats_api_env.Fields.Item("num_part").Value.ToString
                                xDatos(4) = rs_whats_api_env.Fields.Item("particion").Value.ToString
                                xDatos(5) = rs_whats_api_env.Fields.Item("descripcion").Value.ToString
                                xDatos(6) = rs_whats_api_env.Fields.Item("fecha").Value.ToString
                                xDatos(7) = rs_whats_api_env.Fields.Item("hora").Value.ToString
                                Try
                                    ' Keeps only the characters IsNumeric accepts, so "(55) 1234"
                                    ' becomes "551234". If the digit scan throws, the raw trimmed
                                    ' value is used instead.
                                    Dim x_j As Integer = 0
                                    Dim num_telef As String = ""
                                    For x_j = 1 To Len(rs_whats_api_env.Fields.Item("num_sms1").Value.ToString)
                                        If IsNumeric(Mid(rs_whats_api_env.Fields.Item("num_sms1").Value.ToString, x_j, 1)) Then
                                            num_telef = num_telef & Mid(rs_whats_api_env.Fields.Item("num_sms1").Value.ToString, x_j, 1)
                                        End If
                                    Next
                                    xDatos(8) = Trim(num_telef)
                                Catch ex As Exception
                                    Err.Clear()
                                    xDatos(8) = Trim(rs_whats_api_env.Fields.Item("num_sms1").Value.ToString)
                                End Try
                                xDatos(9) = rs_whats_api_env.Fields.Item("url").Value.ToString
                                xDatos(10) = rs_whats_api_env.Fields.Item("service").Value.ToString
                                Try
                                    ' A DBNull or empty camera URL both become "", so the sender
                                    ' always gets a string in slot 11.
                                    If Not IsDBNull(rs_whats_api_env.Fields.Item("url_cam").Value) Then
                                        If rs_whats_api_env.Fields.Item("url_cam").Value.ToString <> "" Then
                                            xDatos(11) = rs_whats_api_env.Fields.Item("url_cam").Value.ToString
                                        Else
                                            xDatos(11) = ""
                                        End If
                                    Else
                                        xDatos(11) = ""
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    xDatos(11) = ""
                                End Try
                                xDatos(12) = whats_api_TOKEN
                                xDatos(13) = empresa   'empresa 

                                ' The row is deleted before the send thread starts. The next pass
                                ' then moves on to the next message, and a failed send is not
                                ' requeued.
                                dbs.Execute("delete from whats_msj where id = '" & id_db & "'")
                                ' Each message gets its own thread. The shared field keeps only
                                ' the most recently started one.
                                thread_telgr_sends = New Thread(AddressOf envia_msg_whats_api)
                                thread_telgr_sends.Start(xDatos)


                            Catch ex As Exception
                                Err.Clear()
                                eventlog_siss.WriteEntry("Error Envio mensaje_whats_api whats_api_ini - whats_api - " & ex.Message)
                            End Try
                        End If
siguiente:
                        ' Runs on the normal path and after the heartbeat GoTo, so the recordset
                        ' is closed and released on every pass. State > 0 means it is still open.
                        If Not rs_whats_api_env Is Nothing Then
                            If rs_whats_api_env.State > 0 Then rs_whats_api_env.Close()
                            rs_whats_api_env = Nothing
                        End If


                    Catch ex As Exception
                        Err.Clear()
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "whats_api Not Connected whats_api Service, Verify Connections - " & ex.Message)
                    End Try

                Else

                    ' With no network, the outage is stored in whats_cfg and in history, in
                    ' English or Spanish depending on idioma. Polling goes on and retries on the
                    ' next pass.
                    If idioma = "English" Then
                        dbs.Execute("update whats_cfg set estado = 'False', mensaje_whats_api = 'Not Connected Network Service, Verify Connections'")
                        If carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "whats_api Not Connected Network Service, Verify Connections") Then

                        End If

                    Else
                        dbs.Execute("update whats_cfg set estado = 'False', mensaje_whats_api = 'No Esta Conectado el Servicio de Red, verifique las conexiones'")
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "whats_api No Esta Conectado el Servicio de Red, verifique las conexiones")
                    End If

                End If

                ' Counts passes, not messages. At 500 ms per pass, 50001 passes take at least
                ' about 25000 seconds (roughly seven hours) before a heartbeat row is inserted.
                If i > 50000 Then
                    i = 0
                    dbs.Execute("insert into whats_msj (cuenta,service)values('@','whatsapp')")
                    If carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Heartbeat mensaje_whats_api @") Then

                    End If
                Else
                    i = i + 1
                End If

                ' Marks this worker as alive on every pass. It updates the existing
                ' control_servicios row, or inserts one when the table is empty.
                Dim rs_control_servicios As Recordset
                rs_control_servicios = New Recordset
                Try
                    rs_control_servicios.Open("select whats_init from control_servicios", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If rs_control_servicios.EOF = False Then
                        dbs.Execute("update control_servicios set mensaje_whats_api ='True'")
                    Else
                        dbs.Execute("insert into control_servicios(mensaje_whats_api) value ('True')")
                    End If
                    If rs_control_servicios.State > 0 Then rs_control_servicios.Close()


                Catch ex As Exception
                    ' Failures here are swallowed so the main loop keeps running. Only the
                    ' recordset is cleaned up.
                    Err.Clear()
                    If Not rs_control_servicios Is Nothing Then
                        If rs_control_servicios.State > 0 Then rs_control_servicios.Close()
                        rs_control_servicios = Nothing
                    End If
                End Try

                Thread.Sleep(500)
            End While
        Catch ex As Exception
            ' Any error that escapes the loop ends this thread. After logging and closing the
            ' recordset, inicia_whats_api starts whats_api_send on a new thread.
            eventlog_siss.WriteEntry("Error Envio mensaje_whats_api mensaje_whats_api - " & ex.Message)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error mensaje_whats_api  - " & ex.Message)
            ' Releases the message recordset left over from the failed pass before the loop is
            ' started again.
            If Not rs_whats_api_env Is Nothing Then
                If rs_whats_api_env.State > 0 Then rs_whats_api_env.Close()
                rs_whats_api_env = Nothing
            End If
            Err.Clear()
            ' Waits half a second before the restart, so a failure that repeats at once does not
            ' restart in a tight cycle.
            Thread.Sleep(500)
            inicia_whats_api()
        End Try

    End Sub

    ''' <summary>
    ''' Starts telegram_ini on a background thread, so this thread does not keep the process alive
    ''' on its own. If creating or starting the thread throws, the same steps are tried once more. A
    ''' second failure is not caught here and passes to the caller.
    ''' </summary>
    Private Sub inicia_telegram()
        Try
            thread_ini_telegr = New Thread(AddressOf telegram_ini)
            thread_ini_telegr.IsBackground = True
            thread_ini_telegr.Start()
        Catch ex As Exception
            Err.Clear()
            thread_ini_telegr = New Thread(AddressOf telegram_ini)
            thread_ini_telegr.IsBackground = True
            thread_ini_telegr.Start()
        End Try

    End Sub

End Class
