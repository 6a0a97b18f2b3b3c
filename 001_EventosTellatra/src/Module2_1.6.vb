Partial Module Module2_1


    ''' <summary>
    ''' Records one reported event in the eventos_reportados table of the db_app schema, but only
    ''' when a query over base_ver finds that schema and carga_db then returns True for the new
    ''' connection. The report date, report time and creation stamp all come from the local clock at
    ''' the moment of the insert. Any failure closes both ADO objects and writes the error through
    ''' errors_log, tagged with the account, partition, code and description.
    ''' </summary>
    Private Function carga_db_app(ByVal codigo_CDB_m1 As String, ByVal descripcion_CDB_m1 As String, ByVal cuenta_CDB_m1 As String, ByVal nom_cuenta_CDB_m1 As String, ByVal num_part_CDB_m1 As String, ByVal particion_CDB_m1 As String, ByVal tipo_CDB_m1 As String) As Boolean
        Dim dbs_app As New ADODB.Connection
        Dim ds_app As New ADODB.Recordset
        Try
            ' A row comes back only if a schema named exactly db_app is listed in schemata, so EOF
            ' here means there is nowhere to insert and the method quietly skips the insert.
            ds_app.Open("select schema_name from schemata WHERE schema_name = 'db_app'", base_ver)

            If Not ds_app.EOF Then
                ' carga_db receives the still-unopened dbs_app and the schema name, and its
                ' Boolean result decides whether the insert runs; dbs_app is expected to be open
                ' against db_app when it returns True.
                If carga_db(dbs_app, "db_app") Then
                    ' The ten question marks are bound in order to the ten values that follow, so
                    ' the column list and the argument list must stay aligned. fecha_reporte is
                    ' year-month-day and fecha_creacion is year-month-day with the time appended,
                    ' the form a datetime column takes.
                    Dim ahora_CDB_m1 As Date = Now.ToUniversalTime.ToLocalTime
                    ejecuta_con_parametros(dbs_app, "insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values (?,?,?,?,?,?,?,?,?,?)", codigo_CDB_m1, descripcion_CDB_m1, Format(ahora_CDB_m1, "yyyy-MM-dd"), Format(ahora_CDB_m1, "HH:mm:ss"), cuenta_CDB_m1, Format(ahora_CDB_m1, "yyyy-MM-dd HH:mm:ss"), nom_cuenta_CDB_m1, num_part_CDB_m1, particion_CDB_m1, tipo_CDB_m1)
                End If

            End If

            ' The cleanup runs on the normal path. State 0 is adStateClosed, and closing an object
            ' that is already closed raises an ADO error, so each object is closed only when its
            ' state is above zero.
            If Not ds_app Is Nothing Then
                If ds_app.State > 0 Then
                    ds_app.Close()
                End If
                ds_app = Nothing
            End If
            If Not dbs_app Is Nothing Then
                If dbs_app.State > 0 Then
                    dbs_app.Close()
                End If
                dbs_app = Nothing
            End If


        Catch ex As Exception
            ' The same cleanup is repeated here because the block above is skipped when the query,
            ' carga_db or the insert throws, and the objects would otherwise stay open.
            If Not ds_app Is Nothing Then
                If ds_app.State > 0 Then
                    ds_app.Close()
                End If
                ds_app = Nothing
            End If
            If Not dbs_app Is Nothing Then
                If dbs_app.State > 0 Then
                    dbs_app.Close()
                End If
                dbs_app = Nothing
            End If


            ' Err.Clear resets the legacy VB Err object so that no stale error state is left
            ' behind; the exception itself is reported only through errors_log.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.1 - verifica_single_sms_mail_notify - db_app" & cuenta_CDB_m1 & " - " & nom_cuenta_CDB_m1 & " num_part: " & num_part_CDB_m1 & " codigo: " & codigo_CDB_m1 & " particion:" & particion_CDB_m1 & " descrip: " & descripcion_CDB_m1)
        End Try

    End Function

    ''' <summary>
    ''' Runs sql as a text command whose ? placeholders are bound by position to valores. Every
    ''' value goes in as an adVarChar input parameter, and the command is executed with no result
    ''' set read back.
    ''' </summary>
    Private Sub ejecuta_con_parametros(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As String)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As String In valores
            ' A Nothing value is turned into an empty string, so a missing argument is stored as
            ' "" rather than as a database NULL.
            Dim texto As String = If(valor, "")
            ' ADO rejects a variable-length parameter declared with size 0, so the size is kept at
            ' least 1. For example, "" is bound with size 1 and value "", and "ALARMA" is bound
            ' with size 6.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(texto), 1), texto))
        Next
        cmd.Execute()
    End Sub

    ''' <summary>
    ''' Queues one SMS row in the table sms_msj_ followed by the port value, e.g. port "3" goes to
    ''' sms_msj_3. Ports 1 to 6 need the first row of sms_conf to hold the settings for that route,
    ''' while port 7 depends only on the telefono flag. The date and time come from fecha_mon and
    ''' hora_mon, not from the clock.
    ''' </summary>
    Friend Function sms_msj(ByVal cuenta_sms_msj_m1 As String, ByVal nom_cuenta_sms_msj_m1 As String, ByVal particion_sms_msj_m1 As String, ByVal tipo_sms_msj_m1 As String, ByVal prioridad_sms_msj_m1 As String, ByVal codigo_sms_msj_m1 As String, ByVal descripcion_sms_msj_m1 As String, ByVal num_part_sms_msj_m1 As String, ByVal num_sms_sms_msj_m1 As String, ByVal puerto_sms_msj_m1 As String, ByVal urlmaps_sms_msj_m1 As String) As Boolean
        Dim tabla_msg As String = "sms_msj_" & puerto_sms_msj_m1
        Dim ds_msj_sms_1 As New ADODB.Recordset

        Try


            ' Only the first row of sms_conf is ever inspected, and an empty table means nothing is
            ' queued for ports 1 to 6.
            ds_msj_sms_1.Open("select * from sms_conf", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not ds_msj_sms_1.EOF Then
                ' puerto_sms_msj_m1 is a String compared with a number, so VB converts it first:
                ' "1" matches 1. A non-numeric port such as "x" throws InvalidCastException, which
                ' the Catch below logs.
                If puerto_sms_msj_m1 = 1 Then
                    ' A port 1 message is queued only when puerto1, num_bits1, pariedad1,
                    ' velocidad1 and bits1 are all non-null and non-empty. If any one of them is
                    ' missing, the message is dropped without any log entry.
                    If Not IsDBNull(ds_msj_sms_1.Fields("puerto1").Value) Then
                        If ds_msj_sms_1.Fields("puerto1").Value.ToString <> "" Then
                            If Not IsDBNull(ds_msj_sms_1.Fields("puerto1").Value) Then
                                If ds_msj_sms_1.Fields("puerto1").Value.ToString <> "" Then
                                    If Not IsDBNull(ds_msj_sms_1.Fields("num_bits1").Value) Then
                                        If ds_msj_sms_1.Fields("num_bits1").Value.ToString <> "" Then
                                            If Not IsDBNull(ds_msj_sms_1.Fields("pariedad1").Value) Then
                                                If ds_msj_sms_1.Fields("pariedad1").Value.ToString <> "" Then
                                                    If Not IsDBNull(ds_msj_sms_1.Fields("velocidad1").Value) Then
                                                        If ds_msj_sms_1.Fields("velocidad1").Value.ToString <> "" Then
                                                            If Not IsDBNull(ds_msj_sms_1.Fields("bits1").Value) Then
                                                                If ds_msj_sms_1.Fields("bits1").Value.ToString <> "" Then
                                                                    ' Only the values are bound as parameters, and the
                                                                    ' table name is part of the SQL text. The urlmaps
                                                                    ' argument goes into the url column and the SMS
                                                                    ' number into num_sms1.
                                                                    ejecuta_con_parametros(dbs, "insert into " & tabla_msg & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m1, nom_cuenta_sms_msj_m1, particion_sms_msj_m1, tipo_sms_msj_m1, prioridad_sms_msj_m1, codigo_sms_msj_m1, descripcion_sms_msj_m1, num_part_sms_msj_m1, urlmaps_sms_msj_m1, num_sms_sms_msj_m1, fecha_mon, hora_mon)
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
                    ' Port 2 applies the same five-field requirement as port 1, using the columns
                    ' with suffix 2.
                    If Not IsDBNull(ds_msj_sms_1.Fields("puerto2").Value) Then
                        If ds_msj_sms_1.Fields("puerto2").Value.ToString <> "" Then
                            If Not IsDBNull(ds_msj_sms_1.Fields("puerto2").Value) Then
                                If ds_msj_sms_1.Fields("puerto2").Value.ToString <> "" Then
                                    If Not IsDBNull(ds_msj_sms_1.Fields("num_bits2").Value) Then
                                        If ds_msj_sms_1.Fields("num_bits2").Value.ToString <> "" Then
                                            If Not IsDBNull(ds_msj_sms_1.Fields("pariedad2").Value) Then
                                                If ds_msj_sms_1.Fields("pariedad2").Value.ToString <> "" Then
                                                    If Not IsDBNull(ds_msj_sms_1.Fields("velocidad2").Value) Then
                                                        If ds_msj_sms_1.Fields("velocidad2").Value.ToString <> "" Then
                                                            If Not IsDBNull(ds_msj_sms_1.Fields("bits2").Value) Then
                                                                If ds_msj_sms_1.Fields("bits2").Value.ToString <> "" Then
                                                                    ejecuta_con_parametros(dbs, "insert into " & tabla_msg & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m1, nom_cuenta_sms_msj_m1, particion_sms_msj_m1, tipo_sms_msj_m1, prioridad_sms_msj_m1, codigo_sms_msj_m1, descripcion_sms_msj_m1, num_part_sms_msj_m1, urlmaps_sms_msj_m1, num_sms_sms_msj_m1, fecha_mon, hora_mon)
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
                    ' Port 3 applies the same five-field requirement, using the columns with
                    ' suffix 3.
                    If Not IsDBNull(ds_msj_sms_1.Fields("puerto3").Value) Then
                        If ds_msj_sms_1.Fields("puerto3").Value.ToString <> "" Then
                            If Not IsDBNull(ds_msj_sms_1.Fields("puerto3").Value) Then
                                If ds_msj_sms_1.Fields("puerto3").Value.ToString <> "" Then
                                    If Not IsDBNull(ds_msj_sms_1.Fields("num_bits3").Value) Then
                                        If ds_msj_sms_1.Fields("num_bits3").Value.ToString <> "" Then
                                            If Not IsDBNull(ds_msj_sms_1.Fields("pariedad3").Value) Then
                                                If ds_msj_sms_1.Fields("pariedad3").Value.ToString <> "" Then
                                                    If Not IsDBNull(ds_msj_sms_1.Fields("velocidad3").Value) Then
                                                        If ds_msj_sms_1.Fields("velocidad3").Value.ToString <> "" Then
                                                            If Not IsDBNull(ds_msj_sms_1.Fields("bits3").Value) Then
                                                                If ds_msj_sms_1.Fields("bits3").Value.ToString <> "" Then
                                                                    ejecuta_con_parametros(dbs, "insert into " & tabla_msg & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m1, nom_cuenta_sms_msj_m1, particion_sms_msj_m1, tipo_sms_msj_m1, prioridad_sms_msj_m1, codigo_sms_msj_m1, descripcion_sms_msj_m1, num_part_sms_msj_m1, urlmaps_sms_msj_m1, num_sms_sms_msj_m1, fecha_mon, hora_mon)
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
                    ' Port 4 applies the same five-field requirement, using the columns with
                    ' suffix 4.
                    If Not IsDBNull(ds_msj_sms_1.Fields("puerto4").Value) Then
                        If ds_msj_sms_1.Fields("puerto4").Value.ToString <> "" Then
                            If Not IsDBNull(ds_msj_sms_1.Fields("puerto4").Value) Then
                                If ds_msj_sms_1.Fields("puerto4").Value.ToString <> "" Then
                                    If Not IsDBNull(ds_msj_sms_1.Fields("num_bits4").Value) Then
                                        If ds_msj_sms_1.Fields("num_bits4").Value.ToString <> "" Then
                                            If Not IsDBNull(ds_msj_sms_1.Fields("pariedad4").Value) Then
                                                If ds_msj_sms_1.Fields("pariedad4").Value.ToString <> "" Then
                                                    If Not IsDBNull(ds_msj_sms_1.Fields("velocidad4").Value) Then
                                                        If ds_msj_sms_1.Fields("velocidad4").Value.ToString <> "" Then
                                                            If Not IsDBNull(ds_msj_sms_1.Fields("bits4").Value) Then
                                                                If ds_msj_sms_1.Fields("bits4").Value.ToString <> "" Then
                                                                    ejecuta_con_parametros(dbs, "insert into " & tabla_msg & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m1, nom_cuenta_sms_msj_m1, particion_sms_msj_m1, tipo_sms_msj_m1, prioridad_sms_msj_m1, codigo_sms_msj_m1, descripcion_sms_msj_m1, num_part_sms_msj_m1, urlmaps_sms_msj_m1, num_sms_sms_msj_m1, fecha_mon, hora_mon)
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
                    ' Port 5 is a script route, and all three of script1, script2 and script3 must
                    ' be non-null and non-empty before the message is queued.
                    If Not IsDBNull(ds_msj_sms_1.Fields("script1").Value) Then
                        If ds_msj_sms_1.Fields("script1").Value.ToString <> "" Then
                            If Not IsDBNull(ds_msj_sms_1.Fields("script2").Value) Then
                                If ds_msj_sms_1.Fields("script2").Value.ToString <> "" Then
                                    If Not IsDBNull(ds_msj_sms_1.Fields("script3").Value) Then
                                        If ds_msj_sms_1.Fields("script3").Value.ToString <> "" Then
                                            ejecuta_con_parametros(dbs, "insert into " & tabla_msg & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m1, nom_cuenta_sms_msj_m1, particion_sms_msj_m1, tipo_sms_msj_m1, prioridad_sms_msj_m1, codigo_sms_msj_m1, descripcion_sms_msj_m1, num_part_sms_msj_m1, urlmaps_sms_msj_m1, num_sms_sms_msj_m1, fecha_mon, hora_mon)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf puerto_sms_msj_m1 = 6 Then
                    ' Port 6 needs only script1_1 to be set. Any port value not handled in this
                    ' chain, e.g. 8, queues nothing here and logs nothing.
                    If Not IsDBNull(ds_msj_sms_1.Fields("script1_1").Value) Then
                        If ds_msj_sms_1.Fields("script1_1").Value.ToString <> "" Then
                            ejecuta_con_parametros(dbs, "insert into " & tabla_msg & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m1, nom_cuenta_sms_msj_m1, particion_sms_msj_m1, tipo_sms_msj_m1, prioridad_sms_msj_m1, codigo_sms_msj_m1, descripcion_sms_msj_m1, num_part_sms_msj_m1, urlmaps_sms_msj_m1, num_sms_sms_msj_m1, fecha_mon, hora_mon)
                        End If
                    End If
                End If
            End If
            ' The close is reached only when nothing above has thrown.
            ds_msj_sms_1.Close()
            ds_msj_sms_1 = Nothing

        Catch ex As Exception
            If ds_msj_sms_1 IsNot Nothing AndAlso ds_msj_sms_1.State > 0 Then ds_msj_sms_1.Close()
            Err.Clear()
            ' The log context carries the account, partition, code and description, so a failed
            ' SMS can be traced back to its event.
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - sms_msj-1 al 6" & cuenta_sms_msj_m1 & " - " & nom_cuenta_sms_msj_m1 & " num_part: " & num_part_sms_msj_m1 & " codigo: " & codigo_sms_msj_m1 & " particion:" & particion_sms_msj_m1 & " descrip: " & descripcion_sms_msj_m1)
        End Try

        ' This block is a separate Try, so port 7 is still evaluated after the block above fails.
        ' A non-numeric port throws again here and produces a second log entry tagged sms_msj 7.
        Try
            If puerto_sms_msj_m1 = 7 Then
                ' Port 7 does not consult sms_conf. The message is queued only while the telefono
                ' flag is True.
                If telefono Then
                    ejecuta_con_parametros(dbs, "insert into " & tabla_msg & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m1, nom_cuenta_sms_msj_m1, particion_sms_msj_m1, tipo_sms_msj_m1, prioridad_sms_msj_m1, codigo_sms_msj_m1, descripcion_sms_msj_m1, num_part_sms_msj_m1, urlmaps_sms_msj_m1, num_sms_sms_msj_m1, fecha_mon, hora_mon)
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - sms_msj 7" & cuenta_sms_msj_m1 & " - " & nom_cuenta_sms_msj_m1 & " num_part: " & num_part_sms_msj_m1 & " codigo: " & codigo_sms_msj_m1 & " particion:" & particion_sms_msj_m1 & " descrip: " & descripcion_sms_msj_m1)
        End Try


    End Function


    ''' <summary>
    ''' Returns True only when us_zn_m1 consists of digits whose numeric value equals bus_uszn_m1.
    ''' For example, "012" against 12 gives True, "12a" gives False, and any exception also yields
    ''' False.
    ''' </summary>
    Private Function us_zn1_id(ByVal bus_uszn_m1 As Integer, ByVal us_zn_m1 As String) As Boolean
        Try
            Dim i1_ As Integer
            Dim val_uszn_tmp As Integer
            Dim val2_uszn_tmp As Double

            ' Each character is tested on its own, so a space, sign or decimal point makes the
            ' result False even when the whole string would parse as a number, e.g. " 5" or "-5".
            For i1_ = 1 To Len(us_zn_m1)
                If IsNumeric(Mid(us_zn_m1, i1_, 1)) = False Then
                    Return False
                End If
            Next
            ' An empty string skips the loop and Val gives 0, so "" matches a bus value of 0. A
            ' digit string beyond the Integer range, such as "99999999999", overflows in CInt and
            ' falls into the Catch, which returns False.
            val_uszn_tmp = CInt(Val(us_zn_m1))

            ' Widening the Integer to Double is exact, so the comparison below is an exact
            ' whole-number match.
            val2_uszn_tmp = Val(bus_uszn_m1)

            If val_uszn_tmp = val2_uszn_tmp Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' Any failure is reported as no match rather than being logged, so callers cannot tell
            ' an error apart from a mismatch.
            Return False
        End Try
    End Function

End Module
