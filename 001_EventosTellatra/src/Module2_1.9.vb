Imports ADODB
Partial Module Module2_1

    ''' <summary>
    ''' Decides whether the closing point of today's shift has passed for one account and partition,
    ''' returning True only when it has. It reads the first matching horario row and uses the
    ''' weekday number to pick today's columns. Shift 1 and then shift 2 go through the same steps:
    ''' take the closing time, replace it with the SumarHoras result when a delay is set, take the
    ''' opening time, and compare both with the current local time of day. A True from either shift
    ''' returns at once (from shift 1 only when shift 2 is inactive); a False from shift 1 falls
    ''' through so shift 2 can still decide. Errors
    ''' inside one day's block are logged and evaluation goes on, and any other error is logged
    ''' while the result stays False.
    ''' </summary>
    Private Function pasada_cierre(ByVal cuenta_m1 As String, ByVal num_part_m1 As String) As Boolean
        ' Only the first record is ever read, so duplicate horario rows for the same account and
        ' partition are ignored.
        Dim rs As Recordset
        ' Only the day block whose number equals dia does any work; the other six blocks of each
        ' shift are skipped by their If test.
        Dim dia As Integer
        ' Both shifts share these two variables and nothing resets them between shifts. A shift-2
        ' column holding 00:00:00 therefore leaves the value set by shift 1 in place. Before any
        ' assignment they hold the DateTime default, whose time of day is 00:00:00 on the same
        ' base date that the converted time strings get.
        Dim hora_jor_fin, hora_jor_ini As DateTime
        ' Nothing in the function changes this value, so every "not yet closed" branch that
        ' returns it yields False.
        Dim bar_eve As Boolean = False

        rs = New Recordset
        ' Default result. Every path except the explicit True assignments ends with this False,
        ' including the outer error handler, which does not assign a result.
        pasada_cierre = False
        Try
            ' Weekday with FirstDayOfWeek.Monday gives 1 for Monday through 7 for Sunday, the
            ' numbering the day blocks test.
            dia = Weekday(Now, FirstDayOfWeek.Monday)
            Dim fecha As DateTime = Now
            ' The round trip to UTC and back to local yields the local time again. Only the local
            ' clock reading is used below.
            fecha = fecha.ToUniversalTime()
            ' The HH:mm:ss string is converted back into a DateTime that keeps only the time of
            ' day. For example, 14:05:30 on any date becomes 14:05:30 on the base date, so every
            ' comparison below is by time of day alone.
            Dim time As DateTime = Format(fecha.ToLocalTime(), "HH:mm:ss")
            ' Single quotes in both keys are doubled before they go into the SQL text. dbs is an
            ' open connection defined outside this function.
            rs.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m1, "'", "''") & "' and num_part = '" & Replace(num_part_m1, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' With no horario row nothing is checked, and control drops to the end of the
            ' function, which returns False.
            If Not rs.EOF Then
                '====================================================> Algoritmo para realizar el cierre Automatico de jornadas
                '         1 ==> Lunes
                '         2 ==> Martes
                '         3 ==> Miercoles
                '         4 ==> Jueves
                '         5 ==> Viernes
                '         6 ==> Sabado
                '         7 ==> Domingo
                'Verificando Si es activa jornada 1
                If Not IsDBNull(rs.Fields("activo1").Value) Then
                    ' Shift 1 is evaluated only when activo1 renders as the string True. DBNull or
                    ' any other value skips all seven of its day blocks and goes straight to shift
                    ' 2.
                    If rs.Fields("activo1").Value.ToString = "True" Then
                        'Lunes
                        Try
                            ' The same steps repeat for every day and both shifts. Only the column
                            ' prefix (lun, mar, mie, jue, vie, sab, dom), the shift suffix 1 or 2,
                            ' and the exit used on the False branches differ.
                            If dia = 1 Then
                                ' A closing time equal to 00:00:00 counts as not set and leaves
                                ' hora_jor_fin unchanged. A value DateTime.Parse cannot read
                                ' throws, and the Catch of this day block logs it.
                                If Not IsDBNull(rs.Fields("lun_ci1").Value) AndAlso Format(DateTime.Parse(rs.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Stored as time of day only; for example, a stored 18:00
                                    ' becomes 18:00:00 on the base date.
                                    hora_jor_fin = Format(DateTime.Parse(rs.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                    ' The delay column belongs to the day, not the shift, so
                                    ' ret_sal_lun also shifts the closing time of shift 2 on
                                    ' Monday.
                                    If Not IsDBNull(rs.Fields("ret_sal_lun").Value) And rs.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        ' A delay of 00:00:00 means no delay, and the plain
                                        ' closing time stays in hora_jor_fin.
                                        If Format(DateTime.Parse(rs.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' hora_jor_fin becomes the time SumarHoras returns for
                                            ' the closing time and the delay. When it returns
                                            ' their sum, closing 18:00 with delay 00:30 gives
                                            ' 18:30, and True is reached half an hour later.
                                            hora_jor_fin = Format(DateTime.Parse(SumarHoras(rs.Fields("lun_ci1").Value.ToString, rs.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                End If
                                ' The opening time is read after the closing time. Midnight again
                                ' counts as not set: hora_jor_ini keeps 00:00:00, which is never
                                ' greater than hora_jor_fin, so the shift is handled as a same-day
                                ' shift.
                                If Not IsDBNull(rs.Fields("lun_ap1").Value) AndAlso Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_ini = Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' An opening time later than the closing time marks a shift that
                                ' runs past midnight, for example opening 22:00 and closing 06:00.
                                ' Equal times do not enter this branch.
                                If hora_jor_ini > hora_jor_fin Then
                                    ' Both guarded tests below apply while the current time
                                    ' is at or before this value, so 23:59:59 is still covered.
                                    Dim time_max As DateTime = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Evening part of an overnight shift: with opening 22:00 and
                                    ' current time 23:10, the shift is still open, so the result
                                    ' is False.
                                    If (time <= time_max) And (hora_jor_ini < time) Then
                                        pasada_cierre = bar_eve
                                        ' Exit Try leaves only this day block. The later shift-1
                                        ' blocks fail their dia test, so shift 2 is still
                                        ' evaluated before the function returns.
                                        Exit Try
                                    Else
                                        ' Early-morning part: opening 22:00, closing 06:00 and
                                        ' current time 03:00 fails the previous test, since 22:00
                                        ' is not before 03:00. The closing time 06:00 is still
                                        ' ahead, so the result is False.
                                        If (time <= time_max) And (hora_jor_fin > time) Then
                                            pasada_cierre = bar_eve
                                            Exit Try
                                        End If
                                    End If
                                End If
                                ' Same-day test, also reached by overnight shifts that passed both
                                ' tests above. With opening 08:00 and closing 18:00, 17:00 gives
                                ' False while 19:00 passes through. For the overnight 22:00–06:00
                                ' shift at 07:00, this test fails too, so the shift counts as
                                ' closed.
                                If hora_jor_fin > time Then
                                    pasada_cierre = bar_eve
                                    Exit Try
                                End If
                                ' Reached only when hora_jor_fin is not after the current time.
                                ' Equality counts as passed: at 18:00:00 with closing 18:00:00 the
                                ' result is True. With shift 2 active, shift 2 gives the answer.
                                If Not IsDBNull(rs.Fields("activo2").Value) AndAlso rs.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function

                            End If

                        Catch ex As Exception
                            ' Err.Clear resets the Visual Basic Err object so the handled
                            ' exception leaves no pending error state behind.
                            Err.Clear()
                            ' The log entry names shift 1, day 1, the account and the partition.
                            ' Execution then continues with the Tuesday block and, after Sunday,
                            ' with shift 2.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - Pasada Cierre - Activo 1 -  Dia 1 - " & " Cuenta - " & cuenta_m1 & " num_part - " & num_part_m1)
                        End Try

                        'Martes
                        Try
                            ' Tuesday block: the same steps with the mar columns and the
                            ' ret_sal_mar delay.
                            If dia = 2 Then
                                If Not IsDBNull(rs.Fields("mar_ci1").Value) AndAlso Format(DateTime.Parse(rs.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_fin = Format(DateTime.Parse(rs.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs.Fields("ret_sal_mar").Value) And rs.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        Format(DateTime.Parse(rs.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss")
                                        If Format(DateTime.Parse(rs.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Example: closing 20:00 with delay 01:00, with
                                            ' SumarHoras returning their sum, gives 21:00. At
                                            ' 20:30 the test below still yields False, and at
                                            ' 21:00 the block returns True.
                                            hora_jor_fin = Format(DateTime.Parse(SumarHoras(rs.Fields("mar_ci1").Value.ToString, rs.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                End If
                                If Not IsDBNull(rs.Fields("mar_ap1").Value) AndAlso Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_ini = Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' When opening and closing are equal, for example both 09:00, this
                                ' branch is skipped. The shift counts as closed from 09:00 onward
                                ' and as open before it.
                                If hora_jor_ini > hora_jor_fin Then
                                    Dim time_max As DateTime = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If (time <= time_max) And (hora_jor_ini < time) Then
                                        pasada_cierre = bar_eve
                                        Exit Try
                                    Else
                                        If (time <= time_max) And (hora_jor_fin > time) Then
                                            pasada_cierre = bar_eve
                                            Exit Try
                                        End If
                                    End If
                                End If
                                ' Any time strictly before the closing time keeps the result False
                                ' for shift 1; shift 2 may still decide.
                                If hora_jor_fin > time Then
                                    pasada_cierre = bar_eve
                                    Exit Try
                                End If
                                ' At this point the current time is at or after the closing time,
                                ' either directly or after both overnight tests failed.
                                If Not IsDBNull(rs.Fields("activo2").Value) AndAlso rs.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The message is logged and the day's evaluation is dropped. The
                            ' result remains whatever the earlier steps left, which is False at
                            ' this point.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - Pasada Cierre - Activo 1 -  Dia 2 - " & " Cuenta - " & cuenta_m1 & " num_part - " & num_part_m1)
                        End Try

                        'Miercoles
                        Try
                            ' Wednesday block, using the mie columns and ret_sal_mie.
                            If dia = 3 Then
                                If Not IsDBNull(rs.Fields("mie_ci1").Value) AndAlso Format(DateTime.Parse(rs.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Because hora_jor_fin is only assigned when this column is
                                    ' not midnight, a shift with both columns at 00:00:00 keeps
                                    ' midnight in both variables. No test below then holds, and
                                    ' the block returns True.
                                    hora_jor_fin = Format(DateTime.Parse(rs.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs.Fields("ret_sal_mie").Value) And rs.Fields("ret_sal_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_jor_fin = Format(DateTime.Parse(SumarHoras(rs.Fields("mie_ci1").Value.ToString, rs.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                End If
                                If Not IsDBNull(rs.Fields("mie_ap1").Value) AndAlso Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_ini = Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' For an overnight Wednesday shift, only Wednesday's columns are
                                ' consulted. The early-morning part tested here is the morning of
                                ' the current day, judged against Wednesday's own opening and
                                ' closing.
                                If hora_jor_ini > hora_jor_fin Then
                                    Dim time_max As DateTime = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If (time <= time_max) And (hora_jor_ini < time) Then
                                        pasada_cierre = bar_eve
                                        Exit Try
                                    Else
                                        If (time <= time_max) And (hora_jor_fin > time) Then
                                            pasada_cierre = bar_eve
                                            Exit Try
                                        End If
                                    End If
                                End If
                                ' With opening 07:00 and closing 15:00, 14:59:59 gives False and
                                ' 15:00:00 falls through to True.
                                If hora_jor_fin > time Then
                                    pasada_cierre = bar_eve
                                    Exit Try
                                End If
                                If Not IsDBNull(rs.Fields("activo2").Value) AndAlso rs.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The log entry names the function, shift 1, day 3, the account and
                            ' the partition. Evaluation goes on with the later blocks.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_cierre - activo 1 - dia 3 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try

                        'Jueves
                        Try
                            ' Thursday block, using the jue columns and ret_sal_jue.
                            If dia = 4 Then
                                If Not IsDBNull(rs.Fields("jue_ci1").Value) AndAlso Format(DateTime.Parse(rs.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_fin = Format(DateTime.Parse(rs.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs.Fields("ret_sal_jue").Value) And rs.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Overnight example with a delay: opening 21:00,
                                            ' closing 05:00 and delay 00:15 give 05:15 when
                                            ' SumarHoras returns the sum. At 05:10 the
                                            ' early-morning test yields False; at 05:20 every test
                                            ' fails and the block returns True.
                                            hora_jor_fin = Format(DateTime.Parse(SumarHoras(rs.Fields("jue_ci1").Value.ToString, rs.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                End If
                                If Not IsDBNull(rs.Fields("jue_ap1").Value) AndAlso Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_ini = Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' The comparison sees only times of day, so whether the shift
                                ' crosses midnight is decided solely by opening versus closing in
                                ' the same row.
                                If hora_jor_ini > hora_jor_fin Then
                                    Dim time_max As DateTime = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If (time <= time_max) And (hora_jor_ini < time) Then
                                        pasada_cierre = bar_eve
                                        Exit Try
                                    Else
                                        If (time <= time_max) And (hora_jor_fin > time) Then
                                            pasada_cierre = bar_eve
                                            Exit Try
                                        End If
                                    End If
                                End If
                                If hora_jor_fin > time Then
                                    pasada_cierre = bar_eve
                                    Exit Try
                                End If
                                ' True ends the function immediately when shift 2 is not active;
                                ' with shift 2 active, shift 2 gives the answer.
                                If Not IsDBNull(rs.Fields("activo2").Value) AndAlso rs.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with day 4; processing continues with Friday's block and then
                            ' shift 2.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_cierre - activo 1 - dia 4 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try

                        'Viernes
                        Try
                            ' Friday block, using the vie columns and ret_sal_vie.
                            If dia = 5 Then
                                If Not IsDBNull(rs.Fields("vie_ci1").Value) AndAlso Format(DateTime.Parse(rs.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' dia is recomputed on every call, so after midnight a
                                    ' same-day Friday shift is no longer checked. At 00:30 on
                                    ' Saturday the sab columns decide instead.
                                    hora_jor_fin = Format(DateTime.Parse(rs.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs.Fields("ret_sal_vie").Value) And rs.Fields("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_jor_fin = Format(DateTime.Parse(SumarHoras(rs.Fields("vie_ci1").Value.ToString, rs.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                End If
                                If Not IsDBNull(rs.Fields("vie_ap1").Value) AndAlso Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_ini = Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' A same-day shift such as 08:00–18:00 skips this branch entirely,
                                ' and only the test against hora_jor_fin below matters.
                                If hora_jor_ini > hora_jor_fin Then
                                    Dim time_max As DateTime = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If (time <= time_max) And (hora_jor_ini < time) Then
                                        pasada_cierre = bar_eve
                                        Exit Try
                                    Else
                                        If (time <= time_max) And (hora_jor_fin > time) Then
                                            pasada_cierre = bar_eve
                                            Exit Try
                                        End If
                                    End If
                                End If
                                ' With closing 18:00, any time from 00:00:00 to 17:59:59 is
                                ' treated as before closing, so early-morning calls on Friday also
                                ' give False.
                                If hora_jor_fin > time Then
                                    pasada_cierre = bar_eve
                                    Exit Try
                                End If
                                If Not IsDBNull(rs.Fields("activo2").Value) AndAlso rs.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with day 5; the later blocks still run.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_cierre - activo 1 - dia 5 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try

                        'Sabado
                        Try
                            ' Saturday block, using the sab columns and ret_sal_sab.
                            If dia = 6 Then
                                If Not IsDBNull(rs.Fields("sab_ci1").Value) AndAlso Format(DateTime.Parse(rs.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' An overnight Saturday shift is judged only on Saturday. At
                                    ' 03:00 on Sunday, dia is 7 and the dom columns decide, so the
                                    ' morning end of Saturday's shift is not seen here.
                                    hora_jor_fin = Format(DateTime.Parse(rs.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs.Fields("ret_sal_sab").Value) And rs.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_jor_fin = Format(DateTime.Parse(SumarHoras(rs.Fields("sab_ci1").Value.ToString, rs.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                End If
                                If Not IsDBNull(rs.Fields("sab_ap1").Value) AndAlso Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_ini = Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Opening 23:00 and closing 01:00 is an overnight shift. At 23:30
                                ' the evening test gives False, at 00:30 the morning test gives
                                ' False, and at 01:30 the block returns True.
                                If hora_jor_ini > hora_jor_fin Then
                                    Dim time_max As DateTime = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If (time <= time_max) And (hora_jor_ini < time) Then
                                        pasada_cierre = bar_eve
                                        Exit Try
                                    Else
                                        If (time <= time_max) And (hora_jor_fin > time) Then
                                            pasada_cierre = bar_eve
                                            Exit Try
                                        End If
                                    End If
                                End If
                                ' Reached by same-day shifts and by overnight shifts outside both
                                ' open windows.
                                If hora_jor_fin > time Then
                                    pasada_cierre = bar_eve
                                    Exit Try
                                End If
                                If Not IsDBNull(rs.Fields("activo2").Value) AndAlso rs.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with day 6; Sunday's block and shift 2 still follow.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_cierre - activo 1 - dia 6 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try

                        'Domingo
                        Try
                            ' Sunday block, the last for shift 1. After it, control reaches the
                            ' activo2 check whether shift 1 gave False, failed, was inactive or
                            ' found closing passed with shift 2 active.
                            If dia = 7 Then
                                If Not IsDBNull(rs.Fields("dom_ci1").Value) AndAlso Format(DateTime.Parse(rs.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Sunday uses dom_ci1 and ret_sal_dom; a midnight closing time
                                    ' keeps the previous value of hora_jor_fin.
                                    hora_jor_fin = Format(DateTime.Parse(rs.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs.Fields("ret_sal_dom").Value) And rs.Fields("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_jor_fin = Format(DateTime.Parse(SumarHoras(rs.Fields("dom_ci1").Value.ToString, rs.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                End If
                                If Not IsDBNull(rs.Fields("dom_ap1").Value) AndAlso Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_ini = Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' The overnight logic is identical to the other days; only the
                                ' columns differ.
                                If hora_jor_ini > hora_jor_fin Then
                                    Dim time_max As DateTime = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If (time <= time_max) And (hora_jor_ini < time) Then
                                        pasada_cierre = bar_eve
                                        Exit Try
                                    Else
                                        If (time <= time_max) And (hora_jor_fin > time) Then
                                            pasada_cierre = bar_eve
                                            Exit Try
                                        End If
                                    End If
                                End If
                                If hora_jor_fin > time Then
                                    pasada_cierre = bar_eve
                                    Exit Try
                                End If
                                ' True for Sunday's shift 1 returns at once unless shift 2 is active.
                                If Not IsDBNull(rs.Fields("activo2").Value) AndAlso rs.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with day 7 for shift 1. The function then moves to shift 2.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_cierre - activo 1 - dia 7 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                    End If
                End If

                ' Shift 2 runs only when shift 1 has not returned True. Its blocks exit the
                ' function on both outcomes, so an active shift 2 for today fixes the result even
                ' after shift 1 gave False.
                If Not IsDBNull(rs.Fields("activo2").Value) Then
                    ' Like activo1, only the string form True enables this shift.
                    If rs.Fields("activo2").Value.ToString = "True" Then
                        'Lunes
                        Try
                            ' Monday for shift 2 reads lun_ci2 and lun_ap2 but applies the same
                            ' ret_sal_lun delay that shift 1 uses.
                            If dia = 1 Then
                                If Not IsDBNull(rs.Fields("lun_ci2").Value) AndAlso Format(DateTime.Parse(rs.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' If lun_ci2 is 00:00:00, hora_jor_fin still holds shift 1's
                                    ' Monday closing time, because the variable is not reset.
                                    hora_jor_fin = Format(DateTime.Parse(rs.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs.Fields("ret_sal_lun").Value) And rs.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_jor_fin = Format(DateTime.Parse(SumarHoras(rs.Fields("lun_ci2").Value.ToString, rs.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs.Fields("lun_ap2").Value) AndAlso Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_ini = Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Same overnight detection as in shift 1, for example opening
                                ' 20:00 and closing 02:00.
                                If hora_jor_ini > hora_jor_fin Then
                                    Dim time_max As DateTime = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If (time <= time_max) And (hora_jor_ini < time) Then
                                        pasada_cierre = bar_eve
                                        ' Unlike shift 1, this returns False immediately instead
                                        ' of leaving the block.
                                        Exit Function
                                    Else
                                        If (time <= time_max) And (hora_jor_fin > time) Then
                                            pasada_cierre = bar_eve
                                            Exit Function
                                        End If
                                    End If
                                End If
                                ' With shift 1 inactive and shift 2 set to 15:00–19:00, 18:00
                                ' gives False here.
                                If hora_jor_fin > time Then
                                    pasada_cierre = bar_eve
                                    Exit Function
                                End If
                                ' At 19:30 in the same example, every test fails and the function
                                ' returns True.
                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with shift 2, day 1. Execution moves through the remaining
                            ' shift-2 blocks and reaches the end, which returns False.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_cierre - activo 2 - dia 1 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try

                        'Martes
                        Try
                            ' Tuesday for shift 2, with the mar ...2 columns and the shared
                            ' ret_sal_mar delay.
                            If dia = 2 Then
                                If Not IsDBNull(rs.Fields("mar_ci2").Value) AndAlso Format(DateTime.Parse(rs.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_fin = Format(DateTime.Parse(rs.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs.Fields("ret_sal_mar").Value) And rs.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The Tuesday delay is applied to shift 2's closing
                                            ' time in the same way as to shift 1's.
                                            hora_jor_fin = Format(DateTime.Parse(SumarHoras(rs.Fields("mar_ci2").Value.ToString, rs.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                End If
                                If Not IsDBNull(rs.Fields("mar_ap2").Value) AndAlso Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_ini = Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' An overnight Tuesday shift 2 is handled like shift 1 but returns
                                ' directly on every branch.
                                If hora_jor_ini > hora_jor_fin Then
                                    Dim time_max As DateTime = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If (time <= time_max) And (hora_jor_ini < time) Then
                                        pasada_cierre = bar_eve
                                        Exit Function
                                    Else
                                        If (time <= time_max) And (hora_jor_fin > time) Then
                                            pasada_cierre = bar_eve
                                            Exit Function
                                        End If
                                    End If
                                End If
                                ' With shift 1 active and already past its own closing point, this
                                ' line is still reached, because shift 1 leaves the answer to shift 2.
                                If hora_jor_fin > time Then
                                    pasada_cierre = bar_eve
                                    Exit Function
                                End If
                                ' True here means shift 2's closing point has passed, whatever shift 1
                                ' found for today.
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with shift 2, day 2.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_cierre - activo 2 - dia 2 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try

                        'Miercoles
                        Try
                            ' Wednesday for shift 2, using mie_ci2, mie_ap2 and ret_sal_mie.
                            If dia = 3 Then
                                If Not IsDBNull(rs.Fields("mie_ci2").Value) AndAlso Format(DateTime.Parse(rs.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_fin = Format(DateTime.Parse(rs.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs.Fields("ret_sal_mie").Value) And rs.Fields("ret_sal_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_jor_fin = Format(DateTime.Parse(SumarHoras(rs.Fields("mie_ci2").Value.ToString, rs.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                End If
                                If Not IsDBNull(rs.Fields("mie_ap2").Value) AndAlso Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_ini = Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' If mie_ap2 is 00:00:00, hora_jor_ini may still hold shift 1's
                                ' opening time, and that value takes part in this comparison.
                                If hora_jor_ini > hora_jor_fin Then
                                    Dim time_max As DateTime = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If (time <= time_max) And (hora_jor_ini < time) Then
                                        pasada_cierre = bar_eve
                                        Exit Function
                                    Else
                                        If (time <= time_max) And (hora_jor_fin > time) Then
                                            pasada_cierre = bar_eve
                                            Exit Function
                                        End If
                                    End If
                                End If
                                ' Closing times exactly equal to the current time fall through to
                                ' True.
                                If hora_jor_fin > time Then
                                    pasada_cierre = bar_eve
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with shift 2, day 3.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_cierre - activo 2 - dia 3 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try

                        'Jueves
                        Try
                            ' Thursday for shift 2, with jue_ci2, jue_ap2 and ret_sal_jue.
                            If dia = 4 Then
                                If Not IsDBNull(rs.Fields("jue_ci2").Value) AndAlso Format(DateTime.Parse(rs.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_fin = Format(DateTime.Parse(rs.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs.Fields("ret_sal_jue").Value) And rs.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_jor_fin = Format(DateTime.Parse(SumarHoras(rs.Fields("jue_ci2").Value.ToString, rs.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                End If
                                If Not IsDBNull(rs.Fields("jue_ap2").Value) AndAlso Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_ini = Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' With opening 18:00 and closing 02:00, 19:00 and 01:00 give
                                ' False, while 03:00 gives True.
                                If hora_jor_ini > hora_jor_fin Then
                                    Dim time_max As DateTime = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If (time <= time_max) And (hora_jor_ini < time) Then
                                        pasada_cierre = bar_eve
                                        Exit Function
                                    Else
                                        If (time <= time_max) And (hora_jor_fin > time) Then
                                            pasada_cierre = bar_eve
                                            Exit Function
                                        End If
                                    End If
                                End If
                                If hora_jor_fin > time Then
                                    pasada_cierre = bar_eve
                                    Exit Function
                                End If
                                ' Returns True for Thursday's shift 2.
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with shift 2, day 4.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_cierre - activo 2 - dia 4 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try

                        'Viernes
                        Try
                            ' Friday for shift 2, with vie_ci2, vie_ap2 and ret_sal_vie.
                            If dia = 5 Then
                                If Not IsDBNull(rs.Fields("vie_ci2").Value) AndAlso Format(DateTime.Parse(rs.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_fin = Format(DateTime.Parse(rs.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs.Fields("ret_sal_vie").Value) And rs.Fields("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_jor_fin = Format(DateTime.Parse(SumarHoras(rs.Fields("vie_ci2").Value.ToString, rs.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                End If
                                If Not IsDBNull(rs.Fields("vie_ap2").Value) AndAlso Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_ini = Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' The same time-of-day comparisons apply; Friday's shift 2 is
                                ' checked only while dia is 5.
                                If hora_jor_ini > hora_jor_fin Then
                                    Dim time_max As DateTime = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If (time <= time_max) And (hora_jor_ini < time) Then
                                        pasada_cierre = bar_eve
                                        Exit Function
                                    Else
                                        If (time <= time_max) And (hora_jor_fin > time) Then
                                            pasada_cierre = bar_eve
                                            Exit Function
                                        End If
                                    End If
                                End If
                                If hora_jor_fin > time Then
                                    pasada_cierre = bar_eve
                                    Exit Function
                                End If
                                ' Returns True for Friday's shift 2.
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with shift 2, day 5.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_cierre - activo 2 - dia 5 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try

                        'Sabado
                        Try
                            ' Saturday for shift 2, with sab_ci2, sab_ap2 and ret_sal_sab.
                            If dia = 6 Then
                                If Not IsDBNull(rs.Fields("sab_ci2").Value) AndAlso Format(DateTime.Parse(rs.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_fin = Format(DateTime.Parse(rs.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs.Fields("ret_sal_sab").Value) And rs.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_jor_fin = Format(DateTime.Parse(SumarHoras(rs.Fields("sab_ci2").Value.ToString, rs.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                End If
                                If Not IsDBNull(rs.Fields("sab_ap2").Value) AndAlso Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_ini = Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Overnight handling is as for the other days; only Saturday's
                                ' columns are read.
                                If hora_jor_ini > hora_jor_fin Then
                                    Dim time_max As DateTime = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If (time <= time_max) And (hora_jor_ini < time) Then
                                        pasada_cierre = bar_eve
                                        Exit Function
                                    Else
                                        If (time <= time_max) And (hora_jor_fin > time) Then
                                            pasada_cierre = bar_eve
                                            Exit Function
                                        End If
                                    End If
                                End If
                                If hora_jor_fin > time Then
                                    pasada_cierre = bar_eve
                                    Exit Function
                                End If
                                ' Returns True for Saturday's shift 2.
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with shift 2, day 6.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_cierre - activo 2 - dia 6 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try

                        'Domingo
                        Try
                            ' Sunday for shift 2, with dom_ci2, dom_ap2 and ret_sal_dom.
                            If dia = 7 Then
                                If Not IsDBNull(rs.Fields("dom_ci2").Value) AndAlso Format(DateTime.Parse(rs.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_fin = Format(DateTime.Parse(rs.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs.Fields("ret_sal_dom").Value) And rs.Fields("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_jor_fin = Format(DateTime.Parse(SumarHoras(rs.Fields("dom_ci2").Value.ToString, rs.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                End If
                                If Not IsDBNull(rs.Fields("dom_ap2").Value) AndAlso Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_jor_ini = Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Last overnight check of the function; any outcome below ends it.
                                If hora_jor_ini > hora_jor_fin Then
                                    Dim time_max As DateTime = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If (time <= time_max) And (hora_jor_ini < time) Then
                                        pasada_cierre = bar_eve
                                        Exit Function
                                    Else
                                        If (time <= time_max) And (hora_jor_fin > time) Then
                                            pasada_cierre = bar_eve
                                            Exit Function
                                        End If
                                    End If
                                End If
                                If hora_jor_fin > time Then
                                    pasada_cierre = bar_eve
                                    Exit Function
                                End If
                                ' Returns True for Sunday's shift 2.
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with shift 2, day 7; control then reaches the closing steps
                            ' at the end of the function.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_cierre - activo 2 - dia 7     - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                    End If
                End If
            End If
            ' Reached when no row exists, neither shift is active, no matching day block finished,
            ' or shift 1 gave False with shift 2 inactive.
            rs.Close()
            ' Forces False for every fall-through case, so a False left by shift 1 is returned as
            ' False.
            pasada_cierre = False
        Catch ex As Exception
            ' Handles failures outside the day blocks, such as the query or the activo reads,
            ' before any True was set.
            Err.Clear()
            ' The recordset is closed only while its State is above zero (open), then released.
            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    rs.Filter = ""
                    rs.Close()
                End If
                rs = Nothing
            End If
            ' The failure is logged twice: once with the account and partition, and once with the
            ' function name alone. The result remains the False default.
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - Pasada Cierre -  -  Cuenta - " & cuenta_m1 & " num_part - " & num_part_m1)
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_cierre")
        Finally
            If Not rs Is Nothing AndAlso rs.State > 0 Then rs.Close()
        End Try
    End Function

End Module
