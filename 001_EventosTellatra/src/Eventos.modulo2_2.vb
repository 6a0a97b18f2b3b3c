Partial Module Module2_2

    ''' <summary>
    ''' Handles one alarm-panel opening event, passed as a positional array, and records it once
    ''' with a label and priority chosen from two opening-hours checks. It first looks for a row in
    ''' usuarios for the account and partition whose usr value matches the opening user, and names
    ''' the user from that row. When no row matches, the lookup throws, or the event is filtered
    ''' out, a second block records the same event using the description carried in the event. Each
    ''' record goes through temp_dat_id_m2 or hist_dat_id, depending on whether the device has a row
    ''' in deshabilita_est, and then starts a notification thread.
    ''' </summary>
    Friend Sub apertura_CID(array_apertura_m2() As Object)

        '************************************
        'Procedimiento recibe el evento 401
        '************************************

        'Declaraciones

        Dim cta As Object = array_apertura_m2(0) 'cta receptora
        Dim part As Object = array_apertura_m2(1) 'part receptora
        Dim zn As Object = array_apertura_m2(2) 'Número de zona
        ' User code from the event; it is replaced by us_id below when it has no numeric value.
        Dim us As Object = array_apertura_m2(3)
        Dim evento As Object = array_apertura_m2(4)
        Dim prioridad As Object = array_apertura_m2(5)
        Dim descrip_us As Object = array_apertura_m2(6)
        Dim fecha As Object = array_apertura_m2(7)
        Dim hora As Object = array_apertura_m2(8)
        ' Device number; it is the only key used for every deshabilita_est lookup in this method.
        Dim device As Object = array_apertura_m2(9)
        Dim descrip_zn As Object = array_apertura_m2(10)
        Dim cta_polyx As Object = array_apertura_m2(11)
        Dim subsist As Object = array_apertura_m2(12)
        Dim instance As Object = array_apertura_m2(13)
        ' Its length decides whether the usuarios match loop runs at all (see the check below).
        Dim cod_extra As Object = array_apertura_m2(14)
        ' Fallback user identifier, used only when us reads as zero.
        Dim us_id As Object = array_apertura_m2(15) 'userId

    ' Holds the usuarios rows for the account and partition; closed at the end of the method or in
    ' the outer Catch.
    Dim r3 As New ADODB.Recordset
    Dim errores() As String
    ' ReDim errores(3) gives four elements (indexes 0 to 3); only 0 to 2 are set, and they stay
    ' empty, because every notification array copies exactly those three.
    ReDim errores(3)
    errores(0) = ""
    errores(1) = ""
    errores(2) = ""

    ' Any exception not caught by the inner Try blocks lands in the outer Catch, which closes r3
    ' and skips the normal close at the end of the method.
    Try

        ' Val returns 0 for text with no leading number as well as for "0". For example, us =
        ' "ABC" and us_id = 12 make us become 12. VB's And evaluates both sides, so us_id is
        ' compared with zero even when us is non-zero.
        If Val(us) = 0 And us_id > 0 Then
            us = us_id
        End If

        r3 = New ADODB.Recordset
        Dim cmd3 As New ADODB.Command
        cmd3.ActiveConnection = dbs
        ' Both values are bound as ? parameters in the order appended below, so the account and
        ' partition never become part of the SQL text.
        cmd3.CommandText = "select * from usuarios where cuenta_mst = ? and num_part = ?"
        cmd3.Parameters.Append(cmd3.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, CStr(cta)))
        cmd3.Parameters.Append(cmd3.CreateParameter("num_part", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, CStr(part)))
        ' The recordset is only read and walked forward below; the first matching row ends the
        ' walk.
        r3.Open(cmd3, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim r4_abierto As ADODB.Recordset = Nothing
        Dim registrado As Boolean = False
        ' A failure anywhere in the match loop is logged by the Catch below; unless the matched
        ' user's event was already recorded, control then falls through to the second block, which
        ' records the event with descrip_us instead of the user name.
        Try

            ' Len of an empty string or Nothing is 0, so the loop runs for values of up to two
            ' characters. With cod_extra = "ABC" (length 3), the whole match step is skipped and
            ' the second block handles the event.
            If (Len(cod_extra) < 3) Then

                ' When verifica_evento returns False, no user row is checked and the second block
                ' handles the event.
                If verifica_evento(zn, evento) Then

                    ' Rows are checked in recordset order; the first row that matches handles the
                    ' event and leaves the loop through GoTo, so later rows are never checked.
                    While Not r3.EOF

                        ' CInt needs usr to be numeric text; a null or non-numeric usr throws, and
                        ' the inner Catch takes over with no further rows checked.
                        If us_zn1_id(CInt(r3("usr").Value.ToString), us) = True Then 'verificamos que el parametro del sistema en la máscara 1, sea el mismo usuario que aperturó o cerró

                            ' fuera_apert is tested before pasada_apert, so when both would return
                            ' True the event is recorded as out of hours.
                            If fuera_apert(cta, part) = True Then
                                'Verificamos si el usuario está deshabilitado temporalmente
                                Dim r4 As New ADODB.Recordset
                                r4_abierto = r4
                                Dim cmd4 As New ADODB.Command
                                cmd4.ActiveConnection = dbs
                                ' A row for this device in deshabilita_est sends the event to the
                                ' history record instead of the pending one.
                                cmd4.CommandText = "select * from deshabilita_est where numero = ?"
                                cmd4.Parameters.Append(cmd4.CreateParameter("numero", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, CStr(device)))
                                r4.Open(cmd4, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                                ' No matching device row, so the event goes to temp_dat_id_m2. The
                                ' zone label is built as zone plus description, e.g. zn 3 and
                                ' descrip_zn "Front door" give "3 - (Front door)".
                                If (r4.EOF) Then
                                    If idioma = "English" Then
                                        ' Both language variants of the out-of-hours case pass the
                                        ' fixed priority "2" instead of the event's prioridad.
                                        temp_dat_id_m2(cta, fecha, hora, "OPENING AFTER HOURS", "2", zn & " - (" & descrip_zn & ")", r3("nombre").Value.ToString & " - (" & us & ")", part, device, "O", cta_polyx, subsist, instance, "", Nothing)
                                    Else
                                        temp_dat_id_m2(cta, fecha, hora, "APERTURA FUERA DE HORARIO", "2", zn & " - (" & descrip_zn & ")", r3("nombre").Value.ToString & " - (" & us & ")", part, device, "O", cta_polyx, subsist, instance, "", Nothing)
                                    End If
                                    registrado = True
                                    ' The Boolean returned by varios_apertura does not change the
                                    ' flow; it is called for both outcomes of the device check.
                                    If varios_apertura(cta, part, fecha, hora) = True Then
                                    End If
                                Else
                                    ' The device is listed in deshabilita_est, so the event is
                                    ' written through hist_dat_id with a dispatch note in place of
                                    ' pending handling.
                                    If idioma = "English" Then
                                        ' error_codes(13) has 14 slots; hist_dat_id receives slots
                                        ' 0 to 12 filled and slot 13 left Nothing.
                                        Dim error_codes(13) As String
                                        error_codes(0) = cta
                                        error_codes(1) = part
                                        error_codes(2) = zn
                                        error_codes(3) = "OPENING AFTER HOURS"
                                        error_codes(4) = "2"
                                        ' User label from the matched usuarios row, e.g. nombre
                                        ' "Office" and us 5 give "Office - (5)".
                                        error_codes(5) = r3("nombre").Value.ToString & " - (" & us & ")"
                                        error_codes(6) = fecha
                                        error_codes(7) = hora
                                        ' Converting to UTC and back yields local time, so slots 8
                                        ' and 9 hold the processing time (24-hour, e.g. 14:05:09)
                                        ' and the day, separate from the event's own fecha and
                                        ' hora in slots 6 and 7.
                                        error_codes(8) = Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")
                                        error_codes(9) = Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")
                                        ' Fixed dispatch text stored with the history record; the
                                        ' Spanish branch below stores its Spanish equivalent.
                                        error_codes(10) = "Automatic Dispatch System - No Procedure Selected Event"
                                        error_codes(11) = subsist
                                        error_codes(12) = instance
                                        hist_dat_id(error_codes)
                                    Else
                                        Dim error_codes(13) As String
                                        error_codes(0) = cta
                                        error_codes(1) = part
                                        error_codes(2) = zn
                                        error_codes(3) = "APERTURA FUERA DE HORARIO"
                                        error_codes(4) = "2"
                                        error_codes(5) = r3("nombre").Value.ToString & " - (" & us & ")"
                                        error_codes(6) = fecha
                                        error_codes(7) = hora
                                        error_codes(8) = Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")
                                        error_codes(9) = Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")
                                        error_codes(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                                        error_codes(11) = subsist
                                        error_codes(12) = instance
                                        hist_dat_id(error_codes)
                                    End If

                                    registrado = True
                                    ' Called here as well, so varios_apertura runs once per
                                    ' handled event whichever record was written.
                                    varios_apertura(cta, part, fecha, hora)
                                End If

                                ' Closed before the notification starts; the thread only receives
                                ' the string array and never this recordset.
                                r4.Close()

                                If idioma = "English" Then

                                    ' array_dis(14) has 15 slots; slots 0 to 13 are filled and
                                    ' slot 14 is left Nothing. Slot 5 carries the bare zone
                                    ' without its description, and slot 8 carries the user code on
                                    ' its own.
                                    Dim array_dis(14) As String
                                    array_dis(0) = cta
                                    array_dis(1) = fecha
                                    array_dis(2) = hora
                                    array_dis(3) = "OPENING AFTER HOURS"
                                    array_dis(4) = "2"
                                    array_dis(5) = zn
                                    array_dis(6) = r3("nombre").Value.ToString & " - (" & us & ")"
                                    array_dis(7) = part
                                    array_dis(8) = us
                                    array_dis(9) = ""
                                    array_dis(10) = ""
                                    ' Slots 11 to 13 always receive the three empty strings set at
                                    ' the top of the method.
                                    array_dis(11) = errores(0)
                                    array_dis(12) = errores(1)
                                    array_dis(13) = errores(2)

                                    ' thread_sms_whats is overwritten by each call, but every
                                    ' start gets its own freshly built array. The method does not
                                    ' wait for the thread, so it returns while the notification is
                                    ' still running.
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(array_dis)
                                Else
                                    Dim array_dis(14) As String
                                    array_dis(0) = cta
                                    array_dis(1) = fecha
                                    array_dis(2) = hora
                                    array_dis(3) = "APERTURA FUERA DE HORARIO"
                                    array_dis(4) = "2"
                                    array_dis(5) = zn
                                    array_dis(6) = r3("nombre").Value.ToString & " - (" & us & ")"
                                    array_dis(7) = part
                                    array_dis(8) = us
                                    array_dis(9) = ""
                                    array_dis(10) = ""
                                    array_dis(11) = errores(0)
                                    array_dis(12) = errores(1)
                                    array_dis(13) = errores(2)
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(array_dis)

                                End If

                            ElseIf pasada_apert(cta, part) = True Then
                                'Verificamos si el usuario está deshabilitado temporalmente
                                Dim r4 As New ADODB.Recordset
                                r4_abierto = r4
                                ' Reached only when fuera_apert returned False and pasada_apert
                                ' returned True. The device lookup and the record-then-notify
                                ' order are the same as in the out-of-hours branch.
                                Dim cmd4 As New ADODB.Command
                                cmd4.ActiveConnection = dbs
                                cmd4.CommandText = "select * from deshabilita_est where numero = ?"
                                cmd4.Parameters.Append(cmd4.CreateParameter("numero", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, CStr(device)))
                                r4.Open(cmd4, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                                If (r4.EOF) Then
                                    If idioma = "English" Then
                                        temp_dat_id_m2(cta, fecha, hora, "OPENING HOURS LAST", prioridad, zn & " - (" & descrip_zn & ")", r3("nombre").Value.ToString & " - (" & us & ")", part, device, "O", cta_polyx, subsist, instance, "", Nothing)
                                    Else
                                        temp_dat_id_m2(cta, fecha, hora, "APERTURA PASADA DE HORARIO", prioridad, zn & " - (" & descrip_zn & ")", r3("nombre").Value.ToString & " - (" & us & ")", part, device, "O", cta_polyx, subsist, instance, "", Nothing)
                                    End If
                                    registrado = True
                                    ' Return value ignored, as in the out-of-hours branch.
                                    If varios_apertura(cta, part, fecha, hora) = True Then
                                    End If
                                Else
                                    ' The device is listed, so the past-hours event goes to the
                                    ' history record, carrying the event's prioridad in slot 4.
                                    If idioma = "English" Then
                                        Dim error_codes(13) As String
                                        error_codes(0) = cta
                                        error_codes(1) = part
                                        error_codes(2) = zn
                                        error_codes(3) = "OPENING HOURS LAST"
                                        error_codes(4) = prioridad
                                        error_codes(5) = r3("nombre").Value.ToString & " - (" & us & ")"
                                        error_codes(6) = fecha
                                        error_codes(7) = hora
                                        error_codes(8) = Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")
                                        error_codes(9) = Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")
                                        error_codes(10) = "Automatic Dispatch System - No Procedure Selected Event"
                                        error_codes(11) = subsist
                                        error_codes(12) = instance
                                        hist_dat_id(error_codes)
                                    Else
                                        Dim error_codes(13) As String
                                        error_codes(0) = cta
                                        error_codes(1) = part
                                        error_codes(2) = zn
                                        error_codes(3) = "APERTURA PASADA DE HORARIO"
                                        error_codes(4) = prioridad
                                        error_codes(5) = r3("nombre").Value.ToString & " - (" & us & ")"
                                        error_codes(6) = fecha
                                        error_codes(7) = hora
                                        error_codes(8) = Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")
                                        error_codes(9) = Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")
                                        error_codes(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                                        error_codes(11) = subsist
                                        error_codes(12) = instance
                                        hist_dat_id(error_codes)
                                    End If
                                    registrado = True
                                    ' Runs after the history write, matching the pending-record
                                    ' path above.
                                    varios_apertura(cta, part, fecha, hora)
                                End If

                                r4.Close()

                                ' The notification for this case always carries priority "2",
                                ' whatever was stored in the record.
                                If idioma = "English" Then

                                    Dim array_dis(14) As String
                                    array_dis(0) = cta
                                    array_dis(1) = fecha
                                    array_dis(2) = hora
                                    array_dis(3) = "OPENING HOURS LAST"
                                    array_dis(4) = "2"
                                    array_dis(5) = zn
                                    array_dis(6) = r3("nombre").Value.ToString & " - (" & us & ")"
                                    array_dis(7) = part
                                    array_dis(8) = us
                                    array_dis(9) = ""
                                    array_dis(10) = ""
                                    array_dis(11) = errores(0)
                                    array_dis(12) = errores(1)
                                    array_dis(13) = errores(2)

                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(array_dis)
                                Else

                                    Dim array_dis(14) As String
                                    array_dis(0) = cta
                                    array_dis(1) = fecha
                                    array_dis(2) = hora
                                    array_dis(3) = "APERTURA PASADA DE HORARIO"
                                    array_dis(4) = "2"
                                    array_dis(5) = zn
                                    array_dis(6) = r3("nombre").Value.ToString & " - (" & us & ")"
                                    array_dis(7) = part
                                    array_dis(8) = us
                                    array_dis(9) = ""
                                    array_dis(10) = ""
                                    array_dis(11) = errores(0)
                                    array_dis(12) = errores(1)
                                    array_dis(13) = errores(2)
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(array_dis)

                                End If

                            Else

                                ' Neither hours check returned True, so the event keeps its own
                                ' code and priority in every record and notification.
                                Dim r4 As New ADODB.Recordset
                                r4_abierto = r4
                                Dim cmd4 As New ADODB.Command
                                cmd4.ActiveConnection = dbs
                                cmd4.CommandText = "select * from deshabilita_est where numero = ?"
                                cmd4.Parameters.Append(cmd4.CreateParameter("numero", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, CStr(device)))
                                r4.Open(cmd4, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                                If (r4.EOF) Then
                                    ' No language split is needed here, because the event code
                                    ' itself is passed instead of a fixed label.
                                    temp_dat_id_m2(cta, fecha, hora, evento, prioridad, zn & " - (" & descrip_zn & ")", r3("nombre").Value.ToString & " - (" & us & ")", part, device, "O", cta_polyx, subsist, instance, "", Nothing)
                                    registrado = True
                                    If varios_apertura(cta, part, fecha, hora) = True Then
                                    End If
                                Else
                                    If idioma = "English" Then
                                        Dim error_codes(13) As String
                                        error_codes(0) = cta
                                        error_codes(1) = part
                                        error_codes(2) = zn
                                        error_codes(3) = evento
                                        error_codes(4) = prioridad
                                        error_codes(5) = r3("nombre").Value.ToString & " - (" & us & ")"
                                        error_codes(6) = fecha
                                        error_codes(7) = hora
                                        error_codes(8) = Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")
                                        error_codes(9) = Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")
                                        error_codes(10) = "Automatic Dispatch System - No Procedure Selected Event"
                                        error_codes(11) = subsist
                                        error_codes(12) = instance
                                        hist_dat_id(error_codes)
                                    Else
                                        Dim error_codes(13) As String
                                        error_codes(0) = cta
                                        error_codes(1) = part
                                        error_codes(2) = zn
                                        error_codes(3) = evento
                                        error_codes(4) = prioridad
                                        error_codes(5) = r3("nombre").Value.ToString & " - (" & us & ")"
                                        error_codes(6) = fecha
                                        error_codes(7) = hora
                                        error_codes(8) = Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")
                                        error_codes(9) = Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")
                                        error_codes(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                                        error_codes(11) = subsist
                                        error_codes(12) = instance
                                        hist_dat_id(error_codes)
                                    End If

                                    registrado = True
                                    ' Runs for the history outcome too, so every handled opening
                                    ' reaches varios_apertura exactly once.
                                    varios_apertura(cta, part, fecha, hora)
                                End If

                                r4.Close()

                                ' The same fifteen-slot layout as the other notifications, with
                                ' the raw evento and prioridad in slots 3 and 4.
                                Dim array_dis(14) As String
                                array_dis(0) = cta
                                array_dis(1) = fecha
                                array_dis(2) = hora
                                array_dis(3) = evento
                                array_dis(4) = prioridad
                                array_dis(5) = zn
                                array_dis(6) = r3("nombre").Value.ToString & " - (" & us & ")"
                                array_dis(7) = part
                                array_dis(8) = us
                                array_dis(9) = ""
                                array_dis(10) = ""
                                array_dis(11) = errores(0)
                                array_dis(12) = errores(1)
                                array_dis(13) = errores(2)

                                ' Started only after r4 is closed, so the thread never overlaps
                                ' the device lookup.
                                thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(array_dis)
                            End If
                            ' Jumps past the whole descrip_us block straight to closing r3, so a
                            ' matched user is never recorded twice.
                            GoTo no_procedure
                        End If

                        ' Only rows that fail the match get here; a matching row always leaves the
                        ' loop through the GoTo above.
                        r3.MoveNext()
                    End While

                End If


            End If

        Catch ex As Exception

            ' Clears the legacy Err object so no stale error remains after the logged .NET
            ' exception; execution then continues with the second block unless the matched user's
            ' event was already recorded.
            Err.Clear()
            If r4_abierto IsNot Nothing AndAlso r4_abierto.State > 0 Then
                r4_abierto.Close()
            End If
            ' The digit after aperturaCID (1, 2 or 3) tells which Try block logged. The account
            ' follows it directly with no separator, e.g. cta 1234 gives "aperturaCID 11234".
            Call errors_log(ex.Message, "Servicio Eventos - Module2.2 - aperturaCID 1" & cta & " - " & fecha & _
                                    " num_part: " & part & _
                                    " codigo: " & zn & _
                                    " particion:" & hora & _
                                    " descrip: " & descrip_us)
            If registrado Then
                GoTo no_procedure
            End If

        End Try

        ' Reached when the match step was skipped, found no matching row, or threw before the
        ' matched user's event was recorded. The user is then named from descrip_us. This call
        ' sits outside the Try below, so an exception in it goes to the outer Catch.
        If (fuera_apert(cta, part) = True) Then
            Try
                Dim r4 As New ADODB.Recordset
                r4_abierto = r4
                Dim cmd4 As New ADODB.Command
                cmd4.ActiveConnection = dbs
                cmd4.CommandText = "select * from deshabilita_est where numero = ?"
                cmd4.Parameters.Append(cmd4.CreateParameter("numero", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, CStr(device)))
                ' The same device lookup as in the match loop, decided only by whether any row
                ' exists.
                r4.Open(cmd4, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If (r4.EOF) Then
                    If idioma = "English" Then
                        ' User label built from the event's descrip_us, e.g. "Office - (5)",
                        ' because no usuarios row was used.
                        temp_dat_id_m2(cta, fecha, hora, "OPENING AFTER HOURS", "2", zn & " - (" & descrip_zn & ")", descrip_us & " - (" & us & ")", part, device, "O", cta_polyx, subsist, instance, "", Nothing)
                    Else
                        temp_dat_id_m2(cta, fecha, hora, "APERTURA FUERA DE HORARIO", "2", zn & " - (" & descrip_zn & ")", descrip_us & " - (" & us & ")", part, device, "O", cta_polyx, subsist, instance, "", Nothing)
                    End If
                    ' Return value ignored; varios_apertura also runs in the history branch below.
                    If varios_apertura(cta, part, fecha, hora) = True Then
                    End If
                Else
                    ' The device is listed, so the out-of-hours event goes to hist_dat_id with
                    ' priority "2" and the dispatch note.
                    If idioma = "English" Then
                        Dim error_codes(13) As String
                        error_codes(0) = cta
                        error_codes(1) = part
                        error_codes(2) = zn
                        error_codes(3) = "OPENING AFTER HOURS"
                        error_codes(4) = "2"
                        error_codes(5) = descrip_us & " - (" & us & ")"
                        error_codes(6) = fecha
                        error_codes(7) = hora
                        error_codes(8) = Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")
                        error_codes(9) = Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")
                        error_codes(10) = "Automatic Dispatch System - No Procedure Selected Event"
                        error_codes(11) = subsist
                        error_codes(12) = instance
                        hist_dat_id(error_codes)
                    Else
                        Dim error_codes(13) As String
                        error_codes(0) = cta
                        error_codes(1) = part
                        error_codes(2) = zn
                        error_codes(3) = "APERTURA FUERA DE HORARIO"
                        error_codes(4) = "2"
                        error_codes(5) = descrip_us & " - (" & us & ")"
                        error_codes(6) = fecha
                        error_codes(7) = hora
                        error_codes(8) = Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")
                        error_codes(9) = Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")
                        error_codes(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                        error_codes(11) = subsist
                        error_codes(12) = instance
                        hist_dat_id(error_codes)
                    End If

                    ' Keeps the call count at one per event, as on the pending path.
                    varios_apertura(cta, part, fecha, hora)
                End If

                ' r4 is closed here, or in the Catch below when an exception comes first.
                r4.Close()

                ' The notification carries the same fixed label and priority "2" as the record
                ' just written.
                If idioma = "English" Then
                    Dim array_dis(14) As String
                    array_dis(0) = cta
                    array_dis(1) = fecha
                    array_dis(2) = hora
                    array_dis(3) = "OPENING AFTER HOURS"
                    array_dis(4) = "2"
                    array_dis(5) = zn
                    array_dis(6) = descrip_us & " - (" & us & ")"
                    array_dis(7) = part
                    array_dis(8) = us
                    array_dis(9) = ""
                    array_dis(10) = ""
                    array_dis(11) = errores(0)
                    array_dis(12) = errores(1)
                    array_dis(13) = errores(2)

                    ' Not joined; a failure inside the thread is not seen by the Catch below.
                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(array_dis)
                Else
                    Dim array_dis(14) As String
                    array_dis(0) = cta
                    array_dis(1) = fecha
                    array_dis(2) = hora
                    array_dis(3) = "APERTURA FUERA DE HORARIO"
                    array_dis(4) = "2"
                    array_dis(5) = zn
                    array_dis(6) = descrip_us & " - (" & us & ")"
                    array_dis(7) = part
                    array_dis(8) = us
                    array_dis(9) = ""
                    array_dis(10) = ""
                    array_dis(11) = errores(0)
                    array_dis(12) = errores(1)
                    array_dis(13) = errores(2)

                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(array_dis)
                End If

                '*********************************************************************************************
            Catch ex As Exception
                ' A failure here is logged under tag 2 and the method goes on to close r3
                ' normally.
                Err.Clear()
                If r4_abierto IsNot Nothing AndAlso r4_abierto.State > 0 Then r4_abierto.Close()
                ' Same context fields as tag 1, so both logs can be compared for one event.
                Call errors_log(ex.Message, "Servicio Eventos - Module2.2 - aperturaCID 2" & cta & " - " & fecha & _
                                        " num_part: " & part & _
                                        " codigo: " & zn & _
                                        " particion:" & hora & _
                                        " descrip: " & descrip_us)

            End Try
        Else


            ' Tag 3 covers both the past-hours and the plain-event paths below.
            Try

                ' Tested only when fuera_apert returned False, matching the priority order used in
                ' the match loop.
                If (pasada_apert(cta, part) = True) Then

                    Dim r4 As New ADODB.Recordset
                    r4_abierto = r4
                    Dim cmd4 As New ADODB.Command
                    cmd4.ActiveConnection = dbs
                    cmd4.CommandText = "select * from deshabilita_est where numero = ?"
                    cmd4.Parameters.Append(cmd4.CreateParameter("numero", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, CStr(device)))
                    ' Same device lookup; only its emptiness is used.
                    r4.Open(cmd4, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                    If (r4.EOF) Then

                        If idioma = "English" Then
                            ' Both languages pass the event's prioridad here, unlike the
                            ' out-of-hours case.
                            temp_dat_id_m2(cta, fecha, hora, "OPENING HOURS LAST", prioridad, zn & " - (" & descrip_zn & ")", descrip_us & " - (" & us & ")", part, device, "O", cta_polyx, subsist, instance, "", Nothing)
                        Else
                            temp_dat_id_m2(cta, fecha, hora, "APERTURA PASADA DE HORARIO", prioridad, zn & " - (" & descrip_zn & ")", descrip_us & " - (" & us & ")", part, device, "O", cta_polyx, subsist, instance, "", Nothing)
                        End If

                        ' Return value ignored.
                        If varios_apertura(cta, part, fecha, hora) = True Then
                        End If
                    Else
                        ' The device is listed, so the past-hours event goes to the history record
                        ' with the event's prioridad.
                        If idioma = "English" Then
                            Dim error_codes(13) As String
                            error_codes(0) = cta
                            error_codes(1) = part
                            error_codes(2) = zn
                            error_codes(3) = "OPENING HOURS LAST"
                            error_codes(4) = prioridad
                            error_codes(5) = descrip_us & " - (" & us & ")"
                            error_codes(6) = fecha
                            error_codes(7) = hora
                            error_codes(8) = Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")
                            error_codes(9) = Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")
                            error_codes(10) = "Automatic Dispatch System - No Procedure Selected Event"
                            error_codes(11) = subsist
                            error_codes(12) = instance
                            hist_dat_id(error_codes)
                        Else
                            Dim error_codes(13) As String
                            error_codes(0) = cta
                            error_codes(1) = part
                            error_codes(2) = zn
                            error_codes(3) = "APERTURA PASADA DE HORARIO"
                            error_codes(4) = prioridad
                            error_codes(5) = descrip_us & " - (" & us & ")"
                            error_codes(6) = fecha
                            error_codes(7) = hora
                            error_codes(8) = Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")
                            error_codes(9) = Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")
                            error_codes(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                            error_codes(11) = subsist
                            error_codes(12) = instance
                            hist_dat_id(error_codes)
                        End If

                        ' Called for the history outcome as well.
                        varios_apertura(cta, part, fecha, hora)
                    End If

                    ' Closed before the notification thread starts.
                    r4.Close()

                    ' In this block the notification carries the event's prioridad in slot 4.
                    If idioma = "English" Then
                        Dim array_dis(14) As String
                        array_dis(0) = cta
                        array_dis(1) = fecha
                        array_dis(2) = hora
                        array_dis(3) = "OPENING HOURS LAST"
                        array_dis(4) = prioridad
                        array_dis(5) = zn
                        array_dis(6) = descrip_us & " - (" & us & ")"
                        array_dis(7) = part
                        array_dis(8) = us
                        array_dis(9) = ""
                        array_dis(10) = ""
                        array_dis(11) = errores(0)
                        array_dis(12) = errores(1)
                        array_dis(13) = errores(2)

                        ' Same fire-and-forget start; thread_sms_whats keeps only the latest
                        ' thread.
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(array_dis)
                    Else
                        Dim array_dis(14) As String
                        array_dis(0) = cta
                        array_dis(1) = fecha
                        array_dis(2) = hora
                        array_dis(3) = "APERTURA PASADA DE HORARIO"
                        array_dis(4) = prioridad
                        array_dis(5) = zn
                        array_dis(6) = descrip_us & " - (" & us & ")"
                        array_dis(7) = part
                        array_dis(8) = us
                        array_dis(9) = ""
                        array_dis(10) = ""
                        array_dis(11) = errores(0)
                        array_dis(12) = errores(1)
                        array_dis(13) = errores(2)
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(array_dis)
                    End If

                Else
                    ' Neither hours check returned True, so the event is recorded with its own
                    ' code and priority.
                    Dim r4 As New ADODB.Recordset
                    r4_abierto = r4
                    Dim cmd4 As New ADODB.Command
                    cmd4.ActiveConnection = dbs
                    cmd4.CommandText = "select * from deshabilita_est where numero = ?"
                    cmd4.Parameters.Append(cmd4.CreateParameter("numero", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, CStr(device)))
                    r4.Open(cmd4, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                    If (r4.EOF) Then
                        ' The event code and priority pass through unchanged, so no language split
                        ' is needed.
                        temp_dat_id_m2(cta, fecha, hora, evento, prioridad, zn & " - (" & descrip_zn & ")", descrip_us & " - (" & us & ")", part, device, "O", cta_polyx, subsist, instance, "", Nothing)
                        If varios_apertura(cta, part, fecha, hora) = True Then
                        End If
                    Else
                        If idioma = "English" Then
                            Dim error_codes(13) As String
                            error_codes(0) = cta
                            error_codes(1) = part
                            error_codes(2) = zn
                            error_codes(3) = evento
                            error_codes(4) = prioridad
                            error_codes(5) = descrip_us & " - (" & us & ")"
                            error_codes(6) = fecha
                            error_codes(7) = hora
                            error_codes(8) = Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")
                            error_codes(9) = Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")
                            error_codes(10) = "Automatic Dispatch System - No Procedure Selected Event"
                            error_codes(11) = subsist
                            error_codes(12) = instance
                            hist_dat_id(error_codes)
                        Else
                            Dim error_codes(13) As String
                            error_codes(0) = cta
                            error_codes(1) = part
                            error_codes(2) = zn
                            error_codes(3) = evento
                            error_codes(4) = prioridad
                            error_codes(5) = descrip_us & " - (" & us & ")"
                            error_codes(6) = fecha
                            error_codes(7) = hora
                            error_codes(8) = Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")
                            error_codes(9) = Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy")
                            error_codes(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                            error_codes(11) = subsist
                            error_codes(12) = instance
                            hist_dat_id(error_codes)
                        End If

                        ' Runs after the history write, as in every other branch.
                        varios_apertura(cta, part, fecha, hora)
                    End If


                    r4.Close()

                    ' The plain-event notification uses descrip_us in slot 6, because no usuarios
                    ' row was matched.
                    Dim array_dis(14) As String
                    array_dis(0) = cta
                    array_dis(1) = fecha
                    array_dis(2) = hora
                    array_dis(3) = evento
                    array_dis(4) = prioridad
                    array_dis(5) = zn
                    array_dis(6) = descrip_us & " - (" & us & ")"
                    array_dis(7) = part
                    array_dis(8) = us
                    array_dis(9) = ""
                    array_dis(10) = ""
                    array_dis(11) = errores(0)
                    array_dis(12) = errores(1)
                    array_dis(13) = errores(2)

                    ' Started after r4 is closed; the method returns without waiting for it.
                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(array_dis)
                End If


            Catch ex As Exception
                ' Logged under tag 3, after which control continues to the label and r3 is closed.
                Err.Clear()
                If r4_abierto IsNot Nothing AndAlso r4_abierto.State > 0 Then r4_abierto.Close()
                Call errors_log(ex.Message, "Servicio Eventos - Module2.2 - aperturaCID 3" & cta & " - " & fecha & _
                                        " num_part: " & part & _
                                        " codigo: " & zn & _
                                        " particion:" & hora & _
                                        " descrip: " & descrip_us)

            End Try

        End If
' Reached by the GoTo after a matched user, or by falling through after the descrip_us block.
no_procedure:


        ' An exception before this point skips this line; the outer Catch then closes r3 instead.
        r3.Close()

    Catch ex As Exception

        ' Entered for failures outside the inner Try blocks, such as opening r3 or the first
        ' fuera_apert call.
        Err.Clear()
        If r3 IsNot Nothing Then
            ' State above 0 means r3 is still open, so it is closed only then; a recordset that
            ' failed to open is only released.
            If r3.State > 0 Then
                r3.Filter = ""
                r3.Close()
            End If
            ' Releases the reference so this call keeps no recordset after it ends.
            r3 = Nothing
        End If

        ' Logged without the account or date context that the inner Catch blocks add.
        Call errors_log(ex.Message, "Servicio Eventos - Module2.2 - apertura_CID")
        ' Only the zone is written to the Windows event log, so this entry can be told apart from
        ' the inner failures, which go only to errors_log.
        eventlog_control.WriteEntry("Module2.2 - apertura_CID " & zn)

    End Try
End Sub
End Module
