' Queues the notifications for one GPS/GPRS event over email, SMS and WhatsApp/Telegram, first to
' the recipients set for the event's own account and tag, then to the recipients of every group
' that has this account as its master. For each channel, a *_conf row names a recipient and a
' matching *_tipo row shows that the recipient has this event type turned on. Email and
' WhatsApp/Telegram rows are inserted into the correos and whats_msj tables through the shared
' connection dbs, and SMS is passed to sms_msj. Every text value put into these SQL strings is
' first passed through sql_texto_m7. Errors inside the channel blocks are logged through
' errors_log and are not rethrown.
Imports System
Imports System.Web
Imports System.Security.Cryptography
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Data.OleDb
Imports System.Net.NetworkInformation
Imports System.Net.WebClient
Imports System.Net.Mail
Imports Telegram
Imports Telegram.Bot
Imports Telegram.Bot.Types
Imports Telegram.Bot.Args

Partial Module Module2_7

    ''' <summary>
    ''' Expects an array with at least 15 slots in this order: account, part number, account name,
    ''' tag, latitude, longitude, geofence, address, event type, priority, code, description,
    ''' partition, reference and detail. Slots 6 (geofence) and 7 (address) are unpacked but not
    ''' used below.
    ''' </summary>
    Private Sub send_sms_msj_whats_group_gps(ByVal array_send_sms_msj_whats_gps_m7)
        ' The unpacking runs outside every Try, so an array shorter than 15 throws to the caller
        ' before anything is queued.
        Dim cuenta_m7 = array_send_sms_msj_whats_gps_m7(0)
        Dim num_part_m7 = array_send_sms_msj_whats_gps_m7(1)
        Dim nom_cuenta_m7 = array_send_sms_msj_whats_gps_m7(2)
        Dim tag_m7 = array_send_sms_msj_whats_gps_m7(3)
        Dim lat_m7 = array_send_sms_msj_whats_gps_m7(4)
        Dim lon_m7 = array_send_sms_msj_whats_gps_m7(5)
        Dim geofence_m7 = array_send_sms_msj_whats_gps_m7(6)
        Dim direccion_m7 = array_send_sms_msj_whats_gps_m7(7)
        Dim tipo_m7 = array_send_sms_msj_whats_gps_m7(8)
        Dim prioridad_m7 = array_send_sms_msj_whats_gps_m7(9)
        Dim codigo_m7 = array_send_sms_msj_whats_gps_m7(10)
        Dim descripcion_m7 = array_send_sms_msj_whats_gps_m7(11)
        Dim particion_m7 = array_send_sms_msj_whats_gps_m7(12)
        Dim referencia_m7 = array_send_sms_msj_whats_gps_m7(13)
        Dim detalle_m7 = array_send_sms_msj_whats_gps_m7(14)


        ' The group recipient loops reuse the account-level conf and tipo variables, so each Catch
        ' closes whatever recordset those variables hold at that moment.
        Dim Rst_correos_tag_gps_conf_m7, Rst_correos_tag_gps_tipo_m7, Rst_correos_group_m7, Rst_correos_group_tipo_m7 As ADODB.Recordset
        Dim Rst_sms_msj_tag_gps_conf_m7, Rst_sms_msj_tag_gps_tipo_m7, Rst_sms_msj_group_m7, Rst_sms_msj_group_tipo_m7 As ADODB.Recordset
        Dim Rst_whats_msj_tag_gps_conf_m7, Rst_whats_msj_tag_gps_tipo_m7, Rst_wahs_msj_group_m7, Rst_wahs_msj_group_tipo_m7 As ADODB.Recordset
        Dim url_m7 = ""
        Dim direc_gps_m7 = ""
        Dim RStemp_m7 As ADODB.Recordset
        Dim fecha_actual_m7, hora_actual_m7 As Date
        ' Date and time come from one Now reading, so every row this call queues has the same
        ' timestamp. Both are later written as text: dd/MM/yyyy and 24-hour HH:mm:ss.
        fecha_actual_m7 = Now.ToUniversalTime.ToLocalTime
        hora_actual_m7 = fecha_actual_m7

        ' A map link is built only when both coordinates are non-empty. Otherwise url_m7 stays ""
        ' and every queued row gets an empty url.
        If lat_m7 <> "" And lon_m7 <> "" Then

            direc_gps_m7 = borra_space(lat_m7 & "," & lon_m7)
            ' EscapeDataString percent-encodes the comma. If borra_space leaves "-12.05,-77.04"
            ' unchanged, the query part becomes "-12.05%2C-77.04". The URL is later spliced into
            ' SQL without sql_texto_m7.
            url_m7 = "https://www.google.com/maps?q=" & Uri.EscapeDataString(direc_gps_m7).ToString()

        End If

        'enviamos el telegram,watssap a un su usuario individual de una cuenta principal
        Try

            'buscamos el tag donde se hizo el evento y mandamos el correo
            Rst_correos_tag_gps_conf_m7 = New ADODB.Recordset
            ' Each channel runs in its own Try, so a failure while queuing email does not stop SMS
            ' or WhatsApp. Rows inserted before a failure stay queued. The recordsets are only
            ' read, and inserts here go through dbs.Execute.
            Rst_correos_tag_gps_conf_m7.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_texto_m7(cuenta_m7) & "' and tag = '" & sql_texto_m7(tag_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' Each row is one email recipient set for this account and tag. Its id links it to the
            ' type table and its mail column is the address.
            Do While Not Rst_correos_tag_gps_conf_m7.EOF

                'buscamos el mail que tenga configurado para los puertos
                Rst_correos_tag_gps_tipo_m7 = New ADODB.Recordset
                ' The recipient qualifies only if a type row matches the tag, its own id and the
                ' event type. Only EOF is tested, so several matching type rows still produce one
                ' email.
                Rst_correos_tag_gps_tipo_m7.Open("select * from correos_tag_gprs_tipo where tag = '" & sql_texto_m7(tag_m7) & "' and id_mail = '" & sql_texto_m7(Rst_correos_tag_gps_conf_m7.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto_m7(tipo_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not Rst_correos_tag_gps_tipo_m7.EOF Then

                    ' The description becomes "descripcion - detalle - (referencia)". For example,
                    ' "Alarma", "Puerta" and "Km 4" give "Alarma - Puerta - (Km 4)".
                    dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_texto_m7(cuenta_m7) & "','" & sql_texto_m7(nom_cuenta_m7) & "','" & sql_texto_m7(particion_m7) & "','" & sql_texto_m7(tipo_m7) & "','" & sql_texto_m7(prioridad_m7) & "','" & sql_texto_m7(codigo_m7) & "','" & sql_texto_m7(descripcion_m7 & " - " & detalle_m7 & " - (" & referencia_m7 & ")") & "','" & sql_texto_m7(num_part_m7) & "','" & url_m7.ToString() & "','" & sql_texto_m7(Rst_correos_tag_gps_conf_m7.Fields("mail").Value.ToString()) & "','" & Format(fecha_actual_m7, "dd/MM/yyyy") & "','" & Format(hora_actual_m7, "HH:mm:ss") & "')")

                End If
                ' The type recordset is closed on each pass so the same variable can be reopened
                ' with the next recipient's id.
                Rst_correos_tag_gps_tipo_m7.Close()

                Rst_correos_tag_gps_conf_m7.MoveNext()
            Loop
            Rst_correos_tag_gps_conf_m7.Close()

        Catch ex As Exception
            ' Err.Clear resets the legacy Err object, which the exception also fills, so a stale
            ' error does not carry into the next block.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.7 - SendSmsWhatsGroupGprs Correo" & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " codigo: " & codigo_m7 & " particion:" & particion_m7 & " descrip: " & descripcion_m7)
            ' State > 0 means the recordset is still open (0 is closed). This check skips a
            ' recordset that was already closed at the end of a pass, or one left from an earlier
            ' block.
            If Rst_correos_tag_gps_tipo_m7 IsNot Nothing AndAlso Rst_correos_tag_gps_tipo_m7.State > 0 Then Rst_correos_tag_gps_tipo_m7.Close()
            If Rst_correos_tag_gps_conf_m7 IsNot Nothing AndAlso Rst_correos_tag_gps_conf_m7.State > 0 Then Rst_correos_tag_gps_conf_m7.Close()
        End Try

        Try

            'buscamos el tag donde se hizo el evento y mandamos el SMS
            Rst_sms_msj_tag_gps_conf_m7 = New ADODB.Recordset
            ' SMS recipient rows supply the destination number (num_sms) and the port (puerto)
            ' passed to sms_msj.
            Rst_sms_msj_tag_gps_conf_m7.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_texto_m7(cuenta_m7) & "' and tag = '" & sql_texto_m7(tag_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not Rst_sms_msj_tag_gps_conf_m7.EOF

                'buscamos el mail que tenga configurado para los puertos
                Rst_sms_msj_tag_gps_tipo_m7 = New ADODB.Recordset
                ' Same qualification rule as email, but the SMS type table names the recipient
                ' column id_sms.
                Rst_sms_msj_tag_gps_tipo_m7.Open("select * from sms_msj_tag_gprs_tipo where tag = '" & sql_texto_m7(tag_m7) & "' and id_sms = '" & sql_texto_m7(Rst_sms_msj_tag_gps_conf_m7.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto_m7(tipo_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not Rst_sms_msj_tag_gps_tipo_m7.EOF Then

                    ' The SMS text puts " - (" before the detail, so the same inputs give "Alarma
                    ' - (Puerta - (Km 4)", which differs from the email text.
                    sms_msj(cuenta_m7, nom_cuenta_m7, particion_m7, tipo_m7, prioridad_m7, codigo_m7, descripcion_m7 & " - (" & detalle_m7 & " - (" & referencia_m7 & ")", num_part_m7, Rst_sms_msj_tag_gps_conf_m7.Fields("num_sms").Value.ToString(), Rst_sms_msj_tag_gps_conf_m7.Fields("puerto").Value.ToString(), url_m7.ToString())

                End If
                Rst_sms_msj_tag_gps_tipo_m7.Close()

                Rst_sms_msj_tag_gps_conf_m7.MoveNext()
            Loop
            Rst_sms_msj_tag_gps_conf_m7.Close()

        Catch ex As Exception
            Err.Clear()
            ' The channel label is joined directly to the account, so the log reads like "SMS1234
            ' - name ...". Grep for the label as a prefix.
            errors_log(ex.Message, "Servidor - Module2.7 - SendSmsWhatsGroupGprs SMS" & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " codigo: " & codigo_m7 & " particion:" & particion_m7 & " descrip: " & descripcion_m7)

            If Rst_sms_msj_tag_gps_tipo_m7 IsNot Nothing AndAlso Rst_sms_msj_tag_gps_tipo_m7.State > 0 Then Rst_sms_msj_tag_gps_tipo_m7.Close()
            If Rst_sms_msj_tag_gps_conf_m7 IsNot Nothing AndAlso Rst_sms_msj_tag_gps_conf_m7.State > 0 Then Rst_sms_msj_tag_gps_conf_m7.Close()
        End Try

        Try

            'buscamos el tag donde se hizo el evento y mandamos el whats
            Rst_whats_msj_tag_gps_conf_m7 = New ADODB.Recordset
            ' WhatsApp and Telegram share one recipient table, and a per-row flag selects the
            ' service.
            Rst_whats_msj_tag_gps_conf_m7.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_texto_m7(cuenta_m7) & "' and tag = '" & sql_texto_m7(tag_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not Rst_whats_msj_tag_gps_conf_m7.EOF

                'verificamos si es telegram o whatsapp esto es porque uno le dice que use uno u el otro
                Dim service_m7 = ""
                ' Only the exact text "True" sets a service, which is what a Boolean field gives
                ' from ToString. Null fields leave it unchanged.
                If Not IsDBNull(Rst_whats_msj_tag_gps_conf_m7.Fields("send_telegram").Value) Then
                    If Not Rst_whats_msj_tag_gps_conf_m7.Fields("send_telegram").Value.ToString = "" And Rst_whats_msj_tag_gps_conf_m7.Fields("send_telegram").Value.ToString = "True" Then
                        service_m7 = "Telegram"
                    End If
                End If

                ' This check runs after the Telegram one, so a row with both flags set is queued
                ' as Whatsapp. A row with neither flag is still queued, with an empty service.
                If Not IsDBNull(Rst_whats_msj_tag_gps_conf_m7.Fields("send_whatsapp").Value) Then
                    If Not Rst_whats_msj_tag_gps_conf_m7.Fields("send_whatsapp").Value.ToString = "" And Rst_whats_msj_tag_gps_conf_m7.Fields("send_whatsapp").Value.ToString = "True" Then
                        service_m7 = "Whatsapp"
                    End If
                End If

                'buscamos el mail que tenga configurado para los puertos
                Rst_whats_msj_tag_gps_tipo_m7 = New ADODB.Recordset
                ' The WhatsApp type table also keys the recipient by id_sms.
                Rst_whats_msj_tag_gps_tipo_m7.Open("select * from whats_msj_tag_gprs_tipo where tag = '" & sql_texto_m7(tag_m7) & "' and id_sms = '" & sql_texto_m7(Rst_whats_msj_tag_gps_conf_m7.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto_m7(tipo_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not Rst_whats_msj_tag_gps_tipo_m7.EOF Then


                    ' The recipient's num_sms goes into num_sms1, and the service chosen above is
                    ' written as given.
                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_texto_m7(cuenta_m7) & "','" & sql_texto_m7(nom_cuenta_m7) & "','" & sql_texto_m7(particion_m7) & "','" & sql_texto_m7(tipo_m7) & "','" & sql_texto_m7(prioridad_m7) & "','" & sql_texto_m7(codigo_m7) & "','" & sql_texto_m7(descripcion_m7 & " - (" & detalle_m7 & " - (" & referencia_m7 & ")") & "','" & sql_texto_m7(num_part_m7) & "','" & url_m7.ToString() & "','" & Format(fecha_actual_m7, "dd/MM/yyyy") & "','" & Format(hora_actual_m7, "HH:mm:ss") & "','" & sql_texto_m7(Rst_whats_msj_tag_gps_conf_m7.Fields("num_sms").Value.ToString()) & "','" & service_m7 & "')")

                    ' carga_db_app receives the raw description, not the composed text. It runs
                    ' once per queued WhatsApp/Telegram row, so three matching recipients mean
                    ' three calls.
                    carga_db_app(codigo_m7, descripcion_m7, cuenta_m7, nom_cuenta_m7, num_part_m7, particion_m7, tipo_m7)

                End If
                ' Closed before the next recipient reopens it with a different id.
                Rst_whats_msj_tag_gps_tipo_m7.Close()

                Rst_whats_msj_tag_gps_conf_m7.MoveNext()
            Loop
            Rst_whats_msj_tag_gps_conf_m7.Close()

        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.7 - SendSmsWhatsGroupGprs Whats" & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " codigo: " & codigo_m7 & " particion:" & particion_m7 & " descrip: " & descripcion_m7)

            If Rst_whats_msj_tag_gps_tipo_m7 IsNot Nothing AndAlso Rst_whats_msj_tag_gps_tipo_m7.State > 0 Then Rst_whats_msj_tag_gps_tipo_m7.Close()
            If Rst_whats_msj_tag_gps_conf_m7 IsNot Nothing AndAlso Rst_whats_msj_tag_gps_conf_m7.State > 0 Then Rst_whats_msj_tag_gps_conf_m7.Close()
        End Try

        'enviamos el telegram,watssap a todo su grupo
        Try

            Rst_correos_group_m7 = New ADODB.Recordset
            ' Selects every group whose grupos1 link names this account as cuenta_mst. The group's
            ' nombre is the key into all the *_group_* tables below.
            Rst_correos_group_m7.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & sql_texto_m7(cuenta_m7) & "' and grupos1.id_grupo =  grupos.id", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not Rst_correos_group_m7.EOF
                'buscamos el tag del grupo
                Try
                    ' Each channel for each group has its own Try, so a failure logs and moves on
                    ' to the next channel and then to the next group.
                    Rst_correos_tag_gps_conf_m7 = New ADODB.Recordset
                    ' Group recipient rows are filtered by group name only, with no tag condition.
                    Rst_correos_tag_gps_conf_m7.Open("select * from correos_group_conf where grupo = '" & sql_texto_m7(Rst_correos_group_m7.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While Not Rst_correos_tag_gps_conf_m7.EOF

                        'buscamos el mail que tenga configurado para los puertos
                        Rst_correos_tag_gps_tipo_m7 = New ADODB.Recordset
                        ' A group recipient qualifies when its group, id and the event type all
                        ' match a type row.
                        Rst_correos_tag_gps_tipo_m7.Open("select * from correos_group_tipo where grupo = '" & sql_texto_m7(Rst_correos_group_m7.Fields("nombre").Value.ToString) & "' and id_mail = '" & sql_texto_m7(Rst_correos_tag_gps_conf_m7.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto_m7(tipo_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not Rst_correos_tag_gps_tipo_m7.EOF Then

                            'como si estaba configurado el grupo con el tipo de evento, le enviamos el correo a todos las personas que esten en el grupo quiero decir que buscamos si esta el tipo del envio de correo a la cuenta
                            RStemp_m7 = New ADODB.Recordset
                            ' Group email is queued only if this account and tag also have at
                            ' least one email recipient of their own. Only the first such row is
                            ' read, for its nombre.
                            RStemp_m7.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_texto_m7(cuenta_m7) & "' and tag = '" & sql_texto_m7(tag_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not RStemp_m7.EOF Then

                                ' The account recipient's nombre takes the place of the detail.
                                ' For example, with nombre "Camion 7", three qualifying group
                                ' recipients get three rows reading "Alarma - Camion 7 - (Km 4)",
                                ' each sent to that group row's mail.
                                dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_texto_m7(cuenta_m7) & "','" & sql_texto_m7(nom_cuenta_m7) & "','" & sql_texto_m7(particion_m7) & "','" & sql_texto_m7(tipo_m7) & "','" & sql_texto_m7(prioridad_m7) & "','" & sql_texto_m7(codigo_m7) & "','" & sql_texto_m7(descripcion_m7 & " - " & RStemp_m7.Fields("nombre").Value.ToString & " - (" & referencia_m7 & ")") & "','" & sql_texto_m7(num_part_m7) & "','" & url_m7.ToString() & "','" & sql_texto_m7(Rst_correos_tag_gps_conf_m7.Fields("mail").Value.ToString()) & "','" & Format(fecha_actual_m7, "dd/MM/yyyy") & "','" & Format(hora_actual_m7, "HH:mm:ss") & "')")

                            End If
                            RStemp_m7.Close()

                        End If
                        Rst_correos_tag_gps_tipo_m7.Close()

                        Rst_correos_tag_gps_conf_m7.MoveNext()
                    Loop
                    Rst_correos_tag_gps_conf_m7.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.7 - SendSmsWhatsGroupGprs CorreoGrupo" & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " codigo: " & codigo_m7 & " particion:" & particion_m7 & " descrip: " & descripcion_m7)

                    ' RStemp_m7 may still refer to a recordset from an earlier pass or block, and
                    ' the State test keeps an already closed one from being closed again.
                    If RStemp_m7 IsNot Nothing AndAlso RStemp_m7.State > 0 Then RStemp_m7.Close()
                    If Rst_correos_tag_gps_tipo_m7 IsNot Nothing AndAlso Rst_correos_tag_gps_tipo_m7.State > 0 Then Rst_correos_tag_gps_tipo_m7.Close()
                    If Rst_correos_tag_gps_conf_m7 IsNot Nothing AndAlso Rst_correos_tag_gps_conf_m7.State > 0 Then Rst_correos_tag_gps_conf_m7.Close()
                End Try

                'buscamos el tag del grupo
                Try
                    Rst_sms_msj_tag_gps_conf_m7 = New ADODB.Recordset
                    ' Same pattern as group email, using the group SMS tables and the group row's
                    ' num_sms and puerto.
                    Rst_sms_msj_tag_gps_conf_m7.Open("select * from sms_msj_group_conf where grupo = '" & sql_texto_m7(Rst_correos_group_m7.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While Not Rst_sms_msj_tag_gps_conf_m7.EOF

                        'buscamos el mail que tenga configurado para los puertos
                        Rst_sms_msj_tag_gps_tipo_m7 = New ADODB.Recordset
                        Rst_sms_msj_tag_gps_tipo_m7.Open("select * from sms_msj_group_tipo where grupo = '" & sql_texto_m7(Rst_correos_group_m7.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_texto_m7(Rst_sms_msj_tag_gps_conf_m7.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto_m7(tipo_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not Rst_sms_msj_tag_gps_tipo_m7.EOF Then

                            'como si estaba configurado el grupo con el tipo de evento, le enviamos el correo a todos las personas que esten en el grupo quiero decir que buscamos si esta el tipo del envio de correo a la cuenta
                            RStemp_m7 = New ADODB.Recordset
                            ' Group SMS depends on the account and tag having at least one SMS
                            ' recipient of their own, whose first-row nombre goes into the text.
                            RStemp_m7.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_texto_m7(cuenta_m7) & "' and tag = '" & sql_texto_m7(tag_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not RStemp_m7.EOF Then
                                ' Follows the SMS text form, with nombre in place of the detail:
                                ' "Alarma - (Camion 7 - (Km 4)".
                                sms_msj(cuenta_m7, nom_cuenta_m7, particion_m7, tipo_m7, prioridad_m7, codigo_m7, descripcion_m7 & " - (" & RStemp_m7.Fields("nombre").Value.ToString & " - (" & referencia_m7 & ")", num_part_m7, Rst_sms_msj_tag_gps_conf_m7.Fields("num_sms").Value.ToString(), Rst_sms_msj_tag_gps_conf_m7.Fields("puerto").Value.ToString(), url_m7.ToString())

                            End If
                            RStemp_m7.Close()

                        End If
                        Rst_sms_msj_tag_gps_tipo_m7.Close()

                        Rst_sms_msj_tag_gps_conf_m7.MoveNext()
                    Loop
                    Rst_sms_msj_tag_gps_conf_m7.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.7 - SendSmsWhatsGroupGprs SmsGrupo" & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " codigo: " & codigo_m7 & " particion:" & particion_m7 & " descrip: " & descripcion_m7)

                    If RStemp_m7 IsNot Nothing AndAlso RStemp_m7.State > 0 Then RStemp_m7.Close()
                    If Rst_sms_msj_tag_gps_tipo_m7 IsNot Nothing AndAlso Rst_sms_msj_tag_gps_tipo_m7.State > 0 Then Rst_sms_msj_tag_gps_tipo_m7.Close()
                    If Rst_sms_msj_tag_gps_conf_m7 IsNot Nothing AndAlso Rst_sms_msj_tag_gps_conf_m7.State > 0 Then Rst_sms_msj_tag_gps_conf_m7.Close()
                End Try

                'buscamos el tag del grupo
                Try
                    Rst_whats_msj_tag_gps_conf_m7 = New ADODB.Recordset
                    ' Group WhatsApp/Telegram recipients choose their service with the same flag
                    ' rules as the account-level rows.
                    Rst_whats_msj_tag_gps_conf_m7.Open("select * from whats_msj_group_conf where grupo = '" & sql_texto_m7(Rst_correos_group_m7.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While Not Rst_whats_msj_tag_gps_conf_m7.EOF

                        'verificamos si es telegram o whatsapp esto es porque uno le dice que use uno u el otro
                        Dim service_m7 = ""
                        If Not IsDBNull(Rst_whats_msj_tag_gps_conf_m7.Fields("send_telegram").Value) Then
                            If Not Rst_whats_msj_tag_gps_conf_m7.Fields("send_telegram").Value.ToString = "" And Rst_whats_msj_tag_gps_conf_m7.Fields("send_telegram").Value.ToString = "True" Then
                                service_m7 = "Telegram"
                            End If
                        End If

                        If Not IsDBNull(Rst_whats_msj_tag_gps_conf_m7.Fields("send_whatsapp").Value) Then
                            ' As above, Whatsapp wins when both flags are "True".
                            If Not Rst_whats_msj_tag_gps_conf_m7.Fields("send_whatsapp").Value.ToString = "" And Rst_whats_msj_tag_gps_conf_m7.Fields("send_whatsapp").Value.ToString = "True" Then
                                service_m7 = "Whatsapp"
                            End If
                        End If

                        'buscamos el mail que tenga configurado para los puertos
                        Rst_whats_msj_tag_gps_tipo_m7 = New ADODB.Recordset
                        ' Matched by group, the recipient's id in id_sms, and the event type.
                        Rst_whats_msj_tag_gps_tipo_m7.Open("select * from whats_msj_group_tipo where grupo = '" & sql_texto_m7(Rst_correos_group_m7.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_texto_m7(Rst_whats_msj_tag_gps_conf_m7.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto_m7(tipo_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not Rst_whats_msj_tag_gps_tipo_m7.EOF Then

                            'como si estaba configurado el grupo con el tipo de evento, le enviamos el correo a todos las personas que esten en el grupo quiero decir que buscamos si esta el tipo del envio de correo a la cuenta
                            RStemp_m7 = New ADODB.Recordset
                            ' Requires at least one WhatsApp/Telegram recipient on the account and
                            ' tag, and uses the first one's nombre in the text.
                            RStemp_m7.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_texto_m7(cuenta_m7) & "' and tag = '" & sql_texto_m7(tag_m7) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not RStemp_m7.EOF Then

                                ' Writes the group recipient's num_sms and service. The
                                ' description carries the account recipient's nombre.
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_texto_m7(cuenta_m7) & "','" & sql_texto_m7(nom_cuenta_m7) & "','" & sql_texto_m7(particion_m7) & "','" & sql_texto_m7(tipo_m7) & "','" & sql_texto_m7(prioridad_m7) & "','" & sql_texto_m7(codigo_m7) & "','" & sql_texto_m7(descripcion_m7 & " - (" & RStemp_m7.Fields("nombre").Value.ToString & " - (" & referencia_m7 & ")") & "','" & sql_texto_m7(num_part_m7) & "','" & url_m7.ToString() & "','" & Format(fecha_actual_m7, "dd/MM/yyyy") & "','" & Format(hora_actual_m7, "HH:mm:ss") & "','" & sql_texto_m7(Rst_whats_msj_tag_gps_conf_m7.Fields("num_sms").Value.ToString()) & "','" & service_m7 & "')")

                                ' Called once per queued group row, with the same raw inputs as
                                ' the account-level call.
                                carga_db_app(codigo_m7, descripcion_m7, cuenta_m7, nom_cuenta_m7, num_part_m7, particion_m7, tipo_m7)

                            End If
                            RStemp_m7.Close()

                        End If
                        Rst_whats_msj_tag_gps_tipo_m7.Close()

                        Rst_whats_msj_tag_gps_conf_m7.MoveNext()
                    Loop
                    Rst_whats_msj_tag_gps_conf_m7.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.7 - SendSmsWhatsGroupGprs WhatsGrupo" & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " codigo: " & codigo_m7 & " particion:" & particion_m7 & " descrip: " & descripcion_m7)

                    If RStemp_m7 IsNot Nothing AndAlso RStemp_m7.State > 0 Then RStemp_m7.Close()
                    If Rst_whats_msj_tag_gps_tipo_m7 IsNot Nothing AndAlso Rst_whats_msj_tag_gps_tipo_m7.State > 0 Then Rst_whats_msj_tag_gps_tipo_m7.Close()
                    If Rst_whats_msj_tag_gps_conf_m7 IsNot Nothing AndAlso Rst_whats_msj_tag_gps_conf_m7.State > 0 Then Rst_whats_msj_tag_gps_conf_m7.Close()
                End Try

                ' Advancing sits outside the three inner Trys, so a failure in one group still
                ' lets the next group be processed.
                Rst_correos_group_m7.MoveNext()
            Loop
            Rst_correos_group_m7.Close()

        Catch ex As Exception
            ' Reached only when the group query itself or its advance fails. The remaining groups
            ' are skipped, and rows already inserted or passed to sms_msj stay in place.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.7 - SendSmsWhatsGroupGprs Grupos" & cuenta_m7 & " - " & nom_cuenta_m7 & " num_part: " & num_part_m7 & " codigo: " & codigo_m7 & " particion:" & particion_m7 & " descrip: " & descripcion_m7)

            ' The inner channel recordsets were already closed by their own Catch blocks, so only
            ' the group recordset needs closing here.
            If Rst_correos_group_m7 IsNot Nothing AndAlso Rst_correos_group_m7.State > 0 Then Rst_correos_group_m7.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Makes a value fit inside a single-quoted SQL literal.
    ''' </summary>
    Private Function sql_texto_m7(ByVal valor As Object) As String
        ' Concatenating with "" turns Nothing into "" before CStr runs, so a missing value becomes
        ' an empty literal.
        Dim texto_m7 As String = CStr(valor & "")
        ' Each single quote is doubled, so "it's" becomes "it''s" and the SQL string stays closed.
        ' No other character is changed.
        Return texto_m7.Replace("'", "''")
    End Function

End Module
