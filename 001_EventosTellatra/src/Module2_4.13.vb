Partial Module Module2_4

    ''' <summary>
    ''' Handles one closing event whose 16 fields arrive positionally in the object array. It first
    ''' tries to attribute the closing to a user of the account and partition. When no user can be
    ''' attributed, it falls back to the zone description. Either way the event is handled exactly
    ''' once. It goes to array_temp_dat_id_m4 when the extension has no deshabilita_est row, and to
    ''' hist_dat_id with an automatic-dispatch note when it has one. Afterwards varios_cierre runs
    ''' and a notification thread is started.
    ''' </summary>
    Friend Sub cierre_CID(ByVal array_cierre_cid_m4() As Object)
        Dim cliente As Object = array_cierre_cid_m4(0)
        Dim num_part As Object = array_cierre_cid_m4(1)
        Dim cod_master As Object = array_cierre_cid_m4(2)
        Dim cod_zn_id As Object = array_cierre_cid_m4(3)
        Dim cod_zn As Object = array_cierre_cid_m4(4)
        Dim zona As Object = array_cierre_cid_m4(5)
        Dim descrip_zona As Object = array_cierre_cid_m4(6)
        Dim descripcion As Object = array_cierre_cid_m4(7)
        Dim codigo As Object = array_cierre_cid_m4(8)
        Dim ext As Object = array_cierre_cid_m4(9)
        Dim cod_ext As Object = array_cierre_cid_m4(10)
        Dim cla As Object = array_cierre_cid_m4(11)
        Dim prioridad As Object = array_cierre_cid_m4(12)
        Dim grupo As Object = array_cierre_cid_m4(13)
        Dim procedimiento As Object = array_cierre_cid_m4(14)
        Dim cod_usr_cierre As Object = array_cierre_cid_m4(15)

        Dim rs As New ADODB.Recordset
        Dim rsp As ADODB.Recordset
        ' Declared with upper bound 3, so it holds four slots. Only slots 0 to 2 are set to empty
        ' strings and passed on, as elements 11 to 13 of the notification array.
        Dim array_sms_mail_contactos_notify(3) As String
        array_sms_mail_contactos_notify(0) = ""
        array_sms_mail_contactos_notify(1) = ""
        array_sms_mail_contactos_notify(2) = ""
        Try
            ' A zone or user id that Val reads as 0 is replaced by the closing user code when that
            ' code is positive. For example, cod_zn_id "" with cod_usr_cierre 5 becomes 5, which
            ' is then matched against users and shown as "(5)" in the descriptions.
            If Val(cod_zn_id) = 0 And cod_usr_cierre > 0 Then
                cod_zn_id = cod_usr_cierre
            End If
            ' Single quotes in the account and partition values are doubled so they stay inside
            ' the SQL string literals. For example, "A'B" becomes "A''B". The recordset lists
            ' every user row of that account and partition.
            rs.Open("select * from usuarios where cuenta_mst = '" & Replace(cliente & "", "'", "''") & "' and num_part = '" & Replace(num_part & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Dim rta_verifica() As String
            Dim rta_deshabilita() As String
            Try
                ' The user lookup runs only when procedimiento is shorter than 3 characters; an
                ' empty value has length 0. Longer procedures, or a false verifica_evento result,
                ' skip straight to the zone-description handling below.
                If Len(procedimiento) < 3 Then
                    If verifica_evento(cod_master, cod_zn) = True Then
                        Do While rs.EOF = False
                            ' Users are scanned in recordset order and only the first one for
                            ' which us_zn1_id accepts the user code and cod_zn_id is used. Its
                            ' "nombre" fills the user slot, for example "nombre - (5)".
                            If us_zn1_id(rs.Fields("usr").Value.ToString, cod_zn_id) = True Then
                                rsp = New ADODB.Recordset
                                ' Whether deshabilita_est holds a row for this extension number
                                ' decides the destination. With no row (EOF), the event goes to
                                ' array_temp_dat_id_m4. With a row, it is written straight to
                                ' history through hist_dat_id.
                                rsp.Open("select * from deshabilita_est where numero = '" & Replace(ext & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                If rsp.EOF = True Then
                                    Try
                                        ' When pasada_cierre reports a late closing, element 3
                                        ' carries the language-specific late-closing label instead
                                        ' of cod_zn. The other 14 elements stay the same, with "C"
                                        ' in position 9 and Nothing last.
                                        If pasada_cierre(cliente, num_part) = True Then
                                            If idioma = "English" Then
                                                array_temp_dat_id_m4({cliente, descripcion, codigo, "CLOSING TIME PAST", zona, cod_master & " - (" & cod_ext & ")", rs.Fields("nombre").Value.ToString & " - (" & cod_zn_id & ")", num_part, ext, "C", cla, prioridad, grupo, "", Nothing})
                                            Else
                                                array_temp_dat_id_m4({cliente, descripcion, codigo, "CIERRE PASADO DE HORARIO", zona, cod_master & " - (" & cod_ext & ")", rs.Fields("nombre").Value.ToString & " - (" & cod_zn_id & ")", num_part, ext, "C", cla, prioridad, grupo, "", Nothing})
                                            End If
                                        Else
                                            array_temp_dat_id_m4({cliente, descripcion, codigo, cod_zn, zona, cod_master & " - (" & cod_ext & ")", rs.Fields("nombre").Value.ToString & " - (" & cod_zn_id & ")", num_part, ext, "C", cla, prioridad, grupo, "", Nothing})
                                        End If
                                    Catch ex As Exception
                                        ' Err.Clear resets the legacy Err object so a stale error
                                        ' does not leak into later code. The failure is then only
                                        ' logged and processing continues.
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.4 - Pasada Cierre - Cierre_CID")
                                    End Try
                                    Try
                                        ' varios_cierre sits in its own Try, so it still runs when
                                        ' the pasada_cierre branch above failed.
                                        varios_cierre(cliente, num_part, descripcion, codigo)
                                    Catch ex As Exception
                                        Err.Clear()
                                        errors_log(ex.Message, "Servicio Eventos - Module2.4 - Varios Cierre - Cierre_CID")
                                    End Try
                                    ' Jumps past the history write to the shared cleanup and
                                    ' notification step, so the event is not also recorded through
                                    ' hist_dat_id.
                                    GoTo sigue_cicla_cid
                                End If
                                Try
                                    If pasada_cierre(cliente, num_part) = True Then
                                        If idioma = "English" Then
                                            ' The 14-element history array records the current
                                            ' local time as HH:mm:ss (for example 21:05:09) and
                                            ' the date as dd/MM/yyyy. It also carries the fixed
                                            ' automatic-dispatch text in the configured language.
                                            ' Converting Now to UTC and back yields local time
                                            ' again.
                                            hist_dat_id({cliente, num_part, cod_master, "CLOSING TIME PAST", zona, rs.Fields("nombre").Value.ToString & " - (" & cod_zn_id & ")", descripcion, codigo, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", prioridad, grupo, Nothing})
                                        Else
                                            hist_dat_id({cliente, num_part, cod_master, "CIERRE PASADO DE HORARIO", zona, rs.Fields("nombre").Value.ToString & " - (" & cod_zn_id & ")", descripcion, codigo, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", prioridad, grupo, Nothing})
                                        End If
                                    Else
                                        If idioma = "English" Then
                                            hist_dat_id({cliente, num_part, cod_master, cod_zn, zona, rs.Fields("nombre").Value.ToString & " - (" & cod_zn_id & ")", descripcion, codigo, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", prioridad, grupo, Nothing})
                                        Else
                                            hist_dat_id({cliente, num_part, cod_master, cod_zn, zona, rs.Fields("nombre").Value.ToString & " - (" & cod_zn_id & ")", descripcion, codigo, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", prioridad, grupo, Nothing})
                                        End If
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Pasada Cierre - Cierre_CID")
                                End Try
                                Try
                                    varios_cierre(cliente, num_part, descripcion, codigo)
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Varios Cierre - Cierre_CID")
                                End Try
sigue_cicla_cid:
                                ' Both branches reach this point, so the deshabilita_est recordset
                                ' is closed whichever destination was used.
                                rsp.Close()
                                ' ReDim with bound 14 gives 15 slots. Slots 9 and 10 are blank,
                                ' slots 11 to 13 are the empty contact strings, and slot 14 stays
                                ' Nothing. Slot 6 repeats the user-name label built above, and
                                ' slot 8 holds the bare cod_zn_id.
                                ReDim rta_deshabilita(14)
                                rta_deshabilita(0) = cliente
                                rta_deshabilita(1) = descripcion
                                rta_deshabilita(2) = codigo
                                rta_deshabilita(3) = cod_zn
                                rta_deshabilita(4) = zona
                                rta_deshabilita(5) = cod_master
                                rta_deshabilita(6) = rs.Fields("nombre").Value.ToString & " - (" & cod_zn_id & ")"
                                rta_deshabilita(7) = num_part
                                rta_deshabilita(8) = cod_zn_id
                                rta_deshabilita(9) = ""
                                rta_deshabilita(10) = ""
                                rta_deshabilita(11) = array_sms_mail_contactos_notify(0)
                                rta_deshabilita(12) = array_sms_mail_contactos_notify(1)
                                rta_deshabilita(13) = array_sms_mail_contactos_notify(2)
                                ' verifica_group_sms_mail_notify runs on a new thread and receives
                                ' the array as its start parameter. This method does not wait for
                                ' it. The shared thread_sms_whats field is reassigned on every
                                ' call.
                                thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
                                thread_sms_whats.Start(rta_deshabilita)
                                ' Leaves the loop and skips the zone-description path entirely,
                                ' because a matched user has already caused the event to be
                                ' handled.
                                GoTo salidas_cierre_cid
                            End If
                            rs.MoveNext()
                        Loop
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                ' A failure anywhere in the user-matching block is logged with the event details.
                ' Control then continues into the zone-description path below, so the event is
                ' still processed without user attribution.
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - codigo_SIA_CI_m4 - " & cliente & " - " & descripcion & " num_part: " & num_part & " codigo: " & cod_master & " particion:" & codigo & " descrip: " & descrip_zona)
            End Try

            ' Reached when no user matched, when the procedure or verifica_evento check excluded
            ' the lookup, or after a logged failure above. It repeats the same deshabilita_est
            ' decision. The only difference is that descrip_zona replaces the user name, for
            ' example "descrip_zona - (5)".
            rsp = New ADODB.Recordset
            rsp.Open("select * from deshabilita_est where numero = '" & Replace(ext & "", "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rsp.EOF = True Then
                Try
                    If pasada_cierre(cliente, num_part) = True Then
                        If idioma = "English" Then
                            ' Same 15-element layout as in the user path, with the late-closing
                            ' label in element 3 when pasada_cierre is true.
                            array_temp_dat_id_m4({cliente, descripcion, codigo, "CLOSING TIME PAST", zona, cod_master & " - (" & cod_ext & ")", descrip_zona & " - (" & cod_zn_id & ")", num_part, ext, "C", cla, prioridad, grupo, "", Nothing})
                        Else
                            array_temp_dat_id_m4({cliente, descripcion, codigo, "CIERRE PASADO DE HORARIO", zona, cod_master & " - (" & cod_ext & ")", descrip_zona & " - (" & cod_zn_id & ")", num_part, ext, "C", cla, prioridad, grupo, "", Nothing})
                        End If
                    Else
                        array_temp_dat_id_m4({cliente, descripcion, codigo, cod_zn, zona, cod_master & " - (" & cod_ext & ")", descrip_zona & " - (" & cod_zn_id & ")", num_part, ext, "C", cla, prioridad, grupo, "", Nothing})
                    End If
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Pasada Cierre - Cierre_CID - " & cliente & " - " & descripcion & " num_part: " & num_part & " codigo: " & cod_master & " particion:" & codigo & " descrip: " & descrip_zona)
                End Try
                Try
                    varios_cierre(cliente, num_part, descripcion, codigo)
                Catch ex As Exception
                    Err.Clear()
                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Varios Cierre - Cierre_CID - " & cliente & " - " & descripcion & " num_part: " & num_part & " codigo: " & cod_master & " particion:" & codigo & " descrip: " & descrip_zona)
                End Try
                ' Skips the history write, as in the user path, and goes to the shared
                ' close-and-notify step.
                GoTo sigue_cicla_cid2
            End If

            Try
                If pasada_cierre(cliente, num_part) = True Then
                    If idioma = "English" Then
                        ' The history entry matches the user path except that element 5 carries
                        ' the zone description label instead of the user name.
                        hist_dat_id({cliente, num_part, cod_master, "CLOSING TIME PAST", zona, descrip_zona & " - (" & cod_zn_id & ")", descripcion, codigo, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", prioridad, grupo, Nothing})
                    Else
                        hist_dat_id({cliente, num_part, cod_master, "CIERRE PASADO DE HORARIO", zona, descrip_zona & " - (" & cod_zn_id & ")", descripcion, codigo, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", prioridad, grupo, Nothing})
                    End If
                Else
                    If idioma = "English" Then
                        hist_dat_id({cliente, num_part, cod_master, cod_zn, zona, descrip_zona & " - (" & cod_zn_id & ")", descripcion, codigo, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", prioridad, grupo, Nothing})
                    Else
                        hist_dat_id({cliente, num_part, cod_master, cod_zn, zona, descrip_zona & " - (" & cod_zn_id & ")", descripcion, codigo, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", prioridad, grupo, Nothing})
                    End If
                End If
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Pasada Cierre - Cierre_CID - " & cliente & " - " & descripcion & " num_part: " & num_part & " codigo: " & cod_master & " particion:" & codigo & " descrip: " & descrip_zona)
            End Try
            Try
                ' Runs after either late-closing outcome, and also after a logged history failure.
                varios_cierre(cliente, num_part, descripcion, codigo)
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Module2.4 - Varios Cierre - Cierre_CID - " & cliente & " - " & descripcion & " num_part: " & num_part & " codigo: " & cod_master & " particion:" & codigo & " descrip: " & descrip_zona)
            End Try
sigue_cicla_cid2:
            ' Closes the second deshabilita_est recordset opened above before the notification
            ' thread is built.
            rsp.Close()
            ' Same 15-slot notification layout as rta_deshabilita, with the zone description in
            ' slot 6.
            ReDim rta_verifica(14)
            rta_verifica(0) = cliente
            rta_verifica(1) = descripcion
            rta_verifica(2) = codigo
            rta_verifica(3) = cod_zn
            rta_verifica(4) = zona
            rta_verifica(5) = cod_master
            rta_verifica(6) = descrip_zona & " - (" & cod_zn_id & ")"
            rta_verifica(7) = num_part
            rta_verifica(8) = cod_zn_id
            rta_verifica(9) = ""
            rta_verifica(10) = ""
            rta_verifica(11) = array_sms_mail_contactos_notify(0)
            rta_verifica(12) = array_sms_mail_contactos_notify(1)
            rta_verifica(13) = array_sms_mail_contactos_notify(2)
            thread_sms_whats = New Threading.Thread(AddressOf verifica_group_sms_mail_notify)
            thread_sms_whats.Start(rta_verifica)
' Both completed paths meet here, so the users recordset is closed once on normal exit.
salidas_cierre_cid:
            rs.Close()
        Catch ex As Exception
            Err.Clear()
            ' On an unexpected failure the users recordset is closed only if its State is
            ' non-zero, that is, still open. The filter is cleared and the reference released
            ' before the error is logged.
            If rs Is Nothing = False Then
                If rs.State > 0 Then
                    rs.Filter = ""
                    rs.Close()
                End If
                rs = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.4 -  Cierre_CID - " & cliente & " - " & descripcion & " num_part: " & num_part & " codigo: " & cod_master & " particion:" & codigo & " descrip: " & descrip_zona)
            ' A short entry naming cod_master also goes to the Windows event log, in addition to
            ' errors_log.
            eventlog_control.WriteEntry("Module2.4 - Cierre_CID " & cod_master)
        End Try
    End Sub


End Module
