' Records one opening event for an account partition by choosing one of three cases: fuera_apert
' returns True, otherwise pasada_apert returns True, otherwise the event's own text is used. For
' the chosen case it writes a history entry through hist_dat_id, calls varios_apertura, and starts
' a background thread running verifica_group_sms_mail_notify with a message array that carries the
' same texts. It first tries to credit the opening to a row of the usuarios table, read through
' ADODB on the shared connection dbs. When no row is credited, a second block records the event
' with the event description as the user text. The fixed texts follow the shared idioma value.
Imports ADODB

Partial Module Module2_6
    ''' <summary>
    ''' The input array needs at least 15 items: account, partition number, SIA code, user code,
    ''' hora_apertura, pasada value, description, name, hora_res, est, a second SIA code, priority,
    ''' particion, group and zone id. These reads happen before any Try, so a shorter array throws
    ''' to the caller.
    ''' </summary>
    Private Sub apertura_NT(array_apertura_m6_nt_m6_m6 As Object())

        Dim cuenta_m6_nt_m6 As Object = array_apertura_m6_nt_m6_m6(0)
        Dim num_particion_m6_nt_m6 As Object = array_apertura_m6_nt_m6_m6(1)
        Dim codigo_SIA_ap_nt_m6 As Object = array_apertura_m6_nt_m6_m6(2)
        Dim cod_usuario_ap_nt_m6 As Object = array_apertura_m6_nt_m6_m6(3)
        Dim hora_apertura_m6_nt_m6 As Object = array_apertura_m6_nt_m6_m6(4)

        Dim pasada_apert_m6_nt As Object = array_apertura_m6_nt_m6_m6(5)
        Dim descripcion_apert_m6_nt_m6 As Object = array_apertura_m6_nt_m6_m6(6)
        Dim nombre_apert_m6_nt_m6 As Object = array_apertura_m6_nt_m6_m6(7)
        Dim hora_res_apert_nt_m6 As Object = array_apertura_m6_nt_m6_m6(8)
        Dim est_apert_nt_m6 As Object = array_apertura_m6_nt_m6_m6(9)

        Dim codigo_SIA_nt_apert_m6 = array_apertura_m6_nt_m6_m6(10)
        Dim prioridad_apert_nt_m6 = array_apertura_m6_nt_m6_m6(11)

        Dim particion_m6_nt_m6 = array_apertura_m6_nt_m6_m6(12)

        Dim grupo_m6_nt_m6 = array_apertura_m6_nt_m6_m6(13)

        Dim id_zona_apert_nt_m6 = array_apertura_m6_nt_m6_m6(14)

        ' The recordset is created before the outer Try so that its Catch can test it and close it
        ' if the failure happened after Open.
        Dim rs_apert_m6_NT As Recordset = New Recordset
        Dim registrado_ap_nt_m6 As Boolean = False
        ' The bound 3 gives four slots, and only the first three are set to empty strings. Those
        ' three fill fixed positions near the end of every message array built below.
        Dim suspension_ap_m6_nt(3) As String
        suspension_ap_m6_nt(0) = ""
        suspension_ap_m6_nt(1) = ""
        suspension_ap_m6_nt(2) = ""


        Try

            ' A missing or non-numeric user code falls back to the zone id. For example, a user
            ' code of "" and a zone id of 5 make the code 5, while "007" has Val 7 and is kept.
            If Val(cod_usuario_ap_nt_m6) = 0 And id_zona_apert_nt_m6 > 0 Then
                cod_usuario_ap_nt_m6 = id_zona_apert_nt_m6
            End If

            ' Doubling single quotes keeps the values inside the SQL string literals, and
            ' appending "" turns Nothing into an empty string. The query reads every usuarios row
            ' for this account and partition.
            rs_apert_m6_NT.Open("select * from usuarios where cuenta_mst = '" & Replace(cuenta_m6_nt_m6 & "", "'", "''") & "' and num_part = '" & Replace(num_particion_m6_nt_m6 & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            Try
                ' Len of Nothing is 0, so a missing group still takes the user-matching path. A
                ' group such as "ABC" skips straight to the second block.
                If Len(grupo_m6_nt_m6) < 3 Then
                    ' When verifica_evento returns False, no row is read and control falls through
                    ' to the second block.
                    If verifica_evento(codigo_SIA_ap_nt_m6, hora_apertura_m6_nt_m6) = True Then
                        ' Rows are tried in the order the recordset returns them. The first row
                        ' for which us_zn1_id returns True handles the event, and no other row is
                        ' tested.
                        Do While rs_apert_m6_NT.EOF <> True
                            ' The usr column is converted to Integer. A non-numeric value throws,
                            ' the Catch below logs it, and because nothing has been recorded yet
                            ' the second block then records the event.
                            If us_zn1_id(CType(rs_apert_m6_NT("usr").Value.ToString(), Integer), cod_usuario_ap_nt_m6) = True Then


                                Dim existe_m6 As Boolean

                                ' fuera_apert is tested first, so pasada_apert is called only when
                                ' fuera_apert returns False. The two cases never both apply to one
                                ' event.
                                existe_m6 = fuera_apert(cuenta_m6_nt_m6, num_particion_m6_nt_m6)

                                If existe_m6 = True Then

                                    If idioma = "English" Then

                                        ' The user text is the matched row's nombre followed by
                                        ' the user code in brackets, for example "Ana - (5)". The
                                        ' time and date come from the current local clock,
                                        ' formatted as HH:mm:ss and dd/MM/yyyy.
                                        hist_dat_id({cuenta_m6_nt_m6, num_particion_m6_nt_m6, codigo_SIA_ap_nt_m6, "OPENING AFTER HOURS", "2", CType(rs_apert_m6_NT("nombre").Value.ToString(), String) & " - (" & cod_usuario_ap_nt_m6 & ")", nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", prioridad_apert_nt_m6, particion_m6_nt_m6, Nothing})

                                    Else
                                        hist_dat_id({cuenta_m6_nt_m6, num_particion_m6_nt_m6, codigo_SIA_ap_nt_m6, "APERTURA FUERA DE HORARIO", "2", CType(rs_apert_m6_NT("nombre").Value.ToString(), String) & " - (" & cod_usuario_ap_nt_m6 & ")", nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", prioridad_apert_nt_m6, particion_m6_nt_m6, Nothing})

                                    End If
                                    ' The flag is set straight after the history write and before
                                    ' varios_apertura and the thread start. If either of those
                                    ' throws, the Catch sees the flag and jumps past the second
                                    ' block, so the event is not written to history twice.
                                    registrado_ap_nt_m6 = True

                                    Call varios_apertura(cuenta_m6_nt_m6, num_particion_m6_nt_m6, nombre_apert_m6_nt_m6, hora_res_apert_nt_m6)

                                    If idioma = "English" Then
                                        Dim arr_asunto_sms_whats_ap As String() = {cuenta_m6_nt_m6, nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, "OPENING AFTER HOURS", "2", codigo_SIA_ap_nt_m6, CType(rs_apert_m6_NT("nombre").Value.ToString(), String) & " - (" & cod_usuario_ap_nt_m6 & ")", num_particion_m6_nt_m6, cod_usuario_ap_nt_m6, "", "", suspension_ap_m6_nt(0), suspension_ap_m6_nt(1), suspension_ap_m6_nt(2), Nothing}
                                        ' The thread is stored in the shared thread_sms_whats
                                        ' field, which replaces any earlier reference. It receives
                                        ' the array as its start parameter, and this method does
                                        ' not wait for it.
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(arr_asunto_sms_whats_ap)

                                    Else
                                        Dim arr_asunto_sms_whats_ap As String() = {cuenta_m6_nt_m6, nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, "APERTURA FUERA DE HORARIO", "2", codigo_SIA_ap_nt_m6, CType(rs_apert_m6_NT("nombre").Value.ToString(), String) & " - (" & cod_usuario_ap_nt_m6 & ")", num_particion_m6_nt_m6, cod_usuario_ap_nt_m6, "", "", suspension_ap_m6_nt(0), suspension_ap_m6_nt(1), suspension_ap_m6_nt(2), Nothing}
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(arr_asunto_sms_whats_ap)
                                    End If
                                Else

                                    ' pasada_apert is reached only when fuera_apert returned False
                                    ' for this account and partition.
                                    Dim pasada_apert_bl As Boolean = pasada_apert(cuenta_m6_nt_m6, num_particion_m6_nt_m6)

                                    If pasada_apert_bl = True Then


                                        If idioma = "English" Then
                                            ' In this case the fifth history field is the pasada
                                            ' value from the input array, not the fixed "2" used
                                            ' in the after-hours case.
                                            hist_dat_id({cuenta_m6_nt_m6, num_particion_m6_nt_m6, codigo_SIA_ap_nt_m6, "OPENING HOURS LAST", pasada_apert_m6_nt, CType(rs_apert_m6_NT("nombre").Value.ToString(), String) & " - (" & cod_usuario_ap_nt_m6 & ")", nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", prioridad_apert_nt_m6, particion_m6_nt_m6, Nothing})

                                        Else
                                            hist_dat_id({cuenta_m6_nt_m6, num_particion_m6_nt_m6, codigo_SIA_ap_nt_m6, "APERTURA PASADA DE HORARIO", pasada_apert_m6_nt, CType(rs_apert_m6_NT("nombre").Value.ToString(), String) & " - (" & cod_usuario_ap_nt_m6 & ")", nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", prioridad_apert_nt_m6, particion_m6_nt_m6, Nothing})

                                        End If
                                        registrado_ap_nt_m6 = True


                                        Call varios_apertura(cuenta_m6_nt_m6, num_particion_m6_nt_m6, nombre_apert_m6_nt_m6, hora_res_apert_nt_m6)

                                        If idioma = "English" Then
                                            Dim arr_asunto_sms_whats_ap As String() = {cuenta_m6_nt_m6, nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, "OPENING HOURS LAST", pasada_apert_m6_nt, codigo_SIA_ap_nt_m6, CType(rs_apert_m6_NT("nombre").Value.ToString(), String) & " - (" & cod_usuario_ap_nt_m6 & ")", num_particion_m6_nt_m6, cod_usuario_ap_nt_m6, "", "", suspension_ap_m6_nt(0), suspension_ap_m6_nt(1), suspension_ap_m6_nt(2), Nothing}
                                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(arr_asunto_sms_whats_ap)

                                        Else
                                            Dim arr_asunto_sms_whats_ap As String() = {cuenta_m6_nt_m6, nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, "APERTURA PASADA DE HORARIO", pasada_apert_m6_nt, codigo_SIA_ap_nt_m6, CType(rs_apert_m6_NT("nombre").Value.ToString(), String) & " - (" & cod_usuario_ap_nt_m6 & ")", num_particion_m6_nt_m6, cod_usuario_ap_nt_m6, "", "", suspension_ap_m6_nt(0), suspension_ap_m6_nt(1), suspension_ap_m6_nt(2), Nothing}
                                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(arr_asunto_sms_whats_ap)
                                        End If
                                    Else

                                        If idioma = "English" Then
                                            ' With neither check True, the event text is
                                            ' hora_apertura_m6_nt_m6 exactly as received. The
                                            ' language choice changes only the dispatch text.
                                            hist_dat_id({cuenta_m6_nt_m6, num_particion_m6_nt_m6, codigo_SIA_ap_nt_m6, hora_apertura_m6_nt_m6, pasada_apert_m6_nt, CType(rs_apert_m6_NT("nombre").Value.ToString(), String) & " - (" & cod_usuario_ap_nt_m6 & ")", nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", prioridad_apert_nt_m6, particion_m6_nt_m6, Nothing})
                                        Else
                                            hist_dat_id({cuenta_m6_nt_m6, num_particion_m6_nt_m6, codigo_SIA_ap_nt_m6, hora_apertura_m6_nt_m6, pasada_apert_m6_nt, CType(rs_apert_m6_NT("nombre").Value.ToString(), String) & " - (" & cod_usuario_ap_nt_m6 & ")", nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", prioridad_apert_nt_m6, particion_m6_nt_m6, Nothing})
                                        End If
                                        registrado_ap_nt_m6 = True

                                        Call varios_apertura(cuenta_m6_nt_m6, num_particion_m6_nt_m6, nombre_apert_m6_nt_m6, hora_res_apert_nt_m6)


                                        ' No fixed wording is involved here, so one message array
                                        ' serves both languages.
                                        Dim arr_asunto_sms_whats_ap As String() = {cuenta_m6_nt_m6, nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, hora_apertura_m6_nt_m6, pasada_apert_m6_nt, codigo_SIA_ap_nt_m6, CType(rs_apert_m6_NT("nombre").Value.ToString(), String) & " - (" & cod_usuario_ap_nt_m6 & ")", num_particion_m6_nt_m6, cod_usuario_ap_nt_m6, "", "", suspension_ap_m6_nt(0), suspension_ap_m6_nt(1), suspension_ap_m6_nt(2), Nothing}
                                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(arr_asunto_sms_whats_ap)


                                    End If


                                End If

                                ' The jump leaves the loop and also skips the second block, so the
                                ' event is recorded only once with the matched user's name.
                                GoTo cierre_rs
                            Else
                                ' Non-matching rows are stepped past. If the loop reaches EOF
                                ' without a match, control continues to the second block.
                                rs_apert_m6_NT.MoveNext()
                            End If
                        Loop
                    End If

                End If
            Catch ex As Exception
                ' The exception is only logged, so processing goes on to the second block unless
                ' the history entry was already written.
                Err.Clear()
                ' The log line names the first block and carries the account, name, partition
                ' number and SIA code. This lets it be told apart from the second block's log.
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - AperturaNT - codigo_SIA_ap_nt_m6 - " & cuenta_m6_nt_m6 & " - " & nombre_apert_m6_nt_m6 & " num_part: " & num_particion_m6_nt_m6 & " codigo: " & codigo_SIA_ap_nt_m6 & " particion:" & hora_res_apert_nt_m6 & " descrip: " & descripcion_apert_m6_nt_m6)
                ' After the history entry exists, the second block must not run again, so control
                ' jumps straight to closing the recordset.
                If registrado_ap_nt_m6 Then GoTo cierre_rs

            End Try

            ' This block runs whenever the first did not jump to cierre_rs: no user row matched,
            ' the group has 3 or more characters, verifica_evento returned False, or the first
            ' block threw before the history entry was written. It repeats the same three cases,
            ' but the user text is the event description rather than the usuarios name.
            Try

                Dim existe_m6 As Boolean

                ' These are the same three cases, tested in the same order as in the first block.
                ' No flag is kept here because nothing after this block writes history.
                existe_m6 = fuera_apert(cuenta_m6_nt_m6, num_particion_m6_nt_m6)

                If existe_m6 = True Then

                    If idioma = "English" Then

                        hist_dat_id({cuenta_m6_nt_m6, num_particion_m6_nt_m6, codigo_SIA_ap_nt_m6, "OPENING AFTER HOURS", "2", descripcion_apert_m6_nt_m6 & " - (" & cod_usuario_ap_nt_m6 & ")", nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", prioridad_apert_nt_m6, particion_m6_nt_m6, Nothing})

                    Else
                        hist_dat_id({cuenta_m6_nt_m6, num_particion_m6_nt_m6, codigo_SIA_ap_nt_m6, "APERTURA FUERA DE HORARIO", "2", descripcion_apert_m6_nt_m6 & " - (" & cod_usuario_ap_nt_m6 & ")", nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", prioridad_apert_nt_m6, particion_m6_nt_m6, Nothing})

                    End If

                    ' varios_apertura follows the history write in every case, with the same four
                    ' arguments used in the first block.
                    Call varios_apertura(cuenta_m6_nt_m6, num_particion_m6_nt_m6, nombre_apert_m6_nt_m6, hora_res_apert_nt_m6)

                    If idioma = "English" Then
                        Dim arr_asunto_sms_whats_ap As String() = {cuenta_m6_nt_m6, nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, "OPENING AFTER HOURS", "2", codigo_SIA_ap_nt_m6, descripcion_apert_m6_nt_m6 & " - (" & cod_usuario_ap_nt_m6 & ")", num_particion_m6_nt_m6, cod_usuario_ap_nt_m6, "", "", suspension_ap_m6_nt(0), suspension_ap_m6_nt(1), suspension_ap_m6_nt(2), Nothing}
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(arr_asunto_sms_whats_ap)

                    Else
                        Dim arr_asunto_sms_whats_ap As String() = {cuenta_m6_nt_m6, nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, "APERTURA FUERA DE HORARIO", "2", codigo_SIA_ap_nt_m6, descripcion_apert_m6_nt_m6 & " - (" & cod_usuario_ap_nt_m6 & ")", num_particion_m6_nt_m6, cod_usuario_ap_nt_m6, "", "", suspension_ap_m6_nt(0), suspension_ap_m6_nt(1), suspension_ap_m6_nt(2), Nothing}
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(arr_asunto_sms_whats_ap)
                    End If


                Else

                    ' This is reached only when fuera_apert returned False, exactly as in the
                    ' first block.
                    Dim pasada_apert_bl As Boolean = pasada_apert(cuenta_m6_nt_m6, num_particion_m6_nt_m6)

                    If pasada_apert_bl = True Then


                        If idioma = "English" Then
                            hist_dat_id({cuenta_m6_nt_m6, num_particion_m6_nt_m6, codigo_SIA_ap_nt_m6, "OPENING HOURS LAST", pasada_apert_m6_nt, descripcion_apert_m6_nt_m6 & " - (" & cod_usuario_ap_nt_m6 & ")", nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", prioridad_apert_nt_m6, particion_m6_nt_m6, Nothing})

                        Else
                            hist_dat_id({cuenta_m6_nt_m6, num_particion_m6_nt_m6, codigo_SIA_ap_nt_m6, "APERTURA PASADA DE HORARIO", pasada_apert_m6_nt, descripcion_apert_m6_nt_m6 & " - (" & cod_usuario_ap_nt_m6 & ")", nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", prioridad_apert_nt_m6, particion_m6_nt_m6, Nothing})

                        End If

                        Call varios_apertura(cuenta_m6_nt_m6, num_particion_m6_nt_m6, nombre_apert_m6_nt_m6, hora_res_apert_nt_m6)

                        If idioma = "English" Then
                            Dim arr_asunto_sms_whats_ap As String() = {cuenta_m6_nt_m6, nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, "OPENING HOURS LAST", pasada_apert_m6_nt, codigo_SIA_ap_nt_m6, descripcion_apert_m6_nt_m6 & " - (" & cod_usuario_ap_nt_m6 & ")", num_particion_m6_nt_m6, cod_usuario_ap_nt_m6, "", "", suspension_ap_m6_nt(0), suspension_ap_m6_nt(1), suspension_ap_m6_nt(2), Nothing}
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(arr_asunto_sms_whats_ap)

                        Else
                            Dim arr_asunto_sms_whats_ap As String() = {cuenta_m6_nt_m6, nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, "APERTURA PASADA DE HORARIO", pasada_apert_m6_nt, codigo_SIA_ap_nt_m6, descripcion_apert_m6_nt_m6 & " - (" & cod_usuario_ap_nt_m6 & ")", num_particion_m6_nt_m6, cod_usuario_ap_nt_m6, "", "", suspension_ap_m6_nt(0), suspension_ap_m6_nt(1), suspension_ap_m6_nt(2), Nothing}
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(arr_asunto_sms_whats_ap)
                        End If
                    Else


                        If idioma = "English" Then
                            ' The event text is again hora_apertura_m6_nt_m6 as received, and the
                            ' user text is built from the description.
                            hist_dat_id({cuenta_m6_nt_m6, num_particion_m6_nt_m6, codigo_SIA_ap_nt_m6, hora_apertura_m6_nt_m6, pasada_apert_m6_nt, descripcion_apert_m6_nt_m6 & " - (" & cod_usuario_ap_nt_m6 & ")", nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", prioridad_apert_nt_m6, particion_m6_nt_m6, Nothing})
                        Else
                            hist_dat_id({cuenta_m6_nt_m6, num_particion_m6_nt_m6, codigo_SIA_ap_nt_m6, hora_apertura_m6_nt_m6, pasada_apert_m6_nt, descripcion_apert_m6_nt_m6 & " - (" & cod_usuario_ap_nt_m6 & ")", nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", prioridad_apert_nt_m6, particion_m6_nt_m6, Nothing})
                        End If

                        Call varios_apertura(cuenta_m6_nt_m6, num_particion_m6_nt_m6, nombre_apert_m6_nt_m6, hora_res_apert_nt_m6)


                        ' This message is shared by both languages, as in the first block's third
                        ' case.
                        Dim arr_asunto_sms_whats_ap As String() = {cuenta_m6_nt_m6, nombre_apert_m6_nt_m6, hora_res_apert_nt_m6, hora_apertura_m6_nt_m6, pasada_apert_m6_nt, codigo_SIA_ap_nt_m6, descripcion_apert_m6_nt_m6 & " - (" & cod_usuario_ap_nt_m6 & ")", num_particion_m6_nt_m6, cod_usuario_ap_nt_m6, "", "", suspension_ap_m6_nt(0), suspension_ap_m6_nt(1), suspension_ap_m6_nt(2), Nothing}
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(arr_asunto_sms_whats_ap)

                    End If


                End If
            Catch ex As Exception
                Err.Clear()
                ' The error is only logged, and execution then reaches cierre_rs, so the recordset
                ' is still closed after a failure in this block.
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - AperturaNT - Fuera Apert " & cuenta_m6_nt_m6 & " - " & nombre_apert_m6_nt_m6 & " num_part: " & num_particion_m6_nt_m6 & " codigo: " & codigo_SIA_ap_nt_m6 & " particion:" & hora_res_apert_nt_m6 & " descrip: " & descripcion_apert_m6_nt_m6)

            End Try

cierre_rs:
            ' This is the normal exit for every path that did not throw outside the two inner
            ' blocks, including the jump from the first block.
            rs_apert_m6_NT.Close()

        Catch ex As Exception
            Err.Clear()

            ' Open or Close can fail, so the State check closes the recordset only if it is still
            ' open. Clearing Filter before closing resets any filter on it.
            If rs_apert_m6_NT IsNot Nothing Then
                If rs_apert_m6_NT.State > 0 Then
                    rs_apert_m6_NT.Filter = ""
                    rs_apert_m6_NT.Close()
                End If

                rs_apert_m6_NT = Nothing
            End If

            ' Failures outside the inner blocks, such as the Open query or the closing at
            ' cierre_rs, are logged here with the same context fields. They are not raised to the
            ' caller.
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - AperturaNT - " & cuenta_m6_nt_m6 & " - " & nombre_apert_m6_nt_m6 & " num_part: " & num_particion_m6_nt_m6 & " codigo: " & codigo_SIA_ap_nt_m6 & " particion:" & hora_res_apert_nt_m6 & " descrip: " & descripcion_apert_m6_nt_m6)

        End Try

    End Sub


End Module
