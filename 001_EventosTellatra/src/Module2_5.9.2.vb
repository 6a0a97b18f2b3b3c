' Checks the horario row for one account and partition against the current local time of day and
' returns True once today's configured opening time or closing time lies before now, or when no
' opening time is set for today. The row carries two windows, gated by the activo1 and activo2
' flags, each with one opening and one closing column per weekday, plus a ret_ape_ column per
' weekday shared by both windows. The first window is checked first and can hand control to the
' second through the activo2 label when its closing time has passed. A day's parse error is logged
' through errors_log and skipped, while an error in the query itself makes the function return
' False. The recordset is opened on the module-level dbs connection and closed in Finally, so
' every early Return also releases it.
Partial Module Module2_5
    Private Function pasada_apert(ByVal cuenta_m5 As String, ByVal num_part_m5 As String) As Boolean
        ' salida starts as False and is the result unless a window check returns True. hora_minAp2
        ' and hora_maxAp2 are never given a starting value, so they hold the DateTime default of
        ' 00:00:00 until a column sets them. Both are shared by the two windows and are not reset
        ' between them, so a null or midnight column in the second window leaves the value from
        ' the first window in place.
        Dim rst4 As New ADODB.Recordset, salida As Boolean, dia As Integer
        Dim hora_actual As DateTime, hora_minAp2 As DateTime, hora_maxAp2 As DateTime

        ' False is the default answer for a missing row, disabled windows, or a current time that
        ' is inside the window.
        salida = False

        Try
            ' Counting from Monday makes dia run from 1 for Monday to 7 for Sunday, so 1 selects
            ' the lun_ columns and 7 selects the dom_ columns below.
            dia = Weekday(Now, FirstDayOfWeek.Monday)
            ' The time is converted to UTC and back to local time, which leaves the value as the
            ' local current time.
            Dim hora_utc As DateTime = Now
            hora_utc = hora_utc.ToUniversalTime
            ' Formatting as "HH:mm:ss" and assigning the string back to a DateTime drops the date.
            ' Every schedule value below is formatted the same way, so the < comparisons compare
            ' only times of day. For example, 14:05:30 today and a 14:00:00 column compare as
            ' 14:00:00 < 14:05:30.
            hora_actual = Format(hora_utc.ToLocalTime, "HH:mm:ss")

            ' Quotes are doubled so the account and partition values stay inside their SQL string
            ' literals. Only the first matching row is ever read.
            rst4.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m5, "'", "''") & "' and num_part = '" & Replace(num_part_m5, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            'Obetenemos horarios
            If rst4.EOF = False Then

                'Validamos que el valor de activo1 sea 1 o activado
                If IsDBNull(rst4.Fields("activo1").Value) = False Then
                    ' The flag is compared as text, so only a value whose ToString is exactly
                    ' "True" (a Boolean True) enables the first window. A numeric 1 gives "1" and
                    ' does not match.
                    If rst4.Fields("activo1").Value.ToString = "True" Then

                        'Si la pasada es activa en el día 1 evaluamos los horarios
                        If dia = 1 Then
                            ' Each day has its own Try. A value that DateTime.Parse rejects is
                            ' logged and skipped, and execution falls through to the activo2 label
                            ' instead of ending the whole function.
                            Try
                                ' A null opening time or one equal to midnight counts as not
                                ' configured. In that case hora_minAp2 keeps its earlier value and
                                ' the check below returns True on the first operand.
                                If IsDBNull(rst4.Fields("lun_ap1").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' This is the first window's opening time for Monday, reduced
                                    ' to a time of day like hora_actual.
                                    hora_minAp2 = Format(DateTime.Parse(rst4.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                    ' And and AndAlso have the same precedence, so the null test
                                    ' and the empty-string test are combined first.
                                    ' DBNull.ToString gives an empty string, which makes a null
                                    ' ret_ape_lun fail before DateTime.Parse is reached. A
                                    ' midnight value is also ignored.
                                    If IsDBNull(rst4.Fields("ret_ape_lun").Value) = False And rst4.Fields("ret_ape_lun").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst4.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' When ret_ape_lun is set, the value SumarHoras returns
                                        ' for the opening time and ret_ape_lun replaces the
                                        ' opening time. That value must parse as a time, or the
                                        ' exception is logged by the Catch below.
                                        hora_minAp2 = Format(DateTime.Parse(SumarHoras(rst4.Fields("lun_ap1").Value.ToString, rst4.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                ' The closing time is taken only when it is non-null and not
                                ' midnight. Otherwise hora_maxAp2 keeps its default of 00:00:00,
                                ' which is earlier than any later current time.
                                If IsDBNull(rst4.Fields("lun_ci1").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_maxAp2 = Format(DateTime.Parse(rst4.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Or and OrElse have equal precedence and evaluate left to right,
                                ' so the Parse in the second operand is skipped when the opening
                                ' field is null. Example with opening 09:00, no ret_ape_lun and
                                ' closing 18:00: at 08:30 nothing is true and the code falls
                                ' through to activo2. At 10:00, 09:00 < 10:00 and the function
                                ' returns True. At 19:00 both bounds are earlier, so control jumps
                                ' to the second window if it is enabled, and otherwise returns
                                ' True.
                                If IsDBNull(rst4.Fields("lun_ap1").Value) = True OrElse Format(DateTime.Parse(rst4.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_minAp2 < hora_actual Or hora_maxAp2 < hora_actual Then
                                    ' Only a passed closing time hands off to the second window.
                                    ' If only the opening time has passed, the function returns
                                    ' True without looking at activo2. A null activo2 gives an
                                    ' empty string and does not match.
                                    If rst4.Fields("activo2").Value.ToString = "True" AndAlso hora_maxAp2 < hora_actual Then
                                        ' Jumping out of the Try to the label lets the second
                                        ' window decide the result for the same day.
                                        GoTo activo2
                                    End If
                                    salida = True
                                    ' The Finally block still runs on this early Return and closes
                                    ' the recordset.
                                    Return salida
                                End If
                            Catch ex As Exception
                                ' The error is cleared and logged with the account, partition,
                                ' window and day, so the failing row can be found. Execution then
                                ' continues with the remaining checks.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 1 - dia 1 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Tuesday (dia 2) repeats the Monday logic with the mar_ columns and
                        ' ret_ape_mar. Because dia matches only one of these blocks, at most one
                        ' day's columns are read per call.
                        If dia = 2 Then
                            Try
                                If IsDBNull(rst4.Fields("mar_ap1").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_minAp2 = Format(DateTime.Parse(rst4.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rst4.Fields("ret_ape_mar").Value) = False And rst4.Fields("ret_ape_mar").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst4.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_minAp2 = Format(DateTime.Parse(SumarHoras(rst4.Fields("mar_ap1").Value.ToString, rst4.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rst4.Fields("mar_ci1").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_maxAp2 = Format(DateTime.Parse(rst4.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' This uses the same rule as Monday. The opening is missing or
                                ' midnight, or hora_minAp2 or hora_maxAp2 is earlier than the
                                ' current time.
                                If IsDBNull(rst4.Fields("mar_ap1").Value) = True OrElse Format(DateTime.Parse(rst4.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_minAp2 < hora_actual Or hora_maxAp2 < hora_actual Then
                                    If rst4.Fields("activo2").Value.ToString = "True" AndAlso hora_maxAp2 < hora_actual Then
                                        GoTo activo2
                                    End If
                                    salida = True
                                    Return salida
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' The log text names window 1, day 2, so a Tuesday parse error can
                                ' be told apart from other days.
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 1 - dia 2 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Wednesday (dia 3) uses the mie_ columns and ret_ape_mie with the same
                        ' steps.
                        If dia = 3 Then
                            Try
                                If IsDBNull(rst4.Fields("mie_ap1").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_minAp2 = Format(DateTime.Parse(rst4.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rst4.Fields("ret_ape_mie").Value) = False And rst4.Fields("ret_ape_mie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst4.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_minAp2 = Format(DateTime.Parse(SumarHoras(rst4.Fields("mie_ap1").Value.ToString, rst4.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rst4.Fields("mie_ci1").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_maxAp2 = Format(DateTime.Parse(rst4.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' If mie_ci1 was null or midnight, hora_maxAp2 is still 00:00:00.
                                ' That is earlier than every current time after midnight, so this
                                ' condition holds.
                                If IsDBNull(rst4.Fields("mie_ap1").Value) = True OrElse Format(DateTime.Parse(rst4.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_minAp2 < hora_actual Or hora_maxAp2 < hora_actual Then
                                    If rst4.Fields("activo2").Value.ToString = "True" AndAlso hora_maxAp2 < hora_actual Then
                                        GoTo activo2
                                    End If
                                    salida = True
                                    Return salida
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 1 - dia 3 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Thursday (dia 4) uses the jue_ columns and ret_ape_jue.
                        If dia = 4 Then
                            Try
                                If IsDBNull(rst4.Fields("jue_ap1").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_minAp2 = Format(DateTime.Parse(rst4.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rst4.Fields("ret_ape_jue").Value) = False And rst4.Fields("ret_ape_jue").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst4.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_minAp2 = Format(DateTime.Parse(SumarHoras(rst4.Fields("jue_ap1").Value.ToString, rst4.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rst4.Fields("jue_ci1").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_maxAp2 = Format(DateTime.Parse(rst4.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' This is the same passed-window test as the other days, applied
                                ' to the Thursday values.
                                If IsDBNull(rst4.Fields("jue_ap1").Value) = True OrElse Format(DateTime.Parse(rst4.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_minAp2 < hora_actual Or hora_maxAp2 < hora_actual Then
                                    If rst4.Fields("activo2").Value.ToString = "True" AndAlso hora_maxAp2 < hora_actual Then
                                        GoTo activo2
                                    End If
                                    salida = True
                                    Return salida
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 1 - dia 4 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try


                        End If
                        ' Friday (dia 5) uses the vie_ columns and ret_ape_vie.
                        If dia = 5 Then
                            Try
                                If IsDBNull(rst4.Fields("vie_ap1").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_minAp2 = Format(DateTime.Parse(rst4.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rst4.Fields("ret_ape_vie").Value) = False And rst4.Fields("ret_ape_vie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst4.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_minAp2 = Format(DateTime.Parse(SumarHoras(rst4.Fields("vie_ap1").Value.ToString, rst4.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rst4.Fields("vie_ci1").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_maxAp2 = Format(DateTime.Parse(rst4.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' If vie_ap1 holds text that DateTime.Parse cannot read, the
                                ' exception is raised here or at the earlier Parse and handled by
                                ' the Catch below.
                                If IsDBNull(rst4.Fields("vie_ap1").Value) = True OrElse Format(DateTime.Parse(rst4.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_minAp2 < hora_actual Or hora_maxAp2 < hora_actual Then
                                    If rst4.Fields("activo2").Value.ToString = "True" AndAlso hora_maxAp2 < hora_actual Then
                                        GoTo activo2
                                    End If
                                    salida = True
                                    Return salida
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 1 - dia 5 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Saturday (dia 6) uses the sab_ columns and ret_ape_sab.
                        If dia = 6 Then
                            Try
                                If IsDBNull(rst4.Fields("sab_ap1").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_minAp2 = Format(DateTime.Parse(rst4.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rst4.Fields("ret_ape_sab").Value) = False And rst4.Fields("ret_ape_sab").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst4.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_minAp2 = Format(DateTime.Parse(SumarHoras(rst4.Fields("sab_ap1").Value.ToString, rst4.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rst4.Fields("sab_ci1").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_maxAp2 = Format(DateTime.Parse(rst4.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rst4.Fields("sab_ap1").Value) = True OrElse Format(DateTime.Parse(rst4.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_minAp2 < hora_actual Or hora_maxAp2 < hora_actual Then
                                    If rst4.Fields("activo2").Value.ToString = "True" AndAlso hora_maxAp2 < hora_actual Then
                                        GoTo activo2
                                    End If
                                    salida = True
                                    Return salida
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 1 - dia 6 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Sunday (dia 7) uses the dom_ columns and ret_ape_dom.
                        If dia = 7 Then
                            Try
                                If IsDBNull(rst4.Fields("dom_ap1").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_minAp2 = Format(DateTime.Parse(rst4.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rst4.Fields("ret_ape_dom").Value) = False And rst4.Fields("ret_ape_dom").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst4.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_minAp2 = Format(DateTime.Parse(SumarHoras(rst4.Fields("dom_ap1").Value.ToString, rst4.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rst4.Fields("dom_ci1").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_maxAp2 = Format(DateTime.Parse(rst4.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rst4.Fields("dom_ap1").Value) = True OrElse Format(DateTime.Parse(rst4.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_minAp2 < hora_actual Or hora_maxAp2 < hora_actual Then
                                    ' As on the other days, Sunday's first window moves to the
                                    ' second window only when its closing time has passed and
                                    ' activo2 is "True".
                                    If rst4.Fields("activo2").Value.ToString = "True" AndAlso hora_maxAp2 < hora_actual Then
                                        GoTo activo2
                                    End If
                                    salida = True
                                    Return salida
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 1 - dia 7 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If
                    End If
                End If
' The label is reached in two ways: by the GoTo from a first window whose closing time has passed,
' or by normal fall-through when the first window is disabled, did not return, or hit a parse
' error. In every case the second window is checked next.
activo2:
                'Validamos que el valor de activo2 sea 1 o activado
                If IsDBNull(rst4.Fields("activo2").Value) = False Then
                    ' The second window needs its own "True" flag. If activo2 is not set, the
                    ' function falls past this block and returns False.
                    If rst4.Fields("activo2").Value.ToString = "True" Then

                        'Si la pasada es activa en el día 1 evaluamos los horarios
                        If dia = 1 Then
                            ' The second window reads the _ap2 and _ci2 columns but reuses the
                            ' day's single ret_ape_ column, so the same ret_ape_ value applies to
                            ' both openings.
                            Try
                                ' A null or midnight lun_ap2 leaves hora_minAp2 at whatever the
                                ' first window set, because the variables are shared.
                                If IsDBNull(rst4.Fields("lun_ap2").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_minAp2 = Format(DateTime.Parse(rst4.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rst4.Fields("ret_ape_lun").Value) = False And rst4.Fields("ret_ape_lun").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst4.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_minAp2 = Format(DateTime.Parse(SumarHoras(rst4.Fields("lun_ap2").Value.ToString, rst4.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                ' If lun_ci2 is null or midnight, hora_maxAp2 keeps the first
                                ' window's closing time or its default.
                                If IsDBNull(rst4.Fields("lun_ci2").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_maxAp2 = Format(DateTime.Parse(rst4.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' There is no further window to hand off to, so any passed
                                ' opening, passed closing, or missing opening returns True here.
                                ' Example with lun_ap2 20:00 and lun_ci2 23:00: at 19:00 the
                                ' result is False, and at 21:00 it is True.
                                If IsDBNull(rst4.Fields("lun_ap2").Value) = True OrElse Format(DateTime.Parse(rst4.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_minAp2 < hora_actual Or hora_maxAp2 < hora_actual Then
                                    salida = True
                                    Return salida
                                End If
                            Catch ex As Exception
                                ' A parse error in the second window is logged with "activo 2" and
                                ' the day, and the function then returns False below.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 2 - dia 1 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Tuesday's second window uses mar_ap2 and mar_ci2 together with
                        ' ret_ape_mar.
                        If dia = 2 Then
                            Try
                                If IsDBNull(rst4.Fields("mar_ap2").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_minAp2 = Format(DateTime.Parse(rst4.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rst4.Fields("ret_ape_mar").Value) = False And rst4.Fields("ret_ape_mar").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst4.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_minAp2 = Format(DateTime.Parse(SumarHoras(rst4.Fields("mar_ap2").Value.ToString, rst4.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rst4.Fields("mar_ci2").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_maxAp2 = Format(DateTime.Parse(rst4.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rst4.Fields("mar_ap2").Value) = True OrElse Format(DateTime.Parse(rst4.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_minAp2 < hora_actual Or hora_maxAp2 < hora_actual Then
                                    salida = True
                                    Return salida
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 2 - dia 2 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Wednesday's second window uses mie_ap2 and mie_ci2 together with
                        ' ret_ape_mie.
                        If dia = 3 Then
                            Try
                                If IsDBNull(rst4.Fields("mie_ap2").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_minAp2 = Format(DateTime.Parse(rst4.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rst4.Fields("ret_ape_mie").Value) = False And rst4.Fields("ret_ape_mie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst4.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_minAp2 = Format(DateTime.Parse(SumarHoras(rst4.Fields("mie_ap2").Value.ToString, rst4.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rst4.Fields("mie_ci2").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_maxAp2 = Format(DateTime.Parse(rst4.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rst4.Fields("mie_ap2").Value) = True OrElse Format(DateTime.Parse(rst4.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_minAp2 < hora_actual Or hora_maxAp2 < hora_actual Then
                                    salida = True
                                    Return salida
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 2 - dia 3 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Thursday's second window uses jue_ap2 and jue_ci2 together with
                        ' ret_ape_jue.
                        If dia = 4 Then
                            Try
                                If IsDBNull(rst4.Fields("jue_ap2").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_minAp2 = Format(DateTime.Parse(rst4.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rst4.Fields("ret_ape_jue").Value) = False And rst4.Fields("ret_ape_jue").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst4.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_minAp2 = Format(DateTime.Parse(SumarHoras(rst4.Fields("jue_ap2").Value.ToString, rst4.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rst4.Fields("jue_ci2").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_maxAp2 = Format(DateTime.Parse(rst4.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rst4.Fields("jue_ap2").Value) = True OrElse Format(DateTime.Parse(rst4.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_minAp2 < hora_actual Or hora_maxAp2 < hora_actual Then
                                    salida = True
                                    Return salida
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 2 - dia 4 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try


                        End If
                        ' Friday's second window uses vie_ap2 and vie_ci2 together with
                        ' ret_ape_vie.
                        If dia = 5 Then
                            Try
                                If IsDBNull(rst4.Fields("vie_ap2").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_minAp2 = Format(DateTime.Parse(rst4.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rst4.Fields("ret_ape_vie").Value) = False And rst4.Fields("ret_ape_vie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst4.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_minAp2 = Format(DateTime.Parse(SumarHoras(rst4.Fields("vie_ap2").Value.ToString, rst4.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rst4.Fields("vie_ci2").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_maxAp2 = Format(DateTime.Parse(rst4.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rst4.Fields("vie_ap2").Value) = True OrElse Format(DateTime.Parse(rst4.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_minAp2 < hora_actual Or hora_maxAp2 < hora_actual Then
                                    salida = True
                                    Return salida
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 2 - dia 5 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Saturday's second window uses sab_ap2 and sab_ci2 together with
                        ' ret_ape_sab.
                        If dia = 6 Then
                            Try
                                If IsDBNull(rst4.Fields("sab_ap2").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_minAp2 = Format(DateTime.Parse(rst4.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rst4.Fields("ret_ape_sab").Value) = False And rst4.Fields("ret_ape_sab").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst4.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_minAp2 = Format(DateTime.Parse(SumarHoras(rst4.Fields("sab_ap2").Value.ToString, rst4.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rst4.Fields("sab_ci2").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_maxAp2 = Format(DateTime.Parse(rst4.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rst4.Fields("sab_ap2").Value) = True OrElse Format(DateTime.Parse(rst4.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_minAp2 < hora_actual Or hora_maxAp2 < hora_actual Then
                                    salida = True
                                    Return salida
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 2 - dia 6 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If
                        ' Sunday's second window uses dom_ap2 and dom_ci2 together with
                        ' ret_ape_dom.
                        If dia = 7 Then
                            Try
                                If IsDBNull(rst4.Fields("dom_ap2").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_minAp2 = Format(DateTime.Parse(rst4.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rst4.Fields("ret_ape_dom").Value) = False And rst4.Fields("ret_ape_dom").Value.ToString <> "" AndAlso Format(DateTime.Parse(rst4.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_minAp2 = Format(DateTime.Parse(SumarHoras(rst4.Fields("dom_ap2").Value.ToString, rst4.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rst4.Fields("dom_ci2").Value) = False AndAlso Format(DateTime.Parse(rst4.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_maxAp2 = Format(DateTime.Parse(rst4.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' This is the last check that can return True. After it, only the
                                ' False paths remain.
                                If IsDBNull(rst4.Fields("dom_ap2").Value) = True OrElse Format(DateTime.Parse(rst4.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_minAp2 < hora_actual Or hora_maxAp2 < hora_actual Then
                                    salida = True
                                    Return salida
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert - activo 2 - dia 7 - " & cuenta_m5 & " num_part: " & num_part_m5)
                            End Try
                        End If
                    End If
                End If

            End If

            ' This point is reached when no row matched, both windows are disabled, or the current
            ' time is still before both bounds of every enabled window that was checked. Closing
            ' here sets the recordset's state to 0, so the Finally block does not close it a
            ' second time.
            rst4.Close()

            ' Setting salida to False again makes sure every path that reaches this point returns
            ' False.
            salida = False

        Catch ex As Exception
            ' The outer handler covers failures outside the per-day handlers, such as the query
            ' failing to open.
            Err.Clear()
            If Not rst4 Is Nothing Then
                ' The state is checked because the error may have happened before Open succeeded.
                ' Closing an unopened recordset would throw inside the handler.
                If rst4.State > 0 Then
                    ' The filter is cleared before Close, and the reference is then set to Nothing
                    ' so the Finally block skips it.
                    rst4.Filter = ""
                    rst4.Close()
                End If
                rst4 = Nothing
            End If
            ' This error is logged without the account, and salida is still False, so the caller
            ' receives False.
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_apert")
        Finally
            ' The Finally block runs after the early Returns, so it closes a recordset left open
            ' by a return from inside a day block.
            If Not rst4 Is Nothing AndAlso rst4.State > 0 Then rst4.Close()
        End Try
        ' This return is reached only on the False paths. Every True result leaves through one of
        ' the early Returns above.
        Return salida
    End Function

End Module
