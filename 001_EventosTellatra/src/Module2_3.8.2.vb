''' <summary>
''' Decides whether the current local time falls outside the opening hours stored in the horario
''' table for one cuenta_mst and num_part pair. The single private function reads one row and picks
''' today's columns by a Monday-based weekday number. It tests the first shift, whose columns end in
''' 1, before the second, whose columns end in 2. Both shifts share the same entry and exit
''' variables and the same per-day ret_ing column, and control passes from the first-shift checks to
''' the second through the label1 GoTo. A missing row, an error outside the per-day blocks, and any
''' path that does not end in an explicit out-of-hours exit all give False.
''' </summary>
Module Module2_3
    ''' <summary>
    ''' Returns True only through the explicit exits that set fuera_apert to True and then leave
    ''' with Exit Function. Each of those exits closes and releases the recordset first. Any other
    ''' outcome yields False: now inside a shift, no schedule row, shifts not enabled, or a caught
    ''' error.
    ''' </summary>
    Private Function fuera_apert(ByVal cuenta_m3 As String, ByVal num_part_m3 As String) As Boolean
        Dim rsHor As ADODB.Recordset
        Try
            ' Set first so that the early exit taken when today's first shift contains now returns
            ' False without any further assignment.
            fuera_apert = False
            ' Monday-based numbering gives Monday 1 through Sunday 7, and the day blocks below
            ' test these numbers. On a Thursday, for example, only the day = 4 blocks of each
            ' shift run.
            Dim day As Integer = Weekday(Now, FirstDayOfWeek.Monday)
            Dim sdate_eval As Date
            ' The time is formatted as an HH:mm:ss string and converted back into a Date, so
            ' today's date is not carried into the value. The schedule times below go through the
            ' same string-to-Date conversion, so each comparison rests on clock time alone. At
            ' 10:30:15 local time, for example, only 10:30:15 takes part. Converting to UTC and
            ' back to local leaves the local time unchanged.
            sdate_eval = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
            ' A fresh recordset is opened on each call. Every exit path below, including the outer
            ' Catch, closes it and sets it to Nothing.
            rsHor = New ADODB.Recordset
            ' Single quotes in both values are doubled so each value stays inside its SQL
            ' string literal. The row is only read.
            rsHor.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m3, "'", "''") & "' and num_part = '" & Replace(num_part_m3, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' With no schedule row for the key pair, every check is skipped and the end of the
            ' function returns False. An account without a horario row is therefore reported as
            ' inside hours.
            If Not rsHor.EOF Then
                Try
                    ' Nothing sets both values to DateTime.MinValue, which is midnight. When
                    ' today's closing field is null or 00:00:00, the exit stays at that midnight.
                    ' In that case "exit < now" holds at every moment after midnight, and the
                    ' shift is treated as already closed.
                    Dim horaEntradaActivo1 As DateTime = Nothing
                    Dim horaSalidaActivo1 As DateTime = Nothing
                    ' Set only when now lies inside today's first shift. It decides whether the
                    ' function returns straight after the first-shift blocks or goes on to label1
                    ' and the second shift.
                    Dim dentro1 As Boolean = False
                    ' activo1 is compared by its text, so only a value whose ToString is exactly
                    ' "True" enables the first shift. A null or any other value skips the
                    ' first-shift blocks and falls through to the second-shift checks at label1.
                    If Not IsDBNull(rsHor.Fields("activo1").Value) Then
                        If rsHor.Fields("activo1").Value.ToString = "True" Then
                            'Verificar primer turno
                            If day = 1 Then
                                ' Each day block has its own Try, so a bad time value is logged
                                ' and execution continues with dentro1 still False. That path
                                ' leads on to the second-shift checks rather than ending the
                                ' function.
                                Try
                                    ' An opening of 00:00:00 is handled like a null and leaves the
                                    ' entry unset. The out-of-hours test below then treats the
                                    ' whole shift as closed for the day.
                                    If Not IsDBNull(rsHor.Fields("lun_ap1").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(rsHor.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' When ret_ing_lun is set and is not 00:00:00, the entry is
                                    ' replaced by what RestarHoras returns for lun_ap1 and that
                                    ' value, parsed and reformatted to HH:mm:ss. The same
                                    ' ret_ing_lun column is applied again to the second shift's
                                    ' entry.
                                    If Not IsDBNull(rsHor.Fields("ret_ing_lun").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(RestarHoras(rsHor.Fields("lun_ap1").Value.ToString, rsHor.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The closing time is taken only when it is present and is not
                                    ' midnight. Otherwise the exit keeps its starting value, which
                                    ' marks the shift as closed.
                                    If Not IsDBNull(rsHor.Fields("lun_ci1").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaSalidaActivo1 = Format(DateTime.Parse(rsHor.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' OrElse runs first, so a null opening is caught before
                                    ' DateTime.Parse is applied to the field's text. The remaining
                                    ' Or terms only compare values already held. With lun_ap1
                                    ' 08:00 and lun_ci1 13:00, a call at 10:30 makes every term
                                    ' false, so the shift holds now. A call at 14:00 makes exit <
                                    ' now true.
                                    If IsDBNull(rsHor.Fields("lun_ap1").Value) OrElse Format(DateTime.Parse(rsHor.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horaEntradaActivo1 > sdate_eval Or horaSalidaActivo1 < sdate_eval Then
                                        ' Only the after-closing case moves on to the second
                                        ' shift: activo2 must read "True" and now must be later
                                        ' than the first shift's exit. Take a first shift of
                                        ' 08:00–13:00 and a second of 16:00–20:00. A call at 17:00
                                        ' jumps to label1, while a call at 07:00 returns True at
                                        ' once without looking at the second shift.
                                        If Not IsDBNull(rsHor.Fields("activo2").Value) Then
                                            If rsHor.Fields("activo2").Value.ToString = "True" Then
                                                If horaSalidaActivo1 < sdate_eval Then
                                                    ' The GoTo leaves both the Try block and the day If.
                                                    ' Branching out of a Try is allowed, and the
                                                    ' recordset stays open for the second-shift reads
                                                    ' after label1.
                                                    GoTo label1
                                                End If
                                            End If
                                        End If
                                        ' Closed and released before the True result is returned,
                                        ' as on every early exit.
                                        rsHor.Close()
                                        rsHor = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    ' Reached only when the opening is set and not midnight and
                                    ' entry ≤ now ≤ exit. Equal times count as inside because both
                                    ' comparisons are strict.
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The context string names the shift number, the day number
                                    ' and both key values, so each log entry identifies the block
                                    ' that failed.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try
                            End If
                            'Verificar martes
                            If day = 2 Then
                                ' Tuesday, day 2, repeats the Monday steps with the mar_ columns
                                ' and ret_ing_mar. Only one of the seven day blocks matches on any
                                ' call.
                                Try
                                    If Not IsDBNull(rsHor.Fields("mar_ap1").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(rsHor.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("ret_ing_mar").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The adjusted entry is built from mar_ap1 even if
                                            ' that field was skipped above, so the order of these
                                            ' assignments decides which entry value survives.
                                            horaEntradaActivo1 = Format(DateTime.Parse(RestarHoras(rsHor.Fields("mar_ap1").Value.ToString, rsHor.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("mar_ci1").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaSalidaActivo1 = Format(DateTime.Parse(rsHor.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' A shift that crosses midnight, such as 22:00 to 02:00, has
                                    ' its exit earlier than its entry. At 23:00 exit < now holds
                                    ' and at 01:00 entry > now holds, so this test reports out of
                                    ' hours at every time.
                                    If IsDBNull(rsHor.Fields("mar_ap1").Value) OrElse Format(DateTime.Parse(rsHor.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horaEntradaActivo1 > sdate_eval Or horaSalidaActivo1 < sdate_eval Then
                                        ' With activo2 null or not "True", every out-of-hours
                                        ' result on a Tuesday ends here with True.
                                        If Not IsDBNull(rsHor.Fields("activo2").Value) Then
                                            If rsHor.Fields("activo2").Value.ToString = "True" Then
                                                If horaSalidaActivo1 < sdate_eval Then
                                                    GoTo label1
                                                End If
                                            End If
                                        End If
                                        rsHor.Close()
                                        rsHor = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    ' Tuesday counterpart of the inside-shift flag. It sends the
                                    ' function to the early False return after the day blocks.
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Logged with "dia 2" so the failing weekday can be told apart
                                    ' from the other blocks.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try
                            End If
                            'Verificar miercoles
                            If day = 3 Then
                                ' Wednesday, day 3, uses the mie_ columns and ret_ing_mie.
                                Try
                                    If Not IsDBNull(rsHor.Fields("mie_ap1").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(rsHor.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("ret_ing_mie").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(RestarHoras(rsHor.Fields("mie_ap1").Value.ToString, rsHor.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("mie_ci1").Value) Then
                                        ' Here the closing field's own text is compared, not its
                                        ' parsed and reformatted form. Only text reading exactly
                                        ' 00:00:00 is treated as no closing time; any other text,
                                        ' for example one that carries a date, is parsed as the
                                        ' closing.
                                        If rsHor.Fields("mie_ci1").Value.ToString <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaSalidaActivo1 = Format(DateTime.Parse(rsHor.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' With mie_ap1 09:00 and mie_ci1 17:30, a call at 17:45 makes
                                    ' exit < now true. If activo2 is enabled, control then moves
                                    ' to the Wednesday second shift.
                                    If IsDBNull(rsHor.Fields("mie_ap1").Value) OrElse Format(DateTime.Parse(rsHor.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horaEntradaActivo1 > sdate_eval Or horaSalidaActivo1 < sdate_eval Then
                                        If Not IsDBNull(rsHor.Fields("activo2").Value) Then
                                            If rsHor.Fields("activo2").Value.ToString = "True" Then
                                                If horaSalidaActivo1 < sdate_eval Then
                                                    GoTo label1
                                                End If
                                            End If
                                        End If
                                        rsHor.Close()
                                        rsHor = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    ' The flag is set only after all three fields parsed without
                                    ' error. A failure in any of them leaves it False.
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try
                            End If
                            'Verificar jueves
                            If day = 4 Then
                                ' Thursday, day 4, uses the jue_ columns and ret_ing_jue.
                                Try
                                    If Not IsDBNull(rsHor.Fields("jue_ap1").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(rsHor.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("ret_ing_jue").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(RestarHoras(rsHor.Fields("jue_ap1").Value.ToString, rsHor.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("jue_ci1").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaSalidaActivo1 = Format(DateTime.Parse(rsHor.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Comparisons include seconds. With jue_ci1 18:00:00, a call
                                    ' at 18:00:00 still counts as inside and a call at 18:00:01 as
                                    ' outside.
                                    If IsDBNull(rsHor.Fields("jue_ap1").Value) OrElse Format(DateTime.Parse(rsHor.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horaEntradaActivo1 > sdate_eval Or horaSalidaActivo1 < sdate_eval Then
                                        If Not IsDBNull(rsHor.Fields("activo2").Value) Then
                                            If rsHor.Fields("activo2").Value.ToString = "True" Then
                                                If horaSalidaActivo1 < sdate_eval Then
                                                    ' After this jump, horaEntradaActivo1 and
                                                    ' horaSalidaActivo1 still hold the Thursday
                                                    ' first-shift values until the second-shift fields
                                                    ' overwrite them.
                                                    GoTo label1
                                                End If
                                            End If
                                        End If
                                        rsHor.Close()
                                        rsHor = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    ' After this log entry the function continues to label1 and
                                    ' can still return True from the second-shift checks.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try
                            End If
                            'Verificar viernes
                            If day = 5 Then
                                ' Friday, day 5, uses the vie_ columns and ret_ing_vie.
                                Try
                                    If Not IsDBNull(rsHor.Fields("vie_ap1").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(rsHor.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("ret_ing_vie").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(RestarHoras(rsHor.Fields("vie_ap1").Value.ToString, rsHor.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("vie_ci1").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaSalidaActivo1 = Format(DateTime.Parse(rsHor.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' With vie_ap1 09:00, a call at exactly 09:00:00 is inside,
                                    ' because entry > now is false when the two are equal.
                                    If IsDBNull(rsHor.Fields("vie_ap1").Value) OrElse Format(DateTime.Parse(rsHor.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horaEntradaActivo1 > sdate_eval Or horaSalidaActivo1 < sdate_eval Then
                                        If Not IsDBNull(rsHor.Fields("activo2").Value) Then
                                            If rsHor.Fields("activo2").Value.ToString = "True" Then
                                                If horaSalidaActivo1 < sdate_eval Then
                                                    GoTo label1
                                                End If
                                            End If
                                        End If
                                        rsHor.Close()
                                        rsHor = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    ' Marks the Friday first shift as containing now.
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try
                            End If
                            'Verificar sabado
                            If day = 6 Then
                                ' Saturday, day 6, uses the sab_ columns and ret_ing_sab.
                                Try
                                    If Not IsDBNull(rsHor.Fields("sab_ap1").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(rsHor.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("ret_ing_sab").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(RestarHoras(rsHor.Fields("sab_ap1").Value.ToString, rsHor.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' If sab_ap1 is set but sab_ci1 is null or 00:00:00, the exit
                                    ' stays at midnight. The test below then reports out of hours
                                    ' at any time other than exactly 00:00:00.
                                    If Not IsDBNull(rsHor.Fields("sab_ci1").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaSalidaActivo1 = Format(DateTime.Parse(rsHor.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rsHor.Fields("sab_ap1").Value) OrElse Format(DateTime.Parse(rsHor.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horaEntradaActivo1 > sdate_eval Or horaSalidaActivo1 < sdate_eval Then
                                        If Not IsDBNull(rsHor.Fields("activo2").Value) Then
                                            If rsHor.Fields("activo2").Value.ToString = "True" Then
                                                If horaSalidaActivo1 < sdate_eval Then
                                                    GoTo label1
                                                End If
                                            End If
                                        End If
                                        rsHor.Close()
                                        rsHor = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    ' Marks the Saturday first shift as containing now.
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try
                            End If
                            'Verificar domingo
                            If day = 7 Then
                                ' Sunday is day 7 under the Monday-based numbering and uses the
                                ' dom_ columns and ret_ing_dom.
                                Try
                                    If Not IsDBNull(rsHor.Fields("dom_ap1").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(rsHor.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("ret_ing_dom").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(RestarHoras(rsHor.Fields("dom_ap1").Value.ToString, rsHor.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("dom_ci1").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaSalidaActivo1 = Format(DateTime.Parse(rsHor.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The same four-term test as the other days. An opening of
                                    ' 00:00:00 in dom_ap1 alone is enough to treat the Sunday
                                    ' first shift as closed.
                                    If IsDBNull(rsHor.Fields("dom_ap1").Value) OrElse Format(DateTime.Parse(rsHor.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horaEntradaActivo1 > sdate_eval Or horaSalidaActivo1 < sdate_eval Then
                                        If Not IsDBNull(rsHor.Fields("activo2").Value) Then
                                            If rsHor.Fields("activo2").Value.ToString = "True" Then
                                                If horaSalidaActivo1 < sdate_eval Then
                                                    GoTo label1
                                                End If
                                            End If
                                        End If
                                        rsHor.Close()
                                        rsHor = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Logged with "dia 7" for the Sunday first-shift block.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try
                            End If
                        End If
                    End If
                    ' Now inside today's first shift is inside hours; the second shift is not
                    ' consulted.
                    If dentro1 Then
                        ' fuera_apert still holds the False set at the start, so this exit reports
                        ' inside hours and skips the second shift.
                        rsHor.Close()
                        rsHor = Nothing
                        Exit Function
                    End If
' This point is reached by the GoTo after the first closing. It is also reached by falling through
' when activo1 is null or not "True", or after a first-shift check logged an error.
label1:
                    ' The second shift also requires activo2 to read exactly "True". If label1 was
                    ' reached by falling through and activo2 is not enabled, nothing below runs
                    ' and the cleanup returns False.
                    If Not IsDBNull(rsHor.Fields("activo2").Value) Then
                        If rsHor.Fields("activo2").Value.ToString = "True" Then
                            ' The second-shift blocks reuse horaEntradaActivo1 and
                            ' horaSalidaActivo1 without resetting them. When today's ap2 or ci2
                            ' field is null or 00:00:00, the value from the first shift stays in
                            ' place. For example, a null lun_ci2 after lun_ci1 13:00 keeps the
                            ' exit at 13:00, which is already earlier than now.
                            If day = 1 Then
                                ' An error in this block is logged and the function then ends with
                                ' False at the cleanup, because no later check runs.
                                Try
                                    If Not IsDBNull(rsHor.Fields("lun_ap2").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(rsHor.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The same ret_ing_lun value that adjusted the first shift's
                                    ' entry is applied to lun_ap2.
                                    If Not IsDBNull(rsHor.Fields("ret_ing_lun").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(RestarHoras(rsHor.Fields("lun_ap2").Value.ToString, rsHor.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("lun_ci2").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaSalidaActivo1 = Format(DateTime.Parse(rsHor.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Every out-of-range case here returns True, because there is
                                    ' no further shift to try. Take lun_ap2 16:00 and lun_ci2
                                    ' 20:00: a call at 17:00 falls through to the cleanup and
                                    ' returns False, while a call at 21:00 returns True here.
                                    If IsDBNull(rsHor.Fields("lun_ap2").Value) OrElse Format(DateTime.Parse(rsHor.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horaEntradaActivo1 > sdate_eval Or horaSalidaActivo1 < sdate_eval Then
                                        rsHor.Close()
                                        rsHor = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The context string names "activo 2" so these entries can be
                                    ' told apart from first-shift failures on the same day.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try
                            End If
                            'Verificar martes
                            If day = 2 Then
                                ' Tuesday second shift, with the mar_ap2 and mar_ci2 columns and
                                ' the shared ret_ing_mar.
                                Try
                                    If Not IsDBNull(rsHor.Fields("mar_ap2").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(rsHor.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("ret_ing_mar").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(RestarHoras(rsHor.Fields("mar_ap2").Value.ToString, rsHor.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("mar_ci2").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaSalidaActivo1 = Format(DateTime.Parse(rsHor.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' If label1 was reached because activo1 is not enabled, the
                                    ' entry and exit start at midnight. A null mar_ci2 then makes
                                    ' exit < now true for any time after midnight.
                                    If IsDBNull(rsHor.Fields("mar_ap2").Value) OrElse Format(DateTime.Parse(rsHor.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horaEntradaActivo1 > sdate_eval Or horaSalidaActivo1 < sdate_eval Then
                                        rsHor.Close()
                                        rsHor = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try
                            End If
                            'Verificar miercoles
                            If day = 3 Then
                                ' Wednesday second shift, with the mie_ap2 and mie_ci2 columns and
                                ' ret_ing_mie.
                                Try
                                    If Not IsDBNull(rsHor.Fields("mie_ap2").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(rsHor.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("ret_ing_mie").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(RestarHoras(rsHor.Fields("mie_ap2").Value.ToString, rsHor.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Unlike the Wednesday first-shift closing, this field is
                                    ' parsed and reformatted before the midnight comparison.
                                    If Not IsDBNull(rsHor.Fields("mie_ci2").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaSalidaActivo1 = Format(DateTime.Parse(rsHor.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rsHor.Fields("mie_ap2").Value) OrElse Format(DateTime.Parse(rsHor.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horaEntradaActivo1 > sdate_eval Or horaSalidaActivo1 < sdate_eval Then
                                        rsHor.Close()
                                        rsHor = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try
                            End If
                            'Verificar jueves
                            If day = 4 Then
                                ' Thursday second shift, with the jue_ap2 and jue_ci2 columns and
                                ' ret_ing_jue.
                                Try
                                    If Not IsDBNull(rsHor.Fields("jue_ap2").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(rsHor.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("ret_ing_jue").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(RestarHoras(rsHor.Fields("jue_ap2").Value.ToString, rsHor.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("jue_ci2").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaSalidaActivo1 = Format(DateTime.Parse(rsHor.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' A null jue_ap2 makes the first term true regardless of the
                                    ' values carried over from the first shift, so the day is
                                    ' treated as having no second shift.
                                    If IsDBNull(rsHor.Fields("jue_ap2").Value) OrElse Format(DateTime.Parse(rsHor.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horaEntradaActivo1 > sdate_eval Or horaSalidaActivo1 < sdate_eval Then
                                        rsHor.Close()
                                        rsHor = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try
                            End If
                            'Verificar viernes
                            If day = 5 Then
                                ' Friday second shift, with the vie_ap2 and vie_ci2 columns and
                                ' ret_ing_vie.
                                Try
                                    If Not IsDBNull(rsHor.Fields("vie_ap2").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(rsHor.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("ret_ing_vie").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(RestarHoras(rsHor.Fields("vie_ap2").Value.ToString, rsHor.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("vie_ci2").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaSalidaActivo1 = Format(DateTime.Parse(rsHor.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Only entry ≤ now ≤ exit avoids the True exit. With vie_ap2
                                    ' 15:00 and vie_ci2 19:00, a call at 14:59:59 returns True
                                    ' here.
                                    If IsDBNull(rsHor.Fields("vie_ap2").Value) OrElse Format(DateTime.Parse(rsHor.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horaEntradaActivo1 > sdate_eval Or horaSalidaActivo1 < sdate_eval Then
                                        rsHor.Close()
                                        rsHor = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try
                            End If
                            'Verificar sabado
                            If day = 6 Then
                                ' Saturday second shift, with the sab_ap2 and sab_ci2 columns and
                                ' ret_ing_sab.
                                Try
                                    If Not IsDBNull(rsHor.Fields("sab_ap2").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(rsHor.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("ret_ing_sab").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(RestarHoras(rsHor.Fields("sab_ap2").Value.ToString, rsHor.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("sab_ci2").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaSalidaActivo1 = Format(DateTime.Parse(rsHor.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' When this test does not fire, execution falls through to the
                                    ' cleanup, which returns False.
                                    If IsDBNull(rsHor.Fields("sab_ap2").Value) OrElse Format(DateTime.Parse(rsHor.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horaEntradaActivo1 > sdate_eval Or horaSalidaActivo1 < sdate_eval Then
                                        rsHor.Close()
                                        rsHor = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try
                            End If
                            'Verificar domingo
                            If day = 7 Then
                                ' Sunday second shift, day 7, with the dom_ap2 and dom_ci2 columns
                                ' and ret_ing_dom.
                                Try
                                    If Not IsDBNull(rsHor.Fields("dom_ap2").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(rsHor.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("ret_ing_dom").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaEntradaActivo1 = Format(DateTime.Parse(RestarHoras(rsHor.Fields("dom_ap2").Value.ToString, rsHor.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(rsHor.Fields("dom_ci2").Value) Then
                                        If Format(DateTime.Parse(rsHor.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            horaSalidaActivo1 = Format(DateTime.Parse(rsHor.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The last possible True exit of the function. After it, every
                                    ' path reaches the shared cleanup.
                                    If IsDBNull(rsHor.Fields("dom_ap2").Value) OrElse Format(DateTime.Parse(rsHor.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or horaEntradaActivo1 > sdate_eval Or horaSalidaActivo1 < sdate_eval Then
                                        rsHor.Close()
                                        rsHor = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' After this log entry execution falls through to the cleanup,
                                    ' so a failed Sunday second-shift check returns False.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.3 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m3 & " -  num_part: " & num_part_m3)
                                End Try
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Catches errors outside the per-day blocks, such as a failure reading activo1
                    ' or activo2. It writes through eventlog_control instead of errors_log, then
                    ' falls through to the cleanup, which returns False.
                    Err.Clear()
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " & ex.Message)
                End Try
            End If
            ' Shared end for the no-row, inside-second-shift, disabled-shift and caught-error
            ' paths. A State above zero means the recordset is still open and needs closing.
            If Not rsHor Is Nothing Then
                If rsHor.State > 0 Then rsHor.Close()
                rsHor = Nothing
            End If
            ' Forced to False, so every path that reaches the end of the Try reports inside hours.
            fuera_apert = False
        Catch ex As Exception
            ' rsHor is Nothing if the failure came before it was created. If Open itself failed,
            ' the object exists but State is 0, so Close is skipped.
            If Not rsHor Is Nothing Then
                If rsHor.State > 0 Then rsHor.Close()
                rsHor = Nothing
            End If
            ' The context names only the function, unlike the per-day entries, which also carry
            ' the shift, the day and the keys.
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - fuera_apert")
            Err.Clear()
            ' An unexpected error reports inside hours, the same result as a missing schedule row.
            fuera_apert = False
        End Try
    End Function
End Module
