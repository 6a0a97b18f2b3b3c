Imports System.Threading
Imports ADODB
Partial Module Module2
    ''' <summary>
    ''' Handles one opening event in two passes. The first pass looks up the account's users for the
    ''' reporting partition and tries to match the user the panel reported. If no user matches, or
    ''' the first pass is skipped or fails, the second pass uses the event's own description
    ''' instead. Either pass writes one history entry and starts one notification thread. Both
    ''' passes pick the outcome in the same order: after-hours first, then late, then normal.
    ''' </summary>
    Friend Sub apertura_NT(array_apertura_m0_nt_m0_m0 As Object())
        ' The caller packs fifteen positional values, and nothing here checks them by name, so the
        ' index order below must match how the array was built.
        Dim cta_m As Object = array_apertura_m0_nt_m0_m0(0)
        Dim part As Object = array_apertura_m0_nt_m0_m0(1)
        Dim codigo_SIA_ap_nt_m0 As Object = array_apertura_m0_nt_m0_m0(2)
        Dim usuario_nt_m0 As Object = array_apertura_m0_nt_m0_m0(3)
        Dim codigo_contacto_ap_m0 As Object = array_apertura_m0_nt_m0_m0(4)
        Dim fecha_ap_nt_m0 As Object = array_apertura_m0_nt_m0_m0(5)
        Dim descrip_ap_nt_m0 As Object = array_apertura_m0_nt_m0_m0(6)
        Dim partition_ap_nt_m0 As Object = array_apertura_m0_nt_m0_m0(7)
        Dim hora_act_ap_m0 As Object = array_apertura_m0_nt_m0_m0(8)
        Dim fecha_act_ap_m0 As Object = array_apertura_m0_nt_m0_m0(9)
        Dim reply_m0_m0 As Object = array_apertura_m0_nt_m0_m0(10)
        Dim address_m0_m0 As Object = array_apertura_m0_nt_m0_m0(11)
        Dim port_m0_m0 As Object = array_apertura_m0_nt_m0_m0(12)
        Dim tipo_ap_nt_m0 As Object = array_apertura_m0_nt_m0_m0(13)
        Dim conta_ev_m0 As Object = array_apertura_m0_nt_m0_m0(14)
        Dim rs2 As New Recordset
        Dim hist_usuario_m0 As Boolean = False
        ' Four slots are allocated, but only the first three are set to empty strings and passed
        ' to the notifier; the fourth stays Nothing.
        Dim notify(3) As String
        notify(0) = ""
        notify(1) = ""
        notify(2) = ""
        Try
            ' Val returns 0 for "0", for an empty value and for text that does not start with a
            ' digit. So a user of "0" with conta_ev_m0 of 5 becomes 5. A positive conta_ev_m0
            ' replaces the user only when the panel gave no usable number, and And evaluates both
            ' comparisons.
            If Val(usuario_nt_m0) = 0 And conta_ev_m0 > 0 Then usuario_nt_m0 = conta_ev_m0
            ' Single quotes in the account and partition are doubled before they go into the SQL
            ' literals, so O'Neil becomes O''Neil. The read-only recordset stays open until
            ' cierre_rs or the outer handler closes it.
            rs2.Open("select * from usuarios where cuenta_mst = '" & Replace(CStr(cta_m), "'", "''") & "' and num_part = '" & Replace(CStr(part), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Try
                ' With AndAlso, verifica_evento is not called when tipo_ap_nt_m0 has three or more
                ' characters. In that case, or when verifica_evento returns False, the loop is
                ' skipped and control falls to the description-based block below.
                If Len(tipo_ap_nt_m0) < 3 AndAlso verifica_evento(codigo_SIA_ap_nt_m0, codigo_contacto_ap_m0) Then
                    Do Until rs2.EOF
                        ' Only the first row that us_zn1_id accepts for this user is used; the
                        ' GoTo below stops the loop from examining any later row.
                        If us_zn1_id(rs2.Fields("usr").Value.ToString, usuario_nt_m0) Then
                            ' fuera_apert is tested before pasada_apert, so an opening that
                            ' satisfies both is recorded only as after-hours.
                            If fuera_apert(cta_m, part) Then
                                If idioma = "English" Then
                                    ' For after-hours openings, the fifth slot carries the
                                    ' constant "2" instead of fecha_ap_nt_m0. The name slot joins
                                    ' nombre with the reported user, giving "nombre - (5)". The
                                    ' ninth and tenth slots hold the current local time and date
                                    ' as HH:mm:ss and dd/MM/yyyy, so 9:05:07 pm becomes 21:05:07.
                                    ' Converting to UTC and back to local leaves the local clock
                                    ' value unchanged.
                                    hist_dat_id_m0(New String() {cta_m, part, codigo_SIA_ap_nt_m0, "OPENING AFTER HOURS", "2", rs2.Fields("nombre").Value.ToString & " - (" & usuario_nt_m0 & ")", partition_ap_nt_m0, hora_act_ap_m0, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", address_m0_m0, port_m0_m0, Nothing})
                                Else
                                    hist_dat_id_m0(New String() {cta_m, part, codigo_SIA_ap_nt_m0, "APERTURA FUERA DE HORARIO", "2", rs2.Fields("nombre").Value.ToString & " - (" & usuario_nt_m0 & ")", partition_ap_nt_m0, hora_act_ap_m0, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", address_m0_m0, port_m0_m0, Nothing})
                                End If
                                ' varios_apertura runs on this thread, after the history write and
                                ' before the notification thread starts.
                                hist_usuario_m0 = True
                                varios_apertura(cta_m, part, partition_ap_nt_m0, hora_act_ap_m0)
                                If idioma = "English" Then
                                    ' The notification runs on a new thread started with a single
                                    ' object argument, so this method does not wait for the SMS,
                                    ' WhatsApp or e-mail sending. thread_sms_whats is a shared
                                    ' field that every call overwrites, so it refers only to the
                                    ' thread started most recently.
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    ' The notifier's array uses a different order from the history
                                    ' array: account, partition, hora_act, label, date or "2", SIA
                                    ' code, name, num_part, user, two empty strings, the three
                                    ' notify slots and a trailing Nothing.
                                    thread_sms_whats.Start((New String() {cta_m, partition_ap_nt_m0, hora_act_ap_m0, "OPENING AFTER HOURS", "2", codigo_SIA_ap_nt_m0, rs2.Fields("nombre").Value.ToString & " - (" & usuario_nt_m0 & ")", part, usuario_nt_m0, "", "", notify(0), notify(1), notify(2), Nothing}))

                                Else
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start((New String() {cta_m, partition_ap_nt_m0, hora_act_ap_m0, "APERTURA FUERA DE HORARIO", "2", codigo_SIA_ap_nt_m0, rs2.Fields("nombre").Value.ToString & " - (" & usuario_nt_m0 & ")", part, usuario_nt_m0, "", "", notify(0), notify(1), notify(2), Nothing}))

                                End If
                                'verifica envio sms / whats 47
                            ElseIf pasada_apert(cta_m, part) Then
                                If idioma = "English" Then
                                    ' Late openings keep the reported fecha_ap_nt_m0 in the fifth
                                    ' slot, unlike the after-hours case, which puts "2" there.
                                    hist_dat_id_m0(New String() {cta_m, part, codigo_SIA_ap_nt_m0, "OPENING HOURS LAST", fecha_ap_nt_m0, rs2.Fields("nombre").Value.ToString & " - (" & usuario_nt_m0 & ")", partition_ap_nt_m0, hora_act_ap_m0, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", address_m0_m0, port_m0_m0, Nothing})
                                Else
                                    hist_dat_id_m0(New String() {cta_m, part, codigo_SIA_ap_nt_m0, "APERTURA PASADA DE HORARIO", fecha_ap_nt_m0, rs2.Fields("nombre").Value.ToString & " - (" & usuario_nt_m0 & ")", partition_ap_nt_m0, hora_act_ap_m0, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", address_m0_m0, port_m0_m0, Nothing})
                                End If
                                hist_usuario_m0 = True
                                varios_apertura(cta_m, part, partition_ap_nt_m0, hora_act_ap_m0)
                                If idioma = "English" Then
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start((New String() {cta_m, partition_ap_nt_m0, hora_act_ap_m0, "OPENING HOURS LAST", fecha_ap_nt_m0, codigo_SIA_ap_nt_m0, rs2.Fields("nombre").Value.ToString & " - (" & usuario_nt_m0 & ")", part, usuario_nt_m0, "", "", notify(0), notify(1), notify(2), Nothing}))

                                Else
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start((New String() {cta_m, partition_ap_nt_m0, hora_act_ap_m0, "APERTURA PASADA DE HORARIO", fecha_ap_nt_m0, codigo_SIA_ap_nt_m0, rs2.Fields("nombre").Value.ToString & " - (" & usuario_nt_m0 & ")", part, usuario_nt_m0, "", "", notify(0), notify(1), notify(2), Nothing}))

                                End If

                                'verifica envio sms / whats 48
                            Else
                                If idioma = "English" Then
                                    ' The normal case has no fixed label; codigo_contacto_ap_m0
                                    ' fills the label slot in both languages.
                                    hist_dat_id_m0(New String() {cta_m, part, codigo_SIA_ap_nt_m0, codigo_contacto_ap_m0, fecha_ap_nt_m0, rs2.Fields("nombre").Value.ToString & " - (" & usuario_nt_m0 & ")", partition_ap_nt_m0, hora_act_ap_m0, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", address_m0_m0, port_m0_m0, Nothing})
                                Else
                                    hist_dat_id_m0(New String() {cta_m, part, codigo_SIA_ap_nt_m0, codigo_contacto_ap_m0, fecha_ap_nt_m0, rs2.Fields("nombre").Value.ToString & " - (" & usuario_nt_m0 & ")", partition_ap_nt_m0, hora_act_ap_m0, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", address_m0_m0, port_m0_m0, Nothing})
                                End If
                                hist_usuario_m0 = True
                                varios_apertura(cta_m, part, partition_ap_nt_m0, hora_act_ap_m0)
                                'verifica envio sms / whats 49
                                thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                ' The normal case sends the same notifier array whatever idioma
                                ' is, because its label comes from the event rather than from a
                                ' language-specific constant.
                                thread_sms_whats.Start((New String() {cta_m, partition_ap_nt_m0, hora_act_ap_m0, codigo_contacto_ap_m0, fecha_ap_nt_m0, codigo_SIA_ap_nt_m0, rs2.Fields("nombre").Value.ToString & " - (" & usuario_nt_m0 & ")", part, usuario_nt_m0, "", "", notify(0), notify(1), notify(2), Nothing}))

                            End If
                            ' Jumping to cierre_rs skips the description-based block, so a matched
                            ' user produces exactly one history entry and one notification.
                            GoTo cierre_rs
                        End If
                        ' Rows whose user does not match are passed over. If the recordset ends
                        ' without a match, the loop exits and execution continues into the next
                        ' block.
                        rs2.MoveNext()
                    Loop
                End If

            Catch ex As Exception
                ' Errors from the matching pass are logged and swallowed; unless a history entry
                ' was already written, the description-based pass below still runs. Err.Clear
                ' resets the legacy Err object alongside the .NET exception.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - AperturaNT - codigo_SIA_ap_nt_m0 - " & cta_m & " - " & partition_ap_nt_m0 & " num_part: " & part & " codigo: " & codigo_SIA_ap_nt_m0 & " particion:" & hora_act_ap_m0 & " descrip: " & descrip_ap_nt_m0)
                If hist_usuario_m0 Then GoTo cierre_rs
            End Try

            ' Reached when the user pass was skipped, found no match or threw before writing its
            ' history entry. It repeats the same three-way classification, but puts
            ' descrip_ap_nt_m0 where the user's nombre went.
            Try

                ' fuera_apert and pasada_apert are called again here with the same arguments
                ' instead of reusing the results from the first pass.
                If fuera_apert(cta_m, part) Then
                    If idioma = "English" Then
                        ' The slot layout matches the matched-user entry, and only the name slot
                        ' differs: a description of "Front door" with user 5 becomes "Front door -
                        ' (5)".
                        hist_dat_id_m0(New String() {cta_m, part, codigo_SIA_ap_nt_m0, "OPENING AFTER HOURS", "2", descrip_ap_nt_m0 & " - (" & usuario_nt_m0 & ")", partition_ap_nt_m0, hora_act_ap_m0, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", address_m0_m0, port_m0_m0, Nothing})
                    Else
                        hist_dat_id_m0(New String() {cta_m, part, codigo_SIA_ap_nt_m0, "APERTURA FUERA DE HORARIO", "2", descrip_ap_nt_m0 & " - (" & usuario_nt_m0 & ")", partition_ap_nt_m0, hora_act_ap_m0, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", address_m0_m0, port_m0_m0, Nothing})
                    End If
                    varios_apertura(cta_m, part, partition_ap_nt_m0, hora_act_ap_m0)
                    If idioma = "English" Then
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        ' Like the matched case, this starts a separate thread and overwrites
                        ' thread_sms_whats, so a repeated event replaces the field's reference
                        ' without waiting on the earlier thread.
                        thread_sms_whats.Start((New String() {cta_m, partition_ap_nt_m0, hora_act_ap_m0, "OPENING AFTER HOURS", "2", codigo_SIA_ap_nt_m0, descrip_ap_nt_m0 & " - (" & usuario_nt_m0 & ")", part, usuario_nt_m0, "", "", notify(0), notify(1), notify(2), Nothing}))

                    Else
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start((New String() {cta_m, partition_ap_nt_m0, hora_act_ap_m0, "APERTURA FUERA DE HORARIO", "2", codigo_SIA_ap_nt_m0, descrip_ap_nt_m0 & " - (" & usuario_nt_m0 & ")", part, usuario_nt_m0, "", "", notify(0), notify(1), notify(2), Nothing}))

                    End If
                    'verifica envio sms / whats 50
                ElseIf pasada_apert(cta_m, part) Then
                    If idioma = "English" Then
                        ' The late outcome again keeps fecha_ap_nt_m0 in the fifth slot, while the
                        ' after-hours outcome above uses "2".
                        hist_dat_id_m0(New String() {cta_m, part, codigo_SIA_ap_nt_m0, "OPENING HOURS LAST", fecha_ap_nt_m0, descrip_ap_nt_m0 & " - (" & usuario_nt_m0 & ")", partition_ap_nt_m0, hora_act_ap_m0, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", address_m0_m0, port_m0_m0, Nothing})
                    Else
                        hist_dat_id_m0(New String() {cta_m, part, codigo_SIA_ap_nt_m0, "APERTURA PASADA DE HORARIO", fecha_ap_nt_m0, descrip_ap_nt_m0 & " - (" & usuario_nt_m0 & ")", partition_ap_nt_m0, hora_act_ap_m0, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", address_m0_m0, port_m0_m0, Nothing})
                    End If
                    varios_apertura(cta_m, part, partition_ap_nt_m0, hora_act_ap_m0)
                    If idioma = "English" Then
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start((New String() {cta_m, partition_ap_nt_m0, hora_act_ap_m0, "OPENING HOURS LAST", fecha_ap_nt_m0, codigo_SIA_ap_nt_m0, descrip_ap_nt_m0 & " - (" & usuario_nt_m0 & ")", part, usuario_nt_m0, "", "", notify(0), notify(1), notify(2), Nothing}))

                    Else
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start((New String() {cta_m, partition_ap_nt_m0, hora_act_ap_m0, "APERTURA PASADA DE HORARIO", fecha_ap_nt_m0, codigo_SIA_ap_nt_m0, descrip_ap_nt_m0 & " - (" & usuario_nt_m0 & ")", part, usuario_nt_m0, "", "", notify(0), notify(1), notify(2), Nothing}))

                    End If
                    'verifica envio sms / whats 51
                Else
                    If idioma = "English" Then
                        ' codigo_contacto_ap_m0 again fills the label slot, so the stored label is
                        ' whatever the event carried.
                        hist_dat_id_m0(New String() {cta_m, part, codigo_SIA_ap_nt_m0, codigo_contacto_ap_m0, fecha_ap_nt_m0, descrip_ap_nt_m0 & " - (" & usuario_nt_m0 & ")", partition_ap_nt_m0, hora_act_ap_m0, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", address_m0_m0, port_m0_m0, Nothing})
                    Else
                        hist_dat_id_m0(New String() {cta_m, part, codigo_SIA_ap_nt_m0, codigo_contacto_ap_m0, fecha_ap_nt_m0, descrip_ap_nt_m0 & " - (" & usuario_nt_m0 & ")", partition_ap_nt_m0, hora_act_ap_m0, Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", address_m0_m0, port_m0_m0, Nothing})
                    End If
                    varios_apertura(cta_m, part, partition_ap_nt_m0, hora_act_ap_m0)
                    'verifica envio sms / whats 52
                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                    ' As in the matched case, the normal outcome builds one notifier array for
                    ' both languages.
                    thread_sms_whats.Start((New String() {cta_m, partition_ap_nt_m0, hora_act_ap_m0, codigo_contacto_ap_m0, fecha_ap_nt_m0, codigo_SIA_ap_nt_m0, descrip_ap_nt_m0 & " - (" & usuario_nt_m0 & ")", part, usuario_nt_m0, "", "", notify(0), notify(1), notify(2), Nothing}))

                End If
            Catch ex As Exception
                Err.Clear()
                ' This log text carries the same identifying fields as the other handlers, with
                ' "Fuera Apert" marking failures in the description-based pass.
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - AperturaNT - Fuera Apert " & cta_m & " - " & partition_ap_nt_m0 & " num_part: " & part & " codigo: " & codigo_SIA_ap_nt_m0 & " particion:" & hora_act_ap_m0 & " descrip: " & descrip_ap_nt_m0)
            End Try

' Both the matched-user GoTo and the end of the description-based pass arrive here, so on these
' paths the recordset is closed once.
cierre_rs:
            rs2.Close()
        Catch ex As Exception
            ' Catches failures outside the two inner blocks, chiefly rs2.Open and the Close at
            ' cierre_rs. The recordset is closed only when State is non-zero, and its filter is
            ' cleared first.
            Err.Clear()
            If Not rs2 Is Nothing Then
                If rs2.State > 0 Then
                    rs2.Filter = ""
                    rs2.Close()
                End If
                ' The reference is dropped after closing, and the handler then only logs, so
                ' nothing later in this call touches rs2.
                rs2 = Nothing
            End If
            ' The log entry records the account, partition, num_part, SIA code, hora_act and
            ' description, so a failed event can be traced.
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - AperturaNT - " & cta_m & " - " & partition_ap_nt_m0 & " num_part: " & part & " codigo: " & codigo_SIA_ap_nt_m0 & " particion:" & hora_act_ap_m0 & " descrip: " & descrip_ap_nt_m0)
        End Try
    End Sub

End Module
