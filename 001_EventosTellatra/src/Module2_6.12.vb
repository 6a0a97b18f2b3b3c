Imports ADODB
Imports System.Threading

Partial Module Module2_6

    ''' <summary>
    ''' Classifies a system-opening event as after-hours, late or normal, writes it to history with
    ''' hist_dat_id, runs varios_apertura, and then starts verifica_group_sms_mail_notify on a new
    ''' thread, always in that order. The caller packs fifteen values into one object array, and the
    ''' account and num_part values select rows of usuarios through the shared connection dbs. A
    ''' first pass looks for a matching user to name in the record and, when it finds one, jumps
    ''' past the second pass. Otherwise the second pass records the same classes using the event
    ''' description instead. The idioma setting picks English or Spanish text, and the module field
    ''' thread_sms_whats is reassigned for every notification.
    ''' </summary>
    Friend Sub apertura_NT(ByVal array_apertura_m6_nt_m6_m6 As Object())
        ' Positions in the array are fixed from 0 to 14 and read into the locals below in order.
        ' An array with fewer than fifteen elements throws IndexOutOfRangeException here, before
        ' any Try, so the error reaches the caller.
        Dim cta_m6_m6 As Object = array_apertura_m6_nt_m6_m6(0)
        Dim num_part_ap_m6_m6 As Object = array_apertura_m6_nt_m6_m6(1)
        Dim codigo As Object = array_apertura_m6_nt_m6_m6(2)
        Dim secc As Object = array_apertura_m6_nt_m6_m6(3)
        Dim hora_aper_m6 As Object = array_apertura_m6_nt_m6_m6(4)
        Dim hora_pasada_aper As Object = array_apertura_m6_nt_m6_m6(5)
        Dim evento_desc As Object = array_apertura_m6_nt_m6_m6(6)
        Dim zn_m6_m6 As Object = array_apertura_m6_nt_m6_m6(7)
        Dim part As Object = array_apertura_m6_nt_m6_m6(8)
        Dim id_tag As Object = array_apertura_m6_nt_m6_m6(9)
        Dim tipo_m6_m6 As Object = array_apertura_m6_nt_m6_m6(10)
        Dim area_m6_m6 As Object = array_apertura_m6_nt_m6_m6(11)
        Dim geo_fenc_id As Object = array_apertura_m6_nt_m6_m6(12)
        Dim cod_o_id_dm_am As Object = array_apertura_m6_nt_m6_m6(13)
        Dim id_usuario_m6 As Object = array_apertura_m6_nt_m6_m6(14)
        Dim consulta_m6_m6 As New ADODB.Recordset
        Dim registrado_ap_nt_m6 As Boolean = False
        ' The array has upper bound 3, but only indices 0 to 2 are set. Those three empty strings
        ' go into positions 11 to 13 of every notification array built below.
        Dim orden_usuarios_m6_m6(3) As String
        orden_usuarios_m6_m6(0) = ""
        orden_usuarios_m6_m6(1) = ""
        orden_usuarios_m6_m6(2) = ""
        Try
            ' When secc is blank or non-numeric, Val returns 0 and a positive user id replaces it.
            ' For example, secc "" with id_usuario_m6 7 becomes 7, which is then used for the user
            ' match and in the "- (7)" suffix of the recorded text.
            If Val(secc) = 0 And id_usuario_m6 > 0 Then secc = id_usuario_m6
            ' Single quotes in the account and num_part are doubled so each value stays inside its
            ' SQL literal, and concatenating with "" turns Nothing into an empty string. If Open
            ' fails, both passes are skipped and control goes to the outer Catch.
            consulta_m6_m6.Open("select * from usuarios where cuenta_mst = '" & Replace(cta_m6_m6 & "", "'", "''") & "' and num_part = '" & Replace(num_part_ap_m6_m6 & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Try
                ' Only code-or-id values shorter than three characters take the user-lookup pass,
                ' including Nothing, whose Len is 0; verifica_evento must also return True for the
                ' code and hora_aper_m6. Otherwise control falls straight through to the
                ' description-based pass.
                If Len(cod_o_id_dm_am) < 3 Then
                    If verifica_evento(codigo, hora_aper_m6) = True Then
                        ' Rows are walked in cursor order, and the first usr value that us_zn1_id
                        ' accepts with secc wins. When several users match, row order decides
                        ' which name is recorded.
                        Do While consulta_m6_m6.EOF = False
                            If us_zn1_id(consulta_m6_m6.Fields("usr").Value.ToString, secc) = True Then
                                ' fuera_apert is checked before pasada_apert, so pasada_apert is
                                ' never consulted for an opening that fuera_apert flags as after
                                ' hours.
                                If fuera_apert(cta_m6_m6, num_part_ap_m6_m6) = True Then
                                    If idioma = "English" Then
                                        ' The recorded text is the user's nombre plus secc in
                                        ' parentheses; nombre "Front desk" with secc 7 gives
                                        ' "Front desk - (7)". The literal "2" fills the slot that
                                        ' other branches fill with hora_pasada_aper. Time and date
                                        ' come from local time, formatted as HH:mm:ss and
                                        ' dd/MM/yyyy.
                                        hist_dat_id(cta_m6_m6, num_part_ap_m6_m6, codigo, "OPENING AFTER HOURS", "2", consulta_m6_m6.Fields("nombre").Value.ToString & " - (" & secc & ")", zn_m6_m6, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", area_m6_m6, geo_fenc_id, Nothing)
                                    Else
                                        hist_dat_id(cta_m6_m6, num_part_ap_m6_m6, codigo, "APERTURA FUERA DE HORARIO", "2", consulta_m6_m6.Fields("nombre").Value.ToString & " - (" & secc & ")", zn_m6_m6, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", area_m6_m6, geo_fenc_id, Nothing)
                                    End If
                                    registrado_ap_nt_m6 = True
                                    ' Follow-up opening actions run after the history row is
                                    ' written and before the notification thread starts. All six
                                    ' branches across both passes keep this order.
                                    varios_apertura(cta_m6_m6, num_part_ap_m6_m6, zn_m6_m6, part)
                                    If idioma = "English" Then
                                        ' A new Thread replaces whatever the shared field held,
                                        ' without waiting for an earlier one. Start passes the
                                        ' fifteen-element array as the thread's argument in the
                                        ' same order in every call here: account, zone, partition,
                                        ' label, late value, code, recorded text, num_part, secc,
                                        ' two blanks, the three empty slots and Nothing.
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cta_m6_m6, zn_m6_m6, part, "OPENING AFTER HOURS", "2", codigo, consulta_m6_m6.Fields("nombre").Value.ToString & " - (" & secc & ")", num_part_ap_m6_m6, secc, "", "", orden_usuarios_m6_m6(0), orden_usuarios_m6_m6(1), orden_usuarios_m6_m6(2), Nothing})
                                    Else
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cta_m6_m6, zn_m6_m6, part, "APERTURA FUERA DE HORARIO", "2", codigo, consulta_m6_m6.Fields("nombre").Value.ToString & " - (" & secc & ")", num_part_ap_m6_m6, secc, "", "", orden_usuarios_m6_m6(0), orden_usuarios_m6_m6(1), orden_usuarios_m6_m6(2), Nothing})
                                    End If
                                Else
                                    ' pasada_apert is consulted only when the opening is not after
                                    ' hours. In this class, hora_pasada_aper takes the slot that
                                    ' held "2".
                                    If pasada_apert(cta_m6_m6, num_part_ap_m6_m6) = True Then
                                        If idioma = "English" Then
                                            hist_dat_id(cta_m6_m6, num_part_ap_m6_m6, codigo, "OPENING HOURS LAST", hora_pasada_aper, consulta_m6_m6.Fields("nombre").Value.ToString & " - (" & secc & ")", zn_m6_m6, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", area_m6_m6, geo_fenc_id, Nothing)
                                        Else
                                            hist_dat_id(cta_m6_m6, num_part_ap_m6_m6, codigo, "APERTURA PASADA DE HORARIO", hora_pasada_aper, consulta_m6_m6.Fields("nombre").Value.ToString & " - (" & secc & ")", zn_m6_m6, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", area_m6_m6, geo_fenc_id, Nothing)
                                        End If
                                        registrado_ap_nt_m6 = True
                                        varios_apertura(cta_m6_m6, num_part_ap_m6_m6, zn_m6_m6, part)
                                        If idioma = "English" Then
                                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(New String() {cta_m6_m6, zn_m6_m6, part, "OPENING HOURS LAST", hora_pasada_aper, codigo, consulta_m6_m6.Fields("nombre").Value.ToString & " - (" & secc & ")", num_part_ap_m6_m6, secc, "", "", orden_usuarios_m6_m6(0), orden_usuarios_m6_m6(1), orden_usuarios_m6_m6(2), Nothing})
                                        Else
                                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                            thread_sms_whats.Start(New String() {cta_m6_m6, zn_m6_m6, part, "APERTURA PASADA DE HORARIO", hora_pasada_aper, codigo, consulta_m6_m6.Fields("nombre").Value.ToString & " - (" & secc & ")", num_part_ap_m6_m6, secc, "", "", orden_usuarios_m6_m6(0), orden_usuarios_m6_m6(1), orden_usuarios_m6_m6(2), Nothing})
                                        End If
                                    Else
                                        ' Neither check matched, so the normal opening is recorded
                                        ' with hora_aper_m6 itself as the label. Only the dispatch
                                        ' text depends on idioma.
                                        If idioma = "English" Then
                                            hist_dat_id(cta_m6_m6, num_part_ap_m6_m6, codigo, hora_aper_m6, hora_pasada_aper, consulta_m6_m6.Fields("nombre").Value.ToString & " - (" & secc & ")", zn_m6_m6, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", area_m6_m6, geo_fenc_id, Nothing)
                                        Else
                                            hist_dat_id(cta_m6_m6, num_part_ap_m6_m6, codigo, hora_aper_m6, hora_pasada_aper, consulta_m6_m6.Fields("nombre").Value.ToString & " - (" & secc & ")", zn_m6_m6, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", area_m6_m6, geo_fenc_id, Nothing)
                                        End If
                                        registrado_ap_nt_m6 = True
                                        varios_apertura(cta_m6_m6, num_part_ap_m6_m6, zn_m6_m6, part)
                                        ' No idioma check is needed here because the label is
                                        ' hora_aper_m6, which is passed unchanged in either
                                        ' language.
                                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                        thread_sms_whats.Start(New String() {cta_m6_m6, zn_m6_m6, part, hora_aper_m6, hora_pasada_aper, codigo, consulta_m6_m6.Fields("nombre").Value.ToString & " - (" & secc & ")", num_part_ap_m6_m6, secc, "", "", orden_usuarios_m6_m6(0), orden_usuarios_m6_m6(1), orden_usuarios_m6_m6(2), Nothing})
                                    End If
                                End If
                                ' This jumps over the second pass straight to closing the
                                ' recordset, so the description-based record is not also written
                                ' for a matched user.
                                GoTo cerrar_consulta
                            End If
                            ' Reaching EOF without a match ends the loop and lets control fall
                            ' through to the description-based pass.
                            consulta_m6_m6.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' An exception anywhere in the first pass is logged, including one from
                ' hist_dat_id, varios_apertura or Thread.Start, and execution then continues with
                ' the second pass, unless the history entry was already written.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - AperturaNT - codigo_SIA_ap_nt_m6 - " & cta_m6_m6 & " - " & zn_m6_m6 & " num_part: " & num_part_ap_m6_m6 & " codigo: " & codigo & " particion:" & part & " descrip: " & evento_desc)
                If registrado_ap_nt_m6 Then GoTo cerrar_consulta
            End Try
            ' This pass runs whenever the first pass did not jump to cerrar_consulta: no matching
            ' user, a code of three or more characters, a False verifica_evento, or an exception
            ' above. It repeats the same three-way classification, but the recorded text is
            ' evento_desc plus the secc suffix instead of a user's name.
            Try
                ' fuera_apert and pasada_apert are called again here, so their results are
                ' evaluated afresh for this pass.
                If fuera_apert(cta_m6_m6, num_part_ap_m6_m6) = True Then
                    If idioma = "English" Then
                        ' With evento_desc "Opening" and secc 3, the recorded text is "Opening -
                        ' (3)".
                        hist_dat_id(cta_m6_m6, num_part_ap_m6_m6, codigo, "OPENING AFTER HOURS", "2", evento_desc & " - (" & secc & ")", zn_m6_m6, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", area_m6_m6, geo_fenc_id, Nothing)
                    Else
                        hist_dat_id(cta_m6_m6, num_part_ap_m6_m6, codigo, "APERTURA FUERA DE HORARIO", "2", evento_desc & " - (" & secc & ")", zn_m6_m6, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", area_m6_m6, geo_fenc_id, Nothing)
                    End If
                    varios_apertura(cta_m6_m6, num_part_ap_m6_m6, zn_m6_m6, part)
                    If idioma = "English" Then
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cta_m6_m6, zn_m6_m6, part, "OPENING AFTER HOURS", "2", codigo, evento_desc & " - (" & secc & ")", num_part_ap_m6_m6, secc, "", "", orden_usuarios_m6_m6(0), orden_usuarios_m6_m6(1), orden_usuarios_m6_m6(2), Nothing})
                    Else
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        thread_sms_whats.Start(New String() {cta_m6_m6, zn_m6_m6, part, "APERTURA FUERA DE HORARIO", "2", codigo, evento_desc & " - (" & secc & ")", num_part_ap_m6_m6, secc, "", "", orden_usuarios_m6_m6(0), orden_usuarios_m6_m6(1), orden_usuarios_m6_m6(2), Nothing})
                    End If
                Else
                    ' As in the first pass, this late check is reached only when fuera_apert
                    ' returned False.
                    If pasada_apert(cta_m6_m6, num_part_ap_m6_m6) = True Then
                        If idioma = "English" Then
                            hist_dat_id(cta_m6_m6, num_part_ap_m6_m6, codigo, "OPENING HOURS LAST", hora_pasada_aper, evento_desc & " - (" & secc & ")", zn_m6_m6, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", area_m6_m6, geo_fenc_id, Nothing)
                        Else
                            hist_dat_id(cta_m6_m6, num_part_ap_m6_m6, codigo, "APERTURA PASADA DE HORARIO", hora_pasada_aper, evento_desc & " - (" & secc & ")", zn_m6_m6, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", area_m6_m6, geo_fenc_id, Nothing)
                        End If
                        varios_apertura(cta_m6_m6, num_part_ap_m6_m6, zn_m6_m6, part)
                        If idioma = "English" Then
                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {cta_m6_m6, zn_m6_m6, part, "OPENING HOURS LAST", hora_pasada_aper, codigo, evento_desc & " - (" & secc & ")", num_part_ap_m6_m6, secc, "", "", orden_usuarios_m6_m6(0), orden_usuarios_m6_m6(1), orden_usuarios_m6_m6(2), Nothing})
                        Else
                            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(New String() {cta_m6_m6, zn_m6_m6, part, "APERTURA PASADA DE HORARIO", hora_pasada_aper, codigo, evento_desc & " - (" & secc & ")", num_part_ap_m6_m6, secc, "", "", orden_usuarios_m6_m6(0), orden_usuarios_m6_m6(1), orden_usuarios_m6_m6(2), Nothing})
                        End If
                    Else
                        If idioma = "English" Then
                            hist_dat_id(cta_m6_m6, num_part_ap_m6_m6, codigo, hora_aper_m6, hora_pasada_aper, evento_desc & " - (" & secc & ")", zn_m6_m6, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", area_m6_m6, geo_fenc_id, Nothing)
                        Else
                            hist_dat_id(cta_m6_m6, num_part_ap_m6_m6, codigo, hora_aper_m6, hora_pasada_aper, evento_desc & " - (" & secc & ")", zn_m6_m6, part, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", area_m6_m6, geo_fenc_id, Nothing)
                        End If
                        varios_apertura(cta_m6_m6, num_part_ap_m6_m6, zn_m6_m6, part)
                        thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                        ' As in the first pass, the normal-opening notification does not depend on
                        ' the language because its label is hora_aper_m6.
                        thread_sms_whats.Start(New String() {cta_m6_m6, zn_m6_m6, part, hora_aper_m6, hora_pasada_aper, codigo, evento_desc & " - (" & secc & ")", num_part_ap_m6_m6, secc, "", "", orden_usuarios_m6_m6(0), orden_usuarios_m6_m6(1), orden_usuarios_m6_m6(2), Nothing})
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                ' The log tag "Fuera Apert" differs from the first pass's "codigo_SIA_ap_nt_m6",
                ' so the log shows which pass failed. Control then continues to cerrar_consulta.
                errors_log(ex.Message, "Servicio Eventos - Module2.6 - AperturaNT - Fuera Apert " & cta_m6_m6 & " - " & zn_m6_m6 & " num_part: " & num_part_ap_m6_m6 & " codigo: " & codigo & " particion:" & part & " descrip: " & evento_desc)
            End Try
' This label is reached by the GoTo or by finishing the second pass, so the recordset is closed on
' both paths. If Close itself throws, the outer Catch handles it.
cerrar_consulta:
            consulta_m6_m6.Close()
        Catch ex As Exception
            Err.Clear()
            ' The outer handler covers failures in Open, in Close, or before the inner Try blocks.
            ' It closes the recordset only when State is nonzero, clearing Filter first, and then
            ' drops the reference.
            If consulta_m6_m6 IsNot Nothing Then
                If consulta_m6_m6.State > 0 Then
                    consulta_m6_m6.Filter = ""
                    consulta_m6_m6.Close()
                End If
                consulta_m6_m6 = Nothing
            End If
            ' The log line carries the account, zone, num_part, code, partition and description so
            ' a failed event can be traced. Object values concatenate as text, and Nothing
            ' contributes an empty string.
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - AperturaNT - " & cta_m6_m6 & " - " & zn_m6_m6 & " num_part: " & num_part_ap_m6_m6 & " codigo: " & codigo & " particion:" & part & " descrip: " & evento_desc)
        End Try
    End Sub
End Module
