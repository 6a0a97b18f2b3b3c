' Decides whether the current time of day has already passed the opening in the horario schedule
' row for one account and partition. The check uses only today's weekday columns. pasada_apert
' checks up to two daily slots in order. Slot 1 is checked when activo1 is True. Slot 2 is checked
' when activo2 is True and slot 1 has not already returned True. The opening (shifted through
' SumarHoras when the day's ret_ape value is set) and the closing are held in two locals that
' carry over from slot 1 into slot 2, and each is compared with the current local time of day. A
' True result leaves through a GoTo to a shared exit that closes the recordset, while the other
' paths close it and return False, logging any caught error through errors_log.
Partial Module Module2


    ''' <summary>
    ''' Returns True when the matching schedule row shows today's relevant opening is already behind
    ''' the current time. Returns False when no row matches, when no enabled slot counts as passed,
    ''' or when an error is caught. Both arguments are placed in the SQL text, so their single
    ''' quotes are doubled first. Slot 1 can hand the decision over to slot 2 through the activo2_
    ''' labels.
    ''' </summary>
    Private Function pasada_apert(cuenta_m0 As String, num_part_m0 As String) As Boolean

        ' Opened once, and only its first row is read. It is closed before the False return, in
        ' the outer Catch, or at fin_pasada_apert for a True return.
        Dim rs As New ADODB.Recordset
        ' hentrada and hsalida start at DateTime.MinValue, which is midnight. They are only
        ' overwritten when the day's opening or closing is set and is not 00:00:00. Both slot
        ' blocks share them, so slot 2 sees slot 1's values whenever its own fields are null or
        ' zero.
        Dim hentrada As DateTime
        ' While the closing is unset, hsalida stays at midnight, so the hsalida < now test holds
        ' at any time after 00:00:00. Example: no closing, opening 10:00, now 09:00 makes the slot
        ' count as passed.
        Dim hsalida As DateTime

        ' Stays False on every path except the ones that set it to True immediately before a GoTo
        ' fin_pasada_apert.
        pasada_apert = False

        Try

            ' Monday is 1 and Sunday is 7, the numbering the seven If diaacctrl = n blocks of each
            ' slot test against, so exactly one day block per slot can run.
            Dim diaacctrl As Integer = Weekday(Now, vbMonday) ' obtenemos los dia de la semana

            Dim tiempo_actual As DateTime = DateTime.Now
            ' Converting to UTC and then back to local time gives the local time again; only its
            ' time of day is used below.
            Dim tiempo_utc As DateTime = tiempo_actual.ToUniversalTime()
            Dim zona_local As DateTime = tiempo_utc.ToLocalTime()
            ' Format produces text such as 14:05:30. Assigning that text to a Date gives a value
            ' holding the time of day on the default date, the same form hentrada and hsalida
            ' receive. Every later comparison is therefore between times of day only.
            Dim hora_act_apertura As Date = Format(zona_local, "HH:mm:ss")

            ' Doubling single quotes keeps each argument inside its SQL literal. The cursor is
            ' read-only and the code never calls MoveNext, so a second matching row would be
            ' ignored.
            rs.Open("select * from horario where cuenta_mst = '" + Replace(cuenta_m0, "'", "''") + "' and num_part = '" + Replace(num_part_m0, "'", "''") + "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' With no matching row both slots are skipped and control reaches the close and the
            ' False return near the end.
            If Not rs.EOF Then

                ' activo 1
                If Not IsDBNull(rs.Fields.Item("activo1").Value) Then
                    ' Slot 1 runs only when the flag's text is exactly True. Otherwise control
                    ' falls past all seven day blocks to the activo2_ labels, and slot 2 is still
                    ' checked.
                    If rs.Fields.Item("activo1").Value.ToString = "True" Then

                        ' lunes
                        If diaacctrl = 1 Then

                            ' Each day block has its own Try. A value Date.Parse cannot read is
                            ' logged here, and control goes on to slot 2 instead of leaving the
                            ' function.
                            Try

                                ' An opening stored as 00:00:00 is treated like a null one and
                                ' leaves hentrada unchanged. Because the test compares HH:mm:ss
                                ' text, only the time part of the stored value matters.
                                If Not IsDBNull(rs.Fields.Item("lun_ap1").Value) AndAlso Format(Date.Parse(rs.Fields.Item("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                    ' Example: a lun_ap1 of 08:00 makes hentrada 08:00:00, which
                                    ' is the effective opening unless ret_ape_lun replaces it
                                    ' next.
                                    hentrada = Format(Date.Parse(rs.Fields.Item("lun_ap1").Value.ToString), "HH:mm:ss")

                                    ' The non-short-circuit And still calls ToString on a DBNull
                                    ' value, which yields empty text. The <> "" test then fails
                                    ' and AndAlso stops before Date.Parse is reached. A
                                    ' ret_ape_lun of 00:00:00 also leaves the opening as it is.
                                    If Not IsDBNull(rs.Fields.Item("ret_ape_lun").Value) And rs.Fields.Item("ret_ape_lun").Value.ToString <> "" AndAlso Format(Date.Parse(rs.Fields.Item("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' The opening becomes whatever SumarHoras returns for the
                                        ' opening text and the ret_ape_lun text, parsed and cut to
                                        ' HH:mm:ss. A result Date.Parse cannot read ends up in the
                                        ' Catch below.
                                        hentrada = Format(Date.Parse(SumarHoras(rs.Fields.Item("lun_ap1").Value.ToString, rs.Fields.Item("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If

                                ' The closing is taken only when it is set and not 00:00:00;
                                ' otherwise hsalida keeps its midnight default.
                                If Not IsDBNull(rs.Fields.Item("lun_ci1").Value) AndAlso Format(Date.Parse(rs.Fields.Item("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hsalida = Format(Date.Parse(rs.Fields.Item("lun_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' The slot counts as passed in four cases: no opening is set, the
                                ' opening is zero, the delayed opening is earlier than now, or the
                                ' closing is earlier than now. OrElse skips the parse when the
                                ' opening is null.
                                If IsDBNull(rs.Fields.Item("lun_ap1").Value) OrElse Format(Date.Parse(rs.Fields.Item("lun_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hentrada < hora_act_apertura Or hsalida < hora_act_apertura Then

                                    ' activo2 is read without a DBNull check, but DBNull gives
                                    ' empty text here, which is not True. Slot 2 is consulted only
                                    ' when it is enabled and slot 1's closing is already behind
                                    ' now. If now is past the opening but not the closing, slot 1
                                    ' decides on its own.
                                    If rs.Fields.Item("activo2").Value.ToString = "True" Then

                                        If hsalida < hora_act_apertura Then

                                            ' The seven activo2_ labels mark one spot, so this
                                            ' jump only skips the remaining slot 1 day blocks,
                                            ' which could not match anyway. Example: ap1 08:00,
                                            ' ci1 13:00, ap2 16:00, ci2 20:00, now 14:00. Slot 1
                                            ' jumps, slot 2 finds neither 16:00 nor 20:00 earlier
                                            ' than 14:00, and the function returns False.
                                            GoTo activo2_lun

                                        End If

                                    End If

                                    ' Example with the same hours at 10:00: the opening 08:00 is
                                    ' earlier than now but the closing 13:00 is not. Slot 1
                                    ' therefore returns True without looking at slot 2.
                                    pasada_apert = True

                                    ' Leaves through the shared exit that closes the recordset,
                                    ' skipping the False assignment at the end of the Try.
                                    GoTo fin_pasada_apert

                                End If

                            Catch ex As Exception
                                ' The message names the slot and the day number. pasada_apert is
                                ' still False, and control moves on to the activo2_ labels.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 1 - dia 1 - " + cuenta_m0 + " num_part: " + num_part_m0)
                            End Try

                        End If


                        ' martes
                        If diaacctrl = 2 Then

                            Try

                                ' Tuesday repeats Monday's logic with the mar_ columns and
                                ' ret_ape_mar. hentrada and hsalida still hold their midnight
                                ' defaults here, because only one day block of slot 1 runs per
                                ' call.
                                If Not IsDBNull(rs.Fields.Item("mar_ap1").Value) AndAlso Format(Date.Parse(rs.Fields.Item("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then


                                    hentrada = Format(Date.Parse(rs.Fields.Item("mar_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs.Fields.Item("ret_ape_mar").Value) And rs.Fields.Item("ret_ape_mar").Value.ToString <> "" AndAlso Format(Date.Parse(rs.Fields.Item("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hentrada = Format(Date.Parse(SumarHoras(rs.Fields.Item("mar_ap1").Value.ToString, rs.Fields.Item("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If

                                If Not IsDBNull(rs.Fields.Item("mar_ci1").Value) AndAlso Format(Date.Parse(rs.Fields.Item("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hsalida = Format(Date.Parse(rs.Fields.Item("mar_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' The comparisons joined by plain Or are evaluated even when the
                                ' OrElse part is already true; they are simple comparisons and
                                ' cannot throw.
                                If IsDBNull(rs.Fields.Item("mar_ap1").Value) OrElse Format(Date.Parse(rs.Fields.Item("mar_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hentrada < hora_act_apertura Or hsalida < hora_act_apertura Then

                                    If rs.Fields.Item("activo2").Value.ToString = "True" Then

                                        If hsalida < hora_act_apertura Then

                                            ' Taken only when Tuesday's first closing has passed
                                            ' and activo2 is True; otherwise True is returned
                                            ' below.
                                            GoTo activo2_mar

                                        End If

                                    End If

                                    pasada_apert = True

                                    GoTo fin_pasada_apert

                                End If

                            Catch ex As Exception
                                Err.Clear()
                                ' Logs the failure with the slot and day number, then continues to
                                ' slot 2.
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 1 - dia 2 - " + cuenta_m0 + " num_part: " + num_part_m0)
                            End Try

                        End If


                        ' miércoles
                        If diaacctrl = 3 Then

                            Try

                                ' Wednesday follows the same steps using the mie_ columns and
                                ' ret_ape_mie.
                                If Not IsDBNull(rs.Fields.Item("mie_ap1").Value) AndAlso Format(Date.Parse(rs.Fields.Item("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                    hentrada = Format(Date.Parse(rs.Fields.Item("mie_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs.Fields.Item("ret_ape_mie").Value) And rs.Fields.Item("ret_ape_mie").Value.ToString <> "" AndAlso Format(Date.Parse(rs.Fields.Item("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hentrada = Format(Date.Parse(SumarHoras(rs.Fields.Item("mie_ap1").Value.ToString, rs.Fields.Item("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                    End If


                                End If

                                If Not IsDBNull(rs.Fields.Item("mie_ci1").Value) AndAlso Format(Date.Parse(rs.Fields.Item("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hsalida = Format(Date.Parse(rs.Fields.Item("mie_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Passed when mie_ap1 is null or zero, or when either the
                                ' effective opening or the closing is earlier than now.
                                If IsDBNull(rs.Fields.Item("mie_ap1").Value) OrElse Format(Date.Parse(rs.Fields.Item("mie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hentrada < hora_act_apertura Or hsalida < hora_act_apertura Then

                                    If rs.Fields.Item("activo2").Value.ToString = "True" Then

                                        If hsalida < hora_act_apertura Then

                                            ' Hands over to slot 2 under the same condition as the
                                            ' other days.
                                            GoTo activo2_mie

                                        End If

                                    End If

                                    pasada_apert = True

                                    GoTo fin_pasada_apert

                                End If


                            Catch ex As Exception
                                Err.Clear()
                                ' Logged with day 3; control continues to the slot 2 checks.
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 1 - dia 3 - " + cuenta_m0 + " num_part: " + num_part_m0)
                            End Try

                        End If


                        ' jueves
                        If diaacctrl = 4 Then

                            Try

                                ' Thursday follows the same steps using the jue_ columns and
                                ' ret_ape_jue.
                                If Not IsDBNull(rs.Fields.Item("jue_ap1").Value) AndAlso Format(Date.Parse(rs.Fields.Item("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                    hentrada = Format(Date.Parse(rs.Fields.Item("jue_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs.Fields.Item("ret_ape_jue").Value) And rs.Fields.Item("ret_ape_jue").Value.ToString <> "" AndAlso Format(Date.Parse(rs.Fields.Item("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hentrada = Format(Date.Parse(SumarHoras(rs.Fields.Item("jue_ap1").Value.ToString, rs.Fields.Item("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If

                                If Not IsDBNull(rs.Fields.Item("jue_ci1").Value) AndAlso Format(Date.Parse(rs.Fields.Item("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hsalida = Format(Date.Parse(rs.Fields.Item("jue_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs.Fields.Item("jue_ap1").Value) OrElse Format(Date.Parse(rs.Fields.Item("jue_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hentrada < hora_act_apertura Or hsalida < hora_act_apertura Then

                                    If rs.Fields.Item("activo2").Value.ToString = "True" Then

                                        If hsalida < hora_act_apertura Then

                                            ' Hands over to slot 2 only when Thursday's first
                                            ' closing has passed and activo2 is True.
                                            GoTo activo2_jue

                                        End If

                                    End If

                                    pasada_apert = True

                                    GoTo fin_pasada_apert

                                End If

                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 1 - dia 4 - " + cuenta_m0 + " num_part: " + num_part_m0)
                            End Try


                        End If


                        ' viernes
                        If diaacctrl = 5 Then

                            Try

                                ' Friday follows the same steps using the vie_ columns and
                                ' ret_ape_vie.
                                If Not IsDBNull(rs.Fields.Item("vie_ap1").Value) AndAlso Format(Date.Parse(rs.Fields.Item("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                    hentrada = Format(Date.Parse(rs.Fields.Item("vie_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs.Fields.Item("ret_ape_vie").Value) And rs.Fields.Item("ret_ape_vie").Value.ToString <> "" AndAlso Format(Date.Parse(rs.Fields.Item("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hentrada = Format(Date.Parse(SumarHoras(rs.Fields.Item("vie_ap1").Value.ToString, rs.Fields.Item("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If

                                If Not IsDBNull(rs.Fields.Item("vie_ci1").Value) AndAlso Format(Date.Parse(rs.Fields.Item("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hsalida = Format(Date.Parse(rs.Fields.Item("vie_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs.Fields.Item("vie_ap1").Value) OrElse Format(Date.Parse(rs.Fields.Item("vie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hentrada < hora_act_apertura Or hsalida < hora_act_apertura Then

                                    If rs.Fields.Item("activo2").Value.ToString = "True" Then

                                        If hsalida < hora_act_apertura Then

                                            ' Hands over to slot 2 only when Friday's first
                                            ' closing has passed and activo2 is True.
                                            GoTo activo2_vie

                                        End If

                                    End If

                                    pasada_apert = True

                                    GoTo fin_pasada_apert

                                End If

                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 1 - dia 5 - " + cuenta_m0 + " num_part: " + num_part_m0)
                            End Try

                        End If


                        ' sábado
                        If diaacctrl = 6 Then

                            Try

                                ' Saturday follows the same steps using the sab_ columns and
                                ' ret_ape_sab.
                                If Not IsDBNull(rs.Fields.Item("sab_ap1").Value) AndAlso Format(Date.Parse(rs.Fields.Item("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                    hentrada = Format(Date.Parse(rs.Fields.Item("sab_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs.Fields.Item("ret_ape_sab").Value) And rs.Fields.Item("ret_ape_sab").Value.ToString <> "" AndAlso Format(Date.Parse(rs.Fields.Item("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hentrada = Format(Date.Parse(SumarHoras(rs.Fields.Item("sab_ap1").Value.ToString, rs.Fields.Item("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If

                                If Not IsDBNull(rs.Fields.Item("sab_ci1").Value) AndAlso Format(Date.Parse(rs.Fields.Item("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hsalida = Format(Date.Parse(rs.Fields.Item("sab_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs.Fields.Item("sab_ap1").Value) OrElse Format(Date.Parse(rs.Fields.Item("sab_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hentrada < hora_act_apertura Or hsalida < hora_act_apertura Then

                                    If rs.Fields.Item("activo2").Value.ToString = "True" Then

                                        If hsalida < hora_act_apertura Then

                                            ' Hands over to slot 2 only when Saturday's first
                                            ' closing has passed and activo2 is True.
                                            GoTo activo2_sab

                                        End If

                                    End If

                                    pasada_apert = True

                                    GoTo fin_pasada_apert

                                End If

                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 1 - dia 6 - " + cuenta_m0 + " num_part: " + num_part_m0)
                            End Try

                        End If


                        ' domingo
                        If diaacctrl = 7 Then

                            Try

                                ' Sunday, day 7 in the Monday-first numbering, uses the dom_
                                ' columns and ret_ape_dom.
                                If Not IsDBNull(rs.Fields.Item("dom_ap1").Value) AndAlso Format(Date.Parse(rs.Fields.Item("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                    hentrada = Format(Date.Parse(rs.Fields.Item("dom_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs.Fields.Item("ret_ape_dom").Value) And rs.Fields.Item("ret_ape_dom").Value.ToString <> "" AndAlso Format(Date.Parse(rs.Fields.Item("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hentrada = Format(Date.Parse(SumarHoras(rs.Fields.Item("dom_ap1").Value.ToString, rs.Fields.Item("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If

                                If Not IsDBNull(rs.Fields.Item("dom_ci1").Value) AndAlso Format(Date.Parse(rs.Fields.Item("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hsalida = Format(Date.Parse(rs.Fields.Item("dom_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs.Fields.Item("dom_ap1").Value) OrElse Format(Date.Parse(rs.Fields.Item("dom_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hentrada < hora_act_apertura Or hsalida < hora_act_apertura Then

                                    If rs.Fields.Item("activo2").Value.ToString = "True" Then

                                        If hsalida < hora_act_apertura Then

                                            ' Hands over to slot 2 only when Sunday's first
                                            ' closing has passed and activo2 is True.
                                            GoTo activo2_dom

                                        End If

                                    End If

                                    pasada_apert = True

                                    GoTo fin_pasada_apert

                                End If

                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 1 - dia 7 - " + cuenta_m0 + " num_part: " + num_part_m0)
                            End Try


                        End If

                    End If
                End If

' Reached by the slot 1 jumps, and also by falling through when activo1 is not True, when slot 1
' has not passed, or when a slot 1 day block threw. In each of these cases slot 2 is checked next.
activo2_lun:
activo2_mar:
activo2_mie:
activo2_jue:
activo2_vie:
activo2_sab:
activo2_dom:

                ' activo 2
                If Not IsDBNull(rs.Fields.Item("activo2").Value) Then
                    ' Slot 2 has no further handover: when its test holds, True is returned at
                    ' once. When activo2 is not True, control goes on to the False return.
                    If rs.Fields.Item("activo2").Value.ToString = "True" Then

                        ' lunes
                        If diaacctrl = 1 Then

                            ' As in slot 1, a parse error is logged here and control then reaches
                            ' the False return.
                            Try

                                ' Slot 2 reuses the day's ret_ape value, so one delay setting
                                ' shifts both openings of a day.
                                If Not IsDBNull(rs.Fields.Item("lun_ap2").Value) AndAlso Format(Date.Parse(rs.Fields.Item("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                    ' When lun_ap2 is null or zero this is skipped and hentrada
                                    ' keeps slot 1's value. The null or zero test below returns
                                    ' True in that case anyway.
                                    hentrada = Format(Date.Parse(rs.Fields.Item("lun_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs.Fields.Item("ret_ape_lun").Value) And rs.Fields.Item("ret_ape_lun").Value.ToString <> "" AndAlso Format(Date.Parse(rs.Fields.Item("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hentrada = Format(Date.Parse(SumarHoras(rs.Fields.Item("lun_ap2").Value.ToString, rs.Fields.Item("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If


                                ' When lun_ci2 is null or zero, hsalida keeps slot 1's closing.
                                ' After a jump from slot 1 that closing is already earlier than
                                ' now, so the test below holds.
                                If Not IsDBNull(rs.Fields.Item("lun_ci2").Value) AndAlso Format(Date.Parse(rs.Fields.Item("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hsalida = Format(Date.Parse(rs.Fields.Item("lun_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example: ap2 16:00, ci2 20:00, now 17:00; 16:00 is earlier than
                                ' 17:00, so the result is True. A null or zero lun_ap2 alone also
                                ' gives True.
                                If IsDBNull(rs.Fields.Item("lun_ap2").Value) OrElse Format(Date.Parse(rs.Fields.Item("lun_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hentrada < hora_act_apertura Or hsalida < hora_act_apertura Then

                                    pasada_apert = True

                                    GoTo fin_pasada_apert

                                End If

                            Catch ex As Exception
                                Err.Clear()
                                ' Logged with slot 2 and day 1; the function then returns False.
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 2 - dia 1 - " + cuenta_m0 + " num_part: " + num_part_m0)
                            End Try

                        End If


                        ' martes
                        If diaacctrl = 2 Then

                            Try

                                ' Tuesday's slot 2 uses mar_ap2, mar_ci2 and ret_ape_mar in the
                                ' same way.
                                If Not IsDBNull(rs.Fields.Item("mar_ap2").Value) AndAlso Format(Date.Parse(rs.Fields.Item("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                    hentrada = Format(Date.Parse(rs.Fields.Item("mar_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs.Fields.Item("ret_ape_mar").Value) And rs.Fields.Item("ret_ape_mar").Value.ToString <> "" AndAlso Format(Date.Parse(rs.Fields.Item("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hentrada = Format(Date.Parse(SumarHoras(rs.Fields.Item("mar_ap2").Value.ToString, rs.Fields.Item("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If


                                If Not IsDBNull(rs.Fields.Item("mar_ci2").Value) AndAlso Format(Date.Parse(rs.Fields.Item("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hsalida = Format(Date.Parse(rs.Fields.Item("mar_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Any one true part of this test returns True directly; slot 2 has
                                ' no jump.
                                If IsDBNull(rs.Fields.Item("mar_ap2").Value) OrElse Format(Date.Parse(rs.Fields.Item("mar_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hentrada < hora_act_apertura Or hsalida < hora_act_apertura Then

                                    pasada_apert = True

                                    GoTo fin_pasada_apert

                                End If

                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 2 - dia 2 - " + cuenta_m0 + " num_part: " + num_part_m0)
                            End Try

                        End If


                        ' miércoles
                        If diaacctrl = 3 Then

                            Try

                                ' Wednesday's slot 2 uses mie_ap2, mie_ci2 and ret_ape_mie.
                                If Not IsDBNull(rs.Fields.Item("mie_ap2").Value) AndAlso Format(Date.Parse(rs.Fields.Item("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                    hentrada = Format(Date.Parse(rs.Fields.Item("mie_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs.Fields.Item("ret_ape_mie").Value) And rs.Fields.Item("ret_ape_mie").Value.ToString <> "" AndAlso Format(Date.Parse(rs.Fields.Item("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hentrada = Format(Date.Parse(SumarHoras(rs.Fields.Item("mie_ap2").Value.ToString, rs.Fields.Item("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If

                                If Not IsDBNull(rs.Fields.Item("mie_ci2").Value) AndAlso Format(Date.Parse(rs.Fields.Item("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hsalida = Format(Date.Parse(rs.Fields.Item("mie_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs.Fields.Item("mie_ap2").Value) OrElse Format(Date.Parse(rs.Fields.Item("mie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hentrada < hora_act_apertura Or hsalida < hora_act_apertura Then

                                    pasada_apert = True

                                    GoTo fin_pasada_apert

                                End If

                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 2 - dia 3 - " + cuenta_m0 + " num_part: " + num_part_m0)
                            End Try

                        End If


                        ' jueves
                        If diaacctrl = 4 Then

                            Try

                                ' Thursday's slot 2 uses jue_ap2, jue_ci2 and ret_ape_jue.
                                If Not IsDBNull(rs.Fields.Item("jue_ap2").Value) AndAlso Format(Date.Parse(rs.Fields.Item("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                    hentrada = Format(Date.Parse(rs.Fields.Item("jue_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs.Fields.Item("ret_ape_jue").Value) And rs.Fields.Item("ret_ape_jue").Value.ToString <> "" AndAlso Format(Date.Parse(rs.Fields.Item("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hentrada = Format(Date.Parse(SumarHoras(rs.Fields.Item("jue_ap2").Value.ToString, rs.Fields.Item("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If

                                If Not IsDBNull(rs.Fields.Item("jue_ci2").Value) AndAlso Format(Date.Parse(rs.Fields.Item("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hsalida = Format(Date.Parse(rs.Fields.Item("jue_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs.Fields.Item("jue_ap2").Value) OrElse Format(Date.Parse(rs.Fields.Item("jue_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hentrada < hora_act_apertura Or hsalida < hora_act_apertura Then

                                    pasada_apert = True

                                    GoTo fin_pasada_apert

                                End If

                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 2 - dia 4 - " + cuenta_m0 + " num_part: " + num_part_m0)
                            End Try

                        End If


                        ' viernes
                        If diaacctrl = 5 Then

                            Try

                                ' Friday's slot 2 uses vie_ap2, vie_ci2 and ret_ape_vie.
                                If Not IsDBNull(rs.Fields.Item("vie_ap2").Value) AndAlso Format(Date.Parse(rs.Fields.Item("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                    hentrada = Format(Date.Parse(rs.Fields.Item("vie_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs.Fields.Item("ret_ape_vie").Value) And rs.Fields.Item("ret_ape_vie").Value.ToString <> "" AndAlso Format(Date.Parse(rs.Fields.Item("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hentrada = Format(Date.Parse(SumarHoras(rs.Fields.Item("vie_ap2").Value.ToString, rs.Fields.Item("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If

                                If Not IsDBNull(rs.Fields.Item("vie_ci2").Value) AndAlso Format(Date.Parse(rs.Fields.Item("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hsalida = Format(Date.Parse(rs.Fields.Item("vie_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs.Fields.Item("vie_ap2").Value) OrElse Format(Date.Parse(rs.Fields.Item("vie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hentrada < hora_act_apertura Or hsalida < hora_act_apertura Then

                                    pasada_apert = True

                                    GoTo fin_pasada_apert

                                End If

                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 2 - dia 5 - " + cuenta_m0 + " num_part: " + num_part_m0)
                            End Try

                        End If


                        ' sábado
                        If diaacctrl = 6 Then

                            Try

                                ' Saturday's slot 2 uses sab_ap2, sab_ci2 and ret_ape_sab.
                                If Not IsDBNull(rs.Fields.Item("sab_ap2").Value) AndAlso Format(Date.Parse(rs.Fields.Item("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                    hentrada = Format(Date.Parse(rs.Fields.Item("sab_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs.Fields.Item("ret_ape_sab").Value) And rs.Fields.Item("ret_ape_sab").Value.ToString <> "" AndAlso Format(Date.Parse(rs.Fields.Item("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hentrada = Format(Date.Parse(SumarHoras(rs.Fields.Item("sab_ap2").Value.ToString, rs.Fields.Item("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If

                                If Not IsDBNull(rs.Fields.Item("sab_ci2").Value) AndAlso Format(Date.Parse(rs.Fields.Item("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hsalida = Format(Date.Parse(rs.Fields.Item("sab_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs.Fields.Item("sab_ap2").Value) OrElse Format(Date.Parse(rs.Fields.Item("sab_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hentrada < hora_act_apertura Or hsalida < hora_act_apertura Then

                                    pasada_apert = True

                                    GoTo fin_pasada_apert

                                End If

                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 2 - dia 6 - " + cuenta_m0 + " num_part: " + num_part_m0)
                            End Try

                        End If


                        ' domingo
                        If diaacctrl = 7 Then

                            Try

                                ' Sunday's slot 2 uses dom_ap2, dom_ci2 and ret_ape_dom.
                                If Not IsDBNull(rs.Fields.Item("dom_ap2").Value) AndAlso Format(Date.Parse(rs.Fields.Item("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then

                                    hentrada = Format(Date.Parse(rs.Fields.Item("dom_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs.Fields.Item("ret_ape_dom").Value) And rs.Fields.Item("ret_ape_dom").Value.ToString <> "" AndAlso Format(Date.Parse(rs.Fields.Item("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hentrada = Format(Date.Parse(SumarHoras(rs.Fields.Item("dom_ap2").Value.ToString, rs.Fields.Item("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                    End If

                                End If

                                If Not IsDBNull(rs.Fields.Item("dom_ci2").Value) AndAlso Format(Date.Parse(rs.Fields.Item("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hsalida = Format(Date.Parse(rs.Fields.Item("dom_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Passed when dom_ap2 is null or zero, or when the effective
                                ' opening or the closing is earlier than now.
                                If IsDBNull(rs.Fields.Item("dom_ap2").Value) OrElse Format(Date.Parse(rs.Fields.Item("dom_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hentrada < hora_act_apertura Or hsalida < hora_act_apertura Then

                                    pasada_apert = True

                                    GoTo fin_pasada_apert

                                End If

                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 2 - dia 7 - " + cuenta_m0 + " num_part: " + num_part_m0)
                            End Try

                        End If

                    End If
                End If

            End If


            ' Reached when no row matched, when no enabled slot counted as passed, or after a day
            ' block's error was logged. The recordset is closed before False is returned.
            rs.Close()
            pasada_apert = False


        Catch ex As Exception
            ' Catches failures outside the day blocks, such as the Open call or reading a missing
            ' flag column. pasada_apert is still False on this path.
            Err.Clear()
            If rs Is Nothing = False Then
                ' Closes the recordset only if it is open, because after a failed Open it is still
                ' closed. The filter is cleared first.
                If rs.State > 0 Then
                    rs.Filter = ""
                    rs.Close()
                End If
                rs = Nothing
            End If
            ' This message carries neither the account nor the partition, unlike the per-day
            ' messages.
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert")
        End Try

        ' Keeps the False paths from running into the True exit below.
        Exit Function

' Target of every True return, reached by GoTo from inside the Try. The close here sits outside
' the Try, so an error it raises goes to the caller.
fin_pasada_apert:
        rs.Close()

    End Function

End Module
