' Fans one GPS alarm event out to every recipient set up to receive it. Each recipient gets the
' event by email (a row in correos), by SMS (through sms_msj), or by WhatsApp/Telegram (a row in
' whats_msj plus a call to carga_db_app). Recipients come first from the tables keyed by the
' event's account and tag. They then come from the groups that list the account as a member. Every
' lookup runs on the shared dbs connection through string-built SQL, with values quoted by
' texto_sql.
Imports System.ServiceProcess
Imports ADODB
Imports System.Security.Cryptography
Imports System.Net.Mail
Partial Module Module2_3
    ''' <summary>
    ''' The argument is a positional array: 0 account, 1 num_part, 2 account name, 3 tag, 4–5
    ''' latitude/longitude, 6–7 unused here, 8 event type, 9 priority, 10 code, 11 description, 12
    ''' partition code, 13 extra code, 14 partition description.
    ''' </summary>
    Private Sub send_sms_msj_whats_group_gps(ByVal array_send_sms_msj_whats_gps_m3 As Object)
        ' Indexes 0 to 14 are read without a length check. A shorter array throws here, before any
        ' Try, so the exception reaches the caller.
        Dim cuenta_m As Object = array_send_sms_msj_whats_gps_m3(0)
        Dim num_part_m As Object = array_send_sms_msj_whats_gps_m3(1)
        Dim codigo_m As Object = array_send_sms_msj_whats_gps_m3(2)
        Dim particion_m As Object = array_send_sms_msj_whats_gps_m3(3)
        Dim lati_m As Object = array_send_sms_msj_whats_gps_m3(4)
        Dim long_m As Object = array_send_sms_msj_whats_gps_m3(5)
        Dim cod_recep_m As Object = array_send_sms_msj_whats_gps_m3(6)
        Dim cuenta2_m As Object = array_send_sms_msj_whats_gps_m3(7)
        Dim tipo_m As Object = array_send_sms_msj_whats_gps_m3(8)
        Dim prioridad_m As Object = array_send_sms_msj_whats_gps_m3(9)
        Dim codigoN_m As Object = array_send_sms_msj_whats_gps_m3(10)
        Dim descripcion_m As Object = array_send_sms_msj_whats_gps_m3(11)
        Dim codigoS_m As Object = array_send_sms_msj_whats_gps_m3(12)
        Dim codigoSX_m As Object = array_send_sms_msj_whats_gps_m3(13)
        Dim descripcionS_m As Object = array_send_sms_msj_whats_gps_m3(14)
        ' These recordset variables are reused across the separate Try blocks. Each catch only
        ' closes the ones that are still open, so a variable left from an earlier block does no
        ' harm.
        Dim cod_msj As Recordset
        Dim regis_msj As Recordset
        Dim regis_cuentas As Recordset
        Dim regis_tipo As Recordset

        Dim url_gps As String = ""
        Dim coordenadas As String = ""
        Dim regis_cuentas2 As Recordset
        Dim regis_cuentas3 As Recordset
        Dim regis_tipo2 As Recordset

        Dim cTime As DateTime
        Dim cTime2 As DateTime
        ' Converting to UTC and back yields the local time. The date and hour columns both come
        ' from this one instant, so a row never pairs a date with an hour from another moment.
        cTime = Now.ToUniversalTime.ToLocalTime
        cTime2 = cTime

        ' A link is built only when both coordinates are present. Otherwise url_gps stays empty,
        ' and that empty value is still written to every url column below.
        If lati_m <> "" And long_m <> "" Then
            coordenadas = borra_space(lati_m & "," & long_m)
            ' If borra_space yields -34.6,-58.4, EscapeDataString turns the comma into %2C, giving
            ' ?q=-34.6%2C-58.4.
            url_gps = "https://www.google.com/maps?q=" + Uri.EscapeDataString(coordenadas).ToString
        End If

        ' Each delivery channel has its own Try. A database error in the email pass is logged and
        ' the SMS, messaging and group passes still run.
        Try
            'busca el correo del los clientes all que corresponde hacerselo llegar
            cod_msj = New Recordset
            ' Recipients for the account and tag come from correos_tag_gprs_conf. Each row's id is
            ' then matched against the type table, so a recipient only gets event types it has
            ' been set up for.
            cod_msj.Open("select * from correos_tag_gprs_conf where cuenta = '" + texto_sql(cuenta_m) + "' and tag = '" + texto_sql(particion_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While cod_msj.EOF = False
                regis_tipo = New Recordset
                regis_tipo.Open("select * from correos_tag_gprs_tipo where tag = '" + texto_sql(particion_m) + "' and id_mail = '" + texto_sql(cod_msj.Fields("id").Value.ToString) + "' and tipo = '" + texto_sql(tipo_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ' A single type row is enough; the type recordset is only tested for EOF, and its
                ' fields are never read.
                If regis_tipo.EOF = False Then
                    ' The description joins three parts. For example, Alarma, Zona 1 and E130 give
                    ' Alarma - Zona 1 - (E130). The "/" in the date pattern is replaced by the
                    ' culture's date separator.
                    dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & texto_sql(cuenta_m) & "','" & texto_sql(codigo_m) & "','" & texto_sql(codigoS_m) & "','" & texto_sql(tipo_m) & "','" & texto_sql(prioridad_m) & "','" & texto_sql(codigoN_m) & "','" & texto_sql(descripcion_m & " - " & descripcionS_m & " - (" & codigoSX_m & ")") & "','" & texto_sql(num_part_m) & "','" & texto_sql(url_gps.ToString) & "','" & texto_sql(cod_msj.Fields("mail").Value.ToString) & "','" & Format(cTime, "dd/MM/yyyy") & "','" & Format(cTime2, "HH:mm:ss") & "')", , CommandTypeEnum.adCmdText)
                End If
                regis_tipo.Close()
                cod_msj.MoveNext()
            Loop
            cod_msj.Close()
        Catch ex5 As Exception
            ' Errors are logged with enough event data to identify the event, then swallowed. The
            ' Sub never reports failure to its caller.
            Err.Clear()
            errors_log(ex5.Message, "Servidor - Module2.3 - SendSmsWhatsGroupGprs Correo" & cuenta_m & " - " & codigo_m & " num_part: " & num_part_m & " codigo: " & codigoN_m & " particion:" & codigoS_m & " descrip: " & descripcion_m)
            ' A State of zero means closed. Closing an ADO recordset that is already closed raises
            ' an error, so only open ones are closed.
            If regis_tipo IsNot Nothing AndAlso regis_tipo.State > 0 Then regis_tipo.Close()
            If cod_msj IsNot Nothing AndAlso cod_msj.State > 0 Then cod_msj.Close()
        End Try

        ' SMS recipients are not queued here. Each matching row's number and port are passed
        ' straight to sms_msj, together with the event fields and link.
        Try
            'busca el celular de los clientes al que corresponde hacerselo llegar
            regis_cuentas2 = New Recordset
            regis_cuentas2.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" + texto_sql(cuenta_m) + "' and tag = '" + texto_sql(particion_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While regis_cuentas2.EOF = False
                regis_tipo2 = New Recordset
                regis_tipo2.Open("select * from sms_msj_tag_gprs_tipo where tag = '" + texto_sql(particion_m) + "' and id_sms = '" + texto_sql(regis_cuentas2.Fields("id").Value.ToString) + "' and tipo = '" + texto_sql(tipo_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If regis_tipo2.EOF = False Then
                    sms_msj(cuenta_m, codigo_m, codigoS_m, tipo_m, prioridad_m, codigoN_m,
                                   descripcion_m & " - (" & descripcionS_m & " - (" & codigoSX_m & ")", num_part_m, regis_cuentas2.Fields("num_sms").Value.ToString, regis_cuentas2.Fields("puerto").Value.ToString,
                                   url_gps.ToString)

                End If
                regis_tipo2.Close()
                regis_cuentas2.MoveNext()
            Loop
            regis_cuentas2.Close()
        Catch ex5 As Exception
            Err.Clear()
            errors_log(ex5.Message, "Servidor - Module2.3 - SendSmsWhatsGroupGprs SMS" & cuenta_m & " - " & codigo_m & " num_part: " & num_part_m & " codigo: " & codigoN_m & " particion:" & codigoS_m & " descrip: " & descripcion_m)
            If regis_tipo2 IsNot Nothing AndAlso regis_tipo2.State > 0 Then regis_tipo2.Close()
            If regis_cuentas2 IsNot Nothing AndAlso regis_cuentas2.State > 0 Then regis_cuentas2.Close()
        End Try

        ' The messaging pass queues one whats_msj row per matching recipient. The service column
        ' records which service that row is meant for.
        Try
            regis_cuentas3 = New Recordset
            regis_cuentas3.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" + texto_sql(cuenta_m) + "' and tag = '" + texto_sql(particion_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While regis_cuentas3.EOF = False
                ' Both flags are tested in turn, so a row with both set to True ends up as
                ' Whatsapp. A row with neither stores an empty service.
                Dim get_service_m As String = ""
                If IsDBNull(regis_cuentas3.Fields("send_telegram").Value) = False Then
                    If regis_cuentas3.Fields("send_telegram").Value.ToString <> "" Then
                        If regis_cuentas3.Fields("send_telegram").Value.ToString = "True" Then
                            get_service_m = "Telegram"
                        End If
                    End If
                End If

                If IsDBNull(regis_cuentas3.Fields("send_whatsapp").Value) = False Then
                    If regis_cuentas3.Fields("send_whatsapp").Value.ToString <> "" Then
                        If regis_cuentas3.Fields("send_whatsapp").Value.ToString = "True" Then
                            get_service_m = "Whatsapp"
                        End If
                    End If
                End If


                regis_tipo = New Recordset
                regis_tipo.Open("select * from whats_msj_tag_gprs_tipo where tag = '" + texto_sql(particion_m) + "' and id_sms = '" + texto_sql(regis_cuentas3.Fields("id").Value.ToString) + "' and tipo = '" + texto_sql(tipo_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If regis_tipo.EOF = False Then
                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & texto_sql(cuenta_m) & "','" & texto_sql(codigo_m) & "','" & texto_sql(codigoS_m) & "','" & texto_sql(tipo_m) & "','" & texto_sql(prioridad_m) & "','" & texto_sql(codigoN_m) & "','" & texto_sql(descripcion_m & " - (" & descripcionS_m & " - (" & codigoSX_m & ")") & "','" & texto_sql(num_part_m) & "','" & texto_sql(url_gps.ToString) & "','" & Format(cTime, "dd/MM/yyyy") & "','" & Format(cTime2, "HH:mm:ss") & "','" & texto_sql(regis_cuentas3.Fields("num_sms").Value.ToString) & "','" & get_service_m & "')", , CommandTypeEnum.adCmdText)
                    ' carga_db_app is called once for every inserted whats_msj row. Several
                    ' matching recipients therefore mean several calls for the same event.
                    carga_db_app(codigoN_m, descripcion_m, cuenta_m, codigo_m, num_part_m, codigoS_m, tipo_m)
                End If
                regis_tipo.Close()
                regis_cuentas3.MoveNext()
            Loop
            regis_cuentas3.Close()
        Catch ex5 As Exception
            Err.Clear()
            errors_log(ex5.Message, "Servidor - Module2.3 - SendSmsWhatsGroupGprs Whats" & cuenta_m & " - " & codigo_m & " num_part: " & num_part_m & " codigo: " & codigoN_m & " particion:" & codigoS_m & " descrip: " & descripcion_m)
            If regis_tipo IsNot Nothing AndAlso regis_tipo.State > 0 Then regis_tipo.Close()
            If regis_cuentas3 IsNot Nothing AndAlso regis_cuentas3.State > 0 Then regis_cuentas3.Close()
        End Try

        ' Group delivery repeats the three channels for each group that contains the account. It
        ' uses the group tables to pick recipients and type filters.
        Try
            'usuarios y zonas asociadas
            regis_msj = New Recordset
            ' The join keeps only groups whose grupos1 membership names this account as
            ' cuenta_mst. The group's nombre field then keys every group table below.
            regis_msj.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" + texto_sql(cuenta_m) + "' and grupos1.id_grupo =  grupos.id", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While regis_msj.EOF = False

                ' Each channel inside a group has its own Try. A failure for one group's email
                ' still lets its SMS and messaging passes run, and the loop then moves to the next
                ' group.
                Try
                    'busca el correo del los clientes all que corresponde hacerselo llegar
                    regis_cuentas = New Recordset
                    regis_cuentas.Open("select * from correos_group_conf where grupo = '" + texto_sql(regis_msj.Fields("nombre").Value.ToString) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Do While regis_cuentas.EOF = False
                        regis_tipo2 = New Recordset
                        ' The type filter is looked up by group name and the email row's id, not
                        ' by tag.
                        regis_tipo2.Open("select * from correos_group_tipo where grupo = '" + texto_sql(regis_msj.Fields("nombre").Value.ToString) + "' and id_mail = '" + texto_sql(regis_cuentas.Fields("id").Value.ToString) + "' and tipo = '" + texto_sql(tipo_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If regis_tipo2.EOF = False Then
                            regis_tipo = New Recordset
                            ' A group recipient is only sent the event when the account also has
                            ' at least one email row for this tag in correos_tag_gprs_conf. That
                            ' row's nombre replaces descripcionS_m in the description.
                            regis_tipo.Open("select * from correos_tag_gprs_conf where cuenta = '" + texto_sql(cuenta_m) + "' and tag = '" + texto_sql(particion_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If regis_tipo.EOF = False Then
                                ' Only the first row of the account-tag recordset is read. If
                                ' several rows exist, the first one's nombre is used.
                                dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & texto_sql(cuenta_m) & "','" & texto_sql(codigo_m) & "','" & texto_sql(codigoS_m) & "','" & texto_sql(tipo_m) & "','" & texto_sql(prioridad_m) & "','" & texto_sql(codigoN_m) & "','" & texto_sql(descripcion_m & " - " & regis_tipo.Fields("nombre").Value.ToString & " - (" & codigoSX_m & ")") & "','" & texto_sql(num_part_m) & "','" & texto_sql(url_gps.ToString) & "','" & texto_sql(regis_cuentas.Fields("mail").Value.ToString) & "','" & Format(cTime, "dd/MM/yyyy") & "','" & Format(cTime2, "HH:mm:ss") & "')", , CommandTypeEnum.adCmdText)
                            End If
                            regis_tipo.Close()
                        End If
                        regis_tipo2.Close()
                        regis_cuentas.MoveNext()
                    Loop
                    regis_cuentas.Close()
                Catch ex5 As Exception
                    Err.Clear()
                    errors_log(ex5.Message, "Servidor - Module2.3 - SendSmsWhatsGroupGprs CorreoGrupo" & cuenta_m & " - " & codigo_m & " num_part: " & num_part_m & " codigo: " & codigoN_m & " particion:" & codigoS_m & " descrip: " & descripcion_m)
                    If regis_tipo IsNot Nothing AndAlso regis_tipo.State > 0 Then regis_tipo.Close()
                    If regis_tipo2 IsNot Nothing AndAlso regis_tipo2.State > 0 Then regis_tipo2.Close()
                    If regis_cuentas IsNot Nothing AndAlso regis_cuentas.State > 0 Then regis_cuentas.Close()
                End Try

                Try
                    'busca el celular de los clientes al que corresponde hacerselo llegar
                    regis_cuentas2 = New Recordset
                    ' SMS group recipients follow the same pattern. Group name and type must
                    ' match, and the account must have an SMS row for this tag.
                    regis_cuentas2.Open("select * from sms_msj_group_conf where grupo = '" + texto_sql(regis_msj.Fields("nombre").Value.ToString) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Do While regis_cuentas2.EOF = False
                        regis_tipo2 = New Recordset
                        regis_tipo2.Open("select * from sms_msj_group_tipo where grupo = '" + texto_sql(regis_msj.Fields("nombre").Value.ToString) + "' and id_sms = '" + texto_sql(regis_cuentas2.Fields("id").Value.ToString) + "' and tipo = '" + texto_sql(tipo_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If regis_tipo2.EOF = False Then
                            regis_tipo = New Recordset
                            regis_tipo.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" + texto_sql(cuenta_m) + "' and tag = '" + texto_sql(particion_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If regis_tipo.EOF = False Then
                                ' The number and port come from the group's SMS row, while the
                                ' nombre in the text comes from the account-tag SMS row.
                                sms_msj(cuenta_m, codigo_m, codigoS_m, tipo_m, prioridad_m, codigoN_m,
                                            descripcion_m & " - (" & regis_tipo.Fields("nombre").Value.ToString & " - (" & codigoSX_m & ")", num_part_m, regis_cuentas2.Fields("num_sms").Value.ToString, regis_cuentas2.Fields("puerto").Value.ToString,
                                            url_gps.ToString)

                            End If
                            regis_tipo.Close()
                        End If
                        regis_tipo2.Close()
                        regis_cuentas2.MoveNext()
                    Loop
                    regis_cuentas2.Close()
                Catch ex5 As Exception
                    Err.Clear()
                    errors_log(ex5.Message, "Servidor - Module2.3 - SendSmsWhatsGroupGprs SmsGrupo" & cuenta_m & " - " & codigo_m & " num_part: " & num_part_m & " codigo: " & codigoN_m & " particion:" & codigoS_m & " descrip: " & descripcion_m)
                    If regis_tipo IsNot Nothing AndAlso regis_tipo.State > 0 Then regis_tipo.Close()
                    If regis_tipo2 IsNot Nothing AndAlso regis_tipo2.State > 0 Then regis_tipo2.Close()
                    If regis_cuentas2 IsNot Nothing AndAlso regis_cuentas2.State > 0 Then regis_cuentas2.Close()
                End Try

                Try

                    regis_cuentas3 = New Recordset
                    regis_cuentas3.Open("select * from whats_msj_group_conf where grupo = '" + texto_sql(regis_msj.Fields("nombre").Value.ToString) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Do While regis_cuentas3.EOF = False

                        Dim get_service_m As String = ""
                        ' Service selection works as in the per-account pass: Whatsapp takes
                        ' precedence when both flags read True.
                        If IsDBNull(regis_cuentas3.Fields("send_telegram").Value) = False Then
                            If regis_cuentas3.Fields("send_telegram").Value.ToString <> "" Then
                                If regis_cuentas3.Fields("send_telegram").Value.ToString = "True" Then
                                    get_service_m = "Telegram"
                                End If
                            End If
                        End If

                        If IsDBNull(regis_cuentas3.Fields("send_whatsapp").Value) = False Then
                            If regis_cuentas3.Fields("send_whatsapp").Value.ToString <> "" Then
                                If regis_cuentas3.Fields("send_whatsapp").Value.ToString = "True" Then
                                    get_service_m = "Whatsapp"
                                End If
                            End If
                        End If

                        regis_tipo2 = New Recordset
                        regis_tipo2.Open("select * from whats_msj_group_tipo where grupo = '" + texto_sql(regis_msj.Fields("nombre").Value.ToString) + "' and id_sms = '" + texto_sql(regis_cuentas3.Fields("id").Value.ToString) + "' and tipo = '" + texto_sql(tipo_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If regis_tipo2.EOF = False Then
                            regis_tipo = New Recordset
                            ' The gate uses whats_msj_tag_gprs_conf. A group member is reached by
                            ' messaging only if the account has a messaging row for this tag.
                            regis_tipo.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" + texto_sql(cuenta_m) + "' and tag = '" + texto_sql(particion_m) + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If regis_tipo.EOF = False Then
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & texto_sql(cuenta_m) & "','" & texto_sql(codigo_m) & "','" & texto_sql(codigoS_m) & "','" & texto_sql(tipo_m) & "','" & texto_sql(prioridad_m) & "','" & texto_sql(codigoN_m) & "','" & texto_sql(descripcion_m & " - (" & regis_tipo.Fields("nombre").Value.ToString & " - (" & codigoSX_m & ")") & "','" & texto_sql(num_part_m) & "','" & texto_sql(url_gps.ToString) & "','" & Format(cTime, "dd/MM/yyyy") & "','" & Format(cTime2, "HH:mm:ss") & "','" & texto_sql(regis_cuentas3.Fields("num_sms").Value.ToString) & "','" & get_service_m & "')", , CommandTypeEnum.adCmdText)

                                ' As in the per-account pass, each queued group message triggers
                                ' its own carga_db_app call.
                                carga_db_app(codigoN_m, descripcion_m, cuenta_m, codigo_m, num_part_m, codigoS_m, tipo_m)

                            End If
                            regis_tipo.Close()
                        End If
                        regis_tipo2.Close()
                        regis_cuentas3.MoveNext()
                    Loop
                    regis_cuentas3.Close()
                Catch ex5 As Exception
                    Err.Clear()
                    errors_log(ex5.Message, "Servidor - Module2.3 - SendSmsWhatsGroupGprs WhatsGrupo" & cuenta_m & " - " & codigo_m & " num_part: " & num_part_m & " codigo: " & codigoN_m & " particion:" & codigoS_m & " descrip: " & descripcion_m)
                    If regis_tipo IsNot Nothing AndAlso regis_tipo.State > 0 Then regis_tipo.Close()
                    If regis_tipo2 IsNot Nothing AndAlso regis_tipo2.State > 0 Then regis_tipo2.Close()
                    If regis_cuentas3 IsNot Nothing AndAlso regis_cuentas3.State > 0 Then regis_cuentas3.Close()
                End Try

                ' The group loop advances even after an inner channel failed, because each inner
                ' catch swallows its error.
                regis_msj.MoveNext()
            Loop
            regis_msj.Close()
        Catch ex5 As Exception
            Err.Clear()
            errors_log(ex5.Message, "Servidor - Module2.3 - SendSmsWhatsGroupGprs Grupos" & cuenta_m & " - " & codigo_m & " num_part: " & num_part_m & " codigo: " & codigoN_m & " particion:" & codigoS_m & " descrip: " & descripcion_m)
            If regis_msj IsNot Nothing AndAlso regis_msj.State > 0 Then regis_msj.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Prepares a value to sit between single quotes in SQL text. Concatenating with "" turns
    ''' Nothing into an empty string, and each quote is doubled, so O'Brien becomes O''Brien.
    ''' </summary>
    Private Function texto_sql(ByVal valor As Object) As String
        Return CStr(valor & "").Replace("'", "''")
    End Function


End Module
