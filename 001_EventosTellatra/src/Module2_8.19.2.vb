' Records an incoming account event in the database and forwards it to an external web address.
' temp_dat_id_m8 receives a fixed 14-element array, updates the account's history row through
' hist_cuenta, inserts a row into temporales, reads that row's new id and passes every field to
' send_url_app_ext_m8 on a new thread. That thread checks app_ext_web_tipo for the account and
' type, copies the event into the noty_tellatra schema through registro_notify_m8, and POSTs the
' fields to the address stored in app_ext_web. Statements that carry values are built by
' comando_param_m8 with positional parameters. The first three routines run on the shared dbs
' connection and stamp rows with fecha_mon and hora_mon, while registro_notify_m8 works through
' its own connection object.
Partial Module Module2_8
    ''' <summary>
    ''' Builds a text command whose "?" placeholders are filled, in order, by the given values, so
    ''' callers must list the values in exactly the placeholder order of their SQL.
    ''' </summary>
    Private Function comando_param_m8(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim comando As New ADODB.Command
        comando.ActiveConnection = conexion
        comando.CommandText = sql
        comando.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As String In valores
            ' A Nothing value is sent as an empty string rather than as a database NULL.
            Dim texto As String = If(valor, "")
            ' Every value is bound as a wide-character input parameter sized to its length, with a
            ' minimum of 1 so an empty string still gets a valid size. For example, "abc" gets
            ' size 3 and "" gets size 1.
            comando.Parameters.Append(comando.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), texto))
        Next
        Return comando
    End Function

    ''' <summary>
    ''' Updates or inserts the single hist_cuentas row for the pair (cuenta_mst, num_part) so it
    ''' always holds the latest event. Returns True on success or when skipped; after a logged error
    ''' the function falls off the end and so returns False.
    ''' </summary>
    Private Function hist_cuenta(ByVal fecha_hst_cta0 As String, ByVal hora_hst_cta0 As String, ByVal cuenta_mst_hst_cta0 As String, ByVal nom_cuenta_hst_cta0 As String, ByVal particion_hst_cta0 As String, ByVal num_part_hst_cta0 As String, ByVal codigo_hst_cta0 As String, ByVal tipo_hst_cta0 As String, ByVal descripcion_hst_cta As String) As Boolean
        Dim query_hst_cta As ADODB.Recordset
        query_hst_cta = New ADODB.Recordset
        Try
            ' When val_cuenta_rpt accepts the code, nothing is written and the call counts as a
            ' success.
            If val_cuenta_rpt(codigo_hst_cta0) = True Then
                Return True
            End If
            ' The recordset is only used to test whether the row exists.
            query_hst_cta.Open(comando_param_m8(dbs, "select cuenta_mst, num_part from hist_cuentas where cuenta_mst = ? and num_part = ?", cuenta_mst_hst_cta0, num_part_hst_cta0), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If query_hst_cta.EOF = False Then
                ' The update changes every column except the two key columns, which are used only
                ' in the where clause.
                comando_param_m8(dbs, "update hist_cuentas set fecha = ?, hora = ?, nom_cuenta = ?, particion = ?, codigo = ?, tipo = ?, descripcion = ? where cuenta_mst = ? and num_part = ?", fecha_hst_cta0, hora_hst_cta0, nom_cuenta_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta, cuenta_mst_hst_cta0, num_part_hst_cta0).Execute()
            Else 'hist_cuentas fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion
                ' The parameter order here differs from the update's order and follows the column
                ' list in this statement.
                comando_param_m8(dbs, "insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) values(?,?,?,?,?,?,?,?,?)", fecha_hst_cta0, hora_hst_cta0, cuenta_mst_hst_cta0, nom_cuenta_hst_cta0, num_part_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta).Execute()
            End If
            query_hst_cta.Close()

            Return True
        Catch exc As Exception
            ' Both log calls record the same message; the second adds the key fields so the
            ' failing row can be identified.
            Err.Clear()
            If query_hst_cta IsNot Nothing Then
                If query_hst_cta.State > 0 Then
                    query_hst_cta.Close()
                End If
                query_hst_cta = Nothing
            End If
            errors_log(exc.Message, "Servicio Eventos - Module2.8 - hist_cuentas")
            errors_log(exc.Message, "Servicio Eventos - Module2.8 - hist_cuentas -  " & cuenta_mst_hst_cta0 & " - " & nom_cuenta_hst_cta0 & " num_part: " & num_part_hst_cta0 & " codigo: " & codigo_hst_cta0 & " particion:" & particion_hst_cta0 & " descrip: " & descripcion_hst_cta)
        End Try
    End Function
    ''' <summary>
    ''' Takes a 14-element array in a fixed order: 0 cuenta, 1 nombre, 2 particion, 3 tipo, 4
    ''' prioridad, 5 codigo, 6 descripcion, 7 num_part, 8 estacion, 9 estado, 10 procedimiento, 11
    ''' receptor, 12 linea, 13 indice. A shorter array throws before the Try and reaches the caller.
    ''' </summary>
    Private Sub temp_dat_id_m8(ByVal array_temp_dat_id_m8() As Object)
        Dim num_part_aux_temp_dat_id_m8 As Object
        Dim particion_aux_temp_dat_id_m8 As Object
        Dim nom_cuenta_aux_temp_dat_id_m8 As Object
        Dim cuenta_mst_aux_temp_dat_id_m8 As Object
        Dim descripcion_aux_temp_dat_id_m8 As Object
        Dim tipo_aux_temp_dat_id_m8 As Object
        Dim codigo_aux_temp_dat_id_m8 As Object
        Dim estacion_aux_temp_dat_id_m8 As Object
        Dim estado_aux_temp_dat_id_m8 As Object
        Dim receptor_aux_temp_dat_id_m8 As Object
        Dim procedimiento_aux_temp_dat_id_m8 As Object
        Dim linea_aux_temp_dat_id_m8 As Object
        Dim prioridad_aux_temp_dat_id_m8 As Object
        Dim indice_aux_temp_dat_id_m8 As Object

        cuenta_mst_aux_temp_dat_id_m8 = array_temp_dat_id_m8(0)
        nom_cuenta_aux_temp_dat_id_m8 = array_temp_dat_id_m8(1)
        particion_aux_temp_dat_id_m8 = array_temp_dat_id_m8(2)
        tipo_aux_temp_dat_id_m8 = array_temp_dat_id_m8(3)
        prioridad_aux_temp_dat_id_m8 = array_temp_dat_id_m8(4)
        codigo_aux_temp_dat_id_m8 = array_temp_dat_id_m8(5)
        descripcion_aux_temp_dat_id_m8 = array_temp_dat_id_m8(6)
        num_part_aux_temp_dat_id_m8 = array_temp_dat_id_m8(7)
        estacion_aux_temp_dat_id_m8 = array_temp_dat_id_m8(8)
        estado_aux_temp_dat_id_m8 = array_temp_dat_id_m8(9)
        procedimiento_aux_temp_dat_id_m8 = array_temp_dat_id_m8(10)
        receptor_aux_temp_dat_id_m8 = array_temp_dat_id_m8(11)
        linea_aux_temp_dat_id_m8 = array_temp_dat_id_m8(12)
        indice_aux_temp_dat_id_m8 = array_temp_dat_id_m8(13)

        Try
            ' The Boolean result is not checked, so the temporales insert below runs even if the
            ' history update fails.
            hist_cuenta(fecha_mon, hora_mon, cuenta_mst_aux_temp_dat_id_m8, nom_cuenta_aux_temp_dat_id_m8, particion_aux_temp_dat_id_m8, num_part_aux_temp_dat_id_m8, codigo_aux_temp_dat_id_m8, tipo_aux_temp_dat_id_m8, descripcion_aux_temp_dat_id_m8)
            ' Input element 8 (estacion) is stored in the color column, and element 13 is stored
            ' in id_pop_up.
            comando_param_m8(dbs, "INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_mst_aux_temp_dat_id_m8, nom_cuenta_aux_temp_dat_id_m8, particion_aux_temp_dat_id_m8, tipo_aux_temp_dat_id_m8, prioridad_aux_temp_dat_id_m8, codigo_aux_temp_dat_id_m8, descripcion_aux_temp_dat_id_m8, num_part_aux_temp_dat_id_m8, estacion_aux_temp_dat_id_m8, estado_aux_temp_dat_id_m8, procedimiento_aux_temp_dat_id_m8, receptor_aux_temp_dat_id_m8, linea_aux_temp_dat_id_m8, indice_aux_temp_dat_id_m8).Execute()

            Try
                Dim query_ultimo_id As New ADODB.Recordset
                Dim ultimo_id_m8 As Long = 0
                Try
                    query_ultimo_id.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    ' LAST_INSERT_ID is kept per connection in MySQL, so this must run on the same
                    ' dbs connection right after the insert above. Any other insert on dbs in
                    ' between would change the value read here.
                    query_ultimo_id.Open("SELECT LAST_INSERT_ID() AS UltimoID", dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
                    If query_ultimo_id.EOF = False Then
                        ' If the query returns no row, the id stays 0 and is still forwarded.
                        ultimo_id_m8 = Convert.ToInt64(query_ultimo_id.Fields("UltimoID").Value)
                    End If
                Catch exc As Exception
                    ' If the id cannot be read, the handler below logs it and the event is not
                    ' forwarded.
                    Throw
                Finally
                    If query_ultimo_id IsNot Nothing Then
                        If query_ultimo_id.State > 0 Then
                            query_ultimo_id.Close()
                        End If
                        query_ultimo_id = Nothing
                    End If
                End Try

                ' This layout differs from the input array: fecha and hora come first and the
                ' fields shift up by two, with prioridad moving from 4 to 6. Index 15 holds the
                ' id, and this is the order send_url_app_ext_m8 reads.
                Dim dataTemp(16) As String
                dataTemp(0) = fecha_mon
                dataTemp(1) = hora_mon
                dataTemp(2) = cuenta_mst_aux_temp_dat_id_m8
                dataTemp(3) = nom_cuenta_aux_temp_dat_id_m8
                dataTemp(4) = particion_aux_temp_dat_id_m8
                dataTemp(5) = tipo_aux_temp_dat_id_m8
                dataTemp(6) = prioridad_aux_temp_dat_id_m8
                dataTemp(7) = codigo_aux_temp_dat_id_m8
                dataTemp(8) = descripcion_aux_temp_dat_id_m8
                dataTemp(9) = num_part_aux_temp_dat_id_m8
                dataTemp(10) = estacion_aux_temp_dat_id_m8
                dataTemp(11) = estado_aux_temp_dat_id_m8
                dataTemp(12) = procedimiento_aux_temp_dat_id_m8
                dataTemp(13) = receptor_aux_temp_dat_id_m8
                dataTemp(14) = linea_aux_temp_dat_id_m8
                ' The Long id is stored as its string form because the array is String.
                dataTemp(15) = ultimo_id_m8

                ' Each call replaces the module-level thread reference, but threads started
                ' earlier keep running. Forwarding therefore runs concurrently with later events
                ' and does not block this routine.
                thread_app_ext = New System.Threading.Thread(AddressOf send_url_app_ext_m8)
                thread_app_ext.Start(dataTemp)
            Catch exc As Exception
                Err.Clear()
                ' Errors from reading the id or starting the thread go only to the event log. The
                ' temporales row has already been written by this point.
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m8 " & codigo_aux_temp_dat_id_m8 & " - " & exc.Message)
            End Try
        Catch exc As Exception
            Err.Clear()
            errors_log(exc.Message, "Servicio Eventos - Module2.8 - temp_dat_id_m8")
            errors_log(exc.Message, "Servicio Eventos - Module2.8 - temp_dat_id_m8 -  " & cuenta_mst_aux_temp_dat_id_m8 & " - " & nom_cuenta_aux_temp_dat_id_m8 & " num_part: " & num_part_aux_temp_dat_id_m8 & " codigo: " & codigo_aux_temp_dat_id_m8 & " particion:" & particion_aux_temp_dat_id_m8 & " descrip: " & descripcion_aux_temp_dat_id_m8)
            eventlog_control.WriteEntry("temp_dat_id_m8 " & codigo_aux_temp_dat_id_m8 & " - " & exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on its own thread and receives the 16-field String array built by temp_dat_id_m8. Every
    ''' exception is caught here, so nothing escapes and ends the thread with an unhandled error.
    ''' </summary>
    Private Sub send_url_app_ext_m8(ByVal array_datos_m8 As Object)
        Dim fecha_m8 As String = array_datos_m8(0)
        Dim hora_m8 As String = array_datos_m8(1)
        Dim cuenta_mst_aux_m8 As String = array_datos_m8(2)
        Dim nom_cuenta_aux_m8 As String = array_datos_m8(3)
        Dim particion_aux_m8 As String = array_datos_m8(4)
        Dim tipo_aux_m8 As String = array_datos_m8(5)
        Dim prioridad_aux_m8 As String = array_datos_m8(6)
        Dim codigo_aux_m8 As String = array_datos_m8(7)
        Dim descripcion_aux_m8 As String = array_datos_m8(8)
        Dim num_part_aux_m8 As String = array_datos_m8(9)
        Dim estacion_aux_m8 As String = array_datos_m8(10)

        Dim estado_aux_m8 As String = array_datos_m8(11)
        Dim procedimiento_aux_m8 As String = array_datos_m8(12)
        Dim receptor_aux_m8 As String = array_datos_m8(13)
        Dim linea_aux_m8 As String = array_datos_m8(14)
        ' The id arrives as a string, for example "0" when the query found no row, and is
        ' converted to Double here.
        Dim indice_aux_m8 As Double = array_datos_m8(15)

        Try
            Try
                Dim query_Ext_Web_Tipo As ADODB.Recordset
                Dim query_Ext_WebM8 As ADODB.Recordset
                query_Ext_Web_Tipo = New ADODB.Recordset
                ' Forwarding happens only when app_ext_web_tipo has at least one row for this
                ' account and event type. Otherwise nothing is written or sent.
                query_Ext_Web_Tipo.Open(comando_param_m8(dbs, "select * from app_ext_web_tipo where cuenta = ? and tipo = ?", cuenta_mst_aux_m8, tipo_aux_m8), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                If query_Ext_Web_Tipo.EOF = False Then
                    ' Only the first eight elements are read by registro_notify_m8; the ninth slot
                    ' is passed as Nothing.
                    registro_notify_m8({cuenta_mst_aux_m8, nom_cuenta_aux_m8, particion_aux_m8, tipo_aux_m8, prioridad_aux_m8, codigo_aux_m8, descripcion_aux_m8, num_part_aux_m8, Nothing})
                    Try
                        ' These ServicePointManager settings apply to the whole process, not just
                        ' this client, and force TLS 1.2 on later connections too.
                        System.Net.ServicePointManager.Expect100Continue = True
                        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                        Dim client As New Net.WebClient
                        Dim reqparm As New Specialized.NameValueCollection
                        reqparm.Add("fecha", fecha_m8)
                        reqparm.Add("hora", hora_m8)
                        reqparm.Add("cuenta", cuenta_mst_aux_m8)
                        reqparm.Add("nom_cuenta", nom_cuenta_aux_m8)
                        reqparm.Add("particion", particion_aux_m8)
                        reqparm.Add("tipo", tipo_aux_m8)
                        reqparm.Add("prioridad", prioridad_aux_m8)
                        reqparm.Add("codigo", codigo_aux_m8)
                        reqparm.Add("descripcion", descripcion_aux_m8)
                        reqparm.Add("num_part", num_part_aux_m8)
                        reqparm.Add("estacion", estacion_aux_m8)

                        reqparm.Add("estado", estado_aux_m8)
                        reqparm.Add("procedimiento", procedimiento_aux_m8)
                        reqparm.Add("receptor", receptor_aux_m8)
                        reqparm.Add("linea", linea_aux_m8)
                        ' The Double id is converted back to text when added to the form, so an id
                        ' of 42 is posted as "42".
                        reqparm.Add("indice", indice_aux_m8)

                        query_Ext_WebM8 = New ADODB.Recordset
                        ' Only the first row of app_ext_web is used, and a POST is sent only when
                        ' both its address and enable fields are non-null and the address is not
                        ' empty.
                        query_Ext_WebM8.Open("select * from app_ext_web", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If query_Ext_WebM8.EOF = False Then
                            If IsDBNull(query_Ext_WebM8.Fields("address").Value) = False AndAlso IsDBNull(query_Ext_WebM8.Fields("enable").Value) = False Then
                                If query_Ext_WebM8.Fields("address").Value.ToString() <> "" Then
                                    ' The enable text is converted to Boolean by the language;
                                    ' text that cannot convert throws and is logged by the handler
                                    ' below.
                                    If query_Ext_WebM8.Fields("enable").Value.ToString() Then
                                        ' UploadValues sends the collection as a form-encoded POST
                                        ' and blocks this thread until the server responds or the
                                        ' request fails.
                                        Dim responsebytes = client.UploadValues(query_Ext_WebM8.Fields("address").Value.ToString, "POST", reqparm)
                                        Dim responsebody = (New System.Text.UTF8Encoding).GetString(responsebytes)
                                    End If
                                End If
                            End If
                        End If
                        query_Ext_WebM8.Close()
                        query_Ext_WebM8 = Nothing
                    Catch generatedExceptionName As Exception
                        Err.Clear()
                        ' The recordset is closed only if it was opened, so a failure before Open
                        ' is handled without a second error.
                        If query_Ext_WebM8 IsNot Nothing AndAlso query_Ext_WebM8.State > 0 Then query_Ext_WebM8.Close()
                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m8")
                        errors_log(generatedExceptionName.Message, "Servicio Eventos - Reenvio App Ext _m8")
                        Err.Clear()
                    Finally
                    End Try
                End If
                ' This close runs whether or not the POST succeeded, because the inner handler
                ' absorbs those errors.
                query_Ext_Web_Tipo.Close()
                query_Ext_Web_Tipo = Nothing
            Catch generatedExceptionName As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m8.1")
                errors_log(generatedExceptionName.Message, "Servicio Eventos - Reenvio App Ext _m8.1")
            End Try
        Catch exc As Exception
            ' Failures at this level are dropped silently, with no log entry.
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Copies an event into hst_noty in the noty_tellatra schema and creates that schema and table
    ''' on first use. Errors are logged and not rethrown, so callers continue either way.
    ''' </summary>
    Public Sub registro_notify_m8(ByVal mensaje_m8 As Object)
        Dim cuenta_mst_m8 As String = mensaje_m8(0)
        Dim nom_cuenta_m8 As String = mensaje_m8(1)
        Dim particion_m8 As String = mensaje_m8(2)
        Dim tipo_m8 As String = mensaje_m8(3)
        Dim prioridad_m8 As String = mensaje_m8(4)
        Dim codigo_m8 As String = mensaje_m8(5)
        Dim descripcion_m8 As String = mensaje_m8(6)
        Dim num_part_m8 As String = mensaje_m8(7)

        Dim queryM8 As ADODB.Recordset
        Dim dbsNotify As New ADODB.Connection
        queryM8 = New ADODB.Recordset
        Try
            ' Checks base_ver's schemata table for the schema name to decide whether it must be
            ' created first.
            queryM8.Open("select schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver)
            If queryM8.EOF = False Then
                If carga_db(dbsNotify, "noty_tellatra") = True Then
                    ' The date and time come from fecha_mon and hora_mon as they are when this
                    ' runs, not from values in the array. When called from the forwarding thread,
                    ' they can differ from the date and time that were posted.
                    comando_param_m8(dbsNotify, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_mst_m8, nom_cuenta_m8, particion_m8, tipo_m8, prioridad_m8, codigo_m8, descripcion_m8, num_part_m8).Execute()
                End If
            Else
                ' On first use, the schema is created and then the table. The table is created
                ' with "if not exists", so a schema created earlier without the table is also
                ' handled.
                If crear_basdat(base_ver, "noty_tellatra") = True Then
                    If carga_db(dbsNotify, "noty_tellatra") = True Then
                        ' The id column is serial, so the insert below leaves it out and lets the
                        ' database fill it.
                        dbsNotify.Execute("CREATE TABLE If Not exists hst_noty (fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(100)  NULL,tipo  VARCHAR(100)  NULL,prioridad  VARCHAR(25)  NULL,codigo  VARCHAR(100)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                        comando_param_m8(dbsNotify, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_mst_m8, nom_cuenta_m8, particion_m8, tipo_m8, prioridad_m8, codigo_m8, descripcion_m8, num_part_m8).Execute()
                    End If
                End If
            End If
            If queryM8 IsNot Nothing Then
                If queryM8.State > 0 Then
                    queryM8.Close()
                End If
                queryM8 = Nothing
            End If
            ' dbsNotify is a local connection, so it is closed on both the success path and the
            ' error path to avoid leaving connections open on each event.
            If dbsNotify IsNot Nothing Then
                If dbsNotify.State > 0 Then
                    dbsNotify.Close()
                End If
                dbsNotify = Nothing
            End If

        Catch exc As Exception
            If queryM8 IsNot Nothing Then
                If queryM8.State > 0 Then
                    queryM8.Close()
                End If
                queryM8 = Nothing
            End If
            If dbsNotify IsNot Nothing Then
                If dbsNotify.State > 0 Then
                    dbsNotify.Close()
                End If
                dbsNotify = Nothing
            End If
            ' The message is logged after cleanup, so a logging failure cannot leave the recordset
            ' or connection open.
            errors_log(exc.Message, "Servicio Eventos - Module2.8 - registro_notify_m8")
            Err.Clear()
        End Try
    End Sub
End Module
