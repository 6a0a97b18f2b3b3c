''' <summary>
''' Writes event records through parameterized ADODB commands. carga_db_app copies an event into the
''' eventos_reportados table of a separate db_app database. sms_msj queues an outgoing-message row,
''' on the shared Module1.dbs connection, into a per-port table named sms_msj_ followed by the port
''' text. Every insert goes through ejecuta_sql, which binds values by position, so each value list
''' must stay in the same order as its column list. sms_msj reads the sms_conf row to decide whether
''' ports 1 to 6 are set up, handles port 7 separately with the telefono flag, and logs failures to
''' errors_log without rethrowing; us_zn1_id independently matches digit-only text against an
''' integer.
''' </summary>
Module Module2_8


    ''' <summary>
    ''' Runs one statement and fills its ? placeholders in order with the values passed, so the nth
    ''' value binds to the nth placeholder. A missing or extra value therefore shifts every later
    ''' column. Every value is sent as VARCHAR text and conversion is left to the server. Nothing is
    ''' returned, so this helper serves inserts but not queries.
    ''' </summary>
    Private Sub ejecuta_sql(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As String)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        For Each valor As String In valores
            ' A Nothing element is bound as empty text rather than as NULL.
            Dim texto As String = If(valor, "")
            ' The parameter size is the text length but never below 1, so an empty value still
            ' gets a nonzero size; for example "" gets size 1 and "ABC" gets size 3.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), texto))
        Next
        ' Any provider error raised here is not handled in this helper, so it reaches the caller's
        ' Try block, which does the logging.
        cmd.Execute()
    End Sub


    ''' <summary>
    ''' Copies one event into eventos_reportados in db_app, but only when that schema name is listed
    ''' in schemata on the base_ver connection and carga_db returns True for the fresh connection.
    ''' The report date, report time and creation stamp all come from one captured clock reading.
    ''' </summary>
    Private Function carga_db_app(ByVal codigo_CDB_m8 As String, ByVal descripcion_CDB_m8 As String, ByVal cuenta_CDB_m8 As String, ByVal nom_cuenta_CDB_m8 As String, ByVal num_part_CDB_m8 As String, ByVal particion_CDB_m8 As String, ByVal tipo_CDB_m8 As String) As Boolean
        Dim db_app As New ADODB.Connection
        Dim db_app_rs As New ADODB.Recordset

        Try
            ' An empty result means the db_app schema is not present; the insert is then skipped
            ' and only the cleanup runs.
            db_app_rs.Open("select schema_name from schemata WHERE schema_name = 'db_app'", base_ver)

            If Not db_app_rs.EOF Then
                ' carga_db receives the new, unopened connection object, and a False result skips
                ' the insert without logging anything.
                If carga_db(db_app, "db_app") Then
                    ' fecha_reporte gets year-month-day, hora_reporte gets 24-hour time, and
                    ' fecha_creacion gets day-month-year followed by the time. All three come from
                    ' this single reading, so the columns cannot straddle a second boundary.
                    Dim ahora_CDB_m8 As Date = Now.ToUniversalTime.ToLocalTime
                    ' The ten values follow the column list one for one; for instance cuenta is
                    ' fifth and fecha_creacion sixth, so editing either list means editing the
                    ' other at the same position.
                    ejecuta_sql(db_app, "insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) " & _
                            "values (?,?,?,?,?,?,?,?,?,?)", _
                            codigo_CDB_m8, descripcion_CDB_m8, Format(ahora_CDB_m8, "yyyy-MM-dd"), Format(ahora_CDB_m8, "HH:mm:ss"), cuenta_CDB_m8, Format(ahora_CDB_m8, "dd-MM-yyyy HH:mm:ss"), nom_cuenta_CDB_m8, num_part_CDB_m8, particion_CDB_m8, tipo_CDB_m8)
                End If
            End If

            ' Cleanup on the success path: a State above 0 means the object is still open, so
            ' Close is called only on open objects, and a closed object is simply released.
            If Not db_app_rs Is Nothing Then
                If db_app_rs.State > 0 Then
                    db_app_rs.Close()
                End If
                db_app_rs = Nothing
            End If
            If Not db_app Is Nothing Then
                If db_app.State > 0 Then
                    db_app.Close()
                End If
                db_app = Nothing
            End If
        Catch ex As Exception
            ' The same cleanup is repeated here, so an exception from the query, from carga_db or
            ' from the insert still closes whatever was opened before the error is logged.
            If Not db_app_rs Is Nothing Then
                If db_app_rs.State > 0 Then
                    db_app_rs.Close()
                End If
                db_app_rs = Nothing
            End If
            If Not db_app Is Nothing Then
                If db_app.State > 0 Then
                    db_app.Close()
                End If
                db_app = Nothing
            End If
            Err.Clear()
            ' The log context carries the account, partition, code and description, so a failed
            ' copy can be traced to the event that was not stored; the exception is not rethrown.
            errors_log(ex.Message, "Servidor - Module2.8 - verifica_single_sms_mail_notify - db_app" & cuenta_CDB_m8 & " - " & nom_cuenta_CDB_m8 & " num_part: " & num_part_CDB_m8 & " codigo: " & codigo_CDB_m8 & " particion:" & particion_CDB_m8 & " descrip: " & descripcion_CDB_m8)
        End Try
    End Function


    ''' <summary>
    ''' Queues one message row in the table sms_msj_ plus the port text when the chosen port is
    ''' ready. Ports 1 to 4 need their serial settings filled in sms_conf, port 5 needs three script
    ''' columns, port 6 needs script1_1, and port 7 needs only the telefono flag. The port arrives
    ''' as a string and is compared as a number, so "3" and "03" both take the port 3 branch, while
    ''' the table name uses the text exactly as given.
    ''' </summary>
    Friend Function sms_msj(ByVal cuenta_sms_msj_m8 As String, ByVal nom_cuenta_sms_msj_m8 As String, ByVal particion_sms_msj_m8 As String, _
                            ByVal tipo_sms_msj_m8 As String, ByVal prioridad_sms_msj_m8 As String, _
                            ByVal codigo_sms_msj_m8 As String, ByVal descripcion_sms_msj_m8 As String, _
                          ByVal num_part_sms_msj_m8 As String, ByVal num_sms_sms_msj_m8 As String, _
                          ByVal puerto_sms_msj_m8 As String, ByVal urlmaps_sms_msj_m8 As String) As Boolean

        ' The table name cannot be a bound parameter, so it is concatenated here while the row
        ' values are bound; port text 2 gives the target sms_msj_2.
        Dim db_sms_msj As String = "sms_msj_" & puerto_sms_msj_m8
        Dim rs_sms_conf_sms_msj As New ADODB.Recordset

        Try

            ' Only the current (first) row of sms_conf is read.
            rs_sms_conf_sms_msj.Open("select * from sms_conf", Module1.dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' When sms_conf is empty, no branch runs and nothing is queued for ports 1 to 6. Port
            ' 7 is handled in the second Try below and does not depend on this row.
            If Not rs_sms_conf_sms_msj.EOF Then
                ' The string port is converted to a number for this comparison. Non-numeric text
                ' throws here, which lands in the Catch and logs the event instead of queuing it.
                If puerto_sms_msj_m8 = 1 Then
                    ' Ports 1 to 4 share one pattern: puertoN, num_bitsN, pariedadN, velocidadN
                    ' and bitsN must each be neither NULL nor empty text. If any one of them
                    ' fails, the insert is skipped silently, without a log entry.
                    If Not IsDBNull(rs_sms_conf_sms_msj.Fields("puerto1").Value) Then
                        If Not rs_sms_conf_sms_msj.Fields("puerto1").Value.ToString = "" Then
                            If Not IsDBNull(rs_sms_conf_sms_msj.Fields("puerto1").Value) Then
                                If Not rs_sms_conf_sms_msj.Fields("puerto1").Value.ToString = "" Then
                                    If Not IsDBNull(rs_sms_conf_sms_msj.Fields("num_bits1").Value) Then
                                        If Not rs_sms_conf_sms_msj.Fields("num_bits1").Value.ToString = "" Then
                                            If Not IsDBNull(rs_sms_conf_sms_msj.Fields("pariedad1").Value) Then
                                                If Not rs_sms_conf_sms_msj.Fields("pariedad1").Value.ToString = "" Then
                                                    If Not IsDBNull(rs_sms_conf_sms_msj.Fields("velocidad1").Value) Then
                                                        If Not rs_sms_conf_sms_msj.Fields("velocidad1").Value.ToString = "" Then
                                                            If Not IsDBNull(rs_sms_conf_sms_msj.Fields("bits1").Value) Then
                                                                If Not rs_sms_conf_sms_msj.Fields("bits1").Value.ToString = "" Then

                                                                    ' urlmaps goes into url and num_sms into num_sms1.
                                                                    ' The last two values are the shared fecha_mon and
                                                                    ' hora_mon, not a clock reading taken here.
                                                                    ejecuta_sql(Module1.dbs, "insert into " & db_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) " & _
                                                                    "values (?,?,?,?,?,?,?,?,?,?,?,?)", _
                                                                    cuenta_sms_msj_m8, nom_cuenta_sms_msj_m8, particion_sms_msj_m8, _
                                                                    tipo_sms_msj_m8, prioridad_sms_msj_m8, codigo_sms_msj_m8, descripcion_sms_msj_m8, _
                                                                    num_part_sms_msj_m8, urlmaps_sms_msj_m8, num_sms_sms_msj_m8, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m8 = 2 Then
                    ' Port 2 applies the same five checks to the columns ending in 2.
                    If Not IsDBNull(rs_sms_conf_sms_msj.Fields("puerto2").Value) Then
                        If Not rs_sms_conf_sms_msj.Fields("puerto2").Value.ToString = "" Then
                            If Not IsDBNull(rs_sms_conf_sms_msj.Fields("puerto2").Value) Then
                                If Not rs_sms_conf_sms_msj.Fields("puerto2").Value.ToString = "" Then
                                    If Not IsDBNull(rs_sms_conf_sms_msj.Fields("num_bits2").Value) Then
                                        If Not rs_sms_conf_sms_msj.Fields("num_bits2").Value.ToString = "" Then
                                            If Not IsDBNull(rs_sms_conf_sms_msj.Fields("pariedad2").Value) Then
                                                If Not rs_sms_conf_sms_msj.Fields("pariedad2").Value.ToString = "" Then
                                                    If Not IsDBNull(rs_sms_conf_sms_msj.Fields("velocidad2").Value) Then
                                                        If Not rs_sms_conf_sms_msj.Fields("velocidad2").Value.ToString = "" Then
                                                            If Not IsDBNull(rs_sms_conf_sms_msj.Fields("bits2").Value) Then
                                                                If Not rs_sms_conf_sms_msj.Fields("bits2").Value.ToString = "" Then

                                                                    ejecuta_sql(Module1.dbs, "insert into " & db_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) " & _
                                                                    "values (?,?,?,?,?,?,?,?,?,?,?,?)", _
                                                                    cuenta_sms_msj_m8, nom_cuenta_sms_msj_m8, particion_sms_msj_m8, _
                                                                    tipo_sms_msj_m8, prioridad_sms_msj_m8, codigo_sms_msj_m8, descripcion_sms_msj_m8, _
                                                                    num_part_sms_msj_m8, urlmaps_sms_msj_m8, num_sms_sms_msj_m8, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m8 = 3 Then
                    ' Port 3 applies the same five checks to the columns ending in 3.
                    If Not IsDBNull(rs_sms_conf_sms_msj.Fields("puerto3").Value) Then
                        If Not rs_sms_conf_sms_msj.Fields("puerto3").Value.ToString = "" Then
                            If Not IsDBNull(rs_sms_conf_sms_msj.Fields("puerto3").Value) Then
                                If Not rs_sms_conf_sms_msj.Fields("puerto3").Value.ToString = "" Then
                                    If Not IsDBNull(rs_sms_conf_sms_msj.Fields("num_bits3").Value) Then
                                        If Not rs_sms_conf_sms_msj.Fields("num_bits3").Value.ToString = "" Then
                                            If Not IsDBNull(rs_sms_conf_sms_msj.Fields("pariedad3").Value) Then
                                                If Not rs_sms_conf_sms_msj.Fields("pariedad3").Value.ToString = "" Then
                                                    If Not IsDBNull(rs_sms_conf_sms_msj.Fields("velocidad3").Value) Then
                                                        If Not rs_sms_conf_sms_msj.Fields("velocidad3").Value.ToString = "" Then
                                                            If Not IsDBNull(rs_sms_conf_sms_msj.Fields("bits3").Value) Then
                                                                If Not rs_sms_conf_sms_msj.Fields("bits3").Value.ToString = "" Then

                                                                    ejecuta_sql(Module1.dbs, "insert into " & db_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) " & _
                                                                    "values (?,?,?,?,?,?,?,?,?,?,?,?)", _
                                                                    cuenta_sms_msj_m8, nom_cuenta_sms_msj_m8, particion_sms_msj_m8, _
                                                                    tipo_sms_msj_m8, prioridad_sms_msj_m8, codigo_sms_msj_m8, descripcion_sms_msj_m8, _
                                                                    num_part_sms_msj_m8, urlmaps_sms_msj_m8, num_sms_sms_msj_m8, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m8 = 4 Then
                    ' Port 4 applies the same five checks to the columns ending in 4.
                    If Not IsDBNull(rs_sms_conf_sms_msj.Fields("puerto4").Value) Then
                        If Not rs_sms_conf_sms_msj.Fields("puerto4").Value.ToString = "" Then
                            If Not IsDBNull(rs_sms_conf_sms_msj.Fields("puerto4").Value) Then
                                If Not rs_sms_conf_sms_msj.Fields("puerto4").Value.ToString = "" Then
                                    If Not IsDBNull(rs_sms_conf_sms_msj.Fields("num_bits4").Value) Then
                                        If Not rs_sms_conf_sms_msj.Fields("num_bits4").Value.ToString = "" Then
                                            If Not IsDBNull(rs_sms_conf_sms_msj.Fields("pariedad4").Value) Then
                                                If Not rs_sms_conf_sms_msj.Fields("pariedad4").Value.ToString = "" Then
                                                    If Not IsDBNull(rs_sms_conf_sms_msj.Fields("velocidad4").Value) Then
                                                        If Not rs_sms_conf_sms_msj.Fields("velocidad4").Value.ToString = "" Then
                                                            If Not IsDBNull(rs_sms_conf_sms_msj.Fields("bits4").Value) Then
                                                                If Not rs_sms_conf_sms_msj.Fields("bits4").Value.ToString = "" Then
                                                                    ejecuta_sql(Module1.dbs, "insert into " & db_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) " & _
                                                                    "values (?,?,?,?,?,?,?,?,?,?,?,?)", _
                                                                    cuenta_sms_msj_m8, nom_cuenta_sms_msj_m8, particion_sms_msj_m8, _
                                                                    tipo_sms_msj_m8, prioridad_sms_msj_m8, codigo_sms_msj_m8, descripcion_sms_msj_m8, _
                                                                    num_part_sms_msj_m8, urlmaps_sms_msj_m8, num_sms_sms_msj_m8, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m8 = 5 Then
                    ' Port 5 uses no serial settings; script1, script2 and script3 must all be
                    ' filled before the row is queued.
                    If Not IsDBNull(rs_sms_conf_sms_msj.Fields("script1").Value) Then
                        If Not rs_sms_conf_sms_msj.Fields("script1").Value.ToString = "" Then
                            If Not IsDBNull(rs_sms_conf_sms_msj.Fields("script2").Value) Then
                                If Not rs_sms_conf_sms_msj.Fields("script2").Value.ToString = "" Then
                                    If Not IsDBNull(rs_sms_conf_sms_msj.Fields("script3").Value) Then
                                        If Not rs_sms_conf_sms_msj.Fields("script3").Value.ToString = "" Then
                                            ejecuta_sql(Module1.dbs, "insert into " & db_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) " & _
                                           "values (?,?,?,?,?,?,?,?,?,?,?,?)", _
                                           cuenta_sms_msj_m8, nom_cuenta_sms_msj_m8, particion_sms_msj_m8, _
                                           tipo_sms_msj_m8, prioridad_sms_msj_m8, codigo_sms_msj_m8, descripcion_sms_msj_m8, _
                                           num_part_sms_msj_m8, urlmaps_sms_msj_m8, num_sms_sms_msj_m8, fecha_mon, hora_mon)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf puerto_sms_msj_m8 = 6 Then
                    ' Port 6 requires only script1_1 to be filled.
                    If Not IsDBNull(rs_sms_conf_sms_msj.Fields("script1_1").Value) Then
                        If Not rs_sms_conf_sms_msj.Fields("script1_1").Value.ToString = "" Then
                            ejecuta_sql(Module1.dbs, "insert into " & db_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) " & _
                            "values (?,?,?,?,?,?,?,?,?,?,?,?)", _
                            cuenta_sms_msj_m8, nom_cuenta_sms_msj_m8, particion_sms_msj_m8, tipo_sms_msj_m8, prioridad_sms_msj_m8, codigo_sms_msj_m8, descripcion_sms_msj_m8, num_part_sms_msj_m8, urlmaps_sms_msj_m8, num_sms_sms_msj_m8, fecha_mon, hora_mon)
                        End If
                    End If
                End If
            End If
            ' Reached on both the configured and the empty-table paths, so without an error the
            ' recordset is closed before the port 7 check.
            rs_sms_conf_sms_msj.Close()
            rs_sms_conf_sms_msj = Nothing
        Catch ex As Exception
            ' The recordset is closed only if it is open, because Open itself may be the step that
            ' failed.
            If rs_sms_conf_sms_msj IsNot Nothing AndAlso rs_sms_conf_sms_msj.State > 0 Then rs_sms_conf_sms_msj.Close()
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - sms_msj-1 al 6" & cuenta_sms_msj_m8 & " - " & nom_cuenta_sms_msj_m8 & " num_part: " & num_part_sms_msj_m8 & " codigo: " & codigo_sms_msj_m8 & " particion:" & particion_sms_msj_m8 & " descrip: " & descripcion_sms_msj_m8)
        End Try

        ' A separate Try keeps port 7 independent of sms_conf, so it still runs when the block
        ' above failed or found no row.
        Try

            ' For non-numeric port text this comparison throws too, so such input is logged twice,
            ' once by each Catch.
            If puerto_sms_msj_m8 = 7 Then
                ' telefono is shared state; when it is False, nothing is queued for port 7 and
                ' nothing is logged.
                If telefono Then
                    ejecuta_sql(Module1.dbs, "insert into " & db_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) " & _
                                       "values (?,?,?,?,?,?,?,?,?,?,?,?)", _
                                       cuenta_sms_msj_m8, nom_cuenta_sms_msj_m8, particion_sms_msj_m8, _
                                       tipo_sms_msj_m8, prioridad_sms_msj_m8, codigo_sms_msj_m8, descripcion_sms_msj_m8, _
                                       num_part_sms_msj_m8, urlmaps_sms_msj_m8, num_sms_sms_msj_m8, fecha_mon, hora_mon)
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - sms_msj 7" & cuenta_sms_msj_m8 & " - " & nom_cuenta_sms_msj_m8 & " num_part: " & num_part_sms_msj_m8 & " codigo: " & codigo_sms_msj_m8 & " particion:" & particion_sms_msj_m8 & " descrip: " & descripcion_sms_msj_m8)
        End Try

    End Function


    ''' <summary>
    ''' Returns True only when us_zn_m8 is made of numeric characters whose value equals
    ''' bus_uszn_m8. For example, "007" with 7 gives True and "7a" gives False. An empty string
    ''' skips the character loop and has the value 0, so it matches 0.
    ''' </summary>
    Private Function us_zn1_id(ByVal bus_uszn_m8 As Integer, ByVal us_zn_m8 As String) As Boolean
        Try
            ' Each character is tested on its own, so a letter anywhere rejects the text before
            ' any conversion is tried.
            For b As Integer = 1 To Len(us_zn_m8)

                If Not IsNumeric(Mid(us_zn_m8, b, 1)) Then
                    Return False
                End If

            Next b

            ' Val on the digit text yields a Double. CInt throws for values beyond the Integer
            ' range, such as an eleven-digit string, and the Catch turns that into False.
            If CInt(Val(us_zn_m8)) = Val(bus_uszn_m8) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' Any conversion failure, including overflow, is reported as no match instead of being
            ' raised to the caller.
            Return False
        End Try

    End Function


End Module
