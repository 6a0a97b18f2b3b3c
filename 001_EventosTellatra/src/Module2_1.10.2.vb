' Decides, for one account and partition, whether the current local time falls inside the time
' window set for today in the horario table. One parameterized query fetches the row, and the
' Monday-based weekday number picks which day's columns are read. For each active shift, the start
' is the ci column, replaced by the SumarHoras result when that day's ret_sal delay is set, and
' the end is the ap column. Both are compared with the current time of day, shift 1 first and then
' shift 2, and whenever shift 2 is active its block for today decides the answer. Errors are
' logged through errors_log and become False, and a Finally closes the recordset on every exit.
Imports ADODB
''' <summary>
''' The module holds a single Private function, so pasada_cierre can be called only from code inside
''' Module2_1. The dbs connection, SumarHoras and errors_log that it uses are declared outside this
''' module.
''' </summary>
Module Module2_1


    ''' <summary>
    ''' Returns True only when the first horario row for this account and partition has an active
    ''' shift whose window for today contains the current local time. Shift 1 is tried before shift
    ''' 2. A missing row, inactive shifts, or any error all give False.
    ''' </summary>
    Private Function pasada_cierre(ByVal cuenta_m1 As String, ByVal num_part_m1 As String) As Boolean

        ' The recordset is declared outside the Try so the outer Catch can still close it.
        Dim arec_h1 As New ADODB.Recordset

        ' False is the answer for every path that does not explicitly reach a True.
        pasada_cierre = False
        ' The outer Try wraps the query and both shift sections. Each day block also has its own
        ' Try, so only failures outside the day blocks reach the outer Catch, such as opening the
        ' recordset or reading activo1 and activo2.
        Try
            ' HIni and HFin are declared once for the whole method, outside both shift sections. A
            ' value written while shift 1 is evaluated is therefore still in them when shift 2
            ' starts.
            Dim d_week As Integer
            Dim HIni As Date
            ' HFin, like HIni, starts at the Date default of midnight. The comparisons below fall
            ' back on that default whenever today's ap column is unset.
            Dim HFin As Date
            ' hora, HIni and HFin hold only a time of day. A window whose end is earlier than its
            ' start is therefore not treated as one range, and the checks below then use only the
            ' start-time test.
            Dim hora As Date
            ' The numbering is Monday-based, with 1 for Monday through 7 for Sunday. This matches
            ' the lun, mar, mie, jue, vie, sab and dom blocks in that order, so each shift runs at
            ' most one day block.
            d_week = Weekday(Now, FirstDayOfWeek.Monday)
            Dim today As Date = Now
            today = today.ToUniversalTime()
            ' hora is the local time of day, because the round trip through UTC gives back local
            ' time. Formatting to HH:mm:ss and converting back keeps only the time. This puts
            ' hora, HIni and HFin on the same base date, so every comparison below is purely by
            ' time of day.
            hora = CDate(Format(today.ToLocalTime(), "HH:mm:ss"))
            ' A new Command is built on every call. The account and partition are bound as
            ' parameters, so their text never becomes part of the SQL statement.
            Dim cmd_h1 As New ADODB.Command
            ' dbs is not declared in this module. If the command cannot run on it, Open throws and
            ' the outer Catch logs the pair and returns False.
            cmd_h1.ActiveConnection = dbs
            ' The ? placeholders are positional, so the Append calls below must stay in the order
            ' cuenta_mst, then num_part.
            cmd_h1.CommandText = "select * from horario where cuenta_mst = ? and num_part = ?"
            ' The parameter size is at least 1 because Len of Nothing or of an empty string is 0.
            ' A Nothing argument is sent as an empty string.
            cmd_h1.Parameters.Append(cmd_h1.CreateParameter("cuenta_mst", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta_m1)), If(cuenta_m1, "")))
            ' Example: a num_part_m1 of "12" gives an adVarChar parameter of size 2 carrying "12".
            ' Nothing gives size 1 carrying an empty string, so the query then looks for an empty
            ' num_part instead of failing.
            cmd_h1.Parameters.Append(cmd_h1.CreateParameter("num_part", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(num_part_m1)), If(num_part_m1, "")))
            ' The recordset is opened read-only. Only its first row is read; any further rows for
            ' the same pair are ignored.
            arec_h1.Open(cmd_h1, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' With no matching row, both shift sections are skipped and control goes straight to
            ' the Close and the final False.
            If Not arec_h1.EOF Then
                'HORARIO1
                If Not IsDBNull(arec_h1.Fields("activo1").Value) Then
                    ' The flag is compared through its string form, so only a value whose ToString
                    ' is "True" enables shift 1. A null flag skips the whole shift.
                    If arec_h1.Fields("activo1").Value.ToString() = "True" Then
                        ' Each day check has its own Try, so a parse error in this day's columns
                        ' is logged and execution moves on. The later day blocks do nothing
                        ' because d_week differs, and control then reaches shift 2.
                        Try
                            If d_week = 1 Then
                                ' A lun_ci1 value of exactly midnight is treated as unset. The
                                ' comparison is between formatted strings, so only 00:00:00 counts
                                ' as unset. When the field is unset, HIni keeps whatever it
                                ' already held: the Date default of midnight or a value from an
                                ' earlier block.
                                If Not IsDBNull(arec_h1.Fields("lun_ci1").Value) AndAlso Format(Date.Parse(arec_h1.Fields("lun_ci1").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Assigning the HH:mm:ss string to a Date also keeps only the
                                    ' time, on the same base date as hora.
                                    HIni = Format(Date.Parse(arec_h1.Fields("lun_ci1").Value.ToString()), "HH:mm:ss")

                                    ' ret_sal_lun is the Monday delay. A null, empty or midnight
                                    ' value means no delay. The same field is read again for shift
                                    ' 2, so both shifts share one delay per day.
                                    If Not IsDBNull(arec_h1.Fields("ret_sal_lun").Value) And arec_h1.Fields("ret_sal_lun").Value.ToString() <> "" Then
                                        ' The delay check sits inside the branch where lun_ci1 is
                                        ' set. A delay is therefore never applied to a default or
                                        ' carried-over HIni.
                                        If Format(Date.Parse(arec_h1.Fields("ret_sal_lun").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' When a delay is set, HIni becomes the value
                                            ' SumarHoras returns for lun_ci1 and ret_sal_lun,
                                            ' reduced to time of day. If that value cannot be
                                            ' parsed as a date, the catch below logs it and Monday
                                            ' is skipped for shift 1.
                                            HIni = Format(Date.Parse(SumarHoras(arec_h1.Fields("lun_ci1").Value.ToString(), arec_h1.Fields("ret_sal_lun").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If

                                End If
                                ' If lun_ap1 is null or midnight, HFin keeps its earlier value, by
                                ' default midnight. With a set HIni, HFin > HIni is then False and
                                ' only the start-time test below applies, so the window runs from
                                ' HIni to the end of the day.
                                If Not IsDBNull(arec_h1.Fields("lun_ap1").Value) AndAlso Format(Date.Parse(arec_h1.Fields("lun_ap1").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HFin = Format(Date.Parse(arec_h1.Fields("lun_ap1").Value.ToString()), "HH:mm:ss")
                                End If
                                ' Example with HIni 08:00:00 and HFin 17:00:00: at 12:00:00
                                ' neither test fires and the block goes on toward True. At
                                ' 18:00:00, HFin < hora gives False, and at 07:00:00, HIni > hora
                                ' gives False. At exactly 17:00:00, HFin < hora is False, so the
                                ' end time itself still counts as inside.
                                If HFin > HIni Then
                                    ' aju is the last second of the day, on the same base date as
                                    ' hora.
                                    Dim aju As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")
                                    ' hora holds a whole-second time of day, so it is at most
                                    ' 23:59:59 and the hora <= aju half holds for every hora. The
                                    ' outcome therefore rests on HFin < hora. And evaluates both
                                    ' sides, and neither side can throw.
                                    If hora <= aju And HFin < hora Then
                                        pasada_cierre = False
                                        ' Exit Try leaves only this day's block. The remaining
                                        ' shift 1 blocks do not match d_week, so a False from
                                        ' shift 1 still lets shift 2 decide. Only a True from
                                        ' shift 1 ends the method, and only when shift 2 is
                                        ' not active.
                                        Exit Try
                                    End If
                                    ' Inside a same-day window, this catches a start that is still
                                    ' ahead of hora. For windows that skip this block, the HIni >
                                    ' hora test after it gives the same False.
                                    If hora <= aju And HIni > hora Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                ' Every window shape reaches this check: before HIni, the answer
                                ' is always False.
                                If HIni > hora Then
                                    pasada_cierre = False
                                    ' Exit Try here leaves pasada_cierre at False. Shift 2 still
                                    ' runs afterwards when activo2 is active; otherwise the method
                                    ' falls through to the final False.
                                    Exit Try
                                End If
                                ' True means hora is at or after HIni and, for a same-day window,
                                ' not after HFin. With shift 2 active, shift 2 gives the answer.
                                If Not IsDBNull(arec_h1.Fields("activo2").Value) AndAlso arec_h1.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                ' Exit Function still passes through the outer Finally, which
                                ' closes the recordset, so this early return does not leave it
                                ' open.
                                Exit Function
                            End If
                        Catch ex As Exception
                            ' Catching an exception in Visual Basic also fills the Err object.
                            ' Clearing it keeps this handled error from showing up in any later
                            ' Err check.
                            Err.Clear()
                            ' The log context names the shift and day so a failure can be traced
                            ' to a specific column set of the row.
                            errors_log(ex.Message(), "Servicio Eventos - Module2.1 - Pasada Cierre - Activo 1 -  Dia 1 -  Cuenta - " & cuenta_m1 & " num_part - " & num_part_m1)
                        End Try
                        Try
                            ' Tuesday through Sunday repeat the Monday block with their own column
                            ' prefixes, and shift 2 repeats all seven with ci2 and ap2. A change
                            ' to the window rules must be made in all fourteen blocks to keep the
                            ' shifts consistent.
                            If d_week = 2 Then
                                ' On Tuesday, HIni and HFin also start from the Date default,
                                ' because no other shift 1 day block writes them when d_week is 2.
                                If Not IsDBNull(arec_h1.Fields("mar_ci1").Value) AndAlso Format(Date.Parse(arec_h1.Fields("mar_ci1").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HIni = Format(Date.Parse(arec_h1.Fields("mar_ci1").Value.ToString()), "HH:mm:ss")

                                    ' And does not short-circuit, so ToString runs even for a null
                                    ' field. A DBNull value's ToString is an empty string, so the
                                    ' whole test is simply False and raises no error.
                                    If Not IsDBNull(arec_h1.Fields("ret_sal_mar").Value) And arec_h1.Fields("ret_sal_mar").Value.ToString() <> "" Then
                                        Dim aa = Format(Date.Parse(arec_h1.Fields("ret_sal_mar").Value.ToString()), "HH:mm:ss")
                                        If Format(Date.Parse(arec_h1.Fields("ret_sal_mar").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' SumarHoras gets the raw ToString text of both
                                            ' fields, not their HH:mm:ss forms. Its result must be
                                            ' text that Date.Parse accepts; otherwise this day's
                                            ' Catch runs and shift 1 is skipped for Tuesday.
                                            HIni = Format(Date.Parse(SumarHoras(arec_h1.Fields("mar_ci1").Value.ToString(), arec_h1.Fields("ret_sal_mar").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(arec_h1.Fields("mar_ap1").Value) AndAlso Format(Date.Parse(arec_h1.Fields("mar_ap1").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HFin = Format(Date.Parse(arec_h1.Fields("mar_ap1").Value.ToString()), "HH:mm:ss")
                                End If
                                ' Overnight example with mar_ci1 22:00:00 and mar_ap1 06:00:00:
                                ' HFin > HIni is False, so only HIni > hora decides. At 23:00:00
                                ' that test is False and the block goes on toward True. At
                                ' 03:00:00 it is True and the result is False.
                                If HFin > HIni Then
                                    Dim aju As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")
                                    If hora <= aju And HFin < hora Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                    If hora <= aju And HIni > hora Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If HIni > hora Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                If Not IsDBNull(arec_h1.Fields("activo2").Value) AndAlso arec_h1.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Days 1 and 2 use one log label layout, and days 3 to 7 use another,
                            ' with lowercase names and "num_part:" instead of "num_part -". A log
                            ' search on one layout will not find entries from every day.
                            errors_log(ex.Message(), "Servicio Eventos - Module2.1 - Pasada Cierre - Activo 1 -  Dia 2 -  Cuenta - " & cuenta_m1 & " num_part - " & num_part_m1)
                        End Try
                        Try
                            If d_week = 3 Then
                                ' Date.Parse reads the field's ToString text with the current
                                ' culture. A stored value whose text does not parse raises an
                                ' error here and sends Wednesday's shift 1 to its Catch.
                                If Not IsDBNull(arec_h1.Fields("mie_ci1").Value) AndAlso Format(Date.Parse(arec_h1.Fields("mie_ci1").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HIni = Format(Date.Parse(arec_h1.Fields("mie_ci1").Value.ToString()), "HH:mm:ss")

                                    If Not IsDBNull(arec_h1.Fields("ret_sal_mie").Value) And arec_h1.Fields("ret_sal_mie").Value.ToString() <> "" Then
                                        If Format(Date.Parse(arec_h1.Fields("ret_sal_mie").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            HIni = Format(Date.Parse(SumarHoras(arec_h1.Fields("mie_ci1").Value.ToString(), arec_h1.Fields("ret_sal_mie").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(arec_h1.Fields("mie_ap1").Value) AndAlso Format(Date.Parse(arec_h1.Fields("mie_ap1").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HFin = Format(Date.Parse(arec_h1.Fields("mie_ap1").Value.ToString()), "HH:mm:ss")
                                End If
                                ' When HFin equals HIni, for example both unset or both set to the
                                ' same time, this block is skipped and only the start-time test
                                ' below decides.
                                If HFin > HIni Then
                                    Dim aju As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")
                                    If hora <= aju And HFin < hora Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                    If hora <= aju And HIni > hora Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If HIni > hora Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                If Not IsDBNull(arec_h1.Fields("activo2").Value) AndAlso arec_h1.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.1 - pasada_cierre - activo 1 - dia 3 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                        Try
                            If d_week = 4 Then
                                ' Thursday example with jue_ci1 null and jue_ap1 14:00:00: HIni
                                ' stays at midnight and HFin > HIni holds. At 10:00:00 the block
                                ' goes on toward True, and at 15:00:00 HFin < hora gives False, so
                                ' the window runs from midnight to 14:00:00.
                                If Not IsDBNull(arec_h1.Fields("jue_ci1").Value) AndAlso Format(Date.Parse(arec_h1.Fields("jue_ci1").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HIni = Format(Date.Parse(arec_h1.Fields("jue_ci1").Value.ToString()), "HH:mm:ss")

                                    If Not IsDBNull(arec_h1.Fields("ret_sal_jue").Value) And arec_h1.Fields("ret_sal_jue").Value.ToString() <> "" Then
                                        If Format(Date.Parse(arec_h1.Fields("ret_sal_jue").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Only the start of the window is replaced by the
                                            ' SumarHoras result; the end read from jue_ap1 is used
                                            ' as stored.
                                            HIni = Format(Date.Parse(SumarHoras(arec_h1.Fields("jue_ci1").Value.ToString(), arec_h1.Fields("ret_sal_jue").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(arec_h1.Fields("jue_ap1").Value) AndAlso Format(Date.Parse(arec_h1.Fields("jue_ap1").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HFin = Format(Date.Parse(arec_h1.Fields("jue_ap1").Value.ToString()), "HH:mm:ss")
                                End If
                                If HFin > HIni Then
                                    Dim aju As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")
                                    If hora <= aju And HFin < hora Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                    If hora <= aju And HIni > hora Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If HIni > hora Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                If Not IsDBNull(arec_h1.Fields("activo2").Value) AndAlso arec_h1.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.1 - pasada_cierre - activo 1 - dia 4 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                        Try
                            If d_week = 5 Then
                                If Not IsDBNull(arec_h1.Fields("vie_ci1").Value) AndAlso Format(Date.Parse(arec_h1.Fields("vie_ci1").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HIni = Format(Date.Parse(arec_h1.Fields("vie_ci1").Value.ToString()), "HH:mm:ss")

                                    If Not IsDBNull(arec_h1.Fields("ret_sal_vie").Value) And arec_h1.Fields("ret_sal_vie").Value.ToString() <> "" Then
                                        If Format(Date.Parse(arec_h1.Fields("ret_sal_vie").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            HIni = Format(Date.Parse(SumarHoras(arec_h1.Fields("vie_ci1").Value.ToString(), arec_h1.Fields("ret_sal_vie").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(arec_h1.Fields("vie_ap1").Value) AndAlso Format(Date.Parse(arec_h1.Fields("vie_ap1").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' HFin for Friday comes only from vie_ap1, and the ret_sal_vie
                                    ' delay is never applied to it.
                                    HFin = Format(Date.Parse(arec_h1.Fields("vie_ap1").Value.ToString()), "HH:mm:ss")
                                End If
                                If HFin > HIni Then
                                    Dim aju As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")
                                    If hora <= aju And HFin < hora Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                    If hora <= aju And HIni > hora Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If HIni > hora Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                If Not IsDBNull(arec_h1.Fields("activo2").Value) AndAlso arec_h1.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.1 - pasada_cierre - activo 1 - dia 5 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                        Try
                            If d_week = 6 Then
                                ' Saturday example with sab_ci1 and sab_ap1 both null or midnight:
                                ' HIni and HFin stay at midnight, so HFin > HIni is False. HIni >
                                ' hora is also False for every hora, so an active shift with no
                                ' times for the day gives True all day unless shift 2 is active.
                                If Not IsDBNull(arec_h1.Fields("sab_ci1").Value) AndAlso Format(Date.Parse(arec_h1.Fields("sab_ci1").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HIni = Format(Date.Parse(arec_h1.Fields("sab_ci1").Value.ToString()), "HH:mm:ss")

                                    If Not IsDBNull(arec_h1.Fields("ret_sal_sab").Value) And arec_h1.Fields("ret_sal_sab").Value.ToString() <> "" Then
                                        If Format(Date.Parse(arec_h1.Fields("ret_sal_sab").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            HIni = Format(Date.Parse(SumarHoras(arec_h1.Fields("sab_ci1").Value.ToString(), arec_h1.Fields("ret_sal_sab").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(arec_h1.Fields("sab_ap1").Value) AndAlso Format(Date.Parse(arec_h1.Fields("sab_ap1").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HFin = Format(Date.Parse(arec_h1.Fields("sab_ap1").Value.ToString()), "HH:mm:ss")
                                End If
                                If HFin > HIni Then
                                    Dim aju As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")
                                    If hora <= aju And HFin < hora Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                    If hora <= aju And HIni > hora Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If HIni > hora Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                ' In the Saturday all-day case above, this handover means an
                                ' active shift 2 decides instead, starting from False.
                                If Not IsDBNull(arec_h1.Fields("activo2").Value) AndAlso arec_h1.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.1 - pasada_cierre - activo 1 - dia 6 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try

                        Try
                            ' Weekday with FirstDayOfWeek.Monday returns only 1 to 7, so exactly
                            ' one of the seven day blocks in each shift matches. A value of 7
                            ' selects the dom columns.
                            If d_week = 7 Then
                                If Not IsDBNull(arec_h1.Fields("dom_ci1").Value) AndAlso Format(Date.Parse(arec_h1.Fields("dom_ci1").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HIni = Format(Date.Parse(arec_h1.Fields("dom_ci1").Value.ToString()), "HH:mm:ss")

                                    If Not IsDBNull(arec_h1.Fields("ret_sal_dom").Value) And arec_h1.Fields("ret_sal_dom").Value.ToString() <> "" Then
                                        If Format(Date.Parse(arec_h1.Fields("ret_sal_dom").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            HIni = Format(Date.Parse(SumarHoras(arec_h1.Fields("dom_ci1").Value.ToString(), arec_h1.Fields("ret_sal_dom").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(arec_h1.Fields("dom_ap1").Value) AndAlso Format(Date.Parse(arec_h1.Fields("dom_ap1").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HFin = Format(Date.Parse(arec_h1.Fields("dom_ap1").Value.ToString()), "HH:mm:ss")
                                End If
                                If HFin > HIni Then
                                    Dim aju As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")
                                    If hora <= aju And HFin < hora Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                    If hora <= aju And HIni > hora Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If HIni > hora Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                If Not IsDBNull(arec_h1.Fields("activo2").Value) AndAlso arec_h1.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.1 - pasada_cierre - activo 1 - dia 7 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                    End If
                End If

                'HORARIO2
                If Not IsDBNull(arec_h1.Fields("activo2").Value) Then
                    ' Shift 2 is reached only when shift 1 is inactive, has no True for today,
                    ' threw, or found closing passed with shift 2 active. HIni and HFin are not
                    ' reset first, so an unset ci2 or ap2 field leaves shift 1's value in place.
                    If arec_h1.Fields("activo2").Value.ToString() = "True" Then
                        ' In shift 2, every decision ends with Exit Function, whether True or
                        ' False. Once today's block finishes without an error, no later code
                        ' changes the answer.
                        Try
                            ' These are the same window rules as shift 1, using the ci2 and ap2
                            ' columns but the shared ret_sal delay for the day.
                            If d_week = 1 Then
                                ' Monday carry-over example: shift 1 from 08:00:00 to 12:00:00 at
                                ' hora 13:00:00 gives False through HFin < hora. With lun_ci2 null
                                ' and lun_ap2 18:00:00, shift 2 keeps HIni at 08:00:00, takes HFin
                                ' 18:00:00 and returns True.
                                If Not IsDBNull(arec_h1.Fields("lun_ci2").Value) AndAlso Format(Date.Parse(arec_h1.Fields("lun_ci2").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HIni = Format(Date.Parse(arec_h1.Fields("lun_ci2").Value.ToString()), "HH:mm:ss")

                                    If Not IsDBNull(arec_h1.Fields("ret_sal_lun").Value) And arec_h1.Fields("ret_sal_lun").Value.ToString() <> "" Then
                                        If Format(Date.Parse(arec_h1.Fields("ret_sal_lun").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The delay added here comes from the same ret_sal_lun
                                            ' field as in shift 1, so a delay set for Monday
                                            ' shifts the start of both windows.
                                            HIni = Format(Date.Parse(SumarHoras(arec_h1.Fields("lun_ci2").Value.ToString(), arec_h1.Fields("ret_sal_lun").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(arec_h1.Fields("lun_ap2").Value) AndAlso Format(Date.Parse(arec_h1.Fields("lun_ap2").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' If lun_ap2 is unset, HFin keeps shift 1's Monday end time,
                                    ' so shift 2's window can end where shift 1's did.
                                    HFin = Format(Date.Parse(arec_h1.Fields("lun_ap2").Value.ToString()), "HH:mm:ss")
                                End If
                                If HFin > HIni Then
                                    Dim aju As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")
                                    ' Unlike in shift 1, a closing time that has already passed
                                    ' ends the method here with False, because there is no later
                                    ' shift to hand over to.
                                    If hora <= aju And HFin < hora Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    If hora <= aju And HIni > hora Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                ' As in shift 1, a start time still in the future means False.
                                ' Here that result ends the method.
                                If HIni > hora Then
                                    pasada_cierre = False
                                    ' Before HIni the method returns False at once; only the
                                    ' Finally that closes the recordset runs after this.
                                    Exit Function
                                End If
                                ' pasada_cierre becomes True here only when hora is not before
                                ' HIni and, for a same-day window, not after HFin. A False from
                                ' shift 1 does not block this.
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' A failure in shift 2's Monday block is logged. The remaining day
                            ' blocks do not match, so the method falls through to the Close and
                            ' returns False.
                            errors_log(ex.Message(), "Servicio Eventos - Module2.1 - pasada_cierre - activo 2 - dia 1 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                        Try
                            ' On Tuesday, shift 1 and shift 2 both read the mar columns within one
                            ' call, and all seven of shift 1's day blocks have run or been skipped
                            ' before this point.
                            If d_week = 2 Then
                                If Not IsDBNull(arec_h1.Fields("mar_ci2").Value) AndAlso Format(Date.Parse(arec_h1.Fields("mar_ci2").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HIni = Format(Date.Parse(arec_h1.Fields("mar_ci2").Value.ToString()), "HH:mm:ss")

                                    If Not IsDBNull(arec_h1.Fields("ret_sal_mar").Value) And arec_h1.Fields("ret_sal_mar").Value.ToString() <> "" Then
                                        If Format(Date.Parse(arec_h1.Fields("ret_sal_mar").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            HIni = Format(Date.Parse(SumarHoras(arec_h1.Fields("mar_ci2").Value.ToString(), arec_h1.Fields("ret_sal_mar").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(arec_h1.Fields("mar_ap2").Value) AndAlso Format(Date.Parse(arec_h1.Fields("mar_ap2").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HFin = Format(Date.Parse(arec_h1.Fields("mar_ap2").Value.ToString()), "HH:mm:ss")
                                End If
                                ' Two-shift example with mar windows of 08:00:00 to 12:00:00 and
                                ' 14:00:00 to 18:00:00, both active. At 15:00:00, shift 1 gives
                                ' False and shift 2 returns True. At 13:00:00, shift 2 returns
                                ' False through HIni > hora. At 10:00:00, shift 1 hands over
                                ' because activo2 is set, and shift 2 returns False because
                                ' 14:00:00 is still ahead.
                                If HFin > HIni Then
                                    Dim aju As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")
                                    If hora <= aju And HFin < hora Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    If hora <= aju And HIni > hora Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If HIni > hora Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.1 - pasada_cierre - activo 2 - dia 2 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                        Try
                            If d_week = 3 Then
                                ' mie_ci2 goes through the same midnight test as the shift 1
                                ' columns, so a stored 00:00:00 leaves shift 1's Wednesday start
                                ' in HIni.
                                If Not IsDBNull(arec_h1.Fields("mie_ci2").Value) AndAlso Format(Date.Parse(arec_h1.Fields("mie_ci2").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HIni = Format(Date.Parse(arec_h1.Fields("mie_ci2").Value.ToString()), "HH:mm:ss")

                                    If Not IsDBNull(arec_h1.Fields("ret_sal_mie").Value) And arec_h1.Fields("ret_sal_mie").Value.ToString() <> "" Then
                                        If Format(Date.Parse(arec_h1.Fields("ret_sal_mie").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            HIni = Format(Date.Parse(SumarHoras(arec_h1.Fields("mie_ci2").Value.ToString(), arec_h1.Fields("ret_sal_mie").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' End-time carry-over example: with shift 1 from 08:00:00 to
                                ' 12:00:00, mie_ci2 14:00:00 and mie_ap2 null, HFin stays
                                ' 12:00:00. HFin > HIni then fails, and the shift 2 window runs
                                ' from 14:00:00 to the end of the day.
                                If Not IsDBNull(arec_h1.Fields("mie_ap2").Value) AndAlso Format(Date.Parse(arec_h1.Fields("mie_ap2").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HFin = Format(Date.Parse(arec_h1.Fields("mie_ap2").Value.ToString()), "HH:mm:ss")
                                End If
                                If HFin > HIni Then
                                    Dim aju As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")
                                    If hora <= aju And HFin < hora Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    If hora <= aju And HIni > hora Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If HIni > hora Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.1 - pasada_cierre - activo 2 - dia 3 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                        Try
                            ' If shift 1 is inactive, HIni and HFin enter this Thursday block at
                            ' midnight, because nothing in shift 1 has written them.
                            If d_week = 4 Then
                                If Not IsDBNull(arec_h1.Fields("jue_ci2").Value) AndAlso Format(Date.Parse(arec_h1.Fields("jue_ci2").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HIni = Format(Date.Parse(arec_h1.Fields("jue_ci2").Value.ToString()), "HH:mm:ss")

                                    If Not IsDBNull(arec_h1.Fields("ret_sal_jue").Value) And arec_h1.Fields("ret_sal_jue").Value.ToString() <> "" Then
                                        If Format(Date.Parse(arec_h1.Fields("ret_sal_jue").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            HIni = Format(Date.Parse(SumarHoras(arec_h1.Fields("jue_ci2").Value.ToString(), arec_h1.Fields("ret_sal_jue").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(arec_h1.Fields("jue_ap2").Value) AndAlso Format(Date.Parse(arec_h1.Fields("jue_ap2").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HFin = Format(Date.Parse(arec_h1.Fields("jue_ap2").Value.ToString()), "HH:mm:ss")
                                End If
                                If HFin > HIni Then
                                    Dim aju As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")
                                    If hora <= aju And HFin < hora Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    If hora <= aju And HIni > hora Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If HIni > hora Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.1 - pasada_cierre - activo 2 - dia 4 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                        Try
                            If d_week = 5 Then
                                If Not IsDBNull(arec_h1.Fields("vie_ci2").Value) AndAlso Format(Date.Parse(arec_h1.Fields("vie_ci2").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HIni = Format(Date.Parse(arec_h1.Fields("vie_ci2").Value.ToString()), "HH:mm:ss")

                                    If Not IsDBNull(arec_h1.Fields("ret_sal_vie").Value) And arec_h1.Fields("ret_sal_vie").Value.ToString() <> "" Then
                                        If Format(Date.Parse(arec_h1.Fields("ret_sal_vie").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            HIni = Format(Date.Parse(SumarHoras(arec_h1.Fields("vie_ci2").Value.ToString(), arec_h1.Fields("ret_sal_vie").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(arec_h1.Fields("vie_ap2").Value) AndAlso Format(Date.Parse(arec_h1.Fields("vie_ap2").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HFin = Format(Date.Parse(arec_h1.Fields("vie_ap2").Value.ToString()), "HH:mm:ss")
                                End If
                                If HFin > HIni Then
                                    Dim aju As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")
                                    If hora <= aju And HFin < hora Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    If hora <= aju And HIni > hora Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If HIni > hora Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                ' Returning True here ends the call for Friday whatever shift 1
                                ' concluded, because shift 1 never returns True while activo2 is
                                ' set.
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.1 - pasada_cierre - activo 2 - dia 5 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                        Try
                            If d_week = 6 Then
                                If Not IsDBNull(arec_h1.Fields("sab_ci2").Value) AndAlso Format(Date.Parse(arec_h1.Fields("sab_ci2").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HIni = Format(Date.Parse(arec_h1.Fields("sab_ci2").Value.ToString()), "HH:mm:ss")

                                    If Not IsDBNull(arec_h1.Fields("ret_sal_sab").Value) And arec_h1.Fields("ret_sal_sab").Value.ToString() <> "" Then
                                        If Format(Date.Parse(arec_h1.Fields("ret_sal_sab").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            HIni = Format(Date.Parse(SumarHoras(arec_h1.Fields("sab_ci2").Value.ToString(), arec_h1.Fields("ret_sal_sab").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(arec_h1.Fields("sab_ap2").Value) AndAlso Format(Date.Parse(arec_h1.Fields("sab_ap2").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HFin = Format(Date.Parse(arec_h1.Fields("sab_ap2").Value.ToString()), "HH:mm:ss")
                                End If
                                If HFin > HIni Then
                                    Dim aju As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")
                                    If hora <= aju And HFin < hora Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    If hora <= aju And HIni > hora Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If HIni > hora Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.1 - pasada_cierre - activo 2 - dia 6 - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                        Try
                            If d_week = 7 Then
                                If Not IsDBNull(arec_h1.Fields("dom_ci2").Value) AndAlso Format(Date.Parse(arec_h1.Fields("dom_ci2").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HIni = Format(Date.Parse(arec_h1.Fields("dom_ci2").Value.ToString()), "HH:mm:ss")

                                    If Not IsDBNull(arec_h1.Fields("ret_sal_dom").Value) And arec_h1.Fields("ret_sal_dom").Value.ToString() <> "" Then
                                        If Format(Date.Parse(arec_h1.Fields("ret_sal_dom").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            HIni = Format(Date.Parse(SumarHoras(arec_h1.Fields("dom_ci2").Value.ToString(), arec_h1.Fields("ret_sal_dom").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(arec_h1.Fields("dom_ap2").Value) AndAlso Format(Date.Parse(arec_h1.Fields("dom_ap2").Value.ToString()), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    HFin = Format(Date.Parse(arec_h1.Fields("dom_ap2").Value.ToString()), "HH:mm:ss")
                                End If
                                If HFin > HIni Then
                                    Dim aju As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")
                                    If hora <= aju And HFin < hora Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                    If hora <= aju And HIni > hora Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If HIni > hora Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message(), "Servicio Eventos - Module2.1 - pasada_cierre - activo 2 - dia 7     - " & cuenta_m1 & " num_part: " & num_part_m1)
                        End Try
                    End If
                End If
            End If
            ' Reached only when no shift returned a result for today: no row, no active shift,
            ' or every relevant block failed.
            arec_h1.Close()
            ' The result is forced to False here, so nothing set earlier in a fall-through path
            ' can leak into the return value.
            pasada_cierre = False

        Catch ex As Exception
            ' The outer catch covers failures in building or running the query and in reading the
            ' activo fields. It logs the account and partition and returns the default False.
            Err.Clear()
            If Not arec_h1 Is Nothing Then
                ' A State above 0 means the recordset is not closed, so Close is called only when
                ' there is something to close.
                If arec_h1.State > 0 Then
                    arec_h1.Filter = ""
                    arec_h1.Close()
                End If
                ' Setting arec_h1 to Nothing makes the Finally skip it through its IsNot Nothing
                ' test.
                arec_h1 = Nothing
            End If
            ' One failure writes two log entries: this one with the account and partition, and the
            ' next with only the method name.
            errors_log(ex.Message(), "Servicio Eventos - Module2.1 - Pasada Cierre -  -  Cuenta - " & cuenta_m1 & " num_part - " & num_part_m1)
            errors_log(ex.Message(), "Servicio Eventos - Module2.1 - pasada_cierre")
        Finally
            ' The Finally runs on every exit, including the Exit Function paths inside the day
            ' blocks. The State > 0 test skips a recordset that was already closed on the normal
            ' path, and the IsNot Nothing test skips one set to Nothing in the Catch.
            If arec_h1 IsNot Nothing AndAlso arec_h1.State > 0 Then arec_h1.Close()
        End Try

    End Function


End Module
