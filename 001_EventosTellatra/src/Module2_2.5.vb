Partial Module Module2_2



    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'subrutinas para enviar sms gprs de otros tipos

    'subrutina principal para enviar sms a grupos o talon gprs
    Private Sub send_sms_msj_whats_group_gps(array_send_sms_msj_whats_gps_m2)
        ' Unpacks the argument array by fixed position, so the caller must fill indexes 0 to 14 in
        ' exactly this order. Every query and queued row below reads these locals, and a shifted
        ' index would put wrong data into the rows without raising an error.
        Dim id_cuenta = array_send_sms_msj_whats_gps_m2(0)
        Dim num_part = array_send_sms_msj_whats_gps_m2(1)
        Dim nom_cuenta = array_send_sms_msj_whats_gps_m2(2)
        Dim tag = array_send_sms_msj_whats_gps_m2(3)
        Dim centrals = array_send_sms_msj_whats_gps_m2(4)
        Dim cuentas_cent_receptoras = array_send_sms_msj_whats_gps_m2(5)
        Dim numacuer = array_send_sms_msj_whats_gps_m2(6)
        Dim sintesis = array_send_sms_msj_whats_gps_m2(7)
        Dim tipo = array_send_sms_msj_whats_gps_m2(8)
        Dim prioridad = array_send_sms_msj_whats_gps_m2(9)
        Dim codigo = array_send_sms_msj_whats_gps_m2(10)
        Dim descrip_code = array_send_sms_msj_whats_gps_m2(11)
        ' num_particion is written to the particion column and num_part to the num_part column.
        ' The two are separate inputs and are never combined.
        Dim num_particion = array_send_sms_msj_whats_gps_m2(12)
        Dim particion_nombre = array_send_sms_msj_whats_gps_m2(13)
        Dim particion_prefijo = array_send_sms_msj_whats_gps_m2(14)


        ' These recordset variables are shared by all the sections below. Each section assigns a
        ' new Recordset before it opens one, so nothing carries over from the section before it.
        Dim rs_gr_1, rs_t_1, rs_t_2, rs_t_3, rs1_m, rs1_w, rs3_m, rs4_m As ADODB.Recordset
        Dim fecha, hora As Date

        Dim url_gps As String
        Dim url_gps_2 As String

        url_gps = ""
        url_gps_2 = ""

        ' fecha and hora are formatted to dd/MM/yyyy and HH:mm:ss text in every insert, so all
        ' rows queued by one call carry the same stamp; an event at 14:05:09 is stored with hora
        ' '14:05:09' even if queuing takes longer.
        fecha = Now().ToUniversalTime.ToLocalTime
        hora = fecha


        ' Both values must be non-empty, or url_gps stays "" and every row is still queued with a
        ' blank url. Otherwise they are joined with a comma, passed through borra_space, and
        ' escaped as one query value, so the comma goes out as %2C, as in ...maps?q=19.4%2C-99.1.
        If centrals <> "" And cuentas_cent_receptoras <> "" Then
            url_gps_2 = borra_space(centrals & "," & cuentas_cent_receptoras)
            url_gps = "https://www.google.com/maps?q=" + Uri.EscapeDataString(url_gps_2).ToString
        End If


        'correos sms a los que referencia el TAG
        Try
            ' Tag e-mail: each row of correos_tag_gprs_conf for this account and tag is one mail
            ' address. It is queued only if correos_tag_gprs_tipo has a row with the same tag,
            ' that row's id as id_mail, and this event's tipo. Only EOF is tested, so several
            ' matching tipo rows still give one insert.
            rs4_m = New ADODB.Recordset
            ' Every recordset in this routine is only read and walked forward.
            rs4_m.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_texto(id_cuenta) & "' and tag = '" & sql_texto(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While (Not rs4_m.EOF)

                rs1_m = New ADODB.Recordset
                rs1_m.Open("select * from correos_tag_gprs_tipo where tag = '" & sql_texto(tag) & "' and id_mail = '" & sql_texto(rs4_m.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs1_m.EOF = False Then
                    ' The description is built as code description, prefix and partition name, for
                    ' example "Alarma - P1 - (Casa)". The address comes from the conf row, not the
                    ' tipo row.
                    dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) " & _
                                        "VALUES ('" & sql_texto(id_cuenta) & "','" & _
                                                        sql_texto(nom_cuenta) & "','" & _
                                                        sql_texto(num_particion) & "','" & _
                                                        sql_texto(tipo) & "','" & _
                                                        sql_texto(prioridad) & "','" & _
                                                        sql_texto(codigo) & "','" & _
                                                        sql_texto(descrip_code) & " - " & _
                                                        sql_texto(particion_prefijo) & " - (" & _
                                                        sql_texto(particion_nombre) & ")" & "','" & _
                                                        sql_texto(num_part) & "','" & _
                                                        sql_texto(url_gps.ToString) & "','" & _
                                                        sql_texto(rs4_m.Fields("mail").Value.ToString) & "','" & _
                                                        Format(fecha, "dd/MM/yyyy") & "','" & _
                                                        Format(hora, "HH:mm:ss") & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                End If
                ' The inner recordset is closed before advancing, because the next pass reopens it
                ' for the next conf row's id.
                rs1_m.Close()
                rs4_m.MoveNext()
            End While
            rs4_m.Close()
        Catch ex As Exception
            ' Any failure ends the rest of the tag e-mail loop only. It is logged with the account
            ' and event context, and the SMS and WhatsApp sections below still run.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs Correo" _
                        & id_cuenta _
                        & " - " & nom_cuenta _
                        & " num_part: " & num_part _
                        & " codigo: " & codigo _
                        & " particion:" & num_particion _
                        & " descrip: " & descrip_code)
            If rs1_m IsNot Nothing AndAlso rs1_m.State > 0 Then rs1_m.Close()
            If rs4_m IsNot Nothing AndAlso rs4_m.State > 0 Then rs4_m.Close()
        End Try

        'sms a los que referencia el TAG
        Try
            ' Tag SMS uses the same two-table match on conf id and tipo. Instead of inserting a
            ' row here, it hands each matching number and its puerto to sms_msj, together with the
            ' map link.
            rs_t_1 = New ADODB.Recordset
            rs_t_1.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_texto(id_cuenta) & "' and tag = '" & sql_texto(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While (Not rs_t_1.EOF)

                rs_t_2 = New ADODB.Recordset
                rs_t_2.Open("select * from sms_msj_tag_gprs_tipo where tag = '" & sql_texto(tag) & "' and id_sms = '" & sql_texto(rs_t_1.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_t_2.EOF = False Then
                    ' The description passed here puts " - (" before the prefix, unlike the e-mail
                    ' rows. Anything that parses these texts sees a different shape per channel.
                    sms_msj(id_cuenta, nom_cuenta, num_particion, tipo, prioridad, codigo, descrip_code & " - (" & particion_prefijo & " - (" & particion_nombre & ")", _
                                 num_part, rs_t_1.Fields("num_sms").Value.ToString, rs_t_1.Fields("puerto").Value.ToString, url_gps.ToString)
                End If
                rs_t_2.Close()
                rs_t_1.MoveNext()
            End While
            rs_t_1.Close()
        Catch ex As Exception
            ' An SMS failure is logged like the e-mail one. Processing continues with the WhatsApp
            ' section.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs SMS" _
                        & id_cuenta _
                        & " - " & nom_cuenta _
                        & " num_part: " & num_part _
                        & " codigo: " & codigo _
                        & " particion:" & num_particion _
                        & " descrip: " & descrip_code)
            If rs_t_2 IsNot Nothing AndAlso rs_t_2.State > 0 Then rs_t_2.Close()
            If rs_t_1 IsNot Nothing AndAlso rs_t_1.State > 0 Then rs_t_1.Close()
        End Try
        ''
        ''Whats

        'whats sms a los que referencia el TAG
        Try
            ' Tag WhatsApp/Telegram: conf rows for this account and tag are matched on id_sms and
            ' tipo, and each match is queued into whats_msj.
            rs3_m = New ADODB.Recordset
            rs3_m.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_texto(id_cuenta) & "' and tag = '" & sql_texto(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While (Not rs3_m.EOF)

                ' service starts empty for every conf row. The Telegram flag is read first and the
                ' WhatsApp flag second, so a row with both set to "True" ends up as "Whatsapp". A
                ' row with neither flag set, or with nulls, is still queued with an empty service.
                Dim service As String = ""
                ' The flag is compared as the text "True", which is how a true boolean field
                ' converts with ToString. Any other value, such as "1", leaves service unchanged.
                If IsDBNull(rs3_m.Fields("send_telegram").Value) = False Then
                    If rs3_m.Fields("send_telegram").Value.ToString <> "" Then
                        If rs3_m.Fields("send_telegram").Value.ToString = "True" Then
                            service = "Telegram"
                        End If
                    End If
                End If

                If IsDBNull(rs3_m.Fields("send_whatsapp").Value) = False Then
                    If rs3_m.Fields("send_whatsapp").Value.ToString <> "" Then
                        If rs3_m.Fields("send_whatsapp").Value.ToString = "True" Then
                            service = "Whatsapp"
                        End If
                    End If
                End If

                rs1_w = New ADODB.Recordset
                rs1_w.Open("select * from whats_msj_tag_gprs_tipo where tag = '" & sql_texto(tag) & "' and id_sms = '" & sql_texto(rs3_m.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs1_w.EOF = False Then
                    ' The recipient number goes into num_sms1 and the chosen service into service.
                    ' The url, date and time match the e-mail rows queued in this call.
                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) " & _
                            "VALUES ('" & sql_texto(id_cuenta) & "','" & _
                                            sql_texto(nom_cuenta) & "','" & _
                                            sql_texto(num_particion) & "','" & _
                                            sql_texto(tipo) & "','" & _
                                            sql_texto(prioridad) & "','" & _
                                            sql_texto(codigo) & "','" & _
                                            sql_texto(descrip_code) & " - (" & _
                                            sql_texto(particion_prefijo) & " - (" & _
                                            sql_texto(particion_nombre) & ")" & "','" & _
                                            sql_texto(num_part) & "','" & _
                                            sql_texto(url_gps.ToString) & "','" & _
                                            Format(fecha, "dd/MM/yyyy") & "','" & _
                                            Format(hora, "HH:mm:ss") & "','" & _
                                            sql_texto(rs3_m.Fields("num_sms").Value.ToString) & "','" & _
                                            sql_texto(service) & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)

                    ' carga_db_app runs once for every queued WhatsApp/Telegram row, after its
                    ' insert. It receives only event fields and no recipient, so three matching
                    ' contacts cause three calls with identical arguments.
                    carga_db_app(
                        codigo,
                        descrip_code,
                        id_cuenta,
                        nom_cuenta,
                        num_part,
                        num_particion,
                        tipo)

                End If
                rs1_w.Close()
                rs3_m.MoveNext()
            End While
            rs3_m.Close()
        Catch ex As Exception
            ' A WhatsApp/Telegram failure is logged and the group sections still run.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs Whats" _
                        & id_cuenta _
                        & " - " & nom_cuenta _
                        & " num_part: " & num_part _
                        & " codigo: " & codigo _
                        & " particion:" & num_particion _
                        & " descrip: " & descrip_code)
            If rs1_w IsNot Nothing AndAlso rs1_w.State > 0 Then rs1_w.Close()
            If rs3_m IsNot Nothing AndAlso rs3_m.State > 0 Then rs3_m.Close()
        End Try
        '''''''''''''''GRUPOS''''''''''''''''''

        'buscar relacion de receptoras con el grupo y codigo
        Try
            ' The join of grupos1 and grupos gives one row per group the account belongs to
            ' through cuenta_mst. The group's nombre is the key used by all the group conf and
            ' tipo tables below.
            rs_gr_1 = New ADODB.Recordset
            rs_gr_1.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & sql_texto(id_cuenta) & "' and grupos1.id_grupo =  grupos.id", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While (Not rs_gr_1.EOF)

                'correos sms a los que referencia el GRUPO
                Try
                    ' Group e-mail: each of the group's addresses is matched against
                    ' correos_group_tipo for this tipo. There is no check against the tag rows, so
                    ' an address listed for both the tag and a group is queued twice.
                    rs4_m = New ADODB.Recordset
                    rs4_m.Open("select * from correos_group_conf where grupo = '" & sql_texto(rs_gr_1.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While (Not rs4_m.EOF)
                        rs1_m = New ADODB.Recordset
                        rs1_m.Open("select * from correos_group_tipo where grupo = '" & sql_texto(rs_gr_1.Fields("nombre").Value.ToString) & "' and id_mail = '" & sql_texto(rs4_m.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs1_m.EOF = False Then
                            rs_t_3 = New ADODB.Recordset
                            ' A matched group address is queued only if the account and tag also
                            ' have at least one tag e-mail conf row. With no tag e-mail rows,
                            ' group e-mails are skipped entirely. This query is repeated for every
                            ' matched address.
                            rs_t_3.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_texto(id_cuenta) & "' and tag = '" & sql_texto(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rs_t_3.EOF = False Then
                                ' The description uses the nombre field of the first tag conf row
                                ' found, not the partition prefix used in the tag section.
                                dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) " & _
                                        "VALUES ('" & sql_texto(id_cuenta) & "','" & _
                                                        sql_texto(nom_cuenta) & "','" & _
                                                        sql_texto(num_particion) & "','" & _
                                                        sql_texto(tipo) & "','" & _
                                                        sql_texto(prioridad) & "','" & _
                                                        sql_texto(codigo) & "','" & _
                                                        sql_texto(descrip_code) & " - " & _
                                                        sql_texto(rs_t_3.Fields("nombre").Value.ToString) & " - (" & _
                                                        sql_texto(particion_nombre) & ")" & "','" & _
                                                        sql_texto(num_part) & "','" & _
                                                        sql_texto(url_gps.ToString) & "','" & _
                                                        sql_texto(rs4_m.Fields("mail").Value.ToString) & "','" & _
                                                        Format(fecha, "dd/MM/yyyy") & "','" & _
                                                        Format(hora, "HH:mm:ss") & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                            End If
                            rs_t_3.Close()
                        End If
                        rs1_m.Close()
                        rs4_m.MoveNext()
                    End While
                    rs4_m.Close()
                Catch ex As Exception
                    ' Each group channel has its own catch, so a failure here skips only this
                    ' group's remaining e-mails. The group's SMS and WhatsApp sections and the
                    ' other groups still run.
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs CorreoGrupo" _
                        & id_cuenta _
                        & " - " & nom_cuenta _
                        & " num_part: " & num_part _
                        & " codigo: " & codigo _
                        & " particion:" & num_particion _
                        & " descrip: " & descrip_code)
                    If rs_t_3 IsNot Nothing AndAlso rs_t_3.State > 0 Then rs_t_3.Close()
                    If rs1_m IsNot Nothing AndAlso rs1_m.State > 0 Then rs1_m.Close()
                    If rs4_m IsNot Nothing AndAlso rs4_m.State > 0 Then rs4_m.Close()
                End Try

                'sms a los que referencia el GRUPO
                Try
                    ' Group SMS follows the e-mail pattern. Numbers in sms_msj_group_conf are
                    ' filtered by sms_msj_group_tipo, then gated on the account and tag having an
                    ' sms_msj_tag_gprs_conf row, before sms_msj is called.
                    rs_t_1 = New ADODB.Recordset
                    rs_t_1.Open("select * from sms_msj_group_conf where grupo = '" & sql_texto(rs_gr_1.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While (Not rs_t_1.EOF)
                        rs_t_2 = New ADODB.Recordset
                        rs_t_2.Open("select * from sms_msj_group_tipo where grupo = '" & sql_texto(rs_gr_1.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_texto(rs_t_1.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_t_2.EOF = False Then
                            rs_t_3 = New ADODB.Recordset
                            rs_t_3.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_texto(id_cuenta) & "' and tag = '" & sql_texto(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rs_t_3.EOF = False Then
                                sms_msj(id_cuenta, nom_cuenta, num_particion, tipo, prioridad, codigo, descrip_code & " - (" & _
                                        rs_t_3.Fields("nombre").Value.ToString & " - (" & _
                                        particion_nombre & ")", _
                                             num_part, rs_t_1.Fields("num_sms").Value.ToString, rs_t_1.Fields("puerto").Value.ToString, url_gps.ToString)
                            End If
                            rs_t_3.Close()
                        End If
                        rs_t_2.Close()
                        rs_t_1.MoveNext()
                    End While
                    rs_t_1.Close()
                Catch ex As Exception
                    ' An SMS failure for one group is logged and that group's WhatsApp section
                    ' still runs.
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs SmsGrupo" _
                        & id_cuenta _
                        & " - " & nom_cuenta _
                        & " num_part: " & num_part _
                        & " codigo: " & codigo _
                        & " particion:" & num_particion _
                        & " descrip: " & descrip_code)
                    If rs_t_3 IsNot Nothing AndAlso rs_t_3.State > 0 Then rs_t_3.Close()
                    If rs_t_2 IsNot Nothing AndAlso rs_t_2.State > 0 Then rs_t_2.Close()
                    If rs_t_1 IsNot Nothing AndAlso rs_t_1.State > 0 Then rs_t_1.Close()
                End Try

                'Whats a los que referencia el GRUPO
                Try
                    ' Group WhatsApp/Telegram applies the same flag rule as the tag section, so
                    ' WhatsApp wins when both flags are true. The tipo filter comes from
                    ' whats_msj_group_tipo and the gate from whats_msj_tag_gprs_conf.
                    rs3_m = New ADODB.Recordset
                    rs3_m.Open("select * from whats_msj_group_conf where grupo = '" & sql_texto(rs_gr_1.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While (Not rs3_m.EOF)

                        Dim service As String = ""
                        If IsDBNull(rs3_m.Fields("send_telegram").Value) = False Then
                            If rs3_m.Fields("send_telegram").Value.ToString <> "" Then
                                If rs3_m.Fields("send_telegram").Value.ToString = "True" Then
                                    service = "Telegram"
                                End If
                            End If
                        End If

                        If IsDBNull(rs3_m.Fields("send_whatsapp").Value) = False Then
                            If rs3_m.Fields("send_whatsapp").Value.ToString <> "" Then
                                If rs3_m.Fields("send_whatsapp").Value.ToString = "True" Then
                                    service = "Whatsapp"
                                End If
                            End If
                        End If

                        rs1_w = New ADODB.Recordset
                        rs1_w.Open("select * from whats_msj_group_tipo where grupo = '" & sql_texto(rs_gr_1.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_texto(rs3_m.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs1_w.EOF = False Then
                            rs_t_3 = New ADODB.Recordset
                            ' Without any WhatsApp tag conf row for this account and tag, group
                            ' WhatsApp and Telegram messages are not queued, even when the group
                            ' and tipo match.
                            rs_t_3.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_texto(id_cuenta) & "' and tag = '" & sql_texto(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rs_t_3.EOF = False Then
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) " & _
                                        "VALUES ('" & sql_texto(id_cuenta) & "','" & _
                                                        sql_texto(nom_cuenta) & "','" & _
                                                        sql_texto(num_particion) & "','" & _
                                                        sql_texto(tipo) & "','" & _
                                                        sql_texto(prioridad) & "','" & _
                                                        sql_texto(codigo) & "','" & _
                                                        sql_texto(descrip_code) & " - (" & _
                                                        sql_texto(rs_t_3.Fields("nombre").Value.ToString) & " - (" & _
                                                        sql_texto(particion_nombre) & ")" & "','" & _
                                                        sql_texto(num_part) & "','" & _
                                                        sql_texto(url_gps.ToString) & "','" & _
                                                        Format(fecha, "dd/MM/yyyy") & "','" & _
                                                        Format(hora, "HH:mm:ss") & "','" & _
                                                        sql_texto(rs3_m.Fields("num_sms").Value.ToString) & "','" & _
                                                        sql_texto(service) & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)

                                ' As in the tag section, the app load runs once per queued group
                                ' row and again gets only event fields.
                                carga_db_app(
                                    codigo,
                                    descrip_code,
                                    id_cuenta,
                                    nom_cuenta,
                                    num_part,
                                    num_particion,
                                    tipo)

                            End If
                            rs_t_3.Close()
                        End If
                        rs1_w.Close()
                        rs3_m.MoveNext()
                    End While
                    rs3_m.Close()
                Catch ex As Exception
                    ' A WhatsApp failure for one group is logged and the loop moves on to the next
                    ' group.
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs WhatsGrupo" _
                        & id_cuenta _
                        & " - " & nom_cuenta _
                        & " num_part: " & num_part _
                        & " codigo: " & codigo _
                        & " particion:" & num_particion _
                        & " descrip: " & descrip_code)
                    If rs_t_3 IsNot Nothing AndAlso rs_t_3.State > 0 Then rs_t_3.Close()
                    If rs1_w IsNot Nothing AndAlso rs1_w.State > 0 Then rs1_w.Close()
                    If rs3_m IsNot Nothing AndAlso rs3_m.State > 0 Then rs3_m.Close()
                End Try

                ' Advances to the next group only after all three channel sections. Those sections
                ' catch their own errors, so the outer catch sees only failures of the group query
                ' or of this loop.
                rs_gr_1.MoveNext()
            End While
            rs_gr_1.Close()
        Catch ex As Exception
            ' If the group query fails, every group notification for this event is lost. The tag
            ' notifications queued above are kept.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs Grupos" _
                        & id_cuenta _
                        & " - " & nom_cuenta _
                        & " num_part: " & num_part _
                        & " codigo: " & codigo _
                        & " particion:" & num_particion _
                        & " descrip: " & descrip_code)
            If rs_gr_1 IsNot Nothing AndAlso rs_gr_1.State > 0 Then rs_gr_1.Close()
        End Try

    End Sub

    'texto seguro para una cadena entre comillas en SQL
    Private Function sql_texto(valor As Object) As String
        ' Nothing and DBNull both become "", so null fields are stored as empty text rather than
        ' SQL NULL.
        If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
        ' Each single quote is doubled so the value stays inside its quoted literal: O'Hara
        ' becomes O''Hara, which the database reads back as O'Hara.
        Return Replace(CStr(valor), "'", "''")
    End Function

End Module
