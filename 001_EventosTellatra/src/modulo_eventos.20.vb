' Records each incoming alarm event and forwards it to an external web endpoint. temp_dat_id_m2
' writes the event to the account history and the temporales table, then reads back the new row
' id. It hands a string array to send_url_app_ext_m2 on a new thread. That thread checks
' app_ext_web_tipo for the account and type, logs the event into hst_noty through
' registro_notify_m2, and posts the fields to the address in app_ext_web. The procedures share the
' fields dbs, fecha_mon and hora_mon, and event values placed in SQL text pass through esc_sql_m2.
Imports System.Collections.Specialized
Imports System.Net
Imports System.Text
Imports System.Threading

Partial Public Class modulo_eventos

    ''' <summary>
    ''' Expects at least 14 entries in a fixed order: account, account name, partition, type,
    ''' priority, code, description, partition number, color, state, procedure, receiver, line and
    ''' popup id. Index 13 is stored in temporales but is not put into the forwarded array.
    ''' </summary>
    Private Sub temp_dat_id_m2(ByVal array_temp_dat_id_m2 As Object())
        Dim cuenta_mst_m2 As Object
        Dim nom_cuenta_m2 As Object
        Dim particion_m2 As Object
        Dim tipo_m2 As Object
        Dim prioridad_m2 As Object
        Dim codigo_m2 As Object
        Dim descripcion_m2 As Object
        Dim num_part_m2 As Object
        Dim color_m2 As Object
        Dim estado_m2 As Object
        Dim proc_m2 As Object
        Dim recep_m2 As Object
        Dim linea_m2 As Object
        Dim id_pop_up_m2 As Object

        cuenta_mst_m2 = array_temp_dat_id_m2(0)
        nom_cuenta_m2 = array_temp_dat_id_m2(1)
        particion_m2 = array_temp_dat_id_m2(2)
        tipo_m2 = array_temp_dat_id_m2(3)
        prioridad_m2 = array_temp_dat_id_m2(4)
        codigo_m2 = array_temp_dat_id_m2(5)
        descripcion_m2 = array_temp_dat_id_m2(6)
        num_part_m2 = array_temp_dat_id_m2(7)
        color_m2 = array_temp_dat_id_m2(8)
        estado_m2 = array_temp_dat_id_m2(9)
        proc_m2 = array_temp_dat_id_m2(10)
        recep_m2 = array_temp_dat_id_m2(11)
        linea_m2 = array_temp_dat_id_m2(12)
        id_pop_up_m2 = array_temp_dat_id_m2(13)

        ' A failure in hist_cuenta or in the temporales insert lands in the outer handler. That
        ' handler logs to errors_log twice, once plain and once with the event details, then
        ' writes to the event log, and nothing is forwarded.
        Try


            hist_cuenta(fecha_mon, hora_mon, cuenta_mst_m2, nom_cuenta_m2, particion_m2, num_part_m2, codigo_m2, tipo_m2, descripcion_m2)
            ' fecha_mon and hora_mon go in as they stand. Each event value passes through
            ' esc_sql_m2, so quotes and backslashes inside names or descriptions stay inside their
            ' literals.
            dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) VALUES('" & fecha_mon & "','" & hora_mon & "','" & esc_sql_m2(cuenta_mst_m2) & "','" & esc_sql_m2(nom_cuenta_m2) & "','" & esc_sql_m2(particion_m2) & "','" & esc_sql_m2(tipo_m2) & "','" & esc_sql_m2(prioridad_m2) & "','" & esc_sql_m2(codigo_m2) & "','" & esc_sql_m2(descripcion_m2) & "','" & esc_sql_m2(num_part_m2) & "','" & esc_sql_m2(color_m2) & "','" & esc_sql_m2(estado_m2) & "','" & esc_sql_m2(proc_m2) & "','" & esc_sql_m2(recep_m2) & "','" & esc_sql_m2(linea_m2) & "','" & esc_sql_m2(id_pop_up_m2) & "')", 0, ADODB.CommandTypeEnum.adCmdText)


            Try

                'Obtiene el ultimo id insertado
                Dim rs2_utltemp As New ADODB.Recordset
                ' ultimoId is the value the worker thread later posts under the key indice.
                Dim ultimoId As Long = 0
                Try
                    rs2_utltemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    ' LAST_INSERT_ID() is kept per connection and reports the most recent
                    ' auto-increment insert on dbs. The temporales insert must stay the last
                    ' insert on dbs before this query, so hist_cuenta runs first. If the query
                    ' returns no row, ultimoId stays 0 and the event is forwarded with indice 0.
                    ' If it fails, the handler below logs it and the event is not forwarded.
                    rs2_utltemp.Open("SELECT LAST_INSERT_ID() AS UltimoID", dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

                    If Not rs2_utltemp.EOF Then
                        ' Convert.ToInt64 takes the numeric value returned by the driver. For
                        ' example, id 1057 becomes 1057 here and is later stored as the text
                        ' "1057" in slot 15.
                        ultimoId = Convert.ToInt64(rs2_utltemp.Fields("UltimoID").Value)

                    End If

                Catch ex As Exception
                    ' Rethrowing after Finally closes the recordset sends the error to the handler
                    ' below. That handler writes the "Sacar ultimo ID" entry, and the thread is
                    ' never started.
                    Throw
                Finally
                    'Cerrar y liberar el Recordset
                    If Not rs2_utltemp Is Nothing Then
                        If rs2_utltemp.State > 0 Then
                            rs2_utltemp.Close()
                        End If

                        rs2_utltemp = Nothing
                    End If
                End Try

                ' Bound 16 gives 17 slots, numbered 0 to 16; slot 16 stays Nothing, and the worker
                ' reads only slots 0 to 15. Color goes into slot 10, which the worker reads as
                ' estacion_m2 and posts under the key estacion.
                Dim stringArray_m2(16) As String
                stringArray_m2(0) = fecha_mon
                stringArray_m2(1) = hora_mon
                stringArray_m2(2) = cuenta_mst_m2
                stringArray_m2(3) = nom_cuenta_m2
                stringArray_m2(4) = particion_m2
                stringArray_m2(5) = tipo_m2
                stringArray_m2(6) = prioridad_m2
                stringArray_m2(7) = codigo_m2
                stringArray_m2(8) = descripcion_m2
                stringArray_m2(9) = num_part_m2
                stringArray_m2(10) = color_m2
                stringArray_m2(11) = estado_m2
                stringArray_m2(12) = proc_m2
                stringArray_m2(13) = recep_m2
                stringArray_m2(14) = linea_m2
                ' Assigning the Long to a String slot turns it into text, and the worker converts
                ' that text back to a Double.
                stringArray_m2(15) = ultimoId

                ' Each event starts its own thread, and thread_app_ext keeps only the latest one.
                ' The insert path therefore returns without waiting for the lookup or the HTTP
                ' post.
                thread_app_ext = New Thread(AddressOf send_url_app_ext_m2)
                thread_app_ext.Start(stringArray_m2)
            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m2 " & codigo_m2 & " - " & ex.Message)
            End Try

        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - temp_dat_id_m2")
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - temp_dat_id_m2 -  " & cuenta_mst_m2 & " - " & nom_cuenta_m2 & " num_part: " & num_part_m2 & " codigo: " & codigo_m2 & " particion:" & particion_m2 & " descrip: " & descripcion_m2)
            eventlog_control.WriteEntry("temp_dat_id_m2 " & codigo_m2 & " - " & ex.Message)
        End Try



    End Sub
    ''' <summary>
    ''' Receives the String array built in temp_dat_id_m2 as an Object and indexes it late-bound, so
    ''' the caller must pass at least 16 slots in the order built there.
    ''' </summary>
    Private Sub send_url_app_ext_m2(ByVal array_datos_m2 As Object)

        Dim fecha_m2 As String = array_datos_m2(0)
        Dim hora_m2 As String = array_datos_m2(1)
        Dim cuenta_mst_m2 As String = array_datos_m2(2)
        Dim nom_cuenta_m2 As String = array_datos_m2(3)
        Dim particion_m2 As String = array_datos_m2(4)
        Dim tipo_m2 As String = array_datos_m2(5)
        Dim prioridad_m2 As String = array_datos_m2(6)
        Dim codigo_m2 As String = array_datos_m2(7)
        Dim descripcion_m2 As String = array_datos_m2(8)
        Dim num_part_m2 As String = array_datos_m2(9)
        Dim estacion_m2 As String = array_datos_m2(10)
        Dim estado_m2 As String = array_datos_m2(11)
        Dim procedimiento_m2 As String = array_datos_m2(12)
        Dim receptor_m2 As String = array_datos_m2(13)
        Dim linea_m2 As String = array_datos_m2(14)
        ' Slot 15 holds the id as text: "1057" becomes 1057.0 here and turns back into "1057" when
        ' added to the form values.
        Dim indice_m2 As Double = array_datos_m2(15)

        Try


            'Envio
            Try
                Dim rs3_send_app_ext_m2 As New ADODB.Recordset
                ' Forwarding happens only for account and type pairs listed in app_ext_web_tipo.
                ' When no row matches, there is no notification record and no post.
                rs3_send_app_ext_m2.Open("select * from app_ext_web_tipo where cuenta = '" & esc_sql_m2(cuenta_mst_m2) & "' and tipo = '" & esc_sql_m2(tipo_m2) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If Not rs3_send_app_ext_m2.EOF Then

                    Dim array_datos_notify_m2(8) As String
                    array_datos_notify_m2(0) = cuenta_mst_m2
                    array_datos_notify_m2(1) = nom_cuenta_m2
                    array_datos_notify_m2(2) = particion_m2
                    array_datos_notify_m2(3) = tipo_m2
                    array_datos_notify_m2(4) = prioridad_m2
                    array_datos_notify_m2(5) = codigo_m2
                    array_datos_notify_m2(6) = descripcion_m2
                    array_datos_notify_m2(7) = num_part_m2

                    ' The hst_noty record is written before the HTTP post, so it exists even when
                    ' the post later fails or is disabled.
                    registro_notify_m2(array_datos_notify_m2)

                    Dim rs4_send_app_ext_m2 As New ADODB.Recordset
                    Try

                        ' These settings are process-wide on ServicePointManager. They affect
                        ' every later WebClient or HttpWebRequest connection in the process, and
                        ' new connections are limited to TLS 1.2.
                        ServicePointManager.Expect100Continue = True
                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                        Dim WebClient As New WebClient

                        ' UploadValues sends these as form-urlencoded fields, and the key names
                        ' are what the receiving endpoint sees.
                        Dim postReqValues As New NameValueCollection()
                        postReqValues.Add("fecha", fecha_m2)
                        postReqValues.Add("hora", hora_m2)
                        postReqValues.Add("cuenta", cuenta_mst_m2)
                        postReqValues.Add("nom_cuenta", nom_cuenta_m2)
                        postReqValues.Add("particion", particion_m2)
                        postReqValues.Add("tipo", tipo_m2)
                        postReqValues.Add("prioridad", prioridad_m2)
                        postReqValues.Add("codigo", codigo_m2)
                        postReqValues.Add("descripcion", descripcion_m2)
                        postReqValues.Add("num_part", num_part_m2)
                        postReqValues.Add("estacion", estacion_m2)
                        postReqValues.Add("estado", estado_m2)
                        postReqValues.Add("procedimiento", procedimiento_m2)
                        postReqValues.Add("receptor", receptor_m2)
                        postReqValues.Add("linea", linea_m2)
                        postReqValues.Add("indice", indice_m2)

                        Dim rs4_result_send_app_ext_m2 As Byte()
                        ' Only the first row of app_ext_web is read; any further rows are ignored.
                        rs4_send_app_ext_m2.Open("select * from app_ext_web", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rs4_send_app_ext_m2.EOF Then
                            ' The post goes out only if address and enable are both non-null, the
                            ' address text is not empty, and enable converts to True. CBool
                            ' accepts "True" or "False" and numeric text such as "1" or "0"; any
                            ' other text throws into the handler below.
                            If Not IsDBNull(rs4_send_app_ext_m2.Fields("address").Value) Then
                                If Not IsDBNull(rs4_send_app_ext_m2.Fields("enable").Value) Then
                                    If rs4_send_app_ext_m2.Fields("address").Value.ToString <> "" Then
                                        If CBool(rs4_send_app_ext_m2.Fields("enable").Value.ToString) Then

                                            ' UploadValues blocks this worker thread until the
                                            ' endpoint answers. A non-success HTTP status raises a
                                            ' WebException, which is caught below.
                                            rs4_result_send_app_ext_m2 = WebClient.UploadValues(rs4_send_app_ext_m2.Fields("address").Value.ToString, "POST", postReqValues)
                                            Dim responsebody4_app_ext_m2 = (New UTF8Encoding).GetString(rs4_result_send_app_ext_m2)

                                        End If
                                    End If
                                End If
                            End If
                        End If
                        rs4_send_app_ext_m2.Close()
                        rs4_send_app_ext_m2 = Nothing


                    Catch ex As Exception
                        Err.Clear()
                        ' rs4 is closed only if it is still open, since the exception may come
                        ' before Open or after the normal Close.
                        If rs4_send_app_ext_m2 IsNot Nothing AndAlso rs4_send_app_ext_m2.State > 0 Then rs4_send_app_ext_m2.Close()
                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m2")
                        errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m2")
                        Err.Clear()
                    Finally
                    End Try

                End If

                ' This is also reached after a failed post, because the inner handler logs without
                ' rethrowing.
                rs3_send_app_ext_m2.Close()
                rs3_send_app_ext_m2 = Nothing

            Catch ex As Exception
                ' Failures of the app_ext_web_tipo query land here and are logged with the _m2.1
                ' suffix. registro_notify_m2 handles its own errors, so its failures never reach
                ' this handler.
                Err.Clear()
                eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m2.1")
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m2.1")

            End Try


        Catch ex As Exception
            ' Anything reaching this level is cleared without logging.
            Err.Clear()

        End Try
    End Sub
    ''' <summary>
    ''' Writes one row per forwarded event into hst_noty in the separate noty_tellatra schema,
    ''' creating the schema and table on first use. fecha_mon and hora_mon are read when this runs
    ''' on the worker thread, not taken from the forwarded array.
    ''' </summary>
    Private Sub registro_notify_m2(ByVal mensaje_m2 As Object)
        Dim cuenta_mst_m2 As String = mensaje_m2(0)
        Dim nom_cuenta_m2 As String = mensaje_m2(1)
        Dim particion_m2 As String = mensaje_m2(2)
        Dim tipo_m2 As String = mensaje_m2(3)
        Dim prioridad_m2 As String = mensaje_m2(4)
        Dim codigo_m2 As String = mensaje_m2(5)
        Dim descripcion_m2 As String = mensaje_m2(6)
        Dim num_part_m2 As String = mensaje_m2(7)
        Dim rs_noty_exist_m2 As New ADODB.Recordset
        Dim db_noty_ As New ADODB.Connection


        Try
            ' schemata is queried through base_ver to learn whether noty_tellatra exists; a
            ' returned row means it does.
            rs_noty_exist_m2.Open("select schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver)
            If Not rs_noty_exist_m2.EOF Then
                ' If carga_db returns False, the event is skipped with no log entry.
                If carga_db(db_noty_, "noty_tellatra") = True Then


                    db_noty_.Execute("insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES('" & fecha_mon & "','" & hora_mon & "','" & esc_sql_m2(cuenta_mst_m2) & "','" & esc_sql_m2(nom_cuenta_m2) & "','" & esc_sql_m2(particion_m2) & "','" & esc_sql_m2(tipo_m2) & "','" & esc_sql_m2(prioridad_m2) & "','" & esc_sql_m2(codigo_m2) & "','" & esc_sql_m2(descripcion_m2) & "','" & esc_sql_m2(num_part_m2) & "')")

                End If
            Else
                ' On first use, crear_basdat creates the schema and the table is created before
                ' the first insert. If either helper returns False, nothing is written.
                If crear_basdat(base_ver, "noty_tellatra") = True Then
                    If carga_db(db_noty_, "noty_tellatra") = True Then
                        ' The id serial column gives each row an auto-increment key, and the
                        ' inserts here leave temp1 to temp4 as Null.
                        db_noty_.Execute("CREATE TABLE If Not exists hst_noty (fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(100)  NULL,tipo  VARCHAR(100)  NULL,prioridad  VARCHAR(25)  NULL,codigo  VARCHAR(100)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")

                        db_noty_.Execute("insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES('" & fecha_mon & "','" & hora_mon & "','" & esc_sql_m2(cuenta_mst_m2) & "','" & esc_sql_m2(nom_cuenta_m2) & "','" & esc_sql_m2(particion_m2) & "','" & esc_sql_m2(tipo_m2) & "','" & esc_sql_m2(prioridad_m2) & "','" & esc_sql_m2(codigo_m2) & "','" & esc_sql_m2(descripcion_m2) & "','" & esc_sql_m2(num_part_m2) & "')")
                    End If
                End If

            End If

            ' Cleanup closes only objects whose State is non-zero, meaning still open. It runs
            ' both here and in the handler, so the connection opened by carga_db is released on
            ' either path.
            If Not rs_noty_exist_m2 Is Nothing Then
                If rs_noty_exist_m2.State > 0 Then
                    rs_noty_exist_m2.Close()
                End If

                rs_noty_exist_m2 = Nothing
            End If

            If Not db_noty_ Is Nothing Then
                If db_noty_.State > 0 Then
                    db_noty_.Close()
                End If

                db_noty_ = Nothing
            End If
        Catch ex As Exception
            If Not rs_noty_exist_m2 Is Nothing Then
                If rs_noty_exist_m2.State > 0 Then
                    rs_noty_exist_m2.Close()
                End If

                rs_noty_exist_m2 = Nothing
            End If

            If Not db_noty_ Is Nothing Then
                If db_noty_.State > 0 Then
                    db_noty_.Close()
                End If

                db_noty_ = Nothing
            End If
            ' Errors are logged but not rethrown, so a failed notification record does not stop
            ' the HTTP post that follows in send_url_app_ext_m2.
            errors_log(ex.Message, "Servicio Eventos - modulo_eventos - registro_notify_m2")
            Err.Clear()
        End Try
    End Sub

    'Escapa un valor para usarlo dentro de un literal SQL entre comillas simples
    Private Function esc_sql_m2(ByVal valor As Object) As String
        ' Concatenating with a string literal turns any value, including Nothing or a number, into
        ' text before escaping.
        Dim texto As String = "" & valor
        ' Backslashes are doubled and single quotes are doubled, so O'Brien\x becomes O''Brien\\x
        ' and stays inside its quoted literal.
        Return texto.Replace("\", "\\").Replace("'", "''")
    End Function


End Class
