' Decides, for one account and partition, whether the server's current time of day lies outside
' the opening hours stored in one row of the horario table, using only the activo flags and
' today's weekday columns. fuera_apert checks shift 1 first. A time inside it ends the check. A
' failed test ends as outside, unless the closing is already past and shift 2 is active; then
' control passes to the shift 2 section through the turno_2 label, with the opening and closing
' variables still holding shift 1's values. One recordset serves every branch, and each jump to
' fin_rot closes it first because that jump skips the cleanup after the Try. Caught errors are
' logged and never set the result to True themselves: one inside a shift 1 day block lets control
' fall through to shift 2, and any other ends with False.
Partial Module Module2_2


    ''' <summary>
    ''' Returns True when the current server time falls outside the opening hours stored in horario
    ''' for this account and partition on today's weekday. It returns False when there is no
    ''' schedule row, when neither shift is active, when the time passes every active shift check,
    ''' or when an error is caught. Only the GoTo fin_rot paths return True.
    ''' </summary>
    Private Function fuera_apert(ByVal cuenta_m2 As String, ByVal num_part_m2 As String) As Boolean
        ' Declared outside the Try so the outer Catch can close it; there it is still Nothing if
        ' the error came before the New below.
        Dim rs_matriz As ADODB.Recordset
        Try
            ' The result starts as False, and only the exits that assign True just before jumping
            ' to fin_rot change it; the exit for a time inside shift 1 keeps this value.
            fuera_apert = False
            ' day_id is fixed for the whole call and selects the column prefix, lun to dom, for
            ' both shifts, so each call reads the ap, ci and ret_ing columns of a single weekday.
            Dim day_id As Integer = Weekday(Now, FirstDayOfWeek.Monday) '1 = lunes; 2 = martes; 3 = miercoles; 4 = jueves; 5 = viernes; 6 = sabado; 7 = domingo
            ' Filled once below and then only read, so shift 1 and shift 2 are compared against
            ' the same time of day.
            Dim hora_server As Date
            ' The round trip through UTC lands back on local time. Formatting to "HH:mm:ss" and
            ' assigning the text to a Date keeps only the time of day, with the default date. The
            ' schedule values are built the same way, so every comparison below is time of day
            ' against time of day.
            Dim horaUTC As DateTime = Now
            horaUTC = horaUTC.ToUniversalTime()
            ' Format returns a String, so this line relies on the implicit String to Date
            ' conversion that VB permits only with Option Strict off; every schedule value below
            ' is converted the same way.
            hora_server = Format(horaUTC.ToLocalTime(), "HH:mm:ss")
            ' Created before Open so that, if Open throws, the outer Catch finds an object whose
            ' State is 0 and skips Close. The read-only lock means no field is written back
            ' through it.
            rs_matriz = New ADODB.Recordset
            ' Only the first row matching the account and partition is read. Single quotes in the
            ' keys are doubled so they stay inside the SQL string literals.
            rs_matriz.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m2, "'", "''") & "' and num_part = '" & Replace(num_part_m2, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' With no schedule row, nothing is checked and the function returns False.
            If rs_matriz.EOF = False Then
                ' new_ap_s, new_ci_s and dentro1 are declared in this block, which also holds the
                ' turno_2 label, so a GoTo from a shift 1 day block lands with those variables
                ' exactly as that block left them.
                Try
                    ' Nothing gives a Date of 00:00:00 on the default date. A field that is null
                    ' or midnight leaves its variable at this value, and the checks below rely on
                    ' that.
                    Dim new_ap_s As Date = Nothing
                    Dim new_ci_s As Date = Nothing
                    ' Set True only at the end of a shift 1 day block whose test found the time
                    ' inside the window. An exception in that block leaves it False, so control
                    ' falls through to the turno_2 section instead of ending.
                    Dim dentro1 As Boolean = False


                    ' With activo1 null or not True, every shift 1 block is skipped and control
                    ' goes straight to turno_2.
                    If IsDBNull(rs_matriz.Fields("activo1").Value) = False Then

                        ' The flag is compared as text. Only a value whose ToString is exactly
                        ' "True" enables the shift, and null, False or other text leave it off.
                        If rs_matriz.Fields("activo1").Value.ToString = "True" Then


                            ' These are separate If statements, not ElseIf, so each day test is
                            ' evaluated, but only the one equal to day_id enters its block.
                            If day_id = 1 Then 'lunes
                                ' A DateTime.Parse on field text it cannot read, or on the text
                                ' returned by RestarHoras, throws here. This day's Catch then logs
                                ' it and skips both the True exit and dentro1, and control goes on
                                ' toward turno_2.
                                Try
                                    ' The DBNull test comes first so a null field never reaches
                                    ' DateTime.Parse.
                                    If IsDBNull(rs_matriz.Fields("lun_ap1").Value) = False Then
                                        ' A stored time of 00:00:00 is treated as not set, the
                                        ' same as null. A shift therefore cannot start exactly at
                                        ' midnight.
                                        If Format(DateTime.Parse(rs_matriz.Fields("lun_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Parsing and then formatting as HH:mm:ss drops any
                                            ' date part the column's text carries, so a stored
                                            ' date-and-time value contributes only its time of
                                            ' day.
                                            new_ap_s = Format(DateTime.Parse(rs_matriz.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' The early-arrival allowance is read from the same per-day
                                    ' field for both shifts, here ret_ing_lun.
                                    If IsDBNull(rs_matriz.Fields("ret_ing_lun").Value) = False Then
                                        ' A zero allowance, stored as 00:00:00, counts as no
                                        ' allowance and leaves the opening from the step above in
                                        ' place.
                                        If Format(DateTime.Parse(rs_matriz.Fields("ret_ing_lun").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' When an allowance is set, the opening used for the
                                            ' check becomes RestarHoras of lun_ap1 and
                                            ' ret_ing_lun. This replaces the plain opening
                                            ' assigned above. The null and midnight test at the
                                            ' bottom still looks at lun_ap1 itself.
                                            new_ap_s = Format(DateTime.Parse(Module1.RestarHoras(rs_matriz.Fields("lun_ap1").Value.ToString, rs_matriz.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    ' An unset or midnight closing leaves new_ci_s at 00:00:00.
                                    If IsDBNull(rs_matriz.Fields("lun_ci1").Value) = False Then
                                        ' Midnight is detected after parsing, so any text that
                                        ' parses to 00:00:00 counts as unset, whatever its written
                                        ' form.
                                        If Format(DateTime.Parse(rs_matriz.Fields("lun_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ci_s = Format(DateTime.Parse(rs_matriz.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' The test is inclusive at both ends and compares time of day
                                    ' only. With 08:00–13:00, 13:00:00 is inside and 13:00:01 is
                                    ' outside. A window that crosses midnight, such as
                                    ' 22:00–06:00, counts as outside at 23:00 because 06:00 <
                                    ' 23:00. An unset closing leaves new_ci_s at 00:00:00, so any
                                    ' later time counts as past closing.
                                    If IsDBNull(rs_matriz.Fields("lun_ap1").Value) = True OrElse Format(DateTime.Parse(rs_matriz.Fields("lun_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or (new_ap_s > hora_server) Or (new_ci_s < hora_server) Then
                                        ' Shift 2 is only tried once shift 1's closing has passed.
                                        ' Being before shift 1's opening returns True at once,
                                        ' even with shift 2 active. Example: with shift 1
                                        ' 08:00–13:00 and shift 2 15:00–19:00, 07:00 returns True
                                        ' here, while 14:00 and 16:00 jump to turno_2.
                                        If IsDBNull(rs_matriz.Fields("activo2").Value) = False Then
                                            ' activo2 is read as text like activo1. A null, False
                                            ' or numeric value skips the hand-over, and this
                                            ' failed shift 1 test then returns True.
                                            If rs_matriz.Fields("activo2").Value.ToString = "True" Then
                                                ' Example: with lun_ap1 08:00 and lun_ci1 null,
                                                ' new_ci_s is 00:00:00, so at 10:00 the test above
                                                ' is true through 00:00 < 10:00. With shift 2 active
                                                ' this jumps to turno_2, even though 10:00 is after
                                                ' the shift 1 opening.
                                                If new_ci_s < hora_server Then
                                                    ' The recordset is left open on this jump, because
                                                    ' the shift 2 section still reads activo2 and the
                                                    ' day's ap2, ci2 and ret_ing fields from it.
                                                    GoTo turno_2
                                                End If
                                            End If
                                        End If

                                        ' Close before jumping, because fin_rot skips the cleanup
                                        ' after the Try.
                                        rs_matriz.Close()
                                        rs_matriz = Nothing
                                        ' True is only ever assigned right before a GoTo fin_rot,
                                        ' so the False assigned after the inner Try cannot
                                        ' overwrite it.
                                        fuera_apert = True
                                        GoTo fin_rot
                                    End If
                                    ' Reached only when the test above is false: lun_ap1 is set
                                    ' and not midnight, and the time lies between the two bounds,
                                    ' for example 10:30 against 08:00–13:00.
                                    dentro1 = True
                                Catch ex As Exception
                                    ' Err.Clear resets the VB Err object; the exception is already
                                    ' handled by this Catch, and no later code here reads Err.
                                    Err.Clear()
                                    ' The context text names the shift and day number, then the
                                    ' account and partition, which is how entries from the
                                    ' fourteen day blocks are told apart in the log.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If

                            ' Same steps as Monday, using the mar columns and ret_ing_mar.
                            If day_id = 2 Then 'martes
                                Try
                                    If IsDBNull(rs_matriz.Fields("mar_ap1").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("mar_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(rs_matriz.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Only the allowance field is tested before RestarHoras is
                                    ' called, so it also runs when mar_ap1 is null or midnight. If
                                    ' that call or the parse of its result throws, the Catch below
                                    ' runs; otherwise the first clause of the test below still
                                    ' treats shift 1 as unset.
                                    If IsDBNull(rs_matriz.Fields("ret_ing_mar").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("ret_ing_mar").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(Module1.RestarHoras(rs_matriz.Fields("mar_ap1").Value.ToString, rs_matriz.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_matriz.Fields("mar_ci1").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("mar_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ci_s = Format(DateTime.Parse(rs_matriz.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                        End If

                                    End If

                                    ' OrElse and Or share one precedence level and group from the
                                    ' left, so the OrElse only stops mar_ap1 from being parsed
                                    ' when it is null. The two Date comparisons after it are still
                                    ' evaluated, and they cannot throw.
                                    If IsDBNull(rs_matriz.Fields("mar_ap1").Value) = True OrElse Format(DateTime.Parse(rs_matriz.Fields("mar_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or (new_ap_s > hora_server) Or (new_ci_s < hora_server) Then
                                        If IsDBNull(rs_matriz.Fields("activo2").Value) = False Then
                                            If rs_matriz.Fields("activo2").Value.ToString = "True" Then
                                                ' With mar_ap1 null the test above is already true,
                                                ' and whether shift 2 is tried rests on this
                                                ' comparison alone. With mar_ci1 14:00, the time
                                                ' 15:00 is handed on, while 11:00 returns True.
                                                If new_ci_s < hora_server Then
                                                    GoTo turno_2
                                                End If
                                            End If
                                        End If

                                        rs_matriz.Close()
                                        rs_matriz = Nothing
                                        fuera_apert = True
                                        GoTo fin_rot
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If

                            ' Same steps as Monday, using the mie columns and ret_ing_mie.
                            If day_id = 3 Then 'miercoles
                                Try
                                    If IsDBNull(rs_matriz.Fields("mie_ap1").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("mie_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(rs_matriz.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If


                                    If IsDBNull(rs_matriz.Fields("ret_ing_mie").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("ret_ing_mie").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(Module1.RestarHoras(rs_matriz.Fields("mie_ap1").Value.ToString, rs_matriz.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_matriz.Fields("mie_ci1").Value) = False Then
                                        ' Here the field text itself is compared with 00:00:00,
                                        ' not its parsed time. A midnight value written another
                                        ' way is parsed and assigned, which again gives 00:00:00,
                                        ' the same as the unset value, so the test below behaves
                                        ' as on the other days.
                                        If rs_matriz.Fields("mie_ci1").Value.ToString <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ci_s = Format(DateTime.Parse(rs_matriz.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                        End If

                                    End If

                                    If IsDBNull(rs_matriz.Fields("mie_ap1").Value) = True OrElse Format(DateTime.Parse(rs_matriz.Fields("mie_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or (new_ap_s > hora_server) Or (new_ci_s < hora_server) Then
                                        If IsDBNull(rs_matriz.Fields("activo2").Value) = False Then
                                            If rs_matriz.Fields("activo2").Value.ToString = "True" Then
                                                If new_ci_s < hora_server Then
                                                    GoTo turno_2
                                                End If
                                            End If
                                        End If

                                        rs_matriz.Close()
                                        rs_matriz = Nothing
                                        fuera_apert = True
                                        GoTo fin_rot
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If

                            ' Same steps as Monday, using the jue columns and ret_ing_jue.
                            If day_id = 4 Then 'jueves
                                Try
                                    If IsDBNull(rs_matriz.Fields("jue_ap1").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("jue_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(rs_matriz.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_matriz.Fields("ret_ing_jue").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("ret_ing_jue").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' RestarHoras receives the column text as read, and
                                            ' its result goes through DateTime.Parse and Format
                                            ' like any other time, so it must come back as text
                                            ' that DateTime.Parse accepts.
                                            new_ap_s = Format(DateTime.Parse(Module1.RestarHoras(rs_matriz.Fields("jue_ap1").Value.ToString, rs_matriz.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_matriz.Fields("jue_ci1").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("jue_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ci_s = Format(DateTime.Parse(rs_matriz.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                        End If

                                    End If

                                    If IsDBNull(rs_matriz.Fields("jue_ap1").Value) = True OrElse Format(DateTime.Parse(rs_matriz.Fields("jue_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or (new_ap_s > hora_server) Or (new_ci_s < hora_server) Then
                                        If IsDBNull(rs_matriz.Fields("activo2").Value) = False Then
                                            If rs_matriz.Fields("activo2").Value.ToString = "True" Then
                                                If new_ci_s < hora_server Then
                                                    GoTo turno_2
                                                End If
                                            End If
                                        End If

                                        rs_matriz.Close()
                                        rs_matriz = Nothing
                                        fuera_apert = True
                                        GoTo fin_rot
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()

                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If

                            ' Same steps as Monday, using the vie columns and ret_ing_vie.
                            If day_id = 5 Then 'viernes
                                Try
                                    If IsDBNull(rs_matriz.Fields("vie_ap1").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("vie_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(rs_matriz.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_matriz.Fields("ret_ing_vie").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("ret_ing_vie").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(Module1.RestarHoras(rs_matriz.Fields("vie_ap1").Value.ToString, rs_matriz.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_matriz.Fields("vie_ci1").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("vie_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ci_s = Format(DateTime.Parse(rs_matriz.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                        End If

                                    End If

                                    ' Example: Friday shift 1 09:00–14:00, activo2 True and
                                    ' vie_ap2 null. At 15:00 this test is true and 14:00 < 15:00
                                    ' hands over to turno_2, where the null vie_ap2 makes the
                                    ' shift 2 test true at once and the function returns True.
                                    If IsDBNull(rs_matriz.Fields("vie_ap1").Value) = True OrElse Format(DateTime.Parse(rs_matriz.Fields("vie_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or (new_ap_s > hora_server) Or (new_ci_s < hora_server) Then
                                        If IsDBNull(rs_matriz.Fields("activo2").Value) = False Then
                                            If rs_matriz.Fields("activo2").Value.ToString = "True" Then
                                                If new_ci_s < hora_server Then
                                                    GoTo turno_2
                                                End If
                                            End If
                                        End If

                                        rs_matriz.Close()
                                        rs_matriz = Nothing
                                        fuera_apert = True
                                        GoTo fin_rot
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If

                            ' Same steps as Monday, using the sab columns and ret_ing_sab.
                            If day_id = 6 Then 'sabado
                                Try
                                    If IsDBNull(rs_matriz.Fields("sab_ap1").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("sab_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(rs_matriz.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If


                                    If IsDBNull(rs_matriz.Fields("ret_ing_sab").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("ret_ing_sab").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(Module1.RestarHoras(rs_matriz.Fields("sab_ap1").Value.ToString, rs_matriz.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_matriz.Fields("sab_ci1").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("sab_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ci_s = Format(DateTime.Parse(rs_matriz.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                        End If

                                    End If

                                    If IsDBNull(rs_matriz.Fields("sab_ap1").Value) = True OrElse Format(DateTime.Parse(rs_matriz.Fields("sab_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or (new_ap_s > hora_server) Or (new_ci_s < hora_server) Then
                                        If IsDBNull(rs_matriz.Fields("activo2").Value) = False Then
                                            If rs_matriz.Fields("activo2").Value.ToString = "True" Then
                                                If new_ci_s < hora_server Then
                                                    GoTo turno_2
                                                End If
                                            End If
                                        End If

                                        rs_matriz.Close()
                                        rs_matriz = Nothing
                                        fuera_apert = True
                                        GoTo fin_rot
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If

                            ' Same steps as Monday, using the dom columns and ret_ing_dom.
                            If day_id = 7 Then 'domingo
                                Try
                                    If IsDBNull(rs_matriz.Fields("dom_ap1").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("dom_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(rs_matriz.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If


                                    If IsDBNull(rs_matriz.Fields("ret_ing_dom").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("ret_ing_dom").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(Module1.RestarHoras(rs_matriz.Fields("dom_ap1").Value.ToString, rs_matriz.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_matriz.Fields("dom_ci1").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("dom_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ci_s = Format(DateTime.Parse(rs_matriz.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                        End If

                                    End If

                                    If IsDBNull(rs_matriz.Fields("dom_ap1").Value) = True OrElse Format(DateTime.Parse(rs_matriz.Fields("dom_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or (new_ap_s > hora_server) Or (new_ci_s < hora_server) Then
                                        If IsDBNull(rs_matriz.Fields("activo2").Value) = False Then
                                            If rs_matriz.Fields("activo2").Value.ToString = "True" Then
                                                If new_ci_s < hora_server Then
                                                    GoTo turno_2
                                                End If
                                            End If
                                        End If

                                        rs_matriz.Close()
                                        rs_matriz = Nothing
                                        fuera_apert = True
                                        GoTo fin_rot
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If
                        End If
                    End If
                    ' A time inside today's shift 1 is inside hours, so shift 2 is not evaluated.
                    If dentro1 Then
                        ' The False returned on this path is the initial value set at the top;
                        ' dentro1 is only consulted here, right after the shift 1 blocks.
                        rs_matriz.Close()
                        rs_matriz = Nothing
                        GoTo fin_rot
                    End If
' This label is reached in several ways: by the GoTo from shift 1, after a shift 1 error is caught
' and logged, and when activo1 is not True. In those cases shift 2 is evaluated whenever activo2
' is True.
turno_2:
                    ' With activo2 null or not True, control reaches the cleanup below and the
                    ' function returns False.
                    If IsDBNull(rs_matriz.Fields("activo2").Value) = False Then
                        ' A Boolean field gives "True" from ToString in any culture, while a
                        ' numeric 1 gives "1" and leaves shift 2 off.
                        If rs_matriz.Fields("activo2").Value.ToString = "True" Then

                            ' day_id is unchanged, so after a hand-over this runs the block for
                            ' the same weekday whose shift 1 test failed.
                            If day_id = 1 Then 'lunes
                                Try
                                    ' new_ap_s and new_ci_s are not reset here. If ap2 or ci2 is
                                    ' null or midnight, the shift 1 value stays in force. For
                                    ' example, with ci2 unset after a 08:00–13:00 shift 1, the
                                    ' closing stays 13:00, so 16:00 counts as outside.
                                    If IsDBNull(rs_matriz.Fields("lun_ap2").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("lun_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' A set lun_ap2 replaces the shift 1 opening still
                                            ' held in new_ap_s. When lun_ap2 is null or midnight,
                                            ' that carried value is left in place, but the test
                                            ' below returns True through its first clauses
                                            ' regardless of it.
                                            new_ap_s = Format(DateTime.Parse(rs_matriz.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If


                                    ' This is the same allowance field used for shift 1, applied
                                    ' here to lun_ap2.
                                    If IsDBNull(rs_matriz.Fields("ret_ing_lun").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("ret_ing_lun").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' When this section is reached because activo1 is not
                                            ' True, ret_ing_lun still applies here, so a day with
                                            ' only shift 2 enabled gets the allowance as well.
                                            new_ap_s = Format(DateTime.Parse(Module1.RestarHoras(rs_matriz.Fields("lun_ap2").Value.ToString, rs_matriz.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_matriz.Fields("lun_ci2").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("lun_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' When activo1 is not True, nothing has set new_ci_s
                                            ' before this point. With lun_ci2 also unset, the
                                            ' closing stays 00:00:00 and every time after midnight
                                            ' returns True.
                                            new_ci_s = Format(DateTime.Parse(rs_matriz.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                        End If

                                    End If

                                    ' Shift 2 has no further fallback, so any failure of this test
                                    ' returns True. With 15:00–19:00, 14:00 gives True because
                                    ' 15:00 > 14:00, and 16:00 passes and ends with False.
                                    If IsDBNull(rs_matriz.Fields("lun_ap2").Value) = True OrElse Format(DateTime.Parse(rs_matriz.Fields("lun_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or (new_ap_s > hora_server) Or (new_ci_s < hora_server) Then

                                        ' Close before jumping, because fin_rot skips the cleanup
                                        ' after the Try.
                                        rs_matriz.Close()
                                        rs_matriz = Nothing
                                        fuera_apert = True
                                        GoTo fin_rot
                                    End If
                                Catch ex As Exception
                                    ' A shift 2 error is logged and the function ends with False.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If

                            ' Same steps as Monday shift 2, using mar_ap2, mar_ci2 and
                            ' ret_ing_mar.
                            If day_id = 2 Then 'martes
                                Try
                                    If IsDBNull(rs_matriz.Fields("mar_ap2").Value) = False Then

                                        If Format(DateTime.Parse(rs_matriz.Fields("mar_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(rs_matriz.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_matriz.Fields("ret_ing_mar").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("ret_ing_mar").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(Module1.RestarHoras(rs_matriz.Fields("mar_ap2").Value.ToString, rs_matriz.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If


                                    If IsDBNull(rs_matriz.Fields("mar_ci2").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("mar_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ci_s = Format(DateTime.Parse(rs_matriz.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                        End If

                                    End If

                                    If IsDBNull(rs_matriz.Fields("mar_ap2").Value) = True OrElse Format(DateTime.Parse(rs_matriz.Fields("mar_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or (new_ap_s > hora_server) Or (new_ci_s < hora_server) Then

                                        rs_matriz.Close()
                                        rs_matriz = Nothing
                                        fuera_apert = True
                                        GoTo fin_rot
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If

                            ' Same steps as Monday shift 2, using mie_ap2, mie_ci2 and
                            ' ret_ing_mie.
                            If day_id = 3 Then 'miercoles
                                Try
                                    If IsDBNull(rs_matriz.Fields("mie_ap2").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("mie_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(rs_matriz.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If


                                    If IsDBNull(rs_matriz.Fields("ret_ing_mie").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("ret_ing_mie").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(Module1.RestarHoras(rs_matriz.Fields("mie_ap2").Value.ToString, rs_matriz.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If


                                    If IsDBNull(rs_matriz.Fields("mie_ci2").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("mie_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ci_s = Format(DateTime.Parse(rs_matriz.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                        End If

                                    End If

                                    If IsDBNull(rs_matriz.Fields("mie_ap2").Value) = True OrElse Format(DateTime.Parse(rs_matriz.Fields("mie_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or (new_ap_s > hora_server) Or (new_ci_s < hora_server) Then

                                        rs_matriz.Close()
                                        rs_matriz = Nothing
                                        fuera_apert = True
                                        GoTo fin_rot
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If

                            ' Same steps as Monday shift 2, using jue_ap2, jue_ci2 and
                            ' ret_ing_jue.
                            If day_id = 4 Then 'jueves
                                Try
                                    If IsDBNull(rs_matriz.Fields("jue_ap2").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("jue_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(rs_matriz.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_matriz.Fields("ret_ing_jue").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("ret_ing_jue").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(Module1.RestarHoras(rs_matriz.Fields("jue_ap2").Value.ToString, rs_matriz.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_matriz.Fields("jue_ci2").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("jue_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ci_s = Format(DateTime.Parse(rs_matriz.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                        End If

                                    End If

                                    If IsDBNull(rs_matriz.Fields("jue_ap2").Value) = True OrElse Format(DateTime.Parse(rs_matriz.Fields("jue_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or (new_ap_s > hora_server) Or (new_ci_s < hora_server) Then

                                        rs_matriz.Close()
                                        rs_matriz = Nothing
                                        fuera_apert = True
                                        GoTo fin_rot
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If

                            ' Same steps as Monday shift 2, using vie_ap2, vie_ci2 and
                            ' ret_ing_vie.
                            If day_id = 5 Then 'viernes
                                Try
                                    If IsDBNull(rs_matriz.Fields("vie_ap2").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("vie_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(rs_matriz.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_matriz.Fields("ret_ing_vie").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("ret_ing_vie").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(Module1.RestarHoras(rs_matriz.Fields("vie_ap2").Value.ToString, rs_matriz.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_matriz.Fields("vie_ci2").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("vie_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ci_s = Format(DateTime.Parse(rs_matriz.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_matriz.Fields("vie_ap2").Value) = True OrElse Format(DateTime.Parse(rs_matriz.Fields("vie_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or (new_ap_s > hora_server) Or (new_ci_s < hora_server) Then

                                        rs_matriz.Close()
                                        rs_matriz = Nothing
                                        fuera_apert = True
                                        GoTo fin_rot
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If

                            ' Same steps as Monday shift 2, using sab_ap2, sab_ci2 and
                            ' ret_ing_sab.
                            If day_id = 6 Then 'sabado
                                Try
                                    If IsDBNull(rs_matriz.Fields("sab_ap2").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("sab_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(rs_matriz.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_matriz.Fields("ret_ing_sab").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("ret_ing_sab").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(Module1.RestarHoras(rs_matriz.Fields("sab_ap2").Value.ToString, rs_matriz.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_matriz.Fields("sab_ci2").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("sab_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ci_s = Format(DateTime.Parse(rs_matriz.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_matriz.Fields("sab_ap2").Value) = True OrElse Format(DateTime.Parse(rs_matriz.Fields("sab_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or (new_ap_s > hora_server) Or (new_ci_s < hora_server) Then

                                        rs_matriz.Close()
                                        rs_matriz = Nothing
                                        fuera_apert = True
                                        GoTo fin_rot
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If

                            ' Same steps as Monday shift 2, using dom_ap2, dom_ci2 and
                            ' ret_ing_dom.
                            If day_id = 7 Then 'domingo
                                Try
                                    If IsDBNull(rs_matriz.Fields("dom_ap2").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("dom_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(rs_matriz.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If


                                    If IsDBNull(rs_matriz.Fields("ret_ing_dom").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("ret_ing_dom").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ap_s = Format(DateTime.Parse(Module1.RestarHoras(rs_matriz.Fields("dom_ap2").Value.ToString, rs_matriz.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_matriz.Fields("dom_ci2").Value) = False Then
                                        If Format(DateTime.Parse(rs_matriz.Fields("dom_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            new_ci_s = Format(DateTime.Parse(rs_matriz.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' This is the last check; when it passes, control leaves both
                                    ' If blocks and the inner Try and reaches the cleanup below,
                                    ' which returns False.
                                    If IsDBNull(rs_matriz.Fields("dom_ap2").Value) = True OrElse Format(DateTime.Parse(rs_matriz.Fields("dom_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or (new_ap_s > hora_server) Or (new_ci_s < hora_server) Then

                                        rs_matriz.Close()
                                        rs_matriz = Nothing
                                        fuera_apert = True
                                        GoTo fin_rot
                                    End If
                                Catch ex As Exception
                                    Err.Clear()

                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If
                        End If
                    End If

                Catch ex As Exception
                    ' This catches errors outside the per-day Try blocks, such as reading activo1
                    ' or activo2. These go to the event log, not errors_log, and the result is
                    ' False.
                    Err.Clear()
                    ' The entry holds only the exception message, with no account, partition or
                    ' day, unlike the errors_log calls in the day blocks.
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " & ex.Message)
                End Try
            End If

            ' State above 0 means the recordset is still open. It is closed here only on the False
            ' paths.
            If Not (rs_matriz Is Nothing) Then
                If rs_matriz.State > 0 Then rs_matriz.Close()
                rs_matriz = Nothing
            End If
            ' Every path that reaches this line returns False.
            fuera_apert = False
        Catch ex As Exception
            ' Errors from opening the query or the time setup end here. The recordset is closed if
            ' it was opened, and the result is False.
            If Not (rs_matriz Is Nothing) Then
                If rs_matriz.State > 0 Then rs_matriz.Close()
                rs_matriz = Nothing
            End If
            ' The context names only the function, so the account and partition behind a failure
            ' of the query or the time setup are not recorded.
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - fuera_apert")
            Err.Clear()
            fuera_apert = False
        End Try
' The True paths, and a time inside shift 1, jump here, and they skip the cleanup at the bottom
' of the Try. That is why each one closes the recordset before jumping. Any new early exit must do
' the same.
fin_rot:
    End Function
End Module
