' Decides whether an account partition is in a closed period by reading the first horario row for
' it over dbs and comparing the local time of day with today's closing and opening times. Control
' passes from the query to the schedule 1 day block that matches the weekday, then to the matching
' schedule 2 block. Each block turns the closing field plus the day's exit delay (combined through
' SumarHoras) and the opening field into time-of-day values. Schedule 1 blocks leave with Exit Try
' so that schedule 2 can still decide, while schedule 2 blocks leave with Exit Function. Errors
' inside a day block are logged and skipped, and the outer Finally closes any recordset still
' open.
Partial Module Module2

    ''' <summary>
    ''' Returns True when the current local time of day falls inside today's closed period for
    ''' schedule 1 or schedule 2 of this account and partition. Otherwise it returns False. That
    ''' includes the cases where no row matches, where a schedule is inactive, and where a step
    ''' throws. Only the first row of the query result is read. Schedule 1 is tested before schedule
    ''' 2. A True from schedule 1 returns at once unless schedule 2 is active, while a False from it
    ''' falls through so schedule 2
    ''' still decides. Every time value is formatted as "HH:mm:ss" and converted back to Date, so
    ''' all comparisons are between times of day and never across days.
    ''' </summary>
    Private Function pasada_cierre(ByVal cuenta_m0 As String, ByVal num_part_m0 As String) As Boolean
        ' The one recordset for this call. It is opened once and read only through the named
        ' Fields of its current row. It is closed in one of three places: on the normal path at
        ' the end of the outer Try, in the outer Catch, or by Finally when a day block leaves
        ' early with Exit Function.
        Dim rs_horario As ADODB.Recordset
        Dim sql_horario As String

        ' Created before the Try so the outer handler always has an object to work with.
        rs_horario = New ADODB.Recordset()
        ' False is the default answer. Each day block changes it only on its own path, and a block
        ' that throws leaves it as it was.
        pasada_cierre = False
        ' dia picks exactly one day block in each schedule. Every block starts with If dia = n for
        ' n from 1 to 7, so on any call the six other blocks find their test false and do nothing,
        ' and their Catch handlers cannot run.
        Dim dia As Integer
        Dim hora_actual As DateTime
        ' The outer Try covers the work outside the day blocks: opening the query, the EOF test,
        ' and the activo1 and activo2 gate lookups. If one of those throws, for example because a
        ' column name is missing from the row, the outer Catch logs it and the result stays False.
        ' Errors raised inside a day block are caught by that block's own Try and never reach
        ' here.
        Try
            ' With Monday as the first day, Weekday returns 1 for Monday through 7 for Sunday.
            ' That is why dia 1 selects the lun_ fields and dia 7 the dom_ fields.
            dia = Weekday(Now, FirstDayOfWeek.Monday)
            ' The UTC round trip ends back in local time, so hora_actual ends up holding local
            ' wall-clock time.
            hora_actual = Now.ToUniversalTime()
            ' Formatting to "HH:mm:ss" and converting the string back to Date (implicitly, Option
            ' Strict Off) drops the calendar date and keeps only the time of day. The schedule
            ' fields below get the same treatment, so both sides of every comparison carry the
            ' same date part. A value that still carried today's date would always compare as
            ' later.
            hora_actual = Format(hora_actual.ToLocalTime, "HH:mm:ss")

            ' Each single quote in the account and partition is doubled so it stays inside the SQL
            ' string literal instead of ending it.
            sql_horario = "select * from horario where cuenta_mst = '" & Replace(cuenta_m0, "'", "''") & "' and num_part = '" & Replace(num_part_m0, "'", "''") & "'"

            ' The row is only read here, never written.
            rs_horario.Open(sql_horario, dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' When no schedule row matches, both schedules are skipped and the function returns
            ' False at the end.
            If Not rs_horario.EOF Then
                'Activo 1 '-------------------------------------------------------------------------------------------------
                If Not IsDBNull(rs_horario.Fields("activo1").Value) Then
                    ' Only the exact text "True" enables schedule 1. Any other text, such as "1",
                    ' leaves it off.
                    If rs_horario.Fields("activo1").Value.ToString = "True" Then
                        'el lunes '------------------------------------------------------------------------
                        Try
                            ' Schedule 1, Monday. The same block shape repeats for every day and
                            ' both schedules. Only the field prefixes, the 1 or 2 suffix and the
                            ' exit statements differ.
                            If dia = 1 Then
                                ' In every day block, dia1_inicio ends up holding the start of the
                                ' closed period, which is the closing time moved by any exit
                                ' delay. dia1_termino holds its end, the opening time. Both begin
                                ' at the default Date, which the comparisons below treat as
                                ' 00:00:00 because the formatted values carry the same date part.
                                Dim dia1_inicio As Date
                                ' dia1_termino is assigned only from the opening field and is
                                ' never moved by the exit delay, so for Monday only lun_ap1 sets
                                ' where the closed period ends.
                                Dim dia1_termino As Date
                                ' A closing time of exactly 00:00:00 is treated as not set.
                                ' dia1_inicio then keeps its default Date value, which compares as
                                ' 00:00:00 on the same date part as hora_actual. An unset closing
                                ' time therefore acts like a closing at midnight.
                                If Not IsDBNull(rs_horario.Fields("lun_ci1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' DateTime.Parse reads the field's text using the current
                                    ' culture, and the "HH:mm:ss" format then drops whatever date
                                    ' part that text had. Example: a value whose text parses to
                                    ' 18:30:00 gives dia1_inicio 18:30:00. Text that does not
                                    ' parse throws a FormatException, which this block's Catch
                                    ' logs, and pasada_cierre keeps its current value.
                                    dia1_inicio = Format(DateTime.Parse(rs_horario.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                    ' ----------------------------------------------------------------------------------------------
                                    If Not IsDBNull(rs_horario.Fields("ret_sal_lun").Value) And rs_horario.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        ' The exit delay is applied only when it is present,
                                        ' non-empty and not 00:00:00. Otherwise the plain closing
                                        ' time stands.
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The value SumarHoras builds from the closing time
                                            ' and the exit delay replaces the closing time in
                                            ' every comparison below. ret_sal_lun is kept per day,
                                            ' not per schedule, so schedule 2 reads the same field
                                            ' on Monday.
                                            dia1_inicio = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("lun_ci1").Value.ToString, rs_horario.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' ----------------------------------------------------------------------------------------------
                                End If
                                ' As with the closing time, an opening time of 00:00:00 counts as
                                ' not set and leaves dia1_termino at 00:00:00. That value can
                                ' never exceed dia1_inicio, so the window test below is skipped.
                                If Not IsDBNull(rs_horario.Fields("lun_ap1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Example: lun_ap1 parsed as 07:45:00 gives dia1_termino
                                    ' 07:45:00. Only the closing side is shifted by the exit
                                    ' delay, so this value is compared exactly as stored.
                                    dia1_termino = Format(DateTime.Parse(rs_horario.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' ------------------------------------------
                                If dia1_termino > dia1_inicio Then
                                    Dim media_noche As Date
                                    ' 23:59:59 is the last second of the day. hora_actual is at or
                                    ' below it at every moment, so the two window tests run at all
                                    ' times, that second included.
                                    media_noche = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' This is reached only when the opening comes later than the
                                    ' closing on the same day, as in a midday closure. Example:
                                    ' closing 13:00, opening 15:00. At 16:00 the opening has
                                    ' passed and the result is False. At 12:00 the closing is
                                    ' still ahead and the result is False. At 14:00 neither test
                                    ' holds, and the check below returns True. At exactly 15:00
                                    ' the strict less-than does not fire, so that second still
                                    ' counts as closed.
                                    If hora_actual <= media_noche And dia1_termino < hora_actual Then
                                        ' Leaving with Exit Try skips the final test below. That
                                        ' test would otherwise report True for any time past
                                        ' dia1_inicio, including times after the opening.
                                        pasada_cierre = False
                                        ' Schedule 1 uses Exit Try, not Exit Function, so this
                                        ' False is only provisional. Control continues through the
                                        ' later day blocks, whose dia tests fail, and then on to
                                        ' schedule 2.
                                        Exit Try
                                    ElseIf hora_actual <= media_noche And dia1_inicio > hora_actual Then
                                        ' Between these two branches, every time after
                                        ' dia1_termino or before dia1_inicio exits with False.
                                        ' Only times from dia1_inicio to dia1_termino inclusive go
                                        ' on to the final test, and there it always gives True.
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                ' When the opening is earlier than the closing, the closed period
                                ' runs past midnight, and only the part from the closing to
                                ' midnight is caught here. Example: closing 20:00, opening 08:00.
                                ' At 21:00 the result is True. At 07:00 it is False, because 20:00
                                ' is still ahead. At exactly the closing time the result is True.
                                If dia1_inicio > hora_actual Then
                                    ' This test also runs after the window block found the current
                                    ' time between dia1_inicio and dia1_termino. There dia1_inicio
                                    ' is not later than now, so the Else branch gives True.
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    ' The activo2 test here is the same exact "True" text test
                                    ' that gates schedule 2, so this Exit Try always leads into
                                    ' schedule 2 with pasada_cierre still False. Example: schedule
                                    ' 1 closes at 20:00 with no opening set, and schedule 2 closes
                                    ' at 13:00 and opens at 15:00. At 21:00 schedule 1 gets here,
                                    ' schedule 2 then finds 15:00 already passed, and the function
                                    ' returns False.
                                    If Not IsDBNull(rs_horario.Fields("activo2").Value) AndAlso rs_horario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    ' Exit Function skips the rs_horario.Close at the end of the
                                    ' outer Try. The outer Finally still runs, and it closes the
                                    ' recordset because its State is still open.
                                    pasada_cierre = True
                                    ' A True from schedule 1 ends the function at once when schedule 2
                                    ' is not active; with schedule 2 active, schedule 2 gives the answer.
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            ' Err.Clear resets the VB Err object. The exception is logged with the
                            ' schedule, day, account and partition, and checking continues with
                            ' the next block while pasada_cierre keeps its current value.
                            Err.Clear()
                            ' The context text names the schedule and the day, so a logged failure
                            ' can be matched to the block and the field group that raised it.
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - Pasada Cierre - Activo 1 -  Dia 1 -  Cuenta - " & cuenta_m0 & " num_part - " & num_part_m0)
                        End Try
                        'el martes'---------------------------------------------------------------
                        Try
                            ' Schedule 1, Tuesday. It follows the same steps and rules as Monday,
                            ' using the mar_ fields.
                            If dia = 2 Then
                                ' Tuesday's dia1_inicio and dia1_termino are new locals scoped to
                                ' this If block and separate from Monday's, so no value carries
                                ' over between day blocks.
                                Dim dia1_inicio As Date
                                Dim dia1_termino As Date
                                ' Failure example for this day: if mar_ci1 holds text that
                                ' DateTime.Parse cannot read, control jumps to this block's Catch
                                ' with pasada_cierre still False. Schedule 1 then gives no answer.
                                ' Schedule 2 decides if activo2 is "True"; otherwise the function
                                ' returns False.
                                If Not IsDBNull(rs_horario.Fields("mar_ci1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_inicio = Format(DateTime.Parse(rs_horario.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                    ' ----------------------------------------------------------------------------------------------
                                    If Not IsDBNull(rs_horario.Fields("ret_sal_mar").Value) And rs_horario.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        Format(DateTime.Parse(rs_horario.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss")
                                        ' The delayed closing time is passed back through
                                        ' DateTime.Parse. SumarHoras must therefore return text
                                        ' that parses as a time, or the exception lands in this
                                        ' block's Catch and Tuesday's schedule 1 gives no answer.
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' ret_sal_mar is the same delay that schedule 2
                                            ' applies on Tuesday.
                                            dia1_inicio = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("mar_ci1").Value.ToString, rs_horario.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' ----------------------------------------------------------------------------------------------
                                End If
                                If Not IsDBNull(rs_horario.Fields("mar_ap1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_termino = Format(DateTime.Parse(rs_horario.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' ------------------------------------------
                                If dia1_termino > dia1_inicio Then
                                    Dim media_noche As Date
                                    media_noche = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Trace with mar_ci1 08:00, a delay whose SumarHoras result
                                    ' parses to 08:10, and mar_ap1 17:00. At 08:05 the second
                                    ' branch fires because 08:10 is still ahead, so the result is
                                    ' False even though the plain closing time has passed.
                                    If hora_actual <= media_noche And dia1_termino < hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf hora_actual <= media_noche And dia1_inicio > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If dia1_inicio > hora_actual Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_horario.Fields("activo2").Value) AndAlso rs_horario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If

                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - Pasada Cierre - Activo 1 -  Dia 2 -  Cuenta - " & cuenta_m0 & " num_part - " & num_part_m0)
                        End Try
                        'el miércoles'-----------------------------------------
                        Try
                            ' Schedule 1, Wednesday, using the mie_ fields and ret_sal_mie.
                            If dia = 3 Then
                                ' Worked example for Wednesday with equal times: mie_ci1 and
                                ' mie_ap1 both 18:00 and no delay. dia1_termino is not greater
                                ' than dia1_inicio, so the window block is skipped. The final test
                                ' then gives False before 18:00 and True from 18:00 to the end of
                                ' the day.
                                Dim dia1_inicio As Date
                                Dim dia1_termino As Date
                                ' AndAlso keeps a null mie_ci1 from ever reaching DateTime.Parse.
                                ' The parse runs only on a value that is present.
                                If Not IsDBNull(rs_horario.Fields("mie_ci1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_inicio = Format(DateTime.Parse(rs_horario.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                    ' ----------------------------------------------------------------------------------------------
                                    If Not IsDBNull(rs_horario.Fields("ret_sal_mie").Value) And rs_horario.Fields("ret_sal_mie").Value.ToString <> "" Then
                                        ' Reached only when ret_sal_mie is neither null nor empty.
                                        ' The outer test uses And rather than AndAlso, so ToString
                                        ' is also evaluated on a null value. DBNull's ToString
                                        ' returns an empty string, so no exception arises there
                                        ' and a null delay is simply skipped.
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dia1_inicio = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("mie_ci1").Value.ToString, rs_horario.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' ----------------------------------------------------------------------------------------------
                                End If
                                If Not IsDBNull(rs_horario.Fields("mie_ap1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_termino = Format(DateTime.Parse(rs_horario.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' ------------------------------------------
                                If dia1_termino > dia1_inicio Then
                                    Dim media_noche As Date
                                    media_noche = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= media_noche And dia1_termino < hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf hora_actual <= media_noche And dia1_inicio > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If dia1_inicio > hora_actual Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    ' As on Monday, with schedule 2 active a closed result here is
                                    ' not returned. Wednesday's schedule 2 block confirms or
                                    ' overturns it.
                                    If Not IsDBNull(rs_horario.Fields("activo2").Value) AndAlso rs_horario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 1 - dia 3 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        '---------------------------------------------------------------------------------------------------
                        Try
                            ' Schedule 1, Thursday, using the jue_ fields and ret_sal_jue.
                            If dia = 4 Then
                                ' Worked example for Thursday with a closing time only: jue_ci1
                                ' 19:00 and jue_ap1 null. dia1_termino stays 00:00:00, so the
                                ' window block is skipped. The result is False before 19:00 and
                                ' True from 19:00 until midnight. After midnight, Friday's block
                                ' decides using Friday's fields.
                                Dim dia1_inicio As Date
                                Dim dia1_termino As Date
                                If Not IsDBNull(rs_horario.Fields("jue_ci1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_inicio = Format(DateTime.Parse(rs_horario.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                    ' ----------------------------------------------------------------------------------------------
                                    If Not IsDBNull(rs_horario.Fields("ret_sal_jue").Value) And rs_horario.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dia1_inicio = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("jue_ci1").Value.ToString, rs_horario.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' ----------------------------------------------------------------------------------------------
                                End If
                                If Not IsDBNull(rs_horario.Fields("jue_ap1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_termino = Format(DateTime.Parse(rs_horario.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' ------------------------------------------
                                If dia1_termino > dia1_inicio Then
                                    Dim media_noche As Date
                                    media_noche = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Thursday trace with jue_ci1 06:00 and jue_ap1 08:00. At
                                    ' 05:00 the second branch gives False, and at 09:00 the first
                                    ' one does. Only 06:00 through 08:00 inclusive reaches the
                                    ' final test, which gives True.
                                    If hora_actual <= media_noche And dia1_termino < hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf hora_actual <= media_noche And dia1_inicio > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If dia1_inicio > hora_actual Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_horario.Fields("activo2").Value) AndAlso rs_horario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 1 - dia 4 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        '-----------------------------------------------------------------------------------
                        Try
                            ' Schedule 1, Friday, using the vie_ fields and ret_sal_vie.
                            If dia = 5 Then
                                ' Worked example for Friday with an opening time only: vie_ci1
                                ' null and vie_ap1 09:00. dia1_inicio stays 00:00:00 and
                                ' dia1_termino 09:00 is later, so the window block runs. At 10:00
                                ' the first branch gives False. At 08:00 neither branch fires and
                                ' the final test gives True. The closure therefore runs from
                                ' midnight to 09:00 inclusive.
                                Dim dia1_inicio As Date
                                Dim dia1_termino As Date
                                If Not IsDBNull(rs_horario.Fields("vie_ci1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_inicio = Format(DateTime.Parse(rs_horario.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                    ' ----------------------------------------------------------------------------------------------
                                    If Not IsDBNull(rs_horario.Fields("ret_sal_vie").Value) And rs_horario.Fields("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dia1_inicio = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("vie_ci1").Value.ToString, rs_horario.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' ----------------------------------------------------------------------------------------------
                                End If
                                If Not IsDBNull(rs_horario.Fields("vie_ap1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_termino = Format(DateTime.Parse(rs_horario.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' ------------------------------------------
                                If dia1_termino > dia1_inicio Then
                                    Dim media_noche As Date
                                    media_noche = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' In the Friday opening-only example this branch fires for
                                    ' every time after 09:00. The closure ends at the opening and
                                    ' does not resume that day.
                                    If hora_actual <= media_noche And dia1_termino < hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf hora_actual <= media_noche And dia1_inicio > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                ' In the Friday opening-only example this test is reached only for
                                ' times up to 09:00. At those times 00:00:00 is never later than
                                ' now, so the Else branch runs.
                                If dia1_inicio > hora_actual Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    ' Friday's opening-only closure therefore reports True only
                                    ' when activo2 is not "True". Otherwise Friday's schedule 2
                                    ' block decides from vie_ci2 and vie_ap2.
                                    If Not IsDBNull(rs_horario.Fields("activo2").Value) AndAlso rs_horario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 1 - dia 5 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        '-----------------------------------------------------------------------------------
                        Try
                            ' Schedule 1, Saturday, using the sab_ fields and ret_sal_sab.
                            If dia = 6 Then
                                Dim dia1_inicio As Date
                                Dim dia1_termino As Date
                                If Not IsDBNull(rs_horario.Fields("sab_ci1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_inicio = Format(DateTime.Parse(rs_horario.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                    ' ----------------------------------------------------------------------------------------------
                                    If Not IsDBNull(rs_horario.Fields("ret_sal_sab").Value) And rs_horario.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Whenever the delay applies, only sab_ci1 is combined
                                            ' with it. The sab_ap1 opening compared below is
                                            ' unchanged, so a long delay can make dia1_inicio
                                            ' reach or pass dia1_termino and remove the window
                                            ' branches for Saturday.
                                            dia1_inicio = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("sab_ci1").Value.ToString, rs_horario.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' ----------------------------------------------------------------------------------------------
                                End If
                                If Not IsDBNull(rs_horario.Fields("sab_ap1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_termino = Format(DateTime.Parse(rs_horario.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' ------------------------------------------
                                If dia1_termino > dia1_inicio Then
                                    Dim media_noche As Date
                                    media_noche = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= media_noche And dia1_termino < hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf hora_actual <= media_noche And dia1_inicio > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If dia1_inicio > hora_actual Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_horario.Fields("activo2").Value) AndAlso rs_horario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 1 - dia 6 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        '-----------------------------------------------------------------------------------
                        Try
                            ' Schedule 1, Sunday: dia 7 under Monday-first numbering, using the
                            ' dom_ fields and ret_sal_dom.
                            If dia = 7 Then
                                ' Worked example for Sunday with nothing set: dom_ci1 and dom_ap1
                                ' both null. Both values stay 00:00:00, the window block is
                                ' skipped, and the final test is false at every time of day.
                                ' Schedule 1 therefore reports Sunday as closed all day unless
                                ' schedule 2 is active.
                                Dim dia1_inicio As Date
                                Dim dia1_termino As Date
                                If Not IsDBNull(rs_horario.Fields("dom_ci1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_inicio = Format(DateTime.Parse(rs_horario.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                    ' ----------------------------------------------------------------------------------------------
                                    If Not IsDBNull(rs_horario.Fields("ret_sal_dom").Value) And rs_horario.Fields("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dia1_inicio = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("dom_ci1").Value.ToString, rs_horario.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' ----------------------------------------------------------------------------------------------
                                End If
                                If Not IsDBNull(rs_horario.Fields("dom_ap1").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_termino = Format(DateTime.Parse(rs_horario.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' ------------------------------------------
                                If dia1_termino > dia1_inicio Then
                                    Dim media_noche As Date
                                    media_noche = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= media_noche And dia1_termino < hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf hora_actual <= media_noche And dia1_inicio > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                ' Equal times are not later, so with dia1_inicio at 00:00:00 even
                                ' the first second of the day goes to the Else branch.
                                If dia1_inicio > hora_actual Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_horario.Fields("activo2").Value) AndAlso rs_horario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 1 - dia 7 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                    End If
                End If
                'Activo 2----------------------------------------------------------------------------------------------
                If Not IsDBNull(rs_horario.Fields("activo2").Value) Then
                    ' Schedule 2 is reached only when schedule 1 did not return True. That happens
                    ' when schedule 1 is inactive, when today's block ended in False or found closing
                    ' passed with schedule 2 active, or when it threw. As with schedule 1, only the exact
                    ' text "True" enables it.
                    If rs_horario.Fields("activo2").Value.ToString = "True" Then
                        'el lunes -----------------------------------------------
                        Try
                            ' Schedule 2, Monday. The rules match schedule 1, using the closing
                            ' and opening fields that end in 2 and the same per-day delay field.
                            If dia = 1 Then
                                ' Schedule 2 repeats the day selection with the same dia value, so
                                ' only the block for today's weekday runs. dia1_inicio and
                                ' dia1_termino here are new locals, unrelated to schedule 1's.
                                Dim dia1_inicio As Date
                                Dim dia1_termino As Date
                                ' lun_ci2 is tested exactly like lun_ci1: null or 00:00:00 leaves
                                ' dia1_inicio at 00:00:00. The delay from ret_sal_lun is applied
                                ' only inside this If, so it is ignored when no closing time is
                                ' set.
                                If Not IsDBNull(rs_horario.Fields("lun_ci2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_inicio = Format(DateTime.Parse(rs_horario.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                    ' ----------------------------------------------------------------------------------------------
                                    If Not IsDBNull(rs_horario.Fields("ret_sal_lun").Value) And rs_horario.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' ret_sal_lun is the same delay that schedule 1
                                            ' applies on Monday, so changing it moves both closing
                                            ' times.
                                            dia1_inicio = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("lun_ci2").Value.ToString, rs_horario.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' ----------------------------------------------------------------------------------------------
                                End If
                                ' If lun_ap2 is null or 00:00:00, dia1_termino stays at 00:00:00
                                ' and the window block is skipped. Only the final test then
                                ' decides, just as in schedule 1.
                                If Not IsDBNull(rs_horario.Fields("lun_ap2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_termino = Format(DateTime.Parse(rs_horario.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' ------------------------------------------
                                If dia1_termino > dia1_inicio Then
                                    Dim media_noche As Date
                                    media_noche = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Cross-schedule example: schedule 1 closes at 20:00 with no
                                    ' opening set, and schedule 2 closes at 13:00 and opens at
                                    ' 15:00. At 14:00 schedule 1's final test finds 20:00 still
                                    ' ahead and exits with False. This block then finds 14:00
                                    ' inside 13:00 to 15:00 and returns True.
                                    If hora_actual <= media_noche And dia1_termino < hora_actual Then
                                        pasada_cierre = False
                                        ' In schedule 2 every outcome uses Exit Function, since no
                                        ' later check remains. The False returned here is final.
                                        Exit Function
                                    ElseIf hora_actual <= media_noche And dia1_inicio > hora_actual Then
                                        ' Schedule 2's closing is still ahead today. Returning
                                        ' here ends the function, so no later block can change
                                        ' this False.
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                ' Reached when the window block was skipped or found the current
                                ' time inside it. The outcome of this test is the function's
                                ' answer.
                                If dia1_inicio > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    ' This True is returned whatever schedule 1 found earlier in
                                    ' the call.
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' After logging, control passes through the remaining schedule 2
                            ' blocks, whose dia tests are false, and the function returns the
                            ' final False. This happens even if schedule 1 had reached its True
                            ' branch, because that branch exits without setting True when schedule
                            ' 2 is active.
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 2 - dia 1 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        'el martes 2'---------------------------------------------------------------
                        Try
                            ' Schedule 2, Tuesday, using mar_ci2 and mar_ap2 with the shared
                            ' ret_sal_mar delay.
                            If dia = 2 Then
                                ' Worked example: schedule 1 inactive, mar_ci2 23:00, mar_ap2
                                ' 07:00, no delay. At 23:30 the final test gives True. At 06:00 it
                                ' gives False because 23:00 is still ahead. After midnight,
                                ' Wednesday's block with the mie_ fields decides instead.
                                Dim dia1_inicio As Date
                                Dim dia1_termino As Date
                                If Not IsDBNull(rs_horario.Fields("mar_ci2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_inicio = Format(DateTime.Parse(rs_horario.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                    ' ----------------------------------------------------------------------------------------------
                                    If Not IsDBNull(rs_horario.Fields("ret_sal_mar").Value) And rs_horario.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dia1_inicio = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("mar_ci2").Value.ToString, rs_horario.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' ----------------------------------------------------------------------------------------------
                                End If
                                If Not IsDBNull(rs_horario.Fields("mar_ap2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_termino = Format(DateTime.Parse(rs_horario.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' ------------------------------------------
                                If dia1_termino > dia1_inicio Then
                                    ' In the Tuesday overnight example the If above is false, so
                                    ' these branches are skipped and only the final test decides.
                                    Dim media_noche As Date
                                    media_noche = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= media_noche And dia1_termino < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf hora_actual <= media_noche And dia1_inicio > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If dia1_inicio > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 2 - dia 2 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        'el miércoles 2'-----------------------------------------
                        Try
                            ' Schedule 2, Wednesday, using mie_ci2 and mie_ap2 with the shared
                            ' ret_sal_mie delay.
                            If dia = 3 Then
                                Dim dia1_inicio As Date
                                Dim dia1_termino As Date
                                If Not IsDBNull(rs_horario.Fields("mie_ci2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_inicio = Format(DateTime.Parse(rs_horario.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                    ' ----------------------------------------------------------------------------------------------
                                    If Not IsDBNull(rs_horario.Fields("ret_sal_mie").Value) And rs_horario.Fields("ret_sal_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dia1_inicio = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("mie_ci2").Value.ToString, rs_horario.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' ----------------------------------------------------------------------------------------------
                                End If
                                If Not IsDBNull(rs_horario.Fields("mie_ap2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_termino = Format(DateTime.Parse(rs_horario.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' ------------------------------------------
                                If dia1_termino > dia1_inicio Then
                                    Dim media_noche As Date
                                    media_noche = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= media_noche And dia1_termino < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf hora_actual <= media_noche And dia1_inicio > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If dia1_inicio > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 2 - dia 3 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        '---------------------------------------------------------------------------------------------------
                        Try
                            ' Schedule 2, Thursday, using jue_ci2 and jue_ap2 with the shared
                            ' ret_sal_jue delay.
                            If dia = 4 Then
                                Dim dia1_inicio As Date
                                Dim dia1_termino As Date
                                If Not IsDBNull(rs_horario.Fields("jue_ci2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_inicio = Format(DateTime.Parse(rs_horario.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                    ' ----------------------------------------------------------------------------------------------
                                    If Not IsDBNull(rs_horario.Fields("ret_sal_jue").Value) And rs_horario.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dia1_inicio = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("jue_ci2").Value.ToString, rs_horario.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' ----------------------------------------------------------------------------------------------
                                End If
                                If Not IsDBNull(rs_horario.Fields("jue_ap2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_termino = Format(DateTime.Parse(rs_horario.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' ------------------------------------------
                                If dia1_termino > dia1_inicio Then
                                    Dim media_noche As Date
                                    media_noche = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= media_noche And dia1_termino < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf hora_actual <= media_noche And dia1_inicio > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                ' Thursday example with jue_ci2 21:00 and jue_ap2 22:30. At 22:00
                                ' neither window branch fires and this test gives True. At 22:45
                                ' the first branch has already returned False.
                                If dia1_inicio > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 2 - dia 4 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        '-----------------------------------------------------------------------------------
                        Try
                            ' Schedule 2, Friday, using vie_ci2 and vie_ap2 with the shared
                            ' ret_sal_vie delay.
                            If dia = 5 Then
                                ' Example across both schedules: schedule 1 uses vie_ci1 12:00 and
                                ' vie_ap1 13:00, and schedule 2 uses vie_ci2 20:00 and vie_ap2
                                ' 23:00. At 12:30 schedule 1 reaches its True branch, sees activo2
                                ' "True" and exits. This block then finds 20:00 still ahead and
                                ' returns False.
                                Dim dia1_inicio As Date
                                Dim dia1_termino As Date
                                If Not IsDBNull(rs_horario.Fields("vie_ci2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_inicio = Format(DateTime.Parse(rs_horario.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                    ' ----------------------------------------------------------------------------------------------
                                    If Not IsDBNull(rs_horario.Fields("ret_sal_vie").Value) And rs_horario.Fields("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dia1_inicio = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("vie_ci2").Value.ToString, rs_horario.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' ----------------------------------------------------------------------------------------------
                                End If
                                If Not IsDBNull(rs_horario.Fields("vie_ap2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_termino = Format(DateTime.Parse(rs_horario.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' ------------------------------------------
                                If dia1_termino > dia1_inicio Then
                                    Dim media_noche As Date
                                    media_noche = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= media_noche And dia1_termino < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf hora_actual <= media_noche And dia1_inicio > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                ' Every path through a schedule 2 block that does not throw ends
                                ' in Exit Function. Control moves from Friday's block into the
                                ' later ones only through its Catch.
                                If dia1_inicio > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 2 - dia 5 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        '-----------------------------------------------------------------------------------
                        Try
                            ' Schedule 2, Saturday, using sab_ci2 and sab_ap2 with the shared
                            ' ret_sal_sab delay.
                            If dia = 6 Then
                                ' If sab_ci2 and sab_ap2 are both unset, this block returns True
                                ' at every time of Saturday. Because it runs last, that True
                                ' stands even when schedule 1 found Saturday open.
                                Dim dia1_inicio As Date
                                Dim dia1_termino As Date
                                If Not IsDBNull(rs_horario.Fields("sab_ci2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_inicio = Format(DateTime.Parse(rs_horario.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                    ' ----------------------------------------------------------------------------------------------
                                    If Not IsDBNull(rs_horario.Fields("ret_sal_sab").Value) And rs_horario.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dia1_inicio = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("sab_ci2").Value.ToString, rs_horario.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' ----------------------------------------------------------------------------------------------
                                End If
                                If Not IsDBNull(rs_horario.Fields("sab_ap2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_termino = Format(DateTime.Parse(rs_horario.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' ------------------------------------------
                                If dia1_termino > dia1_inicio Then
                                    Dim media_noche As Date
                                    media_noche = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= media_noche And dia1_termino < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf hora_actual <= media_noche And dia1_inicio > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If dia1_inicio > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 2 - dia 6 - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                        '-----------------------------------------------------------------------------------
                        Try
                            ' Schedule 2, Sunday, using dom_ci2 and dom_ap2 with the shared
                            ' ret_sal_dom delay.
                            If dia = 7 Then
                                ' dia and hora_actual were each read once at the start. The whole
                                ' call therefore judges a single moment, even if it runs across
                                ' midnight.
                                Dim dia1_inicio As Date
                                Dim dia1_termino As Date
                                If Not IsDBNull(rs_horario.Fields("dom_ci2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_inicio = Format(DateTime.Parse(rs_horario.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                    ' ----------------------------------------------------------------------------------------------
                                    If Not IsDBNull(rs_horario.Fields("ret_sal_dom").Value) And rs_horario.Fields("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            dia1_inicio = Format(DateTime.Parse(SumarHoras(rs_horario.Fields("dom_ci2").Value.ToString, rs_horario.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' ----------------------------------------------------------------------------------------------
                                End If
                                If Not IsDBNull(rs_horario.Fields("dom_ap2").Value) AndAlso Format(DateTime.Parse(rs_horario.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    dia1_termino = Format(DateTime.Parse(rs_horario.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' ------------------------------------------
                                If dia1_termino > dia1_inicio Then
                                    Dim media_noche As Date
                                    media_noche = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= media_noche And dia1_termino < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf hora_actual <= media_noche And dia1_inicio > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If dia1_inicio > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    ' As the last block, Sunday's schedule 2 result is the call's
                                    ' answer whenever it runs without an exception.
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' A failure here is logged, and the function then falls through to the
                            ' final False.
                            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre - activo 2 - dia 7     - " & cuenta_m0 & " num_part: " & num_part_m0)
                        End Try
                    End If
                End If
            End If
            ' This normal end of the outer Try is reached only when no block left through Exit
            ' Function. After this Close the State is closed, so the Finally check finds nothing
            ' to close.
            rs_horario.Close()
            ' This point is reached only when neither schedule returned, so the result here is
            ' always False.
            pasada_cierre = False
        Catch ex As Exception
            ' Reached when the query or the recordset handling throws outside the per-day
            ' handlers. The result stays False, because every True path has already left the
            ' function.
            Err.Clear()
            ' rs_horario is set to Nothing only inside this handler, so this test passes on first
            ' entry. It guards the State read below.
            If Not rs_horario Is Nothing Then
                ' State above 0 means the recordset is not closed (adStateClosed is 0). Closing
                ' only in that case avoids raising a second error while the first is being
                ' handled.
                If rs_horario.State > 0 Then
                    rs_horario.Filter = ""
                    rs_horario.Close()
                End If
                ' With the variable cleared, the Is Nothing test in Finally fails and Close is not
                ' attempted a second time.
                rs_horario = Nothing
            End If
            ' Two entries are written for the same error: one with the account and partition, and
            ' one with only the function name.
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - Pasada Cierre -  -  Cuenta - " & cuenta_m0 & " num_part - " & num_part_m0)
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_cierre")
        Finally
            ' Finally runs after every exit from the outer Try, including each Exit Function in a
            ' day block, which leaves the recordset open. The State > 0 test keeps Close from
            ' being called on a recordset that is already closed or was never opened.
            If Not rs_horario Is Nothing AndAlso rs_horario.State > 0 Then rs_horario.Close()
        End Try
    End Function

End Module
