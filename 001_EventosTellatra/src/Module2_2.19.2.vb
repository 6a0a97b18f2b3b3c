' Records each incoming event in the database and passes it on to outside consumers.
' temp_dat_id_m2 is the entry point. It takes a 14-item event array and updates or inserts the
' account's latest state through hist_cuenta. It then inserts a row into temporales, reads the new
' row id with LAST_INSERT_ID and hands a string array to send_url_app_ext_m2 on a new thread. That
' thread checks app_ext_web_tipo for the account and type, writes a copy through
' registro_notify_m2 into a separate schema, and posts the event as a form to the configured web
' address. All SQL goes through comando_sql with positional parameters, and the date and time come
' from the shared fecha_mon and hora_mon rather than from the event array.
Imports ADODB

Partial Module Module2_2

    ''' <summary>
    ''' Builds a text command whose parameters are bound by position, so the order of valores must
    ''' match the order of the ? marks in sql. Every value is sent as a wide string, whatever its
    ''' type.
    ''' </summary>
    Private Function comando_sql(conexion As Connection, sql As String, ParamArray valores() As Object) As Command

        Dim cmd As New Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        cmd.CommandType = CommandTypeEnum.adCmdText
        For Each valor As Object In valores
            ' Nothing and DBNull both become an empty string, so a missing value is stored as ""
            ' rather than NULL. For example, 123 becomes "123" and Nothing becomes "".
            Dim texto As String = If(valor Is Nothing OrElse IsDBNull(valor), "", valor.ToString())
            ' The size is the text length but at least 1. For example, "123" gets size 3, and an
            ' empty string still gets size 1.
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), texto))
        Next
        Return cmd

    End Function

    ''' <summary>
    ''' Keeps one row per cuenta_mst and num_part in hist_cuentas holding the latest event for that
    ''' pair. It updates the row when the pair exists and inserts it when it does not. The whole
    ''' step is skipped when val_cuenta_rpt returns True for the event code.
    ''' </summary>
    Private Function hist_cuenta(fecha_hst_cta0 As String, hora_hst_cta0 As String, cuenta_mst_hst_cta0 As String, nom_cuenta_hst_cta0 As String, particion_hst_cta0 As String, num_part_hst_cta0 As String,
                                 codigo_hst_cta0 As String, tipo_hst_cta0 As String, descripcion_hst_cta As String) As Boolean

        Dim RecordSet_hist_cuenta As New Recordset

        Try

            Dim val_cuenta_rpt0 = val_cuenta_rpt(codigo_hst_cta0)

            If val_cuenta_rpt0 = False Then
                ' The recordset is read only to test whether the pair already has a row. The write
                ' itself goes through a separate command.
                RecordSet_hist_cuenta.Open(comando_sql(dbs, "select cuenta_mst, num_part from hist_cuentas where cuenta_mst = ? and num_part = ?", cuenta_mst_hst_cta0, num_part_hst_cta0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                If RecordSet_hist_cuenta.EOF = False Then
                    ' The two key columns appear only in the where clause, so an update never
                    ' moves a row to another account or partition.
                    comando_sql(dbs, "update hist_cuentas set fecha = ?, hora = ?, nom_cuenta = ?, particion = ?, codigo = ?, tipo = ?, descripcion = ? where cuenta_mst = ? and num_part = ?",
                                fecha_hst_cta0, hora_hst_cta0, nom_cuenta_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta, cuenta_mst_hst_cta0, num_part_hst_cta0).Execute()
                Else
                    comando_sql(dbs, "insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) values(?,?,?,?,?,?,?,?,?)",
                                fecha_hst_cta0, hora_hst_cta0, cuenta_mst_hst_cta0, nom_cuenta_hst_cta0, num_part_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta).Execute()
                End If
                RecordSet_hist_cuenta.Close()
            End If

            ' True is also returned when the code was skipped, so True means no exception was
            ' thrown, not that a row was written.
            Return True

        Catch ex As Exception
            ' On this path there is no Return, so the function yields the default False. The open
            ' recordset is closed before logging.
            Err.Clear()
            If RecordSet_hist_cuenta IsNot Nothing Then
                If RecordSet_hist_cuenta.State > 0 Then
                    RecordSet_hist_cuenta.Close()
                End If
                RecordSet_hist_cuenta = Nothing

            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.2 - hist_cuentas")
            ' The second log entry repeats the message with the account, partition and code, so a
            ' failing event can be identified.
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - hist_cuentas -  " & cuenta_mst_hst_cta0 & " - " & nom_cuenta_hst_cta0 & " num_part: " & num_part_hst_cta0 & " codigo: " & codigo_hst_cta0 & " particion:" & particion_hst_cta0 & " descrip: " & descripcion_hst_cta)

        End Try

    End Function

    ''' <summary>
    ''' Expects at least 14 items in a fixed order: account, name, partition, type, priority, code,
    ''' description, partition number, color, state, procedure, receptor, line and popup id. Date
    ''' and time are taken from fecha_mon and hora_mon instead.
    ''' </summary>
    Private Sub temp_dat_id_m2(array_temp_dat_id_m2 As Object())

        Dim cta_mst_mnc_mon = array_temp_dat_id_m2(0)
        Dim nom_cta_mnc_mon = array_temp_dat_id_m2(1)
        Dim part_mnc_mon = array_temp_dat_id_m2(2)
        Dim tipo_mnc_mon = array_temp_dat_id_m2(3)
        Dim prio_mnc_mon = array_temp_dat_id_m2(4)
        Dim cod_mnc_mon = array_temp_dat_id_m2(5)
        Dim desc_mnc_mon = array_temp_dat_id_m2(6)
        Dim num_part_mnc_mon = array_temp_dat_id_m2(7)
        Dim color_mnc_mon = array_temp_dat_id_m2(8)
        Dim estado_mnc_mon = array_temp_dat_id_m2(9)
        Dim proce_mnc_mon = array_temp_dat_id_m2(10)
        Dim receptor_mnc_mon = array_temp_dat_id_m2(11)
        Dim linea_mnc_mon = array_temp_dat_id_m2(12)
        Dim id_popup = array_temp_dat_id_m2(13)

        Try

            ' The result is ignored. hist_cuenta logs its own errors, so a failure there does not
            ' stop the insert into temporales.
            hist_cuenta(fecha_mon, hora_mon, cta_mst_mnc_mon, nom_cta_mnc_mon, part_mnc_mon, num_part_mnc_mon, cod_mnc_mon, tipo_mnc_mon, desc_mnc_mon)

            ' The column list and the value list follow different orders from the input array, for
            ' example tipo before prioridad. Any new column must be added at the same position in
            ' both lists.
            comando_sql(dbs, "INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) VALUES(" &
                    "?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?" &
                    ")",
                    fecha_mon,
                    hora_mon,
                    cta_mst_mnc_mon,
                    nom_cta_mnc_mon,
                    part_mnc_mon,
                    tipo_mnc_mon,
                    prio_mnc_mon,
                    cod_mnc_mon,
                    desc_mnc_mon,
                    num_part_mnc_mon,
                    color_mnc_mon,
                    estado_mnc_mon,
                    proce_mnc_mon,
                    receptor_mnc_mon,
                    linea_mnc_mon,
                    id_popup).Execute(, , CommandTypeEnum.adCmdText)

            '----------- buscar ultimo id
            Try
                Dim rs_last_id_mon2 As New Recordset
                Dim lastid_mon2 As Long = 0


                Try
                    rs_last_id_mon2.CursorLocation = CursorLocationEnum.adUseClient
                    ' LAST_INSERT_ID is scoped to the connection, so this must run on dbs right
                    ' after the insert above. If another insert runs on dbs in between, the id
                    ' read here belongs to that insert.
                    rs_last_id_mon2.Open("SELECT LAST_INSERT_ID() AS UltimoID", dbs, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                    If Not rs_last_id_mon2.EOF Then
                        ' Stays 0 when no row comes back. For example, an insert that received id
                        ' 57 gives 57 here.
                        lastid_mon2 = Convert.ToInt64(rs_last_id_mon2.Fields("UltimoID").Value)
                    End If
                Catch ex As Exception
                    ' Rethrows so the catch below logs the failure, while Finally still closes the
                    ' recordset.
                    Throw
                Finally
                    If rs_last_id_mon2 IsNot Nothing Then
                        If rs_last_id_mon2.State > 0 Then
                            rs_last_id_mon2.Close()
                        End If
                        rs_last_id_mon2 = Nothing
                    End If

                End Try


                ' New String(16) creates 17 slots, indexes 0 to 16. Only 0 to 15 are filled, and
                ' the Long id in slot 15 is stored as text.
                Dim array_datos_m2 As String() = New String(16) {}

                array_datos_m2(0) = fecha_mon
                array_datos_m2(1) = hora_mon
                array_datos_m2(2) = cta_mst_mnc_mon
                array_datos_m2(3) = nom_cta_mnc_mon
                array_datos_m2(4) = part_mnc_mon
                array_datos_m2(5) = tipo_mnc_mon
                array_datos_m2(6) = prio_mnc_mon
                array_datos_m2(7) = cod_mnc_mon
                array_datos_m2(8) = desc_mnc_mon
                array_datos_m2(9) = num_part_mnc_mon
                array_datos_m2(10) = color_mnc_mon
                array_datos_m2(11) = estado_mnc_mon
                array_datos_m2(12) = proce_mnc_mon
                array_datos_m2(13) = receptor_mnc_mon
                array_datos_m2(14) = linea_mnc_mon
                array_datos_m2(15) = lastid_mon2

                ' thread_app_ext is overwritten on every call, and the caller does not wait. Each
                ' event gets its own worker thread that reads the array passed to Start.
                thread_app_ext = New Threading.Thread(AddressOf send_url_app_ext_m2)
                thread_app_ext.Start(array_datos_m2)

            Catch ex As Exception
                ' A failure in the id lookup or in starting the thread is only written to the
                ' event log. The temporales row already inserted stays in place.
                Err.Clear()
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m2 " & cod_mnc_mon & " - " & ex.Message)
            End Try
            '----------------------------------

        Catch ex As Exception

            ' Reached when the insert into temporales throws. The thread for the web post is then
            ' never started.
            Err.Clear()

            errors_log(ex.Message, "Servicio Eventos - Module2.2 - temp_dat_id_m2")
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - temp_dat_id_m2 -  " & cta_mst_mnc_mon & " - " & nom_cta_mnc_mon & " num_part: " & num_part_mnc_mon & " codigo: " & cod_mnc_mon & " particion:" & part_mnc_mon & " descrip: " & desc_mnc_mon)

            eventlog_control.WriteEntry("temp_dat_id_m2 " & cod_mnc_mon & " - " & ex.Message)


        End Try

    End Sub

    ''' <summary>
    ''' Runs on the worker thread and receives the 17-slot string array. It uses the same dbs
    ''' connection as the thread that started it.
    ''' </summary>
    Private Sub send_url_app_ext_m2(array_datos_m2 As Object)

        Dim fecha_m2 As String = array_datos_m2(0)
        Dim hora_m2 As String = array_datos_m2(1)
        Dim cuenta_m2 As String = array_datos_m2(2)
        Dim nom_cuenta_m2 As String = array_datos_m2(3)
        Dim particion_m2 As String = array_datos_m2(4)
        Dim tipo_m2 As String = array_datos_m2(5)
        Dim prioridad_m2 As String = array_datos_m2(6)
        Dim codigo_m2 As String = array_datos_m2(7)
        Dim descrip_m2 As String = array_datos_m2(8)
        Dim num_part_m2 As String = array_datos_m2(9)
        Dim estacion_m2 As String = array_datos_m2(10)
        Dim estado_m2 As String = array_datos_m2(11)
        Dim procedimiento_m2 As String = array_datos_m2(12)
        Dim receptor_m2 As String = array_datos_m2(13)
        Dim linea_m2 As String = array_datos_m2(14)
        ' The id text is converted back to a number. For example, "57" becomes 57.
        Dim last_id_m2 As Double = array_datos_m2(15)

        Try
            Dim rs_app_ext_option As New Recordset
            Try
                ' Any matching row for this account and type enables forwarding. When there is no
                ' match, nothing is recorded or sent.
                rs_app_ext_option.Open(comando_sql(dbs, "select * from app_ext_web_tipo where cuenta = ? and tipo = ?", cuenta_m2, tipo_m2), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If Not rs_app_ext_option.EOF Then
                    ' The ninth item is Nothing and is not read by registro_notify_m2. The
                    ' notification copy is written before the web post and whether or not an
                    ' address is configured.
                    registro_notify_m2({cuenta_m2, nom_cuenta_m2, particion_m2, tipo_m2, prioridad_m2, codigo_m2, descrip_m2, num_part_m2, Nothing})
                    Dim rs_app_ext_web_m2 As New Recordset
                    Try
                        '===============================================================
                        System.Net.ServicePointManager.Expect100Continue = True
                        ' These ServicePointManager settings apply to the whole process, not just
                        ' this client.
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                        Dim client = New System.Net.WebClient
                        Dim values = New Collections.Specialized.NameValueCollection
                        values.Add("fecha", fecha_m2)
                        values.Add("hora", hora_m2)
                        values.Add("cuenta", cuenta_m2)
                        values.Add("nom_cuenta", nom_cuenta_m2)
                        values.Add("particion", particion_m2)
                        values.Add("tipo", tipo_m2)
                        values.Add("prioridad", prioridad_m2)
                        values.Add("codigo", codigo_m2)
                        values.Add("descripcion", descrip_m2)
                        values.Add("num_part", num_part_m2)
                        values.Add("estacion", estacion_m2)
                        values.Add("estado", estado_m2)
                        values.Add("procedimiento", procedimiento_m2)
                        values.Add("receptor", receptor_m2)
                        values.Add("linea", linea_m2)
                        ' last_id_m2 is sent as text, for example 0 when the id lookup found no row.
                        values.Add("indice", last_id_m2)

                        rs_app_ext_web_m2.Open("select * from app_ext_web", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        ' Only the first row of app_ext_web is used. The post happens when address
                        ' is non-empty and enable converts to True. CBool accepts "True" or "1",
                        ' and text it cannot convert throws into the catch below.
                        If Not rs_app_ext_web_m2.EOF AndAlso Not IsDBNull(rs_app_ext_web_m2.Fields("address").Value) AndAlso Not IsDBNull(rs_app_ext_web_m2.Fields("enable").Value) AndAlso rs_app_ext_web_m2.Fields("address").Value.ToString <> "" AndAlso CBool(rs_app_ext_web_m2.Fields("enable").Value.ToString) Then
                            ' UploadValues sends the collection as a form-encoded POST and blocks
                            ' this worker thread until the reply arrives.
                            Dim response = client.UploadValues(rs_app_ext_web_m2.Fields("address").Value.ToString, "POST", values)
                            Dim responsebody = (New System.Text.UTF8Encoding).GetString(response)

                        End If
                        rs_app_ext_web_m2.Close()
                        rs_app_ext_web_m2 = Nothing
                        '=============================================================
                    Catch ex As Exception
                        Err.Clear()
                        ' Closes the address recordset if the post or the conversion failed while
                        ' it was still open.
                        If rs_app_ext_web_m2 IsNot Nothing AndAlso rs_app_ext_web_m2.State > 0 Then rs_app_ext_web_m2.Close()
                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m2")
                        errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m2")
                        Err.Clear()
                    Finally
                    End Try
                End If
                rs_app_ext_option.Close()
                rs_app_ext_option = Nothing

            Catch ex As Exception
                ' Catches failures of the app_ext_web_tipo lookup and of the notification step.
                ' These are logged under a separate label ending in .1.
                Err.Clear()
                eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m2.1")
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m2.1")
            End Try

        Catch ex As Exception
            ' Anything else is swallowed without logging, so a worker thread never ends with an
            ' unhandled exception.
            Err.Clear()

        End Try

    End Sub

    ''' <summary>
    ''' Appends the event to hst_noty in a separate schema, creating the schema and the table the
    ''' first time. It reads items 0 to 7 of the array, with date and time from fecha_mon and
    ''' hora_mon.
    ''' </summary>
    Public Sub registro_notify_m2(mensaje_m2 As Object)

        Dim cta_mst_mnc_mon As String = mensaje_m2(0)
        Dim nom_cta_mnc_mon As String = mensaje_m2(1)
        Dim part_mnc_mon As String = mensaje_m2(2)
        Dim tipo_mnc_mon As String = mensaje_m2(3)
        Dim prio_mnc_mon As String = mensaje_m2(4)
        Dim cod_mnc_mon As String = mensaje_m2(5)
        Dim desc_mnc_mon As String = mensaje_m2(6)
        Dim num_part_mnc_mon As String = mensaje_m2(7)

        Dim RecordSet1 As New Recordset
        Dim cnn As New Connection

        Try

            ' Asks base_ver whether the schema exists. cnn is then opened on that schema through
            ' carga_db, and nothing is written when carga_db returns False.
            RecordSet1.Open("select schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver)
            If RecordSet1.EOF = False Then
                Dim carga_dbs As Boolean = carga_db(cnn, "noty_tellatra")
                If carga_dbs = True Then
                    comando_sql(cnn, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)",
                                fecha_mon, hora_mon, cta_mst_mnc_mon, nom_cta_mnc_mon, part_mnc_mon, tipo_mnc_mon, prio_mnc_mon, cod_mnc_mon, desc_mnc_mon, num_part_mnc_mon).Execute()
                End If
            Else
                ' The table is created only in this branch, right after crear_basdat makes the
                ' schema. An existing schema that lacks hst_noty is not repaired here.
                Dim create_bas As Boolean = crear_basdat(base_ver, "noty_tellatra")
                If create_bas = True Then
                    Dim carga_dbs As Boolean = carga_db(cnn, "noty_tellatra")
                    If carga_dbs = True Then
                        ' id serial gives each row its own number, so the insert lists only the
                        ' ten event columns. The temp columns are left NULL.
                        cnn.Execute("CREATE TABLE If Not exists hst_noty (" &
                      "fecha  VARCHAR(25)  NULL," &
                      "hora  VARCHAR(25)  NULL," &
                      "cuenta_mst  VARCHAR(25)  NULL," &
                      "nom_cuenta  VARCHAR(255)  NULL," &
                      "particion  VARCHAR(100)  NULL," &
                      "tipo  VARCHAR(100)  NULL," &
                      "prioridad  VARCHAR(25)  NULL," &
                      "codigo  VARCHAR(100)  NULL," &
                      "descripcion  text  NULL," &
                      "num_part  VARCHAR(25)  NULL," &
                      "id serial," &
                      "temp3  VARCHAR(255)  NULL," &
                      "temp1  VARCHAR(255)  NULL," &
                      "temp2  VARCHAR(255)  NULL," &
                      "temp4  VARCHAR(255)  NULL)")

                        comando_sql(cnn, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)",
                                    fecha_mon, hora_mon, cta_mst_mnc_mon, nom_cta_mnc_mon, part_mnc_mon, tipo_mnc_mon, prio_mnc_mon, cod_mnc_mon, desc_mnc_mon, num_part_mnc_mon).Execute()
                    End If
                End If
            End If

            ' Both the recordset and the private connection are closed on the success path. cnn is
            ' opened anew on each call.
            If RecordSet1 IsNot Nothing Then
                If RecordSet1.State > 0 Then
                    RecordSet1.Close()
                End If
                RecordSet1 = Nothing
            End If

            If cnn IsNot Nothing Then
                If cnn.State > 0 Then
                    cnn.Close()
                End If
                cnn = Nothing
            End If

        Catch ex As Exception

            ' Repeats the cleanup on failure so that neither the recordset nor cnn is left open
            ' before logging.
            If RecordSet1 IsNot Nothing Then
                If RecordSet1.State > 0 Then
                    RecordSet1.Close()
                End If
                RecordSet1 = Nothing
            End If

            If cnn IsNot Nothing Then
                If cnn.State > 0 Then
                    cnn.Close()
                End If
                cnn = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - registro_notify_m2")
            Err.Clear()
        End Try

    End Sub


End Module
