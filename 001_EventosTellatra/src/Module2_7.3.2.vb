' Handles one alarm event passed in as a positional array. It adds a status string and camera data
' to the event, matches it against the account's zone rows, and then either writes it to history
' or queues it and starts a background notification thread. Zone state and a per-device disable
' table choose between queuing and direct history logging, while a GPS identifier sends unmatched
' events to baston_gprs. Events that carry a longitude then insert or update a gps_reg row and add
' a GPS history row, and each path that ends without an exception refreshes the account's autotest
' row.
Imports ADODB

Partial Module Module2_7
    ''' <summary>
    ''' The array is read by position, indexes 0 through 32, before the Try, so an array shorter
    ''' than 33 elements throws to the caller instead of reaching the logging Catch below.
    ''' </summary>
    Friend Sub alarm_CID(ByVal array_alarm_m7() As Object)

        Dim cuenta_mst_m7 As Object = array_alarm_m7(0)
        Dim num_part_m7 As Object = array_alarm_m7(1)
        Dim codigo_ As Object = array_alarm_m7(2)
        Dim zona_ As Object = array_alarm_m7(3)
        Dim tipo_ As Object = array_alarm_m7(4)
        Dim prioridad_ As Object = array_alarm_m7(5)
        Dim descrip_ As Object = array_alarm_m7(6)
        Dim nom_cuenta_ As Object = array_alarm_m7(7)
        Dim particion_ As Object = array_alarm_m7(8)
        Dim mac As Object = array_alarm_m7(9)
        Dim id_gprs As Object = array_alarm_m7(10)
        Dim livecode As Object = array_alarm_m7(11)
        Dim tecno_alarma As Object = array_alarm_m7(12)
        Dim numero_receptor As Object = array_alarm_m7(13)
        Dim linea_ As Object = array_alarm_m7(14)
        Dim alerta_pre As Object = array_alarm_m7(15)
        Dim pre_alert As Object = array_alarm_m7(16)
        Dim fecha_dev As Object = array_alarm_m7(17)
        Dim hora_dev As Object = array_alarm_m7(18)
        Dim longitud_ As Object = array_alarm_m7(19)
        Dim latitud_ As Object = array_alarm_m7(20)
        Dim id_disp As Object = array_alarm_m7(21)
        Dim dato_bosch1 As Object = array_alarm_m7(22)
        Dim dato_bosch2 As Object = array_alarm_m7(23)
        Dim dato_bosch3 As Object = array_alarm_m7(24)
        Dim dato_bosch4 As Object = array_alarm_m7(25)
        Dim dato_bosch5 As Object = array_alarm_m7(26)
        Dim dato_bosch6 As Object = array_alarm_m7(27)
        Dim dato_bosch7 As Object = array_alarm_m7(28)
        Dim dato_bosch8 As Object = array_alarm_m7(29)
        Dim dato_bosch9 As Object = array_alarm_m7(30)
        Dim dato_bosch10 As Object = array_alarm_m7(31)
        Dim dato_bosch11 As Object = array_alarm_m7(32)

        Dim rem_d As New ADODB.Recordset
        ' Four slots are allocated but only indexes 0–2 are filled; they stay empty strings unless
        ' an active matching zone row supplies non-empty URL fields.
        Dim array_foto(3) As String '3 que son la cam, us y pass
        array_foto(0) = ""
        array_foto(1) = ""
        array_foto(2) = ""

        Dim rem_cam As New ADODB.Recordset
        Dim entrada_dato As String = ""

        Dim rem_g As New ADODB.Recordset
        Try

            ' estado is appended to every description built below and stays "" when mensaje_bosch
            ' throws, so a status lookup failure never blocks the event.
            Dim estado As String = ""
            ' Fifteen slots: indexes 0–13 carry the notification fields and index 14 is left
            ' Nothing, matching the layout of array_notify_cid.
            Dim array_lin(14) As String

            Try

                estado = mensaje_bosch(cuenta_mst_m7, num_part_m7, dato_bosch1, dato_bosch2, dato_bosch3, dato_bosch4, dato_bosch5, dato_bosch6, dato_bosch7, dato_bosch8, dato_bosch9, dato_bosch10, dato_bosch11)

            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                ' entrada_dato goes into the last data field of each temp_dat_id_m7 row; a failure
                ' here leaves it "" and processing continues.
                entrada_dato = verifica_camera_ip_m7(cuenta_mst_m7, zona_)
            Catch ex As Exception
                Err.Clear()
            End Try

            rem_d = New ADODB.Recordset
            ' Every value placed in these SQL strings goes through texto_sql_m7 so embedded single
            ' quotes are doubled rather than ending the literal.
            rem_d.Open("select * from zonas where cuenta_mst = '" & texto_sql_m7(cuenta_mst_m7) & "' and num_part = '" & texto_sql_m7(num_part_m7) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            ' Zone matching runs only when pre_alert has fewer than three characters,
            ' verifica_evento accepts the code and type, and alerta_pre is False; in any other
            ' case no zone row is used and control falls to the GPS or generic handling below.
            If Len(pre_alert) < 3 Then

                If verifica_evento(codigo_, tipo_) = True Then
                    If alerta_pre = False Then
                        ' Both branches for a matching zone leave the loop with GoTo, so only the
                        ' first row accepted by us_zn1_id is acted on; if none matches, the loop
                        ' runs to EOF and the generic handling below runs.
                        While Not rem_d.EOF

                            If us_zn1_id(rem_d("zona").Value.ToString, zona_) Then

                                ' The inactive flag is compared as the text "True", so a Null or
                                ' False value counts as an active zone.
                                If rem_d("inactiva").Value.ToString = "True" Then

                                    If idioma = "English" Then

                                        hist_dat_id(New String() {cuenta_mst_m7, num_part_m7, codigo_, tipo_, prioridad_, "Deactivate - " & rem_d("descripcion").Value.ToString & estado & " - (" & zona_ & ")", nom_cuenta_, particion_, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", numero_receptor, linea_, Nothing})

                                    Else

                                        hist_dat_id(New String() {cuenta_mst_m7, num_part_m7, codigo_, tipo_, prioridad_, "Desactivada - " & rem_d("descripcion").Value.ToString & estado & " - (" & zona_ & ")", nom_cuenta_, particion_, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", numero_receptor, linea_, Nothing})

                                    End If

                                    ' An inactive zone is only recorded in history; the jump skips
                                    ' the queue, the notification thread and all GPS processing,
                                    ' but the autotest refresh still runs.
                                    GoTo continuar_autotest

                                Else

                                    Dim flag_des As New ADODB.Recordset
                                    ' A row in deshabilita_est for this mac sends the event
                                    ' straight to history with the automatic-dispatch note; with
                                    ' no row it is queued through temp_dat_id_m7 with the "A"
                                    ' flag.
                                    flag_des.Open("select * from deshabilita_est where numero = '" & texto_sql_m7(mac) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                                    If flag_des.EOF = True Then
                                        ' The code field becomes the event code with livecode in
                                        ' parentheses, for example "E130 - (1)", and the
                                        ' description ends with the zone in parentheses.
                                        temp_dat_id_m7(New String() {cuenta_mst_m7, nom_cuenta_, particion_, tipo_, prioridad_, codigo_ & " - (" & livecode & ")", rem_d("descripcion").Value.ToString & estado & " - (" & zona_ & ")", num_part_m7, mac, "A", tecno_alarma, numero_receptor, linea_, entrada_dato, Nothing})
                                    Else

                                        If idioma = "English" Then

                                            hist_dat_id(New String() {cuenta_mst_m7, num_part_m7, codigo_, tipo_, prioridad_, rem_d("descripcion").Value.ToString & estado & " - (" & zona_ & ")", nom_cuenta_, particion_, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", numero_receptor, linea_, Nothing})

                                        Else

                                            hist_dat_id(New String() {cuenta_mst_m7, num_part_m7, codigo_, tipo_, prioridad_, rem_d("descripcion").Value.ToString & estado & " - (" & zona_ & ")", nom_cuenta_, particion_, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", numero_receptor, linea_, Nothing})

                                        End If

                                    End If

                                    flag_des.Close()

                                    ' Each camera field is copied only when it is neither DBNull
                                    ' nor empty, so a missing column value leaves the "" default
                                    ' in place.
                                    If Not IsDBNull(rem_d("url_cam").Value) Then

                                        If rem_d("url_cam").Value.ToString <> "" Then

                                            array_foto(0) = rem_d("url_cam").Value.ToString
                                        End If

                                    End If

                                    If Not IsDBNull(rem_d("url_user").Value) Then

                                        If rem_d("url_user").Value.ToString <> "" Then

                                            array_foto(1) = rem_d("url_user").Value.ToString
                                        End If

                                    End If

                                    If Not IsDBNull(rem_d("url_pass").Value) Then

                                        If rem_d("url_pass").Value.ToString <> "" Then

                                            array_foto(2) = rem_d("url_pass").Value.ToString
                                        End If

                                    End If

                                    ' Same layout as array_lin: account, name, partition, type,
                                    ' priority, code, description, partition number, zone,
                                    ' longitude, latitude, then camera URL, user and password.
                                    Dim array_notify_cid(14) As String

                                    array_notify_cid(0) = cuenta_mst_m7
                                    array_notify_cid(1) = nom_cuenta_
                                    array_notify_cid(2) = particion_
                                    array_notify_cid(3) = tipo_
                                    array_notify_cid(4) = prioridad_
                                    array_notify_cid(5) = codigo_

                                    array_notify_cid(6) = rem_d("descripcion").Value.ToString & estado & " - (" & zona_ & ")"

                                    array_notify_cid(7) = num_part_m7
                                    array_notify_cid(8) = zona_
                                    array_notify_cid(9) = longitud_
                                    array_notify_cid(10) = latitud_
                                    array_notify_cid(11) = array_foto(0)
                                    array_notify_cid(12) = array_foto(1)
                                    array_notify_cid(13) = array_foto(2)

                                    ' thread_sms_whats is a shared field that is replaced on each
                                    ' call; the array is handed over through Start, and this
                                    ' method does not wait for the thread.
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(array_notify_cid)

                                    ' Jumping to salir skips the generic handling below but still
                                    ' runs GPS storage and the autotest refresh.
                                    GoTo salir

                                End If

                            End If

                            rem_d.MoveNext()
                        End While

                    End If

                End If

            End If

            ' Events that reach this point with a GPS identifier go to baston_gprs instead of
            ' being queued here; id_disp falls back to id_gprs so the gps_reg lookup below is
            ' keyed by device.
            If id_gprs <> "" Then
                baston_gprs(cuenta_mst_m7, nom_cuenta_, num_part_m7, codigo_, zona_, id_gprs, mac, tipo_, prioridad_, descrip_, particion_, livecode, tecno_alarma, numero_receptor, linea_, alerta_pre, fecha_dev, hora_dev, longitud_, latitud_)

                If id_disp = "" Then
                    id_disp = id_gprs
                End If

            Else

                ' The generic path repeats the disable-table decision but uses the caller's
                ' descrip_ in place of a zone description.
                Dim flag_des As New ADODB.Recordset
                flag_des.Open("select * from deshabilita_est where numero = '" & texto_sql_m7(mac) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                If flag_des.EOF = True Then
                    temp_dat_id_m7(New String() {cuenta_mst_m7, nom_cuenta_, particion_, tipo_, prioridad_, codigo_ & " - (" & livecode & ")", descrip_ & estado & " - (" & zona_ & ")", num_part_m7, mac, "A", tecno_alarma, numero_receptor, linea_, entrada_dato, Nothing})
                Else

                    If idioma = "English" Then

                        hist_dat_id(New String() {cuenta_mst_m7, num_part_m7, codigo_, tipo_, prioridad_, descrip_ & estado & " - (" & zona_ & ")", nom_cuenta_, particion_, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", numero_receptor, linea_, Nothing})

                    Else

                        hist_dat_id(New String() {cuenta_mst_m7, num_part_m7, codigo_, tipo_, prioridad_, descrip_ & estado & " - (" & zona_ & ")", nom_cuenta_, particion_, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", numero_receptor, linea_, Nothing})

                    End If

                End If

                flag_des.Close()

                array_lin(0) = cuenta_mst_m7
                array_lin(1) = nom_cuenta_
                array_lin(2) = particion_
                array_lin(3) = tipo_
                array_lin(4) = prioridad_
                array_lin(5) = codigo_
                array_lin(6) = descrip_ & estado & " - (" & zona_ & ")"
                array_lin(7) = num_part_m7
                array_lin(8) = zona_
                array_lin(9) = longitud_
                array_lin(10) = latitud_
                ' The camera slots are always "" here, because only the matched-zone branch fills
                ' array_foto and that branch jumps past this code.
                array_lin(11) = array_foto(0)
                array_lin(12) = array_foto(1)
                array_lin(13) = array_foto(2)

                thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                thread_sms_whats.Start(array_lin)

            End If

salir:

            ' GPS storage runs only when a longitude was supplied; an empty longitude skips both
            ' the gps_reg write and hist_dat_gps.
            If longitud_ <> "" Then


                ' gps_reg is keyed by device id when one is known, otherwise by account, so each
                ' device or account keeps a single latest-position row.
                If id_disp <> "" Then
                    rem_g.Open("select id_disp from gps_reg where id_disp = '" & texto_sql_m7(id_disp) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                Else
                    rem_g.Open("select cuenta_mst from gps_reg where cuenta_mst = '" & texto_sql_m7(cuenta_mst_m7) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                End If

                ' No existing row means insert; otherwise the row found is updated in place with
                ' the newest position and event.
                If rem_g.EOF = True Then

                    ' DateTime.Parse throws on an unparsable hora_mon or hora_dev; the outer Catch
                    ' then logs the error, and the autotest refresh for this event does not run.
                    dbs.Execute("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) values ('" & texto_sql_m7(fecha_mon) & "','" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "','" & texto_sql_m7(fecha_dev) & "','" & Format(DateTime.Parse(hora_dev), "HH:mm:ss") & "','" & texto_sql_m7(nom_cuenta_) & "','" & texto_sql_m7(particion_) & "','" & texto_sql_m7(tipo_) & "','" & texto_sql_m7(codigo_) & "','" & texto_sql_m7(descrip_) & "','" & texto_sql_m7(num_part_m7) & "','" & texto_sql_m7(cuenta_mst_m7) & "','" & texto_sql_m7(prioridad_) & "','" & texto_sql_m7(latitud_) & "','" & texto_sql_m7(longitud_) & "','" & texto_sql_m7(numero_receptor) & "','" & texto_sql_m7(linea_) & "','" & texto_sql_m7(id_disp) & "')")

                Else
                    If id_disp <> "" Then
                        dbs.Execute("update gps_reg set cuenta_mst = '" & texto_sql_m7(cuenta_mst_m7) & "',nom_cuenta = '" & texto_sql_m7(nom_cuenta_) & "',num_part = '" & texto_sql_m7(num_part_m7) & "',particion = '" & texto_sql_m7(particion_) & "', fecha = '" & texto_sql_m7(fecha_mon) & "',hora = '" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & texto_sql_m7(fecha_dev) & "',hora_d = '" & Format(DateTime.Parse(hora_dev), "HH:mm:ss") & "',latitud = '" & texto_sql_m7(latitud_) & "',longitud = '" & texto_sql_m7(longitud_) & "',tipo = '" & texto_sql_m7(tipo_) & "',codigo = '" & texto_sql_m7(codigo_) & "', descripcion = '" & texto_sql_m7(descrip_) & "', id_disp = '" & texto_sql_m7(id_disp) & "' where  id_disp = '" & texto_sql_m7(id_disp) & "'")

                    Else
                        ' On this branch id_disp is "", so the update also writes an empty id_disp
                        ' into every gps_reg row for the account.
                        dbs.Execute("update gps_reg set  cuenta_mst = '" & texto_sql_m7(cuenta_mst_m7) & "',nom_cuenta = '" & texto_sql_m7(nom_cuenta_) & "',num_part = '" & texto_sql_m7(num_part_m7) & "',particion = '" & texto_sql_m7(particion_) & "', fecha = '" & texto_sql_m7(fecha_mon) & "',hora = '" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & texto_sql_m7(fecha_dev) & "',hora_d = '" & Format(DateTime.Parse(hora_dev), "HH:mm:ss") & "',latitud = '" & texto_sql_m7(latitud_) & "',longitud = '" & texto_sql_m7(longitud_) & "',tipo = '" & texto_sql_m7(tipo_) & "',codigo = '" & texto_sql_m7(codigo_) & "', descripcion = '" & texto_sql_m7(descrip_) & "', id_disp = '" & texto_sql_m7(id_disp) & "' where cuenta_mst = '" & texto_sql_m7(cuenta_mst_m7) & "'")

                    End If
                End If

                rem_g.Close()

                ' A GPS history row is added after both the insert and the update, so hist_dat_gps
                ' gets one row per event that has a longitude.
                hist_dat_gps(New String() {cuenta_mst_m7, num_part_m7, nom_cuenta_, particion_, hora_dev, fecha_dev, latitud_, longitud_, codigo_, tipo_, descrip_, prioridad_, numero_receptor, linea_, id_disp, Nothing})

            End If

continuar_autotest:

            ' Reached by every path that has not thrown, including the inactive-zone jump, so any
            ' event for the account and partition touches its autotest row.
            rem_cam.Open("select * from autotest where cuenta_mst = '" & texto_sql_m7(cuenta_mst_m7) & "' and num_part = '" & texto_sql_m7(num_part_m7) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            If rem_cam.EOF = False Then
                If Not IsDBNull(rem_cam("sincronico").Value) Then
                    If rem_cam("sincronico").Value.ToString = "False" Then
                        ' Only non-synchronous rows are reset: temp1 goes back to '0' and hor_ini
                        ' and fecha are set to the current local time; rows whose sincronico is
                        ' Null or not "False" stay as they are.
                        dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & texto_sql_m7(cuenta_mst_m7) & "' and num_part = '" & texto_sql_m7(num_part_m7) & "'")
                    End If
                End If
            End If

            ' Checking State before Close avoids closing a recordset that never opened, for
            ' example when an exception came before its Open.
            If rem_cam IsNot Nothing Then
                If rem_cam.State > 0 Then rem_cam.Close()
                rem_cam = Nothing
            End If

            If rem_d IsNot Nothing Then
                If rem_d.State > 0 Then rem_d.Close()
                rem_d = Nothing
            End If

        Catch ex As Exception
            Err.Clear()
            ' rem_g is opened only in the GPS block and closed there on success, so the error path
            ' has to close it if the exception came after its Open.
            If rem_g IsNot Nothing AndAlso rem_g.State > 0 Then rem_g.Close()

            If rem_d IsNot Nothing Then
                If rem_d.State > 0 Then rem_d.Close()
                rem_d = Nothing
            End If

            If rem_cam IsNot Nothing Then
                If rem_cam.State > 0 Then rem_cam.Close()
                rem_cam = Nothing
            End If

            ' The exception is written to the event log and to errors_log together with the
            ' account, partition, code and description, and is not rethrown, so the caller never
            ' sees it.
            eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message())

            errors_log(ex.Message(), "Servidor - Module2.7 - hist_dat_gps" & cuenta_mst_m7 & " - " & nom_cuenta_ & " num_part: " & num_part_m7 & " codigo: " & codigo_ & " particion:" & particion_ & " descrip: " & descrip_)

        End Try

    End Sub

    ''' <summary>
    ''' Converts any value to text and doubles each single quote for use inside a quoted SQL
    ''' literal; Nothing becomes "", and a value such as a'b becomes a''b.
    ''' </summary>
    Private Function texto_sql_m7(ByVal valor As Object) As String
        Return Replace(Convert.ToString(valor), "'", "''")
    End Function

End Module
