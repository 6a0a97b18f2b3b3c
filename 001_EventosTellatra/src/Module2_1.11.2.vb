' Records an opening event for an account and partition, classified by schedule checks as after
' hours, past hours, or a general event described by num_par_ret. apertura_CID first tries a user
' stage that walks the account's rows in usuarios and reports against the first user that
' us_zn1_id matches to the partition. If no user matches, the stage is skipped, or it fails before
' recording, an account-level stage repeats the same classification with retardo in place of the
' user's name. In both stages, a row in deshabilita_est for the event number sends the event
' straight to hist_dat_id with an automatic-dispatch note instead of temp_dat_id_m1;
' varios_apertura then runs and verifica_group_sms_mail_notify is started on a new thread. The
' method shares the dbs connection, the idioma language setting and the thread_sms_whats field
' with the rest of the module.
Partial Module Module2_1

    ''' <summary>
    ''' Reads array_apertura_m1 by position and needs at least 16 elements. The unpacking below runs
    ''' before any Try, so a shorter array throws to the caller instead of being logged here.
    ''' </summary>
    Private Sub apertura_CID(ByVal array_apertura_m1 As Object())
        Dim cuenta_ane As Object = array_apertura_m1(0)
        Dim num_part As Object = array_apertura_m1(1)
        Dim codigo As Object = array_apertura_m1(2)
        Dim particion As Object = array_apertura_m1(3)
        Dim num_par_ret As Object = array_apertura_m1(4)
        Dim partxx As Object = array_apertura_m1(5)
        Dim retardo As Object = array_apertura_m1(6)
        Dim labelxx As Object = array_apertura_m1(7)
        Dim tipovento As Object = array_apertura_m1(8)
        Dim numero_d1 As Object = array_apertura_m1(9)
        Dim label_d1 As Object = array_apertura_m1(10)
        Dim email_m As Object = array_apertura_m1(11)
        Dim email_cc_m As Object = array_apertura_m1(12)
        Dim email_bcc_m As Object = array_apertura_m1(13)
        Dim particion_part As Object = array_apertura_m1(14)
        Dim particion_part_dos As Object = array_apertura_m1(15)
        ' Created with New so the outer Catch always has an object to test. It is replaced by a
        ' fresh recordset before the query opens.
        Dim rs_m As New ADODB.Recordset
        ' Stays Nothing until the first deshabilita_est lookup runs, which is why every Catch
        ' tests it for Nothing before reading State.
        Dim rs_d As ADODB.Recordset
        ' Becomes True once the user stage has sent its event to temp_dat_id_m1 or hist_dat_id.
        ' The user-stage Catch reads it to decide whether the account-level stage may still run.
        Dim usuario_atendido As Boolean = False
        Dim vecg(3) As String

        ' Only indexes 0 to 2 are set. They go out blank in positions 11 to 13 of each
        ' notification array, and nothing in this method fills them.
        vecg(0) = ""
        vecg(1) = ""
        vecg(2) = ""

        Try
            ' Falls back to the second partition value when the first is unusable. For example,
            ' particion "" or "0" gives Val 0, so with particion_part_dos = 3, particion becomes
            ' 3. And, not AndAlso, is used, so both comparisons are always evaluated.
            If Val(particion) = 0 And particion_part_dos > 0 Then
                particion = particion_part_dos
            End If
            rs_m = New ADODB.Recordset
            ' Single quotes are doubled so the values stay inside the SQL string literals; for
            ' example, A'B becomes A''B. Appending "" turns a Nothing value into an empty string
            ' before Replace sees it.
            rs_m.Open("select * from usuarios where cuenta_mst = '" & Replace(cuenta_ane & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try
                ' The user stage only runs when particion_part has fewer than three characters.
                ' For example, "12" (length 2) enters it, while "123" skips straight to the
                ' account-level stage. Len of Nothing is 0, so a missing value also enters.
                If Len(particion_part) < 3 Then
                    ' When verifica_evento returns False, nothing is recorded per user and control
                    ' falls through to the account-level checks.
                    If verifica_evento(codigo, num_par_ret) = True Then
                        With rs_m
                            ' Walks every user of the account and partition number until one
                            ' matches. An account with no rows leaves the loop at once and
                            ' continues to the account-level stage.
                            Do While rs_m.EOF = False

                                ' Only the first user whose usr value us_zn1_id accepts for the
                                ' current partition is reported. The GoTo at the end of this block
                                ' leaves the loop, so later matching users are ignored.
                                If us_zn1_id(rs_m.Fields("usr").Value.ToString(), particion) = True Then
                                    ' The schedule checks run in a fixed order: after hours first,
                                    ' then past hours, then the general case. If both fuera_apert
                                    ' and pasada_apert are True, the event is reported as after
                                    ' hours.
                                    If fuera_apert(cuenta_ane, num_part) = True Then
                                        rs_d = New ADODB.Recordset
                                        ' The same deshabilita_est lookup decides the route in
                                        ' every branch. With no row for numero_d1, the event goes
                                        ' to temp_dat_id_m1 with status "O". With a row, it is
                                        ' written directly through hist_dat_id with the
                                        ' automatic-dispatch note.
                                        rs_d.Open("select * from deshabilita_est where numero = '" & Replace(numero_d1 & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                        If rs_d.EOF = True Then
                                            ' The global idioma picks the English or Spanish event
                                            ' text. Any value other than "English" produces the
                                            ' Spanish wording.
                                            If idioma = "English" Then
                                                Try
                                                    ' Each element is converted to String. The
                                                    ' positional order (account, label, type,
                                                    ' description, the "2" value, code with label, user
                                                    ' name with partition, partition number, event
                                                    ' number, "O", the three mail fields, an empty field
                                                    ' and Nothing) must match what temp_dat_id_m1 reads.
                                                    Call temp_dat_id_m1(New String() {cuenta_ane, labelxx, tipovento, "OPENING AFTER HOURS", "2", codigo & " - (" & label_d1 & ")", rs_m.Fields("nombre").Value.ToString() & " - (" & particion & ")", num_part, numero_d1, "O", email_m, email_cc_m, email_bcc_m, "", Nothing})
                                                Catch ex As Exception
                                                    ' A failure in temp_dat_id_m1 is discarded without
                                                    ' logging. This lets varios_apertura and the
                                                    ' notification still run for the event.
                                                    Err.Clear()
                                                End Try
                                            Else
                                                Try
                                                    Call temp_dat_id_m1(New String() {cuenta_ane, labelxx, tipovento, "APERTURA FUERA DE HORARIO", "2", codigo & " - (" & label_d1 & ")", rs_m.Fields("nombre").Value.ToString() & " - (" & particion & ")", num_part, numero_d1, "O", email_m, email_cc_m, email_bcc_m, "", Nothing})
                                                Catch ex As Exception
                                                    Err.Clear()
                                                End Try
                                            End If
                                            ' Set even when temp_dat_id_m1 threw and was swallowed
                                            ' above, so a later error still prevents the
                                            ' account-level stage from reporting the event a
                                            ' second time.
                                            usuario_atendido = True
                                            ' The Boolean result of varios_apertura is not used
                                            ' here; the call is made only for what it does.
                                            If varios_apertura(cuenta_ane, num_part, labelxx, tipovento) = True Then
                                            End If
                                        Else
                                            If idioma = "English" Then
                                                ' The time and date come from the current clock.
                                                ' Converting to universal time and back yields local
                                                ' time again, formatted as HH:mm:ss and dd/MM/yyyy,
                                                ' for example 14:05:09 and 03/07/2024.
                                                Call hist_dat_id(New String() {cuenta_ane, num_part, codigo, "OPENING AFTER HOURS", "2", rs_m.Fields("nombre").Value.ToString() & " - (" & particion & ")", labelxx, tipovento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", email_cc_m, email_bcc_m, Nothing})
                                            Else
                                                Call hist_dat_id(New String() {cuenta_ane, num_part, codigo, "APERTURA FUERA DE HORARIO", "2", rs_m.Fields("nombre").Value.ToString() & " - (" & particion & ")", labelxx, tipovento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", email_cc_m, email_bcc_m, Nothing})
                                            End If
                                            usuario_atendido = True
                                            Call varios_apertura(cuenta_ane, num_part, labelxx, tipovento)
                                        End If
                                        ' Closed before the notification thread starts, so the
                                        ' thread does not depend on this recordset.
                                        rs_d.Close()
                                        If idioma = "English" Then
                                            ' thread_sms_whats is a shared field that is
                                            ' overwritten on each call, while earlier threads keep
                                            ' running on their own. The method does not wait for
                                            ' the notification to finish.
                                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                            ' Position 8 carries particion rather than numero_d1.
                                            ' Positions 9 and 10 are empty, followed by the three
                                            ' vecg blanks and Nothing.
                                            thread_sms_whats.Start(New String() {cuenta_ane, labelxx, tipovento, "OPENING AFTER HOURS", "2", codigo, rs_m.Fields("nombre").Value.ToString() & " - (" & particion & ")", num_part, particion, "", "", vecg(0), vecg(1), vecg(2), Nothing})
                                        Else
                                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(New String() {cuenta_ane, labelxx, tipovento, "APERTURA FUERA DE HORARIO", "2", codigo, rs_m.Fields("nombre").Value.ToString() & " - (" & particion & ")", num_part, particion, "", "", vecg(0), vecg(1), vecg(2), Nothing})
                                        End If
                                    ElseIf pasada_apert(cuenta_ane, num_part) = True Then
                                        rs_d = New ADODB.Recordset
                                        rs_d.Open("select * from deshabilita_est where numero = '" & Replace(numero_d1 & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                        If rs_d.EOF = True Then
                                            If idioma = "English" Then
                                                Try
                                                    ' Same argument layout as the after-hours call, with
                                                    ' only the description text and partxx differing.
                                                    Call temp_dat_id_m1(New String() {cuenta_ane, labelxx, tipovento, "OPENING HOURS LAST", partxx, codigo & " - (" & label_d1 & ")", rs_m.Fields("nombre").Value.ToString() & " - (" & particion & ")", num_part, numero_d1, "O", email_m, email_cc_m, email_bcc_m, "", Nothing})
                                                Catch ex As Exception
                                                    Err.Clear()
                                                End Try
                                            Else
                                                Try
                                                    Call temp_dat_id_m1(New String() {cuenta_ane, labelxx, tipovento, "APERTURA PASADA DE HORARIO", partxx, codigo & " - (" & label_d1 & ")", rs_m.Fields("nombre").Value.ToString() & " - (" & particion & ")", num_part, numero_d1, "O", email_m, email_cc_m, email_bcc_m, "", Nothing})
                                                Catch ex As Exception
                                                    Err.Clear()
                                                End Try
                                            End If
                                            usuario_atendido = True
                                            If varios_apertura(cuenta_ane, num_part, labelxx, tipovento) = True Then
                                            End If
                                        Else
                                            If idioma = "English" Then
                                                Call hist_dat_id(New String() {cuenta_ane, num_part, codigo, "OPENING HOURS LAST", partxx, rs_m.Fields("nombre").Value.ToString() & " - (" & particion & ")", labelxx, tipovento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", email_cc_m, email_bcc_m, Nothing})
                                            Else
                                                Call hist_dat_id(New String() {cuenta_ane, num_part, codigo, "APERTURA PASADA DE HORARIO", partxx, rs_m.Fields("nombre").Value.ToString() & " - (" & particion & ")", labelxx, tipovento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", email_cc_m, email_bcc_m, Nothing})
                                            End If
                                            usuario_atendido = True
                                            Call varios_apertura(cuenta_ane, num_part, labelxx, tipovento)
                                        End If
                                        rs_d.Close()
                                        If idioma = "English" Then
                                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                            ' In this stage, the past-hours notification passes
                                            ' "2" in the fifth position, while the recorded event
                                            ' above uses partxx.
                                            thread_sms_whats.Start(New String() {cuenta_ane, labelxx, tipovento, "OPENING HOURS LAST", "2", codigo, rs_m.Fields("nombre").Value.ToString() & " - (" & particion & ")", num_part, particion, "", "", vecg(0), vecg(1), vecg(2), Nothing})
                                        Else
                                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(New String() {cuenta_ane, labelxx, tipovento, "APERTURA PASADA DE HORARIO", "2", codigo, rs_m.Fields("nombre").Value.ToString() & " - (" & particion & ")", num_part, particion, "", "", vecg(0), vecg(1), vecg(2), Nothing})
                                        End If
                                    Else
                                        ' General case when neither schedule check fired.
                                        ' num_par_ret serves as the description text in both
                                        ' languages, so no idioma switch is needed here.
                                        rs_d = New ADODB.Recordset
                                        rs_d.Open("select * from deshabilita_est where numero = '" & Replace(numero_d1 & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                        If rs_d.EOF = True Then
                                            Try
                                                ' The event description here is num_par_ret itself.
                                                ' This is the same value that verifica_evento
                                                ' checked together with codigo before the user loop
                                                ' started.
                                                Call temp_dat_id_m1(New String() {cuenta_ane, labelxx, tipovento, num_par_ret, partxx, codigo & " - (" & label_d1 & ")", rs_m.Fields("nombre").Value.ToString() & " - (" & particion & ")", num_part, numero_d1, "O", email_m, email_cc_m, email_bcc_m, "", Nothing})
                                            Catch ex As Exception
                                                Err.Clear()
                                            End Try
                                            usuario_atendido = True
                                            If varios_apertura(cuenta_ane, num_part, labelxx, tipovento) = True Then
                                            End If
                                        Else
                                            If idioma = "English" Then
                                                Call hist_dat_id(New String() {cuenta_ane, num_part, codigo, num_par_ret, partxx, rs_m.Fields("nombre").Value.ToString() & " - (" & particion & ")", labelxx, tipovento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", email_cc_m, email_bcc_m, Nothing})
                                            Else
                                                Call hist_dat_id(New String() {cuenta_ane, num_part, codigo, num_par_ret, partxx, rs_m.Fields("nombre").Value.ToString() & " - (" & particion & ")", labelxx, tipovento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", email_cc_m, email_bcc_m, Nothing})
                                            End If
                                            usuario_atendido = True
                                            Call varios_apertura(cuenta_ane, num_part, labelxx, tipovento)
                                        End If
                                        rs_d.Close()
                                        ' Unlike the two schedule branches, this notification
                                        ' always passes partxx and num_par_ret, whatever the
                                        ' language.
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cuenta_ane, labelxx, tipovento, num_par_ret, partxx, codigo, rs_m.Fields("nombre").Value.ToString() & " - (" & particion & ")", num_part, particion, "", "", vecg(0), vecg(1), vecg(2), Nothing})
                                    End If
                                    ' Jumps past the account-level stage, so one matched user
                                    ' produces exactly one recorded event and one notification for
                                    ' this call.
                                    GoTo fin_apertura
                                End If
                                ' Reached only when the current user did not match the partition;
                                ' the next user row is then tried.
                                rs_m.MoveNext()
                            Loop
                        End With
                    End If
                End If
            Catch ex As Exception
                ' Errors in the user stage are logged. Unless the matched user's event was already
                ' recorded, execution continues into the account-level stage, which repeats its own
                ' schedule checks from the start. The "1" in the log text marks this stage.
                Err.Clear()
                Call errors_log(ex.Message(), "Servicio Eventos - Module2.1 - aperturaCID 1" & cuenta_ane & " - " & labelxx & " num_part: " & num_part & " codigo: " & codigo & " particion:" & tipovento & " descrip: " & retardo)
                ' State above zero means the recordset is still open. Closing it here leaves no
                ' open deshabilita_est cursor behind before the account-level stage opens a new
                ' one.
                If Not rs_d Is Nothing AndAlso rs_d.State > 0 Then rs_d.Close()
                If usuario_atendido Then GoTo fin_apertura
            End Try

            ' Account-level stage, reached when no user was reported. It mirrors the user-stage
            ' classification, but uses retardo where the user's name went, and does not set
            ' usuario_atendido.
            If fuera_apert(cuenta_ane, num_part) = True Then
                Try
                    ' The recordset is created inside this Try, so a failed open is caught and
                    ' logged with the "2" marker.
                    rs_d = New ADODB.Recordset
                    rs_d.Open("select * from deshabilita_est where numero = '" & Replace(numero_d1 & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If rs_d.EOF = True Then
                        If idioma = "English" Then
                            Try
                                ' retardo followed by the partition replaces the user's name; for
                                ' example, "Front door" with partition 2 becomes "Front door -
                                ' (2)".
                                Call temp_dat_id_m1(New String() {cuenta_ane, labelxx, tipovento, "OPENING AFTER HOURS", "2", codigo & " - (" & label_d1 & ")", retardo & " - (" & particion & ")", num_part, numero_d1, "O", email_m, email_cc_m, email_bcc_m, "", Nothing})
                            Catch ex As Exception
                                Err.Clear()
                            End Try
                        Else
                            Try
                                Call temp_dat_id_m1(New String() {cuenta_ane, labelxx, tipovento, "APERTURA FUERA DE HORARIO", "2", codigo & " - (" & label_d1 & ")", retardo & " - (" & particion & ")", num_part, numero_d1, "O", email_m, email_cc_m, email_bcc_m, "", Nothing})
                            Catch ex As Exception
                                Err.Clear()
                            End Try
                        End If
                        ' As in the user stage, the result is ignored and only the call matters.
                        If varios_apertura(cuenta_ane, num_part, labelxx, tipovento) = True Then
                        End If
                    Else
                        If idioma = "English" Then
                            Call hist_dat_id(New String() {cuenta_ane, num_part, codigo, "OPENING AFTER HOURS", "2", retardo & " - (" & particion & ")", labelxx, tipovento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", email_cc_m, email_bcc_m, Nothing})
                        Else
                            Call hist_dat_id(New String() {cuenta_ane, num_part, codigo, "APERTURA FUERA DE HORARIO", "2", retardo & " - (" & particion & ")", labelxx, tipovento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", email_cc_m, email_bcc_m, Nothing})
                        End If
                        Call varios_apertura(cuenta_ane, num_part, labelxx, tipovento)
                    End If
                    ' Closed before the notification thread starts, matching the order used in the
                    ' user stage.
                    rs_d.Close()

                    If idioma = "English" Then
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        ' The after-hours notification passes "2" in the fifth position, as the
                        ' recorded event does.
                        thread_sms_whats.Start(New String() {cuenta_ane, labelxx, tipovento, "OPENING AFTER HOURS", "2", codigo, retardo & " - (" & particion & ")", num_part, particion, "", "", vecg(0), vecg(1), vecg(2), Nothing})
                    Else
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta_ane, labelxx, tipovento, "APERTURA FUERA DE HORARIO", "2", codigo, retardo & " - (" & particion & ")", num_part, particion, "", "", vecg(0), vecg(1), vecg(2), Nothing})
                    End If
                Catch ex As Exception
                    Err.Clear()
                    ' The "2" after aperturaCID in the log text marks a failure in the
                    ' account-level after-hours branch.
                    Call errors_log(ex.Message(), "Servicio Eventos - Module2.1 - aperturaCID 2" & cuenta_ane & " - " & labelxx & " num_part: " & num_part & " codigo: " & codigo & " particion:" & tipovento & " descrip: " & retardo)
                    ' Closes a deshabilita_est recordset left open by the failure so the
                    ' connection is not held by an open cursor.
                    If Not rs_d Is Nothing AndAlso rs_d.State > 0 Then rs_d.Close()
                End Try
            Else
                Try
                    ' pasada_apert is evaluated inside the Try, so an error from it is logged with
                    ' the "3" marker rather than reaching the outer handler.
                    If pasada_apert(cuenta_ane, num_part) = True Then
                        rs_d = New ADODB.Recordset
                        rs_d.Open("select * from deshabilita_est where numero = '" & Replace(numero_d1 & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_d.EOF = True Then
                            If idioma = "English" Then
                                Try
                                    ' Same layout as the user-stage call, with retardo and the
                                    ' partition as the name field and partxx in the fifth
                                    ' position.
                                    Call temp_dat_id_m1(New String() {cuenta_ane, labelxx, tipovento, "OPENING HOURS LAST", partxx, codigo & " - (" & label_d1 & ")", retardo & " - (" & particion & ")", num_part, numero_d1, "O", email_m, email_cc_m, email_bcc_m, "", Nothing})
                                Catch ex As Exception
                                    Err.Clear()
                                End Try
                            Else
                                Try
                                    Call temp_dat_id_m1(New String() {cuenta_ane, labelxx, tipovento, "APERTURA PASADA DE HORARIO", partxx, codigo & " - (" & label_d1 & ")", retardo & " - (" & particion & ")", num_part, numero_d1, "O", email_m, email_cc_m, email_bcc_m, "", Nothing})
                                Catch ex As Exception
                                    Err.Clear()
                                End Try
                            End If
                            If varios_apertura(cuenta_ane, num_part, labelxx, tipovento) = True Then
                            End If
                        Else
                            If idioma = "English" Then
                                Call hist_dat_id(New String() {cuenta_ane, num_part, codigo, "OPENING HOURS LAST", partxx, retardo & " - (" & particion & ")", labelxx, tipovento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", email_cc_m, email_bcc_m, Nothing})
                            Else
                                Call hist_dat_id(New String() {cuenta_ane, num_part, codigo, "APERTURA PASADA DE HORARIO", partxx, retardo & " - (" & particion & ")", labelxx, tipovento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", email_cc_m, email_bcc_m, Nothing})
                            End If
                            Call varios_apertura(cuenta_ane, num_part, labelxx, tipovento)
                        End If
                        rs_d.Close()
                        If idioma = "English" Then
                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            ' Here the past-hours notification passes partxx in the fifth
                            ' position, matching the recorded event.
                            thread_sms_whats.Start(New String() {cuenta_ane, labelxx, tipovento, "OPENING HOURS LAST", partxx, codigo, retardo & " - (" & particion & ")", num_part, particion, "", "", vecg(0), vecg(1), vecg(2), Nothing})
                        Else
                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {cuenta_ane, labelxx, tipovento, "APERTURA PASADA DE HORARIO", partxx, codigo, retardo & " - (" & particion & ")", num_part, particion, "", "", vecg(0), vecg(1), vecg(2), Nothing})
                        End If
                    Else
                        ' General account-level case, taken when neither fuera_apert nor
                        ' pasada_apert returned True.
                        rs_d = New ADODB.Recordset
                        rs_d.Open("select * from deshabilita_est where numero = '" & Replace(numero_d1 & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rs_d.EOF = True Then
                            Try
                                ' num_par_ret is used as the description, as in the user stage's
                                ' general case.
                                Call temp_dat_id_m1(New String() {cuenta_ane, labelxx, tipovento, num_par_ret, partxx, codigo & " - (" & label_d1 & ")", retardo & " - (" & particion & ")", num_part, numero_d1, "O", email_m, email_cc_m, email_bcc_m, "", Nothing})
                            Catch ex As Exception
                                Err.Clear()
                            End Try
                            If varios_apertura(cuenta_ane, num_part, labelxx, tipovento) = True Then
                            End If
                        Else
                            If idioma = "English" Then
                                Call hist_dat_id(New String() {cuenta_ane, num_part, codigo, num_par_ret, partxx, retardo & " - (" & particion & ")", labelxx, tipovento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", email_cc_m, email_bcc_m, Nothing})
                            Else
                                Call hist_dat_id(New String() {cuenta_ane, num_part, codigo, num_par_ret, partxx, retardo & " - (" & particion & ")", labelxx, tipovento, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", email_cc_m, email_bcc_m, Nothing})
                            End If
                            Call varios_apertura(cuenta_ane, num_part, labelxx, tipovento)
                        End If
                        rs_d.Close()
                        ' Starts the notification for the general account-level case, again
                        ' without waiting for it.
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cuenta_ane, labelxx, tipovento, num_par_ret, partxx, codigo, retardo & " - (" & particion & ")", num_part, particion, "", "", vecg(0), vecg(1), vecg(2), Nothing})
                    End If
                Catch ex As Exception
                    Err.Clear()
                    ' In this handler the recordset is closed before logging; the "3" marker
                    ' covers both the past-hours and general branches.
                    If Not rs_d Is Nothing AndAlso rs_d.State > 0 Then rs_d.Close()
                    Call errors_log(ex.Message(), "Servicio Eventos - Module2.1 - aperturaCID 3" & cuenta_ane & " - " & labelxx & " num_part: " & num_part & " codigo: " & codigo & " particion:" & tipovento & " descrip: " & retardo)
                End Try
            End If
' Both stages converge here, whether through the GoTo after a matched user or a recorded error, or
' after the account-level stage has run.
fin_apertura:
            ' Closes the usuarios recordset on the normal path. Errors from the close itself fall
            ' to the outer Catch.
            rs_m.Close()
        Catch ex As Exception
            ' Catches errors outside the inner handlers, such as a failed usuarios query, the
            ' partition comparison, or the final close.
            Err.Clear()
            If Not rs_m Is Nothing Then
                If rs_m.State > 0 Then
                    ' The filter is cleared before closing. The reference is then released, so the
                    ' recordset is not reused after a failure.
                    rs_m.Filter = ""
                    rs_m.Close()
                End If
                rs_m = Nothing
            End If
            ' Unlike the inner handlers, this entry carries only the method name, without account
            ' or event details.
            Call errors_log(ex.Message(), "Servicio Eventos - Module2.1 - apertura_CID")
            ' Also writes a short entry with the event code to the event log, so failures at this
            ' level appear outside the error log as well.
            eventlog_control.WriteEntry("Module2.1 - apertura_CID " & codigo)
        End Try
    End Sub
End Module
