Imports ADODB
Partial Module Module2_4
    ''' <summary>
    ''' Handles one alarm event whose fields arrive by position in array_alarm_m4. It resolves the
    ''' reported zone against the zonas table. It then writes the event to history or queues it for
    ''' operators, and starts an SMS/mail notification thread. Flow continues through the labels
    ''' registro_gps (GPS storage) and verifica_autotest (self-test reset). Any exception inside the
    ''' Try is logged and swallowed, so callers never see it.
    ''' </summary>
    Friend Sub alarm_CID(ByVal array_alarm_m4() As Object)
        ' Fields are read strictly by index, so the caller must supply at least 33 elements
        ' (0–32). These reads sit outside the Try, so a short array throws
        ' IndexOutOfRangeException straight to the caller.
        Dim cuenta_mst As Object = array_alarm_m4(0)
        Dim num_part As Object = array_alarm_m4(1)
        Dim codigo As Object = array_alarm_m4(2)
        Dim zona As Object = array_alarm_m4(3)
        Dim id_tipo As Object = array_alarm_m4(4)
        Dim nom_cuenta As Object = array_alarm_m4(5)
        Dim descrip_cid As Object = array_alarm_m4(6)
        Dim particion As Object = array_alarm_m4(7)
        Dim linea As Object = array_alarm_m4(8)
        Dim xcod As Object = array_alarm_m4(9)
        Dim rowid As Object = array_alarm_m4(10)
        Dim zn_color As Object = array_alarm_m4(11)
        Dim id_imag As Object = array_alarm_m4(12)
        Dim id_sec As Object = array_alarm_m4(13)
        Dim id_proc As Object = array_alarm_m4(14)
        Dim alarm_system As Object = array_alarm_m4(15)
        Dim fecha_i As Object = array_alarm_m4(16)
        Dim hora_i As Object = array_alarm_m4(17)
        Dim latitude As Object = array_alarm_m4(18)
        Dim longitude As Object = array_alarm_m4(19)
        Dim rssi_s As Object = array_alarm_m4(20)
        Dim val_s As Object = array_alarm_m4(21)
        Dim hv_s As Object = array_alarm_m4(22)
        Dim alta As Object = array_alarm_m4(23)
        Dim baja As Object = array_alarm_m4(24)
        Dim susp As Object = array_alarm_m4(25)
        Dim prueba As Object = array_alarm_m4(26)
        Dim anul As Object = array_alarm_m4(27)
        Dim supr As Object = array_alarm_m4(28)
        Dim test As Object = array_alarm_m4(29)
        Dim id_abo As Object = array_alarm_m4(30)
        Dim id_dhos As Object = array_alarm_m4(31)
        Dim id_dhab As Object = array_alarm_m4(32)
        Dim rsz_tst As New ADODB.Recordset
        ' Slots 0–2 receive the zone's camera address, user and password; slot 3 is never set.
        ' They stay empty unless a matching zone row supplies non-null, non-empty values.
        Dim dat_cam(3) As String
        dat_cam(0) = "" 'cam
        dat_cam(1) = "" 'user
        dat_cam(2) = "" 'pass
        Dim rsz_test As New ADODB.Recordset
        Dim url_camera_ip As String = ""
        ' Appending "" turns Nothing or DBNull into an empty string before quotes are doubled, so
        ' a value like Joe's becomes Joe''s and stays inside its SQL literal.
        Dim sql_txt As Func(Of Object, String) = Function(valor As Object) CStr(valor & "").Replace("'", "''")
        Dim rszt As ADODB.Recordset
        Try
            Dim msj_bosch As String = ""
            ' If any CInt conversion or mensaje_bosch itself throws, msj_bosch stays empty and
            ' descriptions are built without that suffix; the alarm is still processed.
            Try
                msj_bosch = mensaje_bosch(CStr(cuenta_mst), CInt(num_part), CInt(hv_s), CInt(alta), CInt(baja), CInt(susp), CInt(prueba), CInt(anul), CInt(supr), CInt(test), CInt(id_abo), CInt(id_dhos), CInt(id_dhab))
            Catch ex As Exception
                Err.Clear()
            End Try
            ' A failed camera lookup leaves url_camera_ip empty; that empty value is what goes
            ' into the operator queue entry.
            Try
                url_camera_ip = verifica_camera_ip_m4(cuenta_mst, zona)
            Catch ex As Exception
                Err.Clear()
            End Try
            rsz_tst = New ADODB.Recordset
            ' All zone rows for the account and partition are loaded read-only. They are scanned
            ' only when the gate below passes, but the recordset is closed at the end either way.
            rsz_tst.Open("select * from zonas where cuenta_mst = '" & sql_txt(cuenta_mst) & "' and num_part = '" & sql_txt(num_part) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' Zone matching runs only when fecha_i is shorter than 3 characters, verifica_evento
            ' accepts the code and type, and alarm_system is False. Otherwise control falls to the
            ' rowid branch.
            If Len(fecha_i) < 3 AndAlso verifica_evento(codigo, id_tipo) = True AndAlso alarm_system = False Then
                While rsz_tst.EOF = False
                    ' The first row whose zone number matches the reported zona is handled. Every
                    ' path out of this block jumps away, so later rows are never examined.
                    If us_zn1_id(CInt(rsz_tst.Fields("zona").Value.ToString), zona) Then
                        ' An inactive zone only gets a history entry prefixed with
                        ' Deactivate/Desactivada. It then jumps straight to the autotest reset,
                        ' skipping the operator queue, notifications and GPS storage.
                        If rsz_tst.Fields("inactiva").Value.ToString = "True" Then
                            ' Only the exact value "English" selects English texts; any other
                            ' idioma value gets the Spanish ones.
                            If idioma = "English" Then
                                ' Converting Now to UTC and back yields the local time again,
                                ' stored as HH:mm:ss and dd/MM/yyyy strings.
                                hist_dat_id({cuenta_mst, num_part, codigo, id_tipo, nom_cuenta, "Deactivate - " & rsz_tst.Fields("descripcion").Value.ToString & msj_bosch & " - (" & zona & ")", particion, linea, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", id_sec, id_proc, Nothing})
                                GoTo verifica_autotest
                            End If
                            hist_dat_id({cuenta_mst, num_part, codigo, id_tipo, nom_cuenta, "Desactivada - " & rsz_tst.Fields("descripcion").Value.ToString & msj_bosch & " - (" & zona & ")", particion, linea, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", id_sec, id_proc, Nothing})
                            GoTo verifica_autotest
                        End If
                        Dim rsdeshabilita As New ADODB.Recordset
                        ' A row in deshabilita_est for xcod means the event is auto-dispatched
                        ' straight to history. With no row, it is queued with status "A" through
                        ' array_temp_dat_id_m4 for an operator.
                        rsdeshabilita.Open("select * from deshabilita_est where numero = '" & sql_txt(xcod) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rsdeshabilita.EOF Then
                            ' The queued description joins the zone's own description, the Bosch
                            ' suffix and the zone, e.g. "Front door - (003)". The code field
                            ' carries zn_color in the same bracketed form.
                            array_temp_dat_id_m4({cuenta_mst, particion, linea, id_tipo, nom_cuenta, codigo & " - (" & zn_color & ")", rsz_tst.Fields("descripcion").Value.ToString & msj_bosch & " - (" & zona & ")", num_part, xcod, "A", id_imag, id_sec, id_proc, url_camera_ip, Nothing})
                        ElseIf idioma = "English" Then
                            hist_dat_id({cuenta_mst, num_part, codigo, id_tipo, nom_cuenta, rsz_tst.Fields("descripcion").Value.ToString & msj_bosch & " - (" & zona & ")", particion, linea, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", id_sec, id_proc, Nothing})
                        Else
                            hist_dat_id({cuenta_mst, num_part, codigo, id_tipo, nom_cuenta, rsz_tst.Fields("descripcion").Value.ToString & msj_bosch & " - (" & zona & ")", particion, linea, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", id_sec, id_proc, Nothing})
                        End If
                        rsdeshabilita.Close()
                        ' Each camera value only replaces its empty default when the column is
                        ' neither DBNull nor empty.
                        If IsDBNull(rsz_tst.Fields("url_cam").Value) = False AndAlso rsz_tst.Fields("url_cam").Value.ToString <> "" Then
                            dat_cam(0) = rsz_tst.Fields("url_cam").Value.ToString
                        End If
                        If IsDBNull(rsz_tst.Fields("url_user").Value) = False AndAlso rsz_tst.Fields("url_user").Value.ToString <> "" Then
                            dat_cam(1) = rsz_tst.Fields("url_user").Value.ToString
                        End If
                        If IsDBNull(rsz_tst.Fields("url_pass").Value) = False AndAlso rsz_tst.Fields("url_pass").Value.ToString <> "" Then
                            dat_cam(2) = rsz_tst.Fields("url_pass").Value.ToString
                        End If
                        ' Fifteen slots (0–14) are allocated and slot 14 is left Nothing. The
                        ' array is the single argument handed to the notification thread.
                        Dim array_m4(14) As String
                        array_m4(0) = cuenta_mst
                        array_m4(1) = particion
                        array_m4(2) = linea
                        array_m4(3) = id_tipo
                        array_m4(4) = nom_cuenta
                        array_m4(5) = codigo
                        array_m4(6) = rsz_tst.Fields("descripcion").Value.ToString & msj_bosch & " - (" & zona & ")"
                        array_m4(7) = num_part
                        array_m4(8) = zona
                        array_m4(9) = longitude
                        array_m4(10) = rssi_s
                        array_m4(11) = dat_cam(0)
                        array_m4(12) = dat_cam(1)
                        array_m4(13) = dat_cam(2)
                        ' Notification runs on its own thread so SMS or mail sending does not hold
                        ' up alarm handling. thread_sms_whats is a shared field, reassigned on
                        ' every alarm, so it only ever references the latest thread.
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(array_m4)
                        ' A matched zone skips the rowid branch. If no row matches, the loop ends
                        ' and the rowid branch below runs using the panel's own descrip_cid.
                        GoTo registro_gps
                    End If
                    rsz_tst.MoveNext()
                End While
            End If
            ' A non-empty rowid hands the event to baston_gprs. val_s then falls back to rowid so
            ' the GPS record below is keyed by that device id.
            If rowid <> "" Then
                baston_gprs(cuenta_mst, particion, num_part, codigo, zona, rowid, xcod, id_tipo, nom_cuenta, descrip_cid, linea, zn_color, id_imag, id_sec, id_proc, alarm_system, hora_i, latitude, longitude, rssi_s)
                If val_s = "" Then
                    val_s = rowid
                End If
            Else
                ' Same disabled-event check as in the zone path, but the description comes from
                ' descrip_cid rather than the zone table.
                Dim rsdeshabilita As New ADODB.Recordset
                rsdeshabilita.Open("select * from deshabilita_est where numero = '" & sql_txt(xcod) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rsdeshabilita.EOF Then
                    array_temp_dat_id_m4({cuenta_mst, particion, linea, id_tipo, nom_cuenta, codigo & " - (" & zn_color & ")", descrip_cid & msj_bosch & " - (" & zona & ")", num_part, xcod, "A", id_imag, id_sec, id_proc, url_camera_ip, Nothing})
                ElseIf idioma = "English" Then
                    hist_dat_id({cuenta_mst, num_part, codigo, id_tipo, nom_cuenta, descrip_cid & msj_bosch & " - (" & zona & ")", particion, linea, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", id_sec, id_proc, Nothing})
                Else
                    hist_dat_id({cuenta_mst, num_part, codigo, id_tipo, nom_cuenta, descrip_cid & msj_bosch & " - (" & zona & ")", particion, linea, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", id_sec, id_proc, Nothing})
                End If
                rsdeshabilita.Close()
                ' Same layout as array_m4. The camera slots are empty here because dat_cam is only
                ' filled inside the zone loop.
                Dim array2(14) As String
                array2(0) = cuenta_mst
                array2(1) = particion
                array2(2) = linea
                array2(3) = id_tipo
                array2(4) = nom_cuenta
                array2(5) = codigo
                array2(6) = descrip_cid & msj_bosch & " - (" & zona & ")"
                array2(7) = num_part
                array2(8) = zona
                array2(9) = longitude
                array2(10) = rssi_s
                array2(11) = dat_cam(0)
                array2(12) = dat_cam(1)
                array2(13) = dat_cam(2)
                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                thread_sms_whats.Start(array2)
            End If
registro_gps:
            ' Positions are stored only when longitude is non-empty. The lookup is keyed by device
            ' id (val_s) when present, otherwise by account. A missing row is inserted; an
            ' existing one is updated under the same key.
            If longitude <> "" Then
                rszt = New ADODB.Recordset
                If val_s <> "" Then
                    rszt.Open("select id_disp from gps_reg where id_disp = '" & sql_txt(val_s) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                Else
                    rszt.Open("select cuenta_mst from gps_reg where cuenta_mst = '" & sql_txt(cuenta_mst) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                End If
                If rszt.EOF Then
                    ' Values passed through DateTime.Parse must be parseable times. Otherwise the
                    ' exception jumps to the Catch and the autotest reset is skipped for this
                    ' event.
                    dbs.Execute("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) values ('" & sql_txt(fecha_mon) & "','" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "','" & sql_txt(hora_i) & "','" & Format(DateTime.Parse(latitude), "HH:mm:ss") & "','" & sql_txt(particion) & "','" & sql_txt(linea) & "','" & sql_txt(id_tipo) & "','" & sql_txt(codigo) & "','" & sql_txt(descrip_cid) & "','" & sql_txt(num_part) & "','" & sql_txt(cuenta_mst) & "','" & sql_txt(nom_cuenta) & "','" & sql_txt(rssi_s) & "','" & sql_txt(longitude) & "','" & sql_txt(id_sec) & "','" & sql_txt(id_proc) & "','" & sql_txt(val_s) & "')")
                ElseIf val_s <> "" Then
                    dbs.Execute("update gps_reg set cuenta_mst = '" & sql_txt(cuenta_mst) & "',nom_cuenta = '" & sql_txt(particion) & "',num_part = '" & sql_txt(num_part) & "',particion = '" & sql_txt(linea) & "', fecha = '" & sql_txt(fecha_mon) & "',hora = '" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & sql_txt(hora_i) & "',hora_d = '" & Format(DateTime.Parse(latitude), "HH:mm:ss") & "',latitud = '" & sql_txt(rssi_s) & "',longitud = '" & sql_txt(longitude) & "',tipo = '" & sql_txt(id_tipo) & "',codigo = '" & sql_txt(codigo) & "', descripcion = '" & sql_txt(descrip_cid) & "', id_disp = '" & sql_txt(val_s) & "' where  id_disp = '" & sql_txt(val_s) & "'")
                Else
                    dbs.Execute("update gps_reg set  cuenta_mst = '" & sql_txt(cuenta_mst) & "',nom_cuenta = '" & sql_txt(particion) & "',num_part = '" & sql_txt(num_part) & "',particion = '" & sql_txt(linea) & "', fecha = '" & sql_txt(fecha_mon) & "',hora = '" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & sql_txt(hora_i) & "',hora_d = '" & Format(DateTime.Parse(latitude), "HH:mm:ss") & "',latitud = '" & sql_txt(rssi_s) & "',longitud = '" & sql_txt(longitude) & "',tipo = '" & sql_txt(id_tipo) & "',codigo = '" & sql_txt(codigo) & "', descripcion = '" & sql_txt(descrip_cid) & "', id_disp = '" & sql_txt(val_s) & "' where cuenta_mst = '" & sql_txt(cuenta_mst) & "'")
                End If
                rszt.Close()
                ' A position history record is written for every report, whether the gps_reg row
                ' was inserted or updated.
                hist_dat_gps({cuenta_mst, num_part, particion, linea, latitude, hora_i, rssi_s, longitude, codigo, id_tipo, descrip_cid, nom_cuenta, id_sec, id_proc, val_s, Nothing})
            End If
' Every path reaches this label, including the inactive-zone jump, so each processed event can
' restart the self-test timer.
verifica_autotest:
            ' When the account and partition have an autotest row whose sincronico is "False",
            ' temp1 is set to '0' and hor_ini/fecha to now, restarting the periodic test count. A
            ' DBNull or "True" value leaves the row untouched.
            rsz_test.Open("select * from autotest where cuenta_mst = '" & sql_txt(cuenta_mst) & "' and num_part = '" & sql_txt(num_part) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If rsz_test.EOF = False Then
                If IsDBNull(rsz_test.Fields("sincronico").Value) = False AndAlso rsz_test.Fields("sincronico").Value.ToString = "False" Then
                    dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_txt(cuenta_mst) & "' and num_part = '" & sql_txt(num_part) & "'")
                End If
            End If
            ' Close is called only on an open recordset (State above adStateClosed), since closing
            ' an already closed ADODB recordset raises an error.
            If rsz_test IsNot Nothing Then
                If rsz_test.State > ObjectStateEnum.adStateClosed Then rsz_test.Close()
                rsz_test = Nothing
            End If
            If rsz_tst IsNot Nothing Then
                If rsz_tst.State > ObjectStateEnum.adStateClosed Then rsz_tst.Close()
                rsz_tst = Nothing
            End If
        Catch ex As Exception
            ' The same cleanup as the normal path runs here. The message is then written to the
            ' Windows event log and to errors_log with the account, partition and code for
            ' tracing, and it is not rethrown.
            Err.Clear()
            If rszt IsNot Nothing AndAlso rszt.State > 0 Then rszt.Close()
            If rsz_tst IsNot Nothing Then
                If rsz_tst.State > ObjectStateEnum.adStateClosed Then rsz_tst.Close()
                rsz_tst = Nothing
            End If
            If rsz_test IsNot Nothing Then
                If rsz_test.State > ObjectStateEnum.adStateClosed Then rsz_test.Close()
                rsz_test = Nothing
            End If
            eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message)
            errors_log(ex.Message, "Servidor - Module2.4 - hist_dat_gps" & cuenta_mst & " - " & particion & " num_part: " & num_part & " codigo: " & codigo & " particion:" & linea & " descrip: " & descrip_cid)
        End Try
    End Sub
End Module
