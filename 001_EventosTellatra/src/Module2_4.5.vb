Partial Module Module2_4

    ''' <summary>
    ''' Queues event notices for one device event, in two stages. First it serves the recipients
    ''' configured for the account and tag: e-mail, then SMS, then WhatsApp or Telegram. Then, for
    ''' every group linked to the account, it serves that group's recipients on the same three
    ''' channels. Each recipient is used only when a matching "tipo" row exists for the event's
    ''' tipo. Every channel runs in its own Try, so a failure in one is logged through errors_log
    ''' with a section label and the remaining channels still run.
    ''' </summary>
    Private Sub send_sms_msj_whats_group_gps(ByVal array_send_sms_msj_whats_gps_m4)

        ' The array must hold at least 15 elements in the order listed below. These reads sit
        ' outside every Try, so a shorter array raises an exception to the caller before anything
        ' is queued.
        Dim cuenta = array_send_sms_msj_whats_gps_m4(0)
        Dim num_part = array_send_sms_msj_whats_gps_m4(1)
        Dim part = array_send_sms_msj_whats_gps_m4(2)
        Dim tag = array_send_sms_msj_whats_gps_m4(3)
        Dim lat = array_send_sms_msj_whats_gps_m4(4)
        Dim log = array_send_sms_msj_whats_gps_m4(5)
        Dim linea = array_send_sms_msj_whats_gps_m4(6)
        Dim dir = array_send_sms_msj_whats_gps_m4(7)
        Dim tipo = array_send_sms_msj_whats_gps_m4(8)
        Dim prioridad = array_send_sms_msj_whats_gps_m4(9)
        Dim eventos = array_send_sms_msj_whats_gps_m4(10)
        Dim descri = array_send_sms_msj_whats_gps_m4(11)
        Dim ident = array_send_sms_msj_whats_gps_m4(12)
        Dim equi = array_send_sms_msj_whats_gps_m4(13)
        Dim vel = array_send_sms_msj_whats_gps_m4(14)

        '-- array_string(x) =  cuenta | num_part | part | tag | lat | log | linea | dir | tipo | prioridad | eventos | descri | ident | equi | vel'

        'buscar direccion
        Dim rs, rs2, rs21, rs3, rs4, rs41, rs5 As ADODB.Recordset ' DECLARACION DE LA VARIABLE QUE VA A CONTENER EL RECORDSET
        Dim dir_url As String = ""
        Dim parte_2 As String = ""
        Dim mydate As DateTime
        Dim mytime As DateTime
        ' Date and time are read once, so every notice queued by this call carries the same stamp.
        ' The inserts later format them as dd/MM/yyyy and HH:mm:ss.
        mydate = Now.ToUniversalTime.ToLocalTime
        mytime = mydate

        ' The map link is built only when both coordinates are present. Otherwise dir_url stays ""
        ' and every notice is queued with an empty url.
        If lat <> "" And log <> "" Then
            parte_2 = borra_space(lat & "," & log)
            dir_url = "https://www.google.com/maps?q=" & Uri.EscapeDataString(parte_2).ToString
        End If

        '=========================== inicio enviar correo al tag


        Try
            rs2 = New ADODB.Recordset
            ' Each row of correos_tag_gprs_conf for this account and tag is one e-mail recipient,
            ' identified by its "id" and "mail" columns.
            rs2.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_texto(cuenta) & "' and tag = '" & sql_texto(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rs2.EOF
                rs21 = New ADODB.Recordset
                ' The recipient counts only if correos_tag_gprs_tipo links its id to this event's
                ' tipo. No match means no mail for that recipient.
                rs21.Open("select * from correos_tag_gprs_tipo where tag = '" & sql_texto(tag) & "' and id_mail = '" & sql_texto(rs2.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs21.EOF = False Then
                    ' One correos row is inserted per matching recipient. Note the column mapping:
                    ' part goes into nom_cuenta and ident into particion. The description joins
                    ' descri, vel and equi; for example "Door open", "80" and "Unit 3" give "Door
                    ' open - 80 - (Unit 3)".
                    dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_texto(cuenta) & "','" & sql_texto(part) & "','" & sql_texto(ident) & "','" & sql_texto(tipo) & "','" & sql_texto(prioridad) & "','" & sql_texto(eventos) & "','" & sql_texto(descri & " - " & vel & " - (" & equi & ")") & "','" & sql_texto(num_part) & "','" & sql_texto(dir_url.ToString) & "','" & sql_texto(rs2.Fields("mail").Value.ToString) & "','" & Format(mydate, "dd/MM/yyyy") & "','" & Format(mytime, "HH:mm:ss") & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                End If
                ' The per-recipient recordset is closed on every pass, before rs21 is opened again
                ' for the next recipient.
                rs21.Close()
                rs2.MoveNext()
            End While
            rs2.Close()
        Catch ex As Exception
            ' If an error stops the loop partway, rows already inserted stay queued and the
            ' remaining recipients are skipped. The "Correo" label in the log names the failing
            ' section.
            Err.Clear() 'limpiar errores
            errors_log(ex.Message, "Servidor - Module2.4 - SendSmsWhatsGroupGprs Correo" & cuenta & " - " & part & " num_part: " & num_part & " codigo: " & eventos & " particion:" & ident & " descrip: " & descri)
            If rs21 IsNot Nothing AndAlso rs21.State > 0 Then rs21.Close()
            If rs2 IsNot Nothing AndAlso rs2.State > 0 Then rs2.Close()
        End Try

        '================================== enviar sms

        Try

            rs3 = New ADODB.Recordset
            ' SMS recipients come from sms_msj_tag_gprs_conf. Each row supplies num_sms and puerto
            ' for the sms_msj call.
            rs3.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_texto(cuenta) & "' and tag = '" & sql_texto(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rs3.EOF
                rs4 = New ADODB.Recordset
                ' The tipo filter works as it does for e-mail, matching on id_sms instead of
                ' id_mail.
                rs4.Open("select * from sms_msj_tag_gprs_tipo where tag = '" & sql_texto(tag) & "' and id_sms = '" & sql_texto(rs3.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs4.EOF = False Then
                    ' SMS notices are handed to sms_msj rather than inserted here. Their
                    ' description uses a different shape: "Door open", "80" and "Unit 3" give
                    ' "Door open - (80 - (Unit 3)".
                    sms_msj(cuenta, part, ident, tipo, prioridad, eventos, (descri & " - (" & vel & " - (" & equi & ")"), num_part, rs3.Fields("num_sms").Value.ToString, rs3.Fields("puerto").Value.ToString, dir_url.ToString)
                End If
                rs4.Close()
                rs3.MoveNext()
            End While
            rs3.Close()
        Catch ex As Exception
            Err.Clear() 'limpiar errores
            errors_log(ex.Message, "Servidor - Module2.4 - SendSmsWhatsGroupGprs SMS" & cuenta & " - " & part & " num_part: " & num_part & " codigo: " & eventos & " particion:" & ident & " descrip: " & descri)
            If rs4 IsNot Nothing AndAlso rs4.State > 0 Then rs4.Close()
            If rs3 IsNot Nothing AndAlso rs3.State > 0 Then rs3.Close()
        End Try

        '====================================== enviar whatsapp
        Try

            rs41 = New ADODB.Recordset
            rs41.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_texto(cuenta) & "' and tag = '" & sql_texto(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rs41.EOF
                ' service is reset for every recipient row. Telegram is checked first and WhatsApp
                ' second, so when both flags read "True" the stored value is "Whatsapp". When
                ' neither does, an empty service is stored.
                Dim service As String = ""
                ' Each flag must be non-null and its text must equal exactly "True". Any other
                ' text leaves service unchanged.
                If IsDBNull(rs41.Fields("send_telegram").Value) = False Then
                    If rs41.Fields("send_telegram").Value.ToString <> "" Then
                        If rs41.Fields("send_telegram").Value.ToString = "True" Then
                            service = "Telegram"
                        End If
                    End If
                End If
                If IsDBNull(rs41.Fields("send_whatsapp").Value) = False Then
                    If rs41.Fields("send_whatsapp").Value.ToString <> "" Then
                        If rs41.Fields("send_whatsapp").Value.ToString = "True" Then
                            service = "Whatsapp"
                        End If
                    End If
                End If
                ' rs4 is reused from the SMS section, where it was already closed.
                rs4 = New ADODB.Recordset
                rs4.Open("select * from whats_msj_tag_gprs_tipo where tag = '" & sql_texto(tag) & "' and id_sms = '" & sql_texto(rs41.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs4.EOF = False Then
                    ' service is written without sql_texto because it can only be "", "Telegram"
                    ' or "Whatsapp". The recipient number goes into num_sms1.
                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_texto(cuenta) & "','" & sql_texto(part) & "','" & sql_texto(ident) & "','" & sql_texto(tipo) & "','" & sql_texto(prioridad) & "','" & sql_texto(eventos) & "','" & sql_texto(descri & " - (" & vel & " - (" & equi & ")") & "','" & sql_texto(num_part) & "','" & sql_texto(dir_url.ToString) & "','" & Format(mydate, "dd/MM/yyyy") & "','" & Format(mytime, "HH:mm:ss") & "','" & sql_texto(rs41.Fields("num_sms").Value.ToString) & "','" & service & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                    ' carga_db_app runs once per matching messaging recipient. With two matching
                    ' recipients it runs twice for the same event.
                    carga_db_app(eventos, descri, cuenta, part, num_part, ident, tipo)
                End If
                rs4.Close()
                rs41.MoveNext()
            End While
            rs41.Close()
        Catch ex As Exception
            Err.Clear() 'limpiar errores
            errors_log(ex.Message, "Servidor - Module2.4 - SendSmsWhatsGroupGprs Whats" & cuenta & " - " & part & " num_part: " & num_part & " codigo: " & eventos & " particion:" & ident & " descrip: " & descri)
            If rs4 IsNot Nothing AndAlso rs4.State > 0 Then rs4.Close()
            If rs41 IsNot Nothing AndAlso rs41.State > 0 Then rs41.Close()
        End Try

        '========================================================== FIN SMS_MSJ
        '=========================== inicio correo para los tag si se envio
        Try

            rs = New ADODB.Recordset
            ' The join yields one row per group that grupos1 links to this account. The group's
            ' "nombre" is the key for all group lookups below.
            rs.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & sql_texto(cuenta) & "' and grupos1.id_grupo =  grupos.id", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rs.EOF

                '========================================== CORREO
                Try
                    rs2 = New ADODB.Recordset
                    ' Group e-mail recipients are looked up by group name, not by account or tag.
                    rs2.Open("select * from correos_group_conf where grupo = '" & sql_texto(rs.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While Not rs2.EOF
                        rs21 = New ADODB.Recordset
                        ' As with tag recipients, a group recipient counts only if
                        ' correos_group_tipo links its id to this tipo under the same group name.
                        rs21.Open("select * from correos_group_tipo where grupo = '" & sql_texto(rs.Fields("nombre").Value.ToString) & "' and id_mail = '" & sql_texto(rs2.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs21.EOF = False Then


                            rs5 = New ADODB.Recordset
                            ' A matching group recipient still gets mail only if the tag has at
                            ' least one correos_tag_gprs_conf row for this account. Only the first
                            ' row's "nombre" is used.
                            rs5.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_texto(cuenta) & "' and tag = '" & sql_texto(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rs5.EOF = False Then
                                ' In group mail, the tag row's nombre replaces vel in the
                                ' description, e.g. "Door open - <nombre> - (Unit 3)". The address
                                ' comes from the group row.
                                dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_texto(cuenta) & "','" & sql_texto(part) & "','" & sql_texto(ident) & "','" & sql_texto(tipo) & "','" & sql_texto(prioridad) & "','" & sql_texto(eventos) & "','" & sql_texto(descri & " - " & rs5.Fields("nombre").Value.ToString & " - (" & equi & ")") & "','" & sql_texto(num_part) & "','" & sql_texto(dir_url.ToString) & "','" & sql_texto(rs2.Fields("mail").Value.ToString) & "','" & Format(mydate, "dd/MM/yyyy") & "','" & Format(mytime, "HH:mm:ss") & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                            End If
                            ' rs5 is opened and closed for every matching group recipient, so the
                            ' tag lookup repeats each time.
                            rs5.Close()
                        End If
                        rs21.Close()
                        rs2.MoveNext()
                    End While
                    rs2.Close()
                Catch ex As Exception
                    ' This Try is per group and per channel. A failed group e-mail leaves that
                    ' group's SMS and messaging steps, and all later groups, still running.
                    Err.Clear() 'limpiar errores
                    errors_log(ex.Message, "Servidor - Module2.4 - SendSmsWhatsGroupGprs CorreoGrupo" & cuenta & " - " & part & " num_part: " & num_part & " codigo: " & eventos & " particion:" & ident & " descrip: " & descri)
                    If rs5 IsNot Nothing AndAlso rs5.State > 0 Then rs5.Close()
                    If rs21 IsNot Nothing AndAlso rs21.State > 0 Then rs21.Close()
                    If rs2 IsNot Nothing AndAlso rs2.State > 0 Then rs2.Close()
                End Try

                '========================================== SMS
                Try

                    rs3 = New ADODB.Recordset
                    ' Group SMS recipients come from sms_msj_group_conf. Their num_sms and puerto
                    ' are passed on to sms_msj.
                    rs3.Open("select * from sms_msj_group_conf where grupo = '" & sql_texto(rs.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While Not rs3.EOF
                        rs4 = New ADODB.Recordset
                        rs4.Open("select * from sms_msj_group_tipo where grupo = '" & sql_texto(rs.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_texto(rs3.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs4.EOF = False Then


                            rs5 = New ADODB.Recordset
                            ' Group SMS also requires the tag to have an SMS configuration row for
                            ' this account. Its nombre goes into the description in place of vel.
                            rs5.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_texto(cuenta) & "' and tag = '" & sql_texto(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rs5.EOF = False Then
                                ' The number and port come from the group row, while the
                                ' description text comes from the tag row.
                                sms_msj(cuenta, part, ident, tipo, prioridad, eventos, (descri & " - (" & rs5.Fields("nombre").Value.ToString & " - (" & equi & ")"), num_part, rs3.Fields("num_sms").Value.ToString, rs3.Fields("puerto").Value.ToString, dir_url.ToString)
                            End If
                            rs5.Close()
                        End If
                        rs4.Close()
                        rs3.MoveNext()
                    End While
                    rs3.Close()
                Catch ex As Exception
                    Err.Clear() 'limpiar errores
                    errors_log(ex.Message, "Servidor - Module2.4 - SendSmsWhatsGroupGprs SmsGrupo" & cuenta & " - " & part & " num_part: " & num_part & " codigo: " & eventos & " particion:" & ident & " descrip: " & descri)
                    If rs5 IsNot Nothing AndAlso rs5.State > 0 Then rs5.Close()
                    If rs4 IsNot Nothing AndAlso rs4.State > 0 Then rs4.Close()
                    If rs3 IsNot Nothing AndAlso rs3.State > 0 Then rs3.Close()
                End Try

                '===================================== WHATSAPP
                Try

                    rs41 = New ADODB.Recordset
                    rs41.Open("select * from whats_msj_group_conf where grupo = '" & sql_texto(rs.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While Not rs41.EOF
                        ' Service selection follows the same rule as for tag recipients: when both
                        ' flags read "True", "Whatsapp" wins.
                        Dim service As String = ""
                        If IsDBNull(rs41.Fields("send_telegram").Value) = False Then
                            If rs41.Fields("send_telegram").Value.ToString <> "" Then
                                If rs41.Fields("send_telegram").Value.ToString = "True" Then
                                    service = "Telegram"
                                End If
                            End If
                        End If
                        If IsDBNull(rs41.Fields("send_whatsapp").Value) = False Then
                            If rs41.Fields("send_whatsapp").Value.ToString <> "" Then
                                If rs41.Fields("send_whatsapp").Value.ToString = "True" Then
                                    service = "Whatsapp"
                                End If
                            End If
                        End If
                        rs4 = New ADODB.Recordset
                        ' The group tipo table is matched on group name, the recipient id (stored
                        ' as id_sms) and tipo.
                        rs4.Open("select * from whats_msj_group_tipo where grupo = '" & sql_texto(rs.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_texto(rs41.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs4.EOF = False Then


                            rs5 = New ADODB.Recordset
                            ' Group messaging is gated on the tag having at least one
                            ' whats_msj_tag_gprs_conf row for this account.
                            rs5.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_texto(cuenta) & "' and tag = '" & sql_texto(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rs5.EOF = False Then
                                ' num_sms1 comes from the group recipient. The nombre in the
                                ' description comes from the first tag messaging row.
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_texto(cuenta) & "','" & sql_texto(part) & "','" & sql_texto(ident) & "','" & sql_texto(tipo) & "','" & sql_texto(prioridad) & "','" & sql_texto(eventos) & "','" & sql_texto(descri & " - (" & rs5.Fields("nombre").Value.ToString & " - (" & equi & ")") & "','" & sql_texto(num_part) & "','" & sql_texto(dir_url.ToString) & "','" & Format(mydate, "dd/MM/yyyy") & "','" & Format(mytime, "HH:mm:ss") & "','" & sql_texto(rs41.Fields("num_sms").Value.ToString) & "','" & service & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                                ' As in the tag section, carga_db_app runs once per group
                                ' recipient that is actually queued.
                                carga_db_app(eventos, descri, cuenta, part, num_part, ident, tipo)
                            End If
                            rs5.Close()
                        End If
                        rs4.Close()
                        rs41.MoveNext()
                    End While
                    rs41.Close()
                Catch ex As Exception
                    Err.Clear() 'limpiar errores
                    errors_log(ex.Message, "Servidor - Module2.4 - SendSmsWhatsGroupGprs WhatsGrupo" & cuenta & " - " & part & " num_part: " & num_part & " codigo: " & eventos & " particion:" & ident & " descrip: " & descri)
                    If rs5 IsNot Nothing AndAlso rs5.State > 0 Then rs5.Close()
                    If rs4 IsNot Nothing AndAlso rs4.State > 0 Then rs4.Close()
                    If rs41 IsNot Nothing AndAlso rs41.State > 0 Then rs41.Close()
                End Try

                ' The move to the next group happens after all three inner Try blocks, so an error
                ' inside one of them does not stop the loop.
                rs.MoveNext()
            End While
            rs.Close()
        Catch ex As Exception
            ' This outer handler catches only failures outside the inner blocks, such as the group
            ' query itself or moving to the next group. Those end the group stage for every
            ' remaining group.
            Err.Clear() 'limpiar errores
            errors_log(ex.Message, "Servidor - Module2.4 - SendSmsWhatsGroupGprs Grupos" & cuenta & " - " & part & " num_part: " & num_part & " codigo: " & eventos & " particion:" & ident & " descrip: " & descri)
            If rs IsNot Nothing AndAlso rs.State > 0 Then rs.Close()
        End Try

    End Sub

    'comillas duplicadas para los valores dentro de las consultas
    Private Function sql_texto(ByVal valor As Object) As String
        ' Nothing and DBNull both become "", so a missing field produces an empty quoted value
        ' instead of an exception.
        If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
        ' Each single quote is doubled so it stays inside the quoted SQL literal; for example,
        ' O'Neil becomes O''Neil. CStr throws for values it cannot convert.
        Return CStr(valor).Replace("'", "''")
    End Function


End Module
