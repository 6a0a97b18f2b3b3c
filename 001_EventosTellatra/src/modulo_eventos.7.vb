' Records alarm events for later use: one routine copies an event into the eventos_reportados
' table of a separate db_app schema when that schema exists, and another queues an SMS row in a
' per-port sms_msj_ table once the matching sms_conf settings are filled in. A third routine
' compares a digits-only zone or user text with a number. Both writing routines send their values
' through ejecuta_sql_param, which binds each one as a positional text parameter, so the order of
' the arguments must match the column list of each insert. Failures are caught inside each routine
' and handed to errors_log with the account, partition, code and description instead of being
' raised to the caller.
Imports System.Net.Mail
Partial Public Class modulo_eventos

    ''' <summary>
    ''' Copies one event into db_app.eventos_reportados, stamping it with the current local date and
    ''' time. It writes only when the db_app schema is listed in schemata and carga_db succeeds for
    ''' that connection; otherwise it returns quietly.
    ''' </summary>
    Private Function carga_db_app(ByVal codigo_CDB_m2 As String, ByVal descripcion_CDB_m2 As String, ByVal cuenta_CDB_m2 As String, ByVal nom_cuenta_CDB_m2 As String, ByVal num_part_CDB_m2 As String, ByVal particion_CDB_m2 As String, ByVal tipo_CDB_m2 As String) As Boolean
        Dim db_app_CDB_m As New ADODB.Connection
        Dim rec_db_app_CDB_m As New ADODB.Recordset
        Try
            ' The lookup runs on the base_ver connection. An empty result (EOF) means the schema
            ' does not exist, so nothing is inserted and no error is logged.
            rec_db_app_CDB_m.Open("select schema_name from schemata WHERE schema_name = 'db_app'", base_ver)
            If Not rec_db_app_CDB_m.EOF Then
                ' The insert is done only when carga_db returns True for the new connection.
                If carga_db(db_app_CDB_m, "db_app") Then
                    ' A single timestamp feeds all three date fields, so fecha_reporte,
                    ' hora_reporte and fecha_creacion describe the same instant.
                    Dim ahora_CDB_m2 As Date = Now.ToUniversalTime.ToLocalTime
                    ' The ten values follow the column order exactly. The timestamp is written
                    ' three ways: year-month-day for fecha_reporte, 24-hour hour:minute:second for
                    ' hora_reporte, and day-month-year plus time for fecha_creacion. A change to
                    ' one format does not change the others.
                    ejecuta_sql_param(db_app_CDB_m, "insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values (?,?,?,?,?,?,?,?,?,?)", codigo_CDB_m2, descripcion_CDB_m2, Format(ahora_CDB_m2, "yyyy-MM-dd"), Format(ahora_CDB_m2, "HH:mm:ss"), cuenta_CDB_m2, Format(ahora_CDB_m2, "dd-MM-yyyy HH:mm:ss"), nom_cuenta_CDB_m2, num_part_CDB_m2, particion_CDB_m2, tipo_CDB_m2)
                End If
            End If
            ' The recordset is closed before the connection. A State above zero means the object
            ' is open, so objects that never opened are not closed.
            If rec_db_app_CDB_m IsNot Nothing Then
                If rec_db_app_CDB_m.State > 0 Then
                    rec_db_app_CDB_m.Close()
                End If
            End If
            If db_app_CDB_m IsNot Nothing Then
                If db_app_CDB_m.State > 0 Then
                    db_app_CDB_m.Close()
                End If
            End If
        Catch ex As Exception
            ' On any failure the same close order runs here, so a half-opened recordset or
            ' connection is not left open before the error is logged.
            If rec_db_app_CDB_m IsNot Nothing Then
                If rec_db_app_CDB_m.State > 0 Then
                    rec_db_app_CDB_m.Close()
                End If
            End If
            If db_app_CDB_m IsNot Nothing Then
                If db_app_CDB_m.State > 0 Then
                    db_app_CDB_m.Close()
                End If
            End If
            Err.Clear()
            ' The log text carries the account, name, partition number, code, partition and
            ' description, so a failed insert can be traced to its event.
            errors_log(ex.Message, "Servidor - Module2.2 - verifica_single_sms_mail_notify - db_app" & cuenta_CDB_m2 & " - " & nom_cuenta_CDB_m2 & " num_part: " & num_part_CDB_m2 & " codigo: " & codigo_CDB_m2 & " particion:" & particion_CDB_m2 & " descrip: " & descripcion_CDB_m2)
        Finally
            ' The references are dropped whether or not the block failed.
            rec_db_app_CDB_m = Nothing
            db_app_CDB_m = Nothing
            rec_db_app_CDB_m = Nothing
            db_app_CDB_m = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs a statement whose "?" markers are filled in order from valores_esp, each as an input
    ''' wide-character text parameter. Any exception from Execute reaches the caller's Try.
    ''' </summary>
    Private Sub ejecuta_sql_param(ByVal conexion_esp As ADODB.Connection, ByVal sql_esp As String, ByVal ParamArray valores_esp() As String)
        Dim cmd_esp As New ADODB.Command
        cmd_esp.ActiveConnection = conexion_esp
        cmd_esp.CommandText = sql_esp
        For Each valor_esp As String In valores_esp
            ' A Nothing argument is bound as an empty string.
            Dim texto_esp As String = If(valor_esp, "")
            ' The declared size is the text length, but never less than one. "ABC" is declared
            ' with size 3, and "" with size 1.
            cmd_esp.Parameters.Append(cmd_esp.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto_esp.Length), texto_esp))
        Next
        cmd_esp.Execute()
    End Sub
    ''' <summary>
    ''' Queues an SMS for one port by inserting a row into sms_msj_&lt;port&gt;. For ports 1 to 6
    ''' this happens only when that port's settings in sms_conf are present. For port 7 it depends
    ''' only on telefono.
    ''' </summary>
    Private Function sms_msj(ByVal cuenta_sms_msj_m2 As String, ByVal nom_cuenta_sms_msj_m2 As String, ByVal particion_sms_msj_m2 As String, ByVal tipo_sms_msj_m2 As String, ByVal prioridad_sms_msj_m2 As String, ByVal codigo_sms_msj_m2 As String, ByVal descripcion_sms_msj_m2 As String, ByVal num_part_sms_msj_m2 As String, ByVal num_sms_sms_msj_m2 As String, ByVal puerto_sms_msj_m2 As String, ByVal urlmaps_sms_msj_m2 As String) As Boolean
        ' The table name is built from the port text, so port "3" writes to sms_msj_3.
        Dim tabla_sms_msj As String = "sms_msj_" & puerto_sms_msj_m2
        Dim sms_enviar_c1 As New ADODB.Recordset
        Try
            ' Only the current (first) row of sms_conf is examined. If the table is empty, no row
            ' is queued for ports 1 to 6.
            sms_enviar_c1.Open("select * from sms_conf", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not sms_enviar_c1.EOF Then
                ' The port is a String compared with an Integer, so VB converts it to a number:
                ' "2" selects branch 2. Non-numeric text throws, and the exception is logged by
                ' the Catch below. Any value outside 1 to 7 queues nothing.
                If puerto_sms_msj_m2 = 1 Then
                    ' Port 1 needs puerto1, num_bits1, pariedad1, velocidad1 and bits1 all
                    ' non-null and non-empty. Only their presence is tested; their values are not
                    ' written anywhere.
                    If Not IsDBNull(sms_enviar_c1.Fields("puerto1").Value) Then
                        If sms_enviar_c1.Fields("puerto1").Value.ToString <> "" Then
                            If Not IsDBNull(sms_enviar_c1.Fields("puerto1").Value) Then
                                If sms_enviar_c1.Fields("puerto1").Value.ToString <> "" Then
                                    If Not IsDBNull(sms_enviar_c1.Fields("num_bits1").Value) Then
                                        If sms_enviar_c1.Fields("num_bits1").Value.ToString <> "" Then
                                            If Not IsDBNull(sms_enviar_c1.Fields("pariedad1").Value) Then
                                                If sms_enviar_c1.Fields("pariedad1").Value.ToString <> "" Then
                                                    If Not IsDBNull(sms_enviar_c1.Fields("velocidad1").Value) Then
                                                        If sms_enviar_c1.Fields("velocidad1").Value.ToString <> "" Then
                                                            If Not IsDBNull(sms_enviar_c1.Fields("bits1").Value) Then
                                                                If sms_enviar_c1.Fields("bits1").Value.ToString <> "" Then
                                                                    ' fecha_mon and hora_mon supply the date and time
                                                                    ' columns. They are read here, not computed, so
                                                                    ' their values come from elsewhere in the class.
                                                                    ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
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
                    ' Port 2 needs the same five settings as port 1, taken from the columns ending
                    ' in 2.
                    If Not IsDBNull(sms_enviar_c1.Fields("puerto2").Value) Then
                        If sms_enviar_c1.Fields("puerto2").Value.ToString <> "" Then
                            If Not IsDBNull(sms_enviar_c1.Fields("puerto2").Value) Then
                                If sms_enviar_c1.Fields("puerto2").Value.ToString <> "" Then
                                    If Not IsDBNull(sms_enviar_c1.Fields("num_bits2").Value) Then
                                        If sms_enviar_c1.Fields("num_bits2").Value.ToString <> "" Then
                                            If Not IsDBNull(sms_enviar_c1.Fields("pariedad2").Value) Then
                                                If sms_enviar_c1.Fields("pariedad2").Value.ToString <> "" Then
                                                    If Not IsDBNull(sms_enviar_c1.Fields("velocidad2").Value) Then
                                                        If sms_enviar_c1.Fields("velocidad2").Value.ToString <> "" Then
                                                            If Not IsDBNull(sms_enviar_c1.Fields("bits2").Value) Then
                                                                If sms_enviar_c1.Fields("bits2").Value.ToString <> "" Then
                                                                    ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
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
                    ' Port 3 needs the same five settings, taken from the columns ending in 3.
                    If Not IsDBNull(sms_enviar_c1.Fields("puerto3").Value) Then
                        If sms_enviar_c1.Fields("puerto3").Value.ToString <> "" Then
                            If Not IsDBNull(sms_enviar_c1.Fields("puerto3").Value) Then
                                If sms_enviar_c1.Fields("puerto3").Value.ToString <> "" Then
                                    If Not IsDBNull(sms_enviar_c1.Fields("num_bits3").Value) Then
                                        If sms_enviar_c1.Fields("num_bits3").Value.ToString <> "" Then
                                            If Not IsDBNull(sms_enviar_c1.Fields("pariedad3").Value) Then
                                                If sms_enviar_c1.Fields("pariedad3").Value.ToString <> "" Then
                                                    If Not IsDBNull(sms_enviar_c1.Fields("velocidad3").Value) Then
                                                        If sms_enviar_c1.Fields("velocidad3").Value.ToString <> "" Then
                                                            If Not IsDBNull(sms_enviar_c1.Fields("bits3").Value) Then
                                                                If sms_enviar_c1.Fields("bits3").Value.ToString <> "" Then
                                                                    ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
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
                    ' Port 4 needs the same five settings, taken from the columns ending in 4.
                    If Not IsDBNull(sms_enviar_c1.Fields("puerto4").Value) Then
                        If sms_enviar_c1.Fields("puerto4").Value.ToString <> "" Then
                            If Not IsDBNull(sms_enviar_c1.Fields("puerto4").Value) Then
                                If sms_enviar_c1.Fields("puerto4").Value.ToString <> "" Then
                                    If Not IsDBNull(sms_enviar_c1.Fields("num_bits4").Value) Then
                                        If sms_enviar_c1.Fields("num_bits4").Value.ToString <> "" Then
                                            If Not IsDBNull(sms_enviar_c1.Fields("pariedad4").Value) Then
                                                If sms_enviar_c1.Fields("pariedad4").Value.ToString <> "" Then
                                                    If Not IsDBNull(sms_enviar_c1.Fields("velocidad4").Value) Then
                                                        If sms_enviar_c1.Fields("velocidad4").Value.ToString <> "" Then
                                                            If Not IsDBNull(sms_enviar_c1.Fields("bits4").Value) Then
                                                                If sms_enviar_c1.Fields("bits4").Value.ToString <> "" Then
                                                                    ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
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
                    ' Port 5 is gated on script1, script2 and script3 all being filled, instead of
                    ' on serial-style settings.
                    If Not IsDBNull(sms_enviar_c1.Fields("script1").Value) Then
                        If sms_enviar_c1.Fields("script1").Value.ToString <> "" Then
                            If Not IsDBNull(sms_enviar_c1.Fields("script2").Value) Then
                                If sms_enviar_c1.Fields("script2").Value.ToString <> "" Then
                                    If Not IsDBNull(sms_enviar_c1.Fields("script3").Value) Then
                                        If sms_enviar_c1.Fields("script3").Value.ToString <> "" Then
                                            ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf puerto_sms_msj_m2 = 6 Then
                    ' Port 6 is gated on script1_1 alone.
                    If Not IsDBNull(sms_enviar_c1.Fields("script1_1").Value) Then
                        If sms_enviar_c1.Fields("script1_1").Value.ToString <> "" Then
                            ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
                        End If
                    End If
                End If
            End If
            ' The recordset is closed only if it actually opened, so it is not left open when this
            ' block finishes.
            If sms_enviar_c1 IsNot Nothing Then
                If sms_enviar_c1.State > 0 Then
                    sms_enviar_c1.Close()
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            ' The log text names this block for ports 1 to 6, which keeps its errors apart from
            ' those of the port 7 block.
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - sms_msj-1 al 6" & cuenta_sms_msj_m2 & " - " & nom_cuenta_sms_msj_m2 & " num_part: " & num_part_sms_msj_m2 & " codigo: " & codigo_sms_msj_m2 & " particion:" & particion_sms_msj_m2 & " descrip: " & descripcion_sms_msj_m2)
            If sms_enviar_c1 IsNot Nothing Then
                If sms_enviar_c1.State > 0 Then
                    sms_enviar_c1.Close()
                End If
            End If
        Finally
            ' The reference is dropped whether or not the block failed.
            sms_enviar_c1 = Nothing
        End Try
        ' Port 7 runs in its own Try after the sms_conf block, so a failure reading sms_conf does
        ' not stop a port 7 insert. A non-numeric port text fails the comparison again here and is
        ' logged a second time under the "sms_msj 7" label.
        Try
            If puerto_sms_msj_m2 = 7 Then
                ' Port 7 needs no sms_conf settings; the row is queued only while telefono is
                ' True.
                If telefono Then
                    ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - sms_msj 7" & cuenta_sms_msj_m2 & " - " & nom_cuenta_sms_msj_m2 & " num_part: " & num_part_sms_msj_m2 & " codigo: " & codigo_sms_msj_m2 & " particion:" & particion_sms_msj_m2 & " descrip: " & descripcion_sms_msj_m2)
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when us_zn_m2 is made entirely of digit characters and its numeric value
    ''' equals bus_uszn_m2. Any other input, including any conversion error, gives False.
    ''' </summary>
    Private Function us_zn1_id(ByVal bus_uszn_m2 As Integer, ByVal us_zn_m2 As String) As Boolean
        Try
            ' Each character is tested on its own, so "1a", "-5" and "1.5" are rejected before any
            ' conversion. An empty string skips the loop.
            For i = 1 To Len(us_zn_m2)
                If Not IsNumeric(Mid(us_zn_m2, i, 1)) Then
                    Return False
                End If
            Next i
            ' Leading zeros do not matter: "012" against 12 gives True. An empty string converts
            ' to 0, so it matches only bus_uszn_m2 = 0. A digit string too large for Integer, such
            ' as "99999999999", makes CInt throw.
            If CInt(Val(us_zn_m2)) = Val(bus_uszn_m2) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Any conversion failure, such as that overflow, is reported as no match rather than
            ' as an error.
            Return False
        End Try
    End Function

End Class
