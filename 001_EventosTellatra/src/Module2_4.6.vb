Module Module2_4


#Region "envia_correo_sms_notify"
''' <summary>
''' Records one alarm event in the eventos_reportados table of the db_app database, but only when a
''' schema of that name is listed; otherwise it does nothing. Any error is logged instead of being
''' thrown, so the caller never sees a failure.
''' </summary>
Private Function carga_db_app(ByVal codigo_CDB_m4 As String, ByVal descripcion_CDB_m4 As String, ByVal cuenta_CDB_m4 As String, ByVal nom_cuenta_CDB_m4 As String, ByVal num_part_CDB_m4 As String, ByVal particion_CDB_m4 As String, ByVal tipo_CDB_m4 As String) As Boolean

        ' dbs1 starts closed; carga_db is expected to open it on db_app before the insert uses it.
        Dim dbs1 As New ADODB.Connection
        Dim rstch1 As New ADODB.Recordset

        Try
            ' Uses the existing base_ver connection only to look the schema up, so a missing
            ' db_app costs one query and no second connection.
            rstch1.Open("select schema_name from schemata WHERE schema_name = 'db_app'", base_ver)

            ' A row means the schema exists; with no row the insert is skipped and the method goes
            ' straight to cleanup.
            If rstch1.EOF = False Then

                'se carga a la tabla eventos_reportados
                If carga_db(dbs1, "db_app") = True Then
                    ' The ten values bind in order to the ten placeholders. The reporting date is
                    ' written as yyyy-MM-dd and the time as HH:mm:ss, while fecha_creacion takes
                    ' both in yyyy-MM-dd HH:mm:ss. Converting Now to UTC and back gives local time
                    ' again.
                    Dim ahora_CDB_m4 As Date = Now.ToUniversalTime.ToLocalTime
                    ejecuta_insert(dbs1, "insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values (?,?,?,?,?,?,?,?,?,?)", codigo_CDB_m4, descripcion_CDB_m4, Format(ahora_CDB_m4, "yyyy-MM-dd"), Format(ahora_CDB_m4, "HH:mm:ss"), cuenta_CDB_m4, Format(ahora_CDB_m4, "yyyy-MM-dd HH:mm:ss"), nom_cuenta_CDB_m4, num_part_CDB_m4, particion_CDB_m4, tipo_CDB_m4)
                End If

            End If

            ' State above zero means the object is open, so Close is called only on open objects,
            ' and closing an unopened connection cannot raise a second error.
            If rstch1 IsNot Nothing Then
                If rstch1.State > 0 Then
                    rstch1.Close()
                End If
                rstch1 = Nothing
            End If

            If dbs1 IsNot Nothing Then
                If dbs1.State > 0 Then
                    dbs1.Close()
                End If
                dbs1 = Nothing
            End If

        Catch ex As Exception
            ' Repeats the same cleanup so a failed lookup, connect or insert still releases both
            ' ADO objects before logging.
            If rstch1 IsNot Nothing Then
                If rstch1.State > 0 Then
                    rstch1.Close()
                End If
                rstch1 = Nothing
            End If

            If dbs1 IsNot Nothing Then
                If dbs1.State > 0 Then
                    dbs1.Close()
                End If
                dbs1 = Nothing
            End If
            ' Err.Clear resets the legacy Err object. The log line carries account, partition,
            ' code and description so the lost event can be identified.
            Err.Clear()
            'errores Log manual
            errors_log(ex.Message, "Servidor - Module2.4 - verifica_single_sms_mail_notify - db_app" & cuenta_CDB_m4 & " - " & nom_cuenta_CDB_m4 & " num_part: " & num_part_CDB_m4 & " codigo: " & codigo_CDB_m4 & " particion:" & particion_CDB_m4 & " descrip: " & descripcion_CDB_m4)

        End Try

    End Function

#End Region

#Region "msj_1_7"
    ''' <summary>
    ''' Queues one SMS row in the table for the chosen channel. Channels 1 to 6 are queued only when
    ''' sms_conf has that channel's settings filled in. Channel 7 depends only on the telefono flag.
    ''' Errors are logged, not thrown.
    ''' </summary>
    Friend Function sms_msj(ByVal cuenta_sms_msj_m4 As String, ByVal nom_cuenta_sms_msj_m4 As String, ByVal particion_sms_msj_m4 As String, ByVal tipo_sms_msj_m4 As String, ByVal prioridad_sms_msj_m4 As String, ByVal codigo_sms_msj_m4 As String, ByVal descripcion_sms_msj_m4 As String, ByVal num_part_sms_msj_m4 As String, ByVal num_sms_sms_msj_m4 As String, ByVal puerto_sms_msj_m4 As String, ByVal urlmaps_sms_msj_m4 As String) As Boolean

        ' The channel value picks the target table, so channel "3" writes to sms_msj_3.
        Dim num_sms As String = "sms_msj_" & puerto_sms_msj_m4
        Dim rstch1a10 As ADODB.Recordset
        rstch1a10 = New ADODB.Recordset()

        Try

            ' Only the first row of sms_conf is examined; it holds the settings for every channel
            ' at once.
            rstch1a10.Open("select * from sms_conf", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)


            ' With an empty sms_conf, nothing is queued for channels 1 to 6.
            If rstch1a10.EOF = False Then

                ' The string channel value is converted for the numeric comparison. A non-numeric
                ' value throws here and is logged by the first Catch. The same value also fails
                ' again at the channel 7 check and is logged by the second Catch.
                If puerto_sms_msj_m4 = 1 Then

                    ' Channels 1 to 4 need every serial setting (port, bit count, parity, speed,
                    ' bits) to be non-null and non-empty. One blank column silently drops the
                    ' message.
                    If IsDBNull(rstch1a10.Fields("puerto1").Value) = False AndAlso rstch1a10.Fields("puerto1").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("puerto1").Value) = False AndAlso rstch1a10.Fields("puerto1").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("num_bits1").Value) = False AndAlso rstch1a10.Fields("num_bits1").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("pariedad1").Value) = False AndAlso rstch1a10.Fields("pariedad1").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("velocidad1").Value) = False AndAlso rstch1a10.Fields("velocidad1").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("bits1").Value) = False AndAlso rstch1a10.Fields("bits1").Value.ToString <> "" Then

                        ejecuta_insert(dbs, "insert into " & num_sms & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m4, nom_cuenta_sms_msj_m4, particion_sms_msj_m4, tipo_sms_msj_m4, prioridad_sms_msj_m4, codigo_sms_msj_m4, descripcion_sms_msj_m4, num_part_sms_msj_m4, urlmaps_sms_msj_m4, num_sms_sms_msj_m4, fecha_mon, hora_mon)

                    End If

                ElseIf puerto_sms_msj_m4 = 2 Then
                    If IsDBNull(rstch1a10.Fields("puerto2").Value) = False AndAlso rstch1a10.Fields("puerto2").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("puerto2").Value) = False AndAlso rstch1a10.Fields("puerto2").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("num_bits2").Value) = False AndAlso rstch1a10.Fields("num_bits2").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("pariedad2").Value) = False AndAlso rstch1a10.Fields("pariedad2").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("velocidad2").Value) = False AndAlso rstch1a10.Fields("velocidad2").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("bits2").Value) = False AndAlso rstch1a10.Fields("bits2").Value.ToString <> "" Then

                        ejecuta_insert(dbs, "insert into " & num_sms & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m4, nom_cuenta_sms_msj_m4, particion_sms_msj_m4, tipo_sms_msj_m4, prioridad_sms_msj_m4, codigo_sms_msj_m4, descripcion_sms_msj_m4, num_part_sms_msj_m4, urlmaps_sms_msj_m4, num_sms_sms_msj_m4, fecha_mon, hora_mon)

                    End If

                ElseIf puerto_sms_msj_m4 = 3 Then
                    If IsDBNull(rstch1a10.Fields("puerto3").Value) = False AndAlso rstch1a10.Fields("puerto3").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("puerto3").Value) = False AndAlso rstch1a10.Fields("puerto3").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("num_bits3").Value) = False AndAlso rstch1a10.Fields("num_bits3").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("pariedad3").Value) = False AndAlso rstch1a10.Fields("pariedad3").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("velocidad3").Value) = False AndAlso rstch1a10.Fields("velocidad3").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("bits3").Value) = False AndAlso rstch1a10.Fields("bits3").Value.ToString <> "" Then

                        ejecuta_insert(dbs, "insert into " & num_sms & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m4, nom_cuenta_sms_msj_m4, particion_sms_msj_m4, tipo_sms_msj_m4, prioridad_sms_msj_m4, codigo_sms_msj_m4, descripcion_sms_msj_m4, num_part_sms_msj_m4, urlmaps_sms_msj_m4, num_sms_sms_msj_m4, fecha_mon, hora_mon)

                    End If

                ElseIf puerto_sms_msj_m4 = 4 Then
                    If IsDBNull(rstch1a10.Fields("puerto4").Value) = False AndAlso rstch1a10.Fields("puerto4").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("puerto4").Value) = False AndAlso rstch1a10.Fields("puerto4").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("num_bits4").Value) = False AndAlso rstch1a10.Fields("num_bits4").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("pariedad4").Value) = False AndAlso rstch1a10.Fields("pariedad4").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("velocidad4").Value) = False AndAlso rstch1a10.Fields("velocidad4").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("bits4").Value) = False AndAlso rstch1a10.Fields("bits4").Value.ToString <> "" Then

                        ejecuta_insert(dbs, "insert into " & num_sms & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m4, nom_cuenta_sms_msj_m4, particion_sms_msj_m4, tipo_sms_msj_m4, prioridad_sms_msj_m4, codigo_sms_msj_m4, descripcion_sms_msj_m4, num_part_sms_msj_m4, urlmaps_sms_msj_m4, num_sms_sms_msj_m4, fecha_mon, hora_mon)

                    End If

                ElseIf puerto_sms_msj_m4 = 5 Then
                    ' Channel 5 needs all three script columns set.
                    If IsDBNull(rstch1a10.Fields("script1").Value) = False AndAlso rstch1a10.Fields("script1").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("script2").Value) = False AndAlso rstch1a10.Fields("script2").Value.ToString <> "" AndAlso IsDBNull(rstch1a10.Fields("script3").Value) = False AndAlso rstch1a10.Fields("script3").Value.ToString <> "" Then

                        ejecuta_insert(dbs, "insert into " & num_sms & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m4, nom_cuenta_sms_msj_m4, particion_sms_msj_m4, tipo_sms_msj_m4, prioridad_sms_msj_m4, codigo_sms_msj_m4, descripcion_sms_msj_m4, num_part_sms_msj_m4, urlmaps_sms_msj_m4, num_sms_sms_msj_m4, fecha_mon, hora_mon)

                    End If

                ElseIf puerto_sms_msj_m4 = 6 Then
                    ' Channel 6 needs only script1_1.
                    If IsDBNull(rstch1a10.Fields("script1_1").Value) = False AndAlso rstch1a10.Fields("script1_1").Value.ToString <> "" Then

                        ejecuta_insert(dbs, "insert into " & num_sms & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m4, nom_cuenta_sms_msj_m4, particion_sms_msj_m4, tipo_sms_msj_m4, prioridad_sms_msj_m4, codigo_sms_msj_m4, descripcion_sms_msj_m4, num_part_sms_msj_m4, urlmaps_sms_msj_m4, num_sms_sms_msj_m4, fecha_mon, hora_mon)

                    End If

                End If


            End If

            ' The recordset is closed here after a successful read, and by the Catch after an error.
            rstch1a10.Close()
            rstch1a10 = Nothing

        Catch ex As Exception
            If rstch1a10 IsNot Nothing AndAlso rstch1a10.State > 0 Then rstch1a10.Close()
            ' Errors for channels 1 to 6 stop at this point and do not prevent the channel 7 block
            ' from running.
            Err.Clear()
            'errores Log manual
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - sms_msj-1 al 6" & cuenta_sms_msj_m4 & " - " & nom_cuenta_sms_msj_m4 & " num_part: " & num_part_sms_msj_m4 & " codigo: " & codigo_sms_msj_m4 & " particion:" & particion_sms_msj_m4 & " descrip: " & descripcion_sms_msj_m4)

        End Try

        ' Channel 7 sits in its own Try outside the sms_conf read, so it is queued even when that
        ' read fails.
        Try
            If puerto_sms_msj_m4 = 7 Then
                ' telefono is the only condition for channel 7; sms_conf is not consulted.
                If telefono = True Then
                    ejecuta_insert(dbs, "insert into " & num_sms & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m4, nom_cuenta_sms_msj_m4, particion_sms_msj_m4, tipo_sms_msj_m4, prioridad_sms_msj_m4, codigo_sms_msj_m4, descripcion_sms_msj_m4, num_part_sms_msj_m4, urlmaps_sms_msj_m4, num_sms_sms_msj_m4, fecha_mon, hora_mon)

                End If
            End If

        Catch ex As Exception
            Err.Clear()
            'errores Log manual
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - sms_msj 7" & cuenta_sms_msj_m4 & " - " & nom_cuenta_sms_msj_m4 & " num_part: " & num_part_sms_msj_m4 & " codigo: " & codigo_sms_msj_m4 & " particion:" & particion_sms_msj_m4 & " descrip: " & descripcion_sms_msj_m4)

        End Try

    End Function


