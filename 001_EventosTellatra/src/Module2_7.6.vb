Imports ADODB
Imports System.IO.Ports
Imports System.Math
Imports System.Net.Mime.MediaTypeNames

Partial Module Module2_7

    ''' <summary>
    ''' Records one reported event in the eventos_reportados table of the db_app schema, but only
    ''' when that schema exists on the server reached through base_ver. If the schema is absent,
    ''' nothing is written. The recordset and the connection are released on both the success and
    ''' failure paths. Failures are written to errors_log instead of being raised to the caller.
    ''' </summary>
    Private Function carga_db_app(ByVal codigo_CDB_m7 As String, ByVal descripcion_CDB_m7 As String, ByVal cuenta_CDB_m7 As String, ByVal nom_cuenta_CDB_m7 As String, ByVal num_part_CDB_m7 As String, ByVal particion_CDB_m7 As String, ByVal tipo_CDB_m7 As String) As Boolean

        Dim dbs_2 As New ADODB.Connection
        Dim rds_2 As New ADODB.Recordset
        Try
            ' Querying schemata by name works as an existence test: an empty result (EOF) means
            ' db_app is absent, so the insert is skipped and dbs_2 is never opened.
            rds_2.Open("select schema_name from schemata WHERE schema_name = 'db_app'", base_ver)
            If Not rds_2.EOF Then
                ' carga_db receives the new connection and the schema name, and the insert runs
                ' only when it returns True.
                If carga_db(dbs_2, "db_app") Then
                    ' The ten values bind to the placeholders strictly in order, so this argument
                    ' list must stay aligned with the column list. Each timestamp converts the
                    ' current time to UTC and back, so all three are local time: the same moment
                    ' yields yyyy-MM-dd for fecha_reporte, HH:mm:ss for hora_reporte and
                    ' yyyy-MM-dd HH:mm:ss for fecha_creacion.
                    Dim ahora_CDB_m7 As Date = Now.ToUniversalTime.ToLocalTime
                    ejecuta_sql_param(dbs_2, "insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values (?,?,?,?,?,?,?,?,?,?)", codigo_CDB_m7, descripcion_CDB_m7, Format(ahora_CDB_m7, "yyyy-MM-dd"), Format(ahora_CDB_m7, "HH:mm:ss"), cuenta_CDB_m7, Format(ahora_CDB_m7, "yyyy-MM-dd HH:mm:ss"), nom_cuenta_CDB_m7, num_part_CDB_m7, particion_CDB_m7, tipo_CDB_m7)
                End If
            End If
            ' adStateClosed is zero, so any higher state means the object is open and needs Close.
            ' Checking first skips Close on objects that were never opened, such as dbs_2 when the
            ' schema was missing.
            If Not rds_2 Is Nothing Then
                If rds_2.State > ObjectStateEnum.adStateClosed Then
                    rds_2.Close()
                End If
                rds_2 = Nothing
            End If
            If Not dbs_2 Is Nothing Then
                If dbs_2.State > ObjectStateEnum.adStateClosed Then
                    dbs_2.Close()
                End If
                dbs_2 = Nothing
            End If
        Catch ex As Exception
            ' This repeats the cleanup from the success path, because an exception jumps past it.
            ' The legacy Err object is then cleared, and the message is logged together with the
            ' event's identifying fields.
            If Not rds_2 Is Nothing Then
                If rds_2.State > ObjectStateEnum.adStateClosed Then
                    rds_2.Close()
                End If
                rds_2 = Nothing
            End If
            If Not dbs_2 Is Nothing Then
                If dbs_2.State > ObjectStateEnum.adStateClosed Then
                    dbs_2.Close()
                End If
                dbs_2 = Nothing
            End If
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.7 - verifica_single_sms_mail_notify - db_app" & cuenta_CDB_m7 & " - " & nom_cuenta_CDB_m7 & " num_part: " & num_part_CDB_m7 & " codigo: " & codigo_CDB_m7 & " particion:" & particion_CDB_m7 & " descrip: " & descripcion_CDB_m7)
        End Try

    End Function

    ''' <summary>
    ''' Runs one parameterized statement on the given connection and returns no rows. Each value
    ''' becomes a positional adVarWChar input parameter in the order passed, so the number and order
    ''' of values must match the ? placeholders in sql. Exceptions propagate to the caller, which
    ''' does its own logging.
    ''' </summary>
    Private Sub ejecuta_sql_param(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As String)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        cmd.CommandType = CommandTypeEnum.adCmdText
        For Each valor As String In valores
            ' A value of Nothing is sent as an empty string.
            Dim texto As String = If(valor, "")
            ' The declared size is the text length, with a minimum of 1, so an empty string still
            ' gets a non-zero size. For example, "ABC" gives size 3 and "" gives size 1.
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), texto))
        Next
        cmd.Execute()
    End Sub

    ''' <summary>
    ''' Queues one notification row into the table sms_msj_&lt;puerto&gt;, but only if the channel
    ''' for that puerto value is configured. Values 1 to 6 are checked against the first row of
    ''' sms_conf. Value 7 depends only on the telefono flag and runs in its own Try, so a failure
    ''' while reading sms_conf does not block phone notifications. Any other value writes nothing.
    ''' </summary>
    Friend Function sms_msj(ByVal cuenta_sms_msj_m7 As String, ByVal nom_cuenta_sms_msj_m7 As String, ByVal particion_sms_msj_m7 As String, ByVal tipo_sms_msj_m7 As String, ByVal prioridad_sms_msj_m7 As String, ByVal codigo_sms_msj_m7 As String, ByVal descripcion_sms_msj_m7 As String, ByVal num_part_sms_msj_m7 As String, ByVal num_sms_sms_msj_m7 As String, ByVal puerto_sms_msj_m7 As String, ByVal urlmaps_sms_msj_m7 As String) As Boolean

        ' The table name is built directly from the puerto argument, e.g. "3" gives sms_msj_3, so
        ' each channel's queue table must already exist.
        Dim tabla_sms_msj_m7 = "sms_msj_" & puerto_sms_msj_m7
        Dim rds_conf_sms_msj_m7 As New ADODB.Recordset
        Try
            ' Only the first row of sms_conf is read. If the table is empty (EOF), channels 1 to 6
            ' are all treated as unconfigured.
            rds_conf_sms_msj_m7.Open("select * from sms_conf", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            If Not rds_conf_sms_msj_m7.EOF Then

                ' puerto is a string compared with a number, so it is converted implicitly: "1"
                ' matches here. A non-numeric text throws, lands in the Catch below, and is logged
                ' a second time by the phone block, which repeats the comparison.
                If puerto_sms_msj_m7 = 1 Then
                    If Not IsDBNull(rds_conf_sms_msj_m7.Fields("puerto1").Value) AndAlso rds_conf_sms_msj_m7.Fields("puerto1").Value.ToString <> "" Then
                        ' A serial channel counts as configured only when its port, num_bits,
                        ' pariedad, velocidad and bits fields are all non-null and non-empty. If
                        ' any one is missing, the insert is silently skipped.
                        If Not IsDBNull(rds_conf_sms_msj_m7.Fields("puerto1").Value) AndAlso rds_conf_sms_msj_m7.Fields("puerto1").Value.ToString <> "" AndAlso Not IsDBNull(rds_conf_sms_msj_m7.Fields("num_bits1").Value) AndAlso rds_conf_sms_msj_m7.Fields("num_bits1").Value.ToString <> "" AndAlso Not IsDBNull(rds_conf_sms_msj_m7.Fields("pariedad1").Value) AndAlso rds_conf_sms_msj_m7.Fields("pariedad1").Value.ToString <> "" AndAlso Not IsDBNull(rds_conf_sms_msj_m7.Fields("velocidad1").Value) AndAlso rds_conf_sms_msj_m7.Fields("velocidad1").Value.ToString <> "" AndAlso Not IsDBNull(rds_conf_sms_msj_m7.Fields("bits1").Value) AndAlso rds_conf_sms_msj_m7.Fields("bits1").Value.ToString <> "" Then
                            ' The parameter order follows the column list: url takes the urlmaps
                            ' argument, num_sms1 takes num_sms, and fecha and hora come from
                            ' fecha_mon and hora_mon rather than the current clock.
                            ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj_m7 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m7, nom_cuenta_sms_msj_m7, particion_sms_msj_m7, tipo_sms_msj_m7, prioridad_sms_msj_m7, codigo_sms_msj_m7, descripcion_sms_msj_m7, num_part_sms_msj_m7, urlmaps_sms_msj_m7, num_sms_sms_msj_m7, fecha_mon, hora_mon)
                        End If
                    End If
                ElseIf puerto_sms_msj_m7 = 2 Then
                    If Not IsDBNull(rds_conf_sms_msj_m7.Fields("puerto2").Value) AndAlso rds_conf_sms_msj_m7.Fields("puerto2").Value.ToString <> "" Then
                        ' Applies the same five-field rule as channel 1, using the fields suffixed
                        ' with 2.
                        If Not IsDBNull(rds_conf_sms_msj_m7.Fields("puerto2").Value) AndAlso rds_conf_sms_msj_m7.Fields("puerto2").Value.ToString <> "" AndAlso Not IsDBNull(rds_conf_sms_msj_m7.Fields("num_bits2").Value) AndAlso rds_conf_sms_msj_m7.Fields("num_bits2").Value.ToString <> "" AndAlso Not IsDBNull(rds_conf_sms_msj_m7.Fields("pariedad2").Value) AndAlso rds_conf_sms_msj_m7.Fields("pariedad2").Value.ToString <> "" AndAlso Not IsDBNull(rds_conf_sms_msj_m7.Fields("velocidad2").Value) AndAlso rds_conf_sms_msj_m7.Fields("velocidad2").Value.ToString <> "" AndAlso Not IsDBNull(rds_conf_sms_msj_m7.Fields("bits2").Value) AndAlso rds_conf_sms_msj_m7.Fields("bits2").Value.ToString <> "" Then
                            ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj_m7 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m7, nom_cuenta_sms_msj_m7, particion_sms_msj_m7, tipo_sms_msj_m7, prioridad_sms_msj_m7, codigo_sms_msj_m7, descripcion_sms_msj_m7, num_part_sms_msj_m7, urlmaps_sms_msj_m7, num_sms_sms_msj_m7, fecha_mon, hora_mon)
                        End If
                    End If
                ElseIf puerto_sms_msj_m7 = 3 Then
                    If Not IsDBNull(rds_conf_sms_msj_m7.Fields("puerto3").Value) AndAlso rds_conf_sms_msj_m7.Fields("puerto3").Value.ToString <> "" Then
                        ' Applies the same five-field rule, using the fields suffixed with 3.
                        If Not IsDBNull(rds_conf_sms_msj_m7.Fields("puerto3").Value) AndAlso rds_conf_sms_msj_m7.Fields("puerto3").Value.ToString <> "" AndAlso Not IsDBNull(rds_conf_sms_msj_m7.Fields("num_bits3").Value) AndAlso rds_conf_sms_msj_m7.Fields("num_bits3").Value.ToString <> "" AndAlso Not IsDBNull(rds_conf_sms_msj_m7.Fields("pariedad3").Value) AndAlso rds_conf_sms_msj_m7.Fields("pariedad3").Value.ToString <> "" AndAlso Not IsDBNull(rds_conf_sms_msj_m7.Fields("velocidad3").Value) AndAlso rds_conf_sms_msj_m7.Fields("velocidad3").Value.ToString <> "" AndAlso Not IsDBNull(rds_conf_sms_msj_m7.Fields("bits3").Value) AndAlso rds_conf_sms_msj_m7.Fields("bits3").Value.ToString <> "" Then
                            ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj_m7 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m7, nom_cuenta_sms_msj_m7, particion_sms_msj_m7, tipo_sms_msj_m7, prioridad_sms_msj_m7, codigo_sms_msj_m7, descripcion_sms_msj_m7, num_part_sms_msj_m7, urlmaps_sms_msj_m7, num_sms_sms_msj_m7, fecha_mon, hora_mon)
                        End If
                    End If
                ElseIf puerto_sms_msj_m7 = 4 Then
                    If Not IsDBNull(rds_conf_sms_msj_m7.Fields("puerto4").Value) AndAlso rds_conf_sms_msj_m7.Fields("puerto4").Value.ToString <> "" Then
                        ' Applies the same five-field rule, using the fields suffixed with 4.
                        If Not IsDBNull(rds_conf_sms_msj_m7.Fields("puerto4").Value) AndAlso rds_conf_sms_msj_m7.Fields("puerto4").Value.ToString <> "" AndAlso Not IsDBNull(rds_conf_sms_msj_m7.Fields("num_bits4").Value) AndAlso rds_conf_sms_msj_m7.Fields("num_bits4").Value.ToString <> "" AndAlso Not IsDBNull(rds_conf_sms_msj_m7.Fields("pariedad4").Value) AndAlso rds_conf_sms_msj_m7.Fields("pariedad4").Value.ToString <> "" AndAlso Not IsDBNull(rds_conf_sms_msj_m7.Fields("velocidad4").Value) AndAlso rds_conf_sms_msj_m7.Fields("velocidad4").Value.ToString <> "" AndAlso Not IsDBNull(rds_conf_sms_msj_m7.Fields("bits4").Value) AndAlso rds_conf_sms_msj_m7.Fields("bits4").Value.ToString <> "" Then
                            ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj_m7 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m7, nom_cuenta_sms_msj_m7, particion_sms_msj_m7, tipo_sms_msj_m7, prioridad_sms_msj_m7, codigo_sms_msj_m7, descripcion_sms_msj_m7, num_part_sms_msj_m7, urlmaps_sms_msj_m7, num_sms_sms_msj_m7, fecha_mon, hora_mon)
                        End If
                    End If
                ElseIf puerto_sms_msj_m7 = 5 Then
                    ' Channel 5 requires script1, script2 and script3 to all be filled. For
                    ' example, if only script3 is empty, nothing is queued into sms_msj_5.
                    If Not IsDBNull(rds_conf_sms_msj_m7.Fields("script1").Value) AndAlso rds_conf_sms_msj_m7.Fields("script1").Value.ToString <> "" AndAlso Not IsDBNull(rds_conf_sms_msj_m7.Fields("script2").Value) AndAlso rds_conf_sms_msj_m7.Fields("script2").Value.ToString <> "" AndAlso Not IsDBNull(rds_conf_sms_msj_m7.Fields("script3").Value) AndAlso rds_conf_sms_msj_m7.Fields("script3").Value.ToString <> "" Then
                        ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj_m7 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m7, nom_cuenta_sms_msj_m7, particion_sms_msj_m7, tipo_sms_msj_m7, prioridad_sms_msj_m7, codigo_sms_msj_m7, descripcion_sms_msj_m7, num_part_sms_msj_m7, urlmaps_sms_msj_m7, num_sms_sms_msj_m7, fecha_mon, hora_mon)
                    End If
                ElseIf puerto_sms_msj_m7 = 6 Then
                    ' Channel 6 needs only script1_1 to be filled.
                    If Not IsDBNull(rds_conf_sms_msj_m7.Fields("script1_1").Value) AndAlso rds_conf_sms_msj_m7.Fields("script1_1").Value.ToString <> "" Then
                        ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj_m7 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m7, nom_cuenta_sms_msj_m7, particion_sms_msj_m7, tipo_sms_msj_m7, prioridad_sms_msj_m7, codigo_sms_msj_m7, descripcion_sms_msj_m7, num_part_sms_msj_m7, urlmaps_sms_msj_m7, num_sms_sms_msj_m7, fecha_mon, hora_mon)
                    End If
                End If

            End If
            ' This line is reached only when no exception occurred, and it releases the
            ' configuration recordset.
            rds_conf_sms_msj_m7.Close()
            rds_conf_sms_msj_m7 = Nothing
        Catch ex As Exception
            If rds_conf_sms_msj_m7 IsNot Nothing AndAlso rds_conf_sms_msj_m7.State > 0 Then rds_conf_sms_msj_m7.Close()
            ' Errors for channels 1 to 6 are logged with the event's fields and then swallowed, so
            ' execution always continues to the phone block.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - sms_msj-1 al 6" & cuenta_sms_msj_m7 & " - " & nom_cuenta_sms_msj_m7 & " num_part: " & num_part_sms_msj_m7 & " codigo: " & codigo_sms_msj_m7 & " particion:" & particion_sms_msj_m7 & " descrip: " & descripcion_sms_msj_m7)
        End Try
        'telefono
        Try
            ' Channel 7 performs no sms_conf check: the telefono flag alone decides whether a row
            ' is queued into sms_msj_7.
            If puerto_sms_msj_m7 = 7 Then
                If telefono Then
                    ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj_m7 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m7, nom_cuenta_sms_msj_m7, particion_sms_msj_m7, tipo_sms_msj_m7, prioridad_sms_msj_m7, codigo_sms_msj_m7, descripcion_sms_msj_m7, num_part_sms_msj_m7, urlmaps_sms_msj_m7, num_sms_sms_msj_m7, fecha_mon, hora_mon)
                End If
            End If
        Catch ex As Exception
            ' Phone-channel failures are logged under their own label, which keeps them
            ' distinguishable from failures for channels 1 to 6.
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - sms_msj 7" & cuenta_sms_msj_m7 & " - " & nom_cuenta_sms_msj_m7 & " num_part: " & num_part_sms_msj_m7 & " codigo: " & codigo_sms_msj_m7 & " particion:" & particion_sms_msj_m7 & " descrip: " & descripcion_sms_msj_m7)
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when us_zn consists entirely of numeric characters and its value equals
    ''' bus_uszn. Any conversion failure returns False instead of throwing.
    ''' </summary>
    Private Function us_zn1_id(ByVal bus_uszn_m7 As Integer, ByVal us_zn_m7 As String) As Boolean
        Try
            ' Each character is tested on its own, so any character that is not numeric by itself
            ' rejects the whole text. For example, "12a" gives False.
            For i = 1 To Len(us_zn_m7)
                If Not IsNumeric(Mid(us_zn_m7, i, 1)) Then
                    Return False
                End If
            Next
            ' Leading zeros are ignored, so "007" matches 7. An empty string skips the loop and
            ' Val returns 0, so it matches only when bus_uszn is 0. A digit string beyond the
            ' Integer range, such as "3000000000", makes CInt overflow, and the Catch turns that
            ' into False.
            If CInt(Val(us_zn_m7)) = Val(bus_uszn_m7) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

End Module
