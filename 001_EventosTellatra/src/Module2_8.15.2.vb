' Turns one incoming event, passed as a 16-slot object array, into a stored record and a
' background notification. cierre_CID first tries to attribute the event to a row from usuarios
' with the same cuenta_mst and num_part that us_zn1_id accepts. If no row qualifies, the event is
' attributed to the partition number instead. In both paths a lookup in deshabilita_est chooses
' between temp_dat_id_m8 (no row found) and hist_dat_id_m8 (row found, stamped with the current
' local time and an automatic-dispatch note). varios_cierre then runs,
' verifica_group_sms_mail_notify is started on a new thread, and errors inside the Try go to
' errors_log instead of the caller.
Imports System.ServiceProcess
Imports Eventos_Tellatra.Module1
Imports System.Threading

Partial Module Module2_8


    ''' <summary>
    ''' Each step that can fail on its own has its own Try, so one failed write does not stop the
    ''' steps after it. The stored label is the fixed closing-past text when pasada_cierre returns
    ''' True for the account and partition, and tipo_dsc_m8 otherwise.
    ''' </summary>
    Private Sub cierre_CID(array_cierre_cid_m8 As Object())
        ' Slots 0 to 15 are read by fixed position, so callers must pass at least 16 elements. A
        ' shorter array throws here, before the Try, and the exception reaches the caller.
        Dim cuenta_mst_m8 As Object = array_cierre_cid_m8(0)
        Dim num_part_m8 As Object = array_cierre_cid_m8(1)
        Dim codigo_m8 As Object = array_cierre_cid_m8(2)
        Dim id_auto_m8 As Object = array_cierre_cid_m8(3)
        Dim tipo_dsc_m8 As Object = array_cierre_cid_m8(4)
        Dim nombre_m8 As Object = array_cierre_cid_m8(5)
        Dim particion_num_m8 As Object = array_cierre_cid_m8(6)
        Dim descripcion_m8 As Object = array_cierre_cid_m8(7)
        Dim particion_txt_m8 As Object = array_cierre_cid_m8(8)
        Dim fecha_parte_m8 As Object = array_cierre_cid_m8(9)
        Dim hora_parte_m8 As Object = array_cierre_cid_m8(10)
        Dim dsc_sist_m8 As Object = array_cierre_cid_m8(11)
        Dim dsc_event_m8 As Object = array_cierre_cid_m8(12)
        Dim dsc_event_inst_m8 As Object = array_cierre_cid_m8(13)
        Dim dsc_event_var_m8 As Object = array_cierre_cid_m8(14)
        Dim seq_sist_m8 As Object = array_cierre_cid_m8(15)


        ' Opened only inside the Try; it is closed at fin_cierre_m8 on success, or by the outer
        ' Catch when its State shows it open.
        Dim Un_recordset_m8 As New ADODB.Recordset
        Dim Un_recordset_varios_m8 As ADODB.Recordset
        ' Four slots (0 to 3); the first three are set to empty strings and copied into slots 11
        ' to 13 of each alert array, so those alert fields stay empty.
        Dim Array_alerts_m8_2(3) As String
        Array_alerts_m8_2(0) = ""
        Array_alerts_m8_2(1) = ""
        Array_alerts_m8_2(2) = ""

        Try
            ' Val turns a missing or non-numeric id into 0, so an id of "0" with seq_sist_m8 = 7
            ' becomes 7, and labels later read like "name - (7)".
            If ((Val(id_auto_m8)) = 0 And seq_sist_m8 > 0) Then
                id_auto_m8 = seq_sist_m8
            End If

            ' Single quotes are doubled and Nothing becomes "" before the values go into the SQL
            ' text; for example a'b becomes a''b.
            Un_recordset_m8.Open("select * from usuarios where cuenta_mst = '" & Replace(cuenta_mst_m8 & "", "'", "''") & "' and num_part = '" & Replace(num_part_m8 & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' Errors inside the user search are logged here and do not end the method; control
            ' falls through to the partition-based path below, so the event is still stored.
            Try
                ' The user search runs only when dsc_event_var_m8 is shorter than three characters
                ' (Nothing counts as length 0) and verifica_evento accepts the code and type; a
                ' value such as "ABC" goes straight to the partition-based path.
                If (Len(dsc_event_var_m8) < 3 AndAlso verifica_evento(codigo_m8, tipo_dsc_m8)) Then
                    While Un_recordset_m8.EOF <> True
                        ' The usr field of each row must convert to Integer, or the inner Catch
                        ' takes over; us_zn1_id decides whether that user goes with id_auto_m8.
                        If us_zn1_id(CInt(Un_recordset_m8.Fields("usr").Value.ToString), id_auto_m8) Then

                            Un_recordset_varios_m8 = New ADODB.Recordset
                            ' The match uses slot 9 of the input array; whether any row comes back
                            ' decides the storage route below.
                            Un_recordset_varios_m8.Open("select * from deshabilita_est where numero = '" & Replace(fecha_parte_m8 & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                            ' No matching row sends the event to temp_dat_id_m8 with status "C"
                            ' and an empty slot 13; a matching row sends it to hist_dat_id_m8 in
                            ' the Else branch.
                            If Un_recordset_varios_m8.EOF Then
                                Try

                                    ' idioma equal to "English" picks the English closing-past
                                    ' text; any other value picks the Spanish one.
                                    If (pasada_cierre(cuenta_mst_m8, num_part_m8) = True) Then
                                        If idioma = "English" Then
                                            temp_dat_id_m8(New String() {cuenta_mst_m8, descripcion_m8, particion_txt_m8, "CLOSING TIME PAST", nombre_m8, codigo_m8 & " - (" & hora_parte_m8 & ")", Un_recordset_m8.Fields("nombre").Value.ToString & " - (" & id_auto_m8 & ")", num_part_m8, fecha_parte_m8, "C", dsc_sist_m8, dsc_event_m8, dsc_event_inst_m8, "", Nothing})
                                        Else
                                            temp_dat_id_m8(New String() {cuenta_mst_m8, descripcion_m8, particion_txt_m8, "CIERRE PASADO DE HORARIO", nombre_m8, codigo_m8 & " - (" & hora_parte_m8 & ")", Un_recordset_m8.Fields("nombre").Value.ToString & " - (" & id_auto_m8 & ")", num_part_m8, fecha_parte_m8, "C", dsc_sist_m8, dsc_event_m8, dsc_event_inst_m8, "", Nothing})
                                        End If
                                    Else
                                        ' When the closing is not past, tipo_dsc_m8 is stored as
                                        ' is, so no language choice is needed. Slot 5 joins the
                                        ' code with the hour part, e.g. code E1 and hour 10:15
                                        ' give "E1 - (10:15)".
                                        temp_dat_id_m8(New String() {cuenta_mst_m8, descripcion_m8, particion_txt_m8, tipo_dsc_m8, nombre_m8, codigo_m8 & " - (" & hora_parte_m8 & ")", Un_recordset_m8.Fields("nombre").Value.ToString & " - (" & id_auto_m8 & ")", num_part_m8, fecha_parte_m8, "C", dsc_sist_m8, dsc_event_m8, dsc_event_inst_m8, "", Nothing})
                                    End If
                                Catch ex_temp As Exception
                                    Err.Clear()
                                    errors_log(ex_temp.Message, "Servicio Eventos - Module2.8 - Pasada Cierre - Cierre_CID")
                                End Try

                                Try
                                    ' Runs after the record is written and in its own Try, so a
                                    ' failure here is logged without undoing the stored event.
                                    varios_cierre(cuenta_mst_m8, num_part_m8, descripcion_m8, particion_txt_m8)
                                Catch ex_hist As Exception
                                    Err.Clear()
                                    errors_log(ex_hist.Message, "Servicio Eventos - Module2.8 - Varios Cierre - Cierre_CID")
                                End Try
                            Else
                                Try
                                    ' Same label choice as the temp_dat_id_m8 branch, but history
                                    ' records also carry the automatic-dispatch note in the chosen
                                    ' language, even when the label is tipo_dsc_m8.
                                    If (pasada_cierre(cuenta_mst_m8, num_part_m8) = True) Then
                                        If idioma = "English" Then
                                            ' Time and date come from the local clock at the
                                            ' moment of writing (HH:mm:ss and dd/MM/yyyy), not
                                            ' from the event's own hour and date slots; converting
                                            ' to UTC and back gives local time again.
                                            hist_dat_id_m8(New String() {cuenta_mst_m8, num_part_m8, codigo_m8, "CLOSING TIME PAST", nombre_m8, Un_recordset_m8.Fields("nombre").Value.ToString & " - (" & id_auto_m8 & ")", descripcion_m8, particion_txt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", dsc_event_m8, dsc_event_inst_m8, Nothing})
                                        Else
                                            hist_dat_id_m8(New String() {cuenta_mst_m8, num_part_m8, codigo_m8, "CIERRE PASADO DE HORARIO", nombre_m8, Un_recordset_m8.Fields("nombre").Value.ToString & " - (" & id_auto_m8 & ")", descripcion_m8, particion_txt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", dsc_event_m8, dsc_event_inst_m8, Nothing})
                                        End If

                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id_m8(New String() {cuenta_mst_m8, num_part_m8, codigo_m8, tipo_dsc_m8, nombre_m8, Un_recordset_m8.Fields("nombre").Value.ToString & " - (" & id_auto_m8 & ")", descripcion_m8, particion_txt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", dsc_event_m8, dsc_event_inst_m8, Nothing})
                                        Else
                                            hist_dat_id_m8(New String() {cuenta_mst_m8, num_part_m8, codigo_m8, tipo_dsc_m8, nombre_m8, Un_recordset_m8.Fields("nombre").Value.ToString & " - (" & id_auto_m8 & ")", descripcion_m8, particion_txt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", dsc_event_m8, dsc_event_inst_m8, Nothing})
                                        End If
                                    End If
                                Catch ex_temp As Exception
                                    Err.Clear()
                                    errors_log(ex_temp.Message, "Servicio Eventos - Module2.8 - Pasada Cierre - Cierre_CID")
                                End Try
                                Try
                                    varios_cierre(cuenta_mst_m8, num_part_m8, descripcion_m8, particion_txt_m8)
                                Catch ex_hist As Exception
                                    Err.Clear()
                                    errors_log(ex_hist.Message, "Servicio Eventos - Module2.8 - Varios Cierre - Cierre_CID")
                                End Try
                            End If

                            ' Closed on both branches before the alert array is built and the
                            ' notification thread starts.
                            Un_recordset_varios_m8.Close()

                            ' Dim (14) gives 15 slots, 0 to 14; slot 14 stays Nothing and slots 9
                            ' and 10 are empty strings. Slot 6 repeats the user label used in the
                            ' stored record.
                            Dim Array_alerts_m8(14) As String
                            Array_alerts_m8(0) = cuenta_mst_m8
                            Array_alerts_m8(1) = descripcion_m8
                            Array_alerts_m8(2) = particion_txt_m8
                            Array_alerts_m8(3) = tipo_dsc_m8
                            Array_alerts_m8(4) = nombre_m8
                            Array_alerts_m8(5) = codigo_m8
                            Array_alerts_m8(6) = Un_recordset_m8.Fields("nombre").Value.ToString & " - (" & id_auto_m8 & ")"
                            Array_alerts_m8(7) = num_part_m8
                            Array_alerts_m8(8) = id_auto_m8
                            Array_alerts_m8(9) = ""
                            Array_alerts_m8(10) = ""
                            Array_alerts_m8(11) = Array_alerts_m8_2(0)
                            Array_alerts_m8(12) = Array_alerts_m8_2(1)
                            Array_alerts_m8(13) = Array_alerts_m8_2(2)

                            ' Thread.Start(Object) hands the array over as the single argument, so
                            ' the notification runs in parallel and this method does not wait for
                            ' it; thread_sms_whats is overwritten with each new thread.
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(Array_alerts_m8)
                            ' Ends the loop after the first accepted user and skips the
                            ' partition-based path, so this path yields one record and one
                            ' notification per call.
                            GoTo fin_cierre_m8

                        End If

                        ' Reached only for rows us_zn1_id rejects; if every row is rejected, or
                        ' there are no rows, the loop ends and the partition-based path runs.
                        Un_recordset_m8.MoveNext()
                    End While

                End If
            Catch ex_inst As Exception
                ' Err.Clear resets the legacy Err object; the log text carries account, partition
                ' and code so the failed event can be traced.
                Err.Clear()
                errors_log(ex_inst.Message, "Servicio Eventos - Module2.8 - codigo_SIA_CI_m8 - " & cuenta_mst_m8 & " - " & descripcion_m8 & " num_part: " & num_part_m8 & " codigo: " & codigo_m8 & " particion:" & particion_txt_m8 & " descrip: " & particion_num_m8)
            End Try
            ' Partition-based path, reached when the user search is skipped, finds no accepted
            ' user, or fails. It repeats the same deshabilita_est check and storage choice.
            Un_recordset_varios_m8 = New ADODB.Recordset
            Un_recordset_varios_m8.Open("select * from deshabilita_est where numero = '" & Replace(fecha_parte_m8 & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Un_recordset_varios_m8.EOF Then
                Try
                    If (pasada_cierre(cuenta_mst_m8, num_part_m8) = True) Then

                        If idioma = "English" Then
                            ' Here slot 6 holds the partition number with the id instead of a user
                            ' name, e.g. partition 2 and id 7 give "2 - (7)".
                            temp_dat_id_m8(New String() {cuenta_mst_m8, descripcion_m8, particion_txt_m8, "CLOSING TIME PAST", nombre_m8, codigo_m8 & " - (" & hora_parte_m8 & ")", particion_num_m8 & " - (" & id_auto_m8 & ")", num_part_m8, fecha_parte_m8, "C", dsc_sist_m8, dsc_event_m8, dsc_event_inst_m8, "", Nothing})
                        Else
                            temp_dat_id_m8(New String() {cuenta_mst_m8, descripcion_m8, particion_txt_m8, "CIERRE PASADO DE HORARIO", nombre_m8, codigo_m8 & " - (" & hora_parte_m8 & ")", particion_num_m8 & " - (" & id_auto_m8 & ")", num_part_m8, fecha_parte_m8, "C", dsc_sist_m8, dsc_event_m8, dsc_event_inst_m8, "", Nothing})
                        End If
                    Else
                        temp_dat_id_m8(New String() {cuenta_mst_m8, descripcion_m8, particion_txt_m8, tipo_dsc_m8, nombre_m8, codigo_m8 & " - (" & hora_parte_m8 & ")", particion_num_m8 & " - (" & id_auto_m8 & ")", num_part_m8, fecha_parte_m8, "C", dsc_sist_m8, dsc_event_m8, dsc_event_inst_m8, "", Nothing})
                    End If
                Catch ex_temp As Exception
                    Err.Clear()
                    errors_log(ex_temp.Message, "Servicio Eventos - Module2.8 - Pasada Cierre - Cierre_CID - " & cuenta_mst_m8 & " - " & descripcion_m8 & " num_part: " & num_part_m8 & " codigo: " & codigo_m8 & " particion:" & particion_txt_m8 & " descrip: " & particion_num_m8)
                End Try
                Try
                    varios_cierre(cuenta_mst_m8, num_part_m8, descripcion_m8, particion_txt_m8)
                Catch ex_hist As Exception
                    Err.Clear()
                    errors_log(ex_hist.Message, "Servicio Eventos - Module2.8 - Varios Cierre - Cierre_CID - " & cuenta_mst_m8 & " - " & descripcion_m8 & " num_part: " & num_part_m8 & " codigo: " & codigo_m8 & " particion:" & particion_txt_m8 & " descrip: " & particion_num_m8)
                End Try
            Else
                Try

                    If (pasada_cierre(cuenta_mst_m8, num_part_m8) = True) Then
                        If idioma = "English" Then
                            ' Uses the same local-time stamp and dispatch note as the user path,
                            ' with the partition label in slot 5.
                            hist_dat_id_m8(New String() {cuenta_mst_m8, num_part_m8, codigo_m8, "CLOSING TIME PAST", nombre_m8, particion_num_m8 & " - (" & id_auto_m8 & ")", descripcion_m8, particion_txt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", dsc_event_m8, dsc_event_inst_m8, Nothing})
                        Else
                            hist_dat_id_m8(New String() {cuenta_mst_m8, num_part_m8, codigo_m8, "CIERRE PASADO DE HORARIO", nombre_m8, particion_num_m8 & " - (" & id_auto_m8 & ")", descripcion_m8, particion_txt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", dsc_event_m8, dsc_event_inst_m8, Nothing})
                        End If

                    Else
                        If idioma = "English" Then
                            hist_dat_id_m8(New String() {cuenta_mst_m8, num_part_m8, codigo_m8, tipo_dsc_m8, nombre_m8, particion_num_m8 & " - (" & id_auto_m8 & ")", descripcion_m8, particion_txt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", dsc_event_m8, dsc_event_inst_m8, Nothing})
                        Else
                            hist_dat_id_m8(New String() {cuenta_mst_m8, num_part_m8, codigo_m8, tipo_dsc_m8, nombre_m8, particion_num_m8 & " - (" & id_auto_m8 & ")", descripcion_m8, particion_txt_m8, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", dsc_event_m8, dsc_event_inst_m8, Nothing})
                        End If
                    End If
                Catch ex_hist As Exception
                    Err.Clear()
                    errors_log(ex_hist.Message, "Servicio Eventos - Module2.8 - Pasada Cierre - Cierre_CID - " & cuenta_mst_m8 & " - " & descripcion_m8 & " num_part: " & num_part_m8 & " codigo: " & codigo_m8 & " particion:" & particion_txt_m8 & " descrip: " & particion_num_m8)
                End Try
                Try
                    varios_cierre(cuenta_mst_m8, num_part_m8, descripcion_m8, particion_txt_m8)
                Catch ex_hist As Exception
                    Err.Clear()
                    errors_log(ex_hist.Message, "Servicio Eventos - Module2.8 - Varios Cierre - Cierre_CID - " & cuenta_mst_m8 & " - " & descripcion_m8 & " num_part: " & num_part_m8 & " codigo: " & codigo_m8 & " particion:" & particion_txt_m8 & " descrip: " & particion_num_m8)
                End Try
            End If
            ' If the deshabilita_est query itself throws, the outer Catch handles it and no
            ' notification is started for this event.
            Un_recordset_varios_m8.Close()

            ' Same 15-slot layout as Array_alerts_m8, except that slot 6 carries the partition
            ' label.
            Dim Array_alerts_fin_m8(14) As String
            Array_alerts_fin_m8(0) = cuenta_mst_m8
            Array_alerts_fin_m8(1) = descripcion_m8
            Array_alerts_fin_m8(2) = particion_txt_m8
            Array_alerts_fin_m8(3) = tipo_dsc_m8
            Array_alerts_fin_m8(4) = nombre_m8
            Array_alerts_fin_m8(5) = codigo_m8
            Array_alerts_fin_m8(6) = particion_num_m8 & " - (" & id_auto_m8 & ")"
            Array_alerts_fin_m8(7) = num_part_m8
            Array_alerts_fin_m8(8) = id_auto_m8
            Array_alerts_fin_m8(9) = ""
            Array_alerts_fin_m8(10) = ""
            Array_alerts_fin_m8(11) = Array_alerts_m8_2(0)
            Array_alerts_fin_m8(12) = Array_alerts_m8_2(1)
            Array_alerts_fin_m8(13) = Array_alerts_m8_2(2)

            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(Array_alerts_fin_m8)
' Both paths meet here, so the users recordset is closed once, whichever path ran.
fin_cierre_m8:
            Un_recordset_m8.Close()

        Catch ex As Exception
            ' Errors outside the inner Try blocks end here: the recordset is closed only when
            ' State is above 0 (open), its Filter is cleared first, and the reference is released.
            Err.Clear()
            If Un_recordset_m8 IsNot Nothing Then
                If Un_recordset_m8.State > 0 Then
                    Un_recordset_m8.Filter = ""
                    Un_recordset_m8.Close()
                End If
                Un_recordset_m8 = Nothing
            End If

            errors_log(ex.Message, "Servicio Eventos - Module2.8 -  Cierre_CID - " & cuenta_mst_m8 & " - " & descripcion_m8 & " num_part: " & num_part_m8 & " codigo: " & codigo_m8 & " particion:" & particion_txt_m8 & " descrip: " & particion_num_m8)
            ' Besides errors_log, a short entry with the event code is written to
            ' eventlog_control.
            eventlog_control.WriteEntry("Module2.8 - Cierre_CID " & codigo_m8)
        End Try

    End Sub

End Module
