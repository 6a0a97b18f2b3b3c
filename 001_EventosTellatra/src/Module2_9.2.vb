Partial Module Module2_9

    ''' <summary>
    ''' Handles one decoded alarm signal, passed as an array of 33 values read by position (0 to
    ''' 32). It tries to match the signal to a row in zonas. If the zone is inactive, it only writes
    ''' history. Otherwise it queues or logs the event, depending on whether the device is listed in
    ''' deshabilita_est, and starts a notification thread. When no zone matches, the same steps run
    ''' on the signal's own description, or the cane handler takes over. It then stores the GPS
    ''' position and resets the autotest timer.
    ''' </summary>
    Friend Sub alarm_CID(ByVal array_alarm_m9() As Object)

        ' These reads sit outside the Try, so an array with fewer than 33 elements throws to the
        ' caller before anything is logged here.
        Dim ncuenta_mst = array_alarm_m9(0)
        Dim nnum_part = array_alarm_m9(1)
        Dim ncodigo = array_alarm_m9(2)
        Dim nzona As Object = array_alarm_m9(3)
        Dim ntipo = array_alarm_m9(4)
        Dim nprioridad = array_alarm_m9(5)
        Dim ndescripcion = array_alarm_m9(6)
        Dim nnom_cuenta = array_alarm_m9(7)
        Dim nparticion = array_alarm_m9(8)
        Dim nimei = array_alarm_m9(9)
        Dim nid_baston = array_alarm_m9(10)
        Dim nclave = array_alarm_m9(11)
        Dim nfecha = array_alarm_m9(12)
        Dim nreceptor = array_alarm_m9(13)
        Dim nlinea = array_alarm_m9(14)
        Dim napertura = array_alarm_m9(15)
        Dim ntelefono = array_alarm_m9(16)
        Dim nfecha_d = array_alarm_m9(17)
        Dim nhora_d = array_alarm_m9(18)
        Dim nlongitud = array_alarm_m9(19)
        Dim nlatitud = array_alarm_m9(20)
        Dim nid_disp = array_alarm_m9(21)
        Dim ndid_bazar = array_alarm_m9(22)
        Dim nphoto_count = array_alarm_m9(23)
        Dim nset_hour24 = array_alarm_m9(24)
        Dim ncurrent_hour = array_alarm_m9(25)
        Dim ncurrent_minute = array_alarm_m9(26)
        Dim ncurrent_second = array_alarm_m9(27)
        Dim ncurrent_day = array_alarm_m9(28)
        Dim ncurrent_month = array_alarm_m9(29)
        Dim ncurrent_year = array_alarm_m9(30)
        Dim nrecording = array_alarm_m9(31)
        Dim nsd_lock = array_alarm_m9(32)

        Dim rs_zn = New ADODB.Recordset
        ' Slots 0 to 2 hold the camera URL, user and password from a matched zone row; they stay
        ' empty strings when no zone matches, and slot 3 is always Nothing.
        Dim url() As String = {"", "", "", Nothing}
        Dim rs_temp_tst = New ADODB.Recordset
        Dim ipv4_camera1 As String = ""

        Dim rs_gps As New ADODB.Recordset
        Try
            Dim temp1 As String = ""
            Dim zona_encontrada As Boolean = False
            Dim zona_inactiva As Boolean = False
            ' temp1 is a suffix added to descriptions; if mensaje_bosch fails it stays empty and
            ' processing goes on without it.
            Try
                temp1 = mensaje_bosch(ncuenta_mst, nnum_part, ndid_bazar, nphoto_count, nset_hour24, ncurrent_hour, ncurrent_minute, ncurrent_second, ncurrent_day, ncurrent_month, ncurrent_year, nrecording, nsd_lock)
            Catch ex As Exception
                Err.Clear()
            End Try

            ' A failure here leaves ipv4_camera1 empty, and that empty value is what reaches
            ' temp_dat_id_m9.
            Try
                ipv4_camera1 = verifica_camera_ip_m9(ncuenta_mst, nzona)
            Catch ex As Exception
                Err.Clear()
            End Try

            rs_zn = New ADODB.Recordset
            ' Every user value put into SQL goes through texto_sql_m9, which doubles single quotes
            ' so they cannot end the literal early.
            rs_zn.Open("select * from zonas where cuenta_mst = '" & texto_sql_m9(ncuenta_mst) & "' and num_part = '" & texto_sql_m9(nnum_part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' The zone match runs only when ntelefono is shorter than 3 characters, the event
            ' passes verify_evento and napertura is False; in every other case zona_encontrada
            ' stays False and the fallback block below handles the signal.
            If Len(ntelefono) < 3 Then
                If verifica_evento(ncodigo, ntipo) = True Then
                    If napertura = False Then 'Alarma
                        ' Rows are scanned in recordset order, and the first one for which
                        ' us_zn1_id accepts nzona wins; Exit While stops the scan there.
                        While Not rs_zn.EOF
                            If us_zn1_id(rs_zn.Fields("zona").Value.ToString, nzona) = True Then
                                zona_encontrada = True
                                ' An inactive zone is only written to history with a Deactivate
                                ' prefix. It is not queued and no notice is sent, and
                                ' zona_inactiva later skips GPS storage, though the autotest reset
                                ' still runs.
                                If rs_zn.Fields("inactiva").Value.ToString = "True" Then

                                    ' Any idioma value other than "English" gets the Spanish text.
                                    If idioma = "English" Then
                                        ' Converting Now to UTC and back to local time gives the
                                        ' local clock, so time and date are stamped here in
                                        ' HH:mm:ss and dd/MM/yyyy rather than taken from the
                                        ' signal.
                                        hist_dat_id({ncuenta_mst, nnum_part, ncodigo, ntipo, nprioridad, "Deactivate - " & rs_zn.Fields("descripcion").Value.ToString & temp1 & " - (" & nzona & ")", nnom_cuenta, nparticion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", nreceptor, nlinea, Nothing})
                                    Else
                                        hist_dat_id({ncuenta_mst, nnum_part, ncodigo, ntipo, nprioridad, "Desactivada - " & rs_zn.Fields("descripcion").Value.ToString & temp1 & " - (" & nzona & ")", nnom_cuenta, nparticion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", nreceptor, nlinea, Nothing})
                                    End If
                                    zona_inactiva = True
                                Else
                                    ' A deshabilita_est row whose numero equals the IMEI marks the
                                    ' device as disabled; with no such row the event is queued for
                                    ' operators with status "A", otherwise it only goes to
                                    ' history.
                                    Dim rs_zn_d = New ADODB.Recordset
                                    rs_zn_d.Open("select * from deshabilita_est where numero = '" & texto_sql_m9(nimei) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                    If rs_zn_d.EOF Then
                                        ' The description is the zone text, then temp1, then the
                                        ' zone in brackets; for example "Door", empty temp1 and
                                        ' zone 3 give "Door - (3)". The code field likewise
                                        ' becomes the code followed by " - (clave)".
                                        temp_dat_id_m9({ncuenta_mst, nnom_cuenta, nparticion, ntipo, nprioridad, ncodigo & " - (" & nclave & ")", rs_zn.Fields("descripcion").Value.ToString & temp1 & " - (" & nzona & ")", nnum_part, nimei, "A", nfecha, nreceptor, nlinea, ipv4_camera1, Nothing})
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id({ncuenta_mst, nnum_part, ncodigo, ntipo, nprioridad, rs_zn.Fields("descripcion").Value.ToString & temp1 & " - (" & nzona & ")", nnom_cuenta, nparticion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", nreceptor, nlinea, Nothing})
                                        Else
                                            hist_dat_id({ncuenta_mst, nnum_part, ncodigo, ntipo, nprioridad, rs_zn.Fields("descripcion").Value.ToString & temp1 & " - (" & nzona & ")", nnom_cuenta, nparticion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", nreceptor, nlinea, Nothing})
                                        End If
                                    End If
                                    rs_zn_d.Close()

                                    ' A DBNull or empty column leaves the matching url slot at its
                                    ' empty default.
                                    If Not IsDBNull(rs_zn.Fields("url_cam").Value) Then
                                        If rs_zn.Fields("url_cam").Value.ToString <> "" Then
                                            url(0) = rs_zn.Fields("url_cam").Value.ToString
                                        End If
                                    End If
                                    If Not IsDBNull(rs_zn.Fields("url_user").Value) Then
                                        If rs_zn.Fields("url_user").Value.ToString <> "" Then
                                            url(1) = rs_zn.Fields("url_user").Value.ToString
                                        End If
                                    End If
                                    If Not IsDBNull(rs_zn.Fields("url_pass").Value) Then
                                        If rs_zn.Fields("url_pass").Value.ToString <> "" Then
                                            url(2) = rs_zn.Fields("url_pass").Value.ToString
                                        End If
                                    End If

                                    ' Notices are sent for both queued and disabled-device events.
                                    ' thread_sms_whats is a shared field overwritten on each call,
                                    ' and this method does not wait for the thread to finish.
                                    Dim group_data_ins() As String = {ncuenta_mst, nnom_cuenta, nparticion, ntipo, nprioridad, ncodigo, rs_zn.Fields("descripcion").Value.ToString & temp1 & " - (" & nzona & ")", nnum_part, nzona, nlongitud, nlatitud, url(0), url(1), url(2), Nothing}
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(group_data_ins)
                                End If

                                Exit While
                            End If
                            rs_zn.MoveNext()
                        End While
                    End If
                End If
            End If

            ' This block runs when no zone row was matched for any reason: long phone, rejected
            ' event, napertura True, or no matching row.
            If Not zona_encontrada Then
                ' When a cane id is present, baston_gprs handles the event instead of the queue
                ' and notification steps below. The cane id then becomes the device id, so the GPS
                ' row is keyed by it.
                If nid_baston <> "" Then
                    baston_gprs(ncuenta_mst, nnom_cuenta, nnum_part, ncodigo, nzona, nid_baston, nimei, ntipo, nprioridad, ndescripcion, nparticion, nclave, nfecha, nreceptor, nlinea, napertura, nfecha_d, nhora_d, nlongitud, nlatitud)
                    If nid_disp = "" Then
                        nid_disp = nid_baston
                    End If
                Else
                    ' Same disabled-device check as in the matched branch, but using the
                    ' description carried by the signal.
                    Dim rs_zn_d = New ADODB.Recordset
                    rs_zn_d.Open("select * from deshabilita_est where numero = '" & texto_sql_m9(nimei) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_zn_d.EOF Then
                        temp_dat_id_m9({ncuenta_mst, nnom_cuenta, nparticion, ntipo, nprioridad, ncodigo & " - (" & nclave & ")", ndescripcion & temp1 & " - (" & nzona & ")", nnum_part, nimei, "A", nfecha, nreceptor, nlinea, ipv4_camera1, Nothing})
                    Else
                        If idioma = "English" Then
                            hist_dat_id({ncuenta_mst, nnum_part, ncodigo, ntipo, nprioridad, ndescripcion & temp1 & " - (" & nzona & ")", nnom_cuenta, nparticion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", nreceptor, nlinea, Nothing})
                        Else
                            hist_dat_id({ncuenta_mst, nnum_part, ncodigo, ntipo, nprioridad, ndescripcion & temp1 & " - (" & nzona & ")", nnom_cuenta, nparticion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", nreceptor, nlinea, Nothing})
                        End If
                    End If
                    rs_zn_d.Close()
                    ' The url slots are still empty because no zone row was read.
                    Dim group_data_ins() As String = {ncuenta_mst, nnom_cuenta, nparticion, ntipo, nprioridad, ncodigo, ndescripcion & temp1 & " - (" & nzona & ")", nnum_part, nzona, nlongitud, nlatitud, url(0), url(1), url(2), Nothing}
                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(group_data_ins)
                End If
            End If

            ' A position is stored only for zones that are not inactive and only when a longitude
            ' is present.
            If Not zona_inactiva Then
                If nlongitud <> "" Then

                    ' The device id is the lookup key when set; otherwise the account is used, so
                    ' all devices without an id on one account share a single gps_reg row.
                    If nid_disp <> "" Then
                        rs_gps.Open("select id_disp from gps_reg where id_disp = '" & texto_sql_m9(nid_disp) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Else
                        rs_gps.Open("select cuenta_mst from gps_reg where cuenta_mst = '" & texto_sql_m9(ncuenta_mst) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    End If

                    ' Insert when no row exists; otherwise update the row with the same key.
                    ' fecha_mon and hora_mon supply the reception date and time, and a value of
                    ' nhora_d or hora_mon that Date.Parse rejects throws into the outer Catch,
                    ' which skips the history and autotest steps.
                    If rs_gps.EOF Then
                        dbs.Execute("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) values ('" & fecha_mon & "','" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "','" & texto_sql_m9(nfecha_d) & "','" & Format(Date.Parse(nhora_d), "HH:mm:ss") & "','" & texto_sql_m9(nnom_cuenta) & "','" & texto_sql_m9(nparticion) & "','" & texto_sql_m9(ntipo) & "','" & texto_sql_m9(ncodigo) & "','" & texto_sql_m9(ndescripcion) & "','" & texto_sql_m9(nnum_part) & "','" & texto_sql_m9(ncuenta_mst) & "','" & texto_sql_m9(nprioridad) & "','" & texto_sql_m9(nlatitud) & "','" & texto_sql_m9(nlongitud) & "','" & texto_sql_m9(nreceptor) & "','" & texto_sql_m9(nlinea) & "','" & texto_sql_m9(nid_disp) & "')")
                    ElseIf nid_disp <> "" Then
                        dbs.Execute("update gps_reg set cuenta_mst = '" & texto_sql_m9(ncuenta_mst) & "',nom_cuenta = '" & texto_sql_m9(nnom_cuenta) & "',num_part = '" & texto_sql_m9(nnum_part) & "',particion = '" & texto_sql_m9(nparticion) & "', fecha = '" & fecha_mon & "',hora = '" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & texto_sql_m9(nfecha_d) & "',hora_d = '" & Format(Date.Parse(nhora_d), "HH:mm:ss") & "',latitud = '" & texto_sql_m9(nlatitud) & "',longitud = '" & texto_sql_m9(nlongitud) & "',tipo = '" & texto_sql_m9(ntipo) & "',codigo = '" & texto_sql_m9(ncodigo) & "', descripcion = '" & texto_sql_m9(ndescripcion) & "', id_disp = '" & texto_sql_m9(nid_disp) & "' where  id_disp = '" & texto_sql_m9(nid_disp) & "'")
                    Else
                        dbs.Execute("update gps_reg set  cuenta_mst = '" & texto_sql_m9(ncuenta_mst) & "',nom_cuenta = '" & texto_sql_m9(nnom_cuenta) & "',num_part = '" & texto_sql_m9(nnum_part) & "',particion = '" & texto_sql_m9(nparticion) & "', fecha = '" & fecha_mon & "',hora = '" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & texto_sql_m9(nfecha_d) & "',hora_d = '" & Format(Date.Parse(nhora_d), "HH:mm:ss") & "',latitud = '" & texto_sql_m9(nlatitud) & "',longitud = '" & texto_sql_m9(nlongitud) & "',tipo = '" & texto_sql_m9(ntipo) & "',codigo = '" & texto_sql_m9(ncodigo) & "', descripcion = '" & texto_sql_m9(ndescripcion) & "', id_disp = '" & texto_sql_m9(nid_disp) & "' where cuenta_mst = '" & texto_sql_m9(ncuenta_mst) & "'")
                    End If

                    rs_gps.Close()
                    ' A position history entry is added for every stored position, whether it was
                    ' inserted or updated.
                    hist_dat_gps({ncuenta_mst, nnum_part, nnom_cuenta, nparticion, nhora_d, nfecha_d, nlatitud, nlongitud, ncodigo, ntipo, ndescripcion, nprioridad, nreceptor, nlinea, nid_disp, Nothing})
                End If
            End If

            ' For a non-synchronous autotest entry (sincronico "False"), any signal from the
            ' account and partition sets temp1 to 0 and sets the start time and date to now.
            ' Synchronous entries and those with a null sincronico are left as they are.
            rs_temp_tst.Open("select * from autotest where cuenta_mst = '" & texto_sql_m9(ncuenta_mst) & "' and num_part = '" & texto_sql_m9(nnum_part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_temp_tst.EOF = False Then
                If IsDBNull(rs_temp_tst.Fields("sincronico").Value) = False Then
                    If rs_temp_tst.Fields("sincronico").Value.ToString = "False" Then
                        dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & texto_sql_m9(ncuenta_mst) & "' and num_part = '" & texto_sql_m9(nnum_part) & "'")
                    End If
                End If
            End If
            ' Close only recordsets that are open (State above 0), so a recordset that was never
            ' opened does not throw on Close.
            If Not IsNothing(rs_temp_tst) Then
                If rs_temp_tst.State > 0 Then
                    rs_temp_tst.Close()
                End If
                rs_temp_tst = Nothing
            End If
            If Not IsNothing(rs_zn) Then
                If rs_zn.State > 0 Then
                    rs_zn.Close()
                End If
                rs_zn = Nothing
            End If
        Catch ex As Exception
            ' Any error is swallowed. The main recordsets are closed, and the message is written
            ' to the Windows event log and to errors_log along with the account, partition, code
            ' and description, so the caller never sees the exception.
            Err.Clear()
            If rs_gps IsNot Nothing AndAlso rs_gps.State > 0 Then rs_gps.Close()
            If Not IsNothing(rs_zn) Then
                If rs_zn.State > 0 Then
                    rs_zn.Close()
                End If
                rs_zn = Nothing
            End If
            If Not IsNothing(rs_temp_tst) Then
                If rs_temp_tst.State > 0 Then
                    rs_temp_tst.Close()
                End If
                rs_temp_tst = Nothing
            End If
            eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message)
            errors_log(ex.Message, "Servidor - Module2.9 - hist_dat_gps" & ncuenta_mst & " - " & nnom_cuenta & " num_part: " & nnum_part & " codigo: " & ncodigo & " particion:" & nparticion & " descrip: " & ndescripcion)
        End Try
    End Sub

    ''' <summary>
    ''' Turns Nothing or DBNull into an empty string; any other value is converted with CStr and has
    ''' each quote doubled, so O'Brien becomes O''Brien.
    ''' </summary>
    Private Function texto_sql_m9(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then
            Return ""
        End If
        Return CStr(valor).Replace("'", "''")
    End Function
End Module
