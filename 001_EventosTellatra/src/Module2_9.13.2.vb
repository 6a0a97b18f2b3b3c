' Handles an opening event for one account and partition by recording it in history, running
' follow-up work and starting a notification. apertura_NT queries the usuarios table for the
' account and partition, and when the event checks pass it walks the rows until one user matches
' the reporting place, labelling the entry by the schedule checks fuera_apert and pasada_apert.
' When no user matches, or the search is skipped or fails early, a fallback writes the same kind
' of entry with descrip in place of the user's name. Each path calls hist_dat_id, then
' varios_apertura, then starts verifica_group_sms_mail_notify on a new thread held in
' thread_sms_whats, and errors go to errors_log.
Partial Module Module2_9

    ''' <summary>
    ''' Takes a positional array of at least 15 items, each read as Object and converted late, so
    ''' the caller's slot order must match the index reads below exactly.
    ''' </summary>
    Private Sub apertura_NT(array_apertura_m9_nt_m9_m9 As Object())
        ' Slots 0 and 1 are the account and partition number that key both the usuarios query and
        ' the schedule checks, while slots 2 and 4 go to verifica_evento to decide whether the
        ' user search runs.
        Dim cuenta As Object = array_apertura_m9_nt_m9_m9(0)
        Dim no_part As Object = array_apertura_m9_nt_m9_m9(1)
        Dim id_sia As Object = array_apertura_m9_nt_m9_m9(2)
        Dim place_user As Object = array_apertura_m9_nt_m9_m9(3)
        Dim cod_ev As Object = array_apertura_m9_nt_m9_m9(4)
        ' invalid becomes the status field of the history and notification arrays in every branch
        ' except after hours, which uses the fixed value "2".
        Dim invalid As Object = array_apertura_m9_nt_m9_m9(5)
        Dim descrip As Object = array_apertura_m9_nt_m9_m9(6)
        Dim user As Object = array_apertura_m9_nt_m9_m9(7)
        Dim part As Object = array_apertura_m9_nt_m9_m9(8)
        Dim des_user As Object = array_apertura_m9_nt_m9_m9(9)
        Dim auto As Object = array_apertura_m9_nt_m9_m9(10)
        Dim cross As Object = array_apertura_m9_nt_m9_m9(11)
        Dim data As Object = array_apertura_m9_nt_m9_m9(12)
        ' num_ofi only gates the user search: a value of length 3 or more sends every event
        ' straight to the fallback.
        Dim num_ofi As Object = array_apertura_m9_nt_m9_m9(13)
        ' usr_new stands in for place_user when place_user has no numeric value.
        Dim usr_new As Object = array_apertura_m9_nt_m9_m9(14)
        Dim ADO_usr_assc As New ADODB.Recordset
        ' Set only after a matched user's history record is written, and the inner Catch reads it
        ' so the fallback does not write a second record.
        Dim registrado_ap_nt_m9 As Boolean = False
        Dim cmd_usr_assc As New ADODB.Command
        ' Declares four slots (0 to 3), and only the first three are filled; those empty strings
        ' fill positions 11 to 13 of every notification array.
        Dim usr_whats(3) As String
        usr_whats(0) = ""
        usr_whats(1) = ""
        usr_whats(2) = ""
        Try
            ' Val reads a leading number, so a place_user of "" or "abc" gives 0, and with usr_new
            ' = 7 the place becomes 7, while a place_user of "12" stays 12 whatever usr_new holds.
            If (Val(place_user) = 0) And usr_new > 0 Then place_user = usr_new
            cmd_usr_assc.ActiveConnection = dbs
            cmd_usr_assc.CommandText = "select * from usuarios where cuenta_mst = ? and num_part = ?"
            ' Both parameters are bound as strings of up to 255 characters, and appending "" turns
            ' a Nothing value into an empty string rather than a null parameter.
            cmd_usr_assc.Parameters.Append(cmd_usr_assc.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, cuenta & ""))
            cmd_usr_assc.Parameters.Append(cmd_usr_assc.CreateParameter("num_part", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, no_part & ""))
            ' Read-only recordset that stays open through the search and is closed at salir_end2
            ' or in the outer Catch.
            ADO_usr_assc.Open(cmd_usr_assc, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly, ADODB.CommandTypeEnum.adCmdUnspecified)
            Try
                ' AndAlso means verifica_evento is called only when num_ofi is shorter than 3
                ' characters; if either test fails no row is read and control falls to the
                ' fallback below.
                If (Len(num_ofi) < 3) AndAlso (verifica_evento(id_sia, cod_ev)) Then
                    Do While Not ADO_usr_assc.EOF
                        ' Each row's usr column is converted with CInt and compared with the place
                        ' through us_zn1_id; a non-numeric usr throws into the inner Catch before
                        ' any record is written, so the fallback still runs.
                        If (us_zn1_id(CInt(ADO_usr_assc("usr").Value.ToString), place_user)) Then
                            ' fuera_apert is tested before pasada_apert, so when both are true the
                            ' entry is labelled as after hours with status "2".
                            If (fuera_apert(cuenta, no_part)) Then
                                If idioma = "English" Then
                                    ' History array: account, partition, code, event label,
                                    ' status, "name - (place)", user, part, local time, local
                                    ' date, dispatch note, cross, data and a trailing Nothing. For
                                    ' nombre "Front desk" and place 5 the sixth field is "Front
                                    ' desk - (5)"; ToUniversalTime followed by ToLocalTime gives
                                    ' back local time.
                                    Call hist_dat_id(New String() {cuenta, no_part, id_sia, "OPENING AFTER HOURS", "2", (ADO_usr_assc("nombre").Value.ToString & " - (" & place_user) & ")", user, part, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", cross, data, Nothing})
                                Else
                                    Call hist_dat_id(New String() {cuenta, no_part, id_sia, "APERTURA FUERA DE HORARIO", "2", (ADO_usr_assc("nombre").Value.ToString & " - (" & place_user) & ")", user, part, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", cross, data, Nothing})
                                End If
                                ' Set after hist_dat_id returns, so an exception inside
                                ' hist_dat_id leaves it False and the fallback writes its own
                                ' record.
                                registrado_ap_nt_m9 = True
                                ' Runs after the flag is set, so a failure here or in the
                                ' notification start skips the fallback instead of duplicating the
                                ' record.
                                Call varios_apertura(cuenta, no_part, user, part)
                                If idioma = "English" Then
                                    ' The notification array puts the label and status in slots 3
                                    ' and 4, the code in slot 5, the name text in slot 6 and the
                                    ' place in slot 8; slots 9 and 10 are empty and slot 14 is
                                    ' Nothing.
                                    Dim sms_datos As String() = {cuenta, user, part, "OPENING AFTER HOURS", "2", id_sia, (ADO_usr_assc("nombre").Value.ToString & " - (" & place_user) & ")", no_part, place_user, "", "", usr_whats(0), usr_whats(1), usr_whats(2), Nothing}
                                    ' Each event starts its own thread and overwrites the shared
                                    ' thread_sms_whats field, so the method returns without
                                    ' waiting for the notification.
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(sms_datos)
                                Else
                                    Dim sms_datos As String() = {cuenta, user, part, "APERTURA FUERA DE HORARIO", "2", id_sia, (ADO_usr_assc("nombre").Value.ToString & " - (" & place_user) & ")", no_part, place_user, "", "", usr_whats(0), usr_whats(1), usr_whats(2), Nothing}
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(sms_datos)
                                End If
                            ElseIf (pasada_apert(cuenta, no_part)) Then
                                ' Reached only when fuera_apert was false, and the caller's
                                ' invalid value is the status instead of "2".
                                If idioma = "English" Then
                                    Call hist_dat_id(New String() {cuenta, no_part, id_sia, "OPENING HOURS LAST", invalid, (ADO_usr_assc("nombre").Value.ToString & " - (" & place_user) & ")", user, part, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", cross, data, Nothing})
                                Else
                                    Call hist_dat_id(New String() {cuenta, no_part, id_sia, "APERTURA PASADA DE HORARIO", invalid, (ADO_usr_assc("nombre").Value.ToString & " - (" & place_user) & ")", user, part, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", cross, data, Nothing})
                                End If
                                registrado_ap_nt_m9 = True
                                Call varios_apertura(cuenta, no_part, user, part)
                                If idioma = "English" Then
                                    Dim sms_datos As String() = {cuenta, user, part, "OPENING HOURS LAST", invalid, id_sia, (ADO_usr_assc("nombre").Value.ToString & " - (" & place_user) & ")", no_part, place_user, "", "", usr_whats(0), usr_whats(1), usr_whats(2), Nothing}
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(sms_datos)
                                Else
                                    Dim sms_datos As String() = {cuenta, user, part, "APERTURA PASADA DE HORARIO", invalid, id_sia, (ADO_usr_assc("nombre").Value.ToString & " - (" & place_user) & ")", no_part, place_user, "", "", usr_whats(0), usr_whats(1), usr_whats(2), Nothing}
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(sms_datos)
                                End If
                            Else
                                ' Neither schedule check matched, so the raw event code becomes
                                ' the label; here the notification array is the same for both
                                ' languages, and only the history note changes.
                                If idioma = "English" Then
                                    Call hist_dat_id(New String() {cuenta, no_part, id_sia, cod_ev, invalid, (ADO_usr_assc("nombre").Value.ToString & " - (" & place_user) & ")", user, part, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", cross, data, Nothing})
                                Else
                                    Call hist_dat_id(New String() {cuenta, no_part, id_sia, cod_ev, invalid, (ADO_usr_assc("nombre").Value.ToString & " - (" & place_user) & ")", user, part, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", cross, data, Nothing})
                                End If
                                registrado_ap_nt_m9 = True
                                Call varios_apertura(cuenta, no_part, user, part)
                                Dim sms_datos As String() = {cuenta, user, part, cod_ev, invalid, id_sia, (ADO_usr_assc("nombre").Value.ToString & " - (" & place_user) & ")", no_part, place_user, "", "", usr_whats(0), usr_whats(1), usr_whats(2), Nothing}
                                thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(sms_datos)
                            End If
                            ' Leaves the loop and both Try blocks after the first matching user,
                            ' so later rows are ignored and the fallback is skipped, and the label
                            ' closes the recordset.
                            GoTo salir_end2
                        End If
                        ' Advances only when the current row did not match, and reaching EOF
                        ' without a match drops through to the fallback.
                        ADO_usr_assc.MoveNext()
                    Loop
                End If
            Catch ex As Exception
                ' Err.Clear resets the legacy Err object alongside the structured Catch, and the
                ' log entry names this stage as the user search.
                Err.Clear()
                Call errors_log(ex.Message, "Servicio Eventos - Module2.9 - AperturaNT - codigo_SIA_ap_nt_m9 - " & cuenta & " - " & user & " num_part: " & no_part & " codigo: " & id_sia & " particion:" & part & " descrip: " & descrip)
                ' If a record was already written the fallback is skipped, and otherwise execution
                ' continues into it so the event is still recorded.
                If registrado_ap_nt_m9 Then GoTo salir_end2
            End Try
            ' Fallback path. It runs when no user matched, when the search was skipped, or when
            ' the search threw before a history record was written. It uses descrip in place of
            ' the user's name.
            Try
                ' Same three-way choice as the search path, with descrip replacing the user's
                ' name; for example, descrip "Main door" and place 5 give "Main door - (5)".
                If fuera_apert(cuenta, no_part) Then
                    If idioma = "English" Then
                        Call hist_dat_id(New String() {cuenta, no_part, id_sia, "OPENING AFTER HOURS", "2", (descrip & " - (" & place_user) & ")", user, part, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", cross, data, Nothing})
                    Else
                        Call hist_dat_id(New String() {cuenta, no_part, id_sia, "APERTURA FUERA DE HORARIO", "2", (descrip & " - (" & place_user) & ")", user, part, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", cross, data, Nothing})
                    End If
                    ' No flag is set on this path, and its exceptions are logged below while
                    ' execution still reaches salir_end2.
                    Call varios_apertura(cuenta, no_part, user, part)
                    If idioma = "English" Then
                        Dim sms_datos As String() = {cuenta, user, part, "OPENING AFTER HOURS", "2", id_sia, (descrip & " - (" & place_user) & ")", no_part, place_user, "", "", usr_whats(0), usr_whats(1), usr_whats(2), Nothing}
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(sms_datos)
                    Else
                        Dim sms_datos As String() = {cuenta, user, part, "APERTURA FUERA DE HORARIO", "2", id_sia, (descrip & " - (" & place_user) & ")", no_part, place_user, "", "", usr_whats(0), usr_whats(1), usr_whats(2), Nothing}
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(sms_datos)
                    End If
                ElseIf pasada_apert(cuenta, no_part) Then
                    If idioma = "English" Then
                        Call hist_dat_id(New String() {cuenta, no_part, id_sia, "OPENING HOURS LAST", invalid, (descrip & " - (" & place_user) & ")", user, part, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", cross, data, Nothing})
                    Else
                        Call hist_dat_id(New String() {cuenta, no_part, id_sia, "APERTURA PASADA DE HORARIO", invalid, (descrip & " - (" & place_user) & ")", user, part, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", cross, data, Nothing})
                    End If
                    Call varios_apertura(cuenta, no_part, user, part)
                    If idioma = "English" Then
                        Dim sms_datos As String() = {cuenta, user, part, "OPENING HOURS LAST", invalid, id_sia, (descrip & " - (" & place_user) & ")", no_part, place_user, "", "", usr_whats(0), usr_whats(1), usr_whats(2), Nothing}
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(sms_datos)
                    Else
                        Dim sms_datos As String() = {cuenta, user, part, "APERTURA PASADA DE HORARIO", invalid, id_sia, (descrip & " - (" & place_user) & ")", no_part, place_user, "", "", usr_whats(0), usr_whats(1), usr_whats(2), Nothing}
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(sms_datos)
                    End If
                Else
                    If idioma = "English" Then
                        Call hist_dat_id(New String() {cuenta, no_part, id_sia, cod_ev, invalid, (descrip & " - (" & place_user) & ")", user, part, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", cross, data, Nothing})
                    Else
                        Call hist_dat_id(New String() {cuenta, no_part, id_sia, cod_ev, invalid, (descrip & " - (" & place_user) & ")", user, part, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", cross, data, Nothing})
                    End If
                    Call varios_apertura(cuenta, no_part, user, part)
                    Dim sms_datos As String() = {cuenta, user, part, cod_ev, invalid, id_sia, (descrip & " - (" & place_user) & ")", no_part, place_user, "", "", usr_whats(0), usr_whats(1), usr_whats(2), Nothing}
                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(sms_datos)
                End If
            Catch ex As Exception
                Err.Clear()
                ' Failures here are logged with a "Fuera Apert" stage marker and swallowed, so the
                ' recordset is still closed afterwards.
                Call errors_log(ex.Message, "Servicio Eventos - Module2.9 - AperturaNT - Fuera Apert " & cuenta & " - " & user & " num_part: " & no_part & " codigo: " & id_sia & " particion:" & part & " descrip: " & descrip)
            End Try
salir_end2:
            ' Every normal exit meets here, whether by GoTo after a match, after a
            ' recorded-then-failed search or by falling out of the fallback, and an exception from
            ' Close itself goes to the outer Catch.
            ADO_usr_assc.Close()

        Catch ex As Exception
            Err.Clear()
            ' Reached when something outside the inner handlers throws, such as the query, the
            ' Open call or the Close at salir_end2; State > 0 means the recordset is open, so
            ' Close is attempted only then.
            If Not (ADO_usr_assc Is Nothing) Then
                If ADO_usr_assc.State > 0 Then
                    ADO_usr_assc.Filter = ""
                    ADO_usr_assc.Close()
                End If
                ADO_usr_assc = Nothing
            End If
            ' This message has no stage marker, which sets the outer handler's entries apart from
            ' the two inner ones.
            Call errors_log(ex.Message, "Servicio Eventos - Module2.9 - AperturaNT - " & cuenta & " - " & user & " num_part: " & no_part & " codigo: " & id_sia & " particion:" & part & " descrip: " & descrip)
        End Try
    End Sub

End Module
