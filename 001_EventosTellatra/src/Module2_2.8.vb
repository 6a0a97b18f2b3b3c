Imports System.Net.Mail
Partial Module Module2_2
    ''' <summary>
    ''' Returns True when, for the horario row matching cuenta_m2 and num_part_m2, an active shift
    ''' today has no opening set, has its effective opening (opening plus delay) earlier than the
    ''' current local time, or has its closing earlier than it. Returns False when no row matches,
    ''' when neither shift qualifies, or when the outer Catch runs. Shift one is tested first. Shift
    ''' two is tested whenever shift one has not already returned True.
    ''' </summary>
    Private Function pasada_apert(ByVal cuenta_m2 As String, ByVal num_part_m2 As String) As Boolean
        ' Created with New here and only set to Nothing inside the outer Catch, so that Catch
        ' always finds an object to inspect.
        Dim rec_horario As New ADODB.Recordset
        ' Current local time of day, read once so that every comparison in both shifts uses the
        ' same value.
        Dim hora_inicio_sys As Date
        ' Effective opening of the shift being tested. It is not reset between shift one and shift
        ' two. When a second-shift opening is null or 00:00:00, the value left by shift one, or
        ' the Date default, is what gets compared.
        Dim hora_inicio As Date
        ' Closing of the shift being tested. While never assigned it holds the Date default, whose
        ' time is 00:00:00, and that is earlier than any current time after midnight. Like
        ' hora_inicio, it keeps an earlier shift's value when a closing is not set.
        Dim hora_fin As Date
        ' Day number that decides which weekday's columns are read. Only one of the seven blocks
        ' in each shift can match it.
        Dim int_hora As Integer
        ' Default result. Every True assignment below is followed at once by Exit Function, so any
        ' path that reaches the end or the outer Catch returns False.
        pasada_apert = False
        Try
            ' Weekday with vbMonday gives 1 for Monday through 7 for Sunday. A Wednesday gives 3,
            ' so the mie_ columns are the ones read below.
            int_hora = DateAndTime.Weekday(Date.Now, vbMonday)
            Dim fecha_hora As Date = Date.Now
            fecha_hora = fecha_hora.ToUniversalTime
            ' Converting to UTC and back gives local wall-clock time. Formatting as HH:mm:ss and
            ' applying CDate drops the date and fractional seconds, which puts this value on the
            ' same default date as every schedule time parsed below. That is why < compares times
            ' of day only.
            hora_inicio_sys = CDate(Format(fecha_hora.ToLocalTime, "HH:mm:ss"))

            ' Replace doubles any single quote so each value stays inside its SQL string literal:
            ' an account AB'1 becomes 'AB''1'. The read-only dynamic cursor runs on the shared
            ' connection dbs, and only the first matching row is examined.
            rec_horario.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m2, "'", "''") & "' and num_part = '" & Replace(num_part_m2, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' With no schedule row for the account and partition, both shifts are skipped, the
            ' recordset is closed and False is returned.
            If rec_horario.EOF = False Then
                ' A null activo1 skips shift one entirely, and control drops straight into the
                ' shift-two checks at CONT_AC_2.
                If IsDBNull(rec_horario.Fields("activo1").Value) = False Then
                    ' The flag is compared as text, so only a value whose ToString is exactly
                    ' "True" enables the shift. A Boolean True field gives "True", while 1 or
                    ' "true" would not.
                    If rec_horario.Fields("activo1").Value.ToString = "True" Then
                        ' Monday block. Each weekday block below repeats these steps with its own
                        ' column prefix and delay column.
                        If int_hora = 1 Then
                            Try
                                ' An opening stored as 00:00:00 is treated like no opening, and
                                ' hora_inicio is then left untouched. Both sides are compared as
                                ' HH:mm:ss strings, so any date part stored in the field is
                                ' ignored.
                                If IsDBNull(rec_horario.Fields("lun_ap1").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Reformatting to HH:mm:ss and converting back strips the
                                    ' date, so this opening can be compared directly with
                                    ' hora_inicio_sys.
                                    hora_inicio = CDate(Format(Date.Parse(rec_horario.Fields("lun_ap1").Value.ToString), "HH:mm:ss"))
                                    ' The Monday delay applies only when it is non-null, non-empty
                                    ' and not 00:00:00. And binds tighter than AndAlso, so an
                                    ' empty or null delay stops the test before Date.Parse is
                                    ' tried on it.
                                    If IsDBNull(rec_horario.Fields("ret_ape_lun").Value) = False And rec_horario.Fields("ret_ape_lun").Value.ToString <> "" AndAlso Format(Date.Parse(rec_horario.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' The opening and delay strings are passed to SumarHoras,
                                        ' and its result, cut to a time of day, becomes the
                                        ' effective opening. With lun_ap1 08:00:00 and ret_ape_lun
                                        ' 00:15:00, the opening compared below is 08:15:00.
                                        hora_inicio = CDate(Format(Date.Parse(SumarHoras(rec_horario.Fields("lun_ap1").Value.ToString, rec_horario.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss"))
                                    End If
                                End If
                                ' The closing is taken only when present and not 00:00:00.
                                ' Otherwise hora_fin stays at the Date default of 00:00:00.
                                If IsDBNull(rec_horario.Fields("lun_ci1").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = CDate(Format(Date.Parse(rec_horario.Fields("lun_ci1").Value.ToString), "HH:mm:ss"))
                                End If
                                ' Three ways the shift counts as passed: no opening (00:00:00),
                                ' effective opening earlier than now, or closing earlier than now.
                                ' Example: opening 08:15, closing 14:00, now 07:50 makes all tests
                                ' false, so nothing is returned and control moves on toward shift
                                ' two; at 09:00 the opening test is true. With no closing set,
                                ' hora_fin is 00:00:00 and the last test holds at any time after
                                ' midnight.
                                If IsDBNull(rec_horario.Fields("lun_ap1").Value) = True OrElse Format(Date.Parse(rec_horario.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio < hora_inicio_sys Or hora_fin < hora_inicio_sys Then
                                    ' A null activo2 gives an empty string here, which is not
                                    ' "True", so shift one's result is returned directly.
                                    If rec_horario.Fields("activo2").Value.ToString = "True" Then
                                        ' The decision is handed to shift two only once shift
                                        ' one's closing is behind now. With closing 14:00 and now
                                        ' 16:00 the code jumps; with now 10:00 and opening 08:15,
                                        ' True is returned here.
                                        If hora_fin < hora_inicio_sys Then
                                            ' CONT_AC_2 directly follows the shift-one code, so
                                            ' control also lands there when this block's test is
                                            ' false. The jump only skips the remaining weekday
                                            ' tests, which cannot match the same int_hora.
                                            GoTo CONT_AC_2
                                        End If
                                    End If
                                    ' Shift one settles the result: its opening has passed or is
                                    ' missing, and either there is no active second shift or shift
                                    ' one's closing is still ahead.
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                ' Err.Clear resets the Err object, and the exception is not
                                ' rethrown, so a bad Monday value does not end the method. Control
                                ' continues to the later day tests and then to shift two, with
                                ' hora_inicio and hora_fin holding whatever was set before the
                                ' failure.
                                Err.Clear()
                                ' The log source names the shift ("activo 1"), the day number, the
                                ' account and the partition, so a failing column can be traced to
                                ' its row.
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 1 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                        ' Tuesday reads mar_ap1, mar_ci1 and the ret_ape_mar delay. The outcomes
                        ' follow the Monday rules.
                        If int_hora = 2 Then
                            Try
                                If IsDBNull(rec_horario.Fields("mar_ap1").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = CDate(Format(Date.Parse(rec_horario.Fields("mar_ap1").Value.ToString), "HH:mm:ss"))
                                    If IsDBNull(rec_horario.Fields("ret_ape_mar").Value) = False And rec_horario.Fields("ret_ape_mar").Value.ToString <> "" AndAlso Format(Date.Parse(rec_horario.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' With mar_ap1 09:00:00 and ret_ape_mar 00:30:00, the
                                        ' effective opening becomes 09:30:00.
                                        hora_inicio = CDate(Format(Date.Parse(SumarHoras(rec_horario.Fields("mar_ap1").Value.ToString, rec_horario.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss"))
                                    End If
                                End If
                                If IsDBNull(rec_horario.Fields("mar_ci1").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = CDate(Format(Date.Parse(rec_horario.Fields("mar_ci1").Value.ToString), "HH:mm:ss"))
                                End If
                                ' Example: opening 09:30, closing 13:00, now 11:00. The opening
                                ' test is true, and with activo2 "True" the closing 13:00 is still
                                ' ahead, so True is returned without looking at shift two.
                                If IsDBNull(rec_horario.Fields("mar_ap1").Value) = True OrElse Format(Date.Parse(rec_horario.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio < hora_inicio_sys Or hora_fin < hora_inicio_sys Then
                                    If rec_horario.Fields("activo2").Value.ToString = "True" Then
                                        If hora_fin < hora_inicio_sys Then
                                            GoTo CONT_AC_2
                                        End If
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 2 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                        ' Wednesday reads mie_ap1, mie_ci1 and the ret_ape_mie delay.
                        If int_hora = 3 Then
                            Try
                                If IsDBNull(rec_horario.Fields("mie_ap1").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = CDate(Format(Date.Parse(rec_horario.Fields("mie_ap1").Value.ToString), "HH:mm:ss"))
                                    If IsDBNull(rec_horario.Fields("ret_ape_mie").Value) = False And rec_horario.Fields("ret_ape_mie").Value.ToString <> "" AndAlso Format(Date.Parse(rec_horario.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio = CDate(Format(Date.Parse(SumarHoras(rec_horario.Fields("mie_ap1").Value.ToString, rec_horario.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss"))
                                    End If
                                End If
                                If IsDBNull(rec_horario.Fields("mie_ci1").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = CDate(Format(Date.Parse(rec_horario.Fields("mie_ci1").Value.ToString), "HH:mm:ss"))
                                End If
                                ' If mie_ap1 is stored as 00:00:00, the second test alone makes
                                ' the day count as passed, even at 06:00. Unless shift two is
                                ' active and the closing is behind now, True is returned here.
                                If IsDBNull(rec_horario.Fields("mie_ap1").Value) = True OrElse Format(Date.Parse(rec_horario.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio < hora_inicio_sys Or hora_fin < hora_inicio_sys Then
                                    If rec_horario.Fields("activo2").Value.ToString = "True" Then
                                        If hora_fin < hora_inicio_sys Then
                                            GoTo CONT_AC_2
                                        End If
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 3 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                        ' Thursday reads jue_ap1, jue_ci1 and the ret_ape_jue delay.
                        If int_hora = 4 Then
                            Try
                                If IsDBNull(rec_horario.Fields("jue_ap1").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = CDate(Format(Date.Parse(rec_horario.Fields("jue_ap1").Value.ToString), "HH:mm:ss"))
                                    If IsDBNull(rec_horario.Fields("ret_ape_jue").Value) = False And rec_horario.Fields("ret_ape_jue").Value.ToString <> "" AndAlso Format(Date.Parse(rec_horario.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio = CDate(Format(Date.Parse(SumarHoras(rec_horario.Fields("jue_ap1").Value.ToString, rec_horario.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss"))
                                    End If
                                End If
                                If IsDBNull(rec_horario.Fields("jue_ci1").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = CDate(Format(Date.Parse(rec_horario.Fields("jue_ci1").Value.ToString), "HH:mm:ss"))
                                End If
                                ' Example: jue_ap1 10:00 with ret_ape_jue 01:00 gives an opening
                                ' of 11:00. At 10:30, with closing 19:00, every test is false, so
                                ' shift one returns nothing and shift two is evaluated next.
                                If IsDBNull(rec_horario.Fields("jue_ap1").Value) = True OrElse Format(Date.Parse(rec_horario.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio < hora_inicio_sys Or hora_fin < hora_inicio_sys Then
                                    If rec_horario.Fields("activo2").Value.ToString = "True" Then
                                        If hora_fin < hora_inicio_sys Then
                                            GoTo CONT_AC_2
                                        End If
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 4 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                        ' Friday reads vie_ap1, vie_ci1 and the ret_ape_vie delay.
                        If int_hora = 5 Then
                            Try
                                If IsDBNull(rec_horario.Fields("vie_ap1").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = CDate(Format(Date.Parse(rec_horario.Fields("vie_ap1").Value.ToString), "HH:mm:ss"))
                                    If IsDBNull(rec_horario.Fields("ret_ape_vie").Value) = False And rec_horario.Fields("ret_ape_vie").Value.ToString <> "" AndAlso Format(Date.Parse(rec_horario.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio = CDate(Format(Date.Parse(SumarHoras(rec_horario.Fields("vie_ap1").Value.ToString, rec_horario.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss"))
                                    End If
                                End If
                                If IsDBNull(rec_horario.Fields("vie_ci1").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = CDate(Format(Date.Parse(rec_horario.Fields("vie_ci1").Value.ToString), "HH:mm:ss"))
                                End If
                                ' Example with no closing: vie_ap1 15:00, vie_ci1 unset, now
                                ' 12:00. The opening test is false, but hora_fin is 00:00:00, so
                                ' the closing test is true. With activo2 "True", the same closing
                                ' test then sends control to shift two.
                                If IsDBNull(rec_horario.Fields("vie_ap1").Value) = True OrElse Format(Date.Parse(rec_horario.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio < hora_inicio_sys Or hora_fin < hora_inicio_sys Then
                                    If rec_horario.Fields("activo2").Value.ToString = "True" Then
                                        If hora_fin < hora_inicio_sys Then
                                            GoTo CONT_AC_2
                                        End If
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 5 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                        ' Saturday reads sab_ap1, sab_ci1 and the ret_ape_sab delay.
                        If int_hora = 6 Then
                            Try
                                If IsDBNull(rec_horario.Fields("sab_ap1").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = CDate(Format(Date.Parse(rec_horario.Fields("sab_ap1").Value.ToString), "HH:mm:ss"))
                                    If IsDBNull(rec_horario.Fields("ret_ape_sab").Value) = False And rec_horario.Fields("ret_ape_sab").Value.ToString <> "" AndAlso Format(Date.Parse(rec_horario.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio = CDate(Format(Date.Parse(SumarHoras(rec_horario.Fields("sab_ap1").Value.ToString, rec_horario.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss"))
                                    End If
                                End If
                                If IsDBNull(rec_horario.Fields("sab_ci1").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = CDate(Format(Date.Parse(rec_horario.Fields("sab_ci1").Value.ToString), "HH:mm:ss"))
                                End If
                                ' The comparisons are strict: with an opening of 08:00:00 and a
                                ' later closing, the shift is not yet passed at exactly 08:00:00
                                ' and is passed from 08:00:01.
                                If IsDBNull(rec_horario.Fields("sab_ap1").Value) = True OrElse Format(Date.Parse(rec_horario.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio < hora_inicio_sys Or hora_fin < hora_inicio_sys Then
                                    If rec_horario.Fields("activo2").Value.ToString = "True" Then
                                        If hora_fin < hora_inicio_sys Then
                                            GoTo CONT_AC_2
                                        End If
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 6 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                        ' Sunday is day 7, the last value Weekday returns with vbMonday, and reads
                        ' dom_ap1, dom_ci1 and the ret_ape_dom delay.
                        If int_hora = 7 Then
                            Try
                                If IsDBNull(rec_horario.Fields("dom_ap1").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = CDate(Format(Date.Parse(rec_horario.Fields("dom_ap1").Value.ToString), "HH:mm:ss"))
                                    If IsDBNull(rec_horario.Fields("ret_ape_dom").Value) = False And rec_horario.Fields("ret_ape_dom").Value.ToString <> "" AndAlso Format(Date.Parse(rec_horario.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio = CDate(Format(Date.Parse(SumarHoras(rec_horario.Fields("dom_ap1").Value.ToString, rec_horario.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss"))
                                    End If
                                End If
                                If IsDBNull(rec_horario.Fields("dom_ci1").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = CDate(Format(Date.Parse(rec_horario.Fields("dom_ci1").Value.ToString), "HH:mm:ss"))
                                End If
                                ' Same three tests with the Sunday values. hora_fin may still be
                                ' the 00:00:00 default if dom_ci1 is unset.
                                If IsDBNull(rec_horario.Fields("dom_ap1").Value) = True OrElse Format(Date.Parse(rec_horario.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio < hora_inicio_sys Or hora_fin < hora_inicio_sys Then
                                    If rec_horario.Fields("activo2").Value.ToString = "True" Then
                                        If hora_fin < hora_inicio_sys Then
                                            GoTo CONT_AC_2
                                        End If
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 1 - dia 7 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                    End If
                End If
' Reached by the GoTo jumps, by falling out of shift one, and when activo1 is null or not "True".
' It is never reached after shift one has returned True.
CONT_AC_2:
                ' A null activo2 ends the evaluation: control falls to the close and False is
                ' returned.
                If IsDBNull(rec_horario.Fields("activo2").Value) = False Then
                    If rec_horario.Fields("activo2").Value.ToString = "True" Then
                        ' Shift two has no hand-off. Each block either returns True or falls
                        ' through to False. It reads lun_ap2 and lun_ci2 but uses the same delay
                        ' column, ret_ape_lun, as shift one.
                        If int_hora = 1 Then
                            Try
                                ' If lun_ap2 is null or 00:00:00, hora_inicio keeps shift one's
                                ' opening or the default, so the opening test below compares that
                                ' older value.
                                If IsDBNull(rec_horario.Fields("lun_ap2").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = CDate(Format(Date.Parse(rec_horario.Fields("lun_ap2").Value.ToString), "HH:mm:ss"))
                                    If IsDBNull(rec_horario.Fields("ret_ape_lun").Value) = False And rec_horario.Fields("ret_ape_lun").Value.ToString <> "" AndAlso Format(Date.Parse(rec_horario.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' With lun_ap2 16:00:00 and ret_ape_lun 00:15:00, the
                                        ' second shift's effective opening is 16:15:00.
                                        hora_inicio = CDate(Format(Date.Parse(SumarHoras(rec_horario.Fields("lun_ap2").Value.ToString, rec_horario.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss"))
                                    End If
                                End If
                                ' An unset lun_ci2 leaves shift one's closing in hora_fin. For
                                ' example 14:00 would count as behind now at any time after 14:00.
                                If IsDBNull(rec_horario.Fields("lun_ci2").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = CDate(Format(Date.Parse(rec_horario.Fields("lun_ci2").Value.ToString), "HH:mm:ss"))
                                End If
                                ' Example: shift two from 16:15 to 20:00. At 15:00 every test is
                                ' false and the method returns False; at 16:30 the opening test is
                                ' true.
                                If IsDBNull(rec_horario.Fields("lun_ap2").Value) = True OrElse Format(Date.Parse(rec_horario.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio < hora_inicio_sys Or hora_fin < hora_inicio_sys Then
                                    ' True is also returned once now is after shift two's closing,
                                    ' for example at 21:00 with a closing of 20:00.
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                ' The failure is logged and dropped. No other day block matches
                                ' int_hora, so the method closes the recordset and returns False.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 1 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                        ' Tuesday's second shift reads mar_ap2 and mar_ci2, with the ret_ape_mar
                        ' delay shared with shift one.
                        If int_hora = 2 Then
                            Try
                                If IsDBNull(rec_horario.Fields("mar_ap2").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = CDate(Format(Date.Parse(rec_horario.Fields("mar_ap2").Value.ToString), "HH:mm:ss"))
                                    If IsDBNull(rec_horario.Fields("ret_ape_mar").Value) = False And rec_horario.Fields("ret_ape_mar").Value.ToString <> "" AndAlso Format(Date.Parse(rec_horario.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio = CDate(Format(Date.Parse(SumarHoras(rec_horario.Fields("mar_ap2").Value.ToString, rec_horario.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss"))
                                    End If
                                End If
                                If IsDBNull(rec_horario.Fields("mar_ci2").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = CDate(Format(Date.Parse(rec_horario.Fields("mar_ci2").Value.ToString), "HH:mm:ss"))
                                End If
                                ' Example: mar_ap2 17:00, mar_ci2 21:00, now 16:59:59 gives False.
                                ' From 17:00:01 the method returns True.
                                If IsDBNull(rec_horario.Fields("mar_ap2").Value) = True OrElse Format(Date.Parse(rec_horario.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio < hora_inicio_sys Or hora_fin < hora_inicio_sys Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 2 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                        ' Wednesday's second shift reads mie_ap2 and mie_ci2, with the ret_ape_mie
                        ' delay.
                        If int_hora = 3 Then
                            Try
                                If IsDBNull(rec_horario.Fields("mie_ap2").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = CDate(Format(Date.Parse(rec_horario.Fields("mie_ap2").Value.ToString), "HH:mm:ss"))
                                    If IsDBNull(rec_horario.Fields("ret_ape_mie").Value) = False And rec_horario.Fields("ret_ape_mie").Value.ToString <> "" AndAlso Format(Date.Parse(rec_horario.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio = CDate(Format(Date.Parse(SumarHoras(rec_horario.Fields("mie_ap2").Value.ToString, rec_horario.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss"))
                                    End If
                                End If
                                If IsDBNull(rec_horario.Fields("mie_ci2").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = CDate(Format(Date.Parse(rec_horario.Fields("mie_ci2").Value.ToString), "HH:mm:ss"))
                                End If
                                ' A mie_ap2 of 00:00:00 makes this test true at any hour, so an
                                ' active second shift without an opening always yields True.
                                If IsDBNull(rec_horario.Fields("mie_ap2").Value) = True OrElse Format(Date.Parse(rec_horario.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio < hora_inicio_sys Or hora_fin < hora_inicio_sys Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 3 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                        ' Thursday's second shift reads jue_ap2 and jue_ci2, with the ret_ape_jue
                        ' delay.
                        If int_hora = 4 Then
                            Try
                                If IsDBNull(rec_horario.Fields("jue_ap2").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = CDate(Format(Date.Parse(rec_horario.Fields("jue_ap2").Value.ToString), "HH:mm:ss"))
                                    If IsDBNull(rec_horario.Fields("ret_ape_jue").Value) = False And rec_horario.Fields("ret_ape_jue").Value.ToString <> "" AndAlso Format(Date.Parse(rec_horario.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio = CDate(Format(Date.Parse(SumarHoras(rec_horario.Fields("jue_ap2").Value.ToString, rec_horario.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss"))
                                    End If
                                End If
                                If IsDBNull(rec_horario.Fields("jue_ci2").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = CDate(Format(Date.Parse(rec_horario.Fields("jue_ci2").Value.ToString), "HH:mm:ss"))
                                End If
                                ' Example: jue_ap2 15:00 plus a 01:00 delay gives 16:00. At 15:30,
                                ' with jue_ci2 20:00, the result is False.
                                If IsDBNull(rec_horario.Fields("jue_ap2").Value) = True OrElse Format(Date.Parse(rec_horario.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio < hora_inicio_sys Or hora_fin < hora_inicio_sys Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 4 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                        ' Friday's second shift reads vie_ap2 and vie_ci2, with the ret_ape_vie
                        ' delay.
                        If int_hora = 5 Then
                            Try
                                If IsDBNull(rec_horario.Fields("vie_ap2").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = CDate(Format(Date.Parse(rec_horario.Fields("vie_ap2").Value.ToString), "HH:mm:ss"))
                                    If IsDBNull(rec_horario.Fields("ret_ape_vie").Value) = False And rec_horario.Fields("ret_ape_vie").Value.ToString <> "" AndAlso Format(Date.Parse(rec_horario.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio = CDate(Format(Date.Parse(SumarHoras(rec_horario.Fields("vie_ap2").Value.ToString, rec_horario.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss"))
                                    End If
                                End If
                                If IsDBNull(rec_horario.Fields("vie_ci2").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = CDate(Format(Date.Parse(rec_horario.Fields("vie_ci2").Value.ToString), "HH:mm:ss"))
                                End If
                                ' Example: vie_ap2 18:00 with no vie_ci2 after a shift-one closing
                                ' of 13:00. At 14:00 the carried-over 13:00 closing makes this
                                ' test true, so True is returned before 18:00.
                                If IsDBNull(rec_horario.Fields("vie_ap2").Value) = True OrElse Format(Date.Parse(rec_horario.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio < hora_inicio_sys Or hora_fin < hora_inicio_sys Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 5 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                        ' Saturday's second shift reads sab_ap2 and sab_ci2, with the ret_ape_sab
                        ' delay.
                        If int_hora = 6 Then
                            Try
                                If IsDBNull(rec_horario.Fields("sab_ap2").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = CDate(Format(Date.Parse(rec_horario.Fields("sab_ap2").Value.ToString), "HH:mm:ss"))
                                    If IsDBNull(rec_horario.Fields("ret_ape_sab").Value) = False And rec_horario.Fields("ret_ape_sab").Value.ToString <> "" AndAlso Format(Date.Parse(rec_horario.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio = CDate(Format(Date.Parse(SumarHoras(rec_horario.Fields("sab_ap2").Value.ToString, rec_horario.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss"))
                                    End If
                                End If
                                If IsDBNull(rec_horario.Fields("sab_ci2").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = CDate(Format(Date.Parse(rec_horario.Fields("sab_ci2").Value.ToString), "HH:mm:ss"))
                                End If
                                ' The same three tests apply to the Saturday values. Any of them
                                ' being true returns True.
                                If IsDBNull(rec_horario.Fields("sab_ap2").Value) = True OrElse Format(Date.Parse(rec_horario.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio < hora_inicio_sys Or hora_fin < hora_inicio_sys Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 6 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                        ' Sunday's second shift reads dom_ap2 and dom_ci2, with the ret_ape_dom
                        ' delay.
                        If int_hora = 7 Then
                            Try
                                If IsDBNull(rec_horario.Fields("dom_ap2").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio = CDate(Format(Date.Parse(rec_horario.Fields("dom_ap2").Value.ToString), "HH:mm:ss"))
                                    If IsDBNull(rec_horario.Fields("ret_ape_dom").Value) = False And rec_horario.Fields("ret_ape_dom").Value.ToString <> "" AndAlso Format(Date.Parse(rec_horario.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio = CDate(Format(Date.Parse(SumarHoras(rec_horario.Fields("dom_ap2").Value.ToString, rec_horario.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss"))
                                    End If
                                End If
                                If IsDBNull(rec_horario.Fields("dom_ci2").Value) = False AndAlso Format(Date.Parse(rec_horario.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin = CDate(Format(Date.Parse(rec_horario.Fields("dom_ci2").Value.ToString), "HH:mm:ss"))
                                End If
                                ' This is the last test that can return True. If it is false,
                                ' control leaves all the shift blocks and reaches the close below.
                                If IsDBNull(rec_horario.Fields("dom_ap2").Value) = True OrElse Format(Date.Parse(rec_horario.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio < hora_inicio_sys Or hora_fin < hora_inicio_sys Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert - activo 2 - dia 7 - " & cuenta_m2 & " num_part: " & num_part_m2)
                            End Try
                        End If
                    End If
                End If
            End If
            ' Reached when there is no row, when neither shift is active, or when no shift test
            ' was true.
            rec_horario.Close()
            ' Restates the default. Only the immediate returns above yield True.
            pasada_apert = False
        Catch ex As Exception
            ' Catches errors outside the per-day Try blocks, such as a failed Open or a failed
            ' read of activo1 or activo2 at the shift gates.
            Err.Clear()
            If Not rec_horario Is Nothing Then
                ' A State above adStateClosed means the recordset is open or busy. Close is called
                ' only then, because Open may have failed and left it closed.
                If rec_horario.State > ADODB.ObjectStateEnum.adStateClosed Then
                    rec_horario.Filter = ""
                    rec_horario.Close()
                End If
                ' The recordset is released. The result stays False, because True is only ever set
                ' right before Exit Function.
                rec_horario = Nothing
            End If
            ' This entry carries only the method name, not the account or partition, unlike the
            ' per-day entries.
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_apert")
        Finally
            If Not rec_horario Is Nothing AndAlso rec_horario.State > ADODB.ObjectStateEnum.adStateClosed Then rec_horario.Close()
        End Try
    End Function
End Module
