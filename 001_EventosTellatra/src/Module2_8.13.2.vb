' Records an opening event for an account and partition, then sends its notifications. It looks up
' the account's rows in the usuarios table. The first row whose usr value passes us_zn1_id
' supplies a display name; when no row does, or the first pass is skipped or fails before writing,
' the event's description is used instead. Either path sorts the opening into one of three kinds
' using fuera_apert and then pasada_apert. For that kind it writes one history record with
' hist_dat_id_m8, calls varios_apertura, and starts a background thread running
' verifica_group_sms_mail_notify. The recordset is closed at the shared cierre_rs label, or in the
' outer handler when an error escapes.
Imports ADODB
Imports System.Threading

Partial Module Module2_8

    ''' <summary>
    ''' Takes one positional Object array rather than typed parameters, so it can be handed over as
    ''' a single object. Indices 0 to 14 must all be present, or the unpacking below throws
    ''' IndexOutOfRangeException before the Try starts.
    ''' </summary>
    Private Sub apertura_NT(ByVal array_apertura_m8_nt_m8_m8 As Object())
        ' Each slot is kept as Object and used unconverted, so later concatenations and
        ' comparisons are late-bound and depend on whatever runtime type the caller stored.
        Dim cod_sia_ap_nt_m8 As Object = array_apertura_m8_nt_m8_m8(0)
        Dim num_part_ap_nt_m8 As Object = array_apertura_m8_nt_m8_m8(1)
        Dim codigo_ap_nt_m8 As Object = array_apertura_m8_nt_m8_m8(2)
        Dim usuario_apert_venc_m8_ap_nt_m8 As Object = array_apertura_m8_nt_m8_m8(3)
        Dim hora_ap_nt_m8 As Object = array_apertura_m8_nt_m8_m8(4)
        Dim hora_fin_ap_nt_m8 As Object = array_apertura_m8_nt_m8_m8(5)
        Dim descrip_ap_nt_m8 As Object = array_apertura_m8_nt_m8_m8(6)
        Dim nombre_apert_venc_ap_nt_m8 As Object = array_apertura_m8_nt_m8_m8(7)
        Dim cod_cliente_ap_nt_m8 As Object = array_apertura_m8_nt_m8_m8(8)
        Dim planta_us_ap_nt_v8 As Object = array_apertura_m8_nt_m8_m8(9)
        Dim grupo_us_ap_nt_v8 As Object = array_apertura_m8_nt_m8_m8(10)
        Dim num_variable_add_ap_nt_m8 As Object = array_apertura_m8_nt_m8_m8(11)
        Dim num_variable_and_ap_nt_m8 As Object = array_apertura_m8_nt_m8_m8(12)
        Dim particion_cod_ap_nt_m8 As Object = array_apertura_m8_nt_m8_m8(13)
        ' Slot 14 is a fallback user value that replaces slot 3 when slot 3 is empty or
        ' non-numeric.
        Dim zn_def_ap_nt_m8 As Object = array_apertura_m8_nt_m8_m8(14)

        ' Created before the Try so the outer handler can still check its State and close it if
        ' opening or reading fails.
        Dim rsaux_ap_m8_nt_m8 As Recordset = New Recordset
        ' Set only after a history record has been written from a matched user row. The inner
        ' handler reads it to decide whether the fallback pass should run.
        Dim registrado_ap_nt_m8 As Boolean = False
        ' Four slots, with the first three empty strings; elements 0 to 2 fill positions 11 to 13
        ' of every notification payload.
        Dim ntaux As String() = New String(3) {"", "", "", Nothing}

        Try
            ' Val returns 0 for an empty or non-numeric string, so both "" and "abc" count as no
            ' user. For example, user "" with slot 14 equal to 7 becomes 7, and that value then
            ' appears in every " - (7)" label and in us_zn1_id. The non-short-circuit And
            ' evaluates both sides.
            If Val(usuario_apert_venc_m8_ap_nt_m8) = 0 And zn_def_ap_nt_m8 > 0 Then
                usuario_apert_venc_m8_ap_nt_m8 = zn_def_ap_nt_m8
            End If

            Dim cmd_ap_nt_m8 As ADODB.Command = New ADODB.Command
            cmd_ap_nt_m8.ActiveConnection = dbs
            ' Lists every user row tied to this account and partition; a row is used only when
            ' us_zn1_id matches it below.
            cmd_ap_nt_m8.CommandText = "select * from usuarios where cuenta_mst = ? and num_part = ?"
            ' Prefixing "" turns a Nothing value into an empty string, so the parameter is always
            ' a string no longer than the declared 255.
            cmd_ap_nt_m8.Parameters.Append(cmd_ap_nt_m8.CreateParameter("cuenta_mst", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, "" & cod_sia_ap_nt_m8))
            cmd_ap_nt_m8.Parameters.Append(cmd_ap_nt_m8.CreateParameter("num_part", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, "" & num_part_ap_nt_m8))
            ' Read-only, because the loop only reads the usr and nombre fields and moves forward
            ' through the rows.
            rsaux_ap_m8_nt_m8.Open(cmd_ap_nt_m8, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            Try
                ' Partition codes of three or more characters skip the user lookup and go straight
                ' to the fallback. For example "12" is checked and "123" is not. Len of Nothing is
                ' 0, so a missing code is still checked. verifica_evento is called only when the
                ' length test passes.
                If Len(particion_cod_ap_nt_m8) < 3 AndAlso verifica_evento(codigo_ap_nt_m8, hora_ap_nt_m8) Then
                    ' Stops at the first matching row because of the GoTo below, so at most one
                    ' history record comes from this loop.
                    Do While rsaux_ap_m8_nt_m8.EOF <> True
                        ' A DBNull usr gives an empty string, and CInt then throws. The handler
                        ' below catches it, and because registrado is still False the fallback
                        ' runs.
                        If us_zn1_id(CInt(rsaux_ap_m8_nt_m8.Fields.Item("usr").Value.ToString()), usuario_apert_venc_m8_ap_nt_m8) Then
                            ' Checked first, so an opening that passes both fuera_apert and
                            ' pasada_apert is recorded only as after hours.
                            If fuera_apert(cod_sia_ap_nt_m8, num_part_ap_nt_m8) Then
                                If idioma = "English" Then
                                    ' History layout: 0 account, 1 partition number, 2 event code,
                                    ' 3 label, 4 fixed "2", 5 "name - (user)", 6 name, 7 client
                                    ' code, 8 local time, 9 day/month/year date, 10 dispatch text,
                                    ' 11 and 12 extra variables, 13 Nothing. ToUniversalTime
                                    ' followed by ToLocalTime returns the local clock time again.
                                    hist_dat_id_m8(New String(13) {cod_sia_ap_nt_m8, num_part_ap_nt_m8, codigo_ap_nt_m8, "OPENING AFTER HOURS", "2", rsaux_ap_m8_nt_m8.Fields.Item("nombre").Value.ToString() & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", num_variable_add_ap_nt_m8, num_variable_and_ap_nt_m8, Nothing})
                                Else
                                    hist_dat_id_m8(New String(13) {cod_sia_ap_nt_m8, num_part_ap_nt_m8, codigo_ap_nt_m8, "APERTURA FUERA DE HORARIO", "2", rsaux_ap_m8_nt_m8.Fields.Item("nombre").Value.ToString() & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", num_variable_add_ap_nt_m8, num_variable_and_ap_nt_m8, Nothing})
                                End If
                                ' Set after the history call and before the follow-up steps. If
                                ' varios_apertura or starting the thread throws, the fallback is
                                ' still skipped, so no second history record is written.
                                registrado_ap_nt_m8 = True
                                ' Called with the same account, partition, name and client values
                                ' in every branch, after the history write.
                                varios_apertura(cod_sia_ap_nt_m8, num_part_ap_nt_m8, nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8)
                                If idioma = "English" Then
                                    ' thread_sms_whats is a module-level field that each call
                                    ' overwrites; nothing here waits on or joins the thread, so
                                    ' this method returns while notifications may still be
                                    ' running.
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    ' Payload layout: 0 account, 1 name, 2 client code, 3 label, 4
                                    ' "2" or end time, 5 event code, 6 "name - (user)", 7
                                    ' partition number, 8 user, 9 and 10 empty, 11 to 13 from
                                    ' ntaux, 14 Nothing. The positions differ from the history
                                    ' array, so keep the two in step when editing either.
                                    thread_sms_whats.Start(New String(14) {cod_sia_ap_nt_m8, nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, "OPENING AFTER HOURS", "2", codigo_ap_nt_m8, rsaux_ap_m8_nt_m8.Fields.Item("nombre").Value.ToString() & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", num_part_ap_nt_m8, usuario_apert_venc_m8_ap_nt_m8, "", "", ntaux.GetValue(0), ntaux.GetValue(1), ntaux.GetValue(2), Nothing})
                                Else
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String(14) {cod_sia_ap_nt_m8, nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, "APERTURA FUERA DE HORARIO", "2", codigo_ap_nt_m8, rsaux_ap_m8_nt_m8.Fields.Item("nombre").Value.ToString() & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", num_part_ap_nt_m8, usuario_apert_venc_m8_ap_nt_m8, "", "", ntaux.GetValue(0), ntaux.GetValue(1), ntaux.GetValue(2), Nothing})
                                End If
                            ElseIf pasada_apert(cod_sia_ap_nt_m8, num_part_ap_nt_m8) Then
                                ' Past-hours case: position 4 carries the end time from slot 5
                                ' instead of the fixed "2" used for after-hours openings.
                                If idioma = "English" Then
                                    hist_dat_id_m8(New String(13) {cod_sia_ap_nt_m8, num_part_ap_nt_m8, codigo_ap_nt_m8, "OPENING HOURS LAST", hora_fin_ap_nt_m8, rsaux_ap_m8_nt_m8.Fields.Item("nombre").Value.ToString() & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", num_variable_add_ap_nt_m8, num_variable_and_ap_nt_m8, Nothing})
                                Else
                                    hist_dat_id_m8(New String(13) {cod_sia_ap_nt_m8, num_part_ap_nt_m8, codigo_ap_nt_m8, "APERTURA PASADA DE HORARIO", hora_fin_ap_nt_m8, rsaux_ap_m8_nt_m8.Fields.Item("nombre").Value.ToString() & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", num_variable_add_ap_nt_m8, num_variable_and_ap_nt_m8, Nothing})
                                End If
                                registrado_ap_nt_m8 = True
                                varios_apertura(cod_sia_ap_nt_m8, num_part_ap_nt_m8, nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8)
                                If idioma = "English" Then
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String(14) {cod_sia_ap_nt_m8, nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, "OPENING HOURS LAST", hora_fin_ap_nt_m8, codigo_ap_nt_m8, rsaux_ap_m8_nt_m8.Fields.Item("nombre").Value.ToString() & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", num_part_ap_nt_m8, usuario_apert_venc_m8_ap_nt_m8, "", "", ntaux.GetValue(0), ntaux.GetValue(1), ntaux.GetValue(2), Nothing})
                                Else
                                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String(14) {cod_sia_ap_nt_m8, nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, "APERTURA PASADA DE HORARIO", hora_fin_ap_nt_m8, codigo_ap_nt_m8, rsaux_ap_m8_nt_m8.Fields.Item("nombre").Value.ToString() & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", num_part_ap_nt_m8, usuario_apert_venc_m8_ap_nt_m8, "", "", ntaux.GetValue(0), ntaux.GetValue(1), ntaux.GetValue(2), Nothing})
                                End If
                            Else
                                ' Normal opening: positions 3 and 4 carry the start and end times
                                ' from slots 4 and 5 instead of a text label, so only the dispatch
                                ' text depends on the language.
                                If idioma = "English" Then
                                    hist_dat_id_m8(New String(13) {cod_sia_ap_nt_m8, num_part_ap_nt_m8, codigo_ap_nt_m8, hora_ap_nt_m8, hora_fin_ap_nt_m8, rsaux_ap_m8_nt_m8.Fields.Item("nombre").Value.ToString() & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", num_variable_add_ap_nt_m8, num_variable_and_ap_nt_m8, Nothing})
                                Else
                                    hist_dat_id_m8(New String(13) {cod_sia_ap_nt_m8, num_part_ap_nt_m8, codigo_ap_nt_m8, hora_ap_nt_m8, hora_fin_ap_nt_m8, rsaux_ap_m8_nt_m8.Fields.Item("nombre").Value.ToString() & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", num_variable_add_ap_nt_m8, num_variable_and_ap_nt_m8, Nothing})
                                End If
                                registrado_ap_nt_m8 = True
                                varios_apertura(cod_sia_ap_nt_m8, num_part_ap_nt_m8, nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8)
                                ' No language branch is needed here because the payload contains
                                ' no translated text.
                                thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(New String(14) {cod_sia_ap_nt_m8, nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, hora_ap_nt_m8, hora_fin_ap_nt_m8, codigo_ap_nt_m8, rsaux_ap_m8_nt_m8.Fields.Item("nombre").Value.ToString() & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", num_part_ap_nt_m8, usuario_apert_venc_m8_ap_nt_m8, "", "", ntaux.GetValue(0), ntaux.GetValue(1), ntaux.GetValue(2), Nothing})
                            End If
                            ' Jumps past the fallback pass straight to closing the recordset,
                            ' which also ends the loop after the first matching user.
                            GoTo cierre_rs
                        End If
                        ' Reached only for rows that us_zn1_id rejects; if every row is rejected,
                        ' the loop ends at EOF and the fallback pass runs.
                        rsaux_ap_m8_nt_m8.MoveNext()
                    Loop
                End If
            Catch ex As Exception
                ' Resets the legacy VB Err object so that later On Error-style checks elsewhere do
                ' not see this failure.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - AperturaNT - codigo_SIA_ap_nt_m8 - " & cod_sia_ap_nt_m8 & " - " & nombre_apert_venc_ap_nt_m8 & " num_part: " & num_part_ap_nt_m8 & " codigo: " & codigo_ap_nt_m8 & " particion:" & cod_cliente_ap_nt_m8 & " descrip: " & descrip_ap_nt_m8)
                ' If a history record was already written, the fallback is skipped. Otherwise
                ' execution continues into the fallback, so a failed lookup still produces one
                ' record.
                If registrado_ap_nt_m8 Then GoTo cierre_rs
            End Try

            ' Fallback for when the partition code is three or more characters long,
            ' verifica_evento returns False, no user row matches, or the block above threw before
            ' a user's history record was written. It repeats the same three-way classification,
            ' using descrip in place of the user's name.
            Try
                ' Same order of checks as the user branch, so the kind chosen for a given account
                ' and partition matches what the loop would have chosen.
                If fuera_apert(cod_sia_ap_nt_m8, num_part_ap_nt_m8) Then
                    If idioma = "English" Then
                        ' Position 5 uses slot 6's description in place of the user row's nombre,
                        ' for example "Door - (7)".
                        hist_dat_id_m8(New String(13) {cod_sia_ap_nt_m8, num_part_ap_nt_m8, codigo_ap_nt_m8, "OPENING AFTER HOURS", "2", descrip_ap_nt_m8 & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", num_variable_add_ap_nt_m8, num_variable_and_ap_nt_m8, Nothing})
                    Else
                        hist_dat_id_m8(New String(13) {cod_sia_ap_nt_m8, num_part_ap_nt_m8, codigo_ap_nt_m8, "APERTURA FUERA DE HORARIO", "2", descrip_ap_nt_m8 & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", num_variable_add_ap_nt_m8, num_variable_and_ap_nt_m8, Nothing})
                    End If
                    ' No completion flag is needed here, because the code reaches cierre_rs next
                    ' whether or not this block succeeds.
                    varios_apertura(cod_sia_ap_nt_m8, num_part_ap_nt_m8, nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8)
                    If idioma = "English" Then
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String(14) {cod_sia_ap_nt_m8, nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, "OPENING AFTER HOURS", "2", codigo_ap_nt_m8, descrip_ap_nt_m8 & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", num_part_ap_nt_m8, usuario_apert_venc_m8_ap_nt_m8, "", "", ntaux.GetValue(0), ntaux.GetValue(1), ntaux.GetValue(2), Nothing})
                    Else
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String(14) {cod_sia_ap_nt_m8, nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, "APERTURA FUERA DE HORARIO", "2", codigo_ap_nt_m8, descrip_ap_nt_m8 & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", num_part_ap_nt_m8, usuario_apert_venc_m8_ap_nt_m8, "", "", ntaux.GetValue(0), ntaux.GetValue(1), ntaux.GetValue(2), Nothing})
                    End If
                ElseIf pasada_apert(cod_sia_ap_nt_m8, num_part_ap_nt_m8) Then
                    If idioma = "English" Then
                        hist_dat_id_m8(New String(13) {cod_sia_ap_nt_m8, num_part_ap_nt_m8, codigo_ap_nt_m8, "OPENING HOURS LAST", hora_fin_ap_nt_m8, descrip_ap_nt_m8 & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", num_variable_add_ap_nt_m8, num_variable_and_ap_nt_m8, Nothing})
                    Else
                        hist_dat_id_m8(New String(13) {cod_sia_ap_nt_m8, num_part_ap_nt_m8, codigo_ap_nt_m8, "APERTURA PASADA DE HORARIO", hora_fin_ap_nt_m8, descrip_ap_nt_m8 & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", num_variable_add_ap_nt_m8, num_variable_and_ap_nt_m8, Nothing})
                    End If
                    varios_apertura(cod_sia_ap_nt_m8, num_part_ap_nt_m8, nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8)
                    If idioma = "English" Then
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String(14) {cod_sia_ap_nt_m8, nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, "OPENING HOURS LAST", hora_fin_ap_nt_m8, codigo_ap_nt_m8, descrip_ap_nt_m8 & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", num_part_ap_nt_m8, usuario_apert_venc_m8_ap_nt_m8, "", "", ntaux.GetValue(0), ntaux.GetValue(1), ntaux.GetValue(2), Nothing})
                    Else
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String(14) {cod_sia_ap_nt_m8, nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, "APERTURA PASADA DE HORARIO", hora_fin_ap_nt_m8, codigo_ap_nt_m8, descrip_ap_nt_m8 & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", num_part_ap_nt_m8, usuario_apert_venc_m8_ap_nt_m8, "", "", ntaux.GetValue(0), ntaux.GetValue(1), ntaux.GetValue(2), Nothing})
                    End If
                Else
                    ' Normal opening in the fallback: start and end times in positions 3 and 4,
                    ' with the language choice affecting only the dispatch text.
                    If idioma = "English" Then
                        hist_dat_id_m8(New String(13) {cod_sia_ap_nt_m8, num_part_ap_nt_m8, codigo_ap_nt_m8, hora_ap_nt_m8, hora_fin_ap_nt_m8, descrip_ap_nt_m8 & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", num_variable_add_ap_nt_m8, num_variable_and_ap_nt_m8, Nothing})
                    Else
                        hist_dat_id_m8(New String(13) {cod_sia_ap_nt_m8, num_part_ap_nt_m8, codigo_ap_nt_m8, hora_ap_nt_m8, hora_fin_ap_nt_m8, descrip_ap_nt_m8 & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", num_variable_add_ap_nt_m8, num_variable_and_ap_nt_m8, Nothing})
                    End If
                    varios_apertura(cod_sia_ap_nt_m8, num_part_ap_nt_m8, nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8)
                    ' Shared by both languages, as in the user branch.
                    thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(New String(14) {cod_sia_ap_nt_m8, nombre_apert_venc_ap_nt_m8, cod_cliente_ap_nt_m8, hora_ap_nt_m8, hora_fin_ap_nt_m8, codigo_ap_nt_m8, descrip_ap_nt_m8 & " - (" & usuario_apert_venc_m8_ap_nt_m8 & ")", num_part_ap_nt_m8, usuario_apert_venc_m8_ap_nt_m8, "", "", ntaux.GetValue(0), ntaux.GetValue(1), ntaux.GetValue(2), Nothing})
                End If
            Catch ex As Exception
                Err.Clear()
                ' Tagged "Fuera Apert" so its log entries can be told apart from those of the
                ' user-lookup pass. The error does not reach the outer handler, so the recordset
                ' is still closed below.
                errors_log(ex.Message, "Servicio Eventos - Module2.8 - AperturaNT - Fuera Apert " & cod_sia_ap_nt_m8 & " - " & nombre_apert_venc_ap_nt_m8 & " num_part: " & num_part_ap_nt_m8 & " codigo: " & codigo_ap_nt_m8 & " particion:" & cod_cliente_ap_nt_m8 & " descrip: " & descrip_ap_nt_m8)
            End Try

' Shared exit, reached by the GoTo jumps and by normal completion of the fallback pass.
cierre_rs:
            ' Closes the recordset only on these paths. Errors from the query or from this Close
            ' go to the outer handler.
            rsaux_ap_m8_nt_m8.Close()
        Catch ex As Exception
            Err.Clear()
            ' Closes the recordset only if it is open; the State check avoids a second error when
            ' the failure happened before or during Open.
            If rsaux_ap_m8_nt_m8 IsNot Nothing Then
                If rsaux_ap_m8_nt_m8.State > CInt(ObjectStateEnum.adStateClosed) Then
                    ' Clears any filter before closing, then drops the reference so the recordset
                    ' object is not used again.
                    rsaux_ap_m8_nt_m8.Filter = ""
                    rsaux_ap_m8_nt_m8.Close()
                End If
                rsaux_ap_m8_nt_m8 = Nothing
            End If
            ' Logged last, after cleanup, with the same context fields as the inner handlers but
            ' without a stage tag.
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - AperturaNT - " & cod_sia_ap_nt_m8 & " - " & nombre_apert_venc_ap_nt_m8 & " num_part: " & num_part_ap_nt_m8 & " codigo: " & codigo_ap_nt_m8 & " particion:" & cod_cliente_ap_nt_m8 & " descrip: " & descrip_ap_nt_m8)
        End Try
    End Sub
End Module
