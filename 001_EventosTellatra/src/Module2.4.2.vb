' Fans one alarm event out to the notification channels set up for its account and for every group
' that the account belongs to. The location link comes from the account's maps_google column
' unless the event carries its own coordinates. A background thread may also be started to save a
' camera image. Email and WhatsApp/Telegram rows are inserted into the correos and whats_msj
' tables, while SMS goes straight to sms_msj. Each channel has its own Try, so one channel's
' failure is logged and the others still run. The method relies on the connection dbs and on
' fecha_mon and hora_mon, which must be set before it is called.
Imports System.Threading
Imports ADODB

Partial Module Module2

    ''' <summary>
    ''' Converts a field or parameter into text that can sit inside a quoted SQL literal. DBNull
    ''' becomes an empty string, and each single quote is doubled, so O'Brien becomes O''Brien.
    ''' Every value spliced into the queries below passes through here.
    ''' </summary>
    Private Function texto_sql(ByVal valor As Object) As String
        If IsDBNull(valor) Then Return ""
        Return Replace(CStr(valor), "'", "''")
    End Function

    ''' <summary>
    ''' Expects a positional array of at least 14 elements: 0 account, 1 account name, 2 partition,
    ''' 3 event type, 4 priority, 5 code, 6 description, 7 part number, 8 url, 9 and 10 the two
    ''' coordinates, 11 camera source, 12 report number, 13 event text. The elements are read before
    ''' the outer Try, so a shorter array throws to the caller instead of being logged. Index 8 is
    ''' read but never used.
    ''' </summary>
    Private Sub verifica_group_sms_mail_notify(ByVal array_sms_msj_whats_mail As Object())


        Dim cuenta As Object = array_sms_msj_whats_mail(0)
        Dim nom_cuenta As Object = array_sms_msj_whats_mail(1)
        Dim particion As Object = array_sms_msj_whats_mail(2)
        Dim tipo As Object = array_sms_msj_whats_mail(3)
        Dim prioridad As Object = array_sms_msj_whats_mail(4)
        Dim codigo As Object = array_sms_msj_whats_mail(5)
        Dim descrip As Object = array_sms_msj_whats_mail(6)
        Dim num_part As Object = array_sms_msj_whats_mail(7)
        Dim url As Object = array_sms_msj_whats_mail(8)
        Dim lat_lon As Object = array_sms_msj_whats_mail(9)
        Dim lon_lat As Object = array_sms_msj_whats_mail(10)
        Dim json_file As Object = array_sms_msj_whats_mail(11)
        Dim num_reporte As Object = array_sms_msj_whats_mail(12)
        Dim texto_evento As Object = array_sms_msj_whats_mail(13)


        Dim dbt As ADODB.Recordset
        Dim dbt1 As ADODB.Recordset
        Dim dbt2 As ADODB.Recordset
        Dim dbt3 As ADODB.Recordset
        Dim dbt4 As ADODB.Recordset
        Dim dbt5 As ADODB.Recordset
        Dim dbt6 As ADODB.Recordset

        ' The camera source is only compared against "" and handed to the image thread. No other
        ' field in this array is used to build the image file name.
        Dim camera As Object = json_file

        Try
