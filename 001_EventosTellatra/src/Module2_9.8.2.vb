' Decides whether the current local time lies outside the opening hours stored in the horario
' table for one account and partition, and returns True only when today's configured window rules
' the time out. The single function reads the first matching row through a parameterized command
' on the shared connection dbs. It picks that row's columns for today by weekday and tests window
' 1; when window 1 has already closed and window 2 is active, control jumps to the window 2 test
' instead. Opening and closing values become time-of-day bounds, and a ret_ing_ column can replace
' the lower bound through RestarHoras. A missing row, inactive windows and every caught error
' leave the result False, and errors are written to errors_log or the event log.
Partial Module Module2_9
    ''' <summary>
    ''' Returns True on exactly one kind of path: a window test for today finds the time outside,
    ''' then closes the recordset and exits at once. Every other way out returns False. That covers
    ''' a time inside window 1, a time inside window 2, no matching row, both windows inactive, and
    ''' any exception, whether caught inside a day block, around the whole row, or in the outer
    ''' handler. A caller therefore cannot tell "inside hours" apart from "could not decide".
    ''' </summary>
    Private Function fuera_apert(ByVal cuenta_m9 As String, ByVal num_part_m9 As String) As Boolean
        ' Declared before the Try so that both the normal cleanup at the end and the outer Catch
        ' can reach it. If the failure happens before the recordset is created, it is still
        ' Nothing, and both cleanups test for that before closing.
        Dim rs9 As ADODB.Recordset
        Try
            ' Sets the default result to False. Paths that never assign True, such as the inside
            ' cases, the empty result and the logged errors, fall back to this value or to the
            ' explicit False assignments at the end.
            fuera_apert = False
            ' Weekday with a first day of 2 (Monday) numbers Monday as 1 through Sunday as 7. That
            ' matches the order of the lun, mar, mie, jue, vie, sab and dom column prefixes in the
            ' day blocks. Example: on a Wednesday it yields 3, so only the mie_ columns are read.
            Dim weekDayName1 As Integer = Weekday(Now, 2)
            ' The value goes to UTC and back with ToLocalTime, so the comparison uses the local
            ' clock time.
            Dim horaActual9 As System.DateTime = Now.ToUniversalTime()
            ' Formatting to HH:mm:ss and converting the text back to Date drops the calendar date
            ' and any fraction of a second. hora_actual9 and every bound built the same way share
            ' one base date, so they compare purely by time of day. Example: 16:05:30.7 today
            ' becomes 16:05:30 on that base date.
            Dim hora_actual9 As Date = Format(horaActual9.ToLocalTime(), "HH:mm:ss")
            rs9 = New ADODB.Recordset
            Dim cmd9 As New ADODB.Command
            ' Runs on the module's shared connection dbs, which must already be open; otherwise
            ' the Open call below throws into the outer Catch and the result is False.
            cmd9.ActiveConnection = dbs
            ' The two question marks are filled by position from the parameters appended next, in
            ' that order, so reordering the Append calls would swap the account and partition
            ' values.
            cmd9.CommandText = "select * from horario where cuenta_mst = ? and num_part = ?"
            ' Len of Nothing or of an empty string is 0, and Math.Max keeps the declared parameter
            ' size at 1 or more. Appending "" turns a Nothing argument into an empty string, so a
            ' parameter value is never Nothing.
            cmd9.Parameters.Append(cmd9.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta_m9)), cuenta_m9 & ""))
            cmd9.Parameters.Append(cmd9.CreateParameter("num_part", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(num_part_m9)), num_part_m9 & ""))
            ' Only the first matching row is read, so if several rows match, the others are ignored.
            rs9.Open(cmd9, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' With no matching row the function skips all window tests, goes straight to the
            ' cleanup and returns False. A partition without a schedule is therefore never
            ' reported as outside hours.
            If Not rs9.EOF Then
                Try
                    ' Both bounds start at DateTime.MinValue, which is 00:00:00 on the same base
                    ' date as the formatted times. If the opening is never set, min_ap >
                    ' hora_actual9 can never be true. If the close is never set, any time after
                    ' midnight counts as past the close. Neither bound is reset before window 2
                    ' runs.
                    Dim min_ap As System.DateTime = System.DateTime.MinValue
                    Dim max_ci As System.DateTime = System.DateTime.MinValue
                    ' Becomes True only when today's window 1 test completes without ruling the
                    ' time outside. A thrown exception or an inactive window 1 leaves it False,
                    ' which routes control to the window 2 section.
                    Dim dentro1 As Boolean = False
                    ' activo1 is read as text and must equal exactly "True"; a boolean True field
                    ' converts to that string. Null or any other value skips window 1 entirely and
                    ' falls through to the window 2 section.
                    If IsDBNull(rs9.Fields("activo1").Value) = False Then
                        If rs9.Fields("activo1").Value.ToString = "True" Then
                            ' Only the block whose number equals weekDayName1 runs. The seven
                            ' blocks differ only in the column prefix and the day number in the
                            ' log text, so any change to the rule has to be repeated in all seven,
                            ' and in the seven window 2 blocks as well.
                            If weekDayName1 = 1 Then
                                Try
                                    ' The opening counts only when it is not null and does not
                                    ' format to 00:00:00. Midnight is treated like null, so a
                                    ' window cannot open at exactly midnight.
                                    If (IsDBNull(rs9.Fields("lun_ap1").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(rs9.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                    End If
                                    ' When ret_ing_lun is set and not midnight, the lower bound
                                    ' becomes the RestarHoras result for the opening and that
                                    ' value, replacing the plain opening. This test does not check
                                    ' that the opening is set. The result must parse as a date or
                                    ' time, or the Catch below abandons the block.
                                    If (IsDBNull(rs9.Fields("ret_ing_lun").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(RestarHoras(rs9.Fields("lun_ap1").Value.ToString, rs9.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                    ' A null or midnight close leaves max_ci at its starting
                                    ' value, so any time after midnight fails the upper check.
                                    If (IsDBNull(rs9.Fields("lun_ci1").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        max_ci = Format(System.DateTime.Parse(rs9.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                    End If
                                    ' Outside when the opening is unset or midnight, when it is
                                    ' earlier than the lower bound, or when it is later than the
                                    ' close. Both bounds are inclusive. Example: opening 09:00:00,
                                    ' close 18:00:00, no allowance. Then 08:59:59 is outside,
                                    ' 09:00:00 and 18:00:00 are inside, and 18:00:01 is outside.
                                    ' OrElse skips the parse when the opening is null.
                                    If ((IsDBNull(rs9.Fields("lun_ap1").Value) = True) OrElse (Format(System.DateTime.Parse(rs9.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss"))) Or (min_ap > hora_actual9) Or (max_ci < hora_actual9) Then
                                        ' An outside time goes on to window 2 only when activo2 is
                                        ' "True" and the time is past window 1's close. A time
                                        ' before window 1's opening returns True without looking
                                        ' at window 2. Example, with window 1 09:00:00 to 13:00:00
                                        ' and window 2 active: 08:00:00 returns True here, while
                                        ' 14:00:00 jumps to sgte0.
                                        If IsDBNull(rs9.Fields("activo2").Value) = False Then
                                            If (rs9.Fields("activo2").Value.ToString = "True") AndAlso (max_ci < hora_actual9) Then
                                                GoTo sgte0
                                            End If
                                        End If
                                        ' Closes and releases the recordset before returning True,
                                        ' because Exit Function skips the cleanup at the end of
                                        ' the function.
                                        rs9.Close()
                                        rs9 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    ' Reached only when the opening is set and the time lies
                                    ' between the two bounds. Setting the flag makes the check
                                    ' after the day blocks return False and skip window 2.
                                    dentro1 = True
                                Catch exc As Exception
                                    ' A parse failure in any of this day's fields is logged with
                                    ' the account and partition, and evaluation continues. dentro1
                                    ' stays False, so window 2 decides if it is active; otherwise
                                    ' the function returns False.
                                    Err.Clear()
                                    errors_log(exc.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If
                            ' Tuesday, read from the mar_ columns and ret_ing_mar, with the same
                            ' rules as Monday.
                            If weekDayName1 = 2 Then
                                Try
                                    If (IsDBNull(rs9.Fields("mar_ap1").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(rs9.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("ret_ing_mar").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(RestarHoras(rs9.Fields("mar_ap1").Value.ToString, rs9.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("mar_ci1").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        max_ci = Format(System.DateTime.Parse(rs9.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                    End If
                                    ' Or between the groups evaluates all three comparisons; only
                                    ' the OrElse inside the first group short-circuits. That
                                    ' OrElse keeps DateTime.Parse from running on a null opening.
                                    If ((IsDBNull(rs9.Fields("mar_ap1").Value) = True) OrElse (Format(System.DateTime.Parse(rs9.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss"))) Or (min_ap > hora_actual9) Or (max_ci < hora_actual9) Then
                                        If IsDBNull(rs9.Fields("activo2").Value) = False Then
                                            If (rs9.Fields("activo2").Value.ToString = "True") AndAlso (max_ci < hora_actual9) Then
                                                ' GoTo leaves the Try block for the label after the
                                                ' day blocks, which Visual Basic allows because the
                                                ' label is outside the Try. dentro1 = True is
                                                ' skipped, so window 2 is evaluated.
                                                GoTo sgte0
                                            End If
                                        End If
                                        rs9.Close()
                                        rs9 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True
                                Catch exc As Exception
                                    Err.Clear()
                                    errors_log(exc.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If
                            ' Wednesday, read from the mie_ columns and ret_ing_mie.
                            If weekDayName1 = 3 Then
                                Try
                                    If (IsDBNull(rs9.Fields("mie_ap1").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(rs9.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("ret_ing_mie").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(RestarHoras(rs9.Fields("mie_ap1").Value.ToString, rs9.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("mie_ci1").Value) = False) AndAlso (rs9.Fields("mie_ci1").Value.ToString <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        max_ci = Format(System.DateTime.Parse(rs9.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((IsDBNull(rs9.Fields("mie_ap1").Value) = True) OrElse (Format(System.DateTime.Parse(rs9.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss"))) Or (min_ap > hora_actual9) Or (max_ci < hora_actual9) Then
                                        If IsDBNull(rs9.Fields("activo2").Value) = False Then
                                            If (rs9.Fields("activo2").Value.ToString = "True") AndAlso (max_ci < hora_actual9) Then
                                                GoTo sgte0
                                            End If
                                        End If
                                        rs9.Close()
                                        rs9 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True
                                Catch exc As Exception
                                    Err.Clear()
                                    errors_log(exc.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If
                            ' Thursday, read from the jue_ columns and ret_ing_jue.
                            If weekDayName1 = 4 Then
                                Try
                                    If (IsDBNull(rs9.Fields("jue_ap1").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(rs9.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("ret_ing_jue").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ' Because this replacement runs after the plain opening is
                                        ' taken, a set ret_ing_jue always wins over jue_ap1 as the
                                        ' lower bound.
                                        min_ap = Format(System.DateTime.Parse(RestarHoras(rs9.Fields("jue_ap1").Value.ToString, rs9.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("jue_ci1").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        max_ci = Format(System.DateTime.Parse(rs9.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                    End If
                                    ' Worked case: with jue_ap1 10:00:00, jue_ci1 14:00:00 and no
                                    ' ret_ing_jue, a time of 14:00:01 is outside. It jumps to
                                    ' window 2 if activo2 is "True"; otherwise it returns True.
                                    If ((IsDBNull(rs9.Fields("jue_ap1").Value) = True) OrElse (Format(System.DateTime.Parse(rs9.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss"))) Or (min_ap > hora_actual9) Or (max_ci < hora_actual9) Then
                                        If IsDBNull(rs9.Fields("activo2").Value) = False Then
                                            If (rs9.Fields("activo2").Value.ToString = "True") AndAlso (max_ci < hora_actual9) Then
                                                GoTo sgte0
                                            End If
                                        End If
                                        rs9.Close()
                                        rs9 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True
                                Catch exc As Exception
                                    Err.Clear()
                                    errors_log(exc.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If
                            ' Friday, read from the vie_ columns and ret_ing_vie.
                            If weekDayName1 = 5 Then
                                Try
                                    If (IsDBNull(rs9.Fields("vie_ap1").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(rs9.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("ret_ing_vie").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(RestarHoras(rs9.Fields("vie_ap1").Value.ToString, rs9.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("vie_ci1").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        max_ci = Format(System.DateTime.Parse(rs9.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                    End If
                                    ' If vie_ap1 is null, the first group is true whatever the
                                    ' bounds are. The jump to window 2 then depends only on max_ci
                                    ' < hora_actual9, which also holds when vie_ci1 is unset and
                                    ' the time is after midnight.
                                    If ((IsDBNull(rs9.Fields("vie_ap1").Value) = True) OrElse (Format(System.DateTime.Parse(rs9.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss"))) Or (min_ap > hora_actual9) Or (max_ci < hora_actual9) Then
                                        If IsDBNull(rs9.Fields("activo2").Value) = False Then
                                            If (rs9.Fields("activo2").Value.ToString = "True") AndAlso (max_ci < hora_actual9) Then
                                                GoTo sgte0
                                            End If
                                        End If
                                        rs9.Close()
                                        rs9 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True
                                Catch exc As Exception
                                    Err.Clear()
                                    errors_log(exc.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If
                            ' Saturday, read from the sab_ columns and ret_ing_sab.
                            If weekDayName1 = 6 Then
                                Try
                                    If (IsDBNull(rs9.Fields("sab_ap1").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(rs9.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("ret_ing_sab").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(RestarHoras(rs9.Fields("sab_ap1").Value.ToString, rs9.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("sab_ci1").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        max_ci = Format(System.DateTime.Parse(rs9.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((IsDBNull(rs9.Fields("sab_ap1").Value) = True) OrElse (Format(System.DateTime.Parse(rs9.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss"))) Or (min_ap > hora_actual9) Or (max_ci < hora_actual9) Then
                                        If IsDBNull(rs9.Fields("activo2").Value) = False Then
                                            If (rs9.Fields("activo2").Value.ToString = "True") AndAlso (max_ci < hora_actual9) Then
                                                GoTo sgte0
                                            End If
                                        End If
                                        ' Same early exit as the other days: the recordset is
                                        ' released here because the shared cleanup below is
                                        ' bypassed.
                                        rs9.Close()
                                        rs9 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True
                                Catch exc As Exception
                                    Err.Clear()
                                    errors_log(exc.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If
                            ' Sunday is 7 with Monday as the first day, read from the dom_ columns
                            ' and ret_ing_dom.
                            If weekDayName1 = 7 Then
                                Try
                                    If (IsDBNull(rs9.Fields("dom_ap1").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(rs9.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("ret_ing_dom").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(RestarHoras(rs9.Fields("dom_ap1").Value.ToString, rs9.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("dom_ci1").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        max_ci = Format(System.DateTime.Parse(rs9.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((IsDBNull(rs9.Fields("dom_ap1").Value) = True) OrElse (Format(System.DateTime.Parse(rs9.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss"))) Or (min_ap > hora_actual9) Or (max_ci < hora_actual9) Then
                                        If IsDBNull(rs9.Fields("activo2").Value) = False Then
                                            If (rs9.Fields("activo2").Value.ToString = "True") AndAlso (max_ci < hora_actual9) Then
                                                GoTo sgte0
                                            End If
                                        End If
                                        rs9.Close()
                                        rs9 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True
                                Catch exc As Exception
                                    Err.Clear()
                                    ' The log text names window 1 and day 7, and the account and
                                    ' partition, to identify which block failed.
                                    errors_log(exc.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If
                        End If
                    End If
                    ' A time inside today's window 1 is inside hours; window 2 is not evaluated.
                    If dentro1 Then
                        rs9.Close()
                        rs9 = Nothing
                        Exit Function
                    End If
' Reached in two ways: by the jump from a window 1 block, or by falling through whenever window 1
' is inactive or failed to parse. In both cases window 2 is evaluated next.
sgte0:
                    ' Control arrives here either by a jump, where activo2 is already known to be
                    ' "True", or by falling through. If window 2 is null or not "True", no test
                    ' runs and the function ends in the cleanup with False.
                    If IsDBNull(rs9.Fields("activo2").Value) = False Then
                        If rs9.Fields("activo2").Value.ToString = "True" Then
                            ' Monday's second window uses lun_ap2 and lun_ci2 but shares
                            ' ret_ing_lun with window 1.
                            If weekDayName1 = 1 Then
                                Try
                                    ' A set opening overwrites whatever min_ap window 1 left, so
                                    ' window 1's lower bound does not leak into this test.
                                    If (IsDBNull(rs9.Fields("lun_ap2").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(rs9.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("ret_ing_lun").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ' The same ret_ing_lun value replaces the lower bound
                                        ' here, computed this time from lun_ap2.
                                        min_ap = Format(System.DateTime.Parse(RestarHoras(rs9.Fields("lun_ap2").Value.ToString, rs9.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                    ' If lun_ci2 is null or midnight, max_ci keeps the value from
                                    ' window 1, or the starting value if window 1 did not set it.
                                    ' After a jump that value is already below the current time,
                                    ' so this test then returns True.
                                    If (IsDBNull(rs9.Fields("lun_ci2").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        max_ci = Format(System.DateTime.Parse(rs9.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                    End If
                                    ' Window 2 has no further fallback, so outside here means
                                    ' True. A time inside sets no flag; it falls out of the blocks
                                    ' to the final cleanup and returns False. Example: window 2
                                    ' 15:00:00 to 19:00:00 and a time of 16:00:00 gives neither
                                    ' 15:00:00 > 16:00:00 nor 19:00:00 < 16:00:00, so the result
                                    ' is False.
                                    If ((IsDBNull(rs9.Fields("lun_ap2").Value) = True) OrElse (Format(System.DateTime.Parse(rs9.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss"))) Or (min_ap > hora_actual9) Or (max_ci < hora_actual9) Then
                                        rs9.Close()
                                        rs9 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch exc As Exception
                                    ' A failure in a window 2 block is logged and the block is
                                    ' abandoned. Nothing sets True, so the function returns False
                                    ' for that day.
                                    Err.Clear()
                                    errors_log(exc.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If
                            ' Tuesday, second window, with mar_ap2, mar_ci2 and ret_ing_mar.
                            If weekDayName1 = 2 Then
                                Try
                                    If (IsDBNull(rs9.Fields("mar_ap2").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(rs9.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("ret_ing_mar").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(RestarHoras(rs9.Fields("mar_ap2").Value.ToString, rs9.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("mar_ci2").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        max_ci = Format(System.DateTime.Parse(rs9.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                    End If
                                    ' Worked case: after a jump from window 1 closing at 13:00:00,
                                    ' with mar_ap2 15:00:00 and mar_ci2 19:00:00, a time of
                                    ' 14:00:00 fails 15:00:00 > 14:00:00 and returns True.
                                    If ((IsDBNull(rs9.Fields("mar_ap2").Value) = True) OrElse (Format(System.DateTime.Parse(rs9.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss"))) Or (min_ap > hora_actual9) Or (max_ci < hora_actual9) Then
                                        rs9.Close()
                                        rs9 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch exc As Exception
                                    Err.Clear()
                                    errors_log(exc.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If
                            ' Wednesday, second window, with mie_ap2, mie_ci2 and ret_ing_mie.
                            If weekDayName1 = 3 Then
                                Try
                                    If (IsDBNull(rs9.Fields("mie_ap2").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(rs9.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("ret_ing_mie").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(RestarHoras(rs9.Fields("mie_ap2").Value.ToString, rs9.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("mie_ci2").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        max_ci = Format(System.DateTime.Parse(rs9.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((IsDBNull(rs9.Fields("mie_ap2").Value) = True) OrElse (Format(System.DateTime.Parse(rs9.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss"))) Or (min_ap > hora_actual9) Or (max_ci < hora_actual9) Then
                                        rs9.Close()
                                        rs9 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch exc As Exception
                                    Err.Clear()
                                    errors_log(exc.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If
                            ' Thursday, second window, with jue_ap2, jue_ci2 and ret_ing_jue.
                            If weekDayName1 = 4 Then
                                Try
                                    If (IsDBNull(rs9.Fields("jue_ap2").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(rs9.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("ret_ing_jue").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(RestarHoras(rs9.Fields("jue_ap2").Value.ToString, rs9.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("jue_ci2").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        max_ci = Format(System.DateTime.Parse(rs9.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((IsDBNull(rs9.Fields("jue_ap2").Value) = True) OrElse (Format(System.DateTime.Parse(rs9.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss"))) Or (min_ap > hora_actual9) Or (max_ci < hora_actual9) Then
                                        rs9.Close()
                                        rs9 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch exc As Exception
                                    Err.Clear()
                                    errors_log(exc.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If
                            ' Friday, second window, with vie_ap2, vie_ci2 and ret_ing_vie.
                            If weekDayName1 = 5 Then
                                Try
                                    If (IsDBNull(rs9.Fields("vie_ap2").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(rs9.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("ret_ing_vie").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(RestarHoras(rs9.Fields("vie_ap2").Value.ToString, rs9.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("vie_ci2").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        max_ci = Format(System.DateTime.Parse(rs9.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((IsDBNull(rs9.Fields("vie_ap2").Value) = True) OrElse (Format(System.DateTime.Parse(rs9.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss"))) Or (min_ap > hora_actual9) Or (max_ci < hora_actual9) Then
                                        rs9.Close()
                                        rs9 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch exc As Exception
                                    Err.Clear()
                                    errors_log(exc.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If
                            ' Saturday, second window, with sab_ap2, sab_ci2 and ret_ing_sab.
                            If weekDayName1 = 6 Then
                                Try
                                    If (IsDBNull(rs9.Fields("sab_ap2").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(rs9.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("ret_ing_sab").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(RestarHoras(rs9.Fields("sab_ap2").Value.ToString, rs9.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("sab_ci2").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        max_ci = Format(System.DateTime.Parse(rs9.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((IsDBNull(rs9.Fields("sab_ap2").Value) = True) OrElse (Format(System.DateTime.Parse(rs9.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss"))) Or (min_ap > hora_actual9) Or (max_ci < hora_actual9) Then
                                        rs9.Close()
                                        rs9 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch exc As Exception
                                    Err.Clear()
                                    errors_log(exc.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If
                            ' Sunday, second window, with dom_ap2, dom_ci2 and ret_ing_dom.
                            If weekDayName1 = 7 Then
                                Try
                                    If (IsDBNull(rs9.Fields("dom_ap2").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(rs9.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("ret_ing_dom").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        min_ap = Format(System.DateTime.Parse(RestarHoras(rs9.Fields("dom_ap2").Value.ToString, rs9.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If (IsDBNull(rs9.Fields("dom_ci2").Value) = False) AndAlso (Format(System.DateTime.Parse(rs9.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        max_ci = Format(System.DateTime.Parse(rs9.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                    End If
                                    ' A null or midnight dom_ap2 makes the first group true, so an
                                    ' active window 2 without an opening always reports outside.
                                    If ((IsDBNull(rs9.Fields("dom_ap2").Value) = True) OrElse (Format(System.DateTime.Parse(rs9.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(System.DateTime.Parse("00:00:00"), "HH:mm:ss"))) Or (min_ap > hora_actual9) Or (max_ci < hora_actual9) Then
                                        rs9.Close()
                                        rs9 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch exc As Exception
                                    Err.Clear()
                                    errors_log(exc.Message, "Servicio Eventos - Module2.9 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m9 & " -  num_part: " & num_part_m9)
                                End Try
                            End If
                        End If
                    End If
                Catch exc2 As Exception
                    ' Catches failures outside the day blocks, such as reading the activo1 or
                    ' activo2 fields. These go to the event log rather than errors_log, and
                    ' control continues to the cleanup, so the result is False.
                    Err.Clear()
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " & exc2.Message)
                End Try
            End If
            ' Common exit for every path that did not return True: no row, a time inside a window,
            ' inactive windows, or the error above. A State above zero means the recordset is
            ' still open, since the closed state is 0.
            If Not rs9 Is Nothing Then
                If rs9.State > 0 Then
                    rs9.Close()
                End If
                rs9 = Nothing
            End If
            ' Any path reaching this line returns False.
            fuera_apert = False
        Catch ex As Exception
            ' Outer handler for failures before or around the query, such as building the command
            ' or opening the recordset. rs9 may still be Nothing or already closed, so both
            ' conditions are checked before closing.
            If Not rs9 Is Nothing Then
                If rs9.State > 0 Then
                    rs9.Close()
                End If
                rs9 = Nothing
            End If
            ' Logs only the function name, because the account and partition are added only by the
            ' day-level handlers.
            errors_log(ex.Message, "Servicio Eventos - Module2.9 - fuera_apert")
            Err.Clear()
            ' An unexpected failure is reported as inside hours, the same as every other non-True
            ' path.
            fuera_apert = False
        End Try
    End Function
End Module
