' Fans one tag event for an account out into notification work, first by rules set for that
' account and tag, then by rules set for each group the account belongs to. Email and
' WhatsApp/Telegram notices become rows inserted through the shared dbs connection, SMS notices go
' through sms_msj, and every WhatsApp row also triggers carga_db_app. Every channel runs in its
' own Try, so one failing query is logged through errors_log and the remaining channels and groups
' still run. The recordset variables are shared and reused across stages, which is why each stage
' closes what it opened before the next one starts. Every value placed inside SQL text passes
' through sql_txt_m5.
Partial Module Module2_5
    Private Sub send_sms_msj_whats_group_gps(ByVal array_send_sms_msj_whats_gps_m5)

        Dim cuenta_m5 As Object, num_part_m5 As Object, nom_cuenta_m5 As Object, tag_m5 As Object, lat_m5 As Object, lng_m5 As Object, fecha_m5 As Object, hora_m5 As Object, tipo_m5 As Object, prioridad_m5 As Object, codigo_m5 As Object, descrip_m5 As Object, particion_m5 As Object, descrip_m52 As Object, descrip_m51 As Object, rs33 As ADODB.Recordset, rs2_c As ADODB.Recordset, rs1_c As ADODB.Recordset, rs222 As ADODB.Recordset, rs111 As ADODB.Recordset, rs11 As ADODB.Recordset, rs22 As ADODB.Recordset, rs1 As ADODB.Recordset


        ' The array is read by position, 0 to 14, outside any Try, so a shorter array throws out
        ' of this method before any notice is queued.
        cuenta_m5 = array_send_sms_msj_whats_gps_m5(0)
        num_part_m5 = array_send_sms_msj_whats_gps_m5(1)
        nom_cuenta_m5 = array_send_sms_msj_whats_gps_m5(2)
        tag_m5 = array_send_sms_msj_whats_gps_m5(3)
        lat_m5 = array_send_sms_msj_whats_gps_m5(4)
        lng_m5 = array_send_sms_msj_whats_gps_m5(5)
        fecha_m5 = array_send_sms_msj_whats_gps_m5(6)
        hora_m5 = array_send_sms_msj_whats_gps_m5(7)
        tipo_m5 = array_send_sms_msj_whats_gps_m5(8)
        prioridad_m5 = array_send_sms_msj_whats_gps_m5(9)
        codigo_m5 = array_send_sms_msj_whats_gps_m5(10)
        descrip_m5 = array_send_sms_msj_whats_gps_m5(11)
        particion_m5 = array_send_sms_msj_whats_gps_m5(12)
        descrip_m52 = array_send_sms_msj_whats_gps_m5(13)
        descrip_m51 = array_send_sms_msj_whats_gps_m5(14)

        Dim gps_link As String = ""
        Dim gps_lat_lng As String = ""
        Dim fecha As Date
        Dim hora As Date
        ' Converting Now to UTC and back gives the same local instant, so fecha and hora hold one
        ' value. They are formatted separately below, as dd/MM/yyyy for the date column and
        ' HH:mm:ss for the time column.
        Dim dtUTC = Now
        dtUTC = dtUTC.ToUniversalTime()
        fecha = dtUTC.ToLocalTime
        hora = dtUTC.ToLocalTime


        ' The link is built only when both coordinates are non-empty; otherwise gps_link stays ""
        ' and every insert below writes an empty url. Because And does not short-circuit, both
        ' sides are always compared. For example, "-12.05" and "-77.04" are joined as
        ' "-12.05,-77.04", passed through borra_space, and then escaped, where the comma becomes
        ' %2C.
        If lat_m5 <> "" And lng_m5 <> "" Then
            gps_lat_lng = borra_space(lat_m5 & "," & lng_m5)
            gps_link = "https://www.google.com/maps?q=" & Uri.EscapeDataString(gps_lat_lng).ToString
        End If

        'coneccion planes de accion correo
        Try
            rs2_c = New ADODB.Recordset
            ' Each email configuration for this account and tag is checked against its type table.
            ' An email row is queued only when a row links that configuration's id to the event's
            ' tipo, and the row goes to that configuration's mail address.
            rs2_c.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_txt_m5(cuenta_m5) & "' and tag = '" & sql_txt_m5(tag_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While rs2_c.EOF = False
                rs1_c = New ADODB.Recordset
                rs1_c.Open("select * from correos_tag_gprs_tipo where tag = '" & sql_txt_m5(tag_m5) & "' and id_mail = '" & sql_txt_m5(rs2_c.Fields("id").Value) & "' and tipo = '" & sql_txt_m5(tipo_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs1_c.EOF = False Then
                    ' The description is stored as "descrip - descrip51 - (descrip52)", so a
                    ' maintainer can tell these rows apart from the group rows, which use a
                    ' different middle part.
                    dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_txt_m5(cuenta_m5) & "','" & sql_txt_m5(nom_cuenta_m5) & "','" & sql_txt_m5(particion_m5) & "','" & sql_txt_m5(tipo_m5) & "','" & sql_txt_m5(prioridad_m5) & "','" & sql_txt_m5(codigo_m5) & "','" & sql_txt_m5(descrip_m5) & " - " & sql_txt_m5(descrip_m51) & " - (" & sql_txt_m5(descrip_m52) & ")" & "','" & sql_txt_m5(num_part_m5) & "','" & sql_txt_m5(gps_link.ToString) & "','" & sql_txt_m5(rs2_c.Fields("mail").Value) & "','" & Format(fecha, "dd/MM/yyyy") & "','" & Format(hora, "HH:mm:ss") & "')")
                End If
                ' A new inner recordset is opened for every configuration row, so it is closed
                ' here before moving on, keeping at most one open at a time.
                rs1_c.Close()
                rs2_c.MoveNext()
            Loop
            rs2_c.Close()
        Catch ex As Exception
            ' State > 0 means the recordset is still open, so only those are closed. The rest of
            ' this stage's rows are skipped, but the SMS and WhatsApp stages still run.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.5 - SendSmsWhatsGroupGprs Correo" & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " codigo: " & codigo_m5 & " particion:" & particion_m5 & " descrip: " & descrip_m5)
            If rs1_c IsNot Nothing AndAlso rs1_c.State > 0 Then rs1_c.Close()
            If rs2_c IsNot Nothing AndAlso rs2_c.State > 0 Then rs2_c.Close()
        End Try

        'coneccion planes de accion sms
        Try
            rs11 = New ADODB.Recordset
            rs11.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_txt_m5(cuenta_m5) & "' and tag = '" & sql_txt_m5(tag_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While rs11.EOF = False
                rs111 = New ADODB.Recordset
                ' The rule is the same as for email: the SMS configuration applies only when its
                ' id is linked to this event's tipo.
                rs111.Open("select * from sms_msj_tag_gprs_tipo where tag = '" & sql_txt_m5(tag_m5) & "' and id_sms = '" & sql_txt_m5(rs11.Fields("id").Value) & "' and tipo = '" & sql_txt_m5(tipo_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs111.EOF = False Then
                    ' The number and port come from the configuration row. The description here is
                    ' built as "descrip - (descrip51 - (descrip52)", with different brackets from
                    ' the email text.
                    sms_msj(cuenta_m5, nom_cuenta_m5, particion_m5, tipo_m5, prioridad_m5, codigo_m5, descrip_m5 & " - (" & descrip_m51 & " - (" & descrip_m52 & ")", num_part_m5, rs11.Fields("num_sms").Value.ToString, rs11.Fields("puerto").Value.ToString, gps_link.ToString)
                End If
                rs111.Close()
                rs11.MoveNext()
            Loop
            rs11.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.5 - SendSmsWhatsGroupGprs SMS" & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " codigo: " & codigo_m5 & " particion:" & particion_m5 & " descrip: " & descrip_m5)
            If rs111 IsNot Nothing AndAlso rs111.State > 0 Then rs111.Close()
            If rs11 IsNot Nothing AndAlso rs11.State > 0 Then rs11.Close()
        End Try

        'coneccion planes de accion whatsap
        Try
            rs22 = New ADODB.Recordset
            rs22.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_txt_m5(cuenta_m5) & "' and tag = '" & sql_txt_m5(tag_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While rs22.EOF = False
                ' servicecol records which service the queued row is for. A DBNull or empty flag
                ' leaves it unchanged, and only the exact text "True" sets it. Whatsapp is checked
                ' second, so when both flags are "True" the result is "Whatsapp"; when neither is,
                ' it stays "".
                Dim servicecol = ""
                If IsDBNull(rs22.Fields("send_telegram").Value) Then
                ElseIf rs22.Fields("send_telegram").Value.ToString = "" Then
                ElseIf rs22.Fields("send_telegram").Value.ToString = "True" Then
                    servicecol = "Telegram"
                End If
                If IsDBNull(rs22.Fields("send_whatsapp").Value) Then
                ElseIf rs22.Fields("send_whatsapp").Value.ToString = "" Then
                ElseIf rs22.Fields("send_whatsapp").Value.ToString = "True" Then
                    servicecol = "Whatsapp"
                End If

                rs222 = New ADODB.Recordset
                ' The type table is keyed by id_sms even for WhatsApp configurations, and it is
                ' matched against the whats configuration's id.
                rs222.Open("select * from whats_msj_tag_gprs_tipo where tag = '" & sql_txt_m5(tag_m5) & "' and id_sms = '" & sql_txt_m5(rs22.Fields("id").Value) & "' and tipo = '" & sql_txt_m5(tipo_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs222.EOF = False Then
                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_txt_m5(cuenta_m5) & "','" & sql_txt_m5(nom_cuenta_m5) & "','" & sql_txt_m5(particion_m5) & "','" & sql_txt_m5(tipo_m5) & "','" & sql_txt_m5(prioridad_m5) & "','" & sql_txt_m5(codigo_m5) & "','" & sql_txt_m5(descrip_m5) & " - (" & sql_txt_m5(descrip_m51) & " - (" & sql_txt_m5(descrip_m52) & ")" & "','" & sql_txt_m5(num_part_m5) & "','" & sql_txt_m5(gps_link.ToString) & "','" & Format(fecha, "dd/MM/yyyy") & "','" & Format(hora, "HH:mm:ss") & "','" & sql_txt_m5(rs22.Fields("num_sms").Value) & "','" & servicecol & "')")

                    ' This runs once per matching WhatsApp configuration, right after its row is
                    ' inserted. Three matching configurations therefore make three calls with the
                    ' same event data.
                    carga_db_app(codigo_m5, descrip_m5, cuenta_m5, nom_cuenta_m5, num_part_m5, particion_m5, tipo_m5)
                End If
                rs222.Close()
                rs22.MoveNext()
            Loop
            rs22.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.5 - SendSmsWhatsGroupGprs Whats" & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " codigo: " & codigo_m5 & " particion:" & particion_m5 & " descrip: " & descrip_m5)
            If rs222 IsNot Nothing AndAlso rs222.State > 0 Then rs222.Close()
            If rs22 IsNot Nothing AndAlso rs22.State > 0 Then rs22.Close()
        End Try

        'aqui se conecto los usuarios por grupo-----------------------------------------------------------------------------------------------------
        Try
            rs33 = New ADODB.Recordset
            ' This query joins grupos to grupos1 for every group the account is listed in, giving
            ' one row per group. Each group's name then selects that group's email, SMS and
            ' WhatsApp configurations.
            rs33.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & sql_txt_m5(cuenta_m5) & "' and grupos1.id_grupo =  grupos.id", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Do While rs33.EOF = False
                'envio de correo por grupos
                Try
                    rs2_c = New ADODB.Recordset
                    rs2_c.Open("select * from correos_group_conf where grupo = '" & sql_txt_m5(rs33.Fields("nombre").Value) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rs2_c.EOF = False
                        rs1_c = New ADODB.Recordset
                        rs1_c.Open("select * from correos_group_tipo where grupo = '" & sql_txt_m5(rs33.Fields("nombre").Value) & "' and id_mail = '" & sql_txt_m5(rs2_c.Fields("id").Value) & "' and tipo = '" & sql_txt_m5(tipo_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs1_c.EOF = False Then
                            rs1 = New ADODB.Recordset
                            ' A group email is queued only if the account and tag also have at
                            ' least one email configuration of their own. That recordset supplies
                            ' only its first row's nombre, which replaces descrip51 in the
                            ' description. One row is inserted per matching group mail, however
                            ' many tag configurations exist.
                            rs1.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_txt_m5(cuenta_m5) & "' and tag = '" & sql_txt_m5(tag_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rs1.EOF = False Then
                                dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_txt_m5(cuenta_m5) & "','" & sql_txt_m5(nom_cuenta_m5) & "','" & sql_txt_m5(particion_m5) & "','" & sql_txt_m5(tipo_m5) & "','" & sql_txt_m5(prioridad_m5) & "','" & sql_txt_m5(codigo_m5) & "','" & sql_txt_m5(descrip_m5) & " - " & sql_txt_m5(rs1.Fields("nombre").Value) & " - (" & sql_txt_m5(descrip_m52) & ")" & "','" & sql_txt_m5(num_part_m5) & "','" & sql_txt_m5(gps_link.ToString) & "','" & sql_txt_m5(rs2_c.Fields("mail").Value) & "','" & Format(fecha, "dd/MM/yyyy") & "','" & Format(hora, "HH:mm:ss") & "')")
                            End If
                            rs1.Close()
                        End If
                        rs1_c.Close()
                        ' If the tipo check fails, rs1 is never opened here, so only rs1_c needs
                        ' closing in that case.
                        rs2_c.MoveNext()
                    Loop
                    rs2_c.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.5 - SendSmsWhatsGroupGprs CorreoGrupo" & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " codigo: " & codigo_m5 & " particion:" & particion_m5 & " descrip: " & descrip_m5)
                    ' rs1 may still hold a recordset from an earlier group whose state is closed;
                    ' the State check keeps a second Close from being attempted on it.
                    If rs1 IsNot Nothing AndAlso rs1.State > 0 Then rs1.Close()
                    If rs1_c IsNot Nothing AndAlso rs1_c.State > 0 Then rs1_c.Close()
                    If rs2_c IsNot Nothing AndAlso rs2_c.State > 0 Then rs2_c.Close()
                End Try

                'envio de sms por grupos
                Try
                    rs11 = New ADODB.Recordset
                    rs11.Open("select * from sms_msj_group_conf where grupo = '" & sql_txt_m5(rs33.Fields("nombre").Value) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rs11.EOF = False
                        rs111 = New ADODB.Recordset
                        rs111.Open("select * from sms_msj_group_tipo where grupo = '" & sql_txt_m5(rs33.Fields("nombre").Value) & "' and id_sms = '" & sql_txt_m5(rs11.Fields("id").Value) & "' and tipo = '" & sql_txt_m5(tipo_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs111.EOF = False Then
                            rs1 = New ADODB.Recordset
                            ' This works like the group email check: the group's SMS configuration
                            ' is used only when the account and tag have an SMS configuration. Its
                            ' first row's nombre goes into the description, and the number and
                            ' port come from the group configuration in rs11.
                            rs1.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_txt_m5(cuenta_m5) & "' and tag = '" & sql_txt_m5(tag_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rs1.EOF = False Then
                                'agregar sms busca si hay relacion en la bd para enviar sms
                                sms_msj(cuenta_m5, nom_cuenta_m5, particion_m5, tipo_m5, prioridad_m5, codigo_m5, descrip_m5 & " - (" & rs1.Fields("nombre").Value.ToString & " - (" & descrip_m52 & ")", num_part_m5, rs11.Fields("num_sms").Value.ToString, rs11.Fields("puerto").Value.ToString, gps_link.ToString)
                            End If
                            rs1.Close()
                        End If
                        rs111.Close()
                        rs11.MoveNext()
                    Loop
                    rs11.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.5 - SendSmsWhatsGroupGprs SmsGrupo" & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " codigo: " & codigo_m5 & " particion:" & particion_m5 & " descrip: " & descrip_m5)
                    If rs1 IsNot Nothing AndAlso rs1.State > 0 Then rs1.Close()
                    If rs111 IsNot Nothing AndAlso rs111.State > 0 Then rs111.Close()
                    If rs11 IsNot Nothing AndAlso rs11.State > 0 Then rs11.Close()
                End Try

                'envio de menaje watsapp por grupos
                Try
                    rs22 = New ADODB.Recordset
                    ' The service flags are read from the group configuration rather than from the
                    ' account's tag configuration, using the same precedence as above.
                    rs22.Open("select * from whats_msj_group_conf where grupo = '" & sql_txt_m5(rs33.Fields("nombre").Value) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rs22.EOF = False
                        Dim servicecol = ""
                        If IsDBNull(rs22.Fields("send_telegram").Value) Then
                        ElseIf rs22.Fields("send_telegram").Value.ToString = "" Then
                        ElseIf rs22.Fields("send_telegram").Value.ToString = "True" Then
                            servicecol = "Telegram"
                        End If
                        If IsDBNull(rs22.Fields("send_whatsapp").Value) Then
                        ElseIf rs22.Fields("send_whatsapp").Value.ToString = "" Then
                        ElseIf rs22.Fields("send_whatsapp").Value.ToString = "True" Then
                            servicecol = "Whatsapp"
                        End If
                        rs222 = New ADODB.Recordset
                        rs222.Open("select * from whats_msj_group_tipo where grupo = '" & sql_txt_m5(rs33.Fields("nombre").Value) & "' and id_sms = '" & sql_txt_m5(rs22.Fields("id").Value) & "' and tipo = '" & sql_txt_m5(tipo_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs222.EOF = False Then
                            rs1 = New ADODB.Recordset
                            ' The account and tag must have a WhatsApp configuration. Its first
                            ' row supplies nombre, while num_sms1 is taken from the group
                            ' configuration in rs22.
                            rs1.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_txt_m5(cuenta_m5) & "' and tag = '" & sql_txt_m5(tag_m5) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rs1.EOF = False Then
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_txt_m5(cuenta_m5) & "','" & sql_txt_m5(nom_cuenta_m5) & "','" & sql_txt_m5(particion_m5) & "','" & sql_txt_m5(tipo_m5) & "','" & sql_txt_m5(prioridad_m5) & "','" & sql_txt_m5(codigo_m5) & "','" & sql_txt_m5(descrip_m5) & " - (" & sql_txt_m5(rs1.Fields("nombre").Value) & " - (" & sql_txt_m5(descrip_m52) & ")" & "','" & sql_txt_m5(num_part_m5) & "','" & sql_txt_m5(gps_link.ToString) & "','" & Format(fecha, "dd/MM/yyyy") & "','" & Format(hora, "HH:mm:ss") & "','" & sql_txt_m5(rs22.Fields("num_sms").Value) & "','" & servicecol & "')")
                                ' As in the per-tag stage, there is one call per inserted group
                                ' WhatsApp row.
                                carga_db_app(codigo_m5, descrip_m5, cuenta_m5, nom_cuenta_m5, num_part_m5, particion_m5, tipo_m5)
                            End If
                            rs1.Close()
                        End If
                        rs222.Close()
                        rs22.MoveNext()
                    Loop
                    rs22.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.5 - SendSmsWhatsGroupGprs WhatsGrupo" & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " codigo: " & codigo_m5 & " particion:" & particion_m5 & " descrip: " & descrip_m5)
                    If rs1 IsNot Nothing AndAlso rs1.State > 0 Then rs1.Close()
                    If rs222 IsNot Nothing AndAlso rs222.State > 0 Then rs222.Close()
                    If rs22 IsNot Nothing AndAlso rs22.State > 0 Then rs22.Close()
                End Try

                ' The move to the next group happens after all three inner Try blocks, so an error
                ' in any channel does not stop the remaining groups.
                rs33.MoveNext()
            Loop
            rs33.Close()
        Catch ex As Exception
            Err.Clear()
            ' This catch is reached only for failures in the groups query itself or in reading and
            ' moving through it. Inner channel errors are already handled before they get here.
            errors_log(ex.Message, "Servidor - Module2.5 - SendSmsWhatsGroupGprs Grupos" & cuenta_m5 & " - " & nom_cuenta_m5 & " num_part: " & num_part_m5 & " codigo: " & codigo_m5 & " particion:" & particion_m5 & " descrip: " & descrip_m5)
            If rs33 IsNot Nothing AndAlso rs33.State > 0 Then rs33.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Turns any field or argument into text that can sit between single quotes in the SQL strings
    ''' above. Nothing and DBNull both become "", so a missing value is stored as an empty string
    ''' rather than NULL.
    ''' </summary>
    Private Function sql_txt_m5(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
        ' Each single quote is doubled, so it's becomes it''s and the quoted literal is not ended
        ' early.
        Return CStr(valor).Replace("'", "''")
    End Function

End Module
