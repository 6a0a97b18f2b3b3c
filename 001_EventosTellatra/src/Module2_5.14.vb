Imports ADODB
Partial Module Module2_5
    ''' <summary>
    ''' Handles one closing event passed as a positional array of at least 16 items and writes
    ''' exactly one record for it. If a user of the account and partition matches the zone, that
    ''' record names the user. Otherwise it falls back to the event description. Each path runs
    ''' pasada_cierre, temp_dat_id_m5 or hist_dat_id, varios_cierre and a notification thread in
    ''' that order. Indexing happens before the outer Try, so a shorter array raises
    ''' IndexOutOfRangeException to the caller.
    ''' </summary>
    Friend Sub cierre_CID(ByVal array_cierre_cid_m5 As Object())
        Dim cuenta_m5 As Object = array_cierre_cid_m5(0)
        Dim num_part_1_m5 As Object = array_cierre_cid_m5(1)
        Dim codigo_1_m5 As Object = array_cierre_cid_m5(2)
        Dim zona_1_m5 As Object = array_cierre_cid_m5(3)
        ' Index 4 travels as the description slot of the record whenever pasada_cierre reports the
        ' closing as on time.
        Dim particion_m5 As Object = array_cierre_cid_m5(4) 'ExtParameter1 
        Dim nombre_abreviado_1_m5 As Object = array_cierre_cid_m5(5)
        Dim descrip_evento_m5 As Object = array_cierre_cid_m5(6)
        Dim dato_id_1_m5 As Object = array_cierre_cid_m5(7)
        Dim nombre_cliente_1_m5 As Object = array_cierre_cid_m5(8)
        Dim nombre_1_m5 As Object = array_cierre_cid_m5(9)
        ' Index 10 only appears inside the code text written to pending records, as "code -
        ' (user)", for example "3401 - (5)".
        Dim num_usuario_m5 As Object = array_cierre_cid_m5(10) 'ExtParameter2
        Dim descrip_m5 As Object = array_cierre_cid_m5(11)
        Dim ult_razon_m5 As Object = array_cierre_cid_m5(12)
        Dim ult_fecha_m5 As Object = array_cierre_cid_m5(13)
        Dim razon_m5 As Object = array_cierre_cid_m5(14)
        ' Index 15 is only read as the replacement zone when the reported zone evaluates to zero.
        Dim num_part_int_m5 As Object = array_cierre_cid_m5(15)
        Dim drc_clientes As New Recordset
        Dim drc_deshabilita As Recordset
        ' Declares four slots (0 to 3), but only 0 to 2 are set and sent. All three are empty
        ' strings here, so the notification thread receives empty group fields.
        Dim grupos(3) As String 'mensajeria sms_mail_notify
        grupos(0) = "" : grupos(1) = "" : grupos(2) = "" 'Usuarios_ID nombre_responsable de grupo de sms_mail_notify, mensaje_grp, Nombre_grp

        Try
            ' Val returns 0 for an empty or non-numeric zone. For example, zone "0" with index 15
            ' equal to 2 makes the zone 2, and that value shows in every "name - (zone)" text
            ' below. With index 15 at 0, the zone stays as received.
            If Val(zona_1_m5) = 0 And (num_part_int_m5 > 0) Then zona_1_m5 = num_part_int_m5
            ' Values bind to the two ? placeholders in order, so cuenta_m5 is cuenta_mst and
            ' num_part_1_m5 is num_part.
            drc_clientes = abre_consulta_cid("select * from usuarios where cuenta_mst = ? and num_part = ?", cuenta_m5, num_part_1_m5)
            Try
                ' Only reasons shorter than three characters try the per-user match; a missing
                ' reason has length 0. AndAlso skips verifica_evento when the reason is long,
                ' which sends the event straight to the description-based path below.
                If Len(razon_m5) < 3 AndAlso verifica_evento(codigo_1_m5, particion_m5) Then
                    ' Users are scanned in recordset order, and the first one for which us_zn1_id
                    ' accepts the zone wins. Later users are never checked.
                    Do While Not drc_clientes.EOF
                        If us_zn1_id(drc_clientes.Fields("usr").Value.ToString, zona_1_m5) Then
                            ' A row in deshabilita_est for this number decides the outcome. No row
                            ' stores the event as pending through temp_dat_id_m5. A row stores it
                            ' directly as history with the automatic-dispatch text.
                            drc_deshabilita = abre_consulta_cid("select * from deshabilita_est where numero = ?", nombre_1_m5)
                            If drc_deshabilita.EOF Then
                                '-----------------------------------------------------------------------------------------
                                Try
                                    ' When pasada_cierre reports the closing as late, the fixed
                                    ' late-closing text in the configured language replaces index
                                    ' 4 as the description. Any other language value than
                                    ' "English" gets the Spanish text.
                                    If pasada_cierre(cuenta_m5, num_part_1_m5) Then
                                        If Idioma = "English" Then
                                            temp_dat_id_m5(cuenta_m5, dato_id_1_m5, nombre_cliente_1_m5, "CLOSING TIME PAST", nombre_abreviado_1_m5, codigo_1_m5 & " - (" & num_usuario_m5 & ")", drc_clientes.Fields("nombre").Value.ToString & " - (" & zona_1_m5 & ")", num_part_1_m5, nombre_1_m5, "C", descrip_m5, ult_razon_m5, ult_fecha_m5, "", Nothing)
                                        Else
                                            temp_dat_id_m5(cuenta_m5, dato_id_1_m5, nombre_cliente_1_m5, "CIERRE PASADO DE HORARIO", nombre_abreviado_1_m5, codigo_1_m5 & " - (" & num_usuario_m5 & ")", drc_clientes.Fields("nombre").Value.ToString & " - (" & zona_1_m5 & ")", num_part_1_m5, nombre_1_m5, "C", descrip_m5, ult_razon_m5, ult_fecha_m5, "", Nothing)
                                        End If
                                    Else
                                        ' No language branch is needed here because index 4 is
                                        ' passed through unchanged.
                                        temp_dat_id_m5(cuenta_m5, dato_id_1_m5, nombre_cliente_1_m5, particion_m5, nombre_abreviado_1_m5, codigo_1_m5 & " - (" & num_usuario_m5 & ")", drc_clientes.Fields("nombre").Value.ToString & " - (" & zona_1_m5 & ")", num_part_1_m5, nombre_1_m5, "C", descrip_m5, ult_razon_m5, ult_fecha_m5, "", Nothing)
                                    End If
                                Catch ex As Exception
                                    ' A failure while recording is only logged, so varios_cierre
                                    ' and the notification still run for this event.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Pasada Cierre - Cierre_CID")
                                End Try
                                Try
                                    ' Wrapped in its own Try so that its failure is logged under a
                                    ' separate label and never skips the notification.
                                    varios_cierre(cuenta_m5, num_part_1_m5, dato_id_1_m5, nombre_cliente_1_m5) 'Cierre_CID
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Varios Cierre - Cierre_CID")
                                End Try
                                '-----------------------------------------------------------------------------------------
                            Else
                                Try
                                    If pasada_cierre(cuenta_m5, num_part_1_m5) Then
                                        If Idioma = "English" Then
                                            ' Converting Now to UTC and back yields local time
                                            ' again. Time and date go in as separate texts in the
                                            ' formats HH:mm:ss (such as 14:05:09) and dd/MM/yyyy.
                                            hist_dat_id(cuenta_m5, num_part_1_m5, codigo_1_m5, "CLOSING TIME PAST", nombre_abreviado_1_m5, drc_clientes.Fields("nombre").Value.ToString & " - (" & zona_1_m5 & ")", dato_id_1_m5, nombre_cliente_1_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", ult_razon_m5, ult_fecha_m5, Nothing)
                                        Else
                                            hist_dat_id(cuenta_m5, num_part_1_m5, codigo_1_m5, "CIERRE PASADO DE HORARIO", nombre_abreviado_1_m5, drc_clientes.Fields("nombre").Value.ToString & " - (" & zona_1_m5 & ")", dato_id_1_m5, nombre_cliente_1_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", ult_razon_m5, ult_fecha_m5, Nothing)
                                        End If
                                    Else
                                        If Idioma = "English" Then
                                            ' Unlike the pending branch, history also takes a
                                            ' language branch because the dispatch note is
                                            ' language-specific even when index 4 is kept.
                                            hist_dat_id(cuenta_m5, num_part_1_m5, codigo_1_m5, particion_m5, nombre_abreviado_1_m5, drc_clientes.Fields("nombre").Value.ToString & " - (" & zona_1_m5 & ")", dato_id_1_m5, nombre_cliente_1_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", ult_razon_m5, ult_fecha_m5, Nothing)
                                        Else
                                            hist_dat_id(cuenta_m5, num_part_1_m5, codigo_1_m5, particion_m5, nombre_abreviado_1_m5, drc_clientes.Fields("nombre").Value.ToString & " - (" & zona_1_m5 & ")", dato_id_1_m5, nombre_cliente_1_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", ult_razon_m5, ult_fecha_m5, Nothing)
                                        End If
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Pasada Cierre - Cierre_CID")
                                End Try
                                Try
                                    varios_cierre(cuenta_m5, num_part_1_m5, dato_id_1_m5, nombre_cliente_1_m5) 'Cierre_CID
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Varios Cierre - Cierre_CID")
                                End Try
                            End If
                            drc_deshabilita.Close()
                            Dim prueba_cid_m5 As String()
                            ' Positions 0 to 8 carry the event, with the matched user's name and
                            ' zone at 6. Positions 9 and 10 are empty, 11 to 13 carry the group
                            ' slots, and 14 is Nothing. Each value is converted to String when the
                            ' array is built.
                            prueba_cid_m5 = {cuenta_m5, dato_id_1_m5, nombre_cliente_1_m5, particion_m5, nombre_abreviado_1_m5, codigo_1_m5, drc_clientes.Fields("nombre").Value.ToString & " - (" & zona_1_m5 & ")", num_part_1_m5, zona_1_m5, "", "", grupos(0), grupos(1), grupos(2), Nothing}
                            ' A new thread is created per event and stored in the shared
                            ' thread_sms_whats field, replacing the previous reference. The method
                            ' does not wait for it.
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(prueba_cid_m5)
                            ' Skipping to the label bypasses the fallback block, so a matched user
                            ' produces only one record and one notification.
                            GoTo fin_clientes
                        End If
                        ' Advances only when the current user does not match the zone.
                        drc_clientes.MoveNext()
                    Loop
                End If
            Catch ex As Exception
                ' Any exception in the user loop is logged here and control then continues to the
                ' fallback block. The fallback block runs without the user's name.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - codigo_SIA_CI_m5 - " & cuenta_m5 & " - " & dato_id_1_m5 & " num_part: " & num_part_1_m5 & " codigo: " & codigo_1_m5 & " particion:" & nombre_cliente_1_m5 & " descrip: " & descrip_evento_m5)
            End Try
            ' Reached when the reason has three or more characters, verifica_evento returns false,
            ' no user matches, or the loop failed. The same deshabilita_est check chooses pending
            ' or history.
            drc_deshabilita = abre_consulta_cid("select * from deshabilita_est where numero = ?", nombre_1_m5)
            If drc_deshabilita.EOF Then
                '-----------------------------------------------------------------------------------------
                Try
                    If pasada_cierre(cuenta_m5, num_part_1_m5) Then
                        If Idioma = "English" Then
                            ' Here the zone text is built from the event description instead of a
                            ' user name, for example "description - (2)".
                            temp_dat_id_m5(cuenta_m5, dato_id_1_m5, nombre_cliente_1_m5, "CLOSING TIME PAST", nombre_abreviado_1_m5, codigo_1_m5 & " - (" & num_usuario_m5 & ")", descrip_evento_m5 & " - (" & zona_1_m5 & ")", num_part_1_m5, nombre_1_m5, "C", descrip_m5, ult_razon_m5, ult_fecha_m5, "", Nothing)
                        Else
                            temp_dat_id_m5(cuenta_m5, dato_id_1_m5, nombre_cliente_1_m5, "CIERRE PASADO DE HORARIO", nombre_abreviado_1_m5, codigo_1_m5 & " - (" & num_usuario_m5 & ")", descrip_evento_m5 & " - (" & zona_1_m5 & ")", num_part_1_m5, nombre_1_m5, "C", descrip_m5, ult_razon_m5, ult_fecha_m5, "", Nothing)
                        End If
                    Else
                        temp_dat_id_m5(cuenta_m5, dato_id_1_m5, nombre_cliente_1_m5, particion_m5, nombre_abreviado_1_m5, codigo_1_m5 & " - (" & num_usuario_m5 & ")", descrip_evento_m5 & " - (" & zona_1_m5 & ")", num_part_1_m5, nombre_1_m5, "C", descrip_m5, ult_razon_m5, ult_fecha_m5, "", Nothing)
                    End If
                Catch ex As Exception
                    Err.Clear()
                    ' The log label repeats the account, data id, partition, code and description
                    ' so the failing event can be identified.
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Pasada Cierre - Cierre_CID - " & cuenta_m5 & " - " & dato_id_1_m5 & " num_part: " & num_part_1_m5 & " codigo: " & codigo_1_m5 & " particion:" & nombre_cliente_1_m5 & " descrip: " & descrip_evento_m5)
                End Try
                Try
                    ' As in the user path, varios_cierre runs even if the record above could not
                    ' be written.
                    varios_cierre(cuenta_m5, num_part_1_m5, dato_id_1_m5, nombre_cliente_1_m5) 'Cierre_CID
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Varios Cierre - Cierre_CID - " & cuenta_m5 & " - " & dato_id_1_m5 & " num_part: " & num_part_1_m5 & " codigo: " & codigo_1_m5 & " particion:" & nombre_cliente_1_m5 & " descrip: " & descrip_evento_m5)
                End Try
                '-----------------------------------------------------------------------------------------
            Else
                Try
                    If pasada_cierre(cuenta_m5, num_part_1_m5) Then
                        If Idioma = "English" Then
                            ' History entries on this path follow the same late and on-time and
                            ' language choices as the user path, with the event description as the
                            ' zone text.
                            hist_dat_id(cuenta_m5, num_part_1_m5, codigo_1_m5, "CLOSING TIME PAST", nombre_abreviado_1_m5, descrip_evento_m5 & " - (" & zona_1_m5 & ")", dato_id_1_m5, nombre_cliente_1_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", ult_razon_m5, ult_fecha_m5, Nothing)
                        Else
                            hist_dat_id(cuenta_m5, num_part_1_m5, codigo_1_m5, "CIERRE PASADO DE HORARIO", nombre_abreviado_1_m5, descrip_evento_m5 & " - (" & zona_1_m5 & ")", dato_id_1_m5, nombre_cliente_1_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", ult_razon_m5, ult_fecha_m5, Nothing)
                        End If
                    Else
                        If Idioma = "English" Then
                            hist_dat_id(cuenta_m5, num_part_1_m5, codigo_1_m5, particion_m5, nombre_abreviado_1_m5, descrip_evento_m5 & " - (" & zona_1_m5 & ")", dato_id_1_m5, nombre_cliente_1_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", ult_razon_m5, ult_fecha_m5, Nothing)
                        Else
                            hist_dat_id(cuenta_m5, num_part_1_m5, codigo_1_m5, particion_m5, nombre_abreviado_1_m5, descrip_evento_m5 & " - (" & zona_1_m5 & ")", dato_id_1_m5, nombre_cliente_1_m5, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", ult_razon_m5, ult_fecha_m5, Nothing)
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Pasada Cierre - Cierre_CID - " & cuenta_m5 & " - " & dato_id_1_m5 & " num_part: " & num_part_1_m5 & " codigo: " & codigo_1_m5 & " particion:" & nombre_cliente_1_m5 & " descrip: " & descrip_evento_m5)
                End Try
                Try
                    ' Runs in its own Try for the same reason as above, so a failure here still
                    ' lets the notification thread start.
                    varios_cierre(cuenta_m5, num_part_1_m5, dato_id_1_m5, nombre_cliente_1_m5) 'Cierre_CID
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - Varios Cierre - Cierre_CID - " & cuenta_m5 & " - " & dato_id_1_m5 & " num_part: " & num_part_1_m5 & " codigo: " & codigo_1_m5 & " particion:" & nombre_cliente_1_m5 & " descrip: " & descrip_evento_m5)
                End Try
            End If
            ' Always reached on this path whichever branch ran, because both branches catch their
            ' own exceptions.
            drc_deshabilita.Close()
            Dim prueba_cid_m5_deshabilita As String()
            ' Same 15-position layout as the user path, with the event description at position 6.
            prueba_cid_m5_deshabilita = {cuenta_m5, dato_id_1_m5, nombre_cliente_1_m5, particion_m5, nombre_abreviado_1_m5, codigo_1_m5, descrip_evento_m5 & " - (" & zona_1_m5 & ")", num_part_1_m5, zona_1_m5, "", "", grupos(0), grupos(1), grupos(2), Nothing}
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(prueba_cid_m5_deshabilita)
' Both paths join here and the user recordset is closed exactly once.
fin_clientes:
            drc_clientes.Close()
        Catch ex As Exception
            Err.Clear()
            If drc_clientes IsNot Nothing Then
                ' Closed only if it was actually opened. A state above adStateClosed means the
                ' query got far enough to open it.
                If drc_clientes.State > ObjectStateEnum.adStateClosed Then
                    ' Clearing the filter before closing leaves the object in its default state.
                    drc_clientes.Filter = ""
                    drc_clientes.Close()
                End If
                drc_clientes = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.5 -  Cierre_CID - " & cuenta_m5 & " - " & dato_id_1_m5 & " num_part: " & num_part_1_m5 & " codigo: " & codigo_1_m5 & " particion:" & nombre_cliente_1_m5 & " descrip: " & descrip_evento_m5)
            ' Besides the error log, one Windows event log entry carries the event code.
            eventlog_control.WriteEntry("Module2.5 - Cierre_CID " & codigo_1_m5)
        End Try

    End Sub

    ''' <summary>
    ''' Runs a parameterised query on the shared connection dbs and returns an open, read-only,
    ''' dynamic recordset that the caller must close. Values bind to the ? placeholders in the order
    ''' given.
    ''' </summary>
    Private Function abre_consulta_cid(ByVal consulta As String, ByVal ParamArray valores() As Object) As Recordset
        Dim cmd_consulta As New ADODB.Command
        Dim drc_consulta As New Recordset
        cmd_consulta.ActiveConnection = dbs
        cmd_consulta.CommandText = consulta
        For Each valor As Object In valores
            ' Convert.ToString turns Nothing into an empty string, so every value binds as text
            ' whatever its original type.
            Dim texto_valor As String = Convert.ToString(valor)
            ' The declared size is the text length but at least 1, so an empty value still gets a
            ' valid parameter size; for example, "" is sent with size 1 and "1234" with size 4.
            cmd_consulta.Parameters.Append(cmd_consulta.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, texto_valor.Length), texto_valor))
        Next
        ' Type.Missing leaves the connection argument out, so the recordset uses the command's
        ' connection.
        drc_consulta.Open(cmd_consulta, Type.Missing, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
        Return drc_consulta
    End Function
End Module
