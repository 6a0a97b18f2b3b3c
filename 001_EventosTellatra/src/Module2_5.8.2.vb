' Decides whether the current server time falls outside the opening hours stored in the horario
' table for one account and partition, and returns True only in that case. The first matching row
' is read, and today's columns are chosen by weekday. Schedule 1 (activo1) is tested before
' schedule 2 (activo2). A time inside schedule 1 ends the check as inside hours. A time outside
' schedule 1 either returns True at once or, when schedule 2 is active and the time is past
' schedule 1's close, goes on to schedule 2, whose range then decides. A missing row, no active
' schedule or a failure outside the per-day checks gives False; each failure is logged through
' errors_log or eventlog_control.
Imports ADODB
Imports System.Net.Mail


Partial Module Module2_5
    ''' <summary>
    ''' Uses the module's shared dbs connection, so that connection must be open before this is
    ''' called. Nothing for either argument is sent to the query as an empty string. Each per-day
    ''' block catches its own errors, so a bad value in one schedule does not stop the other
    ''' schedule from being evaluated.
    ''' </summary>
    Private Function fuera_apert(cuenta_m5 As String, num_part_m5 As String) As Boolean
        ' Declared outside the Try so that the outer Catch can still close the recordset if the
        ' query itself fails.
        Dim rs_m5 As ADODB.Recordset
        Try
            ' Starts as False, so every path that leaves without setting True, including the exit
            ' at dentro1, reports the time as inside hours.
            fuera_apert = False

            'Pregunto Si la particion esta Fuera de Apertura
            Dim dia As Integer = Weekday(Now, FirstDayOfWeek.Monday)     'si dia=1 lunes, dia=2 marte, dia=3 miercoles...
            ' Formatting to "HH:mm:ss" and converting back drops the calendar date. Every schedule
            ' value goes through the same format-and-convert step, so all later comparisons are by
            ' time of day only. For example, 2:05:09 PM becomes "14:05:09".
            Dim hora_local_server As DateTime = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")

            rs_m5 = New ADODB.Recordset
            Dim cmd_m5 As New ADODB.Command
            cmd_m5.ActiveConnection = dbs
            ' The two ? placeholders are bound by position, in the order of the Append calls
            ' below: cuenta_mst first, then num_part. Swapping the Append lines would swap the
            ' filters.
            cmd_m5.CommandText = "select * from horario where cuenta_mst = ? and num_part = ?"
            ' If(value, "") replaces Nothing with an empty string, so the parameter always has a
            ' value. An empty account then matches only rows whose cuenta_mst is empty.
            cmd_m5.Parameters.Append(cmd_m5.CreateParameter("cuenta_mst", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, If(cuenta_m5, "")))
            cmd_m5.Parameters.Append(cmd_m5.CreateParameter("num_part", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, If(num_part_m5, "")))
            ' The recordset is read-only and only its current row is used. If several rows match,
            ' every row after the first is ignored.
            rs_m5.Open(cmd_m5, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' With no matching row, no schedule applies and the function goes straight to cleanup,
            ' returning False.
            If rs_m5.EOF = False Then
                Try
                    'Rango de hrs que esta Fuera de Apertura
                    Dim hora_inicio As DateTime = Nothing
                    ' A DateTime initialised to Nothing holds DateTime.MinValue. A hora_final left
                    ' at that value compares below any later time, so a day with no close time
                    ' configured is treated as already past closing.
                    Dim hora_final As DateTime = Nothing
                    ' Set only when today's schedule 1 range contains the current time. It stays
                    ' False when schedule 1 is inactive, when the time is sent on to schedule 2,
                    ' or when the day block throws.
                    Dim dentro1 As Boolean = False

                    ' Schedule 1 counts as enabled only when activo1 is not NULL and its text is
                    ' exactly "True", which is what a true Boolean field gives. Any other value
                    ' skips straight to schedule 2.
                    If IsDBNull(rs_m5.Fields("activo1").Value) = False AndAlso rs_m5.Fields("activo1").Value.ToString = "True" Then         'HORARIO 1
                        ' Monday. Each day block runs the same steps: take the opening, apply the
                        ' ret_ing adjustment, take the close, then test the range.
                        If dia = 1 Then        'lunes
                            ' A stored value of exactly 00:00:00 is treated the same as NULL,
                            ' meaning not configured. An opening at exactly midnight therefore
                            ' cannot be expressed and always counts as missing.
                            Try
                                'Horario Normal de Aperturas
                                If (IsDBNull(rs_m5.Fields("lun_ap1").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m5.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' A non-midnight ret_ing_lun overrides the plain opening just set.
                                ' hora_inicio becomes whatever RestarHoras returns for the stored
                                ' opening and ret_ing texts, parsed and formatted to HH:mm:ss.
                                If ((IsDBNull(rs_m5.Fields("ret_ing_lun").Value) = False) AndAlso (Format(DateTime.Parse(rs_m5.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss"))) Then
                                    hora_inicio = Format(DateTime.Parse(RestarHoras(rs_m5.Fields("lun_ap1").Value.ToString, rs_m5.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                End If     'MODIFICACION 23/06/2016

                                'Si cierre Temporal 1 esta activo
                                If (IsDBNull(rs_m5.Fields("lun_ci1").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The close is set only when lun_ci1 is configured. Otherwise
                                    ' hora_final stays at its MinValue default.
                                    hora_final = Format(DateTime.Parse(rs_m5.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' The time is outside schedule 1 if the opening is missing or
                                ' midnight, if the opening is after now, or if the close is before
                                ' now. Example: opening 08:00, close 18:00. At 19:30 the close is
                                ' before now, so the time is outside. At 10:00 none of the three
                                ' parts holds, so the time is inside. Both bounds are inclusive,
                                ' so exactly 08:00:00 is inside.
                                If (IsDBNull(rs_m5.Fields("lun_ap1").Value) = True OrElse Format(DateTime.Parse(rs_m5.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or hora_inicio > hora_local_server Or hora_final < hora_local_server Then
                                    'Si cierre Temporal 2 esta activo y es mayor al cierre temporal 1, continuo al activo 2, sino salgo
                                    If (IsDBNull(rs_m5.Fields("activo2").Value) = False) AndAlso rs_m5.Fields("activo2").Value.ToString = "True" AndAlso hora_final < hora_local_server Then
                                        ' Exit Try leaves only this day's inner Try. It skips
                                        ' dentro1 = True, the remaining dia tests fail, and
                                        ' control reaches the schedule 2 section.
                                        Exit Try
                                    Else
                                        ' The recordset is closed here because Exit Function skips
                                        ' the shared cleanup at the end.
                                        rs_m5.Close() : rs_m5 = Nothing
                                        fuera_apert = True : Exit Function
                                    End If
                                End If
                                ' Reached only when the opening is configured and opening <= now
                                ' <= close.
                                dentro1 = True
                            Catch ex As Exception
                                ' Parse failures on unreadable stored times land here. dentro1
                                ' stays False, so the result is decided by schedule 2, or is False
                                ' if schedule 2 does not return True.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Tuesday, using the mar_ columns and ret_ing_mar, with the same rules as
                        ' Monday.
                        If dia = 2 Then        'marte
                            Try
                                'Horario Normal de Aperturas
                                If (IsDBNull(rs_m5.Fields("mar_ap1").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m5.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: with mar_ap1 at 09:00 and ret_ing_mar set to a
                                ' non-midnight value, the opening compared below is RestarHoras's
                                ' result, not 09:00.
                                If ((IsDBNull(rs_m5.Fields("ret_ing_mar").Value) = False) AndAlso (Format(DateTime.Parse(rs_m5.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss"))) Then
                                    hora_inicio = Format(DateTime.Parse(RestarHoras(rs_m5.Fields("mar_ap1").Value.ToString, rs_m5.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                End If     'MODIFICACION 23/06/2016

                                'Si cierre Temporal 1 esta activo
                                If (IsDBNull(rs_m5.Fields("mar_ci1").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_final = Format(DateTime.Parse(rs_m5.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: mar_ap1 09:00, mar_ci1 20:00, now 08:59:59. The opening
                                ' is after now, so the time is outside. The close is not before
                                ' now, so the next test fails and the function returns True
                                ' whether or not schedule 2 is enabled.
                                If (IsDBNull(rs_m5.Fields("mar_ap1").Value) = True OrElse Format(DateTime.Parse(rs_m5.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or hora_inicio > hora_local_server Or hora_final < hora_local_server Then
                                    'Si cierre Temporal 2 esta activo y es mayor al cierre temporal 1, continuo al activo 2, sino salgo
                                    If (IsDBNull(rs_m5.Fields("activo2").Value) = False) AndAlso rs_m5.Fields("activo2").Value.ToString = "True" AndAlso hora_final < hora_local_server Then
                                        Exit Try
                                    Else
                                        ' Closes the recordset before the early return, since the
                                        ' final cleanup block is skipped.
                                        rs_m5.Close() : rs_m5 = Nothing
                                        fuera_apert = True : Exit Function
                                    End If
                                End If
                                ' Marks Tuesday's schedule 1 as containing now, which makes the
                                ' function exit with False after the day blocks.
                                dentro1 = True
                            Catch ex As Exception
                                Err.Clear()
                                ' The day number in the log text identifies which block failed.
                                ' The fourth argument to the catch text is the account.
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Wednesday, using the mie_ columns and ret_ing_mie.
                        If dia = 3 Then        'miercoles
                            Try
                                'Horario Normal de Aperturas
                                If (IsDBNull(rs_m5.Fields("mie_ap1").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m5.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If ((IsDBNull(rs_m5.Fields("ret_ing_mie").Value) = False) AndAlso (Format(DateTime.Parse(rs_m5.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss"))) Then
                                    hora_inicio = Format(DateTime.Parse(RestarHoras(rs_m5.Fields("mie_ap1").Value.ToString, rs_m5.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                End If     'MODIFICACION 23/06/2016

                                'Si cierre Temporal 1 esta activo
                                If (IsDBNull(rs_m5.Fields("mie_ci1").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_final = Format(DateTime.Parse(rs_m5.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: if mie_ap1 is stored as 00:00:00, the first part of the
                                ' test is true, so the time counts as outside regardless of the
                                ' close or the current time.
                                If (IsDBNull(rs_m5.Fields("mie_ap1").Value) = True OrElse Format(DateTime.Parse(rs_m5.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or hora_inicio > hora_local_server Or hora_final < hora_local_server Then
                                    'Si cierre Temporal 2 esta activo y es mayor al cierre temporal 1, continuo al activo 2, sino salgo
                                    If (IsDBNull(rs_m5.Fields("activo2").Value) = False) AndAlso rs_m5.Fields("activo2").Value.ToString = "True" AndAlso hora_final < hora_local_server Then
                                        Exit Try
                                    Else
                                        ' Early exit with True. The recordset is released first
                                        ' because the end-of-function cleanup is bypassed.
                                        rs_m5.Close() : rs_m5 = Nothing
                                        fuera_apert = True : Exit Function
                                    End If
                                End If
                                ' Inside Wednesday's schedule 1 range.
                                dentro1 = True
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Thursday, using the jue_ columns and ret_ing_jue.
                        If dia = 4 Then        'jueves
                            Try
                                'Horario Normal de Aperturas
                                If (IsDBNull(rs_m5.Fields("jue_ap1").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m5.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If ((IsDBNull(rs_m5.Fields("ret_ing_jue").Value) = False) AndAlso (Format(DateTime.Parse(rs_m5.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss"))) Then
                                    hora_inicio = Format(DateTime.Parse(RestarHoras(rs_m5.Fields("jue_ap1").Value.ToString, rs_m5.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                End If     'MODIFICACION 23/06/2016

                                'Si cierre Temporal 1 esta activo
                                If (IsDBNull(rs_m5.Fields("jue_ci1").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_final = Format(DateTime.Parse(rs_m5.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: with jue_ap1 at 08:00 and no jue_ci1, hora_final stays
                                ' at MinValue. "hora_final < now" is then true at any time after
                                ' midnight, so Thursday's schedule 1 always reports outside.
                                If (IsDBNull(rs_m5.Fields("jue_ap1").Value) = True OrElse Format(DateTime.Parse(rs_m5.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or hora_inicio > hora_local_server Or hora_final < hora_local_server Then
                                    'Si cierre Temporal 2 esta activo y es mayor al cierre temporal 1, continuo al activo 2, sino salgo
                                    If (IsDBNull(rs_m5.Fields("activo2").Value) = False) AndAlso rs_m5.Fields("activo2").Value.ToString = "True" AndAlso hora_final < hora_local_server Then
                                        Exit Try
                                    Else
                                        ' Closes the recordset before returning True early.
                                        rs_m5.Close() : rs_m5 = Nothing
                                        fuera_apert = True : Exit Function
                                    End If
                                End If
                                ' Inside Thursday's schedule 1 range.
                                dentro1 = True
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Friday, using the vie_ columns and ret_ing_vie.
                        If dia = 5 Then        'viernes
                            Try
                                'Horario Normal de Aperturas
                                If (IsDBNull(rs_m5.Fields("vie_ap1").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m5.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If ((IsDBNull(rs_m5.Fields("ret_ing_vie").Value) = False) AndAlso (Format(DateTime.Parse(rs_m5.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss"))) Then
                                    hora_inicio = Format(DateTime.Parse(RestarHoras(rs_m5.Fields("vie_ap1").Value.ToString, rs_m5.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                End If     'MODIFICACION 23/06/2016

                                'Si cierre Temporal 1 esta activo
                                If (IsDBNull(rs_m5.Fields("vie_ci1").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_final = Format(DateTime.Parse(rs_m5.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: vie_ap1 10:00, vie_ci1 22:00, now exactly 22:00:00. The
                                ' close is not strictly before now, so the time is still inside.
                                ' One second later it is outside.
                                If (IsDBNull(rs_m5.Fields("vie_ap1").Value) = True OrElse Format(DateTime.Parse(rs_m5.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or hora_inicio > hora_local_server Or hora_final < hora_local_server Then
                                    'Si cierre Temporal 2 esta activo y es mayor al cierre temporal 1, continuo al activo 2, sino salgo
                                    If (IsDBNull(rs_m5.Fields("activo2").Value) = False) AndAlso rs_m5.Fields("activo2").Value.ToString = "True" AndAlso hora_final < hora_local_server Then
                                        Exit Try
                                    Else
                                        ' Release the recordset before the early True return.
                                        rs_m5.Close() : rs_m5 = Nothing
                                        fuera_apert = True : Exit Function
                                    End If
                                End If
                                ' Inside Friday's schedule 1 range.
                                dentro1 = True
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Saturday, using the sab_ columns and ret_ing_sab.
                        If dia = 6 Then        'sabado
                            Try
                                'Horario Normal de Aperturas
                                If (IsDBNull(rs_m5.Fields("sab_ap1").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m5.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If ((IsDBNull(rs_m5.Fields("ret_ing_sab").Value) = False) AndAlso (Format(DateTime.Parse(rs_m5.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss"))) Then
                                    hora_inicio = Format(DateTime.Parse(RestarHoras(rs_m5.Fields("sab_ap1").Value.ToString, rs_m5.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                End If     'MODIFICACION 23/06/2016

                                'Si cierre Temporal 1 esta activo
                                If (IsDBNull(rs_m5.Fields("sab_ci1").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_final = Format(DateTime.Parse(rs_m5.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' The same outside test as the other days, applied to the sab_ap1
                                ' and sab_ci1 values set above.
                                If (IsDBNull(rs_m5.Fields("sab_ap1").Value) = True OrElse Format(DateTime.Parse(rs_m5.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or hora_inicio > hora_local_server Or hora_final < hora_local_server Then
                                    'Si cierre Temporal 2 esta activo y es mayor al cierre temporal 1, continuo al activo 2, sino salgo
                                    If (IsDBNull(rs_m5.Fields("activo2").Value) = False) AndAlso rs_m5.Fields("activo2").Value.ToString = "True" AndAlso hora_final < hora_local_server Then
                                        Exit Try
                                    Else
                                        ' Close before the early True return.
                                        rs_m5.Close() : rs_m5 = Nothing
                                        fuera_apert = True : Exit Function
                                    End If
                                End If
                                ' Inside Saturday's schedule 1 range.
                                dentro1 = True
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Because the week starts on Monday, Sunday is dia 7. It uses the dom_
                        ' columns and ret_ing_dom.
                        If dia = 7 Then        'domingo
                            Try
                                'Horario Normal de Aperturas
                                If (IsDBNull(rs_m5.Fields("dom_ap1").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m5.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If ((IsDBNull(rs_m5.Fields("ret_ing_dom").Value) = False) AndAlso (Format(DateTime.Parse(rs_m5.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss"))) Then
                                    hora_inicio = Format(DateTime.Parse(RestarHoras(rs_m5.Fields("dom_ap1").Value.ToString, rs_m5.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                End If     'MODIFICACION 23/06/2016

                                'Si cierre Temporal 1 esta activo
                                If (IsDBNull(rs_m5.Fields("dom_ci1").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_final = Format(DateTime.Parse(rs_m5.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' The same outside test as the other days, applied to dom_ap1 and
                                ' dom_ci1.
                                If (IsDBNull(rs_m5.Fields("dom_ap1").Value) = True OrElse Format(DateTime.Parse(rs_m5.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or hora_inicio > hora_local_server Or hora_final < hora_local_server Then
                                    'Si cierre Temporal 2 esta activo y es mayor al cierre temporal 1, continuo al activo 2, sino salgo
                                    If (IsDBNull(rs_m5.Fields("activo2").Value) = False) AndAlso rs_m5.Fields("activo2").Value.ToString = "True" AndAlso hora_final < hora_local_server Then
                                        Exit Try
                                    Else
                                        ' Close before the early True return.
                                        rs_m5.Close() : rs_m5 = Nothing
                                        fuera_apert = True : Exit Function
                                    End If
                                End If
                                ' Inside Sunday's schedule 1 range.
                                dentro1 = True
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                            End Try
                        End If
                    End If
                    ' A time inside today's schedule 1 is inside hours; schedule 2 is not consulted.
                    If dentro1 Then
                        ' Returns with the False set at the start, closing the recordset first
                        ' because the final cleanup is skipped.
                        rs_m5.Close() : rs_m5 = Nothing
                        Exit Function
                    End If

                    'HORARIO 2
                    If (IsDBNull(rs_m5.Fields("activo2").Value) = False) AndAlso rs_m5.Fields("activo2").Value.ToString = "True" Then
                        ' Schedule 2 is reached when schedule 1 is disabled, when Exit Try sent
                        ' the time on past schedule 1's close, or when today's schedule 1 block
                        ' threw. hora_inicio and hora_final still hold whatever schedule 1 set.
                        If dia = 1 Then        'lunes
                            Try
                                'Horario 2 de Aperturas
                                If (IsDBNull(rs_m5.Fields("lun_ap2").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m5.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' This is the same ret_ing_lun column used by schedule 1, so one
                                ' adjustment value per day applies to both openings.
                                If ((IsDBNull(rs_m5.Fields("ret_ing_lun").Value) = False) AndAlso (Format(DateTime.Parse(rs_m5.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss"))) Then
                                    hora_inicio = Format(DateTime.Parse(RestarHoras(rs_m5.Fields("lun_ap2").Value.ToString, rs_m5.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                End If     'MODIFICACION 23/06/2016

                                'Si cierre Temporal 2 esta activo
                                If (IsDBNull(rs_m5.Fields("lun_ci2").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' When lun_ci2 is not configured, hora_final keeps the value
                                    ' left from schedule 1: its close, or MinValue.
                                    hora_final = Format(DateTime.Parse(rs_m5.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' There is no fallback after schedule 2: outside returns True, and
                                ' inside falls through to the final False. Example: lun_ap2 16:00,
                                ' lun_ci2 22:00, now 17:30 gives False; now 23:00 gives True.
                                If (IsDBNull(rs_m5.Fields("lun_ap2").Value) = True OrElse Format(DateTime.Parse(rs_m5.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or hora_inicio > hora_local_server Or hora_final < hora_local_server Then
                                    ' Close before the early True return.
                                    rs_m5.Close() : rs_m5 = Nothing
                                    fuera_apert = True : Exit Function
                                End If
                            Catch ex As Exception
                                ' A failure while reading Monday's schedule 2 is only logged, so
                                ' the function ends with False.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Tuesday's schedule 2, using mar_ap2, mar_ci2 and the shared ret_ing_mar.
                        If dia = 2 Then        'marte
                            Try
                                'Horario 2 de Aperturas
                                If (IsDBNull(rs_m5.Fields("mar_ap2").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m5.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If ((IsDBNull(rs_m5.Fields("ret_ing_mar").Value) = False) AndAlso (Format(DateTime.Parse(rs_m5.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss"))) Then
                                    hora_inicio = Format(DateTime.Parse(RestarHoras(rs_m5.Fields("mar_ap2").Value.ToString, rs_m5.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                End If     'MODIFICACION 23/06/2016

                                'Si cierre Temporal 2 esta activo
                                If (IsDBNull(rs_m5.Fields("mar_ci2").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_final = Format(DateTime.Parse(rs_m5.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: mar_ap2 not configured means outside, so True, even if
                                ' schedule 1 sent the time here.
                                If (IsDBNull(rs_m5.Fields("mar_ap2").Value) = True OrElse Format(DateTime.Parse(rs_m5.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or hora_inicio > hora_local_server Or hora_final < hora_local_server Then
                                    rs_m5.Close() : rs_m5 = Nothing
                                    fuera_apert = True : Exit Function
                                End If
                            Catch ex As Exception
                                ' Logged only, and the result becomes False.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Wednesday's schedule 2, using mie_ap2, mie_ci2 and ret_ing_mie.
                        If dia = 3 Then        'miercoles
                            Try
                                'Horario 2 de Aperturas
                                If (IsDBNull(rs_m5.Fields("mie_ap2").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m5.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If ((IsDBNull(rs_m5.Fields("ret_ing_mie").Value) = False) AndAlso (Format(DateTime.Parse(rs_m5.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss"))) Then
                                    hora_inicio = Format(DateTime.Parse(RestarHoras(rs_m5.Fields("mie_ap2").Value.ToString, rs_m5.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                End If     'MODIFICACION 23/06/2016

                                'Si cierre Temporal 2 esta activo
                                If (IsDBNull(rs_m5.Fields("mie_ci2").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_final = Format(DateTime.Parse(rs_m5.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: mie_ap2 15:00, mie_ci2 19:00, now 14:59 gives True; now
                                ' 15:00 gives False.
                                If (IsDBNull(rs_m5.Fields("mie_ap2").Value) = True OrElse Format(DateTime.Parse(rs_m5.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or hora_inicio > hora_local_server Or hora_final < hora_local_server Then
                                    rs_m5.Close() : rs_m5 = Nothing
                                    fuera_apert = True : Exit Function
                                End If
                            Catch ex As Exception
                                ' Logged only, and the result becomes False.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Thursday's schedule 2, using jue_ap2, jue_ci2 and ret_ing_jue.
                        If dia = 4 Then        'jueves
                            Try
                                'Horario 2 de Aperturas
                                If (IsDBNull(rs_m5.Fields("jue_ap2").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m5.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If ((IsDBNull(rs_m5.Fields("ret_ing_jue").Value) = False) AndAlso (Format(DateTime.Parse(rs_m5.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss"))) Then
                                    hora_inicio = Format(DateTime.Parse(RestarHoras(rs_m5.Fields("jue_ap2").Value.ToString, rs_m5.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                End If  'MODIFICACION 23/06/2016

                                'Si cierre Temporal 2 esta activo
                                If (IsDBNull(rs_m5.Fields("jue_ci2").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_final = Format(DateTime.Parse(rs_m5.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' If jue_ci2 is not configured and schedule 1's close was also
                                ' missing, hora_final is MinValue and the time is always outside.
                                If (IsDBNull(rs_m5.Fields("jue_ap2").Value) = True OrElse Format(DateTime.Parse(rs_m5.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or hora_inicio > hora_local_server Or hora_final < hora_local_server Then
                                    rs_m5.Close() : rs_m5 = Nothing
                                    fuera_apert = True : Exit Function
                                End If
                            Catch ex As Exception
                                ' Logged only, and the result becomes False.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Friday's schedule 2, using vie_ap2, vie_ci2 and ret_ing_vie.
                        If dia = 5 Then        'viernes
                            Try
                                'Horario 2 de Aperturas
                                If (IsDBNull(rs_m5.Fields("vie_ap2").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m5.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If ((IsDBNull(rs_m5.Fields("ret_ing_vie").Value) = False) AndAlso (Format(DateTime.Parse(rs_m5.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss"))) Then
                                    hora_inicio = Format(DateTime.Parse(RestarHoras(rs_m5.Fields("vie_ap2").Value.ToString, rs_m5.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                End If     'MODIFICACION 23/06/2016

                                'Si cierre Temporal 2 esta activo
                                If (IsDBNull(rs_m5.Fields("vie_ci2").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_final = Format(DateTime.Parse(rs_m5.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' The outside test, using Friday's second opening and close.
                                If (IsDBNull(rs_m5.Fields("vie_ap2").Value) = True OrElse Format(DateTime.Parse(rs_m5.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or hora_inicio > hora_local_server Or hora_final < hora_local_server Then
                                    rs_m5.Close() : rs_m5 = Nothing
                                    fuera_apert = True : Exit Function
                                End If
                            Catch ex As Exception
                                ' Logged only, and the result becomes False.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Saturday's schedule 2, using sab_ap2, sab_ci2 and ret_ing_sab.
                        If dia = 6 Then        'sabado
                            Try
                                'Horario 2 de Aperturas
                                If (IsDBNull(rs_m5.Fields("sab_ap2").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m5.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If ((IsDBNull(rs_m5.Fields("ret_ing_sab").Value) = False) AndAlso (Format(DateTime.Parse(rs_m5.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss"))) Then
                                    hora_inicio = Format(DateTime.Parse(RestarHoras(rs_m5.Fields("sab_ap2").Value.ToString, rs_m5.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                End If     'MODIFICACION 23/06/2016

                                'Si cierre Temporal 2 esta activo
                                If (IsDBNull(rs_m5.Fields("sab_ci2").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_final = Format(DateTime.Parse(rs_m5.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' The outside test, using Saturday's second opening and close.
                                If (IsDBNull(rs_m5.Fields("sab_ap2").Value) = True OrElse Format(DateTime.Parse(rs_m5.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or hora_inicio > hora_local_server Or hora_final < hora_local_server Then
                                    rs_m5.Close() : rs_m5 = Nothing
                                    fuera_apert = True : Exit Function
                                End If
                            Catch ex As Exception
                                ' Logged only, and the result becomes False.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Sunday's schedule 2, using dom_ap2, dom_ci2 and ret_ing_dom.
                        If dia = 7 Then        'domingo
                            Try
                                'Horario 2 de Aperturas
                                If (IsDBNull(rs_m5.Fields("dom_ap2").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = Format(DateTime.Parse(rs_m5.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If ((IsDBNull(rs_m5.Fields("ret_ing_dom").Value) = False) AndAlso (Format(DateTime.Parse(rs_m5.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss"))) Then
                                    hora_inicio = Format(DateTime.Parse(RestarHoras(rs_m5.Fields("dom_ap2").Value.ToString, rs_m5.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                End If     'MODIFICACION 23/06/2016

                                'Si cierre Temporal 2 esta activo
                                If (IsDBNull(rs_m5.Fields("dom_ci2").Value) = False) AndAlso Format(DateTime.Parse(rs_m5.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_final = Format(DateTime.Parse(rs_m5.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' The outside test, using Sunday's second opening and close.
                                If (IsDBNull(rs_m5.Fields("dom_ap2").Value) = True OrElse Format(DateTime.Parse(rs_m5.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or hora_inicio > hora_local_server Or hora_final < hora_local_server Then
                                    rs_m5.Close() : rs_m5 = Nothing
                                    fuera_apert = True : Exit Function
                                End If
                            Catch ex As Exception
                                ' Logged only, and the result becomes False.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m5 & " -  num_part: " & num_part_m5)
                            End Try
                        End If
                    End If

                Catch ex As Exception
                    ' Catches failures outside the day blocks, such as reading activo1 or activo2.
                    ' These go to the event log instead of errors_log, and the function still ends
                    ' with False.
                    Err.Clear()
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " & ex.Message)
                End Try
            End If
            ' Shared cleanup for every path that did not return early: no row, inside schedule 2,
            ' no active schedule, or a caught error.
            If (Not rs_m5 Is Nothing) Then
                ' A State above zero means the recordset is still open, so Close is called only
                ' when there is something to close.
                If rs_m5.State > 0 Then rs_m5.Close()
                rs_m5 = Nothing
            End If
            ' Reaching this line means no check found the time outside, so the partition is
            ' reported as inside hours.
            fuera_apert = False
        Catch ex As Exception                                                            'Catch del Procedimiento
            ' The query or parameter setup may have failed before the recordset opened, so it is
            ' closed only when it exists and is open.
            If (Not rs_m5 Is Nothing) Then
                If rs_m5.State > 0 Then rs_m5.Close()
                rs_m5 = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - fuera_apert")
            ' Any unexpected failure is reported as inside hours (False) after being logged.
            Err.Clear() : fuera_apert = False : Exit Function
        End Try
    End Function
End Module
