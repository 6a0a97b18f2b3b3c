Partial Module Module2
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''validar si se deben mandar las aperturas adelantadass'''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Private Function pasada_apert(ByVal cuenta_m0 As String, ByVal num_part_m0 As String) As Boolean
        ' Default result. Every path that doesn't reach an explicit True assignment returns False.
        ' That includes no matching row, an inactive shift, an undecided check, and the outer
        ' catch.
        pasada_apert = False
        ' Only the first row that matches the account and partition is read; nothing moves the
        ' cursor past it. It is opened below and closed at the normal end, in the outer catch, or
        ' in the Finally block after an early return.
        Dim rs7 = New ADODB.Recordset
        ' The seven opening variables hold the effective opening time of one day; only the one for
        ' today is ever assigned. The shift-2 block writes to the same variable, so a shift-1
        ' value survives when the shift-2 field is null or midnight.
        Dim lunes_ape As DateTime
        Dim martes_ape As DateTime
        Dim miercoles_ape As DateTime
        Dim jueves_ape As DateTime
        Dim viernes_ape As DateTime
        Dim sabado_ape As DateTime
        Dim domingo_ape As DateTime
        ' The seven closing variables start unassigned and keep DateTime's default, midnight of 1
        ' January of year 1. That compares below any current time after 00:00:00, so a day with no
        ' usable closing time makes the "closing passed" test true.
        Dim lunes_cierre As DateTime
        Dim martes_cierre As DateTime
        Dim miercoles_cierre As DateTime
        Dim jueves_cierre As DateTime
        Dim viernes_cierre As DateTime
        Dim sabado_cierre As DateTime
        Dim domingo_cierre As DateTime
        ' Day index of today, 1 for Monday up to 7 for Sunday. It selects exactly one of the seven
        ' blocks in each shift section.
        Dim day As Integer
        ' Holds the current local time of day only, normalised the same way as the schedule
        ' values, so the comparisons below ignore the calendar date.
        Dim hora_actual As DateTime

        Try
            ' Weekday with FirstDayOfWeek.Monday numbers Monday as 1 and Sunday as 7. That order
            ' matches the lun, mar, mie, jue, vie, sab and dom column prefixes used by the day
            ' blocks.
            day = Weekday(Now(), FirstDayOfWeek.Monday)
            Dim ahora As DateTime = Now()
            ' Converting to UTC here and back with ToLocalTime on the next line returns the
            ' machine's local clock reading.
            ahora = ahora.ToUniversalTime
            ' Formatting to "HH:mm:ss" and assigning the text back to a DateTime drops the date
            ' part. Converting a time-only string gives that time on 1 January of year 1, the same
            ' date every schedule value below gets, so all "<" tests compare time of day. Example:
            ' today at 09:30:15 becomes 0001-01-01 09:30:15.
            hora_actual = Format(ahora.ToLocalTime, "HH:mm:ss")

            ' Single quotes in both arguments are doubled so they stay inside the SQL string
            ' literals. dbs must be an open connection when this runs, and the read-only lock
            ' means nothing is written back to horario.
            rs7.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m0, "'", "''") & "' and num_part = '" & Replace(num_part_m0, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' With no schedule row for this account and partition, both shift sections are skipped
            ' and the function returns False.
            If rs7.EOF = False Then
                ' Shift 1 is considered only when activo1 is non-null and its text is "True",
                ' which is how a true boolean field converts to string. Any other value skips to
                ' the shift-2 label.
                If Not IsDBNull(rs7.Fields("activo1").Value) Then
                    If rs7.Fields("activo1").Value.ToString = "True" Then

                        ' Monday, first shift. Each day block follows the same steps with its own
                        ' columns: build the effective opening time, read the closing time,
                        ' decide, and log any exception.
                        If day = 1 Then
                            ' Each day has its own Try. An exception is logged and swallowed, and
                            ' control falls through the remaining day tests, which cannot match,
                            ' and on into the shift-2 section.
                            Try


                                ' A midnight opening time counts as no opening configured for the
                                ' day. Passing the value through DateTime.Parse and Format reduces
                                ' it to a time of day, whatever date part or text form it was
                                ' stored with.
                                If Not IsDBNull(rs7.Fields("lun_ap1").Value) AndAlso Format(DateTime.Parse(rs7.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    lunes_ape = Format(DateTime.Parse(rs7.Fields("lun_ap1").Value.ToString), "HH:mm:ss")

                                    ' The delay applies only when ret_ape_lun is non-null, not
                                    ' empty and not midnight. The combined text returned by
                                    ' SumarHoras is parsed and replaces the plain opening time.
                                    ' The shift-2 Monday block uses this same delay column.
                                    If Not IsDBNull(rs7.Fields("ret_ape_lun").Value) And rs7.Fields("ret_ape_lun").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs7.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        lunes_ape = Format(DateTime.Parse(SumarHoras(rs7.Fields("lun_ap1").Value.ToString, rs7.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                ' The closing time is taken only when present and not midnight;
                                ' otherwise lunes_cierre keeps its default of midnight.
                                If Not IsDBNull(rs7.Fields("lun_ci1").Value) AndAlso Format(DateTime.Parse(rs7.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    lunes_cierre = Format(DateTime.Parse(rs7.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' The block answers True when the day has no opening time, when
                                ' the effective opening time is earlier than now, or when the
                                ' closing time is earlier than now. Example: lun_ap1 08:00, no
                                ' delay, lun_ci1 14:00. At 07:30 none of these holds and the block
                                ' ends without deciding; at 09:00, 08:00 < 09:00 holds.
                                If IsDBNull(rs7.Fields("lun_ap1").Value) OrElse Format(DateTime.Parse(rs7.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or lunes_ape < hora_actual Or lunes_cierre < hora_actual Then
                                    ' When shift 2 is active and the shift-1 closing time has
                                    ' already passed, shift 2 decides instead of returning here.
                                    ' Example: at 15:00 with lun_ci1 14:00, lun_ap2 16:00 and
                                    ' lun_ci2 20:00, neither second-shift time is below 15:00, so
                                    ' the function ends with False.
                                    If rs7.Fields("activo2").Value.ToString = "True" AndAlso lunes_cierre < hora_actual Then
                                        GoTo activo_2
                                    End If
                                    ' Decided: return True at once without evaluating shift 2.
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                ' Err.Clear resets Visual Basic's global Err object so no error
                                ' state leaks to later code. The log tag names shift, day, account
                                ' and partition so the failing column set can be traced.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 1 - dia 1 - " & cuenta_m0 & " num_part: " & num_part_m0)
                            End Try
                        End If
                        ' Tuesday, first shift: mar_ap1, mar_ci1 and the ret_ape_mar delay, with
                        ' the same rules as Monday.
                        If day = 2 Then
                            Try


                                If Not IsDBNull(rs7.Fields("mar_ap1").Value) AndAlso Format(DateTime.Parse(rs7.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    martes_ape = Format(DateTime.Parse(rs7.Fields("mar_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs7.Fields("ret_ape_mar").Value) And rs7.Fields("ret_ape_mar").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs7.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        martes_ape = Format(DateTime.Parse(SumarHoras(rs7.Fields("mar_ap1").Value.ToString, rs7.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(rs7.Fields("mar_ci1").Value) AndAlso Format(DateTime.Parse(rs7.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    martes_cierre = Format(DateTime.Parse(rs7.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs7.Fields("mar_ap1").Value) OrElse Format(DateTime.Parse(rs7.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or martes_ape < hora_actual Or martes_cierre < hora_actual Then
                                    ' GoTo leaves this inner Try for the label in the enclosing
                                    ' block. Visual Basic allows jumping out of a Try but not into
                                    ' one, which is why the label sits outside every day block.
                                    If rs7.Fields("activo2").Value.ToString = "True" AndAlso martes_cierre < hora_actual Then
                                        GoTo activo_2
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 1 - dia 2 - " & cuenta_m0 & " num_part: " & num_part_m0)
                            End Try
                        End If
                        ' Wednesday, first shift: mie_ap1, mie_ci1 and the ret_ape_mie delay.
                        If day = 3 Then
                            Try


                                If Not IsDBNull(rs7.Fields("mie_ap1").Value) AndAlso Format(DateTime.Parse(rs7.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    miercoles_ape = Format(DateTime.Parse(rs7.Fields("mie_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs7.Fields("ret_ape_mie").Value) And rs7.Fields("ret_ape_mie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs7.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        miercoles_ape = Format(DateTime.Parse(SumarHoras(rs7.Fields("mie_ap1").Value.ToString, rs7.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(rs7.Fields("mie_ci1").Value) AndAlso Format(DateTime.Parse(rs7.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    miercoles_cierre = Format(DateTime.Parse(rs7.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs7.Fields("mie_ap1").Value) OrElse Format(DateTime.Parse(rs7.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or miercoles_ape < hora_actual Or miercoles_cierre < hora_actual Then
                                    If rs7.Fields("activo2").Value.ToString = "True" AndAlso miercoles_cierre < hora_actual Then
                                        GoTo activo_2
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 1 - dia 3 - " & cuenta_m0 & " num_part: " & num_part_m0)
                            End Try
                        End If
                        ' Thursday, first shift: jue_ap1, jue_ci1 and the ret_ape_jue delay.
                        If day = 4 Then
                            Try


                                If Not IsDBNull(rs7.Fields("jue_ap1").Value) AndAlso Format(DateTime.Parse(rs7.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    jueves_ape = Format(DateTime.Parse(rs7.Fields("jue_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs7.Fields("ret_ape_jue").Value) And rs7.Fields("ret_ape_jue").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs7.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        jueves_ape = Format(DateTime.Parse(SumarHoras(rs7.Fields("jue_ap1").Value.ToString, rs7.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(rs7.Fields("jue_ci1").Value) AndAlso Format(DateTime.Parse(rs7.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    jueves_cierre = Format(DateTime.Parse(rs7.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs7.Fields("jue_ap1").Value) OrElse Format(DateTime.Parse(rs7.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or jueves_ape < hora_actual Or jueves_cierre < hora_actual Then
                                    If rs7.Fields("activo2").Value.ToString = "True" AndAlso jueves_cierre < hora_actual Then
                                        GoTo activo_2
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 1 - dia 4 - " & cuenta_m0 & " num_part: " & num_part_m0)
                            End Try
                        End If
                        ' Friday, first shift: vie_ap1, vie_ci1 and the ret_ape_vie delay.
                        If day = 5 Then
                            Try


                                If Not IsDBNull(rs7.Fields("vie_ap1").Value) AndAlso Format(DateTime.Parse(rs7.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    viernes_ape = Format(DateTime.Parse(rs7.Fields("vie_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs7.Fields("ret_ape_vie").Value) And rs7.Fields("ret_ape_vie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs7.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        viernes_ape = Format(DateTime.Parse(SumarHoras(rs7.Fields("vie_ap1").Value.ToString, rs7.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(rs7.Fields("vie_ci1").Value) AndAlso Format(DateTime.Parse(rs7.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    viernes_cierre = Format(DateTime.Parse(rs7.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs7.Fields("vie_ap1").Value) OrElse Format(DateTime.Parse(rs7.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or viernes_ape < hora_actual Or viernes_cierre < hora_actual Then
                                    If rs7.Fields("activo2").Value.ToString = "True" AndAlso viernes_cierre < hora_actual Then
                                        GoTo activo_2
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 1 - dia 5 - " & cuenta_m0 & " num_part: " & num_part_m0)
                            End Try
                        End If
                        ' Saturday, first shift: sab_ap1, sab_ci1 and the ret_ape_sab delay.
                        If day = 6 Then
                            Try


                                If Not IsDBNull(rs7.Fields("sab_ap1").Value) AndAlso Format(DateTime.Parse(rs7.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sabado_ape = Format(DateTime.Parse(rs7.Fields("sab_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs7.Fields("ret_ape_sab").Value) And rs7.Fields("ret_ape_sab").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs7.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        sabado_ape = Format(DateTime.Parse(SumarHoras(rs7.Fields("sab_ap1").Value.ToString, rs7.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(rs7.Fields("sab_ci1").Value) AndAlso Format(DateTime.Parse(rs7.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sabado_cierre = Format(DateTime.Parse(rs7.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs7.Fields("sab_ap1").Value) OrElse Format(DateTime.Parse(rs7.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or sabado_ape < hora_actual Or sabado_cierre < hora_actual Then
                                    If rs7.Fields("activo2").Value.ToString = "True" AndAlso sabado_cierre < hora_actual Then
                                        GoTo activo_2
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 1 - dia 6 - " & cuenta_m0 & " num_part: " & num_part_m0)
                            End Try
                        End If
                        ' Sunday, first shift: dom_ap1, dom_ci1 and the ret_ape_dom delay. This is
                        ' the last day tested, so control then continues into the shift-2 section.
                        If day = 7 Then
                            Try


                                If Not IsDBNull(rs7.Fields("dom_ap1").Value) AndAlso Format(DateTime.Parse(rs7.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    domingo_ape = Format(DateTime.Parse(rs7.Fields("dom_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs7.Fields("ret_ape_dom").Value) And rs7.Fields("ret_ape_dom").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs7.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        domingo_ape = Format(DateTime.Parse(SumarHoras(rs7.Fields("dom_ap1").Value.ToString, rs7.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(rs7.Fields("dom_ci1").Value) AndAlso Format(DateTime.Parse(rs7.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    domingo_cierre = Format(DateTime.Parse(rs7.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs7.Fields("dom_ap1").Value) OrElse Format(DateTime.Parse(rs7.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or domingo_ape < hora_actual Or domingo_cierre < hora_actual Then
                                    If rs7.Fields("activo2").Value.ToString = "True" AndAlso domingo_cierre < hora_actual Then
                                        GoTo activo_2
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 1 - dia 7 - " & cuenta_m0 & " num_part: " & num_part_m0)
                            End Try
                        End If

                    End If
                End If

' Control reaches this label in two ways. One is the GoTo from a first-shift block. The other is
' falling through when shift 1 is inactive, raised an exception, or did not decide. Shift 2 is
' therefore evaluated whenever activo2 is "True" and no earlier return happened.
activo_2:
                ' A null activo2 skips the second shift entirely, leading to the closing of the
                ' recordset and a False result.
                If Not IsDBNull(rs7.Fields("activo2").Value) Then
                    If rs7.Fields("activo2").Value.ToString = "True" Then

                        ' Monday, second shift: the same steps using lun_ap2 and lun_ci2, still
                        ' with the ret_ape_lun delay. There is no further shift to defer to, so
                        ' any decision condition returns True.
                        If day = 1 Then
                            Try


                                ' If lun_ap2 is null or midnight, lunes_ape keeps whatever shift 1
                                ' set, but the decision below then returns True anyway through its
                                ' own null-or-midnight test.
                                If Not IsDBNull(rs7.Fields("lun_ap2").Value) AndAlso Format(DateTime.Parse(rs7.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    lunes_ape = Format(DateTime.Parse(rs7.Fields("lun_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs7.Fields("ret_ape_lun").Value) And rs7.Fields("ret_ape_lun").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs7.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        lunes_ape = Format(DateTime.Parse(SumarHoras(rs7.Fields("lun_ap2").Value.ToString, rs7.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                ' If lun_ci2 is null or midnight, lunes_cierre keeps the shift-1
                                ' closing time. After the GoTo from shift 1, that time is already
                                ' below now, so the test below returns True. Example: lun_ci1
                                ' 14:00, no lun_ci2, at 15:00 the result is True.
                                If Not IsDBNull(rs7.Fields("lun_ci2").Value) AndAlso Format(DateTime.Parse(rs7.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    lunes_cierre = Format(DateTime.Parse(rs7.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Same three conditions as shift 1, with no escape: the second
                                ' opening (plus delay) passed, the second closing passed, or no
                                ' second opening configured.
                                If IsDBNull(rs7.Fields("lun_ap2").Value) OrElse Format(DateTime.Parse(rs7.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or lunes_ape < hora_actual Or lunes_cierre < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                ' After an exception here, control runs through the remaining day
                                ' tests and reaches the normal end, so the result is False.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 2 - dia 1 - " & cuenta_m0 & " num_part: " & num_part_m0)
                            End Try
                        End If
                        ' Tuesday, second shift: mar_ap2, mar_ci2 and ret_ape_mar, sharing
                        ' martes_ape and martes_cierre with shift 1.
                        If day = 2 Then
                            Try


                                If Not IsDBNull(rs7.Fields("mar_ap2").Value) AndAlso Format(DateTime.Parse(rs7.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    martes_ape = Format(DateTime.Parse(rs7.Fields("mar_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs7.Fields("ret_ape_mar").Value) And rs7.Fields("ret_ape_mar").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs7.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        martes_ape = Format(DateTime.Parse(SumarHoras(rs7.Fields("mar_ap2").Value.ToString, rs7.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(rs7.Fields("mar_ci2").Value) AndAlso Format(DateTime.Parse(rs7.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    martes_cierre = Format(DateTime.Parse(rs7.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs7.Fields("mar_ap2").Value) OrElse Format(DateTime.Parse(rs7.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or martes_ape < hora_actual Or martes_cierre < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 2 - dia 2 - " & cuenta_m0 & " num_part: " & num_part_m0)
                            End Try
                        End If
                        ' Wednesday, second shift: mie_ap2, mie_ci2 and ret_ape_mie, sharing the
                        ' Wednesday variables with shift 1.
                        If day = 3 Then
                            Try


                                If Not IsDBNull(rs7.Fields("mie_ap2").Value) AndAlso Format(DateTime.Parse(rs7.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    miercoles_ape = Format(DateTime.Parse(rs7.Fields("mie_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs7.Fields("ret_ape_mie").Value) And rs7.Fields("ret_ape_mie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs7.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        miercoles_ape = Format(DateTime.Parse(SumarHoras(rs7.Fields("mie_ap2").Value.ToString, rs7.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(rs7.Fields("mie_ci2").Value) AndAlso Format(DateTime.Parse(rs7.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    miercoles_cierre = Format(DateTime.Parse(rs7.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs7.Fields("mie_ap2").Value) OrElse Format(DateTime.Parse(rs7.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or miercoles_ape < hora_actual Or miercoles_cierre < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 2 - dia 3 - " & cuenta_m0 & " num_part: " & num_part_m0)
                            End Try
                        End If
                        ' Thursday, second shift: jue_ap2, jue_ci2 and ret_ape_jue, sharing the
                        ' Thursday variables with shift 1.
                        If day = 4 Then
                            Try


                                If Not IsDBNull(rs7.Fields("jue_ap2").Value) AndAlso Format(DateTime.Parse(rs7.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    jueves_ape = Format(DateTime.Parse(rs7.Fields("jue_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs7.Fields("ret_ape_jue").Value) And rs7.Fields("ret_ape_jue").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs7.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        jueves_ape = Format(DateTime.Parse(SumarHoras(rs7.Fields("jue_ap2").Value.ToString, rs7.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(rs7.Fields("jue_ci2").Value) AndAlso Format(DateTime.Parse(rs7.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    jueves_cierre = Format(DateTime.Parse(rs7.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs7.Fields("jue_ap2").Value) OrElse Format(DateTime.Parse(rs7.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or jueves_ape < hora_actual Or jueves_cierre < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 2 - dia 4 - " & cuenta_m0 & " num_part: " & num_part_m0)
                            End Try
                        End If
                        ' Friday, second shift: vie_ap2, vie_ci2 and ret_ape_vie, sharing the
                        ' Friday variables with shift 1.
                        If day = 5 Then
                            Try


                                If Not IsDBNull(rs7.Fields("vie_ap2").Value) AndAlso Format(DateTime.Parse(rs7.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    viernes_ape = Format(DateTime.Parse(rs7.Fields("vie_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs7.Fields("ret_ape_vie").Value) And rs7.Fields("ret_ape_vie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs7.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        viernes_ape = Format(DateTime.Parse(SumarHoras(rs7.Fields("vie_ap2").Value.ToString, rs7.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(rs7.Fields("vie_ci2").Value) AndAlso Format(DateTime.Parse(rs7.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    viernes_cierre = Format(DateTime.Parse(rs7.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs7.Fields("vie_ap2").Value) OrElse Format(DateTime.Parse(rs7.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or viernes_ape < hora_actual Or viernes_cierre < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 2 - dia 5 - " & cuenta_m0 & " num_part: " & num_part_m0)
                            End Try
                        End If
                        ' Saturday, second shift: sab_ap2, sab_ci2 and ret_ape_sab, sharing the
                        ' Saturday variables with shift 1.
                        If day = 6 Then
                            Try


                                If Not IsDBNull(rs7.Fields("sab_ap2").Value) AndAlso Format(DateTime.Parse(rs7.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sabado_ape = Format(DateTime.Parse(rs7.Fields("sab_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs7.Fields("ret_ape_sab").Value) And rs7.Fields("ret_ape_sab").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs7.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        sabado_ape = Format(DateTime.Parse(SumarHoras(rs7.Fields("sab_ap2").Value.ToString, rs7.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(rs7.Fields("sab_ci2").Value) AndAlso Format(DateTime.Parse(rs7.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    sabado_cierre = Format(DateTime.Parse(rs7.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs7.Fields("sab_ap2").Value) OrElse Format(DateTime.Parse(rs7.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or sabado_ape < hora_actual Or sabado_cierre < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 2 - dia 6 - " & cuenta_m0 & " num_part: " & num_part_m0)
                            End Try
                        End If
                        ' Sunday, second shift: dom_ap2, dom_ci2 and ret_ape_dom, sharing the
                        ' Sunday variables with shift 1.
                        If day = 7 Then
                            Try


                                If Not IsDBNull(rs7.Fields("dom_ap2").Value) AndAlso Format(DateTime.Parse(rs7.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    domingo_ape = Format(DateTime.Parse(rs7.Fields("dom_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rs7.Fields("ret_ape_dom").Value) And rs7.Fields("ret_ape_dom").Value.ToString <> "" AndAlso Format(DateTime.Parse(rs7.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        domingo_ape = Format(DateTime.Parse(SumarHoras(rs7.Fields("dom_ap2").Value.ToString, rs7.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(rs7.Fields("dom_ci2").Value) AndAlso Format(DateTime.Parse(rs7.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    domingo_cierre = Format(DateTime.Parse(rs7.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs7.Fields("dom_ap2").Value) OrElse Format(DateTime.Parse(rs7.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or domingo_ape < hora_actual Or domingo_cierre < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert - activo 2 - dia 7 - " & cuenta_m0 & " num_part: " & num_part_m0)
                            End Try
                        End If

                    End If
                End If

            End If
            ' Reached when there was no row, neither shift was active, or no block decided. The
            ' recordset is closed here; the early True returns leave before this point.
            rs7.Close()
            ' Explicit False for the normal end, matching the default set at the start.
            pasada_apert = False
        Catch ex As Exception
            ' The outer catch handles exceptions outside the per-day Try blocks, such as the query
            ' failing or a flag field lookup failing. The result stays False because no True
            ' assignment happened before the throw.
            Err.Clear()
            ' State greater than zero means the recordset is still open (adStateClosed is 0), so
            ' Close is only called on an open recordset before the reference is released.
            If Not rs7 Is Nothing Then
                If rs7.State > 0 Then
                    rs7.Filter = ""
                    rs7.Close()
                End If
                rs7 = Nothing
            End If
            ' This tag carries no account or partition, unlike the per-day tags, so failures here
            ' are identified only by the exception message.
            errors_log(ex.Message, "Servicio Eventos - Module2.0 - pasada_apert")
        Finally
            If Not rs7 Is Nothing AndAlso rs7.State > 0 Then
                rs7.Close()
            End If
        End Try
    End Function

End Module
