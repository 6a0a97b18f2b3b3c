' Decides whether the current local time of day falls inside the window stored for today's weekday
' in the first matching horario row for an account and partition. The first shift, in the columns
' ending in 1, is checked first; when the activo2 flag is "True", the second shift in the columns
' ending in 2 gives the final answer. Both shifts share the Hora_Desde and Hora_Hasta variables.
' Times are turned into HH:mm:ss strings and converted back to Date, which Option Strict Off
' allows implicitly, so only the time of day is compared. Every path that does not return True
' ends with False, including a missing row, inactive flags and logged errors.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Module Module2_3
    ''' <summary>
    ''' Returns True only from a Return inside a shift block, and the Finally below closes the
    ''' record set on those paths. Every other path reaches the end with res False. Both arguments
    ''' go into the query text with single quotes doubled, so a value such as O'Neil still matches
    ''' literally.
    ''' </summary>
    Private Function pasada_cierre(ByVal cuenta_m3 As String, ByVal num_part_m3 As String) As Boolean

        ' Opened inside the outer Try. It is closed at the normal end, by the outer Catch, or by
        ' the Finally after an early Return, whichever comes first.
        Dim rshorario As Recordset
        rshorario = New Recordset

        ' Holds 1 for Monday through 7 for Sunday. Each shift section has one Try block per value,
        ' and only the block whose number equals num_dia does any work.
        Dim num_dia As Integer
        ' Both start as the default Date, 00:00:00 on 1/1/0001, and change only when a field
        ' passes its null and midnight checks. Because they are shared, a second-shift block whose
        ' fields are unset compares with the values the first-shift block left behind.
        Dim Hora_Desde As Date
        Dim Hora_Hasta As Date
        ' Stays False unless a branch returns True. The outer Catch does not change it, so a
        ' failure anywhere yields False.
        Dim res As Boolean
        Dim fecha_actual As Date

        res = False
        Try

            ' Using vbMonday as the first day makes Monday 1 and Sunday 7, which matches the lun,
            ' mar, mie, jue, vie, sab and dom column prefixes used in blocks 1 to 7.
            num_dia = Weekday(Now, vbMonday)
            Dim fecha As Date = Now
            ' Converting to UTC and back to local gives the same local clock time again. Only the
            ' formatted time of that value is kept.
            fecha = fecha.ToUniversalTime()
            ' Format yields a string such as "14:05:09". Assigning it to a Date turns it back into
            ' a Date with the default date part, so it compares directly with the schedule times,
            ' which are converted the same way.
            fecha_actual = Format(fecha.ToLocalTime(), "HH:mm:ss")


            ' The cursor is read-only, and only the current first row is ever read. If several
            ' rows match the account and partition, the others are ignored.
            rshorario.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m3, "'", "''") & "' and num_part = '" & Replace(num_part_m3, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' With no matching row, both shift sections are skipped and the function ends with
            ' False.
            If Not rshorario.EOF Then
                ' A null activo1 skips the first shift entirely, but the activo2 check further
                ' down still runs for the same row.
                If Not IsDBNull(rshorario.Fields("activo1").Value) Then
                    ' Only the exact text "True" enables the shift. A Boolean field's ToString
                    ' gives that text, while values such as "1" or "true" would not match.
                    If rshorario.Fields("activo1").Value.ToString = "True" Then

                        ' Each weekday has its own Try. A parse failure in today's block is
                        ' logged, then control passes through the remaining blocks, which do
                        ' nothing, and on to the second-shift section.
                        Try
                            ' Monday, using the lun_ci1, ret_sal_lun and lun_ap1 fields.
                            If num_dia = 1 Then
                                ' AndAlso keeps a null field away from DateTime.Parse, and
                                ' Hora_Desde keeps its previous value. A stored 00:00:00 counts
                                ' as unset and also leaves Hora_Desde unchanged.
                                If Not IsDBNull(rshorario.Fields("lun_ci1").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The start of the window is the stored lun_ci1 time, reduced
                                    ' to HH:mm:ss.
                                    Hora_Desde = Format(DateTime.Parse(rshorario.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                    ' The null test uses And, so both sides are evaluated.
                                    ' DBNull's ToString is an empty string, so a null value fails
                                    ' the second test too. The AndAlso then keeps empty text away
                                    ' from DateTime.Parse, and a 00:00:00 value leaves the start
                                    ' unchanged.
                                    If Not IsDBNull(rshorario.Fields("ret_sal_lun").Value) And rshorario.Fields("ret_sal_lun").Value.ToString <> "" AndAlso Format(DateTime.Parse(rshorario.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' Hora_Desde is replaced by whatever time SumarHoras
                                        ' returns for lun_ci1 and ret_sal_lun. If its result
                                        ' cannot be parsed, the exception goes to this day's
                                        ' Catch.
                                        Hora_Desde = Format(DateTime.Parse(SumarHoras(rshorario.Fields("lun_ci1").Value.ToString, rshorario.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                ' The end of the window comes from lun_ap1. A null or 00:00:00
                                ' value leaves Hora_Hasta at its default of midnight, so the range
                                ' test below is skipped.
                                If Not IsDBNull(rshorario.Fields("lun_ap1").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Hasta = Format(DateTime.Parse(rshorario.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' The two-sided test applies only when the end is later than the
                                ' start. An overnight window such as 22:00 to 06:00, or one with
                                ' no end, is judged by the start test further down alone.
                                If Hora_Hasta > Hora_Desde Then
                                    ' Every time of day, 23:59:59 included, is at or before
                                    ' this. The bound therefore holds for the whole day.
                                    Dim Hora_181 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' With start 08:00 and end 17:00, a time of 18:30 fails the
                                    ' first test and 07:15 fails the second. A time of 12:00
                                    ' passes both and goes on to the start test.
                                    If fecha_actual <= Hora_181 And Hora_Hasta < fecha_actual Then
                                        ' Exit Try leaves only this day's Try, so this False is
                                        ' not final. Control continues into the second-shift
                                        ' section, and if activo2 is not "True" the function ends
                                        ' with False.
                                        res = False
                                        Exit Try
                                    ElseIf fecha_actual <= Hora_181 And Hora_Desde > fecha_actual Then
                                        res = False
                                        Exit Try
                                    End If
                                End If

                                ' For an overnight window from 22:00 to 06:00, a time of 23:30
                                ' gives True, but 03:00 gives False because the start is later
                                ' than the time. If no start is stored, the start stays at
                                ' midnight and this test never fails.
                                If (Hora_Desde > fecha_actual) Then
                                    res = False
                                    Exit Try
                                Else
                                    ' When the second shift is active, Exit Try hands the decision
                                    ' to the second-shift section. Hora_Desde and Hora_Hasta still
                                    ' hold this shift's values at that point.
                                    If Not IsDBNull(rshorario.Fields("activo2").Value) AndAlso rshorario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    res = True
                                    ' This returns immediately with True when the second shift is not
                                    ' active; with it active, the second shift gives the answer. The
                                    ' Finally closes the record set.
                                    Return res
                                End If

                            End If

                        Catch ex As Exception
                            ' Resets the Visual Basic Err object before logging, so the caught
                            ' error does not stay in it.
                            Err.Clear()
                            ' The log context names the shift and the day, so a bad value can be
                            ' traced to the right columns.
                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - Pasada Cierre - Activo 1 -  Dia 1 -  Cuenta - " & cuenta_m3 & " num_part - " & num_part_m3)
                        End Try

                        Try

                            ' Tuesday, using the mar_ci1, ret_sal_mar and mar_ap1 fields. The
                            ' window is decided the same way as for Monday.
                            If num_dia = 2 Then
                                ' A null field behaves as described for Monday: Hora_Desde keeps
                                ' its prior value.
                                If Not IsDBNull(rshorario.Fields("mar_ci1").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Desde = Format(DateTime.Parse(rshorario.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                    ' Here the null and empty test and the midnight test on
                                    ' ret_sal_mar are split into two nested Ifs. The outcome is
                                    ' the same as the single combined condition used for the other
                                    ' days.
                                    If Not IsDBNull(rshorario.Fields("ret_sal_mar").Value) And rshorario.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        Format(DateTime.Parse(rshorario.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss")
                                        If Format(DateTime.Parse(rshorario.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            Hora_Desde = Format(DateTime.Parse(SumarHoras(rshorario.Fields("mar_ci1").Value.ToString, rshorario.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                ' If mar_ap1 is null or midnight, Hora_Hasta keeps its midnight
                                ' default and only the start test applies.
                                If Not IsDBNull(rshorario.Fields("mar_ap1").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Hasta = Format(DateTime.Parse(rshorario.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example: with mar_ci1 at 09:00 and mar_ap1 at 13:00, a time of
                                ' 13:00:01 is after the end and is rejected here.
                                If Hora_Hasta > Hora_Desde Then
                                    Dim Hora_181 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    If fecha_actual <= Hora_181 And Hora_Hasta < fecha_actual Then
                                        res = False
                                        Exit Try
                                    ElseIf fecha_actual <= Hora_181 And Hora_Desde > fecha_actual Then
                                        res = False
                                        Exit Try
                                    End If
                                End If

                                ' Reached either with the range check passed or with no usable
                                ' end. Only a start later than the current time rejects the time.
                                If Hora_Desde > fecha_actual Then
                                    res = False
                                    Exit Try
                                Else
                                    ' The second shift overrides this result when it is active, so
                                    ' True is returned here only when activo2 is null or not
                                    ' "True".
                                    If Not IsDBNull(rshorario.Fields("activo2").Value) AndAlso rshorario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    res = True
                                    Return res
                                End If

                            End If
                        Catch ex As Exception
                            ' Failures here, such as an unparsable mar_ci1, are logged, and the
                            ' check continues with the second shift.
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - Pasada Cierre - Activo 1 -  Dia 2 -  Cuenta - " & cuenta_m3 & " num_part - " & num_part_m3)
                        End Try

                        Try

                            ' Wednesday, using the mie_ci1, ret_sal_mie and mie_ap1 fields. The
                            ' logic is the same as for Monday.
                            If num_dia = 3 Then
                                If Not IsDBNull(rshorario.Fields("mie_ci1").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Desde = Format(DateTime.Parse(rshorario.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                    ' A ret_sal_mie value of 00:00:00 counts as unset, and the
                                    ' start stays at mie_ci1.
                                    If Not IsDBNull(rshorario.Fields("ret_sal_mie").Value) And rshorario.Fields("ret_sal_mie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rshorario.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        Hora_Desde = Format(DateTime.Parse(SumarHoras(rshorario.Fields("mie_ci1").Value.ToString, rshorario.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                ' The end bound is read the same way as the start, reduced to
                                ' HH:mm:ss so that both compare on time only.
                                If Not IsDBNull(rshorario.Fields("mie_ap1").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Hasta = Format(DateTime.Parse(rshorario.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If Hora_Hasta > Hora_Desde Then
                                    Dim Hora_181 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' The comparison against Hora_181 is always true, so only the
                                    ' end and start tests decide the rejection.
                                    If fecha_actual <= Hora_181 And Hora_Hasta < fecha_actual Then
                                        res = False
                                        Exit Try
                                    ElseIf fecha_actual <= Hora_181 And Hora_Desde > fecha_actual Then
                                        res = False
                                        Exit Try
                                    End If
                                End If

                                ' Example with no end stored: a mie_ci1 of 14:00 accepts any time
                                ' from 14:00:00 to 23:59:59 and rejects earlier times.
                                If Hora_Desde > fecha_actual Then
                                    res = False
                                    Exit Try
                                Else
                                    ' An active second shift sends control onward instead of
                                    ' returning True.
                                    If Not IsDBNull(rshorario.Fields("activo2").Value) AndAlso rshorario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    res = True
                                    Return res
                                End If

                            End If
                        Catch ex As Exception
                            Err.Clear()

                            ' The context text here has a different layout from Monday's and
                            ' Tuesday's but carries the same shift, day, account and partition.
                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 1 - dia 3 - " & cuenta_m3 & " num_part: " & num_part_m3)


                        End Try

                        Try

                            ' Thursday, using the jue_ci1, ret_sal_jue and jue_ap1 fields. The
                            ' logic is the same as for Monday.
                            If num_dia = 4 Then
                                If Not IsDBNull(rshorario.Fields("jue_ci1").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Desde = Format(DateTime.Parse(rshorario.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rshorario.Fields("ret_sal_jue").Value) And rshorario.Fields("ret_sal_jue").Value.ToString <> "" AndAlso Format(DateTime.Parse(rshorario.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        Hora_Desde = Format(DateTime.Parse(SumarHoras(rshorario.Fields("jue_ci1").Value.ToString, rshorario.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(rshorario.Fields("jue_ap1").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The value is set only here. If jue_ap1 is unset, the earlier
                                    ' default or carried value remains.
                                    Hora_Hasta = Format(DateTime.Parse(rshorario.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If Hora_Hasta > Hora_Desde Then
                                    Dim Hora_181 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' Example: with a window from 07:30 to 15:30, a time of
                                    ' 15:30:00 is not rejected because the comparison is strict;
                                    ' 15:30:01 is.
                                    If fecha_actual <= Hora_181 And Hora_Hasta < fecha_actual Then
                                        res = False
                                        Exit Try
                                    ElseIf fecha_actual <= Hora_181 And Hora_Desde > fecha_actual Then
                                        res = False
                                        Exit Try
                                    End If
                                End If

                                ' A time exactly equal to the start, such as 07:30:00 for a 07:30
                                ' start, passes because the test is strict.
                                If Hora_Desde > fecha_actual Then
                                    res = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rshorario.Fields("activo2").Value) AndAlso rshorario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    res = True
                                    Return res
                                End If

                            End If
                        Catch ex As Exception
                            ' Resets Err. The function still goes on to the second-shift check for
                            ' Thursday.
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 1 - dia 4 - " & cuenta_m3 & " num_part: " & num_part_m3)


                        End Try

                        Try

                            ' Friday, using the vie_ci1, ret_sal_vie and vie_ap1 fields. The logic
                            ' is the same as for Monday.
                            If num_dia = 5 Then
                                If Not IsDBNull(rshorario.Fields("vie_ci1").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Desde = Format(DateTime.Parse(rshorario.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                    ' Only a non-null, non-empty ret_sal_vie that is not midnight
                                    ' replaces the start with SumarHoras' result.
                                    If Not IsDBNull(rshorario.Fields("ret_sal_vie").Value) And rshorario.Fields("ret_sal_vie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rshorario.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        Hora_Desde = Format(DateTime.Parse(SumarHoras(rshorario.Fields("vie_ci1").Value.ToString, rshorario.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(rshorario.Fields("vie_ap1").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Hasta = Format(DateTime.Parse(rshorario.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' If vie_ap1 equals the start, neither bound test runs, and the
                                ' start test alone decides.
                                If Hora_Hasta > Hora_Desde Then
                                    Dim Hora_181 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    If fecha_actual <= Hora_181 And Hora_Hasta < fecha_actual Then
                                        res = False
                                        Exit Try
                                    ElseIf fecha_actual <= Hora_181 And Hora_Desde > fecha_actual Then
                                        res = False
                                        Exit Try
                                    End If
                                End If

                                ' A start later than the current time always gives False here,
                                ' whatever the end is.
                                If Hora_Desde > fecha_actual Then
                                    res = False
                                    Exit Try
                                Else
                                    ' activo2 is read again from the same row. The row does not
                                    ' move between the first and second shift sections.
                                    If Not IsDBNull(rshorario.Fields("activo2").Value) AndAlso rshorario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    res = True
                                    Return res
                                End If

                            End If

                        Catch ex As Exception
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 1 - dia 5 - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try

                        Try

                            ' Saturday, using the sab_ci1, ret_sal_sab and sab_ap1 fields. The
                            ' logic is the same as for Monday.
                            If num_dia = 6 Then
                                If Not IsDBNull(rshorario.Fields("sab_ci1").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Desde = Format(DateTime.Parse(rshorario.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rshorario.Fields("ret_sal_sab").Value) And rshorario.Fields("ret_sal_sab").Value.ToString <> "" AndAlso Format(DateTime.Parse(rshorario.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        Hora_Desde = Format(DateTime.Parse(SumarHoras(rshorario.Fields("sab_ci1").Value.ToString, rshorario.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(rshorario.Fields("sab_ap1").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Null or midnight leaves the end at its default, which
                                    ' switches off the two-sided check for Saturday.
                                    Hora_Hasta = Format(DateTime.Parse(rshorario.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If Hora_Hasta > Hora_Desde Then
                                    Dim Hora_181 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' Example: with sab_ci1 at 10:00 and sab_ap1 at 14:00, a time
                                    ' of 09:59 is rejected by the second test and 14:01 by the
                                    ' first.
                                    If fecha_actual <= Hora_181 And Hora_Hasta < fecha_actual Then
                                        res = False
                                        Exit Try
                                    ElseIf fecha_actual <= Hora_181 And Hora_Desde > fecha_actual Then
                                        res = False
                                        Exit Try
                                    End If
                                End If

                                ' Reaching this line after the range check passed means the time
                                ' is within the window, so only activo2 can stop a True.
                                If Hora_Desde > fecha_actual Then
                                    res = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rshorario.Fields("activo2").Value) AndAlso rshorario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    res = True
                                    Return res
                                End If

                            End If
                        Catch ex As Exception
                            ' Resets Err before logging a Saturday failure. Control continues into
                            ' the second-shift section.
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 1 - dia 6 - " & cuenta_m3 & " num_part: " & num_part_m3)

                        End Try

                        Try

                            ' Sunday, using the dom_ci1, ret_sal_dom and dom_ap1 fields. This is
                            ' the last first-shift block, since num_dia never exceeds 7.
                            If num_dia = 7 Then
                                If Not IsDBNull(rshorario.Fields("dom_ci1").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Desde = Format(DateTime.Parse(rshorario.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                    ' The same ret_sal rules as the other days apply, using the
                                    ' Sunday column.
                                    If Not IsDBNull(rshorario.Fields("ret_sal_dom").Value) And rshorario.Fields("ret_sal_dom").Value.ToString <> "" AndAlso Format(DateTime.Parse(rshorario.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        Hora_Desde = Format(DateTime.Parse(SumarHoras(rshorario.Fields("dom_ci1").Value.ToString, rshorario.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(rshorario.Fields("dom_ap1").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Hasta = Format(DateTime.Parse(rshorario.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If Hora_Hasta > Hora_Desde Then
                                    Dim Hora_181 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' Exit Try here leads straight to the second-shift section,
                                    ' because this is the last day block.
                                    If fecha_actual <= Hora_181 And Hora_Hasta < fecha_actual Then
                                        res = False
                                        Exit Try
                                    ElseIf fecha_actual <= Hora_181 And Hora_Desde > fecha_actual Then
                                        res = False
                                        Exit Try
                                    End If
                                End If

                                ' If no dom_ci1 is stored, the start stays at midnight and never
                                ' exceeds the current time, so the result is True unless activo2
                                ' is active.
                                If Hora_Desde > fecha_actual Then
                                    res = False
                                    Exit Try
                                Else
                                    If Not IsDBNull(rshorario.Fields("activo2").Value) AndAlso rshorario.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    res = True
                                    Return res
                                End If

                            End If

                        Catch ex As Exception
                            ' Resets Err. A Sunday first-shift failure is logged before the
                            ' second-shift check.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 1 - dia 7 - " & cuenta_m3 & " num_part: " & num_part_m3)

                        End Try
                    End If
                End If

                ' Reached when the first shift is inactive or null, was rejected, deferred with
                ' Exit Try, or failed. The second shift's answer for today's day is returned
                ' directly from its block.
                If Not IsDBNull(rshorario.Fields("activo2").Value) Then
                    If rshorario.Fields("activo2").Value.ToString = "True" Then
                        ' Unlike the first shift, every outcome in these blocks returns at once.
                        ' Only an exception lets control reach the end of the function.
                        Try

                            ' Monday's second shift, using lun_ci2 and lun_ap2. It shares
                            ' ret_sal_lun with the first shift.
                            If num_dia = 1 Then
                                ' If lun_ci2 is null or midnight, Hora_Desde keeps the value from
                                ' the first shift. With lun_ci1 at 08:00, that start still applies
                                ' here.
                                If Not IsDBNull(rshorario.Fields("lun_ci2").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Desde = Format(DateTime.Parse(rshorario.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                    ' ret_sal_lun is the same offset used for the first shift, now
                                    ' applied to lun_ci2.
                                    If Not IsDBNull(rshorario.Fields("ret_sal_lun").Value) And rshorario.Fields("ret_sal_lun").Value.ToString <> "" AndAlso Format(DateTime.Parse(rshorario.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        Hora_Desde = Format(DateTime.Parse(SumarHoras(rshorario.Fields("lun_ci2").Value.ToString, rshorario.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                ' If lun_ap2 is unset, Hora_Hasta keeps the first shift's end or
                                ' its midnight default.
                                If Not IsDBNull(rshorario.Fields("lun_ap2").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Hasta = Format(DateTime.Parse(rshorario.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If Hora_Hasta > Hora_Desde Then
                                    Dim Hora_181 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' Example: with a second shift from 15:00 to 20:00, a time of
                                    ' 21:00 returns False here and 14:00 returns False on the next
                                    ' test.
                                    If fecha_actual <= Hora_181 And Hora_Hasta < fecha_actual Then
                                        res = False
                                        Return res
                                    ElseIf fecha_actual <= Hora_181 And Hora_Desde > fecha_actual Then
                                        res = False
                                        Return res
                                    End If
                                End If

                                ' No later check can change this result. The Finally closes the
                                ' record set on both returns.
                                If Hora_Desde > fecha_actual Then
                                    res = False
                                    Return res
                                Else
                                    res = True
                                    Return res
                                End If

                            End If

                        Catch ex As Exception
                            ' After a caught failure, the remaining blocks do nothing and the
                            ' function ends with False.
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 2 - dia 1 - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try

                        Try

                            ' Tuesday's second shift, using mar_ci2 and mar_ap2, with the shared
                            ' ret_sal_mar offset.
                            If num_dia = 2 Then

                                ' Here the ret_sal_mar check is a single combined condition,
                                ' unlike the split form used in Tuesday's first shift.
                                If Not IsDBNull(rshorario.Fields("mar_ci2").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Desde = Format(DateTime.Parse(rshorario.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rshorario.Fields("ret_sal_mar").Value) And rshorario.Fields("ret_sal_mar").Value.ToString <> "" AndAlso Format(DateTime.Parse(rshorario.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        Hora_Desde = Format(DateTime.Parse(SumarHoras(rshorario.Fields("mar_ci2").Value.ToString, rshorario.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(rshorario.Fields("mar_ap2").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Hasta = Format(DateTime.Parse(rshorario.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                ' The same end-after-start rule applies. An overnight second shift
                                ' is judged by its start alone.
                                If Hora_Hasta > Hora_Desde Then
                                    Dim Hora_181 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    If fecha_actual <= Hora_181 And Hora_Hasta < fecha_actual Then
                                        res = False
                                        Return res
                                    ElseIf fecha_actual <= Hora_181 And Hora_Desde > fecha_actual Then
                                        res = False
                                        Return res
                                    End If
                                End If

                                ' Example: with mar_ci2 at 16:00 and no end stored, 16:00:00
                                ' returns True and 15:59:59 returns False.
                                If Hora_Desde > fecha_actual Then
                                    res = False
                                    Return res
                                Else
                                    res = True
                                    Return res
                                End If

                            End If
                        Catch ex As Exception
                            ' Resets Err. The function continues and ends with False.
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 2 - dia 2 - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try

                        Try
                            ' Wednesday's second shift, using mie_ci2 and mie_ap2, with the shared
                            ' ret_sal_mie offset.
                            If num_dia = 3 Then
                                If Not IsDBNull(rshorario.Fields("mie_ci2").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Desde = Format(DateTime.Parse(rshorario.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rshorario.Fields("ret_sal_mie").Value) And rshorario.Fields("ret_sal_mie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rshorario.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        Hora_Desde = Format(DateTime.Parse(SumarHoras(rshorario.Fields("mie_ci2").Value.ToString, rshorario.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                ' An unset mie_ap2 keeps whatever end the first shift set, so the
                                ' first shift's end can bound this window.
                                If Not IsDBNull(rshorario.Fields("mie_ap2").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Hasta = Format(DateTime.Parse(rshorario.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If Hora_Hasta > Hora_Desde Then
                                    Dim Hora_181 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' A True result needs the time to be no later than the end and
                                    ' no earlier than the start.
                                    If fecha_actual <= Hora_181 And Hora_Hasta < fecha_actual Then
                                        res = False
                                        Return res
                                    ElseIf fecha_actual <= Hora_181 And Hora_Desde > fecha_actual Then
                                        res = False
                                        Return res
                                    End If
                                End If

                                ' Returns True or False at once, so the first-shift result never
                                ' mixes with this one.
                                If Hora_Desde > fecha_actual Then
                                    res = False
                                    Return res
                                Else
                                    res = True
                                    Return res
                                End If

                            End If
                        Catch ex As Exception
                            ' Resets Err. The Wednesday second-shift failure is logged and the
                            ' result is False.
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 2 - dia 3 - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try

                        Try
                            ' Thursday's second shift, using jue_ci2 and jue_ap2, with the shared
                            ' ret_sal_jue offset.
                            If num_dia = 4 Then
                                If Not IsDBNull(rshorario.Fields("jue_ci2").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Desde = Format(DateTime.Parse(rshorario.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                    ' Parsing runs only after the null and empty checks, so only
                                    ' text that is present can throw into the Catch below.
                                    If Not IsDBNull(rshorario.Fields("ret_sal_jue").Value) And rshorario.Fields("ret_sal_jue").Value.ToString <> "" AndAlso Format(DateTime.Parse(rshorario.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        Hora_Desde = Format(DateTime.Parse(SumarHoras(rshorario.Fields("jue_ci2").Value.ToString, rshorario.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(rshorario.Fields("jue_ap2").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Hasta = Format(DateTime.Parse(rshorario.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If Hora_Hasta > Hora_Desde Then
                                    Dim Hora_181 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' Example: with a second shift from 18:00 to 23:00, a time of
                                    ' 23:00:00 returns True and 23:00:01 returns False.
                                    If fecha_actual <= Hora_181 And Hora_Hasta < fecha_actual Then
                                        res = False
                                        Return res
                                    ElseIf fecha_actual <= Hora_181 And Hora_Desde > fecha_actual Then
                                        res = False
                                        Return res
                                    End If
                                End If

                                ' Reached when there is no usable end or the range passed. Only a
                                ' later start gives False.
                                If Hora_Desde > fecha_actual Then
                                    res = False
                                    Return res
                                Else
                                    res = True
                                    Return res
                                End If

                            End If
                        Catch ex As Exception
                            ' Resets Err before logging. No result is returned from this block
                            ' after a failure.
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 2 - dia 4 - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try

                        Try
                            ' Friday's second shift, using vie_ci2 and vie_ap2, with the shared
                            ' ret_sal_vie offset.
                            If num_dia = 5 Then
                                If Not IsDBNull(rshorario.Fields("vie_ci2").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Desde = Format(DateTime.Parse(rshorario.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rshorario.Fields("ret_sal_vie").Value) And rshorario.Fields("ret_sal_vie").Value.ToString <> "" AndAlso Format(DateTime.Parse(rshorario.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        Hora_Desde = Format(DateTime.Parse(SumarHoras(rshorario.Fields("vie_ci2").Value.ToString, rshorario.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                ' The same null and midnight rules as the start field decide
                                ' whether the end is set.
                                If Not IsDBNull(rshorario.Fields("vie_ap2").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Hasta = Format(DateTime.Parse(rshorario.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If Hora_Hasta > Hora_Desde Then
                                    Dim Hora_181 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' Bounds are compared as times on the default date, so a shift
                                    ' cannot extend past 23:59:59 through this test.
                                    If fecha_actual <= Hora_181 And Hora_Hasta < fecha_actual Then
                                        res = False
                                        Return res
                                    ElseIf fecha_actual <= Hora_181 And Hora_Desde > fecha_actual Then
                                        res = False
                                        Return res
                                    End If
                                End If

                                ' Returns at once. The Finally closes the record set before the
                                ' caller sees the value.
                                If Hora_Desde > fecha_actual Then
                                    res = False
                                    Return res
                                Else
                                    res = True
                                    Return res
                                End If

                            End If
                        Catch ex As Exception
                            ' Resets Err. A Friday second-shift failure ends with False after
                            ' logging.
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 2 - dia 5 - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try

                        Try
                            ' Saturday's second shift, using sab_ci2 and sab_ap2, with the shared
                            ' ret_sal_sab offset.
                            If num_dia = 6 Then
                                If Not IsDBNull(rshorario.Fields("sab_ci2").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Desde = Format(DateTime.Parse(rshorario.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rshorario.Fields("ret_sal_sab").Value) And rshorario.Fields("ret_sal_sab").Value.ToString <> "" AndAlso Format(DateTime.Parse(rshorario.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        Hora_Desde = Format(DateTime.Parse(SumarHoras(rshorario.Fields("sab_ci2").Value.ToString, rshorario.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                ' If both sab_ci2 and sab_ap2 are unset, the first shift's
                                ' Saturday times decide the answer.
                                If Not IsDBNull(rshorario.Fields("sab_ap2").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Hasta = Format(DateTime.Parse(rshorario.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If Hora_Hasta > Hora_Desde Then
                                    Dim Hora_181 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' Example: with a second shift from 12:00 to 12:30, a time of
                                    ' 12:45 is rejected by the first test.
                                    If fecha_actual <= Hora_181 And Hora_Hasta < fecha_actual Then
                                        res = False
                                        Return res
                                    ElseIf fecha_actual <= Hora_181 And Hora_Desde > fecha_actual Then
                                        res = False
                                        Return res
                                    End If
                                End If

                                ' A time equal to the start returns True, since the test is
                                ' strict.
                                If Hora_Desde > fecha_actual Then
                                    res = False
                                    Return res
                                Else
                                    res = True
                                    Return res
                                End If

                            End If
                        Catch ex As Exception
                            ' Resets Err before logging a Saturday failure, and the function ends
                            ' with False.
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 2 - dia 6 - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try

                        Try
                            ' Sunday's second shift, using dom_ci2 and dom_ap2, with the shared
                            ' ret_sal_dom offset.
                            If num_dia = 7 Then
                                If Not IsDBNull(rshorario.Fields("dom_ci2").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Desde = Format(DateTime.Parse(rshorario.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rshorario.Fields("ret_sal_dom").Value) And rshorario.Fields("ret_sal_dom").Value.ToString <> "" AndAlso Format(DateTime.Parse(rshorario.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                        Hora_Desde = Format(DateTime.Parse(SumarHoras(rshorario.Fields("dom_ci2").Value.ToString, rshorario.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                ' If dom_ap2 is unset, the first shift's Sunday end, or midnight,
                                ' stays in Hora_Hasta.
                                If Not IsDBNull(rshorario.Fields("dom_ap2").Value) AndAlso Format(DateTime.Parse(rshorario.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    Hora_Hasta = Format(DateTime.Parse(rshorario.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If Hora_Hasta > Hora_Desde Then
                                    Dim Hora_181 As Date = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")

                                    ' Both rejections return False immediately, without checking
                                    ' any other day.
                                    If fecha_actual <= Hora_181 And Hora_Hasta < fecha_actual Then
                                        res = False
                                        Return res
                                    ElseIf fecha_actual <= Hora_181 And Hora_Desde > fecha_actual Then
                                        res = False
                                        Return res
                                    End If
                                End If

                                ' This is the last decision point. Any time not rejected above and
                                ' not before the start returns True.
                                If Hora_Desde > fecha_actual Then
                                    res = False
                                    Return res
                                Else
                                    res = True
                                    Return res
                                End If

                            End If
                        Catch ex As Exception
                            ' Resets Err. With no further blocks left, execution goes to the final
                            ' close and returns False.
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre - activo 2 - dia 7     - " & cuenta_m3 & " num_part: " & num_part_m3)
                        End Try
                    End If
                End If
            End If
            ' Reached only when no block returned: no row, no active shift, a first shift rejected
            ' or failed with activo2 off, or a failure in a second-shift block.
            rshorario.Close()
            ' Makes the False result explicit for every path that arrives here.
            res = False

        Catch ex As Exception
            ' Catches failures outside the per-day Try blocks, such as the query failing to open
            ' or an activo field that cannot be read.
            Err.Clear()
            If Not rshorario Is Nothing Then
                ' A State above adStateClosed means the record set is still open or busy, so it is
                ' closed here before being released.
                If rshorario.State > ObjectStateEnum.adStateClosed Then
                    ' The filter is reset before closing.
                    rshorario.Filter = ("")
                    rshorario.Close()
                End If
                ' Setting the variable to Nothing makes the Finally below skip its own close.
                rshorario = Nothing
            End If

            ' The failure is logged twice: once with the account and partition, and once with only
            ' the method name.
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - Pasada Cierre -  -  Cuenta - " & cuenta_m3 & " num_part - " & num_part_m3)
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_cierre")
        Finally
            ' Runs after every Return in the shift blocks and after the normal path. It closes the
            ' record set only if it is still open, so the earlier close at the end of the main
            ' path is not repeated.
            If Not rshorario Is Nothing AndAlso rshorario.State > ObjectStateEnum.adStateClosed Then rshorario.Close()
        End Try

        ' Always False here: every path that sets res to True returns before this point.
        Return (res)

    End Function


End Module
