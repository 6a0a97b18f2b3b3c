Partial Module Module2_8
    ''' <summary>
    ''' Handles an alarm panel's closing event from fourteen positional values, filling in the user
    ''' from particiones_array when the event carries none. If zn1 is short and verifica_evento
    ''' accepts the event, it looks up the account's user whose id matches; on a match it records
    ''' the history with that user's name, runs varios_cierre, starts the notification thread and
    ''' jumps to the close. Otherwise the same three steps run with zona as the label. pasada_cierre
    ''' picks the late-closing description, idioma picks English or Spanish text, and each step logs
    ''' its own errors so later steps still run.
    ''' </summary>
    Friend Sub cierre_NT(ByVal array_cierre_NT_m8 As Object())
        Dim cuenta_SIA = array_cierre_NT_m8(0)
        Dim num_part = array_cierre_NT_m8(1)
        Dim codigo_SIA = array_cierre_NT_m8(2)
        Dim usuario = array_cierre_NT_m8(3)
        Dim descrip = array_cierre_NT_m8(4)
        Dim particion = array_cierre_NT_m8(5)
        Dim zona = array_cierre_NT_m8(6)
        Dim descrip_corta = array_cierre_NT_m8(7)
        Dim particiones = array_cierre_NT_m8(8)
        Dim particiones_is = array_cierre_NT_m8(9)
        Dim add = array_cierre_NT_m8(10)
        Dim dialer = array_cierre_NT_m8(11)
        Dim zn1 = array_cierre_NT_m8(12)
        Dim particiones_array = array_cierre_NT_m8(13)
        Dim Tabla4 As New ADODB.Recordset
        ' Four slots, of which only the first three are filled; they always go to the notification
        ' array as empty strings.
        Dim msg_arr(3) As String
        msg_arr(0) = ""
        msg_arr(1) = ""
        msg_arr(2) = ""
        Try
            ' A missing or non-numeric user (Val gives 0) is replaced by particiones_array when
            ' that is positive. For example, usuario "" with particiones_array 5 makes usuario 5,
            ' and that number then appears in the "(5)" label.
            If Val(usuario) = 0 And particiones_array > 0 Then
                usuario = particiones_array
            End If
            ' Loads every usuarios row for this account and partition, with single quotes doubled
            ' so the values stay inside the SQL literals. If the open fails, control goes to the
            ' outer Catch, so nothing is recorded or notified.
            Tabla4.Open("select * from usuarios where cuenta_mst = '" & Replace(cuenta_SIA & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Try
                ' The per-user lookup only runs when zn1 has fewer than three characters. A zn1 of
                ' "123" skips straight to the zona-labelled path below.
                If Len(zn1) < 3 Then
                    'verifica que corresponda el evento del id
                    If verifica_evento(codigo_SIA, descrip) Then
                        ' Rows are scanned in order and the first row that us_zn1_id accepts wins.
                        ' If the scan reaches EOF without a match, the code falls through to the
                        ' zona-labelled path.
                        Do While Tabla4.EOF = False
                            If us_zn1_id(CType(Tabla4.Fields("usr").Value, Object).ToString(), usuario) Then
                                'verifica_pasada
                                Try
                                    ' When pasada_cierre reports a late closing, a fixed
                                    ' late-closing text replaces descrip as the event description.
                                    ' Otherwise descrip is kept. In both cases the name column is
                                    ' the user's nombre plus "(usuario)", and time and date are
                                    ' written as separate local-time strings.
                                    If pasada_cierre(cuenta_SIA, num_part) Then
                                        If idioma = "English" Then
                                            hist_dat_id_m8(New String() {cuenta_SIA, num_part, codigo_SIA, "CLOSING TIME PAST", particion,
                                                CType(Tabla4.Fields("nombre").Value, Object).ToString() & " - (" & usuario & ")", descrip_corta, particiones,
                                                Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"),
                                                Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"),
                                                "Automatic Dispatch System - No Procedure Selected Event",
                                                 add, dialer, Nothing})
                                        Else
                                            hist_dat_id_m8(New String() {cuenta_SIA, num_part, codigo_SIA, "CIERRE PASADO DE HORARIO", particion,
                                                CType(Tabla4.Fields("nombre").Value, Object).ToString() & " - (" & usuario & ")", descrip_corta, particiones,
                                                Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"),
                                                Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"),
                                                "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado",
                                                 add, dialer, Nothing})
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id_m8(New String() {cuenta_SIA, num_part, codigo_SIA, descrip, particion,
                                                CType(Tabla4.Fields("nombre").Value, Object).ToString() & " - (" & usuario & ")", descrip_corta, particiones,
                                                Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"),
                                                Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"),
                                                "Automatic Dispatch System - No Procedure Selected Event",
                                                 add, dialer, Nothing})
                                        Else
                                            hist_dat_id_m8(New String() {cuenta_SIA, num_part, codigo_SIA, descrip, particion,
                                                CType(Tabla4.Fields("nombre").Value, Object).ToString() & " - (" & usuario & ")", descrip_corta, particiones,
                                                Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"),
                                                Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"),
                                                "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado",
                                                 add, dialer, Nothing})
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' A history failure is only logged, so varios_cierre and the
                                    ' notifications below still run for this event.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 -  Pasada Cierre  - codigo_SIA_CI_NT_m8 -  " & cuenta_SIA & " - " & descrip_corta &
                               " num_part: " & num_part & " codigo: " & codigo_SIA & " particion:" & particiones & " descrip: " & zona)
                                End Try
                                Try
                                    ' Runs the closing follow-ups after the history write. A
                                    ' failure here is also only logged and does not block the
                                    ' notification.
                                    varios_cierre(cuenta_SIA, num_part, descrip_corta, particiones)
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 -  Varios Cierre  - codigo_SIA_CI_NT_m8 -  " & cuenta_SIA & " - " & descrip_corta &
                                " num_part: " & num_part & " codigo: " & codigo_SIA & " particion:" & particiones & " descrip: " & zona)
                                End Try
                                ' Fifteen slots, indices 0 to 14. Slots 9 and 10 are empty, 11 to
                                ' 13 are the empty msg_arr entries, and slot 14 stays Nothing.
                                ' Slot 6 carries the same name label written to the history.
                                Dim array_whats(14) As String
                                array_whats(0) = cuenta_SIA
                                array_whats(1) = descrip_corta
                                array_whats(2) = particiones
                                array_whats(3) = descrip
                                array_whats(4) = particion
                                array_whats(5) = codigo_SIA
                                array_whats(6) = CType(Tabla4.Fields("nombre").Value, Object).ToString() & " - (" & usuario & ")"
                                array_whats(7) = num_part
                                array_whats(8) = usuario
                                array_whats(9) = ""
                                array_whats(10) = ""
                                array_whats(11) = msg_arr(0)
                                array_whats(12) = msg_arr(1)
                                array_whats(13) = msg_arr(2)
                                ' thread_sms_whats is overwritten on every call. The started
                                ' thread runs on its own, so this method never waits for the SMS,
                                ' mail or messaging work.
                                thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(array_whats)
                                ' Skips the zona-labelled path so a matched user gets exactly one
                                ' history record, one varios_cierre call and one notification.
                                GoTo fin_cierre
                            End If
                            Tabla4.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' An exception anywhere in the lookup is logged and execution continues into the
                ' zona-labelled path below, so the event is still recorded and notified.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 -  CierreNT - codigo_SIA_CI_NT_m8 -  " & cuenta_SIA & " - " & descrip_corta & " num_part: " & num_part & " codigo: " & codigo_SIA & " particion:" & particiones & " descrip: " & zona)
            End Try
            Try
                ' This path is reached when zn1 is too long, verifica_evento rejects the event, no
                ' user row matches, or the lookup threw. It mirrors the matched path but labels
                ' the event with zona and the user number, e.g. "Zona 3 - (5)".
                If pasada_cierre(cuenta_SIA, num_part) Then
                    If idioma = "English" Then
                        hist_dat_id_m8(New String() {cuenta_SIA, num_part, codigo_SIA, "CLOSING TIME PAST", particion,
                            zona & " - (" & usuario & ")", descrip_corta, particiones,
                            Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"),
                            Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"),
                            "Automatic Dispatch System - No Procedure Selected Event",
                             add, dialer, Nothing})
                    Else
                        hist_dat_id_m8(New String() {cuenta_SIA, num_part, codigo_SIA, "CIERRE PASADO DE HORARIO", particion,
                            zona & " - (" & usuario & ")", descrip_corta, particiones,
                            Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"),
                            Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"),
                            "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado",
                             add, dialer, Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id_m8(New String() {cuenta_SIA, num_part, codigo_SIA, descrip, particion,
                            zona & " - (" & usuario & ")", descrip_corta, particiones,
                            Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"),
                            Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"),
                            "Automatic Dispatch System - No Procedure Selected Event",
                             add, dialer, Nothing})
                    Else
                        hist_dat_id_m8(New String() {cuenta_SIA, num_part, codigo_SIA, descrip, particion,
                            zona & " - (" & usuario & ")", descrip_corta, particiones,
                            Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"),
                            Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"),
                            "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado",
                             add, dialer, Nothing})
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m8 -  " & cuenta_SIA & " - " & descrip_corta &
                               " num_part: " & num_part & " codigo: " & codigo_SIA & " particion:" & particiones & " descrip: " & zona)
            End Try
            Try
                ' Same follow-ups as the matched path, with the failure likewise only logged.
                varios_cierre(cuenta_SIA, num_part, descrip_corta, particiones)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 -  Varios Cierre 2 - codigo_SIA_CI_NT_m8 -  " & cuenta_SIA & " - " & descrip_corta &
                                " num_part: " & num_part & " codigo: " & codigo_SIA & " particion:" & particiones & " descrip: " & zona)
            End Try
            ' Built like the matched-path array, but slot 6 uses the zona label.
            Dim array_whats_0(14) As String
            array_whats_0(0) = cuenta_SIA
            array_whats_0(1) = descrip_corta
            array_whats_0(2) = particiones
            array_whats_0(3) = descrip
            array_whats_0(4) = particion
            array_whats_0(5) = codigo_SIA
            array_whats_0(6) = zona & " - (" & usuario & ")"
            array_whats_0(7) = num_part
            array_whats_0(8) = usuario
            array_whats_0(9) = ""
            array_whats_0(10) = ""
            array_whats_0(11) = msg_arr(0)
            array_whats_0(12) = msg_arr(1)
            array_whats_0(13) = msg_arr(2)
            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_whats_0)
' Both the matched path (via GoTo) and the fallback path end here to close the recordset.
fin_cierre:
            Tabla4.Close()
        Catch ex As Exception
            Err.Clear()
            ' Tabla4 is only closed when its State is non-zero, meaning the recordset is open. A
            ' failed Open leaves it closed, so Close is not called on it; the variable is then
            ' released.
            If Not Tabla4 Is Nothing Then
                If Tabla4.State > 0 Then
                    Tabla4.Filter = ""
                    Tabla4.Close()
                End If
                Tabla4 = Nothing
            End If
            ' The log entry carries the account, short description, partition, code and zona so
            ' the failed event can be identified.
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - codigo_SIA_CI_NT_m8 -  " & cuenta_SIA & " - " & descrip_corta &
                                " num_part: " & num_part & " codigo: " & codigo_SIA & " particion:" & particiones & " descrip: " & zona)
        End Try
    End Sub
End Module
