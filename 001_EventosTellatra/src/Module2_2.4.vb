Imports ADODB
Imports System.Net.Sockets
Imports System.Net.Mail
Imports System.Net.Mime.MediaTypeNames
Imports System.Threading
Imports System.Data.SqlClient

Partial Module Module2_2
    Private Function sql_valor_notif(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
        Return CStr(valor).Replace("'", "''")
    End Function

    Private Sub verifica_group_sms_mail_notify(ByVal array_sms_msj_whats_mail As Object())
        '[0]cuenta,[1]nombre_cuenta,[2]part,[3]tipo,[4]prioridad,[5]codigo,[6]descripcion,[7]num_particion,[8]array
        '[9]cliente,[10]location,[11]cam_img,[12]ean,[13]id_prtg
        Dim cuenta_ As Object = array_sms_msj_whats_mail(0)
        Dim nombre_cuenta As Object = array_sms_msj_whats_mail(1)
        Dim part As Object = array_sms_msj_whats_mail(2)
        Dim tipo As Object = array_sms_msj_whats_mail(3)
        Dim tipo_evento As Object = array_sms_msj_whats_mail(4)
        Dim codigo As Object = array_sms_msj_whats_mail(5)
        Dim descripcion As Object = array_sms_msj_whats_mail(6)
        Dim num_particion As Object = array_sms_msj_whats_mail(7)
        Dim array_datos As Object = array_sms_msj_whats_mail(8)
        Dim cliente As Object = array_sms_msj_whats_mail(9)
        Dim location As Object = array_sms_msj_whats_mail(10)
        Dim url_cam As Object = array_sms_msj_whats_mail(11)
        Dim ean As Object = array_sms_msj_whats_mail(12)
        Dim id_prtg As Object = array_sms_msj_whats_mail(13)
        Dim cam_img As Object = url_cam
        Try
            Dim maps_google As String = ""
            Dim maps_google_url As String = ""
            Dim rec_get_coord As New Recordset
            ' Reads the account's stored map coordinates. A non-empty value is passed through
            ' borra_space and then percent-encoded into a Google Maps query, so a value such as
            ' 19.43,-99.13 becomes q=19.43%2C-99.13. If no row matches, or the field is null or
            ' empty, maps_google_url stays "". Every notice below still carries that empty url.
            rec_get_coord.Open("Select cuenta,nombre,maps_google from cliente where cuenta = '" & sql_valor_notif(cuenta_) & "'", dbs)
            If rec_get_coord.EOF = False Then
                If Not IsDBNull(rec_get_coord.Fields("maps_google").Value) Then
                    If Not rec_get_coord.Fields("maps_google").Value.ToString = "" Then
                        maps_google = borra_space(rec_get_coord.Fields("maps_google").Value.ToString)
                        maps_google_url = "https://www.google.com/maps?q=" + System.Uri.EscapeDataString(maps_google).ToString
                    End If
                End If
            End If
            ' The recordset is closed here, before any notices are queued, so only one lookup
            ' recordset is open at this point.
            rec_get_coord.Close()
            rec_get_coord = Nothing

            ' When the event brings both cliente and location, they are joined as
            ' "cliente,location" and replace whatever coordinates came from the cliente table. The
            ' event's own position therefore takes precedence over the stored one. Because And
            ' does not short-circuit, both values are always compared.
            If cliente <> "" And location <> "" Then
                maps_google = borra_space(cliente & "," & location)
                maps_google_url = "https://www.google.com/maps?q=" + System.Uri.EscapeDataString(maps_google).ToString
            End If
            Dim img_ubq As String = ""

            ' A non-empty camera URL triggers a snapshot. The file name is built from the
            ' module-level fecha_mon and hora_mon, so it reads account-yyyy-MM-ddHH-mm-ss.jpg,
            ' with no separator between the date and the time. Date.Parse uses the current
            ' culture. If either value cannot be parsed, the outer handler catches the error and
            ' no notices are queued for this event.
            If cam_img <> "" Then
                Dim fecha_dia As String = Format(Date.Parse(fecha_mon), "yyyy-MM-dd")
                Dim hora_fecha_ As String = Format(Date.Parse(hora_mon), "HH-mm-ss")
                img_ubq = cuenta_ & "-" & fecha_dia & hora_fecha_ & ".jpg"
                ' The image is written under the system drive's sitios/tellatra/images folder. The
                ' queued rows refer to it only by the relative form /images/ plus the file name.
                Dim path_ As String = Environ("systemdrive") & "/sitios/tellatra/images/" & img_ubq
                ' grabar_file_url receives its arguments positionally through one object. Slot 0
                ' holds the destination path, slot 1 the camera URL, slot 2 ean and slot 3
                ' id_prtg.
                Dim arry(4) As String
                arry(0) = path_
                arry(1) = cam_img
                arry(2) = ean
                arry(3) = id_prtg

                ' The download runs on a background thread and the notices are queued without
                ' waiting for it. A queued row can therefore name an image that is not yet
                ' written, or never written if the download fails. thread_url_cam_m2 is a shared
                ' field, so each call overwrites the reference to the previous thread.
                thread_url_cam_m2 = New Thread(AddressOf grabar_file_url)
                thread_url_cam_m2.IsBackground = True
                thread_url_cam_m2.Start(arry)

            End If

            ' Account-level e-mail has its own handler. A failure here is logged, and SMS,
            ' WhatsApp and the group steps still run.
            Dim correos_conf_val As New Recordset
            Dim correos_tipo_val As Recordset = Nothing
            Try
                correos_conf_val.Open("select * from correos_conf where cuenta = '" & sql_valor_notif(cuenta_) & "'", dbs)
                ' Each configured address for the account is a candidate. It gets a row only if
                ' correos_tipo has an entry for that address's id and this event's tipo. A contact
                ' therefore receives only the event types it was set up for.
                Do Until correos_conf_val.EOF
                    correos_tipo_val = New Recordset
                    correos_tipo_val.Open("select * from correos_tipo where cuenta = '" & sql_valor_notif(cuenta_) & "' and id_mail = '" & sql_valor_notif(correos_conf_val.Fields("id").Value.ToString) & "' and tipo = '" & sql_valor_notif(tipo) & "'", dbs)
                    If correos_tipo_val.EOF = False Then
                        ' One correos row is queued per matching address, and each carries the
                        ' full event plus the map link. When there was no camera, img_ubq is "",
                        ' so url_cam is stored as just /images/.
                        dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & sql_valor_notif(cuenta_) & "','" & sql_valor_notif(nombre_cuenta) & "','" & sql_valor_notif(part) & "','" & sql_valor_notif(tipo) & "','" & sql_valor_notif(tipo_evento) & "','" & sql_valor_notif(codigo) & "','" & sql_valor_notif(descripcion) & "','" & sql_valor_notif(num_particion) & "','" & sql_valor_notif(maps_google_url) & "','" & sql_valor_notif(correos_conf_val.Fields("mail").Value.ToString) & "','" & sql_valor_notif(fecha_mon) & "','" & sql_valor_notif(hora_mon) & "','" & "/images/" & sql_valor_notif(img_ubq) & "')")
                    End If
                    correos_tipo_val.Close()
                    ' MoveNext comes after the per-contact recordset is closed. Each matching
                    ' address is visited once.
                    correos_conf_val.MoveNext()
                Loop
                correos_conf_val.Close()
                correos_conf_val = Nothing
            Catch ex As Exception
                Err.Clear()
                ' The log text repeats the event's identifying fields so a failed mail queue can
                ' be traced to the exact account, partition and code.
                errors_log(ex.Message, "Servidor - Module2.2 - verifica_group_sms_mail_notify Correo" & cuenta_ & " - " & nombre_cuenta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & part & " descrip: " & descripcion)
                If correos_tipo_val IsNot Nothing AndAlso correos_tipo_val.State > 0 Then correos_tipo_val.Close()
                If correos_conf_val IsNot Nothing AndAlso correos_conf_val.State > 0 Then correos_conf_val.Close()
            End Try

            '*****************SMS*MSJ
            Dim sms_msj_conf_val As New Recordset
            Dim sms_msj_tipo_val As Recordset = Nothing
            ' Account-level SMS has its own handler. A failure here is logged, and WhatsApp,
            ' Telegram and the group notices still run for this event.
            Try
            sms_msj_conf_val.Open("select * from sms_msj_conf where cuenta = '" & sql_valor_notif(cuenta_) & "'", dbs)
            Do Until sms_msj_conf_val.EOF
                sms_msj_tipo_val = New Recordset
                sms_msj_tipo_val.Open("select * from sms_msj_tipo where cuenta = '" & sql_valor_notif(cuenta_) & "' and id_sms = '" & sql_valor_notif(sms_msj_conf_val.Fields("id").Value.ToString) & "' and tipo = '" & sql_valor_notif(tipo) & "'", dbs)
                If sms_msj_tipo_val.EOF = False Then
                    ' Matching SMS contacts are not queued in a table. sms_msj is called directly
                    ' with the contact's number, its port column and the map link.
                    sms_msj(cuenta_, nombre_cuenta, part, tipo, tipo_evento, codigo, descripcion, num_particion, sms_msj_conf_val.Fields("num_sms").Value.ToString, sms_msj_conf_val.Fields("puerto").Value.ToString, maps_google_url)
                End If
                sms_msj_tipo_val.Close()
                sms_msj_conf_val.MoveNext()
            Loop
            sms_msj_conf_val.Close()
            sms_msj_conf_val = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.2 - verifica_group_sms_mail_notify SMS" & cuenta_ & " - " & nombre_cuenta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & part & " descrip: " & descripcion)
                If sms_msj_tipo_val IsNot Nothing AndAlso sms_msj_tipo_val.State > 0 Then sms_msj_tipo_val.Close()
                If sms_msj_conf_val IsNot Nothing AndAlso sms_msj_conf_val.State > 0 Then sms_msj_conf_val.Close()
            End Try

            Try
                Dim whats_msj_conf_val As New Recordset
                whats_msj_conf_val.Open("select * from whats_msj_conf where cuenta = '" & sql_valor_notif(cuenta_) & "'", dbs)
                Do Until whats_msj_conf_val.EOF
                    ' Chooses the service label for this contact. send_whatsapp is checked after
                    ' send_telegram, so when both are "True" the label is Whatsapp. When neither
                    ' is set, num_type stays "" and the row is still inserted with an empty
                    ' service.
                    Dim num_type As String = ""
                    If IsDBNull(whats_msj_conf_val.Fields("send_telegram").Value) = False Then
                        If whats_msj_conf_val.Fields("send_telegram").Value.ToString <> "" Then
                            If whats_msj_conf_val.Fields("send_telegram").Value.ToString = "True" Then
                                num_type = "Telegram"
                            End If
                        End If
                    End If

                    If IsDBNull(whats_msj_conf_val.Fields("send_whatsapp").Value) = False Then
                        If whats_msj_conf_val.Fields("send_whatsapp").Value.ToString <> "" Then
                            If whats_msj_conf_val.Fields("send_whatsapp").Value.ToString = "True" Then
                                num_type = "Whatsapp"
                            End If
                        End If
                    End If

                    Try
                        Dim whats_msj_tipo_val As New Recordset
                        ' The type table for this channel links contacts through its id_sms
                        ' column, not an id_mail column.
                        whats_msj_tipo_val.Open("select * from whats_msj_tipo where cuenta = '" & sql_valor_notif(cuenta_) & "' and id_sms = '" & sql_valor_notif(whats_msj_conf_val.Fields("id").Value.ToString) & "' and tipo = '" & sql_valor_notif(tipo) & "'", dbs)
                        If whats_msj_tipo_val.EOF = False Then
                            Try
                                ' The insert has its own handler, so a failed insert is logged and
                                ' carga_db_app below still runs for the same contact.
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & sql_valor_notif(cuenta_) & "','" & sql_valor_notif(nombre_cuenta) & "','" & sql_valor_notif(part) & "','" & sql_valor_notif(tipo) & "','" & sql_valor_notif(tipo_evento) & "','" & sql_valor_notif(codigo) & "','" & sql_valor_notif(descripcion) & "','" & sql_valor_notif(num_particion) & "','" & sql_valor_notif(maps_google_url) & "','" & sql_valor_notif(fecha_mon) & "','" & sql_valor_notif(hora_mon) & "','" & sql_valor_notif(whats_msj_conf_val.Fields("num_sms").Value.ToString) & "','" & sql_valor_notif(num_type) & "','" & "/images/" & sql_valor_notif(img_ubq) & "')")
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servidor - Module2.2 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cuenta_ & " - " & nombre_cuenta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & part & " descrip: " & descripcion)
                            End Try

                            ' carga_db_app runs once for every matching WhatsApp or Telegram
                            ' contact. With three matching contacts it is called three times for
                            ' the same event.
                            Call carga_db_app(codigo, descripcion, cuenta_, nombre_cuenta, num_particion, part, tipo)
                        End If
                        ' If the type query or carga_db_app throws, the handler below logs it and
                        ' the loop moves to the next contact instead of stopping.
                        whats_msj_tipo_val.Close()
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.2 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cuenta_ & " - " & nombre_cuenta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & part & " descrip: " & descripcion)
                    End Try

                    whats_msj_conf_val.MoveNext()
                Loop
                whats_msj_conf_val.Close()
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.2 - verifica_group_sms_mail_notify Whats" & cuenta_ & " - " & nombre_cuenta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & part & " descrip: " & descripcion)
                ' Besides errors_log, this failure is also written to eventlog_control, so a
                ' broken WhatsApp or Telegram configuration shows up in the service's event log.
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " & ex.Message)
            End Try
            '**********************************
            '*********************************************
            Dim rec_grupos3 As New Recordset
            ' Finds every group linked to this account through grupos1.cuenta_mst. All group-level
            ' lookups below match on the group's nombre, not its id. An account in two groups is
            ' processed once per group, so a contact configured in both receives two notices.
            rec_grupos3.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & sql_valor_notif(cuenta_) & "' and grupos1.id_grupo =  grupos.id", dbs)
            Do Until rec_grupos3.EOF

                ' Each group channel has its own handler. A failure in one channel is logged and
                ' the next channel and the next group still run.
                Dim correos_g_conf_val As New Recordset
                Dim correos_g_tipo_val As Recordset = Nothing
                Try
                    ' Same matching as the account-level mail: the group's address must have a
                    ' correos_group_tipo row for this tipo. The inserted row still carries the
                    ' account's identity and event data, not the group's.
                    correos_g_conf_val.Open("select * from correos_group_conf where grupo = '" & sql_valor_notif(rec_grupos3.Fields("nombre").Value.ToString) & "'", dbs)
                    Do Until correos_g_conf_val.EOF
                        correos_g_tipo_val = New Recordset
                        correos_g_tipo_val.Open("select * from correos_group_tipo where grupo = '" & sql_valor_notif(rec_grupos3.Fields("nombre").Value.ToString) & "' and id_mail = '" & sql_valor_notif(correos_g_conf_val.Fields("id").Value.ToString) & "' and tipo = '" & sql_valor_notif(tipo) & "'", dbs)
                        If correos_g_tipo_val.EOF = False Then
                            dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & sql_valor_notif(cuenta_) & "','" & sql_valor_notif(nombre_cuenta) & "','" & sql_valor_notif(part) & "','" & sql_valor_notif(tipo) & "','" & sql_valor_notif(tipo_evento) & "','" & sql_valor_notif(codigo) & "','" & sql_valor_notif(descripcion) & "','" & sql_valor_notif(num_particion) & "','" & sql_valor_notif(maps_google_url) & "','" & sql_valor_notif(correos_g_conf_val.Fields("mail").Value.ToString) & "','" & sql_valor_notif(fecha_mon) & "','" & sql_valor_notif(hora_mon) & "','" & "/images/" & sql_valor_notif(img_ubq) & "')")
                        End If
                        correos_g_tipo_val.Close()

                        correos_g_conf_val.MoveNext()
                    Loop
                    correos_g_conf_val.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - verifica_group_sms_mail_notify - grupo correo" & cuenta_ & " - " & nombre_cuenta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & part & " descrip: " & descripcion)
                    If correos_g_tipo_val IsNot Nothing AndAlso correos_g_tipo_val.State > 0 Then correos_g_tipo_val.Close()
                    If correos_g_conf_val IsNot Nothing AndAlso correos_g_conf_val.State > 0 Then correos_g_conf_val.Close()
                End Try

                Dim sms_msj_g_conf_val As New Recordset
                Dim sms_msj_g_tipo_val As Recordset = Nothing
                Try
                    sms_msj_g_conf_val.Open("select * from sms_msj_group_conf where grupo = '" & sql_valor_notif(rec_grupos3.Fields("nombre").Value.ToString) & "'", dbs)
                    Do Until sms_msj_g_conf_val.EOF
                        sms_msj_g_tipo_val = New Recordset
                        ' Group SMS contacts are matched on id_sms and the event tipo, then sent
                        ' straight through sms_msj with their own number and port.
                        sms_msj_g_tipo_val.Open("select * from sms_msj_group_tipo where grupo = '" & sql_valor_notif(rec_grupos3.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_valor_notif(sms_msj_g_conf_val.Fields("id").Value.ToString) & "' and tipo = '" & sql_valor_notif(tipo) & "'", dbs)
                        If sms_msj_g_tipo_val.EOF = False Then
                            sms_msj(cuenta_, nombre_cuenta, part, tipo, tipo_evento, codigo, descripcion, num_particion, sms_msj_g_conf_val.Fields("num_sms").Value.ToString, sms_msj_g_conf_val.Fields("puerto").Value.ToString, maps_google_url)
                        End If
                        sms_msj_g_tipo_val.Close()
                        sms_msj_g_conf_val.MoveNext()
                    Loop
                    sms_msj_g_conf_val.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - verifica_group_sms_mail_notify - grupo sms" & cuenta_ & " - " & nombre_cuenta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & part & " descrip: " & descripcion)
                    If sms_msj_g_tipo_val IsNot Nothing AndAlso sms_msj_g_tipo_val.State > 0 Then sms_msj_g_tipo_val.Close()
                    If sms_msj_g_conf_val IsNot Nothing AndAlso sms_msj_g_conf_val.State > 0 Then sms_msj_g_conf_val.Close()
                End Try


                Dim whats_msj_g_conf_val As New Recordset
                Dim whats_msj_g_tipo_val As Recordset = Nothing
                Try
                    whats_msj_g_conf_val.Open("select * from whats_msj_group_conf where grupo = '" & sql_valor_notif(rec_grupos3.Fields("nombre").Value.ToString) & "'", dbs)
                    ' The service label follows the same rule as the account-level loop. WhatsApp
                    ' overrides Telegram, and an empty label is still queued.
                    Do Until whats_msj_g_conf_val.EOF
                        Dim num_type As String = ""
                        If IsDBNull(whats_msj_g_conf_val.Fields("send_telegram").Value) = False Then
                            If whats_msj_g_conf_val.Fields("send_telegram").Value.ToString <> "" Then
                                If whats_msj_g_conf_val.Fields("send_telegram").Value.ToString = "True" Then
                                    num_type = "Telegram"
                                End If
                            End If
                        End If

                        If IsDBNull(whats_msj_g_conf_val.Fields("send_whatsapp").Value) = False Then
                            If whats_msj_g_conf_val.Fields("send_whatsapp").Value.ToString <> "" Then
                                If whats_msj_g_conf_val.Fields("send_whatsapp").Value.ToString = "True" Then
                                    num_type = "Whatsapp"
                                End If
                            End If
                        End If

                        whats_msj_g_tipo_val = New Recordset
                        whats_msj_g_tipo_val.Open("select * from whats_msj_group_tipo where grupo = '" & sql_valor_notif(rec_grupos3.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_valor_notif(whats_msj_g_conf_val.Fields("id").Value.ToString) & "' and tipo = '" & sql_valor_notif(tipo) & "'", dbs)
                        If whats_msj_g_tipo_val.EOF = False Then
                            ' As in the account-level path, this insert has its own handler. If it
                            ' fails, the error is logged, and carga_db_app and the rest of this
                            ' group's WhatsApp contacts still run.
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & sql_valor_notif(cuenta_) & "','" & sql_valor_notif(nombre_cuenta) & "','" & sql_valor_notif(part) & "','" & sql_valor_notif(tipo) & "','" & sql_valor_notif(tipo_evento) & "','" & sql_valor_notif(codigo) & "','" & sql_valor_notif(descripcion) & "','" & sql_valor_notif(num_particion) & "','" & sql_valor_notif(maps_google_url) & "','" & sql_valor_notif(fecha_mon) & "','" & sql_valor_notif(hora_mon) & "','" & sql_valor_notif(whats_msj_g_conf_val.Fields("num_sms").Value.ToString) & "','" & sql_valor_notif(num_type) & "','" & "/images/" & sql_valor_notif(img_ubq) & "')")
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cuenta_ & " - " & nombre_cuenta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & part & " descrip: " & descripcion)
                            End Try
                            Call carga_db_app(codigo, descripcion, cuenta_, nombre_cuenta, num_particion, part, tipo)
                        End If
                        whats_msj_g_tipo_val.Close()
                        whats_msj_g_conf_val.MoveNext()
                    Loop
                    whats_msj_g_conf_val.Close()
                    whats_msj_g_conf_val = Nothing
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - verifica_group_sms_mail_notify - grupo whats" & cuenta_ & " - " & nombre_cuenta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & part & " descrip: " & descripcion)
                    If whats_msj_g_tipo_val IsNot Nothing AndAlso whats_msj_g_tipo_val.State > 0 Then whats_msj_g_tipo_val.Close()
                    If whats_msj_g_conf_val IsNot Nothing AndAlso whats_msj_g_conf_val.State > 0 Then whats_msj_g_conf_val.Close()
                End Try


                ' Advances to the next group only after all three channels have been tried for the
                ' current one.
                rec_grupos3.MoveNext()
            Loop
            rec_grupos3.Close()
            rec_grupos3 = Nothing
            '*********************************************
        Catch ex As Exception
            ' This catches anything the inner handlers do not, such as the coordinate lookup or a
            ' date parse. The error is logged with the event's details and
            ' the method returns. Any snapshot thread already started keeps running.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - verifica_group_sms_mail_notify" & cuenta_ & " - " & nombre_cuenta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & part & " descrip: " & descripcion)
        End Try
    End Sub

End Module
