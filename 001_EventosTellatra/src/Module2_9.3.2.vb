' Processes one incoming alarm event, passed as a positional array, and routes it through the
' database and a notification thread. An extra comment text and a camera value are derived first.
' The account's zone rows are then scanned to find the zone that raised the event. The result
' either marks the event inactive, queues it, or writes it to history, and then starts a
' background notification. If the event was not inactive and carries a longitude, the gps_reg
' table and GPS history are updated; the autotest timer is then reset. Every value placed in the
' concatenated SQL first goes through texto_sql_m9, which doubles single quotes.
Imports System
Imports System.Threading
Imports System.Net.Mail
Imports System.Net.Sockets

Partial Module Module2_9
    ''' <summary>
    ''' Expects at least 33 elements (indices 0 through 32); a shorter array throws
    ''' IndexOutOfRangeException at the unpacking below, before the Try, so the caller sees that
    ''' exception. All other failures are caught, logged and swallowed, so the caller never learns
    ''' whether the event was stored.
    ''' </summary>
    Friend Sub alarm_CID(ByVal array_alarm_m9() As Object)
        Dim cmd As Object = array_alarm_m9(0)
        Dim num_part As Object = array_alarm_m9(1)
        Dim evento As Object = array_alarm_m9(2)
        Dim zona As Object = array_alarm_m9(3)
        Dim tipo As Object = array_alarm_m9(4)
        Dim prty As Object = array_alarm_m9(5)
        Dim desc As Object = array_alarm_m9(6)
        Dim nom_cuenta As Object = array_alarm_m9(7)
        Dim part As Object = array_alarm_m9(8)
        Dim estacion As Object = array_alarm_m9(9)
        Dim id_baston As Object = array_alarm_m9(10)
        Dim desc_tipo As Object = array_alarm_m9(11)
        Dim part_name As Object = array_alarm_m9(12)
        Dim alt_recep As Object = array_alarm_m9(13)
        Dim linea As Object = array_alarm_m9(14)
        Dim autoclose As Object = array_alarm_m9(15)
        Dim proc As Object = array_alarm_m9(16)
        Dim fecha_ubica As Object = array_alarm_m9(17)
        Dim hora_ubica As Object = array_alarm_m9(18)
        Dim longitud As Object = array_alarm_m9(19)
        Dim latitud As Object = array_alarm_m9(20)
        Dim usuario As Object = array_alarm_m9(21)
        Dim dato_bosch1 As Object = array_alarm_m9(22)
        Dim dato_bosch2 As Object = array_alarm_m9(23)
        Dim dato_bosch3 As Object = array_alarm_m9(24)
        Dim dato_bosch4 As Object = array_alarm_m9(25)
        Dim dato_bosch5 As Object = array_alarm_m9(26)
        Dim dato_bosch6 As Object = array_alarm_m9(27)
        Dim dato_bosch7 As Object = array_alarm_m9(28)
        Dim dato_bosch8 As Object = array_alarm_m9(29)
        Dim dato_bosch9 As Object = array_alarm_m9(30)
        Dim dato_bosch10 As Object = array_alarm_m9(31)
        Dim dato_bosch11 As Object = array_alarm_m9(32)

        ' user_cctv_url keeps "" in each slot unless a matching zone row supplies a non-empty
        ' camera URL, user or password; the fourth slot is never filled.
        Dim sql_local As New ADODB.Recordset
        Dim user_cctv_url(3) As String
        user_cctv_url(0) = ""
        user_cctv_url(1) = ""
        user_cctv_url(2) = ""
        Dim rs4 As New ADODB.Recordset
        Dim v1 As String = ""
        Dim rs_gps As New ADODB.Recordset
        Try
            Dim comment1 As String = ""
            ' A failure here only leaves comment1 as "", so the event is still processed with no
            ' extra text appended to its description.
            Try
                comment1 = mensaje_bosch(cmd, num_part, dato_bosch1, dato_bosch2, dato_bosch3, dato_bosch4, dato_bosch5, dato_bosch6, dato_bosch7, dato_bosch8, dato_bosch9, dato_bosch10, dato_bosch11)
            Catch ex1 As Exception
                Err.Clear()
            End Try
            ' Likewise, a failure leaves v1 as "", and that is what reaches the queued record.
            Try
                v1 = verifica_camera_ip_m9(cmd, zona)
            Catch ext_v1 As Exception
                Err.Clear()
            End Try
            sql_local = New ADODB.Recordset
            ' Loads every zone row for this account and partition; the loop below looks for the
            ' one matching the event's zone.
            sql_local.Open("select * from zonas where cuenta_mst = '" & texto_sql_m9(cmd) & "' and num_part = '" & texto_sql_m9(num_part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' These two flags carry the zone scan's outcome. If either is True, the fallback
            ' dispatch is skipped, and an inactive zone also skips the GPS update.
            Dim zona_inactiva As Boolean = False
            Dim zona_despachada As Boolean = False
            ' The zone scan runs only when proc has fewer than 3 characters ("" or "12" passes,
            ' "123" does not), verifica_evento accepts the event and autoclose is False. Otherwise
            ' both flags stay False and the fallback below handles the event.
            If Len(proc) < 3 Then
                If verifica_evento(evento, tipo) = True Then
                    If autoclose = False Then
                        Do Until sql_local.EOF
                            ' Only the first row that us_zn1_id accepts is acted on: each branch
                            ' inside ends with Exit Do.
                            If us_zn1_id(sql_local.Fields("zona").Value.ToString, zona) Then
                                ' An inactive zone is only written to history with a
                                ' "Deactivate"/"Desactivada" prefix; it is neither queued nor
                                ' notified.
                                If sql_local.Fields("inactiva").Value.ToString = "True" Then
                                    If idioma = "English" Then
                                        ' The time and date are formatted from local now, e.g.
                                        ' 9:05:07 pm becomes "21:05:07" and the date comes out day
                                        ' first as dd/MM/yyyy.
                                        hist_dat_id(New String() {cmd, num_part, evento, tipo, prty, "Deactivate - " & sql_local.Fields("descripcion").Value.ToString & comment1 & " - (" & zona & ")", nom_cuenta, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", alt_recep, linea, Nothing})
                                    Else
                                        hist_dat_id(New String() {cmd, num_part, evento, tipo, prty, "Desactivada - " & sql_local.Fields("descripcion").Value.ToString & comment1 & " - (" & zona & ")", nom_cuenta, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", alt_recep, linea, Nothing})
                                    End If
                                    zona_inactiva = True
                                    Exit Do
                                End If
                                Dim rs_skip As New ADODB.Recordset
                                rs_skip.Open("select * from deshabilita_est where numero = '" & texto_sql_m9(estacion) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                ' No deshabilita_est row for this station means the station is
                                ' enabled, so the event is queued through temp_dat_id_m9 with "A"
                                ' in slot 9. Otherwise it goes straight to history with the
                                ' automatic-dispatch text.
                                If rs_skip.EOF Then
                                    temp_dat_id_m9(New String() {cmd, nom_cuenta, part, tipo, prty, evento & " - (" & desc_tipo & ")", sql_local.Fields("descripcion").Value.ToString & comment1 & " - (" & zona & ")", num_part, estacion, "A", part_name, alt_recep, linea, v1, Nothing})
                                Else
                                    If idioma = "English" Then
                                        hist_dat_id(New String() {cmd, num_part, evento, tipo, prty, sql_local.Fields("descripcion").Value.ToString & comment1 & " - (" & zona & ")", nom_cuenta, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", alt_recep, linea, Nothing})
                                    Else
                                        hist_dat_id(New String() {cmd, num_part, evento, tipo, prty, sql_local.Fields("descripcion").Value.ToString & comment1 & " - (" & zona & ")", nom_cuenta, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", alt_recep, linea, Nothing})
                                    End If
                                End If
                                rs_skip.Close()
                                ' Each camera credential is copied only when the column is neither
                                ' DBNull nor empty, so a blank column leaves the default "".
                                If Not IsDBNull(sql_local.Fields("url_cam").Value) Then
                                    If sql_local.Fields("url_cam").Value.ToString <> "" Then
                                        user_cctv_url(0) = sql_local.Fields("url_cam").Value.ToString
                                    End If
                                End If
                                If Not IsDBNull(sql_local.Fields("url_user").Value) Then
                                    If sql_local.Fields("url_user").Value.ToString <> "" Then
                                        user_cctv_url(1) = sql_local.Fields("url_user").Value.ToString
                                    End If
                                End If
                                If Not IsDBNull(sql_local.Fields("url_pass").Value) Then
                                    If sql_local.Fields("url_pass").Value.ToString <> "" Then
                                        user_cctv_url(2) = sql_local.Fields("url_pass").Value.ToString
                                    End If
                                End If
                                ' This array has 15 slots (0 to 14). Slot 14 is left Nothing, and
                                ' the zone description with comment1 and the zone number goes in
                                ' slot 6.
                                Dim despacho_camara(14) As String
                                despacho_camara(0) = cmd
                                despacho_camara(1) = nom_cuenta
                                despacho_camara(2) = part
                                despacho_camara(3) = tipo
                                despacho_camara(4) = prty
                                despacho_camara(5) = evento
                                despacho_camara(6) = sql_local.Fields("descripcion").Value.ToString & comment1 & " - (" & zona & ")"
                                despacho_camara(7) = num_part
                                despacho_camara(8) = zona
                                despacho_camara(9) = longitud
                                despacho_camara(10) = latitud
                                despacho_camara(11) = user_cctv_url(0)
                                despacho_camara(12) = user_cctv_url(1)
                                despacho_camara(13) = user_cctv_url(2)
                                ' The notification runs on its own thread, so this method does not
                                ' wait for it. thread_sms_whats is shared, and each start replaces
                                ' the reference to the previous thread.
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(despacho_camara)
                                zona_despachada = True
                                Exit Do
                            End If
                            sql_local.MoveNext()
                        Loop
                    End If
                End If
            End If

            ' The fallback runs when the zone scan was skipped or found no matching zone row.
            If zona_inactiva = False Then
                If zona_despachada = False Then
                    ' A non-empty id_baston sends the event to baston_gprs instead of the queue
                    ' and history path.
                    If id_baston <> "" Then
                        baston_gprs(cmd, nom_cuenta, num_part, evento, zona, id_baston, estacion, tipo, prty, desc, part, desc_tipo, part_name, alt_recep, linea, autoclose, fecha_ubica, hora_ubica, longitud, latitud)
                        ' An empty usuario takes id_baston, so the GPS lookup below is keyed by
                        ' that device id.
                        If usuario = "" Then
                            usuario = id_baston
                        End If
                    Else
                        ' This mirrors the zone branch but uses the event's own desc instead of a
                        ' zone description.
                        Dim rs_skip2 As New ADODB.Recordset
                        rs_skip2.Open("select * from deshabilita_est where numero = '" & texto_sql_m9(estacion) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_skip2.EOF Then
                            temp_dat_id_m9(New String() {cmd, nom_cuenta, part, tipo, prty, evento & " - (" & desc_tipo & ")", desc & comment1 & " - (" & zona & ")", num_part, estacion, "A", part_name, alt_recep, linea, v1, Nothing})
                        Else
                            If idioma = "English" Then
                                hist_dat_id(New String() {cmd, num_part, evento, tipo, prty, desc & comment1 & " - (" & zona & ")", nom_cuenta, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", alt_recep, linea, Nothing})
                            Else
                                hist_dat_id(New String() {cmd, num_part, evento, tipo, prty, desc & comment1 & " - (" & zona & ")", nom_cuenta, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", alt_recep, linea, Nothing})
                            End If
                        End If
                        rs_skip2.Close()
                        Dim despacho_camara(14) As String
                        despacho_camara(0) = cmd
                        despacho_camara(1) = nom_cuenta
                        despacho_camara(2) = part
                        despacho_camara(3) = tipo
                        despacho_camara(4) = prty
                        despacho_camara(5) = evento
                        despacho_camara(6) = desc & comment1 & " - (" & zona & ")"
                        despacho_camara(7) = num_part
                        despacho_camara(8) = zona
                        despacho_camara(9) = longitud
                        despacho_camara(10) = latitud
                        ' In this branch the camera slots are always "", because user_cctv_url is
                        ' filled only on the path that sets zona_despachada.
                        despacho_camara(11) = user_cctv_url(0)
                        despacho_camara(12) = user_cctv_url(1)
                        despacho_camara(13) = user_cctv_url(2)
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(despacho_camara)
                    End If
                End If

                ' A GPS record is kept only when a longitude arrived with the event.
                If longitud <> "" Then
                    If usuario <> "" Then
                        ' With a usuario, the device row is found by id_disp; without one, it
                        ' falls back to the account row by cuenta_mst. The insert or update below
                        ' uses the same key.
                        rs_gps.Open("select id_disp from gps_reg where id_disp = '" & texto_sql_m9(usuario) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Else
                        rs_gps.Open("select cuenta_mst from gps_reg where cuenta_mst = '" & texto_sql_m9(cmd) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    End If
                    ' No existing row gives an insert. fecha_mon and hora_mon are values held
                    ' outside this method, while fecha_ubica and hora_ubica come from the event. A
                    ' hora value that Date.Parse rejects throws into the outer Catch, and nothing
                    ' is written.
                    If rs_gps.EOF Then
                        dbs.Execute("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) values ('" & texto_sql_m9(fecha_mon) & "','" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "','" & texto_sql_m9(fecha_ubica) & "','" & Format(Date.Parse(hora_ubica), "HH:mm:ss") & "','" & texto_sql_m9(nom_cuenta) & "','" & texto_sql_m9(part) & "','" & texto_sql_m9(tipo) & "','" & texto_sql_m9(evento) & "','" & texto_sql_m9(desc) & "','" & texto_sql_m9(num_part) & "','" & texto_sql_m9(cmd) & "','" & texto_sql_m9(prty) & "','" & texto_sql_m9(latitud) & "','" & texto_sql_m9(longitud) & "','" & texto_sql_m9(alt_recep) & "','" & texto_sql_m9(linea) & "','" & texto_sql_m9(usuario) & "')")
                    ElseIf usuario <> "" Then
                        ' The update is keyed by id_disp, so every gps_reg row for that device is
                        ' overwritten with this event's account and position.
                        dbs.Execute("update gps_reg set cuenta_mst = '" & texto_sql_m9(cmd) & "',nom_cuenta = '" & texto_sql_m9(nom_cuenta) & "',num_part = '" & texto_sql_m9(num_part) & "',particion = '" & texto_sql_m9(part) & "', fecha = '" & texto_sql_m9(fecha_mon) & "',hora = '" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & texto_sql_m9(fecha_ubica) & "',hora_d = '" & Format(Date.Parse(hora_ubica), "HH:mm:ss") & "',latitud = '" & texto_sql_m9(latitud) & "',longitud = '" & texto_sql_m9(longitud) & "',tipo = '" & texto_sql_m9(tipo) & "',codigo = '" & texto_sql_m9(evento) & "', descripcion = '" & texto_sql_m9(desc) & "', id_disp = '" & texto_sql_m9(usuario) & "' where  id_disp = '" & texto_sql_m9(usuario) & "'")
                    Else
                        ' Here the key is the account, and id_disp is set to the empty usuario.
                        dbs.Execute("update gps_reg set  cuenta_mst = '" & texto_sql_m9(cmd) & "',nom_cuenta = '" & texto_sql_m9(nom_cuenta) & "',num_part = '" & texto_sql_m9(num_part) & "',particion = '" & texto_sql_m9(part) & "', fecha = '" & texto_sql_m9(fecha_mon) & "',hora = '" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & texto_sql_m9(fecha_ubica) & "',hora_d = '" & Format(Date.Parse(hora_ubica), "HH:mm:ss") & "',latitud = '" & texto_sql_m9(latitud) & "',longitud = '" & texto_sql_m9(longitud) & "',tipo = '" & texto_sql_m9(tipo) & "',codigo = '" & texto_sql_m9(evento) & "', descripcion = '" & texto_sql_m9(desc) & "', id_disp = '" & texto_sql_m9(usuario) & "' where cuenta_mst = '" & texto_sql_m9(cmd) & "'")
                    End If
                    rs_gps.Close()
                    ' Each stored position is also appended to the GPS history.
                    hist_dat_gps(New String() {cmd, num_part, nom_cuenta, part, hora_ubica, fecha_ubica, latitud, longitud, evento, tipo, desc, prty, alt_recep, linea, usuario, Nothing})
                End If
            End If

            ' This runs whether or not the zone was inactive.
            rs4.Open("select * from autotest where cuenta_mst = '" & texto_sql_m9(cmd) & "' and num_part = '" & texto_sql_m9(num_part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs4.EOF Then
                If Not IsDBNull(rs4.Fields("sincronico").Value) Then
                    ' Only a non-synchronous autotest with a non-null sincronico column is
                    ' restarted. temp1 goes back to '0', and the start time and date become now,
                    ' so any received event counts as the account's check-in.
                    If rs4.Fields("sincronico").Value.ToString = "False" Then
                        dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & texto_sql_m9(cmd) & "' and num_part = '" & texto_sql_m9(num_part) & "'")
                    End If
                End If
            End If
            ' Recordsets are closed only if open (State > 0), then released. rs_gps was closed
            ' inside the GPS block.
            If Not rs4 Is Nothing Then
                If rs4.State > 0 Then rs4.Close()
                rs4 = Nothing
            End If
            If Not sql_local Is Nothing Then
                If sql_local.State > 0 Then sql_local.Close()
                sql_local = Nothing
            End If
        Catch ex As Exception
            ' The error is logged rather than rethrown. Open recordsets are closed first, so a
            ' failure partway through does not leave them open.
            Err.Clear()
            If rs_gps IsNot Nothing AndAlso rs_gps.State > 0 Then rs_gps.Close()
            If Not sql_local Is Nothing Then
                If sql_local.State > 0 Then sql_local.Close()
                sql_local = Nothing
            End If
            If Not rs4 Is Nothing Then
                If rs4.State > 0 Then rs4.Close()
                rs4 = Nothing
            End If
            ' The same message goes to the Windows event log and to errors_log, together with the
            ' account, partition, code and description to identify the event.
            eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message)
            errors_log(ex.Message, "Servidor - Module2.9 - hist_dat_gps" & cmd & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & evento & " particion:" & part & " descrip: " & desc)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" for Nothing or DBNull; otherwise the text with each single quote doubled, e.g.
    ''' ab'c becomes ab''c, so it fits inside the quoted SQL literals above.
    ''' </summary>
    Private Function texto_sql_m9(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
        Return CStr(valor).Replace("'", "''")
    End Function
End Module
