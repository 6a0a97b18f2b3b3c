' Decides, for one account and partition, whether the current time of day falls inside the window
' that the horario table sets for today; it returns True when it does and False otherwise.
' pasada_cierre reads the single matching horario row and picks today's columns by weekday. It
' tests shift 1 (activo1) first and then, from the Salida label, shift 2 (activo2), using the same
' time rules for both. When activo2 is "True", every path through shift 1 continues into shift 2,
' so shift 2 supplies the answer; shift 1 then matters only through the hora_entrada and
' hora_salida values it leaves behind.
Partial Module Module2_4

    ''' <summary>
    ''' Returns True only from a passing day test: in shift 1 when shift 2 is not active, or in
    ''' shift 2. It returns False when no horario row matches, when no shift is active, when the
    ''' deciding shift's test fails, or when an error stops that test. Errors caught inside are
    ''' logged through errors_log and not rethrown.
    ''' </summary>
    Private Function pasada_cierre(ByVal cuenta_m4 As String, ByVal num_part_m4 As String) As Boolean
        ' The recordset is opened once and read by every day block of both shifts. It is closed at
        ' the end of the outer Try on the normal path, in the Catch after a failure, or at Salida2
        ' after a jump that skips both.
        Dim rs_pas_cierre As New ADODB.Recordset
        ' hora_entrada and hora_salida are shared by both shifts and never reset between them, so
        ' a null or midnight column leaves whatever an earlier step stored. Before any assignment
        ' each holds the Date default, midnight. All three variables carry only a time of day, so
        ' comparisons between them ignore the date.
        Dim hora_salida, hora_entrada, hora_actual As DateTime
        ' dia_semana decides which one of the seven day blocks in each shift does any work.
        Dim dia_semana As Integer
        ' False is the starting answer and stays so unless a day test assigns True.
        pasada_cierre = False
        Try
            ' With FirstDayOfWeek.Monday, Weekday returns 1 for Monday up to 7 for Sunday. Day 1
            ' reads the lun columns, 2 mar, 3 mie, 4 jue, 5 vie, 6 sab and 7 dom.
            dia_semana = Weekday(Now, FirstDayOfWeek.Monday)
            ' Converting to UTC and back gives the local time again. Formatting to HH:mm:ss and
            ' assigning the string to a DateTime drops the date, so 2 p.m. on any day becomes
            ' 14:00:00. Every schedule time below goes through the same Format, so the comparisons
            ' see clock times only.
            hora_actual = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
            ' Each value has its single quotes doubled before it is placed between quotes in the
            ' SQL text; for example, 12'3 becomes 12''3. The row is opened read-only on the
            ' connection dbs, and only the first matching row is ever read.
            rs_pas_cierre.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m4, "'", "''") & "' and num_part = '" & Replace(num_part_m4, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' When no row matches, both shift tests are skipped, the recordset is closed below,
            ' and the function returns False.
            If Not rs_pas_cierre.EOF Then
                'activo 1
                If Not IsDBNull(rs_pas_cierre.Fields("activo1").Value) Then
                    ' Shift 1 runs only when activo1 reads exactly "True" as text. A null or any
                    ' other value skips it and goes on to Salida.
                    If rs_pas_cierre.Fields("activo1").Value.ToString = "True" Then
                        ' Seven Try blocks follow, one per weekday, and only the one whose number
                        ' equals dia_semana does any work. Each block has its own Catch, so a bad
                        ' value is logged and control falls through the remaining blocks to
                        ' Salida.
                        Try
                            If dia_semana = 1 Then
                                ' A ci1 time counts only when it is present and not exactly
                                ' 00:00:00; midnight is treated as no time set, and hora_entrada
                                ' keeps its previous value (midnight on this first pass).
                                ' DateTime.Parse throws on text it cannot read, and this block's
                                ' Catch handles that.
                                If Not IsDBNull(rs_pas_cierre.Fields("lun_ci1").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_entrada = Format(DateTime.Parse(rs_pas_cierre.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                    ' Both sides of And are evaluated. For a null field, DBNull's
                                    ' ToString gives an empty string, so the test simply fails
                                    ' rather than throwing.
                                    If Not IsDBNull(rs_pas_cierre.Fields("ret_sal_lun").Value) And rs_pas_cierre.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_pas_cierre.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' A non-midnight ret_sal_lun replaces hora_entrada
                                            ' with what SumarHoras returns for the lun_ci1 text
                                            ' and the ret_sal_lun text, parsed again and cut to
                                            ' its time of day. If SumarHoras returns text that
                                            ' DateTime.Parse cannot read, the Catch below takes
                                            ' over.
                                            hora_entrada = Format(DateTime.Parse(SumarHoras(rs_pas_cierre.Fields("lun_ci1").Value.ToString, rs_pas_cierre.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_pas_cierre.Fields("lun_ap1").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' hora_salida comes from lun_ap1 under the same
                                    ' present-and-not-midnight rule. With no usable lun_ap1 it
                                    ' stays at midnight here, and since midnight is never later
                                    ' than hora_entrada, the window test below is skipped.
                                    hora_salida = Format(DateTime.Parse(rs_pas_cierre.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' A hora_salida later than hora_entrada marks a window inside one
                                ' day, and any time outside it is False. Example: with entrada
                                ' 13:00 and salida 15:00, 16:00 gives False at the first branch
                                ' and 12:00 gives False at the second.
                                If hora_salida > hora_entrada Then
                                    Dim hora_final As DateTime
                                    ' Upper bound for both branches. Both require the current time
                                    ' to be at or before 23:59:59, so they apply at every second,
                                    ' that one included.
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    ' A time equal to hora_salida is not later than it, so it
                                    ' passes on toward True; the window includes both of its ends.
                                    If hora_actual <= hora_final And hora_salida < hora_actual Then
                                        pasada_cierre = False : GoTo Salida
                                    ElseIf hora_actual <= hora_final And hora_entrada > hora_actual Then
                                        pasada_cierre = False : GoTo Salida
                                    End If
                                End If
                                ' Control gets here from inside a same-day window, or when
                                ' hora_salida is not after hora_entrada (for example entrada
                                ' 20:00, salida 08:00). In that second case only hora_entrada
                                ' matters: 21:00 gives True, while 07:00 gives False because 20:00
                                ' is still ahead.
                                If hora_entrada > hora_actual Then
                                    ' A False from shift 1 still goes to Salida, so an active
                                    ' shift 2 can still produce True.
                                    pasada_cierre = False : GoTo Salida
                                Else
                                    ' A shift-1 True jumps to Salida2 and ends the function at
                                    ' once when shift 2 is not active; with shift 2 active, shift 2
                                    ' gives the answer.
                                    If Not IsDBNull(rs_pas_cierre.Fields("activo2").Value) AndAlso rs_pas_cierre.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True : GoTo Salida2
                                End If
                            End If
                        Catch ex As Exception
                            ' Err.Clear resets the Visual Basic Err object after the exception is
                            ' caught. The message is then logged with the day, account and
                            ' partition, and execution carries on into the next Try.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.4 - Pasada Cierre - Activo 1 -  Dia 1 -  Cuenta - " & cuenta_m4 & " num_part - " & num_part_m4)
                        End Try
                        ' Tuesday, dia_semana 2, runs the Monday test on mar_ci1, ret_sal_mar and
                        ' mar_ap1; on any run only one of the seven blocks matches.
                        Try
                            If dia_semana = 2 Then
                                ' Example: mar_ci1 09:00 with ret_sal_mar empty and mar_ap1 18:00
                                ' forms a same-day window, so 10:30 yields True and 18:30 yields
                                ' False at the hora_salida branch.
                                If Not IsDBNull(rs_pas_cierre.Fields("mar_ci1").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_entrada = Format(DateTime.Parse(rs_pas_cierre.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_pas_cierre.Fields("ret_sal_mar").Value) And rs_pas_cierre.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        Format(DateTime.Parse(rs_pas_cierre.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss")
                                        If Format(DateTime.Parse(rs_pas_cierre.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_entrada = Format(DateTime.Parse(SumarHoras(rs_pas_cierre.Fields("mar_ci1").Value.ToString, rs_pas_cierre.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_pas_cierre.Fields("mar_ap1").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_salida = Format(DateTime.Parse(rs_pas_cierre.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If hora_salida > hora_entrada Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= hora_final And hora_salida < hora_actual Then
                                        pasada_cierre = False : GoTo Salida
                                    ElseIf hora_actual <= hora_final And hora_entrada > hora_actual Then
                                        pasada_cierre = False : GoTo Salida
                                    End If
                                End If
                                ' When mar_ap1 is not after hora_entrada, this is the only test
                                ' left: any time from hora_entrada up to 23:59:59 gives True.
                                If hora_entrada > hora_actual Then
                                    pasada_cierre = False : GoTo Salida
                                Else
                                    If Not IsDBNull(rs_pas_cierre.Fields("activo2").Value) AndAlso rs_pas_cierre.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True : GoTo Salida2
                                End If
                            End If
                        Catch ex As Exception
                            ' The log text names shift 1 and day 2 together with the account and
                            ' partition, which lets a bad Tuesday value be traced to its row.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.4 - Pasada Cierre - Activo 1 -  Dia 2 -  Cuenta - " & cuenta_m4 & " num_part - " & num_part_m4)
                        End Try
                        Try
                            ' Wednesday, dia_semana 3, reads mie_ci1, ret_sal_mie and mie_ap1.
                            If dia_semana = 3 Then
                                ' Example with no usable mie_ci1 and mie_ap1 06:00: hora_entrada
                                ' stays at midnight and the window runs from midnight to 06:00, so
                                ' 05:00 yields True and 07:00 yields False.
                                If Not IsDBNull(rs_pas_cierre.Fields("mie_ci1").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_entrada = Format(DateTime.Parse(rs_pas_cierre.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                    ' ret_sal_mie is read only inside the mie_ci1 branch, so it is
                                    ' ignored whenever mie_ci1 is null or midnight.
                                    If Not IsDBNull(rs_pas_cierre.Fields("ret_sal_mie").Value) And rs_pas_cierre.Fields("ret_sal_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_pas_cierre.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_entrada = Format(DateTime.Parse(SumarHoras(rs_pas_cierre.Fields("mie_ci1").Value.ToString, rs_pas_cierre.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_pas_cierre.Fields("mie_ap1").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_salida = Format(DateTime.Parse(rs_pas_cierre.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If hora_salida > hora_entrada Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= hora_final And hora_salida < hora_actual Then
                                        pasada_cierre = False : GoTo Salida
                                    ElseIf hora_actual <= hora_final And hora_entrada > hora_actual Then
                                        pasada_cierre = False : GoTo Salida
                                    End If
                                End If
                                If hora_entrada > hora_actual Then
                                    pasada_cierre = False : GoTo Salida
                                Else
                                    If Not IsDBNull(rs_pas_cierre.Fields("activo2").Value) AndAlso rs_pas_cierre.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True : GoTo Salida2
                                End If
                            End If
                        Catch ex As Exception
                            ' From this day on, the log text uses a shorter format: the function
                            ' name, the shift and day, then the account and num_part.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_cierre - activo 1 - dia 3 - " & cuenta_m4 & " num_part: " & num_part_m4)
                        End Try
                        Try
                            ' Thursday, dia_semana 4, reads jue_ci1, ret_sal_jue and jue_ap1.
                            If dia_semana = 4 Then
                                ' Example with neither jue_ci1 nor jue_ap1 usable: both stay at
                                ' midnight, no window applies, and hora_entrada is never later
                                ' than the time. The day therefore answers True at every second
                                ' unless activo2 is "True".
                                If Not IsDBNull(rs_pas_cierre.Fields("jue_ci1").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_entrada = Format(DateTime.Parse(rs_pas_cierre.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_pas_cierre.Fields("ret_sal_jue").Value) And rs_pas_cierre.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_pas_cierre.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_entrada = Format(DateTime.Parse(SumarHoras(rs_pas_cierre.Fields("jue_ci1").Value.ToString, rs_pas_cierre.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_pas_cierre.Fields("jue_ap1").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_salida = Format(DateTime.Parse(rs_pas_cierre.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If hora_salida > hora_entrada Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= hora_final And hora_salida < hora_actual Then
                                        pasada_cierre = False : GoTo Salida
                                    ElseIf hora_actual <= hora_final And hora_entrada > hora_actual Then
                                        pasada_cierre = False : GoTo Salida
                                    End If
                                End If
                                ' A time exactly equal to hora_entrada is not later than it, so
                                ' True begins at that second; for example, 22:00:00 against a
                                ' jue_ci1 of 22:00.
                                If hora_entrada > hora_actual Then
                                    pasada_cierre = False : GoTo Salida
                                Else
                                    If Not IsDBNull(rs_pas_cierre.Fields("activo2").Value) AndAlso rs_pas_cierre.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True : GoTo Salida2
                                End If
                            End If
                        Catch ex As Exception
                            ' A parse failure on any Thursday column lands here; the remaining
                            ' blocks do not match, so shift 2 is tried at Salida.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_cierre - activo 1 - dia 4 - " & cuenta_m4 & " num_part: " & num_part_m4)
                        End Try
                        Try
                            ' Friday, dia_semana 5, reads vie_ci1, ret_sal_vie and vie_ap1.
                            If dia_semana = 5 Then
                                If Not IsDBNull(rs_pas_cierre.Fields("vie_ci1").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_entrada = Format(DateTime.Parse(rs_pas_cierre.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_pas_cierre.Fields("ret_sal_vie").Value) And rs_pas_cierre.Fields("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_pas_cierre.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_entrada = Format(DateTime.Parse(SumarHoras(rs_pas_cierre.Fields("vie_ci1").Value.ToString, rs_pas_cierre.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_pas_cierre.Fields("vie_ap1").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_salida = Format(DateTime.Parse(rs_pas_cierre.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example with vie_ci1 and vie_ap1 both 10:00: hora_salida is not
                                ' later, the window is skipped, and the answer is False before
                                ' 10:00 and True from 10:00 to the end of the day.
                                If hora_salida > hora_entrada Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= hora_final And hora_salida < hora_actual Then
                                        pasada_cierre = False : GoTo Salida
                                    ElseIf hora_actual <= hora_final And hora_entrada > hora_actual Then
                                        pasada_cierre = False : GoTo Salida
                                    End If
                                End If
                                If hora_entrada > hora_actual Then
                                    pasada_cierre = False : GoTo Salida
                                Else
                                    If Not IsDBNull(rs_pas_cierre.Fields("activo2").Value) AndAlso rs_pas_cierre.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True : GoTo Salida2
                                End If
                            End If
                        Catch ex As Exception
                            ' The log names shift 1 and day 5; the function result stays False
                            ' unless shift 2 later passes.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_cierre - activo 1 - dia 5 - " & cuenta_m4 & " num_part: " & num_part_m4)
                        End Try
                        Try
                            ' Saturday, dia_semana 6, reads sab_ci1, ret_sal_sab and sab_ap1.
                            If dia_semana = 6 Then
                                If Not IsDBNull(rs_pas_cierre.Fields("sab_ci1").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_entrada = Format(DateTime.Parse(rs_pas_cierre.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_pas_cierre.Fields("ret_sal_sab").Value) And rs_pas_cierre.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_pas_cierre.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_entrada = Format(DateTime.Parse(SumarHoras(rs_pas_cierre.Fields("sab_ci1").Value.ToString, rs_pas_cierre.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_pas_cierre.Fields("sab_ap1").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_salida = Format(DateTime.Parse(rs_pas_cierre.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: sab_ci1 08:00, sab_ap1 12:00 and a time of 12:00:00 is
                                ' neither after hora_salida nor before hora_entrada, so it gives
                                ' True; 12:00:01 gives False.
                                If hora_salida > hora_entrada Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= hora_final And hora_salida < hora_actual Then
                                        pasada_cierre = False : GoTo Salida
                                    ElseIf hora_actual <= hora_final And hora_entrada > hora_actual Then
                                        pasada_cierre = False : GoTo Salida
                                    End If
                                End If
                                If hora_entrada > hora_actual Then
                                    pasada_cierre = False : GoTo Salida
                                Else
                                    If Not IsDBNull(rs_pas_cierre.Fields("activo2").Value) AndAlso rs_pas_cierre.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True : GoTo Salida2
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_cierre - activo 1 - dia 6 - " & cuenta_m4 & " num_part: " & num_part_m4)
                        End Try
                        Try
                            ' Sunday is 7 because the week starts on Monday. This is the last
                            ' shift-1 block, and any path that does not jump out ends here and
                            ' continues at Salida.
                            If dia_semana = 7 Then
                                If Not IsDBNull(rs_pas_cierre.Fields("dom_ci1").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_entrada = Format(DateTime.Parse(rs_pas_cierre.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_pas_cierre.Fields("ret_sal_dom").Value) And rs_pas_cierre.Fields("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_pas_cierre.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_entrada = Format(DateTime.Parse(SumarHoras(rs_pas_cierre.Fields("dom_ci1").Value.ToString, rs_pas_cierre.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_pas_cierre.Fields("dom_ap1").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_salida = Format(DateTime.Parse(rs_pas_cierre.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                End If
                                If hora_salida > hora_entrada Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= hora_final And hora_salida < hora_actual Then
                                        pasada_cierre = False : GoTo Salida
                                    ElseIf hora_actual <= hora_final And hora_entrada > hora_actual Then
                                        pasada_cierre = False : GoTo Salida
                                    End If
                                End If
                                If hora_entrada > hora_actual Then
                                    pasada_cierre = False : GoTo Salida
                                Else
                                    If Not IsDBNull(rs_pas_cierre.Fields("activo2").Value) AndAlso rs_pas_cierre.Fields("activo2").Value.ToString = "True" Then Exit Try
                                    pasada_cierre = True : GoTo Salida2
                                End If
                            End If
                        Catch ex As Exception
                            ' After this Catch, shift 1 is over and control reaches Salida with
                            ' the answer still False.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_cierre - activo 1 - dia 7 - " & cuenta_m4 & " num_part: " & num_part_m4)
                        End Try
                    End If
                End If
' Reached in four cases: shift 1 is inactive, shift 1 reported not past closing, shift 1 found
' closing passed with shift 2 active, or shift 1
' raised an error. In every one of these cases pasada_cierre is still False here.
Salida:         If Not IsDBNull(rs_pas_cierre.Fields("activo2").Value) Then
                    ' Shift 2 runs only when activo2 reads exactly "True"; otherwise the function
                    ' goes straight to the Close at the end of the Try.
                    If rs_pas_cierre.Fields("activo2").Value.ToString = "True" Then
                        ' The seven shift-2 blocks mirror shift 1 using the ci2 and ap2 columns.
                        ' Here a False no longer goes to Salida; every decision, True or False,
                        ' jumps to Salida2.
                        Try
                            If dia_semana = 1 Then
                                ' hora_entrada is not reset first, so a null or midnight lun_ci2
                                ' leaves the value from shift 1's Monday block, or midnight if
                                ' shift 1 set none.
                                If Not IsDBNull(rs_pas_cierre.Fields("lun_ci2").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_entrada = Format(DateTime.Parse(rs_pas_cierre.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                    ' ret_sal_lun is the same column shift 1 used, so one value
                                    ' adjusts both lun_ci1 and lun_ci2.
                                    If Not IsDBNull(rs_pas_cierre.Fields("ret_sal_lun").Value) And rs_pas_cierre.Fields("ret_sal_lun").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_pas_cierre.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_entrada = Format(DateTime.Parse(SumarHoras(rs_pas_cierre.Fields("lun_ci2").Value.ToString, rs_pas_cierre.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_pas_cierre.Fields("lun_ap2").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' A missing lun_ap2 keeps the shift-1 hora_salida. Example:
                                    ' lun_ci1 08:00, lun_ap1 12:00, lun_ci2 14:00 and no lun_ap2
                                    ' leaves entrada 14:00 and salida 12:00, which is no window,
                                    ' so 13:00 is False and 15:00 is True.
                                    hora_salida = Format(DateTime.Parse(rs_pas_cierre.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If hora_salida > hora_entrada Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= hora_final And hora_salida < hora_actual Then
                                        pasada_cierre = False : GoTo Salida2
                                    ElseIf hora_actual <= hora_final And hora_entrada > hora_actual Then
                                        pasada_cierre = False : GoTo Salida2
                                    End If
                                End If
                                If hora_entrada > hora_actual Then
                                    pasada_cierre = False : GoTo Salida2
                                Else
                                    ' Shift 2's True is final; nothing later can change it.
                                    pasada_cierre = True : GoTo Salida2
                                End If
                            End If
                        Catch ex As Exception
                            ' After a logged error the remaining day tests do not match, so
                            ' control reaches the Close at the end of the Try and the answer is
                            ' False, even if shift 1 had passed.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_cierre - activo 2 - dia 1 - " & cuenta_m4 & " num_part: " & num_part_m4)
                        End Try
                        Try
                            ' Tuesday in shift 2 reads mar_ci2, ret_sal_mar and mar_ap2.
                            If dia_semana = 2 Then
                                ' Example with shift 1 inactive: both times start at midnight, so
                                ' mar_ci2 20:00 and mar_ap2 06:00 give False from midnight to
                                ' 19:59:59 and True from 20:00 on.
                                If Not IsDBNull(rs_pas_cierre.Fields("mar_ci2").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_entrada = Format(DateTime.Parse(rs_pas_cierre.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                    ' ret_sal_mar is shared with shift 1's Tuesday test.
                                    If Not IsDBNull(rs_pas_cierre.Fields("ret_sal_mar").Value) And rs_pas_cierre.Fields("ret_sal_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_pas_cierre.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_entrada = Format(DateTime.Parse(SumarHoras(rs_pas_cierre.Fields("mar_ci2").Value.ToString, rs_pas_cierre.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_pas_cierre.Fields("mar_ap2").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_salida = Format(DateTime.Parse(rs_pas_cierre.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If hora_salida > hora_entrada Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= hora_final And hora_salida < hora_actual Then
                                        pasada_cierre = False : GoTo Salida2
                                    ElseIf hora_actual <= hora_final And hora_entrada > hora_actual Then
                                        pasada_cierre = False : GoTo Salida2
                                    End If
                                End If
                                If hora_entrada > hora_actual Then
                                    pasada_cierre = False : GoTo Salida2
                                Else
                                    pasada_cierre = True : GoTo Salida2
                                End If
                            End If
                        Catch ex As Exception
                            ' The log names shift 2 and day 2; the function then returns False.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_cierre - activo 2 - dia 2 - " & cuenta_m4 & " num_part: " & num_part_m4)
                        End Try
                        Try
                            ' Wednesday in shift 2 reads mie_ci2, ret_sal_mie and mie_ap2.
                            If dia_semana = 3 Then
                                If Not IsDBNull(rs_pas_cierre.Fields("mie_ci2").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_entrada = Format(DateTime.Parse(rs_pas_cierre.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_pas_cierre.Fields("ret_sal_mie").Value) And rs_pas_cierre.Fields("ret_sal_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_pas_cierre.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_entrada = Format(DateTime.Parse(SumarHoras(rs_pas_cierre.Fields("mie_ci2").Value.ToString, rs_pas_cierre.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_pas_cierre.Fields("mie_ap2").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_salida = Format(DateTime.Parse(rs_pas_cierre.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: mie_ci2 15:00 and mie_ap2 17:00 replace both shift-1
                                ' values, so 16:00 is True while 14:59 and 17:01 are False.
                                If hora_salida > hora_entrada Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= hora_final And hora_salida < hora_actual Then
                                        pasada_cierre = False : GoTo Salida2
                                    ElseIf hora_actual <= hora_final And hora_entrada > hora_actual Then
                                        pasada_cierre = False : GoTo Salida2
                                    End If
                                End If
                                If hora_entrada > hora_actual Then
                                    pasada_cierre = False : GoTo Salida2
                                Else
                                    pasada_cierre = True : GoTo Salida2
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_cierre - activo 2 - dia 3 - " & cuenta_m4 & " num_part: " & num_part_m4)
                        End Try
                        Try
                            ' Thursday in shift 2 reads jue_ci2, ret_sal_jue and jue_ap2.
                            If dia_semana = 4 Then
                                ' The field is turned into text and read by DateTime.Parse using
                                ' the current culture, so the stored value must read as a time in
                                ' that culture, or this block's Catch logs it.
                                If Not IsDBNull(rs_pas_cierre.Fields("jue_ci2").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_entrada = Format(DateTime.Parse(rs_pas_cierre.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_pas_cierre.Fields("ret_sal_jue").Value) And rs_pas_cierre.Fields("ret_sal_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_pas_cierre.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_entrada = Format(DateTime.Parse(SumarHoras(rs_pas_cierre.Fields("jue_ci2").Value.ToString, rs_pas_cierre.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_pas_cierre.Fields("jue_ap2").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_salida = Format(DateTime.Parse(rs_pas_cierre.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If hora_salida > hora_entrada Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= hora_final And hora_salida < hora_actual Then
                                        pasada_cierre = False : GoTo Salida2
                                    ElseIf hora_actual <= hora_final And hora_entrada > hora_actual Then
                                        pasada_cierre = False : GoTo Salida2
                                    End If
                                End If
                                ' With jue_ap2 not after hora_entrada, True starts at hora_entrada
                                ' and lasts to the end of the day.
                                If hora_entrada > hora_actual Then
                                    pasada_cierre = False : GoTo Salida2
                                Else
                                    pasada_cierre = True : GoTo Salida2
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_cierre - activo 2 - dia 4 - " & cuenta_m4 & " num_part: " & num_part_m4)
                        End Try
                        Try
                            ' Friday in shift 2 reads vie_ci2, ret_sal_vie and vie_ap2.
                            If dia_semana = 5 Then
                                If Not IsDBNull(rs_pas_cierre.Fields("vie_ci2").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_entrada = Format(DateTime.Parse(rs_pas_cierre.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_pas_cierre.Fields("ret_sal_vie").Value) And rs_pas_cierre.Fields("ret_sal_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_pas_cierre.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_entrada = Format(DateTime.Parse(SumarHoras(rs_pas_cierre.Fields("vie_ci2").Value.ToString, rs_pas_cierre.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_pas_cierre.Fields("vie_ap2").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' A vie_ap2 of exactly 00:00:00 is treated the same as null
                                    ' and keeps the earlier hora_salida.
                                    hora_salida = Format(DateTime.Parse(rs_pas_cierre.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If hora_salida > hora_entrada Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= hora_final And hora_salida < hora_actual Then
                                        pasada_cierre = False : GoTo Salida2
                                    ElseIf hora_actual <= hora_final And hora_entrada > hora_actual Then
                                        pasada_cierre = False : GoTo Salida2
                                    End If
                                End If
                                If hora_entrada > hora_actual Then
                                    pasada_cierre = False : GoTo Salida2
                                Else
                                    pasada_cierre = True : GoTo Salida2
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_cierre - activo 2 - dia 5 - " & cuenta_m4 & " num_part: " & num_part_m4)
                        End Try
                        Try
                            ' Saturday in shift 2 reads sab_ci2, ret_sal_sab and sab_ap2.
                            If dia_semana = 6 Then
                                If Not IsDBNull(rs_pas_cierre.Fields("sab_ci2").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_entrada = Format(DateTime.Parse(rs_pas_cierre.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_pas_cierre.Fields("ret_sal_sab").Value) And rs_pas_cierre.Fields("ret_sal_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_pas_cierre.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_entrada = Format(DateTime.Parse(SumarHoras(rs_pas_cierre.Fields("sab_ci2").Value.ToString, rs_pas_cierre.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_pas_cierre.Fields("sab_ap2").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_salida = Format(DateTime.Parse(rs_pas_cierre.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                ' As in shift 1, a same-day window gives True only between
                                ' hora_entrada and hora_salida inclusive. Example: sab_ci2 16:00
                                ' and sab_ap2 20:00 give True at 20:00:00 and False at 20:00:01.
                                If hora_salida > hora_entrada Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= hora_final And hora_salida < hora_actual Then
                                        pasada_cierre = False : GoTo Salida2
                                    ElseIf hora_actual <= hora_final And hora_entrada > hora_actual Then
                                        pasada_cierre = False : GoTo Salida2
                                    End If
                                End If
                                If hora_entrada > hora_actual Then
                                    pasada_cierre = False : GoTo Salida2
                                Else
                                    pasada_cierre = True : GoTo Salida2
                                End If
                            End If
                        Catch ex As Exception
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_cierre - activo 2 - dia 6 - " & cuenta_m4 & " num_part: " & num_part_m4)
                        End Try
                        Try
                            ' Sunday in shift 2 reads dom_ci2, ret_sal_dom and dom_ap2.
                            If dia_semana = 7 Then
                                If Not IsDBNull(rs_pas_cierre.Fields("dom_ci2").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_entrada = Format(DateTime.Parse(rs_pas_cierre.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_pas_cierre.Fields("ret_sal_dom").Value) And rs_pas_cierre.Fields("ret_sal_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_pas_cierre.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_entrada = Format(DateTime.Parse(SumarHoras(rs_pas_cierre.Fields("dom_ci2").Value.ToString, rs_pas_cierre.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_pas_cierre.Fields("dom_ap2").Value) AndAlso Format(DateTime.Parse(rs_pas_cierre.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_salida = Format(DateTime.Parse(rs_pas_cierre.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                End If
                                If hora_salida > hora_entrada Then
                                    Dim hora_final As DateTime
                                    hora_final = Format(DateTime.Parse("23:59:59"), "HH:mm:ss")
                                    If hora_actual <= hora_final And hora_salida < hora_actual Then
                                        pasada_cierre = False : GoTo Salida2
                                    ElseIf hora_actual <= hora_final And hora_entrada > hora_actual Then
                                        pasada_cierre = False : GoTo Salida2
                                    End If
                                End If
                                If hora_entrada > hora_actual Then
                                    pasada_cierre = False : GoTo Salida2
                                Else
                                    pasada_cierre = True : GoTo Salida2
                                End If
                            End If
                        Catch ex As Exception
                            ' This is the last shift-2 block; after it, or after its Catch,
                            ' control leaves both shift tests and reaches the Close at the end of
                            ' the Try.
                            Err.Clear()
                            errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_cierre - activo 2 - dia 7     - " & cuenta_m4 & " num_part: " & num_part_m4)
                        End Try
                    End If
                End If
            End If
            ' This is the normal end of the Try. It is reached when no row matched, when shift 2
            ' is not active and shift 1 gave no True, or when shift 2 ended in a logged error.
            rs_pas_cierre.Close()
            ' The answer here is always False, because every True assignment jumps to Salida2
            ' before reaching this point.
            pasada_cierre = False
        Catch ex As Exception
            ' Only errors outside the day blocks come here, such as a failing Open or a failing
            ' read of activo1 or activo2 at the shift gates.
            Err.Clear()
            ' The filter is cleared and the recordset closed only if it is still open, because the
            ' failure may have happened before or after Open succeeded.
            If Not rs_pas_cierre Is Nothing Then
                ' State above zero means the recordset is still open, because adStateClosed is 0.
                If rs_pas_cierre.State > 0 Then
                    rs_pas_cierre.Filter = ("")
                    rs_pas_cierre.Close()
                End If
                ' Setting the variable to Nothing makes the check at Salida2 skip its Close, since
                ' control falls through to Salida2 after this Catch.
                rs_pas_cierre = Nothing
            End If
            ' The error is logged twice, once with the account and partition and once with only
            ' the function name.
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - Pasada Cierre -  -  Cuenta - " & cuenta_m4 & " num_part - " & num_part_m4)
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - pasada_cierre")
        End Try
' Common exit for every decision made inside a shift. Jumps here bypass the closing False, and
' are the only way here with the recordset still open.
Salida2:
        ' AndAlso keeps State from being read when the Catch has set the variable to Nothing.
        ' After the normal Close, State is 0 and nothing more happens.
        If Not rs_pas_cierre Is Nothing AndAlso rs_pas_cierre.State > 0 Then rs_pas_cierre.Close()
    End Function

End Module
