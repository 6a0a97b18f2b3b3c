' Queues outgoing notifications and records reported events through ADODB. sms_msj reads the
' sms_conf settings for the requested channel number and, when the fields that channel needs are
' filled in, adds a row to the matching sms_msj_<n> table. Channel 7 skips sms_conf and depends
' only on the telefono flag. carga_db_app writes an event row into eventos_reportados when the
' db_app schema exists, and us_zn1_id compares a digits-only string with an integer. Every insert
' goes through ejecuta_insert, and the connections dbs and base_ver and the values fecha_mon,
' hora_mon and telefono are read here but assigned elsewhere.
Imports ADODB
Imports System.Net.Sockets

Module Module2_7

    ''' <summary>
    ''' Runs one parameterised statement on conx. Each value in valores is bound in order to the
    ''' next "?" placeholder, so the caller's column list and value list must line up one to one.
    ''' Any provider error is not caught here and reaches the caller's Try block.
    ''' </summary>
    Private Sub ejecuta_insert(ByVal conx As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As String)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conx
        cmd.CommandText = sql
        cmd.CommandType = CommandTypeEnum.adCmdText
        For Each valor As String In valores
            ' Concatenating with "" turns a Nothing argument into an empty string, so every
            ' placeholder still gets a text value.
            Dim texto As String = "" & valor
            ' Every value is sent as Unicode variable-length text with a declared size of at least
            ' 1. For example, "ABC" is bound with size 3, and an empty string is bound with size 1
            ' rather than 0.
            cmd.Parameters.Append(cmd.CreateParameter(, DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), texto))
        Next
        cmd.Execute()
    End Sub

    ''' <summary>
    ''' Adds one row to eventos_reportados in db_app, stamped with the current time. It does nothing
    ''' when the schema lookup finds no db_app or carga_db returns False. Any error closes both
    ''' ADODB objects and is logged together with the event's account, partition, code and
    ''' description.
    ''' </summary>
    Private Function carga_db_app(ByVal codigo_CDB_m7 As String, ByVal descripcion_CDB_m7 As String, ByVal cuenta_CDB_m7 As String, ByVal nom_cuenta_CDB_m7 As String, ByVal num_part_CDB_m7 As String,
                                    ByVal particion_CDB_m7 As String, ByVal tipo_CDB_m7 As String) As Boolean

        Dim db_conx As New ADODB.Connection
        Dim db_res As New ADODB.Recordset

        Try

            ' Looks up the schema name through the shared base_ver connection. A non-empty result
            ' is the only test that db_app exists.
            db_res.Open("select schema_name from schemata WHERE schema_name = 'db_app'", base_ver)

            If Not db_res.EOF Then
                ' db_conx is passed unopened, and the insert runs only when carga_db returns True
                ' for it and "db_app".
                If carga_db(db_conx, "db_app") Then
                    ' The time is taken once so the date, time and creation stamp all describe the
                    ' same instant.
                    Dim ahora_CDB_m7 As Date = Now.ToUniversalTime.ToLocalTime
                    ' The ten values follow the column order. The same instant is written in three
                    ' layouts: yyyy-MM-dd for fecha_reporte, HH:mm:ss for hora_reporte, and
                    ' dd-MM-yyyy HH:mm:ss for fecha_creacion, which puts the day first.
                    ejecuta_insert(db_conx, "insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values (?,?,?,?,?,?,?,?,?,?)",
                                    codigo_CDB_m7, descripcion_CDB_m7, Format(ahora_CDB_m7, "yyyy-MM-dd"), Format(ahora_CDB_m7, "HH:mm:ss"),
                                    cuenta_CDB_m7, Format(ahora_CDB_m7, "dd-MM-yyyy HH:mm:ss"), nom_cuenta_CDB_m7, num_part_CDB_m7, particion_CDB_m7,
                                    tipo_CDB_m7)
                End If
            End If

            ' A State above zero means the object is open, so Close is called only on open
            ' objects. This avoids an error from closing something that was never opened.
            If Not db_res Is Nothing Then
                If db_res.State > 0 Then
                    db_res.Close()
                End If
                db_res = Nothing
            End If
            If Not db_conx Is Nothing Then
                If db_conx.State > 0 Then
                    db_conx.Close()
                End If
                db_conx = Nothing
            End If

        Catch r As Exception
            ' The same cleanup is repeated on the failure path, so a failed lookup or insert does
            ' not leave the recordset or connection open.
            If Not db_res Is Nothing Then
                If db_res.State > 0 Then
                    db_res.Close()
                End If
                db_res = Nothing
            End If
            If Not db_conx Is Nothing Then
                If db_conx.State > 0 Then
                    db_conx.Close()
                End If
                db_conx = Nothing
            End If
            Err.Clear()
            ' The log label is joined directly to the account value with no separator between
            ' them.
            errors_log(r.Message, "Servidor - Module2.7 - verifica_single_sms_mail_notify - db_app" & cuenta_CDB_m7 & " - " & nom_cuenta_CDB_m7 & " num_part: " & num_part_CDB_m7 & " codigo: " & codigo_CDB_m7 & " particion:" & particion_CDB_m7 & " descrip: " & descripcion_CDB_m7)
        End Try

    End Function

    ''' <summary>
    ''' Queues one message for the channel given in puerto_sms_msj_m7 by inserting it into
    ''' sms_msj_&lt;puerto&gt;. The url column gets urlmaps_sms_msj_m7 and num_sms1 gets the
    ''' destination number. Channels 1–6 are checked against sms_conf in the first Try. Channel 7 is
    ''' handled in a second, independent Try, so a failure in the first does not stop the second.
    ''' </summary>
    Friend Function sms_msj(ByVal cuenta_sms_msj_m7 As String, ByVal nom_cuenta_sms_msj_m7 As String, ByVal particion_sms_msj_m7 As String, ByVal tipo_sms_msj_m7 As String,
                            ByVal prioridad_sms_msj_m7 As String, ByVal codigo_sms_msj_m7 As String, ByVal descripcion_sms_msj_m7 As String, ByVal num_part_sms_msj_m7 As String, ByVal num_sms_sms_msj_m7 As String,
                            ByVal puerto_sms_msj_m7 As String, ByVal urlmaps_sms_msj_m7 As String) As Boolean
        ' The table suffix is the raw text of the port argument, not its numeric value. For
        ' example, "03" passes the channel-3 test below but targets sms_msj_03.
        Dim table_sms1_1 As String = "sms_msj_" & puerto_sms_msj_m7
        Dim res_sms1_1 As New ADODB.Recordset
        Try

            ' Only the first row of sms_conf is read. The recordset is opened read-only because it
            ' is used only to inspect settings.
            res_sms1_1.Open("select * from sms_conf", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' With an empty sms_conf, nothing is queued for channels 1–6. The port text is
            ' compared with the integers 1 to 6 by numeric conversion, so non-numeric text raises
            ' an InvalidCastException, which the Catch logs.
            If Not res_sms1_1.EOF Then

                'envio sms
                If puerto_sms_msj_m7 = 1 Then
                    ' Channel 1 is queued only if puerto1, num_bits1, pariedad1, velocidad1 and
                    ' bits1 are all non-null and have non-empty text. If any one is missing,
                    ' nothing is inserted and no error is logged.
                    If Not IsDBNull(res_sms1_1.Fields("puerto1").Value) Then
                        If res_sms1_1.Fields("puerto1").Value.ToString <> "" Then
                            If Not IsDBNull(res_sms1_1.Fields("puerto1").Value) Then
                                If res_sms1_1.Fields("puerto1").Value.ToString <> "" Then
                                    If Not IsDBNull(res_sms1_1.Fields("num_bits1").Value) Then
                                        If res_sms1_1.Fields("num_bits1").Value.ToString <> "" Then
                                            If Not IsDBNull(res_sms1_1.Fields("pariedad1").Value) Then
                                                If res_sms1_1.Fields("pariedad1").Value.ToString <> "" Then
                                                    If Not IsDBNull(res_sms1_1.Fields("velocidad1").Value) Then
                                                        If res_sms1_1.Fields("velocidad1").Value.ToString <> "" Then
                                                            If Not IsDBNull(res_sms1_1.Fields("bits1").Value) Then
                                                                If res_sms1_1.Fields("bits1").Value.ToString <> "" Then

                                                                    ' The twelve values follow the column list. The
                                                                    ' fecha and hora values come from fecha_mon and
                                                                    ' hora_mon, not from the clock at the time of the
                                                                    ' insert.
                                                                    ejecuta_insert(dbs, "insert into " & table_sms1_1 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m7, nom_cuenta_sms_msj_m7,
                                                           particion_sms_msj_m7, tipo_sms_msj_m7, prioridad_sms_msj_m7, codigo_sms_msj_m7, descripcion_sms_msj_m7, num_part_sms_msj_m7,
                                                               urlmaps_sms_msj_m7, num_sms_sms_msj_m7, fecha_mon, hora_mon)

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

                ElseIf puerto_sms_msj_m7 = 2 Then
                    ' Channel 2 requires the same five settings, taken from the columns ending in
                    ' 2.
                    If Not IsDBNull(res_sms1_1.Fields("puerto2").Value) Then
                        If res_sms1_1.Fields("puerto2").Value.ToString <> "" Then
                            If Not IsDBNull(res_sms1_1.Fields("puerto2").Value) Then
                                If res_sms1_1.Fields("puerto2").Value.ToString <> "" Then
                                    If Not IsDBNull(res_sms1_1.Fields("num_bits2").Value) Then
                                        If res_sms1_1.Fields("num_bits2").Value.ToString <> "" Then
                                            If Not IsDBNull(res_sms1_1.Fields("pariedad2").Value) Then
                                                If res_sms1_1.Fields("pariedad2").Value.ToString <> "" Then
                                                    If Not IsDBNull(res_sms1_1.Fields("velocidad2").Value) Then
                                                        If res_sms1_1.Fields("velocidad2").Value.ToString <> "" Then
                                                            If Not IsDBNull(res_sms1_1.Fields("bits2").Value) Then
                                                                If res_sms1_1.Fields("bits2").Value.ToString <> "" Then

                                                                    ejecuta_insert(dbs, "insert into " & table_sms1_1 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m7, nom_cuenta_sms_msj_m7,
                                                           particion_sms_msj_m7, tipo_sms_msj_m7, prioridad_sms_msj_m7, codigo_sms_msj_m7, descripcion_sms_msj_m7, num_part_sms_msj_m7,
                                                               urlmaps_sms_msj_m7, num_sms_sms_msj_m7, fecha_mon, hora_mon)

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

                ElseIf puerto_sms_msj_m7 = 3 Then
                    ' Channel 3 requires the same five settings, taken from the columns ending in
                    ' 3.
                    If Not IsDBNull(res_sms1_1.Fields("puerto3").Value) Then
                        If res_sms1_1.Fields("puerto3").Value.ToString <> "" Then
                            If Not IsDBNull(res_sms1_1.Fields("puerto3").Value) Then
                                If res_sms1_1.Fields("puerto3").Value.ToString <> "" Then
                                    If Not IsDBNull(res_sms1_1.Fields("num_bits3").Value) Then
                                        If res_sms1_1.Fields("num_bits3").Value.ToString <> "" Then
                                            If Not IsDBNull(res_sms1_1.Fields("pariedad3").Value) Then
                                                If res_sms1_1.Fields("pariedad3").Value.ToString <> "" Then
                                                    If Not IsDBNull(res_sms1_1.Fields("velocidad3").Value) Then
                                                        If res_sms1_1.Fields("velocidad3").Value.ToString <> "" Then
                                                            If Not IsDBNull(res_sms1_1.Fields("bits3").Value) Then
                                                                If res_sms1_1.Fields("bits3").Value.ToString <> "" Then

                                                                    ejecuta_insert(dbs, "insert into " & table_sms1_1 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m7, nom_cuenta_sms_msj_m7,
                                                           particion_sms_msj_m7, tipo_sms_msj_m7, prioridad_sms_msj_m7, codigo_sms_msj_m7, descripcion_sms_msj_m7, num_part_sms_msj_m7,
                                                               urlmaps_sms_msj_m7, num_sms_sms_msj_m7, fecha_mon, hora_mon)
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

                ElseIf puerto_sms_msj_m7 = 4 Then
                    ' Channel 4 requires the same five settings, taken from the columns ending in
                    ' 4.
                    If Not IsDBNull(res_sms1_1.Fields("puerto4").Value) Then
                        If res_sms1_1.Fields("puerto4").Value.ToString <> "" Then
                            If Not IsDBNull(res_sms1_1.Fields("puerto4").Value) Then
                                If res_sms1_1.Fields("puerto4").Value.ToString <> "" Then
                                    If Not IsDBNull(res_sms1_1.Fields("num_bits4").Value) Then
                                        If res_sms1_1.Fields("num_bits4").Value.ToString <> "" Then
                                            If Not IsDBNull(res_sms1_1.Fields("pariedad4").Value) Then
                                                If res_sms1_1.Fields("pariedad4").Value.ToString <> "" Then
                                                    If Not IsDBNull(res_sms1_1.Fields("velocidad4").Value) Then
                                                        If res_sms1_1.Fields("velocidad4").Value.ToString <> "" Then
                                                            If Not IsDBNull(res_sms1_1.Fields("bits4").Value) Then
                                                                If res_sms1_1.Fields("bits4").Value.ToString <> "" Then

                                                                    ejecuta_insert(dbs, "insert into " & table_sms1_1 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m7, nom_cuenta_sms_msj_m7,
                                                           particion_sms_msj_m7, tipo_sms_msj_m7, prioridad_sms_msj_m7, codigo_sms_msj_m7, descripcion_sms_msj_m7, num_part_sms_msj_m7,
                                                               urlmaps_sms_msj_m7, num_sms_sms_msj_m7, fecha_mon, hora_mon)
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

                ElseIf puerto_sms_msj_m7 = 5 Then
                    ' Channel 5 needs no serial settings. It is queued only when script1, script2
                    ' and script3 all hold non-empty text.
                    If Not IsDBNull(res_sms1_1.Fields("script1").Value) Then
                        If res_sms1_1.Fields("script1").Value.ToString <> "" Then
                            If Not IsDBNull(res_sms1_1.Fields("script2").Value) Then
                                If res_sms1_1.Fields("script2").Value.ToString <> "" Then
                                    If Not IsDBNull(res_sms1_1.Fields("script3").Value) Then
                                        If res_sms1_1.Fields("script3").Value.ToString <> "" Then

                                            ejecuta_insert(dbs, "insert into " & table_sms1_1 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m7, nom_cuenta_sms_msj_m7,
                                           particion_sms_msj_m7, tipo_sms_msj_m7, prioridad_sms_msj_m7, codigo_sms_msj_m7, descripcion_sms_msj_m7, num_part_sms_msj_m7,
                                               urlmaps_sms_msj_m7, num_sms_sms_msj_m7, fecha_mon, hora_mon)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf puerto_sms_msj_m7 = 6 Then
                    ' Channel 6 is queued when script1_1 alone holds non-empty text.
                    If Not IsDBNull(res_sms1_1.Fields("script1_1").Value) Then
                        If res_sms1_1.Fields("script1_1").Value.ToString <> "" Then

                            ejecuta_insert(dbs, "insert into " & table_sms1_1 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m7, nom_cuenta_sms_msj_m7,
                                           particion_sms_msj_m7, tipo_sms_msj_m7, prioridad_sms_msj_m7, codigo_sms_msj_m7, descripcion_sms_msj_m7, num_part_sms_msj_m7,
                                               urlmaps_sms_msj_m7, num_sms_sms_msj_m7, fecha_mon, hora_mon)

                        End If
                    End If
                End If
            End If
            ' The recordset is closed here on this path, and by the Catch after an error.
            res_sms1_1.Close()
            res_sms1_1 = Nothing
        Catch r As Exception
            ' The recordset is closed only if it is open, because the error may have occurred
            ' before Open succeeded or after Close.
            If res_sms1_1 IsNot Nothing AndAlso res_sms1_1.State > 0 Then res_sms1_1.Close()
            ' Clearing the legacy Err object keeps this handled failure from being visible to
            ' later code that checks Err.
            Err.Clear()
            errors_log(r.Message, "Servicio Eventos - Module2.7 - sms_msj-1 al 6" & cuenta_sms_msj_m7 & " - " & nom_cuenta_sms_msj_m7 & " num_part: " & num_part_sms_msj_m7 & " codigo: " & codigo_sms_msj_m7 & " particion:" & particion_sms_msj_m7 & " descrip: " & descripcion_sms_msj_m7)
        End Try
        'envio a GSM desde la base de datos
        Try
            ' Channel 7 runs whatever happened above, even when sms_conf is empty or its read
            ' failed. A non-numeric port argument fails this comparison too and is logged a second
            ' time under the "sms_msj 7" label.
            If puerto_sms_msj_m7 = 7 Then
                ' For channel 7, the shared telefono flag is the only condition checked before
                ' inserting.
                If telefono = True Then
                    ejecuta_insert(dbs, "insert into " & table_sms1_1 & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values (?,?,?,?,?,?,?,?,?,?,?,?)", cuenta_sms_msj_m7, nom_cuenta_sms_msj_m7,
                                   particion_sms_msj_m7, tipo_sms_msj_m7, prioridad_sms_msj_m7, codigo_sms_msj_m7, descripcion_sms_msj_m7, num_part_sms_msj_m7,
                                               urlmaps_sms_msj_m7, num_sms_sms_msj_m7, fecha_mon, hora_mon)
                End If
            End If
        Catch r As Exception
            Err.Clear()
            ' The label tells which of the two Try blocks failed: "sms_msj-1 al 6" for the first
            ' and "sms_msj 7" for this one.
            errors_log(r.Message, "Servicio Eventos - Module2.7 - sms_msj 7" & cuenta_sms_msj_m7 & " - " & nom_cuenta_sms_msj_m7 & " num_part: " & num_part_sms_msj_m7 & " codigo: " & codigo_sms_msj_m7 & " particion:" & particion_sms_msj_m7 & " descrip: " & descripcion_sms_msj_m7)
        End Try

    End Function


    ''' <summary>
    ''' Returns True only when us_zn_m7 is made up of characters that each pass IsNumeric and its
    ''' value equals bus_uszn_m7. For example, "007" against 7 gives True, and "12a" gives False
    ''' when the loop reaches the third character.
    ''' </summary>
    Private Function us_zn1_id(ByVal bus_uszn_m7 As Integer, ByVal us_zn_m7 As String) As Boolean

        Try
            Dim contador_us_zn_m7 As Integer

            ' Mid is 1-based, so the loop visits characters 1 to Len. An empty string skips the
            ' loop, and Val("") then gives 0, so an empty string matches a value of 0.
            For contador_us_zn_m7 = 1 To Len(us_zn_m7)
                If Not IsNumeric(Mid(us_zn_m7, contador_us_zn_m7, 1)) Then
                    Return False
                End If
            Next

            ' A long run of digits such as "99999999999" is beyond the Integer range. CInt then
            ' throws an OverflowException, and the Catch turns that into False.
            Dim num_us_zn_m7 As Integer = CInt(Val(us_zn_m7))
            ' Val on an Integer turns it into text and parses it back, so the Double holds the
            ' same whole number.
            Dim num_bus_uszn_m7 As Double = Val(bus_uszn_m7)
            ' The Integer is widened to Double for the comparison. Both sides are whole numbers,
            ' so the test is an exact equality.
            If num_us_zn_m7 = num_bus_uszn_m7 Then
                Return True
            Else
                Return False
            End If

        Catch
            ' Any conversion error is reported as a mismatch rather than passed on to the caller.
            Return False
        End Try

    End Function

End Module
