' Fans out one GPS-tagged event to every notification channel configured for it, reading recipient
' tables and either queuing rows or calling sms_msj. The single Object array argument is unpacked
' by position, a map link is built from the coordinates, and one timestamp is taken so each queued
' row carries the same date and hour. Recipients linked directly to the account and tag are
' handled first for e-mail, SMS and messaging, then the same three channels for each group the
' account belongs to. Every channel block has its own Try, so a failure is logged through
' errors_log and the following block still runs. sql_txt_gps prepares each value placed in SQL
' text.
Partial Module Module2_1
    ''' <summary>
    ''' Expects an array of at least 15 items in the order listed below; the unpacking happens
    ''' before any Try block, so a short or non-array argument throws straight to the caller. Items
    ''' stay typed Object and become text only when concatenated or passed through sql_txt_gps.
    ''' </summary>
    Private Sub send_sms_msj_whats_group_gps(ByVal array_send_sms_msj_whats_gps_m1 As Object)


        'array_send_sms_msj_whats_gps_m1 = {cuenta, num_part, group_nom, tag, latitud, longitud, gmaps1, usuario_alert, event_qualifier, prioridad, codigo, descrip, particion, particion_desc, zona}
        Dim cuenta As Object = array_send_sms_msj_whats_gps_m1(0)
        Dim num_part As Object = array_send_sms_msj_whats_gps_m1(1)
        Dim group_nom As Object = array_send_sms_msj_whats_gps_m1(2)
        Dim tag As Object = array_send_sms_msj_whats_gps_m1(3)
        Dim latitud As Object = array_send_sms_msj_whats_gps_m1(4)
        Dim longitud As Object = array_send_sms_msj_whats_gps_m1(5)
        Dim gmaps1 As Object = array_send_sms_msj_whats_gps_m1(6)
        Dim usuario_alert As Object = array_send_sms_msj_whats_gps_m1(7)
        Dim event_qualifier As Object = array_send_sms_msj_whats_gps_m1(8)
        Dim prioridad As Object = array_send_sms_msj_whats_gps_m1(9)
        Dim codigo As Object = array_send_sms_msj_whats_gps_m1(10)
        Dim descrip As Object = array_send_sms_msj_whats_gps_m1(11)
        Dim particion As Object = array_send_sms_msj_whats_gps_m1(12)
        Dim particion_desc As Object = array_send_sms_msj_whats_gps_m1(13)
        Dim zona As Object = array_send_sms_msj_whats_gps_m1(14)

        ' These recordset variables are reused by the direct blocks and the group blocks; each
        ' Catch closes only those whose State is above zero (adStateClosed is 0), so a recordset
        ' already closed or never opened is left alone.
        Dim rs_correo_tipo As ADODB.Recordset

        Dim rs_correo_g As ADODB.Recordset
        Dim rs_sms_m As ADODB.Recordset


        Dim rs_whats_m As ADODB.Recordset

        Dim gmaps As String = ""
        Dim gmaps1_temp2 As String = ""

        Dim rs As ADODB.Recordset

        Dim rs_tag_conf As ADODB.Recordset = Nothing

        Dim rs_msj_sms_tag_gprs_tipo As ADODB.Recordset

        Dim rs_msj_whats_tag_gprs_tipo As ADODB.Recordset


        ' Now is read a single time so every row queued by this call, across all channels and
        ' groups, gets identical fecha and hora values; the Format patterns below split that
        ' instant into dd/MM/yyyy and HH:mm:ss text.
        Dim timeUtc As DateTime = Now
        Dim date_sql As Date
        Dim hour_sql As Date

        ' Convierte toda la fecha actual a UTC
        timeUtc = timeUtc.ToUniversalTime
        ' Converting to UTC and back again gives local time once more.
        date_sql = timeUtc.ToLocalTime

        ' The hour comes from the same read of Now as the date.
        hour_sql = timeUtc.ToLocalTime


        If (latitud <> "") And (longitud <> "") Then
            gmaps1_temp2 = borra_space(latitud & "," & longitud)
            gmaps = String.Concat("https://www.google.com/maps?q=", Uri.EscapeDataString(gmaps1_temp2).ToString)
        End If

        'CORREOS
        Try
            ' Rows of correos_tag_gprs_conf for this account and tag are candidate addresses; an
            ' address gets a queued correos entry only when correos_tag_gprs_tipo links its id to
            ' this event_qualifier, so each address receives only the event types listed for it.
            rs_correo_g = New ADODB.RecordsetClass
            ' Any exception skips the rest of the tag e-mail recipients.
            rs_correo_g.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_txt_gps(cuenta) & "' and tag = '" & sql_txt_gps(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not rs_correo_g.EOF
                rs_correo_tipo = New ADODB.RecordsetClass
                rs_correo_tipo.Open("select * from correos_tag_gprs_tipo where tag = '" & sql_txt_gps(tag) & "' and id_mail = '" & sql_txt_gps(rs_correo_g.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt_gps(event_qualifier) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs_correo_tipo.EOF Then
                    ' Queues one correos row per matching address rather than sending anything
                    ' here; descripcion joins descrip, zona and particion_desc, e.g. "Panico",
                    ' "Z1" and "Casa" give "Panico - Z1 - (Casa)". Each piece goes through
                    ' sql_txt_gps separately, so embedded quotes are doubled.
                    dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_txt_gps(cuenta) & "','" & sql_txt_gps(group_nom) & "','" & sql_txt_gps(particion) & "','" & sql_txt_gps(event_qualifier) & "','" & sql_txt_gps(prioridad) & "','" & sql_txt_gps(codigo) & "','" & sql_txt_gps(descrip) & " - " & sql_txt_gps(zona) & " - (" & sql_txt_gps(particion_desc) & ")" & "','" & sql_txt_gps(num_part) & "','" & sql_txt_gps(gmaps.ToString) & "','" & sql_txt_gps(rs_correo_g.Fields("mail").Value.ToString) & "','" & Format(date_sql, "dd/MM/yyyy") & "','" & Format(hour_sql, "HH:mm:ss") & "')", , ADODB.CommandTypeEnum.adCmdText)
                End If
                ' The type recordset is opened and closed once per address, and MoveNext comes
                ' last so the loop reaches EOF whether or not a type matched.
                rs_correo_tipo.Close()
                rs_correo_g.MoveNext()
            Loop
            rs_correo_g.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.1 - SendSmsWhatsGroupGprs Correo" & cuenta & " - " & group_nom & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            ' Closes whichever of the two recordsets was still open when the exception was thrown,
            ' before the SMS block reuses these variables.
            If rs_correo_tipo IsNot Nothing AndAlso rs_correo_tipo.State > 0 Then rs_correo_tipo.Close()
            If rs_correo_g IsNot Nothing AndAlso rs_correo_g.State > 0 Then rs_correo_g.Close()
        End Try

        'SMS
        Try
            rs_sms_m = New ADODB.RecordsetClass
            ' Same account-and-tag filter plus per-recipient type check as the e-mail block, but a
            ' match calls sms_msj with the row's num_sms and puerto instead of inserting a row
            ' here.
            rs_sms_m.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_txt_gps(cuenta) & "' and tag = '" & sql_txt_gps(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not rs_sms_m.EOF
                rs_msj_sms_tag_gprs_tipo = New ADODB.RecordsetClass
                rs_msj_sms_tag_gprs_tipo.Open("select * from sms_msj_tag_gprs_tipo where tag = '" & sql_txt_gps(tag) & "' and id_sms = '" & sql_txt_gps(rs_sms_m.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt_gps(event_qualifier) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs_msj_sms_tag_gprs_tipo.EOF Then
                    ' Values here go to sms_msj as they are, not through sql_txt_gps, and the
                    ' description takes the layout descrip - (zona - (particion_desc).
                    sms_msj(cuenta, group_nom, particion, event_qualifier, prioridad, codigo, descrip & " - (" & zona & " - (" & particion_desc & ")", num_part, rs_sms_m.Fields("num_sms").Value.ToString, rs_sms_m.Fields("puerto").Value.ToString, gmaps.ToString)
                End If
                rs_msj_sms_tag_gprs_tipo.Close()
                rs_sms_m.MoveNext()
            Loop
            rs_sms_m.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.1 - SendSmsWhatsGroupGprs SMS" & cuenta & " - " & group_nom & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            If rs_msj_sms_tag_gprs_tipo IsNot Nothing AndAlso rs_msj_sms_tag_gprs_tipo.State > 0 Then rs_msj_sms_tag_gprs_tipo.Close()
            If rs_sms_m IsNot Nothing AndAlso rs_sms_m.State > 0 Then rs_sms_m.Close()
        End Try


        'WHATSAPP
        Try
            rs_whats_m = New ADODB.RecordsetClass
            rs_whats_m.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_txt_gps(cuenta) & "' and tag = '" & sql_txt_gps(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not rs_whats_m.EOF
                ' send_service is reset for each recipient row. Each flag counts only when its
                ' text is exactly "True", which is how a boolean field converts with ToString;
                ' when both flags are set the later Whatsapp check wins, and when neither is set
                ' an empty service is stored.
                Dim send_service As String = ""
                If (Not IsDBNull(rs_whats_m.Fields("send_telegram").Value)) Then
                    If (rs_whats_m.Fields("send_telegram").Value.ToString <> "") Then
                        If (rs_whats_m.Fields("send_telegram").Value.ToString = "True") Then
                            send_service = "Telegram"
                        End If
                    End If
                End If
                If (Not IsDBNull(rs_whats_m.Fields("send_whatsapp").Value)) Then
                    If (rs_whats_m.Fields("send_whatsapp").Value.ToString <> "") Then
                        If (rs_whats_m.Fields("send_whatsapp").Value.ToString = "True") Then
                            send_service = "Whatsapp"
                        End If
                    End If
                End If
                rs_msj_whats_tag_gprs_tipo = New ADODB.RecordsetClass
                ' The type table is keyed by id_sms in this messaging block too; a match inserts
                ' one whats_msj row carrying the recipient number in num_sms1 and the selected
                ' service.
                rs_msj_whats_tag_gprs_tipo.Open("select * from whats_msj_tag_gprs_tipo where tag = '" & sql_txt_gps(tag) & "' and id_sms = '" & sql_txt_gps(rs_whats_m.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt_gps(event_qualifier) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs_msj_whats_tag_gprs_tipo.EOF Then
                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_txt_gps(cuenta) & "','" & sql_txt_gps(group_nom) & "','" & sql_txt_gps(particion) & "','" & sql_txt_gps(event_qualifier) & "','" & sql_txt_gps(prioridad) & "','" & sql_txt_gps(codigo) & "','" & sql_txt_gps(descrip) & " - (" & sql_txt_gps(zona) & " - (" & sql_txt_gps(particion_desc) & ")" & "','" & sql_txt_gps(num_part) & "','" & sql_txt_gps(gmaps.ToString) & "','" & Format(date_sql, "dd/MM/yyyy") & "','" & Format(hour_sql, "HH:mm:ss") & "','" & sql_txt_gps(rs_whats_m.Fields("num_sms").Value.ToString) & "','" & send_service & "')", , ADODB.CommandTypeEnum.adCmdText)
                    ' carga_db_app runs once per inserted whats_msj row, so two matching
                    ' recipients call it twice with identical event data.
                    carga_db_app(codigo, descrip, cuenta, group_nom, num_part, particion, event_qualifier)
                End If
                rs_msj_whats_tag_gprs_tipo.Close()
                rs_whats_m.MoveNext()
            Loop
            rs_whats_m.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.1 - SendSmsWhatsGroupGprs Whats" & cuenta & " - " & group_nom & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            If rs_msj_whats_tag_gprs_tipo IsNot Nothing AndAlso rs_msj_whats_tag_gprs_tipo.State > 0 Then rs_msj_whats_tag_gprs_tipo.Close()
            If rs_whats_m IsNot Nothing AndAlso rs_whats_m.State > 0 Then rs_whats_m.Close()
        End Try


        '-----------------------------------------------------------------------------------------
        'CORREOS, SMS Y WHATSAPP GRUPOS
        Try
            rs = New ADODB.RecordsetClass
            ' Each joined row is one group whose grupos1 entry names this account in cuenta_mst;
            ' the group's nombre then keys the group config and type tables in all three inner
            ' blocks.
            rs.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & sql_txt_gps(cuenta) & "' and grupos1.id_grupo =  grupos.id", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not rs.EOF
                'CORREOS
                Try
                    ' Each inner channel block has its own Try, so a failure for one group and
                    ' channel is logged and the loop carries on with the next channel and the next
                    ' group; the outer Catch only sees failures of the group query itself or its
                    ' MoveNext.
                    rs_correo_g = New ADODB.RecordsetClass
                    rs_correo_g.Open("select * from correos_group_conf where grupo = '" & sql_txt_gps(rs.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While Not rs_correo_g.EOF
                        rs_correo_tipo = New ADODB.RecordsetClass
                        rs_correo_tipo.Open("select * from correos_group_tipo where grupo = '" & sql_txt_gps(rs.Fields("nombre").Value.ToString) & "' and id_mail = '" & sql_txt_gps(rs_correo_g.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt_gps(event_qualifier) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rs_correo_tipo.EOF Then
                            rs_tag_conf = New ADODB.RecordsetClass
                            ' A group address is used only if the account and tag also have at
                            ' least one row in the direct e-mail config; the first such row's
                            ' nombre replaces zona in the description, e.g. "Panico - Unidad 5 -
                            ' (Casa)". This recordset is reopened for every matching group
                            ' address.
                            rs_tag_conf.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_txt_gps(cuenta) & "' and tag = '" & sql_txt_gps(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not rs_tag_conf.EOF Then
                                dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_txt_gps(cuenta) & "','" & sql_txt_gps(group_nom) & "','" & sql_txt_gps(particion) & "','" & sql_txt_gps(event_qualifier) & "','" & sql_txt_gps(prioridad) & "','" & sql_txt_gps(codigo) & "','" & sql_txt_gps(descrip) & " - " & sql_txt_gps(rs_tag_conf.Fields("nombre").Value.ToString) & " - (" & sql_txt_gps(particion_desc) & ")" & "','" & sql_txt_gps(num_part) & "','" & sql_txt_gps(gmaps.ToString) & "','" & sql_txt_gps(rs_correo_g.Fields("mail").Value.ToString) & "','" & Format(date_sql, "dd/MM/yyyy") & "','" & Format(hour_sql, "HH:mm:ss") & "')", , ADODB.CommandTypeEnum.adCmdText)
                            End If
                            rs_tag_conf.Close()
                        End If
                        rs_correo_tipo.Close()
                        rs_correo_g.MoveNext()
                    Loop
                    rs_correo_g.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.1 - SendSmsWhatsGroupGprs CorreoGrupo" & cuenta & " - " & group_nom & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rs_tag_conf IsNot Nothing AndAlso rs_tag_conf.State > 0 Then rs_tag_conf.Close()
                    If rs_correo_tipo IsNot Nothing AndAlso rs_correo_tipo.State > 0 Then rs_correo_tipo.Close()
                    If rs_correo_g IsNot Nothing AndAlso rs_correo_g.State > 0 Then rs_correo_g.Close()
                End Try
                'SMS
                Try
                    rs_sms_m = New ADODB.RecordsetClass
                    rs_sms_m.Open("select * from sms_msj_group_conf where grupo = '" & sql_txt_gps(rs.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While Not rs_sms_m.EOF
                        rs_msj_sms_tag_gprs_tipo = New ADODB.RecordsetClass
                        rs_msj_sms_tag_gprs_tipo.Open("select * from sms_msj_group_tipo where grupo = '" & sql_txt_gps(rs.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_txt_gps(rs_sms_m.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt_gps(event_qualifier) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rs_msj_sms_tag_gprs_tipo.EOF Then
                            rs_tag_conf = New ADODB.RecordsetClass
                            ' Same gate as the group e-mail block, against sms_msj_tag_gprs_conf:
                            ' with no direct SMS row for this account and tag, no group SMS is
                            ' sent, and the first row's nombre takes the place of zona.
                            rs_tag_conf.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_txt_gps(cuenta) & "' and tag = '" & sql_txt_gps(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not rs_tag_conf.EOF Then
                                sms_msj(cuenta, group_nom, particion, event_qualifier, prioridad, codigo, descrip & " - (" & rs_tag_conf.Fields("nombre").Value.ToString & " - (" & particion_desc & ")", num_part, rs_sms_m.Fields("num_sms").Value.ToString, rs_sms_m.Fields("puerto").Value.ToString, gmaps.ToString)
                            End If
                            rs_tag_conf.Close()
                        End If
                        rs_msj_sms_tag_gprs_tipo.Close()
                        rs_sms_m.MoveNext()
                    Loop
                    rs_sms_m.Close()
                    'SMS Grupos End
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.1 - SendSmsWhatsGroupGprs SmsGrupo" & cuenta & " - " & group_nom & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rs_tag_conf IsNot Nothing AndAlso rs_tag_conf.State > 0 Then rs_tag_conf.Close()
                    If rs_msj_sms_tag_gprs_tipo IsNot Nothing AndAlso rs_msj_sms_tag_gprs_tipo.State > 0 Then rs_msj_sms_tag_gprs_tipo.Close()
                    If rs_sms_m IsNot Nothing AndAlso rs_sms_m.State > 0 Then rs_sms_m.Close()
                End Try
                'WHATSAPP
                Try
                    rs_whats_m = New ADODB.RecordsetClass
                    rs_whats_m.Open("select * from whats_msj_group_conf where grupo = '" & sql_txt_gps(rs.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While Not rs_whats_m.EOF
                        ' Service selection repeats the direct block's rules for each group
                        ' recipient: only the exact text "True" counts, and Whatsapp wins over
                        ' Telegram when both are set.
                        Dim send_service As String = ""
                        If (Not IsDBNull(rs_whats_m.Fields("send_telegram").Value)) Then
                            If (rs_whats_m.Fields("send_telegram").Value.ToString <> "") Then
                                If (rs_whats_m.Fields("send_telegram").Value.ToString = "True") Then
                                    send_service = "Telegram"
                                End If
                            End If
                        End If
                        If (Not IsDBNull(rs_whats_m.Fields("send_whatsapp").Value)) Then
                            If (rs_whats_m.Fields("send_whatsapp").Value.ToString <> "") Then
                                If (rs_whats_m.Fields("send_whatsapp").Value.ToString = "True") Then
                                    send_service = "Whatsapp"
                                End If
                            End If
                        End If
                        rs_msj_whats_tag_gprs_tipo = New ADODB.RecordsetClass
                        ' The type lookup uses whats_msj_group_tipo keyed by grupo, id_sms and the
                        ' event_qualifier, so group recipients also receive only the types listed
                        ' for them.
                        rs_msj_whats_tag_gprs_tipo.Open("select * from whats_msj_group_tipo where grupo = '" & sql_txt_gps(rs.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_txt_gps(rs_whats_m.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt_gps(event_qualifier) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rs_msj_whats_tag_gprs_tipo.EOF Then
                            rs_tag_conf = New ADODB.RecordsetClass
                            ' Gate on whats_msj_tag_gprs_conf; when it passes, a whats_msj row is
                            ' inserted and carga_db_app is called as in the direct block, but with
                            ' the tag config's nombre in place of zona.
                            rs_tag_conf.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_txt_gps(cuenta) & "' and tag = '" & sql_txt_gps(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not rs_tag_conf.EOF Then
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_txt_gps(cuenta) & "','" & sql_txt_gps(group_nom) & "','" & sql_txt_gps(particion) & "','" & sql_txt_gps(event_qualifier) & "','" & sql_txt_gps(prioridad) & "','" & sql_txt_gps(codigo) & "','" & sql_txt_gps(descrip) & " - (" & sql_txt_gps(rs_tag_conf.Fields("nombre").Value.ToString) & " - (" & sql_txt_gps(particion_desc) & ")" & "','" & sql_txt_gps(num_part) & "','" & sql_txt_gps(gmaps.ToString) & "','" & Format(date_sql, "dd/MM/yyyy") & "','" & Format(hour_sql, "HH:mm:ss") & "','" & sql_txt_gps(rs_whats_m.Fields("num_sms").Value.ToString) & "','" & send_service & "')", , ADODB.CommandTypeEnum.adCmdText)
                                carga_db_app(codigo, descrip, cuenta, group_nom, num_part, particion, event_qualifier)
                            End If
                            rs_tag_conf.Close()
                        End If
                        rs_msj_whats_tag_gprs_tipo.Close()
                        rs_whats_m.MoveNext()
                    Loop
                    rs_whats_m.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.1 - SendSmsWhatsGroupGprs WhatsGrupo" & cuenta & " - " & group_nom & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rs_tag_conf IsNot Nothing AndAlso rs_tag_conf.State > 0 Then rs_tag_conf.Close()
                    If rs_msj_whats_tag_gprs_tipo IsNot Nothing AndAlso rs_msj_whats_tag_gprs_tipo.State > 0 Then rs_msj_whats_tag_gprs_tipo.Close()
                    If rs_whats_m IsNot Nothing AndAlso rs_whats_m.State > 0 Then rs_whats_m.Close()
                End Try
                ' MoveNext runs after all three inner blocks, whose Catches do not rethrow, so
                ' every group is visited even when some of its channels failed.
                rs.MoveNext()
            Loop
            rs.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.1 - SendSmsWhatsGroupGprs Grupos" & cuenta & " - " & group_nom & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
            ' Only the group cursor is closed here; the inner blocks already close their own
            ' recordsets on both success and failure.
            If rs IsNot Nothing AndAlso rs.State > 0 Then rs.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Turns any value into text for a SQL string literal: concatenating with "" turns Nothing into
    ''' an empty string, and each single quote is doubled, e.g. a'b becomes a''b, so the result can
    ''' sit between the quotes the callers add.
    ''' </summary>
    Private Function sql_txt_gps(ByVal valor As Object) As String
        Return CStr(valor & "").Replace("'", "''")
    End Function
End Module
