' Queues alarm events by writing rows into database tables through ADO. An event can be copied
' into eventos_reportados in the db_app schema, or placed in a per-port sms_msj_N table when the
' matching channel in sms_conf has its settings filled in. Every insert goes through
' inserta_param_m3, which binds each value as a positional varchar parameter, so callers must pass
' values in the same order as the ? marks. The connections base_ver and dbs, the telefono flag and
' the fecha_mon/hora_mon stamps are module-level state set outside these methods. Errors are never
' rethrown: each entry point catches them and records a context line through errors_log.
Imports ADODB
Partial Module Module2_3

    ''' <summary>
    ''' Copies one event into db_app.eventos_reportados, but only when that schema exists and
    ''' carga_db succeeds on the local connection. Any failure is logged together with the account,
    ''' partition and code so the event can be traced.
    ''' </summary>
    Private Function carga_db_app(ByVal codigo_CDB_m3 As String, ByVal descripcion_CDB_m3 As String, ByVal cuenta_CDB_m3 As String, ByVal nom_cuenta_CDB_m3 As String, ByVal num_part_CDB_m3 As String, ByVal particion_CDB_m3 As String, ByVal tipo_CDB_m3 As String) As Boolean

        Dim conn As New ADODB.Connection
        Dim reg As New ADODB.Recordset
        Try
            ' Looks the schema up by name through base_ver; an empty result skips the insert
            ' without an error.
            reg.Open("select schema_name from schemata WHERE schema_name = '" & "db_app" & "'", base_ver)
            If reg.EOF = False Then
                ' conn starts unopened and is handed to carga_db. The insert runs on conn only
                ' when carga_db returns True.
                If carga_db(conn, "db_app") = True Then
                    ' One captured instant feeds all three stamps, so the report date, report time
                    ' and creation stamp can never fall on different seconds or days.
                    Dim ahora_CDB_m3 As Date = Now.ToUniversalTime.ToLocalTime
                    ' The ten values line up with the ten column names in order. For example,
                    ' 2024-03-05 14:07:09 becomes "2024-03-05", "14:07:09" and "05-03-2024
                    ' 14:07:09".
                    inserta_param_m3(conn, "insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values (?,?,?,?,?,?,?,?,?,?)", codigo_CDB_m3, descripcion_CDB_m3, Format(ahora_CDB_m3, "yyyy-MM-dd"), Format(ahora_CDB_m3, "HH:mm:ss"), cuenta_CDB_m3, Format(ahora_CDB_m3, "dd-MM-yyyy HH:mm:ss"), nom_cuenta_CDB_m3, num_part_CDB_m3, particion_CDB_m3, tipo_CDB_m3)
                End If
            End If
            ' There is no Finally, so the recordset and connection are closed here on success and
            ' again in the Catch block; the State check avoids closing an object that never
            ' opened.
            If reg Is Nothing = False Then
                If reg.State > 0 Then reg.Close()
                reg = Nothing
            End If
            If conn Is Nothing = False Then
                If conn.State > 0 Then conn.Close()
                conn = Nothing
            End If
        Catch ex As Exception
            If reg Is Nothing = False Then
                If reg.State > 0 Then reg.Close()
                reg = Nothing
            End If
            If conn Is Nothing = False Then
                If conn.State > 0 Then conn.Close()
                conn = Nothing
            End If
            Err.Clear()
            ' The log label carries the account, partition number, code, partition and
            ' description, so a failed copy can be matched to its event.
            errors_log(ex.Message, "Servidor - Module2.3 - verifica_single_sms_mail_notify - db_app" & cuenta_CDB_m3 & " - " & nom_cuenta_CDB_m3 & " num_part: " & num_part_CDB_m3 & " codigo: " & codigo_CDB_m3 & " particion:" & particion_CDB_m3 & " descrip: " & descripcion_CDB_m3)
        End Try

    End Function

    ''' <summary>
    ''' Runs one parameterised SQL statement. Each ? in sql is filled, in order, from valores, and
    ''' exceptions are left to the caller's Catch.
    ''' </summary>
    Private Sub inserta_param_m3(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As String)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As String In valores
            ' A Nothing value is sent as an empty string rather than a null.
            Dim texto As String = If(valor, "")
            ' Every value is bound as an input varchar whose declared size is its length, raised
            ' to at least 1 so that an empty string still has a non-zero size. For example, "abc"
            ' gets size 3 and "" gets size 1.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), texto))
        Next
        ' Executed as a plain text command; no rows are read back.
        cmd.Execute()
    End Sub

    Friend Function sms_msj(ByVal cuenta_sms_msj_m3 As String, ByVal nom_cuenta_sms_msj_m3 As String, ByVal particion_sms_msj_m3 As String, ByVal tipo_sms_msj_m3 As String, ByVal prioridad_sms_msj_m3 As String, ByVal codigo_sms_msj_m3 As String, ByVal descripcion_sms_msj_m3 As String, ByVal num_part_sms_msj_m3 As String, ByVal num_sms_sms_msj_m3 As String, ByVal puerto_sms_msj_m3 As String, ByVal urlmaps_sms_msj_m3 As String) As Boolean
        ' The target table is chosen from the port argument; for example, port "3" gives
        ' sms_msj_3. Only the values go through placeholders, while the table name is part of the
        ' SQL text.
        Dim tabla As String = "sms_msj" & "_" & puerto_sms_msj_m3
        Dim rs As New ADODB.Recordset
        Try
            ' Only the first row of sms_conf is examined. If the table is empty, no message is
            ' queued for ports 1 to 6.
            rs.Open("select * from sms_conf", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs.EOF = False Then
                ' The string port is compared numerically, so "1" and "01" both match 1. Text that
                ' is not a number throws here and ends up in this block's Catch.
                If puerto_sms_msj_m3 = 1 Then
                    ' Ports 1 to 4 queue a message only when the port's settings for puerto,
                    ' num_bits, pariedad, velocidad and bits are all non-null and non-empty. If
                    ' any one is missing, the event is dropped silently.
                    If IsDBNull(rs.Fields("puerto1").Value) = False AndAlso rs.Fields("puerto1").Value.ToString <> "" AndAlso _
                        IsDBNull(rs.Fields("puerto1").Value) = False AndAlso rs.Fields("puerto1").Value.ToString <> "" AndAlso _
                        IsDBNull(rs.Fields("num_bits1").Value) = False AndAlso rs.Fields("num_bits1").Value.ToString <> "" AndAlso _
                        IsDBNull(rs.Fields("pariedad1").Value) = False AndAlso rs.Fields("pariedad1").Value.ToString <> "" AndAlso _
                        IsDBNull(rs.Fields("velocidad1").Value) = False AndAlso rs.Fields("velocidad1").Value.ToString <> "" AndAlso _
                        IsDBNull(rs.Fields("bits1").Value) = False AndAlso rs.Fields("bits1").Value.ToString <> "" Then
                        ' num_sms goes into the num_sms1 column and urlmaps into url, following
                        ' the column list order.
                        inserta_param_m3(dbs, "insert into " & tabla & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m3, nom_cuenta_sms_msj_m3, particion_sms_msj_m3, tipo_sms_msj_m3, prioridad_sms_msj_m3, codigo_sms_msj_m3, descripcion_sms_msj_m3, num_part_sms_msj_m3, urlmaps_sms_msj_m3, num_sms_sms_msj_m3, fecha_mon, hora_mon)
                    End If
                ElseIf puerto_sms_msj_m3 = 2 Then
                    If IsDBNull(rs.Fields("puerto2").Value) = False AndAlso rs.Fields("puerto2").Value.ToString <> "" AndAlso _
                         IsDBNull(rs.Fields("puerto2").Value) = False AndAlso rs.Fields("puerto2").Value.ToString <> "" AndAlso _
                         IsDBNull(rs.Fields("num_bits2").Value) = False AndAlso rs.Fields("num_bits2").Value.ToString <> "" AndAlso _
                        IsDBNull(rs.Fields("pariedad2").Value) = False AndAlso rs.Fields("pariedad2").Value.ToString <> "" AndAlso _
                         IsDBNull(rs.Fields("velocidad2").Value) = False AndAlso rs.Fields("velocidad2").Value.ToString <> "" AndAlso _
                         IsDBNull(rs.Fields("bits2").Value) = False AndAlso rs.Fields("bits2").Value.ToString <> "" Then
                        inserta_param_m3(dbs, "insert into " & tabla & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m3, nom_cuenta_sms_msj_m3, particion_sms_msj_m3, tipo_sms_msj_m3, prioridad_sms_msj_m3, codigo_sms_msj_m3, descripcion_sms_msj_m3, num_part_sms_msj_m3, urlmaps_sms_msj_m3, num_sms_sms_msj_m3, fecha_mon, hora_mon)
                    End If
                ElseIf puerto_sms_msj_m3 = 3 Then
                    If IsDBNull(rs.Fields("puerto3").Value) = False AndAlso rs.Fields("puerto3").Value.ToString <> "" AndAlso _
                        IsDBNull(rs.Fields("puerto3").Value) = False AndAlso rs.Fields("puerto3").Value.ToString <> "" AndAlso _
                        IsDBNull(rs.Fields("num_bits3").Value) = False AndAlso rs.Fields("num_bits3").Value.ToString <> "" AndAlso _
                        IsDBNull(rs.Fields("pariedad3").Value) = False AndAlso rs.Fields("pariedad3").Value.ToString <> "" AndAlso _
                        IsDBNull(rs.Fields("velocidad3").Value) = False AndAlso rs.Fields("velocidad3").Value.ToString <> "" AndAlso _
                        IsDBNull(rs.Fields("bits3").Value) = False AndAlso rs.Fields("bits3").Value.ToString <> "" Then
                        inserta_param_m3(dbs, "insert into " & tabla & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m3, nom_cuenta_sms_msj_m3, particion_sms_msj_m3, tipo_sms_msj_m3, prioridad_sms_msj_m3, codigo_sms_msj_m3, descripcion_sms_msj_m3, num_part_sms_msj_m3, urlmaps_sms_msj_m3, num_sms_sms_msj_m3, fecha_mon, hora_mon)
                    End If
                ElseIf puerto_sms_msj_m3 = 4 Then
                    If IsDBNull(rs.Fields("puerto4").Value) = False AndAlso rs.Fields("puerto4").Value.ToString <> "" AndAlso _
                        IsDBNull(rs.Fields("puerto4").Value) = False AndAlso rs.Fields("puerto4").Value.ToString <> "" AndAlso _
                        IsDBNull(rs.Fields("num_bits4").Value) = False AndAlso rs.Fields("num_bits4").Value.ToString <> "" AndAlso _
                        IsDBNull(rs.Fields("pariedad4").Value) = False AndAlso rs.Fields("pariedad4").Value.ToString <> "" AndAlso _
                        IsDBNull(rs.Fields("velocidad4").Value) = False AndAlso rs.Fields("velocidad4").Value.ToString <> "" AndAlso _
                        IsDBNull(rs.Fields("bits4").Value) = False AndAlso rs.Fields("bits4").Value.ToString <> "" Then
                        inserta_param_m3(dbs, "insert into " & tabla & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m3, nom_cuenta_sms_msj_m3, particion_sms_msj_m3, tipo_sms_msj_m3, prioridad_sms_msj_m3, codigo_sms_msj_m3, descripcion_sms_msj_m3, num_part_sms_msj_m3, urlmaps_sms_msj_m3, num_sms_sms_msj_m3, fecha_mon, hora_mon)
                    End If
                ElseIf puerto_sms_msj_m3 = 5 Then
                    ' Port 5 depends on script1, script2 and script3 all being set, instead of
                    ' serial settings.
                    If IsDBNull(rs.Fields("script1").Value) = False AndAlso rs.Fields("script1").Value.ToString <> "" AndAlso _
                        IsDBNull(rs.Fields("script2").Value) = False AndAlso rs.Fields("script2").Value.ToString <> "" AndAlso _
                        IsDBNull(rs.Fields("script3").Value) = False AndAlso rs.Fields("script3").Value.ToString <> "" Then
                        inserta_param_m3(dbs, "insert into " & tabla & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m3, nom_cuenta_sms_msj_m3, particion_sms_msj_m3, tipo_sms_msj_m3, prioridad_sms_msj_m3, codigo_sms_msj_m3, descripcion_sms_msj_m3, num_part_sms_msj_m3, urlmaps_sms_msj_m3, num_sms_sms_msj_m3, fecha_mon, hora_mon)
                    End If
                ElseIf puerto_sms_msj_m3 = 6 Then
                    ' Port 6 needs only script1_1 to be set.
                    If IsDBNull(rs.Fields("script1_1").Value) = False AndAlso rs.Fields("script1_1").Value.ToString <> "" Then
                        inserta_param_m3(dbs, "insert into " & tabla & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m3, nom_cuenta_sms_msj_m3, particion_sms_msj_m3, tipo_sms_msj_m3, prioridad_sms_msj_m3, codigo_sms_msj_m3, descripcion_sms_msj_m3, num_part_sms_msj_m3, urlmaps_sms_msj_m3, num_sms_sms_msj_m3, fecha_mon, hora_mon)
                    End If
                End If
            End If
            ' A port outside 1 to 6 reaches here with nothing inserted.
            rs.Close() : rs = Nothing
        Catch ex As Exception
            ' Closes the recordset only if it actually opened, so an error raised by rs.Open
            ' itself does not cause a second exception inside the handler.
            If rs IsNot Nothing AndAlso rs.State > 0 Then rs.Close()
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - sms_msj-1 al 6" & cuenta_sms_msj_m3 & " - " & nom_cuenta_sms_msj_m3 & " num_part: " & num_part_sms_msj_m3 & " codigo: " & codigo_sms_msj_m3 & " particion:" & particion_sms_msj_m3 & " descrip: " & descripcion_sms_msj_m3)
        End Try

        ' Port 7 is handled in its own Try, apart from sms_conf, so it still runs even when the
        ' block above failed or found no configuration.
        Try
            If puerto_sms_msj_m3 = 7 Then
                ' Port 7 rows are written only while the module-level telefono flag is True.
                If telefono = True Then 'verifica si se desa usar los sms's para llamada telefonica
                    inserta_param_m3(dbs, "insert into " & tabla & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m3, nom_cuenta_sms_msj_m3, particion_sms_msj_m3, tipo_sms_msj_m3, prioridad_sms_msj_m3, codigo_sms_msj_m3, descripcion_sms_msj_m3, num_part_sms_msj_m3, urlmaps_sms_msj_m3, num_sms_sms_msj_m3, fecha_mon, hora_mon)
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - sms_msj 7" & cuenta_sms_msj_m3 & " - " & nom_cuenta_sms_msj_m3 & " num_part: " & num_part_sms_msj_m3 & " codigo: " & codigo_sms_msj_m3 & " particion:" & particion_sms_msj_m3 & " descrip: " & descripcion_sms_msj_m3)
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when us_zn_m3 is made entirely of characters that pass IsNumeric and its
    ''' numeric value equals bus_uszn_m3. For example, "012" against 12 is True, and "1a" is False.
    ''' </summary>
    Private Function us_zn1_id(ByVal bus_uszn_m3 As Integer, ByVal us_zn_m3 As String) As Boolean
        Dim j As Integer
        Dim ls_uszn As Integer
        Dim ls_str As Double
        Try
            ' Each character is checked on its own, so a sign, a decimal point or a space inside
            ' the text makes the result False before any conversion.
            For j = 1 To Len(us_zn_m3)
                If Not IsNumeric(Mid(us_zn_m3, j, 1)) Then Return False
            Next j
            ' An empty string skips the loop and Val gives 0, so "" matches a bus_uszn_m3 of 0. A
            ' digit string too large for Integer makes CInt throw, and the Catch returns False.
            ls_uszn = CInt(Val(us_zn_m3))
            ' The integer argument is widened to Double, so the comparison is between an Integer
            ' and a Double holding whole numbers.
            ls_str = Val(bus_uszn_m3)
            If ls_uszn = ls_str Then Return True
            Return False

        Catch ex As Exception
            Return False
        End Try
    End Function

End Module
