Imports ADODB
Partial Module Module2_7

    ''' <summary>
    ''' Handles one alarm event given as a 14-element array (indexes 0 to 13: account, account name,
    ''' partition, type, priority, code, description, partition number, then elements 8 to 13). It
    ''' resolves a map link, may start a background snapshot, then notifies the account's own
    ''' e-mail, SMS and WhatsApp/Telegram contacts and finally repeats the same three channels for
    ''' every group the account belongs to. Each contact is used only when a matching "tipo" row
    ''' exists for the event type. Element 8 (genera_foto_evento) is read but nothing below uses it.
    ''' </summary>
    Private Sub verifica_group_sms_mail_notify(ByVal array_sms_msj_whats_mail())
        Dim cuenta As Object = array_sms_msj_whats_mail(0)
        Dim nom_cuenta As Object = array_sms_msj_whats_mail(1)
        Dim particion As Object = array_sms_msj_whats_mail(2)
        Dim tipo As Object = array_sms_msj_whats_mail(3)
        Dim prioridad As Object = array_sms_msj_whats_mail(4)
        Dim codigo As Object = array_sms_msj_whats_mail(5)
        Dim descrip As Object = array_sms_msj_whats_mail(6)
        Dim num_part As Object = array_sms_msj_whats_mail(7)
        Dim genera_foto_evento As Object = array_sms_msj_whats_mail(8)
        Dim distrito As Object = array_sms_msj_whats_mail(9)
        Dim url_cam As Object = array_sms_msj_whats_mail(10)
        Dim chat_users As Object = array_sms_msj_whats_mail(11)
        Dim api_telegram As Object = array_sms_msj_whats_mail(12)
        Dim api_instancia As Object = array_sms_msj_whats_mail(13)


        Dim rs_ As Recordset
        Dim rs1_ As Recordset
        Dim rs2_ As Recordset
        Dim rs3_ As Recordset
        Dim rs4_ As Recordset
        Dim rs6_ As Recordset

        ' The snapshot decision below depends on element 11 (chat_users) being non-empty, and that
        ' same value is passed to grabar_file_url as its second slot.
        Dim genera_foto As Object = chat_users


        Dim nom_archivo_cam As String

        ' This outer Try catches anything that the inner blocks don't: the client lookup, date
        ' parsing, the thread start and the group query. Once it catches, every later section
        ' is skipped for this event.
        Try

            Dim patron_maps_google As String = ""
            Dim maps_google_ As String = ""

            rs_ = New Recordset
            ' Reads the client's stored map location. When there is no row, or the field is DBNull
            ' or empty, maps_google_ stays "" and all queued notices carry an empty url.
            rs_.Open("Select cuenta,nombre,maps_google from cliente where cuenta = '" & texto_sql(cuenta) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rs_.EOF = False Then
                If IsDBNull(rs_.Fields("maps_google").Value) = False Then
                    If rs_.Fields("maps_google").Value.ToString <> "" Then
                        patron_maps_google = borra_space(rs_.Fields("maps_google").Value.ToString)
                        ' EscapeDataString percent-encodes the query, so a stored "-12.04,-77.03"
                        ' becomes q=-12.04%2C-77.03.
                        maps_google_ = "https://www.google.com/maps?q=" & System.Uri.EscapeDataString(patron_maps_google).ToString
                    End If
                End If
            End If
            rs_.Close()
            rs_ = Nothing

            ' When elements 9 and 10 are both non-empty, they replace the client's stored location
            ' and the query becomes "distrito,url_cam", for example "-12.04,-77.03".
            If distrito <> "" And url_cam <> "" Then
                patron_maps_google = borra_space(distrito & "," & url_cam)
                maps_google_ = "https://www.google.com/maps?q=" & System.Uri.EscapeDataString(patron_maps_google).ToString
            End If

            'genera image vigilar - envia mensaje whatsapp
            nom_archivo_cam = ""
            If genera_foto <> "" Then
                Dim fecha_format, hora_format, url_http As String


                ' Date.Parse reads the shared fecha_mon and hora_mon strings with the current
                ' culture. A value it can't parse throws into the outer Catch, and then no notice
                ' of any kind is queued.
                fecha_format = Format(Date.Parse(fecha_mon), "yyyy-MM-dd")
                hora_format = Format(Date.Parse(hora_mon), "HH-mm-ss")

                ' The date and time parts are joined with no separator, giving names shaped like
                ' cuenta-yyyy-MM-ddHH-mm-ss.jpg. Two events for one account in the same second
                ' produce the same name.
                nom_archivo_cam = cuenta & "-" & fecha_format & hora_format & ".jpg"

                ' With a systemdrive of "C:", the path is "C:/sitios/tellatra/images/<name>". The
                ' notice rows below store only the web-relative "/images/<name>".
                url_http = Environ("systemdrive") & "/sitios/tellatra/images/" & nom_archivo_cam

                ' Array bounds are 0 to 4, so five slots exist. Slot 4 is never set and stays
                ' Nothing.
                Dim array_url(4) As String

                array_url(0) = url_http
                array_url(1) = genera_foto
                array_url(2) = api_telegram
                array_url(3) = api_instancia

                ' The shared thread_url_cam_m7 field is overwritten on every call. The method
                ' doesn't wait for the thread, so rows that reference the image file may be
                ' inserted before grabar_file_url has finished.
                thread_url_cam_m7 = New Threading.Thread(AddressOf grabar_file_url)
                thread_url_cam_m7.IsBackground = True
                thread_url_cam_m7.Start(array_url)
            End If

            ' The e-mail section has its own Try, so a failure here is logged and the SMS and chat
            ' sections still run.
            Try
                rs_ = New Recordset
                rs_.Open("select * from correos_conf where cuenta = '" & texto_sql(cuenta) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                While rs_.EOF = False
                    rs1_ = New Recordset
                    ' Each contact in correos_conf is used only if correos_tipo has a row for the
                    ' same account, that contact's id and this event type. Contacts with no such
                    ' row receive nothing for this event.
                    rs1_.Open("select * from correos_tipo where cuenta = '" & texto_sql(cuenta) & "' and id_mail = '" & texto_sql(rs_.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If rs1_.EOF = False Then
                        Dim sql_ins As String
                        ' When no snapshot was started, nom_archivo_cam is "", so url_cam is
                        ' stored as "/images/" alone. The same holds for every insert below.
                        sql_ins = "insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip) & "','" & texto_sql(num_part) & "','" & texto_sql(maps_google_) & "','" & texto_sql(rs_.Fields("mail").Value.ToString) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & texto_sql("/images/" & nom_archivo_cam) & "')"
                        dbs.Execute(sql_ins, 0, CommandTypeEnum.adCmdText)
                    End If
                    ' The per-contact recordset is closed before moving on, because rs1_ is
                    ' reassigned on the next pass.
                    rs1_.Close()
                    rs_.MoveNext()
                End While
                rs_.Close()
                rs_ = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.7 - verifica_group_sms_mail_notify Correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                If rs1_ IsNot Nothing AndAlso rs1_.State > 0 Then rs1_.Close()
                If rs_ IsNot Nothing AndAlso rs_.State > 0 Then rs_.Close()
            End Try

            ' Like the e-mail and chat sections, this SMS loop has its own Try. An error here is
            ' logged, and the WhatsApp/Telegram and group sections still run.
            Try
            rs1_ = New Recordset
            rs1_.Open("select * from sms_msj_conf where cuenta = '" & texto_sql(cuenta) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            While rs1_.EOF = False
                rs2_ = New Recordset
                rs2_.Open("select * from sms_msj_tipo where cuenta = '" & texto_sql(cuenta) & "' and id_sms = '" & texto_sql(rs1_.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rs2_.EOF = False Then
                    ' SMS contacts are not queued by an insert here. sms_msj is called once per
                    ' matching contact with that contact's num_sms and puerto plus the map link.
                    sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descrip, num_part, rs1_.Fields("num_sms").Value.ToString, rs1_.Fields("puerto").Value.ToString, maps_google_)
                End If
                rs2_.Close()
                rs1_.MoveNext()
            End While
            rs1_.Close()
            rs1_ = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.7 - verifica_group_sms_mail_notify SMS" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                If rs2_ IsNot Nothing AndAlso rs2_.State > 0 Then rs2_.Close()
                If rs1_ IsNot Nothing AndAlso rs1_.State > 0 Then rs1_.Close()
            End Try

            Try
                rs3_ = New Recordset
                rs3_.Open("select * from whats_msj_conf where cuenta = '" & texto_sql(cuenta) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                While rs3_.EOF = False

                    ' Telegram is checked first and WhatsApp second, so a row with both flags
                    ' "True" becomes "Whatsapp". A row with neither flag set is stored with an
                    ' empty service.
                    Dim type_send_msg As String = ""
                    If IsDBNull(rs3_.Fields("send_telegram").Value) = False Then
                        If rs3_.Fields("send_telegram").Value.ToString <> "" Then
                            ' ADO boolean fields give "True" or "False" through ToString, so the
                            ' text comparison picks out set flags.
                            If rs3_.Fields("send_telegram").Value.ToString = "True" Then
                                type_send_msg = "Telegram"
                            End If
                        End If
                    End If
                    If IsDBNull(rs3_.Fields("send_whatsapp").Value) = False Then
                        If rs3_.Fields("send_whatsapp").Value.ToString <> "" Then
                            If rs3_.Fields("send_whatsapp").Value.ToString = "True" Then
                                type_send_msg = "Whatsapp"
                            End If
                        End If
                    End If

                    ' This per-contact Try lets one contact's failure be logged while the loop
                    ' goes on to the next whats_msj_conf row.
                    Try
                        rs4_ = New Recordset
                        rs4_.Open("select * from whats_msj_tipo where cuenta = '" & texto_sql(cuenta) & "' and id_sms = '" & texto_sql(rs3_.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If rs4_.EOF = False Then
                            ' A failed insert is logged here but doesn't stop the carga_db_app
                            ' call below.
                            Try
                                Dim sql_ins As String
                                sql_ins = "insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip) & "','" & texto_sql(num_part) & "','" & texto_sql(maps_google_) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & texto_sql(rs3_.Fields("num_sms").Value.ToString) & "','" & texto_sql(type_send_msg) & "','" & texto_sql("/images/" & nom_archivo_cam) & "')"
                                dbs.Execute(sql_ins, 0, CommandTypeEnum.adCmdText)
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servidor - Module2.7 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                            End Try

                            ' carga_db_app runs once for each matching chat contact, so an account
                            ' with two matching contacts calls it twice for one event.
                            carga_db_app(codigo, descrip, cuenta, nom_cuenta, num_part, particion, tipo)
                        End If
                        rs4_.Close()
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.7 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    End Try

                    rs3_.MoveNext()
                End While
                rs3_.Close()
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.7 - verifica_group_sms_mail_notify Whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                ' Only this section also writes to the Windows event log through eventlog_control,
                ' in addition to errors_log.
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " & ex.Message)
            End Try


            rs6_ = New Recordset
            ' Joins each membership row in grupos1 (where this account is cuenta_mst) to its group
            ' in grupos. The group's nombre is the key for all group configuration tables below.
            rs6_.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & texto_sql(cuenta) & "' and grupos1.id_grupo =  grupos.id", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            While rs6_.EOF = False
                ' Each group channel has its own Try inside the group loop. A failure in one
                ' channel is logged, and the other channels and the remaining groups still run.
                Try
                    rs_ = New Recordset
                    rs_.Open("select * from correos_group_conf where grupo = '" & texto_sql(rs6_.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    While rs_.EOF = False
                        rs1_ = New Recordset
                        ' Group contacts are filtered the same way as account contacts, by a tipo
                        ' row matching the group name, contact id and event type.
                        rs1_.Open("select * from correos_group_tipo where grupo = '" & texto_sql(rs6_.Fields("nombre").Value.ToString) & "' and id_mail = '" & texto_sql(rs_.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If rs1_.EOF = False Then

                            Dim sql_ins As String
                            ' Group e-mail rows still carry the event's own account and name, so
                            ' the notice reads as coming from the triggering account.
                            sql_ins = "insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip) & "','" & texto_sql(num_part) & "','" & texto_sql(maps_google_) & "','" & texto_sql(rs_.Fields("mail").Value.ToString) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & texto_sql("/images/" & nom_archivo_cam) & "')"
                            dbs.Execute(sql_ins, 0, CommandTypeEnum.adCmdText)
                        End If
                        rs1_.Close()
                        rs_.MoveNext()
                    End While
                    rs_.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.7 - verifica_group_sms_mail_notify - grupo correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rs1_ IsNot Nothing AndAlso rs1_.State > 0 Then rs1_.Close()
                    If rs_ IsNot Nothing AndAlso rs_.State > 0 Then rs_.Close()
                End Try

                Try
                    rs2_ = New Recordset
                    rs2_.Open("select * from sms_msj_group_conf where grupo = '" & texto_sql(rs6_.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    While rs2_.EOF = False
                        rs3_ = New Recordset
                        rs3_.Open("select * from sms_msj_group_tipo where grupo = '" & texto_sql(rs6_.Fields("nombre").Value.ToString) & "' and id_sms = '" & texto_sql(rs2_.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If rs3_.EOF = False Then
                            ' Group SMS contacts go through sms_msj directly, as the account's own
                            ' SMS contacts do.
                            sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descrip, num_part, rs2_.Fields("num_sms").Value.ToString, rs2_.Fields("puerto").Value.ToString, maps_google_)
                        End If
                        rs3_.Close()
                        rs2_.MoveNext()
                    End While
                    rs2_.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.7 - verifica_group_sms_mail_notify - grupo sms" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rs3_ IsNot Nothing AndAlso rs3_.State > 0 Then rs3_.Close()
                    If rs2_ IsNot Nothing AndAlso rs2_.State > 0 Then rs2_.Close()
                End Try

                Try
                    rs3_ = New Recordset
                    rs3_.Open("select * from whats_msj_group_conf where grupo = '" & texto_sql(rs6_.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    While rs3_.EOF = False


                        ' Same flag rule as for account contacts: WhatsApp overrides Telegram, and
                        ' with neither flag set the service is empty.
                        Dim type_send_msg As String = ""
                        If IsDBNull(rs3_.Fields("send_telegram").Value) = False Then
                            If rs3_.Fields("send_telegram").Value.ToString <> "" Then
                                If rs3_.Fields("send_telegram").Value.ToString = "True" Then
                                    type_send_msg = "Telegram"
                                End If
                            End If
                        End If
                        If IsDBNull(rs3_.Fields("send_whatsapp").Value) = False Then
                            If rs3_.Fields("send_whatsapp").Value.ToString <> "" Then
                                If rs3_.Fields("send_whatsapp").Value.ToString = "True" Then
                                    type_send_msg = "Whatsapp"
                                End If
                            End If
                        End If


                        ' There is no Try around each contact's type query here. An error there ends
                        ' the remaining chat contacts of this group and is logged by the Catch
                        ' below, after which the next group is still processed. The insert has its
                        ' own Try, as in the account path, so a failed insert is logged and
                        ' carga_db_app still runs.
                        rs4_ = New Recordset
                        rs4_.Open("select * from whats_msj_group_tipo where grupo = '" & texto_sql(rs6_.Fields("nombre").Value.ToString) & "' and id_sms = '" & texto_sql(rs3_.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If rs4_.EOF = False Then

                            Try
                                Dim sql_ins As String
                                sql_ins = "insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip) & "','" & texto_sql(num_part) & "','" & texto_sql(maps_google_) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & texto_sql(rs3_.Fields("num_sms").Value.ToString) & "','" & texto_sql(type_send_msg) & "','" & texto_sql("/images/" & nom_archivo_cam) & "')"
                                dbs.Execute(sql_ins, 0, CommandTypeEnum.adCmdText)
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                            End Try

                            ' Called once per matching group chat contact, on top of any calls
                            ' made for the account's own chat contacts.
                            carga_db_app(codigo, descrip, cuenta, nom_cuenta, num_part, particion, tipo)
                        End If
                        rs4_.Close()

                        rs3_.MoveNext()
                    End While
                    rs3_.Close()
                    rs3_ = Nothing
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.7 - verifica_group_sms_mail_notify - grupo whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rs4_ IsNot Nothing AndAlso rs4_.State > 0 Then rs4_.Close()
                    If rs3_ IsNot Nothing AndAlso rs3_.State > 0 Then rs3_.Close()
                End Try
                ' MoveNext sits outside the three Try blocks, so the group loop always advances
                ' even when a channel fails.
                rs6_.MoveNext()
            End While
            rs6_.Close()
            rs6_ = Nothing


        Catch ex As Exception
            ' Err.Clear resets the VB Err object. The failure reaches errors_log with the event's
            ' identifying fields and is not rethrown, so the caller never sees it.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - verifica_group_sms_mail_notify" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
        End Try


    End Sub
End Module
