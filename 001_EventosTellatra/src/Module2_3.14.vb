Imports System.ServiceProcess
Imports System.Threading

Partial Module Module2_3

    Friend Sub cierre_CID(ByVal array_cierre_cid_m3() As Object)

        ' The caller passes one Object array with at least 16 slots, read here by fixed position
        ' (0 to 15). These reads sit outside the Try, so a shorter array throws out of the method
        ' and is not logged.
        Dim cuenta As Object = array_cierre_cid_m3(0)
        Dim num_part As Object = array_cierre_cid_m3(1)
        Dim codigo As Object = array_cierre_cid_m3(2)
        Dim sector As Object = array_cierre_cid_m3(3)
        Dim evento As Object = array_cierre_cid_m3(4)
        Dim sensor As Object = array_cierre_cid_m3(5)
        Dim particion As Object = array_cierre_cid_m3(6)
        Dim hora As Object = array_cierre_cid_m3(7)
        Dim fecha As Object = array_cierre_cid_m3(8)
        Dim num_soc_cms As Object = array_cierre_cid_m3(9)
        Dim descripcion As Object = array_cierre_cid_m3(10)
        Dim tipo_clave As Object = array_cierre_cid_m3(11)
        Dim comentario As Object = array_cierre_cid_m3(12)
        Dim comentario_2 As Object = array_cierre_cid_m3(13)
        Dim comentario_3 As Object = array_cierre_cid_m3(14)
        Dim sector_num As Object = array_cierre_cid_m3(15)

        ' Created before the Try so the outer Catch can find it and close it if it is still open.
        Dim rs_cliente_esta As New ADODB.Recordset
        Dim rs_esta_remoto As ADODB.Recordset

        'for sms-mail- whatsapp notificacions
        Dim array_valores_sms(3) As String
        ' These three slots are not changed again in this method, so every notification array
        ' built below carries empty strings at positions 11 to 13.
        array_valores_sms(0) = ""
        array_valores_sms(1) = ""
        array_valores_sms(2) = ""

        Dim array As String()
        Dim cmd_esta As ADODB.Command

        Try
            ' Falls back to the numeric sector when the text sector evaluates to zero. For
            ' example, sector "" or "0" with sector_num 4 makes sector 4, and that value then
            ' appears in every "name - (sector)" label.
            If Val(sector) = 0 And sector_num > 0 Then
                sector = sector_num
            End If

            Dim cmd_cliente As New ADODB.Command
            ' Uses the module-wide connection dbs. Values are bound as parameters, not joined into
            ' the SQL text.
            cmd_cliente.ActiveConnection = dbs
            cmd_cliente.CommandText = "select * from usuarios where cuenta_mst = ? and num_part = ?"
            cmd_cliente.Parameters.Append(cmd_cliente.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Convert.ToString(cuenta)))
            cmd_cliente.Parameters.Append(cmd_cliente.CreateParameter("num_part", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Convert.ToString(num_part)))
            ' The user rows are only read while the loop walks them.
            rs_cliente_esta.Open(cmd_cliente, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try
                ' Only a comentario_3 shorter than three characters, and an event accepted by
                ' verifica_evento, lead to the per-user search. Any other case skips straight to
                ' the partition-level block below.
                If Len(comentario_3) < 3 Then
                    If verifica_evento(codigo, evento) Then

                        ' Walks the account's user rows until us_zn1_id accepts one for this
                        ' sector. Only that first match is handled, because the branch ends with a
                        ' jump to Salir_RS.
                        Do While rs_cliente_esta.EOF = False

                            Dim buscar_dependencias_m3 As Boolean
                            buscar_dependencias_m3 = us_zn1_id(rs_cliente_esta.Fields("usr").Value.ToString(), sector)
                            If buscar_dependencias_m3 Then
                                cmd_esta = New ADODB.Command
                                cmd_esta.ActiveConnection = dbs
                                cmd_esta.CommandText = "select * from deshabilita_est where numero = ?"
                                cmd_esta.Parameters.Append(cmd_esta.CreateParameter("numero", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Convert.ToString(num_soc_cms)))
                                rs_esta_remoto = New ADODB.Recordset
                                ' Opened with the same dynamic, read-only cursor. The only thing
                                ' tested is whether num_soc_cms has any row in deshabilita_est.
                                rs_esta_remoto.Open(cmd_esta, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                ' With no row for the number, the event is stored as pending
                                ' through temp_dat_id_m3. With a row, it is written straight to
                                ' history with an automatic-dispatch note. The two outcomes never
                                ' both happen for one event.
                                If rs_esta_remoto.EOF Then
                                    Try
                                        ' When pasada_cierre reports the closing as late, the
                                        ' event text becomes the late-closing label in the
                                        ' configured language. Otherwise the received evento text
                                        ' is kept unchanged.
                                        If pasada_cierre(cuenta, num_part) Then
                                            If idioma = "English" Then
                                                ' Position 5 joins code and description, and
                                                ' position 6 joins user name and sector. For
                                                ' example, codigo "3401" with descripcion "Armed"
                                                ' gives "3401 - (Armed)", and user "Office" with
                                                ' sector 2 gives "Office - (2)". Position 9 carries
                                                ' the fixed flag "C".
                                                temp_dat_id_m3({cuenta, hora, fecha, "CLOSING TIME PAST", sensor, codigo & " - (" & descripcion & ")", rs_cliente_esta.Fields("nombre").Value.ToString() & " - (" & sector & ")", num_part, num_soc_cms, "C", tipo_clave, comentario, comentario_2, "", Nothing})
                                            Else
                                                temp_dat_id_m3({cuenta, hora, fecha, "CIERRE PASADO DE HORARIO", sensor, codigo & " - (" & descripcion & ")", rs_cliente_esta.Fields("nombre").Value.ToString() & " - (" & sector & ")", num_part, num_soc_cms, "C", tipo_clave, comentario, comentario_2, "", Nothing})
                                            End If
                                        Else
                                            temp_dat_id_m3({cuenta, hora, fecha, evento, sensor, codigo & " - (" & descripcion & ")", rs_cliente_esta.Fields("nombre").Value.ToString() & " - (" & sector & ")", num_part, num_soc_cms, "C", tipo_clave, comentario, comentario_2, "", Nothing})
                                        End If
                                    Catch ex As Exception
                                        ' A failure to store the pending record is only logged.
                                        ' varios_cierre still runs afterwards.
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.3 - Pasada Cierre - Cierre_CID")
                                    End Try
                                    Try
                                        varios_cierre(cuenta, num_part, hora, fecha)
                                        ' Jumping to saltar_rs skips the history block and the
                                        ' second varios_cierre call, so varios_cierre runs once on
                                        ' this path whether or not it throws.
                                        GoTo saltar_rs
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.3 - Varios Cierre - Cierre_CID")
                                        GoTo saltar_rs
                                    End Try
                                End If

                                Try
                                    If pasada_cierre(cuenta, num_part) Then
                                        If idioma = "English" Then
                                            ' The history row gets the current local time as its
                                            ' handling time, formatted as HH:mm:ss and dd/MM/yyyy,
                                            ' beside the original event hora and fecha. The note
                                            ' text is picked by idioma.
                                            hist_dat_id({cuenta, num_part, codigo, "CLOSING TIME PAST", sensor, rs_cliente_esta.Fields("nombre").Value.ToString() & " - (" & sector & ")", hora, fecha, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", comentario, comentario_2, Nothing})
                                        Else
                                            hist_dat_id({cuenta, num_part, codigo, "CIERRE PASADO DE HORARIO", sensor, rs_cliente_esta.Fields("nombre").Value.ToString() & " - (" & sector & ")", hora, fecha, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", comentario, comentario_2, Nothing})
                                        End If
                                    Else
                                        ' When the closing is on time, the received evento is kept
                                        ' and only the dispatch note is translated.
                                        If idioma = "English" Then
                                            hist_dat_id({cuenta, num_part, codigo, evento, sensor, rs_cliente_esta.Fields("nombre").Value.ToString() & " - (" & sector & ")", hora, fecha, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", comentario, comentario_2, Nothing})
                                        Else
                                            hist_dat_id({cuenta, num_part, codigo, evento, sensor, rs_cliente_esta.Fields("nombre").Value.ToString() & " - (" & sector & ")", hora, fecha, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", comentario, comentario_2, Nothing})
                                        End If
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Pasada Cierre - Cierre_CID")
                                End Try


                                Try
                                    ' Runs after the history write on this path. A failure here is
                                    ' logged and does not stop the notification.
                                    varios_cierre(cuenta, num_part, hora, fecha)
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Varios Cierre - Cierre_CID")
                                End Try

' Both the pending and the history paths meet here, so the deshabilita_est recordset is closed
' exactly once on either path.
saltar_rs:

                                rs_esta_remoto.Close()

                                ' The notification array has 15 positions: user label at 6, raw
                                ' sector at 8, two empty slots at 9 and 10, the empty contact
                                ' values at 11 to 13 and Nothing at 14.
                                array = {cuenta, hora, fecha, evento, sensor, codigo, rs_cliente_esta.Fields("nombre").Value.ToString() & " - (" & sector & ")", num_part, sector, "", "", array_valores_sms(0), array_valores_sms(1), array_valores_sms(2), Nothing}

                                ' thread_sms_whats is a shared field that each call overwrites.
                                ' The notification runs on its own thread, and this method does
                                ' not wait for it to finish.
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(array)

                                ' Leaves the loop and skips the partition-level block, so a
                                ' matched user yields exactly one record and one notification.
                                GoTo Salir_RS

                            End If

                            rs_cliente_esta.MoveNext()
                        Loop
                    End If

                End If
            Catch ex As Exception
                Err.Clear()
                ' An exception anywhere in the user search is logged here, and execution then
                ' falls through into the partition-level block below.
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - codigo_SIA_CI_m3 - " & cuenta & " - " & _
                           hora & " num_part: " & num_part & " codigo: " & codigo & " particion:" & fecha & " descrip: " & _
                           particion)
            End Try

            ' Reached when no user matched, when the event was filtered out above, or after an
            ' exception in the user search. The same pending-or-history rule applies here, using
            ' the partition instead of a user name.
            cmd_esta = New ADODB.Command
            cmd_esta.ActiveConnection = dbs
            cmd_esta.CommandText = "select * from deshabilita_est where numero = ?"
            cmd_esta.Parameters.Append(cmd_esta.CreateParameter("numero", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Convert.ToString(num_soc_cms)))
            rs_esta_remoto = New ADODB.Recordset
            rs_esta_remoto.Open(cmd_esta, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If rs_esta_remoto.EOF Then

                Try
                    If pasada_cierre(cuenta, num_part) Then
                        If idioma = "English" Then
                            ' Position 6 uses particion in place of the user name, for example
                            ' particion "1" and sector 3 give "1 - (3)".
                            temp_dat_id_m3({cuenta, hora, fecha, "CLOSING TIME PAST", sensor, codigo & " - (" & descripcion & ")", particion & " - (" & sector & ")", num_part, num_soc_cms, "C", tipo_clave, comentario, comentario_2, "", Nothing})
                        Else
                            temp_dat_id_m3({cuenta, hora, fecha, "CIERRE PASADO DE HORARIO", sensor, codigo & " - (" & descripcion & ")", particion & " - (" & sector & ")", num_part, num_soc_cms, "C", tipo_clave, comentario, comentario_2, "", Nothing})
                        End If
                    Else
                        temp_dat_id_m3({cuenta, hora, fecha, evento, sensor, codigo & " - (" & descripcion & ")", particion & " - (" & sector & ")", num_part, num_soc_cms, "C", tipo_clave, comentario, comentario_2, "", Nothing})
                    End If
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Pasada Cierre - Cierre_CID - " & cuenta & " - " & _
                   hora & " num_part: " & num_part & " codigo: " & codigo & " particion:" & fecha & " descrip: " & _
                   particion)
                End Try
                Try
                    varios_cierre(cuenta, num_part, hora, fecha)
                    ' As in the user path, jumping to saltar_rs2 keeps pending and history
                    ' exclusive and calls varios_cierre only once.
                    GoTo saltar_rs2
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Varios Cierre - Cierre_CID - " & cuenta & " - " & _
                               hora & " num_part: " & num_part & " codigo: " & codigo & " particion:" & fecha & " descrip: " & _
                               particion)
                    GoTo saltar_rs2
                End Try
            End If

            Try
                ' History path for the partition-level case. The late-closing check decides the
                ' event text, and idioma decides the dispatch note.
                If pasada_cierre(cuenta, num_part) Then
                    If idioma = "English" Then
                        hist_dat_id({cuenta, num_part, codigo, "CLOSING TIME PAST", sensor, particion & " - (" & sector & ")", hora, fecha, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", comentario, comentario_2, Nothing})
                    Else
                        hist_dat_id({cuenta, num_part, codigo, "CIERRE PASADO DE HORARIO", sensor, particion & " - (" & sector & ")", hora, fecha, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", comentario, comentario_2, Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id({cuenta, num_part, codigo, evento, sensor, particion & " - (" & sector & ")", hora, fecha, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", comentario, comentario_2, Nothing})
                    Else
                        hist_dat_id({cuenta, num_part, codigo, evento, sensor, particion & " - (" & sector & ")", hora, fecha, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", comentario, comentario_2, Nothing})
                    End If
                End If

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - Pasada Cierre - Cierre_CID - " & cuenta & " - " & _
               hora & " num_part: " & num_part & " codigo: " & codigo & " particion:" & fecha & " descrip: " & _
               particion)
            End Try

            Try
                ' Called after the history write. Its failure is logged and the notification still
                ' goes out.
                varios_cierre(cuenta, num_part, hora, fecha)

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - Varios Cierre - Cierre_CID - " & cuenta & " - " & _
                           hora & " num_part: " & num_part & " codigo: " & codigo & " particion:" & fecha & " descrip: " & _
                           particion)
            End Try

' The two partition-level outcomes meet here before the recordset is closed and the notification
' is sent.
saltar_rs2:

            rs_esta_remoto.Close()

            ' Same layout as the user-path array, with the partition label at position 6 instead
            ' of a user name.
            array = {cuenta, hora, fecha, evento, sensor, codigo, particion & " - (" & sector & ")", num_part, sector, "", "", array_valores_sms(0), array_valores_sms(1), array_valores_sms(2), Nothing}

            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array)

Salir_RS:

            ' Both the matched-user path and the partition-level path arrive here, so the user
            ' recordset is closed once on either path.
            rs_cliente_esta.Close()

        Catch ex As Exception
            ' The outer handler only catches failures outside the inner Try blocks, such as
            ' opening either recordset. It closes the user recordset only when State shows it
            ' open, and clears its Filter first.
            Err.Clear()
            If Not rs_cliente_esta Is Nothing Then
                If rs_cliente_esta.State > 0 Then
                    rs_cliente_esta.Filter = ""
                    rs_cliente_esta.Close()
                End If
                rs_cliente_esta = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.3 -  Cierre_CID - " & cuenta & " - " & _
                hora & " num_part: " & num_part & " codigo: " & codigo & " particion:" & fecha & " descrip: " & _
                particion)
            ' Besides the error log, a short entry with the event code goes to the service event
            ' log so the failure is visible there as well.
            eventlog_control.WriteEntry("Module2.3 - Cierre_CID " & codigo)
        End Try

    End Sub

End Module
