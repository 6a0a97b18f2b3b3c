' Stores event records through ADO. carga_db_app logs an event into eventos_reportados of the
' db_app database when that schema exists. sms_msj queues an event into a per-port sms_msj_N table
' once the sms_conf settings for that port are filled in. Both pass their SQL and values to
' ejecuta_insert_param_m2, which binds each value as a positional text parameter, so the value
' order must match the ? placeholders. sms_msj also uses module-level state: the open connection
' dbs, the fecha_mon and hora_mon values stamped on each row, and the telefono flag for port 7.
' Exceptions are not rethrown: each Try block sends the message and the event fields to
' errors_log, and us_zn1_id separately checks that a digit string equals a given integer.
Imports System.Configuration.Install
Imports System.ServiceProcess
Imports System.Data.OleDb
Imports System.Threading.Thread
Imports System.DBNull

Partial Module Module2_2


    ''' <summary>
    ''' Inserts one event row only when a schema named db_app is listed in schemata on base_ver and
    ''' carga_db returns True for dbs_db_app. Otherwise nothing is written and nothing is logged.
    ''' The connection and recordset are created here and closed on both the normal and the error
    ''' path, so no other caller shares them.
    ''' </summary>
    Private Function carga_db_app(ByVal codigo_CDB_m2 As String, ByVal descripcion_CDB_m2 As String, ByVal cuenta_CDB_m2 As String, ByVal nom_cuenta_CDB_m2 As String, ByVal num_part_CDB_m2 As String, ByVal particion_CDB_m2 As String, ByVal tipo_CDB_m2 As String) As Boolean
        Dim dbs_db_app As New ADODB.Connection
        Dim rs_db_app As New ADODB.Recordset
        Try
            rs_db_app.Open("select schema_name from schemata WHERE schema_name = 'db_app'", base_ver)
            ' Only whether any row comes back matters: EOF = False means the db_app schema is
            ' listed.
            If rs_db_app.EOF = False Then
                If carga_db(dbs_db_app, "db_app") = True Then
                    ' Converting to UTC and back to local leaves the local wall-clock time. All
                    ' three stamps below come from this single captured value, so the date, time
                    ' and creation columns always describe the same instant.
                    Dim ahora_CDB_m2 As Date = Now.ToUniversalTime.ToLocalTime
                    ' Ten values for ten placeholders, in column order. fecha_reporte is
                    ' year-first and hora_reporte is 24-hour, while fecha_creacion repeats both
                    ' day-first, so the same instant is stored in two text layouts.
                    ejecuta_insert_param_m2(dbs_db_app, "insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values (?,?,?,?,?,?,?,?,?,?)", codigo_CDB_m2, descripcion_CDB_m2, Format(ahora_CDB_m2, "yyyy-MM-dd"), Format(ahora_CDB_m2, "HH:mm:ss"), cuenta_CDB_m2, Format(ahora_CDB_m2, "dd-MM-yyyy HH:mm:ss"), nom_cuenta_CDB_m2, num_part_CDB_m2, particion_CDB_m2, tipo_CDB_m2)
                End If
            End If
            ' State > 0 means the ADO object is not closed (adStateClosed is 0), so Close is
            ' called only on an open object, and a recordset that never opened is skipped.
            If rs_db_app IsNot Nothing Then
                If rs_db_app.State > 0 Then
                    rs_db_app.Close()
                End If
                rs_db_app = Nothing
            End If
            If dbs_db_app IsNot Nothing Then
                If dbs_db_app.State > 0 Then
                    dbs_db_app.Close()
                End If
                dbs_db_app = Nothing
            End If
        Catch ex As Exception
            ' The error path repeats the same cleanup, because the recordset or connection may
            ' still be open when the query, carga_db or the insert throws.
            If rs_db_app IsNot Nothing Then
                If rs_db_app.State > 0 Then
                    rs_db_app.Close()
                End If
                rs_db_app = Nothing
            End If
            If dbs_db_app IsNot Nothing Then
                If dbs_db_app.State > 0 Then
                    dbs_db_app.Close()
                End If
                dbs_db_app = Nothing
            End If
            Err.Clear()
            ' The exception is swallowed here. The log context carries the account, partition,
            ' code and description so the failing event can be identified.
            errors_log(ex.Message, "Servidor - Module2.2 - verifica_single_sms_mail_notify - db_app" + cuenta_CDB_m2 + " - " + nom_cuenta_CDB_m2 + " num_part: " + num_part_CDB_m2 + " codigo: " + codigo_CDB_m2 + " particion:" + particion_CDB_m2 + " descrip: " + descripcion_CDB_m2)
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterized statement with one unnamed input parameter per value, appended in
    ''' argument order, because ADO binds ? markers by position. The count and order of valores_m2
    ''' must therefore match the markers in sentencia_m2. Each value is sent as adVarWChar text
    ''' whatever the column type, leaving any conversion to the database. Errors from Execute are
    ''' not caught here and reach the caller's Try block.
    ''' </summary>
    Private Sub ejecuta_insert_param_m2(ByVal conexion_m2 As ADODB.Connection, ByVal sentencia_m2 As String, ByVal ParamArray valores_m2() As String)
        Dim comando_m2 As New ADODB.Command
        comando_m2.ActiveConnection = conexion_m2
        comando_m2.CommandText = sentencia_m2
        For Each valor_m2 As String In valores_m2
            ' A Nothing value is bound as an empty string, so .Length below cannot fail.
            Dim texto_m2 As String = If(valor_m2, "")
            ' The declared size is the text length but never below 1, so an empty string still
            ' gets a non-zero size, as ADO expects for variable-length parameters. For example, ""
            ' gets size 1 and "ABC" gets size 3.
            comando_m2.Parameters.Append(comando_m2.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(texto_m2.Length, 1), texto_m2))
        Next
        comando_m2.Execute()
    End Sub

    ''' <summary>
    ''' Queues one event into the table for the given port after checking that port's settings in
    ''' the first sms_conf row. Ports 1 to 4 need puertoN, num_bitsN, pariedadN, velocidadN and
    ''' bitsN to be non-null and non-empty. Port 5 needs script1, script2 and script3, and port 6
    ''' needs script1_1. Port 7 ignores sms_conf and depends only on telefono. When a check fails or
    ''' sms_conf has no rows, nothing is inserted and nothing is logged.
    ''' </summary>
    Friend Function sms_msj(ByVal cuenta_sms_msj_m2 As String, ByVal nom_cuenta_sms_msj_m2 As String, ByVal particion_sms_msj_m2 As String, ByVal tipo_sms_msj_m2 As String, ByVal prioridad_sms_msj_m2 As String, ByVal codigo_sms_msj_m2 As String, ByVal descripcion_sms_msj_m2 As String, ByVal num_part_sms_msj_m2 As String, ByVal num_sms_sms_msj_m2 As String, ByVal puerto_sms_msj_m2 As String, ByVal urlmaps_sms_msj_m2 As String) As Boolean
        Dim tabla_rep As String
        ' Placeholders bind values only, so the table name is built by concatenation: puerto "3"
        ' targets sms_msj_3.
        tabla_rep = "sms_msj_" + puerto_sms_msj_m2
        ' Twelve columns. Each call site passes urlmaps before num_sms to line up with url and
        ' num_sms1, and ends with fecha_mon and hora_mon for fecha and hora.
        Dim sql_insert As String = "insert into " + tabla_rep + " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)"
        Dim rs_sms_msj As New ADODB.Recordset
        Try
            rs_sms_msj.Open("select * from sms_conf", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_sms_msj.EOF = False Then

                ' The string port is compared with an integer, so it is converted to a number
                ' first: "1" and "01" both take this branch. A non-numeric value throws, and the
                ' Catch below logs it.
                If puerto_sms_msj_m2 = 1 Then 'para preparar el envios del msj--------
                    ' IsDBNull is tested before ToString so a null field is rejected before it is
                    ' read as text, and the text must also be non-empty.
                    If IsDBNull(rs_sms_msj.Fields("puerto1").Value) = False Then
                        If rs_sms_msj.Fields("puerto1").Value.ToString <> "" Then
                            If IsDBNull(rs_sms_msj.Fields("puerto1").Value) = False Then
                                If rs_sms_msj.Fields("puerto1").Value.ToString <> "" Then
                                    If IsDBNull(rs_sms_msj.Fields("num_bits1").Value) = False Then
                                        If rs_sms_msj.Fields("num_bits1").Value.ToString <> "" Then
                                            If IsDBNull(rs_sms_msj.Fields("pariedad1").Value) = False Then
                                                If rs_sms_msj.Fields("pariedad1").Value.ToString <> "" Then
                                                    If IsDBNull(rs_sms_msj.Fields("velocidad1").Value) = False Then
                                                        If rs_sms_msj.Fields("velocidad1").Value.ToString <> "" Then
                                                            If IsDBNull(rs_sms_msj.Fields("bits1").Value) = False Then
                                                                If rs_sms_msj.Fields("bits1").Value.ToString <> "" Then
                                                                    'inserto el evento
                                                                    ejecuta_insert_param_m2(dbs, sql_insert, cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m2 = 2 Then
                    ' Same checks as port 1, using the fields ending in 2.
                    If IsDBNull(rs_sms_msj.Fields("puerto2").Value) = False Then
                        If rs_sms_msj.Fields("puerto2").Value.ToString <> "" Then
                            If IsDBNull(rs_sms_msj.Fields("puerto2").Value) = False Then
                                If rs_sms_msj.Fields("puerto2").Value.ToString <> "" Then
                                    If IsDBNull(rs_sms_msj.Fields("num_bits2").Value) = False Then
                                        If rs_sms_msj.Fields("num_bits2").Value.ToString <> "" Then
                                            If IsDBNull(rs_sms_msj.Fields("pariedad2").Value) = False Then
                                                If rs_sms_msj.Fields("pariedad2").Value.ToString <> "" Then
                                                    If IsDBNull(rs_sms_msj.Fields("velocidad2").Value) = False Then
                                                        If rs_sms_msj.Fields("velocidad2").Value.ToString <> "" Then
                                                            If IsDBNull(rs_sms_msj.Fields("bits2").Value) = False Then
                                                                If rs_sms_msj.Fields("bits2").Value.ToString <> "" Then
                                                                    'inserto el evento
                                                                    ejecuta_insert_param_m2(dbs, sql_insert, cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m2 = 3 Then
                    ' Same checks as port 1, using the fields ending in 3.
                    If IsDBNull(rs_sms_msj.Fields("puerto3").Value) = False Then
                        If rs_sms_msj.Fields("puerto3").Value.ToString <> "" Then
                            If IsDBNull(rs_sms_msj.Fields("puerto3").Value) = False Then
                                If rs_sms_msj.Fields("puerto3").Value.ToString <> "" Then
                                    If IsDBNull(rs_sms_msj.Fields("num_bits3").Value) = False Then
                                        If rs_sms_msj.Fields("num_bits3").Value.ToString <> "" Then
                                            If IsDBNull(rs_sms_msj.Fields("pariedad3").Value) = False Then
                                                If rs_sms_msj.Fields("pariedad3").Value.ToString <> "" Then
                                                    If IsDBNull(rs_sms_msj.Fields("velocidad3").Value) = False Then
                                                        If rs_sms_msj.Fields("velocidad3").Value.ToString <> "" Then
                                                            If IsDBNull(rs_sms_msj.Fields("bits3").Value) = False Then
                                                                If rs_sms_msj.Fields("bits3").Value.ToString <> "" Then
                                                                    'inserto el evento
                                                                    ejecuta_insert_param_m2(dbs, sql_insert, cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m2 = 4 Then
                    ' Same checks as port 1, using the fields ending in 4.
                    If IsDBNull(rs_sms_msj.Fields("puerto4").Value) = False Then
                        If rs_sms_msj.Fields("puerto4").Value.ToString <> "" Then
                            If IsDBNull(rs_sms_msj.Fields("puerto4").Value) = False Then
                                If rs_sms_msj.Fields("puerto4").Value.ToString <> "" Then
                                    If IsDBNull(rs_sms_msj.Fields("num_bits4").Value) = False Then
                                        If rs_sms_msj.Fields("num_bits4").Value.ToString <> "" Then
                                            If IsDBNull(rs_sms_msj.Fields("pariedad4").Value) = False Then
                                                If rs_sms_msj.Fields("pariedad4").Value.ToString <> "" Then
                                                    If IsDBNull(rs_sms_msj.Fields("velocidad4").Value) = False Then
                                                        If rs_sms_msj.Fields("velocidad4").Value.ToString <> "" Then
                                                            If IsDBNull(rs_sms_msj.Fields("bits4").Value) = False Then
                                                                If rs_sms_msj.Fields("bits4").Value.ToString <> "" Then
                                                                    'inserto el evento
                                                                    ejecuta_insert_param_m2(dbs, sql_insert, cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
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
                ElseIf puerto_sms_msj_m2 = 5 Then
                    ' Port 5 checks three script fields instead of serial settings, and all three
                    ' must be filled.
                    If IsDBNull(rs_sms_msj.Fields("script1").Value) = False Then
                        If rs_sms_msj.Fields("script1").Value.ToString <> "" Then
                            If IsDBNull(rs_sms_msj.Fields("script2").Value) = False Then
                                If rs_sms_msj.Fields("script2").Value.ToString <> "" Then
                                    If IsDBNull(rs_sms_msj.Fields("script3").Value) = False Then
                                        If rs_sms_msj.Fields("script3").Value.ToString <> "" Then
                                            'inserto el evento
                                            ejecuta_insert_param_m2(dbs, sql_insert, cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf puerto_sms_msj_m2 = 6 Then
                    ' Port 6 needs only script1_1 to be filled.
                    If IsDBNull(rs_sms_msj.Fields("script1_1").Value) = False Then
                        If rs_sms_msj.Fields("script1_1").Value.ToString <> "" Then
                            'inserto el evento
                            ejecuta_insert_param_m2(dbs, sql_insert, cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
                        End If
                    End If
                End If
            End If
            rs_sms_msj.Close()
            rs_sms_msj = Nothing

        Catch ex As Exception
            ' On failure the recordset is closed only if it is still open. The second Try below
            ' still runs afterwards.
            If rs_sms_msj IsNot Nothing AndAlso rs_sms_msj.State > 0 Then rs_sms_msj.Close()
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - sms_msj-1 al 6" + cuenta_sms_msj_m2 + " - " + nom_cuenta_sms_msj_m2 + " num_part: " + num_part_sms_msj_m2 + " codigo: " + codigo_sms_msj_m2 + " particion:" + particion_sms_msj_m2 + " descrip: " + descripcion_sms_msj_m2)
        End Try

        ' This is a separate Try, so port 7 is still handled when reading sms_conf failed above.
        ' It inserts into sms_msj_7 only while the module-level telefono flag is True. A
        ' non-numeric port throws again here, which produces a second log entry tagged sms_msj 7.
        Try
            If puerto_sms_msj_m2 = 7 Then 'para el envio de serial con tabla sms_msj_7
                If telefono = True Then
                    ejecuta_insert_param_m2(dbs, sql_insert, cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - sms_msj 7" + cuenta_sms_msj_m2 + " - " + nom_cuenta_sms_msj_m2 + " num_part: " + num_part_sms_msj_m2 + " codigo: " + codigo_sms_msj_m2 + " particion:" + particion_sms_msj_m2 + " descrip: " + descripcion_sms_msj_m2)
        End Try
    End Function




    ''' <summary>
    ''' Tells whether us_zn_m2, read as a whole number, equals bus_uszn_m2. Any non-digit character
    ''' returns False: "12a" fails at 'a', while "012" becomes 12 and matches 12. An empty string
    ''' passes the loop and Val gives 0, so it matches only 0. A digit string too large for Integer
    ''' makes CInt throw, and the Catch turns that into False.
    ''' </summary>
    Private Function us_zn1_id(ByVal bus_uszn_m2 As Integer, ByVal us_zn_m2 As String) As Boolean
        Try

            Dim pasar As Integer
            For pasar = 1 To Len(us_zn_m2)
                ' Each character is tested on its own, so only strings made entirely of characters
                ' that IsNumeric accepts singly reach the numeric comparison.
                If IsNumeric(Mid(us_zn_m2, pasar, 1)) = False Then
                    Return False
                End If
            Next

            Dim usummat1 As Integer = CInt(Val(us_zn_m2))
            ' Val receives the Integer through its text form and returns the same value as a
            ' Double, which is then compared numerically with the Integer.
            Dim usummat2 As Double = Val(bus_uszn_m2)
            If usummat1 = usummat2 Then
                Return True
            Else : Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

End Module
