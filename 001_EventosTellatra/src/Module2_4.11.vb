Partial Module Module2_4
    ''' <summary>
    ''' Handles one panel opening event passed as a 15-slot object array, records it in history and
    ''' starts a background SMS/mail notification. It first reads the users rows for the account and
    ''' partition. When the event reference is short and verifica_evento accepts the code and zone,
    ''' it looks for the row whose usr matches the opening user and labels the event with that row's
    ''' nombre. If no row matches, the lookup is skipped or it throws, a second block records the
    ''' same event labelled with the event description instead. In both blocks fuera_apert is
    ''' checked before pasada_apert, so an after-hours result wins over a past-schedule one. Each
    ''' path calls hist_dat_id, then varios_apertura, then starts verifica_group_sms_mail_notify on
    ''' a new thread.
    ''' </summary>
    Friend Sub apertura_NT(
                            array_apertura_m4_nt_m4_m4 As Object())
        ' The slots are read by position, so a caller must fill all 15 in this order; slot 14 only
        ' serves as a fallback for the opening user in slot 3.
        Dim cuenta_SIA_ap_nt_m4 = array_apertura_m4_nt_m4_m4(0)
        Dim num_part_ap_nt_m4 = array_apertura_m4_nt_m4_m4(1)
        Dim codigo_SIA_ap_nt_m4 = array_apertura_m4_nt_m4_m4(2)
        Dim ust_abr_ap_nt_rc = array_apertura_m4_nt_m4_m4(3)
        Dim zn_ap_nt_m4 = array_apertura_m4_nt_m4_m4(4)
        Dim part_abr_ap_se_m4 = array_apertura_m4_nt_m4_m4(5)
        Dim desc_ev = array_apertura_m4_nt_m4_m4(6)
        Dim hora_ap_nt_m4 = array_apertura_m4_nt_m4_m4(7)
        Dim fecha_ap_nt_m4 = array_apertura_m4_nt_m4_m4(8)
        Dim sist_m4 = array_apertura_m4_nt_m4_m4(9)
        Dim grabacion_m4 = array_apertura_m4_nt_m4_m4(10)
        Dim id_tp_contacto = array_apertura_m4_nt_m4_m4(11)
        Dim id_contacto = array_apertura_m4_nt_m4_m4(12)
        Dim ref_ev = array_apertura_m4_nt_m4_m4(13)
        Dim part_usr_ap_nt_m4 = array_apertura_m4_nt_m4_m4(14)
        ' The recordset is opened once and closed either at cierre_ap_nt or in the outer handler.
        Dim rs1 As New ADODB.Recordset
        Dim registrado_ap_nt_m4 As Boolean = False
        ' Declared with upper bound 3, so it has four slots; only the first three are set, and
        ' they go into every notification array as empty action texts.
        Dim txt_act(3) As String
        txt_act(0) = ""
        txt_act(1) = ""
        txt_act(2) = ""

        Try
            ' A zero opening user falls back to the partition user. For example, slot 3 "0" or ""
            ' gives Val 0, and with slot 14 equal to 7 the user becomes 7 for the match, the
            ' labels and the notification.
            If ((Val(ust_abr_ap_nt_rc) = 0) And part_usr_ap_nt_m4 > 0) Then
                ust_abr_ap_nt_rc = part_usr_ap_nt_m4
            End If
            ' Both keys are turned into strings so they can be bound as wide-character parameters
            ' rather than joined into the SQL text.
            Dim cuenta_param As String = Convert.ToString(cuenta_SIA_ap_nt_m4)
            Dim num_part_param As String = Convert.ToString(num_part_ap_nt_m4)
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = dbs
            cmd.CommandText = "select * from usuarios where cuenta_mst = ? and num_part = ?"
            ' Math.Max keeps the declared parameter size at least 1, so an empty account or
            ' partition still yields a usable variable-length parameter.
            cmd.Parameters.Append(cmd.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta_param)), cuenta_param))
            cmd.Parameters.Append(cmd.CreateParameter("num_part", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(num_part_param)), num_part_param))
            ' The rows are only read here.
            rs1.Open(cmd, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Try
                ' Only events whose reference is shorter than three characters go through the user
                ' lookup. For example, "" or "12" enter it, while "ABC" goes straight to the
                ' description-labelled block below.
                If (Len(ref_ev) < 3) Then
                    ' When verifica_evento rejects the code and zone the loop is skipped, and the
                    ' event is still recorded by the second block.
                    If verifica_evento(codigo_SIA_ap_nt_m4, zn_ap_nt_m4) Then
                        ' Rows are tried in the order the query returns them, and the first one
                        ' that us_zn1_id accepts is the only one used.
                        Do While Not rs1.EOF
                            ' us_zn1_id is given this row's usr and the opening user resolved
                            ' above, after the partition-user fallback.
                            If us_zn1_id(rs1.Fields("usr").Value.ToString, ust_abr_ap_nt_rc) Then
                                ' The schedule checks take only account and partition, so the
                                ' result does not depend on which user opened.
                                If fuera_apert(cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4) Then
                                    If idioma = "English" Then
                                        ' The history row holds account, partition, code, title,
                                        ' the literal "2", the label "nombre - (user)", the
                                        ' panel's time and date, the processing time and date, the
                                        ' dispatch text, both contact ids and a trailing Nothing.
                                        ' With user 5 the label reads "<nombre> - (5)". Converting
                                        ' Now to UTC and back gives local time again, so the ninth
                                        ' and tenth values are the service's local clock time and
                                        ' date.
                                        hist_dat_id(New String() {cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4,
                                                      codigo_SIA_ap_nt_m4, "OPENING AFTER HOURS", "2", rs1.Fields("nombre").Value.ToString + " - (" & ust_abr_ap_nt_rc & ")", hora_ap_nt_m4, fecha_ap_nt_m4, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"),
                                             Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", id_tp_contacto, id_contacto, Nothing})
                                    Else
                                        hist_dat_id(New String() {cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4,
                                                       codigo_SIA_ap_nt_m4, "APERTURA FUERA DE HORARIO", "2", rs1.Fields("nombre").Value.ToString + " - (" & ust_abr_ap_nt_rc & ")", hora_ap_nt_m4, fecha_ap_nt_m4, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"),
                                              Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", id_tp_contacto, id_contacto, Nothing})
                                    End If
                                    registrado_ap_nt_m4 = True

                                    ' varios_apertura runs after the history write and before the
                                    ' notification thread in every branch, and it gets the panel's
                                    ' own time and date.
                                    varios_apertura(cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4, hora_ap_nt_m4, fecha_ap_nt_m4)
                                    If idioma = "English" Then
                                        ' The notification array orders its values differently
                                        ' from the history row: account, time, date, title, the
                                        ' "2" value, code, label, partition, user, two empty
                                        ' texts, the three txt_act texts and Nothing.
                                        Dim array_notify = New String() {cuenta_SIA_ap_nt_m4, hora_ap_nt_m4, fecha_ap_nt_m4, "OPENING AFTER HOURS", "2", codigo_SIA_ap_nt_m4, rs1.Fields("nombre").Value.ToString + " - (" & ust_abr_ap_nt_rc & ")", num_part_ap_nt_m4, ust_abr_ap_nt_rc, "", "",
                                   txt_act(0), txt_act(1), txt_act(2), Nothing}
                                        ' The thread is started without waiting for it.
                                        ' thread_sms_whats is overwritten on each call, so it only
                                        ' refers to the most recently started notification.
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(array_notify)
                                    Else
                                        Dim array_notify = New String() {cuenta_SIA_ap_nt_m4, hora_ap_nt_m4, fecha_ap_nt_m4, "APERTURA FUERA DE HORARIO", "2", codigo_SIA_ap_nt_m4, rs1.Fields("nombre").Value.ToString + " - (" & ust_abr_ap_nt_rc & ")", num_part_ap_nt_m4, ust_abr_ap_nt_rc, "", "",
                                   txt_act(0), txt_act(1), txt_act(2), Nothing}
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(array_notify)
                                    End If
                                Else
                                    ' Reached only when fuera_apert is false. Unlike the
                                    ' after-hours branch, the fifth value here is
                                    ' part_abr_ap_se_m4 rather than "2".
                                    If pasada_apert(cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4) Then
                                        If idioma = "English" Then
                                            hist_dat_id(New String() {cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4,
                                                       codigo_SIA_ap_nt_m4, "OPENING HOURS LAST", part_abr_ap_se_m4, rs1.Fields("nombre").Value.ToString + " - (" & ust_abr_ap_nt_rc & ")", hora_ap_nt_m4, fecha_ap_nt_m4, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"),
                                             Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", id_tp_contacto, id_contacto, Nothing})
                                        Else
                                            hist_dat_id(New String() {cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4,
                                                     codigo_SIA_ap_nt_m4, "APERTURA PASADA DE HORARIO", part_abr_ap_se_m4, rs1.Fields("nombre").Value.ToString + " - (" & ust_abr_ap_nt_rc & ")", hora_ap_nt_m4, fecha_ap_nt_m4, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"),
                                              Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", id_tp_contacto, id_contacto, Nothing})
                                        End If
                                        registrado_ap_nt_m4 = True

                                        varios_apertura(cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4, hora_ap_nt_m4, fecha_ap_nt_m4)
                                        If idioma = "English" Then
                                            Dim array_notify = New String() {cuenta_SIA_ap_nt_m4, hora_ap_nt_m4, fecha_ap_nt_m4, "OPENING HOURS LAST", part_abr_ap_se_m4, codigo_SIA_ap_nt_m4, rs1.Fields("nombre").Value.ToString + " - (" & ust_abr_ap_nt_rc & ")", num_part_ap_nt_m4, ust_abr_ap_nt_rc, "", "",
                                     txt_act(0), txt_act(1), txt_act(2), Nothing}
                                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(array_notify)
                                        Else
                                            Dim array_notify = New String() {cuenta_SIA_ap_nt_m4, hora_ap_nt_m4, fecha_ap_nt_m4, "APERTURA PASADA DE HORARIO", part_abr_ap_se_m4, codigo_SIA_ap_nt_m4, rs1.Fields("nombre").Value.ToString + " - (" & ust_abr_ap_nt_rc & ")", num_part_ap_nt_m4, ust_abr_ap_nt_rc, "", "",
                                     txt_act(0), txt_act(1), txt_act(2), Nothing}
                                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(array_notify)
                                        End If
                                    Else
                                        ' Neither schedule check fired, so this is a regular
                                        ' opening: the title is the zone value itself, and only
                                        ' the dispatch text differs by language.
                                        If idioma = "English" Then
                                            hist_dat_id(New String() {cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4,
                                                       codigo_SIA_ap_nt_m4, zn_ap_nt_m4, part_abr_ap_se_m4, rs1.Fields("nombre").Value.ToString + " - (" & ust_abr_ap_nt_rc & ")", hora_ap_nt_m4, fecha_ap_nt_m4, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"),
                                             Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", id_tp_contacto, id_contacto, Nothing})
                                        Else
                                            hist_dat_id(New String() {cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4,
                                                    codigo_SIA_ap_nt_m4, zn_ap_nt_m4, part_abr_ap_se_m4, rs1.Fields("nombre").Value.ToString + " - (" & ust_abr_ap_nt_rc & ")", hora_ap_nt_m4, fecha_ap_nt_m4, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"),
                                             Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", id_tp_contacto, id_contacto, Nothing})
                                        End If
                                        registrado_ap_nt_m4 = True

                                        varios_apertura(cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4, hora_ap_nt_m4, fecha_ap_nt_m4)
                                        ' The notification array is the same for both languages
                                        ' here because its title is the zone, not a translated
                                        ' text.
                                        Dim array_notify = New String() {cuenta_SIA_ap_nt_m4, hora_ap_nt_m4, fecha_ap_nt_m4, zn_ap_nt_m4, part_abr_ap_se_m4, codigo_SIA_ap_nt_m4, rs1.Fields("nombre").Value.ToString + " - (" & ust_abr_ap_nt_rc & ")", num_part_ap_nt_m4, ust_abr_ap_nt_rc, "", "",
                                 txt_act(0), txt_act(1), txt_act(2), Nothing}

                                        ' As in the other branches, this thread is not joined; the
                                        ' method goes on to close the recordset while the
                                        ' notification may still be running.
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(array_notify)

                                    End If
                                End If
                                ' Jumping to the label skips the rest of the loop and the whole
                                ' description-labelled block, so a matched user produces exactly
                                ' one history row and one notification.
                                GoTo cierre_ap_nt
                            End If

                            ' Only reached when this row's user did not match; after the last row
                            ' EOF ends the loop and control falls to the second block.
                            rs1.MoveNext()
                        Loop
                    End If
                End If

            Catch exc As Exception
                ' The exception is logged, and unless the history row was already written,
                ' execution then falls through to the second block, so the event is still recorded
                ' with desc_ev as its label.
                Err.Clear()
                errors_log(exc.Message, "Servicio Eventos - Module2.4 - AperturaNT - codigo_SIA_ap_nt_m4 - " & cuenta_SIA_ap_nt_m4 & " - " & hora_ap_nt_m4 & " num_part: " & num_part_ap_nt_m4 & " codigo: " & codigo_SIA_ap_nt_m4 & " particion:" & fecha_ap_nt_m4 & " descrip: " & desc_ev)
                If registrado_ap_nt_m4 Then GoTo cierre_ap_nt
            End Try
            ' This block runs when no user matched, the reference had three or more characters,
            ' verifica_evento refused the event, or the block above threw before writing the
            ' history row. It repeats the same three-way choice but labels the event with
            ' desc_ev.
            Try
                If fuera_apert(cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4) Then
                    If idioma = "English" Then
                        ' The label is desc_ev followed by the user in parentheses, so a
                        ' description with user 7 gives "<desc_ev> - (7)"; the remaining history
                        ' values match the user-labelled path.
                        hist_dat_id(New String() {cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4,
                                       codigo_SIA_ap_nt_m4, "OPENING AFTER HOURS", "2", desc_ev & " - (" & ust_abr_ap_nt_rc & ")", hora_ap_nt_m4, fecha_ap_nt_m4, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"),
                                   Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", id_tp_contacto, id_contacto, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4,
                                       codigo_SIA_ap_nt_m4, "APERTURA FUERA DE HORARIO", "2", desc_ev & " - (" & ust_abr_ap_nt_rc & ")", hora_ap_nt_m4, fecha_ap_nt_m4, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"),
                                   Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", id_tp_contacto, id_contacto, Nothing})
                    End If

                    ' The call order is the same as in the first block: history write, then
                    ' varios_apertura, then the notification thread.
                    varios_apertura(cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4, hora_ap_nt_m4, fecha_ap_nt_m4)
                    If idioma = "English" Then
                        Dim array_notify = New String() {cuenta_SIA_ap_nt_m4, hora_ap_nt_m4, fecha_ap_nt_m4, "OPENING AFTER HOURS", "2", codigo_SIA_ap_nt_m4, desc_ev & " - (" & ust_abr_ap_nt_rc & ")", num_part_ap_nt_m4, ust_abr_ap_nt_rc, "", "",
                                   txt_act(0), txt_act(1), txt_act(2), Nothing}
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(array_notify)
                    Else
                        Dim array_notify = New String() {cuenta_SIA_ap_nt_m4, hora_ap_nt_m4, fecha_ap_nt_m4, "APERTURA FUERA DE HORARIO", "2", codigo_SIA_ap_nt_m4, desc_ev & " - (" & ust_abr_ap_nt_rc & ")", num_part_ap_nt_m4, ust_abr_ap_nt_rc, "", "",
                                   txt_act(0), txt_act(1), txt_act(2), Nothing}
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(array_notify)
                    End If
                Else
                    ' Reached only when fuera_apert is false; the fifth value again becomes
                    ' part_abr_ap_se_m4.
                    If pasada_apert(cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4) Then
                        If idioma = "English" Then
                            hist_dat_id(New String() {cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4,
                                       codigo_SIA_ap_nt_m4, "OPENING HOURS LAST", part_abr_ap_se_m4, desc_ev & " - (" & ust_abr_ap_nt_rc & ")", hora_ap_nt_m4, fecha_ap_nt_m4, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"),
                                   Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", id_tp_contacto, id_contacto, Nothing})
                        Else
                            hist_dat_id(New String() {cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4,
                                       codigo_SIA_ap_nt_m4, "APERTURA PASADA DE HORARIO", part_abr_ap_se_m4, desc_ev & " - (" & ust_abr_ap_nt_rc & ")", hora_ap_nt_m4, fecha_ap_nt_m4, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"),
                                   Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", id_tp_contacto, id_contacto, Nothing})
                        End If

                        varios_apertura(cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4, hora_ap_nt_m4, fecha_ap_nt_m4)
                        If idioma = "English" Then
                            Dim array_notify = New String() {cuenta_SIA_ap_nt_m4, hora_ap_nt_m4, fecha_ap_nt_m4, "OPENING HOURS LAST", part_abr_ap_se_m4, codigo_SIA_ap_nt_m4, desc_ev & " - (" & ust_abr_ap_nt_rc & ")", num_part_ap_nt_m4, ust_abr_ap_nt_rc, "", "",
                                 txt_act(0), txt_act(1), txt_act(2), Nothing}
                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(array_notify)
                        Else
                            Dim array_notify = New String() {cuenta_SIA_ap_nt_m4, hora_ap_nt_m4, fecha_ap_nt_m4, "APERTURA PASADA DE HORARIO", part_abr_ap_se_m4, codigo_SIA_ap_nt_m4, desc_ev & " - (" & ust_abr_ap_nt_rc & ")", num_part_ap_nt_m4, ust_abr_ap_nt_rc, "", "",
                                 txt_act(0), txt_act(1), txt_act(2), Nothing}
                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(array_notify)
                        End If
                    Else
                        ' Regular opening with the zone as its title; only the history dispatch
                        ' text is translated, and the notification below is shared by both
                        ' languages.
                        If idioma = "English" Then
                            hist_dat_id(New String() {cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4,
                                      codigo_SIA_ap_nt_m4, zn_ap_nt_m4, part_abr_ap_se_m4, desc_ev & " - (" & ust_abr_ap_nt_rc & ")", hora_ap_nt_m4, fecha_ap_nt_m4, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"),
                                  Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", id_tp_contacto, id_contacto, Nothing})
                        Else
                            hist_dat_id(New String() {cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4,
                                      codigo_SIA_ap_nt_m4, zn_ap_nt_m4, part_abr_ap_se_m4, desc_ev & " - (" & ust_abr_ap_nt_rc & ")", hora_ap_nt_m4, fecha_ap_nt_m4, Format(Now().ToUniversalTime().ToLocalTime(), "HH:mm:ss"),
                                  Format(Now().ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", id_tp_contacto, id_contacto, Nothing})
                        End If

                        varios_apertura(cuenta_SIA_ap_nt_m4, num_part_ap_nt_m4, hora_ap_nt_m4, fecha_ap_nt_m4)
                        Dim array_notify = New String() {cuenta_SIA_ap_nt_m4, hora_ap_nt_m4, fecha_ap_nt_m4, zn_ap_nt_m4, part_abr_ap_se_m4, codigo_SIA_ap_nt_m4, desc_ev & " - (" & ust_abr_ap_nt_rc & ")", num_part_ap_nt_m4, ust_abr_ap_nt_rc, "", "",
                                 txt_act(0), txt_act(1), txt_act(2), Nothing}
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(array_notify)
                    End If
                End If
            Catch exc As Exception
                Err.Clear()
                ' Failures in this block are only logged; control still reaches cierre_ap_nt and
                ' the recordset is closed there.
                errors_log(exc.Message, "Servicio Eventos - Module2.4 - AperturaNT - Fuera Apert " & cuenta_SIA_ap_nt_m4 & " - " & hora_ap_nt_m4 & " num_part: " & num_part_ap_nt_m4 & " codigo: " & codigo_SIA_ap_nt_m4 & " particion:" & fecha_ap_nt_m4 & " descrip: " & desc_ev)
            End Try
' Both the jump from the matched-user path and the normal fall-through end here, where the
' recordset is closed.
cierre_ap_nt:
            rs1.Close()
        Catch exc As Exception
            Err.Clear()
            ' The outer handler catches failures in building or opening the query and in the final
            ' Close. It closes the recordset only if its State is non-zero, meaning not
            ' adStateClosed, and then drops the reference.
            If Not (rs1 Is Nothing) Then
                If rs1.State > 0 Then
                    rs1.Filter = ""
                    rs1.Close()
                End If
                rs1 = Nothing
            End If

            ' The log message carries account, panel time, partition, code, date and description,
            ' so the failed event can be found in the error log.
            errors_log(exc.Message, "Servicio Eventos - Module2.4 - AperturaNT - " & cuenta_SIA_ap_nt_m4 & " - " & hora_ap_nt_m4 & " num_part: " & num_part_ap_nt_m4 & " codigo: " & codigo_SIA_ap_nt_m4 & " particion:" & fecha_ap_nt_m4 & " descrip: " & desc_ev)
        End Try
    End Sub
End Module
