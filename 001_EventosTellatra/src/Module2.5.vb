Imports System
Imports System.IO.Ports
Imports ADODB
Imports System.Net.Mail
Imports System.Security.Cryptography

Partial Module Module2


    ''' <summary>
    ''' Doubles every single quote so a value can sit inside the quoted SQL literals built below,
    ''' e.g. O'Neil becomes O''Neil; concatenating with "" first yields a String from any operand,
    ''' so a Nothing value ends up as an empty string.
    ''' </summary>
    Private Function sql_gps(ByVal valor As Object) As String
        Return CStr(valor & "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Takes one untyped array so all event data arrives as a single argument. Indexes 0 to 14 are
    ''' read before any Try, so an array with fewer than 15 elements throws out of the routine
    ''' before anything is queued. Four stages follow (account email, account SMS, account
    ''' WhatsApp/Telegram, then group recipients), each in its own Try, so a failure in one is
    ''' logged and the next still runs.
    ''' </summary>
    Private Sub send_sms_msj_whats_group_gps(ByVal array_send_sms_msj_whats_gps_m0)

        ' Positional layout: 0 account, 1 num_part, 2 nom_cuenta, 3 the tag used to match
        ' configuration rows, 4 and 5 latitude and longitude, 6 and 7 speed and course (not read
        ' below), 8 event type, 9 priority, 10 event code, 11 event description, 12 partition, 13
        ' tag_gprs text, 14 event id.
        Dim cuenta_m As Object = array_send_sms_msj_whats_gps_m0(0)
        Dim num_part_m As Object = array_send_sms_msj_whats_gps_m0(1)
        Dim part_m As Object = array_send_sms_msj_whats_gps_m0(2)
        Dim descrip_m As Object = array_send_sms_msj_whats_gps_m0(3)
        Dim lat_m As Object = array_send_sms_msj_whats_gps_m0(4)
        Dim lon_m As Object = array_send_sms_msj_whats_gps_m0(5)
        Dim velocity_m As Object = array_send_sms_msj_whats_gps_m0(6)
        Dim course_m As Object = array_send_sms_msj_whats_gps_m0(7)
        Dim tipo_evento_m As Object = array_send_sms_msj_whats_gps_m0(8)
        Dim cod_postel_m As Object = array_send_sms_msj_whats_gps_m0(9)
        Dim cod_evento_m As Object = array_send_sms_msj_whats_gps_m0(10)
        Dim desc_evento_m As Object = array_send_sms_msj_whats_gps_m0(11)
        Dim particion_m As Object = array_send_sms_msj_whats_gps_m0(12)
        Dim tag_gprs_m As Object = array_send_sms_msj_whats_gps_m0(13)
        Dim id_evento_m As Object = array_send_sms_msj_whats_gps_m0(14)

        Dim rd_tag_gprs As Recordset
        Dim rd_tag_gprs1 As Recordset
        Dim rd_tag_gprs2 As Recordset
        Dim rd_tag_gprs3 As Recordset
        ' Both stay empty unless coordinates are present, in which case the url column is written
        ' as an empty string.
        Dim string_gps = ""
        Dim string_cam = ""
        Dim fecha_env_act As DateTime
        Dim hora_env_act As DateTime
        ' Date and time are taken once per call, so every row queued by the stages below carries
        ' the same stamp; both are formatted when written into the insert strings.
        fecha_env_act = Now.ToUniversalTime.ToLocalTime
        hora_env_act = fecha_env_act

        ' Both coordinates must be non-empty; with only one of them no link is built.
        If lat_m <> "" And lon_m <> "" Then
            string_cam = borra_space(lat_m & "," & lon_m)
            ' The pair is percent-encoded as a single query value, e.g. lat -12.05 and lon -77.04
            ' give q=-12.05%2C-77.04, since EscapeDataString encodes the comma.
            string_gps = "https://www.google.com/maps?q=" & Uri.EscapeDataString(string_cam).ToString
        End If

        'Correos-------------------------------------
        Try

            rd_tag_gprs2 = New Recordset
            ' Email recipients set up for this account and tag. Each row's id is then used to
            ' check, in the _tipo table, that this event type is enabled for that recipient.
            rd_tag_gprs2.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_gps(cuenta_m) & "' and tag = '" & sql_gps(descrip_m) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            While rd_tag_gprs2.EOF = False

                rd_tag_gprs = New Recordset
                ' Matches on tag, recipient id and event type together; the id is turned into text
                ' because it is compared as a quoted literal.
                rd_tag_gprs.Open("select * from correos_tag_gprs_tipo where tag = '" & sql_gps(descrip_m) & "' and id_mail = '" & sql_gps(rd_tag_gprs2.Fields("id").Value.ToString) & "' and tipo = '" & sql_gps(tipo_evento_m) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                ' Only existence matters: one matching tipo row is enough and its contents are
                ' never read. The insert only queues the notice in correos with the recipient's
                ' mail; the description reads e.g. "Panic - 55 - (T1)" for description Panic,
                ' event id 55 and tag T1.
                If rd_tag_gprs.EOF = False Then
                    dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_gps(cuenta_m) & "','" & sql_gps(part_m) & "','" & sql_gps(particion_m) & "','" & sql_gps(tipo_evento_m) & "','" & sql_gps(cod_postel_m) & "','" & sql_gps(cod_evento_m) & "','" & sql_gps(desc_evento_m & " - " & id_evento_m & " - (" & tag_gprs_m & ")") & "','" & sql_gps(num_part_m) & "','" & sql_gps(string_gps.ToString) & "','" & sql_gps(rd_tag_gprs2.Fields("mail").Value.ToString) & "','" & Format(fecha_env_act, "dd/MM/yyyy") & "','" & Format(hora_env_act, "HH:mm:ss") & "')")
                End If
                ' Closed on every pass because a new Recordset is opened into the same variable
                ' for the next recipient.
                rd_tag_gprs.Close()
                rd_tag_gprs2.MoveNext()
            End While
            rd_tag_gprs2.Close()

        Catch ex As Exception
            ' The error is logged with account, partition and event details, and execution moves
            ' on to the SMS stage instead of leaving the routine.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.0 - SendSmsWhatsGroupGprs Correo" & cuenta_m & " - " & part_m & " num_part: " & num_part_m & " codigo: " & cod_evento_m & " particion:" & particion_m & " descrip: " & desc_evento_m)
            If rd_tag_gprs IsNot Nothing AndAlso rd_tag_gprs.State > 0 Then rd_tag_gprs.Close()
            If rd_tag_gprs2 IsNot Nothing AndAlso rd_tag_gprs2.State > 0 Then rd_tag_gprs2.Close()
        End Try
        'Sms------------------------------------------
        Try

            rd_tag_gprs3 = New Recordset
            ' Same two-step match as email, against the SMS tables, whose _tipo rows link through
            ' id_sms.
            rd_tag_gprs3.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_gps(cuenta_m) & "' and tag = '" & sql_gps(descrip_m) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            While rd_tag_gprs3.EOF = False

                rd_tag_gprs1 = New Recordset
                rd_tag_gprs1.Open("select * from sms_msj_tag_gprs_tipo where tag = '" & sql_gps(descrip_m) & "' and id_sms = '" & sql_gps(rd_tag_gprs3.Fields("id").Value.ToString) & "' and tipo = '" & sql_gps(tipo_evento_m) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                If rd_tag_gprs1.EOF = False Then
                    ' SMS goes out through sms_msj with the recipient's number and puerto from the
                    ' configuration row; here the description is built as e.g. "Panic - (55 -
                    ' (T1)".
                    sms_msj(cuenta_m, part_m, particion_m, tipo_evento_m, cod_postel_m, cod_evento_m, desc_evento_m & " - (" & id_evento_m & " - (" & tag_gprs_m & ")", num_part_m, rd_tag_gprs3.Fields("num_sms").Value.ToString, rd_tag_gprs3.Fields("puerto").Value.ToString, string_gps.ToString)
                End If
                rd_tag_gprs1.Close()
                rd_tag_gprs3.MoveNext()
            End While
            rd_tag_gprs3.Close()

        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.0 - SendSmsWhatsGroupGprs SMS" & cuenta_m & " - " & part_m & " num_part: " & num_part_m & " codigo: " & cod_evento_m & " particion:" & particion_m & " descrip: " & desc_evento_m)
            If rd_tag_gprs1 IsNot Nothing AndAlso rd_tag_gprs1.State > 0 Then rd_tag_gprs1.Close()
            If rd_tag_gprs3 IsNot Nothing AndAlso rd_tag_gprs3.State > 0 Then rd_tag_gprs3.Close()
        End Try

        'Whats------------------------------------------
        Dim rd4 As Recordset = Nothing
        Try

            rd4 = New Recordset
            rd4.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_gps(cuenta_m) & "' and tag = '" & sql_gps(descrip_m) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            While rd4.EOF = False

                ' Channel choice per recipient: Telegram is checked first and WhatsApp second, so
                ' when both flags read "True" the service written is Whatsapp; when neither does,
                ' an empty service is stored. Null or empty flags are skipped before the
                ' comparison.
                Dim send_app = ""
                If IsDBNull(rd4.Fields("send_telegram").Value) = False Then
                    If rd4.Fields("send_telegram").Value.ToString <> "" Then
                        If rd4.Fields("send_telegram").Value.ToString = "True" Then
                            send_app = "Telegram"
                        End If
                    End If
                End If
                If IsDBNull(rd4.Fields("send_whatsapp").Value) = False Then
                    If rd4.Fields("send_whatsapp").Value.ToString <> "" Then
                        If rd4.Fields("send_whatsapp").Value.ToString = "True" Then
                            send_app = "Whatsapp"
                        End If
                    End If
                End If

                rd_tag_gprs = New Recordset
                ' Same enable check as the other channels; the _tipo table links to the
                ' configuration row through id_sms.
                rd_tag_gprs.Open("select * from whats_msj_tag_gprs_tipo where tag = '" & sql_gps(descrip_m) & "' and id_sms = '" & sql_gps(rd4.Fields("id").Value.ToString) & "' and tipo = '" & sql_gps(tipo_evento_m) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rd_tag_gprs.EOF = False Then
                    ' Queues the message in whats_msj with the recipient number in num_sms1 and
                    ' the chosen service, then calls carga_db_app with the event data once for
                    ' each recipient queued.
                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_gps(cuenta_m) & "','" & sql_gps(part_m) & "','" & sql_gps(particion_m) & "','" & sql_gps(tipo_evento_m) & "','" & sql_gps(cod_postel_m) & "','" & sql_gps(cod_evento_m) & "','" & sql_gps(desc_evento_m & " - (" & id_evento_m & " - (" & tag_gprs_m & ")") & "','" & sql_gps(num_part_m) & "','" & sql_gps(string_gps.ToString) & "','" & Format(fecha_env_act, "dd/MM/yyyy") & "','" & Format(hora_env_act, "HH:mm:ss") & "','" & sql_gps(rd4.Fields("num_sms").Value.ToString) & "','" & sql_gps(send_app) & "')")
                    carga_db_app(cod_evento_m, desc_evento_m, cuenta_m, part_m, num_part_m, particion_m, tipo_evento_m)
                End If
                rd_tag_gprs.Close()
                rd4.MoveNext()
            End While
            rd4.Close()

        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.0 - SendSmsWhatsGroupGprs Whats" & cuenta_m & " - " & part_m & " num_part: " & num_part_m & " codigo: " & cod_evento_m & " particion:" & particion_m & " descrip: " & desc_evento_m)
            If rd_tag_gprs IsNot Nothing AndAlso rd_tag_gprs.State > 0 Then rd_tag_gprs.Close()
            If rd4 IsNot Nothing AndAlso rd4.State > 0 Then rd4.Close()
        End Try


        Dim rd_grupo1_gprs1 As Recordset
        Dim rd_grupo1_gprs2 As Recordset
        Dim rd_tag_gprs5 As Recordset
        Dim rd_g As Recordset = Nothing


        Try

            Dim rd_gs As Recordset
            rd_g = New Recordset
            ' Groups this account belongs to: grupos1 links the account to grupos through
            ' id_grupo, and each group's nombre keys the three group channels below.
            rd_g.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & sql_gps(cuenta_m) & "' and grupos1.id_grupo =  grupos.id", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            While rd_g.EOF = False

                'Correo Grupo
                Try

                    ' Each group channel has its own Try inside the group loop, so a failure is
                    ' logged and the next channel and group still run; only an error reading the
                    ' group list itself ends all group processing through the outer Catch.
                    rd_grupo1_gprs2 = New Recordset
                    rd_grupo1_gprs2.Open("select * from correos_group_conf where grupo = '" & sql_gps(rd_g.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    While rd_grupo1_gprs2.EOF = False

                        rd_grupo1_gprs1 = New Recordset
                        ' As for account recipients, the group's tipo table must enable this event
                        ' type for this recipient id.
                        rd_grupo1_gprs1.Open("select * from correos_group_tipo where grupo = '" & sql_gps(rd_g.Fields("nombre").Value.ToString) & "' and id_mail = '" & sql_gps(rd_grupo1_gprs2.Fields("id").Value.ToString) & "' and tipo = '" & sql_gps(tipo_evento_m) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rd_grupo1_gprs1.EOF = False Then

                            rd_tag_gprs5 = New Recordset
                            ' Group recipients are only queued when the account also has at least
                            ' one email row for this tag; only the first such row is read, and its
                            ' nombre takes the place of the event id in the description, e.g.
                            ' "Panic - Unit4 - (T1)". The address comes from the group row.
                            rd_tag_gprs5.Open("select * from correos_tag_gprs_conf where cuenta = '" & sql_gps(cuenta_m) & "' and tag = '" & sql_gps(descrip_m) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If rd_tag_gprs5.EOF = False Then
                                dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_gps(cuenta_m) & "','" & sql_gps(part_m) & "','" & sql_gps(particion_m) & "','" & sql_gps(tipo_evento_m) & "','" & sql_gps(cod_postel_m) & "','" & sql_gps(cod_evento_m) & "','" & sql_gps(desc_evento_m & " - " & rd_tag_gprs5.Fields("nombre").Value.ToString & " - (" & tag_gprs_m & ")") & "','" & sql_gps(num_part_m) & "','" & sql_gps(string_gps.ToString) & "','" & sql_gps(rd_grupo1_gprs2.Fields("mail").Value.ToString) & "','" & Format(fecha_env_act, "dd/MM/yyyy") & "','" & Format(hora_env_act, "HH:mm:ss") & "')")
                            End If
                            ' Reopened for every qualifying group recipient, so it is closed here
                            ' before the next pass.
                            rd_tag_gprs5.Close()

                        End If
                        rd_grupo1_gprs1.Close()
                        rd_grupo1_gprs2.MoveNext()
                    End While
                    rd_grupo1_gprs2.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.0 - SendSmsWhatsGroupGprs CorreoGrupo" & cuenta_m & " - " & part_m & " num_part: " & num_part_m & " codigo: " & cod_evento_m & " particion:" & particion_m & " descrip: " & desc_evento_m)
                    If rd_tag_gprs5 IsNot Nothing AndAlso rd_tag_gprs5.State > 0 Then rd_tag_gprs5.Close()
                    If rd_grupo1_gprs1 IsNot Nothing AndAlso rd_grupo1_gprs1.State > 0 Then rd_grupo1_gprs1.Close()
                    If rd_grupo1_gprs2 IsNot Nothing AndAlso rd_grupo1_gprs2.State > 0 Then rd_grupo1_gprs2.Close()
                End Try

                'Sms Grupo
                Try

                    rd_tag_gprs3 = New Recordset
                    ' Reuses the SMS recordset variables from the account stage; each is opened
                    ' anew here.
                    rd_tag_gprs3.Open("select * from sms_msj_group_conf where grupo = '" & sql_gps(rd_g.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    While rd_tag_gprs3.EOF = False

                        rd_tag_gprs = New Recordset
                        ' Event type must be enabled for this group SMS recipient, keyed by group
                        ' name and id_sms.
                        rd_tag_gprs.Open("select * from sms_msj_group_tipo where grupo = '" & sql_gps(rd_g.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_gps(rd_tag_gprs3.Fields("id").Value.ToString) & "' and tipo = '" & sql_gps(tipo_evento_m) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rd_tag_gprs.EOF = False Then

                            rd_tag_gprs5 = New Recordset
                            ' Same gate as group email: the account needs an SMS row for this tag,
                            ' and the first row's nombre goes into the description in place of the
                            ' event id.
                            rd_tag_gprs5.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & sql_gps(cuenta_m) & "' and tag = '" & sql_gps(descrip_m) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If rd_tag_gprs5.EOF = False Then
                                sms_msj(cuenta_m, part_m, particion_m, tipo_evento_m, cod_postel_m, cod_evento_m, desc_evento_m & " - (" & rd_tag_gprs5.Fields("nombre").Value.ToString & " - (" & tag_gprs_m & ")", num_part_m, rd_tag_gprs3.Fields("num_sms").Value.ToString, rd_tag_gprs3.Fields("puerto").Value.ToString, string_gps.ToString)
                            End If
                            rd_tag_gprs5.Close()

                        End If

                        rd_tag_gprs.Close()
                        rd_tag_gprs3.MoveNext()
                    End While
                    rd_tag_gprs3.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.0 - SendSmsWhatsGroupGprs SmsGrupo" & cuenta_m & " - " & part_m & " num_part: " & num_part_m & " codigo: " & cod_evento_m & " particion:" & particion_m & " descrip: " & desc_evento_m)
                    If rd_tag_gprs5 IsNot Nothing AndAlso rd_tag_gprs5.State > 0 Then rd_tag_gprs5.Close()
                    If rd_tag_gprs IsNot Nothing AndAlso rd_tag_gprs.State > 0 Then rd_tag_gprs.Close()
                    If rd_tag_gprs3 IsNot Nothing AndAlso rd_tag_gprs3.State > 0 Then rd_tag_gprs3.Close()
                End Try


                'Whats Grupo
                Dim rd_whats_group1 As Recordset = Nothing
                Try

                    rd_gs = New Recordset
                    ' Group WhatsApp/Telegram recipients follow the account pattern: service
                    ' chosen per row with WhatsApp winning over Telegram, event type checked in
                    ' whats_msj_group_tipo, and queueing gated on the account having a row for
                    ' this tag in whats_msj_tag_gprs_conf.
                    rd_gs.Open("select * from whats_msj_group_conf where grupo = '" & sql_gps(rd_g.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    While rd_gs.EOF = False

                        Dim send_app_grupo = ""
                        If IsDBNull(rd_gs.Fields("send_telegram").Value) = False Then
                            If rd_gs.Fields("send_telegram").Value.ToString <> "" Then
                                If rd_gs.Fields("send_telegram").Value.ToString = "True" Then
                                    send_app_grupo = "Telegram"
                                End If
                            End If
                        End If
                        If IsDBNull(rd_gs.Fields("send_whatsapp").Value) = False Then
                            If rd_gs.Fields("send_whatsapp").Value.ToString <> "" Then
                                If rd_gs.Fields("send_whatsapp").Value.ToString = "True" Then
                                    send_app_grupo = "Whatsapp"
                                End If
                            End If
                        End If

                        rd_whats_group1 = New Recordset
                        rd_whats_group1.Open("select * from whats_msj_group_tipo where grupo = '" & sql_gps(rd_g.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_gps(rd_gs.Fields("id").Value.ToString) & "' and tipo = '" & sql_gps(tipo_evento_m) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rd_whats_group1.EOF = False Then

                            rd_tag_gprs5 = New Recordset
                            rd_tag_gprs5.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & sql_gps(cuenta_m) & "' and tag = '" & sql_gps(descrip_m) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If rd_tag_gprs5.EOF = False Then
                                ' The recipient number and service come from the group row, while
                                ' nombre comes from the account's tag row; carga_db_app runs once
                                ' per group message queued.
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_gps(cuenta_m) & "','" & sql_gps(part_m) & "','" & sql_gps(particion_m) & "','" & sql_gps(tipo_evento_m) & "','" & sql_gps(cod_postel_m) & "','" & sql_gps(cod_evento_m) & "','" & sql_gps(desc_evento_m & " - (" & rd_tag_gprs5.Fields("nombre").Value.ToString & " - (" & tag_gprs_m & ")") & "','" & sql_gps(num_part_m) & "','" & sql_gps(string_gps.ToString) & "','" & Format(fecha_env_act, "dd/MM/yyyy") & "','" & Format(hora_env_act, "HH:mm:ss") & "','" & sql_gps(rd_gs.Fields("num_sms").Value.ToString) & "','" & sql_gps(send_app_grupo) & "')")
                                carga_db_app(cod_evento_m, desc_evento_m, cuenta_m, part_m, num_part_m, particion_m, tipo_evento_m)
                            End If
                            rd_tag_gprs5.Close()


                        End If
                        rd_whats_group1.Close()
                        rd_gs.MoveNext()
                    End While
                    rd_gs.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servidor - Module2.0 - SendSmsWhatsGroupGprs WhatsGrupo" & cuenta_m & " - " & part_m & " num_part: " & num_part_m & " codigo: " & cod_evento_m & " particion:" & particion_m & " descrip: " & desc_evento_m)
                    If rd_tag_gprs5 IsNot Nothing AndAlso rd_tag_gprs5.State > 0 Then rd_tag_gprs5.Close()
                    If rd_whats_group1 IsNot Nothing AndAlso rd_whats_group1.State > 0 Then rd_whats_group1.Close()
                    If rd_gs IsNot Nothing AndAlso rd_gs.State > 0 Then rd_gs.Close()
                End Try

                ' Advances only after all three channels for this group have run.
                rd_g.MoveNext()
            End While


            rd_g.Close()
        Catch ex As Exception
            Err.Clear()
            ' Reached when the group query or its iteration fails; any remaining groups are
            ' skipped.
            errors_log(ex.Message, "Servidor - Module2.0 - SendSmsWhatsGroupGprs Grupos" & cuenta_m & " - " & part_m & " num_part: " & num_part_m & " codigo: " & cod_evento_m & " particion:" & particion_m & " descrip: " & desc_evento_m)
            If rd_g IsNot Nothing AndAlso rd_g.State > 0 Then rd_g.Close()
        End Try

    End Sub


End Module
