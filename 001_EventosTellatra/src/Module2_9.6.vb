Partial Module Module2_9
    ''' <summary>
    ''' Records alarm events in an optional db_app database, queues text-message notifications into
    ''' a per-channel table, and compares zone or user codes against an expected number.
    ''' carga_db_app first confirms through base_ver that the db_app schema exists, then opens its
    ''' own connection through carga_db and writes one eventos_reportados row. sms_msj reads the
    ''' sms_conf settings on the shared dbs connection and inserts into sms_msj_&lt;port&gt; only
    ''' when the chosen channel's settings are filled in; channel 7 depends only on the telefono
    ''' flag. Both write through ejecuta_insert_m9, which binds every value as a text parameter.
    ''' Errors are logged through errors_log and are not rethrown.
    ''' </summary>
    Private Function carga_db_app(ByVal codigo_CDB_m9 As String, ByVal descripcion_CDB_m9 As String, _
                                  ByVal cuenta_CDB_m9 As String, ByVal nom_cuenta_CDB_m9 As String, _
                                  ByVal num_part_CDB_m9 As String, ByVal particion_CDB_m9 As String, _
                                  ByVal tipo_CDB_m9 As String) As Boolean
        Dim db_db_app_CDB_m9 As New ADODB.Connection
        Dim rs_db_db_app_CDB_m9 As New ADODB.Recordset
        Try
            ' Only the presence of a row matters here, so the event is silently skipped when the
            ' db_app schema is missing.
            rs_db_db_app_CDB_m9.Open("select schema_name from schemata WHERE schema_name = 'db_app'", base_ver)
            If rs_db_db_app_CDB_m9.EOF = False Then
                ' carga_db is expected to open the supplied connection on db_app; when it reports
                ' False, nothing is inserted and the cleanup below still runs.
                If carga_db(db_db_app_CDB_m9, "db_app") = True Then
                    ' The date and time are formatted from the local clock in three calls: one
                    ' date column, one time column and one combined creation stamp.
                    Dim ahora_CDB_m9 As Date = Now.ToUniversalTime.ToLocalTime
                    ejecuta_insert_m9(db_db_app_CDB_m9, "insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values (?,?,?,?,?,?,?,?,?,?)", _
                                      codigo_CDB_m9, descripcion_CDB_m9, Format(ahora_CDB_m9, "yyyy-MM-dd"), Format(ahora_CDB_m9, "HH:mm:ss"), _
                                      cuenta_CDB_m9, Format(ahora_CDB_m9, "yyyy-MM-dd HH:mm:ss"), nom_cuenta_CDB_m9, num_part_CDB_m9, particion_CDB_m9, tipo_CDB_m9)
                End If
            End If
            ' There is no Finally, so the success path closes the recordset and the connection
            ' itself; State > 0 means the object is still open, and a closed one is left alone.
            If Not rs_db_db_app_CDB_m9 Is Nothing Then
                If rs_db_db_app_CDB_m9.State > 0 Then
                    rs_db_db_app_CDB_m9.Close()
                End If
                rs_db_db_app_CDB_m9 = Nothing
            End If
            If Not db_db_app_CDB_m9 Is Nothing Then
                If db_db_app_CDB_m9.State > 0 Then
                    db_db_app_CDB_m9.Close()
                End If
                db_db_app_CDB_m9 = Nothing
            End If
        Catch ex As Exception
            ' The same cleanup repeats here so that a failed query, open or insert does not leave
            ' the recordset or the connection open.
            If Not rs_db_db_app_CDB_m9 Is Nothing Then
                If rs_db_db_app_CDB_m9.State > 0 Then
                    rs_db_db_app_CDB_m9.Close()
                End If
                rs_db_db_app_CDB_m9 = Nothing
            End If
            If Not db_db_app_CDB_m9 Is Nothing Then
                If db_db_app_CDB_m9.State > 0 Then
                    db_db_app_CDB_m9.Close()
                End If
                db_db_app_CDB_m9 = Nothing
            End If
            ' Logs the message with the account, partition and code context for the failed event;
            ' the caller gets no exception.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.9 - verifica_single_sms_mail_notify - db_app" & cuenta_CDB_m9 & " - " & nom_cuenta_CDB_m9 & " num_part: " & _
                       num_part_CDB_m9 & " codigo: " & codigo_CDB_m9 & " particion:" & particion_CDB_m9 & " descrip: " & descripcion_CDB_m9)
        End Try
    End Function
    ''' <summary>
    ''' Queues a notification row for the port chosen by puerto_sms_msj_m9, after checking that the
    ''' settings in sms_conf for that port are present. Ports 1–6 depend on that configuration and
    ''' port 7 on the telefono flag. Any other port value queues nothing.
    ''' </summary>
    Friend Function sms_msj(ByVal cuenta_sms_msj_m9 As String, ByVal nom_cuenta_sms_msj_m9 As String, _
                            ByVal particion_sms_msj_m9 As String, ByVal tipo_sms_msj_m9 As String, _
                            ByVal prioridad_sms_msj_m9 As String, ByVal codigo_sms_msj_m9 As String, _
                            ByVal descripcion_sms_msj_m9 As String, ByVal num_part_sms_msj_m9 As String, _
                            ByVal num_sms_sms_msj_m9 As String, ByVal puerto_sms_msj_m9 As String, _
                            ByVal urlmaps_sms_msj_m9 As String) As Boolean
        ' The target table is named after the port, so port "3" writes to sms_msj_3; each port
        ' therefore needs its own table with the same columns.
        Dim tabla_db_sms_msj_m9 As String = "sms_msj_" & puerto_sms_msj_m9
        Dim rs_sms_msj_m9 As New ADODB.Recordset
        Try
            ' Only the first sms_conf row is examined; an empty table means ports 1–6 queue
            ' nothing.
            rs_sms_msj_m9.Open("select * from sms_conf", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_sms_msj_m9.EOF = False Then
                ' The port string is compared numerically, so "1" and "01" both match; a
                ' non-numeric value throws, and the Catch below logs it.
                If puerto_sms_msj_m9 = 1 Then
                    ' Ports 1–4 require all of that port's settings (port, bit count, parity,
                    ' speed, bits) to be non-null and non-empty; if any one is blank, the message
                    ' is dropped without a log entry.
                    If Not IsDBNull(rs_sms_msj_m9.Fields("puerto1").Value) AndAlso rs_sms_msj_m9.Fields("puerto1").Value.ToString <> "" AndAlso _
                       Not IsDBNull(rs_sms_msj_m9.Fields("puerto1").Value) AndAlso rs_sms_msj_m9.Fields("puerto1").Value.ToString <> "" AndAlso _
                       Not IsDBNull(rs_sms_msj_m9.Fields("num_bits1").Value) AndAlso rs_sms_msj_m9.Fields("num_bits1").Value.ToString <> "" AndAlso _
                       Not IsDBNull(rs_sms_msj_m9.Fields("pariedad1").Value) AndAlso rs_sms_msj_m9.Fields("pariedad1").Value.ToString <> "" AndAlso _
                       Not IsDBNull(rs_sms_msj_m9.Fields("velocidad1").Value) AndAlso rs_sms_msj_m9.Fields("velocidad1").Value.ToString <> "" AndAlso _
                       Not IsDBNull(rs_sms_msj_m9.Fields("bits1").Value) AndAlso rs_sms_msj_m9.Fields("bits1").Value.ToString <> "" Then
                        ejecuta_insert_m9(dbs, "insert into " & tabla_db_sms_msj_m9 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", _
                                          cuenta_sms_msj_m9, nom_cuenta_sms_msj_m9, particion_sms_msj_m9, tipo_sms_msj_m9, prioridad_sms_msj_m9, codigo_sms_msj_m9, _
                                          descripcion_sms_msj_m9, num_part_sms_msj_m9, urlmaps_sms_msj_m9, num_sms_sms_msj_m9, fecha_mon, hora_mon)
                    End If
                ElseIf puerto_sms_msj_m9 = 2 Then
                    If Not IsDBNull(rs_sms_msj_m9.Fields("puerto2").Value) AndAlso rs_sms_msj_m9.Fields("puerto2").Value.ToString <> "" AndAlso _
                    Not IsDBNull(rs_sms_msj_m9.Fields("puerto2").Value) AndAlso rs_sms_msj_m9.Fields("puerto2").Value.ToString <> "" AndAlso _
                    Not IsDBNull(rs_sms_msj_m9.Fields("num_bits2").Value) AndAlso rs_sms_msj_m9.Fields("num_bits2").Value.ToString <> "" AndAlso _
                    Not IsDBNull(rs_sms_msj_m9.Fields("pariedad2").Value) AndAlso rs_sms_msj_m9.Fields("pariedad2").Value.ToString <> "" AndAlso _
                    Not IsDBNull(rs_sms_msj_m9.Fields("velocidad2").Value) AndAlso rs_sms_msj_m9.Fields("velocidad2").Value.ToString <> "" AndAlso _
                    Not IsDBNull(rs_sms_msj_m9.Fields("bits2").Value) AndAlso rs_sms_msj_m9.Fields("bits2").Value.ToString <> "" Then
                        ejecuta_insert_m9(dbs, "insert into " & tabla_db_sms_msj_m9 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", _
                                          cuenta_sms_msj_m9, nom_cuenta_sms_msj_m9, particion_sms_msj_m9, tipo_sms_msj_m9, prioridad_sms_msj_m9, codigo_sms_msj_m9, _
                                          descripcion_sms_msj_m9, num_part_sms_msj_m9, urlmaps_sms_msj_m9, num_sms_sms_msj_m9, fecha_mon, hora_mon)
                    End If
                ElseIf puerto_sms_msj_m9 = 3 Then
                    If Not IsDBNull(rs_sms_msj_m9.Fields("puerto3").Value) AndAlso rs_sms_msj_m9.Fields("puerto3").Value.ToString <> "" AndAlso _
                    Not IsDBNull(rs_sms_msj_m9.Fields("puerto3").Value) AndAlso rs_sms_msj_m9.Fields("puerto3").Value.ToString <> "" AndAlso _
                    Not IsDBNull(rs_sms_msj_m9.Fields("num_bits3").Value) AndAlso rs_sms_msj_m9.Fields("num_bits3").Value.ToString <> "" AndAlso _
                    Not IsDBNull(rs_sms_msj_m9.Fields("pariedad3").Value) AndAlso rs_sms_msj_m9.Fields("pariedad3").Value.ToString <> "" AndAlso _
                    Not IsDBNull(rs_sms_msj_m9.Fields("velocidad3").Value) AndAlso rs_sms_msj_m9.Fields("velocidad3").Value.ToString <> "" AndAlso _
                    Not IsDBNull(rs_sms_msj_m9.Fields("bits3").Value) AndAlso rs_sms_msj_m9.Fields("bits3").Value.ToString <> "" Then
                        ejecuta_insert_m9(dbs, "insert into " & tabla_db_sms_msj_m9 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", _
                                          cuenta_sms_msj_m9, nom_cuenta_sms_msj_m9, particion_sms_msj_m9, tipo_sms_msj_m9, prioridad_sms_msj_m9, codigo_sms_msj_m9, _
                                          descripcion_sms_msj_m9, num_part_sms_msj_m9, urlmaps_sms_msj_m9, num_sms_sms_msj_m9, fecha_mon, hora_mon)
                    End If
                ElseIf puerto_sms_msj_m9 = 4 Then
                    If Not IsDBNull(rs_sms_msj_m9.Fields("puerto4").Value) AndAlso rs_sms_msj_m9.Fields("puerto4").Value.ToString <> "" AndAlso _
                    Not IsDBNull(rs_sms_msj_m9.Fields("puerto4").Value) AndAlso rs_sms_msj_m9.Fields("puerto4").Value.ToString <> "" AndAlso _
                    Not IsDBNull(rs_sms_msj_m9.Fields("num_bits4").Value) AndAlso rs_sms_msj_m9.Fields("num_bits4").Value.ToString <> "" AndAlso _
                    Not IsDBNull(rs_sms_msj_m9.Fields("pariedad4").Value) AndAlso rs_sms_msj_m9.Fields("pariedad4").Value.ToString <> "" AndAlso _
                    Not IsDBNull(rs_sms_msj_m9.Fields("velocidad4").Value) AndAlso rs_sms_msj_m9.Fields("velocidad4").Value.ToString <> "" AndAlso _
                    Not IsDBNull(rs_sms_msj_m9.Fields("bits4").Value) AndAlso rs_sms_msj_m9.Fields("bits4").Value.ToString <> "" Then
                        ejecuta_insert_m9(dbs, "insert into " & tabla_db_sms_msj_m9 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", _
                                          cuenta_sms_msj_m9, nom_cuenta_sms_msj_m9, particion_sms_msj_m9, tipo_sms_msj_m9, prioridad_sms_msj_m9, codigo_sms_msj_m9, _
                                          descripcion_sms_msj_m9, num_part_sms_msj_m9, urlmaps_sms_msj_m9, num_sms_sms_msj_m9, fecha_mon, hora_mon)
                    End If
                ElseIf puerto_sms_msj_m9 = 5 Then
                    ' Port 5 requires all three script fields, but the row goes to sms_msj_5 like
                    ' every other port.
                    If Not IsDBNull(rs_sms_msj_m9.Fields("script1").Value) AndAlso rs_sms_msj_m9.Fields("script1").Value.ToString <> "" AndAlso _
                    Not IsDBNull(rs_sms_msj_m9.Fields("script2").Value) AndAlso rs_sms_msj_m9.Fields("script2").Value.ToString <> "" AndAlso _
                    Not IsDBNull(rs_sms_msj_m9.Fields("script3").Value) AndAlso rs_sms_msj_m9.Fields("script3").Value.ToString <> "" Then
                        ejecuta_insert_m9(dbs, "insert into " & tabla_db_sms_msj_m9 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", _
                                          cuenta_sms_msj_m9, nom_cuenta_sms_msj_m9, particion_sms_msj_m9, tipo_sms_msj_m9, prioridad_sms_msj_m9, codigo_sms_msj_m9, _
                                          descripcion_sms_msj_m9, num_part_sms_msj_m9, urlmaps_sms_msj_m9, num_sms_sms_msj_m9, fecha_mon, hora_mon)
                    End If
                ElseIf puerto_sms_msj_m9 = 6 Then
                    ' Port 6 requires only script1_1 to be filled in.
                    If Not IsDBNull(rs_sms_msj_m9.Fields("script1_1").Value) AndAlso rs_sms_msj_m9.Fields("script1_1").Value.ToString <> "" Then
                        ejecuta_insert_m9(dbs, "insert into " & tabla_db_sms_msj_m9 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", _
                                          cuenta_sms_msj_m9, nom_cuenta_sms_msj_m9, particion_sms_msj_m9, tipo_sms_msj_m9, prioridad_sms_msj_m9, codigo_sms_msj_m9, _
                                          descripcion_sms_msj_m9, num_part_sms_msj_m9, urlmaps_sms_msj_m9, num_sms_sms_msj_m9, fecha_mon, hora_mon)
                    End If
                End If
            End If
            ' The recordset is closed here on this path; if an error occurs, control goes straight
            ' to the Catch, which closes it.
            rs_sms_msj_m9.Close()
            rs_sms_msj_m9 = Nothing
        Catch ex As Exception
            If rs_sms_msj_m9 IsNot Nothing AndAlso rs_sms_msj_m9.State > 0 Then rs_sms_msj_m9.Close()
            ' A failure for ports 1–6 is logged and execution continues to the port 7 block, which
            ' runs in its own Try.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - sms_msj-1 al 6" & cuenta_sms_msj_m9 & " - " & nom_cuenta_sms_msj_m9 & " num_part: " & _
                   num_part_sms_msj_m9 & " codigo: " & codigo_sms_msj_m9 & " particion:" & particion_sms_msj_m9 & " descrip: " & descripcion_sms_msj_m9)
        End Try
        ' Port 7 does not read sms_conf, so it is kept out of the block above; a failure in the
        ' configuration query cannot stop it.
        Try
            If puerto_sms_msj_m9 = 7 Then
                ' The shared telefono flag alone decides whether port 7 messages are queued.
                If telefono = True Then
                    ejecuta_insert_m9(dbs, "insert into " & tabla_db_sms_msj_m9 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", _
                                      cuenta_sms_msj_m9, nom_cuenta_sms_msj_m9, particion_sms_msj_m9, tipo_sms_msj_m9, prioridad_sms_msj_m9, codigo_sms_msj_m9, _
                                      descripcion_sms_msj_m9, num_part_sms_msj_m9, urlmaps_sms_msj_m9, num_sms_sms_msj_m9, fecha_mon, hora_mon)
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - sms_msj 7" & cuenta_sms_msj_m9 & " - " & nom_cuenta_sms_msj_m9 & " num_part: " & _
                   num_part_sms_msj_m9 & " codigo: " & codigo_sms_msj_m9 & " particion:" & particion_sms_msj_m9 & " descrip: " & descripcion_sms_msj_m9)
        End Try
    End Function
    ''' <summary>
    ''' Returns True when us_zn_m9 consists of digits only and its integer value equals bus_uszn_m9.
    ''' For example, "0012" against 12 gives True, and "12a" gives False.
    ''' </summary>
    Private Function us_zn1_id(ByVal bus_uszn_m9 As Integer, ByVal us_zn_m9 As String) As Boolean
        Try
            ' Every character must pass IsNumeric. This rejects signs, spaces and decimal points
            ' that Val would otherwise accept or ignore.
            For L As Integer = 1 To Len(us_zn_m9)
                If Not IsNumeric(Mid(us_zn_m9, L, 1)) Then
                    Return False
                End If
            Next
            ' Val drops leading zeros, so "007" becomes 7. A digit string too large for Integer,
            ' such as "99999999999", makes CInt throw, and the Catch returns False.
            Dim numero_entero_m9 As Integer = CInt(Val(us_zn_m9))
            Dim bus_uszn_m91 = Val(bus_uszn_m9)
            If bus_uszn_m91 = numero_entero_m9 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Runs one parameterised statement on the supplied connection. Values bind to the ?
    ''' placeholders in the order passed, so the count and order of values must match the column
    ''' list in the SQL.
    ''' </summary>
    Private Sub ejecuta_insert_m9(ByVal conexion_m9 As ADODB.Connection, ByVal sql_m9 As String, ByVal ParamArray valores_m9() As String)
        Dim cmd_m9 As New ADODB.Command
        cmd_m9.ActiveConnection = conexion_m9
        cmd_m9.CommandType = ADODB.CommandTypeEnum.adCmdText
        cmd_m9.CommandText = sql_m9
        For Each valor_m9 As String In valores_m9
            ' A Nothing value is stored as an empty string, not as NULL.
            Dim texto_m9 As String = If(valor_m9, "")
            ' Every value is bound as a Unicode text parameter, whatever the column type. The size
            ' is the text length with a minimum of 1, so an empty value still gets a valid
            ' parameter size.
            cmd_m9.Parameters.Append(cmd_m9.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto_m9)), texto_m9))
        Next
        ' Errors from Execute are not caught here; they go to the caller's Try, which logs them.
        cmd_m9.Execute()
    End Sub
End Module
