' Handles a closing event for one cuenta and partition. It resolves the user id, reads that
' cuenta's rows from usuarios, writes one history record through hist_dat_id, runs varios_cierre
' and hands a notification array to verifica_group_sms_mail_notify on a background thread. A
' matching stored user supplies the display name when the zone and event checks pass; otherwise
' the caller's username_nt_m4 is used. Each step sits in its own Try and logs failures through
' errors_log, so the later steps still run.
Imports System.Threading

Partial Module Module2_4

    ''' <summary>
    ''' The 14 reads below sit outside the Try, so an array shorter than 14 elements throws
    ''' IndexOutOfRangeException to the caller.
    ''' </summary>
    Private Sub cierre_NT(ByVal array_cierre_NT_m4 As Object())
        Dim cuenta_nt_m4 As Object = array_cierre_NT_m4(0)
        Dim partition_nt_m4 As Object = array_cierre_NT_m4(1)
        Dim codigo_nt_m4 As Object = array_cierre_NT_m4(2)
        Dim userid_1_nt_m4 As Object = array_cierre_NT_m4(3)
        Dim prioridad_nt_m4 As Object = array_cierre_NT_m4(4)
        Dim zona_nt_m4 As Object = array_cierre_NT_m4(5)
        Dim username_nt_m4 As Object = array_cierre_NT_m4(6)
        Dim descrip_nt_m4 As Object = array_cierre_NT_m4(7)
        Dim particion_nt_m4 As Object = array_cierre_NT_m4(8)
        Dim fecha_evento_nt_m4 As Object = array_cierre_NT_m4(9)
        Dim nomevento_nt_m4 As Object = array_cierre_NT_m4(10)
        Dim zn1_nt_m4 As Object = array_cierre_NT_m4(11)
        Dim zn_nt_m4 As Object = array_cierre_NT_m4(12)
        Dim equipo As Object = array_cierre_NT_m4(13)
        Dim RS_cierre_nt_m4 As New ADODB.Recordset
        ' Only the first three slots are set, and they reach slots 11 to 13 of each notification
        ' array as empty strings.
        Dim users_nt_m4(3) As String
        users_nt_m4(0) = ""
        users_nt_m4(1) = ""
        users_nt_m4(2) = ""
        Try
            ' Val gives zero for an empty or non-numeric user id, and then a positive equipo
            ' replaces it; for example, userid "" with equipo 5 makes 5 the id that is shown and
            ' notified.
            If (Val(userid_1_nt_m4) = 0) And (equipo > 0) Then
                userid_1_nt_m4 = equipo
            End If
            ' Single quotes in both values are doubled so they stay inside the SQL literals; the
            ' read-only recordset is closed at fin_cierre or in the outer Catch.
            RS_cierre_nt_m4.Open("select * from usuarios where cuenta_mst = '" & Replace(Convert.ToString(cuenta_nt_m4), "'", "''") & "' and num_part = '" & Replace(Convert.ToString(partition_nt_m4), "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Try
                ' The stored-user search runs only when the zone text is shorter than three
                ' characters and verifica_evento accepts the code and priority. For example, "07"
                ' qualifies and "123" does not, and Len of Nothing is 0. Otherwise control drops
                ' to the fallback path.
                If ((Len(zn_nt_m4) < 3) AndAlso (verifica_evento(codigo_nt_m4, prioridad_nt_m4))) Then
                    Do While Not RS_cierre_nt_m4.EOF
                        ' The first row whose usr, converted by CInt, satisfies us_zn1_id against
                        ' the resolved id wins; a usr that CInt cannot convert throws, which ends
                        ' the search.
                        If ((us_zn1_id(CInt(RS_cierre_nt_m4.Fields("usr").Value.ToString), userid_1_nt_m4))) Then
                            Try
                                ' pasada_cierre picks whether the fourth history field holds the
                                ' late-closing text or the incoming priority; idioma only picks
                                ' English or Spanish wording.
                                If (pasada_cierre(cuenta_nt_m4, partition_nt_m4)) Then
                                    If (idioma = "English") Then
                                        ' Time and date come from separate Now reads, converted to
                                        ' UTC and back to local, giving 24-hour HH:mm:ss and
                                        ' day-first dd/MM/yyyy; the name field is nombre followed
                                        ' by " - (5)" for id 5.
                                        hist_dat_id(New String() {cuenta_nt_m4, partition_nt_m4, codigo_nt_m4, "CLOSING TIME PAST", zona_nt_m4, RS_cierre_nt_m4.Fields("nombre").Value.ToString & " - (" & userid_1_nt_m4 & ")", descrip_nt_m4, particion_nt_m4, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", nomevento_nt_m4, zn1_nt_m4, Nothing})
                                    Else
                                        hist_dat_id(New String() {cuenta_nt_m4, partition_nt_m4, codigo_nt_m4, "CIERRE PASADO DE HORARIO", zona_nt_m4, RS_cierre_nt_m4.Fields("nombre").Value.ToString & " - (" & userid_1_nt_m4 & ")", descrip_nt_m4, particion_nt_m4, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", nomevento_nt_m4, zn1_nt_m4, Nothing})
                                    End If
                                Else
                                    If (idioma = "English") Then
                                        hist_dat_id(New String() {cuenta_nt_m4, partition_nt_m4, codigo_nt_m4, prioridad_nt_m4, zona_nt_m4, RS_cierre_nt_m4.Fields("nombre").Value.ToString & " - (" & userid_1_nt_m4 & ")", descrip_nt_m4, particion_nt_m4, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", nomevento_nt_m4, zn1_nt_m4, Nothing})
                                    Else
                                        hist_dat_id(New String() {cuenta_nt_m4, partition_nt_m4, codigo_nt_m4, prioridad_nt_m4, zona_nt_m4, RS_cierre_nt_m4.Fields("nombre").Value.ToString & " - (" & userid_1_nt_m4 & ")", descrip_nt_m4, particion_nt_m4, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", nomevento_nt_m4, zn1_nt_m4, Nothing})
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 -  Pasada Cierre  - codigo_SIA_CI_NT_m4 -  " & cuenta_nt_m4 & " - " & descrip_nt_m4 & " num_part: " & partition_nt_m4 & " codigo: " & codigo_nt_m4 & " particion:" & particion_nt_m4 & " descrip: " & username_nt_m4)
                            End Try
                            ' A failure in varios_cierre is logged and does not stop the
                            ' notification thread from starting.
                            Try
                                varios_cierre(cuenta_nt_m4, partition_nt_m4, descrip_nt_m4, particion_nt_m4)
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 -  Varios Cierre  - codigo_SIA_CI_NT_m4 -  " & cuenta_nt_m4 & " - " & descrip_nt_m4 & " num_part: " & partition_nt_m4 & " codigo: " & codigo_nt_m4 & " particion:" & particion_nt_m4 & " descrip: " & username_nt_m4)
                            End Try
                            ' Upper bound 14 gives 15 slots. Slots 9 and 10 are empty strings and
                            ' slot 14 stays Nothing. Both paths build this layout alike except for
                            ' slot 6.
                            Dim Array_zonas_sms_notify(14) As String
                            Array_zonas_sms_notify(0) = cuenta_nt_m4
                            Array_zonas_sms_notify(1) = descrip_nt_m4
                            Array_zonas_sms_notify(2) = particion_nt_m4
                            Array_zonas_sms_notify(3) = prioridad_nt_m4
                            Array_zonas_sms_notify(4) = zona_nt_m4
                            Array_zonas_sms_notify(5) = codigo_nt_m4
                            Array_zonas_sms_notify(6) = RS_cierre_nt_m4.Fields("nombre").Value.ToString & " - (" & userid_1_nt_m4 & ")"
                            Array_zonas_sms_notify(7) = partition_nt_m4
                            Array_zonas_sms_notify(8) = userid_1_nt_m4
                            Array_zonas_sms_notify(9) = ""
                            Array_zonas_sms_notify(10) = ""
                            Array_zonas_sms_notify(11) = users_nt_m4(0)
                            Array_zonas_sms_notify(12) = users_nt_m4(1)
                            Array_zonas_sms_notify(13) = users_nt_m4(2)
                            ' Each call stores a new thread in the shared thread_sms_whats field,
                            ' replacing the previous reference, and nothing here waits for it.
                            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                            thread_sms_whats.Start(Array_zonas_sms_notify)
                            ' Jumping to fin_cierre skips the fallback, so a matched user yields
                            ' one history record and one notification.
                            GoTo fin_cierre
                        End If
                        RS_cierre_nt_m4.MoveNext()
                    Loop
                End If
            Catch ex As Exception
                ' Any exception in the search is logged here and execution continues into the
                ' fallback path. This includes one thrown after a matched user's record was
                ' already written, and the fallback then writes its own record.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 -  CierreNT - codigo_SIA_CI_NT_m4 -  " & cuenta_nt_m4 & " - " & descrip_nt_m4 & " num_part: " & partition_nt_m4 & " codigo: " & codigo_nt_m4 & " particion:" & particion_nt_m4 & " descrip: " & username_nt_m4)
            End Try
            Try
                ' The fallback is reached when the checks fail, no row matches or the search
                ' threw. It repeats the same three steps with the caller's username_nt_m4 as the
                ' name.
                If (pasada_cierre(cuenta_nt_m4, partition_nt_m4)) Then
                    If (idioma = "English") Then
                        hist_dat_id(New String() {cuenta_nt_m4, partition_nt_m4, codigo_nt_m4, "CLOSING TIME PAST", zona_nt_m4, username_nt_m4 & " - (" & userid_1_nt_m4 & ")", descrip_nt_m4, particion_nt_m4, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", nomevento_nt_m4, zn1_nt_m4, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_nt_m4, partition_nt_m4, codigo_nt_m4, "CIERRE PASADO DE HORARIO", zona_nt_m4, username_nt_m4 & " - (" & userid_1_nt_m4 & ")", descrip_nt_m4, particion_nt_m4, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", nomevento_nt_m4, zn1_nt_m4, Nothing})
                    End If
                Else
                    If (idioma = "English") Then
                        hist_dat_id(New String() {cuenta_nt_m4, partition_nt_m4, codigo_nt_m4, prioridad_nt_m4, zona_nt_m4, username_nt_m4 & " - (" & userid_1_nt_m4 & ")", descrip_nt_m4, particion_nt_m4, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", nomevento_nt_m4, zn1_nt_m4, Nothing})
                    Else
                        hist_dat_id(New String() {cuenta_nt_m4, partition_nt_m4, codigo_nt_m4, prioridad_nt_m4, zona_nt_m4, username_nt_m4 & " - (" & userid_1_nt_m4 & ")", descrip_nt_m4, particion_nt_m4, Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"), Format((Now.ToUniversalTime).ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", nomevento_nt_m4, zn1_nt_m4, Nothing})
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 -  Pasada Cierre 2 - codigo_SIA_CI_NT_m4 -  " & cuenta_nt_m4 & " - " & descrip_nt_m4 & " num_part: " & partition_nt_m4 & " codigo: " & codigo_nt_m4 & " particion:" & particion_nt_m4 & " descrip: " & username_nt_m4)
            End Try
            Try
                varios_cierre(cuenta_nt_m4, partition_nt_m4, descrip_nt_m4, particion_nt_m4)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 -  Varios Cierre 2 - codigo_SIA_CI_NT_m4 -  " & cuenta_nt_m4 & " - " & descrip_nt_m4 & " num_part: " & partition_nt_m4 & " codigo: " & codigo_nt_m4 & " particion:" & particion_nt_m4 & " descrip: " & username_nt_m4)
            End Try
            Dim Array_zonas_sms_notify2(14) As String
            Array_zonas_sms_notify2(0) = cuenta_nt_m4
            Array_zonas_sms_notify2(1) = descrip_nt_m4
            Array_zonas_sms_notify2(2) = particion_nt_m4
            Array_zonas_sms_notify2(3) = prioridad_nt_m4
            Array_zonas_sms_notify2(4) = zona_nt_m4
            Array_zonas_sms_notify2(5) = codigo_nt_m4
            Array_zonas_sms_notify2(6) = username_nt_m4 & " - (" & userid_1_nt_m4 & ")"
            Array_zonas_sms_notify2(7) = partition_nt_m4
            Array_zonas_sms_notify2(8) = userid_1_nt_m4
            Array_zonas_sms_notify2(9) = ""
            Array_zonas_sms_notify2(10) = ""
            Array_zonas_sms_notify2(11) = users_nt_m4(0)
            Array_zonas_sms_notify2(12) = users_nt_m4(1)
            Array_zonas_sms_notify2(13) = users_nt_m4(2)
            thread_sms_whats = New System.Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(Array_zonas_sms_notify2)
fin_cierre:
            ' fin_cierre is the common exit for both paths, where the recordset is closed after
            ' normal completion.
            RS_cierre_nt_m4.Close()
        Catch ex As Exception
            Err.Clear()
            ' Cleanup closes the recordset only while State is above zero (open), clearing Filter
            ' first and releasing the reference; the error is then logged and not rethrown.
            If RS_cierre_nt_m4 IsNot Nothing Then
                If (RS_cierre_nt_m4.State > 0) Then
                    RS_cierre_nt_m4.Filter = ""
                    RS_cierre_nt_m4.Close()
                End If
                RS_cierre_nt_m4 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - codigo_SIA_CI_NT_m4 -  " & cuenta_nt_m4 & " - " & descrip_nt_m4 & " num_part: " & partition_nt_m4 & " codigo: " & codigo_nt_m4 & " particion:" & particion_nt_m4 & " descrip: " & username_nt_m4)
        End Try
    End Sub

End Module
