Partial Module Module2_6
    ''' <summary>
    ''' Decides whether the current local time of day is past the closing time stored for an account
    ''' partition's schedule today. It reads the first matching row of the horario table and picks
    ''' today's Monday-based weekday number. For each active shift it takes that day's opening and
    ''' closing time, extends the closing time by the day's exit delay through SumarHoras, and
    ''' compares both against the current time. Shift 1 is checked first, and a True from it
    ''' returns at once unless shift 2 is active. Otherwise control reaches shift 2, whose answer is final when
    ''' that shift is active and today's block completes. Each per-day block has its own Try, so a
    ''' parse error there is logged and the remaining blocks still run.
    ''' </summary>
    Private Function pasada_cierre(ByVal cuenta_m6 As String, ByVal num_part_m6 As String) As Boolean
        ' Opening time of the shift being checked. It is declared once for the whole function, so
        ' shift 2 starts from whatever shift 1 left here. If nothing sets it, it keeps the
        ' DateTime default of midnight on 1 January of year 1.
        Dim sub_hini As DateTime
        ' Closing time of the shift, possibly extended by that day's exit delay. It is shared
        ' across both shifts in the same way as sub_hini, so a shift-2 closing field of 00:00:00
        ' leaves shift 1's value in place for the comparisons.
        Dim sub_hfin As DateTime
        ' Current time of day. Like the schedule times, it is stored after passing through an
        ' HH:mm:ss string. Every value set this way is converted the same way, so comparisons
        ' between them depend only on hours, minutes and whole seconds.
        Dim sub_hnow As DateTime

        ' Holds the schedule row. It is closed after the checks when they fall through to the end,
        ' in the outer Catch after a failure outside the per-day blocks, or in the Finally after an
        ' early return.
        Dim result_filtro_m6 As New ADODB.Recordset
        ' Default answer, kept on every path that never assigns True, including a failed query and
        ' a missing schedule row.
        pasada_cierre = False
        Try
            Dim day As Integer
            ' With FirstDayOfWeek.Monday, Weekday numbers Monday as 1 through Sunday as 7,
            ' matching the day blocks below (lun = 1, mar = 2 … dom = 7). Within each shift, only
            ' the block whose number equals today's value ever runs its checks.
            day = Weekday(Now, FirstDayOfWeek.Monday)

            ' Now is read once here, so every comparison in this call uses the same instant, even
            ' if the checks take time.
            sub_hnow = Now
            sub_hnow = sub_hnow.ToUniversalTime()
            ' The round trip through universal time returns the local time. Formatting it as
            ' HH:mm:ss and assigning the text back to a DateTime keeps only hours, minutes and
            ' whole seconds, so 14:05:33.870 becomes 14:05:33.
            sub_hnow = Format(sub_hnow.ToLocalTime, "HH:mm:ss")


            Dim cmd_m6 As New ADODB.Command
            cmd_m6.ActiveConnection = dbs
            ' The two ? placeholders are filled by position from the parameters appended next, in
            ' the same order. The account and partition travel as parameters and are not spliced
            ' into the SQL text.
            cmd_m6.CommandText = "select * from horario where cuenta_mst = ? and num_part = ?"
            ' The parameter size is the argument's length but never below 1, and & "" turns a
            ' Nothing argument into an empty string. So "A123" gives size 4, and an empty or
            ' Nothing account still gets size 1.
            cmd_m6.Parameters.Append(cmd_m6.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta_m6)), cuenta_m6 & ""))
            ' The partition number follows the same sizing rule. This Append must stay second
            ' because it fills the second placeholder, num_part.
            cmd_m6.Parameters.Append(cmd_m6.CreateParameter("num_part", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(num_part_m6)), num_part_m6 & ""))
            ' The recordset is only read in this function.
            result_filtro_m6.Open(cmd_m6, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' Only the first returned row is used. With no row, all schedule logic is skipped and
            ' the function reaches the close at the end with False.
            If result_filtro_m6.EOF = False Then

                ' A null activo1 skips every shift-1 block, and control goes straight to the
                ' shift-2 flag.
                If Not IsDBNull(result_filtro_m6.Fields("activo1").Value) Then
                    ' The flag is compared as text, so only a value whose ToString is exactly
                    ' "True", such as a Boolean True, enables the shift. Values such as "1" or
                    ' lowercase "true" leave it disabled.
                    If result_filtro_m6.Fields("activo1").Value.ToString = "True" Then

                        '********************************************** ACTIVO 1 *********************************************
                        '********************************* lunes  *********************************************

                        Try
                            ' Monday block for shift 1. It reads lun_ap1, lun_ci1 and the Monday
                            ' exit delay ret_sal_lun.
                            If day = 1 Then

                                ' A closing time of exactly 00:00:00 is treated as no closing
                                ' time. The block then keeps the current sub_hfin and goes on to
                                ' the opening time.
                                If Not IsDBNull(result_filtro_m6.Fields("lun_ci1").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                    ' The stored closing value is parsed and cut back to HH:mm:ss,
                                    ' so any date or fractional seconds held in the column are
                                    ' dropped before comparison.
                                    sub_hfin = Format(DateTime.Parse(result_filtro_m6.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                    ' And binds tighter than AndAlso, so the delay is parsed only
                                    ' after it is known to be non-null and non-empty. A delay of
                                    ' 00:00:00 leaves the closing time unextended.
                                    If Not IsDBNull(result_filtro_m6.Fields("ret_sal_lun").Value) And result_filtro_m6.Fields("ret_sal_lun").Value.ToString <> "" AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        ' The effective closing time is whatever SumarHoras
                                        ' returns for the closing time and the delay, reparsed and
                                        ' cut to HH:mm:ss. For example, if it returns 18:15:00 for
                                        ' 18:00:00 and 00:15:00, closing is judged against
                                        ' 18:15:00.
                                        sub_hfin = Format(DateTime.Parse(SumarHoras(result_filtro_m6.Fields("lun_ci1").Value.ToString, result_filtro_m6.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")

                                    End If
                                End If
                                ' The opening time follows the same rule as the closing time: a
                                ' value of exactly 00:00:00 is ignored, and sub_hini keeps what it
                                ' already held.
                                If Not IsDBNull(result_filtro_m6.Fields("lun_ap1").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The opening time matters only when it is later than the
                                    ' closing time. Ordinary same-day shifts are decided by the
                                    ' closing time alone.
                                    sub_hini = Format(DateTime.Parse(result_filtro_m6.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' An opening later than the closing marks a shift that runs past
                                ' midnight, for example 22:00:00 to 06:00:00. Within such a shift,
                                ' the span from opening to 23:59:59 and the span from midnight to
                                ' closing both count as not yet closed.
                                If sub_hini > sub_hfin Then
                                    ' Evening side: at 23:00:00 with opening 22:00:00, the opening
                                    ' is earlier than now, so the answer is False. The 23:59:59
                                    ' bound includes that second, so 23:59:59 is still covered.
                                    If sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hini < sub_hnow Then
                                        pasada_cierre = False
                                        ' Exit Try leaves only this day's block. Control then
                                        ' passes through the other day blocks, which do not match
                                        ' today, and on to the shift-2 checks, so shift 2 can
                                        ' still change the answer.
                                        Exit Try
                                    ElseIf sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hfin > sub_hnow Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If

                                ' Ordinary same-day shift: with closing 18:15:00, a time of
                                ' 17:00:00 is before closing and gives False, while 18:30:00 gives
                                ' True. A time exactly equal to the closing time counts as past.
                                If sub_hfin > sub_hnow Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                ' Reached only when today's effective closing time is not after
                                ' the current time, and for overnight shifts only when now also
                                ' lies outside both open spans.
                                If Not IsDBNull(result_filtro_m6.Fields("activo2").Value) AndAlso result_filtro_m6.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                ' A True from shift 1 returns immediately when shift 2 is not
                                ' active; with shift 2 active, shift 2 gives the answer.
                                Exit Function
                            End If

                        Catch ex As Exception
                            ' Err.Clear resets the VB Err object. The exception itself is handled
                            ' by logging it, and execution continues with the next day block and
                            ' then shift 2.
                            Err.Clear()
                            ' The log context names the shift, the day number, the account and the
                            ' partition, so the failing schedule row can be found. The answer is
                            ' still False at this point.
                            errors_log(ex.Message, "Servicio Eventos - Module2.6 - Pasada Cierre - Activo 1 -  Dia 1 -  Cuenta - " + cuenta_m6 + " num_part - " + num_part_m6)
                        End Try

                        '********************************* martes  *********************************************

                        Try
                            ' Tuesday block for shift 1, using mar_ap1, mar_ci1 and the Tuesday
                            ' delay ret_sal_mar.
                            If day = 2 Then

                                If Not IsDBNull(result_filtro_m6.Fields("mar_ci1").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hfin = Format(DateTime.Parse(result_filtro_m6.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                    ' Here the delay test is split in two: non-null and non-empty
                                    ' first, then the 00:00:00 test nested inside. The closing
                                    ' time is extended under the same conditions as on the other
                                    ' days.
                                    If Not IsDBNull(result_filtro_m6.Fields("ret_sal_mar").Value) And result_filtro_m6.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        Format(DateTime.Parse(result_filtro_m6.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss")
                                        If Format(DateTime.Parse(result_filtro_m6.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                            ' As on Monday, the effective Tuesday closing time is
                                            ' what SumarHoras returns for mar_ci1 and ret_sal_mar,
                                            ' cut to HH:mm:ss.
                                            sub_hfin = Format(DateTime.Parse(SumarHoras(result_filtro_m6.Fields("mar_ci1").Value.ToString, result_filtro_m6.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")

                                        End If
                                    End If
                                End If
                                If Not IsDBNull(result_filtro_m6.Fields("mar_ap1").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hini = Format(DateTime.Parse(result_filtro_m6.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Overnight handling matches Monday: the answer is False while
                                ' between the opening and 23:59:59, or after midnight but before
                                ' the closing.
                                If sub_hini > sub_hfin Then
                                    If sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hini < sub_hnow Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hfin > sub_hnow Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If

                                If sub_hfin > sub_hnow Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                ' Reached only when Tuesday's effective closing time is at or
                                ' before now. With shift 2 active, shift 2 gives the answer.
                                If Not IsDBNull(result_filtro_m6.Fields("activo2").Value) AndAlso result_filtro_m6.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If

                        Catch ex As Exception
                            Err.Clear()
                            ' The Tuesday log context differs from Monday's only in the day
                            ' number. The answer stays False and control continues toward shift 2.
                            errors_log(ex.Message, "Servicio Eventos - Module2.6 - Pasada Cierre - Activo 1 -  Dia 2 -  Cuenta - " + cuenta_m6 + " num_part - " + num_part_m6)
                        End Try

                        '********************************* miercoles  *********************************************
                        Try
                            ' Wednesday block for shift 1, using mie_ap1, mie_ci1 and ret_sal_mie,
                            ' with the same steps as Monday.
                            If day = 3 Then

                                If Not IsDBNull(result_filtro_m6.Fields("mie_ci1").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hfin = Format(DateTime.Parse(result_filtro_m6.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(result_filtro_m6.Fields("ret_sal_mie").Value) And result_filtro_m6.Fields("ret_sal_mie").Value.ToString <> "" AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        ' The effective Wednesday closing time comes from
                                        ' SumarHoras on mie_ci1 and ret_sal_mie, used only when
                                        ' the delay is non-empty and not 00:00:00.
                                        sub_hfin = Format(DateTime.Parse(SumarHoras(result_filtro_m6.Fields("mie_ci1").Value.ToString, result_filtro_m6.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")

                                    End If
                                End If
                                If Not IsDBNull(result_filtro_m6.Fields("mie_ap1").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hini = Format(DateTime.Parse(result_filtro_m6.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If sub_hini > sub_hfin Then
                                    If sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hini < sub_hnow Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hfin > sub_hnow Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If

                                If sub_hfin > sub_hnow Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                If Not IsDBNull(result_filtro_m6.Fields("activo2").Value) AndAlso result_filtro_m6.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' From Wednesday on, the log context uses lowercase wording with
                            ' "num_part:". Searches in the error log must match both this form and
                            ' the Monday/Tuesday form.
                            errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_cierre - activo 1 - dia 3 - " + cuenta_m6 + " num_part: " + num_part_m6)

                        End Try


                        '********************************* jueves  *********************************************
                        Try
                            ' Thursday block for shift 1, using jue_ap1, jue_ci1 and ret_sal_jue.
                            If day = 4 Then

                                If Not IsDBNull(result_filtro_m6.Fields("jue_ci1").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hfin = Format(DateTime.Parse(result_filtro_m6.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(result_filtro_m6.Fields("ret_sal_jue").Value) And result_filtro_m6.Fields("ret_sal_jue").Value.ToString <> "" AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        sub_hfin = Format(DateTime.Parse(SumarHoras(result_filtro_m6.Fields("jue_ci1").Value.ToString, result_filtro_m6.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")

                                    End If
                                End If
                                If Not IsDBNull(result_filtro_m6.Fields("jue_ap1").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hini = Format(DateTime.Parse(result_filtro_m6.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Same overnight rule for Thursday: with 21:00:00 to 05:00:00, a
                                ' time of 04:00:00 is before the closing and gives False.
                                If sub_hini > sub_hfin Then
                                    If sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hini < sub_hnow Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hfin > sub_hnow Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If

                                If sub_hfin > sub_hnow Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                If Not IsDBNull(result_filtro_m6.Fields("activo2").Value) AndAlso result_filtro_m6.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_cierre - activo 1 - dia 4 - " + cuenta_m6 + " num_part: " + num_part_m6)

                        End Try
                        '********************************* viernes  *********************************************
                        Try
                            ' Friday block for shift 1, using vie_ap1, vie_ci1 and ret_sal_vie.
                            If day = 5 Then

                                If Not IsDBNull(result_filtro_m6.Fields("vie_ci1").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hfin = Format(DateTime.Parse(result_filtro_m6.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(result_filtro_m6.Fields("ret_sal_vie").Value) And result_filtro_m6.Fields("ret_sal_vie").Value.ToString <> "" AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        sub_hfin = Format(DateTime.Parse(SumarHoras(result_filtro_m6.Fields("vie_ci1").Value.ToString, result_filtro_m6.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")

                                    End If
                                End If
                                If Not IsDBNull(result_filtro_m6.Fields("vie_ap1").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hini = Format(DateTime.Parse(result_filtro_m6.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If sub_hini > sub_hfin Then
                                    If sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hini < sub_hnow Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hfin > sub_hnow Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If

                                ' For a same-day Friday shift closing at 20:00:00 with no delay, a
                                ' time of 19:59:59 gives False and 20:00:00 gives True.
                                If sub_hfin > sub_hnow Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                If Not IsDBNull(result_filtro_m6.Fields("activo2").Value) AndAlso result_filtro_m6.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_cierre - activo 1 - dia 5 - " + cuenta_m6 + " num_part: " + num_part_m6)

                        End Try

                        '********************************* sabado  *********************************************
                        Try
                            ' Saturday block for shift 1, using sab_ap1, sab_ci1 and ret_sal_sab.
                            If day = 6 Then

                                If Not IsDBNull(result_filtro_m6.Fields("sab_ci1").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hfin = Format(DateTime.Parse(result_filtro_m6.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(result_filtro_m6.Fields("ret_sal_sab").Value) And result_filtro_m6.Fields("ret_sal_sab").Value.ToString <> "" AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        sub_hfin = Format(DateTime.Parse(SumarHoras(result_filtro_m6.Fields("sab_ci1").Value.ToString, result_filtro_m6.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")

                                    End If
                                End If
                                If Not IsDBNull(result_filtro_m6.Fields("sab_ap1").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hini = Format(DateTime.Parse(result_filtro_m6.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If sub_hini > sub_hfin Then
                                    If sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hini < sub_hnow Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hfin > sub_hnow Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If

                                If sub_hfin > sub_hnow Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                If Not IsDBNull(result_filtro_m6.Fields("activo2").Value) AndAlso result_filtro_m6.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If

                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_cierre - activo 1 - dia 6 - " + cuenta_m6 + " num_part: " + num_part_m6)

                        End Try

                        '********************************* domingo  *********************************************
                        Try
                            ' Sunday block for shift 1. Weekday returns 7 for Sunday under the
                            ' Monday-first numbering, and the block reads dom_ap1, dom_ci1 and
                            ' ret_sal_dom.
                            If day = 7 Then

                                If Not IsDBNull(result_filtro_m6.Fields("dom_ci1").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hfin = Format(DateTime.Parse(result_filtro_m6.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(result_filtro_m6.Fields("ret_sal_dom").Value) And result_filtro_m6.Fields("ret_sal_dom").Value.ToString <> "" AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        sub_hfin = Format(DateTime.Parse(SumarHoras(result_filtro_m6.Fields("dom_ci1").Value.ToString, result_filtro_m6.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")

                                    End If
                                End If
                                If Not IsDBNull(result_filtro_m6.Fields("dom_ap1").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hini = Format(DateTime.Parse(result_filtro_m6.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If sub_hini > sub_hfin Then
                                    If sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hini < sub_hnow Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hfin > sub_hnow Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If

                                If sub_hfin > sub_hnow Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                ' As on the other days, True means Sunday's effective closing time
                                ' is at or before now, and the function returns True unless shift
                                ' 2 is active.
                                If Not IsDBNull(result_filtro_m6.Fields("activo2").Value) AndAlso result_filtro_m6.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_cierre - activo 1 - dia 7 - " + cuenta_m6 + " num_part: " + num_part_m6)

                        End Try
                    End If
                End If

                ' Shift 2 is reached when shift 1 is inactive or null, when its block failed, or
                ' when it left through Exit Try (False, or closing passed with shift 2 active). The activo2 flag follows the same
                ' exact-"True" text rule as activo1.
                If Not IsDBNull(result_filtro_m6.Fields("activo2").Value) Then
                    If result_filtro_m6.Fields("activo2").Value.ToString = "True" Then
                        '********************************* lunes  *********************************************
                        Try
                            ' Monday block for shift 2. It reads lun_ap2 and lun_ci2 but reuses
                            ' the same Monday delay ret_sal_lun as shift 1, so one delay applies
                            ' to both shifts of a day.
                            If day = 1 Then

                                ' If lun_ci2 is 00:00:00, sub_hfin keeps the value shift 1 set
                                ' earlier in this call, and the comparisons below then use shift
                                ' 1's closing time.
                                If Not IsDBNull(result_filtro_m6.Fields("lun_ci2").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hfin = Format(DateTime.Parse(result_filtro_m6.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(result_filtro_m6.Fields("ret_sal_lun").Value) And result_filtro_m6.Fields("ret_sal_lun").Value.ToString <> "" AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        sub_hfin = Format(DateTime.Parse(SumarHoras(result_filtro_m6.Fields("lun_ci2").Value.ToString, result_filtro_m6.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")

                                    End If
                                End If
                                ' Likewise, an lun_ap2 of 00:00:00 keeps shift 1's opening time in
                                ' sub_hini. This can turn the check into an overnight case even
                                ' when shift 2's own closing time is later.
                                If Not IsDBNull(result_filtro_m6.Fields("lun_ap2").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hini = Format(DateTime.Parse(result_filtro_m6.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                ' The overnight test has the same meaning as in shift 1, for
                                ' example opening 20:00:00 and closing 02:00:00 with now at
                                ' 01:00:00 gives False.
                                If sub_hini > sub_hfin Then
                                    If sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hini < sub_hnow Then
                                        ' Unlike shift 1, every outcome in shift 2 ends the
                                        ' function, so a True or False decided here is the final
                                        ' answer.
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hfin > sub_hnow Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                ' With an ordinary second shift such as 16:00:00 to 21:00:00, a
                                ' time of 20:30:00 returns False here even if shift 1 had closed
                                ' at 13:00:00.
                                If sub_hfin > sub_hnow Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            ' An exception here leaves the answer at False. Control moves through
                            ' the remaining shift-2 day blocks, none of which match today, to the
                            ' close at the end.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_cierre - activo 2 - dia 1 - " + cuenta_m6 + " num_part: " + num_part_m6)

                        End Try

                        '********************************* martes  *********************************************

                        Try
                            ' Tuesday block for shift 2, using mar_ap2, mar_ci2 and the shared
                            ' Tuesday delay ret_sal_mar.
                            If day = 2 Then

                                If Not IsDBNull(result_filtro_m6.Fields("mar_ci2").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hfin = Format(DateTime.Parse(result_filtro_m6.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(result_filtro_m6.Fields("ret_sal_mar").Value) And result_filtro_m6.Fields("ret_sal_mar").Value.ToString <> "" AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        sub_hfin = Format(DateTime.Parse(SumarHoras(result_filtro_m6.Fields("mar_ci2").Value.ToString, result_filtro_m6.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")

                                    End If
                                End If
                                If Not IsDBNull(result_filtro_m6.Fields("mar_ap2").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hini = Format(DateTime.Parse(result_filtro_m6.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If sub_hini > sub_hfin Then
                                    If sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hini < sub_hnow Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hfin > sub_hnow Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                If sub_hfin > sub_hnow Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_cierre - activo 2 - dia 2 - " + cuenta_m6 + " num_part: " + num_part_m6)

                        End Try

                        '********************************* miercoles  *********************************************
                        Try
                            ' Wednesday block for shift 2, using mie_ap2, mie_ci2 and ret_sal_mie.
                            If day = 3 Then

                                If Not IsDBNull(result_filtro_m6.Fields("mie_ci2").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hfin = Format(DateTime.Parse(result_filtro_m6.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(result_filtro_m6.Fields("ret_sal_mie").Value) And result_filtro_m6.Fields("ret_sal_mie").Value.ToString <> "" AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        sub_hfin = Format(DateTime.Parse(SumarHoras(result_filtro_m6.Fields("mie_ci2").Value.ToString, result_filtro_m6.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")

                                    End If
                                End If
                                If Not IsDBNull(result_filtro_m6.Fields("mie_ap2").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hini = Format(DateTime.Parse(result_filtro_m6.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If sub_hini > sub_hfin Then
                                    If sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hini < sub_hnow Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hfin > sub_hnow Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                If sub_hfin > sub_hnow Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_cierre - activo 2 - dia 3 - " + cuenta_m6 + " num_part: " + num_part_m6)

                        End Try

                        '********************************* jueves  *********************************************
                        Try
                            ' Thursday block for shift 2, using jue_ap2, jue_ci2 and ret_sal_jue.
                            If day = 4 Then

                                If Not IsDBNull(result_filtro_m6.Fields("jue_ci2").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hfin = Format(DateTime.Parse(result_filtro_m6.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(result_filtro_m6.Fields("ret_sal_jue").Value) And result_filtro_m6.Fields("ret_sal_jue").Value.ToString <> "" AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        sub_hfin = Format(DateTime.Parse(SumarHoras(result_filtro_m6.Fields("jue_ci2").Value.ToString, result_filtro_m6.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")

                                    End If
                                End If
                                If Not IsDBNull(result_filtro_m6.Fields("jue_ap2").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hini = Format(DateTime.Parse(result_filtro_m6.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If sub_hini > sub_hfin Then
                                    If sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hini < sub_hnow Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hfin > sub_hnow Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                If sub_hfin > sub_hnow Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_cierre - activo 2 - dia 4 - " + cuenta_m6 + " num_part: " + num_part_m6)

                        End Try
                        '********************************* viernes  *********************************************
                        Try
                            ' Friday block for shift 2, using vie_ap2, vie_ci2 and ret_sal_vie.
                            If day = 5 Then

                                If Not IsDBNull(result_filtro_m6.Fields("vie_ci2").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hfin = Format(DateTime.Parse(result_filtro_m6.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(result_filtro_m6.Fields("ret_sal_vie").Value) And result_filtro_m6.Fields("ret_sal_vie").Value.ToString <> "" AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        sub_hfin = Format(DateTime.Parse(SumarHoras(result_filtro_m6.Fields("vie_ci2").Value.ToString, result_filtro_m6.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")

                                    End If
                                End If
                                If Not IsDBNull(result_filtro_m6.Fields("vie_ap2").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hini = Format(DateTime.Parse(result_filtro_m6.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If sub_hini > sub_hfin Then
                                    If sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hini < sub_hnow Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hfin > sub_hnow Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                If sub_hfin > sub_hnow Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_cierre - activo 2 - dia 5 - " + cuenta_m6 + " num_part: " + num_part_m6)

                        End Try

                        '********************************* sabado  *********************************************
                        Try
                            ' Saturday block for shift 2, using sab_ap2, sab_ci2 and ret_sal_sab.
                            If day = 6 Then

                                If Not IsDBNull(result_filtro_m6.Fields("sab_ci2").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hfin = Format(DateTime.Parse(result_filtro_m6.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(result_filtro_m6.Fields("ret_sal_sab").Value) And result_filtro_m6.Fields("ret_sal_sab").Value.ToString <> "" AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        sub_hfin = Format(DateTime.Parse(SumarHoras(result_filtro_m6.Fields("sab_ci2").Value.ToString, result_filtro_m6.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")

                                    End If
                                End If
                                If Not IsDBNull(result_filtro_m6.Fields("sab_ap2").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hini = Format(DateTime.Parse(result_filtro_m6.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If sub_hini > sub_hfin Then
                                    If sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hini < sub_hnow Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hfin > sub_hnow Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                If sub_hfin > sub_hnow Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_cierre - activo 2 - dia 6 - " + cuenta_m6 + " num_part: " + num_part_m6)

                        End Try

                        '********************************* domingo  *********************************************
                        Try
                            ' Sunday block for shift 2, using dom_ap2, dom_ci2 and ret_sal_dom,
                            ' for Weekday value 7.
                            If day = 7 Then

                                If Not IsDBNull(result_filtro_m6.Fields("dom_ci2").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hfin = Format(DateTime.Parse(result_filtro_m6.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(result_filtro_m6.Fields("ret_sal_dom").Value) And result_filtro_m6.Fields("ret_sal_dom").Value.ToString <> "" AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                        sub_hfin = Format(DateTime.Parse(SumarHoras(result_filtro_m6.Fields("dom_ci2").Value.ToString, result_filtro_m6.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")

                                    End If
                                End If
                                If Not IsDBNull(result_filtro_m6.Fields("dom_ap2").Value) AndAlso Format(DateTime.Parse(result_filtro_m6.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sub_hini = Format(DateTime.Parse(result_filtro_m6.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If sub_hini > sub_hfin Then
                                    If sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hini < sub_hnow Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf sub_hnow <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And sub_hfin > sub_hnow Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                If sub_hfin > sub_hnow Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                ' Last True path in the function: Sunday's second-shift closing,
                                ' possibly carried over from shift 1, is at or before now.
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_cierre - activo 2 - dia 7     - " + cuenta_m6 + " num_part: " + num_part_m6)

                        End Try

                    End If
                End If
            End If
            ' Reached only when no block returned. That covers no row, both shifts inactive, a
            ' failed day block, or shift 1 reporting not closed while shift 2 is inactive.
            result_filtro_m6.Close()
            ' Sets False again, so this path always reports that closing has not passed. Only the
            ' Exit Function paths above can return True.
            pasada_cierre = False


        Catch ex As Exception
            ' Reached on failures outside the per-day blocks, such as the query itself or reading
            ' an activo flag from the row.
            Err.Clear()
            ' The recordset is closed only if it is still open (State above 0), and the reference
            ' is then released.
            If (result_filtro_m6 Is Nothing) = False Then
                If result_filtro_m6.State > 0 Then
                    result_filtro_m6.Filter = ""
                    result_filtro_m6.Close()
                End If
                result_filtro_m6 = Nothing
            End If
            ' The failure is logged twice, once with the account and partition and once with a
            ' short tag. The function then returns the False set at the start.
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - Pasada Cierre -  -  Cuenta - " + cuenta_m6 + " num_part - " + num_part_m6)
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_cierre")
        Finally
            If Not result_filtro_m6 Is Nothing AndAlso result_filtro_m6.State > 0 Then result_filtro_m6.Close()
        End Try
    End Function

End Module
