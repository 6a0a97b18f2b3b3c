Partial Module Module2_3
    ''' <summary>
    ''' Decides from the first row of the horario table for the given account and partition whether
    ''' the current local time is outside today's permitted opening window, returning True for
    ''' outside and False for inside, for no matching row and after any handled error. The first
    ''' shift is tested before the second, and the first test that finds the time outside returns
    ''' True at once. ap and cie are shared by both shifts and are not reset between them.
    ''' </summary>
    Private Function fuera_apert(ByVal cuenta_m3 As String, num_part_m3 As String) As Boolean
        ' The recordset is opened once and is closed and set to Nothing on every exit path: each
        ' early return, the normal end and the outer Catch.
        Dim rs As ADODB.Recordset

        Try
            ' Default result. Only an out-of-window test inside a day block sets True; every other
            ' path ends at the explicit False assignments further down.
            fuera_apert = False

            ' With Monday as the first day, Weekday gives Monday = 1 through Sunday = 7. On a
            ' Wednesday dia_num is 3, so only the dia_num = 3 blocks below run.
            Dim dia_num As Integer = Weekday(Now, FirstDayOfWeek.Monday)
            Dim hoy As Date
            Dim hoy1 As DateTime = Now
            ' Converting to UTC and then back to local time gives the local wall-clock time again,
            ' so hoy still reflects the machine's local clock.
            hoy1 = hoy1.ToUniversalTime()
            ' Assigning the "HH:mm:ss" text to a Date keeps only the time of day, on the same base
            ' date that ap and cie get from their own string assignments. Every comparison below
            ' is therefore a pure clock comparison, for example 14:05:30 against 08:00:00.
            hoy = Format(hoy1.ToLocalTime(), "HH:mm:ss")

            rs = New ADODB.Recordset
            ' Single quotes in both keys are doubled before they are embedded in the SQL text, so
            ' a key such as O'Neil stays inside its string literal. The query depends on the
            ' module-level connection dbs being open when the function is called.
            rs.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m3, "'", "''") & "' and num_part = '" & Replace(num_part_m3, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' No schedule row for the account and partition skips every check, and the function
            ' ends with False, meaning not outside the window.
            If Not rs.EOF Then

                ' Any exception that escapes the per-day Try blocks is written to the Windows
                ' event log by the Catch at the end of this block, rather than to errors_log. The
                ' function still returns False after that.
                Try

                    ' A New DateTime is midnight on the minimum date. While it stays unset, the
                    ' test cie < hoy is true at every moment after midnight, so a day with no
                    ' closing time counts as outside the window.
                    Dim ap As New DateTime
                    Dim cie As New DateTime
                    Dim dentro1 As Boolean = False

                    ' Each activo flag is compared against the text "True", so only a field whose
                    ' string form is exactly "True" enables that shift. A null flag, or any other
                    ' text, skips the whole shift block.
                    If Not IsDBNull(rs.Fields("activo1").Value) Then
                        If rs.Fields("activo1").Value.ToString = "True" Then

                            ' Monday, first shift. The other six day blocks repeat these steps
                            ' with their own field prefixes, and only the block whose number
                            ' equals dia_num runs.
                            If dia_num = 1 Then
                                Try
                                    ' A null or midnight opening field leaves ap unchanged. Both
                                    ' sides of the midnight test are reformatted as "HH:mm:ss", so
                                    ' a stored 00:00:00 with any date part matches and is treated
                                    ' as no opening time.
                                    If Not IsDBNull(rs.Fields("lun_ap1").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap = Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' When an early-entry margin is stored, ap is replaced by the
                                    ' value RestarHoras returns for the opening time and that
                                    ' margin, reformatted to "HH:mm:ss". This step does not depend
                                    ' on whether the previous step set ap.
                                    If Not IsDBNull(rs.Fields("ret_ing_lun").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap = Format(DateTime.Parse(RestarHoras(rs.Fields("lun_ap1").Value.ToString, rs.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The closing time is copied into cie only when it is present
                                    ' and not midnight. Otherwise cie keeps its earlier value.
                                    If Not IsDBNull(rs.Fields("lun_ci1").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("lun_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie = Format(DateTime.Parse(rs.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Outside means the opening is null or midnight, the adjusted
                                    ' opening is still ahead, or the closing has passed. With ap
                                    ' 08:00 and cie 18:00: at 07:30, ap > hoy is true; at 19:00,
                                    ' cie < hoy is true; at 12:00 neither holds, and the time is
                                    ' inside the first shift.
                                    If IsDBNull(rs.Fields("lun_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap > hoy Or cie < hoy Then
                                        ' Once the first shift has closed and a second shift is
                                        ' enabled, Exit Try leaves this day's block without
                                        ' deciding. The second-shift block further down then makes
                                        ' the decision. If the opening has not arrived yet, True
                                        ' is returned even when a second shift exists.
                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                If cie < hoy Then
                                                    Exit Try
                                                End If
                                            End If
                                        End If

                                        ' The recordset is released here because Exit Function
                                        ' skips the cleanup at the end of the method.
                                        rs.Close()
                                        rs = Nothing

                                        fuera_apert = True
                                        Exit Function

                                    End If
                                    dentro1 = True

                                Catch ex As Exception
                                    ' A failure in one day block is logged with the shift and day
                                    ' number plus the account and partition. Execution then
                                    ' continues, so the second-shift block can still run and the
                                    ' function can still end with False.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try

                            End If

                            ' Tuesday, first shift, using the mar_ fields and ret_ing_mar, with
                            ' the same sequence as Monday.
                            If dia_num = 2 Then
                                Try
                                    If Not IsDBNull(rs.Fields("mar_ap1").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap = Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The margin step runs after the plain opening assignment, so
                                    ' when both are set, the adjusted value is the one that is
                                    ' compared with hoy.
                                    If Not IsDBNull(rs.Fields("ret_ing_mar").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap = Format(DateTime.Parse(RestarHoras(rs.Fields("mar_ap1").Value.ToString, rs.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("mar_ci1").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("mar_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie = Format(DateTime.Parse(rs.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' When the Tuesday window has not opened, has closed, or has
                                    ' no opening time, the result is True unless the second-shift
                                    ' deferral below applies.
                                    If IsDBNull(rs.Fields("mar_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap > hoy Or cie < hoy Then

                                        ' This deferral only looks at the closing time. A time
                                        ' before the first opening still returns True.
                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                If cie < hoy Then
                                                    Exit Try
                                                End If
                                            End If
                                        End If

                                        rs.Close()
                                        rs = Nothing

                                        fuera_apert = True
                                        Exit Function

                                    End If
                                    dentro1 = True

                                Catch ex As Exception
                                    ' This Catch swallows the error for Tuesday only, after
                                    ' logging it. The remaining day checks and the second shift
                                    ' still run.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try

                            End If

                            ' Wednesday, first shift, using the mie_ fields and ret_ing_mie.
                            If dia_num = 3 Then
                                Try
                                    If Not IsDBNull(rs.Fields("mie_ap1").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap = Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_mie").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap = Format(DateTime.Parse(RestarHoras(rs.Fields("mie_ap1").Value.ToString, rs.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If


                                    ' cie receives the Wednesday closing time only when the field
                                    ' is present and its text does not match the midnight string.
                                    If Not IsDBNull(rs.Fields("mie_ci1").Value) Then
                                        If Not rs.Fields("mie_ci1").Value.ToString = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie = Format(DateTime.Parse(rs.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Same outside test as the other days: null or midnight
                                    ' opening, not yet open, or already closed.
                                    If IsDBNull(rs.Fields("mie_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap > hoy Or cie < hoy Then
                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                ' The deferral to the second shift applies only
                                                ' after the first closing time has passed.
                                                If cie < hoy Then
                                                    Exit Try
                                                End If
                                            End If
                                        End If

                                        rs.Close()
                                        rs = Nothing

                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True

                                Catch ex As Exception
                                    Err.Clear()
                                    ' The message tags the block as shift 1, day 3, which lets a
                                    ' log reader tell which day's fields failed to parse.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try

                            End If


                            ' Thursday, first shift, using the jue_ fields and ret_ing_jue.
                            If dia_num = 4 Then
                                Try
                                    If Not IsDBNull(rs.Fields("jue_ap1").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap = Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_jue").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap = Format(DateTime.Parse(RestarHoras(rs.Fields("jue_ap1").Value.ToString, rs.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    ' A midnight closing is treated as no closing, and cie keeps
                                    ' its initial minimum value. The outside test then reports
                                    ' outside for any time after midnight.
                                    If Not IsDBNull(rs.Fields("jue_ci1").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("jue_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie = Format(DateTime.Parse(rs.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Example for Thursday: with the adjusted opening at 09:45 and
                                    ' the closing at 13:00, a check at 13:10 makes cie < hoy true.
                                    If IsDBNull(rs.Fields("jue_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap > hoy Or cie < hoy Then

                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                ' Exit Try leaves this Try block only, not the
                                                ' enclosing ones. The remaining dia_num tests fail,
                                                ' and control reaches the second-shift block.
                                                If cie < hoy Then
                                                    Exit Try
                                                End If
                                            End If
                                        End If

                                        rs.Close()
                                        rs = Nothing

                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The logged text carries the account and partition so that a
                                    ' failing schedule row can be found.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try

                            End If

                            ' Friday, first shift, using the vie_ fields and ret_ing_vie.
                            If dia_num = 5 Then
                                Try
                                    If Not IsDBNull(rs.Fields("vie_ap1").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap = Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_vie").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The margin is applied to the raw Friday opening
                                            ' text, as on the other days, and the returned value
                                            ' is reparsed before it is stored in ap.
                                            ap = Format(DateTime.Parse(RestarHoras(rs.Fields("vie_ap1").Value.ToString, rs.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("vie_ci1").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("vie_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie = Format(DateTime.Parse(rs.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' When the Friday window test reports outside, the result
                                    ' becomes True unless the second-shift deferral applies.
                                    If IsDBNull(rs.Fields("vie_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap > hoy Or cie < hoy Then

                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                ' The deferral happens only when activo2 is exactly
                                                ' "True" and the first closing has passed.
                                                If cie < hoy Then
                                                    Exit Try
                                                End If
                                            End If
                                        End If

                                        rs.Close()
                                        rs = Nothing

                                        fuera_apert = True
                                        Exit Function

                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try
                            End If


                            ' Saturday, first shift, using the sab_ fields and ret_ing_sab.
                            If dia_num = 6 Then
                                Try
                                    If Not IsDBNull(rs.Fields("sab_ap1").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap = Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_sab").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' ap ends up holding whichever of the plain opening or
                                            ' the margin-adjusted opening was assigned last.
                                            ap = Format(DateTime.Parse(RestarHoras(rs.Fields("sab_ap1").Value.ToString, rs.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If


                                    If Not IsDBNull(rs.Fields("sab_ci1").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("sab_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie = Format(DateTime.Parse(rs.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Saturday outside test, identical in form to the weekday
                                    ' tests.
                                    If IsDBNull(rs.Fields("sab_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap > hoy Or cie < hoy Then

                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                ' The decision is deferred to the second shift once
                                                ' Saturday's first shift has closed.
                                                If cie < hoy Then
                                                    Exit Try
                                                End If
                                            End If
                                        End If

                                        rs.Close()
                                        rs = Nothing

                                        fuera_apert = True
                                        Exit Function

                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try
                            End If

                            ' Sunday, first shift, using the dom_ fields and ret_ing_dom. dia_num
                            ' is 7 on Sunday because the week was counted from Monday.
                            If dia_num = 7 Then
                                Try
                                    If Not IsDBNull(rs.Fields("dom_ap1").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap = Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_dom").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The Sunday margin adjustment follows the same
                                            ' pattern as the other days.
                                            ap = Format(DateTime.Parse(RestarHoras(rs.Fields("dom_ap1").Value.ToString, rs.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("dom_ci1").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("dom_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie = Format(DateTime.Parse(rs.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The Sunday outside test. True is returned here unless the
                                    ' shift-2 deferral below applies.
                                    If IsDBNull(rs.Fields("dom_ap1").Value) OrElse Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap > hoy Or cie < hoy Then

                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                ' Deferred to the second shift only after the first
                                                ' Sunday closing has passed.
                                                If cie < hoy Then
                                                    Exit Try
                                                End If
                                            End If
                                        End If

                                        rs.Close()
                                        rs = Nothing

                                        fuera_apert = True
                                        Exit Function

                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The logged tag uses the day number 7, matching dia_num for
                                    ' Sunday.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try
                            End If

                        End If
                    End If

                    ' A time inside today's first shift is inside hours; the second shift is not
                    ' consulted.
                    If dentro1 Then
                        rs.Close()
                        rs = Nothing
                        Exit Function
                    End If

                    ' Second shift. This block is reached whenever the first-shift block did not
                    ' return: shift 1 disabled, a deferral by Exit Try, or a logged error. ap and
                    ' cie still hold any first-shift values, so a null or midnight second-shift
                    ' field leaves the earlier value in place.
                    If Not IsDBNull(rs.Fields("activo2").Value) Then
                        If rs.Fields("activo2").Value.ToString = "True" Then

                            ' Monday, second shift. The steps are the same as for the first shift,
                            ' but with the *_ap2 and *_ci2 fields. The early-entry margin field is
                            ' shared by both shifts of a day.
                            If dia_num = 1 Then
                                Try
                                    If Not IsDBNull(rs.Fields("lun_ap2").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' This overwrites the ap value left by the first shift
                                            ' whenever the second opening is set.
                                            ap = Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_lun").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The shared Monday margin is applied to the second
                                            ' opening time.
                                            ap = Format(DateTime.Parse(RestarHoras(rs.Fields("lun_ap2").Value.ToString, rs.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If


                                    If Not IsDBNull(rs.Fields("lun_ci2").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("lun_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' cie becomes the second closing time, replacing the
                                            ' first shift's value when it is set.
                                            cie = Format(DateTime.Parse(rs.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' There is no further shift to defer to, so any outside result
                                    ' here returns True directly. Example: with the second shift
                                    ' from 15:00 to 20:00, a check at 14:00 makes ap > hoy true
                                    ' and returns True.
                                    If IsDBNull(rs.Fields("lun_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap > hoy Or cie < hoy Then

                                        ' The recordset is released before Exit Function, which
                                        ' bypasses the cleanup at the end of the method.
                                        rs.Close()
                                        rs = Nothing

                                        fuera_apert = True
                                        Exit Function

                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    ' The error is logged as shift 2, day 1. The function then
                                    ' falls through to the cleanup and returns False.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try

                            End If

                            ' Tuesday, second shift, using mar_ap2, mar_ci2 and the shared
                            ' ret_ing_mar.
                            If dia_num = 2 Then
                                Try
                                    If Not IsDBNull(rs.Fields("mar_ap2").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap = Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_mar").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The adjusted second opening for Tuesday, computed
                                            ' the same way as for the first shift.
                                            ap = Format(DateTime.Parse(RestarHoras(rs.Fields("mar_ap2").Value.ToString, rs.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If


                                    If Not IsDBNull(rs.Fields("mar_ci2").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("mar_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie = Format(DateTime.Parse(rs.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The Tuesday second-shift outside test returns True without
                                    ' checking any further shift.
                                    If IsDBNull(rs.Fields("mar_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap > hoy Or cie < hoy Then


                                        rs.Close()
                                        rs = Nothing

                                        fuera_apert = True
                                        Exit Function

                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try

                            End If

                            ' Wednesday, second shift, using mie_ap2, mie_ci2 and ret_ing_mie.
                            If dia_num = 3 Then
                                Try
                                    If Not IsDBNull(rs.Fields("mie_ap2").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap = Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_mie").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap = Format(DateTime.Parse(RestarHoras(rs.Fields("mie_ap2").Value.ToString, rs.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If


                                    If Not IsDBNull(rs.Fields("mie_ci2").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("mie_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' This replaces the first shift's closing time only
                                            ' when the second closing time is present and not
                                            ' midnight.
                                            cie = Format(DateTime.Parse(rs.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' With no second opening time stored, this test reports
                                    ' outside for the whole day.
                                    If IsDBNull(rs.Fields("mie_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap > hoy Or cie < hoy Then

                                        rs.Close()
                                        rs = Nothing

                                        fuera_apert = True
                                        Exit Function

                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try

                            End If


                            ' Thursday, second shift, using jue_ap2, jue_ci2 and ret_ing_jue.
                            If dia_num = 4 Then
                                Try
                                    If Not IsDBNull(rs.Fields("jue_ap2").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap = Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_jue").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The shared Thursday margin moves the second opening
                                            ' earlier by whatever RestarHoras returns.
                                            ap = Format(DateTime.Parse(RestarHoras(rs.Fields("jue_ap2").Value.ToString, rs.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If


                                    If Not IsDBNull(rs.Fields("jue_ci2").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("jue_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie = Format(DateTime.Parse(rs.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Thursday second-shift outside test. Inside the window,
                                    ' control falls through to the False result.
                                    If IsDBNull(rs.Fields("jue_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap > hoy Or cie < hoy Then

                                        rs.Close()
                                        rs = Nothing

                                        fuera_apert = True
                                        Exit Function

                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try


                            End If

                            ' Friday, second shift, using vie_ap2, vie_ci2 and ret_ing_vie.
                            If dia_num = 5 Then
                                Try
                                    If Not IsDBNull(rs.Fields("vie_ap2").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap = Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_vie").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap = Format(DateTime.Parse(RestarHoras(rs.Fields("vie_ap2").Value.ToString, rs.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("vie_ci2").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("vie_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Friday second closing time.
                                            cie = Format(DateTime.Parse(rs.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Friday second-shift outside test, with the same rule as the
                                    ' other days.
                                    If IsDBNull(rs.Fields("vie_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap > hoy Or cie < hoy Then

                                        rs.Close()
                                        rs = Nothing

                                        fuera_apert = True
                                        Exit Function

                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try
                            End If

                            ' Saturday, second shift, using sab_ap2, sab_ci2 and ret_ing_sab.
                            If dia_num = 6 Then
                                Try
                                    If Not IsDBNull(rs.Fields("sab_ap2").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap = Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_sab").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The margin adjustment for the second Saturday
                                            ' opening.
                                            ap = Format(DateTime.Parse(RestarHoras(rs.Fields("sab_ap2").Value.ToString, rs.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If


                                    If Not IsDBNull(rs.Fields("sab_ci2").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("sab_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie = Format(DateTime.Parse(rs.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Saturday second-shift outside test.
                                    If IsDBNull(rs.Fields("sab_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap > hoy Or cie < hoy Then

                                        rs.Close()
                                        rs = Nothing

                                        fuera_apert = True
                                        Exit Function

                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try

                            End If

                            ' Sunday, second shift, using dom_ap2, dom_ci2 and ret_ing_dom.
                            If dia_num = 7 Then
                                Try
                                    If Not IsDBNull(rs.Fields("dom_ap2").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap = Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("ret_ing_dom").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The shared Sunday margin applied to the second
                                            ' opening.
                                            ap = Format(DateTime.Parse(RestarHoras(rs.Fields("dom_ap2").Value.ToString, rs.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If


                                    If Not IsDBNull(rs.Fields("dom_ci2").Value) Then
                                        If Not Format(DateTime.Parse(rs.Fields("dom_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cie = Format(DateTime.Parse(rs.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Sunday second-shift outside test. This is the last point at
                                    ' which True can be returned.
                                    If IsDBNull(rs.Fields("dom_ap2").Value) OrElse Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or ap > hoy Or cie < hoy Then


                                        rs.Close()
                                        rs = Nothing

                                        fuera_apert = True
                                        Exit Function

                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try
                            End If
                        End If
                    End If

                Catch ex As Exception
                    ' Errors that escape the day blocks go to the Windows event log instead of
                    ' errors_log. The function then continues to the cleanup and returns False.
                    Err.Clear()
                    ' The message carries only the exception text, without the account or
                    ' partition.
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " & ex.Message)
                End Try

            End If

            ' A recordset left open by every path that did not return True is closed here.
            ' rs.State above zero means the recordset is not closed.
            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If

            ' Reaching this line means no test found the time outside the window, or there was no
            ' schedule row, so the result is inside.
            fuera_apert = False

        Catch ex As Exception

            ' The cleanup is repeated because an exception can arrive while the recordset is open,
            ' for example from the query or from reading a field.
            If Not rs Is Nothing Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If

            ' Failures outside the schedule checks, such as opening the query, are logged under
            ' the function's own tag.
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - fuera_apert")
            Err.Clear()
            ' Any unhandled failure reports the time as not outside the window.
            fuera_apert = False


        End Try

    End Function

End Module
