Imports ADODB
Imports System.Threading
Partial Module Module2_5

    ''' <summary>
    ''' Fans one alarm event out to every notification channel configured for its account and then
    ''' for each group the account belongs to. It first builds one map link and, when a camera line
    ''' is given, starts a snapshot save; every queued row then reuses that link and image path. The
    ''' argument must hold at least 14 elements in the order read below. Every failure is logged
    ''' through errors_log and swallowed, so the caller never sees an exception.
    ''' </summary>
    Private Sub verifica_group_sms_mail_notify(array_sms_msj_whats_mail As Object())

        ' Elements 0 to 10 are copied into named locals and passed unchanged into every queue row
        ' and sms_msj call below; they stay Object, so comparisons and concatenation on them are
        ' late bound.
        Dim cuenta As Object = array_sms_msj_whats_mail(0)
        Dim nom_cuenta As Object = array_sms_msj_whats_mail(1)
        Dim particion As Object = array_sms_msj_whats_mail(2)
        Dim tipo As Object = array_sms_msj_whats_mail(3)
        Dim prioridad As Object = array_sms_msj_whats_mail(4)
        Dim codigo As Object = array_sms_msj_whats_mail(5)
        Dim descripcion As Object = array_sms_msj_whats_mail(6)
        Dim num_part As Object = array_sms_msj_whats_mail(7)
        Dim transferencia As Object = array_sms_msj_whats_mail(8)
        Dim ciudad As Object = array_sms_msj_whats_mail(9)
        Dim provincia As Object = array_sms_msj_whats_mail(10)

        ' Element 11 is the camera line; an empty value means no snapshot is saved and name_img
        ' stays empty.
        Dim linea_imagen As Object = array_sms_msj_whats_mail(11)

        ' Elements 12 and 13 are not used here; they are only forwarded to the snapshot thread.
        Dim comarca As Object = array_sms_msj_whats_mail(12)
        Dim tipologia As Object = array_sms_msj_whats_mail(13)

        ' These recordsets are reused: the account-level loops open them first, and the group loop
        ' later reopens them once per group.
        Dim rs_correos_conf, rs_correos_tipo, rs_sms_msj_conf, rs_sms_msj_tipo, rs_whats_conf, rs_whats_tipo, grupos As Recordset
        Dim url_cam_linea As Object
        url_cam_linea = linea_imagen

        Try

            Dim coors_wgp As String
            coors_wgp = ""

            Dim link_pos_gps As String
            link_pos_gps = ""

            Dim rs_maps_google As New Recordset
            rs_maps_google.Open("Select cuenta,nombre,maps_google from cliente where cuenta = '" & texto_sql(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_maps_google.EOF = False Then
                If IsDBNull(rs_maps_google.Fields("maps_google").Value) = False Then
                    If rs_maps_google.Fields("maps_google").Value.ToString <> "" Then
                        coors_wgp = borra_space(rs_maps_google.Fields("maps_google").Value.ToString)
                        Dim latitud_mapa As String = coors_wgp
                        ' Uri.EscapeDataString percent-encodes the cleaned coordinates so that
                        ' commas and other reserved characters survive inside the q parameter.
                        link_pos_gps = "https://www.google.com/maps?q=" & (Uri.EscapeDataString(latitud_mapa)).ToString
                    End If
                End If
            End If
            rs_maps_google.Close()
            rs_maps_google = Nothing
            ' Runs after the account lookup, so when both city and province are non-empty they
            ' replace the stored coordinates in the link. If either is empty, the map field's link
            ' is kept, or the link stays empty when that field is also blank.
            If ciudad <> "" And provincia <> "" Then
                coors_wgp = borra_space(ciudad & "," & provincia)
                Dim latitud_mapa As String = coors_wgp
                link_pos_gps = "https://www.google.com/maps?q=" & (Uri.EscapeDataString(latitud_mapa)).ToString
            End If

            Dim fecha_img, hora_img, name_img, folder_img As String
            name_img = ""

            ' A snapshot is started only when a camera line is present. Otherwise every queued row
            ' still gets "/images/" with an empty file name in url_cam.
            If url_cam_linea <> "" Then

                ' fecha_mon and hora_mon are read from outside this method. If either cannot be
                ' parsed, DateTime.Parse throws into the outermost Catch, and no notification is
                ' queued for this event.
                fecha_img = Format(DateTime.Parse(fecha_mon), "yyyy-MM-dd")
                hora_img = Format(DateTime.Parse(hora_mon), "HH-mm-ss")
                ' The name is the account, a dash, the date, then the time with no separator
                ' between date and time, ending in .jpg. Two events for one account in the same
                ' second produce the same name.
                name_img = cuenta & "-" & fecha_img & hora_img & ".jpg"
                ' With a system drive of "C:", the path becomes "C:/sitios/tellatra/images/<name>";
                ' the queue rows store only the "/images/<name>" part.
                folder_img = Environ("systemdrive") + "/sitios/tellatra/images/" & name_img

                ' VB declares upper bound 4, so the array has five slots; slot 4 is never filled
                ' and is passed to grabar_file_url as Nothing.
                Dim arr_url_cam_m5(4) As String
                arr_url_cam_m5(0) = folder_img
                arr_url_cam_m5(1) = url_cam_linea
                arr_url_cam_m5(2) = comarca
                arr_url_cam_m5(3) = tipologia

                ' thread_url_cam_m5 is declared outside this method and is overwritten on each
                ' call. The save runs concurrently, so the rows below can be inserted before the
                ' image file exists.
                thread_url_cam_m5 = New Thread(AddressOf grabar_file_url)
                ' As a background thread, it does not keep the service process alive if the
                ' process is shutting down.
                thread_url_cam_m5.IsBackground = True
                thread_url_cam_m5.Start(arr_url_cam_m5)
            End If

            ' E-mail has its own Try, so an error here is logged and processing still continues to
            ' SMS.
            Try

                rs_correos_conf = New Recordset
                ' Each correos_conf row is a recipient. A row is queued only when correos_tipo has
                ' an entry linking that recipient's id to this event's tipo.
                rs_correos_conf.Open("select * from correos_conf where cuenta = '" & texto_sql(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Do While rs_correos_conf.EOF = False

                    rs_correos_tipo = New Recordset
                    rs_correos_tipo.Open("select * from correos_tipo where cuenta = '" & texto_sql(cuenta) & "' and id_mail = '" & texto_sql((rs_correos_conf.Fields("id").Value).ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_correos_tipo.EOF = False Then
                        ' The id is compared as text. Every value goes through texto_sql, so
                        ' embedded single quotes are doubled rather than ending the literal.
                        dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descripcion) & "','" & texto_sql(num_part) & "','" & texto_sql(link_pos_gps) & "','" & texto_sql((rs_correos_conf.Fields("mail").Value).ToString) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & "/images/" & texto_sql(name_img) & "')")
                    End If
                    ' The per-recipient type recordset is closed before advancing, so only one is
                    ' open at a time.
                    rs_correos_tipo.Close()

                    rs_correos_conf.MoveNext()
                Loop
                rs_correos_conf.Close()
                rs_correos_conf = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.5 - verifica_group_sms_mail_notify Correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                If rs_correos_tipo IsNot Nothing AndAlso rs_correos_tipo.State > 0 Then rs_correos_tipo.Close()
                If rs_correos_conf IsNot Nothing AndAlso rs_correos_conf.State > 0 Then rs_correos_conf.Close()
            End Try

            ' Like the other channels, the account SMS loop has its own Try. An exception here is
            ' logged, and WhatsApp, the app notification and all group channels still run.
            Try
            rs_sms_msj_conf = New Recordset
            rs_sms_msj_conf.Open("select * from sms_msj_conf where cuenta = '" & texto_sql(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While rs_sms_msj_conf.EOF = False

                rs_sms_msj_tipo = New Recordset
                rs_sms_msj_tipo.Open("select * from sms_msj_tipo where cuenta = '" & texto_sql(cuenta) & "' and id_sms = '" & texto_sql((rs_sms_msj_conf.Fields("id").Value).ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_sms_msj_tipo.EOF = False Then
                    ' SMS is not queued through a table here; each matching recipient's num_sms
                    ' and puerto are handed to sms_msj with the map link.
                    sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, (rs_sms_msj_conf.Fields("num_sms").Value).ToString, (rs_sms_msj_conf.Fields("puerto").Value).ToString, link_pos_gps)
                End If
                rs_sms_msj_tipo.Close()

                rs_sms_msj_conf.MoveNext()
            Loop
            rs_sms_msj_conf.Close()
            rs_sms_msj_conf = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.5 - verifica_group_sms_mail_notify SMS" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                If rs_sms_msj_tipo IsNot Nothing AndAlso rs_sms_msj_tipo.State > 0 Then rs_sms_msj_tipo.Close()
                If rs_sms_msj_conf IsNot Nothing AndAlso rs_sms_msj_conf.State > 0 Then rs_sms_msj_conf.Close()
            End Try

            Try

                rs_whats_conf = New Recordset
                rs_whats_conf.Open("select * from whats_msj_conf where cuenta = '" & texto_sql(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Do While rs_whats_conf.EOF = False

                    ' The service is reset for every recipient. WhatsApp is tested after Telegram,
                    ' so a row with both flags "True" is queued as "Whatsapp". A row with neither
                    ' flag is queued with an empty service.
                    Dim send_service As String = ""
                    If IsDBNull(rs_whats_conf.Fields("send_telegram").Value) = False Then
                        If rs_whats_conf.Fields("send_telegram").Value.ToString <> "" Then
                            ' A boolean field's ToString yields "True", which is the only value
                            ' that selects the service.
                            If rs_whats_conf.Fields("send_telegram").Value.ToString = "True" Then
                                send_service = "Telegram"
                            End If
                        End If
                    End If

                    If IsDBNull(rs_whats_conf.Fields("send_whatsapp").Value) = False Then
                        If rs_whats_conf.Fields("send_whatsapp").Value.ToString <> "" Then
                            If rs_whats_conf.Fields("send_whatsapp").Value.ToString = "True" Then
                                send_service = "Whatsapp"
                            End If
                        End If
                    End If


                    ' This per-recipient Try sits inside the loop while MoveNext stays outside it,
                    ' so a failing recipient is logged and the loop goes on to the next one.
                    Try
                        rs_whats_tipo = New Recordset
                        rs_whats_tipo.Open("select * from whats_msj_tipo where cuenta = '" & texto_sql(cuenta) & "' and id_sms = '" & texto_sql((rs_whats_conf.Fields("id").Value).ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_whats_tipo.EOF = False Then
                            ' The insert has its own Try, so carga_db_app still runs when queuing
                            ' the message fails.
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descripcion) & "','" & texto_sql(num_part) & "','" & texto_sql(link_pos_gps) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & texto_sql((rs_whats_conf.Fields("num_sms").Value).ToString) & "','" & texto_sql(send_service) & "','" & "/images/" & texto_sql(name_img) & "')")

                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servidor - Module2.5 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                            End Try
                            ' carga_db_app is called once per matching WhatsApp/Telegram
                            ' recipient, so two matching recipients produce two calls for the same
                            ' event.
                            carga_db_app(codigo, descripcion, cuenta, nom_cuenta, num_part, particion, tipo)
                        End If
                        rs_whats_tipo.Close()

                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.5 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    End Try
                    rs_whats_conf.MoveNext()
                Loop
                rs_whats_conf.Close()

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.5 - verifica_group_sms_mail_notify Whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                ' Only this catch also writes to eventlog_control besides errors_log.
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " & ex.Message)
            End Try

            ' grupos1 links the account (cuenta_mst) to group ids. The group's nombre is then the
            ' key in every group configuration table, so renaming a group detaches its recipients.
            grupos = New Recordset
            grupos.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & texto_sql(cuenta) & "' and grupos1.id_grupo =  grupos.id", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While grupos.EOF = False

                ' Each group channel has its own Try, so one channel failing does not stop the
                ' other channels or the following groups.
                Try

                    rs_correos_conf = New Recordset
                    rs_correos_conf.Open("select * from correos_group_conf where grupo = '" & texto_sql((grupos.Fields("nombre").Value).ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rs_correos_conf.EOF = False

                        rs_correos_tipo = New Recordset
                        rs_correos_tipo.Open("select * from correos_group_tipo where grupo = '" & texto_sql((grupos.Fields("nombre").Value).ToString) & "' and id_mail = '" & texto_sql((rs_correos_conf.Fields("id").Value).ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_correos_tipo.EOF = False Then
                            ' Account and group lists are not merged. An address configured in
                            ' both produces two correos rows for the same event.
                            dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descripcion) & "','" & texto_sql(num_part) & "','" & texto_sql(link_pos_gps) & "','" & texto_sql((rs_correos_conf.Fields("mail").Value).ToString) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & "/images/" & texto_sql(name_img) & "')")
                        End If
                        rs_correos_tipo.Close()

                        rs_correos_conf.MoveNext()
                    Loop
                    rs_correos_conf.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - verifica_group_sms_mail_notify - grupo correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rs_correos_tipo IsNot Nothing AndAlso rs_correos_tipo.State > 0 Then rs_correos_tipo.Close()
                    If rs_correos_conf IsNot Nothing AndAlso rs_correos_conf.State > 0 Then rs_correos_conf.Close()
                End Try

                Try
                    rs_sms_msj_conf = New Recordset
                    rs_sms_msj_conf.Open("select * from sms_msj_group_conf where grupo = '" & texto_sql((grupos.Fields("nombre").Value).ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rs_sms_msj_conf.EOF = False

                        rs_sms_msj_tipo = New Recordset
                        rs_sms_msj_tipo.Open("select * from sms_msj_group_tipo where grupo = '" & texto_sql((grupos.Fields("nombre").Value).ToString) & "' and id_sms = '" & texto_sql((rs_sms_msj_conf.Fields("id").Value).ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_sms_msj_tipo.EOF = False Then
                            ' The group SMS path calls sms_msj the same way as the account path,
                            ' using the group recipient's number and port.
                            sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, (rs_sms_msj_conf.Fields("num_sms").Value).ToString, (rs_sms_msj_conf.Fields("puerto").Value).ToString, link_pos_gps)
                        End If
                        rs_sms_msj_tipo.Close()

                        rs_sms_msj_conf.MoveNext()
                    Loop
                    rs_sms_msj_conf.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - verifica_group_sms_mail_notify - grupo sms" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rs_sms_msj_tipo IsNot Nothing AndAlso rs_sms_msj_tipo.State > 0 Then rs_sms_msj_tipo.Close()
                    If rs_sms_msj_conf IsNot Nothing AndAlso rs_sms_msj_conf.State > 0 Then rs_sms_msj_conf.Close()
                End Try

                Try

                    rs_whats_conf = New Recordset
                    rs_whats_conf.Open("select * from whats_msj_group_conf where grupo = '" & texto_sql((grupos.Fields("nombre").Value).ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    ' The service choice below follows the same rule as the account loop, with
                    ' WhatsApp overriding Telegram.
                    Do While rs_whats_conf.EOF = False

                        Dim send_service As String = ""
                        If IsDBNull(rs_whats_conf.Fields("send_telegram").Value) = False Then
                            If rs_whats_conf.Fields("send_telegram").Value.ToString <> "" Then
                                If rs_whats_conf.Fields("send_telegram").Value.ToString = "True" Then
                                    send_service = "Telegram"
                                End If
                            End If
                        End If
                        If IsDBNull(rs_whats_conf.Fields("send_whatsapp").Value) = False Then
                            If rs_whats_conf.Fields("send_whatsapp").Value.ToString <> "" Then
                                If rs_whats_conf.Fields("send_whatsapp").Value.ToString = "True" Then
                                    send_service = "Whatsapp"
                                End If
                            End If
                        End If

                        rs_whats_tipo = New Recordset
                        rs_whats_tipo.Open("select * from whats_msj_group_tipo where grupo = '" & texto_sql((grupos.Fields("nombre").Value).ToString) & "' and id_sms = '" & texto_sql((rs_whats_conf.Fields("id").Value).ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_whats_tipo.EOF = False Then

                            ' As in the account loop, this insert has its own Try, so carga_db_app
                            ' and the rest of this group's WhatsApp recipients still run when
                            ' queuing the message fails.
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descripcion) & "','" & texto_sql(num_part) & "','" & texto_sql(link_pos_gps) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & texto_sql((rs_whats_conf.Fields("num_sms").Value).ToString) & "','" & texto_sql(send_service) & "','" & "/images/" & texto_sql(name_img) & "')")
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                            End Try

                            carga_db_app(codigo, descripcion, cuenta, nom_cuenta, num_part, particion, tipo)

                        End If
                        rs_whats_tipo.Close()

                        rs_whats_conf.MoveNext()
                    Loop
                    rs_whats_conf.Close()
                    ' This recordset is released here after a clean pass, or closed by the Catch;
                    ' the e-mail and SMS group recordsets are reassigned on the next group.
                    rs_whats_conf = Nothing

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - verifica_group_sms_mail_notify - grupo whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rs_whats_tipo IsNot Nothing AndAlso rs_whats_tipo.State > 0 Then rs_whats_tipo.Close()
                    If rs_whats_conf IsNot Nothing AndAlso rs_whats_conf.State > 0 Then rs_whats_conf.Close()
                End Try
                ' MoveNext sits outside the channel Trys, so every group is visited even when its
                ' channels fail.
                grupos.MoveNext()
            Loop
            grupos.Close()
            grupos = Nothing

        Catch ex As Exception
            ' This is the last-resort handler: nothing is rethrown, and partial work already
            ' queued is not undone.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - verifica_group_sms_mail_notify" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
        End Try

    End Sub

    ''' <summary>
    ''' Convert.ToString turns Nothing and DBNull into "" and any other value into text. Every
    ''' single quote is then doubled, so "O'Neil" becomes "O''Neil" inside the quoted SQL literals.
    ''' </summary>
    Private Function texto_sql(valor As Object) As String
        Return Convert.ToString(valor).Replace("'", "''")
    End Function

End Module
