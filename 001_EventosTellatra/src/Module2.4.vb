Imports ADODB
Imports System.Threading

Partial Module Module2


    Private Sub verifica_group_sms_mail_notify(ByVal array_sms_msj_whats_mail As Object())
        ' The caller packs the event into a fixed positional array: index 0 is the account and 13
        ' the camera URL. Reordering or shortening it shifts every field below or throws
        ' IndexOutOfRangeException, which the outer Catch logs before anything is queued.
        Dim cuenta_padre As Object = array_sms_msj_whats_mail(0)
        Dim nombre_cliente As Object = array_sms_msj_whats_mail(1)
        Dim particion As Object = array_sms_msj_whats_mail(2)
        Dim tipo_alarma As Object = array_sms_msj_whats_mail(3)
        Dim prioridad As Object = array_sms_msj_whats_mail(4)
        Dim codigo As Object = array_sms_msj_whats_mail(5)
        Dim descripcion As Object = array_sms_msj_whats_mail(6)
        Dim num_part_zon As Object = array_sms_msj_whats_mail(7)
        Dim tx As Object = array_sms_msj_whats_mail(8)
        Dim latitude As Object = array_sms_msj_whats_mail(9)
        Dim longitude As Object = array_sms_msj_whats_mail(10)
        Dim latitude_longitude_camara As Object = array_sms_msj_whats_mail(11)
        Dim path_save_url_img As Object = array_sms_msj_whats_mail(12)
        Dim url_cam As Object = array_sms_msj_whats_mail(13)

        ' Builds SQL string literals by turning the value into text and doubling each single
        ' quote, so O'Brien becomes O''Brien inside the quotes. Convert.ToString turns Nothing and
        ' DBNull into an empty string, so missing values are stored as ''.
        Dim texto_sql As Func(Of Object, String) = Function(valor) Convert.ToString(valor).Replace("'", "''")

        Try
            Dim mrs_mst, conexion_mst As Recordset
            Dim lat_lng As String
            Dim measure_separate_coma As String
            Dim maps_url As String

            ''Datos de Clientes ''
            lat_lng = ""
            ' maps_url stays empty when neither the account row nor the event gives coordinates,
            ' and every queued message then carries an empty url.
            measure_separate_coma = ""
            maps_url = ""

            ''Maps Cliente''
            Dim mrs_maps_mst As Recordset

            mrs_maps_mst = New Recordset
            ' Reads the location saved on the account. Only the first matching row is used, and a
            ' missing account simply leaves lat_lng and maps_url empty.
            mrs_maps_mst.Open("Select cuenta,nombre,maps_google from cliente where cuenta = '" & texto_sql(cuenta_padre) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not mrs_maps_mst.EOF Then
                If Not IsDBNull(mrs_maps_mst.Fields("maps_google").Value) Then
                    If mrs_maps_mst.Fields("maps_google").Value.ToString <> "" Then
                        lat_lng = borra_space(mrs_maps_mst.Fields("maps_google").Value.ToString)
                        maps_url = "https://www.google.com/maps?q=" & Uri.EscapeDataString(lat_lng).ToString
                    End If
                End If
            End If
            mrs_maps_mst.Close()
            mrs_maps_mst = Nothing


            ' Event coordinates take precedence: when both are non-empty they overwrite the link
            ' built from the account's stored location. With late binding, a Nothing value
            ' compares equal to "" and is skipped like an empty one.
            If latitude <> "" And longitude <> "" Then
                lat_lng = borra_space(latitude & "," & longitude)
                maps_url = "https://www.google.com/maps?q=" & Uri.EscapeDataString(lat_lng).ToString
            End If

            ' Stays empty when no camera is configured, so the url_cam columns below then receive
            ' just "/images/".
            Dim Image_path As String = ""

            ' Only events with a camera location get a snapshot. The rest of the method still runs
            ' either way.
            If latitude_longitude_camara <> "" Then

                Dim fecha_sel, hora_sel As String
                Dim Archivo As String
                Dim Paths_camera_save_img(4) As String

                ' fecha_mon and hora_mon are module-level values, not part of the array. If either
                ' cannot be parsed, Date.Parse throws and the outer Catch skips every notification
                ' for this event.
                fecha_sel = Format(Date.Parse(fecha_mon), "yyyy-MM-dd")
                hora_sel = Format(Date.Parse(hora_mon), "HH-mm-ss")
                ' The file name is the account, a dash, the date as yyyy-MM-dd and then the time
                ' as HH-mm-ss, with no separator between date and time. Two events for one account
                ' in the same second share a name.
                Image_path = cuenta_padre & "-" & fecha_sel & hora_sel & ".jpg"
                ' Disk location under the system drive. The database rows below store only the
                ' web-relative form "/images/" plus the same file name, so both must keep the same
                ' name.
                Archivo = Environ("systemdrive") & "/sitios/tellatra/images/" & Image_path
                Paths_camera_save_img(0) = Archivo
                Paths_camera_save_img(1) = CStr(latitude_longitude_camara)
                Paths_camera_save_img(2) = CStr(path_save_url_img)
                Paths_camera_save_img(3) = CStr(url_cam)
                ' The snapshot is saved on a background thread and this method does not wait for
                ' it. The queued rows may therefore point at a file that is not yet written, or
                ' never gets written if grabar_file_url fails. The shared field holds only the
                ' most recent thread.
                thread_url_cam_m0 = New Thread(AddressOf grabar_file_url)
                ' As a background thread it does not keep the process alive at shutdown.
                thread_url_cam_m0.IsBackground = True
                thread_url_cam_m0.Start(Paths_camera_save_img)
            End If


            ''maps_google,codigo_msj_group, num_sms, Mensajes SMS''
            Try

                mrs_mst = New Recordset
                ' Each correos_conf row is one e-mail recipient of the account. This block has its
                ' own Try, so a failure here is logged and the SMS and app sections still run.
                mrs_mst.Open("select * from correos_conf where cuenta = '" & texto_sql(cuenta_padre) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                Do While Not mrs_mst.EOF

                    Dim mrs1 As New Recordset
                    Try
                    ' Acts as a filter: a recipient gets mail only if a correos_tipo row links its
                    ' id to this alarm type. Only existence is checked, not the row's contents.
                    mrs1.Open("select * from correos_tipo where cuenta = '" & texto_sql(cuenta_padre) & "' and id_mail = '" & texto_sql(mrs_mst.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo_alarma) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                    If Not mrs1.EOF Then
                        ' Queues one correos row per matching recipient, carrying the map link and
                        ' the camera image path. Another process is expected to read this table;
                        ' nothing is sent from here.
                        dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & texto_sql(cuenta_padre) & "','" & texto_sql(nombre_cliente) & "','" & texto_sql(particion) & "','" & texto_sql(tipo_alarma) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descripcion) & "','" & texto_sql(num_part_zon) & "','" & texto_sql(maps_url) & "','" & texto_sql(mrs_mst.Fields("mail").Value.ToString) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & "/images/" & texto_sql(Image_path) & "')")
                    End If
                    ' Each per-recipient recordset is closed before moving on, so only one filter
                    ' cursor is open at a time.
                    mrs1.Close()
                    Finally
                        If (mrs1.State And ObjectStateEnum.adStateOpen) <> 0 Then mrs1.Close()
                    End Try

                    mrs_mst.MoveNext()

                Loop
                mrs_mst.Close()
                mrs_mst = Nothing

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.0 - verifica_group_sms_mail_notify Correo" & cuenta_padre & " - " & nombre_cliente & " num_part: " & num_part_zon & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                If mrs_mst IsNot Nothing AndAlso (mrs_mst.State And ObjectStateEnum.adStateOpen) <> 0 Then mrs_mst.Close()
            End Try

            Dim mrs_maps, mrs_img_maps As Recordset

            ''SMS MSJ''
            Try
            mrs_maps = New Recordset
            ' The account-level SMS block has its own Try, so a failure here is logged and the
            ' WhatsApp/Telegram and group sections still run for this event.
            mrs_maps.Open("select * from sms_msj_conf where cuenta = '" & texto_sql(cuenta_padre) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Do While Not mrs_maps.EOF

                mrs_img_maps = New Recordset
                mrs_img_maps.Open("select * from sms_msj_tipo where cuenta = '" & texto_sql(cuenta_padre) & "' and id_sms = '" & texto_sql(mrs_maps.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo_alarma) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                ' Same existence filter as for mail, keyed by id_sms and the alarm type.
                If Not mrs_img_maps.EOF Then
                    ' Unlike the e-mail and WhatsApp queues, sms_msj gets the number, port and map
                    ' link but no camera image path.
                    sms_msj(cuenta_padre, nombre_cliente, particion, tipo_alarma, prioridad, codigo, descripcion, num_part_zon, mrs_maps.Fields("num_sms").Value.ToString, mrs_maps.Fields("puerto").Value.ToString, maps_url)
                End If
                mrs_img_maps.Close()

                mrs_maps.MoveNext()

            Loop
            mrs_maps.Close()
            mrs_maps = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.0 - verifica_group_sms_mail_notify SMS" & cuenta_padre & " - " & nombre_cliente & " num_part: " & num_part_zon & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                If mrs_img_maps IsNot Nothing AndAlso (mrs_img_maps.State And ObjectStateEnum.adStateOpen) <> 0 Then mrs_img_maps.Close()
                If mrs_maps IsNot Nothing AndAlso (mrs_maps.State And ObjectStateEnum.adStateOpen) <> 0 Then mrs_maps.Close()
            End Try


            ''Grabar DB_App''
            Dim mrs_whats_usr As Recordset
            Try

                mrs_whats_usr = New Recordset
                ' Each whats_msj_conf row is one chat contact. The loop's outer Try stops
                ' processing the remaining contacts on an error. The inner Try around each
                ' contact's type lookup lets later contacts continue.
                mrs_whats_usr.Open("select * from whats_msj_conf where cuenta = '" & texto_sql(cuenta_padre) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                Do While Not mrs_whats_usr.EOF
                    ' Resolves the channel from two flags that must read exactly "True", as a
                    ' Boolean column prints. If both are set, WhatsApp wins because it is checked
                    ' last. If neither is set, service stays empty but the row is still queued.
                    Dim service = ""
                    If Not IsDBNull(mrs_whats_usr.Fields("send_telegram").Value) Then
                        If mrs_whats_usr.Fields("send_telegram").Value.ToString <> "" Then
                            If mrs_whats_usr.Fields("send_telegram").Value.ToString = "True" Then
                                service = "Telegram"
                            End If
                        End If
                    End If
                    If Not IsDBNull(mrs_whats_usr.Fields("send_whatsapp").Value) Then
                        If mrs_whats_usr.Fields("send_whatsapp").Value.ToString <> "" Then
                            If mrs_whats_usr.Fields("send_whatsapp").Value.ToString = "True" Then
                                service = "Whatsapp"
                            End If
                        End If
                    End If

                    ''Mensajes a que grupo mgs group''
                    Dim Recordset_whats_grupos As Recordset
                    Try
                        Recordset_whats_grupos = New Recordset
                        Recordset_whats_grupos.Open("select * from whats_msj_tipo where cuenta = '" & texto_sql(cuenta_padre) & "' and id_sms = '" & texto_sql(mrs_whats_usr.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo_alarma) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If Not Recordset_whats_grupos.EOF Then
                            Try
                                ' The insert has its own Try, so a failed insert is logged and
                                ' carga_db_app still runs for this contact.
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & texto_sql(cuenta_padre) & "','" & texto_sql(nombre_cliente) & "','" & texto_sql(particion) & "','" & texto_sql(tipo_alarma) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descripcion) & "','" & texto_sql(num_part_zon) & "','" & texto_sql(maps_url) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & texto_sql(mrs_whats_usr.Fields("num_sms").Value.ToString) & "','" & service & "','" & "/images/" & texto_sql(Image_path) & "')")
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servidor - Module2.0 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cuenta_padre & " - " & nombre_cliente & " num_part: " & num_part_zon & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                            End Try

                            '' ''En DB_App, hay que insertar por usuario''
                            carga_db_app(codigo, descripcion, cuenta_padre, nombre_cliente, num_part_zon, particion, tipo_alarma)

                        End If
                        Recordset_whats_grupos.Close()
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.0 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cuenta_padre & " - " & nombre_cliente & " num_part: " & num_part_zon & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    End Try

                    mrs_whats_usr.MoveNext()
                Loop
                mrs_whats_usr.Close()

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.0 - verifica_group_sms_mail_notify Whats" & cuenta_padre & " - " & nombre_cliente & " num_part: " & num_part_zon & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                ' Besides the log table, this failure also goes to the Windows event log through
                ' eventlog_control.
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " & ex.Message)
            End Try
            ''Mensajes a que grupo mgs group''
            Dim Recordset_grupos As Recordset
            Recordset_grupos = New Recordset
            ' Implicit join: groups linked to the account through grupos1.cuenta_mst, with
            ' grupos1.id_grupo matching grupos.id. Every group table below is keyed by the group's
            ' nombre, not its id, so two groups with the same name share configuration.
            Recordset_grupos.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & texto_sql(cuenta_padre) & "' and grupos1.id_grupo =  grupos.id", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Do While Not Recordset_grupos.EOF

                ''Correos de los Grupos''
                Dim mrs1 As Recordset = Nothing
                Try
                    mrs_mst = New Recordset
                    mrs_mst.Open("select * from correos_group_conf where grupo = '" & texto_sql(Recordset_grupos.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    Do While Not mrs_mst.EOF

                        mrs1 = New Recordset
                        mrs1.Open("select * from correos_group_tipo where grupo = '" & texto_sql(Recordset_grupos.Fields("nombre").Value.ToString) & "' and id_mail = '" & texto_sql(mrs_mst.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo_alarma) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                        If Not mrs1.EOF Then
                            ' Same row shape as the account-level e-mail insert. A contact who is
                            ' both an account recipient and a group recipient gets one queued row
                            ' for each.
                            dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & texto_sql(cuenta_padre) & "','" & texto_sql(nombre_cliente) & "','" & texto_sql(particion) & "','" & texto_sql(tipo_alarma) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descripcion) & "','" & texto_sql(num_part_zon) & "','" & texto_sql(maps_url) & "','" & texto_sql(mrs_mst.Fields("mail").Value.ToString) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & "/images/" & texto_sql(Image_path) & "')")
                        End If
                        mrs1.Close()

                        mrs_mst.MoveNext()
                    Loop
                    mrs_mst.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - verifica_group_sms_mail_notify - grupo correo" & cuenta_padre & " - " & nombre_cliente & " num_part: " & num_part_zon & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If mrs1 IsNot Nothing AndAlso (mrs1.State And ObjectStateEnum.adStateOpen) <> 0 Then mrs1.Close()
                    If mrs_mst IsNot Nothing AndAlso (mrs_mst.State And ObjectStateEnum.adStateOpen) <> 0 Then mrs_mst.Close()
                End Try

                ''SMS de los Grupos''
                Try
                    mrs_maps = New Recordset
                    mrs_maps.Open("select * from sms_msj_group_conf where grupo = '" & texto_sql(Recordset_grupos.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    Do While Not mrs_maps.EOF

                        mrs_img_maps = New Recordset
                        ' Group SMS uses the same existence filter as the account SMS, with the
                        ' grupo name in place of the account.
                        mrs_img_maps.Open("select * from sms_msj_group_tipo where grupo = '" & texto_sql(Recordset_grupos.Fields("nombre").Value.ToString) & "' and id_sms = '" & texto_sql(mrs_maps.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo_alarma) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If Not mrs_img_maps.EOF Then
                            sms_msj(cuenta_padre, nombre_cliente, particion, tipo_alarma, prioridad, codigo, descripcion, num_part_zon, mrs_maps.Fields("num_sms").Value.ToString, mrs_maps.Fields("puerto").Value.ToString, maps_url)
                        End If
                        mrs_img_maps.Close()

                        mrs_maps.MoveNext()
                    Loop
                    mrs_maps.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - verifica_group_sms_mail_notify - grupo sms" & cuenta_padre & " - " & nombre_cliente & " num_part: " & num_part_zon & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If mrs_img_maps IsNot Nothing AndAlso (mrs_img_maps.State And ObjectStateEnum.adStateOpen) <> 0 Then mrs_img_maps.Close()
                    If mrs_maps IsNot Nothing AndAlso (mrs_maps.State And ObjectStateEnum.adStateOpen) <> 0 Then mrs_maps.Close()
                End Try

                ''Grabar DB_App''
                Dim Recordset_whats_grupos As Recordset = Nothing
                Try
                    mrs_whats_usr = New Recordset
                    mrs_whats_usr.Open("select * from whats_msj_group_conf where grupo = '" & texto_sql(Recordset_grupos.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    Do While Not mrs_whats_usr.EOF
                        ' Same channel precedence as for account contacts: WhatsApp overrides
                        ' Telegram, and with neither flag set service is empty.
                        Dim service = ""
                        If Not IsDBNull(mrs_whats_usr.Fields("send_telegram").Value) Then
                            If mrs_whats_usr.Fields("send_telegram").Value.ToString <> "" Then
                                If mrs_whats_usr.Fields("send_telegram").Value.ToString = "True" Then
                                    service = "Telegram"
                                End If
                            End If
                        End If
                        If Not IsDBNull(mrs_whats_usr.Fields("send_whatsapp").Value) Then
                            If mrs_whats_usr.Fields("send_whatsapp").Value.ToString <> "" Then
                                If mrs_whats_usr.Fields("send_whatsapp").Value.ToString = "True" Then
                                    service = "Whatsapp"
                                End If
                            End If
                        End If

                        Recordset_whats_grupos = New Recordset
                        Recordset_whats_grupos.Open("select * from whats_msj_group_tipo where grupo = '" & texto_sql(Recordset_grupos.Fields("nombre").Value.ToString) & "' and id_sms = '" & texto_sql(mrs_whats_usr.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo_alarma) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If Not Recordset_whats_grupos.EOF Then
                            ' As in the account-level section, the insert has its own Try, so a
                            ' failed insert is logged and carga_db_app and the group's remaining
                            ' contacts still run.
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & texto_sql(cuenta_padre) & "','" & texto_sql(nombre_cliente) & "','" & texto_sql(particion) & "','" & texto_sql(tipo_alarma) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descripcion) & "','" & texto_sql(num_part_zon) & "','" & texto_sql(maps_url) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & texto_sql(mrs_whats_usr.Fields("num_sms").Value.ToString) & "','" & service & "','" & "/images/" & texto_sql(Image_path) & "')")
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cuenta_padre & " - " & nombre_cliente & " num_part: " & num_part_zon & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                            End Try
                            carga_db_app(codigo, descripcion, cuenta_padre, nombre_cliente, num_part_zon, particion, tipo_alarma)
                        End If
                        Recordset_whats_grupos.Close()
                        mrs_whats_usr.MoveNext()
                    Loop
                    mrs_whats_usr.Close()
                    mrs_whats_usr = Nothing
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - verifica_group_sms_mail_notify - grupo whats" & cuenta_padre & " - " & nombre_cliente & " num_part: " & num_part_zon & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If Recordset_whats_grupos IsNot Nothing AndAlso (Recordset_whats_grupos.State And ObjectStateEnum.adStateOpen) <> 0 Then Recordset_whats_grupos.Close()
                    If mrs_whats_usr IsNot Nothing AndAlso (mrs_whats_usr.State And ObjectStateEnum.adStateOpen) <> 0 Then mrs_whats_usr.Close()
                End Try
                ' Advances to the next group only after all three channel sections, so each
                ' group's channels are queued together in the order mail, SMS, then app messages.
                Recordset_grupos.MoveNext()
            Loop
            Recordset_grupos.Close()
            Recordset_grupos = Nothing

        Catch ex As Exception
            Err.Clear()
            ' Catches anything not handled by an inner block: array access,
            ' the group query or date parsing. Whatever was already queued before the
            ' error stays in the tables.
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - verifica_group_sms_mail_notify" & cuenta_padre & " - " & nombre_cliente & " num_part: " & num_part_zon & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
        End Try


    End Sub


End Module
