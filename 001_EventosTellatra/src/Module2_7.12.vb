Partial Module Module2_7

    ''' <summary>
    ''' Handles one opening event passed as an Object array of at least 15 slots, unpacked by index
    ''' 0 to 14 below. It first looks for a user row of the account and partition that passes
    ''' us_zn1_id. On a match, that user's name labels the history entry and the notification, and
    ''' the method jumps to the exit. With no match, no rows, unmet preconditions or an error in
    ''' that pass, a fallback pass runs and labels the event with str_nom_usu instead.
    ''' </summary>
    Friend Sub apertura_NT(ByVal array_apertura_m7_nt_m7_m7 As Object())
        Dim str_cta_central As Object = array_apertura_m7_nt_m7_m7(0)
        Dim str_num_part As Object = array_apertura_m7_nt_m7_m7(1)
        Dim str_codigo As Object = array_apertura_m7_nt_m7_m7(2)
        Dim str_area As Object = array_apertura_m7_nt_m7_m7(3)
        Dim str_evento As Object = array_apertura_m7_nt_m7_m7(4)
        Dim str_prioridad As Object = array_apertura_m7_nt_m7_m7(5)
        ' str_nom_usu is used only by the fallback pass and in the error log messages.
        Dim str_nom_usu As Object = array_apertura_m7_nt_m7_m7(6)
        Dim str_zona As Object = array_apertura_m7_nt_m7_m7(7)
        Dim str_part As Object = array_apertura_m7_nt_m7_m7(8)
        Dim str_tel_fijo As Object = array_apertura_m7_nt_m7_m7(9)
        Dim str_tel_movil As Object = array_apertura_m7_nt_m7_m7(10)
        Dim str_user_mov_id As Object = array_apertura_m7_nt_m7_m7(11)
        Dim str_id_sucscrip As Object = array_apertura_m7_nt_m7_m7(12)
        ' str_comen_instal matters only through its length, which gates the per-user lookup.
        Dim str_comen_instal As Object = array_apertura_m7_nt_m7_m7(13)
        ' str_area_zona is used only to replace str_area when that reads as zero.
        Dim str_area_zona As Object = array_apertura_m7_nt_m7_m7(14)
        ' The recordset is opened on dbs. It is closed at the exit label on the normal path and in
        ' the outer handler on failure.
        Dim dataset_ap_nt_m7 As ADODB.Recordset = New ADODB.Recordset
        Dim registrado_ap_nt_m7 As Boolean = False
        ' Declared with upper bound 3, so it holds four slots. Only 0 to 2 are set to empty
        ' strings, and only those three are forwarded, as positions 11 to 13 of every notification
        ' array.
        Dim array_datos_nt_m7_nt_m7(3) As String
        array_datos_nt_m7_nt_m7(0) = ""
        array_datos_nt_m7_nt_m7(1) = ""
        array_datos_nt_m7_nt_m7(2) = ""
        Try
            ' When no area is given, the zone's area is used instead. Example: str_area "0" and
            ' str_area_zona 4 give str_area 4, which then feeds the us_zn1_id check and the "name
            ' - (4)" label. And does not short-circuit, so str_area_zona is compared even when
            ' Val(str_area) is nonzero.
            If (Val(str_area) = 0 And str_area_zona > 0) Then
                str_area = str_area_zona
            End If
            ' Account and partition are embedded as quoted literals. Appending "" turns Nothing
            ' into an empty string, and Replace doubles any single quote, so O'Neil becomes
            ' O''Neil inside the SQL. Rows are only read.
            dataset_ap_nt_m7.Open("select * from usuarios where cuenta_mst = '" & Replace(str_cta_central & "", "'", "''") & "' and num_part = '" & Replace(str_num_part & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Try
                ' The per-user lookup runs only when the installer comment is shorter than three
                ' characters and verifica_evento accepts the code and event. Otherwise control
                ' goes straight to the fallback pass. Len of Nothing is 0, so a missing comment
                ' passes the length test.
                If (Len(str_comen_instal) < 3 AndAlso (verifica_evento(str_codigo, str_evento))) Then
                    While Not dataset_ap_nt_m7.EOF
                        ' The first row whose usr value passes us_zn1_id for the area decides the
                        ' outcome. Later rows are never examined, because every branch ends in the
                        ' GoTo below.
                        If (us_zn1_id(dataset_ap_nt_m7.Fields("usr").Value.ToString, str_area)) Then
                            ' fuera_apert is tested before pasada_apert, so when both would be
                            ' true the event is recorded as after hours. This branch forces
                            ' priority "2", while the late and normal branches keep str_prioridad.
                            If (fuera_apert(str_cta_central, str_num_part)) Then
                                If (idioma = "English") Then
                                    ' The history array carries, in order: str_cta_central,
                                    ' str_num_part, str_codigo, the event text, the priority, a
                                    ' "name - (area)" label, str_zona, str_part, time as HH:mm:ss,
                                    ' date as dd/MM/yyyy, a dispatch note, str_user_mov_id,
                                    ' str_id_sucscrip and a trailing Nothing. Converting Now to
                                    ' UTC and back yields local time.
                                    hist_dat_id(New String() {str_cta_central, str_num_part, str_codigo, "OPENING AFTER HOURS", "2", dataset_ap_nt_m7.Fields("nombre").Value.ToString & " - (" & str_area & ")", str_zona, str_part, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", str_user_mov_id, str_id_sucscrip, Nothing})
                                Else
                                    hist_dat_id(New String() {str_cta_central, str_num_part, str_codigo, "APERTURA FUERA DE HORARIO", "2", dataset_ap_nt_m7.Fields("nombre").Value.ToString & " - (" & str_area & ")", str_zona, str_part, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", str_user_mov_id, str_id_sucscrip, Nothing})
                                End If
                                registrado_ap_nt_m7 = True
                                ' In all six outcome branches, varios_apertura runs after the
                                ' history write and before the notification thread starts.
                                varios_apertura(str_cta_central, str_num_part, str_zona, str_part)
                                If (idioma = "English") Then
                                    ' The notification array order differs from the history array.
                                    ' str_zona and str_part come second and third, str_codigo
                                    ' sixth, and str_num_part and str_area eighth and ninth. Slots
                                    ' 9 and 10 are empty strings. thread_sms_whats is not declared
                                    ' locally, so each start overwrites the same variable; the
                                    ' thread is not joined.
                                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String() {str_cta_central, str_zona, str_part, "OPENING AFTER HOURS", "2", str_codigo, dataset_ap_nt_m7.Fields("nombre").Value.ToString & " - (" & str_area & ")", str_num_part, str_area, "", "", array_datos_nt_m7_nt_m7(0), array_datos_nt_m7_nt_m7(1), array_datos_nt_m7_nt_m7(2), Nothing})
                                Else
                                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String() {str_cta_central, str_zona, str_part, "APERTURA FUERA DE HORARIO", "2", str_codigo, dataset_ap_nt_m7.Fields("nombre").Value.ToString & " - (" & str_area & ")", str_num_part, str_area, "", "", array_datos_nt_m7_nt_m7(0), array_datos_nt_m7_nt_m7(1), array_datos_nt_m7_nt_m7(2), Nothing})
                                End If
                            ElseIf (pasada_apert(str_cta_central, str_num_part)) Then
                                ' The late-opening branch follows the same steps as after hours,
                                ' but with its own event text and the received priority.
                                If (idioma = "English") Then
                                    hist_dat_id(New String() {str_cta_central, str_num_part, str_codigo, "OPENING HOURS LAST", str_prioridad, dataset_ap_nt_m7.Fields("nombre").Value.ToString & " - (" & str_area & ")", str_zona, str_part, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", str_user_mov_id, str_id_sucscrip, Nothing})
                                Else
                                    hist_dat_id(New String() {str_cta_central, str_num_part, str_codigo, "APERTURA PASADA DE HORARIO", str_prioridad, dataset_ap_nt_m7.Fields("nombre").Value.ToString & " - (" & str_area & ")", str_zona, str_part, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", str_user_mov_id, str_id_sucscrip, Nothing})
                                End If
                                registrado_ap_nt_m7 = True
                                varios_apertura(str_cta_central, str_num_part, str_zona, str_part)
                                If (idioma = "English") Then
                                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String() {str_cta_central, str_zona, str_part, "OPENING HOURS LAST", str_prioridad, str_codigo, dataset_ap_nt_m7.Fields("nombre").Value.ToString & " - (" & str_area & ")", str_num_part, str_area, "", "", array_datos_nt_m7_nt_m7(0), array_datos_nt_m7_nt_m7(1), array_datos_nt_m7_nt_m7(2), Nothing})
                                Else
                                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                    thread_sms_whats.Start(New String() {str_cta_central, str_zona, str_part, "APERTURA PASADA DE HORARIO", str_prioridad, str_codigo, dataset_ap_nt_m7.Fields("nombre").Value.ToString & " - (" & str_area & ")", str_num_part, str_area, "", "", array_datos_nt_m7_nt_m7(0), array_datos_nt_m7_nt_m7(1), array_datos_nt_m7_nt_m7(2), Nothing})
                                End If
                            Else 'If y si las excepciones, pasada y fuera estan falsas se envia notificacion y registro en el historial
                                ' Neither schedule check is true, so the event text and priority
                                ' are recorded as received. Only the dispatch note depends on
                                ' idioma.
                                If (idioma = "English") Then
                                    hist_dat_id(New String() {str_cta_central, str_num_part, str_codigo, str_evento, str_prioridad, dataset_ap_nt_m7.Fields("nombre").Value.ToString & " - (" & str_area & ")", str_zona, str_part, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", str_user_mov_id, str_id_sucscrip, Nothing})
                                Else
                                    hist_dat_id(New String() {str_cta_central, str_num_part, str_codigo, str_evento, str_prioridad, dataset_ap_nt_m7.Fields("nombre").Value.ToString & " - (" & str_area & ")", str_zona, str_part, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", str_user_mov_id, str_id_sucscrip, Nothing})
                                End If
                                registrado_ap_nt_m7 = True
                                varios_apertura(str_cta_central, str_num_part, str_zona, str_part)
                                ' No language branch is needed here, because the notification
                                ' carries str_evento as received.
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(New String() {str_cta_central, str_zona, str_part, str_evento, str_prioridad, str_codigo, dataset_ap_nt_m7.Fields("nombre").Value.ToString & " - (" & str_area & ")", str_num_part, str_area, "", "", array_datos_nt_m7_nt_m7(0), array_datos_nt_m7_nt_m7(1), array_datos_nt_m7_nt_m7(2), Nothing})
                            End If 'end de If y si las excepciones fuera, pasada, si estan falsas se envia notificacion y registro en el historial
                            ' Skips the fallback pass entirely. Without this jump, a matched user
                            ' would also produce a second history record and notification labelled
                            ' with str_nom_usu.
                            GoTo salida_ap_nt_m7
                        End If
                        ' Reached only when the row fails us_zn1_id. If EOF is reached without a
                        ' match, the loop ends and the fallback pass runs.
                        dataset_ap_nt_m7.MoveNext()
                    End While
                End If
            Catch ex As Exception
                ' The error is logged and swallowed, so the fallback pass still runs for this
                ' event unless the history entry was already written.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - AperturaNT - codigo_SIA_ap_nt_m7 - " & str_cta_central & " - " & str_zona & " num_part: " & str_num_part & " codigo: " & str_codigo & " particion:" & str_part & " descrip: " & str_nom_usu)
                If registrado_ap_nt_m7 Then GoTo salida_ap_nt_m7
            End Try

            ' The fallback pass is reached when no user matched, the preconditions at the lookup
            ' were not met, or the first pass threw before the history entry was written. It
            ' repeats the same three-way schedule decision, with the same ordering and
            ' priorities, but labels the event with str_nom_usu.
            Try
                ' fuera_apert and pasada_apert are called again here rather than reused from the
                ' first pass, so they are evaluated afresh for the same account and partition.
                If (fuera_apert(str_cta_central, str_num_part)) Then
                    If (idioma = "English") Then
                        hist_dat_id(New String() {str_cta_central, str_num_part, str_codigo, "OPENING AFTER HOURS", "2", str_nom_usu & " - (" & str_area & ")", str_zona, str_part, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", str_user_mov_id, str_id_sucscrip, Nothing})
                    Else
                        hist_dat_id(New String() {str_cta_central, str_num_part, str_codigo, "APERTURA FUERA DE HORARIO", "2", str_nom_usu & " - (" & str_area & ")", str_zona, str_part, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", str_user_mov_id, str_id_sucscrip, Nothing})
                    End If
                    varios_apertura(str_cta_central, str_num_part, str_zona, str_part)
                    If (idioma = "English") Then
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {str_cta_central, str_zona, str_part, "OPENING AFTER HOURS", "2", str_codigo, str_nom_usu & " - (" & str_area & ")", str_num_part, str_area, "", "", array_datos_nt_m7_nt_m7(0), array_datos_nt_m7_nt_m7(1), array_datos_nt_m7_nt_m7(2), Nothing})
                    Else
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {str_cta_central, str_zona, str_part, "APERTURA FUERA DE HORARIO", "2", str_codigo, str_nom_usu & " - (" & str_area & ")", str_num_part, str_area, "", "", array_datos_nt_m7_nt_m7(0), array_datos_nt_m7_nt_m7(1), array_datos_nt_m7_nt_m7(2), Nothing})
                    End If
                ElseIf (pasada_apert(str_cta_central, str_num_part)) Then
                    If (idioma = "English") Then
                        hist_dat_id(New String() {str_cta_central, str_num_part, str_codigo, "OPENING HOURS LAST", str_prioridad, str_nom_usu & " - (" & str_area & ")", str_zona, str_part, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", str_user_mov_id, str_id_sucscrip, Nothing})
                    Else
                        hist_dat_id(New String() {str_cta_central, str_num_part, str_codigo, "APERTURA PASADA DE HORARIO", str_prioridad, str_nom_usu & " - (" & str_area & ")", str_zona, str_part, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", str_user_mov_id, str_id_sucscrip, Nothing})
                    End If
                    varios_apertura(str_cta_central, str_num_part, str_zona, str_part)
                    If (idioma = "English") Then
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {str_cta_central, str_zona, str_part, "OPENING HOURS LAST", str_prioridad, str_codigo, str_nom_usu & " - (" & str_area & ")", str_num_part, str_area, "", "", array_datos_nt_m7_nt_m7(0), array_datos_nt_m7_nt_m7(1), array_datos_nt_m7_nt_m7(2), Nothing})
                    Else
                        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {str_cta_central, str_zona, str_part, "APERTURA PASADA DE HORARIO", str_prioridad, str_codigo, str_nom_usu & " - (" & str_area & ")", str_num_part, str_area, "", "", array_datos_nt_m7_nt_m7(0), array_datos_nt_m7_nt_m7(1), array_datos_nt_m7_nt_m7(2), Nothing})
                    End If
                Else
                    ' A normal opening without a matched user stores the event text and priority
                    ' exactly as received.
                    If (idioma = "English") Then
                        hist_dat_id(New String() {str_cta_central, str_num_part, str_codigo, str_evento, str_prioridad, str_nom_usu & " - (" & str_area & ")", str_zona, str_part, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", str_user_mov_id, str_id_sucscrip, Nothing})
                    Else
                        hist_dat_id(New String() {str_cta_central, str_num_part, str_codigo, str_evento, str_prioridad, str_nom_usu & " - (" & str_area & ")", str_zona, str_part, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", str_user_mov_id, str_id_sucscrip, Nothing})
                    End If
                    varios_apertura(str_cta_central, str_num_part, str_zona, str_part)
                    ' As in the first pass, the normal case starts the thread without checking
                    ' idioma.
                    thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                    thread_sms_whats.Start(New String() {str_cta_central, str_zona, str_part, str_evento, str_prioridad, str_codigo, str_nom_usu & " - (" & str_area & ")", str_num_part, str_area, "", "", array_datos_nt_m7_nt_m7(0), array_datos_nt_m7_nt_m7(1), array_datos_nt_m7_nt_m7(2), Nothing})
                End If
            Catch ex As Exception
                ' This context tag differs from the first pass's, so the log shows which pass
                ' failed. Execution then continues to the exit label.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.7 - AperturaNT - Fuera Apert " & str_cta_central & " - " & str_zona & " num_part: " & str_num_part & " codigo: " & str_codigo & " particion:" & str_part & " descrip: " & str_nom_usu)
            End Try

' Both passes converge here: the GoTo from a matched user and the fall-through after the fallback
' pass. The recordset is closed once in either case.
salida_ap_nt_m7:
            dataset_ap_nt_m7.Close()

        Catch ex As Exception
            Err.Clear()
            ' Reached when the area check, the query, or the Close at the exit label throws;
            ' errors inside the two passes are caught by their own handlers.
            If (dataset_ap_nt_m7 IsNot Nothing) Then
                ' A state above adStateClosed means the recordset is still open, so Close is
                ' attempted only then, after the Filter is reset.
                If (dataset_ap_nt_m7.State > ADODB.ObjectStateEnum.adStateClosed) Then
                    dataset_ap_nt_m7.Filter = ""
                    dataset_ap_nt_m7.Close()
                End If
                dataset_ap_nt_m7 = Nothing
            End If
            ' This tag names no pass, which separates failures outside both inner blocks in the
            ' log.
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - AperturaNT - " & str_cta_central & " - " & str_zona & " num_part: " & str_num_part & " codigo: " & str_codigo & " particion:" & str_part & " descrip: " & str_nom_usu)
        End Try
    End Sub


End Module
