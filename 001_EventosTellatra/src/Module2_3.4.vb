Partial Module Module2_3
    Private Sub verifica_group_sms_mail_notify(ByVal array_sms_msj_whats_mail As Object())
        ' The caller packs the event into a 14-element array in a fixed order: account, account
        ' name, partition, type, priority code, code, description, partition number, ip, customer
        ' name, customer address, customer phone, gps id and origin. Each index must stay in step
        ' with whoever builds the array. Every element is read as Object, and texto_sql handles
        ' Nothing and DBNull when each one is written to SQL.
        Dim cid As Object = array_sms_msj_whats_mail(0) ' cuenta, 
        Dim nom_cuenta As Object = array_sms_msj_whats_mail(1)
        Dim particion As Object = array_sms_msj_whats_mail(2)
        Dim tipo As Object = array_sms_msj_whats_mail(3)
        Dim p_codigo As Object = array_sms_msj_whats_mail(4)
        Dim codigo As Object = array_sms_msj_whats_mail(5)
        Dim descrip As Object = array_sms_msj_whats_mail(6)
        Dim npartition As Object = array_sms_msj_whats_mail(7)
        Dim ip As Object = array_sms_msj_whats_mail(8)
        Dim cust_name As Object = array_sms_msj_whats_mail(9)
        Dim cust_address As Object = array_sms_msj_whats_mail(10)
        Dim cust_phone As Object = array_sms_msj_whats_mail(11)
        Dim id_gps As Object = array_sms_msj_whats_mail(12)
        Dim origen As Object = array_sms_msj_whats_mail(13)
        Dim rst As ADODB.Recordset
        Dim rst1 As ADODB.Recordset, rst2 As ADODB.Recordset, rst3 As ADODB.Recordset, rst4 As ADODB.Recordset, rst5 As ADODB.Recordset, rst6 As ADODB.Recordset
        ' The camera snapshot below depends on element 11 (cust_phone), not on id_gps. id_gps is
        ' only passed along to the snapshot thread.
        Dim id_gps1 As Object = cust_phone
        Try
            Dim latLon As String = ""
            Dim LinkmapGoogle As String = ""
            ' Both the link and latLon start empty. If the account has no cliente row and no
            ' customer name or address, every queued row gets an empty url.
            Dim rst_google As New ADODB.Recordset
            rst_google.Open("Select cuenta,nombre,maps_google from cliente where cuenta = '" & texto_sql(cid) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rst_google.EOF Then
                If Not IsDBNull(rst_google.Fields("maps_google").Value) Then
                    If Not rst_google.Fields("maps_google").Value.ToString = "" Then
                        ' The link is built only when maps_google is neither DBNull nor an empty
                        ' string. Uri.EscapeDataString percent-encodes reserved characters, so a
                        ' comma in the stored value becomes %2C.
                        latLon = borra_space(rst_google.Fields("maps_google").Value.ToString)
                        LinkmapGoogle = "https://www.google.com/maps?q=" & Uri.EscapeDataString(latLon).ToString
                    End If
                End If
            End If
            rst_google.Close()
            rst_google = Nothing
            ' When both customer name and address are non-empty, they replace any link taken from
            ' cliente. They are joined with a comma before borra_space and escaping, so name "A"
            ' and address "B" give q=A%2CB.
            If cust_name <> "" And cust_address <> "" Then
                latLon = borra_space(cust_name & "," & cust_address)
                LinkmapGoogle = "https://www.google.com/maps?q=" & Uri.EscapeDataString(latLon).ToString
            End If
            Dim nom_archivo_camera = ""
            ' The file name takes the pattern account-yyyy-MM-ddHH-mm-ss.jpg, with no separator
            ' between date and time. Account 1234 gives 1234-yyyy-MM-ddHH-mm-ss.jpg. If fecha_mon
            ' or hora_mon cannot be parsed, DateTime.Parse throws to the outer Catch and no
            ' notification is queued.
            If id_gps1 <> "" Then
                Dim nfecha As String = Format(DateTime.Parse(fecha_mon), "yyyy-MM-dd")
                Dim nhora As String = Format(DateTime.Parse(hora_mon), "HH-mm-ss")
                nom_archivo_camera = cid & "-" & nfecha & nhora & ".jpg"
                Dim url_file As String = Environ("systemdrive") & "/sitios/tellatra/images/" & nom_archivo_camera
                ' The array gives grabar_file_url the full disk path under the system drive, the
                ' phone value, the gps id, the origin and a trailing Nothing slot. The row inserts
                ' keep only the relative /images/ name.
                Dim array_img As String() = {url_file, id_gps1, id_gps, origen, Nothing}
                ' The snapshot runs on a background thread, so the queue inserts below do not wait
                ' for it, and the thread does not keep the service process alive. Each call
                ' overwrites the module-level thread_url_cam_m3 reference.
                thread_url_cam_m3 = New Threading.Thread(AddressOf grabar_file_url)
                thread_url_cam_m3.IsBackground = True
                thread_url_cam_m3.Start(array_img)
            End If

            ' The account e-mail block has its own Try. If it fails, the exception is logged and
            ' the method still goes on to SMS, messaging and groups.
            Try
                rst1 = New ADODB.Recordset
                rst1.Open("select * from correos_conf where cuenta = '" & texto_sql(cid) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Do While rst1.EOF = False
                    rst = New ADODB.Recordset
                    ' A configured mail contact only receives this event if correos_tipo holds a
                    ' row with the same account, that contact's id and the event type. An empty
                    ' result skips the contact.
                    rst.Open("select * from correos_tipo where cuenta = '" & texto_sql(cid) & "' and id_mail = '" & texto_sql(rst1.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rst.EOF = False Then
                        ' The e-mail is only queued as a correos row here, one per matching
                        ' contact, for another part of the service to send. url_cam is always
                        ' prefixed with /images/, so when no snapshot was started the column holds
                        ' just /images/.
                        dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & texto_sql(cid) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(p_codigo) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip) & "','" & texto_sql(npartition) & "','" & texto_sql(LinkmapGoogle) & "','" & texto_sql(rst1.Fields("mail").Value.ToString) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & "/images/" & texto_sql(nom_archivo_camera) & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                    End If
                    rst.Close()
                    rst1.MoveNext()
                Loop
                rst1.Close()
                rst1 = Nothing

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.3 - verifica_group_sms_mail_notify Correo" & cid & " - " & nom_cuenta & " num_part: " & npartition & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                If rst IsNot Nothing AndAlso rst.State > 0 Then rst.Close()
                If rst1 IsNot Nothing AndAlso rst1.State > 0 Then rst1.Close()
            End Try


            ' Like the e-mail block, the account SMS loop has its own Try. An exception here is
            ' logged, and messaging and group processing still run for this event.
            Try
            rst2 = New ADODB.Recordset
            rst2.Open("select * from sms_msj_conf where cuenta = '" & texto_sql(cid) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While rst2.EOF = False
                rst3 = New ADODB.Recordset
                rst3.Open("select * from sms_msj_tipo where cuenta = '" & texto_sql(cid) & "' and id_sms = '" & texto_sql(rst2.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rst3.EOF = False Then

                    ' sms_msj is called once per matching contact, with that contact's num_sms and
                    ' puerto and the same map link as the other channels.
                    sms_msj(cid, nom_cuenta, particion, tipo, p_codigo, codigo, descrip, npartition, rst2.Fields("num_sms").Value.ToString, rst2.Fields("puerto").Value.ToString, LinkmapGoogle)
                End If
                rst3.Close()
                rst2.MoveNext()
            Loop
            rst2.Close()
            rst2 = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.3 - verifica_group_sms_mail_notify SMS" & cid & " - " & nom_cuenta & " num_part: " & npartition & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                If rst3 IsNot Nothing AndAlso rst3.State > 0 Then rst3.Close()
                If rst2 IsNot Nothing AndAlso rst2.State > 0 Then rst2.Close()
            End Try
            Try
                rst4 = New ADODB.Recordset
                rst4.Open("select * from whats_msj_conf where cuenta = '" & texto_sql(cid) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                Do While rst4.EOF = False
                    ' servicename1 is recomputed for each contact. The WhatsApp check runs last,
                    ' so when both flags are "True" the service is Whatsapp. When neither is
                    ' exactly the string "True", an empty service is stored.
                    Dim servicename1 As String = ""
                    If Not IsDBNull(rst4.Fields("send_telegram").Value) Then
                        If Not rst4.Fields("send_telegram").Value.ToString = "" Then
                            If rst4.Fields("send_telegram").Value.ToString = "True" Then
                                servicename1 = "Telegram"
                            End If
                        End If
                    End If
                    If Not IsDBNull(rst4.Fields("send_whatsapp").Value) Then
                        If Not rst4.Fields("send_whatsapp").Value.ToString = "" Then
                            If rst4.Fields("send_whatsapp").Value.ToString = "True" Then
                                servicename1 = "Whatsapp"
                            End If
                        End If
                    End If
                    ' Each contact row has its own Try, so a failed type lookup is logged and the
                    ' loop moves on to the next contact.
                    Try

                        rst5 = New ADODB.Recordset
                        rst5.Open("select * from whats_msj_tipo where cuenta = '" & texto_sql(cid) & "' and id_sms = '" & texto_sql(rst4.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rst5.EOF = False Then
                            ' This inner Try keeps a failed insert from skipping carga_db_app.
                            ' That call still runs for the matching contact.
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & texto_sql(cid) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(p_codigo) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip) & "','" & texto_sql(npartition) & "','" & texto_sql(LinkmapGoogle) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & texto_sql(rst4.Fields("num_sms").Value.ToString) & "','" & texto_sql(servicename1) & "','" & "/images/" & texto_sql(nom_archivo_camera) & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servidor - Module2.3 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cid & " - " & nom_cuenta & " num_part: " & npartition & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                            End Try
                            ' carga_db_app runs once per matching messaging contact. With two
                            ' matching contacts it is called twice for the same event.
                            carga_db_app(codigo, descrip, cid, nom_cuenta, npartition, particion, tipo)
                        End If
                        rst5.Close()

                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.3 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cid & " - " & nom_cuenta & " num_part: " & npartition & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    End Try
                    rst4.MoveNext()
                Loop
                rst4.Close()
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.3 - verifica_group_sms_mail_notify Whats" & cid & " - " & nom_cuenta & " num_part: " & npartition & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                ' This failure is written both to errors_log and to the Windows event log through
                ' eventlog_control.
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " & ex.Message)
            End Try

            '=======================Se agrego grupo
            rst = New ADODB.Recordset
            ' Groups come from a join: grupos1 links the account, through cuenta_mst, to grupos
            ' rows by id. Group channel settings are then looked up by the group's nombre, not its
            ' id. An account in several groups is processed once per group, and rst is reused here
            ' after its earlier use as the e-mail type lookup.
            rst.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & texto_sql(cid) & "' and grupos1.id_grupo =  grupos.id", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While rst.EOF = False
                Try

                    rst1 = New ADODB.Recordset
                    ' Each group repeats the account-level pattern, with contact config plus a
                    ' per-type filter keyed by group name. These rows are not de-duplicated
                    ' against the account-level ones, so an address configured in both places is
                    ' queued twice.
                    rst1.Open("select * from correos_group_conf where grupo = '" & texto_sql(rst.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rst1.EOF = False
                        rst2 = New ADODB.Recordset
                        rst2.Open("select * from correos_group_tipo where grupo = '" & texto_sql(rst.Fields("nombre").Value.ToString) & "' and id_mail = '" & texto_sql(rst1.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rst2.EOF = False Then
                            ' Group e-mails are stored under the triggering account's cid and
                            ' name, not the group's, so they look like account-level rows.
                            dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & texto_sql(cid) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(p_codigo) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip) & "','" & texto_sql(npartition) & "','" & texto_sql(LinkmapGoogle) & "','" & texto_sql(rst1.Fields("mail").Value.ToString) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & "/images/" & texto_sql(nom_archivo_camera) & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                        End If
                        rst2.Close()
                        rst1.MoveNext()
                    Loop
                    rst1.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - verifica_group_sms_mail_notify - grupo correo" & cid & " - " & nom_cuenta & " num_part: " & npartition & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rst2 IsNot Nothing AndAlso rst2.State > 0 Then rst2.Close()
                    If rst1 IsNot Nothing AndAlso rst1.State > 0 Then rst1.Close()
                End Try
                ' The three group channels each have their own Try. A failing e-mail lookup for a
                ' group does not stop its SMS or messaging contacts.
                Try

                    rst3 = New ADODB.Recordset
                    rst3.Open("select * from sms_msj_group_conf where grupo = '" & texto_sql(rst.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rst3.EOF = False
                        rst4 = New ADODB.Recordset
                        rst4.Open("select * from sms_msj_group_tipo where grupo = '" & texto_sql(rst.Fields("nombre").Value.ToString) & "' and id_sms = '" & texto_sql(rst3.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rst4.EOF = False Then
                            ' Group SMS goes through the same sms_msj call as the account
                            ' contacts, using the group contact's num_sms and puerto.
                            sms_msj(cid, nom_cuenta, particion, tipo, p_codigo, codigo, descrip, npartition, rst3.Fields("num_sms").Value.ToString, rst3.Fields("puerto").Value.ToString, LinkmapGoogle)

                        End If
                        rst4.Close()
                        rst3.MoveNext()
                    Loop
                    rst3.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - verifica_group_sms_mail_notify - grupo sms" & cid & " - " & nom_cuenta & " num_part: " & npartition & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rst4 IsNot Nothing AndAlso rst4.State > 0 Then rst4.Close()
                    If rst3 IsNot Nothing AndAlso rst3.State > 0 Then rst3.Close()
                End Try

                Try

                    rst5 = New ADODB.Recordset
                    rst5.Open("select * from whats_msj_group_conf where grupo = '" & texto_sql(rst.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    Do While rst5.EOF = False
                        ' The same rule applies as for account contacts: WhatsApp overrides
                        ' Telegram, and with neither flag the service is empty.
                        Dim servicename1 As String = ""
                        If Not IsDBNull(rst5.Fields("send_telegram").Value) Then
                            If Not rst5.Fields("send_telegram").Value.ToString = "" Then
                                If rst5.Fields("send_telegram").Value.ToString = "True" Then
                                    servicename1 = "Telegram"
                                End If
                            End If
                        End If
                        If Not IsDBNull(rst5.Fields("send_whatsapp").Value) Then
                            If Not rst5.Fields("send_whatsapp").Value.ToString = "" Then
                                If rst5.Fields("send_whatsapp").Value.ToString = "True" Then
                                    servicename1 = "Whatsapp"
                                End If
                            End If
                        End If
                        rst6 = New ADODB.Recordset
                        rst6.Open("select * from whats_msj_group_tipo where grupo = '" & texto_sql(rst.Fields("nombre").Value.ToString) & "' and id_sms = '" & texto_sql(rst5.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If rst6.EOF = False Then
                            ' As in the account path, this insert has its own Try. If it fails, the
                            ' error is logged, and carga_db_app and the remaining contacts of this
                            ' group still run.
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & texto_sql(cid) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(p_codigo) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip) & "','" & texto_sql(npartition) & "','" & texto_sql(LinkmapGoogle) & "','" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & texto_sql(rst5.Fields("num_sms").Value.ToString) & "','" & texto_sql(servicename1) & "','" & "/images/" & texto_sql(nom_archivo_camera) & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.3 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cid & " - " & nom_cuenta & " num_part: " & npartition & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                            End Try
                            carga_db_app(codigo, descrip, cid, nom_cuenta, npartition, particion, tipo)
                        End If
                        rst6.Close()
                        rst5.MoveNext()
                    Loop
                    rst5.Close()
                    rst5 = Nothing
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - verifica_group_sms_mail_notify - grupo whats" & cid & " - " & nom_cuenta & " num_part: " & npartition & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                    If rst6 IsNot Nothing AndAlso rst6.State > 0 Then rst6.Close()
                    If rst5 IsNot Nothing AndAlso rst5.State > 0 Then rst5.Close()
                End Try
                ' MoveNext sits outside the three Try blocks, so the loop advances to the next
                ' group even after a channel fails.
                rst.MoveNext()
            Loop
            rst.Close()
            rst = Nothing
        Catch ex As Exception
            ' Err.Clear resets the VB Err object. The message is logged together with the account
            ' and event fields, so the failing event can be identified.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - verifica_group_sms_mail_notify" & cid & " - " & nom_cuenta & " num_part: " & npartition & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
        End Try
    End Sub

    ''' <summary>
    ''' texto_sql maps Nothing and DBNull to an empty string. Otherwise it applies CStr and doubles
    ''' each single quote, so it's becomes it''s inside the quoted SQL literals above. A value that
    ''' CStr cannot convert throws, and that exception goes to the caller's Catch.
    ''' </summary>
    Private Function texto_sql(ByVal valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
        Return Replace(CStr(valor), "'", "''")
    End Function

End Module
