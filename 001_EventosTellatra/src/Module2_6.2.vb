Imports ADODB

Partial Module Module2_6
    ''' <summary>
    ''' Handles one event that arrives as a 33-element object array read by position, so callers
    ''' must keep indices 0 to 32 in the order unpacked below. A zone match either writes history or
    ''' queues the event with temp_dat_id_m6 and starts a notification thread. With no zone match,
    ''' the event goes to baston_gprs when usuario_id is set, and otherwise through the same
    ''' history-or-queue choice. Then gps_reg is written and the autotest timer is reset. Exceptions
    ''' raised in the body are caught and logged here, not passed to the caller.
    ''' </summary>
    Friend Sub alarm_CID(array_alarm_m6 As Object())

        ' Every element stays typed as Object, so later tests such as usuario_id <> "" and
        ' c_zona_mo_a1 = False depend on Visual Basic late-bound conversion of whatever the caller
        ' put in each slot.
        Dim cuenta_mst_r As Object = array_alarm_m6(0)
        Dim num_part_r As Object = array_alarm_m6(1)
        Dim codigo_evento As Object = array_alarm_m6(2)
        Dim zona As Object = array_alarm_m6(3)
        Dim tipo_e_r As Object = array_alarm_m6(4)
        Dim prioridad_evento As Object = array_alarm_m6(5)
        Dim descripcion_evento As Object = array_alarm_m6(6)
        Dim nom_cuenta As Object = array_alarm_m6(7)
        Dim id_part_partition As Object = array_alarm_m6(8)
        Dim usuario_idd As Object = array_alarm_m6(9)
        Dim usuario_id As Object = array_alarm_m6(10)
        Dim codigo_cr As Object = array_alarm_m6(11)
        Dim operador_disp As Object = array_alarm_m6(12)
        Dim receptor As Object = array_alarm_m6(13)
        Dim linea As Object = array_alarm_m6(14)
        Dim c_zona_mo_a1 As Object = array_alarm_m6(15)
        Dim buena_senal As Object = array_alarm_m6(16)
        Dim fecha_d1 As Object = array_alarm_m6(17)
        Dim hora_d1 As Object = array_alarm_m6(18)
        Dim longitud As Object = array_alarm_m6(19)
        Dim latitud As Object = array_alarm_m6(20)
        Dim id_disp As Object = array_alarm_m6(21)
        ' The eleven dato_bosch values are used only as arguments to mensaje_bosch, which builds
        ' the m_Sigla suffix.
        Dim dato_bosch1 As Object = array_alarm_m6(22)
        Dim dato_bosch2 As Object = array_alarm_m6(23)
        Dim dato_bosch3 As Object = array_alarm_m6(24)
        Dim dato_bosch4 As Object = array_alarm_m6(25)
        Dim dato_bosch5 As Object = array_alarm_m6(26)
        Dim dato_bosch6 As Object = array_alarm_m6(27)
        Dim dato_bosch7 As Object = array_alarm_m6(28)
        Dim dato_bosch8 As Object = array_alarm_m6(29)
        Dim dato_bosch9 As Object = array_alarm_m6(30)
        Dim dato_bosch10 As Object = array_alarm_m6(31)
        Dim dato_bosch11 As Object = array_alarm_m6(32)

        Dim rs_rec As New Recordset
        ' Slots 0 to 2 hold the camera URL, user and password from the matched zone row. They
        ' start empty, so the no-zone notification path always sends empty strings for them.
        Dim link(3) As String
        link(0) = ""
        link(1) = ""
        link(2) = ""

        Dim rs_auto_me As New Recordset


        Dim img As String = ""

        Dim rs_gps_f As New Recordset
        Try
            ' If mensaje_bosch throws, m_Sigla stays empty and every description below is built
            ' without a suffix instead of aborting the event.
            Dim m_Sigla As String = ""
            Try

                m_Sigla = mensaje_bosch(cuenta_mst_r, num_part_r, dato_bosch1, dato_bosch2, dato_bosch3, dato_bosch4, dato_bosch5, dato_bosch6, dato_bosch7, dato_bosch8, dato_bosch9, dato_bosch10, dato_bosch11)
            Catch exp_mensaje As Exception
                Err.Clear()
            End Try

            Try
                ' img stays empty when the camera lookup fails, and it is only passed along when
                ' an event is queued through temp_dat_id_m6.
                img = verifica_camera_ip_m6(cuenta_mst_r, zona)
            Catch ex_cam As Exception
                Err.Clear()
            End Try


            rs_rec = New Recordset
            ' Loads every zone row of this account and partition into a read-only cursor.
            ' texto_sql_m6 doubles quotes inside the literals.
            rs_rec.Open("select * from zonas where cuenta_mst = '" & texto_sql_m6(cuenta_mst_r) & "' and num_part = '" & texto_sql_m6(num_part_r) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            Dim zona_encontrada As Boolean = False
            Dim zona_inactiva As Boolean = False

            ' The zone search runs only when buena_senal is shorter than 3 characters,
            ' verifica_evento accepts the code and type, and c_zona_mo_a1 is False. When any test
            ' fails, zona_encontrada stays False and the event takes the no-zone branch.
            If Len(buena_senal) < 3 Then
                If verifica_evento(codigo_evento, tipo_e_r) Then
                    If c_zona_mo_a1 = False Then
                        Do While Not rs_rec.EOF
                            ' us_zn1_id decides whether the row's zone matches the event zone. The
                            ' first matching row is the only one used, because of the Exit Do
                            ' below.
                            If us_zn1_id(rs_rec("zona").Value.ToString, zona) Then
                                zona_encontrada = True
                                ' The inactiva field is compared as the text "True". An inactive
                                ' zone is written to history with a deactivated prefix and sends
                                ' no notification. zona_inactiva also makes the method skip the
                                ' GPS update.
                                If rs_rec("inactiva").Value.ToString = "True" Then
                                    zona_inactiva = True
                                    ' idioma picks the English or Spanish note. The time and date
                                    ' are the current local clock formatted as HH:mm:ss and
                                    ' dd/MM/yyyy.
                                    If idioma = "English" Then
                                        hist_dat_id(New String() {cuenta_mst_r, num_part_r, codigo_evento, tipo_e_r, prioridad_evento, "Deactivate - " & rs_rec("descripcion").Value.ToString & m_Sigla & " - (" & zona & ")", nom_cuenta, id_part_partition, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})
                                    Else
                                        hist_dat_id(New String() {cuenta_mst_r, num_part_r, codigo_evento, tipo_e_r, prioridad_evento, "Desactivada - " & rs_rec("descripcion").Value.ToString & m_Sigla & " - (" & zona & ")", nom_cuenta, id_part_partition, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})
                                    End If
                                Else
                                    Dim rs_de_e1 As New Recordset
                                    ' A row in deshabilita_est for usuario_idd means the event is
                                    ' written straight to history with the automatic-dispatch
                                    ' note. No row means it is queued with status "A" for an
                                    ' operator.
                                    rs_de_e1.Open("select * from deshabilita_est where numero = '" & texto_sql_m6(usuario_idd) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If rs_de_e1.EOF Then
                                        ' The code field combines the two codes: codigo_evento
                                        ' "130" with codigo_cr "X" becomes "130 - (X)". The
                                        ' description combines the zone row's text, m_Sigla and
                                        ' the zone, so "Front door" with an empty m_Sigla and zona
                                        ' "5" becomes "Front door - (5)".
                                        temp_dat_id_m6(New String() {cuenta_mst_r, nom_cuenta, id_part_partition, tipo_e_r, prioridad_evento, codigo_evento & " - (" & codigo_cr & ")", rs_rec("descripcion").Value.ToString & m_Sigla & " - (" & zona & ")", num_part_r, usuario_idd, "A", operador_disp, receptor, linea, img, Nothing})
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id(New String() {cuenta_mst_r, num_part_r, codigo_evento, tipo_e_r, prioridad_evento, rs_rec("descripcion").Value.ToString & m_Sigla & " - (" & zona & ")", nom_cuenta, id_part_partition, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})
                                        Else
                                            hist_dat_id(New String() {cuenta_mst_r, num_part_r, codigo_evento, tipo_e_r, prioridad_evento, rs_rec("descripcion").Value.ToString & m_Sigla & " - (" & zona & ")", nom_cuenta, id_part_partition, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})
                                        End If
                                    End If
                                    ' The notification below is started whether the event went to
                                    ' history or to the queue, as long as the zone is active.
                                    rs_de_e1.Close()

                                    ' Each URL field is copied only when it is neither DBNull nor
                                    ' empty. Otherwise its link slot keeps its initial empty
                                    ' string.
                                    If Not IsDBNull(rs_rec.Fields("url_cam").Value) Then
                                        If rs_rec.Fields("url_cam").Value.ToString <> "" Then
                                            link(0) = rs_rec.Fields("url_cam").Value.ToString
                                        End If
                                    End If
                                    If Not IsDBNull(rs_rec.Fields("url_user").Value) Then
                                        If rs_rec.Fields("url_user").Value.ToString <> "" Then
                                            link(1) = rs_rec.Fields("url_user").Value.ToString
                                        End If
                                    End If
                                    If Not IsDBNull(rs_rec.Fields("url_pass").Value) Then
                                        If rs_rec.Fields("url_pass").Value.ToString <> "" Then
                                            link(2) = rs_rec.Fields("url_pass").Value.ToString
                                        End If
                                    End If

                                    ' The notification array carries the raw zone, the coordinates
                                    ' and the three link values, and ends with a Nothing element.
                                    Dim array_sms_mail As String() = New String() {cuenta_mst_r, nom_cuenta, id_part_partition, tipo_e_r, prioridad_evento, codigo_evento, rs_rec("descripcion").Value.ToString & m_Sigla & " - (" & zona & ")", num_part_r, zona, longitud, latitud, link(0), link(1), link(2), Nothing}

                                    ' thread_sms_whats is declared outside this method and is
                                    ' overwritten on each call. This method starts the thread and
                                    ' returns without waiting for it.
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)

                                    thread_sms_whats.Start(array_sms_mail)
                                End If
                                ' Leaving the loop after the first match means later zone rows
                                ' with a matching zone are never examined.
                                Exit Do
                            End If
                            rs_rec.MoveNext()
                        Loop
                    End If
                End If
            End If

            ' This branch runs both when no zone row matched and when the zone search above was
            ' skipped entirely.
            If Not zona_encontrada Then
                If usuario_id <> "" Then
                    ' A non-empty usuario_id sends the whole event to baston_gprs instead of
                    ' history or the queue. id_disp then falls back to usuario_id, so the GPS row
                    ' below is keyed by it.
                    baston_gprs(cuenta_mst_r, nom_cuenta, num_part_r, codigo_evento, zona, usuario_id, usuario_idd, tipo_e_r, prioridad_evento, descripcion_evento, id_part_partition, codigo_cr, operador_disp, receptor, linea, c_zona_mo_a1, fecha_d1, hora_d1, longitud, latitud)
                    If id_disp = "" Then
                        id_disp = usuario_id
                    End If
                Else

                    Dim rs_de_e As New Recordset

                    ' This uses the same deshabilita_est rule as the zone path, but the
                    ' description comes from descripcion_evento in the array instead of a zone
                    ' row.
                    rs_de_e.Open("select * from deshabilita_est where numero = '" & texto_sql_m6(usuario_idd) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If rs_de_e.EOF Then
                        temp_dat_id_m6(New String() {cuenta_mst_r, nom_cuenta, id_part_partition, tipo_e_r, prioridad_evento, codigo_evento & " - (" & codigo_cr & ")", descripcion_evento & m_Sigla & " - (" & zona & ")", num_part_r, usuario_idd, "A", operador_disp, receptor, linea, img, Nothing})
                    Else
                        If idioma = "English" Then

                            hist_dat_id(New String() {cuenta_mst_r, num_part_r, codigo_evento, tipo_e_r, prioridad_evento, descripcion_evento & m_Sigla & " - (" & zona & ")", nom_cuenta, id_part_partition, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})
                        Else
                            hist_dat_id(New String() {cuenta_mst_r, num_part_r, codigo_evento, tipo_e_r, prioridad_evento, descripcion_evento & m_Sigla & " - (" & zona & ")", nom_cuenta, id_part_partition, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})
                        End If
                    End If
                    rs_de_e.Close()

                    ' link(0) to link(2) are still empty strings here.
                    Dim array_sms_mail As String() = New String() {cuenta_mst_r, nom_cuenta, id_part_partition, tipo_e_r, prioridad_evento, codigo_evento, descripcion_evento & m_Sigla & " - (" & zona & ")", num_part_r, zona, longitud, latitud, link(0), link(1), link(2), Nothing}

                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)

                    thread_sms_whats.Start(array_sms_mail)
                End If
            End If

            ' The GPS block is skipped for inactive zones and when longitud is empty. latitud is
            ' not checked.
            If Not zona_inactiva Then
                If longitud <> "" Then
                    ' gps_reg is looked up by id_disp when one is known and by account otherwise.
                    ' The insert or update chosen below follows the same key.
                    If id_disp <> "" Then
                        rs_gps_f.Open("select id_disp from gps_reg where id_disp = '" & texto_sql_m6(id_disp) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Else
                        rs_gps_f.Open("select cuenta_mst from gps_reg where cuenta_mst = '" & texto_sql_m6(cuenta_mst_r) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    End If

                    ' fecha_mon and hora_mon come from outside this method. DateTime.Parse throws
                    ' if hora_mon or hora_d1 is not a readable time, and the outer Catch then
                    ' skips the GPS history and the autotest reset.
                    If rs_gps_f.EOF Then
                        dbs.Execute("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) values ('" &
                                    fecha_mon & "','" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "','" & texto_sql_m6(fecha_d1) & "','" & Format(DateTime.Parse(hora_d1), "HH:mm:ss") & "','" & texto_sql_m6(nom_cuenta) & "','" & texto_sql_m6(id_part_partition) & "','" & texto_sql_m6(tipo_e_r) & "','" & texto_sql_m6(codigo_evento) & "','" & texto_sql_m6(descripcion_evento) &
                                    "','" & texto_sql_m6(num_part_r) & "','" & texto_sql_m6(cuenta_mst_r) & "','" & texto_sql_m6(prioridad_evento) & "','" & texto_sql_m6(latitud) & "','" & texto_sql_m6(longitud) & "','" & texto_sql_m6(receptor) & "','" & texto_sql_m6(linea) & "','" & texto_sql_m6(id_disp) & "')")
                    ElseIf id_disp <> "" Then
                        ' This path is chosen when a row exists for this device. It overwrites
                        ' account, partition, times, coordinates and event fields of every row
                        ' with this id_disp.
                        dbs.Execute("update gps_reg set cuenta_mst = '" & texto_sql_m6(cuenta_mst_r) & "',nom_cuenta = '" & texto_sql_m6(nom_cuenta) & "',num_part = '" & texto_sql_m6(num_part_r) & "',particion = '" & texto_sql_m6(id_part_partition) & "', fecha = '" & fecha_mon & "',hora = '" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" &
                                  texto_sql_m6(fecha_d1) & "',hora_d = '" & Format(DateTime.Parse(hora_d1), "HH:mm:ss") & "',latitud = '" & texto_sql_m6(latitud) & "',longitud = '" & texto_sql_m6(longitud) & "',tipo = '" & texto_sql_m6(tipo_e_r) & "',codigo = '" & texto_sql_m6(codigo_evento) & "', descripcion = '" & texto_sql_m6(descripcion_evento) & "', id_disp = '" &
                                  texto_sql_m6(id_disp) & "' where  id_disp = '" & texto_sql_m6(id_disp) & "'")
                    Else
                        ' This path is chosen when no id_disp is known. It updates every gps_reg
                        ' row of the account, whatever its partition, and writes an empty id_disp.
                        dbs.Execute("update gps_reg set  cuenta_mst = '" & texto_sql_m6(cuenta_mst_r) & "',nom_cuenta = '" & texto_sql_m6(nom_cuenta) & "',num_part = '" & texto_sql_m6(num_part_r) & "',particion = '" & texto_sql_m6(id_part_partition) & "', fecha = '" & fecha_mon & "',hora = '" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" &
                                  texto_sql_m6(fecha_d1) & "',hora_d = '" & Format(DateTime.Parse(hora_d1), "HH:mm:ss") & "',latitud = '" & texto_sql_m6(latitud) & "',longitud = '" & texto_sql_m6(longitud) & "',tipo = '" & texto_sql_m6(tipo_e_r) & "',codigo = '" & texto_sql_m6(codigo_evento) & "', descripcion = '" & texto_sql_m6(descripcion_evento) & "', id_disp = '" &
                                    texto_sql_m6(id_disp) & "' where cuenta_mst = '" & texto_sql_m6(cuenta_mst_r) & "'")
                    End If
                    rs_gps_f.Close()


                    ' hist_dat_gps is called after the insert or the update, with the device-side
                    ' time and date rather than the current clock.
                    hist_dat_gps(New String() {cuenta_mst_r, num_part_r, nom_cuenta, id_part_partition, hora_d1, fecha_d1, latitud, longitud, codigo_evento, tipo_e_r, descripcion_evento, prioridad_evento, receptor, linea, id_disp, Nothing})
                End If
            End If

            ' The autotest row is keyed by account and partition, the same pair used for the zone
            ' lookup.
            rs_auto_me.Open("select * from autotest where cuenta_mst = '" & texto_sql_m6(cuenta_mst_r) & "' and num_part = '" & texto_sql_m6(num_part_r) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If Not rs_auto_me.EOF Then
                If Not IsDBNull(rs_auto_me.Fields("sincronico").Value) Then
                    ' Only when sincronico is stored as the text "False" does an event restart the
                    ' self-test interval. It sets temp1 to '0' and sets hor_ini and fecha to the
                    ' current HH:mm:ss and dd/MM/yyyy. DBNull or any other value leaves the timer
                    ' untouched.
                    If rs_auto_me.Fields("sincronico").Value.ToString = "False" Then
                        dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & texto_sql_m6(cuenta_mst_r) & "' and num_part = '" & texto_sql_m6(num_part_r) & "'")
                    End If
                End If
            End If
            ' A State greater than zero means the ADODB recordset is still open, so Close is
            ' called only then, which avoids an error on an already closed cursor.
            If rs_auto_me IsNot Nothing Then
                If rs_auto_me.State > 0 Then rs_auto_me.Close()
                rs_auto_me = Nothing
            End If
            If rs_rec IsNot Nothing Then
                If rs_rec.State > 0 Then rs_rec.Close()
                rs_rec = Nothing
            End If


        Catch ex As Exception
            ' The cleanup repeats the normal-path closing so that rs_rec and rs_auto_me are
            ' released even when a step above failed partway.
            Err.Clear()
            If rs_gps_f IsNot Nothing AndAlso rs_gps_f.State > 0 Then rs_gps_f.Close()
            If rs_rec IsNot Nothing Then
                If rs_rec.State > 0 Then rs_rec.Close()
                rs_rec = Nothing
            End If
            If rs_auto_me IsNot Nothing Then
                If rs_auto_me.State > 0 Then rs_auto_me.Close()
                rs_auto_me = Nothing
            End If
            ' The error goes both to the service event log and to errors_log. The second message
            ' carries account, partition, code and description so the failing event can be found.
            eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message)
            errors_log(ex.Message, "Servidor - Module2.6 - hist_dat_gps" & cuenta_mst_r & " - " & nom_cuenta & " num_part: " & num_part_r & " codigo: " & codigo_evento & " particion:" & id_part_partition & " descrip: " & descripcion_evento)
        End Try

    End Sub

    ''' <summary>
    ''' Joining with "" turns Nothing into an empty string and other values into their text. Each
    ''' single quote is then doubled, so O'Brien becomes O''Brien inside the quoted SQL literals
    ''' built above.
    ''' </summary>
    Private Function texto_sql_m6(valor As Object) As String
        Dim texto As String = "" & valor
        Return texto.Replace("'", "''")
    End Function
End Module
