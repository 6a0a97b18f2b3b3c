Partial Module Module2_2

    ''' <summary>
    ''' Handles one closing event for an account and partition: it looks for the user who closed,
    ''' writes one history entry, runs the follow-up closing tasks and starts a notification thread.
    ''' The array is read by position, so callers must fill all fourteen slots in this order.
    ''' </summary>
    Friend Sub cierre_NT(array_cierre_NT_m2 As Object())

        Dim codigo_SIA_CI_NT_m2 As Object = array_cierre_NT_m2(0)
        Dim num_part_CENT_m2 As Object = array_cierre_NT_m2(1)
        Dim codigo_CENT_m2 As Object = array_cierre_NT_m2(2)
        Dim particion_CENT_m2 As Object = array_cierre_NT_m2(3)
        Dim concat_zn1_CENT_m2 As Object = array_cierre_NT_m2(4)
        Dim nom_zn1_CENT_m2 As Object = array_cierre_NT_m2(5)
        Dim hora_CENT_m2 As Object = array_cierre_NT_m2(6)
        Dim nom_eve_CENT_m2 As Object = array_cierre_NT_m2(7)
        Dim cod_usr_CENT_m2 As Object = array_cierre_NT_m2(8)
        Dim vvv_texto_CENT_m2 As Object = array_cierre_NT_m2(9)
        Dim mult_emp_CENT_m2 As Object = array_cierre_NT_m2(10)
        Dim mult_suc_CENT_m2 As Object = array_cierre_NT_m2(11)
        Dim zona_CENT_m2 As Object = array_cierre_NT_m2(12)
        Dim mult_parts_CENT_m2 As Object = array_cierre_NT_m2(13)

        Dim oRs_U_CENT_m2 As ADODB.Recordset

        oRs_U_CENT_m2 = New ADODB.Recordset

        ' Four slots are declared, but only 0 to 2 are set to empty strings. Those three are
        ' passed to the notifier as the urgency fields; slot 3 stays Nothing and is never passed.
        Dim urg_CENT_m2(3) As String

        urg_CENT_m2(0) = ""
        urg_CENT_m2(1) = ""
        urg_CENT_m2(2) = ""

        Try
            ' A partition of zero is replaced by the multi-partition value when that value is
            ' positive. For example, particion "0" with mult_parts 2 becomes 2, and that number is
            ' then shown in the "(n)" suffix and sent to the notifier.
            If (Val(particion_CENT_m2) = 0) And (mult_parts_CENT_m2 > 0) Then
                particion_CENT_m2 = mult_parts_CENT_m2
            End If

            ' Single quotes in both values are doubled before they are put into the SQL, so
            ' O'Brien is sent as O''Brien. The `& ""` turns a Nothing value into an empty string
            ' first. The recordset is read-only and is searched only row by row below.
            oRs_U_CENT_m2.Open("select * from usuarios where cuenta_mst = '" & Replace(codigo_SIA_CI_NT_m2 & "", "'", "''") & "' and num_part = '" & Replace(num_part_CENT_m2 & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            Try
                ' Only zones shorter than three characters look up a user. A Nothing zone has Len
                ' 0, so it takes this branch too. Longer zones go straight to the generic entry
                ' further down.
                If Len(zona_CENT_m2) < 3 Then
                    If verifica_evento(codigo_CENT_m2, concat_zn1_CENT_m2) Then
                        Do While Not oRs_U_CENT_m2.EOF
                            ' The first row whose usr value passes us_zn1_id for this partition is
                            ' taken as the closing user. Later rows are never examined.
                            If us_zn1_id(CType(oRs_U_CENT_m2.Fields("usr").Value, Object).ToString(), particion_CENT_m2) Then
                                Try
                                    ' A late closing replaces the zone text with a fixed label. An
                                    ' on-time closing keeps concat_zn1_CENT_m2. The sixth element
                                    ' is the user's nombre followed by the partition, such as
                                    ' "Name - (2)". Time and date are the local clock formatted as
                                    ' HH:mm:ss and dd/MM/yyyy.
                                    If pasada_cierre(codigo_SIA_CI_NT_m2, num_part_CENT_m2) Then
                                        If idioma = "English" Then
                                            hist_dat_id({codigo_SIA_CI_NT_m2, num_part_CENT_m2, codigo_CENT_m2, "CLOSING TIME PAST", nom_zn1_CENT_m2,
                                                   CType(oRs_U_CENT_m2.Fields("nombre").Value, Object).ToString() & " - (" & particion_CENT_m2 & ")",
                                                   nom_eve_CENT_m2, cod_usr_CENT_m2, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"),
                                                   "Automatic Dispatch System - No Procedure Selected Event", mult_emp_CENT_m2, mult_suc_CENT_m2, Nothing})
                                        Else
                                            hist_dat_id({codigo_SIA_CI_NT_m2, num_part_CENT_m2, codigo_CENT_m2, "CIERRE PASADO DE HORARIO", nom_zn1_CENT_m2,
                                                   CType(oRs_U_CENT_m2.Fields("nombre").Value, Object).ToString() & " - (" & particion_CENT_m2 & ")",
                                                   nom_eve_CENT_m2, cod_usr_CENT_m2, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"),
                                                   "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", mult_emp_CENT_m2, mult_suc_CENT_m2, Nothing})
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id({codigo_SIA_CI_NT_m2, num_part_CENT_m2, codigo_CENT_m2, concat_zn1_CENT_m2, nom_zn1_CENT_m2,
                                             CType(oRs_U_CENT_m2.Fields("nombre").Value, Object).ToString() & " - (" & particion_CENT_m2 & ")",
                                             nom_eve_CENT_m2, cod_usr_CENT_m2, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"),
                                             "Automatic Dispatch System - No Procedure Selected Event", mult_emp_CENT_m2, mult_suc_CENT_m2, Nothing})
                                        Else
                                            hist_dat_id({codigo_SIA_CI_NT_m2, num_part_CENT_m2, codigo_CENT_m2, concat_zn1_CENT_m2, nom_zn1_CENT_m2,
                                             CType(oRs_U_CENT_m2.Fields("nombre").Value, Object).ToString() & " - (" & particion_CENT_m2 & ")",
                                             nom_eve_CENT_m2, cod_usr_CENT_m2, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"),
                                             "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", mult_emp_CENT_m2, mult_suc_CENT_m2, Nothing})
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' A failure in the late-closing check or in the history write
                                    ' is logged here only. The closing tasks and the notification
                                    ' below still run for the matched user.
                                    Err.Clear()

                                    ' The log text labels cod_usr_CENT_m2 as "particion" and
                                    ' hora_CENT_m2 as "descrip". Keep these labels in mind when
                                    ' searching the logs.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 -  Pasada Cierre  - codigo_SIA_CI_NT_m2 -  " & codigo_SIA_CI_NT_m2 & " - " & nom_eve_CENT_m2 & " num_part: " & num_part_CENT_m2 & " codigo: " & codigo_CENT_m2 & " particion:" & cod_usr_CENT_m2 & " descrip: " & hora_CENT_m2)
                                End Try
                                Try
                                    ' Runs for the matched user after the history entry, whatever
                                    ' that entry's outcome was.
                                    varios_cierre(codigo_SIA_CI_NT_m2, num_part_CENT_m2, nom_eve_CENT_m2, cod_usr_CENT_m2)
                                Catch ex As Exception
                                    Err.Clear()

                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 -  Varios Cierre  - codigo_SIA_CI_NT_m2 -  " & codigo_SIA_CI_NT_m2 & " - " & nom_eve_CENT_m2 & " num_part: " & num_part_CENT_m2 & " codigo: " & codigo_CENT_m2 & " particion:" & cod_usr_CENT_m2 & " descrip: " & hora_CENT_m2)
                                End Try

                                ' thread_sms_whats is not declared in this method, so each call
                                ' replaces the reference to any earlier thread. The new thread
                                ' runs on its own, and this method never waits for it.
                                thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)

                                ' The notifier receives fifteen positional strings. Slots 9 and 10
                                ' are empty, slots 11 to 13 are the blank urgency values, and the
                                ' last slot is Nothing.
                                thread_sms_whats.Start(New String() {codigo_SIA_CI_NT_m2, nom_eve_CENT_m2, cod_usr_CENT_m2, concat_zn1_CENT_m2, nom_zn1_CENT_m2, codigo_CENT_m2,
                                            CType(oRs_U_CENT_m2.Fields("nombre").Value, Object).ToString() & " - (" & particion_CENT_m2 & ")",
                                            num_part_CENT_m2, particion_CENT_m2, "", "", urg_CENT_m2(0), urg_CENT_m2(1), urg_CENT_m2(2), Nothing})

                                ' Jumps past the generic path so that a matched user produces
                                ' exactly one history entry, one run of the closing tasks and one
                                ' notification.
                                GoTo cerrar_rs_CENT_m2
                            End If
                            ' Moves on only while no user has matched. When no row matches, the
                            ' loop ends at EOF and control falls through to the generic path.
                            oRs_U_CENT_m2.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' Any exception in the zone check, the event check, the user lookup, or the loop
                ' itself ends up here. After it is logged, execution continues into the generic
                ' path below.
                Err.Clear()

                errors_log(ex.Message, "Servicio Eventos - Module2.2 -  CierreNT - codigo_SIA_CI_NT_m2 -  " & codigo_SIA_CI_NT_m2 & " - " & nom_eve_CENT_m2 & " num_part: " & num_part_CENT_m2 & " codigo: " & codigo_CENT_m2 & " particion:" & cod_usr_CENT_m2 & " descrip: " & hora_CENT_m2)
            End Try

            Try
                ' This is the generic path. It is reached when the zone is three or more
                ' characters long, when verifica_evento is false, when no user matches, or after
                ' the error above. It has the same late and on-time branches as the user path, but
                ' uses hora_CENT_m2 where the user's name would go, giving a value like "hora -
                ' (2)".
                If pasada_cierre(codigo_SIA_CI_NT_m2, num_part_CENT_m2) Then
                    If idioma = "English" Then
                        hist_dat_id({codigo_SIA_CI_NT_m2, num_part_CENT_m2, codigo_CENT_m2, "CLOSING TIME PAST", nom_zn1_CENT_m2,
                               hora_CENT_m2 & " - (" & particion_CENT_m2 & ")",
                               nom_eve_CENT_m2, cod_usr_CENT_m2, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"),
                               "Automatic Dispatch System - No Procedure Selected Event", mult_emp_CENT_m2, mult_suc_CENT_m2, Nothing})
                    Else
                        hist_dat_id({codigo_SIA_CI_NT_m2, num_part_CENT_m2, codigo_CENT_m2, "CIERRE PASADO DE HORARIO", nom_zn1_CENT_m2,
                               hora_CENT_m2 & " - (" & particion_CENT_m2 & ")",
                               nom_eve_CENT_m2, cod_usr_CENT_m2, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"),
                               "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", mult_emp_CENT_m2, mult_suc_CENT_m2, Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id({codigo_SIA_CI_NT_m2, num_part_CENT_m2, codigo_CENT_m2, concat_zn1_CENT_m2, nom_zn1_CENT_m2,
                         hora_CENT_m2 & " - (" & particion_CENT_m2 & ")",
                         nom_eve_CENT_m2, cod_usr_CENT_m2, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"),
                         "Automatic Dispatch System - No Procedure Selected Event", mult_emp_CENT_m2, mult_suc_CENT_m2, Nothing})
                    Else
                        hist_dat_id({codigo_SIA_CI_NT_m2, num_part_CENT_m2, codigo_CENT_m2, concat_zn1_CENT_m2, nom_zn1_CENT_m2,
                      hora_CENT_m2 & " - (" & particion_CENT_m2 & ")",
                      nom_eve_CENT_m2, cod_usr_CENT_m2, Format(Now.ToUniversalTime().ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime().ToLocalTime, "dd/MM/yyyy"),
                      "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", mult_emp_CENT_m2, mult_suc_CENT_m2, Nothing})
                    End If
                End If
            Catch ex As Exception
                Err.Clear()

                errors_log(ex.Message, "Servicio Eventos - Module2.2 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m2 -  " & codigo_SIA_CI_NT_m2 & " - " & nom_eve_CENT_m2 & " num_part: " & num_part_CENT_m2 & " codigo: " & codigo_CENT_m2 & " particion:" & cod_usr_CENT_m2 & " descrip: " & hora_CENT_m2)
            End Try
            Try
                ' These are the same closing tasks as in the user path, with their own log label
                ' ("Varios Cierre 2") so the two paths can be told apart in the log.
                varios_cierre(codigo_SIA_CI_NT_m2, num_part_CENT_m2, nom_eve_CENT_m2, cod_usr_CENT_m2)
            Catch ex As Exception
                Err.Clear()

                errors_log(ex.Message, "Servicio Eventos - Module2.2 -  Varios Cierre 2 - codigo_SIA_CI_NT_m2 -  " & codigo_SIA_CI_NT_m2 & " - " & nom_eve_CENT_m2 & " num_part: " & num_part_CENT_m2 & " codigo: " & codigo_CENT_m2 & " particion:" & cod_usr_CENT_m2 & " descrip: " & hora_CENT_m2)
            End Try

            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)

            ' Sends the same fifteen-slot layout as the user path, with the hora-based text in
            ' slot 6.
            thread_sms_whats.Start(New String() {codigo_SIA_CI_NT_m2, nom_eve_CENT_m2, cod_usr_CENT_m2, concat_zn1_CENT_m2, nom_zn1_CENT_m2, codigo_CENT_m2,
                        hora_CENT_m2 & " - (" & particion_CENT_m2 & ")",
                        num_part_CENT_m2, particion_CENT_m2, "", "", urg_CENT_m2(0), urg_CENT_m2(1), urg_CENT_m2(2), Nothing})

' Both the matched-user path and the generic path arrive here, so the recordset is closed exactly
' once on either path.
cerrar_rs_CENT_m2:
            oRs_U_CENT_m2.Close()

        Catch ex As Exception
            Err.Clear()
            ' Open failures and errors from the thread starts land here. The recordset is closed
            ' only when State is above zero, meaning it was actually opened. Its Filter is cleared
            ' first, and the variable is then released.
            If Not oRs_U_CENT_m2 Is Nothing Then
                If oRs_U_CENT_m2.State > 0 Then
                    oRs_U_CENT_m2.Filter = ""
                    oRs_U_CENT_m2.Close()
                End If
                oRs_U_CENT_m2 = Nothing
            End If

            ' This is the only log entry without a step name, which marks an error that none of
            ' the inner handlers caught.
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - codigo_SIA_CI_NT_m2 -  " & codigo_SIA_CI_NT_m2 & " - " & nom_eve_CENT_m2 & " num_part: " & num_part_CENT_m2 & " codigo: " & codigo_CENT_m2 & " particion:" & cod_usr_CENT_m2 & " descrip: " & hora_CENT_m2)
        End Try

    End Sub

End Module
