' Takes one GPS event as a 15-slot array, builds a Google Maps link from its coordinates when both
' are present, and fans the event out to e-mail, SMS and WhatsApp/Telegram recipients. The first
' three blocks serve recipients configured for the event's account and tag: e-mail rows go into
' correos, SMS goes through sms_msj, and chat rows go into whats_msj followed by carga_db_app. The
' last block repeats the three channels for every group the account belongs to, keyed by group
' name. A group recipient is served only while the tag-level table of the same channel still has a
' row for the account and tag, and that row's nombre replaces the event's own name in the text.
' Every query and insert is built by sql_cmd_gps, which binds each value as a text parameter on
' dbs. Errors are logged per channel, and per channel inside each group, and none reach the
' caller.
Partial Module Module2_4

    ''' <summary>
    ''' The parameter is untyped, so each slot is read late-bound; the array needs at least 15
    ''' elements, and a shorter one fails on the reads below, which sit outside every Try and so
    ''' reach the caller.
    ''' </summary>
    Private Sub send_sms_msj_whats_group_gps(array_send_sms_msj_whats_gps_m4)


        ' Positions are fixed: 0 account, 1 num_part, 2 account name, 3 tag, 4 and 5 latitude and
        ' longitude, 6 speed, 7 odometer, 8 tipo, 9 priority, 10 code, 11 description, 12
        ' partition, 13 zone, 14 name; speed and odometer are read but not sent anywhere.
        Dim cuenta_gps_send_sms_msj_whats = array_send_sms_msj_whats_gps_m4(0)
        Dim num_part_gps_send_sms_msj_whats = array_send_sms_msj_whats_gps_m4(1)
        Dim nom_cuenta_gps_send_sms_msj_whats = array_send_sms_msj_whats_gps_m4(2)
        Dim tag_gps_send_sms_msj_whats = array_send_sms_msj_whats_gps_m4(3)
        Dim latitud_gps_send_sms_msj_whats = array_send_sms_msj_whats_gps_m4(4)
        Dim longitud_gps_send_sms_msj_whats = array_send_sms_msj_whats_gps_m4(5)
        Dim velocidad_gps_send_sms_msj_whats = array_send_sms_msj_whats_gps_m4(6)
        Dim odometro_gps_send_sms_msj_whats = array_send_sms_msj_whats_gps_m4(7)
        Dim tipo_gps_send_sms_msj_whats = array_send_sms_msj_whats_gps_m4(8)
        Dim prioridad_gps_send_sms_msj_whats = array_send_sms_msj_whats_gps_m4(9)
        Dim codigo_gps_send_sms_msj_whats = array_send_sms_msj_whats_gps_m4(10)
        Dim descripcion_gps_send_sms_msj_whats = array_send_sms_msj_whats_gps_m4(11)
        Dim particion_gps_send_sms_msj_whats = array_send_sms_msj_whats_gps_m4(12)
        Dim zona_gps_send_sms_msj_whats = array_send_sms_msj_whats_gps_m4(13)
        Dim nombre_gps_send_sms_msj_whats = array_send_sms_msj_whats_gps_m4(14)

        ' Declared without a value, so they start as Nothing; the Catch blocks rely on that
        ' through their IsNot Nothing tests, and rs_evento and rs2_gps are reused by the group
        ' block further down.
        Dim rs_gps, rs2_gps, rs_evento, rs2_evento As ADODB.Recordset
        ' Stays empty when either coordinate is empty, so every url column and SMS link then gets
        ' an empty string.
        Dim gps_google As String = ""
        Dim gps_clave_google As String = ""


        Dim rs5_gps, rs6_gps, rs7_gps, rs8_gps As ADODB.Recordset
        Dim date_log_gps_send_sms_msj_whats As Date
        Dim time_log_gps_send_sms_msj_whats As Date

        ' The UTC round trip ends on the local clock. The inserts format the date variable as
        ' dd/MM/yyyy for fecha and the time variable as HH:mm:ss for hora.
        date_log_gps_send_sms_msj_whats = Now.ToUniversalTime
        date_log_gps_send_sms_msj_whats = date_log_gps_send_sms_msj_whats.ToLocalTime
        ' Both variables hold the same instant, taken once, so every row written in this call
        ' carries the same fecha and hora.
        time_log_gps_send_sms_msj_whats = date_log_gps_send_sms_msj_whats

        If latitud_gps_send_sms_msj_whats <> "" And longitud_gps_send_sms_msj_whats <> "" Then
            ' Coordinates 19.43 and -99.13 give 19.43,-99.13; if borra_space leaves that
            ' unchanged, EscapeDataString turns the comma into %2C and the link ends in
            ' q=19.43%2C-99.13.
            gps_clave_google = borra_space(latitud_gps_send_sms_msj_whats & "," & longitud_gps_send_sms_msj_whats)
            gps_google = "https://www.google.com/maps?q=" & System.Uri.EscapeDataString(gps_clave_google).ToString
        End If

        ' Each channel has its own Try, so a failed e-mail step does not stop SMS or WhatsApp. An
        ' error inside a loop skips the remaining recipients of that channel, and its Catch
        ' closes the channel's recordsets.
        Try
            ' Each recipient config row for the account and tag is one possible e-mail address.
            rs_evento = New ADODB.Recordset
            ' The connection comes from the Command, so no connection argument is passed.
            rs_evento.Open(sql_cmd_gps("select * from correos_tag_gprs_conf where cuenta = ? and tag = ?", cuenta_gps_send_sms_msj_whats, tag_gps_send_sms_msj_whats), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While rs_evento.EOF = False
                rs2_gps = New ADODB.Recordset
                ' The recipient gets the e-mail only when a row ties this tag, the recipient's id
                ' and the event's tipo together; no row means this tipo is filtered out for that
                ' address.
                rs2_gps.Open(sql_cmd_gps("select * from correos_tag_gprs_tipo where tag = ? and id_mail = ? and tipo = ?", tag_gps_send_sms_msj_whats, rs_evento.Fields("id").Value.ToString, tipo_gps_send_sms_msj_whats), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs2_gps.EOF = False Then
                    ' The text is description, name and zone joined as "Panic - Truck 5 - (3)",
                    ' and the mail column comes from the recipient row; Execute runs the insert
                    ' right away on the command's connection.
                    sql_cmd_gps("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_gps_send_sms_msj_whats, nom_cuenta_gps_send_sms_msj_whats, particion_gps_send_sms_msj_whats, tipo_gps_send_sms_msj_whats, prioridad_gps_send_sms_msj_whats, codigo_gps_send_sms_msj_whats, descripcion_gps_send_sms_msj_whats & " - " & nombre_gps_send_sms_msj_whats & " - (" & zona_gps_send_sms_msj_whats & ")", num_part_gps_send_sms_msj_whats, gps_google.ToString, rs_evento.Fields("mail").Value.ToString, Format(date_log_gps_send_sms_msj_whats, "dd/MM/yyyy"), Format(time_log_gps_send_sms_msj_whats, "HH:mm:ss")).Execute()
                End If
                ' The inner recordset is opened anew for each recipient, so it is closed before
                ' moving on to keep one open cursor per level.
                rs2_gps.Close()
                rs_evento.MoveNext()
            End While
            rs_evento.Close()
        Catch ex As Exception
            Err.Clear()
            ' The channel tag is joined straight onto the account with no space, so account 1234
            ' logs as "Correo1234 - name num_part: ...".
            errors_log(ex.Message, "Servidor - Module2.4 - SendSmsWhatsGroupGprs Correo" & cuenta_gps_send_sms_msj_whats & " - " & nom_cuenta_gps_send_sms_msj_whats & " num_part: " & num_part_gps_send_sms_msj_whats & " codigo: " & codigo_gps_send_sms_msj_whats & " particion:" & particion_gps_send_sms_msj_whats & " descrip: " & descripcion_gps_send_sms_msj_whats)
            ' rs2_gps may still point at a recordset closed in an earlier pass; the State check
            ' keeps an already closed one from being closed twice.
            If rs2_gps IsNot Nothing AndAlso rs2_gps.State > 0 Then rs2_gps.Close()
            If rs_evento IsNot Nothing AndAlso rs_evento.State > 0 Then rs_evento.Close()
        End Try
        Try
            rs6_gps = New ADODB.Recordset
            ' Same pattern as the e-mail block, but each match is handed to sms_msj with the
            ' recipient's number and port rather than inserted here.
            rs6_gps.Open(sql_cmd_gps("select * from sms_msj_tag_gprs_conf where cuenta = ? and tag = ?", cuenta_gps_send_sms_msj_whats, tag_gps_send_sms_msj_whats), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While rs6_gps.EOF = False
                rs5_gps = New ADODB.Recordset
                rs5_gps.Open(sql_cmd_gps("select * from sms_msj_tag_gprs_tipo where tag = ? and id_sms = ? and tipo = ?", tag_gps_send_sms_msj_whats, rs6_gps.Fields("id").Value.ToString, tipo_gps_send_sms_msj_whats), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs5_gps.EOF = False Then
                    ' The text here is built as description, " - (", name, " - (", zone, ")", so
                    ' Panic, Truck 5 and zone 3 give "Panic - (Truck 5 - (3)".
                    sms_msj(cuenta_gps_send_sms_msj_whats, nom_cuenta_gps_send_sms_msj_whats, particion_gps_send_sms_msj_whats, tipo_gps_send_sms_msj_whats, prioridad_gps_send_sms_msj_whats, codigo_gps_send_sms_msj_whats, descripcion_gps_send_sms_msj_whats & " - (" & nombre_gps_send_sms_msj_whats & " - (" & zona_gps_send_sms_msj_whats & ")", num_part_gps_send_sms_msj_whats, rs6_gps.Fields("num_sms").Value.ToString, rs6_gps.Fields("puerto").Value.ToString, gps_google.ToString)
                End If
                rs5_gps.Close()
                rs6_gps.MoveNext()
            End While
            rs6_gps.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.4 - SendSmsWhatsGroupGprs SMS" & cuenta_gps_send_sms_msj_whats & " - " & nom_cuenta_gps_send_sms_msj_whats & " num_part: " & num_part_gps_send_sms_msj_whats & " codigo: " & codigo_gps_send_sms_msj_whats & " particion:" & particion_gps_send_sms_msj_whats & " descrip: " & descripcion_gps_send_sms_msj_whats)
            ' Closes the inner cursor before the outer one, in the order they were opened.
            If rs5_gps IsNot Nothing AndAlso rs5_gps.State > 0 Then rs5_gps.Close()
            If rs6_gps IsNot Nothing AndAlso rs6_gps.State > 0 Then rs6_gps.Close()
        End Try
        Try
            rs7_gps = New ADODB.Recordset
            rs7_gps.Open(sql_cmd_gps("select * from whats_msj_tag_gprs_conf where cuenta = ? and tag = ?", cuenta_gps_send_sms_msj_whats, tag_gps_send_sms_msj_whats), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While rs7_gps.EOF = False
                ' service is reset for every recipient; the WhatsApp flag is tested last, so a row
                ' with both flags "True" is sent as Whatsapp, and a row with neither leaves
                ' service empty.
                Dim service As String = ""
                ' The flag is compared as text, so only a value whose ToString is exactly "True"
                ' counts; a DBNull or empty field leaves service unchanged.
                If IsDBNull(rs7_gps.Fields("send_telegram").Value) = False Then
                    If rs7_gps.Fields("send_telegram").Value.ToString <> "" Then
                        If rs7_gps.Fields("send_telegram").Value.ToString = "True" Then
                            service = "Telegram"
                        End If
                    End If
                End If
                If IsDBNull(rs7_gps.Fields("send_whatsapp").Value) = False Then
                    If rs7_gps.Fields("send_whatsapp").Value.ToString <> "" Then
                        If rs7_gps.Fields("send_whatsapp").Value.ToString = "True" Then
                            service = "Whatsapp"
                        End If
                    End If
                End If

                rs2_evento = New ADODB.Recordset
                rs2_evento.Open(sql_cmd_gps("select * from whats_msj_tag_gprs_tipo where tag = ? and id_sms = ? and tipo = ?", tag_gps_send_sms_msj_whats, rs7_gps.Fields("id").Value.ToString, tipo_gps_send_sms_msj_whats), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs2_evento.EOF = False Then
                    ' The phone number goes into num_sms1 together with the service chosen above,
                    ' and the text uses the same "description - (name - (zone)" layout as SMS.
                    sql_cmd_gps("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_gps_send_sms_msj_whats, nom_cuenta_gps_send_sms_msj_whats, particion_gps_send_sms_msj_whats, tipo_gps_send_sms_msj_whats, prioridad_gps_send_sms_msj_whats, codigo_gps_send_sms_msj_whats, descripcion_gps_send_sms_msj_whats & " - (" & nombre_gps_send_sms_msj_whats & " - (" & zona_gps_send_sms_msj_whats & ")", num_part_gps_send_sms_msj_whats, gps_google.ToString, Format(date_log_gps_send_sms_msj_whats, "dd/MM/yyyy"), Format(time_log_gps_send_sms_msj_whats, "HH:mm:ss"), rs7_gps.Fields("num_sms").Value.ToString, service).Execute()
                    ' Runs only after the insert returns; if the insert throws, this call and the
                    ' rest of the chat recipients are skipped.
                    carga_db_app(codigo_gps_send_sms_msj_whats, descripcion_gps_send_sms_msj_whats, cuenta_gps_send_sms_msj_whats, nom_cuenta_gps_send_sms_msj_whats, num_part_gps_send_sms_msj_whats, particion_gps_send_sms_msj_whats, tipo_gps_send_sms_msj_whats)
                End If
                rs2_evento.Close()
                rs7_gps.MoveNext()
            End While
            rs7_gps.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.4 - SendSmsWhatsGroupGprs Whats" & cuenta_gps_send_sms_msj_whats & " - " & nom_cuenta_gps_send_sms_msj_whats & " num_part: " & num_part_gps_send_sms_msj_whats & " codigo: " & codigo_gps_send_sms_msj_whats & " particion:" & particion_gps_send_sms_msj_whats & " descrip: " & descripcion_gps_send_sms_msj_whats)
            If rs2_evento IsNot Nothing AndAlso rs2_evento.State > 0 Then rs2_evento.Close()
            If rs7_gps IsNot Nothing AndAlso rs7_gps.State > 0 Then rs7_gps.Close()
        End Try

        Try
            rs_gps = New ADODB.Recordset
            ' The account's groups come from grupos1.cuenta_mst joined to grupos.id; each group's
            ' nombre is the key for all three group config tables below.
            rs_gps.Open(sql_cmd_gps("select * from grupos, grupos1 where grupos1.cuenta_mst = ? and grupos1.id_grupo =  grupos.id", cuenta_gps_send_sms_msj_whats), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While rs_gps.EOF = False
                ' Each channel in each group has its own Try, so a failure in one group's e-mail
                ' still lets its SMS, its chat step and the next groups run.
                Try
                    rs_evento = New ADODB.Recordset
                    rs_evento.Open(sql_cmd_gps("select * from correos_group_conf where grupo = ?", rs_gps.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While rs_evento.EOF = False
                        rs2_gps = New ADODB.Recordset
                        rs2_gps.Open(sql_cmd_gps("select * from correos_group_tipo where grupo = ? and id_mail = ? and tipo = ?", rs_gps.Fields("nombre").Value.ToString, rs_evento.Fields("id").Value.ToString, tipo_gps_send_sms_msj_whats), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs2_gps.EOF = False Then
                            rs8_gps = New ADODB.Recordset
                            ' This re-reads the tag-level e-mail config for the event; it only
                            ' checks that a row exists and takes nombre from the first row, for
                            ' every matching group recipient.
                            rs8_gps.Open(sql_cmd_gps("select * from correos_tag_gprs_conf where cuenta = ? and tag = ?", cuenta_gps_send_sms_msj_whats, tag_gps_send_sms_msj_whats), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rs8_gps.EOF = False Then
                                ' The mail address comes from the group recipient row, while the
                                ' name in the text is rs8_gps's nombre, not the name carried in
                                ' the event array.
                                sql_cmd_gps("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_gps_send_sms_msj_whats, nom_cuenta_gps_send_sms_msj_whats, particion_gps_send_sms_msj_whats, tipo_gps_send_sms_msj_whats, prioridad_gps_send_sms_msj_whats, codigo_gps_send_sms_msj_whats, descripcion_gps_send_sms_msj_whats & " - " & rs8_gps.Fields("nombre").Value.ToString & " - (" & zona_gps_send_sms_msj_whats & ")", num_part_gps_send_sms_msj_whats, gps_google.ToString, rs_evento.Fields("mail").Value.ToString, Format(date_log_gps_send_sms_msj_whats, "dd/MM/yyyy"), Format(time_log_gps_send_sms_msj_whats, "HH:mm:ss")).Execute()
                            End If
                            ' Opened only when the tipo filter matched, so it is closed inside the
                            ' same If; the Catch closes it again only when State shows it is still
                            ' open.
                            rs8_gps.Close()
                        End If
                        rs2_gps.Close()
                        rs_evento.MoveNext()
                    End While
                    rs_evento.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.4 - SendSmsWhatsGroupGprs CorreoGrupo" & cuenta_gps_send_sms_msj_whats & " - " & nom_cuenta_gps_send_sms_msj_whats & " num_part: " & num_part_gps_send_sms_msj_whats & " codigo: " & codigo_gps_send_sms_msj_whats & " particion:" & particion_gps_send_sms_msj_whats & " descrip: " & descripcion_gps_send_sms_msj_whats)
                    ' Closes from the deepest recordset outwards; any of them may still refer to a
                    ' recordset from an earlier loop or group that is already closed, which the
                    ' State test skips.
                    If rs8_gps IsNot Nothing AndAlso rs8_gps.State > 0 Then rs8_gps.Close()
                    If rs2_gps IsNot Nothing AndAlso rs2_gps.State > 0 Then rs2_gps.Close()
                    If rs_evento IsNot Nothing AndAlso rs_evento.State > 0 Then rs_evento.Close()
                End Try
                Try
                    rs6_gps = New ADODB.Recordset
                    ' The SMS group list is read by group name, and each entry is again filtered
                    ' by group, recipient id and the event's tipo.
                    rs6_gps.Open(sql_cmd_gps("select * from sms_msj_group_conf where grupo = ?", rs_gps.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While rs6_gps.EOF = False
                        rs5_gps = New ADODB.Recordset
                        rs5_gps.Open(sql_cmd_gps("select * from sms_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", rs_gps.Fields("nombre").Value.ToString, rs6_gps.Fields("id").Value.ToString, tipo_gps_send_sms_msj_whats), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs5_gps.EOF = False Then
                            rs8_gps = New ADODB.Recordset
                            ' The group recipient is sent to only while the account and tag have
                            ' at least one row in the tag-level SMS table.
                            rs8_gps.Open(sql_cmd_gps("select * from sms_msj_tag_gprs_conf where cuenta = ? and tag = ?", cuenta_gps_send_sms_msj_whats, tag_gps_send_sms_msj_whats), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rs8_gps.EOF = False Then
                                sms_msj(cuenta_gps_send_sms_msj_whats, nom_cuenta_gps_send_sms_msj_whats, particion_gps_send_sms_msj_whats, tipo_gps_send_sms_msj_whats, prioridad_gps_send_sms_msj_whats, codigo_gps_send_sms_msj_whats, descripcion_gps_send_sms_msj_whats & " - (" & rs8_gps.Fields("nombre").Value.ToString & " - (" & zona_gps_send_sms_msj_whats & ")", num_part_gps_send_sms_msj_whats, rs6_gps.Fields("num_sms").Value.ToString, rs6_gps.Fields("puerto").Value.ToString, gps_google.ToString)
                            End If
                            rs8_gps.Close()
                        End If
                        rs5_gps.Close()
                        rs6_gps.MoveNext()
                    End While
                    rs6_gps.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.4 - SendSmsWhatsGroupGprs SmsGrupo" & cuenta_gps_send_sms_msj_whats & " - " & nom_cuenta_gps_send_sms_msj_whats & " num_part: " & num_part_gps_send_sms_msj_whats & " codigo: " & codigo_gps_send_sms_msj_whats & " particion:" & particion_gps_send_sms_msj_whats & " descrip: " & descripcion_gps_send_sms_msj_whats)
                    If rs8_gps IsNot Nothing AndAlso rs8_gps.State > 0 Then rs8_gps.Close()
                    If rs5_gps IsNot Nothing AndAlso rs5_gps.State > 0 Then rs5_gps.Close()
                    If rs6_gps IsNot Nothing AndAlso rs6_gps.State > 0 Then rs6_gps.Close()
                End Try
                Try
                    rs7_gps = New ADODB.Recordset
                    ' Group chat recipients use the same Telegram-then-WhatsApp flag rule as the
                    ' tag-level block.
                    rs7_gps.Open(sql_cmd_gps("select * from whats_msj_group_conf where grupo = ?", rs_gps.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While rs7_gps.EOF = False
                        Dim service As String = ""
                        If IsDBNull(rs7_gps.Fields("send_telegram").Value) = False Then
                            If rs7_gps.Fields("send_telegram").Value.ToString <> "" Then
                                If rs7_gps.Fields("send_telegram").Value.ToString = "True" Then
                                    service = "Telegram"
                                End If
                            End If
                        End If
                        If IsDBNull(rs7_gps.Fields("send_whatsapp").Value) = False Then
                            If rs7_gps.Fields("send_whatsapp").Value.ToString <> "" Then
                                If rs7_gps.Fields("send_whatsapp").Value.ToString = "True" Then
                                    service = "Whatsapp"
                                End If
                            End If
                        End If

                        rs2_evento = New ADODB.Recordset
                        rs2_evento.Open(sql_cmd_gps("select * from whats_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", rs_gps.Fields("nombre").Value.ToString, rs7_gps.Fields("id").Value.ToString, tipo_gps_send_sms_msj_whats), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs2_evento.EOF = False Then
                            rs8_gps = New ADODB.Recordset
                            ' The gate reads the tag-level chat table, and its nombre goes into
                            ' the text in place of the event's name.
                            rs8_gps.Open(sql_cmd_gps("select * from whats_msj_tag_gprs_conf where cuenta = ? and tag = ?", cuenta_gps_send_sms_msj_whats, tag_gps_send_sms_msj_whats), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rs8_gps.EOF = False Then
                                sql_cmd_gps("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_gps_send_sms_msj_whats, nom_cuenta_gps_send_sms_msj_whats, particion_gps_send_sms_msj_whats, tipo_gps_send_sms_msj_whats, prioridad_gps_send_sms_msj_whats, codigo_gps_send_sms_msj_whats, descripcion_gps_send_sms_msj_whats & " - (" & rs8_gps.Fields("nombre").Value.ToString & " - (" & zona_gps_send_sms_msj_whats & ")", num_part_gps_send_sms_msj_whats, gps_google.ToString, Format(date_log_gps_send_sms_msj_whats, "dd/MM/yyyy"), Format(time_log_gps_send_sms_msj_whats, "HH:mm:ss"), rs7_gps.Fields("num_sms").Value.ToString, service).Execute()
                                ' As in the tag-level block, the app load follows each successful
                                ' whats_msj insert, once per matching group recipient.
                                carga_db_app(codigo_gps_send_sms_msj_whats, descripcion_gps_send_sms_msj_whats, cuenta_gps_send_sms_msj_whats, nom_cuenta_gps_send_sms_msj_whats, num_part_gps_send_sms_msj_whats, particion_gps_send_sms_msj_whats, tipo_gps_send_sms_msj_whats)
                            End If
                            rs8_gps.Close()
                        End If
                        rs2_evento.Close()
                        rs7_gps.MoveNext()
                    End While
                    rs7_gps.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.4 - SendSmsWhatsGroupGprs WhatsGrupo" & cuenta_gps_send_sms_msj_whats & " - " & nom_cuenta_gps_send_sms_msj_whats & " num_part: " & num_part_gps_send_sms_msj_whats & " codigo: " & codigo_gps_send_sms_msj_whats & " particion:" & particion_gps_send_sms_msj_whats & " descrip: " & descripcion_gps_send_sms_msj_whats)
                    If rs8_gps IsNot Nothing AndAlso rs8_gps.State > 0 Then rs8_gps.Close()
                    If rs2_evento IsNot Nothing AndAlso rs2_evento.State > 0 Then rs2_evento.Close()
                    If rs7_gps IsNot Nothing AndAlso rs7_gps.State > 0 Then rs7_gps.Close()
                End Try
                ' MoveNext sits outside the three inner Trys, so the group loop moves on even when
                ' a channel of this group failed.
                rs_gps.MoveNext()
            End While
            rs_gps.Close()
        Catch ex As Exception
            Err.Clear()
            ' Reached only when the group query itself, or moving through its rows, fails; groups
            ' already handled keep their inserts.
            errors_log(ex.Message, "Servidor - Module2.4 - SendSmsWhatsGroupGprs Grupos" & cuenta_gps_send_sms_msj_whats & " - " & nom_cuenta_gps_send_sms_msj_whats & " num_part: " & num_part_gps_send_sms_msj_whats & " codigo: " & codigo_gps_send_sms_msj_whats & " particion:" & particion_gps_send_sms_msj_whats & " descrip: " & descripcion_gps_send_sms_msj_whats)
            ' The inner recordsets are left to the inner Catch blocks; only the group cursor is
            ' closed here.
            If rs_gps IsNot Nothing AndAlso rs_gps.State > 0 Then rs_gps.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Returns a command that has not been run; callers either call Execute for inserts or pass it
    ''' to Recordset.Open, which then uses its connection. The number of ? markers must match the
    ''' number of values, since they bind by position.
    ''' </summary>
    Private Function sql_cmd_gps(sql As String, ParamArray valores() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        ' Every command made here shares dbs, so all reads and inserts of one event go through
        ' that one connection.
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As Object In valores
            ' Nothing and DBNull both become an empty string, and every other value goes through
            ' CStr, so numbers and dates are sent as text.
            Dim texto As String = If(valor Is Nothing OrElse IsDBNull(valor), "", CStr(valor))
            ' Parameters are unnamed and bound in order; the size is the text length with a floor
            ' of 1, so "Panic" gets 5 and an empty string still gets a size of 1.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), texto))
        Next
        Return cmd
    End Function

End Module
