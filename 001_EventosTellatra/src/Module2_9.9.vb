''' <summary>
''' Module2_9 holds only pasada_cierre; because the function is Private, it can be called only from
''' code inside this module.
''' </summary>
Module Module2_9

    ''' <summary>
    ''' Returns True only when an active schedule in the horario row for this account and partition
    ''' has a closing time for today that has already passed, with the day's closing delay added
    ''' when one is set. Every other outcome returns False: no row, no active schedule, a parse
    ''' failure or a query failure. Schedule 1 is checked first and can end the call early only with
    ''' True. Schedule 2, when it is active and today's block completes, gives the final answer
    ''' either way.
    ''' </summary>
    Private Function pasada_cierre(ByVal cuenta_m9 As String, ByVal num_part_m9 As String) As Boolean

        ' The recordset is created before the Try, so the outer handler can always reach it to
        ' close it, whichever statement failed.
        Dim rs_99 = New ADODB.Recordset
        ' hora_99 ends up holding only the current time of day. time_1 is the opening time, and
        ' time_2 the closing time with any delay added.
        Dim hora_99 As Date
        ' time_1 and time_2 are declared once for the whole call and are never reset. A field that
        ' is null or midnight therefore leaves whatever an earlier block stored, or Date's default
        ' value, whose time part is midnight.
        Dim time_1 As Date
        Dim time_2 As Date
        ' dia is the weekday number with Monday as 1 and Sunday as 7, because Weekday is called
        ' with FirstDayOfWeek.Monday. Each day block below matches exactly one of these values, so
        ' only one block per schedule does any work.
        Dim dia As Integer

        ' False is the starting answer. Only a completed comparison that finds the closing time
        ' behind the clock sets True.
        pasada_cierre = False
        Try
            'consulto si esta cerrada
            dia = Weekday(Now(), FirstDayOfWeek.Monday)
            ' Now is read again here, separately from the weekday call. It is converted to UTC and
            ' straight back to local time, so tmp_tim ends as local wall-clock time.
            Dim tmp_tim As Date = Now
            tmp_tim = tmp_tim.ToUniversalTime
            ' Formatting as HH:mm:ss and assigning the text to a Date keeps only the time of day;
            ' for example 2:05:30 PM becomes 14:05:30. Every schedule time below is built the same
            ' way from an HH:mm:ss string, so all comparisons in this function are comparisons of
            ' time of day.
            hora_99 = Format(tmp_tim.ToLocalTime, "HH:mm:ss")

            ' Reads the schedule row for this account and partition, with the connection in dbs
            ' passed as the active connection. Single quotes in either value are doubled so they
            ' stay inside the SQL string literals. The cursor is read-only, and only the first row
            ' returned is examined.
            rs_99.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m9, "'", "''") & "' and num_part = '" & Replace(num_part_m9, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' With no schedule row, control drops to the close at the end, and the call returns
            ' False.
            If Not rs_99.EOF Then
                ' activo1 switches schedule 1 on. A null value skips schedule 1 entirely, the same
                ' as an inactive one.
                If Not IsDBNull(rs_99.Fields("activo1").Value) Then
                    ' The value is tested through ToString, so only the text True, which is what a
                    ' Boolean True converts to, enables schedule 1. Any other value moves straight
                    ' on to schedule 2.
                    If rs_99.Fields("activo1").Value.ToString = "True" Then
                        ' Each weekday check sits in its own Try. A value for today that cannot be
                        ' parsed is logged, and the code carries on through the remaining blocks
                        ' and into schedule 2 instead of abandoning the whole call.
                        Try
                            ' Monday block for schedule 1: lun_ci1 is the closing time, lun_ap1
                            ' the opening time and ret_sal_lun the closing delay.
                            If dia = 1 Then
                                ' A closing time of exactly 00:00:00 counts as not configured. In
                                ' that case time_2 keeps its earlier value, and the comparison
                                ' below still runs with it.
                                If Not IsDBNull(rs_99.Fields("lun_ci1").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' time_2 first takes the bare closing time, so it is already
                                    ' usable when no delay applies.
                                    time_2 = Format(DateTime.Parse(rs_99.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                    ' The delay is applied only when it is present, not empty and
                                    ' not 00:00:00; any of these three leaves time_2 as the bare
                                    ' closing time.
                                    If Not IsDBNull(rs_99.Fields("ret_sal_lun").Value) And rs_99.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_99.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The closing and delay strings are passed to
                                            ' SumarHoras, and its result is parsed and cut back to
                                            ' HH:mm:ss. If the returned text cannot be parsed, the
                                            ' exception goes to the catch below, the Monday
                                            ' comparison is skipped, and the call moves on.
                                            time_2 = Format(DateTime.Parse(SumarHoras(rs_99.Fields("lun_ci1").Value.ToString, rs_99.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' An opening time of 00:00:00 also counts as not configured, which
                                ' leaves time_1 as it was.
                                If Not IsDBNull(rs_99.Fields("lun_ap1").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_1 = Format(DateTime.Parse(rs_99.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' An opening later than the closing means the schedule runs past
                                ' midnight, for example opening 22:00 and closing 06:00. The
                                ' partition is then open from the opening time until midnight and
                                ' again from midnight until the closing time.
                                If time_1 > time_2 Then
                                    Dim time_3 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' After opening and before midnight: with 22:00/06:00 and the
                                    ' clock at 23:10, 22:00 < 23:10 holds, so the answer for this
                                    ' schedule is False.
                                    If hora_99 <= time_3 And time_1 < hora_99 Then
                                        pasada_cierre = False
                                        ' Exit Try, not Exit Function. A False here only ends the
                                        ' Monday block; execution passes through the later day
                                        ' blocks, which do not match, and then to schedule 2,
                                        ' which may still return True.
                                        Exit Try
                                    ElseIf hora_99 <= time_3 And time_2 > hora_99 Then
                                        ' Early hours before closing: with 22:00/06:00 at 03:00,
                                        ' the first test fails because 22:00 is not before 03:00,
                                        ' but 06:00 > 03:00, so the result is False.
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Try
                                    Else
                                        ' Between closing and the next opening, for example 10:00
                                        ' with 22:00/06:00: 22:00 is not before 10:00 and 06:00 is
                                        ' not after it. The partition is past closing, and True is
                                        ' returned at once when schedule 2 is not active; with schedule
                                        ' 2 active, schedule 2 gives the answer.
                                        If Not IsDBNull(rs_99.Fields("activo2").Value) AndAlso rs_99.Fields("activo2").Value.ToString = "True" Then Exit Try
                                        pasada_cierre = True
                                        Exit Function
                                    End If
                                ElseIf time_2 > hora_99 Then
                                    ' Same-day schedule: only the closing time is tested, and the
                                    ' opening is not consulted. With 08:00/18:00 at 17:59:59,
                                    ' 18:00 > 17:59:59 gives False. The same result comes at
                                    ' 07:00, before opening.
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    ' At or after closing, for example exactly 18:00:00 with
                                    ' closing 18:00, the strict comparison fails and True is
                                    ' returned immediately unless schedule 2 is active.
                                    If Not IsDBNull(rs_99.Fields("activo2").Value) AndAlso rs_99.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            ' Err.Clear resets the VB Err object after the failure. The exception
                            ' message then goes to errors_log with a context naming schedule 1,
                            ' Monday, the account and the partition.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - Pasada Cierre - Activo 1 -  Dia 1 -  Cuenta - " & cuenta_m9 & " num_part - " & num_part_m9)
                        End Try
                        Try
                            ' Tuesday block for schedule 1, reading mar_ci1, mar_ap1 and
                            ' ret_sal_mar. It follows the Monday steps one for one.
                            If dia = 2 Then
                                If Not IsDBNull(rs_99.Fields("mar_ci1").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_2 = Format(DateTime.Parse(rs_99.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_99.Fields("ret_sal_mar").Value) And rs_99.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        Dim w_mar_maxtime_2 As String = Format(DateTime.Parse(rs_99.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss")
                                        If Format(DateTime.Parse(rs_99.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' With closing 13:30 and a delay other than zero,
                                            ' time_2 becomes whatever time SumarHoras derives from
                                            ' the two strings. Without a delay it stays at 13:30.
                                            time_2 = Format(DateTime.Parse(SumarHoras(rs_99.Fields("mar_ci1").Value.ToString, rs_99.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_99.Fields("mar_ap1").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_1 = Format(DateTime.Parse(rs_99.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example with 09:00 to 13:30 and no delay: at 07:45, 09:00 >
                                ' 13:30 is false, so the same-day branch runs, and 13:30 > 07:45
                                ' gives False. At 14:00 the same branch gives True.
                                If time_1 > time_2 Then
                                    Dim time_3 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_99 <= time_3 And time_1 < hora_99 Then
                                        pasada_cierre = False
                                        ' This False ends only the Tuesday block. The Wednesday to
                                        ' Sunday blocks are then skipped by their day tests.
                                        Exit Try
                                    ElseIf hora_99 <= time_3 And time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Try
                                    Else
                                        If Not IsDBNull(rs_99.Fields("activo2").Value) AndAlso rs_99.Fields("activo2").Value.ToString = "True" Then Exit Try
                                        pasada_cierre = True
                                        ' True leaves the whole function here when schedule 2 is
                                        ' not active; with schedule 2 active, schedule 2 gives the
                                        ' answer.
                                        Exit Function
                                    End If
                                ElseIf time_2 > hora_99 Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_99.Fields("activo2").Value) AndAlso rs_99.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The logged context names schedule 1 and day 2 along with the account
                            ' and partition, which points to the mar_ fields as the ones that
                            ' failed to parse.
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - Pasada Cierre - Activo 1 -  Dia 2 -  Cuenta - " & cuenta_m9 & " num_part - " & num_part_m9)
                        End Try
                        Try
                            ' Wednesday block for schedule 1, reading mie_ci1, mie_ap1 and
                            ' ret_sal_mie.
                            If dia = 3 Then
                                If Not IsDBNull(rs_99.Fields("mie_ci1").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_2 = Format(DateTime.Parse(rs_99.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_99.Fields("ret_sal_mie").Value) And rs_99.Fields("ret_sal_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_99.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            time_2 = Format(DateTime.Parse(SumarHoras(rs_99.Fields("mie_ci1").Value.ToString, rs_99.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_99.Fields("mie_ap1").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_1 = Format(DateTime.Parse(rs_99.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Overnight example, opening 20:00 and closing 02:00: at 21:30 the
                                ' first test gives False. At 01:15 the second test, 02:00 > 01:15,
                                ' gives False. At 12:00 neither test matches, so True is returned.
                                If time_1 > time_2 Then
                                    Dim time_3 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_99 <= time_3 And time_1 < hora_99 Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf hora_99 <= time_3 And time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Try
                                    Else
                                        If Not IsDBNull(rs_99.Fields("activo2").Value) AndAlso rs_99.Fields("activo2").Value.ToString = "True" Then Exit Try
                                        pasada_cierre = True
                                        ' True ends the call here when schedule 2 is not active;
                                        ' with schedule 2 active, schedule 2 gives the answer.
                                        Exit Function
                                    End If
                                ElseIf time_2 > hora_99 Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_99.Fields("activo2").Value) AndAlso rs_99.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Only this Wednesday check is lost on failure; control goes on to the
                            ' Thursday to Sunday blocks and to schedule 2.
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 1 - dia 3 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try
                        Try
                            ' Thursday block for schedule 1, reading jue_ci1, jue_ap1 and
                            ' ret_sal_jue.
                            If dia = 4 Then
                                If Not IsDBNull(rs_99.Fields("jue_ci1").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_2 = Format(DateTime.Parse(rs_99.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_99.Fields("ret_sal_jue").Value) And rs_99.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_99.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            time_2 = Format(DateTime.Parse(SumarHoras(rs_99.Fields("jue_ci1").Value.ToString, rs_99.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' If jue_ap1 is 00:00:00, time_1 keeps Date's default midnight.
                                ' That is never later than time_2, so the same-day branch decides
                                ' on the closing time alone.
                                If Not IsDBNull(rs_99.Fields("jue_ap1").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_1 = Format(DateTime.Parse(rs_99.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example 07:00 to 15:00: at 15:20, 15:00 > 15:20 fails and the
                                ' result is True. At 14:59 the same test gives False.
                                If time_1 > time_2 Then
                                    Dim time_3 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_99 <= time_3 And time_1 < hora_99 Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf hora_99 <= time_3 And time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Try
                                    Else
                                        If Not IsDBNull(rs_99.Fields("activo2").Value) AndAlso rs_99.Fields("activo2").Value.ToString = "True" Then Exit Try
                                        pasada_cierre = True
                                        Exit Function
                                    End If
                                ElseIf time_2 > hora_99 Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_99.Fields("activo2").Value) AndAlso rs_99.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The Thursday context string identifies the jue_ fields whenever this
                            ' block throws.
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 1 - dia 4 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try
                        Try
                            ' Friday block for schedule 1, reading vie_ci1, vie_ap1 and
                            ' ret_sal_vie.
                            If dia = 5 Then
                                ' If vie_ci1 is 00:00:00 while vie_ap1 is set, time_2 keeps the
                                ' default midnight. Any opening later than midnight then takes the
                                ' overnight branch below.
                                If Not IsDBNull(rs_99.Fields("vie_ci1").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_2 = Format(DateTime.Parse(rs_99.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_99.Fields("ret_sal_vie").Value) And rs_99.Fields("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_99.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            time_2 = Format(DateTime.Parse(SumarHoras(rs_99.Fields("vie_ci1").Value.ToString, rs_99.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_99.Fields("vie_ap1").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_1 = Format(DateTime.Parse(rs_99.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Trace with opening 10:00 and no closing: at 11:00 the first test
                                ' gives False. At 09:00 no test matches, because a time_2 of
                                ' midnight is never later than the clock, so True is returned.
                                If time_1 > time_2 Then
                                    Dim time_3 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_99 <= time_3 And time_1 < hora_99 Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf hora_99 <= time_3 And time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Try
                                    Else
                                        If Not IsDBNull(rs_99.Fields("activo2").Value) AndAlso rs_99.Fields("activo2").Value.ToString = "True" Then Exit Try
                                        pasada_cierre = True
                                        Exit Function
                                    End If
                                ElseIf time_2 > hora_99 Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_99.Fields("activo2").Value) AndAlso rs_99.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' A Friday parse failure is recorded here, and the result stays False
                            ' unless schedule 2 decides otherwise.
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 1 - dia 5 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try
                        Try
                            ' Saturday block for schedule 1, reading sab_ci1, sab_ap1 and
                            ' ret_sal_sab.
                            If dia = 6 Then
                                If Not IsDBNull(rs_99.Fields("sab_ci1").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_2 = Format(DateTime.Parse(rs_99.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_99.Fields("ret_sal_sab").Value) And rs_99.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_99.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            time_2 = Format(DateTime.Parse(SumarHoras(rs_99.Fields("sab_ci1").Value.ToString, rs_99.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_99.Fields("sab_ap1").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_1 = Format(DateTime.Parse(rs_99.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example 10:00 to 14:00 with no delay: at 13:00 the result is
                                ' False and at 16:30 it is True. The opening time only chooses the
                                ' branch here and, in the overnight branch, feeds the first test.
                                If time_1 > time_2 Then
                                    Dim time_3 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_99 <= time_3 And time_1 < hora_99 Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf hora_99 <= time_3 And time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Try
                                    Else
                                        If Not IsDBNull(rs_99.Fields("activo2").Value) AndAlso rs_99.Fields("activo2").Value.ToString = "True" Then Exit Try
                                        pasada_cierre = True
                                        Exit Function
                                    End If
                                ElseIf time_2 > hora_99 Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_99.Fields("activo2").Value) AndAlso rs_99.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The Saturday context string identifies the sab_ fields whenever this
                            ' block throws.
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 1 - dia 6 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try
                        Try
                            ' Sunday block for schedule 1 (dia 7), reading dom_ci1, dom_ap1 and
                            ' ret_sal_dom.
                            If dia = 7 Then
                                If Not IsDBNull(rs_99.Fields("dom_ci1").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_2 = Format(DateTime.Parse(rs_99.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_99.Fields("ret_sal_dom").Value) And rs_99.Fields("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_99.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            time_2 = Format(DateTime.Parse(SumarHoras(rs_99.Fields("dom_ci1").Value.ToString, rs_99.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_99.Fields("dom_ap1").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_1 = Format(DateTime.Parse(rs_99.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Overnight example, 23:00 to 04:00: at 23:30 and at 02:00 the
                                ' result is False, and at 05:00 it is True.
                                If time_1 > time_2 Then
                                    Dim time_3 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_99 <= time_3 And time_1 < hora_99 Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf hora_99 <= time_3 And time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Try
                                    Else
                                        If Not IsDBNull(rs_99.Fields("activo2").Value) AndAlso rs_99.Fields("activo2").Value.ToString = "True" Then Exit Try
                                        pasada_cierre = True
                                        Exit Function
                                    End If
                                ElseIf time_2 > hora_99 Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_99.Fields("activo2").Value) AndAlso rs_99.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' After the Sunday block, a schedule 1 that did not return True falls
                            ' through to the schedule 2 check with pasada_cierre still False.
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 1 - dia 7 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try
                    End If
                End If
                ' Schedule 2 is checked whenever activo2 is set. It is reached only when schedule
                ' 1 is inactive, failed for today, found the partition not yet past closing, or
                ' found it past closing with schedule 2 active.
                If Not IsDBNull(rs_99.Fields("activo2").Value) Then
                    ' This is the same True text test as for activo1. Any other value skips
                    ' schedule 2, and the call ends with False at the close below.
                    If rs_99.Fields("activo2").Value.ToString = "True" Then
                        ' Unlike schedule 1, every outcome in these blocks ends the call with Exit
                        ' Function, so schedule 2's answer for today is final.
                        Try
                            ' Monday block for schedule 2: lun_ci2 and lun_ap2, with the same
                            ' ret_sal_lun delay that schedule 1 uses. The row has one delay column
                            ' per day, shared by both schedules.
                            If dia = 1 Then
                                ' If lun_ci2 is 00:00:00, time_2 still holds whatever the schedule
                                ' 1 Monday block computed, when that block ran. The comparison
                                ' below then uses schedule 1's closing time.
                                If Not IsDBNull(rs_99.Fields("lun_ci2").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_2 = Format(DateTime.Parse(rs_99.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_99.Fields("ret_sal_lun").Value) And rs_99.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_99.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            time_2 = Format(DateTime.Parse(SumarHoras(rs_99.Fields("lun_ci2").Value.ToString, rs_99.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' Likewise, a midnight lun_ap2 leaves time_1 at schedule 1's
                                ' Monday opening, or at the default midnight when nothing set it.
                                If Not IsDBNull(rs_99.Fields("lun_ap2").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_1 = Format(DateTime.Parse(rs_99.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example with schedule 1 from 08:00 to 13:00 and schedule 2 from
                                ' 16:00 to 20:00, at 12:00: schedule 1 gives False and falls
                                ' through. Here 16:00 is not later than 20:00, and 20:00 > 12:00
                                ' returns False.
                                If time_1 > time_2 Then
                                    Dim time_3 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_99 <= time_3 And time_1 < hora_99 Then
                                        pasada_cierre = False
                                        ' A False here is final. The function returns straight
                                        ' away instead of continuing to the remaining day blocks.
                                        Exit Function
                                    ElseIf hora_99 <= time_3 And time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        pasada_cierre = True
                                        Exit Function
                                    End If
                                ElseIf time_2 > hora_99 Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    ' At 20:45 with closing 20:00 and no delay, the strict test
                                    ' fails and True is returned.
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Failures here keep schedule 2's context separate from schedule 1's
                            ' in the log. Control moves on to the later day blocks and, with no
                            ' match there, to the final close.
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 2 - dia 1 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try
                        Try
                            ' Tuesday block for schedule 2: mar_ci2 and mar_ap2 with the shared
                            ' ret_sal_mar delay.
                            If dia = 2 Then
                                If Not IsDBNull(rs_99.Fields("mar_ci2").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_2 = Format(DateTime.Parse(rs_99.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_99.Fields("ret_sal_mar").Value) And rs_99.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_99.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            time_2 = Format(DateTime.Parse(SumarHoras(rs_99.Fields("mar_ci2").Value.ToString, rs_99.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_99.Fields("mar_ap2").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_1 = Format(DateTime.Parse(rs_99.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Overnight example, 21:00 to 05:00: at 04:59, 05:00 > 04:59 gives
                                ' False. At 05:30 no test matches and True is returned.
                                If time_1 > time_2 Then
                                    Dim time_3 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_99 <= time_3 And time_1 < hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf hora_99 <= time_3 And time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        pasada_cierre = True
                                        Exit Function
                                    End If
                                ElseIf time_2 > hora_99 Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' A failed Tuesday parse for schedule 2 ends in the False at the close
                            ' below.
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 2 - dia 2 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try
                        Try
                            ' Wednesday block for schedule 2: mie_ci2 and mie_ap2 with the shared
                            ' ret_sal_mie delay.
                            If dia = 3 Then
                                If Not IsDBNull(rs_99.Fields("mie_ci2").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_2 = Format(DateTime.Parse(rs_99.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_99.Fields("ret_sal_mie").Value) And rs_99.Fields("ret_sal_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_99.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            time_2 = Format(DateTime.Parse(SumarHoras(rs_99.Fields("mie_ci2").Value.ToString, rs_99.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_99.Fields("mie_ap2").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_1 = Format(DateTime.Parse(rs_99.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example 14:00 to 22:00: at 13:00 the result is False, because
                                ' the opening is not checked in the same-day branch. At 22:00:00
                                ' the result is True.
                                If time_1 > time_2 Then
                                    Dim time_3 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_99 <= time_3 And time_1 < hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf hora_99 <= time_3 And time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        pasada_cierre = True
                                        Exit Function
                                    End If
                                ElseIf time_2 > hora_99 Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with schedule 2, day 3, account and partition.
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 2 - dia 3 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try
                        Try
                            ' Thursday block for schedule 2: jue_ci2 and jue_ap2 with the shared
                            ' ret_sal_jue delay.
                            If dia = 4 Then
                                If Not IsDBNull(rs_99.Fields("jue_ci2").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_2 = Format(DateTime.Parse(rs_99.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_99.Fields("ret_sal_jue").Value) And rs_99.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_99.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            time_2 = Format(DateTime.Parse(SumarHoras(rs_99.Fields("jue_ci2").Value.ToString, rs_99.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_99.Fields("jue_ap2").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_1 = Format(DateTime.Parse(rs_99.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example 18:00 to 23:30: at 23:31 the result is True. At 19:00 it
                                ' is False, because 23:30 is later.
                                If time_1 > time_2 Then
                                    Dim time_3 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_99 <= time_3 And time_1 < hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf hora_99 <= time_3 And time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        pasada_cierre = True
                                        Exit Function
                                    End If
                                ElseIf time_2 > hora_99 Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with schedule 2, day 4, account and partition.
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 2 - dia 4 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try
                        Try
                            ' Friday block for schedule 2: vie_ci2 and vie_ap2 with the shared
                            ' ret_sal_vie delay.
                            If dia = 5 Then
                                If Not IsDBNull(rs_99.Fields("vie_ci2").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_2 = Format(DateTime.Parse(rs_99.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_99.Fields("ret_sal_vie").Value) And rs_99.Fields("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_99.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            time_2 = Format(DateTime.Parse(SumarHoras(rs_99.Fields("vie_ci2").Value.ToString, rs_99.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_99.Fields("vie_ap2").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_1 = Format(DateTime.Parse(rs_99.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Overnight example, 19:00 to 03:00: at 20:00 the first test gives
                                ' False, and at 10:00 the result is True.
                                If time_1 > time_2 Then
                                    Dim time_3 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_99 <= time_3 And time_1 < hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf hora_99 <= time_3 And time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        pasada_cierre = True
                                        Exit Function
                                    End If
                                ElseIf time_2 > hora_99 Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with schedule 2, day 5, account and partition.
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 2 - dia 5 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try
                        Try
                            ' Saturday block for schedule 2: sab_ci2 and sab_ap2 with the shared
                            ' ret_sal_sab delay.
                            If dia = 6 Then
                                If Not IsDBNull(rs_99.Fields("sab_ci2").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_2 = Format(DateTime.Parse(rs_99.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_99.Fields("ret_sal_sab").Value) And rs_99.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_99.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            time_2 = Format(DateTime.Parse(SumarHoras(rs_99.Fields("sab_ci2").Value.ToString, rs_99.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_99.Fields("sab_ap2").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_1 = Format(DateTime.Parse(rs_99.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example 15:00 to 19:00: at 18:59:59 the result is False and at
                                ' 19:00:01 it is True.
                                If time_1 > time_2 Then
                                    Dim time_3 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_99 <= time_3 And time_1 < hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf hora_99 <= time_3 And time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        pasada_cierre = True
                                        Exit Function
                                    End If
                                ElseIf time_2 > hora_99 Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with schedule 2, day 6, account and partition.
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 2 - dia 6 - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try
                        Try
                            ' Sunday block for schedule 2: dom_ci2 and dom_ap2 with the shared
                            ' ret_sal_dom delay.
                            If dia = 7 Then
                                If Not IsDBNull(rs_99.Fields("dom_ci2").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_2 = Format(DateTime.Parse(rs_99.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_99.Fields("ret_sal_dom").Value) And rs_99.Fields("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_99.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            time_2 = Format(DateTime.Parse(SumarHoras(rs_99.Fields("dom_ci2").Value.ToString, rs_99.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_99.Fields("dom_ap2").Value) AndAlso Format(DateTime.Parse(rs_99.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    time_1 = Format(DateTime.Parse(rs_99.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Overnight example, 22:30 to 01:00: at 00:30 the second test,
                                ' 01:00 > 00:30, gives False. At 08:00 no test matches and True is
                                ' returned.
                                If time_1 > time_2 Then
                                    Dim time_3 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_99 <= time_3 And time_1 < hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf hora_99 <= time_3 And time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf time_2 > hora_99 Then
                                        pasada_cierre = False
                                        Exit Function
                                    Else
                                        pasada_cierre = True
                                        Exit Function
                                    End If
                                ElseIf time_2 > hora_99 Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' After a Sunday failure in schedule 2, the only step left is the
                            ' close below, which returns False.
                            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre - activo 2 - dia 7     - " & cuenta_m9 & " num_part: " & num_part_m9)
                        End Try
                    End If
                End If

            End If

            ' Reached when there is no row, when neither schedule is active, when schedule 1 found
            ' the partition still open and schedule 2 is off, or when today's block threw.
            rs_99.Close()
            ' The result is forced to False here, so every path that reaches this point, including
            ' schedule 1's False answers and skipped checks, ends as not past closing.
            pasada_cierre = False
            Exit Function
        Catch ex As Exception
            ' Handles failures outside the per-day blocks, such as the query, the EOF test or
            ' reading the activo fields. Every True path leaves the function before any of these
            ' can throw, so this handler always returns False.
            Err.Clear()
            ' Any filter is cleared before the recordset is closed.
            If Not IsNothing(rs_99) Then
                ' A State greater than zero means the recordset is open, since the closed state is
                ' 0. Close is called only then, so closing a recordset that never opened cannot
                ' throw again inside the handler.
                If rs_99.State > 0 Then
                    rs_99.Filter = ""
                    rs_99.Close()
                End If
                ' Releases this routine's reference to the COM recordset.
                rs_99 = Nothing
            End If
            ' The same message is logged twice: once with the account and partition, and once with
            ' only the module and function name.
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - Pasada Cierre -  -  Cuenta - " & cuenta_m9 & " num_part - " & num_part_m9)
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - pasada_cierre")
        Finally
            If Not rs_99 Is Nothing AndAlso rs_99.State > 0 Then rs_99.Close()
        End Try
    End Function


End Module
