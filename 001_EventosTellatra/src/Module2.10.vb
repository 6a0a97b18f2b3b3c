Imports ADODB
Imports System.Threading
Partial Module Module2

    ''' <summary>
    ''' Handles one alarm-panel opening event passed as a positional object array, records it for
    ''' the monitoring center and starts a background SMS and e-mail notification. It first searches
    ''' the users of the account and partition for the one who opened the panel, and labels the
    ''' event with that user's name. If no user matches, or the user pass is skipped or fails, a
    ''' fallback pass labels it with the zone or partition description instead. Each pass picks a
    ''' label in a fixed order: after-hours, then past-schedule, then the event's own description.
    ''' </summary>
    Friend Sub apertura_CID(array_apertura_m0 As Object())

        ' Values are read only by position, so the caller must fill all sixteen slots (0 to 15) in
        ' exactly this order; a shifted slot would silently put, for example, the time into the
        ' date field.
        Dim cuenta_m0 = array_apertura_m0(0)
        Dim num_part_m0 = array_apertura_m0(1)
        Dim cod_evento = array_apertura_m0(2)
        Dim nombre_us = array_apertura_m0(3)
        Dim desc_cod_evento = array_apertura_m0(4)
        Dim part_zona = array_apertura_m0(5)
        Dim desc_part_zona = array_apertura_m0(6)
        Dim hora_m0 = array_apertura_m0(7)
        Dim fecha_m0 = array_apertura_m0(8)
        Dim tipo_evento_eventos = array_apertura_m0(9)
        Dim desc_tipo_evento_eventos = array_apertura_m0(10)
        Dim critico_certificador = array_apertura_m0(11)
        Dim id_cliente_struc_cliente = array_apertura_m0(12)
        Dim codigo_motivo = array_apertura_m0(13)
        Dim dato_cid = array_apertura_m0(14)
        Dim usercode = array_apertura_m0(15)

        Dim rs_apertura_us As New ADODB.Recordset
        Dim usuario_procesado As Boolean = False
        Dim rs_rec_evento_deshabilita As ADODB.Recordset
        ' The array has four slots, but only indexes 0 to 2 are used. They stay empty strings here
        ' and are copied into slots 11 to 13 of every notification payload.
        Dim v_hist_procesado(3) As String

        v_hist_procesado(0) = ""
        v_hist_procesado(1) = ""
        v_hist_procesado(2) = ""


        Try


            ' A user code entered by hand takes the place of the panel's user value only when that
            ' value is not a number above zero. For example, nombre_us "000" or "" gives Val 0, so
            ' a usercode of 7 replaces it. A nombre_us of "12" is kept.
            If Val(nombre_us) = 0 And usercode > 0 Then 'comprueba si en el descorbierto han asignado un codigo de usuario manualmente
                nombre_us = usercode
            End If


            rs_apertura_us = New ADODB.Recordset
            ' Loads every user of this account and partition, read-only. Appending "" turns a
            ' Nothing value into an empty string, and doubling single quotes keeps a value such
            ' as O'Brien inside the SQL literal.
            rs_apertura_us.Open("select * from usuarios where cuenta_mst = '" & Replace(cuenta_m0 & "", "'", "''") & "' and num_part = '" & Replace(num_part_m0 & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' Errors in the user pass are logged here, and execution then continues into the
            ' fallback pass below unless the matched user's event was already recorded.
            Try


                ' The user pass runs only when the CID data is shorter than three characters,
                ' which includes an empty value. Longer CID data goes straight to the fallback
                ' pass, labelled with the zone description.
                If Len(dato_cid) < 3 Then

                    ' When verifica_evento returns False, the loop is skipped and the fallback
                    ' pass handles the event.
                    If verifica_evento(cod_evento, desc_cod_evento) Then

                        ' Rows are scanned in the order the recordset returns them. Only the first
                        ' row that matches is used, because the match branch jumps straight to
                        ' cierra_rs.
                        Do While rs_apertura_us.EOF = False

                            ' The row's usr field is compared with nombre_us, which may be the
                            ' manual code from above. Only a matching row gives the name shown in
                            ' the event as "name - (user)".
                            If us_zn1_id(rs_apertura_us.Fields("usr").Value.ToString, nombre_us) Then

                                ' The after-hours check is made first, so an opening that is both
                                ' after hours and past schedule is recorded only as after hours.
                                ' pasada_apert is never consulted in that case.
                                If fuera_apert(cuenta_m0, num_part_m0) Then

                                    rs_rec_evento_deshabilita = New ADODB.Recordset

                                    ' Looks up the event type in deshabilita_est. A row there
                                    ' means this type needs no operator work and is recorded as
                                    ' already dispatched; no row means it is left pending.
                                    rs_rec_evento_deshabilita.Open("select * from deshabilita_est where numero = '" & Replace(tipo_evento_eventos & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                    ' No row was found, so the event goes to the pending list
                                    ' through temp_dat_id_m0 with status "O". The language setting
                                    ' only changes the label text.
                                    If rs_rec_evento_deshabilita.EOF Then

                                        If idioma = "English" Then
                                            ' The event column combines the code and the type
                                            ' description, for example "1401 - (Opening)". The
                                            ' user column combines the user's name with the code,
                                            ' as "name - (user)".
                                            temp_dat_id_m0(cuenta_m0, hora_m0, fecha_m0, "OPENING AFTER HOURS", "2", cod_evento & " - (" & desc_tipo_evento_eventos & ")", rs_apertura_us.Fields("nombre").Value.ToString & " - (" & nombre_us & ")", num_part_m0, tipo_evento_eventos, "O", critico_certificador, id_cliente_struc_cliente, codigo_motivo, "", Nothing)
                                        Else
                                            temp_dat_id_m0(cuenta_m0, hora_m0, fecha_m0, "APERTURA FUERA DE HORARIO", "2", cod_evento & " - (" & desc_tipo_evento_eventos & ")", rs_apertura_us.Fields("nombre").Value.ToString & " - (" & nombre_us & ")", num_part_m0, tipo_evento_eventos, "O", critico_certificador, id_cliente_struc_cliente, codigo_motivo, "", Nothing)
                                        End If


                                        usuario_procesado = True
                                        ' varios_apertura is called on both branches, pending and
                                        ' dispatched, with the same account, partition, time and
                                        ' date. Its result is not used here.
                                        If varios_apertura(cuenta_m0, num_part_m0, hora_m0, fecha_m0) Then

                                        End If

                                    Else

                                        If idioma = "English" Then
                                            ' The first time and date are the panel's own event
                                            ' time. The second pair is the moment of processing,
                                            ' in local time (HH:mm:ss, then day-first dd/MM/yyyy),
                                            ' so the history shows both when the event happened
                                            ' and when it was closed.
                                            hist_dat_id_m0(cuenta_m0, num_part_m0, cod_evento, "OPENING AFTER HOURS", "2", rs_apertura_us.Fields("nombre").Value.ToString & " - (" & nombre_us & ")", hora_m0, fecha_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", id_cliente_struc_cliente, codigo_motivo, Nothing)
                                        Else
                                            hist_dat_id_m0(cuenta_m0, num_part_m0, cod_evento, "APERTURA FUERA DE HORARIO", "2", rs_apertura_us.Fields("nombre").Value.ToString & " - (" & nombre_us & ")", hora_m0, fecha_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", id_cliente_struc_cliente, codigo_motivo, Nothing)
                                        End If

                                        usuario_procesado = True
                                        varios_apertura(cuenta_m0, num_part_m0, hora_m0, fecha_m0)

                                    End If

                                    ' Only the lookup recordset is closed here. The users
                                    ' recordset stays open until cierra_rs.
                                    rs_rec_evento_deshabilita.Close()

                                    If idioma = "English" Then
                                        ' The payload has fifteen slots, but only 0 to 13 are
                                        ' filled, so slot 14 stays Nothing. Slot 3 carries the
                                        ' same label that was recorded, slot 6 the display name
                                        ' and slot 8 the raw user code; slots 9 and 10 are sent
                                        ' empty.
                                        Dim data_b_ap(14) As String
                                        data_b_ap(0) = cuenta_m0
                                        data_b_ap(1) = hora_m0
                                        data_b_ap(2) = fecha_m0
                                        data_b_ap(3) = "OPENING AFTER HOURS"
                                        data_b_ap(4) = "2"
                                        data_b_ap(5) = cod_evento
                                        data_b_ap(6) = rs_apertura_us.Fields("nombre").Value.ToString & " - (" & nombre_us & ")"
                                        data_b_ap(7) = num_part_m0
                                        data_b_ap(8) = nombre_us
                                        data_b_ap(9) = ""
                                        data_b_ap(10) = ""
                                        data_b_ap(11) = v_hist_procesado(0)
                                        data_b_ap(12) = v_hist_procesado(1)
                                        data_b_ap(13) = v_hist_procesado(2)
                                        ' A new thread is started for each event and this method
                                        ' does not wait for it. The shared thread_sms_whats
                                        ' reference is overwritten on every call, so it only ever
                                        ' points at the latest notification thread.
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(data_b_ap)
                                    Else
                                        Dim data_b_ap(14) As String
                                        data_b_ap(0) = cuenta_m0
                                        data_b_ap(1) = hora_m0
                                        data_b_ap(2) = fecha_m0
                                        data_b_ap(3) = "APERTURA FUERA DE HORARIO"
                                        data_b_ap(4) = "2"
                                        data_b_ap(5) = cod_evento
                                        data_b_ap(6) = rs_apertura_us.Fields("nombre").Value.ToString & " - (" & nombre_us & ")"
                                        data_b_ap(7) = num_part_m0
                                        data_b_ap(8) = nombre_us
                                        data_b_ap(9) = ""
                                        data_b_ap(10) = ""
                                        data_b_ap(11) = v_hist_procesado(0)
                                        data_b_ap(12) = v_hist_procesado(1)
                                        data_b_ap(13) = v_hist_procesado(2)
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(data_b_ap)
                                    End If

                                ElseIf pasada_apert(cuenta_m0, num_part_m0) Then

                                    ' Reached only when the opening is not after hours. It follows
                                    ' the same steps as the after-hours branch (lookup, record,
                                    ' varios_apertura, notify) with the past-schedule label.
                                    rs_rec_evento_deshabilita = New ADODB.Recordset

                                    rs_rec_evento_deshabilita.Open("select * from deshabilita_est where numero = '" & Replace(tipo_evento_eventos & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                    If rs_rec_evento_deshabilita.EOF Then

                                        If idioma = "English" Then
                                            temp_dat_id_m0(cuenta_m0, hora_m0, fecha_m0, "OPENING HOURS LAST", part_zona, cod_evento & " - (" & desc_tipo_evento_eventos & ")", rs_apertura_us.Fields("nombre").Value.ToString & " - (" & nombre_us & ")", num_part_m0, tipo_evento_eventos, "O", critico_certificador, id_cliente_struc_cliente, codigo_motivo, "", Nothing)
                                        Else
                                            temp_dat_id_m0(cuenta_m0, hora_m0, fecha_m0, "APERTURA PASADA DE HORARIO", part_zona, cod_evento & " - (" & desc_tipo_evento_eventos & ")", rs_apertura_us.Fields("nombre").Value.ToString & " - (" & nombre_us & ")", num_part_m0, tipo_evento_eventos, "O", critico_certificador, id_cliente_struc_cliente, codigo_motivo, "", Nothing)
                                        End If

                                        usuario_procesado = True
                                        If varios_apertura(cuenta_m0, num_part_m0, hora_m0, fecha_m0) Then

                                        End If

                                    Else

                                        If idioma = "English" Then
                                            hist_dat_id_m0(cuenta_m0, num_part_m0, cod_evento, "OPENING HOURS LAST", part_zona, rs_apertura_us.Fields("nombre").Value.ToString & " - (" & nombre_us & ")", hora_m0, fecha_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", id_cliente_struc_cliente, codigo_motivo, Nothing)
                                        Else
                                            hist_dat_id_m0(cuenta_m0, num_part_m0, cod_evento, "APERTURA PASADA DE HORARIO", part_zona, rs_apertura_us.Fields("nombre").Value.ToString & " - (" & nombre_us & ")", hora_m0, fecha_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", id_cliente_struc_cliente, codigo_motivo, Nothing)
                                        End If

                                        usuario_procesado = True
                                        varios_apertura(cuenta_m0, num_part_m0, hora_m0, fecha_m0)
                                    End If

                                    rs_rec_evento_deshabilita.Close()

                                    If idioma = "English" Then
                                        Dim data_b_ap(14) As String
                                        data_b_ap(0) = cuenta_m0
                                        data_b_ap(1) = hora_m0
                                        data_b_ap(2) = fecha_m0
                                        data_b_ap(3) = "OPENING HOURS LAST"
                                        data_b_ap(4) = "2"
                                        data_b_ap(5) = cod_evento
                                        data_b_ap(6) = rs_apertura_us.Fields("nombre").Value.ToString & " - (" & nombre_us & ")"
                                        data_b_ap(7) = num_part_m0
                                        data_b_ap(8) = nombre_us
                                        data_b_ap(9) = ""
                                        data_b_ap(10) = ""
                                        data_b_ap(11) = v_hist_procesado(0)
                                        data_b_ap(12) = v_hist_procesado(1)
                                        data_b_ap(13) = v_hist_procesado(2)
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(data_b_ap)
                                    Else
                                        Dim data_b_ap(14) As String
                                        data_b_ap(0) = cuenta_m0
                                        data_b_ap(1) = hora_m0
                                        data_b_ap(2) = fecha_m0
                                        data_b_ap(3) = "APERTURA PASADA DE HORARIO"
                                        data_b_ap(4) = "2"
                                        data_b_ap(5) = cod_evento
                                        data_b_ap(6) = rs_apertura_us.Fields("nombre").Value.ToString & " - (" & nombre_us & ")"
                                        data_b_ap(7) = num_part_m0
                                        data_b_ap(8) = nombre_us
                                        data_b_ap(9) = ""
                                        data_b_ap(10) = ""
                                        data_b_ap(11) = v_hist_procesado(0)
                                        data_b_ap(12) = v_hist_procesado(1)
                                        data_b_ap(13) = v_hist_procesado(2)
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(data_b_ap)
                                    End If


                                Else

                                    ' Neither schedule check matched, so the event keeps the
                                    ' description the caller supplied.
                                    rs_rec_evento_deshabilita = New ADODB.Recordset

                                    rs_rec_evento_deshabilita.Open("select * from deshabilita_est where numero = '" & Replace(tipo_evento_eventos & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)


                                    If rs_rec_evento_deshabilita.EOF Then

                                        ' No language branch is needed because desc_cod_evento
                                        ' already comes from the caller in whatever language it
                                        ' was stored.
                                        temp_dat_id_m0(cuenta_m0, hora_m0, fecha_m0, desc_cod_evento, part_zona, cod_evento & " - (" & desc_tipo_evento_eventos & ")", rs_apertura_us.Fields("nombre").Value.ToString & " - (" & nombre_us & ")", num_part_m0, tipo_evento_eventos, "O", critico_certificador, id_cliente_struc_cliente, codigo_motivo, "", Nothing)
                                        usuario_procesado = True
                                        If varios_apertura(cuenta_m0, num_part_m0, hora_m0, fecha_m0) Then

                                        End If
                                    Else

                                        If idioma = "English" Then
                                            hist_dat_id_m0(cuenta_m0, num_part_m0, cod_evento, desc_cod_evento, part_zona, rs_apertura_us.Fields("nombre").Value.ToString & " - (" & nombre_us & ")", hora_m0, fecha_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", id_cliente_struc_cliente, codigo_motivo, Nothing)
                                        Else
                                            hist_dat_id_m0(cuenta_m0, num_part_m0, cod_evento, desc_cod_evento, part_zona, rs_apertura_us.Fields("nombre").Value.ToString & " - (" & nombre_us & ")", hora_m0, fecha_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", id_cliente_struc_cliente, codigo_motivo, Nothing)
                                        End If

                                        usuario_procesado = True
                                        varios_apertura(cuenta_m0, num_part_m0, hora_m0, fecha_m0)
                                    End If

                                    rs_rec_evento_deshabilita.Close()

                                    ' Unlike the schedule branches, slots 3 and 4 carry the
                                    ' caller's description and part_zona instead of a fixed label
                                    ' and "2".
                                    Dim data_b_ap(14) As String
                                    data_b_ap(0) = cuenta_m0
                                    data_b_ap(1) = hora_m0
                                    data_b_ap(2) = fecha_m0
                                    data_b_ap(3) = desc_cod_evento
                                    data_b_ap(4) = part_zona
                                    data_b_ap(5) = cod_evento
                                    data_b_ap(6) = rs_apertura_us.Fields("nombre").Value.ToString & " - (" & nombre_us & ")"
                                    data_b_ap(7) = num_part_m0
                                    data_b_ap(8) = nombre_us
                                    data_b_ap(9) = ""
                                    data_b_ap(10) = ""
                                    data_b_ap(11) = v_hist_procesado(0)
                                    data_b_ap(12) = v_hist_procesado(1)
                                    data_b_ap(13) = v_hist_procesado(2)
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(data_b_ap)

                                End If

                                ' Leaving here after the first matching user skips the rest of the
                                ' rows and the whole fallback pass, so each event is recorded and
                                ' notified once on this path.
                                GoTo cierra_rs

                            End If

                            ' Only rows whose user did not match reach this line. If the loop ends
                            ' with no match, control falls through to the fallback pass.
                            rs_apertura_us.MoveNext()

                        Loop


                    End If

                End If


            Catch ex As Exception
                ' This handler logs the error; the fallback pass runs only when no event had been
                ' recorded yet.
                Err.Clear()
                If rs_rec_evento_deshabilita IsNot Nothing AndAlso rs_rec_evento_deshabilita.State > 0 Then rs_rec_evento_deshabilita.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - aperturaCID 1" & cuenta_m0 & " - " & hora_m0 & " num_part: " & num_part_m0 & " codigo: " & cod_evento & " particion:" & fecha_m0 & " descrip: " & desc_part_zona)
                If usuario_procesado Then GoTo cierra_rs
            End Try


            ' Fallback pass: reached whenever the user pass did not jump to cierra_rs. The
            ' schedule checks are made again, in the same order, for the account and partition.
            If fuera_apert(cuenta_m0, num_part_m0) Then
                Try

                    rs_rec_evento_deshabilita = New ADODB.Recordset
                    rs_rec_evento_deshabilita.Open("select * from deshabilita_est where numero = '" & Replace(tipo_evento_eventos & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If rs_rec_evento_deshabilita.EOF Then
                        If idioma = "English" Then

                            ' With no matched user record, the display name uses the zone or
                            ' partition description in place of the user's name, still followed by
                            ' the user code in parentheses.
                            temp_dat_id_m0(cuenta_m0, hora_m0, fecha_m0, "OPENING AFTER HOURS", "2", cod_evento & " - (" & desc_tipo_evento_eventos & ")", desc_part_zona & " - (" & nombre_us & ")", num_part_m0, tipo_evento_eventos, "O", critico_certificador, id_cliente_struc_cliente, codigo_motivo, "", Nothing)
                        Else
                            temp_dat_id_m0(cuenta_m0, hora_m0, fecha_m0, "APERTURA FUERA DE HORARIO", "2", cod_evento & " - (" & desc_tipo_evento_eventos & ")", desc_part_zona & " - (" & nombre_us & ")", num_part_m0, tipo_evento_eventos, "O", critico_certificador, id_cliente_struc_cliente, codigo_motivo, "", Nothing)
                        End If


                        If varios_apertura(cuenta_m0, num_part_m0, hora_m0, fecha_m0) Then

                        End If
                    Else
                        If idioma = "English" Then
                            hist_dat_id_m0(cuenta_m0, num_part_m0, cod_evento, "OPENING AFTER HOURS", "2", desc_part_zona & " - (" & nombre_us & ")", hora_m0, fecha_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", id_cliente_struc_cliente, codigo_motivo, Nothing)
                        Else
                            hist_dat_id_m0(cuenta_m0, num_part_m0, cod_evento, "APERTURA FUERA DE HORARIO", "2", desc_part_zona & " - (" & nombre_us & ")", hora_m0, fecha_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", id_cliente_struc_cliente, codigo_motivo, Nothing)
                        End If
                        varios_apertura(cuenta_m0, num_part_m0, hora_m0, fecha_m0)
                    End If

                    rs_rec_evento_deshabilita.Close()

                    If idioma = "English" Then
                        Dim data_b_ap(14) As String
                        data_b_ap(0) = cuenta_m0
                        data_b_ap(1) = hora_m0
                        data_b_ap(2) = fecha_m0
                        data_b_ap(3) = "OPENING AFTER HOURS"
                        data_b_ap(4) = "2"
                        data_b_ap(5) = cod_evento
                        data_b_ap(6) = desc_part_zona & " - (" & nombre_us & ")"
                        data_b_ap(7) = num_part_m0
                        data_b_ap(8) = nombre_us
                        data_b_ap(9) = ""
                        data_b_ap(10) = ""
                        data_b_ap(11) = v_hist_procesado(0)
                        data_b_ap(12) = v_hist_procesado(1)
                        data_b_ap(13) = v_hist_procesado(2)
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(data_b_ap)
                    Else
                        Dim data_b_ap(14) As String
                        data_b_ap(0) = cuenta_m0
                        data_b_ap(1) = hora_m0
                        data_b_ap(2) = fecha_m0
                        data_b_ap(3) = "APERTURA FUERA DE HORARIO"
                        data_b_ap(4) = "2"
                        data_b_ap(5) = cod_evento
                        data_b_ap(6) = desc_part_zona & " - (" & nombre_us & ")"
                        data_b_ap(7) = num_part_m0
                        data_b_ap(8) = nombre_us
                        data_b_ap(9) = ""
                        data_b_ap(10) = ""
                        data_b_ap(11) = v_hist_procesado(0)
                        data_b_ap(12) = v_hist_procesado(1)
                        data_b_ap(13) = v_hist_procesado(2)
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(data_b_ap)
                    End If


                Catch ex As Exception
                    Err.Clear()
                    If rs_rec_evento_deshabilita IsNot Nothing AndAlso rs_rec_evento_deshabilita.State > 0 Then rs_rec_evento_deshabilita.Close()
                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - aperturaCID 2" & cuenta_m0 & " - " & hora_m0 & " num_part: " & num_part_m0 & " codigo: " & cod_evento & " particion:" & fecha_m0 & " descrip: " & desc_part_zona)
                End Try

            Else

                Try

                    ' Past schedule is checked only when the opening is not after hours, which
                    ' keeps the same priority as in the user pass.
                    If pasada_apert(cuenta_m0, num_part_m0) Then

                        rs_rec_evento_deshabilita = New ADODB.Recordset

                        rs_rec_evento_deshabilita.Open("select * from deshabilita_est where numero = '" & Replace(tipo_evento_eventos & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If rs_rec_evento_deshabilita.EOF Then
                            If idioma = "English" Then

                                temp_dat_id_m0(cuenta_m0, hora_m0, fecha_m0, "OPENING HOURS LAST", part_zona, cod_evento & " - (" & desc_tipo_evento_eventos & ")", desc_part_zona & " - (" & nombre_us & ")", num_part_m0, tipo_evento_eventos, "O", critico_certificador, id_cliente_struc_cliente, codigo_motivo, "", Nothing)
                            Else

                                temp_dat_id_m0(cuenta_m0, hora_m0, fecha_m0, "APERTURA PASADA DE HORARIO", part_zona, cod_evento & " - (" & desc_tipo_evento_eventos & ")", desc_part_zona & " - (" & nombre_us & ")", num_part_m0, tipo_evento_eventos, "O", critico_certificador, id_cliente_struc_cliente, codigo_motivo, "", Nothing)
                            End If

                            If varios_apertura(cuenta_m0, num_part_m0, hora_m0, fecha_m0) Then

                            End If

                        Else

                            If idioma = "English" Then

                                hist_dat_id_m0(cuenta_m0, num_part_m0, cod_evento, "OPENING HOURS LAST", part_zona, desc_part_zona & " - (" & nombre_us & ")", hora_m0, fecha_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", id_cliente_struc_cliente, codigo_motivo, Nothing)

                            Else

                                hist_dat_id_m0(cuenta_m0, num_part_m0, cod_evento, "APERTURA PASADA DE HORARIO", part_zona, desc_part_zona & " - (" & nombre_us & ")", hora_m0, fecha_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", id_cliente_struc_cliente, codigo_motivo, Nothing)

                            End If
                            varios_apertura(cuenta_m0, num_part_m0, hora_m0, fecha_m0)

                        End If


                        rs_rec_evento_deshabilita.Close()


                        If idioma = "English" Then

                            Dim data_b_ap(14) As String
                            data_b_ap(0) = cuenta_m0
                            data_b_ap(1) = hora_m0
                            data_b_ap(2) = fecha_m0
                            data_b_ap(3) = "OPENING HOURS LAST"
                            ' In the fallback past-schedule case, slot 4 of the payload carries
                            ' part_zona, not the "2" used for after-hours payloads.
                            data_b_ap(4) = part_zona
                            data_b_ap(5) = cod_evento
                            data_b_ap(6) = desc_part_zona & " - (" & nombre_us & ")"
                            data_b_ap(7) = num_part_m0
                            data_b_ap(8) = nombre_us
                            data_b_ap(9) = ""
                            data_b_ap(10) = ""
                            data_b_ap(11) = v_hist_procesado(0)
                            data_b_ap(12) = v_hist_procesado(1)
                            data_b_ap(13) = v_hist_procesado(2)
                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(data_b_ap)

                        Else

                            Dim data_b_ap(14) As String
                            data_b_ap(0) = cuenta_m0
                            data_b_ap(1) = hora_m0
                            data_b_ap(2) = fecha_m0
                            data_b_ap(3) = "APERTURA PASADA DE HORARIO"
                            data_b_ap(4) = part_zona
                            data_b_ap(5) = cod_evento
                            data_b_ap(6) = desc_part_zona & " - (" & nombre_us & ")"
                            data_b_ap(7) = num_part_m0
                            data_b_ap(8) = nombre_us
                            data_b_ap(9) = ""
                            data_b_ap(10) = ""
                            data_b_ap(11) = v_hist_procesado(0)
                            data_b_ap(12) = v_hist_procesado(1)
                            data_b_ap(13) = v_hist_procesado(2)
                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(data_b_ap)
                        End If


                    Else

                        ' Neither schedule check matched in the fallback either, so the caller's
                        ' event description is used with the zone description as the name.
                        rs_rec_evento_deshabilita = New ADODB.Recordset

                        rs_rec_evento_deshabilita.Open("select * from deshabilita_est where numero = '" & Replace(tipo_evento_eventos & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If rs_rec_evento_deshabilita.EOF Then
                            ' The record is written with status "O", the same as in every other
                            ' pending case in this method.
                            temp_dat_id_m0(cuenta_m0, hora_m0, fecha_m0, desc_cod_evento, part_zona, cod_evento & " - (" & desc_tipo_evento_eventos & ")", desc_part_zona & " - (" & nombre_us & ")", num_part_m0, tipo_evento_eventos, "O", critico_certificador, id_cliente_struc_cliente, codigo_motivo, "", Nothing)
                            If varios_apertura(cuenta_m0, num_part_m0, hora_m0, fecha_m0) Then

                            End If
                        Else
                            If idioma = "English" Then
                                hist_dat_id_m0(cuenta_m0, num_part_m0, cod_evento, desc_cod_evento, part_zona, desc_part_zona & " - (" & nombre_us & ")", hora_m0, fecha_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", id_cliente_struc_cliente, codigo_motivo, Nothing)
                            Else
                                hist_dat_id_m0(cuenta_m0, num_part_m0, cod_evento, desc_cod_evento, part_zona, desc_part_zona & " - (" & nombre_us & ")", hora_m0, fecha_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", id_cliente_struc_cliente, codigo_motivo, Nothing)
                            End If
                            varios_apertura(cuenta_m0, num_part_m0, hora_m0, fecha_m0)
                        End If

                        rs_rec_evento_deshabilita.Close()

                        Dim data_b_ap(14) As String
                        data_b_ap(0) = cuenta_m0
                        data_b_ap(1) = hora_m0
                        data_b_ap(2) = fecha_m0
                        data_b_ap(3) = desc_cod_evento
                        data_b_ap(4) = part_zona
                        data_b_ap(5) = cod_evento
                        data_b_ap(6) = desc_part_zona & " - (" & nombre_us & ")"
                        data_b_ap(7) = num_part_m0
                        data_b_ap(8) = nombre_us
                        data_b_ap(9) = ""
                        data_b_ap(10) = ""
                        data_b_ap(11) = v_hist_procesado(0)
                        data_b_ap(12) = v_hist_procesado(1)
                        data_b_ap(13) = v_hist_procesado(2)
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(data_b_ap)

                    End If

                Catch ex As Exception
                    Err.Clear()
                    If rs_rec_evento_deshabilita IsNot Nothing AndAlso rs_rec_evento_deshabilita.State > 0 Then rs_rec_evento_deshabilita.Close()
                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - aperturaCID 3" & cuenta_m0 & " - " & hora_m0 & " num_part: " & num_part_m0 & " codigo: " & cod_evento & " particion:" & fecha_m0 & " descrip: " & desc_part_zona)
                End Try

            End If

' Both paths end here: the jump after a matched user, and the normal end of the fallback pass.
cierra_rs:
            rs_apertura_us.Close()

        Catch ex As Exception
            Err.Clear()
            ' An error outside the inner handlers (for example while opening the users query)
            ' lands here. The users recordset is closed only if it is still open (State above
            ' zero), and then released.
            If rs_apertura_us IsNot Nothing Then
                If rs_apertura_us.State > 0 Then
                    rs_apertura_us.Filter = ""
                    rs_apertura_us.Close()
                End If
                rs_apertura_us = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.0 - apertura_CID")
            ' Besides the error log, a line with the event code is written to the Windows event
            ' log, so a failed opening can be traced per event.
            eventlog_control.WriteEntry("Module2.0 - apertura_CID " & cod_evento)
        End Try


    End Sub
End Module
