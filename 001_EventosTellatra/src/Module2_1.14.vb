Partial Module Module2_1

    ''' <summary>
    ''' Handles one closing event passed as a 16-slot array, first trying to credit it to a user of
    ''' the account and partition, and otherwise recording it under the event's own subtype label;
    ''' either way it registers the event once, runs varios_cierre and starts one notification
    ''' thread.
    ''' </summary>
    Friend Sub cierre_CID(ByVal array_cierre_cid_m1() As Object)

        Dim rs_1 As ADODB.Recordset
        Dim cuenta_mst As Object = array_cierre_cid_m1(0)
        Dim num_part As Object = array_cierre_cid_m1(1)
        Dim codigo As Object = array_cierre_cid_m1(2)
        Dim part As Object = array_cierre_cid_m1(3)
        Dim out_id As Object = array_cierre_cid_m1(4)
        Dim descrip As Object = array_cierre_cid_m1(5)
        Dim subtipo As Object = array_cierre_cid_m1(6)
        Dim area As Object = array_cierre_cid_m1(7)
        Dim texto_cid As Object = array_cierre_cid_m1(8)
        Dim usr_ As Object = array_cierre_cid_m1(9)
        Dim brazo_desarmado As Object = array_cierre_cid_m1(10)
        Dim descrip_ext As Object = array_cierre_cid_m1(11)
        Dim descrip_subtipo As Object = array_cierre_cid_m1(12)
        Dim id_subt As Object = array_cierre_cid_m1(13)
        Dim usr As Object = array_cierre_cid_m1(14)
        Dim part_usr As Object = array_cierre_cid_m1(15)
        ' Slots 0 to 2 are set to empty strings and later fill slots 11 to 13 of the notification
        ' array; slot 3 is never assigned and stays Nothing.
        Dim array_aux(3) As String
        array_aux(0) = ""
        array_aux(1) = ""
        array_aux(2) = ""

        Try
            ' A partition that reads as 0 (Val gives 0 for empty or non-numeric text) is replaced
            ' by the user partition when that one is positive, so "0" with part_usr 3 becomes 3,
            ' while "2" stays 2 whatever part_usr holds.
            If Val(part) = 0 And part_usr > 0 Then
                part = part_usr
            End If

            rs_1 = New ADODB.Recordset
            ' Loads every user row for this account and partition number; single quotes are
            ' doubled so the values stay inside the SQL string literals.
            rs_1.Open("select * from usuarios where cuenta_mst = '" & Replace(cuenta_mst, "'", "''") & "' and num_part = '" & Replace(num_part, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try
                ' User matching is attempted only when usr has fewer than three characters; a
                ' longer usr skips straight to the generic registration below.
                If Len(usr) < 3 Then
                    ' When verifica_evento returns False for this code and out_id, no user is
                    ' matched and the event falls through to the generic registration.
                    If verifica_evento(codigo, out_id) = True Then
                        ' Parsed as (EOF = True) = False, so the loop runs while rows remain.
                        Do While rs_1.EOF = True = False
                            ' The first user row for which us_zn1_id accepts the partition wins;
                            ' the GoTo at the end of this block stops the loop, so later matching
                            ' rows are ignored.
                            If us_zn1_id(rs_1.Fields("usr").Value.ToString, part) = True Then
                                Dim rs_est As ADODB.Recordset
                                rs_est = New ADODB.Recordset
                                ' A row in deshabilita_est for usr_ decides the route: no row
                                ' sends the event to the pending list through temp_dat_id_m1, a
                                ' row sends it straight to history through hist_dat_id.
                                rs_est.Open("select * from deshabilita_est where numero = '" & Replace(usr_, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                If rs_est.EOF = True Then
                                    Try
                                        ' When pasada_cierre reports that the closing came after
                                        ' schedule, the fourth slot carries the late-closing text
                                        ' in the configured language instead of out_id.
                                        If pasada_cierre(cuenta_mst, num_part) = True Then
                                            If idioma = "English" Then
                                                Try
                                                    ' Pending-record layout: slot 5 is the code with
                                                    ' brazo_desarmado in parentheses, slot 6 is the
                                                    ' user's name with the partition, for example the
                                                    ' name followed by " - (2)", slot 9 is "C", and
                                                    ' slots 13 and 14 are empty and Nothing.
                                                    Call temp_dat_id_m1(New String() {cuenta_mst, area, texto_cid, "CLOSING TIME PAST", descrip, codigo & " - (" & brazo_desarmado & ")", rs_1.Fields("nombre").Value.ToString & " - (" & part & ")", num_part, usr_, "C", descrip_ext, descrip_subtipo, id_subt, "", Nothing})
                                                Catch ex As Exception
                                                    ' Each insert has its own handler that writes to the
                                                    ' event log, so a failed insert does not stop
                                                    ' varios_cierre from running afterwards.
                                                    Err.Clear()
                                                    eventlog_control.WriteEntry("error :Module2.1 - CierreID 1" & ex.Message)
                                                End Try
                                            Else
                                                Try
                                                    Call temp_dat_id_m1(New String() {cuenta_mst, area, texto_cid, "CIERRE PASADO DE HORARIO", descrip, codigo & " - (" & brazo_desarmado & ")", rs_1.Fields("nombre").Value.ToString & " - (" & part & ")", num_part, usr_, "C", descrip_ext, descrip_subtipo, id_subt, "", Nothing})
                                                Catch ex As Exception
                                                    Err.Clear()
                                                    eventlog_control.WriteEntry("error :Module2.1 - CierreID 2" & ex.Message)
                                                End Try
                                            End If

                                        Else
                                            Try
                                                ' For a closing on schedule, out_id fills the
                                                ' description slot unchanged.
                                                Call temp_dat_id_m1(New String() {cuenta_mst, area, texto_cid, out_id, descrip, codigo & " - (" & brazo_desarmado & ")", rs_1.Fields("nombre").Value.ToString & " - (" & part & ")", num_part, usr_, "C", descrip_ext, descrip_subtipo, id_subt, "", Nothing})
                                            Catch ex As Exception
                                                Err.Clear()
                                                eventlog_control.WriteEntry("error :Module2.1 - CierreID 3" & ex.Message)
                                            End Try
                                        End If
                                    Catch ex As Exception
                                        ' This handler catches failures from pasada_cierre itself,
                                        ' which the inner handlers around each insert do not
                                        ' cover.
                                        Err.Clear()
                                        Call errors_log(ex.Message, "Servicio Eventos - Module2.1 - Pasada Cierre - Cierre_CID")
                                    End Try

                                    Try
                                        ' varios_cierre runs after the registration attempt on
                                        ' both the pending and the history route, in its own Try
                                        ' so its failure is only logged.
                                        Call varios_cierre(cuenta_mst, num_part, area, texto_cid)
                                    Catch ex As Exception
                                        Err.Clear()
                                        Call errors_log(ex.Message, "Servicio Eventos - Module2.1 - Varios Cierre - Cierre_CID")
                                    End Try

                                Else
                                    Try
                                        If pasada_cierre(cuenta_mst, num_part) = True Then
                                            If idioma = "English" Then
                                                ' History layout: the current local time as HH:mm:ss
                                                ' and date as dd/MM/yyyy go in slots 8 and 9,
                                                ' followed by an automatic-dispatch closing text in
                                                ' the configured language.
                                                Call hist_dat_id(New String() {cuenta_mst, num_part, codigo, "CLOSING TIME PAST", descrip, rs_1.Fields("nombre").Value.ToString & " - (" & part & ")", area, texto_cid, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", descrip_subtipo, id_subt, Nothing})
                                            Else
                                                Call hist_dat_id(New String() {cuenta_mst, num_part, codigo, "CIERRE PASADO DE HORARIO", descrip, rs_1.Fields("nombre").Value.ToString & " - (" & part & ")", area, texto_cid, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", descrip_subtipo, id_subt, Nothing})
                                            End If
                                        Else
                                            If idioma = "English" Then
                                                Call hist_dat_id(New String() {cuenta_mst, num_part, codigo, out_id, descrip, rs_1.Fields("nombre").Value.ToString & " - (" & part & ")", area, texto_cid, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", descrip_subtipo, id_subt, Nothing})
                                            Else
                                                Call hist_dat_id(New String() {cuenta_mst, num_part, codigo, out_id, descrip, rs_1.Fields("nombre").Value.ToString & " - (" & part & ")", area, texto_cid, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", descrip_subtipo, id_subt, Nothing})
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ' Unlike the pending route, the history calls share one
                                        ' handler, so a failure in pasada_cierre or hist_dat_id
                                        ' lands here and is written to errors_log.
                                        Err.Clear()
                                        Call errors_log(ex.Message, "Servicio Eventos - Module2.1 - Pasada Cierre - Cierre_CID")
                                    End Try

                                    Try
                                        Call varios_cierre(cuenta_mst, num_part, area, texto_cid)
                                    Catch ex As Exception
                                        Err.Clear()
                                        Call errors_log(ex.Message, "Servicio Eventos - Module2.1 - Varios Cierre - Cierre_CID")
                                    End Try

                                End If

                                ' Closed before the notification array is built; the GoTo below
                                ' leaves the loop, so this is the only place rs_est is closed.
                                rs_est.Close()

                                ' Fifteen slots (upper bound 14); slot 14 is left Nothing and
                                ' slots 9 and 10 are empty.
                                Dim array_ As String() = New String(14) {}
                                array_(0) = cuenta_mst
                                array_(1) = area
                                array_(2) = texto_cid
                                array_(3) = out_id
                                array_(4) = descrip
                                array_(5) = codigo
                                ' Carries the same "name - (partition)" label used in the
                                ' registration, so the notification names the matched user.
                                array_(6) = rs_1.Fields("nombre").Value.ToString & " - (" & part & ")"
                                array_(7) = num_part
                                ' Slot 8 holds the partition after the part_usr substitution
                                ' above.
                                array_(8) = part
                                array_(9) = ""
                                array_(10) = ""
                                array_(11) = array_aux(0)
                                array_(12) = array_aux(1)
                                array_(13) = array_aux(2)
                                ' The shared thread_sms_whats field is overwritten with a new
                                ' thread that runs verifica_group_sms_mail_notify with the array
                                ' as its argument; this method does not wait for it.
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(array_)
                                ' Skips the generic registration and the second notification
                                ' below, so a matched event is recorded and notified exactly once.
                                GoTo fin_cierre
                            End If

                            ' Without a match, the loop keeps scanning; reaching EOF drops to the
                            ' generic registration.
                            rs_1.MoveNext()
                        Loop
                    End If

                End If
            Catch ex As Exception
                ' A failure anywhere in the matching block is logged and control continues to the
                ' generic registration below, so the event can still be recorded without a user
                ' name.
                Err.Clear()
                Call errors_log(ex.Message, "Servicio Eventos - Module2.1 - codigo_SIA_CI_m1 - " & cuenta_mst & " - " & area & " num_part: " & num_part & " codigo: " & codigo & " particion:" & texto_cid & " descrip: " & subtipo)
            End Try


            '''''''' FIN DE RESPUESTA A USUARIOS '''''''''''''''''''''''''''''''''' 

            '''''  Registra Evento
            Dim rs_est_1 As ADODB.Recordset
            ' Reached when no user matched, when usr is three or more characters, when
            ' verifica_evento rejected the event, or after an error in the matching block; the
            ' same deshabilita_est check picks the pending or the history route.
            rs_est_1 = New ADODB.Recordset
            rs_est_1.Open("select * from deshabilita_est where numero = '" & Replace(usr_, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_est_1.EOF = True Then
                Try
                    If pasada_cierre(cuenta_mst, num_part) = True Then
                        If idioma = "English" Then
                            Try
                                ' Same layout as the matched pending record, except slot 6 holds
                                ' subtipo with the partition instead of a user's name.
                                Call temp_dat_id_m1(New String() {cuenta_mst, area, texto_cid, "CLOSING TIME PAST", descrip, codigo & " - (" & brazo_desarmado & ")", subtipo & " - (" & part & ")", num_part, usr_, "C", descrip_ext, descrip_subtipo, id_subt, "", Nothing})
                            Catch ex As Exception
                                Err.Clear()
                                ' The numbers 4 to 6 in these event-log texts tell apart the
                                ' unmatched inserts from the matched ones numbered 1 to 3.
                                eventlog_control.WriteEntry("error :Module2.1 - CierreID 4" & ex.Message)
                            End Try
                        Else
                            Try
                                Call temp_dat_id_m1(New String() {cuenta_mst, area, texto_cid, "CIERRE PASADO DE HORARIO", descrip, codigo & " - (" & brazo_desarmado & ")", subtipo & " - (" & part & ")", num_part, usr_, "C", descrip_ext, descrip_subtipo, id_subt, "", Nothing})
                            Catch ex As Exception
                                Err.Clear()
                                eventlog_control.WriteEntry("error :Module2.1 - CierreID 5" & ex.Message)
                            End Try
                        End If
                    Else
                        Try
                            Call temp_dat_id_m1(New String() {cuenta_mst, area, texto_cid, out_id, descrip, codigo & " - (" & brazo_desarmado & ")", subtipo & " - (" & part & ")", num_part, usr_, "C", descrip_ext, descrip_subtipo, id_subt, "", Nothing})
                        Catch ex As Exception
                            Err.Clear()
                            eventlog_control.WriteEntry("error :Module2.1 - CierreID 6" & ex.Message)
                        End Try
                    End If
                Catch ex As Exception
                    Err.Clear()
                    ' The log text includes account, area, partition number, code and subtype, so
                    ' a failed registration can be traced to its panel.
                    Call errors_log(ex.Message, "Servicio Eventos - Module2.1 - Pasada Cierre - Cierre_CID - " & cuenta_mst & " - " & area & " num_part: " & num_part & " codigo: " & codigo & " particion:" & texto_cid & " descrip: " & subtipo)
                End Try

                Try
                    ' As on the matched route, varios_cierre runs after the pending insert
                    ' whatever the insert's outcome.
                    Call varios_cierre(cuenta_mst, num_part, area, texto_cid)
                Catch ex As Exception
                    Err.Clear()
                    Call errors_log(ex.Message, "Servicio Eventos - Module2.1 - Varios Cierre - Cierre_CID - " & cuenta_mst & " - " & area & " num_part: " & num_part & " codigo: " & codigo & " particion:" & texto_cid & " descrip: " & subtipo)
                End Try

            Else
                Try
                    If pasada_cierre(cuenta_mst, num_part) = True Then
                        If idioma = "English" Then
                            ' Unmatched history record: subtipo with the partition takes the
                            ' user-name slot; all other slots match the matched history layout.
                            Call hist_dat_id(New String() {cuenta_mst, num_part, codigo, "CLOSING TIME PAST", descrip, subtipo & " - (" & part & ")", area, texto_cid, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", descrip_subtipo, id_subt, Nothing})
                        Else
                            Call hist_dat_id(New String() {cuenta_mst, num_part, codigo, "CIERRE PASADO DE HORARIO", descrip, subtipo & " - (" & part & ")", area, texto_cid, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", descrip_subtipo, id_subt, Nothing})
                        End If
                    Else
                        If idioma = "English" Then
                            Call hist_dat_id(New String() {cuenta_mst, num_part, codigo, out_id, descrip, subtipo & " - (" & part & ")", area, texto_cid, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", descrip_subtipo, id_subt, Nothing})
                        Else
                            Call hist_dat_id(New String() {cuenta_mst, num_part, codigo, out_id, descrip, subtipo & " - (" & part & ")", area, texto_cid, Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime(), "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", descrip_subtipo, id_subt, Nothing})
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    ' One handler covers both pasada_cierre and hist_dat_id here, as on the
                    ' matched history route.
                    Call errors_log(ex.Message, "Servicio Eventos - Module2.1 - Pasada Cierre - Cierre_CID - " & cuenta_mst & " - " & area & " num_part: " & num_part & " codigo: " & codigo & " particion:" & texto_cid & " descrip: " & subtipo)
                End Try

                Try
                    Call varios_cierre(cuenta_mst, num_part, area, texto_cid)
                Catch ex As Exception
                    Err.Clear()
                    Call errors_log(ex.Message, "Servicio Eventos - Module2.1 - Varios Cierre - Cierre_CID - " & cuenta_mst & " - " & area & " num_part: " & num_part & " codigo: " & codigo & " particion:" & texto_cid & " descrip: " & subtipo)
                End Try

            End If

            ' Closed only on this fall-through path; the matched path closed its own recordset
            ' before jumping.
            rs_est_1.Close()

            ''''''' INICIO DE ENVIO DE MENSAJES DE TEXTO ''''''''''''''''''''

            Dim array_ent As String() = New String(14) {}
            array_ent(0) = cuenta_mst
            array_ent(1) = area
            array_ent(2) = texto_cid
            array_ent(3) = out_id
            array_ent(4) = descrip
            array_ent(5) = codigo
            ' Without a matched user, the notification is labelled with subtipo and the partition
            ' instead of a name.
            array_ent(6) = subtipo & " - (" & part & ")"
            array_ent(7) = num_part
            array_ent(8) = part
            array_ent(9) = ""
            array_ent(10) = ""
            array_ent(11) = array_aux(0)
            array_ent(12) = array_aux(1)
            array_ent(13) = array_aux(2)
            ' Starts the notification for an unmatched event the same way as the matched path:
            ' fire-and-forget on the shared thread field.
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_ent)


            ''''''' FIN DE ENVIO DE MENSAJES DE TEXTO ''''''''''''''''''''

fin_cierre:
            ' Both paths meet here; rs_1 is closed whether the loop found a user or not.
            rs_1.Close()

        Catch ex As Exception
            ' Any failure not caught by the inner handlers ends up here.
            Err.Clear()
            If rs_1 IsNot Nothing Then
                ' State above zero means the recordset is still open, so it is closed only then
                ' and the reference is released.
                If rs_1.State > 0 Then
                    rs_1.Filter = ""
                    rs_1.Close()
                End If
                rs_1 = Nothing
            End If
            ' The error is written both to errors_log with the event's details and to the service
            ' event log with the code.
            Call errors_log(ex.Message, "Servicio Eventos - Module2.1 -  Cierre_CID - " & cuenta_mst & " - " & area & " num_part: " & num_part & " codigo: " & codigo & " particion:" & texto_cid & " descrip: " & subtipo)
            eventlog_control.WriteEntry("Module2.1 - Cierre_CID " & codigo)
        End Try

    End Sub

End Module
