Partial Module Module2_8

    ''' <summary>
    ''' Makes a value safe to place inside a single-quoted SQL literal by doubling each apostrophe,
    ''' so O'Brien becomes O''Brien. Concatenating with an empty string first turns Nothing into an
    ''' empty string rather than failing.
    ''' </summary>
    Private Function txt_sql(valor As Object) As String
        Return CStr(valor & "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Queues every notification for one alarm event, using the fourteen elements of the array as
    ''' positions 0 to 13. It resolves a map link, starts a snapshot save, then writes rows to the
    ''' correos and whats_msj tables, calls sms_msj and carga_db_app for the account's own contacts,
    ''' and then does the same for each group the account belongs to.
    ''' </summary>
    Private Sub verifica_group_sms_mail_notify(array_sms_msj_whats_mail As Object())


        ' These reads sit outside the Try, so an array with fewer than fourteen elements throws to
        ' the caller instead of being logged here.
        Dim cuenta = array_sms_msj_whats_mail(0)
        Dim nom_cuenta = array_sms_msj_whats_mail(1)
        Dim particion = array_sms_msj_whats_mail(2)
        Dim tipo = array_sms_msj_whats_mail(3)
        Dim prioridad = array_sms_msj_whats_mail(4)
        Dim codigo = array_sms_msj_whats_mail(5)
        Dim descrip = array_sms_msj_whats_mail(6)
        Dim num_part = array_sms_msj_whats_mail(7)
        Dim nom_usu = array_sms_msj_whats_mail(8)
        Dim telefono = array_sms_msj_whats_mail(9)
        Dim email = array_sms_msj_whats_mail(10)
        Dim url_cam = array_sms_msj_whats_mail(11)
        Dim nom_disp = array_sms_msj_whats_mail(12)
        Dim path = array_sms_msj_whats_mail(13)
        Dim url_camara = url_cam


        Try
            Dim busca_loc_google As String = ""
            Dim url_google As String = ""
            Dim rec_datos_casa As New ADODB.Recordset
            ' The account's maps_google value is the default map query. If there is no cliente
            ' row, or the value is null or empty, url_google stays empty and every queued row gets
            ' an empty url.
            rec_datos_casa.Open("Select cuenta,nombre,maps_google from cliente where cuenta = '" & txt_sql(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rec_datos_casa.EOF = False Then
                If (IsDBNull(rec_datos_casa.Fields("maps_google").Value) = False) Then
                    If Not rec_datos_casa.Fields("maps_google").Value.ToString = "" Then
                        busca_loc_google = borra_space(rec_datos_casa.Fields("maps_google").Value.ToString)
                        ' EscapeDataString percent-encodes the query, so a comma becomes %2C, and
                        ' "-34.6,-58.4" is sent as "-34.6%2C-58.4".
                        url_google = "https://www.google.com/maps?q=" & Uri.EscapeDataString(busca_loc_google).ToString
                    End If

                End If
            End If
            rec_datos_casa.Close()
            rec_datos_casa = Nothing

            ' When both telefono and email are non-empty, their values joined by a comma replace
            ' the cliente query. For example, "-34.6" and "-58.4" produce the query "-34.6,-58.4".
            ' Because And does not short-circuit, both comparisons always run.
            If telefono <> "" And email <> "" Then

                busca_loc_google = borra_space(telefono & "," & email)
                url_google = "https://www.google.com/maps?q=" & Uri.EscapeDataString(busca_loc_google).ToString
            End If


            ' This stays empty when there is no camera URL, so the url_cam column then receives
            ' only "/images/".
            Dim path_url_foto = ""
            If url_camara <> "" Then
                ' The shared fecha_mon and hora_mon strings must parse as dates. If they don't,
                ' the exception jumps to the outer handler, and no notification for this event is
                ' queued.
                Dim fecha_url = Format(DateTime.Parse(fecha_mon), "yyyy-MM-dd")
                Dim hora_url = Format(DateTime.Parse(hora_mon), "HH-mm-ss")

                ' Account 1234 gives 1234-yyyy-MM-ddHH-mm-ss.jpg. The date and time are written
                ' with no separator between them, and this same name is stored in every url_cam
                ' column below.
                path_url_foto = cuenta & "-" & fecha_url & hora_url & ".jpg"
                Dim carp As String = Environ("systemdrive") & "/sitios/tellatra/images/" & path_url_foto
                ' The array is passed as the single thread argument. grabar_file_url receives the
                ' target file path, camera URL, device name and path at indexes 0 to 3.
                Dim array_url(4) As String
                array_url(0) = carp
                array_url(1) = url_camara
                array_url(2) = nom_disp
                array_url(3) = path

                ' The snapshot is saved on its own background thread, so the queue inserts below
                ' don't wait for it. The rows record the image name whether or not the save later
                ' succeeds. IsBackground keeps the thread from holding the service process open.
                ' Each call replaces the reference held in the shared thread_url_cam_m8 field.
                thread_url_cam_m8 = New Threading.Thread(AddressOf grabar_file_url)
                thread_url_cam_m8.IsBackground = True
                thread_url_cam_m8.Start(array_url)
            End If


            ' The e-mail pass has its own handler, so a failing query or insert here is logged and
            ' processing continues with SMS.
            Dim rec_via As New ADODB.Recordset
            Dim rec_via_tipo As ADODB.Recordset = Nothing
            Try
                rec_via.Open("select * from correos_conf where cuenta = '" & txt_sql(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While rec_via.EOF = False

                    rec_via_tipo = New ADODB.Recordset
                    ' A configured address gets mail only if a correos_tipo row links its id to
                    ' this event's tipo. Any number of matching rows still produces one insert per
                    ' address.
                    rec_via_tipo.Open("select * from correos_tipo where cuenta = '" & txt_sql(cuenta) & "' and id_mail = '" & txt_sql(rec_via.Fields("id").Value.ToString) & "' and tipo = '" & txt_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rec_via_tipo.EOF = False Then

                        ' grabar solo en la DB

                        dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & txt_sql(cuenta) & "','" & txt_sql(nom_cuenta) & "','" & txt_sql(particion) & "','" & txt_sql(tipo) & "','" & txt_sql(prioridad) & "','" & txt_sql(codigo) & "','" & txt_sql(descrip) & "','" & txt_sql(num_part) & "','" & txt_sql(url_google) & "','" & txt_sql(rec_via.Fields("mail").Value.ToString) & "','" & txt_sql(fecha_mon) & "','" & txt_sql(hora_mon) & "','" & "/images/" & txt_sql(path_url_foto) & "')", , ADODB.CommandTypeEnum.adCmdText)

                    End If
                    rec_via_tipo.Close()

                    rec_via.MoveNext()
                End While
                rec_via.Close()
                rec_via = Nothing
            Catch ex As Exception
                ' Clearing the legacy Err object keeps this failure from showing through Err to
                ' code that runs later.
                Err.Clear()

                errors_log(ex.Message, "Servidor - Module2.8 - verifica_group_sms_mail_notify Correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                If rec_via_tipo IsNot Nothing AndAlso rec_via_tipo.State > 0 Then rec_via_tipo.Close()
                If rec_via IsNot Nothing AndAlso rec_via.State > 0 Then rec_via.Close()

            End Try

            ' The SMS pass has its own handler. An exception here is logged, and the WhatsApp and
            ' group passes still run.
            Dim rec_sms As New ADODB.Recordset
            Dim rec_sms_tipo As ADODB.Recordset = Nothing
            Try
            rec_sms.Open("select * from sms_msj_conf where cuenta = '" & txt_sql(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While rec_sms.EOF = False

                rec_sms_tipo = New ADODB.Recordset
                rec_sms_tipo.Open("select * from sms_msj_tipo where cuenta = '" & txt_sql(cuenta) & "' and id_sms = '" & txt_sql(rec_sms.Fields("id").Value.ToString) & "' and tipo = '" & txt_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rec_sms_tipo.EOF = False Then
                    ' Each matching number and port is handed to sms_msj together with the map
                    ' link. The picture path is not passed on SMS.
                    sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descrip, num_part, rec_sms.Fields("num_sms").Value.ToString, rec_sms.Fields("puerto").Value.ToString, url_google)
                End If
                rec_sms_tipo.Close()

                rec_sms.MoveNext()
            End While
            rec_sms.Close()
            rec_sms = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.8 - verifica_group_sms_mail_notify SMS" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                If rec_sms_tipo IsNot Nothing AndAlso rec_sms_tipo.State > 0 Then rec_sms_tipo.Close()
                If rec_sms IsNot Nothing AndAlso rec_sms.State > 0 Then rec_sms.Close()
            End Try

            Try
                Dim rec_whats As New ADODB.Recordset
                rec_whats.Open("select * from whats_msj_conf where cuenta = '" & txt_sql(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While rec_whats.EOF = False
                    ' If neither flag is set, the service column gets an empty string.
                    Dim serv = ""

                    ' The flag must read exactly "True". That is how a boolean field converts to
                    ' text, so other spellings or values do not select Telegram.
                    If IsDBNull(rec_whats.Fields("send_telegram").Value) = False Then
                        If Not rec_whats.Fields("send_telegram").Value.ToString = "" Then
                            If rec_whats.Fields("send_telegram").Value.ToString = "True" Then
                                serv = "Telegram"
                            End If
                        End If
                    End If
                    ' Checked after Telegram, so a contact with both flags True is queued as
                    ' Whatsapp only.
                    If IsDBNull(rec_whats.Fields("send_whatsapp").Value) = False Then
                        If Not rec_whats.Fields("send_whatsapp").Value.ToString = "" Then
                            If rec_whats.Fields("send_whatsapp").Value.ToString = "True" Then
                                serv = "Whatsapp"
                            End If
                        End If
                    End If

                    Try
                        Dim rec_whats_tipo As New ADODB.Recordset
                        rec_whats_tipo.Open("select * from whats_msj_tipo where cuenta = '" & txt_sql(cuenta) & "' and id_sms = '" & txt_sql(rec_whats.Fields("id").Value.ToString) & "' and tipo = '" & txt_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rec_whats_tipo.EOF = False Then
                            ' A failed insert is logged by this inner handler, and carga_db_app
                            ' below still runs for the same contact.
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & txt_sql(cuenta) & "','" & txt_sql(nom_cuenta) & "','" & txt_sql(particion) & "','" & txt_sql(tipo) & "','" & txt_sql(prioridad) & "','" & txt_sql(codigo) & "','" & txt_sql(descrip) & "','" & txt_sql(num_part) & "','" & txt_sql(url_google) & "','" & txt_sql(fecha_mon) & "','" & txt_sql(hora_mon) & "','" & txt_sql(rec_whats.Fields("num_sms").Value.ToString) & "','" & serv & "','" & "/images/" & txt_sql(path_url_foto) & "')", , ADODB.CommandTypeEnum.adCmdText)
                            Catch ex As Exception
                                Err.Clear()

                                errors_log(ex.Message, "Servidor - Module2.8 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)

                            End Try
                            ' Called once for every WhatsApp or Telegram contact matched to this
                            ' tipo, so several matching contacts mean several calls for one event.
                            carga_db_app(codigo, descrip, cuenta, nom_cuenta, num_part, particion, tipo)
                        End If
                        rec_whats_tipo.Close()
                    Catch ex As Exception
                        Err.Clear()

                        errors_log(ex.Message, "Servidor - Module2.8 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)

                    End Try

                    rec_whats.MoveNext()
                End While
                rec_whats.Close()
            Catch ex As Exception
                Err.Clear()

                errors_log(ex.Message, "Servidor - Module2.8 - verifica_group_sms_mail_notify Whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                ' Only a failure of the whole WhatsApp pass is also written to the Windows event
                ' log. The inner handlers use errors_log alone.
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " & ex.Message)

            End Try

            'grupos
            Dim rec_grupos As New ADODB.Recordset
            ' Joins the group membership rows for this account to their groups. The group's
            ' nombre, not its id, is the key used by every group configuration table below.
            rec_grupos.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & txt_sql(cuenta) & "' and grupos1.id_grupo =  grupos.id", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While rec_grupos.EOF = False

                ' Each channel for a group has its own handler, so a failure in group mail still
                ' lets that group's SMS and WhatsApp passes run.
                Dim rec_via_G As New ADODB.Recordset
                Dim rec_via_tipo_G As ADODB.Recordset = Nothing
                Try

                    rec_via_G.Open("select * from correos_group_conf where grupo = '" & txt_sql(rec_grupos.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While rec_via_G.EOF = False

                        rec_via_tipo_G = New ADODB.Recordset
                        rec_via_tipo_G.Open("select * from correos_group_tipo where grupo = '" & txt_sql(rec_grupos.Fields("nombre").Value.ToString) & "' and id_mail = '" & txt_sql(rec_via_G.Fields("id").Value.ToString) & "' and tipo = '" & txt_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rec_via_tipo_G.EOF = False Then
                            ' There is no check against rows already queued for the account's own
                            ' contacts, so an address set up both ways is queued twice.
                            dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & txt_sql(cuenta) & "','" & txt_sql(nom_cuenta) & "','" & txt_sql(particion) & "','" & txt_sql(tipo) & "','" & txt_sql(prioridad) & "','" & txt_sql(codigo) & "','" & txt_sql(descrip) & "','" & txt_sql(num_part) & "','" & txt_sql(url_google) & "','" & txt_sql(rec_via_G.Fields("mail").Value.ToString) & "','" & txt_sql(fecha_mon) & "','" & txt_sql(hora_mon) & "','" & "/images/" & txt_sql(path_url_foto) & "')", , ADODB.CommandTypeEnum.adCmdText)
                        End If
                        rec_via_tipo_G.Close()

                        rec_via_G.MoveNext()
                    End While
                    rec_via_G.Close()
                Catch ex As Exception
                    Err.Clear()

                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - verifica_group_sms_mail_notify - grupo correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rec_via_tipo_G IsNot Nothing AndAlso rec_via_tipo_G.State > 0 Then rec_via_tipo_G.Close()
                    If rec_via_G IsNot Nothing AndAlso rec_via_G.State > 0 Then rec_via_G.Close()

                End Try
                Dim rec_sms_G As New ADODB.Recordset
                Dim rec_sms_tipo_G As ADODB.Recordset = Nothing
                Try
                    rec_sms_G.Open("select * from sms_msj_group_conf where grupo = '" & txt_sql(rec_grupos.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While rec_sms_G.EOF = False

                        rec_sms_tipo_G = New ADODB.Recordset
                        rec_sms_tipo_G.Open("select * from sms_msj_group_tipo where grupo = '" & txt_sql(rec_grupos.Fields("nombre").Value.ToString) & "' and id_sms = '" & txt_sql(rec_sms_G.Fields("id").Value.ToString) & "' and tipo = '" & txt_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rec_sms_tipo_G.EOF = False Then
                            ' Group SMS calls sms_msj with the same event fields as the account
                            ' path; only the number and port come from the group configuration.
                            sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descrip, num_part, rec_sms_G.Fields("num_sms").Value.ToString, rec_sms_G.Fields("puerto").Value.ToString, url_google)
                        End If
                        rec_sms_tipo_G.Close()

                        rec_sms_G.MoveNext()
                    End While
                    rec_sms_G.Close()
                Catch ex As Exception
                    Err.Clear()

                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - verifica_group_sms_mail_notify - grupo sms" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rec_sms_tipo_G IsNot Nothing AndAlso rec_sms_tipo_G.State > 0 Then rec_sms_tipo_G.Close()
                    If rec_sms_G IsNot Nothing AndAlso rec_sms_G.State > 0 Then rec_sms_G.Close()

                End Try

                Dim rec_whats As New ADODB.Recordset
                Dim rec_whats_tipo As ADODB.Recordset = Nothing
                Try

                    rec_whats.Open("select * from whats_msj_group_conf where grupo = '" & txt_sql(rec_grupos.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While rec_whats.EOF = False
                        Dim serv = ""

                        ' Service selection matches the account path: Whatsapp overrides Telegram,
                        ' and values other than "True" are ignored.
                        If IsDBNull(rec_whats.Fields("send_telegram").Value) = False Then
                            If Not rec_whats.Fields("send_telegram").Value.ToString = "" Then
                                If rec_whats.Fields("send_telegram").Value.ToString = "True" Then
                                    serv = "Telegram"
                                End If
                            End If
                        End If
                        If IsDBNull(rec_whats.Fields("send_whatsapp").Value) = False Then
                            If Not rec_whats.Fields("send_whatsapp").Value.ToString = "" Then
                                If rec_whats.Fields("send_whatsapp").Value.ToString = "True" Then
                                    serv = "Whatsapp"
                                End If
                            End If
                        End If

                        rec_whats_tipo = New ADODB.Recordset
                        rec_whats_tipo.Open("select * from whats_msj_group_tipo where grupo = '" & txt_sql(rec_grupos.Fields("nombre").Value.ToString) & "' and id_sms = '" & txt_sql(rec_whats.Fields("id").Value.ToString) & "' and tipo = '" & txt_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rec_whats_tipo.EOF = False Then
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & txt_sql(cuenta) & "','" & txt_sql(nom_cuenta) & "','" & txt_sql(particion) & "','" & txt_sql(tipo) & "','" & txt_sql(prioridad) & "','" & txt_sql(codigo) & "','" & txt_sql(descrip) & "','" & txt_sql(num_part) & "','" & txt_sql(url_google) & "','" & txt_sql(fecha_mon) & "','" & txt_sql(hora_mon) & "','" & txt_sql(rec_whats.Fields("num_sms").Value.ToString) & "','" & serv & "','" & "/images/" & txt_sql(path_url_foto) & "')", , ADODB.CommandTypeEnum.adCmdText)
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.8 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                            End Try
                            ' As in the account path, the insert has its own handler, so
                            ' carga_db_app still runs after a failed insert.
                            carga_db_app(codigo, descrip, cuenta, nom_cuenta, num_part, particion, tipo)
                        End If
                        rec_whats_tipo.Close()

                        rec_whats.MoveNext()
                    End While
                    rec_whats.Close()
                    rec_whats = Nothing
                Catch ex As Exception
                    Err.Clear()

                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - verifica_group_sms_mail_notify - grupo whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rec_whats_tipo IsNot Nothing AndAlso rec_whats_tipo.State > 0 Then rec_whats_tipo.Close()
                    If rec_whats IsNot Nothing AndAlso rec_whats.State > 0 Then rec_whats.Close()

                End Try

                ' The group cursor moves only after all three channel blocks, so a failure in any
                ' of them still goes on to the next group.
                rec_grupos.MoveNext()
            End While
            rec_grupos.Close()
            rec_grupos = Nothing
            'grupos
        Catch ex As Exception
            Err.Clear()

            ' Reached when the snapshot date parse, the cliente lookup or the group query fails.
            ' Everything not yet queued for this event is dropped, and only this log
            ' line records it.
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - verifica_group_sms_mail_notify" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)

        End Try

    End Sub

End Module
