' Fans out one located event to its configured notification recipients through ADODB queries on
' the shared connection dbs. Mail and WhatsApp/Telegram notices are queued by inserting rows into
' correos and whats_msj, and SMS goes out through direct calls to sms_msj. It first handles
' recipients tied to the account and tag, then each group linked to the account, where a recipient
' also needs a matching account/tag row in the tag-level configuration. Each channel runs in its
' own Try block, so a failure is logged through errors_log and the remaining channels and groups
' still run. One timestamp and one map URL are computed up front and shared by every row written
' in the call.
Imports ADODB

Partial Module Module2_2

    ''' <summary>
    ''' Appending "" turns Nothing into an empty string before conversion, and each single quote is
    ''' doubled so the value can sit inside a single-quoted SQL literal: O'Brien becomes O''Brien.
    ''' </summary>
    Private Function sql_val(ByVal valor As Object) As String
        Return CStr(valor & "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Takes an array that must have at least 15 elements, read by position: 0 account, 1 part
    ''' number, 2 account name, 3 tag, 4 and 5 latitude and longitude, 8 event type, 9 priority, 10
    ''' code, 11 description, 12 partition, 13 extra description, 14 tag name. An out-of-range index
    ''' throws here, before any Try block.
    ''' </summary>
    Private Sub send_sms_msj_whats_group_gps(ByVal array_send_sms_msj_whats_gps_m2 As Object)

        Dim cuenta_sms_wa As Object = array_send_sms_msj_whats_gps_m2(0)
        Dim num_part_sms_wa As Object = array_send_sms_msj_whats_gps_m2(1)
        Dim nom_cuenta As Object = array_send_sms_msj_whats_gps_m2(2)
        Dim cuenta_tag As Object = array_send_sms_msj_whats_gps_m2(3)
        Dim latitude As Object = array_send_sms_msj_whats_gps_m2(4)
        Dim longitude As Object = array_send_sms_msj_whats_gps_m2(5)
        Dim reservado_6 As Object = array_send_sms_msj_whats_gps_m2(6)
        Dim reservado_7 As Object = array_send_sms_msj_whats_gps_m2(7)
        Dim event_type As Object = array_send_sms_msj_whats_gps_m2(8)
        Dim prioridad As Object = array_send_sms_msj_whats_gps_m2(9)
        Dim codigo As Object = array_send_sms_msj_whats_gps_m2(10)
        Dim descrip As Object = array_send_sms_msj_whats_gps_m2(11)
        Dim particion As Object = array_send_sms_msj_whats_gps_m2(12)
        Dim descrip_espyder As Object = array_send_sms_msj_whats_gps_m2(13)
        Dim nombre_tag As Object = array_send_sms_msj_whats_gps_m2(14)
        ' MÉTODO PREVIO PARA ENVÍO DE MAILS, WHATS Y SMS VIA GRUPOS PREVIAMENTE ASIGNADOS A UTE_GPS Y GPRS
        Dim rs_g As Recordset
        Dim rs_gt As Recordset
        Dim rs_conf_gt As Recordset
        Dim rs_tipo_gt As Recordset
        Dim url As String
        url = ""
        Dim lat_lon As String
        lat_lon = ""
        Dim rs_sms_c As Recordset
        Dim rs_sms_t As Recordset
        Dim rs_wa_c As Recordset
        Dim rs_wa_t As Recordset

        Dim fecha As Date
        Dim hora As Date

        ' Read once, so every mail and WhatsApp row queued in this call gets the same fecha and
        ' hora. These are later formatted as dd/MM/yyyy and HH:mm:ss.
        fecha = DateAndTime.Now.ToUniversalTime.ToLocalTime
        hora = fecha

        ' The URL is built only when both coordinates are non-empty; otherwise url stays "" and
        ' that empty value is written to every url column and passed to sms_msj.
        If latitude <> "" And longitude <> "" Then
            lat_lon = borra_space(latitude & "," & longitude)
            ' For example, latitude "-12.1" and longitude "-77.0" give "-12.1,-77.0". If
            ' borra_space leaves that unchanged, EscapeDataString turns the comma into %2C, giving
            ' a URL ending in q=-12.1%2C-77.0.
            url = "https://www.google.com/maps?q=" & Uri.EscapeDataString(lat_lon).ToString
        End If

        Try
            rs_gt = New Recordset
            ' Tag-level mail recipients: one row per address configured for this account and tag.
            ' With no rows, the loop body never runs and no tag-level mail is queued.
            rs_gt.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_val(cuenta_sms_wa) & "' and tag = '" & sql_val(cuenta_tag) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            ' SI NO LO TIENE ASOCIADO EL TAG, NO SE MANDA NADA MAIL NI MSJ DIRECTO
            Do While rs_gt.EOF = False
                rs_tipo_gt = New Recordset
                ' Checks whether this recipient has the current event type enabled; only the
                ' presence of a row matters, not its content.
                rs_tipo_gt.Open("select * from correos_tag_gprs_tipo where tag = '" & sql_val(cuenta_tag) & "' and id_mail = '" & sql_val(rs_gt.Fields("id").Value.ToString) & "' and tipo = '" & sql_val(event_type) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_tipo_gt.EOF = False Then
                    ' Queues one mail per enabled recipient. The description reads "descrip -
                    ' nombre_tag - (descrip_espyder)", so "Alarm", "Truck 4", "Zone A" becomes
                    ' "Alarm - Truck 4 - (Zone A)".
                    dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_val(cuenta_sms_wa) & "','" & sql_val(nom_cuenta) & "','" & sql_val(particion) & "','" & sql_val(event_type) & "','" & sql_val(prioridad) & "','" & sql_val(codigo) & "','" & sql_val(descrip) & " - " & sql_val(nombre_tag) & " - (" & sql_val(descrip_espyder) & ")','" & sql_val(num_part_sms_wa) & "','" & sql_val(url.ToString) & "','" & sql_val(rs_gt.Fields("mail").Value.ToString) & "','" & Format$(fecha, "dd/MM/yyyy") & "','" & Format$(hora, "HH:mm:ss") & "')", , CommandTypeEnum.adCmdText)
                End If
                ' Each inner recordset is closed before the next iteration reopens the same
                ' variable, so only one is open at a time.
                rs_tipo_gt.Close()
                rs_gt.MoveNext()
            Loop
            rs_gt.Close()
        Catch ex As Exception
            ' Any failure while reading or inserting ends the tag-level mail step only; the SMS
            ' step below still runs. The recordsets are closed only if State shows them open.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs Correo" & cuenta_sms_wa & " - " & nom_cuenta & " num_part: " & num_part_sms_wa & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            If rs_tipo_gt IsNot Nothing AndAlso rs_tipo_gt.State > 0 Then rs_tipo_gt.Close()
            If rs_gt IsNot Nothing AndAlso rs_gt.State > 0 Then rs_gt.Close()
        End Try

        Try
            rs_sms_t = New Recordset
            ' The same pattern for SMS recipients of this account and tag, but a match calls
            ' sms_msj directly with the recipient's num_sms and puerto instead of inserting a row.
            rs_sms_t.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_val(cuenta_sms_wa) & "' and tag = '" & sql_val(cuenta_tag) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            ' SI NO LO TIENE ASOCIADO EL TAG, NO SE MANDA NADA MAIL NI MSJ DIRECTO
            Do While rs_sms_t.EOF = False
                rs_sms_c = New Recordset
                rs_sms_c.Open("select * from sms_msj_tag_gprs_tipo where tag = '" & sql_val(cuenta_tag) & "' and id_sms = '" & sql_val(rs_sms_t.Fields("id").Value.ToString) & "' and tipo = '" & sql_val(event_type) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_sms_c.EOF = False Then
                    ' The SMS description differs from the mail one: "descrip - (nombre_tag -
                    ' (descrip_espyder)", for example "Alarm - (Truck 4 - (Zone A)".
                    sms_msj(cuenta_sms_wa, nom_cuenta, particion, event_type, prioridad, codigo, descrip & " - (" & nombre_tag & " - (" & descrip_espyder & ")", num_part_sms_wa, rs_sms_t.Fields("num_sms").Value.ToString, rs_sms_t.Fields("puerto").Value.ToString, url.ToString)
                End If
                rs_sms_c.Close()
                rs_sms_t.MoveNext()
            Loop
            rs_sms_t.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs SMS" & cuenta_sms_wa & " - " & nom_cuenta & " num_part: " & num_part_sms_wa & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            ' Only the SMS step is abandoned on error; WhatsApp and the group steps still run.
            If rs_sms_c IsNot Nothing AndAlso rs_sms_c.State > 0 Then rs_sms_c.Close()
            If rs_sms_t IsNot Nothing AndAlso rs_sms_t.State > 0 Then rs_sms_t.Close()
        End Try

        Try
            rs_wa_t = New Recordset
            rs_wa_t.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_val(cuenta_sms_wa) & "' and tag = '" & sql_val(cuenta_tag) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            ' SI NO LO TIENE ASOCIADO EL TAG, NO SE MANDA NADA MAIL NI MSJ DIRECTO
            Do While rs_wa_t.EOF = False
                Dim service_message As String = ""

                ' The service is decided per recipient. Telegram is checked first and WhatsApp
                ' second, so when both flags read "True" the value is "Whatsapp". When neither
                ' does, "" is still written to the service column.
                If Not IsDBNull(rs_wa_t.Fields("send_telegram").Value) Then
                    If Not rs_wa_t.Fields("send_telegram").Value.ToString = "" Then
                        If rs_wa_t.Fields("send_telegram").Value.ToString = "True" Then
                            service_message = "Telegram"
                        End If
                    End If
                End If
                If Not IsDBNull(rs_wa_t.Fields("send_whatsapp").Value) Then
                    If Not rs_wa_t.Fields("send_whatsapp").Value.ToString = "" Then
                        If rs_wa_t.Fields("send_whatsapp").Value.ToString = "True" Then
                            service_message = "Whatsapp"
                        End If
                    End If
                End If

                rs_wa_c = New Recordset
                ' The WhatsApp type filter uses the column id_sms, matched against this
                ' recipient's id.
                rs_wa_c.Open("select * from whats_msj_tag_gprs_tipo where tag = '" & sql_val(cuenta_tag) & "' and id_sms = '" & sql_val(rs_wa_t.Fields("id").Value.ToString) & "' and tipo = '" & sql_val(event_type) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                If rs_wa_c.EOF = False Then

                    ' Queues one whats_msj row per enabled recipient, with the recipient's num_sms
                    ' in num_sms1 and the chosen service.
                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_val(cuenta_sms_wa) & "','" & sql_val(nom_cuenta) & "','" & sql_val(particion) & "','" & sql_val(event_type) & "','" & sql_val(prioridad) & "','" & sql_val(codigo) & "','" & sql_val(descrip) & " - (" & sql_val(nombre_tag) & " - (" & sql_val(descrip_espyder) & ")','" & sql_val(num_part_sms_wa) & "','" & sql_val(url.ToString) & "','" & Format$(fecha, "dd/MM/yyyy") & "','" & Format$(hora, "HH:mm:ss") & "','" & sql_val(rs_wa_t.Fields("num_sms").Value.ToString) & "','" & sql_val(service_message) & "')", , CommandTypeEnum.adCmdText)

                    ' Runs once per matching WhatsApp recipient, so two enabled recipients mean
                    ' two carga_db_app calls for the same event.
                    carga_db_app(codigo, descrip, cuenta_sms_wa, nom_cuenta, num_part_sms_wa, particion, event_type)
                End If
                rs_wa_c.Close()
                rs_wa_t.MoveNext()
            Loop
            rs_wa_t.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs Whats" & cuenta_sms_wa & " - " & nom_cuenta & " num_part: " & num_part_sms_wa & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            If rs_wa_c IsNot Nothing AndAlso rs_wa_c.State > 0 Then rs_wa_c.Close()
            If rs_wa_t IsNot Nothing AndAlso rs_wa_t.State > 0 Then rs_wa_t.Close()
        End Try

        ' RECORRE TODOS LOS GRUPOS
        Try
            rs_g = New Recordset
            ' Groups of this account come from joining grupos1.id_grupo to grupos.id. Each group's
            ' nombre is the key for all the group configuration tables below.
            rs_g.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & sql_val(cuenta_sms_wa) & "' and grupos1.id_grupo =  grupos.id", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            Do While rs_g.EOF = False
                ' Each channel inside a group has its own Try, so a mail failure for one group
                ' still lets its SMS and WhatsApp steps and the later groups run.
                Try
                    rs_gt = New Recordset
                    rs_gt.Open("select * from correos_group_conf where grupo = '" & sql_val(rs_g.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                    Do While rs_gt.EOF = False
                        rs_tipo_gt = New Recordset
                        ' As with tag recipients, a group mail recipient acts only if the event
                        ' type is enabled for it in correos_group_tipo.
                        rs_tipo_gt.Open("select * from correos_group_tipo where grupo = '" & sql_val(rs_g.Fields("nombre").Value.ToString) & "' and id_mail = '" & sql_val(rs_gt.Fields("id").Value.ToString) & "' and tipo = '" & sql_val(event_type) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                        If rs_tipo_gt.EOF = False Then
                            rs_conf_gt = New Recordset
                            ' A group recipient is used only if the account and tag also have a
                            ' tag-level mail configuration. The first such row's nombre replaces
                            ' nombre_tag in the description.
                            rs_conf_gt.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_val(cuenta_sms_wa) & "' and tag = '" & sql_val(cuenta_tag) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                            ' SI NO LO TIENE ASOCIADO EL TAG, NO SE MANDA NADA MAIL NI MSJ DIRECTO
                            If rs_conf_gt.EOF = False Then
                                ' Two recipients of the same group that both pass the checks each
                                ' get their own correos row.
                                dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_val(cuenta_sms_wa) & "','" & sql_val(nom_cuenta) & "','" & sql_val(particion) & "','" & sql_val(event_type) & "','" & sql_val(prioridad) & "','" & sql_val(codigo) & "','" & sql_val(descrip) & " - " & sql_val(rs_conf_gt.Fields("nombre").Value.ToString) & " - (" & sql_val(descrip_espyder) & ")','" & sql_val(num_part_sms_wa) & "','" & sql_val(url.ToString) & "','" & sql_val(rs_gt.Fields("mail").Value.ToString) & "','" & Format$(fecha, "dd/MM/yyyy") & "','" & Format$(hora, "HH:mm:ss") & "')", , CommandTypeEnum.adCmdText)
                            End If
                            rs_conf_gt.Close()

                        End If
                        rs_tipo_gt.Close()
                        rs_gt.MoveNext()
                    Loop
                    rs_gt.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs CorreoGrupo" & cuenta_sms_wa & " - " & nom_cuenta & " num_part: " & num_part_sms_wa & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    ' Closes whatever the failed group mail step left open, then carries on with
                    ' the SMS step for the same group.
                    If rs_conf_gt IsNot Nothing AndAlso rs_conf_gt.State > 0 Then rs_conf_gt.Close()
                    If rs_tipo_gt IsNot Nothing AndAlso rs_tipo_gt.State > 0 Then rs_tipo_gt.Close()
                    If rs_gt IsNot Nothing AndAlso rs_gt.State > 0 Then rs_gt.Close()
                End Try

                ' RECORRE todos los sms por grupos
                Try
                    rs_sms_t = New Recordset
                    ' Group SMS recipients follow the same two checks: an enabled type in
                    ' sms_msj_group_tipo and an account/tag row in sms_msj_tag_gprs_conf.
                    rs_sms_t.Open("select * from sms_msj_group_conf where grupo = '" & sql_val(rs_g.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                    Do While rs_sms_t.EOF = False
                        rs_sms_c = New Recordset
                        rs_sms_c.Open("select * from sms_msj_group_tipo where grupo = '" & sql_val(rs_g.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_val(rs_sms_t.Fields("id").Value.ToString) & "' and tipo = '" & sql_val(event_type) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                        If rs_sms_c.EOF = False Then
                            rs_conf_gt = New Recordset
                            rs_conf_gt.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_val(cuenta_sms_wa) & "' and tag = '" & sql_val(cuenta_tag) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                            If rs_conf_gt.EOF = False Then
                                ' Sends to the group recipient's number and port. The text uses
                                ' the first tag configuration row's nombre, in the same "descrip -
                                ' (name - (extra)" shape as the tag-level SMS.
                                sms_msj(cuenta_sms_wa, nom_cuenta, particion, event_type, prioridad, codigo, descrip & " - (" & rs_conf_gt.Fields("nombre").Value.ToString & " - (" & descrip_espyder & ")", num_part_sms_wa, rs_sms_t.Fields("num_sms").Value.ToString, rs_sms_t.Fields("puerto").Value.ToString, url.ToString)
                            End If
                            rs_conf_gt.Close()
                        End If
                        rs_sms_c.Close()
                        rs_sms_t.MoveNext()
                    Loop
                    rs_sms_t.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs SmsGrupo" & cuenta_sms_wa & " - " & nom_cuenta & " num_part: " & num_part_sms_wa & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rs_conf_gt IsNot Nothing AndAlso rs_conf_gt.State > 0 Then rs_conf_gt.Close()
                    If rs_sms_c IsNot Nothing AndAlso rs_sms_c.State > 0 Then rs_sms_c.Close()
                    If rs_sms_t IsNot Nothing AndAlso rs_sms_t.State > 0 Then rs_sms_t.Close()
                End Try
                Try
                    rs_wa_t = New Recordset
                    ' Group WhatsApp recipients; the service column is chosen exactly as at tag
                    ' level, with WhatsApp taking precedence over Telegram.
                    rs_wa_t.Open("select * from whats_msj_group_conf where grupo = '" & sql_val(rs_g.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                    ' SI NO LO TIENE ASOCIADO EL TAG, NO SE MANDA NADA MAIL NI MSJ DIRECTO
                    Do While rs_wa_t.EOF = False
                        Dim service_message As String = ""
                        If Not IsDBNull(rs_wa_t.Fields("send_telegram").Value) Then
                            If Not rs_wa_t.Fields("send_telegram").Value.ToString = "" Then
                                If rs_wa_t.Fields("send_telegram").Value.ToString = "True" Then
                                    service_message = "Telegram"
                                End If
                            End If
                        End If
                        If Not IsDBNull(rs_wa_t.Fields("send_whatsapp").Value) Then
                            If Not rs_wa_t.Fields("send_whatsapp").Value.ToString = "" Then
                                If rs_wa_t.Fields("send_whatsapp").Value.ToString = "True" Then
                                    service_message = "Whatsapp"
                                End If
                            End If
                        End If
                        rs_wa_c = New Recordset
                        rs_wa_c.Open("select * from whats_msj_group_tipo where grupo = '" & sql_val(rs_g.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_val(rs_wa_t.Fields("id").Value.ToString) & "' and tipo = '" & sql_val(event_type) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rs_wa_c.EOF = False Then
                            rs_conf_gt = New Recordset
                            ' The gate checks whats_msj_tag_gprs_conf, so a group WhatsApp
                            ' recipient gets nothing unless the account and tag also have WhatsApp
                            ' tag configuration.
                            rs_conf_gt.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_val(cuenta_sms_wa) & "' and tag = '" & sql_val(cuenta_tag) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If rs_conf_gt.EOF = False Then

                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_val(cuenta_sms_wa) & "','" & sql_val(nom_cuenta) & "','" & sql_val(particion) & "','" & sql_val(event_type) & "','" & sql_val(prioridad) & "','" & sql_val(codigo) & "','" & sql_val(descrip) & " - (" & sql_val(rs_conf_gt.Fields("nombre").Value.ToString) & " - (" & sql_val(descrip_espyder) & ")','" & sql_val(num_part_sms_wa) & "','" & sql_val(url.ToString) & "','" & Format$(fecha, "dd/MM/yyyy") & "','" & Format$(hora, "HH:mm:ss") & "','" & sql_val(rs_wa_t.Fields("num_sms").Value.ToString) & "','" & sql_val(service_message) & "')", , CommandTypeEnum.adCmdText)
                                ' As at tag level, carga_db_app runs once for each group WhatsApp
                                ' row queued.
                                carga_db_app(codigo, descrip, cuenta_sms_wa, nom_cuenta, num_part_sms_wa, particion, event_type)

                            End If
                            rs_conf_gt.Close()
                        End If
                        rs_wa_c.Close()

                        rs_wa_t.MoveNext()
                    Loop
                    rs_wa_t.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs WhatsGrupo" & cuenta_sms_wa & " - " & nom_cuenta & " num_part: " & num_part_sms_wa & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rs_conf_gt IsNot Nothing AndAlso rs_conf_gt.State > 0 Then rs_conf_gt.Close()
                    If rs_wa_c IsNot Nothing AndAlso rs_wa_c.State > 0 Then rs_wa_c.Close()
                    If rs_wa_t IsNot Nothing AndAlso rs_wa_t.State > 0 Then rs_wa_t.Close()
                End Try
                ' The cursor advances only after all three channel steps for the current group
                ' have finished or failed.
                rs_g.MoveNext()
            Loop
            rs_g.Close()
        Catch ex As Exception
            ' Reached only when the group query or cursor movement fails, which stops processing
            ' of any remaining groups. Only rs_g is closed here, since each inner step closes its
            ' own recordsets.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs Grupos" & cuenta_sms_wa & " - " & nom_cuenta & " num_part: " & num_part_sms_wa & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            If rs_g IsNot Nothing AndAlso rs_g.State > 0 Then rs_g.Close()
        End Try
    End Sub
End Module
