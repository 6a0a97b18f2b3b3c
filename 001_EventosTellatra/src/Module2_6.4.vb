Imports System.ServiceProcess
Imports System.Threading
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Math
Imports ADODB
Imports Microsoft.VisualBasic
Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports System.Web

Partial Module Module2_6

    ''' <summary>
    ''' Fans one alarm event out to every notification channel set up for the account and for each
    ''' group the account belongs to. It first builds a map query from the client's stored location,
    ''' or from the coordinate pair passed with the event when both parts are present. When a camera
    ''' value is given, it also starts a background thread with a snapshot path built from the
    ''' account and the shared event date and time. E-mail and WhatsApp/Telegram notices are queued
    ''' as rows in the correos and whats_msj tables, while SMS notices are handed to sms_msj. A
    ''' recipient is used only when its matching *_tipo table has a row for that recipient id and
    ''' the event tipo. Failures are logged through errors_log and never reach the caller.
    ''' </summary>
    Private Sub verifica_group_sms_mail_notify(array_sms_msj_whats_mail As Object())
        ' The argument array has a fixed layout of 14 elements: indexes 9 and 10 are joined as the
        ' map coordinate pair, and indexes 11 to 13 describe the camera, so callers must keep this
        ' order.
        Dim cta = array_sms_msj_whats_mail(0)
        Dim nom_cta = array_sms_msj_whats_mail(1)
        Dim linea = array_sms_msj_whats_mail(2)
        Dim tipo = array_sms_msj_whats_mail(3)
        Dim prioridad = array_sms_msj_whats_mail(4)
        Dim codigo = array_sms_msj_whats_mail(5)
        Dim descripcion = array_sms_msj_whats_mail(6)
        Dim num_particion = array_sms_msj_whats_mail(7)
        Dim tipo_zona = array_sms_msj_whats_mail(8)
        Dim num_tel = array_sms_msj_whats_mail(9)
        Dim url = array_sms_msj_whats_mail(10)
        Dim id_url_cam = array_sms_msj_whats_mail(11)
        Dim tipo_zona_cam = array_sms_msj_whats_mail(12)
        Dim puerto = array_sms_msj_whats_mail(13)


        Dim rs_correos As Recordset
        Dim rs_correos_tipo As Recordset
        Dim rs_sms_msj As Recordset
        Dim rs_sms_tipo As Recordset
        Dim rs_whats_msj As Recordset
        Dim rs_whats_tipo As Recordset
        Dim rs_group As Recordset
        ' An empty camera value skips both the snapshot thread and the image name, which leaves
        ' url_rev empty.
        Dim url_cam = id_url_cam
        Try
            ' Both values start empty, so when no location is found every queued notice carries an
            ' empty map url.
            Dim urls1 As String = ""
            Dim url_google1 As String = ""

            Dim rs_maps_ = New Recordset
            ' The client row gives the default map query; only the first row found for the account
            ' is read.
            rs_maps_.Open("Select cuenta,nombre,maps_google from cliente where cuenta = '" & texto_sql_m6(cta) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If rs_maps_.EOF = False Then
                ' Null and empty maps_google values are both treated as having no location, so
                ' url_google1 stays empty.
                If IsDBNull(rs_maps_.Fields("maps_google").Value) = False Then
                    If rs_maps_.Fields("maps_google").Value.ToString() <> "" Then
                        urls1 = borra_space(rs_maps_.Fields("maps_google").Value.ToString())
                        url_google1 = "https://www.google.com/maps?q=" & Uri.EscapeDataString(urls1).ToString()
                    End If

                End If

            End If
            rs_maps_.Close()
            rs_maps_ = Nothing

            ' Coordinates sent with the event replace the client's stored location, but only when
            ' both parts are non-empty. For example, num_tel 19.4 and url -99.1 form the pair
            ' 19.4,-99.1, which goes through borra_space and is then encoded, with the comma
            ' becoming %2C.
            If num_tel <> "" And url <> "" Then
                urls1 = borra_space(num_tel & "," & url)
                url_google1 = "https://www.google.com/maps?q=" & Uri.EscapeDataString(urls1).ToString()
            End If

            Dim url_rev As String = ""
            If (url_cam <> "") Then
                Dim fecha1 As String
                Dim hora1 As String
                Dim ruta_cam As String
                Dim array_url_get(4) As String

                ' fecha_mon and hora_mon are shared module values read with DateTime.Parse. A
                ' value that does not parse throws and jumps to the outer catch, so no notice on
                ' any channel is queued for this event.
                fecha1 = Format(DateTime.Parse(fecha_mon), "yyyy-MM-dd")
                hora1 = Format(DateTime.Parse(hora_mon), "HH-mm-ss")
                ' The file name joins the date and time with no separator between them, so account
                ' 1234 gives a name of the form 1234-yyyy-MM-ddHH-mm-ss.jpg.
                url_rev = cta & "-" & fecha1 & hora1 & ".jpg"
                ' The file is saved under the system drive, but queued rows store only /images/
                ' plus the file name, so both must use the same url_rev.
                ruta_cam = Environ("systemdrive") & "/sitios/tellatra/images/" & url_rev

                array_url_get(0) = ruta_cam
                array_url_get(1) = url_cam
                array_url_get(2) = tipo_zona_cam
                array_url_get(3) = puerto

                ' The snapshot is handled on a background thread kept in the shared
                ' thread_url_cam_m6 field. This method does not wait for that thread, so the rows
                ' below may be queued before the image exists.
                thread_url_cam_m6 = New Threading.Thread(AddressOf grabar_file_url)
                thread_url_cam_m6.IsBackground = True
                thread_url_cam_m6.Start(array_url_get)

            End If

            ' Account e-mail has its own Try, so a failure here is logged and the SMS, messaging
            ' and group steps still run.
            Try
                'CORREOS
                rs_correos = New Recordset
                rs_correos.Open("select * from correos_conf where cuenta = '" & texto_sql_m6(cta) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                ' Each configured address is checked against correos_tipo; a fresh recordset is
                ' opened and closed for every address.
                Do While rs_correos.EOF = False

                    rs_correos_tipo = New Recordset
                    rs_correos_tipo.Open("select * from correos_tipo where cuenta = '" & texto_sql_m6(cta) & "' and id_mail = '" & texto_sql_m6(rs_correos.Fields("id").Value.ToString()) & "' and tipo = '" & texto_sql_m6(tipo) & "'",
                                         dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    ' Any matching row turns the address on for this event tipo; the columns of
                    ' that row are not read.
                    If rs_correos_tipo.EOF = False Then
                        ' One correos row is queued per enabled address, carrying the event
                        ' fields, the map url and the image column. With no camera, the image
                        ' column holds just /images/ because url_rev is empty.
                        dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) " &
                                   "VALUES ('" & texto_sql_m6(cta) & "','" & texto_sql_m6(nom_cta) & "','" & texto_sql_m6(linea) & "','" & texto_sql_m6(tipo) & "','" & texto_sql_m6(prioridad) & "','" &
                                   texto_sql_m6(codigo) & "','" & texto_sql_m6(descripcion) & "','" & texto_sql_m6(num_particion) & "','" & texto_sql_m6(url_google1) & "','" & texto_sql_m6(rs_correos.Fields("mail").Value.ToString()) & "','" &
                                   texto_sql_m6(fecha_mon) & "','" & texto_sql_m6(hora_mon) & "','" & "/images/" & texto_sql_m6(url_rev) & "')")

                    End If
                    rs_correos_tipo.Close()
                    rs_correos.MoveNext()
                Loop
                rs_correos.Close()
                rs_correos = Nothing
            Catch ex As Exception
                ' Err.Clear resets the legacy Err object before logging; the exception is not
                ' rethrown.
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.6 - verifica_group_sms_mail_notify Correo" & cta & " - " & nom_cta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & linea & " descrip: " & descripcion)
                If rs_correos_tipo IsNot Nothing AndAlso rs_correos_tipo.State > 0 Then rs_correos_tipo.Close()
                If rs_correos IsNot Nothing AndAlso rs_correos.State > 0 Then rs_correos.Close()
            End Try


            'MSJ
            ' Account SMS has its own Try, so an error here or inside sms_msj is logged and the
            ' WhatsApp and group steps still run.
            Try
            rs_sms_msj = New Recordset
            rs_sms_msj.Open("select * from sms_msj_conf where cuenta = '" & texto_sql_m6(cta) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While rs_sms_msj.EOF = False

                rs_sms_tipo = New Recordset
                rs_sms_tipo.Open("select * from sms_msj_tipo where cuenta = '" & texto_sql_m6(cta) & "' and id_sms = '" & texto_sql_m6(rs_sms_msj.Fields("id").Value.ToString()) & "' and tipo = '" & texto_sql_m6(tipo) & "'",
                                    dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_sms_tipo.EOF = False Then
                    ' SMS recipients are not queued as rows here. They are passed to sms_msj with
                    ' the recipient number, its port and the map url; the image name is not
                    ' passed.
                    sms_msj(cta, nom_cta, linea, tipo, prioridad, codigo, descripcion, num_particion, rs_sms_msj.Fields("num_sms").Value.ToString(), rs_sms_msj.Fields("puerto").Value.ToString(), url_google1)
                End If
                rs_sms_tipo.Close()
                rs_sms_msj.MoveNext()
            Loop
            rs_sms_msj.Close()
            rs_sms_msj = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.6 - verifica_group_sms_mail_notify SMS" & cta & " - " & nom_cta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & linea & " descrip: " & descripcion)
                If rs_sms_tipo IsNot Nothing AndAlso rs_sms_tipo.State > 0 Then rs_sms_tipo.Close()
                If rs_sms_msj IsNot Nothing AndAlso rs_sms_msj.State > 0 Then rs_sms_msj.Close()
            End Try

            'TELEGRAM - WHATSAPP MSJ
            Try
                rs_whats_msj = New Recordset
                rs_whats_msj.Open("select * from whats_msj_conf where cuenta = '" & texto_sql_m6(cta) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                Do While rs_whats_msj.EOF = False
                    ' The service label starts empty, is set by send_telegram and is then
                    ' overwritten by send_whatsapp. A recipient with both flags set is queued as
                    ' Whatsapp, and one with neither flag gets an empty service.
                    Dim tp_msj As String = ""
                    If IsDBNull(rs_whats_msj.Fields("send_telegram").Value) = False Then
                        If rs_whats_msj.Fields("send_telegram").Value.ToString() <> "" Then
                            ' The flag is compared with the string True, which is what a Boolean
                            ' field value gives through ToString.
                            If rs_whats_msj.Fields("send_telegram").Value.ToString() = "True" Then
                                tp_msj = "Telegram"
                            End If
                        End If
                    End If
                    If IsDBNull(rs_whats_msj.Fields("send_whatsapp").Value) = False Then
                        If rs_whats_msj.Fields("send_whatsapp").Value.ToString() <> "" Then
                            If rs_whats_msj.Fields("send_whatsapp").Value.ToString() = "True" Then
                                tp_msj = "Whatsapp"
                            End If
                        End If
                    End If

                    ' A per-recipient Try keeps one failing recipient from stopping the rest of
                    ' the WhatsApp loop.
                    Try
                        rs_whats_tipo = New Recordset
                        rs_whats_tipo.Open("select * from whats_msj_tipo where cuenta = '" & texto_sql_m6(cta) & "' and id_sms = '" & texto_sql_m6(rs_whats_msj.Fields("id").Value.ToString()) & "' and tipo = '" & texto_sql_m6(tipo) & "'",
                                            dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rs_whats_tipo.EOF = False Then
                            ' The insert has its own Try, so carga_db_app below still runs even
                            ' when the insert fails.
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) " &
                                            "VALUES ('" & texto_sql_m6(cta) & "','" & texto_sql_m6(nom_cta) & "','" & texto_sql_m6(linea) & "','" & texto_sql_m6(tipo) & "','" & texto_sql_m6(prioridad) & "','" & texto_sql_m6(codigo) & "','" &
                                            texto_sql_m6(descripcion) & "','" & texto_sql_m6(num_particion) & "','" & texto_sql_m6(url_google1) & "','" & texto_sql_m6(fecha_mon) & "','" & texto_sql_m6(hora_mon) & "','" &
                                            texto_sql_m6(rs_whats_msj.Fields("num_sms").Value.ToString()) & "','" & texto_sql_m6(tp_msj) & "','" & "/images/" & texto_sql_m6(url_rev) & "')")
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servidor - Module2.6 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cta & " - " & nom_cta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & linea & " descrip: " & descripcion)
                            End Try
                            ' carga_db_app runs once for each matching recipient, so an account
                            ' with three enabled recipients calls it three times for one event.
                            carga_db_app(codigo, descripcion, cta, nom_cta, num_particion, linea, tipo)

                        End If
                        rs_whats_tipo.Close()

                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.6 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cta & " - " & nom_cta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & linea & " descrip: " & descripcion)
                    End Try

                    rs_whats_msj.MoveNext()
                Loop
                rs_whats_msj.Close()

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.6 - verifica_group_sms_mail_notify Whats" & cta & " - " & nom_cta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & linea & " descrip: " & descripcion)
                ' Only this catch also writes to the Windows event log, through eventlog_control.
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " & ex.Message)
            End Try


            'CORREOS GROUP
            rs_group = New Recordset
            ' Groups come from joining grupos with grupos1 on id_grupo, filtered by the account.
            ' Each group's nombre is the key used in all the group configuration tables below.
            rs_group.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & texto_sql_m6(cta) & "' and grupos1.id_grupo =  grupos.id", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            ' Each channel inside a group has its own Try, so a failing channel is logged and the
            ' next channel and the next group still run.
            Do While rs_group.EOF = False

                'correo
                Try
                    rs_correos = New Recordset
                    rs_correos.Open("select * from correos_group_conf where grupo = '" & texto_sql_m6(rs_group.Fields("nombre").Value.ToString()) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                    Do While rs_correos.EOF = False

                        rs_correos_tipo = New Recordset
                        ' The same tipo filter as at account level, but keyed by group name and
                        ' recipient id.
                        rs_correos_tipo.Open("select * from correos_group_tipo where grupo = '" & texto_sql_m6(rs_group.Fields("nombre").Value.ToString()) & "' and id_mail = '" & texto_sql_m6(rs_correos.Fields("id").Value.ToString()) & "' and tipo = '" & texto_sql_m6(tipo) & "'",
                                             dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rs_correos_tipo.EOF = False Then

                            ' Group e-mail rows have the same shape as account rows, so an address
                            ' listed for both the account and a group gets two rows.
                            dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) " &
                                        "VALUES ('" & texto_sql_m6(cta) & "','" & texto_sql_m6(nom_cta) & "','" & texto_sql_m6(linea) & "','" & texto_sql_m6(tipo) & "','" & texto_sql_m6(prioridad) & "','" &
                                        texto_sql_m6(codigo) & "','" & texto_sql_m6(descripcion) & "','" & texto_sql_m6(num_particion) & "','" & texto_sql_m6(url_google1) & "','" & texto_sql_m6(rs_correos.Fields("mail").Value.ToString()) & "','" &
                                        texto_sql_m6(fecha_mon) & "','" & texto_sql_m6(hora_mon) & "','" & "/images/" & texto_sql_m6(url_rev) & "')")

                        End If
                        rs_correos_tipo.Close()
                        rs_correos.MoveNext()
                    Loop
                    rs_correos.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - verifica_group_sms_mail_notify - grupo correo" & cta & " - " & nom_cta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & linea & " descrip: " & descripcion)
                    If rs_correos_tipo IsNot Nothing AndAlso rs_correos_tipo.State > 0 Then rs_correos_tipo.Close()
                    If rs_correos IsNot Nothing AndAlso rs_correos.State > 0 Then rs_correos.Close()
                End Try


                'MSJ
                Try
                    rs_sms_msj = New Recordset
                    rs_sms_msj.Open("select * from sms_msj_group_conf where grupo = '" & texto_sql_m6(rs_group.Fields("nombre").Value.ToString()) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Do While rs_sms_msj.EOF = False

                        rs_sms_tipo = New Recordset
                        rs_sms_tipo.Open("select * from sms_msj_group_tipo where grupo = '" & texto_sql_m6(rs_group.Fields("nombre").Value.ToString()) & "' and id_sms = '" & texto_sql_m6(rs_sms_msj.Fields("id").Value.ToString()) & "' and tipo = '" & texto_sql_m6(tipo) & "'",
                                            dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rs_sms_tipo.EOF = False Then
                            ' Group SMS also goes through sms_msj, with the same arguments as
                            ' account SMS.
                            sms_msj(cta, nom_cta, linea, tipo, prioridad, codigo, descripcion, num_particion, rs_sms_msj.Fields("num_sms").Value.ToString(), rs_sms_msj.Fields("puerto").Value.ToString(), url_google1)
                        End If
                        rs_sms_tipo.Close()
                        rs_sms_msj.MoveNext()
                    Loop
                    rs_sms_msj.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - verifica_group_sms_mail_notify - grupo sms" & cta & " - " & nom_cta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & linea & " descrip: " & descripcion)
                    If rs_sms_tipo IsNot Nothing AndAlso rs_sms_tipo.State > 0 Then rs_sms_tipo.Close()
                    If rs_sms_msj IsNot Nothing AndAlso rs_sms_msj.State > 0 Then rs_sms_msj.Close()
                End Try

                'whats
                Try
                    ' Group messaging rows go to the same whats_msj table as account rows, with
                    ' num_sms stored as num_sms1.
                    rs_whats_msj = New Recordset
                    rs_whats_msj.Open("select * from whats_msj_group_conf where grupo = '" & texto_sql_m6(rs_group.Fields("nombre").Value.ToString()) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Do While rs_whats_msj.EOF = False
                        ' The same service label rule as the account loop: Whatsapp wins over
                        ' Telegram.
                        Dim tp_msj As String = ""
                        If IsDBNull(rs_whats_msj.Fields("send_telegram").Value) = False Then
                            If rs_whats_msj.Fields("send_telegram").Value.ToString() <> "" Then
                                If rs_whats_msj.Fields("send_telegram").Value.ToString() = "True" Then
                                    tp_msj = "Telegram"
                                End If
                            End If
                        End If
                        If IsDBNull(rs_whats_msj.Fields("send_whatsapp").Value) = False Then
                            If rs_whats_msj.Fields("send_whatsapp").Value.ToString() <> "" Then
                                If rs_whats_msj.Fields("send_whatsapp").Value.ToString() = "True" Then
                                    tp_msj = "Whatsapp"
                                End If
                            End If
                        End If

                        rs_whats_tipo = New Recordset
                        rs_whats_tipo.Open("select * from whats_msj_group_tipo where grupo = '" & texto_sql_m6(rs_group.Fields("nombre").Value.ToString()) & "' and id_sms = '" & texto_sql_m6(rs_whats_msj.Fields("id").Value.ToString()) & "' and tipo = '" & texto_sql_m6(tipo) & "'",
                                            dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        ' As in the account loop, this insert has its own Try. A failed insert is
                        ' logged, and carga_db_app and the group's remaining messaging recipients
                        ' still run.
                        If rs_whats_tipo.EOF = False Then
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) " &
                                            "VALUES ('" & texto_sql_m6(cta) & "','" & texto_sql_m6(nom_cta) & "','" & texto_sql_m6(linea) & "','" & texto_sql_m6(tipo) & "','" & texto_sql_m6(prioridad) & "','" & texto_sql_m6(codigo) & "','" &
                                            texto_sql_m6(descripcion) & "','" & texto_sql_m6(num_particion) & "','" & texto_sql_m6(url_google1) & "','" & texto_sql_m6(fecha_mon) & "','" & texto_sql_m6(hora_mon) & "','" &
                                            texto_sql_m6(rs_whats_msj.Fields("num_sms").Value.ToString()) & "','" & texto_sql_m6(tp_msj) & "','" & "/images/" & texto_sql_m6(url_rev) & "')")
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cta & " - " & nom_cta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & linea & " descrip: " & descripcion)
                            End Try

                            carga_db_app(codigo, descripcion, cta, nom_cta, num_particion, linea, tipo)

                        End If
                        rs_whats_tipo.Close()
                        rs_whats_msj.MoveNext()
                    Loop
                    rs_whats_msj.Close()
                    rs_whats_msj = Nothing

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - verifica_group_sms_mail_notify - grupo whats" & cta & " - " & nom_cta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & linea & " descrip: " & descripcion)
                    If rs_whats_tipo IsNot Nothing AndAlso rs_whats_tipo.State > 0 Then rs_whats_tipo.Close()
                    If rs_whats_msj IsNot Nothing AndAlso rs_whats_msj.State > 0 Then rs_whats_msj.Close()
                End Try
                ' The group cursor moves forward outside the channel Try blocks, so every group is
                ' visited even after a channel error.
                rs_group.MoveNext()
            Loop
            rs_group.Close()
            rs_group = Nothing

        Catch ex As Exception
            ' Catch-all for the map, camera and group steps. The message includes the
            ' account, partition, code and description to identify the event.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - verifica_group_sms_mail_notify" & cta & " - " & nom_cta & " num_part: " & num_particion & " codigo: " & codigo & " particion:" & linea & " descrip: " & descripcion)
        End Try

    End Sub

End Module
