Partial Module Module2_1


    ''' <summary>
    ''' Queues every notification for one GPS event, taken from a 15-slot positional array that must
    ''' have every index from 0 to 14 filled. Per-account settings for e-mail, SMS and
    ''' WhatsApp/Telegram come first, then the same three channels for every group linked to the
    ''' account. Each channel runs in its own Try, so a failure in one is logged and the remaining
    ''' channels still run.
    ''' </summary>
    Private Sub send_sms_msj_whats_group_gps(ByVal array_send_sms_msj_whats_gps_m1)

        ' Slot 3 is matched against the tag column of the *_tag_gprs_conf tables, and slot 8
        ' against the tipo column of the *_tipo tables. Slot 2 is stored as nom_cuenta and slot 0
        ' as cuenta, so the slot order is part of the contract with the caller.
        Dim user_array_m1 = array_send_sms_msj_whats_gps_m1(0)
        Dim num_part_array_m1 = array_send_sms_msj_whats_gps_m1(1)
        Dim tag_array_m1 = array_send_sms_msj_whats_gps_m1(2)
        Dim tipo_array_m1 = array_send_sms_msj_whats_gps_m1(3)
        Dim lat1_array_m1 = array_send_sms_msj_whats_gps_m1(4)
        Dim lon1_array_m1 = array_send_sms_msj_whats_gps_m1(5)
        Dim lat2_array_m1 = array_send_sms_msj_whats_gps_m1(6)
        Dim lon2_array_m1 = array_send_sms_msj_whats_gps_m1(7)
        Dim tag2_array_m1 = array_send_sms_msj_whats_gps_m1(8)
        Dim model_array_m1 = array_send_sms_msj_whats_gps_m1(9)
        Dim code_zona_array_m1 = array_send_sms_msj_whats_gps_m1(10)
        Dim zona_array_m1 = array_send_sms_msj_whats_gps_m1(11)
        Dim part_array_m1 = array_send_sms_msj_whats_gps_m1(12)
        Dim code_array_m1 = array_send_sms_msj_whats_gps_m1(13)
        Dim cadena_array_m1 = array_send_sms_msj_whats_gps_m1(14)

        ' These recordsets are reused by the account pass and the group pass, and each one is
        ' reopened with New before every use.
        Dim rs1, rs4, rs6, rs7 As ADODB.Recordset

        Dim url_gps_m1 As String = ""
        Dim pos_gps_m1 As String = ""

        Dim rs3, rs5 As ADODB.Recordset
        ' The date and time are read here once, so every row this call queues carries the same
        ' fecha and hora, whichever channel or group produced it.
        Dim fecha_hora_ultima_salida, fecha_hora_fin_servicio, hora_fin_servicio As Date
            fecha_hora_ultima_salida = Now
            fecha_hora_ultima_salida = fecha_hora_ultima_salida.ToUniversalTime

            ' Only the day is used: the inserts format this local time as dd/MM/yyyy.
            fecha_hora_fin_servicio = fecha_hora_ultima_salida.ToLocalTime

            ' Only the time of day is used: it is read back later only through
            ' Format(..., "HH:mm:ss").
            hora_fin_servicio = fecha_hora_ultima_salida.ToLocalTime

            ' The map link is built only when both coordinates are non-empty. Otherwise url stays
            ' "", and rows are still queued with an empty url.
            If (lat1_array_m1 <> "") And (lon1_array_m1 <> "") Then
                pos_gps_m1 = borra_space(lat1_array_m1 & "," & lon1_array_m1)
                ' EscapeDataString percent-encodes the comma, so "-34.6,-58.4" becomes
                ' q=-34.6%2C-58.4 in the link.
                url_gps_m1 = "https://www.google.com/maps?q=" & System.Uri.EscapeDataString(pos_gps_m1).ToString

            End If


            Try
                rs3 = New ADODB.Recordset
                ' Each row is one e-mail destination configured for this account and tag. Its id
                ' ties it to the event-type filter rows in correos_tag_gprs_tipo.
                rs3.Open(comando_sql_m1("select * from correos_tag_gprs_conf where cuenta = ? and tag = ?", user_array_m1, tipo_array_m1), , ADODB.CursorTypeEnum.adOpenDynamic)
                Do Until rs3.EOF

                    rs1 = New ADODB.Recordset
                ' A destination receives the event only when a filter row exists for its id and
                ' the event type in slot 8. With no such row, nothing is queued for that address.
                rs1.Open(comando_sql_m1("select * from correos_tag_gprs_tipo where tag = ? and id_mail = ? and tipo = ?", tipo_array_m1, rs3.Fields("id").Value.ToString, tag2_array_m1), , ADODB.CursorTypeEnum.adOpenDynamic)
                    If rs1.EOF = False Then

                        ' The description is zona, cadena and code joined with dashes. For
                        ' example, zona "Z1", cadena "Door" and code "E130" give "Z1 - Door -
                        ' (E130)". One correos row is inserted per matching address.
                        comando_sql_m1("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES (?,?,?,?,?,?,?,?,?,?,?,?)", user_array_m1, tag_array_m1, part_array_m1, tag2_array_m1, model_array_m1, code_zona_array_m1, zona_array_m1 & " - " & cadena_array_m1 & " - (" & code_array_m1 & ")", num_part_array_m1, url_gps_m1.ToString, rs3.Fields("mail").Value.ToString, Format(fecha_hora_fin_servicio, "dd/MM/yyyy"), Format(hora_fin_servicio, "HH:mm:ss")).Execute()

                    End If
                    rs1.Close()
                    rs3.MoveNext()
                Loop
                rs3.Close()
            Catch ex As Exception
                ' Err.Clear resets the legacy Err object, so an error from this block does not
                ' linger into the next channel's checks.
                Err.Clear()

                errors_log(ex.Message, "Servidor - Module2.1 - SendSmsWhatsGroupGprs Correo" & user_array_m1 & " - " & tag_array_m1 & " num_part: " & num_part_array_m1 & " codigo: " & code_zona_array_m1 & " particion:" & part_array_m1 & " descrip: " & zona_array_m1)
                If rs1 IsNot Nothing AndAlso rs1.State > 0 Then rs1.Close()
                If rs3 IsNot Nothing AndAlso rs3.State > 0 Then rs3.Close()
            End Try


            Try
                rs5 = New ADODB.Recordset
            ' SMS destinations follow the same conf and tipo pattern, joined on id_sms, but they
            ' are handed straight to sms_msj instead of being inserted here.
            rs5.Open(comando_sql_m1("select * from sms_msj_tag_gprs_conf where cuenta = ? and tag = ?", user_array_m1, tipo_array_m1), , ADODB.CursorTypeEnum.adOpenDynamic)
                Do Until rs5.EOF


                rs6 = New ADODB.Recordset
                rs6.Open(comando_sql_m1("select * from sms_msj_tag_gprs_tipo where tag = ? and id_sms = ? and tipo = ?", tipo_array_m1, rs5.Fields("id").Value.ToString, tag2_array_m1), , ADODB.CursorTypeEnum.adOpenDynamic)
                If rs6.EOF = False Then
                    ' Each matching row passes its own num_sms and puerto, so a single event can
                    ' go out through different ports to different numbers.
                    sms_msj(user_array_m1, tag_array_m1, part_array_m1, tag2_array_m1, model_array_m1, code_zona_array_m1, zona_array_m1 & " - (" & cadena_array_m1 & " - (" & code_array_m1 & ")", num_part_array_m1, rs5.Fields("num_sms").Value.ToString, rs5.Fields("puerto").Value.ToString, url_gps_m1.ToString)
                End If

                rs6.Close()

                    rs5.MoveNext()
                Loop
                    rs5.Close()
            Catch ex As Exception
                Err.Clear()

                errors_log(ex.Message, "Servidor - Module2.1 - SendSmsWhatsGroupGprs SMS" & user_array_m1 & " - " & tag_array_m1 & " num_part: " & num_part_array_m1 & " codigo: " & code_zona_array_m1 & " particion:" & part_array_m1 & " descrip: " & zona_array_m1)
                If rs6 IsNot Nothing AndAlso rs6.State > 0 Then rs6.Close()
                If rs5 IsNot Nothing AndAlso rs5.State > 0 Then rs5.Close()
            End Try

            Try
                rs4 = New ADODB.Recordset
            rs4.Open(comando_sql_m1("select * from whats_msj_tag_gprs_conf where cuenta = ? and tag = ?", user_array_m1, tipo_array_m1), , ADODB.CursorTypeEnum.adOpenDynamic)
                Do Until rs4.EOF

                Dim send_service_m1 = ""


                ' When the flag is not DBNull, a flag counts as set only if its text is exactly
                ' "True".
                If IsDBNull(rs4.Fields("send_telegram").Value) = False Then
                    If rs4.Fields("send_telegram").Value.ToString <> "" AndAlso rs4.Fields("send_telegram").Value.ToString = "True" Then
                        send_service_m1 = "Telegram"
                    End If
                End If

                ' WhatsApp is tested after Telegram, so a row with both flags set is queued as
                ' "Whatsapp". A row with neither flag is stored with an empty service.
                If IsDBNull(rs4.Fields("send_whatsapp").Value) = False Then
                    If rs4.Fields("send_whatsapp").Value.ToString <> "" AndAlso rs4.Fields("send_whatsapp").Value.ToString = "True" Then
                        send_service_m1 = "Whatsapp"
                    End If
                End If

                rs7 = New ADODB.Recordset
                ' The WhatsApp filter table links to the conf row through its id_sms column, the
                ' same column name the SMS tables use.
                rs7.Open(comando_sql_m1("select * from whats_msj_tag_gprs_tipo where tag = ? and id_sms = ? and tipo = ?", tipo_array_m1, rs4.Fields("id").Value.ToString, tag2_array_m1), , ADODB.CursorTypeEnum.adOpenDynamic)
                    If rs7.EOF = False Then

                        comando_sql_m1("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)", user_array_m1, tag_array_m1, part_array_m1, tag2_array_m1, model_array_m1, code_zona_array_m1, zona_array_m1 & " - (" & cadena_array_m1 & " - (" & code_array_m1 & ")", num_part_array_m1, url_gps_m1.ToString, Format(fecha_hora_fin_servicio, "dd/MM/yyyy"), Format(hora_fin_servicio, "HH:mm:ss"), rs4.Fields("num_sms").Value.ToString, send_service_m1).Execute()

                        ' carga_db_app runs once for every queued WhatsApp/Telegram row, so an
                        ' event with several matching destinations calls it several times with
                        ' identical arguments.
                        carga_db_app(code_zona_array_m1, zona_array_m1, user_array_m1, tag_array_m1, num_part_array_m1, part_array_m1, tag2_array_m1)

                    End If

                rs7.Close()

                    rs4.MoveNext()
                Loop
                rs4.Close()
            Catch ex As Exception
                Err.Clear()

                errors_log(ex.Message, "Servidor - Module2.1 - SendSmsWhatsGroupGprs Whats" & user_array_m1 & " - " & tag_array_m1 & " num_part: " & num_part_array_m1 & " codigo: " & code_zona_array_m1 & " particion:" & part_array_m1 & " descrip: " & zona_array_m1)
                If rs7 IsNot Nothing AndAlso rs7.State > 0 Then rs7.Close()
                If rs4 IsNot Nothing AndAlso rs4.State > 0 Then rs4.Close()
            End Try

            Dim rs_group As New ADODB.Recordset
            Try
                ' The account's groups come from grupos1.cuenta_mst joined to grupos. Each group's
                ' settings are then looked up by its nombre text, not by its id.
                rs_group.Open(comando_sql_m1("select * from grupos, grupos1 where grupos1.cuenta_mst = ? and grupos1.id_grupo =  grupos.id", user_array_m1), , ADODB.CursorTypeEnum.adOpenDynamic)
                Do Until rs_group.EOF

                    'Correos
                    Dim rs_correo_tag_gprs_conf As ADODB.Recordset = Nothing
                    Try
                        rs3 = New ADODB.Recordset
                    ' Each per-group channel has its own Try, so a failing group channel is logged
                    ' and the loop moves on to the next channel and the next group. The outer Try
                    ' only catches failures of the group query and its navigation.
                    rs3.Open(comando_sql_m1("select * from correos_group_conf where grupo = ?", rs_group.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic)
                        Do Until rs3.EOF

                        rs1 = New ADODB.Recordset
                        ' The event-type filter is keyed on the group name, the group's
                        ' destination id and the event type from slot 8.
                        rs1.Open(comando_sql_m1("select * from correos_group_tipo where grupo = ? and id_mail = ? and tipo = ?", rs_group.Fields("nombre").Value.ToString, rs3.Fields("id").Value.ToString, tag2_array_m1), , ADODB.CursorTypeEnum.adOpenDynamic)
                        If rs1.EOF = False Then

                            'busca la cuenta del gprs
                            rs_correo_tag_gprs_conf = New ADODB.Recordset
                            ' A group address is queued only if the account itself has an e-mail
                            ' conf row for this tag. Only the first such row is read, and its
                            ' nombre replaces cadena in the description.
                            rs_correo_tag_gprs_conf.Open(comando_sql_m1("select * from correos_tag_gprs_conf where cuenta = ? and tag = ?", user_array_m1, tipo_array_m1), , ADODB.CursorTypeEnum.adOpenDynamic)
                            If rs_correo_tag_gprs_conf.EOF = False Then
                                ' The row is identical to the per-account insert except for the
                                ' description and the mail address, which comes from the group's
                                ' rs3 row.
                                comando_sql_m1("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES (?,?,?,?,?,?,?,?,?,?,?,?)", user_array_m1, tag_array_m1, part_array_m1, tag2_array_m1, model_array_m1, code_zona_array_m1, zona_array_m1 & " - " & rs_correo_tag_gprs_conf.Fields("nombre").Value.ToString & " - (" & code_array_m1 & ")", num_part_array_m1, url_gps_m1.ToString, rs3.Fields("mail").Value.ToString, Format(fecha_hora_fin_servicio, "dd/MM/yyyy"), Format(hora_fin_servicio, "HH:mm:ss")).Execute()

                            End If
                            rs_correo_tag_gprs_conf.Close()

                        End If

                        rs1.Close()
                        rs3.MoveNext()
                        Loop
                    rs3.Close()
                Catch ex As Exception
                        Err.Clear()

                        errors_log(ex.Message, "Servidor - Module2.1 - SendSmsWhatsGroupGprs CorreoGrupo" & user_array_m1 & " - " & tag_array_m1 & " num_part: " & num_part_array_m1 & " codigo: " & code_zona_array_m1 & " particion:" & part_array_m1 & " descrip: " & zona_array_m1)
                    If rs_correo_tag_gprs_conf IsNot Nothing AndAlso rs_correo_tag_gprs_conf.State > 0 Then rs_correo_tag_gprs_conf.Close()
                    If rs1 IsNot Nothing AndAlso rs1.State > 0 Then rs1.Close()
                    If rs3 IsNot Nothing AndAlso rs3.State > 0 Then rs3.Close()
                    End Try

                    'SMS
                    Dim rs_sms_tag_gprs_conf As ADODB.Recordset = Nothing
                    Try
                        rs5 = New ADODB.Recordset
                    rs5.Open(comando_sql_m1("select * from sms_msj_group_conf where grupo = ?", rs_group.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic)
                        Do Until rs5.EOF


                        rs6 = New ADODB.Recordset
                        ' The SMS filter mirrors the e-mail one: group name, id_sms and event type
                        ' must all match before anything is sent.
                        rs6.Open(comando_sql_m1("select * from sms_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", rs_group.Fields("nombre").Value.ToString, rs5.Fields("id").Value.ToString, tag2_array_m1), , ADODB.CursorTypeEnum.adOpenDynamic)
                        If rs6.EOF = False Then

                            'busca la cuenta del gprs
                            rs_sms_tag_gprs_conf = New ADODB.Recordset
                            ' As with e-mail, group SMS is sent only when the account has its own
                            ' sms_msj_tag_gprs_conf row for this tag. That row's nombre is used in
                            ' the text.
                            rs_sms_tag_gprs_conf.Open(comando_sql_m1("select * from sms_msj_tag_gprs_conf where cuenta = ? and tag = ?", user_array_m1, tipo_array_m1), , ADODB.CursorTypeEnum.adOpenDynamic)
                            If rs_sms_tag_gprs_conf.EOF = False Then
                                ' The number and port come from the group's rs5 row, not from the
                                ' account row looked up just above.
                                sms_msj(user_array_m1, tag_array_m1, part_array_m1, tag2_array_m1, model_array_m1, code_zona_array_m1, zona_array_m1 & " - (" & rs_sms_tag_gprs_conf.Fields("nombre").Value.ToString & " - (" & code_array_m1 & ")", num_part_array_m1, rs5.Fields("num_sms").Value.ToString, rs5.Fields("puerto").Value.ToString, url_gps_m1.ToString)
                            End If
                            rs_sms_tag_gprs_conf.Close()

                        End If

                        rs6.Close()

                        rs5.MoveNext()
                        Loop
                rs5.Close()
                    Catch ex As Exception
                        Err.Clear()

                        errors_log(ex.Message, "Servidor - Module2.1 - SendSmsWhatsGroupGprs SmsGrupo" & user_array_m1 & " - " & tag_array_m1 & " num_part: " & num_part_array_m1 & " codigo: " & code_zona_array_m1 & " particion:" & part_array_m1 & " descrip: " & zona_array_m1)
                        If rs_sms_tag_gprs_conf IsNot Nothing AndAlso rs_sms_tag_gprs_conf.State > 0 Then rs_sms_tag_gprs_conf.Close()
                        If rs6 IsNot Nothing AndAlso rs6.State > 0 Then rs6.Close()
                        If rs5 IsNot Nothing AndAlso rs5.State > 0 Then rs5.Close()
                    End Try

                    Dim rs_whats_tag_gprs_conf As ADODB.Recordset = Nothing
                    Try
                        rs4 = New ADODB.Recordset
                    rs4.Open(comando_sql_m1("select * from whats_msj_group_conf where grupo = ?", rs_group.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic)
                        Do Until rs4.EOF

                        Dim send_service_m1 = ""


                        ' Each group row decides its own service with the same precedence as the
                        ' account pass: Whatsapp overrides Telegram, and neither set leaves the
                        ' service empty.
                        If IsDBNull(rs4.Fields("send_telegram").Value) = False Then
                            If rs4.Fields("send_telegram").Value.ToString <> "" AndAlso rs4.Fields("send_telegram").Value.ToString = "True" Then
                                send_service_m1 = "Telegram"
                            End If
                        End If

                        If IsDBNull(rs4.Fields("send_whatsapp").Value) = False Then
                            If rs4.Fields("send_whatsapp").Value.ToString <> "" AndAlso rs4.Fields("send_whatsapp").Value.ToString = "True" Then
                                send_service_m1 = "Whatsapp"
                            End If
                        End If

                        rs7 = New ADODB.Recordset
                        rs7.Open(comando_sql_m1("select * from whats_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", rs_group.Fields("nombre").Value.ToString, rs4.Fields("id").Value.ToString, tag2_array_m1), , ADODB.CursorTypeEnum.adOpenDynamic)
                        If rs7.EOF = False Then

                            'busca la cuenta del gprs
                            rs_whats_tag_gprs_conf = New ADODB.Recordset
                            ' Group WhatsApp/Telegram messages need the account's
                            ' whats_msj_tag_gprs_conf row for this tag. Without it, the group's
                            ' destinations are skipped silently.
                            rs_whats_tag_gprs_conf.Open(comando_sql_m1("select * from whats_msj_tag_gprs_conf where cuenta = ? and tag = ?", user_array_m1, tipo_array_m1), , ADODB.CursorTypeEnum.adOpenDynamic)

                            If rs_whats_tag_gprs_conf.EOF = False Then

                                comando_sql_m1("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)", user_array_m1, tag_array_m1, part_array_m1, tag2_array_m1, model_array_m1, code_zona_array_m1, zona_array_m1 & " - (" & rs_whats_tag_gprs_conf.Fields("nombre").Value.ToString & " - (" & code_array_m1 & ")", num_part_array_m1, url_gps_m1.ToString, Format(fecha_hora_fin_servicio, "dd/MM/yyyy"), Format(hora_fin_servicio, "HH:mm:ss"), rs4.Fields("num_sms").Value.ToString, send_service_m1).Execute()

                                ' The call repeats for every group destination that passes the
                                ' filters, in addition to any calls made in the per-account pass.
                                carga_db_app(code_zona_array_m1, zona_array_m1, user_array_m1, tag_array_m1, num_part_array_m1, part_array_m1, tag2_array_m1)
                            End If



                            rs_whats_tag_gprs_conf.Close()

                        End If

                        rs7.Close()

                        rs4.MoveNext()
                    Loop
                    rs4.Close()
                Catch ex As Exception
                        Err.Clear()

                        errors_log(ex.Message, "Servidor - Module2.1 - SendSmsWhatsGroupGprs WhatsGrupo" & user_array_m1 & " - " & tag_array_m1 & " num_part: " & num_part_array_m1 & " codigo: " & code_zona_array_m1 & " particion:" & part_array_m1 & " descrip: " & zona_array_m1)
                    If rs_whats_tag_gprs_conf IsNot Nothing AndAlso rs_whats_tag_gprs_conf.State > 0 Then rs_whats_tag_gprs_conf.Close()
                    If rs7 IsNot Nothing AndAlso rs7.State > 0 Then rs7.Close()
                    If rs4 IsNot Nothing AndAlso rs4.State > 0 Then rs4.Close()
                    End Try

                rs_group.MoveNext()
            Loop
            rs_group.Close()
            Catch ex As Exception
                Err.Clear()

                errors_log(ex.Message, "Servidor - Module2.1 - SendSmsWhatsGroupGprs Grupos" & user_array_m1 & " - " & tag_array_m1 & " num_part: " & num_part_array_m1 & " codigo: " & code_zona_array_m1 & " particion:" & part_array_m1 & " descrip: " & zona_array_m1)
                If rs_group IsNot Nothing AndAlso rs_group.State > 0 Then rs_group.Close()
            End Try

    End Sub

    ''' <summary>
    ''' Builds a parameterized command on the shared connection dbs. It is used two ways: passed as
    ''' the source to Recordset.Open for selects, or run directly with Execute for inserts.
    ''' </summary>
    Private Function comando_sql_m1(ByVal sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        ' Values bind positionally, so their order must match the order of the ? markers in sql. A
        ' surplus or missing value misaligns every later parameter.
        For Each valor As Object In valores
            ' Appending "" turns a Nothing argument into empty text, so every value is sent as a
            ' string, including numbers and dates.
            Dim texto As String = CStr(valor & "")
            ' Each parameter is declared as wide varchar sized to its own text, with a minimum of
            ' 1. For example, "E130" gets size 4, and an empty string still gets size 1.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), texto))
        Next
        Return cmd
    End Function

End Module
