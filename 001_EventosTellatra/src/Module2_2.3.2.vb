' Processes one CID alarm event received as a 33-slot object array. It matches the event's zone
' against the zonas rows for the account and partition, then either records it through
' temp_dat_id_m2 or writes it straight to history with hist_dat_id, and starts a background
' notification thread. When coordinates are present it upserts the gps_reg row, and in every
' successful path it ends by resetting the autotest row. Labels steer control: a matched zone
' jumps to verifica_gps, a deactivated zone jumps straight to verifica_autotest, and unmatched
' events fall through to the device or plain-description branch. Any exception is logged, and the
' open recordsets are closed.
Partial Module Module2_2
    ''' <summary>
    ''' Array positions are fixed, so the caller must fill all 33 slots (0 to 32) in this exact
    ''' order; a shifted slot silently mislabels every later field. Values stay typed as Object and
    ''' are compared and concatenated through late binding.
    ''' </summary>
    Friend Sub alarm_CID(ByVal array_alarm_m2 As Object())

        Dim num_cuenta_mst = array_alarm_m2(0)
        Dim num_part = array_alarm_m2(1)
        Dim codigo = array_alarm_m2(2)
        Dim zona = array_alarm_m2(3)
        Dim tipo = array_alarm_m2(4)
        Dim prioridad = array_alarm_m2(5)
        Dim descripcion = array_alarm_m2(6)
        Dim num_cuenta = array_alarm_m2(7)
        Dim particion = array_alarm_m2(8)
        Dim num_estacion = array_alarm_m2(9)
        Dim id_equipo = array_alarm_m2(10)
        Dim tipo_cid = array_alarm_m2(11)
        Dim com_cel = array_alarm_m2(12)
        Dim receptor = array_alarm_m2(13)
        Dim linea = array_alarm_m2(14)
        Dim gps_t = array_alarm_m2(15)
        Dim ncm_id = array_alarm_m2(16)
        Dim fecha_imp = array_alarm_m2(17)
        Dim hora_imp = array_alarm_m2(18)
        Dim longitud = array_alarm_m2(19)
        Dim latitud = array_alarm_m2(20)
        Dim id_disp = array_alarm_m2(21)
        Dim cod_bosch = array_alarm_m2(22)
        Dim lat = array_alarm_m2(23)
        Dim lon = array_alarm_m2(24)
        Dim camera_ip = array_alarm_m2(25)
        Dim gps_bosch = array_alarm_m2(26)
        Dim lat_bosch = array_alarm_m2(27)
        Dim lon_bosch = array_alarm_m2(28)
        Dim prioridad_bosch = array_alarm_m2(29)
        Dim id_sucursal = array_alarm_m2(30)
        Dim id_grupo = array_alarm_m2(31)
        Dim id_zona = array_alarm_m2(32)

        Dim rst_ok As New ADODB.Recordset
        ' A bound of 3 gives four slots, but only 0 to 2 (camera URL, user, password) are filled
        ' and read. They stay empty unless a matched zona row supplies them.
        Dim data_cam(3) As String
        data_cam(0) = ""
        data_cam(1) = ""
        data_cam(2) = ""
        Dim rst_at As New ADODB.Recordset
        Dim result_camera_ip = ""
        Dim rst_unidades As New ADODB.Recordset
        Try
            ' A suffix appended to every description below; it stays empty when mensaje_bosch
            ' throws.
            Dim ss As String = ""
            Dim data_group As String()
            Try
                ' Failures here and in the camera lookup are swallowed on purpose, so a missing
                ' Bosch or camera detail never stops the alarm from being recorded.
                ss = mensaje_bosch(num_cuenta_mst, num_part, cod_bosch, lat, lon, camera_ip, gps_bosch, lat_bosch, lon_bosch, prioridad_bosch, id_sucursal, id_grupo, id_zona)
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                result_camera_ip = verifica_camera_ip_m2(num_cuenta_mst, zona)
            Catch ex As Exception
                Err.Clear()
            End Try

            rst_ok = New ADODB.Recordset
            ' These rows are the candidate zones for this account and partition; the loop below
            ' scans them until one matches.
            rst_ok.Open("select * from zonas where cuenta_mst = '" & texto_sql_m2(num_cuenta_mst) & "' and num_part = '" & texto_sql_m2(num_part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' Zone matching runs only for events with an ncm_id shorter than 3 characters, that
            ' verifica_evento accepts, and that are not GPS events (gps_t False). Otherwise
            ' control drops to the device or plain-description branch.
            If Len(ncm_id) < 3 AndAlso (verifica_evento(codigo, tipo) = True) AndAlso gps_t = False Then
                While Not rst_ok.EOF
                    ' The zona column is converted to Int for us_zn1_id, so a non-numeric value
                    ' throws and lands in the outer Catch. Only the first row that matches is
                    ' handled, because every matched path ends in a GoTo.
                    If us_zn1_id(CInt(rst_ok.Fields("zona").Value.ToString), zona) = True Then

                        ' A deactivated zone is written to history with a
                        ' "Deactivate"/"Desactivada" prefix and the automatic-dispatch note.
                        ' Jumping to verifica_autotest skips notification and the GPS update, but
                        ' the autotest reset still runs.
                        If (rst_ok.Fields("inactiva").Value.ToString = "True") Then

                            If (idioma = "English") Then
                                ' Time and date come from Now converted to UTC and back to local,
                                ' which leaves plain local time.
                                hist_dat_id(New String() {num_cuenta_mst, num_part, codigo, tipo, prioridad, "Deactivate - " & rst_ok.Fields("descripcion").Value.ToString & ss & " - (" & zona & ")", num_cuenta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})
                                GoTo verifica_autotest
                            Else
                                hist_dat_id(New String() {num_cuenta_mst, num_part, codigo, tipo, prioridad, "Desactivada - " & rst_ok.Fields("descripcion").Value.ToString & ss & " - (" & zona & ")", num_cuenta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})
                                GoTo verifica_autotest
                            End If

                        End If

                        Dim rst_estado As New ADODB.Recordset
                        ' A row in deshabilita_est for this station number changes the event's
                        ' routing: no row sends it to temp_dat_id_m2 with status "A", and any row
                        ' sends it straight to history as automatically dispatched.
                        rst_estado.Open("select * from deshabilita_est where numero = '" & texto_sql_m2(num_estacion) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If rst_estado.EOF Then
                            temp_dat_id_m2(New String() {num_cuenta_mst, num_cuenta, particion, tipo, prioridad, codigo & " - (" & tipo_cid & ")", rst_ok.Fields("descripcion").Value.ToString & ss & " - (" & zona & ")", num_part, num_estacion, "A", com_cel, receptor, linea, result_camera_ip, Nothing})
                        Else

                            If (idioma = "English") Then
                                hist_dat_id(New String() {num_cuenta_mst, num_part, codigo, tipo, prioridad, rst_ok.Fields("descripcion").Value.ToString & ss & " - (" & zona & ")", num_cuenta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})
                            Else
                                hist_dat_id(New String() {num_cuenta_mst, num_part, codigo, tipo, prioridad, rst_ok.Fields("descripcion").Value.ToString & ss & " - (" & zona & ")", num_cuenta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})
                            End If
                        End If

                        rst_estado.Close()

                        ' Each camera field is copied only when it is neither DBNull nor empty, so
                        ' data_cam keeps "" for missing values.
                        If IsDBNull(rst_ok.Fields("url_cam").Value) = False Then
                            If (rst_ok.Fields("url_cam").Value.ToString <> "") Then
                                data_cam(0) = rst_ok.Fields("url_cam").Value.ToString
                            End If
                        End If

                        If IsDBNull(rst_ok.Fields("url_user").Value) = False Then
                            If (rst_ok.Fields("url_user").Value.ToString <> "") Then
                                data_cam(1) = rst_ok.Fields("url_user").Value.ToString
                            End If
                        End If

                        If IsDBNull(rst_ok.Fields("url_pass").Value) = False Then
                            If (rst_ok.Fields("url_pass").Value.ToString <> "") Then
                                data_cam(2) = rst_ok.Fields("url_pass").Value.ToString
                            End If
                        End If

                        ' The array passed to the notification thread. The description is the
                        ' zone's own text plus the Bosch suffix and the zone in parentheses, e.g.
                        ' "Front door" & "" & " - (003)" gives "Front door - (003)". The trailing
                        ' Nothing is part of the expected shape.
                        data_group = New String() {num_cuenta_mst, num_cuenta, particion, tipo, prioridad, codigo, rst_ok.Fields("descripcion").Value.ToString & ss & " - (" & zona & ")", num_part, zona, longitud, latitud, data_cam(0), data_cam(1), data_cam(2), Nothing}

                        ' The notification runs on a new thread stored in the shared
                        ' thread_sms_whats field, so a later call replaces that reference while
                        ' earlier threads keep running.
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(data_group)
                        ' Skips the device branch below, because the event has already been
                        ' recorded and notified.
                        GoTo verifica_gps
                    End If
                    rst_ok.MoveNext()
                End While
            End If

            ' Reached when no zone matched or zone matching was skipped. An event with a device id
            ' goes to baston_gprs, and this routine neither records it in temp/history nor
            ' notifies anyone for it.
            If id_equipo <> "" Then
                baston_gprs(num_cuenta_mst, num_cuenta, num_part, codigo, zona, id_equipo, num_estacion, tipo, prioridad, descripcion, particion, tipo_cid, com_cel, receptor, linea, gps_t, fecha_imp, hora_imp, longitud, latitud)

                If id_disp = "" Then
                    ' When no separate dispatch id was sent, the device id serves as the gps_reg
                    ' key below.
                    id_disp = id_equipo
                End If
            Else
                Dim rst_estado As New ADODB.Recordset
                rst_estado.Open("select * from deshabilita_est where numero = '" & texto_sql_m2(num_estacion) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If rst_estado.EOF Then
                    ' Same station check as in the zone loop, but the description comes from the
                    ' incoming event because no zona row matched.
                    temp_dat_id_m2(New String() {num_cuenta_mst, num_cuenta, particion, tipo, prioridad, codigo & " - (" & tipo_cid & ")", descripcion & ss & " - (" & zona & ")", num_part, num_estacion, "A", com_cel, receptor, linea, result_camera_ip, Nothing})
                Else

                    If (idioma = "English") Then
                        hist_dat_id(New String() {num_cuenta_mst, num_part, codigo, tipo, prioridad, descripcion & ss & " - (" & zona & ")", num_cuenta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})
                    Else
                        hist_dat_id(New String() {num_cuenta_mst, num_part, codigo, tipo, prioridad, descripcion & ss & " - (" & zona & ")", num_cuenta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})
                    End If
                End If

                rst_estado.Close()

                ' data_cam is still all empty strings on this path, since only a matched zone
                ' fills it.
                data_group = New String() {num_cuenta_mst, num_cuenta, particion, tipo, prioridad, codigo, descripcion & ss & " - (" & zona & ")", num_part, zona, longitud, latitud, data_cam(0), data_cam(1), data_cam(2), Nothing}

                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                thread_sms_whats.Start(data_group)
            End If

verifica_gps:
            ' The GPS block runs only when a longitude was supplied. It is also reached after a
            ' matched zone, but never after a deactivated one.
            If longitud <> "" Then
                If id_disp <> "" Then
                    ' The row is keyed by id_disp when there is one, otherwise by the master
                    ' account. The update below uses the same key, so both branches stay
                    ' consistent.
                    rst_unidades.Open("select id_disp from gps_reg where id_disp = '" & texto_sql_m2(id_disp) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Else
                    rst_unidades.Open("select cuenta_mst from gps_reg where cuenta_mst = '" & texto_sql_m2(num_cuenta_mst) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                End If

                If rst_unidades.EOF = True Then
                    ' fecha_mon and hora_mon are shared values set elsewhere. Date.Parse throws on
                    ' an unparseable hora_mon or hora_imp, which aborts the rest of the routine,
                    ' including the autotest reset, and lands in the Catch.
                    dbs.Execute("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) values ('" & fecha_mon & "','" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "','" & texto_sql_m2(fecha_imp) & "','" & Format(Date.Parse(hora_imp), "HH:mm:ss") & "','" & texto_sql_m2(num_cuenta) & "','" & texto_sql_m2(particion) & "','" & texto_sql_m2(tipo) & "','" & texto_sql_m2(codigo) & "','" & texto_sql_m2(descripcion) & "','" & texto_sql_m2(num_part) & "','" & texto_sql_m2(num_cuenta_mst) & "','" & texto_sql_m2(prioridad) & "','" & texto_sql_m2(latitud) & "','" & texto_sql_m2(longitud) & "','" & texto_sql_m2(receptor) & "','" & texto_sql_m2(linea) & "','" & texto_sql_m2(id_disp) & "')")
                Else
                    If id_disp <> "" Then
                        dbs.Execute("update gps_reg set cuenta_mst = '" & texto_sql_m2(num_cuenta_mst) & "',nom_cuenta = '" & texto_sql_m2(num_cuenta) & "',num_part = '" & texto_sql_m2(num_part) & "',particion = '" & texto_sql_m2(particion) & "', fecha = '" & fecha_mon & "',hora = '" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & texto_sql_m2(fecha_imp) & "',hora_d = '" & Format(Date.Parse(hora_imp), "HH:mm:ss") & "',latitud = '" & texto_sql_m2(latitud) & "',longitud = '" & texto_sql_m2(longitud) & "',tipo = '" & texto_sql_m2(tipo) & "',codigo = '" & texto_sql_m2(codigo) & "', descripcion = '" & texto_sql_m2(descripcion) & "', id_disp = '" & texto_sql_m2(id_disp) & "' where  id_disp = '" & texto_sql_m2(id_disp) & "'")
                    Else
                        ' Without a dispatch id, every gps_reg row for the master account is
                        ' overwritten, and id_disp is set to the empty value.
                        dbs.Execute("update gps_reg set  cuenta_mst = '" & texto_sql_m2(num_cuenta_mst) & "',nom_cuenta = '" & texto_sql_m2(num_cuenta) & "',num_part = '" & texto_sql_m2(num_part) & "',particion = '" & texto_sql_m2(particion) & "', fecha = '" & fecha_mon & "',hora = '" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & texto_sql_m2(fecha_imp) & "',hora_d = '" & Format(Date.Parse(hora_imp), "HH:mm:ss") & "',latitud = '" & texto_sql_m2(latitud) & "',longitud = '" & texto_sql_m2(longitud) & "',tipo = '" & texto_sql_m2(tipo) & "',codigo = '" & texto_sql_m2(codigo) & "', descripcion = '" & texto_sql_m2(descripcion) & "', id_disp = '" & texto_sql_m2(id_disp) & "' where cuenta_mst = '" & texto_sql_m2(num_cuenta_mst) & "'")
                    End If
                End If

                rst_unidades.Close()
                ' A history entry is added on every GPS pass, whether the row above was inserted
                ' or updated.
                hist_dat_gps(New String() {num_cuenta_mst, num_part, num_cuenta, particion, hora_imp, fecha_imp, latitud, longitud, codigo, tipo, descripcion, prioridad, receptor, linea, id_disp, Nothing})

            End If

verifica_autotest:
            ' Each recorded event counts as a sign of life for the account and partition's
            ' autotest row.
            rst_at.Open("select * from autotest where cuenta_mst = '" & texto_sql_m2(num_cuenta_mst) & "' and num_part = '" & texto_sql_m2(num_part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If (Not rst_at.EOF) Then

                If IsDBNull(rst_at.Fields("sincronico").Value) = False Then
                    ' Only a non-null "False" in sincronico triggers the reset; synchronous rows
                    ' and null values are left untouched.
                    If (rst_at.Fields("sincronico").Value.ToString = "False") Then
                        ' temp1 is reset to '0', and hor_ini and fecha are set to the current
                        ' local time and date.
                        dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy") & "' where cuenta_mst = '" & texto_sql_m2(num_cuenta_mst) & "' and num_part = '" & texto_sql_m2(num_part) & "'")
                    End If
                End If
            End If

            ' Successful-path cleanup. rst_unidades was already closed inside the GPS block, and
            ' rst_estado is closed where it was opened.
            If rst_at Is Nothing = False Then
                If rst_at.State > 0 Then
                    rst_at.Close()
                End If
                rst_at = Nothing
            End If

            If rst_ok Is Nothing = False Then
                If rst_ok.State > 0 Then
                    rst_ok.Close()
                End If
                rst_ok = Nothing
            End If

            ' Leaves before End Try so the cleanup below runs only after a failure.
            Exit Sub

        Catch ex As Exception
            ' The failure point is unknown, so each recordset is closed only if it is still open
            ' (State > 0).
            Err.Clear()
            If rst_unidades IsNot Nothing AndAlso rst_unidades.State > 0 Then rst_unidades.Close()

            If rst_ok Is Nothing = False Then
                If rst_ok.State > 0 Then
                    rst_ok.Close()
                End If
                rst_ok = Nothing
            End If

            If rst_at Is Nothing = False Then
                If rst_at.State > 0 Then
                    rst_at.Close()
                End If
                rst_at = Nothing
            End If

            eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message)
            ' The log text carries the account, partition, code and description so the failed
            ' event can be identified.
            errors_log(ex.Message, "Servidor - Module2.2 - hist_dat_gps" & num_cuenta_mst & " - " & num_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
        End Try

    End Sub

    ''' <summary>
    ''' Appending "" turns Nothing into an empty string, and each single quote is doubled so the
    ''' value fits inside a quoted SQL literal: a'b becomes a''b.
    ''' </summary>
    Private Function texto_sql_m2(ByVal valor As Object) As String
        Return CStr(valor & "").Replace("'", "''")
    End Function

End Module
