' Records alarm events and forwards them to an external web endpoint. temp_dat_id_m7 is the entry
' point. It keeps one row per cuenta_mst and num_part in hist_cuentas through hist_cuenta, inserts
' the event into temporales on the shared dbs connection, reads the generated id, and starts
' send_url_app_ext_m7 on a new thread with the event fields. That thread posts the event only for
' account and type pairs listed in app_ext_web_tipo, and first records it in the noty_tellatra
' database through registro_notify_m7. Parameterised statements go through comando_param_m7, and
' the other methods catch and log their own errors instead of throwing.
Imports System.Threading
Imports System.Net

Partial Module Module2_7


    ''' <summary>
    ''' Upserts the event into hist_cuentas unless val_cuenta_rpt returns True for this codigo, in
    ''' which case nothing is written. Returns True when the write succeeded or was skipped, and
    ''' False, the unassigned default, when anything threw; temp_dat_id_m7 ignores the result.
    ''' </summary>
    Private Function hist_cuenta(ByVal fecha_hst_cta0 As String, ByVal hora_hst_cta0 As String, ByVal cuenta_mst_hst_cta0 As String, ByVal nom_cuenta_hst_cta0 As String, _
                                 ByVal particion_hst_cta0 As String, ByVal num_part_hst_cta0 As String, ByVal codigo_hst_cta0 As String, ByVal tipo_hst_cta0 As String, ByVal descripcion_hst_cta As String) As Boolean

        Dim cta_temp As New ADODB.Recordset

        Try


            If val_cuenta_rpt(codigo_hst_cta0) = False Then

                ' The lookup only decides between update and insert; its read-only cursor is
                ' closed after the write.
                cta_temp.Open(comando_param_m7(dbs, "select cuenta_mst, num_part from hist_cuentas where cuenta_mst = ? and num_part = ?", {cuenta_mst_hst_cta0, num_part_hst_cta0}), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If Not cta_temp.EOF = True Then
                    ' An existing row has every other column overwritten, so the row holds the
                    ' values from the most recent call for that account and partition.
                    comando_param_m7(dbs, "update hist_cuentas set fecha = ?, hora = ?, nom_cuenta = ?, particion = ?, codigo = ?, tipo = ?, descripcion = ? where cuenta_mst = ? and num_part = ?", {fecha_hst_cta0, hora_hst_cta0, nom_cuenta_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta, cuenta_mst_hst_cta0, num_part_hst_cta0}).Execute()
                Else
                    comando_param_m7(dbs, "insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) values(?,?,?,?,?,?,?,?,?)", {fecha_hst_cta0, hora_hst_cta0, cuenta_mst_hst_cta0, nom_cuenta_hst_cta0, num_part_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta}).Execute()
                End If

                cta_temp.Close()

            End If

            hist_cuenta = True

        Catch ex As Exception
            Err.Clear()


            If Not IsNothing(cta_temp) = True Then
                If cta_temp.State > 0 Then cta_temp.Close()
                cta_temp = Nothing
            End If

            ' Logged twice: once plainly, once with the identifying fields of the event.
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - hist_cuentas")
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - hist_cuentas " & "-  " & cuenta_mst_hst_cta0 & " - " & nom_cuenta_hst_cta0 & " num_part: " & num_part_hst_cta0 & " codigo: " & codigo_hst_cta0 & " particion:" & particion_hst_cta0 & " descrip: " & descripcion_hst_cta)

        End Try

    End Function

    ''' <summary>
    ''' Builds but does not run a text command on the given connection. Each value becomes one
    ''' adVarWChar input parameter in array order, so values must match the ? placeholders one for
    ''' one. Callers either Execute it or pass it to Recordset.Open.
    ''' </summary>
    Private Function comando_param_m7(ByVal conexion_m7 As ADODB.Connection, ByVal sql_m7 As String, ByVal valores_m7 As Object()) As ADODB.Command

        Dim comando_m7 As New ADODB.Command
        comando_m7.ActiveConnection = conexion_m7
        comando_m7.CommandType = ADODB.CommandTypeEnum.adCmdText
        comando_m7.CommandText = sql_m7

        For Each valor_m7 As Object In valores_m7
            ' Concatenating with an empty string turns Nothing into "", so a missing value is
            ' stored as empty text rather than NULL.
            Dim texto_m7 As String = valor_m7 & ""
            ' The size is the text length with a floor of 1: "ABC" gets size 3, and "" gets size 1
            ' instead of 0.
            comando_m7.Parameters.Append(comando_m7.CreateParameter(, ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto_m7.Length), texto_m7))
        Next

        Return comando_m7

    End Function

    ''' <summary>
    ''' Expects a 14-slot array: cuenta, nombre, particion, tipo, prioridad, codigo, descripcion,
    ''' num_part, estacion, estado, procedimiento, receptor, linea, id_pop. The event time comes
    ''' from the module fields fecha_mon and hora_mon, not from the array.
    ''' </summary>
    Private Sub temp_dat_id_m7(array_temp_dat_id_m7 As Object())

        Dim cta_mst As Object = array_temp_dat_id_m7(0)
        Dim nom_cta As Object = array_temp_dat_id_m7(1)
        Dim pari As Object = array_temp_dat_id_m7(2)
        Dim tipo As Object = array_temp_dat_id_m7(3)
        Dim prioridad As Object = array_temp_dat_id_m7(4)
        Dim code As Object = array_temp_dat_id_m7(5)
        Dim descrip As Object = array_temp_dat_id_m7(6)
        Dim num_par As Object = array_temp_dat_id_m7(7)
        Dim estac As Object = array_temp_dat_id_m7(8)
        Dim stat As Object = array_temp_dat_id_m7(9)
        Dim procedim As Object = array_temp_dat_id_m7(10)
        Dim rece As Object = array_temp_dat_id_m7(11)
        Dim linea_ As Object = array_temp_dat_id_m7(12)
        Dim id_pop As Object = array_temp_dat_id_m7(13)

        Try

            ' Runs before the temporales insert, so any insert it makes on dbs cannot be the one
            ' LAST_INSERT_ID reports. Its own errors are logged inside it and do not stop this
            ' event.
            hist_cuenta(fecha_mon, hora_mon, cta_mst, nom_cta, pari, num_par, code, tipo, descrip)


            ' Sixteen placeholders: fecha and hora plus the 14 array values. If this throws, the
            ' id lookup and the web forward are skipped and the outer handler logs it.
            comando_param_m7(dbs, "INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", {fecha_mon, hora_mon, cta_mst, nom_cta, pari, tipo, prioridad, code, descrip, num_par, estac, stat, procedim, rece, linea_, id_pop}).Execute()


            Try
                Dim cta_t_m7 As New ADODB.Recordset
                Dim valor_temp_t_m7 As Long = 0

                Try
                    cta_t_m7.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    ' MySQL keeps LAST_INSERT_ID per connection, so this must run on dbs straight
                    ' after the temporales insert, with no other insert on dbs in between. If it
                    ' returns no row, the index stays 0 and the event is posted with indice 0. If
                    ' it fails, the handler below logs it and the event is not posted.
                    cta_t_m7.Open("SELECT LAST_INSERT_ID() AS UltimoID", dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not cta_t_m7.EOF Then
                        valor_temp_t_m7 = Convert.ToInt64(cta_t_m7.Fields("UltimoID").Value)
                    End If
                Catch ex As Exception
                    ' Rethrown only so the Finally still releases the recordset before the error
                    ' reaches the handler below.
                    Throw
                Finally
                    If Not IsNothing(cta_t_m7) = True Then
                        If cta_t_m7.State > 0 Then cta_t_m7.Close()
                        cta_t_m7 = Nothing
                    End If
                End Try

                ' Upper bound 16 gives 17 slots. Slots 0 to 15 are filled and slot 16 stays
                ' Nothing. Fecha and hora come first, id_pop is dropped, and the temporales id
                ' takes slot 15 as text, so id 57 becomes "57".
                Dim array_m7(16) As String

                array_m7(0) = fecha_mon
                array_m7(1) = hora_mon
                array_m7(2) = cta_mst
                array_m7(3) = nom_cta
                array_m7(4) = pari
                array_m7(5) = tipo
                array_m7(6) = prioridad
                array_m7(7) = code
                array_m7(8) = descrip
                array_m7(9) = num_par
                array_m7(10) = estac
                array_m7(11) = stat
                array_m7(12) = procedim
                array_m7(13) = rece
                array_m7(14) = linea_
                array_m7(15) = valor_temp_t_m7

                ' Each event gets its own thread. The shared thread_app_ext field only holds the
                ' latest one, and earlier threads keep running. The web forward therefore finishes
                ' after this method has returned.
                thread_app_ext = New Thread(AddressOf send_url_app_ext_m7)
                thread_app_ext.Start(array_m7)

            Catch ex As Exception
                Err.Clear()

                ' Logged only to the event log. The event stays in temporales but is not
                ' forwarded.
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m7 " & code & " - " & ex.Message)

            End Try

        Catch ex As Exception
            Err.Clear()

            errors_log(ex.Message, "Servicio Eventos - Module2.7 - temp_dat_id_m7")
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - temp_dat_id_m7 " & "-  " & cta_mst & " - " & nom_cta & " num_part: " & num_par & " codigo: " & code & " particion:" & pari & " descrip: " & descrip)

            eventlog_control.WriteEntry("temp_dat_id_m7 " & code & " - " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Thread body started by temp_dat_id_m7. It reads the 16 values in the slot order written
    ''' there, with the temporales id in slot 15.
    ''' </summary>
    Private Sub send_url_app_ext_m7(array_datos_m7 As Object)

        Dim array_fecha_m7 As String = array_datos_m7(0)
        Dim array_hora_m7 As String = array_datos_m7(1)
        Dim array_cuenta_m7 As String = array_datos_m7(2)
        Dim array_nom_cuenta_m7 As String = array_datos_m7(3)
        Dim array_particion_m7 As String = array_datos_m7(4)
        Dim array_tipo_m7 As String = array_datos_m7(5)
        Dim array_prioridad_m7 As String = array_datos_m7(6)
        Dim array_codigo_m7 As String = array_datos_m7(7)
        Dim array_descripcion_m7 As String = array_datos_m7(8)
        Dim array_num_part_m7 As String = array_datos_m7(9)
        Dim array_estacion_m7 As String = array_datos_m7(10)
        Dim array_estado_m7 As String = array_datos_m7(11)
        Dim array_proceso_m7 As String = array_datos_m7(12)
        Dim array_recep_m7 As String = array_datos_m7(13)
        Dim array_linea_m7 As String = array_datos_m7(14)
        Dim array_index_m7 As Double = array_datos_m7(15)

        Try

            Dim app_ext_tipo_m7 As New ADODB.Recordset

            Try

                ' Forwarding is opt-in. Only an account and type pair with a row in
                ' app_ext_web_tipo goes further; otherwise the lookup is closed and the thread
                ' ends.
                app_ext_tipo_m7.Open(comando_param_m7(dbs, "select * from app_ext_web_tipo where cuenta = ? and tipo = ?", {array_cuenta_m7, array_tipo_m7}), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If app_ext_tipo_m7.EOF = False Then

                    ' The ninth slot is Nothing, and registro_notify_m7 reads only slots 0 to 7.
                    ' The notification is recorded before the POST, so it is kept even when the
                    ' POST fails.
                    registro_notify_m7({array_cuenta_m7, array_nom_cuenta_m7, array_particion_m7, array_tipo_m7, array_prioridad_m7, array_codigo_m7, array_descripcion_m7, array_num_part_m7, Nothing})

                    Dim dt_app_ext_m7 As New ADODB.Recordset
                    Try

                        ' These ServicePointManager settings are process-wide, so they apply to
                        ' every later HTTP call in the service, not only this one.
                        ServicePointManager.Expect100Continue = True
                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                        Dim send_wc_m7 As New System.Net.WebClient
                        Dim envio_app_m7 As String
                        Dim msg_app_m7 As String

                        Dim mydata_m7 As Collections.Specialized.NameValueCollection = New Collections.Specialized.NameValueCollection()
                        mydata_m7.Add("fecha", array_fecha_m7)
                        mydata_m7.Add("hora", array_hora_m7)
                        mydata_m7.Add("cuenta", array_cuenta_m7)
                        mydata_m7.Add("nom_cuenta", array_nom_cuenta_m7)
                        mydata_m7.Add("particion", array_particion_m7)
                        mydata_m7.Add("tipo", array_tipo_m7)
                        mydata_m7.Add("prioridad", array_prioridad_m7)
                        mydata_m7.Add("codigo", array_codigo_m7)
                        mydata_m7.Add("descripcion", array_descripcion_m7)
                        mydata_m7.Add("num_part", array_num_part_m7)
                        mydata_m7.Add("estacion", array_estacion_m7)
                        mydata_m7.Add("estado", array_estado_m7)
                        mydata_m7.Add("procedimiento", array_proceso_m7)
                        mydata_m7.Add("receptor", array_recep_m7)
                        mydata_m7.Add("linea", array_linea_m7)
                        ' The id goes back to text here, so 57 is sent as "57".
                        mydata_m7.Add("indice", array_index_m7)

                        ' Only the first row of app_ext_web is read, and its address is the single
                        ' POST target.
                        dt_app_ext_m7.Open("select * from app_ext_web", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If dt_app_ext_m7.EOF = False Then
                            If Not IsDBNull(dt_app_ext_m7.Fields("address").Value) = True _
                            AndAlso Not IsDBNull(dt_app_ext_m7.Fields("enable").Value) = True Then
                                If Not dt_app_ext_m7.Fields("address").Value.ToString = "" Then
                                    ' enable goes through CBool on its text, so "True" or a
                                    ' non-zero number enables it. Other text throws, and the
                                    ' handler below logs it.
                                    If CBool(dt_app_ext_m7.Fields("enable").Value.ToString) Then
                                        ' UploadValues sends the fields as a form-encoded POST and
                                        ' blocks this thread until the reply arrives. The decoded
                                        ' reply is not used after this.
                                        Dim results_m7() = send_wc_m7.UploadValues(dt_app_ext_m7.Fields("address").Value.ToString, "POST", mydata_m7)
                                        msg_app_m7 = (New System.Text.UTF8Encoding).GetString(results_m7)
                                    End If
                                End If
                            End If
                        End If

                        dt_app_ext_m7.Close()
                        dt_app_ext_m7 = Nothing

                    Catch ex As Exception
                        Err.Clear()
                        If dt_app_ext_m7 IsNot Nothing AndAlso dt_app_ext_m7.State > 0 Then dt_app_ext_m7.Close()
                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m7")
                        errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m7")
                        Err.Clear()
                    Finally

                    End Try

                End If
                app_ext_tipo_m7.Close()
                app_ext_tipo_m7 = Nothing
            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m7.1")
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m7.1")

            End Try

        Catch ex As Exception
            ' Swallows anything left over without logging, so the thread ends quietly.
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Stores one row per forwarded event in hst_noty in the noty_tellatra database, and creates
    ''' the database and table when the schema is missing. The connection it opens is its own and is
    ''' closed before return on both success and failure.
    ''' </summary>
    Sub registro_notify_m7(mensaje_m7 As Object)

        'cuenta_mst, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part

        Dim mensaje_cuenta_mst_m7 As String = mensaje_m7(0)
        Dim mensaje_nom_cuenta_m7 As String = mensaje_m7(1)
        Dim mensaje_particion_m7 As String = mensaje_m7(2)
        Dim mensaje_tipo_m7 As String = mensaje_m7(3)
        Dim mensaje_prioridad_m7 As String = mensaje_m7(4)
        Dim mensaje_codigo_m7 As String = mensaje_m7(5)
        Dim mensaje_descripcion_m7 As String = mensaje_m7(6)
        Dim mensaje_num_part_m7 As String = mensaje_m7(7)

        Dim consult_base_m7 As New ADODB.Recordset
        Dim conn_insert_m7 As New ADODB.Connection

        Try
            ' base_ver is queried for the schema name to learn whether noty_tellatra exists yet.
            consult_base_m7.Open("select schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver)

            If Not consult_base_m7.EOF = True Then
                ' If carga_db returns False, nothing is recorded; carga_db logs the error.
                If carga_db(conn_insert_m7, "noty_tellatra") Then
                    ' The timestamp uses fecha_mon and hora_mon as they are when this runs on the
                    ' background thread, not the fecha carried in the event array.
                    comando_param_m7(conn_insert_m7, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", {fecha_mon, hora_mon, mensaje_cuenta_mst_m7, mensaje_nom_cuenta_m7, mensaje_particion_m7, mensaje_tipo_m7, mensaje_prioridad_m7, mensaje_codigo_m7, mensaje_descripcion_m7, mensaje_num_part_m7}).Execute()
                End If
            Else

                ' The table is created only on this path, right after the database. If the
                ' database exists but hst_noty does not, the insert above throws and is logged.
                If crear_basdat(base_ver, "noty_tellatra") Then

                    If carga_db(conn_insert_m7, "noty_tellatra") Then
                        ' id serial gives each row its own key. temp1 to temp4 are never written
                        ' here.
                        conn_insert_m7.Execute("CREATE TABLE If Not exists hst_noty (fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(100)  NULL,tipo  VARCHAR(100)  NULL,prioridad  VARCHAR(25)  NULL,codigo  VARCHAR(100)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                        comando_param_m7(conn_insert_m7, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", {fecha_mon, hora_mon, mensaje_cuenta_mst_m7, mensaje_nom_cuenta_m7, mensaje_particion_m7, mensaje_tipo_m7, mensaje_prioridad_m7, mensaje_codigo_m7, mensaje_descripcion_m7, mensaje_num_part_m7}).Execute()
                    End If

                End If

            End If

            ' The same cleanup is repeated in the handler so that both paths release the recordset
            ' and connection.
            If Not consult_base_m7 Is Nothing Then
                If consult_base_m7.State > 0 Then consult_base_m7.Close()
                consult_base_m7 = Nothing
            End If

            If Not conn_insert_m7 Is Nothing Then
                If conn_insert_m7.State > 0 Then conn_insert_m7.Close()
                conn_insert_m7 = Nothing
            End If

        Catch ex As Exception

            If Not consult_base_m7 Is Nothing Then
                If consult_base_m7.State > 0 Then consult_base_m7.Close()
                consult_base_m7 = Nothing
            End If

            If Not conn_insert_m7 Is Nothing Then
                If conn_insert_m7.State > 0 Then conn_insert_m7.Close()
                conn_insert_m7 = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.7 - registro_notify_m7")
            Err.Clear()

        End Try

    End Sub


End Module
