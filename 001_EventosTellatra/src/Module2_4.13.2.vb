' Records a partition-opening alarm event in the history and starts its notifications, labelling
' it as after hours, late, or ordinary. apertura_NT unpacks a positional argument array and reads
' the usuarios rows for the account and partition through the shared dbs connection. When adc_id
' is shorter than three characters and verifica_evento accepts the event, it tries to match the
' reporting user with us_zn1_id. The first matching row supplies the display name; otherwise a
' second block uses the partition description. Every path calls hist_dat_id, then varios_apertura,
' then starts verify_group notification on a new thread held in the shared thread_sms_whats field.
Imports ADODB

Partial Module Module2_4
    ''' <summary>
    ''' The argument array is positional and must hold at least 15 slots (indexes 0 to 14). The
    ''' unpacking below runs before any Try, so a shorter array raises an index error that reaches
    ''' the caller instead of being logged here.
    ''' </summary>
    Private Sub apertura_NT(array_apertura_m4_nt_m4_m4 As Object())

        Dim codigo_SIA_ap_nt_m4 = array_apertura_m4_nt_m4_m4(0)
        Dim numero_particion_ap_nt_m4 = array_apertura_m4_nt_m4_m4(1)
        Dim codigo_ap_nt_m4 = array_apertura_m4_nt_m4_m4(2)
        Dim usuario_m4_m4 = array_apertura_m4_nt_m4_m4(3)
        Dim tipo_evento_ap_nt_m4 = array_apertura_m4_nt_m4_m4(4)
        Dim descripcion_evento_ap_nt_m4 = array_apertura_m4_nt_m4_m4(5)
        Dim descri_particion_ap_nt_m4 = array_apertura_m4_nt_m4_m4(6)
        Dim zona_ap_nt_m4 = array_apertura_m4_nt_m4_m4(7)
        Dim descrip_zona_ap_nt_m4 = array_apertura_m4_nt_m4_m4(8)
        Dim address_m4_m4 = array_apertura_m4_nt_m4_m4(9)
        Dim area_m4_m4 = array_apertura_m4_nt_m4_m4(10)
        Dim grupo_m4_m4 = array_apertura_m4_nt_m4_m4(11)
        Dim particion_ap_nt_m4 = array_apertura_m4_nt_m4_m4(12)
        Dim adc_id_ap_nt_m4 = array_apertura_m4_nt_m4_m4(13)
        Dim adc_id_fa_ap_nt_m4 = array_apertura_m4_nt_m4_m4(14)

        ' registrado_ap_nt_m4 records whether a history row has already been written, and the
        ' first Catch relies on it. The recordset is created here but only opened inside the Try,
        ' so the outer Catch must check its state before closing it.
        Dim rs_asig_ap_nt_m4 As New Recordset
        Dim registrado_ap_nt_m4 As Boolean = False
        ' The upper bound of 3 gives four slots, but only slots 0 to 2 are filled, with empty
        ' strings. Nothing changes them later, so every notification receives three empty contact
        ' values.
        Dim contacto(3) As String
        contacto(0) = ""
        contacto(1) = ""
        contacto(2) = ""

        Try
            ' A reported user that Val reads as zero, such as "0", "" or "abc", is replaced by
            ' slot 14 when that slot is positive. For example, user "0" with adc_id_fa 7 becomes 7
            ' and appears as "(7)" in every label. `And` evaluates both sides, so the comparison
            ' with 0 runs even when the user is non-zero.
            If Val(usuario_m4_m4) = 0 And adc_id_fa_ap_nt_m4 > 0 Then
                usuario_m4_m4 = adc_id_fa_ap_nt_m4
            End If
            ' Doubling each apostrophe keeps the value inside the SQL literal: O'Brien becomes
            ' O''Brien. Both the account and the partition are compared as quoted text.
            rs_asig_ap_nt_m4.Open("select * from usuarios where cuenta_mst = '" & Replace(CStr(codigo_SIA_ap_nt_m4), "'", "''") & "' and num_part = '" & Replace(CStr(numero_particion_ap_nt_m4), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Try
                ' Len of a missing value is 0, so an empty or absent adc_id still takes the user
                ' lookup. For example, "12" is looked up, while "123" skips straight to the
                ' partition-description block.
                If Len(adc_id_ap_nt_m4) < 3 Then
                    ' If verifica_evento rejects the code and type pair, no user is matched and
                    ' the event falls through to the partition-description block.
                    If verifica_evento(codigo_ap_nt_m4, tipo_evento_ap_nt_m4) = True Then
                        ' Rows are scanned in query order. With no rows, EOF is true at once,
                        ' nothing is written here, and control reaches the second block.
                        Do While rs_asig_ap_nt_m4.EOF <> True
                            ' us_zn1_id compares the row's usr column with the user number, which
                            ' may have been replaced above. Only a True result makes that row the
                            ' source of the display name.
                            If us_zn1_id(rs_asig_ap_nt_m4.Fields("usr").Value.ToString, usuario_m4_m4) = True Then
                                ' fuera_apert is tested before pasada_apert, so when both would
                                ' hold, the after-hours label wins. In the after-hours branch the
                                ' fifth slot is the literal "2" rather than the incoming event
                                ' description.
                                If fuera_apert(codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4) = True Then
                                    If idioma = "English" Then
                                        ' History slots are: account, partition number, code,
                                        ' label, "2" or description, "name - (user)", zone, zone
                                        ' description, time, date, dispatch text, group,
                                        ' partition, Nothing. Converting Now to UTC and back gives
                                        ' local time, formatted as a 24-hour clock, so 2:05:09 PM
                                        ' becomes "14:05:09".
                                        hist_dat_id(New String() {codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4, codigo_ap_nt_m4,
                                   "OPENING AFTER HOURS", "2", rs_asig_ap_nt_m4.Fields("nombre").Value.ToString & " - (" & usuario_m4_m4 & ")",
                                    zona_ap_nt_m4, descrip_zona_ap_nt_m4,
                                Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                                    "Automatic Dispatch System - No Procedure Selected Event", grupo_m4_m4, particion_ap_nt_m4, Nothing})
                                    Else
                                        hist_dat_id(New String() {codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4, codigo_ap_nt_m4,
                                   "APERTURA FUERA DE HORARIO", "2", rs_asig_ap_nt_m4.Fields("nombre").Value.ToString & " - (" & usuario_m4_m4 & ")",
                                    zona_ap_nt_m4, descrip_zona_ap_nt_m4,
                                Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                                    "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", grupo_m4_m4, particion_ap_nt_m4, Nothing})
                                    End If
                                    ' The flag is set after the history write but before
                                    ' varios_apertura and the thread start. If either later step
                                    ' throws, the Catch jumps to the end instead of writing a
                                    ' second row. If hist_dat_id itself throws, the flag stays
                                    ' False and the partition block runs.
                                    registrado_ap_nt_m4 = True


                                    ' varios_apertura receives the account, partition number, zone
                                    ' and zone description. Every branch calls it after the
                                    ' history row and before notification.
                                    varios_apertura(codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4, zona_ap_nt_m4, descrip_zona_ap_nt_m4)

                                    If idioma = "English" Then
                                        ' Each call overwrites the shared thread_sms_whats field
                                        ' and never waits for the thread, so notification may
                                        ' still be running after this method returns. Notification
                                        ' slots are ordered differently from history: account,
                                        ' zone, zone description, label, "2" or description, code,
                                        ' name label, partition number, user, two empty strings,
                                        ' three contact slots, Nothing.
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m4, zona_ap_nt_m4, descrip_zona_ap_nt_m4, "OPENING AFTER HOURS", "2", codigo_ap_nt_m4,
                                                            rs_asig_ap_nt_m4.Fields("nombre").Value.ToString & " - (" & usuario_m4_m4 & ")",
                                                                    numero_particion_ap_nt_m4, usuario_m4_m4, "", "",
                                                                   contacto(0), contacto(1), contacto(2), Nothing})
                                    Else
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m4, zona_ap_nt_m4, descrip_zona_ap_nt_m4, "APERTURA FUERA DE HORARIO", "2", codigo_ap_nt_m4,
                                                            rs_asig_ap_nt_m4.Fields("nombre").Value.ToString & " - (" & usuario_m4_m4 & ")",
                                                                    numero_particion_ap_nt_m4, usuario_m4_m4, "", "",
                                                                   contacto(0), contacto(1), contacto(2), Nothing})
                                    End If
                                ElseIf pasada_apert(codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4) = True Then
                                    ' The late-opening branch is reached only when fuera_apert
                                    ' returned False. Unlike the after-hours branch, it keeps the
                                    ' incoming event description in the fifth slot.
                                    If idioma = "English" Then
                                        hist_dat_id(New String() {codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4, codigo_ap_nt_m4,
                               "OPENING HOURS LAST", descripcion_evento_ap_nt_m4, rs_asig_ap_nt_m4.Fields("nombre").Value.ToString & " - (" & usuario_m4_m4 & ")",
                               zona_ap_nt_m4, descrip_zona_ap_nt_m4,
                               Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                               "Automatic Dispatch System - No Procedure Selected Event", grupo_m4_m4, particion_ap_nt_m4, Nothing})
                                    Else
                                        hist_dat_id(New String() {codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4, codigo_ap_nt_m4,
                               "APERTURA PASADA DE HORARIO", descripcion_evento_ap_nt_m4, rs_asig_ap_nt_m4.Fields("nombre").Value.ToString & " - (" & usuario_m4_m4 & ")",
                               zona_ap_nt_m4, descrip_zona_ap_nt_m4,
                               Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                               "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", grupo_m4_m4, particion_ap_nt_m4, Nothing})
                                    End If
                                    registrado_ap_nt_m4 = True



                                    varios_apertura(codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4, zona_ap_nt_m4, descrip_zona_ap_nt_m4)

                                    If idioma = "English" Then
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m4, zona_ap_nt_m4, descrip_zona_ap_nt_m4, "OPENING HOURS LAST", descripcion_evento_ap_nt_m4, codigo_ap_nt_m4,
                                                            rs_asig_ap_nt_m4.Fields("nombre").Value.ToString & " - (" & usuario_m4_m4 & ")",
                                                                    numero_particion_ap_nt_m4, usuario_m4_m4, "", "",
                                                                   contacto(0), contacto(1), contacto(2), Nothing})
                                    Else
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m4, zona_ap_nt_m4, descrip_zona_ap_nt_m4, "APERTURA PASADA DE HORARIO", descripcion_evento_ap_nt_m4, codigo_ap_nt_m4,
                                                            rs_asig_ap_nt_m4.Fields("nombre").Value.ToString & " - (" & usuario_m4_m4 & ")",
                                                                    numero_particion_ap_nt_m4, usuario_m4_m4, "", "",
                                                                   contacto(0), contacto(1), contacto(2), Nothing})
                                    End If
                                Else
                                    ' When the opening is neither after hours nor late, the
                                    ' incoming event type and description pass through unchanged.
                                    ' idioma then only selects the dispatch text.
                                    If idioma = "English" Then
                                        hist_dat_id(New String() {codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4, codigo_ap_nt_m4,
                           tipo_evento_ap_nt_m4, descripcion_evento_ap_nt_m4, rs_asig_ap_nt_m4.Fields("nombre").Value.ToString & " - (" & usuario_m4_m4 & ")",
                           zona_ap_nt_m4, descrip_zona_ap_nt_m4,
                           Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                           "Automatic Dispatch System - No Procedure Selected Event", grupo_m4_m4, particion_ap_nt_m4, Nothing})
                                    Else
                                        hist_dat_id(New String() {codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4, codigo_ap_nt_m4,
                           tipo_evento_ap_nt_m4, descripcion_evento_ap_nt_m4, rs_asig_ap_nt_m4.Fields("nombre").Value.ToString & " - (" & usuario_m4_m4 & ")",
                           zona_ap_nt_m4, descrip_zona_ap_nt_m4,
                           Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                           "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", grupo_m4_m4, particion_ap_nt_m4, Nothing})
                                    End If
                                    registrado_ap_nt_m4 = True

                                    varios_apertura(codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4, zona_ap_nt_m4, descrip_zona_ap_nt_m4)

                                    ' This notification carries only incoming values, so it needs
                                    ' no language switch, unlike the two branches above.
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m4, zona_ap_nt_m4, descrip_zona_ap_nt_m4, tipo_evento_ap_nt_m4, descripcion_evento_ap_nt_m4, codigo_ap_nt_m4,
                                                           rs_asig_ap_nt_m4.Fields("nombre").Value.ToString & " - (" & usuario_m4_m4 & ")",
                                                                    numero_particion_ap_nt_m4, usuario_m4_m4, "", "",
                                                                   contacto(0), contacto(1), contacto(2), Nothing})
                                End If
                                ' Jumping to the label ends the row scan and skips the partition
                                ' block. At most one matching row is used, and one history row is
                                ' written per call.
                                GoTo fin_apertura_nt
                            End If
                            ' Without this step EOF never turns true and the scan never ends.
                            rs_asig_ap_nt_m4.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' A failure during the user lookup is logged, and unless the history row was
                ' already written, execution continues into the block below, so the event is still
                ' recorded under the partition description.
                Err.Clear()
                ' The context string carries the account, zone, partition number, code and both
                ' descriptions, so a logged failure can be traced to one event.
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - AperturaNT - codigo_SIA_ap_nt_m4 - " & codigo_SIA_ap_nt_m4 & " - " & zona_ap_nt_m4 & " num_part: " & numero_particion_ap_nt_m4 & " codigo: " & codigo_ap_nt_m4 & " particion:" & descrip_zona_ap_nt_m4 & " descrip: " & descri_particion_ap_nt_m4)
                If registrado_ap_nt_m4 Then GoTo fin_apertura_nt
            End Try

            ' Reached when no user matched, the lookup was skipped, or the lookup failed before
            ' the history row was written. It follows the same after-hours, late and normal order
            ' as above, but labels the entry with the partition description instead of a user
            ' name.
            Try
                ' The label here is the partition description plus the user. For example,
                ' description "Warehouse" with user 7 gives "Warehouse - (7)". registrado_ap_nt_m4
                ' is not updated in this block because nothing after it reads the flag.
                If fuera_apert(codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4) = True Then
                    If idioma = "English" Then
                        hist_dat_id(New String() {codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4, codigo_ap_nt_m4,
         "OPENING AFTER HOURS", "2", descri_particion_ap_nt_m4 & " - (" & usuario_m4_m4 & ")",
         zona_ap_nt_m4, descrip_zona_ap_nt_m4,
        Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
         "Automatic Dispatch System - No Procedure Selected Event", grupo_m4_m4, particion_ap_nt_m4, Nothing})
                    Else
                        hist_dat_id(New String() {codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4, codigo_ap_nt_m4,
         "APERTURA FUERA DE HORARIO", "2", descri_particion_ap_nt_m4 & " - (" & usuario_m4_m4 & ")",
         zona_ap_nt_m4, descrip_zona_ap_nt_m4,
        Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
         "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", grupo_m4_m4, particion_ap_nt_m4, Nothing})
                    End If


                    ' As in the user branches, the order is history row, then varios_apertura,
                    ' then notification.
                    varios_apertura(codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4, zona_ap_nt_m4, descrip_zona_ap_nt_m4)

                    If idioma = "English" Then
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m4, zona_ap_nt_m4, descrip_zona_ap_nt_m4, "OPENING AFTER HOURS", "2", codigo_ap_nt_m4,
                                              descri_particion_ap_nt_m4 & " - (" & usuario_m4_m4 & ")",
                                              numero_particion_ap_nt_m4, usuario_m4_m4, "", "",
                                               contacto(0), contacto(1), contacto(2), Nothing})
                    Else
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m4, zona_ap_nt_m4, descrip_zona_ap_nt_m4, "APERTURA FUERA DE HORARIO", "2", codigo_ap_nt_m4,
                                              descri_particion_ap_nt_m4 & " - (" & usuario_m4_m4 & ")",
                                              numero_particion_ap_nt_m4, usuario_m4_m4, "", "",
                                               contacto(0), contacto(1), contacto(2), Nothing})
                    End If
                ElseIf pasada_apert(codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4) = True Then
                    ' This late-opening branch mirrors the one above, keeping descripcion_evento
                    ' in the fifth slot instead of "2".
                    If idioma = "English" Then
                        hist_dat_id(New String() {codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4, codigo_ap_nt_m4,
               "OPENING HOURS LAST", descripcion_evento_ap_nt_m4, descri_particion_ap_nt_m4 & " - (" & usuario_m4_m4 & ")",
               zona_ap_nt_m4, descrip_zona_ap_nt_m4,
               Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
               "Automatic Dispatch System - No Procedure Selected Event", grupo_m4_m4, particion_ap_nt_m4, Nothing})
                    Else
                        hist_dat_id(New String() {codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4, codigo_ap_nt_m4,
               "APERTURA PASADA DE HORARIO", descripcion_evento_ap_nt_m4, descri_particion_ap_nt_m4 & " - (" & usuario_m4_m4 & ")",
               zona_ap_nt_m4, descrip_zona_ap_nt_m4,
               Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
               "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", grupo_m4_m4, particion_ap_nt_m4, Nothing})
                    End If


                    varios_apertura(codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4, zona_ap_nt_m4, descrip_zona_ap_nt_m4)

                    If idioma = "English" Then
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m4, zona_ap_nt_m4, descrip_zona_ap_nt_m4, "OPENING HOURS LAST", descripcion_evento_ap_nt_m4, codigo_ap_nt_m4,
                               descri_particion_ap_nt_m4 & " - (" & usuario_m4_m4 & ")",
                               numero_particion_ap_nt_m4, usuario_m4_m4, "", "",
                               contacto(0), contacto(1), contacto(2), Nothing})
                    Else
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m4, zona_ap_nt_m4, descrip_zona_ap_nt_m4, "APERTURA PASADA DE HORARIO", descripcion_evento_ap_nt_m4, codigo_ap_nt_m4,
                               descri_particion_ap_nt_m4 & " - (" & usuario_m4_m4 & ")",
                               numero_particion_ap_nt_m4, usuario_m4_m4, "", "",
                               contacto(0), contacto(1), contacto(2), Nothing})
                    End If
                Else
                    ' This is the ordinary case: the incoming event type and description are
                    ' recorded unchanged under the partition description.
                    If idioma = "English" Then
                        hist_dat_id(New String() {codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4, codigo_ap_nt_m4,
                           tipo_evento_ap_nt_m4, descripcion_evento_ap_nt_m4, descri_particion_ap_nt_m4 & " - (" & usuario_m4_m4 & ")",
                           zona_ap_nt_m4, descrip_zona_ap_nt_m4,
                           Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                           "Automatic Dispatch System - No Procedure Selected Event", grupo_m4_m4, particion_ap_nt_m4, Nothing})
                    Else
                        hist_dat_id(New String() {codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4, codigo_ap_nt_m4,
                           tipo_evento_ap_nt_m4, descripcion_evento_ap_nt_m4, descri_particion_ap_nt_m4 & " - (" & usuario_m4_m4 & ")",
                           zona_ap_nt_m4, descrip_zona_ap_nt_m4,
                           Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                           "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", grupo_m4_m4, particion_ap_nt_m4, Nothing})
                    End If


                    varios_apertura(codigo_SIA_ap_nt_m4, numero_particion_ap_nt_m4, zona_ap_nt_m4, descrip_zona_ap_nt_m4)

                    ' As in the user-branch counterpart, the notification arguments are the same
                    ' whatever the language.
                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(New String() {codigo_SIA_ap_nt_m4, zona_ap_nt_m4, descrip_zona_ap_nt_m4, tipo_evento_ap_nt_m4, descripcion_evento_ap_nt_m4, codigo_ap_nt_m4,
                                           descri_particion_ap_nt_m4 & " - (" & usuario_m4_m4 & ")",
                                          numero_particion_ap_nt_m4, usuario_m4_m4, "", "",
                                           contacto(0), contacto(1), contacto(2), Nothing})
                End If
            Catch ex As Exception
                ' A failure in this block is logged with the "Fuera Apert" tag and not retried.
                ' Execution then continues to the label, so the recordset is still closed.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - AperturaNT - Fuera Apert " & codigo_SIA_ap_nt_m4 & " - " & zona_ap_nt_m4 & " num_part: " & numero_particion_ap_nt_m4 & " codigo: " & codigo_ap_nt_m4 & " particion:" & descrip_zona_ap_nt_m4 & " descrip: " & descri_particion_ap_nt_m4)
            End Try
' The label is reached by normal completion and by both GoTo jumps. Close here is the only release
' of the recordset on the normal path.
fin_apertura_nt:
            rs_asig_ap_nt_m4.Close()
        Catch ex As Exception
            Err.Clear()
            ' The outer Catch handles failures in the user substitution, the Open call, and the
            ' Close at the label.
            If Not rs_asig_ap_nt_m4 Is Nothing Then


                ' A State above zero means the recordset is open, since 0 is adStateClosed. After
                ' a failed Open the state is 0, so no Close is attempted.
                If rs_asig_ap_nt_m4.State > 0 Then
                    ' The filter is cleared before the recordset is closed.
                    rs_asig_ap_nt_m4.Filter = ""
                    rs_asig_ap_nt_m4.Close()
                End If
                ' The reference is released so this method holds nothing after logging.
                rs_asig_ap_nt_m4 = Nothing
            End If
            ' Unlike the two inner logs, this context has no block tag, which distinguishes setup
            ' and close failures from lookup or partition-block failures.
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - AperturaNT - " & codigo_SIA_ap_nt_m4 & " - " & zona_ap_nt_m4 & " num_part: " & numero_particion_ap_nt_m4 & " codigo: " & codigo_ap_nt_m4 & " particion:" & descrip_zona_ap_nt_m4 & " descrip: " & descri_particion_ap_nt_m4)
        End Try
    End Sub

End Module
