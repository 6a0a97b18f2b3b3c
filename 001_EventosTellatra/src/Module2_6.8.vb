Imports ADODB
Partial Module Module2_6

    ''' <summary>
    ''' Decides whether the current moment is past the opening time of today's schedule for one
    ''' account and zone, reading the first row of the horario table that matches cuenta_mst and
    ''' num_part. Today becomes a Monday-first day number, which picks one of seven column groups
    ''' for each of two shifts; shift 1 is checked when activo1 reads "True" and shift 2 when
    ''' activo2 does. Each check builds an opening time, optionally replaced through SumarHoras with
    ''' the day's delay column, and a closing time, all reduced to time of day, and compares them
    ''' with the current time. The function returns True as soon as a shift's opening or closing has
    ''' passed or its opening is stored as midnight, except that a shift 1 whose closing has passed
    ''' hands over to shift 2 when that shift is active. Failures inside one day's block are logged
    ''' through errors_log with the shift and day and do not stop the later checks; any other
    ''' failure is logged and yields False.
    ''' </summary>
    Private Function pasada_apert(ByVal cuenta_m6 As String, ByVal num_part_m6 As String) As Boolean
        ' The result starts False, and only the branches that set True and leave at once change
        ' it, so every path that falls through or fails returns False.
        pasada_apert = False
        ' The recordset is created outside the Try so the outer Catch can still inspect it and
        ' close it after a failure in the query or the checks.
        Dim rstemp As New Recordset
        Try
            ' Monday counts as 1 and Sunday as 7, so a Wednesday gives 3 and selects the mie_
            ' columns below.
            Dim dia As Integer = Weekday(Now, FirstDayOfWeek.Monday)
            ' ayer is simply the current local time; taking it to UTC and back to local on the
            ' next lines yields the same local clock reading.
            Dim ayer As Date = Now
            Dim ayer_utc As Date = ayer.ToUniversalTime()
            ' Formatting to HH:mm:ss and assigning the text to a Date drops the calendar date, so
            ' ahora holds only the time of day; at 14:05:30 it becomes 14:05:30 on the default
            ' date, the same base the schedule times get below, which makes every comparison a
            ' time-of-day comparison.
            Dim ahora As Date = Format(ayer_utc.ToLocalTime(), "HH:mm:ss")
            ' hora_ap and hora_ci are shared by both shifts; a shift whose time column is stored
            ' as midnight keeps the previous value, and if never set they hold the default Date,
            ' whose time is 00:00:00 and is therefore earlier than any ahora after midnight.
            Dim hora_ap As Date
            Dim hora_ci As Date
            ' Quotes in both keys are doubled so the values stay inside their SQL string literals;
            ' the query runs on the connection dbs, and only the first matching row is ever read.
            rstemp.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m6, "'", "''") & "' and num_part = '" & Replace(num_part_m6, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' With no schedule row for the account and zone nothing is checked, and the function
            ' closes the recordset and returns False.
            If rstemp.EOF = False Then
                ' A null activo1 skips shift 1 entirely and goes straight to the shift 2 checks at
                ' salir.
                If IsDBNull(rstemp.Fields("activo1").Value) = False Then
                    ' The flag is compared as text, so only a value whose string form is exactly
                    ' "True" enables shift 1.
                    If rstemp.Fields("activo1").Value.ToString = "True" Then
                        ' Only the block whose number equals dia runs; the other day tests are
                        ' skipped, so after this block control passes through them to salir.
                        If dia = 1 Then
                            ' Each day has its own Try so a bad value in that day's columns is
                            ' logged and the shift 2 checks still run.
                            Try
                                ' An opening stored as midnight is treated as no opening, and
                                ' hora_ap is left untouched.
                                If IsDBNull(rstemp.Fields("lun_ap1").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Going through Format to a time string before assigning
                                    ' strips the date part, matching the base used for ahora.
                                    hora_ap = Format(Date.Parse(rstemp.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                    ' The delay column ret_ape_lun is shared by both Monday
                                    ' shifts; a null or empty value leaves the plain opening time
                                    ' in place.
                                    If IsDBNull(rstemp.Fields("ret_ape_lun").Value) = False And rstemp.Fields("ret_ape_lun").Value.ToString <> "" Then
                                        ' A delay of exactly 00:00:00 is ignored rather than
                                        ' passed to SumarHoras.
                                        If Format(Date.Parse(rstemp.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The string returned by SumarHoras from the opening
                                            ' and the delay is parsed and reduced to time of day,
                                            ' replacing the plain opening time.
                                            hora_ap = Format(Date.Parse(SumarHoras(rstemp.Fields("lun_ap1").Value.ToString, rstemp.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                ' The closing time follows the same rule as the opening: a stored
                                ' midnight leaves hora_ci unchanged, which on a first pass means
                                ' the default midnight value.
                                If IsDBNull(rstemp.Fields("lun_ci1").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(Date.Parse(rstemp.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Shift 1 counts as due when its opening is stored as midnight,
                                ' when the opening is earlier than now, or when its closing is
                                ' earlier than now; for lun_ap1 08:00, lun_ci1 14:00 and ahora
                                ' 09:10 the test holds, while at 07:30 neither time has passed and
                                ' the code moves on toward salir.
                                If IsDBNull(rstemp.Fields("lun_ap1").Value) = True OrElse Format(Date.Parse(rstemp.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < ahora Or hora_ci < ahora Then
                                    ' activo2 is read here without a null test; a null reads as
                                    ' empty text, which is not "True", so such a row takes the
                                    ' Else branch.
                                    If rstemp.Fields("activo2").Value.ToString = "True" And hora_ci < ahora Then
                                        ' Once shift 1 has closed (lun_ci1 14:00 at 15:00, say)
                                        ' and shift 2 is active, the answer depends on shift 2, so
                                        ' control jumps past the remaining day blocks to salir.
                                        GoTo salir
                                    Else
                                        ' Shift 1 has opened and either has not closed yet or has
                                        ' no active second shift, so the opening is reported as
                                        ' passed.
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                ' Err.Clear resets the Visual Basic Err object before logging; the
                                ' message carries the shift and day so the failing column group
                                ' can be found.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 1 - dia 1 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Tuesday (dia 2) uses the mar_ columns with the same steps as Monday,
                        ' including the shared delay ret_ape_mar.
                        If dia = 2 Then
                            Try
                                If IsDBNull(rstemp.Fields("mar_ap1").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(Date.Parse(rstemp.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rstemp.Fields("ret_ape_mar").Value) = False And rstemp.Fields("ret_ape_mar").Value.ToString <> "" Then
                                        If Format(Date.Parse(rstemp.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Only this delayed opening is compared later, so with
                                            ' a delay set the shift counts as due only once that
                                            ' later time has passed.
                                            hora_ap = Format(Date.Parse(SumarHoras(rstemp.Fields("mar_ap1").Value.ToString, rstemp.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If IsDBNull(rstemp.Fields("mar_ci1").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(Date.Parse(rstemp.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' As on Monday, hora_ci still holds its default midnight when
                                ' mar_ci1 is stored as midnight, so the closing test is true and
                                ' the shift counts as due unless shift 2 is active.
                                If IsDBNull(rstemp.Fields("mar_ap1").Value) = True OrElse Format(Date.Parse(rstemp.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < ahora Or hora_ci < ahora Then
                                    If rstemp.Fields("activo2").Value.ToString = "True" And hora_ci < ahora Then
                                        GoTo salir
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' The log tag names the shift as activo 1 together with the day
                                ' number, which separates this entry from the shift 2 ones.
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 1 - dia 2 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Wednesday (dia 3) reads the mie_ columns and ret_ape_mie.
                        If dia = 3 Then
                            Try
                                If IsDBNull(rstemp.Fields("mie_ap1").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(Date.Parse(rstemp.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rstemp.Fields("ret_ape_mie").Value) = False And rstemp.Fields("ret_ape_mie").Value.ToString <> "" Then
                                        If Format(Date.Parse(rstemp.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(Date.Parse(SumarHoras(rstemp.Fields("mie_ap1").Value.ToString, rstemp.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If IsDBNull(rstemp.Fields("mie_ci1").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(Date.Parse(rstemp.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' With mie_ap1 09:00 and no delay, mie_ci1 13:00 and ahora 12:00,
                                ' 09:00 is earlier than 12:00, and since 13:00 has not passed the
                                ' function returns True.
                                If IsDBNull(rstemp.Fields("mie_ap1").Value) = True OrElse Format(Date.Parse(rstemp.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < ahora Or hora_ci < ahora Then
                                    If rstemp.Fields("activo2").Value.ToString = "True" And hora_ci < ahora Then
                                        GoTo salir
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 1 - dia 3 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Thursday (dia 4) reads the jue_ columns and ret_ape_jue.
                        If dia = 4 Then
                            Try
                                If IsDBNull(rstemp.Fields("jue_ap1").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(Date.Parse(rstemp.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rstemp.Fields("ret_ape_jue").Value) = False And rstemp.Fields("ret_ape_jue").Value.ToString <> "" Then
                                        If Format(Date.Parse(rstemp.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(Date.Parse(SumarHoras(rstemp.Fields("jue_ap1").Value.ToString, rstemp.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If IsDBNull(rstemp.Fields("jue_ci1").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(Date.Parse(rstemp.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rstemp.Fields("jue_ap1").Value) = True OrElse Format(Date.Parse(rstemp.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < ahora Or hora_ci < ahora Then
                                    If rstemp.Fields("activo2").Value.ToString = "True" And hora_ci < ahora Then
                                        GoTo salir
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 1 - dia 4 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Friday (dia 5) reads the vie_ columns and ret_ape_vie.
                        If dia = 5 Then
                            Try
                                If IsDBNull(rstemp.Fields("vie_ap1").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(Date.Parse(rstemp.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rstemp.Fields("ret_ape_vie").Value) = False And rstemp.Fields("ret_ape_vie").Value.ToString <> "" Then
                                        If Format(Date.Parse(rstemp.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(Date.Parse(SumarHoras(rstemp.Fields("vie_ap1").Value.ToString, rstemp.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If IsDBNull(rstemp.Fields("vie_ci1").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(Date.Parse(rstemp.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rstemp.Fields("vie_ap1").Value) = True OrElse Format(Date.Parse(rstemp.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < ahora Or hora_ci < ahora Then
                                    ' The jump keeps the Friday values: hora_ap and hora_ci stay
                                    ' set and are replaced only if the vie_ shift 2 columns hold
                                    ' non-midnight times.
                                    If rstemp.Fields("activo2").Value.ToString = "True" And hora_ci < ahora Then
                                        GoTo salir
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 1 - dia 5 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Saturday (dia 6) reads the sab_ columns and ret_ape_sab.
                        If dia = 6 Then
                            Try
                                If IsDBNull(rstemp.Fields("sab_ap1").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(Date.Parse(rstemp.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rstemp.Fields("ret_ape_sab").Value) = False And rstemp.Fields("ret_ape_sab").Value.ToString <> "" Then
                                        If Format(Date.Parse(rstemp.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(Date.Parse(SumarHoras(rstemp.Fields("sab_ap1").Value.ToString, rstemp.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If IsDBNull(rstemp.Fields("sab_ci1").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(Date.Parse(rstemp.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Saturday applies the same three conditions, so an opening stored
                                ' as midnight also counts as due here.
                                If IsDBNull(rstemp.Fields("sab_ap1").Value) = True OrElse Format(Date.Parse(rstemp.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < ahora Or hora_ci < ahora Then
                                    If rstemp.Fields("activo2").Value.ToString = "True" And hora_ci < ahora Then
                                        GoTo salir
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 1 - dia 6 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Sunday (dia 7) is the last value Weekday can return with a Monday start,
                        ' and it reads the dom_ columns and ret_ape_dom.
                        If dia = 7 Then
                            Try
                                If IsDBNull(rstemp.Fields("dom_ap1").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(Date.Parse(rstemp.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rstemp.Fields("ret_ape_dom").Value) = False And rstemp.Fields("ret_ape_dom").Value.ToString <> "" Then
                                        If Format(Date.Parse(rstemp.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(Date.Parse(SumarHoras(rstemp.Fields("dom_ap1").Value.ToString, rstemp.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If IsDBNull(rstemp.Fields("dom_ci1").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(Date.Parse(rstemp.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' This is the last shift 1 test; if it does not hold, execution
                                ' continues to salir just as it does after a jump.
                                If IsDBNull(rstemp.Fields("dom_ap1").Value) = True OrElse Format(Date.Parse(rstemp.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < ahora Or hora_ci < ahora Then
                                    If rstemp.Fields("activo2").Value.ToString = "True" And hora_ci < ahora Then
                                        GoTo salir
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 1 - dia 7 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If
                    End If
                End If
' salir is reached by the jump from a closed shift 1, by falling through when shift 1 has not
' opened yet, or when activo1 is null or not "True"; in every case shift 2 is evaluated for the
' same day.
salir:
                ' A null activo2 skips shift 2, so the function closes the recordset and returns
                ' False.
                If IsDBNull(rstemp.Fields("activo2").Value) = False Then
                    ' As with shift 1, the flag must read exactly "True" as text.
                    If rstemp.Fields("activo2").Value.ToString = "True" Then
                        ' Shift 2 for Monday uses lun_ap2 and lun_ci2 but the same delay column
                        ' ret_ape_lun as shift 1.
                        If dia = 1 Then
                            Try
                                ' If lun_ap2 is stored as midnight, hora_ap keeps whatever shift 1
                                ' left in it, or the default when shift 1 was never evaluated.
                                If IsDBNull(rstemp.Fields("lun_ap2").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(Date.Parse(rstemp.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rstemp.Fields("ret_ape_lun").Value) = False And rstemp.Fields("ret_ape_lun").Value.ToString <> "" Then
                                        If Format(Date.Parse(rstemp.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(Date.Parse(SumarHoras(rstemp.Fields("lun_ap2").Value.ToString, rstemp.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                ' Likewise a midnight lun_ci2 leaves the closing time from shift 1
                                ' in hora_ci.
                                If IsDBNull(rstemp.Fields("lun_ci2").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(Date.Parse(rstemp.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' With no further shift to hand over to, the same conditions lead
                                ' straight to True; with lun_ap2 16:00, lun_ci2 20:00 and ahora
                                ' 15:00 neither time has passed and the function goes on to return
                                ' False.
                                If IsDBNull(rstemp.Fields("lun_ap2").Value) = True OrElse Format(Date.Parse(rstemp.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < ahora Or hora_ci < ahora Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' Failures here are tagged activo 2 so they can be told apart from
                                ' the shift 1 entries for the same day.
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 2 - dia 1 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Tuesday shift 2 reads mar_ap2 and mar_ci2 with ret_ape_mar.
                        If dia = 2 Then
                            Try
                                If IsDBNull(rstemp.Fields("mar_ap2").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(Date.Parse(rstemp.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rstemp.Fields("ret_ape_mar").Value) = False And rstemp.Fields("ret_ape_mar").Value.ToString <> "" Then
                                        If Format(Date.Parse(rstemp.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(Date.Parse(SumarHoras(rstemp.Fields("mar_ap2").Value.ToString, rstemp.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If IsDBNull(rstemp.Fields("mar_ci2").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(Date.Parse(rstemp.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' With mar_ap2 17:00 and no delay, mar_ci2 21:00 and ahora 18:30,
                                ' 17:00 is earlier than 18:30, so the result is True.
                                If IsDBNull(rstemp.Fields("mar_ap2").Value) = True OrElse Format(Date.Parse(rstemp.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < ahora Or hora_ci < ahora Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 2 - dia 2 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Wednesday shift 2 reads mie_ap2 and mie_ci2 with ret_ape_mie.
                        If dia = 3 Then
                            Try
                                If IsDBNull(rstemp.Fields("mie_ap2").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(Date.Parse(rstemp.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rstemp.Fields("ret_ape_mie").Value) = False And rstemp.Fields("ret_ape_mie").Value.ToString <> "" Then
                                        If Format(Date.Parse(rstemp.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(Date.Parse(SumarHoras(rstemp.Fields("mie_ap2").Value.ToString, rstemp.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If IsDBNull(rstemp.Fields("mie_ci2").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(Date.Parse(rstemp.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rstemp.Fields("mie_ap2").Value) = True OrElse Format(Date.Parse(rstemp.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < ahora Or hora_ci < ahora Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 2 - dia 3 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Thursday shift 2 reads jue_ap2 and jue_ci2 with ret_ape_jue.
                        If dia = 4 Then
                            Try
                                If IsDBNull(rstemp.Fields("jue_ap2").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(Date.Parse(rstemp.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rstemp.Fields("ret_ape_jue").Value) = False And rstemp.Fields("ret_ape_jue").Value.ToString <> "" Then
                                        If Format(Date.Parse(rstemp.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(Date.Parse(SumarHoras(rstemp.Fields("jue_ap2").Value.ToString, rstemp.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If IsDBNull(rstemp.Fields("jue_ci2").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(Date.Parse(rstemp.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rstemp.Fields("jue_ap2").Value) = True OrElse Format(Date.Parse(rstemp.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < ahora Or hora_ci < ahora Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 2 - dia 4 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Friday shift 2 reads vie_ap2 and vie_ci2 with ret_ape_vie.
                        If dia = 5 Then
                            Try
                                If IsDBNull(rstemp.Fields("vie_ap2").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(Date.Parse(rstemp.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rstemp.Fields("ret_ape_vie").Value) = False And rstemp.Fields("ret_ape_vie").Value.ToString <> "" Then
                                        If Format(Date.Parse(rstemp.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(Date.Parse(SumarHoras(rstemp.Fields("vie_ap2").Value.ToString, rstemp.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If IsDBNull(rstemp.Fields("vie_ci2").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(Date.Parse(rstemp.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rstemp.Fields("vie_ap2").Value) = True OrElse Format(Date.Parse(rstemp.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < ahora Or hora_ci < ahora Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 2 - dia 5 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Saturday shift 2 reads sab_ap2 and sab_ci2 with ret_ape_sab.
                        If dia = 6 Then
                            Try
                                If IsDBNull(rstemp.Fields("sab_ap2").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(Date.Parse(rstemp.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rstemp.Fields("ret_ape_sab").Value) = False And rstemp.Fields("ret_ape_sab").Value.ToString <> "" Then
                                        If Format(Date.Parse(rstemp.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(Date.Parse(SumarHoras(rstemp.Fields("sab_ap2").Value.ToString, rstemp.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If IsDBNull(rstemp.Fields("sab_ci2").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(Date.Parse(rstemp.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rstemp.Fields("sab_ap2").Value) = True OrElse Format(Date.Parse(rstemp.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < ahora Or hora_ci < ahora Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 2 - dia 6 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Sunday shift 2 reads dom_ap2 and dom_ci2 with ret_ape_dom; it is the
                        ' last check before the function returns False.
                        If dia = 7 Then
                            Try
                                If IsDBNull(rstemp.Fields("dom_ap2").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ap = Format(Date.Parse(rstemp.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rstemp.Fields("ret_ape_dom").Value) = False And rstemp.Fields("ret_ape_dom").Value.ToString <> "" Then
                                        If Format(Date.Parse(rstemp.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ap = Format(Date.Parse(SumarHoras(rstemp.Fields("dom_ap2").Value.ToString, rstemp.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If IsDBNull(rstemp.Fields("dom_ci2").Value) = False AndAlso Format(Date.Parse(rstemp.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_ci = Format(Date.Parse(rstemp.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rstemp.Fields("dom_ap2").Value) = True OrElse Format(Date.Parse(rstemp.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_ap < ahora Or hora_ci < ahora Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                ' After a logged failure in this last block, control falls to the
                                ' close below, so the result is False.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 2 - dia 7 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If
                    End If
                End If
            End If
            ' Reached when no shift check returned True, whether because no row matched, no shift
            ' was active, or no opening or closing time had passed.
            rstemp.Close()
            ' Setting False again makes the fall-through result explicit whatever branches ran
            ' above.
            pasada_apert = False
        Catch ex As Exception
            ' Any failure outside the per-day Try blocks, such as the query itself failing, lands
            ' here with the result still False.
            Err.Clear()
            If Not rstemp Is Nothing Then
                ' The recordset is closed only when its State shows it open, since the query may
                ' have failed before it opened.
                If rstemp.State > 0 Then
                    rstemp.Filter = ""
                    rstemp.Close()
                End If
                rstemp = Nothing
            End If
            ' This log entry carries no shift or day tag, which marks the failure as coming from
            ' outside the per-day checks.
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert")
        Finally
            If Not rstemp Is Nothing AndAlso rstemp.State > 0 Then rstemp.Close()
        End Try
    End Function

End Module
