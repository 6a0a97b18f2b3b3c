' Fans one alarm event out to its notification channels. It builds a map link for the account and
' may start a background camera-image grab. It then queues e-mail rows, sends SMS through sms_msj,
' and queues WhatsApp or Telegram rows, first for the account's own contacts and then for each
' group the account belongs to. Each contact table is paired with a *_tipo table, and a contact is
' used only when a row there matches the account or group, the contact id and the event type. Each
' channel has its own Try, so a failure is logged with errors_log and the later channels still
' run.
Imports System
Imports System.Threading
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.ServiceProcess
Imports ADODB
Imports System.Security

Partial Module Module2_2


    ''' <summary>
    ''' The array must hold at least 14 elements in the order read below. These reads come before
    ''' the outer Try, so a shorter array throws to the caller instead of being logged. The map link
    ''' and image name worked out first are reused by every insert and SMS call for this event.
    ''' </summary>
    Private Sub verifica_group_sms_mail_notify(array_sms_msj_whats_mail() As Object)
        Dim cue = array_sms_msj_whats_mail(0)
        Dim cue_nom = array_sms_msj_whats_mail(1)
        Dim part = array_sms_msj_whats_mail(2)
        Dim tipo = array_sms_msj_whats_mail(3)
        Dim prior = array_sms_msj_whats_mail(4)
        Dim cod = array_sms_msj_whats_mail(5)
        Dim descrip = array_sms_msj_whats_mail(6)
        Dim num_part = array_sms_msj_whats_mail(7)
        Dim uhr = array_sms_msj_whats_mail(8)
        Dim zone1 = array_sms_msj_whats_mail(9)
        Dim zone2 = array_sms_msj_whats_mail(10)
        Dim evento = array_sms_msj_whats_mail(11)
        Dim url_cam = array_sms_msj_whats_mail(12)
        Dim date_hours = array_sms_msj_whats_mail(13)

        Dim rs_mail, rs_mail_tipo, rs_sms_msj, rs_sms_msj_tipo, rs_whats_msj, rs_whats_msj_tipo, rs_grupo1 As Recordset
        ' Only the emptiness of evento is tested below. A non-empty value starts the image grab
        ' and is handed to that thread as its second item.
        Dim coordenadas = evento
        Try

            Dim coor_borr, coor_link As String
            coor_borr = ""
            coor_link = ""

            Dim rs_cli As New Recordset
            ' The client's maps_google value is the first source for the map link. It is used only
            ' when the column is neither DBNull nor empty, and it is replaced below when both zone
            ' values are present.
            rs_cli.Open("Select cuenta,nombre,maps_google from cliente where cuenta = '" & sql_txt(cue) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs_cli.EOF Then
                If Not IsDBNull(rs_cli.Fields("maps_google").Value) Then
                    If rs_cli.Fields("maps_google").Value.ToString <> "" Then
                        coor_borr = borra_space(rs_cli.Fields("maps_google").Value.ToString)
                        ' Uri.EscapeDataString turns the comma between latitude and longitude into
                        ' %2C, so the coordinates travel as one query value.
                        coor_link = "https://www.google.com/maps?q=" + Uri.EscapeDataString(coor_borr).ToString
                    End If
                End If
            End If
            rs_cli.Close()
            rs_cli = Nothing

            ' Zone coordinates take precedence over the stored client location. For example, zone1
            ' "19.4" and zone2 "-99.1" give the text "19.4,-99.1" before borra_space and escaping.
            ' If either zone is empty, the client link (or an empty link) is kept.
            If zone1 <> "" And zone2 <> "" Then
                coor_borr = borra_space(zone1 & "," & zone2)
                coor_link = "https://www.google.com/maps?q=" + Uri.EscapeDataString(coor_borr).ToString
            End If

            Dim name_cam = ""
            ' When evento is empty, name_cam stays "", and every insert below stores just
            ' "/images/" in url_cam.
            If coordenadas <> "" Then
                ' fecha_mon and hora_mon are not parameters, so they must already hold parseable
                ' date and time text. A parse failure jumps to the outer handler and skips every
                ' channel.
                Dim fecha_c As String = Format(DateTime.Parse(fecha_mon), "yyyy-MM-dd")
                Dim hora_c As String = Format(DateTime.Parse(hora_mon), "HH-mm-ss")
                ' The date and time parts are joined with no separator between them. Account 1234
                ' gives "1234-" followed by the yyyy-MM-dd text, then the HH-mm-ss text, then
                ' ".jpg".
                name_cam = cue & "-" & fecha_c & hora_c & ".jpg"
                Dim myDrive As String, url_arra_gra(4) As String
                ' On a machine whose system drive is "C:", the first item becomes
                ' "C:/sitios/tellatra/images/" plus the image name.
                myDrive = Environ$("systemdrive")
                url_arra_gra(0) = myDrive & "/sitios/tellatra/images/" & name_cam
                url_arra_gra(1) = coordenadas
                url_arra_gra(2) = url_cam
                url_arra_gra(3) = date_hours

                ' The thread field is overwritten on each call. This method never joins the
                ' thread, so the rows below are written whether or not the thread has finished.
                thread_url_cam_m2 = New Thread(AddressOf grabar_file_url)
                thread_url_cam_m2.IsBackground = True
                thread_url_cam_m2.Start(url_arra_gra)
            End If

            Try
                rs_mail = New Recordset
                rs_mail.Open("select * from correos_conf where cuenta = '" & sql_txt(cue) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ' One correos row is inserted for each account e-mail contact whose id has a
                ' matching correos_tipo row for this event type. An exception anywhere in the loop
                ' ends the e-mail step for every remaining contact.
                Do While Not rs_mail.EOF
                    rs_mail_tipo = New Recordset
                    rs_mail_tipo.Open("select * from correos_tipo where cuenta = '" & sql_txt(cue) & "' and id_mail = '" & sql_txt(rs_mail.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rs_mail_tipo.EOF Then
                        dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) " &
                        "VALUES ('" & sql_txt(cue) & "','" & sql_txt(cue_nom) & "','" & sql_txt(part) & "','" & sql_txt(tipo) & "','" & sql_txt(prior) & "','" & sql_txt(cod) & "','" & sql_txt(descrip) & "','" & sql_txt(num_part) & "','" & sql_txt(coor_link) & "','" & sql_txt(rs_mail.Fields("mail").Value.ToString) & "','" & sql_txt(fecha_mon) & "','" & sql_txt(hora_mon) & "','" & "/images/" & sql_txt(name_cam) & "')")
                    End If

                    rs_mail_tipo.Close()
                    rs_mail.MoveNext()
                Loop

                rs_mail.Close()
                rs_mail = Nothing

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.2 - verifica_group_sms_mail_notify Correo" & cue & " - " & cue_nom & " num_part: " & num_part & " codigo: " & cod & " particion:" & part & " descrip: " & descrip)
                ' State above zero means the recordset is still open. Closing it here keeps a
                ' half-finished loop from leaving an open recordset behind.
                If rs_mail_tipo IsNot Nothing AndAlso rs_mail_tipo.State > 0 Then rs_mail_tipo.Close()
                If rs_mail IsNot Nothing AndAlso rs_mail.State > 0 Then rs_mail.Close()
            End Try

            ' This block has its own Try. An SMS failure is logged, and WhatsApp and all group
            ' notices still run.
            Try
            rs_sms_msj = New Recordset
            rs_sms_msj.Open("select * from sms_msj_conf where cuenta = '" & sql_txt(cue) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' Each matching SMS contact is sent straight away through sms_msj with its own number
            ' and port, rather than being queued as a row.
            Do While Not rs_sms_msj.EOF
                rs_sms_msj_tipo = New Recordset
                rs_sms_msj_tipo.Open("select * from sms_msj_tipo where cuenta = '" & sql_txt(cue) & "' and id_sms = '" & sql_txt(rs_sms_msj.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs_sms_msj_tipo.EOF Then
                    sms_msj(cue, cue_nom, part, tipo, prior, cod, descrip, num_part, rs_sms_msj.Fields("num_sms").Value.ToString, rs_sms_msj.Fields("puerto").Value.ToString, coor_link)
                End If
                rs_sms_msj_tipo.Close()
                rs_sms_msj.MoveNext()
            Loop
            rs_sms_msj.Close()
            rs_sms_msj = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.2 - verifica_group_sms_mail_notify SMS" & cue & " - " & cue_nom & " num_part: " & num_part & " codigo: " & cod & " particion:" & part & " descrip: " & descrip)
                If rs_sms_msj_tipo IsNot Nothing AndAlso rs_sms_msj_tipo.State > 0 Then rs_sms_msj_tipo.Close()
                If rs_sms_msj IsNot Nothing AndAlso rs_sms_msj.State > 0 Then rs_sms_msj.Close()
            End Try

            Try
                rs_whats_msj = New Recordset
                rs_whats_msj.Open("select * from whats_msj_conf where cuenta = '" & sql_txt(cue) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                Do While Not rs_whats_msj.EOF
                    ' If both flags read "True", WhatsApp wins because it is checked second. If
                    ' neither is set, the row is inserted with an empty service.
                    Dim service As String = ""
                    If Not IsDBNull(rs_whats_msj.Fields("send_telegram").Value) Then
                        If rs_whats_msj.Fields("send_telegram").Value.ToString <> "" Then
                            If rs_whats_msj.Fields("send_telegram").Value.ToString = "True" Then
                                service = "Telegram"
                            End If
                        End If
                    End If
                    If Not IsDBNull(rs_whats_msj.Fields("send_whatsapp").Value) Then
                        If rs_whats_msj.Fields("send_whatsapp").Value.ToString <> "" Then
                            If rs_whats_msj.Fields("send_whatsapp").Value.ToString = "True" Then
                                service = "Whatsapp"
                            End If
                        End If
                    End If

                    ' This inner Try wraps one contact at a time. A failed type query is logged,
                    ' and the loop moves on to the next WhatsApp contact.
                    Try
                        rs_whats_msj_tipo = New Recordset
                        rs_whats_msj_tipo.Open("select * from whats_msj_tipo where cuenta = '" & sql_txt(cue) & "' and id_sms = '" & sql_txt(rs_whats_msj.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rs_whats_msj_tipo.EOF Then
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) " &
                                    "VALUES ('" & sql_txt(cue) & "','" & sql_txt(cue_nom) & "','" & sql_txt(part) & "','" & sql_txt(tipo) & "','" & sql_txt(prior) & "','" & sql_txt(cod) & "','" & sql_txt(descrip) & "','" & sql_txt(num_part) & "','" & sql_txt(coor_link) & "','" & sql_txt(fecha_mon) & "','" & sql_txt(hora_mon) & "','" & sql_txt(rs_whats_msj.Fields("num_sms").Value.ToString) & "','" & sql_txt(service) & "','" & "/images/" & sql_txt(name_cam) & "')")

                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servidor - Module2.2 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cue & " - " & cue_nom & " num_part: " & num_part & " codigo: " & cod & " particion:" & part & " descrip: " & descrip)
                            End Try

                            ' The call happens once per matching contact. An account with two
                            ' matching WhatsApp rows calls it twice for the same event.
                            carga_db_app(cod, descrip, cue, cue_nom, num_part, part, tipo)
                        End If

                        rs_whats_msj_tipo.Close()
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.2 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cue & " - " & cue_nom & " num_part: " & num_part & " codigo: " & cod & " particion:" & part & " descrip: " & descrip)
                    End Try

                    rs_whats_msj.MoveNext()
                Loop

                rs_whats_msj.Close()

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.2 - verifica_group_sms_mail_notify Whats" & cue & " - " & cue_nom & " num_part: " & num_part & " codigo: " & cod & " particion:" & part & " descrip: " & descrip)
                ' Only this outer WhatsApp failure is also written to the Windows event log
                ' through eventlog_control.
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " & ex.Message)
            End Try

            rs_grupo1 = New Recordset
            ' The join links each grupos1 membership row of the account to its grupos row. The
            ' group's nombre then keys every *_group_conf and *_group_tipo lookup below. This
            ' query and the group loop have no Try of their own, so a failure here goes to the
            ' outer handler and stops the remaining groups.
            rs_grupo1.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & sql_txt(cue) & "' and grupos1.id_grupo =  grupos.id",
                               dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not rs_grupo1.EOF
                Try
                    rs_mail = New Recordset
                    rs_mail.Open("select * from correos_group_conf where grupo = '" & sql_txt(rs_grupo1.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    ' The group e-mail rows use the same column layout as the account step. A
                    ' contact reached through both the account and a group gets two correos rows.
                    Do While Not rs_mail.EOF
                        rs_mail_tipo = New Recordset
                        rs_mail_tipo.Open("select * from correos_group_tipo where grupo = '" & sql_txt(rs_grupo1.Fields("nombre").Value.ToString) & "' and id_mail = '" & sql_txt(rs_mail.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rs_mail_tipo.EOF Then

                            dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) " &
                            "VALUES ('" & sql_txt(cue) & "','" & sql_txt(cue_nom) & "','" & sql_txt(part) & "','" & sql_txt(tipo) & "','" & sql_txt(prior) & "','" & sql_txt(cod) & "','" & sql_txt(descrip) & "','" & sql_txt(num_part) & "','" & sql_txt(coor_link) & "','" & sql_txt(rs_mail.Fields("mail").Value.ToString) & "','" & sql_txt(fecha_mon) & "','" & sql_txt(hora_mon) & "','" & "/images/" & sql_txt(name_cam) & "')")

                        End If
                        rs_mail_tipo.Close()

                        rs_mail.MoveNext()
                    Loop

                    rs_mail.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - verifica_group_sms_mail_notify - grupo correo" & cue & " - " & cue_nom & " num_part: " & num_part & " codigo: " & cod & " particion:" & part & " descrip: " & descrip)
                    If rs_mail_tipo IsNot Nothing AndAlso rs_mail_tipo.State > 0 Then rs_mail_tipo.Close()
                    If rs_mail IsNot Nothing AndAlso rs_mail.State > 0 Then rs_mail.Close()
                End Try

                Try
                    rs_sms_msj = New Recordset
                    rs_sms_msj.Open("select * from sms_msj_group_conf where grupo = '" & sql_txt(rs_grupo1.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    ' Group SMS contacts are sent through sms_msj in the same way as account
                    ' contacts, with the event's own account data and map link.
                    Do While Not rs_sms_msj.EOF
                        rs_sms_msj_tipo = New Recordset
                        rs_sms_msj_tipo.Open("select * from sms_msj_group_tipo where grupo = '" & sql_txt(rs_grupo1.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_txt(rs_sms_msj.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rs_sms_msj_tipo.EOF Then
                            sms_msj(cue, cue_nom, part, tipo, prior, cod, descrip, num_part, rs_sms_msj.Fields("num_sms").Value.ToString, rs_sms_msj.Fields("puerto").Value.ToString, coor_link)
                        End If
                        rs_sms_msj_tipo.Close()
                        rs_sms_msj.MoveNext()
                    Loop
                    rs_sms_msj.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - verifica_group_sms_mail_notify - grupo sms" & cue & " - " & cue_nom & " num_part: " & num_part & " codigo: " & cod & " particion:" & part & " descrip: " & descrip)
                    If rs_sms_msj_tipo IsNot Nothing AndAlso rs_sms_msj_tipo.State > 0 Then rs_sms_msj_tipo.Close()
                    If rs_sms_msj IsNot Nothing AndAlso rs_sms_msj.State > 0 Then rs_sms_msj.Close()
                End Try

                Try
                    rs_whats_msj = New Recordset
                    rs_whats_msj.Open("select * from whats_msj_group_conf where grupo = '" & sql_txt(rs_grupo1.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    Do While Not rs_whats_msj.EOF
                        ' This uses the same precedence as the account step: WhatsApp overrides
                        ' Telegram when both are "True".
                        Dim service As String = ""
                        If Not IsDBNull(rs_whats_msj.Fields("send_telegram").Value) Then
                            If rs_whats_msj.Fields("send_telegram").Value.ToString <> "" Then
                                If rs_whats_msj.Fields("send_telegram").Value.ToString = "True" Then
                                    service = "Telegram"
                                End If
                            End If
                        End If
                        If Not IsDBNull(rs_whats_msj.Fields("send_whatsapp").Value) Then
                            If rs_whats_msj.Fields("send_whatsapp").Value.ToString <> "" Then
                                If rs_whats_msj.Fields("send_whatsapp").Value.ToString = "True" Then
                                    service = "Whatsapp"
                                End If
                            End If
                        End If
                        ' The type query has no inner Try here. A failure ends this group's
                        ' WhatsApp loop, and the handler below closes both recordsets before the
                        ' next group.
                        rs_whats_msj_tipo = New Recordset
                        rs_whats_msj_tipo.Open("select * from whats_msj_group_tipo where grupo = '" & sql_txt(rs_grupo1.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_txt(rs_whats_msj.Fields("id").Value.ToString) & "' and tipo = '" & sql_txt(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        ' As in the account step, a failed insert here is logged by its own Try. The
                        ' remaining WhatsApp contacts of this group are still processed, and
                        ' carga_db_app is still called.
                        If Not rs_whats_msj_tipo.EOF Then
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) " &
                                        "VALUES ('" & sql_txt(cue) & "','" & sql_txt(cue_nom) & "','" & sql_txt(part) & "','" & sql_txt(tipo) & "','" & sql_txt(prior) & "','" & sql_txt(cod) & "','" & sql_txt(descrip) & "','" & sql_txt(num_part) & "','" & sql_txt(coor_link) & "','" & sql_txt(fecha_mon) & "','" & sql_txt(hora_mon) & "','" & sql_txt(rs_whats_msj.Fields("num_sms").Value.ToString) & "','" & sql_txt(service) & "','" & "/images/" & sql_txt(name_cam) & "')")
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cue & " - " & cue_nom & " num_part: " & num_part & " codigo: " & cod & " particion:" & part & " descrip: " & descrip)
                            End Try
                            carga_db_app(cod, descrip, cue, cue_nom, num_part, part, tipo)
                        End If

                        rs_whats_msj_tipo.Close()
                        rs_whats_msj.MoveNext()
                    Loop

                    rs_whats_msj.Close()
                    ' Clearing the reference means the next group starts with a fresh recordset.
                    rs_whats_msj = Nothing
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - verifica_group_sms_mail_notify - grupo whats" & cue & " - " & cue_nom & " num_part: " & num_part & " codigo: " & cod & " particion:" & part & " descrip: " & descrip)
                    If rs_whats_msj_tipo IsNot Nothing AndAlso rs_whats_msj_tipo.State > 0 Then rs_whats_msj_tipo.Close()
                    If rs_whats_msj IsNot Nothing AndAlso rs_whats_msj.State > 0 Then rs_whats_msj.Close()
                End Try

                ' Each group runs all three channels before the loop advances. A failure in one
                ' group's channel does not stop the next group.
                rs_grupo1.MoveNext()
            Loop
            rs_grupo1.Close()
            rs_grupo1 = Nothing

        Catch ex As Exception
            Err.Clear()
            ' This handler catches failures outside the per-channel Try blocks: date parsing, the
            ' client lookup, the thread start and the group query. When it runs, every remaining
            ' channel and group is skipped.
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - verifica_group_sms_mail_notify" & cue & " - " & cue_nom & " num_part: " & num_part & " codigo: " & cod & " particion:" & part & " descrip: " & descrip)
        End Try
    End Sub

    ' Texto seguro para incluir entre comillas simples en una consulta SQL
    Private Function sql_txt(valor As Object) As String
        ' Nothing and DBNull both become an empty string, so a missing field is stored as ''
        ' rather than NULL.
        If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
        ' Each single quote is doubled, so "it's" becomes "it''s". The value can then sit between
        ' the single quotes that every query in this module wraps around it.
        Return valor.ToString.Replace("'", "''")
    End Function

End Module
