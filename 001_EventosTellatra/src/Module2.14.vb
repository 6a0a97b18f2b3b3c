Imports System
Imports System.Data.SqlClient
Imports System.Math
Imports ADODB
Imports System.Threading

Partial Module Module2

    ''' <summary>
    ''' Files one closing event that arrives as a 16-slot object array. A user row matching the
    ''' account, partition and zone supplies the displayed name; without one, the event's own
    ''' description is used. The event goes to the pending list or straight to history, follow-up
    ''' closing tasks run, and a notification thread is started. Errors inside the Try blocks are
    ''' logged and not rethrown, so the caller gets no result or failure signal from those parts.
    ''' </summary>
    Friend Sub cierre_CID(ByVal array_cierre_cid_m0 As Object())

        Dim cuenta_m_cid_m0 As Object = array_cierre_cid_m0(0)
        Dim num_part_m_cid_m0 As Object = array_cierre_cid_m0(1)
        Dim codigo_cid_m0 As Object = array_cierre_cid_m0(2)
        Dim zona_m_cid_m0 As Object = array_cierre_cid_m0(3)
        Dim fecha_cid_m0 As Object = array_cierre_cid_m0(4)
        Dim hora_cid_m0 As Object = array_cierre_cid_m0(5)
        Dim descrip_cid_m0 As Object = array_cierre_cid_m0(6)
        Dim cuenta_conv_m0 As Object = array_cierre_cid_m0(7)
        Dim particion_m_cid_m0 As Object = array_cierre_cid_m0(8)
        Dim numero_acdo_econet_m0 As Object = array_cierre_cid_m0(9)
        Dim user_m_m0 As Object = array_cierre_cid_m0(10)
        Dim tecla_m_cierre_m0 As Object = array_cierre_cid_m0(11)
        Dim rta_cid_m0 As Object = array_cierre_cid_m0(12)
        Dim hora_rta_cier_m0 As Object = array_cierre_cid_m0(13)
        Dim resultado_m_cierre_m0 As Object = array_cierre_cid_m0(14)
        Dim codigo_m_cierre_m0 As Object = array_cierre_cid_m0(15)


        Dim rs_recep_m0 As New Recordset
        Dim rs_estado_m0 As Recordset

        ' Only slots 0 to 2 of this starting array are read later, when the notify array is built,
        ' and they are still empty strings at that moment.
        Dim sms_mail_notify_m0 As String() = {"", "", "", Nothing}

        Try

            ' Val returns 0 for text with no leading digits as well as for zero. For example, zone
            ' "" or "000" with codigo_m_cierre_m0 = 5 makes the zone 5, and every later
            ' description and notification then shows "(5)".
            If Val(zona_m_cid_m0) = 0 And codigo_m_cierre_m0 > 0 Then

                zona_m_cid_m0 = codigo_m_cierre_m0

            End If

            ' Appending "" turns Nothing into an empty string, and doubling each single quote
            ' keeps the value inside the SQL literal. For example, a'b becomes 'a''b'. The query
            ' fetches every user row for this account and partition, and all of them stay open
            ' until fin_cierre_cid.
            rs_recep_m0.Open("select * from usuarios where cuenta_mst = '" & Replace(cuenta_m_cid_m0 & "", "'", "''") & "' and num_part = '" & Replace(num_part_m_cid_m0 & "", "'", "''") & "'", dbs,
                          CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            Try

                ' Len of Nothing is 0, so a missing result passes. A value of "OK" (2 chars)
                ' enters the user lookup, while "ERR" (3 chars) goes straight to the generic
                ' filing below.
                If Len(resultado_m_cierre_m0) < 3 Then

                    ' When verifica_evento returns False for this code and date, no user row is
                    ' examined and control drops to the generic filing after this block.
                    If verifica_evento(codigo_cid_m0, fecha_cid_m0) = True Then

                        ' Rows are walked in recordset order, and only the first row whose user
                        ' passes us_zn1_id for this zone is used.
                        While Not rs_recep_m0.EOF

                            ' CInt throws on a non-numeric usr value. The inner handler logs that
                            ' and continues to the generic filing, so that event is filed without
                            ' a user name.
                            If us_zn1_id(CInt(rs_recep_m0.Fields.Item("usr").Value.ToString), zona_m_cid_m0) Then

                                rs_estado_m0 = New Recordset
                                ' The lookup on the event number alone decides the destination. No
                                ' row in deshabilita_est sends the event to the pending list
                                ' through temp_dat_id_m0, and any row sends it to history through
                                ' hist_dat_id_m0.
                                rs_estado_m0.Open("select * from deshabilita_est where numero = '" & Replace(numero_acdo_econet_m0 & "", "'", "''") & "'", dbs,
                                              CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

                                If rs_estado_m0.EOF = True Then

                                    Try

                                        ' When pasada_cierre returns True for this account and
                                        ' partition, the language-dependent label takes the fourth
                                        ' slot instead of fecha_cid_m0, so the filed record shows
                                        ' the label where the date would be.
                                        If pasada_cierre(cuenta_m_cid_m0, num_part_m_cid_m0) Then

                                            If idioma = "English" Then

                                                ' Code and user are joined as "code - (user)", and
                                                ' the user's name and zone as "name - (zone)". For
                                                ' example, code E401, user 7, name Office and zone 5
                                                ' give "E401 - (7)" and "Office - (5)". The "C" slot
                                                ' is the same in every pending record made here.
                                                temp_dat_id_m0({cuenta_m_cid_m0, cuenta_conv_m0, particion_m_cid_m0, "CLOSING TIME PAST", hora_cid_m0,
                                                    codigo_cid_m0 & " - (" & user_m_m0 & ")", rs_recep_m0.Fields.Item("nombre").Value.ToString & " - (" & zona_m_cid_m0 & ")",
                                                    num_part_m_cid_m0, numero_acdo_econet_m0, "C", tecla_m_cierre_m0, rta_cid_m0, hora_rta_cier_m0, "", Nothing})

                                            Else

                                                temp_dat_id_m0({cuenta_m_cid_m0, cuenta_conv_m0, particion_m_cid_m0, "CIERRE PASADO DE HORARIO", hora_cid_m0,
                                                   codigo_cid_m0 & " - (" & user_m_m0 & ")", rs_recep_m0.Fields.Item("nombre").Value.ToString & " - (" & zona_m_cid_m0 & ")",
                                                   num_part_m_cid_m0, numero_acdo_econet_m0, "C", tecla_m_cierre_m0, rta_cid_m0, hora_rta_cier_m0, "", Nothing})

                                            End If


                                        Else

                                            ' The normal-time case does not depend on idioma,
                                            ' because the date itself needs no translation.
                                            temp_dat_id_m0({cuenta_m_cid_m0, cuenta_conv_m0, particion_m_cid_m0, fecha_cid_m0, hora_cid_m0,
                                                           codigo_cid_m0 & " - (" & user_m_m0 & ")", rs_recep_m0.Fields.Item("nombre").Value.ToString & " - (" & zona_m_cid_m0 & ")",
                                                           num_part_m_cid_m0, numero_acdo_econet_m0, "C", tecla_m_cierre_m0, rta_cid_m0, hora_rta_cier_m0, "", Nothing})

                                        End If


                                    Catch ex As Exception

                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.0 - Pasada Cierre - Cierre_CID")

                                    End Try

                                    ' The follow-up tasks have their own Try, so a failure while
                                    ' filing the event still lets varios_cierre run, and a failure
                                    ' in varios_cierre is logged separately.
                                    Try

                                        varios_cierre(cuenta_m_cid_m0, num_part_m_cid_m0, cuenta_conv_m0, particion_m_cid_m0)

                                    Catch ex As Exception

                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.0 - Varios Cierre - Cierre_CID")

                                    End Try


                                Else


                                    ' History branch. It makes the same past-time decision as the
                                    ' pending branch, but the record also carries the current time
                                    ' and date and a fixed dispatch note.
                                    Try

                                        If pasada_cierre(cuenta_m_cid_m0, num_part_m_cid_m0) Then

                                            If idioma = "English" Then

                                                ' Converting Now to UTC and back yields the current
                                                ' local time. It is formatted as HH:mm:ss and
                                                ' dd/MM/yyyy for the dispatch time and date slots.
                                                hist_dat_id_m0({cuenta_m_cid_m0, num_part_m_cid_m0, codigo_cid_m0 & " - (" & user_m_m0 & ")", "CLOSING TIME PAST",
                                                 hora_cid_m0, rs_recep_m0.Fields.Item("nombre").Value.ToString & " - (" & zona_m_cid_m0 & ")",
                                                 cuenta_conv_m0, particion_m_cid_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                                                 "Automatic Dispatch System - No Procedure Selected Event", rta_cid_m0, hora_rta_cier_m0, Nothing})

                                            Else

                                                hist_dat_id_m0({cuenta_m_cid_m0, num_part_m_cid_m0, codigo_cid_m0 & " - (" & user_m_m0 & ")", "CIERRE PASADO DE HORARIO",
                                                  hora_cid_m0, rs_recep_m0.Fields.Item("nombre").Value.ToString & " - (" & zona_m_cid_m0 & ")",
                                                  cuenta_conv_m0, particion_m_cid_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                                                  "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", rta_cid_m0, hora_rta_cier_m0, Nothing})

                                            End If

                                        Else

                                            If idioma = "English" Then

                                                hist_dat_id_m0({cuenta_m_cid_m0, num_part_m_cid_m0, codigo_cid_m0 & " - (" & user_m_m0 & ")", fecha_cid_m0,
                                                   hora_cid_m0, rs_recep_m0.Fields.Item("nombre").Value.ToString & " - (" & zona_m_cid_m0 & ")",
                                                   cuenta_conv_m0, particion_m_cid_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                                                   "Automatic Dispatch System - No Procedure Selected Event", rta_cid_m0, hora_rta_cier_m0, Nothing})

                                            Else

                                                hist_dat_id_m0({cuenta_m_cid_m0, num_part_m_cid_m0, codigo_cid_m0 & " - (" & user_m_m0 & ")", fecha_cid_m0,
                                                  hora_cid_m0, rs_recep_m0.Fields.Item("nombre").Value.ToString & " - (" & zona_m_cid_m0 & ")",
                                                  cuenta_conv_m0, particion_m_cid_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                                                  "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", rta_cid_m0, hora_rta_cier_m0, Nothing})

                                            End If

                                        End If

                                    Catch ex As Exception

                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.0 - Pasada Cierre - Cierre_CID")

                                    End Try

                                    Try

                                        varios_cierre(cuenta_m_cid_m0, num_part_m_cid_m0, cuenta_conv_m0, particion_m_cid_m0)

                                    Catch ex As Exception

                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.0 - Varios Cierre - Cierre_CID")

                                    End Try


                                End If

                                ' Only this recordset is closed here; rs_recep_m0 stays open until
                                ' the label, because the name is read from it again on the next
                                ' line.
                                rs_estado_m0.Close()

                                ' The right-hand side is evaluated before the assignment, so slots
                                ' 11 to 13 copy the starting empty strings, slots 9 and 10 are
                                ' empty, and slot 8 passes the zone on its own.
                                sms_mail_notify_m0 = {cuenta_m_cid_m0, cuenta_conv_m0, particion_m_cid_m0, fecha_cid_m0, hora_cid_m0,
                                           codigo_cid_m0, rs_recep_m0.Fields.Item("nombre").Value.ToString & " - (" & zona_m_cid_m0 & ")", num_part_m_cid_m0, zona_m_cid_m0,
                                           "", "", sms_mail_notify_m0(0), sms_mail_notify_m0(1), sms_mail_notify_m0(2), Nothing}

                                ' Each event gets a new thread, and the field is overwritten on
                                ' every call. The thread is not joined, so this routine continues
                                ' while verifica_group_sms_mail_notify works on the array passed
                                ' to Start.
                                thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(sms_mail_notify_m0)

                                ' Jumping out of the loop and both Try blocks skips the generic
                                ' filing below, so a matched user leads to exactly one filing and
                                ' one notification thread.
                                GoTo fin_cierre_cid

                            End If

                            ' When no row matches, the loop ends at EOF and the generic filing
                            ' below runs instead.
                            rs_recep_m0.MoveNext()

                        End While

                    End If

                End If

            Catch ex As Exception

                ' After logging, execution continues to the generic filing below. Any filing or
                ' notification already done in the block above before the exception is not undone.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.0 - codigo_SIA_CI_m0 - " & cuenta_m_cid_m0 & " - " & cuenta_conv_m0 & " num_part: " & num_part_m_cid_m0 & " codigo: " & codigo_cid_m0 & " particion:" & particion_m_cid_m0 & " descrip: " & descrip_cid_m0)

            End Try

            ' Reached when the result has 3 or more characters, when verifica_evento is False,
            ' when no user row matches the zone, or when the block above threw. It repeats the
            ' same pending-or-history decision, with descrip_cid_m0 in place of the user's name.
            rs_estado_m0 = New Recordset
            rs_estado_m0.Open("select * from deshabilita_est where numero = '" & Replace(numero_acdo_econet_m0 & "", "'", "''") & "'", dbs,
                              CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            ' A new Recordset is opened here, so any recordset from the matched-user path is not
            ' reused.
            If rs_estado_m0.EOF = True Then

                Try

                    If pasada_cierre(cuenta_m_cid_m0, num_part_m_cid_m0) Then

                        If idioma = "English" Then

                            temp_dat_id_m0({cuenta_m_cid_m0, cuenta_conv_m0, particion_m_cid_m0, "CLOSING TIME PAST", hora_cid_m0,
                               codigo_cid_m0 & " - (" & user_m_m0 & ")", descrip_cid_m0 & " - (" & zona_m_cid_m0 & ")",
                               num_part_m_cid_m0, numero_acdo_econet_m0, "C", tecla_m_cierre_m0, rta_cid_m0, hora_rta_cier_m0, "", Nothing})

                        Else

                            temp_dat_id_m0({cuenta_m_cid_m0, cuenta_conv_m0, particion_m_cid_m0, "CIERRE PASADO DE HORARIO", hora_cid_m0,
                               codigo_cid_m0 & " - (" & user_m_m0 & ")", descrip_cid_m0 & " - (" & zona_m_cid_m0 & ")",
                               num_part_m_cid_m0, numero_acdo_econet_m0, "C", tecla_m_cierre_m0, rta_cid_m0, hora_rta_cier_m0, "", Nothing})

                        End If

                    Else

                        ' The description reads "descrip - (zone)". For example, "Closing - (5)"
                        ' when the description is Closing and the zone is 5.
                        temp_dat_id_m0({cuenta_m_cid_m0, cuenta_conv_m0, particion_m_cid_m0, fecha_cid_m0, hora_cid_m0,
                                       codigo_cid_m0 & " - (" & user_m_m0 & ")", descrip_cid_m0 & " - (" & zona_m_cid_m0 & ")",
                                       num_part_m_cid_m0, numero_acdo_econet_m0, "C", tecla_m_cierre_m0, rta_cid_m0, hora_rta_cier_m0, "", Nothing})

                    End If

                Catch ex As Exception

                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Pasada Cierre - Cierre_CID - " & cuenta_m_cid_m0 & " - " & cuenta_conv_m0 & " num_part: " & num_part_m_cid_m0 & " codigo: " & codigo_cid_m0 & " particion:" & particion_m_cid_m0 & " descrip: " & descrip_cid_m0)

                End Try

                Try

                    varios_cierre(cuenta_m_cid_m0, num_part_m_cid_m0, cuenta_conv_m0, particion_m_cid_m0)

                Catch ex As Exception

                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Varios Cierre - Cierre_CID - " & cuenta_m_cid_m0 & " - " & cuenta_conv_m0 & " num_part: " & num_part_m_cid_m0 & " codigo: " & codigo_cid_m0 & " particion:" & particion_m_cid_m0 & " descrip: " & descrip_cid_m0)

                End Try


            Else

                ' In history on this path, the code is passed on its own, without the " - (user)"
                ' suffix used in pending records.
                Try

                    If pasada_cierre(cuenta_m_cid_m0, num_part_m_cid_m0) Then

                        If idioma = "English" Then

                            ' In this English past-time branch, the dispatch note is the English
                            ' text, the same one the normal-time branch below uses.
                            hist_dat_id_m0({cuenta_m_cid_m0, num_part_m_cid_m0, codigo_cid_m0, "CLOSING TIME PAST",
                                           hora_cid_m0, descrip_cid_m0 & " - (" & zona_m_cid_m0 & ")",
                                           cuenta_conv_m0, particion_m_cid_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                                           "Automatic Dispatch System - No Procedure Selected Event", rta_cid_m0, hora_rta_cier_m0, Nothing})

                        Else

                            hist_dat_id_m0({cuenta_m_cid_m0, num_part_m_cid_m0, codigo_cid_m0, "CIERRE PASADO DE HORARIO",
                                           hora_cid_m0, descrip_cid_m0 & " - (" & zona_m_cid_m0 & ")",
                                           cuenta_conv_m0, particion_m_cid_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                                           "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", rta_cid_m0, hora_rta_cier_m0, Nothing})

                        End If


                    Else

                        If idioma = "English" Then

                            hist_dat_id_m0({cuenta_m_cid_m0, num_part_m_cid_m0, codigo_cid_m0, fecha_cid_m0,
                                           hora_cid_m0, descrip_cid_m0 & " - (" & zona_m_cid_m0 & ")",
                                           cuenta_conv_m0, particion_m_cid_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                                           "Automatic Dispatch System - No Procedure Selected Event", rta_cid_m0, hora_rta_cier_m0, Nothing})

                        Else

                            ' The only difference from the English branch is the dispatch note
                            ' text; the date slot holds fecha_cid_m0 in both.
                            hist_dat_id_m0({cuenta_m_cid_m0, num_part_m_cid_m0, codigo_cid_m0, fecha_cid_m0,
                                           hora_cid_m0, descrip_cid_m0 & " - (" & zona_m_cid_m0 & ")",
                                           cuenta_conv_m0, particion_m_cid_m0, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"),
                                           "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", rta_cid_m0, hora_rta_cier_m0, Nothing})

                        End If

                    End If

                Catch ex As Exception

                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Pasada Cierre - Cierre_CID - " & cuenta_m_cid_m0 & " - " & cuenta_conv_m0 & " num_part: " & num_part_m_cid_m0 & " codigo: " & codigo_cid_m0 & " particion:" & particion_m_cid_m0 & " descrip: " & descrip_cid_m0)

                End Try

                Try

                    varios_cierre(cuenta_m_cid_m0, num_part_m_cid_m0, cuenta_conv_m0, particion_m_cid_m0)

                Catch ex As Exception

                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Varios Cierre - Cierre_CID - " & cuenta_m_cid_m0 & " - " & cuenta_conv_m0 & " num_part: " & num_part_m_cid_m0 & " codigo: " & codigo_cid_m0 & " particion:" & particion_m_cid_m0 & " descrip: " & descrip_cid_m0)

                End Try


            End If

            ' The estado recordset is closed before the notify thread starts; the user recordset
            ' is closed only at the label.
            rs_estado_m0.Close()

            ' Built like the matched-user array, but the description is the event's own text, so
            ' notification receivers see no user name.
            sms_mail_notify_m0 = {cuenta_m_cid_m0, cuenta_conv_m0, particion_m_cid_m0, fecha_cid_m0, hora_cid_m0,
                                           codigo_cid_m0, descrip_cid_m0 & " - (" & zona_m_cid_m0 & ")", num_part_m_cid_m0, zona_m_cid_m0,
                                           "", "", sms_mail_notify_m0(0), sms_mail_notify_m0(1), sms_mail_notify_m0(2), Nothing}

            ' Started here exactly once for events that reach the generic path, as the
            ' matched-user path jumps past these lines.
            thread_sms_whats = New Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(sms_mail_notify_m0)

' Both paths end here. rs_recep_m0 is closed only on the normal route; the handler below closes it
' when an exception occurs.
fin_cierre_cid:
            rs_recep_m0.Close()

        Catch ex As Exception

            Err.Clear()

            ' Reached only when an exception escapes the inner handlers, for example from the user
            ' query itself. The user recordset is closed only if it was actually opened (State >
            ' 0).
            If rs_recep_m0 IsNot Nothing Then

                If rs_recep_m0.State > 0 Then

                    ' The filter is cleared before Close, and the variable is then released so the
                    ' object is not reused.
                    rs_recep_m0.Filter = ""
                    rs_recep_m0.Close()

                End If

                rs_recep_m0 = Nothing

            End If

            ' The log gets the full event context, while the Windows event log entry carries only
            ' the event code.
            errors_log(ex.Message, "Servicio Eventos - Module2.0 -  Cierre_CID - " & cuenta_m_cid_m0 & " - " & cuenta_conv_m0 & " num_part: " & num_part_m_cid_m0 & " codigo: " & codigo_cid_m0 & " particion:" & particion_m_cid_m0 & " descrip: " & descrip_cid_m0)
            eventlog_control.WriteEntry("Module2.0 - Cierre_CID " & codigo_cid_m0)

        End Try

    End Sub

End Module
