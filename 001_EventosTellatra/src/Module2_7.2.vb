Partial Module Module2_7
    ''' <summary>
    ''' Handles one decoded alarm event, with every field read from a positional array by index. The
    ''' array must hold at least 33 elements (indices 0 to 32) in this order. These reads come
    ''' before the Try, so a short array throws straight to the caller.
    ''' </summary>
    Friend Sub alarm_CID(ByVal array_alarm_m7() As Object)
        Dim cuenta_mst = array_alarm_m7(0)
        Dim num_part = array_alarm_m7(1)
        Dim codigo = array_alarm_m7(2)
        Dim zona = array_alarm_m7(3)
        Dim tipo = array_alarm_m7(4)
        Dim prioridad = array_alarm_m7(5)
        Dim descripcion = array_alarm_m7(6)
        Dim nom_cuenta = array_alarm_m7(7)
        Dim particion = array_alarm_m7(8)
        Dim modelo = array_alarm_m7(9)
        Dim dispositivo = array_alarm_m7(10)
        Dim lectora = array_alarm_m7(11)
        Dim analista = array_alarm_m7(12)
        Dim receptor = array_alarm_m7(13)
        Dim linea = array_alarm_m7(14)
        Dim evento_a_guardar = array_alarm_m7(15)
        Dim semaforo = array_alarm_m7(16)
        Dim fecha_d = array_alarm_m7(17)
        Dim hora_d = array_alarm_m7(18)
        Dim longitud = array_alarm_m7(19)
        Dim latitud = array_alarm_m7(20)
        Dim id_proceso = array_alarm_m7(21)
        Dim evento = array_alarm_m7(22)
        Dim valor_bosch_1 = array_alarm_m7(23)
        Dim valor_bosch_2 = array_alarm_m7(24)
        Dim valor_bosch_3 = array_alarm_m7(25)
        Dim valor_bosch_4 = array_alarm_m7(26)
        Dim valor_bosch_5 = array_alarm_m7(27)
        Dim valor_bosch_6 = array_alarm_m7(28)
        Dim valor_bosch_7 = array_alarm_m7(29)
        Dim valor_bosch_8 = array_alarm_m7(30)
        Dim valor_bosch_9 = array_alarm_m7(31)
        Dim valor_bosch_10 = array_alarm_m7(32)

        ' rst2 holds the partition's zone rows. data receives the camera URL, user and password
        ' from a matched zone. When no zone matches it stays three empty strings, which the
        ' fallback notification below sends as they are.
        Dim rst2 As New ADODB.Recordset
        Dim data(3) As String
        data(0) = ""
        data(1) = ""
        data(2) = ""
        Dim rstautotest As New ADODB.Recordset
        Dim id_disp As String = ""
        ' zona_encontrada decides whether the fallback path below runs, and zona_inactiva
        ' suppresses the GPS step for a deactivated zone.
        Dim zona_encontrada As Boolean = False
        Dim zona_inactiva As Boolean = False
        Dim rst_gps As ADODB.Recordset
        Try
            Dim num As String = ""
            ' If mensaje_bosch throws, num stays "" and descriptions are built without that
            ' suffix, but the event is still processed.
            Try
                num = mensaje_bosch(cuenta_mst, num_part, evento, valor_bosch_1, valor_bosch_2, valor_bosch_3, valor_bosch_4, valor_bosch_5, valor_bosch_6, valor_bosch_7, valor_bosch_8, valor_bosch_9, valor_bosch_10)
            Catch ex As Exception
                Err.Clear()
            End Try
            ' A failure here leaves id_disp as "", and that empty value is what temp_dat_id_m7
            ' receives in its id slot.
            Try
                id_disp = verifica_camera_ip_m7(cuenta_mst, zona)
            Catch ex As Exception
                Err.Clear()
            End Try
            rst2 = New ADODB.Recordset
            ' The command already carries the connection, so the connection argument is Type.Missing.
            rst2.Open(comando_sql("select * from zonas where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), Type.Missing, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' Zone matching runs only when all three tests pass: semaforo is shorter than three
            ' characters, verifica_evento accepts the code and type, and evento_a_guardar is
            ' False. If any test fails, zona_encontrada stays False and the event takes the
            ' fallback path below.
            If Len(semaforo) < 3 Then
                If verifica_evento(codigo, tipo) Then
                    If evento_a_guardar = False Then
                        While Not rst2.EOF
                            ' The first row that us_zn1_id accepts counts as the match. Because of
                            ' the Exit While after this branch, later rows with the same zone are
                            ' never examined.
                            If us_zn1_id(rst2.Fields("zona").Value.ToString, zona) Then
                                zona_encontrada = True
                                ' An inactive zone is only written to history, with a "Deactivate
                                ' - " or "Desactivada - " prefix chosen by idioma. It gets no
                                ' notification, and zona_inactiva later skips the GPS record.
                                If rst2.Fields("inactiva").Value.ToString = "True" Then
                                    zona_inactiva = True
                                    If idioma = "English" Then
                                        Dim datos_hist(13) As String
                                        datos_hist(0) = cuenta_mst
                                        datos_hist(1) = num_part
                                        datos_hist(2) = codigo
                                        datos_hist(3) = tipo
                                        datos_hist(4) = prioridad
                                        datos_hist(5) = "Deactivate - " & rst2.Fields("descripcion").Value.ToString & num & " - (" & zona & ")"
                                        datos_hist(6) = nom_cuenta
                                        datos_hist(7) = particion
                                        ' Converting to UTC and back yields the local current
                                        ' time, so both stamps use the service's local clock in
                                        ' "HH:mm:ss" and "dd/MM/yyyy" form.
                                        datos_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                        datos_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                        datos_hist(10) = " Automatic Dispatch System - No Procedure Selected Event"
                                        datos_hist(11) = receptor
                                        datos_hist(12) = linea
                                        hist_dat_id(datos_hist)
                                    Else

                                        Dim datos_hist(13) As String
                                        datos_hist(0) = cuenta_mst
                                        datos_hist(1) = num_part
                                        datos_hist(2) = codigo
                                        datos_hist(3) = tipo
                                        datos_hist(4) = prioridad
                                        datos_hist(5) = "Desactivada - " & rst2.Fields("descripcion").Value.ToString & num & " - (" & zona & ")"
                                        datos_hist(6) = nom_cuenta
                                        datos_hist(7) = particion
                                        datos_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                        datos_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                        datos_hist(10) = "Despacho Automático del Sistema" & " - " & "Sin Trámite de Evento Seleccionado"
                                        datos_hist(11) = receptor
                                        datos_hist(12) = linea
                                        hist_dat_id(datos_hist)
                                    End If
                                Else
                                    Dim rstdes_est As New ADODB.Recordset

                                    ' deshabilita_est is looked up by modelo. With no row, the
                                    ' event goes to temp_dat_id_m7 with status "A". With a row, it
                                    ' is written straight to history as an automatic dispatch, in
                                    ' the language set by idioma.
                                    rstdes_est.Open(comando_sql("select * from deshabilita_est where numero = ?", modelo), Type.Missing, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                    If rstdes_est.EOF Then
                                        ' The code slot joins code and reader, e.g. codigo "E130"
                                        ' and lectora "3" give "E130 - (3)". The description joins
                                        ' the zone row's text, num and the zone, e.g. "Door", ""
                                        ' and zone "5" give "Door - (5)".
                                        temp_dat_id_m7(New String() {cuenta_mst, nom_cuenta, particion, tipo, prioridad, codigo & " - (" & lectora & ")", rst2.Fields("descripcion").Value.ToString & num & " - (" & zona & ")", num_part, modelo, "A", analista, receptor, linea, id_disp, Nothing})
                                    Else
                                        If idioma = "English" Then
                                            Dim datos_hist(13) As String
                                            datos_hist(0) = cuenta_mst
                                            datos_hist(1) = num_part
                                            datos_hist(2) = codigo
                                            datos_hist(3) = tipo
                                            datos_hist(4) = prioridad
                                            datos_hist(5) = rst2.Fields("descripcion").Value.ToString & num & " - (" & zona & ")"
                                            datos_hist(6) = nom_cuenta
                                            datos_hist(7) = particion
                                            datos_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                            datos_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                            datos_hist(10) = " Automatic Dispatch System - No Procedure Selected Event"
                                            datos_hist(11) = receptor
                                            datos_hist(12) = linea
                                            hist_dat_id(datos_hist)
                                        Else
                                            Dim datos_hist(13) As String
                                            datos_hist(0) = cuenta_mst
                                            datos_hist(1) = num_part
                                            datos_hist(2) = codigo
                                            datos_hist(3) = tipo
                                            datos_hist(4) = prioridad
                                            datos_hist(5) = rst2.Fields("descripcion").Value.ToString & num & " - (" & zona & ")"
                                            datos_hist(6) = nom_cuenta
                                            datos_hist(7) = particion
                                            datos_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                            datos_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                            datos_hist(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                                            datos_hist(11) = receptor
                                            datos_hist(12) = linea
                                            hist_dat_id(datos_hist)
                                        End If
                                    End If

                                    rstdes_est.Close()
                                    ' Each camera field is copied only when it is neither DBNull
                                    ' nor empty, so a missing value keeps the "" set at the start.
                                    If Not IsDBNull(rst2.Fields("url_cam").Value) Then
                                        If rst2.Fields("url_cam").Value.ToString <> "" Then
                                            data(0) = rst2.Fields("url_cam").Value.ToString
                                        End If
                                    End If
                                    If Not IsDBNull(rst2.Fields("url_user").Value) Then
                                        If rst2.Fields("url_user").Value.ToString <> "" Then
                                            data(1) = rst2.Fields("url_user").Value.ToString
                                        End If
                                    End If
                                    If Not IsDBNull(rst2.Fields("url_pass").Value) Then
                                        If rst2.Fields("url_pass").Value.ToString <> "" Then
                                            data(2) = rst2.Fields("url_pass").Value.ToString
                                        End If
                                    End If
                                    Dim datos_rec(14) As String
                                    datos_rec(0) = cuenta_mst
                                    datos_rec(1) = nom_cuenta
                                    datos_rec(2) = particion
                                    datos_rec(3) = tipo
                                    datos_rec(4) = prioridad
                                    datos_rec(5) = codigo
                                    datos_rec(6) = rst2.Fields("descripcion").Value.ToString & num & " - (" & zona & ")"
                                    datos_rec(7) = num_part
                                    datos_rec(8) = zona
                                    datos_rec(9) = longitud
                                    datos_rec(10) = latitud
                                    datos_rec(11) = data(0)
                                    datos_rec(12) = data(1)
                                    datos_rec(13) = data(2)
                                    ' The notification runs on a new thread with datos_rec as its
                                    ' argument, so this method does not wait for it.
                                    ' thread_sms_whats is not declared in this method and is
                                    ' overwritten on every call, so it references only the latest
                                    ' notification thread.
                                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(datos_rec)
                                End If

                                Exit While
                            End If
                            rst2.MoveNext()
                        End While
                    End If
                End If
            End If

            ' This path is reached when matching was skipped or no zone row was accepted. With a
            ' device id, baston_gprs handles the event, and id_proceso falls back to that id so
            ' the GPS step keys on the device. Without one, the same modelo check decides between
            ' temp_dat_id_m7 and history, using the incoming descripcion instead of a zone row's
            ' text.
            If zona_encontrada = False Then
                If dispositivo <> "" Then
                    baston_gprs(cuenta_mst, nom_cuenta, num_part, codigo, zona, dispositivo, modelo, tipo, prioridad, descripcion, particion, lectora, analista, receptor, linea, evento_a_guardar, fecha_d, hora_d, longitud, latitud)
                    If id_proceso = "" Then
                        id_proceso = dispositivo
                    End If
                Else
                    Dim rstdes_est As New ADODB.Recordset

                    rstdes_est.Open(comando_sql("select * from deshabilita_est where numero = ?", modelo), Type.Missing, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rstdes_est.EOF Then
                        temp_dat_id_m7(New String() {cuenta_mst, nom_cuenta, particion, tipo, prioridad, codigo & " - (" & lectora & ")", descripcion & num & " - (" & zona & ")", num_part, modelo, "A", analista, receptor, linea, id_disp, Nothing})
                    Else
                        If idioma = "English" Then
                            Dim datos_hist(13) As String
                            datos_hist(0) = cuenta_mst
                            datos_hist(1) = num_part
                            datos_hist(2) = codigo
                            datos_hist(3) = tipo
                            datos_hist(4) = prioridad
                            datos_hist(5) = descripcion & num & " - (" & zona & ")"
                            datos_hist(6) = nom_cuenta
                            datos_hist(7) = particion
                            datos_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                            datos_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                            datos_hist(10) = " Automatic Dispatch System - No Procedure Selected Event"
                            datos_hist(11) = receptor
                            datos_hist(12) = linea
                            hist_dat_id(datos_hist)
                        Else
                            Dim datos_hist(13) As String
                            datos_hist(0) = cuenta_mst
                            datos_hist(1) = num_part
                            datos_hist(2) = codigo
                            datos_hist(3) = tipo
                            datos_hist(4) = prioridad
                            datos_hist(5) = descripcion & num & " - (" & zona & ")"
                            datos_hist(6) = nom_cuenta
                            datos_hist(7) = particion
                            datos_hist(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                            datos_hist(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                            datos_hist(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                            datos_hist(11) = receptor
                            datos_hist(12) = linea
                            hist_dat_id(datos_hist)
                        End If
                    End If

                    rstdes_est.Close()
                    Dim datos_rec(14) As String
                    datos_rec(0) = cuenta_mst
                    datos_rec(1) = nom_cuenta
                    datos_rec(2) = particion
                    datos_rec(3) = tipo
                    datos_rec(4) = prioridad
                    datos_rec(5) = codigo
                    ' data still holds three empty strings because no zone row was read.
                    datos_rec(6) = descripcion & num & " - (" & zona & ")"
                    datos_rec(7) = num_part
                    datos_rec(8) = zona
                    datos_rec(9) = longitud
                    datos_rec(10) = latitud
                    datos_rec(11) = data(0)
                    datos_rec(12) = data(1)
                    datos_rec(13) = data(2)
                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(datos_rec)
                End If
            End If

            ' GPS is recorded only when the zone is not inactive and longitud is non-empty;
            ' latitud is not tested.
            If zona_inactiva = False Then
                If longitud <> "" Then
                    rst_gps = New ADODB.Recordset
                    ' With an id_proceso the gps_reg row is looked up by device, otherwise by
                    ' account. An existing row is updated in place and a missing one is inserted,
                    ' so gps_reg keeps the latest position while hist_dat_gps below keeps each
                    ' report.
                    If id_proceso <> "" Then
                        rst_gps.Open(comando_sql("select id_disp from gps_reg where id_disp = ?", id_proceso), Type.Missing, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Else
                        rst_gps.Open(comando_sql("select cuenta_mst from gps_reg where cuenta_mst = ?", cuenta_mst), Type.Missing, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    End If
                    If rst_gps.EOF Then
                        ' fecha_mon and hora_mon are not declared in this method. DateTime.Parse
                        ' throws on an unparsable hora_mon or hora_d, which jumps to the outer
                        ' Catch and skips the self-test reset below.
                        comando_sql("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) values (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", fecha_mon, Format(DateTime.Parse(hora_mon), "HH:mm:ss"), fecha_d, Format(DateTime.Parse(hora_d), "HH:mm:ss"), nom_cuenta, particion, tipo, codigo, descripcion, num_part, cuenta_mst, prioridad, latitud, longitud, receptor, linea, id_proceso).Execute()
                    Else
                        If id_proceso <> "" Then
                            ' The ? placeholders are bound in order, so id_proceso is passed
                            ' twice: once as the new id_disp value and once for the where clause.
                            comando_sql("update gps_reg set cuenta_mst = ?,nom_cuenta = ?,num_part = ?,particion = ?, fecha = ?,hora = ?,fecha_d = ?,hora_d = ?,latitud = ?,longitud = ?,tipo = ?,codigo = ?, descripcion = ?, id_disp = ? where  id_disp = ?", cuenta_mst, nom_cuenta, num_part, particion, fecha_mon, Format(DateTime.Parse(hora_mon), "HH:mm:ss"), fecha_d, Format(DateTime.Parse(hora_d), "HH:mm:ss"), latitud, longitud, tipo, codigo, descripcion, id_proceso, id_proceso).Execute()
                        Else
                            comando_sql("update gps_reg set  cuenta_mst = ?,nom_cuenta = ?,num_part = ?,particion = ?, fecha = ?,hora = ?,fecha_d = ?,hora_d = ?,latitud = ?,longitud = ?,tipo = ?,codigo = ?, descripcion = ?, id_disp = ? where cuenta_mst = ?", cuenta_mst, nom_cuenta, num_part, particion, fecha_mon, Format(DateTime.Parse(hora_mon), "HH:mm:ss"), fecha_d, Format(DateTime.Parse(hora_d), "HH:mm:ss"), latitud, longitud, tipo, codigo, descripcion, id_proceso, cuenta_mst).Execute()
                        End If

                    End If
                    rst_gps.Close()
                    ' hist_dat_gps runs after gps_reg has been written and receives id_proceso as
                    ' the device key. On the fallback device path that key is the dispositivo
                    ' value.
                    hist_dat_gps(New String() {cuenta_mst, num_part, nom_cuenta, particion, hora_d, fecha_d, latitud, longitud, codigo, tipo, descripcion, prioridad, receptor, linea, id_proceso, Nothing})
                End If
            End If

            ' The self-test row is checked for every event that gets this far, whichever path
            ' handled it above.
            rstautotest.Open(comando_sql("select * from autotest where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), Type.Missing, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rstautotest.EOF = False Then
                If Not IsDBNull(rstautotest.Fields("sincronico").Value) Then
                    ' Only a non-null sincronico of "False" restarts the timer: temp1 goes back to
                    ' '0', and hor_ini and fecha become the current local time. "True" or null
                    ' leaves the timer untouched.
                    If rstautotest.Fields("sincronico").Value.ToString = "False" Then
                        comando_sql("update autotest set temp1 = '0', hor_ini = ?, fecha = ? where cuenta_mst = ? and num_part = ?", Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), cuenta_mst, num_part).Execute()
                    End If
                End If
            End If

            ' A State above 0 means the recordset is open, so only open recordsets are closed; the
            ' Nothing check keeps a second cleanup pass harmless.
            If rstautotest Is Nothing = False Then
                If rstautotest.State > 0 Then
                    rstautotest.Close()
                End If
                rstautotest = Nothing
            End If

            If rst2 Is Nothing = False Then
                If rst2.State > 0 Then
                    rst2.Close()
                End If
                rst2 = Nothing
            End If
        Catch ex As Exception
            ' Any failure after the array reads lands here. Open recordsets are closed and the
            ' message goes to the event log and to errors_log, together with account, partition,
            ' code and description. The exception is not rethrown, so the caller returns normally.
            Err.Clear()
            If rst_gps IsNot Nothing AndAlso rst_gps.State > 0 Then rst_gps.Close()
            If rst2 Is Nothing = False Then
                If rst2.State > 0 Then
                    rst2.Close()
                End If
                rst2 = Nothing
            End If
            If rstautotest Is Nothing = False Then
                If rstautotest.State > 0 Then
                    rstautotest.Close()
                End If
                rstautotest = Nothing
            End If
            eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message)
            errors_log(ex.Message, "Servidor - Module2.7 - hist_dat_gps" & cuenta_mst & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
        End Try
    End Sub

    Private Function texto_sql(ByVal valor As Object) As String
        Return Replace(CStr(valor & ""), "'", "''")
    End Function

    ''' <summary>
    ''' Builds an unexecuted ADODB.Command on the shared connection dbs. Callers either pass it to
    ''' Recordset.Open or call Execute on it, as the method above does.
    ''' </summary>
    Private Function comando_sql(ByVal sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        For Each valor As Object In valores
            ' Every value, numbers and Nothing included, is sent as text, and Nothing & "" gives
            ' "". Each value becomes one input parameter bound to the next ? in sql, so the value
            ' count and order must match the placeholders.
            Dim texto As String = CStr(valor & "")
            ' The declared size is the text length but never below 1, e.g. "1234" gets size 4 and
            ' "" gets size 1.
            cmd.Parameters.Append(cmd.CreateParameter(, ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(texto), 1), texto))
        Next
        Return cmd
    End Function

End Module
