Imports ADODB
Partial Module Module2_7


    ''' <summary>
    ''' Classifies one site opening and records it: it first tries to match the reporting user
    ''' against the users table and label the event with that user's name, and if no user matches it
    ''' falls back to the free-text description. In either path it checks after-hours before late,
    ''' so an opening that is both is always reported as after hours. It writes the event either as
    ''' pending or as historical, calls varios_apertura, and starts a background notification
    ''' thread. Errors are logged and never rethrown.
    ''' </summary>
    Friend Sub apertura_CID(ByVal array_apertura_m7() As Object)

        ' Unpacks the positional input array, indexes 0 to 15. These reads sit outside every Try,
        ' so an array with fewer than 16 elements throws to the caller instead of being logged
        ' here.
        Dim empresa As Object = array_apertura_m7(0)
        Dim num_part As Object = array_apertura_m7(1)
        Dim codigo As Object = array_apertura_m7(2)
        Dim usuario As Object = array_apertura_m7(3)
        Dim evento As Object = array_apertura_m7(4)
        Dim prioridad As Object = array_apertura_m7(5)
        Dim descrip As Object = array_apertura_m7(6)
        Dim cuenta As Object = array_apertura_m7(7)
        Dim particion As Object = array_apertura_m7(8)
        Dim abre_q_id As Object = array_apertura_m7(9)
        Dim grupo_zona As Object = array_apertura_m7(10)
        Dim horario_apertura As Object = array_apertura_m7(11)
        Dim minutos As Object = array_apertura_m7(12)
        Dim hora_inicio As Object = array_apertura_m7(13)
        Dim abre_q_pref As Object = array_apertura_m7(14)
        Dim tiempo_ap_ci As Object = array_apertura_m7(15)

        Dim rejs9 As New ADODB.Recordset
        Dim rej As ADODB.Recordset
        Dim evento_registrado As Boolean = False
        ' Declared with upper bound 3, so it has four slots. Only slots 0 to 2 are set, all to
        ' empty strings, and nothing in this method changes them before they are passed to the
        ' notification thread.
        Dim vars_999(3) As String
        vars_999(0) = ""
        vars_999(1) = ""
        vars_999(2) = ""

        Try
            ' Val returns 0 for "0", an empty string or non-numeric text. In those cases a
            ' positive tiempo_ap_ci takes the user's place. For example, usuario "" with
            ' tiempo_ap_ci 5 gives usuario 5. A real user number such as "12" is kept.
            If Val(usuario) = 0 And tiempo_ap_ci > 0 Then
                usuario = tiempo_ap_ci
            End If
            rejs9 = New ADODB.Recordset
            ' Loads the users of this account and partition. Doubling single quotes keeps a value
            ' like O'Neil inside the SQL literal. Appending "" turns a Nothing value into an empty
            ' string before Replace runs.
            rejs9.Open("select * from usuarios where cuenta_mst = '" & Replace(empresa & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            ' An exception anywhere in this matching block is logged below, and unless the matched
            ' user's event was already recorded, control then continues into the description-based
            ' fallback instead of leaving the method.
            Try
                ' Per-user matching only runs when abre_q_pref is shorter than three characters. A
                ' Nothing prefix has length 0 and qualifies. Longer prefixes go straight to the
                ' fallback.
                If Len(abre_q_pref) < 3 Then
                    If verifica_evento(codigo, evento) = True Then
                        ' Scans the users row by row and handles only the first row that us_zn1_id
                        ' accepts for the reporting user. The GoTo at the end of the match ends
                        ' the scan.
                        Do Until rejs9.EOF
                            If us_zn1_id(rejs9.Fields("usr").Value.ToString, usuario) = True Then
                                ' fuera_apert is tested before pasada_apert, so after-hours wins
                                ' over late. When both are false, the opening is treated as on
                                ' time and keeps the incoming event text.
                                If fuera_apert(empresa, num_part) = True Then
                                    'Apertura Fuera de Horario
                                    rej = New ADODB.Recordset
                                    ' The presence of a deshabilita_est row for abre_q_id decides
                                    ' where the event goes. With no row it is queued as pending
                                    ' through temp_dat_id_m7. With a row it is written straight to
                                    ' history through hist_dat_id, with an automatic-dispatch
                                    ' note.
                                    rej.Open("select * from deshabilita_est where numero = '" & Replace(abre_q_id & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If rej.EOF = True Then
                                        'Llenar Datos de No Respuesta del Usuario
                                        If idioma = "English" Then
                                            ' Pending record for an after-hours opening, with
                                            ' priority fixed at "2". The zone field combines code
                                            ' and zone group, for example "E401 - (3)". The user
                                            ' field combines the table name and number, for
                                            ' example "Ana - (12)". "O" and the schedule values
                                            ' follow.
                                            temp_dat_id_m7(New String() {empresa, cuenta, particion, "OPENING AFTER HOURS", "2", codigo & " - (" & grupo_zona & ")", rejs9.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, abre_q_id, "O", horario_apertura, minutos, hora_inicio, "", Nothing})
                                        Else
                                            temp_dat_id_m7(New String() {empresa, cuenta, particion, "APERTURA FUERA DE HORARIO", "2", codigo & " - (" & grupo_zona & ")", rejs9.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, abre_q_id, "O", horario_apertura, minutos, hora_inicio, "", Nothing})
                                        End If
                                        evento_registrado = True
                                        ' varios_apertura runs after the pending write. Its return
                                        ' value does not change what happens next.
                                        If varios_apertura(empresa, num_part, cuenta, particion) = True Then
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            ' The history record gets the current local time and
                                            ' date as HH:mm:ss and dd/MM/yyyy strings. Converting
                                            ' Now to UTC and back yields the local clock again.
                                            ' Field order differs from the pending array: num_part
                                            ' and codigo come before the event text.
                                            hist_dat_id(New String() {empresa, num_part, codigo, "OPENING AFTER HOURS", "2", rejs9.Fields("nombre").Value.ToString & " - (" & usuario & ")", cuenta, particion, (Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")), (Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")), "Automatic Dispatch System - No Procedure Selected Event", minutos, hora_inicio, Nothing})
                                        Else
                                            hist_dat_id(New String() {empresa, num_part, codigo, "APERTURA FUERA DE HORARIO", "2", rejs9.Fields("nombre").Value.ToString & " - (" & usuario & ")", cuenta, particion, (Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")), (Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", minutos, hora_inicio, Nothing})
                                        End If
                                        evento_registrado = True
                                        ' Called on the history path as well, so both outcomes of
                                        ' the deshabilita_est check reach varios_apertura exactly
                                        ' once.
                                        varios_apertura(empresa, num_part, cuenta, particion)
                                    End If
                                    ' Closes the lookup recordset before the notification starts.
                                    rej.Close()

                                    If idioma = "English" Then
                                        ' Each notification overwrites the shared thread_sms_whats
                                        ' field with a new thread. That thread is started and not
                                        ' joined, so this method returns without waiting for SMS
                                        ' or mail delivery.
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        ' Notification payload, in order: account, cuenta,
                                        ' partition, event label, priority "2", raw code without
                                        ' the zone group, user label, num_part, usuario, two empty
                                        ' fields, the three vars_999 slots, then Nothing.
                                        thread_sms_whats.Start(New String() {empresa, cuenta, particion, "OPENING AFTER HOURS", "2", codigo, rejs9.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, usuario, "", "", vars_999(0), vars_999(1), vars_999(2), Nothing})
                                    Else
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {empresa, cuenta, particion, "APERTURA FUERA DE HORARIO", "2", codigo, rejs9.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, usuario, "", "", vars_999(0), vars_999(1), vars_999(2), Nothing})
                                    End If
                                ElseIf pasada_apert(empresa, num_part) = True Then
                                    'Apertura Pasada de Horario
                                    rej = New ADODB.Recordset
                                    ' Same pending-or-history decision as the after-hours branch,
                                    ' keyed on abre_q_id.
                                    rej.Open("select * from deshabilita_est where numero = '" & Replace(abre_q_id & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If rej.EOF = True Then
                                        'Llenar Datos de No Respuesta del Usuario
                                        If idioma = "English" Then
                                            ' Pending record for a late opening. Apart from the
                                            ' label and priority, the fields match the after-hours
                                            ' case.
                                            temp_dat_id_m7(New String() {empresa, cuenta, particion, "OPENING HOURS LAST", prioridad, codigo & " - (" & grupo_zona & ")", rejs9.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, abre_q_id, "O", horario_apertura, minutos, hora_inicio, "", Nothing})
                                        Else
                                            temp_dat_id_m7(New String() {empresa, cuenta, particion, "APERTURA PASADA DE HORARIO", prioridad, codigo & " - (" & grupo_zona & ")", rejs9.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, abre_q_id, "O", horario_apertura, minutos, hora_inicio, "", Nothing})
                                        End If
                                        evento_registrado = True
                                        If varios_apertura(empresa, num_part, cuenta, particion) = True Then
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            ' History record for the late case, timestamped with
                                            ' the current local time and date.
                                            hist_dat_id(New String() {empresa, num_part, codigo, "OPENING HOURS LAST", prioridad, rejs9.Fields("nombre").Value.ToString & " - (" & usuario & ")", cuenta, particion, (Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")), (Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")), "Automatic Dispatch System - No Procedure Selected Event", minutos, hora_inicio, Nothing})
                                        Else
                                            hist_dat_id(New String() {empresa, num_part, codigo, "APERTURA PASADA DE HORARIO", prioridad, rejs9.Fields("nombre").Value.ToString & " - (" & usuario & ")", cuenta, particion, (Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")), (Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", minutos, hora_inicio, Nothing})
                                        End If
                                        evento_registrado = True
                                        varios_apertura(empresa, num_part, cuenta, particion)
                                    End If
                                    rej.Close()

                                    ' Starts the notification for the late opening, on the shared
                                    ' thread field.
                                    If idioma = "English" Then
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {empresa, cuenta, particion, "OPENING HOURS LAST", "2", codigo, rejs9.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, usuario, "", "", vars_999(0), vars_999(1), vars_999(2), Nothing})
                                    Else
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {empresa, cuenta, particion, "APERTURA PASADA DE HORARIO", "2", codigo, rejs9.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, usuario, "", "", vars_999(0), vars_999(1), vars_999(2), Nothing})
                                    End If
                                Else

                                    ' On-time opening. The original evento and prioridad pass
                                    ' through unchanged, with no substituted label.
                                    rej = New ADODB.Recordset
                                    rej.Open("select * from deshabilita_est where numero = '" & Replace(abre_q_id & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    ' No deshabilita_est row means a pending record carrying the
                                    ' incoming event text. The record is the same in both
                                    ' languages, so there is no idioma branch here.
                                    If rej.EOF = True Then
                                        'Llenar Datos de No Respuesta del Usuario
                                        temp_dat_id_m7(New String() {empresa, cuenta, particion, evento, prioridad, codigo & " - (" & grupo_zona & ")", rejs9.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, abre_q_id, "O", horario_apertura, minutos, hora_inicio, "", Nothing})
                                        evento_registrado = True
                                        If varios_apertura(empresa, num_part, cuenta, particion) = True Then
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            ' Only the automatic-dispatch note depends on idioma.
                                            ' The event text is the original evento.
                                            hist_dat_id(New String() {empresa, num_part, codigo, evento, prioridad, rejs9.Fields("nombre").Value.ToString & " - (" & usuario & ")", cuenta, particion, (Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")), (Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")), "Automatic Dispatch System - No Procedure Selected Event", minutos, hora_inicio, Nothing})
                                        Else
                                            hist_dat_id(New String() {empresa, num_part, codigo, evento, prioridad, rejs9.Fields("nombre").Value.ToString & " - (" & usuario & ")", cuenta, particion, (Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")), (Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", minutos, hora_inicio, Nothing})
                                        End If
                                        evento_registrado = True
                                        varios_apertura(empresa, num_part, cuenta, particion)
                                    End If
                                    rej.Close()

                                    ' No language branch is needed, because the payload reuses
                                    ' evento and prioridad as received.
                                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String() {empresa, cuenta, particion, evento, prioridad, codigo, rejs9.Fields("nombre").Value.ToString & " - (" & usuario & ")", num_part, usuario, "", "", vars_999(0), vars_999(1), vars_999(2), Nothing})
                                End If
                                ' Jumps past the fallback so a matched user produces exactly one
                                ' record and one notification. Without the jump, the
                                ' description-based block below would run too and record the
                                ' opening a second time.
                                GoTo fin_apertura
                            End If
                            rejs9.MoveNext()
                        Loop
                    End If
                End If

            Catch ex As Exception
                ' Resets the VB Err object so stale error state does not carry past this handler.
                Err.Clear()
                If rej IsNot Nothing AndAlso rej.State > 0 Then rej.Close()
                ' Logs the message with account, partition, code and description for tracing. Then,
                ' unless the matched user's event was already recorded, execution continues into
                ' the fallback below.
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - aperturaCID 1" & empresa & " - " & cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                If evento_registrado Then GoTo fin_apertura
            End Try
            ' Fallback, reached when the prefix has three or more characters, verifica_evento
            ' returns False, no user row matches, or the matching block threw before recording the
            ' event. The schedule checks are re-run here, and descrip replaces the user's table name
            ' in the labels.
            If fuera_apert(empresa, num_part) = True Then
                Try
                    rej = New ADODB.Recordset
                    ' Same deshabilita_est test as above: no row means pending, a found row means
                    ' history.
                    rej.Open("select * from deshabilita_est where numero = '" & Replace(abre_q_id & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If rej.EOF = True Then
                        'Llenar Datos de No Respuesta del Usuario
                        If idioma = "English" Then
                            ' Pending after-hours record labelled with the description, for
                            ' example "Front door - (0)" when no user number was reported.
                            temp_dat_id_m7(New String() {empresa, cuenta, particion, "OPENING AFTER HOURS", "2", codigo & " - (" & grupo_zona & ")", descrip & " - (" & usuario & ")", num_part, abre_q_id, "O", horario_apertura, minutos, hora_inicio, "", Nothing})
                        Else
                            temp_dat_id_m7(New String() {empresa, cuenta, particion, "APERTURA FUERA DE HORARIO", "2", codigo & " - (" & grupo_zona & ")", descrip & " - (" & usuario & ")", num_part, abre_q_id, "O", horario_apertura, minutos, hora_inicio, "", Nothing})
                        End If
                        ' Return value ignored, as in the other branches.
                        If varios_apertura(empresa, num_part, cuenta, particion) = True Then
                        End If
                    Else
                        If idioma = "English" Then
                            ' History after-hours record, with the current local time and date and
                            ' the dispatch note.
                            hist_dat_id(New String() {empresa, num_part, codigo, "OPENING AFTER HOURS", "2", descrip & " - (" & usuario & ")", cuenta, particion, (Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")), (Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")), "Automatic Dispatch System - No Procedure Selected Event", minutos, hora_inicio, Nothing})
                        Else
                            hist_dat_id(New String() {empresa, num_part, codigo, "APERTURA FUERA DE HORARIO", "2", descrip & " - (" & usuario & ")", cuenta, particion, (Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")), (Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", minutos, hora_inicio, Nothing})
                        End If
                        varios_apertura(empresa, num_part, cuenta, particion)
                    End If
                    ' Closed before the notification so the recordset is released even while the
                    ' thread runs.
                    rej.Close()

                    If idioma = "English" Then
                        ' Notification for the fallback after-hours case, with priority fixed at
                        ' "2".
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {empresa, cuenta, particion, "OPENING AFTER HOURS", "2", codigo, descrip & " - (" & usuario & ")", num_part, usuario, "", "", vars_999(0), vars_999(1), vars_999(2), Nothing})
                    Else
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {empresa, cuenta, particion, "APERTURA FUERA DE HORARIO", "2", codigo, descrip & " - (" & usuario & ")", num_part, usuario, "", "", vars_999(0), vars_999(1), vars_999(2), Nothing})
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If rej IsNot Nothing AndAlso rej.State > 0 Then rej.Close()
                    ' The log tag ends in 2 to tell this handler apart from the matching and
                    ' late/on-time handlers.
                    errors_log(ex.Message, "Servicio Eventos - Module2.7 - aperturaCID 2" & empresa & " - " & cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                End Try

            Else
                ' This Try covers both the late and the on-time fallback, so a failure in either
                ' is logged with the tag ending in 3.
                Try
                    ' Only checked when fuera_apert was False, keeping the same after-hours-first
                    ' order as the matching path.
                    If pasada_apert(empresa, num_part) = True Then
                        rej = New ADODB.Recordset
                        ' Pending-or-history decision for the fallback late case.
                        rej.Open("select * from deshabilita_est where numero = '" & Replace(abre_q_id & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rej.EOF = True Then
                            'Llenar Datos de No Respuesta del Usuario
                            If idioma = "English" Then
                                ' In this fallback both languages use prioridad for the late case.
                                temp_dat_id_m7(New String() {empresa, cuenta, particion, "OPENING HOURS LAST", prioridad, codigo & " - (" & grupo_zona & ")", descrip & " - (" & usuario & ")", num_part, abre_q_id, "O", horario_apertura, minutos, hora_inicio, "", Nothing})
                            Else
                                temp_dat_id_m7(New String() {empresa, cuenta, particion, "APERTURA PASADA DE HORARIO", prioridad, codigo & " - (" & grupo_zona & ")", descrip & " - (" & usuario & ")", num_part, abre_q_id, "O", horario_apertura, minutos, hora_inicio, "", Nothing})
                            End If
                            If varios_apertura(empresa, num_part, cuenta, particion) = True Then
                            End If
                        Else
                            If idioma = "English" Then
                                ' History record for the fallback late case.
                                hist_dat_id(New String() {empresa, num_part, codigo, "OPENING HOURS LAST", prioridad, descrip & " - (" & usuario & ")", cuenta, particion, (Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")), (Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")), "Automatic Dispatch System - No Procedure Selected Event", minutos, hora_inicio, Nothing})
                            Else
                                hist_dat_id(New String() {empresa, num_part, codigo, "APERTURA PASADA DE HORARIO", prioridad, descrip & " - (" & usuario & ")", cuenta, particion, (Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")), (Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", minutos, hora_inicio, Nothing})
                            End If
                            varios_apertura(empresa, num_part, cuenta, particion)
                        End If
                        ' Releases the lookup before starting the notification.
                        rej.Close()

                        If idioma = "English" Then
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            ' Notification for the fallback late case, carrying the incoming
                            ' prioridad.
                            thread_sms_whats.Start(New String() {empresa, cuenta, particion, "OPENING HOURS LAST", prioridad, codigo, descrip & " - (" & usuario & ")", num_part, usuario, "", "", vars_999(0), vars_999(1), vars_999(2), Nothing})
                        Else
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {empresa, cuenta, particion, "APERTURA PASADA DE HORARIO", prioridad, codigo, descrip & " - (" & usuario & ")", num_part, usuario, "", "", vars_999(0), vars_999(1), vars_999(2), Nothing})
                        End If
                    Else
                        'Dentro de Horario
                        rej = New ADODB.Recordset
                        ' On-time fallback, labelled with the original evento and the description.
                        rej.Open("select * from deshabilita_est where numero = '" & Replace(abre_q_id & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rej.EOF = True Then
                            'Llenar Datos de No Respuesta del Usuario
                            temp_dat_id_m7(New String() {empresa, cuenta, particion, evento, prioridad, codigo & " - (" & grupo_zona & ")", descrip & " - (" & usuario & ")", num_part, abre_q_id, "O", horario_apertura, minutos, hora_inicio, "", Nothing})
                            If varios_apertura(empresa, num_part, cuenta, particion) = True Then
                            End If
                        Else
                            If idioma = "English" Then
                                ' History on-time record, with the original event text and the
                                ' dispatch note.
                                hist_dat_id(New String() {empresa, num_part, codigo, evento, prioridad, descrip & " - (" & usuario & ")", cuenta, particion, (Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")), (Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")), "Automatic Dispatch System - No Procedure Selected Event", minutos, hora_inicio, Nothing})
                            Else
                                hist_dat_id(New String() {empresa, num_part, codigo, evento, prioridad, descrip & " - (" & usuario & ")", cuenta, particion, (Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")), (Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", minutos, hora_inicio, Nothing})
                            End If
                            ' Same varios_apertura call as in the pending branch.
                            varios_apertura(empresa, num_part, cuenta, particion)
                        End If
                        rej.Close()

                        ' Notification for the on-time fallback, using the event and priority as
                        ' received.
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {empresa, cuenta, particion, evento, prioridad, codigo, descrip & " - (" & usuario & ")", num_part, usuario, "", "", vars_999(0), vars_999(1), vars_999(2), Nothing})
                    End If

                Catch ex As Exception
                    Err.Clear()
                    If rej IsNot Nothing AndAlso rej.State > 0 Then rej.Close()
                    errors_log(ex.Message, "Servicio Eventos - Module2.7 - aperturaCID 3" & empresa & " - " & cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
                End Try
            End If

' Both the matched-user jump and the fallback end here, so rejs9 is closed on every path that does
' not throw.
fin_apertura:
            rejs9.Close()

        Catch ex As Exception
            Err.Clear()
            ' If an exception reaches this handler, rejs9 is closed only when its State is
            ' nonzero, meaning it is open. Its Filter is cleared first, then the reference is
            ' dropped.
            If rejs9 IsNot Nothing Then
                If rejs9.State > 0 Then rejs9.Filter = "" : rejs9.Close()
                rejs9 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - apertura_CID")
            ' Besides the error log, writes an entry to the Windows event log that identifies only
            ' the event code.
            eventlog_control.WriteEntry("Module2.7 - apertura_CID " & codigo)
        End Try
    End Sub

End Module
