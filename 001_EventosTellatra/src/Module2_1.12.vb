Imports System.Threading

Partial Module Module2_1

    ''' <summary>
    ''' Handles one opening event passed as a positional Object array. It first tries to name the
    ''' user from the usuarios rows of the account and partition and writes one history record for
    ''' that user. If no user is named, it writes the record with the panel's description instead.
    ''' Each path calls varios_apertura and starts a background notification thread, in that order.
    ''' </summary>
    Friend Sub apertura_NT(ByVal array_apertura_m1_nt_m1_m1 As Object())
        ' The caller must supply at least fifteen elements in this fixed order. These reads sit
        ' outside every Try, so a shorter array throws IndexOutOfRangeException straight to the
        ' caller, with nothing logged here.
        Dim cuenta_mst As Object = array_apertura_m1_nt_m1_m1(0)
        Dim num_part As Object = array_apertura_m1_nt_m1_m1(1)
        Dim nombre_particion_ap_nt_m1 As Object = array_apertura_m1_nt_m1_m1(2)
        Dim id_usuario_ap_nt_m1 As Object = array_apertura_m1_nt_m1_m1(3)
        Dim codigo_SIA_ap_nt_m1 As Object = array_apertura_m1_nt_m1_m1(4)
        Dim nombre_evento_ap_nt_m1 As Object = array_apertura_m1_nt_m1_m1(5)
        Dim descrip_ap_nt_m1 As Object = array_apertura_m1_nt_m1_m1(6)
        Dim hora_sec_ap_nt_m1 As Object = array_apertura_m1_nt_m1_m1(7)
        Dim hora_first_ap_nt_m1 As Object = array_apertura_m1_nt_m1_m1(8)
        Dim comentario_ap_nt_m1 As Object = array_apertura_m1_nt_m1_m1(9)
        Dim comentario2_ap_nt_m1 As Object = array_apertura_m1_nt_m1_m1(10)
        Dim comentario3_ap_nt_m1 As Object = array_apertura_m1_nt_m1_m1(11)
        Dim key_entry_ap_nt_m1 As Object = array_apertura_m1_nt_m1_m1(12)
        Dim zona_ap_nt_m1 As Object = array_apertura_m1_nt_m1_m1(13)
        Dim nombre_zona_ap_nt_m1 As Object = array_apertura_m1_nt_m1_m1(14)

        Dim rs_ap_nt_m1 As New ADODB.Recordset
        ' Holds three empty strings and a trailing Nothing. Only elements 0 to 2 are copied into
        ' the notification arrays, and nothing here changes them, so those three notification
        ' slots are always empty strings.
        Dim comentario_extra_pass_ap_nt_m1 As String() = {"", "", "", Nothing}
        Dim registrado_ap_nt_m1 As Boolean = False

        Try
            ' When the user id is empty or non-numeric, Val returns 0 and the zone name is used as
            ' the user id if it is positive. For example, id "" with zone name "5" becomes "5".
            ' The comparison is late-bound on Object, so a zone name that cannot convert to a
            ' number throws here and lands in the outermost handler. And does not short-circuit,
            ' so the comparison is evaluated even when the id is non-zero.
            If Val(id_usuario_ap_nt_m1) = 0 And nombre_zona_ap_nt_m1 > 0 Then
                id_usuario_ap_nt_m1 = nombre_zona_ap_nt_m1
            End If
            Dim cmd_ap_nt_m1 As New ADODB.Command
            cmd_ap_nt_m1.ActiveConnection = dbs
            ' The query is parameterized, so the account and partition values are bound rather
            ' than concatenated. Prefixing with "" turns Nothing or numbers into strings for the
            ' adVarWChar parameters of length 255.
            cmd_ap_nt_m1.CommandText = "select * from usuarios where cuenta_mst = ? and num_part = ?"
            cmd_ap_nt_m1.Parameters.Append(cmd_ap_nt_m1.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, "" & cuenta_mst))
            cmd_ap_nt_m1.Parameters.Append(cmd_ap_nt_m1.CreateParameter("num_part", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, "" & num_part))
            ' Opens a dynamic (2), read-only (1) recordset over every user row of this account and
            ' partition. It stays open until the label below or the outer handler closes it.
            rs_ap_nt_m1.Open(cmd_ap_nt_m1, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Try
                ' Only zones shorter than three characters get the per-user lookup. "12"
                ' qualifies, "123" does not, and Nothing has length 0 so it qualifies. Longer
                ' zones fall straight through to the description-based block below.
                If Len(zona_ap_nt_m1) < 3 Then
                    ' The per-user lookup runs only when verifica_evento returns true for this
                    ' partition name and event code. Otherwise control reaches the second block.
                    Dim trabaja_horario_particion = verifica_evento(nombre_particion_ap_nt_m1, codigo_SIA_ap_nt_m1)
                    If trabaja_horario_particion Then
                        ' Walks the user rows until us_zn1_id accepts one for the resolved id. An
                        ' empty recordset, or one with no match, ends the loop with nothing
                        ' written, leaving the work to the second block.
                        While Not rs_ap_nt_m1.EOF
                            'verificar si es el usuario
                            If us_zn1_id(rs_ap_nt_m1.Fields("usr").Value.ToString, id_usuario_ap_nt_m1) Then
                                'buscar fuera de horario restringido
                                If fuera_apert(cuenta_mst, num_part) Then
                                    ' Any value of idioma other than "English" selects the Spanish
                                    ' texts. Both branches write the same fields with different
                                    ' wording.
                                    If idioma = "English" Then
                                        ' History layout: account, partition, partition name,
                                        ' event label, event name, user display as "nombre -
                                        ' (id)", the two event times, current local time and date,
                                        ' the dispatch note, comentario3 and the key entry. For an
                                        ' after-hours opening, the event name slot carries "2"
                                        ' instead of the incoming event name. Converting Now to
                                        ' UTC and back still yields local time.
                                        hist_dat_id(New String() {cuenta_mst, num_part, nombre_particion_ap_nt_m1, "OPENING AFTER HOURS", "2", CStr(rs_ap_nt_m1.Fields("nombre").Value.ToString() & " - (" & id_usuario_ap_nt_m1 & ")"), hora_sec_ap_nt_m1, hora_first_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", comentario3_ap_nt_m1, key_entry_ap_nt_m1, Nothing})
                                    Else
                                        hist_dat_id(New String() {cuenta_mst, num_part, nombre_particion_ap_nt_m1, "APERTURA FUERA DE HORARIO", "2", CStr(rs_ap_nt_m1.Fields("nombre").Value.ToString() & " - (" & id_usuario_ap_nt_m1 & ")"), hora_sec_ap_nt_m1, hora_first_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", comentario3_ap_nt_m1, key_entry_ap_nt_m1, Nothing})
                                    End If
                                    registrado_ap_nt_m1 = True

                                    ' Runs after the history record is written and before the
                                    ' notification thread starts, so the follow-up always follows
                                    ' the log write on this path.
                                    varios_apertura(cuenta_mst, num_part, hora_sec_ap_nt_m1, hora_first_ap_nt_m1)

                                    If idioma = "English" Then
                                        ' The notification array uses a different order from the
                                        ' history array: account, times, label, event name,
                                        ' partition name, user display, partition, user id, two
                                        ' empty slots, then the three extra strings and a trailing
                                        ' Nothing.
                                        Dim arr_notify_ap_nt_m1 As String() = {cuenta_mst, hora_sec_ap_nt_m1, hora_first_ap_nt_m1, "OPENING AFTER HOURS", "2", nombre_particion_ap_nt_m1, CStr(rs_ap_nt_m1.Fields("nombre").Value.ToString() & " - (" & id_usuario_ap_nt_m1 & ")"), num_part, id_usuario_ap_nt_m1, "", "", comentario_extra_pass_ap_nt_m1(0), comentario_extra_pass_ap_nt_m1(1), comentario_extra_pass_ap_nt_m1(2), Nothing}
                                        ' A new thread is started for every notice and stored in
                                        ' the shared field thread_sms_whats, replacing any earlier
                                        ' reference. It is never joined, so this method carries on
                                        ' without waiting for the SMS and e-mail work.
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(arr_notify_ap_nt_m1)
                                    Else
                                        Dim arr_notify_ap_nt_m1 As String() = {cuenta_mst, hora_sec_ap_nt_m1, hora_first_ap_nt_m1, "APERTURA FUERA DE HORARIO", "2", nombre_particion_ap_nt_m1, CStr(rs_ap_nt_m1.Fields("nombre").Value.ToString() & " - (" & id_usuario_ap_nt_m1 & ")"), num_part, id_usuario_ap_nt_m1, "", "", comentario_extra_pass_ap_nt_m1(0), comentario_extra_pass_ap_nt_m1(1), comentario_extra_pass_ap_nt_m1(2), Nothing}
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(arr_notify_ap_nt_m1)
                                    End If
                                ElseIf pasada_apert(cuenta_mst, num_part) Then
                                    If idioma = "English" Then
                                        hist_dat_id(New String() {cuenta_mst, num_part, nombre_particion_ap_nt_m1, "OPENING HOURS LAST", nombre_evento_ap_nt_m1, CStr(rs_ap_nt_m1.Fields("nombre").Value.ToString() & " - (" & id_usuario_ap_nt_m1 & ")"), hora_sec_ap_nt_m1, hora_first_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", comentario3_ap_nt_m1, key_entry_ap_nt_m1, Nothing})
                                    Else
                                        hist_dat_id(New String() {cuenta_mst, num_part, nombre_particion_ap_nt_m1, "APERTURA PASADA DE HORARIO", nombre_evento_ap_nt_m1, CStr(rs_ap_nt_m1.Fields("nombre").Value.ToString() & " - (" & id_usuario_ap_nt_m1 & ")"), hora_sec_ap_nt_m1, hora_first_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", comentario3_ap_nt_m1, key_entry_ap_nt_m1, Nothing})
                                    End If
                                    registrado_ap_nt_m1 = True

                                    varios_apertura(cuenta_mst, num_part, hora_sec_ap_nt_m1, hora_first_ap_nt_m1)

                                    If idioma = "English" Then
                                        Dim arr_notify_ap_nt_m1 As String() = {cuenta_mst, hora_sec_ap_nt_m1, hora_first_ap_nt_m1, "OPENING HOURS LAST", nombre_evento_ap_nt_m1, nombre_particion_ap_nt_m1, CStr(rs_ap_nt_m1.Fields("nombre").Value.ToString() & " - (" & id_usuario_ap_nt_m1 & ")"), num_part, id_usuario_ap_nt_m1, "", "", comentario_extra_pass_ap_nt_m1(0), comentario_extra_pass_ap_nt_m1(1), comentario_extra_pass_ap_nt_m1(2), Nothing}
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(arr_notify_ap_nt_m1)
                                    Else
                                        Dim arr_notify_ap_nt_m1 As String() = {cuenta_mst, hora_sec_ap_nt_m1, hora_first_ap_nt_m1, "APERTURA PASADA DE HORARIO", nombre_evento_ap_nt_m1, nombre_particion_ap_nt_m1, CStr(rs_ap_nt_m1.Fields("nombre").Value.ToString() & " - (" & id_usuario_ap_nt_m1 & ")"), num_part, id_usuario_ap_nt_m1, "", "", comentario_extra_pass_ap_nt_m1(0), comentario_extra_pass_ap_nt_m1(1), comentario_extra_pass_ap_nt_m1(2), Nothing}
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(arr_notify_ap_nt_m1)
                                    End If
                                Else
                                    ' An ordinary opening within hours logs the incoming event
                                    ' code itself as the label.
                                    If idioma = "English" Then
                                        hist_dat_id(New String() {cuenta_mst, num_part, nombre_particion_ap_nt_m1, codigo_SIA_ap_nt_m1, nombre_evento_ap_nt_m1, CStr(rs_ap_nt_m1.Fields("nombre").Value.ToString() & " - (" & id_usuario_ap_nt_m1 & ")"), hora_sec_ap_nt_m1, hora_first_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", comentario3_ap_nt_m1, key_entry_ap_nt_m1, Nothing})
                                    Else
                                        hist_dat_id(New String() {cuenta_mst, num_part, nombre_particion_ap_nt_m1, codigo_SIA_ap_nt_m1, nombre_evento_ap_nt_m1, CStr(rs_ap_nt_m1.Fields("nombre").Value.ToString() & " - (" & id_usuario_ap_nt_m1 & ")"), hora_sec_ap_nt_m1, hora_first_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", comentario3_ap_nt_m1, key_entry_ap_nt_m1, Nothing})
                                    End If
                                    registrado_ap_nt_m1 = True
                                    varios_apertura(cuenta_mst, num_part, hora_sec_ap_nt_m1, hora_first_ap_nt_m1)

                                    Dim arr_notify_ap_nt_m1 As String() = {cuenta_mst, hora_sec_ap_nt_m1, hora_first_ap_nt_m1, codigo_SIA_ap_nt_m1, nombre_evento_ap_nt_m1, nombre_particion_ap_nt_m1, CStr(rs_ap_nt_m1.Fields("nombre").Value.ToString() & " - (" & id_usuario_ap_nt_m1 & ")"), num_part, id_usuario_ap_nt_m1, "", "", comentario_extra_pass_ap_nt_m1(0), comentario_extra_pass_ap_nt_m1(1), comentario_extra_pass_ap_nt_m1(2), Nothing}
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(arr_notify_ap_nt_m1)
                                End If
                                ' After the first matching user, the jump leaves the loop and
                                ' skips the whole description-based block. This is why an event
                                ' matched to a user is logged and notified only once. The label it
                                ' reaches closes the recordset.
                                GoTo salir_while_apert_m1
                            End If
                            ' Reached only for rows the user check rejected. Without it the While
                            ' loop would never reach EOF.
                            rs_ap_nt_m1.MoveNext()
                        End While
                    End If
                End If
            Catch ex As Exception
                ' A failure in the lookup or in the user-named writes is only logged. Execution
                ' then continues into the second block, which logs the event with the
                ' description, unless a user-named history record was already written.
                Err.Clear()
                ' The log context carries the account, the times, the partition, its name and the
                ' description, so a failed event can be found again.
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - AperturaNT - codigo_SIA_ap_nt_m1 - " & cuenta_mst & " - " & hora_sec_ap_nt_m1 & " num_part: " & num_part & " codigo: " & nombre_particion_ap_nt_m1 & " particion:" & hora_first_ap_nt_m1 & " descrip: " & descrip_ap_nt_m1)
                If registrado_ap_nt_m1 Then GoTo salir_while_apert_m1
            End Try

            ' Reached when the zone is three or more characters long, verifica_evento returns
            ' false, no user row matched, or the lookup threw before a user's history record was
            ' written. It repeats the same three-way classification, but shows descrip in place
            ' of the user's name from usuarios.
            Try
                ' fuera_apert and pasada_apert are called again here rather than reusing the
                ' earlier results. This is because the first block may never have reached them.
                If fuera_apert(cuenta_mst, num_part) Then
                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta_mst, num_part, nombre_particion_ap_nt_m1, "OPENING AFTER HOURS", "2", CStr(descrip_ap_nt_m1 & " - (" & id_usuario_ap_nt_m1 & ")"), hora_sec_ap_nt_m1, hora_first_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", comentario3_ap_nt_m1, key_entry_ap_nt_m1, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_mst, num_part, nombre_particion_ap_nt_m1, "APERTURA FUERA DE HORARIO", "2", CStr(descrip_ap_nt_m1 & " - (" & id_usuario_ap_nt_m1 & ")"), hora_sec_ap_nt_m1, hora_first_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", comentario3_ap_nt_m1, key_entry_ap_nt_m1, Nothing})
                    End If

                    varios_apertura(cuenta_mst, num_part, hora_sec_ap_nt_m1, hora_first_ap_nt_m1)

                    If idioma = "English" Then
                        Dim arr_notify_ap_nt_m1 As String() = {cuenta_mst, hora_sec_ap_nt_m1, hora_first_ap_nt_m1, "OPENING AFTER HOURS", "2", nombre_particion_ap_nt_m1, CStr(descrip_ap_nt_m1 & " - (" & id_usuario_ap_nt_m1 & ")"), num_part, id_usuario_ap_nt_m1, "", "", comentario_extra_pass_ap_nt_m1(0), comentario_extra_pass_ap_nt_m1(1), comentario_extra_pass_ap_nt_m1(2), Nothing}
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(arr_notify_ap_nt_m1)
                    Else
                        Dim arr_notify_ap_nt_m1 As String() = {cuenta_mst, hora_sec_ap_nt_m1, hora_first_ap_nt_m1, "APERTURA FUERA DE HORARIO", "2", nombre_particion_ap_nt_m1, CStr(descrip_ap_nt_m1 & " - (" & id_usuario_ap_nt_m1 & ")"), num_part, id_usuario_ap_nt_m1, "", "", comentario_extra_pass_ap_nt_m1(0), comentario_extra_pass_ap_nt_m1(1), comentario_extra_pass_ap_nt_m1(2), Nothing}
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(arr_notify_ap_nt_m1)
                    End If
                ElseIf pasada_apert(cuenta_mst, num_part) Then
                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta_mst, num_part, nombre_particion_ap_nt_m1, "OPENING HOURS LAST", nombre_evento_ap_nt_m1, CStr(descrip_ap_nt_m1 & " - (" & id_usuario_ap_nt_m1 & ")"), hora_sec_ap_nt_m1, hora_first_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", comentario3_ap_nt_m1, key_entry_ap_nt_m1, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_mst, num_part, nombre_particion_ap_nt_m1, "APERTURA PASADA DE HORARIO", nombre_evento_ap_nt_m1, CStr(descrip_ap_nt_m1 & " - (" & id_usuario_ap_nt_m1 & ")"), hora_sec_ap_nt_m1, hora_first_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", comentario3_ap_nt_m1, key_entry_ap_nt_m1, Nothing})
                    End If

                    varios_apertura(cuenta_mst, num_part, hora_sec_ap_nt_m1, hora_first_ap_nt_m1)

                    If idioma = "English" Then
                        Dim arr_notify_ap_nt_m1 As String() = {cuenta_mst, hora_sec_ap_nt_m1, hora_first_ap_nt_m1, "OPENING HOURS LAST", nombre_evento_ap_nt_m1, nombre_particion_ap_nt_m1, CStr(descrip_ap_nt_m1 & " - (" & id_usuario_ap_nt_m1 & ")"), num_part, id_usuario_ap_nt_m1, "", "", comentario_extra_pass_ap_nt_m1(0), comentario_extra_pass_ap_nt_m1(1), comentario_extra_pass_ap_nt_m1(2), Nothing}
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(arr_notify_ap_nt_m1)
                    Else
                        Dim arr_notify_ap_nt_m1 As String() = {cuenta_mst, hora_sec_ap_nt_m1, hora_first_ap_nt_m1, "APERTURA PASADA DE HORARIO", nombre_evento_ap_nt_m1, nombre_particion_ap_nt_m1, CStr(descrip_ap_nt_m1 & " - (" & id_usuario_ap_nt_m1 & ")"), num_part, id_usuario_ap_nt_m1, "", "", comentario_extra_pass_ap_nt_m1(0), comentario_extra_pass_ap_nt_m1(1), comentario_extra_pass_ap_nt_m1(2), Nothing}
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(arr_notify_ap_nt_m1)
                    End If

                Else
                    ' The fallback for an ordinary opening keeps the incoming code and event name,
                    ' matching the user-named path apart from the display text.
                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta_mst, num_part, nombre_particion_ap_nt_m1, codigo_SIA_ap_nt_m1, nombre_evento_ap_nt_m1, CStr(descrip_ap_nt_m1 & " - (" & id_usuario_ap_nt_m1 & ")"), hora_sec_ap_nt_m1, hora_first_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", comentario3_ap_nt_m1, key_entry_ap_nt_m1, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_mst, num_part, nombre_particion_ap_nt_m1, codigo_SIA_ap_nt_m1, nombre_evento_ap_nt_m1, CStr(descrip_ap_nt_m1 & " - (" & id_usuario_ap_nt_m1 & ")"), hora_sec_ap_nt_m1, hora_first_ap_nt_m1, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", comentario3_ap_nt_m1, key_entry_ap_nt_m1, Nothing})
                    End If
                    varios_apertura(cuenta_mst, num_part, hora_sec_ap_nt_m1, hora_first_ap_nt_m1)
                    Dim arr_notify_ap_nt_m1 As String() = {cuenta_mst, hora_sec_ap_nt_m1, hora_first_ap_nt_m1, codigo_SIA_ap_nt_m1, nombre_evento_ap_nt_m1, nombre_particion_ap_nt_m1, CStr(descrip_ap_nt_m1 & " - (" & id_usuario_ap_nt_m1 & ")"), num_part, id_usuario_ap_nt_m1, "", "", comentario_extra_pass_ap_nt_m1(0), comentario_extra_pass_ap_nt_m1(1), comentario_extra_pass_ap_nt_m1(2), Nothing}
                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(arr_notify_ap_nt_m1)
                End If

            Catch ex As Exception
                ' Failures in the fallback writes are logged with a distinct tag. Control then
                ' reaches the label and the normal close.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.1 - AperturaNT - Fuera Apert " & cuenta_mst & " - " & hora_sec_ap_nt_m1 & " num_part: " & num_part & " codigo: " & nombre_particion_ap_nt_m1 & " particion:" & hora_first_ap_nt_m1 & " descrip: " & descrip_ap_nt_m1)
            End Try
' Shared exit for the GoTo from the user loop and for the normal fall-through from the fallback
' block.
salir_while_apert_m1:
            rs_ap_nt_m1.Close()
        Catch ex As Exception
            Err.Clear()
            ' Handles failures outside the inner Try blocks, such as opening the query or the
            ' zone-name comparison. The recordset is closed only if its State shows it open, and
            ' its Filter is reset before closing. This also covers a failure in the normal Close
            ' above, which arrives here with the recordset possibly still open.
            If Not rs_ap_nt_m1 Is Nothing Then
                If (rs_ap_nt_m1.State > 0) Then
                    rs_ap_nt_m1.Filter = ""
                    rs_ap_nt_m1.Close()
                End If
                rs_ap_nt_m1 = Nothing
            End If
            ' Logged without an inner tag, which separates setup and close failures from the two
            ' inner handlers.
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - AperturaNT - " & cuenta_mst & " - " & hora_sec_ap_nt_m1 & " num_part: " & num_part & " codigo: " & nombre_particion_ap_nt_m1 & " particion:" & hora_first_ap_nt_m1 & " descrip: " & descrip_ap_nt_m1)
        End Try
    End Sub
End Module
