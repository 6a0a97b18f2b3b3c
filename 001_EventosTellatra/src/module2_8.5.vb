Partial Module Module2_8
    ''' <summary>
    ''' Queues notifications for one GPS event in six passes that always run in this order: e-mail,
    ''' SMS and WhatsApp/Telegram recipients set up for the account's tag, then the same three
    ''' channels for every group the account belongs to. Each pass has its own Try, so a failure in
    ''' one channel is logged and the next pass still runs. All queries and inserts go through the
    ''' shared dbs connection.
    ''' </summary>
    Private Sub send_sms_msj_whats_group_gps(ByVal array_send_sms_msj_whats_gps_m8 As Object)
        Dim _id_particion, _num_part, codigo, tipo, prioridad, descrip, nom_part, tag, particion As Object
        ' The argument is read positionally from index 0 to 14, so it must hold at least 15
        ' elements. These reads sit outside every Try, so a shorter array raises an exception to
        ' the caller before anything is queued.
        _id_particion = array_send_sms_msj_whats_gps_m8(0)
        _num_part = array_send_sms_msj_whats_gps_m8(1)
        nom_part = array_send_sms_msj_whats_gps_m8(2)
        tag = array_send_sms_msj_whats_gps_m8(3)
        Dim latitud As Object = array_send_sms_msj_whats_gps_m8(4)
        Dim longitud As Object = array_send_sms_msj_whats_gps_m8(5)
        Dim dato_6 As Object = array_send_sms_msj_whats_gps_m8(6)
        Dim dato_7 As Object = array_send_sms_msj_whats_gps_m8(7)

        tipo = array_send_sms_msj_whats_gps_m8(8)
        prioridad = array_send_sms_msj_whats_gps_m8(9)

        codigo = array_send_sms_msj_whats_gps_m8(10)
        descrip = array_send_sms_msj_whats_gps_m8(11)
        particion = array_send_sms_msj_whats_gps_m8(12)
        Dim nom_device As Object = array_send_sms_msj_whats_gps_m8(13)
        Dim nom_user As Object = array_send_sms_msj_whats_gps_m8(14)

        Dim recordset, recordsets4_, recordsets5_, recordsets6_ As ADODB.Recordset

        Dim url, latitud_longitud As String
        url = ""
        latitud_longitud = ""

        Dim recordset1, recordset2_, recordset3_, recordset4 As ADODB.Recordset
        Dim fecha, hora As Date
        ' fecha and hora are formatted as dd/MM/yyyy and HH:mm:ss when each row is inserted. Both
        ' are taken once, so every row queued for this event carries the same date and time.
        fecha = Now.ToUniversalTime.ToLocalTime
        hora = fecha

        ' A location link is built only when both coordinates are non-empty; otherwise url stays
        ' "" and every queued row gets an empty url. For example, latitude "-34.6" and longitude
        ' "-58.4" join to "-34.6,-58.4", which Uri.EscapeDataString turns into "-34.6%2C-58.4"
        ' before it is appended to the maps query.
        If latitud <> "" And longitud <> "" Then
            latitud_longitud = borra_space(latitud & "," & longitud)
            url = "https://www.google.com/maps?q=" & Uri.EscapeDataString(latitud_longitud).ToString
        End If

        ' Tag e-mail pass: each recipient row for this account and tag is queued only if
        ' correos_tag_gprs_tipo links that row's id to the event's tipo.
        Try
            recordsets5_ = New ADODB.Recordset
            recordsets5_.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_texto_m8(_id_particion) & "' and tag = '" & sql_texto_m8(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not recordsets5_.EOF
                recordsets4_ = New ADODB.Recordset
                ' Matching on tag, recipient id and tipo together means a recipient gets only the
                ' event types ticked for it; a recipient with no type rows receives nothing.
                recordsets4_.Open("select * from correos_tag_gprs_tipo where tag = '" & sql_texto_m8(tag) & "' and id_mail = '" & sql_texto_m8(recordsets5_.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto_m8(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not recordsets4_.EOF Then
                    ' The description is stored as "descrip - nom_user - (nom_device)". Text
                    ' values go through sql_texto_m8 so embedded apostrophes cannot break the
                    ' literal.
                    dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES (" &
                        "'" & sql_texto_m8(_id_particion) & "','" &
                                    sql_texto_m8(nom_part) & "','" &
                                    sql_texto_m8(particion) & "','" &
                                    sql_texto_m8(tipo) & "','" &
                                    sql_texto_m8(prioridad) & "','" &
                                    sql_texto_m8(codigo) & "','" &
                                    sql_texto_m8(descrip) & " - " &
                                    sql_texto_m8(nom_user) & " - (" &
                                    sql_texto_m8(nom_device) & ")','" &
                                    sql_texto_m8(_num_part) & "','" &
                                    url.ToString & "','" &
                                    sql_texto_m8(recordsets5_.Fields("mail").Value.ToString) & "','" &
                                    Format(fecha, "dd/MM/yyyy") & "','" &
                                    Format(hora, "HH:mm:ss") & "')", , ADODB.CommandTypeEnum.adCmdText)
                End If
                ' The inner recordset is closed on every iteration before the outer one advances,
                ' because it is recreated for the next recipient.
                recordsets4_.Close()
                recordsets5_.MoveNext()
            Loop
            recordsets5_.Close()
        Catch ex As Exception
            ' An error ends only the remaining recipients of this pass. The log context starts
            ' with "Correo" so the failed pass can be told apart from the other five.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.8 - SendSmsWhatsGroupGprs Correo" & _id_particion & " - " & nom_part & " num_part: " & _num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            If recordsets4_ IsNot Nothing AndAlso recordsets4_.State > 0 Then recordsets4_.Close()
            If recordsets5_ IsNot Nothing AndAlso recordsets5_.State > 0 Then recordsets5_.Close()
        End Try

        ' Tag SMS pass: same recipient and type matching as the e-mail pass, but instead of
        ' inserting directly it hands the recipient's num_sms and puerto to sms_msj. The raw,
        ' unescaped values are passed.
        Try
            recordset2_ = New ADODB.Recordset
            recordset2_.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_texto_m8(_id_particion) & "' and tag = '" & sql_texto_m8(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not recordset2_.EOF
                recordset1 = New ADODB.Recordset
                recordset1.Open("select * from sms_msj_tag_gprs_tipo where tag = '" & sql_texto_m8(tag) & "' and id_sms = '" & sql_texto_m8(recordset2_.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto_m8(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not recordset1.EOF Then
                    ' The description passed here has the shape "descrip - (nom_user -
                    ' (nom_device)", which differs from the e-mail text.
                    sms_msj(_id_particion, nom_part, particion, tipo, prioridad, codigo, descrip & " - (" & nom_user & " - (" & nom_device & ")", _num_part, recordset2_.Fields("num_sms").Value.ToString, recordset2_.Fields("puerto").Value.ToString, url.ToString)
                End If
                recordset1.Close()
                recordset2_.MoveNext()
            Loop
            recordset2_.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.8 - SendSmsWhatsGroupGprs SMS" & _id_particion & " - " & nom_part & " num_part: " & _num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            If recordset1 IsNot Nothing AndAlso recordset1.State > 0 Then recordset1.Close()
            If recordset2_ IsNot Nothing AndAlso recordset2_.State > 0 Then recordset2_.Close()
        End Try

        Try
            recordset3_ = New ADODB.Recordset
            recordset3_.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_texto_m8(_id_particion) & "' and tag = '" & sql_texto_m8(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not recordset3_.EOF
                ' service is reset for each recipient row. send_telegram is checked first and
                ' send_whatsapp second, so a row with both set to True ends up as "Whatsapp". A
                ' row with neither set is still queued, with an empty service.
                Dim service As String = ""

                ' The DBNull check comes before ToString. A Boolean column's ToString yields
                ' "True", which is what the comparison expects; an empty value leaves service
                ' unchanged.
                If Not IsDBNull(recordset3_.Fields("send_telegram").Value) Then
                    If recordset3_.Fields("send_telegram").Value.ToString = "" Then
                    ElseIf recordset3_.Fields("send_telegram").Value.ToString = "True" Then
                        service = "Telegram"
                    End If
                End If

                If Not IsDBNull(recordset3_.Fields("send_whatsapp").Value) Then
                    If recordset3_.Fields("send_whatsapp").Value.ToString = "" Then
                    ElseIf recordset3_.Fields("send_whatsapp").Value.ToString = "True" Then
                        service = "Whatsapp"
                    End If
                End If

                recordsets6_ = New ADODB.Recordset
                ' Type matching for this channel uses the id_sms column of
                ' whats_msj_tag_gprs_tipo, keyed by the recipient row's id.
                recordsets6_.Open("select * from whats_msj_tag_gprs_tipo where tag = '" & sql_texto_m8(tag) & "' and id_sms = '" & sql_texto_m8(recordset3_.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto_m8(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not recordsets6_.EOF Then
                    ' The recipient's number goes into num_sms1, and the service chosen above is
                    ' stored alongside it.
                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES (" &
                                        "'" & sql_texto_m8(_id_particion) & "','" &
                                        sql_texto_m8(nom_part) & "','" &
                                        sql_texto_m8(particion) & "','" &
                                        sql_texto_m8(tipo) & "','" &
                                        sql_texto_m8(prioridad) & "','" &
                                        sql_texto_m8(codigo) & "','" &
                                        sql_texto_m8(descrip) & " - (" & sql_texto_m8(nom_user) & " - (" & sql_texto_m8(nom_device) & ")','" &
                                        sql_texto_m8(_num_part) & "','" &
                                        url.ToString & "','" &
                                        Format(fecha, "dd/MM/yyyy") & "','" &
                                        Format(hora, "HH:mm:ss") & "','" &
                                        sql_texto_m8(recordset3_.Fields("num_sms").Value.ToString) & "','" &
                                        service & "')", , ADODB.CommandTypeEnum.adCmdText)
                    ' carga_db_app runs once per queued WhatsApp/Telegram row with the same event
                    ' arguments, so two matching recipients cause two calls.
                    carga_db_app(codigo, descrip, _id_particion, nom_part, _num_part, particion, tipo)
                End If
                recordsets6_.Close()
                recordset3_.MoveNext()
            Loop
            recordset3_.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.8 - SendSmsWhatsGroupGprs Whats" & _id_particion & " - " & nom_part & " num_part: " & _num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            If recordsets6_ IsNot Nothing AndAlso recordsets6_.State > 0 Then recordsets6_.Close()
            If recordset3_ IsNot Nothing AndAlso recordset3_.State > 0 Then recordset3_.Close()
        End Try

        ' Group passes: grupos1 links the account (cuenta_mst) to group ids, and the comma join
        ' with grupos supplies each group's nombre, which the group configuration tables are keyed
        ' by. A failure in the group query itself ends all group passes.
        Try
            recordset = New ADODB.Recordset
            recordset.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & sql_texto_m8(_id_particion) & "' and grupos1.id_grupo =  grupos.id", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not recordset.EOF
                ' Each channel inside a group has its own Try, so one failing channel does not
                ' skip the other channels or the later groups.
                Try
                    recordsets5_ = New ADODB.Recordset
                    recordsets5_.Open("select * from correos_group_conf where grupo = '" & sql_texto_m8(recordset.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While Not recordsets5_.EOF
                        recordsets4_ = New ADODB.Recordset
                        ' A group recipient is considered only if correos_group_tipo links it to
                        ' this event's tipo for the same group.
                        recordsets4_.Open("select * from correos_group_tipo where grupo = '" & sql_texto_m8(recordset.Fields("nombre").Value.ToString) & "' and id_mail = '" & sql_texto_m8(recordsets5_.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto_m8(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not recordsets4_.EOF Then
                            recordset4 = New ADODB.Recordset
                            ' A group mail is queued only if the account and tag also have at
                            ' least one row in correos_tag_gprs_conf. The first such row's nombre
                            ' replaces nom_user in the description, while the address still comes
                            ' from the group recipient.
                            recordset4.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_texto_m8(_id_particion) & "' and tag = '" & sql_texto_m8(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not recordset4.EOF Then
                                ' The description here has the shape "descrip - nombre -
                                ' (nom_device)", with nombre taken from the tag configuration row
                                ' read just above.
                                dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES (" &
                                    "'" & sql_texto_m8(_id_particion) & "','" &
                                                sql_texto_m8(nom_part) & "','" &
                                                sql_texto_m8(particion) & "','" &
                                                sql_texto_m8(tipo) & "','" &
                                                sql_texto_m8(prioridad) & "','" &
                                                sql_texto_m8(codigo) & "','" &
                                                sql_texto_m8(descrip) & " - " &
                                                sql_texto_m8(recordset4.Fields("nombre").Value.ToString) & " - (" &
                                                sql_texto_m8(nom_device) & ")','" &
                                                sql_texto_m8(_num_part) & "','" &
                                                url.ToString & "','" &
                                                sql_texto_m8(recordsets5_.Fields("mail").Value.ToString) & "','" &
                                                Format(fecha, "dd/MM/yyyy") & "','" &
                                                Format(hora, "HH:mm:ss") & "')", , ADODB.CommandTypeEnum.adCmdText)
                            End If
                            ' recordset4 is opened and closed once for each matching group
                            ' recipient, so the tag configuration is read again for every one of
                            ' them.
                            recordset4.Close()
                        End If
                        recordsets4_.Close()
                        recordsets5_.MoveNext()
                    Loop
                    recordsets5_.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.8 - SendSmsWhatsGroupGprs CorreoGrupo" & _id_particion & " - " & nom_part & " num_part: " & _num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If recordset4 IsNot Nothing AndAlso recordset4.State > 0 Then recordset4.Close()
                    If recordsets4_ IsNot Nothing AndAlso recordsets4_.State > 0 Then recordsets4_.Close()
                    If recordsets5_ IsNot Nothing AndAlso recordsets5_.State > 0 Then recordsets5_.Close()
                End Try

                Try
                    recordset2_ = New ADODB.Recordset
                    ' Group SMS pass: recipients come from sms_msj_group_conf for the group's
                    ' nombre, with type matching in sms_msj_group_tipo.
                    recordset2_.Open("select * from sms_msj_group_conf where grupo = '" & sql_texto_m8(recordset.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While Not recordset2_.EOF
                        recordset1 = New ADODB.Recordset
                        recordset1.Open("select * from sms_msj_group_tipo where grupo = '" & sql_texto_m8(recordset.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_texto_m8(recordset2_.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto_m8(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not recordset1.EOF Then
                            recordset4 = New ADODB.Recordset
                            ' Same gate as the group e-mail pass, here against
                            ' sms_msj_tag_gprs_conf. Without a tag SMS row for this account, no
                            ' group SMS is sent, and its nombre fills the description.
                            recordset4.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_texto_m8(_id_particion) & "' and tag = '" & sql_texto_m8(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not recordset4.EOF Then
                                sms_msj(_id_particion, nom_part, particion, tipo, prioridad, codigo, descrip & " - (" &
                                                recordset4.Fields("nombre").Value.ToString & " - (" &
                                                nom_device & ")", _num_part, recordset2_.Fields("num_sms").Value.ToString, recordset2_.Fields("puerto").Value.ToString, url.ToString)
                            End If
                            recordset4.Close()
                        End If
                        recordset1.Close()
                        recordset2_.MoveNext()
                    Loop
                    recordset2_.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.8 - SendSmsWhatsGroupGprs SmsGrupo" & _id_particion & " - " & nom_part & " num_part: " & _num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If recordset4 IsNot Nothing AndAlso recordset4.State > 0 Then recordset4.Close()
                    If recordset1 IsNot Nothing AndAlso recordset1.State > 0 Then recordset1.Close()
                    If recordset2_ IsNot Nothing AndAlso recordset2_.State > 0 Then recordset2_.Close()
                End Try

                Try
                    recordset3_ = New ADODB.Recordset
                    ' Group WhatsApp/Telegram pass: recipients come from whats_msj_group_conf, and
                    ' the service is chosen per row with the same rule as the tag pass.
                    recordset3_.Open("select * from whats_msj_group_conf where grupo = '" & sql_texto_m8(recordset.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While Not recordset3_.EOF
                        Dim service As String = ""

                        If Not IsDBNull(recordset3_.Fields("send_telegram").Value) Then
                            If recordset3_.Fields("send_telegram").Value.ToString = "" Then
                            ElseIf recordset3_.Fields("send_telegram").Value.ToString = "True" Then
                                service = "Telegram"
                            End If
                        End If

                        If Not IsDBNull(recordset3_.Fields("send_whatsapp").Value) Then
                            If recordset3_.Fields("send_whatsapp").Value.ToString = "" Then
                            ElseIf recordset3_.Fields("send_whatsapp").Value.ToString = "True" Then
                                service = "Whatsapp"
                            End If
                        End If

                        recordsets6_ = New ADODB.Recordset
                        recordsets6_.Open("select * from whats_msj_group_tipo where grupo = '" & sql_texto_m8(recordset.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_texto_m8(recordset3_.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto_m8(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not recordsets6_.EOF Then
                            recordset4 = New ADODB.Recordset
                            ' Gated by whats_msj_tag_gprs_conf for the account and tag. The first
                            ' row's nombre is written into the description.
                            recordset4.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_texto_m8(_id_particion) & "' and tag = '" & sql_texto_m8(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not recordset4.EOF Then
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES (" &
                                        "'" & sql_texto_m8(_id_particion) & "','" &
                                        sql_texto_m8(nom_part) & "','" &
                                        sql_texto_m8(particion) & "','" &
                                        sql_texto_m8(tipo) & "','" &
                                        sql_texto_m8(prioridad) & "','" &
                                        sql_texto_m8(codigo) & "','" &
                                        sql_texto_m8(descrip) & " - (" &
                                        sql_texto_m8(recordset4.Fields("nombre").Value.ToString) & " - (" &
                                        sql_texto_m8(nom_device) & ")','" &
                                        sql_texto_m8(_num_part) & "','" &
                                        url.ToString & "','" &
                                        Format(fecha, "dd/MM/yyyy") & "','" &
                                        Format(hora, "HH:mm:ss") & "','" &
                                        sql_texto_m8(recordset3_.Fields("num_sms").Value.ToString) & "','" &
                                        service & "')", , ADODB.CommandTypeEnum.adCmdText)
                                ' As in the tag pass, carga_db_app runs once for each group row
                                ' actually queued.
                                carga_db_app(codigo, descrip, _id_particion, nom_part, _num_part, particion, tipo)
                            End If
                            recordset4.Close()
                        End If
                        recordsets6_.Close()
                        recordset3_.MoveNext()
                    Loop
                    recordset3_.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.8 - SendSmsWhatsGroupGprs WhatsGrupo" & _id_particion & " - " & nom_part & " num_part: " & _num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If recordset4 IsNot Nothing AndAlso recordset4.State > 0 Then recordset4.Close()
                    If recordsets6_ IsNot Nothing AndAlso recordsets6_.State > 0 Then recordsets6_.Close()
                    If recordset3_ IsNot Nothing AndAlso recordset3_.State > 0 Then recordset3_.Close()
                End Try
                ' The group advances only after all three channel passes for it have finished,
                ' whether or not they failed.
                recordset.MoveNext()
            Loop
            recordset.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.8 - SendSmsWhatsGroupGprs Grupos" & _id_particion & " - " & nom_part & " num_part: " & _num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            If recordset IsNot Nothing AndAlso recordset.State > 0 Then recordset.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a single-quoted SQL literal body by doubling apostrophes, so O'Brien becomes
    ''' O''Brien. Concatenating with "" turns Nothing into an empty string and any other value into
    ''' its text.
    ''' </summary>
    Private Function sql_texto_m8(ByVal valor As Object) As String
        Return Replace(valor & "", "'", "''")
    End Function

End Module
