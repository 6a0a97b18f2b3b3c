Imports System.ServiceProcess
Imports System.Configuration.Install
Imports System.Reflection
Imports ADODB


Partial Module Module2_8


    ''' <summary>
    ''' Handles one opening event passed as a 16-slot argument array. It tries to match the opening
    ''' to a user row of the account, classifies it as outside hours, past hours or ordinary, and
    ''' writes either a pending record or a history record depending on a station lookup. It then
    ''' starts a notification thread, and exceptions are caught and logged here rather than passed
    ''' to the caller.
    ''' </summary>
    Friend Sub apertura_CID(ByVal array_apertura_m8() As Object)

        ' Slots are read purely by position, so a caller must build the array in exactly this
        ' order; values stay Object, so the comparisons and concatenations below are late-bound.
        Dim cn As Object = array_apertura_m8(0)
        Dim num_parte As Object = array_apertura_m8(1)
        Dim partic_tab As Object = array_apertura_m8(2)
        Dim partic As Object = array_apertura_m8(3)
        Dim descrip As Object = array_apertura_m8(4)
        Dim tip_even_slct As Object = array_apertura_m8(5)
        Dim descrip_usr As Object = array_apertura_m8(6)
        Dim fecha_los_reg As Object = array_apertura_m8(7)
        Dim hora_los_reg As Object = array_apertura_m8(8)
        Dim numero_est As Object = array_apertura_m8(9)
        Dim num_abon As Object = array_apertura_m8(10)
        Dim car_cod As Object = array_apertura_m8(11)
        Dim alar_dess As Object = array_apertura_m8(12)
        Dim descrip_code As Object = array_apertura_m8(13)
        Dim cod_mensage As Object = array_apertura_m8(14)
        ' partic_temp is read only once, by the substitution at the start of the Try.
        Dim partic_temp As Object = array_apertura_m8(15)

        ' rs is declared outside the Try so the outer Catch can still close it when any step
        ' fails.
        Dim rs As New Recordset
        Dim rst As Recordset
        Dim evento_registrado As Boolean = False
        ' Indexes 0 to 2 are set to empty strings and index 3 stays Nothing; only 0 to 2 are ever
        ' read, copied into slots 11 to 13 of every notification array.
        Dim array_procdi(0 To 3) As String
        array_procdi(0) = ""
        array_procdi(1) = ""
        array_procdi(2) = ""

        Try

            ' When partic evaluates to zero (Val of "", "0" or "00" all give 0), the value from
            ' slot 15 replaces it, e.g. partic "0" with partic_temp 4 becomes 4; VB's And
            ' evaluates both sides, so partic_temp is compared even when partic is non-zero.
            If Val(partic) = 0 And partic_temp > 0 Then
                partic = partic_temp
            End If

            rs = New Recordset
            ' Loads all user rows of this account and partition, with single quotes doubled inside
            ' the literals; this recordset stays open until seguir because the nombre column is
            ' read in every branch of the loop below.
            rs.Open("select * from usuarios where cuenta_mst = '" & Replace(Convert.ToString(cn), "'", "''") & "' and num_part = '" & Replace(Convert.ToString(num_parte), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            Try
                ' Only message codes shorter than three characters go through the user lookup;
                ' longer codes, or a false verifica_evento, skip to the fallback below, which
                ' names the user with descrip_usr instead of a database row.
                If Len(cod_mensage) < 3 Then
                    If verifica_evento(partic_tab, descrip) = True Then
                        ' Scans the user rows until us_zn1_id accepts one; a match is handled once
                        ' and jumps to seguir, so at most one user is processed, and if the rows
                        ' run out the loop ends at EOF and control falls through to the fallback.
                        Do While rs.EOF = False
                            ' us_zn1_id receives the row's usr column as text and the current
                            ' partic, which may already have been replaced from slot 15.
                            If us_zn1_id(rs("usr").Value.ToString, partic) = True Then
                                ' Three-way classification in fixed order: fuera_apert is tested
                                ' first, pasada_apert only when it is false, and otherwise the
                                ' event keeps its own descrip and tip_even_slct; each branch
                                ' repeats station lookup, pending or history record,
                                ' varios_apertura, then a notification thread.
                                If fuera_apert(cn, num_parte) = True Then
                                    rst = New Recordset
                                    ' A row in deshabilita_est for this numero_est decides where
                                    ' the event goes: no row means it is stored as pending through
                                    ' temp_dat_id_m8, a row means it goes straight to history with
                                    ' the automatic-dispatch text.
                                    rst.Open("select * from deshabilita_est where numero = '" & Replace(Convert.ToString(numero_est), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If rst.EOF() = True Then
                                        ' Any idioma value other than exactly "English" selects
                                        ' the Spanish texts.
                                        If idioma = "English" Then
                                            ' Pending-record items are positional: account, event
                                            ' date, event time, description, type "2", event code
                                            ' with num_abon in parentheses (partic_tab "X" and
                                            ' num_abon 1234 give "X - (1234)"), user name with
                                            ' partition, num_parte, numero_est, "O", car_cod,
                                            ' alar_dess, descrip_code, an empty string and
                                            ' Nothing.
                                            temp_dat_id_m8(New String() {cn, fecha_los_reg, hora_los_reg, "OPENING AFTER HOURS", "2", partic_tab & " - (" & num_abon & ")", rs("nombre").Value.ToString & " - (" & partic & ")", num_parte, numero_est, "O", car_cod, alar_dess, descrip_code, "", Nothing})
                                        Else
                                            temp_dat_id_m8(New String() {cn, fecha_los_reg, hora_los_reg, "APERTURA FUERA DE HORARIO", "2", partic_tab & " - (" & num_abon & ")", rs("nombre").Value.ToString & " - (" & partic & ")", num_parte, numero_est, "O", car_cod, alar_dess, descrip_code, "", Nothing})
                                        End If
                                        evento_registrado = True
                                        ' varios_apertura runs on both the pending and the history
                                        ' outcome; its Boolean result is not used, so only its
                                        ' side effects matter.
                                        If varios_apertura(cn, num_parte, fecha_los_reg, hora_los_reg) = True Then

                                        End If

                                    Else

                                        If idioma = "English" Then
                                            ' History layout differs from the pending one:
                                            ' num_parte and partic_tab come second and third,
                                            ' event date and time move to slots 6 and 7, and slots
                                            ' 8 and 9 carry the processing time and date;
                                            ' Now.ToUniversalTime.ToLocalTime yields the local
                                            ' clock, formatted 24-hour (e.g. 21:05:09) and
                                            ' day-first.
                                            hist_dat_id_m8(New String() {cn, num_parte, partic_tab, "OPENING AFTER HOURS", "2", rs("nombre").Value.ToString & " - (" & partic & ")", fecha_los_reg, hora_los_reg, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", alar_dess, descrip_code, Nothing})
                                        Else
                                            hist_dat_id_m8(New String() {cn, num_parte, partic_tab, "APERTURA FUERA DE HORARIO", "2", rs("nombre").Value.ToString & " - (" & partic & ")", fecha_los_reg, hora_los_reg, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", alar_dess, descrip_code, Nothing})
                                        End If

                                        evento_registrado = True
                                        varios_apertura(cn, num_parte, fecha_los_reg, hora_los_reg)

                                    End If

                                    ' Only the station recordset is closed here; rs must stay open
                                    ' because the notification array still reads its nombre
                                    ' column.
                                    rst.Close()

                                    If idioma = "English" Then
                                        ' Notification array: slots 0 to 8 repeat the event fields
                                        ' (slot 5 holds partic_tab alone, without num_abon), 9 and
                                        ' 10 are empty, 11 to 13 copy the empty array_procdi
                                        ' values and slot 14 stays Nothing; a fresh array per
                                        ' thread means the thread never shares it with this
                                        ' method.
                                        Dim array_procedi(0 To 14) As String
                                        array_procedi(0) = cn
                                        array_procedi(1) = fecha_los_reg
                                        array_procedi(2) = hora_los_reg
                                        array_procedi(3) = "OPENING AFTER HOURS"
                                        array_procedi(4) = "2"
                                        array_procedi(5) = partic_tab
                                        array_procedi(6) = rs("nombre").Value.ToString & " - (" & partic & ")"
                                        array_procedi(7) = num_parte
                                        array_procedi(8) = partic
                                        array_procedi(9) = ""
                                        array_procedi(10) = ""
                                        array_procedi(11) = array_procdi(0)
                                        array_procedi(12) = array_procdi(1)
                                        array_procedi(13) = array_procdi(2)
                                        ' A new thread is started for every notification and
                                        ' stored in the shared thread_sms_whats field, overwriting
                                        ' any earlier reference; this method never waits for it
                                        ' and may return while the notification is still running.
                                        ' Thread.Start(Object) requires the target to accept one
                                        ' Object parameter.
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(array_procedi)
                                    Else
                                        Dim array_procedi(0 To 14) As String
                                        array_procedi(0) = cn
                                        array_procedi(1) = fecha_los_reg
                                        array_procedi(2) = hora_los_reg
                                        array_procedi(3) = "APERTURA FUERA DE HORARIO"
                                        array_procedi(4) = "2"
                                        array_procedi(5) = partic_tab
                                        array_procedi(6) = rs("nombre").Value.ToString & " - (" & partic & ")"
                                        array_procedi(7) = num_parte
                                        array_procedi(8) = partic
                                        array_procedi(9) = ""
                                        array_procedi(10) = ""
                                        array_procedi(11) = array_procdi(0)
                                        array_procedi(12) = array_procdi(1)
                                        array_procedi(13) = array_procdi(2)
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(array_procedi)
                                    End If

                                ElseIf pasada_apert(cn, num_parte) = True Then

                                    ' Past-hours branch, reached only when fuera_apert returned
                                    ' false; same station lookup and record choice, with the
                                    ' past-hours text.
                                    rst = New Recordset
                                    rst.Open("select * from deshabilita_est where numero = '" & Replace(Convert.ToString(numero_est), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    If rst.EOF() = True Then
                                        If idioma = "English" Then
                                            temp_dat_id_m8(New String() {cn, fecha_los_reg, hora_los_reg, "OPENING HOURS LAST", tip_even_slct, partic_tab & " - (" & num_abon & ")", rs("nombre").Value.ToString & " - (" & partic & ")", num_parte, numero_est, "O", car_cod, alar_dess, descrip_code, "", Nothing})
                                        Else
                                            temp_dat_id_m8(New String() {cn, fecha_los_reg, hora_los_reg, "APERTURA PASADA DE HORARIO", tip_even_slct, partic_tab & " - (" & num_abon & ")", rs("nombre").Value.ToString & " - (" & partic & ")", num_parte, numero_est, "O", car_cod, alar_dess, descrip_code, "", Nothing})
                                        End If
                                        evento_registrado = True
                                        If varios_apertura(cn, num_parte, fecha_los_reg, hora_los_reg) = True Then

                                        End If

                                    Else

                                        If idioma = "English" Then
                                            hist_dat_id_m8(New String() {cn, num_parte, partic_tab, "OPENING HOURS LAST", tip_even_slct, rs("nombre").Value.ToString & " - (" & partic & ")", fecha_los_reg, hora_los_reg, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", alar_dess, descrip_code, Nothing})
                                        Else
                                            hist_dat_id_m8(New String() {cn, num_parte, partic_tab, "APERTURA PASADA DE HORARIO", tip_even_slct, rs("nombre").Value.ToString & " - (" & partic & ")", fecha_los_reg, hora_los_reg, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", alar_dess, descrip_code, Nothing})
                                        End If

                                        evento_registrado = True
                                        ' Called on the history outcome too, matching the pending
                                        ' outcome above.
                                        varios_apertura(cn, num_parte, fecha_los_reg, hora_los_reg)

                                    End If

                                    rst.Close()

                                    If idioma = "English" Then
                                        Dim array_procedi(0 To 14) As String
                                        array_procedi(0) = cn
                                        array_procedi(1) = fecha_los_reg
                                        array_procedi(2) = hora_los_reg
                                        array_procedi(3) = "OPENING HOURS LAST"
                                        array_procedi(4) = "2"
                                        array_procedi(5) = partic_tab
                                        array_procedi(6) = rs("nombre").Value.ToString & " - (" & partic & ")"
                                        array_procedi(7) = num_parte
                                        array_procedi(8) = partic
                                        array_procedi(9) = ""
                                        array_procedi(10) = ""
                                        array_procedi(11) = array_procdi(0)
                                        array_procedi(12) = array_procdi(1)
                                        array_procedi(13) = array_procdi(2)
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(array_procedi)
                                    Else
                                        Dim array_procedi(0 To 14) As String
                                        array_procedi(0) = cn
                                        array_procedi(1) = fecha_los_reg
                                        array_procedi(2) = hora_los_reg
                                        array_procedi(3) = "APERTURA PASADA DE HORARIO"
                                        array_procedi(4) = "2"
                                        array_procedi(5) = partic_tab
                                        array_procedi(6) = rs("nombre").Value.ToString & " - (" & partic & ")"
                                        array_procedi(7) = num_parte
                                        array_procedi(8) = partic
                                        array_procedi(9) = ""
                                        array_procedi(10) = ""
                                        array_procedi(11) = array_procdi(0)
                                        array_procedi(12) = array_procdi(1)
                                        array_procedi(13) = array_procdi(2)
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(array_procedi)
                                    End If

                                Else
                                    ' Ordinary opening: the incoming descrip and tip_even_slct are
                                    ' stored unchanged.
                                    rst = New Recordset
                                    rst.Open("select * from deshabilita_est where numero = '" & Replace(Convert.ToString(numero_est), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                                    If rst.EOF() = True Then
                                        ' No language switch is needed for the pending record
                                        ' because every text in it comes from the input; only the
                                        ' history record's automatic-dispatch text is localised.
                                        temp_dat_id_m8(New String() {cn, fecha_los_reg, hora_los_reg, descrip, tip_even_slct, partic_tab & " - (" & num_abon & ")", rs("nombre").Value.ToString & " - (" & partic & ")", num_parte, numero_est, "O", car_cod, alar_dess, descrip_code, "", Nothing})
                                        evento_registrado = True
                                        If varios_apertura(cn, num_parte, fecha_los_reg, hora_los_reg) = True Then

                                        End If
                                    Else

                                        If idioma = "English" Then
                                            hist_dat_id_m8(New String() {cn, num_parte, partic_tab, descrip, tip_even_slct, rs("nombre").Value.ToString & " - (" & partic & ")", fecha_los_reg, hora_los_reg, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", alar_dess, descrip_code, Nothing})
                                        Else
                                            hist_dat_id_m8(New String() {cn, num_parte, partic_tab, descrip, tip_even_slct, rs("nombre").Value.ToString & " - (" & partic & ")", fecha_los_reg, hora_los_reg, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", alar_dess, descrip_code, Nothing})
                                        End If

                                        evento_registrado = True
                                        varios_apertura(cn, num_parte, fecha_los_reg, hora_los_reg)

                                    End If

                                    rst.Close()

                                    ' The notification is started for every matched opening,
                                    ' whether the record went to pending or to history.
                                    Dim array_procedi(0 To 14) As String
                                    array_procedi(0) = cn
                                    array_procedi(1) = fecha_los_reg
                                    array_procedi(2) = hora_los_reg
                                    array_procedi(3) = descrip
                                    array_procedi(4) = tip_even_slct
                                    array_procedi(5) = partic_tab
                                    array_procedi(6) = rs("nombre").Value.ToString & " - (" & partic & ")"
                                    array_procedi(7) = num_parte
                                    array_procedi(8) = partic
                                    array_procedi(9) = ""
                                    array_procedi(10) = ""
                                    array_procedi(11) = array_procdi(0)
                                    array_procedi(12) = array_procdi(1)
                                    array_procedi(13) = array_procdi(2)
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(array_procedi)

                                End If
                                ' Leaves the loop and skips the whole descrip_usr fallback, going
                                ' straight to closing rs; without it a matched user's opening
                                ' would be recorded and notified a second time.
                                GoTo seguir
                            Else
                                ' Advances only on a non-match; a matched row always exits through
                                ' the GoTo, so the loop cannot spin on one row.
                                rs.MoveNext()
                            End If
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' Clears the legacy Err object and logs the failure with account, date and codes;
                ' unless the matched user's opening was already recorded, execution then continues
                ' into the fallback below instead of leaving the method.
                Err.Clear()
                If Not rst Is Nothing AndAlso rst.State > 0 Then rst.Close()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - aperturaCID 1" & cn & " - " & fecha_los_reg & " num_part: " & num_parte & " codigo: " & partic_tab & " particion:" & hora_los_reg & " descrip: " & descrip_usr)
                If evento_registrado Then GoTo seguir
            End Try

            ' Reached when no user row matched, when the message code had three or more
            ' characters, when verifica_evento returned false, or after an error in the block
            ' above that came before the user's opening was recorded. It repeats the same
            ' classification, naming the user with descrip_usr from the incoming array instead of
            ' the nombre column.
            If fuera_apert(cn, num_parte) = True Then

                ' Each fallback branch has its own Try, so a failure here is logged under
                ' "aperturaCID 2" and still reaches seguir, where rs is closed.
                Try

                    rst = New Recordset
                    rst.Open("select * from deshabilita_est where numero = '" & Replace(Convert.ToString(numero_est), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                    If rst.EOF() = True Then
                        If idioma = "English" Then
                            ' Same pending layout as in the matched-user path, with slot 6 built
                            ' from descrip_usr, e.g. "Panel" and partic 3 give "Panel - (3)".
                            temp_dat_id_m8(New String() {cn, fecha_los_reg, hora_los_reg, "OPENING AFTER HOURS", "2", partic_tab & " - (" & num_abon & ")", descrip_usr & " - (" & partic & ")", num_parte, numero_est, "O", car_cod, alar_dess, descrip_code, "", Nothing})
                        Else
                            temp_dat_id_m8(New String() {cn, fecha_los_reg, hora_los_reg, "APERTURA FUERA DE HORARIO", "2", partic_tab & " - (" & num_abon & ")", descrip_usr & " - (" & partic & ")", num_parte, numero_est, "O", car_cod, alar_dess, descrip_code, "", Nothing})
                        End If
                        If varios_apertura(cn, num_parte, fecha_los_reg, hora_los_reg) = True Then

                        End If
                    Else
                        If idioma = "English" Then
                            hist_dat_id_m8(New String() {cn, num_parte, partic_tab, "OPENING AFTER HOURS", "2", descrip_usr & " - (" & partic & ")", fecha_los_reg, hora_los_reg, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", alar_dess, descrip_code, Nothing})
                        Else
                            hist_dat_id_m8(New String() {cn, num_parte, partic_tab, "APERTURA FUERA DE HORARIO", "2", descrip_usr & " - (" & partic & ")", fecha_los_reg, hora_los_reg, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", alar_dess, descrip_code, Nothing})
                        End If
                        ' varios_apertura is called on both outcomes here as well.
                        varios_apertura(cn, num_parte, fecha_los_reg, hora_los_reg)
                    End If
                    rst.Close()

                    ' Slot 6 of the notification also uses descrip_usr, so the notification names
                    ' the same user text as the stored record.
                    If idioma = "English" Then
                        Dim array_procedi(0 To 14) As String
                        array_procedi(0) = cn
                        array_procedi(1) = fecha_los_reg
                        array_procedi(2) = hora_los_reg
                        array_procedi(3) = "OPENING AFTER HOURS"
                        array_procedi(4) = "2"
                        array_procedi(5) = partic_tab
                        array_procedi(6) = descrip_usr & " - (" & partic & ")"
                        array_procedi(7) = num_parte
                        array_procedi(8) = partic
                        array_procedi(9) = ""
                        array_procedi(10) = ""
                        array_procedi(11) = array_procdi(0)
                        array_procedi(12) = array_procdi(1)
                        array_procedi(13) = array_procdi(2)
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(array_procedi)
                    Else
                        Dim array_procedi(0 To 14) As String
                        array_procedi(0) = cn
                        array_procedi(1) = fecha_los_reg
                        array_procedi(2) = hora_los_reg
                        array_procedi(3) = "APERTURA FUERA DE HORARIO"
                        array_procedi(4) = "2"
                        array_procedi(5) = partic_tab
                        array_procedi(6) = descrip_usr & " - (" & partic & ")"
                        array_procedi(7) = num_parte
                        array_procedi(8) = partic
                        array_procedi(9) = ""
                        array_procedi(10) = ""
                        array_procedi(11) = array_procdi(0)
                        array_procedi(12) = array_procdi(1)
                        array_procedi(13) = array_procdi(2)
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(array_procedi)
                    End If

                Catch ex As Exception
                    Err.Clear()
                    If Not rst Is Nothing AndAlso rst.State > 0 Then rst.Close()
                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - aperturaCID 2" & cn & " - " & fecha_los_reg & " num_part: " & num_parte & " codigo: " & partic_tab & " particion:" & hora_los_reg & " descrip: " & descrip_usr)
                End Try

            Else

                Try

                    ' pasada_apert is evaluated inside this Try, so an error from it is logged
                    ' under "aperturaCID 3" rather than by the outer handler.
                    If pasada_apert(cn, num_parte) = True Then

                        rst = New Recordset
                        rst.Open("select * from deshabilita_est where numero = '" & Replace(Convert.ToString(numero_est), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rst.EOF() = True Then
                            If idioma = "English" Then
                                ' Past-hours pending record in the fallback; the type slot carries
                                ' tip_even_slct in both languages.
                                temp_dat_id_m8(New String() {cn, fecha_los_reg, hora_los_reg, "OPENING HOURS LAST", tip_even_slct, partic_tab & " - (" & num_abon & ")", descrip_usr & " - (" & partic & ")", num_parte, numero_est, "O", car_cod, alar_dess, descrip_code, "", Nothing})
                            Else
                                temp_dat_id_m8(New String() {cn, fecha_los_reg, hora_los_reg, "APERTURA PASADA DE HORARIO", tip_even_slct, partic_tab & " - (" & num_abon & ")", descrip_usr & " - (" & partic & ")", num_parte, numero_est, "O", car_cod, alar_dess, descrip_code, "", Nothing})
                            End If
                            If varios_apertura(cn, num_parte, fecha_los_reg, hora_los_reg) = True Then

                            End If
                        Else
                            If idioma = "English" Then
                                hist_dat_id_m8(New String() {cn, num_parte, partic_tab, "OPENING HOURS LAST", tip_even_slct, descrip_usr & " - (" & partic & ")", fecha_los_reg, hora_los_reg, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", alar_dess, descrip_code, Nothing})
                            Else
                                hist_dat_id_m8(New String() {cn, num_parte, partic_tab, "APERTURA PASADA DE HORARIO", tip_even_slct, descrip_usr & " - (" & partic & ")", fecha_los_reg, hora_los_reg, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", alar_dess, descrip_code, Nothing})
                            End If
                            varios_apertura(cn, num_parte, fecha_los_reg, hora_los_reg)
                        End If
                        rst.Close()

                        If idioma = "English" Then
                            Dim array_procedi(0 To 14) As String
                            array_procedi(0) = cn
                            array_procedi(1) = fecha_los_reg
                            array_procedi(2) = hora_los_reg
                            array_procedi(3) = "OPENING HOURS LAST"
                            array_procedi(4) = tip_even_slct
                            array_procedi(5) = partic_tab
                            array_procedi(6) = descrip_usr & " - (" & partic & ")"
                            array_procedi(7) = num_parte
                            array_procedi(8) = partic
                            array_procedi(9) = ""
                            array_procedi(10) = ""
                            array_procedi(11) = array_procdi(0)
                            array_procedi(12) = array_procdi(1)
                            array_procedi(13) = array_procdi(2)
                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(array_procedi)
                        Else
                            Dim array_procedi(0 To 14) As String
                            array_procedi(0) = cn
                            array_procedi(1) = fecha_los_reg
                            array_procedi(2) = hora_los_reg
                            array_procedi(3) = "APERTURA PASADA DE HORARIO"
                            array_procedi(4) = tip_even_slct
                            array_procedi(5) = partic_tab
                            array_procedi(6) = descrip_usr & " - (" & partic & ")"
                            array_procedi(7) = num_parte
                            array_procedi(8) = partic
                            array_procedi(9) = ""
                            array_procedi(10) = ""
                            array_procedi(11) = array_procdi(0)
                            array_procedi(12) = array_procdi(1)
                            array_procedi(13) = array_procdi(2)
                            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(array_procedi)
                        End If

                    Else

                        ' Ordinary opening in the fallback: incoming descrip and tip_even_slct are
                        ' kept as they arrive.
                        rst = New Recordset
                        rst.Open("select * from deshabilita_est where numero = '" & Replace(Convert.ToString(numero_est), "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rst.EOF() = True Then
                            temp_dat_id_m8(New String() {cn, fecha_los_reg, hora_los_reg, descrip, tip_even_slct, partic_tab & " - (" & num_abon & ")", descrip_usr & " - (" & partic & ")", num_parte, numero_est, "O", car_cod, alar_dess, descrip_code, "", Nothing})
                            If varios_apertura(cn, num_parte, fecha_los_reg, hora_los_reg) = True Then

                            End If
                        Else

                            If idioma = "English" Then
                                hist_dat_id_m8(New String() {cn, num_parte, partic_tab, descrip, tip_even_slct, descrip_usr & " - (" & partic & ")", fecha_los_reg, hora_los_reg, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", alar_dess, descrip_code, Nothing})
                            Else
                                hist_dat_id_m8(New String() {cn, num_parte, partic_tab, descrip, tip_even_slct, descrip_usr & " - (" & partic & ")", fecha_los_reg, hora_los_reg, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", alar_dess, descrip_code, Nothing})
                            End If

                            varios_apertura(cn, num_parte, fecha_los_reg, hora_los_reg)
                        End If
                        rst.Close()

                        ' Same notification shape as in the matched-user path, with descrip_usr in
                        ' slot 6.
                        Dim array_procedi(0 To 14) As String
                        array_procedi(0) = cn
                        array_procedi(1) = fecha_los_reg
                        array_procedi(2) = hora_los_reg
                        array_procedi(3) = descrip
                        array_procedi(4) = tip_even_slct
                        array_procedi(5) = partic_tab
                        array_procedi(6) = descrip_usr & " - (" & partic & ")"
                        array_procedi(7) = num_parte
                        array_procedi(8) = partic
                        array_procedi(9) = ""
                        array_procedi(10) = ""
                        array_procedi(11) = array_procdi(0)
                        array_procedi(12) = array_procdi(1)
                        array_procedi(13) = array_procdi(2)
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(array_procedi)

                    End If

                Catch ex As Exception
                    Err.Clear()
                    If Not rst Is Nothing AndAlso rst.State > 0 Then rst.Close()
                    ' Errors from the past-hours or ordinary fallback are logged here and control
                    ' still continues to seguir.
                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - aperturaCID 3" & cn & " - " & fecha_los_reg & " num_part: " & num_parte & " codigo: " & partic_tab & " particion:" & hora_los_reg & " descrip: " & descrip_usr)
                End Try

            End If
' Every normal path ends here, including the GoTo from a matched user, so rs is closed exactly
' once per call when no exception reaches the outer handler.
seguir:
            rs.Close()

        Catch ex As Exception
            ' Outer handler for failures outside the inner Try blocks, such as the user query
            ' itself failing; rs is closed only when its ADO State is not closed, its Filter is
            ' reset and the reference dropped before logging.
            Err.Clear()
            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    rs.Filter = ""
                    rs.Close()
                End If
                rs = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - apertura_CID")
            ' The Windows event log entry carries only the event code, while the exception message
            ' goes to errors_log.
            eventlog_control.WriteEntry("Module2.8 - apertura_CID " & partic_tab)
        End Try

    End Sub


End Module
