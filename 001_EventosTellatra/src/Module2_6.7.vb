Partial Module Module2_6

    ''' <summary>
    ''' Returns True when the current local time falls outside the opening window for the first
    ''' horario row matching cuenta_m6 and num_part_m6. It returns False when the time is inside the
    ''' window, when no row matches, or when an exception reaches the outer handler. Shift 1 is
    ''' tested first. Shift 2 is tested from the label siguiente onward. Every True result closes
    ''' and releases the recordset and jumps to terminar, so the False assignment near the end runs
    ''' only on paths where no branch found the time outside.
    ''' </summary>
    Private Function fuera_apert(ByVal cuenta_m6 As String, ByVal num_part_m6 As String) As Boolean
        ' Declared outside the Try so that both the normal cleanup and the outer Catch can close
        ' and release it.
        Dim rst As ADODB.Recordset
        Try
            ' The result defaults to False and becomes True only in the branches that also jump
            ' straight to terminar.
            fuera_apert = False
            ' With Monday as the first day, Weekday yields 1 for Monday through 7 for Sunday.
            ' Value 1 selects the lun_ columns, 2 mar_, 3 mie_, 4 jue_, 5 vie_, 6 sab_ and 7 dom_.
            Dim dia_sem As Integer = Weekday((Now), FirstDayOfWeek.Monday)
            Dim hora_actual As Date
            Dim dt As DateTime = Now
            dt = dt.ToUniversalTime()
            ' The UTC round trip gives back local time, and only the "HH:mm:ss" text is kept.
            ' Assigning that string to a Date produces the time on the default date, the same date
            ' part fecha1 and fecha2 get, so all three compare purely by time of day. For example,
            ' at 17:30:05 hora_actual holds 17:30:05 on 01/01/0001.
            hora_actual = Format(dt.ToLocalTime(), "HH:mm:ss")
            rst = New ADODB.Recordset
            Dim cmd As New ADODB.Command
            ' The query runs on the connection held in dbs, which this method does not open or
            ' close.
            cmd.ActiveConnection = dbs
            ' The two ? placeholders are bound positionally, in the order the parameters are
            ' appended below.
            cmd.CommandText = "select * from horario where cuenta_mst = ? and num_part = ?"
            ' If(cuenta_m6, "") sends an empty string when the argument is Nothing, so the
            ' parameter always has a value. It is a varchar input with size 255.
            cmd.Parameters.Append(cmd.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, If(cuenta_m6, "")))
            ' num_part_m6 is bound the same way as the second placeholder, with Nothing also
            ' becoming an empty string.
            cmd.Parameters.Append(cmd.CreateParameter("num_part", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, If(num_part_m6, "")))
            ' Only the current row is ever read; there is no MoveNext, so when several rows
            ' match, only the first decides the result.
            rst.Open(cmd, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' With no matching row every schedule check is skipped, and the method falls through
            ' to the cleanup and returns False.
            If Not (rst.EOF) Then

                ' fecha1 holds the opening bound and fecha2 the closing bound. As Nothing they
                ' equal midnight on the default date. They are shared by both shifts, so a value
                ' set in shift 1 stays in force in shift 2 unless a shift-2 column overwrites it.
                Dim fecha1 As Date = Nothing
                Dim fecha2 As Date = Nothing
                Dim dentro1 As Boolean = False


                ' An exception that escapes the per-day handlers lands in this Try's Catch, is
                ' written to eventlog_control, and the method then continues to the cleanup,
                ' returning False.
                Try


                    ' Shift 1 is tested only when activo1 is not null and its text is exactly
                    ' "True". Otherwise control goes straight on to siguiente.
                    If Not (IsDBNull(rst.Fields("activo1").Value)) Then
                        If rst.Fields("activo1").Value.ToString = "True" Then

                            ' Monday, shift 1. Each day block assigns fecha1 and fecha2 and then
                            ' applies the same outside-window test.
                            If dia_sem = 1 Then
                                Try
                                    If Not (IsDBNull(rst.Fields("lun_ap1").Value)) Then
                                        ' A time of exactly 00:00:00 is treated as unset, so
                                        ' fecha1 is assigned only for a non-midnight opening.
                                        If Format(Date.Parse(rst.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' The field text is parsed and reformatted to
                                            ' "HH:mm:ss", then converted back to a Date on the
                                            ' default date, matching how hora_actual was built.
                                            fecha1 = Format(Date.Parse(rst.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' When ret_ing_lun holds a non-midnight value, fecha1 is
                                    ' replaced by the time RestarHoras returns for lun_ap1 and
                                    ' that value. A midnight or null value leaves fecha1 as the
                                    ' plain opening.
                                    If Not (IsDBNull(rst.Fields("ret_ing_lun").Value)) Then
                                        If Format(Date.Parse(rst.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' RestarHoras receives the raw field texts. Its result
                                            ' is parsed and reformatted to "HH:mm:ss" so it
                                            ' compares on the same default date as hora_actual.
                                            fecha1 = Format(Date.Parse(RestarHoras(rst.Fields("lun_ap1").Value.ToString, rst.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    ' A null or midnight closing leaves fecha2 unchanged, which
                                    ' before any assignment means midnight.
                                    If Not (IsDBNull(rst.Fields("lun_ci1").Value)) Then
                                        If Format(Date.Parse(rst.Fields("lun_ci1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            fecha2 = Format(Date.Parse(rst.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Outside when the opening is null or midnight, the time is
                                    ' before fecha1, or the time is after fecha2. Both comparisons
                                    ' are strict, so times equal to the opening or the closing
                                    ' count as inside. Example: with 09:00–13:00, 08:45 is outside
                                    ' and 13:00:00 is inside.
                                    If IsDBNull(rst.Fields("lun_ap1").Value) = True OrElse Format(Date.Parse(rst.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or fecha1 > hora_actual Or fecha2 < hora_actual Then

                                        ' Shift 1 alone would report outside, but when activo2 is
                                        ' "True" and the time is past the shift-1 close, the
                                        ' decision is handed over to the shift-2 checks. Being
                                        ' before the opening is not handed over: with 09:00–13:00
                                        ' at 08:00, the result is True regardless of shift 2.
                                        If Not (IsDBNull(rst.Fields("activo2").Value)) Then
                                            If rst.Fields("activo2").Value.ToString = "True" Then
                                                If (fecha2 < hora_actual) Then
                                                    ' Example: shift 1 runs 09:00–13:00 and shift 2 is
                                                    ' active with 16:00–20:00. At 17:30, fecha2 (13:00)
                                                    ' is before 17:30, so control jumps here. Shift 2
                                                    ' then sets 16:00 and 20:00, neither test fires, and
                                                    ' the method returns False.
                                                    GoTo siguiente
                                                End If
                                            End If
                                        End If

                                        ' The recordset is closed and released before the jump,
                                        ' because terminar skips the shared cleanup.
                                        rst.Close()
                                        rst = Nothing
                                        ' True is set and control jumps straight to terminar, so
                                        ' the False assignment at the end is never reached on this
                                        ' path.
                                        fuera_apert = True
                                        GoTo terminar

                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    ' A parse or field error in this day block is logged with the
                                    ' day number, account and partition. Execution then continues
                                    ' past the remaining day checks, which do not match, and
                                    ' reaches siguiente.
                                    Err.Clear()
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If

                            ' Tuesday, shift 1, using the mar_ columns with the same
                            ' assign-then-test pattern as Monday.
                            If dia_sem = 2 Then
                                Try
                                    If Not (IsDBNull(rst.Fields("mar_ap1").Value)) Then
                                        If Format(Date.Parse(rst.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            fecha1 = Format(Date.Parse(rst.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The ret_ing_mar margin, when not midnight, overrides the
                                    ' plain mar_ap1 opening through RestarHoras.
                                    If Not (IsDBNull(rst.Fields("ret_ing_mar").Value)) Then
                                        If Format(Date.Parse(rst.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            fecha1 = Format(Date.Parse(RestarHoras(rst.Fields("mar_ap1").Value.ToString, rst.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    ' The mar_ci1 closing becomes fecha2 only when it is non-null
                                    ' and not midnight.
                                    If Not (IsDBNull(rst.Fields("mar_ci1").Value)) Then
                                        If Format(Date.Parse(rst.Fields("mar_ci1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            fecha2 = Format(Date.Parse(rst.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Example: with 10:00–18:00 on Tuesday and no margin, 18:05 is
                                    ' outside because 18:00 is before 18:05, and 10:00 exactly is
                                    ' inside.
                                    If IsDBNull(rst.Fields("mar_ap1").Value) = True OrElse Format(Date.Parse(rst.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or fecha1 > hora_actual Or fecha2 < hora_actual Then
                                        If Not (IsDBNull(rst.Fields("activo2").Value)) Then
                                            If rst.Fields("activo2").Value.ToString = "True" Then
                                                ' Jumps to the shift-2 test only for times after the
                                                ' shift-1 close. Times before the opening still
                                                ' return True.
                                                If (fecha2 < hora_actual) Then
                                                    GoTo siguiente
                                                End If
                                            End If
                                        End If
                                        ' Closing here is required because terminar bypasses the
                                        ' State check and release at the end.
                                        rst.Close()
                                        rst = Nothing
                                        fuera_apert = True

                                        GoTo terminar

                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The log context names shift 1 and day 2 so entries can be
                                    ' traced to this block.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If

                            ' Wednesday, shift 1, using the mie_ columns.
                            If dia_sem = 3 Then

                                Try
                                    If Not (IsDBNull(rst.Fields("mie_ap1").Value)) Then
                                        If Format(Date.Parse(rst.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            fecha1 = Format(Date.Parse(rst.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    ' ret_ing_mie is also reused later for Wednesday's shift 2, so
                                    ' one margin governs both shifts that day.
                                    If Not (IsDBNull(rst.Fields("ret_ing_mie").Value)) Then
                                        If Format(Date.Parse(rst.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            fecha1 = Format(Date.Parse(RestarHoras(rst.Fields("mie_ap1").Value.ToString, rst.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rst.Fields("mie_ci1").Value)) Then
                                        ' Unlike the other closing checks, the raw field text is
                                        ' compared without parsing. Only text exactly equal to
                                        ' "00:00:00" is treated as unset here, and any other form
                                        ' goes on to Date.Parse.
                                        If rst.Fields("mie_ci1").Value.ToString = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            fecha2 = Format(Date.Parse(rst.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If


                                    ' The opening column is read twice: once to assign fecha1 and
                                    ' again here to detect an unset opening directly.
                                    If IsDBNull(rst.Fields("mie_ap1").Value) = True OrElse Format(Date.Parse(rst.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or fecha1 > hora_actual Or fecha2 < hora_actual Then
                                        If Not (IsDBNull(rst.Fields("activo2").Value)) Then
                                            If rst.Fields("activo2").Value.ToString = "True" Then
                                                ' The hand-over to shift 2 happens only when activo2
                                                ' is non-null and "True" and the time is after
                                                ' fecha2.
                                                If (fecha2 < hora_actual) Then

                                                    GoTo siguiente
                                                End If
                                            End If
                                        End If
                                        ' The recordset is released here because no later line on
                                        ' this path will close it.
                                        rst.Close()
                                        rst = Nothing
                                        fuera_apert = True

                                        GoTo terminar

                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Wednesday shift-1 errors are logged here, and control
                                    ' continues toward siguiente.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If

                            ' Thursday, shift 1, using the jue_ columns.
                            If dia_sem = 4 Then
                                Try
                                    If Not (IsDBNull(rst.Fields("jue_ap1").Value)) Then
                                        If Format(Date.Parse(rst.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            fecha1 = Format(Date.Parse(rst.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not (IsDBNull(rst.Fields("ret_ing_jue").Value)) Then
                                        If Format(Date.Parse(rst.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' Example: for a jue_ap1 of 08:00 with a non-midnight
                                            ' ret_ing_jue, fecha1 becomes whatever time
                                            ' RestarHoras returns for those two texts, not 08:00
                                            ' itself.
                                            fecha1 = Format(Date.Parse(RestarHoras(rst.Fields("jue_ap1").Value.ToString, rst.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    ' The jue_ci1 closing is copied to fecha2 on the same default
                                    ' date used for comparisons.
                                    If Not (IsDBNull(rst.Fields("jue_ci1").Value)) Then
                                        If Format(Date.Parse(rst.Fields("jue_ci1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            fecha2 = Format(Date.Parse(rst.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If


                                    ' Example: with 07:30–15:30 on Thursday, 06:59 is outside
                                    ' through the opening test and 16:00 is outside through the
                                    ' closing test.
                                    If IsDBNull(rst.Fields("jue_ap1").Value) = True OrElse Format(Date.Parse(rst.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or fecha1 > hora_actual Or fecha2 < hora_actual Then
                                        If Not (IsDBNull(rst.Fields("activo2").Value)) Then
                                            If rst.Fields("activo2").Value.ToString = "True" Then
                                                If (fecha2 < hora_actual) Then

                                                    ' The jump leaves the shift-1 Try, so its Catch no
                                                    ' longer applies. Errors in the shift-2 code are
                                                    ' handled by that code's own Try blocks.
                                                    GoTo siguiente
                                                End If
                                            End If
                                        End If
                                        ' Closing before leaving is needed on every True path,
                                        ' since terminar sits after all cleanup code.
                                        rst.Close()
                                        rst = Nothing
                                        fuera_apert = True

                                        GoTo terminar

                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Thursday shift-1 failures are logged here, and the method
                                    ' keeps going to the shift-2 test.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If

                            ' Friday, shift 1, using the vie_ columns.
                            If dia_sem = 5 Then

                                Try
                                    If Not (IsDBNull(rst.Fields("vie_ap1").Value)) Then
                                        If Format(Date.Parse(rst.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            fecha1 = Format(Date.Parse(rst.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If


                                    ' A midnight ret_ing_vie counts as no margin, so fecha1 stays
                                    ' at the vie_ap1 opening.
                                    If Not (IsDBNull(rst.Fields("ret_ing_vie").Value)) Then
                                        If Format(Date.Parse(rst.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            fecha1 = Format(Date.Parse(RestarHoras(rst.Fields("vie_ap1").Value.ToString, rst.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    ' A null vie_ci1 leaves fecha2 at midnight on the default
                                    ' date.
                                    If Not (IsDBNull(rst.Fields("vie_ci1").Value)) Then
                                        If Format(Date.Parse(rst.Fields("vie_ci1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            fecha2 = Format(Date.Parse(rst.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If


                                    ' Example: with 09:00–14:00 on Friday, 14:00:01 is outside
                                    ' because 14:00:00 is before it. With shift 2 active, that
                                    ' case goes to siguiente instead of returning here.
                                    If IsDBNull(rst.Fields("vie_ap1").Value) = True OrElse Format(Date.Parse(rst.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or fecha1 > hora_actual Or fecha2 < hora_actual Then
                                        If Not (IsDBNull(rst.Fields("activo2").Value)) Then
                                            If rst.Fields("activo2").Value.ToString = "True" Then
                                                ' Only the past-close case is handed over. A time
                                                ' before the shift-1 opening returns True even when
                                                ' shift 2 is active.
                                                If (fecha2 < hora_actual) Then

                                                    GoTo siguiente
                                                End If
                                            End If
                                        End If
                                        ' The recordset is closed and released so nothing stays
                                        ' open after the jump.
                                        rst.Close()
                                        rst = Nothing
                                        fuera_apert = True

                                        GoTo terminar

                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Friday shift-1 errors are logged here, and execution falls
                                    ' through to siguiente.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If

                            ' Saturday, shift 1, using the sab_ columns.
                            If dia_sem = 6 Then

                                Try
                                    If Not (IsDBNull(rst.Fields("sab_ap1").Value)) Then
                                        If Format(Date.Parse(rst.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            fecha1 = Format(Date.Parse(rst.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' ret_ing_sab supplies the margin for both Saturday shifts
                                    ' when set to a non-midnight time.
                                    If Not (IsDBNull(rst.Fields("ret_ing_sab").Value)) Then
                                        If Format(Date.Parse(rst.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            fecha1 = Format(Date.Parse(RestarHoras(rst.Fields("sab_ap1").Value.ToString, rst.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    ' sab_ci1 becomes fecha2 only when non-null and not midnight.
                                    If Not (IsDBNull(rst.Fields("sab_ci1").Value)) Then
                                        If Format(Date.Parse(rst.Fields("sab_ci1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            fecha2 = Format(Date.Parse(rst.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If


                                    ' Example: with 10:00–13:00 on Saturday, 12:59:59 is inside
                                    ' and 13:00:01 is outside.
                                    If IsDBNull(rst.Fields("sab_ap1").Value) = True OrElse Format(Date.Parse(rst.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or fecha1 > hora_actual Or fecha2 < hora_actual Then
                                        If Not (IsDBNull(rst.Fields("activo2").Value)) Then
                                            If rst.Fields("activo2").Value.ToString = "True" Then
                                                ' With shift 2 active, a time after 13:00 in that
                                                ' example is re-tested against the Saturday shift-2
                                                ' columns.
                                                If (fecha2 < hora_actual) Then

                                                    GoTo siguiente
                                                End If
                                            End If
                                        End If
                                        ' Release before the jump keeps every exit from leaving
                                        ' the recordset open.
                                        rst.Close()
                                        rst = Nothing
                                        fuera_apert = True

                                        GoTo terminar

                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Saturday shift-1 errors are logged here, and the remaining
                                    ' checks continue.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If

                            ' Sunday, shift 1, using the dom_ columns, the last value dia_sem can
                            ' take.
                            If dia_sem = 7 Then

                                Try
                                    If Not (IsDBNull(rst.Fields("dom_ap1").Value)) Then
                                        If Format(Date.Parse(rst.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            fecha1 = Format(Date.Parse(rst.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' ret_ing_dom, when set, replaces the dom_ap1 opening through
                                    ' RestarHoras.
                                    If Not (IsDBNull(rst.Fields("ret_ing_dom").Value)) Then
                                        If Format(Date.Parse(rst.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            fecha1 = Format(Date.Parse(RestarHoras(rst.Fields("dom_ap1").Value.ToString, rst.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    ' dom_ci1 becomes the closing bound when it is non-null and
                                    ' not midnight.
                                    If Not (IsDBNull(rst.Fields("dom_ci1").Value)) Then
                                        If Format(Date.Parse(rst.Fields("dom_ci1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            fecha2 = Format(Date.Parse(rst.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If


                                    ' A null or midnight dom_ap1 returns True whatever the current
                                    ' time, unless the shift-2 hand-over below applies.
                                    If IsDBNull(rst.Fields("dom_ap1").Value) = True OrElse Format(Date.Parse(rst.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or fecha1 > hora_actual Or fecha2 < hora_actual Then
                                        If Not (IsDBNull(rst.Fields("activo2").Value)) Then
                                            If rst.Fields("activo2").Value.ToString = "True" Then
                                                If (fecha2 < hora_actual) Then
                                                    ' Handing over to siguiente lets Sunday's shift 2
                                                    ' decide for times after the shift-1 close.
                                                    GoTo siguiente
                                                End If
                                            End If
                                        End If
                                        ' The recordset is closed here because terminar bypasses
                                        ' the shared cleanup.
                                        rst.Close()
                                        rst = Nothing
                                        fuera_apert = True

                                        GoTo terminar

                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Sunday shift-1 errors are logged here, and control continues
                                    ' to siguiente.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try

                            End If

                        End If
                    End If
                    ' A time inside today's shift 1 is inside the window; shift 2 is not tested.
                    If dentro1 Then
                        rst.Close()
                        rst = Nothing
                        Exit Function
                    End If
' siguiente is reached by the shift-1 hand-over jumps, by falling through when activo1 is null or
' not "True", and by falling through after a shift-1 block logged an error.
siguiente:
                    ' Shift 2 is tested only when activo2 is non-null and its text is exactly
                    ' "True". Otherwise control goes to the cleanup and False.
                    If Not (IsDBNull(rst.Fields("activo2").Value)) Then
                        If rst.Fields("activo2").Value.ToString = "True" Then

                            ' Monday, shift 2: lun_ap2 and lun_ci2 are used with the same
                            ' ret_ing_lun margin as shift 1.
                            If dia_sem = 1 Then
                                Try
                                    If Not (IsDBNull(rst.Fields("lun_ap2").Value)) Then
                                        If Format(Date.Parse(rst.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' Overwrites any fecha1 left from shift 1. A midnight
                                            ' lun_ap2 leaves the old value, but the test below
                                            ' catches that case through the direct opening check.
                                            fecha1 = Format(Date.Parse(rst.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not (IsDBNull(rst.Fields("ret_ing_lun").Value)) Then
                                        If Format(Date.Parse(rst.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' The margin is applied to the shift-2 opening through
                                            ' RestarHoras, overriding fecha1 from the line above.
                                            fecha1 = Format(Date.Parse(RestarHoras(rst.Fields("lun_ap2").Value.ToString, rst.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rst.Fields("lun_ci2").Value)) Then
                                        If Format(Date.Parse(rst.Fields("lun_ci2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' A null or midnight lun_ci2 keeps whatever fecha2
                                            ' shift 1 set.
                                            fecha2 = Format(Date.Parse(rst.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' There is no further shift to hand over to, so any outside
                                    ' condition returns True. Example: with shift 2 at
                                    ' 16:00–20:00, 15:59 and 20:01 are outside, and 16:00 and
                                    ' 20:00 are inside.
                                    If IsDBNull(rst.Fields("lun_ap2").Value) = True OrElse Format(Date.Parse(rst.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or fecha1 > hora_actual Or fecha2 < hora_actual Then
                                        ' The same close-release-True-jump sequence as in shift 1.
                                        rst.Close()
                                        rst = Nothing
                                        fuera_apert = True
                                        GoTo terminar

                                    End If
                                Catch ex As Exception
                                    ' Shift-2 errors are logged with the shift and day. The method
                                    ' then reaches the cleanup and returns False.
                                    Err.Clear()
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If

                            ' Tuesday, shift 2, using mar_ap2 and mar_ci2 with the ret_ing_mar
                            ' margin.
                            If dia_sem = 2 Then
                                Try
                                    If Not (IsDBNull(rst.Fields("mar_ap2").Value)) Then
                                        If Format(Date.Parse(rst.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' fecha1 takes the shift-2 opening, replacing the
                                            ' Tuesday shift-1 value.
                                            fecha1 = Format(Date.Parse(rst.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not (IsDBNull(rst.Fields("ret_ing_mar").Value)) Then
                                        If Format(Date.Parse(rst.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' When ret_ing_mar is non-midnight, RestarHoras
                                            ' combines it with mar_ap2 to give the final opening
                                            ' bound.
                                            fecha1 = Format(Date.Parse(RestarHoras(rst.Fields("mar_ap2").Value.ToString, rst.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rst.Fields("mar_ci2").Value)) Then
                                        If Format(Date.Parse(rst.Fields("mar_ci2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' mar_ci2 replaces the shift-1 closing only when
                                            ' non-null and not midnight.
                                            fecha2 = Format(Date.Parse(rst.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Example: with shift 2 at 15:00–19:00, 14:30 returns True
                                    ' because fecha1 (15:00) is after 14:30.
                                    If IsDBNull(rst.Fields("mar_ap2").Value) = True OrElse Format(Date.Parse(rst.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or fecha1 > hora_actual Or fecha2 < hora_actual Then
                                        rst.Close()
                                        rst = Nothing
                                        ' True is set only after the recordset is released, and
                                        ' terminar then skips the False at the end.
                                        fuera_apert = True

                                        GoTo terminar

                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Tuesday shift-2 failures are logged here, and the result
                                    ' stays False.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If

                            ' Wednesday, shift 2, using mie_ap2 and mie_ci2 with the ret_ing_mie
                            ' margin.
                            If dia_sem = 3 Then

                                Try
                                    If Not (IsDBNull(rst.Fields("mie_ap2").Value)) Then
                                        If Format(Date.Parse(rst.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' The mie_ap2 opening becomes fecha1 when it is
                                            ' non-null and not midnight.
                                            fecha1 = Format(Date.Parse(rst.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not (IsDBNull(rst.Fields("ret_ing_mie").Value)) Then
                                        If Format(Date.Parse(rst.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' RestarHoras receives the shift-2 opening text and
                                            ' the shared Wednesday margin.
                                            fecha1 = Format(Date.Parse(RestarHoras(rst.Fields("mie_ap2").Value.ToString, rst.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rst.Fields("mie_ci2").Value)) Then
                                        If Format(Date.Parse(rst.Fields("mie_ci2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' The mie_ci2 closing becomes fecha2 on the default
                                            ' date.
                                            fecha2 = Format(Date.Parse(rst.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Any of the four conditions is enough to return True for
                                    ' Wednesday.
                                    If IsDBNull(rst.Fields("mie_ap2").Value) = True OrElse Format(Date.Parse(rst.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or fecha1 > hora_actual Or fecha2 < hora_actual Then
                                        ' The recordset is released because the jump bypasses the
                                        ' shared cleanup.
                                        rst.Close()
                                        rst = Nothing
                                        fuera_apert = True

                                        GoTo terminar

                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Wednesday shift-2 errors are logged here, and the method
                                    ' returns False.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If

                            ' Thursday, shift 2, using jue_ap2 and jue_ci2 with the ret_ing_jue
                            ' margin.
                            If dia_sem = 4 Then
                                Try
                                    If Not (IsDBNull(rst.Fields("jue_ap2").Value)) Then
                                        If Format(Date.Parse(rst.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' A non-midnight jue_ap2 overwrites fecha1.
                                            fecha1 = Format(Date.Parse(rst.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not (IsDBNull(rst.Fields("ret_ing_jue").Value)) Then
                                        If Format(Date.Parse(rst.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' A non-midnight ret_ing_jue turns jue_ap2 into the
                                            ' opening RestarHoras returns.
                                            fecha1 = Format(Date.Parse(RestarHoras(rst.Fields("jue_ap2").Value.ToString, rst.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rst.Fields("jue_ci2").Value)) Then
                                        If Format(Date.Parse(rst.Fields("jue_ci2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' A non-midnight jue_ci2 overwrites fecha2.
                                            fecha2 = Format(Date.Parse(rst.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Example: with shift 2 at 17:00–21:00, 21:00:00 is inside and
                                    ' 21:00:30 is outside.
                                    If IsDBNull(rst.Fields("jue_ap2").Value) = True OrElse Format(Date.Parse(rst.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or fecha1 > hora_actual Or fecha2 < hora_actual Then
                                        ' Closing and releasing here keeps the cursor from staying
                                        ' open after the jump.
                                        rst.Close()
                                        rst = Nothing
                                        fuera_apert = True

                                        GoTo terminar

                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Thursday shift-2 errors are logged here, and False is
                                    ' returned.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If

                            ' Friday, shift 2, using vie_ap2 and vie_ci2 with the ret_ing_vie
                            ' margin.
                            If dia_sem = 5 Then
                                Try
                                    If Not (IsDBNull(rst.Fields("vie_ap2").Value)) Then
                                        If Format(Date.Parse(rst.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' The Friday shift-2 opening replaces any earlier
                                            ' fecha1.
                                            fecha1 = Format(Date.Parse(rst.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If
                                    If Not (IsDBNull(rst.Fields("ret_ing_vie").Value)) Then
                                        If Format(Date.Parse(rst.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' The margin adjustment runs after the plain opening,
                                            ' so it wins whenever ret_ing_vie is set.
                                            fecha1 = Format(Date.Parse(RestarHoras(rst.Fields("vie_ap2").Value.ToString, rst.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rst.Fields("vie_ci2").Value)) Then
                                        If Format(Date.Parse(rst.Fields("vie_ci2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' vie_ci2 sets the final closing bound used in the
                                            ' test below.
                                            fecha2 = Format(Date.Parse(rst.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Times strictly between fecha1 and fecha2, or equal to
                                    ' either, fall through as inside.
                                    If IsDBNull(rst.Fields("vie_ap2").Value) = True OrElse Format(Date.Parse(rst.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or fecha1 > hora_actual Or fecha2 < hora_actual Then
                                        ' Each True exit owns the recordset cleanup.
                                        rst.Close()
                                        rst = Nothing
                                        fuera_apert = True

                                        GoTo terminar

                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Friday shift-2 errors are logged here, and the result
                                    ' remains False.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If

                            ' Saturday, shift 2, using sab_ap2 and sab_ci2 with the ret_ing_sab
                            ' margin.
                            If dia_sem = 6 Then
                                Try
                                    If Not (IsDBNull(rst.Fields("sab_ap2").Value)) Then
                                        If Format(Date.Parse(rst.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' The sab_ap2 opening becomes fecha1 when it is set
                                            ' and not midnight.
                                            fecha1 = Format(Date.Parse(rst.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rst.Fields("ret_ing_sab").Value)) Then
                                        If Format(Date.Parse(rst.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' The ret_ing_sab margin is shared with Saturday's
                                            ' shift 1.
                                            fecha1 = Format(Date.Parse(RestarHoras(rst.Fields("sab_ap2").Value.ToString, rst.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rst.Fields("sab_ci2").Value)) Then
                                        If Format(Date.Parse(rst.Fields("sab_ci2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' The sab_ci2 closing becomes fecha2 when it is set
                                            ' and not midnight.
                                            fecha2 = Format(Date.Parse(rst.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' Example: with shift 2 at 18:00–22:00, 17:00 is outside and
                                    ' 19:15 is inside.
                                    If IsDBNull(rst.Fields("sab_ap2").Value) = True OrElse Format(Date.Parse(rst.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or fecha1 > hora_actual Or fecha2 < hora_actual Then
                                        ' Release before the jump, as on every other True path.
                                        rst.Close()
                                        rst = Nothing
                                        fuera_apert = True

                                        GoTo terminar

                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Saturday shift-2 errors are logged here, and False is
                                    ' returned.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If

                            ' Sunday, shift 2, using dom_ap2 and dom_ci2 with the ret_ing_dom
                            ' margin.
                            If dia_sem = 7 Then
                                Try
                                    If Not (IsDBNull(rst.Fields("dom_ap2").Value)) Then
                                        If Format(Date.Parse(rst.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' The dom_ap2 opening replaces the shift-1 fecha1 when
                                            ' set.
                                            fecha1 = Format(Date.Parse(rst.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rst.Fields("ret_ing_dom").Value)) Then
                                        If Format(Date.Parse(rst.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' RestarHoras combines dom_ap2 with the Sunday margin
                                            ' for the final opening.
                                            fecha1 = Format(Date.Parse(RestarHoras(rst.Fields("dom_ap2").Value.ToString, rst.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                    If Not (IsDBNull(rst.Fields("dom_ci2").Value)) Then
                                        If Format(Date.Parse(rst.Fields("dom_ci2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                        Else

                                            ' dom_ci2 replaces the shift-1 closing when set.
                                            fecha2 = Format(Date.Parse(rst.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                        End If
                                    End If

                                    ' The last outside-window test in the method. When it does not
                                    ' fire, the time counts as inside.
                                    If IsDBNull(rst.Fields("dom_ap2").Value) = True OrElse Format(Date.Parse(rst.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or fecha1 > hora_actual Or fecha2 < hora_actual Then
                                        ' The recordset is closed before the final True exit.
                                        rst.Close()
                                        rst = Nothing
                                        fuera_apert = True

                                        GoTo terminar

                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' Sunday shift-2 errors are logged here, and the method
                                    ' returns False.
                                    Call errors_log(ex.Message, "Servicio Eventos - Module2.6 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m6 & " -  num_part: " & num_part_m6)
                                End Try
                            End If

                        End If
                    End If

                Catch ex As Exception
                    ' Unlike the per-day handlers, this one writes to eventlog_control instead of
                    ' calling errors_log, and it records no account or partition.
                    Err.Clear()
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " & ex.Message())
                End Try

            End If

            ' This is the shared cleanup for every path that did not return True. State above 0
            ' means the recordset is still open.
            If rst IsNot Nothing Then
                If rst.State > 0 Then rst.Close()
                rst = Nothing
            End If
            ' Reached only when no branch jumped to terminar: the time is inside the window, no
            ' row matched, neither shift is active, or an inner handler swallowed an error.
            fuera_apert = False
        Catch ex As Exception
            ' The outer handler catches failures from building or opening the command and releases
            ' the recordset if it was opened.
            If rst IsNot Nothing Then
                If rst.State > 0 Then rst.Close()
                rst = Nothing
            End If
            Call errors_log(ex.Message, "Servicio Eventos - Module2.6 - fuera_apert")
            Err.Clear()
            ' Any outer failure is reported as inside the window, returning False.
            fuera_apert = False
        End Try
' Every True path jumps here with the result already set and the recordset already closed,
' skipping the shared cleanup and the final False.
terminar:
    End Function

End Module
