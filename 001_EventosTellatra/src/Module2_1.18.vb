Imports System.Net
Imports ADODB
Imports System.Data
Imports System.Math


Partial Module Module2_1


    ''' <summary>
    ''' Turns the value into text for a quoted SQL literal; a Nothing value becomes an empty string
    ''' through the concatenation. Backslashes are doubled and then single quotes are doubled, so
    ''' O'Hara\1 becomes O''Hara\\1 inside the quotes.
    ''' </summary>
    Private Function txt_sql_m21(ByVal valor As Object) As String
        Dim texto As String = CStr("" & valor)
        Return texto.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Keeps one row per account and partition number in hist_cuentas, holding the latest event for
    ''' that pair. It returns True when it finishes, including when val_cuenta_rpt accepts the code
    ''' and nothing is written. After an exception it logs and ends without a Return, so the Boolean
    ''' default False comes back.
    ''' </summary>
    Private Function hist_cuenta(ByVal fecha_hst_cta0 As String, ByVal hora_hst_cta0 As String, ByVal cuenta_mst_hst_cta0 As String, _
                             ByVal nom_cuenta_hst_cta0 As String, ByVal particion_hst_cta0 As String, _
                             ByVal num_part_hst_cta0 As String, ByVal codigo_hst_cta0 As String, ByVal tipo_hst_cta0 As String, _
                             ByVal descripcion_hst_cta As String) As Boolean
        Dim rs_hst_cuenta0 As New Recordset

        Try


            'verificar si cuenta existe (cuenta_mst y num_part) >> si hacer update >> si no hacer insert
            'consultas 2 en 1

            If val_cuenta_rpt(codigo_hst_cta0) = False Then
                ' The select only checks whether a row already exists for this cuenta_mst and
                ' num_part pair. It decides between updating that row in place and inserting a new
                ' one, so a pair should never get a second row from this method.
                rs_hst_cuenta0.Open("select cuenta_mst, num_part from hist_cuentas where cuenta_mst = '" & txt_sql_m21(cuenta_mst_hst_cta0) & "' and num_part = '" & txt_sql_m21(num_part_hst_cta0) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_hst_cuenta0.EOF = False Then
                    'en caso de ser distinto a persona genera actualización en el historial de cuenta
                    dbs.Execute("update hist_cuentas set fecha = '" & txt_sql_m21(fecha_hst_cta0) & "', hora = '" & txt_sql_m21(hora_hst_cta0) & "', nom_cuenta = '" & txt_sql_m21(nom_cuenta_hst_cta0) & "', particion = '" & txt_sql_m21(particion_hst_cta0) & "', codigo = '" & txt_sql_m21(codigo_hst_cta0) & "', tipo = '" & txt_sql_m21(tipo_hst_cta0) & "', descripcion = '" & txt_sql_m21(descripcion_hst_cta) & "' where cuenta_mst = '" & txt_sql_m21(cuenta_mst_hst_cta0) & "' and num_part = '" & txt_sql_m21(num_part_hst_cta0) & "'")
                Else
                    'en caso de ser distinto a persona genera nuevo registro en el historial de cuenta
                    dbs.Execute("insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) values('" & txt_sql_m21(fecha_hst_cta0) & "','" & txt_sql_m21(hora_hst_cta0) & "','" & txt_sql_m21(cuenta_mst_hst_cta0) & "','" & txt_sql_m21(nom_cuenta_hst_cta0) & "','" & txt_sql_m21(num_part_hst_cta0) & "','" & txt_sql_m21(particion_hst_cta0) & "','" & txt_sql_m21(codigo_hst_cta0) & "','" & txt_sql_m21(tipo_hst_cta0) & "','" & txt_sql_m21(descripcion_hst_cta) & "')")
                End If


                ' Close is only reached on the write path. When val_cuenta_rpt returns True the
                ' recordset is never opened.
                rs_hst_cuenta0.Close()
            End If
            Return True
        Catch ex As Exception
            ' The recordset may still be open if the select succeeded and the later update or
            ' insert threw, so its State is checked before it is closed.
            Err.Clear()
            If rs_hst_cuenta0 IsNot Nothing Then
                If rs_hst_cuenta0.State > 0 Then
                    rs_hst_cuenta0.Close()
                End If
                rs_hst_cuenta0 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - hist_cuentas")
            ' A second entry repeats the error with the key fields of the event, so the failing
            ' account and code can be found in the log.
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - hist_cuentas -  " & cuenta_mst_hst_cta0 & " - " & nom_cuenta_hst_cta0 & " num_part: " & num_part_hst_cta0 & " codigo: " & codigo_hst_cta0 & " particion:" & particion_hst_cta0 & " descrip: " & descripcion_hst_cta)
        End Try
    End Function
    ''' <summary>
    ''' Records one incoming event: it updates the account history, inserts a row into temporales,
    ''' reads that row's generated id, and then hands the event to a background thread for
    ''' forwarding. The array needs at least 14 slots in the order read below. A shorter array
    ''' throws before the Try and reaches the caller.
    ''' </summary>
    Private Sub temp_dat_id_m1(ByVal ParamArray array_temp_dat_id_m1() As Object)
        Dim cuenta_mst_tmp As Object = array_temp_dat_id_m1(0)
        Dim nom_cuenta_tmp As Object = array_temp_dat_id_m1(1)
        Dim particion_tmp As Object = array_temp_dat_id_m1(2)
        Dim tipo_tmp As Object = array_temp_dat_id_m1(3)
        Dim prioridad_tmp As Object = array_temp_dat_id_m1(4)
        Dim codigo_tmp As Object = array_temp_dat_id_m1(5)
        Dim descripcion_tmp As Object = array_temp_dat_id_m1(6)
        Dim num_part_tmp As Object = array_temp_dat_id_m1(7)
        Dim color_tmp As Object = array_temp_dat_id_m1(8)
        Dim estado_tmp As Object = array_temp_dat_id_m1(9)
        Dim procedimiento_tmp As Object = array_temp_dat_id_m1(10)
        Dim receptor_tmp As Object = array_temp_dat_id_m1(11)
        Dim linea_tmp As Object = array_temp_dat_id_m1(12)
        Dim id_pop_up_tmp As Object = array_temp_dat_id_m1(13)

        Try

            'sentencia de inserción para historial de cuentas
            hist_cuenta(fecha_mon, hora_mon, cuenta_mst_tmp, nom_cuenta_tmp, particion_tmp, num_part_tmp, codigo_tmp, tipo_tmp, descripcion_tmp)

            ' Every value goes through txt_sql_m21 and is stored as a quoted string, including
            ' prioridad and id_pop_up.
            dbs.Execute("INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) VALUES('" & txt_sql_m21(fecha_mon) & "','" & txt_sql_m21(hora_mon) & "','" & txt_sql_m21(cuenta_mst_tmp) & "','" & txt_sql_m21(nom_cuenta_tmp) & "','" & txt_sql_m21(particion_tmp) & "','" & txt_sql_m21(tipo_tmp) & "','" & txt_sql_m21(prioridad_tmp) & "','" & txt_sql_m21(codigo_tmp) & "','" & txt_sql_m21(descripcion_tmp) & "','" & txt_sql_m21(num_part_tmp) & "','" & txt_sql_m21(color_tmp) & "','" & txt_sql_m21(estado_tmp) & "','" & txt_sql_m21(procedimiento_tmp) & "','" & txt_sql_m21(receptor_tmp) & "','" & txt_sql_m21(linea_tmp) & "','" & txt_sql_m21(id_pop_up_tmp) & "')", RecordTypeEnum.adSimpleRecord, CommandTypeEnum.adCmdText)
            Try
                Dim rs As New ADODB.Recordset
                Dim ultimoId As Long = 0
                Try


                    ' LAST_INSERT_ID() is asked on the same dbs connection right after the
                    ' temporales insert. Any other insert on that connection in between would make
                    ' the returned id belong to that row instead.
                    rs.CursorLocation = CursorLocationEnum.adUseClient
                    rs.Open("SELECT LAST_INSERT_ID() AS UltimoID", dbs, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                    If Not rs.EOF Then
                        ' If the query returns no row, ultimoId stays 0. A failed query is passed
                        ' to the handler below, which logs it, and the event is not forwarded.
                        ultimoId = Convert.ToInt64(rs.Fields("UltimoID").Value)
                    End If
                Catch ex As Exception
                    Throw
                Finally
                    If rs IsNot Nothing Then
                        If rs.State > 0 Then
                            rs.Close()
                        End If
                        rs = Nothing
                    End If
                End Try

                ' Builds the positional array that send_url_app_ext_m1 reads. Slot 10 carries
                ' color_tmp and is posted under the key estacion. Slot 15 holds ultimoId converted
                ' to text. The trailing Nothing in slot 16 is never read.
                Dim array_datos_m1 As String() = {fecha_mon, hora_mon, cuenta_mst_tmp, nom_cuenta_tmp, particion_tmp, tipo_tmp, prioridad_tmp, codigo_tmp, descripcion_tmp, num_part_tmp, color_tmp, estado_tmp, procedimiento_tmp, receptor_tmp, linea_tmp, ultimoId, Nothing}

                ' Each event starts a new thread, and thread_app_ext holds only the most recent
                ' one. The notification write and the HTTP post run off the calling thread, so
                ' this method returns without waiting for them.
                thread_app_ext = New Threading.Thread(New Threading.ParameterizedThreadStart(AddressOf send_url_app_ext_m1))
                thread_app_ext.Start(array_datos_m1)

            Catch ex As Exception
                Err.Clear()
                ' Only failures from this block reach this handler, such as a failed id query or a
                ' failure to start the thread. They are written to the event log with the event
                ' code and are not passed on to the caller.
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m1 " & codigo_tmp & " - " & ex.Message)
            End Try


        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - temp_dat_id_m1")
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - temp_dat_id_m1 -  " & cuenta_mst_tmp & " - " & nom_cuenta_tmp & " num_part: " & num_part_tmp & " codigo: " & codigo_tmp & " particion:" & particion_tmp & " descrip: " & descripcion_tmp)
            eventlog_control.WriteEntry("temp_dat_id_m1 " & codigo_tmp & " - " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Runs on its own thread. It forwards an event only when app_ext_web_tipo has a row for the
    ''' event's account and tipo. When such a row exists, it first stores a notification through
    ''' registro_notify_m1 and then posts the fields as a form to the address held in app_ext_web.
    ''' </summary>
    Private Sub send_url_app_ext_m1(ByVal array_datos_m1 As Object)
        Dim fecha_web As String = array_datos_m1(0)
        Dim hora_web As String = array_datos_m1(1)
        Dim cuenta_mst_web As String = array_datos_m1(2)
        Dim nom_cuenta_web As String = array_datos_m1(3)
        Dim particion_web As String = array_datos_m1(4)
        Dim tipo_web As String = array_datos_m1(5)
        Dim prioridad_web As String = array_datos_m1(6)
        Dim codigo_web As String = array_datos_m1(7)
        Dim descripcion_web As String = array_datos_m1(8)
        Dim num_part_web As String = array_datos_m1(9)
        Dim estacion_web As String = array_datos_m1(10)
        Dim estado_web As String = array_datos_m1(11)
        Dim procedimiento_web As String = array_datos_m1(12)
        Dim receptor_web As String = array_datos_m1(13)
        Dim linea_web As String = array_datos_m1(14)
        ' Slot 15 arrives as text and is converted to Double here. The default id of 0 from
        ' temp_dat_id_m1 therefore arrives as 0.
        Dim indice_web As Double = array_datos_m1(15)
        Dim respuesta As String = Nothing

        Try
            Try
                Dim rs_app_ext_web_tipo As New ADODB.Recordset
                Dim rs_app_ext_web As ADODB.Recordset = Nothing


                rs_app_ext_web_tipo.Open("select * from app_ext_web_tipo where cuenta = '" & txt_sql_m21(cuenta_mst_web) & "' and tipo = '" & txt_sql_m21(tipo_web) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_app_ext_web_tipo.EOF = False Then
                    ' Only the first eight slots are read by registro_notify_m1. The trailing
                    ' Nothing is ignored.
                    Dim noty As String() = {cuenta_mst_web, nom_cuenta_web, particion_web, tipo_web, prioridad_web, codigo_web, descripcion_web, num_part_web, Nothing}
                    ' The notification row is written whenever the account and type match, even
                    ' when the web address is missing or disabled, or the post later fails.
                    registro_notify_m1(noty)
                    Try
                        ' These ServicePointManager settings apply to the whole process, so every
                        ' later HTTPS connection in the service also uses TLS 1.2 only.
                        ServicePointManager.Expect100Continue = True
                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                        Dim client As New System.Net.WebClient()
                        Dim reqparm As New System.Collections.Specialized.NameValueCollection
                        reqparm.Add("fecha", fecha_web)
                        reqparm.Add("hora", hora_web)
                        reqparm.Add("cuenta", cuenta_mst_web)
                        reqparm.Add("nom_cuenta", nom_cuenta_web)
                        reqparm.Add("particion", particion_web)
                        reqparm.Add("tipo", tipo_web)
                        reqparm.Add("prioridad", prioridad_web)
                        reqparm.Add("codigo", codigo_web)
                        reqparm.Add("descripcion", descripcion_web)
                        reqparm.Add("num_part", num_part_web)
                        reqparm.Add("estacion", estacion_web)
                        reqparm.Add("estado", estado_web)
                        reqparm.Add("procedimiento", procedimiento_web)
                        reqparm.Add("receptor", receptor_web)
                        reqparm.Add("linea", linea_web)
                        reqparm.Add("indice", indice_web)
                        rs_app_ext_web = New Recordset
                        ' Only the first row of app_ext_web is used. An empty table means nothing
                        ' is posted and no error is raised.
                        rs_app_ext_web.Open("select * from app_ext_web", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rs_app_ext_web.EOF = False Then
                            If IsDBNull(rs_app_ext_web.Fields("address").Value) = False Then
                                If IsDBNull(rs_app_ext_web.Fields("enable").Value) = False Then
                                    If rs_app_ext_web.Fields("address").Value.ToString <> "" Then
                                        ' The post is sent only when address is non-null and
                                        ' non-empty and enable is non-null and converts to True,
                                        ' such as True or a non-zero number. A value CBool cannot
                                        ' convert throws and is logged below.
                                        If CBool(rs_app_ext_web.Fields("enable").Value.ToString) = True Then
                                            ' UploadValues sends the collection as a form-encoded
                                            ' POST and waits for the response body. The body is
                                            ' decoded as UTF-8 into respuesta.
                                            Dim responsebytes As Byte() = client.UploadValues(rs_app_ext_web.Fields("address").Value.ToString, "POST", reqparm)
                                            respuesta = (New System.Text.UTF8Encoding).GetString(responsebytes)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' The app_ext_web recordset is closed here when no exception occurred
                        ' before this point; otherwise the Finally block closes it.
                        rs_app_ext_web.Close()
                        rs_app_ext_web = Nothing
                    Catch ex As Exception
                        Err.Clear()
                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m1")
                        errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m1")
                        Err.Clear()
                    Finally
                        If rs_app_ext_web IsNot Nothing Then
                            If rs_app_ext_web.State > 0 Then
                                rs_app_ext_web.Close()
                            End If
                            rs_app_ext_web = Nothing
                        End If
                    End Try
                End If
                ' This line is reached whether or not a matching type row existed. A failure in
                ' the type query skips it and goes to the logging handler below.
                rs_app_ext_web_tipo.Close()
                rs_app_ext_web_tipo = Nothing
            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m1.1")
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m1.1")
            End Try
        Catch ex As Exception
            ' The outer handler only catches failures raised while the inner handler logs. It
            ' clears them so nothing escapes the thread.
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Appends one row to hst_noty in the noty_tellatra database. If that schema is not listed, it
    ''' creates the database and the table first. Errors are logged and cleared after both
    ''' objects are closed.
    ''' </summary>
    Public Sub registro_notify_m1(ByVal mensaje_m1 As Object)
        Dim cuenta_mst_nty As String = mensaje_m1(0)
        Dim nom_cuenta_nty As String = mensaje_m1(1)
        Dim particion_nty As String = mensaje_m1(2)
        Dim tipo_nty As String = mensaje_m1(3)
        Dim prioridad_nty As String = mensaje_m1(4)
        Dim codigo_nty As String = mensaje_m1(5)
        Dim descripcion_nty As String = mensaje_m1(6)
        Dim num_part_nty As String = mensaje_m1(7)

        Dim rs_noty_tellatra_v As New Recordset
        Dim dbs_noty As New Connection
        Try
            ' The schemata query runs on base_ver and finds out whether the noty_tellatra schema
            ' already exists before any connection to it is made.
            rs_noty_tellatra_v.Open("select schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver)
            If rs_noty_tellatra_v.EOF = False Then
                If carga_db(dbs_noty, "noty_tellatra") = True Then
                    ' fecha and hora come from fecha_mon and hora_mon as they stand when this
                    ' runs, not from the event data passed in the array.
                    dbs_noty.Execute("insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES('" & txt_sql_m21(fecha_mon) & "','" & txt_sql_m21(hora_mon) & "','" & txt_sql_m21(cuenta_mst_nty) & "','" & txt_sql_m21(nom_cuenta_nty) & "','" & txt_sql_m21(particion_nty) & "','" & txt_sql_m21(tipo_nty) & "','" & txt_sql_m21(prioridad_nty) & "','" & txt_sql_m21(codigo_nty) & "','" & txt_sql_m21(descripcion_nty) & "','" & txt_sql_m21(num_part_nty) & "')")
                End If
            Else
                ' Nothing is written if crear_basdat or carga_db returns False; each logs its own
                ' error.
                If crear_basdat(base_ver, "noty_tellatra") = True Then
                    If carga_db(dbs_noty, "noty_tellatra") = True Then
                        ' IF NOT EXISTS lets this statement run safely even if the table is
                        ' already present. The id serial column numbers the rows, and the temp
                        ' columns are left empty by the insert that follows.
                        dbs_noty.Execute("CREATE TABLE If Not exists hst_noty (fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(100)  NULL,tipo  VARCHAR(100)  NULL,prioridad  VARCHAR(25)  NULL,codigo  VARCHAR(100)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                        dbs_noty.Execute("insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES('" & txt_sql_m21(fecha_mon) & "','" & txt_sql_m21(hora_mon) & "','" & txt_sql_m21(cuenta_mst_nty) & "','" & txt_sql_m21(nom_cuenta_nty) & "','" & txt_sql_m21(particion_nty) & "','" & txt_sql_m21(tipo_nty) & "','" & txt_sql_m21(prioridad_nty) & "','" & txt_sql_m21(codigo_nty) & "','" & txt_sql_m21(descripcion_nty) & "','" & txt_sql_m21(num_part_nty) & "')")
                    End If
                End If
            End If
            ' This cleanup repeats the one in the handler, so the recordset and connection are
            ' closed on both the success path and the failure path.
            If rs_noty_tellatra_v IsNot Nothing Then
                If rs_noty_tellatra_v.State > 0 Then
                    rs_noty_tellatra_v.Close()
                End If
                rs_noty_tellatra_v = Nothing
            End If
            If dbs_noty IsNot Nothing Then
                If dbs_noty.State > 0 Then
                    dbs_noty.Close()
                End If
                dbs_noty = Nothing
            End If
        Catch ex As Exception
            If rs_noty_tellatra_v IsNot Nothing Then
                If rs_noty_tellatra_v.State > 0 Then
                    rs_noty_tellatra_v.Close()
                End If
                rs_noty_tellatra_v = Nothing
            End If
            If dbs_noty IsNot Nothing Then
                If dbs_noty.State > 0 Then
                    dbs_noty.Close()
                End If
                dbs_noty = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.1 - registro_notify_m1")
            Err.Clear()
        End Try
    End Sub

End Module
