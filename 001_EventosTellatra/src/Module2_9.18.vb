Imports System.Text
Imports ADODB
Imports System.Threading
Imports System.Net

Partial Module Module2_9

    ''' <summary>
    ''' Converts any value to text and doubles every backslash and single quote, so it can sit
    ''' between single quotes in the SQL strings built here: O'Neil becomes O''Neil and a\b
    ''' becomes a\\b. Convert.ToString turns Nothing and DBNull into an empty string, so a
    ''' missing field is written as ''.
    ''' </summary>
    Private Function texto_sql(ByVal valor As Object) As String
        Return Convert.ToString(valor).Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Keeps one row in hist_cuentas for each pair of cuenta_mst and num_part, holding the
    ''' latest event for that pair. It inserts the row the first time the pair is seen and
    ''' overwrites it after that. It returns True on the normal path; after an exception it
    ''' falls out of the function with the default False.
    ''' </summary>
    Private Function hist_cuenta(ByVal fecha_hst_cta0 As String, ByVal hora_hst_cta0 As String, ByVal cuenta_mst_hst_cta0 As String, ByVal nom_cuenta_hst_cta0 As String, ByVal particion_hst_cta0 As String, ByVal num_part_hst_cta0 As String, ByVal codigo_hst_cta0 As String, ByVal tipo_hst_cta0 As String, ByVal descripcion_hst_cta As String) As Boolean

        Dim res_cuenta As New ADODB.Recordset
        Dim sSQL_hst_cuenta As String

        Try

            ' The history is touched only when val_cuenta_rpt returns False for the event
            ' code. Otherwise nothing is written, and the function still returns True.
            If val_cuenta_rpt(codigo_hst_cta0) = False Then

                ' The lookup uses the same key as the later WHERE clause, so the insert and
                ' update branches always agree on which row belongs to the pair.
                sSQL_hst_cuenta = "select cuenta_mst, num_part from hist_cuentas where cuenta_mst = '" + texto_sql(cuenta_mst_hst_cta0) + "' and num_part = '" + texto_sql(num_part_hst_cta0) + "'"

                res_cuenta.Open(sSQL_hst_cuenta, dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                ' EOF on the first read means no row exists yet for this account and partition
                ' number, so one is inserted. The column list puts num_part before particion,
                ' and the values follow that same order.
                If res_cuenta.EOF Then
                    dbs.Execute("insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) values('" + texto_sql(fecha_hst_cta0) + "','" + texto_sql(hora_hst_cta0) + "','" + texto_sql(cuenta_mst_hst_cta0) + "','" + texto_sql(nom_cuenta_hst_cta0) + "','" + texto_sql(num_part_hst_cta0) + "','" + texto_sql(particion_hst_cta0) + "','" + texto_sql(codigo_hst_cta0) + "','" + texto_sql(tipo_hst_cta0) + "','" + texto_sql(descripcion_hst_cta) + "')")
                Else
                    ' The key columns cuenta_mst and num_part are left out of the SET list.
                    ' Only the descriptive fields and the timestamp move forward.
                    dbs.Execute("update hist_cuentas set fecha = '" + texto_sql(fecha_hst_cta0) + "', hora = '" + texto_sql(hora_hst_cta0) + "', nom_cuenta = '" + texto_sql(nom_cuenta_hst_cta0) + "', particion = '" + texto_sql(particion_hst_cta0) + "', codigo = '" + texto_sql(codigo_hst_cta0) + "', tipo = '" + texto_sql(tipo_hst_cta0) + "', descripcion = '" + texto_sql(descripcion_hst_cta) + "' where cuenta_mst = '" + texto_sql(cuenta_mst_hst_cta0) + "' and num_part = '" + texto_sql(num_part_hst_cta0) + "'")
                End If

                res_cuenta.Close()

            End If

            Return True
        Catch ex As Exception

            ' The recordset may still be open if Execute threw after Open succeeded. Checking
            ' State before Close keeps the cleanup itself from throwing.
            Err.Clear()

            If Not res_cuenta Is Nothing Then
                If res_cuenta.State > 0 Then
                    res_cuenta.Close()
                End If
                res_cuenta = Nothing
            End If

            ' The first entry holds only the message. The second adds the account, partition
            ' and code, so the failing event can be traced.
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - hist_cuentas")
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - hist_cuentas -  " + cuenta_mst_hst_cta0 + " - " + nom_cuenta_hst_cta0 + " num_part: " + num_part_hst_cta0 + " codigo: " + codigo_hst_cta0 + " particion:" + particion_hst_cta0 + " descrip: " + descripcion_hst_cta)

        End Try

    End Function

    ''' <summary>
    ''' Handles one event received as a 14-element object array, read by position from index 0
    ''' (central account) to index 13 (line). It updates the account history, stores the event
    ''' in temporales, reads back the new row id, and hands everything to a worker thread that
    ''' does the notification and the web post.
    ''' </summary>
    Private Sub temp_dat_id_m9(ByVal ParamArray array_temp_dat_id_m9() As Object)

        Dim cta_centralizadora_temp_dat_id_m9 As Object = array_temp_dat_id_m9(0)
        Dim cuenta_abonado_temp_dat_id_m9 As Object = array_temp_dat_id_m9(1)
        Dim particion_temp_dat_id_m9 As Object = array_temp_dat_id_m9(2)
        Dim tipo_temp_dat_id_m9 As Object = array_temp_dat_id_m9(3)
        Dim prioridad_temp_dat_id_m9 As Object = array_temp_dat_id_m9(4)
        Dim codigo_total_temp_dat_id_m9 As Object = array_temp_dat_id_m9(5)
        Dim descripcion_temp_dat_id_m9 As Object = array_temp_dat_id_m9(6)
        Dim num_part_temp_dat_id_m9 As Object = array_temp_dat_id_m9(7)
        Dim color_fila_m9 As Object = array_temp_dat_id_m9(8)
        Dim estado_m9 As Object = array_temp_dat_id_m9(9)
        Dim procedimiento_m9 As Object = array_temp_dat_id_m9(10)
        Dim operador_m9 As Object = array_temp_dat_id_m9(11)
        Dim nombre_receptor_m9 As Object = array_temp_dat_id_m9(12)
        Dim linea_m9 As Object = array_temp_dat_id_m9(13)

        Try

            ' The Boolean returned by hist_cuenta is ignored, so a history failure does not
            ' stop the event being stored. The date and time come from the shared fecha_mon
            ' and hora_mon, not from the array.
            hist_cuenta(fecha_mon, hora_mon, CStr(cta_centralizadora_temp_dat_id_m9), CStr(cuenta_abonado_temp_dat_id_m9), CStr(particion_temp_dat_id_m9), CStr(num_part_temp_dat_id_m9), CStr(codigo_total_temp_dat_id_m9), CStr(tipo_temp_dat_id_m9), CStr(descripcion_temp_dat_id_m9))

            Dim id_pop_up As Int64 = 0

            ' Sixteen columns are named and sixteen values are given, matched strictly by
            ' position. Adding a column means adding its value at the same place in the list.
            dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) VALUES('" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & texto_sql(cta_centralizadora_temp_dat_id_m9) & "','" & texto_sql(cuenta_abonado_temp_dat_id_m9) & "','" & texto_sql(particion_temp_dat_id_m9) & "','" & texto_sql(tipo_temp_dat_id_m9) & "','" & texto_sql(prioridad_temp_dat_id_m9) & "','" & texto_sql(codigo_total_temp_dat_id_m9) & "','" & texto_sql(descripcion_temp_dat_id_m9) & "','" & texto_sql(num_part_temp_dat_id_m9) & "','" & texto_sql(color_fila_m9) & "','" & texto_sql(estado_m9) & "','" & texto_sql(procedimiento_m9) & "','" & texto_sql(operador_m9) & "','" & texto_sql(nombre_receptor_m9) & "','" & texto_sql(linea_m9) & "')", RecordTypeEnum.adSimpleRecord, CommandTypeEnum.adCmdText)

            Try
                Dim reg_temp As New ADODB.Recordset
                ' LAST_INSERT_ID() is a MySQL function that returns the last auto-increment id
                ' made on the same connection. It has to run on dbs right after the insert
                ' above, before any other insert on that connection. If the query returns no
                ' row, id_pop_up stays 0.
                Dim sSQL_reg_hst As String = "SELECT LAST_INSERT_ID() AS UltimoID"
                Try
                    reg_temp.Open(sSQL_reg_hst, dbs, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                    If Not reg_temp.EOF Then
                        id_pop_up = Convert.ToInt64(reg_temp.Fields("UltimoID").Value)
                    End If
                Catch ex As Exception
                    ' A failure to read the id goes to the handler below, which logs it, and
                    ' the web post does not go out.
                    Throw
                Finally
                    If Not reg_temp Is Nothing Then
                        If reg_temp.State > 0 Then
                            reg_temp.Close()
                        End If
                        reg_temp = Nothing
                    End If
                End Try

                ' The receiving method reads this array by position. Index 10 (row colour)
                ' arrives as estacion, 13 (operador) as receptor, 14 (receiver name) as linea,
                ' and 15 (the new row id) as estacion_interfaz. Inserting or removing an
                ' element shifts all of them. Implicit conversion turns every element into a
                ' String.
                Dim array_datos_m9() As String = {fecha_mon, hora_mon, cta_centralizadora_temp_dat_id_m9, cuenta_abonado_temp_dat_id_m9, particion_temp_dat_id_m9, tipo_temp_dat_id_m9, prioridad_temp_dat_id_m9, codigo_total_temp_dat_id_m9, descripcion_temp_dat_id_m9, num_part_temp_dat_id_m9, color_fila_m9, estado_m9, procedimiento_m9, operador_m9, nombre_receptor_m9, id_pop_up, Nothing}
                ' The lookup, the notification write and the HTTP post run on their own
                ' thread, so a slow endpoint does not hold up event processing. thread_app_ext
                ' is a shared field and is simply replaced on each call.
                thread_app_ext = New Thread(AddressOf send_url_app_ext_m9)
                thread_app_ext.Start(array_datos_m9)

            Catch ex As Exception
                Err.Clear()
                ' Reached if reading the id, building the array or starting the thread fails.
                ' The event row is already stored by then.
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m9 " & codigo_total_temp_dat_id_m9 & " - " & ex.Message)
            End Try

        Catch ex As Exception

            ' Catches failures of the temporales insert, logs them to the error log twice, and
            ' also writes them to the Windows event log.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - temp_dat_id_m9")
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - temp_dat_id_m9 -  " & cta_centralizadora_temp_dat_id_m9 & " - " & cuenta_abonado_temp_dat_id_m9 & " num_part: " & num_part_temp_dat_id_m9 & " codigo: " & codigo_total_temp_dat_id_m9 & " particion:" & particion_temp_dat_id_m9 & " descrip: " & descripcion_temp_dat_id_m9)
            eventlog_control.WriteEntry("temp_dat_id_m9 " & codigo_total_temp_dat_id_m9 & " - " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. The array is untyped, so indexing is late-bound. It posts the
    ''' event only when app_ext_web_tipo has a row for this account and event type. In that case
    ''' it first records a notification, then sends the fields as a form POST to the first
    ''' address in app_ext_web.
    ''' </summary>
    Private Sub send_url_app_ext_m9(ByVal array_datos_m9)

        Dim fecha As String = array_datos_m9(0)
        Dim hora As String = array_datos_m9(1)
        Dim cuenta As String = array_datos_m9(2)
        Dim nom_cuenta As String = array_datos_m9(3)
        Dim particion As String = array_datos_m9(4)
        Dim tipo As String = array_datos_m9(5)
        Dim prioridad As String = array_datos_m9(6)
        Dim codigo As String = array_datos_m9(7)
        Dim descripcion As String = array_datos_m9(8)
        Dim num_part As String = array_datos_m9(9)
        Dim estacion As String = array_datos_m9(10)
        Dim estado As String = array_datos_m9(11)
        Dim procedimiento As String = array_datos_m9(12)
        Dim receptor As String = array_datos_m9(13)
        Dim linea As String = array_datos_m9(14)
        ' The row id arrives as a string and is converted to Double here. It is later added to
        ' the form as text again, so 57 is sent as "57".
        Dim estacion_interfaz As Double = array_datos_m9(15)

        Try

            Try

                Dim reg_app_ext_tipo As New ADODB.Recordset
                Dim sSQL_app_ext_tipo As String
                ' The pair of account and event type is the switch for forwarding. With no
                ' matching row, nothing is logged and nothing is sent.
                sSQL_app_ext_tipo = "select * from app_ext_web_tipo where cuenta = '" + texto_sql(cuenta) + "' and tipo = '" + texto_sql(tipo) + "'"
                reg_app_ext_tipo.Open(sSQL_app_ext_tipo, dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                If Not reg_app_ext_tipo.EOF Then

                    Dim array_noty_m9_reg() As String = {cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, Nothing}
                    ' The notification is written before any network call, so it is recorded
                    ' even when the post later fails.
                    registro_notify_m9(array_noty_m9_reg)

                    Dim reg_app_ext_web As New ADODB.Recordset
                    Try

                        ' These ServicePointManager settings apply to the whole process, not
                        ' only to this client. Every later HTTPS request in the service uses
                        ' TLS 1.2.
                        ServicePointManager.Expect100Continue = True ' altera el modo en que la clase ServicePoint maneja las cabeceras Expect:100-Continue
                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 ' establece Tls 1.2 como el protocolo de seguridad a utilizar con la clase ServicePoint

                        Dim client As WebClient = New WebClient

                        Dim collection As System.Collections.Specialized.NameValueCollection = New System.Collections.Specialized.NameValueCollection

                        collection.Add("fecha", fecha)
                        collection.Add("hora", hora)
                        collection.Add("cuenta", cuenta)
                        collection.Add("nom_cuenta", nom_cuenta)
                        collection.Add("particion", particion)
                        collection.Add("tipo", tipo)
                        collection.Add("prioridad", prioridad)
                        collection.Add("codigo", codigo)
                        collection.Add("descripcion", descripcion)
                        collection.Add("num_part", num_part)
                        collection.Add("estacion", estacion)
                        collection.Add("estado", estado)
                        collection.Add("procedimiento", procedimiento)
                        collection.Add("receptor", receptor)
                        collection.Add("linea", linea)
                        ' Names are repeated exactly as the endpoint receives them.
                        ' UploadValues sends them as an application/x-www-form-urlencoded
                        ' body.
                        collection.Add("indice", estacion_interfaz)

                        Dim sSQL_rep_app_ext_m9 As String
                        Dim name_rep_app_ext_m9 As String
                        Dim enable_rep_app_ext_m9 As String

                        sSQL_rep_app_ext_m9 = "select * from app_ext_web"

                        ' Only the first row of app_ext_web is read. Further rows are never
                        ' used as targets.
                        reg_app_ext_web.Open(sSQL_rep_app_ext_m9, dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                        If Not reg_app_ext_web.EOF Then

                            If Not IsDBNull(reg_app_ext_web.Fields("address").Value) Then
                                If Not IsDBNull(reg_app_ext_web.Fields("enable").Value) Then
                                    name_rep_app_ext_m9 = (reg_app_ext_web.Fields("address").Value).ToString()
                                    enable_rep_app_ext_m9 = (reg_app_ext_web.Fields("enable").Value).ToString()
                                    ' The post needs all of the following: a non-null,
                                    ' non-empty address and a non-null enable value that CBool
                                    ' reads as True. CBool accepts "True"/"False" or a numeric
                                    ' string, where any nonzero number means True. Any other
                                    ' text throws and is logged below.
                                    If name_rep_app_ext_m9 <> "" Then
                                        If CBool(enable_rep_app_ext_m9) Then
                                            ' UploadValues blocks this worker thread until the
                                            ' endpoint answers or the request fails. A
                                            ' non-success HTTP status raises a WebException,
                                            ' which the catch below logs.
                                            Dim response_bytey As Byte() = client.UploadValues(((reg_app_ext_web.Fields("address").Value).ToString()), "POST", collection)
                                            Dim postResponse_matrix_e As String = (New UTF8Encoding).GetString(response_bytey)
                                        End If
                                    End If

                                End If
                            End If

                        End If

                        reg_app_ext_web.Close()
                        reg_app_ext_web = Nothing

                    Catch ex As Exception
                        ' Failures of the configuration read or the HTTP post are logged under
                        ' _m9. Failures of the type lookup or the notification are logged
                        ' under _m9.1.
                        Err.Clear()
                        If reg_app_ext_web IsNot Nothing AndAlso reg_app_ext_web.State > 0 Then reg_app_ext_web.Close()
                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m9")
                        errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m9")
                        Err.Clear()
                    Finally
                    End Try


                End If
                reg_app_ext_tipo.Close()
                reg_app_ext_tipo = Nothing

            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m9.1")
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m9.1")
            End Try

        Catch ex As Exception
            ' The outermost catch swallows everything. In .NET an unhandled exception on a
            ' worker thread ends the whole process, so this keeps the service running.
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Appends one row to hst_noty in the noty_tellatra schema. It creates the schema and table
    ''' the first time they are missing. The array is untyped and read by position 0 to 7;
    ''' element 8 is not read. The date and time come from the shared fecha_mon and hora_mon at
    ''' the moment this runs.
    ''' </summary>
    Public Sub registro_notify_m9(mensaje_m9)

        Dim cuenta As String = mensaje_m9(0)
        Dim nom_cuenta As String = mensaje_m9(1)
        Dim particion As String = mensaje_m9(2)
        Dim tipo As String = mensaje_m9(3)
        Dim prioridad As String = mensaje_m9(4)
        Dim codigo As String = mensaje_m9(5)
        Dim descripcion As String = mensaje_m9(6)
        Dim num_part As String = mensaje_m9(7)

        Dim reg_reg_noty_m9 As New ADODB.Recordset
        Dim sSQL_reg_noty_m9 As String
        Dim base_dat_noty_m9 As New ADODB.Connection

        Try

            sSQL_reg_noty_m9 = "select schema_name from schemata WHERE schema_name = 'noty_tellatra'"
            ' The unqualified schemata table is read through base_ver.
            reg_reg_noty_m9.Open(sSQL_reg_noty_m9, base_ver, CursorTypeEnum.adOpenUnspecified, LockTypeEnum.adLockUnspecified)

            If reg_reg_noty_m9.EOF = False Then
                ' On this branch the schema already exists, and hst_noty is assumed to exist
                ' with it. The table is created only on the branch below.
                If carga_db(base_dat_noty_m9, "noty_tellatra") = True Then
                    base_dat_noty_m9.Execute("insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES('" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & texto_sql(cuenta) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descripcion) & "','" & texto_sql(num_part) & "')")
                End If
            Else
                ' crear_basdat creates the schema on base_ver. A separate connection is then
                ' opened on it through carga_db to build the table and insert the row.
                If crear_basdat(base_ver, "noty_tellatra") = True Then
                    If carga_db(base_dat_noty_m9, "noty_tellatra") = True Then
                        ' IF NOT EXISTS lets this statement run again without error. The id
                        ' column is a MySQL SERIAL, so each notification gets its own
                        ' increasing id.
                        base_dat_noty_m9.Execute("CREATE TABLE If Not exists hst_noty (fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(100)  NULL,tipo  VARCHAR(100)  NULL,prioridad  VARCHAR(25)  NULL,codigo  VARCHAR(100)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                        base_dat_noty_m9.Execute("insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES('" & texto_sql(fecha_mon) & "','" & texto_sql(hora_mon) & "','" & texto_sql(cuenta) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descripcion) & "','" & texto_sql(num_part) & "')")
                    End If
                End If
            End If

            ' The same cleanup runs on both the normal and the error path. It closes the
            ' lookup recordset and the per-call connection only if they are open.
            If Not reg_reg_noty_m9 Is Nothing Then
                If reg_reg_noty_m9.State > 0 Then
                    reg_reg_noty_m9.Close()
                End If
                reg_reg_noty_m9 = Nothing
            End If

            If Not base_dat_noty_m9 Is Nothing Then
                If base_dat_noty_m9.State > 0 Then
                    base_dat_noty_m9.Close()
                End If
                base_dat_noty_m9 = Nothing
            End If

        Catch ex As Exception

            If Not reg_reg_noty_m9 Is Nothing Then
                If reg_reg_noty_m9.State > 0 Then
                    reg_reg_noty_m9.Close()
                End If
                reg_reg_noty_m9 = Nothing
            End If

            If Not base_dat_noty_m9 Is Nothing Then
                If base_dat_noty_m9.State > 0 Then
                    base_dat_noty_m9.Close()
                End If
                base_dat_noty_m9 = Nothing
            End If

            ' The error is logged and cleared, so the web post that follows still goes ahead.
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - registro_notify_m9")
            Err.Clear()

        End Try

    End Sub


End Module
