' Handles one received alarm event. It looks up the event's zone rows for the account and panel,
' then sends the event either straight to the history log (zone inactive, or station listed as
' disabled) or to the pending list through array_temp_dat_id_m4. In the second case it also starts
' a notification thread. Next it upserts the GPS registry when the event carries a longitude, and
' restarts the autotest timer for non-synchronous accounts. Every SQL string is built by
' concatenation, with values passed through sql_texto, and any failure is logged after closing the
' open recordsets.
Partial Module Module2_4


    ''' <summary>
    ''' The array must hold at least 33 elements (indexes 0 to 32). These reads sit outside the Try,
    ''' so a shorter array raises to the caller instead of being logged here.
    ''' </summary>
    Friend Sub alarm_CID(ByVal array_alarm_m4() As Object)

        Dim cuenta_mst As Object = array_alarm_m4(0)      'La cuenta maestra del receptor    
        Dim num_part As Object = array_alarm_m4(1)      'El numero de panel  
        Dim codigo As Object = array_alarm_m4(2)       'El codigo correspondiente a zona
        Dim zona As Object = array_alarm_m4(3)         'El numero de la zona asociada al codigo
        Dim tipo As Object = array_alarm_m4(4)
        Dim prioridad As Object = array_alarm_m4(5)
        Dim num_part_clv As Object = array_alarm_m4(6)
        Dim lugar As Object = array_alarm_m4(7)
        Dim particion As Object = array_alarm_m4(8)
        Dim bateria As Object = array_alarm_m4(9)
        Dim sirena As Object = array_alarm_m4(10)
        Dim ac As Object = array_alarm_m4(11)
        Dim clave_permitida As Object = array_alarm_m4(12)
        Dim evento_id As Object = array_alarm_m4(13)
        Dim descrip As Object = array_alarm_m4(14)
        Dim clave_verificada As Object = array_alarm_m4(15)
        Dim verifica As Object = array_alarm_m4(16)
        Dim fecha_d As Object = array_alarm_m4(17)
        Dim hora_d As Object = array_alarm_m4(18)
        Dim longitud As Object = array_alarm_m4(19)
        Dim latitud As Object = array_alarm_m4(20)
        Dim id_disp As Object = array_alarm_m4(21)
        Dim dato_bosch1 As Object = array_alarm_m4(22)
        Dim dato_bosch2 As Object = array_alarm_m4(23)
        Dim dato_bosch3 As Object = array_alarm_m4(24)
        Dim dato_bosch4 As Object = array_alarm_m4(25)
        Dim dato_bosch5 As Object = array_alarm_m4(26)
        Dim dato_bosch6 As Object = array_alarm_m4(27)
        Dim dato_bosch7 As Object = array_alarm_m4(28)
        Dim dato_bosch8 As Object = array_alarm_m4(29)
        Dim dato_bosch9 As Object = array_alarm_m4(30)
        Dim dato_bosch10 As Object = array_alarm_m4(31)
        Dim dato_bosch11 As Object = array_alarm_m4(32)
        Dim rs As New ADODB.Recordset
        ' Declared with upper bound 3, so it holds four slots, but only 0 to 2 (camera URL, user,
        ' password) are used. They start as "" so the notification gets empty strings when the
        ' zone has no camera data.
        Dim campos_camera_url_tellatra(3) As String
        campos_camera_url_tellatra(0) = ""
        campos_camera_url_tellatra(1) = ""
        campos_camera_url_tellatra(2) = ""
        Dim rs_opr As New ADODB.Recordset
        Dim res_ver_cam_ip As String = ""
        Dim campos() As String

        Dim rs_gps As New ADODB.Recordset
        Try
            Dim sucursal As String = ""
            Try
                ' A failure here is swallowed and leaves sucursal as "", so the descriptions built
                ' below simply lack that suffix.
                sucursal = mensaje_bosch(cuenta_mst, num_part, dato_bosch1, dato_bosch2, dato_bosch3, dato_bosch4, dato_bosch5, dato_bosch6, dato_bosch7, dato_bosch8, dato_bosch9, dato_bosch10, dato_bosch11)
            Catch
                Err.Clear()
            End Try
            Try
                ' On failure res_ver_cam_ip stays "", and that empty value is what reaches the
                ' pending list.
                res_ver_cam_ip = verifica_camera_ip_m4(cuenta_mst, zona)
            Catch
                Err.Clear()
            End Try
            rs = New ADODB.Recordset
            ' Reads every zone row of this account and panel. The loop below scans them one by one
            ' for the event's zone.
            rs.Open("select * from zonas where cuenta_mst = '" & sql_texto(cuenta_mst) & "' and num_part = '" & sql_texto(num_part) & "'", Module1.dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' Zone matching runs only when verifica is shorter than 3 characters, verifica_evento
            ' accepts the code and type, and the key was not verified. Otherwise control falls
            ' through to the sirena branch.
            If Len(verifica) < 3 Then
                If verifica_evento(codigo, tipo) Then
                    If clave_verificada = False Then
                        While Not rs.EOF
                            ' The first row that us_zn1_id accepts ends the scan, since both
                            ' outcomes leave with GoTo. Rows that are not accepted just advance.
                            If us_zn1_id(rs.Fields("zona").Value.ToString, zona) Then
                                ' For an inactive zone only a history entry is written, prefixed
                                ' "Deactivate - " or "Desactivada - ". Dispatch, notification and
                                ' GPS registration are all skipped.
                                If rs.Fields("inactiva").Value.ToString = "True" Then
                                    If Module1.idioma = "English" Then

                                        ' Module1.idioma picks the language of the dispatch text.
                                        ' Time and date are the current local time formatted as
                                        ' HH:mm:ss and dd/MM/yyyy.
                                        hist_dat_id({cuenta_mst, num_part, codigo, tipo, prioridad, "Deactivate - " & rs.Fields("descripcion").Value.ToString & sucursal & " - (" & zona & ")", lugar, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", evento_id, descrip, Nothing})
                                    Else
                                        hist_dat_id({cuenta_mst, num_part, codigo, tipo, prioridad, "Desactivada - " & rs.Fields("descripcion").Value.ToString & sucursal & " - (" & zona & ")", lugar, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", evento_id, descrip, Nothing})
                                    End If
                                    ' Jumps past the GPS block, so an inactive zone never updates
                                    ' gps_reg.
                                    GoTo revisa_autotest
                                Else
                                    Dim rs_dsh As New ADODB.Recordset
                                    ' When the bateria value is found in deshabilita_est, the
                                    ' event goes to history instead of the pending list.
                                    rs_dsh.Open("select * from deshabilita_est where numero = '" & sql_texto(bateria) & "'", Module1.dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                    If rs_dsh.EOF Then
                                        ' Example: codigo "E130", ac "1", zone description
                                        ' "Puerta", sucursal "" and zona "3" give "E130 - (1)" and
                                        ' "Puerta - (3)". The "A" and the trailing Nothing are
                                        ' passed as they stand.
                                        array_temp_dat_id_m4({cuenta_mst, lugar, particion, tipo, prioridad, codigo & " - (" & ac & ")", rs.Fields("descripcion").Value.ToString & sucursal & " - (" & zona & ")", num_part, bateria, "A", clave_permitida, evento_id, descrip, res_ver_cam_ip, Nothing})

                                    Else
                                        If Module1.idioma = "English" Then

                                            hist_dat_id({cuenta_mst, num_part, codigo, tipo, prioridad, rs.Fields("descripcion").Value.ToString & sucursal & " - (" & zona & ")", lugar, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", evento_id, descrip, Nothing})
                                        Else
                                            hist_dat_id({cuenta_mst, num_part, codigo, tipo, prioridad, rs.Fields("descripcion").Value.ToString & sucursal & " - (" & zona & ")", lugar, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", evento_id, descrip, Nothing})
                                        End If
                                    End If

                                    ' rs_dsh is closed only on this normal path. The Catch below
                                    ' does not touch it.
                                    rs_dsh.Close()

                                    ' Each camera field is copied only when it is neither DBNull
                                    ' nor empty. Otherwise the "" set at the start is kept.
                                    If Not IsDBNull(rs.Fields("url_cam").Value) Then
                                        If Not rs.Fields("url_cam").Value.ToString = "" Then
                                            campos_camera_url_tellatra(0) = rs.Fields("url_cam").Value.ToString
                                        End If

                                    End If
                                    If Not IsDBNull(rs.Fields("url_user").Value) Then
                                        If Not rs.Fields("url_user").Value.ToString = "" Then
                                            campos_camera_url_tellatra(1) = rs.Fields("url_user").Value.ToString
                                        End If

                                    End If
                                    If Not IsDBNull(rs.Fields("url_pass").Value) Then
                                        If Not rs.Fields("url_pass").Value.ToString = "" Then
                                            campos_camera_url_tellatra(2) = rs.Fields("url_pass").Value.ToString
                                        End If
                                    End If

                                    ' Fifteen slots ending in Nothing, in the order
                                    ' verifica_group_sms_mail_notify reads them. Longitude and
                                    ' latitude are passed even when empty.
                                    campos = {cuenta_mst, lugar, particion, tipo, prioridad, codigo, rs.Fields("descripcion").Value.ToString & sucursal & " - (" & zona & ")", num_part, zona, longitud, latitud, campos_camera_url_tellatra(0), campos_camera_url_tellatra(1), campos_camera_url_tellatra(2), Nothing}

                                    ' thread_sms_whats is overwritten on every call. The thread
                                    ' runs alongside the rest of this sub, which never waits for
                                    ' it.
                                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(campos)

                                    ' Skips the sirena branch below, so an event matched to an
                                    ' active zone is never queued or notified twice.
                                    GoTo registro_gps
                                End If
                            End If

                            rs.MoveNext()
                        End While
                    End If
                End If
            End If

            ' Reached when no zone row matched or the gating tests above failed. A non-empty
            ' sirena sends the event through baston_gprs instead of the pending list.
            If sirena <> "" Then
                Call baston_gprs(cuenta_mst, lugar, num_part, codigo, zona, sirena, bateria, tipo, prioridad, num_part_clv, particion, ac, clave_permitida, evento_id, descrip, clave_verificada, fecha_d, hora_d, longitud, latitud)

                If Not id_disp = "" Then

                Else
                    ' With no device id supplied, sirena becomes the key that the GPS block uses
                    ' to find its gps_reg row.
                    id_disp = sirena
                End If
            Else

                ' Same disabled-station test as in the zone loop. The description uses
                ' num_part_clv instead of a zone description.
                Dim rs_dsh As New ADODB.Recordset
                rs_dsh.Open("select * from deshabilita_est where numero = '" & sql_texto(bateria) & "'", Module1.dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_dsh.EOF Then
                    array_temp_dat_id_m4({cuenta_mst, lugar, particion, tipo, prioridad, codigo & " - (" & ac & ")", num_part_clv & sucursal & " - (" & zona & ")", num_part, bateria, "A", clave_permitida, evento_id, descrip, res_ver_cam_ip, Nothing})
                Else

                    If Module1.idioma = "English" Then

                        hist_dat_id({cuenta_mst, num_part, codigo, tipo, prioridad, num_part_clv & sucursal & " - (" & zona & ")", lugar, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), " Automatic Dispatch System - No Procedure Selected Event", evento_id, descrip, Nothing})
                    Else
                        hist_dat_id({cuenta_mst, num_part, codigo, tipo, prioridad, num_part_clv & sucursal & " - (" & zona & ")", lugar, particion, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", evento_id, descrip, Nothing})
                    End If
                End If
                rs_dsh.Close()

                ' The camera fields are always "" here: they are filled only on the zone path, and
                ' that path jumps to registro_gps.
                campos = {cuenta_mst, lugar, particion, tipo, prioridad, codigo, num_part_clv & sucursal & " - (" & zona & ")", num_part, zona, longitud, latitud, campos_camera_url_tellatra(0), campos_camera_url_tellatra(1), campos_camera_url_tellatra(2), Nothing}

                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                thread_sms_whats.Start(campos)

            End If

registro_gps:
            ' GPS is recorded only when the event carries a longitude. Latitude is not checked.
            If longitud <> "" Then

                ' A device id, when present, identifies the row. Otherwise the account does, so
                ' one account without device ids shares a single gps_reg row.
                If id_disp <> "" Then
                    rs_gps.Open("select id_disp from gps_reg where id_disp = '" & sql_texto(id_disp) & "'", Module1.dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                Else
                    rs_gps.Open("select cuenta_mst from gps_reg where cuenta_mst = '" & sql_texto(cuenta_mst) & "'", Module1.dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                End If

                If rs_gps.EOF Then
                    ' DateTime.Parse throws on an unreadable hora_d or hora_mon. The outer Catch
                    ' then ends the sub, and the autotest refresh never runs. Example: "7:05:09
                    ' PM" is stored as "19:05:09".
                    Module1.dbs.Execute("insert into gps_reg (fecha,hora,fecha_d,hora_d,nom_cuenta,particion,tipo,codigo,descripcion,num_part,cuenta_mst,prioridad,latitud,longitud,receptor,linea,id_disp) values ('" & Module1.fecha_mon & "','" & Format(DateTime.Parse(Module1.hora_mon), "HH:mm:ss") & "','" & sql_texto(fecha_d) & "','" & Format(DateTime.Parse(hora_d), "HH:mm:ss") & "','" & sql_texto(lugar) & "','" & sql_texto(particion) & "','" & sql_texto(tipo) & "','" & sql_texto(codigo) & "','" & sql_texto(num_part_clv) & "','" & sql_texto(num_part) & "','" & sql_texto(cuenta_mst) & "','" & sql_texto(prioridad) & "','" & sql_texto(latitud) & "','" & sql_texto(longitud) & "','" & sql_texto(evento_id) & "','" & sql_texto(descrip) & "','" & sql_texto(id_disp) & "')")

                ElseIf id_disp <> "" Then
                    ' Every row with this id_disp is overwritten, including its cuenta_mst, so a
                    ' device that moves between accounts keeps one row.
                    Module1.dbs.Execute("update gps_reg set cuenta_mst = '" & sql_texto(cuenta_mst) & "',nom_cuenta = '" & sql_texto(lugar) & "',num_part = '" & sql_texto(num_part) & "',particion = '" & sql_texto(particion) & "', fecha = '" & Module1.fecha_mon & "',hora = '" & Format(DateTime.Parse(Module1.hora_mon), "HH:mm:ss") & "',fecha_d = '" & sql_texto(fecha_d) & "',hora_d = '" & Format(DateTime.Parse(hora_d), "HH:mm:ss") & "',latitud = '" & sql_texto(latitud) & "',longitud = '" & sql_texto(longitud) & "',tipo = '" & sql_texto(tipo) & "',codigo = '" & sql_texto(codigo) & "', descripcion = '" & sql_texto(num_part_clv) & "', id_disp = '" & sql_texto(id_disp) & "' where  id_disp = '" & sql_texto(id_disp) & "'")

                Else
                    ' Only reached when id_disp is empty, so this writes an empty id_disp to every
                    ' row of the account.
                    Module1.dbs.Execute("update gps_reg set  cuenta_mst = '" & sql_texto(cuenta_mst) & "',nom_cuenta = '" & sql_texto(lugar) & "',num_part = '" & sql_texto(num_part) & "',particion = '" & sql_texto(particion) & "', fecha = '" & Module1.fecha_mon & "',hora = '" & Format(DateTime.Parse(Module1.hora_mon), "HH:mm:ss") & "',fecha_d = '" & sql_texto(fecha_d) & "',hora_d = '" & Format(DateTime.Parse(hora_d), "HH:mm:ss") & "',latitud = '" & sql_texto(latitud) & "',longitud = '" & sql_texto(longitud) & "',tipo = '" & sql_texto(tipo) & "',codigo = '" & sql_texto(codigo) & "', descripcion = '" & sql_texto(num_part_clv) & "', id_disp = '" & sql_texto(id_disp) & "' where cuenta_mst = '" & sql_texto(cuenta_mst) & "'")

                End If
                rs_gps.Close()
                ' The GPS history entry is written on both the insert and the update path.
                hist_dat_gps({cuenta_mst, num_part, lugar, particion, hora_d, fecha_d, latitud, longitud, codigo, tipo, num_part_clv, prioridad, evento_id, descrip, id_disp, Nothing})
            End If

revisa_autotest:
            ' Reached by every path, including the inactive-zone jump, unless an exception
            ' occurred earlier.
            Call rs_opr.Open("select * from autotest where cuenta_mst = '" & sql_texto(cuenta_mst) & "' and num_part = '" & sql_texto(num_part) & "'", Module1.dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs_opr.EOF Then
                If Not IsDBNull(rs_opr.Fields("sincronico").Value) Then
                    ' Only accounts whose sincronico reads "False" get their timer restarted. A
                    ' null or "True" value leaves the autotest row untouched.
                    If rs_opr.Fields("sincronico").Value.ToString = "False" Then
                        ' Setting temp1 to '0' together with the current local time and date marks
                        ' this event as the start of a new test interval.
                        Call Module1.dbs.Execute("update autotest set temp1 = '0', hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & sql_texto(cuenta_mst) & "' and num_part = '" & sql_texto(num_part) & "'")
                    End If
                End If
            End If
            ' State > 0 means the recordset is open, so Close is never called on one that was
            ' never opened.
            If Not rs_opr Is Nothing Then
                If rs_opr.State > 0 Then
                    rs_opr.Close()
                End If
                rs_opr = Nothing
            End If

            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If

        Catch ex As Exception
            ' Any failure after the Try begins ends here, even after the notification thread or a
            ' history insert has already run. rs_gps is closed here because the normal path closes
            ' it only inside the GPS block.
            Err.Clear()
            If rs_gps IsNot Nothing AndAlso rs_gps.State > 0 Then rs_gps.Close()

            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            If Not rs_opr Is Nothing Then
                If rs_opr.State > 0 Then
                    rs_opr.Close()
                End If
                rs_opr = Nothing
            End If

            ' The event log gets only the message. errors_log also gets the account, place, panel,
            ' code and partition so the event can be found.
            Call Module1.eventlog_control.WriteEntry("Alarm CID modulo 2 - " & ex.Message)
            Call errors_log(ex.Message, "Servidor - Module2.4 - hist_dat_gps" & cuenta_mst & " - " & lugar & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & num_part_clv)
        End Try

    End Sub

    ''' <summary>
    ''' Turns Nothing or DBNull into "" and doubles single quotes, so "O'Neil" becomes "O''Neil"
    ''' inside a quoted SQL literal. Other objects are converted with CStr first.
    ''' </summary>
    Private Function sql_texto(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then
            Return ""
        End If
        Return CStr(valor).Replace("'", "''")
    End Function
End Module
