Imports System.Data.OleDb
Imports System.Net.Mail
Imports System.IO.Ports
Imports System.Math
Imports System.Net.Sockets
Imports System.Security.Cryptography

Module Module2_2

    Private Function carga_db_app(codigo_CDB_m2 As String, descripcion_CDB_m2 As String, cuenta_CDB_m2 As String, nom_cuenta_CDB_m2 As String, num_part_CDB_m2 As String, particion_CDB_m2 As String, tipo_CDB_m2 As String) As Boolean
        Dim dbs_MVIA_E_CDB_m2 As New ADODB.Connection
        Dim rs2_MVIA_E_CDB_m2 As New ADODB.Recordset


        Try
            ' An empty result means there is no db_app schema, so the insert is skipped without
            ' any log entry.
            rs2_MVIA_E_CDB_m2.Open("select schema_name from schemata WHERE schema_name = 'db_app'", base_ver)
            If rs2_MVIA_E_CDB_m2.EOF = False Then
                If carga_db(dbs_MVIA_E_CDB_m2, "db_app") = True Then
                    ' Ten values fill the ten placeholders from left to right. The report date is
                    ' formatted yyyy-MM-dd and the time HH:mm:ss. The fecha_creacion value holds
                    ' both in yyyy-MM-dd HH:mm:ss order. All of them come from the local clock at
                    ' the moment of the call.
                    Dim ahora_CDB_m2 As Date = Now.ToUniversalTime.ToLocalTime
                    ejecuta_sql_param(dbs_MVIA_E_CDB_m2, "insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values (?,?,?,?,?,?,?,?,?,?)", codigo_CDB_m2, descripcion_CDB_m2, Format(ahora_CDB_m2, "yyyy-MM-dd"), Format(ahora_CDB_m2, "HH:mm:ss"), cuenta_CDB_m2, Format(ahora_CDB_m2, "yyyy-MM-dd HH:mm:ss"), nom_cuenta_CDB_m2, num_part_CDB_m2, particion_CDB_m2, tipo_CDB_m2)
                End If
            End If

            ' A State above zero means the object is still open, so Close is called only then.
            ' Both objects are released before returning, so no connection stays open between
            ' events.
            If Not rs2_MVIA_E_CDB_m2 Is Nothing Then
                If rs2_MVIA_E_CDB_m2.State > 0 Then
                    rs2_MVIA_E_CDB_m2.Close()
                End If
                rs2_MVIA_E_CDB_m2 = Nothing
            End If

            If Not dbs_MVIA_E_CDB_m2 Is Nothing Then
                If dbs_MVIA_E_CDB_m2.State > 0 Then
                    dbs_MVIA_E_CDB_m2.Close()
                End If
                dbs_MVIA_E_CDB_m2 = Nothing
            End If
        Catch ex As Exception
            ' The same release runs here because the exception may have been raised while either
            ' object was open. For example, carga_db may have opened the connection and then the
            ' insert failed.
            If Not rs2_MVIA_E_CDB_m2 Is Nothing Then
                If rs2_MVIA_E_CDB_m2.State > 0 Then
                    rs2_MVIA_E_CDB_m2.Close()
                End If
                rs2_MVIA_E_CDB_m2 = Nothing
            End If

            If Not dbs_MVIA_E_CDB_m2 Is Nothing Then
                If dbs_MVIA_E_CDB_m2.State > 0 Then
                    dbs_MVIA_E_CDB_m2.Close()
                End If
                dbs_MVIA_E_CDB_m2 = Nothing
            End If
            Err.Clear()
            ' The log context names the account, partition, code and description, so a failed
            ' insert can be matched to the event that was not stored. The exception does not reach
            ' the caller.
            errors_log(ex.Message, "Servidor - Module2.2 - verifica_single_sms_mail_notify - db_app" & cuenta_CDB_m2 & " - " & nom_cuenta_CDB_m2 & " num_part: " & num_part_CDB_m2 & " codigo: " & codigo_CDB_m2 & " particion:" & particion_CDB_m2 & " descrip: " & descripcion_CDB_m2)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Queues one SMS row into the table named sms_msj_ plus the port value, so port "3" targets
    ''' sms_msj_3. Ports 1 to 4 need the matching puertoN, num_bitsN, pariedadN, velocidadN and
    ''' bitsN fields in sms_conf to be non-null and non-empty. Port 5 needs script1, script2 and
    ''' script3, and port 6 needs script1_1. Port 7 depends only on telefono. Any other port writes
    ''' nothing. Ports 1 to 6 and port 7 run in separate Try blocks, so a failure reading sms_conf
    ''' is logged but does not stop the port 7 insert.
    ''' </summary>
    Friend Function sms_msj(cuenta_sms_msj_m2 As String, nom_cuenta_sms_msj_m2 As String, particion_sms_msj_m2 As String, tipo_sms_msj_m2 As String, prioridad_sms_msj_m2 As String, codigo_sms_msj_m2 As String, descripcion_sms_msj_m2 As String, num_part_sms_msj_m2 As String, num_sms_sms_msj_m2 As String, puerto_sms_msj_m2 As String, urlmaps_sms_msj_m2 As String) As Boolean
        Dim tabla_sms_msj_m2 As String = "sms_msj_" & puerto_sms_msj_m2
        Dim rst_E_M_sms_msj_m2 As ADODB.Recordset = New ADODB.Recordset
        Try
            ' Read-only access is enough because only the fields of the current, first row of
            ' sms_conf are inspected. An empty table skips ports 1 to 6.
            rst_E_M_sms_msj_m2.Open("select * from sms_conf", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rst_E_M_sms_msj_m2.EOF = False Then
                ' The port arrives as a string and is compared with a number, so VB converts it
                ' first and "1" matches here. A value that can't be converted raises an exception
                ' that the Catch below logs. The same conversion fails again in the port 7 block
                ' and is logged a second time.
                If puerto_sms_msj_m2 = 1 Then
                    If IsDBNull(rst_E_M_sms_msj_m2.Fields("puerto1").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("puerto1").Value.ToString <> "" Then
                        If IsDBNull(rst_E_M_sms_msj_m2.Fields("puerto1").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("puerto1").Value.ToString <> "" Then
                            If IsDBNull(rst_E_M_sms_msj_m2.Fields("num_bits1").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("num_bits1").Value.ToString <> "" Then
                                If IsDBNull(rst_E_M_sms_msj_m2.Fields("pariedad1").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("pariedad1").Value.ToString <> "" Then
                                    If IsDBNull(rst_E_M_sms_msj_m2.Fields("velocidad1").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("velocidad1").Value.ToString <> "" Then
                                        If IsDBNull(rst_E_M_sms_msj_m2.Fields("bits1").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("bits1").Value.ToString <> "" Then
                                            ' The twelve values map to the placeholders in order.
                                            ' urlmaps goes to url and num_sms goes to num_sms1.
                                            ' fecha and hora come from the shared fecha_mon and
                                            ' hora_mon, not from the current clock.
                                            ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj_m2 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf puerto_sms_msj_m2 = 2 Then
                    If IsDBNull(rst_E_M_sms_msj_m2.Fields("puerto2").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("puerto2").Value.ToString <> "" Then
                        If IsDBNull(rst_E_M_sms_msj_m2.Fields("puerto2").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("puerto2").Value.ToString <> "" Then
                            If IsDBNull(rst_E_M_sms_msj_m2.Fields("num_bits2").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("num_bits2").Value.ToString <> "" Then
                                If IsDBNull(rst_E_M_sms_msj_m2.Fields("pariedad2").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("pariedad2").Value.ToString <> "" Then
                                    If IsDBNull(rst_E_M_sms_msj_m2.Fields("velocidad2").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("velocidad2").Value.ToString <> "" Then
                                        If IsDBNull(rst_E_M_sms_msj_m2.Fields("bits2").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("bits2").Value.ToString <> "" Then
                                            ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj_m2 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
                                        End If
                                    End If

                                End If
                            End If
                        End If
                    End If
                ElseIf puerto_sms_msj_m2 = 3 Then
                    If IsDBNull(rst_E_M_sms_msj_m2.Fields("puerto3").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("puerto3").Value.ToString <> "" Then
                        If IsDBNull(rst_E_M_sms_msj_m2.Fields("puerto3").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("puerto3").Value.ToString <> "" Then
                            If IsDBNull(rst_E_M_sms_msj_m2.Fields("num_bits3").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("num_bits3").Value.ToString <> "" Then
                                If IsDBNull(rst_E_M_sms_msj_m2.Fields("pariedad3").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("pariedad3").Value.ToString <> "" Then
                                    If IsDBNull(rst_E_M_sms_msj_m2.Fields("velocidad3").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("velocidad3").Value.ToString <> "" Then
                                        If IsDBNull(rst_E_M_sms_msj_m2.Fields("bits3").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("bits3").Value.ToString <> "" Then
                                            ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj_m2 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf puerto_sms_msj_m2 = 4 Then
                    If IsDBNull(rst_E_M_sms_msj_m2.Fields("puerto4").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("puerto4").Value.ToString <> "" Then
                        If IsDBNull(rst_E_M_sms_msj_m2.Fields("puerto4").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("puerto4").Value.ToString <> "" Then
                            If IsDBNull(rst_E_M_sms_msj_m2.Fields("num_bits4").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("num_bits4").Value.ToString <> "" Then
                                If IsDBNull(rst_E_M_sms_msj_m2.Fields("pariedad4").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("pariedad4").Value.ToString <> "" Then
                                    If IsDBNull(rst_E_M_sms_msj_m2.Fields("velocidad4").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("velocidad4").Value.ToString <> "" Then
                                        If IsDBNull(rst_E_M_sms_msj_m2.Fields("bits4").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("bits4").Value.ToString <> "" Then
                                            ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj_m2 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf puerto_sms_msj_m2 = 5 Then
                    ' Port 5 is queued only when all three script fields are filled. One empty or
                    ' null field drops the message.
                    If IsDBNull(rst_E_M_sms_msj_m2.Fields("script1").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("script1").Value.ToString <> "" Then
                        If IsDBNull(rst_E_M_sms_msj_m2.Fields("script2").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("script2").Value.ToString <> "" Then
                            If IsDBNull(rst_E_M_sms_msj_m2.Fields("script3").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("script3").Value.ToString <> "" Then
                                ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj_m2 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
                            End If
                        End If
                    End If
                ElseIf puerto_sms_msj_m2 = 6 Then
                    ' Port 6 checks only the single script1_1 field before queuing.
                    If IsDBNull(rst_E_M_sms_msj_m2.Fields("script1_1").Value) = False AndAlso rst_E_M_sms_msj_m2.Fields("script1_1").Value.ToString <> "" Then
                        ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj_m2 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
                    End If
                End If
            End If
            rst_E_M_sms_msj_m2.Close()
            rst_E_M_sms_msj_m2 = Nothing
        Catch ex As Exception
            If rst_E_M_sms_msj_m2 IsNot Nothing AndAlso rst_E_M_sms_msj_m2.State > 0 Then rst_E_M_sms_msj_m2.Close()
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - sms_msj-1 al 6" & cuenta_sms_msj_m2 & " - " & nom_cuenta_sms_msj_m2 & " num_part: " & num_part_sms_msj_m2 & " codigo: " & codigo_sms_msj_m2 & " particion:" & particion_sms_msj_m2 & " descrip: " & descripcion_sms_msj_m2)
        End Try
        ' This block is kept apart from the one above, so a missing or unreadable sms_conf cannot
        ' stop queuing for port 7.
        Try
            If puerto_sms_msj_m2 = 7 Then
                ' Port 7 does not read sms_conf at all. The shared telefono flag alone decides
                ' whether the row is written.
                If telefono = True Then
                    ejecuta_sql_param(dbs, "insert into " & tabla_sms_msj_m2 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m2, nom_cuenta_sms_msj_m2, particion_sms_msj_m2, tipo_sms_msj_m2, prioridad_sms_msj_m2, codigo_sms_msj_m2, descripcion_sms_msj_m2, num_part_sms_msj_m2, urlmaps_sms_msj_m2, num_sms_sms_msj_m2, fecha_mon, hora_mon)
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - sms_msj 7" & cuenta_sms_msj_m2 & " - " & nom_cuenta_sms_msj_m2 & " num_part: " & num_part_sms_msj_m2 & " codigo: " & codigo_sms_msj_m2 & " particion:" & particion_sms_msj_m2 & " descrip: " & descripcion_sms_msj_m2)
        End Try
    End Function
    ''' <summary>
    ''' Runs one parameterized statement on the given connection. Each value becomes a positional
    ''' adVarWChar input parameter, matched to the ? placeholders from left to right. The number and
    ''' order of values must therefore match the SQL text exactly. There is no error handling here,
    ''' so any ADO failure passes to the caller's Catch.
    ''' </summary>
    Private Sub ejecuta_sql_param(conexion_esp_m2 As ADODB.Connection, sql_esp_m2 As String, ParamArray valores_esp_m2() As String)
        Dim cmd_esp_m2 As New ADODB.Command
        cmd_esp_m2.ActiveConnection = conexion_esp_m2
        cmd_esp_m2.CommandText = sql_esp_m2
        For Each valor_esp_m2 As String In valores_esp_m2
            ' A Nothing value is sent as an empty string, so a missing field is stored as "" and
            ' the parameter does not fail.
            If valor_esp_m2 Is Nothing Then valor_esp_m2 = ""
            ' The declared size is the string length, but never less than 1, because a
            ' variable-length parameter needs a positive size. "" is declared with size 1 and
            ' "1234" with size 4.
            cmd_esp_m2.Parameters.Append(cmd_esp_m2.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(valor_esp_m2), 1), valor_esp_m2))
        Next
        ' The statement runs as an action, and no result rows are read back.
        cmd_esp_m2.Execute()
    End Sub
    ''' <summary>
    ''' Returns True when every character of us_zn passes IsNumeric on its own and the numeric value
    ''' of us_zn equals bus. For example, "0042" against 42 gives True. "4a" gives False at the "a".
    ''' "" skips the loop, Val yields 0, and only a bus of 0 matches. Any exception turns the result
    ''' into False.
    ''' </summary>
    Private Function us_zn1_id(bus_uszn_m2 As Integer, us_zn_m2 As String) As Boolean
        Dim carac_uszn_m2 As Integer
        Dim car_m_uszn_m2 As String
        Dim bus2_uszn_m2 As Integer
        Dim bus3_uszn_m2 As Double
        Try

            For carac_uszn_m2 = 1 To Len(us_zn_m2)
                'coge cada caracter del millaje y pasa a car_m_uszn_m2
                car_m_uszn_m2 = Mid(us_zn_m2, carac_uszn_m2, 1)
                ' The first character that fails the check returns False at once, without looking
                ' at the rest of the string.
                If IsNumeric(car_m_uszn_m2) = False Then
                    Return False
                End If
            Next
            'convierte el millaje en numerico
            bus2_uszn_m2 = Val(us_zn_m2)
            ' By this point the digits have already been stored in the Integer bus2. A string
            ' beyond the Integer range, such as "99999999999", overflows there and the Catch
            ' returns False. bus is also passed through Val, so both sides are compared as
            ' numbers.
            bus3_uszn_m2 = Val(bus_uszn_m2)
            'compara el millaje obtenido con el buscado
            If bus2_uszn_m2 = bus3_uszn_m2 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' An exception such as that overflow is treated the same as a mismatch. The caller
            ' only ever sees False, never an error.
            Return False
        End Try

    End Function

End Module
