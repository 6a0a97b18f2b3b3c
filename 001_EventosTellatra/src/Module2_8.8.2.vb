' Decides, for one account and partition, whether the current local time of day lies outside
' today's opening schedule stored in table horario. fuera_apert reads the first matching row and
' picks the current weekday's columns. It tests slot 1 first, and goes on to slot 2 only when now
' is past slot 1's close or slot 1 did not decide. Each slot is an open time, optionally replaced
' by the RestarHoras result for the day's entry delay, and a close time. Both slots pass their
' times through the shared locals ap_time1 and ci_time1. A True result closes the recordset itself
' and leaves through the salir label, while every other path, including logged failures, ends with
' False.
Partial Module Module2_8

    ''' <summary>
    ''' Returns True when the current local time falls outside today's schedule for the partition in
    ''' table horario. Returns False when there is no schedule row, when no rule matches, or when a
    ''' read or the query fails. Only the first matching row is read.
    ''' </summary>
    Private Function fuera_apert(ByVal cuenta_m8 As String, ByVal num_part_m8 As String) As Boolean
        ' Declared outside the Try so that the outer Catch can still see the recordset, close it
        ' and release it after a failure in the query or anywhere below.
        Dim RS_t As ADODB.Recordset
        Try
            ' Starting at False means that any exit which never sets True returns False. This
            ' includes the Exit Function taken when slot 1 contains now.
            fuera_apert = False


            ' With Monday as the first day, Monday is 1 and Sunday is 7. This number picks the
            ' lun_, mar_, mie_, jue_, vie_, sab_ or dom_ columns below, and only the block
            ' matching it runs.
            Dim weekInt_h As Integer = Weekday(Now(), FirstDayOfWeek.Monday)
            ' Holds the current time of day. Every schedule test below compares against this one
            ' value, so the clock is read once per call and slot 1 and slot 2 are judged at the
            ' same instant.
            Dim horaTemp As Date

            ' The round trip through ToUniversalTime and ToLocalTime brings the value back to
            ' local time, which is the clock the schedule columns are compared against.
            Dim horaTemp_u As Date = Now()
            horaTemp_u = horaTemp_u.ToUniversalTime
            ' Assigning the "HH:mm:ss" text back to a Date drops the calendar date and keeps only
            ' the time of day. For example, 14:05:30 today becomes 14:05:30 on the default date.
            ' Every schedule time below is built the same way, so all comparisons look at time of
            ' day only, on the machine's local clock.
            horaTemp = Format(horaTemp_u.ToLocalTime, "HH:mm:ss")
            ' A new recordset is created on each call. It is closed on every path that leaves the
            ' function, either just before a True result, before the Exit Function, or in one of
            ' the cleanup blocks at the end.
            RS_t = New ADODB.Recordset
            ' Doubling single quotes keeps a quote in the account or partition text inside its SQL
            ' string literal. The cursor is read-only and the row is never updated.
            RS_t.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m8, "'", "''") & "' and num_part = '" & Replace(num_part_m8, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' With no schedule row the function ends with False, so an account without a schedule
            ' is never reported as outside.
            If Not RS_t.EOF Then
                ' This inner handler catches failures that happen outside the per-day Try blocks,
                ' such as reading activo1 or activo2 or closing the recordset. Such a failure is
                ' reported through the event log, not errors_log, and the function still returns
                ' False.
                Try
                    ' Both variables start as Nothing, which for Date is 00:00:00 on the default
                    ' date. If today's close time is null or midnight, ci_time1 stays at 00:00:00,
                    ' so any later time of day counts as past closing.
                    Dim ap_time1 As Date : ap_time1 = Nothing
                    Dim ci_time1 As Date : ci_time1 = Nothing
                    ' Set only when today's slot 1 test finishes without finding the time outside.
                    ' A day block that throws, or a slot 1 that is off, leaves it False, so
                    ' execution then falls through to the slot 2 checks.
                    Dim dentro1 As Boolean = False


                    ' Throughout, a zero time (00:00:00) in an open, close or entry-delay column
                    ' is treated as not set and never replaces the running values.
                    If Not IsDBNull(RS_t.Fields("activo1").Value) Then
                        ' Only a value whose text is exactly "True" enables the slot. A Boolean
                        ' True converts to that text.
                        If RS_t.Fields("activo1").Value.ToString = "True" Then
                            If weekInt_h = 1 Then 'lunes
                                Try
                                    ' Date.Parse reads the field's text under the current culture.
                                    ' The column therefore has to hold a value whose ToString that
                                    ' culture can read back; anything else throws, and the Catch
                                    ' below logs it.
                                    If Not IsDBNull(RS_t.Fields("lun_ap1").Value) Then
                                        ' Comparing formatted time-of-day strings ignores any date
                                        ' part in the stored value. A column holding a full date
                                        ' with 00:00:00 as its time still counts as not set.
                                        If Format(Date.Parse(RS_t.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' ap_time1 receives the formatted text, which converts
                                            ' back to a Date holding only the time of day. This
                                            ' matches how horaTemp was built, so the comparison
                                            ' below is between times of day.
                                            ap_time1 = Format(Date.Parse(RS_t.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' When a non-midnight entry delay exists, the opening time
                                    ' becomes the result of RestarHoras applied to the open time
                                    ' and the delay. This replaces the plain open time set just
                                    ' above, so this step must stay after it.
                                    If Not IsDBNull(RS_t.Fields("ret_ing_lun").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The raw lun_ap1 text is passed here even when the
                                            ' open time was midnight and was skipped above. In
                                            ' that case the outside test below still matches,
                                            ' because it checks lun_ap1 itself for midnight, so
                                            ' this derived value does not decide the result. The
                                            ' RestarHoras result is fed to Date.Parse, so it must
                                            ' be text that Date.Parse accepts.
                                            ap_time1 = Format(Date.Parse(RestarHoras(RS_t.Fields("lun_ap1").Value.ToString, RS_t.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("lun_ci1").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Worked case: lun_ap1 08:00:00, ret_ing_lun null,
                                            ' lun_ci1 18:00:00 and now 12:30:00 give ap_time1
                                            ' 08:00:00 and ci_time1 18:00:00. Neither time test
                                            ' matches, so dentro1 becomes True and the function
                                            ' returns False.
                                            ci_time1 = Format(Date.Parse(RS_t.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Slot 1 counts as outside when the open time is null or
                                    ' midnight, when now is before the opening, or when now is
                                    ' past the close. Both boundaries count as inside: with
                                    ' 08:00:00 to 18:00:00, 18:00:00 is inside and 18:00:01 is
                                    ' outside. A slot whose close is earlier than its open, such
                                    ' as 22:00 to 06:00, meets one of the two time tests at every
                                    ' hour, so the whole day counts as outside.
                                    If IsDBNull(RS_t.Fields("lun_ap1").Value) OrElse Format(Date.Parse(RS_t.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or (ap_time1 > horaTemp) Or (ci_time1 < horaTemp) Then
                                        ' activo2 is read here only to choose between jumping to
                                        ' slot 2 and returning True at once. If it is null or not
                                        ' True, every outside case of slot 1 returns True.
                                        If Not IsDBNull(RS_t.Fields("activo2").Value) Then
                                            If RS_t.Fields("activo2").Value.ToString = "True" Then
                                                ' Slot 2 is checked from here only when now is past
                                                ' slot 1's close. A time before slot 1's opening
                                                ' returns True without looking at slot 2, so slot 2
                                                ' is expected to lie later in the day than slot 1.
                                                If ci_time1 < horaTemp Then
                                                    ' The jump leaves this Try block with the recordset
                                                    ' still open, because slot 2 reads its fields.
                                                    ' ap_time1 and ci_time1 still hold slot 1's values
                                                    ' when revisa_2 starts.
                                                    GoTo revisa_2
                                                End If
                                            End If
                                        End If
                                        RS_t.Close()
                                        RS_t = Nothing
                                        fuera_apert = True
                                        ' Jumping to salir skips the final False assignment, so
                                        ' the function returns the True just set. The recordset is
                                        ' closed here because the jump also skips the cleanup
                                        ' below.
                                        GoTo salir
                                    End If
                                    ' Reached only when lun_ap1 is set and not midnight, and now
                                    ' lies between ap_time1 and ci_time1, both ends included.
                                    dentro1 = True
                                Catch ex As Exception
                                    ' A failure in one day's block is logged and not rethrown.
                                    ' Execution continues to the slot 2 check, and if nothing else
                                    ' matches, the result is False.
                                    Err.Clear()
                                    ' The log text carries "dia 1" together with the account and
                                    ' partition, so an entry can be traced to the Monday block and
                                    ' to the row that caused it.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If

                            ' Same steps as the Monday block, using the mar_ columns and
                            ' ret_ing_mar.
                            If weekInt_h = 2 Then 'martes
                                Try
                                    ' As on Monday, a null or midnight mar_ap1 leaves ap_time1 at
                                    ' its start value of 00:00:00, and the outside test below then
                                    ' decides from the column itself.
                                    If Not IsDBNull(RS_t.Fields("mar_ap1").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_time1 = Format(Date.Parse(RS_t.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("ret_ing_mar").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' This runs after the plain open time is stored. When
                                            ' ret_ing_mar is set, ap_time1 therefore holds only
                                            ' the RestarHoras result and not mar_ap1.
                                            ap_time1 = Format(Date.Parse(RestarHoras(RS_t.Fields("mar_ap1").Value.ToString, RS_t.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("mar_ci1").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci_time1 = Format(Date.Parse(RS_t.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Worked case: mar_ap1 09:00:00, mar_ci1 13:00:00 and activo2
                                    ' True. At 15:00:00, ci_time1 is earlier than now, so the code
                                    ' jumps to revisa_2. At 07:30:00, ap_time1 is later than now,
                                    ' so the function returns True without looking at slot 2.
                                    If IsDBNull(RS_t.Fields("mar_ap1").Value) OrElse Format(Date.Parse(RS_t.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or (ap_time1 > horaTemp) Or (ci_time1 < horaTemp) Then
                                        If Not IsDBNull(RS_t.Fields("activo2").Value) Then
                                            If RS_t.Fields("activo2").Value.ToString = "True" Then
                                                ' This repeats only the close half of the test
                                                ' above, which separates "past slot 1" from "before
                                                ' slot 1 or slot 1 unset". If mar_ap1 and mar_ci1
                                                ' are both null, ci_time1 stays 00:00:00, which is
                                                ' earlier than any later time, so slot 2 is still
                                                ' checked.
                                                If ci_time1 < horaTemp Then
                                                    GoTo revisa_2
                                                End If
                                            End If
                                        End If
                                        RS_t.Close()
                                        RS_t = Nothing
                                        ' Each True result in this function is set just before a
                                        ' GoTo salir, after the recordset has been closed.
                                        fuera_apert = True
                                        GoTo salir
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    ' "dia 2" in the text marks the Tuesday block of slot 1.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If

                            ' Same steps as the Monday block, using the mie_ columns and
                            ' ret_ing_mie.
                            If weekInt_h = 3 Then 'miercoles
                                Try
                                    ' The Wednesday values go into the same ap_time1 and ci_time1
                                    ' locals. Only one weekday block runs per call, so no other
                                    ' day's values can be left in them.
                                    If Not IsDBNull(RS_t.Fields("mie_ap1").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_time1 = Format(Date.Parse(RS_t.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("ret_ing_mie").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' When ret_ing_mie is set, this overwrites the plain
                                            ' mie_ap1 value stored just above, so these two steps
                                            ' must keep their order.
                                            ap_time1 = Format(Date.Parse(RestarHoras(RS_t.Fields("mie_ap1").Value.ToString, RS_t.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("mie_ci1").Value) Then
                                        If RS_t.Fields("mie_ci1").Value.ToString <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci_time1 = Format(Date.Parse(RS_t.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Worked case: mie_ap1 08:00:00, mie_ci1 17:00:00 and now
                                    ' 07:30:00. ap_time1 is later than now, so the test matches.
                                    ' ci_time1 is not earlier than now, so the jump to slot 2 is
                                    ' skipped and the result is True even when slot 2 is enabled.
                                    If IsDBNull(RS_t.Fields("mie_ap1").Value) OrElse (Format(Date.Parse(RS_t.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss")) Or (ap_time1 > horaTemp) Or (ci_time1 < horaTemp) Then
                                        If Not IsDBNull(RS_t.Fields("activo2").Value) Then
                                            If RS_t.Fields("activo2").Value.ToString = "True" Then
                                                If ci_time1 < horaTemp Then
                                                    ' Jumping from inside this Try block to revisa_2,
                                                    ' which sits in the enclosing Try, is allowed in
                                                    ' Visual Basic. A failure after the jump is then
                                                    ' handled by the enclosing handler or by the slot 2
                                                    ' day block.
                                                    GoTo revisa_2
                                                End If
                                            End If
                                        End If
                                        RS_t.Close()
                                        RS_t = Nothing
                                        fuera_apert = True
                                        GoTo salir
                                    End If
                                    ' Reaching this line means Wednesday's slot 1 contains now.
                                    ' The check after the weekday blocks then closes the recordset
                                    ' and returns False.
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    ' "dia 3" in the text marks the Wednesday block of slot 1.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If

                            ' Same steps as the Monday block, using the jue_ columns and
                            ' ret_ing_jue.
                            If weekInt_h = 4 Then 'jueves
                                Try
                                    ' Each column is read several times in this block, and each
                                    ' read goes through Fields again. A value that cannot be
                                    ' parsed throws at the first read that parses it, which is the
                                    ' step just below.
                                    If Not IsDBNull(RS_t.Fields("jue_ap1").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_time1 = Format(Date.Parse(RS_t.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("ret_ing_jue").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' When ret_ing_jue is set, ap_time1 holds only the
                                            ' RestarHoras result, and the plain jue_ap1 value
                                            ' stored above is lost.
                                            ap_time1 = Format(Date.Parse(RestarHoras(RS_t.Fields("jue_ap1").Value.ToString, RS_t.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("jue_ci1").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci_time1 = Format(Date.Parse(RS_t.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Worked case with no entry delay: jue_ap1 08:00:00 and
                                    ' jue_ci1 null. ci_time1 stays 00:00:00, so any later time
                                    ' tests as past the close. At exactly 00:00:00, ap_time1 is
                                    ' later than now. Either way an enabled slot with a null close
                                    ' is never inside.
                                    If IsDBNull(RS_t.Fields("jue_ap1").Value) OrElse (Format(Date.Parse(RS_t.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss")) Or (ap_time1 > horaTemp) Or (ci_time1 < horaTemp) Then
                                        If Not IsDBNull(RS_t.Fields("activo2").Value) Then
                                            If RS_t.Fields("activo2").Value.ToString = "True" Then
                                                If ci_time1 < horaTemp Then
                                                    ' Only now past the close leads to slot 2. A null or
                                                    ' midnight open with a set close, checked before
                                                    ' that close, returns True directly.
                                                    GoTo revisa_2
                                                End If
                                            End If
                                        End If
                                        RS_t.Close()
                                        RS_t = Nothing
                                        fuera_apert = True
                                        GoTo salir
                                    End If
                                    ' Reached only when Thursday's slot 1 contains now, both ends
                                    ' included.
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    ' "dia 4" in the text marks the Thursday block of slot 1.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If

                            ' Same steps as the Monday block, using the vie_ columns and
                            ' ret_ing_vie.
                            If weekInt_h = 5 Then 'viernes
                                Try
                                    ' The Friday block has the same shape as the others. A change
                                    ' to the outside rule has to be made in all seven slot 1
                                    ' blocks to keep the weekdays consistent.
                                    If Not IsDBNull(RS_t.Fields("vie_ap1").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_time1 = Format(Date.Parse(RS_t.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("ret_ing_vie").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The vie_ap1 text is read again here rather than
                                            ' reused from ap_time1, so RestarHoras receives the
                                            ' column exactly as stored.
                                            ap_time1 = Format(Date.Parse(RestarHoras(RS_t.Fields("vie_ap1").Value.ToString, RS_t.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("vie_ci1").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci_time1 = Format(Date.Parse(RS_t.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Worked case: vie_ap1 07:00:00, vie_ci1 15:00:00 and now
                                    ' 15:00:00. ci_time1 equals now, so it is not earlier, and
                                    ' ap_time1 is earlier, so nothing matches and Friday slot 1
                                    ' counts as inside.
                                    If IsDBNull(RS_t.Fields("vie_ap1").Value) OrElse (Format(Date.Parse(RS_t.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss")) Or (ap_time1 > horaTemp) Or (ci_time1 < horaTemp) Then
                                        If Not IsDBNull(RS_t.Fields("activo2").Value) Then
                                            If RS_t.Fields("activo2").Value.ToString = "True" Then
                                                ' At 15:00:01 in the same case, ci_time1 is earlier
                                                ' than now. The jump then happens only when activo2
                                                ' is True; otherwise the function returns True.
                                                If ci_time1 < horaTemp Then
                                                    GoTo revisa_2
                                                End If
                                            End If
                                        End If
                                        RS_t.Close()
                                        RS_t = Nothing
                                        fuera_apert = True
                                        ' The jump skips the cleanup blocks at the end of the
                                        ' outer Try, so the function's result is the True set on
                                        ' the line above.
                                        GoTo salir
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    ' "dia 5" in the text marks the Friday block of slot 1.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If

                            ' Same steps as the Monday block, using the sab_ columns and
                            ' ret_ing_sab.
                            If weekInt_h = 6 Then 'sabado
                                Try
                                    ' Saturday uses the sab_ columns. The row read is the same for
                                    ' every weekday; only the column names change with weekInt_h.
                                    If Not IsDBNull(RS_t.Fields("sab_ap1").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_time1 = Format(Date.Parse(RS_t.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("ret_ing_sab").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The delay column is per weekday, here ret_ing_sab,
                                            ' and is applied to the open time only. The close time
                                            ' is never adjusted.
                                            ap_time1 = Format(Date.Parse(RestarHoras(RS_t.Fields("sab_ap1").Value.ToString, RS_t.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("sab_ci1").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci_time1 = Format(Date.Parse(RS_t.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(RS_t.Fields("sab_ap1").Value) OrElse (Format(Date.Parse(RS_t.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss")) Or (ap_time1 > horaTemp) Or (ci_time1 < horaTemp) Then
                                        ' When activo2 is off, for example for a Saturday with a
                                        ' single slot, any outside case of slot 1 returns True
                                        ' without reaching revisa_2.
                                        If Not IsDBNull(RS_t.Fields("activo2").Value) Then
                                            If RS_t.Fields("activo2").Value.ToString = "True" Then
                                                If ci_time1 < horaTemp Then
                                                    GoTo revisa_2
                                                End If
                                            End If
                                        End If
                                        RS_t.Close()
                                        RS_t = Nothing
                                        fuera_apert = True
                                        GoTo salir
                                    End If
                                    ' Reached only when Saturday's slot 1 contains now.
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    ' "dia 6" in the text marks the Saturday block of slot 1.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If

                            ' Same steps as the Monday block, using the dom_ columns and
                            ' ret_ing_dom.
                            If weekInt_h = 7 Then 'domingo
                                ' With FirstDayOfWeek.Monday, weekInt_h is 7 only on Sunday, so
                                ' this is the last block that can run for slot 1.
                                Try
                                    If Not IsDBNull(RS_t.Fields("dom_ap1").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_time1 = Format(Date.Parse(RS_t.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("ret_ing_dom").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' As on the other days, the dom_ap1 text goes to
                                            ' RestarHoras with ret_ing_dom, and the result is
                                            ' parsed and reduced to its time of day.
                                            ap_time1 = Format(Date.Parse(RestarHoras(RS_t.Fields("dom_ap1").Value.ToString, RS_t.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("dom_ci1").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci_time1 = Format(Date.Parse(RS_t.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The same outside test as the other days. A null dom_ap1
                                    ' matches at once through OrElse, so Date.Parse is never
                                    ' called on a null open time.
                                    If IsDBNull(RS_t.Fields("dom_ap1").Value) OrElse (Format(Date.Parse(RS_t.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss")) Or (ap_time1 > horaTemp) Or (ci_time1 < horaTemp) Then
                                        If Not IsDBNull(RS_t.Fields("activo2").Value) Then
                                            If RS_t.Fields("activo2").Value.ToString = "True" Then
                                                If ci_time1 < horaTemp Then
                                                    ' For a Sunday with slot 1 08:00:00 to 12:00:00 and
                                                    ' now 13:00:00, the jump is taken only when activo2
                                                    ' is True.
                                                    GoTo revisa_2
                                                End If
                                            End If
                                        End If
                                        RS_t.Close()
                                        RS_t = Nothing
                                        fuera_apert = True
                                        GoTo salir
                                    End If
                                    ' Reached only when Sunday's slot 1 contains now.
                                    dentro1 = True
                                Catch ex As Exception
                                    ' Err.Clear resets the Err object here as in the other day
                                    ' handlers. The exception itself is reported only through
                                    ' errors_log.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If
                        End If
                    End If
                    ' A time inside today's slot 1 is inside the schedule; slot 2 is not checked.
                    If dentro1 Then
                        ' Closing here matters because Exit Function bypasses the cleanup at the
                        ' end of the outer Try.
                        RS_t.Close()
                        RS_t = Nothing
                        ' The function leaves with the False set at the start, meaning inside the
                        ' schedule. Slot 2 is never read on this path.
                        Exit Function
                    End If
' Execution reaches this point in two ways: by falling through after slot 1 when it is off or its
' check failed, or by the jump when now is past slot 1's close. Slot 2 reuses ap_time1 and ci_time1. A null or midnight slot-2 open
' or close therefore leaves the slot-1 value (or the 00:00:00 start value) in place.
revisa_2:
                    ' The jump to revisa_2 happens only when activo2 was True, so this check
                    ' matters for the fall-through path. With both slots off, nothing matches and
                    ' the result is False.
                    If Not IsDBNull(RS_t.Fields("activo2").Value) Then
                        If RS_t.Fields("activo2").Value.ToString = "True" Then

                            ' Worked case: slot 1 08:00:00 to 12:00:00 and slot 2 14:00:00 to
                            ' 18:00:00 with no delay. At 13:00:00, slot 1 jumps here and ap_time1
                            ' 14:00:00 is later than now, so the result is True. At 15:00:00, slot
                            ' 2 contains now, nothing matches and the result is False.
                            If weekInt_h = 1 Then 'lunes
                                Try
                                    If Not IsDBNull(RS_t.Fields("lun_ap2").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The open time is overwritten only when lun_ap2 is
                                            ' set and not midnight. Otherwise ap_time1 keeps slot
                                            ' 1's value, but the test below then matches on
                                            ' lun_ap2 itself.
                                            ap_time1 = Format(Date.Parse(RS_t.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Slot 2 reads the same ret_ing_ column as slot 1 for the day.
                                    ' There is one entry delay per weekday, not one per slot.
                                    If Not IsDBNull(RS_t.Fields("ret_ing_lun").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The lun_ap2 text is passed even when it is null or
                                            ' midnight. In that case the outside test still
                                            ' matches on the column, so the derived value does not
                                            ' decide the result.
                                            ap_time1 = Format(Date.Parse(RestarHoras(RS_t.Fields("lun_ap2").Value.ToString, RS_t.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("lun_ci2").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' A null or midnight lun_ci2 leaves slot 1's close in
                                            ' ci_time1. When execution jumped here, that close is
                                            ' earlier than now, so the test below matches and the
                                            ' result is True.
                                            ci_time1 = Format(Date.Parse(RS_t.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' This is the same outside test as slot 1. Since no further
                                    ' slot exists, a match returns True directly.
                                    If IsDBNull(RS_t.Fields("lun_ap2").Value) OrElse Format(Date.Parse(RS_t.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or (ap_time1 > horaTemp) Or (ci_time1 < horaTemp) Then
                                        RS_t.Close()
                                        RS_t = Nothing
                                        fuera_apert = True
                                        ' Only the slot 2 block for today can run, so this is the
                                        ' last place where Monday can yield True.
                                        GoTo salir
                                    End If
                                Catch ex As Exception
                                    ' A failure here is logged and not rethrown. With no later
                                    ' slot to try, the function goes on to return False.
                                    Err.Clear()
                                    ' "activo 2 - dia 1" in the text marks the Monday block of
                                    ' slot 2.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If

                            ' Same steps as the Monday slot 2 block, using mar_ap2, mar_ci2 and
                            ' ret_ing_mar.
                            If weekInt_h = 2 Then 'martes
                                Try
                                    ' Tuesday slot 2 follows the Monday slot 2 steps, writing into
                                    ' the same locals that slot 1 may have filled.
                                    If Not IsDBNull(RS_t.Fields("mar_ap2").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_time1 = Format(Date.Parse(RS_t.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("ret_ing_mar").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' ret_ing_mar is applied to the slot 2 open time as
                                            ' well, so the same delay shifts both Tuesday slots.
                                            ap_time1 = Format(Date.Parse(RestarHoras(RS_t.Fields("mar_ap2").Value.ToString, RS_t.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("mar_ci2").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci_time1 = Format(Date.Parse(RS_t.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' With mar_ap2 null, IsDBNull short-circuits the test, so the
                                    ' result is True whenever execution reaches this block with
                                    ' slot 2 enabled.
                                    If IsDBNull(RS_t.Fields("mar_ap2").Value) OrElse (Format(Date.Parse(RS_t.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss")) Or (ap_time1 > horaTemp) Or (ci_time1 < horaTemp) Then
                                        RS_t.Close()
                                        RS_t = Nothing
                                        fuera_apert = True
                                        ' The recordset is already closed and released, so the
                                        ' jump skips the cleanup without leaving it open.
                                        GoTo salir
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' "activo 2 - dia 2" in the text marks the Tuesday block of
                                    ' slot 2.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If

                            If weekInt_h = 3 Then 'miercoles
                                Try
                                    ' Wednesday slot 2 reads mie_ap2 and mie_ci2 with the same
                                    ' midnight-means-unset rule as slot 1.
                                    If Not IsDBNull(RS_t.Fields("mie_ap2").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_time1 = Format(Date.Parse(RS_t.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("ret_ing_mie").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_time1 = Format(Date.Parse(RestarHoras(RS_t.Fields("mie_ap2").Value.ToString, RS_t.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("mie_ci2").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci_time1 = Format(Date.Parse(RS_t.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Worked case: mie_ap2 15:00:00, mie_ci2 19:00:00 and now
                                    ' 19:30:00. ci_time1 is earlier than now, so the result is
                                    ' True. With no third slot, a time after slot 2's close is
                                    ' always outside.
                                    If IsDBNull(RS_t.Fields("mie_ap2").Value) OrElse (Format(Date.Parse(RS_t.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss")) Or (ap_time1 > horaTemp) Or (ci_time1 < horaTemp) Then
                                        RS_t.Close()
                                        RS_t = Nothing
                                        fuera_apert = True
                                        GoTo salir
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' "activo 2 - dia 3" in the text marks the Wednesday block of
                                    ' slot 2.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If

                            If weekInt_h = 4 Then 'jueves
                                Try
                                    ' Thursday slot 2 follows the same steps, using jue_ap2,
                                    ' jue_ci2 and ret_ing_jue.
                                    If Not IsDBNull(RS_t.Fields("jue_ap2").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_time1 = Format(Date.Parse(RS_t.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("ret_ing_jue").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_time1 = Format(Date.Parse(RestarHoras(RS_t.Fields("jue_ap2").Value.ToString, RS_t.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("jue_ci2").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci_time1 = Format(Date.Parse(RS_t.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Both ends of slot 2 count as inside, as in slot 1. With
                                    ' jue_ap2 14:00:00 and now 14:00:00, ap_time1 is not later
                                    ' than now.
                                    If IsDBNull(RS_t.Fields("jue_ap2").Value) OrElse (Format(Date.Parse(RS_t.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss")) Or (ap_time1 > horaTemp) Or (ci_time1 < horaTemp) Then
                                        RS_t.Close()
                                        RS_t = Nothing
                                        fuera_apert = True
                                        GoTo salir
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' "activo 2 - dia 4" in the text marks the Thursday block of
                                    ' slot 2.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If

                            If weekInt_h = 5 Then 'viernes
                                Try
                                    ' Friday slot 2 follows the same steps, using vie_ap2, vie_ci2
                                    ' and ret_ing_vie.
                                    If Not IsDBNull(RS_t.Fields("vie_ap2").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_time1 = Format(Date.Parse(RS_t.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("ret_ing_vie").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_time1 = Format(Date.Parse(RestarHoras(RS_t.Fields("vie_ap2").Value.ToString, RS_t.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("vie_ci2").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci_time1 = Format(Date.Parse(RS_t.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' A slot 2 whose close is earlier than its open meets one of
                                    ' the time tests at every hour, just as for slot 1, so it is
                                    ' never inside.
                                    If IsDBNull(RS_t.Fields("vie_ap2").Value) OrElse (Format(Date.Parse(RS_t.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss")) Or (ap_time1 > horaTemp) Or (ci_time1 < horaTemp) Then
                                        RS_t.Close()
                                        RS_t = Nothing
                                        fuera_apert = True
                                        GoTo salir
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' "activo 2 - dia 5" in the text marks the Friday block of
                                    ' slot 2.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If

                            If weekInt_h = 6 Then 'sabado
                                Try
                                    ' Saturday slot 2 follows the same steps, using sab_ap2,
                                    ' sab_ci2 and ret_ing_sab.
                                    If Not IsDBNull(RS_t.Fields("sab_ap2").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_time1 = Format(Date.Parse(RS_t.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("ret_ing_sab").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_time1 = Format(Date.Parse(RestarHoras(RS_t.Fields("sab_ap2").Value.ToString, RS_t.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("sab_ci2").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci_time1 = Format(Date.Parse(RS_t.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Reached either after slot 1's close, or after a Saturday
                                    ' slot 1 that was off or threw, in which case ap_time1 and
                                    ' ci_time1 may still be 00:00:00 before the slot 2 values are
                                    ' stored.
                                    If IsDBNull(RS_t.Fields("sab_ap2").Value) OrElse (Format(Date.Parse(RS_t.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss")) Or (ap_time1 > horaTemp) Or (ci_time1 < horaTemp) Then
                                        RS_t.Close()
                                        RS_t = Nothing
                                        fuera_apert = True
                                        GoTo salir
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' "activo 2 - dia 6" in the text marks the Saturday block of
                                    ' slot 2.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If

                            If weekInt_h = 7 Then 'domingo
                                Try
                                    ' Sunday slot 2 follows the same steps, using dom_ap2, dom_ci2
                                    ' and ret_ing_dom.
                                    If Not IsDBNull(RS_t.Fields("dom_ap2").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_time1 = Format(Date.Parse(RS_t.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("ret_ing_dom").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ap_time1 = Format(Date.Parse(RestarHoras(RS_t.Fields("dom_ap2").Value.ToString, RS_t.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not IsDBNull(RS_t.Fields("dom_ci2").Value) Then
                                        If Format(Date.Parse(RS_t.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ci_time1 = Format(Date.Parse(RS_t.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' This is the last test in the function that can yield True.
                                    ' Any path past it ends in the cleanup and returns False.
                                    If IsDBNull(RS_t.Fields("dom_ap2").Value) OrElse (Format(Date.Parse(RS_t.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss")) Or (ap_time1 > horaTemp) Or (ci_time1 < horaTemp) Then
                                        RS_t.Close()
                                        RS_t = Nothing
                                        fuera_apert = True
                                        GoTo salir
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' "activo 2 - dia 7" in the text marks the Sunday block of
                                    ' slot 2.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If
                        End If
                    End If

                Catch ex As Exception
                    ' The Err object is reset before the entry is written, so the handled failure
                    ' does not remain in Err.Number after the function returns.
                    Err.Clear()
                    ' This failure goes to the Windows event log rather than to errors_log. The
                    ' function then goes on to return False.
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " & ex.Message)
                End Try
            End If

            ' This point is reached only when no rule returned True. A State above 0 means the
            ' recordset is still open and must be closed.
            If Not RS_t Is Nothing Then
                ' Both the fall-through path and a failure caught by the inner handler can arrive
                ' here with the recordset still open, so its state is checked before closing.
                If RS_t.State > 0 Then
                    RS_t.Close()
                End If
                ' Releasing the reference here leaves RS_t as Nothing, so the outer Catch would
                ' skip its own cleanup.
                RS_t = Nothing
            End If
            ' When no rule matched, the partition is treated as inside its schedule.
            fuera_apert = False

        Catch ex As Exception
            ' If the query itself failed, the recordset was created but never opened. Its State is
            ' then 0, so it is only released and not closed.
            If Not RS_t Is Nothing Then
                If RS_t.State > 0 Then
                    RS_t.Close()
                End If
                RS_t = Nothing
            End If


            ' Any failure outside the per-day handlers, including the query itself, is logged
            ' here. The partition is then treated as inside its schedule.
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - fuera_apert")
            Err.Clear()
            ' Returning here leaves before the salir label, so the False set on this line is the
            ' result.
            Return False
        End Try
' The True jumps end here, and so does the normal path after the False assignment above. End
' Function returns whatever fuera_apert holds at that moment.
salir:
    End Function

End Module
