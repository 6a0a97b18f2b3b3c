' Records alarm events and queues outgoing SMS notifications in database tables through ADODB.
' carga_db_app confirms that a db_app schema exists on the base_ver connection, opens it through
' carga_db and writes one row to eventos_reportados. sms_msj reads the sms_conf settings row on
' the shared dbs connection and, when the settings for the requested port are complete, writes one
' row to the table sms_msj_<port>. Both inserts go through ejecuta_insert_param, which binds
' values to the ? placeholders strictly by position, so each value list must match its column list
' in count and order. us_zn1_id compares a digit string against a number.
Imports System.IO.Ports
Imports System.Net.Mail
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Partial Module Module2_5

    ''' <summary>
    ''' Writes the event with the current local time, but only when the schema lookup on base_ver
    ''' returns a row and carga_db reports that it opened db_app into the local connection;
    ''' otherwise nothing is written. Any failure, including one in the insert, is logged with the
    ''' account, partition, code and description so the event can be traced.
    ''' </summary>
    Private Function carga_db_app(ByVal codigo_CDB_m5 As String, ByVal descripcion_CDB_m5 As String, ByVal cuenta_CDB_m5 As String, ByVal nom_cuenta_CDB_m5 As String, ByVal num_part_CDB_m5 As String, ByVal particion_CDB_m5 As String, ByVal tipo_CDB_m5 As String) As Boolean
        ' verifica si esta creada la base de datos db_app
        Dim dbs_db_app_c As New ADODB.Connection
        Dim rst_db_app_c As New ADODB.Recordset

        Try

            ' schemata is queried without a schema prefix, so base_ver must be a connection whose
            ' default catalog holds that table.
            rst_db_app_c.Open("select schema_name from schemata WHERE schema_name = 'db_app'", base_ver)
            If rst_db_app_c.EOF = False Then

                If carga_db(dbs_db_app_c, "db_app") = True Then


                    ' One captured Date value feeds all three time columns, so the report date,
                    ' report time and creation stamp always describe the same instant; the formats
                    ' are yyyy-MM-dd, HH:mm:ss and dd-MM-yyyy HH:mm:ss.
                    Dim ahora_CDB_m5 As Date = Now.ToUniversalTime.ToLocalTime
                    ' Ten placeholders and ten values, in column order: code, description, date,
                    ' time, account, creation stamp, account name, num_part, partition, type.
                    ejecuta_insert_param(dbs_db_app_c, "insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values (?,?,?,?,?,?,?,?,?,?)", codigo_CDB_m5, descripcion_CDB_m5, Format(ahora_CDB_m5, "yyyy-MM-dd"), Format(ahora_CDB_m5, "HH:mm:ss"), cuenta_CDB_m5, Format(ahora_CDB_m5, "dd-MM-yyyy HH:mm:ss"), nom_cuenta_CDB_m5, num_part_CDB_m5, particion_CDB_m5, tipo_CDB_m5)

                End If

            End If
            ' Cleanup runs on the success path and again in the Catch. State > 0 means the object
            ' is still open, so a recordset or connection that never opened is not closed.
            If Not rst_db_app_c Is Nothing Then
                If rst_db_app_c.State > 0 Then
                    rst_db_app_c.Close()
                End If
                rst_db_app_c = Nothing
            End If
            If Not dbs_db_app_c Is Nothing Then
                If dbs_db_app_c.State > 0 Then
                    dbs_db_app_c.Close()
                End If
                dbs_db_app_c = Nothing
            End If
        Catch err_c As Exception
            If Not rst_db_app_c Is Nothing Then
                If rst_db_app_c.State > 0 Then
                    rst_db_app_c.Close()
                End If
                rst_db_app_c = Nothing
            End If
            If Not dbs_db_app_c Is Nothing Then
                If dbs_db_app_c.State > 0 Then
                    dbs_db_app_c.Close()
                End If
                dbs_db_app_c = Nothing
            End If
            ' Resets the Err object so no leftover error remains after the exception has been
            ' handled here.
            Err.Clear()
            errors_log(err_c.Message, "Servidor - Module2.5 - verifica_single_sms_mail_notify - db_app" & cuenta_CDB_m5 & " - " & nom_cuenta_CDB_m5 & " num_part: " & num_part_CDB_m5 & " codigo: " & codigo_CDB_m5 & " particion:" & particion_CDB_m5 & " descrip: " & descripcion_CDB_m5)

        End Try
    End Function

    ''' <summary>
    ''' Queues one SMS row in sms_msj_&lt;port&gt; when that port's settings in the first sms_conf
    ''' row are complete. puerto_sms_msj_m5 is a string compared with numbers, so VB converts it
    ''' numerically: "3" selects port 3, and a non-numeric value throws, which the Catch logs. Ports
    ''' 1 to 4 need every serial field for that port, 5 needs script1 to script3, 6 needs script1_1,
    ''' and 7 depends only on the telefono flag. Any other value queues nothing.
    ''' </summary>
    Friend Function sms_msj(ByVal cuenta_sms_msj_m5 As String, ByVal nom_cuenta_sms_msj_m5 As String, ByVal particion_sms_msj_m5 As String, ByVal tipo_sms_msj_m5 As String, ByVal prioridad_sms_msj_m5 As String, ByVal codigo_sms_msj_m5 As String, ByVal descripcion_sms_msj_m5 As String, ByVal num_part_sms_msj_m5 As String, ByVal num_sms_sms_msj_m5 As String, ByVal puerto_sms_msj_m5 As String, ByVal urlmaps_sms_msj_m5 As String) As Boolean
        ' The table is named from the raw port text; for example, port "2" writes to sms_msj_2.
        Dim tabla_sms_msj As String = "sms_msj_" & puerto_sms_msj_m5
        Dim rst_sms_msj_c As New ADODB.Recordset
        ' Twelve placeholders. Every insert below passes twelve values in this column order, with
        ' url taken from urlmaps and the date and time from fecha_mon and hora_mon.
        Dim sql_sms_msj As String = "insert into " & tabla_sms_msj & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)"
        'se reviza si se deben enviar SMS de notificación 

        Try
            ' Only the current (first) row of sms_conf is examined; an empty table skips every
            ' port from 1 to 6.
            rst_sms_msj_c.Open("select * from sms_conf", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If rst_sms_msj_c.EOF = False Then


                ' Each field must be both non-null and non-empty text. The checks are nested so
                ' that DBNull is ruled out before ToString is used.
                If puerto_sms_msj_m5 = 1 Then
                    If (IsDBNull(rst_sms_msj_c("puerto1").Value) = False) Then
                        If (rst_sms_msj_c("puerto1").Value).ToString <> "" Then
                            If (IsDBNull(rst_sms_msj_c("puerto1").Value) = False) Then
                                If (rst_sms_msj_c("puerto1").Value).ToString <> "" Then
                                    If (IsDBNull(rst_sms_msj_c("num_bits1").Value) = False) Then
                                        If (rst_sms_msj_c("num_bits1").Value).ToString <> "" Then
                                            If (IsDBNull(rst_sms_msj_c("pariedad1").Value) = False) Then
                                                If (rst_sms_msj_c("pariedad1").Value).ToString <> "" Then
                                                    If (IsDBNull(rst_sms_msj_c("velocidad1").Value) = False) Then
                                                        If (rst_sms_msj_c("velocidad1").Value).ToString <> "" Then
                                                            If (IsDBNull(rst_sms_msj_c("bits1").Value) = False) Then
                                                                If (rst_sms_msj_c("bits1").Value).ToString <> "" Then

                                                                    ejecuta_insert_param(dbs, sql_sms_msj, cuenta_sms_msj_m5, nom_cuenta_sms_msj_m5, particion_sms_msj_m5, tipo_sms_msj_m5, prioridad_sms_msj_m5, codigo_sms_msj_m5, descripcion_sms_msj_m5, num_part_sms_msj_m5, urlmaps_sms_msj_m5, num_sms_sms_msj_m5, fecha_mon, hora_mon)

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
                ElseIf puerto_sms_msj_m5 = 2 Then
                    If (IsDBNull(rst_sms_msj_c("puerto2").Value) = False) Then
                        If (rst_sms_msj_c("puerto2").Value).ToString <> "" Then
                            If (IsDBNull(rst_sms_msj_c("puerto2").Value) = False) Then
                                If (rst_sms_msj_c("puerto2").Value).ToString <> "" Then
                                    If (IsDBNull(rst_sms_msj_c("num_bits2").Value) = False) Then
                                        If (rst_sms_msj_c("num_bits2").Value).ToString <> "" Then
                                            If (IsDBNull(rst_sms_msj_c("pariedad2").Value) = False) Then
                                                If (rst_sms_msj_c("pariedad2").Value).ToString <> "" Then
                                                    If (IsDBNull(rst_sms_msj_c("velocidad2").Value) = False) Then
                                                        If (rst_sms_msj_c("velocidad2").Value).ToString <> "" Then
                                                            If (IsDBNull(rst_sms_msj_c("bits2").Value) = False) Then
                                                                If (rst_sms_msj_c("bits2").Value).ToString <> "" Then

                                                                    ejecuta_insert_param(dbs, sql_sms_msj, cuenta_sms_msj_m5, nom_cuenta_sms_msj_m5, particion_sms_msj_m5, tipo_sms_msj_m5, prioridad_sms_msj_m5, codigo_sms_msj_m5, descripcion_sms_msj_m5, num_part_sms_msj_m5, urlmaps_sms_msj_m5, num_sms_sms_msj_m5, fecha_mon, hora_mon)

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
                ElseIf puerto_sms_msj_m5 = 3 Then
                    If (IsDBNull(rst_sms_msj_c("puerto3").Value) = False) Then
                        If (rst_sms_msj_c("puerto3").Value).ToString <> "" Then
                            If (IsDBNull(rst_sms_msj_c("puerto3").Value) = False) Then
                                If (rst_sms_msj_c("puerto3").Value).ToString <> "" Then
                                    If (IsDBNull(rst_sms_msj_c("num_bits3").Value) = False) Then
                                        If (rst_sms_msj_c("num_bits3").Value).ToString <> "" Then
                                            If (IsDBNull(rst_sms_msj_c("pariedad3").Value) = False) Then
                                                If (rst_sms_msj_c("pariedad3").Value).ToString <> "" Then
                                                    If (IsDBNull(rst_sms_msj_c("velocidad3").Value) = False) Then
                                                        If (rst_sms_msj_c("velocidad3").Value).ToString <> "" Then
                                                            If (IsDBNull(rst_sms_msj_c("bits3").Value) = False) Then
                                                                If (rst_sms_msj_c("bits3").Value).ToString <> "" Then

                                                                    ejecuta_insert_param(dbs, sql_sms_msj, cuenta_sms_msj_m5, nom_cuenta_sms_msj_m5, particion_sms_msj_m5, tipo_sms_msj_m5, prioridad_sms_msj_m5, codigo_sms_msj_m5, descripcion_sms_msj_m5, num_part_sms_msj_m5, urlmaps_sms_msj_m5, num_sms_sms_msj_m5, fecha_mon, hora_mon)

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
                ElseIf puerto_sms_msj_m5 = 4 Then
                    If (IsDBNull(rst_sms_msj_c("puerto4").Value) = False) Then
                        If (rst_sms_msj_c("puerto4").Value).ToString <> "" Then
                            If (IsDBNull(rst_sms_msj_c("puerto4").Value) = False) Then
                                If (rst_sms_msj_c("puerto4").Value).ToString <> "" Then
                                    If (IsDBNull(rst_sms_msj_c("num_bits4").Value) = False) Then
                                        If (rst_sms_msj_c("num_bits4").Value).ToString <> "" Then
                                            If (IsDBNull(rst_sms_msj_c("pariedad4").Value) = False) Then
                                                If (rst_sms_msj_c("pariedad4").Value).ToString <> "" Then
                                                    If (IsDBNull(rst_sms_msj_c("velocidad4").Value) = False) Then
                                                        If (rst_sms_msj_c("velocidad4").Value).ToString <> "" Then
                                                            If (IsDBNull(rst_sms_msj_c("bits4").Value) = False) Then
                                                                If (rst_sms_msj_c("bits4").Value).ToString <> "" Then

                                                                    ejecuta_insert_param(dbs, sql_sms_msj, cuenta_sms_msj_m5, nom_cuenta_sms_msj_m5, particion_sms_msj_m5, tipo_sms_msj_m5, prioridad_sms_msj_m5, codigo_sms_msj_m5, descripcion_sms_msj_m5, num_part_sms_msj_m5, urlmaps_sms_msj_m5, num_sms_sms_msj_m5, fecha_mon, hora_mon)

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
                ElseIf puerto_sms_msj_m5 = 5 Then
                    ' Port 5 uses no serial fields; all three script entries must be set.
                    If (IsDBNull(rst_sms_msj_c("script1").Value) = False) Then
                        If (rst_sms_msj_c("script1").Value).ToString <> "" Then
                            If (IsDBNull(rst_sms_msj_c("script2").Value) = False) Then
                                If (rst_sms_msj_c("script2").Value).ToString <> "" Then
                                    If (IsDBNull(rst_sms_msj_c("script3").Value) = False) Then
                                        If (rst_sms_msj_c("script3").Value).ToString <> "" Then

                                            ejecuta_insert_param(dbs, sql_sms_msj, cuenta_sms_msj_m5, nom_cuenta_sms_msj_m5, particion_sms_msj_m5, tipo_sms_msj_m5, prioridad_sms_msj_m5, codigo_sms_msj_m5, descripcion_sms_msj_m5, num_part_sms_msj_m5, urlmaps_sms_msj_m5, num_sms_sms_msj_m5, fecha_mon, hora_mon)

                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf puerto_sms_msj_m5 = 6 Then
                    ' Port 6 needs only script1_1.
                    If (IsDBNull(rst_sms_msj_c("script1_1").Value) = False) Then
                        If (rst_sms_msj_c("script1_1").Value).ToString <> "" Then

                            ejecuta_insert_param(dbs, sql_sms_msj, cuenta_sms_msj_m5, nom_cuenta_sms_msj_m5, particion_sms_msj_m5, tipo_sms_msj_m5, prioridad_sms_msj_m5, codigo_sms_msj_m5, descripcion_sms_msj_m5, num_part_sms_msj_m5, urlmaps_sms_msj_m5, num_sms_sms_msj_m5, fecha_mon, hora_mon)

                        End If
                    End If
                End If

            End If
            ' Close runs only on success. If the query or insert throws, the Catch closes the
            ' recordset when it is still open.
            rst_sms_msj_c.Close()
            rst_sms_msj_c = Nothing
        Catch err2_c As Exception
            If rst_sms_msj_c IsNot Nothing AndAlso rst_sms_msj_c.State > 0 Then rst_sms_msj_c.Close()
            Err.Clear()
            errors_log(err2_c.Message, "Servicio Eventos - Module2.5 - sms_msj-1 al 6" & cuenta_sms_msj_m5 & " - " & nom_cuenta_sms_msj_m5 & " num_part: " & num_part_sms_msj_m5 & " codigo: " & codigo_sms_msj_m5 & " particion:" & particion_sms_msj_m5 & " descrip: " & descripcion_sms_msj_m5)
        End Try
        'se reviza si se deben enviar SMS de notificación modem U
        Try
            ' Port 7 is handled in its own Try, so an error in the sms_conf block above cannot
            ' stop it, and it does not read sms_conf at all.
            If puerto_sms_msj_m5 = 7 Then
                ' telefono is a module-level flag; when it is False, port 7 queues nothing.
                If telefono = True Then
                    ejecuta_insert_param(dbs, sql_sms_msj, cuenta_sms_msj_m5, nom_cuenta_sms_msj_m5, particion_sms_msj_m5, tipo_sms_msj_m5, prioridad_sms_msj_m5, codigo_sms_msj_m5, descripcion_sms_msj_m5, num_part_sms_msj_m5, urlmaps_sms_msj_m5, num_sms_sms_msj_m5, fecha_mon, hora_mon)
                End If
            End If
        Catch err2_c As Exception
            Err.Clear()
            errors_log(err2_c.Message, "Servicio Eventos - Module2.5 - sms_msj 7" & cuenta_sms_msj_m5 & " - " & nom_cuenta_sms_msj_m5 & " num_part: " & num_part_sms_msj_m5 & " codigo: " & codigo_sms_msj_m5 & " particion:" & particion_sms_msj_m5 & " descrip: " & descripcion_sms_msj_m5)
        End Try

    End Function
   
    ''' <summary>
    ''' Returns True only when us_zn_m5 is made only of digit characters and its value equals
    ''' bus_uszn_m5. For example, "012" with 12 gives True, while "1a" gives False at the character
    ''' check. An empty string skips the loop, and Val("") is 0, so it matches only 0. A digit
    ''' string too large for Integer throws on conversion, and the Catch returns False.
    ''' </summary>
    Private Function us_zn1_id(ByVal bus_uszn_m5 As Integer, ByVal us_zn_m5 As String) As Boolean
        'de acuerdo al caracter enviado por la alarma 1-500 es verificado si es numerico
        Try
            For i_m5 = 1 To Len(us_zn_m5)
                If IsNumeric(Mid(us_zn_m5, i_m5, 1)) = False Then
                    us_zn1_id = False
                    Exit Function
                End If
            Next
            ' Val reads the whole string as a number, so leading zeros drop out: "007" becomes 7.
            Dim zn_usr_m5 As Integer = Val(us_zn_m5)
            ' bus_uszn_m5 is already an Integer; Val turns it into text and back, which leaves the
            ' same value as a Double for the comparison.
            Dim bususzn_m5 As Double = Val(bus_uszn_m5)
            ' comparamos ciclica de otras lineas para na enviar dos mensajes por zona o usuario
            If zn_usr_m5 = bususzn_m5 Then
                us_zn1_id = True
            Else
                us_zn1_id = False
            End If
        Catch err As Exception
            us_zn1_id = False
        End Try
    End Function

    ' ejecuta una sentencia con valores enviados como parametros
    Private Sub ejecuta_insert_param(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As String)
        ' A new Command is created for each call and tied to the connection the caller passes. The
        ' caller keeps that connection and is responsible for opening and closing it.
        Dim cmd_ins As New ADODB.Command
        cmd_ins.ActiveConnection = conexion
        cmd_ins.CommandText = sql
        cmd_ins.CommandType = ADODB.CommandTypeEnum.adCmdText
        ' Parameters are unnamed and appended in array order, so ADO binds them to the ? markers
        ' by position; the caller's value order is the only mapping to columns.
        For Each valor As String In valores
            ' A Nothing value is stored as an empty string, not as NULL.
            Dim texto As String = If(valor, "")
            ' Every value is sent as adVarWChar input text, whatever the column type, which leaves
            ' any conversion to the database. The declared size is the text length but at least 1,
            ' so "" is sent with size 1 and "ABC" with size 3.
            cmd_ins.Parameters.Append(cmd_ins.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), texto))
        Next
        ' The statement runs once. No error is caught here, so a failure propagates to the
        ' caller's Try.
        cmd_ins.Execute()
    End Sub

End Module
