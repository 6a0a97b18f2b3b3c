' Decides, for one account and partition, whether today's schedule counts as opened or closed at
' the current local time, by reading one row of the horario table through the dbs connection.
' pasada_apert holds all the logic. It checks up to two schedules, each switched on by its own
' activo flag, and picks today's opening, opening-delay and closing columns by weekday. A schedule
' 1 match returns True at once, unless schedule 2 is active and schedule 1 is already closed; in
' that case control jumps to the activo2 label and schedule 2 decides. Errors inside a day block
' are logged through errors_log and the function carries on, while any other failure is logged and
' yields False.
Partial Module Module2_4

    ''' <summary>
    ''' Returns True when the selected schedule for today has no opening time, or its opening
    ''' (shifted by any delay) or its closing lies before the current time. Returns False when no
    ''' horario row matches, when the current time is still at or before both times, or on an
    ''' unexpected error. Example: Monday schedule 1 with opening 08:00:00, closing 18:00:00, no
    ''' delay and schedule 2 off. At 07:30:00 neither time is earlier, so the result is False. At
    ''' 09:00:00, 08:00:00 &lt; 09:00:00 gives True.
    ''' </summary>
    Private Function pasada_apert(ByVal cuenta_m4 As String, ByVal num_part_m4 As String) As Boolean
        ' Every exit must leave this recordset closed. The normal end closes it explicitly, the
        ' Exit Function returns rely on the Finally block, and the outer Catch closes it and sets
        ' it to Nothing.
        Dim rsc As New ADODB.Recordset
        ' Each of these is assigned an HH:mm:ss string, which Visual Basic converts to a Date on
        ' the same default day, so < compares times within the day only. hora_ap and hora_ci are
        ' never reset. A field skipped as null or midnight leaves the value from an earlier step,
        ' or Nothing (00:00:00) if there was none.
        Dim hora_ap, hora_ci, hora_actual As DateTime
        Dim i_dia As Integer
        ' False is the default result, so an exception caught by the outer Catch, which never
        ' assigns the return value, yields False.
        pasada_apert = False
        Try
            ' With Monday as the first day, Weekday gives 1 for Monday through 7 for Sunday. This
            ' matches the lun, mar, mie, jue, vie, sab and dom column prefixes, in that order,
            ' used by the day blocks below.
            i_dia = Weekday(Now, FirstDayOfWeek.Monday)
            ' Converting to UTC and back gives the local time again. Formatting to HH:mm:ss drops
            ' the date, so the value compares with the schedule times by time of day only.
            hora_actual = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
            ' Single quotes in both keys are doubled so they stay inside the SQL string literals.
            ' Only the current row is read, so any further rows for the same account and partition
            ' have no effect.
            rsc.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m4, "'", "''") & "' and num_part = '" & Replace(num_part_m4, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' No matching row skips both schedules and ends in the False return at the bottom.
            If Not rsc.EOF Then
                ' A null activo1 skips schedule 1 entirely. Control then falls through to the
                ' activo2 label, so schedule 2 is still evaluated. Only the exact string True
                ' enables the schedule.
                If Not IsDBNull(rsc.Fields("activo1").Value) Then
                    '***************************************horario 1****************************************************************************
                    If rsc.Fields("activo1").Value.ToString = "True" Then
                        ' Monday block of schedule 1. The three steps build hora_ap, then hora_ci,
                        ' then test both against hora_actual. This order is needed because the
                        ' test reads both variables.
                        If i_dia = 1 Then
                            ' Each day has its own Try, so a bad time value in today's columns is
                            ' logged without abandoning the rest of the function.
                            Try
                                ' Midnight is the marker for no time set. An opening of 00:00:00
                                ' is skipped here, and at the check below it is treated like a
                                ' null opening. AndAlso skips the parse when the field is null, and
                                ' a failure in the parse goes to the Catch below.
                                If Not IsDBNull(rsc.Fields("lun_ap1").Value) AndAlso Format(DateTime.Parse(rsc.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The raw opening is stored first, so a missing or midnight
                                    ' delay leaves the undelayed opening in place.
                                    hora_ap = Format(DateTime.Parse(rsc.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                    ' And evaluates both operands, but a null field's ToString
                                    ' returns an empty string. A null delay therefore just fails
                                    ' the test instead of throwing.
                                    If Not IsDBNull(rsc.Fields("ret_ape_lun").Value) And rsc.Fields("ret_ape_lun").Value.ToString <> "" Then
                                        ' A delay of 00:00:00 counts as no delay, and hora_ap
                                        ' keeps the raw opening.
                                        If Format(DateTime.Parse(rsc.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' SumarHoras receives the opening and the delay as
                                            ' strings. Its result is parsed and reformatted so
                                            ' hora_ap stays a time-of-day value comparable with
                                            ' hora_actual. If that result cannot be parsed,
                                            ' control goes to this block's Catch.
                                            hora_ap = Format(DateTime.Parse(SumarHoras(rsc.Fields("lun_ap1").Value.ToString, rsc.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' A null or midnight closing leaves hora_ci at Nothing, whose time
                                ' is 00:00:00. hora_ci < hora_actual is then true at any moment
                                ' after midnight, so this block returns True or diverts to
                                ' schedule 2.
                                If Not IsDBNull(rsc.Fields("lun_ci1").Value) AndAlso Format(DateTime.Parse(rsc.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rsc.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' OrElse keeps the parse from running on a null opening, and the
                                ' Or terms after it only compare variables. Example: opening
                                ' 08:00:00, SumarHoras yielding 08:15:00 for the delay, closing
                                ' 18:00:00. At 08:10:00 nothing is earlier and the block falls
                                ' through; at 08:20:00 the delayed opening is earlier and the test
                                ' matches.
                                If IsDBNull(rsc.Fields("lun_ap1").Value) OrElse Format(DateTime.Parse(rsc.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < hora_actual Or hora_ci < hora_actual Then
                                    ' When schedule 2 is active, a closed schedule 1 does not
                                    ' decide the result. A null activo2 gives an empty string
                                    ' here, so no jump happens.
                                    If rsc.Fields("activo2").Value.ToString = "True" Then
                                        ' Only the closing test diverts to schedule 2. An opening
                                        ' already passed, with the closing still ahead, returns
                                        ' True straight away. Example: closing 14:00:00, now
                                        ' 15:00:00, activo2 True, so the jump hands the decision
                                        ' to schedule 2's times.
                                        If hora_ci < hora_actual Then
                                            ' Leaving the Try by GoTo skips the True return below.
                                            ' Schedule 2 would also be reached by falling through,
                                            ' so the jump's effect is to withhold this True.
                                            GoTo activo2
                                        End If
                                    End If
                                    ' Exit Function leaves rsc open here, and the Finally block
                                    ' closes it.
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                ' The failure is swallowed. The later day checks cannot match, so
                                ' control continues to schedule 2, and if that does not match the
                                ' function returns False.
                                Err.Clear()
                                ' The context names the schedule and the day number, so the log
                                ' shows which set of columns failed.
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 1 - dia 1 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If
                        ' Tuesday uses the mar columns and the ret_ape_mar delay with the Monday
                        ' logic. Only one of the seven day blocks can run, because i_dia is fixed
                        ' for the whole call.
                        If i_dia = 2 Then
                            Try
                                If Not IsDBNull(rsc.Fields("mar_ap1").Value) AndAlso Format(DateTime.Parse(rsc.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(rsc.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsc.Fields("ret_ape_mar").Value) And rsc.Fields("ret_ape_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsc.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(DateTime.Parse(SumarHoras(rsc.Fields("mar_ap1").Value.ToString, rsc.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsc.Fields("mar_ci1").Value) AndAlso Format(DateTime.Parse(rsc.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rsc.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Tuesday's test, with the same three conditions and the same
                                ' diversion to schedule 2 as on Monday.
                                If IsDBNull(rsc.Fields("mar_ap1").Value) OrElse Format(DateTime.Parse(rsc.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < hora_actual Or hora_ci < hora_actual Then
                                    If rsc.Fields("activo2").Value.ToString = "True" Then
                                        If hora_ci < hora_actual Then
                                            GoTo activo2
                                        End If
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' Same logging as the Monday block, tagged with day 2.
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 1 - dia 2 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If
                        ' Wednesday uses the mie columns and the ret_ape_mie delay.
                        If i_dia = 3 Then
                            Try
                                If Not IsDBNull(rsc.Fields("mie_ap1").Value) AndAlso Format(DateTime.Parse(rsc.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(rsc.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsc.Fields("ret_ape_mie").Value) And rsc.Fields("ret_ape_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsc.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(DateTime.Parse(SumarHoras(rsc.Fields("mie_ap1").Value.ToString, rsc.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsc.Fields("mie_ci1").Value) AndAlso Format(DateTime.Parse(rsc.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rsc.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' If mie_ap1 is null, the first operand makes the test true
                                ' whatever the closing is. The diversion to schedule 2 still
                                ' applies when the closing is already past.
                                If IsDBNull(rsc.Fields("mie_ap1").Value) OrElse Format(DateTime.Parse(rsc.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < hora_actual Or hora_ci < hora_actual Then
                                    If rsc.Fields("activo2").Value.ToString = "True" Then
                                        If hora_ci < hora_actual Then
                                            GoTo activo2
                                        End If
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 1 - dia 3 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If
                        ' Thursday uses the jue columns and the ret_ape_jue delay.
                        If i_dia = 4 Then
                            Try
                                If Not IsDBNull(rsc.Fields("jue_ap1").Value) AndAlso Format(DateTime.Parse(rsc.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(rsc.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsc.Fields("ret_ape_jue").Value) And rsc.Fields("ret_ape_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsc.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(DateTime.Parse(SumarHoras(rsc.Fields("jue_ap1").Value.ToString, rsc.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsc.Fields("jue_ci1").Value) AndAlso Format(DateTime.Parse(rsc.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rsc.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: jue_ap1 13:00:00, jue_ci1 12:00:00, now 12:30:00. The
                                ' opening is not earlier but the closing is, so the result is
                                ' True, or schedule 2 decides if it is active.
                                If IsDBNull(rsc.Fields("jue_ap1").Value) OrElse Format(DateTime.Parse(rsc.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < hora_actual Or hora_ci < hora_actual Then
                                    If rsc.Fields("activo2").Value.ToString = "True" Then
                                        If hora_ci < hora_actual Then
                                            GoTo activo2
                                        End If
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 1 - dia 4 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If
                        ' Friday uses the vie columns and the ret_ape_vie delay.
                        If i_dia = 5 Then
                            Try
                                If Not IsDBNull(rsc.Fields("vie_ap1").Value) AndAlso Format(DateTime.Parse(rsc.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(rsc.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsc.Fields("ret_ape_vie").Value) And rsc.Fields("ret_ape_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsc.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(DateTime.Parse(SumarHoras(rsc.Fields("vie_ap1").Value.ToString, rsc.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsc.Fields("vie_ci1").Value) AndAlso Format(DateTime.Parse(rsc.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rsc.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example at exactly the opening: vie_ap1 09:00:00 and now
                                ' 09:00:00 make hora_ap < hora_actual false, because the
                                ' comparison is strict. With a later closing, True first comes at
                                ' 09:00:01.
                                If IsDBNull(rsc.Fields("vie_ap1").Value) OrElse Format(DateTime.Parse(rsc.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < hora_actual Or hora_ci < hora_actual Then
                                    If rsc.Fields("activo2").Value.ToString = "True" Then
                                        If hora_ci < hora_actual Then
                                            GoTo activo2
                                        End If
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 1 - dia 5 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If
                        ' Saturday uses the sab columns and the ret_ape_sab delay.
                        If i_dia = 6 Then
                            Try
                                If Not IsDBNull(rsc.Fields("sab_ap1").Value) AndAlso Format(DateTime.Parse(rsc.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(rsc.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsc.Fields("ret_ape_sab").Value) And rsc.Fields("ret_ape_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsc.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(DateTime.Parse(SumarHoras(rsc.Fields("sab_ap1").Value.ToString, rsc.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsc.Fields("sab_ci1").Value) AndAlso Format(DateTime.Parse(rsc.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rsc.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Saturday's test. A midnight sab_ap1 is handled by the second
                                ' operand in the same way as a null one.
                                If IsDBNull(rsc.Fields("sab_ap1").Value) OrElse Format(DateTime.Parse(rsc.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < hora_actual Or hora_ci < hora_actual Then
                                    If rsc.Fields("activo2").Value.ToString = "True" Then
                                        If hora_ci < hora_actual Then
                                            GoTo activo2
                                        End If
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 1 - dia 6 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If
                        ' Sunday (i_dia 7) uses the dom columns and the ret_ape_dom delay.
                        If i_dia = 7 Then
                            Try
                                If Not IsDBNull(rsc.Fields("dom_ap1").Value) AndAlso Format(DateTime.Parse(rsc.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(rsc.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsc.Fields("ret_ape_dom").Value) And rsc.Fields("ret_ape_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsc.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(DateTime.Parse(SumarHoras(rsc.Fields("dom_ap1").Value.ToString, rsc.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsc.Fields("dom_ci1").Value) AndAlso Format(DateTime.Parse(rsc.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rsc.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Sunday's test, the last place where schedule 1 can return True.
                                If IsDBNull(rsc.Fields("dom_ap1").Value) OrElse Format(DateTime.Parse(rsc.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < hora_actual Or hora_ci < hora_actual Then
                                    If rsc.Fields("activo2").Value.ToString = "True" Then
                                        If hora_ci < hora_actual Then
                                            GoTo activo2
                                        End If
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 1 - dia 7 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If
                    End If
                End If
' Control reaches this label by a jump from schedule 1, or by falling through when schedule 1 is
' off, failed, or still at or before its opening and closing. hora_ap and hora_ci still hold any
' values schedule 1 set.
activo2:        '***************************************horario 2****************************************************************************
                ' Schedule 2 has its own _ap2 and _ci2 columns but no fallback. A match returns
                ' True; otherwise control goes to the False return. A null activo2 skips it.
                If Not IsDBNull(rsc.Fields("activo2").Value) Then
                    If rsc.Fields("activo2").Value.ToString = "True" Then
                        ' Monday block of schedule 2, which follows the schedule 1 steps without
                        ' the diversion.
                        If i_dia = 1 Then
                            Try
                                ' A null or midnight lun_ap2 leaves hora_ap as schedule 1 set it,
                                ' but the test below counts that case as a match anyway.
                                If Not IsDBNull(rsc.Fields("lun_ap2").Value) AndAlso Format(DateTime.Parse(rsc.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(rsc.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsc.Fields("ret_ape_lun").Value) And rsc.Fields("ret_ape_lun").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsc.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The delay comes from the same per-day field as in
                                            ' schedule 1, so both openings on a day are shifted by
                                            ' the same delay value.
                                            hora_ap = Format(DateTime.Parse(SumarHoras(rsc.Fields("lun_ap2").Value.ToString, rsc.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' A null or midnight lun_ci2 keeps hora_ci from schedule 1. When
                                ' control came by the jump, that value is already earlier than the
                                ' current time, so the block returns True.
                                If Not IsDBNull(rsc.Fields("lun_ci2").Value) AndAlso Format(DateTime.Parse(rsc.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rsc.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Same three conditions as schedule 1, and a closed schedule 2
                                ' also returns True. Example: reached by the jump at 19:00:00 with
                                ' lun_ap2 20:00:00 and lun_ci2 23:00:00. Neither is earlier, so
                                ' control falls to the end and returns False.
                                If IsDBNull(rsc.Fields("lun_ap2").Value) OrElse Format(DateTime.Parse(rsc.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < hora_actual Or hora_ci < hora_actual Then
                                    ' The Finally block closes rsc after this return.
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                ' After logging, no other day block matches, so the function goes
                                ' on to return False.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 2 - dia 1 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If
                        ' Tuesday of schedule 2, with the mar_ap2 and mar_ci2 columns.
                        If i_dia = 2 Then
                            Try
                                If Not IsDBNull(rsc.Fields("mar_ap2").Value) AndAlso Format(DateTime.Parse(rsc.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(rsc.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsc.Fields("ret_ape_mar").Value) And rsc.Fields("ret_ape_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsc.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(DateTime.Parse(SumarHoras(rsc.Fields("mar_ap2").Value.ToString, rsc.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsc.Fields("mar_ci2").Value) AndAlso Format(DateTime.Parse(rsc.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rsc.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: mar_ap2 16:00:00, mar_ci2 20:00:00, now 17:00:00. The
                                ' opening is earlier, so the result is True.
                                If IsDBNull(rsc.Fields("mar_ap2").Value) OrElse Format(DateTime.Parse(rsc.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < hora_actual Or hora_ci < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 2 - dia 2 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If
                        ' Wednesday of schedule 2, with the mie_ap2 and mie_ci2 columns.
                        If i_dia = 3 Then
                            Try
                                If Not IsDBNull(rsc.Fields("mie_ap2").Value) AndAlso Format(DateTime.Parse(rsc.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(rsc.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsc.Fields("ret_ape_mie").Value) And rsc.Fields("ret_ape_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsc.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(DateTime.Parse(SumarHoras(rsc.Fields("mie_ap2").Value.ToString, rsc.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsc.Fields("mie_ci2").Value) AndAlso Format(DateTime.Parse(rsc.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rsc.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' If reached by falling through, hora_ci may be schedule 1's
                                ' closing when mie_ci2 is unset. The result then depends on that
                                ' earlier closing.
                                If IsDBNull(rsc.Fields("mie_ap2").Value) OrElse Format(DateTime.Parse(rsc.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < hora_actual Or hora_ci < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 2 - dia 3 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If
                        ' Thursday of schedule 2, with the jue_ap2 and jue_ci2 columns.
                        If i_dia = 4 Then
                            Try
                                If Not IsDBNull(rsc.Fields("jue_ap2").Value) AndAlso Format(DateTime.Parse(rsc.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(rsc.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsc.Fields("ret_ape_jue").Value) And rsc.Fields("ret_ape_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsc.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(DateTime.Parse(SumarHoras(rsc.Fields("jue_ap2").Value.ToString, rsc.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsc.Fields("jue_ci2").Value) AndAlso Format(DateTime.Parse(rsc.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rsc.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Thursday's schedule 2 test. A match here is final, because no
                                ' further schedule follows.
                                If IsDBNull(rsc.Fields("jue_ap2").Value) OrElse Format(DateTime.Parse(rsc.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < hora_actual Or hora_ci < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 2 - dia 4 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If
                        ' Friday of schedule 2, with the vie_ap2 and vie_ci2 columns.
                        If i_dia = 5 Then
                            Try
                                If Not IsDBNull(rsc.Fields("vie_ap2").Value) AndAlso Format(DateTime.Parse(rsc.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(rsc.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsc.Fields("ret_ape_vie").Value) And rsc.Fields("ret_ape_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsc.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(DateTime.Parse(SumarHoras(rsc.Fields("vie_ap2").Value.ToString, rsc.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsc.Fields("vie_ci2").Value) AndAlso Format(DateTime.Parse(rsc.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rsc.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: vie_ap2 22:00:00, vie_ci2 23:30:00, now 21:59:59. Both
                                ' times are later, so the function returns False.
                                If IsDBNull(rsc.Fields("vie_ap2").Value) OrElse Format(DateTime.Parse(rsc.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < hora_actual Or hora_ci < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 2 - dia 5 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If
                        ' Saturday of schedule 2, with the sab_ap2 and sab_ci2 columns.
                        If i_dia = 6 Then
                            Try
                                If Not IsDBNull(rsc.Fields("sab_ap2").Value) AndAlso Format(DateTime.Parse(rsc.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(rsc.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsc.Fields("ret_ape_sab").Value) And rsc.Fields("ret_ape_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsc.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(DateTime.Parse(SumarHoras(rsc.Fields("sab_ap2").Value.ToString, rsc.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsc.Fields("sab_ci2").Value) AndAlso Format(DateTime.Parse(rsc.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rsc.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Saturday's schedule 2 test, with the same conditions as the
                                ' other days.
                                If IsDBNull(rsc.Fields("sab_ap2").Value) OrElse Format(DateTime.Parse(rsc.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < hora_actual Or hora_ci < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 2 - dia 6 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If
                        ' Sunday of schedule 2, with the dom_ap2 and dom_ci2 columns.
                        If i_dia = 7 Then
                            Try
                                If Not IsDBNull(rsc.Fields("dom_ap2").Value) AndAlso Format(DateTime.Parse(rsc.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(DateTime.Parse(rsc.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsc.Fields("ret_ape_dom").Value) And rsc.Fields("ret_ape_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsc.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(DateTime.Parse(SumarHoras(rsc.Fields("dom_ap2").Value.ToString, rsc.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsc.Fields("dom_ci2").Value) AndAlso Format(DateTime.Parse(rsc.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rsc.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Last possible True return of the function.
                                If IsDBNull(rsc.Fields("dom_ap2").Value) OrElse Format(DateTime.Parse(rsc.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < hora_actual Or hora_ci < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' Day 7 failures in schedule 2 are logged here, and the function
                                ' then returns False.
                                errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert - activo 2 - dia 7 - " & cuenta_m4 & " num_part: " & num_part_m4)
                            End Try
                        End If
                    End If
                End If
            End If

            ' Reached when no row matched, neither schedule was active, or no test matched. The
            ' recordset is closed here, so the Finally block finds State 0 and does nothing.
            rsc.Close()
            ' Every branch that sets True exits at once, so reaching this line always means False.
            pasada_apert = False
            Exit Function

        Catch ex As Exception
            ' Resets the Visual Basic Err object as well as handling the exception.
            Err.Clear()
            ' Covers failures outside the day blocks, such as the query itself or reading an
            ' activo field. The recordset is closed only if open (State above 0) and then dropped,
            ' so the Finally block skips it.
            If Not rsc Is Nothing Then
                If rsc.State > 0 Then
                    ' Any filter on the recordset is cleared before it is closed.
                    rsc.Filter = ""
                    rsc.Close()
                End If
                rsc = Nothing
            End If
            ' Unlike the day-block messages, this context does not include the account or
            ' partition.
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_apert")
        Finally
            ' Closes the recordset on the Exit Function paths that returned True. After the normal
            ' close or the Catch, State is 0 or rsc is Nothing, and AndAlso keeps State from being
            ' read on Nothing.
            If Not rsc Is Nothing AndAlso rsc.State > 0 Then rsc.Close()
        End Try
    End Function

End Module
