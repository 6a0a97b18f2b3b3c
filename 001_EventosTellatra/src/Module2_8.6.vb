Imports ADODB
Imports System.Configuration.Install
Imports System.ServiceProcess
Imports System.Net.Mail
Partial Module Module2_8
    ''' <summary>
    ''' Runs one parameterized SQL command on the given connection. It creates a parameter from each
    ''' value in order, and ADO binds them to the ? placeholders by position, so callers must pass
    ''' exactly as many values as the statement has placeholders, in column order.
    ''' </summary>
    Private Sub ejecuta_insert(ByVal conexion_ei_m8 As ADODB.Connection, ByVal consulta_ei_m8 As String, ByVal ParamArray valores_ei_m8() As String)

        Dim cmd_ei_m8 As ADODB.Command = New ADODB.Command
        cmd_ei_m8.ActiveConnection = conexion_ei_m8
        cmd_ei_m8.CommandText = consulta_ei_m8
        cmd_ei_m8.CommandType = ADODB.CommandTypeEnum.adCmdText
        ' Every value is sent as a wide-character string, so the database converts it to the
        ' column's type. For example, dates and times arrive here already formatted as text.
        For Each valor_ei_m8 As String In valores_ei_m8
            ' A Nothing value becomes an empty string, so Len and the parameter value below are
            ' always defined.
            Dim texto_ei_m8 As String = If(valor_ei_m8, "")
            ' The declared size is the text length but never below 1. An empty string therefore
            ' still gets a usable variable-length parameter size. For example, "ABC" gets size 3
            ' and "" gets size 1.
            cmd_ei_m8.Parameters.Append(cmd_ei_m8.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto_ei_m8)), texto_ei_m8))
        Next
        ' Any database error here is not caught locally. It travels up to the caller's Try block,
        ' which handles cleanup and logging.
        cmd_ei_m8.Execute()

    End Sub
    ''' <summary>
    ''' Records one reported event in the db_app database, but only when that schema exists. A
    ''' second connection is opened just for the insert, and both objects are closed on every path.
    ''' Failures are logged with the account, partition and code, not rethrown.
    ''' </summary>
    Private Function carga_db_app(ByVal codigo_CDB_m8 As String, ByVal descripcion_CDB_m8 As String, ByVal cuenta_CDB_m8 As String, ByVal nom_cuenta_CDB_m8 As String, ByVal num_part_CDB_m8 As String, ByVal particion_CDB_m8 As String, ByVal tipo_CDB_m8 As String) As Boolean

        Dim dbs_CDB_m8 As ADODB.Connection = New ADODB.Connection
        Dim rs_CDB_m8 As ADODB.Recordset = New ADODB.Recordset

        Try
            'carga base app
            rs_CDB_m8.Open("select schema_name from schemata WHERE schema_name = 'db_app'", base_ver)
            If Not rs_CDB_m8.EOF Then

                ' The insert runs only when carga_db reports it could open dbs_CDB_m8 on db_app.
                If carga_db(dbs_CDB_m8, "db_app") Then
                    ' The same local clock reading is formatted three ways. fecha_reporte is
                    ' year-month-day, hora_reporte is 24-hour time, and fecha_creacion is
                    ' year-month-day followed by the time. With the other seven arguments, that
                    ' fills the ten placeholders in column order.
                    Dim ahora_CDB_m8 As Date = Now.ToUniversalTime.ToLocalTime
                    ejecuta_insert(dbs_CDB_m8, "insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values (?,?,?,?,?,?,?,?,?,?)", codigo_CDB_m8, descripcion_CDB_m8, Format(ahora_CDB_m8, "yyyy-MM-dd"), Format(ahora_CDB_m8, "HH:mm:ss"), cuenta_CDB_m8, Format(ahora_CDB_m8, "yyyy-MM-dd HH:mm:ss"), nom_cuenta_CDB_m8, num_part_CDB_m8, particion_CDB_m8, tipo_CDB_m8)
                End If
            End If
            ' State greater than zero means the object is still open. Closing only then avoids
            ' calling Close on an object that was never opened or is already closed.
            If Not rs_CDB_m8 Is Nothing Then
                If rs_CDB_m8.State > 0 Then
                    rs_CDB_m8.Close()
                End If
                rs_CDB_m8 = Nothing
            End If
            If Not dbs_CDB_m8 Is Nothing Then
                If dbs_CDB_m8.State > 0 Then
                    dbs_CDB_m8.Close()
                End If
                dbs_CDB_m8 = Nothing
            End If
        Catch ex As Exception
            ' Repeats the normal-path cleanup so that a failure mid-way still releases the
            ' recordset and connection before logging.
            If Not rs_CDB_m8 Is Nothing Then
                If rs_CDB_m8.State > 0 Then
                    rs_CDB_m8.Close()
                End If
                rs_CDB_m8 = Nothing
            End If
            If Not dbs_CDB_m8 Is Nothing Then
                If dbs_CDB_m8.State > 0 Then
                    dbs_CDB_m8.Close()
                End If
                dbs_CDB_m8 = Nothing
            End If
            Err.Clear()
            ' Logs the exception together with the event's identifying fields so the lost event
            ' can be traced.
            errors_log(ex.Message, "Servidor - Module2.8 - verifica_single_sms_mail_notify - db_app" & cuenta_CDB_m8 & " - " & nom_cuenta_CDB_m8 & " num_part: " & num_part_CDB_m8 & " codigo: " & codigo_CDB_m8 & " particion:" & particion_CDB_m8 & " descrip: " & descripcion_CDB_m8)
        End Try

    End Function
    ''' <summary>
    ''' Queues an outgoing text message in the table for one sending channel. A row is written only
    ''' when that channel's settings in sms_conf are filled in. Channels 1 to 6 are checked against
    ''' sms_conf, and channel 7 depends only on the telefono flag. The two parts sit in separate Try
    ''' blocks, so a failed sms_conf read does not stop channel 7.
    ''' </summary>
    Friend Function sms_msj(ByVal cuenta_sms_msj_m8 As String, ByVal nom_cuenta_sms_msj_m8 As String, ByVal particion_sms_msj_m8 As String, ByVal tipo_sms_msj_m8 As String, ByVal prioridad_sms_msj_m8 As String, ByVal codigo_sms_msj_m8 As String, ByVal descripcion_sms_msj_m8 As String, ByVal num_part_sms_msj_m8 As String, ByVal num_sms_sms_msj_m8 As String, ByVal puerto_sms_msj_m8 As String, ByVal urlmaps_sms_msj_m8 As String) As Boolean


        ' The table name is built from the channel number, because a table name cannot be a ?
        ' parameter. For example, channel 3 writes to sms_msj_3.
        Dim tabla_sms_msj_m8 As String = "sms_msj_" & puerto_sms_msj_m8

        Dim rs_sms_msj_m8 As ADODB.Recordset = New ADODB.Recordset

        Try

            ' Only the first sms_conf row is read, since the recordset is never advanced.
            rs_sms_msj_m8.Open("select * from sms_conf", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs_sms_msj_m8.EOF Then

                ' Comparing the String argument with a number converts the string to a number. A
                ' non-numeric channel raises an exception, which the Catch below logs.
                If puerto_sms_msj_m8 = 1 Then

                    ' Channels 1 to 4 each need a complete set of serial settings with the same
                    ' suffix: puerto, num_bits, pariedad, velocidad and bits. One NULL or empty
                    ' field means no row is queued.
                    If Not IsDBNull(rs_sms_msj_m8.Fields("puerto1").Value) AndAlso rs_sms_msj_m8.Fields("puerto1").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("puerto1").Value) AndAlso rs_sms_msj_m8.Fields("puerto1").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("num_bits1").Value) AndAlso rs_sms_msj_m8.Fields("num_bits1").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("pariedad1").Value) AndAlso rs_sms_msj_m8.Fields("pariedad1").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("velocidad1").Value) AndAlso rs_sms_msj_m8.Fields("velocidad1").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("bits1").Value) AndAlso rs_sms_msj_m8.Fields("bits1").Value.ToString <> "" Then

                        ' Date and time come from the shared fecha_mon and hora_mon values, not
                        ' from the clock. The queued row therefore carries the same timestamp the
                        ' rest of the module uses.
                        ejecuta_insert(dbs, "insert into " & tabla_sms_msj_m8 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m8, nom_cuenta_sms_msj_m8, particion_sms_msj_m8, tipo_sms_msj_m8, prioridad_sms_msj_m8, codigo_sms_msj_m8, descripcion_sms_msj_m8, num_part_sms_msj_m8, urlmaps_sms_msj_m8, num_sms_sms_msj_m8, fecha_mon, hora_mon)


                    End If

                ElseIf puerto_sms_msj_m8 = 2 Then

                    If Not IsDBNull(rs_sms_msj_m8.Fields("puerto2").Value) AndAlso rs_sms_msj_m8.Fields("puerto2").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("puerto2").Value) AndAlso rs_sms_msj_m8.Fields("puerto2").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("num_bits2").Value) AndAlso rs_sms_msj_m8.Fields("num_bits2").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("pariedad2").Value) AndAlso rs_sms_msj_m8.Fields("pariedad2").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("velocidad2").Value) AndAlso rs_sms_msj_m8.Fields("velocidad2").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("bits2").Value) AndAlso rs_sms_msj_m8.Fields("bits2").Value.ToString <> "" Then
                        ejecuta_insert(dbs, "insert into " & tabla_sms_msj_m8 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m8, nom_cuenta_sms_msj_m8, particion_sms_msj_m8, tipo_sms_msj_m8, prioridad_sms_msj_m8, codigo_sms_msj_m8, descripcion_sms_msj_m8, num_part_sms_msj_m8, urlmaps_sms_msj_m8, num_sms_sms_msj_m8, fecha_mon, hora_mon)

                    End If

                ElseIf puerto_sms_msj_m8 = 3 Then

                    If Not IsDBNull(rs_sms_msj_m8.Fields("puerto3").Value) AndAlso rs_sms_msj_m8.Fields("puerto3").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("puerto3").Value) AndAlso rs_sms_msj_m8.Fields("puerto3").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("num_bits3").Value) AndAlso rs_sms_msj_m8.Fields("num_bits3").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("pariedad3").Value) AndAlso rs_sms_msj_m8.Fields("pariedad3").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("velocidad3").Value) AndAlso rs_sms_msj_m8.Fields("velocidad3").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("bits3").Value) AndAlso rs_sms_msj_m8.Fields("bits3").Value.ToString <> "" Then
                        ejecuta_insert(dbs, "insert into " & tabla_sms_msj_m8 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m8, nom_cuenta_sms_msj_m8, particion_sms_msj_m8, tipo_sms_msj_m8, prioridad_sms_msj_m8, codigo_sms_msj_m8, descripcion_sms_msj_m8, num_part_sms_msj_m8, urlmaps_sms_msj_m8, num_sms_sms_msj_m8, fecha_mon, hora_mon)

                    End If

                ElseIf puerto_sms_msj_m8 = 4 Then

                    If Not IsDBNull(rs_sms_msj_m8.Fields("puerto4").Value) AndAlso rs_sms_msj_m8.Fields("puerto4").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("puerto4").Value) AndAlso rs_sms_msj_m8.Fields("puerto4").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("num_bits4").Value) AndAlso rs_sms_msj_m8.Fields("num_bits4").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("pariedad4").Value) AndAlso rs_sms_msj_m8.Fields("pariedad4").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("velocidad4").Value) AndAlso rs_sms_msj_m8.Fields("velocidad4").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("bits4").Value) AndAlso rs_sms_msj_m8.Fields("bits4").Value.ToString <> "" Then
                        ejecuta_insert(dbs, "insert into " & tabla_sms_msj_m8 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m8, nom_cuenta_sms_msj_m8, particion_sms_msj_m8, tipo_sms_msj_m8, prioridad_sms_msj_m8, codigo_sms_msj_m8, descripcion_sms_msj_m8, num_part_sms_msj_m8, urlmaps_sms_msj_m8, num_sms_sms_msj_m8, fecha_mon, hora_mon)

                    End If

                ElseIf puerto_sms_msj_m8 = 5 Then

                    ' Channel 5 needs all three script fields filled.
                    If Not IsDBNull(rs_sms_msj_m8.Fields("script1").Value) AndAlso rs_sms_msj_m8.Fields("script1").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("script2").Value) AndAlso rs_sms_msj_m8.Fields("script2").Value.ToString <> "" AndAlso Not IsDBNull(rs_sms_msj_m8.Fields("script3").Value) AndAlso rs_sms_msj_m8.Fields("script3").Value.ToString <> "" Then
                        ejecuta_insert(dbs, "insert into " & tabla_sms_msj_m8 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m8, nom_cuenta_sms_msj_m8, particion_sms_msj_m8, tipo_sms_msj_m8, prioridad_sms_msj_m8, codigo_sms_msj_m8, descripcion_sms_msj_m8, num_part_sms_msj_m8, urlmaps_sms_msj_m8, num_sms_sms_msj_m8, fecha_mon, hora_mon)

                    End If
                ElseIf puerto_sms_msj_m8 = 6 Then

                    ' Channel 6 needs only script1_1.
                    If Not IsDBNull(rs_sms_msj_m8.Fields("script1_1").Value) AndAlso rs_sms_msj_m8.Fields("script1_1").Value.ToString <> "" Then
                        ejecuta_insert(dbs, "insert into " & tabla_sms_msj_m8 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m8, nom_cuenta_sms_msj_m8, particion_sms_msj_m8, tipo_sms_msj_m8, prioridad_sms_msj_m8, codigo_sms_msj_m8, descripcion_sms_msj_m8, num_part_sms_msj_m8, urlmaps_sms_msj_m8, num_sms_sms_msj_m8, fecha_mon, hora_mon)

                    End If

                End If


            End If
            ' The recordset is closed here on success, and by the Catch after an exception.
            rs_sms_msj_m8.Close()
            rs_sms_msj_m8 = Nothing

        Catch ex As Exception
            If rs_sms_msj_m8 IsNot Nothing AndAlso rs_sms_msj_m8.State > 0 Then rs_sms_msj_m8.Close()

            Err.Clear()
            ' Errors are logged and swallowed, so the caller gets no signal that the message was
            ' not queued.
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - sms_msj-1 al 6" & cuenta_sms_msj_m8 & " - " & nom_cuenta_sms_msj_m8 & " num_part: " & num_part_sms_msj_m8 & " codigo: " & codigo_sms_msj_m8 & " particion:" & particion_sms_msj_m8 & " descrip: " & descripcion_sms_msj_m8)

        End Try

        ' Channel 7 is checked again here so that it is still evaluated when the sms_conf block
        ' above failed.
        Try
            If puerto_sms_msj_m8 = 7 Then

                ' The telefono flag alone decides whether channel 7 queues the message.
                If telefono Then

                    ejecuta_insert(dbs, "insert into " & tabla_sms_msj_m8 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m8, nom_cuenta_sms_msj_m8, particion_sms_msj_m8, tipo_sms_msj_m8, prioridad_sms_msj_m8, codigo_sms_msj_m8, descripcion_sms_msj_m8, num_part_sms_msj_m8, urlmaps_sms_msj_m8, num_sms_sms_msj_m8, fecha_mon, hora_mon)

                End If

            End If

        Catch ex As Exception

            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - sms_msj 7" & cuenta_sms_msj_m8 & " - " & nom_cuenta_sms_msj_m8 & " num_part: " & num_part_sms_msj_m8 & " codigo: " & codigo_sms_msj_m8 & " particion:" & particion_sms_msj_m8 & " descrip: " & descripcion_sms_msj_m8)

        End Try

    End Function
    ''' <summary>
    ''' Returns True only when us_zn_m8 is made entirely of digits and its numeric value equals
    ''' bus_uszn_m8. Leading zeros are ignored, so "0012" matches 12. Any other outcome, including
    ''' an exception, gives False.
    ''' </summary>
    Private Function us_zn1_id(ByVal bus_uszn_m8 As Integer, ByVal us_zn_m8 As String) As Boolean

        Try

            ' Each character is tested on its own, so signs, decimal points and spaces all fail.
            ' For example, "12a" returns False when it reaches "a".
            For int As Integer = 1 To (Len(us_zn_m8))
                If Not IsNumeric(Mid(us_zn_m8, int, 1)) Then
                    Return False
                End If
            Next

            ' A string of digits too large for an Integer makes CInt throw, and the Catch then
            ' returns False. For example, "99999999999" gives False.
            Dim valor_uszn As Integer = CInt(Val(us_zn_m8))
            Dim bus_id_uszn As Double = Val(bus_uszn_m8)
            ' The Integer is widened to Double for the comparison. Both sides are whole numbers,
            ' so the comparison is exact.
            If valor_uszn = bus_id_uszn Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' Any conversion failure counts as a non-match and is not logged.
            Return False
        End Try

    End Function
End Module
