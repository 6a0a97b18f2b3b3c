Imports System.Data.SqlClient
Imports System.Math
Imports ADODB

Partial Module Module2_9
    ''' <summary>
    ''' Decides, for one account and partition, whether the current local time of day falls outside
    ''' the opening windows stored in the first matching horario row for today's weekday. Window 1
    ''' is tested when activo1 is "True", then window 2 when activo2 is "True". Each window's
    ''' opening time can be replaced by the result of RestarHoras on that opening and the day's
    ''' ret_ing_ tolerance. A failing test closes the recordset and jumps to final with True;
    ''' getting through every test returns False. Errors inside a day block are logged through
    ''' errors_log and evaluation goes on, so such an error never yields True by itself.
    ''' </summary>
    Private Function fuera_apert(cuenta_m9 As String, num_part_m9 As String) As Boolean
        ' Declared outside the Try so that both the normal cleanup and the outer Catch can close
        ' it; it stays Nothing until the Recordset is created below, which is why every cleanup
        ' checks for Nothing first.
        Dim rs As Recordset
        Try
            ' Starts as False so that any path reaching the end of the function without a GoTo
            ' final reports the time as inside the schedule.
            fuera_apert = False

            ' With Monday as the first day, Weekday returns 1 for Monday through 7 for Sunday.
            ' This value alone picks which column prefix (lun_, mar_, mie_, jue_, vie_, sab_,
            ' dom_) the day blocks read; on a Sunday it is 7, so only the dom_ blocks run.
            Dim ayu_dia_semana As Integer = Weekday(Now, FirstDayOfWeek.Monday)
            Dim hora_a_compara1, hora_actual As Date
            ' Takes the current instant, which is converted to UTC and back to local time before
            ' only its clock part is kept.
            hora_a_compara1 = Now
            hora_a_compara1 = hora_a_compara1.ToUniversalTime
            ' The "HH:mm:ss" text is converted implicitly to Date. A time-only string becomes that
            ' time on January 1 of year 1, the same date DateTime.MinValue has, so hora_actual
            ' carries only the time of day. The schedule values below are converted the same way,
            ' so comparisons ignore calendar dates: 14:05:30 today compares against 13:00:00 as a
            ' plain clock time.
            hora_actual = Format(hora_a_compara1.ToLocalTime, "HH:mm:ss")
            rs = New Recordset
            ' Single quotes in both keys are doubled so they stay inside the SQL string literals.
            ' The query runs on the module-level connection dbs with a read-only cursor, and only
            ' the current (first) row is read; no MoveNext is ever called.
            rs.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m9, "'", "''") & "' and num_part = '" & Replace(num_part_m9, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' When no row matches, every check is skipped and the function falls through to return
            ' False, so a partition without a schedule is never reported as outside its hours.
            If Not (rs.EOF) Then
                ' Catches failures outside the individual day blocks, such as reading activo1 or
                ' activo2, and sends them to the event log instead of errors_log.
                Try
                    ' Both variables are shared by both windows and all days. Assigning Nothing
                    ' makes them DateTime.MinValue, which is midnight on the base date. An unset
                    ' opening is therefore never later than now and never triggers the "before
                    ' opening" test. An unset closing is earlier than every time except exactly
                    ' 00:00:00, so it triggers the "after closing" test: with ci1 unset and now
                    ' 09:00, Compare(ci1, now) is negative.
                    Dim ap1, ci1 As DateTime
                    ap1 = Nothing
                    ci1 = Nothing
                    Dim dentro1 As Boolean = False
                    ' Window 1 is only considered when activo1 is non-null and its text is exactly
                    ' "True", which is what a Boolean column gives through ToString. A DBNull,
                    ' "False" or any other text skips window 1, and evaluation moves on to window
                    ' 2.
                    If Not (IsDBNull(rs.Fields("activo1").Value)) Then
                        If rs.Fields("activo1").Value.ToString = "True" Then
                            ' Value 1 (Monday) selects the lun_ columns. Each day block is
                            ' independent; only the block matching ayu_dia_semana runs.
                            If ayu_dia_semana = 1 Then
                                ' A per-day Try means a malformed time in one column is logged and
                                ' evaluation continues to window 2 instead of aborting the whole
                                ' function.
                                Try
                                    If Not (IsDBNull(rs.Fields("lun_ap1").Value)) Then
                                        ' A stored 00:00:00 is treated as "no opening time" and
                                        ' leaves ap1 at MinValue. Comparing the "HH:mm:ss" texts
                                        ' ignores any date part the stored value carries.
                                        If Not (Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' The tolerance column is also ignored when it is DBNull or
                                    ' 00:00:00.
                                    If Not (IsDBNull(rs.Fields("ret_ing_lun").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ' A non-midnight tolerance overwrites ap1 with the
                                            ' parsed result of RestarHoras on the raw opening text
                                            ' and the tolerance text. Because this runs after the
                                            ' plain assignment, the tolerance-based value governs
                                            ' the lower bound whenever both columns are set.
                                            ap1 = Format(DateTime.Parse(RestarHoras(rs.Fields("lun_ap1").Value.ToString, rs.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("lun_ci1").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("lun_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ' The same midnight rule applies: a 00:00:00 closing
                                            ' leaves ci1 at MinValue, which makes every later time
                                            ' count as after closing.
                                            ci1 = Format(DateTime.Parse(rs.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' This is the outside-window-1 test: the opening is null or
                                    ' midnight, or the (tolerance-adjusted) opening is later than
                                    ' now, or the closing is earlier than now. Both comparisons
                                    ' are strict, so exactly the opening or closing second counts
                                    ' as inside. Example: with ap1 08:00 and ci1 13:00, 07:30
                                    ' fails the first comparison and 15:00 fails the second, while
                                    ' 10:00 passes both and skips this block.
                                    If IsDBNull(rs.Fields("lun_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or DateTime.Compare(ap1, hora_actual) > 0 Or DateTime.Compare(ci1, hora_actual) < 0 Then
                                        If Not (IsDBNull(rs.Fields("activo2").Value)) Then
                                            ' The empty Then branch is deliberate. When window 2
                                            ' is active and now is after window 1's close, the
                                            ' decision is deferred to the window-2 block below.
                                            ' Example: ci1 13:00, now 15:00, activo2 "True" means
                                            ' control falls through. Before the opening, or with
                                            ' window 2 inactive, the Else returns True at once.
                                            If rs.Fields("activo2").Value.ToString = "True" And DateTime.Compare(ci1, hora_actual) < 0 Then
                                            Else
                                                ' The recordset is closed and released here because
                                                ' GoTo final jumps past the common cleanup at the
                                                ' end of the outer Try.
                                                rs.Close()
                                                rs = Nothing
                                                fuera_apert = True
                                                GoTo final
                                            End If
                                        Else
                                            ' A DBNull activo2 is treated as no second window, so
                                            ' being outside window 1 is final and the result is
                                            ' True.
                                            rs.Close()
                                            rs = Nothing
                                            fuera_apert = True
                                            GoTo final
                                        End If
                                    Else
                                        dentro1 = True
                                    End If
                                Catch ex As Exception
                                    ' Err.Clear resets the Visual Basic Err object. The log text
                                    ' names window 1, the day number, the account and the
                                    ' partition, so a bad column can be traced to its row.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If

                            ' Value 2 (Tuesday) runs the same steps as Monday on the mar_ columns,
                            ' including the mar_ tolerance and the deferral to window 2 after
                            ' closing.
                            If ayu_dia_semana = 2 Then
                                Try
                                    If Not (IsDBNull(rs.Fields("mar_ap1").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("ret_ing_mar").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ' The raw mar_ap1 text is passed to RestarHoras, not
                                            ' ap1, so the adjustment starts from the stored value
                                            ' rather than from any earlier assignment.
                                            ap1 = Format(DateTime.Parse(RestarHoras(rs.Fields("mar_ap1").Value.ToString, rs.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("mar_ci1").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("mar_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ci1 = Format(DateTime.Parse(rs.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Example for Tuesday: mar_ap1 09:00, mar_ci1 18:00 and now
                                    ' 18:30 gives Compare(ci1, now) negative, so the activo2 check
                                    ' below decides between deferring and returning True.
                                    If IsDBNull(rs.Fields("mar_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or DateTime.Compare(ap1, hora_actual) > 0 Or DateTime.Compare(ci1, hora_actual) < 0 Then
                                        If Not (IsDBNull(rs.Fields("activo2").Value)) Then
                                            If rs.Fields("activo2").Value.ToString = "True" And DateTime.Compare(ci1, hora_actual) < 0 Then
                                            Else
                                                rs.Close()
                                                rs = Nothing
                                                fuera_apert = True
                                                GoTo final
                                            End If
                                        Else
                                            rs.Close()
                                            rs = Nothing
                                            fuera_apert = True
                                            GoTo final
                                        End If
                                    Else
                                        dentro1 = True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The message carries "dia 2", matching ayu_dia_semana, so log
                                    ' entries show which weekday's columns failed.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If

                            ' Value 3 (Wednesday) reads the mie_ columns.
                            If ayu_dia_semana = 3 Then
                                Try
                                    If Not (IsDBNull(rs.Fields("mie_ap1").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("ret_ing_mie").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(rs.Fields("mie_ap1").Value.ToString, rs.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("mie_ci1").Value)) Then
                                        ' Unlike the other days, the raw text of mie_ci1 is
                                        ' compared with "00:00:00" without parsing. Only a value
                                        ' whose text is exactly that is treated as unset; any
                                        ' other rendering of midnight is parsed and assigned to
                                        ' ci1.
                                        If Not (rs.Fields("mie_ci1").Value.ToString = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ci1 = Format(DateTime.Parse(rs.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The same three-way test as the other days. A Wednesday with
                                    ' mie_ap1 null counts as outside window 1 whatever the time.
                                    If IsDBNull(rs.Fields("mie_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or DateTime.Compare(ap1, hora_actual) > 0 Or DateTime.Compare(ci1, hora_actual) < 0 Then
                                        If Not (IsDBNull(rs.Fields("activo2").Value)) Then
                                            If rs.Fields("activo2").Value.ToString = "True" And DateTime.Compare(ci1, hora_actual) < 0 Then
                                            Else
                                                rs.Close()
                                                rs = Nothing
                                                fuera_apert = True
                                                GoTo final
                                            End If
                                        Else
                                            rs.Close()
                                            rs = Nothing
                                            fuera_apert = True
                                            GoTo final
                                        End If
                                    Else
                                        dentro1 = True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Errors are logged as "dia 3", and control continues to the
                                    ' window-2 checks.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If


                            ' Value 4 (Thursday) reads the jue_ columns. Its tolerance ret_ing_jue
                            ' is shared with the window-2 block for the same day.
                            If ayu_dia_semana = 4 Then
                                Try
                                    If Not (IsDBNull(rs.Fields("jue_ap1").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("ret_ing_jue").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(rs.Fields("jue_ap1").Value.ToString, rs.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("jue_ci1").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("jue_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ci1 = Format(DateTime.Parse(rs.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Example: jue_ap1 07:00 with a tolerance that makes
                                    ' RestarHoras yield 06:45, jue_ci1 12:00 and now 06:50.
                                    ' Compare(06:45, 06:50) is negative and 12:00 is later, so the
                                    ' time is inside and this block is skipped.
                                    If IsDBNull(rs.Fields("jue_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or DateTime.Compare(ap1, hora_actual) > 0 Or DateTime.Compare(ci1, hora_actual) < 0 Then
                                        If Not (IsDBNull(rs.Fields("activo2").Value)) Then
                                            If rs.Fields("activo2").Value.ToString = "True" And DateTime.Compare(ci1, hora_actual) < 0 Then
                                            Else
                                                rs.Close()
                                                rs = Nothing
                                                fuera_apert = True
                                                GoTo final
                                            End If
                                        Else
                                            rs.Close()
                                            rs = Nothing
                                            fuera_apert = True
                                            GoTo final
                                        End If
                                    Else
                                        dentro1 = True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Logged with "dia 4"; evaluation continues.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If


                            ' Value 5 (Friday) reads the vie_ columns with the same steps.
                            If ayu_dia_semana = 5 Then
                                Try
                                    If Not (IsDBNull(rs.Fields("vie_ap1").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("ret_ing_vie").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(rs.Fields("vie_ap1").Value.ToString, rs.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("vie_ci1").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("vie_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ci1 = Format(DateTime.Parse(rs.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' A Friday closing stored as 00:00:00 leaves ci1 at MinValue.
                                    ' The last operand is then true for every time after midnight,
                                    ' so the partition counts as after closing all day unless
                                    ' window 2 takes over.
                                    If IsDBNull(rs.Fields("vie_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or DateTime.Compare(ap1, hora_actual) > 0 Or DateTime.Compare(ci1, hora_actual) < 0 Then
                                        If Not (IsDBNull(rs.Fields("activo2").Value)) Then
                                            If rs.Fields("activo2").Value.ToString = "True" And DateTime.Compare(ci1, hora_actual) < 0 Then
                                            Else
                                                rs.Close()
                                                rs = Nothing
                                                fuera_apert = True
                                                GoTo final
                                            End If
                                        Else
                                            rs.Close()
                                            rs = Nothing
                                            fuera_apert = True
                                            GoTo final
                                        End If
                                    Else
                                        dentro1 = True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Logged with "dia 5"; evaluation continues.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If

                            ' Value 6 (Saturday) reads the sab_ columns.
                            If ayu_dia_semana = 6 Then
                                Try
                                    If Not (IsDBNull(rs.Fields("sab_ap1").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("ret_ing_sab").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(rs.Fields("sab_ap1").Value.ToString, rs.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("sab_ci1").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("sab_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ci1 = Format(DateTime.Parse(rs.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' With sab_ap1 10:00, sab_ci1 14:00 and now 09:59:59, the
                                    ' opening is later than now, so this is outside. Because that
                                    ' is not after closing, the activo2 check returns True even
                                    ' when window 2 is active.
                                    If IsDBNull(rs.Fields("sab_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or DateTime.Compare(ap1, hora_actual) > 0 Or DateTime.Compare(ci1, hora_actual) < 0 Then
                                        If Not (IsDBNull(rs.Fields("activo2").Value)) Then
                                            If rs.Fields("activo2").Value.ToString = "True" And DateTime.Compare(ci1, hora_actual) < 0 Then
                                            Else
                                                rs.Close()
                                                rs = Nothing
                                                fuera_apert = True
                                                GoTo final
                                            End If
                                        Else
                                            rs.Close()
                                            rs = Nothing
                                            fuera_apert = True
                                            GoTo final
                                        End If
                                    Else
                                        dentro1 = True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Logged with "dia 6"; evaluation continues.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If

                            ' Value 7 (Sunday) reads the dom_ columns, the last possible value of
                            ' ayu_dia_semana.
                            If ayu_dia_semana = 7 Then
                                Try
                                    If Not (IsDBNull(rs.Fields("dom_ap1").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("ret_ing_dom").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(rs.Fields("dom_ap1").Value.ToString, rs.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("dom_ci1").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("dom_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ci1 = Format(DateTime.Parse(rs.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Same test as the other days. A null dom_ap1 alone is enough
                                    ' to mark Sunday outside window 1.
                                    If IsDBNull(rs.Fields("dom_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or DateTime.Compare(ap1, hora_actual) > 0 Or DateTime.Compare(ci1, hora_actual) < 0 Then
                                        If Not (IsDBNull(rs.Fields("activo2").Value)) Then
                                            If rs.Fields("activo2").Value.ToString = "True" And DateTime.Compare(ci1, hora_actual) < 0 Then
                                            Else
                                                rs.Close()
                                                rs = Nothing
                                                fuera_apert = True
                                                GoTo final
                                            End If
                                        Else
                                            rs.Close()
                                            rs = Nothing
                                            fuera_apert = True
                                            GoTo final
                                        End If
                                    Else
                                        dentro1 = True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Logged with "dia 7"; after this the window-2 block runs.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If
                        End If
                    End If
                    ' A time inside today's window 1 is inside the schedule; window 2 is not
                    ' checked.
                    If dentro1 Then
                        rs.Close()
                        rs = Nothing
                        Exit Function
                    End If
                    ' The window-2 block runs whenever activo2 is "True", as long as no earlier
                    ' jump to final or exit happened. A DBNull or non-"True" activo2 skips it,
                    ' and the function ends with False.
                    If Not (IsDBNull(rs.Fields("activo2").Value)) Then
                        If rs.Fields("activo2").Value.ToString = "True" Then
                            ' Window 2 reuses ap1 and ci1. A null or midnight lun_ci2 therefore
                            ' leaves whatever closing window 1 stored, or MinValue if window 1
                            ' never set one.
                            If ayu_dia_semana = 1 Then
                                Try
                                    If Not (IsDBNull(rs.Fields("lun_ap2").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ' Window 2's opening is written into ap1, replacing
                                            ' window 1's value for the comparisons below.
                                            ap1 = Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' The same per-day tolerance ret_ing_lun used for window 1 is
                                    ' applied to the window-2 opening, so one tolerance value
                                    ' governs both openings of a day.
                                    If Not (IsDBNull(rs.Fields("ret_ing_lun").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(rs.Fields("lun_ap2").Value.ToString, rs.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("lun_ci2").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("lun_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ci1 = Format(DateTime.Parse(rs.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Here any failure returns True directly, because no further
                                    ' window exists to defer to. Example: lun_ap2 16:00, lun_ci2
                                    ' 20:00 and now 21:00 gives True; now 17:00 passes, and the
                                    ' function falls through to return False.
                                    If IsDBNull(rs.Fields("lun_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or DateTime.Compare(ap1, hora_actual) > 0 Or DateTime.Compare(ci1, hora_actual) < 0 Then
                                        rs.Close()
                                        rs = Nothing
                                        fuera_apert = True
                                        GoTo final
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The message is tagged "activo 2" so window-2 failures are
                                    ' told apart from window-1 failures for the same day.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If

                            ' Value 2 (Tuesday) reads mar_ap2 and mar_ci2 with the shared mar_
                            ' tolerance.
                            If ayu_dia_semana = 2 Then
                                Try
                                    If Not (IsDBNull(rs.Fields("mar_ap2").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("ret_ing_mar").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(rs.Fields("mar_ap2").Value.ToString, rs.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("mar_ci2").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("mar_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ci1 = Format(DateTime.Parse(rs.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' A Tuesday with mar_ap2 stored as 00:00:00 is outside window
                                    ' 2 at every time, so the result is True whenever this block
                                    ' is reached.
                                    If IsDBNull(rs.Fields("mar_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or DateTime.Compare(ap1, hora_actual) > 0 Or DateTime.Compare(ci1, hora_actual) < 0 Then
                                        rs.Close()
                                        rs = Nothing
                                        fuera_apert = True
                                        GoTo final
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If

                            ' Value 3 (Wednesday) reads mie_ap2 and mie_ci2. Unlike window 1's
                            ' mie_ci1, the closing here is parsed before the midnight comparison.
                            If ayu_dia_semana = 3 Then
                                Try
                                    If Not (IsDBNull(rs.Fields("mie_ap2").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("ret_ing_mie").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(rs.Fields("mie_ap2").Value.ToString, rs.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("mie_ci2").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("mie_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ci1 = Format(DateTime.Parse(rs.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Same final test as the other days; passing it lets control
                                    ' reach the common cleanup.
                                    If IsDBNull(rs.Fields("mie_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or DateTime.Compare(ap1, hora_actual) > 0 Or DateTime.Compare(ci1, hora_actual) < 0 Then
                                        rs.Close()
                                        rs = Nothing
                                        fuera_apert = True
                                        GoTo final
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If

                            ' Value 4 (Thursday) reads jue_ap2 and jue_ci2.
                            If ayu_dia_semana = 4 Then
                                Try
                                    If Not (IsDBNull(rs.Fields("jue_ap2").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("ret_ing_jue").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(rs.Fields("jue_ap2").Value.ToString, rs.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("jue_ci2").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("jue_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ci1 = Format(DateTime.Parse(rs.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Example: jue_ap2 15:00, jue_ci2 19:00 and now 14:00 gives
                                    ' Compare(15:00, 14:00) positive, so the result is True.
                                    If IsDBNull(rs.Fields("jue_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or DateTime.Compare(ap1, hora_actual) > 0 Or DateTime.Compare(ci1, hora_actual) < 0 Then
                                        rs.Close()
                                        rs = Nothing
                                        fuera_apert = True
                                        GoTo final
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If

                            ' Value 5 (Friday) reads vie_ap2 and vie_ci2.
                            If ayu_dia_semana = 5 Then
                                Try
                                    If Not (IsDBNull(rs.Fields("vie_ap2").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("ret_ing_vie").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(rs.Fields("vie_ap2").Value.ToString, rs.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("vie_ci2").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("vie_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ci1 = Format(DateTime.Parse(rs.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' If vie_ci2 is null, ci1 still holds vie_ci1 from window 1
                                    ' (or MinValue), and that value is what the closing comparison
                                    ' uses.
                                    If IsDBNull(rs.Fields("vie_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or DateTime.Compare(ap1, hora_actual) > 0 Or DateTime.Compare(ci1, hora_actual) < 0 Then
                                        rs.Close()
                                        rs = Nothing
                                        fuera_apert = True
                                        GoTo final
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If

                            ' Value 6 (Saturday) reads sab_ap2 and sab_ci2.
                            If ayu_dia_semana = 6 Then
                                Try
                                    If Not (IsDBNull(rs.Fields("sab_ap2").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("ret_ing_sab").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(rs.Fields("sab_ap2").Value.ToString, rs.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("sab_ci2").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("sab_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ci1 = Format(DateTime.Parse(rs.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' A time equal to the adjusted opening or to the closing is
                                    ' inside, because both comparisons are strict.
                                    If IsDBNull(rs.Fields("sab_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or DateTime.Compare(ap1, hora_actual) > 0 Or DateTime.Compare(ci1, hora_actual) < 0 Then
                                        rs.Close()
                                        rs = Nothing
                                        fuera_apert = True
                                        GoTo final
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If

                            ' Value 7 (Sunday) reads dom_ap2 and dom_ci2, the last window check
                            ' before cleanup.
                            If ayu_dia_semana = 7 Then
                                Try
                                    If Not (IsDBNull(rs.Fields("dom_ap2").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("ret_ing_dom").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ap1 = Format(DateTime.Parse(RestarHoras(rs.Fields("dom_ap2").Value.ToString, rs.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rs.Fields("dom_ci2").Value)) Then
                                        If Not (Format(DateTime.Parse(rs.Fields("dom_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                            ci1 = Format(DateTime.Parse(rs.Fields("dom_ci2").Value.ToString), "HH:mm:ss")

                                        End If
                                    End If
                                    ' Passing this test on Sunday, or on any day, leads to the
                                    ' cleanup and a False result.
                                    If IsDBNull(rs.Fields("dom_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or DateTime.Compare(ap1, hora_actual) > 0 Or DateTime.Compare(ci1, hora_actual) < 0 Then
                                        rs.Close()
                                        rs = Nothing
                                        fuera_apert = True
                                        GoTo final
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If
                        End If
                    End If


                Catch ex As Exception
                    ' Reached for failures outside the per-day Try blocks. After logging, control
                    ' still goes through the cleanup below and returns False.
                    Err.Clear()
                    ' This path writes to eventlog_control rather than errors_log, so these
                    ' failures appear in the event log without the account and partition.
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " & ex.Message)
                End Try
            End If
            ' Common cleanup for every path that did not jump to final. An rs.State greater than 0
            ' means the recordset is open (adStateClosed is 0), so Close is only called on an open
            ' recordset.
            If (Not rs Is Nothing) Then
                If (rs.State > 0) Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            ' Set again explicitly: reaching this point means no test returned True, so the time
            ' is reported as inside.
            fuera_apert = False
        Catch ex As Exception
            ' Outer failures, such as the query failing to open, can leave rs as Nothing or
            ' closed, hence the same Nothing and State checks before closing.
            If (Not rs Is Nothing) Then
                If (rs.State > 0) Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            ' The message names only the function, not the account or partition, unlike the
            ' per-day logs.
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - fuera_apert")
            Err.Clear()
            ' Any failure at this level reports the time as inside the schedule, not outside.
            fuera_apert = False
        End Try
' The jump target for every True result. The recordset is already closed at each GoTo, and the
' function returns the True that was set just before the jump.
final:
    End Function
End Module
