' Records alarm events and queues SMS messages in database tables, using connections and values
' held at module level. carga_db_app writes an event row into the eventos_reportados table of the
' db_app database, but only when that schema exists. sms_msj picks a queue table from the port
' number and writes a row into it when the matching configuration in sms_conf is filled in, or,
' for port 7, when the telefono flag is set. sql_txt_m2 escapes every text value placed in these
' statements, and us_zn1_id checks whether an all-digit string equals a given integer.
Partial Module Module2

    ''' <summary>
    ''' Escapes a value so it can sit inside a single-quoted SQL literal: each backslash is doubled
    ''' and each quote is doubled, so O'Brien\x becomes O''Brien\\x. The two replacements cannot
    ''' produce each other's character, so their order does not change the result; a Nothing value
    ''' becomes an empty literal instead of raising an error.
    ''' </summary>
    Private Function sql_txt_m2(ByVal valor_sql_m2 As String) As String
        If valor_sql_m2 Is Nothing Then
            Return ""
        End If
        Return valor_sql_m2.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Runs in two steps: a lookup through base_ver confirms that a schema named db_app exists,
    ''' then carga_db is asked to open Cn2 on it before the insert. No exception escapes; failures
    ''' are logged through errors_log with the event details.
    ''' </summary>
    Private Function carga_db_app(ByVal codigo_CDB_m0 As String, ByVal descripcion_CDB_m0 As String, ByVal cuenta_CDB_m0 As String, ByVal nom_cuenta_CDB_m0 As String, ByVal num_part_CDB_m0 As String, ByVal particion_CDB_m0 As String, ByVal tipo_CDB_m0 As String) As Boolean

        Dim Cn2 As New ADODB.Connection
        Dim rs2 As New ADODB.Recordset

        Try
            ' The query runs on the base_ver connection, so it relies on that connection being
            ' open and able to read the schemata table; a row (EOF False) means the db_app schema
            ' is present.
            rs2.Open("select schema_name from schemata WHERE schema_name = 'db_app'", base_ver)

            If rs2.EOF = False Then
                ''Base de datos de todos los sitios reportando alguna señal informativa
                If carga_db(Cn2, "db_app") = True Then

                    ' One timestamp is taken and reused, so the three date columns of a row always
                    ' describe the same instant. fecha_reporte is written year-month-day,
                    ' hora_reporte as 24-hour time, and fecha_creacion day-month-year followed by
                    ' the time.
                    Dim ahora_CDB_m0 As Date = Now.ToUniversalTime.ToLocalTime
                    Cn2.Execute("insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values ('" & sql_txt_m2(codigo_CDB_m0) & "','" & sql_txt_m2(descripcion_CDB_m0) & "','" & Format(ahora_CDB_m0, "yyyy-MM-dd") & "','" & Format(ahora_CDB_m0, "HH:mm:ss") & "','" & sql_txt_m2(cuenta_CDB_m0) & "','" & Format(ahora_CDB_m0, "dd-MM-yyyy HH:mm:ss") & "','" & sql_txt_m2(nom_cuenta_CDB_m0) & "','" & sql_txt_m2(num_part_CDB_m0) & "','" & sql_txt_m2(particion_CDB_m0) & "','" & sql_txt_m2(tipo_CDB_m0) & "')")

                End If
            End If
            ' Cleanup on the normal path; State greater than adStateClosed means the object is
            ' still open, and closing only then avoids an error from closing an already closed
            ' recordset or connection.
            If rs2 IsNot Nothing Then
                If rs2.State > ADODB.ObjectStateEnum.adStateClosed Then
                    rs2.Close()
                End If
                rs2 = Nothing
            End If
            If Cn2 IsNot Nothing Then
                If Cn2.State > ADODB.ObjectStateEnum.adStateClosed Then
                    Cn2.Close()
                End If
                Cn2 = Nothing
            End If
        Catch ex As Exception

            ' Repeats the cleanup because the exception may come from Open or Execute while either
            ' object is still open.
            If rs2 IsNot Nothing Then
                If rs2.State > ADODB.ObjectStateEnum.adStateClosed Then
                    rs2.Close()
                End If
                rs2 = Nothing
            End If
            If Cn2 IsNot Nothing Then
                If Cn2.State > ADODB.ObjectStateEnum.adStateClosed Then
                    Cn2.Close()
                End If
                Cn2 = Nothing
            End If
            Err.Clear()
            ' The logged context carries account, partition, zone number, code and description, so
            ' a failed insert can be traced to the event that caused it.
            errors_log(ex.Message, "Servidor - Module2.0 - verifica_single_sms_mail_notify - db_app" & cuenta_CDB_m0 & " - " & nom_cuenta_CDB_m0 & " num_part: " & num_part_CDB_m0 & " codigo: " & codigo_CDB_m0 & " particion:" & particion_CDB_m0 & " descrip: " & descripcion_CDB_m0)

        End Try

    End Function

    ''' <summary>
    ''' The target table name is built from the port text, so port "3" writes to sms_msj_3. Ports 1
    ''' to 6 are gated by the first row of sms_conf. Port 7 is handled in a separate Try that does
    ''' not read sms_conf, so it still runs when the configuration read fails. The port is a string
    ''' compared with integers, so a non-numeric value raises a conversion error that each Try logs.
    ''' </summary>
    Friend Function sms_msj(ByVal cuenta_sms_msj_m0 As String, ByVal nom_cuenta_sms_msj_m0 As String, ByVal particion_sms_msj_m0 As String, ByVal tipo_sms_msj_m0 As String, ByVal prioridad_sms_msj_m0 As String, ByVal codigo_sms_msj_m0 As String, ByVal descripcion_sms_msj_m0 As String, ByVal num_part_sms_msj_m0 As String, ByVal num_sms_sms_msj_m0 As String, ByVal puerto_sms_msj_m0 As String, ByVal urlmaps_sms_msj_m0 As String) As Boolean

        Dim cadena_sms_msj_m0 As String = "sms_msj_" & puerto_sms_msj_m0
        ''chequea la confuguracion del telefono

        Dim rs4 As New ADODB.Recordset

        Try

            ' Only the first row of sms_conf is examined; an empty table means no message is
            ' queued for ports 1 to 6.
            rs4.Open("select * from sms_conf", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs4.EOF = False Then
                If puerto_sms_msj_m0 = 1 Then
                    ' For serial ports 1 to 4, the port, bit count, parity, speed and stop-bit
                    ' columns with the same index must all be non-null and non-empty; if any is
                    ' missing, the message is dropped silently.
                    If IsDBNull(rs4.Fields("puerto1").Value) = False AndAlso rs4.Fields("puerto1").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("puerto1").Value) = False AndAlso rs4.Fields("puerto1").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("num_bits1").Value) = False AndAlso rs4.Fields("num_bits1").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("pariedad1").Value) = False AndAlso rs4.Fields("pariedad1").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("velocidad1").Value) = False AndAlso rs4.Fields("velocidad1").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("bits1").Value) = False AndAlso rs4.Fields("bits1").Value.ToString <> "" Then
                        ' fecha_mon and hora_mon are module-level values inserted without
                        ' escaping, so they must already be valid date and time text when this
                        ' runs.
                        dbs.Execute("insert into " & cadena_sms_msj_m0 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values ('" & sql_txt_m2(cuenta_sms_msj_m0) & "','" & sql_txt_m2(nom_cuenta_sms_msj_m0) & "','" & sql_txt_m2(particion_sms_msj_m0) & "','" & sql_txt_m2(tipo_sms_msj_m0) & "','" & sql_txt_m2(prioridad_sms_msj_m0) & "','" & sql_txt_m2(codigo_sms_msj_m0) & "','" & sql_txt_m2(descripcion_sms_msj_m0) & "','" & sql_txt_m2(num_part_sms_msj_m0) & "','" & sql_txt_m2(urlmaps_sms_msj_m0) & "','" & sql_txt_m2(num_sms_sms_msj_m0) & "','" & fecha_mon & "','" & hora_mon & "')")
                    End If
                ElseIf puerto_sms_msj_m0 = 2 Then
                    If IsDBNull(rs4.Fields("puerto2").Value) = False AndAlso rs4.Fields("puerto2").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("puerto2").Value) = False AndAlso rs4.Fields("puerto2").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("num_bits2").Value) = False AndAlso rs4.Fields("num_bits2").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("pariedad2").Value) = False AndAlso rs4.Fields("pariedad2").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("velocidad2").Value) = False AndAlso rs4.Fields("velocidad2").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("bits2").Value) = False AndAlso rs4.Fields("bits2").Value.ToString <> "" Then
                        dbs.Execute("insert into " & cadena_sms_msj_m0 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values ('" & sql_txt_m2(cuenta_sms_msj_m0) & "','" & sql_txt_m2(nom_cuenta_sms_msj_m0) & "','" & sql_txt_m2(particion_sms_msj_m0) & "','" & sql_txt_m2(tipo_sms_msj_m0) & "','" & sql_txt_m2(prioridad_sms_msj_m0) & "','" & sql_txt_m2(codigo_sms_msj_m0) & "','" & sql_txt_m2(descripcion_sms_msj_m0) & "','" & sql_txt_m2(num_part_sms_msj_m0) & "','" & sql_txt_m2(urlmaps_sms_msj_m0) & "','" & sql_txt_m2(num_sms_sms_msj_m0) & "','" & fecha_mon & "','" & hora_mon & "')")
                    End If
                ElseIf puerto_sms_msj_m0 = 3 Then
                    If IsDBNull(rs4.Fields("puerto3").Value) = False AndAlso rs4.Fields("puerto3").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("puerto3").Value) = False AndAlso rs4.Fields("puerto3").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("num_bits3").Value) = False AndAlso rs4.Fields("num_bits3").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("pariedad3").Value) = False AndAlso rs4.Fields("pariedad3").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("velocidad3").Value) = False AndAlso rs4.Fields("velocidad3").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("bits3").Value) = False AndAlso rs4.Fields("bits3").Value.ToString <> "" Then
                        dbs.Execute("insert into " & cadena_sms_msj_m0 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values ('" & sql_txt_m2(cuenta_sms_msj_m0) & "','" & sql_txt_m2(nom_cuenta_sms_msj_m0) & "','" & sql_txt_m2(particion_sms_msj_m0) & "','" & sql_txt_m2(tipo_sms_msj_m0) & "','" & sql_txt_m2(prioridad_sms_msj_m0) & "','" & sql_txt_m2(codigo_sms_msj_m0) & "','" & sql_txt_m2(descripcion_sms_msj_m0) & "','" & sql_txt_m2(num_part_sms_msj_m0) & "','" & sql_txt_m2(urlmaps_sms_msj_m0) & "','" & sql_txt_m2(num_sms_sms_msj_m0) & "','" & fecha_mon & "','" & hora_mon & "')")
                    End If
                ElseIf puerto_sms_msj_m0 = 4 Then
                    If IsDBNull(rs4.Fields("puerto4").Value) = False AndAlso rs4.Fields("puerto4").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("puerto4").Value) = False AndAlso rs4.Fields("puerto4").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("num_bits4").Value) = False AndAlso rs4.Fields("num_bits4").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("pariedad4").Value) = False AndAlso rs4.Fields("pariedad4").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("velocidad4").Value) = False AndAlso rs4.Fields("velocidad4").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("bits4").Value) = False AndAlso rs4.Fields("bits4").Value.ToString <> "" Then
                        dbs.Execute("insert into " & cadena_sms_msj_m0 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values ('" & sql_txt_m2(cuenta_sms_msj_m0) & "','" & sql_txt_m2(nom_cuenta_sms_msj_m0) & "','" & sql_txt_m2(particion_sms_msj_m0) & "','" & sql_txt_m2(tipo_sms_msj_m0) & "','" & sql_txt_m2(prioridad_sms_msj_m0) & "','" & sql_txt_m2(codigo_sms_msj_m0) & "','" & sql_txt_m2(descripcion_sms_msj_m0) & "','" & sql_txt_m2(num_part_sms_msj_m0) & "','" & sql_txt_m2(urlmaps_sms_msj_m0) & "','" & sql_txt_m2(num_sms_sms_msj_m0) & "','" & fecha_mon & "','" & hora_mon & "')")
                    End If
                ElseIf puerto_sms_msj_m0 = 5 Then
                    ' Port 5 requires all three script columns to be filled, while port 6 needs
                    ' only script1_1.
                    If IsDBNull(rs4.Fields("script1").Value) = False AndAlso rs4.Fields("script1").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("script2").Value) = False AndAlso rs4.Fields("script2").Value.ToString <> "" AndAlso IsDBNull(rs4.Fields("script3").Value) = False AndAlso rs4.Fields("script3").Value.ToString <> "" Then
                        dbs.Execute("insert into " & cadena_sms_msj_m0 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values ('" & sql_txt_m2(cuenta_sms_msj_m0) & "','" & sql_txt_m2(nom_cuenta_sms_msj_m0) & "','" & sql_txt_m2(particion_sms_msj_m0) & "','" & sql_txt_m2(tipo_sms_msj_m0) & "','" & sql_txt_m2(prioridad_sms_msj_m0) & "','" & sql_txt_m2(codigo_sms_msj_m0) & "','" & sql_txt_m2(descripcion_sms_msj_m0) & "','" & sql_txt_m2(num_part_sms_msj_m0) & "','" & sql_txt_m2(urlmaps_sms_msj_m0) & "','" & sql_txt_m2(num_sms_sms_msj_m0) & "','" & fecha_mon & "','" & hora_mon & "')")
                    End If
                ElseIf puerto_sms_msj_m0 = 6 Then
                    If IsDBNull(rs4.Fields("script1_1").Value) = False AndAlso rs4.Fields("script1_1").Value.ToString <> "" Then
                        dbs.Execute("insert into " & cadena_sms_msj_m0 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values ('" & sql_txt_m2(cuenta_sms_msj_m0) & "','" & sql_txt_m2(nom_cuenta_sms_msj_m0) & "','" & sql_txt_m2(particion_sms_msj_m0) & "','" & sql_txt_m2(tipo_sms_msj_m0) & "','" & sql_txt_m2(prioridad_sms_msj_m0) & "','" & sql_txt_m2(codigo_sms_msj_m0) & "','" & sql_txt_m2(descripcion_sms_msj_m0) & "','" & sql_txt_m2(num_part_sms_msj_m0) & "','" & sql_txt_m2(urlmaps_sms_msj_m0) & "','" & sql_txt_m2(num_sms_sms_msj_m0) & "','" & fecha_mon & "','" & hora_mon & "')")
                    End If
                End If
            End If

            ' Releases the recordset on success; the Catch below does the same when the read or
            ' insert fails partway.
            rs4.Close()
            rs4 = Nothing

        Catch ex As Exception
            If rs4 IsNot Nothing Then
                If rs4.State > ADODB.ObjectStateEnum.adStateClosed Then
                    rs4.Close()
                End If
                rs4 = Nothing
            End If
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - sms_msj-1 al 6" & cuenta_sms_msj_m0 & " - " & nom_cuenta_sms_msj_m0 & " num_part: " & num_part_sms_msj_m0 & " codigo: " & codigo_sms_msj_m0 & " particion:" & particion_sms_msj_m0 & " descrip: " & descripcion_sms_msj_m0)
        End Try

        ' Kept apart from the block above so a failure in reading sms_conf or queueing for ports 1
        ' to 6 does not prevent the port 7 insert.
        Try
            ''*** Modificado 30-08-2012
            ''Telefonos de sims de celulares
            If puerto_sms_msj_m0 = 7 Then
                ' telefono is a module-level flag and the only condition for port 7; no
                ' configuration row is checked.
                If telefono = True Then
                    dbs.Execute("insert into " & cadena_sms_msj_m0 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values ('" & sql_txt_m2(cuenta_sms_msj_m0) & "','" & sql_txt_m2(nom_cuenta_sms_msj_m0) & "','" & sql_txt_m2(particion_sms_msj_m0) & "','" & sql_txt_m2(tipo_sms_msj_m0) & "','" & sql_txt_m2(prioridad_sms_msj_m0) & "','" & sql_txt_m2(codigo_sms_msj_m0) & "','" & sql_txt_m2(descripcion_sms_msj_m0) & "','" & sql_txt_m2(num_part_sms_msj_m0) & "','" & sql_txt_m2(urlmaps_sms_msj_m0) & "','" & sql_txt_m2(num_sms_sms_msj_m0) & "','" & fecha_mon & "','" & hora_mon & "')")
                End If
            End If

        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - sms_msj 7" & cuenta_sms_msj_m0 & " - " & nom_cuenta_sms_msj_m0 & " num_part: " & num_part_sms_msj_m0 & " codigo: " & codigo_sms_msj_m0 & " particion:" & particion_sms_msj_m0 & " descrip: " & descripcion_sms_msj_m0)
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when us_zn_m0 is made up entirely of characters that IsNumeric accepts one
    ''' at a time and its numeric value equals bus_uszn_m0. For example, "0042" against 42 gives
    ''' True, "4a" stops at the second character with False, and a digit string too large for an
    ''' Integer makes CInt overflow, which the Catch turns into False.
    ''' </summary>
    Private Function us_zn1_id(ByVal bus_uszn_m0 As Integer, ByVal us_zn_m0 As String) As Boolean
        Try
            Dim i As Integer = 1
            ' Checks each character separately because IsNumeric on the whole string would also
            ' accept forms such as "1e3" or " 12", which this check must reject.
            Do While i <= Len(us_zn_m0)
                Dim cont_uszn_m0 As String = Mid(us_zn_m0, i, 1)

                If IsNumeric(cont_uszn_m0) = False Then
                    Return False
                End If
                i = i + 1
            Loop

            Dim uszn_m0 As Integer = CInt(Val(us_zn_m0))
            ' The Integer argument is widened to Double, and the comparison with the converted
            ' Integer is exact across the whole Integer range.
            Dim buszn_m0 As Double = Val(bus_uszn_m0)
            If uszn_m0 = buszn_m0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function
End Module
