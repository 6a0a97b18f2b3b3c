' Turns one event, passed as an object array, into notifications for its account and for each
' group that lists that account. It builds a Google Maps link and may start a background thread
' that saves a camera image, whose file name goes into every queued row. Mail and
' WhatsApp/Telegram notices are inserted as rows into correos and whats_msj, while SMS notices go
' through sms_msj. Each channel has its own Try, so one failing channel does not stop the others.
' The module's fecha_mon and hora_mon must hold this event's date and time before the call.
Partial Module Module2_7
    ''' <summary>
    ''' Makes a value fit inside a single-quoted SQL literal by doubling each single quote, so it's
    ''' becomes it''s; every value concatenated into the queries below passes through here.
    ''' </summary>
    Private Function sql_txt_m7(ByVal valor As Object) As String
        ' Nothing and DBNull both become an empty string; recordset fields come back as DBNull,
        ' and CStr would throw on them.
        If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
        Return CStr(valor).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Reads the event fields by position, so callers must pass at least 14 elements in the
    ''' expected order; a shorter array throws on the next line, before the Try, and the exception
    ''' reaches the caller.
    ''' </summary>
    Private Sub verifica_group_sms_mail_notify(ByVal array_sms_msj_whats_mail As Object())
        Dim cuenta = array_sms_msj_whats_mail(0), nom_cuenta = array_sms_msj_whats_mail(1), particion = array_sms_msj_whats_mail(2), tipo = array_sms_msj_whats_mail(3), prioridad = array_sms_msj_whats_mail(4), codigo = array_sms_msj_whats_mail(5), descrip = array_sms_msj_whats_mail(6), num_part = array_sms_msj_whats_mail(7), url = array_sms_msj_whats_mail(8), zone = array_sms_msj_whats_mail(9), user = array_sms_msj_whats_mail(10), pass = array_sms_msj_whats_mail(11), ips = array_sms_msj_whats_mail(12), names = array_sms_msj_whats_mail(13)
        Dim rs, rs1, rs2, rs3, rs4, rs5, rs6 As ADODB.Recordset
        ' Element 11 is used only as the image source passed to grabar_file_url; when it is empty,
        ' no image thread starts and file_cam stays empty.
        Dim send_fotos = pass
        Try
            Dim lat_user = "", maps_mon = ""
            rs = New ADODB.Recordset
            ' The same arguments are used for every query below.
            rs.Open("Select cuenta,nombre,maps_google from cliente where cuenta = '" & sql_txt_m7(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' Only the first matching client row is read; with no row or an empty maps_google,
            ' maps_mon stays empty and the url columns are inserted blank unless the next step
            ' sets them.
            If rs.EOF = False Then
                If IsDBNull(rs.Fields("maps_google").Value) = False Then
                    If rs.Fields("maps_google").Value.ToString <> "" Then
                        lat_user = borra_space(rs.Fields("maps_google").Value.ToString)
                        ' EscapeDataString percent-encodes the cleaned location so it can sit as
                        ' the q parameter of the link.
                        maps_mon = "https://www.google.com/maps?q=" & EscapeDataString(lat_user).ToString
                    End If
                End If
            End If
            rs.Close()
            rs = Nothing

            ' When elements 9 and 10 are both non-empty they replace the client's stored location,
            ' joined with a comma, e.g. 19.43 and -99.13 become the query text "19.43,-99.13"
            ' before escaping.
            If zone <> "" And user <> "" Then
                lat_user = borra_space(zone & "," & user)
                maps_mon = "https://www.google.com/maps?q=" & EscapeDataString(lat_user).ToString
            End If

            ' If no image source was given, file_cam stays empty and each insert stores "/images/"
            ' with no file name after it.
            Dim file_cam = ""
            If send_fotos <> "" Then
                Dim file_env As String
                ' If Date.Parse cannot read fecha_mon or hora_mon, the exception jumps to the
                ' outer Catch and no notice on any channel is queued for this event.
                Dim fecha_img = Format(Date.Parse(fecha_mon), "yyyy-MM-dd")
                Dim hora_img = Format(Date.Parse(hora_mon), "HH-mm-ss")
                ' Date and time are joined with no separator, e.g. account 1234 at 14:05:09 gives
                ' "1234-yyyy-MM-dd14-05-09.jpg" with the date filled in; two events for one
                ' account in the same second get the same name.
                file_cam = cuenta & "-" & fecha_img & hora_img & ".jpg"
                ' The file is written under the system drive's sitios/tellatra/images folder,
                ' while the rows keep only the web path "/images/" plus the file name.
                file_env = Environ("systemdrive") & "/sitios/tellatra/images/" & file_cam
                Dim array_cam(4) As String
                array_cam(0) = file_env
                array_cam(1) = send_fotos
                array_cam(2) = ips
                array_cam(3) = names
                ' The image is fetched on a background thread, so queuing does not wait for it,
                ' and rows can be inserted before the file exists. The module field is replaced on
                ' each call, and IsBackground lets the process exit without waiting for the
                ' thread.
                thread_url_cam_m7 = New Threading.Thread(AddressOf grabar_file_url)
                thread_url_cam_m7.IsBackground = True
                thread_url_cam_m7.Start(array_cam)
            End If

            Try

                rs1 = New ADODB.Recordset
                rs1.Open("select * from correos_conf where cuenta = '" & sql_txt_m7(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While rs1.EOF = False
                    rs2 = New ADODB.Recordset
                    ' A configured address gets a notice only if correos_tipo has a row for the
                    ' same account, the same mail id and this event's tipo; one or more matches
                    ' give exactly one insert.
                    rs2.Open("select * from correos_tipo where cuenta = '" & sql_txt_m7(cuenta) & "' and id_mail = '" & sql_txt_m7(rs1.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt_m7(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs2.EOF = False Then
                        ' The row copies the event fields and the address; fecha and hora come
                        ' from fecha_mon and hora_mon, not from the array.
                        dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & sql_txt_m7(cuenta) & "','" & sql_txt_m7(nom_cuenta) & "','" & sql_txt_m7(particion) & "','" & sql_txt_m7(tipo) & "','" & sql_txt_m7(prioridad) & "','" & sql_txt_m7(codigo) & "','" & sql_txt_m7(descrip) & "','" & sql_txt_m7(num_part) & "','" & sql_txt_m7(maps_mon) & "','" & sql_txt_m7(rs1.Fields("mail").Value.ToString) & "','" & sql_txt_m7(fecha_mon) & "','" & sql_txt_m7(hora_mon) & "','" & "/images/" & sql_txt_m7(file_cam) & "')")
                    End If
                    rs2.Close()
                    rs1.MoveNext()
                End While
                rs1.Close()
                rs1 = Nothing
            Catch ex As Exception
                ' Any error in the mail loop ends the remaining addresses for the account; open
                ' recordsets (State > 0) are closed so the next block does not start with them
                ' open.
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.7 - verifica_group_sms_mail_notify Correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                If rs2 IsNot Nothing AndAlso rs2.State > 0 Then rs2.Close()
                If rs1 IsNot Nothing AndAlso rs1.State > 0 Then rs1.Close()
            End Try


            ' The SMS block has its own Try. A failure here is logged, and the account's WhatsApp
            ' notices and all group notices still run.
            Try
            rs3 = New ADODB.Recordset

            ' For each SMS configuration row whose tipo matches, sms_msj is called directly with
            ' that row's num_sms and puerto, instead of a row being queued in a table.
            rs3.Open("select * from sms_msj_conf where cuenta = '" & sql_txt_m7(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While rs3.EOF = False
                rs4 = New ADODB.Recordset
                rs4.Open("select * from sms_msj_tipo where cuenta = '" & sql_txt_m7(cuenta) & "' and id_sms = '" & sql_txt_m7(rs3.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt_m7(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs4.EOF = False Then
                    sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descrip, num_part, rs3.Fields("num_sms").Value.ToString, rs3.Fields("puerto").Value.ToString, maps_mon)
                End If
                rs4.Close()
                rs3.MoveNext()
            End While
            rs3.Close()
            rs3 = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.7 - verifica_group_sms_mail_notify SMS" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                If rs4 IsNot Nothing AndAlso rs4.State > 0 Then rs4.Close()
                If rs3 IsNot Nothing AndAlso rs3.State > 0 Then rs3.Close()
            End Try

            Try
                rs5 = New ADODB.Recordset
                ' WhatsApp and Telegram notices share whats_msj_conf; the service column of each
                ' queued row tells which one a row is for.
                rs5.Open("select * from whats_msj_conf where cuenta = '" & sql_txt_m7(cuenta) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While rs5.EOF = False
                    ' send_tp_ws starts empty for every row. Telegram is checked first and
                    ' WhatsApp second, so a row with both flags "True" gets "Whatsapp", and a row
                    ' with neither is still queued with an empty service.
                    Dim send_tp_ws = ""
                    If IsDBNull(rs5.Fields("send_telegram").Value) = False Then
                        If rs5.Fields("send_telegram").Value.ToString <> "" Then
                            If rs5.Fields("send_telegram").Value.ToString = "True" Then
                                send_tp_ws = "Telegram"
                            End If
                        End If
                    End If
                    If IsDBNull(rs5.Fields("send_whatsapp").Value) = False Then
                        If rs5.Fields("send_whatsapp").Value.ToString <> "" Then
                            If rs5.Fields("send_whatsapp").Value.ToString = "True" Then
                                send_tp_ws = "Whatsapp"
                            End If
                        End If
                    End If
                    ' This inner Try keeps a failed tipo query from ending the loop; the error is
                    ' logged, and MoveNext still moves on to the next configuration row.
                    Try
                        rs6 = New ADODB.Recordset
                        rs6.Open("select * from whats_msj_tipo where cuenta = '" & sql_txt_m7(cuenta) & "' and id_sms = '" & sql_txt_m7(rs5.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt_m7(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs6.EOF = False Then
                            Try
                                ' send_tp_ws is written without sql_txt_m7; it can only be empty,
                                ' "Telegram" or "Whatsapp", none of which holds a quote.
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & sql_txt_m7(cuenta) & "','" & sql_txt_m7(nom_cuenta) & "','" & sql_txt_m7(particion) & "','" & sql_txt_m7(tipo) & "','" & sql_txt_m7(prioridad) & "','" & sql_txt_m7(codigo) & "','" & sql_txt_m7(descrip) & "','" & sql_txt_m7(num_part) & "','" & sql_txt_m7(maps_mon) & "','" & sql_txt_m7(fecha_mon) & "','" & sql_txt_m7(hora_mon) & "','" & sql_txt_m7(rs5.Fields("num_sms").Value.ToString) & "','" & send_tp_ws & "','" & "/images/" & sql_txt_m7(file_cam) & "')")
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servidor - Module2.7 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                            End Try
                            ' carga_db_app runs once for each matching configuration row, even
                            ' when the insert above failed and was only logged.
                            carga_db_app(codigo, descrip, cuenta, nom_cuenta, num_part, particion, tipo)
                        End If
                        rs6.Close()
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.7 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    End Try
                    rs5.MoveNext()
                End While
                rs5.Close()
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.7 - verifica_group_sms_mail_notify Whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                ' Unlike the other channel handlers, this one also writes the error to
                ' eventlog_control as well as to errors_log.
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " & ex.Message)
            End Try

            rs = New ADODB.Recordset
            ' The join returns each group whose grupos1 row names this account in cuenta_mst; the
            ' group's nombre is the key for all group channel tables below, while the inserted
            ' rows still carry the account's own data.
            rs.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & sql_txt_m7(cuenta) & "' and grupos1.id_grupo =  grupos.id", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While rs.EOF = False

                ' Each group channel has its own Try, so a failure ends only that channel for the
                ' current group; the following channels and groups still run.
                Try
                    rs1 = New ADODB.Recordset
                    rs1.Open("select * from correos_group_conf where grupo = '" & sql_txt_m7(rs.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While rs1.EOF = False

                        rs2 = New ADODB.Recordset
                        rs2.Open("select * from correos_group_tipo where grupo = '" & sql_txt_m7(rs.Fields("nombre").Value.ToString) & "' and id_mail = '" & sql_txt_m7(rs1.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt_m7(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs2.EOF = False Then
                            ' Nothing removes duplicates between account and group settings, so an
                            ' address listed in both gets two correos rows for the same event.
                            dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & sql_txt_m7(cuenta) & "','" & sql_txt_m7(nom_cuenta) & "','" & sql_txt_m7(particion) & "','" & sql_txt_m7(tipo) & "','" & sql_txt_m7(prioridad) & "','" & sql_txt_m7(codigo) & "','" & sql_txt_m7(descrip) & "','" & sql_txt_m7(num_part) & "','" & sql_txt_m7(maps_mon) & "','" & sql_txt_m7(rs1.Fields("mail").Value.ToString) & "','" & sql_txt_m7(fecha_mon) & "','" & sql_txt_m7(hora_mon) & "','" & "/images/" & sql_txt_m7(file_cam) & "')")
                        End If
                        rs2.Close()
                        rs1.MoveNext()
                    End While
                    rs1.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.7 - verifica_group_sms_mail_notify - grupo correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rs2 IsNot Nothing AndAlso rs2.State > 0 Then rs2.Close()
                    If rs1 IsNot Nothing AndAlso rs1.State > 0 Then rs1.Close()
                End Try
                Try
                    rs3 = New ADODB.Recordset
                    rs3.Open("select * from sms_msj_group_conf where grupo = '" & sql_txt_m7(rs.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While rs3.EOF = False
                        rs4 = New ADODB.Recordset
                        rs4.Open("select * from sms_msj_group_tipo where grupo = '" & sql_txt_m7(rs.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_txt_m7(rs3.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt_m7(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs4.EOF = False Then
                            ' Group SMS works like account SMS: one sms_msj call for each group
                            ' number whose tipo matches.
                            sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descrip, num_part, rs3.Fields("num_sms").Value.ToString, rs3.Fields("puerto").Value.ToString, maps_mon)
                        End If
                        rs4.Close()
                        rs3.MoveNext()
                    End While
                    rs3.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.7 - verifica_group_sms_mail_notify - grupo sms" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rs4 IsNot Nothing AndAlso rs4.State > 0 Then rs4.Close()
                    If rs3 IsNot Nothing AndAlso rs3.State > 0 Then rs3.Close()
                End Try
                Try
                    rs5 = New ADODB.Recordset
                    rs5.Open("select * from whats_msj_group_conf where grupo = '" & sql_txt_m7(rs.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While rs5.EOF = False
                        Dim send_tp_ws = ""
                        If IsDBNull(rs5.Fields("send_telegram").Value) = False Then
                            If rs5.Fields("send_telegram").Value.ToString <> "" Then
                                If rs5.Fields("send_telegram").Value.ToString = "True" Then
                                    send_tp_ws = "Telegram"
                                End If
                            End If
                        End If
                        If IsDBNull(rs5.Fields("send_whatsapp").Value) = False Then
                            If rs5.Fields("send_whatsapp").Value.ToString <> "" Then
                                If rs5.Fields("send_whatsapp").Value.ToString = "True" Then
                                    send_tp_ws = "Whatsapp"
                                End If
                            End If
                        End If
                        rs6 = New ADODB.Recordset
                        rs6.Open("select * from whats_msj_group_tipo where grupo = '" & sql_txt_m7(rs.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_txt_m7(rs5.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt_m7(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs6.EOF = False Then
                            ' Unlike the account block, the tipo query has no inner Try; a failure
                            ' there ends the remaining WhatsApp rows for this group. The insert has
                            ' its own Try, so a failed insert is logged and carga_db_app and the
                            ' next rows still run.
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & sql_txt_m7(cuenta) & "','" & sql_txt_m7(nom_cuenta) & "','" & sql_txt_m7(particion) & "','" & sql_txt_m7(tipo) & "','" & sql_txt_m7(prioridad) & "','" & sql_txt_m7(codigo) & "','" & sql_txt_m7(descrip) & "','" & sql_txt_m7(num_part) & "','" & sql_txt_m7(maps_mon) & "','" & sql_txt_m7(fecha_mon) & "','" & sql_txt_m7(hora_mon) & "','" & sql_txt_m7(rs5.Fields("num_sms").Value.ToString) & "','" & send_tp_ws & "','" & "/images/" & sql_txt_m7(file_cam) & "')")
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                            End Try
                            ' As in the account block, carga_db_app also runs here for each
                            ' matching group row, so an account in a group can trigger it more
                            ' than once per event.
                            carga_db_app(codigo, descrip, cuenta, nom_cuenta, num_part, particion, tipo)
                        End If
                        rs6.Close()
                        rs5.MoveNext()
                    End While
                    rs5.Close()
                    rs5 = Nothing

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.7 - verifica_group_sms_mail_notify - grupo whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rs6 IsNot Nothing AndAlso rs6.State > 0 Then rs6.Close()
                    If rs5 IsNot Nothing AndAlso rs5.State > 0 Then rs5.Close()
                End Try

                ' MoveNext sits outside the three channel Try blocks, so it is reached even when a
                ' channel fails for this group.
                rs.MoveNext()
            End While
            rs.Close()
            rs = Nothing

        Catch ex As Exception
            ' This Catch covers the client query, the image setup and the group query with its
            ' loop; an error there skips every step after it, and recordsets open at that moment
            ' are not closed here.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - verifica_group_sms_mail_notify" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
        End Try
    End Sub

End Module
