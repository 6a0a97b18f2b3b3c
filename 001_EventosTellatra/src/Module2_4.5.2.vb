' Turns one monitoring event into notices for an account. It queues e-mail rows, sends SMS
' directly and queues WhatsApp or Telegram rows, first for the account's own contacts and then for
' the contacts of each group linked to the account. crea_comando builds every query and insert as
' a positional parameterized command on the shared connection dbs, so every value travels as text.
' verifica_group_sms_mail_notify first works out a map URL and, when camera data is present,
' starts a background thread to write an image file. It then walks each channel's configuration
' table and checks each contact against a per-type table before notifying. It reads module-level
' fecha_mon and hora_mon as the event date and time.
Imports ADODB
Imports System.Threading

Imports System.Net.Mime.MediaTypeNames

Partial Module Module2_4

    ''' <summary>
    ''' Builds a text command on dbs whose "?" placeholders are filled in the order the values are
    ''' passed. Callers either open it as a recordset source or call Execute on it.
    ''' </summary>
    Private Function crea_comando(ByVal sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim comando As New ADODB.Command
        comando.ActiveConnection = dbs
        comando.CommandText = sql
        comando.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As Object In valores
            Dim texto As String = ""
            ' Nothing and DBNull both become an empty string, so a missing value is stored as ""
            ' rather than as NULL. Every other value goes through CStr, so numbers and dates reach
            ' the database in their string form.
            If valor IsNot Nothing AndAlso Not IsDBNull(valor) Then texto = CStr(valor)
            ' Each parameter is typed as wide varchar. The size is the text length but never below
            ' 1, so an empty string still gets a positive size.
            comando.Parameters.Append(comando.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), texto))
        Next
        Return comando
    End Function

    ''' <summary>
    ''' Expects an array of at least 14 elements (indices 0 to 13) in the fixed order unpacked
    ''' below. Every failure is caught and logged, so the caller never sees an exception.
    ''' </summary>
    Private Sub verifica_group_sms_mail_notify(ByVal array_sms_msj_whats_mail As Object())

        Dim cuenta As Object = array_sms_msj_whats_mail(0)
        Dim nom_cuenta As Object = array_sms_msj_whats_mail(1)
        Dim particion As Object = array_sms_msj_whats_mail(2)
        Dim tipo As Object = array_sms_msj_whats_mail(3)
        Dim prioridad As Object = array_sms_msj_whats_mail(4)
        Dim codigo As Object = array_sms_msj_whats_mail(5)
        Dim descripcion As Object = array_sms_msj_whats_mail(6)
        Dim num_part As Object = array_sms_msj_whats_mail(7)
        Dim url As Object = array_sms_msj_whats_mail(8)
        Dim direccion As Object = array_sms_msj_whats_mail(9)
        Dim ciudad As Object = array_sms_msj_whats_mail(10)
        Dim url_cam As Object = array_sms_msj_whats_mail(11)
        Dim zona As Object = array_sms_msj_whats_mail(12)
        Dim imagen As Object = array_sms_msj_whats_mail(13)
        ' The camera field (index 11) is the payload handed to grabar_file_url as the image
        ' content. Only its emptiness decides whether an image file is produced.
        Dim base64 As Object = url_cam

        Try

            Dim url_cam_file As String = ""
            Dim urlmap As String = ""

            Dim rec_base64 As New ADODB.Recordset '//tabla cliente 
            ' Looks up the account's stored map location. With no row, or an empty or NULL
            ' maps_google, urlmap stays "" and every notice is sent without a map link.
            rec_base64.Open(crea_comando("Select cuenta,nombre,maps_google from cliente where cuenta = ?", cuenta), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rec_base64.EOF = False Then
                If Not IsDBNull(rec_base64.Fields("maps_google").Value) Then
                    If rec_base64.Fields("maps_google").Value.ToString <> "" Then
                        url_cam_file = borra_space(rec_base64.Fields("maps_google").Value.ToString)
                        urlmap = "https://www.google.com/maps?q=" + Uri.EscapeDataString(url_cam_file).ToString
                    End If
                End If
            End If
            rec_base64.Close()
            rec_base64 = Nothing

            ' A non-empty address plus city overrides the stored location, so the map query uses
            ' "direccion,ciudad" whenever both are present.
            If direccion <> "" And ciudad <> "" Then '//si existe direccion entonces mando direccion
                url_cam_file = borra_space(direccion & "," & ciudad)
                urlmap = "https://www.google.com/maps?q=" + Uri.EscapeDataString(url_cam_file).ToString
            End If

            Dim name_image As String = ""
            Dim fecha_f As String
            Dim hora_f As String
            Dim url_c As String
            Dim filename_image As String()

            ' fecha_mon and hora_mon must parse as dates. If either fails, the exception jumps to
            ' the outer Catch before any channel runs, and nothing at all is notified for this
            ' event.
            If base64 <> "" Then '//si codigo no viene vacio
                fecha_f = Format(Date.Parse(fecha_mon), "yyyy-MM-dd")
                hora_f = Format(Date.Parse(hora_mon), "HH-mm-ss")
                ' There is no separator between the date and time parts. For account 1234 at
                ' 08:05:09, the name is "1234-" followed by the yyyy-MM-dd date and
                ' "08-05-09.jpg".
                name_image = cuenta & "-" & fecha_f & hora_f & ".jpg"
                url_c = Environ("systemdrive") + "/sitios/tellatra/images/" + name_image

                ' ReDim with upper bound 4 gives five slots. Only 0 to 3 are filled (path,
                ' payload, zone, image), and slot 4 stays Nothing.
                ReDim filename_image(4)
                filename_image(0) = url_c
                filename_image(1) = base64
                filename_image(2) = zona
                filename_image(3) = imagen

                ' The thread is stored in the module field thread_url_cam_m4 and is never joined.
                ' The rows inserted below can therefore reference the image before the file has
                ' been written. When base64 is empty, name_image stays "" and rows carry
                ' "/images/".
                thread_url_cam_m4 = New Thread(AddressOf grabar_file_url)
                thread_url_cam_m4.IsBackground = True
                thread_url_cam_m4.Start(filename_image)

            End If

            Dim rec_correos_conf As New ADODB.Recordset
            Dim rec_correos_tipo As ADODB.Recordset = Nothing
            Try

                '-------------------------------------correo electronico
                rec_correos_conf.Open(crea_comando("select * from correos_conf where cuenta = ?", cuenta), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' An account can have several mail contacts. Each one gets a row only if
                ' correos_tipo has an entry for its id and this event type. An error stops the
                ' remaining contacts, but the SMS block still runs.
                Do While rec_correos_conf.EOF = False '//while todos los correo recibir segun tipo
                    rec_correos_tipo = New ADODB.Recordset
                    ' The contact id is read as text because crea_comando binds every value as a
                    ' string.
                    rec_correos_tipo.Open(crea_comando("select * from correos_tipo where cuenta = ? and id_mail = ? and tipo = ?", cuenta, rec_correos_conf.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rec_correos_tipo.EOF = False Then
                        ' E-mail is not sent here. A row is queued in correos with the map URL and
                        ' image path, presumably for another process to deliver. No deduplication
                        ' is done, so a mail also listed in a group gets a second row.
                        crea_comando("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, urlmap, rec_correos_conf.Fields("mail").Value.ToString, fecha_mon, hora_mon, "/images/" & name_image).Execute()
                    End If
                    rec_correos_tipo.Close()
                    rec_correos_conf.MoveNext()
                Loop
                rec_correos_conf.Close()
                rec_correos_conf = Nothing
            Catch ex As Exception
                ' Err.Clear resets the legacy VB error state. The log text adds account, partition
                ' and code so the failing event can be identified.
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.4 - verifica_group_sms_mail_notify Correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                If rec_correos_tipo IsNot Nothing AndAlso rec_correos_tipo.State > 0 Then rec_correos_tipo.Close()
                If rec_correos_conf IsNot Nothing AndAlso rec_correos_conf.State > 0 Then rec_correos_conf.Close()
            End Try


            ' This block has its own Try; an error here is logged and WhatsApp, Telegram and all
            ' group notices still run.
            Dim rec_msj_conf As New ADODB.Recordset
            Dim rec_msj_tipo As ADODB.Recordset = Nothing
            Try
            ' Same pattern as e-mail, but the contact's matching types come from sms_msj_tipo and
            ' the contact id is compared as id_sms.
            rec_msj_conf.Open(crea_comando("select * from sms_msj_conf where cuenta = ?", cuenta), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While rec_msj_conf.EOF = False
                rec_msj_tipo = New ADODB.Recordset
                rec_msj_tipo.Open(crea_comando("select * from sms_msj_tipo where cuenta = ? and id_sms = ? and tipo = ?", cuenta, rec_msj_conf.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rec_msj_tipo.EOF = False Then
                    ' Unlike e-mail and WhatsApp, SMS is handed straight to sms_msj with the
                    ' contact's number and port instead of being queued in a table.
                    sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, rec_msj_conf.Fields("num_sms").Value.ToString, rec_msj_conf.Fields("puerto").Value.ToString, urlmap)
                End If
                rec_msj_tipo.Close()
                rec_msj_conf.MoveNext()
            Loop
            rec_msj_conf.Close()
            rec_msj_conf = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.4 - verifica_group_sms_mail_notify SMS" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                If rec_msj_tipo IsNot Nothing AndAlso rec_msj_tipo.State > 0 Then rec_msj_tipo.Close()
                If rec_msj_conf IsNot Nothing AndAlso rec_msj_conf.State > 0 Then rec_msj_conf.Close()
            End Try

            ' service is shared by the account and group WhatsApp loops and is reset to "" for
            ' each contact row.
            Dim service As String
            Try
                '-------------------------------------whats

                Dim rec_whats_conf As New ADODB.Recordset
                rec_whats_conf.Open(crea_comando("select * from whats_msj_conf where cuenta = ?", cuenta), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Do While rec_whats_conf.EOF = False
                    ' A flag counts only when its text is exactly "True". If both flags are set,
                    ' the later WhatsApp check wins. If neither is set, the row is queued with an
                    ' empty service.
                    service = ""
                    If IsDBNull(rec_whats_conf.Fields("send_telegram").Value) = False Then
                        If rec_whats_conf.Fields("send_telegram").Value.ToString <> "" Then
                            If rec_whats_conf.Fields("send_telegram").Value.ToString = "True" Then
                                service = "Telegram"
                            End If
                        End If
                    End If
                    If IsDBNull(rec_whats_conf.Fields("send_whatsapp").Value) = False Then
                        If rec_whats_conf.Fields("send_whatsapp").Value.ToString <> "" Then
                            If rec_whats_conf.Fields("send_whatsapp").Value.ToString = "True" Then
                                service = "Whatsapp"
                            End If
                        End If
                    End If

                    ' This Try is per contact, so a failure on one contact is logged and the loop
                    ' moves on to the next contact.
                    Try

                        Dim rec_whats_tipo As New ADODB.Recordset
                        rec_whats_tipo.Open(crea_comando("select * from whats_msj_tipo where cuenta = ? and id_sms = ? and tipo = ?", cuenta, rec_whats_conf.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rec_whats_tipo.EOF = False Then
                            Try
                                crea_comando("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, urlmap, fecha_mon, hora_mon, rec_whats_conf.Fields("num_sms").Value.ToString, service, "/images/" & name_image).Execute()
                            Catch exs As Exception
                                Err.Clear()
                                errors_log(exs.Message, "Servidor - Module2.4 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                            End Try
                            ' carga_db_app runs for each matching contact whether or not the
                            ' insert above succeeded, because the insert has its own Try.
                            carga_db_app(codigo, descripcion, cuenta, nom_cuenta, num_part, particion, tipo)

                        End If
                        rec_whats_tipo.Close()

                    Catch ex2 As Exception
                        Err.Clear()
                        errors_log(ex2.Message, "Servidor - Module2.4 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    End Try

                    rec_whats_conf.MoveNext()
                Loop
                rec_whats_conf.Close()
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.4 - verifica_group_sms_mail_notify Whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                ' Besides errors_log, a failure of the whole account WhatsApp block is also
                ' written to the event log.
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " + ex.Message)
            End Try

            '//VERIFICA SI TIENE GRUPOS PARA ENVIO DE MENSAJES, CORREOS Y WHATS
            Dim rec_grupo As New ADODB.Recordset
            ' Finds every group that lists this account in grupos1.cuenta_mst. Each group's
            ' contacts are keyed by the group's nombre, not its id. This loop has no Try of its
            ' own, so an error opening or stepping it ends all group processing through the outer
            ' Catch.
            rec_grupo.Open(crea_comando("select * from grupos, grupos1 where grupos1.cuenta_mst = ? and grupos1.id_grupo =  grupos.id", cuenta), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly) '//verifica si tiene creado grupos
            Do While rec_grupo.EOF = False

                Dim rec_correos_conf1 As New ADODB.Recordset
                Dim rec_correos_tipo1 As ADODB.Recordset = Nothing
                Try
                    ' For each group, the same three channels run in order (mail, SMS, WhatsApp),
                    ' each with its own Try. A failing channel is logged and the next channel and
                    ' the next group still run.
                    rec_correos_conf1.Open(crea_comando("select * from correos_group_conf where grupo = ?", rec_grupo.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rec_correos_conf1.EOF = False
                        rec_correos_tipo1 = New ADODB.Recordset
                        rec_correos_tipo1.Open(crea_comando("select * from correos_group_tipo where grupo = ? and id_mail = ? and tipo = ?", rec_grupo.Fields("nombre").Value.ToString, rec_correos_conf1.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rec_correos_tipo1.EOF = False Then
                            crea_comando("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, urlmap, rec_correos_conf1.Fields("mail").Value.ToString, fecha_mon, hora_mon, "/images/" & name_image).Execute()
                        End If
                        rec_correos_tipo1.Close()
                        rec_correos_conf1.MoveNext()
                    Loop
                    rec_correos_conf1.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - verifica_group_sms_mail_notify - grupo correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rec_correos_tipo1 IsNot Nothing AndAlso rec_correos_tipo1.State > 0 Then rec_correos_tipo1.Close()
                    If rec_correos_conf1 IsNot Nothing AndAlso rec_correos_conf1.State > 0 Then rec_correos_conf1.Close()
                End Try

                Dim rec_msj_conf1 As New ADODB.Recordset
                Dim rec_msj_tipo1 As ADODB.Recordset = Nothing
                Try
                    rec_msj_conf1.Open(crea_comando("select * from sms_msj_group_conf where grupo = ?", rec_grupo.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rec_msj_conf1.EOF = False
                        rec_msj_tipo1 = New ADODB.Recordset
                        rec_msj_tipo1.Open(crea_comando("select * from sms_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", rec_grupo.Fields("nombre").Value.ToString, rec_msj_conf1.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rec_msj_tipo1.EOF = False Then
                            sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, rec_msj_conf1.Fields("num_sms").Value.ToString, rec_msj_conf1.Fields("puerto").Value.ToString, urlmap)
                        End If
                        rec_msj_tipo1.Close()
                        rec_msj_conf1.MoveNext()
                    Loop
                    rec_msj_conf1.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - verifica_group_sms_mail_notify - grupo sms" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rec_msj_tipo1 IsNot Nothing AndAlso rec_msj_tipo1.State > 0 Then rec_msj_tipo1.Close()
                    If rec_msj_conf1 IsNot Nothing AndAlso rec_msj_conf1.State > 0 Then rec_msj_conf1.Close()
                End Try

                Dim rec_whats_conf1 As New ADODB.Recordset
                Dim rec_whats_tipo As ADODB.Recordset = Nothing
                Try
                    ' Unlike the account block, the group WhatsApp loop has a single Try for the
                    ' whole group. An error in one contact's type query ends the remaining
                    ' WhatsApp contacts of that group.
                    rec_whats_conf1.Open(crea_comando("select * from whats_msj_group_conf where grupo = ?", rec_grupo.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rec_whats_conf1.EOF = False
                        ' service is chosen with the same rule as for account contacts: exactly
                        ' "True", and WhatsApp wins over Telegram.
                        service = ""
                        If IsDBNull(rec_whats_conf1.Fields("send_telegram").Value) = False Then
                            If rec_whats_conf1.Fields("send_telegram").Value.ToString <> "" Then
                                If rec_whats_conf1.Fields("send_telegram").Value.ToString = "True" Then
                                    service = "Telegram"
                                End If
                            End If
                        End If
                        If IsDBNull(rec_whats_conf1.Fields("send_whatsapp").Value) = False Then
                            If rec_whats_conf1.Fields("send_whatsapp").Value.ToString <> "" Then
                                If rec_whats_conf1.Fields("send_whatsapp").Value.ToString = "True" Then
                                    service = "Whatsapp"
                                End If
                            End If
                        End If

                        rec_whats_tipo = New ADODB.Recordset
                        rec_whats_tipo.Open(crea_comando("select * from whats_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", rec_grupo.Fields("nombre").Value.ToString, rec_whats_conf1.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rec_whats_tipo.EOF = False Then
                            ' As in the account block, an insert failure here is logged by its own
                            ' Try; carga_db_app and the rest of this group's WhatsApp contacts still
                            ' run.
                            Try
                                crea_comando("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, urlmap, fecha_mon, hora_mon, rec_whats_conf1.Fields("num_sms").Value.ToString, service, "/images/" & name_image).Execute()
                            Catch exs As Exception
                                Err.Clear()
                                errors_log(exs.Message, "Servicio Eventos - Module2.4 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                            End Try
                            carga_db_app(codigo, descripcion, cuenta, nom_cuenta, num_part, particion, tipo)
                        End If
                        rec_whats_tipo.Close()
                        rec_whats_conf1.MoveNext()
                    Loop
                    rec_whats_conf1.Close()
                    rec_whats_conf1 = Nothing
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - verifica_group_sms_mail_notify - grupo whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rec_whats_tipo IsNot Nothing AndAlso rec_whats_tipo.State > 0 Then rec_whats_tipo.Close()
                    If rec_whats_conf1 IsNot Nothing AndAlso rec_whats_conf1.State > 0 Then rec_whats_conf1.Close()
                End Try


                ' Advances only after all three channel blocks, whose errors are caught
                ' internally, so one group's failures do not skip the next group.
                rec_grupo.MoveNext() '//siguiente
            Loop
            rec_grupo.Close()
            rec_grupo = Nothing

        Catch ex As Exception
            ' Reached by errors outside the per-channel Try blocks, such as the client lookup,
            ' date parsing, thread start or the group query. The rest of the event's notices are
            ' then skipped.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - verifica_group_sms_mail_notify" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
        End Try

    End Sub

End Module
