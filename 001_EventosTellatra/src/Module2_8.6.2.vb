' Turns one GPS-tagged event into notification work. It queues email and WhatsApp/Telegram rows in
' the database and hands SMS sends to sms_msj, first for recipients set up directly on the account
' and tag, then for recipients of each group row returned for the account. The caller packs the
' event into a positional array, and the date, hour and map link are computed once before any
' channel runs. Each channel sits in its own Try block, so a database error is logged through
' errors_log and the later channels still run. A recipient is used only when a matching row exists
' in the channel's *_tipo table for the event's tipo.
Partial Module Module2_8

    ''' <summary>
    ''' Converts any value to text and doubles each single quote so it can sit between the quotes of
    ''' the SQL strings below, for example O'Neil becomes O''Neil. A Nothing value converts to an
    ''' empty string.
    ''' </summary>
    Private Function sql_txt(ByVal valor As Object) As String
        Return Convert.ToString(valor).Replace("'", "''")
    End Function

    ''' <summary>
    ''' The parameter has no declared type, so the element reads below are late-bound. At least 15
    ''' elements are read by fixed index, so callers must keep this order.
    ''' </summary>
    Private Sub send_sms_msj_whats_group_gps(ByVal array_send_sms_msj_whats_gps_m8)
        ' Index 0 is the account, which keys every tag lookup and the group membership query
        ' below.
        Dim var_cuenta = array_send_sms_msj_whats_gps_m8(0)
        ' Index 1 is written as num_part in every queued row and passed to sms_msj and
        ' carga_db_app.
        Dim var_tecnico = array_send_sms_msj_whats_gps_m8(1)
        Dim var_nom_cuenta = array_send_sms_msj_whats_gps_m8(2)
        ' Index 3 picks which per-tag configuration rows apply to this account.
        Dim var_tag = array_send_sms_msj_whats_gps_m8(3)
        ' The coordinates are only used together; see the check that builds the map link.
        Dim var_lat = array_send_sms_msj_whats_gps_m8(4)
        Dim var_lng = array_send_sms_msj_whats_gps_m8(5)
        Dim var_cod_abre = array_send_sms_msj_whats_gps_m8(6)
        Dim var_cod_cierra = array_send_sms_msj_whats_gps_m8(7)
        ' tipo is the event type that each recipient must have enabled in the matching *_tipo
        ' table.
        Dim var_tipo = array_send_sms_msj_whats_gps_m8(8)
        Dim var_prioridad = array_send_sms_msj_whats_gps_m8(9)
        Dim var_codigo = array_send_sms_msj_whats_gps_m8(10)
        Dim var_evento = array_send_sms_msj_whats_gps_m8(11)
        Dim var_particion = array_send_sms_msj_whats_gps_m8(12)
        Dim var_nom_nivel = array_send_sms_msj_whats_gps_m8(13)
        ' descripcion appears only in direct-tag messages. Group messages put the tag
        ' configuration's nombre in its place.
        Dim var_descripcion = array_send_sms_msj_whats_gps_m8(14)
        ' These recordsets are reused across all sections. Each Catch closes one only if its State
        ' shows it is still open.
        Dim rs As ADODB.Recordset, rs_b As ADODB.Recordset, rstmp As ADODB.Recordset, rs_c As ADODB.Recordset
        ' Both stay empty unless both coordinates are present, and the empty URL is still written
        ' to the url column.
        Dim var_url_lat_lng = ""
        Dim var_msj_map = ""
        Dim rs_b_sms As ADODB.Recordset, rstmp_sms As ADODB.Recordset, rstmp_whats As ADODB.Recordset, rs_tag As ADODB.Recordset

        'fecha y hora servidor
        Dim dt_now = Now
        ' Taken from a single Now value, so every row and SMS for this event carries the same date
        ' and hour. The UTC round trip lands back on local time, and the values are later
        ' formatted as dd/MM/yyyy and HH:mm:ss.
        Dim fecha As Date = dt_now.ToUniversalTime.ToLocalTime
        Dim hora_n As Date = dt_now.ToUniversalTime.ToLocalTime

        ' If either coordinate is empty, no map link is built.
        If var_lat <> "" And var_lng <> "" Then
            var_msj_map = borra_space(var_lat & "," & var_lng)
            ' EscapeDataString percent-encodes the joined pair. For example, if borra_space leaves
            ' 19.4,-99.1 as is, the q parameter becomes 19.4%2C-99.1.
            var_url_lat_lng = "https://www.google.com/maps?q=" & Uri.EscapeDataString(var_msj_map).ToString
        End If

        ' Direct email recipients: each row of correos_tag_gprs_conf for this account and tag is
        ' one address, taken from its mail column.
        Try
            rstmp = New ADODB.Recordset
            rstmp.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_txt(var_cuenta) & "' and tag = '" & sql_txt(var_tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While rstmp.EOF = False
                rs_b = New ADODB.Recordset
                ' Only recipient ids with a row for this tag and event tipo are queued. Just EOF
                ' is tested, so several matching rows still give one insert.
                rs_b.Open("select * from correos_tag_gprs_tipo where tag = '" & sql_txt(var_tag) & "' and id_mail = '" & sql_txt(rstmp("id").Value.ToString) & "' and tipo = '" & sql_txt(var_tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_b.EOF = False Then
                    ' Queues an email row rather than sending it. The description is built as
                    ' evento - descripcion - (nom_nivel), for example Alarma - Puerta - (Alto).
                    dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_txt(var_cuenta) & "','" & sql_txt(var_nom_cuenta) & "','" & sql_txt(var_particion) & "','" & sql_txt(var_tipo) & "','" & sql_txt(var_prioridad) & "','" & sql_txt(var_codigo) & "','" & sql_txt(var_evento) & " - " & sql_txt(var_descripcion) & " - (" & sql_txt(var_nom_nivel) & ")" & "','" & sql_txt(var_tecnico) & "','" & sql_txt(var_url_lat_lng.ToString) & "','" & sql_txt(rstmp("mail").Value.ToString) & "','" & Format(fecha, "dd/MM/yyyy") & "','" & Format(hora_n, "HH:mm:ss") & "')")
                End If
                rs_b.Close()
                rstmp.MoveNext()
            End While
            rstmp.Close()
        Catch ex As Exception
            ' Clears the VB Err object and logs the account and event context. It then closes only
            ' recordsets that are still open, so cleanup does not raise again. An error ends the
            ' direct email pass, but the SMS pass still runs.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.8 - SendSmsWhatsGroupGprs Correo" & var_cuenta & " - " & var_nom_cuenta & " num_part: " & var_tecnico & " codigo: " & var_codigo & " particion:" & var_particion & " descrip: " & var_evento)
            If rs_b IsNot Nothing AndAlso rs_b.State > 0 Then rs_b.Close()
            If rstmp IsNot Nothing AndAlso rstmp.State > 0 Then rstmp.Close()
        End Try

        ' Direct SMS recipients follow the same conf/tipo pairing as email, keyed by id_sms
        ' instead of id_mail.
        Try
            rstmp_sms = New ADODB.Recordset
            rstmp_sms.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_txt(var_cuenta) & "' and tag = '" & sql_txt(var_tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While rstmp_sms.EOF = False
                rs_b_sms = New ADODB.Recordset
                rs_b_sms.Open("select * from sms_msj_tag_gprs_tipo where tag = '" & sql_txt(var_tag) & "' and id_sms = '" & sql_txt(rstmp_sms("id").Value.ToString) & "' and tipo = '" & sql_txt(var_tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_b_sms.EOF = False Then
                    ' The SMS goes to sms_msj with the recipient's num_sms and puerto. Its text is
                    ' evento - (descripcion - (nom_nivel), for example Alarma - (Puerta - (Alto).
                    sms_msj(var_cuenta, var_nom_cuenta, var_particion, var_tipo, var_prioridad, var_codigo, var_evento & " - (" & var_descripcion & " - (" & var_nom_nivel & ")", var_tecnico, rstmp_sms("num_sms").Value.ToString, rstmp_sms("puerto").Value.ToString, var_url_lat_lng.ToString)
                End If
                rs_b_sms.Close()
                rstmp_sms.MoveNext()
            End While
            rstmp_sms.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.8 - SendSmsWhatsGroupGprs SMS" & var_cuenta & " - " & var_nom_cuenta & " num_part: " & var_tecnico & " codigo: " & var_codigo & " particion:" & var_particion & " descrip: " & var_evento)
            If rs_b_sms IsNot Nothing AndAlso rs_b_sms.State > 0 Then rs_b_sms.Close()
            If rstmp_sms IsNot Nothing AndAlso rstmp_sms.State > 0 Then rstmp_sms.Close()
        End Try

        ' Direct chat recipients: each configuration row can flag Telegram, WhatsApp or both.
        Try
            rstmp_whats = New ADODB.Recordset
            rstmp_whats.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_txt(var_cuenta) & "' and tag = '" & sql_txt(var_tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While rstmp_whats.EOF = False
                ' Reset for each recipient row. It stays empty when neither flag reads True, and
                ' the empty value is still stored in the service column.
                Dim var_servicio = ""
                If IsDBNull(rstmp_whats("send_telegram").Value) = False AndAlso rstmp_whats("send_telegram").Value.ToString <> "" Then
                    If rstmp_whats("send_telegram").Value.ToString = "True" Then
                        var_servicio = "Telegram"
                    End If
                End If

                ' Checked after Telegram, so a row with both flags True is queued as Whatsapp.
                If IsDBNull(rstmp_whats("send_whatsapp").Value) = False AndAlso rstmp_whats("send_whatsapp").Value.ToString <> "" Then
                    If rstmp_whats("send_whatsapp").Value.ToString = "True" Then
                        var_servicio = "Whatsapp"
                    End If
                End If

                rs_c = New ADODB.Recordset
                rs_c.Open("select * from whats_msj_tag_gprs_tipo where tag = '" & sql_txt(var_tag) & "' and id_sms = '" & sql_txt(rstmp_whats("id").Value.ToString) & "' and tipo = '" & sql_txt(var_tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_c.EOF = False Then
                    ' Queues a whats_msj row with the recipient number in num_sms1 and the chosen
                    ' service. carga_db_app then runs once for each row queued here.
                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_txt(var_cuenta) & "','" & sql_txt(var_nom_cuenta) & "','" & sql_txt(var_particion) & "','" & sql_txt(var_tipo) & "','" & sql_txt(var_prioridad) & "','" & sql_txt(var_codigo) & "','" & sql_txt(var_evento) & " - (" & sql_txt(var_descripcion) & " - (" & sql_txt(var_nom_nivel) & ")" & "','" & sql_txt(var_tecnico) & "','" & sql_txt(var_url_lat_lng.ToString) & "','" & Format(fecha, "dd/MM/yyyy") & "','" & Format(hora_n, "HH:mm:ss") & "','" & sql_txt(rstmp_whats("num_sms").Value.ToString) & "','" & var_servicio & "')")

                    carga_db_app(var_codigo, var_evento, var_cuenta, var_nom_cuenta, var_tecnico, var_particion, var_tipo)
                End If
                rs_c.Close()
                rstmp_whats.MoveNext()
            End While
            rstmp_whats.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.8 - SendSmsWhatsGroupGprs Whats" & var_cuenta & " - " & var_nom_cuenta & " num_part: " & var_tecnico & " codigo: " & var_codigo & " particion:" & var_particion & " descrip: " & var_evento)
            If rs_c IsNot Nothing AndAlso rs_c.State > 0 Then rs_c.Close()
            If rstmp_whats IsNot Nothing AndAlso rstmp_whats.State > 0 Then rstmp_whats.Close()
        End Try

        'Grupos
        Try
            ' Group pass: the same three channels are repeated for every group the account belongs
            ' to.
            rs = New ADODB.Recordset
            ' Joins the grupos1 membership rows whose cuenta_mst is this account to grupos by id.
            ' Each returned row's nombre keys that group's configuration lookups.
            rs.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & sql_txt(var_cuenta) & "' and grupos1.id_grupo =  grupos.id", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While rs.EOF = False

                'correos eventos
                Try
                    ' Each channel has its own inner Try, so a failure is logged and the loop
                    ' moves on to the next channel and the next group.
                    rstmp = New ADODB.Recordset
                    rstmp.Open("select * from correos_group_conf where grupo = '" & sql_txt(rs("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While rstmp.EOF = False
                        rs_b = New ADODB.Recordset
                        ' A group recipient also needs a tipo row for this group, its id_mail and
                        ' the event tipo.
                        rs_b.Open("select * from correos_group_tipo where grupo = '" & sql_txt(rs("nombre").Value.ToString) & "' and id_mail = '" & sql_txt(rstmp("id").Value.ToString) & "' and tipo = '" & sql_txt(var_tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_b.EOF = False Then
                            rs_tag = New ADODB.Recordset
                            ' The group email is queued only when the account also has at least
                            ' one direct email configuration row for this tag. Only the first such
                            ' row is read, and its nombre replaces descripcion in the text.
                            rs_tag.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_txt(var_cuenta) & "' and tag = '" & sql_txt(var_tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rs_tag.EOF = False Then
                                dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_txt(var_cuenta) & "','" & sql_txt(var_nom_cuenta) & "','" & sql_txt(var_particion) & "','" & sql_txt(var_tipo) & "','" & sql_txt(var_prioridad) & "','" & sql_txt(var_codigo) & "','" & sql_txt(var_evento) & " - " & sql_txt(rs_tag("nombre").Value.ToString) & " - (" & sql_txt(var_nom_nivel) & ")" & "','" & sql_txt(var_tecnico) & "','" & sql_txt(var_url_lat_lng.ToString) & "','" & sql_txt(rstmp("mail").Value.ToString) & "','" & Format(fecha, "dd/MM/yyyy") & "','" & Format(hora_n, "HH:mm:ss") & "')")
                            End If
                            ' Closed inside the matching branch because it is opened again for
                            ' every qualifying recipient.
                            rs_tag.Close()
                        End If
                        rs_b.Close()

                        rstmp.MoveNext()
                    End While
                    rstmp.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.8 - SendSmsWhatsGroupGprs CorreoGrupo" & var_cuenta & " - " & var_nom_cuenta & " num_part: " & var_tecnico & " codigo: " & var_codigo & " particion:" & var_particion & " descrip: " & var_evento)
                    If rs_tag IsNot Nothing AndAlso rs_tag.State > 0 Then rs_tag.Close()
                    If rs_b IsNot Nothing AndAlso rs_b.State > 0 Then rs_b.Close()
                    If rstmp IsNot Nothing AndAlso rstmp.State > 0 Then rstmp.Close()
                End Try

                'sms_msj
                Try
                    rstmp_sms = New ADODB.Recordset
                    ' Group SMS recipients come from sms_msj_group_conf by group name and need a
                    ' matching sms_msj_group_tipo row.
                    rstmp_sms.Open("select * from sms_msj_group_conf where grupo = '" & sql_txt(rs("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While rstmp_sms.EOF = False
                        rs_b_sms = New ADODB.Recordset
                        rs_b_sms.Open("select * from sms_msj_group_tipo where grupo = '" & sql_txt(rs("nombre").Value.ToString) & "' and id_sms = '" & sql_txt(rstmp_sms("id").Value.ToString) & "' and tipo = '" & sql_txt(var_tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_b_sms.EOF = False Then
                            rs_tag = New ADODB.Recordset
                            ' Requires a direct SMS configuration row for this account and tag.
                            ' The first row's nombre goes into the message text.
                            rs_tag.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_txt(var_cuenta) & "' and tag = '" & sql_txt(var_tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rs_tag.EOF = False Then
                                ' Sent to this group recipient's own num_sms and puerto, not to
                                ' those of the direct tag row.
                                sms_msj(var_cuenta, var_nom_cuenta, var_particion, var_tipo, var_prioridad, var_codigo, var_evento & " - (" & rs_tag("nombre").Value.ToString & " - (" & var_nom_nivel & ")", var_tecnico, rstmp_sms("num_sms").Value.ToString, rstmp_sms("puerto").Value.ToString, var_url_lat_lng.ToString)
                            End If
                            rs_tag.Close()
                        End If
                        rs_b_sms.Close()

                        rstmp_sms.MoveNext()
                    End While
                    rstmp_sms.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.8 - SendSmsWhatsGroupGprs SmsGrupo" & var_cuenta & " - " & var_nom_cuenta & " num_part: " & var_tecnico & " codigo: " & var_codigo & " particion:" & var_particion & " descrip: " & var_evento)
                    If rs_tag IsNot Nothing AndAlso rs_tag.State > 0 Then rs_tag.Close()
                    If rs_b_sms IsNot Nothing AndAlso rs_b_sms.State > 0 Then rs_b_sms.Close()
                    If rstmp_sms IsNot Nothing AndAlso rstmp_sms.State > 0 Then rstmp_sms.Close()
                End Try
                'whastsapp
                Try
                    rstmp_whats = New ADODB.Recordset
                    rstmp_whats.Open("select * from whats_msj_group_conf where grupo = '" & sql_txt(rs("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While rstmp_whats.EOF = False
                        ' Same service choice as the direct pass: empty by default, and Whatsapp
                        ' overrides Telegram when both are True.
                        Dim var_servicio = ""
                        If IsDBNull(rstmp_whats("send_telegram").Value) = False AndAlso rstmp_whats("send_telegram").Value.ToString <> "" Then
                            If rstmp_whats("send_telegram").Value.ToString = "True" Then
                                var_servicio = "Telegram"
                            End If
                        End If

                        If IsDBNull(rstmp_whats("send_whatsapp").Value) = False AndAlso rstmp_whats("send_whatsapp").Value.ToString <> "" Then
                            If rstmp_whats("send_whatsapp").Value.ToString = "True" Then
                                var_servicio = "Whatsapp"
                            End If
                        End If

                        rs_c = New ADODB.Recordset
                        ' The group chat tipo match uses id_sms, like the direct chat table.
                        rs_c.Open("select * from whats_msj_group_tipo where grupo = '" & sql_txt(rs("nombre").Value.ToString) & "' and id_sms = '" & sql_txt(rstmp_whats("id").Value.ToString) & "' and tipo = '" & sql_txt(var_tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_c.EOF = False Then
                            rs_tag = New ADODB.Recordset
                            ' Requires a direct chat configuration row for this account and tag.
                            ' The first row's nombre fills the description.
                            rs_tag.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_txt(var_cuenta) & "' and tag = '" & sql_txt(var_tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rs_tag.EOF = False Then
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_txt(var_cuenta) & "','" & sql_txt(var_nom_cuenta) & "','" & sql_txt(var_particion) & "','" & sql_txt(var_tipo) & "','" & sql_txt(var_prioridad) & "','" & sql_txt(var_codigo) & "','" & sql_txt(var_evento) & " - (" & sql_txt(rs_tag("nombre").Value.ToString) & " - (" & sql_txt(var_nom_nivel) & ")" & "','" & sql_txt(var_tecnico) & "','" & sql_txt(var_url_lat_lng.ToString) & "','" & Format(fecha, "dd/MM/yyyy") & "','" & Format(hora_n, "HH:mm:ss") & "','" & sql_txt(rstmp_whats("num_sms").Value.ToString) & "','" & var_servicio & "')")

                                ' Runs once for each group chat row queued, just as in the direct
                                ' pass.
                                carga_db_app(var_codigo, var_evento, var_cuenta, var_nom_cuenta, var_tecnico, var_particion, var_tipo)
                            End If
                            rs_tag.Close()
                        End If
                        rs_c.Close()

                        rstmp_whats.MoveNext()
                    End While
                    rstmp_whats.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.8 - SendSmsWhatsGroupGprs WhatsGrupo" & var_cuenta & " - " & var_nom_cuenta & " num_part: " & var_tecnico & " codigo: " & var_codigo & " particion:" & var_particion & " descrip: " & var_evento)
                    If rs_tag IsNot Nothing AndAlso rs_tag.State > 0 Then rs_tag.Close()
                    If rs_c IsNot Nothing AndAlso rs_c.State > 0 Then rs_c.Close()
                    If rstmp_whats IsNot Nothing AndAlso rstmp_whats.State > 0 Then rstmp_whats.Close()
                End Try

                ' Moves to the next group only after all three channel blocks have run, each
                ' having handled its own errors.
                rs.MoveNext()
            End While
            rs.Close()
        Catch ex As Exception
            Err.Clear()
            ' Reached when the membership query or the group loop's own navigation fails. Any
            ' groups not yet processed are then skipped.
            errors_log(ex.Message, "Servidor - Module2.8 - SendSmsWhatsGroupGprs Grupos" & var_cuenta & " - " & var_nom_cuenta & " num_part: " & var_tecnico & " codigo: " & var_codigo & " particion:" & var_particion & " descrip: " & var_evento)
            If rs IsNot Nothing AndAlso rs.State > 0 Then rs.Close()
        End Try

    End Sub

End Module
