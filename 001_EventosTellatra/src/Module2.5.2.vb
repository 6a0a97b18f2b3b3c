' Turns one GPS event into queued email, SMS and WhatsApp/Telegram notifications for an account.
' The event arrives as a positional array, and a Google Maps link is built from its coordinates.
' Four stages run in order: direct email, SMS and messaging recipients configured for the account
' and tag, then the same three channels for each group the account belongs to. A recipient is
' served only when a matching type row exists; email and messaging rows are inserted into queue
' tables and SMS goes through sms_msj. Each stage and each group channel has its own Try, so a
' failure is logged by errors_log and the next stage still runs.
Partial Module Module2

    ''' <summary>
    ''' Builds a text command on the shared connection dbs with positional "?" placeholders. The
    ''' values are bound in argument order, so valores must follow the order of the "?" marks in
    ''' sql. For example, sql_comando("... cuenta = ? and tag = ?", 15, "A") binds "15" and then
    ''' "A". Nothing and DBNull become an empty string, so every parameter goes in as text.
    ''' </summary>
    Private Function sql_comando(ByVal sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As Object In valores
            Dim texto As String = ""
            ' CStr converts numbers and dates with the current culture, so a value such as 3.5
            ' reaches the database as the text that culture produces.
            If valor IsNot Nothing AndAlso Not IsDBNull(valor) Then texto = CStr(valor)
            ' The size is at least 1, so an empty string still gets a valid variable-length
            ' parameter size. The parameter name is empty because binding is by position only.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), texto))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' The caller's array must hold at least 15 entries in this exact index order. Indexes 12 to 14
    ''' supply the partition text, the zone name and the zone number.
    ''' </summary>
    Private Sub send_sms_msj_whats_group_gps(ByVal array_send_sms_msj_whats_gps_m0 As Object)

        Dim id_cliente As Object = array_send_sms_msj_whats_gps_m0(0)
        Dim num_part As Object = array_send_sms_msj_whats_gps_m0(1)
        Dim part As Object = array_send_sms_msj_whats_gps_m0(2)
        Dim tag As Object = array_send_sms_msj_whats_gps_m0(3)
        Dim gps_lat As Object = array_send_sms_msj_whats_gps_m0(4)
        Dim gps_long As Object = array_send_sms_msj_whats_gps_m0(5)
        Dim gps_spd As Object = array_send_sms_msj_whats_gps_m0(6)
        Dim gps_angle As Object = array_send_sms_msj_whats_gps_m0(7)
        Dim tipo As Object = array_send_sms_msj_whats_gps_m0(8)
        Dim prioridad As Object = array_send_sms_msj_whats_gps_m0(9)
        Dim codigo As Object = array_send_sms_msj_whats_gps_m0(10)
        Dim descrip As Object = array_send_sms_msj_whats_gps_m0(11)
        Dim descrip_eve = array_send_sms_msj_whats_gps_m0(12)
        Dim zona = array_send_sms_msj_whats_gps_m0(13)
        Dim num_zona = array_send_sms_msj_whats_gps_m0(14)

        Dim rs As ADODB.Recordset
        Dim rs1, rs2, rs4 As ADODB.Recordset
        Dim url_map As String = ""
        Dim url_gps As String = ""
        Dim rs10, rs11, rs12 As ADODB.Recordset
        Dim rs20 As ADODB.Recordset
        Dim miStringFecha As Date
        Dim miStringHora As Date
        ' The time is captured once, so every row this call inserts carries the same fecha and
        ' hora. The UTC round trip ends in local time.
        miStringFecha = Now.ToUniversalTime.ToLocalTime
        miStringHora = miStringFecha

        ' Plain And evaluates both comparisons. If either coordinate is empty, url_map stays ""
        ' and every queued row gets an empty url.
        If gps_lat <> "" And gps_long <> "" Then
            url_gps = borra_space(gps_lat & "," & gps_long)
            ' EscapeDataString encodes the comma, so a pair such as -12.05,-77.04 gives
            ' q=-12.05%2C-77.04.
            url_map = "https://www.google.com/maps?q=" & Uri.EscapeDataString(url_gps).ToString()
        End If


        ' Stage 1 covers direct email recipients set up for this account and tag.
        Try
            rs2 = New ADODB.Recordset
            rs2.Open(sql_comando("select * from correos_tag_gprs_conf where cuenta = ? and tag = ?", id_cliente, tag), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rs2.EOF
                rs1 = New ADODB.Recordset
                ' This only tests whether a row exists for the tag, this recipient's id and the
                ' event type. No field of the row is read, so the row acts purely as an opt-in
                ' filter.
                rs1.Open(sql_comando("select * from correos_tag_gprs_tipo where tag = ? and id_mail = ? and tipo = ?", tag, rs2.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs1.EOF Then
                    ' The values must stay in the same order as the column list: nom_cuenta
                    ' receives part and particion receives descrip_eve. The description reads
                    ' "descrip - num_zona - (zona)", for example "ALARMA - 3 - (Puerta)".
                    sql_comando("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES (?,?,?,?,?,?,?,?,?,?,?,?)", id_cliente, part, descrip_eve, tipo, prioridad, codigo, descrip & " - " & num_zona & " - (" & zona & ")", num_part, url_map.ToString, rs2.Fields("mail").Value.ToString, Format(miStringFecha, "dd/MM/yyyy"), Format(miStringHora, "HH:mm:ss")).Execute()
                End If
                rs1.Close()
                rs2.MoveNext()
            End While
            rs2.Close()
        Catch ex As Exception
            ' Err.Clear resets the legacy Err object. The exception itself is handled by the
            ' logging call that follows.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.0 - SendSmsWhatsGroupGprs Correo" & id_cliente & " - " & part & " num_part: " & num_part & " codigo: " & codigo & " particion:" & descrip_eve & " descrip: " & descrip)
            ' Only recordsets that are still open (State > 0) are closed. A failure partway
            ' through the loop skips the remaining recipients of this stage, but the SMS stage
            ' still runs.
            If rs1 IsNot Nothing AndAlso rs1.State > 0 Then rs1.Close()
            If rs2 IsNot Nothing AndAlso rs2.State > 0 Then rs2.Close()
        End Try

        ' Stage 2 covers direct SMS recipients, filtered by type the same way as email.
        Try
            rs11 = New ADODB.Recordset
            rs11.Open(sql_comando("select * from sms_msj_tag_gprs_conf where cuenta = ? and tag = ?", id_cliente, tag), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rs11.EOF
                rs10 = New ADODB.Recordset
                rs10.Open(sql_comando("select * from sms_msj_tag_gprs_tipo where tag = ? and id_sms = ? and tipo = ?", tag, rs11.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs10.EOF Then
                    ' Each matching recipient gets one sms_msj call with its own number and port.
                    ' This description format is "descrip - (num_zona - (zona)", for example
                    ' "ALARMA - (3 - (Puerta)".
                    sms_msj(id_cliente, part, descrip_eve, tipo, prioridad, codigo, descrip & " - (" & num_zona & " - (" & zona & ")", num_part, rs11.Fields("num_sms").Value.ToString, rs11.Fields("puerto").Value.ToString, url_map.ToString)
                End If
                rs10.Close()
                rs11.MoveNext()
            End While
            rs11.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.0 - SendSmsWhatsGroupGprs SMS" & id_cliente & " - " & part & " num_part: " & num_part & " codigo: " & codigo & " particion:" & descrip_eve & " descrip: " & descrip)
            If rs10 IsNot Nothing AndAlso rs10.State > 0 Then rs10.Close()
            If rs11 IsNot Nothing AndAlso rs11.State > 0 Then rs11.Close()
        End Try


        ' Stage 3 covers direct WhatsApp/Telegram recipients. Their rows go to the whats_msj queue
        ' with a service label.
        Try
            rs20 = New ADODB.Recordset
            rs20.Open(sql_comando("select * from whats_msj_tag_gprs_conf where cuenta = ? and tag = ?", id_cliente, tag), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rs20.EOF
                ' The WhatsApp check runs after the Telegram check, so when both flags are true
                ' the label becomes "Whatsapp". When neither flag is true, service is stored as an
                ' empty string. Each flag is compared as the text "True", which is how a true
                ' Boolean prints.
                Dim tipoAux As String = ""
                If Not IsDBNull(rs20.Fields("send_telegram").Value) Then
                    If rs20.Fields("send_telegram").Value.ToString <> "" Then
                        If rs20.Fields("send_telegram").Value.ToString = "True" Then
                            tipoAux = "Telegram"
                        End If
                    End If
                End If
                If Not IsDBNull(rs20.Fields("send_whatsapp").Value) Then
                    If rs20.Fields("send_whatsapp").Value.ToString <> "" Then
                        If rs20.Fields("send_whatsapp").Value.ToString = "True" Then
                            tipoAux = "Whatsapp"
                        End If
                    End If
                End If

                rs12 = New ADODB.Recordset
                ' The filter uses the id_sms column of the type table even for messaging
                ' recipients.
                rs12.Open(sql_comando("select * from whats_msj_tag_gprs_tipo where tag = ? and id_sms = ? and tipo = ?", tag, rs20.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs12.EOF Then
                    ' The 13 values map one-to-one onto the column list. fecha and hora use the
                    ' same formats as the email rows.
                    sql_comando("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)", id_cliente, part, descrip_eve, tipo, prioridad, codigo, descrip & " - (" & num_zona & " - (" & zona & ")", num_part, url_map.ToString, Format(miStringFecha, "dd/MM/yyyy"), Format(miStringHora, "HH:mm:ss"), rs20.Fields("num_sms").Value.ToString, tipoAux).Execute()
                    ' carga_db_app runs once for each matching recipient, right after that
                    ' recipient's insert. An event with several matching recipients therefore
                    ' calls it several times.
                    carga_db_app(codigo, descrip, id_cliente, part, num_part, descrip_eve, tipo)
                End If
                rs12.Close()
                rs20.MoveNext()
            End While
            rs20.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.0 - SendSmsWhatsGroupGprs Whats" & id_cliente & " - " & part & " num_part: " & num_part & " codigo: " & codigo & " particion:" & descrip_eve & " descrip: " & descrip)
            If rs12 IsNot Nothing AndAlso rs12.State > 0 Then rs12.Close()
            If rs20 IsNot Nothing AndAlso rs20.State > 0 Then rs20.Close()
        End Try




        ' Stage 4 walks every group linked to the account through grupos1.cuenta_mst. For each
        ' group it repeats the three channels using the group configuration tables, matched by the
        ' group's nombre.
        Try
            rs = New ADODB.Recordset
            rs.Open(sql_comando("select * from grupos, grupos1 where grupos1.cuenta_mst = ? and grupos1.id_grupo =  grupos.id", id_cliente), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rs.EOF
                ' Each channel has its own Try inside the group loop. A failing channel is logged,
                ' and the remaining channels and groups still run.
                Try
                    rs2 = New ADODB.Recordset
                    rs2.Open(sql_comando("select * from correos_group_conf where grupo = ?", rs.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While Not rs2.EOF
                        rs1 = New ADODB.Recordset
                        ' Group type rows are matched on the group name, the recipient id and the
                        ' event type. As with the direct stages, the row only has to exist.
                        rs1.Open(sql_comando("select * from correos_group_tipo where grupo = ? and id_mail = ? and tipo = ?", rs.Fields("nombre").Value.ToString, rs2.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rs1.EOF Then
                            rs4 = New ADODB.Recordset
                            ' A group email goes out only if the account and tag also have at
                            ' least one direct email configuration. That check is rs4; only its
                            ' first row's nombre is used.
                            rs4.Open(sql_comando("select * from correos_tag_gprs_conf where cuenta = ? and tag = ?", id_cliente, tag), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not rs4.EOF Then
                                ' Unlike the direct email row, the description uses rs4's nombre
                                ' instead of num_zona. For example, it reads "ALARMA - Sensor1 -
                                ' (Puerta)".
                                sql_comando("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES (?,?,?,?,?,?,?,?,?,?,?,?)", id_cliente, part, descrip_eve, tipo, prioridad, codigo, descrip & " - " & rs4.Fields("nombre").Value.ToString & " - (" & zona & ")", num_part, url_map.ToString, rs2.Fields("mail").Value.ToString, Format(miStringFecha, "dd/MM/yyyy"), Format(miStringHora, "HH:mm:ss")).Execute()
                            End If
                            ' rs4 is opened and closed for each matching recipient, so it is never
                            ' left open across loop iterations.
                            rs4.Close()
                        End If
                        rs1.Close()
                        rs2.MoveNext()
                    End While
                    rs2.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.0 - SendSmsWhatsGroupGprs CorreoGrupo" & id_cliente & " - " & part & " num_part: " & num_part & " codigo: " & codigo & " particion:" & descrip_eve & " descrip: " & descrip)
                    ' rs4, rs1 and rs2 are shared with the stages above. The State check keeps the
                    ' cleanup from closing a recordset that is already closed.
                    If rs4 IsNot Nothing AndAlso rs4.State > 0 Then rs4.Close()
                    If rs1 IsNot Nothing AndAlso rs1.State > 0 Then rs1.Close()
                    If rs2 IsNot Nothing AndAlso rs2.State > 0 Then rs2.Close()
                End Try
                Try
                    rs11 = New ADODB.Recordset
                    rs11.Open(sql_comando("select * from sms_msj_group_conf where grupo = ?", rs.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While Not rs11.EOF
                        rs10 = New ADODB.Recordset
                        rs10.Open(sql_comando("select * from sms_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", rs.Fields("nombre").Value.ToString, rs11.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rs10.EOF Then
                            rs4 = New ADODB.Recordset
                            ' The SMS group path requires a direct SMS configuration for the
                            ' account and tag. Its nombre replaces the zone number in the message
                            ' text.
                            rs4.Open(sql_comando("select * from sms_msj_tag_gprs_conf where cuenta = ? and tag = ?", id_cliente, tag), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not rs4.EOF Then
                                ' The number and port come from the group's SMS row rs11, not from
                                ' rs4. rs4 only supplies the name.
                                sms_msj(id_cliente, part, descrip_eve, tipo, prioridad, codigo, descrip & " - (" & rs4.Fields("nombre").Value.ToString & " - (" & zona & ")", num_part, rs11.Fields("num_sms").Value.ToString, rs11.Fields("puerto").Value.ToString, url_map.ToString)
                            End If
                            rs4.Close()
                        End If
                        rs10.Close()
                        rs11.MoveNext()
                    End While
                    rs11.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.0 - SendSmsWhatsGroupGprs SmsGrupo" & id_cliente & " - " & part & " num_part: " & num_part & " codigo: " & codigo & " particion:" & descrip_eve & " descrip: " & descrip)
                    If rs4 IsNot Nothing AndAlso rs4.State > 0 Then rs4.Close()
                    If rs10 IsNot Nothing AndAlso rs10.State > 0 Then rs10.Close()
                    If rs11 IsNot Nothing AndAlso rs11.State > 0 Then rs11.Close()
                End Try



                Try
                    rs20 = New ADODB.Recordset
                    rs20.Open(sql_comando("select * from whats_msj_group_conf where grupo = ?", rs.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While Not rs20.EOF
                        ' The service label follows the same rule as stage 3: "Whatsapp" wins over
                        ' "Telegram", and an empty string means neither.
                        Dim tipoAux As String = ""
                        If Not IsDBNull(rs20.Fields("send_telegram").Value) Then
                            If rs20.Fields("send_telegram").Value.ToString <> "" Then
                                If rs20.Fields("send_telegram").Value.ToString = "True" Then
                                    tipoAux = "Telegram"
                                End If
                            End If
                        End If
                        If Not IsDBNull(rs20.Fields("send_whatsapp").Value) Then
                            If rs20.Fields("send_whatsapp").Value.ToString <> "" Then
                                If rs20.Fields("send_whatsapp").Value.ToString = "True" Then
                                    tipoAux = "Whatsapp"
                                End If
                            End If
                        End If

                        rs12 = New ADODB.Recordset
                        rs12.Open(sql_comando("select * from whats_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", rs.Fields("nombre").Value.ToString, rs20.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rs12.EOF Then
                            rs4 = New ADODB.Recordset
                            ' A group messaging row is queued only when the account and tag have a
                            ' direct messaging configuration. That configuration supplies the
                            ' nombre in the description.
                            rs4.Open(sql_comando("select * from whats_msj_tag_gprs_conf where cuenta = ? and tag = ?", id_cliente, tag), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not rs4.EOF Then
                                sql_comando("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)", id_cliente, part, descrip_eve, tipo, prioridad, codigo, descrip & " - (" & rs4.Fields("nombre").Value.ToString & " - (" & zona & ")", num_part, url_map.ToString, Format(miStringFecha, "dd/MM/yyyy"), Format(miStringHora, "HH:mm:ss"), rs20.Fields("num_sms").Value.ToString, tipoAux).Execute()
                                ' carga_db_app is called here as well, so a recipient reached both
                                ' directly and through a group causes more than one call.
                                carga_db_app(codigo, descrip, id_cliente, part, num_part, descrip_eve, tipo)
                            End If
                            rs4.Close()
                        End If
                        rs12.Close()
                        rs20.MoveNext()
                    End While
                    rs20.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.0 - SendSmsWhatsGroupGprs WhatsGrupo" & id_cliente & " - " & part & " num_part: " & num_part & " codigo: " & codigo & " particion:" & descrip_eve & " descrip: " & descrip)
                    If rs4 IsNot Nothing AndAlso rs4.State > 0 Then rs4.Close()
                    If rs12 IsNot Nothing AndAlso rs12.State > 0 Then rs12.Close()
                    If rs20 IsNot Nothing AndAlso rs20.State > 0 Then rs20.Close()
                End Try


                ' The cursor moves to the next group only after all three of this group's channels
                ' have run, whether they succeeded or failed.
                rs.MoveNext()
            End While
            rs.Close()
        Catch ex As Exception
            Err.Clear()
            ' This catch is reached only when the group query itself or the group cursor fails.
            ' Channel errors are handled by the inner Try blocks.
            errors_log(ex.Message, "Servidor - Module2.0 - SendSmsWhatsGroupGprs Grupos" & id_cliente & " - " & part & " num_part: " & num_part & " codigo: " & codigo & " particion:" & descrip_eve & " descrip: " & descrip)
            If rs IsNot Nothing AndAlso rs.State > 0 Then rs.Close()
        End Try

    End Sub

End Module
