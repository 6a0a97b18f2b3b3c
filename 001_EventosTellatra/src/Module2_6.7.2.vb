' Records alarm events as rows in database tables, either an event log in the db_app schema or a
' per-port outgoing SMS queue. carga_db_app and sms_msj each decide whether the target is usable,
' then pass an INSERT with positional ? placeholders and the values in matching order to
' ejecuta_insert, which binds them as text and runs the statement. Errors are caught, cleared and
' written through errors_log with the event fields, so callers never see an exception. us_zn1_id
' is a standalone check that a digit-only string equals a given number.
Partial Module Module2_6
    ''' <summary>
    ''' Writes one row to eventos_reportados, but only after the db_app schema is confirmed to exist
    ''' on base_ver and carga_db has prepared the local connection.
    ''' </summary>
    Private Function carga_db_app(ByVal codigo_CDB_m6 As String, ByVal descripcion_CDB_m6 As String, ByVal cuenta_CDB_m6 As String, ByVal nom_cuenta_CDB_m6 As String, ByVal num_part_CDB_m6 As String, ByVal particion_CDB_m6 As String, ByVal tipo_CDB_m6 As String) As Boolean
        Dim cmd As New ADODB.Connection
        Dim rs As New ADODB.Recordset
        Try
            ' The schemata query on base_ver decides whether to go further; an empty result skips
            ' the insert with no log entry.
            rs.Open("select schema_name from schemata WHERE schema_name = 'db_app'", base_ver)
            If rs.EOF = False Then
                ' The insert is attempted only when carga_db returns True for the connection
                ' object created above.
                If carga_db(cmd, "db_app") Then
                    ' The round trip through UTC and back yields the current local time, which is
                    ' taken once so that all three formatted columns describe the same instant.
                    Dim ahora_CDB_m6 As Date = Now.ToUniversalTime.ToLocalTime
                    ' The date is stored as "yyyy-MM-dd" and the time as "HH:mm:ss" in separate
                    ' columns, and fecha_creacion holds both as "dd-MM-yyyy HH:mm:ss"; the ten
                    ' values follow the column order of the statement.
                    ejecuta_insert(cmd, "insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values (?,?,?,?,?,?,?,?,?,?)", codigo_CDB_m6, descripcion_CDB_m6, Format(ahora_CDB_m6, "yyyy-MM-dd"), Format(ahora_CDB_m6, "HH:mm:ss"), cuenta_CDB_m6, Format(ahora_CDB_m6, "dd-MM-yyyy HH:mm:ss"), nom_cuenta_CDB_m6, num_part_CDB_m6, particion_CDB_m6, tipo_CDB_m6)
                End If
            End If
            ' The recordset and connection are closed only when their State is non-zero (open), so
            ' a connection that carga_db never opened is not closed.
            If rs IsNot Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If
            If cmd IsNot Nothing Then
                If cmd.State > 0 Then cmd.Close()
                cmd = Nothing
            End If
        Catch ex As Exception
            If rs IsNot Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If
            If cmd IsNot Nothing Then
                If cmd.State > 0 Then cmd.Close()
                cmd = Nothing
            End If
            ' The catch repeats the same cleanup so that a failed query or insert still releases
            ' both ADO objects before the error and event fields are logged.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.6 - verifica_single_sms_mail_notify - db_app" & cuenta_CDB_m6 & " - " & nom_cuenta_CDB_m6 & " num_part: " & num_part_CDB_m6 & " codigo: " & codigo_CDB_m6 & " particion:" & particion_CDB_m6 & " descrip: " & descripcion_CDB_m6)
        End Try
    End Function
    ''' <summary>
    ''' Queues an SMS row in the table for the given port, but only when sms_conf holds the settings
    ''' that port needs; port 7 depends instead on the telefono flag.
    ''' </summary>
    Friend Function sms_msj(ByVal cuenta_sms_msj_m6 As String, ByVal nom_cuenta_sms_msj_m6 As String, ByVal particion_sms_msj_m6 As String, ByVal tipo_sms_msj_m6 As String, ByVal prioridad_sms_msj_m6 As String, ByVal codigo_sms_msj_m6 As String, ByVal descripcion_sms_msj_m6 As String, ByVal num_part_sms_msj_m6 As String, ByVal num_sms_sms_msj_m6 As String, ByVal puerto_sms_msj_m6 As String, ByVal urlmaps_sms_msj_m6 As String) As Boolean
        ' The port text is appended as given, so port "3" targets table sms_msj_3.
        Dim name_bd_sms = "sms_msj_" & puerto_sms_msj_m6
        Dim rs As New ADODB.Recordset
        Try
            ' Only the first row of sms_conf is examined; if the table is empty, ports 1 to 6
            ' insert nothing.
            rs.Open("select * from sms_conf", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                ' The port string is compared numerically, so "01" selects this branch while the
                ' table name stays sms_msj_01; non-numeric text throws here and is logged by the
                ' catch below.
                If puerto_sms_msj_m6 = 1 Then
                    ' Ports 1 to 4 need every serial setting of their own numbered set (port,
                    ' bits, parity, speed, stop bits) to be non-null and non-empty; any gap skips
                    ' the insert silently.
                    If Not IsDBNull(rs.Fields("puerto1").Value) AndAlso rs.Fields("puerto1").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("puerto1").Value) AndAlso rs.Fields("puerto1").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("num_bits1").Value) AndAlso rs.Fields("num_bits1").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("pariedad1").Value) AndAlso rs.Fields("pariedad1").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("velocidad1").Value) AndAlso rs.Fields("velocidad1").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("bits1").Value) AndAlso rs.Fields("bits1").Value.ToString <> "" Then
                        ejecuta_insert(dbs, "insert into " & name_bd_sms & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m6, nom_cuenta_sms_msj_m6, particion_sms_msj_m6, tipo_sms_msj_m6, prioridad_sms_msj_m6, codigo_sms_msj_m6, descripcion_sms_msj_m6, num_part_sms_msj_m6, urlmaps_sms_msj_m6, num_sms_sms_msj_m6, fecha_mon, hora_mon)
                    End If
                ElseIf puerto_sms_msj_m6 = 2 Then
                    If Not IsDBNull(rs.Fields("puerto2").Value) AndAlso rs.Fields("puerto2").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("puerto2").Value) AndAlso rs.Fields("puerto2").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("num_bits2").Value) AndAlso rs.Fields("num_bits2").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("pariedad2").Value) AndAlso rs.Fields("pariedad2").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("velocidad2").Value) AndAlso rs.Fields("velocidad2").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("bits2").Value) AndAlso rs.Fields("bits2").Value.ToString <> "" Then
                        ejecuta_insert(dbs, "insert into " & name_bd_sms & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m6, nom_cuenta_sms_msj_m6, particion_sms_msj_m6, tipo_sms_msj_m6, prioridad_sms_msj_m6, codigo_sms_msj_m6, descripcion_sms_msj_m6, num_part_sms_msj_m6, urlmaps_sms_msj_m6, num_sms_sms_msj_m6, fecha_mon, hora_mon)
                    End If
                ElseIf puerto_sms_msj_m6 = 3 Then
                    If Not IsDBNull(rs.Fields("puerto3").Value) AndAlso rs.Fields("puerto3").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("puerto3").Value) AndAlso rs.Fields("puerto3").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("num_bits3").Value) AndAlso rs.Fields("num_bits3").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("pariedad3").Value) AndAlso rs.Fields("pariedad3").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("velocidad3").Value) AndAlso rs.Fields("velocidad3").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("bits3").Value) AndAlso rs.Fields("bits3").Value.ToString <> "" Then
                        ejecuta_insert(dbs, "insert into " & name_bd_sms & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m6, nom_cuenta_sms_msj_m6, particion_sms_msj_m6, tipo_sms_msj_m6, prioridad_sms_msj_m6, codigo_sms_msj_m6, descripcion_sms_msj_m6, num_part_sms_msj_m6, urlmaps_sms_msj_m6, num_sms_sms_msj_m6, fecha_mon, hora_mon)
                    End If
                ElseIf puerto_sms_msj_m6 = 4 Then
                    If Not IsDBNull(rs.Fields("puerto4").Value) AndAlso rs.Fields("puerto4").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("puerto4").Value) AndAlso rs.Fields("puerto4").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("num_bits4").Value) AndAlso rs.Fields("num_bits4").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("pariedad4").Value) AndAlso rs.Fields("pariedad4").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("velocidad4").Value) AndAlso rs.Fields("velocidad4").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("bits4").Value) AndAlso rs.Fields("bits4").Value.ToString <> "" Then
                        ejecuta_insert(dbs, "insert into " & name_bd_sms & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m6, nom_cuenta_sms_msj_m6, particion_sms_msj_m6, tipo_sms_msj_m6, prioridad_sms_msj_m6, codigo_sms_msj_m6, descripcion_sms_msj_m6, num_part_sms_msj_m6, urlmaps_sms_msj_m6, num_sms_sms_msj_m6, fecha_mon, hora_mon)
                    End If
                ElseIf puerto_sms_msj_m6 = 5 Then
                    ' Port 5 requires all three script fields, script1 to script3, to be filled.
                    If Not IsDBNull(rs.Fields("script1").Value) AndAlso rs.Fields("script1").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("script2").Value) AndAlso rs.Fields("script2").Value.ToString <> "" AndAlso Not IsDBNull(rs.Fields("script3").Value) AndAlso rs.Fields("script3").Value.ToString <> "" Then
                        ejecuta_insert(dbs, "insert into " & name_bd_sms & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m6, nom_cuenta_sms_msj_m6, particion_sms_msj_m6, tipo_sms_msj_m6, prioridad_sms_msj_m6, codigo_sms_msj_m6, descripcion_sms_msj_m6, num_part_sms_msj_m6, urlmaps_sms_msj_m6, num_sms_sms_msj_m6, fecha_mon, hora_mon)
                    End If
                ElseIf puerto_sms_msj_m6 = 6 Then
                    ' Port 6 depends on the single field script1_1.
                    If Not IsDBNull(rs.Fields("script1_1").Value) AndAlso rs.Fields("script1_1").Value.ToString <> "" Then
                        ejecuta_insert(dbs, "insert into " & name_bd_sms & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m6, nom_cuenta_sms_msj_m6, particion_sms_msj_m6, tipo_sms_msj_m6, prioridad_sms_msj_m6, codigo_sms_msj_m6, descripcion_sms_msj_m6, num_part_sms_msj_m6, urlmaps_sms_msj_m6, num_sms_sms_msj_m6, fecha_mon, hora_mon)
                    End If
                End If
            End If
            ' Close is reached only on the success path; the catch handles an exception thrown
            ' part way through.
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            If rs IsNot Nothing AndAlso rs.State > 0 Then rs.Close()
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - sms_msj-1 al 6" & cuenta_sms_msj_m6 & " - " & nom_cuenta_sms_msj_m6 & " num_part: " & num_part_sms_msj_m6 & " codigo: " & codigo_sms_msj_m6 & " particion:" & particion_sms_msj_m6 & " descrip: " & descripcion_sms_msj_m6)
        End Try
        ' Port 7 runs in its own Try, so it is still attempted after sms_conf is empty, fails to
        ' load, or the earlier block throws.
        Try
            If puerto_sms_msj_m6 = 7 Then
                ' For port 7, the global telefono flag replaces the sms_conf check; fecha_mon and
                ' hora_mon are the shared date and time values used by every branch.
                If telefono Then
                    ejecuta_insert(dbs, "insert into " & name_bd_sms & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m6, nom_cuenta_sms_msj_m6, particion_sms_msj_m6, tipo_sms_msj_m6, prioridad_sms_msj_m6, codigo_sms_msj_m6, descripcion_sms_msj_m6, num_part_sms_msj_m6, urlmaps_sms_msj_m6, num_sms_sms_msj_m6, fecha_mon, hora_mon)
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - sms_msj 7" & cuenta_sms_msj_m6 & " - " & nom_cuenta_sms_msj_m6 & " num_part: " & num_part_sms_msj_m6 & " codigo: " & codigo_sms_msj_m6 & " particion:" & particion_sms_msj_m6 & " descrip: " & descripcion_sms_msj_m6)
        End Try
    End Function
    ''' <summary>
    ''' Runs a parameterised statement on the given connection, binding each value in order to the
    ''' next ? placeholder, so the count and order of values must match the SQL text.
    ''' </summary>
    Private Sub ejecuta_insert(ByVal conexion_m6 As ADODB.Connection, ByVal sql_m6 As String, ByVal ParamArray valores_m6() As String)
        Dim cmd_m6 As New ADODB.Command
        cmd_m6.ActiveConnection = conexion_m6
        cmd_m6.CommandText = sql_m6
        For Each valor_m6 As String In valores_m6
            ' A Nothing value is sent as an empty string.
            Dim texto_m6 As String = If(valor_m6, "")
            ' Each parameter is an input adVarChar sized to its text, with a minimum of 1 because
            ' ADO rejects a zero size for variable-length types; an empty string is bound with
            ' size 1.
            cmd_m6.Parameters.Append(cmd_m6.CreateParameter("", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto_m6)), texto_m6))
        Next
        ' Table names are joined into the SQL text before this call because placeholders can bind
        ' only values.
        cmd_m6.Execute()
    End Sub
    ''' <summary>
    ''' Returns True when us_zn_m6 is made only of characters that pass IsNumeric and its value
    ''' equals bus_uszn_m6; for example (5, "05") gives True and (5, "5a") gives False.
    ''' </summary>
    Private Function us_zn1_id(ByVal bus_uszn_m6 As Integer, ByVal us_zn_m6 As String) As Boolean
        Try
            ' Each character is tested on its own, so "12a" fails at the third character before
            ' any conversion.
            For i_uszn_m6 As Integer = 1 To Len(us_zn_m6)
                If IsNumeric(Mid(us_zn_m6, i_uszn_m6, 1)) = False Then
                    Return False
                End If
            Next
            ' An empty string skips the loop and Val gives 0, so it matches only when bus_uszn_m6
            ' is 0; too many digits overflow CInt and end in the catch.
            Dim s_uszn_m6 As Integer = CInt(Val(us_zn_m6))
            Dim sss_uszn_m6 As Double = Val(bus_uszn_m6)
            If s_uszn_m6 = sss_uszn_m6 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Any conversion failure, such as an overflow, is reported as no match rather than as
            ' an error.
            Return False
        End Try
    End Function
End Module
