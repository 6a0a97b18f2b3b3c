Imports ADODB
Partial Module Module2_3
    ''' <summary>
    ''' Handles one opening event. It first tries to pin the event on a panel user whose zone
    ''' matches. If no user matches, or that stage is skipped or fails, it handles the event at
    ''' account level using the panel description. In every path the opening is classed as after
    ''' hours, past schedule or normal, filed through temp_dat_id_m3 or hist_dat_id, and a
    ''' notification thread is started.
    ''' </summary>
    Friend Sub apertura_CID(array_apertura_m3 As Object())
        ' The caller must pass at least 16 elements in this fixed order. These reads sit outside
        ' the Try, so a shorter array throws to the caller instead of being logged here.
        Dim cuenta_ser As Object = array_apertura_m3(0)
        Dim num_part_ser As Object = array_apertura_m3(1)
        Dim codigo_ser As Object = array_apertura_m3(2)
        Dim zona_ser As Object = array_apertura_m3(3)
        Dim evento_ser As Object = array_apertura_m3(4)
        Dim prioridad_ser As Object = array_apertura_m3(5)
        Dim descrip_ser As Object = array_apertura_m3(6)
        Dim tipo_ser As Object = array_apertura_m3(7)
        Dim part_ser As Object = array_apertura_m3(8)
        Dim abrev_ser As Object = array_apertura_m3(9)
        Dim desc_codigo_ser As Object = array_apertura_m3(10)
        Dim qty As Object = array_apertura_m3(11)
        Dim qty1 As Object = array_apertura_m3(12)
        Dim qty2 As Object = array_apertura_m3(13)
        Dim qty3 As Object = array_apertura_m3(14)
        ' zona2 is only a fallback zone, used when the primary zone reads as zero.
        Dim zona2 As Object = array_apertura_m3(15)

        ' Declared before the Try so that the outer Catch can still close it if anything later
        ' fails.
        Dim rs1 As New Recordset
        Dim rsp_dsh_ex_ap As Recordset
        Dim evento_registrado As Boolean = False
        ' An upper bound of 3 gives four slots. Only the first three are set to empty strings and
        ' passed to every notification; reporte(3) stays Nothing and is never passed.
        Dim reporte(3) As String
        reporte(0) = ""
        reporte(1) = ""
        reporte(2) = ""

        Try
            ' Val reads the leading numeric part, so a zone of "", "0" or "000" counts as zero.
            ' For zona_ser "000" and zona2 5, the zone becomes 5. And does not short-circuit, so
            ' zona2 is compared even when zona_ser is non-zero.
            If Val(zona_ser) = 0 And zona2 > 0 Then
                zona_ser = zona2
            End If

            rs1 = New Recordset
            ' Loads every user row for the account and partition. Single quotes inside the values
            ' are doubled so they stay inside the SQL literals; a value 12'3 is sent as '12''3'.
            rs1.Open("select * from usuarios where cuenta_mst = '" & Replace(CStr(cuenta_ser), "'", "''") & "' and num_part = '" & Replace(CStr(num_part_ser), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Try
                ' The per-user search runs only when Len(qty3) is below 3. For a length of 3 or
                ' more, execution drops past this Try to the account-level handling.
                If Len(qty3) < 3 Then
                    ' If verifica_evento rejects the code and event pair, the user search is
                    ' skipped and the account-level handling runs instead.
                    If verifica_evento(codigo_ser, evento_ser) Then
                        ' Users are tried in recordset order. The first one that us_zn1_id accepts
                        ' for the zone is used, and later rows are never examined.
                        Do While rs1.EOF = False
                            Dim usuario_ser = rs1.Fields("usr").Value.ToString
                            If us_zn1_id(usuario_ser, zona_ser) Then
                                ' After hours is tested before past schedule, so an opening that
                                ' meets both conditions is reported only as after hours.
                                If fuera_apert(cuenta_ser, num_part_ser) Then
                                    rsp_dsh_ex_ap = New Recordset
                                    ' The lookup of the abbreviation in deshabilita_est decides
                                    ' where the event is filed, not whether it is filed.
                                    rsp_dsh_ex_ap.Open("select * from deshabilita_est where numero = '" & Replace(CStr(abrev_ser), "'", "''") & "'", dbs,
                                                         CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    ' With no matching row, the event goes to temp_dat_id_m3 with
                                    ' status "O" and qty, qty1 and qty2. With a matching row, it
                                    ' goes to hist_dat_id with an automatic-dispatch note.
                                    If rsp_dsh_ex_ap.EOF Then

                                        If idioma = "English" Then
                                            ' The after-hours case forces priority "2" whatever
                                            ' prioridad_ser holds. The label is the user name plus
                                            ' the zone, for example "<nombre> - (5)".
                                            temp_dat_id_m3(New String() {cuenta_ser, tipo_ser, part_ser, "OPENING AFTER HOURS", "2", codigo_ser & " - (" & desc_codigo_ser & ")",
                                                                        rs1.Fields("nombre").Value.ToString + " - (" & zona_ser & ")", num_part_ser, abrev_ser, "O",
                                                                        qty, qty1, qty2, "", Nothing})

                                        Else
                                            temp_dat_id_m3(New String() {cuenta_ser, tipo_ser, part_ser, "APERTURA FUERA DE HORARIO", "2", codigo_ser & " - (" & desc_codigo_ser & ")",
                                                                       rs1.Fields("nombre").Value.ToString + " - (" & zona_ser & ")", num_part_ser, abrev_ser, "O",
                                                                       qty, qty1, qty2, "", Nothing})


                                        End If
                                        evento_registrado = True
                                        ' The Boolean result is not used. The call is made only
                                        ' for what varios_apertura itself does, like the
                                        ' unconditional calls in the history branches.
                                        If varios_apertura(cuenta_ser, num_part_ser, tipo_ser, part_ser) Then
                                        End If

                                    Else
                                        If idioma = "English" Then

                                            ' Time and date come from the local clock as HH:mm:ss
                                            ' and dd/MM/yyyy. History entries carry qty1 and qty2
                                            ' but not qty.
                                            hist_dat_id(New String() {cuenta_ser, num_part_ser, codigo_ser, "OPENING AFTER HOURS", "2", rs1.Fields("nombre").Value.ToString + " - (" & zona_ser & ")", tipo_ser, part_ser, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", qty1, qty2, Nothing})

                                        Else
                                            hist_dat_id(New String() {cuenta_ser, num_part_ser, codigo_ser, "APERTURA FUERA DE HORARIO", "2", rs1.Fields("nombre").Value.ToString + " - (" & zona_ser & ")", tipo_ser, part_ser, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", qty1, qty2, Nothing})


                                        End If
                                        evento_registrado = True
                                        varios_apertura(cuenta_ser, num_part_ser, tipo_ser, part_ser)
                                    End If
                                    ' Closed on both branches before notifying, so the
                                    ' notification step does not depend on this recordset.
                                    rsp_dsh_ex_ap.Close()
                                    If idioma = "English" Then
                                        ' thread_sms_whats is shared state held outside this
                                        ' method and is replaced on every call. The thread is
                                        ' never joined, so notifications run in the background
                                        ' while this method goes on and returns. The string array
                                        ' reaches verifica_group_sms_mail_notify as its single
                                        ' Object argument.
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        ' The notification array has its own layout. The code sits
                                        ' at index 5 without its description, the zone is repeated
                                        ' at index 8, two empty strings follow, then the three
                                        ' reporte slots and a trailing Nothing.
                                        thread_sms_whats.Start(New String() {cuenta_ser, tipo_ser, part_ser, "OPENING AFTER HOURS", "2", codigo_ser, rs1.Fields("nombre").Value.ToString + " - (" & zona_ser & ")", num_part_ser, zona_ser, "", "",
                                        reporte(0), reporte(1), reporte(2), Nothing})

                                    Else
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta_ser, tipo_ser, part_ser, "APERTURA FUERA DE HORARIO", "2", codigo_ser, rs1.Fields("nombre").Value.ToString + " - (" & zona_ser & ")", num_part_ser, zona_ser, "", "",
                                       reporte(0), reporte(1), reporte(2), Nothing})

                                    End If


                                ElseIf pasada_apert(cuenta_ser, num_part_ser) Then
                                    rsp_dsh_ex_ap = New Recordset
                                    rsp_dsh_ex_ap.Open("select * from deshabilita_est where numero = '" & Replace(CStr(abrev_ser), "'", "''") & "'", dbs,
                                                        CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If rsp_dsh_ex_ap.EOF Then

                                        If idioma = "English" Then
                                            ' Only the event label changes here. The lookup,
                                            ' filing, varios_apertura call and notification mirror
                                            ' the after-hours branch.
                                            temp_dat_id_m3(New String() {cuenta_ser, tipo_ser, part_ser, "OPENING HOURS LAST", prioridad_ser, codigo_ser & " - (" & desc_codigo_ser & ")",
                                                                        rs1.Fields("nombre").Value.ToString + " - (" & zona_ser & ")", num_part_ser, abrev_ser, "O",
                                                                        qty, qty1, qty2, "", Nothing})

                                        Else
                                            temp_dat_id_m3(New String() {cuenta_ser, tipo_ser, part_ser, "APERTURA PASADA DE HORARIO", prioridad_ser, codigo_ser & " - (" & desc_codigo_ser & ")",
                                                                       rs1.Fields("nombre").Value.ToString + " - (" & zona_ser & ")", num_part_ser, abrev_ser, "O",
                                                                       qty, qty1, qty2, "", Nothing})

                                        End If

                                        evento_registrado = True
                                        If varios_apertura(cuenta_ser, num_part_ser, tipo_ser, part_ser) Then
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id(New String() {cuenta_ser, num_part_ser, codigo_ser, "OPENING HOURS LAST", prioridad_ser, rs1.Fields("nombre").Value.ToString + " - (" & zona_ser & ")", tipo_ser, part_ser, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", qty1, qty2, Nothing})

                                        Else
                                            hist_dat_id(New String() {cuenta_ser, num_part_ser, codigo_ser, "APERTURA PASADA DE HORARIO", prioridad_ser, rs1.Fields("nombre").Value.ToString + " - (" & zona_ser & ")", tipo_ser, part_ser, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", qty1, qty2, Nothing})



                                        End If
                                        evento_registrado = True
                                        varios_apertura(cuenta_ser, num_part_ser, tipo_ser, part_ser)
                                    End If
                                    rsp_dsh_ex_ap.Close()
                                    If idioma = "English" Then

                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta_ser, tipo_ser, part_ser, "OPENING HOURS LAST", "2", codigo_ser, rs1.Fields("nombre").Value.ToString + " - (" & zona_ser & ")", num_part_ser, zona_ser, "", "",
                                        reporte(0), reporte(1), reporte(2), Nothing})

                                    Else
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta_ser, tipo_ser, part_ser, "APERTURA PASADA DE HORARIO", "2", codigo_ser, rs1.Fields("nombre").Value.ToString + " - (" & zona_ser & ")", num_part_ser, zona_ser, "", "",
                                       reporte(0), reporte(1), reporte(2), Nothing})

                                    End If

                                Else
                                    ' A normal opening within schedule keeps the incoming
                                    ' evento_ser and prioridad_ser instead of a fixed label and
                                    ' priority.
                                    rsp_dsh_ex_ap = New Recordset
                                    rsp_dsh_ex_ap.Open("select * from deshabilita_est where numero = '" & Replace(CStr(abrev_ser), "'", "''") & "'", dbs,
                                                         CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If rsp_dsh_ex_ap.EOF Then
                                        ' The label and priority pass through unchanged, so the
                                        ' filing is not switched on idioma.
                                        temp_dat_id_m3(New String() {cuenta_ser, tipo_ser, part_ser, evento_ser, prioridad_ser, codigo_ser & " - (" & desc_codigo_ser & ")",
                                                                    rs1.Fields("nombre").Value.ToString + " - (" & zona_ser & ")", num_part_ser, abrev_ser, "O",
                                                                    qty, qty1, qty2, "", Nothing})
                                        evento_registrado = True
                                        If varios_apertura(cuenta_ser, num_part_ser, tipo_ser, part_ser) Then
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            ' The two language variants differ only in the text of
                                            ' the automatic-dispatch note.
                                            hist_dat_id(New String() {cuenta_ser, num_part_ser, codigo_ser, evento_ser, prioridad_ser, rs1.Fields("nombre").Value.ToString + " - (" & zona_ser & ")", tipo_ser, part_ser, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", qty1, qty2, Nothing})

                                        Else
                                            hist_dat_id(New String() {cuenta_ser, num_part_ser, codigo_ser, evento_ser, prioridad_ser, rs1.Fields("nombre").Value.ToString + " - (" & zona_ser & ")", tipo_ser, part_ser, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", qty1, qty2, Nothing})


                                        End If
                                        evento_registrado = True
                                        varios_apertura(cuenta_ser, num_part_ser, tipo_ser, part_ser)
                                    End If
                                    rsp_dsh_ex_ap.Close()
                                    ' The notification uses the same layout as the other branches,
                                    ' with evento_ser and prioridad_ser passed through.
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String() {cuenta_ser, tipo_ser, part_ser, evento_ser, prioridad_ser, codigo_ser, rs1.Fields("nombre").Value.ToString + " - (" & zona_ser & ")", num_part_ser, zona_ser, "", "",
                                        reporte(0), reporte(1), reporte(2), Nothing})
                                End If
                                ' Jumping to cierre leaves the loop and also skips the
                                ' account-level handling below. An event matched to a user is
                                ' therefore not filed again at account level.
                                GoTo cierre
                            End If
                            ' Reached only when this user's zone did not match. If the loop
                            ' reaches EOF with no match, control continues after this Try into the
                            ' account-level handling.
                            rs1.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' Clearing Err resets the legacy VB error state, and the exception text is still
                ' logged below. Unless the user's event was already filed, execution then falls
                ' through to the account-level handling, so a failure partway through the user
                ' stage can still lead to an account-level filing.
                Err.Clear()
                If Not rsp_dsh_ex_ap Is Nothing AndAlso rsp_dsh_ex_ap.State > 0 Then rsp_dsh_ex_ap.Close()
                ' The context string joins "aperturaCID 1" directly to the account, so entries
                ' read like "aperturaCID 1<account> - <type> num_part: ...". The suffix 1, 2 or 3
                ' shows which stage failed.
                errors_log(ex.Message, "Servicio Eventos - Module2.3 - aperturaCID 1" & cuenta_ser & " - " & tipo_ser & " num_part: " & num_part_ser & " codigo: " & codigo_ser & " particion:" & part_ser & " descrip: " & descrip_ser)
                If evento_registrado Then GoTo cierre
            End Try

            ' Account-level handling runs when no user was matched, or when the user stage was
            ' skipped or threw before the user's event was filed. It repeats the same
            ' classification but labels the event with descrip_ser and the zone instead of a user
            ' name.
            If fuera_apert(cuenta_ser, num_part_ser) Then
                Try
                    ' Each stage has its own Try, so a failure here is logged under "aperturaCID
                    ' 2" and execution still reaches cierre to close rs1.
                    rsp_dsh_ex_ap = New Recordset
                    rsp_dsh_ex_ap.Open("select * from deshabilita_est where numero = '" & Replace(CStr(abrev_ser), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                    If rsp_dsh_ex_ap.EOF Then
                        If idioma = "English" Then
                            ' As in the user stage, the after-hours label forces priority "2".
                            temp_dat_id_m3(New String() {cuenta_ser, tipo_ser, part_ser, "OPENING AFTER HOURS", "2", codigo_ser & " - (" & desc_codigo_ser & ")",
                                                        descrip_ser & " - (" & zona_ser & ")", num_part_ser, abrev_ser, "O", qty, qty1, qty2, "", Nothing})
                        Else
                            temp_dat_id_m3(New String() {cuenta_ser, tipo_ser, part_ser, "APERTURA FUERA DE HORARIO", "2", codigo_ser & " - (" & desc_codigo_ser & ")",
                                                       descrip_ser & " - (" & zona_ser & ")", num_part_ser, abrev_ser, "O", qty, qty1, qty2, "", Nothing})
                        End If

                        If varios_apertura(cuenta_ser, num_part_ser, tipo_ser, part_ser) Then
                        End If
                    Else
                        If idioma = "English" Then
                            hist_dat_id(New String() {cuenta_ser, num_part_ser, codigo_ser, "OPENING AFTER HOURS", "2", descrip_ser & " - (" & zona_ser & ")", tipo_ser, part_ser, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", qty1, qty2, Nothing})

                        Else
                            hist_dat_id(New String() {cuenta_ser, num_part_ser, codigo_ser, "APERTURA FUERA DE HORARIO", "2", descrip_ser & " - (" & zona_ser & ")", tipo_ser, part_ser, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", qty1, qty2, Nothing})


                        End If
                        varios_apertura(cuenta_ser, num_part_ser, tipo_ser, part_ser)
                    End If
                    rsp_dsh_ex_ap.Close()
                    ' The notification carries the panel description as its label, for example
                    ' "<descripción> - (5)".
                    If idioma = "English" Then
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta_ser, tipo_ser, part_ser, "OPENING AFTER HOURS", "2", codigo_ser, descrip_ser & " - (" & zona_ser & ")", num_part_ser, zona_ser, "", "",
                                                            reporte(0), reporte(1), reporte(2), Nothing})

                    Else
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta_ser, tipo_ser, part_ser, "APERTURA FUERA DE HORARIO", "2", codigo_ser, descrip_ser & " - (" & zona_ser & ")", num_part_ser, zona_ser, "", "",
                                                           reporte(0), reporte(1), reporte(2), Nothing})

                    End If
                Catch ex As Exception
                    Err.Clear()
                    If Not rsp_dsh_ex_ap Is Nothing AndAlso rsp_dsh_ex_ap.State > 0 Then rsp_dsh_ex_ap.Close()
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - aperturaCID 2" & cuenta_ser & " - " & tipo_ser & " num_part: " & num_part_ser & " codigo: " & codigo_ser & " particion:" & part_ser & " descrip: " & descrip_ser)
                End Try

            Else
                Try
                    ' Past schedule is checked only because fuera_apert returned False. If neither
                    ' check holds, the Else branch files the event as received.
                    If pasada_apert(cuenta_ser, num_part_ser) Then
                        rsp_dsh_ex_ap = New Recordset
                        rsp_dsh_ex_ap.Open("select * from deshabilita_est where numero = '" & Replace(CStr(abrev_ser), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rsp_dsh_ex_ap.EOF Then
                            If idioma = "English" Then
                                temp_dat_id_m3(New String() {cuenta_ser, tipo_ser, part_ser, "OPENING HOURS LAST", prioridad_ser, codigo_ser & " - (" & desc_codigo_ser & ")",
                                                            descrip_ser & " - (" & zona_ser & ")", num_part_ser, abrev_ser, "O", qty, qty1, qty2, "", Nothing})
                            Else
                                ' Unlike the after-hours case, both languages pass prioridad_ser
                                ' here.
                                temp_dat_id_m3(New String() {cuenta_ser, tipo_ser, part_ser, "APERTURA PASADA DE HORARIO", prioridad_ser, codigo_ser & " - (" & desc_codigo_ser & ")",
                                                           descrip_ser & " - (" & zona_ser & ")", num_part_ser, abrev_ser, "O", qty, qty1, qty2, "", Nothing})

                            End If

                            If varios_apertura(cuenta_ser, num_part_ser, tipo_ser, part_ser) Then
                            End If
                        Else
                            If idioma = "English" Then
                                hist_dat_id(New String() {cuenta_ser, num_part_ser, codigo_ser, "OPENING HOURS LAST", prioridad_ser, descrip_ser & " - (" & zona_ser & ")", tipo_ser, part_ser, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", qty1, qty2, Nothing})

                            Else
                                hist_dat_id(New String() {cuenta_ser, num_part_ser, codigo_ser, "APERTURA PASADA DE HORARIO", prioridad_ser, descrip_ser & " - (" & zona_ser & ")", tipo_ser, part_ser, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", qty1, qty2, Nothing})


                            End If
                            varios_apertura(cuenta_ser, num_part_ser, tipo_ser, part_ser)
                        End If
                        rsp_dsh_ex_ap.Close()
                        If idioma = "English" Then
                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {cuenta_ser, tipo_ser, part_ser, "OPENING HOURS LAST", prioridad_ser, codigo_ser, descrip_ser & " - (" & zona_ser & ")", num_part_ser, zona_ser, "", "",
                                                            reporte(0), reporte(1), reporte(2), Nothing})
                        Else
                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {cuenta_ser, tipo_ser, part_ser, "APERTURA PASADA DE HORARIO", prioridad_ser, codigo_ser, descrip_ser & " - (" & zona_ser & ")", num_part_ser, zona_ser, "", "",
                                                           reporte(0), reporte(1), reporte(2), Nothing})

                        End If

                    Else
                        ' A normal opening at account level passes evento_ser and prioridad_ser
                        ' through unchanged.
                        rsp_dsh_ex_ap = New Recordset
                        rsp_dsh_ex_ap.Open("select * from deshabilita_est where numero = '" & Replace(CStr(abrev_ser), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rsp_dsh_ex_ap.EOF Then
                            temp_dat_id_m3(New String() {cuenta_ser, tipo_ser, part_ser, evento_ser, prioridad_ser, codigo_ser & " - (" & desc_codigo_ser & ")",
                                                        descrip_ser & " - (" & zona_ser & ")", num_part_ser, abrev_ser, "O", qty, qty1, qty2, "", Nothing})
                            If varios_apertura(cuenta_ser, num_part_ser, tipo_ser, part_ser) Then
                            End If
                        Else
                            If idioma = "English" Then
                                hist_dat_id(New String() {cuenta_ser, num_part_ser, codigo_ser, evento_ser, prioridad_ser, descrip_ser & " - (" & zona_ser & ")", tipo_ser, part_ser, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", qty1, qty2, Nothing})

                            Else
                                hist_dat_id(New String() {cuenta_ser, num_part_ser, codigo_ser, evento_ser, prioridad_ser, descrip_ser & " - (" & zona_ser & ")", tipo_ser, part_ser, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", qty1, qty2, Nothing})


                            End If
                            varios_apertura(cuenta_ser, num_part_ser, tipo_ser, part_ser)
                        End If
                        rsp_dsh_ex_ap.Close()
                        ' This notification is not switched on idioma, because its label is
                        ' evento_ser as received.
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta_ser, tipo_ser, part_ser, evento_ser, prioridad_ser, codigo_ser, descrip_ser & " - (" & zona_ser & ")", num_part_ser, zona_ser, "", "",
                                                            reporte(0), reporte(1), reporte(2), Nothing})
                    End If

                Catch ex As Exception
                    Err.Clear()
                    If Not rsp_dsh_ex_ap Is Nothing AndAlso rsp_dsh_ex_ap.State > 0 Then rsp_dsh_ex_ap.Close()
                    ' A failure in the past-schedule or normal path is logged with suffix 3, and
                    ' execution then continues to cierre.
                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - aperturaCID 3" & cuenta_ser & " - " & tipo_ser & " num_part: " & num_part_ser & " codigo: " & codigo_ser & " particion:" & part_ser & " descrip: " & descrip_ser)
                End Try
            End If
' Reached either by the GoTo after a user match or by falling through from the account-level
' handling. Both paths close rs1 here.
cierre:
            rs1.Close()
        Catch ex As Exception
            Err.Clear()
            ' A State above zero means the recordset is open (adStateClosed is 0), so Close is
            ' tried only on an open recordset. The Filter is reset first.
            If Not rs1 Is Nothing Then
                If rs1.State > 0 Then
                    rs1.Filter = ""
                    rs1.Close()
                End If
                rs1 = Nothing
            End If
            ' Failures outside the inner stages land here, such as the user query itself. Besides
            ' errors_log, the event code is written to the service's event log through
            ' eventlog_control.
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - apertura_CID")
            eventlog_control.WriteEntry("Module2.3 - apertura_CID " & codigo_ser)
        End Try
    End Sub

End Module
