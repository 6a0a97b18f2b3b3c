' Fans one alarm event out to every notification channel set up for its account, then for each
' group that lists the account in grupos1. verifica_group_sms_mail_notify unpacks the event array
' and builds a map link, taking it from the client record unless the event supplies its own
' coordinates. It may start a background thread to save a camera image, then walks the mail, SMS
' and WhatsApp/Telegram configuration tables. Mail and WhatsApp/Telegram messages are queued as
' rows in correos and whats_msj, while SMS goes out through sms_msj. Every value spliced into SQL
' text passes through texto_sql_m26, and each channel block catches and logs its own errors so the
' following blocks still run.
Imports System.Threading

Partial Module Module2_6


    ''' <summary>
    ''' Expects an array of at least 14 elements in a fixed order: index 0 is the account, 3 is the
    ''' event type used to match every *_tipo table, and 9 and 10 are the event coordinates. The
    ''' array is read before the Try, so a shorter array throws IndexOutOfRangeException straight to
    ''' the caller and nothing is sent.
    ''' </summary>
    Private Sub verifica_group_sms_mail_notify(ByVal array_sms_msj_whats_mail As Object())
        Dim cuenta As Object, nom_cuenta As Object, particion As Object
        Dim tipo As Object, prioridad As Object, codigo As Object
        Dim descripcion As Object, hora As Object, num_part As Object
        Dim url As Object, mapa_url As Object, send_sms As Object
        Dim send_mail As Object, send_msj As Object

        Dim rs_group As ADODB.Recordset
        Dim rs_group_tipo As ADODB.Recordset
        Dim docmId As ADODB.Recordset
        Dim rs_alarm_group_tipo As ADODB.Recordset
        Dim rs As ADODB.Recordset
        cuenta = array_sms_msj_whats_mail(0)
        nom_cuenta = array_sms_msj_whats_mail(1)
        particion = array_sms_msj_whats_mail(2)
        tipo = array_sms_msj_whats_mail(3)
        prioridad = array_sms_msj_whats_mail(4)
        codigo = array_sms_msj_whats_mail(5)
        descripcion = array_sms_msj_whats_mail(6)
        num_part = array_sms_msj_whats_mail(7)
        hora = array_sms_msj_whats_mail(8)
        url = array_sms_msj_whats_mail(9)
        mapa_url = array_sms_msj_whats_mail(10)
        send_sms = array_sms_msj_whats_mail(11)
        send_msj = array_sms_msj_whats_mail(12)
        send_mail = array_sms_msj_whats_mail(13)
        Dim hora_send_app As Object
        ' The value at index 11 serves as the switch for the camera-image step below. An empty
        ' value skips the image thread and leaves url_cam empty.
        hora_send_app = send_sms
        Try
            Dim mapa_url_mon As String = ""
            Dim mapa_url_google As String = ""
            rs = New ADODB.Recordset
            ' Looks up the client row for the account to get a default location. If there is no
            ' row or maps_google is empty, mapa_url_google stays "" unless the event coordinates
            ' below fill it.
            rs.Open("Select cuenta,nombre,maps_google from cliente where cuenta = '" & texto_sql_m26(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If Not rs.EOF Then
                ' The IsDBNull test comes first because calling ToString on a DBNull value from
                ' the recordset would not give an empty string to compare against.
                If Not IsDBNull(rs.Fields("maps_google").Value) AndAlso rs.Fields("maps_google").Value.ToString <> "" Then
                    mapa_url_mon = borra_space(rs.Fields("maps_google").Value.ToString)
                    mapa_url_google = "https://www.google.com/maps?q=" + System.Uri.EscapeDataString(mapa_url_mon).ToString
                End If
            End If
            rs.Close()
            rs = Nothing
            ' Event coordinates take precedence over the client's stored location. For example,
            ' url "19.4" and mapa_url "-99.1" are joined as "19.4,-99.1". EscapeDataString then
            ' encodes the comma, so the link ends in q=19.4%2C-99.1. Both sides are always
            ' evaluated because And does not short-circuit.
            If url <> "" And mapa_url <> "" Then
                mapa_url_mon = borra_space(url & "," & mapa_url)
                mapa_url_google = "https://www.google.com/maps?q=" + System.Uri.EscapeDataString(mapa_url_mon).ToString
            End If
            Dim url_cam As String
            url_cam = ""
            ' Builds the image file name from the account plus the fecha_mon and hora_mon values,
            ' giving "account-yyyy-MM-ddHH-mm-ss.jpg" with no separator between date and time.
            ' DateTime.Parse throws if either value cannot be parsed, and the outer Catch then
            ' skips every notification for this event.
            If hora_send_app <> "" Then
                Dim fecha_foto As String
                fecha_foto = Format(DateTime.Parse(fecha_mon), "yyyy-MM-dd")
                Dim hora_foto As String
                hora_foto = Format(DateTime.Parse(hora_mon), "HH-mm-ss")
                url_cam = cuenta & "-" & fecha_foto & hora_foto & ".jpg"
                Dim direccion_foto As String
                direccion_foto = Environ("systemdrive") + "/sitios/tellatra/images/" + url_cam
                ' The file is saved under the system drive's sitios/tellatra/images folder. The
                ' queued rows below store only "/images/" plus the bare name, so that web-relative
                ' path must keep matching this folder.
                Dim url_params(4) As String
                url_params(0) = direccion_foto
                url_params(1) = hora_send_app
                url_params(2) = send_msj
                url_params(3) = send_mail
                ' grabar_file_url runs on a background thread, so the queued rows may be written
                ' before the image exists. IsBackground keeps the thread from holding the process
                ' open at shutdown. thread_url_cam_m6 is overwritten on every call, so it refers
                ' only to the latest thread started.
                thread_url_cam_m6 = New Thread(AddressOf grabar_file_url)
                thread_url_cam_m6.IsBackground = True
                thread_url_cam_m6.Start(url_params)
            End If
            'notify mail
            Try
                docmId = New ADODB.Recordset
                ' For each mail recipient configured on the account, one row goes into correos
                ' only if correos_tipo enables this event type for that recipient's id. A
                ' recipient with no matching type row gets nothing. If url_cam is empty, the
                ' stored url_cam is just "/images/".
                docmId.Open("select * from correos_conf where cuenta = '" & texto_sql_m26(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                While Not docmId.EOF
                    rs_alarm_group_tipo = New ADODB.Recordset
                    rs_alarm_group_tipo.Open("select * from correos_tipo where cuenta = '" & texto_sql_m26(cuenta) & "' and id_mail = '" & texto_sql_m26(docmId.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql_m26(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If Not rs_alarm_group_tipo.EOF Then
                        dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & texto_sql_m26(cuenta) & "','" & texto_sql_m26(nom_cuenta) & "','" & texto_sql_m26(particion) & "','" & texto_sql_m26(tipo) & "','" & texto_sql_m26(prioridad) & "','" & texto_sql_m26(codigo) & "','" & texto_sql_m26(descripcion) & "','" & texto_sql_m26(num_part) & "','" & texto_sql_m26(mapa_url_google) & "','" & texto_sql_m26(docmId.Fields("mail").Value.ToString) & "','" & texto_sql_m26(fecha_mon) & "','" & texto_sql_m26(hora_mon) & "','" & "/images/" & texto_sql_m26(url_cam) & "')", , ADODB.CommandTypeEnum.adCmdText)
                    End If
                    rs_alarm_group_tipo.Close()
                    docmId.MoveNext()
                End While
                docmId.Close()
                docmId = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.6 - verifica_group_sms_mail_notify Correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                ' State > 0 means the recordset is still open. Only open recordsets are closed
                ' here, because closing one that is already closed would raise a new error inside
                ' the handler.
                If rs_alarm_group_tipo IsNot Nothing AndAlso rs_alarm_group_tipo.State > 0 Then rs_alarm_group_tipo.Close()
                If docmId IsNot Nothing AndAlso docmId.State > 0 Then docmId.Close()
            End Try
            ' Like the other channels, this SMS loop has a handler of its own. An exception here
            ' is logged, and WhatsApp/Telegram and all group notifications still run for this
            ' event.
            Try
            rs = New ADODB.Recordset
            ' Same pattern as mail, using sms_msj_conf and sms_msj_tipo. A match calls sms_msj at
            ' once with the recipient's num_sms and puerto rather than queuing a row.
            rs.Open("select * from sms_msj_conf where cuenta = '" & texto_sql_m26(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            While Not rs.EOF
                rs_alarm_group_tipo = New ADODB.Recordset
                rs_alarm_group_tipo.Open("select * from sms_msj_tipo where cuenta = '" & texto_sql_m26(cuenta) & "' and id_sms = '" & texto_sql_m26(rs.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql_m26(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not rs_alarm_group_tipo.EOF Then
                    sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, rs.Fields("num_sms").Value.ToString, rs.Fields("puerto").Value.ToString, mapa_url_google)
                End If
                rs_alarm_group_tipo.Close()
                rs.MoveNext()
            End While
            rs.Close()
            rs = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.6 - verifica_group_sms_mail_notify SMS" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                If rs_alarm_group_tipo IsNot Nothing AndAlso rs_alarm_group_tipo.State > 0 Then rs_alarm_group_tipo.Close()
                If rs IsNot Nothing AndAlso rs.State > 0 Then rs.Close()
            End Try
            'notify whats
            Try
                rs_alarm_group_tipo = New ADODB.Recordset
                ' Each WhatsApp/Telegram recipient row for the account is handled in its own inner
                ' Try. An error while looking up one recipient's type is logged, and the loop
                ' moves on to the next recipient.
                rs_alarm_group_tipo.Open("select * from whats_msj_conf where cuenta = '" & texto_sql_m26(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                While Not rs_alarm_group_tipo.EOF
                    Dim send_app_tipo As String
                    send_app_tipo = ""
                    ' Chooses the service written to whats_msj. Both flags are compared to the
                    ' text "True". send_whatsapp is checked second, so it wins when both are set.
                    ' With neither set, service is stored as "".
                    If Not IsDBNull(rs_alarm_group_tipo.Fields("send_telegram").Value) AndAlso rs_alarm_group_tipo.Fields("send_telegram").Value.ToString <> "" Then
                        If rs_alarm_group_tipo.Fields("send_telegram").Value.ToString = "True" Then
                            send_app_tipo = "Telegram"
                        End If
                    End If
                    If Not IsDBNull(rs_alarm_group_tipo.Fields("send_whatsapp").Value) AndAlso rs_alarm_group_tipo.Fields("send_whatsapp").Value.ToString <> "" Then
                        If rs_alarm_group_tipo.Fields("send_whatsapp").Value.ToString = "True" Then
                            send_app_tipo = "Whatsapp"
                        End If
                    End If
                    Try
                        rs_group_tipo = New ADODB.Recordset
                        rs_group_tipo.Open("select * from whats_msj_tipo where cuenta = '" & texto_sql_m26(cuenta) & "' and id_sms = '" & texto_sql_m26(rs_alarm_group_tipo.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql_m26(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                        If Not rs_group_tipo.EOF Then
                            Try
                                ' The insert has its own handler, so carga_db_app below still runs
                                ' for a matching recipient even when the queue row could not be
                                ' written.
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & texto_sql_m26(cuenta) & "','" & texto_sql_m26(nom_cuenta) & "','" & texto_sql_m26(particion) & "','" & texto_sql_m26(tipo) & "','" & texto_sql_m26(prioridad) & "','" & texto_sql_m26(codigo) & "','" & texto_sql_m26(descripcion) & "','" & texto_sql_m26(num_part) & "','" & texto_sql_m26(mapa_url_google) & "','" & texto_sql_m26(fecha_mon) & "','" & texto_sql_m26(hora_mon) & "','" & texto_sql_m26(rs_alarm_group_tipo.Fields("num_sms").Value.ToString) & "','" & texto_sql_m26(send_app_tipo) & "','" & "/images/" & texto_sql_m26(url_cam) & "')", , ADODB.CommandTypeEnum.adCmdText)
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servidor - Module2.6 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                            End Try
                            ' Runs once for each matching WhatsApp/Telegram recipient. An account
                            ' with three matching recipients therefore calls it three times for
                            ' the same event.
                            carga_db_app(codigo, descripcion, cuenta, nom_cuenta, num_part, particion, tipo)
                        End If
                        rs_group_tipo.Close()
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.6 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    End Try
                    rs_alarm_group_tipo.MoveNext()
                End While
                rs_alarm_group_tipo.Close()
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.6 - verifica_group_sms_mail_notify Whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                ' Only the outermost WhatsApp failure is also written to the Windows event log,
                ' besides errors_log.
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " + ex.Message)
            End Try
            'notify execution group
            rs_group = New ADODB.Recordset
            ' Joins grupos1 to grupos to find every group whose grupos1.cuenta_mst is this
            ' account. The group-level tables are keyed by the group's nombre, not by the account.
            ' This query has no handler of its own, so a failure here goes to the outer Catch and
            ' skips all group notifications. Mail, SMS and WhatsApp for the account have already
            ' been handled by then.
            rs_group.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & texto_sql_m26(cuenta) & "' and grupos1.id_grupo =  grupos.id", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            While Not rs_group.EOF
                'correo grupos
                Try
                    docmId = New ADODB.Recordset
                    ' Group mail repeats the account-level mail logic against correos_group_conf
                    ' and correos_group_tipo. There is no de-duplication: an address configured
                    ' both on the account and on a group, or on two groups, gets one correos row
                    ' each time.
                    docmId.Open("select * from correos_group_conf where grupo = '" & texto_sql_m26(rs_group.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    While Not docmId.EOF
                        rs_alarm_group_tipo = New ADODB.Recordset
                        rs_alarm_group_tipo.Open("select * from correos_group_tipo where grupo = '" & texto_sql_m26(rs_group.Fields("nombre").Value.ToString) & "' and id_mail = '" & texto_sql_m26(docmId.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql_m26(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                        If Not rs_alarm_group_tipo.EOF Then
                            dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & texto_sql_m26(cuenta) & "','" & texto_sql_m26(nom_cuenta) & "','" & texto_sql_m26(particion) & "','" & texto_sql_m26(tipo) & "','" & texto_sql_m26(prioridad) & "','" & texto_sql_m26(codigo) & "','" & texto_sql_m26(descripcion) & "','" & texto_sql_m26(num_part) & "','" & texto_sql_m26(mapa_url_google) & "','" & texto_sql_m26(docmId.Fields("mail").Value.ToString) & "','" & texto_sql_m26(fecha_mon) & "','" & texto_sql_m26(hora_mon) & "','" & "/images/" & texto_sql_m26(url_cam) & "')", , ADODB.CommandTypeEnum.adCmdText)
                        End If
                        rs_alarm_group_tipo.Close()
                        docmId.MoveNext()
                    End While
                    docmId.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - verifica_group_sms_mail_notify - grupo correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rs_alarm_group_tipo IsNot Nothing AndAlso rs_alarm_group_tipo.State > 0 Then rs_alarm_group_tipo.Close()
                    If docmId IsNot Nothing AndAlso docmId.State > 0 Then docmId.Close()
                End Try
                'sms grupos
                Try
                    rs = New ADODB.Recordset
                    ' Group SMS calls sms_msj directly, as at account level. A failure ends only
                    ' this group's SMS loop, and the group's WhatsApp block still runs.
                    rs.Open("select * from sms_msj_group_conf where grupo = '" & texto_sql_m26(rs_group.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    While Not rs.EOF
                        rs_alarm_group_tipo = New ADODB.Recordset
                        rs_alarm_group_tipo.Open("select * from sms_msj_group_tipo where grupo = '" & texto_sql_m26(rs_group.Fields("nombre").Value.ToString) & "' and id_sms = '" & texto_sql_m26(rs.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql_m26(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                        If Not rs_alarm_group_tipo.EOF Then
                            sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, rs.Fields("num_sms").Value.ToString, rs.Fields("puerto").Value.ToString, mapa_url_google)
                        End If
                        rs_alarm_group_tipo.Close()
                        rs.MoveNext()
                    End While
                    rs.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - verifica_group_sms_mail_notify - grupo sms" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rs_alarm_group_tipo IsNot Nothing AndAlso rs_alarm_group_tipo.State > 0 Then rs_alarm_group_tipo.Close()
                    If rs IsNot Nothing AndAlso rs.State > 0 Then rs.Close()
                End Try
                'whats grupos
                Try
                    rs_alarm_group_tipo = New ADODB.Recordset
                    ' Unlike the account-level block, the type lookup here has no handler of its
                    ' own. An error on one recipient ends this group's whole WhatsApp loop, and
                    ' the next group is still processed.
                    rs_alarm_group_tipo.Open("select * from whats_msj_group_conf where grupo = '" & texto_sql_m26(rs_group.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    While Not rs_alarm_group_tipo.EOF
                        Dim send_app_tipo As String
                        send_app_tipo = ""
                        ' Same service choice as at account level: WhatsApp overrides Telegram
                        ' when both are "True", and the service is empty when neither is.
                        If Not IsDBNull(rs_alarm_group_tipo.Fields("send_telegram").Value) AndAlso rs_alarm_group_tipo.Fields("send_telegram").Value.ToString <> "" Then
                            If rs_alarm_group_tipo.Fields("send_telegram").Value.ToString = "True" Then
                                send_app_tipo = "Telegram"
                            End If
                        End If
                        If Not IsDBNull(rs_alarm_group_tipo.Fields("send_whatsapp").Value) AndAlso rs_alarm_group_tipo.Fields("send_whatsapp").Value.ToString <> "" Then
                            If rs_alarm_group_tipo.Fields("send_whatsapp").Value.ToString = "True" Then
                                send_app_tipo = "Whatsapp"
                            End If
                        End If
                        rs_group_tipo = New ADODB.Recordset
                        rs_group_tipo.Open("select * from whats_msj_group_tipo where grupo = '" & texto_sql_m26(rs_group.Fields("nombre").Value.ToString) & "' and id_sms = '" & texto_sql_m26(rs_alarm_group_tipo.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql_m26(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                        If Not rs_group_tipo.EOF Then
                            ' As at the account level, the insert has its own handler. A failed
                            ' insert is logged, and this group's WhatsApp loop and carga_db_app
                            ' still run.
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & texto_sql_m26(cuenta) & "','" & texto_sql_m26(nom_cuenta) & "','" & texto_sql_m26(particion) & "','" & texto_sql_m26(tipo) & "','" & texto_sql_m26(prioridad) & "','" & texto_sql_m26(codigo) & "','" & texto_sql_m26(descripcion) & "','" & texto_sql_m26(num_part) & "','" & texto_sql_m26(mapa_url_google) & "','" & texto_sql_m26(fecha_mon) & "','" & texto_sql_m26(hora_mon) & "','" & texto_sql_m26(rs_alarm_group_tipo.Fields("num_sms").Value.ToString) & "','" & texto_sql_m26(send_app_tipo) & "','" & "/images/" & texto_sql_m26(url_cam) & "')", , ADODB.CommandTypeEnum.adCmdText)
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                            End Try
                            carga_db_app(codigo, descripcion, cuenta, nom_cuenta, num_part, particion, tipo)
                        End If
                        rs_group_tipo.Close()
                        rs_alarm_group_tipo.MoveNext()
                    End While
                    rs_alarm_group_tipo.Close()
                    ' Clearing the reference lets the Catch of a later iteration skip this
                    ' recordset, since its IsNot Nothing test then fails.
                    rs_alarm_group_tipo = Nothing
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - verifica_group_sms_mail_notify - grupo whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    ' Either recordset may still be open, depending on where the loop failed, so
                    ' each is closed only if State shows it open.
                    If rs_group_tipo IsNot Nothing AndAlso rs_group_tipo.State > 0 Then rs_group_tipo.Close()
                    If rs_alarm_group_tipo IsNot Nothing AndAlso rs_alarm_group_tipo.State > 0 Then rs_alarm_group_tipo.Close()
                End Try
                rs_group.MoveNext()
            End While
            rs_group.Close()
            rs_group = Nothing
        Catch ex As Exception
            Err.Clear()
            ' Catches failures outside the per-channel handlers: the client lookup, date parsing,
            ' the image step and the group query or loop. One log entry covers the whole event.
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - verifica_group_sms_mail_notify" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
        End Try
    End Sub

    ''' <summary>
    ''' Turns a value into text for a single-quoted SQL literal. Nothing and DBNull become "", and
    ''' each single quote is doubled, so it's becomes it''s. CStr throws for values that cannot be
    ''' converted to a string, and the caller's handler then takes over.
    ''' </summary>
    Private Function texto_sql_m26(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
        Return CStr(valor).Replace("'", "''")
    End Function


End Module
