Imports System.Data.OleDb
Imports System.Threading
Imports System.Net.Mail
Imports System.IO.StringWriter
Imports ADODB
Partial Module Module2_3
    ''' <summary>
    ''' Routes one alarm event, passed as a 33-slot Object array, to either the operator queue or
    ''' the history log, then starts a notification thread, records any GPS position and restarts
    ''' the client's self-test timer. The event is first matched against the rows of the zonas table
    ''' for its account and partition. A matching zone that is marked inactive is logged to history
    ''' and only the self-test step runs. A matching active zone is queued, or logged when the
    ''' receiver is listed in deshabilita_est, and it also starts the notification thread. When no
    ''' zone matches, or matching is skipped, the generic branch handles the event: through
    ''' baston_gprs when tipo_bosch is set, or else by queueing or logging and notifying. Any
    ''' exception ends processing and is written to the event log and to errors_log.
    ''' </summary>
    Friend Sub alarm_CID(ByVal array_alarm_m3() As Object)
        ' Slot positions are fixed, so the caller must fill all 33 slots in this order. A shorter
        ' array throws IndexOutOfRangeException here, before the Try block.
        Dim cod_cuenta = array_alarm_m3(0)
        Dim num_part = array_alarm_m3(1)
        Dim codigo = array_alarm_m3(2)
        Dim zona = array_alarm_m3(3)
        Dim tipo = array_alarm_m3(4)
        Dim prioridad = array_alarm_m3(5)
        Dim descrip = array_alarm_m3(6)
        Dim nom_cuenta = array_alarm_m3(7)
        Dim particion = array_alarm_m3(8)
        Dim receptor = array_alarm_m3(9)
        Dim tipo_bosch = array_alarm_m3(10)
        Dim tipo_prioridad = array_alarm_m3(11)
        Dim zona_real = array_alarm_m3(12)
        Dim num_receptor = array_alarm_m3(13)
        Dim linea = array_alarm_m3(14)
        Dim temp1 = array_alarm_m3(15)
        Dim creado = array_alarm_m3(16)
        Dim fecha_multi = array_alarm_m3(17)
        Dim hora_multi = array_alarm_m3(18)
        Dim longitud = array_alarm_m3(19)
        Dim latitud = array_alarm_m3(20)
        Dim id_disp = array_alarm_m3(21)
        ' Slots 22 to 32 are only used to build msg_bosch.
        Dim particion2 = array_alarm_m3(22)
        Dim particion3 = array_alarm_m3(23)
        Dim particion4 = array_alarm_m3(24)
        Dim particion5 = array_alarm_m3(25)
        Dim particion6 = array_alarm_m3(26)
        Dim particion7 = array_alarm_m3(27)
        Dim particion8 = array_alarm_m3(28)
        Dim particion9 = array_alarm_m3(29)
        Dim particion10 = array_alarm_m3(30)
        Dim particion11 = array_alarm_m3(31)
        Dim particion12 = array_alarm_m3(32)
        Dim rs As New ADODB.Recordset
        ' Holds the camera URL, user and password taken from a matched active zone. Each entry
        ' stays "" unless the zone has a non-empty value for it.
        Dim array_zone_pas(3) As String
        array_zone_pas(0) = ""
        array_zone_pas(1) = ""
        array_zone_pas(2) = ""
        Dim rs1 As New ADODB.Recordset
        Dim mensaje_part As String = ""
        Dim rs_2 As New ADODB.Recordset
        Try
            Dim msg_bosch As String = ""
            ' Each helper has its own Try, so a failure leaves its text as "" and the event is
            ' still processed.
            Try
                msg_bosch = mensaje_bosch(cod_cuenta, num_part, particion2, particion3, particion4, particion5, particion6, particion7, particion8, particion9, particion10, particion11, particion12)
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                mensaje_part = verifica_camera_ip_m3(cod_cuenta, zona)
            Catch ex As Exception
                Err.Clear()
            End Try
            rs = New ADODB.Recordset
            ' Loads every zone of this account and partition. If nothing matches in the loop
            ' below, the recordset is only used to be closed at the end.
            rs.Open("select * from zonas where cuenta_mst = '" & sql_txt_m23(cod_cuenta) & "' and num_part = '" & sql_txt_m23(num_part) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' Zone matching runs only when creado is shorter than three characters (Nothing and ""
            ' count as 0), verifica_evento accepts the code and type, and temp1 is False. Any
            ' other event skips straight to the generic branch.
            If Len(creado) < 3 Then
                If verifica_evento(codigo, tipo) = True Then
                    If temp1 = False Then
                        Do While Not rs.EOF
                            ' Compares the zone number of each row with the event's zona. The
                            ' first row where us_zn1_id returns True decides the outcome, because
                            ' both of its branches leave the loop with GoTo.
                            If us_zn1_id(CInt(rs.Fields("zona").Value.ToString), zona) = True Then
                                ' The flag is compared as text, so the field must convert to
                                ' exactly "True" for the zone to count as inactive.
                                If rs.Fields("inactiva").Value.ToString = "True" Then
                                    If idioma = "English" Then
                                        hist_dat_id(cod_cuenta, num_part, codigo, tipo, prioridad, "Deactivate - " & rs.Fields("descripcion").Value.ToString & msg_bosch & " - (" & zona & ")", nom_cuenta, particion, Format(Date.Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Date.Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", num_receptor, linea)
                                    Else
                                        hist_dat_id(cod_cuenta, num_part, codigo, tipo, prioridad, "Desactivada - " & rs.Fields("descripcion").Value.ToString & msg_bosch & " - (" & zona & ")", nom_cuenta, particion, Format(Date.Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Date.Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", num_receptor, linea)
                                    End If
                                    ' Inactive zones skip both the generic branch and the GPS
                                    ' step; only the self-test reset still runs.
                                    GoTo verifica_autotest
                                Else
                                    Dim rs_1 As New ADODB.Recordset
                                    ' If the receiver number has a row in deshabilita_est, the
                                    ' event goes to history with the automatic-dispatch note
                                    ' instead of the operator queue, in English or Spanish
                                    ' depending on idioma.
                                    rs_1.Open("select * from deshabilita_est where numero = '" & sql_txt_m23(receptor) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If rs_1.EOF Then
                                        temp_dat_id_m3(cod_cuenta, nom_cuenta, particion, tipo, prioridad, codigo & " - (" & tipo_prioridad & ")", rs.Fields("descripcion").Value.ToString & msg_bosch & " - (" & zona & ")", num_part, receptor, "A", zona_real, num_receptor, linea, mensaje_part)
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id(cod_cuenta, num_part, codigo, tipo, prioridad, rs.Fields("descripcion").Value.ToString & msg_bosch & " - (" & zona & ")", nom_cuenta, particion, Format(Date.Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Date.Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", num_receptor, linea)
                                        Else
                                            hist_dat_id(cod_cuenta, num_part, codigo, tipo, prioridad, rs.Fields("descripcion").Value.ToString & msg_bosch & " - (" & zona & ")", nom_cuenta, particion, Format(Date.Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Date.Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", num_receptor, linea)
                                        End If
                                    End If
                                    rs_1.Close()
                                    ' A DBNull check comes before ToString, so a missing column
                                    ' value leaves the entry as "".
                                    If IsDBNull(rs.Fields("url_cam").Value) = False Then
                                        If rs.Fields("url_cam").Value.ToString <> "" Then
                                            array_zone_pas(0) = rs.Fields("url_cam").Value.ToString
                                        End If
                                    End If
                                    If IsDBNull(rs.Fields("url_user").Value) = False Then
                                        If rs.Fields("url_user").Value.ToString <> "" Then
                                            array_zone_pas(1) = rs.Fields("url_user").Value.ToString
                                        End If
                                    End If
                                    If IsDBNull(rs.Fields("url_pass").Value) = False Then
                                        If rs.Fields("url_pass").Value.ToString <> "" Then
                                            array_zone_pas(2) = rs.Fields("url_pass").Value.ToString
                                        End If
                                    End If
                                    ' Notification payload: account, name, partition, type,
                                    ' priority, code, the zone text with msg_bosch, partition
                                    ' number, zone, longitude, latitude, then camera URL, user and
                                    ' password, and a trailing Nothing.
                                    ' verifica_group_sms_mail_notify runs on its own thread, so
                                    ' this method does not wait for the send. thread_sms_whats is
                                    ' overwritten on every event.
                                    Dim array_send_notification() As String = {cod_cuenta, nom_cuenta, particion, tipo, prioridad, codigo, rs.Fields("descripcion").Value.ToString & msg_bosch & " - (" & zona & ")", num_part, zona, longitud, latitud, array_zone_pas(0), array_zone_pas(1), array_zone_pas(2), Nothing}
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(array_send_notification)
                                    ' Jumps past the generic branch, so a matched active zone is
                                    ' never queued a second time.
                                    GoTo registro_gps
                                End If
                            End If
                            rs.MoveNext()
                        Loop
                    End If
                End If
            End If
            '*********************************************************************************************************************************************
            If tipo_bosch <> "" Then
                baston_gprs(cod_cuenta, nom_cuenta, num_part, codigo, zona, tipo_bosch, receptor, tipo, prioridad, descrip, particion, tipo_prioridad,
                            zona_real, num_receptor, linea, temp1, fecha_multi, hora_multi, longitud, latitud)
                ' If no device id was supplied, tipo_bosch becomes the key used for the gps_reg
                ' lookup below.
                If id_disp = "" Then
                    id_disp = tipo_bosch
                End If
            Else
                ' Same receiver check as in the zone branch, but the event's own descrip is used
                ' instead of a zone description.
                Dim rs_1 As New ADODB.Recordset
                rs_1.Open("select * from deshabilita_est where numero = '" & sql_txt_m23(receptor) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_1.EOF Then
                    temp_dat_id_m3(cod_cuenta, nom_cuenta, particion, tipo, prioridad, codigo & " - (" & tipo_prioridad & ")", descrip & msg_bosch & " - (" & zona & ")", num_part, receptor, "A", zona_real, num_receptor, linea, mensaje_part)
                Else
                    If idioma = "English" Then
                        hist_dat_id(cod_cuenta, num_part, codigo, tipo, prioridad, descrip & msg_bosch & " - (" & zona & ")", nom_cuenta, particion, Format(Date.Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Date.Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", num_receptor, linea)
                    Else
                        hist_dat_id(cod_cuenta, num_part, codigo, tipo, prioridad, descrip & msg_bosch & " - (" & zona & ")", nom_cuenta, particion, Format(Date.Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Date.Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", num_receptor, linea)
                    End If
                End If
                rs_1.Close()
                ' The camera entries here are always "", because they are only filled in the zone
                ' branch, which jumps past this point.
                Dim array_send_notification() As String = {cod_cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descrip & msg_bosch & " - (" & zona & ")", num_part, zona, longitud, latitud, array_zone_pas(0), array_zone_pas(1), array_zone_pas(2), Nothing}
                thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                thread_sms_whats.Start(array_send_notification)
            End If
registro_gps:
            ' The GPS step runs only when a longitude came with the event. Latitude is not
            ' checked.
            If longitud <> "" Then
                ' The lookup key is the device id when there is one, or otherwise the account.
                ' With id_disp "", one row per account is kept and overwritten.
                If id_disp <> "" Then
                    rs_2.Open("select id_disp from gps_reg where id_disp = '" & sql_txt_m23(id_disp) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                Else
                    rs_2.Open("select cuenta_mst from gps_reg where cuenta_mst = '" & sql_txt_m23(cod_cuenta) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                End If
                If rs_2.EOF = True Then
                    ' The receive time (fecha_mon, hora_mon) and the device time (fecha_multi,
                    ' hora_multi) are stored side by side. DateTime.Parse throws on a time it
                    ' cannot parse, and the outer Catch then skips the self-test reset.
                    dbs.Execute("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) " &
                            "values ('" & sql_txt_m23(fecha_mon) & "','" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "','" & sql_txt_m23(fecha_multi) & "','" & Format(DateTime.Parse(hora_multi), "HH:mm:ss") & "','" & sql_txt_m23(nom_cuenta) & "','" & sql_txt_m23(particion) &
                            "','" & sql_txt_m23(tipo) & "','" & sql_txt_m23(codigo) & "','" & sql_txt_m23(descrip) & "','" & sql_txt_m23(num_part) & "','" & sql_txt_m23(cod_cuenta) & "','" & sql_txt_m23(prioridad) & "','" & sql_txt_m23(latitud) & "','" & sql_txt_m23(longitud) &
                            "','" & sql_txt_m23(num_receptor) & "','" & sql_txt_m23(linea) & "','" & sql_txt_m23(id_disp) & "')")
                Else
                    If id_disp <> "" Then
                        ' Updates the row matched by device id, which also moves that device to
                        ' the current account and partition.
                        dbs.Execute("update gps_reg set cuenta_mst = '" & sql_txt_m23(cod_cuenta) & "',nom_cuenta = '" & sql_txt_m23(nom_cuenta) & "',num_part = '" & sql_txt_m23(num_part) & "',particion = '" & sql_txt_m23(particion) & "', fecha = '" & sql_txt_m23(fecha_mon) &
                                    "',hora = '" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & sql_txt_m23(fecha_multi) & "',hora_d = '" & Format(DateTime.Parse(hora_multi), "HH:mm:ss") &
                                    "',latitud = '" & sql_txt_m23(latitud) & "',longitud = '" & sql_txt_m23(longitud) & "',tipo = '" & sql_txt_m23(tipo) & "',codigo = '" & sql_txt_m23(codigo) & "', descripcion = '" & sql_txt_m23(descrip) & "', id_disp = '" & sql_txt_m23(id_disp) & "' where  id_disp = '" & sql_txt_m23(id_disp) & "'")
                    Else
                        ' Keyed by account, so every gps_reg row of this account is overwritten
                        ' with this position.
                        dbs.Execute("update gps_reg set  cuenta_mst = '" & sql_txt_m23(cod_cuenta) & "',nom_cuenta = '" & sql_txt_m23(nom_cuenta) & "',num_part = '" & sql_txt_m23(num_part) & "',particion = '" & sql_txt_m23(particion) & "', fecha = '" & sql_txt_m23(fecha_mon) &
                                    "',hora = '" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & sql_txt_m23(fecha_multi) & "',hora_d = '" & Format(DateTime.Parse(hora_multi), "HH:mm:ss") &
                                    "',latitud = '" & sql_txt_m23(latitud) & "',longitud = '" & sql_txt_m23(longitud) & "',tipo = '" & sql_txt_m23(tipo) & "',codigo = '" & sql_txt_m23(codigo) & "', descripcion = '" & sql_txt_m23(descrip) & "', id_disp = '" & sql_txt_m23(id_disp) & "' where cuenta_mst = '" & sql_txt_m23(cod_cuenta) & "'")
                    End If
                End If
                rs_2.Close()
                ' Each position also gets its own history entry, whether a row was inserted or
                ' updated above.
                hist_dat_gps(cod_cuenta, num_part, nom_cuenta, particion, hora_multi, fecha_multi, latitud, longitud, codigo, tipo, descrip, prioridad, num_receptor, linea, id_disp)
            End If
verifica_autotest:
            ' Every event path ends here, including the inactive-zone jump, unless an exception
            ' was thrown earlier.
            rs1.Open("select * from autotest where cuenta_mst = '" & sql_txt_m23(cod_cuenta) & "' and num_part = '" & sql_txt_m23(num_part) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If rs1.EOF = False Then
                If Not IsDBNull(rs1.Fields("sincronico").Value) Then
                    Dim estado = rs1.Fields("sincronico").Value.ToString
                    ' Only rows whose sincronico field reads "False" are reset. temp1 goes back to
                    ' '0', and hor_ini and fecha take the current local time, so an event at
                    ' 14:05:09 sets hor_ini to '14:05:09'.
                    If estado = "False" Then
                        dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Date.Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Date.Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_txt_m23(cod_cuenta) & "' and num_part = '" & sql_txt_m23(num_part) & "'")
                    End If
                End If
            End If

            ' State > 0 means the recordset is open. rs may still be closed if matching was
            ' skipped, so the check avoids calling Close on a closed recordset.
            If rs1 IsNot Nothing Then
                If rs1.State > 0 Then rs1.Close()
                rs1 = Nothing
            End If

            If rs IsNot Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If
        Catch ex As Exception
            ' The same cleanup runs here because the failure may happen before or after either
            ' recordset was opened. The logged text includes the account and event fields to
            ' identify the event.
            Err.Clear()
            If rs_2 IsNot Nothing AndAlso rs_2.State > 0 Then rs_2.Close()
            If rs IsNot Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If

            If rs1 IsNot Nothing Then
                If rs1.State > 0 Then rs1.Close()
                rs1 = Nothing
            End If

            eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message)
            errors_log(ex.Message, "Servidor - Module2.3 - hist_dat_gps" & cod_cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
        End Try
    End Sub

    ''' <summary>
    ''' Turns Nothing or DBNull into "" and doubles every single quote, so "it's" becomes "it''s"
    ''' inside the quoted SQL literals above.
    ''' </summary>
    Private Function sql_txt_m23(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
        Return CStr(valor).Replace("'", "''")
    End Function
End Module
