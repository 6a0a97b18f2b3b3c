' Processes an opening event for an account partition: apertura_NT unpacks a 15-slot argument
' array, looks up the account's users in the usuarios table and, when the event can be tied to one
' user row, records a history entry naming that user; otherwise a fallback block records the same
' kind of entry built from num_event. Each path asks fuera_apert and then pasada_apert to choose
' one of three labels. It then calls hist_dat_id, then varios_apertura, and then starts a
' background thread on verifica_group_sms_mail_notify with a separate notification array. The
' module-level idioma value selects English or Spanish fixed text, and the shared thread_sms_whats
' field is overwritten by each new thread. Exceptions raised inside the Try blocks are written to
' errors_log instead of being passed to the caller.
Partial Module Module2_5

    ''' <summary>
    ''' Expects the array to hold at least 15 elements, indices 0 through 14, in the fixed order
    ''' read below. A shorter array throws IndexOutOfRangeException before the first Try, so that
    ''' error reaches the caller instead of errors_log.
    ''' </summary>
    Private Sub apertura_NT(ByVal array_apertura_m5_nt_m5_m5 As Object())
        ' Each slot stays typed as Object, so the later concatenations, comparisons and Len calls
        ' are late-bound on whatever value the caller stored.
        Dim nombre As Object = array_apertura_m5_nt_m5_m5(0)
        Dim num_part As Object = array_apertura_m5_nt_m5_m5(1)
        ' codigo is checked together with particion by verifica_evento and is copied into history
        ' index 2 and notification index 5.
        Dim codigo As Object = array_apertura_m5_nt_m5_m5(2)
        Dim num_user As Object = array_apertura_m5_nt_m5_m5(3)
        ' particion feeds verifica_evento and becomes the label in index 3 of both plain-case
        ' branches.
        Dim particion As Object = array_apertura_m5_nt_m5_m5(4)
        ' id_evento goes into index 4 in the past-hours and plain branches. The after-hours
        ' branches store the fixed text "2" there instead.
        Dim id_evento As Object = array_apertura_m5_nt_m5_m5(5)
        ' num_event appears only in the fallback display text and in the log messages, never in
        ' the per-user path's stored fields.
        Dim num_event As Object = array_apertura_m5_nt_m5_m5(6)
        Dim nombre_ev As Object = array_apertura_m5_nt_m5_m5(7)
        ' l_evento is passed to varios_apertura and stored at history index 7 and notification
        ' index 2.
        Dim l_evento As Object = array_apertura_m5_nt_m5_m5(8)
        Dim hora As Object = array_apertura_m5_nt_m5_m5(9)
        Dim fecha As Object = array_apertura_m5_nt_m5_m5(10)
        Dim add_dates As Object = array_apertura_m5_nt_m5_m5(11)
        Dim and_notes As Object = array_apertura_m5_nt_m5_m5(12)
        ' codigo_sia only decides, by its length, whether the per-user search is tried. It is
        ' never copied into history or notification arrays.
        Dim codigo_sia As Object = array_apertura_m5_nt_m5_m5(13)
        ' lt_user is a fallback user number, consulted only when num_user evaluates to zero.
        Dim lt_user As Object = array_apertura_m5_nt_m5_m5(14)
        ' One recordset serves the whole call. It is closed at cerrar_rs on the normal paths, or
        ' in the outer Catch when an exception escapes the inner blocks.
        Dim bxe As New ADODB.Recordset
        ' Set once the per-user path has written a history entry, so the inner Catch can tell
        ' whether running the fallback block would write a second entry.
        Dim registrado_ap_nt_m5 As Boolean = False
        ' Declared with upper bound 3, so it has four slots. Only the first three are set to empty
        ' strings, and those three are copied into notification indices 11 to 13.
        Dim datos_extra(3) As String
        datos_extra(0) = ""
        datos_extra(1) = ""
        datos_extra(2) = ""
        Try
            ' Val returns 0 for Nothing, empty or non-numeric text. So num_user "" with lt_user 7
            ' becomes 7, while num_user "12" is kept. And evaluates both sides, so the lt_user
            ' comparison also runs when num_user is non-zero.
            If (Val(num_user) = 0) And (lt_user > 0) Then
                num_user = lt_user
            End If
            ' Selects every user row for this account and partition. Doubling single quotes turns
            ' a value like A'B into A''B so it stays inside its string literal, and appending ""
            ' turns a Nothing value into an empty string. The cursor is only walked forward with
            ' MoveNext.
            bxe.Open("select * from usuarios where cuenta_mst = '" & Replace(nombre & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Try
                ' Len of Nothing or an empty value is 0, so a missing codigo_sia takes the
                ' per-user search. A code of 3 or more characters goes straight to the fallback
                ' block.
                If Len(codigo_sia) < 3 Then
                    ' When verifica_evento returns False for this code and partition, no user row
                    ' is checked and the fallback block writes the entry instead.
                    If verifica_evento(codigo, particion) = True Then
                        ' The loop stops at the first row whose user matches, and rows after it
                        ' are not examined.
                        Do While bxe.EOF = False
                            ' us_zn1_id receives the row's usr column as text and the possibly
                            ' substituted num_user. A True result makes this row the user named in
                            ' history and notifications.
                            If us_zn1_id(bxe.Fields("usr").Value.ToString, num_user) = True Then
                                ' The three branches exclude each other and are tried in order:
                                ' fuera_apert first, then pasada_apert, then the plain case. When
                                ' both checks would return True, only the after-hours label is
                                ' recorded.
                                If fuera_apert(nombre, num_part) = True Then
                                    If idioma = "English" Then
                                        ' New String(13) allocates 14 slots, indices 0 to 13. Only
                                        ' 0 to 12 are filled, and index 13 stays Nothing.
                                        Dim datos_sql As String() = New String(13) {}
                                        datos_sql(0) = nombre
                                        datos_sql(1) = num_part
                                        datos_sql(2) = codigo
                                        ' This label takes index 3, where the plain branch stores
                                        ' the partition value.
                                        datos_sql(3) = "OPENING AFTER HOURS"
                                        datos_sql(4) = "2"
                                        ' The display text joins the row's nombre column with the
                                        ' user number. For example, nombre "Guard" and num_user 5
                                        ' give "Guard - (5)".
                                        datos_sql(5) = bxe.Fields("nombre").Value.ToString & " - (" & num_user & ")"
                                        datos_sql(6) = nombre_ev
                                        datos_sql(7) = l_evento
                                        ' Now is converted to UTC and back to local time, then
                                        ' formatted when each line runs: index 8 holds the time as
                                        ' HH:mm:ss and index 9 the date as dd/MM/yyyy.
                                        datos_sql(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                        datos_sql(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                        ' Index 10 carries fixed dispatch text in the chosen
                                        ' language. Indices 11 and 12 pass add_dates and and_notes
                                        ' through as received.
                                        datos_sql(10) = "Automatic Dispatch System - No Procedure Selected Event"
                                        datos_sql(11) = add_dates
                                        datos_sql(12) = and_notes
                                        ' hist_dat_id is called before the flag below is set. An
                                        ' exception inside it leaves registrado_ap_nt_m5 False, so
                                        ' the inner Catch lets the fallback block try to write the
                                        ' entry.
                                        hist_dat_id(datos_sql)
                                    Else
                                        Dim datos_sql As String() = New String(13) {}
                                        datos_sql(0) = nombre
                                        datos_sql(1) = num_part
                                        datos_sql(2) = codigo
                                        ' The Spanish branch fills the same slots as the English
                                        ' one, differing only in index 3 and index 10. A slot
                                        ' change must be made in both branches to keep the two
                                        ' languages aligned.
                                        datos_sql(3) = "APERTURA FUERA DE HORARIO"
                                        datos_sql(4) = "2"
                                        datos_sql(5) = bxe.Fields("nombre").Value.ToString & " - (" & num_user & ")"
                                        datos_sql(6) = nombre_ev
                                        datos_sql(7) = l_evento
                                        datos_sql(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                        datos_sql(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                        datos_sql(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                                        datos_sql(11) = add_dates
                                        datos_sql(12) = and_notes
                                        hist_dat_id(datos_sql)
                                    End If
                                    ' After this point, an exception no longer leads to the
                                    ' fallback block. The inner Catch logs it and jumps to
                                    ' cerrar_rs.
                                    registrado_ap_nt_m5 = True
                                    ' varios_apertura runs after the history write and before the
                                    ' notification thread starts, in every branch of both paths.
                                    varios_apertura(nombre, num_part, nombre_ev, l_evento)
                                    If idioma = "English" Then
                                        ' New String(14) gives 15 slots, indices 0 to 14, and
                                        ' index 14 is never set. The field order differs from the
                                        ' history array: the event name and l_evento come before
                                        ' the label, and codigo moves to index 5.
                                        Dim pert_sms_whats_notify As String() = New String(14) {}
                                        pert_sms_whats_notify(0) = nombre
                                        pert_sms_whats_notify(1) = nombre_ev
                                        pert_sms_whats_notify(2) = l_evento
                                        pert_sms_whats_notify(3) = "OPENING AFTER HOURS"
                                        pert_sms_whats_notify(4) = "2"
                                        pert_sms_whats_notify(5) = codigo
                                        pert_sms_whats_notify(6) = bxe.Fields("nombre").Value.ToString & " - (" & num_user & ")"
                                        pert_sms_whats_notify(7) = num_part
                                        ' Index 8 carries the bare user number alongside the
                                        ' composed display text in index 6.
                                        pert_sms_whats_notify(8) = num_user
                                        ' Indices 9 and 10 are empty strings on every path.
                                        pert_sms_whats_notify(9) = ""
                                        pert_sms_whats_notify(10) = ""
                                        ' datos_extra is not changed after its initialisation, so
                                        ' indices 11 to 13 are empty strings on every path.
                                        pert_sms_whats_notify(11) = datos_extra(0)
                                        pert_sms_whats_notify(12) = datos_extra(1)
                                        pert_sms_whats_notify(13) = datos_extra(2)
                                        ' The shared thread_sms_whats field is replaced on every
                                        ' notification, so it refers only to the most recent
                                        ' thread. Earlier threads keep running on their own.
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        ' Start passes the array as the Object argument of
                                        ' verifica_group_sms_mail_notify and returns at once.
                                        ' apertura_NT does not wait for delivery, and an exception
                                        ' raised on that thread is not caught by this method's Try
                                        ' blocks.
                                        thread_sms_whats.Start(pert_sms_whats_notify)
                                    Else
                                        Dim pert_sms_whats_notify As String() = New String(14) {}
                                        pert_sms_whats_notify(0) = nombre
                                        pert_sms_whats_notify(1) = nombre_ev
                                        pert_sms_whats_notify(2) = l_evento
                                        pert_sms_whats_notify(3) = "APERTURA FUERA DE HORARIO"
                                        pert_sms_whats_notify(4) = "2"
                                        pert_sms_whats_notify(5) = codigo
                                        pert_sms_whats_notify(6) = bxe.Fields("nombre").Value.ToString & " - (" & num_user & ")"
                                        pert_sms_whats_notify(7) = num_part
                                        pert_sms_whats_notify(8) = num_user
                                        pert_sms_whats_notify(9) = ""
                                        pert_sms_whats_notify(10) = ""
                                        pert_sms_whats_notify(11) = datos_extra(0)
                                        pert_sms_whats_notify(12) = datos_extra(1)
                                        pert_sms_whats_notify(13) = datos_extra(2)
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(pert_sms_whats_notify)
                                    End If
                                ElseIf pasada_apert(nombre, num_part) = True Then
                                    If idioma = "English" Then
                                        Dim datos_sql As String() = New String(13) {}
                                        datos_sql(0) = nombre
                                        datos_sql(1) = num_part
                                        datos_sql(2) = codigo
                                        datos_sql(3) = "OPENING HOURS LAST"
                                        ' Unlike the after-hours branch, index 4 keeps the
                                        ' caller's id_evento.
                                        datos_sql(4) = id_evento
                                        datos_sql(5) = bxe.Fields("nombre").Value.ToString & " - (" & num_user & ")"
                                        datos_sql(6) = nombre_ev
                                        datos_sql(7) = l_evento
                                        datos_sql(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                        datos_sql(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                        datos_sql(10) = "Automatic Dispatch System - No Procedure Selected Event"
                                        datos_sql(11) = add_dates
                                        datos_sql(12) = and_notes
                                        hist_dat_id(datos_sql)
                                    Else
                                        Dim datos_sql As String() = New String(13) {}
                                        datos_sql(0) = nombre
                                        datos_sql(1) = num_part
                                        datos_sql(2) = codigo
                                        datos_sql(3) = "APERTURA PASADA DE HORARIO"
                                        datos_sql(4) = id_evento
                                        datos_sql(5) = bxe.Fields("nombre").Value.ToString & " - (" & num_user & ")"
                                        datos_sql(6) = nombre_ev
                                        datos_sql(7) = l_evento
                                        datos_sql(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                        datos_sql(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                        datos_sql(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                                        datos_sql(11) = add_dates
                                        datos_sql(12) = and_notes
                                        hist_dat_id(datos_sql)
                                    End If
                                    ' The flag is set here too, so a failure in varios_apertura or
                                    ' the thread start below skips the fallback block.
                                    registrado_ap_nt_m5 = True
                                    varios_apertura(nombre, num_part, nombre_ev, l_evento)

                                    ' The notification uses the same language-specific label as
                                    ' the history entry just written, so both records carry
                                    ' matching text.
                                    If idioma = "English" Then
                                        Dim pert_sms_whats_notify As String() = New String(14) {}
                                        pert_sms_whats_notify(0) = nombre
                                        pert_sms_whats_notify(1) = nombre_ev
                                        pert_sms_whats_notify(2) = l_evento
                                        pert_sms_whats_notify(3) = "OPENING HOURS LAST"
                                        pert_sms_whats_notify(4) = id_evento
                                        pert_sms_whats_notify(5) = codigo
                                        pert_sms_whats_notify(6) = bxe.Fields("nombre").Value.ToString & " - (" & num_user & ")"
                                        pert_sms_whats_notify(7) = num_part
                                        pert_sms_whats_notify(8) = num_user
                                        pert_sms_whats_notify(9) = ""
                                        pert_sms_whats_notify(10) = ""
                                        pert_sms_whats_notify(11) = datos_extra(0)
                                        pert_sms_whats_notify(12) = datos_extra(1)
                                        pert_sms_whats_notify(13) = datos_extra(2)
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(pert_sms_whats_notify)
                                    Else
                                        Dim pert_sms_whats_notify As String() = New String(14) {}
                                        pert_sms_whats_notify(0) = nombre
                                        pert_sms_whats_notify(1) = nombre_ev
                                        pert_sms_whats_notify(2) = l_evento
                                        pert_sms_whats_notify(3) = "APERTURA PASADA DE HORARIO"
                                        pert_sms_whats_notify(4) = id_evento
                                        pert_sms_whats_notify(5) = codigo
                                        pert_sms_whats_notify(6) = bxe.Fields("nombre").Value.ToString & " - (" & num_user & ")"
                                        pert_sms_whats_notify(7) = num_part
                                        pert_sms_whats_notify(8) = num_user
                                        pert_sms_whats_notify(9) = ""
                                        pert_sms_whats_notify(10) = ""
                                        pert_sms_whats_notify(11) = datos_extra(0)
                                        pert_sms_whats_notify(12) = datos_extra(1)
                                        pert_sms_whats_notify(13) = datos_extra(2)
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(pert_sms_whats_notify)
                                    End If
                                Else
                                    ' Plain case: neither time check matched, so the label slot
                                    ' holds the partition value instead of fixed text, and only
                                    ' index 10 differs between languages.
                                    If idioma = "English" Then
                                        Dim datos_sql As String() = New String(13) {}
                                        datos_sql(0) = nombre
                                        datos_sql(1) = num_part
                                        datos_sql(2) = codigo
                                        datos_sql(3) = particion
                                        datos_sql(4) = id_evento
                                        datos_sql(5) = bxe.Fields("nombre").Value.ToString & " - (" & num_user & ")"
                                        datos_sql(6) = nombre_ev
                                        datos_sql(7) = l_evento
                                        datos_sql(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                        datos_sql(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                        datos_sql(10) = "Automatic Dispatch System - No Procedure Selected Event"
                                        datos_sql(11) = add_dates
                                        datos_sql(12) = and_notes
                                        hist_dat_id(datos_sql)
                                    Else
                                        Dim datos_sql As String() = New String(13) {}
                                        datos_sql(0) = nombre
                                        datos_sql(1) = num_part
                                        datos_sql(2) = codigo
                                        datos_sql(3) = particion
                                        datos_sql(4) = id_evento
                                        datos_sql(5) = bxe.Fields("nombre").Value.ToString & " - (" & num_user & ")"
                                        datos_sql(6) = nombre_ev
                                        datos_sql(7) = l_evento
                                        datos_sql(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                                        datos_sql(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                                        datos_sql(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                                        datos_sql(11) = add_dates
                                        datos_sql(12) = and_notes
                                        hist_dat_id(datos_sql)
                                    End If
                                    registrado_ap_nt_m5 = True

                                    varios_apertura(nombre, num_part, nombre_ev, l_evento)
                                    ' This notification needs no language split because none of
                                    ' its fields carry fixed text.
                                    Dim pert_sms_whats_notify As String() = New String(14) {}
                                    pert_sms_whats_notify(0) = nombre
                                    pert_sms_whats_notify(1) = nombre_ev
                                    pert_sms_whats_notify(2) = l_evento
                                    pert_sms_whats_notify(3) = particion
                                    pert_sms_whats_notify(4) = id_evento
                                    pert_sms_whats_notify(5) = codigo
                                    pert_sms_whats_notify(6) = bxe.Fields("nombre").Value.ToString & " - (" & num_user & ")"
                                    pert_sms_whats_notify(7) = num_part
                                    pert_sms_whats_notify(8) = num_user
                                    pert_sms_whats_notify(9) = ""
                                    pert_sms_whats_notify(10) = ""
                                    pert_sms_whats_notify(11) = datos_extra(0)
                                    pert_sms_whats_notify(12) = datos_extra(1)
                                    pert_sms_whats_notify(13) = datos_extra(2)
                                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(pert_sms_whats_notify)
                                End If
                                ' Leaving the loop with GoTo skips the fallback block entirely, so
                                ' a matched user produces one history entry and one notification.
                                GoTo cerrar_rs
                            End If
                            ' If the loop ends without a match, control falls past the inner Try
                            ' into the fallback block.
                            bxe.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' Clears the Err state that the Catch fills in. Execution then continues into the
                ' event-level block, unless a history entry was already written.
                Err.Clear()
                ' The log context includes account, event name, num_part, codigo, l_evento and
                ' num_event. It is tagged with the codigo_SIA stage to tell it apart from the
                ' other two errors_log calls.
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - AperturaNT - codigo_SIA_ap_nt_m5 - " & nombre & " - " & nombre_ev & " num_part: " & num_part & " codigo: " & codigo & " particion:" & l_evento & " descrip: " & num_event)
                ' Once the entry exists, a later failure, for example in varios_apertura or the
                ' thread start, skips the fallback so the event is not recorded twice.
                If registrado_ap_nt_m5 Then GoTo cerrar_rs
            End Try
            ' Reached when the code has 3 or more characters, verifica_evento returns False, no
            ' user matched, or the block above threw before the history entry was written. It
            ' applies the same three-way split as the per-user path.
            Try
                ' fuera_apert and pasada_apert are called again here with the same account and
                ' partition, whatever an earlier call in the per-user path returned.
                If fuera_apert(nombre, num_part) = True Then
                    If idioma = "English" Then
                        Dim datos_sql As String() = New String(13) {}
                        datos_sql(0) = nombre
                        datos_sql(1) = num_part
                        datos_sql(2) = codigo
                        datos_sql(3) = "OPENING AFTER HOURS"
                        datos_sql(4) = "2"
                        ' Without a matched user row, the display text uses num_event in place of
                        ' the usuarios nombre column. For example, num_event "E1" with num_user 3
                        ' gives "E1 - (3)".
                        datos_sql(5) = num_event & " - (" & num_user & ")"
                        datos_sql(6) = nombre_ev
                        datos_sql(7) = l_evento
                        datos_sql(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                        datos_sql(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                        datos_sql(10) = "Automatic Dispatch System - No Procedure Selected Event"
                        datos_sql(11) = add_dates
                        datos_sql(12) = and_notes
                        ' No flag is set on this path because nothing later in the method reads
                        ' one.
                        hist_dat_id(datos_sql)
                    Else
                        Dim datos_sql As String() = New String(13) {}
                        datos_sql(0) = nombre
                        datos_sql(1) = num_part
                        datos_sql(2) = codigo
                        datos_sql(3) = "APERTURA FUERA DE HORARIO"
                        datos_sql(4) = "2"
                        datos_sql(5) = num_event & " - (" & num_user & ")"
                        datos_sql(6) = nombre_ev
                        datos_sql(7) = l_evento
                        datos_sql(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                        datos_sql(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                        datos_sql(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                        datos_sql(11) = add_dates
                        datos_sql(12) = and_notes
                        hist_dat_id(datos_sql)
                    End If
                    ' As in the per-user path, the order is history entry, then varios_apertura,
                    ' then the notification thread.
                    varios_apertura(nombre, num_part, nombre_ev, l_evento)

                    If idioma = "English" Then
                        Dim pert_sms_whats_notify As String() = New String(14) {}
                        pert_sms_whats_notify(0) = nombre
                        pert_sms_whats_notify(1) = nombre_ev
                        pert_sms_whats_notify(2) = l_evento
                        pert_sms_whats_notify(3) = "OPENING AFTER HOURS"
                        pert_sms_whats_notify(4) = "2"
                        pert_sms_whats_notify(5) = codigo
                        ' Index 6 uses the same num_event-based text as the history entry, so
                        ' history and notification agree.
                        pert_sms_whats_notify(6) = num_event & " - (" & num_user & ")"
                        pert_sms_whats_notify(7) = num_part
                        pert_sms_whats_notify(8) = num_user
                        pert_sms_whats_notify(9) = ""
                        pert_sms_whats_notify(10) = ""
                        pert_sms_whats_notify(11) = datos_extra(0)
                        pert_sms_whats_notify(12) = datos_extra(1)
                        pert_sms_whats_notify(13) = datos_extra(2)
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(pert_sms_whats_notify)
                    Else
                        Dim pert_sms_whats_notify As String() = New String(14) {}
                        pert_sms_whats_notify(0) = nombre
                        pert_sms_whats_notify(1) = nombre_ev
                        pert_sms_whats_notify(2) = l_evento
                        pert_sms_whats_notify(3) = "APERTURA FUERA DE HORARIO"
                        pert_sms_whats_notify(4) = "2"
                        pert_sms_whats_notify(5) = codigo
                        pert_sms_whats_notify(6) = num_event & " - (" & num_user & ")"
                        pert_sms_whats_notify(7) = num_part
                        pert_sms_whats_notify(8) = num_user
                        pert_sms_whats_notify(9) = ""
                        pert_sms_whats_notify(10) = ""
                        pert_sms_whats_notify(11) = datos_extra(0)
                        pert_sms_whats_notify(12) = datos_extra(1)
                        pert_sms_whats_notify(13) = datos_extra(2)
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(pert_sms_whats_notify)
                    End If
                ElseIf pasada_apert(nombre, num_part) = True Then
                    If idioma = "English" Then
                        Dim datos_sql As String() = New String(13) {}
                        datos_sql(0) = nombre
                        datos_sql(1) = num_part
                        datos_sql(2) = codigo
                        datos_sql(3) = "OPENING HOURS LAST"
                        datos_sql(4) = id_evento
                        datos_sql(5) = num_event & " - (" & num_user & ")"
                        datos_sql(6) = nombre_ev
                        datos_sql(7) = l_evento
                        datos_sql(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                        datos_sql(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                        datos_sql(10) = "Automatic Dispatch System - No Procedure Selected Event"
                        datos_sql(11) = add_dates
                        datos_sql(12) = and_notes
                        hist_dat_id(datos_sql)
                    Else
                        Dim datos_sql As String() = New String(13) {}
                        datos_sql(0) = nombre
                        datos_sql(1) = num_part
                        datos_sql(2) = codigo
                        datos_sql(3) = "APERTURA PASADA DE HORARIO"
                        datos_sql(4) = id_evento
                        datos_sql(5) = num_event & " - (" & num_user & ")"
                        datos_sql(6) = nombre_ev
                        datos_sql(7) = l_evento
                        datos_sql(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                        datos_sql(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                        datos_sql(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                        datos_sql(11) = add_dates
                        datos_sql(12) = and_notes
                        hist_dat_id(datos_sql)
                    End If
                    varios_apertura(nombre, num_part, nombre_ev, l_evento)

                    If idioma = "English" Then
                        Dim pert_sms_whats_notify As String() = New String(14) {}
                        pert_sms_whats_notify(0) = nombre
                        pert_sms_whats_notify(1) = nombre_ev
                        pert_sms_whats_notify(2) = l_evento
                        pert_sms_whats_notify(3) = "OPENING HOURS LAST"
                        pert_sms_whats_notify(4) = id_evento
                        pert_sms_whats_notify(5) = codigo
                        pert_sms_whats_notify(6) = num_event & " - (" & num_user & ")"
                        pert_sms_whats_notify(7) = num_part
                        pert_sms_whats_notify(8) = num_user
                        pert_sms_whats_notify(9) = ""
                        pert_sms_whats_notify(10) = ""
                        pert_sms_whats_notify(11) = datos_extra(0)
                        pert_sms_whats_notify(12) = datos_extra(1)
                        pert_sms_whats_notify(13) = datos_extra(2)
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(pert_sms_whats_notify)
                    Else
                        Dim pert_sms_whats_notify As String() = New String(14) {}
                        pert_sms_whats_notify(0) = nombre
                        pert_sms_whats_notify(1) = nombre_ev
                        pert_sms_whats_notify(2) = l_evento
                        pert_sms_whats_notify(3) = "APERTURA PASADA DE HORARIO"
                        pert_sms_whats_notify(4) = id_evento
                        pert_sms_whats_notify(5) = codigo
                        pert_sms_whats_notify(6) = num_event & " - (" & num_user & ")"
                        pert_sms_whats_notify(7) = num_part
                        pert_sms_whats_notify(8) = num_user
                        pert_sms_whats_notify(9) = ""
                        pert_sms_whats_notify(10) = ""
                        pert_sms_whats_notify(11) = datos_extra(0)
                        pert_sms_whats_notify(12) = datos_extra(1)
                        pert_sms_whats_notify(13) = datos_extra(2)
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(pert_sms_whats_notify)
                    End If
                Else
                    ' Plain fallback case: partition in index 3 and id_evento in index 4,
                    ' mirroring the per-user plain branch.
                    If idioma = "English" Then
                        Dim datos_sql As String() = New String(13) {}
                        datos_sql(0) = nombre
                        datos_sql(1) = num_part
                        datos_sql(2) = codigo
                        datos_sql(3) = particion
                        datos_sql(4) = id_evento
                        datos_sql(5) = num_event & " - (" & num_user & ")"
                        datos_sql(6) = nombre_ev
                        datos_sql(7) = l_evento
                        datos_sql(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                        datos_sql(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                        datos_sql(10) = "Automatic Dispatch System - No Procedure Selected Event"
                        datos_sql(11) = add_dates
                        datos_sql(12) = and_notes
                        hist_dat_id(datos_sql)
                    Else
                        Dim datos_sql As String() = New String(13) {}
                        datos_sql(0) = nombre
                        datos_sql(1) = num_part
                        datos_sql(2) = codigo
                        datos_sql(3) = particion
                        datos_sql(4) = id_evento
                        datos_sql(5) = num_event & " - (" & num_user & ")"
                        datos_sql(6) = nombre_ev
                        datos_sql(7) = l_evento
                        datos_sql(8) = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
                        datos_sql(9) = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
                        datos_sql(10) = "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado"
                        datos_sql(11) = add_dates
                        datos_sql(12) = and_notes
                        hist_dat_id(datos_sql)
                    End If

                    varios_apertura(nombre, num_part, nombre_ev, l_evento)
                    ' Built once for both languages, since every field comes from the arguments.
                    Dim pert_sms_whats_notify As String() = New String(14) {}
                    pert_sms_whats_notify(0) = nombre
                    pert_sms_whats_notify(1) = nombre_ev
                    pert_sms_whats_notify(2) = l_evento
                    pert_sms_whats_notify(3) = particion
                    pert_sms_whats_notify(4) = id_evento
                    pert_sms_whats_notify(5) = codigo
                    pert_sms_whats_notify(6) = num_event & " - (" & num_user & ")"
                    pert_sms_whats_notify(7) = num_part
                    pert_sms_whats_notify(8) = num_user
                    pert_sms_whats_notify(9) = ""
                    pert_sms_whats_notify(10) = ""
                    pert_sms_whats_notify(11) = datos_extra(0)
                    pert_sms_whats_notify(12) = datos_extra(1)
                    pert_sms_whats_notify(13) = datos_extra(2)
                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(pert_sms_whats_notify)
                End If
            Catch ex As Exception
                ' A failure in the fallback block is only logged. Steps that already ran, such as
                ' hist_dat_id, are not undone.
                Err.Clear()
                ' The "Fuera Apert" tag in the message separates this stage from the per-user
                ' stage and the outer handler.
                errors_log(ex.Message, "Servicio Eventos - Module2.5 - AperturaNT - Fuera Apert " & nombre & " - " & nombre_ev & " num_part: " & num_part & " codigo: " & codigo & " particion:" & l_evento & " descrip: " & num_event)
            End Try
' The GoTo jumps and the normal fall-through both end here, so on paths that do not throw the
' recordset is closed once.
cerrar_rs:
            ' If Close itself throws, the outer Catch runs and closes again only when the state is
            ' still above closed.
            bxe.Close()
        Catch ex As Exception
            ' Reached when the query fails, when the num_user substitution throws, or when Close
            ' at cerrar_rs fails. These are the parts outside the two inner Try blocks.
            Err.Clear()
            If bxe Is Nothing = False Then
                ' Open may fail before the recordset is open, so Close is attempted only when the
                ' state is above adStateClosed. ADO raises an error when closing an already closed
                ' recordset.
                If bxe.State > ADODB.ObjectStateEnum.adStateClosed Then
                    bxe.Filter = ""
                    bxe.Close()
                End If
                ' The local reference is dropped after cleanup, and nothing after this point uses
                ' bxe.
                bxe = Nothing
            End If
            ' Logged after cleanup, with the same context fields as the inner handlers but without
            ' a stage tag.
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - AperturaNT - " & nombre & " - " & nombre_ev & " num_part: " & num_part & " codigo: " & codigo & " particion:" & l_evento & " descrip: " & num_event)
        End Try
    End Sub

End Module
