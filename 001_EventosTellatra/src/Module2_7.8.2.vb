' Decides whether the current local time falls outside the opening schedule stored for one account
' and partition, and returns True when it does. The function reads the first horario row that
' matches both values and picks today's columns by weekday, Monday = 1 through Sunday = 7. For
' slot 1 it builds a start time from the opening column, which RestarHoras replaces when the day's
' ret_ing column is set, and an end time from the closing column, then tests the current time
' against them. Slot 2, enabled by activo2, is checked when slot 1 is disabled, when its check
' raised, or when the time is past slot 1's close. Every True result closes the recordset and
' jumps to fuera_apert_salir. Paths that don't reach such a jump, including a missing row and a
' failed query, return False.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Module Module2_7

    ''' <summary>
    ''' Returns True only when the enabled slot checked for today finds the current time out of
    ''' window. The two arguments select the horario row and also appear in the error-log messages.
    ''' </summary>
    Private Function fuera_apert(ByVal cuenta_m7 As String, ByVal num_part_m7 As String) As Boolean
        ' Monday-based weekday index, 1 to 7, that selects which group of day columns is read.
        Dim diaSemana As Integer
        ' Current time of day. Like min_ini and min_fin, it is built from an "HH:mm:ss" string, so
        ' all three share the same base date and compare only by time.
        Dim horaUTC As Date
        Dim AccessRecordSet As ADODB.Recordset
        ' Start of today's slot: the opening time, or the RestarHoras result when a non-midnight
        ' ret_ing value exists.
        Dim min_ini As Date
        ' End of today's slot, taken from the closing column.
        Dim min_fin As Date
        ' Set only when a slot-1 check runs to its end with the time inside the window. It lets
        ' the function return False without reading slot 2.
        Dim dentro1 As Boolean
        Try
            ' False is the default result. Each place that sets True jumps straight to
            ' fuera_apert_salir, so nothing later can undo it.
            fuera_apert = False
            ' Example: on a Wednesday this yields 3, so the mie_ columns are used. A Sunday yields
            ' 7 and selects the dom_ columns.
            diaSemana = Weekday(Now(), FirstDayOfWeek.Monday)
            ' Converting to UTC and back with ToLocalTime leaves local time, so the value holds
            ' the local clock despite its name. With Option Strict Off, the formatted string
            ' converts implicitly to Date with the default date part.
            horaUTC = Format((Now.ToUniversalTime().ToLocalTime()), "HH:mm:ss")
            Dim horarioCommand As New ADODB.Command
            ' Runs on the dbs connection. The two ? placeholders are filled by position from the
            ' parameters appended next.
            horarioCommand.ActiveConnection = dbs
            horarioCommand.CommandText = "select * from horario where cuenta_mst = ? and num_part = ?"
            ' Len of Nothing is 0, and If(x, "") turns Nothing into an empty string. Math.Max
            ' therefore keeps the declared parameter size at least 1. For example, an empty
            ' account gives size 1 and value "".
            horarioCommand.Parameters.Append(horarioCommand.CreateParameter("cuenta_mst", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta_m7)), If(cuenta_m7, "")))
            ' Appended second so that it binds to the second placeholder. Binding goes by append
            ' order, not by parameter name.
            horarioCommand.Parameters.Append(horarioCommand.CreateParameter("num_part", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(num_part_m7)), If(num_part_m7, "")))
            AccessRecordSet = New ADODB.Recordset
            ' Only the current row after opening is read. When several rows match, the first row
            ' returned decides, and the recordset is never written to.
            AccessRecordSet.Open(horarioCommand, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' With no matching row the whole check is skipped, and the cleanup below returns
            ' False. An account without a schedule row is therefore never out of window.
            If AccessRecordSet.EOF = False Then
                ' Errors outside the per-day blocks, such as a missing activo column, reach the
                ' catch at the end of this Try. That catch writes to eventlog_control rather than
                ' errors_log.
                Try
                    ' Nothing for a Date is midnight of the default date, the same base date the
                    ' formatted strings convert to. An unset bound therefore compares as 00:00:00.
                    min_ini = Nothing
                    min_fin = Nothing
                    ' Slot 1 is checked only when activo1's text is exactly "True", as a Boolean
                    ' True field gives. Null, False or any other text skips to the activo2 label.
                    If IsDBNull(AccessRecordSet.Fields("activo1").Value) = False AndAlso AccessRecordSet.Fields("activo1").Value.ToString = "True" Then
                        ' Only the block whose number equals diaSemana runs. Each block reads the
                        ' opening, ret_ing and closing columns under that day's prefix, then
                        ' applies the window test.
                        If diaSemana = 1 Then
                            ' A failure while parsing any of the day's columns is logged here and
                            ' swallowed. dentro1 stays False, so control falls through to the
                            ' activo2 label.
                            Try
                                ' A midnight opening counts as unset and leaves min_ini at
                                ' 00:00:00. Example: an opening of "08:30" formats to "08:30:00"
                                ' and becomes the start.
                                If IsDBNull(AccessRecordSet.Fields("lun_ap1").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(AccessRecordSet.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' When ret_ing_lun holds a non-midnight time, the start becomes
                                ' RestarHoras of the opening and that value, parsed and cut back
                                ' to a time of day. This overrides the plain opening set just
                                ' above.
                                If IsDBNull(AccessRecordSet.Fields("ret_ing_lun").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(RestarHoras(AccessRecordSet.Fields("lun_ap1").Value.ToString, AccessRecordSet.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                End If
                                ' A null or midnight closing leaves min_fin at 00:00:00. Then
                                ' min_fin < horaUTC holds at any time after midnight, and the slot
                                ' reads as out of window.
                                If IsDBNull(AccessRecordSet.Fields("lun_ci1").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_fin = Format(Date.Parse(AccessRecordSet.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Out of window means a null or midnight opening, before min_ini,
                                ' or after min_fin. Both ends are inclusive: with 08:00:00 to
                                ' 14:00:00, the time 14:00:00 is inside and 14:00:01 is outside.
                                ' OrElse stops at a null opening, so Date.Parse("") is not
                                ' reached.
                                If IsDBNull(AccessRecordSet.Fields("lun_ap1").Value) = True OrElse Format(Date.Parse(AccessRecordSet.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or min_ini > horaUTC Or min_fin < horaUTC Then
                                    ' Being past slot 1's close with slot 2 enabled hands the
                                    ' decision to slot 2. Being before the start, or having slot 2
                                    ' off, ends with True. Example: with slot 1 from 08:00 to
                                    ' 14:00 and slot 2 on, 16:00 jumps to slot 2, while 07:00
                                    ' returns True.
                                    If IsDBNull(AccessRecordSet.Fields("activo2").Value) = False AndAlso AccessRecordSet.Fields("activo2").Value.ToString = "True" AndAlso min_fin < horaUTC Then
                                        GoTo activo2
                                    Else
                                        ' Closed here because the jump below bypasses the cleanup
                                        ' at the end of the outer Try.
                                        AccessRecordSet.Close()
                                        AccessRecordSet = Nothing
                                        fuera_apert = True
                                        ' Jumping past the End Try skips the line there that
                                        ' resets the result to False.
                                        GoTo fuera_apert_salir
                                    End If
                                End If
                                ' Set after the test, so an exception thrown above leaves it
                                ' False.
                                dentro1 = True
                            Catch ex As Exception
                                Err.Clear()
                                ' Logs the day number with both keys. Execution then resumes after
                                ' this day's block.
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m7 & " - " & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Tuesday follows the same steps with the mar_ columns.
                        If diaSemana = 2 Then
                            Try
                                If IsDBNull(AccessRecordSet.Fields("mar_ap1").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(AccessRecordSet.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("ret_ing_mar").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' ret_ing_mar adjusts Tuesday's slot-1 opening and, further
                                    ' down, the slot-2 opening too.
                                    min_ini = Format(Date.Parse(RestarHoras(AccessRecordSet.Fields("mar_ap1").Value.ToString, AccessRecordSet.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("mar_ci1").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_fin = Format(Date.Parse(AccessRecordSet.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("mar_ap1").Value) = True OrElse Format(Date.Parse(AccessRecordSet.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or min_ini > horaUTC Or min_fin < horaUTC Then
                                    ' As on Monday, only a time after the Tuesday slot-1 close can
                                    ' move on to slot 2.
                                    If IsDBNull(AccessRecordSet.Fields("activo2").Value) = False AndAlso AccessRecordSet.Fields("activo2").Value.ToString = "True" AndAlso min_fin < horaUTC Then
                                        GoTo activo2
                                    Else
                                        AccessRecordSet.Close()
                                        AccessRecordSet = Nothing
                                        fuera_apert = True
                                        GoTo fuera_apert_salir
                                    End If
                                End If
                                ' Example: if mar_ap1 holds text Date.Parse rejects, this line is
                                ' skipped, the error is logged, and control reaches the activo2
                                ' label.
                                dentro1 = True
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m7 & " - " & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Wednesday uses the mie_ columns.
                        If diaSemana = 3 Then
                            Try
                                If IsDBNull(AccessRecordSet.Fields("mie_ap1").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(AccessRecordSet.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("ret_ing_mie").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(RestarHoras(AccessRecordSet.Fields("mie_ap1").Value.ToString, AccessRecordSet.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("mie_ci1").Value) = False AndAlso AccessRecordSet.Fields("mie_ci1").Value.ToString <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_fin = Format(Date.Parse(AccessRecordSet.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: with a start of 08:00:00, the time 07:59:59 makes
                                ' min_ini > horaUTC while min_fin < horaUTC is false. The result
                                ' is True even when slot 2 is enabled.
                                If IsDBNull(AccessRecordSet.Fields("mie_ap1").Value) = True OrElse Format(Date.Parse(AccessRecordSet.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or min_ini > horaUTC Or min_fin < horaUTC Then
                                    If IsDBNull(AccessRecordSet.Fields("activo2").Value) = False AndAlso AccessRecordSet.Fields("activo2").Value.ToString = "True" AndAlso min_fin < horaUTC Then
                                        GoTo activo2
                                    Else
                                        AccessRecordSet.Close()
                                        AccessRecordSet = Nothing
                                        fuera_apert = True
                                        GoTo fuera_apert_salir
                                    End If
                                End If
                                dentro1 = True
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m7 & " - " & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Thursday uses the jue_ columns.
                        If diaSemana = 4 Then
                            Try
                                If IsDBNull(AccessRecordSet.Fields("jue_ap1").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(AccessRecordSet.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("ret_ing_jue").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Thursday's start moves to the RestarHoras result whenever
                                    ' ret_ing_jue is set. A plain jue_ap1 value is then only used
                                    ' as its input.
                                    min_ini = Format(Date.Parse(RestarHoras(AccessRecordSet.Fields("jue_ap1").Value.ToString, AccessRecordSet.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("jue_ci1").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_fin = Format(Date.Parse(AccessRecordSet.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("jue_ap1").Value) = True OrElse Format(Date.Parse(AccessRecordSet.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or min_ini > horaUTC Or min_fin < horaUTC Then
                                    If IsDBNull(AccessRecordSet.Fields("activo2").Value) = False AndAlso AccessRecordSet.Fields("activo2").Value.ToString = "True" AndAlso min_fin < horaUTC Then
                                        GoTo activo2
                                    Else
                                        AccessRecordSet.Close()
                                        AccessRecordSet = Nothing
                                        fuera_apert = True
                                        GoTo fuera_apert_salir
                                    End If
                                End If
                                dentro1 = True
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m7 & " - " & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Friday uses the vie_ columns.
                        If diaSemana = 5 Then
                            Try
                                If IsDBNull(AccessRecordSet.Fields("vie_ap1").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(AccessRecordSet.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("ret_ing_vie").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(RestarHoras(AccessRecordSet.Fields("vie_ap1").Value.ToString, AccessRecordSet.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("vie_ci1").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_fin = Format(Date.Parse(AccessRecordSet.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: with vie_ap1 at 09:00 and vie_ci1 null, at 10:00
                                ' min_fin is 00:00:00, which is below 10:00. The slot is out of
                                ' window, and with activo2 "True" control jumps to slot 2.
                                If IsDBNull(AccessRecordSet.Fields("vie_ap1").Value) = True OrElse Format(Date.Parse(AccessRecordSet.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or min_ini > horaUTC Or min_fin < horaUTC Then
                                    If IsDBNull(AccessRecordSet.Fields("activo2").Value) = False AndAlso AccessRecordSet.Fields("activo2").Value.ToString = "True" AndAlso min_fin < horaUTC Then
                                        GoTo activo2
                                    Else
                                        AccessRecordSet.Close()
                                        AccessRecordSet = Nothing
                                        fuera_apert = True
                                        GoTo fuera_apert_salir
                                    End If
                                End If
                                dentro1 = True
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m7 & " - " & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Saturday uses the sab_ columns.
                        If diaSemana = 6 Then
                            Try
                                If IsDBNull(AccessRecordSet.Fields("sab_ap1").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(AccessRecordSet.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("ret_ing_sab").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(RestarHoras(AccessRecordSet.Fields("sab_ap1").Value.ToString, AccessRecordSet.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("sab_ci1").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_fin = Format(Date.Parse(AccessRecordSet.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' A sab_ap1 of midnight makes the first test true on its own. Slot
                                ' 2 is then reached only if min_fin is also below the current
                                ' time.
                                If IsDBNull(AccessRecordSet.Fields("sab_ap1").Value) = True OrElse Format(Date.Parse(AccessRecordSet.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or min_ini > horaUTC Or min_fin < horaUTC Then
                                    If IsDBNull(AccessRecordSet.Fields("activo2").Value) = False AndAlso AccessRecordSet.Fields("activo2").Value.ToString = "True" AndAlso min_fin < horaUTC Then
                                        GoTo activo2
                                    Else
                                        AccessRecordSet.Close()
                                        AccessRecordSet = Nothing
                                        fuera_apert = True
                                        GoTo fuera_apert_salir
                                    End If
                                End If
                                dentro1 = True
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m7 & " - " & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Sunday is 7 because the week was counted from Monday. It uses the dom_
                        ' columns.
                        If diaSemana = 7 Then
                            Try
                                If IsDBNull(AccessRecordSet.Fields("dom_ap1").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(AccessRecordSet.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("ret_ing_dom").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(RestarHoras(AccessRecordSet.Fields("dom_ap1").Value.ToString, AccessRecordSet.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("dom_ci1").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_fin = Format(Date.Parse(AccessRecordSet.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("dom_ap1").Value) = True OrElse Format(Date.Parse(AccessRecordSet.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or min_ini > horaUTC Or min_fin < horaUTC Then
                                    If IsDBNull(AccessRecordSet.Fields("activo2").Value) = False AndAlso AccessRecordSet.Fields("activo2").Value.ToString = "True" AndAlso min_fin < horaUTC Then
                                        GoTo activo2
                                    Else
                                        AccessRecordSet.Close()
                                        AccessRecordSet = Nothing
                                        fuera_apert = True
                                        GoTo fuera_apert_salir
                                    End If
                                End If
                                ' Last slot-1 block. Any day that ran to its end without jumping
                                ' has set dentro1.
                                dentro1 = True
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m7 & " - " & " num_part: " & num_part_m7)
                            End Try
                        End If
                    End If
                    ' A time inside today's slot 1 is inside the window; slot 2 is not consulted.
                    If dentro1 Then
                        ' Closed here because Exit Function skips the common cleanup. The result
                        ' stays at its initial False.
                        AccessRecordSet.Close()
                        AccessRecordSet = Nothing
                        Exit Function
                    End If
' This label is reached by the jumps above and also by plain fall-through. Fall-through happens
' when slot 1 is disabled and when its check raised. Whenever activo2 is "True", slot 2 alone then
' decides the result.
activo2:
                    ' activo2 is tested again because control can arrive by fall-through with slot
                    ' 2 disabled. In that case nothing below runs, and the function returns False.
                    If IsDBNull(AccessRecordSet.Fields("activo2").Value) = False AndAlso AccessRecordSet.Fields("activo2").Value.ToString = "True" Then
                        ' min_ini and min_fin are not reset here, so a null or midnight slot-2
                        ' value keeps what slot 1 set. Example: slot-1 close 14:00, lun_ci2 null,
                        ' time 16:00 gives 14:00 < 16:00, so the result is out of window.
                        If diaSemana = 1 Then
                            Try
                                If IsDBNull(AccessRecordSet.Fields("lun_ap2").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(AccessRecordSet.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("ret_ing_lun").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The same ret_ing_lun column that adjusted slot 1 also
                                    ' adjusts the slot-2 opening.
                                    min_ini = Format(Date.Parse(RestarHoras(AccessRecordSet.Fields("lun_ap2").Value.ToString, AccessRecordSet.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("lun_ci2").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_fin = Format(Date.Parse(AccessRecordSet.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Same inclusive bounds as slot 1. A null opening counts as out of
                                ' window; OrElse keeps it away from Date.Parse.
                                If IsDBNull(AccessRecordSet.Fields("lun_ap2").Value) = True OrElse Format(Date.Parse(AccessRecordSet.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or min_ini > horaUTC Or min_fin < horaUTC Then
                                    ' Slot 2 has no further fallback, so out of its window means
                                    ' True. A time inside leaves this block, and the cleanup then
                                    ' returns False.
                                    AccessRecordSet.Close()
                                    AccessRecordSet = Nothing
                                    fuera_apert = True
                                    GoTo fuera_apert_salir
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' Logged under "activo 2". After a failure here the function ends
                                ' at the cleanup with False.
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m7 & " - " & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Tuesday's slot 2 uses the mar_ columns.
                        If diaSemana = 2 Then
                            Try
                                If IsDBNull(AccessRecordSet.Fields("mar_ap2").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(AccessRecordSet.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("ret_ing_mar").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(RestarHoras(AccessRecordSet.Fields("mar_ap2").Value.ToString, AccessRecordSet.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("mar_ci2").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_fin = Format(Date.Parse(AccessRecordSet.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: with mar_ap2 at 16:00 and mar_ci2 at 20:00, the time
                                ' 18:00 meets none of the tests. The block ends and the result is
                                ' False.
                                If IsDBNull(AccessRecordSet.Fields("mar_ap2").Value) = True OrElse Format(Date.Parse(AccessRecordSet.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or min_ini > horaUTC Or min_fin < horaUTC Then
                                    AccessRecordSet.Close()
                                    AccessRecordSet = Nothing
                                    fuera_apert = True
                                    GoTo fuera_apert_salir
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m7 & " - " & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Wednesday's slot 2 uses the mie_ columns.
                        If diaSemana = 3 Then
                            Try
                                If IsDBNull(AccessRecordSet.Fields("mie_ap2").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(AccessRecordSet.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("ret_ing_mie").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(RestarHoras(AccessRecordSet.Fields("mie_ap2").Value.ToString, AccessRecordSet.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("mie_ci2").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_fin = Format(Date.Parse(AccessRecordSet.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: with mie_ci2 at 20:00, the time 21:00 makes min_fin <
                                ' horaUTC, and the function returns True.
                                If IsDBNull(AccessRecordSet.Fields("mie_ap2").Value) = True OrElse Format(Date.Parse(AccessRecordSet.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or min_ini > horaUTC Or min_fin < horaUTC Then
                                    AccessRecordSet.Close()
                                    AccessRecordSet = Nothing
                                    fuera_apert = True
                                    GoTo fuera_apert_salir
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m7 & " - " & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Thursday's slot 2 uses the jue_ columns.
                        If diaSemana = 4 Then
                            Try
                                If IsDBNull(AccessRecordSet.Fields("jue_ap2").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(AccessRecordSet.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("ret_ing_jue").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(RestarHoras(AccessRecordSet.Fields("jue_ap2").Value.ToString, AccessRecordSet.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("jue_ci2").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_fin = Format(Date.Parse(AccessRecordSet.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' A null jue_ap2 is out of window whatever the bounds hold, so the
                                ' function returns True.
                                If IsDBNull(AccessRecordSet.Fields("jue_ap2").Value) = True OrElse Format(Date.Parse(AccessRecordSet.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or min_ini > horaUTC Or min_fin < horaUTC Then
                                    AccessRecordSet.Close()
                                    AccessRecordSet = Nothing
                                    fuera_apert = True
                                    GoTo fuera_apert_salir
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m7 & " - " & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Friday's slot 2 uses the vie_ columns, and its opening is adjusted by
                        ' ret_ing_vie like slot 1.
                        If diaSemana = 5 Then
                            Try
                                If IsDBNull(AccessRecordSet.Fields("vie_ap2").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(AccessRecordSet.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("ret_ing_vie").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(RestarHoras(AccessRecordSet.Fields("vie_ap2").Value.ToString, AccessRecordSet.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("vie_ci2").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_fin = Format(Date.Parse(AccessRecordSet.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("vie_ap2").Value) = True OrElse Format(Date.Parse(AccessRecordSet.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or min_ini > horaUTC Or min_fin < horaUTC Then
                                    AccessRecordSet.Close()
                                    AccessRecordSet = Nothing
                                    fuera_apert = True
                                    GoTo fuera_apert_salir
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m7 & " - " & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Saturday's slot 2 uses the sab_ columns.
                        If diaSemana = 6 Then
                            Try
                                If IsDBNull(AccessRecordSet.Fields("sab_ap2").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(AccessRecordSet.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("ret_ing_sab").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(RestarHoras(AccessRecordSet.Fields("sab_ap2").Value.ToString, AccessRecordSet.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("sab_ci2").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_fin = Format(Date.Parse(AccessRecordSet.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("sab_ap2").Value) = True OrElse Format(Date.Parse(AccessRecordSet.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or min_ini > horaUTC Or min_fin < horaUTC Then
                                    AccessRecordSet.Close()
                                    AccessRecordSet = Nothing
                                    fuera_apert = True
                                    GoTo fuera_apert_salir
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' A parse failure on Saturday's slot 2 is logged, and the result
                                ' stays False.
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m7 & " - " & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Sunday's slot 2 uses the dom_ columns. It is the last check before the
                        ' common cleanup.
                        If diaSemana = 7 Then
                            Try
                                If IsDBNull(AccessRecordSet.Fields("dom_ap2").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(AccessRecordSet.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("ret_ing_dom").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_ini = Format(Date.Parse(RestarHoras(AccessRecordSet.Fields("dom_ap2").Value.ToString, AccessRecordSet.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("dom_ci2").Value) = False AndAlso Format(Date.Parse(AccessRecordSet.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    min_fin = Format(Date.Parse(AccessRecordSet.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(AccessRecordSet.Fields("dom_ap2").Value) = True OrElse Format(Date.Parse(AccessRecordSet.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or min_ini > horaUTC Or min_fin < horaUTC Then
                                    AccessRecordSet.Close()
                                    AccessRecordSet = Nothing
                                    fuera_apert = True
                                    GoTo fuera_apert_salir
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m7 & " - " & " num_part: " & num_part_m7)
                            End Try
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    ' Errors not caught by a day block are written here. The function then
                    ' continues to the cleanup and returns False.
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " & ex.Message)
                End Try
            End If
            ' Common exit for every path that neither returned True nor used Exit Function. Close
            ' runs only when State is non-zero, meaning the recordset is still open.
            If AccessRecordSet IsNot Nothing Then
                If AccessRecordSet.State > 0 Then AccessRecordSet.Close()
                AccessRecordSet = Nothing
            End If
            ' Any path reaching this line found no out-of-window slot.
            fuera_apert = False
        Catch ex As Exception
            ' Reached when building or opening the query fails. AccessRecordSet may still be
            ' Nothing then, which is why it is checked.
            If AccessRecordSet IsNot Nothing Then
                If AccessRecordSet.State > 0 Then AccessRecordSet.Close()
                AccessRecordSet = Nothing
            End If
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - fuera_apert")
            Err.Clear()
            ' A failed lookup is treated as inside the window.
            fuera_apert = False
        End Try
' Target of every True path. It sits after End Try so that the False assignments above are
' skipped.
fuera_apert_salir:
    End Function

End Module
