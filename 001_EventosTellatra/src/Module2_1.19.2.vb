' Records incoming account events in a database and forwards selected ones to an external web
' endpoint. temp_dat_id_m1 takes one event as an object array. It upserts the account's latest
' state through hist_cuenta, inserts the event into temporales, reads the generated id and starts
' a worker thread on send_url_app_ext_m1. That worker checks whether the account and type are set
' up for forwarding. If so, it records the event through registro_notify_m1 in a notification
' schema created on demand, then posts the event as form fields. Statements with values are built
' by comando_sql, and the steps share the module-level connection dbs and the fecha_mon/hora_mon
' timestamps.
Partial Module Module2_1

    ''' <summary>
    ''' Builds a text command whose ? placeholders are bound by position to valores, in order. Each
    ''' value is sent as a Unicode string parameter. Nothing and DBNull become an empty string, and
    ''' the size is at least 1 because a variable-length ADO parameter needs a positive size. So ""
    ''' is bound with size 1 and "ABC" with size 3. The caller either executes the returned command
    ''' or passes it to Recordset.Open.
    ''' </summary>
    Private Function comando_sql(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As Object In valores
            Dim texto As String = If(valor Is Nothing OrElse IsDBNull(valor), "", CStr(valor))
            cmd.Parameters.Append(cmd.CreateParameter(, ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), texto))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Keeps one hist_cuentas row per account and partition number pair (cuenta_mst, num_part),
    ''' holding the latest event for that pair. When val_cuenta_rpt returns True for the code,
    ''' nothing is written and the result is still True. On any error the result stays at its
    ''' default False, the recordset is closed and the error is logged twice, once briefly and once
    ''' with the event fields. The exception is not rethrown.
    ''' </summary>
    Private Function hist_cuenta(ByVal fecha_hst_cta0 As String, ByVal hora_hst_cta0 As String, ByVal cuenta_mst_hst_cta0 As String, ByVal nom_cuenta_hst_cta0 As String, ByVal particion_hst_cta0 As String, ByVal num_part_hst_cta0 As String, ByVal codigo_hst_cta0 As String, ByVal tipo_hst_cta0 As String, ByVal descripcion_hst_cta As String) As Boolean
        Dim rs_hst_cta As New ADODB.Recordset
        Try
            If Not val_cuenta_rpt(codigo_hst_cta0) Then
                ' The select only tests whether the pair exists: no row means insert, otherwise
                ' the remaining columns of the matching row are overwritten. For example, a second
                ' event for account 1001, partition 2 updates the same row instead of adding one.
                rs_hst_cta.Open(comando_sql(dbs, "select cuenta_mst, num_part from hist_cuentas where cuenta_mst = ? and num_part = ?", cuenta_mst_hst_cta0, num_part_hst_cta0), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_hst_cta.EOF Then
                    comando_sql(dbs, "insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) values(?,?,?,?,?,?,?,?,?)", fecha_hst_cta0, hora_hst_cta0, cuenta_mst_hst_cta0, nom_cuenta_hst_cta0, num_part_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta).Execute()
                Else
                    ' The key columns are bound last, matching the order of the ? marks, where
                    ' they appear in the where clause.
                    comando_sql(dbs, "update hist_cuentas set fecha = ?, hora = ?, nom_cuenta = ?, particion = ?, codigo = ?, tipo = ?, descripcion = ? where cuenta_mst = ? and num_part = ?", fecha_hst_cta0, hora_hst_cta0, nom_cuenta_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta, cuenta_mst_hst_cta0, num_part_hst_cta0).Execute()
                End If
                rs_hst_cta.Close()
            End If
            hist_cuenta = True
        Catch ex As Exception
            ' The caught exception also fills the VB Err object, and clearing it keeps later
            ' checks of Err.Number from seeing this failure.
            Err.Clear()
            If Not IsNothing(rs_hst_cta) Then
                If rs_hst_cta.State > 0 Then rs_hst_cta.Close()
                rs_hst_cta = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - hist_cuentas")
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - hist_cuentas -  " & cuenta_mst_hst_cta0 & " - " & nom_cuenta_hst_cta0 & " num_part: " & num_part_hst_cta0 & " codigo: " & codigo_hst_cta0 & " particion:" & particion_hst_cta0 & " descrip: " & descripcion_hst_cta)
        End Try
    End Function

    ''' <summary>
    ''' Handles one event given as an array read by position at indices 0 to 13. The reads sit
    ''' before the Try, so an array shorter than 14 elements throws to the caller. Order matters
    ''' here: hist_cuenta runs first and catches its own errors, so a failure there does not stop
    ''' the temporales insert. The id lookup tied to that insert comes last. If the insert fails,
    ''' the outer handler logs it and writes an event log entry, and no worker is started.
    ''' </summary>
    Private Sub temp_dat_id_m1(ByVal array_temp_dat_id_m1 As Object())
        Dim cuenta_temp_dat_id = array_temp_dat_id_m1(0)
        Dim nom_temp_dat_id = array_temp_dat_id_m1(1)
        Dim part_temp_dat_id = array_temp_dat_id_m1(2)
        Dim tipo_mon_temp_dat_id = array_temp_dat_id_m1(3)
        Dim prior_temp_dat_id = array_temp_dat_id_m1(4)
        Dim cod_temp_dat_id = array_temp_dat_id_m1(5)
        Dim desc_temp_dat_id = array_temp_dat_id_m1(6)
        Dim num_part_temp_dat_id = array_temp_dat_id_m1(7)
        Dim color_temp_dat_id = array_temp_dat_id_m1(8)
        Dim station_temp_dat_id = array_temp_dat_id_m1(9)
        Dim estado_dat_temp = array_temp_dat_id_m1(10)
        Dim procedimiento_dat_temp = array_temp_dat_id_m1(11)
        Dim receptor_dat_temp = array_temp_dat_id_m1(12)
        Dim linea_dat_temp = array_temp_dat_id_m1(13)
        Try
            hist_cuenta(fecha_mon, hora_mon, cuenta_temp_dat_id, nom_temp_dat_id, part_temp_dat_id, num_part_temp_dat_id, cod_temp_dat_id, tipo_mon_temp_dat_id, desc_temp_dat_id)
            ' Sixteen columns take sixteen values bound in the listed order. The timestamp comes
            ' from the shared fecha_mon and hora_mon fields, not from the array.
            comando_sql(dbs, "INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_temp_dat_id, nom_temp_dat_id, part_temp_dat_id, tipo_mon_temp_dat_id, prior_temp_dat_id, cod_temp_dat_id, desc_temp_dat_id, num_part_temp_dat_id, color_temp_dat_id, station_temp_dat_id, estado_dat_temp, procedimiento_dat_temp, receptor_dat_temp, linea_dat_temp).Execute()
            Try
                Dim rs_ultimo_id As New ADODB.Recordset
                Dim last_id As Long = 0
                Try
                    rs_ultimo_id.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    ' LAST_INSERT_ID is kept per connection, so this must run on dbs straight
                    ' after the temporales insert. hist_cuenta runs before that insert so its own
                    ' statements come first. A failure is passed to the handler below, which logs
                    ' it, and the event is not forwarded.
                    rs_ultimo_id.Open("SELECT LAST_INSERT_ID() AS UltimoID", dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rs_ultimo_id.EOF Then
                        ' Convert.ToInt64 accepts whichever numeric type the provider returns for
                        ' the id; last_id stays 0 when no row comes back.
                        last_id = Convert.ToInt64(rs_ultimo_id.Fields("UltimoID").Value)
                    End If
                Catch ex As Exception
                    Throw
                Finally
                    ' The Finally closes the recordset whether the read succeeded or rethrew, so a
                    ' failed lookup leaves no cursor open on dbs.
                    If rs_ultimo_id IsNot Nothing Then
                        If rs_ultimo_id.State > 0 Then rs_ultimo_id.Close()
                        rs_ultimo_id = Nothing
                    End If
                End Try
                ' Packs the event for the worker thread by position, and send_url_app_ext_m1 reads
                ' indices 0 to 15 back. Index 15 carries the generated id: last_id 42 is stored as
                ' "42" and read back there as the Double 42.
                Dim string_thread(16) As String
                string_thread(0) = fecha_mon
                string_thread(1) = hora_mon
                string_thread(2) = cuenta_temp_dat_id
                string_thread(3) = nom_temp_dat_id
                string_thread(4) = part_temp_dat_id
                string_thread(5) = tipo_mon_temp_dat_id
                string_thread(6) = prior_temp_dat_id
                string_thread(7) = cod_temp_dat_id
                string_thread(8) = desc_temp_dat_id
                string_thread(9) = num_part_temp_dat_id
                string_thread(10) = color_temp_dat_id
                string_thread(11) = station_temp_dat_id
                string_thread(12) = estado_dat_temp
                string_thread(13) = procedimiento_dat_temp
                string_thread(14) = receptor_dat_temp
                string_thread(15) = last_id
                ' thread_app_ext is a shared field reassigned on each event, so it refers only to
                ' the latest worker while earlier threads keep running. Start hands the array over
                ' as the single Object parameter, and the HTTP post then runs without holding up
                ' this method.
                thread_app_ext = New Threading.Thread(AddressOf send_url_app_ext_m1)
                thread_app_ext.Start(string_thread)
            Catch ex As Exception
                Err.Clear()
                ' Only the id lookup or the thread start reaches this handler, and by then the
                ' event is already stored in temporales and hist_cuentas.
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m1 " & cod_temp_dat_id & " - " & ex.Message)
            End Try
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - temp_dat_id_m1")
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - temp_dat_id_m1 -  " & cuenta_temp_dat_id & " - " & nom_temp_dat_id & " num_part: " & num_part_temp_dat_id & " codigo: " & cod_temp_dat_id & " particion:" & part_temp_dat_id & " descrip: " & desc_temp_dat_id)
            eventlog_control.WriteEntry("temp_dat_id_m1 " & cod_temp_dat_id & " - " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on its own thread for each event. It forwards only if app_ext_web_tipo has a row for
    ''' the account and type. In that case it records the event with registro_notify_m1 and posts it
    ''' to the address held in app_ext_web. Failures inside the Try are caught here, since an
    ''' unhandled exception on a worker thread ends the process.
    ''' </summary>
    Private Sub send_url_app_ext_m1(ByVal array_datos_m1 As Object)
        Dim fecha As String = array_datos_m1(0)
        Dim hora As String = array_datos_m1(1)
        Dim cuenta As String = array_datos_m1(2)
        Dim nom_cuenta As String = array_datos_m1(3)
        Dim particion As String = array_datos_m1(4)
        Dim tipo As String = array_datos_m1(5)
        Dim prioridad As String = array_datos_m1(6)
        Dim codigo As String = array_datos_m1(7)
        Dim descripcion As String = array_datos_m1(8)
        Dim num_part As String = array_datos_m1(9)
        Dim estacion As String = array_datos_m1(10)
        Dim estado As String = array_datos_m1(11)
        Dim procedimiento As String = array_datos_m1(12)
        Dim receptor As String = array_datos_m1(13)
        Dim linea As String = array_datos_m1(14)
        Dim indice As Double = array_datos_m1(15)
        Try
            Try
                Dim rs_web = New ADODB.Recordset
                rs_web.Open(comando_sql(dbs, "select * from app_ext_web_tipo where cuenta = ? and tipo = ?", cuenta, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rs_web.EOF Then
                    ' The ninth element is Nothing, and registro_notify_m1 reads only the first
                    ' eight. Those elements go into the hst_noty insert by position, so this order
                    ' must follow that insert's column list.
                    Dim sendNot_m1 As String() = {cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, Nothing}
                    registro_notify_m1(sendNot_m1)
                    Dim rs_config_ext_web = New ADODB.Recordset
                    Try
                        ' Both settings are process-wide on ServicePointManager, so they also
                        ' apply to any other HTTP requests made by the service. The post is forced
                        ' onto TLS 1.2.
                        System.Net.ServicePointManager.Expect100Continue = True
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                        Dim myWebClient = New System.Net.WebClient
                        ' WebClient.UploadValues sends these pairs as an
                        ' application/x-www-form-urlencoded body; indice is the Double converted
                        ' implicitly to text.
                        Dim myParameters = New Specialized.NameValueCollection
                        myParameters.Add("fecha", fecha)
                        myParameters.Add("hora", hora)
                        myParameters.Add("cuenta", cuenta)
                        myParameters.Add("nom_cuenta", nom_cuenta)
                        myParameters.Add("particion", particion)
                        myParameters.Add("tipo", tipo)
                        myParameters.Add("prioridad", prioridad)
                        myParameters.Add("codigo", codigo)
                        myParameters.Add("descripcion", descripcion)
                        myParameters.Add("num_part", num_part)
                        myParameters.Add("estacion", estacion)
                        myParameters.Add("estado", estado)
                        myParameters.Add("procedimiento", procedimiento)
                        myParameters.Add("receptor", receptor)
                        myParameters.Add("linea", linea)
                        myParameters.Add("indice", indice)
                        ' Only the first row of app_ext_web is examined, so one address serves
                        ' every account.
                        rs_config_ext_web.Open("select * from app_ext_web", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rs_config_ext_web.EOF Then
                            ' The enable text is converted implicitly to Boolean: "True" or "1"
                            ' posts, and "False" or "0" skips. Any other text throws
                            ' InvalidCastException, which the handler below logs.
                            If Not IsDBNull(rs_config_ext_web.Fields("address").Value) AndAlso Not IsDBNull(rs_config_ext_web.Fields("enable").Value) AndAlso rs_config_ext_web.Fields("address").Value.ToString <> "" AndAlso rs_config_ext_web.Fields("enable").Value.ToString Then
                                Dim myResponseBytes = myWebClient.UploadValues(rs_config_ext_web.Fields("address").Value.ToString, "POST", myParameters)
                                Dim myResponse = New Text.UTF8Encoding().GetString(myResponseBytes)
                            End If
                        End If
                        rs_config_ext_web.Close()
                        rs_config_ext_web = Nothing
                    Catch ex As Exception
                        Err.Clear()
                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m1")
                        errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m1")
                        Err.Clear()
                    Finally
                        ' Closes the configuration recordset if an error left it open; on success
                        ' it was already closed and set to Nothing.
                        If rs_config_ext_web IsNot Nothing AndAlso rs_config_ext_web.State > 0 Then rs_config_ext_web.Close()
                    End Try
                End If
                rs_web.Close()
                rs_web = Nothing
            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m1.1")
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m1.1")
            End Try
        Catch ex As Exception
            ' Catches anything thrown by the logging in the handler above, so no exception leaves
            ' the thread from inside the Try.
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Appends one row to hst_noty in the noty_tellatra schema, creating the schema and table on
    ''' first use. It checks for the schema through base_ver, opens its own connection with carga_db
    ''' and closes it on every path. The row's date and time come from fecha_mon and hora_mon as
    ''' they stand when this runs. Errors are logged and not rethrown.
    ''' </summary>
    Public Sub registro_notify_m1(ByVal mensaje_m1 As Object)
        ' Elements are used by position in the insert, whatever the local names say. Element 2
        ' goes to particion, 3 to tipo, 4 to prioridad, 5 to codigo, 6 to descripcion and 7 to
        ' num_part.
        Dim cuenta_notify As String = mensaje_m1(0)
        Dim nom_cuenta_notify As String = mensaje_m1(1)
        Dim num_part_notify As String = mensaje_m1(2)
        Dim particion_notify As String = mensaje_m1(3)
        Dim tipo_notify As String = mensaje_m1(4)
        Dim priod_notify As String = mensaje_m1(5)
        Dim cod_notify As String = mensaje_m1(6)
        Dim desc_notify As String = mensaje_m1(7)
        Dim rs_notify = New ADODB.Recordset
        Dim connect_notify = New ADODB.Connection
        Try
            ' Runs on base_ver; a returned row means the schema already exists.
            rs_notify.Open("select schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver)
            If Not rs_notify.EOF Then
                If carga_db(connect_notify, "noty_tellatra") Then
                    comando_sql(connect_notify, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_notify, nom_cuenta_notify, num_part_notify, particion_notify, tipo_notify, priod_notify, cod_notify, desc_notify).Execute()
                End If
            Else
                ' If crear_basdat or carga_db returns False, the event is dropped without any
                ' error being logged.
                If crear_basdat(base_ver, "noty_tellatra") Then
                    If carga_db(connect_notify, "noty_tellatra") Then
                        ' IF NOT EXISTS keeps this harmless when the table is already there, and
                        ' id serial gives each row an auto-increment key.
                        connect_notify.Execute("CREATE TABLE If Not exists hst_noty (fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(100)  NULL,tipo  VARCHAR(100)  NULL,prioridad  VARCHAR(25)  NULL,codigo  VARCHAR(100)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                        comando_sql(connect_notify, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_notify, nom_cuenta_notify, num_part_notify, particion_notify, tipo_notify, priod_notify, cod_notify, desc_notify).Execute()
                    End If
                End If
            End If
            ' With no Finally block, the same cleanup is repeated in the handler below.
            If Not IsNothing(rs_notify) Then
                If rs_notify.State > 0 Then rs_notify.Close()
                rs_notify = Nothing
            End If
            If Not IsNothing(connect_notify) Then
                If connect_notify.State > 0 Then connect_notify.Close()
                connect_notify = Nothing
            End If
        Catch ex As Exception
            If Not IsNothing(rs_notify) Then
                If rs_notify.State > 0 Then rs_notify.Close()
                rs_notify = Nothing
            End If
            If Not IsNothing(connect_notify) Then
                If connect_notify.State > 0 Then connect_notify.Close()
                connect_notify = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - registro_notify_m1")
            Err.Clear()
        End Try
    End Sub

End Module
