' Decides, for one account and partition, whether today's closing time has passed. It reads a
' single horario row through ADODB and compares the local time of day with that row's opening and
' closing times for the current weekday. The weekday number from Weekday picks one of seven blocks
' in each of two schedules. Schedule 1's blocks run first and hand control to the revisar_activo2
' label, where schedule 2's blocks run and return directly. Both schedules share the two locals
' hora1 and hora2, so times set by schedule 1 stay in force for any that schedule 2 leaves unset.
' An exception in a schedule-1 day block passes the decision on to schedule 2, and any other
' caught exception is logged through errors_log and ends in False.
Partial Module Module2_2
    ''' <summary>
    ''' Returns True only when today's closing time, plus any grace period, has passed for this
    ''' account and partition. Schedule 1 is checked first, and a True from it is final unless
    ''' schedule 2 is active. Otherwise
    ''' schedule 2 decides. It returns False when there is no horario row, when neither schedule is
    ''' active, when today's block throws, or when the current time is still inside the open period.
    ''' </summary>
    Private Function pasada_cierre(ByVal cuenta_m2 As String, ByVal num_part_m2 As String) As Boolean
        ' The recordset is opened once and read once, and each path closes it: after the schedule
        ' checks on the normal path, in the outer Catch on failure, and by the Finally on each
        ' early Exit Function, since Finally runs whenever a return leaves the Try.
        Dim rst16 As New ADODB.Recordset
        ' hora1 holds the opening time and hora2 the closing time, grace included, for the day
        ' block that runs. Both start at DateTime's default, 1/1/0001 00:00:00, which is the same
        ' value a "00:00:00" string converts to, so an unset time compares as midnight.
        Dim hora1, hora2 As DateTime
        ' The local time of day is built once and compared against both schedules; it is not
        ' refreshed between them.
        Dim hora_actual As DateTime
        Dim dia_hoy_numero As Integer
        ' False is the default result. True is assigned only immediately before an Exit Function,
        ' so any path that does not reach one of those assignments returns False, including every
        ' exception caught in a schedule-2 block or by the outer handler.
        pasada_cierre = False

        ' The outer Try catches failures outside the day blocks, such as a failed query, an
        ' unknown column in the activo1 or activo2 checks, or a failed Close, and turns each of
        ' them into a False result.
        Try

            ' With FirstDayOfWeek.Monday, Weekday returns 1 for Monday up to 7 for Sunday, which
            ' is the numbering that the lun, mar, mie, jue, vie, sab and dom blocks test.
            dia_hoy_numero = Weekday(Now, FirstDayOfWeek.Monday)
            hora_actual = Now.ToUniversalTime
            ' Formatting as HH:mm:ss and assigning the string back to a DateTime keeps only the
            ' time of day, on the date 1/1/0001, and drops fractional seconds; for example
            ' 14:05:30.7 on any date becomes 1/1/0001 14:05:30. hora1, hora2 and the 23:59:59
            ' bound go through the same formatting, so every comparison below is between times of
            ' day on one shared date.
            hora_actual = Format(hora_actual.ToLocalTime, "HH:mm:ss")

            ' Single quotes in the account and partition are doubled before they are placed in the
            ' SQL text. The recordset is read-only and only its current row is used, because
            ' nothing moves the cursor, so if several horario rows match, the first one returned
            ' decides.
            rst16.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m2, "'", "''") & "' and num_part = '" & Replace(num_part_m2, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' With no matching row, every schedule check is skipped, the recordset is closed and
            ' the function returns False.
            If Not rst16.EOF Then

                '1  lunes
                '2 martes
                '3 miercoles
                '4 jueves
                '5 viernes
                '6 sabado
                '7 domingo
                If Not IsDBNull(rst16.Fields("activo1").Value) Then
                    ' The field is compared by its text. A Boolean value gives "True", so only a
                    ' true Boolean, or a text field holding exactly True, enables schedule 1. Any
                    ' other value skips all of schedule 1 and goes straight to revisar_activo2.
                    If rst16.Fields("activo1").Value.ToString = "True" Then
                        ' Each weekday has its own Try, and only the block whose number matches
                        ' today does anything. If a field of today's block fails to parse, the
                        ' Catch logs it and control runs through the remaining blocks, none of
                        ' which match, to revisar_activo2 with the result still False.
                        Try

                            If dia_hoy_numero = 1 Then
                                ' A closing time of 00:00:00 means "not set", and hora2 then keeps
                                ' its previous value (00:00:00 on the first pass). AndAlso skips
                                ' the parse on a null field, which is then treated the same way.
                                If Not IsDBNull(rst16.Fields("lun_ci1").Value) AndAlso Format(DateTime.Parse(rst16.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' DateTime.Parse reads the field's text using the current
                                    ' culture, so a value it cannot read throws and lands in this
                                    ' block's Catch. The raw closing time becomes hora2 when no
                                    ' grace applies.
                                    hora2 = Format(DateTime.Parse(rst16.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                    ' And evaluates both sides, yet a null does not throw here,
                                    ' because DBNull.Value.ToString returns an empty string, which
                                    ' fails the second test. A null or empty grace leaves hora2 at
                                    ' the raw closing time.
                                    If Not IsDBNull(rst16.Fields("ret_sal_lun").Value) And rst16.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        ' A grace of 00:00:00 counts as none, so the grace is
                                        ' compared by its formatted text before it is used.
                                        If Format(DateTime.Parse(rst16.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' hora2 becomes the time of day parsed from what
                                            ' SumarHoras returns for the closing and grace texts,
                                            ' and every later comparison in this block uses that
                                            ' value instead of the raw closing time. If SumarHoras
                                            ' returns text that DateTime.Parse cannot read, the
                                            ' block throws.
                                            hora2 = Format(DateTime.Parse(SumarHoras(rst16.Fields("lun_ci1").Value.ToString, rst16.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' A null or 00:00:00 opening leaves hora1 unchanged, so an opening
                                ' at exactly midnight cannot be told apart from no opening.
                                If Not IsDBNull(rst16.Fields("lun_ap1").Value) AndAlso Format(DateTime.Parse(rst16.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' hora1 is stored in the same 1/1/0001 form as hora2 and
                                    ' hora_actual, so the comparison below compares times of day
                                    ' only.
                                    hora1 = Format(DateTime.Parse(rst16.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' An opening later than the closing marks a period that crosses
                                ' midnight. Example: opens 22:00:00, closes 06:00:00. At 23:00 the
                                ' first test holds (22:00 < 23:00), and at 03:00 the second test
                                ' holds (06:00 > 03:00), so both count as not passed. At 10:00
                                ' neither test holds, and the check below finds 06:00 not later
                                ' than 10:00, so closing has passed. In schedule 1, if only an
                                ' opening of 08:00:00 is set, hora2 stays 00:00:00 and this branch
                                ' is taken, giving passed up to and including 08:00:00.
                                If hora1 > hora2 Then 'si apertura es mayor que cierre
                                    'hora 2 es la de cierre
                                    '-23.59
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora1 < hora_actual Then
                                        pasada_cierre = False
                                        ' A False from schedule 1 is not final; schedule 2 still
                                        ' gets to decide. Only a True ends the call here, and only
                                        ' when schedule 2 is not active.
                                        GoTo revisar_activo2

                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora2 > hora_actual Then
                                        ' This is the early-morning part of an overnight period:
                                        ' the current time is still before the closing time, so
                                        ' closing has not passed.
                                        pasada_cierre = False
                                        GoTo revisar_activo2

                                    End If

                                End If

                                ' si la hora_actual es mayor que la hora2 ent la puerta esta cerrada
                                If hora2 > hora_actual Then
                                    ' Reached while the closing time is still ahead. Example for a
                                    ' same-day period: opens 08:00:00 and closes 18:00:00; at
                                    ' 17:00 this branch is taken, while at 18:00:00 or later it is
                                    ' not, and closing counts as passed. When neither time is set
                                    ' for today, both stay 00:00:00; no time of day is earlier
                                    ' than that, so this branch is never taken and the result is
                                    ' passed.
                                    pasada_cierre = False
                                    ' The GoTo jumps past the remaining schedule-1 day blocks
                                    ' straight to the label.
                                    GoTo revisar_activo2
                                End If
                                ' Closing has passed under schedule 1. With schedule 2 active,
                                ' schedule 2 gives the answer.
                                If Not IsDBNull(rst16.Fields("activo2").Value) AndAlso rst16.Fields("activo2").Value.ToString = "True" Then Exit Try
                                ' When the Exit Try above fires, control skips this assignment and
                                ' passes through the remaining schedule-1 day blocks, none of
                                ' which match today. It then arrives at revisar_activo2 with
                                ' pasada_cierre still False.
                                pasada_cierre = True
                                ' Exit Function runs the outer Finally, which closes the recordset
                                ' before True is returned.
                                Exit Function

                            End If
                        Catch ex As Exception
                            ' Err.Clear resets the Visual Basic Err object, and errors_log
                            ' receives the exception message with the day, account and partition.
                            ' pasada_cierre is still False here, because True is only set right
                            ' before returning.
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - Pasada Cierre - Activo 1 -  Dia 1 -  Cuenta - " & cuenta_m2 & " num_part - " & num_part_m2)

                        End Try
                        ' Tuesday repeats Monday's steps with the mar_ fields and ret_sal_mar;
                        ' only the field names and the log text differ. A change to the rule
                        ' therefore has to be made in all seven blocks of this schedule and in all
                        ' seven of schedule 2.
                        Try

                            If dia_hoy_numero = 2 Then
                                If Not IsDBNull(rst16.Fields("mar_ci1").Value) AndAlso Format(DateTime.Parse(rst16.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora2 = Format(DateTime.Parse(rst16.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rst16.Fields("ret_sal_mar").Value) And rst16.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        Format(DateTime.Parse(rst16.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss")
                                        If Format(DateTime.Parse(rst16.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora2 = Format(DateTime.Parse(SumarHoras(rst16.Fields("mar_ci1").Value.ToString, rst16.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If

                                    End If
                                End If

                                If Not IsDBNull(rst16.Fields("mar_ap1").Value) AndAlso Format(DateTime.Parse(rst16.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1 = Format(DateTime.Parse(rst16.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' This is the same overnight test as on Monday. With an opening of
                                ' 20:00:00 and a closing of 02:00:00, a time of 01:30 or 21:00 is
                                ' still open, and 05:00 counts as past closing.
                                If hora1 > hora2 Then 'si apertura es mayor que cierre
                                    'hora 2 es la de cierre
                                    '-23.59
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora1 < hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2

                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora2 > hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2

                                    End If

                                End If

                                ' si la hora_actual es mayor que la hora2 ent la puerta esta cerrada
                                If hora2 > hora_actual Then
                                    pasada_cierre = False
                                    GoTo revisar_activo2
                                End If
                                If Not IsDBNull(rst16.Fields("activo2").Value) AndAlso rst16.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch ex As Exception
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - Pasada Cierre - Activo 1 -  Dia 2 -  Cuenta - " & cuenta_m2 & " num_part - " & num_part_m2)

                        End Try

                        Try
                            ' Wednesday is day 3 under the Monday-first numbering; its fields use
                            ' the mie_ prefix and the grace field ret_sal_mie.
                            If dia_hoy_numero = 3 Then
                                If Not IsDBNull(rst16.Fields("mie_ci1").Value) AndAlso Format(DateTime.Parse(rst16.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora2 = Format(DateTime.Parse(rst16.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rst16.Fields("ret_sal_mie").Value) And rst16.Fields("ret_sal_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rst16.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora2 = Format(DateTime.Parse(SumarHoras(rst16.Fields("mie_ci1").Value.ToString, rst16.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rst16.Fields("mie_ap1").Value) AndAlso Format(DateTime.Parse(rst16.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1 = Format(DateTime.Parse(rst16.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If hora1 > hora2 Then 'si apertura es mayor que cierre
                                    'hora 2 es la de cierre
                                    '-23.59
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora1 < hora_actual Then
                                        ' Once this GoTo leaves the Try, this Catch no longer
                                        ' covers what follows. A failure in schedule 2 is handled
                                        ' by its own per-day Try blocks, and a failure in the
                                        ' activo2 checks is handled by the outer handler.
                                        pasada_cierre = False
                                        GoTo revisar_activo2

                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora2 > hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2

                                    End If

                                End If

                                ' si la hora_actual es mayor que la hora2 ent la puerta esta cerrada
                                If hora2 > hora_actual Then
                                    pasada_cierre = False
                                    GoTo revisar_activo2
                                End If
                                ' Exit Try ends only this Try. Control then passes through the
                                ' Thursday to Sunday blocks, whose day tests fail, and reaches
                                ' revisar_activo2.
                                If Not IsDBNull(rst16.Fields("activo2").Value) AndAlso rst16.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch ex As Exception
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 1 - dia 3 - " & cuenta_m2 & " num_part: " & num_part_m2)

                        End Try

                        Try
                            ' Thursday is day 4, read from the jue_ fields with ret_sal_jue as its
                            ' grace.
                            If dia_hoy_numero = 4 Then
                                If Not IsDBNull(rst16.Fields("jue_ci1").Value) AndAlso Format(DateTime.Parse(rst16.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora2 = Format(DateTime.Parse(rst16.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rst16.Fields("ret_sal_jue").Value) And rst16.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rst16.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                            ' The Thursday closing passed to SumarHoras is the raw
                                            ' jue_ci1 text, not the already formatted hora2.
                                            hora2 = Format(DateTime.Parse(SumarHoras(rst16.Fields("jue_ci1").Value.ToString, rst16.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rst16.Fields("jue_ap1").Value) AndAlso Format(DateTime.Parse(rst16.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1 = Format(DateTime.Parse(rst16.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If hora1 > hora2 Then 'si apertura es mayor que cierre
                                    'hora 2 es la de cierre
                                    '-23.59
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora1 < hora_actual Then
                                        ' An overnight result of not passed on Thursday still goes
                                        ' to schedule 2. That schedule reads its own Thursday
                                        ' times but keeps any of these that it leaves unset.
                                        pasada_cierre = False
                                        GoTo revisar_activo2

                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora2 > hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2

                                    End If

                                End If

                                ' si la hora_actual es mayor que la hora2 ent la puerta esta cerrada
                                If hora2 > hora_actual Then
                                    pasada_cierre = False
                                    GoTo revisar_activo2
                                End If
                                If Not IsDBNull(rst16.Fields("activo2").Value) AndAlso rst16.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch ex As Exception
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 1 - dia 4 - " & cuenta_m2 & " num_part: " & num_part_m2)

                        End Try

                        Try
                            ' Friday is day 5, read from the vie_ fields with ret_sal_vie as its
                            ' grace.
                            If dia_hoy_numero = 5 Then
                                If Not IsDBNull(rst16.Fields("vie_ci1").Value) AndAlso Format(DateTime.Parse(rst16.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora2 = Format(DateTime.Parse(rst16.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rst16.Fields("ret_sal_vie").Value) And rst16.Fields("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rst16.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                            hora2 = Format(DateTime.Parse(SumarHoras(rst16.Fields("vie_ci1").Value.ToString, rst16.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")

                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rst16.Fields("vie_ap1").Value) AndAlso Format(DateTime.Parse(rst16.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1 = Format(DateTime.Parse(rst16.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If hora1 > hora2 Then 'si apertura es mayor que cierre
                                    'hora 2 es la de cierre
                                    '-23.59
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora1 < hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2

                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora2 > hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2

                                    End If

                                End If

                                ' si la hora_actual es mayor que la hora2 ent la puerta esta cerrada
                                If hora2 > hora_actual Then
                                    pasada_cierre = False
                                    GoTo revisar_activo2
                                End If
                                If Not IsDBNull(rst16.Fields("activo2").Value) AndAlso rst16.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch ex As Exception
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 1 - dia 5 - " & cuenta_m2 & " num_part: " & num_part_m2)

                        End Try


                        Try
                            ' Saturday is day 6, read from the sab_ fields with ret_sal_sab as its
                            ' grace.
                            If dia_hoy_numero = 6 Then
                                If Not IsDBNull(rst16.Fields("sab_ci1").Value) AndAlso Format(DateTime.Parse(rst16.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora2 = Format(DateTime.Parse(rst16.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rst16.Fields("ret_sal_sab").Value) And rst16.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rst16.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora2 = Format(DateTime.Parse(SumarHoras(rst16.Fields("sab_ci1").Value.ToString, rst16.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")

                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rst16.Fields("sab_ap1").Value) AndAlso Format(DateTime.Parse(rst16.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1 = Format(DateTime.Parse(rst16.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If hora1 > hora2 Then 'si apertura es mayor que cierre
                                    'hora 2 es la de cierre
                                    '-23.59
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora1 < hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2

                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora2 > hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2

                                    End If

                                End If

                                ' si la hora_actual es mayor que la hora2 ent la puerta esta cerrada
                                If hora2 > hora_actual Then
                                    pasada_cierre = False
                                    GoTo revisar_activo2
                                End If
                                If Not IsDBNull(rst16.Fields("activo2").Value) AndAlso rst16.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch ex As Exception
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 1 - dia 6 - " & cuenta_m2 & " num_part: " & num_part_m2)

                        End Try


                        Try
                            ' Sunday is 7 rather than 1 because Weekday was called with Monday as
                            ' the first day; changing that argument would shift every block by one
                            ' day.
                            If dia_hoy_numero = 7 Then
                                If Not IsDBNull(rst16.Fields("dom_ci1").Value) AndAlso Format(DateTime.Parse(rst16.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora2 = Format(DateTime.Parse(rst16.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rst16.Fields("ret_sal_dom").Value) And rst16.Fields("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rst16.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora2 = Format(DateTime.Parse(SumarHoras(rst16.Fields("dom_ci1").Value.ToString, rst16.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")

                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rst16.Fields("dom_ap1").Value) AndAlso Format(DateTime.Parse(rst16.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1 = Format(DateTime.Parse(rst16.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                If hora1 > hora2 Then 'si apertura es mayor que cierre
                                    'hora 2 es la de cierre
                                    '-23.59
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora1 < hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2

                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora2 > hora_actual Then
                                        pasada_cierre = False
                                        GoTo revisar_activo2

                                    End If

                                End If

                                ' si la hora_actual es mayor que la hora2 ent la puerta esta cerrada
                                If hora2 > hora_actual Then
                                    pasada_cierre = False
                                    GoTo revisar_activo2
                                End If
                                If Not IsDBNull(rst16.Fields("activo2").Value) AndAlso rst16.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                ' Sunday is the last schedule-1 block. Whether or not it matched,
                                ' control reaches revisar_activo2 unless this Exit Function
                                ' returns True.
                                Exit Function

                            End If
                        Catch ex As Exception
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 1 - dia 7 - " & cuenta_m2 & " num_part: " & num_part_m2)

                        End Try
                    End If
                End If

' This label is reached in four cases: schedule 1 reported not passed, schedule 1 is inactive,
' schedule 1 found closing passed with schedule 2 active, or
' today's schedule 1 block threw. hora1 and hora2 are not reset here. Any time left null or
' 00:00:00 in schedule 2 keeps the value from schedule 1, or the 00:00:00 default.
revisar_activo2:
                ' activo2 is read again here, even though schedule 1's blocks may already have
                ' checked it. A null or non-True value skips schedule 2 entirely, and the function
                ' ends with False whatever schedule 1 found, because schedule 1 only reaches this
                ' label without having returned True.
                If Not IsDBNull(rst16.Fields("activo2").Value) Then
                    If rst16.Fields("activo2").Value.ToString = "True" Then
                        ' Unlike schedule 1, each of these blocks returns directly on every
                        ' outcome, so today's block decides the result unless it throws.
                        Try
                            ' The day number read at the start is reused, so both schedules judge
                            ' the same weekday.
                            If dia_hoy_numero = 1 Then
                                If Not IsDBNull(rst16.Fields("lun_ci2").Value) AndAlso Format(DateTime.Parse(rst16.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora2 = Format(DateTime.Parse(rst16.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                    ' The grace field is the same ret_sal_lun used by schedule 1,
                                    ' so one grace value per weekday applies to both closings.
                                    If Not IsDBNull(rst16.Fields("ret_sal_lun").Value) And rst16.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rst16.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                            hora2 = Format(DateTime.Parse(SumarHoras(rst16.Fields("lun_ci2").Value.ToString, rst16.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")


                                        End If
                                    End If
                                End If

                                ' A null or 00:00:00 lun_ap2 keeps the opening from schedule 1.
                                ' Example: schedule 1 opens at 08:00:00, and schedule 2 sets only
                                ' a closing of 14:00:00. hora1 stays 08:00, which is earlier than
                                ' 14:00, so at 13:00 closing has not passed and at 15:00 it has.
                                If Not IsDBNull(rst16.Fields("lun_ap2").Value) AndAlso Format(DateTime.Parse(rst16.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1 = Format(DateTime.Parse(rst16.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If hora1 > hora2 Then 'si apertura es mayor que cierre
                                    'hora 2 es la de cierre
                                    '-23.59
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora1 < hora_actual Then
                                        ' A not-passed result from schedule 2 is final, because
                                        ' there is no further fallback, so the function returns
                                        ' False at once.
                                        pasada_cierre = False
                                        Exit Function

                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora2 > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                End If

                                ' si la hora_actual es mayor que la hora2 ent la puerta esta cerrada
                                If hora2 > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                ' Closing has passed under schedule 2's times, which is the only
                                ' way schedule 2 yields True.
                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch ex As Exception
                            ' A failure in today's schedule-2 block is logged, and control then
                            ' falls through the other day blocks to the end of the row handling,
                            ' where the result is False.
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 1 - " & cuenta_m2 & " num_part: " & num_part_m2)

                        End Try
                        ' The Tuesday to Sunday blocks of schedule 2 follow Monday's pattern,
                        ' using the _ci2 and _ap2 fields of their day and that day's shared
                        ' ret_sal_ grace.
                        Try
                            If dia_hoy_numero = 2 Then
                                If Not IsDBNull(rst16.Fields("mar_ci2").Value) AndAlso Format(DateTime.Parse(rst16.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora2 = Format(DateTime.Parse(rst16.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rst16.Fields("ret_sal_mar").Value) And rst16.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rst16.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                            hora2 = Format(DateTime.Parse(SumarHoras(rst16.Fields("mar_ci2").Value.ToString, rst16.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rst16.Fields("mar_ap2").Value) AndAlso Format(DateTime.Parse(rst16.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1 = Format(DateTime.Parse(rst16.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If hora1 > hora2 Then 'si apertura es mayor que cierre
                                    'hora 2 es la de cierre
                                    '-23.59
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora1 < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora2 > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                End If

                                ' si la hora_actual es mayor que la hora2 ent la puerta esta cerrada
                                If hora2 > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch ex As Exception
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 2 - " & cuenta_m2 & " num_part: " & num_part_m2)

                        End Try
                        Try
                            ' Wednesday, day 3, uses mie_ci2, mie_ap2 and ret_sal_mie.
                            If dia_hoy_numero = 3 Then
                                If Not IsDBNull(rst16.Fields("mie_ci2").Value) AndAlso Format(DateTime.Parse(rst16.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora2 = Format(DateTime.Parse(rst16.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rst16.Fields("ret_sal_mie").Value) And rst16.Fields("ret_sal_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rst16.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora2 = Format(DateTime.Parse(SumarHoras(rst16.Fields("mie_ci2").Value.ToString, rst16.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")

                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rst16.Fields("mie_ap2").Value) AndAlso Format(DateTime.Parse(rst16.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1 = Format(DateTime.Parse(rst16.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If hora1 > hora2 Then 'si apertura es mayor que cierre
                                    'hora 2 es la de cierre
                                    '-23.59
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora1 < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora2 > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                End If

                                ' si la hora_actual es mayor que la hora2 ent la puerta esta cerrada
                                If hora2 > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch ex As Exception
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 3 - " & cuenta_m2 & " num_part: " & num_part_m2)

                        End Try
                        Try
                            ' Thursday, day 4, uses jue_ci2, jue_ap2 and ret_sal_jue.
                            If dia_hoy_numero = 4 Then
                                If Not IsDBNull(rst16.Fields("jue_ci2").Value) AndAlso Format(DateTime.Parse(rst16.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora2 = Format(DateTime.Parse(rst16.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rst16.Fields("ret_sal_jue").Value) And rst16.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rst16.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                            hora2 = Format(DateTime.Parse(SumarHoras(rst16.Fields("jue_ci2").Value.ToString, rst16.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")

                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rst16.Fields("jue_ap2").Value) AndAlso Format(DateTime.Parse(rst16.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1 = Format(DateTime.Parse(rst16.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If hora1 > hora2 Then 'si apertura es mayor que cierre
                                    'hora 2 es la de cierre
                                    '-23.59
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora1 < hora_actual Then
                                        pasada_cierre = False

                                        Exit Function

                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora2 > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                End If

                                ' si la hora_actual es mayor que la hora2 ent la puerta esta cerrada
                                If hora2 > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch ex As Exception
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 4 - " & cuenta_m2 & " num_part: " & num_part_m2)

                        End Try

                        Try
                            ' Friday, day 5, uses vie_ci2, vie_ap2 and ret_sal_vie.
                            If dia_hoy_numero = 5 Then
                                If Not IsDBNull(rst16.Fields("vie_ci2").Value) AndAlso Format(DateTime.Parse(rst16.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora2 = Format(DateTime.Parse(rst16.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rst16.Fields("ret_sal_vie").Value) And rst16.Fields("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rst16.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora2 = Format(DateTime.Parse(SumarHoras(rst16.Fields("vie_ci2").Value.ToString, rst16.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")

                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rst16.Fields("vie_ap2").Value) AndAlso Format(DateTime.Parse(rst16.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1 = Format(DateTime.Parse(rst16.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Values carried over from schedule 1 can create an overnight
                                ' period here. Suppose schedule 1's Friday block set a closing of
                                ' 06:00:00 and schedule 2 sets only an opening of 22:00:00; then
                                ' hora1 at 22:00 exceeds hora2 at 06:00, and the overnight rules
                                ' apply.
                                If hora1 > hora2 Then 'si apertura es mayor que cierre
                                    'hora 2 es la de cierre
                                    '-23.59
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora1 < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora2 > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                End If

                                ' si la hora_actual es mayor que la hora2 ent la puerta esta cerrada
                                If hora2 > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch ex As Exception
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 5 - " & cuenta_m2 & " num_part: " & num_part_m2)

                        End Try
                        Try
                            ' Saturday, day 6, uses sab_ci2, sab_ap2 and ret_sal_sab.
                            If dia_hoy_numero = 6 Then
                                If Not IsDBNull(rst16.Fields("sab_ci2").Value) AndAlso Format(DateTime.Parse(rst16.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora2 = Format(DateTime.Parse(rst16.Fields("sab_ci2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(rst16.Fields("ret_sal_sab").Value) And rst16.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rst16.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then

                                            hora2 = Format(DateTime.Parse(SumarHoras(rst16.Fields("sab_ci2").Value.ToString, rst16.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")

                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rst16.Fields("sab_ap2").Value) AndAlso Format(DateTime.Parse(rst16.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1 = Format(DateTime.Parse(rst16.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If hora1 > hora2 Then 'si apertura es mayor que cierre
                                    'hora 2 es la de cierre
                                    '-23.59
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora1 < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora2 > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                End If

                                ' si la hora_actual es mayor que la hora2 ent la puerta esta cerrada
                                If hora2 > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch ex As Exception
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 6 - " & cuenta_m2 & " num_part: " & num_part_m2)

                        End Try
                        Try
                            ' Sunday, day 7, is the last schedule-2 block; if it does not match,
                            ' control leaves the row handling.
                            If dia_hoy_numero = 7 Then
                                If Not IsDBNull(rst16.Fields("dom_ci2").Value) AndAlso Format(DateTime.Parse(rst16.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora2 = Format(DateTime.Parse(rst16.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rst16.Fields("ret_sal_dom").Value) And rst16.Fields("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rst16.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora2 = Format(DateTime.Parse(SumarHoras(rst16.Fields("dom_ci2").Value.ToString, rst16.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")

                                        End If
                                    End If
                                End If

                                If Not IsDBNull(rst16.Fields("dom_ap2").Value) AndAlso Format(DateTime.Parse(rst16.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora1 = Format(DateTime.Parse(rst16.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If hora1 > hora2 Then 'si apertura es mayor que cierre
                                    'hora 2 es la de cierre
                                    '-23.59
                                    If hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora1 < hora_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    ElseIf hora_actual <= Format(DateTime.Parse("23:59:59"), "HH:mm:ss") And hora2 > hora_actual Then
                                        pasada_cierre = False
                                        Exit Function

                                    End If

                                End If

                                ' si la hora_actual es mayor que la hora2 ent la puerta esta cerrada
                                If hora2 > hora_actual Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch ex As Exception
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre - activo 2 - dia 7     - " & cuenta_m2 & " num_part: " & num_part_m2)

                        End Try

                    End If
                End If
            End If

            ' Reached when no block returned. This happens when there is no row, when schedule 2
            ' is not active (whatever schedule 1 found short of True), or when today's schedule-2
            ' block threw.
            rst16.Close()
            ' False is assigned again here, though no path to this point can have set True.
            pasada_cierre = False

        Catch ex As Exception

            ' Err.Clear resets the Err object. The recordset is then closed if it is still open,
            ' and the reference is dropped, so the Finally below sees Nothing and does nothing
            ' more.
            Err.Clear()
            'cerrar recordset
            If Not rst16 Is Nothing Then
                ' A State above 0 means the recordset is still open, for example when the failure
                ' came after Open succeeded. When Open itself failed, the State is 0 and only the
                ' reference is dropped.
                If rst16.State > 0 Then
                    rst16.Filter = ""
                    rst16.Close()
                End If
                rst16 = Nothing
            End If
            ' The failure is logged twice, first with the account and partition and then with only
            ' the function name.
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - Pasada Cierre -  -  Cuenta - " & cuenta_m2 & " num_part - " & num_part_m2)
            errors_log(ex.Message, "Servicio Eventos - Module2.2 - pasada_cierre")
        Finally
            ' The Finally also runs on each Exit Function inside the Try, and that is what closes
            ' the recordset on the early returns. After the normal Close or the Catch, the State
            ' is 0 or rst16 is Nothing, so nothing is closed twice.
            If Not rst16 Is Nothing AndAlso rst16.State > 0 Then rst16.Close()
        End Try

    End Function

End Module
