' Classifies an opening event for an account and partition and files it. It is saved as a pending
' record through temp_dat_id_m5 when n_i has no row in deshabilita_est, or straight into history
' through hist_dat_id when it has one. apertura_CID first looks for a user of the account whose
' zone matches and files the event under that user's name; if none is found, a fallback block
' files it under usuario_desactiva. Each path tests fuera_apert before pasada_apert to pick the
' label, then calls varios_apertura and starts a thread on verifica_group_sms_mail_notify. Labels
' and notes follow idioma.
Imports System.Threading

Partial Module Module2_5


    ''' <summary>
    ''' Expects at least 16 entries and reads them by fixed index 0 to 15 before any Try, so a
    ''' shorter array throws straight to the caller without being logged. Entries are late-bound
    ''' Objects: grupo_send is compared numerically and una_zona is only measured for length.
    ''' </summary>
    Private Sub apertura_CID(array_apertura_m5 As Object())
        Dim cuenta_master As Object = array_apertura_m5(0)
        Dim num_part As Object = array_apertura_m5(1)
        Dim codigo As Object = array_apertura_m5(2)
        Dim num_zona As Object = array_apertura_m5(3)
        Dim descrip_evento As Object = array_apertura_m5(4)
        Dim descrip_zona As Object = array_apertura_m5(5)
        ' usuario_desactiva names the event in the fallback block, where no user was matched, and
        ' is also appended to every error log text.
        Dim usuario_desactiva As Object = array_apertura_m5(6)
        Dim fecha_evento As Object = array_apertura_m5(7)
        Dim hora_evento As Object = array_apertura_m5(8)
        ' n_i is the key looked up in deshabilita_est, and it is passed on to temp_dat_id_m5 at
        ' position 8.
        Dim n_i As Object = array_apertura_m5(9)
        Dim usr As Object = array_apertura_m5(10)
        Dim latitud_evento As Object = array_apertura_m5(11)
        Dim longitud_evento As Object = array_apertura_m5(12)
        Dim estado_veri As Object = array_apertura_m5(13)
        Dim una_zona As Object = array_apertura_m5(14)
        Dim grupo_send As Object = array_apertura_m5(15)
        ' Created here and again before the query; the outer handler tests it for Nothing and for
        ' open state so it can be closed whichever step failed.
        Dim res_users_notify As New ADODB.Recordset
        ' Stays Nothing until a branch queries deshabilita_est, which is why each handler checks
        ' it for Nothing before reading State.
        Dim res_desh_apert As ADODB.Recordset
        ' Set only inside the user loop, right after a record is written, so the loop's handler
        ' can tell whether running the fallback block would duplicate that record.
        Dim evento_registrado As Boolean = False
        ' Holds three empty strings and Nothing; entries 0 to 2 go unchanged into every
        ' notification array at positions 11 to 13.
        Dim nota_group_whats As String() = New String(3) {"", "", "", Nothing}
        Try
            ' Val returns 0 for an empty or non-numeric zone, so a zone of "" with grupo_send 4
            ' becomes zone 4. That zone is then used by every later user check, record and
            ' notification. And evaluates both sides, so grupo_send is compared even when the zone
            ' is non-zero.
            If Val(num_zona) = 0 And grupo_send > 0 Then
                num_zona = grupo_send
            End If
            res_users_notify = New ADODB.Recordset
            ' Single quotes are doubled so the values stay inside the SQL string literals, e.g.
            ' ab'c becomes ab''c.
            res_users_notify.Open("select * from usuarios where cuenta_mst = '" & Replace(cuenta_master & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' Errors in the user loop are caught here, so the method still reaches the fallback
            ' block or the recordset close below.
            Try
                ' For a string, length decides whether users are searched: "12" (length 2) enters
                ' the search, while "123" (length 3) goes straight to the fallback block.
                If Len(una_zona) < 3 Then
                    ' When verifica_evento returns anything but True, the loop is skipped and the
                    ' event goes to the fallback block under usuario_desactiva.
                    If verifica_evento(codigo, descrip_evento) = True Then
                        ' Users are scanned in recordset order, and only the first one whose zone
                        ' passes us_zn1_id gets the event; the GoTo below ends the scan.
                        Do While res_users_notify.EOF = False
                            ' CInt throws if the usr field is not numeric, for example "abc". The
                            ' handler then logs it and, with nothing written yet, lets the
                            ' fallback block file the event.
                            If us_zn1_id(CInt(res_users_notify.Fields("usr").Value.ToString), num_zona) = True Then
                                ' fuera_apert is tested first, so when both checks would be True
                                ' the event is labelled after hours and pasada_apert is not called
                                ' at all.
                                If fuera_apert(cuenta_master, num_part) = True Then
                                    res_desh_apert = New ADODB.Recordset
                                    ' A row for n_i in deshabilita_est sends the event straight to
                                    ' history; no row leaves it as a pending record with status
                                    ' "O" through temp_dat_id_m5.
                                    res_desh_apert.Open("select * from deshabilita_est where numero = '" & Replace(n_i & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                    If res_desh_apert.EOF = True Then
                                        If idioma = "English" Then
                                            ' The code column joins codigo and usr, so "E1" and 7
                                            ' give "E1 - (7)". The user column is the matched
                                            ' user's nombre followed by the effective zone in
                                            ' parentheses.
                                            temp_dat_id_m5({cuenta_master, fecha_evento, hora_evento, "OPENING AFTER HOURS", "2", codigo & " - (" & usr & ")", res_users_notify.Fields("nombre").Value.ToString & " - (" & num_zona & ")", num_part, n_i, "O", latitud_evento, longitud_evento, estado_veri, "", Nothing})
                                        Else
                                            temp_dat_id_m5({cuenta_master, fecha_evento, hora_evento, "APERTURA FUERA DE HORARIO", "2", codigo & " - (" & usr & ")", res_users_notify.Fields("nombre").Value.ToString & " - (" & num_zona & ")", num_part, n_i, "O", latitud_evento, longitud_evento, estado_veri, "", Nothing})
                                        End If
                                        ' Flagged right after the write, before varios_apertura
                                        ' and the thread start, so a failure in either of those
                                        ' still stops the fallback from filing the event again.
                                        evento_registrado = True
                                        ' varios_apertura runs only after the record exists, on
                                        ' both the pending and the history branch.
                                        If varios_apertura(cuenta_master, num_part, fecha_evento, hora_evento) = True Then
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            ' The dispatch time and date come from the current
                                            ' local clock, formatted as 24-hour HH:mm:ss and
                                            ' day-first dd/MM/yyyy; the note text is fixed for
                                            ' each language.
                                            hist_dat_id({cuenta_master, num_part, codigo, "OPENING AFTER HOURS", "2", res_users_notify.Fields("nombre").Value.ToString & " - (" & num_zona & ")", fecha_evento, hora_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", longitud_evento, estado_veri, Nothing})
                                        Else
                                            hist_dat_id({cuenta_master, num_part, codigo, "APERTURA FUERA DE HORARIO", "2", res_users_notify.Fields("nombre").Value.ToString & " - (" & num_zona & ")", fecha_evento, hora_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", longitud_evento, estado_veri, Nothing})
                                        End If
                                        evento_registrado = True
                                        varios_apertura(cuenta_master, num_part, fecha_evento, hora_evento)
                                    End If
                                    ' Closed before the thread starts, so the recordset is
                                    ' released whichever branch ran.
                                    res_desh_apert.Close()
                                    If idioma = "English" Then
                                        ' thread_sms_whats is a module field that is overwritten
                                        ' at each start. The thread is not joined, so the
                                        ' notification runs alongside the rest of this method.
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        ' The array carries codigo alone, without usr. The
                                        ' effective zone goes at position 8 after num_part, with
                                        ' two empty strings at positions 9 and 10.
                                        thread_sms_whats.Start(New String() {cuenta_master, fecha_evento, hora_evento, "OPENING AFTER HOURS", "2", codigo, res_users_notify.Fields("nombre").Value.ToString & " - (" & num_zona & ")", num_part, num_zona, "", "", nota_group_whats(0), nota_group_whats(1), nota_group_whats(2), Nothing})
                                    Else
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta_master, fecha_evento, hora_evento, "APERTURA FUERA DE HORARIO", "2", codigo, res_users_notify.Fields("nombre").Value.ToString & " - (" & num_zona & ")", num_part, num_zona, "", "", nota_group_whats(0), nota_group_whats(1), nota_group_whats(2), Nothing})
                                    End If
                                Else
                                    ' Reached only when fuera_apert is not True. In this
                                    ' past-hours branch the record's zone column gets descrip_zona
                                    ' rather than "2".
                                    If pasada_apert(cuenta_master, num_part) = True Then
                                        res_desh_apert = New ADODB.Recordset
                                        res_desh_apert.Open("select * from deshabilita_est where numero = '" & Replace(n_i & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                        If res_desh_apert.EOF = True Then
                                            If idioma = "English" Then
                                                temp_dat_id_m5({cuenta_master, fecha_evento, hora_evento, "OPENING HOURS LAST", descrip_zona, codigo & " - (" & usr & ")", res_users_notify.Fields("nombre").Value.ToString & " - (" & num_zona & ")", num_part, n_i, "O", latitud_evento, longitud_evento, estado_veri, "", Nothing})
                                            Else
                                                temp_dat_id_m5({cuenta_master, fecha_evento, hora_evento, "APERTURA PASADA DE HORARIO", descrip_zona, codigo & " - (" & usr & ")", res_users_notify.Fields("nombre").Value.ToString & " - (" & num_zona & ")", num_part, n_i, "O", latitud_evento, longitud_evento, estado_veri, "", Nothing})
                                            End If
                                            evento_registrado = True
                                            If varios_apertura(cuenta_master, num_part, fecha_evento, hora_evento) = True Then
                                            End If
                                        Else
                                            If idioma = "English" Then
                                                hist_dat_id({cuenta_master, num_part, codigo, "OPENING HOURS LAST", descrip_zona, res_users_notify.Fields("nombre").Value.ToString & " - (" & num_zona & ")", fecha_evento, hora_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", longitud_evento, estado_veri, Nothing})
                                            Else
                                                hist_dat_id({cuenta_master, num_part, codigo, "APERTURA PASADA DE HORARIO", descrip_zona, res_users_notify.Fields("nombre").Value.ToString & " - (" & num_zona & ")", fecha_evento, hora_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", longitud_evento, estado_veri, Nothing})
                                            End If
                                            evento_registrado = True
                                            varios_apertura(cuenta_master, num_part, fecha_evento, hora_evento)
                                        End If
                                        res_desh_apert.Close()
                                        If idioma = "English" Then
                                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(New String() {cuenta_master, fecha_evento, hora_evento, "OPENING HOURS LAST", "2", codigo, res_users_notify.Fields("nombre").Value.ToString & " - (" & num_zona & ")", num_part, num_zona, "", "", nota_group_whats(0), nota_group_whats(1), nota_group_whats(2), Nothing})
                                        Else
                                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(New String() {cuenta_master, fecha_evento, hora_evento, "APERTURA PASADA DE HORARIO", "2", codigo, res_users_notify.Fields("nombre").Value.ToString & " - (" & num_zona & ")", num_part, num_zona, "", "", nota_group_whats(0), nota_group_whats(1), nota_group_whats(2), Nothing})
                                        End If
                                    Else
                                        ' Neither label applies, so the event keeps the
                                        ' descrip_evento and descrip_zona received from the
                                        ' caller.
                                        res_desh_apert = New ADODB.Recordset
                                        res_desh_apert.Open("select * from deshabilita_est where numero = '" & Replace(n_i & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                        If res_desh_apert.EOF = True Then
                                            ' No idioma test is needed for this record because its
                                            ' texts come from the caller; only the history note
                                            ' below depends on the language.
                                            temp_dat_id_m5({cuenta_master, fecha_evento, hora_evento, descrip_evento, descrip_zona, codigo & " - (" & usr & ")", res_users_notify.Fields("nombre").Value.ToString & " - (" & num_zona & ")", num_part, n_i, "O", latitud_evento, longitud_evento, estado_veri, "", Nothing})
                                            evento_registrado = True
                                            If varios_apertura(cuenta_master, num_part, fecha_evento, hora_evento) = True Then
                                            End If
                                        Else
                                            If idioma = "English" Then
                                                hist_dat_id({cuenta_master, num_part, codigo, descrip_evento, descrip_zona, res_users_notify.Fields("nombre").Value.ToString & " - (" & num_zona & ")", fecha_evento, hora_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", longitud_evento, estado_veri, Nothing})
                                            Else
                                                hist_dat_id({cuenta_master, num_part, codigo, descrip_evento, descrip_zona, res_users_notify.Fields("nombre").Value.ToString & " - (" & num_zona & ")", fecha_evento, hora_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", longitud_evento, estado_veri, Nothing})
                                            End If
                                            evento_registrado = True
                                            varios_apertura(cuenta_master, num_part, fecha_evento, hora_evento)
                                        End If
                                        res_desh_apert.Close()
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        ' Sends descrip_evento and descrip_zona as received, with
                                        ' no language choice.
                                        thread_sms_whats.Start(New String() {cuenta_master, fecha_evento, hora_evento, descrip_evento, descrip_zona, codigo, res_users_notify.Fields("nombre").Value.ToString & " - (" & num_zona & ")", num_part, num_zona, "", "", nota_group_whats(0), nota_group_whats(1), nota_group_whats(2), Nothing})
                                    End If
                                End If
                                ' Leaves the loop after the first matching user and skips the
                                ' fallback block, so the event is filed once.
                                GoTo cierre_usuarios
                            End If
                            ' Users whose zone does not match are passed over; running out of
                            ' users without a match leads to the fallback block.
                            res_users_notify.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' After logging, execution goes on to the block after the loop, unless a record was
                ' already written above.
                Err.Clear()
                ' State greater than 0 means the recordset is open; the check avoids closing one
                ' that never opened or was already closed.
                If Not res_desh_apert Is Nothing AndAlso res_desh_apert.State > 0 Then res_desh_apert.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - aperturaCID 1" & cuenta_master & " - " & fecha_evento & " num_part: " & num_part & " codigo: " & codigo & " particion:" & hora_evento & " descrip: " & usuario_desactiva)
                ' Without this jump, the fallback block would file the same event a second time
                ' under usuario_desactiva.
                If evento_registrado Then GoTo cierre_usuarios
            End Try
            ' Fallback path, reached when una_zona is too long, verifica_evento is not True, no
            ' user matches, or the loop failed before writing. It mirrors the loop's three
            ' branches but uses usuario_desactiva instead of a user's nombre. It sets no flag,
            ' because nothing reads evento_registrado after this point.
            If fuera_apert(cuenta_master, num_part) = True Then
                Try
                    res_desh_apert = New ADODB.Recordset
                    ' The same deshabilita_est lookup on n_i as in the loop, opened afresh because
                    ' each branch closes its own recordset.
                    res_desh_apert.Open("select * from deshabilita_est where numero = '" & Replace(n_i & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If res_desh_apert.EOF = True Then
                        If idioma = "English" Then
                            temp_dat_id_m5({cuenta_master, fecha_evento, hora_evento, "OPENING AFTER HOURS", "2", codigo & " - (" & usr & ")", usuario_desactiva & " - (" & num_zona & ")", num_part, n_i, "O", latitud_evento, longitud_evento, estado_veri, "", Nothing})
                        Else
                            temp_dat_id_m5({cuenta_master, fecha_evento, hora_evento, "APERTURA FUERA DE HORARIO", "2", codigo & " - (" & usr & ")", usuario_desactiva & " - (" & num_zona & ")", num_part, n_i, "O", latitud_evento, longitud_evento, estado_veri, "", Nothing})
                        End If
                        If varios_apertura(cuenta_master, num_part, fecha_evento, hora_evento) = True Then
                        End If
                    Else
                        If idioma = "English" Then
                            hist_dat_id({cuenta_master, num_part, codigo, "OPENING AFTER HOURS", "2", usuario_desactiva & " - (" & num_zona & ")", fecha_evento, hora_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", longitud_evento, estado_veri, Nothing})
                        Else
                            hist_dat_id({cuenta_master, num_part, codigo, "APERTURA FUERA DE HORARIO", "2", usuario_desactiva & " - (" & num_zona & ")", fecha_evento, hora_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", longitud_evento, estado_veri, Nothing})
                        End If
                        varios_apertura(cuenta_master, num_part, fecha_evento, hora_evento)
                    End If
                    res_desh_apert.Close()
                    If idioma = "English" Then
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta_master, fecha_evento, hora_evento, "OPENING AFTER HOURS", "2", codigo, usuario_desactiva & " - (" & num_zona & ")", num_part, num_zona, "", "", nota_group_whats(0), nota_group_whats(1), nota_group_whats(2), Nothing})
                    Else
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta_master, fecha_evento, hora_evento, "APERTURA FUERA DE HORARIO", "2", codigo, usuario_desactiva & " - (" & num_zona & ")", num_part, num_zona, "", "", nota_group_whats(0), nota_group_whats(1), nota_group_whats(2), Nothing})
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not res_desh_apert Is Nothing AndAlso res_desh_apert.State > 0 Then res_desh_apert.Close()
                    ' The trailing digit in each log tag tells the blocks apart: 1 for the user
                    ' loop, 2 for the after-hours fallback, 3 for the remaining fallback.
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - aperturaCID 2" & cuenta_master & " - " & fecha_evento & " num_part: " & num_part & " codigo: " & codigo & " particion:" & hora_evento & " descrip: " & usuario_desactiva)
                End Try
            Else
                Try
                    ' Consulted only after the after-hours test above did not return True.
                    If pasada_apert(cuenta_master, num_part) = True Then
                        res_desh_apert = New ADODB.Recordset
                        res_desh_apert.Open("select * from deshabilita_est where numero = '" & Replace(n_i & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If res_desh_apert.EOF = True Then
                            If idioma = "English" Then
                                temp_dat_id_m5({cuenta_master, fecha_evento, hora_evento, "OPENING HOURS LAST", descrip_zona, codigo & " - (" & usr & ")", usuario_desactiva & " - (" & num_zona & ")", num_part, n_i, "O", latitud_evento, longitud_evento, estado_veri, "", Nothing})
                            Else
                                temp_dat_id_m5({cuenta_master, fecha_evento, hora_evento, "APERTURA PASADA DE HORARIO", descrip_zona, codigo & " - (" & usr & ")", usuario_desactiva & " - (" & num_zona & ")", num_part, n_i, "O", latitud_evento, longitud_evento, estado_veri, "", Nothing})
                            End If
                            If varios_apertura(cuenta_master, num_part, fecha_evento, hora_evento) = True Then
                            End If
                        Else
                            If idioma = "English" Then
                                hist_dat_id({cuenta_master, num_part, codigo, "OPENING HOURS LAST", descrip_zona, usuario_desactiva & " - (" & num_zona & ")", fecha_evento, hora_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", longitud_evento, estado_veri, Nothing})
                            Else
                                hist_dat_id({cuenta_master, num_part, codigo, "APERTURA PASADA DE HORARIO", descrip_zona, usuario_desactiva & " - (" & num_zona & ")", fecha_evento, hora_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", longitud_evento, estado_veri, Nothing})
                            End If
                            varios_apertura(cuenta_master, num_part, fecha_evento, hora_evento)
                        End If
                        res_desh_apert.Close()
                        If idioma = "English" Then
                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                            ' Here the notification carries descrip_zona in the zone description
                            ' position.
                            thread_sms_whats.Start(New String() {cuenta_master, fecha_evento, hora_evento, "OPENING HOURS LAST", descrip_zona, codigo, usuario_desactiva & " - (" & num_zona & ")", num_part, num_zona, "", "", nota_group_whats(0), nota_group_whats(1), nota_group_whats(2), Nothing})
                        Else
                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {cuenta_master, fecha_evento, hora_evento, "APERTURA PASADA DE HORARIO", descrip_zona, codigo, usuario_desactiva & " - (" & num_zona & ")", num_part, num_zona, "", "", nota_group_whats(0), nota_group_whats(1), nota_group_whats(2), Nothing})
                        End If
                    Else
                        res_desh_apert = New ADODB.Recordset
                        res_desh_apert.Open("select * from deshabilita_est where numero = '" & Replace(n_i & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If res_desh_apert.EOF = True Then
                            ' This record has no language branch: descrip_evento and descrip_zona
                            ' are passed through as received.
                            temp_dat_id_m5({cuenta_master, fecha_evento, hora_evento, descrip_evento, descrip_zona, codigo & " - (" & usr & ")", usuario_desactiva & " - (" & num_zona & ")", num_part, n_i, "O", latitud_evento, longitud_evento, estado_veri, "", Nothing})
                            If varios_apertura(cuenta_master, num_part, fecha_evento, hora_evento) = True Then
                            End If
                        Else
                            If idioma = "English" Then
                                hist_dat_id({cuenta_master, num_part, codigo, descrip_evento, descrip_zona, usuario_desactiva & " - (" & num_zona & ")", fecha_evento, hora_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", longitud_evento, estado_veri, Nothing})
                            Else
                                hist_dat_id({cuenta_master, num_part, codigo, descrip_evento, descrip_zona, usuario_desactiva & " - (" & num_zona & ")", fecha_evento, hora_evento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", longitud_evento, estado_veri, Nothing})
                            End If
                            varios_apertura(cuenta_master, num_part, fecha_evento, hora_evento)
                        End If
                        res_desh_apert.Close()
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta_master, fecha_evento, hora_evento, descrip_evento, descrip_zona, codigo, usuario_desactiva & " - (" & num_zona & ")", num_part, num_zona, "", "", nota_group_whats(0), nota_group_whats(1), nota_group_whats(2), Nothing})
                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not res_desh_apert Is Nothing AndAlso res_desh_apert.State > 0 Then res_desh_apert.Close()
                    errors_log(ex.Message, "Servicio Eventos - Module2.5 - aperturaCID 3" & cuenta_master & " - " & fecha_evento & " num_part: " & num_part & " codigo: " & codigo & " particion:" & hora_evento & " descrip: " & usuario_desactiva)
                End Try
            End If
' Shared exit for both GoTo jumps and for the normal flow, so the users recordset is closed once
' on each of those paths.
cierre_usuarios:
            ' If this Close throws, the outer handler catches it and closes the recordset only if
            ' it is still open.
            res_users_notify.Close()
        Catch ex As Exception
            ' Catches what the inner handlers do not, such as a failing users query or close;
            ' errors inside this Try are not rethrown.
            Err.Clear()
            If res_users_notify IsNot Nothing Then
                If res_users_notify.State > 0 Then
                    ' The filter is cleared before closing, and the variable is set to Nothing
                    ' afterwards.
                    res_users_notify.Filter = ""
                    res_users_notify.Close()
                End If
                res_users_notify = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - apertura_CID")
            ' Besides errors_log, an event log entry naming codigo is written through
            ' eventlog_control.
            eventlog_control.WriteEntry("Module2.5 - apertura_CID " & codigo)
        End Try
    End Sub

End Module
