' Writes event data into database tables: a report row into the db_app schema's eventos_reportados
' table, or a queued message row into a per-port sms_msj_N table; a helper also compares a digit
' string with a number. Every insert goes through ejecuta_sql_param, which binds the values as
' positional text parameters on whatever ADODB connection it is given. sms_msj first reads the
' first row of sms_conf on the shared dbs connection to decide whether the chosen port is
' configured. Both writers catch their own exceptions and close their recordsets and connections.
' They pass the message and the event's account, partition, code and description to errors_log
' instead of rethrowing.
Imports System
Imports System.ServiceProcess
Imports ADODB
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Module Module2_4
    ''' <summary>
    ''' Values bind to the ? markers strictly in the order given, so callers must list them in
    ''' column order. Each value becomes an adVarChar input parameter sized to its text length, and
    ''' Nothing is bound as an empty string. The floor of one keeps an empty value's declared size
    ''' above zero: "ABC" gets size 3 and "" gets size 1. The SQL text itself is not parameterised,
    ''' so any table name must already be in sql_m4.
    ''' </summary>
    Private Sub ejecuta_sql_param(ByVal conexion_m4 As Connection, ByVal sql_m4 As String, ByVal ParamArray valores_m4() As String)
        Dim cmd_m4 As New Command
        cmd_m4.ActiveConnection = conexion_m4
        cmd_m4.CommandText = sql_m4
        cmd_m4.CommandType = CommandTypeEnum.adCmdText
        For Each valor_m4 As String In valores_m4
            Dim texto_m4 As String = If(valor_m4, "")
            cmd_m4.Parameters.Append(cmd_m4.CreateParameter("", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto_m4)), texto_m4))
        Next
        ' Runs once with no check of rows affected; a provider error propagates to the caller's
        ' Try.
        cmd_m4.Execute()
    End Sub
    ''' <summary>
    ''' Writes one eventos_reportados row into the db_app schema, but only when that schema exists
    ''' on the base_ver connection and carga_db returns True for the new connection. Errors are
    ''' logged rather than raised, and both ADODB objects are released on either path.
    ''' </summary>
    Private Function carga_db_app(ByVal codigo_CDB_m4 As String, ByVal descripcion_CDB_m4 As String, ByVal cuenta_CDB_m4 As String, ByVal nom_cuenta_CDB_m4 As String, ByVal num_part_CDB_m4 As String, ByVal particion_CDB_m4 As String, ByVal tipo_CDB_m4 As String) As Boolean
        Dim baseapp As New Connection
        Dim table_base_app As New Recordset
        Try

            ' Probes schemata for the db_app schema so that no insert is tried where it is absent;
            ' an empty result goes straight to cleanup.
            table_base_app.Open("select schema_name from schemata WHERE schema_name = 'db_app'", base_ver)
            If table_base_app.EOF = False Then
                ' baseapp is created unopened here; the insert runs only if carga_db returns True
                ' for it.
                If carga_db(baseapp, "db_app") = True Then
                    ' The date and time are stored three ways: fecha_reporte as yyyy-MM-dd,
                    ' hora_reporte as HH:mm:ss, and fecha_creacion as day-first "dd-MM-yyyy
                    ' HH:mm:ss". All three Format calls use one read of Now.
                    Dim ahora_CDB_m4 As Date = Now.ToUniversalTime.ToLocalTime
                    ' The ten values follow the column list, so the formatted date, time and
                    ' day-first timestamp fill the third, fourth and sixth markers.
                    ejecuta_sql_param(baseapp, "insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values (?,?,?,?,?,?,?,?,?,?)", codigo_CDB_m4, descripcion_CDB_m4, Format(ahora_CDB_m4, "yyyy-MM-dd"), Format(ahora_CDB_m4, "HH:mm:ss"), cuenta_CDB_m4, Format(ahora_CDB_m4, "dd-MM-yyyy HH:mm:ss"), nom_cuenta_CDB_m4, num_part_CDB_m4, particion_CDB_m4, tipo_CDB_m4)
                End If
            End If
            ' Close is called only when State shows the object open. The same block is repeated in
            ' the Catch, so a failure in the probe or the insert still releases both objects.
            If Not table_base_app Is Nothing Then
                If table_base_app.State > 0 Then
                    table_base_app.Close()
                End If
                table_base_app = Nothing
            End If
            If Not baseapp Is Nothing Then
                If baseapp.State > 0 Then
                    baseapp.Close()
                End If
                baseapp = Nothing
            End If
        Catch ex As Exception
            If Not table_base_app Is Nothing Then
                If table_base_app.State > 0 Then
                    table_base_app.Close()
                End If
                table_base_app = Nothing
            End If
            If Not baseapp Is Nothing Then
                If baseapp.State > 0 Then
                    baseapp.Close()
                End If
                baseapp = Nothing
            End If
            Err.Clear()
            ' The log entry carries the account, partition, code and description, so a failed
            ' insert can be traced back to its event.
            errors_log(ex.Message, "Servidor - Module2.4 - verifica_single_sms_mail_notify - db_app" + cuenta_CDB_m4 + " - " + nom_cuenta_CDB_m4 + " num_part: " + num_part_CDB_m4 + " codigo: " + codigo_CDB_m4 + " particion:" + particion_CDB_m4 + " descrip: " + descripcion_CDB_m4)
        End Try
    End Function
    ''' <summary>
    ''' Queues one message row into sms_msj_&lt;port&gt;, where the port argument picks both the
    ''' target table and the sms_conf columns that must be filled. Ports 1 to 4 need puertoN,
    ''' num_bitsN, pariedadN, velocidadN and bitsN all non-null and non-empty. Port 5 needs script1,
    ''' script2 and script3, and port 6 needs script1_1. Port 7 ignores sms_conf and depends only on
    ''' telefono. Any other port inserts nothing.
    ''' </summary>
    Friend Function sms_msj(ByVal cuenta_sms_msj_m4 As String, ByVal nom_cuenta_sms_msj_m4 As String, ByVal particion_sms_msj_m4 As String, ByVal tipo_sms_msj_m4 As String, ByVal prioridad_sms_msj_m4 As String, ByVal codigo_sms_msj_m4 As String, ByVal descripcion_sms_msj_m4 As String, ByVal num_part_sms_msj_m4 As String, ByVal num_sms_sms_msj_m4 As String, ByVal puerto_sms_msj_m4 As String, ByVal urlmaps_sms_msj_m4 As String) As Boolean
        ' The table name is concatenated as is: port "3" gives sms_msj_3. It is the only part of
        ' the insert that is not bound as a parameter.
        Dim tb_sms_msj_58_m4 As String = "sms_msj_" + puerto_sms_msj_m4
        Dim tableX1_sms_msj_m4 As New Recordset
        Try
            ' Only the first sms_conf row is read.
            tableX1_sms_msj_m4.Open("select * from sms_conf", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' If sms_conf has no row, ports 1 to 6 insert nothing.
            If tableX1_sms_msj_m4.EOF = False Then
                ' The String port is compared numerically, so a non-numeric port raises a
                ' conversion error. This Catch logs it, and the comparison with 7 in the second
                ' Try then fails and logs again.
                If puerto_sms_msj_m4 = 1 Then
                    If IsDBNull(tableX1_sms_msj_m4.Fields("puerto1").Value) = False Then
                        If tableX1_sms_msj_m4.Fields("puerto1").Value.ToString <> "" Then
                            If IsDBNull(tableX1_sms_msj_m4.Fields("puerto1").Value) = False Then
                                If tableX1_sms_msj_m4.Fields("puerto1").Value.ToString <> "" Then
                                    If IsDBNull(tableX1_sms_msj_m4.Fields("num_bits1").Value) = False Then
                                        If tableX1_sms_msj_m4.Fields("num_bits1").Value.ToString <> "" Then
                                            If IsDBNull(tableX1_sms_msj_m4.Fields("pariedad1").Value) = False Then
                                                If tableX1_sms_msj_m4.Fields("pariedad1").Value.ToString <> "" Then
                                                    If IsDBNull(tableX1_sms_msj_m4.Fields("velocidad1").Value) = False Then
                                                        If tableX1_sms_msj_m4.Fields("velocidad1").Value.ToString <> "" Then
                                                            If IsDBNull(tableX1_sms_msj_m4.Fields("bits1").Value) = False Then
                                                                If tableX1_sms_msj_m4.Fields("bits1").Value.ToString <> "" Then
                                                                    ' fecha and hora take whatever fecha_mon and
                                                                    ' hora_mon hold when this runs, not a fresh reading
                                                                    ' of the clock.
                                                                    ejecuta_sql_param(dbs, "insert into " + tb_sms_msj_58_m4 + " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m4, nom_cuenta_sms_msj_m4, particion_sms_msj_m4, tipo_sms_msj_m4, prioridad_sms_msj_m4, codigo_sms_msj_m4, descripcion_sms_msj_m4, num_part_sms_msj_m4, urlmaps_sms_msj_m4, num_sms_sms_msj_m4, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m4 = 2 Then
                    ' The same gate as port 1, applied to the columns ending in 2; ports 3 and 4
                    ' follow the same pattern.
                    If IsDBNull(tableX1_sms_msj_m4.Fields("puerto2").Value) = False Then
                        If tableX1_sms_msj_m4.Fields("puerto2").Value.ToString <> "" Then
                            If IsDBNull(tableX1_sms_msj_m4.Fields("puerto2").Value) = False Then
                                If tableX1_sms_msj_m4.Fields("puerto2").Value.ToString <> "" Then
                                    If IsDBNull(tableX1_sms_msj_m4.Fields("num_bits2").Value) = False Then
                                        If tableX1_sms_msj_m4.Fields("num_bits2").Value.ToString <> "" Then
                                            If IsDBNull(tableX1_sms_msj_m4.Fields("pariedad2").Value) = False Then
                                                If tableX1_sms_msj_m4.Fields("pariedad2").Value.ToString <> "" Then
                                                    If IsDBNull(tableX1_sms_msj_m4.Fields("velocidad2").Value) = False Then
                                                        If tableX1_sms_msj_m4.Fields("velocidad2").Value.ToString <> "" Then
                                                            If IsDBNull(tableX1_sms_msj_m4.Fields("bits2").Value) = False Then
                                                                If tableX1_sms_msj_m4.Fields("bits2").Value.ToString <> "" Then
                                                                    ejecuta_sql_param(dbs, "insert into " + tb_sms_msj_58_m4 + " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m4, nom_cuenta_sms_msj_m4, particion_sms_msj_m4, tipo_sms_msj_m4, prioridad_sms_msj_m4, codigo_sms_msj_m4, descripcion_sms_msj_m4, num_part_sms_msj_m4, urlmaps_sms_msj_m4, num_sms_sms_msj_m4, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m4 = 3 Then
                    If IsDBNull(tableX1_sms_msj_m4.Fields("puerto3").Value) = False Then
                        If tableX1_sms_msj_m4.Fields("puerto3").Value.ToString <> "" Then
                            If IsDBNull(tableX1_sms_msj_m4.Fields("puerto3").Value) = False Then
                                If tableX1_sms_msj_m4.Fields("puerto3").Value.ToString <> "" Then
                                    If IsDBNull(tableX1_sms_msj_m4.Fields("num_bits3").Value) = False Then
                                        If tableX1_sms_msj_m4.Fields("num_bits3").Value.ToString <> "" Then
                                            If IsDBNull(tableX1_sms_msj_m4.Fields("pariedad3").Value) = False Then
                                                If tableX1_sms_msj_m4.Fields("pariedad3").Value.ToString <> "" Then
                                                    If IsDBNull(tableX1_sms_msj_m4.Fields("velocidad3").Value) = False Then
                                                        If tableX1_sms_msj_m4.Fields("velocidad3").Value.ToString <> "" Then
                                                            If IsDBNull(tableX1_sms_msj_m4.Fields("bits3").Value) = False Then
                                                                If tableX1_sms_msj_m4.Fields("bits3").Value.ToString <> "" Then
                                                                    ejecuta_sql_param(dbs, "insert into " + tb_sms_msj_58_m4 + " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m4, nom_cuenta_sms_msj_m4, particion_sms_msj_m4, tipo_sms_msj_m4, prioridad_sms_msj_m4, codigo_sms_msj_m4, descripcion_sms_msj_m4, num_part_sms_msj_m4, urlmaps_sms_msj_m4, num_sms_sms_msj_m4, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m4 = 4 Then
                    If IsDBNull(tableX1_sms_msj_m4.Fields("puerto4").Value) = False Then
                        If tableX1_sms_msj_m4.Fields("puerto4").Value.ToString <> "" Then
                            If IsDBNull(tableX1_sms_msj_m4.Fields("puerto4").Value) = False Then
                                If tableX1_sms_msj_m4.Fields("puerto4").Value.ToString <> "" Then
                                    If IsDBNull(tableX1_sms_msj_m4.Fields("num_bits4").Value) = False Then
                                        If tableX1_sms_msj_m4.Fields("num_bits4").Value.ToString <> "" Then
                                            If IsDBNull(tableX1_sms_msj_m4.Fields("pariedad4").Value) = False Then
                                                If tableX1_sms_msj_m4.Fields("pariedad4").Value.ToString <> "" Then
                                                    If IsDBNull(tableX1_sms_msj_m4.Fields("velocidad4").Value) = False Then
                                                        If tableX1_sms_msj_m4.Fields("velocidad4").Value.ToString <> "" Then
                                                            If IsDBNull(tableX1_sms_msj_m4.Fields("bits4").Value) = False Then
                                                                If tableX1_sms_msj_m4.Fields("bits4").Value.ToString <> "" Then
                                                                    ejecuta_sql_param(dbs, "insert into " + tb_sms_msj_58_m4 + " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m4, nom_cuenta_sms_msj_m4, particion_sms_msj_m4, tipo_sms_msj_m4, prioridad_sms_msj_m4, codigo_sms_msj_m4, descripcion_sms_msj_m4, num_part_sms_msj_m4, urlmaps_sms_msj_m4, num_sms_sms_msj_m4, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m4 = 5 Then
                    ' Port 5 is gated on three script columns instead of the serial-style settings
                    ' used by ports 1 to 4.
                    If IsDBNull(tableX1_sms_msj_m4.Fields("script1").Value) = False Then
                        If tableX1_sms_msj_m4.Fields("script1").Value.ToString <> "" Then
                            If IsDBNull(tableX1_sms_msj_m4.Fields("script2").Value) = False Then
                                If tableX1_sms_msj_m4.Fields("script2").Value.ToString <> "" Then
                                    If IsDBNull(tableX1_sms_msj_m4.Fields("script3").Value) = False Then
                                        If tableX1_sms_msj_m4.Fields("script3").Value.ToString <> "" Then
                                            ejecuta_sql_param(dbs, "insert into " + tb_sms_msj_58_m4 + " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m4, nom_cuenta_sms_msj_m4, particion_sms_msj_m4, tipo_sms_msj_m4, prioridad_sms_msj_m4, codigo_sms_msj_m4, descripcion_sms_msj_m4, num_part_sms_msj_m4, urlmaps_sms_msj_m4, num_sms_sms_msj_m4, fecha_mon, hora_mon)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf puerto_sms_msj_m4 = 6 Then
                    ' Port 6 needs only script1_1 to be set.
                    If IsDBNull(tableX1_sms_msj_m4.Fields("script1_1").Value) = False Then
                        If tableX1_sms_msj_m4.Fields("script1_1").Value.ToString <> "" Then
                            ejecuta_sql_param(dbs, "insert into " + tb_sms_msj_58_m4 + " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m4, nom_cuenta_sms_msj_m4, particion_sms_msj_m4, tipo_sms_msj_m4, prioridad_sms_msj_m4, codigo_sms_msj_m4, descripcion_sms_msj_m4, num_part_sms_msj_m4, urlmaps_sms_msj_m4, num_sms_sms_msj_m4, fecha_mon, hora_mon)
                        End If
                    End If
                End If
            End If
            ' On success the recordset is closed here; the Catch closes it instead when an
            ' exception occurs.
            tableX1_sms_msj_m4.Close()
            tableX1_sms_msj_m4 = Nothing
        Catch ex As Exception
            ' If Open itself failed, State stays zero and Close is skipped.
            If tableX1_sms_msj_m4 IsNot Nothing AndAlso tableX1_sms_msj_m4.State > 0 Then tableX1_sms_msj_m4.Close()
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - sms_msj-1 al 6" + cuenta_sms_msj_m4 + " - " + nom_cuenta_sms_msj_m4 + " num_part: " + num_part_sms_msj_m4 + " codigo: " + codigo_sms_msj_m4 + " particion:" + particion_sms_msj_m4 + " descrip: " + descripcion_sms_msj_m4)
        End Try
        ' Port 7 runs in its own Try after the sms_conf block, so a failed sms_conf read or an
        ' earlier failed insert does not stop it.
        Try
            If puerto_sms_msj_m4 = 7 Then
                If telefono = True Then
                    ejecuta_sql_param(dbs, "insert into " + tb_sms_msj_58_m4 + " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m4, nom_cuenta_sms_msj_m4, particion_sms_msj_m4, tipo_sms_msj_m4, prioridad_sms_msj_m4, codigo_sms_msj_m4, descripcion_sms_msj_m4, num_part_sms_msj_m4, urlmaps_sms_msj_m4, num_sms_sms_msj_m4, fecha_mon, hora_mon)
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - sms_msj 7" + cuenta_sms_msj_m4 + " - " + nom_cuenta_sms_msj_m4 + " num_part: " + num_part_sms_msj_m4 + " codigo: " + codigo_sms_msj_m4 + " particion:" + particion_sms_msj_m4 + " descrip: " + descripcion_sms_msj_m4)
        End Try
    End Function
    ''' <summary>
    ''' Returns True when us_zn holds only digit characters whose value equals bus_uszn. For
    ''' example, "0042" with 42 passes the loop, Val gives 42 and the result is True, while "4a"
    ''' fails at the second character. An empty string skips the loop and Val gives 0, so it matches
    ''' a bus value of 0. A digit string too large for Integer makes CInt overflow, and the Catch
    ''' returns False.
    ''' </summary>
    Private Function us_zn1_id(ByVal bus_uszn_m4 As Integer, ByVal us_zn_m4 As String) As Boolean
        Try
            Dim i As Integer
            For i = 1 To Len(us_zn_m4)
                ' Each character is tested on its own, so a sign, point or space anywhere in the
                ' string fails the check.
                If IsNumeric(Mid(us_zn_m4, i, 1)) = False Then
                    Return False
                End If
            Next
            Dim tp_s_n_m1 As Integer = CInt(Val(us_zn_m4))
            Dim bus_uszn_m1 As Double = Val(bus_uszn_m4)
            ' The Integer argument is also passed through Val, so both sides are compared as
            ' numbers and leading zeros in us_zn do not matter.
            If tp_s_n_m1 = bus_uszn_m1 Then Return True
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
End Module
