''' <summary>
''' Records monitoring events in database tables by building SQL insert text from event fields, with
''' each caller-supplied text passed through texto_sql before it is quoted. carga_db_app writes an
''' event row to eventos_reportados in the db_app schema, but only after confirming that schema
''' exists. sms_msj queues an outgoing SMS row in a per-port sms_msj_ table when the sms_conf
''' settings for that port are filled in. us_zn1_id checks whether an all-digit text equals a given
''' number. Both writers log failures through errors_log instead of raising them, and they rely on
''' shared connections (base_ver, dbs) and values such as fecha_mon, hora_mon and telefono that are
''' held outside this module.
''' </summary>
Module Module2_5
    ''' <summary>
    ''' Writes one event to eventos_reportados through a connection that carga_db opens on db_app.
    ''' Any exception is caught and logged with the account, partition, code and description, so the
    ''' caller never sees it.
    ''' </summary>
    Private Function carga_db_app(codigo_CDB_m5 As String, descripcion_CDB_m5 As String, cuenta_CDB_m5 As String, nom_cuenta_CDB_m5 As String, num_part_CDB_m5 As String, particion_CDB_m5 As String, tipo_CDB_m5 As String) As Boolean
        Dim objConnection As New ADODB.Connection
        Dim objRecordSet As New ADODB.Recordset : Dim realizada As Boolean
        Try
            ' An empty result means the schema is absent. In that case nothing is written and
            ' control goes straight to the cleanup below.
            objRecordSet.Open("select schema_name from schemata WHERE schema_name = 'db_app'", base_ver)
            If objRecordSet.EOF = False Then
                ' carga_db receives the unopened connection object and the schema name. The insert
                ' runs only when it returns True, so a failed connect skips the event without
                ' logging here.
                If carga_db(objConnection, "db_app") Then
                    ' The UTC round trip lands back on local time, and all three date columns come
                    ' from this single value. For example, a moment at 14:05:09 gives hora_reporte
                    ' 14:05:09, and fecha_creacion joins that time to fecha_reporte with a space.
                    Dim ahora_CDB_m5 As Date = Now.ToUniversalTime.ToLocalTime
                    ' Each caller value is escaped with texto_sql and wrapped in single quotes.
                    ' Only the timestamps are built here with Format and are not escaped.
                    objConnection.Execute("insert into eventos_reportados (codigo,descripcion,fecha_reporte,hora_reporte,cuenta,fecha_creacion,nom_cuenta,num_part,particion,tipo) values ('" & texto_sql(codigo_CDB_m5) & "','" & texto_sql(descripcion_CDB_m5) & "','" & Format(ahora_CDB_m5, "yyyy-MM-dd") & "','" & Format(ahora_CDB_m5, "HH:mm:ss") & "','" & texto_sql(cuenta_CDB_m5) & "','" & Format(ahora_CDB_m5, "yyyy-MM-dd HH:mm:ss") & "','" & texto_sql(nom_cuenta_CDB_m5) & "','" & texto_sql(num_part_CDB_m5) & "','" & texto_sql(particion_CDB_m5) & "','" & texto_sql(tipo_CDB_m5) & "')")
                End If

            End If

            ' A State above zero means the ADO object is open. Closing only then avoids an error
            ' on an object that never opened, as when the schema query found nothing.
            If Not objRecordSet Is Nothing Then
                If objRecordSet.State > 0 Then
                    objRecordSet.Close()
                End If
                objRecordSet = Nothing
            End If

            If Not objConnection Is Nothing Then
                If objConnection.State > 0 Then
                    objConnection.Close()
                End If
                objConnection = Nothing
            End If
        Catch ex As Exception
            ' The same cleanup is repeated on the error path, because a failure can happen before
            ' or after either object was opened.
            If Not objRecordSet Is Nothing Then
                If objRecordSet.State > 0 Then
                    objRecordSet.Close()
                End If
                objRecordSet = Nothing
            End If

            If Not objConnection Is Nothing Then
                If objConnection.State > 0 Then
                    objConnection.Close()
                End If
                objConnection = Nothing
            End If

            ' Clears the legacy Err object before logging. The context text carries the account,
            ' partition number, code, partition and description so the failing event can be
            ' traced.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.5 - verifica_single_sms_mail_notify - db_app" & cuenta_CDB_m5 & " - " & nom_cuenta_CDB_m5 & " num_part: " & num_part_CDB_m5 & " codigo: " & codigo_CDB_m5 & " particion:" & particion_CDB_m5 & " descrip: " & descripcion_CDB_m5)
        End Try
    End Function

    ''' <summary>
    ''' Queues one SMS by inserting into sms_msj_ followed by the port text, so port "3" targets
    ''' sms_msj_3. Ports 1 to 6 get a row only when the first sms_conf row holds that port's
    ''' settings. Port 7 runs in a separate Try that depends only on telefono, so a failure reading
    ''' sms_conf does not stop it.
    ''' </summary>
    Friend Function sms_msj(cuenta_sms_msj_m5 As String, nom_cuenta_sms_msj_m5 As String, particion_sms_msj_m5 As String, tipo_sms_msj_m5 As String, prioridad_sms_msj_m5 As String, codigo_sms_msj_m5 As String, descripcion_sms_msj_m5 As String, num_part_sms_msj_m5 As String, num_sms_sms_msj_m5 As String, puerto_sms_msj_m5 As String, urlmaps_sms_msj_m5 As String) As Boolean
        Dim tabla = "sms_msj_" & puerto_sms_msj_m5
        Dim Rs3 = New ADODB.Recordset
        Try
            ' Only the first row of sms_conf is consulted. If the table is empty, no port from 1
            ' to 6 gets a row.
            Rs3.Open("select * from sms_conf", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Rs3.EOF = False Then
                ' The port text is compared with a number, so VB converts it numerically: "01"
                ' matches 1, and a non-numeric value raises a conversion error that the Catch
                ' below logs.
                If puerto_sms_msj_m5 = 1 Then

                    ' Ports 1 to 4 each require five serial settings with their own suffix
                    ' (puertoN, num_bitsN, pariedadN, velocidadN, bitsN) to be non-null and
                    ' non-empty. Any blank setting drops the message without logging.
                    If Not (IsDBNull(Rs3.Fields("puerto1").Value)) AndAlso Rs3.Fields("puerto1").Value.ToString <> "" Then
                        If Not (IsDBNull(Rs3.Fields("puerto1").Value)) AndAlso Rs3.Fields("puerto1").Value.ToString <> "" Then
                            If Not (IsDBNull(Rs3.Fields("num_bits1").Value)) AndAlso Rs3.Fields("num_bits1").Value.ToString <> "" Then
                                If Not (IsDBNull(Rs3.Fields("pariedad1").Value)) AndAlso Rs3.Fields("pariedad1").Value.ToString <> "" Then
                                    If Not (IsDBNull(Rs3.Fields("velocidad1").Value)) AndAlso Rs3.Fields("velocidad1").Value.ToString <> "" Then
                                        If Not (IsDBNull(Rs3.Fields("bits1").Value)) AndAlso Rs3.Fields("bits1").Value.ToString <> "" Then
                                            ' The url argument goes to url and the phone number to
                                            ' num_sms1. fecha_mon and hora_mon fill fecha and
                                            ' hora, and every branch below writes this same row
                                            ' shape.
                                            dbs.Execute("insert into " & tabla & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values ('" & texto_sql(cuenta_sms_msj_m5) & "','" & texto_sql(nom_cuenta_sms_msj_m5) & "','" & texto_sql(particion_sms_msj_m5) & "','" & texto_sql(tipo_sms_msj_m5) & "','" & texto_sql(prioridad_sms_msj_m5) & "','" & texto_sql(codigo_sms_msj_m5) & "','" & texto_sql(descripcion_sms_msj_m5) & "','" & texto_sql(num_part_sms_msj_m5) & "','" & texto_sql(urlmaps_sms_msj_m5) & "','" & texto_sql(num_sms_sms_msj_m5) & "','" & fecha_mon & "','" & hora_mon & "')")
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                ElseIf puerto_sms_msj_m5 = 2 Then
                    ' The same gate as port 1, reading the settings with suffix 2.
                    If Not (IsDBNull(Rs3.Fields("puerto2").Value)) AndAlso Rs3.Fields("puerto2").Value.ToString <> "" Then
                        If Not (IsDBNull(Rs3.Fields("puerto2").Value)) AndAlso Rs3.Fields("puerto2").Value.ToString <> "" Then
                            If Not (IsDBNull(Rs3.Fields("num_bits2").Value)) AndAlso Rs3.Fields("num_bits2").Value.ToString <> "" Then
                                If Not (IsDBNull(Rs3.Fields("pariedad2").Value)) AndAlso Rs3.Fields("pariedad2").Value.ToString <> "" Then
                                    If Not (IsDBNull(Rs3.Fields("velocidad2").Value)) AndAlso Rs3.Fields("velocidad2").Value.ToString <> "" Then
                                        If Not (IsDBNull(Rs3.Fields("bits2").Value)) AndAlso Rs3.Fields("bits2").Value.ToString <> "" Then
                                            dbs.Execute("insert into " & tabla & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values ('" & texto_sql(cuenta_sms_msj_m5) & "','" & texto_sql(nom_cuenta_sms_msj_m5) & "','" & texto_sql(particion_sms_msj_m5) & "','" & texto_sql(tipo_sms_msj_m5) & "','" & texto_sql(prioridad_sms_msj_m5) & "','" & texto_sql(codigo_sms_msj_m5) & "','" & texto_sql(descripcion_sms_msj_m5) & "','" & texto_sql(num_part_sms_msj_m5) & "','" & texto_sql(urlmaps_sms_msj_m5) & "','" & texto_sql(num_sms_sms_msj_m5) & "','" & fecha_mon & "','" & hora_mon & "')")
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                ElseIf puerto_sms_msj_m5 = 3 Then
                    ' The same gate, reading the settings with suffix 3.
                    If Not (IsDBNull(Rs3.Fields("puerto3").Value)) AndAlso Rs3.Fields("puerto3").Value.ToString <> "" Then
                        If Not (IsDBNull(Rs3.Fields("puerto3").Value)) AndAlso Rs3.Fields("puerto3").Value.ToString <> "" Then
                            If Not (IsDBNull(Rs3.Fields("num_bits3").Value)) AndAlso Rs3.Fields("num_bits3").Value.ToString <> "" Then
                                If Not (IsDBNull(Rs3.Fields("pariedad3").Value)) AndAlso Rs3.Fields("pariedad3").Value.ToString <> "" Then
                                    If Not (IsDBNull(Rs3.Fields("velocidad3").Value)) AndAlso Rs3.Fields("velocidad3").Value.ToString <> "" Then
                                        If Not (IsDBNull(Rs3.Fields("bits3").Value)) AndAlso Rs3.Fields("bits3").Value.ToString <> "" Then
                                            dbs.Execute("insert into " & tabla & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values ('" & texto_sql(cuenta_sms_msj_m5) & "','" & texto_sql(nom_cuenta_sms_msj_m5) & "','" & texto_sql(particion_sms_msj_m5) & "','" & texto_sql(tipo_sms_msj_m5) & "','" & texto_sql(prioridad_sms_msj_m5) & "','" & texto_sql(codigo_sms_msj_m5) & "','" & texto_sql(descripcion_sms_msj_m5) & "','" & texto_sql(num_part_sms_msj_m5) & "','" & texto_sql(urlmaps_sms_msj_m5) & "','" & texto_sql(num_sms_sms_msj_m5) & "','" & fecha_mon & "','" & hora_mon & "')")
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                ElseIf puerto_sms_msj_m5 = 4 Then
                    ' The same gate, reading the settings with suffix 4.
                    If Not (IsDBNull(Rs3.Fields("puerto4").Value)) AndAlso Rs3.Fields("puerto4").Value.ToString <> "" Then
                        If Not (IsDBNull(Rs3.Fields("puerto4").Value)) AndAlso Rs3.Fields("puerto4").Value.ToString <> "" Then
                            If Not (IsDBNull(Rs3.Fields("num_bits4").Value)) AndAlso Rs3.Fields("num_bits4").Value.ToString <> "" Then
                                If Not (IsDBNull(Rs3.Fields("pariedad4").Value)) AndAlso Rs3.Fields("pariedad4").Value.ToString <> "" Then
                                    If Not (IsDBNull(Rs3.Fields("velocidad4").Value)) AndAlso Rs3.Fields("velocidad4").Value.ToString <> "" Then
                                        If Not (IsDBNull(Rs3.Fields("bits4").Value)) AndAlso Rs3.Fields("bits4").Value.ToString <> "" Then
                                            dbs.Execute("insert into " & tabla & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values ('" & texto_sql(cuenta_sms_msj_m5) & "','" & texto_sql(nom_cuenta_sms_msj_m5) & "','" & texto_sql(particion_sms_msj_m5) & "','" & texto_sql(tipo_sms_msj_m5) & "','" & texto_sql(prioridad_sms_msj_m5) & "','" & texto_sql(codigo_sms_msj_m5) & "','" & texto_sql(descripcion_sms_msj_m5) & "','" & texto_sql(num_part_sms_msj_m5) & "','" & texto_sql(urlmaps_sms_msj_m5) & "','" & texto_sql(num_sms_sms_msj_m5) & "','" & fecha_mon & "','" & hora_mon & "')")
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                ElseIf puerto_sms_msj_m5 = 5 Then
                    ' Port 5 is gated on script settings instead of serial ones: script1, script2
                    ' and script3 must all be filled in.
                    If Not (IsDBNull(Rs3.Fields("script1").Value)) AndAlso Rs3.Fields("script1").Value.ToString <> "" Then
                        If Not (IsDBNull(Rs3.Fields("script2").Value)) AndAlso Rs3.Fields("script2").Value.ToString <> "" Then
                            If Not (IsDBNull(Rs3.Fields("script3").Value)) AndAlso Rs3.Fields("script3").Value.ToString <> "" Then
                                dbs.Execute("insert into " & tabla & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values ('" & texto_sql(cuenta_sms_msj_m5) & "','" & texto_sql(nom_cuenta_sms_msj_m5) & "','" & texto_sql(particion_sms_msj_m5) & "','" & texto_sql(tipo_sms_msj_m5) & "','" & texto_sql(prioridad_sms_msj_m5) & "','" & texto_sql(codigo_sms_msj_m5) & "','" & texto_sql(descripcion_sms_msj_m5) & "','" & texto_sql(num_part_sms_msj_m5) & "','" & texto_sql(urlmaps_sms_msj_m5) & "','" & texto_sql(num_sms_sms_msj_m5) & "','" & fecha_mon & "','" & hora_mon & "')")
                            End If
                        End If
                    End If

                ElseIf puerto_sms_msj_m5 = 6 Then
                    ' Port 6 needs only script1_1 to be filled in.
                    If Not (IsDBNull(Rs3.Fields("script1_1").Value)) AndAlso Rs3.Fields("script1_1").Value.ToString <> "" Then
                        dbs.Execute("insert into " & tabla & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values ('" & texto_sql(cuenta_sms_msj_m5) & "','" & texto_sql(nom_cuenta_sms_msj_m5) & "','" & texto_sql(particion_sms_msj_m5) & "','" & texto_sql(tipo_sms_msj_m5) & "','" & texto_sql(prioridad_sms_msj_m5) & "','" & texto_sql(codigo_sms_msj_m5) & "','" & texto_sql(descripcion_sms_msj_m5) & "','" & texto_sql(num_part_sms_msj_m5) & "','" & texto_sql(urlmaps_sms_msj_m5) & "','" & texto_sql(num_sms_sms_msj_m5) & "','" & fecha_mon & "','" & hora_mon & "')")
                    End If
                End If
            End If

            ' This Close is reached only on the success path. On failure, the Catch closes the
            ' recordset itself if it is still open.
            Rs3.Close()
            Rs3 = Nothing

        Catch ex1 As Exception
            If Rs3 IsNot Nothing AndAlso Rs3.State > 0 Then Rs3.Close()
            Err.Clear()
            ' Failures for ports 1 to 6 are logged under the sms_msj-1 al 6 label with the event
            ' details appended.
            errors_log(ex1.Message, "Servicio Eventos - Module2.5 - sms_msj-1 al 6" & cuenta_sms_msj_m5 & " - " & nom_cuenta_sms_msj_m5 & " num_part: " & num_part_sms_msj_m5 & " codigo: " & codigo_sms_msj_m5 & " particion:" & particion_sms_msj_m5 & " descrip: " & descripcion_sms_msj_m5)
        End Try

        Try
            ' Port 7 ignores sms_conf and writes whenever the telefono flag is set. A non-numeric
            ' port text fails the same numeric comparison here and is logged under the sms_msj 7
            ' label.
            If puerto_sms_msj_m5 = 7 Then
                If telefono Then
                    dbs.Execute("insert into " & tabla & " (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,num_sms1,fecha,hora) values ('" & texto_sql(cuenta_sms_msj_m5) & "','" & texto_sql(nom_cuenta_sms_msj_m5) & "','" & texto_sql(particion_sms_msj_m5) & "','" & texto_sql(tipo_sms_msj_m5) & "','" & texto_sql(prioridad_sms_msj_m5) & "','" & texto_sql(codigo_sms_msj_m5) & "','" & texto_sql(descripcion_sms_msj_m5) & "','" & texto_sql(num_part_sms_msj_m5) & "','" & texto_sql(urlmaps_sms_msj_m5) & "','" & texto_sql(num_sms_sms_msj_m5) & "','" & fecha_mon & "','" & hora_mon & "')")
                End If
            End If


        Catch ex2 As Exception
            Err.Clear()
            errors_log(ex2.Message, "Servicio Eventos - Module2.5 - sms_msj 7" & cuenta_sms_msj_m5 & " - " & nom_cuenta_sms_msj_m5 & " num_part: " & num_part_sms_msj_m5 & " codigo: " & codigo_sms_msj_m5 & " particion:" & particion_sms_msj_m5 & " descrip: " & descripcion_sms_msj_m5)
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when us_zn_m5 is made entirely of digits whose value equals bus_uszn_m5.
    ''' For example, "012" with 12 gives True, while "12a" gives False at the character check.
    ''' </summary>
    Private Function us_zn1_id(bus_uszn_m5 As Integer, us_zn_m5 As String) As Boolean
        Try
            Dim cont As Integer : Dim veri As Boolean = True
            ' Each character is tested on its own with IsNumeric. Any character it rejects alone,
            ' such as a letter, ends the check with False.
            For cont = 1 To Len(us_zn_m5)
                If IsNumeric(Mid(us_zn_m5, cont, 1)) Then
                Else
                    Return False
                End If
            Next

            ' An empty string skips the loop and Val gives 0, so it matches only when bus_uszn_m5
            ' is 0. A digit run too large for Integer makes CInt overflow, and the Catch turns
            ' that into False.
            Dim numero As Integer = CInt(Val(us_zn_m5))
            Dim numero_9 = Val(bus_uszn_m5)
            If numero = numero_9 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Prepares text for embedding between single quotes in SQL by doubling each backslash and each
    ''' single quote, so it's\x becomes it''s\\x. Nothing is returned unchanged, and VB
    ''' concatenation treats it as empty, so the inserted value becomes ''.
    ''' </summary>
    Private Function texto_sql(valor As String) As String
        If valor Is Nothing Then Return valor
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function
End Module
