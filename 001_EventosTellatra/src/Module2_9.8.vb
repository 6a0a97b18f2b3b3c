Imports ADODB

Partial Module Module2_9

    ''' <summary>
    ''' Returns True when today's schedule row in horario for cuenta_m9 and num_part_m9 says the
    ''' opening is overdue. That happens when an active window's opening is missing or midnight, or
    ''' its opening (plus delay) or closing time is already earlier than the current time of day.
    ''' Window 1 (activo1, *_ap1, *_ci1) is checked before window 2 (activo2, *_ap2, *_ci2), both
    ''' for the one day chosen by dia. Errors are logged through errors_log and give False rather
    ''' than propagating.
    ''' </summary>
    Private Function pasada_apert(ByVal cuenta_m9 As String, ByVal num_part_m9 As String) As Boolean
        ' Only the current row is ever read, since no MoveNext happens, so the first row returned
        ' for the key pair is the one that counts.
        Dim rs14 As ADODB.Recordset = New ADODB.Recordset
        ' Set to True only just before a Return, so any path that reaches the end of the function
        ' returns False.
        Dim flag_apert As Boolean
        ' Weekday with FirstDayOfWeek.Monday yields 1 for Monday through 7 for Sunday, so exactly
        ' one If dia = N block per window section can run.
        Dim dia As Integer
        ' Holds only a time of day because it is assigned from an "HH:mm:ss" string; the same is
        ' true of hora_ap_ult and hora_ci, so every comparison below is time against time with no
        ' calendar date involved.
        Dim hora_m9_hora As Date
        ' Effective opening of the window being checked: the stored opening, replaced by the
        ' SumarHoras result when a nonzero delay exists; it is not reset between the two windows.
        Dim hora_ap_ult As Date
        ' Closing time of the window being checked, set only when the close column is non-null and
        ' not midnight; otherwise it keeps whatever value it already had.
        Dim hora_ci As Date
        ' The default answer is "not overdue"; only a matching test below changes it.
        flag_apert = False
        Try
            ' For example, a Wednesday gives 3, which selects the mie_ columns in both window
            ' sections.
            dia = Weekday(Now, FirstDayOfWeek.Monday)
            ' Converting to UTC and back yields local time. Format keeps only hours, minutes and
            ' seconds, and assigning that string to a Date drops the day, so 14:05:30 today
            ' compares directly with a stored 14:00:00.
            hora_m9_hora = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
            ' Each key value has its single quotes doubled before being placed in the SQL text, so
            ' a value such as ab'c stays inside its string literal. The read-only cursor returns
            ' all columns, which are then read by name.
            rs14.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m9, "'", "''") & "' and num_part = '" & Replace(num_part_m9, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' With no schedule row both sections are skipped and the function closes the recordset
            ' and returns False.
            If Not rs14.EOF Then
                ' Window 1 is examined only when activo1 is non-null; a null skips straight to the
                ' window 2 section.
                If Not IsDBNull(rs14.Fields("activo1").Value) Then
                    ' The test is on the field's text, which must equal "True"; a boolean column
                    ' holding True passes.
                    If rs14.Fields("activo1").Value.ToString = "True" Then
                        ' Day 1 uses lun_ap1 for the opening, lun_ci1 for the close and
                        ' ret_ape_lun for the delay; days 2 to 7 repeat these steps with their own
                        ' column prefixes.
                        If dia = 1 Then
                            ' A per-day Try means a parse or field error is logged with its window
                            ' and day, and checking continues with the window 2 section instead of
                            ' abandoning the call.
                            Try
                                ' An opening of 00:00:00 is treated like no opening; formatting
                                ' both sides to "HH:mm:ss" makes the comparison ignore any date
                                ' stored in the column.
                                If Not IsDBNull(rs14.Fields("lun_ap1").Value) AndAlso Format(DateTime.Parse(rs14.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    ' Starts from the stored opening; a delay may replace it in
                                    ' the next step.
                                    hora_ap_ult = Format(DateTime.Parse(rs14.Fields("lun_ap1").Value.ToString), "HH:mm:ss")

                                    ' The delay is considered only when ret_ape_lun is non-null
                                    ' and its text is not empty.
                                    If Not IsDBNull(rs14.Fields("ret_ape_lun").Value) And rs14.Fields("ret_ape_lun").Value.ToString <> "" Then
                                        ' A delay of 00:00:00 leaves the opening unchanged, so
                                        ' SumarHoras is called only for a nonzero delay.
                                        If Format(DateTime.Parse(rs14.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The SumarHoras result is parsed and cut to a time.
                                            ' Example: if it returns 08:15:00 for an 08:00 opening
                                            ' and a 00:15 delay, the opening counts as passed only
                                            ' after 08:15:00.
                                            hora_ap_ult = Format(DateTime.Parse(SumarHoras(rs14.Fields("lun_ap1").Value.ToString, rs14.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                ' Close time is taken only when set and not midnight; otherwise
                                ' hora_ci keeps its earlier value.
                                If Not IsDBNull(rs14.Fields("lun_ci1").Value) AndAlso Format(DateTime.Parse(rs14.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rs14.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Flags window 1 when the opening is missing or midnight, when the
                                ' effective opening has passed, or when the close has passed.
                                ' Example: effective opening 08:15 and close 18:00; at 08:10
                                ' nothing matches, at 08:20 the opening has passed and this branch
                                ' is taken.
                                If IsDBNull(rs14.Fields("lun_ap1").Value) OrElse Format(DateTime.Parse(rs14.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap_ult < hora_m9_hora Or hora_ci < hora_m9_hora Then
                                    ' When a second window is active and the first has already
                                    ' closed, window 2 decides instead. Example: close 13:00, now
                                    ' 15:00, activo2 "True" leads to the window 2 check rather
                                    ' than a True result.
                                    If rs14.Fields("activo2").Value.ToString = "True" AndAlso hora_ci < hora_m9_hora Then
                                        ' Exit Try leaves only this day's inner Try; the remaining
                                        ' dia tests cannot match, so control goes on to the
                                        ' activo2 section.
                                        Exit Try
                                    Else
                                        ' In every other matching case window 1 alone decides, and
                                        ' True is returned without looking at window 2.
                                        flag_apert = True
                                        Return flag_apert
                                    End If
                                End If
                            Catch ex11 As Exception
                                ' Clears the Visual Basic Err object so the handled exception
                                ' leaves no error state behind for later code.
                                Err.Clear()
                                ' The context names window "activo 1" and the day number plus both
                                ' keys, so a log entry points to this exact block; processing then
                                ' continues with window 2.
                                errors_log(ex11.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 1 - dia 1 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If
                        ' Day 2 follows the day 1 steps using mar_ap1, mar_ci1 and ret_ape_mar.
                        If dia = 2 Then
                            Try
                                ' When mar_ap1 is null or midnight, hora_ap_ult is not assigned
                                ' here, but the decision below still flags the missing opening.
                                If Not IsDBNull(rs14.Fields("mar_ap1").Value) AndAlso Format(DateTime.Parse(rs14.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    hora_ap_ult = Format(DateTime.Parse(rs14.Fields("mar_ap1").Value.ToString), "HH:mm:ss")

                                    ' The delay column is per day, not per window; the window 2
                                    ' block for day 2 reads the same ret_ape_mar.
                                    If Not IsDBNull(rs14.Fields("ret_ape_mar").Value) And rs14.Fields("ret_ape_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs14.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap_ult = Format(DateTime.Parse(SumarHoras(rs14.Fields("mar_ap1").Value.ToString, rs14.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                ' A close of exactly midnight is ignored, like an unset close.
                                If Not IsDBNull(rs14.Fields("mar_ci1").Value) AndAlso Format(DateTime.Parse(rs14.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rs14.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Same three-way test as day 1. Example: opening 09:00, no delay,
                                ' close 17:00, now 09:30 gives a match because 09:00 is earlier
                                ' than 09:30.
                                If IsDBNull(rs14.Fields("mar_ap1").Value) OrElse Format(DateTime.Parse(rs14.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap_ult < hora_m9_hora Or hora_ci < hora_m9_hora Then
                                    ' Deferral to window 2 happens only when the first window's
                                    ' close has passed, not when only the opening is late.
                                    If rs14.Fields("activo2").Value.ToString = "True" AndAlso hora_ci < hora_m9_hora Then
                                        Exit Try
                                    Else
                                        flag_apert = True
                                        ' Returning here also skips the Close call at the end of
                                        ' the function; the Finally closes the recordset.
                                        Return flag_apert
                                    End If
                                End If
                            Catch ex12 As Exception
                                Err.Clear()
                                ' The log text carries "dia 2", so errors from this block can be
                                ' told apart from the other days.
                                errors_log(ex12.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 1 - dia 2 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If
                        ' Day 3 reads mie_ap1, mie_ci1 and ret_ape_mie with the same rules.
                        If dia = 3 Then
                            Try
                                If Not IsDBNull(rs14.Fields("mie_ap1").Value) AndAlso Format(DateTime.Parse(rs14.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    ' Opening time before any delay is applied.
                                    hora_ap_ult = Format(DateTime.Parse(rs14.Fields("mie_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs14.Fields("ret_ape_mie").Value) And rs14.Fields("ret_ape_mie").Value.ToString <> "" Then
                                        ' The delay text must parse as a time; a value that
                                        ' DateTime.Parse rejects throws and is handled by this
                                        ' day's Catch.
                                        If Format(DateTime.Parse(rs14.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap_ult = Format(DateTime.Parse(SumarHoras(rs14.Fields("mie_ap1").Value.ToString, rs14.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs14.Fields("mie_ci1").Value) AndAlso Format(DateTime.Parse(rs14.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Close time for window 1 on day 3.
                                    hora_ci = Format(DateTime.Parse(rs14.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example: opening 07:00 with a delay that SumarHoras turns into
                                ' 07:30, close 15:00; at 07:20 no part of the test holds and
                                ' window 2 is checked next.
                                If IsDBNull(rs14.Fields("mie_ap1").Value) OrElse Format(DateTime.Parse(rs14.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap_ult < hora_m9_hora Or hora_ci < hora_m9_hora Then
                                    If rs14.Fields("activo2").Value.ToString = "True" AndAlso hora_ci < hora_m9_hora Then
                                        ' Leaves this day's Try so the activo2 section decides the
                                        ' result.
                                        Exit Try
                                    Else
                                        flag_apert = True
                                        Return flag_apert
                                    End If
                                End If
                            Catch ex13 As Exception
                                Err.Clear()
                                ' Logged and swallowed; the window 2 section still runs for day 3.
                                errors_log(ex13.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 1 - dia 3 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If
                        ' Day 4 reads jue_ap1, jue_ci1 and ret_ape_jue.
                        If dia = 4 Then
                            Try
                                If Not IsDBNull(rs14.Fields("jue_ap1").Value) AndAlso Format(DateTime.Parse(rs14.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    hora_ap_ult = Format(DateTime.Parse(rs14.Fields("jue_ap1").Value.ToString), "HH:mm:ss")

                                    ' Delay applies only when present and non-empty; a null leaves
                                    ' the stored opening in force.
                                    If Not IsDBNull(rs14.Fields("ret_ape_jue").Value) And rs14.Fields("ret_ape_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs14.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap_ult = Format(DateTime.Parse(SumarHoras(rs14.Fields("jue_ap1").Value.ToString, rs14.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                ' Close time for window 1 on day 4, kept only if set and not
                                ' midnight.
                                If Not IsDBNull(rs14.Fields("jue_ci1").Value) AndAlso Format(DateTime.Parse(rs14.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rs14.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Any one of the four conditions is enough to enter the branch.
                                If IsDBNull(rs14.Fields("jue_ap1").Value) OrElse Format(DateTime.Parse(rs14.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap_ult < hora_m9_hora Or hora_ci < hora_m9_hora Then
                                    ' activo2 is compared as text here, the same way as in the
                                    ' window 2 section below.
                                    If rs14.Fields("activo2").Value.ToString = "True" AndAlso hora_ci < hora_m9_hora Then
                                        Exit Try
                                    Else
                                        flag_apert = True
                                        Return flag_apert
                                    End If
                                End If
                            Catch ex14 As Exception
                                Err.Clear()
                                ' Context for day 4 errors in window 1.
                                errors_log(ex14.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 1 - dia 4 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If
                        ' Day 5 reads vie_ap1, vie_ci1 and ret_ape_vie.
                        If dia = 5 Then
                            Try
                                If Not IsDBNull(rs14.Fields("vie_ap1").Value) AndAlso Format(DateTime.Parse(rs14.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    hora_ap_ult = Format(DateTime.Parse(rs14.Fields("vie_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs14.Fields("ret_ape_vie").Value) And rs14.Fields("ret_ape_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs14.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Effective opening becomes the SumarHoras result
                                            ' reduced to HH:mm:ss.
                                            hora_ap_ult = Format(DateTime.Parse(SumarHoras(rs14.Fields("vie_ap1").Value.ToString, rs14.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                ' Close time for window 1 on day 5.
                                If Not IsDBNull(rs14.Fields("vie_ci1").Value) AndAlso Format(DateTime.Parse(rs14.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rs14.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example: close 12:00 and now 12:30 matches through the close
                                ' condition even if the opening is still in the future.
                                If IsDBNull(rs14.Fields("vie_ap1").Value) OrElse Format(DateTime.Parse(rs14.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap_ult < hora_m9_hora Or hora_ci < hora_m9_hora Then
                                    If rs14.Fields("activo2").Value.ToString = "True" AndAlso hora_ci < hora_m9_hora Then
                                        Exit Try
                                    Else
                                        ' No deferral applies, so this window's verdict is final.
                                        flag_apert = True
                                        Return flag_apert
                                    End If
                                End If
                            Catch ex15 As Exception
                                Err.Clear()
                                ' Context for day 5 errors in window 1.
                                errors_log(ex15.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 1 - dia 5 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If
                        ' Day 6 reads sab_ap1, sab_ci1 and ret_ape_sab.
                        If dia = 6 Then
                            Try
                                If Not IsDBNull(rs14.Fields("sab_ap1").Value) AndAlso Format(DateTime.Parse(rs14.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    hora_ap_ult = Format(DateTime.Parse(rs14.Fields("sab_ap1").Value.ToString), "HH:mm:ss")

                                    ' Same presence check on the day's delay as the other days.
                                    If Not IsDBNull(rs14.Fields("ret_ape_sab").Value) And rs14.Fields("ret_ape_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs14.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap_ult = Format(DateTime.Parse(SumarHoras(rs14.Fields("sab_ap1").Value.ToString, rs14.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                ' Close time for window 1 on day 6.
                                If Not IsDBNull(rs14.Fields("sab_ci1").Value) AndAlso Format(DateTime.Parse(rs14.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rs14.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Flags a missing or midnight opening as overdue regardless of the
                                ' current time.
                                If IsDBNull(rs14.Fields("sab_ap1").Value) OrElse Format(DateTime.Parse(rs14.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap_ult < hora_m9_hora Or hora_ci < hora_m9_hora Then
                                    If rs14.Fields("activo2").Value.ToString = "True" AndAlso hora_ci < hora_m9_hora Then
                                        Exit Try
                                    Else
                                        ' True is returned at once; the window 2 section is not
                                        ' consulted.
                                        flag_apert = True
                                        Return flag_apert
                                    End If
                                End If
                            Catch ex16 As Exception
                                Err.Clear()
                                ' Context for day 6 errors in window 1.
                                errors_log(ex16.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 1 - dia 6 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If
                        ' Day 7 reads dom_ap1, dom_ci1 and ret_ape_dom.
                        If dia = 7 Then
                            Try
                                If Not IsDBNull(rs14.Fields("dom_ap1").Value) AndAlso Format(DateTime.Parse(rs14.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    hora_ap_ult = Format(DateTime.Parse(rs14.Fields("dom_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs14.Fields("ret_ape_dom").Value) And rs14.Fields("ret_ape_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs14.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Delay-adjusted opening for day 7.
                                            hora_ap_ult = Format(DateTime.Parse(SumarHoras(rs14.Fields("dom_ap1").Value.ToString, rs14.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                ' Close time for window 1 on day 7.
                                If Not IsDBNull(rs14.Fields("dom_ci1").Value) AndAlso Format(DateTime.Parse(rs14.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rs14.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Same decision as the other days, applied to the day 7 values.
                                If IsDBNull(rs14.Fields("dom_ap1").Value) OrElse Format(DateTime.Parse(rs14.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap_ult < hora_m9_hora Or hora_ci < hora_m9_hora Then
                                    If rs14.Fields("activo2").Value.ToString = "True" AndAlso hora_ci < hora_m9_hora Then
                                        ' Hands the decision to the window 2 section.
                                        Exit Try
                                    Else
                                        flag_apert = True
                                        Return flag_apert
                                    End If
                                End If
                            Catch ex17 As Exception
                                Err.Clear()
                                ' Context for day 7 errors in window 1.
                                errors_log(ex17.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 1 - dia 7 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If
                    End If
                End If

                ' Reached when window 1 is inactive or null, did not match, raised an error, or
                ' deferred through Exit Try; hora_ap_ult and hora_ci still hold any values window
                ' 1 set.
                If Not IsDBNull(rs14.Fields("activo2").Value) Then
                    ' Window 2 runs only when activo2's text equals "True".
                    If rs14.Fields("activo2").Value.ToString = "True" Then
                        ' Day 1 of window 2 uses lun_ap2 and lun_ci2 with the same delay column
                        ' ret_ape_lun as window 1.
                        If dia = 1 Then
                            Try
                                ' Opening for window 2; null or midnight leaves hora_ap_ult as
                                ' window 1 left it, though the test below still flags that case.
                                If Not IsDBNull(rs14.Fields("lun_ap2").Value) AndAlso Format(DateTime.Parse(rs14.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    ' Second window's opening before any delay.
                                    hora_ap_ult = Format(DateTime.Parse(rs14.Fields("lun_ap2").Value.ToString), "HH:mm:ss")

                                    ' The delay is shared with window 1 on the same day, so both
                                    ' openings get the same allowance.
                                    If Not IsDBNull(rs14.Fields("ret_ape_lun").Value) And rs14.Fields("ret_ape_lun").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs14.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Example: lun_ap2 14:00 with a delay that SumarHoras
                                            ' turns into 14:10 makes the opening count as passed
                                            ' only after 14:10.
                                            hora_ap_ult = Format(DateTime.Parse(SumarHoras(rs14.Fields("lun_ap2").Value.ToString, rs14.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                ' When lun_ci2 is null or midnight, hora_ci keeps window 1's close
                                ' for the test below.
                                If Not IsDBNull(rs14.Fields("lun_ci2").Value) AndAlso Format(DateTime.Parse(rs14.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rs14.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Unlike window 1, a match here always returns True, since no
                                ' later window exists to defer to.
                                If IsDBNull(rs14.Fields("lun_ap2").Value) OrElse Format(DateTime.Parse(rs14.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap_ult < hora_m9_hora Or hora_ci < hora_m9_hora Then
                                    flag_apert = True
                                    Return flag_apert
                                End If
                            Catch ex11 As Exception
                                Err.Clear()
                                ' The context names "activo 2" to separate these entries from
                                ' window 1 errors on the same day.
                                errors_log(ex11.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 2 - dia 1 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If
                        ' Day 2 of window 2 reads mar_ap2 and mar_ci2.
                        If dia = 2 Then
                            Try
                                If Not IsDBNull(rs14.Fields("mar_ap2").Value) AndAlso Format(DateTime.Parse(rs14.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    hora_ap_ult = Format(DateTime.Parse(rs14.Fields("mar_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs14.Fields("ret_ape_mar").Value) And rs14.Fields("ret_ape_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs14.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Effective opening for window 2 on day 2.
                                            hora_ap_ult = Format(DateTime.Parse(SumarHoras(rs14.Fields("mar_ap2").Value.ToString, rs14.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs14.Fields("mar_ci2").Value) AndAlso Format(DateTime.Parse(rs14.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rs14.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example: mar_ap2 15:00, mar_ci2 20:00, now 14:00 matches nothing
                                ' and execution falls through to the end, returning False.
                                If IsDBNull(rs14.Fields("mar_ap2").Value) OrElse Format(DateTime.Parse(rs14.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap_ult < hora_m9_hora Or hora_ci < hora_m9_hora Then
                                    flag_apert = True
                                    Return flag_apert
                                End If
                            Catch ex12 As Exception
                                Err.Clear()
                                ' Context for day 2 errors in window 2.
                                errors_log(ex12.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 2 - dia 2 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If
                        ' Day 3 of window 2 reads mie_ap2 and mie_ci2.
                        If dia = 3 Then
                            Try
                                If Not IsDBNull(rs14.Fields("mie_ap2").Value) AndAlso Format(DateTime.Parse(rs14.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    hora_ap_ult = Format(DateTime.Parse(rs14.Fields("mie_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs14.Fields("ret_ape_mie").Value) And rs14.Fields("ret_ape_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs14.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap_ult = Format(DateTime.Parse(SumarHoras(rs14.Fields("mie_ap2").Value.ToString, rs14.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                ' Close time for window 2 on day 3.
                                If Not IsDBNull(rs14.Fields("mie_ci2").Value) AndAlso Format(DateTime.Parse(rs14.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rs14.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Any one of the conditions returns True immediately.
                                If IsDBNull(rs14.Fields("mie_ap2").Value) OrElse Format(DateTime.Parse(rs14.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap_ult < hora_m9_hora Or hora_ci < hora_m9_hora Then
                                    flag_apert = True
                                    Return flag_apert
                                End If
                            Catch ex13 As Exception
                                Err.Clear()
                                ' Context for day 3 errors in window 2.
                                errors_log(ex13.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 2 - dia 3 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If
                        ' Day 4 of window 2 reads jue_ap2 and jue_ci2.
                        If dia = 4 Then
                            Try
                                If Not IsDBNull(rs14.Fields("jue_ap2").Value) AndAlso Format(DateTime.Parse(rs14.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    hora_ap_ult = Format(DateTime.Parse(rs14.Fields("jue_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs14.Fields("ret_ape_jue").Value) And rs14.Fields("ret_ape_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs14.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Delay-adjusted opening for window 2 on day 4.
                                            hora_ap_ult = Format(DateTime.Parse(SumarHoras(rs14.Fields("jue_ap2").Value.ToString, rs14.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs14.Fields("jue_ci2").Value) AndAlso Format(DateTime.Parse(rs14.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rs14.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Same test as the other window 2 days, applied to the day 4
                                ' values.
                                If IsDBNull(rs14.Fields("jue_ap2").Value) OrElse Format(DateTime.Parse(rs14.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap_ult < hora_m9_hora Or hora_ci < hora_m9_hora Then
                                    flag_apert = True
                                    Return flag_apert
                                End If
                            Catch ex14 As Exception
                                Err.Clear()
                                ' Context for day 4 errors in window 2; after it the function
                                ' reaches its normal end and returns False.
                                errors_log(ex14.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 2 - dia 4 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If
                        ' Day 5 of window 2 reads vie_ap2 and vie_ci2.
                        If dia = 5 Then
                            Try
                                If Not IsDBNull(rs14.Fields("vie_ap2").Value) AndAlso Format(DateTime.Parse(rs14.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    hora_ap_ult = Format(DateTime.Parse(rs14.Fields("vie_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs14.Fields("ret_ape_vie").Value) And rs14.Fields("ret_ape_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs14.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Delay-adjusted opening for window 2 on day 5.
                                            hora_ap_ult = Format(DateTime.Parse(SumarHoras(rs14.Fields("vie_ap2").Value.ToString, rs14.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs14.Fields("vie_ci2").Value) AndAlso Format(DateTime.Parse(rs14.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rs14.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Same test, applied to the day 5 values.
                                If IsDBNull(rs14.Fields("vie_ap2").Value) OrElse Format(DateTime.Parse(rs14.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap_ult < hora_m9_hora Or hora_ci < hora_m9_hora Then
                                    flag_apert = True
                                    Return flag_apert
                                End If
                            Catch ex15 As Exception
                                Err.Clear()
                                ' Context for day 5 errors in window 2.
                                errors_log(ex15.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 2 - dia 5 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If
                        ' Day 6 of window 2 reads sab_ap2 and sab_ci2.
                        If dia = 6 Then
                            Try
                                If Not IsDBNull(rs14.Fields("sab_ap2").Value) AndAlso Format(DateTime.Parse(rs14.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    hora_ap_ult = Format(DateTime.Parse(rs14.Fields("sab_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs14.Fields("ret_ape_sab").Value) And rs14.Fields("ret_ape_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs14.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Delay-adjusted opening for window 2 on day 6.
                                            hora_ap_ult = Format(DateTime.Parse(SumarHoras(rs14.Fields("sab_ap2").Value.ToString, rs14.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs14.Fields("sab_ci2").Value) AndAlso Format(DateTime.Parse(rs14.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rs14.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Same test, applied to the day 6 values.
                                If IsDBNull(rs14.Fields("sab_ap2").Value) OrElse Format(DateTime.Parse(rs14.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap_ult < hora_m9_hora Or hora_ci < hora_m9_hora Then
                                    flag_apert = True
                                    Return flag_apert
                                End If
                            Catch ex16 As Exception
                                Err.Clear()
                                ' Context for day 6 errors in window 2.
                                errors_log(ex16.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 2 - dia 6 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If
                        ' Day 7 of window 2 reads dom_ap2 and dom_ci2.
                        If dia = 7 Then
                            Try
                                If Not IsDBNull(rs14.Fields("dom_ap2").Value) AndAlso Format(DateTime.Parse(rs14.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    hora_ap_ult = Format(DateTime.Parse(rs14.Fields("dom_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs14.Fields("ret_ape_dom").Value) And rs14.Fields("ret_ape_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs14.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Delay-adjusted opening for window 2 on day 7.
                                            hora_ap_ult = Format(DateTime.Parse(SumarHoras(rs14.Fields("dom_ap2").Value.ToString, rs14.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rs14.Fields("dom_ci2").Value) AndAlso Format(DateTime.Parse(rs14.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(DateTime.Parse(rs14.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Same test, applied to the day 7 values.
                                If IsDBNull(rs14.Fields("dom_ap2").Value) OrElse Format(DateTime.Parse(rs14.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ap_ult < hora_m9_hora Or hora_ci < hora_m9_hora Then
                                    flag_apert = True
                                    Return flag_apert
                                End If
                            Catch ex17 As Exception
                                Err.Clear()
                                ' Context for day 7 errors in window 2.
                                errors_log(ex17.Message, "Servicio Eventos - Module2.9 - pasada_apert - activo 2 - dia 7 - " & cuenta_m9 & " num_part: " & num_part_m9)
                            End Try
                        End If
                    End If
                End If
            End If
            ' Normal end: no window matched, or a window's errors were logged, so the recordset is
            ' closed before False is returned.
            rs14.Close()
            ' Every path that gets here yields False, including one where a per-day block was
            ' skipped because of an error.
            flag_apert = False
        Catch ex As Exception
            ' Covers failures outside the per-day Try blocks, such as the query failing to open or
            ' a field name missing from the row.
            Err.Clear()
            If Not rs14 Is Nothing Then
                ' Closes only when the recordset is open (State greater than 0), since the failure
                ' may have happened before Open succeeded.
                If rs14.State > 0 Then
                    rs14.Filter = ""
                    rs14.Close()
                End If
                ' Drops the reference once cleanup is done.
                rs14 = Nothing
            End If
            ' This entry has no account or partition in its context, unlike the per-day entries.
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_apert")
        Finally
            If Not rs14 Is Nothing AndAlso rs14.State > 0 Then rs14.Close()
        End Try
        ' Returns False after the outer handler or the normal end; True results always leave
        ' earlier through their own Return.
        Return flag_apert
    End Function

End Module
