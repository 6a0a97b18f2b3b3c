' Processes one decoded alarm event passed as a 33-slot object array. It builds a message suffix
' and looks up the account's zones. It then records the event as history, queues it as pending, or
' hands it to a device handler, and starts a background notification thread. When the event
' carries a longitude, it inserts or updates the matching gps_reg row and logs a GPS history
' entry, and it finally resets a non-synchronous autotest timer for the account and partition.
' Control moves between these stages through the labels verifica_gps and verifica_autotest, and
' every query runs on the shared connection dbs.
Partial Module Module2_3
    ''' <summary>
    ''' Expects at least 33 slots, indexes 0 to 32. The unpacking below runs before the Try, so a
    ''' shorter array throws out of this method instead of being logged. Values stay typed as Object
    ''' and are compared and concatenated through late binding.
    ''' </summary>
    Friend Sub alarm_CID(ByVal array_alarm_m3() As Object)

        Dim cliente_CID As Object = array_alarm_m3(0)
        Dim num_part_CID As Object = array_alarm_m3(1)
        Dim codigo_CID As Object = array_alarm_m3(2)
        Dim zona_CID As Object = array_alarm_m3(3)
        Dim tipo_CID As Object = array_alarm_m3(4)
        Dim prioridad_CID As Object = array_alarm_m3(5)
        Dim siglas_CID As Object = array_alarm_m3(6)
        Dim nomb_cuenta_CID As Object = array_alarm_m3(7)
        Dim part_CID As Object = array_alarm_m3(8)
        Dim reasing As Object = array_alarm_m3(9)
        Dim bastones_CID As Object = array_alarm_m3(10)
        Dim temp_id_CID As Object = array_alarm_m3(11)
        Dim rerpot_ev As Object = array_alarm_m3(12)
        Dim receptor_CID As Object = array_alarm_m3(13)
        Dim linea_CID As Object = array_alarm_m3(14)
        Dim ejec_finalizada As Object = array_alarm_m3(15)
        Dim origen_gps As Object = array_alarm_m3(16)
        Dim fecha_cliente_CID As Object = array_alarm_m3(17)
        Dim hora_cliente_CID As Object = array_alarm_m3(18)
        Dim longitud_CID As Object = array_alarm_m3(19)
        Dim latitud_CID As Object = array_alarm_m3(20)
        Dim part_id_gps As Object = array_alarm_m3(21)
        Dim zona_enc_CID As Object = array_alarm_m3(22)
        Dim part_enc_CID As Object = array_alarm_m3(23)
        Dim cidzone As Object = array_alarm_m3(24)
        Dim idsensor As Object = array_alarm_m3(25)
        Dim evento_id_CID As Object = array_alarm_m3(26)
        Dim hist_id_CID As Object = array_alarm_m3(27)
        Dim contacto_CID As Object = array_alarm_m3(28)
        Dim nomb_evento_CID As Object = array_alarm_m3(29)
        Dim lenguaje_CID As Object = array_alarm_m3(30)
        Dim users As Object = array_alarm_m3(31)
        Dim MK As Object = array_alarm_m3(32)

        Dim rs_d As New ADODB.Recordset

        ' Slots 0 to 2 hold the camera URL, user and password copied from a matched zone. They
        ' start as "" so the notification array gets empty strings when a zone leaves them blank
        ' or null.
        Dim mytemps As String() = New String() {"", "", "", Nothing}

        Dim rs_ver_temp As New ADODB.Recordset

        Dim verifica_instalador As String = ""

        Dim rs_d_gps As New ADODB.Recordset
        Try

            Dim mensaje_CID As String = ""
            Try
                ' The suffix is appended to every description built below. If building it fails,
                ' the exception is cleared and the event is still processed with an empty suffix.
                mensaje_CID = mensaje_bosch(cliente_CID, num_part_CID, zona_enc_CID, part_enc_CID, cidzone, idsensor, evento_id_CID, hist_id_CID, contacto_CID, nomb_evento_CID, lenguaje_CID, users, MK)
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                ' On failure verifica_instalador stays "" and is passed that way into the
                ' pending-event record.
                verifica_instalador = verifica_camera_ip_m3(cliente_CID, zona_CID)
            Catch ex As Exception
                Err.Clear()
            End Try

            ' Replaces the recordset created at declaration. The zone rows for this account and
            ' partition drive the matching loop below.
            rs_d = New ADODB.RecordsetClass
            ' Every later query uses the same dynamic, read-only cursor.
            rs_d.Open("select * from zonas where cuenta_mst = '" & sql_texto_cid(cliente_CID) & "' and num_part = '" & sql_texto_cid(num_part_CID) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            '_________________________________________________________________________________________________________________
            If Len(origen_gps) < 3 Then


                ' Zone matching runs only when origen_gps is shorter than three characters,
                ' verifica_evento accepts the code and type, and ejec_finalizada is False.
                ' Otherwise, or when no zone row matches, control falls through to the fallback
                ' dispatch after the loop.
                If verifica_evento(codigo_CID, tipo_CID) = True Then

                    If ejec_finalizada = False Then

                        ' Stops at the first row whose zona matches zona_CID according to
                        ' us_zn1_id. Both match outcomes leave the loop by GoTo, so MoveNext runs
                        ' only for rows that do not match.
                        While rs_d.EOF = False

                            If us_zn1_id(rs_d.Fields("zona").Value.ToString, zona_CID) Then

                                ' For an inactive zone, the event goes straight to history with a
                                ' deactivated prefix. Control then jumps to the autotest step,
                                ' skipping the pending record, notifications and the GPS update.
                                If rs_d.Fields("inactiva").Value.ToString = "True" Then

                                    If idioma = "English" Then

                                        ' The history array lists time before date, both taken
                                        ' from the local clock, and ends with a Nothing slot. The
                                        ' English and Spanish branches differ only in the prefix
                                        ' and the dispatch text.
                                        hist_dat_id(New String() {cliente_CID, num_part_CID, codigo_CID, tipo_CID, prioridad_CID, "Deactivate - " & rs_d.Fields("descripcion").Value.ToString & mensaje_CID & " - (" & zona_CID & ")", nomb_cuenta_CID, part_CID, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor_CID, linea_CID, Nothing})
                                    Else
                                        hist_dat_id(New String() {cliente_CID, num_part_CID, codigo_CID, tipo_CID, prioridad_CID, "Desactivada - " & rs_d.Fields("descripcion").Value.ToString & mensaje_CID & " - (" & zona_CID & ")", nomb_cuenta_CID, part_CID, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_CID, linea_CID, Nothing})

                                    End If

                                    GoTo verifica_autotest

                                Else

                                    Dim rs_des As New ADODB.RecordsetClass
                                    ' A row in deshabilita_est for the reasing number decides the
                                    ' route. With no row, the event is queued through
                                    ' temp_dat_id_m3 with status "A" and the installer check
                                    ' result. With a row, it goes directly to history marked as
                                    ' automatically dispatched.
                                    rs_des.Open("select * from deshabilita_est where numero = '" & sql_texto_cid(reasing) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                    If rs_des.EOF = True Then
                                        temp_dat_id_m3(New String() {cliente_CID, nomb_cuenta_CID, part_CID, tipo_CID, prioridad_CID, codigo_CID & " - (" & temp_id_CID & ")", rs_d.Fields("descripcion").Value.ToString & mensaje_CID & " - (" & zona_CID & ")", num_part_CID, reasing, "A", rerpot_ev, receptor_CID, linea_CID, verifica_instalador, Nothing})
                                    Else

                                        If idioma = "English" Then

                                            hist_dat_id(New String() {cliente_CID, num_part_CID, codigo_CID, tipo_CID, prioridad_CID, rs_d.Fields("descripcion").Value.ToString & mensaje_CID & " - (" & zona_CID & ")", nomb_cuenta_CID, part_CID, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor_CID, linea_CID, Nothing})

                                        Else
                                            hist_dat_id(New String() {cliente_CID, num_part_CID, codigo_CID, tipo_CID, prioridad_CID, rs_d.Fields("descripcion").Value.ToString & mensaje_CID & " - (" & zona_CID & ")", nomb_cuenta_CID, part_CID, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_CID, linea_CID, Nothing})

                                        End If
                                    End If

                                    rs_des.Close()

                                    ' Each camera field is copied only when it is neither DBNull
                                    ' nor empty, so a zone with only a URL sends that URL with an
                                    ' empty user and password.
                                    If Not IsDBNull(rs_d.Fields("url_cam").Value) AndAlso rs_d.Fields("url_cam").Value.ToString <> "" Then
                                        mytemps(0) = rs_d.Fields("url_cam").Value.ToString
                                    End If


                                    If Not IsDBNull(rs_d.Fields("url_user").Value) AndAlso rs_d.Fields("url_user").Value.ToString <> "" Then
                                        mytemps(1) = rs_d.Fields("url_user").Value.ToString
                                    End If

                                    If Not IsDBNull(rs_d.Fields("url_pass").Value) AndAlso rs_d.Fields("url_pass").Value.ToString <> "" Then
                                        mytemps(2) = rs_d.Fields("url_pass").Value.ToString
                                    End If

                                    ' Fifteen slots: account data, the zone description with
                                    ' suffix, zone, coordinates, the three camera values and a
                                    ' trailing Nothing.
                                    Dim my_message_sms_whats() As String = New String() {cliente_CID, nomb_cuenta_CID, part_CID, tipo_CID, prioridad_CID, codigo_CID, rs_d.Fields("descripcion").Value.ToString & mensaje_CID & " - (" & zona_CID & ")", num_part_CID, zona_CID, longitud_CID, latitud_CID, mytemps(0), mytemps(1), mytemps(2), Nothing}

                                    ' The notification runs on a new thread stored in the shared
                                    ' thread_sms_whats field. Each call replaces that reference,
                                    ' and this method never waits for the thread to finish.
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(my_message_sms_whats)

                                    ' Jumping past the fallback block keeps a matched event from
                                    ' being dispatched and notified a second time.
                                    GoTo verifica_gps

                                End If
                            End If
                            rs_d.MoveNext()
                        End While
                    End If
                End If
            End If
            '_______________________________________________________________________
            If bastones_CID <> "" Then

                ' Device events go to baston_gprs with the client date, time and coordinates,
                ' instead of through the pending/history routing in the other branch.
                baston_gprs(cliente_CID, nomb_cuenta_CID, num_part_CID, codigo_CID, zona_CID, bastones_CID, reasing, tipo_CID, prioridad_CID, siglas_CID, part_CID, temp_id_CID, rerpot_ev, receptor_CID, linea_CID, ejec_finalizada, fecha_cliente_CID, hora_cliente_CID, longitud_CID, latitud_CID)

                ' With no separate GPS id, the device id becomes the gps_reg key. A Nothing value
                ' also compares equal to "" here.
                If part_id_gps = "" Then
                    part_id_gps = bastones_CID
                End If

            Else

                ' Uses the same deshabilita_est routing as the zone path, but the description is
                ' siglas_CID plus the suffix because no zone row supplies one.
                Dim rs_des As New ADODB.RecordsetClass
                rs_des.Open("select * from deshabilita_est where numero = '" & sql_texto_cid(reasing) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If rs_des.EOF = True Then
                    temp_dat_id_m3(New String() {cliente_CID, nomb_cuenta_CID, part_CID, tipo_CID, prioridad_CID, codigo_CID & " - (" & temp_id_CID & ")", siglas_CID & mensaje_CID & " - (" & zona_CID & ")", num_part_CID, reasing, "A", rerpot_ev, receptor_CID, linea_CID, verifica_instalador, Nothing})
                Else

                    If idioma = "English" Then
                        hist_dat_id(New String() {cliente_CID, num_part_CID, codigo_CID, tipo_CID, prioridad_CID, siglas_CID & mensaje_CID & " - (" & zona_CID & ")", nomb_cuenta_CID, part_CID, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor_CID, linea_CID, Nothing})
                    Else
                        hist_dat_id(New String() {cliente_CID, num_part_CID, codigo_CID, tipo_CID, prioridad_CID, siglas_CID & mensaje_CID & " - (" & zona_CID & ")", nomb_cuenta_CID, part_CID, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor_CID, linea_CID, Nothing})

                    End If
                End If

                rs_des.Close()


                ' On this path mytemps is never filled, so the camera fields are always "".
                Dim my_message_sms_whats() As String = New String() {cliente_CID, nomb_cuenta_CID, part_CID, tipo_CID, prioridad_CID, codigo_CID, siglas_CID & mensaje_CID & " - (" & zona_CID & ")", num_part_CID, zona_CID, longitud_CID, latitud_CID, mytemps(0), mytemps(1), mytemps(2), Nothing}

                ' Starts the notification thread for the fallback path, overwriting
                ' thread_sms_whats just as the zone path does.
                thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                thread_sms_whats.Start(my_message_sms_whats)
            End If

            '_______________________________________________________________________
verifica_gps:
            ' The GPS update needs a longitude. A non-empty part_id_gps keys the lookup by device
            ' id, otherwise by account, and the same choice picks the WHERE clause of the update.
            If longitud_CID <> "" Then


                If part_id_gps <> "" Then
                    rs_d_gps.Open("select id_disp from gps_reg where id_disp = '" & sql_texto_cid(part_id_gps) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Else
                    rs_d_gps.Open("select cuenta_mst from gps_reg where cuenta_mst = '" & sql_texto_cid(cliente_CID) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                End If

                ' Example: with part_id_gps "" and no row for the account, a new row is inserted
                ' with id_disp ''. If a row exists, it is updated by cuenta_mst and its id_disp is
                ' set to ''. DateTime.Parse throws on unparsable hora_mon or hora_cliente_CID,
                ' which lands in the outer Catch and skips the autotest step.
                If rs_d_gps.EOF Then
                    dbs.Execute("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) values ('" & fecha_mon & "','" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "','" & sql_texto_cid(fecha_cliente_CID) & "','" & Format(DateTime.Parse(hora_cliente_CID), "HH:mm:ss") & "','" & sql_texto_cid(nomb_cuenta_CID) & "','" & sql_texto_cid(part_CID) & "','" & sql_texto_cid(tipo_CID) & "','" & sql_texto_cid(codigo_CID) & "','" & sql_texto_cid(siglas_CID) & "','" & sql_texto_cid(num_part_CID) & "','" & sql_texto_cid(cliente_CID) & "','" & sql_texto_cid(prioridad_CID) & "','" & sql_texto_cid(latitud_CID) & "','" & sql_texto_cid(longitud_CID) & "','" & sql_texto_cid(receptor_CID) & "','" & sql_texto_cid(linea_CID) & "','" & sql_texto_cid(part_id_gps) & "')")
                ElseIf part_id_gps <> "" Then
                    dbs.Execute("update gps_reg set cuenta_mst = '" & sql_texto_cid(cliente_CID) & "',nom_cuenta = '" & sql_texto_cid(nomb_cuenta_CID) & "',num_part = '" & sql_texto_cid(num_part_CID) & "',particion = '" & sql_texto_cid(part_CID) & "', fecha = '" & fecha_mon & "',hora = '" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & sql_texto_cid(fecha_cliente_CID) & "',hora_d = '" & Format(DateTime.Parse(hora_cliente_CID), "HH:mm:ss") & "',latitud = '" & sql_texto_cid(latitud_CID) & "',longitud = '" & sql_texto_cid(longitud_CID) & "',tipo = '" & sql_texto_cid(tipo_CID) & "',codigo = '" & sql_texto_cid(codigo_CID) & "', descripcion = '" & sql_texto_cid(siglas_CID) & "', id_disp = '" & sql_texto_cid(part_id_gps) & "' where  id_disp = '" & sql_texto_cid(part_id_gps) & "'")
                Else
                    dbs.Execute("update gps_reg set  cuenta_mst = '" & sql_texto_cid(cliente_CID) & "',nom_cuenta = '" & sql_texto_cid(nomb_cuenta_CID) & "',num_part = '" & sql_texto_cid(num_part_CID) & "',particion = '" & sql_texto_cid(part_CID) & "', fecha = '" & fecha_mon & "',hora = '" & Format(DateTime.Parse(hora_mon), "HH:mm:ss") & "',fecha_d = '" & sql_texto_cid(fecha_cliente_CID) & "',hora_d = '" & Format(DateTime.Parse(hora_cliente_CID), "HH:mm:ss") & "',latitud = '" & sql_texto_cid(latitud_CID) & "',longitud = '" & sql_texto_cid(longitud_CID) & "',tipo = '" & sql_texto_cid(tipo_CID) & "',codigo = '" & sql_texto_cid(codigo_CID) & "', descripcion = '" & sql_texto_cid(siglas_CID) & "', id_disp = '" & sql_texto_cid(part_id_gps) & "' where cuenta_mst = '" & sql_texto_cid(cliente_CID) & "'")
                End If

                ' Closed here on the normal path. The Catch closes it instead when a failure
                ' occurs while it is still open.
                rs_d_gps.Close()
                ' Every GPS write is also appended to history through hist_dat_gps, again with
                ' time before date.
                hist_dat_gps(New String() {cliente_CID, num_part_CID, nomb_cuenta_CID, part_CID, hora_cliente_CID, fecha_cliente_CID, latitud_CID, longitud_CID, codigo_CID, tipo_CID, siglas_CID, prioridad_CID, receptor_CID, linea_CID, part_id_gps, Nothing})

            End If

            '_______________________________________________________________________________
verifica_autotest:
            ' Reached after GPS handling or directly from an inactive zone. Only an autotest row
            ' whose sincronico reads "False" gets temp1 reset to '0' and its start time and date
            ' set to now. A null or "True" value leaves the row untouched.
            rs_ver_temp.Open("select * from autotest where cuenta_mst = '" & sql_texto_cid(cliente_CID) & "' and num_part = '" & sql_texto_cid(num_part_CID) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If rs_ver_temp.EOF = False Then
                If IsDBNull(rs_ver_temp.Fields("sincronico").Value) = False Then
                    If rs_ver_temp.Fields("sincronico").Value.ToString = "False" Then

                        dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_texto_cid(cliente_CID) & "' and num_part = '" & sql_texto_cid(num_part_CID) & "'")

                    End If
                End If
            End If

            ' State greater than zero means the recordset is open, so Close is called only on an
            ' open recordset before the reference is dropped.
            If rs_ver_temp IsNot Nothing Then
                If rs_ver_temp.State > 0 Then
                    rs_ver_temp.Close()
                End If
                rs_ver_temp = Nothing
            End If

            If rs_d IsNot Nothing Then
                If rs_d.State > 0 Then
                    rs_d.Close()
                End If
                rs_d = Nothing
            End If

        Catch ex As Exception
            ' Any failure outside the two inner Try blocks ends processing here. Open recordsets
            ' are closed, and the message goes to both the event log and the error log with
            ' account, partition, code and description for context.
            Err.Clear()
            If rs_d_gps IsNot Nothing AndAlso rs_d_gps.State > 0 Then rs_d_gps.Close()

            If rs_d IsNot Nothing Then
                If rs_d.State > 0 Then
                    rs_d.Close()
                End If
                rs_d = Nothing
            End If

            If rs_ver_temp IsNot Nothing Then
                If rs_ver_temp.State > 0 Then
                    rs_ver_temp.Close()
                End If
                rs_ver_temp = Nothing
            End If

            eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message)
            errors_log(ex.Message, "Servidor - Module2.3 - hist_dat_gps" & cliente_CID & " - " & nomb_cuenta_CID & " num_part: " & num_part_CID & " codigo: " & codigo_CID & " particion:" & part_CID & " descrip: " & siglas_CID)

        End Try


    End Sub

    ''' <summary>
    ''' Turns Nothing or DBNull into "" and doubles single quotes so the value stays inside a quoted
    ''' SQL literal; for example, "a'b" becomes "a''b". A value that CStr cannot convert throws to
    ''' the caller.
    ''' </summary>
    Private Function sql_texto_cid(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then
            Return ""
        End If
        Return Replace(CStr(valor), "'", "''")
    End Function


End Module
