' Stores each incoming event and forwards it to an external web address. temp_dat_id_m0 takes a
' 14-element event array and calls hist_cuenta to keep one latest-event row per account and
' partition in hist_cuentas. It then appends the event to temporales, reads the new row id with
' LAST_INSERT_ID, and starts a thread on send_url_app_ext_m0. That thread checks app_ext_web_tipo
' for the account and type, copies the event into the noty_tellatra database through
' registro_notify_m0, and posts it as a form to the address stored in app_ext_web. Every SQL
' statement that takes values goes through comando_sql_m0, and all methods use the module's dbs
' connection and fecha_mon/hora_mon values.
Imports ADODB
Imports System.Threading
Imports System.Net
Imports Microsoft.Win32

Partial Module Module2

    ''' <summary>
    ''' Builds a text command on the given connection and binds each extra argument, in order, to
    ''' the next ? placeholder. The caller must pass exactly as many values as the SQL has
    ''' placeholders.
    ''' </summary>
    Private Function comando_sql_m0(ByVal cnx_cmd As ADODB.Connection, ByVal sql_cmd As String, ByVal ParamArray valores_cmd() As Object) As ADODB.Command

        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = cnx_cmd
        cmd.CommandText = sql_cmd
        cmd.CommandType = CommandTypeEnum.adCmdText

        ' Every value is sent as a Unicode string, so numeric columns rely on the database
        ' converting the text. Nothing and DBNull both become an empty string, never SQL NULL.
        For Each valor_cmd As Object In valores_cmd
            Dim texto_cmd As String = ""
            If valor_cmd IsNot Nothing AndAlso Not IsDBNull(valor_cmd) Then
                texto_cmd = CStr(valor_cmd)
            End If
            ' Size is the text length but at least 1, so an empty value still gets a positive
            ' size. For example, ("abc", Nothing) gives sizes 3 and 1.
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, texto_cmd.Length), texto_cmd))
        Next

        Return cmd

    End Function

    ''' <summary>
    ''' Upserts the latest event for an account and partition into hist_cuentas. A caught error is
    ''' logged, and the function then falls through to the Boolean default, False.
    ''' </summary>
    Private Function hist_cuenta(ByVal fecha_hst_cta0 As String, ByVal hora_hst_cta0 As String, ByVal cuenta_mst_hst_cta0 As String, ByVal nom_cuenta_hst_cta0 As String, ByVal particion_hst_cta0 As String, ByVal num_part_hst_cta0 As String, ByVal codigo_hst_cta0 As String, ByVal tipo_hst_cta0 As String, ByVal descripcion_hst_cta As String) As Boolean

        Dim act_pros_hist_cuenta As New Recordset

        Try

            ' When val_cuenta_rpt reports True for the code, nothing is written but the function
            ' still returns True.
            If val_cuenta_rpt(codigo_hst_cta0) = False Then

                ' The pair cuenta_mst plus num_part is the row key. The query only checks for
                ' existence, and the outcome picks between update and insert.
                act_pros_hist_cuenta.Open(comando_sql_m0(dbs, "select cuenta_mst, num_part from hist_cuentas where cuenta_mst = ? and num_part = ?", cuenta_mst_hst_cta0, num_part_hst_cta0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                If act_pros_hist_cuenta.EOF = False Then

                    ' The argument order must match the placeholders: the seven SET values first,
                    ' then the two key values for the WHERE clause.
                    comando_sql_m0(dbs, "update hist_cuentas " & _
                                "set fecha = ?, hora = ?, nom_cuenta = ?, particion = ?, codigo = ?, tipo = ?, descripcion = ? " & _
                                "where cuenta_mst = ? and num_part = ?", _
                                fecha_hst_cta0, hora_hst_cta0, nom_cuenta_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta, cuenta_mst_hst_cta0, num_part_hst_cta0).Execute()

                Else

                    comando_sql_m0(dbs, "insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) values(?,?,?,?,?,?,?,?,?)", _
                                fecha_hst_cta0, hora_hst_cta0, cuenta_mst_hst_cta0, nom_cuenta_hst_cta0, num_part_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta).Execute()

                End If

                act_pros_hist_cuenta.Close()

            End If

            Return True

        Catch ex As Exception

            Err.Clear()

            ' Closes the lookup recordset only if it was opened (State > 0), because the failure
            ' may have happened before Open.
            If act_pros_hist_cuenta IsNot Nothing Then
                If act_pros_hist_cuenta.State > 0 Then
                    act_pros_hist_cuenta.Close()
                End If
                act_pros_hist_cuenta = Nothing
            End If


            errors_log(ex.Message, "Servicio Eventos - Module2.0 - hist_cuentas")
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - hist_cuentas -  " & cuenta_mst_hst_cta0 & " - " & nom_cuenta_hst_cta0 & " num_part: " & num_part_hst_cta0 & " codigo: " & codigo_hst_cta0 & " particion:" & particion_hst_cta0 & " descrip: " & descripcion_hst_cta)

        End Try

    End Function

    'Inicio temp_dat_id_m0
    Private Sub temp_dat_id_m0(ByVal array_temp_dat_id_m0 As Object())

        ' Expected layout: indexes 0 to 13 are account, name, partition, type, priority, code,
        ' description, partition number, color, state, procedure, receiver, line and pop-up id.
        Dim cta_mst00 = array_temp_dat_id_m0(0)
        Dim nom_cta00 = array_temp_dat_id_m0(1)
        Dim parti00 = array_temp_dat_id_m0(2)
        Dim tip00 = array_temp_dat_id_m0(3)
        Dim pri00 = array_temp_dat_id_m0(4)
        Dim cod00 = array_temp_dat_id_m0(5)
        Dim describ00 = array_temp_dat_id_m0(6)
        Dim num_part00 = array_temp_dat_id_m0(7)
        Dim color00 = array_temp_dat_id_m0(8)
        Dim ubixx00 = array_temp_dat_id_m0(9)
        Dim proced00 = array_temp_dat_id_m0(10)
        Dim receptor00 = array_temp_dat_id_m0(11)
        Dim linea00 = array_temp_dat_id_m0(12)
        Dim id_pop00 = array_temp_dat_id_m0(13)

        Try


            ' The result is ignored, and hist_cuenta catches its own errors, so the temporales
            ' insert below runs even if the history write failed.
            Call hist_cuenta(fecha_mon, hora_mon, cta_mst00, nom_cta00, parti00, num_part00, cod00, tip00, describ00)

            ' There are sixteen placeholders, and each value is bound in the listed column order.
            ' The ubixx00 value is stored in the estado column.
            comando_sql_m0(dbs, "INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", _
                        fecha_mon, hora_mon, cta_mst00, nom_cta00, parti00, tip00, pri00, cod00, describ00, num_part00, color00, ubixx00, proced00, receptor00, linea00, id_pop00).Execute()

            ' Failures in this block are logged only to the event log. The temporales row already
            ' exists, but the event is not forwarded.
            Try

                Dim rs_last_id As New ADODB.Recordset
                Dim ultimoID As Long = 0


                Try
                    ' A client-side static cursor lets the single-row result be read and EOF
                    ' checked before closing.
                    rs_last_id.CursorLocation = CursorLocationEnum.adUseClient
                    ' LAST_INSERT_ID is read on the same dbs connection that ran the insert, so it
                    ' must run right after that insert.
                    rs_last_id.Open("SELECT LAST_INSERT_ID() AS UltimoID", dbs, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)

                    If Not rs_last_id.EOF Then
                        ' Stays 0 if the lookup returns no row. A failed lookup is passed to the
                        ' handler below, which logs it, and the event is not forwarded.
                        ultimoID = Convert.ToInt64(rs_last_id.Fields("UltimoID").Value)
                    End If


                Catch ex As Exception
                    ' Rethrowing makes the Finally close the recordset first, and then the
                    ' enclosing handler logs the error.
                    Throw
                Finally
                    If rs_last_id IsNot Nothing Then
                        If rs_last_id.State > 0 Then
                            rs_last_id.Close()
                        End If
                        rs_last_id = Nothing
                    End If
                End Try


                'llamar al proceso de reenvio via web
                Dim array_datos_app_ext As String() = {fecha_mon, hora_mon, cta_mst00, nom_cta00, parti00, tip00, pri00, cod00, describ00, num_part00, color00, ubixx00, proced00, receptor00, linea00, ultimoID, Nothing}
                ' The receiver reads the values by position. Element 10 (color00) arrives as its
                ' "estacion" field, the Long id becomes text at index 15, and index 16 is unused.
                ' Each event starts its own thread, and thread_app_ext only holds the latest one.
                thread_app_ext = New Thread(AddressOf send_url_app_ext_m0)
                thread_app_ext.Start(array_datos_app_ext)

            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m0 " & cod00 & " - " & ex.Message)
            End Try


        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - temp_dat_id_m0")
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - temp_dat_id_m0 -  " & cta_mst00 & " - " & nom_cta00 & " num_part: " & num_part00 & " codigo: " & cod00 & " particion:" & parti00 & " descrip: " & describ00)
            eventlog_control.WriteEntry("temp_dat_id_m0 " & cod00 & " - " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on a worker thread and takes the untyped array built in temp_dat_id_m0, so each element
    ''' is converted to String when read. Every exception ends here, either logged or swallowed, so
    ''' nothing escapes the thread.
    ''' </summary>
    Private Sub send_url_app_ext_m0(ByVal array_datos_m0 As Object)

        Dim fecha00 As String = array_datos_m0(0)
        Dim hora00 As String = array_datos_m0(1)
        Dim cta_mst00 As String = array_datos_m0(2)
        Dim nom_cta00 As String = array_datos_m0(3)
        Dim parti00 As String = array_datos_m0(4)
        Dim tip00 As String = array_datos_m0(5)
        Dim pri00 As String = array_datos_m0(6)
        Dim cod00 As String = array_datos_m0(7)
        Dim describ00 As String = array_datos_m0(8)
        Dim num_part00 As String = array_datos_m0(9)
        Dim estacion00 As String = array_datos_m0(10)
        Dim ubixx00 As String = array_datos_m0(11)
        Dim proced00 As String = array_datos_m0(12)
        Dim receptor00 As String = array_datos_m0(13)
        Dim linea00 As String = array_datos_m0(14)
        ' The id arrives as text and is converted to Double. It goes back to text when added to
        ' the form.
        Dim ultimoID As Double = array_datos_m0(15)

        Try


            Dim respuesta_serv As String = ""

            Try

                Dim rs As New ADODB.Recordset

                ' Forwarding only happens when app_ext_web_tipo has a row for this account and
                ' event type. Without one, the event is neither copied nor posted.
                rs.Open(comando_sql_m0(dbs, "select * from app_ext_web_tipo where cuenta = ? and tipo = ?", cta_mst00, tip00), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                If rs.EOF = False Then

                    ' The notification copy is written before and independently of the web post,
                    ' even when posting is disabled. Index 8 is Nothing and is never read.
                    Call registro_notify_m0(New String() {cta_mst00, nom_cta00, parti00, tip00, pri00, cod00, describ00, num_part00, Nothing})

                    Dim rs_app_ext As New ADODB.Recordset

                    Try

                        ' These ServicePointManager settings apply to the whole process, not only
                        ' to this request.
                        ServicePointManager.Expect100Continue = True
                        ServicePointManager.SecurityProtocol = CType(3072, SecurityProtocolType)
                        Dim wc = New WebClient

                        ' Form field names are what the receiving endpoint sees. "estado" carries
                        ' ubixx00 and "indice" carries the temporales row id.
                        Dim col = New Collections.Specialized.NameValueCollection()
                        col.Add("fecha", fecha00)
                        col.Add("hora", hora00)
                        col.Add("cuenta", cta_mst00)
                        col.Add("nom_cuenta", nom_cta00)
                        col.Add("particion", parti00)
                        col.Add("tipo", tip00)
                        col.Add("prioridad", pri00)
                        col.Add("codigo", cod00)
                        col.Add("descripcion", describ00)
                        col.Add("num_part", num_part00)
                        col.Add("estacion", estacion00)
                        col.Add("estado", ubixx00)
                        col.Add("procedimiento", proced00)
                        col.Add("receptor", receptor00)
                        col.Add("linea", linea00)
                        col.Add("indice", ultimoID)

                        ' Only the first row of app_ext_web is used as the target configuration.
                        rs_app_ext.Open("select * from app_ext_web", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                        If rs_app_ext.EOF = False Then
                            If Not IsDBNull(rs_app_ext("address").Value) Then
                                If Not IsDBNull(rs_app_ext("enable").Value) Then
                                    If rs_app_ext("address").Value.ToString <> "" Then

                                        ' The post happens only when address is non-null and
                                        ' non-empty and enable is non-null and converts to True. A
                                        ' value CBool cannot convert throws, and the handler below
                                        ' logs it.
                                        If CBool(rs_app_ext("enable").Value.ToString) = True Then

                                            Dim byteArray As Byte()
                                            ' UploadValues sends a form-encoded POST and blocks
                                            ' this worker thread until the server answers. The
                                            ' reply is decoded as UTF-8 and written to the event
                                            ' log.
                                            byteArray = wc.UploadValues(rs_app_ext("address").Value.ToString, "POST", col)
                                            Dim res = New System.Text.UTF8Encoding().GetString(byteArray)
                                            respuesta_serv = res
                                            eventlog_control.WriteEntry("Respuesta - " & respuesta_serv)

                                        End If

                                    End If
                                End If


                            End If
                        End If

                        rs_app_ext.Close()
                        rs_app_ext = Nothing

                    Catch ex As Exception
                        Err.Clear()

                        If rs_app_ext IsNot Nothing AndAlso rs_app_ext.State > 0 Then
                            rs_app_ext.Close()
                        End If

                        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m0")
                        errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m0")
                        Err.Clear()

                    Finally
                        ' The reply is cleared whether the post succeeded or not. It is only used
                        ' for the log entry above.
                        respuesta_serv = ""
                    End Try

                End If

                rs.Close()
                rs = Nothing

            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m0.1")
                errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m0.1")
            End Try


        Catch ex As Exception
            ' Swallows anything not caught by the inner handlers, without logging.
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Appends the event to hst_noty in the noty_tellatra database, creating the database and table
    ''' on first use. The date and time come from fecha_mon/hora_mon as they are when this runs, not
    ''' from the array.
    ''' </summary>
    Public Sub registro_notify_m0(ByVal mensaje_m0 As Object)

        Dim cta_mst00 As String = mensaje_m0(0)
        Dim nom_cta00 As String = mensaje_m0(1)
        Dim parti00 As String = mensaje_m0(2)
        Dim tip00 As String = mensaje_m0(3)
        Dim pri00 As String = mensaje_m0(4)
        Dim cod00 As String = mensaje_m0(5)
        Dim describ00 As String = mensaje_m0(6)
        Dim num_part00 As String = mensaje_m0(7)

        'hst_noty
        Dim rs_app_ext As New ADODB.Recordset
        Dim cnx As New ADODB.Connection

        Try

            ' Checks through base_ver whether the noty_tellatra schema exists.
            rs_app_ext.Open("select schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver)

            If rs_app_ext.EOF = False Then

                ' The schema already exists, so the method only opens a connection to it and
                ' inserts. If carga_db reports failure, the event is silently not recorded.
                If carga_db(cnx, "noty_tellatra") = True Then
                    comando_sql_m0(cnx, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) " & _
                           "VALUES(?,?,?,?,?,?,?,?,?,?)", _
                           fecha_mon, hora_mon, cta_mst00, nom_cta00, parti00, tip00, pri00, cod00, describ00, num_part00).Execute()
                End If

            Else

                ' First use: the database is created through base_ver, then the table is created
                ' on the new connection before the same insert runs.
                If crear_basdat(base_ver, "noty_tellatra") = True Then

                    If carga_db(cnx, "noty_tellatra") = True Then

                        ' IF NOT EXISTS keeps this harmless if the table was created earlier. The
                        ' id serial column numbers rows, and the temp columns are not filled here.
                        cnx.Execute("CREATE TABLE If Not exists hst_noty (" & _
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

                        comando_sql_m0(cnx, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) " & _
                                  "VALUES(?,?,?,?,?,?,?,?,?,?)", _
                                  fecha_mon, hora_mon, cta_mst00, nom_cta00, parti00, tip00, pri00, cod00, describ00, num_part00).Execute()

                    End If

                End If
            End If


            ' Normal-path cleanup: each object is closed only if it is open, so a connection that
            ' carga_db never opened is skipped.
            If rs_app_ext IsNot Nothing Then
                If rs_app_ext.State > 0 Then
                    rs_app_ext.Close()
                End If
                rs_app_ext = Nothing
            End If

            If cnx IsNot Nothing Then
                If cnx.State > 0 Then
                    cnx.Close()
                End If
                cnx = Nothing
            End If

        Catch ex As Exception

            ' The same cleanup repeats on failure, so neither the recordset nor the separate
            ' noty_tellatra connection stays open after an error.
            If rs_app_ext IsNot Nothing Then
                If rs_app_ext.State > 0 Then
                    rs_app_ext.Close()
                End If
                rs_app_ext = Nothing
            End If

            If cnx IsNot Nothing Then
                If cnx.State > 0 Then
                    cnx.Close()
                End If
                cnx = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.0 - registro_notify_m0")
            Err.Clear()

        End Try

    End Sub
    'Fin temp_dat_id_m0


End Module
