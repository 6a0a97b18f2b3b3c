' Sends one alarm event to every notification recipient set up for its account, and to every group
' that lists the account. Email and WhatsApp/Telegram messages are queued as rows in the correos
' and whats_msj tables, and SMS goes through sms_msj. A map URL and an image file name are worked
' out first, so each queued row can carry them while grabar_file_url runs on a background thread.
' Each channel, at account level and then per group, has its own Try, so a failure in one is
' logged and the others still run. comillas_sql quotes every value placed into the SQL text.
Imports System.Threading
Imports ADODB

Partial Module Module2_5
    ''' <summary>
    ''' The caller packs the event into a fixed-position array of at least 14 elements, read by
    ''' index below. These reads sit before the Try, so a shorter array raises to the caller instead
    ''' of being logged here.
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
        Dim hora_rec As Object = array_sms_msj_whats_mail(8)
        Dim pto_panico As Object = array_sms_msj_whats_mail(9)
        Dim ubic_pto_panico As Object = array_sms_msj_whats_mail(10)
        Dim mensaje As Object = array_sms_msj_whats_mail(11)
        Dim type_event As Object = array_sms_msj_whats_mail(12)
        Dim desc_event As Object = array_sms_msj_whats_mail(13)
        Dim rs As Recordset
        Dim rs1 As Recordset
        Dim rs2 As Recordset
        Dim rs3 As Recordset
        Dim rs4 As Recordset
        Dim rs5 As Recordset
        Dim rs8 As Recordset
        ' The message element is the input given to grabar_file_url. When it is empty, no thread
        ' starts and nom_img stays "", so every queued row gets url_cam "/images/" with no file
        ' name.
        Dim maps_cli As Object = mensaje
        Try
            Dim ubi_google_maps_evento As String = ""
            Dim google_maps_url As String = ""
            Dim rs9 As New Recordset
            ' Only the first matching client row is read. With no row, or a null or empty
            ' maps_google, both map strings stay "" and the rows store an empty url.
            rs9.Open("Select cuenta,nombre,maps_google from cliente where cuenta = '" & comillas_sql(cuenta) & "'", dbs)
            If rs9.EOF = False Then
                If IsDBNull(rs9.Fields("maps_google").Value) = False Then
                    If rs9.Fields("maps_google").Value.ToString <> "" Then
                        ubi_google_maps_evento = borra_space(rs9.Fields("maps_google").Value.ToString)
                        ' The stored position goes through borra_space and Uri.EscapeDataString
                        ' before it is appended as the q parameter, so reserved characters in it
                        ' cannot break the URL.
                        google_maps_url = "https://www.google.com/maps?q=" & System.Uri.EscapeDataString(ubi_google_maps_evento).ToString
                    End If
                End If

            End If
            rs9.Close()
            rs9 = Nothing

            ' When the event carries both panic-point parts, they replace the client's stored
            ' position. For example, "19.4" and "-99.1" are joined as "19.4,-99.1" before
            ' borra_space and escaping. If either part is empty, the client position is kept.
            If pto_panico <> "" And ubic_pto_panico <> "" Then
                ubi_google_maps_evento = borra_space(pto_panico & "," & ubic_pto_panico)
                google_maps_url = "https://www.google.com/maps?q=" & System.Uri.EscapeDataString(ubi_google_maps_evento).ToString
            End If


            Dim nom_img As String = ""
            Dim url_img_graba As String
            Dim array_cam_url As String()
            If maps_cli <> "" Then
                ' fecha_mon and hora_mon are module-level values shared with the rest of the
                ' module. If either fails to parse, control jumps to the outer Catch and no
                ' notification of any kind is queued for this event.
                Dim fecha As String = Format(DateTime.Parse(fecha_mon), "yyyy-MM-dd")
                Dim hora As String = Format(DateTime.Parse(hora_mon), "HH-mm-ss")
                ' With account "1001", the name becomes "1001-" followed by yyyy-MM-dd and then
                ' HH-mm-ss with no separator between them, plus ".jpg". The same name is written
                ' into every queued row as "/images/" plus the name.
                nom_img = cuenta & "-" & fecha & hora & ".jpg"
                url_img_graba = Environ("systemdrive") & "/sitios/tellatra/images/" & nom_img
                ' Slot 0 is the local path to save to, slot 1 is the message, and slots 2 and 3
                ' are the event type and description. They are handed to grabar_file_url as its
                ' single thread argument.
                ReDim array_cam_url(4)
                array_cam_url(0) = url_img_graba
                array_cam_url(1) = maps_cli
                array_cam_url(2) = type_event
                array_cam_url(3) = desc_event
                ' The thread is stored in the module field and is not waited on, so the rows below
                ' can be inserted before the image exists. As a background thread, it does not
                ' keep the process alive on shutdown.
                thread_url_cam_m5 = New Thread(AddressOf grabar_file_url)
                thread_url_cam_m5.IsBackground = True
                thread_url_cam_m5.Start(array_cam_url)
            End If
            Try
                rs = New Recordset
                ' Every configured email row for the account is checked against correos_tipo on
                ' its id and the event tipo. Each match queues one correos row addressed to that
                ' row's mail, so several matching addresses give several rows.
                rs.Open("select * from correos_conf where cuenta = '" & comillas_sql(cuenta) & "'", dbs)
                Do Until rs.EOF
                    rs1 = New Recordset
                    rs1.Open("select * from correos_tipo where cuenta = '" & comillas_sql(cuenta) & "' and id_mail = '" & comillas_sql(rs.Fields("id").Value.ToString) & "' and tipo = '" & comillas_sql(tipo) & "'", dbs)
                    If rs1.EOF = False Then
                        ' prioridad, codigo and the rest are copied from the event. fecha and hora
                        ' come from the shared module values, not from hora_rec.
                        dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & comillas_sql(cuenta) & "','" & comillas_sql(nom_cuenta) & "','" & comillas_sql(particion) & "','" & comillas_sql(tipo) & "','" & comillas_sql(prioridad) & "','" & comillas_sql(codigo) & "','" & comillas_sql(descripcion) & "','" & comillas_sql(num_part) & "','" & comillas_sql(google_maps_url) & "','" & comillas_sql(rs.Fields("mail").Value.ToString) & "','" & comillas_sql(fecha_mon) & "','" & comillas_sql(hora_mon) & "','" & "/images/" & comillas_sql(nom_img) & "')")
                    End If
                    rs1.Close()
                    rs.MoveNext()
                Loop
                rs.Close()
                rs = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.5 - verifica_group_sms_mail_notify Correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                ' State above zero means the recordset is still open. Only open recordsets are
                ' closed here, so a failure before or after Open does not throw again inside the
                ' handler.
                If rs1 IsNot Nothing AndAlso rs1.State > 0 Then rs1.Close()
                If rs IsNot Nothing AndAlso rs.State > 0 Then rs.Close()
            End Try
            ' The account-level SMS step has its own Try. A failure here is logged, and WhatsApp
            ' and every group notification still run.
            Try
            rs2 = New Recordset
            ' Same match as email, keyed on id_sms. Each match calls sms_msj with that entry's
            ' number and port and the map URL, once per matching entry.
            rs2.Open("select * from sms_msj_conf where cuenta = '" & comillas_sql(cuenta) & "'", dbs)
            Do Until rs2.EOF
                rs3 = New Recordset
                rs3.Open("select * from sms_msj_tipo where cuenta = '" & comillas_sql(cuenta) & "' and id_sms = '" & comillas_sql(rs2.Fields("id").Value.ToString) & "' and tipo = '" & comillas_sql(tipo) & "'", dbs)
                If rs3.EOF = False Then
                    sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, rs2.Fields("num_sms").Value.ToString, rs2.Fields("puerto").Value.ToString, google_maps_url)
                End If
                rs3.Close()
                rs2.MoveNext()
            Loop
            rs2.Close()
            rs2 = Nothing
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.5 - verifica_group_sms_mail_notify SMS" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                If rs3 IsNot Nothing AndAlso rs3.State > 0 Then rs3.Close()
                If rs2 IsNot Nothing AndAlso rs2.State > 0 Then rs2.Close()
            End Try

            Try
                rs4 = New Recordset
                ' Each WhatsApp/Telegram entry is matched on its id against whats_msj_tipo (column
                ' id_sms) and the event tipo. Each match queues one whats_msj row for its num_sms.
                rs4.Open("select * from whats_msj_conf where cuenta = '" & comillas_sql(cuenta) & "'", dbs)
                Do Until rs4.EOF
                    ' A flag counts only when its text is exactly "True". send_whatsapp is checked
                    ' second, so with both flags set service is "Whatsapp", and with neither it is
                    ' "".
                    Dim service As String = ""
                    If IsDBNull(rs4.Fields("send_telegram").Value) = False Then
                        If rs4.Fields("send_telegram").Value.ToString <> "" Then
                            If rs4.Fields("send_telegram").Value.ToString = "True" Then
                                service = "Telegram"
                            End If
                        End If
                    End If
                    If IsDBNull(rs4.Fields("send_whatsapp").Value) = False Then
                        If rs4.Fields("send_whatsapp").Value.ToString <> "" Then
                            If rs4.Fields("send_whatsapp").Value.ToString = "True" Then
                                service = "Whatsapp"
                            End If
                        End If
                    End If
                    ' This inner Try makes a failed type lookup skip only the current entry.
                    ' MoveNext still runs and the rest of the entries are handled.
                    Try
                        rs5 = New Recordset
                        rs5.Open("select * from whats_msj_tipo where cuenta = '" & comillas_sql(cuenta) & "' and id_sms = '" & comillas_sql(rs4.Fields("id").Value.ToString) & "' and tipo = '" & comillas_sql(tipo) & "'", dbs)
                        If rs5.EOF = False Then
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & comillas_sql(cuenta) & "','" & comillas_sql(nom_cuenta) & "','" & comillas_sql(particion) & "','" & comillas_sql(tipo) & "','" & comillas_sql(prioridad) & "','" & comillas_sql(codigo) & "','" & comillas_sql(descripcion) & "','" & comillas_sql(num_part) & "','" & comillas_sql(google_maps_url) & "','" & comillas_sql(fecha_mon) & "','" & comillas_sql(hora_mon) & "','" & comillas_sql(rs4.Fields("num_sms").Value.ToString) & "','" & comillas_sql(service) & "','" & "/images/" & comillas_sql(nom_img) & "')")
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servidor - Module2.5 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                            End Try
                            ' carga_db_app runs for each matching entry even when the insert above
                            ' failed, because the insert's own Catch only logs.
                            carga_db_app(codigo, descripcion, cuenta, nom_cuenta, num_part, particion, tipo)
                        End If
                        rs5.Close()

                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.5 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    End Try
                    rs4.MoveNext()
                Loop
                rs4.Close()
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.5 - verifica_group_sms_mail_notify Whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                ' Only a failure in this outer WhatsApp block is also written to the event log, as
                ' well as through errors_log.
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " & ex.Message)
            End Try

            rs8 = New Recordset
            ' Finds every group whose grupos1 rows list this account as cuenta_mst. The group
            ' name, not its id, then keys the group tables below. This loop has no Try of its own,
            ' so a failure in Open or MoveNext ends every remaining group through the outer Catch.
            rs8.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & comillas_sql(cuenta) & "' and grupos1.id_grupo =  grupos.id", dbs)
            Do Until rs8.EOF
                ' Each channel for each group has its own Try. A failure in one group's email step
                ' still lets that group's SMS and WhatsApp steps, and the later groups, run.
                Try
                    rs = New Recordset
                    rs.Open("select * from correos_group_conf where grupo = '" & comillas_sql(rs8.Fields("nombre").Value.ToString) & "'", dbs)
                    Do Until rs.EOF
                        rs1 = New Recordset
                        rs1.Open("select * from correos_group_tipo where grupo = '" & comillas_sql(rs8.Fields("nombre").Value.ToString) & "' and id_mail = '" & comillas_sql(rs.Fields("id").Value.ToString) & "' and tipo = '" & comillas_sql(tipo) & "'", dbs)
                        If rs1.EOF = False Then
                            ' Group recipients get the same row as account recipients. cuenta is
                            ' still the event's account, not the group, and only mail differs.
                            dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES ('" & comillas_sql(cuenta) & "','" & comillas_sql(nom_cuenta) & "','" & comillas_sql(particion) & "','" & comillas_sql(tipo) & "','" & comillas_sql(prioridad) & "','" & comillas_sql(codigo) & "','" & comillas_sql(descripcion) & "','" & comillas_sql(num_part) & "','" & comillas_sql(google_maps_url) & "','" & comillas_sql(rs.Fields("mail").Value.ToString) & "','" & comillas_sql(fecha_mon) & "','" & comillas_sql(hora_mon) & "','" & "/images/" & comillas_sql(nom_img) & "')")
                        End If
                        rs1.Close()
                        rs.MoveNext()
                    Loop
                    rs.Close()

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - verifica_group_sms_mail_notify - grupo correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rs1 IsNot Nothing AndAlso rs1.State > 0 Then rs1.Close()
                    If rs IsNot Nothing AndAlso rs.State > 0 Then rs.Close()
                End Try

                Try
                    rs2 = New Recordset
                    rs2.Open("select * from sms_msj_group_conf where grupo = '" & comillas_sql(rs8.Fields("nombre").Value.ToString) & "'", dbs)
                    Do Until rs2.EOF
                        rs3 = New Recordset
                        rs3.Open("select * from sms_msj_group_tipo where grupo = '" & comillas_sql(rs8.Fields("nombre").Value.ToString) & "' and id_sms = '" & comillas_sql(rs2.Fields("id").Value.ToString) & "' and tipo = '" & comillas_sql(tipo) & "'", dbs)
                        If rs3.EOF = False Then
                            sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, rs2.Fields("num_sms").Value.ToString, rs2.Fields("puerto").Value.ToString, google_maps_url)
                        End If
                        rs3.Close()
                        rs2.MoveNext()
                    Loop
                    rs2.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - verifica_group_sms_mail_notify - grupo sms" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rs3 IsNot Nothing AndAlso rs3.State > 0 Then rs3.Close()
                    If rs2 IsNot Nothing AndAlso rs2.State > 0 Then rs2.Close()
                End Try

                Try
                    rs4 = New Recordset
                    rs4.Open("select * from whats_msj_group_conf where grupo = '" & comillas_sql(rs8.Fields("nombre").Value.ToString) & "'", dbs)
                    Do Until rs4.EOF
                        Dim service As String = ""
                        If IsDBNull(rs4.Fields("send_telegram").Value) = False Then
                            If rs4.Fields("send_telegram").Value.ToString <> "" Then
                                If rs4.Fields("send_telegram").Value.ToString = "True" Then
                                    service = "Telegram"
                                End If
                            End If
                        End If
                        If IsDBNull(rs4.Fields("send_whatsapp").Value) = False Then
                            If rs4.Fields("send_whatsapp").Value.ToString <> "" Then
                                If rs4.Fields("send_whatsapp").Value.ToString = "True" Then
                                    service = "Whatsapp"
                                End If
                            End If
                        End If

                        ' Unlike the account-level branch, the type lookup here has no inner Try.
                        ' A failure in it ends this group's remaining WhatsApp entries through the
                        ' Catch below, though the next group is still handled.
                        rs5 = New Recordset
                        rs5.Open("select * from whats_msj_group_tipo where grupo = '" & comillas_sql(rs8.Fields("nombre").Value.ToString) & "' and id_sms = '" & comillas_sql(rs4.Fields("id").Value.ToString) & "' and tipo = '" & comillas_sql(tipo) & "'", dbs)
                        If rs5.EOF = False Then
                            ' As in the account-level branch, this insert has its own Try. A
                            ' failure is logged, and carga_db_app and the remaining entries for
                            ' this group still run.
                            Try
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES ('" & comillas_sql(cuenta) & "','" & comillas_sql(nom_cuenta) & "','" & comillas_sql(particion) & "','" & comillas_sql(tipo) & "','" & comillas_sql(prioridad) & "','" & comillas_sql(codigo) & "','" & comillas_sql(descripcion) & "','" & comillas_sql(num_part) & "','" & comillas_sql(google_maps_url) & "','" & comillas_sql(fecha_mon) & "','" & comillas_sql(hora_mon) & "','" & comillas_sql(rs4.Fields("num_sms").Value.ToString) & "','" & comillas_sql(service) & "','" & "/images/" & comillas_sql(nom_img) & "')")
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                            End Try
                            carga_db_app(codigo, descripcion, cuenta, nom_cuenta, num_part, particion, tipo)
                        End If
                        rs5.Close()

                        rs4.MoveNext()
                    Loop
                    rs4.Close()
                    rs4 = Nothing

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - verifica_group_sms_mail_notify - grupo whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
                    If rs5 IsNot Nothing AndAlso rs5.State > 0 Then rs5.Close()
                    If rs4 IsNot Nothing AndAlso rs4.State > 0 Then rs4.Close()
                End Try

                ' The group recordsets rs through rs5 are reopened on each pass. They reuse the
                ' variables from the account-level steps, and this is why each Catch checks State
                ' before closing.
                rs8.MoveNext()
            Loop
            rs8.Close()
            rs8 = Nothing

        Catch ex As Exception
            ' Reached by a failed client lookup, a date parse error or a failure in the group
            ' query loop. Everything after the failing step is skipped for this event.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - verifica_group_sms_mail_notify" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
        End Try
    End Sub

    ''' <summary>
    ''' Makes a value safe to place inside single-quoted SQL text. A database null becomes "", and
    ''' any other value is turned into a string with each single quote doubled, so "O'Brien" becomes
    ''' "O''Brien".
    ''' </summary>
    Private Function comillas_sql(ByVal valor As Object) As String
        If IsDBNull(valor) Then Return ""
        Return Replace(CStr(valor), "'", "''")
    End Function

End Module
