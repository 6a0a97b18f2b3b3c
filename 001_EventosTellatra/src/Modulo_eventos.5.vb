' Takes one alarm event and fans it out to the notification channels set up for its account and
' for every group the account belongs to. It works out a map link, and when a camera URL is
' present it starts a background thread to save a snapshot. It then walks the account's email, SMS
' and WhatsApp/Telegram settings, followed by the same three settings for each linked group.
' Matching email and chat settings become rows in the correos and whats_msj tables, while SMS goes
' through sms_msj. Every query runs through comando_sql on the shared connection dbs, and each
' channel has its own Try, so a failure is logged and the next channel still runs.
Imports ADODB
Imports System.ServiceProcess
Imports System.Management
Imports System.Web
Imports System.Net.Mime.MediaTypeNames

Imports System.Drawing.Imaging

Partial Public Class modulo_eventos

    ''' <summary>
    ''' The array must hold at least 14 elements (indexes 0 to 13), because they are read here,
    ''' outside the Try, and a shorter array throws straight to the caller. Index 3 (tipo) is the
    ''' event type that every *_tipo lookup filters on. Indexes 9 and 10 are read as a coordinate
    ''' pair. Index 11 is the main camera URL, and 12 and 13 are extra image URLs.
    ''' </summary>
    Private Sub verifica_group_sms_mail_notify(ByVal array_sms_msj_whats_mail() As Object)

        Dim cta_padre As Object = array_sms_msj_whats_mail(0)
        Dim proces As Object = array_sms_msj_whats_mail(1)
        Dim particion As Object = array_sms_msj_whats_mail(2)
        Dim tipo As Object = array_sms_msj_whats_mail(3)
        Dim prioridad As Object = array_sms_msj_whats_mail(4)
        Dim mens_codigo As Object = array_sms_msj_whats_mail(5)
        Dim zona As Object = array_sms_msj_whats_mail(6)
        Dim zona_nombre As Object = array_sms_msj_whats_mail(7)

        Dim nivel As Object = array_sms_msj_whats_mail(8)

        Dim num_part As Object = array_sms_msj_whats_mail(9)

        Dim direct As Object = array_sms_msj_whats_mail(10)
        Dim dispo As Object = array_sms_msj_whats_mail(11)
        Dim url_imag1 As Object = array_sms_msj_whats_mail(12)
        Dim url_imag2 As Object = array_sms_msj_whats_mail(13)

        ' dispo (index 11) is the value that decides whether a snapshot is saved. It becomes
        ' element 1 of the thread argument.
        Dim url_imag22 As Object = dispo
        Dim rs_grupo As ADODB.Recordset

        Try


            '----Validado 
            Dim coordenadas As String = ""
            ' This stays empty when neither the client row nor the event carries coordinates, and
            ' then every queued message gets an empty url.
            Dim url_global_mensa As String = ""
            Dim rs As ADODB.Recordset
            rs = New ADODB.Recordset
            ' The cuenta value is bound as a parameter by comando_sql.
            rs.Open(comando_sql("Select cuenta,nombre,maps_google from cliente where cuenta = ?", cta_padre), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' Only the first client row with this cuenta is read. Its maps_google value is passed
            ' through borra_space and URI-escaped before it goes into the maps query string.
            If Not rs.EOF Then
                If Not IsDBNull(rs.Fields("maps_google").Value) Then
                    If rs.Fields("maps_google").Value.ToString <> "" Then
                        coordenadas = borra_space(rs.Fields("maps_google").Value.ToString)
                        url_global_mensa = "https://www.google.com/maps?q=" &
                        System.Uri.EscapeDataString(coordenadas).ToString()
                    End If
                End If
            End If
            ' The lookup recordset is closed before the channel recordsets below are opened.
            rs.Close()
            rs = Nothing
            'verifica si tiene conf de google
            If num_part <> "" And direct <> "" Then
                coordenadas = borra_space(num_part & "," & direct) 'coordenada para meter google map
                url_global_mensa = "https://www.google.com/maps?q=" &
                    System.Uri.EscapeDataString(coordenadas).ToString()

            End If

            'URL CAM PRINCIPAL--------------------------------
            Dim url_images As String = ""
            ' When there is no camera URL, url_images stays "" and the url_cam column of every
            ' queued row receives just "/images/".
            If url_imag22 <> "" Then
                ' fecha_mon and hora_mon are class-level values that must be set before this call.
                ' If Date.Parse throws here, the outer Catch ends the method and no channel below
                ' is notified.
                Dim fecha_name As String = Format(Date.Parse(fecha_mon), "yyyy-MM-dd")
                Dim hora_name As String = Format(Date.Parse(hora_mon), "HH-mm-ss")

                ' The file name has the form <cuenta>-yyyy-MM-ddHH-mm-ss.jpg, with no separator
                ' between the date and the time parts. This same name is stored in url_cam.
                url_images = cta_padre & "-" & fecha_name & hora_name & ".jpg" 'nombre del JPG

                ' If systemdrive is "C:", this gives "C:/sitios/tellatra/images/<name>". The
                ' "/images/" value stored in url_cam below refers to this folder.
                Dim sourceFile As String = Environ("systemdrive") & "/sitios/tellatra/images/" & url_images ' nombre con ubicacion donde se salvara el JPG
                ' A bound of 4 gives five slots. Slots 0 to 3 carry the save path followed by the
                ' three image URLs, in the order the thread method receives them.
                Dim array_url_foto2(4) As String
                array_url_foto2(0) = sourceFile
                array_url_foto2(1) = url_imag22
                array_url_foto2(2) = url_imag1
                array_url_foto2(3) = url_imag2

                'Grabar un thread foto
                thread_url_cam_m2 = New System.Threading.Thread(AddressOf grabar_file_url)
                ' The thread runs in the background and is not joined. Rows below that name the
                ' image can therefore be written before the file exists.
                thread_url_cam_m2.IsBackground = True
                thread_url_cam_m2.Start(array_url_foto2)

            End If


            'SOLO CORREO-----------------------------
            Dim rs_correos_conf As ADODB.Recordset
            ' Both recordsets are declared outside the Try so that the Catch can test and close
            ' whichever one is still open.
            Dim rs_correos_tipo As ADODB.Recordset = Nothing
            Try
                rs_correos_conf = New ADODB.Recordset
                rs_correos_conf.Open(comando_sql("select * from correos_conf where cuenta = ?", cta_padre), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' Each email setting row is checked against correos_tipo by its id and the event
                ' type. Only a match queues one correos row for that address.
                While rs_correos_conf.EOF = False
                    'Verificacamos TIPO de envio-----------------------------
                    rs_correos_tipo = New ADODB.Recordset
                    rs_correos_tipo.Open(comando_sql("select * from correos_tipo where cuenta = ? and id_mail = ? and tipo = ?", cta_padre, rs_correos_conf.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_correos_tipo.EOF = False Then
                        '----Insertando en DB
                        comando_sql("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)", cta_padre, proces, particion, tipo, prioridad, mens_codigo, zona, zona_nombre, url_global_mensa, rs_correos_conf.Fields("mail").Value.ToString, fecha_mon, hora_mon, "/images/" & url_images).Execute()
                    End If
                    ' Each per-row recordset is closed before the next iteration replaces it with
                    ' a new one.
                    rs_correos_tipo.Close()
                    rs_correos_conf.MoveNext()
                End While
                If Not rs_correos_conf Is Nothing Then
                    If rs_correos_conf.State > 0 Then rs_correos_conf.Close()
                End If
            Catch ex As Exception
                ' An error on any email row stops the remaining email rows for the account. The
                ' SMS section still runs afterwards.
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.2 - verifica_group_sms_mail_notify Correo" & cta_padre & " - " & proces & " num_part: " & zona_nombre & " codigo: " & mens_codigo & " particion:" & particion & " descrip: " & zona)
                If Not rs_correos_tipo Is Nothing Then
                    If rs_correos_tipo.State > 0 Then rs_correos_tipo.Close()
                End If
                If Not rs_correos_conf Is Nothing Then
                    If rs_correos_conf.State > 0 Then rs_correos_conf.Close()
                End If
            Finally
                rs_correos_conf = Nothing
            End Try


            'SOLO SMS-----------------------------
            Dim rs_sms_msj_conf As ADODB.Recordset
            ' This is declared outside the Try so the Catch can close it if a failure occurs
            ' mid-loop.
            Dim rs_sms_msj_tipo As ADODB.Recordset = Nothing
            Try
                rs_sms_msj_conf = New ADODB.Recordset
                rs_sms_msj_conf.Open(comando_sql("select * from sms_msj_conf where cuenta = ?", cta_padre), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' SMS is not queued in a table here. sms_msj is called directly with the row's
                ' num_sms and puerto for every setting whose type matches.
                While rs_sms_msj_conf.EOF = False
                    'Verificacamos TIPO de envio-----------------------------
                    rs_sms_msj_tipo = New ADODB.Recordset
                    rs_sms_msj_tipo.Open(comando_sql("select * from sms_msj_tipo where cuenta = ? and id_sms = ? and tipo = ?", cta_padre, rs_sms_msj_conf.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_sms_msj_tipo.EOF = False Then
                        sms_msj(cta_padre, proces, particion, tipo, prioridad, mens_codigo, zona, zona_nombre, rs_sms_msj_conf.Fields("num_sms").Value.ToString, rs_sms_msj_conf.Fields("puerto").Value.ToString, url_global_mensa)
                    End If
                    rs_sms_msj_tipo.Close()
                    rs_sms_msj_conf.MoveNext()
                End While
                If Not rs_sms_msj_conf Is Nothing Then
                    If rs_sms_msj_conf.State > 0 Then rs_sms_msj_conf.Close()
                End If

            Catch ex As Exception
                ' A failure here skips the remaining SMS rows, but the WhatsApp/Telegram section
                ' still runs.
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.2 - verifica_group_sms_mail_notify SMS" & cta_padre & " - " & proces & " num_part: " & zona_nombre & " codigo: " & mens_codigo & " particion:" & particion & " descrip: " & zona)
                If Not rs_sms_msj_tipo Is Nothing Then
                    If rs_sms_msj_tipo.State > 0 Then rs_sms_msj_tipo.Close()
                End If
                If Not rs_sms_msj_conf Is Nothing Then
                    If rs_sms_msj_conf.State > 0 Then rs_sms_msj_conf.Close()
                End If
            Finally
                rs_sms_msj_conf = Nothing
            End Try


            'WHATSAPP
            '--WHATS_MSJ-------------------------------------------------
            Dim rs_whats_msj_conf As ADODB.Recordset
            Try
                rs_whats_msj_conf = New ADODB.Recordset
                rs_whats_msj_conf.Open(comando_sql("select * from whats_msj_conf where cuenta = ?", cta_padre), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' Each chat setting row selects the service name written into the service column
                ' of whats_msj.
                While rs_whats_msj_conf.EOF = False
                    'Verificacamos cual tipo de servicio utiliza  para enviar el mensaje
                    Dim tipo_envio As String = "" 'Telegram/Whats
                    ' The flags are compared as the text "True", so any other stored text, or
                    ' DBNull, leaves the service unset.
                    If Not IsDBNull(rs_whats_msj_conf.Fields("send_telegram").Value) Then
                        If rs_whats_msj_conf.Fields("send_telegram").Value.ToString <> "" Then
                            If rs_whats_msj_conf.Fields("send_telegram").Value.ToString = "True" Then 'Verifica que utilice telegram
                                tipo_envio = "Telegram"
                            End If
                        End If
                    End If
                    ' WhatsApp is checked after Telegram, so a row with both flags "True" gets
                    ' "Whatsapp". A row with neither flag gets "" in the service column.
                    If Not IsDBNull(rs_whats_msj_conf.Fields("send_whatsapp").Value) Then
                        If rs_whats_msj_conf.Fields("send_whatsapp").Value.ToString <> "" Then
                            If rs_whats_msj_conf.Fields("send_whatsapp").Value.ToString = "True" Then 'Verifica que utilice whatsapp
                                tipo_envio = "Whatsapp"
                            End If
                        End If
                    End If

                    'Verificacamos TIPO de envio de WHATS ---------------------------
                    Try
                        ' This inner Try covers a single setting row, so a failing type lookup is
                        ' logged and the loop moves on to the next row.
                        Dim rs_whats_msj_tipo As New ADODB.Recordset
                        rs_whats_msj_tipo.Open(comando_sql("select * from whats_msj_tipo where cuenta = ? and id_sms = ? and tipo = ?", cta_padre, rs_whats_msj_conf.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_whats_msj_tipo.EOF = False Then

                            'Inserta el mensaje a enviar
                            Try
                                ' The insert has its own Try, so carga_db_app on the next line
                                ' runs even when the insert fails.
                                comando_sql("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?)", cta_padre, proces, particion, tipo, prioridad, mens_codigo, zona, zona_nombre, url_global_mensa, fecha_mon, hora_mon, rs_whats_msj_conf.Fields("num_sms").Value.ToString, tipo_envio, "/images/" & url_images).Execute()
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servidor - Module2.2 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cta_padre & " - " & proces & " num_part: " & zona_nombre & " codigo: " & mens_codigo & " particion:" & particion & " descrip: " & zona)
                            End Try
                            ' carga_db_app runs once for every matching chat setting row, not once
                            ' per event.
                            carga_db_app(mens_codigo, zona, cta_padre, proces, zona_nombre, particion, tipo)

                        End If
                        rs_whats_msj_tipo.Close()
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.2 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cta_padre & " - " & proces & " num_part: " & zona_nombre & " codigo: " & mens_codigo & " particion:" & particion & " descrip: " & zona)
                    End Try

                    ' MoveNext sits outside the inner Try, so the loop always advances even after
                    ' an inner error.
                    rs_whats_msj_conf.MoveNext()
                End While

                If Not rs_whats_msj_conf Is Nothing Then
                    If rs_whats_msj_conf.State > 0 Then rs_whats_msj_conf.Close()
                End If

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.2 - verifica_group_sms_mail_notify Whats" & cta_padre & " - " & proces & " num_part: " & zona_nombre & " codigo: " & mens_codigo & " particion:" & particion & " descrip: " & zona)
                ' Failures of the whole chat section are also written to the service event log, in
                ' addition to errors_log.
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " & ex.Message)
                If Not rs_whats_msj_conf Is Nothing Then
                    If rs_whats_msj_conf.State > 0 Then rs_whats_msj_conf.Close()
                End If
            Finally
                rs_whats_msj_conf = Nothing
            End Try


            'SMS Grupo
            rs_grupo = New ADODB.Recordset
            ' The join yields each group whose grupos1 entry names this account as cuenta_mst. The
            ' group's nombre is the key for every group setting table below.
            rs_grupo.Open(comando_sql("select * from grupos, grupos1 where grupos1.cuenta_mst = ? and grupos1.id_grupo =  grupos.id", cta_padre), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While rs_grupo.EOF = False

                'CORRE- GROUP
                Dim rs_correos_conf2 As ADODB.Recordset
                Try
                    rs_correos_conf2 = New ADODB.Recordset
                    ' Group settings are keyed by group name, but the queued rows still carry the
                    ' account's own values. An address configured both on the account and on a
                    ' group, or on two groups, is queued once for each.
                    rs_correos_conf2.Open(comando_sql("select * from correos_group_conf where grupo = ?", rs_grupo.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While rs_correos_conf2.EOF = False
                        'Verificacamos TIPO de envio-----------------------------
                        Dim rs_correos_tipo2 As New ADODB.Recordset
                        ' The same id-and-type check as the account path is applied, here scoped
                        ' to the group name.
                        rs_correos_tipo2.Open(comando_sql("select * from correos_group_tipo where grupo = ? and id_mail = ? and tipo = ?", rs_grupo.Fields("nombre").Value.ToString, rs_correos_conf2.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_correos_tipo2.EOF = False Then
                            '----Insertando en DB
                            comando_sql("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)", cta_padre, proces, particion, tipo, prioridad, mens_codigo, zona, zona_nombre, url_global_mensa, rs_correos_conf2.Fields("mail").Value.ToString, fecha_mon, hora_mon, "/images/" & url_images).Execute()
                        End If
                        rs_correos_tipo2.Close()
                        rs_correos_conf2.MoveNext()
                    End While
                    If Not rs_correos_conf2 Is Nothing Then
                        If rs_correos_conf2.State > 0 Then rs_correos_conf2.Close()
                    End If
                Catch ex As Exception
                    ' An email failure for one group is logged, and that group's SMS and chat
                    ' sections still run.
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - verifica_group_sms_mail_notify - grupo correo" & cta_padre & " - " & proces & " num_part: " & zona_nombre & " codigo: " & mens_codigo & " particion:" & particion & " descrip: " & zona)
                    If Not rs_correos_conf2 Is Nothing Then
                        If rs_correos_conf2.State > 0 Then rs_correos_conf2.Close()
                    End If
                Finally
                    rs_correos_conf2 = Nothing
                End Try

                'SMS-MSJ GROUP
                Dim rs_sms_msj_conf2 As ADODB.Recordset
                Try
                    rs_sms_msj_conf2 = New ADODB.Recordset
                    rs_sms_msj_conf2.Open(comando_sql("select * from sms_msj_group_conf where grupo = ?", rs_grupo.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While rs_sms_msj_conf2.EOF = False

                        'Verificacamos TIPO de envio-----------------------------
                        Dim rs_sms_msj_tipo2 As New ADODB.Recordset
                        ' Group SMS settings are checked the same way, and a match calls sms_msj
                        ' with the group row's number and port.
                        rs_sms_msj_tipo2.Open(comando_sql("select * from sms_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", rs_grupo.Fields("nombre").Value.ToString, rs_sms_msj_conf2.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_sms_msj_tipo2.EOF = False Then
                            sms_msj(cta_padre, proces, particion, tipo, prioridad, mens_codigo, zona, zona_nombre, rs_sms_msj_conf2.Fields("num_sms").Value.ToString, rs_sms_msj_conf2.Fields("puerto").Value.ToString, url_global_mensa)
                        End If
                        rs_sms_msj_tipo2.Close()

                        rs_sms_msj_conf2.MoveNext()
                    End While

                    If Not rs_sms_msj_conf2 Is Nothing Then
                        If rs_sms_msj_conf2.State > 0 Then rs_sms_msj_conf2.Close()
                    End If

                Catch ex As Exception
                    ' A failure here skips the rest of this group's SMS rows only.
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - verifica_group_sms_mail_notify - grupo sms" & cta_padre & " - " & proces & " num_part: " & zona_nombre & " codigo: " & mens_codigo & " particion:" & particion & " descrip: " & zona)
                    If Not rs_sms_msj_conf2 Is Nothing Then
                        If rs_sms_msj_conf2.State > 0 Then rs_sms_msj_conf2.Close()
                    End If
                Finally
                    rs_sms_msj_conf2 = Nothing
                End Try

                'WHATS MSJ
                Dim rs_whats_msj_conf2 As ADODB.Recordset
                Try
                    rs_whats_msj_conf2 = New ADODB.Recordset
                    rs_whats_msj_conf2.Open(comando_sql("select * from whats_msj_group_conf where grupo = ?", rs_grupo.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While rs_whats_msj_conf2.EOF = False
                        'Verificacamos cual tipo de servicio utiliza  para enviar el mensaje
                        Dim tipo_envio2 As String = "" 'Telegram/Whats
                        ' The same precedence applies as for the account: Whatsapp overrides
                        ' Telegram, and neither flag leaves "".
                        If Not IsDBNull(rs_whats_msj_conf2.Fields("send_telegram").Value) Then
                            If rs_whats_msj_conf2.Fields("send_telegram").Value.ToString <> "" Then
                                If rs_whats_msj_conf2.Fields("send_telegram").Value.ToString = "True" Then 'Verifica que utilice telegram
                                    tipo_envio2 = "Telegram"
                                End If
                            End If
                        End If
                        If Not IsDBNull(rs_whats_msj_conf2.Fields("send_whatsapp").Value) Then
                            If rs_whats_msj_conf2.Fields("send_whatsapp").Value.ToString <> "" Then
                                If rs_whats_msj_conf2.Fields("send_whatsapp").Value.ToString = "True" Then 'Verifica que utilice whatsapp
                                    tipo_envio2 = "Whatsapp"
                                End If
                            End If
                        End If

                        'Verificacamos TIPO de envio de WHATS ---------------------------
                        Dim rs_whats_msj_tipo2 As ADODB.Recordset
                        ' The insert has its own Try, as in the account path: if the insert fails,
                        ' it is logged and carga_db_app still runs.
                        Try
                            ' The recordset is created inside the Try, so the Catch and Finally
                            ' below can close and release it.
                            rs_whats_msj_tipo2 = New ADODB.Recordset
                            rs_whats_msj_tipo2.Open(comando_sql("select * from whats_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", rs_grupo.Fields("nombre").Value.ToString, rs_whats_msj_conf2.Fields("id").Value.ToString, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If rs_whats_msj_tipo2.EOF = False Then

                                'Inserta el mensaje a enviar
                                Try
                                    comando_sql("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?)", cta_padre, proces, particion, tipo, prioridad, mens_codigo, zona, zona_nombre, url_global_mensa, fecha_mon, hora_mon, rs_whats_msj_conf2.Fields("num_sms").Value.ToString, tipo_envio2, "/images/" & url_images).Execute()
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cta_padre & " - " & proces & " num_part: " & zona_nombre & " codigo: " & mens_codigo & " particion:" & particion & " descrip: " & zona)
                                End Try
                                ' carga_db_app is called once for each matching group chat row,
                                ' regardless of whether the insert succeeded.
                                carga_db_app(mens_codigo, zona, cta_padre, proces, zona_nombre, particion, tipo)
                            End If
                            If Not rs_whats_msj_tipo2 Is Nothing Then
                                If rs_whats_msj_tipo2.State > 0 Then rs_whats_msj_tipo2.Close()
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - verifica_group_sms_mail_notify - grupo whats - Consulta Tipo" & cta_padre & " - " & proces & " num_part: " & zona_nombre & " codigo: " & mens_codigo & " particion:" & particion & " descrip: " & zona)
                            If Not rs_whats_msj_tipo2 Is Nothing Then
                                If rs_whats_msj_tipo2.State > 0 Then rs_whats_msj_tipo2.Close()
                            End If
                        Finally
                            rs_whats_msj_tipo2 = Nothing
                        End Try

                        ' MoveNext is outside the per-row Try, so one bad row does not stall the
                        ' loop.
                        rs_whats_msj_conf2.MoveNext()
                    End While

                    If Not rs_whats_msj_conf2 Is Nothing Then
                        If rs_whats_msj_conf2.State > 0 Then rs_whats_msj_conf2.Close()
                    End If

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - verifica_group_sms_mail_notify - grupo whats" & cta_padre & " - " & proces & " num_part: " & zona_nombre & " codigo: " & mens_codigo & " particion:" & particion & " descrip: " & zona)
                    If Not rs_whats_msj_conf2 Is Nothing Then
                        If rs_whats_msj_conf2.State > 0 Then rs_whats_msj_conf2.Close()
                    End If
                Finally
                    rs_whats_msj_conf2 = Nothing
                End Try

                ' Each group's three sections run in full before the next group is read.
                rs_grupo.MoveNext()

            End While
            If Not rs_grupo Is Nothing Then
                If rs_grupo.State > 0 Then rs_grupo.Close()
            End If

        Catch ex As Exception
            ' This catches failures outside the inner Try blocks, such as the client lookup, the
            ' date parsing, the thread start or the group query. Any channel not yet reached is
            ' skipped.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - verifica_group_sms_mail_notify" & cta_padre & " - " & proces & " num_part: " & zona_nombre & " codigo: " & mens_codigo & " particion:" & particion & " descrip: " & zona)
            If Not rs_grupo Is Nothing Then
                If rs_grupo.State > 0 Then rs_grupo.Close()
            End If
            ' Exit Sub inside the Catch still runs the Finally, which releases rs_grupo.
            Exit Sub
        Finally
            rs_grupo = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Builds a parameterized text command on the shared connection dbs. Callers either pass it as
    ''' the source to Recordset.Open or call Execute on it.
    ''' </summary>
    Private Function comando_sql(ByVal sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        cmd.CommandType = CommandTypeEnum.adCmdText
        ' Values are appended in argument order, so their count and order must match the ?
        ' placeholders in the SQL.
        For Each v As Object In valores
            ' Nothing and DBNull both become "", and every value, numbers and dates included, is
            ' sent as text.
            Dim texto As String = If(v Is Nothing OrElse IsDBNull(v), "", v.ToString())
            ' The size is the text length with a floor of 1. For example, "1234" gives size 4, and
            ' an empty value still gets size 1.
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), texto))
        Next
        Return cmd
    End Function

End Class
