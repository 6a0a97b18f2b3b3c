' Routes one incoming alarm event, passed as a positional object array, either to a pending-event
' table or straight into history. It also starts a background notification, stores GPS positions
' and restarts the account's autotest timer. alarm_CID first adds a reason text and a camera
' address to the event, then walks the account's zones. The first zone that matches the event type
' decides the outcome and uses GoTo to skip the fallback branch; without a match, device events go
' to baston_gprs and others are dispatched with the event's own description. Every SQL statement
' is built by comando_cid, whose positional parameters must line up with the ? markers.
Imports ADODB

Partial Module Module2_1

    ''' <summary>
    ''' Indices 0 to 21 must exist. If 22 to 32 are missing, the inner Try swallows the exception
    ''' and razon stays empty. Fields such as longitud, id_disp and dispositivo are compared with ""
    ''' through late binding, so they must be strings or values convertible to them. Outer failures
    ''' are caught, the recordsets are closed, and the error is written to the event log and
    ''' errors_log instead of being raised to the caller.
    ''' </summary>
    Friend Sub alarm_CID(ByVal array_alarm_m1() As Object)
        Dim cuenta_mst As Object
        Dim num_part As Object
        Dim codigo As Object
        Dim tipo As Object
        Dim evento As Object
        Dim prioridad As Object
        Dim descrip As Object
        Dim na As Object
        Dim particion As Object
        Dim prio As Object
        Dim dispositivo As Object
        Dim ref As Object
        Dim area As Object
        Dim receptor As Object
        Dim linea As Object
        Dim estado As Object
        Dim cid_send As Object
        Dim fecha_disp As Object
        Dim hora_disp As Object
        Dim longitud As Object
        Dim latitud As Object
        Dim id_disp As Object
        cuenta_mst = array_alarm_m1(0)
        num_part = array_alarm_m1(1)
        codigo = array_alarm_m1(2)
        tipo = array_alarm_m1(3)
        evento = array_alarm_m1(4)
        prioridad = array_alarm_m1(5)
        descrip = array_alarm_m1(6)
        na = array_alarm_m1(7)
        particion = array_alarm_m1(8)
        prio = array_alarm_m1(9)
        dispositivo = array_alarm_m1(10)
        ref = array_alarm_m1(11)
        area = array_alarm_m1(12)
        receptor = array_alarm_m1(13)
        linea = array_alarm_m1(14)
        estado = array_alarm_m1(15)
        cid_send = array_alarm_m1(16)
        fecha_disp = array_alarm_m1(17)
        hora_disp = array_alarm_m1(18)
        longitud = array_alarm_m1(19)
        latitud = array_alarm_m1(20)
        id_disp = array_alarm_m1(21)
        Dim records_zn As New Recordset
        Dim records_em As Recordset
        ' Holds the zone's camera URL, user and password. Entries stay "" unless a matched zone
        ' supplies non-blank values, so the fallback notification sends empty camera fields.
        Dim vec_url(3) As String
        vec_url(0) = ""
        vec_url(1) = ""
        vec_url(2) = ""
        Dim recordsetAutotest As New Recordset
        ' Starts as Nothing so the outer Catch can test it even when no GPS lookup ran.
        Dim recordsetDispositivo As Recordset = Nothing
        Dim cam_m1_ip As String
        cam_m1_ip = ""
        Try
            Dim razon As String = ""
            ' Any failure in mensaje_bosch, including a short array, leaves razon empty so the
            ' descriptions below still build.
            Try
                razon = mensaje_bosch(cuenta_mst, num_part, array_alarm_m1(22), array_alarm_m1(23), array_alarm_m1(24), array_alarm_m1(25), array_alarm_m1(26), array_alarm_m1(27), array_alarm_m1(28), array_alarm_m1(29), array_alarm_m1(30), array_alarm_m1(31), array_alarm_m1(32))
            Catch ex As Exception
                Err.Clear()
            End Try
            ' Same pattern: a failure leaves the camera address empty and the event is still
            ' processed.
            Try
                cam_m1_ip = verifica_camera_ip_m1(cuenta_mst, tipo)
            Catch ex As Exception
                Err.Clear()
            End Try
            records_zn = New Recordset
            records_zn.Open(comando_cid("select * from zonas where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            ' Zone matching runs only when cid_send is shorter than three characters,
            ' verifica_evento accepts the code/event pair and estado is false. For example,
            ' cid_send "" (length 0) qualifies, while "ABC" (length 3) goes straight to the
            ' device/description branch.
            If Len(cid_send) < 3 AndAlso verifica_evento(codigo, evento) AndAlso estado = False Then
                Do While Not records_zn.EOF
                    ' The first zone that us_zn1_id accepts for this type decides the outcome.
                    ' Both inner branches leave the loop by GoTo, so later zones are not examined.
                    If us_zn1_id(records_zn.Fields("zona").Value.ToString(), tipo) = True Then
                        ' An inactive zone is logged directly into history with a deactivated
                        ' prefix. It skips notification, GPS storage and the device branch and
                        ' goes straight to the autotest reset.
                        If records_zn.Fields("inactiva").Value.ToString() = "True" Then
                            ' The English and Spanish entries differ only in the label text and
                            ' dispatch message. Time and date are stamped as HH:mm:ss and
                            ' dd/MM/yyyy.
                            If idioma = "English" Then
                                hist_dat_id(New String() {cuenta_mst, num_part, codigo, evento, prioridad, "Deactivate - " & records_zn.Fields("descripcion").Value.ToString() & razon & " - (" & tipo & ")", na, particion, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})

                            Else
                                hist_dat_id(New String() {cuenta_mst, num_part, codigo, evento, prioridad, "Desactivada - " & records_zn.Fields("descripcion").Value.ToString() & razon & " - (" & tipo & ")", na, particion, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})

                            End If
                            GoTo verifica_autotest
                        Else
                            records_em = New Recordset
                            ' A row in deshabilita_est for this priority number means the event is
                            ' not queued as pending. It goes into history with the
                            ' automatic-dispatch note instead of through temp_dat_id_m1.
                            records_em.Open(comando_cid("select * from deshabilita_est where numero = ?", prio), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If records_em.EOF Then
                                Try
                                    ' The status "A" and the camera address travel with the
                                    ' pending event. A failure here is only logged, so the
                                    ' notification and GPS steps still run.
                                    temp_dat_id_m1(New String() {cuenta_mst, na, particion, evento, prioridad, codigo & " - (" & ref & ")", records_zn.Fields("descripcion").Value.ToString() & razon & " - (" & tipo & ")", num_part, prio, "A", area, receptor, linea, cam_m1_ip, Nothing})
                                Catch ex As Exception
                                    eventlog_control.WriteEntry("error :Module2.1 - Temp_dat Alarm CID 1" & Err.Description)
                                    Err.Clear()
                                End Try
                            Else
                                If idioma = "English" Then
                                    hist_dat_id(New String() {cuenta_mst, num_part, codigo, evento, prioridad, records_zn.Fields("descripcion").Value.ToString() & razon & " - (" & tipo & ")", na, particion, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})

                                Else
                                    hist_dat_id(New String() {cuenta_mst, num_part, codigo, evento, prioridad, records_zn.Fields("descripcion").Value.ToString() & razon & " - (" & tipo & ")", na, particion, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})

                                End If
                            End If
                            records_em.Close()
                            ' Null and blank columns fall into the empty arms and leave the
                            ' matching vec_url entry as "".
                            If IsDBNull(records_zn.Fields("url_cam").Value) Then
                            ElseIf records_zn.Fields("url_cam").Value.ToString() = "" Then
                            Else
                                vec_url(0) = records_zn.Fields("url_cam").Value.ToString()

                            End If
                            If IsDBNull(records_zn.Fields("url_user").Value) Then
                            ElseIf records_zn.Fields("url_user").Value.ToString() = "" Then
                            Else

                                vec_url(1) = records_zn.Fields("url_user").Value.ToString()
                            End If
                            If IsDBNull(records_zn.Fields("url_pass").Value) Then
                            ElseIf records_zn.Fields("url_pass").Value.ToString() = "" Then
                            Else

                                vec_url(2) = records_zn.Fields("url_pass").Value.ToString()

                            End If

                            ' Notification runs on its own thread so this method does not wait for
                            ' it. The shared thread_sms_whats field is reassigned here, so it
                            ' keeps only the latest thread reference.
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {cuenta_mst, na, particion, evento, prioridad, codigo, records_zn.Fields("descripcion").Value.ToString() & razon & " - (" & tipo & ")", num_part, tipo, longitud, latitud, vec_url(0), vec_url(1), vec_url(2), Nothing})
                            ' Skips the device branch and goes straight to GPS storage, so
                            ' baston_gprs is not called for an event whose active zone matched.
                            GoTo registro_gps
                        End If
                    End If
                    records_zn.MoveNext()
                Loop

            End If
            ' Reached when zone matching was skipped or no zone matched. A non-empty device value
            ' hands the event to baston_gprs, and that value becomes the GPS key when id_disp is
            ' blank.
            If dispositivo <> "" Then
                baston_gprs(cuenta_mst, na, num_part, codigo, tipo, dispositivo, prio, evento, prioridad, descrip, particion, ref, area, receptor, linea, estado, fecha_disp, hora_disp, longitud, latitud)
                If id_disp = "" Then
                    id_disp = dispositivo
                End If

            Else
                ' Same priority check as in the zone branch, but the text comes from the event's
                ' own description and the notification carries empty camera fields.
                records_em = New Recordset
                records_em.Open(comando_cid("select * from deshabilita_est where numero = ?", prio), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If records_em.EOF Then
                    Try
                        temp_dat_id_m1(New String() {cuenta_mst, na, particion, evento, prioridad, codigo & " - (" & ref & ")", descrip & razon & " - (" & tipo & ")", num_part, prio, "A", area, receptor, linea, cam_m1_ip, Nothing})
                    Catch ex As Exception
                        eventlog_control.WriteEntry("error :Module2.1 - Temp_dat Alarm CID 2" & Err.Description)
                        Err.Clear()
                    End Try

                Else
                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta_mst, num_part, codigo, evento, prioridad, descrip & razon & " - (" & tipo & ")", na, particion, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", receptor, linea, Nothing})

                    Else
                        hist_dat_id(New String() {cuenta_mst, num_part, codigo, evento, prioridad, descrip & razon & " - (" & tipo & ")", na, particion, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, Nothing})
                    End If
                End If
                records_em.Close()
                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                thread_sms_whats.Start(New String() {cuenta_mst, na, particion, evento, prioridad, codigo, descrip & razon & " - (" & tipo & ")", num_part, tipo, longitud, latitud, vec_url(0), vec_url(1), vec_url(2), Nothing})


            End If
' Reached from both branches but not from the inactive-zone path. An empty longitude skips GPS
' storage entirely.
registro_gps:
            If longitud <> "" Then
                recordsetDispositivo = New Recordset
                ' The GPS row is keyed by device id when one exists, otherwise by account. This
                ' keeps one row per device or per account, updated in place.
                If id_disp <> "" Then
                    recordsetDispositivo.Open(comando_cid("select id_disp from gps_reg where id_disp = ?", id_disp), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                Else
                    recordsetDispositivo.Open(comando_cid("select cuenta_mst from gps_reg where cuenta_mst = ?", cuenta_mst), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                End If
                If recordsetDispositivo.EOF Then
                    ' fecha_mon and hora_mon are module-level values, not taken from the event
                    ' array. Date.Parse followed by Format normalises times, so "2:05 PM" becomes
                    ' "14:05:00". An unparsable hora_disp throws and lands in the outer Catch.
                    comando_cid("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) values (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", fecha_mon, Format(Date.Parse(hora_mon), "HH:mm:ss"), fecha_disp, Format(Date.Parse(CStr(hora_disp)), "HH:mm:ss"), na, particion, evento, codigo, descrip, num_part, cuenta_mst, prioridad, latitud, longitud, receptor, linea, id_disp).Execute()
                Else
                    If id_disp <> "" Then
                        comando_cid("update gps_reg set cuenta_mst = ?,nom_cuenta = ?,num_part = ?,particion = ?, fecha = ?,hora = ?,fecha_d = ?,hora_d = ?,latitud = ?,longitud = ?,tipo = ?,codigo = ?, descripcion = ?, id_disp = ? where  id_disp = ?", cuenta_mst, na, num_part, particion, fecha_mon, Format(Date.Parse(hora_mon), "HH:mm:ss"), fecha_disp, Format(Date.Parse(CStr(hora_disp)), "HH:mm:ss"), latitud, longitud, evento, codigo, descrip, id_disp, id_disp).Execute()
                    Else
                        ' Account-keyed update: id_disp is written with its current blank value
                        ' and the row is found by cuenta_mst.
                        comando_cid("update gps_reg set  cuenta_mst = ?,nom_cuenta = ?,num_part = ?,particion = ?, fecha = ?,hora = ?,fecha_d = ?,hora_d = ?,latitud = ?,longitud = ?,tipo = ?,codigo = ?, descripcion = ?, id_disp = ? where cuenta_mst = ?", cuenta_mst, na, num_part, particion, fecha_mon, Format(Date.Parse(hora_mon), "HH:mm:ss"), fecha_disp, Format(Date.Parse(CStr(hora_disp)), "HH:mm:ss"), latitud, longitud, evento, codigo, descrip, id_disp, cuenta_mst).Execute()
                    End If

                End If
                recordsetDispositivo.Close()
                ' A GPS history entry is added on each pass through this block, whether the row
                ' was inserted or updated.
                hist_dat_gps(New String() {cuenta_mst, num_part, na, particion, hora_disp, fecha_disp, latitud, longitud, codigo, evento, descrip, prioridad, receptor, linea, id_disp, Nothing})
            End If

' Also the jump target for inactive zones. The timer restarts only when an autotest row exists and
' sincronico is a non-null "False": temp1 goes back to '0', and the start time and date become
' now.
verifica_autotest:
            recordsetAutotest.Open(comando_cid("select * from autotest where cuenta_mst = ? and num_part = ?", cuenta_mst, num_part), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If recordsetAutotest.EOF = False Then
                If IsDBNull(recordsetAutotest.Fields("sincronico").Value) Then
                Else

                    If recordsetAutotest.Fields("sincronico").Value.ToString() = "False" Then
                        comando_cid("update autotest set temp1 = '0', hor_ini = ?, fecha = ? where cuenta_mst = ? and num_part = ?", Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), cuenta_mst, num_part).Execute()
                    End If
                End If
            End If
            ' Normal-path cleanup closes only open recordsets (State > 0) and drops the
            ' references. recordsetDispositivo was already closed after the GPS step.
            If Not recordsetAutotest Is Nothing Then
                If recordsetAutotest.State > 0 Then
                    recordsetAutotest.Close()
                End If
                recordsetAutotest = Nothing
            End If
            If Not records_zn Is Nothing Then
                If records_zn.State > 0 Then
                    records_zn.Close()
                End If
                records_zn = Nothing
            End If
        Catch ex As Exception
            ' The cleanup is repeated for all three recordsets because a failure can occur between
            ' any Open and its Close above.
            Err.Clear()
            If Not records_zn Is Nothing Then
                If records_zn.State > 0 Then
                    records_zn.Close()
                End If
                records_zn = Nothing
            End If
            If Not recordsetAutotest Is Nothing Then
                If recordsetAutotest.State > 0 Then
                    recordsetAutotest.Close()
                End If
                recordsetAutotest = Nothing
            End If
            If Not recordsetDispositivo Is Nothing Then
                If recordsetDispositivo.State > 0 Then
                    recordsetDispositivo.Close()
                End If
                recordsetDispositivo = Nothing
            End If
            eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message)
            ' The context string carries account, name, partition, code and description so the
            ' failed event can be identified in errors_log.
            errors_log(ex.Message, "Servidor - Module2.1 - hist_dat_gps" & cuenta_mst & " - " & na & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a text Command on the shared dbs connection with one input parameter per value, in
    ''' order, matching the ? markers of sql. DBNull and Nothing become "" and everything else goes
    ''' through CStr, so every parameter is sent as a wide string. Size is the text length with a
    ''' minimum of 1: 12 gives "12" with size 2, and Nothing gives "" with size 1. Callers either
    ''' pass the Command to Recordset.Open or call Execute on it.
    ''' </summary>
    Private Function comando_cid(ByVal sql As String, ByVal ParamArray valores() As Object) As Command
        Dim cmd As New Command
        cmd.ActiveConnection = dbs
        cmd.CommandType = CommandTypeEnum.adCmdText
        cmd.CommandText = sql
        For Each valor As Object In valores
            Dim texto As String = ""
            If Not IsDBNull(valor) AndAlso valor IsNot Nothing Then
                texto = CStr(valor)
            End If
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), texto))
        Next
        Return cmd
    End Function

End Module
