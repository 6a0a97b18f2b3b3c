' Routes one alarm event to the notification outboxes set up for its master account and for every
' group linked to that account. comando_sql builds parameterized ADODB text commands on the shared
' connection dbs, and verifica_group_sms_mail_notify uses it for every lookup and insert. The
' notify routine first works out a map link and starts a background camera-image download. It then
' handles email, SMS and WhatsApp/Telegram for the account, and the same three channels for each
' linked group. Email and WhatsApp go in as rows in correos and whats_msj, SMS is handed to
' sms_msj, and each WhatsApp match also calls carga_db_app. The module-level fecha_mon and
' hora_mon must hold the event's date and time before the call.
Imports ADODB
Imports Eventos_Tellatra.Module1
Imports System.Data.SqlClient
Imports System.Web
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.IO

Partial Module Module2_8

    ''' <summary>
    ''' Binds each element of valores, in order, to the next "?" in sql as a positional text input
    ''' parameter, so the array length and order must match the placeholders. Numbers and dates are
    ''' bound as their ToString text, and the returned command still runs on dbs when executed.
    ''' </summary>
    Private Function comando_sql(ByVal sql As String, ByVal valores As Object()) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandType = CommandTypeEnum.adCmdText
        cmd.CommandText = sql
        For Each valor As Object In valores
            Dim texto As String = ""
            ' Nothing and DBNull both bind as an empty string instead of throwing on ToString.
            If valor IsNot Nothing AndAlso Not IsDBNull(valor) Then
                texto = valor.ToString
            End If
            ' The declared size is the text length with a floor of 1, so an empty value still gets
            ' a positive size. For example {"1001", Nothing} gives two parameters: "1001" with
            ' size 4 and "" with size 1.
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), texto))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Reads a fixed-layout array of at least 14 entries, indexes 0 to 13, in the order unpacked
    ''' below. lat, lon, url_cam, url_zona and url_tctrl are compared with "" and so are used as
    ''' text.
    ''' </summary>
    Private Sub verifica_group_sms_mail_notify(ByVal array_sms_msj_whats_mail As Object())
        Dim cuenta_mst = array_sms_msj_whats_mail(0)
        Dim cuenta = array_sms_msj_whats_mail(1)
        Dim particion = array_sms_msj_whats_mail(2)
        Dim tipo = array_sms_msj_whats_mail(3)
        Dim prioridad = array_sms_msj_whats_mail(4)
        Dim codigo = array_sms_msj_whats_mail(5)
        Dim descrip = array_sms_msj_whats_mail(6)
        Dim num_part = array_sms_msj_whats_mail(7)
        Dim text_msj = array_sms_msj_whats_mail(8)
        Dim lat = array_sms_msj_whats_mail(9)
        Dim lon = array_sms_msj_whats_mail(10)
        Dim url_cam = array_sms_msj_whats_mail(11)
        Dim url_zona = array_sms_msj_whats_mail(12)
        Dim url_tctrl = array_sms_msj_whats_mail(13)
        ' In VB.NET every name in this list is typed Recordset and starts as Nothing, which the
        ' IsNot Nothing checks in the error handlers rely on.
        Dim rsb, rsb1, rsb2, rsb3, rsb4, rsb5, rsb6 As ADODB.Recordset

        Dim url_cam_send = url_cam
        Try
            'ver maps google 1rst
            Dim gps As String = ""
            Dim google_maps_url As String = ""

            Dim rsbv As New ADODB.Recordset
            ' The client row of the master account can hold stored coordinates in maps_google.
            ' They become the default map link when the event itself carries no position.
            rsbv.Open(comando_sql("Select cuenta,nombre,maps_google from cliente where cuenta = ?", New Object() {cuenta_mst}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Not rsbv.EOF Then
                If Not IsDBNull(rsbv.Fields("maps_google").Value) Then
                    If rsbv.Fields("maps_google").Value.ToString <> "" Then
                        gps = borra_space(rsbv.Fields("maps_google").Value.ToString)
                        ' EscapeDataString escapes the comma, so "19.4,-99.1" becomes
                        ' q=19.4%2C-99.1 in the link.
                        google_maps_url = "https://www.google.com/maps?q=" & Uri.EscapeDataString(gps).ToString
                    End If
                End If
            End If
            rsbv.Close()
            rsbv = Nothing

            'verifica si haya lat y lon
            If lat <> "" And lon <> "" Then
                gps = borra_space(lat & "," & lon)
                google_maps_url = "https://www.google.com/maps?q=" & Uri.EscapeDataString(gps).ToString
            End If


            'capturar imagen y renombrar
            Dim url_img = ""
            ' Without a camera URL, url_img stays "", so every row below stores just "/images/" as
            ' url_cam.
            If url_cam_send <> "" Then
                ' The image name is "<cuenta_mst>-yyyy-MM-ddHH-mm-ss.jpg", with no separator
                ' between the date and time parts. A fecha_mon or hora_mon that DateTime.Parse
                ' rejects ends the whole routine here, before any notice.
                Dim fecha_mon2 = Format(DateTime.Parse(fecha_mon), "yyyy-MM-dd")
                Dim hora_mon2 = Format(DateTime.Parse(hora_mon), "HH-mm-ss")

                url_img = cuenta_mst & "-" & fecha_mon2 & hora_mon2 & ".jpg"
                ' The file is written under the system drive's sitios/tellatra/images folder,
                ' while the database rows store the matching web path "/images/" & url_img.
                Dim file_url = Environ("systemdrive") & "/sitios/tellatra/images/" & url_img

                'llegar el file 
                Dim param_file_url(4) As String
                ' grabar_file_url gets a single object argument: slot 0 is the target file path,
                ' slot 1 the camera URL, slot 2 url_zona and slot 3 url_tctrl.
                param_file_url(0) = file_url
                param_file_url(1) = url_cam_send
                param_file_url(2) = url_zona
                param_file_url(3) = url_tctrl
                ' thread_url_cam_m8 is a module-level field, so each call replaces the reference
                ' held there. The thread is not joined, so rows inserted below can name an image
                ' that is not yet on disk.
                thread_url_cam_m8 = New Threading.Thread(AddressOf grabar_file_url)
                ' A background thread does not keep the process alive when the service stops.
                thread_url_cam_m8.IsBackground = True
                thread_url_cam_m8.Start(param_file_url)
            End If

            'verificar correos

            Try

                rsb = New ADODB.Recordset
                ' Each correos_conf row is one recipient address for the account. Its id links to
                ' correos_tipo, which lists the event types that recipient wants.
                rsb.Open(comando_sql("select * from correos_conf where cuenta = ?", New Object() {cuenta_mst}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                While Not rsb.EOF

                    rsb1 = New ADODB.Recordset
                    ' Any matching row is enough; the row's contents are not read, only whether it
                    ' exists.
                    rsb1.Open(comando_sql("select * from correos_tipo where cuenta = ? and id_mail = ? and tipo = ?", New Object() {cuenta_mst, rsb.Fields("id").Value.ToString, tipo}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If Not rsb1.EOF Then
                        ' Inserts one correos row per subscribed recipient. For example, with
                        ' three addresses configured and two subscribed to this tipo, two rows go
                        ' in. This method only writes the row.
                        comando_sql("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)", New Object() {cuenta_mst, cuenta, particion, tipo, prioridad, codigo, descrip, num_part, google_maps_url, rsb.Fields("mail").Value.ToString, fecha_mon, hora_mon, "/images/" & url_img}).Execute()
                    End If

                    rsb1.Close()
                    rsb.MoveNext()
                End While
                rsb.Close()
                rsb = Nothing

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.8 - verifica_group_sms_mail_notify Correo" & cuenta_mst & " - " & cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                ' State > 0 means the recordset is still open. Closing it keeps cursors from
                ' leaking on the shared connection when an error stops the recipient loop partway.
                If rsb1 IsNot Nothing AndAlso rsb1.State > 0 Then rsb1.Close()
                If rsb IsNot Nothing AndAlso rsb.State > 0 Then rsb.Close()
            End Try


            ' This SMS block has its own handler. An error here is logged, and WhatsApp and all
            ' group notices still run.
            Try
            rsb2 = New ADODB.Recordset
            ' Unlike email, SMS does not insert a row here. Each subscribed number and its puerto
            ' go straight to sms_msj with the map link.
            rsb2.Open(comando_sql("select * from sms_msj_conf where cuenta = ?", New Object() {cuenta_mst}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            While Not rsb2.EOF

                rsb3 = New ADODB.Recordset
                rsb3.Open(comando_sql("select * from sms_msj_tipo where cuenta = ? and id_sms = ? and tipo = ?", New Object() {cuenta_mst, rsb2.Fields("id").Value.ToString, tipo}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If Not rsb3.EOF Then
                    sms_msj(cuenta_mst, cuenta, particion, tipo, prioridad, codigo, descrip, num_part, rsb2.Fields("num_sms").Value.ToString, rsb2.Fields("puerto").Value.ToString, google_maps_url)
                End If

                rsb3.Close()
                rsb2.MoveNext()
            End While
            rsb2.Close()
            rsb2 = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.8 - verifica_group_sms_mail_notify SMS" & cuenta_mst & " - " & cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                If rsb3 IsNot Nothing AndAlso rsb3.State > 0 Then rsb3.Close()
                If rsb2 IsNot Nothing AndAlso rsb2.State > 0 Then rsb2.Close()
            End Try

            'WHATSAPP
            Try
                rsb4 = New ADODB.Recordset
                rsb4.Open(comando_sql("select * from whats_msj_conf where cuenta = ?", New Object() {cuenta_mst}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                ' Each whats_msj_conf row is one contact. Its service label is taken from two
                ' flags whose text must equal "True" exactly.
                While Not rsb4.EOF
                    Dim service = ""
                    If Not IsDBNull(rsb4.Fields("send_telegram").Value) Then
                        If rsb4.Fields("send_telegram").Value.ToString <> "" Then
                            If rsb4.Fields("send_telegram").Value.ToString = "True" Then
                                service = "Telegram"
                            End If
                        End If
                    End If

                    ' send_whatsapp is checked second, so when both flags are "True" the label is
                    ' "Whatsapp". When neither is set, service is stored as "".
                    If Not IsDBNull(rsb4.Fields("send_whatsapp").Value) Then
                        If rsb4.Fields("send_whatsapp").Value.ToString <> "" Then
                            If rsb4.Fields("send_whatsapp").Value.ToString = "True" Then
                                service = "Whatsapp"
                            End If
                        End If
                    End If
                    'consulta si el tipo activo esta en msj_tipo
                    Try
                        rsb5 = New ADODB.Recordset
                        rsb5.Open(comando_sql("select * from whats_msj_tipo where cuenta = ? and id_sms = ? and tipo = ?", New Object() {cuenta_mst, rsb4.Fields("id").Value.ToString, tipo}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If Not rsb5.EOF Then
                            'inserta el mensaje en la tabla message
                            Try
                                ' The contact's number is stored in column num_sms1, along with
                                ' the service label chosen above.
                                comando_sql("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?)", New Object() {cuenta_mst, cuenta, particion, tipo, prioridad, codigo, descrip, num_part, google_maps_url, fecha_mon, hora_mon, rsb4.Fields("num_sms").Value.ToString, service, "/images/" & url_img}).Execute()
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servidor - Module2.8 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cuenta_mst & " - " & cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                            End Try
                            'envia mensaje directo a la aplicacion
                            carga_db_app(codigo, descrip, cuenta_mst, cuenta, num_part, particion, tipo)
                        End If
                        rsb5.Close()
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.8 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cuenta_mst & " - " & cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    End Try
                    'siguiente
                    rsb4.MoveNext()
                End While
                rsb4.Close()

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.8 - verifica_group_sms_mail_notify Whats" & cuenta_mst & " - " & cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                ' This outer WhatsApp failure is also written to the Windows event log through
                ' eventlog_control, unlike the email and SMS failures.
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " & ex.Message)
            End Try


            Dim rsb7 As New ADODB.Recordset
            ' grupos1 links the master account to group ids. The join brings in grupos.nombre, and
            ' the group configuration tables below are keyed by that name, not by the id.
            rsb7.Open(comando_sql("select * from grupos, grupos1 where grupos1.cuenta_mst = ? and grupos1.id_grupo =  grupos.id", New Object() {cuenta_mst}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            While Not rsb7.EOF

                'EMAIL
                Try
                    rsb = New ADODB.Recordset
                    ' Group recipients live in their own tables, keyed by group name instead of
                    ' account.
                    rsb.Open(comando_sql("select * from correos_group_conf where grupo = ?", New Object() {rsb7.Fields("nombre").Value.ToString}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                    While Not rsb.EOF

                        rsb1 = New ADODB.Recordset
                        rsb1.Open(comando_sql("select * from correos_group_tipo where grupo = ? and id_mail = ? and tipo = ?", New Object() {rsb7.Fields("nombre").Value.ToString, rsb.Fields("id").Value.ToString, tipo}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If Not rsb1.EOF Then
                            ' Group email goes into the same correos table as account email. An
                            ' address set up on both the account and a group gets two rows for the
                            ' same event.
                            comando_sql("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)", New Object() {cuenta_mst, cuenta, particion, tipo, prioridad, codigo, descrip, num_part, google_maps_url, rsb.Fields("mail").Value.ToString, fecha_mon, hora_mon, "/images/" & url_img}).Execute()
                        End If

                        rsb1.Close()
                        rsb.MoveNext()
                    End While
                    rsb.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - verifica_group_sms_mail_notify - grupo correo" & cuenta_mst & " - " & cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rsb1 IsNot Nothing AndAlso rsb1.State > 0 Then rsb1.Close()
                    If rsb IsNot Nothing AndAlso rsb.State > 0 Then rsb.Close()
                End Try
                'SMS
                Try
                    rsb2 = New ADODB.Recordset
                    ' Group SMS follows the same rule as account SMS: each subscribed number is
                    ' sent through sms_msj with its puerto.
                    rsb2.Open(comando_sql("select * from sms_msj_group_conf where grupo = ?", New Object() {rsb7.Fields("nombre").Value.ToString}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    While Not rsb2.EOF

                        rsb3 = New ADODB.Recordset
                        rsb3.Open(comando_sql("select * from sms_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", New Object() {rsb7.Fields("nombre").Value.ToString, rsb2.Fields("id").Value.ToString, tipo}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If Not rsb3.EOF Then
                            sms_msj(cuenta_mst, cuenta, particion, tipo, prioridad, codigo, descrip, num_part, rsb2.Fields("num_sms").Value.ToString, rsb2.Fields("puerto").Value.ToString, google_maps_url)
                        End If

                        rsb3.Close()
                        rsb2.MoveNext()
                    End While
                    rsb2.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - verifica_group_sms_mail_notify - grupo sms" & cuenta_mst & " - " & cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rsb3 IsNot Nothing AndAlso rsb3.State > 0 Then rsb3.Close()
                    If rsb2 IsNot Nothing AndAlso rsb2.State > 0 Then rsb2.Close()
                End Try
                'WHATSAPP
                Try
                    ' In this group branch the type lookup shares the outer Try. A lookup failure
                    ' here ends the rest of this group's WhatsApp contacts, and the handler below
                    ' closes rsb5 and rsb4.
                    rsb4 = New ADODB.Recordset
                    rsb4.Open(comando_sql("select * from whats_msj_group_conf where grupo = ?", New Object() {rsb7.Fields("nombre").Value.ToString}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    While Not rsb4.EOF
                        Dim service = ""
                        If Not IsDBNull(rsb4.Fields("send_telegram").Value) Then
                            If rsb4.Fields("send_telegram").Value.ToString <> "" Then
                                If rsb4.Fields("send_telegram").Value.ToString = "True" Then
                                    service = "Telegram"
                                End If
                            End If
                        End If

                        ' As in the account branch, a "True" send_whatsapp overrides a "True"
                        ' send_telegram.
                        If Not IsDBNull(rsb4.Fields("send_whatsapp").Value) Then
                            If rsb4.Fields("send_whatsapp").Value.ToString <> "" Then
                                If rsb4.Fields("send_whatsapp").Value.ToString = "True" Then
                                    service = "Whatsapp"
                                End If
                            End If
                        End If

                        rsb5 = New ADODB.Recordset
                        rsb5.Open(comando_sql("select * from whats_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", New Object() {rsb7.Fields("nombre").Value.ToString, rsb4.Fields("id").Value.ToString, tipo}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If Not rsb5.EOF Then
                            ' As in the account branch, an insert failure here is logged by its own
                            ' Try; carga_db_app and the rest of this group's WhatsApp contacts still
                            ' run.
                            Try
                                comando_sql("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?)", New Object() {cuenta_mst, cuenta, particion, tipo, prioridad, codigo, descrip, num_part, google_maps_url, fecha_mon, hora_mon, rsb4.Fields("num_sms").Value.ToString, service, "/images/" & url_img}).Execute()
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.8 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cuenta_mst & " - " & cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                            End Try
                            'envia mensaje directo a la aplicacion
                            carga_db_app(codigo, descrip, cuenta_mst, cuenta, num_part, particion, tipo)
                        End If
                        rsb5.Close()

                        rsb4.MoveNext()
                    End While
                    rsb4.Close()
                    rsb4 = Nothing
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - verifica_group_sms_mail_notify - grupo whats" & cuenta_mst & " - " & cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rsb5 IsNot Nothing AndAlso rsb5.State > 0 Then rsb5.Close()
                    If rsb4 IsNot Nothing AndAlso rsb4.State > 0 Then rsb4.Close()
                End Try

                ' Each group's three channels have their own handlers, so a channel failure in one
                ' group does not stop the next group. An error reading rsb7 itself goes to the
                ' outermost handler.
                rsb7.MoveNext()
            End While
            ' rsb7 is not closed by any handler, so an error inside the group loop that escapes to
            ' the outer Catch leaves it open until the object is released.
            rsb7.Close()
            rsb7 = Nothing

        Catch ex As Exception
            Err.Clear()
            ' Catches anything not handled inside, including the date parse. The rest of the
            ' event's notices are then skipped.
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - verifica_group_sms_mail_notify" & cuenta_mst & " - " & cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
        End Try

    End Sub


End Module
