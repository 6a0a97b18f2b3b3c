Partial Module Module2_1

    'funciones para el manejo de datos

    Private Function pasada_apert(cuenta_m1 As String, num_part_m1 As String) As Boolean

        ' Effective opening time for today's shift under test; it is reused for every day and for
        ' both shifts, and it stays at the DateTime default of midnight when no opening is read.
        Dim lunes_ape As DateTime
        ' Closing time; it keeps the default midnight when today's closing field is midnight, so
        ' the test lunes_cie < ahora then holds for any time after midnight, and it carries shift
        ' 1's closing into shift 2 when shift 2 sets none.
        Dim lunes_cie As DateTime
        ' Only the fields of the current row are read, so if several rows match the account and
        ' partition, the first one returned decides.
        Dim horario As New ADODB.Recordset

        ' Only the branches that jump straight to return_bool can make the function return True.
        pasada_apert = False
        Try

            Dim ahora As DateTime
            Dim dia As Integer

            ' With Monday as first day, Weekday gives 1 for Monday through 7 for Sunday, matching
            ' the seven day blocks in each shift; a Wednesday gives 3, so only the mie_ fields are
            ' read.
            dia = Weekday(Now, FirstDayOfWeek.Monday)
            ' Now is formatted as HH:mm:ss and the string is converted back to a DateTime, and
            ' every opening and closing below goes through the same Format step, so all values
            ' share one date part and comparisons such as lunes_ape < ahora compare clock times
            ' only.
            ahora = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")

            ' Single quotes inside the account and partition are doubled so each value stays one
            ' SQL string literal, e.g. ab'c is sent as 'ab''c'; the cursor is read-only.
            horario.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m1, "'", "''") & "' and num_part = '" & Replace(num_part_m1, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)


            ' When no row exists, both shift checks are skipped, the recordset is closed and the
            ' function returns False.
            If Not horario.EOF Then 'si esta vacio entonces la cuenta no tiene horario definido

                'check activo 1
                If (IsDBNull(horario.Fields("activo1").Value) = False) AndAlso (horario.Fields("activo1").Value.ToString = "True") Then 'verifica si esta activa

                    'valid day monday
                    If dia = 1 Then
                        ' Each day block has its own Try, so a bad value only abandons today's
                        ' shift 1 check: it is logged and control falls through to the shift 2
                        ' checks. AndAlso in the opening and closing conditions keeps a null field
                        ' from being parsed, so it counts like midnight.
                        Try
                            'check hora de apertura
                            If (IsDBNull(horario.Fields("lun_ap1").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                ' Formatting to HH:mm:ss drops any date stored with the time, so a
                                ' stored value carrying a date and 08:00:00 becomes just 08:00:00.
                                lunes_ape = Format(DateTime.Parse(horario.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                'por si tiene configurado la retencion de la alarma de apertura a un tiempo despues de la apertura pero antes de la hora de cierre
                                If (IsDBNull(horario.Fields("ret_ape_lun").Value) = False) And horario.Fields("ret_ape_lun").Value.ToString <> "" Then
                                    ' A retention of exactly 00:00:00 counts as none configured,
                                    ' so lunes_ape keeps the plain opening time.
                                    If Format(DateTime.Parse(horario.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' The effective opening becomes the result of SumarHoras
                                        ' for the opening and the retention, parsed and reduced to
                                        ' a time of day; if that result cannot be parsed,
                                        ' DateTime.Parse throws and the Catch ends this day's
                                        ' check.
                                        lunes_ape = Format(DateTime.Parse(SumarHoras(horario.Fields("lun_ap1").Value.ToString, horario.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                            End If

                            'check hora de cierre
                            If (IsDBNull(horario.Fields("lun_ci1").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                lunes_cie = Format(DateTime.Parse(horario.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                            End If

                            'check if closed
                            If (IsDBNull(horario.Fields("lun_ap1").Value) = True) OrElse (Format(DateTime.Parse(horario.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or lunes_ape < ahora Or lunes_cie < ahora Then
                                ' Reached when the opening is null or midnight, or the effective
                                ' opening or the closing is already earlier than now. With shift 2
                                ' active and shift 1 already closed, shift 2 decides: for shift 1
                                ' 08:00-13:00, shift 2 15:00-19:00 and now 14:00, control jumps,
                                ' and since 15:00 and 19:00 are both later than 14:00, the result
                                ' is False.
                                If (horario.Fields("activo2").Value.ToString = "True") AndAlso (lunes_cie < ahora) Then
                                    ' GoTo leaves the Try and skips the remaining day blocks; the
                                    ' shift 2 section reads today's fields again.
                                    GoTo jump_active2
                                Else
                                    ' Shift 1 alone decides when activo2 is false or null (its
                                    ' text is then empty) or when shift 1's closing is still
                                    ' ahead; for 08:00-13:00 at 10:00 the opening has passed, so
                                    ' the result is True.
                                    pasada_apert = True
                                    ' The jump skips the reset of pasada_apert to False near the
                                    ' end, which is what lets True reach the caller.
                                    GoTo return_bool
                                End If

                            End If
                        Catch ex As Exception
                            ' Clears the VB Err object; the exception itself is already handled by
                            ' this Catch, so the function keeps going.
                            Err.Clear()
                            ' The context text names the shift and the day number along with the
                            ' account and partition, so a bad field can be traced to one schedule
                            ' row and column.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 1 - dia 1 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                    End If

                    'valid day tuesday
                    If dia = 2 Then
                        ' The Tuesday block applies Monday's rules to the mar_ fields; dia holds a
                        ' single value, so at most one of the seven blocks in each shift runs per
                        ' call.
                        Try
                            'check hora de apertura
                            If (IsDBNull(horario.Fields("mar_ap1").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                ' With mar_ap1 at 09:00 and no retention, lunes_ape is 09:00
                                ' unless the ret_ape_mar branch below replaces it.
                                lunes_ape = Format(DateTime.Parse(horario.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                'por si tiene configurado la retencion de la alarma de apertura a un tiempo despues de la apertura pero antes de la hora de cierre
                                If (IsDBNull(horario.Fields("ret_ape_mar").Value) = False) And horario.Fields("ret_ape_mar").Value.ToString <> "" Then
                                    If Format(DateTime.Parse(horario.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' The same ret_ape_mar value is also added to mar_ap2 in
                                        ' shift 2's Tuesday block, so one retention applies to
                                        ' both of the day's openings.
                                        lunes_ape = Format(DateTime.Parse(SumarHoras(horario.Fields("mar_ap1").Value.ToString, horario.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                            End If

                            'check hora de cierre
                            If (IsDBNull(horario.Fields("mar_ci1").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                ' A mar_ci1 of 00:00:00 leaves lunes_cie at midnight, which the
                                ' test below treats as already passed.
                                lunes_cie = Format(DateTime.Parse(horario.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                            End If

                            'check if closed
                            If (IsDBNull(horario.Fields("mar_ap1").Value) = True) OrElse (Format(DateTime.Parse(horario.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or lunes_ape < ahora Or lunes_cie < ahora Then
                                ' With shift 2 off, mar_ap1 09:00 and mar_ci1 17:00 give True at
                                ' 18:00. At 08:00 neither time has passed, the condition is false,
                                ' and control falls through to shift 2's checks.
                                If (horario.Fields("activo2").Value.ToString = "True") AndAlso (lunes_cie < ahora) Then
                                    GoTo jump_active2
                                Else
                                    pasada_apert = True
                                    GoTo return_bool
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Shift 1 errors are logged, not rethrown, so the shift 2 result can
                            ' still be reported for the same call.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 1 - dia 2 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                    End If

                    'valid day wednesday
                    If dia = 3 Then
                        ' The Wednesday block reads the mie_ fields with the same rules as the
                        ' other days.
                        Try
                            'check hora de apertura
                            If (IsDBNull(horario.Fields("mie_ap1").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                ' An opening field that parses to midnight skips this assignment,
                                ' and the closed test below catches it through its second clause.
                                lunes_ape = Format(DateTime.Parse(horario.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                'por si tiene configurado la retencion de la alarma de apertura a un tiempo despues de la apertura pero antes de la hora de cierre
                                If (IsDBNull(horario.Fields("ret_ape_mie").Value) = False) And horario.Fields("ret_ape_mie").Value.ToString <> "" Then
                                    If Format(DateTime.Parse(horario.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        lunes_ape = Format(DateTime.Parse(SumarHoras(horario.Fields("mie_ap1").Value.ToString, horario.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                            End If

                            'check hora de cierre
                            If (IsDBNull(horario.Fields("mie_ci1").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                ' If mie_ci1 is midnight, lunes_cie keeps its default, so after
                                ' 00:00:00 the closing counts as passed and, with shift 2 active,
                                ' control moves to shift 2.
                                lunes_cie = Format(DateTime.Parse(horario.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                            End If

                            'check if closed
                            If (IsDBNull(horario.Fields("mie_ap1").Value) = True) OrElse (Format(DateTime.Parse(horario.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or lunes_ape < ahora Or lunes_cie < ahora Then
                                If (horario.Fields("activo2").Value.ToString = "True") AndAlso (lunes_cie < ahora) Then
                                    GoTo jump_active2
                                Else
                                    ' Also reached when mie_ap1 is exactly 00:00:00, which is read
                                    ' as no opening that day; with shift 2 off, the function
                                    ' reports True at any hour.
                                    pasada_apert = True
                                    GoTo return_bool
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Control continues to the label below after logging, because the
                            ' remaining day blocks do not match dia.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 1 - dia 3 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                    End If

                    'valid day thursday
                    If dia = 4 Then
                        ' The Thursday block reads the jue_ fields.
                        Try
                            'check hora de apertura
                            If (IsDBNull(horario.Fields("jue_ap1").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                lunes_ape = Format(DateTime.Parse(horario.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                'por si tiene configurado la retencion de la alarma de apertura a un tiempo despues de la apertura pero antes de la hora de cierre
                                If (IsDBNull(horario.Fields("ret_ape_jue").Value) = False) And horario.Fields("ret_ape_jue").Value.ToString <> "" Then
                                    If Format(DateTime.Parse(horario.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' ret_ape_jue is applied only when it is non-empty and not
                                        ' midnight, so an empty text field is skipped without
                                        ' parsing.
                                        lunes_ape = Format(DateTime.Parse(SumarHoras(horario.Fields("jue_ap1").Value.ToString, horario.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                            End If

                            'check hora de cierre
                            If (IsDBNull(horario.Fields("jue_ci1").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                ' jue_ci1 is read as a bare time of day, so a closing before the
                                ' opening is compared as given, with no rollover past midnight.
                                lunes_cie = Format(DateTime.Parse(horario.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                            End If

                            'check if closed
                            If (IsDBNull(horario.Fields("jue_ap1").Value) = True) OrElse (Format(DateTime.Parse(horario.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or lunes_ape < ahora Or lunes_cie < ahora Then
                                ' activo2 is tested here without a null check; a null converts to
                                ' empty text, which fails the comparison and leads to the True
                                ' branch.
                                If (horario.Fields("activo2").Value.ToString = "True") AndAlso (lunes_cie < ahora) Then
                                    GoTo jump_active2
                                Else
                                    ' Example: jue_ap1 07:00, jue_ci1 15:00, shift 2 off, now
                                    ' 07:05 gives True because the opening has passed.
                                    pasada_apert = True
                                    GoTo return_bool
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The logged day number 4 matches Thursday under the Monday-first
                            ' numbering set when dia was computed.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 1 - dia 4 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                    End If

                    'valid day friday
                    If dia = 5 Then
                        ' The Friday block reads the vie_ fields.
                        Try
                            'check hora de apertura
                            If (IsDBNull(horario.Fields("vie_ap1").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                lunes_ape = Format(DateTime.Parse(horario.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                'por si tiene configurado la retencion de la alarma de apertura a un tiempo despues de la apertura pero antes de la hora de cierre
                                If (IsDBNull(horario.Fields("ret_ape_vie").Value) = False) And horario.Fields("ret_ape_vie").Value.ToString <> "" Then
                                    If Format(DateTime.Parse(horario.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' Any parse failure of the retention or of the sum ends
                                        ' this block in the Catch and leaves lunes_ape at the
                                        ' plain opening.
                                        lunes_ape = Format(DateTime.Parse(SumarHoras(horario.Fields("vie_ap1").Value.ToString, horario.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                            End If

                            'check hora de cierre
                            If (IsDBNull(horario.Fields("vie_ci1").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                ' When vie_ci1 is set, it replaces the default midnight, so the
                                ' closing clause only holds once that time has gone by.
                                lunes_cie = Format(DateTime.Parse(horario.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                            End If

                            'check if closed
                            If (IsDBNull(horario.Fields("vie_ap1").Value) = True) OrElse (Format(DateTime.Parse(horario.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or lunes_ape < ahora Or lunes_cie < ahora Then
                                ' Example: vie_ap1 08:00, vie_ci1 12:00, shift 2 active, now 12:30
                                ' jumps to shift 2; at 11:00 it returns True from shift 1.
                                If (horario.Fields("activo2").Value.ToString = "True") AndAlso (lunes_cie < ahora) Then
                                    GoTo jump_active2
                                Else
                                    pasada_apert = True
                                    GoTo return_bool
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' A logged Friday error still lets shift 2's Friday block run.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 1 - dia 5 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                    End If

                    'valid day saturday
                    If dia = 6 Then
                        ' The Saturday block reads the sab_ fields.
                        Try
                            'check hora de apertura
                            If (IsDBNull(horario.Fields("sab_ap1").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                lunes_ape = Format(DateTime.Parse(horario.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                'por si tiene configurado la retencion de la alarma de apertura a un tiempo despues de la apertura pero antes de la hora de cierre
                                If (IsDBNull(horario.Fields("ret_ape_sab").Value) = False) And horario.Fields("ret_ape_sab").Value.ToString <> "" Then
                                    If Format(DateTime.Parse(horario.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' Only the opening is shifted by the retention; sab_ci1
                                        ' below is read unchanged.
                                        lunes_ape = Format(DateTime.Parse(SumarHoras(horario.Fields("sab_ap1").Value.ToString, horario.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                            End If

                            'check hora de cierre
                            If (IsDBNull(horario.Fields("sab_ci1").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                ' With no Saturday closing, lunes_cie stays midnight, so shift 1
                                ' counts as closed at any time after midnight whenever the opening
                                ' test is reached.
                                lunes_cie = Format(DateTime.Parse(horario.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                            End If

                            'check if closed
                            If (IsDBNull(horario.Fields("sab_ap1").Value) = True) OrElse (Format(DateTime.Parse(horario.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or lunes_ape < ahora Or lunes_cie < ahora Then
                                ' If the shift 1 opening is midnight and shift 2 is active, the
                                ' default midnight closing sends control to shift 2.
                                If (horario.Fields("activo2").Value.ToString = "True") AndAlso (lunes_cie < ahora) Then
                                    GoTo jump_active2
                                Else
                                    pasada_apert = True
                                    GoTo return_bool
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The log text carries day 6 for Saturday.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 1 - dia 6 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                    End If

                    'valid day sunday
                    If dia = 7 Then
                        ' The Sunday block reads the dom_ fields; day 7 is the last value Weekday
                        ' returns with a Monday start.
                        Try
                            'check hora de apertura
                            If (IsDBNull(horario.Fields("dom_ap1").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                lunes_ape = Format(DateTime.Parse(horario.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                'por si tiene configurado la retencion de la alarma de apertura a un tiempo despues de la apertura pero antes de la hora de cierre
                                If (IsDBNull(horario.Fields("ret_ape_dom").Value) = False) And horario.Fields("ret_ape_dom").Value.ToString <> "" Then
                                    If Format(DateTime.Parse(horario.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' As on other days, the retention dom field is shared with
                                        ' shift 2's Sunday block.
                                        lunes_ape = Format(DateTime.Parse(SumarHoras(horario.Fields("dom_ap1").Value.ToString, horario.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                            End If

                            'check hora de cierre
                            If (IsDBNull(horario.Fields("dom_ci1").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                ' dom_ci1 is written into lunes_cie only when it is set and not
                                ' midnight.
                                lunes_cie = Format(DateTime.Parse(horario.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                            End If

                            'check if closed
                            If (IsDBNull(horario.Fields("dom_ap1").Value) = True) OrElse (Format(DateTime.Parse(horario.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or lunes_ape < ahora Or lunes_cie < ahora Then
                                ' Example: dom_ap1 10:00, dom_ci1 14:00, shift 2 active, now 16:00
                                ' jumps to shift 2; with shift 2 off, it returns True.
                                If (horario.Fields("activo2").Value.ToString = "True") AndAlso (lunes_cie < ahora) Then
                                    GoTo jump_active2
                                Else
                                    ' True is set just before the jump out of the Try, so a later
                                    ' exception cannot turn it back to False.
                                    pasada_apert = True
                                    GoTo return_bool
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Reached only for Sunday errors in shift 1.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 1 - dia 7 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                    End If
                End If

' Reached by the jumps above or by falling through after shift 1, including when activo1 is off or
' shift 1 found nothing passed, so shift 2 is always evaluated unless shift 1 already returned
' True.
jump_active2:
                'check activo 2
                If (IsDBNull(horario.Fields("activo2").Value) = False) AndAlso (horario.Fields("activo2").Value.ToString = "True") Then 'verifica si esta activa

                    'valid day monday
                    If dia = 1 Then
                        ' Shift 2 uses the lun_ap2 and lun_ci2 fields but the same ret_ape_lun
                        ' retention as shift 1. Unlike shift 1, a passed opening or closing
                        ' returns True directly, and anything else ends in False.
                        Try
                            'check hora de apertura
                            If (IsDBNull(horario.Fields("lun_ap2").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                ' lunes_ape is overwritten with shift 2's opening, so shift 1's
                                ' value matters here only if this assignment is skipped.
                                lunes_ape = Format(DateTime.Parse(horario.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                'por si tiene configurado la retencion de la alarma de apertura a un tiempo despues de la apertura pero antes de la hora de cierre
                                If (IsDBNull(horario.Fields("ret_ape_lun").Value) = False) And horario.Fields("ret_ape_lun").Value.ToString <> "" Then
                                    If Format(DateTime.Parse(horario.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' The retention pushes shift 2's opening later in the same
                                        ' way it does for shift 1.
                                        lunes_ape = Format(DateTime.Parse(SumarHoras(horario.Fields("lun_ap2").Value.ToString, horario.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                            End If

                            'check hora de cierre
                            If (IsDBNull(horario.Fields("lun_ci2").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                ' If lun_ci2 is midnight, lunes_cie keeps shift 1's closing or the
                                ' default midnight, so the closing clause may already hold from
                                ' shift 1's value.
                                lunes_cie = Format(DateTime.Parse(horario.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                            End If

                            'check if closed
                            If (IsDBNull(horario.Fields("lun_ap2").Value) = True) OrElse (Format(DateTime.Parse(horario.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or lunes_ape < ahora Or lunes_cie < ahora Then
                                ' Example: shift 2 at 15:00-19:00 and now 16:00 gives True,
                                ' because 15:00 is earlier than 16:00; at 14:00 neither clause
                                ' holds and the function returns False.
                                pasada_apert = True
                                ' Skips the final reset, so True reaches the caller.
                                GoTo return_bool
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' After a shift 2 error, the function closes the recordset and returns
                            ' False.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 2 - dia 1 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                    End If

                    'valid day tuesday
                    If dia = 2 Then
                        ' The Tuesday block of shift 2 reads mar_ap2 and mar_ci2.
                        Try
                            'check hora de apertura
                            If (IsDBNull(horario.Fields("mar_ap2").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                lunes_ape = Format(DateTime.Parse(horario.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                'por si tiene configurado la retencion de la alarma de apertura a un tiempo despues de la apertura pero antes de la hora de cierre
                                If (IsDBNull(horario.Fields("ret_ape_mar").Value) = False) And horario.Fields("ret_ape_mar").Value.ToString <> "" Then
                                    If Format(DateTime.Parse(horario.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' ret_ape_mar is the same retention used for mar_ap1 in
                                        ' shift 1.
                                        lunes_ape = Format(DateTime.Parse(SumarHoras(horario.Fields("mar_ap2").Value.ToString, horario.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                            End If

                            'check hora de cierre
                            If (IsDBNull(horario.Fields("mar_ci2").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                lunes_cie = Format(DateTime.Parse(horario.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                            End If

                            'check if closed
                            If (IsDBNull(horario.Fields("mar_ap2").Value) = True) OrElse (Format(DateTime.Parse(horario.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or lunes_ape < ahora Or lunes_cie < ahora Then
                                ' A mar_ap2 of 00:00:00 counts as closed for shift 2 and returns
                                ' True at any hour.
                                pasada_apert = True
                                GoTo return_bool
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with shift 2 and day 2 in the context text.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 2 - dia 2 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try

                    End If

                    'valid day wednesday
                    If dia = 3 Then
                        ' The Wednesday block of shift 2 reads mie_ap2 and mie_ci2.
                        Try
                            'check hora de apertura
                            If (IsDBNull(horario.Fields("mie_ap2").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                ' Example: mie_ap2 16:00 with no retention gives lunes_ape 16:00,
                                ' and at 15:59 the opening clause below is false.
                                lunes_ape = Format(DateTime.Parse(horario.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                'por si tiene configurado la retencion de la alarma de apertura a un tiempo despues de la apertura pero antes de la hora de cierre
                                If (IsDBNull(horario.Fields("ret_ape_mie").Value) = False) And horario.Fields("ret_ape_mie").Value.ToString <> "" Then
                                    If Format(DateTime.Parse(horario.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        lunes_ape = Format(DateTime.Parse(SumarHoras(horario.Fields("mie_ap2").Value.ToString, horario.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                            End If

                            'check hora de cierre
                            If (IsDBNull(horario.Fields("mie_ci2").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                ' Without mie_ci2, the closing comparison uses whatever lunes_cie
                                ' already holds.
                                lunes_cie = Format(DateTime.Parse(horario.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                            End If

                            'check if closed
                            If (IsDBNull(horario.Fields("mie_ap2").Value) = True) OrElse (Format(DateTime.Parse(horario.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or lunes_ape < ahora Or lunes_cie < ahora Then
                                ' True here means shift 2's opening or closing has gone by, or it
                                ' has no opening.
                                pasada_apert = True
                                GoTo return_bool
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with shift 2 and day 3.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 2 - dia 3 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                    End If

                    'valid day thursday
                    If dia = 4 Then
                        ' The Thursday block of shift 2 reads jue_ap2 and jue_ci2.
                        Try
                            'check hora de apertura
                            If (IsDBNull(horario.Fields("jue_ap2").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                lunes_ape = Format(DateTime.Parse(horario.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                'por si tiene configurado la retencion de la alarma de apertura a un tiempo despues de la apertura pero antes de la hora de cierre
                                If (IsDBNull(horario.Fields("ret_ape_jue").Value) = False) And horario.Fields("ret_ape_jue").Value.ToString <> "" Then
                                    If Format(DateTime.Parse(horario.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' The sum with ret_ape_jue is parsed and trimmed to
                                        ' HH:mm:ss like every other time.
                                        lunes_ape = Format(DateTime.Parse(SumarHoras(horario.Fields("jue_ap2").Value.ToString, horario.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                            End If

                            'check hora de cierre
                            If (IsDBNull(horario.Fields("jue_ci2").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                ' When jue_ci2 is set, shift 1's closing is overwritten and no
                                ' longer affects the result.
                                lunes_cie = Format(DateTime.Parse(horario.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                            End If

                            'check if closed
                            If (IsDBNull(horario.Fields("jue_ap2").Value) = True) OrElse (Format(DateTime.Parse(horario.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or lunes_ape < ahora Or lunes_cie < ahora Then
                                ' Example: jue_ap2 14:00 and jue_ci2 18:00 at 19:00 gives True
                                ' through both clauses.
                                pasada_apert = True
                                GoTo return_bool
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with shift 2 and day 4.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 2 - dia 4 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                    End If

                    'valid day friday
                    If dia = 5 Then
                        ' The Friday block of shift 2 reads vie_ap2 and vie_ci2.
                        Try
                            'check hora de apertura
                            If (IsDBNull(horario.Fields("vie_ap2").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                lunes_ape = Format(DateTime.Parse(horario.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                'por si tiene configurado la retencion de la alarma de apertura a un tiempo despues de la apertura pero antes de la hora de cierre
                                If (IsDBNull(horario.Fields("ret_ape_vie").Value) = False) And horario.Fields("ret_ape_vie").Value.ToString <> "" Then
                                    If Format(DateTime.Parse(horario.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' ret_ape_vie is shared with shift 1's Friday opening.
                                        lunes_ape = Format(DateTime.Parse(SumarHoras(horario.Fields("vie_ap2").Value.ToString, horario.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                            End If

                            'check hora de cierre
                            If (IsDBNull(horario.Fields("vie_ci2").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                ' A vie_ci2 of midnight leaves lunes_cie unchanged from shift 1.
                                lunes_cie = Format(DateTime.Parse(horario.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                            End If

                            'check if closed
                            If (IsDBNull(horario.Fields("vie_ap2").Value) = True) OrElse (Format(DateTime.Parse(horario.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or lunes_ape < ahora Or lunes_cie < ahora Then
                                ' Returns True when Friday's second opening is unset, midnight or
                                ' past.
                                pasada_apert = True
                                GoTo return_bool
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with shift 2 and day 5.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 2 - dia 5 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                    End If

                    'valid day saturday
                    If dia = 6 Then
                        ' The Saturday block of shift 2 reads sab_ap2 and sab_ci2.
                        Try
                            'check hora de apertura
                            If (IsDBNull(horario.Fields("sab_ap2").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                lunes_ape = Format(DateTime.Parse(horario.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                'por si tiene configurado la retencion de la alarma de apertura a un tiempo despues de la apertura pero antes de la hora de cierre
                                If (IsDBNull(horario.Fields("ret_ape_sab").Value) = False) And horario.Fields("ret_ape_sab").Value.ToString <> "" Then
                                    If Format(DateTime.Parse(horario.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' The retention result replaces sab_ap2 only when
                                        ' ret_ape_sab is non-empty and not midnight.
                                        lunes_ape = Format(DateTime.Parse(SumarHoras(horario.Fields("sab_ap2").Value.ToString, horario.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                            End If

                            'check hora de cierre
                            If (IsDBNull(horario.Fields("sab_ci2").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                ' sab_ci2 is compared as a bare time of day, like every other
                                ' closing.
                                lunes_cie = Format(DateTime.Parse(horario.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                            End If

                            'check if closed
                            If (IsDBNull(horario.Fields("sab_ap2").Value) = True) OrElse (Format(DateTime.Parse(horario.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or lunes_ape < ahora Or lunes_cie < ahora Then
                                ' Example: sab_ap2 00:00:00 returns True at any hour, because
                                ' midnight means no opening.
                                pasada_apert = True
                                GoTo return_bool
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with shift 2 and day 6.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 2 - dia 6 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                    End If

                    'valid day sunday
                    If dia = 7 Then
                        ' The Sunday block of shift 2 reads dom_ap2 and dom_ci2; it is the last
                        ' check before the default result.
                        Try
                            'check hora de apertura
                            If (IsDBNull(horario.Fields("dom_ap2").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                lunes_ape = Format(DateTime.Parse(horario.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                'por si tiene configurado la retencion de la alarma de apertura a un tiempo despues de la apertura pero antes de la hora de cierre
                                If (IsDBNull(horario.Fields("ret_ape_dom").Value) = False) And horario.Fields("ret_ape_dom").Value.ToString <> "" Then
                                    If Format(DateTime.Parse(horario.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' ret_ape_dom shifts dom_ap2 the same way it shifts
                                        ' dom_ap1.
                                        lunes_ape = Format(DateTime.Parse(SumarHoras(horario.Fields("dom_ap2").Value.ToString, horario.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                            End If

                            'check hora de cierre
                            If (IsDBNull(horario.Fields("dom_ci2").Value) = False) AndAlso Format(DateTime.Parse(horario.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                ' If dom_ci2 is unset, lunes_cie keeps shift 1's closing or the
                                ' default midnight.
                                lunes_cie = Format(DateTime.Parse(horario.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                            End If

                            'check if closed
                            If (IsDBNull(horario.Fields("dom_ap2").Value) = True) OrElse (Format(DateTime.Parse(horario.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or lunes_ape < ahora Or lunes_cie < ahora Then
                                ' Returns True when Sunday's second opening is unset, midnight or
                                ' past.
                                pasada_apert = True
                                GoTo return_bool
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged with shift 2 and day 7.
                            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 2 - dia 7 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                    End If
                End If

            End If 'fin si existe horario para la cunta buscada

            ' Reached when neither shift returned True, including when no row matched.
            horario.Close()

            ' Sets the result to False on this path, whatever happened in the blocks above.
            pasada_apert = False

        Catch ex As Exception

            ' This outer Catch handles failures outside the day blocks, such as the query failing
            ' or a field read in the activo tests that cannot be done.
            Err.Clear()

            'manejador de errores
            ' Only an open recordset is closed, which excludes one whose Open call itself failed.
            If Not horario Is Nothing Then
                ' A State above zero means the recordset is open; zero is the closed state.
                If horario.State > 0 Then
                    horario.Filter = ""
                    horario.Close()
                End If
                ' The reference is released, so this local recordset is not used again.
                horario = Nothing
            End If

            ' The result is False on this path, because True is set only right before a jump out
            ' of the Try.
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert")
        End Try
' Both the True jumps and the normal and error paths end here; the function returns whatever
' pasada_apert holds. Only the True jumps arrive with the recordset still open.
return_bool:
        If Not horario Is Nothing AndAlso horario.State > 0 Then horario.Close()
    End Function

End Module
