' Turns one alarm event into notification work. It finds a map link for the account and may start
' a background download of a camera image. Then it queues e-mail rows, sends SMS and queues
' WhatsApp/Telegram rows, first for the account and then for every group that lists the account as
' master. For each channel, a *_conf table lists destinations, and a destination is used only when
' a *_tipo row matches both its id and the event tipo. Every SQL string is built by concatenation,
' with each value passed through texto_sql, and all statements run on the shared ADODB connection
' dbs.
Imports ADODB
Imports System.Data.SqlClient
Imports System.IO
Imports System.Threading
Imports System.Threading.Thread
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Net.NetworkInformation

Partial Module Module2_3

    ''' <summary>
    ''' Makes a value fit inside a single-quoted SQL literal. Nothing and DBNull become an empty
    ''' string, and anything else goes through CStr with every single quote doubled, so it's becomes
    ''' it''s and cannot close the literal early.
    ''' </summary>
    Private Function texto_sql(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
        Return CStr(valor).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Expects at least 14 elements, in the order they are unpacked below. The unpacking sits
    ''' before the Try, so a shorter array throws IndexOutOfRangeException to the caller instead of
    ''' being logged. The event date and time come from fecha_mon and hora_mon, not from the array.
    ''' </summary>
    Private Sub verifica_group_sms_mail_notify(ByVal array_sms_msj_whats_mail As Object())
        Dim cuenta As Object = array_sms_msj_whats_mail(0)
        Dim nombre_cuenta As Object = array_sms_msj_whats_mail(1)
        Dim particion As Object = array_sms_msj_whats_mail(2)
        Dim tipo As Object = array_sms_msj_whats_mail(3)
        Dim prioridad As Object = array_sms_msj_whats_mail(4)
        Dim codigo As Object = array_sms_msj_whats_mail(5)
        Dim descrip As Object = array_sms_msj_whats_mail(6)
        Dim num_partic As Object = array_sms_msj_whats_mail(7)
        Dim descrip_tecla As Object = array_sms_msj_whats_mail(8)
        Dim info_adic_1 As Object = array_sms_msj_whats_mail(9)
        Dim info_adic_2 As Object = array_sms_msj_whats_mail(10)
        Dim url_cam As Object = array_sms_msj_whats_mail(11)
        Dim num_part_adic As Object = array_sms_msj_whats_mail(12)
        Dim prioridad2 As Object = array_sms_msj_whats_mail(13)
        Try
            Dim lat As String = ""
            Dim lon As String = ""
            Dim maps_google As String = ""

            Dim rs4 As New ADODB.Recordset
            ' Only the first cliente row is read. Its maps_google value, after borra_space,
            ' becomes the escaped query of a Google Maps link. A null or empty value leaves
            ' maps_google as an empty string.
            rs4.Open("Select cuenta,nombre,maps_google from cliente where cuenta = '" & texto_sql(cuenta) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rs4.EOF = False Then
                If IsDBNull(rs4.Fields("maps_google").Value) = False Then
                    If rs4.Fields("maps_google").Value.ToString <> "" Then
                        lat = borra_space(rs4.Fields("maps_google").Value.ToString)
                        maps_google = "https://www.google.com/maps?q=" & Uri.EscapeDataString(lat).ToString
                    End If
                End If
            End If
            rs4.Close()
            rs4 = Nothing

            ' Coordinates sent with the event replace the account's stored location, but only when
            ' both are non-empty. For example, "1.5" and "2.5" give lat "1.5,2.5", which
            ' EscapeDataString turns into 1.5%2C2.5 at the end of the link. If only one is given,
            ' the stored link is kept.
            If info_adic_1 <> "" And info_adic_2 <> "" Then
                lat = borra_space(info_adic_1 & "," & info_adic_2)
                maps_google = "https://www.google.com/maps?q=" & Uri.EscapeDataString(lat).ToString
            End If



            Dim nombre_file As String = ""
            ' A camera URL means an image should be saved. nombre_file stays empty otherwise,
            ' which later changes what is written to url_cam.
            If url_cam <> "" Then

                ' Both values must parse as dates. A parse failure skips the Try blocks below and
                ' lands in the outer Catch, so no notification of any kind is sent for this event.
                Dim fecha_char As String = Format(DateTime.Parse(fecha_mon), "yyyy-MM-dd")
                Dim hora_char As String = Format(DateTime.Parse(hora_mon), "HH-mm-ss")
                ' The date and time are joined with no separator, so account 0101 gives a name
                ' shaped like 0101-yyyy-MM-ddHH-mm-ss.jpg. Two events for one account in the same
                ' second get the same name.
                nombre_file = cuenta & "-" & fecha_char & hora_char & ".jpg"

                ' The file is written under the system drive's sitios/tellatra/images folder. The
                ' queued rows point to the same file through the relative path /images/ plus
                ' nombre_file.
                Dim path As String = Environ("systemdrive") & "/sitios/tellatra/images/" & nombre_file
                Dim parametros(4) As String
                parametros(0) = path
                parametros(1) = url_cam
                parametros(2) = num_part_adic
                parametros(3) = prioridad2
                ' The download runs on a background thread, and this method does not wait for it.
                ' Rows queued below can therefore name an image that is not on disk yet. The
                ' thread_url_cam_m3 field is overwritten on each call.
                thread_url_cam_m3 = New Thread(AddressOf grabar_file_url)
                thread_url_cam_m3.IsBackground = True
                thread_url_cam_m3.Start(parametros) 'Parameters  

            End If

            Dim rs6 As ADODB.Recordset
            Dim rs4b As ADODB.Recordset = Nothing
            ' Account e-mail has its own Try, so a failure here is logged and the SMS, WhatsApp
            ' and group steps still run.
            Try
                rs6 = New ADODB.Recordset
                rs6.Open("select * from correos_conf where cuenta = '" & texto_sql(cuenta) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                Do While rs6.EOF = False
                    rs4b = New ADODB.Recordset()
                    ' A mail address is used only if correos_tipo lists this event tipo for that
                    ' same id_mail. Addresses with no matching row are skipped.
                    rs4b.Open("select * from correos_tipo where cuenta = '" & texto_sql(cuenta) & "' and id_mail = '" & texto_sql(rs6.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If rs4b.EOF = False Then
                        ' Mail is queued as a row in correos rather than sent here. When no camera
                        ' image was requested, url_cam holds just /images/.
                        dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nombre_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip) & "','" & texto_sql(num_partic) & "','" & texto_sql(maps_google) & "','" & texto_sql(rs6.Fields("mail").Value.ToString) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & "/images/" & texto_sql(nombre_file) & "')")
                    End If
                    rs4b.Close()
                    rs6.MoveNext()
                Loop
                rs6.Close()
                rs6 = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.3 - verifica_group_sms_mail_notify Correo" & cuenta & " - " & nombre_cuenta & " num_part: " & num_partic & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                ' Only recordsets still open are closed, because the failure may have come before
                ' rs4b was created or after either one was closed.
                If rs4b IsNot Nothing AndAlso rs4b.State > 0 Then rs4b.Close()
                If rs6 IsNot Nothing AndAlso rs6.State > 0 Then rs6.Close()
            End Try


            Dim rs5 As ADODB.Recordset
            Dim rs5b As ADODB.Recordset
            ' Like the e-mail step, account SMS has its own Try. A failure here is logged and
            ' WhatsApp/Telegram and all group notices still run for this event.
            Try
            rs5 = New ADODB.Recordset
            rs5.Open("select * from sms_msj_conf where cuenta = '" & texto_sql(cuenta) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Do While rs5.EOF = False
                rs5b = New ADODB.Recordset
                rs5b.Open("select * from sms_msj_tipo where cuenta = '" & texto_sql(cuenta) & "' and id_sms = '" & texto_sql(rs5.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rs5b.EOF = False Then
                    ' Unlike mail and WhatsApp, SMS is sent at once through sms_msj. The number
                    ' and port come from the sms_msj_conf row, and the map link goes with the
                    ' message.
                    sms_msj(cuenta, nombre_cuenta, particion, tipo, prioridad, codigo, descrip, num_partic, rs5.Fields("num_sms").Value.ToString, rs5.Fields("puerto").Value.ToString, maps_google)
                End If
                rs5b.Close()
                rs5.MoveNext()
            Loop
            rs5.Close()
            rs5 = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.3 - verifica_group_sms_mail_notify SMS" & cuenta & " - " & nombre_cuenta & " num_part: " & num_partic & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                If rs5b IsNot Nothing AndAlso rs5b.State > 0 Then rs5b.Close()
                If rs5 IsNot Nothing AndAlso rs5.State > 0 Then rs5.Close()
            End Try


            Dim tmp_send As String = ""
            Try
                Dim rs6a As New ADODB.Recordset
                rs6a.Open("select * from whats_msj_conf where cuenta = '" & texto_sql(cuenta) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                ' tmp_send is reset on each row so one destination's service choice does not carry
                ' over to the next.
                Do While rs6a.EOF = False
                    tmp_send = ""
                    If IsDBNull(rs6a.Fields("send_telegram").Value) = False Then
                        If rs6a.Fields("send_telegram").Value.ToString <> "" Then
                            If rs6a.Fields("send_telegram").Value.ToString = "True" Then
                                tmp_send = "Telegram"
                            End If
                        End If
                    End If

                    ' WhatsApp is checked after Telegram, so when both flags are "True" the
                    ' service is Whatsapp. When neither is set, the service is empty. The test
                    ' compares the field's text with "True", which is what a true Boolean gives
                    ' through ToString.
                    If IsDBNull(rs6a.Fields("send_whatsapp").Value) = False Then
                        If rs6a.Fields("send_whatsapp").Value.ToString <> "" Then
                            If rs6a.Fields("send_whatsapp").Value.ToString = "True" Then
                                tmp_send = "Whatsapp"
                            End If
                        End If
                    End If


                    ' This inner Try covers one destination. If its tipo query fails, the error is
                    ' logged and MoveNext still runs, so the other destinations are tried.
                    Try
                        Dim rs6b As New ADODB.Recordset
                        rs6b.Open("select * from whats_msj_tipo where cuenta = '" & texto_sql(cuenta) & "' and id_sms = '" & texto_sql(rs6a.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If rs6b.EOF = False Then
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nombre_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip) & "','" & texto_sql(num_partic) & "','" & texto_sql(maps_google) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & texto_sql(rs6a.Fields("num_sms").Value.ToString) & "','" & texto_sql(tmp_send) & "','" & "/images/" & texto_sql(nombre_file) & "')")
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servidor - Module2.3 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cuenta & " - " & nombre_cuenta & " num_part: " & num_partic & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                            End Try
                            ' Runs whether or not the insert above succeeded, since the insert has
                            ' its own Catch.
                            carga_db_app(codigo, descrip, cuenta, nombre_cuenta, num_partic, particion, tipo)
                        End If
                        rs6b.Close()
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.3 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cuenta & " - " & nombre_cuenta & " num_part: " & num_partic & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    End Try


                    rs6a.MoveNext()
                Loop
                rs6a.Close()
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.3 - verifica_group_sms_mail_notify Whats" & cuenta & " - " & nombre_cuenta & " num_part: " & num_partic & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                ' Only this channel's outer failure is also written to the Windows event log,
                ' besides errors_log.
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " & ex.Message)
            End Try

            ' Group notices: each group whose grupos1 row names this account as cuenta_mst gets
            ' the same three channels. The group's destinations come from the *_group tables,
            ' keyed by the group's nombre. The queued rows still carry the account's own data.
            Dim rs2b As New ADODB.Recordset
            rs2b.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & texto_sql(cuenta) & "' and grupos1.id_grupo =  grupos.id", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Do While rs2b.EOF = False

                ''-----------------------------------Envio Correos
                Try
                    ' rs6 and rs4b are reused from the account step. Each group opens fresh
                    ' recordsets into them, and the Catch closes whichever one is left open.
                    rs6 = New ADODB.Recordset
                    rs6.Open("select * from correos_group_conf where grupo = '" & texto_sql(rs2b.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    Do While rs6.EOF = False
                        rs4b = New ADODB.Recordset()
                        rs4b.Open("select * from correos_group_tipo where grupo = '" & texto_sql(rs2b.Fields("nombre").Value.ToString) & "' and id_mail = '" & texto_sql(rs6.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If rs4b.EOF = False Then
                            ' Same queued row as the account e-mail. Only the recipient comes from
                            ' the group, so an address listed for both the account and a group
                            ' gets two rows.
                            dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nombre_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip) & "','" & texto_sql(num_partic) & "','" & texto_sql(maps_google) & "','" & texto_sql(rs6.Fields("mail").Value.ToString) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & "/images/" & texto_sql(nombre_file) & "')")
                        End If
                        rs4b.Close()
                        rs6.MoveNext()
                    Loop
                    rs6.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - verifica_group_sms_mail_notify - grupo correo" & cuenta & " - " & nombre_cuenta & " num_part: " & num_partic & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rs4b IsNot Nothing AndAlso rs4b.State > 0 Then rs4b.Close()
                    If rs6 IsNot Nothing AndAlso rs6.State > 0 Then rs6.Close()
                End Try


                ' Group SMS has its own Try, so a failure for one group is logged and that group's
                ' WhatsApp step still runs.
                Try
                    rs5 = New ADODB.Recordset
                    rs5.Open("select * from sms_msj_group_conf where grupo = '" & texto_sql(rs2b.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    Do While rs5.EOF = False
                        rs5b = New ADODB.Recordset
                        rs5b.Open("select * from sms_msj_group_tipo where grupo = '" & texto_sql(rs2b.Fields("nombre").Value.ToString) & "' and id_sms = '" & texto_sql(rs5.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If rs5b.EOF = False Then
                            ' Sent at once, as with account SMS. An SMS number listed for several
                            ' groups of the account receives one message per group.
                            sms_msj(cuenta, nombre_cuenta, particion, tipo, prioridad, codigo, descrip, num_partic, rs5.Fields("num_sms").Value.ToString, rs5.Fields("puerto").Value.ToString, maps_google)
                        End If
                        rs5b.Close()
                        rs5.MoveNext()
                    Loop
                    rs5.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - verifica_group_sms_mail_notify - grupo sms" & cuenta & " - " & nombre_cuenta & " num_part: " & num_partic & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rs5b IsNot Nothing AndAlso rs5b.State > 0 Then rs5b.Close()
                    If rs5 IsNot Nothing AndAlso rs5.State > 0 Then rs5.Close()
                End Try

                ' A new conf recordset is made for each group, because the one before it is set to
                ' Nothing after closing.
                Dim rs33a As New ADODB.Recordset
                Dim rs33am As ADODB.Recordset = Nothing
                Try
                    rs33a.Open("select * from whats_msj_group_conf where grupo = '" & texto_sql(rs2b.Fields("nombre").Value.ToString) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    Do While rs33a.EOF = False
                        ' Declared inside the loop, so each destination starts with no service.
                        ' The flag order below again makes WhatsApp win when both are set.
                        Dim tmp_send2 As String = ""
                        If IsDBNull(rs33a.Fields("send_telegram").Value) = False Then
                            If rs33a.Fields("send_telegram").Value.ToString <> "" Then
                                If rs33a.Fields("send_telegram").Value.ToString = "True" Then
                                    tmp_send2 = "Telegram"
                                End If
                            End If
                        End If

                        If IsDBNull(rs33a.Fields("send_whatsapp").Value) = False Then
                            If rs33a.Fields("send_whatsapp").Value.ToString <> "" Then
                                If rs33a.Fields("send_whatsapp").Value.ToString = "True" Then
                                    tmp_send2 = "Whatsapp"
                                End If
                            End If
                        End If

                        rs33am = New ADODB.Recordset
                        rs33am.Open("select * from whats_msj_group_tipo where grupo = '" & texto_sql(rs2b.Fields("nombre").Value.ToString) & "' and id_sms = '" & texto_sql(rs33a.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If rs33am.EOF = False Then
                            ' Here an insert failure is logged by its own Try, as at the account
                            ' level. carga_db_app and the remaining WhatsApp rows for this group
                            ' still run.
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nombre_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip) & "','" & texto_sql(num_partic) & "','" & texto_sql(maps_google) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & texto_sql(rs33a.Fields("num_sms").Value.ToString) & "','" & texto_sql(tmp_send2) & "','" & "/images/" & texto_sql(nombre_file) & "')")
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.3 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cuenta & " - " & nombre_cuenta & " num_part: " & num_partic & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                            End Try
                            ' Runs once for each matched group destination as well as for each
                            ' account destination, so carga_db_app can be called several times for
                            ' one event.
                            carga_db_app(codigo, descrip, cuenta, nombre_cuenta, num_partic, particion, tipo)
                        End If
                        rs33am.Close()
                        rs33a.MoveNext()
                    Loop
                    rs33a.Close()
                    rs33a = Nothing
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - verifica_group_sms_mail_notify - grupo whats" & cuenta & " - " & nombre_cuenta & " num_part: " & num_partic & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rs33am IsNot Nothing AndAlso rs33am.State > 0 Then rs33am.Close()
                    If rs33a IsNot Nothing AndAlso rs33a.State > 0 Then rs33a.Close()
                End Try
                ' MoveNext is outside the channel Trys, so a failing channel in one group does not
                ' stop the next group.
                rs2b.MoveNext()
            Loop
            rs2b.Close()
            rs2b = Nothing

        Catch ex As Exception
            ' Reached by failures outside the channel Trys, such as the cliente lookup, date
            ' parsing, starting the thread or the group query. These end the method, and any later
            ' channels are skipped for this event.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - verifica_group_sms_mail_notify" & cuenta & " - " & nombre_cuenta & " num_part: " & num_partic & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
        End Try
    End Sub

End Module