#End Region

 

    ''' <summary>
    ''' Returns True when us_zn_m4 is made only of digits and its numeric value equals bus_uszn_m4.
    ''' For example, "0012" against 12 gives True, and "12a" gives False.
    ''' </summary>
    Private Function us_zn1_id(ByVal bus_uszn_m4 As Integer, ByVal us_zn_m4 As String) As Boolean

        Try

            Dim i As Integer
            Dim sRes As Double
            ' Each character is tested on its own, so signs or spaces anywhere make the result
            ' False. An empty string skips the loop, and Val then gives 0, so it matches only when
            ' bus_uszn_m4 is 0.
            For i = 1 To Len(us_zn_m4)

                If Not IsNumeric(Mid(us_zn_m4, i, 1)) Then
                    Return False
                End If


            Next i


            Dim nuovo As Integer
            ' A digit string too large for Integer overflows on this assignment, and the Catch
            ' turns that into False.
            nuovo = Val(us_zn_m4)
            sRes = Val(bus_uszn_m4)

            ' An Integer is compared with a Double here. Both come from whole numbers, so equality
            ' is exact.
            If nuovo = sRes Then


                Return True


            Else
                Return False
            End If

        Catch ex As Exception

            Return False


        End Try

    End Function

    ''' <summary>
    ''' Runs one parameterised statement on the given connection. Each value fills the next "?" in
    ''' order, so callers must pass exactly as many values as there are placeholders, in column
    ''' order. Errors are not caught here and go to the caller's Catch.
    ''' </summary>
    Private Sub ejecuta_insert(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As String)

        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText

        ' Parameters are appended positionally and left unnamed, so placeholder order alone
        ' decides which column gets which value.
        For Each valor As String In valores
            Dim texto As String = If(valor, "")
            ' Nothing becomes an empty string. The declared size is never below 1, so an empty
            ' value is sent as a one-character-wide empty text parameter instead of a zero-size
            ' one.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), texto))
        Next

        ' Execute runs the insert with no transaction and no result handling; a failure raises an
        ' exception to the caller.
        cmd.Execute()

    End Sub

End Module
