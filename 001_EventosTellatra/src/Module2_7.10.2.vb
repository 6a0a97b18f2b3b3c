' Decides whether the current local time of day has passed today's closing time for one account
' and partition, using a row from the horario table read through ADODB on the shared dbs
' connection. The single function picks today's weekday fields, builds an effective closing time
' from the ci field (replaced by the SumarHoras result when the day's ret_sal delay is set) and an
' opening time from the ap field, all reduced to clock times on one base date. Slot 1 is evaluated
' first and slot 2 after it. Both slots write the same closing and opening variables, so slot 2
' can inherit values slot 1 set earlier in the call. Exceptions are logged through errors_log, and
' none of the handlers rethrows them.
Partial Module Module2_7

    ''' <summary>
    ''' Tells whether the current local time of day is past today's closing time for this account
    ''' and partition. Slot 1 is checked first, and a True there ends the call unless slot 2 is
    ''' active. Otherwise slot 2
    ''' decides. No matching row, no enabled slot, or an error outside the per-day handlers gives
    ''' False.
    ''' </summary>
    Private Function pasada_cierre(ByVal cuenta_m7 As String, ByVal num_part_m7 As String) As Boolean
        ' Dim As New creates the recordset at declaration, so it is not Nothing until the outer
        ' Catch clears it, and the Finally block tests that to decide whether a Close is still
        ' needed.
        Dim rs_m7 As New ADODB.Recordset
        ' Carries the two positional parameters. Its connection is the module-level dbs, which
        ' this function uses but never opens or closes.
        Dim cmd_m7 As New ADODB.Command
        ' Every Date below holds only a time of day on the same default base date, so < and >
        ' compare clock times. A variable that is never assigned keeps its default, which compares
        ' as 00:00:00.
        Dim hora_m7_inicio As Date
        ' Set to 23:59:59 just before the two guards used when the opening time is later than the
        ' closing time.
        Dim hora_m7_inicio_dia As Date
        ' Effective closing time for today: the ci field, replaced by the SumarHoras result when
        ' the day's delay is non-NULL, non-empty and not 00:00:00.
        Dim hora_m7_inicio_ciclo As Date
        ' Written only in the Tuesday slot-1 block, as the Tuesday delay formatted HH:mm:ss.
        Dim hora_m7_inicio_ciclo_90 As String
        ' Opening time for today, taken from the ap field of the slot being checked, or left at
        ' its earlier value when that field is NULL or 00:00:00.
        Dim hora_m7_fin_ciclo_ap As Date
        ' Holds 1 to 7, Monday first. Each day block compares it with its own constant, so at most
        ' one block per slot runs its body on any call.
        Dim dia_semana_m7 As Integer
        ' False is the default result, and True is only ever set right before Exit Function, so
        ' every other path returns False.
        pasada_cierre = False
        ' The query, the open and the activo1 and activo2 tests sit under this Try. Errors inside
        ' a day block are caught by that block's own handler and never reach the outer Catch.
        Try
            ' With Monday as the first day, Weekday gives 1 = Monday through 7 = Sunday, matching
            ' the lun, mar, mie, jue, vie, sab, dom field prefixes. The day is read once, so a
            ' call that runs across midnight still uses the starting day.
            dia_semana_m7 = Weekday(Now, FirstDayOfWeek.Monday)
            ' Converting to UTC and back to local gives local clock time.
            hora_m7_inicio = Now.ToUniversalTime
            ' Formatting to HH:mm:ss and assigning the text back to a Date drops the date and any
            ' fraction of a second. For example, 21:15:30.750 becomes 21:15:30 on the base date,
            ' which makes it comparable with schedule times read the same way.
            hora_m7_inicio = Format(hora_m7_inicio.ToLocalTime, "HH:mm:ss")

            ' Runs on the shared dbs connection. A failure here or in the open goes to the outer
            ' Catch and returns False.
            cmd_m7.ActiveConnection = dbs
            ' The placeholders bind in the order the parameters are appended below. Only the first
            ' matching row is read, and any further rows with the same keys are ignored.
            cmd_m7.CommandText = "select * from horario where " &
                       "cuenta_mst = ? and " &
                       "num_part = ?"
            ' The size is the text length plus one. Len of Nothing is 0 and If substitutes an
            ' empty string, so a Nothing argument is sent as empty text with size 1.
            cmd_m7.Parameters.Append(cmd_m7.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Len(cuenta_m7) + 1, If(cuenta_m7, "")))
            ' Appended second, so it binds to the second placeholder, num_part. Swapping the two
            ' Append calls would swap the keys the query matches.
            cmd_m7.Parameters.Append(cmd_m7.CreateParameter("num_part", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Len(num_part_m7) + 1, If(num_part_m7, "")))
            ' The row is only read, never written.
            rs_m7.Open(cmd_m7, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' No schedule row for this account and partition skips straight to the end, giving
            ' False.
            If Not rs_m7.EOF Then
                ' The slot counts only when activo1 prints exactly "True", as a Boolean column
                ' does. NULL or any other text skips slot 1 and moves on to slot 2.
                If Not IsDBNull(rs_m7.Fields("activo1").Value) Then
                    ' Every slot-1 day block sits inside this If. When it is false, no slot-1
                    ' block runs, and the result depends only on slot 2.
                    If rs_m7.Fields("activo1").Value.ToString = "True" Then
                        ' Each weekday has its own Try so a bad field for today is logged and slot
                        ' 2 is still checked. Only the block whose number equals today's weekday
                        ' runs its body.
                        Try
                            ' Monday, slot 1.
                            If dia_semana_m7 = 1 Then
                                ' AndAlso keeps a NULL lun_ci1 away from DateTime.Parse. A NULL or
                                ' 00:00:00 closing time counts as not set, and
                                ' hora_m7_inicio_ciclo keeps its prior value.
                                If Not IsDBNull(rs_m7.Fields("lun_ci1").Value) _
                                        AndAlso Format(DateTime.Parse(rs_m7.Fields("lun_ci1").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Formatting and assigning back drops the stored date part, so
                                    ' the closing time compares on the same base date as now.
                                    hora_m7_inicio_ciclo =
                                        Format(DateTime.Parse(rs_m7.Fields("lun_ci1").Value.ToString), "HH:mm:ss")


                                    ' And and AndAlso share one precedence level and apply left to
                                    ' right. Both the NULL test and the empty-text test run
                                    ' without parsing, and AndAlso skips the parse when either
                                    ' fails. A delay of 00:00:00 leaves the closing time
                                    ' unchanged.
                                    If Not IsDBNull(rs_m7.Fields("ret_sal_lun").Value) _
                                                And rs_m7.Fields("ret_sal_lun").Value.ToString <> "" _
                                                AndAlso Format(DateTime.Parse(rs_m7.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") _
                                      <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' The closing time becomes the result of SumarHoras on
                                        ' lun_ci1 and the day's delay, reformatted to a time of
                                        ' day so it stays on the base date. A result
                                        ' DateTime.Parse rejects goes to this block's Catch.
                                        hora_m7_inicio_ciclo = Format(DateTime.Parse(SumarHoras(rs_m7.Fields("lun_ci1").Value.ToString, rs_m7.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If
                                ' Same NULL behaviour as the closing time. An opening time of
                                ' 00:00:00 leaves hora_m7_fin_ciclo_ap at its prior value, which
                                ' is midnight on first use.
                                If Not IsDBNull(rs_m7.Fields("lun_ap1").Value) _
                                    AndAlso Format(DateTime.Parse(rs_m7.Fields("lun_ap1").Value.ToString), "HH:mm:ss") _
                                    <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' A stored value such as a full date and time at 08:00:00
                                    ' becomes 08:00:00 on the base date. That keeps the comparison
                                    ' with the closing time a pure clock comparison.
                                    hora_m7_fin_ciclo_ap =
                                        Format(DateTime.Parse(rs_m7.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' An opening time later than the closing time means the closed
                                ' window lies inside one day, from closing to opening. For
                                ' example, with closing 02:00 and opening 08:00: at 05:00 neither
                                ' guard fires and the final test returns True. At 09:00 the first
                                ' guard returns False, and at 01:00 the second does.
                                If hora_m7_fin_ciclo_ap > hora_m7_inicio_ciclo Then
                                    ' Now is at or below 23:59:59 at every second of the day, the
                                    ' last one included, so both guards apply throughout.
                                    hora_m7_inicio_dia = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Already reopened today, so it is not past closing.
                                    If hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_fin_ciclo_ap < hora_m7_inicio Then
                                        ' Example with closing 22:00 and opening 23:00: at 23:30
                                        ' this branch gives False. Without it, the final test
                                        ' below would see closing 22:00 behind now and give True.
                                        ' At exactly 23:00 the strict test does not fire, so the
                                        ' opening second itself still counts as past closing.
                                        pasada_cierre = False
                                        ' Exit Try leaves only this day's block. The later day
                                        ' blocks skip their bodies, so a False here still lets
                                        ' slot 2 decide.
                                        Exit Try

                                    ElseIf hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_inicio_ciclo > hora_m7_inicio Then
                                        ' Same example, closing 22:00 and opening 23:00: at 21:00
                                        ' closing is still ahead, so the result is False. At 22:30
                                        ' neither guard fires, and the final test gives True.
                                        pasada_cierre = False
                                        ' For this guard, the final test below would also give
                                        ' False, since it checks the same closing-after-now
                                        ' condition. Leaving here only skips that repeat.
                                        Exit Try

                                    End If
                                End If

                                ' Reached when the opening time is not later than the closing
                                ' time, or when neither guard fired. For example, with opening
                                ' 08:00 and closing 20:00: at 21:00 the result is True until the
                                ' end of the day, and at 07:00 it is False. A closing time equal
                                ' to now counts as passed.
                                If hora_m7_inicio_ciclo > hora_m7_inicio Then
                                    ' With opening 08:00 and closing 20:00, any time from 00:00:00
                                    ' to 19:59:59 lands here. False then stands unless slot 2 is
                                    ' active and gives its own answer.
                                    pasada_cierre = False
                                    Exit Try

                                Else
                                    ' A True from slot 1 returns at once when slot 2 is not active;
                                    ' with slot 2 active, slot 2 gives the answer.
                                    If Not IsDBNull(rs_m7.Fields("activo2").Value) AndAlso rs_m7.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    ' When today's closing and opening fields are both NULL or
                                    ' 00:00:00, both variables stay at midnight on entry to slot
                                    ' 1. Neither guard applies, and midnight is never after now.
                                    ' An active slot 1 with no times for today therefore ends here
                                    ' with True at every second.
                                    pasada_cierre = True
                                    ' Returns True at once, leaving the recordset open. The outer
                                    ' Finally block is what closes it on this path.
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            ' Err.Clear resets the legacy Err object. The day and slot number in
                            ' the log text point to the field that failed.
                            Err.Clear()
                            ' After logging, control passes to the Tuesday block, whose day test
                            ' fails like the rest, so the call moves on to slot 2. Any closing or
                            ' opening time Monday set before the error is still held.
                            errors_log(ex.Message, "Servicio Eventos - Module2.7 - Pasada Cierre - Activo 1 -  Dia 1 -  Cuenta - " & cuenta_m7 & " num_part - " & num_part_m7)
                        End Try
                        ' Each later day block is entered on every call, but its body runs only
                        ' when its constant matches today.
                        Try
                            ' Tuesday, slot 1, with the same rules as Monday.
                            If dia_semana_m7 = 2 Then
                                ' A mar_ci1 of 00:00:00 fails this test, so the closing time stays
                                ' at midnight. With no mar_ap1 as well, the block then ends in the
                                ' True branch below.
                                If Not IsDBNull(rs_m7.Fields("mar_ci1").Value) _
                                    AndAlso Format(DateTime.Parse(rs_m7.Fields("mar_ci1").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Example: a mar_ci1 of 19:45:00 gives a closing time of
                                    ' 19:45:00 before any delay is considered.
                                    hora_m7_inicio_ciclo =
                                        Format(DateTime.Parse(rs_m7.Fields("mar_ci1").Value.ToString), "HH:mm:ss")


                                    ' Here the NULL and empty tests come first, then the delay is
                                    ' parsed before the zero test. An unparsable delay throws at
                                    ' this point into the Catch, just as the combined test does on
                                    ' the other days.
                                    If Not IsDBNull(rs_m7.Fields("ret_sal_mar").Value) _
                                        And rs_m7.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        hora_m7_inicio_ciclo_90 =
                                            Format(DateTime.Parse(rs_m7.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss")
                                        ' The delay is parsed a second time here. A value of
                                        ' 00:00:00 keeps the closing time from mar_ci1, and any
                                        ' other value replaces it with the SumarHoras result.
                                        If Format(DateTime.Parse(rs_m7.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") _
                                            <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Example: with mar_ci1 at 19:45:00, SumarHoras
                                            ' returning 20:15:00, no later opening time and slot 2
                                            ' inactive, the result is False at 20:00:00 and True
                                            ' from 20:15:00 on.
                                            hora_m7_inicio_ciclo = Format(DateTime.Parse(SumarHoras(rs_m7.Fields("mar_ci1").Value.ToString, rs_m7.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' An opening time changes the outcome only when it is later than
                                ' the effective closing time. An earlier one, such as 07:00
                                ' against closing 20:15, skips both guards.
                                If Not IsDBNull(rs_m7.Fields("mar_ap1").Value) _
                                AndAlso Format(DateTime.Parse(rs_m7.Fields("mar_ap1").Value.ToString), "HH:mm:ss") _
                                    <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_fin_ciclo_ap =
                                        Format(DateTime.Parse(rs_m7.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: closing 01:00 and opening 06:00 make a closed window
                                ' from 01:00 to 06:00. At 03:00 neither guard fires and the block
                                ' ends True. At 12:00 the first guard gives False.
                                If hora_m7_fin_ciclo_ap > hora_m7_inicio_ciclo Then
                                    hora_m7_inicio_dia = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' At exactly 06:00 this strict test is false, and the second
                                    ' guard is too, so the opening second still reports True.
                                    If hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_fin_ciclo_ap < hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Try

                                    ElseIf hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_inicio_ciclo > hora_m7_inicio Then
                                        ' With closing 01:00 and opening 06:00, a time of 00:30
                                        ' lands here and gives False.
                                        pasada_cierre = False
                                        Exit Try

                                    End If
                                End If
                                ' With closing 01:00 and opening 06:00, only times from 01:00 to
                                ' 06:00 inclusive reach this test. Earlier times are caught by the
                                ' second guard and later ones by the first, so here the Else
                                ' branch always runs.
                                If hora_m7_inicio_ciclo > hora_m7_inicio Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    ' With slot 2 active, control leaves before True is assigned,
                                    ' so the result is still False when slot 2 starts.
                                    If Not IsDBNull(rs_m7.Fields("activo2").Value) AndAlso rs_m7.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Tuesday's log text keeps Monday's layout. From Wednesday on, the
                            ' text uses a shorter lowercase layout, which matters when searching
                            ' the log.
                            errors_log(ex.Message, "Servicio Eventos - Module2.7 - Pasada Cierre - Activo 1 -  Dia 2 -  Cuenta - " & cuenta_m7 & " num_part - " & num_part_m7)
                        End Try

                        ' Wednesday uses mie_ci1, ret_sal_mie and mie_ap1, with the combined delay
                        ' test as on Monday.
                        Try
                            ' Wednesday, slot 1, with the same rules as Monday.
                            If dia_semana_m7 = 3 Then
                                ' If mie_ci1 cannot be parsed, the exception reaches this block's
                                ' Catch before any time is set. Slot 2 then starts from midnight
                                ' values.
                                If Not IsDBNull(rs_m7.Fields("mie_ci1").Value) _
                                    AndAlso Format(DateTime.Parse(rs_m7.Fields("mie_ci1").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_inicio_ciclo =
                                        Format(DateTime.Parse(rs_m7.Fields("mie_ci1").Value.ToString), "HH:mm:ss")


                                    ' The closing time assigned just above stays in force when
                                    ' ret_sal_mie is NULL, empty or 00:00:00.
                                    If Not IsDBNull(rs_m7.Fields("ret_sal_mie").Value) _
                                                And rs_m7.Fields("ret_sal_mie").Value.ToString <> "" _
                                                AndAlso Format(DateTime.Parse(rs_m7.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' SumarHoras receives the raw field text, not the
                                        ' formatted values. DateTime.Parse must accept its result,
                                        ' or the exception goes to this block's Catch and the
                                        ' closing time keeps mie_ci1.
                                        hora_m7_inicio_ciclo = Format(DateTime.Parse(SumarHoras(rs_m7.Fields("mie_ci1").Value.ToString, rs_m7.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If
                                If Not IsDBNull(rs_m7.Fields("mie_ap1").Value) _
                                AndAlso Format(DateTime.Parse(rs_m7.Fields("mie_ap1").Value.ToString), "HH:mm:ss") _
                                    <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_fin_ciclo_ap =
                                        Format(DateTime.Parse(rs_m7.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' The comparison uses the closing time after SumarHoras, not
                                ' mie_ci1 alone. A delay can therefore move closing past the
                                ' opening time and turn the guards off.
                                If hora_m7_fin_ciclo_ap > hora_m7_inicio_ciclo Then
                                    hora_m7_inicio_dia = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Example: effective closing 03:30 and opening 07:00: at 07:15
                                    ' this fires and gives False.
                                    If hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_fin_ciclo_ap < hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Try

                                    ElseIf hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_inicio_ciclo > hora_m7_inicio Then
                                        ' Same example: at 02:00 closing is still ahead, so this
                                        ' gives False.
                                        pasada_cierre = False
                                        Exit Try

                                    End If
                                End If
                                ' Example: mie_ci1 18:00:00 with no delay and mie_ap1 09:00:00:
                                ' the opening is earlier, so only this test applies. The result is
                                ' False up to 17:59:59 and True from 18:00:00 to 23:59:59.
                                If hora_m7_inicio_ciclo > hora_m7_inicio Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_m7.Fields("activo2").Value) AndAlso rs_m7.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_cierre - activo 1 - dia 3 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try

                        ' Thursday uses jue_ci1, ret_sal_jue and jue_ap1.
                        Try
                            ' Thursday, slot 1, with the same rules as Monday.
                            If dia_semana_m7 = 4 Then
                                ' If jue_ci1 is NULL or 00:00:00 while jue_ap1 is 08:00:00, the
                                ' opening time beats midnight and the guards apply. At 09:00 the
                                ' first guard gives False, and from 00:00:00 to 08:00:00 the block
                                ' ends True.
                                If Not IsDBNull(rs_m7.Fields("jue_ci1").Value) _
                                    AndAlso Format(DateTime.Parse(rs_m7.Fields("jue_ci1").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_inicio_ciclo =
                                        Format(DateTime.Parse(rs_m7.Fields("jue_ci1").Value.ToString), "HH:mm:ss")


                                    If Not IsDBNull(rs_m7.Fields("ret_sal_jue").Value) _
                                                And rs_m7.Fields("ret_sal_jue").Value.ToString <> "" _
                                                AndAlso Format(DateTime.Parse(rs_m7.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' Example: jue_ci1 at 21:00:00 and a SumarHoras result of
                                        ' 21:10:00 move closing to 21:10:00. With no later
                                        ' jue_ap1, the result at 21:05:00 is False.
                                        hora_m7_inicio_ciclo = Format(DateTime.Parse(SumarHoras(rs_m7.Fields("jue_ci1").Value.ToString, rs_m7.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If
                                If Not IsDBNull(rs_m7.Fields("jue_ap1").Value) _
                                AndAlso Format(DateTime.Parse(rs_m7.Fields("jue_ap1").Value.ToString), "HH:mm:ss") _
                                    <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_fin_ciclo_ap =
                                        Format(DateTime.Parse(rs_m7.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' A SumarHoras result past midnight, such as 00:30:00, makes the
                                ' closing time compare as early morning. An opening time such as
                                ' 08:00:00 then counts as later, and the same-day window checks
                                ' apply.
                                If hora_m7_fin_ciclo_ap > hora_m7_inicio_ciclo Then
                                    hora_m7_inicio_dia = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_fin_ciclo_ap < hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Try

                                    ElseIf hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_inicio_ciclo > hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If
                                End If
                                ' With closing 21:00:00 and no opening time, every time from
                                ' 21:00:00 to 23:59:59 falls to the Else branch.
                                If hora_m7_inicio_ciclo > hora_m7_inicio Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_m7.Fields("activo2").Value) AndAlso rs_m7.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_cierre - activo 1 - dia 4 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try

                        ' Friday uses vie_ci1, ret_sal_vie and vie_ap1.
                        Try
                            ' Friday, slot 1, with the same rules as Monday.
                            If dia_semana_m7 = 5 Then
                                ' vie_ci1 is parsed twice, once for the zero test and once for the
                                ' assignment. Both parses must succeed for the closing time to
                                ' change.
                                If Not IsDBNull(rs_m7.Fields("vie_ci1").Value) _
                                    AndAlso Format(DateTime.Parse(rs_m7.Fields("vie_ci1").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_inicio_ciclo =
                                        Format(DateTime.Parse(rs_m7.Fields("vie_ci1").Value.ToString), "HH:mm:ss")


                                    If Not IsDBNull(rs_m7.Fields("ret_sal_vie").Value) _
                                                And rs_m7.Fields("ret_sal_vie").Value.ToString <> "" _
                                                AndAlso Format(DateTime.Parse(rs_m7.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' Example: vie_ci1 at 14:00:00 with a SumarHoras result of
                                        ' 15:00:00 gives closing 15:00:00. A vie_ap1 of 16:00:00
                                        ' then marks a closed window from 15:00:00 to 16:00:00.
                                        hora_m7_inicio_ciclo = Format(DateTime.Parse(SumarHoras(rs_m7.Fields("vie_ci1").Value.ToString, rs_m7.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If
                                If Not IsDBNull(rs_m7.Fields("vie_ap1").Value) _
                                AndAlso Format(DateTime.Parse(rs_m7.Fields("vie_ap1").Value.ToString), "HH:mm:ss") _
                                    <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_fin_ciclo_ap =
                                        Format(DateTime.Parse(rs_m7.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Equal closing and opening times, for example both 12:00:00,
                                ' leave the opening not later, so only the final test applies:
                                ' False before 12:00:00 and True from it on.
                                If hora_m7_fin_ciclo_ap > hora_m7_inicio_ciclo Then
                                    hora_m7_inicio_dia = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_fin_ciclo_ap < hora_m7_inicio Then
                                        ' With closing 15:00 and opening 16:00, this fires at
                                        ' 16:00:01 and gives False.
                                        pasada_cierre = False
                                        Exit Try

                                    ElseIf hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_inicio_ciclo > hora_m7_inicio Then
                                        ' With closing 15:00 and opening 16:00, this fires at
                                        ' 14:59:59, because closing is still one second ahead.
                                        pasada_cierre = False
                                        Exit Try

                                    End If
                                End If
                                If hora_m7_inicio_ciclo > hora_m7_inicio Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_m7.Fields("activo2").Value) AndAlso rs_m7.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_cierre - activo 1 - dia 5 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try
                        ' Saturday uses sab_ci1, ret_sal_sab and sab_ap1.
                        Try
                            ' Saturday, slot 1, with the same rules as Monday.
                            If dia_semana_m7 = 6 Then
                                If Not IsDBNull(rs_m7.Fields("sab_ci1").Value) _
                                    AndAlso Format(DateTime.Parse(rs_m7.Fields("sab_ci1").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_inicio_ciclo =
                                        Format(DateTime.Parse(rs_m7.Fields("sab_ci1").Value.ToString), "HH:mm:ss")


                                    If Not IsDBNull(rs_m7.Fields("ret_sal_sab").Value) _
                                                And rs_m7.Fields("ret_sal_sab").Value.ToString <> "" _
                                                AndAlso Format(DateTime.Parse(rs_m7.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_m7_inicio_ciclo = Format(DateTime.Parse(SumarHoras(rs_m7.Fields("sab_ci1").Value.ToString, rs_m7.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If
                                ' When sab_ap1 is NULL, the opening time stays at midnight.
                                ' Midnight is never later than any closing time, so the guards are
                                ' skipped.
                                If Not IsDBNull(rs_m7.Fields("sab_ap1").Value) _
                                AndAlso Format(DateTime.Parse(rs_m7.Fields("sab_ap1").Value.ToString), "HH:mm:ss") _
                                    <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_fin_ciclo_ap =
                                        Format(DateTime.Parse(rs_m7.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If hora_m7_fin_ciclo_ap > hora_m7_inicio_ciclo Then
                                    hora_m7_inicio_dia = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_fin_ciclo_ap < hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Try

                                    ElseIf hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_inicio_ciclo > hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If
                                End If
                                ' Example: sab_ci1 13:00:00 with no delay and no opening time: at
                                ' 12:30:00 the result is False. At 13:00:00 it is True, or handed
                                ' to slot 2 when slot 2 is active.
                                If hora_m7_inicio_ciclo > hora_m7_inicio Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_m7.Fields("activo2").Value) AndAlso rs_m7.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_cierre - activo 1 - dia 6 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try
                        ' Sunday, the last slot-1 block, uses dom_ci1, ret_sal_dom and dom_ap1.
                        ' After its End Try, control leaves the activo1 If and reaches slot 2.
                        Try
                            ' Sunday, slot 1, with the same rules as Monday.
                            If dia_semana_m7 = 7 Then
                                If Not IsDBNull(rs_m7.Fields("dom_ci1").Value) _
                                    AndAlso Format(DateTime.Parse(rs_m7.Fields("dom_ci1").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_inicio_ciclo =
                                        Format(DateTime.Parse(rs_m7.Fields("dom_ci1").Value.ToString), "HH:mm:ss")


                                    If Not IsDBNull(rs_m7.Fields("ret_sal_dom").Value) _
                                                And rs_m7.Fields("ret_sal_dom").Value.ToString <> "" _
                                                AndAlso Format(DateTime.Parse(rs_m7.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_m7_inicio_ciclo = Format(DateTime.Parse(SumarHoras(rs_m7.Fields("dom_ci1").Value.ToString, rs_m7.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If
                                If Not IsDBNull(rs_m7.Fields("dom_ap1").Value) _
                                AndAlso Format(DateTime.Parse(rs_m7.Fields("dom_ap1").Value.ToString), "HH:mm:ss") _
                                    <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_fin_ciclo_ap =
                                        Format(DateTime.Parse(rs_m7.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If hora_m7_fin_ciclo_ap > hora_m7_inicio_ciclo Then
                                    hora_m7_inicio_dia = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_fin_ciclo_ap < hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Try

                                    ElseIf hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_inicio_ciclo > hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If
                                End If
                                ' Example: dom_ci1 10:00:00 and dom_ap1 11:00:00, no delay: at
                                ' 10:30:00 neither guard fires and this test is false, so the
                                ' result is True.
                                If hora_m7_inicio_ciclo > hora_m7_inicio Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rs_m7.Fields("activo2").Value) AndAlso rs_m7.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_cierre - activo 1 - dia 7 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try

                    End If
                End If
                ' Slot 2 applies the same checks to the ci2 and ap2 fields, but shares the ret_sal
                ' delay fields with slot 1. It is reached when activo1 is not "True", when today's
                ' slot 1 block ended False or found closing passed with slot 2 active, or
                ' when that block threw.
                If Not IsDBNull(rs_m7.Fields("activo2").Value) Then
                    ' activo2 is read again here even when slot 1 already read it. A NULL or any
                    ' text other than True skips slot 2 and leads to the False at the end.
                    If rs_m7.Fields("activo2").Value.ToString = "True" Then
                        ' A slot-2 block whose day matches either returns from the function on
                        ' every outcome, or logs an error and falls through to the end.
                        Try
                            ' Monday, slot 2.
                            If dia_semana_m7 = 1 Then
                                ' hora_m7_inicio_ciclo and hora_m7_fin_ciclo_ap are not reset
                                ' before slot 2. A zero or skipped lun_ci2 or lun_ap2 therefore
                                ' keeps the value slot 1 set today, or midnight if slot 1 did not
                                ' run.
                                If Not IsDBNull(rs_m7.Fields("lun_ci2").Value) _
                                        AndAlso Format(DateTime.Parse(rs_m7.Fields("lun_ci2").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' lun_ci2 replaces any closing time slot 1 set. For example, a
                                    ' lun_ci1 of 14:00:00 gives way to a lun_ci2 of 22:00:00.
                                    hora_m7_inicio_ciclo =
                                        Format(DateTime.Parse(rs_m7.Fields("lun_ci2").Value.ToString), "HH:mm:ss")


                                    If Not IsDBNull(rs_m7.Fields("ret_sal_lun").Value) _
                                                And rs_m7.Fields("ret_sal_lun").Value.ToString <> "" _
                                                AndAlso Format(DateTime.Parse(rs_m7.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") _
                                      <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' Example: lun_ci2 22:00:00 and a SumarHoras result of
                                        ' 22:20:00 give closing 22:20:00 for the slot-2 tests.
                                        hora_m7_inicio_ciclo = Format(DateTime.Parse(SumarHoras(rs_m7.Fields("lun_ci2").Value.ToString, rs_m7.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                ' Example of the carry-over: with lun_ap1 23:00:00 from slot 1,
                                ' lun_ap2 NULL and lun_ci2 22:00:00, slot 2 sees a closed window
                                ' from 22:00:00 to 23:00:00.
                                If Not IsDBNull(rs_m7.Fields("lun_ap2").Value) _
                                    AndAlso Format(DateTime.Parse(rs_m7.Fields("lun_ap2").Value.ToString), "HH:mm:ss") _
                                    <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_fin_ciclo_ap =
                                        Format(DateTime.Parse(rs_m7.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If hora_m7_fin_ciclo_ap > hora_m7_inicio_ciclo Then
                                    hora_m7_inicio_dia = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_fin_ciclo_ap < hora_m7_inicio Then
                                        pasada_cierre = False
                                        ' Unlike slot 1, slot 2 returns on every outcome, so its
                                        ' answer is final.
                                        Exit Function

                                    ElseIf hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_inicio_ciclo > hora_m7_inicio Then
                                        ' Example: closing 22:00:00, opening 23:00:00, now
                                        ' 21:30:00 returns False here.
                                        pasada_cierre = False
                                        Exit Function

                                    End If
                                End If

                                ' Reached when the opening time is not later than closing, or when
                                ' now lies inside the closed window. In both cases, closing at or
                                ' before now returns True.
                                If hora_m7_inicio_ciclo > hora_m7_inicio Then
                                    pasada_cierre = False
                                    Exit Function

                                Else
                                    ' No other slot is consulted after this. True is returned
                                    ' directly, and the Finally block closes the recordset.
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            ' A failure in slot 2 is logged, and the result stays False through to
                            ' the end.
                            Err.Clear()

                            ' After this log, the later slot-2 blocks skip their bodies, so the
                            ' call closes the recordset and returns False.
                            errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_cierre - activo 2 - dia 1 - " & cuenta_m7 & " num_part: " & num_part_m7)

                        End Try
                        ' Tuesday slot 2 uses mar_ci2, ret_sal_mar and mar_ap2, with the combined
                        ' delay test rather than the split form of Tuesday slot 1.
                        Try
                            ' Tuesday, slot 2, with the same rules as Monday slot 2.
                            If dia_semana_m7 = 2 Then
                                If Not IsDBNull(rs_m7.Fields("mar_ci2").Value) _
                                    AndAlso Format(DateTime.Parse(rs_m7.Fields("mar_ci2").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_inicio_ciclo =
                                        Format(DateTime.Parse(rs_m7.Fields("mar_ci2").Value.ToString), "HH:mm:ss")


                                    If Not IsDBNull(rs_m7.Fields("ret_sal_mar").Value) _
                                        And rs_m7.Fields("ret_sal_mar").Value.ToString <> "" _
                                        AndAlso Format(DateTime.Parse(rs_m7.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") _
                                            <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_m7_inicio_ciclo = Format(DateTime.Parse(SumarHoras(rs_m7.Fields("mar_ci2").Value.ToString, rs_m7.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(rs_m7.Fields("mar_ap2").Value) _
                                    AndAlso Format(DateTime.Parse(rs_m7.Fields("mar_ap2").Value.ToString), "HH:mm:ss") _
                                    <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_fin_ciclo_ap =
                                        Format(DateTime.Parse(rs_m7.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: mar_ci2 16:30:00 and mar_ap2 17:00:00 give a closed
                                ' window from 16:30:00 to 17:00:00. At 16:45:00 the call returns
                                ' True, and at 17:10:00 it returns False.
                                If hora_m7_fin_ciclo_ap > hora_m7_inicio_ciclo Then
                                    hora_m7_inicio_dia = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_fin_ciclo_ap < hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Function

                                    ElseIf hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_inicio_ciclo > hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If
                                End If
                                ' Example: with slot 1 inactive and both mar_ci2 and mar_ap2 at
                                ' 00:00:00, both times stay midnight. This test is then never
                                ' true, and the call returns True at any time of day.
                                If hora_m7_inicio_ciclo > hora_m7_inicio Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_cierre - activo 2 - dia 2 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try
                        ' Wednesday slot 2 uses mie_ci2, ret_sal_mie and mie_ap2.
                        Try
                            ' Wednesday, slot 2, with the same rules as Monday slot 2.
                            If dia_semana_m7 = 3 Then
                                ' A mie_ci2 that cannot be parsed throws before any assignment.
                                ' The Catch logs it, and the call ends with False.
                                If Not IsDBNull(rs_m7.Fields("mie_ci2").Value) _
                                    AndAlso Format(DateTime.Parse(rs_m7.Fields("mie_ci2").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_inicio_ciclo =
                                        Format(DateTime.Parse(rs_m7.Fields("mie_ci2").Value.ToString), "HH:mm:ss")


                                    If Not IsDBNull(rs_m7.Fields("ret_sal_mie").Value) _
                                                And rs_m7.Fields("ret_sal_mie").Value.ToString <> "" _
                                                AndAlso Format(DateTime.Parse(rs_m7.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_m7_inicio_ciclo = Format(DateTime.Parse(SumarHoras(rs_m7.Fields("mie_ci2").Value.ToString, rs_m7.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If
                                If Not IsDBNull(rs_m7.Fields("mie_ap2").Value) _
                                AndAlso Format(DateTime.Parse(rs_m7.Fields("mie_ap2").Value.ToString), "HH:mm:ss") _
                                    <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_fin_ciclo_ap =
                                        Format(DateTime.Parse(rs_m7.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: mie_ci2 16:00:00 and mie_ap2 18:00:00: the call returns
                                ' False at 15:00:00, True at 17:00:00 and False at 18:30:00.
                                If hora_m7_fin_ciclo_ap > hora_m7_inicio_ciclo Then
                                    hora_m7_inicio_dia = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_fin_ciclo_ap < hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Function

                                    ElseIf hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_inicio_ciclo > hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If
                                End If
                                If hora_m7_inicio_ciclo > hora_m7_inicio Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_cierre - activo 2 - dia 3 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try

                        ' Thursday slot 2 uses jue_ci2, ret_sal_jue and jue_ap2.
                        Try
                            ' Thursday, slot 2, with the same rules as Monday slot 2.
                            If dia_semana_m7 = 4 Then
                                If Not IsDBNull(rs_m7.Fields("jue_ci2").Value) _
                                    AndAlso Format(DateTime.Parse(rs_m7.Fields("jue_ci2").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_inicio_ciclo =
                                        Format(DateTime.Parse(rs_m7.Fields("jue_ci2").Value.ToString), "HH:mm:ss")


                                    If Not IsDBNull(rs_m7.Fields("ret_sal_jue").Value) _
                                                And rs_m7.Fields("ret_sal_jue").Value.ToString <> "" _
                                                AndAlso Format(DateTime.Parse(rs_m7.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_m7_inicio_ciclo = Format(DateTime.Parse(SumarHoras(rs_m7.Fields("jue_ci2").Value.ToString, rs_m7.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If
                                If Not IsDBNull(rs_m7.Fields("jue_ap2").Value) _
                                AndAlso Format(DateTime.Parse(rs_m7.Fields("jue_ap2").Value.ToString), "HH:mm:ss") _
                                    <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_fin_ciclo_ap =
                                        Format(DateTime.Parse(rs_m7.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: jue_ci2 20:00:00 and jue_ap2 06:00:00: the opening is
                                ' earlier, so only the final test runs. The result is True from
                                ' 20:00:00 to 23:59:59 and False from 00:00:00 to 19:59:59, so
                                ' 03:00:00 gives False.
                                If hora_m7_fin_ciclo_ap > hora_m7_inicio_ciclo Then
                                    hora_m7_inicio_dia = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_fin_ciclo_ap < hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Function

                                    ElseIf hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_inicio_ciclo > hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If
                                End If
                                If hora_m7_inicio_ciclo > hora_m7_inicio Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_cierre - activo 2 - dia 4 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try

                        ' Friday slot 2 uses vie_ci2, ret_sal_vie and vie_ap2.
                        Try
                            ' Friday, slot 2, with the same rules as Monday slot 2.
                            If dia_semana_m7 = 5 Then
                                If Not IsDBNull(rs_m7.Fields("vie_ci2").Value) _
                                    AndAlso Format(DateTime.Parse(rs_m7.Fields("vie_ci2").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_inicio_ciclo =
                                        Format(DateTime.Parse(rs_m7.Fields("vie_ci2").Value.ToString), "HH:mm:ss")


                                    If Not IsDBNull(rs_m7.Fields("ret_sal_vie").Value) _
                                                And rs_m7.Fields("ret_sal_vie").Value.ToString <> "" _
                                                AndAlso Format(DateTime.Parse(rs_m7.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_m7_inicio_ciclo = Format(DateTime.Parse(SumarHoras(rs_m7.Fields("vie_ci2").Value.ToString, rs_m7.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If
                                If Not IsDBNull(rs_m7.Fields("vie_ap2").Value) _
                                AndAlso Format(DateTime.Parse(rs_m7.Fields("vie_ap2").Value.ToString), "HH:mm:ss") _
                                    <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_fin_ciclo_ap =
                                        Format(DateTime.Parse(rs_m7.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Equal closing and opening times, such as both 19:00:00, skip the
                                ' guards, so the call returns True from 19:00:00 on.
                                If hora_m7_fin_ciclo_ap > hora_m7_inicio_ciclo Then
                                    hora_m7_inicio_dia = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_fin_ciclo_ap < hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Function

                                    ElseIf hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_inicio_ciclo > hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If
                                End If
                                If hora_m7_inicio_ciclo > hora_m7_inicio Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_cierre - activo 2 - dia 5 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try
                        ' Saturday slot 2 uses sab_ci2, ret_sal_sab and sab_ap2.
                        Try
                            ' Saturday, slot 2, with the same rules as Monday slot 2.
                            If dia_semana_m7 = 6 Then
                                If Not IsDBNull(rs_m7.Fields("sab_ci2").Value) _
                                    AndAlso Format(DateTime.Parse(rs_m7.Fields("sab_ci2").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_inicio_ciclo =
                                        Format(DateTime.Parse(rs_m7.Fields("sab_ci2").Value.ToString), "HH:mm:ss")


                                    If Not IsDBNull(rs_m7.Fields("ret_sal_sab").Value) _
                                                And rs_m7.Fields("ret_sal_sab").Value.ToString <> "" _
                                                AndAlso Format(DateTime.Parse(rs_m7.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_m7_inicio_ciclo = Format(DateTime.Parse(SumarHoras(rs_m7.Fields("sab_ci2").Value.ToString, rs_m7.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If
                                If Not IsDBNull(rs_m7.Fields("sab_ap2").Value) _
                                AndAlso Format(DateTime.Parse(rs_m7.Fields("sab_ap2").Value.ToString), "HH:mm:ss") _
                                    <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_fin_ciclo_ap =
                                        Format(DateTime.Parse(rs_m7.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: sab_ci2 02:00:00 and sab_ap2 05:00:00: at 01:00:00 the
                                ' second guard returns False, at 03:00:00 the call returns True,
                                ' and at 05:30:00 the first guard returns False.
                                If hora_m7_fin_ciclo_ap > hora_m7_inicio_ciclo Then
                                    hora_m7_inicio_dia = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_fin_ciclo_ap < hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Function

                                    ElseIf hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_inicio_ciclo > hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If
                                End If
                                If hora_m7_inicio_ciclo > hora_m7_inicio Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_cierre - activo 2 - dia 6 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try
                        ' Sunday slot 2, the last day block, uses dom_ci2, ret_sal_dom and
                        ' dom_ap2.
                        Try
                            ' Sunday, slot 2, with the same rules as Monday slot 2.
                            If dia_semana_m7 = 7 Then
                                If Not IsDBNull(rs_m7.Fields("dom_ci2").Value) _
                                    AndAlso Format(DateTime.Parse(rs_m7.Fields("dom_ci2").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_inicio_ciclo =
                                        Format(DateTime.Parse(rs_m7.Fields("dom_ci2").Value.ToString), "HH:mm:ss")


                                    If Not IsDBNull(rs_m7.Fields("ret_sal_dom").Value) _
                                                And rs_m7.Fields("ret_sal_dom").Value.ToString <> "" _
                                                AndAlso Format(DateTime.Parse(rs_m7.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") _
                                        <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_m7_inicio_ciclo = Format(DateTime.Parse(SumarHoras(rs_m7.Fields("dom_ci2").Value.ToString, rs_m7.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If
                                If Not IsDBNull(rs_m7.Fields("dom_ap2").Value) _
                                AndAlso Format(DateTime.Parse(rs_m7.Fields("dom_ap2").Value.ToString), "HH:mm:ss") _
                                    <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_m7_fin_ciclo_ap =
                                        Format(DateTime.Parse(rs_m7.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: dom_ci2 23:00:00 and dom_ap2 23:30:00: at 23:15:00 the
                                ' call returns True, and at 23:45:00 it returns False.
                                If hora_m7_fin_ciclo_ap > hora_m7_inicio_ciclo Then
                                    hora_m7_inicio_dia = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_fin_ciclo_ap < hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Function

                                    ElseIf hora_m7_inicio <= hora_m7_inicio_dia And hora_m7_inicio_ciclo > hora_m7_inicio Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If
                                End If
                                If hora_m7_inicio_ciclo > hora_m7_inicio Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_cierre - activo 2 - dia 7     - " & cuenta_m7 & " num_part: " & num_part_m7)

                        End Try
                    End If
                End If
            End If
            ' Reached when there is no row, when neither slot is enabled, when today's blocks
            ' threw, or when slot 1 gave False and slot 2 is disabled.
            rs_m7.Close()
            ' The Close just above sets State to 0, so on this path the Finally block does not
            ' close the recordset a second time.
            pasada_cierre = False
        Catch ex As Exception
            ' Errors reaching here come from the query, the open, or reading activo1 or activo2.
            ' The result stays False.
            Err.Clear()
            If Not rs_m7 Is Nothing Then
                ' State above 0 means the recordset is open (adStateClosed is 0), so only an open
                ' recordset is closed here.
                If rs_m7.State > 0 Then
                    rs_m7.Filter = ""
                    rs_m7.Close()
                End If
                ' With rs_m7 set to Nothing, the AndAlso in the Finally block stops at the Nothing
                ' test and never reads State.
                rs_m7 = Nothing
            End If
            ' The error is logged once with the account and partition, then again with only the
            ' routine name.
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - Pasada Cierre -  -  Cuenta - " & cuenta_m7 & " num_part - " & num_part_m7)
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_cierre")
        Finally
            ' Runs on every exit, including each Exit Function in the day blocks, which leave the
            ' recordset open. Only a non-Nothing recordset that is still open is closed here.
            If Not rs_m7 Is Nothing AndAlso rs_m7.State > 0 Then rs_m7.Close()
        End Try
    End Function
End Module
