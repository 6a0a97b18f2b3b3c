Partial Module Module2_1

    ''' <summary>
    ''' Runs one alarm event through three stages: a zone lookup, a GPS position update and a
    ''' self-test timer reset. The zone stage can end in one of three ways. An inactive matching
    ''' zone writes history and jumps straight to the self-test step, skipping GPS. An active
    ''' matching zone queues or logs the event, starts notifications and jumps to GPS. No match, or
    ''' a failed gate, falls through to the remote-action or default handling. Errors inside the Try
    ''' are logged and swallowed, so the caller always sees a normal return.
    ''' </summary>
    Friend Sub alarm_CID(ByVal array_alarm_m1 As Object())
        ' The 33 slots are read by fixed position, so callers must keep this order. These reads
        ' sit outside the Try, so an array shorter than 33 elements throws straight to the caller.
        Dim cuenta_mst As Object = array_alarm_m1(0)
        Dim num_part As Object = array_alarm_m1(1)
        Dim codigo As Object = array_alarm_m1(2)
        Dim zona As Object = array_alarm_m1(3)
        Dim tipo As Object = array_alarm_m1(4)
        Dim prioridad As Object = array_alarm_m1(5)
        Dim descripcion As Object = array_alarm_m1(6)
        Dim nom_cuenta As Object = array_alarm_m1(7)
        Dim particion As Object = array_alarm_m1(8)
        Dim id_evento As Object = array_alarm_m1(9)
        Dim accion_remota As Object = array_alarm_m1(10)
        Dim IP_o_fono As Object = array_alarm_m1(11)
        Dim id_eve_id As Object = array_alarm_m1(12)
        Dim receptor As Object = array_alarm_m1(13)
        Dim linea As Object = array_alarm_m1(14)
        Dim autoreporte As Object = array_alarm_m1(15)
        Dim id_dispcrea_gps As Object = array_alarm_m1(16)
        Dim fecha_gps As Object = array_alarm_m1(17)
        Dim hora_gps As Object = array_alarm_m1(18)
        Dim lon_gps As Object = array_alarm_m1(19)
        Dim lat_gps As Object = array_alarm_m1(20)
        Dim id_disp_gps As Object = array_alarm_m1(21)
        Dim loc_desp As Object = array_alarm_m1(22)
        Dim fec_ultes As Object = array_alarm_m1(23)
        Dim hor_ultes As Object = array_alarm_m1(24)
        Dim gps_reporta As Object = array_alarm_m1(25)
        Dim disp_ultevento As Object = array_alarm_m1(26)
        Dim tomada_caso As Object = array_alarm_m1(27)
        Dim central_bosch As Object = array_alarm_m1(28)
        Dim nomb_contacto As Object = array_alarm_m1(29)
        Dim hora_crea_gps As Object = array_alarm_m1(30)
        Dim id_crea_gps As Object = array_alarm_m1(31)
        Dim dato_crea_gps As Object = array_alarm_m1(32)
        Dim rs_zn As New ADODB.Recordset
        Dim rs_inac As ADODB.Recordset
        ' Declared with bounds 0 to 3, but only slots 0 to 2 are used. They stay empty strings
        ' unless the matched zone row supplies camera URL, user and password.
        Dim array_url(3) As String
        array_url(0) = ""
        array_url(1) = ""
        array_url(2) = ""
        Dim rs_auto As New ADODB.Recordset
        ' Stays empty if the camera lookup below throws, so the queued event then carries no
        ' camera address.
        Dim camera_ip_en_eve As String = ""

        Try

            '' revisa si existe camara ip en la leyenda del evento 
            Dim leyenda_bos As String = ""
            ' A failing legend lookup leaves leyenda_bos empty, so descriptions are built without
            ' it and processing continues.
            Try
                leyenda_bos = mensaje_bosch(cuenta_mst, num_part, loc_desp, fec_ultes, hor_ultes, gps_reporta, disp_ultevento, tomada_caso, central_bosch, nomb_contacto, hora_crea_gps, id_crea_gps, dato_crea_gps)
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                camera_ip_en_eve = verifica_camera_ip_m1(cuenta_mst, zona)
            Catch ex As Exception
                Err.Clear()
            End Try
            rs_zn = New ADODB.Recordset
            ' The query loads every zone row for this account and partition.
            rs_zn.Open("select * from zonas where cuenta_mst = '" & txt_sql(cuenta_mst) & "' and num_part = '" & txt_sql(num_part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' The zone check runs only when all three conditions hold. The first needs
            ' id_dispcrea_gps shorter than three characters, so "" or "12" passes but "123" skips
            ' the loop. The second needs verifica_evento to accept the code and type, and the
            ' third needs the event not to be a self-report. Otherwise control goes directly to
            ' the remote-action check below.
            If Len(id_dispcrea_gps) < 3 AndAlso verifica_evento(codigo, tipo) = True AndAlso autoreporte = False Then
                Do While Not rs_zn.EOF

                    ' CInt on the row's zona throws for non-numeric text. That lands in the outer
                    ' Catch, which skips both the GPS and the self-test steps for this event.
                    If us_zn1_id(CInt(rs_zn("zona").Value.ToString), zona) = True Then

                        ' The inactiva field is compared through its string form, so only a value
                        ' that prints as "True" marks the zone inactive.
                        If rs_zn("inactiva").Value.ToString = "True" Then

                            If idioma = "English" Then
                                hist_dat_id(New String() {cuenta_mst, num_part, codigo, tipo, prioridad, "Deactivate - " & rs_zn("descripcion").Value.ToString & leyenda_bos & " - (" & zona & ")", nom_cuenta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})
                            Else
                                hist_dat_id(New String() {cuenta_mst, num_part, codigo, tipo, prioridad, "Desactivada - " & rs_zn("descripcion").Value.ToString & leyenda_bos & " - (" & zona & ")", nom_cuenta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})
                            End If
                            ' An inactive zone is logged as auto-dispatched and sent no
                            ' notification, and its GPS data is ignored.
                            GoTo revisa_autotest

                        Else
                            rs_inac = New ADODB.Recordset
                            ' A row in deshabilita_est matching this event number means the event
                            ' is not queued for an operator. It is written straight to history as
                            ' auto-dispatched instead.
                            rs_inac.Open("select * from deshabilita_est where numero = '" & txt_sql(id_evento) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rs_inac.EOF Then
                                Try
                                    ' Queued with status "A" and the camera address found earlier.
                                    temp_dat_id_m1(New String() {cuenta_mst, nom_cuenta, particion, tipo, prioridad, codigo & " - (" & IP_o_fono & ")", rs_zn("descripcion").Value.ToString & leyenda_bos & " - (" & zona & ")", num_part, id_evento, "A", id_eve_id, receptor, linea, camera_ip_en_eve, Nothing})
                                Catch ex As Exception
                                    Err.Clear()
                                    ' A queueing failure is only written to the event log, and the
                                    ' notifications below still run.
                                    eventlog_control.WriteEntry("error :Module2.1 - Temp_dat Alarm CID 1" & ex.Message)
                                End Try
                            Else
                                If idioma = "English" Then
                                    hist_dat_id(New String() {cuenta_mst, num_part, codigo, tipo, prioridad, rs_zn("descripcion").Value.ToString & leyenda_bos & " - (" & zona & ")", nom_cuenta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})
                                Else
                                    hist_dat_id(New String() {cuenta_mst, num_part, codigo, tipo, prioridad, rs_zn("descripcion").Value.ToString & leyenda_bos & " - (" & zona & ")", nom_cuenta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})
                                End If

                            End If
                            rs_inac.Close()


                            ' Each URL field is copied only when it is neither NULL nor empty, so
                            ' a missing value keeps the empty default.
                            If Not IsDBNull(rs_zn("url_cam").Value) Then
                                If Not rs_zn("url_cam").Value.ToString = "" Then
                                    array_url(0) = rs_zn("url_cam").Value.ToString
                                End If
                            End If
                            If Not IsDBNull(rs_zn("url_user").Value) Then
                                If Not rs_zn("url_user").Value.ToString = "" Then
                                    array_url(1) = rs_zn("url_user").Value.ToString
                                End If
                            End If
                            If Not IsDBNull(rs_zn("url_pass").Value) Then
                                If Not rs_zn("url_pass").Value.ToString = "" Then
                                    array_url(2) = rs_zn("url_pass").Value.ToString
                                End If
                            End If
                            ' Bounds 0 to 14 give 15 slots, and slot 14 is left Nothing. The index
                            ' order is what verifica_group_sms_mail_notify reads, so the two must
                            ' change together.
                            Dim array_whats_sms(14) As String
                            array_whats_sms(0) = cuenta_mst
                            array_whats_sms(1) = nom_cuenta
                            array_whats_sms(2) = particion
                            array_whats_sms(3) = tipo
                            array_whats_sms(4) = prioridad
                            array_whats_sms(5) = codigo
                            ' This description includes the Bosch legend, as the fallback path's does.
                            array_whats_sms(6) = rs_zn("descripcion").Value.ToString & leyenda_bos & " - (" & zona & ")"
                            array_whats_sms(7) = num_part
                            array_whats_sms(8) = zona
                            array_whats_sms(9) = lon_gps
                            array_whats_sms(10) = lat_gps
                            array_whats_sms(11) = array_url(0)
                            array_whats_sms(12) = array_url(1)
                            array_whats_sms(13) = array_url(2)
                            ' thread_sms_whats is a shared field that each call overwrites. The
                            ' notification runs in parallel, and this method never waits for it.
                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(array_whats_sms)
                            ' Leaving the loop here skips the remote-action and default block, so
                            ' a matched event is never queued a second time.
                            GoTo revisa_gps

                        End If
                    End If
                    ' Control advances only past non-matching rows, because every matching row
                    ' leaves the loop through a GoTo.
                    rs_zn.MoveNext()
                Loop
            End If

            If accion_remota <> "" Then
                ' When a remote action is present, baston_gprs takes the whole event, and nothing
                ' is queued or notified here.
                baston_gprs(cuenta_mst, nom_cuenta, num_part, codigo, zona, accion_remota, id_evento, tipo, prioridad, descripcion, particion, IP_o_fono, id_eve_id, receptor, linea, autoreporte, fecha_gps, hora_gps, lon_gps, lat_gps)
                If id_disp_gps = "" Then
                    ' Without an explicit device id, the remote action value becomes the key for
                    ' the GPS record below.
                    id_disp_gps = accion_remota
                End If
            Else

                rs_inac = New ADODB.Recordset
                ' Uses the same disable check as the zone path, but builds the text from the
                ' event's own descripcion, since no zone row matched.
                rs_inac.Open("select * from deshabilita_est where numero = '" & txt_sql(id_evento) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_inac.EOF Then
                    Try
                        temp_dat_id_m1(New String() {cuenta_mst, nom_cuenta, particion, tipo, prioridad, codigo & " - (" & IP_o_fono & ")", descripcion & leyenda_bos & " - (" & zona & ")", num_part, id_evento, "A", id_eve_id, receptor, linea, camera_ip_en_eve, Nothing})
                    Catch ex As Exception
                        Err.Clear()
                        eventlog_control.WriteEntry("error :Module2.1 - Temp_dat Alarm CID 2" & ex.Message)
                    End Try
                Else

                    '' Cierra Inactiva cuando el evento llega. 
                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta_mst, num_part, codigo, tipo, prioridad, descripcion & leyenda_bos & " - (" & zona & ")", nom_cuenta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_mst, num_part, codigo, tipo, prioridad, descripcion & leyenda_bos & " - (" & zona & ")", nom_cuenta, particion, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})
                    End If

                End If
                rs_inac.Close()

                ' On this path array_url is never filled, so the camera URL, user and password
                ' slots are always empty strings.
                Dim array_whats_sms(14) As String
                array_whats_sms(0) = cuenta_mst
                array_whats_sms(1) = nom_cuenta
                array_whats_sms(2) = particion
                array_whats_sms(3) = tipo
                array_whats_sms(4) = prioridad
                array_whats_sms(5) = codigo
                array_whats_sms(6) = descripcion & leyenda_bos & " - (" & zona & ")"
                array_whats_sms(7) = num_part
                array_whats_sms(8) = zona
                array_whats_sms(9) = lon_gps
                array_whats_sms(10) = lat_gps
                array_whats_sms(11) = array_url(0)
                array_whats_sms(12) = array_url(1)
                array_whats_sms(13) = array_url(2)
                thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                thread_sms_whats.Start(array_whats_sms)
            End If
' Reached by falling through from the remote-action or default block, or by the jump from an
' active matching zone.
revisa_gps:
            ' GPS work happens only when a longitude was received.
            If lon_gps <> "" Then
                Dim rs_est As New ADODB.Recordset
                Try
                    ' The lookup key picks which row gets updated. It uses the device id when there is
                    ' one, otherwise the account, so each keeps a single current gps_reg row.
                    If id_disp_gps <> "" Then
                        rs_est.Open("select id_disp from gps_reg where id_disp = '" & txt_sql(id_disp_gps) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Else
                        rs_est.Open("select cuenta_mst from gps_reg where cuenta_mst = '" & txt_sql(cuenta_mst) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    End If

                    ' No existing row means a new one is inserted, and otherwise the keyed row is
                    ' overwritten. fecha_mon and hora_mon come from module state. Both time values are
                    ' parsed and re-formatted, so "7:05:09 PM" is stored as "19:05:09". An unparseable
                    ' time throws into the outer Catch and skips the self-test reset.
                    If rs_est.EOF Then
                        dbs.Execute("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) values ('" & txt_sql(fecha_mon) & "','" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "','" & txt_sql(fecha_gps) & "','" & Format(DateTime.Parse(hora_gps), "HH:mm:ss") & "','" & txt_sql(nom_cuenta) & "','" & txt_sql(particion) & "','" & txt_sql(tipo) & "','" & txt_sql(codigo) & "','" & txt_sql(descripcion) & "','" & txt_sql(num_part) & "','" & txt_sql(cuenta_mst) & "','" & txt_sql(prioridad) & "','" & txt_sql(lat_gps) & "','" & txt_sql(lon_gps) & "','" & txt_sql(receptor) & "','" & txt_sql(linea) & "','" & txt_sql(id_disp_gps) & "')")
                    Else
                        If id_disp_gps <> "" Then
                            dbs.Execute("update gps_reg set cuenta_mst = '" & txt_sql(cuenta_mst) & "',nom_cuenta = '" & txt_sql(nom_cuenta) & "',num_part = '" & txt_sql(num_part) & "',particion = '" & txt_sql(particion) & "', fecha = '" & txt_sql(fecha_mon) & "',hora = '" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & txt_sql(fecha_gps) & "',hora_d = '" & Format(DateTime.Parse(hora_gps), "HH:mm:ss") & "',latitud = '" & txt_sql(lat_gps) & "',longitud = '" & txt_sql(lon_gps) & "',tipo = '" & txt_sql(tipo) & "',codigo = '" & txt_sql(codigo) & "', descripcion = '" & txt_sql(descripcion) & "', id_disp = '" & txt_sql(id_disp_gps) & "' where  id_disp = '" & txt_sql(id_disp_gps) & "'")
                        Else
                            dbs.Execute("update gps_reg set  cuenta_mst = '" & txt_sql(cuenta_mst) & "',nom_cuenta = '" & txt_sql(nom_cuenta) & "',num_part = '" & txt_sql(num_part) & "',particion = '" & txt_sql(particion) & "', fecha = '" & txt_sql(fecha_mon) & "',hora = '" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & txt_sql(fecha_gps) & "',hora_d = '" & Format(DateTime.Parse(hora_gps), "HH:mm:ss") & "',latitud = '" & txt_sql(lat_gps) & "',longitud = '" & txt_sql(lon_gps) & "',tipo = '" & txt_sql(tipo) & "',codigo = '" & txt_sql(codigo) & "', descripcion = '" & txt_sql(descripcion) & "', id_disp = '" & txt_sql(id_disp_gps) & "' where cuenta_mst = '" & txt_sql(cuenta_mst) & "'")
                        End If

                    End If
                Finally
                    If rs_est.State > 0 Then
                        rs_est.Close()
                    End If
                End Try
                ' A GPS history entry is appended on every position report, whether the row above
                ' was inserted or updated.
                hist_dat_gps(New String() {cuenta_mst, num_part, nom_cuenta, particion, hora_gps, fecha_gps, lat_gps, lon_gps, codigo, tipo, descripcion, prioridad, receptor, linea, id_disp_gps, Nothing})
            End If

' Also reached directly from an inactive zone, so every event that gets this far resets the
' self-test timer.
revisa_autotest:
            rs_auto.Open("select * from autotest where cuenta_mst = '" & txt_sql(cuenta_mst) & "' and num_part = '" & txt_sql(num_part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs_auto.EOF Then
                If Not IsDBNull(rs_auto("sincronico").Value) Then
                    ' Only a row whose sincronico reads "False" is reset. A NULL value or any
                    ' other value leaves the timer untouched.
                    If rs_auto("sincronico").Value.ToString = "False" Then
                        ' Setting temp1 to "0" and stamping the current local time and date
                        ' restarts the account's self-test countdown from this event.
                        dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy") & "' where cuenta_mst = '" & txt_sql(cuenta_mst) & "' and num_part = '" & txt_sql(num_part) & "'")
                    End If
                End If
            End If
            If rs_auto IsNot Nothing Then
                ' State greater than zero means the recordset is open. Closing it first and then
                ' releasing the reference keeps this cleanup from throwing on an unopened
                ' recordset.
                If rs_auto.State > 0 Then
                    rs_auto.Close()
                End If
                rs_auto = Nothing
            End If
            If rs_zn IsNot Nothing Then
                If rs_zn.State > 0 Then
                    rs_zn.Close()
                End If
                rs_zn = Nothing
            End If

        Catch ex As Exception
            ' The error path closes the same two recordsets as the normal path. It then records
            ' the message in both the event log and errors_log, with the account, partition and
            ' code for context.
            Err.Clear()
            If rs_zn IsNot Nothing Then
                If rs_zn.State > 0 Then
                    rs_zn.Close()
                End If
                rs_zn = Nothing
            End If
            If rs_auto IsNot Nothing Then
                If rs_auto.State > 0 Then
                    rs_auto.Close()
                End If
                rs_auto = Nothing
            End If
            eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message)
            errors_log(ex.Message, "Servidor - Module2.1 - hist_dat_gps" & cuenta_mst & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
        End Try


    End Sub

    ''' <summary>
    ''' Prepares a value for the quoted SQL literals above. Nothing or DBNull becomes an empty
    ''' string, and every apostrophe is doubled, so "O'Brien" becomes "O''Brien".
    ''' </summary>
    Private Function txt_sql(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then
            Return ""
        End If
        Return Replace(CStr(valor), "'", "''")
    End Function


End Module
