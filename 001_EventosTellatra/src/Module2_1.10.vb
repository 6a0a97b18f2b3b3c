Partial Module Module2_1

    ''' <summary>
    ''' Handles one door-opening event in two stages. The first tries to match the zone to a user of
    ''' the account and partition, handles the event for the first user that matches, then jumps to
    ''' fin_apertura. If nothing matches, the same decision runs again below using usuario_descrip
    ''' as the person's text. In each stage, an after-hours opening (fuera_apert) takes precedence
    ''' over a late one (pasada_apert), and any other opening uses param1 and param2 as given.
    ''' </summary>
    Friend Sub apertura_CID(ByVal array_apertura_m1() As Object)

        ' The event arrives as a positional array of at least 16 elements. Each index has a fixed
        ' meaning here, so callers must fill the slots in exactly this order; a shorter array
        ' throws, which the outer Catch logs.
        Dim cuenta_mst As Object = array_apertura_m1(0)
        Dim num_part As Object = array_apertura_m1(1)
        Dim cod_cid As Object = array_apertura_m1(2)
        Dim zona As Object = array_apertura_m1(3)
        Dim param1 As Object = array_apertura_m1(4)
        Dim param2 As Object = array_apertura_m1(5)
        Dim usuario_descrip As Object = array_apertura_m1(6)
        Dim zona_particion As Object = array_apertura_m1(7)
        Dim zona_descrip As Object = array_apertura_m1(8)
        Dim episodio As Object = array_apertura_m1(9)
        Dim descrip_cid As Object = array_apertura_m1(10)
        Dim sector As Object = array_apertura_m1(11)
        Dim sector_descrip As Object = array_apertura_m1(12)
        Dim posicion As Object = array_apertura_m1(13)
        Dim param3 As Object = array_apertura_m1(14)
        Dim no_user As Object = array_apertura_m1(15)

        ' rs holds the users of the account and partition. It is the only recordset that
        ' fin_apertura and the outer Catch close. Each rs1 is opened and closed inside its own
        ' branch.
        Dim rs As New ADODB.Recordset
        Dim rs1 As ADODB.Recordset
        Dim usuario_atendido As Boolean = False
        Dim instrucciones_sms_whats() As String
        Dim instrucciones_evento() As String

        ' ReDim with bound 3 gives four slots, and only 0 to 2 are set. Nothing in this method
        ' changes them, so notification slots 11 to 13 always receive empty strings from here.
        ReDim instrucciones_evento(3)
        instrucciones_evento(0) = ""
        instrucciones_evento(1) = ""
        instrucciones_evento(2) = ""

        Try

            ' A zone whose numeric value is 0 is replaced by the user number when one is present.
            ' For example, zona "000" with no_user 5 gives zona 5. Val of an empty string is also
            ' 0, so a blank zone takes the user number too. The replaced value is then used in the
            ' user match, in every "name - (zona)" label and in notification slot 8.
            If Val(zona) = 0 And no_user > 0 Then
                zona = no_user
            End If

            rs = New ADODB.Recordset
            ' Single quotes are doubled so that account and partition values containing an
            ' apostrophe stay inside the SQL literal. The & "" turns a Nothing value into an empty
            ' string before Replace runs.
            rs.Open("select * from usuarios where cuenta_mst = '" & Replace(cuenta_mst & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' Any exception in this matching stage is logged with the tag "aperturaCID 1", and
            ' unless the matched user's event was already recorded, execution then continues into
            ' the fallback block below. The event is therefore still processed, using the panel's
            ' user description.
            Try
                ' The per-user matching runs only when param3 is at most two characters long (Len
                ' of Nothing is 0). A longer param3 skips straight to the fallback block.
                If Not Len(param3) > 2 Then

                    ' When verifica_evento returns False, the user loop is skipped. Control still
                    ' reaches the fallback block, which queues or records the event anyway.
                    If verifica_evento(cod_cid, param1) = True Then
                        ' Walks every user row of the account and partition until us_zn1_id
                        ' accepts one. The GoTo further down ensures that at most one user is
                        ' handled per event.
                        While Not rs.EOF

                            If us_zn1_id(rs("usr").Value.ToString(), zona) = True Then
                                ' ********* Verificando si hay apertura fuera de horario *********
                                If fuera_apert(cuenta_mst, num_part) Then
                                    rs1 = New ADODB.Recordset
                                    ' A row in deshabilita_est for this episode decides where the
                                    ' alarm goes. With no row it is queued through temp_dat_id_m1.
                                    ' With a row it goes straight to history as an automatic
                                    ' dispatch. The same lookup and split repeat in every branch
                                    ' below.
                                    rs1.Open("select * from deshabilita_est where numero = '" & Replace(episodio & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                    ' EOF on a fresh recordset means no row matched the episode
                                    ' number.
                                    If rs1.EOF Then


                                        ' Only the event text depends on idioma. Every value other
                                        ' than "English" falls to the Spanish wording, including
                                        ' an empty or unexpected setting.
                                        If idioma = "English" Then

                                            Try
                                                ' The queue entry carries the fixed after-hours text
                                                ' and priority "2". The person is given as the
                                                ' matched user's nombre plus the zone in
                                                ' parentheses; for example, nombre "Front Desk" with
                                                ' zona 4 gives "Front Desk - (4)". Element 9 is the
                                                ' fixed "O", and the trailing "" and Nothing fill
                                                ' the last two positions.
                                                temp_dat_id_m1({cuenta_mst, zona_particion, zona_descrip, "OPENING AFTER HOURS", "2", cod_cid & " - (" & descrip_cid & ")", (rs("nombre").Value.ToString() & " - (" & zona & ")"), num_part, episodio, "O", sector, sector_descrip, posicion, "", Nothing})
                                            Catch ex As Exception
                                                ' A queueing failure is swallowed, so
                                                ' varios_apertura and the SMS notification below
                                                ' still run for this event.
                                                Err.Clear()
                                            End Try

                                        Else

                                            Try
                                                temp_dat_id_m1({cuenta_mst, zona_particion, zona_descrip, "APERTURA FUERA DE HORARIO", "2", cod_cid & " - (" & descrip_cid & ")", (rs("nombre").Value.ToString() & " - (" & zona & ")"), num_part, episodio, "O", sector, sector_descrip, posicion, "", Nothing})
                                            Catch ex As Exception
                                                Err.Clear()
                                            End Try
                                        End If

                                        usuario_atendido = True
                                        ' varios_apertura is called whether the alarm was queued
                                        ' or sent to history, and its return value does not change
                                        ' what happens next.
                                        If varios_apertura(cuenta_mst, num_part, zona_particion, zona_descrip) = True Then
                                        End If

                                    Else

                                        If idioma = "English" Then
                                            ' The time and date are taken at the moment of writing
                                            ' as local time, for example "21:05:09" with a
                                            ' two-digit day, month and four-digit year. The text
                                            ' passed after them marks the entry as closed by the
                                            ' system without operator handling.
                                            hist_dat_id({cuenta_mst, num_part, cod_cid, "OPENING AFTER HOURS", "2", (rs("nombre").Value.ToString() & " - (" & zona & ")"), zona_particion, zona_descrip, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", sector_descrip, posicion, Nothing})
                                        Else
                                            hist_dat_id({cuenta_mst, num_part, cod_cid, "APERTURA FUERA DE HORARIO", "2", (rs("nombre").Value.ToString() & " - (" & zona & ")"), zona_particion, zona_descrip, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", sector_descrip, posicion, Nothing})
                                        End If

                                        usuario_atendido = True
                                        varios_apertura(cuenta_mst, num_part, zona_particion, zona_descrip)
                                    End If
                                    ' The episode lookup is closed before the notification is
                                    ' built, so each branch opens and releases its own rs1.
                                    rs1.Close()

                                    If idioma = "English" Then
                                        ' Bound 14 gives 15 slots (0 to 14). Slots 9 and 10 are
                                        ' set empty, slot 14 stays Nothing, and slot 8 repeats the
                                        ' zone on its own next to the combined label in slot 6.
                                        ReDim instrucciones_sms_whats(14)
                                        instrucciones_sms_whats(0) = cuenta_mst
                                        instrucciones_sms_whats(1) = zona_particion
                                        instrucciones_sms_whats(2) = zona_descrip
                                        instrucciones_sms_whats(3) = "OPENING AFTER HOURS"
                                        instrucciones_sms_whats(4) = "2"
                                        instrucciones_sms_whats(5) = cod_cid
                                        instrucciones_sms_whats(6) = (rs("nombre").Value.ToString() & " - (" & zona & ")")
                                        instrucciones_sms_whats(7) = num_part
                                        instrucciones_sms_whats(8) = zona
                                        instrucciones_sms_whats(9) = ""
                                        instrucciones_sms_whats(10) = ""
                                        instrucciones_sms_whats(11) = instrucciones_evento(0)
                                        instrucciones_sms_whats(12) = instrucciones_evento(1)
                                        instrucciones_sms_whats(13) = instrucciones_evento(2)

                                        ' A new thread is started for every notification, and
                                        ' thread_sms_whats only keeps the latest one. This method
                                        ' never waits for it, so the SMS and messaging work runs
                                        ' while the event continues. Because ReDim without
                                        ' Preserve builds a new array each time, a running
                                        ' thread's array is never changed by a later event.
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(instrucciones_sms_whats)
                                    Else
                                        ReDim instrucciones_sms_whats(14)
                                        instrucciones_sms_whats(0) = cuenta_mst
                                        instrucciones_sms_whats(1) = zona_particion
                                        instrucciones_sms_whats(2) = zona_descrip
                                        instrucciones_sms_whats(3) = "APERTURA FUERA DE HORARIO"
                                        instrucciones_sms_whats(4) = "2"
                                        instrucciones_sms_whats(5) = cod_cid
                                        instrucciones_sms_whats(6) = (rs("nombre").Value.ToString() & " - (" & zona & ")")
                                        instrucciones_sms_whats(7) = num_part
                                        instrucciones_sms_whats(8) = zona
                                        instrucciones_sms_whats(9) = ""
                                        instrucciones_sms_whats(10) = ""
                                        instrucciones_sms_whats(11) = instrucciones_evento(0)
                                        instrucciones_sms_whats(12) = instrucciones_evento(1)
                                        instrucciones_sms_whats(13) = instrucciones_evento(2)

                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(instrucciones_sms_whats)
                                    End If

                                Else
                                    ' Reached only when the opening is not after hours. A late
                                    ' opening gets its own text, while the person and zone fields
                                    ' are the same as in the after-hours branch.
                                    If pasada_apert(cuenta_mst, num_part) Then
                                        rs1 = New ADODB.Recordset
                                        ' Same episode lookup as the after-hours branch, which
                                        ' decides between queueing and writing directly to
                                        ' history.
                                        rs1.Open("select * from deshabilita_est where numero = '" & Replace(episodio & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                        If rs1.EOF Then

                                            If idioma = "English" Then
                                                Try
                                                    ' In this English queue entry the priority is
                                                    ' param2, not the fixed "2". Any change to
                                                    ' priorities here has to be made to each language
                                                    ' line separately.
                                                    temp_dat_id_m1({cuenta_mst, zona_particion, zona_descrip, "OPENING HOURS LAST", param2, cod_cid & " - (" & descrip_cid & ")", (rs("nombre").Value.ToString() & " - (" & zona & ")"), num_part, episodio, "O", sector, sector_descrip, posicion, "", Nothing})
                                                Catch ex As Exception
                                                    Err.Clear()
                                                End Try
                                            Else
                                                Try
                                                    temp_dat_id_m1({cuenta_mst, zona_particion, zona_descrip, "APERTURA PASADA DE HORARIO", param2, cod_cid & " - (" & descrip_cid & ")", (rs("nombre").Value.ToString() & " - (" & zona & ")"), num_part, episodio, "O", sector, sector_descrip, posicion, "", Nothing})
                                                Catch ex As Exception
                                                    Err.Clear()
                                                End Try
                                            End If

                                            usuario_atendido = True
                                            If varios_apertura(cuenta_mst, num_part, zona_particion, zona_descrip) = True Then
                                            End If
                                        Else

                                            If idioma = "English" Then
                                                ' History receives the late-opening text with param2
                                                ' as the priority, plus the automatic-dispatch note
                                                ' in the current language.
                                                hist_dat_id({cuenta_mst, num_part, cod_cid, "OPENING HOURS LAST", param2, (rs("nombre").Value.ToString() & " - (" & zona & ")"), zona_particion, zona_descrip, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", sector_descrip, posicion, Nothing})
                                            Else
                                                hist_dat_id({cuenta_mst, num_part, cod_cid, "APERTURA PASADA DE HORARIO", param2, (rs("nombre").Value.ToString() & " - (" & zona & ")"), zona_particion, zona_descrip, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", sector_descrip, posicion, Nothing})
                                            End If

                                            usuario_atendido = True
                                            varios_apertura(cuenta_mst, num_part, zona_particion, zona_descrip)
                                        End If
                                        rs1.Close()

                                        If idioma = "English" Then

                                            ' The notification always sends priority "2" for a
                                            ' late opening, whatever priority went to the queue or
                                            ' history.
                                            ReDim instrucciones_sms_whats(14)
                                            instrucciones_sms_whats(0) = cuenta_mst
                                            instrucciones_sms_whats(1) = zona_particion
                                            instrucciones_sms_whats(2) = zona_descrip
                                            instrucciones_sms_whats(3) = "OPENING HOURS LAST"
                                            instrucciones_sms_whats(4) = "2"
                                            instrucciones_sms_whats(5) = cod_cid
                                            instrucciones_sms_whats(6) = (rs("nombre").Value.ToString() & " - (" & zona & ")")
                                            instrucciones_sms_whats(7) = num_part
                                            instrucciones_sms_whats(8) = zona
                                            instrucciones_sms_whats(9) = ""
                                            instrucciones_sms_whats(10) = ""
                                            instrucciones_sms_whats(11) = instrucciones_evento(0)
                                            instrucciones_sms_whats(12) = instrucciones_evento(1)
                                            instrucciones_sms_whats(13) = instrucciones_evento(2)

                                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(instrucciones_sms_whats)
                                        Else
                                            ReDim instrucciones_sms_whats(14)
                                            instrucciones_sms_whats(0) = cuenta_mst
                                            instrucciones_sms_whats(1) = zona_particion
                                            instrucciones_sms_whats(2) = zona_descrip
                                            instrucciones_sms_whats(3) = "APERTURA PASADA DE HORARIO"
                                            instrucciones_sms_whats(4) = "2"
                                            instrucciones_sms_whats(5) = cod_cid
                                            instrucciones_sms_whats(6) = (rs("nombre").Value.ToString() & " - (" & zona & ")")
                                            instrucciones_sms_whats(7) = num_part
                                            instrucciones_sms_whats(8) = zona
                                            instrucciones_sms_whats(9) = ""
                                            instrucciones_sms_whats(10) = ""
                                            instrucciones_sms_whats(11) = instrucciones_evento(0)
                                            instrucciones_sms_whats(12) = instrucciones_evento(1)
                                            instrucciones_sms_whats(13) = instrucciones_evento(2)

                                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(instrucciones_sms_whats)
                                        End If
                                    Else

                                        ' A normal opening, neither after hours nor late, is
                                        ' passed on with its own event text param1 and priority
                                        ' param2 rather than a fixed label.
                                        rs1 = New ADODB.Recordset
                                        rs1.Open("select * from deshabilita_est where numero = '" & Replace(episodio & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                                        If rs1.EOF Then

                                            Try
                                                ' The event text and priority come unchanged from
                                                ' the caller. Only the person label is built here
                                                ' from the matched user.
                                                temp_dat_id_m1({cuenta_mst, zona_particion, zona_descrip, param1, param2, cod_cid & " - (" & descrip_cid & ")", (rs("nombre").Value.ToString() & " - (" & zona & ")"), num_part, episodio, "O", sector, sector_descrip, posicion, "", Nothing})
                                            Catch ex As Exception
                                                Err.Clear()
                                            End Try

                                            usuario_atendido = True
                                            If varios_apertura(cuenta_mst, num_part, zona_particion, zona_descrip) = True Then
                                            End If
                                        Else

                                            If idioma = "English" Then
                                                ' Only the automatic-dispatch note differs by
                                                ' language here; the event text stays param1 in
                                                ' both.
                                                hist_dat_id({cuenta_mst, num_part, cod_cid, param1, param2, (rs("nombre").Value.ToString() & " - (" & zona & ")"), zona_particion, zona_descrip, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", sector_descrip, posicion, Nothing})
                                            Else
                                                hist_dat_id({cuenta_mst, num_part, cod_cid, param1, param2, (rs("nombre").Value.ToString() & " - (" & zona & ")"), zona_particion, zona_descrip, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", sector_descrip, posicion, Nothing})
                                            End If

                                            usuario_atendido = True
                                            varios_apertura(cuenta_mst, num_part, zona_particion, zona_descrip)
                                        End If
                                        rs1.Close()

                                        ' A normal opening has no language split. The notification
                                        ' carries param1 and param2 exactly as received.
                                        ReDim instrucciones_sms_whats(14)
                                        instrucciones_sms_whats(0) = cuenta_mst
                                        instrucciones_sms_whats(1) = zona_particion
                                        instrucciones_sms_whats(2) = zona_descrip
                                        instrucciones_sms_whats(3) = param1
                                        instrucciones_sms_whats(4) = param2
                                        instrucciones_sms_whats(5) = cod_cid
                                        instrucciones_sms_whats(6) = (rs("nombre").Value.ToString() & " - (" & zona & ")")
                                        instrucciones_sms_whats(7) = num_part
                                        instrucciones_sms_whats(8) = zona
                                        instrucciones_sms_whats(9) = ""
                                        instrucciones_sms_whats(10) = ""
                                        instrucciones_sms_whats(11) = instrucciones_evento(0)
                                        instrucciones_sms_whats(12) = instrucciones_evento(1)
                                        instrucciones_sms_whats(13) = instrucciones_evento(2)

                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(instrucciones_sms_whats)
                                    End If
                                End If
                                ' Leaving through fin_apertura skips the fallback block, so a
                                ' matched user's event is never queued or notified a second time.
                                GoTo fin_apertura
                            End If

                            ' Reached only when us_zn1_id rejects the current row, so the loop
                            ' advances to the next user.
                            rs.MoveNext()
                        End While
                    End If

                End If
            Catch ex As Exception
                Err.Clear()
                If rs1 IsNot Nothing AndAlso rs1.State > 0 Then rs1.Close()
                ' The log text joins the tag and the account with no separator, followed by
                ' partition, code and descriptions, so the failing event can be identified from
                ' the log alone.
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - aperturaCID 1" & cuenta_mst & " - " & zona_particion & " num_part: " & num_part & " codigo: " & cod_cid & " particion:" & zona_descrip & " descrip: " & usuario_descrip)
                If usuario_atendido Then GoTo fin_apertura
            End Try


            ' Fallback stage. It runs when no user row matched, when param3 was longer than two
            ' characters, when verifica_evento was False, or when the matching stage threw before
            ' recording. It follows the same decision tree, but every person label uses
            ' usuario_descrip instead of a looked-up nombre.
            If fuera_apert(cuenta_mst, num_part) Then
                Try
                    rs1 = New ADODB.Recordset
                    ' Same episode lookup as in the matching stage, which chooses between queueing
                    ' and a direct history entry.
                    rs1.Open("select * from deshabilita_est where numero = '" & Replace(episodio & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If rs1.EOF Then

                        If idioma = "English" Then

                            Try
                                ' The person label is built from usuario_descrip and the zone, for
                                ' example "Main Door - (0)" when no user number replaced the zone.
                                temp_dat_id_m1({cuenta_mst, zona_particion, zona_descrip, "OPENING AFTER HOURS", "2", cod_cid & " - (" & descrip_cid & ")", (usuario_descrip & " - (" & zona & ")"), num_part, episodio, "O", sector, sector_descrip, posicion, "", Nothing})
                            Catch ex As Exception
                                ' As in the matching stage, a queueing failure does not stop
                                ' varios_apertura or the notification that follow.
                                Err.Clear()
                            End Try

                        Else

                            Try
                                temp_dat_id_m1({cuenta_mst, zona_particion, zona_descrip, "APERTURA FUERA DE HORARIO", "2", cod_cid & " - (" & descrip_cid & ")", (usuario_descrip & " - (" & zona & ")"), num_part, episodio, "O", sector, sector_descrip, posicion, "", Nothing})
                            Catch ex As Exception
                                Err.Clear()
                            End Try
                        End If

                        ' varios_apertura runs in both the queue and history branches, matching
                        ' the behaviour of the user-matched stage.
                        If varios_apertura(cuenta_mst, num_part, zona_particion, zona_descrip) = True Then
                        End If

                    Else

                        If idioma = "English" Then
                            ' Automatic history entry for an after-hours opening with no matched
                            ' user. The time and date are taken at the moment of writing, and the
                            ' note is in the current language.
                            hist_dat_id({cuenta_mst, num_part, cod_cid, "OPENING AFTER HOURS", "2", (usuario_descrip & " - (" & zona & ")"), zona_particion, zona_descrip, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", sector_descrip, posicion, Nothing})
                        Else
                            hist_dat_id({cuenta_mst, num_part, cod_cid, "APERTURA FUERA DE HORARIO", "2", (usuario_descrip & " - (" & zona & ")"), zona_particion, zona_descrip, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", sector_descrip, posicion, Nothing})
                        End If

                        varios_apertura(cuenta_mst, num_part, zona_particion, zona_descrip)
                    End If
                    ' rs1 is closed before the thread starts. If an exception occurs before this
                    ' point, it is logged under "aperturaCID 2" and rs1 is closed in the handler.
                    rs1.Close()

                    If idioma = "English" Then
                        ' Same 15-slot layout as the matched-user notifications, so
                        ' verifica_group_sms_mail_notify gets the same positions whichever stage
                        ' built the array.
                        ReDim instrucciones_sms_whats(14)
                        instrucciones_sms_whats(0) = cuenta_mst
                        instrucciones_sms_whats(1) = zona_particion
                        instrucciones_sms_whats(2) = zona_descrip
                        instrucciones_sms_whats(3) = "OPENING AFTER HOURS"
                        instrucciones_sms_whats(4) = "2"
                        instrucciones_sms_whats(5) = cod_cid
                        instrucciones_sms_whats(6) = (usuario_descrip & " - (" & zona & ")")
                        instrucciones_sms_whats(7) = num_part
                        instrucciones_sms_whats(8) = zona
                        instrucciones_sms_whats(9) = ""
                        instrucciones_sms_whats(10) = ""
                        instrucciones_sms_whats(11) = instrucciones_evento(0)
                        instrucciones_sms_whats(12) = instrucciones_evento(1)
                        instrucciones_sms_whats(13) = instrucciones_evento(2)

                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        ' Fire-and-forget notification thread. The event handling here does not
                        ' depend on whether sending succeeds.
                        thread_sms_whats.Start(instrucciones_sms_whats)
                    Else
                        ReDim instrucciones_sms_whats(14)
                        instrucciones_sms_whats(0) = cuenta_mst
                        instrucciones_sms_whats(1) = zona_particion
                        instrucciones_sms_whats(2) = zona_descrip
                        instrucciones_sms_whats(3) = "APERTURA FUERA DE HORARIO"
                        instrucciones_sms_whats(4) = "2"
                        instrucciones_sms_whats(5) = cod_cid
                        instrucciones_sms_whats(6) = (usuario_descrip & " - (" & zona & ")")
                        instrucciones_sms_whats(7) = num_part
                        instrucciones_sms_whats(8) = zona
                        instrucciones_sms_whats(9) = ""
                        instrucciones_sms_whats(10) = ""
                        instrucciones_sms_whats(11) = instrucciones_evento(0)
                        instrucciones_sms_whats(12) = instrucciones_evento(1)
                        instrucciones_sms_whats(13) = instrucciones_evento(2)

                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(instrucciones_sms_whats)
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If rs1 IsNot Nothing AndAlso rs1.State > 0 Then rs1.Close()
                    ' Failures in the after-hours fallback are logged under "aperturaCID 2". No
                    ' alarm is retried, and execution continues to fin_apertura.
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - aperturaCID 2" & cuenta_mst & " - " & zona_particion & " num_part: " & num_part & " codigo: " & cod_cid & " particion:" & zona_descrip & " descrip: " & usuario_descrip)
                End Try
            Else
                Try
                    ' pasada_apert is checked only after fuera_apert was false. Both receive the
                    ' same account and partition as in the matching stage, so the fallback
                    ' classifies the opening the same way.
                    If pasada_apert(cuenta_mst, num_part) Then
                        rs1 = New ADODB.Recordset
                        rs1.Open("select * from deshabilita_est where numero = '" & Replace(episodio & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If rs1.EOF Then

                            If idioma = "English" Then
                                Try
                                    ' Both languages use param2 as the queue priority here, as in
                                    ' the matched-user late branch.
                                    temp_dat_id_m1({cuenta_mst, zona_particion, zona_descrip, "OPENING HOURS LAST", param2, cod_cid & " - (" & descrip_cid & ")", (usuario_descrip & " - (" & zona & ")"), num_part, episodio, "O", sector, sector_descrip, posicion, "", Nothing})
                                Catch ex As Exception
                                    Err.Clear()
                                End Try
                            Else
                                Try
                                    temp_dat_id_m1({cuenta_mst, zona_particion, zona_descrip, "APERTURA PASADA DE HORARIO", param2, cod_cid & " - (" & descrip_cid & ")", (usuario_descrip & " - (" & zona & ")"), num_part, episodio, "O", sector, sector_descrip, posicion, "", Nothing})
                                Catch ex As Exception
                                    Err.Clear()
                                End Try
                            End If

                            If varios_apertura(cuenta_mst, num_part, zona_particion, zona_descrip) = True Then
                            End If
                        Else

                            If idioma = "English" Then
                                ' A late opening with no matched user goes to history with param2
                                ' as its priority when its episode is listed in deshabilita_est.
                                hist_dat_id({cuenta_mst, num_part, cod_cid, "OPENING HOURS LAST", param2, (usuario_descrip & " - (" & zona & ")"), zona_particion, zona_descrip, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", sector_descrip, posicion, Nothing})
                            Else
                                hist_dat_id({cuenta_mst, num_part, cod_cid, "APERTURA PASADA DE HORARIO", param2, (usuario_descrip & " - (" & zona & ")"), zona_particion, zona_descrip, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", sector_descrip, posicion, Nothing})
                            End If

                            varios_apertura(cuenta_mst, num_part, zona_particion, zona_descrip)
                        End If
                        rs1.Close()

                        If idioma = "English" Then

                            ReDim instrucciones_sms_whats(14)
                            instrucciones_sms_whats(0) = cuenta_mst
                            instrucciones_sms_whats(1) = zona_particion
                            instrucciones_sms_whats(2) = zona_descrip
                            instrucciones_sms_whats(3) = "OPENING HOURS LAST"
                            ' Here the notification priority is param2, while the matched-user
                            ' late branch always sends "2".
                            instrucciones_sms_whats(4) = param2
                            instrucciones_sms_whats(5) = cod_cid
                            instrucciones_sms_whats(6) = (usuario_descrip & " - (" & zona & ")")
                            instrucciones_sms_whats(7) = num_part
                            instrucciones_sms_whats(8) = zona
                            instrucciones_sms_whats(9) = ""
                            instrucciones_sms_whats(10) = ""
                            instrucciones_sms_whats(11) = instrucciones_evento(0)
                            instrucciones_sms_whats(12) = instrucciones_evento(1)
                            instrucciones_sms_whats(13) = instrucciones_evento(2)

                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(instrucciones_sms_whats)
                        Else
                            ReDim instrucciones_sms_whats(14)
                            instrucciones_sms_whats(0) = cuenta_mst
                            instrucciones_sms_whats(1) = zona_particion
                            instrucciones_sms_whats(2) = zona_descrip
                            instrucciones_sms_whats(3) = "APERTURA PASADA DE HORARIO"
                            instrucciones_sms_whats(4) = param2
                            instrucciones_sms_whats(5) = cod_cid
                            instrucciones_sms_whats(6) = (usuario_descrip & " - (" & zona & ")")
                            instrucciones_sms_whats(7) = num_part
                            instrucciones_sms_whats(8) = zona
                            instrucciones_sms_whats(9) = ""
                            instrucciones_sms_whats(10) = ""
                            instrucciones_sms_whats(11) = instrucciones_evento(0)
                            instrucciones_sms_whats(12) = instrucciones_evento(1)
                            instrucciones_sms_whats(13) = instrucciones_evento(2)

                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(instrucciones_sms_whats)
                        End If
                    Else

                        ' A normal opening with no matched user follows the same queue-or-history
                        ' split, using param1 and param2 as received.
                        rs1 = New ADODB.Recordset
                        rs1.Open("select * from deshabilita_est where numero = '" & Replace(episodio & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If rs1.EOF Then

                            Try
                                ' The person label is usuario_descrip plus the zone. The event
                                ' text param1 and priority param2 pass through unchanged.
                                temp_dat_id_m1({cuenta_mst, zona_particion, zona_descrip, param1, param2, cod_cid & " - (" & descrip_cid & ")", (usuario_descrip & " - (" & zona & ")"), num_part, episodio, "O", sector, sector_descrip, posicion, "", Nothing})
                            Catch ex As Exception
                                Err.Clear()
                            End Try

                            If varios_apertura(cuenta_mst, num_part, zona_particion, zona_descrip) = True Then
                            End If
                        Else

                            If idioma = "English" Then
                                hist_dat_id({cuenta_mst, num_part, cod_cid, param1, param2, (usuario_descrip & " - (" & zona & ")"), zona_particion, zona_descrip, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", sector_descrip, posicion, Nothing})
                            Else
                                hist_dat_id({cuenta_mst, num_part, cod_cid, param1, param2, (usuario_descrip & " - (" & zona & ")"), zona_particion, zona_descrip, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", sector_descrip, posicion, Nothing})
                            End If

                            ' Called after the history entry so that this path, like the queue
                            ' path, always ends with varios_apertura.
                            varios_apertura(cuenta_mst, num_part, zona_particion, zona_descrip)
                        End If
                        rs1.Close()

                        ' Built after rs1 is closed. The notification carries the caller's text
                        ' and priority with the fallback person label.
                        ReDim instrucciones_sms_whats(14)
                        instrucciones_sms_whats(0) = cuenta_mst
                        instrucciones_sms_whats(1) = zona_particion
                        instrucciones_sms_whats(2) = zona_descrip
                        instrucciones_sms_whats(3) = param1
                        instrucciones_sms_whats(4) = param2
                        instrucciones_sms_whats(5) = cod_cid
                        instrucciones_sms_whats(6) = (usuario_descrip & " - (" & zona & ")")
                        instrucciones_sms_whats(7) = num_part
                        instrucciones_sms_whats(8) = zona
                        instrucciones_sms_whats(9) = ""
                        instrucciones_sms_whats(10) = ""
                        instrucciones_sms_whats(11) = instrucciones_evento(0)
                        instrucciones_sms_whats(12) = instrucciones_evento(1)
                        instrucciones_sms_whats(13) = instrucciones_evento(2)

                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(instrucciones_sms_whats)
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If rs1 IsNot Nothing AndAlso rs1.State > 0 Then rs1.Close()
                    ' Errors in the late or normal fallback are logged under "aperturaCID 3",
                    ' separately from the after-hours fallback.
                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - aperturaCID 3" & cuenta_mst & " - " & zona_particion & " num_part: " & num_part & " codigo: " & cod_cid & " particion:" & zona_descrip & " descrip: " & usuario_descrip)
                End Try
            End If

' Both stages end here. A matched user arrives by GoTo; everything else arrives by falling through
' after the fallback block.
fin_apertura:
            ' Only rs is closed here, because every rs1 was already closed inside its own branch.
            rs.Close()

        Catch ex As Exception
            Err.Clear()
            ' If an exception escaped both inner handlers (for example, the user query failed), rs
            ' is closed only when its State shows it open. Its filter is cleared first, and then
            ' the reference is released.
            If rs IsNot Nothing Then
                If rs.State > 0 Then
                    rs.Filter = ""
                    rs.Close()
                End If
                rs = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - apertura_CID")
            ' Besides the error log, the Windows event log receives the CID code, so the failure
            ' shows up even if the error log cannot be written.
            eventlog_control.WriteEntry("Module2.1 - apertura_CID " & cod_cid)
        End Try

    End Sub


End Module
