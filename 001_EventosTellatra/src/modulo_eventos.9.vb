' Decides whether the current time of day is already past today's scheduled opening for one
' account and partition, reading the first matching row of the horario table over the shared ADODB
' connection dbs. The current weekday selects one block of columns per shift. Each block turns the
' opening time, optionally extended through Module1.SumarHoras, and the closing time into
' time-of-day values and compares them with the current time. Shift 1 is tested first, and a shift
' 1 match returns True unless shift 2 is active and shift 1's closing time has passed. Shift 2 is
' also tested whenever shift 1 is inactive, failed or did not match. Failures are passed to
' errors_log and yield False.
Imports System.Net.Mail
Imports ADODB
Imports Microsoft.Win32
Partial Public Class modulo_eventos

    ''' <summary>
    ''' Reports whether today's scheduled opening for the given account and partition has passed. It
    ''' checks shift 1 (activo1) first, then shift 2 (activo2). It returns False when there is no
    ''' schedule row, when neither shift applies, or on any logged failure.
    ''' </summary>
    Private Function pasada_apert(ByVal cuenta_m2 As String, ByVal num_part_m2 As String) As Boolean 'Caso abrir cuenta
        'CASO 5 DE ABRIR CUENTA
        Dim resultado1 As Boolean
        ' Holds the current time of day. It is set once before any comparison, so both shifts are
        ' measured against the same instant.
        Dim hora_act As Date
        ' hhsal1 is the effective opening deadline (the opening time, possibly with its delay
        ' applied) and hhsal2 is the closing time, both as time-of-day values.
        Dim hhsal1 As Date
        ' Both deadline variables start at the Date default, midnight of the minimum date, and are
        ' assigned only when a column holds a non-midnight time. If no closing time is set, hhsal2
        ' stays at midnight, so hhsal2 < hora_act holds whenever the current time is later than
        ' 00:00:00, and the shift counts as passed. Neither variable is reset between shift 1 and
        ' shift 2, so a shift 2 block with an unset column reuses whatever shift 1 left.
        Dim hhsal2 As Date
        ' Today's weekday number, from 1 to 7. In each shift only the day block whose number
        ' equals it runs, so at most one block per shift does any work.
        Dim dia_sem1 As Integer
        ' One recordset serves the whole method, and every path that returns closes and releases
        ' it first.
        Dim rs_horario As Recordset
        ' Because it is created before the Try, the outer Catch always has an object to test. If
        ' Open never ran, its State is 0 and no Close is attempted there.
        rs_horario = New Recordset
        resultado1 = False
        ' Failures outside the per-day Try blocks, such as the query itself or reading the activo
        ' flags, land in the outer Catch and give False.
        Try
            ' With Monday as the first day, 1 is Monday and 7 is Sunday, for example Wednesday
            ' gives 3. Exactly one day block per shift can match.
            dia_sem1 = Weekday(Now, FirstDayOfWeek.Monday)
            Dim d1 = Now
            d1 = d1.ToUniversalTime
            ' The UTC round trip lands back on local time. Formatting to "HH:mm:ss" and converting
            ' back drops the date, so every comparison below is time-of-day only. Example: 2:30:05
            ' PM becomes 14:30:05.
            hora_act = CDate(Format(d1.ToLocalTime, "HH:mm:ss"))
            ' A fresh recordset replaces the one created before the Try; that earlier one was
            ' never opened.
            rs_horario = New Recordset
            ' Single quotes in both arguments are doubled so they stay inside the SQL string
            ' literals. Only the current (first) row is read, so any extra rows for the same
            ' account and partition are ignored.
            rs_horario.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m2, "'", "''") & "' and num_part = '" & Replace(num_part_m2, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' With no schedule row, both shift blocks are skipped and the result is False.
            If rs_horario.EOF = False Then

                'activo 1
                If (IsDBNull(rs_horario.Fields("activo1").Value) = False) Then
                    ' The flag must render exactly as "True", which is what Boolean.ToString
                    ' gives. Any other text, such as "1" or "true", leaves the shift inactive.
                    If (rs_horario.Fields("activo1").Value).ToString = "True" Then
                        'lunes
                        If dia_sem1 = 1 Then
                            ' Each day block has its own Try. A value DateTime.Parse cannot read,
                            ' such as non-time text in lun_ap1, is logged here and the method
                            ' moves on to the shift 2 checks instead of failing as a whole.
                            Try
                                ' A time of 00:00:00 is treated as "not set". The check compares
                                ' formatted strings, so only the time part matters, not how the
                                ' column stores the date.
                                If (IsDBNull(rs_horario.Fields("lun_ap1").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("lun_ap1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    ' Parsing, formatting to HH:mm:ss and converting back with
                                    ' CDate gives the same time-of-day form as hora_act, so the
                                    ' comparisons line up. Seconds are kept and any fraction of a
                                    ' second is dropped.
                                    hhsal1 = CDate(Format(DateTime.Parse((rs_horario.Fields("lun_ap1").Value).ToString), "HH:mm:ss"))

                                    ' The per-day delay is applied only when it is present,
                                    ' non-empty and not 00:00:00. Otherwise the plain opening time
                                    ' stays as the deadline.
                                    If (IsDBNull(rs_horario.Fields("ret_ape_lun").Value) = False) And (rs_horario.Fields("ret_ape_lun").Value).ToString <> "" Then
                                        ' The delay is parsed as a time too. A non-empty delay
                                        ' that is not a readable time throws here, and the day's
                                        ' Catch logs it and skips this day's decision. hhsal1 then
                                        ' keeps the plain opening time for any shift 2 block that
                                        ' does not overwrite it.
                                        If (Format(DateTime.Parse((rs_horario.Fields("ret_ape_lun").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then

                                            ' The result of Module1.SumarHoras on the opening time
                                            ' and the delay becomes the opening deadline. It is
                                            ' reduced to time-of-day like the other values.
                                            hhsal1 = CDate(Format(DateTime.Parse(Module1.SumarHoras((rs_horario.Fields("lun_ap1").Value).ToString, (rs_horario.Fields("ret_ape_lun").Value).ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If
                                ' The closing time is read whether or not an opening time was set.
                                ' It only replaces hhsal2 when it is non-midnight.
                                If (IsDBNull(rs_horario.Fields("lun_ci1").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("lun_ci1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    ' Example: a lun_ci1 of 14:00 gives hhsal2 14:00:00, while a
                                    ' null or 00:00:00 value leaves hhsal2 as it was.
                                    hhsal2 = CDate(Format(DateTime.Parse((rs_horario.Fields("lun_ci1").Value).ToString), "HH:mm:ss"))

                                End If

                                ' Shift 1 counts as passed when the opening is stored as 00:00:00,
                                ' when the opening deadline is earlier than now, or when the
                                ' closing time is earlier than now. Example: opening 08:00 with no
                                ' delay, closing 14:00. Now 07:00 matches none of these and falls
                                ' through; now 09:00 matches.
                                If (IsDBNull(rs_horario.Fields("lun_ap1").Value) = True) OrElse (Format(DateTime.Parse((rs_horario.Fields("lun_ap1").Value).ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (hhsal1 < hora_act) Or (hhsal2 < hora_act) Then
                                    ' Value.ToString is used without a null check here. A null
                                    ' activo2 does not render as "True", so it behaves as
                                    ' inactive.
                                    If (rs_horario.Fields("activo2").Value).ToString = "True" Then
                                        ' When shift 2 is also active and shift 1's closing time
                                        ' has already passed, Exit Try skips the Return below so
                                        ' the shift 2 block makes the decision. If only the
                                        ' opening deadline has passed, True is returned even with
                                        ' shift 2 active. Example: opening 08:00, closing 14:00,
                                        ' now 15:00 with activo2 "True" goes on to shift 2; now
                                        ' 09:00 returns True.
                                        If hhsal2 < hora_act Then Exit Try
                                    End If
                                    ' Return skips the cleanup at the end of the Try, so the
                                    ' recordset is closed here before leaving.
                                    If rs_horario Is Nothing = False Then
                                        ' In ADO a State of 0 means closed, so Close is called
                                        ' only when the recordset is in some other state.
                                        If rs_horario.State > 0 Then 'está abierto
                                            rs_horario.Close()
                                        End If
                                        rs_horario = Nothing
                                    End If
                                    ' Reaching this line means shift 1 decided alone. Either shift
                                    ' 2 is not active, or the opening test matched while the
                                    ' closing time has not yet passed.
                                    Return True
                                End If
                            Catch ex As Exception
                                ' This resets the Err object, so the exception handled here is not
                                ' left in it.
                                Err.Clear()
                                ' The shift and day number in the message identify which block
                                ' failed.
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 1 - " & cuenta_m2 + " num_part: " & num_part_m2)
                            End Try
                        End If

                        'martes
                        If dia_sem1 = 2 Then
                            ' Same steps as Monday, using the mar_* fields and ret_ape_mar.
                            Try
                                ' AndAlso keeps DateTime.Parse from running on a null value, whose
                                ' ToString is an empty string that Parse would reject.
                                If (IsDBNull(rs_horario.Fields("mar_ap1").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("mar_ap1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal1 = CDate(Format(DateTime.Parse((rs_horario.Fields("mar_ap1").Value).ToString), "HH:mm:ss"))

                                    ' And evaluates both sides even for a null column. That does
                                    ' not throw, because DBNull's ToString is an empty string, so
                                    ' the whole test is simply False.
                                    If (IsDBNull(rs_horario.Fields("ret_ape_mar").Value) = False) And (rs_horario.Fields("ret_ape_mar").Value).ToString <> "" Then
                                        If (Format(DateTime.Parse((rs_horario.Fields("ret_ape_mar").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then

                                            ' The raw texts of mar_ap1 and ret_ape_mar are passed,
                                            ' not the normalised hhsal1. Whatever SumarHoras
                                            ' returns must be text DateTime.Parse accepts, or the
                                            ' day's Catch takes over and the Tuesday decision is
                                            ' skipped.
                                            hhsal1 = CDate(Format(DateTime.Parse(Module1.SumarHoras((rs_horario.Fields("mar_ap1").Value).ToString, (rs_horario.Fields("ret_ape_mar").Value).ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If
                                ' mar_ci1 is read even when mar_ap1 was null or midnight, so a
                                ' closing time can mark the shift as passed on its own.
                                If (IsDBNull(rs_horario.Fields("mar_ci1").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("mar_ci1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal2 = CDate(Format(DateTime.Parse((rs_horario.Fields("mar_ci1").Value).ToString), "HH:mm:ss"))

                                End If

                                ' Example: mar_ap1 09:00 with no delay, and mar_ci1 18:00. At
                                ' 08:30 nothing matches and the block ends without returning. At
                                ' 18:30 the closing test matches.
                                If (IsDBNull(rs_horario.Fields("mar_ap1").Value) = True) OrElse (Format(DateTime.Parse((rs_horario.Fields("mar_ap1").Value).ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (hhsal1 < hora_act) Or (hhsal2 < hora_act) Then
                                    If (rs_horario.Fields("activo2").Value).ToString = "True" Then
                                        ' Example with activo2 "True": closing 18:00 and now 18:30
                                        ' leaves through Exit Try to the Tuesday block of shift 2.
                                        ' Opening 09:00, closing 18:00 and now 10:00 returns True
                                        ' from shift 1.
                                        If hhsal2 < hora_act Then Exit Try
                                    End If
                                    If rs_horario Is Nothing = False Then
                                        If rs_horario.State > 0 Then 'está abierto
                                            rs_horario.Close()
                                        End If
                                        rs_horario = Nothing
                                    End If
                                    Return True
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' After logging, control continues past this day block. No other
                                ' shift 1 day can match, so the next step is the shift 2 section.
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 2 - " & cuenta_m2 + " num_part: " & num_part_m2)
                            End Try
                        End If

                        'miercoles
                        If dia_sem1 = 3 Then
                            ' Same steps as Monday, using the mie_* fields and ret_ape_mie.
                            Try
                                ' An mie_ap1 of 00:00:00 is skipped here, leaving hhsal1 at its
                                ' earlier value. The decision below then matches through its own
                                ' midnight test instead.
                                If (IsDBNull(rs_horario.Fields("mie_ap1").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("mie_ap1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal1 = CDate(Format(DateTime.Parse((rs_horario.Fields("mie_ap1").Value).ToString), "HH:mm:ss"))

                                    If (IsDBNull(rs_horario.Fields("ret_ape_mie").Value) = False) And (rs_horario.Fields("ret_ape_mie").Value).ToString <> "" Then
                                        ' A delay of 00:00:00 counts as no delay, so
                                        ' Module1.SumarHoras is not called and hhsal1 stays the
                                        ' plain opening time.
                                        If (Format(DateTime.Parse((rs_horario.Fields("ret_ape_mie").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then

                                            hhsal1 = CDate(Format(DateTime.Parse(Module1.SumarHoras((rs_horario.Fields("mie_ap1").Value).ToString, (rs_horario.Fields("ret_ape_mie").Value).ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If
                                If (IsDBNull(rs_horario.Fields("mie_ci1").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("mie_ci1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal2 = CDate(Format(DateTime.Parse((rs_horario.Fields("mie_ci1").Value).ToString), "HH:mm:ss"))

                                End If

                                ' Example: mie_ap1 is null. OrElse skips the midnight parse, and
                                ' the whole test is true at any time of day, so Wednesday counts
                                ' as passed at once.
                                If (IsDBNull(rs_horario.Fields("mie_ap1").Value) = True) OrElse (Format(DateTime.Parse((rs_horario.Fields("mie_ap1").Value).ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (hhsal1 < hora_act) Or (hhsal2 < hora_act) Then
                                    If (rs_horario.Fields("activo2").Value).ToString = "True" Then
                                        If hhsal2 < hora_act Then Exit Try
                                    End If
                                    If rs_horario Is Nothing = False Then
                                        If rs_horario.State > 0 Then 'está abierto
                                            rs_horario.Close()
                                        End If
                                        rs_horario = Nothing
                                    End If
                                    Return True
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' A Wednesday failure is logged with dia 3. The method then ends
                                ' with False unless the shift 2 block returns True.
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 3 - " & cuenta_m2 + " num_part: " & num_part_m2)

                            End Try
                        End If


                        'Jueves
                        If dia_sem1 = 4 Then
                            ' Same steps as Monday, using the jue_* fields and ret_ape_jue.
                            Try
                                If (IsDBNull(rs_horario.Fields("jue_ap1").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("jue_ap1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal1 = CDate(Format(DateTime.Parse((rs_horario.Fields("jue_ap1").Value).ToString), "HH:mm:ss"))

                                    If (IsDBNull(rs_horario.Fields("ret_ape_jue").Value) = False) And (rs_horario.Fields("ret_ape_jue").Value).ToString <> "" Then
                                        If (Format(DateTime.Parse((rs_horario.Fields("ret_ape_jue").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then

                                            ' Only the HH:mm:ss part of the returned value is
                                            ' kept, so any date part it carries is dropped. The
                                            ' deadline is then compared as a time of day like the
                                            ' other values.
                                            hhsal1 = CDate(Format(DateTime.Parse(Module1.SumarHoras((rs_horario.Fields("jue_ap1").Value).ToString, (rs_horario.Fields("ret_ape_jue").Value).ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If
                                If (IsDBNull(rs_horario.Fields("jue_ci1").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("jue_ci1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal2 = CDate(Format(DateTime.Parse((rs_horario.Fields("jue_ci1").Value).ToString), "HH:mm:ss"))

                                End If

                                ' Example of a shift that runs past midnight: jue_ap1 20:00 and
                                ' jue_ci1 02:00. hhsal2 is 02:00, which is earlier than any time
                                ' after 02:00, so from 02:00:01 the closing test matches even
                                ' before the 20:00 opening.
                                If (IsDBNull(rs_horario.Fields("jue_ap1").Value) = True) OrElse (Format(DateTime.Parse((rs_horario.Fields("jue_ap1").Value).ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (hhsal1 < hora_act) Or (hhsal2 < hora_act) Then
                                    If (rs_horario.Fields("activo2").Value).ToString = "True" Then
                                        If hhsal2 < hora_act Then Exit Try
                                    End If
                                    If rs_horario Is Nothing = False Then
                                        If rs_horario.State > 0 Then 'está abierto
                                            rs_horario.Close()
                                        End If
                                        rs_horario = Nothing
                                    End If
                                    Return True
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 4 - " & cuenta_m2 + " num_part: " & num_part_m2)
                            End Try
                        End If

                        'viernes
                        If dia_sem1 = 5 Then
                            ' Same steps as Monday, using the vie_* fields and ret_ape_vie.
                            Try
                                If (IsDBNull(rs_horario.Fields("vie_ap1").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("vie_ap1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal1 = CDate(Format(DateTime.Parse((rs_horario.Fields("vie_ap1").Value).ToString), "HH:mm:ss"))

                                    If (IsDBNull(rs_horario.Fields("ret_ape_vie").Value) = False) And (rs_horario.Fields("ret_ape_vie").Value).ToString <> "" Then
                                        If (Format(DateTime.Parse((rs_horario.Fields("ret_ape_vie").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then

                                            hhsal1 = CDate(Format(DateTime.Parse(Module1.SumarHoras((rs_horario.Fields("vie_ap1").Value).ToString, (rs_horario.Fields("ret_ape_vie").Value).ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If
                                If (IsDBNull(rs_horario.Fields("vie_ci1").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("vie_ci1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal2 = CDate(Format(DateTime.Parse((rs_horario.Fields("vie_ci1").Value).ToString), "HH:mm:ss"))

                                End If

                                ' Comparisons include seconds. With vie_ci1 17:00:00 and now
                                ' exactly 17:00:00 the values are equal and < is false, so the
                                ' closing test only matches from 17:00:01.
                                If (IsDBNull(rs_horario.Fields("vie_ap1").Value) = True) OrElse (Format(DateTime.Parse((rs_horario.Fields("vie_ap1").Value).ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (hhsal1 < hora_act) Or (hhsal2 < hora_act) Then
                                    If (rs_horario.Fields("activo2").Value).ToString = "True" Then
                                        If hhsal2 < hora_act Then Exit Try
                                    End If
                                    If rs_horario Is Nothing = False Then
                                        If rs_horario.State > 0 Then 'está abierto
                                            rs_horario.Close()
                                        End If
                                        rs_horario = Nothing
                                    End If
                                    Return True
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 5 - " & cuenta_m2 + " num_part: " & num_part_m2)
                            End Try
                        End If

                        'sabado
                        If dia_sem1 = 6 Then
                            ' Same steps as Monday, using the sab_* fields and ret_ape_sab.
                            Try
                                ' A Saturday opening stored as exactly 00:00:00 is treated as
                                ' unset here and matches the midnight test below. An opening at
                                ' midnight therefore always counts as passed.
                                If (IsDBNull(rs_horario.Fields("sab_ap1").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("sab_ap1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal1 = CDate(Format(DateTime.Parse((rs_horario.Fields("sab_ap1").Value).ToString), "HH:mm:ss"))

                                    If (IsDBNull(rs_horario.Fields("ret_ape_sab").Value) = False) And (rs_horario.Fields("ret_ape_sab").Value).ToString <> "" Then
                                        If (Format(DateTime.Parse((rs_horario.Fields("ret_ape_sab").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then

                                            hhsal1 = CDate(Format(DateTime.Parse(Module1.SumarHoras((rs_horario.Fields("sab_ap1").Value).ToString, (rs_horario.Fields("ret_ape_sab").Value).ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If
                                If (IsDBNull(rs_horario.Fields("sab_ci1").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("sab_ci1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal2 = CDate(Format(DateTime.Parse((rs_horario.Fields("sab_ci1").Value).ToString), "HH:mm:ss"))

                                End If

                                If (IsDBNull(rs_horario.Fields("sab_ap1").Value) = True) OrElse (Format(DateTime.Parse((rs_horario.Fields("sab_ap1").Value).ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (hhsal1 < hora_act) Or (hhsal2 < hora_act) Then
                                    If (rs_horario.Fields("activo2").Value).ToString = "True" Then
                                        If hhsal2 < hora_act Then Exit Try
                                    End If
                                    If rs_horario Is Nothing = False Then
                                        If rs_horario.State > 0 Then 'está abierto
                                            rs_horario.Close()
                                        End If
                                        rs_horario = Nothing
                                    End If
                                    Return True
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 6 - " & cuenta_m2 + " num_part: " & num_part_m2)

                            End Try
                        End If

                        'domingo
                        If dia_sem1 = 7 Then
                            ' Same steps as Monday, using the dom_* fields and ret_ape_dom.
                            Try
                                ' Sunday is number 7 because the Weekday call starts the week on
                                ' Monday.
                                If (IsDBNull(rs_horario.Fields("dom_ap1").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("dom_ap1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal1 = CDate(Format(DateTime.Parse((rs_horario.Fields("dom_ap1").Value).ToString), "HH:mm:ss"))

                                    If (IsDBNull(rs_horario.Fields("ret_ape_dom").Value) = False) And (rs_horario.Fields("ret_ape_dom").Value).ToString <> "" Then
                                        If (Format(DateTime.Parse((rs_horario.Fields("ret_ape_dom").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then

                                            hhsal1 = CDate(Format(DateTime.Parse(Module1.SumarHoras((rs_horario.Fields("dom_ap1").Value).ToString, (rs_horario.Fields("ret_ape_dom").Value).ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If
                                If (IsDBNull(rs_horario.Fields("dom_ci1").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("dom_ci1").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal2 = CDate(Format(DateTime.Parse((rs_horario.Fields("dom_ci1").Value).ToString), "HH:mm:ss"))

                                End If

                                If (IsDBNull(rs_horario.Fields("dom_ap1").Value) = True) OrElse (Format(DateTime.Parse((rs_horario.Fields("dom_ap1").Value).ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (hhsal1 < hora_act) Or (hhsal2 < hora_act) Then
                                    If (rs_horario.Fields("activo2").Value).ToString = "True" Then
                                        If hhsal2 < hora_act Then Exit Try
                                    End If
                                    If rs_horario Is Nothing = False Then
                                        If rs_horario.State > 0 Then 'está abierto
                                            rs_horario.Close()
                                        End If
                                        rs_horario = Nothing
                                    End If
                                    Return True
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' This is the last shift 1 day block. The shift 2 section runs
                                ' after it whenever shift 1 did not return True, whether shift 1
                                ' was inactive, failed, did not match or left through Exit Try.
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 7 - " & cuenta_m2 + " num_part: " & num_part_m2)
                            End Try
                        End If
                    End If
                End If

                'activo2
                If (IsDBNull(rs_horario.Fields("activo2").Value) = False) Then
                    If (rs_horario.Fields("activo2").Value).ToString = "True" Then
                        'lunes
                        If dia_sem1 = 1 Then
                            Try
                                ' Shift 2 uses the *_ap2 and *_ci2 times but shares the same
                                ' per-day delay column (ret_ape_*) as shift 1.
                                If (IsDBNull(rs_horario.Fields("lun_ap2").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("lun_ap2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    ' When lun_ap2 is set, hhsal1 is overwritten. Otherwise it
                                    ' keeps what shift 1 left, but then the null or midnight test
                                    ' below already matches, so the kept value does not change the
                                    ' outcome.
                                    hhsal1 = CDate(Format(DateTime.Parse((rs_horario.Fields("lun_ap2").Value).ToString), "HH:mm:ss"))

                                    If (IsDBNull(rs_horario.Fields("ret_ape_lun").Value) = False) And (rs_horario.Fields("ret_ape_lun").Value).ToString <> "" Then
                                        If (Format(DateTime.Parse((rs_horario.Fields("ret_ape_lun").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then

                                            hhsal1 = CDate(Format(DateTime.Parse(Module1.SumarHoras((rs_horario.Fields("lun_ap2").Value).ToString, (rs_horario.Fields("ret_ape_lun").Value).ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If
                                If (IsDBNull(rs_horario.Fields("lun_ci2").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("lun_ci2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    ' If lun_ci2 is unset, hhsal2 keeps shift 1's closing time, or
                                    ' the midnight default when shift 1 set none. That leftover
                                    ' value then decides the closing test below.
                                    hhsal2 = CDate(Format(DateTime.Parse((rs_horario.Fields("lun_ci2").Value).ToString), "HH:mm:ss"))

                                End If

                                ' Unlike shift 1, there is no Exit Try here, so a true condition
                                ' is final. A false one falls through to Return False.
                                If (IsDBNull(rs_horario.Fields("lun_ap2").Value) = True) OrElse (Format(DateTime.Parse((rs_horario.Fields("lun_ap2").Value).ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (hhsal1 < hora_act) Or (hhsal2 < hora_act) Then
                                    If rs_horario Is Nothing = False Then
                                        If rs_horario.State > 0 Then 'está abierto
                                            rs_horario.Close()
                                        End If
                                        rs_horario = Nothing
                                    End If
                                    Return True
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' A failure in a shift 2 day block is logged with activo 2. The
                                ' method then returns False through the final cleanup.
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 1 - " & cuenta_m2 + " num_part: " & num_part_m2)
                            End Try
                        End If

                        'martes
                        If dia_sem1 = 2 Then
                            Try
                                If (IsDBNull(rs_horario.Fields("mar_ap2").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("mar_ap2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal1 = CDate(Format(DateTime.Parse((rs_horario.Fields("mar_ap2").Value).ToString), "HH:mm:ss"))

                                    If (IsDBNull(rs_horario.Fields("ret_ape_mar").Value) = False) And (rs_horario.Fields("ret_ape_mar").Value).ToString <> "" Then
                                        If (Format(DateTime.Parse((rs_horario.Fields("ret_ape_mar").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then

                                            hhsal1 = CDate(Format(DateTime.Parse(Module1.SumarHoras((rs_horario.Fields("mar_ap2").Value).ToString, (rs_horario.Fields("ret_ape_mar").Value).ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If
                                If (IsDBNull(rs_horario.Fields("mar_ci2").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("mar_ci2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal2 = CDate(Format(DateTime.Parse((rs_horario.Fields("mar_ci2").Value).ToString), "HH:mm:ss"))

                                End If

                                ' Example: mar_ap2 16:00 with no delay, mar_ci2 20:00. At 16:30
                                ' the opening test matches and True is returned. At 15:30 nothing
                                ' matches and the method falls through to False.
                                If (IsDBNull(rs_horario.Fields("mar_ap2").Value) = True) OrElse (Format(DateTime.Parse((rs_horario.Fields("mar_ap2").Value).ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (hhsal1 < hora_act) Or (hhsal2 < hora_act) Then
                                    If rs_horario Is Nothing = False Then
                                        If rs_horario.State > 0 Then 'está abierto
                                            rs_horario.Close()
                                        End If
                                        rs_horario = Nothing
                                    End If
                                    Return True
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 2 - " & cuenta_m2 + " num_part: " & num_part_m2)
                            End Try
                        End If

                        'miercoles
                        If dia_sem1 = 3 Then
                            Try
                                If (IsDBNull(rs_horario.Fields("mie_ap2").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("mie_ap2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal1 = CDate(Format(DateTime.Parse((rs_horario.Fields("mie_ap2").Value).ToString), "HH:mm:ss"))

                                    If (IsDBNull(rs_horario.Fields("ret_ape_mie").Value) = False) And (rs_horario.Fields("ret_ape_mie").Value).ToString <> "" Then
                                        ' The delay is parsed in a separate inner test, only after
                                        ' it is known to be non-null and non-empty, because
                                        ' parsing an empty string would throw.
                                        If (Format(DateTime.Parse((rs_horario.Fields("ret_ape_mie").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then

                                            hhsal1 = CDate(Format(DateTime.Parse(Module1.SumarHoras((rs_horario.Fields("mie_ap2").Value).ToString, (rs_horario.Fields("ret_ape_mie").Value).ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If
                                If (IsDBNull(rs_horario.Fields("mie_ci2").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("mie_ci2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal2 = CDate(Format(DateTime.Parse((rs_horario.Fields("mie_ci2").Value).ToString), "HH:mm:ss"))

                                End If

                                If (IsDBNull(rs_horario.Fields("mie_ap2").Value) = True) OrElse (Format(DateTime.Parse((rs_horario.Fields("mie_ap2").Value).ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (hhsal1 < hora_act) Or (hhsal2 < hora_act) Then
                                    If rs_horario Is Nothing = False Then
                                        If rs_horario.State > 0 Then 'está abierto
                                            rs_horario.Close()
                                        End If
                                        rs_horario = Nothing
                                    End If
                                    Return True
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 3 - " & cuenta_m2 + " num_part: " & num_part_m2)
                            End Try
                        End If


                        'Jueves
                        If dia_sem1 = 4 Then
                            Try
                                ' On Thursday the text returned by Module1.SumarHoras for jue_ap2
                                ' and ret_ape_jue replaces the plain opening time. Only the
                                ' opening test moves; the closing test uses jue_ci2 unchanged.
                                If (IsDBNull(rs_horario.Fields("jue_ap2").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("jue_ap2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal1 = CDate(Format(DateTime.Parse((rs_horario.Fields("jue_ap2").Value).ToString), "HH:mm:ss"))

                                    If (IsDBNull(rs_horario.Fields("ret_ape_jue").Value) = False) And (rs_horario.Fields("ret_ape_jue").Value).ToString <> "" Then
                                        If (Format(DateTime.Parse((rs_horario.Fields("ret_ape_jue").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then

                                            hhsal1 = CDate(Format(DateTime.Parse(Module1.SumarHoras((rs_horario.Fields("jue_ap2").Value).ToString, (rs_horario.Fields("ret_ape_jue").Value).ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If
                                If (IsDBNull(rs_horario.Fields("jue_ci2").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("jue_ci2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal2 = CDate(Format(DateTime.Parse((rs_horario.Fields("jue_ci2").Value).ToString), "HH:mm:ss"))

                                End If

                                If (IsDBNull(rs_horario.Fields("jue_ap2").Value) = True) OrElse (Format(DateTime.Parse((rs_horario.Fields("jue_ap2").Value).ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (hhsal1 < hora_act) Or (hhsal2 < hora_act) Then
                                    If rs_horario Is Nothing = False Then
                                        If rs_horario.State > 0 Then 'está abierto
                                            rs_horario.Close()
                                        End If
                                        rs_horario = Nothing
                                    End If
                                    Return True
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 4 - " & cuenta_m2 + " num_part: " & num_part_m2)
                            End Try
                        End If

                        'viernes
                        If dia_sem1 = 5 Then
                            Try
                                If (IsDBNull(rs_horario.Fields("vie_ap2").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("vie_ap2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal1 = CDate(Format(DateTime.Parse((rs_horario.Fields("vie_ap2").Value).ToString), "HH:mm:ss"))

                                    If (IsDBNull(rs_horario.Fields("ret_ape_vie").Value) = False) And (rs_horario.Fields("ret_ape_vie").Value).ToString <> "" Then
                                        If (Format(DateTime.Parse((rs_horario.Fields("ret_ape_vie").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then

                                            hhsal1 = CDate(Format(DateTime.Parse(Module1.SumarHoras((rs_horario.Fields("vie_ap2").Value).ToString, (rs_horario.Fields("ret_ape_vie").Value).ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If
                                If (IsDBNull(rs_horario.Fields("vie_ci2").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("vie_ci2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal2 = CDate(Format(DateTime.Parse((rs_horario.Fields("vie_ci2").Value).ToString), "HH:mm:ss"))

                                End If

                                ' Example: vie_ap2 is set, vie_ci2 is null and shift 1 is
                                ' inactive. hhsal2 keeps its default midnight, so the closing test
                                ' is true after 00:00:00 and Friday's shift 2 returns True.
                                If (IsDBNull(rs_horario.Fields("vie_ap2").Value) = True) OrElse (Format(DateTime.Parse((rs_horario.Fields("vie_ap2").Value).ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (hhsal1 < hora_act) Or (hhsal2 < hora_act) Then
                                    If rs_horario Is Nothing = False Then
                                        If rs_horario.State > 0 Then 'está abierto
                                            rs_horario.Close()
                                        End If
                                        rs_horario = Nothing
                                    End If
                                    Return True
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 5 - " & cuenta_m2 + " num_part: " & num_part_m2)
                            End Try
                        End If

                        'sabado
                        If dia_sem1 = 6 Then
                            Try
                                If (IsDBNull(rs_horario.Fields("sab_ap2").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("sab_ap2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal1 = CDate(Format(DateTime.Parse((rs_horario.Fields("sab_ap2").Value).ToString), "HH:mm:ss"))

                                    If (IsDBNull(rs_horario.Fields("ret_ape_sab").Value) = False) And (rs_horario.Fields("ret_ape_sab").Value).ToString <> "" Then
                                        If (Format(DateTime.Parse((rs_horario.Fields("ret_ape_sab").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then

                                            hhsal1 = CDate(Format(DateTime.Parse(Module1.SumarHoras((rs_horario.Fields("sab_ap2").Value).ToString, (rs_horario.Fields("ret_ape_sab").Value).ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If
                                If (IsDBNull(rs_horario.Fields("sab_ci2").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("sab_ci2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal2 = CDate(Format(DateTime.Parse((rs_horario.Fields("sab_ci2").Value).ToString), "HH:mm:ss"))

                                End If

                                ' Example: sab_ap2 10:00 with no delay and sab_ci2 14:00, at
                                ' 09:59:59. Neither 10:00:00 nor 14:00:00 is earlier than now, so
                                ' the result is False. From 10:00:01 the opening test matches.
                                If (IsDBNull(rs_horario.Fields("sab_ap2").Value) = True) OrElse (Format(DateTime.Parse((rs_horario.Fields("sab_ap2").Value).ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (hhsal1 < hora_act) Or (hhsal2 < hora_act) Then
                                    If rs_horario Is Nothing = False Then
                                        If rs_horario.State > 0 Then 'está abierto
                                            rs_horario.Close()
                                        End If
                                        rs_horario = Nothing
                                    End If
                                    Return True
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 6 - " & cuenta_m2 + " num_part: " & num_part_m2)
                            End Try
                        End If

                        'domingo
                        If dia_sem1 = 7 Then
                            Try
                                If (IsDBNull(rs_horario.Fields("dom_ap2").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("dom_ap2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal1 = CDate(Format(DateTime.Parse((rs_horario.Fields("dom_ap2").Value).ToString), "HH:mm:ss"))

                                    If (IsDBNull(rs_horario.Fields("ret_ape_dom").Value) = False) And (rs_horario.Fields("ret_ape_dom").Value).ToString <> "" Then
                                        If (Format(DateTime.Parse((rs_horario.Fields("ret_ape_dom").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then

                                            hhsal1 = CDate(Format(DateTime.Parse(Module1.SumarHoras((rs_horario.Fields("dom_ap2").Value).ToString, (rs_horario.Fields("ret_ape_dom").Value).ToString)), "HH:mm:ss"))
                                        End If
                                    End If
                                End If
                                If (IsDBNull(rs_horario.Fields("dom_ci2").Value) = False) AndAlso (Format(DateTime.Parse((rs_horario.Fields("dom_ci2").Value).ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hhsal2 = CDate(Format(DateTime.Parse((rs_horario.Fields("dom_ci2").Value).ToString), "HH:mm:ss"))

                                End If

                                If (IsDBNull(rs_horario.Fields("dom_ap2").Value) = True) OrElse (Format(DateTime.Parse((rs_horario.Fields("dom_ap2").Value).ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss")) Or (hhsal1 < hora_act) Or (hhsal2 < hora_act) Then
                                    If rs_horario Is Nothing = False Then
                                        If rs_horario.State > 0 Then 'está abierto
                                            rs_horario.Close()
                                        End If
                                        rs_horario = Nothing
                                    End If
                                    Return True
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 7 - " & cuenta_m2 + " num_part: " & num_part_m2)
                            End Try
                        End If
                    End If
                End If
            End If

            ' This is reached when there is no row, when neither flag is "True", when no condition
            ' matched, or after a per-day failure was logged. All of these mean "not passed".
            If rs_horario Is Nothing = False Then
                If rs_horario.State > 0 Then 'está abierto
                    rs_horario.Close()
                End If
                rs_horario = Nothing
            End If
            Return False
        Catch ex As Exception
            Err.Clear()
            ' Unlike the per-day messages, this one carries no account, partition, shift or day.
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert")
            If rs_horario Is Nothing = False Then
                If rs_horario.State > 0 Then 'está abierto
                    ' Setting Filter to an empty string removes any ADO filter on the recordset
                    ' before it is closed.
                    rs_horario.Filter = ""
                    rs_horario.Close()
                End If
                rs_horario = Nothing
            End If
            ' Callers receive the same False for a failure here as for a schedule that has not
            ' passed, so a failed query reads as not passed.
            Return False
        End Try
    End Function

End Class
