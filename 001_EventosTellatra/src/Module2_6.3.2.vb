' Processes one CID alarm event, which arrives as a positional Object array. It first looks for
' the event's zone in the zonas table. It then sends the event either to temp_dat_id_m6 or, with
' an automatic-dispatch note, to hist_dat_id, and starts a thread that runs
' verifica_group_sms_mail_notify with the event details. An event that matches no zone goes to
' baston_gprs when id_baston is non-empty, and otherwise through the same routing using its own
' description. When a longitude is present and the zone was not found inactive, the gps_reg row is
' inserted or updated and hist_dat_gps is called. Last, a matching autotest row may have its timer
' fields reset.
Partial Module Module2_6

    Friend Sub alarm_CID(ByVal array_alarm_m6 As Object())
        ' The array is read by position, indexes 0 to 32, so it must hold at least 33 elements.
        ' These reads sit outside the Try, so a shorter array throws IndexOutOfRangeException
        ' straight to the caller.
        Dim num As Object = array_alarm_m6(0)
        Dim part As Object = array_alarm_m6(1)
        Dim cod_al As Object = array_alarm_m6(2)
        Dim zn1 As Object = array_alarm_m6(3)
        Dim tipo_al As Object = array_alarm_m6(4)
        Dim prioridad As Object = array_alarm_m6(5)
        Dim descrip As Object = array_alarm_m6(6)
        Dim nom As Object = array_alarm_m6(7)
        Dim particion As Object = array_alarm_m6(8)
        Dim nz1 As Object = array_alarm_m6(9)
        Dim id_baston As Object = array_alarm_m6(10)
        Dim res_cid As Object = array_alarm_m6(11)
        Dim nombre_al_cid As Object = array_alarm_m6(12)
        Dim receptor As Object = array_alarm_m6(13)
        Dim linea As Object = array_alarm_m6(14)
        Dim omitir_zona As Object = array_alarm_m6(15)
        Dim codigo_cliente As Object = array_alarm_m6(16)
        Dim fecha_rep As Object = array_alarm_m6(17)
        Dim hora_rep As Object = array_alarm_m6(18)
        Dim lon_gps As Object = array_alarm_m6(19)
        Dim lat_gps As Object = array_alarm_m6(20)
        Dim id_disp_al As Object = array_alarm_m6(21)
        Dim par_bosch_1 As Object = array_alarm_m6(22)
        Dim par_bosch_2 As Object = array_alarm_m6(23)
        Dim par_bosch_3 As Object = array_alarm_m6(24)
        Dim par_bosch_4 As Object = array_alarm_m6(25)
        Dim par_bosch_5 As Object = array_alarm_m6(26)
        Dim par_bosch_6 As Object = array_alarm_m6(27)
        Dim par_bosch_7 As Object = array_alarm_m6(28)
        Dim par_bosch_8 As Object = array_alarm_m6(29)
        Dim par_bosch_9 As Object = array_alarm_m6(30)
        Dim par_bosch_10 As Object = array_alarm_m6(31)
        Dim par_bosch_11 As Object = array_alarm_m6(32)
        ' array_url keeps the camera URL, user and password in slots 0 to 2. The slots stay empty
        ' strings unless a matched active zone supplies non-empty values.
        Dim sql_param As New ADODB.Recordset
        Dim array_url(3) As String
        array_url(0) = ""
        array_url(1) = ""
        array_url(2) = ""
        Dim RS_deshabilitacion As New ADODB.Recordset
        Dim ip_cam As String = ""
        Dim sql_param_gps As New ADODB.Recordset
        Try
            ' estado_zona records the zone outcome that later steps branch on. 0 means the scan
            ' was skipped or no zone matched, 1 means the matched zone is inactive, and 2 means
            ' the matched zone is active.
            Dim num_cid As String = ""
            Dim estado_zona As Integer = 0
            ' If mensaje_bosch fails, num_cid stays "", so descriptions lose that suffix but
            ' handling of the event goes on.
            Try
                num_cid = mensaje_bosch(num, part, par_bosch_1, par_bosch_2, par_bosch_3, par_bosch_4, par_bosch_5, par_bosch_6, par_bosch_7, par_bosch_8, par_bosch_9, par_bosch_10, par_bosch_11)
            Catch ex As Exception
                Err.Clear()
            End Try
            ' If the camera lookup fails, ip_cam stays "", and that empty value is passed to
            ' temp_dat_id_m6.
            Try
                ip_cam = verifica_camera_ip_m6(num, zn1)
            Catch ex As Exception
                Err.Clear()
            End Try
            sql_param = New ADODB.Recordset
            ' All zones of the account and partition are scanned below.
            sql_param.Open("select * from zonas where cuenta_mst = '" & sql_valor(num) & "' and num_part = '" & sql_valor(part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' The zone scan runs only when codigo_cliente is shorter than 3 characters,
            ' verifica_evento accepts the code and type, and omitir_zona is False. For example,
            ' "12" (length 2) is scanned, while "1234" skips the scan and leaves estado_zona at 0.
            If Len(codigo_cliente) < 3 Then
                If verifica_evento(cod_al, tipo_al) Then
                    If omitir_zona = False Then
                        ' The loop ends at the first row that us_zn1_id accepts. MoveNext is
                        ' called only on a non-match, so without it the loop would repeat the
                        ' first row forever. Reaching EOF with no match leaves estado_zona at 0.
                        Do While Not sql_param.EOF
                            If us_zn1_id(sql_param.Fields("zona").Value.ToString, zn1) Then
                                ' The inactiva value is compared by its text, so only a value
                                ' whose ToString is "True" counts as inactive.
                                If sql_param.Fields("inactiva").Value.ToString = "True" Then
                                    If idioma = "English" Then
                                        ' Now.ToUniversalTime.ToLocalTime gives local time,
                                        ' formatted as 24-hour HH:mm:ss and dd/MM/yyyy. The
                                        ' description joins the zone text, num_cid and zn1; for
                                        ' example, "Front door", "" and "003" give "Deactivate -
                                        ' Front door - (003)".
                                        hist_dat_id(New String() {num, part, cod_al, tipo_al, prioridad, "Deactivate - " & sql_param.Fields("descripcion").Value.ToString & num_cid & " - (" & zn1 & ")", nom, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})
                                    Else
                                        hist_dat_id(New String() {num, part, cod_al, tipo_al, prioridad, "Desactivada - " & sql_param.Fields("descripcion").Value.ToString & num_cid & " - (" & zn1 & ")", nom, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})
                                    End If
                                    ' A value of 1 suppresses both the fallback dispatch and the
                                    ' GPS step, but the autotest check still runs.
                                    estado_zona = 1
                                Else
                                    Dim sql_param_des As New ADODB.Recordset
                                    ' A row in deshabilita_est for nz1 decides the route. With no
                                    ' row, the event goes to temp_dat_id_m6 with flag "A" and the
                                    ' code as "cod_al - (res_cid)". With a row, it goes to
                                    ' hist_dat_id with the automatic-dispatch note in the current
                                    ' language.
                                    sql_param_des.Open("select * from deshabilita_est where numero = '" & sql_valor(nz1) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                    If sql_param_des.EOF Then
                                        temp_dat_id_m6(New String() {num, nom, particion, tipo_al, prioridad, cod_al & " - (" & res_cid & ")", sql_param.Fields("descripcion").Value.ToString & num_cid & " - (" & zn1 & ")", part, nz1, "A", nombre_al_cid, receptor, linea, ip_cam, Nothing})
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id(New String() {num, part, cod_al, tipo_al, prioridad, sql_param.Fields("descripcion").Value.ToString & num_cid & " - (" & zn1 & ")", nom, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})
                                        Else
                                            hist_dat_id(New String() {num, part, cod_al, tipo_al, prioridad, sql_param.Fields("descripcion").Value.ToString & num_cid & " - (" & zn1 & ")", nom, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})
                                        End If
                                    End If
                                    sql_param_des.Close()

                                    ' Each URL field replaces its empty default only when it is
                                    ' neither DBNull nor an empty string.
                                    If Not IsDBNull(sql_param.Fields("url_cam").Value) Then
                                        If Not sql_param.Fields("url_cam").Value.ToString = "" Then array_url(0) = sql_param.Fields("url_cam").Value.ToString
                                    End If
                                    If Not IsDBNull(sql_param.Fields("url_user").Value) Then
                                        If Not sql_param.Fields("url_user").Value.ToString = "" Then array_url(1) = sql_param.Fields("url_user").Value.ToString
                                    End If
                                    If Not IsDBNull(sql_param.Fields("url_pass").Value) Then
                                        If Not sql_param.Fields("url_pass").Value.ToString = "" Then array_url(2) = sql_param.Fields("url_pass").Value.ToString
                                    End If

                                    ' Indexes 0 to 13 are filled, and the whole array is handed to
                                    ' the thread as its single Object argument.
                                    Dim array_group_2b(14) As String
                                    array_group_2b(0) = num
                                    array_group_2b(1) = nom
                                    array_group_2b(2) = particion
                                    array_group_2b(3) = tipo_al
                                    array_group_2b(4) = prioridad
                                    array_group_2b(5) = cod_al
                                    array_group_2b(6) = sql_param.Fields("descripcion").Value.ToString & num_cid & " - (" & zn1 & ")"
                                    array_group_2b(7) = part
                                    array_group_2b(8) = zn1
                                    array_group_2b(9) = lon_gps
                                    array_group_2b(10) = lat_gps
                                    array_group_2b(11) = array_url(0)
                                    array_group_2b(12) = array_url(1)
                                    array_group_2b(13) = array_url(2)
                                    ' Each dispatch creates a new Thread and overwrites the shared
                                    ' thread_sms_whats reference. The thread is not joined, so
                                    ' alarm_CID carries on while the notification runs.
                                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(array_group_2b)
                                    estado_zona = 2
                                End If
                                ' Leaving after the first match means at most one zone row is
                                ' dispatched per event.
                                Exit Do
                            Else
                                sql_param.MoveNext()
                            End If
                        Loop
                    End If
                End If
            End If
            ' Fallback for events with no zone match: id_baston decides between baston_gprs and
            ' the routing below, which uses descrip in place of the zone description.
            If estado_zona = 0 Then
                If id_baston <> "" Then
                    baston_gprs(num, nom, part, cod_al, zn1, id_baston, nz1, tipo_al, prioridad, descrip, particion, res_cid, nombre_al_cid, receptor, linea, omitir_zona, fecha_rep, hora_rep, lon_gps, lat_gps)
                    ' When no device id was supplied, id_baston becomes the GPS key. For example,
                    ' id_disp_al "" and id_baston "B7" make gps_reg look up id_disp = 'B7'.
                    If id_disp_al = "" Then id_disp_al = id_baston
                Else
                    Dim sql_param_des As New ADODB.Recordset
                    sql_param_des.Open("select * from deshabilita_est where numero = '" & sql_valor(nz1) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If sql_param_des.EOF Then
                        temp_dat_id_m6(New String() {num, nom, particion, tipo_al, prioridad, cod_al & " - (" & res_cid & ")", descrip & num_cid & " - (" & zn1 & ")", part, nz1, "A", nombre_al_cid, receptor, linea, ip_cam, Nothing})
                    Else
                        If idioma = "English" Then
                            hist_dat_id(New String() {num, part, cod_al, tipo_al, prioridad, descrip & num_cid & " - (" & zn1 & ")", nom, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})
                        Else
                            hist_dat_id(New String() {num, part, cod_al, tipo_al, prioridad, descrip & num_cid & " - (" & zn1 & ")", nom, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})
                        End If
                    End If
                    sql_param_des.Close()

                    ' array_url is filled only inside the zone branch, so here it always sends
                    ' empty URL, user and password.
                    Dim array_group_2b(14) As String
                    array_group_2b(0) = num
                    array_group_2b(1) = nom
                    array_group_2b(2) = particion
                    array_group_2b(3) = tipo_al
                    array_group_2b(4) = prioridad
                    array_group_2b(5) = cod_al
                    array_group_2b(6) = descrip & num_cid & " - (" & zn1 & ")"
                    array_group_2b(7) = part
                    array_group_2b(8) = zn1
                    array_group_2b(9) = lon_gps
                    array_group_2b(10) = lat_gps
                    array_group_2b(11) = array_url(0)
                    array_group_2b(12) = array_url(1)
                    array_group_2b(13) = array_url(2)
                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(array_group_2b)
                End If
            End If
            ' The GPS step runs for outcomes 0 and 2 when lon_gps is non-empty; an inactive zone
            ' (1) skips it.
            If estado_zona <> 1 Then
                If lon_gps <> "" Then
                    If id_disp_al <> "" Then
                        ' The key is id_disp when a device id is known, otherwise the account
                        ' cuenta_mst. The insert-or-update below uses the same key.
                        sql_param_gps.Open("select id_disp from gps_reg where id_disp = '" & sql_valor(id_disp_al) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Else
                        sql_param_gps.Open("select cuenta_mst from gps_reg where cuenta_mst = '" & sql_valor(num) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    End If
                    ' With no row, one is inserted. Otherwise every row matching the key is
                    ' updated with the new position, times and event data.
                    If sql_param_gps.EOF Then
                        ' Date.Parse turns hora_mon and hora_rep into HH:mm:ss; for example, a
                        ' parsable "7:05:03 PM" becomes "19:05:03". An unparsable time throws to
                        ' the outer Catch, which skips hist_dat_gps and the autotest check.
                        dbs.Execute("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) values ('" & sql_valor(fecha_mon) & "','" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "','" & sql_valor(fecha_rep) & "','" & Format(Date.Parse(hora_rep), "HH:mm:ss") & "','" & sql_valor(nom) & "','" & sql_valor(particion) & "','" & sql_valor(tipo_al) & "','" & sql_valor(cod_al) & "','" & sql_valor(descrip) & "','" & sql_valor(part) & "','" & sql_valor(num) & "','" & sql_valor(prioridad) & "','" & sql_valor(lat_gps) & "','" & sql_valor(lon_gps) & "','" & sql_valor(receptor) & "','" & sql_valor(linea) & "','" & sql_valor(id_disp_al) & "')")
                    Else
                        If id_disp_al <> "" Then
                            dbs.Execute("update gps_reg set cuenta_mst = '" & sql_valor(num) & "',nom_cuenta = '" & sql_valor(nom) & "',num_part = '" & sql_valor(part) & "',particion = '" & sql_valor(particion) & "', fecha = '" & sql_valor(fecha_mon) & "',hora = '" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & sql_valor(fecha_rep) & "',hora_d = '" & Format(Date.Parse(hora_rep), "HH:mm:ss") & "',latitud = '" & sql_valor(lat_gps) & "',longitud = '" & sql_valor(lon_gps) & "',tipo = '" & sql_valor(tipo_al) & "',codigo = '" & sql_valor(cod_al) & "', descripcion = '" & sql_valor(descrip) & "', id_disp = '" & sql_valor(id_disp_al) & "' where  id_disp = '" & sql_valor(id_disp_al) & "'")
                        Else
                            dbs.Execute("update gps_reg set  cuenta_mst = '" & sql_valor(num) & "',nom_cuenta = '" & sql_valor(nom) & "',num_part = '" & sql_valor(part) & "',particion = '" & sql_valor(particion) & "', fecha = '" & sql_valor(fecha_mon) & "',hora = '" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & sql_valor(fecha_rep) & "',hora_d = '" & Format(Date.Parse(hora_rep), "HH:mm:ss") & "',latitud = '" & sql_valor(lat_gps) & "',longitud = '" & sql_valor(lon_gps) & "',tipo = '" & sql_valor(tipo_al) & "',codigo = '" & sql_valor(cod_al) & "', descripcion = '" & sql_valor(descrip) & "', id_disp = '" & sql_valor(id_disp_al) & "' where cuenta_mst = '" & sql_valor(num) & "'")
                        End If
                    End If
                    ' This recordset is opened only inside this branch, so it is closed here. The
                    ' outer Catch also closes it if the failure happens while it is open.
                    sql_param_gps.Close()
                    ' hist_dat_gps receives the raw hora_rep and fecha_rep, not the reformatted
                    ' times, after the gps_reg write succeeds.
                    hist_dat_gps(New String() {num, part, nom, particion, hora_rep, fecha_rep, lat_gps, lon_gps, cod_al, tipo_al, descrip, prioridad, receptor, linea, id_disp_al, Nothing})
                End If
            End If
            RS_deshabilitacion.Open("select * from autotest where cuenta_mst = '" & sql_valor(num) & "' and num_part = '" & sql_valor(part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If RS_deshabilitacion.EOF = False Then
                If IsDBNull(RS_deshabilitacion.Fields("sincronico").Value) = False Then
                    ' Only a sincronico value whose text is "False" resets the row: temp1 becomes
                    ' '0', and hor_ini and fecha take the current local time. A null or "True"
                    ' value leaves the row unchanged.
                    If RS_deshabilitacion.Fields("sincronico").Value.ToString = "False" Then
                        dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_valor(num) & "' and num_part = '" & sql_valor(part) & "'")
                    End If
                End If
            End If
            ' State above 0 means open. Closing only open recordsets matters because ADO raises an
            ' error when Close is called on a closed one.
            If Not RS_deshabilitacion Is Nothing Then
                If RS_deshabilitacion.State > 0 Then
                    RS_deshabilitacion.Close()
                End If
                RS_deshabilitacion = Nothing
            End If
            If Not sql_param Is Nothing Then
                If sql_param.State > 0 Then
                    sql_param.Close()
                End If
                sql_param = Nothing
            End If
        Catch ex As Exception
            ' Any failure ends handling for this event. The open recordsets are closed, and
            ' the error goes to the event log and the error log.
            Err.Clear()
            ' The GPS recordset may never have been opened, so it is closed only when its State
            ' shows it open.
            If sql_param_gps IsNot Nothing AndAlso sql_param_gps.State > 0 Then sql_param_gps.Close()
            If Not sql_param Is Nothing Then
                If sql_param.State > 0 Then
                    sql_param.Close()
                End If
                sql_param = Nothing
            End If
            If Not RS_deshabilitacion Is Nothing Then
                If RS_deshabilitacion.State > 0 Then
                    RS_deshabilitacion.Close()
                End If
                RS_deshabilitacion = Nothing
            End If
            ' The event log entry carries only the message, while errors_log also records the
            ' account, partition, code and description for tracing the failed event.
            eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message)
            errors_log(ex.Message, "Servidor - Module2.6 - hist_dat_gps" & num & " - " & nom & " num_part: " & part & " codigo: " & cod_al & " particion:" & particion & " descrip: " & descrip)
        End Try


    End Sub

    ''' <summary>
    ''' Concatenating with "" turns Nothing into an empty string, and each single quote is doubled
    ''' so the value fits inside a quoted SQL literal; for example, O'Neil becomes O''Neil.
    ''' </summary>
    Private Function sql_valor(ByVal valor As Object) As String
        Return Replace("" & valor, "'", "''")
    End Function

End Module
