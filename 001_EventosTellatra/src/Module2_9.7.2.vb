' Records alarm events into database tables through parameterized ADODB commands, with
' ejecuta_sql_m9 as the single write path. carga_db_app checks that a db_app schema exists. It
' then hands a new connection to carga_db and adds a row to eventos_reportados. sms_msj queues an
' SMS row into the table sms_msj_<port> on the shared dbs connection, but only once the settings
' for that port in sms_conf are filled in. Errors inside carga_db_app and sms_msj are caught and
' passed to errors_log, so their callers never see an exception. us_zn1_id separately tests
' whether a digit string names a given numeric id.
Imports ADODB

Module Module2_9

    ''' <summary>
    ''' Runs one SQL text command on cn_m9 and binds each entry of valores_m9, in order, to the next
    ''' ? placeholder, so the count of values must match the count of placeholders. Every value is
    ''' sent as a Unicode string whatever its type, and the database converts it to the column type.
    ''' Errors from Execute are not caught here; they rise to the caller's Try block, which logs
    ''' them.
    ''' </summary>
    Private Sub ejecuta_sql_m9(ByVal cn_m9 As Connection, ByVal sql_m9 As String, ByVal ParamArray valores_m9() As Object)
        Dim cmd_m9 As New ADODB.Command
        cmd_m9.ActiveConnection = cn_m9
        cmd_m9.CommandText = sql_m9
        cmd_m9.CommandType = CommandTypeEnum.adCmdText
        For Each valor_m9 As Object In valores_m9
            ' Nothing becomes an empty string so that a missing value still binds a parameter and
            ' later values stay aligned with their placeholders.
            Dim texto_m9 As String = If(valor_m9 Is Nothing, "", CStr(valor_m9))
            ' The declared size is the string length but never below 1, so an empty string still
            ' gets the positive size that a variable-length ADO parameter needs. The empty
            ' parameter name keeps the binding purely positional.
            cmd_m9.Parameters.Append(cmd_m9.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto_m9)), texto_m9))
        Next
        cmd_m9.Execute()
    End Sub

    ''' <summary>
    ''' Adds one row to eventos_reportados in db_app. This happens only when the schemata lookup
    ''' through Module1.base_ver finds that schema and carga_db returns True for cn1. The caller
    ''' supplies the event fields, but the three timestamp columns come from the clock at the moment
    ''' of the insert.
    ''' </summary>
    Private Function carga_db_app(ByVal codigo_CDB_m9 As String, ByVal descripcion_CDB_m9 As String, ByVal cuenta_CDB_m9 As String, ByVal nom_cuenta_CDB_m9 As String, ByVal num_part_CDB_m9 As String, ByVal particion_CDB_m9 As String, ByVal tipo_CDB_m9 As String) As Boolean
        Dim cn1 As New Connection
        Dim Rs As New Recordset
        Try
            ' The lookup only tests for existence: any row means db_app is present. An empty
            ' result skips the insert without logging anything.
            Rs.Open("select schema_name from schemata WHERE schema_name = 'db_app'", Module1.base_ver)
            If Not Rs.EOF Then
                ' cn1 is a new, unopened Connection, and carga_db is relied on to prepare it for
                ' db_app. When carga_db returns False, nothing is inserted and nothing is logged.
                If carga_db(cn1, "db_app") Then
                    ' Now is read once, so the date, the time and fecha_creacion are the same moment.
                    ' fecha_reporte uses yyyy-MM-dd, while fecha_creacion uses dd-MM-yyyy
                    ' HH:mm:ss, so the two date fields are in different orders.
                    Dim ahora_CDB_m9 As Date = Now.ToUniversalTime.ToLocalTime
                    ' The ten values bind in the same order as the column list, so codigo comes
                    ' first, tipo comes last, and the three formatted strings of ahora_CDB_m9 fill
                    ' fecha_reporte, hora_reporte and fecha_creacion.
                    ejecuta_sql_m9(cn1, "insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values (?,?,?,?,?,?,?,?,?,?)", codigo_CDB_m9, descripcion_CDB_m9, Format(ahora_CDB_m9, "yyyy-MM-dd"), Format(ahora_CDB_m9, "HH:mm:ss"), cuenta_CDB_m9, Format(ahora_CDB_m9, "dd-MM-yyyy HH:mm:ss"), nom_cuenta_CDB_m9, num_part_CDB_m9, particion_CDB_m9, tipo_CDB_m9)
                End If
            End If
            ' State 0 is the closed state, so Close runs only on an object that was actually
            ' opened, which avoids an error on a recordset or connection that never opened.
            If Not Rs Is Nothing Then
                If Rs.State > 0 Then
                    Rs.Close()
                End If
                Rs = Nothing
            End If
            If Not cn1 Is Nothing Then
                If cn1.State > 0 Then
                    cn1.Close()
                End If
                cn1 = Nothing
            End If
        Catch ex As Exception
            ' These are the same release steps as on the success path. They are repeated here
            ' because an exception from Open, carga_db or the insert skips the earlier copy.
            If Not Rs Is Nothing Then
                If Rs.State > 0 Then
                    Rs.Close()
                End If
                Rs = Nothing
            End If
            If Not cn1 Is Nothing Then
                If cn1.State > 0 Then
                    cn1.Close()
                End If
                cn1 = Nothing
            End If
            ' Err.Clear resets the legacy Err object so a stale error number does not linger. The
            ' message is logged together with the account, partition, code and description, and
            ' the function then returns normally.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.9 - verifica_single_sms_mail_notify - db_app" & cuenta_CDB_m9 & " - " & nom_cuenta_CDB_m9 & " num_part: " & num_part_CDB_m9 & " codigo: " & codigo_CDB_m9 & " particion:" & particion_CDB_m9 & " descrip: " & descripcion_CDB_m9)
        End Try
    End Function
    ''' <summary>
    ''' Queues one SMS row into sms_msj_&lt;port&gt;, where puerto_sms_msj_m9 picks both the table
    ''' and the settings that must be present. Ports 1 to 4 need the five fields ending in their
    ''' digit to be non-null and non-empty. Port 5 needs script1 to script3, port 6 needs script1_1,
    ''' and port 7 needs only the telefono flag. Any other port inserts nothing. The row's fecha and
    ''' hora come from fecha_mon and hora_mon, not from the clock.
    ''' </summary>
    Friend Function sms_msj(ByVal cuenta_sms_msj_m9 As String, ByVal nom_cuenta_sms_msj_m9 As String, ByVal particion_sms_msj_m9 As String, ByVal tipo_sms_msj_m9 As String, ByVal prioridad_sms_msj_m9 As String, ByVal codigo_sms_msj_m9 As String, ByVal descripcion_sms_msj_m9 As String, ByVal num_part_sms_msj_m9 As String, ByVal num_sms_sms_msj_m9 As String, ByVal puerto_sms_msj_m9 As String, ByVal urlmaps_sms_msj_m9 As String) As Boolean
        ' The port text goes into the table name unchanged, so port "3" writes to sms_msj_3.
        Dim tabla_telf_sms_msj_m9 As String = "sms_msj_" & puerto_sms_msj_m9
        Dim rs3 As New Recordset
        Try
            ' Only the first row of sms_conf is examined. If that table is empty, ports 1 to 6
            ' insert nothing, while port 7 is still handled by the second Try below.
            rs3.Open("select * from sms_conf", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If Not rs3.EOF Then
                ' puerto_sms_msj_m9 is a String compared with a number, so the comparison is
                ' numeric. "1" and "01" both pick this branch, although "01" names the table
                ' sms_msj_01. A non-numeric port makes the comparison throw, and the Catch logs
                ' it.
                If puerto_sms_msj_m9 = 1 Then 'sms_msj_1

                    ' Every nested check must pass before the insert runs. A field that is DBNull
                    ' or converts to an empty string ends the chain silently, with no log entry.
                    ' The outer pair and the first inner pair both test puerto1.
                    If Not IsDBNull(rs3.Fields("puerto1").Value) Then
                        If Not rs3.Fields("puerto1").Value.ToString = "" Then
                            'puerto1
                            If Not IsDBNull(rs3.Fields("puerto1").Value) Then
                                If Not rs3.Fields("puerto1").Value.ToString = "" Then
                                    'num_bits1
                                    If Not IsDBNull(rs3.Fields("num_bits1").Value) Then
                                        If Not rs3.Fields("num_bits1").Value.ToString = "" Then
                                            'pariedad1
                                            If Not IsDBNull(rs3.Fields("pariedad1").Value) Then
                                                If Not rs3.Fields("pariedad1").Value.ToString = "" Then
                                                    'velocidad1
                                                    If Not IsDBNull(rs3.Fields("velocidad1").Value) Then
                                                        If Not rs3.Fields("velocidad1").Value.ToString = "" Then
                                                            'bits1
                                                            If Not IsDBNull(rs3.Fields("bits1").Value) Then
                                                                If Not rs3.Fields("bits1").Value.ToString = "" Then
                                                                    ' Twelve values bind in column order.
                                                                    ' num_sms_sms_msj_m9 fills num_sms1, and whatever
                                                                    ' the module-level fecha_mon and hora_mon hold at
                                                                    ' call time fills fecha and hora.
                                                                    ejecuta_sql_m9(dbs, "insert into " & tabla_telf_sms_msj_m9 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m9, nom_cuenta_sms_msj_m9, particion_sms_msj_m9, tipo_sms_msj_m9, prioridad_sms_msj_m9, codigo_sms_msj_m9, descripcion_sms_msj_m9, num_part_sms_msj_m9, urlmaps_sms_msj_m9, num_sms_sms_msj_m9, fecha_mon, hora_mon)
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If


                ElseIf puerto_sms_msj_m9 = 2 Then 'sms_msj_2
                    ' Port 2 repeats the port 1 chain with the fields ending in 2. Only the table
                    ' name differs in the insert.
                    If Not IsDBNull(rs3.Fields("puerto2").Value) Then
                        If Not rs3.Fields("puerto2").Value.ToString = "" Then
                            'puerto2
                            If Not IsDBNull(rs3.Fields("puerto2").Value) Then
                                If Not rs3.Fields("puerto2").Value.ToString = "" Then
                                    'num_bits2
                                    If Not IsDBNull(rs3.Fields("num_bits2").Value) Then
                                        If Not rs3.Fields("num_bits2").Value.ToString = "" Then
                                            'pariedad2
                                            If Not IsDBNull(rs3.Fields("pariedad2").Value) Then
                                                If Not rs3.Fields("pariedad2").Value.ToString = "" Then
                                                    'velocidad2
                                                    If Not IsDBNull(rs3.Fields("velocidad2").Value) Then
                                                        If Not rs3.Fields("velocidad2").Value.ToString = "" Then
                                                            'bits2
                                                            If Not IsDBNull(rs3.Fields("bits2").Value) Then
                                                                If Not rs3.Fields("bits2").Value.ToString = "" Then
                                                                    ejecuta_sql_m9(dbs, "insert into " & tabla_telf_sms_msj_m9 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m9, nom_cuenta_sms_msj_m9, particion_sms_msj_m9, tipo_sms_msj_m9, prioridad_sms_msj_m9, codigo_sms_msj_m9, descripcion_sms_msj_m9, num_part_sms_msj_m9, urlmaps_sms_msj_m9, num_sms_sms_msj_m9, fecha_mon, hora_mon)
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If


                ElseIf puerto_sms_msj_m9 = 3 Then 'sms_msj_3
                    ' Port 3 follows the same chain, using the fields ending in 3.
                    If Not IsDBNull(rs3.Fields("puerto3").Value) Then
                        If Not rs3.Fields("puerto3").Value.ToString = "" Then
                            'puerto3
                            If Not IsDBNull(rs3.Fields("puerto3").Value) Then
                                If Not rs3.Fields("puerto3").Value.ToString = "" Then
                                    'num_bits3
                                    If Not IsDBNull(rs3.Fields("num_bits3").Value) Then
                                        If Not rs3.Fields("num_bits3").Value.ToString = "" Then
                                            'pariedad3
                                            If Not IsDBNull(rs3.Fields("pariedad3").Value) Then
                                                If Not rs3.Fields("pariedad3").Value.ToString = "" Then
                                                    'velocidad3
                                                    If Not IsDBNull(rs3.Fields("velocidad3").Value) Then
                                                        If Not rs3.Fields("velocidad3").Value.ToString = "" Then
                                                            'bits3
                                                            If Not IsDBNull(rs3.Fields("bits3").Value) Then
                                                                If Not rs3.Fields("bits3").Value.ToString = "" Then
                                                                    ejecuta_sql_m9(dbs, "insert into " & tabla_telf_sms_msj_m9 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m9, nom_cuenta_sms_msj_m9, particion_sms_msj_m9, tipo_sms_msj_m9, prioridad_sms_msj_m9, codigo_sms_msj_m9, descripcion_sms_msj_m9, num_part_sms_msj_m9, urlmaps_sms_msj_m9, num_sms_sms_msj_m9, fecha_mon, hora_mon)
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If


                ElseIf puerto_sms_msj_m9 = 4 Then 'sms_msj_4
                    ' Port 4 follows the same chain, using the fields ending in 4.
                    If Not IsDBNull(rs3.Fields("puerto4").Value) Then
                        If Not rs3.Fields("puerto4").Value.ToString = "" Then
                            'puerto4
                            If Not IsDBNull(rs3.Fields("puerto4").Value) Then
                                If Not rs3.Fields("puerto4").Value.ToString = "" Then
                                    'num_bits4
                                    If Not IsDBNull(rs3.Fields("num_bits4").Value) Then
                                        If Not rs3.Fields("num_bits4").Value.ToString = "" Then
                                            'pariedad4
                                            If Not IsDBNull(rs3.Fields("pariedad4").Value) Then
                                                If Not rs3.Fields("pariedad4").Value.ToString = "" Then
                                                    'velocidad4
                                                    If Not IsDBNull(rs3.Fields("velocidad4").Value) Then
                                                        If Not rs3.Fields("velocidad4").Value.ToString = "" Then
                                                            'bits4
                                                            If Not IsDBNull(rs3.Fields("bits4").Value) Then
                                                                If Not rs3.Fields("bits4").Value.ToString = "" Then
                                                                    ejecuta_sql_m9(dbs, "insert into " & tabla_telf_sms_msj_m9 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m9, nom_cuenta_sms_msj_m9, particion_sms_msj_m9, tipo_sms_msj_m9, prioridad_sms_msj_m9, codigo_sms_msj_m9, descripcion_sms_msj_m9, num_part_sms_msj_m9, urlmaps_sms_msj_m9, num_sms_sms_msj_m9, fecha_mon, hora_mon)
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If


                ElseIf puerto_sms_msj_m9 = 5 Then 'sms_msj_5
                    ' Port 5 depends on three script fields instead of numbered port settings, and
                    ' all three must be non-null and non-empty.
                    If Not IsDBNull(rs3.Fields("script1").Value) Then
                        If Not rs3.Fields("script1").Value.ToString = "" Then
                            If Not IsDBNull(rs3.Fields("script2").Value) Then
                                If Not rs3.Fields("script2").Value.ToString = "" Then
                                    If Not IsDBNull(rs3.Fields("script3").Value) Then
                                        If Not rs3.Fields("script3").Value.ToString = "" Then
                                            ejecuta_sql_m9(dbs, "insert into " & tabla_telf_sms_msj_m9 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m9, nom_cuenta_sms_msj_m9, particion_sms_msj_m9, tipo_sms_msj_m9, prioridad_sms_msj_m9, codigo_sms_msj_m9, descripcion_sms_msj_m9, num_part_sms_msj_m9, urlmaps_sms_msj_m9, num_sms_sms_msj_m9, fecha_mon, hora_mon)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf puerto_sms_msj_m9 = 6 Then 'sms_msj_6
                    ' Port 6 needs only script1_1 to be filled in.
                    If Not IsDBNull(rs3.Fields("script1_1").Value) Then
                        If Not rs3.Fields("script1_1").Value.ToString = "" Then
                            ejecuta_sql_m9(dbs, "insert into " & tabla_telf_sms_msj_m9 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m9, nom_cuenta_sms_msj_m9, particion_sms_msj_m9, tipo_sms_msj_m9, prioridad_sms_msj_m9, codigo_sms_msj_m9, descripcion_sms_msj_m9, num_part_sms_msj_m9, urlmaps_sms_msj_m9, num_sms_sms_msj_m9, fecha_mon, hora_mon)
                        End If
                    End If

                End If
            End If
            ' This runs only when no exception occurred. On failure, the Catch closes rs3 instead,
            ' checking State first because Open itself may have been what failed.
            rs3.Close()
            rs3 = Nothing
        Catch ex As Exception
            If rs3 IsNot Nothing AndAlso rs3.State > 0 Then rs3.Close()
            Err.Clear()
            ' The error is logged and the function carries on into the port 7 block, so one
            ' failure does not stop the rest.
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - sms_msj-1 al 6" & cuenta_sms_msj_m9 & " - " & nom_cuenta_sms_msj_m9 & " num_part: " & num_part_sms_msj_m9 & " codigo: " & codigo_sms_msj_m9 & " particion:" & particion_sms_msj_m9 & " descrip: " & descripcion_sms_msj_m9)
        End Try
        ' Port 7 is handled in its own Try, after and apart from the sms_conf read, so it still
        ' inserts when sms_conf is empty or could not be read.
        Try
            If puerto_sms_msj_m9 = 7 Then 'sms_msj_7
                ' telefono is a module-level flag. When it is false, port 7 inserts nothing and
                ' logs nothing.
                If telefono Then
                    ejecuta_sql_m9(dbs, "insert into " & tabla_telf_sms_msj_m9 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m9, nom_cuenta_sms_msj_m9, particion_sms_msj_m9, tipo_sms_msj_m9, prioridad_sms_msj_m9, codigo_sms_msj_m9, descripcion_sms_msj_m9, num_part_sms_msj_m9, urlmaps_sms_msj_m9, num_sms_sms_msj_m9, fecha_mon, hora_mon)
                End If
            End If
        Catch ex As Exception
            ' Failures in the port 7 insert get their own log label, which separates them from
            ' failures on ports 1 to 6.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - sms_msj 7" & cuenta_sms_msj_m9 & " - " & nom_cuenta_sms_msj_m9 & " num_part: " & num_part_sms_msj_m9 & " codigo: " & codigo_sms_msj_m9 & " particion:" & particion_sms_msj_m9 & " descrip: " & descripcion_sms_msj_m9)
        End Try

    End Function

    ''' <summary>
    ''' Returns True when every character of us_zn_m9 passes IsNumeric on its own and the string's
    ''' value equals bus_uszn_m9. For example, "012" against 12 gives Val 12 and True, while "1a"
    ''' stops at "a" and gives False. An empty string skips the loop and Val gives 0, so it matches
    ''' only 0.
    ''' </summary>
    Private Function us_zn1_id(ByVal bus_uszn_m9 As Integer, ByVal us_zn_m9 As String) As Boolean
        Try
            For i_us_zn_m9 = 1 To Len(us_zn_m9)
                If Not IsNumeric(Mid(us_zn_m9, i_us_zn_m9, 1)) Then
                    Return False
                End If
            Next i_us_zn_m9
            ' Val of a long digit string can exceed the Integer range, as "99999999999" does. The
            ' assignment then throws and the Catch returns False.
            Dim us_zn_m9_int As Integer = Val(us_zn_m9)
            ' bus_uszn_m9 is already an Integer, so Val turns it into text and back without
            ' changing its value. The test below then compares the Integer with this Double.
            Dim bus_uszn_m9_int As Double = Val(bus_uszn_m9)
            If us_zn_m9_int = bus_uszn_m9_int Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function


End Module
