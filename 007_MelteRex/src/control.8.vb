' Checks whether an account partition has missed its expected autotest and, if so, raises an
' "ATNR" (autotest not received) event. Both subs take the same seven-element datos array and
' compare the current local time with the stored revision time through RestarHoras_tst and
' valida_hora. On a miss they re-stamp the autotest row and, unless cuenta_deshabilita returns
' True, resolve the customer's station from cliente and estaciones. Whether that station appears
' in deshabilita_est decides between temp_dat_id plus the notify check and hist_dat. The shared
' idioma setting picks the text, and dbs carries every query.
Imports Microsoft.Win32
Imports ADODB
Partial Module control

    ''' <summary>
    ''' Expects datos in this order: account, partition, partition number, dialer, revision time,
    ''' date in d/M/yyyy and test time.
    ''' </summary>
    Private Sub revisa_ctr_rep_vig(ByVal datos As Object())
        ' Station number used for the disable lookup; it stays "0" whenever the customer has no
        ' usable station.
        Dim deshabilita_est As String = "0"
        Dim cuenta As String = datos(0)
        Dim part As String = datos(1)
        Dim num_part As String = datos(2)
        Dim final_dialer As String = datos(3)
        Dim tmp_hor_rev As String
        Try
            ' Normalises the revision time to 24-hour HH:mm:ss; an unparsable value jumps to the
            ' outer Catch, which deletes the autotest row.
            tmp_hor_rev = Format(Date.Parse(datos(4)), "HH:mm:ss")
            Dim tmp_fecha As New Date
            Try
                ' A bad date is only logged; tmp_fecha then keeps the default Date value and
                ' valida_hora still runs with it.
                tmp_fecha = Date.ParseExact(datos(5), "d/M/yyyy", Nothing)
            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("error fecha revisa autortest: " & datos(5) & " - " & ex.Message)
            End Try
            Dim tmp_hor_tst As String = Format(Date.Parse(datos(6)), "HH:mm:ss")
            ' Now.ToUniversalTime.ToLocalTime yields the current local time; a Nothing result from
            ' RestarHoras_tst skips the whole check.
            Dim resultado_resta As String = RestarHoras_tst(Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), tmp_hor_rev)
            If IsNothing(resultado_resta) = False Then
                ' The alarm path runs only when valida_hora returns False for the subtraction
                ' result, test time, date and revision time.
                If valida_hora(Format(Date.Parse(resultado_resta), "HH:mm:ss"), tmp_hor_tst, tmp_fecha, tmp_hor_rev) = False Then
                    'actualiza la hora autotest
                    Dim temp_hora_inicial As String = RestarHoras_tst(Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Date.Parse("00:04:00"), "HH:mm:ss"))
                    ' The row is re-stamped with the current time and a dd/MM/yyyy date before the
                    ' disable check, so the update happens even if no event follows; doubling
                    ' single quotes keeps cuenta and num_part inside their SQL literals.
                    dbs.Execute("update autotest set hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & Replace(cuenta, "'", "''") & "' and num_part = '" & Replace(num_part, "'", "''") & "'")
                    ' A True result for the "ATNR" code suppresses both the station lookup and any
                    ' event.
                    If cuenta_deshabilita(cuenta, num_part, "ATNR", "0", "0", "0", "0") = False Then
                        Dim rsestacion As New Recordset
                        rsestacion.Open("select * from cliente where cuenta = '" & Replace(cuenta, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rsestacion.EOF = False Then
                            ' The station counts only when cliente.estacion is non-null and
                            ' non-empty and a row with that number exists in estaciones.
                            If IsDBNull(rsestacion.Fields("estacion").Value) = False And rsestacion.Fields("estacion").Value.ToString <> "" Then
                                Dim rsestacion_sql As New Recordset
                                rsestacion_sql.Open("select * from estaciones where numero = '" & Replace(rsestacion.Fields("estacion").Value.ToString, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                If rsestacion_sql.EOF = True Then
                                    deshabilita_est = "0"
                                Else
                                    ' Val keeps the leading numeric part, e.g. "07" becomes 7 and
                                    ' "12B" becomes 12; the Double is turned back into a String on
                                    ' assignment.
                                    deshabilita_est = Val(rsestacion.Fields("estacion").Value.ToString)
                                End If
                                rsestacion_sql.Close()
                                rsestacion_sql = Nothing
                            Else
                                deshabilita_est = "0"
                            End If
                        Else
                            deshabilita_est = "0"
                        End If
                        rsestacion.Close()
                        rsestacion = Nothing
                        Dim depar_disable As New Recordset
                        ' Whether a row exists for the resolved station, or for "0", decides which
                        ' branch below records the event.
                        depar_disable.Open("select * from deshabilita_est where numero = '" & deshabilita_est & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        ' No row: the event goes through temp_dat_id with code "ATNR", value "3"
                        ' and the station number, then through verifica_group_sms_mail_notify,
                        ' whose last argument is empty.
                        If depar_disable.EOF = True Then
                            If idioma = "English" Then
                                temp_dat_id(cuenta, part, final_dialer, "AUTOTEST NOT RECEIVED", "3", "ATNR", "AUTOTEST NOT RECEIVED", num_part, deshabilita_est, "", "", "0", "0")
                            Else
                                temp_dat_id(cuenta, part, final_dialer, "AUTOTEST NO RECIBIDO", "3", "ATNR", "AUTOTEST NO RECIBIDO", num_part, deshabilita_est, "", "", "0", "0")
                            End If


                            If idioma = "English" Then
                                ' The Boolean returned by the notify check is ignored in both
                                ' languages.
                                If verifica_group_sms_mail_notify(cuenta, part, final_dialer, "AUTOTEST NOT RECEIVED", "3", "ATNR", "AUTOTEST NOT RECEIVED", num_part, "") Then

                                End If
                            Else
                                If verifica_group_sms_mail_notify(cuenta, part, final_dialer, "AUTOTEST NO RECIBIDO", "3", "ATNR", "AUTOTEST NO RECIBIDO", num_part, "") Then

                                End If
                            End If

                        Else
                            ' Row found: hist_dat gets the event with the current time and date
                            ' and an automatic-dispatch note, and neither temp_dat_id nor the
                            ' notify check runs.
                            If idioma = "English" Then
                                If hist_dat(cuenta, num_part, "ATNR", "AUTOTEST Not RECEIVED", "3", "AUTOTEST Not RECEIVED", part, final_dialer, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", "0", "0") Then

                                End If
                            Else
                                hist_dat(cuenta, num_part, "ATNR", "AUTOTEST NO RECIBIDO", "3", "AUTOTEST NO RECIBIDO", part, final_dialer, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", "0", "0")
                            End If

                        End If
                        ' Closes the recordset only while it is still open, meaning State is above
                        ' zero.
                        If depar_disable.State > 0 Then
                            depar_disable.Close()
                            depar_disable = Nothing
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure here, including a bad datos(4) or datos(6), logs the message, deletes
            ' the partition's autotest row and writes to errors_log.
            Err.Clear()
            eventlog_control.WriteEntry(ex.Message)
            dbs.Execute("delete from autotest where cuenta_mst = '" & Replace(cuenta, "'", "''") & "' and num_part = '" & Replace(num_part, "'", "''") & "'")
            errors_log(ex.Message, "Servicio Control - control - autotest - revisa autotest")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same steps on the same datos layout as revisa_ctr_rep_vig; its errors_log source
    ''' text is identical as well, so entries from the two carry the same label.
    ''' </summary>
    Private Sub revisa_autotest(ByVal datos As Object())
        Dim deshabilita_est As String = "0"
        Dim cuenta As String = datos(0)
        Dim part As String = datos(1)
        Dim num_part As String = datos(2)
        Dim final_dialer As String = datos(3)
        Dim tmp_hor_rev As String
        Try
            ' The datos entries arrive as Object; Date.Parse reads both times with the current
            ' culture's rules.
            tmp_hor_rev = Format(Date.Parse(datos(4)), "HH:mm:ss")
            Dim tmp_fecha As New Date
            Try
                ' With Nothing as provider the current culture applies, and the d/M/yyyy pattern
                ' accepts one- or two-digit days and months with a four-digit year.
                tmp_fecha = Date.ParseExact(datos(5), "d/M/yyyy", Nothing)
            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("error fecha revisa autortest: " & datos(5) & " - " & ex.Message)
            End Try
            Dim tmp_hor_tst As String = Format(Date.Parse(datos(6)), "HH:mm:ss")
            ' The subtraction result goes through Date.Parse again below, so it must be a parsable
            ' time string, or the outer Catch runs.
            Dim resultado_resta As String = RestarHoras_tst(Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), tmp_hor_rev)
            If IsNothing(resultado_resta) = False Then
                If valida_hora(Format(Date.Parse(resultado_resta), "HH:mm:ss"), tmp_hor_tst, tmp_fecha, tmp_hor_rev) = False Then
                    'actualiza la hora autotest
                    Dim temp_hora_inicial As String = RestarHoras_tst(Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Date.Parse("00:04:00"), "HH:mm:ss"))
                    ' The update is keyed by both cuenta_mst and num_part, so other partitions of
                    ' the same account keep their stored times.
                    dbs.Execute("update autotest set hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', fecha = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "' where cuenta_mst = '" & Replace(cuenta, "'", "''") & "' and num_part = '" & Replace(num_part, "'", "''") & "'")
                    If cuenta_deshabilita(cuenta, num_part, "ATNR", "0", "0", "0", "0") = False Then
                        Dim rsestacion As New Recordset
                        ' Each lookup uses a read-only dynamic cursor and is closed once its value
                        ' has been taken.
                        rsestacion.Open("select * from cliente where cuenta = '" & Replace(cuenta, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        If rsestacion.EOF = False Then
                            If IsDBNull(rsestacion.Fields("estacion").Value) = False And rsestacion.Fields("estacion").Value.ToString <> "" Then
                                Dim rsestacion_sql As New Recordset
                                rsestacion_sql.Open("select * from estaciones where numero = '" & Replace(rsestacion.Fields("estacion").Value.ToString, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                                If rsestacion_sql.EOF = True Then
                                    deshabilita_est = "0"
                                Else
                                    ' The stored number comes from cliente.estacion, and the
                                    ' estaciones row only confirms that it exists.
                                    deshabilita_est = Val(rsestacion.Fields("estacion").Value.ToString)
                                End If
                                rsestacion_sql.Close()
                                rsestacion_sql = Nothing
                            Else
                                deshabilita_est = "0"
                            End If
                        Else
                            deshabilita_est = "0"
                        End If
                        rsestacion.Close()
                        rsestacion = Nothing
                        Dim depar_disable As New Recordset
                        ' The value placed in this query is always "0" or the string form of a Val
                        ' result.
                        depar_disable.Open("select * from deshabilita_est where numero = '" & deshabilita_est & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                        If depar_disable.EOF = True Then
                            If idioma = "English" Then
                                ' The same English or Spanish text fills both description
                                ' arguments.
                                temp_dat_id(cuenta, part, final_dialer, "AUTOTEST NOT RECEIVED", "3", "ATNR", "AUTOTEST NOT RECEIVED", num_part, deshabilita_est, "", "", "0", "0")
                            Else
                                temp_dat_id(cuenta, part, final_dialer, "AUTOTEST NO RECIBIDO", "3", "ATNR", "AUTOTEST NO RECIBIDO", num_part, deshabilita_est, "", "", "0", "0")
                            End If


                            If idioma = "English" Then
                                If verifica_group_sms_mail_notify(cuenta, part, final_dialer, "AUTOTEST NOT RECEIVED", "3", "ATNR", "AUTOTEST NOT RECEIVED", num_part, "") Then

                                End If
                            Else
                                If verifica_group_sms_mail_notify(cuenta, part, final_dialer, "AUTOTEST NO RECIBIDO", "3", "ATNR", "AUTOTEST NO RECIBIDO", num_part, "") Then

                                End If
                            End If

                        Else
                            If idioma = "English" Then
                                ' The return value of hist_dat is not used, and the Spanish branch
                                ' calls it as a plain statement.
                                If hist_dat(cuenta, num_part, "ATNR", "AUTOTEST Not RECEIVED", "3", "AUTOTEST Not RECEIVED", part, final_dialer, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Automatic Dispatch System - No Procedure Selected Event", "0", "0") Then

                                End If
                            Else
                                hist_dat(cuenta, num_part, "ATNR", "AUTOTEST NO RECIBIDO", "3", "AUTOTEST NO RECIBIDO", part, final_dialer, Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss"), Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy"), "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", "0", "0")
                            End If

                        End If
                        If depar_disable.State > 0 Then
                            depar_disable.Close()
                            depar_disable = Nothing
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry(ex.Message)
            ' The delete also runs when the failure comes after the re-stamping update, so the row
            ' is removed rather than left with the new time.
            dbs.Execute("delete from autotest where cuenta_mst = '" & Replace(cuenta, "'", "''") & "' and num_part = '" & Replace(num_part, "'", "''") & "'")
            errors_log(ex.Message, "Servicio Control - control - autotest - revisa autotest")
        End Try
    End Sub

End Module
