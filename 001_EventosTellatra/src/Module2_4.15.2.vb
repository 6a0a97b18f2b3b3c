' Records a closing event for one panel account and partition, and then starts notifications for
' it. cierre_CID looks up the users registered for that account and partition. If one of them
' matches the event's user control number, the event is recorded under that user's name. Otherwise
' it is recorded under the event description. A row in deshabilita_est for the event number sends
' the entry to hist_dat_id as an automatic dispatch; without one it goes to array_temp_dat_id_m4
' with status "C". varios_cierre then runs, and a background thread gets the notification array.
' abre_consulta opens both recordsets through a parameterized command on dbs.
Partial Module Module2_4
    ''' <summary>
    ''' The incoming array is read by position and needs at least 16 entries (indices 0 to 15).
    ''' These reads happen before the outer Try, so a shorter array raises an exception to the
    ''' caller instead of being logged.
    ''' </summary>
    Private Sub cierre_CID(ByVal array_cierre_cid_m4 As Object())
        Dim nombre_central1 As Object = array_cierre_cid_m4(0)
        Dim part_est As Object = array_cierre_cid_m4(1)
        Dim cdgo As Object = array_cierre_cid_m4(2)
        Dim ncntrlusuario As Object = array_cierre_cid_m4(3)
        Dim evnto As Object = array_cierre_cid_m4(4)
        Dim prttn As Object = array_cierre_cid_m4(5)
        Dim dscrpcn As Object = array_cierre_cid_m4(6)
        Dim fechita As Object = array_cierre_cid_m4(7)
        Dim hora As Object = array_cierre_cid_m4(8)
        Dim ncntrl As Object = array_cierre_cid_m4(9)
        Dim tipo_evnto As Object = array_cierre_cid_m4(10)
        Dim medio As Object = array_cierre_cid_m4(11)
        Dim calificador As Object = array_cierre_cid_m4(12)
        Dim tipousuario As Object = array_cierre_cid_m4(13)
        Dim ncntrl_cde As Object = array_cierre_cid_m4(14)
        Dim ncntrl_grupo_eventos As Object = array_cierre_cid_m4(15)
        Dim rstusers As New ADODB.Recordset
        Dim rscamara As ADODB.Recordset
        ' Declared with upper bound 3, so it has four slots. Only the first three are set to ""
        ' and passed on to the notification arrays.
        Dim array_usuarios_m4(3) As String
        array_usuarios_m4(0) = ""
        array_usuarios_m4(1) = ""
        array_usuarios_m4(2) = ""
        Try
            ' Val returns 0 for an empty or non-numeric user number, for example "" or "abc". In
            ' that case the group-events number takes its place, but only if that number is
            ' greater than zero.
            If Val(ncntrlusuario) = 0 And ncntrl_grupo_eventos > 0 Then
                ncntrlusuario = ncntrl_grupo_eventos
            End If

            ' Both values are bound as text parameters in the order of the two ? placeholders:
            ' account first, then partition.
            abre_consulta(rstusers, "select * from usuarios where cuenta_mst = ? and num_part = ?", nombre_central1, part_est)
            Try
                ' The per-user path runs only when ncntrl_cde is shorter than 3 characters and
                ' verifica_evento accepts the code/event pair. Because of AndAlso, verifica_evento
                ' is not called when the length test fails. If either test fails, the loop is
                ' skipped and the account-level recording below handles the event.
                If Len(ncntrl_cde) < 3 AndAlso verifica_evento(cdgo, evnto) = True Then
                    Do While rstusers.EOF = False
                        ' us_zn1_id decides whether this user row belongs to the event's control
                        ' number. The first matching row ends the search.
                        Dim pasada_ncontrol = us_zn1_id(rstusers.Fields("usr").Value.ToString, ncntrlusuario)
                        If pasada_ncontrol = True Then
                            rscamara = New ADODB.Recordset
                            ' The deshabilita_est lookup picks the destination. No row (EOF) sends
                            ' the entry to array_temp_dat_id_m4 with status "C"; a row sends it
                            ' straight to hist_dat_id.
                            abre_consulta(rscamara, "select * from deshabilita_est where numero = ?", ncntrl)
                            If rscamara.EOF Then
                                Try
                                    ' When pasada_cierre returns True, the event text is replaced
                                    ' by the late-closing label. English is used only when idioma
                                    ' is exactly "English"; any other value gets the Spanish text.
                                    If pasada_cierre(nombre_central1, part_est) = True Then
                                        If idioma = "English" Then
                                            array_temp_dat_id_m4(nombre_central1, fechita, hora, "CLOSING TIME PAST", prttn, cdgo & " - (" & tipo_evnto & ")", rstusers.Fields("nombre").Value.ToString & " - (" & ncntrlusuario & ")", part_est, ncntrl, "C", medio, calificador, tipousuario, "", Nothing)
                                        Else
                                            array_temp_dat_id_m4(nombre_central1, fechita, hora, "CIERRE PASADO DE HORARIO", prttn, cdgo & " - (" & tipo_evnto & ")", rstusers.Fields("nombre").Value.ToString & " - (" & ncntrlusuario & ")", part_est, ncntrl, "C", medio, calificador, tipousuario, "", Nothing)
                                        End If
                                    Else
                                        ' The code field is built as code plus type, for example
                                        ' "401" and "OP" give "401 - (OP)". The user field is the
                                        ' user name followed by the control number, for example
                                        ' name X and number 12 give "X - (12)".
                                        array_temp_dat_id_m4(nombre_central1, fechita, hora, evnto, prttn, cdgo & " - (" & tipo_evnto & ")", rstusers.Fields("nombre").Value.ToString & " - (" & ncntrlusuario & ")", part_est, ncntrl, "C", medio, calificador, tipousuario, "", Nothing)
                                    End If
                                Catch ex As Exception
                                    ' The failure is logged and the method continues, so
                                    ' varios_cierre below still runs even if recording the event
                                    ' failed.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Pasada Cierre - Cierre_CID")
                                End Try
                                Try
                                    ' varios_cierre sits in its own Try so that its errors are
                                    ' logged under a separate label from the recording step.
                                    varios_cierre(nombre_central1, part_est, fechita, hora)
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Varios Cierre - Cierre_CID")
                                End Try
                            Else
                                Try
                                    If pasada_cierre(nombre_central1, part_est) = True Then
                                        If idioma = "English" Then
                                            ' The last two date/time values are the current local
                                            ' clock, formatted as HH:mm:ss and dd/MM/yyyy. They
                                            ' are separate from the event's own fechita and hora.
                                            ' The fixed text marks the entry as dispatched
                                            ' automatically without a procedure.
                                            hist_dat_id(nombre_central1, part_est, cdgo, "CLOSING TIME PAST", prttn, rstusers.Fields("nombre").Value.ToString & " - (" & ncntrlusuario & ")", fechita, hora, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", calificador, tipousuario, Nothing)
                                        Else
                                            hist_dat_id(nombre_central1, part_est, cdgo, "CIERRE PASADO DE HORARIO", prttn, rstusers.Fields("nombre").Value.ToString & " - (" & ncntrlusuario & ")", fechita, hora, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", calificador, tipousuario, Nothing)
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            ' This branch keeps the original event text; only the
                                            ' dispatch wording follows idioma.
                                            hist_dat_id(nombre_central1, part_est, cdgo, evnto, prttn, rstusers.Fields("nombre").Value.ToString & " - (" & ncntrlusuario & ")", fechita, hora, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", calificador, tipousuario, Nothing)
                                        Else
                                            hist_dat_id(nombre_central1, part_est, cdgo, evnto, prttn, rstusers.Fields("nombre").Value.ToString & " - (" & ncntrlusuario & ")", fechita, hora, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", calificador, tipousuario, Nothing)
                                        End If
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Pasada Cierre - Cierre_CID")
                                End Try
                                Try
                                    varios_cierre(nombre_central1, part_est, fechita, hora)
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Varios Cierre - Cierre_CID")
                                End Try
                            End If
                            ' The camera-check recordset is closed before the jump below, because
                            ' the code after no_revisa closes only rstusers.
                            rscamara.Close()
                            'Llamado a grupos de usuarios por whatsapp y sms
                            Dim array_grupo_m4 As String() = {nombre_central1, fechita, hora, evnto, prttn, cdgo, _
                                                              rstusers.Fields("nombre").Value.ToString & " - (" & ncntrlusuario & ")", _
                                                              part_est, ncntrlusuario, "", "", array_usuarios_m4(0), array_usuarios_m4(1), array_usuarios_m4(2), Nothing}
                            ' thread_sms_whats is a shared field, so every call overwrites it with
                            ' the newest thread. The 15-element array holds the user name and
                            ' control number in slot 6, and it is handed to
                            ' verifica_group_sms_mail_notify as the thread argument.
                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(array_grupo_m4)
                            ' Skipping to no_revisa bypasses the account-level recording, so an
                            ' event from a matched user is recorded and notified only once.
                            GoTo no_revisa
                        End If
                        ' The cursor advances only for rows that did not match; a matching row
                        ' leaves the loop through the GoTo.
                        rstusers.MoveNext()
                    Loop
                End If
            Catch ex As Exception
                Err.Clear()
                ' An error in the per-user section is logged, and execution then falls through to
                ' the account-level recording. A loop failure therefore still produces an entry
                ' based on the description.
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - codigo_SIA_CI_m4 - " & nombre_central1 & " - " & fechita & _
                           " num_part: " & part_est & " codigo: " & cdgo & " particion:" & hora & " descrip: " & dscrpcn)
            End Try
            ' Reached when no user matched, when the per-user conditions failed, or when the loop
            ' threw. The deshabilita_est check repeats, but the description field now uses dscrpcn
            ' instead of a user name.
            rscamara = New ADODB.Recordset
            abre_consulta(rscamara, "select * from deshabilita_est where numero = ?", ncntrl)
            If rscamara.EOF Then
                Try
                    If pasada_cierre(nombre_central1, part_est) = True Then
                        If idioma = "English" Then
                            ' Same late-closing substitution as in the per-user path, with the
                            ' description taking the place of the user name, for example "door -
                            ' (12)".
                            array_temp_dat_id_m4(nombre_central1, fechita, hora, "CLOSING TIME PAST", prttn, cdgo & " - (" & tipo_evnto & ")", dscrpcn & " - (" & ncntrlusuario & ")", part_est, ncntrl, "C", medio, calificador, tipousuario, "", Nothing)
                        Else
                            array_temp_dat_id_m4(nombre_central1, fechita, hora, "CIERRE PASADO DE HORARIO", prttn, cdgo & " - (" & tipo_evnto & ")", dscrpcn & " - (" & ncntrlusuario & ")", part_est, ncntrl, "C", medio, calificador, tipousuario, "", Nothing)
                        End If
                    Else
                        array_temp_dat_id_m4(nombre_central1, fechita, hora, evnto, prttn, cdgo & " - (" & tipo_evnto & ")", dscrpcn & " - (" & ncntrlusuario & ")", part_est, ncntrl, "C", medio, calificador, tipousuario, "", Nothing)
                    End If
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Pasada Cierre - Cierre_CID - " & nombre_central1 & " - " & fechita & _
                               " num_part: " & part_est & " codigo: " & cdgo & " particion:" & hora & " descrip: " & dscrpcn)
                End Try
                Try
                    ' Runs whether or not the recording above succeeded, and its own errors are
                    ' logged separately.
                    varios_cierre(nombre_central1, part_est, fechita, hora)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Varios Cierre - Cierre_CID - " & nombre_central1 & " - " & fechita & _
                               " num_part: " & part_est & " codigo: " & cdgo & " particion:" & hora & " descrip: " & dscrpcn)
                End Try
            Else
                Try
                    If pasada_cierre(nombre_central1, part_est) = True Then
                        If idioma = "English" Then
                            ' The account-level version of the automatic-dispatch history entry,
                            ' stamped with the current local time and date.
                            hist_dat_id(nombre_central1, part_est, cdgo, "CLOSING TIME PAST", prttn, dscrpcn & " - (" & ncntrlusuario & ")", fechita, hora, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", calificador, tipousuario, Nothing)
                        Else
                            hist_dat_id(nombre_central1, part_est, cdgo, "CIERRE PASADO DE HORARIO", prttn, dscrpcn & " - (" & ncntrlusuario & ")", fechita, hora, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", calificador, tipousuario, Nothing)
                        End If
                    Else
                        If idioma = "English" Then
                            hist_dat_id(nombre_central1, part_est, cdgo, evnto, prttn, dscrpcn & " - (" & ncntrlusuario & ")", fechita, hora, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", calificador, tipousuario, Nothing)
                        Else
                            hist_dat_id(nombre_central1, part_est, cdgo, evnto, prttn, dscrpcn & " - (" & ncntrlusuario & ")", fechita, hora, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", calificador, tipousuario, Nothing)
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Pasada Cierre - Cierre_CID - " & nombre_central1 & " - " & fechita & _
                               " num_part: " & part_est & " codigo: " & cdgo & " particion:" & hora & " descrip: " & dscrpcn)
                End Try
                Try
                    varios_cierre(nombre_central1, part_est, fechita, hora)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Varios Cierre - Cierre_CID - " & nombre_central1 & " - " & fechita & _
                               " num_part: " & part_est & " codigo: " & cdgo & " particion:" & hora & " descrip: " & dscrpcn)
                End Try
            End If
            'Llamado a grupos de usuarios por whatsapp y sms
            rscamara.Close()
            ' Account-level notification. Slot 6 carries the event description and control number
            ' instead of a user name, and all other positions match the per-user array.
            Dim array_grupo_cuenta_m4 As String() = {nombre_central1, fechita, hora, evnto, prttn, cdgo, _
                                                     dscrpcn & " - (" & ncntrlusuario & ")", _
                                                     part_est, ncntrlusuario, "", "", array_usuarios_m4(0), array_usuarios_m4(1), array_usuarios_m4(2), Nothing}
            ' This again replaces the thread_sms_whats reference. The notification runs on its own
            ' thread, so the method does not wait for it.
            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_grupo_cuenta_m4)
        no_revisa:
            ' Both the fall-through path and the GoTo from a matched user end here, so the user
            ' recordset is closed on either route.
            rstusers.Close()
        Catch ex As Exception
            Err.Clear()
            ' On an outer failure, rstusers is closed only if it is still open (State above 0),
            ' and its filter is cleared first. The reference is then released.
            If Not rstusers Is Nothing Then
                If rstusers.State > 0 Then
                    rstusers.Filter = ""
                    rstusers.Close()
                End If
                rstusers = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.4 -  Cierre_CID - " & nombre_central1 & " - " & fechita & _
                       " num_part: " & part_est & " codigo: " & cdgo & " particion:" & hora & " descrip: " & dscrpcn)
            ' Besides the error log, the event code is written to the service event log so the
            ' failing call can be identified.
            eventlog_control.WriteEntry("Module2.4 - Cierre_CID " & cdgo)
        End Try
    End Sub

    ''' <summary>
    ''' The recordset is a reference type, so the caller's object is the one opened even though it
    ''' is passed ByVal. Each value becomes a positional wide-text input parameter, in the order of
    ''' the ? placeholders.
    ''' </summary>
    Private Sub abre_consulta(ByVal rs As ADODB.Recordset, ByVal consulta As String, ByVal ParamArray valores() As Object)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = consulta
        For Each valor As Object In valores
            Dim texto As String = Convert.ToString(valor)
            ' The parameter size is the text length with a floor of 1. For example, "ABC" gets
            ' size 3, and an empty value or Nothing (which Convert.ToString turns into "") gets
            ' size 1, so the size is never zero.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(texto)), texto))
        Next
        ' Callers only read fields and test EOF, so the cursor is opened dynamic and read-only.
        rs.CursorType = ADODB.CursorTypeEnum.adOpenDynamic
        rs.LockType = ADODB.LockTypeEnum.adLockReadOnly
        rs.Open(cmd)
    End Sub

End Module
