Partial Module Module2_7

    ''' <summary>
    ''' Returns True once the current local time of day has reached today's start time in the
    ''' horario row for this account and partition, and False otherwise. Two slots are tried in
    ''' order, first activo1 and then activo2. True from either one returns at once, from slot 1
    ''' only when slot 2 is inactive. No row, no
    ''' active slot, a False from the slots, or any error all give False.
    ''' </summary>
    Private Function pasada_cierre(ByVal cuenta_m7 As String, ByVal num_part_m7 As String) As Boolean

        ' Only the first row returned by the query is read; further rows for the same account and
        ' partition are ignored.
        Dim rsh_m7 As New ADODB.Recordset
        ' HoraI and HoraF are shared by every day block of both slots and are never reset between
        ' them. A block whose own column is unset keeps the value left by an earlier block, or the
        ' default Date, which compares as 00:00:00 against the time-only values built below.
        Dim HoraI As Date, HoraF As Date, horaAct As Date

        ' The default result. Every path that does not set True and leave through Exit Function
        ' ends up returning False.
        pasada_cierre = False

        Try
            ' With Monday as the first day of the week, Weekday gives 1 for Monday through 7 for
            ' Sunday. Value 1 selects the lun_ columns and 7 the dom_ columns, so within each slot
            ' exactly one of the seven day blocks does any work.
            Dim dia_semana As Integer = Weekday(Now, Microsoft.VisualBasic.FirstDayOfWeek.Monday)

            Dim datehoy As DateTime
            datehoy = Now
            datehoy = datehoy.ToUniversalTime()
            ' Formatting to HH:mm:ss and converting back drops the date part and any fraction of a
            ' second, leaving only the local time of day. For example, 21:30:15.742 on any date
            ' becomes 21:30:15. HoraI, HoraF and the 23:59:59 bound are built the same way, so all
            ' comparisons below are time-of-day comparisons.
            horaAct = CDate(Format(datehoy.ToLocalTime(), "HH:mm:ss"))

            ' Single quotes in both arguments are doubled so that each value stays inside its SQL
            ' string literal. The query runs on the shared connection dbs with a read-only lock,
            ' since nothing is written back.
            rsh_m7.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m7, "'", "''") & "' and num_part = '" & Replace(num_part_m7, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' With no matching row, both slots are skipped and the method falls through to the
            ' False at the end.
            If Not rsh_m7.EOF Then

                ' The slot counts as active only when activo1 renders as the text True, which is
                ' what a Boolean True gives through ToString. Any other value skips all seven day
                ' blocks of slot 1 and goes straight to slot 2.
                If Not IsDBNull(rsh_m7.Fields("activo1").Value) Then
                    If rsh_m7.Fields("activo1").Value.ToString = "True" Then

                        ' Each weekday has its own Try. A parse failure on one day's columns is
                        ' therefore logged and ends only that block, and execution continues with
                        ' the next block and then slot 2 instead of leaving the whole check.
                        Try
                            If dia_semana = 1 Then
                                ' A time that formats as 00:00:00 counts as unset, and HoraI then
                                ' keeps its earlier value. The value is parsed and cut back to
                                ' time of day, so lun_ci1 stored as 08:00 sets HoraI to 08:00:00
                                ' whatever date part the column carries.
                                If Not IsDBNull(rsh_m7.Fields("lun_ci1").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HoraI = CDate(Format(Date.Parse(rsh_m7.Fields("lun_ci1").Value.ToString), "HH:mm:ss"))
                                    ' The exit delay in ret_sal_lun is read only when the start
                                    ' time itself is set, and it is applied only when it is
                                    ' neither empty nor zero. Otherwise HoraI stays at the raw
                                    ' start time.
                                    If Not IsDBNull(rsh_m7.Fields("ret_sal_lun").Value) And rsh_m7.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        If Format(Date.Parse(rsh_m7.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' SumarHoras receives the raw start and delay strings.
                                            ' Its result is parsed and reduced to time of day
                                            ' again, so HoraI stays comparable with horaAct.
                                            HoraI = CDate(Format(Date.Parse(SumarHoras(rsh_m7.Fields("lun_ci1").Value.ToString, rsh_m7.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If

                                ' lun_ap1 gives the end of the range. If it is zero, HoraF keeps
                                ' its previous value; in slot 1 that is the default 00:00:00.
                                ' HoraF then cannot exceed HoraI, so only the start time decides.
                                If Not IsDBNull(rsh_m7.Fields("lun_ap1").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HoraF = CDate(Format(Date.Parse(rsh_m7.Fields("lun_ap1").Value.ToString), "HH:mm:ss"))
                                End If

                                'TRAMOS NOCTURNOS
                                If HoraF > HoraI Then
                                    ' When the end comes after the start on the same day, True
                                    ' requires the current time to lie inside the range. When the
                                    ' end is at or before the start, as in a range that runs past
                                    ' midnight, only the start is tested below. The 23:59:59 bound
                                    ' takes in every second of the day, the last one included.
                                    Dim h_l_d1 As Date = CDate(Format(Date.Parse("23:59:59"), "HH:mm:ss"))

                                    ' Past the end of the range. With start 08:00, end 20:00 and
                                    ' now 21:30, HoraF < horaAct holds and the result is False.
                                    ' Exit Try carries on through the other day blocks, which do
                                    ' not match, and then into slot 2.
                                    If horaAct <= h_l_d1 And HoraF < horaAct Then 'Alarma tramo activo 1 dia 1  -         nocturno 1 // matinal 2 // nocturno 1
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                    ' Before the start of the range. The same 08:00 to 20:00
                                    ' example at 07:00 stops here with False. A time that passes
                                    ' both checks lies between start and end, both ends included,
                                    ' so the test below returns True.
                                    If horaAct <= h_l_d1 And HoraI > horaAct Then 'Alarma tramo activo 1 dia 1  -         matinal 1 // nocturno 2 // matinal 1
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                ' The final decision for both range shapes: True once the current
                                ' time has reached HoraI. For a range that crosses midnight, with
                                ' start 22:00 and end 06:00, 23:00 gives True but 03:00 gives
                                ' False, because only the stretch before midnight is compared.
                                If HoraI > horaAct Then  'Alarma tramo activo 1
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    ' True is final when slot 2 is not active; with slot 2 active,
                                    ' slot 2 gives the answer.
                                    If Not IsDBNull(rsh_m7.Fields("activo2").Value) AndAlso rsh_m7.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If


                        Catch ex As Exception
                            ' The error is cleared and its message is passed to errors_log with
                            ' the slot, day, account and partition in the context text. The result
                            ' keeps its False value, and execution continues with the next block.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.7 - Pasada Cierre - Activo 1 -  Dia 1 -  Cuenta - " & cuenta_m7 & " num_part - " & num_part_m7)
                        End Try

                        Try
                            ' The same steps as the lun_ block, applied to the mar_ columns.
                            ' Because dia_semana is fixed for the whole call, at most one of these
                            ' day tests matches.
                            If dia_semana = 2 Then
                                If Not IsDBNull(rsh_m7.Fields("mar_ci1").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' If mar_ci1 is unset, HoraI keeps the default 00:00:00. The
                                    ' final comparison then returns True at any time of day.
                                    HoraI = CDate(Format(Date.Parse(rsh_m7.Fields("mar_ci1").Value.ToString), "HH:mm:ss"))
                                    ' The delay is only considered after the start time has passed
                                    ' its zero check, so a delay stored for a day with no start
                                    ' time has no effect.
                                    If Not IsDBNull(rsh_m7.Fields("ret_sal_mar").Value) And rsh_m7.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        Dim HorasT As String = Format(Date.Parse(rsh_m7.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss")
                                        If Format(Date.Parse(rsh_m7.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The adjusted start replaces the raw one for every
                                            ' comparison below, including the in-range checks.
                                            HoraI = CDate(Format(Date.Parse(SumarHoras(rsh_m7.Fields("mar_ci1").Value.ToString, rsh_m7.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If
                                ' mar_ap1 set to zero leaves HoraF at its earlier value, so the
                                ' range checks are skipped and only the start time matters.
                                If Not IsDBNull(rsh_m7.Fields("mar_ap1").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HoraF = CDate(Format(Date.Parse(rsh_m7.Fields("mar_ap1").Value.ToString), "HH:mm:ss"))

                                End If

                                'TRAMOS NOCTURNOS
                                If HoraF > HoraI Then
                                    ' For example, with mar_ci1 at 09:00 and mar_ap1 at 18:00, a
                                    ' check at 12:00 passes both tests below and returns True from
                                    ' the final comparison, while a check at 18:30 returns False
                                    ' here.
                                    Dim h_l_d1 As Date = CDate(Format(Date.Parse("23:59:59"), "HH:mm:ss"))

                                    ' Strictly less than: at exactly the end time this test fails,
                                    ' so the end minute still counts as inside the range.
                                    If horaAct <= h_l_d1 And HoraF < horaAct Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                    If horaAct <= h_l_d1 And HoraI > horaAct Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                ' At exactly the start time HoraI > horaAct is false, so the start
                                ' second itself already yields True.
                                If HoraI > horaAct Then
                                    pasada_cierre = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rsh_m7.Fields("activo2").Value) AndAlso rsh_m7.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    ' Leaves with True. The recordset is not visited again after
                                    ' this point.
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            ' Logged under day 2 of slot 1. Flow moves on to the mie_ block and
                            ' the rest of the method with the result still False.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.7 - Pasada Cierre - Activo 1 -  Dia 2 -  Cuenta - " & cuenta_m7 & " num_part - " & num_part_m7)
                        End Try
                        Try
                            ' The mie_ block. It follows the same sequence: start time, optional
                            ' delay, end time, then the range and start tests.
                            If dia_semana = 3 Then
                                If Not IsDBNull(rsh_m7.Fields("mie_ci1").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The parsed start is cut to HH:mm:ss before use, so a stored
                                    ' value carrying a date part compares on its time alone.
                                    HoraI = CDate(Format(Date.Parse(rsh_m7.Fields("mie_ci1").Value.ToString), "HH:mm:ss"))
                                    If Not IsDBNull(rsh_m7.Fields("ret_sal_mie").Value) And rsh_m7.Fields("ret_sal_mie").Value.ToString <> "" Then
                                        If Format(Date.Parse(rsh_m7.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The delay column ret_sal_mie is the same one used by
                                            ' slot 2 for this day; there is no separate delay per
                                            ' slot.
                                            HoraI = CDate(Format(Date.Parse(SumarHoras(rsh_m7.Fields("mie_ci1").Value.ToString, rsh_m7.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rsh_m7.Fields("mie_ap1").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' If mie_ap1 is earlier than the start, for example start
                                    ' 23:00 and end 05:00, the range checks below are skipped and
                                    ' the result depends only on whether 23:00 has been reached.
                                    HoraF = CDate(Format(Date.Parse(rsh_m7.Fields("mie_ap1").Value.ToString), "HH:mm:ss"))
                                End If

                                'TRAMOS NOCTURNOS
                                If HoraF > HoraI Then
                                    ' The same bound of one second before midnight as in the other
                                    ' blocks.
                                    Dim h_l_d1 As Date = CDate(Format(Date.Parse("23:59:59"), "HH:mm:ss"))
                                    If horaAct <= h_l_d1 And HoraF < horaAct Then 'nocturno 1 tramo 2 matinal tramo 2 - nocturno 1
                                        pasada_cierre = False
                                        Exit Try

                                    End If
                                    If horaAct <= h_l_d1 And HoraI > horaAct Then 'nocturno 1 tramo 2 matinal tramo 1 - matinal 1
                                        pasada_cierre = False
                                        Exit Try

                                    End If
                                End If
                                ' Example with start 10:00 and no end set: at 09:59 the result is
                                ' False and the next blocks run; at 10:00 it is True.
                                If HoraI > horaAct Then
                                    pasada_cierre = False
                                    Exit Try

                                Else
                                    If Not IsDBNull(rsh_m7.Fields("activo2").Value) AndAlso rsh_m7.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    ' Exit Function returns True directly from inside this Try.
                                    Exit Function

                                End If
                            End If
                        Catch ex As Exception
                            ' The context text spells this day as dia 3 for the error log; only
                            ' the message and context are recorded, and the result stays False.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - " & "Module2.7 - pasada_cierre - activo 1 - dia 3 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try
                        Try
                            ' The jue_ block, selected when dia_semana is 4.
                            If dia_semana = 4 Then
                                '4TO DIA
                                If Not IsDBNull(rsh_m7.Fields("jue_ci1").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' A jue_ci1 of zero leaves HoraI as it stands. In slot 1 no
                                    ' earlier block has changed it, because only one day block
                                    ' runs per call.
                                    HoraI = CDate(Format(Date.Parse(rsh_m7.Fields("jue_ci1").Value.ToString), "HH:mm:ss"))
                                    If Not IsDBNull(rsh_m7.Fields("ret_sal_jue").Value) And rsh_m7.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(Date.Parse(rsh_m7.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' With a delay set, the adjusted start is what gets
                                            ' compared below. Whether it may pass midnight depends
                                            ' on SumarHoras and on how its result parses.
                                            HoraI = CDate(Format(Date.Parse(SumarHoras(rsh_m7.Fields("jue_ci1").Value.ToString, rsh_m7.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss"))

                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rsh_m7.Fields("jue_ap1").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The end time is read regardless of whether a start time was
                                    ' set.
                                    HoraF = CDate(Format(Date.Parse(rsh_m7.Fields("jue_ap1").Value.ToString), "HH:mm:ss"))
                                End If

                                'TRAMOS NOCTURNOS

                                If HoraF > HoraI Then
                                    ' With jue_ci1 at 07:30 and jue_ap1 at 15:00, a check at 16:00
                                    ' is stopped by the first test below and a check at 07:00 by
                                    ' the second. Both give False and leave this Try.
                                    Dim h_l_d1 As Date = CDate(Format(Date.Parse("23:59:59"), "HH:mm:ss"))
                                    If horaAct <= h_l_d1 And HoraF < horaAct Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                    If horaAct <= h_l_d1 And HoraI > horaAct Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                ' Reached only when the range checks did not exit: either the
                                ' range is not ordered, or the current time lies inside it.
                                If HoraI > horaAct Then
                                    pasada_cierre = False
                                    Exit Try

                                Else
                                    If Not IsDBNull(rsh_m7.Fields("activo2").Value) AndAlso rsh_m7.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    ' A True here ends the call when slot 2 is not active; with slot
                                    ' 2 active, slot 2 gives the answer.
                                    Exit Function

                                End If
                            End If


                        Catch ex As Exception
                            ' The failure is recorded under day 4 of slot 1, and execution falls
                            ' through to the vie_ block.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - " & "Module2.7 - pasada_cierre - activo 1 - dia 4 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try
                        Try
                            ' The vie_ block, selected when dia_semana is 5.
                            If dia_semana = 5 Then
                                If Not IsDBNull(rsh_m7.Fields("vie_ci1").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Only a nonzero vie_ci1 changes HoraI.
                                    HoraI = CDate(Format(Date.Parse(rsh_m7.Fields("vie_ci1").Value.ToString), "HH:mm:ss"))
                                    If Not IsDBNull(rsh_m7.Fields("ret_sal_vie").Value) And rsh_m7.Fields("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(Date.Parse(rsh_m7.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The start is moved by the vie_ delay; the raw
                                            ' vie_ci1 text and the delay text both go to
                                            ' SumarHoras.
                                            HoraI = CDate(Format(Date.Parse(SumarHoras(rsh_m7.Fields("vie_ci1").Value.ToString, rsh_m7.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsh_m7.Fields("vie_ap1").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' A vie_ap1 of zero leaves HoraF at 00:00:00 in slot 1, which
                                    ' never exceeds HoraI.
                                    HoraF = CDate(Format(Date.Parse(rsh_m7.Fields("vie_ap1").Value.ToString), "HH:mm:ss"))
                                End If

                                'TRAMOS NOCTURNOS
                                If HoraF > HoraI Then
                                    ' A range that stays within the day, such as 06:00 to 22:00,
                                    ' enters these checks; a range such as 20:00 to 02:00 does
                                    ' not.
                                    Dim h_l_d1 As Date = CDate(Format(Date.Parse("23:59:59"), "HH:mm:ss"))

                                    If horaAct <= h_l_d1 And HoraF < horaAct Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                    If horaAct <= h_l_d1 And HoraI > horaAct Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                ' With a 20:00 to 02:00 range, 21:00 returns True here and 01:00
                                ' returns False, leaving slot 2 to decide.
                                If HoraI > horaAct Then
                                    pasada_cierre = False
                                    Exit Try

                                Else
                                    If Not IsDBNull(rsh_m7.Fields("activo2").Value) AndAlso rsh_m7.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    ' Returns True at once.
                                    Exit Function

                                End If
                            End If


                        Catch ex As Exception
                            ' Logged under day 5 of slot 1; the result is unchanged.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - " & "Module2.7 - pasada_cierre - activo 1 - dia 5 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try
                        Try
                            ' The sab_ block, selected when dia_semana is 6.
                            If dia_semana = 6 Then
                                If Not IsDBNull(rsh_m7.Fields("sab_ci1").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The sab_ci1 start time is cut to HH:mm:ss, like every other
                                    ' time used here.
                                    HoraI = CDate(Format(Date.Parse(rsh_m7.Fields("sab_ci1").Value.ToString), "HH:mm:ss"))
                                    If Not IsDBNull(rsh_m7.Fields("ret_sal_sab").Value) And rsh_m7.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(Date.Parse(rsh_m7.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The delayed start from SumarHoras replaces the start
                                            ' only when ret_sal_sab is nonzero.
                                            HoraI = CDate(Format(Date.Parse(SumarHoras(rsh_m7.Fields("sab_ci1").Value.ToString, rsh_m7.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsh_m7.Fields("sab_ap1").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' sab_ap1 supplies the end of the range when it is nonzero.
                                    HoraF = CDate(Format(Date.Parse(rsh_m7.Fields("sab_ap1").Value.ToString), "HH:mm:ss"))
                                End If

                                'TRAMOS NOCTURNOS
                                If HoraF > HoraI Then
                                    ' Example with start 12:00 and end 14:00 on this day: 13:00
                                    ' passes both tests below, 14:30 fails the first and 11:00
                                    ' fails the second.
                                    Dim h_l_d1 As Date = CDate(Format(Date.Parse("23:59:59"), "HH:mm:ss"))

                                    If horaAct <= h_l_d1 And HoraF < horaAct Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If
                                    If horaAct <= h_l_d1 And HoraI > horaAct Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                ' True only once HoraI has been reached; any earlier time leaves
                                ' the result False and moves on toward slot 2.
                                If HoraI > horaAct Then
                                    pasada_cierre = False
                                    Exit Try

                                Else
                                    If Not IsDBNull(rsh_m7.Fields("activo2").Value) AndAlso rsh_m7.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    ' Returns True; the Finally closes the recordset.
                                    Exit Function

                                End If
                            End If


                        Catch ex As Exception
                            ' Logged under day 6 of slot 1.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - " & "Module2.7 - pasada_cierre - activo 1 - dia 6 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try
                        Try
                            ' The dom_ block, selected when dia_semana is 7. It is the last day
                            ' block of slot 1.
                            If dia_semana = 7 Then
                                If Not IsDBNull(rsh_m7.Fields("dom_ci1").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Only a nonzero dom_ci1 replaces HoraI.
                                    HoraI = CDate(Format(Date.Parse(rsh_m7.Fields("dom_ci1").Value.ToString), "HH:mm:ss"))
                                    If Not IsDBNull(rsh_m7.Fields("ret_sal_dom").Value) And rsh_m7.Fields("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(Date.Parse(rsh_m7.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The delay for this day comes from ret_sal_dom.
                                            HoraI = CDate(Format(Date.Parse(SumarHoras(rsh_m7.Fields("dom_ci1").Value.ToString, rsh_m7.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsh_m7.Fields("dom_ap1").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' dom_ap1 is read the same way as the other end columns.
                                    HoraF = CDate(Format(Date.Parse(rsh_m7.Fields("dom_ap1").Value.ToString), "HH:mm:ss"))
                                End If

                                'TRAMOS NOCTURNOS
                                If HoraF > HoraI Then
                                    ' The same one-second-before-midnight bound as the other
                                    ' blocks.
                                    Dim h_l_d1 As Date = CDate(Format(Date.Parse("23:59:59"), "HH:mm:ss"))

                                    If horaAct <= h_l_d1 And HoraF < horaAct Then
                                        pasada_cierre = False
                                        Exit Try

                                    End If
                                    If horaAct <= h_l_d1 And HoraI > horaAct Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                ' The last test of slot 1: False here continues into the activo2
                                ' check.
                                If HoraI > horaAct Then
                                    pasada_cierre = False
                                    Exit Try

                                Else
                                    If Not IsDBNull(rsh_m7.Fields("activo2").Value) AndAlso rsh_m7.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True
                                    ' Returns True from slot 1.
                                    Exit Function

                                End If
                            End If

                        Catch ex As Exception
                            Err.Clear()
                            ' Logged under day 7 of slot 1. The extra spaces in the slot 2 day 7
                            ' text below are part of that log string.
                            errors_log(ex.Message, "Servicio Eventos - " & "Module2.7 - pasada_cierre - activo 1 - dia 7 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try

                    End If
                End If


                ' Slot 2 is reached only when slot 1 was inactive, returned False, failed, or
                ' found True with slot 2 active; any other True from slot 1 has already
                ' returned. HoraI and HoraF still hold
                ' the values slot 1 computed for today.
                If Not IsDBNull(rsh_m7.Fields("activo2").Value) Then
                    If rsh_m7.Fields("activo2").Value.ToString = "True" Then
                        ' Unlike slot 1, every outcome in these blocks leaves through Exit
                        ' Function. The first matching day therefore decides the call, unless it
                        ' raises an error.
                        Try
                            If dia_semana = 1 Then
                                ' If lun_ci2 is zero, HoraI keeps the start time slot 1 computed
                                ' for today, so slot 2 repeats that start test against its own end
                                ' time.
                                If Not IsDBNull(rsh_m7.Fields("lun_ci2").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HoraI = CDate(Format(Date.Parse(rsh_m7.Fields("lun_ci2").Value.ToString), "HH:mm:ss"))
                                    ' The delay column is shared with slot 1, so the same
                                    ' ret_sal_lun delay is added to the second start time.
                                    If Not IsDBNull(rsh_m7.Fields("ret_sal_lun").Value) And rsh_m7.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        If Format(Date.Parse(rsh_m7.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' For example, a slot 2 start of 16:00 with a nonzero
                                            ' delay becomes whatever time SumarHoras returns,
                                            ' reduced to HH:mm:ss.
                                            HoraI = CDate(Format(Date.Parse(SumarHoras(rsh_m7.Fields("lun_ci2").Value.ToString, rsh_m7.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rsh_m7.Fields("lun_ap2").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' A zero lun_ap2 leaves HoraF at slot 1's end time for today,
                                    ' which then forms the range with the slot 2 start.
                                    HoraF = CDate(Format(Date.Parse(rsh_m7.Fields("lun_ap2").Value.ToString), "HH:mm:ss"))
                                End If
                                'TRAMOS NOCTURNOS
                                If HoraF > HoraI Then
                                    ' Same range logic as slot 1, but this is the last chance:
                                    ' there is no further slot to fall back on.
                                    Dim h_l_d1 As Date = CDate(Format(Date.Parse("23:59:59"), "HH:mm:ss"))

                                    ' Past the end of the slot 2 range: False, and the call ends
                                    ' here.
                                    If horaAct <= h_l_d1 And HoraF < horaAct Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    ' Before the slot 2 start: False, ending the call.
                                    If horaAct <= h_l_d1 And HoraI > horaAct Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                ' The final answer of the call for Monday. For example, start
                                ' 16:00 with now 17:00 gives True, and now 15:00 gives False.
                                If HoraI > horaAct Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            ' Only an exception here lets execution reach the remaining slot 2
                            ' blocks and the closing lines of the method.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - " & "Module2.7 - pasada_cierre - activo 2 - dia 1 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try
                        Try
                            ' The mar_ block of slot 2.
                            If dia_semana = 2 Then
                                If Not IsDBNull(rsh_m7.Fields("mar_ci2").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' A nonzero mar_ci2 replaces the start inherited from slot 1.
                                    HoraI = CDate(Format(Date.Parse(rsh_m7.Fields("mar_ci2").Value.ToString), "HH:mm:ss"))
                                    If Not IsDBNull(rsh_m7.Fields("ret_sal_mar").Value) And rsh_m7.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        If Format(Date.Parse(rsh_m7.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The adjusted second start is again cut to time of
                                            ' day.
                                            HoraI = CDate(Format(Date.Parse(SumarHoras(rsh_m7.Fields("mar_ci2").Value.ToString, rsh_m7.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rsh_m7.Fields("mar_ap2").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' A nonzero mar_ap2 replaces the end inherited from slot 1.
                                    HoraF = CDate(Format(Date.Parse(rsh_m7.Fields("mar_ap2").Value.ToString), "HH:mm:ss"))
                                End If
                                'TRAMOS NOCTURNOS
                                If HoraF > HoraI Then
                                    ' With mar_ci2 at 14:00 and mar_ap2 at 23:00, a check at 23:30
                                    ' returns False below and one at 20:00 returns True.
                                    Dim h_l_d1 As Date = CDate(Format(Date.Parse("23:59:59"), "HH:mm:ss"))

                                    If horaAct <= h_l_d1 And HoraF < horaAct Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    If horaAct <= h_l_d1 And HoraI > horaAct Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                ' Decides the call whether or not the range checks applied.
                                If HoraI > horaAct Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged under day 2 of slot 2.
                            errors_log(ex.Message, "Servicio Eventos - " & "Module2.7 - pasada_cierre - activo 2 - dia 2 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try
                        Try
                            ' The mie_ block of slot 2.
                            If dia_semana = 3 Then
                                If Not IsDBNull(rsh_m7.Fields("mie_ci2").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Like the other slot 2 blocks, it can only override the start
                                    ' left by slot 1.
                                    HoraI = CDate(Format(Date.Parse(rsh_m7.Fields("mie_ci2").Value.ToString), "HH:mm:ss"))
                                    If Not IsDBNull(rsh_m7.Fields("ret_sal_mie").Value) And rsh_m7.Fields("ret_sal_mie").Value.ToString <> "" Then
                                        If Format(Date.Parse(rsh_m7.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The delay again comes from the shared ret_sal_mie
                                            ' column.
                                            HoraI = CDate(Format(Date.Parse(SumarHoras(rsh_m7.Fields("mie_ci2").Value.ToString, rsh_m7.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rsh_m7.Fields("mie_ap2").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' mie_ap2 overrides the end only when it is nonzero.
                                    HoraF = CDate(Format(Date.Parse(rsh_m7.Fields("mie_ap2").Value.ToString), "HH:mm:ss"))
                                End If
                                'TRAMOS NOCTURNOS
                                If HoraF > HoraI Then
                                    ' A slot 2 range such as 21:00 to 04:00 skips the checks
                                    ' below, so 22:00 gives True and 02:00 gives False.
                                    Dim h_l_d1 As Date = CDate(Format(Date.Parse("23:59:59"), "HH:mm:ss"))

                                    If horaAct <= h_l_d1 And HoraF < horaAct Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    If horaAct <= h_l_d1 And HoraI > horaAct Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                ' True here means the second start has been reached.
                                If HoraI > horaAct Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged under day 3 of slot 2.
                            errors_log(ex.Message, "Servicio Eventos - " & "Module2.7 - pasada_cierre - activo 2 - dia 3 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try
                        Try
                            ' The jue_ block of slot 2.
                            If dia_semana = 4 Then
                                If Not IsDBNull(rsh_m7.Fields("jue_ci2").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The jue_ci2 start is kept only when it is nonzero.
                                    HoraI = CDate(Format(Date.Parse(rsh_m7.Fields("jue_ci2").Value.ToString), "HH:mm:ss"))
                                    If Not IsDBNull(rsh_m7.Fields("ret_sal_jue").Value) And rsh_m7.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(Date.Parse(rsh_m7.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The delay is added only when ret_sal_jue is nonzero.
                                            HoraI = CDate(Format(Date.Parse(SumarHoras(rsh_m7.Fields("jue_ci2").Value.ToString, rsh_m7.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rsh_m7.Fields("jue_ap2").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' A nonzero jue_ap2 replaces the end time.
                                    HoraF = CDate(Format(Date.Parse(rsh_m7.Fields("jue_ap2").Value.ToString), "HH:mm:ss"))
                                End If
                                'TRAMOS NOCTURNOS
                                If HoraF > HoraI Then
                                    ' With a 13:00 to 19:00 range, 19:00 exactly still returns
                                    ' True, because the end test below is strictly less than.
                                    Dim h_l_d1 As Date = CDate(Format(Date.Parse("23:59:59"), "HH:mm:ss"))

                                    If horaAct <= h_l_d1 And HoraF < horaAct Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    If horaAct <= h_l_d1 And HoraI > horaAct Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                ' Decides the call for this day.
                                If HoraI > horaAct Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged under day 4 of slot 2.
                            errors_log(ex.Message, "Servicio Eventos - " & "Module2.7 - pasada_cierre - activo 2 - dia 4 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try
                        Try
                            ' The vie_ block of slot 2.
                            If dia_semana = 5 Then
                                If Not IsDBNull(rsh_m7.Fields("vie_ci2").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The vie_ci2 start is used only when it is nonzero.
                                    HoraI = CDate(Format(Date.Parse(rsh_m7.Fields("vie_ci2").Value.ToString), "HH:mm:ss"))
                                    If Not IsDBNull(rsh_m7.Fields("ret_sal_vie").Value) And rsh_m7.Fields("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(Date.Parse(rsh_m7.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The ret_sal_vie delay, added through SumarHoras as
                                            ' in the other blocks.
                                            HoraI = CDate(Format(Date.Parse(SumarHoras(rsh_m7.Fields("vie_ci2").Value.ToString, rsh_m7.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rsh_m7.Fields("vie_ap2").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' A nonzero vie_ap2 sets the end of the range.
                                    HoraF = CDate(Format(Date.Parse(rsh_m7.Fields("vie_ap2").Value.ToString), "HH:mm:ss"))
                                End If
                                'TRAMOS NOCTURNOS
                                If HoraF > HoraI Then
                                    ' With a 15:00 to 21:00 range, 14:59 returns False below and
                                    ' 15:00 reaches the final test.
                                    Dim h_l_d1 As Date = CDate(Format(Date.Parse("23:59:59"), "HH:mm:ss"))

                                    If horaAct <= h_l_d1 And HoraF < horaAct Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    If horaAct <= h_l_d1 And HoraI > horaAct Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                ' At this point the result depends only on whether the start has
                                ' been reached.
                                If HoraI > horaAct Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged under day 5 of slot 2.
                            errors_log(ex.Message, "Servicio Eventos - " & "Module2.7 - pasada_cierre - activo 2 - dia 5 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try
                        Try
                            ' The sab_ block of slot 2.
                            If dia_semana = 6 Then
                                If Not IsDBNull(rsh_m7.Fields("sab_ci2").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The sab_ci2 start, kept only when nonzero.
                                    HoraI = CDate(Format(Date.Parse(rsh_m7.Fields("sab_ci2").Value.ToString), "HH:mm:ss"))
                                    If Not IsDBNull(rsh_m7.Fields("ret_sal_sab").Value) And rsh_m7.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(Date.Parse(rsh_m7.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The ret_sal_sab delay, applied only when nonzero.
                                            HoraI = CDate(Format(Date.Parse(SumarHoras(rsh_m7.Fields("sab_ci2").Value.ToString, rsh_m7.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rsh_m7.Fields("sab_ap2").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' A nonzero sab_ap2 sets the end time.
                                    HoraF = CDate(Format(Date.Parse(rsh_m7.Fields("sab_ap2").Value.ToString), "HH:mm:ss"))
                                End If
                                'TRAMOS NOCTURNOS
                                If HoraF > HoraI Then
                                    ' With a 10:00 to 13:00 range, 13:01 returns False below.
                                    Dim h_l_d1 As Date = CDate(Format(Date.Parse("23:59:59"), "HH:mm:ss"))

                                    If horaAct <= h_l_d1 And HoraF < horaAct Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    If horaAct <= h_l_d1 And HoraI > horaAct Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                ' The final start-time test for this day.
                                If HoraI > horaAct Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged under day 6 of slot 2.
                            errors_log(ex.Message, "Servicio Eventos - " & "Module2.7 - pasada_cierre - activo 2 - dia 6 - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try
                        Try
                            ' The dom_ block of slot 2, the last day block in the method.
                            If dia_semana = 7 Then
                                If Not IsDBNull(rsh_m7.Fields("dom_ci2").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The dom_ci2 start, kept only when nonzero.
                                    HoraI = CDate(Format(Date.Parse(rsh_m7.Fields("dom_ci2").Value.ToString), "HH:mm:ss"))
                                    If Not IsDBNull(rsh_m7.Fields("ret_sal_dom").Value) And rsh_m7.Fields("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(Date.Parse(rsh_m7.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The ret_sal_dom delay, shared with slot 1.
                                            HoraI = CDate(Format(Date.Parse(SumarHoras(rsh_m7.Fields("dom_ci2").Value.ToString, rsh_m7.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rsh_m7.Fields("dom_ap2").Value) AndAlso Format(Date.Parse(rsh_m7.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' A nonzero dom_ap2 sets the end of the range.
                                    HoraF = CDate(Format(Date.Parse(rsh_m7.Fields("dom_ap2").Value.ToString), "HH:mm:ss"))
                                End If
                                'TRAMOS NOCTURNOS
                                If HoraF > HoraI Then
                                    ' With a 18:00 to 23:00 range, 23:30 returns False below,
                                    ' while 18:30 returns True.
                                    Dim h_l_d1 As Date = CDate(Format(Date.Parse("23:59:59"), "HH:mm:ss"))

                                    If horaAct <= h_l_d1 And HoraF < horaAct Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    If horaAct <= h_l_d1 And HoraI > horaAct Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                ' The final start-time test for the last day block.
                                If HoraI > horaAct Then
                                    pasada_cierre = False
                                    Exit Function
                                Else
                                    pasada_cierre = True
                                    Exit Function
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged under day 7 of slot 2.
                            errors_log(ex.Message, "Servicio Eventos - " & "Module2.7 - pasada_cierre - activo 2 - dia 7     - " & cuenta_m7 & " num_part: " & num_part_m7)
                        End Try
                    End If
                End If
            End If

            ' Reached when no row matched, when neither slot is active, when slot 1 gave False or
            ' failed and slot 2 is inactive, or when the slot 2 block for today failed.
            rsh_m7.Close()
            ' Explicitly returns False in all of these remaining cases.
            pasada_cierre = False

        Catch ex As Exception
            ' Outer failure, for example when the query cannot be opened. The result is still
            ' False here, because every True path has already returned.
            Err.Clear()

            If rsh_m7 Is Nothing = False Then
                ' A State above zero means the recordset is open, so it is closed only in that
                ' case before the reference is dropped.
                If rsh_m7.State > 0 Then
                    rsh_m7.Filter = ""
                    rsh_m7.Close()
                End If
                rsh_m7 = Nothing
            End If

            ' The same message is logged twice: once with the account and partition for tracing,
            ' and once with a short generic context.
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - Pasada Cierre -  -  Cuenta - " & cuenta_m7 & " num_part - " & num_part_m7)
            errors_log(ex.Message, "Servicio Eventos - " & "Module2.7 - pasada_cierre")
        Finally
            If Not rsh_m7 Is Nothing AndAlso rsh_m7.State > 0 Then rsh_m7.Close()
        End Try
    End Function

End Module