nuevo_integrador:

            Dim SitioGoogleMaps As String = ""
            Dim RutaWazeEnlace As String = ""

            dbt3 = New Recordset
            ' The account's stored maps_google value is the default location. An account with no
            ' row, or with a null or empty value, leaves both link variables as "".
            dbt3.Open("Select cuenta,nombre,maps_google from cliente where cuenta = '" & texto_sql(cuenta) & "'", dbs)
            If Not dbt3.EOF Then
                If Not IsDBNull(dbt3.Fields("maps_google").Value) Then
                    If dbt3.Fields("maps_google").Value.ToString <> "" Then
                        SitioGoogleMaps = borra_space(dbt3.Fields("maps_google").Value.ToString())
                        ' EscapeDataString percent-encodes the location, so a value such as
                        ' 19.43,-99.13 becomes q=19.43%2C-99.13. This link is what every channel
                        ' below stores or sends as the url.
                        RutaWazeEnlace = "https://www.google.com/maps?q=" & System.Uri.EscapeDataString(SitioGoogleMaps).ToString
                    End If
                End If

            End If
            dbt3.Close()
            dbt3 = Nothing

            ' When both event coordinates are non-empty, they replace the account's stored
            ' location. If only one is present, the stored maps_google link is kept.
            If lat_lon <> "" And lon_lat <> "" Then
                SitioGoogleMaps = borra_space(lat_lon & "," & lon_lat)
                RutaWazeEnlace = "https://www.google.com/maps?q=" & System.Uri.EscapeDataString(SitioGoogleMaps).ToString
            End If

            Dim url_camara As String = ""
            If camera <> "" Then
                ' fecha_mon and hora_mon must parse as dates. If they do not, DateTime.Parse
                ' throws into the outer Catch, and every notification for this event is skipped.
                Dim fecha_s = Format(DateTime.Parse(fecha_mon), "yyyy-MM-dd")
                Dim hora_s = Format(DateTime.Parse(hora_mon), "HH-mm-ss")

                ' The name is the account, a dash, the date as yyyy-MM-dd, then the time as
                ' HH-mm-ss with no separator between date and time. Account 1234 at 08:05:09 gives
                ' 1234-<date>08-05-09.jpg. The same name goes into the url_cam columns below,
                ' prefixed with /images/.
                url_camara = cuenta & "-" & fecha_s & hora_s & ".jpg"
                Dim archivowrite As String = Environ("systemdrive") & "/sitios/tellatra/images/" & url_camara
                ' The declared bound 4 gives five slots. Only slots 0 to 3 are filled, so slot 4
                ' stays Nothing for grabar_file_url.
                Dim array_url_cam(4) As String

                array_url_cam(0) = archivowrite
                array_url_cam(1) = camera
                array_url_cam(2) = num_reporte
                array_url_cam(3) = texto_evento
                ' The thread is started and not joined, so the rows inserted below can point at an
                ' image that is not written yet. As a background thread, it does not keep the
                ' process alive at shutdown.
                thread_url_cam_m0 = New Thread(AddressOf grabar_file_url)
                thread_url_cam_m0.IsBackground = True
                thread_url_cam_m0.Start(array_url_cam)
            End If

            Try
                dbt = New Recordset
                ' Walks the account's email contacts. A contact gets a correos row only when
                ' correos_tipo lists this event type for that contact's id. A contact with no
                ' matching type is silently skipped.
                dbt.Open("select * from correos_conf where cuenta = '" & texto_sql(cuenta) & "'", dbs)
                While Not dbt.EOF
                    dbt1 = New Recordset
                    dbt1.Open("select * from correos_tipo where cuenta = '" & texto_sql(cuenta) & "' and id_mail = '" & texto_sql(dbt.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs)
                    If Not dbt1.EOF Then
                        ' When no camera image was requested, url_camara is "", so url_cam is
                        ' stored as the bare /images/ prefix.
                        dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip) & "','" & texto_sql(num_part) & "','" & texto_sql(RutaWazeEnlace) & "','" & texto_sql(dbt.Fields("mail").Value.ToString) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & "/images/" & texto_sql(url_camara) & "')")
                    End If
                    dbt1.Close()
                    dbt.MoveNext()
                End While
                dbt.Close()
                dbt = Nothing
            Catch e2 As Exception
                ' The recordsets are closed here because dbt and dbt1 are opened again with new
                ' objects in the group section. A failure on one email contact ends the rest of
                ' the account's email loop, but SMS and later channels still run.
                Err.Clear()
                errors_log(e2.Message, "Servidor - Module2.0 - verifica_group_sms_mail_notify Correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                If dbt1 IsNot Nothing AndAlso dbt1.State <> ObjectStateEnum.adStateClosed Then dbt1.Close()
                If dbt IsNot Nothing AndAlso dbt.State <> ObjectStateEnum.adStateClosed Then dbt.Close()
            End Try

            ' SMS has its own Try, so an SMS failure still lets WhatsApp/Telegram and group alerts
            ' run.
            Try
            dbt2 = New Recordset
            ' The loop mirrors the email loop, but a matching contact is sent at once through
            ' sms_msj, using its num_sms and puerto, instead of being inserted into a queue table.
            dbt2.Open("select * from sms_msj_conf where cuenta = '" & texto_sql(cuenta) & "'", dbs)
            While Not dbt2.EOF
                dbt3 = New Recordset
                dbt3.Open("select * from sms_msj_tipo where cuenta = '" & texto_sql(cuenta) & "' and id_sms = '" & texto_sql(dbt2.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs)
                If Not dbt3.EOF Then
                    sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descrip, num_part, dbt2.Fields("num_sms").Value.ToString, dbt2.Fields("puerto").Value.ToString, RutaWazeEnlace)
                End If
                dbt3.Close()
                dbt2.MoveNext()
            End While
            dbt2.Close()
            dbt2 = Nothing
            Catch e2 As Exception
                Err.Clear()
                errors_log(e2.Message, "Servidor - Module2.0 - verifica_group_sms_mail_notify Sms" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                If dbt3 IsNot Nothing AndAlso dbt3.State <> ObjectStateEnum.adStateClosed Then dbt3.Close()
                If dbt2 IsNot Nothing AndAlso dbt2.State <> ObjectStateEnum.adStateClosed Then dbt2.Close()
            End Try
            'env _telegram
            Try
                ' Resets for each contact so that one row's flags never carry over to the next. A
                ' contact with neither flag set still gets a row, with an empty service.
                Dim typeteleg As String = ""
                dbt4 = New Recordset
                dbt4.Open("select * from whats_msj_conf where cuenta = '" & texto_sql(cuenta) & "'", dbs)
                While Not dbt4.EOF

                    typeteleg = ""

                    If Not IsDBNull(dbt4.Fields("send_telegram").Value) Then
                        If dbt4.Fields("send_telegram").Value.ToString <> "" Then
                            If dbt4.Fields("send_telegram").Value.ToString = "True" Then
                                typeteleg = "Telegram"
                            End If
                        End If
                    End If
                    ' WhatsApp is checked after Telegram, so a contact with both flags set to True
                    ' is stored as Whatsapp. Only the exact text True matches. A value of 1 or
                    ' true leaves the service unchanged.
                    If Not IsDBNull(dbt4.Fields("send_whatsapp").Value) Then
                        If dbt4.Fields("send_whatsapp").Value.ToString <> "" Then
                            If dbt4.Fields("send_whatsapp").Value.ToString = "True" Then
                                typeteleg = "Whatsapp"
                            End If
                        End If
                    End If

                    ' A per-contact Try means a failing type query is logged and the loop moves on
                    ' to the next WhatsApp contact instead of abandoning the account's list.
                    Try
                        dbt5 = New Recordset
                        dbt5.Open("select * from whats_msj_tipo where cuenta = '" & texto_sql(cuenta) & "' and id_sms = '" & texto_sql(dbt4.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs)
                        If Not dbt5.EOF Then
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip) & "','" & texto_sql(num_part) & "','" & texto_sql(RutaWazeEnlace) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & texto_sql(dbt4.Fields("num_sms").Value.ToString) & "','" & texto_sql(typeteleg) & "','" & "/images/" & texto_sql(url_camara) & "')")
                            Catch e2 As Exception
                                Err.Clear()
                                errors_log(e2.Message, "Servidor - Module2.0 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                            End Try

                            ' Runs for every matching contact, even when the insert above failed.
                            ' An event that matches three WhatsApp contacts therefore calls
                            ' carga_db_app three times.
                            carga_db_app(codigo, descrip, cuenta, nom_cuenta, num_part, particion, tipo)
                        End If
                        dbt5.Close()
                    Catch e2 As Exception
                        Err.Clear()
                        errors_log(e2.Message, "Servidor - Module2.0 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    End Try

                    dbt4.MoveNext()
                End While
                dbt4.Close()
            Catch e2 As Exception
                Err.Clear()
                errors_log(e2.Message, "Servidor - Module2.0 - verifica_group_sms_mail_notify Whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                ' Only this catch also writes to the event log. The other channel failures go only
                ' to errors_log.
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " & e2.Message)
            End Try

phone_list:

            dbt6 = New Recordset
            ' Finds every group in which this account is a member through grupos1.cuenta_mst. Each
            ' group's nombre then keys the group-level conf and tipo tables, and the same three
            ' channels run once per group. A failure in this query or in MoveNext jumps to the
            ' outer Catch and ends all group processing.
            dbt6.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & texto_sql(cuenta) & "' and grupos1.id_grupo =  grupos.id", dbs)
            While Not dbt6.EOF

                Try
                    dbt = New Recordset
                    ' Group emails go into the same correos table with the member account's own
                    ' fields. An address listed both for the account and for one of its groups
                    ' therefore gets two rows.
                    dbt.Open("select * from correos_group_conf where grupo = '" & texto_sql(dbt6.Fields("nombre").Value.ToString()) & "'", dbs)
                    While Not dbt.EOF
                        dbt1 = New Recordset
                        dbt1.Open("select * from correos_group_tipo where grupo = '" & texto_sql(dbt6.Fields("nombre").Value.ToString()) & "' and id_mail = '" & texto_sql(dbt.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs)
                        If Not dbt1.EOF Then
                            dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip) & "','" & texto_sql(num_part) & "','" & texto_sql(RutaWazeEnlace) & "','" & texto_sql(dbt.Fields("mail").Value.ToString) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & "/images/" & texto_sql(url_camara) & "')")
                        End If
                        dbt1.Close()
                        dbt.MoveNext()
                    End While
                    dbt.Close()
                Catch e2 As Exception
                    Err.Clear()
                    errors_log(e2.Message, "Servicio Eventos - Module2.0 - verifica_group_sms_mail_notify - grupo correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    ' Closes whatever is still open, so a failed group email section does not
                    ' leave recordsets open while the next group reuses these variables.
                    If dbt1 IsNot Nothing AndAlso dbt1.State <> ObjectStateEnum.adStateClosed Then dbt1.Close()
                    If dbt IsNot Nothing AndAlso dbt.State <> ObjectStateEnum.adStateClosed Then dbt.Close()
                End Try

                Try
                    dbt2 = New Recordset
                    dbt2.Open("select * from sms_msj_group_conf where grupo = '" & texto_sql(dbt6.Fields("nombre").Value.ToString()) & "'", dbs)
                    While Not dbt2.EOF
                        dbt3 = New Recordset
                        dbt3.Open("select * from sms_msj_group_tipo where grupo = '" & texto_sql(dbt6.Fields("nombre").Value.ToString()) & "' and id_sms = '" & texto_sql(dbt2.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs)
                        If Not dbt3.EOF Then
                            ' Group SMS is sent directly through sms_msj, exactly like the
                            ' account-level loop, once for each group contact whose type table
                            ' lists this event type.
                            sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descrip, num_part, dbt2.Fields("num_sms").Value.ToString, dbt2.Fields("puerto").Value.ToString, RutaWazeEnlace)
                        End If
                        dbt3.Close()
                        dbt2.MoveNext()
                    End While
                    dbt2.Close()
                Catch e2 As Exception
                    Err.Clear()
                    errors_log(e2.Message, "Servicio Eventos - Module2.0 - verifica_group_sms_mail_notify - grupo sms" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If dbt3 IsNot Nothing AndAlso dbt3.State <> ObjectStateEnum.adStateClosed Then dbt3.Close()
                    If dbt2 IsNot Nothing AndAlso dbt2.State <> ObjectStateEnum.adStateClosed Then dbt2.Close()
                End Try

                Try
                    Dim typeteleg As String = ""
                    dbt4 = New Recordset
                    dbt4.Open("select * from whats_msj_group_conf where grupo = '" & texto_sql(dbt6.Fields("nombre").Value.ToString()) & "'", dbs)
                    While Not dbt4.EOF

                        ' The Telegram and WhatsApp flags resolve the same way as at account
                        ' level, with WhatsApp winning when both are True.
                        typeteleg = ""
                        If Not IsDBNull(dbt4.Fields("send_telegram").Value) Then
                            If dbt4.Fields("send_telegram").Value.ToString <> "" Then
                                If dbt4.Fields("send_telegram").Value.ToString = "True" Then
                                    typeteleg = "Telegram"
                                End If
                            End If
                        End If

                        If Not IsDBNull(dbt4.Fields("send_whatsapp").Value) Then
                            If dbt4.Fields("send_whatsapp").Value.ToString <> "" Then
                                If dbt4.Fields("send_whatsapp").Value.ToString = "True" Then
                                    typeteleg = "Whatsapp"
                                End If
                            End If
                        End If

                        ' Unlike the account-level block, this type query has no Try of its own. A
                        ' failure here abandons this group's remaining WhatsApp contacts and is
                        ' logged by the catch below. The next group is still processed.
                        dbt5 = New Recordset
                        dbt5.Open("select * from whats_msj_group_tipo where grupo = '" & texto_sql(dbt6.Fields("nombre").Value.ToString()) & "' and id_sms = '" & texto_sql(dbt4.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs)
                        If Not dbt5.EOF Then
                            ' As in the account-level block, this insert has its own Try. A failure
                            ' is logged, and carga_db_app and the group's remaining WhatsApp
                            ' contacts still run.
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip) & "','" & texto_sql(num_part) & "','" & texto_sql(RutaWazeEnlace) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & texto_sql(dbt4.Fields("num_sms").Value.ToString) & "','" & texto_sql(typeteleg) & "','" & "/images/" & texto_sql(url_camara) & "')")
                            Catch e2 As Exception
                                Err.Clear()
                                errors_log(e2.Message, "Servicio Eventos - Module2.0 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                            End Try

                            ' As above, this call runs once for each matching group contact,
                            ' whether or not the insert succeeded.
                            carga_db_app(codigo, descrip, cuenta, nom_cuenta, num_part, particion, tipo)
                        End If
                        dbt5.Close()
                        dbt4.MoveNext()
                    End While
                    dbt4.Close()
                    dbt4 = Nothing
                Catch e2 As Exception
                    Err.Clear()
                    errors_log(e2.Message, "Servicio Eventos - Module2.0 - verifica_group_sms_mail_notify - grupo whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If dbt5 IsNot Nothing AndAlso dbt5.State <> ObjectStateEnum.adStateClosed Then dbt5.Close()
                    If dbt4 IsNot Nothing AndAlso dbt4.State <> ObjectStateEnum.adStateClosed Then dbt4.Close()
                End Try

                ' Advances to the next group only after all three channels for the current group
                ' have finished or failed.
                dbt6.MoveNext()
            End While
            dbt6.Close()
            dbt6 = Nothing

        Catch e2 As Exception
            ' Anything not caught by a channel block ends up here: the account lookup, date
            ' parsing, the group query, or the group loop itself. It is logged with the event's
            ' identifying fields and is not rethrown, so the caller never sees these failures.
            Err.Clear()
            errors_log(e2.Message, "Servicio Eventos - Module2.0 - verifica_group_sms_mail_notify" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
        End Try

    End Sub

End Module
