Partial Module Module2

    ''' <summary>
    ''' Gets its result only from a Return True inside one of the day blocks below. Every other path
    ''' ends False: no matching row, inactive or null flags, a caught exception, or no check
    ''' passing. Schedule 1 runs first and its True returns at once unless schedule 2 is active.
    ''' When schedule 1 finds the
    ''' closing not yet passed, it jumps to siguiente_pc, so schedule 2 still gets a chance to
    ''' report True. Schedule 2's False or True is final.
    ''' </summary>
    Private Function pasada_cierre(ByVal cuenta_m0 As String, ByVal num_part_m0 As String) As Boolean
        ' Opened by the query below and closed at the end of the main path, in the outer Catch,
        ' or in the outer Finally for paths that return early.
        Dim rspassdm0 As New ADODB.Recordset
        ' Starts False, so any path that never reaches a Return True, including the outer Catch,
        ' yields False.
        pasada_cierre = False
        Try
            ' dato_c and dato_ai have no initial value, so they start as the Date default of
            ' midnight. They are shared by every day block of both schedules. An opening or
            ' closing field skipped in schedule 2 therefore leaves the value set by schedule 1 for
            ' the same day in place.
            Dim dia As Integer, horario_c_inicio As Date, dato_c As Date, dato_ai As Date
            ' With Monday as first day, Weekday gives Monday 1 through Sunday 7. These match the
            ' lun, mar, mie, jue, vie, sab and dom column prefixes. For example, a Thursday yields
            ' 4, so only the jue_ blocks act.
            dia = Weekday(Now, FirstDayOfWeek.Monday)
            ' The current time goes to UTC and back through ToLocalTime, so the comparisons below
            ' work on local clock time.
            Dim TiempoUniversal As DateTime = Now
            TiempoUniversal = TiempoUniversal.ToUniversalTime()
            ' Formatting as HH:mm:ss and assigning to a Date keeps only the time of day. It then
            ' compares directly with the opening and closing values, which are built the same way.
            ' For example, 17:45:12 on any date becomes just 17:45:12.
            horario_c_inicio = Format(CDate(TiempoUniversal.ToLocalTime), "HH:mm:ss")
            ' Single quotes in both keys are doubled so the values stay inside their SQL literals.
            ' Only the first returned row is ever examined.
            rspassdm0.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m0, "'", "''") & "' and num_part = '" & Replace(num_part_m0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' With no schedule row for this account and partition, both schedules are skipped and
            ' the function ends False.
            If Not rspassdm0.EOF Then
                '-----------------------------DIA CERRADO 1----------------------------------------
                If IsDBNull(rspassdm0.Fields("activo1").Value) = False Then
                    ' The flag is compared through its string form, so only a value whose ToString
                    ' is exactly "True" enables schedule 1. Otherwise control falls to
                    ' siguiente_pc.
                    If (rspassdm0.Fields("activo1").Value.ToString) = "True" Then
                        ' Each weekday has its own Try. A bad value for today is logged and the
                        ' remaining day blocks, whose dia test fails, are passed over. Control
                        ' then reaches schedule 2.
                        Try
                            ' Monday of schedule 1: builds the closing time, optionally pushed
                            ' later by the day's delay, then the opening time. It then decides
                            ' whether now lies past the closing.
                            If dia = 1 Then
                                ' A closing of exactly 00:00:00 means no closing is set, and
                                ' dato_c keeps its earlier value. AndAlso skips Parse on a null
                                ' field, and any other exception there goes to this day's Catch.
                                If IsDBNull((rspassdm0.Fields("lun_ci1").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("lun_ci1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Closing time without delay, trimmed to time of day like the
                                    ' current time.
                                    dato_c = Format(DateTime.Parse((rspassdm0.Fields("lun_ci1").Value).ToString), "HH:mm:ss")
                                    ' The delay column is per weekday, not per schedule, so
                                    ' ret_sal_lun also feeds schedule 2's Monday closing.
                                    If IsDBNull((rspassdm0.Fields("ret_sal_lun").Value)) = False And (rspassdm0.Fields("ret_sal_lun").Value.ToString) <> "" Then
                                        ' A delay of 00:00:00 counts as no delay, leaving the
                                        ' plain closing time in dato_c.
                                        If Format(DateTime.Parse((rspassdm0.Fields("ret_sal_lun").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Passes closing time and delay as strings to
                                            ' SumarHoras. It then parses the string returned and
                                            ' keeps its time of day as the effective closing. The
                                            ' delay thus widens the window before True is
                                            ' reported.
                                            dato_c = Format(DateTime.Parse(SumarHoras((rspassdm0.Fields("lun_ci1").Value).ToString, (rspassdm0.Fields("ret_sal_lun").Value).ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' A midnight opening is treated as unset, so dato_ai keeps
                                ' whatever it already held, which is the Date default on the first
                                ' schedule.
                                If IsDBNull((rspassdm0.Fields("lun_ap1").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("lun_ap1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_ai = Format(DateTime.Parse((rspassdm0.Fields("lun_ap1").Value).ToString), "HH:mm:ss")
                                End If

                                ' An opening later than the closing marks a span that crosses
                                ' midnight, for example open 22:00 and close 06:00. Such a span
                                ' needs two checks, since "open" covers both late evening and
                                ' early morning.
                                If dato_ai > dato_c Then
                                    Dim hora235959 As Date
                                    ' Upper bound built through the same format-and-parse path, so
                                    ' it compares on time of day only.
                                    hora235959 = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' Evening side of a midnight-crossing span: after opening,
                                    ' today's closing is tomorrow. For example, open 22:00, close
                                    ' 06:00, now 23:10 gives False and moves on to schedule 2.
                                    If horario_c_inicio <= hora235959 And dato_ai < horario_c_inicio Then
                                        pasada_cierre = False
                                        GoTo siguiente_pc
                                    End If
                                    ' Morning side of a crossing span: closing not reached yet.
                                    ' For example, close 06:00 and now 05:20 gives False.
                                    If horario_c_inicio <= hora235959 And dato_c > horario_c_inicio Then
                                        pasada_cierre = False
                                        GoTo siguiente_pc
                                    End If
                                End If
                                ' Plain same-day check, also reached by crossing spans that passed
                                ' the two tests above. With a closing of 18:30, both 07:00 and
                                ' 17:00 give False, since the closing is still ahead.
                                If dato_c > horario_c_inicio Then
                                    pasada_cierre = False
                                    GoTo siguiente_pc
                                End If
                                ' Now is at or after the effective closing. For example, close
                                ' 18:30 and now 19:05 gives True. Open 22:00, close 06:00, now
                                ' 10:00 also gives True. With schedule 2 active, schedule 2 gives
                                ' the answer.
                                If Not IsDBNull(rspassdm0.Fields("activo2").Value) AndAlso rspassdm0.Fields("activo2").Value.ToString = "True" Then Exit Try
                                Return True
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The context names schedule 1, day 1, account and partition. After
                            ' logging, execution continues with the other day blocks, which do
                            ' nothing, and then schedule 2.
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - Pasada Cierre - Activo 1 -  Dia 1 -  Cuenta - " & cuenta_m0 & " num_part - " & num_part_m0)
                        End Try
                        Try
                            ' Tuesday repeats the Monday steps with the mar_ columns and
                            ' ret_sal_mar. A change to the logic of one day must be copied to all
                            ' fourteen blocks to keep both schedules consistent.
                            If dia = 2 Then
                                ' If mar_ci1 is 00:00:00 and mar_ap1 is unset too, both stay at
                                ' midnight. The crossing test is false and the closing check never
                                ' holds, so the block reaches Return True at any hour.
                                If IsDBNull((rspassdm0.Fields("mar_ci1").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("mar_ci1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_c = Format(DateTime.Parse((rspassdm0.Fields("mar_ci1").Value).ToString), "HH:mm:ss")
                                    If IsDBNull((rspassdm0.Fields("ret_sal_mar").Value)) = False And (rspassdm0.Fields("ret_sal_mar").Value.ToString) <> "" Then
                                        Format(DateTime.Parse((rspassdm0.Fields("ret_sal_mar").Value).ToString), "HH:mm:ss")
                                        If Format(DateTime.Parse((rspassdm0.Fields("ret_sal_mar").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The effective closing combines mar_ci1 with
                                            ' ret_sal_mar. The delay is only applied when both the
                                            ' column is non-empty and its time is not midnight.
                                            dato_c = Format(DateTime.Parse(SumarHoras((rspassdm0.Fields("mar_ci1").Value).ToString, (rspassdm0.Fields("ret_sal_mar").Value).ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If IsDBNull((rspassdm0.Fields("mar_ap1").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("mar_ap1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_ai = Format(DateTime.Parse((rspassdm0.Fields("mar_ap1").Value).ToString), "HH:mm:ss")
                                End If
                                ' A Tuesday span such as open 21:00 and close 03:00 takes this
                                ' branch. At 02:00 the morning check below returns False.
                                If dato_ai > dato_c Then
                                    Dim hora235959 As Date
                                    hora235959 = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If horario_c_inicio <= hora235959 And dato_ai < horario_c_inicio Then
                                        pasada_cierre = False
                                        GoTo siguiente_pc
                                    End If
                                    If horario_c_inicio <= hora235959 And dato_c > horario_c_inicio Then
                                        pasada_cierre = False
                                        GoTo siguiente_pc
                                    End If
                                End If
                                ' A same-day Tuesday schedule closing at 20:00 with no delay gives
                                ' False at 19:59:59 and True from 20:00:00, since equality does
                                ' not count as still open.
                                If dato_c > horario_c_inicio Then
                                    pasada_cierre = False
                                    GoTo siguiente_pc
                                End If
                                ' Reached only when none of the False conditions held for Tuesday,
                                ' so the closing has passed.
                                If Not IsDBNull(rspassdm0.Fields("activo2").Value) AndAlso rspassdm0.Fields("activo2").Value.ToString = "True" Then Exit Try
                                Return True
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged failures here leave pasada_cierre at False and hand the
                            ' decision to schedule 2.
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - Pasada Cierre - Activo 1 -  Dia 2 -  Cuenta - " & cuenta_m0 & " num_part - " & num_part_m0)
                        End Try
                        Try
                            ' Wednesday uses mie_ci1, mie_ap1 and ret_sal_mie in the same order:
                            ' closing first, delay second, opening last.
                            If dia = 3 Then
                                If IsDBNull((rspassdm0.Fields("mie_ci1").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("mie_ci1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_c = Format(DateTime.Parse((rspassdm0.Fields("mie_ci1").Value).ToString), "HH:mm:ss")
                                    If IsDBNull((rspassdm0.Fields("ret_sal_mie").Value)) = False And (rspassdm0.Fields("ret_sal_mie").Value.ToString) <> "" Then
                                        If Format(DateTime.Parse((rspassdm0.Fields("ret_sal_mie").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dato_c = Format(DateTime.Parse(SumarHoras((rspassdm0.Fields("mie_ci1").Value).ToString, (rspassdm0.Fields("ret_sal_mie").Value).ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' The opening is read after the closing and delay, so the crossing
                                ' test always compares against the delayed closing.
                                If IsDBNull((rspassdm0.Fields("mie_ap1").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("mie_ap1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_ai = Format(DateTime.Parse((rspassdm0.Fields("mie_ap1").Value).ToString), "HH:mm:ss")
                                End If
                                ' For example, open 20:00 and close 04:00 on Wednesday. At 03:00
                                ' the morning check fires because 04:00 is still ahead.
                                If dato_ai > dato_c Then
                                    Dim hora235959 As Date
                                    hora235959 = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Wednesday evening after a 20:00 opening, for example at
                                    ' 21:30: the span has reopened, so the closing is not yet
                                    ' passed.
                                    If horario_c_inicio <= hora235959 And dato_ai < horario_c_inicio Then
                                        pasada_cierre = False
                                        GoTo siguiente_pc
                                    End If
                                    If horario_c_inicio <= hora235959 And dato_c > horario_c_inicio Then
                                        pasada_cierre = False
                                        GoTo siguiente_pc
                                    End If
                                End If
                                ' After the crossing tests, the same-day comparison still runs.
                                ' For a crossing span it only repeats the morning condition.
                                If dato_c > horario_c_inicio Then
                                    pasada_cierre = False
                                    GoTo siguiente_pc
                                End If
                                ' For example, Wednesday open 20:00, close 04:00, now 12:00:
                                ' neither crossing check holds and 04:00 is behind, so the result
                                ' is True.
                                If Not IsDBNull(rspassdm0.Fields("activo2").Value) AndAlso rspassdm0.Fields("activo2").Value.ToString = "True" Then Exit Try
                                Return True
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Message format differs from the Monday and Tuesday ones but carries
                            ' the same context: schedule, day, account and partition.
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 1 - dia 3 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        Try
                            ' Thursday block, with jue_ columns and ret_sal_jue.
                            If dia = 4 Then
                                If IsDBNull((rspassdm0.Fields("jue_ci1").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("jue_ci1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_c = Format(DateTime.Parse((rspassdm0.Fields("jue_ci1").Value).ToString), "HH:mm:ss")
                                    ' A delay field that is empty or midnight leaves the plain
                                    ' jue_ci1 closing in place.
                                    If IsDBNull((rspassdm0.Fields("ret_sal_jue").Value)) = False And (rspassdm0.Fields("ret_sal_jue").Value.ToString) <> "" Then
                                        If Format(DateTime.Parse((rspassdm0.Fields("ret_sal_jue").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dato_c = Format(DateTime.Parse(SumarHoras((rspassdm0.Fields("jue_ci1").Value).ToString, (rspassdm0.Fields("ret_sal_jue").Value).ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If IsDBNull((rspassdm0.Fields("jue_ap1").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("jue_ap1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_ai = Format(DateTime.Parse((rspassdm0.Fields("jue_ap1").Value).ToString), "HH:mm:ss")
                                End If
                                ' The closing here already includes any delay. A delay that pushes
                                ' the closing past the opening time can turn a same-day span into
                                ' a crossing one for this test.
                                If dato_ai > dato_c Then
                                    Dim hora235959 As Date
                                    hora235959 = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If horario_c_inicio <= hora235959 And dato_ai < horario_c_inicio Then
                                        pasada_cierre = False
                                        GoTo siguiente_pc
                                    End If
                                    If horario_c_inicio <= hora235959 And dato_c > horario_c_inicio Then
                                        pasada_cierre = False
                                        GoTo siguiente_pc
                                    End If
                                End If
                                ' With a Thursday closing of 19:00 and no delay, 19:10 fails this
                                ' test and falls through to True.
                                If dato_c > horario_c_inicio Then
                                    pasada_cierre = False
                                    GoTo siguiente_pc
                                End If
                                ' Schedule 1's Thursday answer is final when True and schedule 2 is
                                ' not active; with schedule 2 active, schedule 2 gives the answer.
                                If Not IsDBNull(rspassdm0.Fields("activo2").Value) AndAlso rspassdm0.Fields("activo2").Value.ToString = "True" Then Exit Try
                                Return True
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 1 - dia 4 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        Try
                            ' Friday block, with vie_ columns and ret_sal_vie.
                            If dia = 5 Then
                                If IsDBNull((rspassdm0.Fields("vie_ci1").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("vie_ci1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_c = Format(DateTime.Parse((rspassdm0.Fields("vie_ci1").Value).ToString), "HH:mm:ss")
                                    If IsDBNull((rspassdm0.Fields("ret_sal_vie").Value)) = False And (rspassdm0.Fields("ret_sal_vie").Value.ToString) <> "" Then
                                        If Format(DateTime.Parse((rspassdm0.Fields("ret_sal_vie").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dato_c = Format(DateTime.Parse(SumarHoras((rspassdm0.Fields("vie_ci1").Value).ToString, (rspassdm0.Fields("ret_sal_vie").Value).ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If IsDBNull((rspassdm0.Fields("vie_ap1").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("vie_ap1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' If vie_ap1 is midnight, dato_ai stays at its default or
                                    ' earlier value, and the crossing branch is decided by that
                                    ' value.
                                    dato_ai = Format(DateTime.Parse((rspassdm0.Fields("vie_ap1").Value).ToString), "HH:mm:ss")
                                End If
                                If dato_ai > dato_c Then
                                    Dim hora235959 As Date
                                    hora235959 = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' The bound includes the last second, 23:59:59, so both
                                    ' crossing checks run at every time of day.
                                    If horario_c_inicio <= hora235959 And dato_ai < horario_c_inicio Then
                                        pasada_cierre = False
                                        GoTo siguiente_pc
                                    End If
                                    ' For example, Friday open 22:00 and close 06:00 at 23:59:59:
                                    ' the opening has passed, so the check above returns False.
                                    If horario_c_inicio <= hora235959 And dato_c > horario_c_inicio Then
                                        pasada_cierre = False
                                        GoTo siguiente_pc
                                    End If
                                End If
                                If dato_c > horario_c_inicio Then
                                    pasada_cierre = False
                                    GoTo siguiente_pc
                                End If
                                ' Friday's closing has passed. With schedule 2 active, schedule 2
                                ' gives the answer.
                                If Not IsDBNull(rspassdm0.Fields("activo2").Value) AndAlso rspassdm0.Fields("activo2").Value.ToString = "True" Then Exit Try
                                Return True
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 1 - dia 5 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        Try
                            ' Saturday block, with sab_ columns and ret_sal_sab.
                            If dia = 6 Then
                                If IsDBNull((rspassdm0.Fields("sab_ci1").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("sab_ci1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_c = Format(DateTime.Parse((rspassdm0.Fields("sab_ci1").Value).ToString), "HH:mm:ss")
                                    If IsDBNull((rspassdm0.Fields("ret_sal_sab").Value)) = False And (rspassdm0.Fields("ret_sal_sab").Value.ToString) <> "" Then
                                        If Format(DateTime.Parse((rspassdm0.Fields("ret_sal_sab").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dato_c = Format(DateTime.Parse(SumarHoras((rspassdm0.Fields("sab_ci1").Value).ToString, (rspassdm0.Fields("ret_sal_sab").Value).ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If IsDBNull((rspassdm0.Fields("sab_ap1").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("sab_ap1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_ai = Format(DateTime.Parse((rspassdm0.Fields("sab_ap1").Value).ToString), "HH:mm:ss")
                                End If
                                ' With equal opening and closing, for example both 09:00, this
                                ' branch is skipped. The plain check gives True from 09:00 onward.
                                If dato_ai > dato_c Then
                                    Dim hora235959 As Date
                                    hora235959 = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If horario_c_inicio <= hora235959 And dato_ai < horario_c_inicio Then
                                        pasada_cierre = False
                                        GoTo siguiente_pc
                                    End If
                                    If horario_c_inicio <= hora235959 And dato_c > horario_c_inicio Then
                                        pasada_cierre = False
                                        GoTo siguiente_pc
                                    End If
                                End If
                                ' For example, Saturday close 14:00 with no delay: at 13:59 the
                                ' closing is ahead and the code jumps to schedule 2. At 14:00 it
                                ' is not ahead.
                                If dato_c > horario_c_inicio Then
                                    pasada_cierre = False
                                    GoTo siguiente_pc
                                End If
                                ' Reached once Saturday's closing and any crossing window are
                                ' behind the current time.
                                If Not IsDBNull(rspassdm0.Fields("activo2").Value) AndAlso rspassdm0.Fields("activo2").Value.ToString = "True" Then Exit Try
                                Return True
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 1 - dia 6 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        Try
                            ' Sunday is 7 under the Monday-first numbering, so dom_ columns and
                            ' ret_sal_dom apply.
                            If dia = 7 Then
                                If IsDBNull((rspassdm0.Fields("dom_ci1").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("dom_ci1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_c = Format(DateTime.Parse((rspassdm0.Fields("dom_ci1").Value).ToString), "HH:mm:ss")
                                    If IsDBNull((rspassdm0.Fields("ret_sal_dom").Value)) = False And (rspassdm0.Fields("ret_sal_dom").Value.ToString) <> "" Then
                                        If Format(DateTime.Parse((rspassdm0.Fields("ret_sal_dom").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dato_c = Format(DateTime.Parse(SumarHoras((rspassdm0.Fields("dom_ci1").Value).ToString, (rspassdm0.Fields("ret_sal_dom").Value).ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If IsDBNull((rspassdm0.Fields("dom_ap1").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("dom_ap1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_ai = Format(DateTime.Parse((rspassdm0.Fields("dom_ap1").Value).ToString), "HH:mm:ss")
                                End If
                                ' A Sunday span such as open 23:00 and close 01:00 crosses
                                ' midnight. Between 01:00 and 23:00 the result is True.
                                If dato_ai > dato_c Then
                                    Dim hora235959 As Date
                                    hora235959 = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If horario_c_inicio <= hora235959 And dato_ai < horario_c_inicio Then
                                        pasada_cierre = False
                                        GoTo siguiente_pc
                                    End If
                                    If horario_c_inicio <= hora235959 And dato_c > horario_c_inicio Then
                                        pasada_cierre = False
                                        GoTo siguiente_pc
                                    End If
                                End If
                                ' Last same-day check of schedule 1. A False outcome always
                                ' continues to schedule 2 rather than returning.
                                If dato_c > horario_c_inicio Then
                                    pasada_cierre = False
                                    GoTo siguiente_pc
                                End If
                                ' Sunday's effective closing has passed for schedule 1.
                                If Not IsDBNull(rspassdm0.Fields("activo2").Value) AndAlso rspassdm0.Fields("activo2").Value.ToString = "True" Then Exit Try
                                Return True
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' After the Sunday block, control reaches siguiente_pc whether or not
                            ' an error was logged.
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 1 - dia 7 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                    End If
                End If
' Reached when schedule 1 is inactive, null or not "True", hit an error for today, or found its
' closing still ahead, or found it passed with schedule 2 active. pasada_cierre is False at this point.
siguiente_pc:
                '-----------------------------DIA CERRADO 2----------------------------------------
                If IsDBNull(rspassdm0.Fields("activo2").Value) = False Then
                    ' Schedule 2 is enabled by its own flag, with the same string comparison
                    ' against "True".
                    If (rspassdm0.Fields("activo2").Value.ToString) = "True" Then
                        ' In schedule 2 every outcome returns directly, since no further schedule
                        ' follows.
                        Try
                            ' Monday of schedule 2: lun_ci2 and lun_ap2, with the same ret_sal_lun
                            ' delay used by schedule 1.
                            If dia = 1 Then
                                ' If lun_ci2 is midnight, dato_c keeps the Monday closing computed
                                ' by schedule 1, including its delay, and the checks below use
                                ' that value.
                                If IsDBNull((rspassdm0.Fields("lun_ci2").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("lun_ci2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_c = Format(DateTime.Parse((rspassdm0.Fields("lun_ci2").Value).ToString), "HH:mm:ss")
                                    If IsDBNull((rspassdm0.Fields("ret_sal_lun").Value)) = False And (rspassdm0.Fields("ret_sal_lun").Value.ToString) <> "" Then
                                        If Format(DateTime.Parse((rspassdm0.Fields("ret_sal_lun").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The shared delay column means both Monday schedules
                                            ' are extended by the same amount.
                                            dato_c = Format(DateTime.Parse(SumarHoras((rspassdm0.Fields("lun_ci2").Value).ToString, (rspassdm0.Fields("ret_sal_lun").Value).ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' An unset lun_ap2 leaves schedule 1's Monday opening in dato_ai
                                ' for the crossing test.
                                If IsDBNull((rspassdm0.Fields("lun_ap2").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("lun_ap2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_ai = Format(DateTime.Parse((rspassdm0.Fields("lun_ap2").Value).ToString), "HH:mm:ss")
                                End If
                                ' Same midnight-crossing handling as schedule 1. For example, open
                                ' 22:00 and close 06:00 stays False from 22:00 through the night
                                ' until 06:00.
                                If dato_ai > dato_c Then
                                    Dim hora235959 As Date
                                    hora235959 = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If horario_c_inicio <= hora235959 And dato_ai < horario_c_inicio Then
                                        ' Evening side of a crossing span: the result is False.
                                        Return False
                                    End If
                                    If horario_c_inicio <= hora235959 And dato_c > horario_c_inicio Then
                                        ' Morning side: the closing is later today, so the closing
                                        ' has not passed.
                                        Return False
                                    End If
                                End If
                                If dato_c > horario_c_inicio Then
                                    ' The same-day closing is still ahead, so the final answer is
                                    ' False.
                                    Return False
                                End If
                                ' Schedule 2's Monday closing has passed, for example close 17:00
                                ' and now 17:30.
                                Return True
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' After a logged error, the remaining day blocks do nothing and the
                            ' function ends False through the normal exit.
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 2 - dia 1 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        Try
                            ' Tuesday of schedule 2, with mar_ci2, mar_ap2 and ret_sal_mar.
                            If dia = 2 Then
                                If IsDBNull((rspassdm0.Fields("mar_ci2").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("mar_ci2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_c = Format(DateTime.Parse((rspassdm0.Fields("mar_ci2").Value).ToString), "HH:mm:ss")
                                    If IsDBNull((rspassdm0.Fields("ret_sal_mar").Value)) = False And (rspassdm0.Fields("ret_sal_mar").Value.ToString) <> "" Then
                                        If Format(DateTime.Parse((rspassdm0.Fields("ret_sal_mar").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dato_c = Format(DateTime.Parse(SumarHoras((rspassdm0.Fields("mar_ci2").Value).ToString, (rspassdm0.Fields("ret_sal_mar").Value).ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If IsDBNull((rspassdm0.Fields("mar_ap2").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("mar_ap2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_ai = Format(DateTime.Parse((rspassdm0.Fields("mar_ap2").Value).ToString), "HH:mm:ss")
                                End If
                                ' For example, Tuesday open 23:30 and close 02:00. At 00:45 the
                                ' morning check returns False, and at 03:00 the block returns
                                ' True.
                                If dato_ai > dato_c Then
                                    Dim hora235959 As Date
                                    hora235959 = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If horario_c_inicio <= hora235959 And dato_ai < horario_c_inicio Then
                                        Return False
                                    End If
                                    If horario_c_inicio <= hora235959 And dato_c > horario_c_inicio Then
                                        Return False
                                    End If
                                End If
                                ' For example, Tuesday close 16:00: at 15:00 the result is False.
                                If dato_c > horario_c_inicio Then
                                    Return False
                                End If
                                Return True
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 2 - dia 2 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        Try
                            ' Wednesday of schedule 2, with mie_ci2, mie_ap2 and ret_sal_mie.
                            If dia = 3 Then
                                If IsDBNull((rspassdm0.Fields("mie_ci2").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("mie_ci2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_c = Format(DateTime.Parse((rspassdm0.Fields("mie_ci2").Value).ToString), "HH:mm:ss")
                                    If IsDBNull((rspassdm0.Fields("ret_sal_mie").Value)) = False And (rspassdm0.Fields("ret_sal_mie").Value.ToString) <> "" Then
                                        If Format(DateTime.Parse((rspassdm0.Fields("ret_sal_mie").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dato_c = Format(DateTime.Parse(SumarHoras((rspassdm0.Fields("mie_ci2").Value).ToString, (rspassdm0.Fields("ret_sal_mie").Value).ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If IsDBNull((rspassdm0.Fields("mie_ap2").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("mie_ap2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_ai = Format(DateTime.Parse((rspassdm0.Fields("mie_ap2").Value).ToString), "HH:mm:ss")
                                End If
                                ' Crossing test on the second Wednesday span. Values left from
                                ' schedule 1 count when the mie_ fields of schedule 2 are
                                ' midnight.
                                If dato_ai > dato_c Then
                                    Dim hora235959 As Date
                                    hora235959 = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If horario_c_inicio <= hora235959 And dato_ai < horario_c_inicio Then
                                        Return False
                                    End If
                                    If horario_c_inicio <= hora235959 And dato_c > horario_c_inicio Then
                                        Return False
                                    End If
                                End If
                                If dato_c > horario_c_inicio Then
                                    Return False
                                End If
                                ' Wednesday schedule 2 closing passed.
                                Return True
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 2 - dia 3 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        Try
                            ' Thursday of schedule 2, with jue_ci2, jue_ap2 and ret_sal_jue.
                            If dia = 4 Then
                                If IsDBNull((rspassdm0.Fields("jue_ci2").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("jue_ci2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_c = Format(DateTime.Parse((rspassdm0.Fields("jue_ci2").Value).ToString), "HH:mm:ss")
                                    If IsDBNull((rspassdm0.Fields("ret_sal_jue").Value)) = False And (rspassdm0.Fields("ret_sal_jue").Value.ToString) <> "" Then
                                        If Format(DateTime.Parse((rspassdm0.Fields("ret_sal_jue").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dato_c = Format(DateTime.Parse(SumarHoras((rspassdm0.Fields("jue_ci2").Value).ToString, (rspassdm0.Fields("ret_sal_jue").Value).ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If IsDBNull((rspassdm0.Fields("jue_ap2").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("jue_ap2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_ai = Format(DateTime.Parse((rspassdm0.Fields("jue_ap2").Value).ToString), "HH:mm:ss")
                                End If
                                If dato_ai > dato_c Then
                                    Dim hora235959 As Date
                                    hora235959 = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If horario_c_inicio <= hora235959 And dato_ai < horario_c_inicio Then
                                        Return False
                                    End If
                                    If horario_c_inicio <= hora235959 And dato_c > horario_c_inicio Then
                                        Return False
                                    End If
                                End If
                                ' For example, Thursday close 21:00 and now 20:59:59: the result
                                ' is False. At 21:00:00 the block reaches True.
                                If dato_c > horario_c_inicio Then
                                    Return False
                                End If
                                Return True
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 2 - dia 4 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        Try
                            ' Friday of schedule 2, with vie_ci2, vie_ap2 and ret_sal_vie.
                            If dia = 5 Then
                                If IsDBNull((rspassdm0.Fields("vie_ci2").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("vie_ci2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_c = Format(DateTime.Parse((rspassdm0.Fields("vie_ci2").Value).ToString), "HH:mm:ss")
                                    If IsDBNull((rspassdm0.Fields("ret_sal_vie").Value)) = False And (rspassdm0.Fields("ret_sal_vie").Value.ToString) <> "" Then
                                        If Format(DateTime.Parse((rspassdm0.Fields("ret_sal_vie").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dato_c = Format(DateTime.Parse(SumarHoras((rspassdm0.Fields("vie_ci2").Value).ToString, (rspassdm0.Fields("ret_sal_vie").Value).ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If IsDBNull((rspassdm0.Fields("vie_ap2").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("vie_ap2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_ai = Format(DateTime.Parse((rspassdm0.Fields("vie_ap2").Value).ToString), "HH:mm:ss")
                                End If
                                If dato_ai > dato_c Then
                                    Dim hora235959 As Date
                                    hora235959 = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' For example, Friday open 19:00 and close 02:00. At 19:30 the
                                    ' opening lies behind the current time, so the result is
                                    ' False.
                                    If horario_c_inicio <= hora235959 And dato_ai < horario_c_inicio Then
                                        Return False
                                    End If
                                    If horario_c_inicio <= hora235959 And dato_c > horario_c_inicio Then
                                        Return False
                                    End If
                                End If
                                If dato_c > horario_c_inicio Then
                                    Return False
                                End If
                                Return True
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 2 - dia 5 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        Try
                            ' Saturday of schedule 2, with sab_ci2, sab_ap2 and ret_sal_sab.
                            If dia = 6 Then
                                If IsDBNull((rspassdm0.Fields("sab_ci2").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("sab_ci2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_c = Format(DateTime.Parse((rspassdm0.Fields("sab_ci2").Value).ToString), "HH:mm:ss")
                                    If IsDBNull((rspassdm0.Fields("ret_sal_sab").Value)) = False And (rspassdm0.Fields("ret_sal_sab").Value.ToString) <> "" Then
                                        If Format(DateTime.Parse((rspassdm0.Fields("ret_sal_sab").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dato_c = Format(DateTime.Parse(SumarHoras((rspassdm0.Fields("sab_ci2").Value).ToString, (rspassdm0.Fields("ret_sal_sab").Value).ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If IsDBNull((rspassdm0.Fields("sab_ap2").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("sab_ap2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_ai = Format(DateTime.Parse((rspassdm0.Fields("sab_ap2").Value).ToString), "HH:mm:ss")
                                End If
                                If dato_ai > dato_c Then
                                    Dim hora235959 As Date
                                    hora235959 = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If horario_c_inicio <= hora235959 And dato_ai < horario_c_inicio Then
                                        Return False
                                    End If
                                    If horario_c_inicio <= hora235959 And dato_c > horario_c_inicio Then
                                        Return False
                                    End If
                                End If
                                ' For example, Saturday close 13:00 with no delay and now 12:00:
                                ' the result is False.
                                If dato_c > horario_c_inicio Then
                                    Return False
                                End If
                                Return True
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 2 - dia 6 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        Try
                            ' Sunday of schedule 2, with dom_ci2, dom_ap2 and ret_sal_dom.
                            If dia = 7 Then
                                If IsDBNull((rspassdm0.Fields("dom_ci2").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("dom_ci2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_c = Format(DateTime.Parse((rspassdm0.Fields("dom_ci2").Value).ToString), "HH:mm:ss")
                                    If IsDBNull((rspassdm0.Fields("ret_sal_dom").Value)) = False And (rspassdm0.Fields("ret_sal_dom").Value.ToString) <> "" Then
                                        If Format(DateTime.Parse((rspassdm0.Fields("ret_sal_dom").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dato_c = Format(DateTime.Parse(SumarHoras((rspassdm0.Fields("dom_ci2").Value).ToString, (rspassdm0.Fields("ret_sal_dom").Value).ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If IsDBNull((rspassdm0.Fields("dom_ap2").Value)) = False AndAlso Format(DateTime.Parse((rspassdm0.Fields("dom_ap2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dato_ai = Format(DateTime.Parse((rspassdm0.Fields("dom_ap2").Value).ToString), "HH:mm:ss")
                                End If
                                If dato_ai > dato_c Then
                                    Dim hora235959 As Date
                                    hora235959 = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If horario_c_inicio <= hora235959 And dato_ai < horario_c_inicio Then
                                        Return False
                                    End If
                                    If horario_c_inicio <= hora235959 And dato_c > horario_c_inicio Then
                                        Return False
                                    End If
                                End If
                                ' Last check in the function that can return False directly. Past
                                ' it, only True is returned for Sunday.
                                If dato_c > horario_c_inicio Then
                                    Return False
                                End If
                                Return True
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Like the other day handlers, it logs and lets control fall to the
                            ' normal exit with False.
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 2 - dia 7     - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                    End If
                End If
            End If
            ' Normal exit, reached with no row, both schedules disabled, schedule 1 jumping on
            ' with schedule 2 disabled, or day errors.
            rspassdm0.Close()
            ' Explicit False for every path that got here without a Return.
            pasada_cierre = False
        Catch ex As Exception
            Err.Clear()
            ' Outer handler for failures outside the per-day Try blocks, such as the query itself
            ' or reading an activo field. The recordset is cleaned up before logging.
            If Not rspassdm0 Is Nothing Then
                ' State above zero means the recordset is not closed, so Close is only called on
                ' an open one.
                If rspassdm0.State > 0 Then
                    rspassdm0.Filter = ""
                    rspassdm0.Close()
                End If
                ' Drops the reference once the recordset has been closed.
                rspassdm0 = Nothing
            End If
            ' Logs the failure with account and partition. The second call logs the same message
            ' with only the function name. The result stays False.
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - Pasada Cierre -  -  Cuenta - " & cuenta_m0 & " num_part - " & num_part_m0)
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre")
        Finally
            If Not rspassdm0 Is Nothing Then
                If rspassdm0.State > 0 Then
                    rspassdm0.Close()
                End If
            End If
        End Try
    End Function
End Module
