Imports ADODB
Partial Module Module2_9

    ''' <summary>
    ''' Turns a field value into text for a single-quoted SQL literal. Nothing and DBNull become an
    ''' empty string, and each single quote is doubled, so O'Brien is written as O''Brien.
    ''' </summary>
    Private Function sql_texto_m9(valor As Object) As String
        Dim texto As String = If(valor Is Nothing OrElse IsDBNull(valor), "", CStr(valor))
        Return texto.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Takes one event as a 14-element array: account, account name, partition, event type,
    ''' priority, code, description, zone number, token, two location parts, a value that triggers
    ''' the snapshot, and a user and key for it. For each recipient whose settings include the event
    ''' type, it queues an email row, sends an SMS, or queues a Telegram/WhatsApp row. It does this
    ''' first for the account and then for every group linked to it.
    ''' </summary>
    Private Sub verifica_group_sms_mail_notify(array_sms_msj_whats_mail As Object())
        Dim cuenta_sms_msj_whats_mail = array_sms_msj_whats_mail(0)
        Dim nom_cuenta_sms_msj_whats_mail = array_sms_msj_whats_mail(1)
        Dim particion_sms_msj_whats_mail = array_sms_msj_whats_mail(2)
        Dim tipo_sms_msj_whats_mail = array_sms_msj_whats_mail(3)
        Dim prioridad_sms_msj_whats_mail = array_sms_msj_whats_mail(4)
        Dim codigo_sms_msj_whats_mail = array_sms_msj_whats_mail(5)
        Dim descripcion_sms_msj_whats_mail = array_sms_msj_whats_mail(6)
        ' The event number. It is stored in num_part of every queued row and also appears in every
        ' error log message.
        Dim numero_sms_msj_whats_mail = array_sms_msj_whats_mail(7)
        ' Index 8 is read but not used anywhere later in this method.
        Dim token_sms_msj_whats_mail = array_sms_msj_whats_mail(8)
        ' Indexes 9 and 10 are joined with a comma. When both are non-empty, the result replaces
        ' the map location stored for the account.
        Dim local_sms_msj_whats_mail = array_sms_msj_whats_mail(9)
        Dim zona_sms_msj_whats_mail = array_sms_msj_whats_mail(10)
        ' Index 11 starts the camera capture when it is non-empty. It is passed to grabar_file_url
        ' as the second element of that thread's argument array.
        Dim id_telegram_sms_msj_whats_mail = array_sms_msj_whats_mail(11)
        Dim usuario_sms_msj_whats_mail = array_sms_msj_whats_mail(12)
        Dim clave_sms_msj_whats_mail = array_sms_msj_whats_mail(13)

        ' A second name for index 11, used only to decide whether a snapshot file is captured and
        ' named.
        Dim id_telegram_sms_msj_whats_mail_location = id_telegram_sms_msj_whats_mail
        Dim recordset_correo_group_list As Recordset
        Dim recordset_correo_group_tipo As Recordset
        Dim recordset_mail_notify As Recordset
        Dim recordset_mail_notify_tipo As Recordset
        Dim recordset_whats_notify As Recordset
        Dim recordset_whats_notify_tipo As Recordset
        Dim rs_gr_list_group As Recordset

        Try
            'obtener ubicacion y generar URL del mapa
            Dim temp_image_cam1_cod As String = ""
            ' Stays empty when no location is found. The url column of every queued row and the
            ' link given to sms_msj are then empty too.
            Dim url_live_cam1 As String = ""
            Dim gcm_text_conf As New Recordset
            ' Reads the location stored for the account in cliente.maps_google. If no row matches,
            ' the URL stays empty unless the event's own location parts are filled in.
            gcm_text_conf.Open("Select cuenta,nombre,maps_google from cliente where cuenta = '" & sql_texto_m9(cuenta_sms_msj_whats_mail) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not gcm_text_conf.EOF Then
                If Not IsDBNull(gcm_text_conf.Fields("maps_google").Value) Then
                    ' Skips a stored value that is DBNull or an empty string, so no map link is
                    ' built from nothing.
                    If Not gcm_text_conf.Fields("maps_google").Value.ToString = "" Then
                        temp_image_cam1_cod = borra_space(gcm_text_conf.Fields("maps_google").Value.ToString)
                        ' The location text goes through borra_space, then Uri.EscapeDataString,
                        ' and is added after q= in a Google Maps query. For example, a value of
                        ' -34.6,-58.4 becomes -34.6%2C-58.4 in the link.
                        url_live_cam1 = "https://www.google.com/maps?q=" & Uri.EscapeDataString(temp_image_cam1_cod).ToString
                    End If
                End If


            End If
            gcm_text_conf.Close()
            gcm_text_conf = Nothing
            ' The event's own location parts take precedence over the account's stored location.
            ' Both parts must be non-empty, so a single filled part leaves the stored location in
            ' place.
            If local_sms_msj_whats_mail <> "" And zona_sms_msj_whats_mail <> "" Then
                temp_image_cam1_cod = borra_space(local_sms_msj_whats_mail & "," & zona_sms_msj_whats_mail)
                url_live_cam1 = "https://www.google.com/maps?q=" & Uri.EscapeDataString(temp_image_cam1_cod).ToString
            End If
            Dim temp_nombre_imagen As String = ""
            ' When no snapshot is taken, temp_nombre_imagen stays empty. Every url_cam column
            ' below then holds just "/images/".
            If id_telegram_sms_msj_whats_mail_location <> "" Then
                ' Uses the module-level fecha_mon and hora_mon, which must hold the current
                ' event's date and time in a form Date.Parse accepts. A value it cannot parse
                ' throws and jumps to the outer catch, which skips every notification.
                Dim fecha_creada1 As String = Format(Date.Parse(fecha_mon), "yyyy-MM-dd")
                Dim hora_creada1 As String = Format(Date.Parse(hora_mon), "HH-mm-ss")
                ' The file name is the account, a dash, the date as yyyy-MM-dd and the time as
                ' HH-mm-ss, with nothing between date and time. Account 1001 at 14:05:09 gives a
                ' name like 1001-yyyy-MM-dd14-05-09.jpg.
                temp_nombre_imagen = cuenta_sms_msj_whats_mail & "-" & fecha_creada1 & hora_creada1 & ".jpg"
                ' The file is saved under sitios/tellatra/images on the system drive. The queued
                ' rows refer to it by the relative path /images/ plus the file name.
                Dim filepaths As String = Environ("systemdrive") & "/sitios/tellatra/images/" & temp_nombre_imagen
                ' Argument array for grabar_file_url: target path, snapshot value, user, key, and
                ' a fifth slot left as Nothing.
                Dim array_cam_0 As String() = {filepaths, id_telegram_sms_msj_whats_mail_location, usuario_sms_msj_whats_mail, clave_sms_msj_whats_mail, Nothing}
                ' The capture runs on its own thread, stored in the module field
                ' thread_url_cam_m9, and is never joined. Notification rows can therefore be
                ' queued before the image file exists. Each call overwrites the field with the
                ' newest thread.
                thread_url_cam_m9 = New Threading.Thread(AddressOf grabar_file_url)
                ' A background thread does not keep the service process alive if the service stops
                ' while a capture is running.
                thread_url_cam_m9.IsBackground = True
                thread_url_cam_m9.Start(array_cam_0)
            End If


            ' This Try covers only the account email stage. An error here is logged and the SMS
            ' stage still runs.
            Try
                recordset_correo_group_list = New Recordset
                ' Each correos_conf row is one email recipient of the account. Its id is linked to
                ' the event types it subscribes to in correos_tipo.
                recordset_correo_group_list.Open("select * from correos_conf where cuenta = '" & sql_texto_m9(cuenta_sms_msj_whats_mail) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                Do While Not recordset_correo_group_list.EOF
                    recordset_correo_group_tipo = New Recordset
                    ' A recipient gets the event only if correos_tipo has a row for this account,
                    ' recipient id and event type. With no matching row, nothing is queued for
                    ' that recipient.
                    recordset_correo_group_tipo.Open("select * from correos_tipo where cuenta = '" & sql_texto_m9(cuenta_sms_msj_whats_mail) & "' and id_mail = '" & sql_texto_m9(recordset_correo_group_list.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto_m9(tipo_sms_msj_whats_mail) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If Not recordset_correo_group_tipo.EOF = True Then
                        ' Email is not sent from here. A row is queued in correos with the event
                        ' data, map URL, recipient address, event date and time, and snapshot
                        ' path, for another process to send.
                        dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & sql_texto_m9(cuenta_sms_msj_whats_mail) & "','" & sql_texto_m9(nom_cuenta_sms_msj_whats_mail) & "','" & sql_texto_m9(particion_sms_msj_whats_mail) & "','" & sql_texto_m9(tipo_sms_msj_whats_mail) & "','" & sql_texto_m9(prioridad_sms_msj_whats_mail) & "','" & sql_texto_m9(codigo_sms_msj_whats_mail) & "','" & sql_texto_m9(descripcion_sms_msj_whats_mail) & "','" & sql_texto_m9(numero_sms_msj_whats_mail) & "','" & sql_texto_m9(url_live_cam1) & "','" & sql_texto_m9(recordset_correo_group_list.Fields("mail").Value.ToString) & "','" & sql_texto_m9(fecha_mon) & "','" & sql_texto_m9(hora_mon) & "','" & "/images/" & sql_texto_m9(temp_nombre_imagen) & "')")
                    End If
                    recordset_correo_group_tipo.Close()
                    recordset_correo_group_list.MoveNext()
                Loop
                recordset_correo_group_list.Close()
                recordset_correo_group_list = Nothing
            Catch ex10 As Exception
                ' Err.Clear resets the legacy Err object so an old error does not leak into later
                ' code that checks Err.
                Err.Clear()
                errors_log(ex10.Message, "Servidor - Module2.9 - verifica_group_sms_mail_notify Correo" & cuenta_sms_msj_whats_mail & " - " & nom_cuenta_sms_msj_whats_mail & " num_part: " & numero_sms_msj_whats_mail & " codigo: " & codigo_sms_msj_whats_mail & " particion:" & particion_sms_msj_whats_mail & " descrip: " & descripcion_sms_msj_whats_mail)
                If recordset_correo_group_tipo IsNot Nothing AndAlso recordset_correo_group_tipo.State > 0 Then recordset_correo_group_tipo.Close()
                If recordset_correo_group_list IsNot Nothing AndAlso recordset_correo_group_list.State > 0 Then recordset_correo_group_list.Close()
            End Try
            ' The account SMS stage has its own Try. Any error here is logged, and the
            ' Telegram/WhatsApp stage and all groups still run.
            Try
            recordset_mail_notify = New Recordset
            recordset_mail_notify.Open("select * from sms_msj_conf where cuenta = '" & sql_texto_m9(cuenta_sms_msj_whats_mail) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Do While Not recordset_mail_notify.EOF
                recordset_mail_notify_tipo = New Recordset
                ' Same subscription check as email, using sms_msj_tipo with the recipient's id
                ' matched against id_sms.
                recordset_mail_notify_tipo.Open("select * from sms_msj_tipo where cuenta = '" & sql_texto_m9(cuenta_sms_msj_whats_mail) & "' and id_sms = '" & sql_texto_m9(recordset_mail_notify.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto_m9(tipo_sms_msj_whats_mail) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not recordset_mail_notify_tipo.EOF = True Then

                    ' SMS is sent directly and synchronously through sms_msj, not queued. It uses
                    ' the recipient's num_sms and puerto plus the map URL, so a slow send delays
                    ' every later notification.
                    sms_msj(cuenta_sms_msj_whats_mail, nom_cuenta_sms_msj_whats_mail, particion_sms_msj_whats_mail, tipo_sms_msj_whats_mail, prioridad_sms_msj_whats_mail, codigo_sms_msj_whats_mail, descripcion_sms_msj_whats_mail, numero_sms_msj_whats_mail, recordset_mail_notify.Fields("num_sms").Value.ToString, recordset_mail_notify.Fields("puerto").Value.ToString, url_live_cam1)

                End If
                recordset_mail_notify_tipo.Close()
                recordset_mail_notify.MoveNext()
            Loop
            recordset_mail_notify.Close()
            recordset_mail_notify = Nothing
            Catch ex10 As Exception
                Err.Clear()
                errors_log(ex10.Message, "Servidor - Module2.9 - verifica_group_sms_mail_notify SMS" & cuenta_sms_msj_whats_mail & " - " & nom_cuenta_sms_msj_whats_mail & " num_part: " & numero_sms_msj_whats_mail & " codigo: " & codigo_sms_msj_whats_mail & " particion:" & particion_sms_msj_whats_mail & " descrip: " & descripcion_sms_msj_whats_mail)
                If recordset_mail_notify_tipo IsNot Nothing AndAlso recordset_mail_notify_tipo.State > 0 Then recordset_mail_notify_tipo.Close()
                If recordset_mail_notify IsNot Nothing AndAlso recordset_mail_notify.State > 0 Then recordset_mail_notify.Close()
            End Try
            ' This Try covers the account Telegram/WhatsApp stage. Its catch also writes to the
            ' Windows event log as well as errors_log.
            Try
                recordset_whats_notify = New Recordset
                recordset_whats_notify.Open("select * from whats_msj_conf where cuenta = '" & sql_texto_m9(cuenta_sms_msj_whats_mail) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                Do While Not recordset_whats_notify.EOF
                    ' The channel written into the service column. It is empty when neither flag
                    ' is True.
                    Dim temp_send_chaneel As String = ""
                    If Not IsDBNull(recordset_whats_notify.Fields("send_telegram").Value) Then
                        If Not recordset_whats_notify.Fields("send_telegram").Value.ToString = "" Then
                            ' The flag is compared as text, so only a value whose ToString is
                            ' exactly "True" selects the channel.
                            If recordset_whats_notify.Fields("send_telegram").Value.ToString = "True" Then
                                temp_send_chaneel = "Telegram"
                            End If
                        End If
                    End If
                    ' WhatsApp is checked after Telegram. When both flags are True, the row is
                    ' queued as Whatsapp and no Telegram row is queued.
                    If Not IsDBNull(recordset_whats_notify.Fields("send_whatsapp").Value) Then
                        If Not recordset_whats_notify.Fields("send_whatsapp").Value.ToString = "" Then
                            If recordset_whats_notify.Fields("send_whatsapp").Value.ToString = "True" Then
                                temp_send_chaneel = "Whatsapp"
                            End If
                        End If
                    End If
                    ' A per-recipient Try. A failure for one recipient is logged and the loop
                    ' still moves on, because MoveNext sits outside this block.
                    Try
                        recordset_whats_notify_tipo = New Recordset
                        ' The recipient's id is matched against the id_sms column of
                        ' whats_msj_tipo, the same column name the SMS type table uses.
                        recordset_whats_notify_tipo.Open("select * from whats_msj_tipo where cuenta = '" & sql_texto_m9(cuenta_sms_msj_whats_mail) & "' and id_sms = '" & sql_texto_m9(recordset_whats_notify.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto_m9(tipo_sms_msj_whats_mail) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If Not recordset_whats_notify_tipo.EOF = True Then
                            Try
                                ' Queues the message in whats_msj with the recipient's num_sms as
                                ' num_sms1, the chosen channel as service, and the snapshot path.
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & sql_texto_m9(cuenta_sms_msj_whats_mail) & "','" & sql_texto_m9(nom_cuenta_sms_msj_whats_mail) & "','" & sql_texto_m9(particion_sms_msj_whats_mail) & "','" & sql_texto_m9(tipo_sms_msj_whats_mail) & "','" & sql_texto_m9(prioridad_sms_msj_whats_mail) & "','" & sql_texto_m9(codigo_sms_msj_whats_mail) & "','" & sql_texto_m9(descripcion_sms_msj_whats_mail) & "','" & sql_texto_m9(numero_sms_msj_whats_mail) & "','" & sql_texto_m9(url_live_cam1) & "','" & sql_texto_m9(fecha_mon) & "','" & sql_texto_m9(hora_mon) & "','" & sql_texto_m9(recordset_whats_notify.Fields("num_sms").Value.ToString) & "','" & temp_send_chaneel & "','" & "/images/" & sql_texto_m9(temp_nombre_imagen) & "')")
                            Catch ex18 As Exception
                                Err.Clear()
                                errors_log(ex18.Message, "Servidor - Module2.9 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cuenta_sms_msj_whats_mail & " - " & nom_cuenta_sms_msj_whats_mail & " num_part: " & numero_sms_msj_whats_mail & " codigo: " & codigo_sms_msj_whats_mail & " particion:" & particion_sms_msj_whats_mail & " descrip: " & descripcion_sms_msj_whats_mail)
                            End Try
                            ' Runs once for each matching recipient. When several recipients
                            ' subscribe to the event, carga_db_app is called several times for the
                            ' same event.
                            carga_db_app(codigo_sms_msj_whats_mail, descripcion_sms_msj_whats_mail, cuenta_sms_msj_whats_mail, nom_cuenta_sms_msj_whats_mail, numero_sms_msj_whats_mail, particion_sms_msj_whats_mail, tipo_sms_msj_whats_mail)
                        End If
                        recordset_whats_notify_tipo.Close()
                    Catch ex19 As Exception
                        Err.Clear()
                        errors_log(ex19.Message, "Servidor - Module2.9 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cuenta_sms_msj_whats_mail & " - " & nom_cuenta_sms_msj_whats_mail & " num_part: " & numero_sms_msj_whats_mail & " codigo: " & codigo_sms_msj_whats_mail & " particion:" & particion_sms_msj_whats_mail & " descrip: " & descripcion_sms_msj_whats_mail)
                    End Try
                    recordset_whats_notify.MoveNext()

                Loop
                recordset_whats_notify.Close()

            Catch ex9 As Exception
                Err.Clear()
                errors_log(ex9.Message, "Servidor - Module2.9 - verifica_group_sms_mail_notify Whats" & cuenta_sms_msj_whats_mail & " - " & nom_cuenta_sms_msj_whats_mail & " num_part: " & numero_sms_msj_whats_mail & " codigo: " & codigo_sms_msj_whats_mail & " particion:" & particion_sms_msj_whats_mail & " descrip: " & descripcion_sms_msj_whats_mail)
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " & ex9.Message)
            End Try

            ' Account recipients are all processed before this point. Now every group linked to
            ' the account gets the same three channels.
            rs_gr_list_group = New Recordset
            ' Joins grupos with grupos1 on the group id and keeps the groups whose
            ' grupos1.cuenta_mst is this account. Each group's settings are then looked up by its
            ' nombre.
            rs_gr_list_group.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & sql_texto_m9(cuenta_sms_msj_whats_mail) & "' and grupos1.id_grupo =  grupos.id", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Do While Not rs_gr_list_group.EOF
                ' Each channel inside a group has its own Try. A failure in one channel is logged,
                ' and the other channels and the next group still run.
                Try
                    recordset_correo_group_list = New Recordset
                    ' Group email recipients are keyed by the group name, not by the account.
                    ' Their subscriptions are in correos_group_tipo.
                    recordset_correo_group_list.Open("select * from correos_group_conf where grupo = '" & sql_texto_m9(rs_gr_list_group.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    Do While Not recordset_correo_group_list.EOF
                        recordset_correo_group_tipo = New Recordset
                        recordset_correo_group_tipo.Open("select * from correos_group_tipo where grupo = '" & sql_texto_m9(rs_gr_list_group.Fields("nombre").Value.ToString) & "' and id_mail = '" & sql_texto_m9(recordset_correo_group_list.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto_m9(tipo_sms_msj_whats_mail) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If Not recordset_correo_group_tipo.EOF = True Then
                            ' Same correos row as the account email stage, with the account's
                            ' event data and the group recipient's address. A recipient configured
                            ' both on the account and in a group gets two rows.
                            dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & sql_texto_m9(cuenta_sms_msj_whats_mail) & "','" & sql_texto_m9(nom_cuenta_sms_msj_whats_mail) & "','" & sql_texto_m9(particion_sms_msj_whats_mail) & "','" & sql_texto_m9(tipo_sms_msj_whats_mail) & "','" & sql_texto_m9(prioridad_sms_msj_whats_mail) & "','" & sql_texto_m9(codigo_sms_msj_whats_mail) & "','" & sql_texto_m9(descripcion_sms_msj_whats_mail) & "','" & sql_texto_m9(numero_sms_msj_whats_mail) & "','" & sql_texto_m9(url_live_cam1) & "','" & sql_texto_m9(recordset_correo_group_list.Fields("mail").Value.ToString) & "','" & sql_texto_m9(fecha_mon) & "','" & sql_texto_m9(hora_mon) & "','" & "/images/" & sql_texto_m9(temp_nombre_imagen) & "')")
                        End If
                        recordset_correo_group_tipo.Close()
                        recordset_correo_group_list.MoveNext()
                    Loop
                    recordset_correo_group_list.Close()
                Catch ex10 As Exception
                    Err.Clear()
                    errors_log(ex10.Message, "Servicio Eventos - Module2.9 - verifica_group_sms_mail_notify - grupo correo" & cuenta_sms_msj_whats_mail & " - " & nom_cuenta_sms_msj_whats_mail & " num_part: " & numero_sms_msj_whats_mail & " codigo: " & codigo_sms_msj_whats_mail & " particion:" & particion_sms_msj_whats_mail & " descrip: " & descripcion_sms_msj_whats_mail)
                    If recordset_correo_group_tipo IsNot Nothing AndAlso recordset_correo_group_tipo.State > 0 Then recordset_correo_group_tipo.Close()
                    If recordset_correo_group_list IsNot Nothing AndAlso recordset_correo_group_list.State > 0 Then recordset_correo_group_list.Close()
                End Try

                Try
                    recordset_mail_notify = New Recordset
                    ' Group SMS recipients come from sms_msj_group_conf and are filtered by
                    ' sms_msj_group_tipo on the group name, id and event type.
                    recordset_mail_notify.Open("select * from sms_msj_group_conf where grupo = '" & sql_texto_m9(rs_gr_list_group.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    Do While Not recordset_mail_notify.EOF
                        recordset_mail_notify_tipo = New Recordset
                        recordset_mail_notify_tipo.Open("select * from sms_msj_group_tipo where grupo = '" & sql_texto_m9(rs_gr_list_group.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_texto_m9(recordset_mail_notify.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto_m9(tipo_sms_msj_whats_mail) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If Not recordset_mail_notify_tipo.EOF = True Then

                            ' Sent synchronously through sms_msj, the same way as the account SMS
                            ' stage.
                            sms_msj(cuenta_sms_msj_whats_mail, nom_cuenta_sms_msj_whats_mail, particion_sms_msj_whats_mail, tipo_sms_msj_whats_mail, prioridad_sms_msj_whats_mail, codigo_sms_msj_whats_mail, descripcion_sms_msj_whats_mail, numero_sms_msj_whats_mail, recordset_mail_notify.Fields("num_sms").Value.ToString, recordset_mail_notify.Fields("puerto").Value.ToString, url_live_cam1)
                        End If

                        recordset_mail_notify_tipo.Close()
                        recordset_mail_notify.MoveNext()

                    Loop
                    recordset_mail_notify.Close()
                Catch ex10 As Exception
                    Err.Clear()
                    errors_log(ex10.Message, "Servicio Eventos - Module2.9 - verifica_group_sms_mail_notify - grupo sms" & cuenta_sms_msj_whats_mail & " - " & nom_cuenta_sms_msj_whats_mail & " num_part: " & numero_sms_msj_whats_mail & " codigo: " & codigo_sms_msj_whats_mail & " particion:" & particion_sms_msj_whats_mail & " descrip: " & descripcion_sms_msj_whats_mail)
                    If recordset_mail_notify_tipo IsNot Nothing AndAlso recordset_mail_notify_tipo.State > 0 Then recordset_mail_notify_tipo.Close()
                    If recordset_mail_notify IsNot Nothing AndAlso recordset_mail_notify.State > 0 Then recordset_mail_notify.Close()
                End Try

                Try
                    recordset_whats_notify = New Recordset
                    ' Group Telegram/WhatsApp recipients, with the same channel rules as the
                    ' account stage: only an exact "True" counts, and WhatsApp wins when both
                    ' flags are set.
                    recordset_whats_notify.Open("select * from whats_msj_group_conf where grupo = '" & sql_texto_m9(rs_gr_list_group.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    Do While Not recordset_whats_notify.EOF
                        Dim temp_send_chaneel As String = ""
                        If Not IsDBNull(recordset_whats_notify.Fields("send_telegram").Value) Then
                            If Not recordset_whats_notify.Fields("send_telegram").Value.ToString = "" Then
                                If recordset_whats_notify.Fields("send_telegram").Value.ToString = "True" Then
                                    temp_send_chaneel = "Telegram"
                                End If
                            End If
                        End If
                        If Not IsDBNull(recordset_whats_notify.Fields("send_whatsapp").Value) Then
                            If Not recordset_whats_notify.Fields("send_whatsapp").Value.ToString = "" Then
                                If recordset_whats_notify.Fields("send_whatsapp").Value.ToString = "True" Then
                                    temp_send_chaneel = "Whatsapp"
                                End If
                            End If
                        End If
                        ' Unlike the account stage, there is no per-recipient Try here. An error in
                        ' the type query ends this group's Telegram/WhatsApp loop, and the remaining
                        ' recipients of the group are skipped. The insert has its own Try.
                        recordset_whats_notify_tipo = New Recordset
                        recordset_whats_notify_tipo.Open("select * from whats_msj_group_tipo where grupo = '" & sql_texto_m9(rs_gr_list_group.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_texto_m9(recordset_whats_notify.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto_m9(tipo_sms_msj_whats_mail) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If Not recordset_whats_notify_tipo.EOF = True Then
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & sql_texto_m9(cuenta_sms_msj_whats_mail) & "','" & sql_texto_m9(nom_cuenta_sms_msj_whats_mail) & "','" & sql_texto_m9(particion_sms_msj_whats_mail) & "','" & sql_texto_m9(tipo_sms_msj_whats_mail) & "','" & sql_texto_m9(prioridad_sms_msj_whats_mail) & "','" & sql_texto_m9(codigo_sms_msj_whats_mail) & "','" & sql_texto_m9(descripcion_sms_msj_whats_mail) & "','" & sql_texto_m9(numero_sms_msj_whats_mail) & "','" & sql_texto_m9(url_live_cam1) & "','" & sql_texto_m9(fecha_mon) & "','" & sql_texto_m9(hora_mon) & "','" & sql_texto_m9(recordset_whats_notify.Fields("num_sms").Value.ToString) & "','" & temp_send_chaneel & "','" & "/images/" & sql_texto_m9(temp_nombre_imagen) & "')")
                            Catch ex18 As Exception
                                Err.Clear()
                                errors_log(ex18.Message, "Servicio Eventos - Module2.9 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cuenta_sms_msj_whats_mail & " - " & nom_cuenta_sms_msj_whats_mail & " num_part: " & numero_sms_msj_whats_mail & " codigo: " & codigo_sms_msj_whats_mail & " particion:" & particion_sms_msj_whats_mail & " descrip: " & descripcion_sms_msj_whats_mail)
                            End Try
                            ' Runs even when the insert fails, because the insert's own Try logs the
                            ' error.
                            carga_db_app(codigo_sms_msj_whats_mail, descripcion_sms_msj_whats_mail, cuenta_sms_msj_whats_mail, nom_cuenta_sms_msj_whats_mail, numero_sms_msj_whats_mail, particion_sms_msj_whats_mail, tipo_sms_msj_whats_mail)
                        End If
                        recordset_whats_notify_tipo.Close()
                        recordset_whats_notify.MoveNext()

                    Loop
                    recordset_whats_notify.Close()
                    recordset_whats_notify = Nothing
                Catch ex19 As Exception
                    Err.Clear()
                    errors_log(ex19.Message, "Servicio Eventos - Module2.9 - verifica_group_sms_mail_notify - grupo whats" & cuenta_sms_msj_whats_mail & " - " & nom_cuenta_sms_msj_whats_mail & " num_part: " & numero_sms_msj_whats_mail & " codigo: " & codigo_sms_msj_whats_mail & " particion:" & particion_sms_msj_whats_mail & " descrip: " & descripcion_sms_msj_whats_mail)
                    If recordset_whats_notify_tipo IsNot Nothing AndAlso recordset_whats_notify_tipo.State > 0 Then recordset_whats_notify_tipo.Close()
                    If recordset_whats_notify IsNot Nothing AndAlso recordset_whats_notify.State > 0 Then recordset_whats_notify.Close()
                End Try

                ' Advances only after all three channels ran for this group, whether or not any of
                ' them failed.
                rs_gr_list_group.MoveNext()
            Loop
            rs_gr_list_group.Close()
            rs_gr_list_group = Nothing
        Catch ex As Exception
            ' The outer catch handles errors outside the per-stage Try blocks. These include the
            ' location lookup, snapshot naming and the group query.
            ' Whatever remained is abandoned and only a log entry is written.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - verifica_group_sms_mail_notify" & cuenta_sms_msj_whats_mail & " - " & nom_cuenta_sms_msj_whats_mail & " num_part: " & numero_sms_msj_whats_mail & " codigo: " & codigo_sms_msj_whats_mail & " particion:" & particion_sms_msj_whats_mail & " descrip: " & descripcion_sms_msj_whats_mail)
        End Try
    End Sub

End Module
