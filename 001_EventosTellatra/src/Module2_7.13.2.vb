' Handles an opening event for one account and partition: it looks for a matching user among that
' account's usuarios rows, then writes one history entry, runs varios_apertura and starts a
' background notification thread. Each path classifies the event by calling fuera_apert first and
' pasada_apert second; if neither returns True, it uses the event's own label, with English or
' Spanish text chosen by idioma. The matched path shows the row's nombre. When the lookup is
' skipped, finds no match, or fails before writing, the same steps run with the event's zone-user
' text instead. The registrado_ap_nt_m7 flag and the fn label keep the entry from being written
' twice. Errors raised inside the Try blocks are logged through errors_log and not rethrown.
Partial Module Module2_7

    Private Sub apertura_NT(ByVal array_apertura_m7_nt_m7_m7 As Object())
        'se recibe el arreglo de parametros con fecha y hora real
        Dim cuenta_m7_nt_m7, num_part_apert_nt_m7, codigo_SIA_ap_nt_m7, usr_nt_m7, m7_m7, descrip_apert_nt_m7, zona_usr_nt_m7, zona_apert_nt_m7, particion_apert_nt_m7, usr_m7_nt_m7, img_zn_area_m7, img_zn_usr_m7, ss_usr_m7_nt, s_ss_usr_m7_nt, area_m7_nt_m7 As Object
        ' The input array is read by position, from 0 to 14. These reads come before the Try, so
        ' an array with fewer than 15 elements throws an exception that reaches the caller instead
        ' of being logged.
        cuenta_m7_nt_m7 = array_apertura_m7_nt_m7_m7(0) : num_part_apert_nt_m7 = array_apertura_m7_nt_m7_m7(1) : codigo_SIA_ap_nt_m7 = array_apertura_m7_nt_m7_m7(2) : usr_nt_m7 = array_apertura_m7_nt_m7_m7(3) : m7_m7 = array_apertura_m7_nt_m7_m7(4) : descrip_apert_nt_m7 = array_apertura_m7_nt_m7_m7(5) : zona_usr_nt_m7 = array_apertura_m7_nt_m7_m7(6) : zona_apert_nt_m7 = array_apertura_m7_nt_m7_m7(7)
        particion_apert_nt_m7 = array_apertura_m7_nt_m7_m7(8) : usr_m7_nt_m7 = array_apertura_m7_nt_m7_m7(9) : img_zn_area_m7 = array_apertura_m7_nt_m7_m7(10) : img_zn_usr_m7 = array_apertura_m7_nt_m7_m7(11) : ss_usr_m7_nt = array_apertura_m7_nt_m7_m7(12) : s_ss_usr_m7_nt = array_apertura_m7_nt_m7_m7(13) : area_m7_nt_m7 = array_apertura_m7_nt_m7_m7(14)

        Dim rt_apert_nt_m7_nt_m7 As New ADODB.Recordset
        Dim registrado_ap_nt_m7 As Boolean = False
        Dim rta_misc() As String
        ' ReDim with bound 3 gives four slots, 0 to 3. Only slots 0 to 2 are set to empty strings,
        ' and only those three are passed on, as elements 11 to 13 of every notification argument
        ' array.
        ReDim rta_misc(3)
        rta_misc(0) = ""
        rta_misc(1) = ""
        rta_misc(2) = ""
        Try
            ' Filtramos los Usuarios segun el Módulo que envia el evento (como seguridad extra ademas de las MST, PART, ZONE)
            If Val(usr_nt_m7) = 0 And area_m7_nt_m7 > 0 Then
                usr_nt_m7 = area_m7_nt_m7
            End If

            ' Single quotes are doubled so a value containing an apostrophe stays inside its SQL
            ' literal, and concatenating with "" turns a Nothing field into an empty string. The
            ' cursor is read-only because the rows are only scanned.
            rt_apert_nt_m7_nt_m7.Open("select * from usuarios where cuenta_mst = '" & Replace(cuenta_m7_nt_m7 & "", "'", "''") & "' and num_part = '" & Replace(num_part_apert_nt_m7 & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly) 'adOpenDynamic, adLockReadOnly
            '------------------------------------------------------------------------------------------------------------------------------------------
            Try
                ' A sub-user value of three or more characters skips the user lookup entirely, and
                ' the event goes straight to the zone-text block below. Nothing and empty values
                ' count as shorter than three characters.
                If Len(s_ss_usr_m7_nt) < 3 Then
                    ' If verifica_evento returns anything other than True for this code and label,
                    ' no rows are scanned and the zone-text block records the event.
                    If verifica_evento(codigo_SIA_ap_nt_m7, m7_m7) = True Then
                        ' Rows are scanned in recordset order, and the first one for which
                        ' us_zn1_id returns True is used. An empty recordset, or one with no
                        ' match, ends the loop at EOF and falls through to the zone-text block.
                        While rt_apert_nt_m7_nt_m7.EOF <> True
                            If us_zn1_id((rt_apert_nt_m7_nt_m7.Fields("usr").Value).ToString, usr_nt_m7) = True Then
                                ' fuera_apert is tested before pasada_apert, so an event that
                                ' satisfies both is recorded as after hours. This branch puts the
                                ' fixed value "2" where the other branches put the event
                                ' description.
                                If (fuera_apert(cuenta_m7_nt_m7, num_part_apert_nt_m7)) = True Then
                                    ' Any idioma value other than exactly "English" selects the
                                    ' Spanish labels.
                                    If idioma = "English" Then
                                        ' The history array has 14 elements: account, partition
                                        ' number, code, label, description, display name, zone,
                                        ' partition, time, date, dispatch text, zone-user image,
                                        ' sub-user and Nothing. The display name is the row's
                                        ' nombre followed by the user in parentheses, for example
                                        ' "Recepción - (3)". Time and date come from the clock
                                        ' when the event is processed, formatted as HH:mm:ss and
                                        ' dd/MM/yyyy.
                                        hist_dat_id({cuenta_m7_nt_m7, num_part_apert_nt_m7, codigo_SIA_ap_nt_m7, "OPENING AFTER HOURS", "2", (rt_apert_nt_m7_nt_m7.Fields("nombre").Value).ToString & " - (" & usr_nt_m7 & ")", zona_apert_nt_m7, particion_apert_nt_m7, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", img_zn_usr_m7, ss_usr_m7_nt, Nothing})
                                    Else
                                        hist_dat_id({cuenta_m7_nt_m7, num_part_apert_nt_m7, codigo_SIA_ap_nt_m7, "APERTURA FUERA DE HORARIO", "2", (rt_apert_nt_m7_nt_m7.Fields("nombre").Value).ToString & " - (" & usr_nt_m7 & ")", zona_apert_nt_m7, particion_apert_nt_m7, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", img_zn_usr_m7, ss_usr_m7_nt, Nothing})
                                    End If
                                    ' The flag is set right after the history write. If
                                    ' varios_apertura or the thread start throws, the catch then
                                    ' jumps to fn instead of running the zone-text block, which
                                    ' would write a second history entry.
                                    registrado_ap_nt_m7 = True
                                    ' varios_apertura always runs after hist_dat_id and before the
                                    ' notification thread, on every path.
                                    varios_apertura(cuenta_m7_nt_m7, num_part_apert_nt_m7, zona_apert_nt_m7, particion_apert_nt_m7)

                                    If idioma = "English" Then
                                        ' The thread is started and never joined, so apertura_NT
                                        ' can return while notifications are still being sent. The
                                        ' shared thread_sms_whats field is overwritten on each
                                        ' call.
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        ' The notification array uses a different order from the
                                        ' history array: account, zone, partition, label,
                                        ' description, code, display name, partition number, user,
                                        ' two empty strings, the three rta_misc slots, and
                                        ' Nothing.
                                        thread_sms_whats.Start(New String() {cuenta_m7_nt_m7, zona_apert_nt_m7, particion_apert_nt_m7, "OPENING AFTER HOURS", "2", codigo_SIA_ap_nt_m7, (rt_apert_nt_m7_nt_m7.Fields("nombre").Value).ToString & " - (" & usr_nt_m7 & ")", num_part_apert_nt_m7, usr_nt_m7, "", "", rta_misc(0), rta_misc(1), rta_misc(2), Nothing})
                                    Else
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta_m7_nt_m7, zona_apert_nt_m7, particion_apert_nt_m7, "APERTURA FUERA DE HORARIO", "2", codigo_SIA_ap_nt_m7, (rt_apert_nt_m7_nt_m7.Fields("nombre").Value).ToString & " - (" & usr_nt_m7 & ")", num_part_apert_nt_m7, usr_nt_m7, "", "", rta_misc(0), rta_misc(1), rta_misc(2), Nothing})
                                    End If
                                ElseIf (pasada_apert(cuenta_m7_nt_m7, num_part_apert_nt_m7)) = True Then
                                    If idioma = "English" Then
                                        hist_dat_id({cuenta_m7_nt_m7, num_part_apert_nt_m7, codigo_SIA_ap_nt_m7, "OPENING HOURS LAST", descrip_apert_nt_m7, (rt_apert_nt_m7_nt_m7.Fields("nombre").Value).ToString & " - (" & usr_nt_m7 & ")", zona_apert_nt_m7, particion_apert_nt_m7, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", img_zn_usr_m7, ss_usr_m7_nt, Nothing})
                                    Else
                                        hist_dat_id({cuenta_m7_nt_m7, num_part_apert_nt_m7, codigo_SIA_ap_nt_m7, "APERTURA PASADA DE HORARIO", descrip_apert_nt_m7, (rt_apert_nt_m7_nt_m7.Fields("nombre").Value).ToString & " - (" & usr_nt_m7 & ")", zona_apert_nt_m7, particion_apert_nt_m7, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", img_zn_usr_m7, ss_usr_m7_nt, Nothing})
                                    End If
                                    registrado_ap_nt_m7 = True
                                    varios_apertura(cuenta_m7_nt_m7, num_part_apert_nt_m7, zona_apert_nt_m7, particion_apert_nt_m7)

                                    If idioma = "English" Then
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta_m7_nt_m7, zona_apert_nt_m7, particion_apert_nt_m7, "OPENING HOURS LAST", descrip_apert_nt_m7, codigo_SIA_ap_nt_m7, (rt_apert_nt_m7_nt_m7.Fields("nombre").Value).ToString & " - (" & usr_nt_m7 & ")", num_part_apert_nt_m7, usr_nt_m7, "", "", rta_misc(0), rta_misc(1), rta_misc(2), Nothing})
                                    Else
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta_m7_nt_m7, zona_apert_nt_m7, particion_apert_nt_m7, "APERTURA PASADA DE HORARIO", descrip_apert_nt_m7, codigo_SIA_ap_nt_m7, (rt_apert_nt_m7_nt_m7.Fields("nombre").Value).ToString & " - (" & usr_nt_m7 & ")", num_part_apert_nt_m7, usr_nt_m7, "", "", rta_misc(0), rta_misc(1), rta_misc(2), Nothing})
                                    End If
                                Else
                                    ' When neither schedule check returns True, the event's
                                    ' incoming label is recorded unchanged. In that case the two
                                    ' languages differ only in the dispatch text.
                                    If idioma = "English" Then
                                        hist_dat_id({cuenta_m7_nt_m7, num_part_apert_nt_m7, codigo_SIA_ap_nt_m7, m7_m7, descrip_apert_nt_m7, (rt_apert_nt_m7_nt_m7.Fields("nombre").Value).ToString & " - (" & usr_nt_m7 & ")", zona_apert_nt_m7, particion_apert_nt_m7, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", img_zn_usr_m7, ss_usr_m7_nt, Nothing})
                                    Else
                                        hist_dat_id({cuenta_m7_nt_m7, num_part_apert_nt_m7, codigo_SIA_ap_nt_m7, m7_m7, descrip_apert_nt_m7, (rt_apert_nt_m7_nt_m7.Fields("nombre").Value).ToString & " - (" & usr_nt_m7 & ")", zona_apert_nt_m7, particion_apert_nt_m7, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", img_zn_usr_m7, ss_usr_m7_nt, Nothing})
                                    End If
                                    registrado_ap_nt_m7 = True
                                    varios_apertura(cuenta_m7_nt_m7, num_part_apert_nt_m7, zona_apert_nt_m7, particion_apert_nt_m7)

                                    ' Because no fixed label is involved, this notification needs
                                    ' no language split.
                                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String() {cuenta_m7_nt_m7, zona_apert_nt_m7, particion_apert_nt_m7, m7_m7, descrip_apert_nt_m7, codigo_SIA_ap_nt_m7, (rt_apert_nt_m7_nt_m7.Fields("nombre").Value).ToString & " - (" & usr_nt_m7 & ")", num_part_apert_nt_m7, usr_nt_m7, "", "", rta_misc(0), rta_misc(1), rta_misc(2), Nothing})
                                End If
                                ' Jumping to fn skips the zone-text block, so a matched event is
                                ' recorded only once.
                                GoTo fn
                            End If
                            ' The cursor advances only for rows that did not match, because a
                            ' match leaves the loop through the GoTo above.
                            rt_apert_nt_m7_nt_m7.MoveNext()
                        End While
                    End If
                End If
            Catch ex As Exception
                ' Errors in the lookup are logged and swallowed. Control then reaches the fallback
                ' block, unless the failure came after the history entry was written.
                Err.Clear()
                ' The "codigo_SIA_ap_nt_m7" tag in the message marks a failure in the user lookup
                ' stage, as distinct from the "Fuera Apert" stage and the outer handler.
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - AperturaNT - " & "codigo_SIA_ap_nt_m7 - " & cuenta_m7_nt_m7 & " - " & zona_apert_nt_m7 & " num_part: " & num_part_apert_nt_m7 & " codigo: " & codigo_SIA_ap_nt_m7 & " particion:" & particion_apert_nt_m7 & " descrip: " & zona_usr_nt_m7)
                ' Without this jump, an exception thrown after the history write would let the
                ' zone-text block record the same event a second time.
                If registrado_ap_nt_m7 Then GoTo fn
            End Try
            '------------------------------------------------------------------------------------------------------------------------------------------
            Try
                ' The fallback runs when the lookup was skipped, the event failed verify_evento,
                ' no user row matched, or the lookup threw before the history entry was written.
                ' The name shown is the zone-user text from the event.
                If (fuera_apert(cuenta_m7_nt_m7, num_part_apert_nt_m7)) = True Then
                    If idioma = "English" Then
                        hist_dat_id({cuenta_m7_nt_m7, num_part_apert_nt_m7, codigo_SIA_ap_nt_m7, "OPENING AFTER HOURS", "2", zona_usr_nt_m7 & " - (" & usr_nt_m7 & ")", zona_apert_nt_m7, particion_apert_nt_m7, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", img_zn_usr_m7, ss_usr_m7_nt, Nothing})
                    Else
                        hist_dat_id({cuenta_m7_nt_m7, num_part_apert_nt_m7, codigo_SIA_ap_nt_m7, "APERTURA FUERA DE HORARIO", "2", zona_usr_nt_m7 & " - (" & usr_nt_m7 & ")", zona_apert_nt_m7, particion_apert_nt_m7, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", img_zn_usr_m7, ss_usr_m7_nt, Nothing})
                    End If
                    ' The flag is not set here because nothing after this block reads it.
                    varios_apertura(cuenta_m7_nt_m7, num_part_apert_nt_m7, zona_apert_nt_m7, particion_apert_nt_m7)

                    If idioma = "English" Then
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta_m7_nt_m7, zona_apert_nt_m7, particion_apert_nt_m7, "OPENING AFTER HOURS", "2", codigo_SIA_ap_nt_m7, zona_usr_nt_m7 & " - (" & usr_nt_m7 & ")", num_part_apert_nt_m7, usr_nt_m7, "", "", rta_misc(0), rta_misc(1), rta_misc(2), Nothing})
                    Else
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta_m7_nt_m7, zona_apert_nt_m7, particion_apert_nt_m7, "APERTURA FUERA DE HORARIO", "2", codigo_SIA_ap_nt_m7, zona_usr_nt_m7 & " - (" & usr_nt_m7 & ")", num_part_apert_nt_m7, usr_nt_m7, "", "", rta_misc(0), rta_misc(1), rta_misc(2), Nothing})
                    End If
                ElseIf (pasada_apert(cuenta_m7_nt_m7, num_part_apert_nt_m7)) = True Then
                    If idioma = "English" Then
                        hist_dat_id({cuenta_m7_nt_m7, num_part_apert_nt_m7, codigo_SIA_ap_nt_m7, "OPENING HOURS LAST", descrip_apert_nt_m7, zona_usr_nt_m7 & " - (" & usr_nt_m7 & ")", zona_apert_nt_m7, particion_apert_nt_m7, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", img_zn_usr_m7, ss_usr_m7_nt, Nothing})
                    Else
                        hist_dat_id({cuenta_m7_nt_m7, num_part_apert_nt_m7, codigo_SIA_ap_nt_m7, "APERTURA PASADA DE HORARIO", descrip_apert_nt_m7, zona_usr_nt_m7 & " - (" & usr_nt_m7 & ")", zona_apert_nt_m7, particion_apert_nt_m7, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", img_zn_usr_m7, ss_usr_m7_nt, Nothing})
                    End If
                    varios_apertura(cuenta_m7_nt_m7, num_part_apert_nt_m7, zona_apert_nt_m7, particion_apert_nt_m7)

                    If idioma = "English" Then
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta_m7_nt_m7, zona_apert_nt_m7, particion_apert_nt_m7, "OPENING HOURS LAST", descrip_apert_nt_m7, codigo_SIA_ap_nt_m7, zona_usr_nt_m7 & " - (" & usr_nt_m7 & ")", num_part_apert_nt_m7, usr_nt_m7, "", "", rta_misc(0), rta_misc(1), rta_misc(2), Nothing})
                    Else
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta_m7_nt_m7, zona_apert_nt_m7, particion_apert_nt_m7, "APERTURA PASADA DE HORARIO", descrip_apert_nt_m7, codigo_SIA_ap_nt_m7, zona_usr_nt_m7 & " - (" & usr_nt_m7 & ")", num_part_apert_nt_m7, usr_nt_m7, "", "", rta_misc(0), rta_misc(1), rta_misc(2), Nothing})
                    End If
                Else
                    ' The incoming label is recorded unchanged, so only the dispatch text depends
                    ' on the language.
                    If idioma = "English" Then
                        hist_dat_id({cuenta_m7_nt_m7, num_part_apert_nt_m7, codigo_SIA_ap_nt_m7, m7_m7, descrip_apert_nt_m7, zona_usr_nt_m7 & " - (" & usr_nt_m7 & ")", zona_apert_nt_m7, particion_apert_nt_m7, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", img_zn_usr_m7, ss_usr_m7_nt, Nothing})
                    Else
                        hist_dat_id({cuenta_m7_nt_m7, num_part_apert_nt_m7, codigo_SIA_ap_nt_m7, m7_m7, descrip_apert_nt_m7, zona_usr_nt_m7 & " - (" & usr_nt_m7 & ")", zona_apert_nt_m7, particion_apert_nt_m7, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", img_zn_usr_m7, ss_usr_m7_nt, Nothing})
                    End If
                    varios_apertura(cuenta_m7_nt_m7, num_part_apert_nt_m7, zona_apert_nt_m7, particion_apert_nt_m7)

                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(New String() {cuenta_m7_nt_m7, zona_apert_nt_m7, particion_apert_nt_m7, m7_m7, descrip_apert_nt_m7, codigo_SIA_ap_nt_m7, zona_usr_nt_m7 & " - (" & usr_nt_m7 & ")", num_part_apert_nt_m7, usr_nt_m7, "", "", rta_misc(0), rta_misc(1), rta_misc(2), Nothing})
                End If
            Catch ex As Exception
                ' A failure in the zone-text block is logged and not retried, and control
                ' continues to fn. If the failure comes after the history write, the entry may be
                ' left without its varios_apertura step or notification.
                Err.Clear()
                ' The "Fuera Apert" tag marks failures in the zone-text stage.
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - AperturaNT - " & "Fuera Apert " & cuenta_m7_nt_m7 & " - " & zona_apert_nt_m7 & " num_part: " & num_part_apert_nt_m7 & " codigo: " & codigo_SIA_ap_nt_m7 & " particion:" & particion_apert_nt_m7 & " descrip: " & zona_usr_nt_m7)
            End Try
fn:
            ' Only the normal path reaches this Close. A failure in Open, or anywhere outside the
            ' inner handlers, is handled by the outer catch instead.
            rt_apert_nt_m7_nt_m7.Close()

        Catch exc As Exception
            Err.Clear()
            ' State is tested before closing because a recordset that never opened, for example
            ' when the query failed, is still in the closed state. Calling Close on it would throw
            ' inside the handler.
            If rt_apert_nt_m7_nt_m7 IsNot Nothing Then
                If rt_apert_nt_m7_nt_m7.State > 0 Then
                    ' The filter is cleared before the recordset is closed, and the variable is
                    ' then set to Nothing.
                    rt_apert_nt_m7_nt_m7.Filter = ""
                    rt_apert_nt_m7_nt_m7.Close()
                End If
                rt_apert_nt_m7_nt_m7 = Nothing
            End If
            ' This message has no stage tag, which separates failures outside the two inner
            ' stages, such as the query itself, from the tagged ones.
            errors_log(exc.Message, "Servicio Eventos - Module2.7 - AperturaNT - " & cuenta_m7_nt_m7 & " - " & zona_apert_nt_m7 & " num_part: " & num_part_apert_nt_m7 & " codigo: " & codigo_SIA_ap_nt_m7 & " particion:" & particion_apert_nt_m7 & " descrip: " & zona_usr_nt_m7)
        End Try
    End Sub

End Module
