Imports ADODB
Partial Module Module2_6
    ''' <summary>
    ''' Queues alarm notices for one event, reading its inputs by position from a 15-element array
    ''' whose order is fixed by the Dim lines below. There are four stages, run in this order:
    ''' e-mail for the account's tag, SMS for the tag, WhatsApp/Telegram for the tag, and then all
    ''' three channels for every group the account belongs to. Each contact is used only if a
    ''' matching row for the event's tipo exists in the channel's *_tipo table. E-mail and WhatsApp
    ''' notices become rows in the correos and whats_msj tables, and SMS notices go through sms_msj.
    ''' </summary>
    Private Sub send_sms_msj_whats_group_gps(ByVal array_send_sms_msj_whats_gps_m6)

        ' These recordsets are reused in every stage. Each inner one is reassigned and closed once
        ' per row of its outer loop, so the variables keep no state between stages.
        Dim recset, rec_whats_msj_tipo, recset_tipo, recset_part_cam As ADODB.Recordset

        ' The element order here must match the array built by the caller. A wrong index shifts
        ' every value into the wrong column of the inserts below.
        Dim cuenta = array_send_sms_msj_whats_gps_m6(0)
        Dim num_part = array_send_sms_msj_whats_gps_m6(1)
        Dim nom_cuenta = array_send_sms_msj_whats_gps_m6(2)
        Dim tag = array_send_sms_msj_whats_gps_m6(3)
        Dim lat = array_send_sms_msj_whats_gps_m6(4)
        Dim lon = array_send_sms_msj_whats_gps_m6(5)
        Dim send_telegram = array_send_sms_msj_whats_gps_m6(6)
        Dim send_whatsapp = array_send_sms_msj_whats_gps_m6(7)
        Dim tipo = array_send_sms_msj_whats_gps_m6(8)
        Dim prioridad = array_send_sms_msj_whats_gps_m6(9)
        Dim codigo = array_send_sms_msj_whats_gps_m6(10)
        Dim descripcion = array_send_sms_msj_whats_gps_m6(11)
        Dim particion = array_send_sms_msj_whats_gps_m6(12)
        Dim grupo = array_send_sms_msj_whats_gps_m6(13)
        Dim nom_part = array_send_sms_msj_whats_gps_m6(14)

        Dim url As String = ""
        Dim text_gps = ""

        Dim rec_sms_msj_tipo, rec_sms_msj_part, rec_whats_msj_part, rec_tag_gprs_sms_correo_whats_msj As ADODB.Recordset

        Dim fecha_system As Date
        Dim hora_system As Date

        ' Now is converted to UTC and back to local time; the inserts format only its date part,
        ' as "dd/MM/yyyy".
        Dim zdate As DateTime = Now
        zdate = zdate.ToUniversalTime()
        fecha_system = zdate.ToLocalTime()

        ' The time comes from the same clock read as the date. The inserts format only the time
        ' of day of hora_system.
        hora_system = zdate.ToLocalTime()


        ' A map link is built only when both coordinates are non-empty. Otherwise url stays "" and
        ' is still passed to every insert and call. Because And does not short-circuit, both
        ' comparisons are always evaluated.
        If lat <> "" And lon <> "" Then

            text_gps = borra_space(lat & "," & lon)
            url = "https://www.google.com/maps?q=" & System.Uri.EscapeDataString(text_gps).ToString

        End If

        ' Each stage has its own Try, so a failure in one channel is logged and the later stages
        ' still run. An exception inside a loop skips the rest of that stage's contacts, and the
        ' stage's Catch closes the recordsets already open.
        Try

            'correos
            recset_part_cam = New ADODB.Recordset
            ' The connection comes from the Command built by comando_sql_m6, so none is passed
            ' here.
            recset_part_cam.Open(comando_sql_m6("select * from correos_tag_gprs_conf where cuenta = ? and tag = ?", cuenta, tag), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            While recset_part_cam.EOF = False

                recset_tipo = New ADODB.Recordset
                ' This checks whether this tag e-mail contact is enabled for the event's tipo.
                ' Only the existence of a row matters, not its contents.
                recset_tipo.Open(comando_sql_m6("select * from correos_tag_gprs_tipo where tag = ? and id_mail = ? and tipo = ?", tag, recset_part_cam.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If recset_tipo.EOF = False Then

                    ' One correos row is written per enabled contact. The description is built as
                    ' "descripcion - nom_part - (grupo)", so "Alarma", "Casa" and "G1" give
                    ' "Alarma - Casa - (G1)". Date and time are stored as strings in the same
                    ' formats computed above.
                    comando_sql_m6("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES (?,?,?,?,?,?,?,?,?,?,?,?)",
                                   cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion & " - " & nom_part & " - (" & grupo & ")", num_part, url.ToString, recset_part_cam.Fields("mail").Value.ToString, Format(fecha_system, "dd/MM/yyyy"), Format(hora_system, "HH:mm:ss")).Execute()

                End If
                ' The tipo recordset is closed on every pass before the variable is reassigned on
                ' the next contact.
                recset_tipo.Close()
                recset_part_cam.MoveNext()
            End While
            recset_part_cam.Close()
        Catch ex As Exception
            Err.Clear()
            ' The log text carries the account, partition, code and description, so the failed
            ' event can be identified from the log alone.
            Call errors_log(ex.Message, "Servidor - Module2.6 - SendSmsWhatsGroupGprs Correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            If recset_tipo IsNot Nothing AndAlso recset_tipo.State > 0 Then recset_tipo.Close()
            If recset_part_cam IsNot Nothing AndAlso recset_part_cam.State > 0 Then recset_part_cam.Close()
        End Try

        Try

            'sms
            rec_sms_msj_part = New ADODB.Recordset
            ' The SMS stage follows the same contact-then-tipo pattern as e-mail, using the
            ' sms_msj_tag_gprs tables.
            rec_sms_msj_part.Open(comando_sql_m6("select * from sms_msj_tag_gprs_conf where cuenta = ? and tag = ?", cuenta, tag), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            While rec_sms_msj_part.EOF = False

                rec_sms_msj_tipo = New ADODB.Recordset
                rec_sms_msj_tipo.Open(comando_sql_m6("select * from sms_msj_tag_gprs_tipo where tag = ? and id_sms = ? and tipo = ?", tag, rec_sms_msj_part.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If rec_sms_msj_tipo.EOF = False Then

                    ' Each contact's number (num_sms) and port (puerto) go to sms_msj. The
                    ' description takes the form "descripcion - (nom_part - (grupo)", for example
                    ' "Alarma - (Casa - (G1)".
                    Call sms_msj(cuenta, nom_cuenta,
                   particion, tipo, prioridad, codigo, descripcion & " - (" &
                   nom_part & " - (" & grupo & ")", num_part, rec_sms_msj_part.Fields("num_sms").Value.ToString, rec_sms_msj_part.Fields("puerto").Value.ToString, url.ToString)

                End If
                rec_sms_msj_tipo.Close()
                rec_sms_msj_part.MoveNext()
            End While
            rec_sms_msj_part.Close()

        Catch ex As Exception
            Err.Clear()
            ' Errors are logged with a distinct tag, here "SMS", so each of the seven Try blocks
            ' can be told apart in the log.
            Call errors_log(ex.Message, "Servidor - Module2.6 - SendSmsWhatsGroupGprs SMS" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            If rec_sms_msj_tipo IsNot Nothing AndAlso rec_sms_msj_tipo.State > 0 Then rec_sms_msj_tipo.Close()
            If rec_sms_msj_part IsNot Nothing AndAlso rec_sms_msj_part.State > 0 Then rec_sms_msj_part.Close()
        End Try

        Try

            'whats
            rec_whats_msj_part = New ADODB.Recordset
            rec_whats_msj_part.Open(comando_sql_m6("select * from whats_msj_tag_gprs_conf where cuenta = ? and tag = ?", cuenta, tag), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            While rec_whats_msj_part.EOF = False

                ' The service is reset for each contact. It stays "" when neither flag is set to
                ' "True".
                Dim service As String = ""

                ' The telegram flag counts only when it is non-null and its text is exactly
                ' "True", which is what a Boolean True gives through ToString.
                If IsDBNull(rec_whats_msj_part.Fields("send_telegram").Value) = False Then
                    If rec_whats_msj_part.Fields("send_telegram").Value.ToString <> "" Then
                        If rec_whats_msj_part.Fields("send_telegram").Value.ToString = "True" Then
                            service = "Telegram"
                        End If
                    End If
                End If

                ' The WhatsApp check runs after the Telegram one. When both flags are "True",
                ' service ends up as "Whatsapp".
                If IsDBNull(rec_whats_msj_part.Fields("send_whatsapp").Value) = False Then
                    If rec_whats_msj_part.Fields("send_whatsapp").Value.ToString <> "" Then
                        If rec_whats_msj_part.Fields("send_whatsapp").Value.ToString = "True" Then
                            service = "Whatsapp"
                        End If
                    End If
                End If

                rec_whats_msj_tipo = New ADODB.Recordset
                ' The WhatsApp tipo table is keyed by a column named id_sms, which holds the
                ' contact's id from whats_msj_tag_gprs_conf.
                rec_whats_msj_tipo.Open(comando_sql_m6("select * from whats_msj_tag_gprs_tipo where tag = ? and id_sms = ? and tipo = ?", tag, rec_whats_msj_part.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If rec_whats_msj_tipo.EOF = False Then

                    ' The whats_msj row stores the contact's num_sms as num_sms1, along with the
                    ' chosen service. The service value may be "".
                    comando_sql_m6("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)",
                                   cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion & " - (" & nom_part & " - (" & grupo & ")", num_part, url.ToString, Format(fecha_system, "dd/MM/yyyy"), Format(hora_system, "HH:mm:ss"), rec_whats_msj_part.Fields("num_sms").Value.ToString, service).Execute()

                    'SEND WS "CENTRAL"
                    Call carga_db_app(codigo, descripcion, cuenta, nom_cuenta, num_part, particion, tipo)

                End If
                rec_whats_msj_tipo.Close()
                rec_whats_msj_part.MoveNext()
            End While
            rec_whats_msj_part.Close()

        Catch ex As Exception
            Err.Clear()
            Call errors_log(ex.Message, "Servidor - Module2.6 - SendSmsWhatsGroupGprs Whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            If rec_whats_msj_tipo IsNot Nothing AndAlso rec_whats_msj_tipo.State > 0 Then rec_whats_msj_tipo.Close()
            If rec_whats_msj_part IsNot Nothing AndAlso rec_whats_msj_part.State > 0 Then rec_whats_msj_part.Close()
        End Try

        Try

            'GPRS POR GRUPOS
            recset = New ADODB.Recordset
            ' The join returns one row per group whose grupos1 link has this account as
            ' cuenta_mst. Each group's nombre drives the three channel lookups below.
            recset.Open(comando_sql_m6("select * from grupos, grupos1 where grupos1.cuenta_mst = ? and grupos1.id_grupo =  grupos.id", cuenta), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' Each channel gets its own Try inside the group loop, so a failure in one channel of
            ' one group is logged and the other channels and groups continue. The outer Catch
            ' covers only the group query and its navigation.
            While recset.EOF = False
                'correo
                Try
                    recset_part_cam = New ADODB.Recordset
                    ' Group e-mail contacts are found by the group's nombre, not by account or
                    ' tag.
                    recset_part_cam.Open(comando_sql_m6("select * from correos_group_conf where grupo = ?", recset.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    While recset_part_cam.EOF = False
                        '########################
                        'VERIFICO TIPO DE COREO
                        '########################
                        recset_tipo = New ADODB.Recordset
                        ' This applies the same tipo filter as the tag stage, but against
                        ' correos_group_tipo for this group and contact.
                        recset_tipo.Open(comando_sql_m6("select * from correos_group_tipo where grupo = ? and id_mail = ? and tipo = ?", recset.Fields("nombre").Value.ToString, recset_part_cam.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If recset_tipo.EOF = False Then
                            '##########################
                            'CONF MAIL
                            'VERIFICAR NOM_CUENTA
                            rec_tag_gprs_sms_correo_whats_msj = New ADODB.Recordset
                            ' An enabled group contact is used only if the account also has at
                            ' least one tag e-mail row. The first such row's nombre replaces
                            ' nom_part in the description, so a row named "Oficina" gives "Alarma
                            ' - Oficina - (G1)".
                            rec_tag_gprs_sms_correo_whats_msj.Open(comando_sql_m6("select * from correos_tag_gprs_conf where cuenta = ? and tag = ?", cuenta, tag), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                            If rec_tag_gprs_sms_correo_whats_msj.EOF = False Then

                                comando_sql_m6("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES (?,?,?,?,?,?,?,?,?,?,?,?)",
                                               cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion & " - " & rec_tag_gprs_sms_correo_whats_msj.Fields("nombre").Value.ToString & " - (" & grupo & ")", num_part, url.ToString, recset_part_cam.Fields("mail").Value.ToString, Format(fecha_system, "dd/MM/yyyy"), Format(hora_system, "HH:mm:ss")).Execute()

                            End If
                            ' This closes the tag lookup opened for the current contact. A new one
                            ' is opened for every enabled group contact.
                            rec_tag_gprs_sms_correo_whats_msj.Close()

                        End If
                        recset_tipo.Close()

                        recset_part_cam.MoveNext()

                    End While
                    recset_part_cam.Close()
                Catch ex As Exception
                    Err.Clear()
                    Call errors_log(ex.Message, "Servidor - Module2.6 - SendSmsWhatsGroupGprs CorreoGrupo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rec_tag_gprs_sms_correo_whats_msj IsNot Nothing AndAlso rec_tag_gprs_sms_correo_whats_msj.State > 0 Then rec_tag_gprs_sms_correo_whats_msj.Close()
                    If recset_tipo IsNot Nothing AndAlso recset_tipo.State > 0 Then recset_tipo.Close()
                    If recset_part_cam IsNot Nothing AndAlso recset_part_cam.State > 0 Then recset_part_cam.Close()
                End Try


                'sms
                Try

                    rec_sms_msj_part = New ADODB.Recordset
                    ' Group SMS contacts are read from sms_msj_group_conf, matched by the group's
                    ' nombre.
                    rec_sms_msj_part.Open(comando_sql_m6("select * from sms_msj_group_conf where grupo = ?", recset.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    While rec_sms_msj_part.EOF = False
                        '########################
                        'VERIFICO TIPO DE SMS
                        '########################
                        rec_sms_msj_tipo = New ADODB.Recordset
                        rec_sms_msj_tipo.Open(comando_sql_m6("select * from sms_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", recset.Fields("nombre").Value.ToString, rec_sms_msj_part.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If rec_sms_msj_tipo.EOF = False Then
                            '##########################
                            'CONF SMS
                            'VERIFICAR NOM_CUENTA
                            rec_tag_gprs_sms_correo_whats_msj = New ADODB.Recordset
                            ' This mirrors the e-mail rule: the group SMS is sent only when the
                            ' account has a tag SMS row, and that row's nombre is placed in the
                            ' description.
                            rec_tag_gprs_sms_correo_whats_msj.Open(comando_sql_m6("select * from sms_msj_tag_gprs_conf where cuenta = ? and tag = ?", cuenta, tag), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                            If rec_tag_gprs_sms_correo_whats_msj.EOF = False Then

                                ' The number and port come from the group contact, while the name
                                ' in the description comes from the account's tag row.
                                Call sms_msj(cuenta, nom_cuenta,
                               particion, tipo, prioridad, codigo, descripcion & " - (" &
                               rec_tag_gprs_sms_correo_whats_msj.Fields("nombre").Value.ToString & " - (" & grupo &
                                 ")", num_part, rec_sms_msj_part.Fields("num_sms").Value.ToString, rec_sms_msj_part.Fields("puerto").Value.ToString, url.ToString)

                            End If
                            rec_tag_gprs_sms_correo_whats_msj.Close()

                        End If
                        rec_sms_msj_tipo.Close()

                        rec_sms_msj_part.MoveNext()

                    End While
                    rec_sms_msj_part.Close()

                Catch ex As Exception
                    Err.Clear()
                    Call errors_log(ex.Message, "Servidor - Module2.6 - SendSmsWhatsGroupGprs SmsGrupo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rec_tag_gprs_sms_correo_whats_msj IsNot Nothing AndAlso rec_tag_gprs_sms_correo_whats_msj.State > 0 Then rec_tag_gprs_sms_correo_whats_msj.Close()
                    If rec_sms_msj_tipo IsNot Nothing AndAlso rec_sms_msj_tipo.State > 0 Then rec_sms_msj_tipo.Close()
                    If rec_sms_msj_part IsNot Nothing AndAlso rec_sms_msj_part.State > 0 Then rec_sms_msj_part.Close()
                End Try

                'whats
                Try

                    rec_whats_msj_part = New ADODB.Recordset
                    ' Group WhatsApp contacts are read from whats_msj_group_conf, with the same
                    ' flag handling as the tag stage.
                    rec_whats_msj_part.Open(comando_sql_m6("select * from whats_msj_group_conf where grupo = ?", recset.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    While rec_whats_msj_part.EOF = False
                        '########################
                        'VERIFICO TIPO DE WHATS
                        '########################
                        Dim service As String = ""

                        ' Telegram is checked first, so if both flags are "True" the WhatsApp
                        ' check below overrides it.
                        If IsDBNull(rec_whats_msj_part.Fields("send_telegram").Value) = False Then
                            If rec_whats_msj_part.Fields("send_telegram").Value.ToString <> "" Then
                                If rec_whats_msj_part.Fields("send_telegram").Value.ToString = "True" Then
                                    service = "Telegram"
                                End If
                            End If
                        End If

                        If IsDBNull(rec_whats_msj_part.Fields("send_whatsapp").Value) = False Then
                            If rec_whats_msj_part.Fields("send_whatsapp").Value.ToString <> "" Then
                                If rec_whats_msj_part.Fields("send_whatsapp").Value.ToString = "True" Then
                                    service = "Whatsapp"
                                End If
                            End If
                        End If

                        rec_whats_msj_tipo = New ADODB.Recordset
                        ' The group tipo filter uses the group's nombre and the contact's id,
                        ' stored in the id_sms column.
                        rec_whats_msj_tipo.Open(comando_sql_m6("select * from whats_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", recset.Fields("nombre").Value.ToString, rec_whats_msj_part.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If rec_whats_msj_tipo.EOF = False Then
                            rec_tag_gprs_sms_correo_whats_msj = New ADODB.Recordset
                            ' The group WhatsApp notice requires a tag WhatsApp row for this
                            ' account and tag. Its nombre is used in the description.
                            rec_tag_gprs_sms_correo_whats_msj.Open(comando_sql_m6("select * from whats_msj_tag_gprs_conf where cuenta = ? and tag = ?", cuenta, tag), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                            If rec_tag_gprs_sms_correo_whats_msj.EOF = False Then

                                comando_sql_m6("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)",
                                               cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion & " - (" & rec_tag_gprs_sms_correo_whats_msj.Fields("nombre").Value.ToString & " - (" & grupo & ")", num_part, url.ToString, Format(fecha_system, "dd/MM/yyyy"), Format(hora_system, "HH:mm:ss"), rec_whats_msj_part.Fields("num_sms").Value.ToString, service).Execute()

                                'SEND WS "CENTRAL"
                                Call carga_db_app(codigo, descripcion, cuenta, nom_cuenta, num_part, particion, tipo)

                            End If
                            rec_tag_gprs_sms_correo_whats_msj.Close()

                        End If
                        rec_whats_msj_tipo.Close()

                        rec_whats_msj_part.MoveNext()

                    End While
                    rec_whats_msj_part.Close()

                Catch ex As Exception
                    Err.Clear()
                    Call errors_log(ex.Message, "Servidor - Module2.6 - SendSmsWhatsGroupGprs WhatsGrupo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rec_tag_gprs_sms_correo_whats_msj IsNot Nothing AndAlso rec_tag_gprs_sms_correo_whats_msj.State > 0 Then rec_tag_gprs_sms_correo_whats_msj.Close()
                    If rec_whats_msj_tipo IsNot Nothing AndAlso rec_whats_msj_tipo.State > 0 Then rec_whats_msj_tipo.Close()
                    If rec_whats_msj_part IsNot Nothing AndAlso rec_whats_msj_part.State > 0 Then rec_whats_msj_part.Close()
                End Try

                ' The next group is reached only after all three channel blocks have run, whether
                ' or not they failed.
                recset.MoveNext()
            End While
            recset.Close()
        Catch ex As Exception
            Err.Clear()
            Call errors_log(ex.Message, "Servidor - Module2.6 - SendSmsWhatsGroupGprs Grupos" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            If recset IsNot Nothing AndAlso recset.State > 0 Then recset.Close()
        End Try


    End Sub

    ''' <summary>
    ''' Builds an ADODB.Command on the shared connection dbs, adding one input parameter per value
    ''' in order, to match the "?" placeholders positionally. Callers either pass it to
    ''' Recordset.Open for selects or call Execute for inserts. Every value is sent as Unicode text,
    ''' so an account 1234 is bound as "1234".
    ''' </summary>
    Private Function comando_sql_m6(ByVal sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim comando As New ADODB.Command
        comando.ActiveConnection = dbs
        comando.CommandText = sql
        For Each valor As Object In valores
            Dim texto As String = ""
            ' Nothing and DBNull are both bound as an empty string, not as a database null.
            If valor IsNot Nothing AndAlso Not IsDBNull(valor) Then texto = valor.ToString
            ' The size is at least 1, so an empty string still gets a positive length for the
            ' variable-length parameter. For example, "" gets size 1 and "Casa" gets size 4. The
            ' parameter is unnamed because binding is by position.
            comando.Parameters.Append(comando.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), texto))
        Next
        Return comando
    End Function

End Module
