' Fans one event out to the notification channels configured for its account and for each group
' the account belongs to. verifica_group_sms_mail_notify first builds a Google Maps query link.
' When id_alpha is set, it also names a camera image file and hands it to a background thread. It
' then queues mail rows in correos, calls sms_msj, queues WhatsApp or Telegram rows in whats_msj
' and calls carga_db_app, first for the account and then for each group. Account and event text in
' the queries passes through sql_texto, and the module-level dbs connection, fecha_mon and
' hora_mon must be set before the call.
Partial Module Module2_1
    ''' <summary>
    ''' The event arrives as a positional Object array. Nothing is returned: the work is rows
    ''' inserted in correos and whats_msj, calls to sms_msj and carga_db_app, and a started image
    ''' thread.
    ''' </summary>
    Private Sub verifica_group_sms_mail_notify(ByVal array_sms_msj_whats_mail As Object())
        ' These reads sit outside the Try, so an array shorter than fourteen elements throws
        ' IndexOutOfRangeException to the caller instead of being logged. Positions 0 to 13 are
        ' fixed by the caller, and shifting one shifts every field written below.
        Dim cta_sms1 As Object = array_sms_msj_whats_mail(0)
        Dim descripcion As Object = array_sms_msj_whats_mail(1)
        Dim particion As Object = array_sms_msj_whats_mail(2)
        Dim tipo As Object = array_sms_msj_whats_mail(3)
        Dim prioridad As Object = array_sms_msj_whats_mail(4)
        Dim codigo As Object = array_sms_msj_whats_mail(5)
        Dim descript_ev_sms As Object = array_sms_msj_whats_mail(6)
        Dim num_part As Object = array_sms_msj_whats_mail(7)
        Dim maps_cliente As Object = array_sms_msj_whats_mail(8)
        Dim direccion As Object = array_sms_msj_whats_mail(9)
        Dim colonia As Object = array_sms_msj_whats_mail(10)
        Dim id_alpha As Object = array_sms_msj_whats_mail(11)
        Dim and1 As Object = array_sms_msj_whats_mail(12)
        Dim xc As Object = array_sms_msj_whats_mail(13)

        ' id_alpha1 is the form of id_alpha used later. It decides whether the camera thread
        ' starts and whether file_path gets a name.
        Dim id_alpha1 As Object = id_alpha

        ' Recordsets are declared once and reused across blocks: rs1 serves the client lookup and
        ' later the group mail list, and rs3 serves the account WhatsApp list and later both group
        ' mail types and the group WhatsApp list. Each reuse assigns a new Recordset, which is why
        ' the cleanups test State before closing.
        Dim rs1, rs2, rs3, rs6, rs7, rs8, rs9, rs14 As ADODB.Recordset
        Try
            ' maps_google is stored in the url column of every queued row. It stays empty when
            ' neither the client record nor the event supplies a location.
            Dim url_google As String = ""
            Dim maps_google As String = ""
            rs1 = New ADODB.Recordset
            ' Every query here only reads.
            rs1.Open("Select cuenta,nombre,maps_google from cliente where cuenta = '" & sql_texto(cta_sms1) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' A missing client row, or a null or blank maps_google field, leaves maps_google
            ' empty; the event's own address can still fill it below.
            If Not rs1.EOF Then
                If Not IsDBNull(rs1.Fields("maps_google").Value) Then
                    If rs1.Fields("maps_google").Value.ToString <> "" Then
                        url_google = borra_space(rs1.Fields("maps_google").Value.ToString)
                        ' EscapeDataString percent-encodes the text for use in a query string; a
                        ' space becomes %20 and a comma %2C.
                        maps_google = "https://www.google.com/maps?q=" & System.Uri.EscapeDataString(url_google).ToString
                    End If
                End If
            End If
            rs1.Close()
            rs1 = Nothing
            ' When both address parts are present, they replace any link taken from the client
            ' record. Example: direccion "Av Uno 5" and colonia "Centro" join as "Av Uno 5,Centro"
            ' and pass through borra_space. If borra_space returned that text unchanged, the query
            ' would be Av%20Uno%205%2CCentro. And evaluates both sides.
            If direccion <> "" And colonia <> "" Then
                url_google = borra_space(direccion & "," & colonia)
                maps_google = "https://www.google.com/maps?q=" & System.Uri.EscapeDataString(url_google).ToString
            End If
            Dim file_path As String = ""

            ' A camera file is named only when id_alpha1 is non-empty; otherwise file_path stays
            ' "" and every queued row gets url_cam "/images/" with no file name.
            If id_alpha1 <> "" Then
                ' fecha_mon and hora_mon are module-level values that must parse as dates. A parse
                ' failure jumps to the outer Catch and skips every notification below.
                Dim fecha_ev As String = Format(Date.Parse(fecha_mon), "yyyy-MM-dd")
                Dim hora_ev As String = Format(Date.Parse(hora_mon), "HH-mm-ss")
                ' The name is the account, a dash, yyyy-MM-dd and then HH-mm-ss with no separator
                ' between date and time, plus .jpg. The same name goes into url_cam under
                ' /images/, so the queued rows and the saved file share it.
                file_path = cta_sms1 & "-" & fecha_ev & hora_ev & ".jpg"
                ' The full local path is built on the system drive; only the relative /images/
                ' form is stored in the database.
                Dim url_result As String = Environ("systemdrive") & "/sitios/tellatra/images/" & file_path
                Dim array_url(4) As String
                array_url(0) = url_result
                array_url(1) = id_alpha1
                array_url(2) = and1
                array_url(3) = xc
                ' The lambda matches ParameterizedThreadStart, so Start hands array_url to
                ' grabar_file_url as an Object. As a background thread it does not keep the
                ' process alive, and this method does not wait for it; the inserts below proceed
                ' at once. The module field thread_url_cam_m1 is overwritten by the next call.
                thread_url_cam_m1 = New System.Threading.Thread(Sub(a0) grabar_file_url(a0))
                thread_url_cam_m1.IsBackground = True
                thread_url_cam_m1.Start(array_url)
            End If

            ' Account mail: each correos_conf row is an address, and correos_tipo decides, by that
            ' row's id and the event tipo, whether the address gets this event. Each match queues
            ' one correos row, so two matching addresses give two rows.
            Try
                rs9 = New ADODB.Recordset
                rs9.Open("select * from correos_conf where cuenta = '" & sql_texto(cta_sms1) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While Not rs9.EOF
                    rs14 = New ADODB.Recordset
                    rs14.Open("select * from correos_tipo where cuenta = '" & sql_texto(cta_sms1) & "' and id_mail = '" & sql_texto(rs9.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rs14.EOF Then
                        dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & sql_texto(cta_sms1) & "','" & sql_texto(descripcion) & "','" & sql_texto(particion) & "','" & sql_texto(tipo) & "','" & sql_texto(prioridad) & "','" & sql_texto(codigo) & "','" & sql_texto(descript_ev_sms) & "','" & sql_texto(num_part) & "','" & sql_texto(maps_google) & "','" & sql_texto(rs9.Fields("mail").Value.ToString) & "','" & fecha_mon & "','" & hora_mon & "','" & "/images/" & sql_texto(file_path) & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                    End If
                    rs14.Close()
                    rs9.MoveNext()
                End While
                rs9.Close()
                rs9 = Nothing
            Catch ex As Exception
                Err.Clear()
                ' The context string carries the event fields so the log line identifies which
                ' event failed.
                errors_log(ex.Message, "Servidor - Module2.1 - verifica_group_sms_mail_notify Correo" & cta_sms1 & " - " & descripcion & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descript_ev_sms)
            Finally
                ' Runs whether or not an exception occurred and closes whichever recordset a
                ' failure left open mid-loop. A recordset that is already closed or was never
                ' created is skipped.
                If rs14 IsNot Nothing AndAlso rs14.State <> ADODB.ObjectStateEnum.adStateClosed Then rs14.Close()
                If rs9 IsNot Nothing AndAlso rs9.State <> ADODB.ObjectStateEnum.adStateClosed Then rs9.Close()
            End Try

            ' Account SMS has its own Try, so a failure here is logged and WhatsApp and group
            ' notifications still run.
            Try
            rs2 = New ADODB.Recordset
            ' Each sms_msj_conf row supplies a number and a port. A matching sms_msj_tipo row for
            ' the same id and tipo makes one sms_msj call with them.
            rs2.Open("select * from sms_msj_conf where cuenta = '" & sql_texto(cta_sms1) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rs2.EOF
                rs6 = New ADODB.Recordset
                rs6.Open("select * from sms_msj_tipo where cuenta = '" & sql_texto(cta_sms1) & "' and id_sms = '" & sql_texto(rs2.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs6.EOF Then
                    sms_msj(cta_sms1, descripcion, particion, tipo, prioridad, codigo, descript_ev_sms, num_part, rs2.Fields("num_sms").Value.ToString, rs2.Fields("puerto").Value.ToString, maps_google)
                End If
                rs6.Close()
                rs2.MoveNext()
            End While
            rs2.Close()
            rs2 = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.1 - verifica_group_sms_mail_notify SMS" & cta_sms1 & " - " & descripcion & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descript_ev_sms)
            Finally
                If rs6 IsNot Nothing AndAlso rs6.State <> ADODB.ObjectStateEnum.adStateClosed Then rs6.Close()
                If rs2 IsNot Nothing AndAlso rs2.State <> ADODB.ObjectStateEnum.adStateClosed Then rs2.Close()
            End Try

            Try
                rs3 = New ADODB.Recordset
                rs3.Open("select * from whats_msj_conf where cuenta = '" & sql_texto(cta_sms1) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While Not rs3.EOF
                    ' service starts empty for each row, so a row with neither flag True is
                    ' inserted with an empty service. The flags are checked in order, so when both
                    ' are "True" the later WhatsApp check wins. The text compare means only the
                    ' exact string "True" counts.
                    Dim service As String = ""
                    If Not IsDBNull(rs3.Fields("send_telegram").Value) Then
                        If rs3.Fields("send_telegram").Value.ToString <> "" Then
                            If rs3.Fields("send_telegram").Value.ToString = "True" Then
                                service = "Telegram"
                            End If
                        End If
                    End If
                    If Not IsDBNull(rs3.Fields("send_whatsapp").Value) Then
                        If rs3.Fields("send_whatsapp").Value.ToString <> "" Then
                            If rs3.Fields("send_whatsapp").Value.ToString = "True" Then
                                service = "Whatsapp"
                            End If
                        End If
                    End If
                    ' This Try wraps one configuration row, so a failed tipo query is logged and
                    ' the loop moves on to the next row through MoveNext.
                    Try
                        rs7 = New ADODB.Recordset
                        rs7.Open("select * from whats_msj_tipo where cuenta = '" & sql_texto(cta_sms1) & "' and id_sms = '" & sql_texto(rs3.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rs7.EOF Then
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & sql_texto(cta_sms1) & "','" & sql_texto(descripcion) & "','" & sql_texto(particion) & "','" & sql_texto(tipo) & "','" & sql_texto(prioridad) & "','" & sql_texto(codigo) & "','" & sql_texto(descript_ev_sms) & "','" & sql_texto(num_part) & "','" & sql_texto(maps_google) & "','" & fecha_mon & "','" & hora_mon & "','" & sql_texto(rs3.Fields("num_sms").Value.ToString) & "','" & service & "','" & "/images/" & sql_texto(file_path) & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)

                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servidor - Module2.1 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cta_sms1 & " - " & descripcion & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descript_ev_sms)
                            End Try
                            ' carga_db_app runs after the insert attempt whether or not the insert
                            ' succeeded, once per matching WhatsApp row, so several matching rows
                            ' call it several times for the same event.
                            carga_db_app(codigo, descript_ev_sms, cta_sms1, descripcion, num_part, particion, tipo)
                        End If
                        rs7.Close()
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.1 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cta_sms1 & " - " & descripcion & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descript_ev_sms)
                    End Try
                    rs3.MoveNext()
                End While
                rs3.Close()
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.1 - verifica_group_sms_mail_notify Whats" & cta_sms1 & " - " & descripcion & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descript_ev_sms)
                ' Only this block reports to eventlog_control in addition to errors_log.
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " & ex.Message)
            End Try
            ' Group fan-out: grupos1 links the account through cuenta_mst to group ids, and the
            ' join returns each group with its nombre. This query and the loop's MoveNext sit
            ' outside any inner Try, so a failure here goes to the outer Catch and stops the
            ' remaining groups.
            rs8 = New ADODB.Recordset
            rs8.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & sql_texto(cta_sms1) & "' and grupos1.id_grupo =  grupos.id", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rs8.EOF
                ' For each group, the three channels repeat the account logic, keyed by group
                ' nombre and reading the group conf and tipo tables. Each channel has its own Try,
                ' so one failing channel does not stop the others for the same group.
                Try
                    rs1 = New ADODB.Recordset
                    rs1.Open("select * from correos_group_conf where grupo = '" & sql_texto(rs8.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While Not rs1.EOF
                        rs3 = New ADODB.Recordset
                        rs3.Open("select * from correos_group_tipo where grupo = '" & sql_texto(rs8.Fields("nombre").Value.ToString) & "' and id_mail = '" & sql_texto(rs1.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rs3.EOF Then
                            ' The row records the event's own account cta_sms1, not the group, so
                            ' a group address receives the same data as an account address.
                            dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & sql_texto(cta_sms1) & "','" & sql_texto(descripcion) & "','" & sql_texto(particion) & "','" & sql_texto(tipo) & "','" & sql_texto(prioridad) & "','" & sql_texto(codigo) & "','" & sql_texto(descript_ev_sms) & "','" & sql_texto(num_part) & "','" & sql_texto(maps_google) & "','" & sql_texto(rs1.Fields("mail").Value.ToString) & "','" & fecha_mon & "','" & hora_mon & "','" & "/images/" & sql_texto(file_path) & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                        End If
                        rs3.Close()
                        rs1.MoveNext()
                    End While
                    rs1.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - verifica_group_sms_mail_notify - grupo correo" & cta_sms1 & " - " & descripcion & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descript_ev_sms)
                    ' Cleanup here is in Catch rather than Finally; on success the loop has
                    ' already closed both recordsets.
                    If rs3 IsNot Nothing AndAlso rs3.State <> ADODB.ObjectStateEnum.adStateClosed Then rs3.Close()
                    If rs1 IsNot Nothing AndAlso rs1.State <> ADODB.ObjectStateEnum.adStateClosed Then rs1.Close()
                End Try
                Try
                    rs2 = New ADODB.Recordset
                    rs2.Open("select * from sms_msj_group_conf where grupo = '" & sql_texto(rs8.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While Not rs2.EOF
                        rs6 = New ADODB.Recordset
                        rs6.Open("select * from sms_msj_group_tipo where grupo = '" & sql_texto(rs8.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_texto(rs2.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rs6.EOF Then
                            ' No check is made against the account's own SMS rows, so each
                            ' matching group row calls sms_msj on its own.
                            sms_msj(cta_sms1, descripcion, particion, tipo, prioridad, codigo, descript_ev_sms, num_part, rs2.Fields("num_sms").Value.ToString, rs2.Fields("puerto").Value.ToString, maps_google)
                        End If
                        rs6.Close()
                        rs2.MoveNext()
                    End While
                    rs2.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - verifica_group_sms_mail_notify - grupo sms" & cta_sms1 & " - " & descripcion & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descript_ev_sms)
                    If rs6 IsNot Nothing AndAlso rs6.State <> ADODB.ObjectStateEnum.adStateClosed Then rs6.Close()
                    If rs2 IsNot Nothing AndAlso rs2.State <> ADODB.ObjectStateEnum.adStateClosed Then rs2.Close()
                End Try
                Try
                    rs3 = New ADODB.Recordset
                    rs3.Open("select * from whats_msj_group_conf where grupo = '" & sql_texto(rs8.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While Not rs3.EOF
                        Dim service As String = ""
                        ' Same service choice as in the account block: Whatsapp wins when both
                        ' flags are True.
                        If Not IsDBNull(rs3.Fields("send_telegram").Value) Then
                            If rs3.Fields("send_telegram").Value.ToString <> "" Then
                                If rs3.Fields("send_telegram").Value.ToString = "True" Then
                                    service = "Telegram"
                                End If
                            End If
                        End If
                        If Not IsDBNull(rs3.Fields("send_whatsapp").Value) Then
                            If rs3.Fields("send_whatsapp").Value.ToString <> "" Then
                                If rs3.Fields("send_whatsapp").Value.ToString = "True" Then
                                    service = "Whatsapp"
                                End If
                            End If
                        End If
                        rs7 = New ADODB.Recordset
                        rs7.Open("select * from whats_msj_group_tipo where grupo = '" & sql_texto(rs8.Fields("nombre").Value.ToString) & "' and id_sms = '" & sql_texto(rs3.Fields("id").Value.ToString) & "' and tipo = '" & sql_texto(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rs7.EOF Then
                            ' As in the account block, this insert has its own Try. A failure is
                            ' logged, and carga_db_app and the remaining WhatsApp recipients of this
                            ' group still run.
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & sql_texto(cta_sms1) & "','" & sql_texto(descripcion) & "','" & sql_texto(particion) & "','" & sql_texto(tipo) & "','" & sql_texto(prioridad) & "','" & sql_texto(codigo) & "','" & sql_texto(descript_ev_sms) & "','" & sql_texto(num_part) & "','" & sql_texto(maps_google) & "','" & fecha_mon & "','" & hora_mon & "','" & sql_texto(rs3.Fields("num_sms").Value.ToString) & "','" & service & "','" & "/images/" & sql_texto(file_path) & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.1 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cta_sms1 & " - " & descripcion & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descript_ev_sms)
                            End Try
                            ' As in the account block, this runs for each matching group row
                            ' regardless of the insert outcome.
                            carga_db_app(codigo, descript_ev_sms, cta_sms1, descripcion, num_part, particion, tipo)
                        End If
                        rs7.Close()
                        rs3.MoveNext()
                    End While
                    rs3.Close()
                    ' Setting rs3 to Nothing makes the Finally's IsNot Nothing test skip it. After
                    ' a failure it is still set and gets closed there.
                    rs3 = Nothing
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - verifica_group_sms_mail_notify - grupo whats" & cta_sms1 & " - " & descripcion & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descript_ev_sms)
                Finally
                    If rs7 IsNot Nothing AndAlso rs7.State <> ADODB.ObjectStateEnum.adStateClosed Then rs7.Close()
                    If rs3 IsNot Nothing AndAlso rs3.State <> ADODB.ObjectStateEnum.adStateClosed Then rs3.Close()
                End Try
                ' MoveNext comes after all three channel Try blocks, so a failure in one group's
                ' channel neither repeats nor skips the next group.
                rs8.MoveNext()
            End While
            rs8.Close()
            rs8 = Nothing
        Catch ex As Exception
            ' Catches failures that no inner block handles: the client lookup, date parsing and
            ' thread start, the group list query, and the account SMS and mail setup. Rows
            ' inserted and messages sent before the failure stay in place.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - verifica_group_sms_mail_notify" & cta_sms1 & " - " & descripcion & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descript_ev_sms)
        End Try
    End Sub

    ''' <summary>
    ''' Turns a value into text for use inside single-quoted SQL literals. Nothing and DBNull become
    ''' "", and anything else goes through CStr with each ' doubled. Example: O'Brien becomes
    ''' O''Brien, which the database reads back as O'Brien. A value CStr cannot convert throws to
    ''' the caller's Try.
    ''' </summary>
    Private Function sql_texto(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
        Return CStr(valor).Replace("'", "''")
    End Function
End Module
