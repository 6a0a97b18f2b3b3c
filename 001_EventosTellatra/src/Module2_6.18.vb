Partial Module Module2_6

    ''' <summary>
    ''' Builds an ADO text command on the given connection and binds each extra argument, in order,
    ''' to the next ? placeholder. Callers must therefore pass values in the same order as the
    ''' placeholders appear in the SQL.
    ''' </summary>
    Private Function comando_sql(ByVal conexion_sql As ADODB.Connection, ByVal texto_sql As String, ByVal ParamArray valores_sql() As Object) As ADODB.Command

        Dim cmd_sql As New ADODB.Command
        cmd_sql.ActiveConnection = conexion_sql
        cmd_sql.CommandText = texto_sql
        cmd_sql.CommandType = ADODB.CommandTypeEnum.adCmdText

        For Each valor_sql As Object In valores_sql
            ' Every value is bound as adVarChar text. Convert.ToString turns Nothing into an empty
            ' string, so a missing value is stored as "" rather than NULL.
            Dim texto_valor As String = Convert.ToString(valor_sql)
            ' The parameter size is the text length, floored at 1 so that an empty string still
            ' gets a positive size. For example, "Zona 3" is bound with size 6 and "" with size 1.
            cmd_sql.Parameters.Append(cmd_sql.CreateParameter("", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto_valor.Length), texto_valor))
        Next

        Return cmd_sql

    End Function

    ''' <summary>
    ''' Keeps one row in hist_cuentas per cuenta_mst and num_part pair, holding that pair's latest
    ''' event. Returns True on success or when the code is skipped, and False after any exception,
    ''' because the Catch block exits without a Return.
    ''' </summary>
    Private Function hist_cuenta(ByVal fecha_hst_cta0 As String, ByVal hora_hst_cta0 As String, ByVal cuenta_mst_hst_cta0 As String, ByVal nom_cuenta_hst_cta0 As String, ByVal particion_hst_cta0 As String, ByVal num_part_hst_cta0 As String, ByVal codigo_hst_cta0 As String, ByVal tipo_hst_cta0 As String, ByVal descripcion_hst_cta As String) As Boolean


        Dim rs_hist_cta As New ADODB.Recordset, rta_hist_cta As Integer


        Try

            ' When val_cuenta_rpt accepts the code, nothing is written, yet the function still
            ' reports True.
            If val_cuenta_rpt(codigo_hst_cta0) = True Then

            Else

                ' A read-only lookup only decides whether the pair already has a row. The update
                ' and insert below run as separate commands, not through this recordset.
                rs_hist_cta.Open(comando_sql(dbs, "select cuenta_mst, num_part from hist_cuentas where cuenta_mst = ? and num_part = ?", cuenta_mst_hst_cta0, num_part_hst_cta0), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' A row already exists for this account and partition number, so it is overwritten
                ' in place. This keeps exactly one row per pair instead of adding a new one.
                If rs_hist_cta.EOF = False Then

                    comando_sql(dbs, "update hist_cuentas set fecha = ?, hora = ?, nom_cuenta = ?, particion = ?, codigo = ?, tipo = ?, descripcion = ? where cuenta_mst = ? and num_part = ?", fecha_hst_cta0, hora_hst_cta0, nom_cuenta_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta, cuenta_mst_hst_cta0, num_part_hst_cta0).Execute()

                Else

                    comando_sql(dbs, "insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) values(?,?,?,?,?,?,?,?,?)", fecha_hst_cta0, hora_hst_cta0, cuenta_mst_hst_cta0, nom_cuenta_hst_cta0, num_part_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta).Execute()
                End If
                ' The recordset is closed here only on the normal path. The Catch block closes it
                ' if an exception skips this line.
                rs_hist_cta.Close()

            End If

            Return True
        Catch ex As Exception
            Err.Clear()
            If rs_hist_cta IsNot Nothing Then
                If rs_hist_cta.State > 0 Then
                    rs_hist_cta.Close()
                End If
                rs_hist_cta = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - hist_cuentas")

            ' The second log entry repeats the message with the event's key fields, so a failed
            ' row can be traced to its account and partition.
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - hist_cuentas -  " & cuenta_mst_hst_cta0 & " - " & nom_cuenta_hst_cta0 & " num_part: " & num_part_hst_cta0 & " codigo: " & codigo_hst_cta0 & " particion:" & particion_hst_cta0 & " descrip: " & descripcion_hst_cta)

        End Try

    End Function


    ''' <summary>
    ''' Takes one event as a positional array with at least 14 elements. It updates the per-account
    ''' history, queues the event in temporales, reads back the new row's id and hands everything to
    ''' a background thread for external notification. fecha_mon and hora_mon are read from shared
    ''' state at call time, so they stamp both tables with the same date and time.
    ''' </summary>
    Private Sub temp_dat_id_m6(ByVal ParamArray array_temp_dat_id_m6() As Object)

        Dim variable_cuenta_mst_nom_id_m6 = array_temp_dat_id_m6(0)
        Dim variable_nom_cuenta_id_m6 = array_temp_dat_id_m6(1)
        Dim variable_particion_id_m6 = array_temp_dat_id_m6(2)
        Dim variable_tipo_id_m6 = array_temp_dat_id_m6(3)
        Dim variable_evento_id_m6 = array_temp_dat_id_m6(4)
        Dim variable_codigo_id_m6 = array_temp_dat_id_m6(5)
        Dim variable_descrip_id_m6 = array_temp_dat_id_m6(6)
        Dim variable_particion_id_m6_2 = array_temp_dat_id_m6(7)
        Dim variable_particion_id_m6_3 = array_temp_dat_id_m6(8)
        Dim variable_particion_id_m6_4 = array_temp_dat_id_m6(9)
        Dim variable_particion_id_m6_5 = array_temp_dat_id_m6(10)
        Dim variable_particion_id_m6_6 = array_temp_dat_id_m6(11)
        Dim variable_particion_id_m6_7 = array_temp_dat_id_m6(12)
        Dim variable_particion_id_m6_8 = array_temp_dat_id_m6(13)

        Try

            ' The return value of hist_cuenta is ignored. A failed history update does not stop
            ' the event from being queued in temporales.
            hist_cuenta(fecha_mon, hora_mon, variable_cuenta_mst_nom_id_m6, variable_nom_cuenta_id_m6, variable_particion_id_m6, variable_particion_id_m6_2, variable_codigo_id_m6, variable_tipo_id_m6, variable_descrip_id_m6)
            ' Elements 7 to 13 fill num_part, color, estado, procedimiento, receptor, linea and
            ' id_pop_up in that order, so the array's order must match this column list.
            comando_sql(dbs, "INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, variable_cuenta_mst_nom_id_m6, variable_nom_cuenta_id_m6, variable_particion_id_m6, variable_tipo_id_m6, variable_evento_id_m6, variable_codigo_id_m6, variable_descrip_id_m6, variable_particion_id_m6_2, variable_particion_id_m6_3, variable_particion_id_m6_4, variable_particion_id_m6_5, variable_particion_id_m6_6, variable_particion_id_m6_7, variable_particion_id_m6_8).Execute()

            Try
                ' id_temp stays 0 when the id query returns no row. The notification is then sent
                ' with indice 0.
                Dim id_temp As Int64 = 0
                Dim rs_temp_id As New ADODB.Recordset

                Try
                    rs_temp_id.CursorLocation = ADODB.CursorLocationEnum.adUseClient


                    'Recuperamos el último ID
                    rs_temp_id.Open("SELECT LAST_INSERT_ID() AS UltimoID", dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_temp_id.EOF = False Then
                        id_temp = Convert.ToInt64(rs_temp_id.Fields("UltimoID").Value)
                    End If
                Catch ex As Exception
                    ' A failure to read the id goes to the handler below, which logs it, and no
                    ' notification thread is started.
                    Throw

                Finally
                    If rs_temp_id IsNot Nothing Then
                        If rs_temp_id.State > 0 Then
                            rs_temp_id.Close()
                        End If
                        rs_temp_id = Nothing
                    End If
                End Try


                ' The array is typed String(), so id_temp is stored as its decimal text. For
                ' example, 1542 becomes "1542", and the worker converts it back to a number.
                ' Element 13 (id_pop_up) is not carried over.
                Dim array_datos_m6 As String() = New String() {fecha_mon, hora_mon, variable_cuenta_mst_nom_id_m6, variable_nom_cuenta_id_m6, variable_particion_id_m6, variable_tipo_id_m6, variable_evento_id_m6, variable_codigo_id_m6, variable_descrip_id_m6, variable_particion_id_m6_2, variable_particion_id_m6_3, variable_particion_id_m6_4, variable_particion_id_m6_5, variable_particion_id_m6_6, variable_particion_id_m6_7, id_temp, Nothing}
                ' A new thread is started for every event, so the HTTP call does not block event
                ' intake. thread_app_ext only keeps a reference to the most recently started
                ' thread.
                thread_app_ext = New Threading.Thread(AddressOf send_url_app_ext_m6)
                thread_app_ext.Start(array_datos_m6)

            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m6 " & variable_codigo_id_m6 & " - " & ex.Message)
            End Try

        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - temp_dat_id_m6")
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - temp_dat_id_m6 -  " & variable_cuenta_mst_nom_id_m6 & " - " & variable_nom_cuenta_id_m6 & " num_part: " & variable_particion_id_m6_2 & " codigo: " & variable_codigo_id_m6 & " particion:" & variable_particion_id_m6 & " descrip: " & variable_descrip_id_m6)
            eventlog_control.WriteEntry("temp_dat_id_m6 " & variable_codigo_id_m6 & " - " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on its own thread with the 17-element array built by temp_dat_id_m6. It sends the event
    ''' only when app_ext_web_tipo lists the account together with the value in element 5. The
    ''' variable names here do not match the column meaning of each position, so the positions are
    ''' what count.
    ''' </summary>
    Private Sub send_url_app_ext_m6(ByVal array_datos_m6 As Object)

        Dim fecha_app_ext_m6 As String = array_datos_m6(0)
        Dim hora_app_ext_m6 As String = array_datos_m6(1)
        Dim cuenta_mst_app_ext_m6 As String = array_datos_m6(2)
        Dim nom_cuenta_app_ext_m6 As String = array_datos_m6(3)
        Dim particion_app_ext_m6 As String = array_datos_m6(4)
        Dim evento_app_ext_m6 As String = array_datos_m6(5)
        Dim zona_app_ext_m6 As String = array_datos_m6(6)
        Dim codigo_app_ext_m6 As String = array_datos_m6(7)
        Dim descripcion_app_ext_m6 As String = array_datos_m6(8)
        Dim v_9_app_ext_m6 As String = array_datos_m6(9)
        Dim v_10_app_ext_m6 As String = array_datos_m6(10)
        Dim v_11_app_ext_m6 As String = array_datos_m6(11)
        Dim v_12_app_ext_m6 As String = array_datos_m6(12)
        Dim v_13_app_ext_m6 As String = array_datos_m6(13)
        Dim v_14_app_ext_m6 As String = array_datos_m6(14)
        ' Element 15 holds the temporales id as text, and an implicit conversion turns it into a
        ' Double, so "1542" becomes 1542.0.
        Dim indice_nativo As Double = array_datos_m6(15)

        Try

            Try
                Dim reg_app_ext_tipo_m6 As New ADODB.Recordset
                reg_app_ext_tipo_m6.Open(comando_sql(dbs, "select * from app_ext_web_tipo where cuenta = ? and tipo = ?", cuenta_mst_app_ext_m6, evento_app_ext_m6), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' The lookup row acts only as a filter. When the account and type are listed, the
                ' notification is logged in the history database before the POST is attempted, so
                ' it is recorded even if the send fails.
                If reg_app_ext_tipo_m6.EOF = False Then

                    'Registrar Notify en historico
                    registro_notify_m6({cuenta_mst_app_ext_m6, nom_cuenta_app_ext_m6, particion_app_ext_m6, evento_app_ext_m6, zona_app_ext_m6, codigo_app_ext_m6, descripcion_app_ext_m6, v_9_app_ext_m6, Nothing})

                    Dim app_ext_web_rs As New ADODB.Recordset
                    Try
                        'Envio de URL App_Ext_Web
                        System.Net.ServicePointManager.Expect100Continue = True
                        ' Both ServicePointManager settings are process-wide. They therefore also
                        ' apply to every other HTTP call the service makes.
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                        Dim cliente_rws_app_ext As New System.Net.WebClient()
                        Dim dataCollection_app_ext As New System.Collections.Specialized.NameValueCollection

                        dataCollection_app_ext.Add("fecha", fecha_app_ext_m6)
                        dataCollection_app_ext.Add("hora", hora_app_ext_m6)
                        dataCollection_app_ext.Add("cuenta", cuenta_mst_app_ext_m6)
                        dataCollection_app_ext.Add("nom_cuenta", nom_cuenta_app_ext_m6)
                        dataCollection_app_ext.Add("particion", particion_app_ext_m6)

                        dataCollection_app_ext.Add("tipo", evento_app_ext_m6)
                        dataCollection_app_ext.Add("prioridad", zona_app_ext_m6)
                        dataCollection_app_ext.Add("codigo", codigo_app_ext_m6)
                        dataCollection_app_ext.Add("descripcion", descripcion_app_ext_m6)
                        dataCollection_app_ext.Add("num_part", v_9_app_ext_m6)

                        dataCollection_app_ext.Add("estacion", v_10_app_ext_m6)
                        dataCollection_app_ext.Add("estado", v_11_app_ext_m6)
                        dataCollection_app_ext.Add("procedimiento", v_12_app_ext_m6)
                        dataCollection_app_ext.Add("receptor", v_13_app_ext_m6)
                        dataCollection_app_ext.Add("linea", v_14_app_ext_m6)

                        ' The Double index is converted back to text when it is added to the
                        ' collection, so it is posted as the field "indice".
                        dataCollection_app_ext.Add("indice", indice_nativo)

                        ' Only the first row of app_ext_web is used. It must have a non-null,
                        ' non-empty address and a non-null enable value before anything is posted.
                        app_ext_web_rs.Open("select * from app_ext_web", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If app_ext_web_rs.EOF = False Then

                            If IsDBNull(app_ext_web_rs.Fields("address").Value) = False Then

                                If IsDBNull(app_ext_web_rs.Fields("enable").Value) = False Then

                                    If app_ext_web_rs.Fields("address").Value.ToString <> "" Then

                                        ' CBool accepts "True" or "False" and numeric text such as
                                        ' "1" or "0". Any other text throws, and the inner Catch
                                        ' logs it.
                                        If CBool(app_ext_web_rs.Fields("enable").Value.ToString) Then
                                            Dim responseArray As Byte() = cliente_rws_app_ext.UploadValues(app_ext_web_rs.Fields("address").Value.ToString, "POST", dataCollection_app_ext)

                                            Dim respuesta_app_ext As String = New System.Text.UTF8Encoding().GetString(responseArray)

                                        End If

                                    End If

                                End If
                            End If

                        End If

                        app_ext_web_rs.Close()
                        app_ext_web_rs = Nothing

                    Catch ex As Exception
                        Err.Clear()
                        If app_ext_web_rs IsNot Nothing AndAlso app_ext_web_rs.State > 0 Then app_ext_web_rs.Close()
                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m6")
                        errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m6")

                        Err.Clear()
                    Finally

                    End Try

                End If
                ' The recordset is closed on the normal path only. If an exception is thrown
                ' before this line, it is left for the outer handler without being closed.
                reg_app_ext_tipo_m6.Close() : reg_app_ext_tipo_m6 = Nothing
            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m6.1")
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m6.1")
            End Try

        Catch ex As Exception
            ' Any exception that escapes the inner handlers is swallowed here, so the worker
            ' thread never ends with an unhandled error.
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' 0: cuenta,1: nom_cuenta,2: particion,3: tipo,4: prioridad,5: codigo,6: descripcion,7: num_part
    ''' </summary>
    Public Sub registro_notify_m6(ByVal mensaje_m6)

        ' Element 4 is written to the prioridad column, element 5 to codigo, element 6 to
        ' descripcion and element 7 to num_part, following the summary above rather than the
        ' variable names.
        Dim cuenta_noty_m6 As String = mensaje_m6(0)
        Dim nom_cuenta_noty_m6 As String = mensaje_m6(1)
        Dim particion_noty_m6 As String = mensaje_m6(2)
        Dim tipo_noty_m6 As String = mensaje_m6(3)
        Dim evento_noty_m6 As String = mensaje_m6(4)
        Dim zona_noty_m6 As String = mensaje_m6(5)
        Dim cod_noty_m6 As String = mensaje_m6(6)
        Dim desc_noty_m6 As String = mensaje_m6(7)


        Dim schema_rs_notify As New ADODB.Recordset, dbs_notify As New ADODB.Connection

        Try

            ' Checks the schemata table on base_ver to see whether the noty_tellatra schema exists
            ' before connecting to it.
            schema_rs_notify.Open("select schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver, ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified)

            If schema_rs_notify.EOF = False Then

                ' If carga_db cannot open the connection, the record is dropped; carga_db logs the
                ' error.
                If carga_db(dbs_notify, "noty_tellatra") = True Then

                    comando_sql(dbs_notify, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_noty_m6, nom_cuenta_noty_m6, particion_noty_m6, tipo_noty_m6, evento_noty_m6, zona_noty_m6, cod_noty_m6, desc_noty_m6).Execute()

                End If
            Else

                ' When the schema is missing, it is created first. The table is then created on
                ' the new connection, and the record is written in the same pass.
                If crear_basdat(base_ver, "noty_tellatra") = True Then

                    If carga_db(dbs_notify, "noty_tellatra") = True Then

                        ' The table uses IF NOT EXISTS, so running this again against a schema
                        ' that already has hst_noty does nothing.
                        dbs_notify.Execute("CREATE TABLE If Not exists hst_noty (fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(100)  NULL,tipo  VARCHAR(100)  NULL,prioridad  VARCHAR(25)  NULL,codigo  VARCHAR(100)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")

                        comando_sql(dbs_notify, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_noty_m6, nom_cuenta_noty_m6, particion_noty_m6, tipo_noty_m6, evento_noty_m6, zona_noty_m6, cod_noty_m6, desc_noty_m6).Execute()

                    End If
                End If
            End If

            ' Both the schema recordset and the private noty_tellatra connection are closed on every
            ' normal path. The connection is opened again for each notification and is never
            ' shared with dbs.
            If schema_rs_notify IsNot Nothing Then
                If schema_rs_notify.State > 0 Then
                    schema_rs_notify.Close()
                End If
                schema_rs_notify = Nothing
            End If

            If dbs_notify IsNot Nothing Then
                If dbs_notify.State > 0 Then
                    dbs_notify.Close()
                End If
                dbs_notify = Nothing
            End If

        Catch ex As Exception

            If schema_rs_notify IsNot Nothing Then
                If schema_rs_notify.State > 0 Then
                    schema_rs_notify.Close()
                End If
                schema_rs_notify = Nothing
            End If

            If dbs_notify IsNot Nothing Then
                If dbs_notify.State > 0 Then
                    dbs_notify.Close()
                End If
                dbs_notify = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - registro_notify_m6")
            Err.Clear()

        End Try


    End Sub


End Module
