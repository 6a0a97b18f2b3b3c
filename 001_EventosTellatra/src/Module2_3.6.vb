Imports System.Runtime.InteropServices
Imports System.IO.Ports
Imports ADODB
Imports System.Net.Mail



Module Module2_3

    ''' <summary>
    ''' Records one reported alarm event in the eventos_reportados table of the db_app database, but
    ''' only when that schema exists and carga_db succeeds. Any exception is caught, both ADO
    ''' objects are closed, and the error is logged, so callers never see it.
    ''' </summary>
    Private Function carga_db_app(ByVal codigo_CDB_m3 As String, ByVal descripcion_CDB_m3 As String, ByVal cuenta_CDB_m3 As String, ByVal nom_cuenta_CDB_m3 As String, ByVal num_part_CDB_m3 As String, ByVal particion_CDB_m3 As String, ByVal tipo_CDB_m3 As String) As Boolean
        ' The connection starts unopened. It is handed to carga_db together with "db_app", and the
        ' insert below uses it only after carga_db returns True.
        Dim conn As New ADODB.Connection
        Dim rs As New ADODB.Recordset
        Try

            ' Probes the schemata table through base_ver for a row named db_app. With no such row,
            ' EOF is true and nothing is written, with no error raised.
            rs.Open("select schema_name from schemata WHERE schema_name = 'db_app'", base_ver, CursorTypeEnum.adOpenUnspecified, LockTypeEnum.adLockUnspecified)
            If Not rs.EOF Then
                ' The insert runs on conn, not on base_ver, so whatever carga_db leaves in conn
                ' decides which database receives the row.
                If carga_db(conn, "db_app") = True Then
                    ' Ten values fill the ten "?" placeholders in column order. The three time
                    ' stamps come from Now converted to UTC and back, which gives the local clock.
                    ' fecha_reporte is year-month-day with dashes, hora_reporte is 24-hour
                    ' HH:mm:ss, and fecha_creacion puts year first and then the time, in one
                    ' string.
                    Dim ahora_CDB_m3 As Date = Now.ToUniversalTime.ToLocalTime
                    ejecuta_insert_param(conn, "insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values (?,?,?,?,?,?,?,?,?,?)",
                                 codigo_CDB_m3,
                                 descripcion_CDB_m3,
                                 Format(ahora_CDB_m3, "yyyy-MM-dd"),
                                 Format(ahora_CDB_m3, "HH:mm:ss"),
                                 cuenta_CDB_m3,
                                 Format(ahora_CDB_m3, "yyyy-MM-dd HH:mm:ss"),
                                 nom_cuenta_CDB_m3,
                                 num_part_CDB_m3,
                                 particion_CDB_m3,
                                 tipo_CDB_m3)

                End If
            End If
            ' State above zero means the object is not closed (adStateClosed is 0), so Close is
            ' only called on open objects. The same cleanup is repeated in the Catch block.
            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            If Not conn Is Nothing Then
                If conn.State > 0 Then
                    conn.Close()
                End If
                conn = Nothing
            End If
        Catch ex As Exception
            ' Runs when the probe, carga_db or the insert throws. It releases whatever was opened
            ' before the failure, using the same State test as the normal path.
            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            If Not conn Is Nothing Then
                If conn.State > 0 Then
                    conn.Close()
                End If
                conn = Nothing
            End If
            ' The legacy Err object is reset before logging. The log text carries the account,
            ' partition, code and description so the failing event can be identified.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.3 - verifica_single_sms_mail_notify - db_app" & cuenta_CDB_m3 & " - " & nom_cuenta_CDB_m3 &
                       " num_part: " & num_part_CDB_m3 & " codigo: " & codigo_CDB_m3 & " particion:" & particion_CDB_m3 & " descrip: " & descripcion_CDB_m3)
        End Try
    End Function

    ''' <summary>
    ''' Runs one parameterised statement on an already open connection. Each value in valores binds
    ''' positionally to the next "?" in sql, so the order of the arguments must match the order of
    ''' the placeholders. Exceptions are not caught here and reach the caller's Try block.
    ''' </summary>
    Private Sub ejecuta_insert_param(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As String)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        For Each valor As String In valores
            ' A Nothing argument is bound as an empty string instead of a null.
            valor = If(valor, "")
            ' Every value is bound as an input adVarWChar whose declared size is its length, but
            ' never below 1. For example, "abc" gets size 3 and "" gets size 1. Values are always
            ' sent as text, whatever the column type.
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
        Next
        ' Executes without a result set. The command is tied to conexion, so that connection must
        ' stay open until this call returns.
        cmd.Execute()
    End Sub

    ''' <summary>
    ''' Queues one SMS for an account in the table of the chosen channel, selected by
    ''' puerto_sms_msj_m3. Channels 1 to 6 are queued only if sms_conf holds the needed settings,
    ''' and channel 7 only if telefono is True. Errors in either stage are logged separately.
    ''' </summary>
    Friend Function sms_msj(ByVal cuenta_sms_msj_m3 As String, ByVal nom_cuenta_sms_msj_m3 As String, ByVal particion_sms_msj_m3 As String, ByVal tipo_sms_msj_m3 As String, ByVal prioridad_sms_msj_m3 As String, ByVal codigo_sms_msj_m3 As String, ByVal descripcion_sms_msj_m3 As String,
                            ByVal num_part_sms_msj_m3 As String, ByVal num_sms_sms_msj_m3 As String, ByVal puerto_sms_msj_m3 As String, ByVal urlmaps_sms_msj_m3 As String) As Boolean
        ' The raw puerto text becomes the table suffix, so "3" targets sms_msj_3.
        Dim tabla_sms_msj As String = "sms_msj_" & puerto_sms_msj_m3
        Dim rs As New ADODB.Recordset
        Try
            ' Only the first row of sms_conf is examined. If the table is empty, channels 1 to 6
            ' queue nothing.
            rs.Open("select * from sms_conf", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If Not rs.EOF Then
                ' For channels 1 to 4, the matching numbered fields puertoN, num_bitsN, pariedadN,
                ' velocidadN and bitsN must all be non-null and non-empty before the insert.
                ' Otherwise the message is silently dropped. CDbl throws on non-numeric text,
                ' which is caught and logged below.
                If CDbl(puerto_sms_msj_m3) = 1 Then
                    If Not IsDBNull(rs.Fields("puerto1").Value) AndAlso rs.Fields("puerto1").Value.ToString <> "" Then
                        If Not IsDBNull(rs.Fields("puerto1").Value) AndAlso rs.Fields("puerto1").Value.ToString <> "" Then
                            If Not IsDBNull(rs.Fields("num_bits1").Value) AndAlso rs.Fields("num_bits1").Value.ToString <> "" Then
                                If Not IsDBNull(rs.Fields("pariedad1").Value) AndAlso rs.Fields("pariedad1").Value.ToString <> "" Then
                                    If Not IsDBNull(rs.Fields("velocidad1").Value) AndAlso rs.Fields("velocidad1").Value.ToString <> "" Then
                                        If Not IsDBNull(rs.Fields("bits1").Value) AndAlso rs.Fields("bits1").Value.ToString <> "" Then
                                            ' The arguments follow the column list rather than
                                            ' this function's parameter order: urlmaps goes to url
                                            ' before num_sms goes to num_sms1. fecha and hora take
                                            ' the shared fecha_mon and hora_mon values instead of
                                            ' the current time.
                                            ejecuta_insert_param(dbs, "insert into " & tabla_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m3, nom_cuenta_sms_msj_m3, particion_sms_msj_m3, tipo_sms_msj_m3, prioridad_sms_msj_m3, codigo_sms_msj_m3, descripcion_sms_msj_m3, num_part_sms_msj_m3, urlmaps_sms_msj_m3, num_sms_sms_msj_m3, fecha_mon, hora_mon)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf CDbl(puerto_sms_msj_m3) = 2 Then
                    If Not IsDBNull(rs.Fields("puerto2").Value) AndAlso rs.Fields("puerto2").Value.ToString <> "" Then
                        If Not IsDBNull(rs.Fields("puerto2").Value) AndAlso rs.Fields("puerto2").Value.ToString <> "" Then
                            If Not IsDBNull(rs.Fields("num_bits2").Value) AndAlso rs.Fields("num_bits2").Value.ToString <> "" Then
                                If Not IsDBNull(rs.Fields("pariedad2").Value) AndAlso rs.Fields("pariedad2").Value.ToString <> "" Then
                                    If Not IsDBNull(rs.Fields("velocidad2").Value) AndAlso rs.Fields("velocidad2").Value.ToString <> "" Then
                                        If Not IsDBNull(rs.Fields("bits2").Value) AndAlso rs.Fields("bits2").Value.ToString <> "" Then
                                            ejecuta_insert_param(dbs, "insert into " & tabla_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m3, nom_cuenta_sms_msj_m3, particion_sms_msj_m3, tipo_sms_msj_m3, prioridad_sms_msj_m3, codigo_sms_msj_m3, descripcion_sms_msj_m3, num_part_sms_msj_m3, urlmaps_sms_msj_m3, num_sms_sms_msj_m3, fecha_mon, hora_mon)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf CDbl(puerto_sms_msj_m3) = 3 Then
                    If Not IsDBNull(rs.Fields("puerto3").Value) AndAlso rs.Fields("puerto3").Value.ToString <> "" Then
                        If Not IsDBNull(rs.Fields("puerto3").Value) AndAlso rs.Fields("puerto3").Value.ToString <> "" Then
                            If Not IsDBNull(rs.Fields("num_bits3").Value) AndAlso rs.Fields("num_bits3").Value.ToString <> "" Then
                                If Not IsDBNull(rs.Fields("pariedad3").Value) AndAlso rs.Fields("pariedad3").Value.ToString <> "" Then
                                    If Not IsDBNull(rs.Fields("velocidad3").Value) AndAlso rs.Fields("velocidad3").Value.ToString <> "" Then
                                        If Not IsDBNull(rs.Fields("bits3").Value) AndAlso rs.Fields("bits3").Value.ToString <> "" Then
                                            ejecuta_insert_param(dbs, "insert into " & tabla_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m3, nom_cuenta_sms_msj_m3, particion_sms_msj_m3, tipo_sms_msj_m3, prioridad_sms_msj_m3, codigo_sms_msj_m3, descripcion_sms_msj_m3, num_part_sms_msj_m3, urlmaps_sms_msj_m3, num_sms_sms_msj_m3, fecha_mon, hora_mon)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf CDbl(puerto_sms_msj_m3) = 4 Then
                    If Not IsDBNull(rs.Fields("puerto4").Value) AndAlso rs.Fields("puerto4").Value.ToString <> "" Then
                        If Not IsDBNull(rs.Fields("puerto4").Value) AndAlso rs.Fields("puerto4").Value.ToString <> "" Then
                            If Not IsDBNull(rs.Fields("num_bits4").Value) AndAlso rs.Fields("num_bits4").Value.ToString <> "" Then
                                If Not IsDBNull(rs.Fields("pariedad4").Value) AndAlso rs.Fields("pariedad4").Value.ToString <> "" Then
                                    If Not IsDBNull(rs.Fields("velocidad4").Value) AndAlso rs.Fields("velocidad4").Value.ToString <> "" Then
                                        If Not IsDBNull(rs.Fields("bits4").Value) AndAlso rs.Fields("bits4").Value.ToString <> "" Then
                                            ejecuta_insert_param(dbs, "insert into " & tabla_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m3, nom_cuenta_sms_msj_m3, particion_sms_msj_m3, tipo_sms_msj_m3, prioridad_sms_msj_m3, codigo_sms_msj_m3, descripcion_sms_msj_m3, num_part_sms_msj_m3, urlmaps_sms_msj_m3, num_sms_sms_msj_m3, fecha_mon, hora_mon)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf CDbl(puerto_sms_msj_m3) = 5 Then
                    ' Channel 5 requires all three of script1, script2 and script3 to be set.
                    If Not IsDBNull(rs.Fields("script1").Value) AndAlso rs.Fields("script1").Value.ToString <> "" Then
                        If Not IsDBNull(rs.Fields("script2").Value) AndAlso rs.Fields("script2").Value.ToString <> "" Then
                            If Not IsDBNull(rs.Fields("script3").Value) AndAlso rs.Fields("script3").Value.ToString <> "" Then
                                ejecuta_insert_param(dbs, "insert into " & tabla_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m3, nom_cuenta_sms_msj_m3, particion_sms_msj_m3, tipo_sms_msj_m3, prioridad_sms_msj_m3, codigo_sms_msj_m3, descripcion_sms_msj_m3, num_part_sms_msj_m3, urlmaps_sms_msj_m3, num_sms_sms_msj_m3, fecha_mon, hora_mon)
                            End If
                        End If
                    End If
                ElseIf CDbl(puerto_sms_msj_m3) = 6 Then
                    ' Channel 6 depends only on script1_1.
                    If Not IsDBNull(rs.Fields("script1_1").Value) AndAlso rs.Fields("script1_1").Value.ToString <> "" Then
                        ejecuta_insert_param(dbs, "insert into " & tabla_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m3, nom_cuenta_sms_msj_m3, particion_sms_msj_m3, tipo_sms_msj_m3, prioridad_sms_msj_m3, codigo_sms_msj_m3, descripcion_sms_msj_m3, num_part_sms_msj_m3, urlmaps_sms_msj_m3, num_sms_sms_msj_m3, fecha_mon, hora_mon)
                    End If
                End If
            End If

            ' Reached only when no exception occurred. Any puerto value other than 1 to 6,
            ' including 7, arrives here with nothing inserted.
            rs.Close()
            rs = Nothing
        Catch ex As Exception
            If rs IsNot Nothing AndAlso rs.State > 0 Then rs.Close()
            ' A failure in the sms_conf stage is logged under a label separate from the channel 7
            ' stage, and execution continues to the next Try.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - sms_msj-1 al 6" & cuenta_sms_msj_m3 & " - " & nom_cuenta_sms_msj_m3 & " " &
                       "num_part: " & num_part_sms_msj_m3 & " codigo: " & codigo_sms_msj_m3 & " " &
                       "particion:" & particion_sms_msj_m3 & " descrip: " & descripcion_sms_msj_m3)
        End Try
        ' Channel 7 sits in its own Try, so a missing or failing sms_conf read does not prevent
        ' it. A non-numeric puerto throws again here and is logged a second time, under the
        ' channel 7 label.
        Try
            If CDbl(puerto_sms_msj_m3) = 7 Then
                ' No sms_conf field is consulted for this channel. The shared telefono flag alone
                ' decides whether the message is queued.
                If telefono = True Then
                    ejecuta_insert_param(dbs, "insert into " & tabla_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m3, nom_cuenta_sms_msj_m3, particion_sms_msj_m3, tipo_sms_msj_m3, prioridad_sms_msj_m3, codigo_sms_msj_m3, descripcion_sms_msj_m3, num_part_sms_msj_m3, urlmaps_sms_msj_m3, num_sms_sms_msj_m3, fecha_mon, hora_mon)
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - sms_msj 7" & cuenta_sms_msj_m3 & " - " & nom_cuenta_sms_msj_m3 & " " &
                       "num_part: " & num_part_sms_msj_m3 & " codigo: " & codigo_sms_msj_m3 & " " &
                       "particion:" & particion_sms_msj_m3 & " descrip: " & descripcion_sms_msj_m3)
        End Try
    End Function

    ''' <summary>
    ''' Checks whether the text us_zn_m3 names the same number as bus_uszn_m3. It returns False for
    ''' any non-digit character or any conversion error, and never throws.
    ''' </summary>
    Private Function us_zn1_id(ByVal bus_uszn_m3 As Integer, ByVal us_zn_m3 As String) As Boolean
        Try

            'veriva si es numerico
            For J = 1 To Len(us_zn_m3) Step 1
                ' Each character is tested on its own with IsNumeric, so a letter anywhere rejects
                ' the whole string. For example, "7a" fails at "a". An empty string skips the loop
                ' entirely.
                If IsNumeric(Mid(us_zn_m3, J, 1)) = False Then
                    Return False
                End If
            Next
            ' Val turns the digits into a number, so leading zeros are ignored: "007" against 7
            ' gives True. An empty string has Val 0 and therefore matches 0. Digit strings beyond
            ' the Integer range make CInt overflow.
            If CInt(Val(us_zn_m3)) = Val(CInt(bus_uszn_m3)) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' The overflow from CInt and any other exception end here as a plain mismatch.
            Return False
        End Try
    End Function

End Module
