Imports ADODB

Partial Module Module2_8

    '''''Comportamiento de pasada 4-5-1 - Pasada de Apertura'''
    Private Function pasada_apert(ByVal cuenta_m8 As String, ByVal num_part_m8 As String) As Boolean
        ' The recordset holds the schedule row for the account and partition. It is declared
        ' outside the Try so that the outer Catch can still reach it and close it.
        Dim periodos As New Recordset
        ' The result defaults to False. It becomes True only on the paths that set it and leave at
        ' once through Exit Function; every other path ends with False.
        pasada_apert = False
        Try
            Dim hora_actual As Date
            Dim hora1apertura As Date
            Dim hora1cierre As Date

            ' With Monday as the first day of the week, Weekday returns 1 for Monday through 7 for
            ' Sunday. That number picks the one day block that runs in each of the two period
            ' sections below.
            Dim dia_sem As Integer = Weekday(Now, FirstDayOfWeek.Monday)

            ' The time is read once, so every comparison in this call uses the same moment.
            Dim hora_sistema As Date = Now
            ' The time is converted to UTC here and back to local time on the next line, so the
            ' value compared below is the local clock time.
            hora_sistema = hora_sistema.ToUniversalTime
            ' The value is formatted as HH:mm:ss and assigned to a Date, which keeps only the time
            ' of day. Schedule times go through the same conversion, so all comparisons are
            ' between clock times only. For example, 2:05:30 PM becomes 14:05:30.
            hora_actual = Format(hora_sistema.ToLocalTime, "HH:mm:ss")

            ' Any single quote in either key is doubled so that each value stays inside its SQL
            ' string literal. The cursor is read-only on the shared connection dbs, and only the
            ' current (first) row is ever read.
            periodos.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m8, "'", "''") & "' and num_part = '" & Replace(num_part_m8, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            ' When there is no schedule row, neither section runs, and the recordset is closed and
            ' False is returned.
            If Not periodos.EOF Then
                ' activo1 turns on period 1, which uses the xxx_ap1 and xxx_ci1 fields. When it is
                ' null, this whole section is skipped and only period 2 can return True.
                If Not IsDBNull(periodos("activo1").Value) Then

                    ' The field is compared as text, so only a value whose string form is exactly
                    ' "True" turns the period on.
                    If periodos("activo1").Value.ToString = "True" Then
                        'para Lunes
                        If dia_sem = 1 Then
                            ' Each day block has its own Try. A failure inside it is logged with
                            ' the period and day number, and evaluation then goes on to the period
                            ' 2 section instead of ending the function.
                            Try
                                ' An opening stored as 00:00:00 is treated as not configured. In
                                ' that case hora1apertura keeps the value it had when declared,
                                ' the default Date, whose time of day is midnight.
                                If Not IsDBNull(periodos("lun_ap1").Value) AndAlso Format(DateTime.Parse(periodos("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' This is the Monday opening for period 1, reduced to its time
                                    ' of day so it can be compared with hora_actual.
                                    hora1apertura = Format(DateTime.Parse(periodos("lun_ap1").Value.ToString), "HH:mm:ss")
                                    ' The Monday delay ret_ape_lun is used only when it is neither
                                    ' null nor empty, and on the next line only when it is not
                                    ' 00:00:00.
                                    If Not IsDBNull(periodos("ret_ape_lun").Value) And periodos("ret_ape_lun").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(periodos("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The effective opening is the sum that SumarHoras
                                            ' returns for the opening and the delay. For example,
                                            ' lun_ap1 08:00:00 with ret_ape_lun 00:15:00 gives an
                                            ' effective opening of 08:15:00.
                                            hora1apertura = Format(DateTime.Parse(SumarHoras(periodos("lun_ap1").Value.ToString, periodos("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' When the closing is null or midnight, hora1cierre keeps its
                                ' default midnight. Midnight is earlier than any later time of
                                ' day, so the closing test below is true at every moment after
                                ' 00:00:00.
                                If Not IsDBNull(periodos("lun_ci1").Value) AndAlso Format(DateTime.Parse(periodos("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1cierre = Format(DateTime.Parse(periodos("lun_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Period 1 is decided here when any of these holds: the opening is
                                ' missing or 00:00:00, the delayed opening is earlier than now, or
                                ' the closing is earlier than now. Example: with opening 08:15,
                                ' closing 13:00 and now 07:00, all tests are false, so nothing is
                                ' returned and flow reaches the period 2 section.
                                If IsDBNull(periodos("lun_ap1").Value) OrElse Format(DateTime.Parse(periodos("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora1apertura < hora_actual Or hora1cierre < hora_actual Then
                                    'Revaluamos el activo 2
                                    If periodos("activo2").Value.ToString = "True" And hora1cierre < hora_actual Then
                                    Else
                                        'Actividad 1 PLC no activa para este momento pero vamos a continuar con activo 2
                                        pasada_apert = True
                                        ' True is returned unless period 2 is active and period
                                        ' 1's closing has already passed; in that case the empty
                                        ' Then branch lets period 2 decide. Example with
                                        ' 08:15–13:00 and activo2 True: at 10:00 the closing has
                                        ' not passed, so True is returned; at 14:00 it has passed,
                                        ' so flow continues to period 2.
                                        Exit Function
                                    End If

                                End If
                            Catch ex As Exception
                                ' The legacy Err object is reset so that no error state from this
                                ' block is left behind for later code in the function.
                                Err.Clear()
                                ' The log context names the period and day, plus the account and
                                ' partition, so the schedule row that failed can be found.
                                errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 1 - dia 1 - " & cuenta_m8 & " num_part: " & num_part_m8)
                            End Try
                        End If

                        'Para Martes
                        If dia_sem = 2 Then
                            Try
                                ' Tuesday follows the same rules as Monday, using mar_ap1 and
                                ' mar_ci1 with the delay ret_ape_mar.
                                If Not IsDBNull(periodos("mar_ap1").Value) AndAlso Format(DateTime.Parse(periodos("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1apertura = Format(DateTime.Parse(periodos("mar_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(periodos("ret_ape_mar").Value) And periodos("ret_ape_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(periodos("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Example: mar_ap1 09:30:00 plus ret_ape_mar 00:30:00
                                            ' gives an effective opening of 10:00:00. A current
                                            ' time of 10:00:01 or later then meets the opening
                                            ' test below.
                                            hora1apertura = Format(DateTime.Parse(SumarHoras(periodos("mar_ap1").Value.ToString, periodos("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' If mar_ci1 is missing, hora1cierre stays at midnight, so once
                                ' the opening has passed, the closing test is also true.
                                If Not IsDBNull(periodos("mar_ci1").Value) AndAlso Format(DateTime.Parse(periodos("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1cierre = Format(DateTime.Parse(periodos("mar_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' When mar_ap1 is null or 00:00:00, this test is true whatever the
                                ' time. The outcome then depends only on activo2 and on whether
                                ' the closing has passed.
                                If IsDBNull(periodos("mar_ap1").Value) OrElse Format(DateTime.Parse(periodos("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora1apertura < hora_actual Or hora1cierre < hora_actual Then
                                    'Revaluamos el activo 2
                                    If periodos("activo2").Value.ToString = "True" And hora1cierre < hora_actual Then
                                    Else
                                        'Actividad 1 PLC no activa para este momento pero vamos a continuar con activo 2
                                        pasada_apert = True
                                        ' For example, with no Tuesday opening, activo2 True and
                                        ' mar_ci1 18:00, the function returns True at 17:00, but
                                        ' at 19:00 it falls through to period 2.
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' The day number 2 in the log context identifies the Tuesday
                                ' block.
                                errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 1 - dia 2 - " & cuenta_m8 & " num_part: " & num_part_m8)
                            End Try
                        End If

                        'Para Miércoles
                        If dia_sem = 3 Then
                            Try
                                ' Wednesday uses mie_ap1 and mie_ci1 with the delay ret_ape_mie,
                                ' following the Monday rules.
                                If Not IsDBNull(periodos("mie_ap1").Value) AndAlso Format(DateTime.Parse(periodos("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1apertura = Format(DateTime.Parse(periodos("mie_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(periodos("ret_ape_mie").Value) And periodos("ret_ape_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(periodos("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Example: mie_ap1 07:45:00 and ret_ape_mie 01:00:00
                                            ' give 08:45:00. Without the delay, or with a delay of
                                            ' 00:00:00, the opening stays at 07:45:00.
                                            hora1apertura = Format(DateTime.Parse(SumarHoras(periodos("mie_ap1").Value.ToString, periodos("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(periodos("mie_ci1").Value) AndAlso Format(DateTime.Parse(periodos("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1cierre = Format(DateTime.Parse(periodos("mie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' The comparisons are strict, so a current time exactly equal to
                                ' the effective opening or the closing does not meet them.
                                If IsDBNull(periodos("mie_ap1").Value) OrElse Format(DateTime.Parse(periodos("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora1apertura < hora_actual Or hora1cierre < hora_actual Then
                                    'Revaluamos el activo 2
                                    If periodos("activo2").Value.ToString = "True" And hora1cierre < hora_actual Then
                                    Else
                                        'Actividad 1 PLC no activa para este momento pero vamos a continuar con activo 2
                                        pasada_apert = True
                                        ' This return stops the function before the period 2
                                        ' section, so period 2 is consulted only after period 1's
                                        ' closing has passed with activo2 on, or when none of the
                                        ' tests held.
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' The day number 3 in the log context identifies the Wednesday
                                ' block.
                                errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 1 - dia 3 - " & cuenta_m8 & " num_part: " & num_part_m8)
                            End Try
                        End If

                        'Para Jueves
                        If dia_sem = 4 Then
                            Try
                                ' Thursday uses jue_ap1 and jue_ci1 with the delay ret_ape_jue.
                                If Not IsDBNull(periodos("jue_ap1").Value) AndAlso Format(DateTime.Parse(periodos("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1apertura = Format(DateTime.Parse(periodos("jue_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(periodos("ret_ape_jue").Value) And periodos("ret_ape_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(periodos("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Example: jue_ap1 06:00:00 plus ret_ape_jue 00:05:00
                                            ' gives 06:05:00. At 06:03:00 the opening test is
                                            ' still false.
                                            hora1apertura = Format(DateTime.Parse(SumarHoras(periodos("jue_ap1").Value.ToString, periodos("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(periodos("jue_ci1").Value) AndAlso Format(DateTime.Parse(periodos("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' A Thursday closing of 00:00:00 behaves the same as a missing
                                    ' one and leaves hora1cierre at midnight.
                                    hora1cierre = Format(DateTime.Parse(periodos("jue_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: opening 06:05, closing 14:00, now 15:00. Both tests are
                                ' true, so the outcome depends on activo2.
                                If IsDBNull(periodos("jue_ap1").Value) OrElse Format(DateTime.Parse(periodos("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora1apertura < hora_actual Or hora1cierre < hora_actual Then
                                    'Revaluamos el activo 2
                                    If periodos("activo2").Value.ToString = "True" And hora1cierre < hora_actual Then
                                    Else
                                        'Actividad 1 PLC no activa para este momento pero vamos a continuar con activo 2
                                        pasada_apert = True
                                        ' With activo2 off, the function returns True here and the
                                        ' Thursday period 2 fields are never read.
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' The day number 4 in the log context identifies the Thursday
                                ' block.
                                errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 1 - dia 4 - " & cuenta_m8 & " num_part: " & num_part_m8)
                            End Try
                        End If

                        'Para Viernes
                        If dia_sem = 5 Then
                            Try
                                ' Friday uses vie_ap1 and vie_ci1 with the delay ret_ape_vie.
                                If Not IsDBNull(periodos("vie_ap1").Value) AndAlso Format(DateTime.Parse(periodos("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1apertura = Format(DateTime.Parse(periodos("vie_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(periodos("ret_ape_vie").Value) And periodos("ret_ape_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(periodos("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Example: vie_ap1 08:00:00 plus ret_ape_vie 00:20:00
                                            ' gives an effective opening of 08:20:00.
                                            hora1apertura = Format(DateTime.Parse(SumarHoras(periodos("vie_ap1").Value.ToString, periodos("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' The closing is never shifted by the delay; only the opening is.
                                If Not IsDBNull(periodos("vie_ci1").Value) AndAlso Format(DateTime.Parse(periodos("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1cierre = Format(DateTime.Parse(periodos("vie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: opening 08:20, closing 12:00, now 08:10. Both tests are
                                ' false, so nothing is returned for period 1 on this pass.
                                If IsDBNull(periodos("vie_ap1").Value) OrElse Format(DateTime.Parse(periodos("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora1apertura < hora_actual Or hora1cierre < hora_actual Then
                                    'Revaluamos el activo 2
                                    If periodos("activo2").Value.ToString = "True" And hora1cierre < hora_actual Then
                                    Else
                                        'Actividad 1 PLC no activa para este momento pero vamos a continuar con activo 2
                                        pasada_apert = True
                                        ' Any True result from period 1 on Friday ends the
                                        ' function here.
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' The day number 5 in the log context identifies the Friday block.
                                errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 1 - dia 5 - " & cuenta_m8 & " num_part: " & num_part_m8)

                            End Try
                        End If

                        'Para Sabado
                        If dia_sem = 6 Then
                            Try
                                ' Saturday uses sab_ap1 and sab_ci1 with the delay ret_ape_sab.
                                If Not IsDBNull(periodos("sab_ap1").Value) AndAlso Format(DateTime.Parse(periodos("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1apertura = Format(DateTime.Parse(periodos("sab_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(periodos("ret_ape_sab").Value) And periodos("ret_ape_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(periodos("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Example: sab_ap1 10:00:00 plus ret_ape_sab 00:10:00
                                            ' gives an effective opening of 10:10:00.
                                            hora1apertura = Format(DateTime.Parse(SumarHoras(periodos("sab_ap1").Value.ToString, periodos("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(periodos("sab_ci1").Value) AndAlso Format(DateTime.Parse(periodos("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' When sab_ci1 is set, it replaces the default midnight held
                                    ' by hora1cierre.
                                    hora1cierre = Format(DateTime.Parse(periodos("sab_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' If Saturday has no period 1 opening, this test is true at any
                                ' time of day.
                                If IsDBNull(periodos("sab_ap1").Value) OrElse Format(DateTime.Parse(periodos("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora1apertura < hora_actual Or hora1cierre < hora_actual Then
                                    'Revaluamos el activo 2
                                    If periodos("activo2").Value.ToString = "True" And hora1cierre < hora_actual Then
                                    Else
                                        'Actividad 1 PLC no activa para este momento pero vamos a continuar con activo 2
                                        pasada_apert = True
                                        ' This is the same return rule as on Monday: True, unless
                                        ' activo2 is on and the Saturday closing has passed.
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' The day number 6 in the log context identifies the Saturday
                                ' block.
                                errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 1 - dia 6 - " & cuenta_m8 & " num_part: " & num_part_m8)
                            End Try
                        End If

                        'Para Domingo
                        If dia_sem = 7 Then
                            Try
                                ' Sunday uses dom_ap1 and dom_ci1 with the delay ret_ape_dom.
                                If Not IsDBNull(periodos("dom_ap1").Value) AndAlso Format(DateTime.Parse(periodos("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1apertura = Format(DateTime.Parse(periodos("dom_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(periodos("ret_ape_dom").Value) And periodos("ret_ape_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(periodos("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Example: dom_ap1 09:00:00 plus ret_ape_dom 00:45:00
                                            ' gives an effective opening of 09:45:00.
                                            hora1apertura = Format(DateTime.Parse(SumarHoras(periodos("dom_ap1").Value.ToString, periodos("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(periodos("dom_ci1").Value) AndAlso Format(DateTime.Parse(periodos("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' A Sunday closing earlier than now makes the test below true,
                                    ' even when the opening has not passed.
                                    hora1cierre = Format(DateTime.Parse(periodos("dom_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: opening 09:45, closing 13:00, now 11:00. The opening
                                ' test is true, so True is returned whatever activo2 holds.
                                If IsDBNull(periodos("dom_ap1").Value) OrElse Format(DateTime.Parse(periodos("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora1apertura < hora_actual Or hora1cierre < hora_actual Then
                                    'Revaluamos el activo 2
                                    If periodos("activo2").Value.ToString = "True" And hora1cierre < hora_actual Then
                                    Else
                                        'Actividad 1 PLC no activa para este momento pero vamos a continuar con activo 2
                                        pasada_apert = True
                                        ' This is the last period 1 return. Past this point only
                                        ' the period 2 section can return True.
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' The day number 7 in the log context identifies the Sunday block.
                                errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 1 - dia 7 - " & cuenta_m8 & " num_part: " & num_part_m8)
                            End Try
                        End If
                    End If
                End If

                ' activo2 is checked on its own. This section is reached when period 1 is off,
                ' threw, matched no test, or fell through because its closing had passed while
                ' activo2 was on.
                If Not IsDBNull(periodos("activo2").Value) Then
                    ' As with activo1, only a string form of exactly "True" turns period 2 on.
                    If periodos("activo2").Value.ToString = "True" Then
                        'Para Lunes
                        If dia_sem = 1 Then
                            Try
                                ' hora1apertura and hora1cierre are reused from period 1. If a
                                ' period 2 opening or closing is not configured, the comparison
                                ' below uses whatever is left over: the period 1 value or the
                                ' default midnight.
                                If Not IsDBNull(periodos("lun_ap2").Value) AndAlso Format(DateTime.Parse(periodos("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1apertura = Format(DateTime.Parse(periodos("lun_ap2").Value.ToString), "HH:mm:ss")
                                    ' Period 2 has no delay field of its own; it shares the same
                                    ' day's ret_ape_lun with period 1.
                                    If Not IsDBNull(periodos("ret_ape_lun").Value) And periodos("ret_ape_lun").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(periodos("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Example: lun_ap2 16:00:00 plus ret_ape_lun 00:15:00
                                            ' gives an effective opening of 16:15:00.
                                            hora1apertura = Format(DateTime.Parse(SumarHoras(periodos("lun_ap2").Value.ToString, periodos("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' lun_ci2 replaces whatever closing period 1 left in hora1cierre.
                                If Not IsDBNull(periodos("lun_ci2").Value) AndAlso Format(DateTime.Parse(periodos("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1cierre = Format(DateTime.Parse(periodos("lun_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' There is no fall-through here: any test that holds returns True.
                                ' Example with 16:15–20:00: at 17:00 the opening has passed, so
                                ' True is returned; at 15:00 both tests are false and the function
                                ' ends with False.
                                If IsDBNull(periodos("lun_ap2").Value) OrElse Format(DateTime.Parse(periodos("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora1apertura < hora_actual Or hora1cierre < hora_actual Then
                                    'Actividad 2 PLC no activa para este momento y no hay más actividades posibles
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                ' A failure here is logged with period 2 and the day number.
                                ' Execution then skips the remaining day blocks, since none of
                                ' them match the current day.
                                Err.Clear()
                                ' The message names period 2 and day 1, which identifies this
                                ' block among the fourteen.
                                errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 2 - dia 1 - " & cuenta_m8 & " num_part: " & num_part_m8)
                            End Try
                        End If

                        'Para Martes
                        If dia_sem = 2 Then
                            Try
                                ' Tuesday period 2 uses mar_ap2 and mar_ci2 with the shared delay
                                ' ret_ape_mar.
                                If Not IsDBNull(periodos("mar_ap2").Value) AndAlso Format(DateTime.Parse(periodos("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1apertura = Format(DateTime.Parse(periodos("mar_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(periodos("ret_ape_mar").Value) And periodos("ret_ape_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(periodos("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Example: mar_ap2 15:00:00 plus ret_ape_mar 00:30:00
                                            ' gives an effective opening of 15:30:00.
                                            hora1apertura = Format(DateTime.Parse(SumarHoras(periodos("mar_ap2").Value.ToString, periodos("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(periodos("mar_ci2").Value) AndAlso Format(DateTime.Parse(periodos("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1cierre = Format(DateTime.Parse(periodos("mar_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: opening 15:30, closing 19:00, now 14:00. Neither test
                                ' holds, so the function ends with False.
                                If IsDBNull(periodos("mar_ap2").Value) OrElse Format(DateTime.Parse(periodos("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora1apertura < hora_actual Or hora1cierre < hora_actual Then
                                    'Actividad 2 PLC no activa para este momento y no hay más actividades posibles
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' The day number 2 in the log context identifies the Tuesday
                                ' period 2 block.
                                errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 2 - dia 2 - " & cuenta_m8 & " num_part: " & num_part_m8)
                            End Try
                        End If

                        'Para Miércoles
                        If dia_sem = 3 Then
                            Try
                                ' Wednesday period 2 uses mie_ap2 and mie_ci2 with ret_ape_mie.
                                If Not IsDBNull(periodos("mie_ap2").Value) AndAlso Format(DateTime.Parse(periodos("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1apertura = Format(DateTime.Parse(periodos("mie_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(periodos("ret_ape_mie").Value) And periodos("ret_ape_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(periodos("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Example: mie_ap2 17:00:00 plus ret_ape_mie 01:00:00
                                            ' gives an effective opening of 18:00:00.
                                            hora1apertura = Format(DateTime.Parse(SumarHoras(periodos("mie_ap2").Value.ToString, periodos("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(periodos("mie_ci2").Value) AndAlso Format(DateTime.Parse(periodos("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1cierre = Format(DateTime.Parse(periodos("mie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' When mie_ap2 is missing or 00:00:00, this returns True at any
                                ' time.
                                If IsDBNull(periodos("mie_ap2").Value) OrElse Format(DateTime.Parse(periodos("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora1apertura < hora_actual Or hora1cierre < hora_actual Then
                                    'Actividad 2 PLC no activa para este momento y no hay más actividades posibles
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' The day number 3 in the log context identifies the Wednesday
                                ' period 2 block.
                                errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 2 - dia 3 - " & cuenta_m8 & " num_part: " & num_part_m8)
                            End Try
                        End If

                        'Para Jueves
                        If dia_sem = 4 Then
                            Try
                                ' Thursday period 2 uses jue_ap2 and jue_ci2 with ret_ape_jue.
                                If Not IsDBNull(periodos("jue_ap2").Value) AndAlso Format(DateTime.Parse(periodos("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1apertura = Format(DateTime.Parse(periodos("jue_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(periodos("ret_ape_jue").Value) And periodos("ret_ape_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(periodos("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Example: jue_ap2 16:00:00 plus ret_ape_jue 00:05:00
                                            ' gives an effective opening of 16:05:00.
                                            hora1apertura = Format(DateTime.Parse(SumarHoras(periodos("jue_ap2").Value.ToString, periodos("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(periodos("jue_ci2").Value) AndAlso Format(DateTime.Parse(periodos("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1cierre = Format(DateTime.Parse(periodos("jue_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: opening 16:05, closing 21:00, now 21:30. Both tests
                                ' hold, so True is returned.
                                If IsDBNull(periodos("jue_ap2").Value) OrElse Format(DateTime.Parse(periodos("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora1apertura < hora_actual Or hora1cierre < hora_actual Then
                                    'Actividad 2 PLC no activa para este momento y no hay más actividades posibles
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' The day number 4 in the log context identifies the Thursday
                                ' period 2 block.
                                errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 2 - dia 4 - " & cuenta_m8 & " num_part: " & num_part_m8)
                            End Try
                        End If

                        'Para Viernes
                        If dia_sem = 5 Then
                            Try
                                ' Friday period 2 uses vie_ap2 and vie_ci2 with ret_ape_vie.
                                If Not IsDBNull(periodos("vie_ap2").Value) AndAlso Format(DateTime.Parse(periodos("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1apertura = Format(DateTime.Parse(periodos("vie_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(periodos("ret_ape_vie").Value) And periodos("ret_ape_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(periodos("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Example: vie_ap2 15:30:00 plus ret_ape_vie 00:20:00
                                            ' gives an effective opening of 15:50:00.
                                            hora1apertura = Format(DateTime.Parse(SumarHoras(periodos("vie_ap2").Value.ToString, periodos("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(periodos("vie_ci2").Value) AndAlso Format(DateTime.Parse(periodos("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1cierre = Format(DateTime.Parse(periodos("vie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: opening 15:50, closing 20:00, now 15:45. Neither test
                                ' holds yet, so the function ends with False.
                                If IsDBNull(periodos("vie_ap2").Value) OrElse Format(DateTime.Parse(periodos("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora1apertura < hora_actual Or hora1cierre < hora_actual Then
                                    'Actividad 2 PLC no activa para este momento y no hay más actividades posibles
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' The day number 5 in the log context identifies the Friday period
                                ' 2 block.
                                errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 2 - dia 5 - " & cuenta_m8 & " num_part: " & num_part_m8)
                            End Try
                        End If

                        'Para Sabado
                        If dia_sem = 6 Then
                            Try
                                ' Saturday period 2 uses sab_ap2 and sab_ci2 with ret_ape_sab.
                                If Not IsDBNull(periodos("sab_ap2").Value) AndAlso Format(DateTime.Parse(periodos("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1apertura = Format(DateTime.Parse(periodos("sab_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(periodos("ret_ape_sab").Value) And periodos("ret_ape_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(periodos("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Example: sab_ap2 17:00:00 plus ret_ape_sab 00:10:00
                                            ' gives an effective opening of 17:10:00.
                                            hora1apertura = Format(DateTime.Parse(SumarHoras(periodos("sab_ap2").Value.ToString, periodos("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(periodos("sab_ci2").Value) AndAlso Format(DateTime.Parse(periodos("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1cierre = Format(DateTime.Parse(periodos("sab_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: opening 17:10, closing 22:00, now 17:11. The opening
                                ' has passed, so True is returned.
                                If IsDBNull(periodos("sab_ap2").Value) OrElse Format(DateTime.Parse(periodos("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora1apertura < hora_actual Or hora1cierre < hora_actual Then
                                    'Actividad 2 PLC no activa para este momento y no hay más actividades posibles
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' The day number 6 in the log context identifies the Saturday
                                ' period 2 block.
                                errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 2 - dia 6 - " & cuenta_m8 & " num_part: " & num_part_m8)
                            End Try
                        End If

                        'Para Domingo
                        If dia_sem = 7 Then
                            Try
                                ' Sunday period 2 uses dom_ap2 and dom_ci2 with ret_ape_dom.
                                If Not IsDBNull(periodos("dom_ap2").Value) AndAlso Format(DateTime.Parse(periodos("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1apertura = Format(DateTime.Parse(periodos("dom_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(periodos("ret_ape_dom").Value) And periodos("ret_ape_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(periodos("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Example: dom_ap2 18:00:00 plus ret_ape_dom 00:45:00
                                            ' gives an effective opening of 18:45:00.
                                            hora1apertura = Format(DateTime.Parse(SumarHoras(periodos("dom_ap2").Value.ToString, periodos("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(periodos("dom_ci2").Value) AndAlso Format(DateTime.Parse(periodos("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1cierre = Format(DateTime.Parse(periodos("dom_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: opening 18:45, closing 23:00, now 12:00. Neither test
                                ' holds, so the function ends with False.
                                If IsDBNull(periodos("dom_ap2").Value) OrElse Format(DateTime.Parse(periodos("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora1apertura < hora_actual Or hora1cierre < hora_actual Then
                                    'Actividad 2 PLC no activa para este momento y no hay más actividades posibles
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' The day number 7 in the log context identifies the Sunday period
                                ' 2 block.
                                errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert - activo 2 - dia 7 - " & cuenta_m8 & " num_part: " & num_part_m8)
                            End Try
                        End If
                    End If
                End If
            End If
            ' On this path the recordset is closed here; after an early True return the Finally
            ' closes it.
            periodos.Close()
            ' No period matched the current time on this day, so the result is False.
            pasada_apert = False
        Catch ex As Exception
            ' The outer Catch handles failures outside the day blocks, such as opening the query.
            ' The result stays False, because True is only ever set right before returning.
            Err.Clear()
            If Not periodos Is Nothing Then
                ' A State greater than zero means the recordset is still open, so it is closed
                ' before the reference is released.
                If periodos.State > 0 Then
                    periodos.Filter = ""
                    periodos.Close()
                End If
                periodos = Nothing
            End If
            ' This log entry has no period or day tag, which tells it apart from failures inside
            ' the day blocks.
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_apert")
        Finally
            If Not periodos Is Nothing AndAlso periodos.State > 0 Then periodos.Close()
        End Try
    End Function


End Module
