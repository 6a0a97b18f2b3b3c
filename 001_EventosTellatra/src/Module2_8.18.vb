Imports System.IO.Ports
Imports System.Text
Imports System.ServiceProcess
Partial Module Module2_8

    ''' <summary>
    ''' Keeps one row per account and zone in hist_cuentas, keyed by cuenta_mst plus num_part, and
    ''' overwrites it with each newer event. Returns True when the work finished or was skipped.
    ''' Returns False, the function's default, when any step threw, after logging.
    ''' </summary>
    Private Function hist_cuenta(ByVal fecha_hst_cta0 As String,
                                 ByVal hora_hst_cta0 As String,
                                 ByVal cuenta_mst_hst_cta0 As String,
                                 ByVal nom_cuenta_hst_cta0 As String,
                                 ByVal particion_hst_cta0 As String,
                                 ByVal num_part_hst_cta0 As String,
                                 ByVal codigo_hst_cta0 As String,
                                 ByVal tipo_hst_cta0 As String,
                                 ByVal descripcion_hst_cta As String) As Boolean

        ' Created unopened; the Catch checks State before closing, so a failure before or during
        ' Open does not raise a second error there.
        Dim rst_hst_cta As New ADODB.Recordset

        Try

            ' The whole upsert is skipped when val_cuenta_rpt returns True for the event code; the
            ' function still returns True in that case.
            If val_cuenta_rpt(codigo_hst_cta0) = False Then
                rst_hst_cta.Open(comando_m8(dbs, "select cuenta_mst, num_part from hist_cuentas where cuenta_mst = ? and num_part = ?",
                                 cuenta_mst_hst_cta0, num_part_hst_cta0), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' A matching row means the pair was seen before, so its fields are replaced;
                ' otherwise a new row is inserted. The check and the write are separate statements
                ' on dbs.
                If Not rst_hst_cta.EOF Then

                    ' Parameters are bound by position, so the two key values must stay last to
                    ' match the two WHERE placeholders.
                    comando_m8(dbs, "update hist_cuentas set fecha = ?, hora = ?, nom_cuenta = ?, particion = ?, codigo = ?, tipo = ?, descripcion = ? where cuenta_mst = ? and num_part = ?",
                               fecha_hst_cta0, hora_hst_cta0, nom_cuenta_hst_cta0, particion_hst_cta0, codigo_hst_cta0,
                               tipo_hst_cta0, descripcion_hst_cta, cuenta_mst_hst_cta0, num_part_hst_cta0).Execute()
                Else

                    ' The value order follows this column list, which differs from the method's
                    ' parameter order: num_part comes before particion here.
                    comando_m8(dbs, "insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) values(?,?,?,?,?,?,?,?,?)",
                               fecha_hst_cta0,
                               hora_hst_cta0,
                               cuenta_mst_hst_cta0,
                               nom_cuenta_hst_cta0,
                               num_part_hst_cta0,
                               particion_hst_cta0,
                               codigo_hst_cta0,
                               tipo_hst_cta0,
                               descripcion_hst_cta).Execute()

                End If
                rst_hst_cta.Close()

            End If

            hist_cuenta = True

        Catch ex As Exception
            Err.Clear()
            If Not rst_hst_cta Is Nothing Then
                If rst_hst_cta.State > 0 Then
                    rst_hst_cta.Close()
                End If
                rst_hst_cta = Nothing
            End If
            ' The first entry logs only the message; the second adds the account, zone, code,
            ' partition and description that were being written.
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - hist_cuentas")
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - hist_cuentas -  " &
                       cuenta_mst_hst_cta0 & " - " & nom_cuenta_hst_cta0 &
                       " num_part: " & num_part_hst_cta0 & " codigo: " & codigo_hst_cta0 &
                       " particion:" & particion_hst_cta0 & " descrip: " & descripcion_hst_cta)
        End Try

    End Function

#Region "CONFIRMACION EVENTOS CION DMP EXTENCION PARA LOS DMP QUE PIDAN UN CONTROL POSTERIOR DE EVENTOS metodo MLM8"

    ''' <summary>
    ''' Handles one incoming event. It updates hist_cuentas, stores the event in temporales and
    ''' reads the new row's id. It then hands everything to a background thread that may record and
    ''' post it. Expects an array of at least 14 items.
    ''' </summary>
    Private Sub temp_dat_id_m8(ByVal ParamArray array_temp_dat_id_m8() As Object)

        ' The slots are not read in order: num_part comes from index 7, while prioridad, codigo
        ' and descripcion come from 4 to 6.
        Dim cuenta_mst_m8 As Object = array_temp_dat_id_m8(0)
        Dim nom_cuenta_m8 As Object = array_temp_dat_id_m8(1)
        Dim particion_m8 As Object = array_temp_dat_id_m8(2)
        Dim tipo_m8 As Object = array_temp_dat_id_m8(3)
        Dim num_part_m8 As Object = array_temp_dat_id_m8(7)
        Dim prioridad_m8 As Object = array_temp_dat_id_m8(4)
        Dim codigo_m8 As Object = array_temp_dat_id_m8(5)
        Dim descripcion_m8 As Object = array_temp_dat_id_m8(6)
        Dim color_m8 As Object = array_temp_dat_id_m8(8)
        Dim estacion_m8 As Object = array_temp_dat_id_m8(9)
        Dim estado_m8 As Object = array_temp_dat_id_m8(10)
        Dim procedimiento_m8 As Object = array_temp_dat_id_m8(11)
        Dim receptor_m8 As Object = array_temp_dat_id_m8(12)
        Dim linea_m8 As Object = array_temp_dat_id_m8(13)

        Try

            ' The Boolean result is ignored; hist_cuenta catches and logs its own errors, so the
            ' temporales insert below always runs.
            hist_cuenta(fecha_mon, hora_mon, cuenta_mst_m8, nom_cuenta_m8, particion_m8, num_part_m8, codigo_m8, tipo_m8, descripcion_m8)

            ' The sixteen values are bound to the sixteen listed columns strictly by position;
            ' fecha_mon and hora_mon are shared module values read at this moment.
            comando_m8(dbs, "INSERT INTO temporales " &
                        "(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) " &
                        "VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)",
                        fecha_mon, hora_mon, cuenta_mst_m8, nom_cuenta_m8, particion_m8, tipo_m8, prioridad_m8, codigo_m8,
                        descripcion_m8, num_part_m8, color_m8, estacion_m8, estado_m8, procedimiento_m8, receptor_m8, linea_m8).Execute()

            ' Failures from here on are written to the event log only; the temporales row already
            ' exists by then.
            Try
                Dim ultimoID As Long = 0
                Dim rst_ultimoID As New ADODB.Recordset
                Try
                    ' A client-side static cursor fetches the single-row result at once.
                    rst_ultimoID.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    ' LAST_INSERT_ID is per connection in MySQL, so this must run on dbs right
                    ' after the insert above, before anything else inserts on the same connection.
                    rst_ultimoID.Open("SELECT LAST_INSERT_ID() AS UltimoID",
                                  dbs,
                                  ADODB.CursorTypeEnum.adOpenStatic,
                                  ADODB.LockTypeEnum.adLockReadOnly)

                    If Not rst_ultimoID.EOF Then
                        ' If the query returns no row, ultimoID stays 0 and that value is sent on
                        ' as the index. A failed query goes to the handler below and is not sent.
                        ultimoID = Convert.ToInt64(rst_ultimoID.Fields("UltimoID").Value)
                    End If
                Catch ex As Exception
                    Throw
                Finally
                    If Not rst_ultimoID Is Nothing Then
                        If rst_ultimoID.State > 0 Then rst_ultimoID.Close()
                        rst_ultimoID = Nothing
                    End If
                End Try

                ' Declares indices 0 to 16; only 0 to 15 are filled, and slot 16 stays Nothing.
                Dim parameters(16) As String

                parameters(0) = fecha_mon
                parameters(1) = hora_mon
                parameters(2) = cuenta_mst_m8
                parameters(3) = nom_cuenta_m8
                parameters(4) = particion_m8
                parameters(5) = tipo_m8
                parameters(6) = prioridad_m8
                parameters(7) = codigo_m8
                parameters(8) = descripcion_m8
                parameters(9) = num_part_m8
                parameters(10) = color_m8
                parameters(11) = estacion_m8
                parameters(12) = estado_m8
                parameters(13) = procedimiento_m8
                parameters(14) = receptor_m8
                ' The Long is stored as its text, so 42 becomes "42", because the array holds
                ' strings.
                parameters(15) = ultimoID

                ' send_url_app_ext_m8 reads this array by position, so any reordering here must be
                ' mirrored there. The thread is started but not joined: this method returns while
                ' the lookup and HTTP post go on, and each call overwrites thread_app_ext with the
                ' new thread.
                thread_app_ext = New System.Threading.Thread(New Threading.ParameterizedThreadStart(AddressOf send_url_app_ext_m8))
                thread_app_ext.Start(parameters)

            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m8 " & codigo_m8 & " - " & ex.Message)
            End Try

        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - temp_dat_id_m8")
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - temp_dat_id_m8 -  " &
                       cuenta_mst_m8 & " - " & nom_cuenta_m8 & " num_part: " & num_part_m8 & " codigo: " & codigo_m8 & " particion:" & particion_m8 & " descrip: " & descripcion_m8)
            eventlog_control.WriteEntry("temp_dat_id_m8 " & codigo_m8 & " - " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on its own thread. The argument is untyped and read by index through late binding, so
    ''' its layout is fixed by temp_dat_id_m8.
    ''' </summary>
    Private Sub send_url_app_ext_m8(ByVal array_datos_m8)

        Dim fecha_m8 As String = array_datos_m8(0)
        Dim hora_m8 As String = array_datos_m8(1)
        Dim cuenta_mst_m8 As String = array_datos_m8(2)
        Dim nom_cuenta_m8 As String = array_datos_m8(3)
        Dim particion_m8 As String = array_datos_m8(4)
        Dim tipo_m8 As String = array_datos_m8(5)
        Dim prioridad_m8 As String = array_datos_m8(6)
        Dim codigo_m8 As String = array_datos_m8(7)
        Dim descripcion_m8 As String = array_datos_m8(8)
        Dim num_part_m8 As String = array_datos_m8(9)
        Dim estacion_m8 As String = array_datos_m8(10)
        Dim estado_m8 As String = array_datos_m8(11)
        Dim procedimiento_m8 As String = array_datos_m8(12)
        Dim receptor_m8 As String = array_datos_m8(13)
        Dim linea_m8 As String = array_datos_m8(14)

        ' The index arrives as text and is converted to Double here; "0" becomes 0 when the id
        ' query found no row.
        Dim id_t_m8 As Double = array_datos_m8(15)

        Try

            Try
                Dim rst_tipo As New ADODB.Recordset

                ' Only account/type pairs with a row in app_ext_web_tipo go on to the notification
                ' record and the post. Any other event ends here once the recordset is closed.
                rst_tipo.Open(comando_m8(dbs, "select * from app_ext_web_tipo where cuenta = ? and tipo = ?",
                              cuenta_mst_m8, tipo_m8), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rst_tipo.EOF Then

                    ' Nine slots, 0 to 8; registro_notify_m8 reads only 0 to 7.
                    Dim lista_mensaje(8) As String

                    lista_mensaje(0) = cuenta_mst_m8 'cuenta
                    lista_mensaje(1) = nom_cuenta_m8 'nombre cuenta
                    lista_mensaje(2) = particion_m8 'particion
                    lista_mensaje(3) = tipo_m8 'tipo alarma
                    lista_mensaje(4) = prioridad_m8 'prioridad alarma
                    lista_mensaje(5) = codigo_m8 'codigo
                    lista_mensaje(6) = descripcion_m8 'descripcion
                    lista_mensaje(7) = num_part_m8 'numero zona

                    lista_mensaje(8) = Nothing

                    ' Runs before the post and swallows its own errors, so a failed notification
                    ' record never stops the post.
                    registro_notify_m8(lista_mensaje)

                    Dim rst_alarma_url As New ADODB.Recordset
                    Try

                        ' These ServicePointManager settings are process-wide. They also apply to
                        ' every other HTTP connection the service opens after this point, and only
                        ' TLS 1.2 is allowed.
                        Net.ServicePointManager.Expect100Continue = True
                        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

                        Dim client As New Net.WebClient
                        Dim reqString As Specialized.NameValueCollection

                        reqString = New Specialized.NameValueCollection

                        reqString.Add("fecha", fecha_m8)
                        reqString.Add("hora", hora_m8)
                        reqString.Add("cuenta", cuenta_mst_m8)
                        reqString.Add("nom_cuenta", nom_cuenta_m8)
                        reqString.Add("particion", particion_m8)
                        reqString.Add("tipo", tipo_m8)
                        reqString.Add("prioridad", prioridad_m8)
                        reqString.Add("codigo", codigo_m8)
                        reqString.Add("descripcion", descripcion_m8)
                        reqString.Add("num_part", num_part_m8)
                        reqString.Add("estacion", estacion_m8)
                        reqString.Add("estado", estado_m8)
                        reqString.Add("procedimiento", procedimiento_m8)
                        reqString.Add("receptor", receptor_m8)
                        reqString.Add("linea", linea_m8)
                        ' The Double becomes text when added, so 42 is sent as "42".
                        reqString.Add("indice", id_t_m8)

                        ' Only the first row of app_ext_web is used as the target.
                        rst_alarma_url.Open("select * from app_ext_web", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If Not rst_alarma_url.EOF Then

                            If Not IsDBNull(rst_alarma_url.Fields("address").Value) AndAlso Not IsDBNull(rst_alarma_url.Fields("enable").Value) Then

                                ' Posting needs a non-empty address and an enable value that CBool
                                ' reads as true, such as "True" or "1". A value CBool cannot
                                ' convert throws and lands in the Catch below.
                                If Not rst_alarma_url.Fields("address").Value.ToString = "" AndAlso CBool(rst_alarma_url.Fields("enable").Value.ToString) Then

                                    ' UploadValues sends the fields as a form-encoded POST and
                                    ' blocks this thread until the response arrives. An HTTP error
                                    ' status throws a WebException.
                                    Dim rst As Byte() = client.UploadValues(rst_alarma_url.Fields("address").Value.ToString, "POST", reqString)
                                    Dim utf As New System.Text.UTF8Encoding
                                    Dim rstl As String = utf.GetString(rst)

                                End If

                            End If

                        End If

                        rst_alarma_url.Close()
                        rst_alarma_url = Nothing

                    Catch ex As Exception
                        Err.Clear()
                        If rst_alarma_url IsNot Nothing AndAlso rst_alarma_url.State > 0 Then rst_alarma_url.Close()
                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m8")
                        errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m8")
                        Err.Clear()

                    Finally

                    End Try

                End If

                ' Reached only when nothing above threw; the Catch below logs to both the event
                ' log and errors_log.
                rst_tipo.Close()
                rst_tipo = Nothing

            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m8.1")
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m8.1")
            End Try

        Catch ex As Exception
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Writes one row to hst_noty in the noty_tellatra database, first creating the database and
    ''' table when the schema is missing. Slots 0 to 7 of the array hold account, name, partition,
    ''' type, priority, code, description and zone. Date and time come from the shared fecha_mon and
    ''' hora_mon as they stand when this runs, not from the message.
    ''' </summary>
    Public Sub registro_notify_m8(ByVal mensaje_m8)

        Dim cuenta_mst_m8 As String = mensaje_m8(0) 'cuenta
        Dim nom_cuenta_m8 As String = mensaje_m8(1) 'nombre cuenta
        Dim particion_m8 As String = mensaje_m8(2) 'particion
        Dim tipo_m8 As String = mensaje_m8(3) 'tipo alarma
        Dim prioridad_m8 As String = mensaje_m8(4) 'prioridad alarma
        Dim codigo_m8 As String = mensaje_m8(5) 'codigo
        Dim descripcion_m8 As String = mensaje_m8(6) 'descripcion
        Dim num_part_m8 As String = mensaje_m8(7) 'numero zona

        Dim rst_base_aplicacion As New ADODB.Recordset
        Dim dbs_noty As New ADODB.Connection

        Try

            ' The schema check runs on base_ver against the schemata table; a row means
            ' noty_tellatra already exists.
            rst_base_aplicacion.Open("select schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver)
            If Not rst_base_aplicacion.EOF Then
                ' The insert happens only when carga_db returns True for dbs_noty; otherwise
                ' nothing is written and no error is raised.
                If carga_db(dbs_noty, "noty_tellatra") Then
                    comando_m8(dbs_noty, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)",
                               fecha_mon, hora_mon, cuenta_mst_m8, nom_cuenta_m8, particion_m8, tipo_m8, prioridad_m8, codigo_m8, descripcion_m8, num_part_m8).Execute()
                End If
            Else
                ' When crear_basdat reports success, the table is created with IF NOT EXISTS, so
                ' an existing table is kept, and then the same insert runs.
                If crear_basdat(base_ver, "noty_tellatra") Then
                    If carga_db(dbs_noty, "noty_tellatra") Then
                        ' id is a serial column, which gives each row an auto-increment key; the
                        ' temp columns are not filled by this method.
                        dbs_noty.Execute("CREATE TABLE If Not exists hst_noty (fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(100)  NULL,tipo  VARCHAR(100)  NULL,prioridad  VARCHAR(25)  NULL,codigo  VARCHAR(100)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
                        comando_m8(dbs_noty, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)",
                                   fecha_mon, hora_mon, cuenta_mst_m8, nom_cuenta_m8, particion_m8, tipo_m8, prioridad_m8, codigo_m8, descripcion_m8, num_part_m8).Execute()
                    End If
                End If
            End If

            ' Each object is closed only if its State shows it open, and then released.
            If Not rst_base_aplicacion Is Nothing Then
                If rst_base_aplicacion.State > 0 Then
                    rst_base_aplicacion.Close()
                End If
                rst_base_aplicacion = Nothing
            End If

            If Not dbs_noty Is Nothing Then
                If dbs_noty.State > 0 Then
                    dbs_noty.Close()
                End If
                dbs_noty = Nothing
            End If

        Catch ex As Exception
            If Not rst_base_aplicacion Is Nothing Then
                If rst_base_aplicacion.State > 0 Then
                    rst_base_aplicacion.Close()
                End If
                rst_base_aplicacion = Nothing
            End If

            If Not dbs_noty Is Nothing Then
                If dbs_noty.State > 0 Then
                    dbs_noty.Close()
                End If
                dbs_noty = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - registro_notify_m8")
            Err.Clear()
        End Try

    End Sub

#End Region



End Module
