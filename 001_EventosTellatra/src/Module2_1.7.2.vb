' Writes alarm events into database tables through ADODB and compares zone strings with numbers.
' carga_db_app first checks through base_ver that a schema named db_app exists. If it does, it
' opens its own connection with carga_db and inserts the event into eventos_reportados. sms_msj
' reads the sms_conf row from dbs and inserts the event into a table named sms_msj_ followed by
' the port. For ports 1 to 6 this needs that port's configuration fields to be filled in, and for
' port 7 it needs telefono to be True. Both route their inserts through ejecuta_sql, which binds
' every value as a positional text parameter. Errors are caught and passed to errors_log together
' with the event's fields, so callers never see an exception from these inserts.
Imports ADODB

Partial Module Module2_1

    ''' <summary>
    ''' Inserts one event row into db_app only when the schema check finds it. Failures in the
    ''' check, in the connection or in the insert are logged here and not rethrown.
    ''' </summary>
    Private Function carga_db_app(ByVal codigo_CDB_m1 As String, ByVal descripcion_CDB_m1 As String, ByVal cuenta_CDB_m1 As String, ByVal nom_cuenta_CDB_m1 As String, ByVal num_part_CDB_m1 As String, ByVal particion_CDB_m1 As String, ByVal tipo_CDB_m1 As String) As Boolean

        ' conexion is created unopened and is opened only inside carga_db. The State > 0 tests in
        ' the cleanup make sure a connection that never opened is not closed.
        Dim conexion As New ADODB.Connection
        Dim rsTemp_CDB As New ADODB.Recordset

        Try
            ' The schema name is a literal, so this query carries no caller data. base_ver is used
            ' as the active connection and must be able to see the schemata table.
            rsTemp_CDB.Open("select schema_name from schemata WHERE schema_name = 'db_app'", base_ver)
            ' EOF being False means at least one row matched, so the schema exists. If no row
            ' matches, nothing is inserted and nothing is logged.
            If rsTemp_CDB.EOF = False Then
                ' The insert runs only if carga_db opens conexion on db_app.
                ' ToUniversalTime().ToLocalTime gives local time again, and Now is read once for
                ' every field: fecha_reporte as yyyy-MM-dd, hora_reporte as HH:mm:ss, fecha_creacion as
                ' dd-MM-yyyy HH:mm:ss.
                Dim ahora_CDB_m1 As Date = Now.ToUniversalTime.ToLocalTime
                ' The ten values are bound in order to the ten placeholders, so their order must
                ' follow the column list. At 14:05:09, hora_reporte gets "14:05:09" and
                ' fecha_creacion ends in " 14:05:09". If carga_db returns False, the insert is
                ' skipped silently.
                If carga_db(conexion, "db_app") Then ejecuta_sql(conexion, "insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values (?,?,?,?,?,?,?,?,?,?)", codigo_CDB_m1, descripcion_CDB_m1, Format(ahora_CDB_m1, "yyyy-MM-dd"), Format(ahora_CDB_m1, "HH:mm:ss"), cuenta_CDB_m1, Format(ahora_CDB_m1, "dd-MM-yyyy HH:mm:ss"), nom_cuenta_CDB_m1, num_part_CDB_m1, particion_CDB_m1, tipo_CDB_m1)
            End If
            ' There is no Finally block, so this cleanup is repeated in the Catch. The recordset
            ' is closed before the connection it was read through.
            If Not rsTemp_CDB Is Nothing Then
                If rsTemp_CDB.State > 0 Then rsTemp_CDB.Close()
                rsTemp_CDB = Nothing
            End If
            If Not conexion Is Nothing Then
                If conexion.State > 0 Then conexion.Close()
                conexion = Nothing
            End If
        Catch ex As Exception
            If Not rsTemp_CDB Is Nothing Then
                If rsTemp_CDB.State > 0 Then rsTemp_CDB.Close()
                rsTemp_CDB = Nothing
            End If
            If Not conexion Is Nothing Then
                If conexion.State > 0 Then conexion.Close()
                conexion = Nothing
            End If
            ' The legacy Err object is reset so that no stale error is left behind. The exception
            ' itself is then written to the log.
            Err.Clear()
            ' The log context is the literal prefix followed by the account, name, zone, code,
            ' partition and description. This lets a failed insert be traced to its event.
            errors_log(ex.Message, "Servidor - Module2.1 - verifica_single_sms_mail_notify - db_app" & cuenta_CDB_m1 & " - " & nom_cuenta_CDB_m1 & " num_part: " & num_part_CDB_m1 & " codigo: " & codigo_CDB_m1 & " particion:" & particion_CDB_m1 & " descrip: " & descripcion_CDB_m1)
        End Try

    End Function

    ''' <summary>
    ''' The port arrives as a string and is compared with numbers, so VB converts it. A port that
    ''' isn't numeric throws InvalidCastException in both Try blocks, which gives two log entries. A
    ''' numeric port outside 1 to 7 inserts nothing and logs nothing.
    ''' </summary>
    Friend Function sms_msj(ByVal cuenta_sms_msj_m1 As String, ByVal nom_cuenta_sms_msj_m1 As String, ByVal particion_sms_msj_m1 As String, ByVal tipo_sms_msj_m1 As String, ByVal prioridad_sms_msj_m1 As String, ByVal codigo_sms_msj_m1 As String, ByVal descripcion_sms_msj_m1 As String, ByVal num_part_sms_msj_m1 As String, ByVal num_sms_sms_msj_m1 As String, ByVal puerto_sms_msj_m1 As String, ByVal urlmaps_sms_msj_m1 As String) As Boolean

        ' The target table is picked by concatenating the port text, so port "3" writes to
        ' sms_msj_3. Each port therefore needs its own table.
        Dim tbl As String = "sms_msj_" & puerto_sms_msj_m1
        Dim rsTemp_CDB As New ADODB.Recordset
        Try
            ' Only the first row of sms_conf is examined. If the table is empty, EOF is True and
            ' ports 1 to 6 insert nothing.
            rsTemp_CDB.Open("select * from sms_conf", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If rsTemp_CDB.EOF = False Then
                'verificacion nomero de puerto
                If puerto_sms_msj_m1 = 1 Then
                    ' For ports 1 to 4, the fields puerto, num_bits, pariedad, velocidad and bits
                    ' with that port's suffix must all be non-null and non-empty. A Null field and
                    ' an empty string both count as unset and block the insert.
                    If IsDBNull(rsTemp_CDB.Fields("puerto1").Value) = False Then
                        If rsTemp_CDB.Fields("puerto1").Value.ToString <> "" Then
                            If IsDBNull(rsTemp_CDB.Fields("puerto1").Value) = False Then
                                If rsTemp_CDB.Fields("puerto1").Value.ToString <> "" Then
                                    If IsDBNull(rsTemp_CDB.Fields("num_bits1").Value) = False Then
                                        If rsTemp_CDB.Fields("num_bits1").Value.ToString <> "" Then
                                            If IsDBNull(rsTemp_CDB.Fields("pariedad1").Value) = False Then
                                                If rsTemp_CDB.Fields("pariedad1").Value.ToString <> "" Then
                                                    If IsDBNull(rsTemp_CDB.Fields("velocidad1").Value) = False Then
                                                        If rsTemp_CDB.Fields("velocidad1").Value.ToString <> "" Then
                                                            If IsDBNull(rsTemp_CDB.Fields("bits1").Value) = False Then
                                                                If rsTemp_CDB.Fields("bits1").Value.ToString <> "" Then
                                                                    ' The twelve values match the twelve columns. The
                                                                    ' phone number goes to num_sms1 and the map URL to
                                                                    ' url. fecha and hora come from fecha_mon and
                                                                    ' hora_mon, which are not set here, so they hold
                                                                    ' whatever those values are at call time.
                                                                    ejecuta_sql(dbs, "insert into " & tbl & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m1, nom_cuenta_sms_msj_m1, particion_sms_msj_m1, tipo_sms_msj_m1, prioridad_sms_msj_m1, codigo_sms_msj_m1, descripcion_sms_msj_m1, num_part_sms_msj_m1, urlmaps_sms_msj_m1, num_sms_sms_msj_m1, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m1 = 2 Then
                    ' Follows the same five-field rule as port 1, using the fields with suffix 2.
                    If IsDBNull(rsTemp_CDB.Fields("puerto2").Value) = False Then
                        If rsTemp_CDB.Fields("puerto2").Value.ToString <> "" Then
                            If IsDBNull(rsTemp_CDB.Fields("puerto2").Value) = False Then
                                If rsTemp_CDB.Fields("puerto2").Value.ToString <> "" Then
                                    If IsDBNull(rsTemp_CDB.Fields("num_bits2").Value) = False Then
                                        If rsTemp_CDB.Fields("num_bits2").Value.ToString <> "" Then
                                            If IsDBNull(rsTemp_CDB.Fields("pariedad2").Value) = False Then
                                                If rsTemp_CDB.Fields("pariedad2").Value.ToString <> "" Then
                                                    If IsDBNull(rsTemp_CDB.Fields("velocidad2").Value) = False Then
                                                        If rsTemp_CDB.Fields("velocidad2").Value.ToString <> "" Then
                                                            If IsDBNull(rsTemp_CDB.Fields("bits2").Value) = False Then
                                                                If rsTemp_CDB.Fields("bits2").Value.ToString <> "" Then
                                                                    ejecuta_sql(dbs, "insert into " & tbl & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m1, nom_cuenta_sms_msj_m1, particion_sms_msj_m1, tipo_sms_msj_m1, prioridad_sms_msj_m1, codigo_sms_msj_m1, descripcion_sms_msj_m1, num_part_sms_msj_m1, urlmaps_sms_msj_m1, num_sms_sms_msj_m1, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m1 = 3 Then
                    ' Follows the same five-field rule, using the fields with suffix 3.
                    If IsDBNull(rsTemp_CDB.Fields("puerto3").Value) = False Then
                        If rsTemp_CDB.Fields("puerto3").Value.ToString <> "" Then
                            If IsDBNull(rsTemp_CDB.Fields("puerto3").Value) = False Then
                                If rsTemp_CDB.Fields("puerto3").Value.ToString <> "" Then
                                    If IsDBNull(rsTemp_CDB.Fields("num_bits3").Value) = False Then
                                        If rsTemp_CDB.Fields("num_bits3").Value.ToString <> "" Then
                                            If IsDBNull(rsTemp_CDB.Fields("pariedad3").Value) = False Then
                                                If rsTemp_CDB.Fields("pariedad3").Value.ToString <> "" Then
                                                    If IsDBNull(rsTemp_CDB.Fields("velocidad3").Value) = False Then
                                                        If rsTemp_CDB.Fields("velocidad3").Value.ToString <> "" Then
                                                            If IsDBNull(rsTemp_CDB.Fields("bits3").Value) = False Then
                                                                If rsTemp_CDB.Fields("bits3").Value.ToString <> "" Then
                                                                    ejecuta_sql(dbs, "insert into " & tbl & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m1, nom_cuenta_sms_msj_m1, particion_sms_msj_m1, tipo_sms_msj_m1, prioridad_sms_msj_m1, codigo_sms_msj_m1, descripcion_sms_msj_m1, num_part_sms_msj_m1, urlmaps_sms_msj_m1, num_sms_sms_msj_m1, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m1 = 4 Then
                    ' Follows the same five-field rule, using the fields with suffix 4.
                    If IsDBNull(rsTemp_CDB.Fields("puerto4").Value) = False Then
                        If rsTemp_CDB.Fields("puerto4").Value.ToString <> "" Then
                            If IsDBNull(rsTemp_CDB.Fields("puerto4").Value) = False Then
                                If rsTemp_CDB.Fields("puerto4").Value.ToString <> "" Then
                                    If IsDBNull(rsTemp_CDB.Fields("num_bits4").Value) = False Then
                                        If rsTemp_CDB.Fields("num_bits4").Value.ToString <> "" Then
                                            If IsDBNull(rsTemp_CDB.Fields("pariedad4").Value) = False Then
                                                If rsTemp_CDB.Fields("pariedad4").Value.ToString <> "" Then
                                                    If IsDBNull(rsTemp_CDB.Fields("velocidad4").Value) = False Then
                                                        If rsTemp_CDB.Fields("velocidad4").Value.ToString <> "" Then
                                                            If IsDBNull(rsTemp_CDB.Fields("bits4").Value) = False Then
                                                                If rsTemp_CDB.Fields("bits4").Value.ToString <> "" Then
                                                                    ejecuta_sql(dbs, "insert into " & tbl & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m1, nom_cuenta_sms_msj_m1, particion_sms_msj_m1, tipo_sms_msj_m1, prioridad_sms_msj_m1, codigo_sms_msj_m1, descripcion_sms_msj_m1, num_part_sms_msj_m1, urlmaps_sms_msj_m1, num_sms_sms_msj_m1, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m1 = 5 Then
                    ' Port 5 ignores the serial fields entirely. It inserts only when script1,
                    ' script2 and script3 are all non-null and non-empty.
                    If IsDBNull(rsTemp_CDB.Fields("script1").Value) = False Then
                        If rsTemp_CDB.Fields("script1").Value.ToString <> "" Then
                            If IsDBNull(rsTemp_CDB.Fields("script2").Value) = False Then
                                If rsTemp_CDB.Fields("script2").Value.ToString <> "" Then
                                    If IsDBNull(rsTemp_CDB.Fields("script3").Value) = False Then
                                        If rsTemp_CDB.Fields("script3").Value.ToString <> "" Then
                                            ejecuta_sql(dbs, "insert into " & tbl & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m1, nom_cuenta_sms_msj_m1, particion_sms_msj_m1, tipo_sms_msj_m1, prioridad_sms_msj_m1, codigo_sms_msj_m1, descripcion_sms_msj_m1, num_part_sms_msj_m1, urlmaps_sms_msj_m1, num_sms_sms_msj_m1, fecha_mon, hora_mon)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf puerto_sms_msj_m1 = 6 Then
                    ' Port 6 needs only script1_1 to be set before it inserts.
                    If IsDBNull(rsTemp_CDB.Fields("script1_1").Value) = False Then
                        If rsTemp_CDB.Fields("script1_1").Value.ToString <> "" Then
                            ejecuta_sql(dbs, "insert into " & tbl & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m1, nom_cuenta_sms_msj_m1, particion_sms_msj_m1, tipo_sms_msj_m1, prioridad_sms_msj_m1, codigo_sms_msj_m1, descripcion_sms_msj_m1, num_part_sms_msj_m1, urlmaps_sms_msj_m1, num_sms_sms_msj_m1, fecha_mon, hora_mon)
                        End If
                    End If
                End If
            End If
            ' This line is reached only when nothing above threw. If something did throw, the
            ' Catch closes the recordset instead.
            rsTemp_CDB.Close()
            rsTemp_CDB = Nothing
        Catch ex As Exception
            If Not rsTemp_CDB Is Nothing Then
                If rsTemp_CDB.State > 0 Then rsTemp_CDB.Close()
                rsTemp_CDB = Nothing
            End If
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - sms_msj-1 al 6" & cuenta_sms_msj_m1 & " - " & nom_cuenta_sms_msj_m1 & " num_part: " & num_part_sms_msj_m1 & " codigo: " & codigo_sms_msj_m1 & " particion:" & particion_sms_msj_m1 & " descrip: " & descripcion_sms_msj_m1)
        End Try

        ' Port 7 is handled in its own Try after sms_conf has been closed, so it doesn't depend on
        ' that table at all. It inserts whenever telefono is True, even if sms_conf was empty or
        ' could not be read.
        Try
            If puerto_sms_msj_m1 = 7 Then
                If telefono Then ejecuta_sql(dbs, "insert into " & tbl & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m1, nom_cuenta_sms_msj_m1, particion_sms_msj_m1, tipo_sms_msj_m1, prioridad_sms_msj_m1, codigo_sms_msj_m1, descripcion_sms_msj_m1, num_part_sms_msj_m1, urlmaps_sms_msj_m1, num_sms_sms_msj_m1, fecha_mon, hora_mon)
            End If
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - sms_msj 7" & cuenta_sms_msj_m1 & " - " & nom_cuenta_sms_msj_m1 & " num_part: " & num_part_sms_msj_m1 & " codigo: " & codigo_sms_msj_m1 & " particion:" & particion_sms_msj_m1 & " descrip: " & descripcion_sms_msj_m1)
        End Try

    End Function

    ''' <summary>
    ''' Builds a text command and appends one adVarWChar input parameter for each value, in the
    ''' order given. The parameters bind to the ? placeholders by position, so the count of values
    ''' must equal the count of placeholders. Errors from Execute are not caught here and reach the
    ''' caller's Try.
    ''' </summary>
    Private Sub ejecuta_sql(ByVal conexion_ej As ADODB.Connection, ByVal sql_ej As String, ByVal ParamArray valores_ej() As String)
        Dim comando As New ADODB.Command
        comando.ActiveConnection = conexion_ej
        comando.CommandText = sql_ej
        comando.CommandType = CommandTypeEnum.adCmdText
        For Each valor_ej As String In valores_ej
            ' Only the loop's local copy is replaced, which lets a Nothing value be sent as an
            ' empty string. The caller's array is not changed.
            If valor_ej Is Nothing Then valor_ej = ""
            ' The parameter size is the string length with a floor of 1, so "" gets size 1 and
            ' "abc" gets size 3.
            comando.Parameters.Append(comando.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor_ej)), valor_ej))
        Next
        comando.Execute()
    End Sub

    ''' <summary>
    ''' Returns True only when every character of us_zn_m1 passes IsNumeric on its own and the
    ''' string's value equals bus_uszn_m1. For example, "07" against 7 gives True and "7a" against 7
    ''' gives False. An empty string skips the loop and has a Val of 0, so it matches 0.
    ''' </summary>
    Private Function us_zn1_id(ByVal bus_uszn_m1 As Integer, ByVal us_zn_m1 As String) As Boolean
        Try
            Dim c1 As Integer
            Dim a1 As Double
            For c1 = 1 To Len(us_zn_m1)
                If IsNumeric(Mid(us_zn_m1, c1, 1)) = False Then
                    Return False
                End If
            Next
            ' Val returns a Double, and CInt throws OverflowException when the value is past the
            ' Integer range. For example, "99999999999" ends in the Catch and returns False.
            Dim n1 As Integer = CInt(Val(us_zn_m1))
            ' The Integer is turned into text for Val and read back as a Double. The comparison
            ' below is therefore numeric, so leading zeros in us_zn_m1 don't matter.
            a1 = Val(bus_uszn_m1)
            If n1 = a1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

End Module
