Partial Module Module2_2
    Friend Sub alarm_CID(ByVal array_alarm_m2() As Object)
        ' Fixed positional layout of the incoming event array: indexes 0 through 32 are read here,
        ' so the caller must supply at least 33 elements. These reads sit outside the Try block,
        ' so a shorter array raises an exception to the caller instead of reaching the error log
        ' below.
        Dim cuenta_mst As Object = array_alarm_m2(0)
        Dim num_part As Object = array_alarm_m2(1)
        Dim codigo As Object = array_alarm_m2(2)
        Dim distri As Object = array_alarm_m2(3)
        Dim tipo As Object = array_alarm_m2(4)
        Dim prioridad As Object = array_alarm_m2(5)
        Dim descripcion As Object = array_alarm_m2(6)
        Dim nom_cuenta As Object = array_alarm_m2(7)
        Dim particion As Object = array_alarm_m2(8)
        Dim id_disp As Object = array_alarm_m2(9)
        Dim id_gps As Object = array_alarm_m2(10)
        Dim zona_evento As Object = array_alarm_m2(11)
        Dim users_case As Object = array_alarm_m2(12)
        Dim receptor As Object = array_alarm_m2(13)
        Dim linea As Object = array_alarm_m2(14)
        Dim modo_especial As Object = array_alarm_m2(15)
        Dim llego_evento_gps_max As Object = array_alarm_m2(16)
        Dim fecha_gps_mon As Object = array_alarm_m2(17)
        Dim hora_gps_mon As Object = array_alarm_m2(18)
        Dim longitud As Object = array_alarm_m2(19)
        Dim latitud As Object = array_alarm_m2(20)
        Dim id_disp_zn As Object = array_alarm_m2(21)
        Dim recibido As Object = array_alarm_m2(22)
        Dim reportado As Object = array_alarm_m2(23)
        Dim usuario_bosch As Object = array_alarm_m2(24)
        Dim distri_date As Object = array_alarm_m2(25)
        Dim hora_ev As Object = array_alarm_m2(26)
        Dim security_partitions As Object = array_alarm_m2(27)
        Dim clase_receptor As Object = array_alarm_m2(28)
        Dim lat_int As Object = array_alarm_m2(29)
        Dim lng_int As Object = array_alarm_m2(30)
        Dim laccia As Object = array_alarm_m2(31)
        Dim grupo As Object = array_alarm_m2(32)

        Dim conn_zn2 As New ADODB.Recordset
        ' Four slots are allocated but only 0 to 2 are used, holding the zone's url_cam, url_user
        ' and url_pass values. They start as empty strings, so every notification thread gets
        ' empty text when no zone supplied a value, including the fallback path further down.
        Dim arre_evento_rest(3) As String
        arre_evento_rest(0) = ""
        arre_evento_rest(1) = ""
        arre_evento_rest(2) = ""
        Dim conn_autotest As New ADODB.Recordset
        Dim nivel As String
        nivel = ""
        Dim conn_gps_reg2 As New ADODB.Recordset
        Try
            Dim tiene_nivel As String
            tiene_nivel = ""
            Dim zona_atendida As Boolean = False
            Dim zona_inactiva As Boolean = False
            Try
                ' The returned text is appended to every description built below. A failure is
                ' swallowed and leaves tiene_nivel as "", so the event still goes through without
                ' the suffix.
                tiene_nivel = mensaje_bosch(cuenta_mst, num_part, recibido, reportado, usuario_bosch, distri_date, hora_ev, security_partitions, clase_receptor, lat_int, lng_int, laccia, grupo)
            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                ' Same swallow-and-continue pattern: on failure nivel stays "", and it is passed
                ' only to temp_dat_id_m2 as the fourteenth element.
                nivel = verifica_camera_ip_m2(cuenta_mst, distri)
            Catch ex As Exception
                Err.Clear()
            End Try
            conn_zn2 = New ADODB.Recordset
            ' Opened for the account and partition before the gate checks, so it is opened even
            ' when the zone loop is skipped. It is closed in both the normal and error cleanup.
            conn_zn2.Open(comando_m2_2("select * from zonas where cuenta_mst = ? and num_part = ?", New Object() {cuenta_mst, num_part}), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' Zone handling runs only when llego_evento_gps_max has fewer than 3 characters. For
            ' example, Nothing or "" gives Len 0 and passes, while "abc" skips the loop. The GPS
            ' storage below does not depend on this gate.
            If Len(llego_evento_gps_max) < 3 Then
                If verifica_evento(codigo, tipo) = True Then
                    If modo_especial = False Then
                        While Not conn_zn2.EOF
                            ' Rows are tested in recordset order. The first zone for which
                            ' us_zn1_id returns True is the only one handled, because every branch
                            ' ends at Exit While, and it sets zona_atendida so the fallback path
                            ' below is skipped.
                            If us_zn1_id(CInt(conn_zn2.Fields("zona").Value.ToString), distri) = True Then
                                zona_atendida = True
                                ' The flag is compared as stored text, so only a value that
                                ' converts to "True" counts as inactive. An inactive zone gets
                                ' only the "Deactivate"/"Desactivada" history call: it gets no
                                ' temp_dat_id_m2 call, no notification, and no GPS storage below.
                                If conn_zn2.Fields("inactiva").Value.ToString = "True" Then
                                    zona_inactiva = True
                                    If idioma = "English" Then
                                        ' The array has 14 elements (upper bound 13), ending in
                                        ' Nothing. Time and date are formatted as local "HH:mm:ss"
                                        ' and "dd/MM/yyyy". Only the prefix and the dispatch text
                                        ' differ between the English and Spanish calls.
                                        hist_dat_id(New String(13) {cuenta_mst, num_part, codigo, tipo, prioridad, "Deactivate - " & conn_zn2.Fields("descripcion").Value.ToString & tiene_nivel & " - (" & distri & ")", nom_cuenta, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})

                                    Else
                                        hist_dat_id(New String(13) {cuenta_mst, num_part, codigo, tipo, prioridad, "Desactivada - " & conn_zn2.Fields("descripcion").Value.ToString & tiene_nivel & " - (" & distri & ")", nom_cuenta, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})

                                    End If

                                Else
                                    Dim conn_dis_est As New ADODB.Recordset
                                    ' The device number id_disp is looked up in deshabilita_est.
                                    ' No row sends the event to temp_dat_id_m2 with status "A". A
                                    ' matching row sends it to hist_dat_id with the
                                    ' automatic-dispatch text instead.
                                    conn_dis_est.Open(comando_m2_2("select * from deshabilita_est where numero = ?", New Object() {id_disp}), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                    If conn_dis_est.EOF Then
                                        ' The array has 15 elements. Code and zone are joined as,
                                        ' for example, "E130 - (5)", and the description gets the
                                        ' nivel suffix and the "(distri)" tag.
                                        temp_dat_id_m2(New String(14) {cuenta_mst, nom_cuenta, particion, tipo, prioridad, codigo & " - (" & zona_evento & ")", conn_zn2.Fields("descripcion").Value.ToString & tiene_nivel & " - (" & distri & ")", num_part, id_disp, "A", users_case, receptor, linea, nivel, Nothing})

                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id(New String(13) {cuenta_mst, num_part, codigo, tipo, prioridad, conn_zn2.Fields("descripcion").Value.ToString & tiene_nivel & " - (" & distri & ")", nom_cuenta, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})

                                        Else
                                            hist_dat_id(New String(13) {cuenta_mst, num_part, codigo, tipo, prioridad, conn_zn2.Fields("descripcion").Value.ToString & tiene_nivel & " - (" & distri & ")", nom_cuenta, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})

                                        End If

                                    End If
                                    conn_dis_est.Close()

                                    ' Each URL field is copied only when it is neither DBNull nor
                                    ' empty, so a missing value leaves the slot as "".
                                    If IsDBNull(conn_zn2.Fields("url_cam").Value) = False AndAlso conn_zn2.Fields("url_cam").Value.ToString <> "" Then
                                        arre_evento_rest(0) = conn_zn2.Fields("url_cam").Value.ToString
                                    End If
                                    If IsDBNull(conn_zn2.Fields("url_user").Value) = False AndAlso conn_zn2.Fields("url_user").Value.ToString <> "" Then
                                        arre_evento_rest(1) = conn_zn2.Fields("url_user").Value.ToString
                                    End If
                                    If IsDBNull(conn_zn2.Fields("url_pass").Value) = False AndAlso conn_zn2.Fields("url_pass").Value.ToString <> "" Then
                                        arre_evento_rest(2) = conn_zn2.Fields("url_pass").Value.ToString
                                    End If

                                    ' The module-level thread_sms_whats is reassigned on every
                                    ' call, so it refers only to the latest thread. The 15-element
                                    ' array carries the zone description, coordinates and the
                                    ' three URL slots. The method does not wait for the thread.
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String(14) {cuenta_mst, nom_cuenta, particion, tipo, prioridad, codigo, conn_zn2.Fields("descripcion").Value.ToString & tiene_nivel & " - (" & distri & ")", num_part, distri, longitud, latitud, arre_evento_rest(0), arre_evento_rest(1), arre_evento_rest(2), Nothing})

                                End If
                                Exit While
                            End If
                            conn_zn2.MoveNext()
                        End While
                    End If

                End If
            End If

            ' When the zone was inactive, all remaining event processing and the GPS storage are
            ' skipped, and only the autotest step still runs. zona_atendida stays False when no
            ' zone matched or when the gate above skipped the loop.
            If zona_inactiva = False Then
                If zona_atendida = False Then
                    ' In this late-bound comparison Nothing equals "", so a missing id_gps also
                    ' takes the Else path.
                    If id_gps <> "" Then

                        baston_gprs(cuenta_mst, nom_cuenta, num_part, codigo, distri, id_gps, id_disp, tipo, prioridad, descripcion, particion, zona_evento, users_case, receptor, linea, modo_especial, fecha_gps_mon, hora_gps_mon, longitud, latitud)

                        If id_disp_zn = "" Then
                            ' When the event carries no zone device id, the GPS id becomes the key
                            ' for the gps_reg lookup and update below.
                            id_disp_zn = id_gps
                        End If

                    Else
                        ' This mirrors the zone path but uses the description from the event
                        ' array, because no zone row was matched.
                        Dim conn_dis_est As New ADODB.Recordset
                        conn_dis_est.Open(comando_m2_2("select * from deshabilita_est where numero = ?", New Object() {id_disp}), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If conn_dis_est.EOF Then
                            temp_dat_id_m2(New String(14) {cuenta_mst, nom_cuenta, particion, tipo, prioridad, codigo & " - (" & zona_evento & ")", descripcion & tiene_nivel & " - (" & distri & ")", num_part, id_disp, "A", users_case, receptor, linea, nivel, Nothing})

                        Else
                            If idioma = "English" Then
                                hist_dat_id(New String(13) {cuenta_mst, num_part, codigo, tipo, prioridad, descripcion & tiene_nivel & " - (" & distri & ")", nom_cuenta, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})

                            Else
                                hist_dat_id(New String(13) {cuenta_mst, num_part, codigo, tipo, prioridad, descripcion & tiene_nivel & " - (" & distri & ")", nom_cuenta, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})

                            End If

                        End If
                        conn_dis_est.Close()

                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        ' The URL slots are still the initial empty strings here.
                        thread_sms_whats.Start(New String(14) {cuenta_mst, nom_cuenta, particion, tipo, prioridad, codigo, descripcion & tiene_nivel & " - (" & distri & ")", num_part, distri, longitud, latitud, arre_evento_rest(0), arre_evento_rest(1), arre_evento_rest(2), Nothing})

                    End If
                End If

                ' Position storage runs for any event that has a longitude, whether or not a zone
                ' handled it, unless the zone was inactive.
                If longitud <> "" Then

                    ' The lookup key is chosen the same way as the write below: by device id when
                    ' id_disp_zn is set, otherwise by account. This gives one gps_reg row per
                    ' device, or one per account for events without a device.
                    If id_disp_zn <> "" Then
                        conn_gps_reg2.Open(comando_m2_2("select id_disp from gps_reg where id_disp = ?", New Object() {id_disp_zn}), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Else
                        conn_gps_reg2.Open(comando_m2_2("select cuenta_mst from gps_reg where cuenta_mst = ?", New Object() {cuenta_mst}), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    End If

                    If conn_gps_reg2.EOF Then
                        ' Date.Parse uses the current culture and is then reformatted to 24-hour
                        ' time. For example, "7:05:09 PM" becomes "19:05:09". Text that cannot be
                        ' parsed throws an exception, which is caught below, and no history row is
                        ' written.
                        comando_m2_2("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) values (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", New Object() {Module1.fecha_mon, Format(Date.Parse(Module1.hora_mon), "HH:mm:ss"), fecha_gps_mon, Format(Date.Parse(hora_gps_mon), "HH:mm:ss"), nom_cuenta, particion, tipo, codigo, descripcion, num_part, cuenta_mst, prioridad, latitud, longitud, receptor, linea, id_disp_zn}).Execute()

                    ElseIf id_disp_zn <> "" Then
                        ' id_disp appears both as a set value and as the key, so the row keeps its
                        ' key while account and position fields are overwritten.
                        comando_m2_2("update gps_reg set cuenta_mst = ?,nom_cuenta = ?,num_part = ?,particion = ?, fecha = ?,hora = ?,fecha_d = ?,hora_d = ?,latitud = ?,longitud = ?,tipo = ?,codigo = ?, descripcion = ?, id_disp = ? where  id_disp = ?", New Object() {cuenta_mst, nom_cuenta, num_part, particion, Module1.fecha_mon, Format(Date.Parse(Module1.hora_mon), "HH:mm:ss"), fecha_gps_mon, Format(Date.Parse(hora_gps_mon), "HH:mm:ss"), latitud, longitud, tipo, codigo, descripcion, id_disp_zn, id_disp_zn}).Execute()

                    Else
                        ' The same overwrite is keyed by account here. id_disp is written as "",
                        ' which is what id_disp_zn holds on this path.
                        comando_m2_2("update gps_reg set  cuenta_mst = ?,nom_cuenta = ?,num_part = ?,particion = ?, fecha = ?,hora = ?,fecha_d = ?,hora_d = ?,latitud = ?,longitud = ?,tipo = ?,codigo = ?, descripcion = ?, id_disp = ? where cuenta_mst = ?", New Object() {cuenta_mst, nom_cuenta, num_part, particion, Module1.fecha_mon, Format(Date.Parse(Module1.hora_mon), "HH:mm:ss"), fecha_gps_mon, Format(Date.Parse(hora_gps_mon), "HH:mm:ss"), latitud, longitud, tipo, codigo, descripcion, id_disp_zn, cuenta_mst}).Execute()

                    End If

                    conn_gps_reg2.Close()

                    ' After the insert or update, the position is also passed as a 16-element
                    ' array to hist_dat_gps.
                    hist_dat_gps(New String(15) {cuenta_mst, num_part, nom_cuenta, particion, hora_gps_mon, fecha_gps_mon, latitud, longitud, codigo, tipo, descripcion, prioridad, receptor, linea, id_disp_zn, Nothing})

                End If
            End If
            ' Runs on every successful pass, including inactive-zone events, once the steps above
            ' have succeeded.
            conn_autotest.Open(comando_m2_2("select * from autotest where cuenta_mst = ? and num_part = ?", New Object() {cuenta_mst, num_part}), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' The reset applies only when an autotest row exists and sincronico is non-null and
            ' stored as "False". Accounts with sincronico "True" or null keep their timer values.
            If Not conn_autotest.EOF AndAlso IsDBNull(conn_autotest.Fields("sincronico").Value) = False AndAlso conn_autotest.Fields("sincronico").Value.ToString = "False" Then
                ' temp1 is reset to '0', and hor_ini and fecha are set to the current local time
                ' and date.
                comando_m2_2("update autotest set temp1 = '0', hor_ini = ?, fecha = ? where cuenta_mst = ? and num_part = ?", New Object() {Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), cuenta_mst, num_part}).Execute()
            End If
            If Not conn_autotest Is Nothing Then
                ' ADO State 0 means closed, so only an open recordset is closed. This prevents an
                ' error when the Open call never ran.
                If conn_autotest.State > 0 Then
                    conn_autotest.Close()
                End If

                conn_autotest = Nothing
            End If
            If Not conn_zn2 Is Nothing Then
                If conn_zn2.State > 0 Then
                    conn_zn2.Close()
                End If

                conn_zn2 = Nothing
            End If
        Catch ex As Exception
            ' Both recordsets get the same guarded close as the normal path, because the failure
            ' may have happened before either one was opened.
            Err.Clear()
            If conn_gps_reg2 IsNot Nothing AndAlso conn_gps_reg2.State > 0 Then conn_gps_reg2.Close()
            If Not conn_zn2 Is Nothing Then
                If conn_zn2.State > 0 Then
                    conn_zn2.Close()
                End If

                conn_zn2 = Nothing
            End If
            If Not conn_autotest Is Nothing Then
                If conn_autotest.State > 0 Then
                    conn_autotest.Close()
                End If

                conn_autotest = Nothing
            End If
            eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message)
            ' The error context always names hist_dat_gps, whichever step actually failed. The
            ' account, partition, code and description are added to it.
            errors_log(ex.Message, "Servidor - Module2.2 - hist_dat_gps" & cuenta_mst & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
        End Try
    End Sub

    ''' <summary>
    ''' Builds an unexecuted command on the shared Module1.dbs connection. Callers either pass it as
    ''' the source of Recordset.Open or call Execute on it.
    ''' </summary>
    Private Function comando_m2_2(ByVal consulta As String, ByVal valores() As Object) As ADODB.Command
        Dim comando As New ADODB.Command
        comando.ActiveConnection = Module1.dbs
        comando.CommandText = consulta
        ' Parameters are unnamed and appended in array order, so binding is purely positional. The
        ' array must hold exactly one value per "?" in consulta, in the same order.
        For Each valor As Object In valores
            Dim texto As String = ""
            ' Nothing and DBNull both become "", so a null can never reach the database through
            ' these parameters, only empty text.
            If Not valor Is Nothing AndAlso Not IsDBNull(valor) Then
                texto = CStr(valor)
            End If
            ' Every value is sent as adVarWChar text, whatever its original type. The declared
            ' size is at least 1: for example, "" gets size 1 and "ABC" gets size 3.
            comando.Parameters.Append(comando.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), texto))
        Next
        Return comando
    End Function

End Module
