Partial Module Module2

    ''' <summary>
    ''' fuera_apert decides whether the current local time is outside the opening hours stored for
    ''' one account (cuenta_m0) and partition (num_part_m0). True means outside; False means inside,
    ''' or that no decision could be reached. It reads one horario row and picks the columns for
    ''' today's weekday. It checks shift 1 when activo1 is on and shift 2, at the SALTAR2 label,
    ''' when activo2 is on. Every exception is caught and logged, so callers only ever receive a
    ''' Boolean.
    ''' </summary>
    Private Function fuera_apert(cuenta_m0 As String, num_part_m0 As String) As Boolean

        ' This is declared outside the outer Try so the outer Catch can still close it. It is
        ' still Nothing if the failure happens before the recordset is created.
        Dim rs_horario As ADODB.Recordset

        Try
            ' Every path that does not explicitly set True and exit ends as False. That includes
            ' running off the end, having no schedule row, and every logged error.
            fuera_apert = False

            ' With FirstDayOfWeek.Monday, Weekday returns 1 for Monday through 7 for Sunday. The
            ' day blocks below test exactly that numbering, so changing the first-day argument
            ' would send every day to the wrong columns.
            Dim number_day As Integer = Weekday(Now, FirstDayOfWeek.Monday)
            Dim timeLocal As Date
            Dim timeUTC As Date = Now.ToUniversalTime
            ' The value is formatted to "HH:mm:ss" and then assigned back to a Date, which drops
            ' the calendar date and keeps only the time of day. The schedule values below are
            ' reduced the same way, so every comparison is time of day against time of day. For
            ' example, 19:30:05 today becomes a bare 19:30:05, which compares directly with a
            ' closing of 18:00:00.
            timeLocal = Format(timeUTC.ToLocalTime, "HH:mm:ss")

            ' A fresh recordset is created on each call. Every exit path closes it and sets it to
            ' Nothing.
            rs_horario = New ADODB.RecordsetClass
            ' Replace doubles each apostrophe in the account and partition values so they stay
            ' inside their quoted SQL literals. The row must match both cuenta_mst and num_part.
            ' Only the first returned row is ever read, because the code never moves the cursor.
            rs_horario.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m0, "'", "''") & "' and num_part = '" & Replace(num_part_m0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' If no schedule row exists for the pair, all checks are skipped and the function
            ' falls through to cleanup and returns False.
            If Not rs_horario.EOF Then
                'Horario NO NORMALIZADO. VERIFICA CADA INGRESO TOMANDO EN CUENTA LOS MISMOS CAMPOS DE HORA INICIO Y CIERRE Y VERIFICANDO POSTERIORMENTE CON LOS DOMINGOS, LUNES, ETC. 
                Try
                    ' These two variables hold the opening and closing being tested; as a Date,
                    ' Nothing is midnight on the minimum date. Both shift sections share them and
                    ' they are never reset in between. So a shift-2 column that is null or at
                    ' midnight leaves the shift-1 value in place.
                    Dim horafinal_HInG As Date = Nothing
                    Dim horainicio_HInG As Date = Nothing
                    Dim turno1_dentro As Boolean = False

                    ' activo1 gates the shift-1 checks. It is compared through its text, so only a
                    ' value whose ToString is exactly "True" enables them. Otherwise control goes
                    ' straight on to the SALTAR2 section.
                    If Not IsDBNull(rs_horario.Fields("activo1").Value) Then
                        If rs_horario.Fields("activo1").Value.ToString = "True" Then
                            ' Monday's shift-1 steps are repeated for every weekday with that
                            ' day's columns. First load the opening, then optionally replace it
                            ' with the early-entry time, then load the closing, then decide.
                            If number_day = 1 Then 'Lunes
                                Try
                                    ' A stored value of midnight counts as "not set" and leaves
                                    ' horainicio_HInG unchanged. Both sides are reformatted to
                                    ' "HH:mm:ss" text, so any date part of the stored value is
                                    ' ignored.
                                    If Not IsDBNull(rs_horario.Fields("lun_ap1").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("lun_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(rs_horario.Fields("lun_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' When ret_ing_lun holds a non-midnight value, the time
                                    ' RestarHoras computes from lun_ap1 and ret_ing_lun overwrites
                                    ' the plain opening loaded just above. This step must
                                    ' therefore stay after that load. The result goes through
                                    ' DateTime.Parse, so RestarHoras has to return text that
                                    ' parses as a time.
                                    If Not IsDBNull(rs_horario.Fields("ret_ing_lun").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ing_lun").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(RestarHoras(rs_horario.Fields("lun_ap1").Value.ToString(), rs_horario.Fields("ret_ing_lun").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If

                                    ' The closing comes from lun_ci1, and a midnight value is
                                    ' again treated as unset. If it is unset, horafinal_HInG keeps
                                    ' its midnight default, and every later time of day then
                                    ' compares as being past closing.
                                    If Not IsDBNull(rs_horario.Fields("lun_ci1").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("lun_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horafinal_HInG = Format(DateTime.Parse(rs_horario.Fields("lun_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If


                                    ' The time is out of hours if the opening text is midnight, if
                                    ' now is before the possibly adjusted opening, or if now is
                                    ' after the closing. Worked case with opening 08:00:00 and
                                    ' closing 18:00:00: at 07:15:00 the before-opening test is
                                    ' true, and at 12:00:00 every comparison is false. When every
                                    ' part is false, this block neither returns nor jumps; it
                                    ' records that now lies inside shift 1, so the function
                                    ' returns False after the day tests.
                                    If IsDBNull(rs_horario.Fields("lun_ap1").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("lun_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horainicio_HInG > timeLocal Or horafinal_HInG < timeLocal Then

                                        ' A second shift can change the outcome, but only after
                                        ' shift 1 has closed. Worked case with shift 1 at
                                        ' 08:00–13:00: at 15:00, 13:00 < 15:00 and activo2 is
                                        ' "True", so control jumps to check shift 2. At 07:00
                                        ' there is no jump, and True is returned even though shift
                                        ' 2 is enabled.
                                        If Not IsDBNull(rs_horario.Fields("activo2").Value) Then
                                            If rs_horario.Fields("activo2").Value.ToString = "True" Then
                                                If horafinal_HInG < timeLocal Then
                                                    GoTo SALTAR2
                                                End If
                                            End If
                                        End If

                                        ' The recordset is closed and released here because Exit
                                        ' Function skips the cleanup at the end of the outer Try.
                                        rs_horario.Close()
                                        rs_horario = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    turno1_dentro = True

                                Catch ex As Exception
                                    ' The exception goes to errors_log, tagged with the shift, the
                                    ' weekday number and the account and partition. Execution then
                                    ' continues with the remaining day tests and reaches SALTAR2,
                                    ' so a failed shift-1 check does not prevent the shift-2
                                    ' check.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If

                            ' Tuesday reads mar_ap1, ret_ing_mar and mar_ci1. Each day is a
                            ' separate If rather than ElseIf, but number_day holds one value, so
                            ' exactly one day block runs per shift section.
                            If number_day = 2 Then 'MARTES
                                Try

                                    If Not IsDBNull(rs_horario.Fields("mar_ap1").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("mar_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(rs_horario.Fields("mar_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' The allowance column belongs to the weekday, not to the
                                    ' shift. ret_ing_mar is read here against mar_ap1 and again in
                                    ' Tuesday's shift-2 block against mar_ap2, so one value shifts
                                    ' both openings.
                                    If Not IsDBNull(rs_horario.Fields("ret_ing_mar").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ing_mar").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(RestarHoras(rs_horario.Fields("mar_ap1").Value.ToString(), rs_horario.Fields("ret_ing_mar").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("mar_ci1").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("mar_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horafinal_HInG = Format(DateTime.Parse(rs_horario.Fields("mar_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Boundary behaviour: an exact match is inside hours, because
                                    ' the tests are strict > and <. With closing 18:00:00, a time
                                    ' of 18:00:00 passes and 18:00:01 is out.
                                    If IsDBNull(rs_horario.Fields("mar_ap1").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("mar_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horainicio_HInG > timeLocal Or horafinal_HInG < timeLocal Then

                                        If Not IsDBNull(rs_horario.Fields("activo2").Value) Then
                                            If rs_horario.Fields("activo2").Value.ToString = "True" Then
                                                ' The past-closing test is repeated here because the
                                                ' outer condition may have been true for another
                                                ' reason. Only being past closing earns the jump;
                                                ' being before opening or having a midnight opening
                                                ' does not.
                                                If horafinal_HInG < timeLocal Then
                                                    GoTo SALTAR2
                                                End If
                                            End If
                                        End If

                                        ' This is the same early-return cleanup, so the recordset
                                        ' is not left open.
                                        rs_horario.Close()
                                        rs_horario = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    turno1_dentro = True

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If

                            ' Wednesday uses the mie_ columns. As on other days, the three loads
                            ' may each leave the variables untouched, so the decision works with
                            ' whatever the earlier steps left behind.
                            If number_day = 3 Then 'MIERCOLES
                                Try
                                    If Not IsDBNull(rs_horario.Fields("mie_ap1").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("mie_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(rs_horario.Fields("mie_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' If mie_ap1 is midnight while ret_ing_mie is set, the
                                    ' adjusted time is still computed and stored. The decision
                                    ' below still treats the day as having no opening, because it
                                    ' tests mie_ap1 itself rather than the adjusted value.
                                    If Not IsDBNull(rs_horario.Fields("ret_ing_mie").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ing_mie").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(RestarHoras(rs_horario.Fields("mie_ap1").Value.ToString(), rs_horario.Fields("ret_ing_mie").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("mie_ci1").Value) Then
                                        If rs_horario.Fields("mie_ci1").Value.ToString <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horafinal_HInG = Format(DateTime.Parse(rs_horario.Fields("mie_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' The midnight test reads the raw mie_ap1 column, while the
                                    ' before-opening test uses the adjusted horainicio_HInG. A
                                    ' changed allowance therefore moves the opening threshold but
                                    ' never decides on its own whether the day has an opening at
                                    ' all.
                                    If IsDBNull(rs_horario.Fields("mie_ap1").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("mie_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horainicio_HInG > timeLocal Or horafinal_HInG < timeLocal Then

                                        If Not IsDBNull(rs_horario.Fields("activo2").Value) Then
                                            If rs_horario.Fields("activo2").Value.ToString = "True" Then
                                                ' Example with shift 1 at 09:00–14:00 and activo2
                                                ' "True": at 14:30 control jumps to the shift-2
                                                ' checks, and at 08:30 it returns True here.
                                                If horafinal_HInG < timeLocal Then
                                                    GoTo SALTAR2
                                                End If
                                            End If
                                        End If

                                        ' The recordset is released before reporting out of hours.
                                        rs_horario.Close()
                                        rs_horario = Nothing
                                        fuera_apert = True
                                        Exit Function

                                    End If
                                    turno1_dentro = True

                                Catch ex As Exception
                                    ' The log tag carries "dia 3", matching Weekday's Monday-first
                                    ' number for Wednesday, so entries can be traced to this
                                    ' block.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If

                            ' Thursday reads the jue_ columns. Early-entry example: if RestarHoras
                            ' yields 08:45:00 from a jue_ap1 of 09:00:00, then 08:50:00 passes the
                            ' opening test and 08:40:00 fails it.
                            If number_day = 4 Then 'JUEVES
                                Try

                                    If Not IsDBNull(rs_horario.Fields("jue_ap1").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("jue_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(rs_horario.Fields("jue_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Any exception from parsing or from RestarHoras lands in this
                                    ' block's Catch. horainicio_HInG then keeps whatever it held
                                    ' before, and no Thursday decision is made for shift 1.
                                    If Not IsDBNull(rs_horario.Fields("ret_ing_jue").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ing_jue").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(RestarHoras(rs_horario.Fields("jue_ap1").Value.ToString(), rs_horario.Fields("ret_ing_jue").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("jue_ci1").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("jue_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horafinal_HInG = Format(DateTime.Parse(rs_horario.Fields("jue_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Every value compared here was built from "HH:mm:ss" text.
                                    ' Differences below one second are therefore already gone when
                                    ' the comparison runs.
                                    If IsDBNull(rs_horario.Fields("jue_ap1").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("jue_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horainicio_HInG > timeLocal Or horafinal_HInG < timeLocal Then

                                        If Not IsDBNull(rs_horario.Fields("activo2").Value) Then
                                            If rs_horario.Fields("activo2").Value.ToString = "True" Then
                                                ' Jumping out of the Try to a label outside it is
                                                ' allowed in Visual Basic. The Catch is not
                                                ' involved, and control resumes at SALTAR2.
                                                If horafinal_HInG < timeLocal Then
                                                    GoTo SALTAR2
                                                End If
                                            End If
                                        End If

                                        ' Exit Function here returns True to the caller.
                                        rs_horario.Close()
                                        rs_horario = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    turno1_dentro = True

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If

                            ' Friday reads the vie_ columns with ret_ing_vie as the allowance.
                            If number_day = 5 Then 'VIERNES
                                Try
                                    If Not IsDBNull(rs_horario.Fields("vie_ap1").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("vie_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(rs_horario.Fields("vie_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("ret_ing_vie").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ing_vie").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(RestarHoras(rs_horario.Fields("vie_ap1").Value.ToString(), rs_horario.Fields("ret_ing_vie").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If

                                    ' If vie_ci1 is null, horafinal_HInG keeps its midnight
                                    ' default. The next condition then sees any time after
                                    ' midnight as past closing.
                                    If Not IsDBNull(rs_horario.Fields("vie_ci1").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("vie_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horafinal_HInG = Format(DateTime.Parse(rs_horario.Fields("vie_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Worked case with opening 07:00:00 and closing 15:00:00, now
                                    ' 16:10:00: the closing part is true. That alone causes either
                                    ' the jump to shift 2 or a True result.
                                    If IsDBNull(rs_horario.Fields("vie_ap1").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("vie_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horainicio_HInG > timeLocal Or horafinal_HInG < timeLocal Then

                                        If Not IsDBNull(rs_horario.Fields("activo2").Value) Then
                                            If rs_horario.Fields("activo2").Value.ToString = "True" Then
                                                If horafinal_HInG < timeLocal Then
                                                    GoTo SALTAR2
                                                End If
                                            End If
                                        End If

                                        rs_horario.Close()
                                        rs_horario = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    turno1_dentro = True

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If

                            ' Saturday is number_day 6 and reads the sab_ columns.
                            If number_day = 6 Then 'SABADO
                                Try

                                    If Not IsDBNull(rs_horario.Fields("sab_ap1").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("sab_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(rs_horario.Fields("sab_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("ret_ing_sab").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ing_sab").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(RestarHoras(rs_horario.Fields("sab_ap1").Value.ToString(), rs_horario.Fields("ret_ing_sab").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("sab_ci1").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("sab_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horafinal_HInG = Format(DateTime.Parse(rs_horario.Fields("sab_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Example with sab_ap1 at midnight: the day counts as having
                                    ' no shift-1 opening, and the time is out of hours at any
                                    ' hour. Shift 2 is consulted only when the past-closing test
                                    ' is also true.
                                    If IsDBNull(rs_horario.Fields("sab_ap1").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("sab_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horainicio_HInG > timeLocal Or horafinal_HInG < timeLocal Then

                                        If Not IsDBNull(rs_horario.Fields("activo2").Value) Then
                                            If rs_horario.Fields("activo2").Value.ToString = "True" Then
                                                If horafinal_HInG < timeLocal Then
                                                    GoTo SALTAR2
                                                End If
                                            End If
                                        End If

                                        rs_horario.Close()
                                        rs_horario = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    turno1_dentro = True

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If

                            ' Sunday is number_day 7 because of the Monday-first numbering chosen
                            ' when number_day was computed.
                            If number_day = 7 Then 'DOMINGO
                                Try
                                    If Not IsDBNull(rs_horario.Fields("dom_ap1").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("dom_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(rs_horario.Fields("dom_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("ret_ing_dom").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ing_dom").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(RestarHoras(rs_horario.Fields("dom_ap1").Value.ToString(), rs_horario.Fields("ret_ing_dom").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("dom_ci1").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("dom_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horafinal_HInG = Format(DateTime.Parse(rs_horario.Fields("dom_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Worked case with dom_ap1 at 10:00:00, dom_ci1 at 14:00:00,
                                    ' now 09:59:59: the before-opening test is true and there is
                                    ' no jump to shift 2, so the function reports out of hours.
                                    If IsDBNull(rs_horario.Fields("dom_ap1").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("dom_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horainicio_HInG > timeLocal Or horafinal_HInG < timeLocal Then

                                        If Not IsDBNull(rs_horario.Fields("activo2").Value) Then
                                            If rs_horario.Fields("activo2").Value.ToString = "True" Then
                                                If horafinal_HInG < timeLocal Then
                                                    GoTo SALTAR2
                                                End If
                                            End If
                                        End If

                                        rs_horario.Close()
                                        rs_horario = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    turno1_dentro = True

                                Catch ex As Exception
                                    Err.Clear()
                                    ' This is the last shift-1 handler. After it, control falls
                                    ' out of both activo1 Ifs to SALTAR2.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If

                            If turno1_dentro Then
                                rs_horario.Close()
                                rs_horario = Nothing
                                fuera_apert = False
                                Exit Function
                            End If
                        End If
                    End If
' SALTAR2 is reached in three ways: by the jump once shift 1 has closed, by falling through when
' a shift-1 check logged an error, and directly when activo1 is off or null. In each case horainicio_HInG
' and horafinal_HInG still hold whatever shift 1 left in them.
SALTAR2:
                    ' activo2 gates the shift-2 checks. If it is null or its text is not "True",
                    ' control moves to cleanup and the function returns False.
                    If Not IsDBNull(rs_horario.Fields("activo2").Value) Then
                        If rs_horario.Fields("activo2").Value.ToString = "True" Then

                            ' Monday's second shift reads lun_ap2 and lun_ci2, and applies the
                            ' same ret_ing_lun allowance used for the first shift.
                            If number_day = 1 Then 'Lunes

                                Try
                                    If Not IsDBNull(rs_horario.Fields("lun_ap2").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("lun_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(rs_horario.Fields("lun_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("ret_ing_lun").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ing_lun").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The early-entry time is computed from lun_ap2 here,
                                            ' so the same day allowance moves the second opening
                                            ' as well.
                                            horainicio_HInG = Format(DateTime.Parse(RestarHoras(rs_horario.Fields("lun_ap2").Value.ToString(), rs_horario.Fields("ret_ing_lun").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If

                                    ' If lun_ci2 is null or midnight, the closing stays at shift
                                    ' 1's value, or at midnight when shift 1 was not evaluated.
                                    If Not IsDBNull(rs_horario.Fields("lun_ci2").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("lun_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horafinal_HInG = Format(DateTime.Parse(rs_horario.Fields("lun_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Shift 2 has no further fallback. Any out-of-range result
                                    ' returns True at once. Worked case with shift 2 at
                                    ' 16:00–20:00: at 21:00, 20:00 < 21:00 gives True; at 17:00
                                    ' every part is false, and the function ends with False.
                                    If IsDBNull(rs_horario.Fields("lun_ap2").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("lun_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horainicio_HInG > timeLocal Or horafinal_HInG < timeLocal Then
                                        rs_horario.Close()
                                        rs_horario = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    ' The logged error ends this block without a result. The
                                    ' function then proceeds to cleanup and returns False.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If

                            ' Tuesday's second shift reads mar_ap2, ret_ing_mar and mar_ci2.
                            If number_day = 2 Then 'MARTES
                                Try
                                    If Not IsDBNull(rs_horario.Fields("mar_ap2").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("mar_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(rs_horario.Fields("mar_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("ret_ing_mar").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ing_mar").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(RestarHoras(rs_horario.Fields("mar_ap2").Value.ToString(), rs_horario.Fields("ret_ing_mar").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("mar_ci2").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("mar_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horafinal_HInG = Format(DateTime.Parse(rs_horario.Fields("mar_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Carry-over example: shift 1 closes at 13:00 and mar_ci2 is
                                    ' null, while mar_ap2 is 15:00. At 16:00 horafinal_HInG is
                                    ' still 13:00, so 13:00 < 16:00 makes this return True.
                                    If IsDBNull(rs_horario.Fields("mar_ap2").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("mar_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horainicio_HInG > timeLocal Or horafinal_HInG < timeLocal Then
                                        rs_horario.Close()
                                        rs_horario = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If

                            ' Wednesday's second shift reads the mie_ columns with suffix 2.
                            If number_day = 3 Then 'MIERCOLES
                                Try

                                    If Not IsDBNull(rs_horario.Fields("mie_ap2").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("mie_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(rs_horario.Fields("mie_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("ret_ing_mie").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ing_mie").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(RestarHoras(rs_horario.Fields("mie_ap2").Value.ToString(), rs_horario.Fields("ret_ing_mie").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("mie_ci2").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("mie_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horafinal_HInG = Format(DateTime.Parse(rs_horario.Fields("mie_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' As in shift 1, a midnight opening is judged on the raw
                                    ' mie_ap2 column, while the before-opening test uses the
                                    ' adjusted value.
                                    If IsDBNull(rs_horario.Fields("mie_ap2").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("mie_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horainicio_HInG > timeLocal Or horafinal_HInG < timeLocal Then
                                        rs_horario.Close()
                                        rs_horario = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If

                            ' Thursday's second shift reads the jue_ columns with suffix 2.
                            If number_day = 4 Then 'JUEVES
                                Try

                                    If Not IsDBNull(rs_horario.Fields("jue_ap2").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("jue_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(rs_horario.Fields("jue_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("ret_ing_jue").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ing_jue").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(RestarHoras(rs_horario.Fields("jue_ap2").Value.ToString(), rs_horario.Fields("ret_ing_jue").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("jue_ci2").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("jue_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horafinal_HInG = Format(DateTime.Parse(rs_horario.Fields("jue_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Boundary example with jue_ap2 at 15:00:00: a time of
                                    ' 15:00:00 is inside hours, while 14:59:59 returns True.
                                    If IsDBNull(rs_horario.Fields("jue_ap2").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("jue_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horainicio_HInG > timeLocal Or horafinal_HInG < timeLocal Then
                                        rs_horario.Close()
                                        rs_horario = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If

                            ' Friday's second shift reads the vie_ columns with suffix 2.
                            If number_day = 5 Then 'VIERNES
                                Try
                                    If Not IsDBNull(rs_horario.Fields("vie_ap2").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("vie_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(rs_horario.Fields("vie_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("ret_ing_vie").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ing_vie").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(RestarHoras(rs_horario.Fields("vie_ap2").Value.ToString(), rs_horario.Fields("ret_ing_vie").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("vie_ci2").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("vie_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horafinal_HInG = Format(DateTime.Parse(rs_horario.Fields("vie_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Example with vie_ap2 18:00:00 and vie_ci2 23:00:00: at
                                    ' 23:30:00 the past-closing test is true, and the function
                                    ' returns True.
                                    If IsDBNull(rs_horario.Fields("vie_ap2").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("vie_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horainicio_HInG > timeLocal Or horafinal_HInG < timeLocal Then
                                        rs_horario.Close()
                                        rs_horario = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If

                            ' Saturday's second shift reads the sab_ columns with suffix 2.
                            If number_day = 6 Then 'SABADO
                                Try

                                    If Not IsDBNull(rs_horario.Fields("sab_ap2").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("sab_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(rs_horario.Fields("sab_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("ret_ing_sab").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ing_sab").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(RestarHoras(rs_horario.Fields("sab_ap2").Value.ToString(), rs_horario.Fields("ret_ing_sab").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("sab_ci2").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("sab_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horafinal_HInG = Format(DateTime.Parse(rs_horario.Fields("sab_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    ' The decision has the same shape as Saturday's shift-1 test,
                                    ' without the jump, because no third shift follows.
                                    If IsDBNull(rs_horario.Fields("sab_ap2").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("sab_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horainicio_HInG > timeLocal Or horafinal_HInG < timeLocal Then
                                        rs_horario.Close()
                                        rs_horario = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If

                            ' Sunday's second shift reads the dom_ columns with suffix 2. This is
                            ' the last schedule check before cleanup.
                            If number_day = 7 Then 'DOMINGO
                                Try
                                    If Not IsDBNull(rs_horario.Fields("dom_ap2").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("dom_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(rs_horario.Fields("dom_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("ret_ing_dom").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("ret_ing_dom").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horainicio_HInG = Format(DateTime.Parse(RestarHoras(rs_horario.Fields("dom_ap2").Value.ToString(), rs_horario.Fields("ret_ing_dom").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs_horario.Fields("dom_ci2").Value) Then
                                        If Format(DateTime.Parse(rs_horario.Fields("dom_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horafinal_HInG = Format(DateTime.Parse(rs_horario.Fields("dom_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If

                                    If IsDBNull(rs_horario.Fields("dom_ap2").Value) OrElse Format(DateTime.Parse(rs_horario.Fields("dom_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horainicio_HInG > timeLocal Or horafinal_HInG < timeLocal Then
                                        rs_horario.Close()
                                        rs_horario = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    ' This is the final per-day handler. Like the others, it logs
                                    ' and then lets the function reach cleanup and return False.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.0 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m0 & " -  num_part: " & num_part_m0)
                                End Try
                            End If
                        End If
                    End If

                Catch ex As Exception
                    ' This handler catches failures outside the per-day Try blocks, such as
                    ' reading the activo1 or activo2 fields. It reports them to the service event
                    ' log through eventlog_control rather than errors_log, and execution then
                    ' continues to cleanup.
                    Err.Clear()
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " & ex.Message)
                End Try

            End If

            ' Cleanup for every path that did not return early. Close is called only while State
            ' is non-zero, because closing a recordset that is not open raises an error in ADO.
            If Not rs_horario Is Nothing Then
                If rs_horario.State > 0 Then
                    rs_horario.Close()
                End If

                rs_horario = Nothing
            End If

            ' Reaching this line means no check returned True, so the result is "inside opening
            ' hours".
            fuera_apert = False

        Catch ex As Exception
            ' The outer handler covers failures before or around the schedule checks, such as the
            ' query failing to open. It repeats the same guarded close so the recordset is not
            ' left open.
            If Not rs_horario Is Nothing Then
                If rs_horario.State > 0 Then
                    rs_horario.Close()
                End If

                rs_horario = Nothing
            End If

            ' The error goes to errors_log under the method's general tag. The function then
            ' returns False, so a failed lookup reads to the caller as "inside opening hours".
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - fuera_apert")
            Err.Clear()
            fuera_apert = False
        End Try

    End Function

End Module
