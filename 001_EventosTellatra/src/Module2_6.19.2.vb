' Records incoming events: each one updates a per-account history row, is stored in the temporales
' table, and may be forwarded to an external web address on a separate thread. temp_dat_id_m6
' drives the flow. It calls hist_cuenta, inserts into temporales, reads the new row's id with
' LAST_INSERT_ID() and starts send_url_app_ext_m6 with the event data. That thread checks
' app_ext_web_tipo for the account and type, logs the event in the noty_tellatra database through
' registro_notify_m6, and posts the fields to the address set in app_ext_web. Queries run on the
' shared module connection dbs, except in registro_notify_m6, which opens its own connection.
Imports ADODB

Partial Module Module2_6
#Region "Modulo bloque de componentes 6"
    ''' <summary>
    ''' Builds a text command whose ? placeholders are filled by position, so the values must be
    ''' given in the same order as the ? marks in texto_sql. Each value is sent as a wide string
    ''' parameter whatever the column type, and DBNull becomes an empty string. The size is the text
    ''' length but never below 1: "AB" gets size 2 and "" gets size 1.
    ''' </summary>
    Private Function comando_sql_m6(ByVal conexion As ADODB.Connection, ByVal texto_sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = texto_sql
        cmd.CommandType = CommandTypeEnum.adCmdText
        For Each valor As Object In valores
            Dim texto_valor As String = If(IsDBNull(valor), "", CStr(valor))
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, texto_valor.Length), texto_valor))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Keeps one hist_cuentas row per cuenta_mst and num_part pair, holding the latest event: an
    ''' existing row is overwritten, otherwise a new one is inserted. Nothing is written when
    ''' val_cuenta_rpt returns True for the code, and the result is still True. Any exception closes
    ''' the recordset, logs the message twice, the second time with the event fields, and leaves the
    ''' result False.
    ''' </summary>
    Private Function hist_cuenta(ByVal fecha_hst_cta0 As String, ByVal hora_hst_cta0 As String, ByVal cuenta_mst_hst_cta0 As String, ByVal nom_cuenta_hst_cta0 As String, ByVal particion_hst_cta0 As String, ByVal num_part_hst_cta0 As String, ByVal codigo_hst_cta0 As String, ByVal tipo_hst_cta0 As String, ByVal descripcion_hst_cta As String) As Boolean
        Dim rs3_hst_cta As New ADODB.Recordset()
        Try
            If val_cuenta_rpt(codigo_hst_cta0) = False Then
                ' The read-only lookup only tells whether the pair already exists; the write
                ' itself goes through a separate command below.
                rs3_hst_cta.Open(comando_sql_m6(dbs, "select cuenta_mst, num_part from hist_cuentas where cuenta_mst = ? and num_part = ?", cuenta_mst_hst_cta0, num_part_hst_cta0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs3_hst_cta.EOF = False Then
                    comando_sql_m6(dbs, "update hist_cuentas set fecha = ?, hora = ?, nom_cuenta = ?, particion = ?, codigo = ?, tipo = ?, descripcion = ? where cuenta_mst = ? and num_part = ?", fecha_hst_cta0, hora_hst_cta0, nom_cuenta_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta, cuenta_mst_hst_cta0, num_part_hst_cta0).Execute()
                Else
                    comando_sql_m6(dbs, "insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) values(?,?,?,?,?,?,?,?,?)", fecha_hst_cta0, hora_hst_cta0, cuenta_mst_hst_cta0, nom_cuenta_hst_cta0, num_part_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta).Execute()
                End If
                rs3_hst_cta.Close()
            End If
            hist_cuenta = True
        Catch ex As Exception
            Err.Clear()
            If (rs3_hst_cta IsNot Nothing) Then
                ' State is 0 when closed, so the recordset is closed only if it was opened before
                ' the failure.
                If rs3_hst_cta.State > 0 Then
                    rs3_hst_cta.Close()
                End If
                rs3_hst_cta = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - hist_cuentas")
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - hist_cuentas -  " & cuenta_mst_hst_cta0 & " - " & nom_cuenta_hst_cta0 & " num_part: " & num_part_hst_cta0 & " codigo: " & codigo_hst_cta0 & " particion:" & particion_hst_cta0 & " descrip: " & descripcion_hst_cta)
        End Try
    End Function
    ''' <summary>
    ''' Expects a 14-element array in a fixed order. Index 8 is stored in the color column here and
    ''' sent as estacion later, and index 13 goes only into temporales. The hist_cuenta result is
    ''' not checked, so the temporales insert runs even when the history write failed.
    ''' </summary>
    Private Sub temp_dat_id_m6(ByVal array_temp_dat_id_m6 As Object())
        Dim cta_ids As Object = array_temp_dat_id_m6(0)
        Dim nom_ids As Object = array_temp_dat_id_m6(1)
        Dim part_ids As Object = array_temp_dat_id_m6(2)
        Dim tipo_ids As Object = array_temp_dat_id_m6(3)
        Dim prio_ids As Object = array_temp_dat_id_m6(4)
        Dim code_ids As Object = array_temp_dat_id_m6(5)
        Dim descrip_ids As Object = array_temp_dat_id_m6(6)
        Dim numpart_ids As Object = array_temp_dat_id_m6(7)
        Dim terminal_ids As Object = array_temp_dat_id_m6(8)
        Dim estado_ids As Object = array_temp_dat_id_m6(9)
        Dim procedimiento_ids As Object = array_temp_dat_id_m6(10)
        Dim receptor_ids As Object = array_temp_dat_id_m6(11)
        Dim linea_ids As Object = array_temp_dat_id_m6(12)
        Dim id_pop_up_ids As Object = array_temp_dat_id_m6(13)

        Try
            ' hist_cuenta runs before the temporales insert, so any insert it makes is not the one
            ' LAST_INSERT_ID() returns below.
            hist_cuenta(fecha_mon, hora_mon, cta_ids, nom_ids, part_ids, numpart_ids, code_ids, tipo_ids, descrip_ids)

            comando_sql_m6(dbs, "INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cta_ids, nom_ids, part_ids, tipo_ids, prio_ids, code_ids, descrip_ids, numpart_ids, terminal_ids, estado_ids, procedimiento_ids, receptor_ids, linea_ids, id_pop_up_ids).Execute()

            Try
                Dim ultimoID As Long = 0 ' Creamos una variable para almacenar el último ID insertado. Inicializado a 0 por si no se puede obtener.

                ' --- MÉTODO SQL ESTÁNDAR PARA OBTENER EL ÚLTIMO ID INSERTADO ---
                ' Se utiliza un recordset para obtener el último ID
                ' usando la función SQL estándar LAST_INSERT_ID().
                Dim rsUltimoID As New ADODB.Recordset
                Try
                    rsUltimoID.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    ' LAST_INSERT_ID() is kept per connection, so it must run on dbs, the same
                    ' connection as the temporales insert, with no other insert on it in between.
                    rsUltimoID.Open("SELECT LAST_INSERT_ID() AS UltimoID", dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

                    If Not rsUltimoID.EOF Then
                        ' ultimoID stays 0 when no row comes back. That 0 is then sent as
                        ' "indice"; a failed read is passed to the handler below instead.
                        ultimoID = Convert.ToInt64(rsUltimoID.Fields("UltimoID").Value)
                    End If

                Catch exid As Exception
                    ' Si falla la obtención del ID, se registra abajo y no se reenvía.
                    Throw
                Finally
                    If (rsUltimoID IsNot Nothing) Then
                        If rsUltimoID.State > 0 Then
                            rsUltimoID.Close()
                        End If
                        rsUltimoID = Nothing
                    End If
                End Try
                ' --- FIN DEL MÉTODO SQL ---

                ' Guardamos los datos del evento en un array para enviarlos
                ' al nuevo hilo.
                Dim array_datos_m6() As String = {fecha_mon, hora_mon, cta_ids, nom_ids, part_ids, tipo_ids, prio_ids, code_ids, descrip_ids, numpart_ids, terminal_ids, estado_ids, procedimiento_ids, receptor_ids, linea_ids, ultimoID, Nothing}

                ' Creamos y arrancamos el nuevo hilo, pasándole los datos.
                thread_app_ext = New Threading.Thread(AddressOf send_url_app_ext_m6)
                ' The thread receives the array as Object. thread_app_ext is a module field
                ' replaced on each call, so it only refers to the most recently started send. The
                ' array is String(), so ultimoID travels as text: 1234 becomes "1234".
                thread_app_ext.Start(array_datos_m6)

            Catch ex As Exception
                Err.Clear()
                ' Failures in reading the id or starting the thread are only written to the event
                ' log. The temporales row is already inserted, and nothing is forwarded.
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m6 " & code_ids & " - " & ex.Message)
            End Try

        Catch ex As Exception
            ' Reached when the temporales insert fails; no id is read and no thread is started.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - temp_dat_id_m6")
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - temp_dat_id_m6 -  " & cta_ids & " - " & nom_ids & " num_part: " & numpart_ids & " codigo: " & code_ids & " particion:" & part_ids & " descrip: " & descrip_ids)
            eventlog_control.WriteEntry("temp_dat_id_m6 " & code_ids & " - " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on its own thread. Indexes 0 to 15 match the array built in temp_dat_id_m6. The text id
    ''' at index 15 is turned back into a number, "1234" into 1234.0, and becomes text again when
    ''' added as indice.
    ''' </summary>
    Private Sub send_url_app_ext_m6(array_datos_m6 As Object)
        ' Los datos del evento, incluido el ID, se extraen del array que nos llega.
        Dim fecha_mon As String = array_datos_m6(0)
        Dim hora_mon As String = array_datos_m6(1)
        Dim cta_ids As String = array_datos_m6(2)
        Dim nom_ids As String = array_datos_m6(3)
        Dim part_ids As String = array_datos_m6(4)
        Dim tipo_ids As String = array_datos_m6(5)
        Dim prio_ids As String = array_datos_m6(6)
        Dim code_ids As String = array_datos_m6(7)
        Dim descrip_ids As String = array_datos_m6(8)
        Dim numpart_ids As String = array_datos_m6(9)
        Dim terminal_ids As String = array_datos_m6(10)
        Dim estado_ids As String = array_datos_m6(11)
        Dim procedimiento_ids As String = array_datos_m6(12)
        Dim receptor_ids As String = array_datos_m6(13)
        Dim linea_ids As String = array_datos_m6(14)
        Dim ultimoID As Double = array_datos_m6(15)

        Try
            Try
                Dim rs5 As New ADODB.Recordset
                ' Forwarding happens only when app_ext_web_tipo has a row for this account and
                ' event type; otherwise the recordset is just closed.
                rs5.Open(comando_sql_m6(dbs, "select * from app_ext_web_tipo where cuenta = ? and tipo = ?", cta_ids, tipo_ids), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                If rs5.EOF = False Then
                    ' The noty_tellatra record is written before the POST, so it is kept even if
                    ' the POST fails. The trailing Nothing is never read by registro_notify_m6.
                    registro_notify_m6({cta_ids, nom_ids, part_ids, tipo_ids, prio_ids, code_ids, descrip_ids, numpart_ids, Nothing})

                    Dim rs2 As New ADODB.Recordset
                    Try
                        ' Se utiliza el 'ultimoID' para el campo 'indice'.
                        System.Net.ServicePointManager.Expect100Continue = True
                        ' These ServicePointManager settings apply to the whole process, not only
                        ' to this WebClient, and they limit SecurityProtocol to TLS 1.2.
                        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                        Dim wc As New Net.WebClient
                        Dim reqparm As New Collections.Specialized.NameValueCollection
                        reqparm.Add("fecha", fecha_mon)
                        reqparm.Add("hora", hora_mon)
                        reqparm.Add("cuenta", cta_ids)
                        reqparm.Add("nom_cuenta", nom_ids)
                        reqparm.Add("particion", part_ids)
                        reqparm.Add("tipo", tipo_ids)
                        reqparm.Add("prioridad", prio_ids)
                        reqparm.Add("codigo", code_ids)
                        reqparm.Add("descripcion", descrip_ids)
                        reqparm.Add("num_part", numpart_ids)
                        reqparm.Add("estacion", terminal_ids)
                        reqparm.Add("estado", estado_ids)
                        reqparm.Add("procedimiento", procedimiento_ids)
                        reqparm.Add("receptor", receptor_ids)
                        reqparm.Add("linea", linea_ids)
                        reqparm.Add("indice", ultimoID)

                        ' Only the first row of app_ext_web is read, so a single destination
                        ' serves every account.
                        rs2.Open("select * from app_ext_web", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rs2.EOF = False Then
                            If IsDBNull(rs2.Fields("address").Value) = False Then
                                If IsDBNull(rs2.Fields("enable").Value) = False Then
                                    ' enable goes through CBool on its text. "1" or "True" posts
                                    ' and "0" or "False" skips; any other text throws into the
                                    ' handler below. An empty address also skips the POST.
                                    If rs2.Fields("address").Value.ToString <> "" AndAlso CBool(rs2.Fields("enable").Value.ToString) Then
                                        ' UploadValues sends reqparm as form-encoded fields and
                                        ' blocks this thread until the response arrives.
                                        Dim responsebytes = wc.UploadValues(rs2.Fields("address").Value.ToString, "POST", reqparm)
                                        Dim responsebody = (New Text.UTF8Encoding).GetString(responsebytes)
                                    End If
                                End If
                            End If
                        End If
                        rs2.Close()
                        rs2 = Nothing

                    Catch ex As Exception
                        Err.Clear()
                        ' Request or send errors are logged here without the event fields.
                        ' Execution then continues, and rs5 is still closed below.
                        If rs2 IsNot Nothing AndAlso rs2.State > 0 Then rs2.Close()
                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m6")
                        errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m6")
                        Err.Clear()
                    Finally

                    End Try
                End If

                rs5.Close()
                rs5 = Nothing

            Catch ex As Exception
                Err.Clear()
                ' Reached when the app_ext_web_tipo lookup or its cleanup throws.
                eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m6.1")
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m6.1")
            End Try

        Catch ex As Exception
            ' Swallows anything thrown by the logging calls in the handler above.
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Appends the event to hst_noty in the noty_tellatra database, creating the database and table
    ''' the first time. Only indexes 0 to 7 are read. fecha and hora come from the module fields
    ''' fecha_mon and hora_mon at the time of this call, not from the caller. rs2 is a connection
    ''' opened by carga_db and closed here on both paths.
    ''' </summary>
    Public Sub registro_notify_m6(ByVal mensaje_m6 As Object)
        Dim cta_ids As String = mensaje_m6(0)
        Dim nom_ids As String = mensaje_m6(1)
        Dim part_ids As String = mensaje_m6(2)
        Dim tipo_ids As String = mensaje_m6(3)
        Dim prio_ids As String = mensaje_m6(4)
        Dim code_ids As String = mensaje_m6(5)
        Dim descrip_ids As String = mensaje_m6(6)
        Dim numpart_ids As String = mensaje_m6(7)

        Dim rs As New ADODB.Recordset
        Dim rs2 As New ADODB.Connection
        Try
            ' Looks up the noty_tellatra database through base_ver before connecting to it.
            rs.Open("select schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver)
            ' When the schema already exists, the table is taken as present and the insert runs
            ' directly.
            If rs.EOF = False Then
                If carga_db(rs2, "noty_tellatra") = True Then
                    comando_sql_m6(rs2, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cta_ids, nom_ids, part_ids, tipo_ids, prio_ids, code_ids, descrip_ids, numpart_ids).Execute()
                End If
            Else
                ' When the schema is missing, crear_basdat creates it through base_ver, and the
                ' table is created before the first insert. The id serial column numbers the rows,
                ' and temp1 to temp4 are not filled by the insert.
                If crear_basdat(base_ver, "noty_tellatra") = True Then
                    If carga_db(rs2, "noty_tellatra") = True Then
                        rs2.Execute("CREATE TABLE If Not exists hst_noty (fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(100)  NULL,tipo  VARCHAR(100)  NULL,prioridad  VARCHAR(25)  NULL,codigo  VARCHAR(100)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                        comando_sql_m6(rs2, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cta_ids, nom_ids, part_ids, tipo_ids, prio_ids, code_ids, descrip_ids, numpart_ids).Execute()
                    End If
                End If
            End If
            ' Only objects still open are closed, and the same cleanup repeats in the handler for
            ' the failure path.
            If rs IsNot Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            If rs2 IsNot Nothing Then
                If rs2.State > 0 Then
                    rs2.Close()
                End If
                rs2 = Nothing
            End If
        Catch ex As Exception
            If rs IsNot Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            If rs2 IsNot Nothing Then
                If rs2.State > 0 Then
                    rs2.Close()
                End If
                rs2 = Nothing
            End If
            ' Failures are only logged, and the calling thread goes on to the POST regardless.
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - registro_notify_m6")
            Err.Clear()
        End Try

    End Sub
#End Region
End Module
