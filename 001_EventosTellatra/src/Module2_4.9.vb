Imports ADODB

Partial Module Module2_4
    ''' <summary>
    ''' Classifies one opening event and sends it either to the operator queue or straight to
    ''' history, then starts a notification thread. The account's user rows for the event's
    ''' partition are searched first. If none applies, a second pass runs the same classification
    ''' using the keypad value instead of a user name. The order of checks is fixed: after-hours
    ''' first, then past-hours, then the event's own description. The first check that returns True
    ''' wins, so an event never gets two of these labels.
    ''' </summary>
    Friend Sub apertura_CID(ByVal array_apertura_m4 As Object())

            ' The caller must supply at least 16 elements in this order; every value stays a
            ' late-bound Object, so comparisons and concatenations below follow Visual Basic's
            ' loose conversion rules.
            Dim num_evento As Object = array_apertura_m4(0)
            Dim num_part_m As Object = array_apertura_m4(1)
            Dim cod As Object = array_apertura_m4(2)
            Dim part_m As Object = array_apertura_m4(3)
            Dim desc_m As Object = array_apertura_m4(4)
            Dim observ_m As Object = array_apertura_m4(5)
            Dim tecla As Object = array_apertura_m4(6)
            Dim fecha As Object = array_apertura_m4(7)
            Dim tiempo As Object = array_apertura_m4(8)
            Dim tel_fun As Object = array_apertura_m4(9)
            Dim func_Aper As Object = array_apertura_m4(10)
            Dim op_Aper As Object = array_apertura_m4(11)
            Dim sup As Object = array_apertura_m4(12)
            Dim cod_flota As Object = array_apertura_m4(13)
            Dim cuenta_m As Object = array_apertura_m4(14)
            Dim user_m As Object = array_apertura_m4(15)

            ' The user recordset is opened inside the outer Try and closed either at fin_apertura
            ' or in the outer Catch, whichever path is taken.
            Dim rs8 As New Recordset
            Dim rs_his8 As Recordset
            Dim evento_registrado As Boolean = False

            ' Only slots 0 to 2 are read later, where they become elements 11 to 13 of each
            ' notification array, so every notification built once per call carries three empty
            ' strings there.
            Dim array_tod_dat_m As String()
            ReDim array_tod_dat_m(3)
            array_tod_dat_m(0) = ""
            array_tod_dat_m(1) = ""
            array_tod_dat_m(2) = ""

            Try

                ' When the partition text is empty or non-numeric, Val gives 0 and the user number
                ' is used in its place. For example, part_m "" with user_m 7 makes every label
                ' below end in " - (7)". And is not short-circuited, so user_m is compared even
                ' when the first test fails.
                If Val(part_m) = 0 And user_m > 0 Then
                    part_m = user_m
                End If

                rs8 = New Recordset
                ' Doubling single quotes keeps a value containing an apostrophe inside the SQL
                ' literal. The event number is matched against cuenta_mst and the partition
                ' against num_part, giving the candidate user rows for the first pass.
                rs8.Open("select * from usuarios where cuenta_mst = '" & Replace(num_evento & "", "'", "''") & "' and num_part = '" & Replace(num_part_m & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                Try

                    ' The user-row search runs only for short account values, below three
                    ' characters, including an empty one. Longer values skip directly to the
                    ' general classification after this inner Try.
                    If Len(cuenta_m) < 3 Then

                        '* HAY EVENTOS DE CID QUE NO TRAEN EL NUMERO DE CUENTA *
                        If verifica_evento(cod, desc_m) = True Then
                            ' Rows are checked in recordset order and the first matching user ends
                            ' the search. Later rows are never looked at once one matches.
                            While rs8.EOF = False
                                ' A match needs us_zn1_id to accept both the row's usr field and
                                ' the partition or user value chosen above. Only then is the row's
                                ' nombre used in the labels.
                                If us_zn1_id(rs8.Fields("usr").Value.ToString(), part_m) = True Then
                                    ' The three branches below share one shape: look up the
                                    ' reporting number in deshabilita_est, queue or file the
                                    ' event, call varios_apertura, then build the notification
                                    ' array and start the thread.
                                    If fuera_apert(num_evento, num_part_m) = True Then
                                        rs_his8 = New Recordset
                                        ' A row in deshabilita_est for this reporting number
                                        ' decides the route. No row sends the event to the
                                        ' operator queue, while any row files it in history as an
                                        ' automatic dispatch.
                                        rs_his8.Open("select * from deshabilita_est where numero = '" & Replace(tel_fun & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                        ' An empty result means the number is not listed, so the
                                        ' event goes to array_temp_dat_id_m4 with status "O", the
                                        ' operator-queue route described for this service.
                                        If rs_his8.EOF = True Then
                                            If idioma = "English" Then
                                                ' The description column is built as code plus the
                                                ' func_Aper value in brackets, e.g. "X - (Y)". The
                                                ' user column is the matched name plus the
                                                ' partition, e.g. "Admin - (4)".
                                                array_temp_dat_id_m4(num_evento, fecha, tiempo, "OPENING AFTER HOURS", "2", cod & " - (" & func_Aper & ")", rs8.Fields("nombre").Value.ToString() & " - (" & part_m & ")", num_part_m, tel_fun, "O", op_Aper, sup, cod_flota, "", Nothing)
                                            Else
                                                array_temp_dat_id_m4(num_evento, fecha, tiempo, "APERTURA FUERA DE HORARIO", "2", cod & " - (" & func_Aper & ")", rs8.Fields("nombre").Value.ToString() & " - (" & part_m & ")", num_part_m, tel_fun, "O", op_Aper, sup, cod_flota, "", Nothing)
                                            End If
                                            evento_registrado = True
                                            ' varios_apertura is called on both the queue route
                                            ' and the history route, so it runs once per handled
                                            ' event whichever way the event goes.
                                            If varios_apertura(num_evento, num_part_m, fecha, tiempo) = True Then
                                            End If
                                        Else
                                            If idioma = "English" Then
                                                ' The handling time and date come from the current
                                                ' clock converted to UTC and back to local time. A
                                                ' moment at 9:05:07 pm is formatted as "21:05:07",
                                                ' and the date uses day/month/year order.
                                                hist_dat_id(num_evento, num_part_m, cod, "OPENING AFTER HOURS", "2", rs8.Fields("nombre").Value.ToString() & " - (" & part_m & ")", fecha, tiempo, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", sup, cod_flota, Nothing)
                                            Else
                                                hist_dat_id(num_evento, num_part_m, cod, "APERTURA FUERA DE HORARIO", "2", rs8.Fields("nombre").Value.ToString() & " - (" & part_m & ")", fecha, tiempo, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", sup, cod_flota, Nothing)
                                            End If
                                            evento_registrado = True
                                            varios_apertura(num_evento, num_part_m, fecha, tiempo)
                                        End If
                                        rs_his8.Close()
                                        If idioma = "English" Then
                                            ' The 15-element literal replaces the 4-slot array. It
                                            ' holds, in order, event number, date, time,
                                            ' description, priority, code, user label, partition,
                                            ' partition or user value, two blanks, the three
                                            ' initial slots and a final Nothing.
                                            array_tod_dat_m = {num_evento, fecha, tiempo, "OPENING AFTER HOURS", "2", cod, rs8.Fields("nombre").Value.ToString() & " - (" & part_m & ")", num_part_m, part_m, "", "", array_tod_dat_m(0), array_tod_dat_m(1), array_tod_dat_m(2), Nothing}
                                        Else
                                            array_tod_dat_m = {num_evento, fecha, tiempo, "APERTURA FUERA DE HORARIO", "2", cod, rs8.Fields("nombre").Value.ToString() & " - (" & part_m & ")", num_part_m, part_m, "", "", array_tod_dat_m(0), array_tod_dat_m(1), array_tod_dat_m(2), Nothing}
                                        End If
                                        ' thread_sms_whats is a shared field that is overwritten
                                        ' on each call. Each call starts its own thread with its
                                        ' own array, and this method does not wait for that
                                        ' thread.
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(array_tod_dat_m)
                                    Else
                                        ' The past-hours check is reached only when the
                                        ' after-hours check returned False, so an event that is
                                        ' both out of hours and past its hours is labelled
                                        ' after-hours.
                                        If pasada_apert(num_evento, num_part_m) = True Then
                                            rs_his8 = New Recordset
                                            rs_his8.Open("select * from deshabilita_est where numero = '" & Replace(tel_fun & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                            If rs_his8.EOF = True Then
                                                If idioma = "English" Then
                                                    array_temp_dat_id_m4(num_evento, fecha, tiempo, "OPENING HOURS LAST", observ_m, cod & " - (" & func_Aper & ")", rs8.Fields("nombre").Value.ToString() & " - (" & part_m & ")", num_part_m, tel_fun, "O", op_Aper, sup, cod_flota, "", Nothing)
                                                Else
                                                    array_temp_dat_id_m4(num_evento, fecha, tiempo, "APERTURA PASADA DE HORARIO", observ_m, cod & " - (" & func_Aper & ")", rs8.Fields("nombre").Value.ToString() & " - (" & part_m & ")", num_part_m, tel_fun, "O", op_Aper, sup, cod_flota, "", Nothing)
                                                End If
                                                evento_registrado = True
                                                If varios_apertura(num_evento, num_part_m, fecha, tiempo) = True Then
                                                End If
                                            Else
                                                If idioma = "English" Then
                                                    hist_dat_id(num_evento, num_part_m, cod, "OPENING HOURS LAST", observ_m, rs8.Fields("nombre").Value.ToString() & " - (" & part_m & ")", fecha, tiempo, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", sup, cod_flota, Nothing)
                                                Else
                                                    hist_dat_id(num_evento, num_part_m, cod, "APERTURA PASADA DE HORARIO", observ_m, rs8.Fields("nombre").Value.ToString() & " - (" & part_m & ")", fecha, tiempo, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", sup, cod_flota, Nothing)
                                                End If
                                                evento_registrado = True
                                                varios_apertura(num_evento, num_part_m, fecha, tiempo)
                                            End If
                                            rs_his8.Close()
                                            If idioma = "English" Then
                                                array_tod_dat_m = {num_evento, fecha, tiempo, "OPENING HOURS LAST", "2", cod, rs8.Fields("nombre").Value.ToString() & " - (" & part_m & ")", num_part_m, part_m, "", "", array_tod_dat_m(0), array_tod_dat_m(1), array_tod_dat_m(2), Nothing}
                                            Else
                                                array_tod_dat_m = {num_evento, fecha, tiempo, "APERTURA PASADA DE HORARIO", "2", cod, rs8.Fields("nombre").Value.ToString() & " - (" & part_m & ")", num_part_m, part_m, "", "", array_tod_dat_m(0), array_tod_dat_m(1), array_tod_dat_m(2), Nothing}
                                            End If
                                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(array_tod_dat_m)
                                        Else
                                            ' When neither hours check applies, the event keeps
                                            ' the description and observation it arrived with
                                            ' instead of a fixed hours label.
                                            rs_his8 = New Recordset
                                            rs_his8.Open("select * from deshabilita_est where numero = '" & Replace(tel_fun & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                            If rs_his8.EOF = True Then
                                                ' No language switch is needed on the queue route
                                                ' here because desc_m is passed through unchanged.
                                                ' The history route below still chooses the language
                                                ' of the dispatch note.
                                                array_temp_dat_id_m4(num_evento, fecha, tiempo, desc_m, observ_m, cod & " - (" & func_Aper & ")", rs8.Fields("nombre").Value.ToString() & " - (" & part_m & ")", num_part_m, tel_fun, "O", op_Aper, sup, cod_flota, "", Nothing)
                                                evento_registrado = True
                                                If varios_apertura(num_evento, num_part_m, fecha, tiempo) = True Then
                                                End If
                                            Else
                                                If idioma = "English" Then
                                                    hist_dat_id(num_evento, num_part_m, cod, desc_m, observ_m, rs8.Fields("nombre").Value.ToString() & " - (" & part_m & ")", fecha, tiempo, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", sup, cod_flota, Nothing)
                                                Else
                                                    hist_dat_id(num_evento, num_part_m, cod, desc_m, observ_m, rs8.Fields("nombre").Value.ToString() & " - (" & part_m & ")", fecha, tiempo, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", sup, cod_flota, Nothing)
                                                End If
                                                evento_registrado = True
                                                varios_apertura(num_evento, num_part_m, fecha, tiempo)
                                            End If
                                            rs_his8.Close()
                                            ' The notification still goes out when the event was
                                            ' filed straight to history, so SMS and mail follow
                                            ' every handled event, queued or not.
                                            array_tod_dat_m = {num_evento, fecha, tiempo, desc_m, observ_m, cod, rs8.Fields("nombre").Value.ToString() & " - (" & part_m & ")", num_part_m, part_m, "", "", array_tod_dat_m(0), array_tod_dat_m(1), array_tod_dat_m(2), Nothing}
                                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(array_tod_dat_m)
                                        End If
                                    End If
                                    ' The jump skips the rest of the loop and the whole
                                    ' keypad-based classification below, so a matched user's event
                                    ' is queued or filed exactly once by this method.
                                    GoTo fin_apertura
                                End If
                                ' Advancing here is reached only for rows that fail the user
                                ' check. When the rows run out, control falls through to the
                                ' general classification.
                                rs8.MoveNext()
                            End While
                        End If
                    End If

                Catch ex As Exception
                    ' An error in the user-row search is logged with the tag "aperturaCID 1" and
                    ' not rethrown, so unless the matched user's event was already queued or filed,
                    ' processing continues with the keypad-based classification below.
                    Err.Clear()
                    If rs_his8 IsNot Nothing AndAlso rs_his8.State > 0 Then rs_his8.Close()
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - aperturaCID 1" & num_evento & " - " & fecha & " num_part: " & num_part_m & " codigo: " & cod & " particion:" & tiempo & " descrip: " & tecla)
                    If evento_registrado Then GoTo fin_apertura
                End Try

                ' This second pass runs when the account value is three or more characters long,
                ' when verifica_evento rejects the event, or when no user row matched. It repeats
                ' the same three-way choice without a user name.
                If fuera_apert(num_evento, num_part_m) = True Then

                    Try

                        rs_his8 = New Recordset
                        rs_his8.Open("select * from deshabilita_est where numero = '" & Replace(tel_fun & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rs_his8.EOF = True Then
                            If idioma = "English" Then
                                ' In this pass the user column is built from the keypad value
                                ' instead of a user's name, e.g. tecla "3" with part_m 2 gives "3
                                ' - (2)".
                                array_temp_dat_id_m4(num_evento, fecha, tiempo, "OPENING AFTER HOURS", "2", cod & " - (" & func_Aper & ")", tecla & " - (" & part_m & ")", num_part_m, tel_fun, "O", op_Aper, sup, cod_flota, "", Nothing)
                            Else
                                array_temp_dat_id_m4(num_evento, fecha, tiempo, "APERTURA FUERA DE HORARIO", "2", cod & " - (" & func_Aper & ")", tecla & " - (" & part_m & ")", num_part_m, tel_fun, "O", op_Aper, sup, cod_flota, "", Nothing)
                            End If
                            If varios_apertura(num_evento, num_part_m, fecha, tiempo) = True Then
                            End If
                        Else
                            If idioma = "English" Then
                                ' The history entry uses the same clock conversion and
                                ' language-specific dispatch note as the first pass, so both
                                ' passes file identical records apart from the user label.
                                hist_dat_id(num_evento, num_part_m, cod, "OPENING AFTER HOURS", "2", tecla & " - (" & part_m & ")", fecha, tiempo, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", sup, cod_flota, Nothing)
                            Else
                                hist_dat_id(num_evento, num_part_m, cod, "APERTURA FUERA DE HORARIO", "2", tecla & " - (" & part_m & ")", fecha, tiempo, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", sup, cod_flota, Nothing)
                            End If
                            varios_apertura(num_evento, num_part_m, fecha, tiempo)
                        End If
                        rs_his8.Close()
                        ' The notification array has the same 15-slot layout as in the first pass,
                        ' so verifica_group_sms_mail_notify receives one shape whichever pass
                        ' produced it.
                        If idioma = "English" Then
                            array_tod_dat_m = {num_evento, fecha, tiempo, "OPENING AFTER HOURS", "2", cod, tecla & " - (" & part_m & ")", num_part_m, part_m, "", "", array_tod_dat_m(0), array_tod_dat_m(1), array_tod_dat_m(2), Nothing}
                        Else
                            array_tod_dat_m = {num_evento, fecha, tiempo, "APERTURA FUERA DE HORARIO", "2", cod, tecla & " - (" & part_m & ")", num_part_m, part_m, "", "", array_tod_dat_m(0), array_tod_dat_m(1), array_tod_dat_m(2), Nothing}
                        End If
                        ' Each of the three outcomes in this pass starts exactly one notification
                        ' thread, placed after the queue or history write and after the
                        ' deshabilita_est recordset is closed.
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(array_tod_dat_m)

                    Catch ex As Exception
                        Err.Clear()
                        If rs_his8 IsNot Nothing AndAlso rs_his8.State > 0 Then rs_his8.Close()
                        errors_log(ex.Message, "Servicio Eventos - Module2.4 - aperturaCID 2" & num_evento & " - " & fecha & " num_part: " & num_part_m & " codigo: " & cod & " particion:" & tiempo & " descrip: " & tecla)
                    End Try

                Else
                    Try
                        ' Each branch in this pass has its own Try, and errors are logged with tag
                        ' 2 or 3. A failure is therefore recorded against the specific branch
                        ' while still reaching fin_apertura and closing the user recordset.
                        If pasada_apert(num_evento, num_part_m) = True Then
                            rs_his8 = New Recordset
                            rs_his8.Open("select * from deshabilita_est where numero = '" & Replace(tel_fun & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If rs_his8.EOF = True Then
                                If idioma = "English" Then
                                    array_temp_dat_id_m4(num_evento, fecha, tiempo, "OPENING HOURS LAST", observ_m, cod & " - (" & func_Aper & ")", tecla & " - (" & part_m & ")", num_part_m, tel_fun, "O", op_Aper, sup, cod_flota, "", Nothing)
                                Else
                                    array_temp_dat_id_m4(num_evento, fecha, tiempo, "APERTURA PASADA DE HORARIO", observ_m, cod & " - (" & func_Aper & ")", tecla & " - (" & part_m & ")", num_part_m, tel_fun, "O", op_Aper, sup, cod_flota, "", Nothing)
                                End If
                                If varios_apertura(num_evento, num_part_m, fecha, tiempo) = True Then
                                End If
                            Else
                                If idioma = "English" Then
                                    hist_dat_id(num_evento, num_part_m, cod, "OPENING HOURS LAST", observ_m, tecla & " - (" & part_m & ")", fecha, tiempo, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", sup, cod_flota, Nothing)
                                Else
                                    hist_dat_id(num_evento, num_part_m, cod, "APERTURA PASADA DE HORARIO", observ_m, tecla & " - (" & part_m & ")", fecha, tiempo, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", sup, cod_flota, Nothing)
                                End If
                                varios_apertura(num_evento, num_part_m, fecha, tiempo)
                            End If
                            rs_his8.Close()
                            If idioma = "English" Then
                                array_tod_dat_m = {num_evento, fecha, tiempo, "OPENING HOURS LAST", observ_m, cod, tecla & " - (" & part_m & ")", num_part_m, part_m, "", "", array_tod_dat_m(0), array_tod_dat_m(1), array_tod_dat_m(2), Nothing}
                            Else
                                array_tod_dat_m = {num_evento, fecha, tiempo, "APERTURA PASADA DE HORARIO", observ_m, cod, tecla & " - (" & part_m & ")", num_part_m, part_m, "", "", array_tod_dat_m(0), array_tod_dat_m(1), array_tod_dat_m(2), Nothing}
                            End If
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(array_tod_dat_m)
                        Else
                            ' The fallback branch opens its own recordset on the same table and
                            ' number. It uses the same decision as the other branches: an empty
                            ' result means operator queue, a found row means history.
                            rs_his8 = New Recordset
                            rs_his8.Open("select * from deshabilita_est where numero = '" & Replace(tel_fun & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            If rs_his8.EOF = True Then
                                ' The original description and observation pass through unchanged,
                                ' and only the user column is rebuilt from the keypad value and
                                ' partition.
                                array_temp_dat_id_m4(num_evento, fecha, tiempo, desc_m, observ_m, cod & " - (" & func_Aper & ")", tecla & " - (" & part_m & ")", num_part_m, tel_fun, "O", op_Aper, sup, cod_flota, "", Nothing)
                                If varios_apertura(num_evento, num_part_m, fecha, tiempo) = True Then
                                End If
                            Else
                                If idioma = "English" Then
                                    hist_dat_id(num_evento, num_part_m, cod, desc_m, observ_m, tecla & " - (" & part_m & ")", fecha, tiempo, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", sup, cod_flota, Nothing)
                                Else
                                    hist_dat_id(num_evento, num_part_m, cod, desc_m, observ_m, tecla & " - (" & part_m & ")", fecha, tiempo, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", sup, cod_flota, Nothing)
                                End If
                                varios_apertura(num_evento, num_part_m, fecha, tiempo)
                            End If
                            rs_his8.Close()
                            ' The description and observation in the notification are the event's
                            ' own values, matching what was just queued or filed.
                            array_tod_dat_m = {num_evento, fecha, tiempo, desc_m, observ_m, cod, tecla & " - (" & part_m & ")", num_part_m, part_m, "", "", array_tod_dat_m(0), array_tod_dat_m(1), array_tod_dat_m(2), Nothing}
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(array_tod_dat_m)
                        End If
                    Catch ex As Exception
                        Err.Clear()
                        If rs_his8 IsNot Nothing AndAlso rs_his8.State > 0 Then rs_his8.Close()
                        errors_log(ex.Message, "Servicio Eventos - Module2.4 - aperturaCID 3" & num_evento & " - " & fecha & " num_part: " & num_part_m & " codigo: " & cod & " particion:" & tiempo & " descrip: " & tecla)
                    End Try

                End If

' Both the normal end of the second pass and the jump from a matched user land here, so the user
' recordset is closed once on every path that does not throw.
fin_apertura:
                rs8.Close()

            Catch ex As Exception
                Err.Clear()
                ' The recordset is closed only if it is still open (State above zero). This allows
                ' the handler to run whether the failure happened before the open, during
                ' processing or at the close itself.
                If rs8 IsNot Nothing Then
                    If rs8.State > 0 Then
                        rs8.Filter = ""
                        rs8.Close()
                    End If
                    rs8 = Nothing
                End If
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - apertura_CID")
                ' Besides the error log, a short entry with the event code is written to the
                ' Windows event log, giving a trace of the failure for this call.
                eventlog_control.WriteEntry("Module2.4 - apertura_CID " & cod)
            End Try
    End Sub

End Module
