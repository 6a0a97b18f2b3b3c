' fuera_apert reads the horario row for one cuenta_mst and num_part pair and compares the current
' local time of day with today's columns for up to two time slots. It returns True when that time
' falls outside the slot being checked, and False otherwise. Slot 1 is checked first when activo1
' is "True". A time inside slot 1 ends the check with False. A time past slot 1's closing time
' moves on to slot 2 only when activo2 is "True", and any other miss returns True. Both slots
' share the ma1 and ci1 variables, which are compared with hora_em2; a missing row, inactive slots
' and caught exceptions all lead to False, and the recordset is closed before every Return.
Imports System.ServiceProcess
Imports System.Configuration.Install
Partial Public Class modulo_eventos
 ''' <summary>
 ''' Only a slot check that finds the current time outside a slot returns True. Every other path
 ''' returns False, including no matching row, neither slot active, or an exception. Example for a
 ''' Monday with lun_ap1 08:00, lun_ci1 13:00, activo2 "True", lun_ap2 16:00, lun_ci2 20:00 and
 ''' ret_ing_lun null: 10:00 gives False (inside slot 1), 07:00 gives True (slot 2 not tried), 15:00
 ''' gives True (between slots), 17:00 gives False (inside slot 2) and 21:00 gives True.
 ''' </summary>
 Private Function fuera_apert(cuenta_m2 As String, num_part_m2 As String) As Boolean
        ' Declared outside the Try so the outer Catch can still close it. It starts as Nothing,
        ' and the Is Nothing checks rely on that when a failure happens before the recordset is
        ' created.
        Dim rs As ADODB.Recordset
        Try
            ' Assigning to the function name only sets a default result; every path below ends
            ' with an explicit Return.
            fuera_apert = False
            Dim hora_em2 As DateTime
            Dim num_dia As Integer
            Dim d As DateTime
            ' Weekday with vbMonday numbers Monday as 1 through Sunday as 7. That number selects
            ' the columns read below: 1 lun_, 2 mar_, 3 mie_, 4 jue_, 5 vie_, 6 sab_, 7 dom_.
            num_dia = Weekday(Now, vbMonday)
            d = Now
            ' Converting to UTC and back with ToLocalTime yields the local wall-clock time again,
            ' so hora_em2 ends up holding the local time of day.
            d = d.ToUniversalTime
            ' The HH:mm:ss text is converted implicitly to DateTime. ma1 and ci1 go through the
            ' same string-to-DateTime conversion, so the comparisons below differ only in time of
            ' day; for example, 14:05:30 is later than 13:00:00 and earlier than 20:00:00.
            hora_em2 = Format(d.ToLocalTime, "HH:mm:ss")
            rs = New ADODB.Recordset
            ' Single quotes in both keys are doubled before being placed in the SQL text, so a key
            ' such as ab'c stays one string literal. The cursor is read-only, and only the first
            ' matching row is ever read; any further rows with the same keys are ignored.
            rs.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m2, "'", "''") & "' and num_part = '" & Replace(num_part_m2, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' With no matching row there is no schedule to check, so control goes straight to the
            ' cleanup and the False result.
            If (Not rs.EOF) Then
                ' Failures outside the per-day handlers land in this handler, such as reading
                ' activo1 or activo2. They are written to eventlog_control rather than errors_log.
                Try
                    ' ma1 holds the effective opening time and ci1 the closing time of whichever
                    ' slot is being checked. Slot 2 reuses both without resetting them.
                    Dim ma1 As DateTime
                    Dim ci1 As DateTime
                    ' Set only when the current time passed today's slot 1 test; it is what makes
                    ' the method stop before slot 2.
                    Dim dentro1 As Boolean = False
                    ' DateTime.MinValue marks an unset time. Because it is the smallest DateTime,
                    ' an unset ci1 makes ci1 < hora_em2 true for any later hora_em2, so a slot
                    ' without a closing time counts as already closed.
                    ma1 = DateTime.MinValue
                    ci1 = DateTime.MinValue
                    If (Not IsDBNull(rs.Fields("activo1").Value)) Then
                        ' The text comparison is case-sensitive, so only "True", as
                        ' Boolean.ToString produces it, enables slot 1.
                        If (rs.Fields("activo1").Value.ToString = "True") Then
                            ' Only the block whose number equals num_dia runs. The seven blocks
                            ' follow the same steps, each with its own day's columns.
                            If (num_dia = 1) Then
                                Try
                                    ' An opening that is null, or whose parsed time formats as
                                    ' 00:00:00, is treated as unset and leaves ma1 at MinValue.
                                    ' AndAlso skips the parse entirely for a null.
                                    If ((Not IsDBNull(rs.Fields("lun_ap1").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                    End If
                                    ' A set ret_ing_lun replaces ma1 with the RestarHoras result
                                    ' for lun_ap1 and ret_ing_lun, parsed and cut to HH:mm:ss.
                                    ' This runs even when lun_ap1 is null or midnight, and if
                                    ' RestarHoras or the parse throws, the Catch below takes over.
                                    If ((Not IsDBNull(rs.Fields("ret_ing_lun").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(RestarHoras(rs.Fields("lun_ap1").Value.ToString, rs.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                    ' Same unset rule for the closing time: null or midnight
                                    ' leaves ci1 at MinValue.
                                    If ((Not IsDBNull(rs.Fields("lun_ci1").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("lun_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ci1 = Format(DateTime.Parse(rs.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                    End If
                                    ' The slot counts as missed when the opening is unset, the
                                    ' effective opening is after now, or the closing is before
                                    ' now; a time equal to either bound counts as inside. OrElse
                                    ' and Or share one precedence level and bind left to right, so
                                    ' the null test skips parsing a null opening, while the Or
                                    ' terms are always evaluated.
                                    If ((IsDBNull(rs.Fields("lun_ap1").Value)) OrElse (Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (ma1 > hora_em2) Or (ci1 < hora_em2)) Then
                                        ' Slot 2 is tried only when now is past slot 1's closing
                                        ' time. A time before the opening returns True at once,
                                        ' even with slot 2 active. With lun_ci1 13:00 and now
                                        ' 15:00 this jumps; with lun_ap1 08:00 and now 07:00 it
                                        ' does not.
                                        If ((Not IsDBNull(rs.Fields("activo2").Value)) AndAlso rs.Fields("activo2").Value.ToString = "True" AndAlso ci1 < hora_em2) Then
                                            GoTo activo2_horario
                                        Else
                                            ' Closes the recordset only when it is open (State
                                            ' above zero, zero meaning closed) before leaving with
                                            ' True.
                                            If (Not (rs Is Nothing)) Then
                                                If rs.State > 0 Then
                                                    rs.Close()
                                                End If
                                                rs = Nothing
                                            End If
                                            Return True
                                        End If
                                    End If
                                    ' Reached only when neither the Return nor the GoTo fired,
                                    ' meaning the current time lies within slot 1.
                                    dentro1 = True
                                Catch ex As Exception
                                    ' Err.Clear resets the Err object. The log text names the
                                    ' slot, the day number and both keys, and execution continues
                                    ' with dentro1 still False.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If
                            ' Tuesday, mar_ columns, with the same steps as the Monday block.
                            If (num_dia = 2) Then
                                Try
                                    If ((Not IsDBNull(rs.Fields("mar_ap1").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("ret_ing_mar").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(RestarHoras(rs.Fields("mar_ap1").Value.ToString, rs.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("mar_ci1").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("mar_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ci1 = Format(DateTime.Parse(rs.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((IsDBNull(rs.Fields("mar_ap1").Value)) OrElse (Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (ma1 > hora_em2) Or (ci1 < hora_em2)) Then
                                        If ((Not IsDBNull(rs.Fields("activo2").Value)) AndAlso rs.Fields("activo2").Value.ToString = "True" AndAlso ci1 < hora_em2) Then
                                            GoTo activo2_horario
                                        Else
                                            If (Not (rs Is Nothing)) Then
                                                If rs.State > 0 Then
                                                    rs.Close()
                                                End If
                                                rs = Nothing
                                            End If
                                            Return True
                                        End If
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If
                            ' Wednesday, mie_ columns.
                            If (num_dia = 3) Then
                                Try
                                    If ((Not IsDBNull(rs.Fields("mie_ap1").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("ret_ing_mie").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(RestarHoras(rs.Fields("mie_ap1").Value.ToString, rs.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                    ' Unlike the other days, the closing value's raw text is
                                    ' compared with "00:00:00" instead of its parsed HH:mm:ss
                                    ' form. Here only text that is exactly "00:00:00" counts as
                                    ' unset.
                                    If ((Not IsDBNull(rs.Fields("mie_ci1").Value)) AndAlso rs.Fields("mie_ci1").Value.ToString <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ci1 = Format(DateTime.Parse(rs.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((IsDBNull(rs.Fields("mie_ap1").Value)) OrElse (Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (ma1 > hora_em2) Or (ci1 < hora_em2)) Then
                                        If ((Not IsDBNull(rs.Fields("activo2").Value)) AndAlso rs.Fields("activo2").Value.ToString = "True" AndAlso ci1 < hora_em2) Then
                                            GoTo activo2_horario
                                        Else
                                            If (Not (rs Is Nothing)) Then
                                                If rs.State > 0 Then
                                                    rs.Close()
                                                End If
                                                rs = Nothing
                                            End If
                                            Return True
                                        End If
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If
                            ' Thursday, jue_ columns.
                            If (num_dia = 4) Then
                                Try
                                    If ((Not IsDBNull(rs.Fields("jue_ap1").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("ret_ing_jue").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(RestarHoras(rs.Fields("jue_ap1").Value.ToString, rs.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("jue_ci1").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("jue_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ci1 = Format(DateTime.Parse(rs.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((IsDBNull(rs.Fields("jue_ap1").Value)) OrElse (Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (ma1 > hora_em2) Or (ci1 < hora_em2)) Then
                                        If ((Not IsDBNull(rs.Fields("activo2").Value)) AndAlso rs.Fields("activo2").Value.ToString = "True" AndAlso ci1 < hora_em2) Then
                                            GoTo activo2_horario
                                        Else
                                            If (Not (rs Is Nothing)) Then
                                                If rs.State > 0 Then
                                                    rs.Close()
                                                End If
                                                rs = Nothing
                                            End If
                                            Return True
                                        End If
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If
                            ' Friday, vie_ columns.
                            If (num_dia = 5) Then
                                Try
                                    If ((Not IsDBNull(rs.Fields("vie_ap1").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("ret_ing_vie").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(RestarHoras(rs.Fields("vie_ap1").Value.ToString, rs.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("vie_ci1").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("vie_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ci1 = Format(DateTime.Parse(rs.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((IsDBNull(rs.Fields("vie_ap1").Value)) OrElse (Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (ma1 > hora_em2) Or (ci1 < hora_em2)) Then
                                        If ((Not IsDBNull(rs.Fields("activo2").Value)) AndAlso rs.Fields("activo2").Value.ToString = "True" AndAlso ci1 < hora_em2) Then
                                            GoTo activo2_horario
                                        Else
                                            If (Not (rs Is Nothing)) Then
                                                If rs.State > 0 Then
                                                    rs.Close()
                                                End If
                                                rs = Nothing
                                            End If
                                            Return True
                                        End If
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If
                            ' Saturday, sab_ columns.
                            If (num_dia = 6) Then
                                Try
                                    If ((Not IsDBNull(rs.Fields("sab_ap1").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("ret_ing_sab").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(RestarHoras(rs.Fields("sab_ap1").Value.ToString, rs.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("sab_ci1").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("sab_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ci1 = Format(DateTime.Parse(rs.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((IsDBNull(rs.Fields("sab_ap1").Value)) OrElse (Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (ma1 > hora_em2) Or (ci1 < hora_em2)) Then
                                        If ((Not IsDBNull(rs.Fields("activo2").Value)) AndAlso rs.Fields("activo2").Value.ToString = "True" AndAlso ci1 < hora_em2) Then
                                            GoTo activo2_horario
                                        Else
                                            If (Not (rs Is Nothing)) Then
                                                If rs.State > 0 Then
                                                    rs.Close()
                                                End If
                                                rs = Nothing
                                            End If
                                            Return True
                                        End If
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If
                            ' Sunday, dom_ columns; 7 is the highest value Weekday returns with
                            ' vbMonday.
                            If (num_dia = 7) Then
                                Try
                                    If ((Not IsDBNull(rs.Fields("dom_ap1").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("ret_ing_dom").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(RestarHoras(rs.Fields("dom_ap1").Value.ToString, rs.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("dom_ci1").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("dom_ci1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ci1 = Format(DateTime.Parse(rs.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((IsDBNull(rs.Fields("dom_ap1").Value)) OrElse (Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (ma1 > hora_em2) Or (ci1 < hora_em2)) Then
                                        If ((Not IsDBNull(rs.Fields("activo2").Value)) AndAlso rs.Fields("activo2").Value.ToString = "True" AndAlso ci1 < hora_em2) Then
                                            GoTo activo2_horario
                                        Else
                                            If (Not (rs Is Nothing)) Then
                                                If rs.State > 0 Then
                                                    rs.Close()
                                                End If
                                                rs = Nothing
                                            End If
                                            Return True
                                        End If
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If
                        End If
                    End If
                    ' A signal inside today's slot 1 is inside the schedule; slot 2 is not checked.
                    If dentro1 Then
                        ' The recordset was opened by the query above, so it is closed without the
                        ' State check used on the other exits.
                        rs.Close()
                        rs = Nothing
                        Return False
                    End If
' This label is reached by the GoTo above. It is also reached by falling through when activo1 is
' null or not "True", or after a slot 1 block logged an error.
activo2_horario:
                    ' Coming from the GoTo, ma1 and ci1 still hold slot 1's times. Coming by
                    ' fall-through, they may still be MinValue or partly filled from a slot 1
                    ' block that threw.
                    If (Not IsDBNull(rs.Fields("activo2").Value)) Then
                        If (rs.Fields("activo2").Value.ToString = "True") Then
                            ' Slot 2 reads its own ap2 and ci2 columns but the same ret_ing_
                            ' column as slot 1, so one adjustment value applies to both openings.
                            If (num_dia = 1) Then
                                Try
                                    ' A null or midnight lun_ap2 leaves ma1 at whatever slot 1
                                    ' set; the check at the end of this block still reports the
                                    ' slot as missed because of its unset-opening test.
                                    If ((Not IsDBNull(rs.Fields("lun_ap2").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("ret_ing_lun").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(RestarHoras(rs.Fields("lun_ap2").Value.ToString, rs.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                    ' With lun_ci2 null or midnight, ci1 keeps lun_ci1 (say
                                    ' 13:00), or MinValue when slot 1 never set it. At 17:00, ci1
                                    ' < hora_em2 then holds and slot 2 reports outside.
                                    If ((Not IsDBNull(rs.Fields("lun_ci2").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("lun_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ci1 = Format(DateTime.Parse(rs.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                    End If
                                    ' There is no further slot. A missed slot 2 returns True; a
                                    ' time inside it leaves the block and reaches the final False.
                                    If ((IsDBNull(rs.Fields("lun_ap2").Value)) OrElse (Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (ma1 > hora_em2) Or (ci1 < hora_em2)) Then
                                        If (Not (rs Is Nothing)) Then
                                            If rs.State > 0 Then
                                                rs.Close()
                                            End If
                                            rs = Nothing
                                        End If
                                        Return True
                                    End If
                                Catch ex As Exception
                                    ' A failure here is logged with the slot and day in the text.
                                    ' The method then continues to the common exit and returns
                                    ' False, the same as a time inside the slot.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If
                            ' Tuesday slot 2, mar_ columns.
                            If (num_dia = 2) Then
                                Try
                                    If ((Not IsDBNull(rs.Fields("mar_ap2").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("ret_ing_mar").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(RestarHoras(rs.Fields("mar_ap2").Value.ToString, rs.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("mar_ci2").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("mar_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ci1 = Format(DateTime.Parse(rs.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((IsDBNull(rs.Fields("mar_ap2").Value)) OrElse (Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (ma1 > hora_em2) Or (ci1 < hora_em2)) Then
                                        If (Not (rs Is Nothing)) Then
                                            If rs.State > 0 Then
                                                rs.Close()
                                            End If
                                            rs = Nothing
                                        End If
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If
                            ' Wednesday slot 2, mie_ columns; here the closing value goes through
                            ' the same parse-and-format midnight test as the other days.
                            If (num_dia = 3) Then
                                Try
                                    If ((Not IsDBNull(rs.Fields("mie_ap2").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("ret_ing_mie").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(RestarHoras(rs.Fields("mie_ap2").Value.ToString, rs.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("mie_ci2").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("mie_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ci1 = Format(DateTime.Parse(rs.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((IsDBNull(rs.Fields("mie_ap2").Value)) OrElse (Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (ma1 > hora_em2) Or (ci1 < hora_em2)) Then
                                        If (Not (rs Is Nothing)) Then
                                            If rs.State > 0 Then
                                                rs.Close()
                                            End If
                                            rs = Nothing
                                        End If
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If
                            ' Thursday slot 2, jue_ columns.
                            If (num_dia = 4) Then
                                Try
                                    If ((Not IsDBNull(rs.Fields("jue_ap2").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("ret_ing_jue").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(RestarHoras(rs.Fields("jue_ap2").Value.ToString, rs.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("jue_ci2").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("jue_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ci1 = Format(DateTime.Parse(rs.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((IsDBNull(rs.Fields("jue_ap2").Value)) OrElse (Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (ma1 > hora_em2) Or (ci1 < hora_em2)) Then
                                        If (Not (rs Is Nothing)) Then
                                            If rs.State > 0 Then
                                                rs.Close()
                                            End If
                                            rs = Nothing
                                        End If
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If
                            ' Friday slot 2, vie_ columns.
                            If (num_dia = 5) Then
                                Try
                                    If ((Not IsDBNull(rs.Fields("vie_ap2").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("ret_ing_vie").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(RestarHoras(rs.Fields("vie_ap2").Value.ToString, rs.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("vie_ci2").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("vie_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ci1 = Format(DateTime.Parse(rs.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((IsDBNull(rs.Fields("vie_ap2").Value)) OrElse (Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (ma1 > hora_em2) Or (ci1 < hora_em2)) Then
                                        If (Not (rs Is Nothing)) Then
                                            If rs.State > 0 Then
                                                rs.Close()
                                            End If
                                            rs = Nothing
                                        End If
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If
                            ' Saturday slot 2, sab_ columns.
                            If (num_dia = 6) Then
                                Try
                                    If ((Not IsDBNull(rs.Fields("sab_ap2").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("ret_ing_sab").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(RestarHoras(rs.Fields("sab_ap2").Value.ToString, rs.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("sab_ci2").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("sab_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ci1 = Format(DateTime.Parse(rs.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((IsDBNull(rs.Fields("sab_ap2").Value)) OrElse (Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (ma1 > hora_em2) Or (ci1 < hora_em2)) Then
                                        If (Not (rs Is Nothing)) Then
                                            If rs.State > 0 Then
                                                rs.Close()
                                            End If
                                            rs = Nothing
                                        End If
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If
                            ' Sunday slot 2, dom_ columns.
                            If (num_dia = 7) Then
                                Try
                                    If ((Not IsDBNull(rs.Fields("dom_ap2").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("ret_ing_dom").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ma1 = Format(DateTime.Parse(RestarHoras(rs.Fields("dom_ap2").Value.ToString, rs.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                    If ((Not IsDBNull(rs.Fields("dom_ci2").Value)) AndAlso Not Format(DateTime.Parse(rs.Fields("dom_ci2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                        ci1 = Format(DateTime.Parse(rs.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                    End If
                                    If ((IsDBNull(rs.Fields("dom_ap2").Value)) OrElse (Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (ma1 > hora_em2) Or (ci1 < hora_em2)) Then
                                        If (Not (rs Is Nothing)) Then
                                            If rs.State > 0 Then
                                                rs.Close()
                                            End If
                                            rs = Nothing
                                        End If
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.2 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m2 & " -  num_part: " & num_part_m2)
                                End Try
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' The message goes to eventlog_control without the cuenta_m2 or num_part_m2
                    ' values. Control then continues to the cleanup below, giving False.
                    Err.Clear()
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " & ex.Message)
                End Try
            End If
            ' Common exit for no row, a time inside slot 2, neither slot active, and failures
            ' caught above. The recordset is closed here if it is still open.
            If (Not (rs Is Nothing)) Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            ' False covers both "inside a slot" and "no decision could be made"; callers cannot
            ' tell these apart from the return value.
            Return False
        Catch ex As Exception
            ' Catches failures before or during the query, such as a failed Open. rs may be
            ' Nothing or unopened at this point, hence both checks before closing.
            Err.Clear()
            If (Not (rs Is Nothing)) Then
                If rs.State > 0 Then
                    rs.Close()
                End If
                rs = Nothing
            End If
            ' Logged with a fixed context text that carries no key values; the result defaults to
            ' False, the same as an in-schedule time.
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - fuera_apert")
            Return False
        End Try
    End Function

End Class
