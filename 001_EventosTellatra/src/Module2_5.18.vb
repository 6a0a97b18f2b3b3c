Partial Module Module2_5

    ''' <summary>
    ''' Builds a text command whose ? placeholders are bound by position, so the values must be
    ''' passed in the same order as the placeholders appear in the query. Every value is sent as a
    ''' Unicode string parameter, whatever its original type.
    ''' </summary>
    Private Function comando_m5(ByVal conexion As ADODB.Connection, ByVal consulta As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim comando As New ADODB.Command
        comando.ActiveConnection = conexion
        comando.CommandType = ADODB.CommandTypeEnum.adCmdText
        comando.CommandText = consulta
        For Each valor As Object In valores
            ' Concatenating with an empty string turns each value into text, and a Nothing value
            ' becomes an empty string rather than raising an error.
            Dim texto As String = "" & valor
            ' The declared size is the text length but never less than 1, so an empty value still
            ' gets a positive size. For example "abc" gets size 3 and "" gets size 1.
            comando.Parameters.Append(comando.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), texto))
        Next
        Return comando
    End Function

    ''' <summary>
    ''' Keeps exactly one row per account and partition number in hist_cuentas, holding the most
    ''' recent event. It updates that row when it exists and inserts one otherwise. It returns True
    ''' on success or skip and False after logging a failure.
    ''' </summary>
    Private Function hist_cuenta(ByVal fecha_hst_cta0 As String, ByVal hora_hst_cta0 As String, ByVal cuenta_mst_hst_cta0 As String, ByVal nom_cuenta_hst_cta0 As String, ByVal particion_hst_cta0 As String, ByVal num_part_hst_cta0 As String, ByVal codigo_hst_cta0 As String, ByVal tipo_hst_cta0 As String, ByVal descripcion_hst_cta As String) As Boolean
        Dim rs_hst_cta As New ADODB.Recordset
        Try

            ' When val_cuenta_rpt returns True for the event code, hist_cuentas is left untouched
            ' and the function still returns True.
            If Not val_cuenta_rpt(codigo_hst_cta0) Then
                ' The recordset is used only to test whether a row exists. The write itself is a
                ' separate parameterised command on the same shared connection.
                rs_hst_cta.Open(comando_m5(dbs, "select cuenta_mst, num_part from hist_cuentas where cuenta_mst = ? and num_part = ?", cuenta_mst_hst_cta0, num_part_hst_cta0), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not rs_hst_cta.EOF Then
                    'Consulta
                    comando_m5(dbs, "update hist_cuentas set fecha = ?, hora = ?, nom_cuenta = ?, particion = ?, codigo = ?, tipo = ?, descripcion = ? where cuenta_mst = ? and num_part = ?", fecha_hst_cta0, hora_hst_cta0, nom_cuenta_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta, cuenta_mst_hst_cta0, num_part_hst_cta0).Execute()
                Else
                    'Agrega Registro
                    comando_m5(dbs, "insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion)" _
                    & " values(?,?,?,?,?,?,?,?,?)", fecha_hst_cta0, hora_hst_cta0, cuenta_mst_hst_cta0, nom_cuenta_hst_cta0, num_part_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta).Execute()
                End If
                ' This runs only on the success path; if the update or insert throws, the Catch
                ' block closes the recordset instead.
                rs_hst_cta.Close()
            End If
            Return True

        Catch ex As Exception
            ' The recordset is closed only when its State shows it is open, so an error raised
            ' before or during Open does not cause a second failure here.
            Err.Clear()
            If (Not rs_hst_cta Is Nothing) Then
                If (rs_hst_cta.State > 0) Then
                    rs_hst_cta.Close()
                End If
                rs_hst_cta = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - hist_cuentas")
            ' The second log entry adds the event's identifying fields to the same message, so
            ' every failure produces two entries.
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - hist_cuentas -  " & cuenta_mst_hst_cta0 & " - " & nom_cuenta_hst_cta0 & " num_part: " & num_part_hst_cta0 & " codigo: " & codigo_hst_cta0 & " particion:" & particion_hst_cta0 & " descrip: " & descripcion_hst_cta)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Expects an array of at least 14 values in a fixed order, from account at index 0 to
    ''' id_pop_up at index 13. It stamps them with the current fecha_mon and hora_mon, updates the
    ''' per-partition history, and inserts a pending row into temporales. It then hands the data to
    ''' a background thread for external notification.
    ''' </summary>
    Private Sub temp_dat_id_m5(ByVal ParamArray array_temp_dat_id_m5() As Object)
        Dim cuenta_mst20 As Object = array_temp_dat_id_m5(0)
        Dim nom_cuenta20 As Object = array_temp_dat_id_m5(1)
        Dim particion20 As Object = array_temp_dat_id_m5(2)
        Dim tipo20 As Object = array_temp_dat_id_m5(3)
        Dim prioridad_temp As Object = array_temp_dat_id_m5(4)
        Dim codigo20 As Object = array_temp_dat_id_m5(5)
        Dim descripcion_mst As Object = array_temp_dat_id_m5(6)
        Dim num_part20 As Object = array_temp_dat_id_m5(7)
        Dim hst_color20 As Object = array_temp_dat_id_m5(8)
        Dim estado20 As Object = array_temp_dat_id_m5(9)
        Dim procedimiento_temp As Object = array_temp_dat_id_m5(10)
        Dim receptor_temp As Object = array_temp_dat_id_m5(11)
        Dim estacion_temp As Object = array_temp_dat_id_m5(12)
        Dim id_pop_up_temp As Object = array_temp_dat_id_m5(13)
        Try
            ' The Boolean result is ignored, so a failed history update does not stop the pending
            ' event from being stored.
            hist_cuenta(fecha_mon, hora_mon, cuenta_mst20, nom_cuenta20, particion20, num_part20, codigo20, tipo20, descripcion_mst)

            ' The 16 values follow the column list one for one. The estacion value is written to
            ' the linea column.
            comando_m5(dbs, "INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_mst20, nom_cuenta20, particion20, tipo20, prioridad_temp, codigo20, descripcion_mst, num_part20, hst_color20, estado20, procedimiento_temp, receptor_temp, estacion_temp, id_pop_up_temp).Execute()
            'Iniciar App Web
            Try
                Dim rs As New ADODB.Recordset
                Dim id_max_linea_temp As Long
                Dim array_datos0() As String
                Try
                    ' LAST_INSERT_ID is per connection, so it must be read on dbs right after the
                    ' temporales insert. Any other insert on dbs in between would change the value
                    ' returned.
                    rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    rs.Open("SELECT LAST_INSERT_ID() AS UltimoID", dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rs.EOF Then
                        id_max_linea_temp = Convert.ToInt64(rs.Fields("UltimoID").Value)
                    End If
                Catch ex As Exception
                    ' If reading the id fails, the handler below logs it and no background thread
                    ' is started.
                    Throw
                Finally
                    If (Not rs Is Nothing) Then
                        If (rs.State > 0) Then
                            rs.Close()
                        End If
                        rs = Nothing
                    End If
                End Try
                ' The 17-element array is read by send_url_app_ext_m5 strictly by index, so any
                ' change to this order must be mirrored there. The trailing Nothing is not read by
                ' that method.
                array_datos0 = {fecha_mon, hora_mon, cuenta_mst20, nom_cuenta20, particion20, tipo20, prioridad_temp, codigo20, descripcion_mst, num_part20, hst_color20, estado20, procedimiento_temp, receptor_temp, estacion_temp, id_max_linea_temp, Nothing}
                ' thread_app_ext is overwritten on every event. Earlier threads keep running on
                ' their own, and only the latest one stays referenced.
                thread_app_ext = New System.Threading.Thread(AddressOf send_url_app_ext_m5)
                thread_app_ext.Start(array_datos0)
            Catch ex As Exception
                Err.Clear()
                ' Failures in this block are written only to the event log and do not undo the row
                ' already inserted into temporales.
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m5 " & codigo20 & " - " & ex.Message)
            End Try
            'Fin App Web
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - temp_dat_id_m5")
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - temp_dat_id_m5 -  " & cuenta_mst20 & " - " & nom_cuenta20 & " num_part: " & num_part20 & " codigo: " & codigo20 & " particion:" & particion20 & " descrip: " & descripcion_mst)
            eventlog_control.WriteEntry("temp_dat_id_m5 " & codigo20 & " - " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs on its own thread with the array built in temp_dat_id_m5. Nothing happens unless
    ''' app_ext_web_tipo has a row for this account and event type. When one exists, it records a
    ''' notification and then posts the event as form fields to the first configured address.
    ''' </summary>
    Private Sub send_url_app_ext_m5(ByVal array_datos_m5 As Object)
        Dim fecha_m5 As String = array_datos_m5(0)
        Dim hora_m5 As String = array_datos_m5(1)
        Dim cuenta_m5 As String = array_datos_m5(2)
        Dim nom_cuenta_m5 As String = array_datos_m5(3)
        Dim particion_m5 As String = array_datos_m5(4)
        Dim tipo_m5 As String = array_datos_m5(5)
        Dim prioridad_m5 As String = array_datos_m5(6)
        Dim codigo_m5 As String = array_datos_m5(7)
        Dim descripcion_m5 As String = array_datos_m5(8)
        Dim num_part_m5 As String = array_datos_m5(9)
        Dim estacion_m5 As String = array_datos_m5(10)
        Dim estado_m5 As String = array_datos_m5(11)
        Dim procedimiento_m5 As String = array_datos_m5(12)
        Dim receptor_m5 As String = array_datos_m5(13)
        Dim linea_m5 As String = array_datos_m5(14)
        ' Index 15 holds the id read from LAST_INSERT_ID, or 0 if that read found no row, and it
        ' is sent as the "indice" field.
        Dim id_pop_up_m5 As Double = array_datos_m5(15)
        Try
            Try
                Dim rs_app_ext_tipo As ADODB.Recordset
                rs_app_ext_tipo = New ADODB.Recordset
                rs_app_ext_tipo.Open(comando_m5(dbs, "select * from app_ext_web_tipo where cuenta = ? and tipo = ?", cuenta_m5, tipo_m5), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not rs_app_ext_tipo.EOF Then
                    registro_notify_m5({cuenta_m5, nom_cuenta_m5, particion_m5, tipo_m5, prioridad_m5, codigo_m5, descripcion_m5, num_part_m5, Nothing})
                    Dim rs_app_ext As ADODB.Recordset = Nothing
                    Try
                        ' These ServicePointManager settings are process-wide. Every later HTTPS
                        ' connection made by the service uses TLS 1.2 and the Expect: 100-continue
                        ' header, not just this post.
                        System.Net.ServicePointManager.Expect100Continue = True
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                        Dim web_client As New Net.WebClient
                        Dim reqparm As New Specialized.NameValueCollection
                        reqparm.Add("fecha", fecha_m5)
                        reqparm.Add("hora", hora_m5)
                        reqparm.Add("cuenta", cuenta_m5)
                        reqparm.Add("nom_cuenta", nom_cuenta_m5)
                        reqparm.Add("particion", particion_m5)
                        reqparm.Add("tipo", tipo_m5)
                        reqparm.Add("prioridad", prioridad_m5)
                        reqparm.Add("codigo", codigo_m5)
                        reqparm.Add("descripcion", descripcion_m5)
                        reqparm.Add("num_part", num_part_m5)
                        reqparm.Add("estacion", estacion_m5)
                        reqparm.Add("estado", estado_m5)
                        reqparm.Add("procedimiento", procedimiento_m5)
                        reqparm.Add("receptor", receptor_m5)
                        reqparm.Add("linea", linea_m5)
                        reqparm.Add("indice", id_pop_up_m5)
                        rs_app_ext = New ADODB.Recordset
                        ' Only the first row of app_ext_web is read, so a single target address
                        ' serves all accounts and types.
                        rs_app_ext.Open("select * from app_ext_web", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                        If Not rs_app_ext.EOF Then
                            If Not IsDBNull(rs_app_ext.Fields("address").Value) AndAlso Not IsDBNull(rs_app_ext.Fields("enable").Value) Then
                                ' The enable value is converted from its text to a Boolean. The
                                ' post is sent only when the address is non-empty and that
                                ' conversion yields True.
                                If rs_app_ext.Fields("address").Value.ToString <> "" AndAlso rs_app_ext.Fields("enable").Value.ToString Then
                                    ' UploadValues sends the collection as a form-encoded POST and
                                    ' blocks this thread until the server answers or the request
                                    ' fails.
                                    Dim responsebytes As Byte() = web_client.UploadValues(rs_app_ext.Fields("address").Value.ToString,
                                                                                          "POST", reqparm)
                                    Dim responsebody As String = (New System.Text.UTF8Encoding).GetString(responsebytes)
                                End If
                            End If
                        End If
                        rs_app_ext.Close()
                        rs_app_ext = Nothing
                    Catch ex As Exception
                        Err.Clear()
                        If rs_app_ext IsNot Nothing AndAlso rs_app_ext.State > 0 Then rs_app_ext.Close()
                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m5")
                        errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m5")
                        Err.Clear()
                    End Try
                End If
                ' When the inner block fails, its Catch closes rs_app_ext, and rs_app_ext_tipo
                ' is still closed here because the inner failure is absorbed.
                rs_app_ext_tipo.Close()
                rs_app_ext_tipo = Nothing
            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m5.1")
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m5.1")
            End Try
        Catch ex As Exception
            ' The outer handler discards any remaining error silently, so a failure here never
            ' reaches the thread's caller.
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Reads account, name, partition, type, priority, code, description and partition number from
    ''' indexes 0 to 7 and ignores any further elements. It appends one row to hst_noty in the
    ''' noty_tellatra schema, creating the schema and table on first use. The date and time come
    ''' from fecha_mon and hora_mon at the moment it runs, not from the event's own stamp.
    ''' </summary>
    Sub registro_notify_m5(ByVal mensaje_m5 As Object)
        Dim cuenta_mst_noty As String = mensaje_m5(0)
        Dim nom_cuenta_noty As String = mensaje_m5(1)
        Dim particion20_noty As String = mensaje_m5(2)
        Dim tipo20_noty As String = mensaje_m5(3)
        Dim prioridad20_noty As String = mensaje_m5(4)
        Dim codigo20_noty As String = mensaje_m5(5)
        Dim descripcion20_noty As String = mensaje_m5(6)
        Dim num_part20_noty As String = mensaje_m5(7)
        Dim rs_verificar_noty As ADODB.Recordset
        rs_verificar_noty = New ADODB.Recordset
        Dim dbs_noty As ADODB.Connection
        dbs_noty = New ADODB.Connection
        Try
            'Comprobamos si existe la base de datos de notificaciones
            rs_verificar_noty.Open("select schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver)
            If Not rs_verificar_noty.EOF Then
                ' When carga_db returns False, no row is written and nothing is logged.
                If carga_db(dbs_noty, "noty_tellatra") Then
                    comando_m5(dbs_noty, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_mst_noty, nom_cuenta_noty, particion20_noty, tipo20_noty, prioridad20_noty, codigo20_noty, descripcion20_noty, num_part20_noty).Execute()
                End If
            Else
                ' Creation order matters: the schema is created through base_ver, then the new
                ' connection opens it, then the table is created, then the row is inserted. If any
                ' step returns False, the remaining steps are skipped.
                If crear_basdat(base_ver, "noty_tellatra") Then
                    If carga_db(dbs_noty, "noty_tellatra") Then
                        ' The "if not exists" clause makes the create harmless if the table
                        ' already exists. The id column is filled automatically, and the temp
                        ' columns are left empty by the insert.
                        dbs_noty.Execute("CREATE TABLE If Not exists hst_noty (" _
   & "fecha  VARCHAR(25)  NULL," _
   & "hora  VARCHAR(25)  NULL," _
   & "cuenta_mst  VARCHAR(25)  NULL," _
   & "nom_cuenta  VARCHAR(255)  NULL," _
   & "particion  VARCHAR(100)  NULL," _
   & "tipo  VARCHAR(100)  NULL," _
   & "prioridad  VARCHAR(25)  NULL," _
   & "codigo  VARCHAR(100)  NULL," _
   & "descripcion  text  NULL," _
   & "num_part  VARCHAR(25)  NULL," _
   & "id serial," _
   & "temp3  VARCHAR(255)  NULL," _
   & "temp1  VARCHAR(255)  NULL," _
   & "temp2  VARCHAR(255)  NULL," _
   & "temp4  VARCHAR(255)  NULL)")
                        comando_m5(dbs_noty, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_mst_noty, nom_cuenta_noty, particion20_noty, tipo20_noty, prioridad20_noty, codigo20_noty, descripcion20_noty, num_part20_noty).Execute()
                    End If
                End If
            End If
            ' Cleanup is repeated in the Catch block because there is no Finally. Both paths close
            ' the recordset and connection only if they are open.
            If (Not rs_verificar_noty Is Nothing) Then
                If rs_verificar_noty.State > 0 Then
                    rs_verificar_noty.Close()
                End If
                rs_verificar_noty = Nothing
            End If
            If (Not dbs_noty Is Nothing) Then
                If dbs_noty.State > 0 Then
                    dbs_noty.Close()
                End If
                dbs_noty = Nothing
            End If
        Catch ex As Exception
            If (Not rs_verificar_noty Is Nothing) Then
                If rs_verificar_noty.State > 0 Then
                    rs_verificar_noty.Close()
                End If
                rs_verificar_noty = Nothing
            End If
            If (Not dbs_noty Is Nothing) Then
                If dbs_noty.State > 0 Then
                    dbs_noty.Close()
                End If
                dbs_noty = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - registro_notify_m5")
            Err.Clear()
        End Try
    End Sub
End Module
