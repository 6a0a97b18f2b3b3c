Imports System.Security.Cryptography
Imports System.Net
Imports System.Collections.Specialized
Imports System.Text
Imports System.Threading
Imports System.Data.OleDb
Imports System.Math
Imports System.Net.Mail
Imports System.Drawing.Graphics
Imports System.Object


Partial Module Module2_4

    ''' <summary>
    ''' Returns True whenever no exception occurs, including when val_cuenta_rpt reports the code as
    ''' coming from another receiver and nothing is written; any failure returns False because
    ''' result keeps its default. The caller ignores this result.
    ''' </summary>
    Private Function hist_cuenta(ByVal fecha_hst_cta0 As String, ByVal hora_hst_cta0 As String, ByVal cuenta_mst_hst_cta0 As String, ByVal nom_cuenta_hst_cta0 As String, ByVal particion_hst_cta0 As String, ByVal num_part_hst_cta0 As String, ByVal codigo_hst_cta0 As String, ByVal tipo_hst_cta0 As String, descripcion_hst_cta As String) As Boolean
        Dim result As Boolean
        Dim dts As New ADODB.Recordset
        Try
            ' Verifica si la cuenta es local o viene de otro receptor
            If val_cuenta_rpt(codigo_hst_cta0) = False Then
                'Verifica si la cuenta y partición ya existe
                dts.Open(comando_param_m4(dbs, "select cuenta_mst, num_part from hist_cuentas where cuenta_mst = ? and num_part = ?", cuenta_mst_hst_cta0, num_part_hst_cta0), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If dts.EOF = False Then
                    ' The parameter order must match the placeholders: the seven new values first,
                    ' then the two key values for the where clause.
                    comando_param_m4(dbs, "update hist_cuentas set fecha = ?, hora = ?, nom_cuenta = ?, particion = ?, codigo = ?, tipo = ?, descripcion = ? where cuenta_mst = ? and num_part = ?", fecha_hst_cta0, hora_hst_cta0, nom_cuenta_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta, cuenta_mst_hst_cta0, num_part_hst_cta0).Execute()
                Else
                    comando_param_m4(dbs, "insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) values(?,?,?,?,?,?,?,?,?)", fecha_hst_cta0, hora_hst_cta0, cuenta_mst_hst_cta0, nom_cuenta_hst_cta0, num_part_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta).Execute()
                End If
                ' This recordset is only closed on the success path; the Catch block closes it if
                ' an exception leaves it open.
                dts.Close()
            End If
            result = True
        Catch exc As Exception
            Err.Clear()
            If Not dts Is Nothing Then
                If dts.State > 0 Then
                    dts.Close()
                End If
                dts = Nothing
            End If
            ' Two entries are logged: the bare message, then the same message with the account,
            ' partition and code, so a failing row can be identified.
            errors_log(exc.Message, "Servicio Eventos - Module2.4 - hist_cuentas")
            errors_log(exc.Message, "Servicio Eventos - Module2.4 - hist_cuentas -  " & cuenta_mst_hst_cta0 & " - " & nom_cuenta_hst_cta0 & " num_part: " & num_part_hst_cta0 & " codigo: " & codigo_hst_cta0 & " particion:" & particion_hst_cta0 & " descrip: " & descripcion_hst_cta)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Builds a text command with positional parameters and does not execute it; callers either
    ''' call Execute or pass it to Recordset.Open. Values bind to the "?" marks strictly in argument
    ''' order, so adding a column means adding its value at the matching position.
    ''' </summary>
    Private Function comando_param_m4(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As Object In valores
            Dim texto As String = ""
            ' Nothing and DBNull are both bound as an empty string, so a missing value is stored
            ' as "" rather than NULL.
            If Not valor Is Nothing AndAlso Not IsDBNull(valor) Then
                texto = CStr(valor)
            End If
            ' Every value goes in as a wide-character string whatever its type. The size is the
            ' text length with a floor of 1, so "" gets size 1 and "ABC" gets size 3.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), texto))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Expects at least 14 elements in this fixed order: account, account name, partition, type,
    ''' priority, code, description, partition number, station, state, procedure, receiver, line and
    ''' pop-up id. Values are read late-bound as Object.
    ''' </summary>
    Private Sub array_temp_dat_id_m4(ByVal ParamArray array_temp_dat_id_m4() As Object)
        Dim cuenta_mst_m4 = array_temp_dat_id_m4(0)
        Dim nom_cuenta_m4 = array_temp_dat_id_m4(1)
        Dim rcv_particion_mrq_m4 = array_temp_dat_id_m4(2)
        Dim tipo_rcv_mrq_m4 = array_temp_dat_id_m4(3)
        Dim prioridad_rcv_mrq_m4 = array_temp_dat_id_m4(4)
        Dim codigo_rcv_mrq_m4 = array_temp_dat_id_m4(5)
        Dim descripcion_m4 = array_temp_dat_id_m4(6)
        Dim num_part_m4 = array_temp_dat_id_m4(7)
        Dim estacion_m4 = array_temp_dat_id_m4(8)
        Dim estado_rcv_mrq_m4 = array_temp_dat_id_m4(9)
        Dim procedimiento_m4 = array_temp_dat_id_m4(10)
        Dim receptor_m4 = array_temp_dat_id_m4(11)
        Dim dato_rcv_mrq_m4 = array_temp_dat_id_m4(12)
        Dim id_pop_up_m4 = array_temp_dat_id_m4(13)


        Try
            ' Uses the shared fecha_mon and hora_mon for the event time. Its Boolean result is
            ' discarded, so a history failure does not stop the pending row from being inserted.
            hist_cuenta(fecha_mon, hora_mon, cuenta_mst_m4, nom_cuenta_m4, rcv_particion_mrq_m4, num_part_m4, codigo_rcv_mrq_m4, tipo_rcv_mrq_m4, descripcion_m4)
            ' If this insert throws, the outer Catch logs it and no thread is started, so the
            ' external application is never notified of an event that was not stored.
            comando_param_m4(dbs, "INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) " &
                     "VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_mst_m4, nom_cuenta_m4, rcv_particion_mrq_m4, tipo_rcv_mrq_m4,
                     prioridad_rcv_mrq_m4, codigo_rcv_mrq_m4, descripcion_m4, num_part_m4, estacion_m4, estado_rcv_mrq_m4, procedimiento_m4, receptor_m4, dato_rcv_mrq_m4, id_pop_up_m4).Execute()
            'Sacar el numero de la ultima instruccion que se añadio a la tabla , solo quedara en la memoria
            Try
                Dim rtuid As New ADODB.Recordset
                Dim last_id_temp_dat_add As Long = 0
                Try
                    rtuid.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    rtuid.Open("SELECT LAST_INSERT_ID() AS UltimoID", dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rtuid.EOF Then
                        last_id_temp_dat_add = Convert.ToInt64(rtuid.Fields("UltimoID").Value)
                    End If
                Catch ex As Exception
                    ' If the id query fails, the handler below logs it and the event is not passed
                    ' on.
                    Throw
                Finally
                    If Not rtuid Is Nothing Then
                        If rtuid.State > 0 Then
                            rtuid.Close()
                        End If
                        rtuid = Nothing
                    End If
                End Try

                ' The elements are put into the temporales column order, not the input order:
                ' partition now comes before type, and the pop-up id is dropped.
                ' send_url_app_ext_m4 reads them by these positions, so both methods must change
                ' together.
                Dim array As String() = New String(16) {}
                array(0) = fecha_mon
                array(1) = hora_mon
                array(2) = cuenta_mst_m4
                array(3) = nom_cuenta_m4
                array(4) = rcv_particion_mrq_m4
                array(5) = tipo_rcv_mrq_m4
                array(6) = prioridad_rcv_mrq_m4
                array(7) = codigo_rcv_mrq_m4
                array(8) = descripcion_m4
                array(9) = num_part_m4
                array(10) = estacion_m4
                array(11) = estado_rcv_mrq_m4
                array(12) = procedimiento_m4
                array(13) = receptor_m4
                array(14) = dato_rcv_mrq_m4
                ' The Long id is stored as text here and read back as a Double by
                ' send_url_app_ext_m4, so 57 becomes "57" and then 57.0.
                array(15) = last_id_temp_dat_add
                ' The delivery runs on its own thread so the web post does not hold up event
                ' handling. thread_app_ext holds only the most recently started thread.
                thread_app_ext = New Thread(New ParameterizedThreadStart(AddressOf send_url_app_ext_m4))
                thread_app_ext.Start(array)

            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m4 " & codigo_rcv_mrq_m4 & " - " & ex.Message)
            End Try
        Catch exc As Exception
            Err.Clear()
            errors_log(exc.Message, "Servicio Eventos - Module2.4 - array_temp_dat_id_m4")
            errors_log(exc.Message, "Servicio Eventos - Module2.4 - array_temp_dat_id_m4 -  " & cuenta_mst_m4 & " - " & nom_cuenta_m4 & " num_part: " & num_part_m4 &
                       " codigo: " & codigo_rcv_mrq_m4 & " particion:" & rcv_particion_mrq_m4 & " descrip: " & descripcion_m4)
            ' Outer failures are written both to errors_log, twice, and to the Windows event log
            ' with the event code.
            eventlog_control.WriteEntry("array_temp_dat_id_m4 " & codigo_rcv_mrq_m4 & " - " & exc.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Thread entry point. It receives the array built in array_temp_dat_id_m4 as an Object, and
    ''' every step below reads the shared dbs connection.
    ''' </summary>
    Private Sub send_url_app_ext_m4(ByVal array_datos_m4 As Object)
        Dim m4_array_fecha As String = array_datos_m4(0)
        Dim m4_array_hora As String = array_datos_m4(1)
        Dim m4_array_cuenta_mst As String = array_datos_m4(2)
        Dim m4_array_nom_cuenta As String = array_datos_m4(3)
        Dim m4_array_particion As String = array_datos_m4(4)
        Dim m4_array_tipo As String = array_datos_m4(5)
        Dim m4_array_prioridad As String = array_datos_m4(6)
        Dim m4_array_codigo As String = array_datos_m4(7)
        Dim m4_array_descripcion As String = array_datos_m4(8)
        Dim m4_array_num_part As String = array_datos_m4(9)
        Dim m4_array_estacion As String = array_datos_m4(10)
        Dim m4_array_estado As String = array_datos_m4(11)
        Dim m4_array_procedimiento As String = array_datos_m4(12)
        Dim m4_array_receptor As String = array_datos_m4(13)
        Dim m4_array_linea As String = array_datos_m4(14)
        ' CStr of this Double gives back the plain integer text for whole ids, for example 57.0
        ' becomes "57".
        Dim m4_array_indice As Double = array_datos_m4(15)

        Try
            'buscar si esta registrado el tipo de mensaje
            Try
                Dim rsc_tipo As New ADODB.Recordset
                ' Only accounts with a row in app_ext_web_tipo for this exact account and type go
                ' on; for all others the method ends without logging or posting.
                rsc_tipo.Open(comando_param_m4(dbs, "select * from app_ext_web_tipo where cuenta = ? and tipo = ?", m4_array_cuenta_mst, m4_array_tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rsc_tipo.EOF = False Then
                    'hay que registrar el mensaje 
                    registro_notify_m4({m4_array_cuenta_mst, m4_array_nom_cuenta, m4_array_particion, m4_array_tipo, m4_array_prioridad, m4_array_codigo, m4_array_descripcion, m4_array_num_part, Nothing})
                    Dim rsc_url_app_ext_m4 As New ADODB.Recordset
                    Try
                        System.Net.ServicePointManager.Expect100Continue = True
                        ' These ServicePointManager settings apply to the whole process, not just
                        ' this WebClient, and force TLS 1.2 for later HTTPS calls.
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                        Dim objclient As New WebClient()
                        ' These keys become the form field names the external application
                        ' receives, with every value sent as text.
                        Dim values As New NameValueCollection
                        values.Add("fecha", m4_array_fecha)
                        values.Add("hora", m4_array_hora)
                        values.Add("cuenta", m4_array_cuenta_mst)
                        values.Add("nom_cuenta", m4_array_nom_cuenta)
                        values.Add("particion", m4_array_particion)
                        values.Add("tipo", m4_array_tipo)
                        values.Add("prioridad", m4_array_prioridad)
                        values.Add("codigo", m4_array_codigo)
                        values.Add("descripcion", m4_array_descripcion)
                        values.Add("num_part", m4_array_num_part)
                        values.Add("estacion", m4_array_estacion)
                        values.Add("estado", m4_array_estado)
                        values.Add("procedimiento", m4_array_procedimiento)
                        values.Add("receptor", m4_array_receptor)
                        values.Add("linea", m4_array_linea)
                        values.Add("indice", CStr(m4_array_indice))

                        ' Only the first row of app_ext_web is used as the target; further rows
                        ' are ignored.
                        rsc_url_app_ext_m4.Open("select * from app_ext_web", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rsc_url_app_ext_m4.EOF = False Then
                            ' The DBNull checks come before the ToString and CBool calls so that a
                            ' missing address or enable flag skips the post instead of throwing.
                            If Not IsDBNull(rsc_url_app_ext_m4.Fields("address").Value) Then
                                If Not IsDBNull(rsc_url_app_ext_m4.Fields("enable").Value) Then
                                    If rsc_url_app_ext_m4.Fields("address").Value.ToString <> "" Then
                                        ' CBool on the text accepts "True" or "False" and numeric
                                        ' text, so "1" enables the post and "0" disables it; any
                                        ' other text throws and is logged by the Catch below.
                                        If CBool(rsc_url_app_ext_m4.Fields("enable").Value.ToString) = True Then
                                            ' UploadValues sends the collection as an url-encoded
                                            ' form POST and blocks this thread until the server
                                            ' answers.
                                            Dim result_array_app_ext = objclient.UploadValues(rsc_url_app_ext_m4.Fields("address").Value.ToString, "POST", values)
                                            Dim ResponseText As String = New UTF8Encoding().GetString(result_array_app_ext)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        rsc_url_app_ext_m4.Close()
                        rsc_url_app_ext_m4 = Nothing
                    Catch ex As Exception
                        Err.Clear()
                        If rsc_url_app_ext_m4 IsNot Nothing AndAlso rsc_url_app_ext_m4.State > 0 Then rsc_url_app_ext_m4.Close()
                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m4")
                        ' A failed post is logged under "_m4", and a failed type lookup under
                        ' "_m4.1", so the two can be told apart in the logs.
                        errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m4")
                        Err.Clear()
                    Finally
                    End Try
                End If
                rsc_tipo.Close()
                rsc_tipo = Nothing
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
    ''' Appends one row to hst_noty in the noty_tellatra schema. It creates the schema and table on
    ''' first use, and each call opens its own connection and closes it again. The message must have
    ''' at least eight elements, read late-bound.
    ''' </summary>
    Public Sub registro_notify_m4(ByVal mensaje_m4)

        Dim m4_array_cuenta_mst As String = mensaje_m4(0)
        Dim m4_array_nom_cuenta As String = mensaje_m4(1)
        Dim m4_array_particion As String = mensaje_m4(2)
        Dim m4_array_tipo As String = mensaje_m4(3)
        Dim m4_array_prioridad As String = mensaje_m4(4)
        Dim m4_array_codigo As String = mensaje_m4(5)
        Dim m4_array_descripcion As String = mensaje_m4(6)
        Dim m4_array_num_part As String = mensaje_m4(7)
        Dim dts_m4_var As New ADODB.Recordset
        Dim dbmshistnoti_m4 As New ADODB.Connection
        Try
            ' Queries the schemata table on the base_ver connection to find out whether the
            ' noty_tellatra schema already exists.
            dts_m4_var.Open("select schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver, ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified)
            If dts_m4_var.EOF = False Then
                ' If carga_db returns False, nothing is inserted and no error is raised.
                If carga_db(dbmshistnoti_m4, "noty_tellatra") = True Then
                    comando_param_m4(dbmshistnoti_m4, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) " & "VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, m4_array_cuenta_mst, m4_array_nom_cuenta, m4_array_particion, m4_array_tipo, m4_array_prioridad, m4_array_codigo, m4_array_descripcion, m4_array_num_part).Execute()
                End If
            Else
                ' This first-use path runs only when the schema is missing. Because the table is
                ' created with "If Not exists", a schema that exists without the table still gets
                ' its table on this path.
                If crear_basdat(base_ver, "noty_tellatra") = True Then
                    If carga_db(dbmshistnoti_m4, "noty_tellatra") = True Then
                        ' The id serial column fills itself, and the temp columns are not written
                        ' by this code, so the insert lists only the ten event columns.
                        dbmshistnoti_m4.Execute("CREATE TABLE If Not exists hst_noty " &
                                     "(fecha  VARCHAR(25)  NULL," &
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
                        comando_param_m4(dbmshistnoti_m4, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) " & "VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, m4_array_cuenta_mst, m4_array_nom_cuenta, m4_array_particion, m4_array_tipo, m4_array_prioridad, m4_array_codigo, m4_array_descripcion, m4_array_num_part).Execute()
                    End If
                End If
            End If

            ' Both the recordset and the per-call connection are closed on success here and again
            ' in the Catch block, so neither stays open after a failed insert.
            If Not dts_m4_var Is Nothing Then
                If dts_m4_var.State > 0 Then
                    dts_m4_var.Close()
                End If
                dts_m4_var = Nothing
            End If
            If Not dbmshistnoti_m4 Is Nothing Then
                If dbmshistnoti_m4.State > 0 Then
                    dbmshistnoti_m4.Close()
                End If
                dbmshistnoti_m4 = Nothing
            End If
        Catch ex As Exception
            If Not dts_m4_var Is Nothing Then
                If dts_m4_var.State > 0 Then
                    dts_m4_var.Close()
                End If
                dts_m4_var = Nothing
            End If
            If Not dbmshistnoti_m4 Is Nothing Then
                If dbmshistnoti_m4.State > 0 Then
                    dbmshistnoti_m4.Close()
                End If
                dbmshistnoti_m4 = Nothing
            End If
            ' The error is logged and cleared, so the web post that follows still goes ahead.
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - registro_notify_m4")
            Err.Clear()
        End Try
    End Sub

End Module
