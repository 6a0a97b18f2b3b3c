Imports System.Timers
Imports ADODB

Partial Module Module2_3

    ''' <summary>
    ''' Turns any value into text by concatenating it with an empty string, then doubles each single
    ''' quote so it can sit inside a quoted SQL literal; for example O'Neil becomes O''Neil, which
    ''' the database reads back as O'Neil. Every value placed into the queries and inserts below
    ''' goes through this helper, except the formatted date and time.
    ''' </summary>
    Private Function sql_txt_gps(valor As Object) As String
        REM # Duplica las comillas simples para usar el valor dentro de un literal SQL
        Dim texto As String = "" & valor
        Return texto.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Queues one event for every recipient configured for it, in four stages: per-tag e-mail,
    ''' per-tag SMS, per-tag WhatsApp/Telegram, and then the same three channels for each contact
    ''' group linked to the account. Each stage has its own Try, so a failure is logged under its
    ''' stage name and the remaining stages still run. A recipient gets a message only when its
    ''' configuration row has a matching row in the related _tipo table for the same tag (or group),
    ''' the same recipient id, and the same event type.
    ''' </summary>
    Private Sub send_sms_msj_whats_group_gps(array_send_sms_msj_whats_gps_m3)

        ' The packed array is read by position from 0 to 14 outside any Try. An array with fewer
        ' than 15 elements therefore raises an error to the caller before anything is queued.
        Dim cuenta_gps As Object = array_send_sms_msj_whats_gps_m3(0)
        Dim num_part_gps As Object = array_send_sms_msj_whats_gps_m3(1)
        ' Despite its name, this value is written to the nom_cuenta column of every queued row and
        ' is also passed on to sms_msj and carga_db_app.
        Dim cod_event_gps As Object = array_send_sms_msj_whats_gps_m3(2)
        ' This is the tag used to select per-tag configuration rows for the account in the e-mail,
        ' SMS and WhatsApp stages and in the sender-name lookups of the group stages.
        Dim part_event_gps As Object = array_send_sms_msj_whats_gps_m3(3)
        Dim type_part_gps As Object = array_send_sms_msj_whats_gps_m3(4)
        Dim description_part_gps As Object = array_send_sms_msj_whats_gps_m3(5)
        Dim mail_email_gps As Object = array_send_sms_msj_whats_gps_m3(6)
        Dim cw As Object = array_send_sms_msj_whats_gps_m3(7)
        ' This is the event type matched against the tipo column of every _tipo table. It is also
        ' stored as the tipo of each queued message.
        Dim type_sms_gps As Object = array_send_sms_msj_whats_gps_m3(8)
        ' Its value is stored in the prioridad column.
        Dim pri_event_gps As Object = array_send_sms_msj_whats_gps_m3(9)
        ' Its value is stored in the codigo column and is also passed to carga_db_app.
        Dim zone_alarm_gps As Object = array_send_sms_msj_whats_gps_m3(10)
        Dim zone_event_gps As Object = array_send_sms_msj_whats_gps_m3(11)
        ' Its value is stored in the particion column.
        Dim zone_varios_gps As Object = array_send_sms_msj_whats_gps_m3(12)
        Dim zone_wr_gps As Object = array_send_sms_msj_whats_gps_m3(13)
        Dim ct_gps As Object = array_send_sms_msj_whats_gps_m3(14)

        Dim db_msj_post_gps As Recordset
        Dim db_msj_rem_gps As Recordset
        Dim db_msj_tpw_gps As Recordset
        Dim get_url As String = "", url_string As String = ""
        Dim db_msj_t_gps As Recordset, db_msj_tpb_gps As Recordset, db_msj_tcf_gps As Recordset, db_msj_tpl_gps As Recordset
        Dim db_msj_twa_gps As Recordset

        Dim fecha_d As Date
        Dim hora_c As Date

        REM # Formato para envio de fecha y hora
        Dim now_fmt_time_gps As Date = Now
        ' The local clock is converted to UTC and back to local time. The date and the time are
        ' then taken from that one read of Now; the inserts format only the part each needs.
        now_fmt_time_gps = now_fmt_time_gps.ToUniversalTime()
        fecha_d = now_fmt_time_gps.ToLocalTime
        ' Only the time part of hora_c is used later, through the "HH:mm:ss" format; for example,
        ' 9:05:03 pm is written as '21:05:03'.
        hora_c = now_fmt_time_gps.ToLocalTime

        REM # obtengo la informacion del gps para luego acortar url en sms, correos, whats, app
        If type_part_gps <> "" And description_part_gps <> "" Then
            ' The two values are joined with a comma and passed through borra_space before
            ' escaping. For example, "-34.6" and "-58.4" become "-34.6,-58.4", and after escaping
            ' the comma turns into %2C, giving q=-34.6%2C-58.4.
            url_string = borra_space(type_part_gps & "," & description_part_gps)
            get_url = "https://www.google.com/maps?q=" & Uri.EscapeDataString(url_string).ToString()
        End If

        REM # Envios multiples correos
        Try
            db_msj_tcf_gps = New Recordset
            ' Reads the e-mail recipients configured for this account and tag; each row supplies
            ' an id and a mail address.
            db_msj_tcf_gps.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_txt_gps(cuenta_gps) & "' and tag = '" & sql_txt_gps(part_event_gps) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            Do While Not db_msj_tcf_gps.EOF
                db_msj_tpb_gps = New Recordset
                ' This is the type filter for the current recipient. A recipient whose id has no
                ' _tipo row for this event type is skipped.
                db_msj_tpb_gps.Open("select * from correos_tag_gprs_tipo where tag = '" & sql_txt_gps(part_event_gps) & "' and id_mail = '" & sql_txt_gps(db_msj_tcf_gps.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt_gps(type_sms_gps) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ' Each configuration row yields at most one queued e-mail, because only the
                ' existence of a matching type row is checked. The description column combines the
                ' zone event, ct_gps and zone_wr_gps.
                If Not db_msj_tpb_gps.EOF Then
                    REM # Inserto registro para enviar correos
                    dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_txt_gps(cuenta_gps) & "','" & sql_txt_gps(cod_event_gps) & "','" & sql_txt_gps(zone_varios_gps) & "','" & sql_txt_gps(type_sms_gps) & "','" & sql_txt_gps(pri_event_gps) & "','" & sql_txt_gps(zone_alarm_gps) & "','" & sql_txt_gps(zone_event_gps & " - " & ct_gps & " - (" & zone_wr_gps & ")") & "','" & sql_txt_gps(num_part_gps) & "','" & sql_txt_gps(get_url.ToString) & "','" & sql_txt_gps(db_msj_tcf_gps.Fields("mail").Value.ToString) & "','" & Format(fecha_d, "dd/MM/yyyy") & "','" & Format(hora_c, "HH:mm:ss") & "')")
                End If
                ' The type recordset is closed on every pass, before the next recipient opens a
                ' new one. The outer recordset is closed only after the loop ends.
                db_msj_tpb_gps.Close()
                db_msj_tcf_gps.MoveNext()
            Loop
            db_msj_tcf_gps.Close()
        Catch ex As Exception
            ' Clears the legacy Err object and logs the exception with the stage name and event
            ' details. Execution then continues with the SMS stage.
            Err.Clear()
            REM # Escribo error log
            errors_log(ex.Message, "Servidor - Module2.3 - SendSmsWhatsGroupGprs Correo" & cuenta_gps & " - " & cod_event_gps & " num_part: " & num_part_gps & " codigo: " & zone_alarm_gps & " particion:" & zone_varios_gps & " descrip: " & zone_event_gps)
            If db_msj_tpb_gps IsNot Nothing AndAlso db_msj_tpb_gps.State > 0 Then db_msj_tpb_gps.Close()
            If db_msj_tcf_gps IsNot Nothing AndAlso db_msj_tcf_gps.State > 0 Then db_msj_tcf_gps.Close()
        End Try
        REM # Envios multiples correos

        REM # Envios multiples msj
        Try
            db_msj_twa_gps = New Recordset
            ' Reads the SMS recipients configured for this account and tag; each row supplies an
            ' id, num_sms and puerto.
            db_msj_twa_gps.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_txt_gps(cuenta_gps) & "' and tag = '" & sql_txt_gps(part_event_gps) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            Do While Not db_msj_twa_gps.EOF
                db_msj_tpl_gps = New Recordset
                ' The type lookup matches the recipient through the id_sms column, using the same
                ' tag and event-type filter as the e-mail stage.
                db_msj_tpl_gps.Open("select * from sms_msj_tag_gprs_tipo where tag = '" & sql_txt_gps(part_event_gps) & "' and id_sms = '" & sql_txt_gps(db_msj_twa_gps.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt_gps(type_sms_gps) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If Not db_msj_tpl_gps.EOF Then
                    ' SMS messages are not inserted here. Each matching recipient's number and
                    ' port, together with the event details and the map link, are handed to
                    ' sms_msj once per matching row.
                    sms_msj(cuenta_gps, cod_event_gps, zone_varios_gps, type_sms_gps, pri_event_gps, zone_alarm_gps, zone_event_gps & " - (" & ct_gps & " - (" & zone_wr_gps & ")", num_part_gps, db_msj_twa_gps.Fields("num_sms").Value.ToString(), db_msj_twa_gps.Fields("puerto").Value.ToString(), get_url.ToString())
                End If
                db_msj_tpl_gps.Close()
                db_msj_twa_gps.MoveNext()
            Loop
            db_msj_twa_gps.Close()
        Catch ex As Exception
            Err.Clear()
            REM # Escribo error log
            errors_log(ex.Message, "Servidor - Module2.3 - SendSmsWhatsGroupGprs SMS" & cuenta_gps & " - " & cod_event_gps & " num_part: " & num_part_gps & " codigo: " & zone_alarm_gps & " particion:" & zone_varios_gps & " descrip: " & zone_event_gps)
            If db_msj_tpl_gps IsNot Nothing AndAlso db_msj_tpl_gps.State > 0 Then db_msj_tpl_gps.Close()
            If db_msj_twa_gps IsNot Nothing AndAlso db_msj_twa_gps.State > 0 Then db_msj_twa_gps.Close()
        End Try
        REM # Fin Envios multiples msj

        REM # Envios multiples whats
        Try
            db_msj_t_gps = New Recordset
            ' Reads the WhatsApp/Telegram recipients configured for this account and tag. Each row
            ' carries num_sms and the send_telegram and send_whatsapp flags.
            db_msj_t_gps.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_txt_gps(cuenta_gps) & "' and tag = '" & sql_txt_gps(part_event_gps) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            Do While Not db_msj_t_gps.EOF
                ' The service name is reset for each recipient, so one row's flags never carry
                ' over to the next row.
                Dim sel_service_whats_msj As String = ""
                ' A flag counts as set only when its text is exactly "True", which is how a
                ' Boolean value converts to text; null or empty values leave the service
                ' unchanged.
                If IsDBNull(db_msj_t_gps.Fields("send_telegram").Value) = False Then
                    If db_msj_t_gps.Fields("send_telegram").Value.ToString <> "" Then
                        If db_msj_t_gps.Fields("send_telegram").Value.ToString = "True" Then
                            sel_service_whats_msj = "Telegram"
                        End If
                    End If
                End If
                ' The WhatsApp check runs after the Telegram check. When both flags are "True",
                ' "Whatsapp" is the value kept. When neither is set, the service column is written
                ' as an empty string.
                If IsDBNull(db_msj_t_gps.Fields("send_whatsapp").Value) = False Then
                    If db_msj_t_gps.Fields("send_whatsapp").Value.ToString <> "" Then
                        If db_msj_t_gps.Fields("send_whatsapp").Value.ToString = "True" Then
                            sel_service_whats_msj = "Whatsapp"
                        End If
                    End If
                End If
                db_msj_tpw_gps = New Recordset
                db_msj_tpw_gps.Open("select * from whats_msj_tag_gprs_tipo where tag = '" & sql_txt_gps(part_event_gps) & "' and id_sms = '" & sql_txt_gps(db_msj_t_gps.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt_gps(type_sms_gps) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ' The matched recipient's num_sms is stored in num_sms1, and the chosen service
                ' name is stored in the service column.
                If Not db_msj_tpw_gps.EOF Then
                    REM # Inserto registros en whats_msj para que el proceso wahsapp lo envie
                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_txt_gps(cuenta_gps) & "','" & sql_txt_gps(cod_event_gps) & "','" & sql_txt_gps(zone_varios_gps) & "','" & sql_txt_gps(type_sms_gps) & "','" & sql_txt_gps(pri_event_gps) & "','" & sql_txt_gps(zone_alarm_gps) & "','" & sql_txt_gps(zone_event_gps & " - (" & ct_gps & " - (" & zone_wr_gps & ")") & "','" & sql_txt_gps(num_part_gps) & "','" & sql_txt_gps(get_url.ToString) & "','" & Format(fecha_d, "dd/MM/yyyy") & "','" & Format(hora_c, "HH:mm:ss") & "','" & sql_txt_gps(db_msj_t_gps.Fields("num_sms").Value.ToString) & "','" & sql_txt_gps(sel_service_whats_msj) & "')")
                    ' carga_db_app runs once for every queued WhatsApp/Telegram row. An event with
                    ' three matching recipients therefore calls it three times.
                    carga_db_app(zone_alarm_gps, zone_event_gps, cuenta_gps, cod_event_gps, num_part_gps, zone_varios_gps, type_sms_gps)
                End If
                db_msj_tpw_gps.Close()
                db_msj_t_gps.MoveNext()
            Loop
            db_msj_t_gps.Close()
        Catch ex As Exception
            Err.Clear()
            REM # Escribo error log
            errors_log(ex.Message, "Servidor - Module2.3 - SendSmsWhatsGroupGprs Whats" & cuenta_gps & " - " & cod_event_gps & " num_part: " & num_part_gps & " codigo: " & zone_alarm_gps & " particion:" & zone_varios_gps & " descrip: " & zone_event_gps)
            If db_msj_tpw_gps IsNot Nothing AndAlso db_msj_tpw_gps.State > 0 Then db_msj_tpw_gps.Close()
            If db_msj_t_gps IsNot Nothing AndAlso db_msj_t_gps.State > 0 Then db_msj_t_gps.Close()
        End Try
        REM # Fin Envios multiples whats


        REM # Envios multiples grupos tipo
        Try
            REM # Envio a grupos telefonicos
            db_msj_rem_gps = New Recordset
            ' Joins grupos with grupos1 to find every contact group linked to this account. Each
            ' group is then processed by its nombre, through the three group channels in turn.
            db_msj_rem_gps.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & sql_txt_gps(cuenta_gps) & "' and grupos1.id_grupo =  grupos.id", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' Every group channel has its own Try, so a failure in one channel for one group is
            ' logged and the loop moves on. A failure in the group query itself, or in moving
            ' between groups, reaches the outer Catch instead and ends the group stage.
            Do While Not db_msj_rem_gps.EOF

                REM # --- Correos de grupos
                Try
                    db_msj_tcf_gps = New Recordset
                    ' Group recipients are selected by the group name alone, not by tag or
                    ' account.
                    db_msj_tcf_gps.Open("select * from correos_group_conf where grupo = '" & sql_txt_gps(db_msj_rem_gps.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Do While Not db_msj_tcf_gps.EOF
                        db_msj_tpb_gps = New Recordset
                        ' This type filter for the group recipient works like the per-tag filter,
                        ' but it is keyed by group name instead of tag.
                        db_msj_tpb_gps.Open("select * from correos_group_tipo where grupo = '" & sql_txt_gps(db_msj_rem_gps.Fields("nombre").Value.ToString) & "' and id_mail = '" & sql_txt_gps(db_msj_tcf_gps.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt_gps(type_sms_gps) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If Not db_msj_tpb_gps.EOF Then
                            db_msj_post_gps = New Recordset
                            REM # busco el nombre del emisor
                            db_msj_post_gps.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_txt_gps(cuenta_gps) & "' and tag = '" & sql_txt_gps(part_event_gps) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If Not db_msj_post_gps.EOF Then
                                REM # Inserto registro para enviar correos
                                dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_txt_gps(cuenta_gps) & "','" & sql_txt_gps(cod_event_gps) & "','" & sql_txt_gps(zone_varios_gps) & "','" & sql_txt_gps(type_sms_gps) & "','" & sql_txt_gps(pri_event_gps) & "','" & sql_txt_gps(zone_alarm_gps) & "','" & sql_txt_gps(zone_event_gps & " - " & db_msj_post_gps.Fields("nombre").Value.ToString & " - (" & zone_wr_gps & ")") & "','" & sql_txt_gps(num_part_gps) & "','" & sql_txt_gps(get_url.ToString) & "','" & sql_txt_gps(db_msj_tcf_gps.Fields("mail").Value.ToString) & "','" & Format(fecha_d, "dd/MM/yyyy") & "','" & Format(hora_c, "HH:mm:ss") & "')")
                            End If
                            ' The sender-name recordset is opened and closed once for each
                            ' matching group recipient.
                            db_msj_post_gps.Close()
                        End If
                        db_msj_tpb_gps.Close()
                        db_msj_tcf_gps.MoveNext()
                    Loop
                    ' Closes this group's recipient list before the SMS channel reuses the same
                    ' kind of lookup.
                    db_msj_tcf_gps.Close()
                Catch ex As Exception
                    Err.Clear()
                    REM # Escribo error log
                    errors_log(ex.Message, "Servidor - Module2.3 - SendSmsWhatsGroupGprs CorreoGrupo" & cuenta_gps & " - " & cod_event_gps & " num_part: " & num_part_gps & " codigo: " & zone_alarm_gps & " particion:" & zone_varios_gps & " descrip: " & zone_event_gps)
                    If db_msj_post_gps IsNot Nothing AndAlso db_msj_post_gps.State > 0 Then db_msj_post_gps.Close()
                    If db_msj_tpb_gps IsNot Nothing AndAlso db_msj_tpb_gps.State > 0 Then db_msj_tpb_gps.Close()
                    If db_msj_tcf_gps IsNot Nothing AndAlso db_msj_tcf_gps.State > 0 Then db_msj_tcf_gps.Close()
                End Try
                REM # Correos de grupo

                REM # --- SMS grupo
                Try
                    db_msj_twa_gps = New Recordset
                    ' Reads the SMS recipients of the current group, each with num_sms and puerto.
                    db_msj_twa_gps.Open("select * from sms_msj_group_conf where grupo = '" & sql_txt_gps(db_msj_rem_gps.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Do While Not db_msj_twa_gps.EOF
                        db_msj_tpl_gps = New Recordset
                        db_msj_tpl_gps.Open("select * from sms_msj_group_tipo where grupo = '" & sql_txt_gps(db_msj_rem_gps.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_txt_gps(db_msj_twa_gps.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt_gps(type_sms_gps) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If Not db_msj_tpl_gps.EOF Then
                            db_msj_post_gps = New Recordset
                            REM # busco el nombre del emisor
                            db_msj_post_gps.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_txt_gps(cuenta_gps) & "' and tag = '" & sql_txt_gps(part_event_gps) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If Not db_msj_post_gps.EOF Then
                                ' The number and port come from the group recipient row, while the
                                ' name inside the description comes from the per-tag row found
                                ' above.
                                sms_msj(cuenta_gps, cod_event_gps, zone_varios_gps, type_sms_gps, pri_event_gps, zone_alarm_gps, zone_event_gps & " - (" & db_msj_post_gps.Fields("nombre").Value.ToString & " - (" & zone_wr_gps & ")", num_part_gps, db_msj_twa_gps.Fields("num_sms").Value.ToString(), db_msj_twa_gps.Fields("puerto").Value.ToString(), get_url.ToString())
                            End If
                            db_msj_post_gps.Close()
                        End If
                        db_msj_tpl_gps.Close()
                        db_msj_twa_gps.MoveNext()
                    Loop
                    db_msj_twa_gps.Close()
                Catch ex As Exception
                    Err.Clear()
                    REM # Escribo error log
                    errors_log(ex.Message, "Servidor - Module2.3 - SendSmsWhatsGroupGprs SmsGrupo" & cuenta_gps & " - " & cod_event_gps & " num_part: " & num_part_gps & " codigo: " & zone_alarm_gps & " particion:" & zone_varios_gps & " descrip: " & zone_event_gps)
                    If db_msj_post_gps IsNot Nothing AndAlso db_msj_post_gps.State > 0 Then db_msj_post_gps.Close()
                    If db_msj_tpl_gps IsNot Nothing AndAlso db_msj_tpl_gps.State > 0 Then db_msj_tpl_gps.Close()
                    If db_msj_twa_gps IsNot Nothing AndAlso db_msj_twa_gps.State > 0 Then db_msj_twa_gps.Close()
                End Try
                REM # SMS de grupo

                REM # --- Whats grupo
                Try
                    db_msj_t_gps = New Recordset
                    ' Reads the WhatsApp/Telegram recipients of the current group. Their service
                    ' is chosen from their own flags in the same way as in the per-tag stage.
                    db_msj_t_gps.Open("select * from whats_msj_group_conf where grupo = '" & sql_txt_gps(db_msj_rem_gps.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Do While Not db_msj_t_gps.EOF
                        Dim sel_service_whats_group As String = ""
                        If IsDBNull(db_msj_t_gps.Fields("send_telegram").Value) = False Then
                            If db_msj_t_gps.Fields("send_telegram").Value.ToString <> "" Then
                                If db_msj_t_gps.Fields("send_telegram").Value.ToString = "True" Then
                                    sel_service_whats_group = "Telegram"
                                End If
                            End If
                        End If
                        ' As in the per-tag stage, when both flags are "True", "Whatsapp" is the
                        ' value kept.
                        If IsDBNull(db_msj_t_gps.Fields("send_whatsapp").Value) = False Then
                            If db_msj_t_gps.Fields("send_whatsapp").Value.ToString <> "" Then
                                If db_msj_t_gps.Fields("send_whatsapp").Value.ToString = "True" Then
                                    sel_service_whats_group = "Whatsapp"
                                End If
                            End If
                        End If
                        db_msj_tpw_gps = New Recordset
                        db_msj_tpw_gps.Open("select * from whats_msj_group_tipo where grupo = '" & sql_txt_gps(db_msj_rem_gps.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_txt_gps(db_msj_t_gps.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt_gps(type_sms_gps) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If Not db_msj_tpw_gps.EOF Then
                            db_msj_post_gps = New Recordset
                            REM # busco el nombre del emisor
                            db_msj_post_gps.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_txt_gps(cuenta_gps) & "' and tag = '" & sql_txt_gps(part_event_gps) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If Not db_msj_post_gps.EOF Then
                                REM # Inserto registros en whats_msj para que el proceso wahsapp lo envie
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_txt_gps(cuenta_gps) & "','" & sql_txt_gps(cod_event_gps) & "','" & sql_txt_gps(zone_varios_gps) & "','" & sql_txt_gps(type_sms_gps) & "','" & sql_txt_gps(pri_event_gps) & "','" & sql_txt_gps(zone_alarm_gps) & "','" & sql_txt_gps(zone_event_gps & " - (" & db_msj_post_gps.Fields("nombre").Value.ToString & " - (" & zone_wr_gps & ")") & "','" & sql_txt_gps(num_part_gps) & "','" & sql_txt_gps(get_url.ToString) & "','" & Format(fecha_d, "dd/MM/yyyy") & "','" & Format(hora_c, "HH:mm:ss") & "','" & sql_txt_gps(db_msj_t_gps.Fields("num_sms").Value.ToString) & "','" & sql_txt_gps(sel_service_whats_group) & "')")
                                ' carga_db_app is called again for each group message queued. An
                                ' event that reaches both per-tag and group recipients therefore
                                ' triggers it once per queued row across both stages.
                                carga_db_app(zone_alarm_gps, zone_event_gps, cuenta_gps, cod_event_gps, num_part_gps, zone_varios_gps, type_sms_gps)
                            End If
                            db_msj_post_gps.Close()
                        End If
                        db_msj_tpw_gps.Close()
                        db_msj_t_gps.MoveNext()
                    Loop
                    db_msj_t_gps.Close()
                Catch ex As Exception
                    Err.Clear()
                    REM # Escribo error log
                    errors_log(ex.Message, "Servidor - Module2.3 - SendSmsWhatsGroupGprs WhatsGrupo" & cuenta_gps & " - " & cod_event_gps & " num_part: " & num_part_gps & " codigo: " & zone_alarm_gps & " particion:" & zone_varios_gps & " descrip: " & zone_event_gps)
                    If db_msj_post_gps IsNot Nothing AndAlso db_msj_post_gps.State > 0 Then db_msj_post_gps.Close()
                    If db_msj_tpw_gps IsNot Nothing AndAlso db_msj_tpw_gps.State > 0 Then db_msj_tpw_gps.Close()
                    If db_msj_t_gps IsNot Nothing AndAlso db_msj_t_gps.State > 0 Then db_msj_t_gps.Close()
                End Try
                REM # Whats de grupo
                db_msj_rem_gps.MoveNext()
            Loop
            ' Reached only after every linked group has been processed. An exception raised
            ' earlier skips this close and goes to the Catch below.
            db_msj_rem_gps.Close()
        Catch ex As Exception
            ' Logs errors from the group query or the group loop itself under the Grupos label.
            ' Errors inside a channel are already logged by that channel's own Catch.
            Err.Clear()
            REM # Escribo error log
            errors_log(ex.Message, "Servidor - Module2.3 - SendSmsWhatsGroupGprs Grupos" & cuenta_gps & " - " & cod_event_gps & " num_part: " & num_part_gps & " codigo: " & zone_alarm_gps & " particion:" & zone_varios_gps & " descrip: " & zone_event_gps)
            If db_msj_rem_gps IsNot Nothing AndAlso db_msj_rem_gps.State > 0 Then db_msj_rem_gps.Close()
        End Try

    End Sub

End Module
