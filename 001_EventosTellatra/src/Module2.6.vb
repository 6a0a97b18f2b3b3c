Partial Module Module2
    ''' <summary>
    ''' Records one reported alarm event in the eventos_reportados table of the db_app schema,
    ''' stamped with the service's local date and time. It first asks the base_ver connection
    ''' whether that schema exists. When it does not, it returns without inserting or logging
    ''' anything. Every failure, whether from the schema query, carga_db or the insert, is caught
    ''' and sent to errors_log with the account, partition and code, so the caller never sees an
    ''' exception from here.
    ''' </summary>
    Private Function carga_db_app(ByVal codigo_CDB_m0 As String, ByVal descripcion_CDB_m0 As String, ByVal cuenta_CDB_m0 As String, ByVal nom_cuenta_CDB_m0 As String, ByVal num_part_CDB_m0 As String, ByVal particion_CDB_m0 As String, ByVal tipo_CDB_m0 As String) As Boolean
        Dim scnn As New ADODB.Connection
        Dim sdts As New ADODB.Recordset
        Try
            ' The query looks in the schemata listing for a schema named exactly db_app. An empty
            ' result means the event is simply skipped here.
            sdts.Open("select schema_name from schemata WHERE schema_name = 'db_app'", base_ver)
            If Not sdts.EOF Then
                ' carga_db receives the new, unopened connection object and the schema name, and
                ' the insert runs only when it reports True. The ten values passed below fill the
                ' placeholders strictly by position, with the date as yyyy-MM-dd, the time as
                ' HH:mm:ss and fecha_creacion as yyyy-MM-dd HH:mm:ss.
                If carga_db(scnn, "db_app") = True Then
                    'carga todos los eventos en tabla eventos reportados, 
                    'la tabla eventos reportados para la db_app se vacia constantemente en la consulta de estados de alarma db_universal,
                    Dim ahora_CDB_m0 As Date = Now.ToUniversalTime.ToLocalTime
                    ejecuta_insert(scnn, "insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values (?,?,?,?,?,?,?,?,?,?)", codigo_CDB_m0, descripcion_CDB_m0, Format(ahora_CDB_m0, "yyyy-MM-dd"), Format(ahora_CDB_m0, "HH:mm:ss"), cuenta_CDB_m0, Format(ahora_CDB_m0, "yyyy-MM-dd HH:mm:ss"), nom_cuenta_CDB_m0, num_part_CDB_m0, particion_CDB_m0, tipo_CDB_m0)
                End If
            End If
            ' A State above zero means the object is still open. In a single-line If, the
            ' statements after the colon belong to the same condition, so the variable is cleared
            ' only when a close actually happened. The handler below repeats this, so both paths
            ' release what they opened.
            If sdts Is Nothing = False Then If sdts.State > 0 Then sdts.Close() : sdts = Nothing
            If scnn Is Nothing = False Then If scnn.State > 0 Then scnn.Close() : scnn = Nothing
        Catch ex As Exception
            'error al insertar en tabla eventos reportados db:app, seccion, codigos tipo panico, o robo, no existe la tabla en db grabado (reportado)
            If sdts Is Nothing = False Then If sdts.State > 0 Then sdts.Close() : sdts = Nothing
            If scnn Is Nothing = False Then If scnn.State > 0 Then scnn.Close() : scnn = Nothing
            ' Err.Clear resets the legacy VB error object so a stale error number from this
            ' failure is not seen by later code that checks Err.
            Err.Clear()
            ' The log context carries the account, account name, partition number, code, partition
            ' and description so a failed event can be matched to its source.
            errors_log(ex.Message, "Servidor - Module2.0 - verifica_single_sms_mail_notify - db_app" & cuenta_CDB_m0 & " - " & nom_cuenta_CDB_m0 & " num_part: " & num_part_CDB_m0 & " codigo: " & codigo_CDB_m0 & " particion:" & particion_CDB_m0 & " descrip: " & descripcion_CDB_m0)
        End Try
    End Function
    ''' <summary>
    ''' Builds and runs a parameterized ADO text command on the given connection, appending one
    ''' input varchar parameter per value in the order received. ADO binds them to the ?
    ''' placeholders by position, so the value list must follow the column list exactly. Nothing is
    ''' caught here: a failed Execute raises to the caller, which logs it.
    ''' </summary>
    Private Sub ejecuta_insert(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As String)
        'ejecuta la sentencia con parametros en lugar de concatenar los valores
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As String In valores
            ' A Nothing value is stored as an empty string rather than as a database null.
            Dim texto As String = If(valor, "")
            ' Parameters are unnamed and sized to the text length plus one. An empty value still
            ' gets a size of 1, and "abc" gets 4. Because each parameter is sized to its own
            ' value, a long description is not cut to a fixed width.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Len(texto) + 1, texto))
        Next
        ' Each call builds its own command and parameter list, so nothing carries over between
        ' inserts.
        cmd.Execute()
    End Sub
    ''' <summary>
    ''' Queues one notification row in the table for the requested channel, but only when that
    ''' channel's settings in sms_conf are complete. Ports 1 to 4 need all five serial settings for
    ''' that port, port 5 needs script1 through script3, port 6 needs script1_1, and port 7 ignores
    ''' sms_conf and depends only on the telefono flag. An incomplete configuration or an unknown
    ''' port leaves the table untouched without logging. Database errors are caught and logged,
    ''' never raised.
    ''' </summary>
    Friend Function sms_msj(ByVal cuenta_sms_msj_m0 As String, ByVal nom_cuenta_sms_msj_m0 As String, ByVal particion_sms_msj_m0 As String, ByVal tipo_sms_msj_m0 As String, ByVal prioridad_sms_msj_m0 As String, ByVal codigo_sms_msj_m0 As String, ByVal descripcion_sms_msj_m0 As String, ByVal num_part_sms_msj_m0 As String, ByVal num_sms_sms_msj_m0 As String, ByVal puerto_sms_msj_m0 As String, ByVal urlmaps_sms_msj_m0 As String) As Boolean
        'almacena eventos para el alista de envio de sms
        Dim tabla_sms As String = "sms_msj_" & puerto_sms_msj_m0
        ' The destination table follows the port, so port 3 writes to sms_msj_3. The placeholder
        ' order puts url before num_sms1, the reverse of this method's parameter order, so every
        ' call below passes urlmaps ahead of num_sms. fecha_mon and hora_mon fill the last two
        ' columns.
        Dim sql_sms As String = "insert into " & tabla_sms & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)"
        Dim sdts As New ADODB.Recordset
        Try
            ' Only the first row of sms_conf is read, so the configuration is expected to live in
            ' a single row. An empty table means no port 1 to 6 message is queued.
            sdts.Open("select * from sms_conf", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not sdts.EOF Then
                ' The port arrives as a string, and comparing it with a number converts it. A
                ' value that is not numeric raises an exception, which the handler below logs. A
                ' number outside 1 to 6 matches no branch here.
                If puerto_sms_msj_m0 = 1 Then
                    If Not IsDBNull(sdts.Fields("puerto1").Value) Then
                        If Not sdts.Fields("puerto1").Value.ToString = "" Then
                            If Not IsDBNull(sdts.Fields("puerto1").Value) Then
                                If Not sdts.Fields("puerto1").Value.ToString = "" Then
                                    ' For a serial port, each of the number of bits, parity, speed
                                    ' and bits columns must be both non-null and non-empty. A
                                    ' single blank field blocks the insert for that port.
                                    If Not IsDBNull(sdts.Fields("num_bits1").Value) Then
                                        If Not sdts.Fields("num_bits1").Value.ToString = "" Then
                                            If Not IsDBNull(sdts.Fields("pariedad1").Value) Then
                                                If Not sdts.Fields("pariedad1").Value.ToString = "" Then
                                                    If Not IsDBNull(sdts.Fields("velocidad1").Value) Then
                                                        If Not sdts.Fields("velocidad1").Value.ToString = "" Then
                                                            If Not IsDBNull(sdts.Fields("bits1").Value) Then
                                                                If Not sdts.Fields("bits1").Value.ToString = "" Then
                                                                    ' The insert runs on the dbs connection, the same
                                                                    ' one the configuration was read from.
                                                                    ejecuta_insert(dbs, sql_sms, cuenta_sms_msj_m0, nom_cuenta_sms_msj_m0, particion_sms_msj_m0, tipo_sms_msj_m0, prioridad_sms_msj_m0, codigo_sms_msj_m0, descripcion_sms_msj_m0, num_part_sms_msj_m0, urlmaps_sms_msj_m0, num_sms_sms_msj_m0, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m0 = 2 Then
                    ' The same completeness rule as port 1 applies, checked against the columns
                    ' ending in 2.
                    If Not IsDBNull(sdts.Fields("puerto2").Value) Then
                        If Not sdts.Fields("puerto2").Value.ToString = "" Then
                            If Not IsDBNull(sdts.Fields("puerto2").Value) Then
                                If Not sdts.Fields("puerto2").Value.ToString = "" Then
                                    If Not IsDBNull(sdts.Fields("num_bits2").Value) Then
                                        If Not sdts.Fields("num_bits2").Value.ToString = "" Then
                                            If Not IsDBNull(sdts.Fields("pariedad2").Value) Then
                                                If Not sdts.Fields("pariedad2").Value.ToString = "" Then
                                                    If Not IsDBNull(sdts.Fields("velocidad2").Value) Then
                                                        If Not sdts.Fields("velocidad2").Value.ToString = "" Then
                                                            If Not IsDBNull(sdts.Fields("bits2").Value) Then
                                                                If Not sdts.Fields("bits2").Value.ToString = "" Then
                                                                    ejecuta_insert(dbs, sql_sms, cuenta_sms_msj_m0, nom_cuenta_sms_msj_m0, particion_sms_msj_m0, tipo_sms_msj_m0, prioridad_sms_msj_m0, codigo_sms_msj_m0, descripcion_sms_msj_m0, num_part_sms_msj_m0, urlmaps_sms_msj_m0, num_sms_sms_msj_m0, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m0 = 3 Then
                    ' The same completeness rule applies, checked against the columns ending in 3.
                    If Not IsDBNull(sdts.Fields("puerto3").Value) Then
                        If Not sdts.Fields("puerto3").Value.ToString = "" Then
                            If Not IsDBNull(sdts.Fields("puerto3").Value) Then
                                If Not sdts.Fields("puerto3").Value.ToString = "" Then
                                    If Not IsDBNull(sdts.Fields("num_bits3").Value) Then
                                        If Not sdts.Fields("num_bits3").Value.ToString = "" Then
                                            If Not IsDBNull(sdts.Fields("pariedad3").Value) Then
                                                If Not sdts.Fields("pariedad3").Value.ToString = "" Then
                                                    If Not IsDBNull(sdts.Fields("velocidad3").Value) Then
                                                        If Not sdts.Fields("velocidad3").Value.ToString = "" Then
                                                            If Not IsDBNull(sdts.Fields("bits3").Value) Then
                                                                If Not sdts.Fields("bits3").Value.ToString = "" Then
                                                                    ejecuta_insert(dbs, sql_sms, cuenta_sms_msj_m0, nom_cuenta_sms_msj_m0, particion_sms_msj_m0, tipo_sms_msj_m0, prioridad_sms_msj_m0, codigo_sms_msj_m0, descripcion_sms_msj_m0, num_part_sms_msj_m0, urlmaps_sms_msj_m0, num_sms_sms_msj_m0, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m0 = 4 Then
                    ' The same completeness rule applies, checked against the columns ending in 4.
                    If Not IsDBNull(sdts.Fields("puerto4").Value) Then
                        If Not sdts.Fields("puerto4").Value.ToString = "" Then
                            If Not IsDBNull(sdts.Fields("puerto4").Value) Then
                                If Not sdts.Fields("puerto4").Value.ToString = "" Then
                                    If Not IsDBNull(sdts.Fields("num_bits4").Value) Then
                                        If Not sdts.Fields("num_bits4").Value.ToString = "" Then
                                            If Not IsDBNull(sdts.Fields("pariedad4").Value) Then
                                                If Not sdts.Fields("pariedad4").Value.ToString = "" Then
                                                    If Not IsDBNull(sdts.Fields("velocidad4").Value) Then
                                                        If Not sdts.Fields("velocidad4").Value.ToString = "" Then
                                                            If Not IsDBNull(sdts.Fields("bits4").Value) Then
                                                                If Not sdts.Fields("bits4").Value.ToString = "" Then
                                                                    ejecuta_insert(dbs, sql_sms, cuenta_sms_msj_m0, nom_cuenta_sms_msj_m0, particion_sms_msj_m0, tipo_sms_msj_m0, prioridad_sms_msj_m0, codigo_sms_msj_m0, descripcion_sms_msj_m0, num_part_sms_msj_m0, urlmaps_sms_msj_m0, num_sms_sms_msj_m0, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m0 = 5 Then
                    ' Port 5 requires all three script columns to be filled before a message is
                    ' queued for it.
                    If Not IsDBNull(sdts.Fields("script1").Value) Then
                        If Not sdts.Fields("script1").Value.ToString = "" Then
                            If Not IsDBNull(sdts.Fields("script2").Value) Then
                                If Not sdts.Fields("script2").Value.ToString = "" Then
                                    If Not IsDBNull(sdts.Fields("script3").Value) Then
                                        If Not sdts.Fields("script3").Value.ToString = "" Then
                                            ejecuta_insert(dbs, sql_sms, cuenta_sms_msj_m0, nom_cuenta_sms_msj_m0, particion_sms_msj_m0, tipo_sms_msj_m0, prioridad_sms_msj_m0, codigo_sms_msj_m0, descripcion_sms_msj_m0, num_part_sms_msj_m0, urlmaps_sms_msj_m0, num_sms_sms_msj_m0, fecha_mon, hora_mon)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf puerto_sms_msj_m0 = 6 Then 'para ruteador
                    ' The router channel depends on script1_1 alone.
                    If Not IsDBNull(sdts.Fields("script1_1").Value) Then
                        If Not sdts.Fields("script1_1").Value.ToString = "" Then
                            ejecuta_insert(dbs, sql_sms, cuenta_sms_msj_m0, nom_cuenta_sms_msj_m0, particion_sms_msj_m0, tipo_sms_msj_m0, prioridad_sms_msj_m0, codigo_sms_msj_m0, descripcion_sms_msj_m0, num_part_sms_msj_m0, urlmaps_sms_msj_m0, num_sms_sms_msj_m0, fecha_mon, hora_mon)
                        End If
                    End If
                End If
            End If
            ' The configuration recordset is released before the phone case, which does not read
            ' it.
            sdts.Close() : sdts = Nothing
        Catch ex As Exception
            'error al insertar en tabla sms o mail, seccion, codigos tipo sms o mail, no existe la tabla en db grabado (reportado)
            If sdts Is Nothing = False Then If sdts.State > 0 Then sdts.Close() : sdts = Nothing
            Err.Clear()
            ' Any failure in the configuration read or in the insert for ports 1 to 6 ends up here
            ' and is logged with the event's identifying fields. The method then continues to the
            ' phone check.
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - sms_msj-1 al 6" & cuenta_sms_msj_m0 & " - " & nom_cuenta_sms_msj_m0 & " num_part: " & num_part_sms_msj_m0 & " codigo: " & codigo_sms_msj_m0 & " particion:" & particion_sms_msj_m0 & " descrip: " & descripcion_sms_msj_m0)
        End Try
        ' The phone case sits in its own Try, so it still runs when reading sms_conf or inserting
        ' for another port has failed above.
        Try
            If puerto_sms_msj_m0 = 7 Then 'para telefono
                ' telefono is not declared in this method. When it is False, a port 7 event is
                ' dropped without logging.
                If telefono = True Then 'verificar si el servicio tiene la capacidad de llamadas (informacion de modem)
                    ejecuta_insert(dbs, sql_sms, cuenta_sms_msj_m0, nom_cuenta_sms_msj_m0, particion_sms_msj_m0, tipo_sms_msj_m0, prioridad_sms_msj_m0, codigo_sms_msj_m0, descripcion_sms_msj_m0, num_part_sms_msj_m0, urlmaps_sms_msj_m0, num_sms_sms_msj_m0, fecha_mon, hora_mon)
                End If
            End If
        Catch ex As Exception
            'error al insertar en tabla sms o mail, seccion, codigos tipo sms o mail, no existe la tabla en db grabado (reportado)
            Err.Clear()
            ' Phone-case failures are logged with their own tag, so they can be told apart from
            ' the ports 1 to 6 failures.
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - sms_msj 7" & cuenta_sms_msj_m0 & " - " & nom_cuenta_sms_msj_m0 & " num_part: " & num_part_sms_msj_m0 & " codigo: " & codigo_sms_msj_m0 & " particion:" & particion_sms_msj_m0 & " descrip: " & descripcion_sms_msj_m0)
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when us_zn_m0 consists entirely of digits and its numeric value equals
    ''' bus_uszn_m0. For example, "012" against 12 is True because leading zeros vanish in the
    ''' conversion, and "12a" fails on its third character. An empty string skips the loop and
    ''' converts to 0, so it matches only 0. Any exception returns False instead of propagating.
    ''' </summary>
    Private Function us_zn1_id(ByVal bus_uszn_m0 As Integer, ByVal us_zn_m0 As String) As Boolean
        'verifica pcc
        Try
            Dim num_m0 As Integer
            For num_m0 = 1 To Len(us_zn_m0)
                ' Mid is one-based, so positions run from 1 to the length. Each character is
                ' tested on its own, so any character that is not numeric by itself rejects the
                ' whole string.
                If IsNumeric(Mid(us_zn_m0, num_m0, 1)) = False Then
                    Return False
                End If
            Next
            ' Val parses the digit string as a Double and CInt narrows it, which overflows for
            ' values above Integer.MaxValue, such as "3000000000", and lands in the handler. Val
            ' on the integer argument gives the same number back, so the comparison is numeric,
            ' not textual.
            If CInt(Val(us_zn_m0)) = Val(bus_uszn_m0) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Returning False on any error means callers need no exception handling of their own
            ' around this check.
            Return False
        End Try
    End Function
End Module
