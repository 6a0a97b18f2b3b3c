Partial Module Module2_3

    ''' <summary>
    ''' Handles one closing event. It records the closing in the history, runs the closing routines
    ''' and starts a notification thread, all once, by one of two paths. The first path uses the
    ''' account user matched to the event, and only when the zone check and verifica_evento allow
    ''' it. Otherwise a fallback path runs that labels the entry with codigo_mat. The array is read
    ''' positionally from index 0 to 13, so callers must keep that order.
    ''' </summary>
    Friend Sub cierre_NT(ByVal array_cierre_NT_m3 As Object())

        Dim usuarios As ADODB.Recordset = New ADODB.Recordset
        Dim codigo_SIA_CI_NT_m3 = array_cierre_NT_m3(0)
        Dim num_part = array_cierre_NT_m3(1)
        Dim codigo = array_cierre_NT_m3(2)
        Dim usuario_historia = array_cierre_NT_m3(3)
        Dim num_linea = array_cierre_NT_m3(4)
        Dim causa = array_cierre_NT_m3(5)
        Dim codigo_mat = array_cierre_NT_m3(6)
        Dim descrip = array_cierre_NT_m3(7)
        Dim particion = array_cierre_NT_m3(8)
        Dim SIA_cuenta_usuario_CI_NT_m3 = array_cierre_NT_m3(9)
        Dim add = array_cierre_NT_m3(10)
        Dim tipo_de_evento = array_cierre_NT_m3(11)
        Dim zone_id = array_cierre_NT_m3(12)
        Dim n_usuario = array_cierre_NT_m3(13)

        Dim array_miembros As String()
        Dim array_notifica As String()
        ' ReDim (3) creates four slots, but only 0 to 2 are set. They stay empty strings and are
        ' forwarded unchanged as message type, image type and e-mail setting in slots 11 to 13 of
        ' array_miembros.
        ReDim array_notifica(3)
        array_notifica(0) = ""
        array_notifica(1) = ""
        array_notifica(2) = ""

        Try

            ' Val returns 0 for an empty or non-numeric value, so a history user of "" or "0" with
            ' n_usuario 7 becomes 7. The replacement value then appears in the history text and in
            ' the notification data.
            If Val(usuario_historia) = 0 And n_usuario > 0 Then usuario_historia = n_usuario

            ' Single quotes are doubled before being concatenated into the SQL, so a value like
            ' O'Neil stays inside its literal. A read-only cursor is enough for reading the user
            ' rows.
            usuarios.Open("select * from usuarios where cuenta_mst = '" & Replace(codigo_SIA_CI_NT_m3 & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try

                ' Only zone identifiers shorter than three characters try the per-user path. For
                ' example, "12" enters it and "123" goes straight to the fallback below. An empty
                ' or Nothing zone_id has length 0 and also enters.
                If Len(zone_id) < 3 Then

                    If verifica_evento(codigo, num_linea) Then

                        Do While Not usuarios.EOF

                            ' Only the first row whose usr matches the history user is used. The
                            ' GoTo at the end of this block stops the loop after it.
                            If us_zn1_id(usuarios("usr").Value.ToString, usuario_historia) Then

                                Try

                                    ' When pasada_cierre is true, the fourth history argument is
                                    ' the fixed past-closing label. Otherwise it is num_linea. The
                                    ' language setting only changes the label and the dispatch
                                    ' text.
                                    If pasada_cierre(codigo_SIA_CI_NT_m3, num_part) Then
                                        If idioma = "English" Then
                                            ' Time and date strings come from the local clock as
                                            ' HH:mm:ss and dd/MM/yyyy. The user entry combines the
                                            ' row's nombre with the history user in parentheses.
                                            hist_dat_id(codigo_SIA_CI_NT_m3, num_part, codigo, "CLOSING TIME PAST", causa, usuarios("nombre").Value.ToString & " - (" & usuario_historia & ")", descrip, particion, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add, tipo_de_evento, Nothing)
                                        Else
                                            hist_dat_id(codigo_SIA_CI_NT_m3, num_part, codigo, "CIERRE PASADO DE HORARIO", causa, usuarios("nombre").Value.ToString & " - (" & usuario_historia & ")", descrip, particion, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add, tipo_de_evento, Nothing)
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id(codigo_SIA_CI_NT_m3, num_part, codigo, num_linea, causa, usuarios("nombre").Value.ToString & " - (" & usuario_historia & ")", descrip, particion, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add, tipo_de_evento, Nothing)
                                        Else
                                            hist_dat_id(codigo_SIA_CI_NT_m3, num_part, codigo, num_linea, causa, usuarios("nombre").Value.ToString & " - (" & usuario_historia & ")", descrip, particion, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add, tipo_de_evento, Nothing)
                                        End If
                                    End If

                                Catch ex As Exception
                                    ' A failed history write is logged with the event keys, and
                                    ' processing continues, so the closing routines and
                                    ' notifications still run.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 -  Pasada Cierre  - codigo_SIA_CI_NT_m3 -  " & codigo_SIA_CI_NT_m3 & " - " & descrip & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & codigo_mat)
                                End Try

                                Try
                                    ' Runs whether or not the history write above succeeded,
                                    ' because it has its own error handler.
                                    varios_cierre(codigo_SIA_CI_NT_m3, num_part, descrip, particion)
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 -  Varios Cierre  - codigo_SIA_CI_NT_m3 -  " & codigo_SIA_CI_NT_m3 & " - " & descrip & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & codigo_mat)
                                End Try

                                ' ReDim (14) gives fifteen slots. Slot 14 is never set and stays
                                ' Nothing, and slots 9 and 10 are passed as empty strings.
                                ReDim array_miembros(14)
                                array_miembros(0) = codigo_SIA_CI_NT_m3
                                array_miembros(1) = descrip
                                array_miembros(2) = particion
                                array_miembros(3) = num_linea
                                array_miembros(4) = causa
                                array_miembros(5) = codigo
                                array_miembros(6) = usuarios("nombre").Value.ToString & " - (" & usuario_historia & ")"
                                array_miembros(7) = num_part
                                array_miembros(8) = usuario_historia
                                array_miembros(9) = ""
                                array_miembros(10) = ""
                                array_miembros(11) = array_notifica(0) 'tipo_mensaje
                                array_miembros(12) = array_notifica(1) 'tipo_img
                                array_miembros(13) = array_notifica(2) 'establece_email

                                ' thread_sms_whats is replaced on every call, so it only refers to
                                ' the most recent notification thread. The array is handed to
                                ' verifica_group_sms_mail_notify as its start parameter, and the
                                ' notification runs without this method waiting for it.
                                thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(array_miembros)

                                ' Skips the fallback path so the history entry, closing routines
                                ' and notification are not repeated for this event.
                                GoTo cerrar_usuarios

                            End If

                            usuarios.MoveNext()

                        Loop

                    End If

                End If

            Catch ex As Exception
                ' Any exception in the per-user section is logged and then falls through to the
                ' fallback path below, just as when no user matched.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.3 -  CierreNT - codigo_SIA_CI_NT_m3 -  " & codigo_SIA_CI_NT_m3 & " - " & descrip & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & codigo_mat)
            End Try

            ' Fallback path. It is reached when the zone is three or more characters,
            ' verifica_evento is false, no row matches, or the section above threw. It repeats the
            ' same steps, but labels the entry with codigo_mat instead of a user name.
            Try

                If pasada_cierre(codigo_SIA_CI_NT_m3, num_part) Then
                    If idioma = "English" Then
                        hist_dat_id(codigo_SIA_CI_NT_m3, num_part, codigo, "CLOSING TIME PAST", causa, codigo_mat & " - (" & usuario_historia & ")", descrip, particion, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add, tipo_de_evento, Nothing)
                    Else
                        hist_dat_id(codigo_SIA_CI_NT_m3, num_part, codigo, "CIERRE PASADO DE HORARIO", causa, codigo_mat & " - (" & usuario_historia & ")", descrip, particion, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add, tipo_de_evento, Nothing)
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id(codigo_SIA_CI_NT_m3, num_part, codigo, num_linea, causa, codigo_mat & " - (" & usuario_historia & ")", descrip, particion, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", add, tipo_de_evento, Nothing)
                    Else
                        hist_dat_id(codigo_SIA_CI_NT_m3, num_part, codigo, num_linea, causa, codigo_mat & " - (" & usuario_historia & ")", descrip, particion, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", add, tipo_de_evento, Nothing)
                    End If
                End If

            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.3 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m3 -  " & codigo_SIA_CI_NT_m3 & " - " & descrip & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & codigo_mat)
            End Try

            Try
                varios_cierre(codigo_SIA_CI_NT_m3, num_part, descrip, particion)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.3 -  Varios Cierre 2 - codigo_SIA_CI_NT_m3 -  " & codigo_SIA_CI_NT_m3 & " - " & descrip & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & codigo_mat)
            End Try

            ' Same layout as the per-user array, except slot 6 holds codigo_mat with the history
            ' user. The notifier therefore receives an identical structure from either path.
            ReDim array_miembros(14)
            array_miembros(0) = codigo_SIA_CI_NT_m3
            array_miembros(1) = descrip
            array_miembros(2) = particion
            array_miembros(3) = num_linea
            array_miembros(4) = causa
            array_miembros(5) = codigo
            array_miembros(6) = codigo_mat & " - (" & usuario_historia & ")"
            array_miembros(7) = num_part
            array_miembros(8) = usuario_historia
            array_miembros(9) = ""
            array_miembros(10) = ""
            array_miembros(11) = array_notifica(0) 'tipo_mensaje
            array_miembros(12) = array_notifica(1) 'tipo_img
            array_miembros(13) = array_notifica(2) 'establece_email

            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_miembros)

' Both paths end here. The per-user path arrives by GoTo, and the fallback arrives by falling
' through.
cerrar_usuarios:
            usuarios.Close()

        Catch ex As Exception
            ' The outer handler catches failures in opening the query, building the fallback array
            ' or starting the thread. It closes the recordset only if its State is non-zero,
            ' meaning open, clears any filter first, and drops the reference before logging.
            Err.Clear()
            If Not usuarios Is Nothing Then
                If usuarios.State > 0 Then
                    usuarios.Filter = ""
                    usuarios.Close()
                End If
                usuarios = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - codigo_SIA_CI_NT_m3 -  " & codigo_SIA_CI_NT_m3 & " - " & descrip & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & codigo_mat)
        End Try

    End Sub

End Module
