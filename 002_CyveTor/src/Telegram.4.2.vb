' Runs a Windows service loop that drains queued Telegram rows from the whats_msj table one at a
' time and hands each one to a separate sending thread. Each pass checks the network, reads one
' row, turns its fields into a fixed-order object array and deletes the row before the send thread
' starts. The loop also injects a '@' heartbeat row into the queue now and then, and it marks
' control_servicios as running. Two small starters launch the whats_init and whats_api_send
' workers on their own threads. All database work goes through the shared dbs connection.
#Region "Imports"

Imports System
Imports ADODB
Imports System.Math
Imports System.Object
Imports System.Threading
Imports System.ServiceProcess
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Configuration.Install
Imports System.Web.Script.Serialization

#End Region

Partial Public Class Telegram
    Inherits ServiceBase

#Region "Declaraciones"

#End Region

#Region "Procesos"

    ''' <summary>
    ''' Never returns on its own: the Do While True loop is left only when an exception reaches the
    ''' outer Catch, which logs the error and then calls inicia_telegram.
    ''' </summary>
    Private Sub telegram_ini()

        Dim rs As Recordset = Nothing
        ' Counts loop passes since the last heartbeat. It is reset when a '@' row is consumed or
        ' when a new '@' row is inserted.
        Dim heartbeat As Double = 0
        Dim id_msg As Double

        Try

            Do While True

                ' While the network is down, no queue rows are read, so queued messages wait in
                ' the table until the network returns.
                If My.Computer.Network.IsAvailable = True Then 'Red disponible

                    Try

                        rs = New Recordset
                        ' With no order by, the database decides which queued row comes first.
                        rs.Open("select * from whats_msj where service = 'Telegram' limit 1", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If rs.EOF = False Then

                            Try

                                id_msg = CDbl(rs.Fields("id").Value.ToString)

                                ' A cuenta of '@' marks the heartbeat row this loop inserts
                                ' itself. It is only deleted, never sent, and consuming it proves
                                ' the queue is being read, so the counter starts over.
                                If rs.Fields("cuenta").Value.ToString = "@" Then

                                    dbs.Execute("delete from whats_msj where id = " & id_msg)
                                    heartbeat = 0

                                Else

                                    ' The result's first element decides the branch. Any value
                                    ' other than "$@*" sends with the account's own pair from
                                    ' arr_emp, and "$@*" falls back to the service-wide _TOKEN and
                                    ' empresa.
                                    Dim arr_emp() As String = telegram_empresa(rs.Fields("cuenta").Value.ToString)

                                    If arr_emp(0) <> "$@*" Then 'Telegram con Token de la Cuenta

                                        ' Passed as the single object argument to
                                        ' envia_msg_telegram, so the slot positions 0 to 13 are
                                        ' the contract with that method. Index 14 is never
                                        ' assigned here.
                                        Dim mensaje_telgr(14) As Object
                                        mensaje_telgr(0) = rs.Fields("tipo").Value.ToString
                                        mensaje_telgr(1) = rs.Fields("cuenta").Value.ToString
                                        mensaje_telgr(2) = rs.Fields("nom_cuenta").Value.ToString
                                        mensaje_telgr(3) = rs.Fields("num_part").Value.ToString
                                        mensaje_telgr(4) = rs.Fields("particion").Value.ToString
                                        mensaje_telgr(5) = rs.Fields("descripcion").Value.ToString
                                        mensaje_telgr(6) = rs.Fields("fecha").Value.ToString
                                        mensaje_telgr(7) = rs.Fields("hora").Value.ToString

                                        Try
                                            Dim i_im As Integer = 0
                                            Dim v_im As String = ""
                                            ' Keeps only the characters that IsNumeric accepts one
                                            ' at a time. For example, "55 1234 5678" becomes
                                            ' "5512345678". An empty field gives num = 0, the loop
                                            ' body never runs, and the slot becomes "".
                                            Dim num As Integer = Len(rs.Fields("num_sms1").Value.ToString)

                                            For i_im = 1 To num
                                                If IsNumeric(Mid(rs.Fields("num_sms1").Value.ToString, i_im, 1)) = True Then
                                                    v_im = v_im & (Mid(rs.Fields("num_sms1").Value.ToString, i_im, 1))
                                                End If
                                            Next

                                            mensaje_telgr(8) = Trim(v_im)

                                        Catch ex As Exception

                                            ' If reading or filtering the number throws, the raw
                                            ' trimmed field is sent instead, so a bad number never
                                            ' stops the message.
                                            Err.Clear()
                                            mensaje_telgr(8) = Trim(rs.Fields("num_sms1").Value.ToString)

                                        End Try

                                        mensaje_telgr(9) = rs.Fields("url").Value.ToString
                                        mensaje_telgr(10) = rs.Fields("service").Value.ToString

                                        Try

                                            ' The DBNull check comes before ToString, so a missing
                                            ' camera URL and an empty one both end up as "" in
                                            ' slot 11.
                                            If IsDBNull(rs.Fields("url_cam").Value) = False Then

                                                If rs.Fields("url_cam").Value.ToString <> "" Then
                                                    mensaje_telgr(11) = rs.Fields("url_cam").Value.ToString
                                                Else
                                                    mensaje_telgr(11) = ""
                                                End If

                                            Else

                                                mensaje_telgr(11) = ""

                                            End If

                                        Catch ex As Exception

                                            Err.Clear()
                                            mensaje_telgr(11) = ""

                                        End Try

                                        ' Slots 12 and 13 carry the account-specific pair returned
                                        ' by telegram_empresa. The default branch fills these same
                                        ' slots with _TOKEN and empresa.
                                        mensaje_telgr(12) = arr_emp(0)
                                        mensaje_telgr(13) = arr_emp(1)

                                        ' The row is removed before the thread starts. A send that
                                        ' later fails inside envia_msg_telegram is therefore not
                                        ' picked up again by this loop.
                                        dbs.Execute("delete from whats_msj where id = '" & id_msg & "'")

                                        ' Every message gets its own new thread, so several sends
                                        ' can run at once. The field keeps only the most recently
                                        ' started one.
                                        thread_telgr_sends = New Thread(AddressOf envia_msg_telegram)
                                        thread_telgr_sends.Start(mensaje_telgr)

                                    Else 'Telegram con Cuenta por Defecto

                                        ' With no default token, this row is neither deleted nor
                                        ' sent. It stays in whats_msj and can be selected again on
                                        ' a later pass.
                                        If _TOKEN <> "" Then

                                            Dim mensaje_telgr(14) As Object
                                            mensaje_telgr(0) = rs.Fields("tipo").Value.ToString
                                            mensaje_telgr(1) = rs.Fields("cuenta").Value.ToString
                                            mensaje_telgr(2) = rs.Fields("nom_cuenta").Value.ToString
                                            mensaje_telgr(3) = rs.Fields("num_part").Value.ToString
                                            mensaje_telgr(4) = rs.Fields("particion").Value.ToString
                                            mensaje_telgr(5) = rs.Fields("descripcion").Value.ToString
                                            mensaje_telgr(6) = rs.Fields("fecha").Value.ToString
                                            mensaje_telgr(7) = rs.Fields("hora").Value.ToString

                                            Try
                                                Dim i_im As Integer = 0
                                                Dim v_im As String = ""
                                                Dim num As Integer = Len(rs.Fields("num_sms1").Value.ToString)

                                                For i_im = 1 To num
                                                    If IsNumeric(Mid(rs.Fields("num_sms1").Value.ToString, i_im, 1)) = True Then
                                                        v_im = v_im & (Mid(rs.Fields("num_sms1").Value.ToString, i_im, 1))
                                                    End If
                                                Next

                                                mensaje_telgr(8) = Trim(v_im)

                                            Catch ex As Exception

                                                Err.Clear()
                                                mensaje_telgr(8) = Trim(rs.Fields("num_sms1").Value.ToString)

                                            End Try

                                            mensaje_telgr(9) = rs.Fields("url").Value.ToString
                                            mensaje_telgr(10) = rs.Fields("service").Value.ToString

                                            Try

                                                If IsDBNull(rs.Fields("url_cam").Value) = False Then

                                                    If rs.Fields("url_cam").Value.ToString <> "" Then
                                                        mensaje_telgr(11) = rs.Fields("url_cam").Value.ToString
                                                    Else
                                                        mensaje_telgr(11) = ""
                                                    End If

                                                Else

                                                    mensaje_telgr(11) = ""

                                                End If

                                            Catch ex As Exception

                                                Err.Clear()
                                                mensaje_telgr(11) = ""

                                            End Try

                                            ' The service-wide token and company replace the
                                            ' per-account pair in the same positions the sender
                                            ' reads.
                                            mensaje_telgr(12) = _TOKEN
                                            mensaje_telgr(13) = empresa

                                            dbs.Execute("delete from whats_msj where id = '" & id_msg & "'")

                                            thread_telgr_sends = New Thread(AddressOf envia_msg_telegram)
                                            thread_telgr_sends.Start(mensaje_telgr)

                                        End If

                                    End If

                                End If

                            Catch ex As Exception

                                Err.Clear()
                                ' Errors while building or dispatching one row are logged to the
                                ' event log, and the loop carries on with the next pass.
                                eventlog_siss.WriteEntry("Error Envio mensaje_telgr Telegram_ini - Telegram - " & ex.Message)

                            End Try

                        End If

                        ' The recordset is closed on every pass, whether or not a row was found,
                        ' so no cursor stays open across the 200 ms sleep.
                        If Not rs Is Nothing Then
                            If rs.State > 0 Then rs.Close()
                            rs = Nothing
                        End If

                    Catch ex As Exception

                        Err.Clear()
                        ' Failures opening the queue, such as a lost database connection, go to
                        ' the history table instead of the event log.
                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Telegram_ini Not Connected Telegram Service, Verify Connections - " & ex.Message)

                    End Try

                Else 'Red No Disponible

                    ' The status text written to whats_cfg follows the configured language.
                    ' Because this runs on every 200 ms pass while offline, a history entry is
                    ' added each time.
                    If idioma = "English" Then

                        dbs.Execute("update whats_cfg set estado = 'False', mensaje_telgr = 'Not Connected Network Service, Verify Connections'")

                        If carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Telegram_ini Not Connected Network Service, Verify Connections") = True Then
                        End If

                    Else

                        dbs.Execute("update whats_cfg set estado = 'False', mensaje_telgr = 'No Esta Conectado el Servicio de Red, verifique las conexiones'")

                        carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Telegram_ini No Esta Conectado el Servicio de Red, verifique las conexiones")

                    End If

                End If

                ' The threshold is counted in passes, not time. With the 200 ms sleep, 50,001 idle
                ' passes take at least about 10,000 seconds, which is roughly 2.8 hours, before a
                ' new '@' row is queued.
                If heartbeat > 50000 Then

                    heartbeat = 0

                    dbs.Execute("insert into whats_msj (cuenta,service)values('@','Telegram')")

                    If carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Heartbeat Telegram_ini @") = True Then
                    End If

                Else

                    heartbeat = heartbeat + 1

                End If

                ' Refreshes the whats_init flag on every pass. It updates the existing
                ' control_servicios row, or inserts one when the table is empty.
                Dim rstado_whats As New Recordset

                Try 'Estado de Control Servicios para Tray Icon

                    rstado_whats.Open("select whats_init from control_servicios", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If rstado_whats.EOF = False Then
                        dbs.Execute("update control_servicios set whats_init ='True'")
                    Else
                        dbs.Execute("insert into control_servicios(whats_init) value ('True')")
                    End If

                    If rstado_whats.State > 0 Then rstado_whats.Close()
                    rstado_whats = Nothing

                Catch ex As Exception

                    ' A failure here only closes the recordset. It does not stop the queue loop.
                    Err.Clear()

                    If Not rstado_whats Is Nothing Then
                        If rstado_whats.State > 0 Then rstado_whats.Close()
                        rstado_whats = Nothing
                    End If

                End Try

                ' Sets the polling rate, so at most about five queue rows are dispatched per
                ' second.
                Thread.Sleep(200)

            Loop

        Catch ex As Exception

            ' Reached only when something outside the inner handlers throws. The error is written
            ' to both the event log and the history table before the recordset is released.
            eventlog_siss.WriteEntry("Error Envio mensaje_telgr Telegram_Ini - " & ex.Message)
            carga_hst_db(Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd"), FormatDateTime(Now.ToUniversalTime.ToLocalTime, DateFormat.ShortTime), "Error Telegram ini - " & ex.Message)

            If Not rs Is Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If

            Err.Clear()
            ' Waits half a second before calling inicia_telegram, so a fault that repeats at once
            ' does not spin at full speed.
            Thread.Sleep(500)
            inicia_telegram()

        End Try

    End Sub

    ''' <summary>
    ''' Starts whats_init on a background thread, so that thread does not keep the process alive on
    ''' its own.
    ''' </summary>
    Private Sub indicia_whats()

        Try

            thread_ini_whats = New Thread(AddressOf whats_init)
            thread_ini_whats.IsBackground = True
            thread_ini_whats.Start()

        Catch ex As Exception

            Err.Clear()
            ' If creating or starting the thread throws, the same start is tried exactly once
            ' more. A second failure propagates to the caller.
            thread_ini_whats = New Thread(AddressOf whats_init)
            thread_ini_whats.IsBackground = True
            thread_ini_whats.Start()

        End Try

    End Sub

    ''' <summary>
    ''' Starts whats_api_send on a thread left at the default foreground setting, unlike the
    ''' whats_init thread above.
    ''' </summary>
    Private Sub inicia_whats_api()

        Try

            thread_whats_api = New Thread(AddressOf whats_api_send)
            thread_whats_api.Start()

        Catch ex As Exception

            Err.Clear()
            ' Same single retry as in indicia_whats. An exception on this second attempt is not
            ' caught here.
            thread_whats_api = New Thread(AddressOf whats_api_send)
            thread_whats_api.Start()

        End Try

    End Sub

#End Region

End Class
