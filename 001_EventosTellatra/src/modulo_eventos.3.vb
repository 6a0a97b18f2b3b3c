' Handles one alarm event that arrives as an object array. The method looks up the account's zones
' and sends the event either to the pending table through temp_dat_id_m2 or straight to history
' through hist_dat_id. It then starts a background notification thread, stores a GPS position when
' a latitude is given, and resets the account's autotest timer. A matching zone in the zones table
' comes first; if no zone matches, a non-empty idev hands the event to baston_gprs, and otherwise
' the event's own description is used. The labels fin_envio and fue_gprs are jump targets, so each
' event is dispatched once and an inactive zone skips notification and GPS logging.
Imports System.Threading

Partial Public Class modulo_eventos

    ''' <summary>
    ''' The array needs at least 33 items (indices 0 to 32), because the unpacking below runs before
    ''' the Try, and a short or Nothing array throws out of this method.
    ''' </summary>
    Private Sub alarm_CID(ByVal array_alarm_m2 As Object())

        Dim cuenta_mst As Object = array_alarm_m2(0) 'objeto
        Dim num_part As Object = array_alarm_m2(1) 'objeto
        Dim codigo As Object = array_alarm_m2(2) 'objeto
        Dim zona As Object = array_alarm_m2(3) 'objeto
        Dim tipo As Object = array_alarm_m2(4) 'objeto
        Dim nom_cta As Object = array_alarm_m2(5) 'objeto
        Dim descripcion As Object = array_alarm_m2(6) 'objeto
        Dim particion As Object = array_alarm_m2(7) 'objeto
        Dim add As Object = array_alarm_m2(8) 'objeto
        Dim tipo_act As Object = array_alarm_m2(9) 'objeto
        Dim idev As Object = array_alarm_m2(10) 'objeto
        Dim cel_pan As Object = array_alarm_m2(11) 'objeto
        Dim pwd As Object = array_alarm_m2(12) 'objeto
        Dim cod_admin As Object = array_alarm_m2(13) 'objeto
        Dim tiempo_serv As Object = array_alarm_m2(14) 'objeto
        Dim hora_crea As Object = array_alarm_m2(15) 'objeto
        Dim port As Object = array_alarm_m2(16) 'objeto
        Dim timer_samba As Object = array_alarm_m2(17) 'objeto
        Dim por_html As Object = array_alarm_m2(18) 'objeto
        Dim lat As Object = array_alarm_m2(19) 'objeto
        Dim long3 As Object = array_alarm_m2(20) 'objeto
        Dim ID_DISP As Object = array_alarm_m2(21) 'objeto
        Dim linea As Object = array_alarm_m2(22) 'objeto
        Dim receptor As Object = array_alarm_m2(23) 'objeto
        Dim reg_id As Object = array_alarm_m2(24) 'objeto
        Dim Server_IP As Object = array_alarm_m2(25) 'objeto
        Dim version_d As Object = array_alarm_m2(26) 'objeto
        Dim rec_buff_sambatel As Object = array_alarm_m2(27) 'objeto
        Dim cid_event As Object = array_alarm_m2(28) 'objeto
        Dim ip_cam As Object = array_alarm_m2(29) 'objeto
        Dim cam_chanel As Object = array_alarm_m2(30) 'objeto
        Dim msg_chanel As Object = array_alarm_m2(31) 'objeto
        Dim url_rec As Object = array_alarm_m2(32) 'objeto

        Dim rs1 As New ADODB.Recordset
        ' cam_info holds empty strings unless a matched zone supplies camera URL, user and
        ' password; slot 3 stays Nothing and is never sent.
        Dim cam_info As String() = New String(3) {"", "", "", Nothing}

        Dim rs_autotest As New ADODB.Recordset

        Dim camara_ip_m2 As String = ""

        Try

            Dim aux11 As String = ""

            Try
                ' Whatever mensaje_bosch returns is appended to every description built below; if
                ' it throws, aux11 stays "" and the event goes on without that suffix.
                aux11 = mensaje_bosch(cuenta_mst, num_part, linea, receptor, reg_id, Server_IP, version_d, rec_buff_sambatel, cid_event, ip_cam, cam_chanel, msg_chanel, url_rec)

            Catch ex As Exception
                Err.Clear()
            End Try

            Try

                ' If the lookup fails, camara_ip_m2 stays "" and is passed that way to
                ' temp_dat_id_m2.
                camara_ip_m2 = verifica_camera_ip_m2(cuenta_mst, zona) 'verifica si existe camara ip asociada a la alarma

            Catch ex As Exception
                Err.Clear()
            End Try


            ' rs1 is closed only after the autotest step, not in the loop, so it stays open across
            ' both GoTo jumps.
            rs1 = New ADODB.RecordsetClass
            ' Rows are only read here.
            rs1.Open("select * from zonas where cuenta_mst = '" & texto_sql(cuenta_mst) & "' and num_part = '" & texto_sql(num_part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' AndAlso short-circuits, so verifica_evento runs only when Len(port) is below 3; if
            ' any test fails, the zone loop is skipped and the event falls to the idev branch
            ' below.
            If Len(port) < 3 AndAlso verifica_evento(codigo, tipo) AndAlso hora_crea = False Then 'verifica qe tenga camara asociada y que sea alarma
                ' Walks the zone rows until us_zn1_id accepts one for the event's zone; that row
                ' leaves the loop by a jump, so at most one zone is handled per event.
                Do While rs1.EOF = False

                    'activacion y activacion de zona 
                    If us_zn1_id(CInt(rs1.Fields("zona").Value.ToString), zona) Then


                        ' The field is compared as text, so only a value whose string form is
                        ' exactly "True" marks the zone inactive.
                        If rs1.Fields("inactiva").Value.ToString = "True" Then 'si es zona inactiva 
                            ' idioma picks the language of the prefix and dispatch note; any value
                            ' other than "English" gives the Spanish text.
                            If idioma = "English" Then

                                ' For example, zone description "Front door", an empty aux11 and
                                ' zona 5 give "Deactivate - Front door - (5)", written straight to
                                ' history with the current local time and date.
                                hist_dat_id(New String(13) {cuenta_mst, num_part, codigo, tipo, nom_cta, "Deactivate - " & rs1.Fields("descripcion").Value.ToString & aux11 & " - (" & zona & ")", particion, add, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", cod_admin, tiempo_serv, Nothing})

                            Else

                                hist_dat_id(New String(13) {cuenta_mst, num_part, codigo, tipo, nom_cta, "Desactivada - " & rs1.Fields("descripcion").Value.ToString & aux11 & " - (" & zona & ")", particion, add, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", cod_admin, tiempo_serv, Nothing})

                            End If

                            ' Skips notification, idev handling and GPS logging and goes to the
                            ' autotest reset, so an inactive zone leaves only its history record.
                            GoTo fue_gprs

                        Else

                            'verificacion de dispositivos deshabilitados
                            Dim rs_devshab As New ADODB.RecordsetClass
                            ' Any row in deshabilita_est whose numero equals tipo_act counts as a
                            ' disabling entry; its columns are not read.
                            rs_devshab.Open("select * from deshabilita_est where numero = '" & texto_sql(tipo_act) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                            If rs_devshab.EOF Then
                                ' Only when no disabling row exists does the event go to the
                                ' pending table, with the code shown as "codigo - (cel_pan)" and
                                ' the camera address from verifica_camera_ip_m2.
                                temp_dat_id_m2(New String(14) {cuenta_mst, particion, add, tipo, nom_cta, codigo & " - (" & cel_pan & ")", rs1.Fields("descripcion").Value.ToString & aux11 & " - (" & zona & ")", num_part, tipo_act, "A", pwd, cod_admin, tiempo_serv, camara_ip_m2, Nothing})

                            Else

                                ' When a disabling row exists, the event skips the pending table
                                ' and is written to history with the auto-dispatch note and the
                                ' zone's description.
                                If idioma = "English" Then

                                    hist_dat_id(New String(13) {cuenta_mst, num_part, codigo, tipo, nom_cta, rs1.Fields("descripcion").Value.ToString & aux11 & " - (" & zona & ")", particion, add, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", cod_admin, tiempo_serv, Nothing})

                                Else

                                    hist_dat_id(New String(13) {cuenta_mst, num_part, codigo, tipo, nom_cta, rs1.Fields("descripcion").Value.ToString & aux11 & " - (" & zona & ")", particion, add, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", cod_admin, tiempo_serv, Nothing})

                                End If

                            End If

                            ' The notification below is sent whether or not the device was
                            ' disabled.
                            rs_devshab.Close()

                            ' Each camera field is copied only when it is neither DBNull nor
                            ' empty, so missing values stay "" in cam_info.
                            If IsDBNull(rs1.Fields("url_cam").Value) = False Then

                                If rs1.Fields("url_cam").Value.ToString <> "" Then
                                    cam_info(0) = rs1.Fields("url_cam").Value.ToString

                                End If

                            End If

                            If IsDBNull(rs1.Fields("url_user").Value) = False Then

                                If rs1.Fields("url_user").Value.ToString <> "" Then
                                    cam_info(1) = rs1.Fields("url_user").Value.ToString

                                End If

                            End If

                            If IsDBNull(rs1.Fields("url_pass").Value) = False Then

                                If rs1.Fields("url_pass").Value.ToString <> "" Then
                                    cam_info(2) = rs1.Fields("url_pass").Value.ToString

                                End If

                            End If

                            'envio mensajes si hay contactos
                            '#################################################################
                            Dim cadena As String() = New String(14) {cuenta_mst, particion, add, tipo, nom_cta, codigo, rs1.Fields("descripcion").Value.ToString & aux11 & " - (" & zona & ")",
                                                             num_part, zona, lat, long3, cam_info(0), cam_info(1), cam_info(2), Nothing}

                            ' thread_sms_whats is a shared field that each event overwrites with a
                            ' new thread. This method never waits for it, so the notification runs
                            ' alongside the GPS and autotest steps; cadena carries lat and long at
                            ' indices 9 and 10 and the camera details at 11 to 13.
                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify) 'ciclo de reintentos de envio
                            thread_sms_whats.Start(cadena)

                            '#################################################################

                            GoTo fin_envio 'sale envio mensaje iterativo

                        End If

                    End If

                    ' Reached only for rows that us_zn1_id rejects.
                    rs1.MoveNext()
                Loop

            End If

            'evento generado para envio de urlrec
            If idev <> "" Then

                ' With idev set, the event's own fields go to baston_gprs; this branch itself
                ' writes no pending or history record and starts no notification.
                baston_gprs(cuenta_mst, particion, num_part, codigo, zona, idev, tipo_act, tipo, nom_cta, descripcion, add, cel_pan, pwd, cod_admin, tiempo_serv, hora_crea, timer_samba, por_html, lat, long3)

                ' ID_DISP falls back to idev so the GPS step can key gps_reg by device; for
                ' example, ID_DISP "" and idev "77" lead to a lookup by id_disp '77'.
                If ID_DISP = "" Then

                    ID_DISP = idev
                End If

            Else

                ' Fallback for when no zone matched and idev is empty: the same disabled-device
                ' test as in the loop, but the description comes from the array's descripcion, not
                ' the zones table.
                Try
                    Dim rs999 As New ADODB.RecordsetClass
                    rs999.Open("select * from deshabilita_est where numero = '" & texto_sql(tipo_act) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If rs999.EOF Then
                        temp_dat_id_m2(New String(14) {cuenta_mst, particion, add, tipo, nom_cta, codigo & " - (" & cel_pan & ")", descripcion & aux11 & " - (" & zona & ")", num_part, tipo_act, "A", pwd, cod_admin, tiempo_serv, camara_ip_m2, Nothing})

                    Else

                        If idioma = "English" Then

                            hist_dat_id(New String(13) {cuenta_mst, num_part, codigo, tipo, nom_cta, descripcion & aux11 & " - (" & zona & ")", particion, add, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", cod_admin, tiempo_serv, Nothing})

                        Else

                            hist_dat_id(New String(13) {cuenta_mst, num_part, codigo, tipo, nom_cta, descripcion & aux11 & " - (" & zona & ")", particion, add, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", cod_admin, tiempo_serv, Nothing})

                        End If

                    End If

                    rs999.Close()

                Catch ex As Exception
                    Err.Clear()
                Finally
                End Try

                'envio mensajes si hay contactos
                '#################################################################
                Dim cadena As String() = New String(14) {cuenta_mst, particion, add, tipo, nom_cta, codigo, descripcion & aux11 & " - (" & zona & ")", num_part, zona, lat, long3, cam_info(0), cam_info(1), cam_info(2), Nothing}

                ' The notification is sent even if the history or pending write above failed.
                thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify) 'ciclo de reintentos de envio
                ' cam_info is never filled on this path, so the camera slots of cadena are empty
                ' strings.
                thread_sms_whats.Start(cadena)

                '#################################################################

            End If

' Reached by the jump from an active matched zone or by falling through the idev and fallback
' branches.
fin_envio:

            'guarda registro de gps si procede
            If lat <> "" Then
                ' The gps_reg lookup and write are keyed by ID_DISP when it is set and by
                ' cuenta_mst otherwise.
                Dim rsg_ps_r As New ADODB.Recordset

                Try

                    If ID_DISP <> "" Then

                        rsg_ps_r.Open("select id_disp from gps_reg where id_disp = '" & texto_sql(ID_DISP) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Else

                        rsg_ps_r.Open("select cuenta_mst from gps_reg where cuenta_mst = '" & texto_sql(cuenta_mst) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    End If

                    ' No existing row leads to an insert; otherwise the update uses the same key
                    ' as the lookup. The updates pair columns with variables exactly as the insert
                    ' does, except prioridad, receptor and linea, which only the insert writes, so
                    ' a change to one mapping must be made in all three.
                    If rsg_ps_r.EOF Then

                        ' fecha_mon and hora_mon are class members, not array items; if Date.Parse
                        ' cannot read hora_mon or por_html, it throws into the Catch and gps_reg
                        ' is left unchanged.
                        dbs.Execute("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) values ('" & fecha_mon & "','" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "','" & texto_sql(timer_samba) & "','" & Format(Date.Parse(por_html), "HH:mm:ss") & "','" & texto_sql(particion) & "','" & texto_sql(add) & "','" & texto_sql(tipo) & "','" & texto_sql(codigo) & "','" & texto_sql(descripcion) & "','" & texto_sql(num_part) & "','" & texto_sql(cuenta_mst) & "','" & texto_sql(nom_cta) & "','" & texto_sql(long3) & "','" & texto_sql(lat) & "','" & texto_sql(cod_admin) & "','" & texto_sql(tiempo_serv) & "','" & texto_sql(ID_DISP) & "')")


                    ElseIf ID_DISP <> "" Then
                        dbs.Execute("update gps_reg set cuenta_mst = '" & texto_sql(cuenta_mst) & "',nom_cuenta = '" & texto_sql(particion) & "',num_part = '" & texto_sql(num_part) & "',particion = '" & texto_sql(add) & "', fecha = '" & fecha_mon & "',hora = '" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & texto_sql(timer_samba) & "',hora_d = '" & Format(Date.Parse(por_html), "HH:mm:ss") & "',latitud = '" & texto_sql(long3) & "',longitud = '" & texto_sql(lat) & "',tipo = '" & texto_sql(tipo) & "',codigo = '" & texto_sql(codigo) & "', descripcion = '" & texto_sql(descripcion) & "', id_disp = '" & texto_sql(ID_DISP) & "' where  id_disp = '" & texto_sql(ID_DISP) & "'")
                    Else
                        ' Without a device id, every gps_reg row with this cuenta_mst is
                        ' overwritten.
                        dbs.Execute("update gps_reg set  cuenta_mst = '" & texto_sql(cuenta_mst) & "',nom_cuenta = '" & texto_sql(particion) & "',num_part = '" & texto_sql(num_part) & "',particion = '" & texto_sql(add) & "', fecha = '" & fecha_mon & "',hora = '" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & texto_sql(timer_samba) & "',hora_d = '" & Format(Date.Parse(por_html), "HH:mm:ss") & "',latitud = '" & texto_sql(long3) & "',longitud = '" & texto_sql(lat) & "',tipo = '" & texto_sql(tipo) & "',codigo = '" & texto_sql(codigo) & "', descripcion = '" & texto_sql(descripcion) & "', id_disp = '" & texto_sql(ID_DISP) & "' where cuenta_mst = '" & texto_sql(cuenta_mst) & "'")
                    End If

                    rsg_ps_r.Close()

                Catch ex As Exception
                    Err.Clear()
                    ' Closes the lookup only if the failure left it open.
                    If rsg_ps_r.State > 0 Then rsg_ps_r.Close()
                Finally
                    rsg_ps_r = Nothing
                End Try

                ' This call sits after the Try, so the GPS history is written even when the
                ' gps_reg insert or update failed.
                hist_dat_gps(New String(15) {cuenta_mst, num_part, particion, add, por_html, timer_samba, long3, lat, codigo, tipo, descripcion, nom_cta, cod_admin, tiempo_serv, ID_DISP, Nothing})

            End If

' Every path reaches this point, including the jump from an inactive zone.
fue_gprs:

            Try

                ' Only the first matching autotest row is checked, but the update below resets
                ' every row with this cuenta_mst and num_part.
                rs_autotest.Open("select * from autotest where cuenta_mst = '" & texto_sql(cuenta_mst) & "' and num_part = '" & texto_sql(num_part) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If rs_autotest.EOF = False Then

                    If IsDBNull(rs_autotest.Fields("sincronico").Value) = False Then

                        ' A DBNull or any value other than the text "False" leaves the autotest
                        ' row as it is.
                        If rs_autotest.Fields("sincronico").Value.ToString = "False" Then

                            ' Now.ToUniversalTime.ToLocalTime comes back to local time, so temp1
                            ' becomes '0' and the start time and date are stored as local
                            ' "HH:mm:ss" and "dd/MM/yyyy" strings.
                            dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & texto_sql(cuenta_mst) & "' and num_part = '" & texto_sql(num_part) & "'")

                        End If

                    End If

                End If

                If rs_autotest IsNot Nothing Then
                    If rs_autotest.State > 0 Then
                        rs_autotest.Close()
                    End If

                End If

            Catch ex As Exception
                Err.Clear()
            Finally
                ' Once this is Nothing, the outer Catch's IsNot Nothing test skips rs_autotest.
                rs_autotest = Nothing

            End Try


            ' This is the only normal close of rs1, since the zone loop leaves it open through
            ' both jumps.
            If rs1 IsNot Nothing Then
                If rs1.State > 0 Then
                    rs1.Close()
                End If

            End If


        Catch ex As Exception
            ' Catches any error not handled inside, such as a failed zone query or baston_gprs
            ' call; open recordsets are closed and the message goes to the event log and
            ' errors_log with the account and event fields.
            Err.Clear()

            If rs1 IsNot Nothing Then
                If rs1.State > 0 Then
                    rs1.Close()
                End If

            End If

            If rs_autotest IsNot Nothing Then
                If rs_autotest.State > 0 Then
                    rs_autotest.Close()

                End If

            End If

            eventlog_control.WriteEntry("Alarm CID modulo 2 - " + ex.Message)

            errors_log(ex.Message, "Servidor - Module2.2 - hist_dat_gps" & cuenta_mst & " - " & particion & " num_part: " & num_part & " codigo: " & codigo & " particion:" & add & " descrip: " & descripcion)

        Finally


            rs1 = Nothing
            rs_autotest = Nothing

        End Try


    End Sub

    ''' <summary>
    ''' Prepares a value for use inside a quoted SQL literal. Concatenating with "" turns Nothing
    ''' into an empty string, and each single quote is doubled, so it's becomes it''s; callers add
    ''' the surrounding quotes themselves.
    ''' </summary>
    Private Function texto_sql(ByVal valor As Object) As String
        Dim texto As String = "" & valor
        Return texto.Replace("'", "''")
    End Function

End Class
