Imports ADODB


Partial Module Module2_1

    
    ''' <summary>
    ''' Records every notification configured for one event. It reads the site location and starts
    ''' the camera snapshot download. It then inserts e-mail rows and WhatsApp/Telegram rows and
    ''' calls sms_msj for the account's own settings, and repeats those three channels for each
    ''' group the account belongs to. Nothing is sent here directly: rows land in correos and
    ''' whats_msj. The event date and time come from the module values fecha_mon and hora_mon, not
    ''' from the array.
    ''' </summary>
    Private Sub verifica_group_sms_mail_notify(ByVal array_sms_msj_whats_mail As Object())

        ' The caller must supply at least fourteen slots in this fixed order. A shorter array
        ' throws here, before the Try, so the exception reaches the caller instead of errors_log.
        Dim cuenta_tsk = array_sms_msj_whats_mail(0)
        Dim nom_ct_tsk As Object = array_sms_msj_whats_mail(1)
        Dim part_final_tsk As Object = array_sms_msj_whats_mail(2)
        Dim tipo_tsk As Object = array_sms_msj_whats_mail(3)
        Dim num_evt_tsk As Object = array_sms_msj_whats_mail(4)
        Dim cod_cod_tsk As Object = array_sms_msj_whats_mail(5)
        Dim descrip_tsk As Object = array_sms_msj_whats_mail(6)
        Dim part_tsk As Object = array_sms_msj_whats_mail(7)
        Dim url As Object = array_sms_msj_whats_mail(8)
        Dim ss1_tsk As Object = array_sms_msj_whats_mail(9)
        Dim ss2_tsk As Object = array_sms_msj_whats_mail(10)
        Dim mon_url_mst_tsk As Object = array_sms_msj_whats_mail(11)
        Dim user_mst_tsk As Object = array_sms_msj_whats_mail(12)
        Dim pass_mst_tsk As Object = array_sms_msj_whats_mail(13)

        Dim mon_url_tsk = mon_url_mst_tsk

        Try


            ' Both stay empty when no location is known, so the url column of every row then holds
            ' an empty string.
            Dim maps_google As String = ""
            Dim link_maps As String = ""

            Dim rec011 As New Recordset


            ' The same dynamic, read-only cursor is used for every query in this method; only the
            ' first matching client row is read.
            rec011.Open(crea_comando_param("Select cuenta,nombre,maps_google from cliente where cuenta = ?", cuenta_tsk), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rec011.EOF Then
                ' The link is built only from a non-null, non-empty maps_google value, passed
                ' through borra_space and then Uri.EscapeDataString, so a comma in it becomes %2C
                ' in the query string.
                If Not IsDBNull(rec011.Fields("maps_google").Value) Then
                    If rec011.Fields("maps_google").Value.ToString <> "" Then
                        maps_google = borra_space(rec011.Fields("maps_google").Value.ToString)
                        link_maps = "https://www.google.com/maps?q=" + Uri.EscapeDataString(maps_google).ToString
                    End If
                End If
            End If
            rec011.Close()
            rec011 = Nothing

            ' Coordinates carried by the event take precedence over the client's stored location:
            ' when both are non-empty they replace the link. For example "-34.6" and "-58.4" join
            ' to "-34.6,-58.4", which escapes to "-34.6%2C-58.4".
            If ss1_tsk <> "" And ss2_tsk <> "" Then
                maps_google = borra_space(ss1_tsk & "," & ss2_tsk)
                link_maps = "https://www.google.com/maps?q=" + Uri.EscapeDataString(maps_google).ToString
            End If


            Dim filename_img_url = ""
            ' An empty camera URL skips the snapshot and leaves filename_img_url empty, so the
            ' url_cam column in every row is then just "/images/".
            If mon_url_tsk <> "" Then
                ' Date.Parse throws on an unparseable fecha_mon or hora_mon, which jumps to the
                ' outer Catch and skips every notification for this event.
                Dim mon_fecha = Format(Date.Parse(fecha_mon), "yyyy-MM-dd")
                Dim mon_hora = Format(Date.Parse(hora_mon), "HH-mm-ss")
                ' The name is the account, a hyphen, yyyy-MM-dd and then HH-mm-ss with no
                ' separator between date and time. Two events for one account in the same second
                ' therefore share a file name.
                filename_img_url = cuenta_tsk & "-" & mon_fecha & mon_hora & ".jpg"
                Dim filename_if_url = Environ("systemdrive") + "/sitios/tellatra/images/" + filename_img_url

                Dim args_url(4) As String
                args_url(0) = filename_if_url
                args_url(1) = mon_url_tsk
                args_url(2) = user_mst_tsk
                args_url(3) = pass_mst_tsk
                ' The download runs on a thread that is started and never joined, so the rows
                ' below are inserted while the file may not exist yet. As a background thread it
                ' does not keep the process alive, and the module field is overwritten by each
                ' call.
                thread_url_cam_m1 = New Threading.Thread(AddressOf grabar_file_url)
                thread_url_cam_m1.IsBackground = True
                thread_url_cam_m1.Start(args_url)
            End If


            ' E-mail rows have their own Try, so a failure here is logged and the SMS and
            ' messaging steps still run.
            Try
                Dim rec02 As New Recordset
                ' Each correos_conf row is one address. It gets a row only when correos_tipo links
                ' its id to this event type for the account, so an address listed twice gets two
                ' rows.
                Try
                    rec02.Open(crea_comando_param("select * from correos_conf where cuenta = ?", cuenta_tsk), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While Not rec02.EOF
                        Dim rec03 As New Recordset
                        Try
                            rec03.Open(crea_comando_param("select * from correos_tipo where cuenta = ? and id_mail = ? and tipo = ?", cuenta_tsk, rec02.Fields("id").Value.ToString, tipo_tsk), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not rec03.EOF Then
                                ' The command is built and executed at once; its values bind in order to
                                ' the thirteen ? markers, and the stored url_cam is the relative path of
                                ' the snapshot.
                                crea_comando_param("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_tsk, nom_ct_tsk, part_final_tsk, tipo_tsk, num_evt_tsk, cod_cod_tsk, descrip_tsk, part_tsk, link_maps, rec02.Fields("mail").Value.ToString, fecha_mon, hora_mon, "/images/" + filename_img_url).Execute()
                            End If
                            rec03.Close()
                        Finally
                            If rec03.State = ObjectStateEnum.adStateOpen Then rec03.Close()
                        End Try
                        rec02.MoveNext()
                    End While
                    rec02.Close()
                    rec02 = Nothing
                Finally
                    If rec02 IsNot Nothing AndAlso rec02.State = ObjectStateEnum.adStateOpen Then rec02.Close()
                End Try
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.1 - verifica_group_sms_mail_notify Correo" & cuenta_tsk & " - " & nom_ct_tsk & " num_part: " & part_tsk & " codigo: " & cod_cod_tsk & " particion:" & part_final_tsk & " descrip: " & descrip_tsk)
            End Try


            ' SMS has its own Try, so a failure here is logged and the messaging step and group
            ' notifications still run.
            Dim rec01 As New Recordset
            Try
                rec01.Open(crea_comando_param("select * from sms_msj_conf where cuenta = ?", cuenta_tsk), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While Not rec01.EOF
                    Dim rec02 As New Recordset
                    Try
                        rec02.Open(crea_comando_param("select * from sms_msj_tipo where cuenta = ? and id_sms = ? and tipo = ?", cuenta_tsk, rec01.Fields("id").Value.ToString, tipo_tsk), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rec02.EOF Then
                            ' sms_msj receives the number, port and map link but not the snapshot path.
                            sms_msj(cuenta_tsk, nom_ct_tsk, part_final_tsk, tipo_tsk, num_evt_tsk, cod_cod_tsk, descrip_tsk, part_tsk, rec01.Fields("num_sms").Value.ToString, rec01.Fields("puerto").Value.ToString, link_maps)
                        End If
                        rec02.Close()
                    Finally
                        If rec02.State = ObjectStateEnum.adStateOpen Then rec02.Close()
                    End Try
                    rec01.MoveNext()
                End While
                rec01.Close()
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.1 - verifica_group_sms_mail_notify SMS" & cuenta_tsk & " - " & nom_ct_tsk & " num_part: " & part_tsk & " codigo: " & cod_cod_tsk & " particion:" & part_final_tsk & " descrip: " & descrip_tsk)
            Finally
                If rec01.State = ObjectStateEnum.adStateOpen Then rec01.Close()
            End Try
            rec01 = Nothing


            Try
                Dim rec05 As New Recordset
                rec05.Open(crea_comando_param("select * from whats_msj_conf where cuenta = ?", cuenta_tsk), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While Not rec05.EOF
                    ' When both flags are "True", WhatsApp wins because it is checked second; with
                    ' neither, service is stored as an empty string. Only the exact text "True"
                    ' sets a flag.
                    Dim servicesend As String = ""
                    If Not IsDBNull(rec05.Fields("send_telegram").Value) Then
                        If rec05.Fields("send_telegram").Value.ToString <> "" Then
                            If rec05.Fields("send_telegram").Value.ToString = "True" Then
                                servicesend = "Telegram"
                            End If
                        End If
                    End If

                    If Not IsDBNull(rec05.Fields("send_whatsapp").Value) Then
                        If rec05.Fields("send_whatsapp").Value.ToString <> "" Then
                            If rec05.Fields("send_whatsapp").Value.ToString = "True" Then
                                servicesend = "Whatsapp"
                            End If
                        End If
                    End If

                    Try
                        Dim rec06 As New Recordset
                        rec06.Open(crea_comando_param("select * from whats_msj_tipo where cuenta = ? and id_sms = ? and tipo = ?", cuenta_tsk, rec05.Fields("id").Value.ToString, tipo_tsk), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rec06.EOF Then
                            ' Only the insert is guarded here, so carga_db_app still runs when the
                            ' insert fails.
                            Try
                                crea_comando_param("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_tsk, nom_ct_tsk, part_final_tsk, tipo_tsk, num_evt_tsk, cod_cod_tsk, descrip_tsk, part_tsk, link_maps, fecha_mon, hora_mon, rec05.Fields("num_sms").Value.ToString, servicesend, "/images/" + filename_img_url).Execute()
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servidor - Module2.1 - verifica_group_sms_mail_notify Whats - Envia Mensaje" & cuenta_tsk & " - " & nom_ct_tsk & " num_part: " & part_tsk & " codigo: " & cod_cod_tsk & " particion:" & part_final_tsk & " descrip: " & descrip_tsk)
                            End Try
                            ' This runs once per matching messaging configuration, so an account
                            ' with two matching numbers calls it twice for the same event.
                            carga_db_app(cod_cod_tsk, descrip_tsk, cuenta_tsk, nom_ct_tsk, part_tsk, part_final_tsk, tipo_tsk)
                        End If
                        rec06.Close()
                    Catch ex As Exception
                        Err.Clear()
                        errors_log(ex.Message, "Servidor - Module2.1 - verifica_group_sms_mail_notify Whats - Consulta Tipo" & cuenta_tsk & " - " & nom_ct_tsk & " num_part: " & part_tsk & " codigo: " & cod_cod_tsk & " particion:" & part_final_tsk & " descrip: " & descrip_tsk)
                    End Try
                    rec05.MoveNext()
                End While
                rec05.Close()

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servidor - Module2.1 - verifica_group_sms_mail_notify Whats" & cuenta_tsk & " - " & nom_ct_tsk & " num_part: " & part_tsk & " codigo: " & cod_cod_tsk & " particion:" & part_final_tsk & " descrip: " & descrip_tsk)
                ' This is the only Catch that also writes to eventlog_control besides errors_log.
                eventlog_control.WriteEntry("modulo 2 verifica_group_sms_mail_notify - send Telegram princ - " + ex.Message)
            End Try


            Dim rec10 As New Recordset
            ' Groups are matched through grupos1.cuenta_mst. The group's nombre, not its id, is
            ' the key for every group configuration table below.
            rec10.Open(crea_comando_param("select * from grupos, grupos1 where grupos1.cuenta_mst = ? and grupos1.id_grupo =  grupos.id", cuenta_tsk), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            While Not rec10.EOF
                ' Each channel of a group has its own Try, so a failure in one channel is logged
                ' and the other channels and groups continue.
                Dim rec00 As New Recordset
                Dim recg02 As Recordset = Nothing
                Try
                    rec00.Open(crea_comando_param("select * from correos_group_conf where grupo = ?", rec10.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While Not rec00.EOF
                        recg02 = New Recordset
                        recg02.Open(crea_comando_param("select * from correos_group_tipo where grupo = ? and id_mail = ? and tipo = ?", rec10.Fields("nombre").Value.ToString, rec00.Fields("id").Value.ToString, tipo_tsk), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not recg02.EOF Then
                            ' This uses the same row layout as the account-level e-mail insert, so
                            ' an address configured both on the account and on a group gets two
                            ' rows.
                            crea_comando_param("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora,url_cam) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_tsk, nom_ct_tsk, part_final_tsk, tipo_tsk, num_evt_tsk, cod_cod_tsk, descrip_tsk, part_tsk, link_maps, rec00.Fields("mail").Value.ToString, fecha_mon, hora_mon, "/images/" + filename_img_url).Execute()
                        End If
                        recg02.Close()
                        rec00.MoveNext()
                    End While
                    rec00.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - verifica_group_sms_mail_notify - grupo correo" & cuenta_tsk & " - " & nom_ct_tsk & " num_part: " & part_tsk & " codigo: " & cod_cod_tsk & " particion:" & part_final_tsk & " descrip: " & descrip_tsk)
                    If recg02 IsNot Nothing AndAlso recg02.State = ObjectStateEnum.adStateOpen Then recg02.Close()
                    If rec00 IsNot Nothing AndAlso rec00.State = ObjectStateEnum.adStateOpen Then rec00.Close()
                End Try

                Dim recg01 As New Recordset
                Try
                    recg01.Open(crea_comando_param("select * from sms_msj_group_conf where grupo = ?", rec10.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While Not recg01.EOF
                        recg02 = New Recordset
                        recg02.Open(crea_comando_param("select * from sms_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", rec10.Fields("nombre").Value.ToString, recg01.Fields("id").Value.ToString, tipo_tsk), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not recg02.EOF Then
                            sms_msj(cuenta_tsk, nom_ct_tsk, part_final_tsk, tipo_tsk, num_evt_tsk, cod_cod_tsk, descrip_tsk, part_tsk, recg01.Fields("num_sms").Value.ToString, recg01.Fields("puerto").Value.ToString, link_maps)
                        End If
                        recg02.Close()
                        recg01.MoveNext()
                    End While
                    recg01.Close()
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - verifica_group_sms_mail_notify - grupo sms" & cuenta_tsk & " - " & nom_ct_tsk & " num_part: " & part_tsk & " codigo: " & cod_cod_tsk & " particion:" & part_final_tsk & " descrip: " & descrip_tsk)
                    If recg02 IsNot Nothing AndAlso recg02.State = ObjectStateEnum.adStateOpen Then recg02.Close()
                    If recg01 IsNot Nothing AndAlso recg01.State = ObjectStateEnum.adStateOpen Then recg01.Close()
                End Try

                Dim rec05 As New Recordset
                Dim rec06 As Recordset = Nothing
                Try
                    rec05.Open(crea_comando_param("select * from whats_msj_group_conf where grupo = ?", rec10.Fields("nombre").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    While Not rec05.EOF

                        ' The same flag rule as at account level applies: WhatsApp overrides
                        ' Telegram, and an empty service is stored when neither flag is "True".
                        Dim servicesend As String = ""
                        If Not IsDBNull(rec05.Fields("send_telegram").Value) Then
                            If rec05.Fields("send_telegram").Value.ToString <> "" Then
                                If rec05.Fields("send_telegram").Value.ToString = "True" Then
                                    servicesend = "Telegram"
                                End If
                            End If
                        End If

                        If Not IsDBNull(rec05.Fields("send_whatsapp").Value) Then
                            If rec05.Fields("send_whatsapp").Value.ToString <> "" Then
                                If rec05.Fields("send_whatsapp").Value.ToString = "True" Then
                                    servicesend = "Whatsapp"
                                End If
                            End If
                        End If

                        rec06 = New Recordset
                        rec06.Open(crea_comando_param("select * from whats_msj_group_tipo where grupo = ? and id_sms = ? and tipo = ?", rec10.Fields("nombre").Value.ToString, rec05.Fields("id").Value.ToString, tipo_tsk), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rec06.EOF Then
                            ' As in the account-level step, this insert has its own Try. A failure
                            ' is logged, and carga_db_app and the remaining configurations of this
                            ' group still run.
                            Try
                                crea_comando_param("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service,url_cam) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_tsk, nom_ct_tsk, part_final_tsk, tipo_tsk, num_evt_tsk, cod_cod_tsk, descrip_tsk, part_tsk, link_maps, fecha_mon, hora_mon, rec05.Fields("num_sms").Value.ToString, servicesend, "/images/" + filename_img_url).Execute()
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.1 - verifica_group_sms_mail_notify - grupo whats - Envia Mensaje" & cuenta_tsk & " - " & nom_ct_tsk & " num_part: " & part_tsk & " codigo: " & cod_cod_tsk & " particion:" & part_final_tsk & " descrip: " & descrip_tsk)
                            End Try
                            carga_db_app(cod_cod_tsk, descrip_tsk, cuenta_tsk, nom_ct_tsk, part_tsk, part_final_tsk, tipo_tsk)
                        End If
                        rec06.Close()
                        rec05.MoveNext()

                    End While
                    rec05.Close()
                    rec05 = Nothing

                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - verifica_group_sms_mail_notify - grupo whats" & cuenta_tsk & " - " & nom_ct_tsk & " num_part: " & part_tsk & " codigo: " & cod_cod_tsk & " particion:" & part_final_tsk & " descrip: " & descrip_tsk)
                    If rec06 IsNot Nothing AndAlso rec06.State = ObjectStateEnum.adStateOpen Then rec06.Close()
                    If rec05 IsNot Nothing AndAlso rec05.State = ObjectStateEnum.adStateOpen Then rec05.Close()
                End Try


                ' MoveNext sits outside the channel Try blocks, so every group is visited even
                ' after channel failures.
                rec10.MoveNext()
            End While
            rec10.Close()
            rec10 = Nothing

        Catch ex As Exception
            Err.Clear()
            ' Any unguarded failure ends the whole call here, and rows already inserted stay in
            ' place.
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - verifica_group_sms_mail_notify" & cuenta_tsk & " - " & nom_ct_tsk & " num_part: " & part_tsk & " codigo: " & cod_cod_tsk & " particion:" & part_final_tsk & " descrip: " & descrip_tsk)
        End Try


    End Sub

    ''' <summary>
    ''' Builds a text command on the module connection dbs with one input parameter per value, bound
    ''' in order to the ? markers. Callers either Open it as a recordset source or Execute it
    ''' directly.
    ''' </summary>
    Private Function crea_comando_param(ByVal sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim comando As New ADODB.Command
        comando.ActiveConnection = dbs
        comando.CommandText = sql
        comando.CommandType = CommandTypeEnum.adCmdText
        For Each valor As Object In valores
            ' Nothing and DBNull become ""; other values go through CStr, so numbers and booleans
            ' are sent as text, for example 5 becomes "5" and True becomes "True".
            Dim texto As String = If(valor Is Nothing OrElse IsDBNull(valor), "", CStr(valor))
            ' Every value is sent as adVarWChar, leaving type conversion to the database. The size
            ' is the text length but at least 1, since ADO rejects a variable-length parameter of
            ' size 0: "" gets size 1 and "1234" gets size 4.
            comando.Parameters.Append(comando.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), texto))
        Next
        Return comando
    End Function


End Module
