' Partial module holding cierre_NT, which handles a closing event for one account and partition.
' It unpacks a fixed-position argument array and reads the matching rows of usuarios through the
' shared dbs connection. If the event qualifies and one row's user matches, it writes a history
' entry naming that user, runs varios_cierre, starts a notification thread and jumps to cleanup.
' Otherwise the same three steps run with the product code where the user's name would be. Each
' step has its own Try, so a logged failure in one does not stop the next; idioma picks English or
' Spanish text and thread_sms_whats receives each new thread.
Partial Module Module2
''' <summary>
''' The caller must pass an array with at least 14 entries (indices 0 to 13), since every index is
''' read unconditionally; a shorter array throws into the outer Catch before any query runs.
''' </summary>
Private Sub cierre_NT(ByVal array_cierre_NT_m0 As Object())


    ' Positions are fixed: 0 account code, 1 partition number, 2 service code, 3 user, 4
    ' request/event value, 5 port, 6 product code, 7 product description, 8 partition, 9 event
    ' code, 10 and 11 coordinates, 12 indicator, 13 fallback user number.
    Dim codigo_SIA_CI_NT_m0 As Object = array_cierre_NT_m0(0)
    Dim num_part_CI_NT_m0 As Object = array_cierre_NT_m0(1)
    Dim cod_serv_CI_NT_m0 As Object = array_cierre_NT_m0(2)
    Dim usuario_CI_NT_m0 As Object = array_cierre_NT_m0(3)
    Dim num_rq_CI_NT_m0 As Object = array_cierre_NT_m0(4)
    Dim puerto_CI_NT_m0 As Object = array_cierre_NT_m0(5)
    Dim cod_prod_CI_NT_m0 As Object = array_cierre_NT_m0(6)
    Dim descrip_prod_CI_NT_m0 As Object = array_cierre_NT_m0(7)
    Dim part_CI_NT_m0 As Object = array_cierre_NT_m0(8)
    Dim cod_ev_CI_NT_m0 As Object = array_cierre_NT_m0(9)
    Dim latitud As Object = array_cierre_NT_m0(10)
    Dim longitud As Object = array_cierre_NT_m0(11)
    Dim ind_com_ev As Object = array_cierre_NT_m0(12)
    Dim num_e_mod As Object = array_cierre_NT_m0(13)

    ' The recordset is opened in the outer Try and closed either at the fin_cierre_NT label or in
    ' the outer Catch, so every path that opens it also closes it.
    Dim rstemp As New ADODB.Recordset
    ' Declared with four slots, of which only indices 0 to 2 are filled and copied into the
    ' notification array; nothing in this method changes them, so the Skype, Telegram and WhatsApp
    ' slots are sent as empty strings.
    Dim arreglo_sms_whats(3) As String
    arreglo_sms_whats(0) = ""
    arreglo_sms_whats(1) = ""
    arreglo_sms_whats(2) = ""

    Try
        'Consultar el usuraio
        If Val(usuario_CI_NT_m0) = 0 And num_e_mod > 0 Then
            usuario_CI_NT_m0 = num_e_mod
        End If


        ' Single quotes in both values are doubled before they go into the SQL literals, so a
        ' value such as O'Neil still yields a valid statement.
        rstemp.Open("select * from usuarios where cuenta_mst = '" & Replace("" & codigo_SIA_CI_NT_m0, "'", "''") & "' and num_part = '" & Replace("" & num_part_CI_NT_m0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)


        Try


            ' A short indicator (fewer than three characters) is the only case that tries the
            ' per-user path; a longer one goes straight to the fallback block after this Try.
            If Len(ind_com_ev) < 3 Then

                ' If verifica_evento returns False, no user row is examined and the fallback block
                ' below runs instead.
                If verifica_evento(cod_serv_CI_NT_m0, num_rq_CI_NT_m0) Then

                    ' Rows are walked in order and only the first row accepted by us_zn1_id is
                    ' acted on, because the GoTo leaves the loop at once.
                    Do While Not rstemp.EOF
                        ' The row's usr column is passed as text together with the (possibly
                        ' substituted) user value; the function's result alone decides whether
                        ' this row is the one.
                        If us_zn1_id(rstemp.Fields.Item("usr").Value.ToString, usuario_CI_NT_m0) Then
                            ' Cierre Con NT
                            ' Enviar notificaciones de Sistema SMS
                            ' luego anotar en el historico


                            Try


                                ' pasada_cierre decides only the fourth history field: a fixed
                                ' late-closing label when True, the event's request value when
                                ' False.
                                If pasada_cierre(codigo_SIA_CI_NT_m0, num_part_CI_NT_m0) Then 'Véase función en el listado fuente.


                                    ' Only the exact string "English" selects English texts; any
                                    ' other idioma value gets the Spanish ones.
                                    If idioma = "English" Then


                                        ' Fields are the account, partition, service with event
                                        ' code in parentheses, label, port, the row's nombre with
                                        ' the user in parentheses, description, partition, local
                                        ' time, local date, a fixed dispatch text, the
                                        ' coordinates, and an empty last slot.
                                        hist_dat_id_m0(New String() {codigo_SIA_CI_NT_m0, num_part_CI_NT_m0, cod_serv_CI_NT_m0 & " - (" & cod_ev_CI_NT_m0 & ")", "CLOSING TIME PAST", puerto_CI_NT_m0, rstemp.Fields.Item("nombre").Value.ToString & " - (" & usuario_CI_NT_m0 & ")", descrip_prod_CI_NT_m0, part_CI_NT_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", latitud, longitud, Nothing})


                                    Else


                                        hist_dat_id_m0(New String() {codigo_SIA_CI_NT_m0, num_part_CI_NT_m0, cod_serv_CI_NT_m0 & " - (" & cod_ev_CI_NT_m0 & ")", "CIERRE PASADO DE HORARIO", puerto_CI_NT_m0, rstemp.Fields.Item("nombre").Value.ToString & " - (" & usuario_CI_NT_m0 & ")", descrip_prod_CI_NT_m0, part_CI_NT_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", latitud, longitud, Nothing})


                                    End If

                                Else


                                    If idioma = "English" Then


                                        ' Same entry as the late-closing case except the fourth
                                        ' field carries the request value instead of the fixed
                                        ' label.
                                        hist_dat_id_m0(New String() {codigo_SIA_CI_NT_m0, num_part_CI_NT_m0, cod_serv_CI_NT_m0 & " - (" & cod_ev_CI_NT_m0 & ")", num_rq_CI_NT_m0, puerto_CI_NT_m0, rstemp.Fields.Item("nombre").Value.ToString & " - (" & usuario_CI_NT_m0 & ")", descrip_prod_CI_NT_m0, part_CI_NT_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", latitud, longitud, Nothing})


                                    Else


                                        hist_dat_id_m0(New String() {codigo_SIA_CI_NT_m0, num_part_CI_NT_m0, cod_serv_CI_NT_m0 & " - (" & cod_ev_CI_NT_m0 & ")", num_rq_CI_NT_m0, puerto_CI_NT_m0, rstemp.Fields.Item("nombre").Value.ToString & " - (" & usuario_CI_NT_m0 & ")", descrip_prod_CI_NT_m0, part_CI_NT_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", latitud, longitud, Nothing})


                                    End If

                                End If

                            Catch ex As Exception

                                Err.Clear()
                                ' A history failure is only logged; varios_cierre and the
                                ' notification still run for this user.
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 -  Pasada Cierre  - codigo_SIA_CI_NT_m0 -  " & codigo_SIA_CI_NT_m0 & " - " & descrip_prod_CI_NT_m0 & " num_part: " & num_part_CI_NT_m0 & " codigo: " & cod_serv_CI_NT_m0 & " particion:" & part_CI_NT_m0 & " descrip: " & cod_prod_CI_NT_m0)

                            End Try



                            '***************************************

                            Try

                                ' Runs after the history write whatever its outcome, in its own
                                ' Try so its failure cannot block the notification.
                                varios_cierre(codigo_SIA_CI_NT_m0, num_part_CI_NT_m0, descrip_prod_CI_NT_m0, part_CI_NT_m0)

                            Catch ex As Exception

                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 -  Varios Cierre  - codigo_SIA_CI_NT_m0 -  " & codigo_SIA_CI_NT_m0 & " - " & descrip_prod_CI_NT_m0 & " num_part: " & num_part_CI_NT_m0 & " codigo: " & cod_serv_CI_NT_m0 & " particion:" & part_CI_NT_m0 & " descrip: " & cod_prod_CI_NT_m0)

                            End Try

                            '**************************************

                            ' no ha pasado por el cierre el usuario fuera de horario
                            Dim arreglo_mail_notificaciones_cs_ev(14) As String

                            ' Fifteen slots (0 to 14) are allocated but only 0 to 13 are filled;
                            ' the SMS and email slots are left empty here.
                            arreglo_mail_notificaciones_cs_ev(0) = codigo_SIA_CI_NT_m0
                            arreglo_mail_notificaciones_cs_ev(1) = descrip_prod_CI_NT_m0
                            arreglo_mail_notificaciones_cs_ev(2) = part_CI_NT_m0
                            arreglo_mail_notificaciones_cs_ev(3) = num_rq_CI_NT_m0
                            arreglo_mail_notificaciones_cs_ev(4) = puerto_CI_NT_m0
                            arreglo_mail_notificaciones_cs_ev(5) = cod_serv_CI_NT_m0
                            arreglo_mail_notificaciones_cs_ev(6) = rstemp.Fields.Item("nombre").Value.ToString & " - (" & usuario_CI_NT_m0 & ")"
                            arreglo_mail_notificaciones_cs_ev(7) = num_part_CI_NT_m0
                            arreglo_mail_notificaciones_cs_ev(8) = usuario_CI_NT_m0
                            arreglo_mail_notificaciones_cs_ev(9) = "" 'sms 
                            arreglo_mail_notificaciones_cs_ev(10) = "" 'email
                            arreglo_mail_notificaciones_cs_ev(11) = arreglo_sms_whats(0) 'notify_skype
                            arreglo_mail_notificaciones_cs_ev(12) = arreglo_sms_whats(1) 'notify_telegram
                            arreglo_mail_notificaciones_cs_ev(13) = arreglo_sms_whats(2) 'notify_whats
                            ' The notification runs on a new thread, so this method does not wait
                            ' for it; the shared field is overwritten and keeps only the most
                            ' recent thread.
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(arreglo_mail_notificaciones_cs_ev)
                            ' Jumping to the label skips the whole fallback block, so a matched
                            ' user never gets a second history entry, closing pass or
                            ' notification.
                            GoTo fin_cierre_NT

                        End If
                        ' Advancing only when the row did not match keeps the loop finite;
                        ' reaching EOF without a match falls through to the fallback block.
                        rstemp.MoveNext()
                    Loop


                End If

            End If


        Catch ex As Exception

            Err.Clear()
            ' Any failure in the per-user path, including reading nombre, is logged and control
            ' continues into the fallback block, which can then produce the history entry and
            ' notification instead.
            errors_log(ex.Message, "Servicio Eventos - Module2.0 -  CierreNT - codigo_SIA_CI_NT_m0 -  " & codigo_SIA_CI_NT_m0 & " - " & descrip_prod_CI_NT_m0 & " num_part: " & num_part_CI_NT_m0 & " codigo: " & cod_serv_CI_NT_m0 & " particion:" & part_CI_NT_m0 & " descrip: " & cod_prod_CI_NT_m0)
        End Try


        ' No hemos mandado cierre tardïo . y ya recibimos el mensahe de cierre
        ' damos este mensajes conforme el cliente ya cerró.

        '**************************************
        Try


            ' Reached when no user was matched, when the indicator or verifica_evento rejected the
            ' event, or after an error in the per-user path.
            If pasada_cierre(codigo_SIA_CI_NT_m0, num_part_CI_NT_m0) Then 'Véase función en el listado fuente.


                If idioma = "English" Then


                    ' The name slot here uses the product code with the user in parentheses,
                    ' because no usuarios row is available on this path.
                    hist_dat_id_m0(New String() {codigo_SIA_CI_NT_m0, num_part_CI_NT_m0, cod_serv_CI_NT_m0 & " - (" & cod_ev_CI_NT_m0 & ")", "CLOSING TIME PAST", puerto_CI_NT_m0, cod_prod_CI_NT_m0 & " - (" & usuario_CI_NT_m0 & ")", descrip_prod_CI_NT_m0, part_CI_NT_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", latitud, longitud, Nothing})


                Else


                    hist_dat_id_m0(New String() {codigo_SIA_CI_NT_m0, num_part_CI_NT_m0, cod_serv_CI_NT_m0 & " - (" & cod_ev_CI_NT_m0 & ")", "CIERRE PASADO DE HORARIO", puerto_CI_NT_m0, cod_prod_CI_NT_m0 & " - (" & usuario_CI_NT_m0 & ")", descrip_prod_CI_NT_m0, part_CI_NT_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", latitud, longitud, Nothing})


                End If

            Else


                If idioma = "English" Then


                    ' Non-late fallback entry: the request value takes the fourth field, otherwise
                    ' identical to the entry above.
                    hist_dat_id_m0(New String() {codigo_SIA_CI_NT_m0, num_part_CI_NT_m0, cod_serv_CI_NT_m0 & " - (" & cod_ev_CI_NT_m0 & ")", num_rq_CI_NT_m0, puerto_CI_NT_m0, cod_prod_CI_NT_m0 & " - (" & usuario_CI_NT_m0 & ")", descrip_prod_CI_NT_m0, part_CI_NT_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", latitud, longitud, Nothing})


                Else


                    hist_dat_id_m0(New String() {codigo_SIA_CI_NT_m0, num_part_CI_NT_m0, cod_serv_CI_NT_m0 & " - (" & cod_ev_CI_NT_m0 & ")", num_rq_CI_NT_m0, puerto_CI_NT_m0, cod_prod_CI_NT_m0 & " - (" & usuario_CI_NT_m0 & ")", descrip_prod_CI_NT_m0, part_CI_NT_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", latitud, longitud, Nothing})


                End If

            End If


        Catch ex As Exception

            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.0 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m0 -  " & codigo_SIA_CI_NT_m0 & " - " & descrip_prod_CI_NT_m0 & " num_part: " & num_part_CI_NT_m0 & " codigo: " & cod_serv_CI_NT_m0 & " particion:" & part_CI_NT_m0 & " descrip: " & cod_prod_CI_NT_m0)

        End Try


        Try

            ' Runs even if the fallback history write failed, mirroring the order of the per-user
            ' path.
            varios_cierre(codigo_SIA_CI_NT_m0, num_part_CI_NT_m0, descrip_prod_CI_NT_m0, part_CI_NT_m0)

        Catch ex As Exception

            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Module2.0 -  Varios Cierre 2 - codigo_SIA_CI_NT_m0 -  " & codigo_SIA_CI_NT_m0 & " - " & descrip_prod_CI_NT_m0 & " num_part: " & num_part_CI_NT_m0 & " codigo: " & cod_serv_CI_NT_m0 & " particion:" & part_CI_NT_m0 & " descrip: " & cod_prod_CI_NT_m0)
        End Try

        ' no ha pasado por el cierre el usuario fuera de horario
        Dim arreglo_mail_notificaciones_cs_ev_2(14) As String

        ' Filled the same way as the per-user notification except slot 6, so the receiver gets an
        ' identical layout on both paths.
        arreglo_mail_notificaciones_cs_ev_2(0) = codigo_SIA_CI_NT_m0
        arreglo_mail_notificaciones_cs_ev_2(1) = descrip_prod_CI_NT_m0
        arreglo_mail_notificaciones_cs_ev_2(2) = part_CI_NT_m0
        arreglo_mail_notificaciones_cs_ev_2(3) = num_rq_CI_NT_m0
        arreglo_mail_notificaciones_cs_ev_2(4) = puerto_CI_NT_m0
        arreglo_mail_notificaciones_cs_ev_2(5) = cod_serv_CI_NT_m0
        ' Product code instead of the row's name, matching the fallback history entry.
        arreglo_mail_notificaciones_cs_ev_2(6) = cod_prod_CI_NT_m0 & " - (" & usuario_CI_NT_m0 & ")"
        arreglo_mail_notificaciones_cs_ev_2(7) = num_part_CI_NT_m0
        arreglo_mail_notificaciones_cs_ev_2(8) = usuario_CI_NT_m0
        arreglo_mail_notificaciones_cs_ev_2(9) = "" 'sms 
        arreglo_mail_notificaciones_cs_ev_2(10) = "" 'email
        arreglo_mail_notificaciones_cs_ev_2(11) = arreglo_sms_whats(0) 'notify_skype
        arreglo_mail_notificaciones_cs_ev_2(12) = arreglo_sms_whats(1) 'notify_telegram
        arreglo_mail_notificaciones_cs_ev_2(13) = arreglo_sms_whats(2) 'notify_whats
        ' As on the per-user path, the thread is started without waiting and replaces the previous
        ' value of the shared field.
        thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
        thread_sms_whats.Start(arreglo_mail_notificaciones_cs_ev_2)


        '**************************************

fin_cierre_NT:
        ' Both paths converge here; an exception before this point leaves the recordset to the
        ' outer Catch.
        rstemp.Close()

    Catch ex As Exception

        Err.Clear()

        ' Guards the cleanup: the recordset may be unopened (State 0) if the failure came from the
        ' query itself, and Close is called only when State is above zero.
        If Not (rstemp Is Nothing) Then


            ' The filter is cleared before closing the open recordset, which is then released by
            ' setting the variable to Nothing.
            If rstemp.State > 0 Then
                rstemp.Filter = ""
                rstemp.Close()
            End If
            rstemp = Nothing
        End If

        ' Logged after cleanup; no history entry, closing pass or notification is produced for a
        ' failure caught here.
        errors_log(ex.Message, "Servicio Eventos - Module2.0 - codigo_SIA_CI_NT_m0 -  " & codigo_SIA_CI_NT_m0 & " - " & descrip_prod_CI_NT_m0 & " num_part: " & num_part_CI_NT_m0 & " codigo: " & cod_serv_CI_NT_m0 & " particion:" & part_CI_NT_m0 & " descrip: " & cod_prod_CI_NT_m0)

    End Try

End Sub
End Module
