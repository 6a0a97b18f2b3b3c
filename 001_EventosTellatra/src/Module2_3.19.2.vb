' Takes one event as a 14-value array and records it in several places. temp_dat_id_m3 first
' updates the latest-event history through hist_cuenta. It then inserts the event into temporales
' on the shared dbs connection and reads back the new row id. Finally it hands a string array to
' send_url_app_ext_m3 on a new thread. That worker checks app_ext_web_tipo for the account and
' tipo, records the notification in a separate noty_tellatra database through registro_notify_m3,
' and posts the event as a form to the address configured in app_ext_web. SQL is built by string
' concatenation with values passed through texto_sql, dates and times come from the module fields
' fecha_mon and hora_mon, and each level logs and clears its own errors.
Imports System.Threading
Imports System.Text
Partial Module Module2_3


    '----------------------------------------------------------------------------------------
    'historial de cuentas
    Private Function hist_cuenta(ByVal fecha_hst_cta0 As String, ByVal hora_hst_cta0 As String, ByVal cuenta_mst_hst_cta0 As String, ByVal nom_cuenta_hst_cta0 As String, ByVal particion_hst_cta0 As String, ByVal num_part_hst_cta0 As String, ByVal codigo_hst_cta0 As String, ByVal tipo_hst_cta0 As String, ByVal descripcion_hst_cta As String) As Boolean
        Dim rs As New ADODB.Recordset
        Try
            ' When val_cuenta_rpt returns True for the code, nothing is written but the function
            ' still returns True. The result is False only when an exception is caught, because
            ' the function then ends without a Return.
            If val_cuenta_rpt(codigo_hst_cta0) = False Then
                ' hist_cuentas keeps one row per cuenta_mst and num_part, so the latest event
                ' replaces the previous one and a new pair is inserted.
                rs.Open("select cuenta_mst, num_part from hist_cuentas where cuenta_mst = '" & texto_sql(cuenta_mst_hst_cta0) & "' and num_part = '" & texto_sql(num_part_hst_cta0) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs.EOF = False Then
                    dbs.Execute("update hist_cuentas set fecha = '" & texto_sql(fecha_hst_cta0) & "', hora = '" & texto_sql(hora_hst_cta0) & "', nom_cuenta = '" & texto_sql(nom_cuenta_hst_cta0) & "', particion = '" & texto_sql(particion_hst_cta0) & "', codigo = '" & texto_sql(codigo_hst_cta0) & "', tipo = '" & texto_sql(tipo_hst_cta0) & "', descripcion = '" & texto_sql(descripcion_hst_cta) & "' where cuenta_mst = '" & texto_sql(cuenta_mst_hst_cta0) & "' and num_part = '" & texto_sql(num_part_hst_cta0) & "'")
                Else
                    dbs.Execute("insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) values('" & texto_sql(fecha_hst_cta0) & "','" & texto_sql(hora_hst_cta0) & "','" & texto_sql(cuenta_mst_hst_cta0) & "','" & texto_sql(nom_cuenta_hst_cta0) & "','" & texto_sql(num_part_hst_cta0) & "','" & texto_sql(particion_hst_cta0) & "','" & texto_sql(codigo_hst_cta0) & "','" & texto_sql(tipo_hst_cta0) & "','" & texto_sql(descripcion_hst_cta) & "')")
                End If
                rs.Close()
            End If
            Return True
        Catch ex As Exception
            Err.Clear()
            ' rs may still be open if the update or insert threw, so it is closed here before
            ' logging.
            If rs Is Nothing = False Then
                If rs.State > ADODB.ObjectStateEnum.adStateClosed Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            ' The message is logged twice: once under a fixed label, and once with the account,
            ' partition, code and description so the failing row can be identified.
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - hist_cuentas")
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - hist_cuentas -  " & cuenta_mst_hst_cta0 & " - " & nom_cuenta_hst_cta0 + " num_part: " + num_part_hst_cta0 + " codigo: " + codigo_hst_cta0 + " particion:" + particion_hst_cta0 + " descrip: " + descripcion_hst_cta)
        End Try
    End Function

    ''' <summary>
    ''' Turns any value into text for a single-quoted SQL literal. Concatenating with an empty
    ''' string turns Nothing into an empty string. Backslashes are doubled because MySQL treats
    ''' backslash as an escape inside literals, and quotes are doubled to stay inside the literal.
    ''' For example O'Neil\x becomes O''Neil\\x.
    ''' </summary>
    Private Function texto_sql(ByVal valor As Object) As String
        Dim texto As String = "" & valor
        Return texto.Replace("\", "\\").Replace("'", "''")
    End Function

    '----------------------------------------------------------------------------------------
    'end historial de cuentas
    Private Sub temp_dat_id_m3(ByVal array_temp_dat_id_m3 As Object())
        ' The input is read by position, 0 through 13. These reads happen before any Try, so an
        ' array shorter than 14 items throws straight to the caller.
        Dim cuenta_mst_tmp_dts_id = array_temp_dat_id_m3(0)
        Dim nom_cuenta_tmp_dts_id = array_temp_dat_id_m3(1)
        Dim particion_tmp_dts_id = array_temp_dat_id_m3(2)
        Dim tipo_tmp_dts_id = array_temp_dat_id_m3(3)
        Dim prioridad_tmp_dts_id = array_temp_dat_id_m3(4)
        Dim codigo_tmp_dts_id = array_temp_dat_id_m3(5)
        Dim descripcion_tmp_dts_id = array_temp_dat_id_m3(6)
        Dim num_part_tmp_dts_id = array_temp_dat_id_m3(7)
        Dim estacion_tmp_dts_id = array_temp_dat_id_m3(8)
        Dim color_tmp_dts_id = array_temp_dat_id_m3(9)
        Dim estado_tmp_dts_id = array_temp_dat_id_m3(10)
        Dim procedimiento_tmp_dts_id = array_temp_dat_id_m3(11)
        Dim receptor_tmp_dts_id = array_temp_dat_id_m3(12)
        Dim linea_tmp_dts_id = array_temp_dat_id_m3(13)

        Try 'historial de cuentas
            ' The Boolean result is ignored. hist_cuenta logs its own failures, so the event is
            ' still inserted into temporales even when the history write fails.
            hist_cuenta(fecha_mon, hora_mon, cuenta_mst_tmp_dts_id, nom_cuenta_tmp_dts_id, particion_tmp_dts_id, num_part_tmp_dts_id, codigo_tmp_dts_id, tipo_tmp_dts_id, descripcion_tmp_dts_id)
            ' fecha_mon and hora_mon are module fields read at this moment. The same values go
            ' into the history row and into the array forwarded below.
            dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) VALUES('" & fecha_mon & "','" & hora_mon & "','" & texto_sql(cuenta_mst_tmp_dts_id) & "','" & texto_sql(nom_cuenta_tmp_dts_id) & "','" & texto_sql(particion_tmp_dts_id) & "','" & texto_sql(tipo_tmp_dts_id) & "','" & texto_sql(prioridad_tmp_dts_id) & "','" & texto_sql(codigo_tmp_dts_id) & "','" & texto_sql(descripcion_tmp_dts_id) & "','" & texto_sql(num_part_tmp_dts_id) & "','" & texto_sql(estacion_tmp_dts_id) & "','" & texto_sql(color_tmp_dts_id) & "','" & texto_sql(estado_tmp_dts_id) & "','" & texto_sql(procedimiento_tmp_dts_id) & "','" & texto_sql(receptor_tmp_dts_id) & "','" & texto_sql(linea_tmp_dts_id) & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)

            Try
                Dim rs_temp As New ADODB.Recordset
                Dim lastID As Long = 0
                Try
                    rs_temp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    ' LAST_INSERT_ID is per connection, so this must run on dbs right after the
                    ' temporales insert, with no other insert on dbs in between. If the read
                    ' fails, the handler below logs it and the event is not forwarded.
                    rs_temp.Open("SELECT LAST_INSERT_ID() AS UltimoID", dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

                    If Not rs_temp.EOF Then lastID = Convert.ToInt64(rs_temp.Fields("UltimoID").Value)
                Catch ex As Exception
                    ' Rethrowing lets the Finally close rs_temp first. The outer handler at the
                    ' end of this block then logs the failure.
                    Throw
                Finally
                    If rs_temp Is Nothing = False Then
                        If rs_temp.State > ADODB.ObjectStateEnum.adStateClosed Then
                            rs_temp.Close()
                        End If
                        rs_temp = Nothing
                    End If
                End Try

                ' Slots 0 to 15 are filled and slot 16 stays Nothing. Input slots 8 to 12 go to
                ' slots 10 to 14. send_url_app_ext_m3 reads these positions by index, so both
                ' sides must change together.
                Dim array_thread_send_app_ext(16) As String
                array_thread_send_app_ext(0) = fecha_mon
                array_thread_send_app_ext(1) = hora_mon
                array_thread_send_app_ext(2) = cuenta_mst_tmp_dts_id
                array_thread_send_app_ext(3) = nom_cuenta_tmp_dts_id
                array_thread_send_app_ext(4) = particion_tmp_dts_id
                array_thread_send_app_ext(5) = tipo_tmp_dts_id
                array_thread_send_app_ext(6) = prioridad_tmp_dts_id
                array_thread_send_app_ext(7) = codigo_tmp_dts_id
                array_thread_send_app_ext(8) = descripcion_tmp_dts_id
                array_thread_send_app_ext(9) = num_part_tmp_dts_id
                array_thread_send_app_ext(10) = estacion_tmp_dts_id
                array_thread_send_app_ext(11) = color_tmp_dts_id
                array_thread_send_app_ext(12) = estado_tmp_dts_id
                array_thread_send_app_ext(13) = procedimiento_tmp_dts_id
                array_thread_send_app_ext(14) = receptor_tmp_dts_id
                ' The Long id is stored as text here, and send_url_app_ext_m3 converts it back to
                ' a Double when it reads slot 15.
                array_thread_send_app_ext(15) = lastID

                ' thread_app_ext is a module-level field that each call overwrites. Earlier
                ' threads are neither tracked nor waited on, so this Sub returns while the lookup,
                ' notification and HTTP post run in the background.
                thread_app_ext = New Thread(AddressOf send_url_app_ext_m3)
                thread_app_ext.Start(array_thread_send_app_ext)
            Catch ex As Exception
                Err.Clear()
                ' Failures while reading the id or starting the thread go only to the Windows
                ' event log, not to errors_log.
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m3 " & codigo_tmp_dts_id & " - " & ex.Message)
            End Try

        Catch ex As Exception
            Err.Clear()
            ' This handler catches failures of the temporales insert and of the unescaped parts of
            ' it. They are written to errors_log twice and to the event log once.
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - temp_dat_id_m3")
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - temp_dat_id_m3 -  " & cuenta_mst_tmp_dts_id & " - " & nom_cuenta_tmp_dts_id & " num_part: " & num_part_tmp_dts_id & " codigo: " & codigo_tmp_dts_id & " particion:" & particion_tmp_dts_id & " descrip: " & descripcion_tmp_dts_id)
            eventlog_control.WriteEntry("temp_dat_id_m3 " & codigo_tmp_dts_id & " - " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on its own thread and receives the array built in temp_dat_id_m3. The Object parameter
    ''' is indexed through late binding, and each slot is converted to the declared local type as it
    ''' is read.
    ''' </summary>
    Private Sub send_url_app_ext_m3(ByVal array_datos_m3 As Object)
        Dim fecha As String = array_datos_m3(0) 'fecha
        Dim hora As String = array_datos_m3(1) 'hora
        Dim cuenta_mst As String = array_datos_m3(2) 'cuenta_mst
        Dim nom_cuenta As String = array_datos_m3(3) 'nom_cuenta
        Dim particion As String = array_datos_m3(4) 'particion
        Dim tipo As String = array_datos_m3(5) 'tipo
        Dim prioridad As String = array_datos_m3(6) 'prioridad
        Dim codigo As String = array_datos_m3(7) 'codigo
        Dim descripcion As String = array_datos_m3(8) 'descripcion
        Dim num_part As String = array_datos_m3(9) 'num_part
        Dim estacion As String = array_datos_m3(10) 'estacion
        Dim estado As String = array_datos_m3(11) 'estado
        Dim procedimiento As String = array_datos_m3(12) 'procedimiento
        Dim receptor As String = array_datos_m3(13) 'receptor
        Dim linea As String = array_datos_m3(14) 'linea
        Dim indice As Double = array_datos_m3(15) 'indice

        Try
            Try
                Dim rs As New ADODB.Recordset
                rs.Open("select * from app_ext_web_tipo where cuenta = '" & texto_sql(cuenta_mst) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' Nothing is recorded or posted unless app_ext_web_tipo has a row matching both
                ' this account and this tipo.
                If rs.EOF = False Then
                    Dim array_enviar_notificaciones(8) As String
                    array_enviar_notificaciones(0) = cuenta_mst
                    array_enviar_notificaciones(1) = nom_cuenta
                    array_enviar_notificaciones(2) = particion
                    array_enviar_notificaciones(3) = tipo
                    array_enviar_notificaciones(4) = prioridad
                    array_enviar_notificaciones(5) = codigo
                    array_enviar_notificaciones(6) = descripcion
                    array_enviar_notificaciones(7) = num_part
                    array_enviar_notificaciones(8) = Nothing

                    ' The notification is stored before the HTTP attempt. It is therefore kept
                    ' even when no address is enabled or the post fails.
                    registro_notify_m3(array_enviar_notificaciones)
                    Dim rs_app_ext_web As New ADODB.Recordset
                    Try
                        ' These ServicePointManager settings are process-wide. They apply to every
                        ' later web request made by the service, not only this one.
                        System.Net.ServicePointManager.Expect100Continue = True
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                        ' UploadValues sends mp as an application/x-www-form-urlencoded POST body
                        ' and blocks this worker thread until the server replies.
                        Dim wcclient As New Net.WebClient
                        Dim mp As New Collections.Specialized.NameValueCollection

                        mp.Add("fecha", fecha)
                        mp.Add("hora", hora)
                        mp.Add("cuenta", cuenta_mst)
                        mp.Add("nom_cuenta", nom_cuenta)
                        mp.Add("particion", particion)
                        mp.Add("tipo", tipo)
                        mp.Add("prioridad", prioridad)
                        mp.Add("codigo", codigo)
                        mp.Add("descripcion", descripcion)
                        mp.Add("num_part", num_part)
                        mp.Add("estacion", estacion)
                        mp.Add("estado", estado)
                        mp.Add("procedimiento", procedimiento)
                        mp.Add("receptor", receptor)
                        mp.Add("linea", linea)
                        ' indice arrives as a Double and is sent as text. It is 0 when the id
                        ' query found no row.
                        mp.Add("indice", indice)

                        ' Only the first row of app_ext_web is used as the target. With no rows,
                        ' or a null address or enable, no post is made and no error is logged.
                        rs_app_ext_web.Open("select * from app_ext_web", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_app_ext_web.EOF = False Then
                            If IsDBNull(rs_app_ext_web.Fields("address").Value) = False AndAlso IsDBNull(rs_app_ext_web.Fields("enable").Value) = False Then
                                ' Under late binding the enable text is converted to Boolean for
                                ' this comparison, so text such as True or 1 passes. Text that
                                ' cannot be converted throws and is logged by the handler below.
                                If rs_app_ext_web.Fields("address").Value.ToString <> "" AndAlso rs_app_ext_web.Fields("enable").Value.ToString = True Then
                                    Dim rsp_tmp3 = wcclient.UploadValues(rs_app_ext_web.Fields("address").Value.ToString, "POST", mp)
                                    Dim reply3 As String = New UTF8Encoding().GetString(rsp_tmp3)
                                End If
                            End If
                        End If
                        rs_app_ext_web.Close()
                        rs_app_ext_web = Nothing
                    Catch exsapp_ext As Exception
                        Err.Clear()
                        ' A State above 0 means the recordset is still open. It is closed before
                        ' logging so the connection is not left with an open cursor.
                        If rs_app_ext_web IsNot Nothing AndAlso rs_app_ext_web.State > 0 Then rs_app_ext_web.Close()
                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m3")
                        errors_log(exsapp_ext.Message, "Servicio Eventos - Reenvio App Ext _m3")
                        Err.Clear()
                    Finally

                    End Try
                End If
                rs.Close()
                rs = Nothing
            Catch ex As Exception
                Err.Clear()
                ' Failures in the app_ext_web_tipo lookup land here and are written to both the
                ' event log and errors_log. Post failures do not reach here, because they are
                ' caught one level in.
                eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m3.1")
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m3.1")
            End Try
        Catch ex_m3 As Exception
            ' Anything still escaping the nested blocks is cleared silently, so the worker thread
            ' does not end with an unhandled exception.
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Each call opens and closes its own connection to noty_tellatra. Every error is logged
    ''' and cleared, so notification logging can never break forwarding.
    ''' </summary>
    Public Sub registro_notify_m3(mensaje_m3 As Object)
        ' Only slots 0 to 7 are read; slot 8 of the caller's array is not used.
        Dim cuenta_mst_not_m3 As String = mensaje_m3(0)
        Dim nom_cuenta_not_m3 As String = mensaje_m3(1)
        Dim particion_not_m3 As String = mensaje_m3(2)
        Dim tipo_not_m3 As String = mensaje_m3(3)
        Dim prioridad_not_m3 As String = mensaje_m3(4)
        Dim codigo_not_m3 As String = mensaje_m3(5)
        Dim descripcion_not_m3 As String = mensaje_m3(6)
        Dim num_part_not_m3 As String = mensaje_m3(7)

        Dim rs_notify As New ADODB.Recordset
        Dim db_notify As New ADODB.Connection
        Try
            ' Checks whether the noty_tellatra schema exists by looking up its name through the
            ' base_ver connection. The result decides between a plain insert and first-time
            ' creation.
            rs_notify.Open("select" + " " + "schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver)
            If rs_notify.EOF = False Then
                ' carga_db opens db_notify on that schema. When it returns False, no row is
                ' inserted and no error is logged.
                If carga_db(db_notify, "noty_tellatra") = True Then
                    ' fecha_mon and hora_mon are read when this runs on the worker thread. They
                    ' can therefore differ from the values stored in temporales if the fields have
                    ' changed since the event was queued.
                    db_notify.Execute("insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES('" & fecha_mon & "','" & hora_mon & "','" & texto_sql(cuenta_mst_not_m3) & "','" & texto_sql(nom_cuenta_not_m3) & "','" & texto_sql(particion_not_m3) & "','" & texto_sql(tipo_not_m3) & "','" & texto_sql(prioridad_not_m3) & "','" & texto_sql(codigo_not_m3) & "','" & texto_sql(descripcion_not_m3) & "','" & texto_sql(num_part_not_m3) & "')")
                End If
            Else
                ' First use creates the schema with crear_basdat, then the hst_noty table, then
                ' the row. This way the notification that triggered the creation is still stored.
                If crear_basdat(base_ver, "noty_tellatra") = True Then
                    If carga_db(db_notify, "noty_tellatra") = True Then
                        ' IF NOT EXISTS lets this statement run without error when the table is
                        ' already present.
                        db_notify.Execute("CREATE TABLE If Not exists hst_noty (fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(100)  NULL,tipo  VARCHAR(100)  NULL,prioridad  VARCHAR(25)  NULL,codigo  VARCHAR(100)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                        db_notify.Execute("insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES('" & fecha_mon & "','" & hora_mon & "','" & texto_sql(cuenta_mst_not_m3) & "','" & texto_sql(nom_cuenta_not_m3) & "','" & texto_sql(particion_not_m3) & "','" & texto_sql(tipo_not_m3) & "','" & texto_sql(prioridad_not_m3) & "','" & texto_sql(codigo_not_m3) & "','" & texto_sql(descripcion_not_m3) & "','" & texto_sql(num_part_not_m3) & "')")
                    End If
                End If
            End If
            ' Cleanup is repeated on the success path and in the catch rather than placed in a
            ' Finally. Both copies must close rs_notify and db_notify, which this Sub creates and
            ' owns.
            If rs_notify Is Nothing = False Then
                If rs_notify.State > ADODB.ObjectStateEnum.adStateClosed Then
                    rs_notify.Close()
                End If
                rs_notify = Nothing
            End If

            If db_notify Is Nothing = False Then
                If db_notify.State > ADODB.ObjectStateEnum.adStateClosed Then
                    db_notify.Close()
                End If
                db_notify = Nothing
            End If
        Catch ex As Exception
            If rs_notify Is Nothing = False Then
                If rs_notify.State > ADODB.ObjectStateEnum.adStateClosed Then
                    rs_notify.Close()
                End If
                rs_notify = Nothing
            End If

            If db_notify Is Nothing = False Then
                If db_notify.State > ADODB.ObjectStateEnum.adStateClosed Then
                    db_notify.Close()
                End If
                db_notify = Nothing
            End If
            ' Logging happens only after both objects are closed, and the error is then cleared so
            ' that registro_notify_m3 never throws back into send_url_app_ext_m3.
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - registro_notify_m3")
            Err.Clear()
        End Try
    End Sub
End Module
