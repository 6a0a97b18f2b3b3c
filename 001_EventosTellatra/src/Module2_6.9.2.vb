''' <summary>
''' Decides, for one cuenta_mst and num_part pair, whether the current local time of day already
''' lies past a start or end time configured for today in the horario table. The single function
''' loads the matching row, picks today's columns by weekday number, and checks up to two daily
''' windows in order: window 1 when activo1 reads "True", then window 2 when activo2 reads "True".
''' Window 1 can hand the decision to window 2 with GoTo activo2, and every True result jumps to the
''' salir label, which closes the recordset. Both windows write the same two Date variables for
''' their bounds, so a bound set while checking window 1 is still there when window 2 is checked.
''' </summary>
Module Module2_6
    ''' <summary>
    ''' Returns True as soon as one window check succeeds for today. Returns False when no row
    ''' matches, neither flag reads "True", no check succeeds, or the outer Catch runs. Both
    ''' arguments go into the SQL text after their single quotes are doubled, so an argument such as
    ''' 12'A is sent as 12''A.
    ''' </summary>
    Private Function pasada_apert(cuenta_m6 As String, num_part_m6 As String) As Boolean
        ' These hold the start and end of whichever window is being checked. Until a column fills
        ' them they keep Date's default, midnight of 1/1/0001. That default compares earlier than
        ' any later time of day, so an unfilled bound makes a "< hora_local" test true.
        Dim intervalo1_inicio, intervalo1_final As Date
        Dim hora_local As Date
        Dim diaa As Integer
        ' Opened once for the query. It is closed after the last window check on the False path,
        ' in the outer Catch, or at salir after a True jump.
        Dim horario_f As New ADODB.Recordset

        ' The default result. It stays False when the outer Catch runs or when control falls
        ' through every check.
        pasada_apert = False

        Try
            ' With Monday as the first day, Weekday gives 1 for Monday through 7 for Sunday.
            ' Exactly one of the seven day blocks in each window section can match this value.
            diaa = Weekday(Now, FirstDayOfWeek.Monday)
            ' Now is converted to UTC and then back to local time, so the value used below is
            ' local time again.
            Dim utcTime As Date = Now
            utcTime = utcTime.ToUniversalTime()
            ' Assigning the "HH:mm:ss" text to a Date drops the calendar date and keeps only the
            ' time of day. Every window bound below is built the same way, so all comparisons are
            ' between times of day. For example, at 14:05:30 on any date hora_local holds 14:05:30
            ' and is compared against bounds such as 08:00:00.
            hora_local = Format(utcTime.ToLocalTime(), "HH:mm:ss")

            ' The cursor is read-only, and only the first row returned is ever read, even if
            ' several rows share the account and partition.
            horario_f.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m6, "'", "''") & "' and num_part = '" & Replace(num_part_m6, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' With no matching row, control skips both window sections and reaches the close and
            ' the False result.
            If Not horario_f.EOF Then
                ' A DBNull activo1 skips window 1 and leads straight to the activo2 label.
                If Not IsDBNull(horario_f.Fields("activo1").Value) Then
                    ' The flag is compared as text, so window 1 is enabled only when the field's
                    ' ToString gives exactly "True".
                    If horario_f.Fields("activo1").Value.ToString = "True" Then
                        ' Monday. Each day block follows one pattern: build the start, optionally
                        ' replace it using the day's ret_ape column, build the end, then run the
                        ' window check.
                        If diaa = 1 Then
                            ' A failure while reading or parsing this day's columns is logged and
                            ' swallowed. Control then falls past the remaining day blocks, which
                            ' do not match, and on into the window 2 check.
                            Try
                                ' Date.Parse reads the column's text using the current culture and
                                ' throws on text it cannot read. An opening that is DBNull, or
                                ' whose formatted text equals "00:00:00", counts as unset and
                                ' leaves intervalo1_inicio unchanged.
                                If Not IsDBNull(horario_f.Fields("lun_ap1").Value) AndAlso Format(Date.Parse(horario_f.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_inicio = Format(Date.Parse(horario_f.Fields("lun_ap1").Value.ToString), "HH:mm:ss")

                                    ' The ret_ape value is used only when it is non-null,
                                    ' non-empty and not 00:00:00. And, not AndAlso, joins the
                                    ' first two tests, so ToString also runs on a DBNull. That
                                    ' call returns an empty string, so the test stays false
                                    ' without an exception.
                                    If Not IsDBNull(horario_f.Fields("ret_ape_lun").Value) And horario_f.Fields("ret_ape_lun").Value.ToString <> "" AndAlso Format(Date.Parse(horario_f.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' SumarHoras receives the opening and the ret_ape value as
                                        ' text. Its result is parsed and becomes the start, so the
                                        ' check below uses this adjusted start rather than lun_ap1
                                        ' itself.
                                        intervalo1_inicio = Format(Date.Parse(SumarHoras(horario_f.Fields("lun_ap1").Value.ToString, horario_f.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                ' The closing column follows the same unset rule. When it is
                                ' unset, intervalo1_final keeps Date's default and therefore
                                ' counts as already past.
                                If Not IsDBNull(horario_f.Fields("lun_ci1").Value) AndAlso Format(Date.Parse(horario_f.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_final = Format(Date.Parse(horario_f.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' The check is true when the opening is unset, or when now is
                                ' later than the start or later than the end. Or and OrElse
                                ' evaluate left to right, and OrElse only guards the first parse
                                ' against DBNull. Example: with start 08:00 and end 18:00, at
                                ' 07:30 neither bound is earlier, so the check is false and
                                ' control moves on toward window 2. At 09:00 the start is earlier,
                                ' so the check is true. At 19:00 both bounds are earlier.
                                If IsDBNull(horario_f.Fields("lun_ap1").Value) OrElse Format(Date.Parse(horario_f.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or intervalo1_inicio < hora_local Or intervalo1_final < hora_local Then
                                    ' When window 2 is enabled and the end of window 1 has passed,
                                    ' the decision goes to window 2 instead of returning True.
                                    ' Example: start 08:00, end 18:00, now 19:00 with activo2
                                    ' "True" goes on to window 2. At 09:00 it returns True,
                                    ' because 18:00 is still ahead. A DBNull activo2 gives an
                                    ' empty string here and never takes the jump.
                                    If horario_f.Fields("activo2").Value.ToString = "True" AndAlso intervalo1_final < hora_local Then
                                        ' This GoTo leaves the Try and the nested Ifs for a label
                                        ' in the enclosing block, skipping the remaining day
                                        ' blocks of window 1.
                                        GoTo activo2
                                    Else
                                        ' Reached when the check succeeds but window 2 is disabled
                                        ' or the end of window 1 is still ahead.
                                        pasada_apert = True
                                        ' Jumps past the Close call and the final False
                                        ' assignment. The recordset is closed at salir.
                                        GoTo salir
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' The log context names the window and the day number along with
                                ' the account and partition, which identifies the block that
                                ' failed.
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 1 - dia 1 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Tuesday (2). Same steps as Monday, using the mar_ap1 and mar_ci1 columns
                        ' and ret_ape_mar for the adjustment.
                        If diaa = 2 Then
                            Try
                                If Not IsDBNull(horario_f.Fields("mar_ap1").Value) AndAlso Format(Date.Parse(horario_f.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_inicio = Format(Date.Parse(horario_f.Fields("mar_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(horario_f.Fields("ret_ape_mar").Value) And horario_f.Fields("ret_ape_mar").Value.ToString <> "" AndAlso Format(Date.Parse(horario_f.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        intervalo1_inicio = Format(Date.Parse(SumarHoras(horario_f.Fields("mar_ap1").Value.ToString, horario_f.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(horario_f.Fields("mar_ci1").Value) AndAlso Format(Date.Parse(horario_f.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_final = Format(Date.Parse(horario_f.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' The same check as Monday's: an unset opening, a passed start, or
                                ' a passed end all make it true.
                                If IsDBNull(horario_f.Fields("mar_ap1").Value) OrElse Format(Date.Parse(horario_f.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or intervalo1_inicio < hora_local Or intervalo1_final < hora_local Then
                                    If horario_f.Fields("activo2").Value.ToString = "True" AndAlso intervalo1_final < hora_local Then
                                        GoTo activo2
                                    Else
                                        pasada_apert = True
                                        GoTo salir
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 1 - dia 2 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Wednesday (3). Same steps, using the mie_ columns and ret_ape_mie.
                        If diaa = 3 Then
                            Try
                                If Not IsDBNull(horario_f.Fields("mie_ap1").Value) AndAlso Format(Date.Parse(horario_f.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_inicio = Format(Date.Parse(horario_f.Fields("mie_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(horario_f.Fields("ret_ape_mie").Value) And horario_f.Fields("ret_ape_mie").Value.ToString <> "" AndAlso Format(Date.Parse(horario_f.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        intervalo1_inicio = Format(Date.Parse(SumarHoras(horario_f.Fields("mie_ap1").Value.ToString, horario_f.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(horario_f.Fields("mie_ci1").Value) AndAlso Format(Date.Parse(horario_f.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_final = Format(Date.Parse(horario_f.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(horario_f.Fields("mie_ap1").Value) OrElse Format(Date.Parse(horario_f.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or intervalo1_inicio < hora_local Or intervalo1_final < hora_local Then
                                    If horario_f.Fields("activo2").Value.ToString = "True" AndAlso intervalo1_final < hora_local Then
                                        GoTo activo2
                                    Else
                                        pasada_apert = True
                                        GoTo salir
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 1 - dia 3 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Thursday (4). Same steps, using the jue_ columns and ret_ape_jue.
                        If diaa = 4 Then
                            Try
                                If Not IsDBNull(horario_f.Fields("jue_ap1").Value) AndAlso Format(Date.Parse(horario_f.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_inicio = Format(Date.Parse(horario_f.Fields("jue_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(horario_f.Fields("ret_ape_jue").Value) And horario_f.Fields("ret_ape_jue").Value.ToString <> "" AndAlso Format(Date.Parse(horario_f.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        intervalo1_inicio = Format(Date.Parse(SumarHoras(horario_f.Fields("jue_ap1").Value.ToString, horario_f.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(horario_f.Fields("jue_ci1").Value) AndAlso Format(Date.Parse(horario_f.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_final = Format(Date.Parse(horario_f.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(horario_f.Fields("jue_ap1").Value) OrElse Format(Date.Parse(horario_f.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or intervalo1_inicio < hora_local Or intervalo1_final < hora_local Then
                                    If horario_f.Fields("activo2").Value.ToString = "True" AndAlso intervalo1_final < hora_local Then
                                        GoTo activo2
                                    Else
                                        pasada_apert = True
                                        GoTo salir
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 1 - dia 4 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Friday (5). Same steps, using the vie_ columns and ret_ape_vie.
                        If diaa = 5 Then
                            Try
                                If Not IsDBNull(horario_f.Fields("vie_ap1").Value) AndAlso Format(Date.Parse(horario_f.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_inicio = Format(Date.Parse(horario_f.Fields("vie_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(horario_f.Fields("ret_ape_vie").Value) And horario_f.Fields("ret_ape_vie").Value.ToString <> "" AndAlso Format(Date.Parse(horario_f.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        intervalo1_inicio = Format(Date.Parse(SumarHoras(horario_f.Fields("vie_ap1").Value.ToString, horario_f.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(horario_f.Fields("vie_ci1").Value) AndAlso Format(Date.Parse(horario_f.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_final = Format(Date.Parse(horario_f.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(horario_f.Fields("vie_ap1").Value) OrElse Format(Date.Parse(horario_f.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or intervalo1_inicio < hora_local Or intervalo1_final < hora_local Then
                                    If horario_f.Fields("activo2").Value.ToString = "True" AndAlso intervalo1_final < hora_local Then
                                        GoTo activo2
                                    Else
                                        pasada_apert = True
                                        GoTo salir
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 1 - dia 5 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Saturday (6). Same steps, using the sab_ columns and ret_ape_sab.
                        If diaa = 6 Then
                            Try
                                If Not IsDBNull(horario_f.Fields("sab_ap1").Value) AndAlso Format(Date.Parse(horario_f.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_inicio = Format(Date.Parse(horario_f.Fields("sab_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(horario_f.Fields("ret_ape_sab").Value) And horario_f.Fields("ret_ape_sab").Value.ToString <> "" AndAlso Format(Date.Parse(horario_f.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        intervalo1_inicio = Format(Date.Parse(SumarHoras(horario_f.Fields("sab_ap1").Value.ToString, horario_f.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(horario_f.Fields("sab_ci1").Value) AndAlso Format(Date.Parse(horario_f.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_final = Format(Date.Parse(horario_f.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(horario_f.Fields("sab_ap1").Value) OrElse Format(Date.Parse(horario_f.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or intervalo1_inicio < hora_local Or intervalo1_final < hora_local Then
                                    If horario_f.Fields("activo2").Value.ToString = "True" AndAlso intervalo1_final < hora_local Then
                                        GoTo activo2
                                    Else
                                        pasada_apert = True
                                        GoTo salir
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 1 - dia 6 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Sunday (7). Same steps, using the dom_ columns and ret_ape_dom.
                        If diaa = 7 Then
                            Try
                                If Not IsDBNull(horario_f.Fields("dom_ap1").Value) AndAlso Format(Date.Parse(horario_f.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_inicio = Format(Date.Parse(horario_f.Fields("dom_ap1").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(horario_f.Fields("ret_ape_dom").Value) And horario_f.Fields("ret_ape_dom").Value.ToString <> "" AndAlso Format(Date.Parse(horario_f.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        intervalo1_inicio = Format(Date.Parse(SumarHoras(horario_f.Fields("dom_ap1").Value.ToString, horario_f.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(horario_f.Fields("dom_ci1").Value) AndAlso Format(Date.Parse(horario_f.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_final = Format(Date.Parse(horario_f.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' An unset dom_ci1 leaves the end at Date's default, so on Sunday
                                ' such a row fails no test other than the start test and still
                                ' returns True once the start has passed.
                                If IsDBNull(horario_f.Fields("dom_ap1").Value) OrElse Format(Date.Parse(horario_f.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or intervalo1_inicio < hora_local Or intervalo1_final < hora_local Then
                                    If horario_f.Fields("activo2").Value.ToString = "True" AndAlso intervalo1_final < hora_local Then
                                        GoTo activo2
                                    Else
                                        pasada_apert = True
                                        GoTo salir
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 1 - dia 7 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If
                    End If
                End If

' This label is reached by the jump from window 1, or by falling through when window 1 is
' disabled, DBNull, failed with an exception, or produced no result for today.
activo2:
                ' A DBNull activo2 skips window 2 entirely, leaving the False result.
                If Not IsDBNull(horario_f.Fields("activo2").Value) Then
                    If horario_f.Fields("activo2").Value.ToString = "True" Then
                        ' Window 2 reuses intervalo1_inicio and intervalo1_final. If lun_ap2 or
                        ' lun_ci2 is unset, the value left by window 1 (or Date's default if
                        ' window 1 set nothing) stays in place and is tested again here.
                        If diaa = 1 Then
                            Try
                                If Not IsDBNull(horario_f.Fields("lun_ap2").Value) AndAlso Format(Date.Parse(horario_f.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_inicio = Format(Date.Parse(horario_f.Fields("lun_ap2").Value.ToString), "HH:mm:ss")

                                    ' The adjustment column is shared with window 1: the same
                                    ' ret_ape_lun also adjusts the second opening.
                                    If Not IsDBNull(horario_f.Fields("ret_ape_lun").Value) And horario_f.Fields("ret_ape_lun").Value.ToString <> "" AndAlso Format(Date.Parse(horario_f.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        intervalo1_inicio = Format(Date.Parse(SumarHoras(horario_f.Fields("lun_ap2").Value.ToString, horario_f.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(horario_f.Fields("lun_ci2").Value) AndAlso Format(Date.Parse(horario_f.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_final = Format(Date.Parse(horario_f.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Unlike window 1, there is no further fallback, so any true check
                                ' here returns True. Example: with a second window of 16:00 to
                                ' 20:00 and now 15:00, both bounds lie ahead, the check is false,
                                ' and the block ends without a result.
                                If IsDBNull(horario_f.Fields("lun_ap2").Value) OrElse Format(Date.Parse(horario_f.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or intervalo1_inicio < hora_local Or intervalo1_final < hora_local Then
                                    pasada_apert = True
                                    GoTo salir
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                ' Failures in window 2 are logged under "activo 2" and swallowed.
                                ' Control then falls through to the False result.
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 2 - dia 1 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Tuesday (2) for window 2, using mar_ap2 and mar_ci2 with the same
                        ' ret_ape_mar adjustment as window 1.
                        If diaa = 2 Then
                            Try
                                If Not IsDBNull(horario_f.Fields("mar_ap2").Value) AndAlso Format(Date.Parse(horario_f.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_inicio = Format(Date.Parse(horario_f.Fields("mar_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(horario_f.Fields("ret_ape_mar").Value) And horario_f.Fields("ret_ape_mar").Value.ToString <> "" AndAlso Format(Date.Parse(horario_f.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        intervalo1_inicio = Format(Date.Parse(SumarHoras(horario_f.Fields("mar_ap2").Value.ToString, horario_f.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(horario_f.Fields("mar_ci2").Value) AndAlso Format(Date.Parse(horario_f.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_final = Format(Date.Parse(horario_f.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(horario_f.Fields("mar_ap2").Value) OrElse Format(Date.Parse(horario_f.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or intervalo1_inicio < hora_local Or intervalo1_final < hora_local Then
                                    pasada_apert = True
                                    GoTo salir
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 2 - dia 2 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Wednesday (3) for window 2, using mie_ap2 and mie_ci2 with ret_ape_mie.
                        If diaa = 3 Then
                            Try
                                If Not IsDBNull(horario_f.Fields("mie_ap2").Value) AndAlso Format(Date.Parse(horario_f.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_inicio = Format(Date.Parse(horario_f.Fields("mie_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(horario_f.Fields("ret_ape_mie").Value) And horario_f.Fields("ret_ape_mie").Value.ToString <> "" AndAlso Format(Date.Parse(horario_f.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        intervalo1_inicio = Format(Date.Parse(SumarHoras(horario_f.Fields("mie_ap2").Value.ToString, horario_f.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(horario_f.Fields("mie_ci2").Value) AndAlso Format(Date.Parse(horario_f.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_final = Format(Date.Parse(horario_f.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(horario_f.Fields("mie_ap2").Value) OrElse Format(Date.Parse(horario_f.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or intervalo1_inicio < hora_local Or intervalo1_final < hora_local Then
                                    pasada_apert = True
                                    GoTo salir
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 2 - dia 3 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Thursday (4) for window 2, using jue_ap2 and jue_ci2 with ret_ape_jue.
                        If diaa = 4 Then
                            Try
                                If Not IsDBNull(horario_f.Fields("jue_ap2").Value) AndAlso Format(Date.Parse(horario_f.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_inicio = Format(Date.Parse(horario_f.Fields("jue_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(horario_f.Fields("ret_ape_jue").Value) And horario_f.Fields("ret_ape_jue").Value.ToString <> "" AndAlso Format(Date.Parse(horario_f.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        intervalo1_inicio = Format(Date.Parse(SumarHoras(horario_f.Fields("jue_ap2").Value.ToString, horario_f.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(horario_f.Fields("jue_ci2").Value) AndAlso Format(Date.Parse(horario_f.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_final = Format(Date.Parse(horario_f.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(horario_f.Fields("jue_ap2").Value) OrElse Format(Date.Parse(horario_f.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or intervalo1_inicio < hora_local Or intervalo1_final < hora_local Then
                                    pasada_apert = True
                                    GoTo salir
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 2 - dia 4 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Friday (5) for window 2, using vie_ap2 and vie_ci2 with ret_ape_vie.
                        If diaa = 5 Then
                            Try
                                If Not IsDBNull(horario_f.Fields("vie_ap2").Value) AndAlso Format(Date.Parse(horario_f.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_inicio = Format(Date.Parse(horario_f.Fields("vie_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(horario_f.Fields("ret_ape_vie").Value) And horario_f.Fields("ret_ape_vie").Value.ToString <> "" AndAlso Format(Date.Parse(horario_f.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        intervalo1_inicio = Format(Date.Parse(SumarHoras(horario_f.Fields("vie_ap2").Value.ToString, horario_f.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(horario_f.Fields("vie_ci2").Value) AndAlso Format(Date.Parse(horario_f.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_final = Format(Date.Parse(horario_f.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(horario_f.Fields("vie_ap2").Value) OrElse Format(Date.Parse(horario_f.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or intervalo1_inicio < hora_local Or intervalo1_final < hora_local Then
                                    pasada_apert = True
                                    GoTo salir
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 2 - dia 5 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Saturday (6) for window 2, using sab_ap2 and sab_ci2 with ret_ape_sab.
                        If diaa = 6 Then
                            Try
                                If Not IsDBNull(horario_f.Fields("sab_ap2").Value) AndAlso Format(Date.Parse(horario_f.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_inicio = Format(Date.Parse(horario_f.Fields("sab_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(horario_f.Fields("ret_ape_sab").Value) And horario_f.Fields("ret_ape_sab").Value.ToString <> "" AndAlso Format(Date.Parse(horario_f.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        intervalo1_inicio = Format(Date.Parse(SumarHoras(horario_f.Fields("sab_ap2").Value.ToString, horario_f.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(horario_f.Fields("sab_ci2").Value) AndAlso Format(Date.Parse(horario_f.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_final = Format(Date.Parse(horario_f.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(horario_f.Fields("sab_ap2").Value) OrElse Format(Date.Parse(horario_f.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or intervalo1_inicio < hora_local Or intervalo1_final < hora_local Then
                                    pasada_apert = True
                                    GoTo salir
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 2 - dia 6 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If

                        ' Sunday (7) for window 2, using dom_ap2 and dom_ci2 with ret_ape_dom.
                        If diaa = 7 Then
                            Try
                                If Not IsDBNull(horario_f.Fields("dom_ap2").Value) AndAlso Format(Date.Parse(horario_f.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_inicio = Format(Date.Parse(horario_f.Fields("dom_ap2").Value.ToString), "HH:mm:ss")

                                    If Not IsDBNull(horario_f.Fields("ret_ape_dom").Value) And horario_f.Fields("ret_ape_dom").Value.ToString <> "" AndAlso Format(Date.Parse(horario_f.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        intervalo1_inicio = Format(Date.Parse(SumarHoras(horario_f.Fields("dom_ap2").Value.ToString, horario_f.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(horario_f.Fields("dom_ci2").Value) AndAlso Format(Date.Parse(horario_f.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    intervalo1_final = Format(Date.Parse(horario_f.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(horario_f.Fields("dom_ap2").Value) OrElse Format(Date.Parse(horario_f.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or intervalo1_inicio < hora_local Or intervalo1_final < hora_local Then
                                    pasada_apert = True
                                    GoTo salir
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert - activo 2 - dia 7 - " & cuenta_m6 & " num_part: " & num_part_m6)
                            End Try
                        End If
                    End If
                End If
            End If

            ' Reached only when no check returned True. The recordset is closed here, so at salir
            ' its State is 0 and nothing more happens.
            horario_f.Close()
            pasada_apert = False

        Catch ex As Exception
            ' This catches failures outside the per-day Try blocks, such as opening the query or
            ' reading the activo1 and activo2 flags.
            Err.Clear()
            If horario_f IsNot Nothing Then
                ' The recordset is closed only while its State is above 0, since the failure may
                ' have happened before or during Open.
                If horario_f.State > 0 Then
                    horario_f.Filter = ""
                    horario_f.Close()
                End If
                ' Releasing the reference makes the Nothing test at salir skip the recordset.
                horario_f = Nothing
            End If
            ' The function still returns False, its initial value, and this log entry carries no
            ' account detail.
            errors_log(ex.Message, "Servicio Eventos - Module2.6 - pasada_apert")
        End Try

' Shared exit for the True results, which jump here directly from the window checks. Only
' those jumps arrive with the recordset still open.
salir:
        ' Nothing is tested first because the outer Catch releases the recordset. The State test
        ' keeps an already closed recordset from being closed a second time.
        If horario_f IsNot Nothing AndAlso horario_f.State > 0 Then horario_f.Close()
    End Function
End Module
