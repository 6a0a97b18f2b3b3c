' Turns one decoded alarm event into its side effects. It matches the reporting zone against the
' account's zone table, then records the event in history, queues it as an active alarm, or hands
' it to a background notification thread. It then refreshes the GPS position table and the
' account's autotest timer. alarm_CID drives the whole flow through nested branches and two GoTo
' labels, and every SQL string it builds passes its values through comillas_sql. The ADODB
' connection dbs, the idioma setting, fecha_mon, hora_mon and the thread field thread_sms_whats
' are module state that this code reads or overwrites.
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.Timers
Imports System.Threading
Imports System.Data.OleDb
Imports ADODB
Partial Module Module2_5


    ''' <summary>
    ''' Handles one event whose fields arrive by position in an Object array of at least 33
    ''' elements. Every failure after the unpacking is caught and logged here rather than raised, so
    ''' the caller cannot tell whether the event was fully stored.
    ''' </summary>
    Friend Sub alarm_CID(ByVal array_alarm_m5() As Object)
        ' These reads sit outside the Try, so an array shorter than 33 elements throws
        ' IndexOutOfRangeException straight to the caller instead of being logged.
        Dim cuenta_master As Object = array_alarm_m5(0)
        Dim num_partition As Object = array_alarm_m5(1)
        Dim codigo As Object = array_alarm_m5(2)
        Dim zone_m5 As Object = array_alarm_m5(3)
        Dim tipo As Object = array_alarm_m5(4)
        Dim prioridad As Object = array_alarm_m5(5)
        Dim descripcion As Object = array_alarm_m5(6)
        Dim nom_cuenta As Object = array_alarm_m5(7)
        Dim particion As Object = array_alarm_m5(8)
        Dim numero_disp As Object = array_alarm_m5(9)
        Dim id_baston As Object = array_alarm_m5(10)
        Dim calificador As Object = array_alarm_m5(11)
        Dim protocolo As Object = array_alarm_m5(12)
        Dim receptor As Object = array_alarm_m5(13)
        Dim linea As Object = array_alarm_m5(14)
        Dim closed_in As Object = array_alarm_m5(15)
        Dim estado_alarma As Object = array_alarm_m5(16)
        Dim fecha_dispositivo_mon As Object = array_alarm_m5(17)
        Dim hora_dispositivo As Object = array_alarm_m5(18)
        Dim longitud_ As Object = array_alarm_m5(19)
        Dim latitud_ As Object = array_alarm_m5(20)
        Dim id_dispsitivo_alarm_mon As Object = array_alarm_m5(21)
        ' The eleven dato_bosch values are used only as input to mensaje_bosch, which builds the
        ' sincronico suffix.
        Dim dato_bosch_1 As Object = array_alarm_m5(22)
        Dim dato_bosch_2 As Object = array_alarm_m5(23)
        Dim dato_bosch_3 As Object = array_alarm_m5(24)
        Dim dato_bosch_4 As Object = array_alarm_m5(25)
        Dim dato_bosch_5 As Object = array_alarm_m5(26)
        Dim dato_bosch_6 As Object = array_alarm_m5(27)
        Dim dato_bosch_7 As Object = array_alarm_m5(28)
        Dim dato_bosch_8 As Object = array_alarm_m5(29)
        Dim dato_bosch_9 As Object = array_alarm_m5(30)
        Dim dato_bosch_10 As Object = array_alarm_m5(31)
        Dim dato_bosch_11 As Object = array_alarm_m5(32)

        Dim rs_carta_div As New ADODB.Recordset
        ' Upper bound 3 gives four slots, but only 0 to 2 are used, for camera URL, user and
        ' password. They stay "" unless a matched zone row supplies values, so the generic
        ' dispatch below always sends empty camera data.
        Dim array_camara_m10(3) As String
        array_camara_m10(0) = ""
        array_camara_m10(1) = ""
        array_camara_m10(2) = ""

        Dim rs_camara_m10 As New ADODB.Recordset
        Dim temp_nom_zone As String = ""


        Dim rs_localizate_v3_v4_gps As New ADODB.Recordset
        Try
            Dim sincronico As String = ""
            Dim alarm_data() As String
            Try
                ' If mensaje_bosch fails, sincronico stays "" and descriptions get no suffix. With
                ' description "Robo", an empty suffix and zone "005", the text becomes "Robo -
                ' (005)".
                sincronico = mensaje_bosch(cuenta_master, num_partition, dato_bosch_1, dato_bosch_2, dato_bosch_3, dato_bosch_4, dato_bosch_5, dato_bosch_6, dato_bosch_7, dato_bosch_8, dato_bosch_9, dato_bosch_10, dato_bosch_11)
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                ' temp_nom_zone is passed only as the last data field of temp_dat_id_m5, and stays
                ' "" if the lookup fails.
                temp_nom_zone = verifica_camera_ip_m5(cuenta_master, zone_m5)
            Catch ex As Exception
                Err.Clear()
            End Try


            rs_carta_div = New ADODB.Recordset
            ' Opened before the status checks so the zone loop can use it. It is closed either in
            ' the cleanup after fin_gps or in the Catch.
            rs_carta_div.Open("select * from zonas where cuenta_mst = '" & comillas_sql(cuenta_master) & "' and num_part = '" & comillas_sql(num_partition) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            ' Len of Nothing is 0, so a missing status passes this test. A status of three or more
            ' characters skips zone matching and goes straight to the generic dispatch below.
            If Len(estado_alarma) < 3 Then
                If verifica_evento(codigo, tipo) Then
                    If closed_in = False Then

                        Do Until rs_carta_div.EOF

                            ' The first row accepted by us_zn1_id wins. Both of its branches leave
                            ' the loop with a GoTo, so later rows are never examined. If no row
                            ' matches, the loop ends at EOF and the generic dispatch below runs
                            ' instead.
                            If us_zn1_id(rs_carta_div.Fields("zona").Value.ToString(), zone_m5) = True Then
                                ' An inactive zone only gets a history entry: no active queue, no
                                ' notification thread. GoTo fin_gps then skips the GPS update, but
                                ' the autotest refresh still runs.
                                If rs_carta_div.Fields("inactiva").Value.ToString() = "True" Then
                                    If idioma = "English" Then
                                        ' Time and date come from two separate calls to Now. The
                                        ' array is 14 long with a trailing Nothing, the same
                                        ' layout every hist_dat_id call here uses.
                                        hist_dat_id(New String() {cuenta_master, num_partition, codigo, tipo, prioridad, "Deactivate - " & rs_carta_div.Fields("descripcion").Value.ToString() & sincronico & " - (" & zone_m5 & ")", nom_cuenta, particion, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})
                                    Else
                                        hist_dat_id(New String() {cuenta_master, num_partition, codigo, tipo, prioridad, "Desactivada - " & rs_carta_div.Fields("descripcion").Value.ToString() & sincronico & " - (" & zone_m5 & ")", nom_cuenta, particion, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})
                                    End If
                                    GoTo fin_gps
                                Else
                                    Dim rs_deshabilitar_est As New ADODB.Recordset
                                    ' A deshabilita_est row for numero_disp decides the route. No
                                    ' row queues the event through temp_dat_id_m5 with status "A";
                                    ' a row sends it to history with the automatic dispatch note.
                                    ' The notification thread starts in either case.
                                    rs_deshabilitar_est.Open("select * from deshabilita_est where numero = '" & comillas_sql(numero_disp) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If rs_deshabilitar_est.EOF Then
                                        temp_dat_id_m5(New String() {cuenta_master, nom_cuenta, particion, tipo, prioridad, codigo & " - (" & calificador & ")", rs_carta_div.Fields("descripcion").Value.ToString() & sincronico & " - (" & zone_m5 & ")", num_partition, numero_disp, "A", protocolo, receptor, linea, temp_nom_zone, Nothing})
                                    Else
                                        'ingreso a los historicos y receptora
                                        If idioma = "English" Then
                                            hist_dat_id(New String() {cuenta_master, num_partition, codigo, tipo, prioridad, rs_carta_div.Fields("descripcion").Value.ToString() & sincronico & " - (" & zone_m5 & ")", nom_cuenta, particion, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})
                                        Else
                                            hist_dat_id(New String() {cuenta_master, num_partition, codigo, tipo, prioridad, rs_carta_div.Fields("descripcion").Value.ToString() & sincronico & " - (" & zone_m5 & ")", nom_cuenta, particion, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})

                                        End If
                                    End If
                                    ' Closed here so the recordset is released before the GoTo
                                    ' below leaves the loop.
                                    rs_deshabilitar_est.Close()

                                    ' The DBNull check must come before ToString. An empty value
                                    ' leaves the slot at "".
                                    If Not IsDBNull(rs_carta_div.Fields("url_cam").Value) Then
                                        If rs_carta_div.Fields("url_cam").Value.ToString() <> "" Then
                                            array_camara_m10(0) = rs_carta_div.Fields("url_cam").Value.ToString()
                                        End If
                                    End If
                                    'ingreso de la varible de usuario
                                    If Not IsDBNull(rs_carta_div.Fields("url_user").Value) Then
                                        If rs_carta_div.Fields("url_user").Value.ToString() <> "" Then
                                            array_camara_m10(1) = rs_carta_div.Fields("url_user").Value.ToString()
                                        End If
                                    End If
                                    'ingreso de la varible de contraseña
                                    If Not IsDBNull(rs_carta_div.Fields("url_pass").Value) Then
                                        If rs_carta_div.Fields("url_pass").Value.ToString() <> "" Then
                                            array_camara_m10(2) = rs_carta_div.Fields("url_pass").Value.ToString()
                                        End If
                                    End If


                                    '  ENVIO DE STRINGS
                                    Dim thread As System.Threading.ParameterizedThreadStart = _
                                    AddressOf verifica_group_sms_mail_notify
                                    ' thread_sms_whats is a single shared field, overwritten on
                                    ' every call. Earlier threads keep running, but the field
                                    ' references only the newest one.
                                    thread_sms_whats = New System.Threading.Thread(thread)
                                    ' The argument array has 15 entries, the last Nothing, in the
                                    ' same order as alarm_data built in the generic branch, since
                                    ' both go to verifica_group_sms_mail_notify.
                                    thread_sms_whats.Start(New String() {cuenta_master, nom_cuenta, particion, tipo, prioridad, codigo, rs_carta_div.Fields("descripcion").Value.ToString() & sincronico & " - (" & zone_m5 & ")", num_partition, zone_m5, longitud_, latitud_, array_camara_m10(0), array_camara_m10(1), array_camara_m10(2), Nothing})
                                    ' Jumps past the generic dispatch to the GPS block, so a
                                    ' matched active zone is dispatched exactly once.
                                    GoTo fin_nombre_cuenta
                                End If
                            End If
                            ' Reached only for rows that did not match, because a matching row
                            ' always leaves by GoTo.
                            rs_carta_div.MoveNext()
                        Loop
                    End If
                End If
            End If


            ' In a late-bound string comparison Nothing equals "", so a missing id_baston takes
            ' the Else branch. The baston path hands everything to baston_gprs and starts no
            ' notification thread here.
            If id_baston <> "" Then
                baston_gprs(cuenta_master, nom_cuenta, num_partition, codigo, zone_m5, id_baston, numero_disp, tipo, prioridad, descripcion, particion, calificador, protocolo, receptor, linea, closed_in, fecha_dispositivo_mon, hora_dispositivo, longitud_, latitud_)
                If id_dispsitivo_alarm_mon = "" Then
                    ' With no device id, id_baston becomes the GPS key, so the gps_reg lookup
                    ' below searches by id_disp instead of by account.
                    id_dispsitivo_alarm_mon = id_baston
                End If
            Else
                ' Same disabled-device check as in the zone loop, but using the event's own
                ' descripcion, because no zone row supplied one.
                Dim rs_deshabilitar_est As New ADODB.Recordset
                rs_deshabilitar_est.Open("select * from deshabilita_est where numero = '" & comillas_sql(numero_disp) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_deshabilitar_est.EOF Then
                    temp_dat_id_m5(New String() {cuenta_master, nom_cuenta, particion, tipo, prioridad, codigo & " - (" & calificador & ")", descripcion & sincronico & " - (" & zone_m5 & ")", num_partition, numero_disp, "A", protocolo, receptor, linea, temp_nom_zone, Nothing})
                Else
                    'ingreso a los historicos y receptora
                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta_master, num_partition, codigo, tipo, prioridad, descripcion & sincronico & " - (" & zone_m5 & ")", nom_cuenta, particion, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_master, num_partition, codigo, tipo, prioridad, descripcion & sincronico & " - (" & zone_m5 & ")", nom_cuenta, particion, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})
                    End If
                End If
                rs_deshabilitar_est.Close()

                ' New String(14) has 15 elements. Index 14 stays Nothing, matching the trailing
                ' Nothing of the zone path's array.
                alarm_data = New String(14) {}
                alarm_data(0) = cuenta_master
                alarm_data(1) = nom_cuenta
                alarm_data(2) = particion
                alarm_data(3) = tipo
                alarm_data(4) = prioridad
                alarm_data(5) = codigo
                alarm_data(6) = descripcion & sincronico & " - (" & zone_m5 & ")"
                alarm_data(7) = num_partition
                alarm_data(8) = zone_m5
                alarm_data(9) = longitud_
                alarm_data(10) = latitud_
                alarm_data(11) = array_camara_m10(0)
                alarm_data(12) = array_camara_m10(1)
                alarm_data(13) = array_camara_m10(2)
                'ENVIO DE STRINGS 
                Dim thread As System.Threading.ParameterizedThreadStart = _
                 AddressOf verifica_group_sms_mail_notify
                thread_sms_whats = New System.Threading.Thread(thread)
                thread_sms_whats.Start(alarm_data)

            End If


            'fin del nombre de la cuenta
fin_nombre_cuenta:

            ' GPS data is stored only when a longitude is present; latitude is not checked.
            If longitud_ <> "" Then
                If id_dispsitivo_alarm_mon <> "" Then
                    ' The key is the device id when known, otherwise the account. The update below
                    ' uses the same key, so it hits the row this lookup found.
                    rs_localizate_v3_v4_gps.Open("select id_disp from gps_reg where id_disp = '" & comillas_sql(id_dispsitivo_alarm_mon) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                Else
                    rs_localizate_v3_v4_gps.Open("select cuenta_mst from gps_reg where cuenta_mst = '" & comillas_sql(cuenta_master) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                End If

                If rs_localizate_v3_v4_gps.EOF Then
                    ' DateTime.Parse throws on an unparsable hora_mon or hora_dispositivo, which
                    ' jumps to the Catch and skips hist_dat_gps and the autotest refresh. A parsed
                    ' "7:05:09 PM" is written as "19:05:09".
                    dbs.Execute("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) values ('" & comillas_sql(fecha_mon) & "','" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "','" & comillas_sql(fecha_dispositivo_mon) & "','" & Format(DateTime.Parse(hora_dispositivo), "HH:mm:ss") & "','" & comillas_sql(nom_cuenta) & "','" & comillas_sql(particion) & "','" & comillas_sql(tipo) & "','" & comillas_sql(codigo) & "','" & comillas_sql(descripcion) & "','" & comillas_sql(num_partition) & "','" & comillas_sql(cuenta_master) & "','" & comillas_sql(prioridad) & "','" & comillas_sql(latitud_) & "','" & comillas_sql(longitud_) & "','" & comillas_sql(receptor) & "','" & comillas_sql(linea) & "','" & comillas_sql(id_dispsitivo_alarm_mon) & "')")
                Else
                    If id_dispsitivo_alarm_mon <> "" Then
                        ' Rewrites id_disp to the value it is matched on, so the key itself does
                        ' not change.
                        dbs.Execute("update gps_reg set cuenta_mst = '" & comillas_sql(cuenta_master) & "',nom_cuenta = '" & comillas_sql(nom_cuenta) & "',num_part = '" & comillas_sql(num_partition) & "',particion = '" & comillas_sql(particion) & "', fecha = '" & comillas_sql(fecha_mon) & "',hora = '" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & comillas_sql(fecha_dispositivo_mon) & "',hora_d = '" & Format(DateTime.Parse(hora_dispositivo), "HH:mm:ss") & "',latitud = '" & comillas_sql(latitud_) & "',longitud = '" & comillas_sql(longitud_) & "',tipo = '" & comillas_sql(tipo) & "',codigo = '" & comillas_sql(codigo) & "', descripcion = '" & comillas_sql(descripcion) & "', id_disp = '" & comillas_sql(id_dispsitivo_alarm_mon) & "' where  id_disp = '" & comillas_sql(id_dispsitivo_alarm_mon) & "'")
                    Else
                        ' Keyed by account alone, this updates every gps_reg row carrying that
                        ' cuenta_mst.
                        dbs.Execute("update gps_reg set  cuenta_mst = '" & comillas_sql(cuenta_master) & "',nom_cuenta = '" & comillas_sql(nom_cuenta) & "',num_part = '" & comillas_sql(num_partition) & "',particion = '" & comillas_sql(particion) & "', fecha = '" & comillas_sql(fecha_mon) & "',hora = '" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & comillas_sql(fecha_dispositivo_mon) & "',hora_d = '" & Format(DateTime.Parse(hora_dispositivo), "HH:mm:ss") & "',latitud = '" & comillas_sql(latitud_) & "',longitud = '" & comillas_sql(longitud_) & "',tipo = '" & comillas_sql(tipo) & "',codigo = '" & comillas_sql(codigo) & "', descripcion = '" & comillas_sql(descripcion) & "', id_disp = '" & comillas_sql(id_dispsitivo_alarm_mon) & "' where cuenta_mst = '" & comillas_sql(cuenta_master) & "'")
                    End If
                End If

                rs_localizate_v3_v4_gps.Close()
                ' The GPS history entry is written after both an insert and an update.
                hist_dat_gps(New String() {cuenta_master, num_partition, nom_cuenta, particion, hora_dispositivo, fecha_dispositivo_mon, latitud_, longitud_, codigo, tipo, descripcion, prioridad, receptor, linea, id_dispsitivo_alarm_mon, Nothing})

            End If
' Also reached by the GoTo from an inactive zone, so the autotest refresh runs for every event
' that gets this far without an exception.
fin_gps:


            ' Only when the autotest row's sincronico column reads exactly "False" are temp1 reset
            ' to '0' and hor_ini and fecha set to now. "True", DBNull or a missing row leave it
            ' unchanged.
            rs_camara_m10.Open("select * from autotest where cuenta_mst = '" & comillas_sql(cuenta_master) & "' and num_part = '" & comillas_sql(num_partition) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If Not rs_camara_m10.EOF Then
                If Not IsDBNull(rs_camara_m10.Fields("sincronico").Value) Then
                    If rs_camara_m10.Fields("sincronico").Value.ToString = "False" Then
                        dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & comillas_sql(cuenta_master) & "' and num_part = '" & comillas_sql(num_partition) & "'")
                    End If
                End If
            End If

            If Not rs_camara_m10 Is Nothing Then
                ' ADODB reports a closed recordset as State 0, so only open ones are closed.
                ' rs_localizate_v3_v4_gps needs nothing here because it is closed right after its
                ' use.
                If rs_camara_m10.State > 0 Then
                    rs_camara_m10.Close()
                End If
                rs_camara_m10 = Nothing
            End If

            If Not rs_carta_div Is Nothing Then
                If rs_carta_div.State > 0 Then
                    rs_carta_div.Close()
                End If
                rs_carta_div = Nothing
            End If

        Catch ex As Exception
            ' Closes any open recordsets, then logs to the Windows event log and errors_log. The
            ' exception is not rethrown, and history rows, queue rows or a thread started before
            ' the failure are not undone.
            Err.Clear()
            If rs_localizate_v3_v4_gps IsNot Nothing AndAlso rs_localizate_v3_v4_gps.State > 0 Then rs_localizate_v3_v4_gps.Close()
            If Not rs_carta_div Is Nothing Then
                If rs_carta_div.State > 0 Then
                    rs_carta_div.Close()
                End If
                rs_carta_div = Nothing
            End If
            If Not rs_camara_m10 Is Nothing Then
                If rs_camara_m10.State > 0 Then
                    rs_camara_m10.Close()
                End If
                rs_camara_m10 = Nothing
            End If
            eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message)
            ' The context text names hist_dat_gps whatever step actually failed, followed by the
            ' account, partition, code and description.
            errors_log(ex.Message, "Servidor - Module2.5 - hist_dat_gps" & cuenta_master & " - " & nom_cuenta & " num_part: " & num_partition & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
        End Try
    End Sub

    ''' <summary>
    ''' Concatenating with "" turns Nothing into "". Doubling each single quote lets the value sit
    ''' inside a '...' SQL literal, so "O'Higgins" becomes "O''Higgins".
    ''' </summary>
    Private Function comillas_sql(ByVal valor As Object) As String
        Return CStr(valor & "").Replace("'", "''")
    End Function

End Module
