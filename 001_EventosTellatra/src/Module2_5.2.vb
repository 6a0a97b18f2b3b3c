Imports ADODB
Partial Module Module2_5

    ''' <summary>
    ''' Handles one decoded alarm that arrives as a positional array of at least 33 slots. Every
    ''' index below is fixed, so callers must fill the slots in exactly this order. The method
    ''' builds an auto-test suffix and a camera message first. It then either matches the event to a
    ''' configured zone row or falls back to the incoming description, and queues or logs the event.
    ''' Along the way it starts a notification thread, stores the GPS position and resets the
    ''' auto-test timer. Any exception ends processing at that point: recordsets are closed and the
    ''' message goes to the event log and the error log.
    ''' </summary>
    Friend Sub alarm_CID(ByVal array_alarm_m5() As Object)
        Dim cuenta_mst As Object = array_alarm_m5(0)
        Dim num_part As Object = array_alarm_m5(1)
        Dim codigo As Object = array_alarm_m5(2)
        Dim zona As Object = array_alarm_m5(3)
        Dim tipo As Object = array_alarm_m5(4)
        Dim prioridad As Object = array_alarm_m5(5)
        Dim descrip As Object = array_alarm_m5(6)
        Dim nom_cuenta As Object = array_alarm_m5(7)
        Dim particion As Object = array_alarm_m5(8)
        Dim telefono As Object = array_alarm_m5(9)
        Dim and_zn As Object = array_alarm_m5(10)
        Dim usuario As Object = array_alarm_m5(11)
        Dim km As Object = array_alarm_m5(12)
        Dim receptor As Object = array_alarm_m5(13)
        Dim linea As Object = array_alarm_m5(14)
        Dim check_zn As Object = array_alarm_m5(15)
        Dim direc As Object = array_alarm_m5(16)
        Dim fecha_d As Object = array_alarm_m5(17)
        Dim hora_d As Object = array_alarm_m5(18)
        Dim longitud As Object = array_alarm_m5(19)
        Dim latitud As Object = array_alarm_m5(20)
        Dim name_zona As Object = array_alarm_m5(21)
        Dim dato_1 As Object = array_alarm_m5(22)
        Dim dato_2 As Object = array_alarm_m5(23)
        Dim dato_3 As Object = array_alarm_m5(24)
        Dim dato_4 As Object = array_alarm_m5(25)
        Dim key_1 As Object = array_alarm_m5(26)
        Dim key_2 As Object = array_alarm_m5(27)
        Dim key_3 As Object = array_alarm_m5(28)
        Dim key_4 As Object = array_alarm_m5(29)
        Dim d1 As Object = array_alarm_m5(30)
        Dim r1 As Object = array_alarm_m5(31)
        Dim res As Object = array_alarm_m5(32)
        ' Doubles single quotes so a value can sit inside a quoted SQL literal, and concatenating
        ' with an empty string turns Nothing into an empty string; for example O'Brien becomes
        ' O''Brien.
        Dim texto_sql As Func(Of Object, String) = Function(valor As Object) Replace("" & valor, "'", "''")
        'objeto
        Dim rs_con As New Recordset
        ' The array has four slots, 0 to 3, but only 0 to 2 are used. They stay empty unless a
        ' matched, active zone row supplies camera values, so the fallback path below always sends
        ' them empty.
        Dim zn_url(3) As String
        zn_url(0) = "" 'url camara
        zn_url(1) = "" 'usuario camara
        zn_url(2) = "" 'password camara

        ' Declared outside the Try so that the Catch block can close it too.
        Dim rs_zn_autoTest As New ADODB.Recordset, msg_cam As String = ""
        Dim sp_r As New ADODB.Recordset
        Try
            Dim msg_autoTest As String = ""
            Try
                ' If this call fails, msg_autoTest stays empty and descriptions are built without
                ' the suffix; processing continues.
                msg_autoTest = mensaje_bosch(cuenta_mst, num_part, dato_1, dato_2, dato_3, dato_4, key_1, key_2, key_3, key_4, d1, r1, res)
            Catch ex As Exception
                Err.Clear()
            End Try
            'rutina para buscar imagenes de camara
            Try
                ' If the camera lookup fails, msg_cam stays empty. The value is only passed on in
                ' operator-queue rows.
                msg_cam = verifica_camera_ip_m5(cuenta_mst, zona)
            Catch ex As Exception
                Err.Clear()
            End Try

            rs_con = New Recordset
            ' Loads every zone row for this account and partition. The rows are scanned one by one
            ' below until one matches the incoming zone.
            rs_con.Open("select * from zonas where cuenta_mst = '" & texto_sql(cuenta_mst) & "' and num_part = '" & texto_sql(num_part) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' zona_atendida records that a zone row was found and handled, which skips the
            ' fallback below. saltar_gps is set only for a deactivated zone and suppresses GPS
            ' storage.
            Dim zona_atendida As Boolean = False, saltar_gps As Boolean = False
            ' Zone matching runs only when direc is shorter than 3 characters, verifica_evento
            ' accepts the code and type, and check_zn is False. Every other case, and a scan with
            ' no matching row, goes to the fallback.
            If Len(direc) < 3 Then
                If verifica_evento(codigo, tipo) = True Then
                    If check_zn = False Then
                        While rs_con.EOF = False
                            ' The first row for which us_zn1_id returns True wins, and Exit While
                            ' stops the scan there.
                            If us_zn1_id(rs_con("zona").Value.ToString, zona) = True Then
                                ' The flag is compared as the string "True". A deactivated zone
                                ' goes straight to history with a prefix: it gets no
                                ' operator-queue row and no notification thread.
                                If rs_con("inactiva").Value.ToString = "True" Then 'verifica si zona esta desactivada - 21/11/2017
                                    If idioma = "English" Then
                                        ' Times come from the local clock as HH:mm:ss and
                                        ' dd/MM/yyyy. Note that hist_dat_id takes its fields in a
                                        ' different order from temp_dat_id_m5.
                                        hist_dat_id(New String() {cuenta_mst, num_part, codigo, tipo, prioridad, "Deactivate - " & rs_con("descripcion").Value.ToString & msg_autoTest & " - (" & zona & ")", nom_cuenta, particion, Format(Date.Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Date.Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})
                                    Else
                                        hist_dat_id(New String() {cuenta_mst, num_part, codigo, tipo, prioridad, "Desactivada - " & rs_con("descripcion").Value.ToString & msg_autoTest & " - (" & zona & ")", nom_cuenta, particion, Format(Date.Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Date.Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})
                                    End If
                                    saltar_gps = True
                                Else
                                    Dim rs_estado As New ADODB.Recordset
                                    ' A row in deshabilita_est for the caller's number diverts the
                                    ' event to history with the automatic-dispatch text instead of
                                    ' the operator queue. The notification thread starts in both
                                    ' cases.
                                    rs_estado.Open("select * from deshabilita_est where numero = '" & texto_sql(telefono) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If rs_estado.EOF Then
                                        ' Queues the event using the zone row's description rather
                                        ' than descrip. For example, with codigo E130, usuario
                                        ' 001, zona 005 and the description Front door, this
                                        ' yields "E130 - (001)" and "Front door" plus the suffix
                                        ' plus " - (005)".
                                        temp_dat_id_m5(New String() {cuenta_mst, nom_cuenta, particion, tipo, prioridad, codigo & " - (" & usuario & ")", rs_con("descripcion").Value.ToString & msg_autoTest & " - (" & zona & ")", num_part, telefono, "A", km, receptor, linea, msg_cam, Nothing})
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id(New String() {cuenta_mst, num_part, codigo, tipo, prioridad, rs_con("descripcion").Value.ToString & msg_autoTest & " - (" & zona & ")", nom_cuenta, particion, Format(Date.Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Date.Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})
                                        Else
                                            hist_dat_id(New String() {cuenta_mst, num_part, codigo, tipo, prioridad, rs_con("descripcion").Value.ToString & msg_autoTest & " - (" & zona & ")", nom_cuenta, particion, Format(Date.Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Date.Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})
                                        End If
                                    End If
                                    rs_estado.Close()
                                    ' Each camera field is copied only when it is neither NULL nor
                                    ' empty; otherwise that slot keeps its empty default.
                                    If IsDBNull(rs_con("url_cam").Value) = False AndAlso rs_con("url_cam").Value.ToString <> "" Then
                                        zn_url(0) = rs_con("url_cam").Value.ToString
                                    End If
                                    If IsDBNull(rs_con("url_user").Value) = False AndAlso rs_con("url_user").Value.ToString <> "" Then
                                        zn_url(1) = rs_con("url_user").Value.ToString
                                    End If
                                    If IsDBNull(rs_con("url_pass").Value) = False AndAlso rs_con("url_pass").Value.ToString <> "" Then
                                        zn_url(2) = rs_con("url_pass").Value.ToString
                                    End If
                                    Dim arrayZonas() As String = {cuenta_mst, nom_cuenta, particion, tipo, prioridad, codigo, rs_con("descripcion").Value.ToString & msg_autoTest & " - (" & zona & ")", num_part, zona, longitud, latitud, zn_url(0), zn_url(1), zn_url(2), Nothing}
                                    ' The thread is started and never awaited, so notifications
                                    ' run alongside the rest of this method. The thread_sms_whats
                                    ' field is overwritten on every call.
                                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(arrayZonas)
                                End If
                                zona_atendida = True
                                Exit While
                            End If
                            rs_con.MoveNext()
                        End While
                    End If
                End If
            End If

            ' The fallback runs when zone matching was skipped or no zone row matched. A
            ' deactivated zone counts as handled, so it never reaches this block.
            If zona_atendida = False Then 'direccionamiento de eventos a estaciones
                If and_zn <> "" Then
                    ' A non-empty and_zn hands the whole event to baston_gprs. If name_zona is
                    ' empty it takes and_zn, so the GPS row below is keyed by that id.
                    baston_gprs(cuenta_mst, nom_cuenta, num_part, codigo, zona, and_zn, telefono, tipo, prioridad, descrip, particion, usuario, km, receptor, linea, check_zn, fecha_d, hora_d, longitud, latitud)
                    If name_zona = "" Then
                        name_zona = and_zn
                    End If
                Else
                    Dim rs_estado As New ADODB.Recordset
                    ' Same disabled-number check as in the zone path, but the text is built from
                    ' the incoming descrip because no zone row was matched.
                    rs_estado.Open("select * from deshabilita_est where numero = '" & texto_sql(telefono) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If rs_estado.EOF Then
                        temp_dat_id_m5(New String() {cuenta_mst, nom_cuenta, particion, tipo, prioridad, codigo & " - (" & usuario & ")", descrip & msg_autoTest & " - (" & zona & ")", num_part, telefono, "A", km, receptor, linea, msg_cam, Nothing})
                    Else
                        If idioma = "English" Then
                            hist_dat_id(New String() {cuenta_mst, num_part, codigo, tipo, prioridad, descrip & msg_autoTest & " - (" & zona & ")", nom_cuenta, particion, Format(Date.Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Date.Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})
                        Else
                            hist_dat_id(New String() {cuenta_mst, num_part, codigo, tipo, prioridad, descrip & msg_autoTest & " - (" & zona & ")", nom_cuenta, particion, Format(Date.Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Date.Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})
                        End If
                    End If
                    rs_estado.Close()
                    ' This notification's camera slots are always empty.
                    Dim arrayZonas() As String = {cuenta_mst, nom_cuenta, particion, tipo, prioridad, codigo, descrip & msg_autoTest & " - (" & zona & ")", num_part, zona, longitud, latitud, zn_url(0), zn_url(1), zn_url(2), Nothing}
                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(arrayZonas)
                End If
            End If

            ' Position data is stored only for events that were not deactivated and that carry a
            ' non-empty longitud, whichever path handled them.
            If saltar_gps = False Then
                If longitud <> "" Then
                    ' Rows are keyed by name_zona (the device id) when one is present, and by
                    ' account otherwise. The lookup decides between an insert and an update.
                    If name_zona <> "" Then
                        sp_r.Open("select id_disp from gps_reg where id_disp = '" & texto_sql(name_zona) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Else
                        sp_r.Open("select cuenta_mst from gps_reg where cuenta_mst = '" & texto_sql(cuenta_mst) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    End If

                    If sp_r.EOF Then 'si la cuenta no existe - se inserta
                        ' fecha_mon and hora_mon are not parameters of this method. If Date.Parse
                        ' cannot read hora_mon or hora_d, it throws. The outer Catch then takes
                        ' over, and neither the GPS history nor the auto-test reset is written.
                        dbs.Execute("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) values ('" & texto_sql(fecha_mon) & "','" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "','" & texto_sql(fecha_d) & "','" & Format(Date.Parse(hora_d), "HH:mm:ss") & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip) & "','" & texto_sql(num_part) & "','" & texto_sql(cuenta_mst) & "','" & texto_sql(prioridad) & "','" & texto_sql(latitud) & "','" & texto_sql(longitud) & "','" & texto_sql(receptor) & "','" & texto_sql(linea) & "','" & texto_sql(name_zona) & "')")
                    Else
                        If name_zona <> "" Then 'si existe la est id_disp
                            ' Matching on id_disp rewrites every column, including the account, so
                            ' the row always reflects the latest account that reported this
                            ' device.
                            dbs.Execute("update gps_reg set cuenta_mst = '" & texto_sql(cuenta_mst) & "',nom_cuenta = '" & texto_sql(nom_cuenta) & "',num_part = '" & texto_sql(num_part) & "',particion = '" & texto_sql(particion) & "', fecha = '" & texto_sql(fecha_mon) & "',hora = '" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & texto_sql(fecha_d) & "',hora_d = '" & Format(Date.Parse(hora_d), "HH:mm:ss") & "',latitud = '" & texto_sql(latitud) & "',longitud = '" & texto_sql(longitud) & "',tipo = '" & texto_sql(tipo) & "',codigo = '" & texto_sql(codigo) & "', descripcion = '" & texto_sql(descrip) & "', id_disp = '" & texto_sql(name_zona) & "' where  id_disp = '" & texto_sql(name_zona) & "'")
                        Else 'si la estacion existe
                            ' Without a device id, the update applies to every gps_reg row of this
                            ' account and writes an empty id_disp.
                            dbs.Execute("update gps_reg set  cuenta_mst = '" & texto_sql(cuenta_mst) & "',nom_cuenta = '" & texto_sql(nom_cuenta) & "',num_part = '" & texto_sql(num_part) & "',particion = '" & texto_sql(particion) & "', fecha = '" & texto_sql(fecha_mon) & "',hora = '" & Format(Date.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & texto_sql(fecha_d) & "',hora_d = '" & Format(Date.Parse(hora_d), "HH:mm:ss") & "',latitud = '" & texto_sql(latitud) & "',longitud = '" & texto_sql(longitud) & "',tipo = '" & texto_sql(tipo) & "',codigo = '" & texto_sql(codigo) & "', descripcion = '" & texto_sql(descrip) & "', id_disp = '" & texto_sql(name_zona) & "' where cuenta_mst = '" & texto_sql(cuenta_mst) & "'")
                        End If
                    End If
                    sp_r.Close()
                    ' Position history is appended after every insert or update, so gps_reg keeps
                    ' the latest position while this log keeps each report.
                    hist_dat_gps(New String() {cuenta_mst, num_part, nom_cuenta, particion, hora_d, fecha_d, latitud, longitud, codigo, tipo, descrip, prioridad, receptor, linea, name_zona, Nothing})
                End If
            End If
            ' Runs for every event that gets this far, including deactivated zones. Any alarm from
            ' the account and partition therefore restarts the periodic test window.
            rs_zn_autoTest.Open("select * from autotest where cuenta_mst = '" & texto_sql(cuenta_mst) & "' and num_part = '" & texto_sql(num_part) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If rs_zn_autoTest.EOF = False Then
                If IsDBNull(rs_zn_autoTest("sincronico").Value) = False Then
                    ' Only rows whose sincronico is the string "False" are reset: temp1 goes back
                    ' to '0' and hor_ini and fecha are set to now. Rows where it is NULL or True
                    ' are left unchanged.
                    If rs_zn_autoTest("sincronico").Value.ToString = "False" Then
                        dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Date.Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Date.Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & texto_sql(cuenta_mst) & "' and num_part = '" & texto_sql(num_part) & "'")
                    End If
                End If
            End If

            If rs_zn_autoTest IsNot Nothing Then
                ' State greater than zero means the recordset is open. Closing only then avoids an
                ' error on a recordset that was never opened.
                If rs_zn_autoTest.State > 0 Then rs_zn_autoTest.Close()
                rs_zn_autoTest = Nothing
            End If
            If rs_con IsNot Nothing Then
                If rs_con.State > 0 Then rs_con.Close()
                rs_con = Nothing
            End If
        Catch ex As Exception
            ' Closes all three recordsets, GPS included. It then records the exception text with the
            ' account, partition, code and description, so that a failed alarm can be traced.
            Err.Clear()
            If sp_r IsNot Nothing AndAlso sp_r.State > 0 Then sp_r.Close()
            If rs_con IsNot Nothing Then
                If rs_con.State > 0 Then rs_con.Close()
                rs_con = Nothing
            End If
            If rs_zn_autoTest IsNot Nothing Then
                If rs_zn_autoTest.State > 0 Then rs_zn_autoTest.Close()
                rs_zn_autoTest = Nothing
            End If
            eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message)
            errors_log(ex.Message, "Servidor - Module2.5 - hist_dat_gps" & cuenta_mst & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
        End Try
    End Sub

End Module
