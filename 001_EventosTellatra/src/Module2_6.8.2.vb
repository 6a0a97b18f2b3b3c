' Decides whether the current local time falls outside the opening schedule that the horario table
' keeps for one account and partition, and returns True only from explicit out-of-hours branches.
' The function reads one row and takes today's day number and the time of day. It runs the one
' matching day block in the range 1 section and, when needed, the matching block in the range 2
' section. Both sections share the bounds m and h, and a GoTo to the pasa label carries a late
' range 1 miss over to range 2. Each early return closes the recordset itself, every other path
' ends at a common cleanup that returns False, and failures are logged instead of raised.
Imports ADODB

Partial Module Module2_6
    ''' <summary>
    ''' Returns True when the current local time lies outside today's opening schedule stored in
    ''' horario for this account and partition. Range 1 uses the ..._ap1/..._ci1 fields when activo1
    ''' is "True", and range 2 uses ..._ap2/..._ci2 when activo2 is "True". The ret_ing_ fields hold
    ''' the early-entry margin for each day. Errors are logged and give False.
    ''' </summary>
    Private Function fuera_apert(cuenta_m6 As String, num_part_m6 As String) As Boolean
        ' Declared before the outer Try so the outer Catch can still reach the recordset and close
        ' it when the query, or anything after it, fails.
        Dim conx As Recordset = Nothing

        ' The outer Try covers opening the query and everything after it. The inner Try further
        ' down covers only the schedule checks, so a failed query goes straight to the outer Catch
        ' and is logged there.
        Try
            ' Every path returns explicitly, so this only sets the default result.
            fuera_apert = False

            ' Monday is 1 through Sunday is 7, and the day blocks below rely on this numbering.
            Dim dow_ As Integer = Weekday(Now, FirstDayOfWeek.Monday)
            ' m holds today's opening (or the value derived from the margin) and h holds the
            ' closing. Both start at midnight and are overwritten only by a field that is present
            ' and not 00:00:00. The same variables serve range 2, so range 2 keeps range 1's
            ' values for any of its fields that are null or midnight.
            Dim k, m As Date
            Dim now__ As DateTime = Now
            ' Converting to UTC and back to local gives the same local clock time, so k is in
            ' local time.
            now__ = now__.ToUniversalTime
            ' k keeps only the time of day. Formatting to "HH:mm:ss" and converting back to Date
            ' gives that time on Date's default day, e.g. 14:05:30 on 1/1/0001. m and h are built
            ' the same way, so m > k and h < k compare times of day only.
            k = Format(now__.ToLocalTime, "HH:mm:ss")

            ' dbs is passed as the active connection. The dynamic cursor and optimistic lock would
            ' allow updates, but this function only reads fields from the current row and never
            ' writes to it.
            conx = New Recordset
            ' Single quotes in both keys are doubled so they stay inside the SQL string literals.
            ' Only the current (first) row is read, so any further rows for the same account and
            ' partition are ignored.
            conx.Open("select * from horario where cuenta_mst = '" + Replace(cuenta_m6, "'", "''") + "' and num_part = '" + Replace(num_part_m6, "'", "''") + "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)


            ' With no schedule row, the event is never reported as out of hours.
            If Not conx.EOF Then

                ' Errors raised outside a per-day Try, such as reading the activo1 or activo2
                ' fields, land in this inner Catch. It logs them and lets execution go on to the
                ' normal cleanup, so the outer Catch is left for setup, the query and the final
                ' cleanup.
                Try

                    ' h lives inside the inner Try, so it exists only for this row's checks and is
                    ' shared by the range 1 and range 2 sections. m is declared above and plays
                    ' the same shared role.
                    Dim h As New Date
                    ' Nothing for a Date is midnight on Date's default day. This is the same value
                    ' that an unset closing leaves in h.
                    h = Nothing
                    ' Set only when today's range 1 block finishes without returning, that is,
                    ' when the opening field is set and k lies from m through h inclusive. It
                    ' stays False when range 1 is inactive, when the day block threw, or when
                    ' control left through GoTo.
                    Dim dentro1 As Boolean = False

                    'verifica rango activo 1
                    If Not IsDBNull(conx.Fields("activo1").Value) Then
                        ' The flag is compared as text, so only a value whose ToString is exactly
                        ' "True" enables range 1.
                        If conx.Fields("activo1").Value.ToString = "True" Then
                            '------------------------------------------dia lun
                            If dow_ = 1 Then
                                ' Every weekday block in both ranges follows these same steps with
                                ' its own field prefix. A change to the logic has to be repeated
                                ' in all fourteen blocks to keep the days consistent.
                                Try
                                    ' Each field's text goes through Date.Parse, which follows the
                                    ' current culture. Text that does not parse as a date or time
                                    ' throws, and the Catch of this day block takes the exception.
                                    If Not IsDBNull(conx.Fields("lun_ap1").Value) Then
                                        ' A stored time of 00:00:00 means not set. Comparing the
                                        ' formatted strings ignores any date part the field
                                        ' carries.
                                        If Format(Date.Parse(conx.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' When lun_ap1 is null or midnight, m keeps its
                                            ' earlier value. That does not matter for range 1,
                                            ' because the range test below checks the field itself
                                            ' for null or midnight and treats the day as out of
                                            ' range.
                                            m = CDate(Format(Date.Parse(conx.Fields("lun_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' This step must stay after the opening step. It overwrites m,
                                    ' so whenever both are set the margin result replaces the
                                    ' plain opening time.
                                    If Not IsDBNull(conx.Fields("ret_ing_lun").Value) Then
                                        ' The margin step runs even when the opening field holds
                                        ' 00:00:00. Its result then replaces m, but the range test
                                        ' still reports out of range, because that test looks at
                                        ' the opening field directly and not at m.
                                        If Format(Date.Parse(conx.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' RestarHoras receives the raw opening field and the
                                            ' margin, and its result becomes m. The same ret_ing_
                                            ' field is used for both ranges of a day.
                                            m = CDate(Format(Date.Parse(RestarHoras(conx.Fields("lun_ap1").Value.ToString, conx.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' When the closing is null or 00:00:00, h is left at its
                                    ' previous value, which is midnight unless a range 1 value
                                    ' carried over.
                                    If Not IsDBNull(conx.Fields("lun_ci1").Value) Then
                                        ' Only the opening is moved by the ret_ing_ margin, and
                                        ' the closing is taken as stored.
                                        If Format(Date.Parse(conx.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Times are compared within a single day only. A
                                            ' closing earlier than the opening, such as 22:00 to
                                            ' 06:00, leaves no time inside the range: 23:00 gives
                                            ' h < k, and 03:00 gives m > k.
                                            h = CDate(Format(Date.Parse(conx.Fields("lun_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Out of range 1 when the opening is null or midnight, when
                                    ' now is earlier than m, or when now is later than h. For
                                    ' example, with opening 08:00, closing 18:00, no margin and
                                    ' now 19:15, h < k holds and the event is out of hours. With
                                    ' no closing set, h stays at midnight, so h < k holds for any
                                    ' time after 00:00:00.
                                    If IsDBNull(conx.Fields("lun_ap1").Value) OrElse Format(Date.Parse(conx.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or m > k Or h < k Then

                                        ' With range 2 active, a time past range 1's closing (h <
                                        ' k) jumps to the range 2 check instead of returning True.
                                        ' Any other out-of-range reason returns True at once.
                                        If Not IsDBNull(conx.Fields("activo2").Value) Then
                                            ' activo2 is tested inside the out-of-range branch.
                                            ' For a row whose activo2 is null or not "True", every
                                            ' range 1 miss returns True here.
                                            If conx.Fields("activo2").Value.ToString = "True" Then
                                                ' Only the late case is passed on to range 2. Take
                                                ' range 1 from 08:00 to 12:00 with range 2 active.
                                                ' At 13:00, h < k holds and control jumps to pasa.
                                                ' At 07:00, m > k holds but h < k does not, so True
                                                ' is returned here without looking at range 2.
                                                If h < k Then
                                                    ' Leaves the range 1 blocks directly; the remaining
                                                    ' day tests there would not match anyway, since only
                                                    ' one dow_ value applies.
                                                    GoTo pasa
                                                End If
                                            End If
                                        End If

                                        ' There is no Finally, so every early return closes and
                                        ' releases the recordset itself. Any new return path must
                                        ' do the same.
                                        conx.Close()
                                        conx = Nothing
                                        Return True
                                    End If
                                    ' Reached only when none of the out-of-range conditions held.
                                    ' The bounds are inclusive: with opening 08:00 and closing
                                    ' 18:00, a time of exactly 18:00:00 gives neither m > k nor h
                                    ' < k, so it counts as within hours.
                                    dentro1 = True
                                Catch ex As Exception
                                    ' A failure in one day's check is logged with its range and
                                    ' day and then dropped. Execution goes on to the range 2 check
                                    ' and otherwise ends with False.
                                    Err.Clear()
                                    ' The message names the range and the day number, then the
                                    ' account and partition, so a log line points at the schedule
                                    ' field group that raised the error.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If
                            '-------------------------------------dia martes
                            If dow_ = 2 Then
                                ' Only the block whose number equals dow_ runs, so each call
                                ' executes at most one of the seven range 1 blocks. This one reads
                                ' the mar_ fields.
                                Try
                                    If Not IsDBNull(conx.Fields("mar_ap1").Value) Then
                                        If Format(Date.Parse(conx.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(conx.Fields("mar_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("ret_ing_mar").Value) Then
                                        If Format(Date.Parse(conx.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The order of steps, traced: with mar_ap1 at 09:00
                                            ' and a ret_ing_mar that is not midnight, m first
                                            ' becomes 09:00. It is then replaced by whatever time
                                            ' RestarHoras returns for the two texts, cut to
                                            ' HH:mm:ss. That returned time, not 09:00, is the
                                            ' lower bound compared with k.
                                            m = CDate(Format(Date.Parse(RestarHoras(conx.Fields("mar_ap1").Value.ToString, conx.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("mar_ci1").Value) Then
                                        If Format(Date.Parse(conx.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h = CDate(Format(Date.Parse(conx.Fields("mar_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Or and OrElse share one precedence level and are read left
                                    ' to right. When mar_ap1 is null, the Format and Date.Parse on
                                    ' it are therefore skipped, while m > k and h < k are always
                                    ' evaluated as plain comparisons of two Dates.
                                    If IsDBNull(conx.Fields("mar_ap1").Value) OrElse Format(Date.Parse(conx.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or m > k Or h < k Then

                                        If Not IsDBNull(conx.Fields("activo2").Value) Then
                                            If conx.Fields("activo2").Value.ToString = "True" Then
                                                If h < k Then
                                                    GoTo pasa
                                                End If
                                            End If
                                        End If

                                        conx.Close()
                                        conx = Nothing
                                        Return True
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If
                            '---------------------------dia miercoles
                            If dow_ = 3 Then
                                Try
                                    If Not IsDBNull(conx.Fields("mie_ap1").Value) Then
                                        If Format(Date.Parse(conx.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(conx.Fields("mie_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("ret_ing_mie").Value) Then
                                        If Format(Date.Parse(conx.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' ret_ing_mie is tested on its own. A margin of
                                            ' 00:00:00 counts as no margin, so m keeps the plain
                                            ' mie_ap1 time, and any other margin value makes the
                                            ' RestarHoras result the bound.
                                            m = CDate(Format(Date.Parse(RestarHoras(conx.Fields("mie_ap1").Value.ToString, conx.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("mie_ci1").Value) Then
                                        If conx.Fields("mie_ci1").Value.ToString <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h = CDate(Format(Date.Parse(conx.Fields("mie_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Early case, traced: with mie_ap1 at 08:00, no margin,
                                    ' closing 17:00 and now 07:59:59, m > k holds. Since h < k
                                    ' does not hold, no jump to range 2 is possible, and the block
                                    ' returns True.
                                    If IsDBNull(conx.Fields("mie_ap1").Value) OrElse Format(Date.Parse(conx.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or m > k Or h < k Then

                                        If Not IsDBNull(conx.Fields("activo2").Value) Then
                                            If conx.Fields("activo2").Value.ToString = "True" Then
                                                If h < k Then
                                                    GoTo pasa
                                                End If
                                            End If
                                        End If

                                        conx.Close()
                                        conx = Nothing
                                        Return True
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If
                            '------------------------dia jueves
                            If dow_ = 4 Then
                                Try
                                    If Not IsDBNull(conx.Fields("jue_ap1").Value) Then
                                        If Format(Date.Parse(conx.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(conx.Fields("jue_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("ret_ing_jue").Value) Then
                                        If Format(Date.Parse(conx.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(RestarHoras(conx.Fields("jue_ap1").Value.ToString, conx.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("jue_ci1").Value) Then
                                        If Format(Date.Parse(conx.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h = CDate(Format(Date.Parse(conx.Fields("jue_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If IsDBNull(conx.Fields("jue_ap1").Value) OrElse Format(Date.Parse(conx.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or m > k Or h < k Then

                                        If Not IsDBNull(conx.Fields("activo2").Value) Then
                                            If conx.Fields("activo2").Value.ToString = "True" Then
                                                If h < k Then
                                                    ' Carry-over, traced: Thursday range 1 runs from
                                                    ' 08:00 to 12:00, and range 2 is active with jue_ap2
                                                    ' at 15:00 and jue_ci2 at 19:00. At 13:00, h < k
                                                    ' holds, so control jumps to pasa. The range 2 block
                                                    ' then sets m to 15:00 and h to 19:00, finds m > k,
                                                    ' and returns True.
                                                    GoTo pasa
                                                End If
                                            End If
                                        End If

                                        conx.Close()
                                        conx = Nothing
                                        Return True
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If
                            '--------------------------dia vie
                            If dow_ = 5 Then
                                Try
                                    If Not IsDBNull(conx.Fields("vie_ap1").Value) Then
                                        If Format(Date.Parse(conx.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(conx.Fields("vie_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("ret_ing_vie").Value) Then
                                        If Format(Date.Parse(conx.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' RestarHoras receives the field texts as read, not
                                            ' the formatted values. Its return value must parse
                                            ' with Date.Parse, or this day block's Catch takes
                                            ' over.
                                            m = CDate(Format(Date.Parse(RestarHoras(conx.Fields("vie_ap1").Value.ToString, conx.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("vie_ci1").Value) Then
                                        If Format(Date.Parse(conx.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h = CDate(Format(Date.Parse(conx.Fields("vie_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If IsDBNull(conx.Fields("vie_ap1").Value) OrElse Format(Date.Parse(conx.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or m > k Or h < k Then

                                        If Not IsDBNull(conx.Fields("activo2").Value) Then
                                            If conx.Fields("activo2").Value.ToString = "True" Then
                                                If h < k Then
                                                    GoTo pasa
                                                End If
                                            End If
                                        End If

                                        conx.Close()
                                        conx = Nothing
                                        Return True
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If
                            '------------------------dia sabado
                            If dow_ = 6 Then
                                Try
                                    If Not IsDBNull(conx.Fields("sab_ap1").Value) Then
                                        If Format(Date.Parse(conx.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(conx.Fields("sab_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("ret_ing_sab").Value) Then
                                        If Format(Date.Parse(conx.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(RestarHoras(conx.Fields("sab_ap1").Value.ToString, conx.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("sab_ci1").Value) Then
                                        If Format(Date.Parse(conx.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' With sab_ci1 stored as 23:59:59, h < k never holds,
                                            ' since k is at most 23:59:59. This is how a range can
                                            ' stay open to the end of the day when 00:00:00 counts
                                            ' as unset.
                                            h = CDate(Format(Date.Parse(conx.Fields("sab_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If IsDBNull(conx.Fields("sab_ap1").Value) OrElse Format(Date.Parse(conx.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or m > k Or h < k Then

                                        If Not IsDBNull(conx.Fields("activo2").Value) Then
                                            If conx.Fields("activo2").Value.ToString = "True" Then
                                                If h < k Then
                                                    GoTo pasa
                                                End If
                                            End If
                                        End If

                                        conx.Close()
                                        conx = Nothing
                                        Return True
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If
                            '--------------------------dia domingo
                            If dow_ = 7 Then
                                Try
                                    If Not IsDBNull(conx.Fields("dom_ap1").Value) Then
                                        If Format(Date.Parse(conx.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(conx.Fields("dom_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("ret_ing_dom").Value) Then
                                        If Format(Date.Parse(conx.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(RestarHoras(conx.Fields("dom_ap1").Value.ToString, conx.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("dom_ci1").Value) Then
                                        If Format(Date.Parse(conx.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h = CDate(Format(Date.Parse(conx.Fields("dom_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' When dom_ap1 is null, the first term sends this block into
                                    ' the out-of-range branch at once. With activo2 "True", the
                                    ' jump to range 2 happens only if h, as the dom_ci1 step left
                                    ' it, is earlier than now.
                                    If IsDBNull(conx.Fields("dom_ap1").Value) OrElse Format(Date.Parse(conx.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or m > k Or h < k Then

                                        If Not IsDBNull(conx.Fields("activo2").Value) Then
                                            If conx.Fields("activo2").Value.ToString = "True" Then
                                                If h < k Then
                                                    GoTo pasa
                                                End If
                                            End If
                                        End If

                                        conx.Close()
                                        conx = Nothing
                                        Return True
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If
                        End If
                    End If
                    ' A time inside today's range 1 is within hours; range 2 is not checked.
                    If dentro1 Then
                        conx.Close()
                        conx = Nothing
                        Return False
                    End If
' Reached by GoTo from a range 1 check, and also by falling through when range 1 is inactive or
' its check failed.
pasa:

                    ' Range 2 is checked whenever activo2 is "True", whether or not range 1 is
                    ' active.
                    If Not IsDBNull(conx.Fields("activo2").Value) Then
                        If conx.Fields("activo2").Value.ToString = "True" Then
                            '---------------------------------------dia lunes
                            If dow_ = 1 Then
                                ' On the GoTo path, m and h still hold today's range 1 bound
                                ' values when range 2 starts. When range 1 was inactive, both are
                                ' still at midnight.
                                Try
                                    If Not IsDBNull(conx.Fields("lun_ap2").Value) Then
                                        If Format(Date.Parse(conx.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(conx.Fields("lun_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("ret_ing_lun").Value) Then
                                        If Format(Date.Parse(conx.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(RestarHoras(conx.Fields("lun_ap2").Value.ToString, conx.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("lun_ci2").Value) Then
                                        If Format(Date.Parse(conx.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h = CDate(Format(Date.Parse(conx.Fields("lun_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Unlike range 1, being out of range 2 returns True with no
                                    ' further check.
                                    If IsDBNull(conx.Fields("lun_ap2").Value) OrElse Format(Date.Parse(conx.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or m > k Or h < k Then

                                        ' Carry-over, traced: range 1 runs from 08:00 to 12:00,
                                        ' range 2 opens at 15:00, and lun_ci2 is left at 00:00:00.
                                        ' At 16:00, m is 15:00 but h keeps range 1's 12:00, so h <
                                        ' k holds and this branch returns True.
                                        conx.Close()
                                        conx = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If
                            '-------------------------------------dia martes
                            If dow_ = 2 Then
                                Try
                                    If Not IsDBNull(conx.Fields("mar_ap2").Value) Then
                                        If Format(Date.Parse(conx.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(conx.Fields("mar_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("ret_ing_mar").Value) Then
                                        If Format(Date.Parse(conx.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(RestarHoras(conx.Fields("mar_ap2").Value.ToString, conx.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("mar_ci2").Value) Then
                                        If Format(Date.Parse(conx.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h = CDate(Format(Date.Parse(conx.Fields("mar_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Inside range 2 the test simply fails and the block ends.
                                    ' With range 2 from 15:00 to 19:00 and now 16:00, neither m >
                                    ' k nor h < k holds, nothing returns, and control runs on to
                                    ' the cleanup that returns False.
                                    If IsDBNull(conx.Fields("mar_ap2").Value) OrElse Format(Date.Parse(conx.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or m > k Or h < k Then

                                        conx.Close()
                                        conx = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If
                            '---------------------------dia miercoles
                            If dow_ = 3 Then
                                Try
                                    If Not IsDBNull(conx.Fields("mie_ap2").Value) Then
                                        If Format(Date.Parse(conx.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(conx.Fields("mie_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("ret_ing_mie").Value) Then
                                        If Format(Date.Parse(conx.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(RestarHoras(conx.Fields("mie_ap2").Value.ToString, conx.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("mie_ci2").Value) Then
                                        If Format(Date.Parse(conx.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h = CDate(Format(Date.Parse(conx.Fields("mie_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If IsDBNull(conx.Fields("mie_ap2").Value) OrElse Format(Date.Parse(conx.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or m > k Or h < k Then

                                        conx.Close()
                                        conx = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    ' A range 2 failure has no later check to fall back on, so a
                                    ' failing range 2 block always ends the call with False.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If
                            '------------------------dia jueves
                            If dow_ = 4 Then
                                Try
                                    If Not IsDBNull(conx.Fields("jue_ap2").Value) Then
                                        If Format(Date.Parse(conx.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(conx.Fields("jue_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("ret_ing_jue").Value) Then
                                        If Format(Date.Parse(conx.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(RestarHoras(conx.Fields("jue_ap2").Value.ToString, conx.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("jue_ci2").Value) Then
                                        If Format(Date.Parse(conx.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h = CDate(Format(Date.Parse(conx.Fields("jue_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If IsDBNull(conx.Fields("jue_ap2").Value) OrElse Format(Date.Parse(conx.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or m > k Or h < k Then

                                        conx.Close()
                                        conx = Nothing
                                        ' The range 2 result does not depend on how control
                                        ' arrived. A range 1 miss that jumped here and a range 1
                                        ' that never ran reach the same test with whatever m and h
                                        ' hold.
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If
                            '--------------------------dia vie
                            If dow_ = 5 Then
                                Try
                                    ' Range 2 alone, traced: with activo1 not "True", m and h
                                    ' start at midnight. A vie_ap2 of 09:00 and a vie_ci2 of 17:00
                                    ' replace both, so the result depends only on these two fields
                                    ' and the ret_ing_vie margin.
                                    If Not IsDBNull(conx.Fields("vie_ap2").Value) Then
                                        If Format(Date.Parse(conx.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(conx.Fields("vie_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("ret_ing_vie").Value) Then
                                        If Format(Date.Parse(conx.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(RestarHoras(conx.Fields("vie_ap2").Value.ToString, conx.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("vie_ci2").Value) Then
                                        If Format(Date.Parse(conx.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h = CDate(Format(Date.Parse(conx.Fields("vie_ci2").Value.ToString), "HH:mm:ss"))
                                        End If

                                    End If

                                    If IsDBNull(conx.Fields("vie_ap2").Value) OrElse Format(Date.Parse(conx.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or m > k Or h < k Then

                                        conx.Close()
                                        conx = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If
                            '------------------------dia sabado
                            If dow_ = 6 Then
                                Try
                                    If Not IsDBNull(conx.Fields("sab_ap2").Value) Then
                                        If Format(Date.Parse(conx.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(conx.Fields("sab_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("ret_ing_sab").Value) Then
                                        If Format(Date.Parse(conx.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(RestarHoras(conx.Fields("sab_ap2").Value.ToString, conx.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("sab_ci2").Value) Then
                                        If Format(Date.Parse(conx.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h = CDate(Format(Date.Parse(conx.Fields("sab_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If IsDBNull(conx.Fields("sab_ap2").Value) OrElse Format(Date.Parse(conx.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or m > k Or h < k Then

                                        conx.Close()
                                        conx = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If
                            '--------------------------dia domingo
                            If dow_ = 7 Then
                                Try
                                    If Not IsDBNull(conx.Fields("dom_ap2").Value) Then
                                        If Format(Date.Parse(conx.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(conx.Fields("dom_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("ret_ing_dom").Value) Then
                                        If Format(Date.Parse(conx.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            m = CDate(Format(Date.Parse(RestarHoras(conx.Fields("dom_ap2").Value.ToString, conx.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(conx.Fields("dom_ci2").Value) Then
                                        If Format(Date.Parse(conx.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            h = CDate(Format(Date.Parse(conx.Fields("dom_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' With range 1 from 08:00 to 12:00 and range 2 from 15:00 to
                                    ' 19:00, a time of 10:00 never gets here, because range 1
                                    ' returns False first. A time of 14:00 arrives through GoTo
                                    ' and is out, because 15:00 > 14:00.
                                    If IsDBNull(conx.Fields("dom_ap2").Value) OrElse Format(Date.Parse(conx.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or m > k Or h < k Then

                                        conx.Close()
                                        conx = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If
                        End If
                    End If

                Catch ex As Exception
                    ' Err.Clear resets the Visual Basic Err object, so this handled failure leaves
                    ' no error state for later code that consults Err.
                    Err.Clear()
                    ' Failures outside the per-day checks go to eventlog_control instead of
                    ' errors_log. Execution then reaches the cleanup below and returns False.
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " & ex.Message)
                End Try

            End If

            ' Every early return closes conx and sets it to Nothing before leaving. On the paths
            ' that reach this point, conx is therefore still the opened recordset.
            If conx IsNot Nothing Then
                ' State 0 means closed. The check keeps Close from being called on a recordset
                ' that was already closed.
                If conx.State > 0 Then
                    conx.Close()
                End If
                conx = Nothing
            End If

            ' Reached when no row exists, when no checked range reported out of hours, or after a
            ' logged failure. All of these count as within hours.
            Return False

        Catch ex As Exception

            If conx IsNot Nothing Then
                ' Open itself may have failed here, leaving a recordset that never opened, so the
                ' state is checked before closing.
                If conx.State > 0 Then
                    conx.Close()
                End If
                conx = Nothing
            End If

            ' Any failure, including the query itself, is logged and reported as not out of hours.
            ' A failure therefore never yields True.
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - fuera_apert")
            Err.Clear()
            ' The normal path and this Catch both end with False, so the return value alone does
            ' not tell a failed check apart from a time within hours.
            Return False
        End Try
    End Function

End Module
