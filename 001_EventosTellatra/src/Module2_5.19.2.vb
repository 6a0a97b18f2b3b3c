' Records each incoming alarm event and forwards it to outside systems. temp_dat_id_m5 updates or
' inserts the account's history row through hist_cuenta, inserts the event into temporales, reads
' the id that insert generated, and starts a background thread running send_url_app_ext_m5 with
' the event as a string array. That thread acts only when app_ext_web_tipo has a row for the
' account and type. It then logs the event to the noty_tellatra database through
' registro_notify_m5 and posts it as form fields to the address in app_ext_web. All SQL goes
' through comando_sql, and every stage catches and logs its own errors, so failures never reach
' the caller.
Imports ADODB
Imports System.Net

Module Module2_5


#Region "------Libreria Module2.5------"
    ''' <summary>
    ''' Builds a positional command on the given connection: each value in valores becomes one text
    ''' input parameter, bound in the order of the ? markers. For example, ("123", Nothing) yields
    ''' parameters "123" with size 3 and "" with size 1, because Math.Max keeps the declared size at
    ''' least 1 for empty text.
    ''' </summary>
    Private Function comando_sql(ByVal conexion As ADODB.Connection, ByVal texto_sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = texto_sql
        cmd.CommandType = CommandTypeEnum.adCmdText
        For Each valor As Object In valores
            ' Nothing and DBNull both become an empty string, so such values are stored as ''
            ' rather than as NULL.
            Dim texto As String = If(valor Is Nothing OrElse IsDBNull(valor), "", CStr(valor))
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), texto))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Keeps one history row per cuenta_mst and num_part pair: the existing row is overwritten with
    ''' the new event, otherwise a new row is inserted. Returns True when the row was written or
    ''' when val_cuenta_rpt skips it, and False (the Boolean default) after an exception.
    ''' </summary>
    Private Function hist_cuenta(ByVal fecha_hst_cta0 As String, ByVal hora_hst_cta0 As String, ByVal cuenta_mst_hst_cta0 As String, ByVal nom_cuenta_hst_cta0 As String, ByVal particion_hst_cta0 As String, ByVal num_part_hst_cta0 As String, ByVal codigo_hst_cta0 As String, ByVal tipo_hst_cta0 As String, descripcion_hst_cta As String) As Boolean
        Dim rs As New ADODB.Recordset

        Try
            ' Codes for which val_cuenta_rpt returns True leave the history untouched but still
            ' count as success.
            If val_cuenta_rpt(codigo_hst_cta0) = False Then
                ' This lookup only decides between update and insert, so a read-only cursor is
                ' enough.
                rs.Open(comando_sql(dbs, "select cuenta_mst, num_part from hist_cuentas where cuenta_mst = ? and num_part = ?", cuenta_mst_hst_cta0, num_part_hst_cta0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs.EOF = False Then
                    comando_sql(dbs, "update hist_cuentas set fecha = ?, hora = ?, nom_cuenta = ?, particion = ?, codigo = ?, tipo = ?, descripcion = ? where cuenta_mst = ? and num_part = ?", fecha_hst_cta0, hora_hst_cta0, nom_cuenta_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta, cuenta_mst_hst_cta0, num_part_hst_cta0).Execute()
                Else
                    comando_sql(dbs, "insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) " & _
                    "values(?,?,?,?,?,?,?,?,?)", fecha_hst_cta0, hora_hst_cta0, cuenta_mst_hst_cta0, nom_cuenta_hst_cta0, num_part_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta).Execute()
                End If
                rs.Close()
            End If
            hist_cuenta = True

        Catch ex As Exception
            ' The recordset may still be open if the update or insert failed. It is closed here,
            ' and the error is logged twice: once plainly and once with the event's fields.
            Err.Clear()
            If rs IsNot Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - hist_cuentas")
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - hist_cuentas -  " & cuenta_mst_hst_cta0 & " - " & nom_cuenta_hst_cta0 & " num_part: " & num_part_hst_cta0 & " codigo: " & codigo_hst_cta0 & " particion:" & particion_hst_cta0 & " descrip: " & descripcion_hst_cta)
        End Try
    End Function

    ''' <summary>
    ''' Expects a 14-element array in this order: account, name, partition, type, priority, code,
    ''' description, partition number, station, state, procedure, receiver, line, pop-up id. Its
    ''' date and time come from the shared fecha_mon and hora_mon.
    ''' </summary>
    Private Sub temp_dat_id_m5(array_temp_dat_id_m5 As Object())
        Dim cuenta_mst As Object = array_temp_dat_id_m5(0)
        Dim nom_cuenta As Object = array_temp_dat_id_m5(1)
        Dim particion As Object = array_temp_dat_id_m5(2)
        Dim tipo As Object = array_temp_dat_id_m5(3)
        Dim prioridad As Object = array_temp_dat_id_m5(4)
        Dim codigo As Object = array_temp_dat_id_m5(5)
        Dim descripcion As Object = array_temp_dat_id_m5(6)
        Dim num_part As Object = array_temp_dat_id_m5(7)
        Dim estacion As Object = array_temp_dat_id_m5(8)
        Dim estado As Object = array_temp_dat_id_m5(9)
        Dim proced As Object = array_temp_dat_id_m5(10)
        Dim receptor As Object = array_temp_dat_id_m5(11)
        Dim linea As Object = array_temp_dat_id_m5(12)
        Dim id_pop_up As Object = array_temp_dat_id_m5(13)

        Try
            ' The Boolean result is ignored. hist_cuenta catches its own errors, so a history
            ' failure does not stop the insert below.
            hist_cuenta(fecha_mon, hora_mon, cuenta_mst, nom_cuenta, particion, num_part, codigo, tipo, descripcion)
            ' The station value (index 8) is stored in the color column.
            comando_sql(dbs, "INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) " & _
                        "VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_mst, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, estacion, estado, proced, receptor, linea, id_pop_up).Execute()

            Try
                Dim rs_ultimo_id As New ADODB.Recordset
                Dim ultimo_id As Long = 0
                Try
                    rs_ultimo_id.CursorLocation = CursorLocationEnum.adUseClient
                    ' LAST_INSERT_ID reports the id generated by the most recent insert on this
                    ' same connection. It must therefore run on dbs directly after the insert
                    ' above; another insert on dbs in between would change the id returned.
                    rs_ultimo_id.Open("SELECT LAST_INSERT_ID() AS UltimoID", dbs, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                    If rs_ultimo_id.EOF = False Then
                        ' ultimo_id stays 0 when the query returns no row, and that 0 is what gets
                        ' forwarded.
                        ultimo_id = Convert.ToInt64(rs_ultimo_id.Fields("UltimoID").Value)
                    End If
                Catch ex As Exception
                    ' A failed lookup goes to the handler below, which logs it, and the event is
                    ' not forwarded.
                    Throw
                Finally
                    If rs_ultimo_id IsNot Nothing Then
                        If rs_ultimo_id.State > 0 Then
                            rs_ultimo_id.Close()
                        End If
                        rs_ultimo_id = Nothing
                    End If
                End Try

#Region "---Send URL WEB---"
                '----- App de terceros----
                '----- LLAMAR A FUNCION QUE ENVIA DATOS A LAS URLs Configuradas---

                Dim array_temp_dat_id As String() = New String() {fecha_mon, hora_mon, cuenta_mst, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, estacion, estado, proced, receptor, linea, CStr(ultimo_id), Nothing}

                ' A new thread is started per event and the shared thread_app_ext field is
                ' overwritten, so it only references the latest one. The 17-element array passed
                ' in carries the id as text at index 15 and Nothing at index 16.
                thread_app_ext = New Threading.Thread(AddressOf send_url_app_ext_m5)
                thread_app_ext.Start(array_temp_dat_id)
#End Region


            Catch ex As Exception
                ' Reached when the id lookup or the thread start fails. The temporales row already
                ' exists, but the event is only written to the event log and is not forwarded.
                Err.Clear()
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m5 " & codigo & " - " & ex.Message)
            End Try
        Catch ex As Exception
            ' Reached when the temporales insert fails. The error goes to both errors_log and the
            ' event log, and no id lookup or forwarding happens.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - temp_dat_id_m5")
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - temp_dat_id_m5 -  " & cuenta_mst & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descripcion)
            eventlog_control.WriteEntry("temp_dat_id_m5 " & codigo & " - " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the background thread started by temp_dat_id_m5 and receives its string array as
    ''' Object, so every index below is read late-bound. Its local fecha_mon and hora_mon hide the
    ''' shared fields.
    ''' </summary>
    Private Sub send_url_app_ext_m5(ByVal array_datos_m5 As Object)
        Dim fecha_mon As String = array_datos_m5(0)
        Dim hora_mon As String = array_datos_m5(1)
        Dim cuenta_m As String = array_datos_m5(2)
        Dim nom_cuenta As String = array_datos_m5(3)
        Dim particion As String = array_datos_m5(4)
        Dim tipo As String = array_datos_m5(5)
        Dim prioridad As String = array_datos_m5(6)
        Dim codigo As String = array_datos_m5(7)
        Dim descripcion As String = array_datos_m5(8)
        Dim num_part As String = array_datos_m5(9)
        Dim estacion As String = array_datos_m5(10)
        Dim estado As String = array_datos_m5(11)
        Dim proced As String = array_datos_m5(12)
        Dim receptor As String = array_datos_m5(13)
        Dim linea As String = array_datos_m5(14)
        ' Index 15 holds the id as text, converted here, so "0" means the id lookup found no row.
        Dim ind_reg As Double = array_datos_m5(15)


        ' Every failure here ends in a catch, so an exception never escapes the thread.
        Try
            'URL tercera -para tipo todas las alarmas--
            Try
                Dim rs_noty_ext_tip As New ADODB.Recordset
                ' Forwarding happens only when the account has a row for this event type;
                ' otherwise the method does nothing further.
                rs_noty_ext_tip.Open(comando_sql(dbs, "select * from app_ext_web_tipo where cuenta = ? and tipo = ?", cuenta_m, tipo), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If rs_noty_ext_tip.EOF = False Then
                    ' Only the first eight fields are passed. registro_notify_m5 takes date and
                    ' time from the shared fields at the moment it runs, not from this event's
                    ' values.
                    registro_notify_m5(New String() {cuenta_m, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part, Nothing})
                    Dim RS_tercera_m2 As New ADODB.Recordset
                    Try
                        ' Configurar el protocolo que se usará.
                        ServicePointManager.Expect100Continue = True
                        ' This setting is process-wide and applies to every later connection made
                        ' through ServicePointManager, not just this upload.
                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                        Dim _WebClient = New WebClient()
                        Dim _Params As Specialized.NameValueCollection = New Specialized.NameValueCollection()
                        _Params.Add("fecha", fecha_mon)
                        _Params.Add("hora", hora_mon)
                        _Params.Add("cuenta", cuenta_m)
                        _Params.Add("nom_cuenta", nom_cuenta)
                        _Params.Add("particion", particion)
                        _Params.Add("tipo", tipo)
                        _Params.Add("prioridad", prioridad)
                        _Params.Add("codigo", codigo)
                        _Params.Add("descripcion", descripcion)
                        _Params.Add("num_part", num_part)
                        _Params.Add("estacion", estacion)
                        _Params.Add("estado", estado)
                        _Params.Add("procedimiento", proced)
                        _Params.Add("receptor", receptor)
                        _Params.Add("linea", linea)
                        ' The Double id is converted to text by Add, so an id of 57 is posted as
                        ' "57".
                        _Params.Add("indice", ind_reg)

                        ' Only the first row of app_ext_web is used as the target.
                        RS_tercera_m2.Open("select * from app_ext_web", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If RS_tercera_m2.EOF = False Then
                            If IsDBNull(RS_tercera_m2.Fields("address").Value) = False Then
                                If IsDBNull(RS_tercera_m2.Fields("enable").Value) = False Then

                                    If RS_tercera_m2.Fields("address").Value.ToString <> "" Then
                                        ' The stored text is compared with True by converting it
                                        ' to Boolean. Values such as "True" or "1" pass and "0"
                                        ' fails, while text that cannot be converted throws and
                                        ' lands in the catch below.
                                        If RS_tercera_m2.Fields("enable").Value.ToString = True Then
                                            ' Posts the collection as form-encoded fields. The
                                            ' decoded response body is not used afterwards.
                                            Dim _Responsebytes = _WebClient.UploadValues(RS_tercera_m2.Fields("address").Value.ToString, "POST", _Params)
                                            Dim _Responsebody = (New System.Text.UTF8Encoding).GetString(_Responsebytes)
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        RS_tercera_m2.Close()
                        RS_tercera_m2 = Nothing

                    Catch ex As Exception
                        Err.Clear()
                        ' Closes the configuration recordset if the upload or the query failed.
                        ' The error is logged and the outer lookup continues to its close.
                        If RS_tercera_m2 IsNot Nothing AndAlso RS_tercera_m2.State > 0 Then RS_tercera_m2.Close()
                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m5")
                        errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m5")
                        Err.Clear()
                    Finally

                    End Try
                End If
                ' Reached only when nothing above threw. After an exception the recordset is left
                ' for the handler below, which only logs.
                rs_noty_ext_tip.Close()
                rs_noty_ext_tip = Nothing

            Catch ex As Exception
                ' Covers failures of the type lookup itself and logs them under the suffix .1 to
                ' tell them apart from upload failures.
                Err.Clear()
                eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m5.1")
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m5.1")
            End Try

        Catch ex As Exception
            ' Swallows anything left so the thread ends quietly.
            Err.Clear()
        End Try

    End Sub

    'Estados verdes y conmutaciones (Alarmas)
    Public Sub registro_notify_m5(ByVal mensaje_m5 As Object)
        ' Reads indexes 0 to 7; the ninth slot the caller sends is ignored.
        Dim cta_mst As String = mensaje_m5(0)
        Dim nom_cuenta As String = mensaje_m5(1)
        Dim particion As String = mensaje_m5(2)
        Dim tipo As String = mensaje_m5(3)
        Dim prioridad As String = mensaje_m5(4)
        Dim codigo As String = mensaje_m5(5)
        Dim descripcion As String = mensaje_m5(6)
        Dim num_part As String = mensaje_m5(7)
        Dim rs_noty02 As New ADODB.Recordset
        Dim dbs_noty02 As New ADODB.Connection

        Try
            ' Checks through the base_ver connection whether the noty_tellatra schema exists. This
            ' decides between inserting directly and first creating the database and table.
            rs_noty02.Open("select schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver)
            If rs_noty02.EOF = False Then
                ' If carga_db fails to connect, the event is dropped without an error being
                ' logged.
                If carga_db(dbs_noty02, "noty_tellatra") = True Then
                    comando_sql(dbs_noty02, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cta_mst, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part).Execute()
                End If
            Else

                ' Creates the database on first use, then connects, creates hst_noty and inserts
                ' the event.
                If crear_basdat(base_ver, "noty_tellatra") = True Then
                    If carga_db(dbs_noty02, "noty_tellatra") = True Then
                        ' IF NOT EXISTS keeps this safe to run again if the table was already
                        ' created. The serial id column numbers the rows, and temp1 to temp4 are
                        ' not written by this code.
                        dbs_noty02.Execute("CREATE TABLE If Not exists hst_noty (" & _
                                    "fecha  VARCHAR(25)  NULL," & _
                                    "hora  VARCHAR(25)  NULL," & _
                                    "cuenta_mst  VARCHAR(25)  NULL," & _
                                    "nom_cuenta  VARCHAR(255)  NULL," & _
                                    "particion  VARCHAR(100)  NULL," & _
                                    "tipo  VARCHAR(100)  NULL," & _
                                    "prioridad  VARCHAR(25)  NULL," & _
                                    "codigo  VARCHAR(100)  NULL," & _
                                    "descripcion  text  NULL," & _
                                    "num_part  VARCHAR(25)  NULL," & _
                                    "id serial," & _
                                    "temp3  VARCHAR(255)  NULL," & _
                                    "temp1  VARCHAR(255)  NULL," & _
                                    "temp2  VARCHAR(255)  NULL," & _
                                    "temp4  VARCHAR(255)  NULL)")

                        comando_sql(dbs_noty02, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cta_mst, nom_cuenta, particion, tipo, prioridad, codigo, descripcion, num_part).Execute()

                    End If
                End If
            End If
            ' Normal-path cleanup: both the recordset and the private connection opened by
            ' carga_db are closed before returning.
            If rs_noty02 IsNot Nothing Then
                If rs_noty02.State > 0 Then
                    rs_noty02.Close()
                End If
                rs_noty02 = Nothing
            End If
            If dbs_noty02 IsNot Nothing Then
                If dbs_noty02.State > 0 Then
                    dbs_noty02.Close()
                End If
                dbs_noty02 = Nothing
            End If
        Catch ex As Exception
            ' Repeats the cleanup, since the failure may have happened while either object was
            ' open, and then logs the error.
            If rs_noty02 IsNot Nothing Then
                If rs_noty02.State > 0 Then
                    rs_noty02.Close()
                End If
                rs_noty02 = Nothing
            End If
            If dbs_noty02 IsNot Nothing Then
                If dbs_noty02.State > 0 Then
                    dbs_noty02.Close()
                End If
                dbs_noty02 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - registro_notify_m5")
            Err.Clear()
        End Try
    End Sub
#End Region


End Module
