Partial Module Module2_2
    ''' <summary>
    ''' Records one site opening in the event history and starts its notification thread, taking
    ''' fifteen positional values from the incoming array. When the additional description is short
    ''' and verifica_evento accepts the code, it walks the users of the account and partition. For
    ''' the first user that us_zn1_id ties to the zone, it writes the event with that user's name,
    ''' calls varios_apertura, starts verifica_group_sms_mail_notify on a new thread and jumps
    ''' straight to closing the recordset. Otherwise a second block does the same with name_evento
    ''' as the description. In both blocks fuera_apert is tested before pasada_apert, and idioma
    ''' picks English or Spanish text.
    ''' </summary>
    Friend Sub apertura_NT(ByVal array_apertura_m2_nt_m2_m2 As Object())
        Dim cuenta As Object = array_apertura_m2_nt_m2_m2(0)
        Dim num_part As Object = array_apertura_m2_nt_m2_m2(1)
        Dim codigo As Object = array_apertura_m2_nt_m2_m2(2)
        Dim zona As Object = array_apertura_m2_nt_m2_m2(3)
        Dim hora_inicio As Object = array_apertura_m2_nt_m2_m2(4)
        Dim hora_fin As Object = array_apertura_m2_nt_m2_m2(5)
        Dim name_evento As Object = array_apertura_m2_nt_m2_m2(6)
        Dim particion As Object = array_apertura_m2_nt_m2_m2(7)
        Dim nck As Object = array_apertura_m2_nt_m2_m2(8)
        Dim ckn As Object = array_apertura_m2_nt_m2_m2(9)
        Dim cn As Object = array_apertura_m2_nt_m2_m2(10)
        Dim add_eve As Object = array_apertura_m2_nt_m2_m2(11)
        Dim and_op As Object = array_apertura_m2_nt_m2_m2(12)
        Dim dsc_adic_nck As Object = array_apertura_m2_nt_m2_m2(13)
        Dim zona_nck As Object = array_apertura_m2_nt_m2_m2(14)
        Dim rs_nt As New ADODB.Recordset()
        Dim registrado_ap_nt_m2 As Boolean = False
        ' The array has four slots (0 to 3), but only 0 to 2 are set and passed on, so every
        ' notification payload built here carries three empty strings from it.
        Dim nuevo_evento_apertura(3) As String

        nuevo_evento_apertura(0) = ""
        nuevo_evento_apertura(1) = ""
        nuevo_evento_apertura(2) = ""


        Try

            ' Uses the alarm's own zone when the event carries none: zona "0" with zona_nck 5
            ' gives zona 5. And does not short-circuit, so zona_nck is compared even when zona is
            ' non-zero.
            If Val(zona) = 0 And zona_nck > 0 Then
                zona = zona_nck
            End If


            ' Single quotes in the account and partition are doubled so each value stays inside
            ' its literal, e.g. O'Hara becomes O''Hara. Both blocks below share this recordset, and
            ' it is closed at cierre_rs.
            rs_nt.Open("select * from usuarios where cuenta_mst = '" & Replace(cuenta & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)


            ' An exception in the per-user path is logged by its handler, and unless a user's
            ' history record was already written, execution then continues into the fallback
            ' block below as if no user had matched.
            Try

                ' Only a description shorter than three characters, including an empty one, leads
                ' to the per-user lookup. Longer descriptions go straight to the name_evento
                ' fallback.
                If Len(dsc_adic_nck) < 3 Then

                    If verifica_evento(codigo, hora_inicio) Then

                        ' If the account has no users, or none of them matches the zone, the loop
                        ' ends at EOF and control falls through to the fallback block.
                        Do While Not rs_nt.EOF
                            ' The first user tied to the zone wins. Later rows are never examined
                            ' because of the jump at the end of this branch.
                            If us_zn1_id(rs_nt.Fields("usr").Value.ToString, zona) Then
                                ' After-hours is tested first and late second, so an opening that
                                ' satisfies both is recorded as after-hours only.
                                If fuera_apert(cuenta, num_part) Then

                                    If idioma = "English" Then
                                        ' Here the fourth history field holds the label and the
                                        ' fifth holds the constant "2". The late case puts
                                        ' hora_fin in the fifth field, and the normal case puts
                                        ' hora_inicio and hora_fin in the fourth and fifth. Time
                                        ' and date are read from the local clock when the row is
                                        ' written, e.g. 14:05:09 in HH:mm:ss.
                                        hist_dat_id(New String() {cuenta, num_part, codigo, _
                                            "OPENING AFTER HOURS", "2", rs_nt.Fields("nombre").Value.ToString & " - (" & zona & ")", particion, nck, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add_eve, and_op, Nothing})

                                    Else
                                        hist_dat_id(New String() {cuenta, num_part, codigo, _
                                            "APERTURA FUERA DE HORARIO", "2", rs_nt.Fields("nombre").Value.ToString & " - (" & zona & ")", particion, nck, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add_eve, and_op, Nothing})
                                    End If
                                    registrado_ap_nt_m2 = True


                                    ' In every branch of both blocks, this runs after the history
                                    ' row is written and before the notification thread starts.
                                    varios_apertura(cuenta, num_part, particion, nck)

                                    If idioma = "English" Then
                                        ' thread_sms_whats is a shared field that each call
                                        ' overwrites. The thread is not joined, so this method
                                        ' returns while the notification may still be running. The
                                        ' integer 2 becomes the string "2" when it is placed in
                                        ' the String array.
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta, particion, nck, "OPENING AFTER HOURS", 2, codigo, rs_nt.Fields("nombre").Value.ToString & " - (" & zona & ")", num_part, zona, "", "", nuevo_evento_apertura(0), nuevo_evento_apertura(1), nuevo_evento_apertura(2), Nothing})
                                    Else
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta, particion, nck, "APERTURA FUERA DE HORARIO", 2, codigo, rs_nt.Fields("nombre").Value.ToString & " - (" & zona & ")", num_part, zona, "", "", nuevo_evento_apertura(0), nuevo_evento_apertura(1), nuevo_evento_apertura(2), Nothing})
                                    End If
                                ElseIf pasada_apert(cuenta, num_part) Then
                                    ' Follows the same sequence as the after-hours branch, but the
                                    ' label marks a late opening and hora_fin takes the place of
                                    ' the constant 2.
                                    If idioma = "English" Then
                                        hist_dat_id(New String() {cuenta, num_part, codigo, _
                                            "OPENING HOURS LAST", hora_fin, rs_nt.Fields("nombre").Value.ToString & " - (" & zona & ")", particion, nck, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add_eve, and_op, Nothing})
                                    Else
                                        hist_dat_id(New String() {cuenta, num_part, codigo, _
                                            "APERTURA PASADA DE HORARIO", hora_fin, rs_nt.Fields("nombre").Value.ToString & " - (" & zona & ")", particion, nck, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add_eve, and_op, Nothing})
                                    End If
                                    registrado_ap_nt_m2 = True

                                    varios_apertura(cuenta, num_part, particion, nck)

                                    If idioma = "English" Then
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta, particion, nck, "OPENING HOURS LAST", hora_fin, codigo, rs_nt.Fields("nombre").Value.ToString & " - (" & zona & ")", num_part, zona, "", "", nuevo_evento_apertura(0), nuevo_evento_apertura(1), nuevo_evento_apertura(2), Nothing})
                                    Else
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta, particion, nck, "APERTURA PASADA DE HORARIO", hora_fin, codigo, rs_nt.Fields("nombre").Value.ToString & " - (" & zona & ")", num_part, zona, "", "", nuevo_evento_apertura(0), nuevo_evento_apertura(1), nuevo_evento_apertura(2), Nothing})
                                    End If
                                Else
                                    ' A normal opening has no label. hora_inicio and hora_fin fill
                                    ' the label slots, and only the trailing description text
                                    ' differs by language.
                                    If idioma = "English" Then
                                        hist_dat_id(New String() {cuenta, num_part, codigo, _
                                            hora_inicio, hora_fin, rs_nt.Fields("nombre").Value.ToString & " - (" & zona & ")", particion, nck, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add_eve, and_op, Nothing})
                                    Else
                                        hist_dat_id(New String() {cuenta, num_part, codigo, _
                                            hora_inicio, hora_fin, rs_nt.Fields("nombre").Value.ToString & " - (" & zona & ")", particion, nck, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add_eve, and_op, Nothing})
                                    End If
                                    registrado_ap_nt_m2 = True


                                    varios_apertura(cuenta, num_part, particion, nck)
                                    ' No language check is needed here because this payload
                                    ' contains no translated text.
                                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String() {cuenta, particion, nck, hora_inicio, hora_fin, codigo, rs_nt.Fields("nombre").Value.ToString & " - (" & zona & ")", num_part, zona, "", "", nuevo_evento_apertura(0), nuevo_evento_apertura(1), nuevo_evento_apertura(2), Nothing})
                                End If
                                ' Skips the fallback block, so a matched user produces exactly one
                                ' history row and one notification.
                                GoTo cierre_rs
                            End If
                            rs_nt.MoveNext()
                        Loop
                    End If
                End If

            Catch ex As Exception
                ' Err.Clear resets the legacy Err object so that no stale error number remains
                ' after the exception has been handled.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - AperturaNT - codigo_SIA_ap_nt_m2 - " & cuenta & " - " & particion & " num_part: " & num_part & " codigo: " & codigo & " particion:" & nck & " descrip: " & name_evento)
                If registrado_ap_nt_m2 Then GoTo cierre_rs

            End Try

            Try

                ' Reached when the per-user path found no matching user, was skipped by the
                ' description length or by verifica_evento, or threw before a user's history
                ' record was written. The event is then described by name_evento instead of a
                ' user's name, with the same three-way choice and the same order as above.
                If fuera_apert(cuenta, num_part) Then

                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta, num_part, codigo, _
                            "OPENING AFTER HOURS", "2", name_evento & " - (" & zona & ")", particion, nck, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add_eve, and_op, Nothing})

                    Else
                        hist_dat_id(New String() {cuenta, num_part, codigo, _
                            "APERTURA FUERA DE HORARIO", "2", name_evento & " - (" & zona & ")", particion, nck, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add_eve, and_op, Nothing})
                    End If


                    ' Keeps the same order as the per-user path: history row first, then
                    ' varios_apertura, then the notification thread.
                    varios_apertura(cuenta, num_part, particion, nck)


                    If idioma = "English" Then
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        ' Uses the same payload layout as the per-user branch, with name_evento in
                        ' place of the user's name.
                        thread_sms_whats.Start(New String() {cuenta, particion, nck, "OPENING AFTER HOURS", 2, codigo, name_evento & " - (" & zona & ")", num_part, zona, "", "", nuevo_evento_apertura(0), nuevo_evento_apertura(1), nuevo_evento_apertura(2), Nothing})
                    Else
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta, particion, nck, "APERTURA FUERA DE HORARIO", 2, codigo, name_evento & " - (" & zona & ")", num_part, zona, "", "", nuevo_evento_apertura(0), nuevo_evento_apertura(1), nuevo_evento_apertura(2), Nothing})
                    End If


                ElseIf pasada_apert(cuenta, num_part) Then
                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta, num_part, codigo, _
                            "OPENING HOURS LAST", hora_fin, name_evento & " - (" & zona & ")", particion, nck, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add_eve, and_op, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta, num_part, codigo, _
                            "APERTURA PASADA DE HORARIO", hora_fin, name_evento & " - (" & zona & ")", particion, nck, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add_eve, and_op, Nothing})
                    End If

                    varios_apertura(cuenta, num_part, particion, nck)


                    If idioma = "English" Then
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta, particion, nck, "OPENING HOURS LAST", hora_fin, codigo, name_evento & " - (" & zona & ")", num_part, zona, "", "", nuevo_evento_apertura(0), nuevo_evento_apertura(1), nuevo_evento_apertura(2), Nothing})
                    Else
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta, particion, nck, "APERTURA PASADA DE HORARIO", hora_fin, codigo, name_evento & " - (" & zona & ")", num_part, zona, "", "", nuevo_evento_apertura(0), nuevo_evento_apertura(1), nuevo_evento_apertura(2), Nothing})
                    End If

                Else
                    ' As in the per-user path, a normal opening passes hora_inicio and hora_fin
                    ' where the other cases pass a label and 2 or hora_fin.
                    If idioma = "English" Then
                        hist_dat_id(New String() {cuenta, num_part, codigo, _
                            hora_inicio, hora_fin, name_evento & " - (" & zona & ")", particion, nck, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add_eve, and_op, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta, num_part, codigo, _
                            hora_inicio, hora_fin, name_evento & " - (" & zona & ")", particion, nck, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add_eve, and_op, Nothing})
                    End If

                    varios_apertura(cuenta, num_part, particion, nck)
                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                    ' Every payload here uses the same order: account, partition, nck, label or
                    ' start time, 2 or end time, code, description with zone, num_part, zone, two
                    ' empty strings, the three nuevo_evento_apertura slots, and Nothing.
                    thread_sms_whats.Start(New String() {cuenta, particion, nck, hora_inicio, hora_fin, codigo, name_evento & " - (" & zona & ")", num_part, zona, "", "", nuevo_evento_apertura(0), nuevo_evento_apertura(1), nuevo_evento_apertura(2), Nothing})

                End If

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.2 - AperturaNT - Fuera Apert " & cuenta & " - " & particion & " num_part: " & num_part & " codigo: " & codigo & " particion:" & nck & " descrip: " & name_evento)
            End Try

cierre_rs:
            ' Reached both by the jump from the user loop and by falling out of the fallback
            ' block. If Open itself fails, control goes to the outer handler instead.
            rs_nt.Close()


        Catch ex As Exception
            Err.Clear()
            If Not rs_nt Is Nothing Then
                ' A State above zero means the recordset is still open. Clearing Filter, closing
                ' and dropping the reference leave nothing held after a failure.
                If rs_nt.State > 0 Then
                    rs_nt.Filter = ""
                    rs_nt.Close()
                End If
                rs_nt = Nothing
            End If
            ' Exceptions from the query, or from closing it, are logged here with the account,
            ' partition, num_part, code and description for tracing.
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - AperturaNT - " & cuenta & " - " & particion & " num_part: " & num_part & " codigo: " & codigo & " particion:" & nck & " descrip: " & name_evento)

        End Try

    End Sub

End Module
