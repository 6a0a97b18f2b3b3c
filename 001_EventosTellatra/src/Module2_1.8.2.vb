' Decides whether the current local time of day falls outside the hours stored for one account and
' partition in the horario table, and returns True when it does. fuera_apert reads a single
' schedule row, uses today's weekday to pick that day's columns, and tests the time against up to
' two windows, slot 1 and slot 2, each switched on by its own activo flag. Slot 1 is tested first.
' A time inside it gives False with no further checks, and a time before it, or any outside time
' when there is no second slot, gives True. A time past its closing hands the decision to slot 2
' when that slot is active. Failures are logged rather than passed on, and a failure inside a slot
' 1 day block still lets the slot 2 check run.
Partial Module Module2_1

    ''' <summary>
    ''' cuenta_m1 and num_part_m1 are compared as text with the cuenta_mst and num_part columns. The
    ''' result depends on the clock at the time of the call as well as on the row, so two calls with
    ''' the same arguments can differ. fuera_apert is set to True only just before the early Exit
    ''' Function lines inside the day blocks. Every other path ends with False.
    ''' </summary>
    Private Function fuera_apert(ByVal cuenta_m1 As String, ByVal num_part_m1 As String) As Boolean

        ' Holds the schedule row, which is read only through Fields by column name. Each early
        ' Exit Function closes it first. The other paths close it in the cleanup after the row
        ' check or in the outer Catch.
        Dim rs As ADODB.Recordset
        ' On a Wednesday dia_s is 3, so of all the day columns only the mie_ ones and ret_ing_mie
        ' are read.
        Dim dia_s As Integer
        Dim fecha_ev As Date
        ' The opening time of the window under test, as a time of day on the base date. It is
        ' first overwritten by the plain opening column and then by the RestarHoras value when
        ' today's ret_ing_ margin is set. The slot 2 blocks write to this same variable.
        Dim h_apertura As Date
        ' The closing time of the window under test. It is compared with devent using < only, so a
        ' time equal to the closing still counts as inside.
        Dim h_cerre As Date
        ' devent is computed once, so every comparison in a call uses the same instant even though
        ' the function reads many columns.
        Dim devent As Date
        ' When this is True after the slot 1 block, the function returns False at once, even if
        ' activo2 is set.
        Dim dentro1 As Boolean

        ' The outer Try covers the clock reads and the query. A failure in rs.Open, such as a
        ' query the database rejects, goes to the final Catch and gives False.
        Try
            ' This is the default result. Every True path sets the result and exits at once.
            fuera_apert = False

            ' Monday is 1 and Sunday is 7, matching the lun, mar, mie, jue, vie, sab and dom
            ' column prefixes below. Only the block whose number matches today runs in each slot.
            dia_s = Weekday(Now, FirstDayOfWeek.Monday)

            ' Only the time of day is kept. The round trip through UTC gives local time again.
            ' Formatting to HH:mm:ss and converting back puts it on the same base date as the
            ' schedule times, so comparisons ignore the calendar day. At 14:05:30, devent holds
            ' 14:05:30 on that base date.
            devent = CDate(Format((Now.ToUniversalTime).ToLocalTime, "HH:mm:ss"))

            ' The recordset is created before Open. If Open throws, the outer Catch still finds a
            ' non-Nothing object and checks its State before closing it.
            rs = New ADODB.Recordset
            ' Single quotes in the key values are doubled so they stay inside the SQL string
            ' literals. The row is only read.
            rs.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m1, "'", "''") & "' and num_part = '" & Replace(num_part_m1, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' No row means no schedule, so the function falls through and returns False. Only the
            ' first matching row is ever read.
            If Not rs.EOF Then

                ' Failures while reading the row stop here instead of reaching the outer Catch.
                ' They go to the event log, and execution then continues to the normal cleanup
                ' after End If.
                Try

                    ' Nothing for a Date is 00:00:00 on the same base date as the parsed times. An
                    ' unset opening compares as midnight, so it is never later than devent. An
                    ' unset closing compares as midnight too, so h_cerre < devent holds at any
                    ' time after midnight.
                    h_apertura = Nothing
                    h_cerre = Nothing

                    ' activo1 is compared as text, and only a value whose ToString is exactly
                    ' "True" enables slot 1. A null or any other value skips slot 1 and goes
                    ' straight to the slot 2 check.
                    If Not IsDBNull(rs.Fields("activo1").Value) Then

                        ' A Boolean field value gives "True" or "False" through ToString. A
                        ' numeric 1 gives "1", which does not enable the slot.
                        If rs.Fields("activo1").Value.ToString = "True" Then

                            ' Monday, slot 1. Each day block has its own Try, so a bad value for
                            ' today is logged and the function carries on to the slot 2 check
                            ' instead of stopping.
                            If dia_s = 1 Then

                                ' The errors caught here include a FormatException from Date.Parse
                                ' when a column's text is not a date or time the current culture
                                ' accepts.
                                Try

                                    ' The null check comes first because a DBNull value's text is
                                    ' empty, and Date.Parse would throw on it.
                                    If Not IsDBNull(rs.Fields("lun_ap1").Value) Then
                                        ' Stored times are reduced to HH:mm:ss, so any date part
                                        ' in the column is ignored. A stored 00:00:00 counts as
                                        ' not set, so a slot cannot open or close exactly at
                                        ' midnight.
                                        If Format(Date.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The parsed value is reformatted and read back with
                                            ' CDate, which puts it on the same base date as
                                            ' devent. A stored 07:45:00 becomes 07:45:00 on that
                                            ' base date, whatever date part the column carried.
                                            h_apertura = CDate(Format(Date.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' This step must come after the plain opening time is read.
                                    ' When ret_ing_lun is set, the value RestarHoras returns for
                                    ' lun_ap1 and the margin replaces h_apertura. A null or
                                    ' 00:00:00 margin leaves the plain opening time in force.
                                    If Not IsDBNull(rs.Fields("ret_ing_lun").Value) Then
                                        ' Only the margin's reformatted text is tested against
                                        ' midnight here. RestarHoras on the next line receives the
                                        ' raw text of both columns.
                                        If Format(Date.Parse(rs.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' RestarHoras must return text that Date.Parse
                                            ' accepts, otherwise the exception goes to this day's
                                            ' Catch. Its result is cut to HH:mm:ss like the stored
                                            ' times, so any date part it carries is dropped.
                                            h_apertura = CDate(Format(Date.Parse(RestarHoras(rs.Fields("lun_ap1").Value.ToString, rs.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' A null or 00:00:00 lun_ci1 leaves h_cerre at midnight, so
                                    ' any later time counts as past closing.
                                    If Not IsDBNull(rs.Fields("lun_ci1").Value) Then
                                        If Format(Date.Parse(rs.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_cerre = CDate(Format(Date.Parse(rs.Fields("lun_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' The time is outside slot 1 when the opening time is
                                    ' 00:00:00, when it is before h_apertura, or when it is past
                                    ' h_cerre. With h_apertura 07:45:00 and h_cerre 13:00:00,
                                    ' 07:30:00 is before opening and 14:05:30 is past closing. At
                                    ' 10:00:00 the time is inside slot 1.
                                    If IsDBNull(rs.Fields("lun_ap1").Value) OrElse Format(Date.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or h_apertura > devent Or h_cerre < devent Then

                                        ' A null activo2 means there is no second slot, so being
                                        ' outside slot 1 is final.
                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            ' activo2 is read here, inside the day block's Try. A
                                            ' failure reading it is logged for this day, and the
                                            ' slot 2 check still follows.
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                ' Past slot 1's closing with slot 2 active, nothing
                                                ' is decided here and the slot 2 check below settles
                                                ' the result.
                                                If h_cerre < devent Then
                                                Else
                                                    ' The time is before slot 1's opening, or slot 1 has
                                                    ' no opening today, so it counts as outside without
                                                    ' consulting slot 2. The recordset is closed here
                                                    ' because Exit Function skips the cleanup at the
                                                    ' end.
                                                    rs.Close()
                                                    rs = Nothing
                                                    fuera_apert = True
                                                    Exit Function
                                                End If
                                            Else
                                                ' activo2 is set but not "True", so there is no
                                                ' second slot and the time counts as outside.
                                                rs.Close()
                                                rs = Nothing
                                                fuera_apert = True
                                                Exit Function
                                            End If
                                        Else
                                            rs.Close()
                                            rs = Nothing
                                            fuera_apert = True
                                            Exit Function
                                        End If

                                    Else
                                        ' This is reached only when the opening column is set and
                                        ' not midnight, and h_apertura <= devent <= h_cerre. Both
                                        ' ends count as inside, so with an opening of 07:45:00 the
                                        ' time 07:45:00 itself is inside.
                                        dentro1 = True
                                    End If

                                Catch ex As Exception
                                    ' The context text names the slot and day for the log.
                                    ' Execution then continues to the slot 2 check.
                                    Err.Clear()
                                    ' Only ex.Message is logged, together with the account and
                                    ' partition, so the log line shows which schedule row held the
                                    ' value that failed.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 1 - dia 1 - " + cuenta_m1 + " -  num_part: " + num_part_m1)
                                End Try

                            End If

                            ' Tuesday, slot 1, with the same steps as Monday using the mar_
                            ' columns and ret_ing_mar.
                            If dia_s = 2 Then

                                Try

                                    If Not IsDBNull(rs.Fields("mar_ap1").Value) Then
                                        If Format(Date.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_mar").Value) Then
                                        If Format(Date.Parse(rs.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(RestarHoras(rs.Fields("mar_ap1").Value.ToString, rs.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("mar_ci1").Value) Then
                                        If Format(Date.Parse(rs.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_cerre = CDate(Format(Date.Parse(rs.Fields("mar_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Or and OrElse share one precedence level and group from the
                                    ' left, so the OrElse guards only the Format call. When
                                    ' mar_ap1 is null its text is never parsed, while the two time
                                    ' comparisons are still evaluated through Or and cannot fail.
                                    If IsDBNull(rs.Fields("mar_ap1").Value) OrElse Format(Date.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or h_apertura > devent Or h_cerre < devent Then

                                        ' With mar_ap1 null and mar_ci1 null, h_cerre stays at
                                        ' midnight, so the test above is true at any time after
                                        ' midnight. With activo2 set, control then passes on to
                                        ' slot 2, so a day with no slot 1 hours is judged on slot
                                        ' 2 alone.
                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                ' Take slot 1 from 07:00:00 to 13:00:00 with slot 2
                                                ' active. At 14:00:00 h_cerre < devent holds, so
                                                ' this empty branch lets slot 2 decide. At 06:30:00
                                                ' the Else returns True without reading slot 2.
                                                If h_cerre < devent Then
                                                Else
                                                    rs.Close()
                                                    rs = Nothing
                                                    fuera_apert = True
                                                    Exit Function
                                                End If
                                            Else
                                                rs.Close()
                                                rs = Nothing
                                                fuera_apert = True
                                                Exit Function
                                            End If
                                        Else
                                            rs.Close()
                                            rs = Nothing
                                            fuera_apert = True
                                            Exit Function
                                        End If
                                    Else
                                        ' This is reached, for example, with mar_ap1 09:00:00,
                                        ' mar_ci1 18:00:00 and a time of 18:00:00, because h_cerre
                                        ' < devent is false when the two are equal. At 18:00:01
                                        ' the time would be outside.
                                        dentro1 = True
                                    End If

                                Catch ex As Exception
                                    ' Err.Clear resets the Visual Basic Err object that the caught
                                    ' exception also set, so code that later reads Err does not
                                    ' see this error.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 1 - dia 2 - " + cuenta_m1 + " -  num_part: " + num_part_m1)
                                End Try


                            End If

                            ' Wednesday, slot 1, with the same steps using the mie_ columns and
                            ' ret_ing_mie.
                            If dia_s = 3 Then

                                Try

                                    If Not IsDBNull(rs.Fields("mie_ap1").Value) Then
                                        If Format(Date.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_mie").Value) Then
                                        If Format(Date.Parse(rs.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(RestarHoras(rs.Fields("mie_ap1").Value.ToString, rs.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("mie_ci1").Value) Then
                                        If rs.Fields("mie_ci1").Value.ToString <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_cerre = CDate(Format(Date.Parse(rs.Fields("mie_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Take mie_ap1 08:00:00 with mie_ci1 null. h_cerre stays at
                                    ' midnight, so at 09:00:00 h_cerre < devent holds and the time
                                    ' counts as past closing even though it is after opening.
                                    If IsDBNull(rs.Fields("mie_ap1").Value) OrElse Format(Date.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or h_apertura > devent Or h_cerre < devent Then

                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                ' The null-closing case above also lands in this
                                                ' empty branch. With activo2 set, the 09:00:00
                                                ' example is handed to slot 2 instead of being
                                                ' returned here.
                                                If h_cerre < devent Then
                                                Else
                                                    rs.Close()
                                                    rs = Nothing
                                                    fuera_apert = True
                                                    Exit Function
                                                End If
                                            Else
                                                rs.Close()
                                                rs = Nothing
                                                fuera_apert = True
                                                Exit Function
                                            End If
                                        Else
                                            rs.Close()
                                            rs = Nothing
                                            fuera_apert = True
                                            Exit Function
                                        End If

                                    Else
                                        dentro1 = True
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 1 - dia 3 - " + cuenta_m1 + " -  num_part: " + num_part_m1)
                                End Try

                            End If

                            ' Thursday, slot 1, with the same steps using the jue_ columns and
                            ' ret_ing_jue.
                            If dia_s = 4 Then

                                Try

                                    If Not IsDBNull(rs.Fields("jue_ap1").Value) Then
                                        If Format(Date.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_jue").Value) Then
                                        If Format(Date.Parse(rs.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(RestarHoras(rs.Fields("jue_ap1").Value.ToString, rs.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("jue_ci1").Value) Then
                                        If Format(Date.Parse(rs.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_cerre = CDate(Format(Date.Parse(rs.Fields("jue_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Take jue_ap1 08:00:00 with no margin and jue_ci1 14:00:00.
                                    ' At 07:59:59 h_apertura > devent is true, so the time is
                                    ' before opening and the activo2 checks below decide between
                                    ' returning True and nothing.
                                    If IsDBNull(rs.Fields("jue_ap1").Value) OrElse Format(Date.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or h_apertura > devent Or h_cerre < devent Then

                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                If h_cerre < devent Then
                                                Else
                                                    rs.Close()
                                                    rs = Nothing
                                                    fuera_apert = True
                                                    Exit Function
                                                End If
                                            Else
                                                rs.Close()
                                                rs = Nothing
                                                fuera_apert = True
                                                Exit Function
                                            End If
                                        Else
                                            rs.Close()
                                            rs = Nothing
                                            fuera_apert = True
                                            Exit Function
                                        End If

                                    Else
                                        dentro1 = True
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 1 - dia 4 - " + cuenta_m1 + " -  num_part: " + num_part_m1)
                                End Try

                            End If

                            ' Friday, slot 1, with the same steps using the vie_ columns and
                            ' ret_ing_vie.
                            If dia_s = 5 Then

                                Try

                                    If Not IsDBNull(rs.Fields("vie_ap1").Value) Then
                                        If Format(Date.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_vie").Value) Then
                                        If Format(Date.Parse(rs.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(RestarHoras(rs.Fields("vie_ap1").Value.ToString, rs.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("vie_ci1").Value) Then
                                        If Format(Date.Parse(rs.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_cerre = CDate(Format(Date.Parse(rs.Fields("vie_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If IsDBNull(rs.Fields("vie_ap1").Value) OrElse Format(Date.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or h_apertura > devent Or h_cerre < devent Then

                                        ' Take vie_ap1 07:00:00, vie_ci1 15:00:00 and activo2
                                        ' "False". At both 06:00:00 and 16:00:00 the function
                                        ' returns True from the Else below, because with no second
                                        ' slot early and late times are both final.
                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                If h_cerre < devent Then
                                                Else
                                                    rs.Close()
                                                    rs = Nothing
                                                    fuera_apert = True
                                                    Exit Function
                                                End If
                                            Else
                                                rs.Close()
                                                rs = Nothing
                                                fuera_apert = True
                                                Exit Function
                                            End If
                                        Else
                                            rs.Close()
                                            rs = Nothing
                                            fuera_apert = True
                                            Exit Function
                                        End If
                                    Else
                                        dentro1 = True
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 1 - dia 5 - " + cuenta_m1 + " -  num_part: " + num_part_m1)
                                End Try

                            End If

                            ' Saturday, slot 1, with the same steps using the sab_ columns and
                            ' ret_ing_sab.
                            If dia_s = 6 Then

                                ' If sab_ci1 holds text that Date.Parse rejects, the exception
                                ' skips the comparison, dentro1 stays False, and after the log
                                ' line the slot 2 check runs. h_apertura may already hold the
                                ' Saturday opening at that point.
                                Try

                                    If Not IsDBNull(rs.Fields("sab_ap1").Value) Then
                                        If Format(Date.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_sab").Value) Then
                                        If Format(Date.Parse(rs.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(RestarHoras(rs.Fields("sab_ap1").Value.ToString, rs.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("sab_ci1").Value) Then
                                        If Format(Date.Parse(rs.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_cerre = CDate(Format(Date.Parse(rs.Fields("sab_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If IsDBNull(rs.Fields("sab_ap1").Value) OrElse Format(Date.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or h_apertura > devent Or h_cerre < devent Then

                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                If h_cerre < devent Then
                                                Else
                                                    rs.Close()
                                                    rs = Nothing
                                                    fuera_apert = True
                                                    Exit Function
                                                End If
                                            Else
                                                rs.Close()
                                                rs = Nothing
                                                fuera_apert = True
                                                Exit Function
                                            End If
                                        Else
                                            rs.Close()
                                            rs = Nothing
                                            fuera_apert = True
                                            Exit Function
                                        End If

                                    Else
                                        dentro1 = True
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 1 - dia 6 - " + cuenta_m1 + " -  num_part: " + num_part_m1)
                                End Try

                            End If

                            ' Sunday, slot 1, with the same steps using the dom_ columns and
                            ' ret_ing_dom.
                            If dia_s = 7 Then

                                Try
                                    If Not IsDBNull(rs.Fields("dom_ap1").Value) Then
                                        If Format(Date.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_dom").Value) Then
                                        If Format(Date.Parse(rs.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(RestarHoras(rs.Fields("dom_ap1").Value.ToString, rs.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("dom_ci1").Value) Then
                                        If Format(Date.Parse(rs.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_cerre = CDate(Format(Date.Parse(rs.Fields("dom_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If IsDBNull(rs.Fields("dom_ap1").Value) OrElse Format(Date.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or h_apertura > devent Or h_cerre < devent Then

                                        ' With dom_ap1 null and activo2 null, the OrElse makes the
                                        ' test above true at once and the Else below returns True.
                                        ' A Sunday with no slot 1 opening and no second slot
                                        ' therefore counts as outside all day.
                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                If h_cerre < devent Then
                                                Else
                                                    rs.Close()
                                                    rs = Nothing
                                                    fuera_apert = True
                                                    Exit Function
                                                End If
                                            Else
                                                rs.Close()
                                                rs = Nothing
                                                fuera_apert = True
                                                Exit Function
                                            End If
                                        Else
                                            rs.Close()
                                            rs = Nothing
                                            fuera_apert = True
                                            Exit Function
                                        End If

                                    Else
                                        dentro1 = True
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 1- dia 7 - " + cuenta_m1 + " -  num_part: " + num_part_m1)
                                End Try

                            End If

                        End If

                    End If

                    ' A time inside today's slot 1 is inside hours, so slot 2 is not consulted.
                    If dentro1 Then
                        ' fuera_apert still holds the False assigned at the start, so this exit
                        ' returns False.
                        rs.Close()
                        rs = Nothing
                        Exit Function
                    End If

                    ' This runs after the slot 1 block whenever activo2 is "True", whether or not
                    ' slot 1 was active. Unlike slot 1 there is no fallback here, so a time
                    ' outside slot 2's window returns True.
                    If Not IsDBNull(rs.Fields("activo2").Value) Then

                        ' This point is reached when activo1 is not "True", after a logged slot 1
                        ' error, or when slot 1 found the time past its closing, which includes a
                        ' null opening with a midnight closing. Every other slot 1 outcome has
                        ' already returned.
                        If rs.Fields("activo2").Value.ToString = "True" Then

                            ' Monday, slot 2. h_apertura and h_cerre are not reset before this
                            ' block, so they still hold whatever the slot 1 block left.
                            If dia_s = 1 Then

                                Try

                                    If Not IsDBNull(rs.Fields("lun_ap2").Value) Then
                                        If Format(Date.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' A null lun_ap2 leaves slot 1's opening in
                                            ' h_apertura. The test below still returns True on the
                                            ' null before that leftover value can matter.
                                            h_apertura = CDate(Format(Date.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_lun").Value) Then
                                        If Format(Date.Parse(rs.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The same per-day margin used for slot 1 is applied
                                            ' to slot 2's opening time. It replaces the plain
                                            ' lun_ap2 value when set.
                                            h_apertura = CDate(Format(Date.Parse(RestarHoras(rs.Fields("lun_ap2").Value.ToString, rs.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' A null or 00:00:00 lun_ci2 leaves h_cerre as the slot 1
                                    ' block left it. That is slot 1's closing time if one was
                                    ' read, otherwise midnight.
                                    If Not IsDBNull(rs.Fields("lun_ci2").Value) Then
                                        If Format(Date.Parse(rs.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_cerre = CDate(Format(Date.Parse(rs.Fields("lun_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' The time is outside slot 2 when its opening is 00:00:00,
                                    ' when it is before h_apertura, or when it is past h_cerre.
                                    ' With h_apertura 16:00:00 and h_cerre 20:00:00, 21:10:00
                                    ' returns True, while 17:00:00 falls through and the function
                                    ' returns False.
                                    If IsDBNull(rs.Fields("lun_ap2").Value) OrElse Format(Date.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or h_apertura > devent Or h_cerre < devent Then
                                        rs.Close()
                                        rs = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    ' The error is logged, and the function then ends with False.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 2 - dia 1 - " + cuenta_m1 + " -  num_part: " + num_part_m1)
                                End Try

                            End If

                            ' Tuesday, slot 2, with the same steps as Monday using the mar_
                            ' columns and ret_ing_mar.
                            If dia_s = 2 Then

                                Try

                                    If Not IsDBNull(rs.Fields("mar_ap2").Value) Then
                                        If Format(Date.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_mar").Value) Then
                                        If Format(Date.Parse(rs.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(RestarHoras(rs.Fields("mar_ap2").Value.ToString, rs.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Here is how the closing carries over. With slot 1 from
                                    ' 07:00:00 to 13:00:00, mar_ap2 16:00:00 and mar_ci2 null,
                                    ' h_cerre is still 13:00:00 at 17:00:00. So h_cerre < devent
                                    ' holds and the function returns True.
                                    If Not IsDBNull(rs.Fields("mar_ci2").Value) Then
                                        If Format(Date.Parse(rs.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_cerre = CDate(Format(Date.Parse(rs.Fields("mar_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If IsDBNull(rs.Fields("mar_ap2").Value) OrElse Format(Date.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or h_apertura > devent Or h_cerre < devent Then
                                        rs.Close()
                                        rs = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 2 - dia 2 - " + cuenta_m1 + " -  num_part: " + num_part_m1)
                                End Try

                            End If

                            ' Wednesday, slot 2, with the same steps using the mie_ columns and
                            ' ret_ing_mie.
                            If dia_s = 3 Then

                                Try

                                    If Not IsDBNull(rs.Fields("mie_ap2").Value) Then
                                        If Format(Date.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_mie").Value) Then
                                        If Format(Date.Parse(rs.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(RestarHoras(rs.Fields("mie_ap2").Value.ToString, rs.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("mie_ci2").Value) Then
                                        If Format(Date.Parse(rs.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_cerre = CDate(Format(Date.Parse(rs.Fields("mie_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' A null or midnight mie_ap2 makes this test true. Slot 2 is
                                    ' reached only for a time that is not inside slot 1, so that
                                    ' time counts as outside.
                                    If IsDBNull(rs.Fields("mie_ap2").Value) OrElse Format(Date.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or h_apertura > devent Or h_cerre < devent Then
                                        rs.Close()
                                        rs = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 2 - dia 3 - " + cuenta_m1 + " -  num_part: " + num_part_m1)
                                End Try

                            End If

                            ' Thursday, slot 2, with the same steps using the jue_ columns and
                            ' ret_ing_jue.
                            If dia_s = 4 Then

                                Try

                                    If Not IsDBNull(rs.Fields("jue_ap2").Value) Then
                                        If Format(Date.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_jue").Value) Then
                                        If Format(Date.Parse(rs.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(RestarHoras(rs.Fields("jue_ap2").Value.ToString, rs.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("jue_ci2").Value) Then
                                        If Format(Date.Parse(rs.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_cerre = CDate(Format(Date.Parse(rs.Fields("jue_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Take activo1 not "True", so h_apertura and h_cerre start at
                                    ' midnight. jue_ap2 18:00:00 and jue_ci2 22:00:00 then set
                                    ' them. At 19:00:00 neither comparison holds, so the function
                                    ' falls through and returns False.
                                    If IsDBNull(rs.Fields("jue_ap2").Value) OrElse Format(Date.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or h_apertura > devent Or h_cerre < devent Then
                                        rs.Close()
                                        rs = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 2 - dia 4 - " + cuenta_m1 + " -  num_part: " + num_part_m1)
                                End Try

                            End If

                            ' Friday, slot 2, with the same steps using the vie_ columns and
                            ' ret_ing_vie.
                            If dia_s = 5 Then

                                Try

                                    If Not IsDBNull(rs.Fields("vie_ap2").Value) Then
                                        If Format(Date.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_vie").Value) Then
                                        If Format(Date.Parse(rs.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(RestarHoras(rs.Fields("vie_ap2").Value.ToString, rs.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("vie_ci2").Value) Then
                                        If Format(Date.Parse(rs.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_cerre = CDate(Format(Date.Parse(rs.Fields("vie_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' With vie_ap2 16:00:00 and vie_ci2 20:00:00, both 16:00:00
                                    ' and 20:00:00 count as inside. At 20:00:01 h_cerre < devent
                                    ' is true and the function returns True.
                                    If IsDBNull(rs.Fields("vie_ap2").Value) OrElse Format(Date.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or h_apertura > devent Or h_cerre < devent Then
                                        rs.Close()
                                        rs = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 2 - dia 5 - " + cuenta_m1 + " -  num_part: " + num_part_m1)
                                End Try

                            End If

                            ' Saturday, slot 2, with the same steps using the sab_ columns and
                            ' ret_ing_sab.
                            If dia_s = 6 Then
                                ' A failure in this block leaves the result at False, unlike slot
                                ' 1, where a failure still lets the slot 2 check run. With sab_ci2
                                ' text that cannot be parsed, the function reports the time as
                                ' inside hours.
                                Try

                                    If Not IsDBNull(rs.Fields("sab_ap2").Value) Then
                                        If Format(Date.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_sab").Value) Then
                                        If Format(Date.Parse(rs.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(RestarHoras(rs.Fields("sab_ap2").Value.ToString, rs.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("sab_ci2").Value) Then
                                        If Format(Date.Parse(rs.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_cerre = CDate(Format(Date.Parse(rs.Fields("sab_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If IsDBNull(rs.Fields("sab_ap2").Value) OrElse Format(Date.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or h_apertura > devent Or h_cerre < devent Then
                                        rs.Close()
                                        rs = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 2 - dia 6 - " + cuenta_m1 + " -  num_part: " + num_part_m1)
                                End Try

                            End If

                            ' Sunday, slot 2, with the same steps using the dom_ columns and
                            ' ret_ing_dom.
                            If dia_s = 7 Then
                                Try

                                    If Not IsDBNull(rs.Fields("dom_ap2").Value) Then
                                        If Format(Date.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_dom").Value) Then
                                        If Format(Date.Parse(rs.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_apertura = CDate(Format(Date.Parse(RestarHoras(rs.Fields("dom_ap2").Value.ToString, rs.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Take activo1 not "True", dom_ap2 10:00:00 and dom_ci2 null.
                                    ' h_cerre is midnight, so at 11:00:00 h_cerre < devent holds
                                    ' and the function returns True.
                                    If Not IsDBNull(rs.Fields("dom_ci2").Value) Then
                                        If Format(Date.Parse(rs.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h_cerre = CDate(Format(Date.Parse(rs.Fields("dom_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If IsDBNull(rs.Fields("dom_ap2").Value) OrElse Format(Date.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or h_apertura > devent Or h_cerre < devent Then
                                        rs.Close()
                                        rs = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - Fuerta Apert - activo 2 - dia 7 - " + cuenta_m1 + " -  num_part: " + num_part_m1)
                                End Try

                            End If

                        End If

                    End If

                Catch ex As Exception
                    ' This catches errors outside the day blocks, such as reading activo1 or
                    ' activo2. It writes to the event log rather than errors_log, and the result
                    ' stays False.
                    Err.Clear()
                    ' The entry carries a fixed prefix and the exception message but no account or
                    ' partition, unlike the day-block logs, so it cannot be traced to a schedule
                    ' row from the entry alone.
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " + ex.Message)
                End Try


            End If

            ' This cleans up on every path that did not already close and exit. A State above 0
            ' means the recordset is still open, since adStateClosed is 0.
            If Not rs Is Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If

            ' This line is reached only when no branch returned True. That happens with no
            ' schedule row, no active slot, a time inside today's window, or an error caught in a
            ' day block.
            fuera_apert = False

        Catch ex As Exception

            ' Open may have failed before the recordset was open, so State is checked before
            ' Close.
            If Not rs Is Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If

            ' This context also names no account. The outer Catch runs for failures such as those
            ' in the clock reads, the query or the final cleanup.
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - fuera_apert")
            Err.Clear()
            ' Any failure that reaches here is reported as inside the window.
            fuera_apert = False
        End Try

    End Function

End Module
