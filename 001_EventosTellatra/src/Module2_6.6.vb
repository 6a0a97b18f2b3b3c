Partial Module Module2_6

    ''' <summary>
    ''' Inserts one reported event into eventos_reportados in the db_app schema. The insert happens
    ''' only when a query on base_ver's schemata table finds a schema named db_app and carga_db
    ''' returns True for base_central. All three timestamps come from the clock at insert time, not
    ''' from the caller. Any exception is caught and passed to errors_log along with the account,
    ''' partition, code and description, so callers never see it.
    ''' </summary>
    Private Function carga_db_app(ByVal codigo_CDB_m6 As String, ByVal descripcion_CDB_m6 As String, ByVal cuenta_CDB_m6 As String, ByVal nom_cuenta_CDB_m6 As String, ByVal num_part_CDB_m6 As String, ByVal particion_CDB_m6 As String, ByVal tipo_CDB_m6 As String) As Boolean
        Dim base_central As New ADODB.Connection
        Dim rsaux As New ADODB.Recordset
        Try
            ' The schema check runs on base_ver, a connection separate from base_central. If no
            ' row comes back, nothing is inserted and nothing is logged.
            rsaux.Open("select schema_name from schemata WHERE schema_name = 'db_app'", base_ver)
            If rsaux.EOF = False Then
                ' carga_db receives the freshly created base_central and the schema name. The
                ' insert runs only when it returns True.
                If carga_db(base_central, "db_app") Then
                    ' The ten placeholders bind in column order. The order is codigo, descripcion,
                    ' the report date as yyyy-MM-dd, the report time as HH:mm:ss, cuenta, a
                    ' creation stamp as yyyy-MM-dd HH:mm:ss, then nom_cuenta, num_part, particion
                    ' and tipo. Now is read once for all three stamps.
                    Dim ahora_CDB_m6 As Date = Now.ToUniversalTime.ToLocalTime
                    ejecuta_sql_param(base_central, "insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values (?,?,?,?,?,?,?,?,?,?)", codigo_CDB_m6, descripcion_CDB_m6, Format(ahora_CDB_m6, "yyyy-MM-dd"), Format(ahora_CDB_m6, "HH:mm:ss"), cuenta_CDB_m6, Format(ahora_CDB_m6, "yyyy-MM-dd HH:mm:ss"), nom_cuenta_CDB_m6, num_part_CDB_m6, particion_CDB_m6, tipo_CDB_m6)
                End If
            End If
            ' A State greater than zero means the ADO object is open (adStateClosed is 0), so
            ' Close is called only on open objects. The same release sequence is repeated in the
            ' Catch, so the recordset and the connection are let go on both paths.
            If Not rsaux Is Nothing Then
                If rsaux.State > 0 Then
                    rsaux.Close()
                End If
                rsaux = Nothing
            End If
            If Not base_central Is Nothing Then
                If base_central.State > 0 Then
                    base_central.Close()
                End If
                base_central = Nothing
            End If
        Catch ex As Exception
            If Not rsaux Is Nothing Then
                If rsaux.State > 0 Then
                    rsaux.Close()
                End If
                rsaux = Nothing
            End If
            If Not base_central Is Nothing Then
                If base_central.State > 0 Then
                    base_central.Close()
                End If
                base_central = Nothing
            End If
            ' Err.Clear resets the VB Err object, which the runtime fills when this Catch is
            ' entered, so it no longer carries this exception afterwards.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.6 - verifica_single_sms_mail_notify - db_app" & cuenta_CDB_m6 & " - " & nom_cuenta_CDB_m6 & " num_part: " & num_part_CDB_m6 & " codigo: " & codigo_CDB_m6 & " particion:" & particion_CDB_m6 & " descrip: " & descripcion_CDB_m6)
        End Try
    End Function
    ''' <summary>
    ''' Queues one SMS row into a table named sms_msj_ followed by the port argument. For ports 1 to
    ''' 6 it first checks the first row of sms_conf to confirm the chosen channel is configured.
    ''' Ports 1–4 need the serial settings for that numbered port, 5 needs script1, script2 and
    ''' script3, and 6 needs script1_1. Port 7 skips sms_conf and depends only on telefono. Any
    ''' other value inserts nothing. Date and hour come from fecha_mon and hora_mon, not from the
    ''' clock.
    ''' </summary>
    Friend Function sms_msj(ByVal cuenta_sms_msj_m6 As String, ByVal nom_cuenta_sms_msj_m6 As String, ByVal particion_sms_msj_m6 As String, ByVal tipo_sms_msj_m6 As String, ByVal prioridad_sms_msj_m6 As String, ByVal codigo_sms_msj_m6 As String, ByVal descripcion_sms_msj_m6 As String, ByVal num_part_sms_msj_m6 As String, ByVal num_sms_sms_msj_m6 As String, ByVal puerto_sms_msj_m6 As String, ByVal urlmaps_sms_msj_m6 As String) As Boolean
        ' The port text becomes part of the table name; for example, "3" gives sms_msj_3. Every
        ' branch below runs the same statement and differs only in this table.
        Dim tb_sms_tipo As String = "sms_msj_" & puerto_sms_msj_m6
        ' There are twelve placeholders, and url comes before num_sms1. That is why each call
        ' below passes urlmaps_sms_msj_m6 ahead of num_sms_sms_msj_m6, even though the parameter
        ' list has them the other way round.
        Dim sql_sms As String = "insert into " & tb_sms_tipo & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)"


        Dim rsaux As New ADODB.Recordset
        Try

            ' Only the first row of sms_conf is examined. An empty table skips every branch for
            ' ports 1–6 without inserting.
            rsaux.Open("select * from sms_conf", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If rsaux.EOF = False Then

                ' puerto_sms_msj_m6 is a String compared with an Integer, so VB converts it to a
                ' number first; for example, "1" matches. A non-numeric value throws
                ' InvalidCastException, which the Catch below logs.
                If puerto_sms_msj_m6 = 1 Then
                    ' For port 1, each of puerto1, num_bits1, pariedad1, velocidad1 and bits1 must
                    ' be neither DBNull nor empty text. A single missing setting blocks the insert
                    ' silently.
                    If IsDBNull(rsaux.Fields("puerto1").Value) = False Then
                        If rsaux.Fields("puerto1").Value.ToString <> "" Then
                            If IsDBNull(rsaux.Fields("puerto1").Value) = False Then
                                If rsaux.Fields("puerto1").Value.ToString <> "" Then
                                    If IsDBNull(rsaux.Fields("num_bits1").Value) = False Then
                                        If rsaux.Fields("num_bits1").Value.ToString <> "" Then
                                            If IsDBNull(rsaux.Fields("pariedad1").Value) = False Then
                                                If rsaux.Fields("pariedad1").Value.ToString <> "" Then
                                                    If IsDBNull(rsaux.Fields("velocidad1").Value) = False Then
                                                        If rsaux.Fields("velocidad1").Value.ToString <> "" Then
                                                            If IsDBNull(rsaux.Fields("bits1").Value) = False Then
                                                                If rsaux.Fields("bits1").Value.ToString <> "" Then
                                                                    ' The row goes through ejecuta_sql_param on dbs, so
                                                                    ' all twelve values are bound as text parameters
                                                                    ' rather than spliced into the SQL.
                                                                    ejecuta_sql_param(dbs, sql_sms, cuenta_sms_msj_m6, nom_cuenta_sms_msj_m6, particion_sms_msj_m6, tipo_sms_msj_m6, prioridad_sms_msj_m6, codigo_sms_msj_m6, descripcion_sms_msj_m6, num_part_sms_msj_m6, urlmaps_sms_msj_m6, num_sms_sms_msj_m6, fecha_mon, hora_mon)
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

                ElseIf puerto_sms_msj_m6 = 2 Then
                    ' This is the same rule as port 1, applied to puerto2, num_bits2, pariedad2,
                    ' velocidad2 and bits2.
                    If IsDBNull(rsaux.Fields("puerto2").Value) = False Then
                        If rsaux.Fields("puerto2").Value.ToString <> "" Then
                            If IsDBNull(rsaux.Fields("puerto2").Value) = False Then
                                If rsaux.Fields("puerto2").Value.ToString <> "" Then
                                    If IsDBNull(rsaux.Fields("num_bits2").Value) = False Then
                                        If rsaux.Fields("num_bits2").Value.ToString <> "" Then
                                            If IsDBNull(rsaux.Fields("pariedad2").Value) = False Then
                                                If rsaux.Fields("pariedad2").Value.ToString <> "" Then
                                                    If IsDBNull(rsaux.Fields("velocidad2").Value) = False Then
                                                        If rsaux.Fields("velocidad2").Value.ToString <> "" Then
                                                            If IsDBNull(rsaux.Fields("bits2").Value) = False Then
                                                                If rsaux.Fields("bits2").Value.ToString <> "" Then
                                                                    ejecuta_sql_param(dbs, sql_sms, cuenta_sms_msj_m6, nom_cuenta_sms_msj_m6, particion_sms_msj_m6, tipo_sms_msj_m6, prioridad_sms_msj_m6, codigo_sms_msj_m6, descripcion_sms_msj_m6, num_part_sms_msj_m6, urlmaps_sms_msj_m6, num_sms_sms_msj_m6, fecha_mon, hora_mon)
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

                ElseIf puerto_sms_msj_m6 = 3 Then
                    ' This is the same rule as port 1, applied to the fields ending in 3.
                    If IsDBNull(rsaux.Fields("puerto3").Value) = False Then
                        If rsaux.Fields("puerto3").Value.ToString <> "" Then
                            If IsDBNull(rsaux.Fields("puerto3").Value) = False Then
                                If rsaux.Fields("puerto3").Value.ToString <> "" Then
                                    If IsDBNull(rsaux.Fields("num_bits3").Value) = False Then
                                        If rsaux.Fields("num_bits3").Value.ToString <> "" Then
                                            If IsDBNull(rsaux.Fields("pariedad3").Value) = False Then
                                                If rsaux.Fields("pariedad3").Value.ToString <> "" Then
                                                    If IsDBNull(rsaux.Fields("velocidad3").Value) = False Then
                                                        If rsaux.Fields("velocidad3").Value.ToString <> "" Then
                                                            If IsDBNull(rsaux.Fields("bits3").Value) = False Then
                                                                If rsaux.Fields("bits3").Value.ToString <> "" Then
                                                                    ejecuta_sql_param(dbs, sql_sms, cuenta_sms_msj_m6, nom_cuenta_sms_msj_m6, particion_sms_msj_m6, tipo_sms_msj_m6, prioridad_sms_msj_m6, codigo_sms_msj_m6, descripcion_sms_msj_m6, num_part_sms_msj_m6, urlmaps_sms_msj_m6, num_sms_sms_msj_m6, fecha_mon, hora_mon)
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

                ElseIf puerto_sms_msj_m6 = 4 Then
                    ' This is the same rule as port 1, applied to the fields ending in 4.
                    If IsDBNull(rsaux.Fields("puerto4").Value) = False Then
                        If rsaux.Fields("puerto4").Value.ToString <> "" Then
                            If IsDBNull(rsaux.Fields("puerto4").Value) = False Then
                                If rsaux.Fields("puerto4").Value.ToString <> "" Then
                                    If IsDBNull(rsaux.Fields("num_bits4").Value) = False Then
                                        If rsaux.Fields("num_bits4").Value.ToString <> "" Then
                                            If IsDBNull(rsaux.Fields("pariedad4").Value) = False Then
                                                If rsaux.Fields("pariedad4").Value.ToString <> "" Then
                                                    If IsDBNull(rsaux.Fields("velocidad4").Value) = False Then
                                                        If rsaux.Fields("velocidad4").Value.ToString <> "" Then
                                                            If IsDBNull(rsaux.Fields("bits4").Value) = False Then
                                                                If rsaux.Fields("bits4").Value.ToString <> "" Then
                                                                    ejecuta_sql_param(dbs, sql_sms, cuenta_sms_msj_m6, nom_cuenta_sms_msj_m6, particion_sms_msj_m6, tipo_sms_msj_m6, prioridad_sms_msj_m6, codigo_sms_msj_m6, descripcion_sms_msj_m6, num_part_sms_msj_m6, urlmaps_sms_msj_m6, num_sms_sms_msj_m6, fecha_mon, hora_mon)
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

                ElseIf puerto_sms_msj_m6 = 5 Then
                    ' Script mode requires all three of script1, script2 and script3 to be filled
                    ' in. If any one of them is null or empty, nothing is queued.
                    If IsDBNull(rsaux.Fields("script1").Value) = False Then
                        If rsaux.Fields("script1").Value.ToString <> "" Then
                            If IsDBNull(rsaux.Fields("script2").Value) = False Then
                                If rsaux.Fields("script2").Value.ToString <> "" Then
                                    If IsDBNull(rsaux.Fields("script3").Value) = False Then
                                        If rsaux.Fields("script3").Value.ToString <> "" Then
                                            ejecuta_sql_param(dbs, sql_sms, cuenta_sms_msj_m6, nom_cuenta_sms_msj_m6, particion_sms_msj_m6, tipo_sms_msj_m6, prioridad_sms_msj_m6, codigo_sms_msj_m6, descripcion_sms_msj_m6, num_part_sms_msj_m6, urlmaps_sms_msj_m6, num_sms_sms_msj_m6, fecha_mon, hora_mon)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf puerto_sms_msj_m6 = 6 Then
                    ' Port 6 depends on the single field script1_1.
                    If IsDBNull(rsaux.Fields("script1_1").Value) = False Then
                        If rsaux.Fields("script1_1").Value.ToString <> "" Then
                            ejecuta_sql_param(dbs, sql_sms, cuenta_sms_msj_m6, nom_cuenta_sms_msj_m6, particion_sms_msj_m6, tipo_sms_msj_m6, prioridad_sms_msj_m6, codigo_sms_msj_m6, descripcion_sms_msj_m6, num_part_sms_msj_m6, urlmaps_sms_msj_m6, num_sms_sms_msj_m6, fecha_mon, hora_mon)
                        End If
                    End If

                End If
            End If
            rsaux.Close()
            rsaux = Nothing

        Catch ex As Exception
            If rsaux IsNot Nothing AndAlso rsaux.State > 0 Then rsaux.Close()
            ' The log tag covers ports 1–6 and appends the event details for tracing.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - sms_msj-1 al 6" & cuenta_sms_msj_m6 & " - " & nom_cuenta_sms_msj_m6 & " num_part: " & num_part_sms_msj_m6 & " codigo: " & codigo_sms_msj_m6 & " particion:" & particion_sms_msj_m6 & " descrip: " & descripcion_sms_msj_m6)
        End Try
        ' Port 7 is handled in its own Try after the sms_conf block, so it still runs even if
        ' reading sms_conf failed. Because the port is compared again here, a non-numeric port
        ' throws a second time and is logged once more under the "sms_msj 7" tag.
        Try
            If puerto_sms_msj_m6 = 7 Then
                ' telefono is read as a Boolean flag here. When it is False, port 7 queues
                ' nothing.
                If telefono Then
                    ejecuta_sql_param(dbs, sql_sms, cuenta_sms_msj_m6, nom_cuenta_sms_msj_m6, particion_sms_msj_m6, tipo_sms_msj_m6, prioridad_sms_msj_m6, codigo_sms_msj_m6, descripcion_sms_msj_m6, num_part_sms_msj_m6, urlmaps_sms_msj_m6, num_sms_sms_msj_m6, fecha_mon, hora_mon)
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - sms_msj 7" & cuenta_sms_msj_m6 & " - " & nom_cuenta_sms_msj_m6 & " num_part: " & num_part_sms_msj_m6 & " codigo: " & codigo_sms_msj_m6 & " particion:" & particion_sms_msj_m6 & " descrip: " & descripcion_sms_msj_m6)
        End Try
    End Function
    ''' <summary>
    ''' Runs one parameterized statement on the given connection, binding each value by position to
    ''' a ? in the order given. Every value is sent as adVarChar sized to its own length, so the
    ''' database converts the text to the column types. The caller must pass exactly as many values
    ''' as there are placeholders. Nothing is caught here, so errors surface in the caller's Try.
    ''' </summary>
    Private Sub ejecuta_sql_param(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As String)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As String In valores
            ' Nothing becomes an empty string, so Len and the parameter value always receive text.
            Dim texto As String = If(valor, "")
            ' The size is at least 1 because ADO needs a positive size for variable-length
            ' parameters; an empty value gets size 1 and "ABC" gets size 3. The parameter name is
            ' empty because binding is purely positional.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), texto))
        Next
        cmd.Execute()
    End Sub
    ''' <summary>
    ''' Returns True only when us_zn_m6 is made entirely of digit characters and its numeric value
    ''' equals bus_uszn_m6. A non-digit character, an overflow or any other exception gives False.
    ''' </summary>
    Private Function us_zn1_id(ByVal bus_uszn_m6 As Integer, us_zn_m6 As String) As Boolean
        Try
            ' Each character is tested on its own. "12" passes, while "1-2", "12 " and "1.5" fail
            ' at the first non-digit. An empty string skips the loop entirely, Val then yields 0,
            ' and the result is True only when bus_uszn_m6 is 0.
            For i As Integer = 1 To Len(us_zn_m6)
                If Not IsNumeric(Mid(us_zn_m6, i, 1)) Then
                    Return False
                End If
            Next
            ' Val returns a Double that is converted to Integer. Leading zeros vanish, so "007"
            ' becomes 7 and matches 7. A digit string beyond the Integer range, such as
            ' "9999999999", throws OverflowException, which the Catch turns into False.
            Dim us_zn2 As Integer = Val(us_zn_m6)
            ' Holding bus_uszn as a Double makes the comparison that follows mix Integer and
            ' Double. Whole numbers compare exactly, so 7 equals 7.0.
            Dim bus_uszn As Double = Val(bus_uszn_m6)
            If us_zn2 = bus_uszn Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Any failure during the check counts as no match rather than being logged.
            Return False
        End Try
    End Function
End Module
