''' <summary>
''' Records an incoming event in the database and then forwards it to an external web endpoint.
''' temp_dat_id_m9 takes a 14-field event array, refreshes the per-account history through
''' hist_cuenta, inserts the event into temporales, reads the id generated for it, and starts a
''' background thread that runs send_url_app_ext_m9. That thread checks app_ext_web_tipo for the
''' account and type, records a notification through registro_notify_m9, and posts the event as a
''' form to the address stored in app_ext_web. All SQL is built by comando_sql with positional ?
''' parameters, and the main-table work shares the dbs connection and the shared fecha_mon and
''' hora_mon values.
''' </summary>
Module Module2_9

    ''' <summary>
    ''' Keeps one hist_cuentas row per account and partition-number pair, holding that pair's latest
    ''' event: an existing row is overwritten, otherwise one is inserted. When val_cuenta_rpt
    ''' accepts the code, nothing is written but True is still returned. False only comes from an
    ''' exception, which is logged twice: once briefly and once with the event fields. The caller in
    ''' this module ignores the result.
    ''' </summary>
    Private Function hist_cuenta(fecha_hst_cta0 As String, hora_hst_cta0 As String, cuenta_mst_hst_cta0 As String, nom_cuenta_hst_cta0 As String, particion_hst_cta0 As String, num_part_hst_cta0 As String, codigo_hst_cta0 As String, tipo_hst_cta0 As String, descripcion_hst_cta As String) As Boolean
        Dim rses_hst_cta As New ADODB.Recordset
        Try
            If Not (val_cuenta_rpt(codigo_hst_cta0)) Then
                ' The select only tests whether the pair already exists. Because Open is given a
                ' Command, the recordset runs on that command's connection, dbs.
                rses_hst_cta.Open(comando_sql(dbs, "select cuenta_mst, num_part from hist_cuentas where cuenta_mst = ? and num_part = ?", cuenta_mst_hst_cta0, num_part_hst_cta0), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rses_hst_cta.EOF Then
                    comando_sql(dbs, "update hist_cuentas set fecha = ?, hora = ?, nom_cuenta = ?, particion = ?, codigo = ?, tipo = ?, descripcion = ? where cuenta_mst = ? and num_part = ?", fecha_hst_cta0, hora_hst_cta0, nom_cuenta_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta, cuenta_mst_hst_cta0, num_part_hst_cta0).Execute()
                Else
                    comando_sql(dbs, "insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) values(?,?,?,?,?,?,?,?,?)", fecha_hst_cta0, hora_hst_cta0, cuenta_mst_hst_cta0, nom_cuenta_hst_cta0, num_part_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta).Execute()
                End If
                ' Close sits inside the branch because the recordset is only opened there.
                rses_hst_cta.Close()
            End If

            Return True
        Catch ex As Exception
            Err.Clear()
            If rses_hst_cta IsNot Nothing Then
                If rses_hst_cta.State > 0 Then rses_hst_cta.Close()
                rses_hst_cta = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - hist_cuentas")
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - hist_cuentas -  " & cuenta_mst_hst_cta0 & " - " & nom_cuenta_hst_cta0 & " num_part: " & num_part_hst_cta0 & " codigo: " & codigo_hst_cta0 & " particion:" & particion_hst_cta0 & " descrip: " & descripcion_hst_cta)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Expects at least 14 elements in this order: account, account name, partition, type,
    ''' priority, code, description, partition number, color, state, procedure, receiver, line and
    ''' popup id. A shorter array throws before the Try, so this method logs nothing and the
    ''' exception reaches the caller.
    ''' </summary>
    Private Sub temp_dat_id_m9(array_temp_dat_id_m9 As Object())
        Dim cuenta_mst_tmpr_m9 = array_temp_dat_id_m9(0)
        Dim nom_cuenta_tmpr_m9 = array_temp_dat_id_m9(1)
        Dim particion_tmpr_m9 = array_temp_dat_id_m9(2)
        Dim tipo_tmpr_m9 = array_temp_dat_id_m9(3)
        Dim prioridad_tmpr_m9 = array_temp_dat_id_m9(4)
        Dim codigo_tmpr_m9 = array_temp_dat_id_m9(5)
        Dim descripcion_tmpr_m9 = array_temp_dat_id_m9(6)
        Dim num_part_tmpr_m9 = array_temp_dat_id_m9(7)
        Dim color_tmpr_m9 = array_temp_dat_id_m9(8)
        Dim estado_tmpr_m9 = array_temp_dat_id_m9(9)
        Dim procedimiento_tmpr_m9 = array_temp_dat_id_m9(10)
        Dim receptor_tmpr_m9 = array_temp_dat_id_m9(11)
        Dim linea_tmpr_m9 = array_temp_dat_id_m9(12)
        Dim id_pop_up_tmpr_m9 = array_temp_dat_id_m9(13)

        Try
            ' The date and time come from the shared fecha_mon and hora_mon, not from the array.
            ' The result is ignored, so a failed history write does not stop the temporales
            ' insert.
            hist_cuenta(fecha_mon, hora_mon, cuenta_mst_tmpr_m9, nom_cuenta_tmpr_m9, particion_tmpr_m9, num_part_tmpr_m9, codigo_tmpr_m9, tipo_tmpr_m9, descripcion_tmpr_m9)
            comando_sql(dbs, "INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_mst_tmpr_m9, nom_cuenta_tmpr_m9, particion_tmpr_m9, tipo_tmpr_m9, prioridad_tmpr_m9, codigo_tmpr_m9, descripcion_tmpr_m9, num_part_tmpr_m9, color_tmpr_m9, estado_tmpr_m9, procedimiento_tmpr_m9, receptor_tmpr_m9, linea_tmpr_m9, id_pop_up_tmpr_m9).Execute()
            Try
                Dim rs_idp As New ADODB.Recordset
                Dim idemf_m9 As Int64 = 0

                Try
                    ' LAST_INSERT_ID is kept per connection, so this must run on dbs right after
                    ' the temporales insert. That is why hist_cuenta runs before that insert and
                    ' not after it. If this read fails, the handler below logs it and the event
                    ' is not forwarded.
                    rs_idp.Open("SELECT LAST_INSERT_ID() AS UltimoID", dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rs_idp.EOF Then
                        ' If no row comes back, idemf_m9 stays 0 and the event is still forwarded
                        ' with an indice of 0.
                        idemf_m9 = Convert.ToInt64(rs_idp.Fields("UltimoID").Value)
                    End If

                Catch ex As Exception
                    ' Rethrows to the outer handler below, after the Finally has closed rs_idp.
                    Throw
                Finally
                    If rs_idp IsNot Nothing Then
                        If rs_idp.State > 0 Then rs_idp.Close()
                        rs_idp = Nothing
                    End If
                End Try

                ' The array is typed String(), so idemf_m9 is stored as text (1234 becomes
                ' "1234"). Positions 10 and 11 carry color and estado, which the worker posts as
                ' estacion and estado. The worker reads indexes 0 to 15 only, so the trailing
                ' Nothing is never read.
                Dim data_app_ext() As String = {fecha_mon, hora_mon, cuenta_mst_tmpr_m9, nom_cuenta_tmpr_m9, particion_tmpr_m9, tipo_tmpr_m9, prioridad_tmpr_m9, codigo_tmpr_m9, descripcion_tmpr_m9, num_part_tmpr_m9, color_tmpr_m9, estado_tmpr_m9, procedimiento_tmpr_m9, receptor_tmpr_m9, linea_tmpr_m9, idemf_m9, Nothing}
                ' thread_app_ext is reassigned for each event, so it only refers to the latest
                ' worker. The posting runs off this thread, so a slow endpoint does not hold up
                ' storing events.
                thread_app_ext = New Threading.Thread(AddressOf send_url_app_ext_m9)
                thread_app_ext.Start(data_app_ext)
            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m9 " & codigo_tmpr_m9 & " - " & ex.Message)
            End Try
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - temp_dat_id_m9")
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - temp_dat_id_m9 -  " & cuenta_mst_tmpr_m9 & " - " & nom_cuenta_tmpr_m9 & " num_part: " & num_part_tmpr_m9 & " codigo: " & codigo_tmpr_m9 & " particion:" & particion_tmpr_m9 & " descrip: " & descripcion_tmpr_m9)
            eventlog_control.WriteEntry("temp_dat_id_m9 " & codigo_tmpr_m9 & " - " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on its own thread with the array built by temp_dat_id_m9. Forwarding only happens when
    ''' app_ext_web_tipo has a row for the account and type. In that case registro_notify_m9 records
    ''' the event first and the form post follows. Exceptions are caught at three levels: around the
    ''' post, around the lookup, and an outer one that discards anything else without logging.
    ''' </summary>
    Private Sub send_url_app_ext_m9(ByVal array_datos_m9 As Object)

        Dim fecha_app_ext_m9 As String = array_datos_m9(0)
        Dim hora_app_ext_m9 As String = array_datos_m9(1)
        Dim cuenta_mst_app_ext_m9 As String = array_datos_m9(2)
        Dim nom_cuenta_app_ext_m9 As String = array_datos_m9(3)
        Dim particion_app_ext_m9 As String = array_datos_m9(4)
        Dim tipo_app_ext_m9 As String = array_datos_m9(5)
        Dim prioridad_app_ext_m9 As String = array_datos_m9(6)
        Dim codigo_app_ext_m9 As String = array_datos_m9(7)
        Dim descripcion_app_ext_m9 As String = array_datos_m9(8)
        Dim num_part_app_ext_m9 As String = array_datos_m9(9)
        Dim estacion_app_ext_m9 As String = array_datos_m9(10)
        Dim estacion_msj_app_ext_m9 As String = array_datos_m9(11)

        Dim procedimiento_app_ext_m9 As String = array_datos_m9(12)
        Dim receptor_app_ext_m9 As String = array_datos_m9(13)
        Dim linea_app_ext_m9 As String = array_datos_m9(14)

        ' The id text is converted implicitly, so "1234" becomes 1234.0, and reqparm.Add later
        ' turns it back into text.
        Dim indice_app_ext_m9 As Double = array_datos_m9(15)

        Try
            Try
                Dim rses_app_ext As New ADODB.Recordset
                rses_app_ext.Open(comando_sql(dbs, "select * from app_ext_web_tipo where cuenta = ? and tipo = ?", cuenta_mst_app_ext_m9, tipo_app_ext_m9), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rses_app_ext.EOF Then

                    ' Only the first eight elements are read by registro_notify_m9. Its own
                    ' failures are logged and cleared inside it, so they never stop the post.
                    registro_notify_m9({cuenta_mst_app_ext_m9, nom_cuenta_app_ext_m9, particion_app_ext_m9, tipo_app_ext_m9, prioridad_app_ext_m9, codigo_app_ext_m9, descripcion_app_ext_m9, num_part_app_ext_m9, Nothing})

                    Dim rses_app_ext_web As New ADODB.Recordset
                    Try
                        ' ServicePointManager settings apply to the whole process, so every later
                        ' HTTP call the service makes uses them too. SecurityProtocol is set to
                        ' TLS 1.2 alone, replacing any other protocols enabled before.
                        System.Net.ServicePointManager.Expect100Continue = True
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                        Dim client As New Net.WebClient
                        Dim reqparm As New Specialized.NameValueCollection
                        reqparm.Add("fecha", fecha_app_ext_m9)
                        reqparm.Add("hora", hora_app_ext_m9)
                        reqparm.Add("cuenta", cuenta_mst_app_ext_m9)
                        reqparm.Add("nom_cuenta", nom_cuenta_app_ext_m9)
                        reqparm.Add("particion", particion_app_ext_m9)
                        reqparm.Add("tipo", tipo_app_ext_m9)
                        reqparm.Add("prioridad", prioridad_app_ext_m9)
                        reqparm.Add("codigo", codigo_app_ext_m9)
                        reqparm.Add("descripcion", descripcion_app_ext_m9)
                        reqparm.Add("num_part", num_part_app_ext_m9)
                        reqparm.Add("estacion", estacion_app_ext_m9)
                        reqparm.Add("estado", estacion_msj_app_ext_m9)
                        reqparm.Add("procedimiento", procedimiento_app_ext_m9)
                        reqparm.Add("receptor", receptor_app_ext_m9)
                        reqparm.Add("linea", linea_app_ext_m9)
                        reqparm.Add("indice", indice_app_ext_m9)

                        ' Only the first row of app_ext_web is read, so a single endpoint receives
                        ' the events of every matching account.
                        rses_app_ext_web.Open("select * from app_ext_web", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rses_app_ext_web.EOF Then
                            ' The post needs address and enable both non-null, address non-empty,
                            ' and enable's text comparing equal to True. If any check fails, the
                            ' event is skipped without a log entry.
                            If Not IsDBNull(rses_app_ext_web.Fields("address").Value) AndAlso Not IsDBNull(rses_app_ext_web.Fields("enable").Value) Then
                                If Not rses_app_ext_web.Fields("address").Value.ToString() = "" Then
                                    If rses_app_ext_web.Fields("enable").Value.ToString() = True Then
                                        ' UploadValues sends the fields as a form-encoded POST and
                                        ' blocks until the response arrives. An error status from
                                        ' the server raises a WebException, which the handler
                                        ' below logs.
                                        Dim responsebytes = client.UploadValues(rses_app_ext_web.Fields("address").Value.ToString(), "POST", reqparm)
                                        Dim responsebody = (New System.Text.UTF8Encoding).GetString(responsebytes)
                                    End If
                                End If
                            End If
                        End If
                        rses_app_ext_web.Close()
                        rses_app_ext_web = Nothing
                    Catch ex As Exception
                        Err.Clear()
                        ' Closes the configuration recordset if the failure happened while it was
                        ' open, before logging.
                        If rses_app_ext_web IsNot Nothing AndAlso rses_app_ext_web.State > 0 Then rses_app_ext_web.Close()
                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m9")
                        errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m9")
                        Err.Clear()
                    Finally
                    End Try

                End If
                ' This line is reached whether or not a matching row was found, so the lookup
                ' recordset is closed on both paths.
                rses_app_ext.Close()
                rses_app_ext = Nothing
            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m9.1")
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m9.1")
            End Try

        Catch ex As Exception
            ' Swallows anything the inner handlers let through, so no exception escapes the worker
            ' thread from this block.
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Writes a copy of the event into hst_noty in the separate noty_tellatra database, using its
    ''' own connection db_noty opened through carga_db. It expects at least eight elements in the
    ''' order account, name, partition, type, priority, code, description and partition number. The
    ''' date and time are read from fecha_mon and hora_mon when this runs, so on the worker thread
    ''' they can differ from the values that were posted.
    ''' </summary>
    Public Sub registro_notify_m9(mensaje_m9)

        Dim cuenta_mst_nfy_m9 As String = mensaje_m9(0)
        Dim nom_cuenta_nfy_m9 As String = mensaje_m9(1)
        Dim particion_nfy_m9 As String = mensaje_m9(2)
        Dim tipo_nfy_m9 As String = mensaje_m9(3)
        Dim prioridad_nfy_m9 As String = mensaje_m9(4)
        Dim codigo_nfy_m9 As String = mensaje_m9(5)
        Dim descripcion_nfy_m9 As String = mensaje_m9(6)
        Dim num_part_nfy_m9 As String = mensaje_m9(7)

        Dim rs_nfy_m9 As New ADODB.Recordset
        Dim db_noty As New ADODB.Connection

        Try
            ' The first notification creates the noty_tellatra database and the hst_noty table.
            ' Later calls only insert. If carga_db fails, the notification is dropped without a
            ' log entry.
            rs_nfy_m9.Open("select schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver)

            If Not rs_nfy_m9.EOF Then
                If carga_db(db_noty, "noty_tellatra") Then
                    comando_sql(db_noty, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_mst_nfy_m9, nom_cuenta_nfy_m9, particion_nfy_m9, tipo_nfy_m9, prioridad_nfy_m9, codigo_nfy_m9, descripcion_nfy_m9, num_part_nfy_m9).Execute()
                End If
            Else
                If crear_basdat(base_ver, "noty_tellatra") Then
                    If carga_db(db_noty, "noty_tellatra") Then
                        ' The id serial column gives each row a generated id, which is why both
                        ' inserts leave it out. The temp1 to temp4 columns stay null. The If Not
                        ' exists clause lets the statement run without error when the table is
                        ' already there.
                        db_noty.Execute("CREATE TABLE If Not exists hst_noty (fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(100)  NULL,tipo  VARCHAR(100)  NULL,prioridad  VARCHAR(25)  NULL,codigo  VARCHAR(100)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                        comando_sql(db_noty, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_mst_nfy_m9, nom_cuenta_nfy_m9, particion_nfy_m9, tipo_nfy_m9, prioridad_nfy_m9, codigo_nfy_m9, descripcion_nfy_m9, num_part_nfy_m9).Execute()
                    End If
                End If
            End If

            ' Success-path cleanup that mirrors the handler below, so both the recordset and the
            ' extra connection are released either way.
            If rs_nfy_m9 IsNot Nothing Then
                If rs_nfy_m9.State > 0 Then rs_nfy_m9.Close()
                rs_nfy_m9 = Nothing
            End If
            If db_noty IsNot Nothing Then
                If db_noty.State > 0 Then db_noty.Close()
                db_noty = Nothing
            End If

        Catch ex As Exception
            If rs_nfy_m9 IsNot Nothing Then
                If rs_nfy_m9.State > 0 Then rs_nfy_m9.Close()
                rs_nfy_m9 = Nothing
            End If

            If db_noty IsNot Nothing Then
                If db_noty.State > 0 Then db_noty.Close()
                db_noty = Nothing
            End If

            ' The error is logged and cleared, so the web post that follows still goes ahead.
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - registro_notify_m9")
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Builds, but does not run, a text command on the given connection, with one input parameter
    ''' per value, bound in order to the ? marks. Each value is sent as Unicode text: Nothing and
    ''' DBNull become "", so those columns get empty strings rather than NULL, and numbers go as
    ''' their text (42 becomes "42"). Callers either call Execute on it or pass it to
    ''' Recordset.Open.
    ''' </summary>
    Private Function comando_sql(conexion As ADODB.Connection, sql As String, ParamArray valores() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As Object In valores
            Dim texto As String = If(valor Is Nothing OrElse IsDBNull(valor), "", CStr(valor))
            ' The size is the text length with a minimum of 1, so "" gets size 1 and "abc" gets
            ' size 3. The empty name leaves every parameter unnamed, so only position matters.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), texto))
        Next
        Return cmd
    End Function

End Module
