Partial Module Module2_9
    ''' <summary>
    ''' Handles one closing event passed as a 16-slot Object array. Slot 0 is the account, 1
    ''' num_part, 2 the code, 3 the partition, 4 the event text, 6 the description, 9 k and 15 cav,
    ''' which serves as a fallback partition. The event is recorded exactly once: either against the
    ''' first user of the partition who matches, or at partition level using descrip. varios_cierre
    ''' then runs, and a notice is started on a new thread.
    ''' </summary>
    Friend Sub cierre_CID(ByVal array_cierre_cid_m9() As Object)
        Dim cuenta = array_cierre_cid_m9(0)
        Dim num_part = array_cierre_cid_m9(1)
        Dim codigo = array_cierre_cid_m9(2)
        Dim particion = array_cierre_cid_m9(3)
        Dim evento = array_cierre_cid_m9(4)
        Dim id_grupo = array_cierre_cid_m9(5)
        Dim descrip = array_cierre_cid_m9(6)
        Dim nombre_tipo = array_cierre_cid_m9(7)
        Dim ctn = array_cierre_cid_m9(8)
        Dim k = array_cierre_cid_m9(9)
        Dim id_est = array_cierre_cid_m9(10)
        Dim car = array_cierre_cid_m9(11)
        Dim cas = array_cierre_cid_m9(12)
        Dim cat = array_cierre_cid_m9(13)
        Dim cau = array_cierre_cid_m9(14)
        Dim cav = array_cierre_cid_m9(15)
        Dim rs_cierre_cid As New ADODB.Recordset
        Dim rs_hab_est As ADODB.Recordset
        ' The upper bound is 3, so there are four slots. Only slots 0-2 are set to empty strings,
        ' and slot 3 stays Nothing. Slots 0-2 are later copied into positions 11-13 of the notice
        ' array.
        Dim array_mensaje_winsock(3) As String
        array_mensaje_winsock(0) = ""
        array_mensaje_winsock(1) = ""
        array_mensaje_winsock(2) = ""
        Try
            ' Val of an empty or all-zero partition such as "000" gives 0. If cav is 5 in that
            ' case, the event is treated as partition 5 everywhere below, including in every
            ' record text.
            If Val(particion) = 0 And cav > 0 Then particion = cav
            ' Loads all user rows for the account and num_part. Single quotes are doubled, so a
            ' value containing an apostrophe still forms a valid SQL literal. Only the usr and
            ' nombre columns are read.
            rs_cierre_cid.Open("select * from usuarios where cuenta_mst = '" & Replace(cuenta & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Try
                ' Len of Nothing is 0, so a missing cau enables the per-user search. A cau of
                ' three or more characters skips straight to the partition-level recording below.
                If Len(cau) < 3 Then
                    ' If verifica_evento rejects this code and event pair, no user is looked up
                    ' and the event is recorded at partition level.
                    If verifica_evento(codigo, evento) Then
                        Do Until rs_cierre_cid.EOF
                            ' Only the first row for which us_zn1_id returns True is used, because
                            ' the GoTo below leaves the loop after one match.
                            If us_zn1_id(rs_cierre_cid.Fields("usr").Value.ToString, particion) Then
                                rs_hab_est = New ADODB.Recordset
                                ' Only whether a row with numero = k exists matters. No row sends
                                ' the event through temp_dat_id_m9. A row writes it directly to
                                ' history through hist_dat_id with an automatic-dispatch note.
                                rs_hab_est.Open("select * from deshabilita_est where numero = '" & Replace(k & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                If rs_hab_est.EOF() Then
                                    Try
                                        ' When pasada_cierre returns True, the event text is
                                        ' replaced by the closing-time-past label in the
                                        ' configured language. Otherwise the received evento is
                                        ' kept.
                                        If pasada_cierre(cuenta, num_part) Then
                                            If idioma = "English" Then
                                                ' Code 1401 with id_est 3 becomes "1401 - (3)". A
                                                ' user named Admin on partition 2 becomes "Admin -
                                                ' (2)". Position 9 is always "C".
                                                temp_dat_id_m9(New String() {cuenta, nombre_tipo, ctn, "CLOSING TIME PAST", id_grupo, codigo & " - (" & id_est & ")", rs_cierre_cid.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, k, "C", car, cas, cat, "", Nothing})
                                            Else
                                                temp_dat_id_m9(New String() {cuenta, nombre_tipo, ctn, "CIERRE PASADO DE HORARIO", id_grupo, codigo & " - (" & id_est & ")", rs_cierre_cid.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, k, "C", car, cas, cat, "", Nothing})
                                            End If
                                        Else
                                            temp_dat_id_m9(New String() {cuenta, nombre_tipo, ctn, evento, id_grupo, codigo & " - (" & id_est & ")", rs_cierre_cid.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, k, "C", car, cas, cat, "", Nothing})
                                        End If
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.9 - Pasada Cierre - " & "Cierre_CID")
                                    End Try
                                    ' Runs in its own Try, so the follow-up still runs when
                                    ' recording fails, and a follow-up failure is logged on its
                                    ' own.
                                    Try
                                        varios_cierre(cuenta, num_part, nombre_tipo, ctn)
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.9 - Varios Cierre - " & "Cierre_CID")
                                    End Try
                                Else
                                    Try
                                        If pasada_cierre(cuenta, num_part) Then
                                            If idioma = "English" Then
                                                ' Time and date come from the local clock, formatted
                                                ' as HH:mm:ss and day-first dd/MM/yyyy.
                                                hist_dat_id(New String() {cuenta, num_part, codigo, "CLOSING TIME PAST", id_grupo, rs_cierre_cid.Fields("nombre").Value.ToString & " - (" & particion & ")", nombre_tipo, ctn, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", cas, cat, Nothing})
                                            Else
                                                hist_dat_id(New String() {cuenta, num_part, codigo, "CIERRE PASADO DE HORARIO", id_grupo, rs_cierre_cid.Fields("nombre").Value.ToString & " - (" & particion & ")", nombre_tipo, ctn, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", cas, cat, Nothing})
                                            End If
                                        Else
                                            If idioma = "English" Then
                                                hist_dat_id(New String() {cuenta, num_part, codigo, evento, id_grupo, rs_cierre_cid.Fields("nombre").Value.ToString & " - (" & particion & ")", nombre_tipo, ctn, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", cas, cat, Nothing})
                                            Else
                                                hist_dat_id(New String() {cuenta, num_part, codigo, evento, id_grupo, rs_cierre_cid.Fields("nombre").Value.ToString & " - (" & particion & ")", nombre_tipo, ctn, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", cas, cat, Nothing})
                                            End If
                                        End If
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.9 - Pasada Cierre - " & "Cierre_CID")
                                    End Try
                                    Try
                                        varios_cierre(cuenta, num_part, nombre_tipo, ctn)
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.9 - Varios Cierre - " & "Cierre_CID")
                                    End Try
                                End If
                                ' Closed before the notice is built. A new recordset is opened for
                                ' each matched user.
                                rs_hab_est.Close()
                                ' Position 6 carries the user name with the partition, and
                                ' position 8 carries the partition alone. Positions 11-13 receive
                                ' the empty strings set at the start.
                                array_mensaje_winsock = New String() {cuenta, nombre_tipo, ctn, evento, id_grupo, codigo, rs_cierre_cid.Fields("nombre").Value.ToString & " - (" & particion & ")", num_part, particion, "", "", array_mensaje_winsock(0), array_mensaje_winsock(1), array_mensaje_winsock(2), Nothing}
                                ' thread_sms_whats is a module-level field that each call
                                ' overwrites. The thread is never joined, so this method returns
                                ' without waiting for SMS or mail delivery.
                                thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(array_mensaje_winsock)
                                ' Skips the partition-level path so the event is not recorded
                                ' twice, then closes the user recordset.
                                GoTo fin_cierre
                            End If
                            rs_cierre_cid.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' Any exception in the user search is logged here, and execution then continues
                ' into the partition-level recording below.
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.9 - codigo_SIA_CI_m9 - " & cuenta & " - " & nombre_tipo & " num_part: " & num_part & " codigo: " & codigo & " particion:" & ctn & " descrip: " & descrip)
            End Try
            ' Reached when cau is long, verifica_evento is False, no user matched, or the search
            ' threw. The same deshabilita_est test decides between temp_dat_id_m9 and hist_dat_id,
            ' using descrip in place of a user name.
            rs_hab_est = New ADODB.Recordset
            rs_hab_est.Open("select * from deshabilita_est where numero = '" & Replace(k & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_hab_est.EOF() Then
                Try
                    If pasada_cierre(cuenta, num_part) Then
                        If idioma = "English" Then
                            temp_dat_id_m9(New String() {cuenta, nombre_tipo, ctn, "CLOSING TIME PAST", id_grupo, codigo & " - (" & id_est & ")", descrip & " - (" & particion & ")", num_part, k, "C", car, cas, cat, "", Nothing})
                        Else
                            temp_dat_id_m9(New String() {cuenta, nombre_tipo, ctn, "CIERRE PASADO DE HORARIO", id_grupo, codigo & " - (" & id_est & ")", descrip & " - (" & particion & ")", num_part, k, "C", car, cas, cat, "", Nothing})
                        End If
                    Else
                        temp_dat_id_m9(New String() {cuenta, nombre_tipo, ctn, evento, id_grupo, codigo & " - (" & id_est & ")", descrip & " - (" & particion & ")", num_part, k, "C", car, cas, cat, "", Nothing})
                    End If
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Pasada Cierre - " & "Cierre_CID - " & cuenta & " - " & nombre_tipo & " num_part: " & num_part & " codigo: " & codigo & " particion:" & ctn & " descrip: " & descrip)
                End Try
                Try
                    ' As in the user path, the follow-up is isolated from recording errors.
                    varios_cierre(cuenta, num_part, nombre_tipo, ctn)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Varios Cierre - " & "Cierre_CID - " & cuenta & " - " & nombre_tipo & " num_part: " & num_part & " codigo: " & codigo & " particion:" & ctn & " descrip: " & descrip)
                End Try
            Else
                Try
                    If pasada_cierre(cuenta, num_part) Then
                        If idioma = "English" Then
                            hist_dat_id(New String() {cuenta, num_part, codigo, "CLOSING TIME PAST", id_grupo, descrip & " - (" & particion & ")", nombre_tipo, ctn, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", cas, cat, Nothing})
                        Else
                            hist_dat_id(New String() {cuenta, num_part, codigo, "CIERRE PASADO DE HORARIO", id_grupo, descrip & " - (" & particion & ")", nombre_tipo, ctn, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", cas, cat, Nothing})
                        End If
                    Else
                        If idioma = "English" Then
                            hist_dat_id(New String() {cuenta, num_part, codigo, evento, id_grupo, descrip & " - (" & particion & ")", nombre_tipo, ctn, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", cas, cat, Nothing})
                        Else
                            hist_dat_id(New String() {cuenta, num_part, codigo, evento, id_grupo, descrip & " - (" & particion & ")", nombre_tipo, ctn, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", cas, cat, Nothing})
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Pasada Cierre - " & "Cierre_CID - " & cuenta & " - " & nombre_tipo & " num_part: " & num_part & " codigo: " & codigo & " particion:" & ctn & " descrip: " & descrip)
                End Try
                Try
                    varios_cierre(cuenta, num_part, nombre_tipo, ctn)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Varios Cierre - " & "Cierre_CID - " & cuenta & " - " & nombre_tipo & " num_part: " & num_part & " codigo: " & codigo & " particion:" & ctn & " descrip: " & descrip)
                End Try
            End If
            rs_hab_est.Close()
            ' Same notice layout as the user path, with descrip in position 6.
            array_mensaje_winsock = New String() {cuenta, nombre_tipo, ctn, evento, id_grupo, codigo, descrip & " - (" & particion & ")", num_part, particion, "", "", array_mensaje_winsock(0), array_mensaje_winsock(1), array_mensaje_winsock(2), Nothing}
            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(array_mensaje_winsock)
fin_cierre:
            ' Both paths arrive here, so the user recordset is closed exactly once on success.
            rs_cierre_cid.Close()
        Catch ex As Exception
            Err.Clear()
            If Not rs_cierre_cid Is Nothing Then
                ' Close is attempted only if the recordset is open. The filter is cleared first,
                ' and the reference is then released.
                If rs_cierre_cid.State > ADODB.ObjectStateEnum.adStateClosed Then
                    rs_cierre_cid.Filter = ""
                    rs_cierre_cid.Close()
                End If
                rs_cierre_cid = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.9 -  Cierre_CID - " & cuenta & " - " & nombre_tipo & " num_part: " & num_part & " codigo: " & codigo & " particion:" & ctn & " descrip: " & descrip)
            ' Beyond the error log, the event code is also written to the Windows event log.
            eventlog_control.WriteEntry("Module2.9 - Cierre_CID " & codigo)
        End Try
    End Sub


End Module
