' Handles one incoming alarm event, given as a fixed-position array. Each event takes one of two
' paths. If its zone is found and enabled, it is queued or sent to history and a notification
' thread is started. If no zone matches, the event's own description is used, or a baston_gprs
' handler is called instead. The event is then written to the gps_reg table and GPS history, and
' the account's autotest timer is restarted. texto_sql_m8 doubles single quotes in the values
' placed inside SQL string literals.
Partial Module Module2_8
    ''' <summary>
    ''' The array must hold at least 33 elements (indices 0 to 32). These reads sit outside the Try,
    ''' so a shorter array throws to the caller instead of being logged here.
    ''' </summary>
    Friend Sub alarm_CID(ByVal array_alarm_m8 As Object())
        Dim cuenta_mst_new As Object = array_alarm_m8(0)
        Dim num_part_new As Object = array_alarm_m8(1)
        Dim codigo_new As Object = array_alarm_m8(2)
        Dim zona_new As Object = array_alarm_m8(3)
        Dim tipo_new As Object = array_alarm_m8(4)
        Dim prioridad_new As Object = array_alarm_m8(5)
        Dim desc_new As Object = array_alarm_m8(6)
        Dim nom_cuenta_new As Object = array_alarm_m8(7)
        Dim particion_new As Object = array_alarm_m8(8)
        Dim numero_new As Object = array_alarm_m8(9)
        Dim id_baston_new As Object = array_alarm_m8(10)
        Dim usuario_new As Object = array_alarm_m8(11)
        Dim referencia_new As Object = array_alarm_m8(12)
        Dim receptor_new As Object = array_alarm_m8(13)
        Dim linea_new As Object = array_alarm_m8(14)
        Dim camera_new As Object = array_alarm_m8(15)
        Dim desactivada_new As Object = array_alarm_m8(16)
        Dim fecha_new As Object = array_alarm_m8(17)
        ' hora_new and the shared hora_mon are later run through Date.Parse. A value that cannot
        ' be parsed makes the GPS insert or update throw, which jumps to the Catch and skips the
        ' autotest reset.
        Dim hora_new As Object = array_alarm_m8(18)
        Dim longitud_new As Object = array_alarm_m8(19)
        Dim latitud_new As Object = array_alarm_m8(20)
        Dim id_disp_new As Object = array_alarm_m8(21)
        Dim bosch1_new As Object = array_alarm_m8(22)
        Dim bosch2_new As Object = array_alarm_m8(23)
        Dim bosch3_new As Object = array_alarm_m8(24)
        Dim bosch4_new As Object = array_alarm_m8(25)
        Dim bosch5_new As Object = array_alarm_m8(26)
        Dim bosch6_new As Object = array_alarm_m8(27)
        Dim bosch7_new As Object = array_alarm_m8(28)
        Dim bosch8_new As Object = array_alarm_m8(29)
        Dim bosch9_new As Object = array_alarm_m8(30)
        Dim bosch10_new As Object = array_alarm_m8(31)
        Dim bosch11_new As Object = array_alarm_m8(32)

        Dim rs_zona As New ADODB.Recordset
        ' The array is declared with upper bound 3. Slots 0 to 2 carry the zone's url_cam,
        ' url_user and url_pass into the notification payload. They default to empty strings, so a
        ' zone without camera data, or the no-zone path, still sends defined values.
        Dim vals_aux(3) As String
        vals_aux(0) = ""
        vals_aux(1) = ""
        vals_aux(2) = ""

        Dim rs_cam As New ADODB.Recordset
        Dim mc1 As String = ""

        ' Declared outside the Try so the Catch block can close it if the GPS query fails partway.
        Dim rs_gps_m8 As New ADODB.Recordset
        Try
            Dim tip_msg As String = ""
            Dim zona_atendida As Boolean = False
            Dim zona_inactiva As Boolean = False
            Try
                ' A failure here is swallowed and tip_msg stays empty, so descriptions built below
                ' simply lack the suffix.
                tip_msg = mensaje_bosch(cuenta_mst_new, num_part_new, bosch1_new, bosch2_new, bosch3_new, bosch4_new, bosch5_new, bosch6_new, bosch7_new, bosch8_new, bosch9_new, bosch10_new, bosch11_new)
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                ' On failure mc1 stays empty and is still passed as the camera field of the temp
                ' record.
                mc1 = verifica_camera_ip_m8(cuenta_mst_new, zona_new)
            Catch ex As Exception
                Err.Clear()
            End Try

            rs_zona = New ADODB.Recordset
            ' Loads every zone of the account and partition. The matching zone is then picked in
            ' the loop by us_zn1_id, not by the query.
            rs_zona.Open("select * from zonas where cuenta_mst = '" & texto_sql_m8(cuenta_mst_new) & "' and num_part = '" & texto_sql_m8(num_part_new) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' Len of Nothing is 0, so a missing value passes. Any value of 3 or more characters
            ' skips zone handling, and the event falls through to the no-zone path below.
            If Len(desactivada_new) < 3 Then
                If verifica_evento(codigo_new, tipo_new) Then
                    ' This is a late-bound comparison on an Object. When it is not False, the zone
                    ' loop is skipped and the event is handled by the fallback path.
                    If camera_new = False Then
                        While Not rs_zona.EOF()

                            ' Both branches below end with Exit While, so at most one zone, the
                            ' first that matches, is handled per event.
                            If us_zn1_id(rs_zona.Fields("zona").Value.ToString, zona_new) Then

                                ' An inactive zone is only written to history. It gets no temp
                                ' queue entry and no notification, and zona_inactiva also
                                ' suppresses the fallback path and the GPS update.
                                If rs_zona.Fields("inactiva").Value.ToString = "True" Then

                                    If idioma = "English" Then

                                        ' Now.ToUniversalTime.ToLocalTime converts back to local
                                        ' time, so these stamps are the server's local time and
                                        ' date.
                                        hist_dat_id_m8(New String() {cuenta_mst_new, num_part_new, codigo_new, tipo_new, prioridad_new, "Deactivate - " & rs_zona.Fields("descripcion").Value.ToString & tip_msg & " - (" & zona_new & ")", nom_cuenta_new, particion_new, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor_new, linea_new, Nothing})

                                    Else

                                        hist_dat_id_m8(New String() {cuenta_mst_new, num_part_new, codigo_new, tipo_new, prioridad_new, "Desactivada - " & rs_zona.Fields("descripcion").Value.ToString & tip_msg & " - (" & zona_new & ")", nom_cuenta_new, particion_new, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_new, linea_new, Nothing})

                                    End If

                                    zona_inactiva = True
                                    Exit While

                                Else
                                    Dim rs_dezn As New ADODB.Recordset
                                    ' A row in deshabilita_est for this numero sends the event
                                    ' straight to history with the automatic-dispatch text. No row
                                    ' queues it with status "A" through temp_dat_id_m8. The
                                    ' notification below is started in both cases.
                                    rs_dezn.Open("select * from deshabilita_est where numero = '" & texto_sql_m8(numero_new) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                    If rs_dezn.EOF Then
                                        temp_dat_id_m8(New String() {cuenta_mst_new, nom_cuenta_new, particion_new, tipo_new, prioridad_new, codigo_new & " - (" & usuario_new & ")", rs_zona.Fields("descripcion").Value.ToString & tip_msg & " - (" & zona_new & ")", num_part_new, numero_new, "A", referencia_new, receptor_new, linea_new, mc1, Nothing})
                                    Else
                                        If idioma = "English" Then

                                            hist_dat_id_m8(New String() {cuenta_mst_new, num_part_new, codigo_new, tipo_new, prioridad_new, rs_zona.Fields("descripcion").Value.ToString & tip_msg & " - (" & zona_new & ")", nom_cuenta_new, particion_new, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor_new, linea_new, Nothing})

                                        Else
                                            hist_dat_id_m8(New String() {cuenta_mst_new, num_part_new, codigo_new, tipo_new, prioridad_new, rs_zona.Fields("descripcion").Value.ToString & tip_msg & " - (" & zona_new & ")", nom_cuenta_new, particion_new, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_new, linea_new, Nothing})

                                        End If

                                    End If

                                    rs_dezn.Close()

                                    ' Credentials are copied only when the column is neither
                                    ' DBNull nor empty, otherwise the "" defaults remain.
                                    If Not IsDBNull(rs_zona.Fields("url_cam").Value) Then
                                        If rs_zona.Fields("url_cam").Value.ToString() <> "" Then
                                            vals_aux(0) = rs_zona.Fields("url_cam").Value.ToString()
                                        End If
                                    End If

                                    If Not IsDBNull(rs_zona.Fields("url_user").Value) Then
                                        If rs_zona.Fields("url_user").Value.ToString() <> "" Then
                                            vals_aux(1) = rs_zona.Fields("url_user").Value.ToString()
                                        End If
                                    End If

                                    If Not IsDBNull(rs_zona.Fields("url_pass").Value) Then
                                        If rs_zona.Fields("url_pass").Value.ToString() <> "" Then
                                            vals_aux(2) = rs_zona.Fields("url_pass").Value.ToString()
                                        End If
                                    End If

                                    ' Upper bound 14 gives 15 slots. Only 0 to 13 are filled, so
                                    ' slot 14 reaches the notification routine as Nothing.
                                    Dim data_m8(14) As String
                                    data_m8(0) = cuenta_mst_new
                                    data_m8(1) = nom_cuenta_new
                                    data_m8(2) = particion_new
                                    data_m8(3) = tipo_new
                                    data_m8(4) = prioridad_new
                                    data_m8(5) = codigo_new
                                    data_m8(6) = rs_zona.Fields("descripcion").Value.ToString & tip_msg & " - (" & zona_new & ")"
                                    data_m8(7) = num_part_new
                                    data_m8(8) = zona_new
                                    data_m8(9) = longitud_new
                                    data_m8(10) = latitud_new
                                    data_m8(11) = vals_aux(0)
                                    data_m8(12) = vals_aux(1)
                                    data_m8(13) = vals_aux(2)

                                    ' thread_sms_whats is shared module state that each event
                                    ' overwrites. The thread receives data_m8 as its start
                                    ' parameter and runs independently of this method.
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(data_m8)
                                    zona_atendida = True
                                    Exit While
                                End If
                            End If
                            rs_zona.MoveNext()
                        End While
                    End If
                End If
            End If

            ' Reached when no zone matched, when the zone list was empty, or when the checks above
            ' skipped the loop (desactivada length, verifica_evento, camera flag).
            If Not zona_atendida AndAlso Not zona_inactiva Then
                ' With a non-empty id_baston_new, all dispatch is left to baston_gprs, and this
                ' method writes no temp or history record itself.
                If id_baston_new <> "" Then
                    baston_gprs(cuenta_mst_new, nom_cuenta_new, num_part_new, codigo_new, zona_new, id_baston_new, numero_new, tipo_new, prioridad_new, desc_new, particion_new, usuario_new, referencia_new, receptor_new, linea_new, camera_new, fecha_new, hora_new, longitud_new, latitud_new)

                    If id_disp_new = "" Then
                        ' The GPS registry below is keyed by id_disp, so the baston id is used as
                        ' the device id when none came with the event.
                        id_disp_new = id_baston_new
                    End If
                Else
                    Dim rs_zone As New ADODB.Recordset
                    ' This is the same deshabilita_est check as in the zone branch, but the
                    ' description comes from the event's desc_new instead of a zone record.
                    rs_zone.Open("select * from deshabilita_est where numero = '" & texto_sql_m8(numero_new) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_zone.EOF Then
                        temp_dat_id_m8(New String() {cuenta_mst_new, nom_cuenta_new, particion_new, tipo_new, prioridad_new, codigo_new & " - (" & usuario_new & ")", desc_new & tip_msg & " - (" & zona_new & ")", num_part_new, numero_new, "A", referencia_new, receptor_new, linea_new, mc1, Nothing})
                    Else
                        If idioma = "English" Then

                            hist_dat_id_m8(New String() {cuenta_mst_new, num_part_new, codigo_new, tipo_new, prioridad_new, desc_new & tip_msg & " - (" & zona_new & ")", nom_cuenta_new, particion_new, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor_new, linea_new, Nothing})
                        Else

                            hist_dat_id_m8(New String() {cuenta_mst_new, num_part_new, codigo_new, tipo_new, prioridad_new, desc_new & tip_msg & " - (" & zona_new & ")", nom_cuenta_new, particion_new, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_new, linea_new, Nothing})
                        End If
                    End If
                    rs_zone.Close()

                    Dim data_m8(14) As String
                    data_m8(0) = cuenta_mst_new
                    data_m8(1) = nom_cuenta_new
                    data_m8(2) = particion_new
                    data_m8(3) = tipo_new
                    data_m8(4) = prioridad_new
                    data_m8(5) = codigo_new
                    data_m8(6) = desc_new & tip_msg & " - (" & zona_new & ")"
                    data_m8(7) = num_part_new
                    data_m8(8) = zona_new
                    data_m8(9) = longitud_new
                    data_m8(10) = latitud_new
                    ' No zone was processed on this path, so these three are always the "" initial
                    ' values here.
                    data_m8(11) = vals_aux(0)
                    data_m8(12) = vals_aux(1)
                    data_m8(13) = vals_aux(2)

                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(data_m8)
                End If
            End If

            If Not zona_inactiva Then
                ' GPS handling needs a non-empty longitude and is skipped for inactive zones, but
                ' runs whether or not a zone was matched.
                If longitud_new <> "" Then
                    ' The registry row is located by device id when one is known, otherwise by
                    ' account. For example, id_disp "" with account "1234" looks up cuenta_mst =
                    ' '1234'.
                    If id_disp_new <> "" Then
                        rs_gps_m8.Open("select id_disp from gps_reg where id_disp = '" & texto_sql_m8(id_disp_new) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Else
                        rs_gps_m8.Open("select cuenta_mst from gps_reg where cuenta_mst = '" & texto_sql_m8(cuenta_mst_new) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    End If

                    ' This is an upsert: a missing row is inserted, otherwise the existing row is
                    ' updated. fecha_mon and hora_mon are inserted without texto_sql_m8, and both
                    ' hora values are normalised to HH:mm:ss; for example "7:05:09 PM" becomes
                    ' "19:05:09" under a culture that parses it.
                    If rs_gps_m8.EOF Then
                        dbs.Execute("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) values ('" & fecha_mon & "','" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "','" & texto_sql_m8(fecha_new) & "','" & Format(Date.Parse(hora_new), "HH:mm:ss") & "','" & texto_sql_m8(nom_cuenta_new) & "','" & texto_sql_m8(particion_new) & "','" & texto_sql_m8(tipo_new) & "','" & texto_sql_m8(codigo_new) & "','" & texto_sql_m8(desc_new) & "','" & texto_sql_m8(num_part_new) & "','" & texto_sql_m8(cuenta_mst_new) & "','" & texto_sql_m8(prioridad_new) & "','" & texto_sql_m8(latitud_new) & "','" & texto_sql_m8(longitud_new) & "','" & texto_sql_m8(receptor_new) & "','" & texto_sql_m8(linea_new) & "','" & texto_sql_m8(id_disp_new) & "')")
                    Else
                        If id_disp_new <> "" Then
                            ' The WHERE clause uses the same key that found the row, so the update
                            ' touches the rows matched by the lookup.
                            dbs.Execute("update gps_reg set cuenta_mst = '" & texto_sql_m8(cuenta_mst_new) & "',nom_cuenta = '" & texto_sql_m8(nom_cuenta_new) & "',num_part = '" & texto_sql_m8(num_part_new) & "',particion = '" & texto_sql_m8(particion_new) & "', fecha = '" & fecha_mon & "',hora = '" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & texto_sql_m8(fecha_new) & "',hora_d = '" & Format(Date.Parse(hora_new), "HH:mm:ss") & "',latitud = '" & texto_sql_m8(latitud_new) & "',longitud = '" & texto_sql_m8(longitud_new) & "',tipo = '" & texto_sql_m8(tipo_new) & "',codigo = '" & texto_sql_m8(codigo_new) & "', descripcion = '" & texto_sql_m8(desc_new) & "', id_disp = '" & texto_sql_m8(id_disp_new) & "' where  id_disp = '" & texto_sql_m8(id_disp_new) & "'")
                        Else
                            dbs.Execute("update gps_reg set  cuenta_mst = '" & texto_sql_m8(cuenta_mst_new) & "',nom_cuenta = '" & texto_sql_m8(nom_cuenta_new) & "',num_part = '" & texto_sql_m8(num_part_new) & "',particion = '" & texto_sql_m8(particion_new) & "', fecha = '" & fecha_mon & "',hora = '" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & texto_sql_m8(fecha_new) & "',hora_d = '" & Format(Date.Parse(hora_new), "HH:mm:ss") & "',latitud = '" & texto_sql_m8(latitud_new) & "',longitud = '" & texto_sql_m8(longitud_new) & "',tipo = '" & texto_sql_m8(tipo_new) & "',codigo = '" & texto_sql_m8(codigo_new) & "', descripcion = '" & texto_sql_m8(desc_new) & "', id_disp = '" & texto_sql_m8(id_disp_new) & "' where cuenta_mst = '" & texto_sql_m8(cuenta_mst_new) & "'")
                        End If
                    End If
                    rs_gps_m8.Close()

                    ' A GPS history entry is added after every registry write, whether it was an
                    ' insert or an update.
                    hist_dat_gps(New String() {cuenta_mst_new, num_part_new, nom_cuenta_new, particion_new, hora_new, fecha_new, latitud_new, longitud_new, codigo_new, tipo_new, desc_new, prioridad_new, receptor_new, linea_new, id_disp_new, Nothing})
                End If
            End If

            ' This runs for every event that gets this far, whatever the zone outcome.
            rs_cam.Open("select * from autotest where cuenta_mst = '" & texto_sql_m8(cuenta_mst_new) & "' and num_part = '" & texto_sql_m8(num_part_new) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not rs_cam.EOF() Then
                If Not IsDBNull(rs_cam.Fields("sincronico").Value) Then
                    ' Only rows whose sincronico is the text "False" have their timer reset: temp1
                    ' goes back to '0' and hor_ini and fecha are set to now. DBNull or other
                    ' values leave the row untouched.
                    If rs_cam.Fields("sincronico").Value.ToString = "False" Then
                        dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & texto_sql_m8(cuenta_mst_new) & "' and num_part = '" & texto_sql_m8(num_part_new) & "'")
                    End If
                End If
            End If

            If Not rs_cam Is Nothing Then
                ' State > 0 means the recordset is open. Close is called only then, because
                ' closing an already closed ADODB recordset raises an error.
                If rs_cam.State > 0 Then
                    rs_cam.Close()
                End If
                rs_cam = Nothing
            End If

            If Not rs_zona Is Nothing Then
                If rs_zona.State > 0 Then
                    rs_zona.Close()
                End If
                rs_zona = Nothing
            End If

        Catch ex As Exception
            ' Any exception from the steps above ends here. Database writes already executed are
            ' not undone, and only the shared recordsets are closed before the error is written to
            ' the event log and errors_log with the event's identifying fields.
            Err.Clear()
            If rs_gps_m8 IsNot Nothing AndAlso rs_gps_m8.State > 0 Then rs_gps_m8.Close()
            If Not rs_zona Is Nothing Then
                If rs_zona.State > 0 Then
                    rs_zona.Close()
                End If
                rs_zona = Nothing
            End If

            If Not rs_cam Is Nothing Then
                If rs_cam.State > 0 Then
                    rs_cam.Close()
                End If
                rs_cam = Nothing
            End If

            eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message)
            errors_log(ex.Message, "Servidor - Module2.8 - hist_dat_gps" & cuenta_mst_new & " - " & nom_cuenta_new & " num_part: " & num_part_new & " codigo: " & codigo_new & " particion:" & particion_new & " descrip: " & desc_new)
        End Try

    End Sub

    ''' <summary>
    ''' Nothing and DBNull become "". Anything else goes through CStr with each single quote
    ''' doubled, so O'Brien becomes O''Brien and stays inside the quoted literal. A value CStr
    ''' cannot convert throws to the caller.
    ''' </summary>
    Private Function texto_sql_m8(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then
            Return ""
        End If
        Return CStr(valor).Replace("'", "''")
    End Function

End Module
