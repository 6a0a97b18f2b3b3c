Imports ADODB

Partial Module Module2_5

    ''' <summary>
    ''' Returns True when today's schedule for the account and partition shows the expected opening
    ''' as overdue, and False otherwise. It reads the first row of horario that matches both
    ''' arguments and selects the columns for today's weekday. It evaluates shift 1 first, then
    ''' shift 2, and any block that decides True leaves at once through Exit Function. The opening
    ''' and closing variables are shared by both passes, so a value set in shift 1 is still present
    ''' in shift 2 when the shift-2 columns leave it unset. Errors never escape: they are logged and
    ''' the result stays False.
    ''' </summary>
    Private Function pasada_apert(ByVal cuenta_m5 As String, ByVal num_part_m5 As String) As Boolean
        ' Filled by the horario query below. Single quotes in both arguments are doubled so they
        ' stay inside the SQL literals. Only the current row is ever read, with no MoveNext.
        Dim rsretorno4_5 As New ADODB.Recordset
        ' Effective opening time for the shift being evaluated: either the stored opening or the
        ' opening plus the day's tolerance. Until it is assigned it holds the DateTime default,
        ' which is never later than the current time of day it is compared with.
        Dim horario_apert_soloh As DateTime
        ' Closing time of the shift being evaluated. It is assigned only from a non-null,
        ' non-midnight column. Otherwise it keeps its previous value, or the DateTime default on
        ' the first pass.
        Dim horario_cierre_soloh As DateTime
        ' Current local time reduced to HH:mm:ss, so that comparisons with the schedule depend on
        ' the time of day alone.
        Dim hora_actual_solo As DateTime
        ' Weekday from 1 to 7, with Monday as 1. It selects which day's columns both shift passes
        ' read.
        Dim dia_va_pa As Integer

        ' Default result. Only the Exit Function paths below return True; every other route ends
        ' with False.
        pasada_apert = False

        Try


            ' Passing vbMonday makes Monday 1 and Sunday 7. This matches the order of the day
            ' blocks below, which use the lun, mar, mie, jue, vie, sab and dom column prefixes.
            dia_va_pa = Weekday(DateAndTime.Now, vbMonday)
            ' Format produces a string, which is converted back to DateTime on assignment. Every
            ' schedule time below goes through the same Format-then-assign conversion, so both
            ' sides of each comparison are built the same way and differ only in time of day. The
            ' round trip through universal time gives back local time.
            hora_actual_solo = Format(DateAndTime.Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss")

            'consultar horario
            rsretorno4_5.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m5, "'", "''") & "' and num_part = '" & Replace(num_part_m5, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            'cuando existe horario
            If Not rsretorno4_5.EOF Then

                'si esta activo el horario
                If Not IsDBNull(rsretorno4_5.Fields("activo1").Value) Then
                    ' activo1 is compared as text, so shift 1 is evaluated only when the field's
                    ' string form is exactly "True". A null field was already excluded by the
                    ' check above.
                    If rsretorno4_5.Fields("activo1").Value.ToString = "True" Then

                        'lunes
                        If dia_va_pa = 1 Then
                            ' Each day block has its own Try. A column that fails to parse is
                            ' logged with its shift and day, and evaluation then continues to the
                            ' shift-2 pass instead of aborting the whole function.
                            Try
                                ' An opening stored as null or 00:00:00 means that no shift-1
                                ' opening is configured for Monday. In that case
                                ' horario_apert_soloh is not assigned here.
                                If Not IsDBNull(rsretorno4_5.Fields("lun_ap1").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Plain opening time. It is replaced just below if Monday has
                                    ' a non-zero tolerance.
                                    horario_apert_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                    ' ret_ape_lun is the Monday tolerance. A null or empty value
                                    ' means no tolerance, and the plain opening stands.
                                    If Not IsDBNull(rsretorno4_5.Fields("ret_ape_lun").Value) And rsretorno4_5.Fields("ret_ape_lun").Value.ToString <> "" Then
                                        ' A tolerance of 00:00:00 is treated the same as no
                                        ' tolerance.
                                        If Format(DateTime.Parse(rsretorno4_5.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The raw opening and tolerance strings go to
                                            ' SumarHoras, and its result is parsed back into a
                                            ' time of day. For example, lun_ap1 08:00:00 with
                                            ' ret_ape_lun 00:15:00 gives an effective opening of
                                            ' 08:15:00.
                                            horario_apert_soloh = Format(DateTime.Parse(SumarHoras(rsretorno4_5.Fields("lun_ap1").Value.ToString, rsretorno4_5.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' The shift-1 closing is taken from lun_ci1 only when that field
                                ' is set and is not midnight.
                                If Not IsDBNull(rsretorno4_5.Fields("lun_ci1").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_cierre_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Fires when there is no opening today, when the effective opening
                                ' has passed, or when the closing has passed. Example at 09:00
                                ' with an effective opening of 08:15 and lun_ci1 13:00: 08:15 is
                                ' before 09:00, so it fires. At 07:00 none of these hold, and
                                ' control moves on to the shift-2 pass.
                                If IsDBNull(rsretorno4_5.Fields("lun_ap1").Value) OrElse Format(DateTime.Parse(rsretorno4_5.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horario_apert_soloh < hora_actual_solo Or horario_cierre_soloh < hora_actual_solo Then
                                    ' When a second shift exists, the answer depends on whether
                                    ' shift 1 has already closed. activo2 is read here without a
                                    ' null check; a null converts to an empty string and therefore
                                    ' counts as not active.
                                    If rsretorno4_5.Fields("activo2").Value.ToString = "True" Then
                                        ' Shift 1 is over, so its opening no longer counts. This
                                        ' branch is empty on purpose, and control falls through to
                                        ' the shift-2 pass, which decides instead. Example: at
                                        ' 14:00 with lun_ci1 13:00, nothing is returned here.
                                        If horario_cierre_soloh < hora_actual_solo Then
                                        Else
                                            ' The opening has passed while shift 1 is still before
                                            ' its closing, so the opening is overdue.
                                            pasada_apert = True
                                            Exit Function
                                        End If
                                    Else
                                        ' With no second shift, any condition that fired above
                                        ' reports overdue, including a closing that has already
                                        ' passed.
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                'ignorar
                                Err.Clear()
                                ' Logs the exception message with a tag naming shift 1, day 1, the
                                ' account and the partition. This identifies which column set
                                ' failed; the result is left untouched.
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 1 - dia 1 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If

                        'martes
                        If dia_va_pa = 2 Then
                            ' Tuesday, shift 1: the same steps as Monday, using the mar_ columns
                            ' and the ret_ape_mar tolerance.
                            Try
                                If Not IsDBNull(rsretorno4_5.Fields("mar_ap1").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_apert_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsretorno4_5.Fields("ret_ape_mar").Value) And rsretorno4_5.Fields("ret_ape_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsretorno4_5.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Effective opening is mar_ap1 plus ret_ape_mar. For
                                            ' example, 09:30:00 plus 00:10:00 gives 09:40:00.
                                            horario_apert_soloh = Format(DateTime.Parse(SumarHoras(rsretorno4_5.Fields("mar_ap1").Value.ToString, rsretorno4_5.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsretorno4_5.Fields("mar_ci1").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_cierre_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Same three-way condition as Monday. For example, at 12:00 with
                                ' an effective opening of 09:40 and mar_ci1 18:00, the opening has
                                ' passed and the condition fires.
                                If IsDBNull(rsretorno4_5.Fields("mar_ap1").Value) OrElse Format(DateTime.Parse(rsretorno4_5.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horario_apert_soloh < hora_actual_solo Or horario_cierre_soloh < hora_actual_solo Then
                                    If rsretorno4_5.Fields("activo2").Value.ToString = "True" Then
                                        ' A closed shift 1 returns nothing here and leaves the
                                        ' decision to the Tuesday shift-2 block.
                                        If horario_cierre_soloh < hora_actual_solo Then
                                        Else
                                            pasada_apert = True
                                            Exit Function
                                        End If
                                    Else
                                        ' No active second shift, so the fired condition is
                                        ' reported as overdue.
                                        pasada_apert = True
                                        Exit Function
                                    End If

                                End If
                            Catch ex As Exception
                                'ignorar
                                Err.Clear()
                                ' Tag for shift 1, day 2. Evaluation continues after logging.
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 1 - dia 2 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If

                        'miercoles
                        If dia_va_pa = 3 Then
                            ' Wednesday, shift 1: reads mie_ap1, mie_ci1 and ret_ape_mie in the
                            ' same order as the Monday block.
                            Try
                                If Not IsDBNull(rsretorno4_5.Fields("mie_ap1").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_apert_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsretorno4_5.Fields("ret_ape_mie").Value) And rsretorno4_5.Fields("ret_ape_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsretorno4_5.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Wednesday's tolerance is added only when it is
                                            ' present and not midnight. Otherwise the plain
                                            ' mie_ap1 stays as the effective opening.
                                            horario_apert_soloh = Format(DateTime.Parse(SumarHoras(rsretorno4_5.Fields("mie_ap1").Value.ToString, rsretorno4_5.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsretorno4_5.Fields("mie_ci1").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_cierre_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Fires if Wednesday has no opening, or if the effective opening
                                ' or the closing has already passed the current time.
                                If IsDBNull(rsretorno4_5.Fields("mie_ap1").Value) OrElse Format(DateTime.Parse(rsretorno4_5.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horario_apert_soloh < hora_actual_solo Or horario_cierre_soloh < hora_actual_solo Then
                                    If rsretorno4_5.Fields("activo2").Value.ToString = "True" Then
                                        ' A shift 1 whose closing has passed defers to shift 2
                                        ' through this empty branch.
                                        If horario_cierre_soloh < hora_actual_solo Then
                                        Else
                                            pasada_apert = True
                                            Exit Function
                                        End If
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                'ignorar
                                Err.Clear()
                                ' Tag for shift 1, day 3, with the account and partition.
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 1 - dia 3 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If

                        'jueves
                        If dia_va_pa = 4 Then
                            ' Thursday, shift 1, using the jue_ columns and ret_ape_jue.
                            Try
                                If Not IsDBNull(rsretorno4_5.Fields("jue_ap1").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_apert_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsretorno4_5.Fields("ret_ape_jue").Value) And rsretorno4_5.Fields("ret_ape_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsretorno4_5.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Thursday's effective opening is jue_ap1 plus the
                                            ' non-zero ret_ape_jue, as computed by SumarHoras.
                                            horario_apert_soloh = Format(DateTime.Parse(SumarHoras(rsretorno4_5.Fields("jue_ap1").Value.ToString, rsretorno4_5.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsretorno4_5.Fields("jue_ci1").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_cierre_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Same decision as the other days: no opening, opening passed, or
                                ' closing passed.
                                If IsDBNull(rsretorno4_5.Fields("jue_ap1").Value) OrElse Format(DateTime.Parse(rsretorno4_5.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horario_apert_soloh < hora_actual_solo Or horario_cierre_soloh < hora_actual_solo Then
                                    If rsretorno4_5.Fields("activo2").Value.ToString = "True" Then
                                        ' Closing passed with shift 2 active: nothing is returned,
                                        ' and the shift-2 pass decides.
                                        If horario_cierre_soloh < hora_actual_solo Then
                                        Else
                                            pasada_apert = True
                                            Exit Function
                                        End If
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                'ignorar
                                Err.Clear()
                                ' Tag for shift 1, day 4.
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 1 - dia 4 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If

                        'viernes
                        If dia_va_pa = 5 Then
                            ' Friday, shift 1, using the vie_ columns and ret_ape_vie.
                            Try
                                If Not IsDBNull(rsretorno4_5.Fields("vie_ap1").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_apert_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsretorno4_5.Fields("ret_ape_vie").Value) And rsretorno4_5.Fields("ret_ape_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsretorno4_5.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Friday's opening is shifted by ret_ape_vie when that
                                            ' tolerance is non-zero.
                                            horario_apert_soloh = Format(DateTime.Parse(SumarHoras(rsretorno4_5.Fields("vie_ap1").Value.ToString, rsretorno4_5.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsretorno4_5.Fields("vie_ci1").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_cierre_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Fires on a missing Friday opening or on an opening or closing
                                ' that has already passed.
                                If IsDBNull(rsretorno4_5.Fields("vie_ap1").Value) OrElse Format(DateTime.Parse(rsretorno4_5.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horario_apert_soloh < hora_actual_solo Or horario_cierre_soloh < hora_actual_solo Then
                                    If rsretorno4_5.Fields("activo2").Value.ToString = "True" Then
                                        ' With shift 2 active, a passed Friday closing hands
                                        ' control to the shift-2 block instead of returning True.
                                        If horario_cierre_soloh < hora_actual_solo Then
                                        Else
                                            pasada_apert = True
                                            Exit Function
                                        End If
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                'ignorar
                                Err.Clear()
                                ' Tag for shift 1, day 5.
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 1 - dia 5 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If

                        'sabado
                        If dia_va_pa = 6 Then
                            ' Saturday, shift 1, using the sab_ columns and ret_ape_sab.
                            Try
                                If Not IsDBNull(rsretorno4_5.Fields("sab_ap1").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_apert_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsretorno4_5.Fields("ret_ape_sab").Value) And rsretorno4_5.Fields("ret_ape_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsretorno4_5.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Saturday's effective opening is sab_ap1 plus
                                            ' ret_ape_sab when the tolerance is set and non-zero.
                                            horario_apert_soloh = Format(DateTime.Parse(SumarHoras(rsretorno4_5.Fields("sab_ap1").Value.ToString, rsretorno4_5.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsretorno4_5.Fields("sab_ci1").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_cierre_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Same three triggers as the weekday blocks.
                                If IsDBNull(rsretorno4_5.Fields("sab_ap1").Value) OrElse Format(DateTime.Parse(rsretorno4_5.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horario_apert_soloh < hora_actual_solo Or horario_cierre_soloh < hora_actual_solo Then
                                    If rsretorno4_5.Fields("activo2").Value.ToString = "True" Then
                                        ' A passed Saturday closing defers to shift 2 when activo2
                                        ' is "True".
                                        If horario_cierre_soloh < hora_actual_solo Then
                                        Else
                                            pasada_apert = True
                                            Exit Function
                                        End If
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                'ignorar
                                Err.Clear()
                                ' Tag for shift 1, day 6.
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 1 - dia 6 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If

                        'domingo
                        If dia_va_pa = 7 Then
                            ' Sunday, shift 1, using the dom_ columns and ret_ape_dom, with
                            ' weekday 7.
                            Try
                                If Not IsDBNull(rsretorno4_5.Fields("dom_ap1").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_apert_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsretorno4_5.Fields("ret_ape_dom").Value) And rsretorno4_5.Fields("ret_ape_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsretorno4_5.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Sunday's tolerance is applied through SumarHoras
                                            ' when it is present and not midnight.
                                            horario_apert_soloh = Format(DateTime.Parse(SumarHoras(rsretorno4_5.Fields("dom_ap1").Value.ToString, rsretorno4_5.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsretorno4_5.Fields("dom_ci1").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_cierre_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Fires if Sunday has no opening, or if the opening or closing is
                                ' already behind the current time.
                                If IsDBNull(rsretorno4_5.Fields("dom_ap1").Value) OrElse Format(DateTime.Parse(rsretorno4_5.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horario_apert_soloh < hora_actual_solo Or horario_cierre_soloh < hora_actual_solo Then
                                    If rsretorno4_5.Fields("activo2").Value.ToString = "True" Then
                                        ' Closing passed with a second shift active: fall through
                                        ' to the Sunday shift-2 block.
                                        If horario_cierre_soloh < hora_actual_solo Then
                                        Else
                                            pasada_apert = True
                                            Exit Function
                                        End If
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                'ignorar
                                Err.Clear()
                                ' Tag for shift 1, day 7.
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 1 - dia 7 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If

                    End If
                End If

                ' Reached only when shift 1 did not return True: shift 1 was inactive, its
                ' condition did not fire, it deferred, or its block caught an error. A null
                ' activo2 skips shift 2 entirely.
                If Not IsDBNull(rsretorno4_5.Fields("activo2").Value) Then
                    ' Same text comparison as activo1: only the string "True" enables shift 2.
                    If rsretorno4_5.Fields("activo2").Value.ToString = "True" Then

                        'lunes
                        If dia_va_pa = 1 Then
                            ' Monday, shift 2. Again each day has its own Try, so a parse failure
                            ' is logged and the function goes on to return False.
                            Try
                                ' If lun_ap2 is null or midnight, horario_apert_soloh is not
                                ' reassigned. It then keeps the value left by the shift-1 pass, or
                                ' its default.
                                If Not IsDBNull(rsretorno4_5.Fields("lun_ap2").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_apert_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                    ' The shift-2 tolerance comes from the same ret_ape_lun column
                                    ' as shift 1: one tolerance per day applies to both openings.
                                    If Not IsDBNull(rsretorno4_5.Fields("ret_ape_lun").Value) And rsretorno4_5.Fields("ret_ape_lun").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsretorno4_5.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' For example, lun_ap2 16:00:00 with ret_ape_lun
                                            ' 00:15:00 gives an effective opening of 16:15:00.
                                            horario_apert_soloh = Format(DateTime.Parse(SumarHoras(rsretorno4_5.Fields("lun_ap2").Value.ToString, rsretorno4_5.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' The shift-2 closing replaces the shift-1 closing only when
                                ' lun_ci2 is set and not midnight.
                                If Not IsDBNull(rsretorno4_5.Fields("lun_ci2").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_cierre_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Unlike shift 1, there is no later shift to defer to, so any
                                ' trigger returns True directly. Continuing the example at 14:00
                                ' with an effective opening of 16:15 and lun_ci2 20:00: neither
                                ' has passed, so the result is False. At 16:30 the opening has
                                ' passed and the result is True.
                                If IsDBNull(rsretorno4_5.Fields("lun_ap2").Value) OrElse Format(DateTime.Parse(rsretorno4_5.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horario_apert_soloh < hora_actual_solo Or horario_cierre_soloh < hora_actual_solo Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                'ignorar
                                Err.Clear()
                                ' Tag for shift 2, day 1.
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 2 - dia 1 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If

                        'martes
                        If dia_va_pa = 2 Then
                            ' Tuesday, shift 2, using mar_ap2, mar_ci2 and the shared ret_ape_mar
                            ' tolerance.
                            Try
                                If Not IsDBNull(rsretorno4_5.Fields("mar_ap2").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_apert_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsretorno4_5.Fields("ret_ape_mar").Value) And rsretorno4_5.Fields("ret_ape_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsretorno4_5.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Effective Tuesday shift-2 opening is mar_ap2 plus
                                            ' ret_ape_mar when that tolerance is non-zero.
                                            horario_apert_soloh = Format(DateTime.Parse(SumarHoras(rsretorno4_5.Fields("mar_ap2").Value.ToString, rsretorno4_5.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsretorno4_5.Fields("mar_ci2").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_cierre_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Any trigger here means overdue, and the function returns True
                                ' immediately.
                                If IsDBNull(rsretorno4_5.Fields("mar_ap2").Value) OrElse Format(DateTime.Parse(rsretorno4_5.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horario_apert_soloh < hora_actual_solo Or horario_cierre_soloh < hora_actual_solo Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                'ignorar
                                Err.Clear()
                                ' Tag for shift 2, day 2.
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 2 - dia 2 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If

                        'miercoles
                        If dia_va_pa = 3 Then
                            ' Wednesday, shift 2, using the mie_ap2 and mie_ci2 columns.
                            Try
                                If Not IsDBNull(rsretorno4_5.Fields("mie_ap2").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_apert_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsretorno4_5.Fields("ret_ape_mie").Value) And rsretorno4_5.Fields("ret_ape_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsretorno4_5.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The mie_ap2 opening is shifted by the same
                                            ' ret_ape_mie tolerance that shift 1 used.
                                            horario_apert_soloh = Format(DateTime.Parse(SumarHoras(rsretorno4_5.Fields("mie_ap2").Value.ToString, rsretorno4_5.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsretorno4_5.Fields("mie_ci2").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_cierre_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' A missing second opening, a passed opening or a passed closing
                                ' all return True here.
                                If IsDBNull(rsretorno4_5.Fields("mie_ap2").Value) OrElse Format(DateTime.Parse(rsretorno4_5.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horario_apert_soloh < hora_actual_solo Or horario_cierre_soloh < hora_actual_solo Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                'ignorar
                                Err.Clear()
                                ' Tag for shift 2, day 3.
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 2 - dia 3 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If

                        'jueves
                        If dia_va_pa = 4 Then
                            ' Thursday, shift 2, using jue_ap2, jue_ci2 and ret_ape_jue.
                            Try
                                If Not IsDBNull(rsretorno4_5.Fields("jue_ap2").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_apert_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsretorno4_5.Fields("ret_ape_jue").Value) And rsretorno4_5.Fields("ret_ape_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsretorno4_5.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' jue_ap2 plus ret_ape_jue becomes the effective
                                            ' opening. For example, 15:00:00 plus 00:30:00 gives
                                            ' 15:30:00.
                                            horario_apert_soloh = Format(DateTime.Parse(SumarHoras(rsretorno4_5.Fields("jue_ap2").Value.ToString, rsretorno4_5.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsretorno4_5.Fields("jue_ci2").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_cierre_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Returns True on any of the three triggers. Otherwise control
                                ' continues to the closing of the recordset and a False result.
                                If IsDBNull(rsretorno4_5.Fields("jue_ap2").Value) OrElse Format(DateTime.Parse(rsretorno4_5.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horario_apert_soloh < hora_actual_solo Or horario_cierre_soloh < hora_actual_solo Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                'ignorar
                                Err.Clear()
                                ' Tag for shift 2, day 4.
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 2 - dia 4 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If

                        'viernes
                        If dia_va_pa = 5 Then
                            ' Friday, shift 2, using vie_ap2, vie_ci2 and ret_ape_vie.
                            Try
                                If Not IsDBNull(rsretorno4_5.Fields("vie_ap2").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_apert_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsretorno4_5.Fields("ret_ape_vie").Value) And rsretorno4_5.Fields("ret_ape_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsretorno4_5.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Friday's second opening is offset by the day's
                                            ' single tolerance column.
                                            horario_apert_soloh = Format(DateTime.Parse(SumarHoras(rsretorno4_5.Fields("vie_ap2").Value.ToString, rsretorno4_5.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsretorno4_5.Fields("vie_ci2").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_cierre_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Any trigger ends the function with True.
                                If IsDBNull(rsretorno4_5.Fields("vie_ap2").Value) OrElse Format(DateTime.Parse(rsretorno4_5.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horario_apert_soloh < hora_actual_solo Or horario_cierre_soloh < hora_actual_solo Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                'ignorar
                                Err.Clear()
                                ' Tag for shift 2, day 5.
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 2 - dia 5 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If

                        'sabado
                        If dia_va_pa = 6 Then
                            ' Saturday, shift 2, using sab_ap2, sab_ci2 and ret_ape_sab.
                            Try
                                If Not IsDBNull(rsretorno4_5.Fields("sab_ap2").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_apert_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsretorno4_5.Fields("ret_ape_sab").Value) And rsretorno4_5.Fields("ret_ape_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsretorno4_5.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The Saturday tolerance is applied to sab_ap2 only
                                            ' when it is set and non-zero.
                                            horario_apert_soloh = Format(DateTime.Parse(SumarHoras(rsretorno4_5.Fields("sab_ap2").Value.ToString, rsretorno4_5.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsretorno4_5.Fields("sab_ci2").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_cierre_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Same direct True on any trigger, as in the other shift-2 blocks.
                                If IsDBNull(rsretorno4_5.Fields("sab_ap2").Value) OrElse Format(DateTime.Parse(rsretorno4_5.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horario_apert_soloh < hora_actual_solo Or horario_cierre_soloh < hora_actual_solo Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                'ignorar
                                Err.Clear()
                                ' Tag for shift 2, day 6.
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 2 - dia 6 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If

                        'domingo
                        If dia_va_pa = 7 Then
                            ' Sunday, shift 2, using dom_ap2, dom_ci2 and ret_ape_dom.
                            Try
                                If Not IsDBNull(rsretorno4_5.Fields("dom_ap2").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_apert_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rsretorno4_5.Fields("ret_ape_dom").Value) And rsretorno4_5.Fields("ret_ape_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rsretorno4_5.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' dom_ap2 plus the non-zero ret_ape_dom forms the
                                            ' effective Sunday shift-2 opening.
                                            horario_apert_soloh = Format(DateTime.Parse(SumarHoras(rsretorno4_5.Fields("dom_ap2").Value.ToString, rsretorno4_5.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rsretorno4_5.Fields("dom_ci2").Value) AndAlso Format(DateTime.Parse(rsretorno4_5.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    horario_cierre_soloh = Format(DateTime.Parse(rsretorno4_5.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Final decision point for Sunday: any trigger returns True.
                                If IsDBNull(rsretorno4_5.Fields("dom_ap2").Value) OrElse Format(DateTime.Parse(rsretorno4_5.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horario_apert_soloh < hora_actual_solo Or horario_cierre_soloh < hora_actual_solo Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                'ignorar
                                Err.Clear()
                                ' Tag for shift 2, day 7.
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 2 - dia 7 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If

                    End If

                End If

            End If
            'fin consultar horario
            rsretorno4_5.Close()
            ' Reached when no row matched, when neither shift was enabled, or when no block
            ' decided True. The result is set to False again after the recordset is closed.
            pasada_apert = False
        Catch ex As Exception
            ' The outer handler covers failures outside the per-day blocks, such as the query
            ' itself or reading the activo1 and activo2 fields. Clearing Err leaves the logged
            ' message below as the only record of the exception.
            Err.Clear()
            ' The recordset is released only if it exists. A State above 0 means it is still open,
            ' so Close is called only in that case.
            If rsretorno4_5 Is Nothing = False Then
                If rsretorno4_5.State > 0 Then
                    rsretorno4_5.Filter = ""
                    rsretorno4_5.Close()
                End If
                rsretorno4_5 = Nothing
            End If
            ' Logged without a shift or day tag, since the failure happened outside the per-day
            ' blocks. The function then returns False.
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert")
        Finally
            If Not rsretorno4_5 Is Nothing AndAlso rsretorno4_5.State > 0 Then rsretorno4_5.Close()
        End Try

    End Function


End Module
