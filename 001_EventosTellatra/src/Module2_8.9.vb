Imports ADODB


Partial Module Module2_8

    ''' <summary>
    ''' Decides, for one account and partition, whether the current time of day falls inside one of
    ''' today's two configured schedule windows. It reads the first matching row of the horario
    ''' table and takes today's start field, which SumarHoras may replace using that day's delay. It
    ''' then takes today's end field and compares both with the current time. Window 1 is tried
    ''' first: a True from it returns at once unless window 2 is active, while a False lets window 2
    ''' decide, and a False from
    ''' window 2 is final. Each day block logs its own exceptions and carries on; any outer failure
    ''' closes the recordset, logs, and returns False.
    ''' </summary>
    Private Function pasada_cierre(ByVal cuenta_m8 As String, ByVal num_part_m8 As String) As Boolean
        ' Opened once for the schedule lookup and read by every day block of both windows; it's
        ' closed after all blocks, in the outer Catch, or in the Finally after an early return.
        Dim rs8a As New ADODB.Recordset
        ' Current time of day, set once so that every block of both windows compares against the
        ' same instant.
        Dim fecha_sistema As DateTime
        ' Shared by all blocks of both windows. Until a block sets them they hold the DateTime
        ' default, midnight of year 1, which is earlier than any time read. So with no end read,
        ' fin_ventana is never after the start and only the start check applies.
        Dim inicio_ventana, fin_ventana As DateTime
        ' Default result: every True assignment below is followed at once by Exit Function, so
        ' every other way out, the outer Catch included, returns False.
        pasada_cierre = False

        ' The outer handler covers the query, the activo checks and anything else outside the
        ' per-day handlers, such as a missing activo column.
        Try
            Dim dia_semana As Integer
            ' Counting from Monday gives Monday 1 through Sunday 7. DayOfWeek.Monday to
            ' DayOfWeek.Saturday are 1 to 6, so those enum values match directly. DayOfWeek.Sunday
            ' is 0, which is why the Sunday blocks test the literal 7.
            dia_semana = Weekday(Now, FirstDayOfWeek.Monday)
            ' Reduced to an HH:mm:ss string and converted back to DateTime, so only the time of
            ' day is kept. At 14:05:30 local time it holds 14:05:30 on the same date basis as the
            ' schedule times, which go through the same string conversion.
            fecha_sistema = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
            ' Selects the schedule row for this account and partition on the dbs connection. Each
            ' single quote in the inputs is doubled, so ab'c becomes ab''c and stays inside its
            ' SQL string literal. The recordset is read-only, and only its first row is ever read.
            rs8a.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m8, "'", "''") & "' and num_part = '" & Replace(num_part_m8, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' No schedule row means neither window is checked and the function falls through to
            ' the Close and returns False.
            If rs8a.EOF = False Then


                ' A null activo1 skips the whole first window without error; the second window is
                ' still evaluated below.
                If IsDBNull(rs8a.Fields("activo1").Value) = False Then


                    ' Only a value whose text is exactly True enables the window. A Boolean field
                    ' prints that way, while other text such as 1 leaves window 1 off.
                    If rs8a.Fields("activo1").Value.ToString = "True" Then

                        ' Each day gets its own Try, so a failed Date.Parse or SumarHoras call on
                        ' one day's fields is logged here and control moves on to the next block
                        ' instead of the outer Catch.
                        Try
                            ' Weekday value 1 equals DayOfWeek.Monday, so this block runs only on
                            ' Mondays and reads the lun_ fields.
                            If dia_semana = DayOfWeek.Monday Then
                                ' A start field whose time of day formats to 00:00:00 is treated
                                ' as not set, so inicio_ventana keeps its previous value. The test
                                ' compares formatted text, so any date part in the field is
                                ' ignored.
                                If IsDBNull(rs8a.Fields("lun_ci1").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Only the time of day is kept; a stored value of 08:00 on any
                                    ' date gives 08:00:00.
                                    inicio_ventana = Format(Date.Parse(rs8a.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                    ' The delay applies only when the field is present and
                                    ' non-empty. It is the day's ret_sal_lun field, which is not
                                    ' tied to window 1 alone.
                                    If IsDBNull(rs8a.Fields("ret_sal_lun").Value) = False And rs8a.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        ' A delay of 00:00:00 means no delay, leaving the start
                                        ' exactly as read from lun_ci1.
                                        If Format(Date.Parse(rs8a.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The start becomes the time SumarHoras returns for
                                            ' the start and delay texts, again reduced to
                                            ' HH:mm:ss. The unadjusted start set just above is
                                            ' replaced, not kept.
                                            inicio_ventana = Format(Date.Parse(SumarHoras(rs8a.Fields("lun_ci1").Value.ToString, rs8a.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' Like the start, an end field at midnight is ignored, so a window
                                ' can't be set to end at 00:00:00 through this field.
                                If IsDBNull(rs8a.Fields("lun_ap1").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fin_ventana = Format(Date.Parse(rs8a.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' An end later than the start is a window within one day, such as
                                ' 08:00 to 18:00. An end at or before the start skips these
                                ' checks; that covers an overnight window like 22:00 to 06:00 and
                                ' the case where no end was read.
                                If fin_ventana > inicio_ventana Then

                                    ' A current time past the end gives False, for example 19:00
                                    ' against an 18:00 end. The 23:59:59 guard holds for every
                                    ' time up to and including 23:59:59.
                                    If fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And fin_ventana < fecha_sistema Then
                                        pasada_cierre = False
                                        ' Exit Try leaves only this Monday block. The later day
                                        ' blocks don't match today, so control reaches the second
                                        ' window, which can still return True.
                                        Exit Try

                                    ElseIf fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And inicio_ventana > fecha_sistema Then
                                        ' Before the start of a same-day window, such as 07:30
                                        ' against an 08:00 start, the result is False.
                                        pasada_cierre = False
                                        Exit Try
                                    End If

                                End If
                                ' Reached for overnight windows, or when no end was read: only the
                                ' start is checked. With 22:00 to 06:00, a time of 23:00 gives
                                ' True while 03:00 gives False.
                                If inicio_ventana > fecha_sistema Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                ' Start reached and end not passed, for example 10:00 within 08:00
                                ' to 18:00. This is also reached for any time from the start
                                ' onward when the end is not after the start.
                                If Not IsDBNull(rs8a.Fields("activo2").Value) AndAlso rs8a.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                ' Returns at once when the second window is not active; with it
                                ' active, the second window gives the answer.
                                Exit Function
                            End If
                        Catch ex As Exception
                            ' Resets the VB Err object that the Catch fills, so the handled error
                            ' doesn't linger for later code in this call.
                            Err.Clear()
                            ' Logs the exception with the label Activo 1 Dia 1 plus the account
                            ' and partition. The result stays False and the following blocks still
                            ' run.
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - Pasada Cierre - Activo 1 -  Dia 1 -  Cuenta - " & cuenta_m8 & " num_part - " & num_part_m8)

                        End Try

                        ' Same steps as the Monday block, reading the mar_ fields; its Exit Try
                        ' also hands control on to the second window.
                        Try
                            ' DayOfWeek.Tuesday is 2, matching the Weekday value for Tuesday when
                            ' Monday counts as 1.
                            If dia_semana = DayOfWeek.Tuesday Then
                                ' In this first-window block nothing earlier in the call has set
                                ' inicio_ventana, so a mar_ci1 of 00:00:00 leaves it at the
                                ' DateTime default. With mar_ap1 at 12:00, any time up to 12:00
                                ' then returns True.
                                If IsDBNull(rs8a.Fields("mar_ci1").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_ventana = Format(Date.Parse(rs8a.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                    ' ret_sal_mar is the Tuesday delay, the same field the second
                                    ' window's Tuesday block uses.
                                    If IsDBNull(rs8a.Fields("ret_sal_mar").Value) = False And rs8a.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        Format(Date.Parse(rs8a.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss")
                                        ' Only a non-midnight delay moves the start; otherwise
                                        ' mar_ci1 is used as read.
                                        If Format(Date.Parse(rs8a.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' With a delay set, the start is the SumarHoras result
                                            ' for mar_ci1 and ret_sal_mar, in HH:mm:ss.
                                            inicio_ventana = Format(Date.Parse(SumarHoras(rs8a.Fields("mar_ci1").Value.ToString, rs8a.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' mar_ap1 sets the end of Tuesday's first window when its time
                                ' isn't midnight.
                                If IsDBNull(rs8a.Fields("mar_ap1").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fin_ventana = Format(Date.Parse(rs8a.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' With equal start and end, this test fails, so the window is
                                ' handled like an overnight one and only the start check below
                                ' decides.
                                If fin_ventana > inicio_ventana Then

                                    ' Past the end of today's first window: False here, and the
                                    ' second window is tried next.
                                    If fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And fin_ventana < fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Try
                                    ElseIf fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And inicio_ventana > fecha_sistema Then
                                        ' Before the start: False, and the second window still
                                        ' gets its turn.
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If inicio_ventana > fecha_sistema Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                ' Both bounds are inclusive: 18:00:00 against an 18:00 end is not
                                ' past it, so the result is True.
                                If Not IsDBNull(rs8a.Fields("activo2").Value) AndAlso rs8a.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The label Dia 2 identifies the Tuesday block in the service log.
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - Pasada Cierre - Activo 1 -  Dia 2 -  Cuenta - " & cuenta_m8 & " num_part - " & num_part_m8)

                        End Try

                        Try
                            ' Wednesday is Weekday value 3, equal to DayOfWeek.Wednesday; the mie_
                            ' fields hold its schedule.
                            If dia_semana = DayOfWeek.Wednesday Then
                                If IsDBNull(rs8a.Fields("mie_ci1").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_ventana = Format(Date.Parse(rs8a.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                    ' The empty-string test catches a delay stored with no text;
                                    ' nulls are caught by the IsDBNull test beside it.
                                    If IsDBNull(rs8a.Fields("ret_sal_mie").Value) = False And rs8a.Fields("ret_sal_mie").Value.ToString <> "" Then

                                        If Format(Date.Parse(rs8a.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The delayed start replaces mie_ci1 for every
                                            ' comparison that follows in this block.
                                            inicio_ventana = Format(Date.Parse(SumarHoras(rs8a.Fields("mie_ci1").Value.ToString, rs8a.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' mie_ap1 bounds Wednesday's first window when it's not midnight.
                                If IsDBNull(rs8a.Fields("mie_ap1").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fin_ventana = Format(Date.Parse(rs8a.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If fin_ventana > inicio_ventana Then

                                    ' With 09:00 to 17:00, a time of 17:01 ends this block with
                                    ' False and passes control on to window 2.
                                    If fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And fin_ventana < fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Try

                                    ElseIf fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And inicio_ventana > fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                ' At exactly the start time, for example 08:00:00 against an 08:00
                                ' start, the start is not after now, so the window counts as
                                ' active.
                                If inicio_ventana > fecha_sistema Then

                                    pasada_cierre = False
                                    Exit Try
                                End If
                                If Not IsDBNull(rs8a.Fields("activo2").Value) AndAlso rs8a.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' From this block on, the log label uses lowercase pasada_cierre and a
                            ' colon before the partition, so searches of the log need to match
                            ' both forms.
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 1 - dia 3 - " & cuenta_m8 & " num_part: " & num_part_m8)

                        End Try

                        Try
                            ' Thursday is Weekday value 4, matching DayOfWeek.Thursday; the jue_
                            ' fields apply.
                            If dia_semana = DayOfWeek.Thursday Then
                                If IsDBNull(rs8a.Fields("jue_ci1").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_ventana = Format(Date.Parse(rs8a.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs8a.Fields("ret_sal_jue").Value) = False And rs8a.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs8a.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The start is shifted by the Thursday delay through
                                            ' SumarHoras before any comparison is made.
                                            inicio_ventana = Format(Date.Parse(SumarHoras(rs8a.Fields("jue_ci1").Value.ToString, rs8a.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If

                                End If

                                If IsDBNull(rs8a.Fields("jue_ap1").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The end read here is compared as a time of day only, like
                                    ' the start.
                                    fin_ventana = Format(Date.Parse(rs8a.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If fin_ventana > inicio_ventana Then

                                    If fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And fin_ventana < fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Try

                                    ElseIf fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And inicio_ventana > fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If inicio_ventana > fecha_sistema Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                If Not IsDBNull(rs8a.Fields("activo2").Value) AndAlso rs8a.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function

                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The label dia 4 marks the Thursday block.
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 1 - dia 4 - " & cuenta_m8 & " num_part: " & num_part_m8)

                        End Try

                        Try
                            ' Friday is Weekday value 5, equal to DayOfWeek.Friday; the vie_
                            ' fields apply.
                            If dia_semana = DayOfWeek.Friday Then
                                If IsDBNull(rs8a.Fields("vie_ci1").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_ventana = Format(Date.Parse(rs8a.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs8a.Fields("ret_sal_vie").Value) = False And rs8a.Fields("ret_sal_vie").Value.ToString <> "" Then

                                        If Format(Date.Parse(rs8a.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' If SumarHoras turns an 08:00 start and its delay
                                            ' into 08:15, then a time of 08:10 is before the start
                                            ' and gives False.
                                            inicio_ventana = Format(Date.Parse(SumarHoras(rs8a.Fields("vie_ci1").Value.ToString, rs8a.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If IsDBNull(rs8a.Fields("vie_ap1").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fin_ventana = Format(Date.Parse(rs8a.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If fin_ventana > inicio_ventana Then

                                    If fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And fin_ventana < fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Try

                                    ElseIf fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And inicio_ventana > fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If inicio_ventana > fecha_sistema Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                If Not IsDBNull(rs8a.Fields("activo2").Value) AndAlso rs8a.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The label dia 5 marks the Friday block.
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 1 - dia 5 - " & cuenta_m8 & " num_part: " & num_part_m8)

                        End Try

                        Try
                            ' Saturday is Weekday value 6, equal to DayOfWeek.Saturday, the last
                            ' day whose enum value lines up with Weekday.
                            If dia_semana = DayOfWeek.Saturday Then
                                If IsDBNull(rs8a.Fields("sab_ci1").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_ventana = Format(Date.Parse(rs8a.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs8a.Fields("ret_sal_sab").Value) = False And rs8a.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs8a.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            inicio_ventana = Format(Date.Parse(SumarHoras(rs8a.Fields("sab_ci1").Value.ToString, rs8a.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If IsDBNull(rs8a.Fields("sab_ap1").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fin_ventana = Format(Date.Parse(rs8a.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' For a Saturday window of 10:00 to 14:00, a time of 12:00 passes
                                ' both checks and returns True below.
                                If fin_ventana > inicio_ventana Then

                                    If fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And fin_ventana < fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Try

                                    ElseIf fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And inicio_ventana > fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If inicio_ventana > fecha_sistema Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                If Not IsDBNull(rs8a.Fields("activo2").Value) AndAlso rs8a.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The label dia 6 marks the Saturday block.
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 1 - dia 6 - " & cuenta_m8 & " num_part: " & num_part_m8)

                        End Try

                        ' Sunday's block, reading the dom_ fields.
                        Try
                            ' The literal 7 is used because Weekday returns 7 for Sunday when
                            ' Monday comes first, while DayOfWeek.Sunday is 0 and would never
                            ' match.
                            If dia_semana = 7 Then
                                If IsDBNull(rs8a.Fields("dom_ci1").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_ventana = Format(Date.Parse(rs8a.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs8a.Fields("ret_sal_dom").Value) = False And rs8a.Fields("ret_sal_dom").Value.ToString <> "" Then

                                        If Format(Date.Parse(rs8a.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            inicio_ventana = Format(Date.Parse(SumarHoras(rs8a.Fields("dom_ci1").Value.ToString, rs8a.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If IsDBNull(rs8a.Fields("dom_ap1").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fin_ventana = Format(Date.Parse(rs8a.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If fin_ventana > inicio_ventana Then

                                    If fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And fin_ventana < fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Try

                                    ElseIf fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And inicio_ventana > fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Try
                                    End If
                                End If
                                If inicio_ventana > fecha_sistema Then
                                    pasada_cierre = False
                                    Exit Try
                                End If
                                If Not IsDBNull(rs8a.Fields("activo2").Value) AndAlso rs8a.Fields("activo2").Value.ToString = "True" Then Exit Try
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The label dia 7 marks Sunday. After this block the first window is
                            ' done and control moves to the second window.
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 1 - dia 7 - " & cuenta_m8 & " num_part: " & num_part_m8)

                        End Try
                    End If
                End If

                ' ACTIVO 2

                If IsDBNull(rs8a.Fields("activo2").Value) = False Then


                    ' The second window is reached only when the first hasn't returned True: when
                    ' window 1 is off or null, when today's block gave False, or True with window 2
                    ' active, or when it threw.
                    If rs8a.Fields("activo2").Value.ToString = "True" Then
                        ' Window 2 blocks differ from window 1 in one way: a False result leaves
                        ' with Exit Function, so it is final rather than passed on.
                        Try
                            ' Monday, second window, bounded by lun_ci2 and lun_ap2.
                            If dia_semana = DayOfWeek.Monday Then
                                If IsDBNull(rs8a.Fields("lun_ci2").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_ventana = Format(Date.Parse(rs8a.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                    ' The delay is the same ret_sal_lun field the first window
                                    ' uses, so one delay per day applies to both windows.
                                    If IsDBNull(rs8a.Fields("ret_sal_lun").Value) = False And rs8a.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs8a.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The start of window 2 after the delay is the
                                            ' SumarHoras result for lun_ci2 and ret_sal_lun.
                                            inicio_ventana = Format(Date.Parse(SumarHoras(rs8a.Fields("lun_ci2").Value.ToString, rs8a.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' A midnight lun_ap2 leaves fin_ventana as it was, which on a
                                ' Monday can be the lun_ap1 end read by the first window in this
                                ' call. A midnight lun_ci2 does the same to inicio_ventana.
                                If IsDBNull(rs8a.Fields("lun_ap2").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fin_ventana = Format(Date.Parse(rs8a.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Same-day test for the second window, with the same inclusive
                                ' bounds as the first.
                                If fin_ventana > inicio_ventana Then
                                    If fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And fin_ventana < fecha_sistema Then
                                        pasada_cierre = False
                                        ' Past the end of window 2: this False is returned
                                        ' straight away, with no further block consulted.
                                        Exit Function

                                    ElseIf fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And inicio_ventana > fecha_sistema Then
                                        ' Before the start of window 2: returned as False
                                        ' immediately.
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                ' For an overnight or end-less second window, only the start
                                ' decides.
                                If inicio_ventana > fecha_sistema Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                ' Inside the second window: True is returned.
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' Logged as activo 2 dia 1. After the log the remaining blocks run,
                            ' none matches, and the function returns False.
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 2 - dia 1 - " & cuenta_m8 & " num_part: " & num_part_m8)

                        End Try

                        Try
                            ' Tuesday, second window, reading mar_ci2 and mar_ap2 with the shared
                            ' ret_sal_mar delay.
                            If dia_semana = DayOfWeek.Tuesday Then
                                If IsDBNull(rs8a.Fields("mar_ci2").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_ventana = Format(Date.Parse(rs8a.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs8a.Fields("ret_sal_mar").Value) = False And rs8a.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs8a.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            inicio_ventana = Format(Date.Parse(SumarHoras(rs8a.Fields("mar_ci2").Value.ToString, rs8a.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If IsDBNull(rs8a.Fields("mar_ap2").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fin_ventana = Format(Date.Parse(rs8a.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                If fin_ventana > inicio_ventana Then
                                    If fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And fin_ventana < fecha_sistema Then
                                        ' With mar_ap2 at 17:00, a time of 17:30 returns False
                                        ' here.
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And inicio_ventana > fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If inicio_ventana > fecha_sistema Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                ' Tuesday's second window is active from its start through its
                                ' end, both included.
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The label dia 2 in the second-window log marks Tuesday.
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 2 - dia 2 - " & cuenta_m8 & " num_part: " & num_part_m8)

                        End Try

                        Try
                            ' Wednesday, second window, from mie_ci2 to mie_ap2.
                            If dia_semana = DayOfWeek.Wednesday Then
                                If IsDBNull(rs8a.Fields("mie_ci2").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_ventana = Format(Date.Parse(rs8a.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs8a.Fields("ret_sal_mie").Value) = False And rs8a.Fields("ret_sal_mie").Value.ToString <> "" Then
                                        ' A midnight ret_sal_mie leaves the mie_ci2 start
                                        ' unchanged.
                                        If Format(Date.Parse(rs8a.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            inicio_ventana = Format(Date.Parse(SumarHoras(rs8a.Fields("mie_ci2").Value.ToString, rs8a.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If IsDBNull(rs8a.Fields("mie_ap2").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fin_ventana = Format(Date.Parse(rs8a.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If fin_ventana > inicio_ventana Then
                                    If fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And fin_ventana < fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Function

                                    ElseIf fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And inicio_ventana > fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If inicio_ventana > fecha_sistema Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The label activo 2 dia 3 marks Wednesday's second window.
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 2 - dia 3 - " & cuenta_m8 & " num_part: " & num_part_m8)

                        End Try

                        Try
                            ' Thursday, second window, from jue_ci2 to jue_ap2.
                            If dia_semana = DayOfWeek.Thursday Then
                                If IsDBNull(rs8a.Fields("jue_ci2").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_ventana = Format(Date.Parse(rs8a.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs8a.Fields("ret_sal_jue").Value) = False And rs8a.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs8a.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            inicio_ventana = Format(Date.Parse(SumarHoras(rs8a.Fields("jue_ci2").Value.ToString, rs8a.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If IsDBNull(rs8a.Fields("jue_ap2").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fin_ventana = Format(Date.Parse(rs8a.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' With 13:00 to 17:00, a time of 12:00 returns False at the
                                ' before-start test and 15:00 returns True.
                                If fin_ventana > inicio_ventana Then
                                    If fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And fin_ventana < fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Function
                                    ElseIf fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And inicio_ventana > fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If inicio_ventana > fecha_sistema Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The label activo 2 dia 4 marks Thursday's second window.
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 2 - dia 4 - " & cuenta_m8 & " num_part: " & num_part_m8)

                        End Try

                        Try
                            ' Friday, second window, from vie_ci2 to vie_ap2 with the ret_sal_vie
                            ' delay.
                            If dia_semana = DayOfWeek.Friday Then
                                If IsDBNull(rs8a.Fields("vie_ci2").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_ventana = Format(Date.Parse(rs8a.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs8a.Fields("ret_sal_vie").Value) = False And rs8a.Fields("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs8a.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            inicio_ventana = Format(Date.Parse(SumarHoras(rs8a.Fields("vie_ci2").Value.ToString, rs8a.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If IsDBNull(rs8a.Fields("vie_ap2").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fin_ventana = Format(Date.Parse(rs8a.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If fin_ventana > inicio_ventana Then
                                    If fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And fin_ventana < fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Function

                                    ElseIf fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And inicio_ventana > fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                ' For an overnight second window of 20:00 to 02:00, a time of
                                ' 21:00 returns True and 01:00 returns False.
                                If inicio_ventana > fecha_sistema Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The label activo 2 dia 5 marks Friday's second window.
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 2 - dia 5 - " & cuenta_m8 & " num_part: " & num_part_m8)

                        End Try

                        Try
                            ' Saturday, second window, from sab_ci2 to sab_ap2.
                            If dia_semana = DayOfWeek.Saturday Then
                                If IsDBNull(rs8a.Fields("sab_ci2").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_ventana = Format(Date.Parse(rs8a.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs8a.Fields("ret_sal_sab").Value) = False And rs8a.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs8a.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            inicio_ventana = Format(Date.Parse(SumarHoras(rs8a.Fields("sab_ci2").Value.ToString, rs8a.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If IsDBNull(rs8a.Fields("sab_ap2").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fin_ventana = Format(Date.Parse(rs8a.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' As in the first window, an end not after the start skips the end
                                ' check entirely.
                                If fin_ventana > inicio_ventana Then
                                    If fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And fin_ventana < fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Function

                                    ElseIf fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And inicio_ventana > fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If inicio_ventana > fecha_sistema Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The label activo 2 dia 6 marks Saturday's second window.
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 2 - dia 6 - " & cuenta_m8 & " num_part: " & num_part_m8)

                        End Try

                        ' Sunday's second window. This is the last block, so any path that leaves
                        ' it without returning ends at the Close below.
                        Try
                            If dia_semana = 7 Then
                                If IsDBNull(rs8a.Fields("dom_ci2").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    inicio_ventana = Format(Date.Parse(rs8a.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs8a.Fields("ret_sal_dom").Value) = False And rs8a.Fields("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(Date.Parse(rs8a.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            inicio_ventana = Format(Date.Parse(SumarHoras(rs8a.Fields("dom_ci2").Value.ToString, rs8a.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If

                                ' dom_ap2 is read only when its time isn't 00:00:00.
                                If IsDBNull(rs8a.Fields("dom_ap2").Value) = False AndAlso Format(Date.Parse(rs8a.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    fin_ventana = Format(Date.Parse(rs8a.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If fin_ventana > inicio_ventana Then
                                    If fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And fin_ventana < fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Function

                                    ElseIf fecha_sistema <= Format(Date.Parse("23:59:59"), "HH:mm:ss") And inicio_ventana > fecha_sistema Then
                                        pasada_cierre = False
                                        Exit Function
                                    End If
                                End If
                                If inicio_ventana > fecha_sistema Then
                                    pasada_cierre = False
                                    Exit Function
                                End If
                                pasada_cierre = True
                                Exit Function
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            ' The label activo 2 dia 7 marks Sunday's second window; its text has
                            ' extra spaces after dia 7.
                            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre - activo 2 - dia 7     - " & cuenta_m8 & " num_part: " & num_part_m8)

                        End Try
                    End If
                End If

            End If
            ' Normal-path close, reached when no row was found, when both windows were off, or
            ' when window 1 gave False and window 2 was off or threw.
            rs8a.Close()
            ' Explicit False for every fall-through; no path that reaches this line has set True.
            pasada_cierre = False

        Catch ex As Exception
            ' Outer failure, such as the query or an activo column read failing. The result stays
            ' False because True is never left set.
            Err.Clear()
            ' rs8a was created with New and is set to Nothing only in this block, so it is still
            ' an object here.
            If rs8a IsNot Nothing Then
                ' A State above 0 means ADODB reports the recordset as open (adStateOpen is 1), so
                ' Close is called only after a successful Open.
                If rs8a.State > 0 Then
                    rs8a.Filter = ""
                    rs8a.Close()
                End If
                ' Releases the reference; nothing later in this call uses rs8a.
                rs8a = Nothing
            End If
            ' The first log entry carries the account and partition for tracing.
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - Pasada Cierre -  -  Cuenta - " & cuenta_m8 & " num_part - " & num_part_m8)
            ' The second log entry repeats the same message under the function label alone.
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - pasada_cierre")
        Finally
            If Not rs8a Is Nothing AndAlso rs8a.State > 0 Then rs8a.Close()
        End Try
    End Function

End Module
