Imports System.Threading
Imports ADODB

Partial Module Module2_4

    ''' <summary>
    ''' Takes one packed argument so it can be handed around as a single object, and the indexes are
    ''' fixed: 0 cuenta, 1 nom_cuenta, 2 particion, 3 tipo, 4 prioridad, 5 codigo, 6 descripcion, 7
    ''' num_part, 8 url, 9 longitud, 10 latitud, 11 snapshot data, 12 id_mensaje, 13 zona. Callers
    ''' must fill all 14 slots in this order, or the read of slot 13 throws before the Try below is
    ''' reached.
    ''' </summary>
    Private Sub verifica_group_sms_mail_notify(array_sms_msj_whats_mail As Object())
        Dim cuenta As Object = array_sms_msj_whats_mail(0)
        Dim nom_cuenta As Object = array_sms_msj_whats_mail(1)
        Dim particion As Object = array_sms_msj_whats_mail(2)
        Dim tipo As Object = array_sms_msj_whats_mail(3)
        Dim prioridad As Object = array_sms_msj_whats_mail(4)
        Dim codigo As Object = array_sms_msj_whats_mail(5)
        Dim descripcion As Object = array_sms_msj_whats_mail(6)
        Dim num_part As Object = array_sms_msj_whats_mail(7)
        Dim url As Object = array_sms_msj_whats_mail(8)
        Dim longitud As Object = array_sms_msj_whats_mail(9)
        Dim latitud As Object = array_sms_msj_whats_mail(10)
        Dim base64 As Object = array_sms_msj_whats_mail(11)
        Dim id_mensaje As Object = array_sms_msj_whats_mail(12)
        Dim zona As Object = array_sms_msj_whats_mail(13)
        ' Each of these recordset variables is used first for the account's own contacts and then
        ' reused for every group of the account, so each one is closed at the end of its loop
        ' before it is opened again.
        Dim rs_mail_conf As Recordset
        Dim rs_mail_tipo As Recordset
        Dim rs_sms_conf As Recordset
        Dim rs_sms_tipo As Recordset
        Dim rs_whats_conf As Recordset
        Dim rs_whats_tipo As Recordset
        Dim rs_cuenta_grupos As Recordset

        Dim id_base64 = base64

        Try
            ' Both map strings start empty, so an account with no stored map address and no event
            ' coordinates queues its notices with an empty url column.
            Dim url_mapa As String = ""
            Dim url_mapa_prin As String = ""
            Dim rs_cliente As New Recordset
            ' The customer row is read only for its maps_google column, which gives the default
            ' map link when the event carries no coordinates.
            rs_cliente.Open(comando_sql_m24("Select cuenta,nombre,maps_google from cliente where cuenta = ?", New Object() {cuenta}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If rs_cliente.EOF = False Then
                If Not IsDBNull(rs_cliente.Fields("maps_google").Value) AndAlso rs_cliente.Fields("maps_google").Value.ToString <> "" Then
                    url_mapa = borra_space(rs_cliente.Fields("maps_google").Value.ToString())
                    ' The address is passed through borra_space and then Uri.EscapeDataString, so
                    ' commas, spaces and accents are percent-encoded inside the q parameter. For
                    ' example, a value of 19.4,-99.1 becomes q=19.4%2C-99.1.
                    url_mapa_prin = "https://www.google.com/maps?q=" & Uri.EscapeDataString(url_mapa).ToString()
                End If
            End If
            rs_cliente.Close()
            rs_cliente = Nothing

            ' When the event carries coordinates, they replace the stored address, joined as
            ' longitud then latitud. For example, longitud -99.1 and latitud 19.4 give
            ' q=-99.1%2C19.4. With Option Strict off, these Object values are compared to "" at
            ' run time.
            If longitud <> "" And latitud <> "" Then
                url_mapa = borra_space(longitud & "," & latitud)
                url_mapa_prin = "https://www.google.com/maps?q=" & Uri.EscapeDataString(url_mapa).ToString()
            End If

            Dim nombre_cam = ""
            ' A snapshot is handled only when slot 11 is not empty. In that case the file name is
            ' cuenta-yyyy-MM-ddHH-mm-ss.jpg, built from fecha_mon and hora_mon with no separator
            ' between the date and the time.
            If id_base64 <> "" Then
                Dim fecha_csv As String = Format(Date.Parse(fecha_mon), "yyyy-MM-dd")
                Dim hora_csv As String = Format(Date.Parse(hora_mon), "HH-mm-ss")

                nombre_cam = cuenta & "-" & fecha_csv & hora_csv & ".jpg"
                ' The file goes under the system drive's sitios/tellatra/images folder. The queued
                ' rows below refer to it as "/images/" plus nombre_cam, so the name built here and
                ' the one stored must stay the same.
                Dim ruta_archivo As String = Environ("systemdrive") & "/sitios/tellatra/images/" & nombre_cam
                Dim array_param(4) As String
                array_param(0) = ruta_archivo
                array_param(1) = id_base64
                array_param(2) = id_mensaje
                array_param(3) = zona
                ' Saving runs on a background thread, so the notices are queued without waiting
                ' for the write, and the thread does not keep the process alive at shutdown.
                ' grabar_file_url receives the string array as its Object state.
                thread_url_cam_m4 = New Thread(AddressOf grabar_file_url)
                thread_url_cam_m4.IsBackground = True
                thread_url_cam_m4.Start(array_param)
            End If

            ' Mail for the account's own contacts. Each correos_conf row is a contact, and it gets
            ' a row in the correos table only when a correos_tipo row links its id to this event's
            ' tipo. The row is queued for later sending rather than sent here.
            Try
                rs_mail_conf = New Recordset
                rs_mail_conf.Open(comando_sql_m24("select * from correos_conf where cuenta = ?", New Object() {cuenta}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                Do While Not rs_mail_conf.EOF
                    rs_mail_tipo = New Recordset
                    rs_mail_tipo.Open(comando_sql_m24("select * from correos_tipo where cuenta = ? and id_mail = ? and tipo = ?", New Object() {cuenta, rs_mail_conf.Fields("id").Value.ToString(), tipo}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If rs_mail_tipo.EOF = False Then
                        comando_sql_m24("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) " & _
                       "VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)", New Object() {cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, _
                       url_mapa_prin, rs_mail_conf.Fields("mail").Value.ToString(), fecha_mon, hora_mon, "/images/" & nombre_cam}).Execute()
                    End If
                    rs_mail_tipo.Close()
                    rs_mail_conf.MoveNext()
                Loop
                rs_mail_conf.Close()
                rs_mail_conf = Nothing
            Catch ex As Exception
                ' Err.Clear resets the legacy VB Err object. The log text carries the account and
                ' event fields, so a failing mail step can be traced while the SMS and WhatsApp
                ' steps still run.
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.4 - verifica_group_sms_mail_notify Correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                If rs_mail_tipo IsNot Nothing AndAlso rs_mail_tipo.State > 0 Then rs_mail_tipo.Close()
                If rs_mail_conf IsNot Nothing AndAlso rs_mail_conf.State > 0 Then rs_mail_conf.Close()
            End Try

            ' SMS for the account's own contacts uses the same subscription check against
            ' sms_msj_tipo. Unlike mail, it is sent straight through sms_msj with the contact's
            ' number and port. This loop has its own Try, so a failure here is logged and the
            ' WhatsApp and group steps still run.
            Try
            rs_sms_conf = New Recordset
            rs_sms_conf.Open(comando_sql_m24("select * from sms_msj_conf where cuenta = ?", New Object() {cuenta}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While Not rs_sms_conf.EOF
                rs_sms_tipo = New Recordset
                rs_sms_tipo.Open(comando_sql_m24("select * from sms_msj_tipo where cuenta = ? and id_sms = ? and tipo = ?", New Object() {cuenta, rs_sms_conf.Fields("id").Value.ToString(), tipo}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                If rs_sms_tipo.EOF = False Then
                    sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, rs_sms_conf.Fields("num_sms").Value.ToString(), rs_sms_conf.Fields("puerto").Value.ToString(), url_mapa_prin)
                End If
                rs_sms_tipo.Close()

                rs_sms_conf.MoveNext()
            Loop
            rs_sms_conf.Close()
            rs_sms_conf = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.4 - verifica_group_sms_mail_notify SMS" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                If rs_sms_tipo IsNot Nothing AndAlso rs_sms_tipo.State > 0 Then rs_sms_tipo.Close()
                If rs_sms_conf IsNot Nothing AndAlso rs_sms_conf.State > 0 Then rs_sms_conf.Close()
            End Try
            Try
                rs_whats_conf = New Recordset
                rs_whats_conf.Open(comando_sql_m24("select * from whats_msj_conf where cuenta = ?", New Object() {cuenta}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                Do While Not rs_whats_conf.EOF
                    ' The service flags are checked as the exact text "True". When both flags are
                    ' set, Whatsapp wins because it is tested last. When neither is set, service
                    ' stays empty and the row is still queued.
                    Dim service = ""
                    If Not IsDBNull(rs_whats_conf.Fields("send_telegram").Value) AndAlso rs_whats_conf.Fields("send_telegram").Value.ToString <> "" _
                        AndAlso rs_whats_conf.Fields("send_telegram").Value.ToString = "True" Then
                        service = "Telegram"
                    End If
                    If Not IsDBNull(rs_whats_conf.Fields("send_whatsapp").Value) AndAlso rs_whats_conf.Fields("send_whatsapp").Value.ToString <> "" _
                        AndAlso rs_whats_conf.Fields("send_whatsapp").Value.ToString = "True" Then
                        service = "Whatsapp"
                    End If

                    Try
                        rs_whats_tipo = New Recordset
                        ' WhatsApp/Telegram subscriptions are looked up in whats_msj_tipo by the
                        ' id_sms column, which here holds the whats_msj_conf id.
                        rs_whats_tipo.Open(comando_sql_m24("select * from whats_msj_tipo where cuenta = ? and id_sms = ? and tipo = ?", New Object() {cuenta, rs_whats_conf.Fields("id").Value.ToString(), tipo}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rs_whats_tipo.EOF = False Then
                            ' Only the insert has its own Try, so carga_db_app still runs for a
                            ' matching contact even when its whats_msj row could not be written.
                            Try
                                comando_sql_m24("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) " & _
                                "VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?)", New Object() {cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, _
                                url_mapa_prin, fecha_mon, hora_mon, rs_whats_conf.Fields("num_sms").Value.ToString(), service, "/images/" & nombre_cam}).Execute()
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servidor - Module2.4 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                            End Try
                            ' carga_db_app runs once for every matching WhatsApp/Telegram contact,
                            ' not once per event.
                            carga_db_app(codigo, descripcion, cuenta, nom_cuenta, num_part, particion, tipo)
                        End If
                        rs_whats_tipo.Close()
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.4 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    End Try
                    rs_whats_conf.MoveNext()
                Loop
                rs_whats_conf.Close()
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.4 - verifica_group_sms_mail_notify Whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " & ex.Message)
            End Try


            ' Groups come from grupos1 rows whose cuenta_mst is this account, joined to grupos.
            ' Each group's nombre is then the key for the group-level mail, SMS and WhatsApp
            ' tables.
            rs_cuenta_grupos = New Recordset
            rs_cuenta_grupos.Open(comando_sql_m24("select * from grupos, grupos1 where grupos1.cuenta_mst = ? and grupos1.id_grupo =  grupos.id", New Object() {cuenta}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While Not rs_cuenta_grupos.EOF
                ' Each channel for a group has its own Try, so a failure in one channel is logged
                ' and the remaining channels and groups are still processed.
                Try
                    rs_mail_conf = New Recordset
                    rs_mail_conf.Open(comando_sql_m24("select * from correos_group_conf where grupo = ?", New Object() {rs_cuenta_grupos.Fields("nombre").Value.ToString()}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Do While Not rs_mail_conf.EOF
                        rs_mail_tipo = New Recordset
                        rs_mail_tipo.Open(comando_sql_m24("select * from correos_group_tipo where grupo = ? and id_mail = ? and tipo = ?", New Object() {rs_cuenta_grupos.Fields("nombre").Value.ToString(), rs_mail_conf.Fields("id").Value.ToString(), tipo}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rs_mail_tipo.EOF = False Then
                            ' Group contacts produce the same correos row as account contacts,
                            ' with the event account's cuenta and nom_cuenta, not the group's.
                            comando_sql_m24("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) " & _
                                   "VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)", New Object() {cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, _
                                   url_mapa_prin, rs_mail_conf.Fields("mail").Value.ToString(), fecha_mon, hora_mon, "/images/" & nombre_cam}).Execute()
                        End If
                        rs_mail_tipo.Close()
                        rs_mail_conf.MoveNext()
                    Loop
                    rs_mail_conf.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - verifica_group_sms_mail_notify - grupo correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rs_mail_tipo IsNot Nothing AndAlso rs_mail_tipo.State > 0 Then rs_mail_tipo.Close()
                    If rs_mail_conf IsNot Nothing AndAlso rs_mail_conf.State > 0 Then rs_mail_conf.Close()
                End Try

                Try
                    rs_sms_conf = New Recordset
                    rs_sms_conf.Open(comando_sql_m24("select * from sms_msj_group_conf where grupo = ?", New Object() {rs_cuenta_grupos.Fields("nombre").Value.ToString()}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Do While Not rs_sms_conf.EOF
                        rs_sms_tipo = New Recordset
                        rs_sms_tipo.Open(comando_sql_m24("select * from sms_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", New Object() {rs_cuenta_grupos.Fields("nombre").Value.ToString(), rs_sms_conf.Fields("id").Value.ToString(), tipo}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rs_sms_tipo.EOF = False Then
                            ' Group SMS goes straight through sms_msj, as at account level, with
                            ' the group contact's num_sms and puerto.
                            sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, rs_sms_conf.Fields("num_sms").Value.ToString(), rs_sms_conf.Fields("puerto").Value.ToString(), url_mapa_prin)
                        End If
                        rs_sms_tipo.Close()
                        rs_sms_conf.MoveNext()
                    Loop
                    rs_sms_conf.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - verifica_group_sms_mail_notify - grupo sms" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rs_sms_tipo IsNot Nothing AndAlso rs_sms_tipo.State > 0 Then rs_sms_tipo.Close()
                    If rs_sms_conf IsNot Nothing AndAlso rs_sms_conf.State > 0 Then rs_sms_conf.Close()
                End Try

                Try
                    rs_whats_conf = New Recordset
                    rs_whats_conf.Open(comando_sql_m24("select * from whats_msj_group_conf where grupo = ?", New Object() {rs_cuenta_grupos.Fields("nombre").Value.ToString()}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    Do While Not rs_whats_conf.EOF
                        ' The same flag rule as at account level applies: "True" text only,
                        ' Whatsapp over Telegram, and an empty service when no flag is set.
                        Dim service = ""
                        If Not IsDBNull(rs_whats_conf.Fields("send_telegram").Value) AndAlso rs_whats_conf.Fields("send_telegram").Value.ToString <> "" _
                    AndAlso rs_whats_conf.Fields("send_telegram").Value.ToString = "True" Then
                            service = "Telegram"
                        End If
                        If Not IsDBNull(rs_whats_conf.Fields("send_whatsapp").Value) AndAlso rs_whats_conf.Fields("send_whatsapp").Value.ToString <> "" _
                    AndAlso rs_whats_conf.Fields("send_whatsapp").Value.ToString = "True" Then
                            service = "Whatsapp"
                        End If

                        rs_whats_tipo = New Recordset
                        rs_whats_tipo.Open(comando_sql_m24("select * from whats_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", New Object() {rs_cuenta_grupos.Fields("nombre").Value.ToString(), rs_whats_conf.Fields("id").Value.ToString(), tipo}), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rs_whats_tipo.EOF = False Then
                            ' The insert has its own Try, as in the account block. A failed insert
                            ' is logged, and carga_db_app and the rest of this group's WhatsApp
                            ' contacts still run.
                            Try
                                comando_sql_m24("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) " & _
                                "VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?)", New Object() {cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, _
                                url_mapa_prin, fecha_mon, hora_mon, rs_whats_conf.Fields("num_sms").Value.ToString(), service, "/images/" & nombre_cam}).Execute()
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                            End Try

                            carga_db_app(codigo, descripcion, cuenta, nom_cuenta, num_part, particion, tipo)
                        End If
                        rs_whats_tipo.Close()
                        rs_whats_conf.MoveNext()
                    Loop
                    rs_whats_conf.Close()
                    rs_whats_conf = Nothing
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - verifica_group_sms_mail_notify - grupo whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rs_whats_tipo IsNot Nothing AndAlso rs_whats_tipo.State > 0 Then rs_whats_tipo.Close()
                    If rs_whats_conf IsNot Nothing AndAlso rs_whats_conf.State > 0 Then rs_whats_conf.Close()
                End Try

                ' Moving to the next group only after all three channels keeps every group handled
                ' in full before the next one starts.
                rs_cuenta_grupos.MoveNext()
            Loop
            rs_cuenta_grupos.Close()
            rs_cuenta_grupos = Nothing

        Catch ex As Exception
            ' This catches any failure not handled above, including a bad customer lookup or date
            ' parsing of fecha_mon or hora_mon. Any steps after the failure are dropped for this
            ' event.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - verifica_group_sms_mail_notify" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a parameterized ADO command on the shared dbs connection. Values are bound to the ?
    ''' markers strictly by position, so the array must follow the marker order in sql. Callers
    ''' either pass the command to Recordset.Open as its source or call Execute on it.
    ''' </summary>
    Private Function comando_sql_m24(sql As String, valores As Object()) As Command
        Dim comando As New Command
        comando.ActiveConnection = dbs
        comando.CommandType = CommandTypeEnum.adCmdText
        comando.CommandText = sql
        For Each valor As Object In valores
            Dim texto As String = ""
            ' Nothing and DBNull become an empty string, and every other value is converted with
            ' CStr. Every parameter is therefore sent as text, whatever the column type.
            If valor IsNot Nothing AndAlso Not IsDBNull(valor) Then texto = CStr(valor)
            ' Each parameter is an unnamed input of type adVarWChar, sized to its text length with
            ' a floor of 1. For example, "1001" gives size 4, and Nothing gives "" with size 1, so
            ' an empty value still declares a positive size.
            comando.Parameters.Append(comando.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), texto))
        Next
        Return comando
    End Function

End Module
