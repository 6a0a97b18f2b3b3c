Imports ADODB
Imports System.Math
Imports Microsoft.VisualBasic.Collection

Partial Module Module2_2
    ''' <summary>
    ''' Returns True when the current time of day is past the closing time stored in table horario
    ''' for the given account and part. Only the columns for today's weekday are used. Sensor 1 is
    ''' checked first and sensor 2 after it. The result is False when there is no row, when no
    ''' sensor is active, or when every check finds the zone still before its closing time.
    ''' </summary>
    Private Function pasada_cierre(cuenta_m2 As String, num_part_m2 As String) As Boolean
        ' Holds the single horario row that is read. It is closed after the normal walk through
        ' the blocks, in the outer Catch if it is still open there, and in the Finally after an
        ' early return.
        Dim recActM As Recordset = New ADODB.Recordset
        ' hora_actual, hora_apertura and hora_cierre are declared once for the whole function and
        ' are never reset. A closing or opening column that is null or midnight leaves the value
        ' from an earlier block in place. On first use that value is the default DateTime.
        Dim hora_actual As DateTime
        Dim hora_apertura As DateTime
        Dim hora_cierre As DateTime
        ' Weekday number from 1 to 7; each Try block below acts only when this matches its own day
        ' number.
        Dim dia_sem As Integer
        ' Default result. Every path that ends without an explicit True returns False, including
        ' paths where a day block or the outer Try logged an exception.
        pasada_cierre = False
        Try
            ' With FirstDayOfWeek.Monday, Weekday numbers Monday as 1 through Sunday as 7. This
            ' matches the column prefixes lun, mar, mie, jue, vie, sab and dom used by blocks 1 to
            ' 7.
            dia_sem = Weekday(Now, FirstDayOfWeek.Monday)
            ' The local time is formatted as an "HH:mm:ss" string and converted back into a
            ' DateTime. The schedule times and hora_final go through the same kind of string
            ' conversion, so they all share one date part and the comparisons below depend only on
            ' the time of day.
            hora_actual = Format(Now.ToUniversalTime().ToLocalTime(), "HH:mm:ss")

            ' The account and part are placed inside quoted SQL literals with every single quote
            ' doubled, so they cannot end the literal early. The cursor is read-only over the
            ' shared connection dbs, and only the first matching row is ever examined.
            recActM.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m2, "'", "''") & "' and num_part = '" & Replace(num_part_m2, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' When no schedule row exists, all checks are skipped and the function closes the
            ' recordset and returns False.
            If recActM.EOF = False Then
                ' activo1 gates all seven sensor 1 blocks. A null value, or any text other than
                ' exactly "True", skips straight to the sensor 2 section.
                If IsDBNull(recActM("activo1").Value) = False Then
                    If recActM("activo1").Value.ToString = "True" Then
                        'SENSOR 1 - ACTIVO
                        Try
                            ' Monday block for sensor 1, using lun_ci1 as closing, lun_ap1 as
                            ' opening and ret_sal_lun as exit tolerance. Each day has its own Try,
                            ' so a bad value in one day's columns is logged without stopping the
                            ' later blocks or the sensor 2 section.
                            If dia_sem = 1 Then
                                ' A closing time is taken only when the column is set and not
                                ' midnight; "00:00:00" is treated as no closing time for the day.
                                ' AndAlso skips the parse for a null column, and any exception it
                                ' raises goes to this day's Catch.
                                If IsDBNull(recActM("lun_ci1").Value) = False AndAlso Format(DateTime.Parse(recActM("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_cierre = Format(DateTime.Parse(recActM("lun_ci1").Value.ToString), "HH:mm:ss")
                                    ' The exit tolerance is applied only when ret_sal_lun is
                                    ' non-null, non-empty and not midnight. In that case the value
                                    ' SumarHoras returns for lun_ci1 and ret_sal_lun is parsed and
                                    ' replaces hora_cierre, so every comparison below uses it
                                    ' instead of the raw closing column.
                                    If IsDBNull(recActM("ret_sal_lun").Value) = False And recActM("ret_sal_lun").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(recActM("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_cierre = Format(DateTime.Parse(SumarHoras(recActM("lun_ci1").Value.ToString, recActM("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' The opening time matters only for spotting a schedule that
                                ' crosses midnight. A null or midnight lun_ap1 leaves
                                ' hora_apertura as it was.
                                If IsDBNull(recActM("lun_ap1").Value) = False AndAlso Format(DateTime.Parse(recActM("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_apertura = Format(DateTime.Parse(recActM("lun_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' An opening later than the closing means the schedule runs past
                                ' midnight, for example open 22:00 and close 06:00. In that case
                                ' the zone still counts as open both after tonight's opening and
                                ' before this morning's closing.
                                If hora_apertura > hora_cierre Then
                                    Dim hora_final As DateTime
                                    ' Upper bound of the evening window, compared with <= below,
                                    ' so 23:59:59 itself is inside the window.
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Evening side of an overnight schedule. Example: open 22:00,
                                    ' close 06:00, now 23:15. Then 23:15 < 23:59:59 and 22:00 <
                                    ' 23:15, so the result is False.
                                    If hora_actual <= hora_final And hora_apertura < hora_actual Then
                                        pasada_cierre = False
                                        ' Exit Try leaves only this day's Try, skipping the True
                                        ' below. Control then passes the remaining day blocks,
                                        ' which do nothing because dia_sem differs, and reaches
                                        ' the sensor 2 check.
                                        Exit Try
                                    End If
                                    ' Early-morning side of an overnight schedule. Example: open
                                    ' 22:00, close 06:00, now 03:40. The closing is still ahead,
                                    ' so the result is False.
                                    If hora_actual <= hora_final And hora_cierre > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If

                                ' This handles same-day schedules, and overnight ones when neither
                                ' window matched. Example: open 08:00, close 18:00. At 10:00 or at
                                ' 07:00 the closing is ahead, so the result is False, because the
                                ' opening time is not compared here. At 18:30 the code falls
                                ' through to True. With open 22:00 and close 06:00 at 12:00, 06:00
                                ' > 12:00 is false, so the result is also True.
                                If hora_cierre > hora_actual Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                ' A sensor 1 closing that has passed ends the function at once
                                ' with True when sensor 2 is not active; with sensor 2 active,
                                ' sensor 2 gives the answer.
                                If Not IsDBNull(recActM("activo2").Value) AndAlso recActM("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            ' Err.Clear resets the Visual Basic Err object. The message is logged
                            ' with the sensor, the day, the account and the part, and control
                            ' continues with the next Try block.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - Pasada Cierre - Activo 1 -  Dia 1 -  Cuenta - " & cuenta_m2 & " num_part - " & num_part_m2)
                        End Try

                        Try
                            ' Tuesday block for sensor 1. It follows the Monday steps with
                            ' mar_ci1, mar_ap1 and ret_sal_mar.
                            If dia_sem = 2 Then
                                ' Same rule as Monday: a null or "00:00:00" mar_ci1 leaves
                                ' hora_cierre untouched, and a parse failure goes to the Tuesday
                                ' Catch.
                                If IsDBNull(recActM("mar_ci1").Value) = False AndAlso Format(DateTime.Parse(recActM("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_cierre = Format(DateTime.Parse(recActM("mar_ci1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(recActM("ret_sal_mar").Value) = False And recActM("ret_sal_mar").Value.ToString <> "" Then
                                        Format(DateTime.Parse(recActM("ret_sal_mar").Value.ToString), "HH:mm:ss")
                                        ' When ret_sal_mar is a non-midnight time, hora_cierre
                                        ' becomes the parsed result of SumarHoras on mar_ci1 and
                                        ' ret_sal_mar. A result that cannot be parsed goes to the
                                        ' Catch.
                                        If Format(DateTime.Parse(recActM("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_cierre = Format(DateTime.Parse(SumarHoras(recActM("mar_ci1").Value.ToString, recActM("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' Only a set, non-midnight mar_ap1 replaces hora_apertura.
                                If IsDBNull(recActM("mar_ap1").Value) = False AndAlso Format(DateTime.Parse(recActM("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_apertura = Format(DateTime.Parse(recActM("mar_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example of a schedule that does not cross midnight: open 09:00,
                                ' close 21:00. Opening is not later than closing, so both
                                ' overnight tests are skipped and only the closing comparison
                                ' below decides.
                                If hora_apertura > hora_cierre Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Example: open 23:00, close 05:00, now 23:30. The evening
                                    ' test matches and the result is False.
                                    If hora_actual <= hora_final And hora_apertura < hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                    ' Example: open 23:00, close 05:00, now 04:59. The closing is
                                    ' still ahead and the result is False. At 05:00 exactly, the
                                    ' strict > fails and the same test below also fails, so the
                                    ' result is True.
                                    If hora_actual <= hora_final And hora_cierre > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If

                                ' A closing equal to the current time is not greater, so a zone
                                ' checked at the exact closing second already counts as past
                                ' closing.
                                If hora_cierre > hora_actual Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                ' Tuesday's closing has passed for sensor 1, so the function ends
                                ' with True unless sensor 2 is active.
                                If Not IsDBNull(recActM("activo2").Value) AndAlso recActM("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            ' The Tuesday failure is logged, and the later blocks still run.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - Pasada Cierre - Activo 1 -  Dia 2 -  Cuenta - " & cuenta_m2 & " num_part - " & num_part_m2)
                        End Try

                        Try
                            ' Wednesday block for sensor 1, using mie_ci1, mie_ap1 and
                            ' ret_sal_mie.
                            If dia_sem = 3 Then
                                ' A closing of "00:00:00" is not used as a real midnight close.
                                ' With no other value, hora_cierre keeps whatever it held before.
                                If IsDBNull(recActM("mie_ci1").Value) = False AndAlso Format(DateTime.Parse(recActM("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_cierre = Format(DateTime.Parse(recActM("mie_ci1").Value.ToString), "HH:mm:ss")
                                    ' The tolerance column must be non-null and non-empty before
                                    ' its parsed value is compared with midnight.
                                    If IsDBNull(recActM("ret_sal_mie").Value) = False And recActM("ret_sal_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(recActM("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_cierre = Format(DateTime.Parse(SumarHoras(recActM("mie_ci1").Value.ToString, recActM("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' A null or midnight mie_ap1 means no opening time is read, so the
                                ' overnight test uses the earlier hora_apertura.
                                If IsDBNull(recActM("mie_ap1").Value) = False AndAlso Format(DateTime.Parse(recActM("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_apertura = Format(DateTime.Parse(recActM("mie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: open 20:30, close 02:15. Opening is later, so the two
                                ' overnight windows apply.
                                If hora_apertura > hora_cierre Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Example: open 20:30, close 02:15, now 21:00. Both conditions
                                    ' hold, so the result is False.
                                    If hora_actual <= hora_final And hora_apertura < hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                    ' Example: open 20:30, close 02:15, now 01:00. 02:15 > 01:00,
                                    ' so the result is False.
                                    If hora_actual <= hora_final And hora_cierre > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If

                                ' Example: open 20:30, close 02:15, now 10:00. Neither window
                                ' matched and 02:15 > 10:00 is false, so execution reaches True.
                                If hora_cierre > hora_actual Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                ' Past closing on Wednesday for sensor 1, so the function returns
                                ' True immediately unless sensor 2 is active.
                                If Not IsDBNull(recActM("activo2").Value) AndAlso recActM("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            ' Logs the Wednesday failure and moves on.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 1 - dia 3 - " & cuenta_m2 & " num_part: " & num_part_m2)
                        End Try

                        Try
                            ' Thursday block for sensor 1, using jue_ci1, jue_ap1 and ret_sal_jue.
                            If dia_sem = 4 Then
                                ' A set, non-midnight jue_ci1 becomes the base closing time.
                                If IsDBNull(recActM("jue_ci1").Value) = False AndAlso Format(DateTime.Parse(recActM("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_cierre = Format(DateTime.Parse(recActM("jue_ci1").Value.ToString), "HH:mm:ss")
                                    ' The tolerance is applied only when ret_sal_jue holds a
                                    ' non-midnight time.
                                    If IsDBNull(recActM("ret_sal_jue").Value) = False And recActM("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(recActM("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_cierre = Format(DateTime.Parse(SumarHoras(recActM("jue_ci1").Value.ToString, recActM("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' The Thursday opening is read under the same null and midnight
                                ' rule.
                                If IsDBNull(recActM("jue_ap1").Value) = False AndAlso Format(DateTime.Parse(recActM("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_apertura = Format(DateTime.Parse(recActM("jue_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' An overnight schedule is detected by the opening being later
                                ' than the closing.
                                If hora_apertura > hora_cierre Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Evening window test: the zone is still open.
                                    If hora_actual <= hora_final And hora_apertura < hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                    ' Morning window test before the closing time: the zone is
                                    ' still open.
                                    If hora_actual <= hora_final And hora_cierre > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If

                                ' Example: close 17:45, now 17:44:59. The closing is still ahead,
                                ' so the result is False. One second later the result is True.
                                If hora_cierre > hora_actual Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                ' The Thursday sensor 1 closing has passed, so the function
                                ' returns True unless sensor 2 is active.
                                If Not IsDBNull(recActM("activo2").Value) AndAlso recActM("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            ' Logs the Thursday failure and continues.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 1 - dia 4 - " & cuenta_m2 & " num_part: " & num_part_m2)
                        End Try

                        Try
                            ' Friday block for sensor 1, using vie_ci1, vie_ap1 and ret_sal_vie.
                            If dia_sem = 5 Then
                                ' A null or midnight vie_ci1 keeps the previous hora_cierre.
                                If IsDBNull(recActM("vie_ci1").Value) = False AndAlso Format(DateTime.Parse(recActM("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_cierre = Format(DateTime.Parse(recActM("vie_ci1").Value.ToString), "HH:mm:ss")
                                    ' A non-null, non-empty ret_sal_vie is checked against
                                    ' midnight before SumarHoras is used.
                                    If IsDBNull(recActM("ret_sal_vie").Value) = False And recActM("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(recActM("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_cierre = Format(DateTime.Parse(SumarHoras(recActM("vie_ci1").Value.ToString, recActM("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' A set, non-midnight vie_ap1 becomes the opening time.
                                If IsDBNull(recActM("vie_ap1").Value) = False AndAlso Format(DateTime.Parse(recActM("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_apertura = Format(DateTime.Parse(recActM("vie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Overnight check, for example a Friday that opens 18:00 and
                                ' closes 03:00.
                                If hora_apertura > hora_cierre Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Example: open 18:00, close 03:00, now 19:00. The result is
                                    ' False.
                                    If hora_actual <= hora_final And hora_apertura < hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                    ' Example: open 18:00, close 03:00, now 02:30. The result is
                                    ' False.
                                    If hora_actual <= hora_final And hora_cierre > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If

                                ' Example: open 18:00, close 03:00, now 08:00. Neither window
                                ' holds and the closing is behind, so the result is True.
                                If hora_cierre > hora_actual Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                ' Friday's sensor 1 closing has passed, so the function returns
                                ' True unless sensor 2 is active.
                                If Not IsDBNull(recActM("activo2").Value) AndAlso recActM("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            ' Logs the Friday failure and continues.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 1 - dia 5 - " & cuenta_m2 & " num_part: " & num_part_m2)
                        End Try

                        Try
                            ' Saturday block for sensor 1, using sab_ci1, sab_ap1 and ret_sal_sab.
                            If dia_sem = 6 Then
                                ' A null or midnight sab_ci1 gives no new closing time.
                                If IsDBNull(recActM("sab_ci1").Value) = False AndAlso Format(DateTime.Parse(recActM("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_cierre = Format(DateTime.Parse(recActM("sab_ci1").Value.ToString), "HH:mm:ss")
                                    ' Applies ret_sal_sab only when it is set and not midnight.
                                    If IsDBNull(recActM("ret_sal_sab").Value) = False And recActM("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(recActM("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_cierre = Format(DateTime.Parse(SumarHoras(recActM("sab_ci1").Value.ToString, recActM("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' A set, non-midnight sab_ap1 becomes the opening time.
                                If IsDBNull(recActM("sab_ap1").Value) = False AndAlso Format(DateTime.Parse(recActM("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_apertura = Format(DateTime.Parse(recActM("sab_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' The overnight branch runs only when the opening is later than
                                ' the closing.
                                If hora_apertura > hora_cierre Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Still inside the evening window, so the result is False.
                                    If hora_actual <= hora_final And hora_apertura < hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                    ' Still before the morning closing, so the result is False.
                                    If hora_actual <= hora_final And hora_cierre > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If

                                ' Example: close 14:00, now 13:00. The result is False. At 15:00
                                ' the code reaches True.
                                If hora_cierre > hora_actual Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                ' Saturday's sensor 1 closing has passed, so the function returns
                                ' True unless sensor 2 is active.
                                If Not IsDBNull(recActM("activo2").Value) AndAlso recActM("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            ' Logs the Saturday failure and continues.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 1 - dia 6 - " & cuenta_m2 & " num_part: " & num_part_m2)
                        End Try

                        Try
                            ' Sunday block for sensor 1, using dom_ci1, dom_ap1 and ret_sal_dom.
                            ' It is the last block of the sensor 1 section.
                            If dia_sem = 7 Then
                                ' A null or midnight dom_ci1 leaves hora_cierre unchanged.
                                If IsDBNull(recActM("dom_ci1").Value) = False AndAlso Format(DateTime.Parse(recActM("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_cierre = Format(DateTime.Parse(recActM("dom_ci1").Value.ToString), "HH:mm:ss")
                                    ' The Sunday tolerance is handled like the other days.
                                    If IsDBNull(recActM("ret_sal_dom").Value) = False And recActM("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(recActM("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_cierre = Format(DateTime.Parse(SumarHoras(recActM("dom_ci1").Value.ToString, recActM("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' Only a set, non-midnight dom_ap1 is used as the opening.
                                If IsDBNull(recActM("dom_ap1").Value) = False AndAlso Format(DateTime.Parse(recActM("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_apertura = Format(DateTime.Parse(recActM("dom_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Overnight schedule detection for Sunday.
                                If hora_apertura > hora_cierre Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Evening window: the zone is not yet past closing.
                                    If hora_actual <= hora_final And hora_apertura < hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                    ' Morning window before closing: the zone is not yet past
                                    ' closing.
                                    If hora_actual <= hora_final And hora_cierre > hora_actual Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If

                                ' If the closing is still ahead, the result is False, and control
                                ' continues to sensor 2.
                                If hora_cierre > hora_actual Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                ' Sunday's sensor 1 closing has passed, so the function returns
                                ' True unless sensor 2 is active.
                                If Not IsDBNull(recActM("activo2").Value) AndAlso recActM("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            ' Logs the Sunday failure. The next step is the sensor 2 section.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 1 - dia 7 - " & cuenta_m2 & " num_part: " & num_part_m2)
                        End Try
                    End If
                End If

                'SENSOR2 - ACTIVO
                If IsDBNull(recActM("activo2").Value) = False Then
                    ' Sensor 2 is reached when activo1 is not "True", when sensor 1 found the zone
                    ' still open or past closing with sensor 2 active, or after a sensor 1
                    ' exception. It reads its own _ci2 and _ap2
                    ' columns but the same ret_sal_ tolerance column of the day as sensor 1. A
                    ' null or midnight sensor 2 column reuses the hora_cierre or hora_apertura
                    ' left by sensor 1.
                    If recActM("activo2").Value.ToString = "True" Then
                        ' From here on, every outcome of a matching day block ends the function
                        ' with Exit Function, so sensor 2's answer is final. Only an exception
                        ' lets control continue.
                        Try
                            ' Monday for sensor 2, using lun_ci2, lun_ap2 and ret_sal_lun.
                            If dia_sem = 1 Then
                                'SENSOR 2
                                If IsDBNull(recActM("lun_ci2").Value) = False AndAlso Format(DateTime.Parse(recActM("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' lun_ci2 becomes the closing time when it is set and not
                                    ' midnight.
                                    hora_cierre = Format(DateTime.Parse(recActM("lun_ci2").Value.ToString), "HH:mm:ss")
                                    ' The same Monday tolerance as sensor 1 is applied to lun_ci2.
                                    If IsDBNull(recActM("ret_sal_lun").Value) = False And recActM("ret_sal_lun").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(recActM("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_cierre = Format(DateTime.Parse(SumarHoras(recActM("lun_ci2").Value.ToString, recActM("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' lun_ap2 replaces the opening time only when it is set and not
                                ' midnight.
                                If IsDBNull(recActM("lun_ap2").Value) = False AndAlso Format(DateTime.Parse(recActM("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_apertura = Format(DateTime.Parse(recActM("lun_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Overnight test on the sensor 2 times, or on values inherited
                                ' from sensor 1.
                                If hora_apertura > hora_cierre Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Example: open 21:00, close 04:00, now 22:10. The result is
                                    ' False, and the function ends here.
                                    If hora_actual <= hora_final And hora_apertura < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    ' Example: open 21:00, close 04:00, now 01:20. The result is
                                    ' False, and the function ends.
                                    If hora_actual <= hora_final And hora_cierre > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                ' The closing is still ahead, so the function returns False
                                ' without looking further.
                                If hora_cierre > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                ' Monday's sensor 2 closing has passed, so the function returns
                                ' True.
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            ' Logs the sensor 2 Monday failure. The later blocks find no matching
                            ' day, so the function ends up returning False.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 1 - " & cuenta_m2 & " num_part: " & num_part_m2)
                        End Try

                        Try
                            ' Tuesday for sensor 2, using mar_ci2, mar_ap2 and ret_sal_mar.
                            If dia_sem = 2 Then
                                'SENSOR 2
                                If IsDBNull(recActM("mar_ci2").Value) = False AndAlso Format(DateTime.Parse(recActM("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' A set, non-midnight mar_ci2 becomes the closing time.
                                    hora_cierre = Format(DateTime.Parse(recActM("mar_ci2").Value.ToString), "HH:mm:ss")
                                    ' Applies the Tuesday tolerance through SumarHoras when
                                    ' ret_sal_mar is not midnight.
                                    If IsDBNull(recActM("ret_sal_mar").Value) = False And recActM("ret_sal_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(recActM("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_cierre = Format(DateTime.Parse(SumarHoras(recActM("mar_ci2").Value.ToString, recActM("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' A set, non-midnight mar_ap2 becomes the opening time.
                                If IsDBNull(recActM("mar_ap2").Value) = False AndAlso Format(DateTime.Parse(recActM("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_apertura = Format(DateTime.Parse(recActM("mar_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Opening later than closing means an overnight schedule.
                                If hora_apertura > hora_cierre Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Evening window: return False.
                                    If hora_actual <= hora_final And hora_apertura < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    ' Before the morning closing: return False.
                                    If hora_actual <= hora_final And hora_cierre > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                ' Example: close 20:00, now 19:00. The function returns False.
                                If hora_cierre > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                ' The closing has passed, so the function returns True.
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            ' Logs the failure. Control then reaches the end of the function and
                            ' returns False.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 2 - " & cuenta_m2 & " num_part: " & num_part_m2)
                        End Try

                        Try
                            ' Wednesday for sensor 2, using mie_ci2, mie_ap2 and ret_sal_mie.
                            If dia_sem = 3 Then
                                'SENSOR 2
                                If IsDBNull(recActM("mie_ci2").Value) = False AndAlso Format(DateTime.Parse(recActM("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' mie_ci2 becomes the closing time under the null and midnight
                                    ' rule.
                                    hora_cierre = Format(DateTime.Parse(recActM("mie_ci2").Value.ToString), "HH:mm:ss")
                                    ' The Wednesday tolerance is shared with sensor 1.
                                    If IsDBNull(recActM("ret_sal_mie").Value) = False And recActM("ret_sal_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(recActM("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_cierre = Format(DateTime.Parse(SumarHoras(recActM("mie_ci2").Value.ToString, recActM("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' mie_ap2 becomes the opening time under the same rule.
                                If IsDBNull(recActM("mie_ap2").Value) = False AndAlso Format(DateTime.Parse(recActM("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_apertura = Format(DateTime.Parse(recActM("mie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Overnight branch for sensor 2 on Wednesday.
                                If hora_apertura > hora_cierre Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Evening window: return False.
                                    If hora_actual <= hora_final And hora_apertura < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    ' Morning window before closing: return False.
                                    If hora_actual <= hora_final And hora_cierre > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                ' A closing still ahead returns False.
                                If hora_cierre > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                ' Past closing returns True.
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            ' Logs the Wednesday failure for sensor 2.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 3 - " & cuenta_m2 & " num_part: " & num_part_m2)
                        End Try

                        Try
                            ' Thursday for sensor 2, using jue_ci2, jue_ap2 and ret_sal_jue.
                            If dia_sem = 4 Then
                                'SENSOR 2
                                If IsDBNull(recActM("jue_ci2").Value) = False AndAlso Format(DateTime.Parse(recActM("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' jue_ci2 becomes the closing time when it is set and not
                                    ' midnight.
                                    hora_cierre = Format(DateTime.Parse(recActM("jue_ci2").Value.ToString), "HH:mm:ss")
                                    ' Applies ret_sal_jue when it is a non-midnight time.
                                    If IsDBNull(recActM("ret_sal_jue").Value) = False And recActM("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(recActM("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_cierre = Format(DateTime.Parse(SumarHoras(recActM("jue_ci2").Value.ToString, recActM("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' jue_ap2 replaces hora_apertura when it is set and not midnight.
                                If IsDBNull(recActM("jue_ap2").Value) = False AndAlso Format(DateTime.Parse(recActM("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_apertura = Format(DateTime.Parse(recActM("jue_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Overnight test.
                                If hora_apertura > hora_cierre Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Evening window: return False.
                                    If hora_actual <= hora_final And hora_apertura < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    ' Morning window before closing: return False.
                                    If hora_actual <= hora_final And hora_cierre > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                ' Example: close 16:30, now 16:00. The function returns False.
                                If hora_cierre > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                ' Past closing returns True.
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            ' Logs the Thursday failure for sensor 2.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 4 - " & cuenta_m2 & " num_part: " & num_part_m2)
                        End Try

                        Try
                            ' Friday for sensor 2, using vie_ci2, vie_ap2 and ret_sal_vie.
                            If dia_sem = 5 Then
                                'SENSOR 2
                                If IsDBNull(recActM("vie_ci2").Value) = False AndAlso Format(DateTime.Parse(recActM("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' vie_ci2 becomes the closing time when it is set and not
                                    ' midnight.
                                    hora_cierre = Format(DateTime.Parse(recActM("vie_ci2").Value.ToString), "HH:mm:ss")
                                    ' Applies the Friday tolerance when it is present.
                                    If IsDBNull(recActM("ret_sal_vie").Value) = False And recActM("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(recActM("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_cierre = Format(DateTime.Parse(SumarHoras(recActM("vie_ci2").Value.ToString, recActM("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' vie_ap2 becomes the opening time when it is set and not
                                ' midnight.
                                If IsDBNull(recActM("vie_ap2").Value) = False AndAlso Format(DateTime.Parse(recActM("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_apertura = Format(DateTime.Parse(recActM("vie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Overnight test.
                                If hora_apertura > hora_cierre Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Evening window: return False.
                                    If hora_actual <= hora_final And hora_apertura < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    ' Morning window before closing: return False.
                                    If hora_actual <= hora_final And hora_cierre > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                ' A closing still ahead returns False.
                                If hora_cierre > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                ' Past closing returns True.
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            ' Logs the Friday failure for sensor 2.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 5 - " & cuenta_m2 & " num_part: " & num_part_m2)
                        End Try

                        Try
                            ' Saturday for sensor 2, using sab_ci2, sab_ap2 and ret_sal_sab.
                            If dia_sem = 6 Then
                                'SENSOR 2
                                If IsDBNull(recActM("sab_ci2").Value) = False AndAlso Format(DateTime.Parse(recActM("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' sab_ci2 becomes the closing time when it is set and not
                                    ' midnight.
                                    hora_cierre = Format(DateTime.Parse(recActM("sab_ci2").Value.ToString), "HH:mm:ss")
                                    ' Applies the Saturday tolerance when it is present and not
                                    ' midnight.
                                    If IsDBNull(recActM("ret_sal_sab").Value) = False And recActM("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(recActM("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_cierre = Format(DateTime.Parse(SumarHoras(recActM("sab_ci2").Value.ToString, recActM("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' sab_ap2 becomes the opening time when it is set and not
                                ' midnight.
                                If IsDBNull(recActM("sab_ap2").Value) = False AndAlso Format(DateTime.Parse(recActM("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_apertura = Format(DateTime.Parse(recActM("sab_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Overnight test.
                                If hora_apertura > hora_cierre Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Evening window: return False.
                                    If hora_actual <= hora_final And hora_apertura < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    ' Morning window before closing: return False.
                                    If hora_actual <= hora_final And hora_cierre > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                ' A closing still ahead returns False.
                                If hora_cierre > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                ' Past closing returns True.
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            ' Logs the Saturday failure for sensor 2.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 6 - " & cuenta_m2 & " num_part: " & num_part_m2)
                        End Try

                        Try
                            ' Sunday for sensor 2, using dom_ci2, dom_ap2 and ret_sal_dom. It is
                            ' the last check before the common exit.
                            If dia_sem = 7 Then
                                'SENSOR 2
                                If IsDBNull(recActM("dom_ci2").Value) = False AndAlso Format(DateTime.Parse(recActM("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' dom_ci2 becomes the closing time when it is set and not
                                    ' midnight.
                                    hora_cierre = Format(DateTime.Parse(recActM("dom_ci2").Value.ToString), "HH:mm:ss")
                                    ' Applies the Sunday tolerance when it is present and not
                                    ' midnight.
                                    If IsDBNull(recActM("ret_sal_dom").Value) = False And recActM("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(recActM("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_cierre = Format(DateTime.Parse(SumarHoras(recActM("dom_ci2").Value.ToString, recActM("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' dom_ap2 becomes the opening time when it is set and not
                                ' midnight.
                                If IsDBNull(recActM("dom_ap2").Value) = False AndAlso Format(DateTime.Parse(recActM("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_apertura = Format(DateTime.Parse(recActM("dom_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Overnight test.
                                If hora_apertura > hora_cierre Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' Evening window: return False.
                                    If hora_actual <= hora_final And hora_apertura < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    ' Morning window before closing: return False.
                                    If hora_actual <= hora_final And hora_cierre > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If

                                ' A closing still ahead returns False.
                                If hora_cierre > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                ' Past closing returns True.
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            ' Logs the Sunday failure for sensor 2.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 7     - " & cuenta_m2 & " num_part: " & num_part_m2)
                        End Try

                    End If
                End If
            End If
            ' This is reached when there is no row, when sensor 2 is inactive and sensor 1 did not
            ' return True, or when every matching block threw. All of these give False.
            recActM.Close()
            pasada_cierre = False
            Exit Function
        Catch ex As Exception
            ' Handles failures outside the per-day blocks, such as the query itself or reading the
            ' activo columns. The result stays False.
            Err.Clear()
            ' The recordset is closed only when its State is non-zero, meaning it is open, and
            ' then its reference is dropped.
            If Not recActM Is Nothing Then
                If recActM.State > 0 Then
                    recActM.Filter = ""
                    recActM.Close()
                End If
                recActM = Nothing
            End If
            ' Logs the error with the account and part, then again with the function name alone.
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - Pasada Cierre -  -  Cuenta - " & cuenta_m2 & " num_part - " & num_part_m2)
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre")
        Finally
            If Not recActM Is Nothing AndAlso recActM.State > 0 Then recActM.Close()
        End Try
    End Function

End Module
