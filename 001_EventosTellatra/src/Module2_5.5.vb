Imports ADODB
Partial Module Module2_5
    ''' <summary>
    ''' Returns "" for Nothing or DBNull, and otherwise doubles every single quote so the text fits
    ''' inside the '...' literals of the queries below. For example, it's becomes it''s.
    ''' </summary>
    Private Function sql_txt_m5(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
        Return CStr(valor).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Takes a 15-slot object array whose positions are fixed (0 cuenta_m through 14 descrip2_m).
    ''' It runs four independent Try blocks in order: account email, account SMS, account
    ''' WhatsApp/Telegram, then the groups that contain the account. A failure in one block is
    ''' logged and the next block still runs.
    ''' </summary>
    Private Sub send_sms_msj_whats_group_gps(ByVal array_send_sms_msj_whats_gps_m5 As Object)
        ' Slots are read purely by position, so callers must build the array in exactly this
        ' order. Slot 14 is descrip2_m and slot 13 is descrip3_m.
        Dim cuenta_m As Object = array_send_sms_msj_whats_gps_m5(0)
        Dim num_part_m As Object = array_send_sms_msj_whats_gps_m5(1)
        Dim cuenta_par As Object = array_send_sms_msj_whats_gps_m5(2)
        Dim tag_m As Object = array_send_sms_msj_whats_gps_m5(3)
        Dim lat_m As Object = array_send_sms_msj_whats_gps_m5(4)
        Dim lon_m As Object = array_send_sms_msj_whats_gps_m5(5)
        Dim alt_m As Object = array_send_sms_msj_whats_gps_m5(6)
        Dim speed_m As Object = array_send_sms_msj_whats_gps_m5(7)
        Dim tipo_m As Object = array_send_sms_msj_whats_gps_m5(8)
        Dim prioridad_m5 As Object = array_send_sms_msj_whats_gps_m5(9)
        Dim cod_m As Object = array_send_sms_msj_whats_gps_m5(10)
        Dim descrip1_m As Object = array_send_sms_msj_whats_gps_m5(11)
        Dim particion_m As Object = array_send_sms_msj_whats_gps_m5(12)
        Dim descrip3_m As Object = array_send_sms_msj_whats_gps_m5(13)
        Dim descrip2_m As Object = array_send_sms_msj_whats_gps_m5(14)

        Dim dbs_sql_m As Recordset
        Dim dbs_sql_m2 As Recordset
        Dim dbs_sql_m3 As Recordset
        Dim dbs_sql_m4 As Recordset
        Dim url_act As String = ""
        Dim gps_act As String = ""
        Dim dbs_log As Recordset
        Dim dbs_log2 As Recordset
        Dim dbs_log3 As Recordset
        Dim str_date As DateTime
        Dim str_time As DateTime
        Dim cmd_fechahora As DateTime
        ' Both timestamps come from one read of Now, converted to UTC and back to local time.
        ' The date and time are then formatted as dd/MM/yyyy and HH:mm:ss text when written
        ' to the insert statements.
        cmd_fechahora = Now
        cmd_fechahora = cmd_fechahora.ToUniversalTime
        str_date = cmd_fechahora.ToLocalTime()
        str_time = cmd_fechahora.ToLocalTime()
        ' A map link is built only when both lat_m and lon_m are non-empty. Otherwise url_act
        ' stays "" and every row queued below stores an empty url.
        If (lat_m <> "") And (lon_m <> "") Then
            gps_act = borra_space(lat_m & "," & lon_m)
            ' EscapeDataString encodes the comma between the coordinates, so 40.4,-3.7 becomes
            ' q=40.4%2C-3.7.
            url_act = "https://www.google.com/maps?q=" + Uri.EscapeDataString(gps_act).ToString
        End If

        Try
            dbs_log3 = New Recordset
            ' These are the email recipients configured for this account and tag. Each row
            ' supplies an id and a mail address.
            dbs_log3.Open("select * from correos_tag_gprs_conf where cuenta = '" + sql_txt_m5(cuenta_m) + "' and tag = '" + sql_txt_m5(tag_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            ' One correos row is queued per recipient row whose id has a type entry matching
            ' tipo_m. Recipients without a match are skipped.
            Do Until dbs_log3.EOF
                dbs_log = New Recordset
                ' The recipient's id is matched as id_mail against the type table, together with
                ' the same tag and the event type tipo_m. Only whether a row exists matters; no
                ' field of it is read.
                dbs_log.Open("select * from correos_tag_gprs_tipo where tag = '" + sql_txt_m5(tag_m) + "' and id_mail = '" + sql_txt_m5(dbs_log3.Fields("id").Value) + "' and tipo = '" + sql_txt_m5(tipo_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                ' The description is stored as descrip1 - descrip2 - (descrip3), and the address
                ' comes from the outer recordset's mail field.
                If dbs_log.EOF <> True Then
                    '29.Insertamos el correo
                    dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" + sql_txt_m5(cuenta_m) + "','" + sql_txt_m5(cuenta_par) + "','" + sql_txt_m5(particion_m) + "','" + sql_txt_m5(tipo_m) + "','" + sql_txt_m5(prioridad_m5) + "','" + sql_txt_m5(cod_m) + "','" + sql_txt_m5(descrip1_m) + " - " + sql_txt_m5(descrip2_m) + " - (" + sql_txt_m5(descrip3_m) + ")" + "','" + sql_txt_m5(num_part_m) + "','" + url_act.ToString + "','" + sql_txt_m5(dbs_log3.Fields("mail").Value) + "','" + Format(str_date, "dd/MM/yyyy") + "','" + Format(str_time, "HH:mm:ss") + "')")
                End If
                ' The inner recordset is closed on every pass because a new one is opened for the
                ' next recipient row.
                dbs_log.Close()
                dbs_log3.MoveNext()
            Loop
            dbs_log3.Close()
        Catch errr As Exception
            Err.Clear()
            Call errors_log(errr.Message, "Servidor - Module2.5 - SendSmsWhatsGroupGprs Correo" & cuenta_m & " - " & cuenta_par & " num_part: " & num_part_m & " codigo: " & cod_m & " particion:" & particion_m & " descrip: " & descrip1_m)
            If dbs_log IsNot Nothing AndAlso dbs_log.State > 0 Then dbs_log.Close()
            If dbs_log3 IsNot Nothing AndAlso dbs_log3.State > 0 Then dbs_log3.Close()
        End Try
        '4.Enviamos el SMS
        Try
            dbs_sql_m = New Recordset
            ' These are the SMS recipients for this account and tag. Each row carries id, num_sms
            ' and puerto.
            dbs_sql_m.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" + sql_txt_m5(cuenta_m) + "' and tag = '" + sql_txt_m5(tag_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            Do Until dbs_sql_m.EOF
                dbs_sql_m2 = New Recordset
                ' The SMS config id is matched as id_sms against the type table for the same tag
                ' and event type.
                dbs_sql_m2.Open("select * from sms_msj_tag_gprs_tipo where tag = '" + sql_txt_m5(tag_m) + "' and id_sms = '" + sql_txt_m5(dbs_sql_m.Fields("id").Value) + "' and tipo = '" + sql_txt_m5(tipo_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                ' Instead of inserting directly, this block passes the event fields plus the row's
                ' num_sms, puerto and the map link to sms_msj. The description is built as
                ' descrip1 - (descrip2 - (descrip3).
                If dbs_sql_m2.EOF <> True Then

                    '4.Enviamos los SMS configurados para el tag y tipo de evento
                    Call sms_msj(cuenta_m, cuenta_par, particion_m, tipo_m, prioridad_m5, cod_m, descrip1_m & " - (" & descrip2_m & " - (" & descrip3_m & ")", num_part_m, dbs_sql_m.Fields("num_sms").Value.ToString, dbs_sql_m.Fields("puerto").Value.ToString, url_act.ToString)
                End If
                dbs_sql_m2.Close()
                dbs_sql_m.MoveNext()
            Loop
            dbs_sql_m.Close()
        Catch errr As Exception
            Err.Clear()
            ' Errors here are logged with an "SMS" label so they can be told apart from the email
            ' and WhatsApp failures of the same event.
            Call errors_log(errr.Message, "Servidor - Module2.5 - SendSmsWhatsGroupGprs SMS" & cuenta_m & " - " & cuenta_par & " num_part: " & num_part_m & " codigo: " & cod_m & " particion:" & particion_m & " descrip: " & descrip1_m)
            If dbs_sql_m2 IsNot Nothing AndAlso dbs_sql_m2.State > 0 Then dbs_sql_m2.Close()
            If dbs_sql_m IsNot Nothing AndAlso dbs_sql_m.State > 0 Then dbs_sql_m.Close()
        End Try
        'Mirar si coincide con Whatsapp
        'Comprobamos si tenemos SMS configurados para el tag y tipo de evento
        Try
            dbs_sql_m3 = New Recordset
            ' These are the WhatsApp/Telegram recipients for this account and tag. Each row has
            ' flags selecting the delivery service.
            dbs_sql_m3.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" + sql_txt_m5(cuenta_m) + "' and tag = '" + sql_txt_m5(tag_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            Do Until dbs_sql_m3.EOF
                ' service_ws is reset for every recipient row, so one row's flags never carry over
                ' to the next.
                Dim service_ws As String = ""
                '1.Comprobamos que el qhatsapp se envia por Telegram
                If IsDBNull(dbs_sql_m3.Fields("send_telegram").Value) = False Then
                    ' A flag counts only when its text is exactly "True". DBNull, empty or any
                    ' other value leaves service_ws unchanged.
                    If dbs_sql_m3.Fields("send_telegram").Value.ToString <> "" Then
                        If dbs_sql_m3.Fields("send_telegram").Value.ToString = "True" Then
                            service_ws = "Telegram"
                        End If
                    End If
                End If
                '2.Comprobamos que el qhatsapp se envia por Whatsapp
                If IsDBNull(dbs_sql_m3.Fields("send_whatsapp").Value) = False Then
                    ' The WhatsApp check runs after the Telegram check, so it wins when both flags
                    ' are "True". With both set, service_ws ends as "Whatsapp"; with neither set,
                    ' it stays "" and that empty service is inserted.
                    If dbs_sql_m3.Fields("send_whatsapp").Value.ToString <> "" Then
                        If dbs_sql_m3.Fields("send_whatsapp").Value.ToString = "True" Then
                            service_ws = "Whatsapp"
                        End If
                    End If
                End If


                '3.Comprobamos si tenemos SMS configurados para el tag y tipo de evento
                dbs_sql_m4 = New Recordset
                ' The config id is matched as id_sms in the WhatsApp type table, the same column
                ' name the SMS tables use.
                dbs_sql_m4.Open("select * from whats_msj_tag_gprs_tipo where tag = '" + sql_txt_m5(tag_m) + "' and id_sms = '" + sql_txt_m5(dbs_sql_m3.Fields("id").Value) + "' and tipo = '" + sql_txt_m5(tipo_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                ' On a match, one whats_msj row is queued with the recipient's num_sms in num_sms1
                ' and the chosen service. carga_db_app is then called once for that row, so
                ' several matching recipients cause several calls.
                If dbs_sql_m4.EOF <> True Then
                    '4.Insertamos la Whatsapp
                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" + sql_txt_m5(cuenta_m) + "','" + sql_txt_m5(cuenta_par) + "','" + sql_txt_m5(particion_m) + "','" + sql_txt_m5(tipo_m) + "','" + sql_txt_m5(prioridad_m5) + "','" + sql_txt_m5(cod_m) + "','" + sql_txt_m5(descrip1_m) + " - (" + sql_txt_m5(descrip2_m) + " - (" + sql_txt_m5(descrip3_m) + ")" + "','" + sql_txt_m5(num_part_m) + "','" + url_act.ToString + "','" + Format(str_date, "dd/MM/yyyy") + "','" + Format(str_time, "HH:mm:ss") + "','" + sql_txt_m5(dbs_sql_m3.Fields("num_sms").Value) + "','" + service_ws + "')")
                    '5.Cargamos la tabla App ( quien esta conectada y de que particiones ) 
                    Call carga_db_app(cod_m, descrip1_m, cuenta_m, cuenta_par, num_part_m, particion_m, tipo_m)

                End If
                dbs_sql_m4.Close()
                dbs_sql_m3.MoveNext()
            Loop
            dbs_sql_m3.Close()
        Catch errr As Exception
            Err.Clear()
            ' This logs under the "Whats" label. The group section below still runs after a
            ' failure here.
            Call errors_log(errr.Message, "Servidor - Module2.5 - SendSmsWhatsGroupGprs Whats" & cuenta_m & " - " & cuenta_par & " num_part: " & num_part_m & " codigo: " & cod_m & " particion:" & particion_m & " descrip: " & descrip1_m)
            If dbs_sql_m4 IsNot Nothing AndAlso dbs_sql_m4.State > 0 Then dbs_sql_m4.Close()
            If dbs_sql_m3 IsNot Nothing AndAlso dbs_sql_m3.State > 0 Then dbs_sql_m3.Close()
        End Try
        '3.Comprobamos que el grupo tenga el mail en el tag y tipo de evento que se ha activado 
        Dim dbs_sql_grupo As Recordset = Nothing
        Try
            dbs_sql_grupo = New Recordset
            ' The account's groups come from joining grupos1 (membership by cuenta_mst) to grupos
            ' on id. There is one row per group, and the group's name keys all the group tables
            ' below.
            dbs_sql_grupo.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" + sql_txt_m5(cuenta_m) + "' and grupos1.id_grupo =  grupos.id", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            Do Until dbs_sql_grupo.EOF
                ' Each channel of each group has its own Try. A failure in one group's email does
                ' not stop that group's SMS or WhatsApp, or the remaining groups.
                Try
                    'Correo
                    dbs_log3 = New Recordset
                    ' Email recipients are configured per group name. Unlike the account tables,
                    ' the tag plays no part in this query.
                    dbs_log3.Open("select * from correos_group_conf where grupo = '" + sql_txt_m5(dbs_sql_grupo.Fields("nombre").Value) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                    Do Until dbs_log3.EOF
                        dbs_log = New Recordset
                        ' The group recipient must be subscribed to this event type, matched by
                        ' group, id_mail and tipo_m.
                        dbs_log.Open("select * from correos_group_tipo where grupo = '" + sql_txt_m5(dbs_sql_grupo.Fields("nombre").Value) + "' and id_mail = '" + sql_txt_m5(dbs_log3.Fields("id").Value) + "' and tipo = '" + sql_txt_m5(tipo_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                        If dbs_log.EOF <> True Then
                            dbs_log2 = New Recordset
                            ' A group recipient is also sent the email only if the account itself
                            ' has at least one email config for this tag. Only the first row's
                            ' nombre is used, as the middle part of the description.
                            dbs_log2.Open("select * from correos_tag_gprs_conf where cuenta = '" + sql_txt_m5(cuenta_m) + "' and tag = '" + sql_txt_m5(tag_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                            ' The address is the group recipient's mail from dbs_log3, not from
                            ' the account's tag config. With two matching group recipients, two
                            ' correos rows are queued, both using the same first nombre.
                            If dbs_log2.EOF <> True Then
                                '2.Insertamos el correo
                                dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" + sql_txt_m5(cuenta_m) + "','" + sql_txt_m5(cuenta_par) + "','" + sql_txt_m5(particion_m) + "','" + sql_txt_m5(tipo_m) + "','" + sql_txt_m5(prioridad_m5) + "','" + sql_txt_m5(cod_m) + "','" + sql_txt_m5(descrip1_m) + " - " + sql_txt_m5(dbs_log2.Fields("nombre").Value) + " - (" + sql_txt_m5(descrip3_m) + ")" + "','" + sql_txt_m5(num_part_m) + "','" + url_act.ToString + "','" + sql_txt_m5(dbs_log3.Fields("mail").Value) + "','" + Format(str_date, "dd/MM/yyyy") + "','" + Format(str_time, "HH:mm:ss") + "')")
                            End If
                            ' dbs_log2 is closed only inside this branch, where it was opened.
                            ' Recipients whose type does not match never open it.
                            dbs_log2.Close()
                        End If
                        dbs_log.Close()
                        dbs_log3.MoveNext()
                    Loop
                    ' dbs_log3 is reused here after the account email block closed it, so this
                    ' block depends on running after that one.
                    dbs_log3.Close()
                Catch errr As Exception
                    Err.Clear()
                    Call errors_log(errr.Message, "Servidor - Module2.5 - SendSmsWhatsGroupGprs CorreoGrupo" & cuenta_m & " - " & cuenta_par & " num_part: " & num_part_m & " codigo: " & cod_m & " particion:" & particion_m & " descrip: " & descrip1_m)
                    If dbs_log2 IsNot Nothing AndAlso dbs_log2.State > 0 Then dbs_log2.Close()
                    If dbs_log IsNot Nothing AndAlso dbs_log.State > 0 Then dbs_log.Close()
                    If dbs_log3 IsNot Nothing AndAlso dbs_log3.State > 0 Then dbs_log3.Close()
                End Try
                '4.Enviamos el SMS
                'Comprobamos si tenemos SMS configurados para el tag y tipo de evento
                Try
                    dbs_sql_m = New Recordset
                    ' The group SMS recipients supply num_sms and puerto, and the group's type
                    ' table decides which events they receive.
                    dbs_sql_m.Open("select * from sms_msj_group_conf where grupo = '" + sql_txt_m5(dbs_sql_grupo.Fields("nombre").Value) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                    Do Until dbs_sql_m.EOF
                        dbs_sql_m2 = New Recordset
                        ' The group's SMS config id must appear as id_sms for this group and event
                        ' type.
                        dbs_sql_m2.Open("select * from sms_msj_group_tipo where grupo = '" + sql_txt_m5(dbs_sql_grupo.Fields("nombre").Value) + "' and id_sms = '" + sql_txt_m5(dbs_sql_m.Fields("id").Value) + "' and tipo = '" + sql_txt_m5(tipo_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                        If dbs_sql_m2.EOF <> True Then
                            dbs_log2 = New Recordset
                            ' The same account-level gate applies as for group email. The account
                            ' needs an SMS config for the tag, and that row's nombre replaces
                            ' descrip2 in the text passed to sms_msj.
                            dbs_log2.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" + sql_txt_m5(cuenta_m) + "' and tag = '" + sql_txt_m5(tag_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                            ' The number and port passed on come from the group config row
                            ' dbs_sql_m, while nombre comes from the account's tag row.
                            If dbs_log2.EOF <> True Then
                                '4.Enviamos los SMS configurados para el tag y tipo de evento
                                Call sms_msj(cuenta_m, cuenta_par, particion_m, tipo_m, prioridad_m5, cod_m, descrip1_m & " - (" & dbs_log2.Fields("nombre").Value.ToString & " - (" & descrip3_m & ")", num_part_m, dbs_sql_m.Fields("num_sms").Value.ToString, dbs_sql_m.Fields("puerto").Value.ToString, url_act.ToString)
                            End If
                            dbs_log2.Close()
                        End If
                        dbs_sql_m2.Close()
                        dbs_sql_m.MoveNext()
                    Loop
                    dbs_sql_m.Close()
                Catch errr As Exception
                    Err.Clear()
                    Call errors_log(errr.Message, "Servidor - Module2.5 - SendSmsWhatsGroupGprs SmsGrupo" & cuenta_m & " - " & cuenta_par & " num_part: " & num_part_m & " codigo: " & cod_m & " particion:" & particion_m & " descrip: " & descrip1_m)
                    If dbs_log2 IsNot Nothing AndAlso dbs_log2.State > 0 Then dbs_log2.Close()
                    If dbs_sql_m2 IsNot Nothing AndAlso dbs_sql_m2.State > 0 Then dbs_sql_m2.Close()
                    If dbs_sql_m IsNot Nothing AndAlso dbs_sql_m.State > 0 Then dbs_sql_m.Close()
                End Try
                'Mirar si coincide con Whatsapp
                'Comprobamos si tenemos SMS configurados para el tag y tipo de evento
                Try
                    dbs_sql_m3 = New Recordset
                    ' The group WhatsApp/Telegram recipients are read here, and their delivery
                    ' service is picked row by row exactly as in the account block.
                    dbs_sql_m3.Open("select * from whats_msj_group_conf where grupo = '" + sql_txt_m5(dbs_sql_grupo.Fields("nombre").Value) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                    Do Until dbs_sql_m3.EOF
                        ' The service is reset per group recipient. WhatsApp again overrides
                        ' Telegram when both flags are "True".
                        Dim service_ws As String = ""
                        '1.Comprobamos que el qhatsapp se envia por Telegram
                        If IsDBNull(dbs_sql_m3.Fields("send_telegram").Value) = False Then
                            If dbs_sql_m3.Fields("send_telegram").Value.ToString <> "" Then
                                If dbs_sql_m3.Fields("send_telegram").Value.ToString = "True" Then
                                    service_ws = "Telegram"
                                End If
                            End If
                        End If
                        '2.Comprobamos que el qhatsapp se envia por Whatsapp
                        If IsDBNull(dbs_sql_m3.Fields("send_whatsapp").Value) = False Then
                            If dbs_sql_m3.Fields("send_whatsapp").Value.ToString <> "" Then
                                If dbs_sql_m3.Fields("send_whatsapp").Value.ToString = "True" Then
                                    service_ws = "Whatsapp"
                                End If
                            End If
                        End If
                        '3.Comprobamos si tenemos SMS configurados para el tag y tipo de evento
                        dbs_sql_m4 = New Recordset
                        ' The group's config id must be listed as id_sms for this group and event
                        ' type.
                        dbs_sql_m4.Open("select * from whats_msj_group_tipo where grupo = '" + sql_txt_m5(dbs_sql_grupo.Fields("nombre").Value) + "' and id_sms = '" + sql_txt_m5(dbs_sql_m3.Fields("id").Value) + "' and tipo = '" + sql_txt_m5(tipo_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                        If dbs_sql_m4.EOF <> True Then
                            dbs_log2 = New Recordset
                            ' The account-level gate for this channel requires a WhatsApp config
                            ' for the account and tag, and supplies nombre for the description.
                            dbs_log2.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" + sql_txt_m5(cuenta_m) + "' and tag = '" + sql_txt_m5(tag_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                            ' When the gate passes, the row is queued with the group recipient's
                            ' num_sms and carga_db_app is called, the same pair of steps as in the
                            ' account block.
                            If dbs_log2.EOF <> True Then
                                '4.Insertamos la Whatsapp
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" + sql_txt_m5(cuenta_m) + "','" + sql_txt_m5(cuenta_par) + "','" + sql_txt_m5(particion_m) + "','" + sql_txt_m5(tipo_m) + "','" + sql_txt_m5(prioridad_m5) + "','" + sql_txt_m5(cod_m) + "','" + sql_txt_m5(descrip1_m) + " - (" + sql_txt_m5(dbs_log2.Fields("nombre").Value) + " - (" + sql_txt_m5(descrip3_m) + ")" + "','" + sql_txt_m5(num_part_m) + "','" + url_act.ToString + "','" + Format(str_date, "dd/MM/yyyy") + "','" + Format(str_time, "HH:mm:ss") + "','" + sql_txt_m5(dbs_sql_m3.Fields("num_sms").Value) + "','" + service_ws + "')")
                                '5.Cargamos la tabla App ( quien esta conectada y de que particiones ) 
                                Call carga_db_app(cod_m, descrip1_m, cuenta_m, cuenta_par, num_part_m, particion_m, tipo_m)

                            End If
                            dbs_log2.Close()
                        End If
                        dbs_sql_m4.Close()
                        dbs_sql_m3.MoveNext()
                    Loop
                    dbs_sql_m3.Close()
                Catch errr As Exception
                    Err.Clear()
                    Call errors_log(errr.Message, "Servidor - Module2.5 - SendSmsWhatsGroupGprs WhatsGrupo" & cuenta_m & " - " & cuenta_par & " num_part: " & num_part_m & " codigo: " & cod_m & " particion:" & particion_m & " descrip: " & descrip1_m)
                    If dbs_log2 IsNot Nothing AndAlso dbs_log2.State > 0 Then dbs_log2.Close()
                    If dbs_sql_m4 IsNot Nothing AndAlso dbs_sql_m4.State > 0 Then dbs_sql_m4.Close()
                    If dbs_sql_m3 IsNot Nothing AndAlso dbs_sql_m3.State > 0 Then dbs_sql_m3.Close()
                End Try
                ' Moving to the next group happens outside the channel Trys, so a failure in any
                ' channel still advances the group loop.
                dbs_sql_grupo.MoveNext()
            Loop
            dbs_sql_grupo.Close()
        Catch errr As Exception
            Err.Clear()
            ' This outer handler catches only failures of the group query or its cursor.
            ' Per-channel failures were already logged by the inner handlers.
            Call errors_log(errr.Message, "Servidor - Module2.5 - SendSmsWhatsGroupGprs Grupos" & cuenta_m & " - " & cuenta_par & " num_part: " & num_part_m & " codigo: " & cod_m & " particion:" & particion_m & " descrip: " & descrip1_m)
            If dbs_sql_grupo IsNot Nothing AndAlso dbs_sql_grupo.State > 0 Then dbs_sql_grupo.Close()
        End Try
    End Sub
End Module
