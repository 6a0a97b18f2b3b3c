' Records an opening event for one account. The event is classed as after hours, past hours or
' normal. For that class the code writes one history row through hist_dat_id, calls
' varios_apertura, and starts a background thread that hands a notification array to
' verifica_group_sms_mail_notify. The name shown in the record comes from the first row in the
' usuarios table that passes us_zn1_id. If no row passes, or the user path is skipped, the event
' description is shown instead. The shared values idioma, dbs and thread_sms_whats decide the
' label language, the connection that is queried and which notification thread the module-level
' field refers to.
Imports ADODB

Partial Module Module2_3

    ''' <summary>
    ''' Expects a positional array with at least 15 entries, indexes 0 to 14. Every field is read by
    ''' index, so reordering the caller's array silently changes the meaning of every record written
    ''' here.
    ''' </summary>
    Private Sub apertura_NT(ByVal array_apertura_m3_nt_m3_m3 As Object())

        ' The account code filters the usuarios query and is the first field of both the history
        ' and notification arrays.
        Dim codigo_SIA_ap_nt_m3 = array_apertura_m3_nt_m3_m3(0)
        Dim num_part_ap_nt_m3 = array_apertura_m3_nt_m3_m3(1)
        Dim codigo_ap_nt_m3 = array_apertura_m3_nt_m3_m3(2)
        Dim tipo_SIA_ap_nt_m3 = array_apertura_m3_nt_m3_m3(3)
        ' Used as the event label in the normal branch, and passed as the second argument to
        ' verifica_evento.
        Dim cod_sia_norm_m3 = array_apertura_m3_nt_m3_m3(4)
        ' In the past-hours and normal branches this value fills the fifth slot of both arrays.
        ' The after-hours branch puts the literal "2" there instead.
        Dim observ_ap_nt_m3 = array_apertura_m3_nt_m3_m3(5)
        ' Replaces the user name in the generic block below, and is appended to every error log
        ' line.
        Dim descrip_ap_nt_m3 = array_apertura_m3_nt_m3_m3(6)
        Dim particion_ap_nt_m3 = array_apertura_m3_nt_m3_m3(7)
        Dim zona_tipo_ap_nt_m3 = array_apertura_m3_nt_m3_m3(8)
        Dim orig_sia_ap_nt_m3 = array_apertura_m3_nt_m3_m3(9)
        Dim cone_sia_ap_nt_m3 = array_apertura_m3_nt_m3_m3(10)
        Dim codigo_hist_ap_nt_m3 = array_apertura_m3_nt_m3_m3(11)
        Dim num_usuario_ap_nt_m3 = array_apertura_m3_nt_m3_m3(12)
        ' Only its length matters. A value of three or more characters skips the user lookup and
        ' goes straight to the generic block.
        Dim codigo_reporte_app_ap_nt_3 = array_apertura_m3_nt_m3_m3(13)
        ' Fallback event type, applied only when the incoming type is missing or zero.
        Dim mi_parame_m3 = array_apertura_m3_nt_m3_m3(14)

        ' The recordset is closed at Re_Re_Re on normal exits, and by the outer Catch after
        ' failures.
        Dim rs_auto_apto_m3 As New Recordset
        ' Becomes True as soon as a user-based history row has been written. The inner Catch reads
        ' it to avoid writing a second, generic row for the same event.
        Dim registrado_ap_nt_m3 As Boolean = False
        ' Declared with four slots; only indexes 0 to 2 are set and sent, as positions 11 to 13 of
        ' each notification array.
        Dim arr_codigo_ap_m3(3) As String
        arr_codigo_ap_m3(0) = ""
        arr_codigo_ap_m3(1) = ""
        arr_codigo_ap_m3(2) = ""
        Dim zona_usr_ap_m3 As String

        ' The outer Try catches failures in opening the query and anything thrown outside the two
        ' inner blocks, then releases the recordset.
        Try

            ' Val treats an empty or non-numeric type as 0. For example, a type of "" and a
            ' parameter of 5 gives a type of 5, which then appears in parentheses after the name,
            ' as "name - (5)".
            If Val(tipo_SIA_ap_nt_m3) = 0 And mi_parame_m3 > 0 Then
                tipo_SIA_ap_nt_m3 = mi_parame_m3
            End If

            ' Both filter values get "& """ so that a Nothing value becomes an empty string, and
            ' single quotes are doubled so the SQL literal stays closed. For example, O'B becomes
            ' O''B.
            rs_auto_apto_m3.Open("select * from usuarios where cuenta_mst = '" & Replace(codigo_SIA_ap_nt_m3 & "", "'", "''") & "' and num_part = '" & Replace(num_part_ap_nt_m3 & "", "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

Re:

            ' Covers only the user-matching path; its Catch decides whether the generic block
            ' still runs.
            Try

                ' The user lookup runs only for short report codes and only when verifica_evento
                ' accepts the code pair. Otherwise the recordset is opened but never read.
                If Len(codigo_reporte_app_ap_nt_3) < 3 Then
                    If verifica_evento(codigo_ap_nt_m3, cod_sia_norm_m3) = True Then
                        ' Rows are scanned in recordset order, and the first usr value that
                        ' us_zn1_id accepts for the event type wins.
                        Do Until rs_auto_apto_m3.EOF
                            zona_usr_ap_m3 = rs_auto_apto_m3.Fields("usr").Value.ToString()
                            If us_zn1_id(zona_usr_ap_m3, tipo_SIA_ap_nt_m3) = True Then
                                ' The order of the checks sets the class. After hours is tested
                                ' first, so an opening that fuera_apert and pasada_apert would
                                ' both accept is recorded as after hours.
                                If fuera_apert(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3) = True Then
                                    ' The two language branches differ only in the label and the
                                    ' dispatch text. The field order is identical in both.
                                    If idioma = "English" Then
                                        ' Fourteen history fields: account, partition number,
                                        ' code, label, priority, user name with type, partition,
                                        ' zone type, time, date, dispatch text, history code, user
                                        ' number and a trailing Nothing. Converting Now to UTC and
                                        ' back gives local time again, formatted as HH:mm:ss and
                                        ' dd/MM/yyyy.
                                        Dim arr_hist_ap_m3 As String() = {codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_ap_nt_m3, "OPENING AFTER HOURS", "2", rs_auto_apto_m3.Fields("nombre").Value.ToString() & " - (" & tipo_SIA_ap_nt_m3 & ")", particion_ap_nt_m3, zona_tipo_ap_nt_m3, Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", codigo_hist_ap_nt_m3, num_usuario_ap_nt_m3, Nothing}
                                        hist_dat_id(arr_hist_ap_m3)

                                    Else
                                        Dim arr_hist_ap_m3 As String() = {codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_ap_nt_m3, "APERTURA FUERA DE HORARIO", "2", rs_auto_apto_m3.Fields("nombre").Value.ToString() & " - (" & tipo_SIA_ap_nt_m3 & ")", particion_ap_nt_m3, zona_tipo_ap_nt_m3, Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", codigo_hist_ap_nt_m3, num_usuario_ap_nt_m3, Nothing}
                                        hist_dat_id(arr_hist_ap_m3)

                                    End If
                                    ' Set after the history write but before varios_apertura and
                                    ' the thread start. If either of those throws, the inner Catch
                                    ' therefore skips to Re_Re_Re instead of recording the event
                                    ' twice.
                                    registrado_ap_nt_m3 = True
                                    varios_apertura(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, particion_ap_nt_m3, zona_tipo_ap_nt_m3)

                                    If idioma = "English" Then
                                        ' The notification array uses a different order from the
                                        ' history array: account, partition, zone type, label,
                                        ' priority, code, name, partition number, type, two empty
                                        ' strings, the three empty code slots and Nothing.
                                        Dim arr_codigo_ap_comp_m3 As String() = {codigo_SIA_ap_nt_m3, particion_ap_nt_m3, zona_tipo_ap_nt_m3, "OPENING AFTER HOURS", "2", codigo_ap_nt_m3, rs_auto_apto_m3.Fields("nombre").Value.ToString() & " - (" & tipo_SIA_ap_nt_m3 & ")", num_part_ap_nt_m3, tipo_SIA_ap_nt_m3, "", "", arr_codigo_ap_m3(0), arr_codigo_ap_m3(1), arr_codigo_ap_m3(2), Nothing}
                                        ' Each start replaces the shared thread_sms_whats
                                        ' reference. The notifier runs concurrently with the array
                                        ' as its single argument, and this method does not wait
                                        ' for it.
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(arr_codigo_ap_comp_m3)
                                    Else
                                        Dim arr_codigo_ap_comp_m3 As String() = {codigo_SIA_ap_nt_m3, particion_ap_nt_m3, zona_tipo_ap_nt_m3, "APERTURA FUERA DE HORARIO", "2", codigo_ap_nt_m3, rs_auto_apto_m3.Fields("nombre").Value.ToString() & " - (" & tipo_SIA_ap_nt_m3 & ")", num_part_ap_nt_m3, tipo_SIA_ap_nt_m3, "", "", arr_codigo_ap_m3(0), arr_codigo_ap_m3(1), arr_codigo_ap_m3(2), Nothing}
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(arr_codigo_ap_comp_m3)
                                    End If

                                ElseIf pasada_apert(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3) = True Then
                                    If idioma = "English" Then
                                        ' Unlike the after-hours branch, the observation goes in
                                        ' the priority slot here.
                                        Dim arr_hist_ap_m3 As String() = {codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_ap_nt_m3, "OPENING HOURS LAST", observ_ap_nt_m3, rs_auto_apto_m3.Fields("nombre").Value.ToString() & " - (" & tipo_SIA_ap_nt_m3 & ")", particion_ap_nt_m3, zona_tipo_ap_nt_m3, Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", codigo_hist_ap_nt_m3, num_usuario_ap_nt_m3, Nothing}
                                        hist_dat_id(arr_hist_ap_m3)

                                    Else
                                        Dim arr_hist_ap_m3 As String() = {codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_ap_nt_m3, "APERTURA PASADA DE HORARIO", observ_ap_nt_m3, rs_auto_apto_m3.Fields("nombre").Value.ToString() & " - (" & tipo_SIA_ap_nt_m3 & ")", particion_ap_nt_m3, zona_tipo_ap_nt_m3, Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", codigo_hist_ap_nt_m3, num_usuario_ap_nt_m3, Nothing}
                                        hist_dat_id(arr_hist_ap_m3)

                                    End If
                                    registrado_ap_nt_m3 = True
                                    varios_apertura(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, particion_ap_nt_m3, zona_tipo_ap_nt_m3)

                                    If idioma = "English" Then
                                        Dim arr_codigo_ap_comp_m3 As String() = {codigo_SIA_ap_nt_m3, particion_ap_nt_m3, zona_tipo_ap_nt_m3, "OPENING HOURS LAST", observ_ap_nt_m3, codigo_ap_nt_m3, rs_auto_apto_m3.Fields("nombre").Value.ToString() & " - (" & tipo_SIA_ap_nt_m3 & ")", num_part_ap_nt_m3, tipo_SIA_ap_nt_m3, "", "", arr_codigo_ap_m3(0), arr_codigo_ap_m3(1), arr_codigo_ap_m3(2), Nothing}
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(arr_codigo_ap_comp_m3)
                                    Else
                                        Dim arr_codigo_ap_comp_m3 As String() = {codigo_SIA_ap_nt_m3, particion_ap_nt_m3, zona_tipo_ap_nt_m3, "APERTURA PASADA DE HORARIO", observ_ap_nt_m3, codigo_ap_nt_m3, rs_auto_apto_m3.Fields("nombre").Value.ToString() & " - (" & tipo_SIA_ap_nt_m3 & ")", num_part_ap_nt_m3, tipo_SIA_ap_nt_m3, "", "", arr_codigo_ap_m3(0), arr_codigo_ap_m3(1), arr_codigo_ap_m3(2), Nothing}
                                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(arr_codigo_ap_comp_m3)
                                    End If

                                Else
                                    If idioma = "English" Then
                                        ' In the normal branch the normalized event code is the
                                        ' label, so it comes from the caller rather than from a
                                        ' language-specific literal.
                                        Dim arr_hist_ap_m3 As String() = {codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_ap_nt_m3, cod_sia_norm_m3, observ_ap_nt_m3, rs_auto_apto_m3.Fields("nombre").Value.ToString() & " - (" & tipo_SIA_ap_nt_m3 & ")", particion_ap_nt_m3, zona_tipo_ap_nt_m3, Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", codigo_hist_ap_nt_m3, num_usuario_ap_nt_m3, Nothing}
                                        hist_dat_id(arr_hist_ap_m3)

                                    Else
                                        Dim arr_hist_ap_m3 As String() = {codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_ap_nt_m3, cod_sia_norm_m3, observ_ap_nt_m3, rs_auto_apto_m3.Fields("nombre").Value.ToString() & " - (" & tipo_SIA_ap_nt_m3 & ")", particion_ap_nt_m3, zona_tipo_ap_nt_m3, Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", codigo_hist_ap_nt_m3, num_usuario_ap_nt_m3, Nothing}
                                        hist_dat_id(arr_hist_ap_m3)

                                    End If
                                    registrado_ap_nt_m3 = True
                                    varios_apertura(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, particion_ap_nt_m3, zona_tipo_ap_nt_m3)

                                    ' The notification has no language split here because none of
                                    ' its fields is a literal label.
                                    Dim arr_codigo_ap_comp_m3 As String() = {codigo_SIA_ap_nt_m3, particion_ap_nt_m3, zona_tipo_ap_nt_m3, cod_sia_norm_m3, observ_ap_nt_m3, codigo_ap_nt_m3, rs_auto_apto_m3.Fields("nombre").Value.ToString() & " - (" & tipo_SIA_ap_nt_m3 & ")", num_part_ap_nt_m3, tipo_SIA_ap_nt_m3, "", "", arr_codigo_ap_m3(0), arr_codigo_ap_m3(1), arr_codigo_ap_m3(2), Nothing}
                                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(arr_codigo_ap_comp_m3)

                                End If
                                ' Jumping past the generic block limits the work to one matched
                                ' user. No further rows are scanned and no second history row is
                                ' written.
                                GoTo Re_Re_Re
                            End If

                            ' Runs only when us_zn1_id rejects the current row. An account with no
                            ' qualifying row leaves the loop and falls through to the generic
                            ' block.
                            rs_auto_apto_m3.MoveNext()
                        Loop
                    End If
                End If

            Catch ex As Exception
                ' The legacy Err object is reset and the message logged with the account,
                ' partition and code. Execution then continues into the generic block below,
                ' unless a matched user's history was already written.
                Err.Clear()
                ' The context text identifies this user-path failure, apart from the generic
                ' block's "Fuera Apert" log and the outer log.
                Call errors_log(ex.Message, "Servicio Eventos - Module2.3 - AperturaNT - codigo_SIA_ap_nt_m3 - " & codigo_SIA_ap_nt_m3 & " - " & particion_ap_nt_m3 & " num_part: " & num_part_ap_nt_m3 & " codigo: " & codigo_ap_nt_m3 & " particion:" & zona_tipo_ap_nt_m3 & " descrip: " & descrip_ap_nt_m3)
                If registrado_ap_nt_m3 Then GoTo Re_Re_Re
            End Try

' Execution gets here when the report code has three or more characters, when verifica_evento is
' false, when no user row passes us_zn1_id, or when the block above threw before a user's history
' was written. The opening is then recorded with the event description in place of a user name.
Re_Re:

            ' Mirrors the three-way classification of the user path, but puts the event
            ' description where the user name was. It is the only recording path when the user
            ' lookup is skipped or finds no one.
            Try

                ' fuera_apert and pasada_apert are called again here, so their answers at this
                ' moment decide the class, not those from the earlier loop.
                If fuera_apert(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3) = True Then
                    If idioma = "English" Then
                        Dim arr_hist_ap_m3 As String() = {codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_ap_nt_m3, "OPENING AFTER HOURS", "2", descrip_ap_nt_m3 & " - (" & tipo_SIA_ap_nt_m3 & ")", particion_ap_nt_m3, zona_tipo_ap_nt_m3, Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", codigo_hist_ap_nt_m3, num_usuario_ap_nt_m3, Nothing}
                        hist_dat_id(arr_hist_ap_m3)

                    Else
                        Dim arr_hist_ap_m3 As String() = {codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_ap_nt_m3, "APERTURA FUERA DE HORARIO", "2", descrip_ap_nt_m3 & " - (" & tipo_SIA_ap_nt_m3 & ")", particion_ap_nt_m3, zona_tipo_ap_nt_m3, Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", codigo_hist_ap_nt_m3, num_usuario_ap_nt_m3, Nothing}
                        hist_dat_id(arr_hist_ap_m3)

                    End If

                    ' Unlike the user path, no flag is set here. A failure in varios_apertura or
                    ' in the thread start is only logged, and the history row already written
                    ' stays in place.
                    varios_apertura(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, particion_ap_nt_m3, zona_tipo_ap_nt_m3)

                    If idioma = "English" Then
                        Dim arr_codigo_ap_comp_m3 As String() = {codigo_SIA_ap_nt_m3, particion_ap_nt_m3, zona_tipo_ap_nt_m3, "OPENING AFTER HOURS", "2", codigo_ap_nt_m3, descrip_ap_nt_m3 & " - (" & tipo_SIA_ap_nt_m3 & ")", num_part_ap_nt_m3, tipo_SIA_ap_nt_m3, "", "", arr_codigo_ap_m3(0), arr_codigo_ap_m3(1), arr_codigo_ap_m3(2), Nothing}
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(arr_codigo_ap_comp_m3)

                    Else
                        Dim arr_codigo_ap_comp_m3 As String() = {codigo_SIA_ap_nt_m3, particion_ap_nt_m3, zona_tipo_ap_nt_m3, "APERTURA FUERA DE HORARIO", "2", codigo_ap_nt_m3, descrip_ap_nt_m3 & " - (" & tipo_SIA_ap_nt_m3 & ")", num_part_ap_nt_m3, tipo_SIA_ap_nt_m3, "", "", arr_codigo_ap_m3(0), arr_codigo_ap_m3(1), arr_codigo_ap_m3(2), Nothing}
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(arr_codigo_ap_comp_m3)

                    End If

                ElseIf pasada_apert(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3) = True Then
                    If idioma = "English" Then
                        ' The field positions match the user path exactly. The only change is that
                        ' slot 5 holds the description instead of the user's name.
                        Dim arr_hist_ap_m3 As String() = {codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_ap_nt_m3, "OPENING HOURS LAST", observ_ap_nt_m3, descrip_ap_nt_m3 & " - (" & tipo_SIA_ap_nt_m3 & ")", particion_ap_nt_m3, zona_tipo_ap_nt_m3, Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", codigo_hist_ap_nt_m3, num_usuario_ap_nt_m3, Nothing}
                        hist_dat_id(arr_hist_ap_m3)

                    Else
                        Dim arr_hist_ap_m3 As String() = {codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_ap_nt_m3, "APERTURA PASADA DE HORARIO", observ_ap_nt_m3, descrip_ap_nt_m3 & " - (" & tipo_SIA_ap_nt_m3 & ")", particion_ap_nt_m3, zona_tipo_ap_nt_m3, Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", codigo_hist_ap_nt_m3, num_usuario_ap_nt_m3, Nothing}
                        hist_dat_id(arr_hist_ap_m3)

                    End If

                    varios_apertura(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, particion_ap_nt_m3, zona_tipo_ap_nt_m3)

                    If idioma = "English" Then
                        Dim arr_codigo_ap_comp_m3 As String() = {codigo_SIA_ap_nt_m3, particion_ap_nt_m3, zona_tipo_ap_nt_m3, "OPENING HOURS LAST", observ_ap_nt_m3, codigo_ap_nt_m3, descrip_ap_nt_m3 & " - (" & tipo_SIA_ap_nt_m3 & ")", num_part_ap_nt_m3, tipo_SIA_ap_nt_m3, "", "", arr_codigo_ap_m3(0), arr_codigo_ap_m3(1), arr_codigo_ap_m3(2), Nothing}
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(arr_codigo_ap_comp_m3)

                    Else
                        Dim arr_codigo_ap_comp_m3 As String() = {codigo_SIA_ap_nt_m3, particion_ap_nt_m3, zona_tipo_ap_nt_m3, "APERTURA PASADA DE HORARIO", observ_ap_nt_m3, codigo_ap_nt_m3, descrip_ap_nt_m3 & " - (" & tipo_SIA_ap_nt_m3 & ")", num_part_ap_nt_m3, tipo_SIA_ap_nt_m3, "", "", arr_codigo_ap_m3(0), arr_codigo_ap_m3(1), arr_codigo_ap_m3(2), Nothing}
                        thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(arr_codigo_ap_comp_m3)

                    End If

                Else
                    If idioma = "English" Then
                        ' The normal label comes from the normalized event code, as in the user
                        ' path.
                        Dim arr_hist_ap_m3 As String() = {codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_ap_nt_m3, cod_sia_norm_m3, observ_ap_nt_m3, descrip_ap_nt_m3 & " - (" & tipo_SIA_ap_nt_m3 & ")", particion_ap_nt_m3, zona_tipo_ap_nt_m3, Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", codigo_hist_ap_nt_m3, num_usuario_ap_nt_m3, Nothing}
                        hist_dat_id(arr_hist_ap_m3)

                    Else
                        Dim arr_hist_ap_m3 As String() = {codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, codigo_ap_nt_m3, cod_sia_norm_m3, observ_ap_nt_m3, descrip_ap_nt_m3 & " - (" & tipo_SIA_ap_nt_m3 & ")", particion_ap_nt_m3, zona_tipo_ap_nt_m3, Format((Now).ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format((Now).ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", codigo_hist_ap_nt_m3, num_usuario_ap_nt_m3, Nothing}
                        hist_dat_id(arr_hist_ap_m3)

                    End If

                    varios_apertura(codigo_SIA_ap_nt_m3, num_part_ap_nt_m3, particion_ap_nt_m3, zona_tipo_ap_nt_m3)

                    ' The normal-branch notification follows the same 15-field layout as the other
                    ' branches.
                    Dim arr_codigo_ap_comp_m3 As String() = {codigo_SIA_ap_nt_m3, particion_ap_nt_m3, zona_tipo_ap_nt_m3, cod_sia_norm_m3, observ_ap_nt_m3, codigo_ap_nt_m3, descrip_ap_nt_m3 & " - (" & tipo_SIA_ap_nt_m3 & ")", num_part_ap_nt_m3, tipo_SIA_ap_nt_m3, "", "", arr_codigo_ap_m3(0), arr_codigo_ap_m3(1), arr_codigo_ap_m3(2), Nothing}
                    thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(arr_codigo_ap_comp_m3)

                End If

            Catch ex As Exception
                ' Failures here are logged and execution continues to Re_Re_Re, so the recordset
                ' still gets closed.
                Err.Clear()
                Call errors_log(ex.Message, "Servicio Eventos - Module2.3 - AperturaNT - Fuera Apert " & codigo_SIA_ap_nt_m3 & " - " & particion_ap_nt_m3 & " num_part: " & num_part_ap_nt_m3 & " codigo: " & codigo_ap_nt_m3 & " particion:" & zona_tipo_ap_nt_m3 & " descrip: " & descrip_ap_nt_m3)
            End Try

' Both the early jump from a matched user and normal completion of the generic block reach this
' label.
Re_Re_Re:

            ' Closes the recordset from the query above on every path that did not throw outside
            ' the inner blocks.
            rs_auto_apto_m3.Close()

        Catch ex As Exception
            ' Reached when the query fails to open or the close at Re_Re_Re throws. No history or
            ' notification is written from here.
            Err.Clear()

            If Not rs_auto_apto_m3 Is Nothing Then
                ' State is checked before closing because closing a recordset that never opened
                ' would throw again inside the handler.
                If rs_auto_apto_m3.State > 0 Then
                    ' Clearing the Filter before Close returns the recordset to an unfiltered
                    ' state before it is released.
                    rs_auto_apto_m3.Filter = ""
                    rs_auto_apto_m3.Close()
                End If
                rs_auto_apto_m3 = Nothing
            End If

            ' Logged after cleanup, so a failure in logging does not leave the recordset open.
            Call errors_log(ex.Message, "Servicio Eventos - Module2.3 - AperturaNT - " & codigo_SIA_ap_nt_m3 & " - " & particion_ap_nt_m3 & " num_part: " & num_part_ap_nt_m3 & " codigo: " & codigo_ap_nt_m3 & " particion:" & zona_tipo_ap_nt_m3 & " descrip: " & descrip_ap_nt_m3)
        End Try

    End Sub

End Module
