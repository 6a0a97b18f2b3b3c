Imports System.Data
Imports System.Data.SqlClient
Imports ADODB
Imports IP_TELLATRA_LiB_DLL
Imports System.IO.Ports
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports System.Configuration.ConfigurationSettings
Imports System.Text
Imports System.Security.Cryptography
Imports System.Net
Imports Newtonsoft.Json

Partial Module Module2_7

    ''' <summary>
    ''' Turns one incoming event into database rows and an optional outside notification.
    ''' temp_dat_id_m7 upserts the account history through hist_cuenta, inserts the event into
    ''' temporales, and reads back the new row id on the same shared dbs connection. It then starts
    ''' send_url_app_ext_m7 on a background thread held in thread_app_ext. That thread checks
    ''' app_ext_web_tipo for the account and type. On a match it records the event through
    ''' registro_notify_m7 and posts a form to the configured address. Every SQL statement goes
    ''' through comando_m7, and all timestamps come from the module-level fecha_mon and hora_mon.
    ''' </summary>
    Private Function comando_m7(ByVal conexion_m7 As Connection, ByVal sql_m7 As String, ByVal ParamArray valores_m7() As Object) As ADODB.Command
        Dim cmd_m7 As New ADODB.Command
        cmd_m7.ActiveConnection = conexion_m7
        cmd_m7.CommandText = sql_m7
        cmd_m7.CommandType = CommandTypeEnum.adCmdText
        ' Each value becomes one positional parameter, so the values must be passed in the same
        ' order as the ? marks in the SQL text.
        For Each valor_m7 As Object In valores_m7
            Dim texto_m7 As String = ""
            ' Nothing and DBNull are both sent as an empty string, so no parameter is ever bound
            ' as SQL NULL.
            If valor_m7 IsNot Nothing AndAlso IsDBNull(valor_m7) = False Then
                texto_m7 = CStr(valor_m7)
            End If
            ' The size is at least 1, so an empty value still gets a positive length. For example,
            ' "" is bound with size 1 and "abc" with size 3. Every value, numeric or not, is sent
            ' as wide-character text.
            cmd_m7.Parameters.Append(cmd_m7.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, texto_m7.Length), texto_m7))
        Next
        Return cmd_m7
    End Function

    Private Function hist_cuenta(ByVal fecha_hst_cta0 As String, ByVal hora_hst_cta0 As String, ByVal cuenta_mst_hst_cta0 As String, ByVal nom_cuenta_hst_cta0 As String, ByVal particion_hst_cta0 As String, ByVal num_part_hst_cta0 As String, ByVal codigo_hst_cta0 As String, ByVal tipo_hst_cta0 As String, ByVal descripcion_hst_cta As String) As Boolean

        Dim rs_hst_cta_0 As New ADODB.Recordset
        Try
            ' The history row is touched only when val_cuenta_rpt returns False for the event
            ' code. Otherwise nothing is written and the function still returns True.
            If val_cuenta_rpt(codigo_hst_cta0) = False Then
                ' The recordset only tests whether a row exists for this account and partition
                ' number. cuenta_mst plus num_part act as the key of the upsert.
                rs_hst_cta_0.Open(comando_m7(dbs, "select cuenta_mst, num_part from hist_cuentas where cuenta_mst = ? and num_part = ?", cuenta_mst_hst_cta0, num_part_hst_cta0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_hst_cta_0.EOF = False Then
                    ' The parameter order here differs from the insert below because the two key
                    ' values come last, after the SET values.
                    comando_m7(dbs, "update hist_cuentas set fecha = ?, hora = ?, nom_cuenta = ?, particion = ?, codigo = ?, tipo = ?, descripcion = ? where cuenta_mst = ? and num_part = ?", fecha_hst_cta0, hora_hst_cta0, nom_cuenta_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta, cuenta_mst_hst_cta0, num_part_hst_cta0).Execute()
                Else
                    comando_m7(dbs, "insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) values(?,?,?,?,?,?,?,?,?)", fecha_hst_cta0, hora_hst_cta0, cuenta_mst_hst_cta0, nom_cuenta_hst_cta0, num_part_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta).Execute()
                End If
                rs_hst_cta_0.Close()
            End If
            ' On an exception the function never reaches a Return, so it yields False, the Boolean
            ' default.
            Return True
        Catch ex As Exception
            Err.Clear()
            If rs_hst_cta_0 IsNot Nothing Then
                If rs_hst_cta_0.State > 0 Then
                    rs_hst_cta_0.Close()
                End If
                rs_hst_cta_0 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - hist_cuentas")
            ' The second log line repeats the message with the account fields so the failing event
            ' can be identified.
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - hist_cuentas -  " & cuenta_mst_hst_cta0 & " - " & nom_cuenta_hst_cta0 & " num_part: " & num_part_hst_cta0 & " codigo: " & codigo_hst_cta0 & " particion:" & particion_hst_cta0 & " descrip: " & descripcion_hst_cta)

        End Try
    End Function

    ''' <summary>
    ''' Expects 14 values in this order: account, account name, partition, type, priority, code,
    ''' description, partition number, color, state, procedure, receiver, line and pop-up id.
    ''' </summary>
    Private Sub temp_dat_id_m7(ByVal ParamArray array_temp_dat_id_m7() As Object)
        Dim c_m4_5 = array_temp_dat_id_m7(0)
        Dim c_m4_6 = array_temp_dat_id_m7(1)
        Dim c_m4_7 = array_temp_dat_id_m7(2)
        Dim c_m4_8 = array_temp_dat_id_m7(3)
        Dim c_m4_9 = array_temp_dat_id_m7(4)
        Dim c_m4_10 = array_temp_dat_id_m7(5)
        Dim c_m4_11 = array_temp_dat_id_m7(6)
        Dim c_m4_12 = array_temp_dat_id_m7(7)
        Dim c_m4_13 = array_temp_dat_id_m7(8)
        Dim c_m4_14 = array_temp_dat_id_m7(9)
        Dim c_m4_15 = array_temp_dat_id_m7(10)
        Dim c_m4_16 = array_temp_dat_id_m7(11)
        Dim c_m4_17 = array_temp_dat_id_m7(12)
        Dim c_m4_18 = array_temp_dat_id_m7(13)
        Try
            ' The result of hist_cuenta is ignored, so the pending row is inserted even when the
            ' history update fails.
            hist_cuenta(fecha_mon, hora_mon, c_m4_5, c_m4_6, c_m4_7, c_m4_12, c_m4_10, c_m4_8, c_m4_11)
            comando_m7(dbs, "INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, c_m4_5, c_m4_6, c_m4_7, c_m4_8, c_m4_9, c_m4_10, c_m4_11, c_m4_12, c_m4_13, c_m4_14, c_m4_15, c_m4_16, c_m4_17, c_m4_18).Execute()
            Try
                Dim rs_id_m7 As New Recordset
                Dim last_id_m7 As Int64 = 0
                Try
                    rs_id_m7.CursorLocation = CursorLocationEnum.adUseClient
                    ' LAST_INSERT_ID is tracked per connection, so this query must run on dbs
                    ' right after the insert above to return the id of that insert.
                    rs_id_m7.Open("SELECT LAST_INSERT_ID() AS UltimoID", dbs, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                    If rs_id_m7.EOF = False Then
                        last_id_m7 = Convert.ToInt64(rs_id_m7.Fields("UltimoID").Value)
                    End If
                Catch ex As Exception
                    ' If the id cannot be read, the handler below logs it and the thread is not
                    ' started.
                    Throw
                Finally
                    If rs_id_m7 IsNot Nothing Then
                        If rs_id_m7.State > 0 Then
                            rs_id_m7.Close()
                        End If
                        rs_id_m7 = Nothing
                    End If
                End Try

                ' The positions must match the reads in send_url_app_ext_m7. Index 15 carries the
                ' new id, and the trailing Nothing at index 16 is never read.
                Dim array_datos_m7 As String() = {fecha_mon, hora_mon, c_m4_5, c_m4_6, c_m4_7, c_m4_8, c_m4_9, c_m4_10, c_m4_11, c_m4_12, c_m4_13, c_m4_14, c_m4_15, c_m4_16, c_m4_17, CStr(last_id_m7), Nothing}
                ' The shared thread_app_ext field is replaced on every event. The lookup and the
                ' web post run off the caller's thread, so the caller does not wait for them.
                thread_app_ext = New Thread(AddressOf send_url_app_ext_m7)
                thread_app_ext.Start(array_datos_m7)
            Catch ex As Exception
                Err.Clear()
                ' This failure is written only to the event log. The outer handler below also
                ' writes to errors_log.
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m7 " & c_m4_10 & " - " & ex.Message)
            End Try
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - temp_dat_id_m7")
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - temp_dat_id_m7 -  " & c_m4_5 & " - " & c_m4_6 & " num_part: " & c_m4_12 & " codigo: " & c_m4_10 & " particion:" & c_m4_7 & " descrip: " & c_m4_11)
            eventlog_control.WriteEntry("temp_dat_id_m7 " & c_m4_10 & " - " & ex.Message)
        End Try
    End Sub

    Private Sub send_url_app_ext_m7(ByVal array_datos_m7)
        Dim fecha_m7 As String = array_datos_m7(0)
        Dim hora_m7 As String = array_datos_m7(1)
        Dim cuenta_m7 As String = array_datos_m7(2)
        Dim nom_cuenta_m7 As String = array_datos_m7(3)
        Dim particion_m7 As String = array_datos_m7(4)
        Dim tipo_m7 As String = array_datos_m7(5)
        Dim prioridad_m7 As String = array_datos_m7(6)
        Dim codigo_m7 As String = array_datos_m7(7)
        Dim descripcion_m7 As String = array_datos_m7(8)
        Dim num_part_m7 As String = array_datos_m7(9)
        Dim estacion_m7 As String = array_datos_m7(10)
        Dim estado_m7 As String = array_datos_m7(11)
        Dim procedimiento_m7 As String = array_datos_m7(12)
        Dim receptor_m7 As String = array_datos_m7(13)
        Dim linea_m7 As String = array_datos_m7(14)
        ' The id arrives as text from CStr, so "0" converts to 0.0 here. This value is posted as
        ' "indice".
        Dim indice_m7 As Double = array_datos_m7(15)
        Try
            Try
                Dim rs_app_ext_web_tipo_m7 As New Recordset
                ' A row for this account and event type is the only gate. Without one, nothing is
                ' logged or posted.
                rs_app_ext_web_tipo_m7.Open(comando_m7(dbs, "select * from app_ext_web_tipo where cuenta = ? and tipo = ?", cuenta_m7, tipo_m7), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_app_ext_web_tipo_m7.EOF = False Then
                    ' The notification is stored before the HTTP post, so it is kept even when the
                    ' post fails.
                    registro_notify_m7({cuenta_m7, nom_cuenta_m7, particion_m7, tipo_m7, prioridad_m7, codigo_m7, descripcion_m7, num_part_m7, Nothing})
                    Dim rs_app_ext_web_m7 As New Recordset
                    Try
                        ' These ServicePointManager settings are process-wide and also apply to
                        ' every later connection the service makes.
                        ServicePointManager.Expect100Continue = True
                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                        Dim client_app_ext_web_m7 As New System.Net.WebClient
                        Dim collection_app_ext_web_m7 As New System.Collections.Specialized.NameValueCollection
                        collection_app_ext_web_m7.Add("fecha", fecha_m7)
                        collection_app_ext_web_m7.Add("hora", hora_m7)
                        collection_app_ext_web_m7.Add("cuenta", cuenta_m7)
                        collection_app_ext_web_m7.Add("nom_cuenta", nom_cuenta_m7)
                        collection_app_ext_web_m7.Add("particion", particion_m7)
                        collection_app_ext_web_m7.Add("tipo", tipo_m7)
                        collection_app_ext_web_m7.Add("prioridad", prioridad_m7)
                        collection_app_ext_web_m7.Add("codigo", codigo_m7)
                        collection_app_ext_web_m7.Add("descripcion", descripcion_m7)
                        collection_app_ext_web_m7.Add("num_part", num_part_m7)
                        collection_app_ext_web_m7.Add("estacion", estacion_m7)
                        collection_app_ext_web_m7.Add("estado", estado_m7)
                        collection_app_ext_web_m7.Add("procedimiento", procedimiento_m7)
                        collection_app_ext_web_m7.Add("receptor", receptor_m7)
                        collection_app_ext_web_m7.Add("linea", linea_m7)
                        collection_app_ext_web_m7.Add("indice", indice_m7)

                        ' Only the first row of app_ext_web is used as the target configuration.
                        rs_app_ext_web_m7.Open("select * from app_ext_web", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rs_app_ext_web_m7.EOF = False Then
                            If IsDBNull(rs_app_ext_web_m7.Fields("address").Value) = False AndAlso IsDBNull(rs_app_ext_web_m7.Fields("enable").Value) = False Then
                                ' The address must be non-empty and enable must convert to True.
                                ' For example, "1" or "True" passes, and "0" skips the post. Text
                                ' that CBool cannot parse throws and lands in the catch below.
                                If rs_app_ext_web_m7.Fields("address").Value.ToString() <> "" AndAlso CBool(rs_app_ext_web_m7.Fields("enable").Value.ToString()) = True Then
                                    Dim responseRequest_m7 As Byte() = client_app_ext_web_m7.UploadValues(rs_app_ext_web_m7.Fields("address").Value.ToString(), "POST", collection_app_ext_web_m7)
                                    ' The response is decoded but not used further.
                                    Dim responseValue = (New UTF8Encoding).GetString(responseRequest_m7)
                                End If
                            End If
                        End If
                        rs_app_ext_web_m7.Close()
                        rs_app_ext_web_m7 = Nothing
                    Catch ex As Exception
                        Err.Clear()
                        If rs_app_ext_web_m7 IsNot Nothing AndAlso rs_app_ext_web_m7.State > 0 Then rs_app_ext_web_m7.Close()
                        ' Post errors are swallowed here, so the type-lookup recordset below still
                        ' gets closed.
                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m7")
                        errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m7")
                        Err.Clear()
                    Finally

                    End Try

                End If
                rs_app_ext_web_tipo_m7.Close()
                rs_app_ext_web_tipo_m7 = Nothing
            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m7.1")
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m7.1")
                ' The outer handler only clears the error. The method runs on its own thread, so
                ' nothing is reported back to the caller.
                Exit Sub
            End Try
        Catch ex As Exception
            Err.Clear()
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Reads the first eight items: account, name, partition, type, priority, code, description and
    ''' partition number. Any further items are ignored.
    ''' </summary>
    Public Sub registro_notify_m7(ByVal mensaje_m7 As Object)
        Dim cuenta_m7 As String = mensaje_m7(0)
        Dim nom_cuenta_m7 As String = mensaje_m7(1)
        Dim particion_m7 As String = mensaje_m7(2)
        Dim tipo_m7 As String = mensaje_m7(3)
        Dim prioridad_m7 As String = mensaje_m7(4)
        Dim codigo_m7 As String = mensaje_m7(5)
        Dim descripcion_m7 As String = mensaje_m7(6)
        Dim num_part_m7 As String = mensaje_m7(7)
        Dim rs_hst_noty_m7 As New Recordset
        Dim dbs_hst_noty_m7 As New Connection
        Try
            ' Checks through base_ver whether the noty_tellatra schema exists before opening a
            ' separate connection to it.
            rs_hst_noty_m7.Open("select schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver)
            If rs_hst_noty_m7.EOF = False Then
                ' The insert takes its date and time from fecha_mon and hora_mon as they stand
                ' when this runs, not from values passed in the message.
                If carga_db(dbs_hst_noty_m7, "noty_tellatra") = True Then
                    comando_m7(dbs_hst_noty_m7, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_m7, nom_cuenta_m7, particion_m7, tipo_m7, prioridad_m7, codigo_m7, descripcion_m7, num_part_m7).Execute()
                End If
            Else
                ' When the schema is missing, it is created, then the table is created if absent,
                ' and the event is inserted. This way the first notification also builds the
                ' storage it needs.
                If crear_basdat(base_ver, "noty_tellatra") = True Then
                    If carga_db(dbs_hst_noty_m7, "noty_tellatra") = True Then
                        dbs_hst_noty_m7.Execute("CREATE TABLE If Not exists hst_noty (fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(100)  NULL,tipo  VARCHAR(100)  NULL,prioridad  VARCHAR(25)  NULL,codigo  VARCHAR(100)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                        comando_m7(dbs_hst_noty_m7, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_m7, nom_cuenta_m7, particion_m7, tipo_m7, prioridad_m7, codigo_m7, descripcion_m7, num_part_m7).Execute()
                    End If
                End If
            End If
            ' The separate connection is opened on every call and closed here, so nothing is kept
            ' open between notifications.
            If rs_hst_noty_m7 IsNot Nothing Then
                If rs_hst_noty_m7.State > 0 Then
                    rs_hst_noty_m7.Close()
                End If
                rs_hst_noty_m7 = Nothing
            End If
            If dbs_hst_noty_m7 IsNot Nothing Then
                If dbs_hst_noty_m7.State > 0 Then
                    dbs_hst_noty_m7.Close()
                End If
                dbs_hst_noty_m7 = Nothing
            End If
        Catch ex As Exception
            If rs_hst_noty_m7 IsNot Nothing Then
                If rs_hst_noty_m7.State > 0 Then
                    rs_hst_noty_m7.Close()
                End If
                rs_hst_noty_m7 = Nothing
            End If
            If dbs_hst_noty_m7 IsNot Nothing Then
                If dbs_hst_noty_m7.State > 0 Then
                    dbs_hst_noty_m7.Close()
                End If
                dbs_hst_noty_m7 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - registro_notify_m7")
            Err.Clear()
        End Try
    End Sub
End Module
