' Records incoming events: each event array updates a per-account, per-partition history row and
' is inserted into the temporales table, and its generated id goes with the event to a background
' thread. That thread checks whether the account and event type are set up for external
' forwarding. If so, it appends the event to the noty_tellatra database, creating the schema and
' table on first use, and POSTs the fields as a form to the address stored in app_ext_web. All
' parameterised SQL goes through comando_m4 on the module connection dbs, except the notification
' insert, which uses its own connection. Exceptions are caught at each level, mostly logged, and
' never rethrown to the caller.
Imports ADODB
Imports System.Threading
Imports System.Net
Imports System.Text
Partial Module Module2_4
    ''' <summary>
    ''' Builds a text command whose ? placeholders are bound in argument order, each value sent as a
    ''' Unicode string and Nothing sent as an empty string. The declared size is the text length but
    ''' at least 1, so "abc" gets size 3 and Nothing or "" gets size 1.
    ''' </summary>
    Private Function comando_m4(conexion As Connection, sql As String, ParamArray valores As Object()) As Command
        Dim cmd As Command = New CommandClass
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        cmd.CommandType = CommandTypeEnum.adCmdText
        For Each valor As Object In valores
            Dim texto As String = If(valor Is Nothing, "", valor.ToString())
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), texto))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Inserts or updates the hist_cuentas row keyed by cuenta_mst and num_part, so each account
    ''' partition keeps one row holding its latest event. When val_cuenta_rpt accepts the code,
    ''' nothing is written and True is still returned. On any exception the recordset is closed, the
    ''' error is logged twice, and control falls through to End Function, which returns False.
    ''' </summary>
    Private Function hist_cuenta(fecha_hst_cta0 As String, hora_hst_cta0 As String, cuenta_mst_hst_cta0 As String, _
                           nom_cuenta_hst_cta0 As String, particion_hst_cta0 As String, num_part_hst_cta0 As String, codigo_hst_cta0 As String, tipo_hst_cta0 As String, descripcion_hst_cta As String) As Boolean
        Dim rs_hist_cuenta As Recordset = New RecordsetClass
        Try
            If Not val_cuenta_rpt(codigo_hst_cta0) Then
                ' The select only tests for existence; nothing beyond EOF is read from it.
                rs_hist_cuenta.Open(comando_m4(dbs, "select cuenta_mst, num_part from hist_cuentas where cuenta_mst = ? and num_part = ?", cuenta_mst_hst_cta0, num_part_hst_cta0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If Not rs_hist_cuenta.EOF Then
                    comando_m4(dbs, "update hist_cuentas set fecha = ?, hora = ?, nom_cuenta = ?, particion = ?, codigo = ?, tipo = ?, descripcion = ? where cuenta_mst = ? and num_part = ?", _
                               fecha_hst_cta0, hora_hst_cta0, nom_cuenta_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta, _
                               cuenta_mst_hst_cta0, num_part_hst_cta0).Execute()
                Else
                    comando_m4(dbs, "insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) values(?,?,?,?,?,?,?,?,?)", _
                               fecha_hst_cta0, hora_hst_cta0, cuenta_mst_hst_cta0, nom_cuenta_hst_cta0, _
                               num_part_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta).Execute()
                End If
                rs_hist_cuenta.Close()
            End If

            Return True
        Catch ex As Exception
            Err.Clear()
            If rs_hist_cuenta IsNot Nothing Then
                If rs_hist_cuenta.State > 0 Then
                    rs_hist_cuenta.Close()
                End If
                rs_hist_cuenta = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - hist_cuentas")
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - hist_cuentas -  " & cuenta_mst_hst_cta0 & " - " & nom_cuenta_hst_cta0 & " num_part: " & num_part_hst_cta0 & " codigo: " & codigo_hst_cta0 & " particion:" & particion_hst_cta0 & " descrip: " & descripcion_hst_cta)
        End Try
    End Function

    ''' <summary>
    ''' Unpacks a 14-element event array by position, records it in history and in temporales, then
    ''' hands the event and its new temporales id to a background thread. Index 8 is stored in the
    ''' color column and index 13 as id_pop_up.
    ''' </summary>
    Private Sub array_temp_dat_id_m4(array_temp_dat_id_m4 As Object())
        Dim cuenta0 = array_temp_dat_id_m4(0)
        Dim nom_cuenta0 = array_temp_dat_id_m4(1)
        Dim particion0 = array_temp_dat_id_m4(2)
        Dim tipo0 = array_temp_dat_id_m4(3)
        Dim prioridad0 = array_temp_dat_id_m4(4)
        Dim codigo0 = array_temp_dat_id_m4(5)
        Dim descripcion0 = array_temp_dat_id_m4(6)
        Dim num_part0 = array_temp_dat_id_m4(7)
        Dim estacion0 = array_temp_dat_id_m4(8)
        Dim estado0 = array_temp_dat_id_m4(9)
        Dim procedimiento0 = array_temp_dat_id_m4(10)
        Dim receptor0 = array_temp_dat_id_m4(11)
        Dim linea0 = array_temp_dat_id_m4(12)
        Dim id_pop_up0 = array_temp_dat_id_m4(13)
        Try
            ' The Boolean result is ignored, so a failed history write does not stop the
            ' temporales insert.
            hist_cuenta(fecha_mon, hora_mon, cuenta0, _
                             nom_cuenta0, particion0, num_part0, codigo0, tipo0, descripcion0)
            ' Date and time come from the module fields fecha_mon and hora_mon, not from the
            ' array.
            comando_m4(dbs, "INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", _
                       fecha_mon, hora_mon, cuenta0, nom_cuenta0, particion0, tipo0, prioridad0, codigo0, descripcion0, num_part0, estacion0, estado0, procedimiento0, receptor0, linea0, id_pop_up0).Execute(, , CommandTypeEnum.adCmdText)
            Try
                Dim ultimoID As Int64 = 0
                Dim rs As New ADODB.Recordset()
                Try
                    rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    ' In MySQL, LAST_INSERT_ID() is per connection, so this must run on dbs, the
                    ' same connection as the insert above, to return the id just generated. If no
                    ' row comes back the id stays 0 and is still forwarded.
                    rs.Open("SELECT LAST_INSERT_ID() AS UltimoID", dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rs.EOF Then
                        ultimoID = Convert.ToInt64(rs.Fields("UltimoID").Value)
                    End If
                Catch eg As Exception
                    ' If the id cannot be read, the handler below logs it and the event is not
                    ' forwarded.
                    Throw

                Finally
                    If rs IsNot Nothing Then
                        If rs.State > 0 Then
                            rs.Close()
                        End If
                        rs = Nothing
                    End If
                End Try
                ' Slots 0 to 14 carry fecha, hora and the event fields cuenta through linea, with
                ' id_pop_up dropped. Slot 15 holds the id converted to text and slot 16 is
                ' Nothing. send_url_app_ext_m4 reads slots 0 to 15 by these positions.
                Dim arrray_thr_ext_w As String() = {fecha_mon, hora_mon, cuenta0, nom_cuenta0, particion0, tipo0, prioridad0, codigo0, descripcion0, num_part0, estacion0, estado0, procedimiento0, receptor0, linea0, ultimoID, Nothing}
                ' thread_app_ext keeps only the latest worker; each event replaces the reference
                ' without waiting for the previous thread.
                thread_app_ext = New Thread(AddressOf send_url_app_ext_m4)
                thread_app_ext.Start(arrray_thr_ext_w)
            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m4 " & codigo0 & " - " & ex.Message)
            End Try
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - array_temp_dat_id_m4")
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - array_temp_dat_id_m4 -  " & cuenta0 & " - " & nom_cuenta0 & " num_part: " & num_part0 & " codigo: " & codigo0 & " particion:" & particion0 & " descrip: " & descripcion0)
            eventlog_control.WriteEntry("array_temp_dat_id_m4 " & codigo0 & " - " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs on its own thread with the array built in array_temp_dat_id_m4. The parameter is
    ''' untyped, so elements are read by late binding, and index 15 is converted from text back to a
    ''' Double.
    ''' </summary>
    Private Sub send_url_app_ext_m4(array_datos_m4)
        Dim fecha As String = array_datos_m4(0)
        Dim hora As String = array_datos_m4(1)
        Dim cuenta As String = array_datos_m4(2)
        Dim nom_cuenta As String = array_datos_m4(3)
        Dim particion As String = array_datos_m4(4)
        Dim tipo As String = array_datos_m4(5)
        Dim prioridad As String = array_datos_m4(6)
        Dim codigo As String = array_datos_m4(7)
        Dim descripcion As String = array_datos_m4(8)
        Dim num_part As String = array_datos_m4(9)
        Dim estacion As String = array_datos_m4(10)
        Dim estado As String = array_datos_m4(11)
        Dim procedimiento As String = array_datos_m4(12)
        Dim receptor As String = array_datos_m4(13)
        Dim linea As String = array_datos_m4(14)
        Dim ultimoID As Double = array_datos_m4(15)

        Try
            Try

                Dim rs_app As Recordset = New Recordset()
                ' Forwarding happens only when app_ext_web_tipo has a row for this account and
                ' event type; otherwise the thread just closes the recordset and ends.
                rs_app.Open(comando_m4(dbs, "select * from app_ext_web_tipo where cuenta = ? and tipo = ?", cuenta, tipo), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If Not rs_app.EOF() Then
                    ' The trailing Nothing fills a ninth slot that registro_notify_m4 never reads.
                    registro_notify_m4({cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, Nothing})
                    Dim rs_ext_w As Recordset = Nothing
                    Try
                        ' These ServicePointManager settings are process-wide, so TLS 1.2 also
                        ' applies to later connections the service makes through it.
                        ServicePointManager.Expect100Continue = True
                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                        Dim webClient As WebClient = New WebClient()
                        Dim param As Specialized.NameValueCollection = New Specialized.NameValueCollection()
                        param.Add("fecha", fecha)
                        param.Add("hora", hora)
                        param.Add("cuenta", cuenta)
                        param.Add("nom_cuenta", nom_cuenta)
                        param.Add("particion", particion)
                        param.Add("tipo", tipo)
                        param.Add("prioridad", prioridad)
                        param.Add("codigo", codigo)
                        param.Add("descripcion", descripcion)
                        param.Add("num_part", num_part)
                        param.Add("estacion", estacion)
                        param.Add("estado", estado)
                        param.Add("procedimiento", procedimiento)
                        param.Add("receptor", receptor)
                        param.Add("linea", linea)
                        ' ultimoID is added as text, so 42 becomes "42".
                        param.Add("indice", ultimoID)
                        rs_ext_w = New Recordset()
                        rs_ext_w.Open("select * from app_ext_web", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        ' Only the first app_ext_web row is used. Under late binding, enable's
                        ' text is converted to Boolean: "True" or a nonzero number lets the post
                        ' go ahead, "False" or "0" skips it, and other text throws and is logged
                        ' below.
                        If Not rs_ext_w.EOF AndAlso Not IsDBNull(rs_ext_w.Fields("address").Value) AndAlso Not IsDBNull(rs_ext_w.Fields("enable").Value) AndAlso rs_ext_w.Fields("address").Value.ToString() <> "" AndAlso rs_ext_w.Fields("enable").Value.ToString() Then
                            ' UploadValues sends the collection as a form-encoded POST and blocks
                            ' this worker until the response arrives.
                            Dim responsebytes = webClient.UploadValues(rs_ext_w.Fields("address").Value.ToString(), "POST", param)
                            Dim responsebody = (New UTF8Encoding()).GetString(responsebytes)
                        End If
                        rs_ext_w.Close()
                        rs_ext_w = Nothing

                    Catch ex As Exception
                        Err.Clear()
                        If rs_ext_w IsNot Nothing AndAlso rs_ext_w.State > 0 Then rs_ext_w.Close()
                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m4")
                        errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m4")
                        Err.Clear()
                    Finally

                    End Try
                End If
                rs_app.Close()
                rs_app = Nothing
            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m4.1")
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m4.1")
            End Try
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Appends the event to hst_noty in the noty_tellatra database through a private connection
    ''' that it opens and closes itself. Only slots 0 to 7 of mensaje_m4 are read, and fecha and
    ''' hora come from fecha_mon and hora_mon as they stand when this runs on the worker thread.
    ''' </summary>
    Public Sub registro_notify_m4(mensaje_m4)

        Dim cuenta As String = mensaje_m4(0)
        Dim nom_cuenta As String = mensaje_m4(1)
        Dim particion As String = mensaje_m4(2)
        Dim tipo As String = mensaje_m4(3)
        Dim prioridad As String = mensaje_m4(4)
        Dim codigo As String = mensaje_m4(5)
        Dim descripcion As String = mensaje_m4(6)
        Dim num_part As String = mensaje_m4(7)

        Dim rs As Recordset = New Recordset
        Dim dbs_noty As Connection = New ConnectionClass
        Try
            ' Checks through base_ver whether the noty_tellatra schema already exists.
            rs.Open("select schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver)
            ' When the schema already exists the table is not created here, so the insert depends
            ' on hst_noty being present; if the table is missing, the insert raises and the error
            ' is logged below.
            If Not rs.EOF Then
                If carga_db(dbs_noty, "noty_tellatra") Then
                    comando_m4(dbs_noty, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", _
                               fecha_mon, hora_mon, cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part).Execute()
                End If
            Else
                ' On first use the schema is created through base_ver, then the table with CREATE
                ' TABLE IF NOT EXISTS, then the same insert runs. If either helper returns False,
                ' nothing is written and nothing is logged.
                If crear_basdat(base_ver, "noty_tellatra") Then
                    If carga_db(dbs_noty, "noty_tellatra") Then
                        dbs_noty.Execute("CREATE TABLE If Not exists hst_noty (fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(100)  NULL,tipo  VARCHAR(100)  NULL,prioridad  VARCHAR(25)  NULL,codigo  VARCHAR(100)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                        comando_m4(dbs_noty, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", _
                                   fecha_mon, hora_mon, cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part).Execute()
                    End If
                End If
            End If
            ' Cleanup runs on both branches; State > 0 means not adStateClosed, so the connection
            ' is closed only if carga_db left it open.
            If rs IsNot Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            If dbs_noty IsNot Nothing Then
                If dbs_noty.State > 0 Then
                    dbs_noty.Close()
                End If
                dbs_noty = Nothing
            End If
        Catch ex As Exception
            If rs IsNot Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            If dbs_noty IsNot Nothing Then
                If dbs_noty.State > 0 Then
                    dbs_noty.Close()
                End If
                dbs_noty = Nothing
            End If
            ' Both objects are released before logging, so a failed insert does not leave the
            ' private connection open.
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - registro_notify_m4")
            Err.Clear()

        End Try


    End Sub

End Module
