Partial Module Module2_5

    ''' <summary>
    ''' Decides whether an account partition is, right now, inside today's scheduled closed period.
    ''' It returns True only when the closing time has passed (possibly replaced by SumarHoras'
    ''' result for closing time and tolerance) and, for a same-day window, the opening time has not.
    ''' It reads the horario row for the account and partition through the shared dbs connection,
    ''' takes today's Monday-to-Sunday columns, and tests shift 1 and then shift 2. hora_inicial and
    ''' hora are shared by both shifts, so shift 1 values carry into shift 2 when shift 2 columns
    ''' are null or midnight. Failures go to errors_log and yield False.
    ''' </summary>
    Private Function pasada_cierre(ByVal cuenta_m5 As String, ByVal num_part_m5 As String) As Boolean
        ' Read-only recordset over the schedule row. The fall-through path at the end closes it,
        ' the outer Catch closes it when its State shows it open, and the Finally after an early
        ' return.
        Dim Sql As New ADODB.Recordset
        ' Result flag. It is set True only immediately before a Return, so every path that reaches
        ' the end of the method or the outer Catch yields False.
        Dim bol_result_m5 As Boolean
        ' hora_inicial holds the effective closing time, hora the opening time and hora_pasada the
        ' current time. Each is formatted as "HH:mm:ss" and converted back to Date, so all three
        ' share Date's default date and compare purely by time of day. Before assignment they hold
        ' Date's default value, midnight, and the comparisons use that whenever a column leaves
        ' them unset.
        Dim hora_inicial, hora_pasada, hora As Date
        ' Weekday with vbMonday as first day gives Monday 1 through Sunday 7, which matches the
        ' lun, mar, mie, jue, vie, sab and dom column prefixes used in the blocks below.
        Dim DiaSemana As Integer
        bol_result_m5 = False
        Try

            ' Computed once, so every block compares against the same weekday even if the check
            ' straddles midnight.
            DiaSemana = Weekday(Now, vbMonday)
            ' The current local time is reduced to "HH:mm:ss" text and converted back to Date,
            ' which drops today's date so it compares like the schedule times. For example,
            ' 19:30:05 today becomes 19:30:05 on the default date.
            hora_pasada = Format(Date.Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")

            ' Fetches the schedule row for this account and partition, doubling single quotes so
            ' both values stay inside their SQL string literals. Only the current, first row is
            ' read, so any further matching rows are ignored.
            Sql.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m5, "'", "''") & "' and num_part = '" & Replace(num_part_m5, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' With no schedule row, nothing below applies, and execution goes straight to the
            ' Close near the end and returns False.
            If Sql.EOF = False Then

                'ACTIVO 1
                If Not IsDBNull(Sql.Fields("activo1").Value) Then
                    ' The flag is compared as text, so only a value whose ToString is exactly
                    ' "True" enables shift 1. Any other value skips straight to the shift 2
                    ' checks.
                    If Sql.Fields("activo1").Value.ToString = "True" Then


                        'LUNES=1 - MARTES =2, MIERCOLES=3, JUEVES=4, VIERNES=5, SABADO=6, DOMINGO=7

                        'CICLO 1
                        Try
                            ' Each of the seven Try blocks handles one weekday, and only the block
                            ' matching DiaSemana does any work. Because each block has its own
                            ' Try, an unreadable value for today is logged with its day number and
                            ' execution continues to shift 2.
                            If DiaSemana = 1 Then
                                ' A closing time stored as midnight counts as not configured, and
                                ' hora_inicial then keeps its earlier value. Comparing formatted
                                ' strings ignores any date part the column carries.
                                If Not IsDBNull(Sql.Fields("lun_ci1").Value) AndAlso (Format(Date.Parse(Sql.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    ' Monday's shift 1 closing time, reduced to time of day. This
                                    ' is the value the checks below use when no tolerance applies.
                                    hora_inicial = Format(Date.Parse(Sql.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                    ' The tolerance column ret_sal_lun has no shift suffix and is
                                    ' applied to shift 2 on Monday as well. A null, empty or
                                    ' midnight tolerance leaves the plain closing time in place.
                                    If Not IsDBNull(Sql.Fields("ret_sal_lun").Value) And (Sql.Fields("ret_sal_lun").Value.ToString <> "") Then
                                        If Format(Date.Parse(Sql.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The effective closing time becomes whatever
                                            ' SumarHoras returns for the closing-time and
                                            ' tolerance strings, parsed and reduced to time of day
                                            ' again. A result Date.Parse cannot read throws and is
                                            ' logged by the Catch below.
                                            hora_inicial = Format(Date.Parse(SumarHoras(Sql.Fields("lun_ci1").Value.ToString, Sql.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' Opening time for shift 1. When it is null or midnight, hora
                                ' keeps its previous value, which here is still Date's default
                                ' midnight.
                                If Not IsDBNull(Sql.Fields("lun_ap1").Value) AndAlso (Format(Date.Parse(Sql.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hora = Format(Date.Parse(Sql.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                End If


                                ' An opening later than the closing means the closed window lies
                                ' inside today, from hora_inicial to hora. Otherwise only the
                                ' closing check below decides. For example, closing 18:00 with
                                ' opening 22:00 takes this branch, while closing 22:00 with
                                ' opening 06:00 does not.
                                If (hora > hora_inicial) Then
                                    ' Upper bound of the day. The two checks below apply while
                                    ' the current time is at or before 23:59:59.
                                    Dim hora_24 As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    ' The opening time has already passed, so the partition counts
                                    ' as reopened. With closing 18:00 and opening 22:00, a check
                                    ' at 23:00 lands here. Exit Try skips to the end of this
                                    ' block, past the non-matching weekday blocks, and on to shift
                                    ' 2, so shift 2 can still return True.
                                    If (hora_pasada <= hora_24) And (hora < hora_pasada) Then
                                        bol_result_m5 = False
                                        Exit Try
                                    End If

                                    ' The closing time is not reached yet. With closing 18:00 and
                                    ' opening 22:00, a check at 17:00 lands here and leaves the
                                    ' decision to shift 2.
                                    If (hora_pasada <= hora_24) And (hora_inicial > hora_pasada) Then
                                        bol_result_m5 = False
                                        Exit Try
                                    End If

                                End If

                                ' Shared by both window shapes. For an overnight window with
                                ' closing 22:00 and opening 06:00, a check at 23:00 passes this
                                ' test, but one at 03:00 stops here because only today's closing
                                ' time is compared.
                                If (hora_inicial > hora_pasada) Then
                                    bol_result_m5 = False
                                    Exit Try
                                End If

                                ' Reaching this line means the closing time has passed and, for a
                                ' same-day window, the opening has not. With closing 18:00,
                                ' opening 22:00 and a check at 19:30, True is returned at once when
                                ' shift 2 is not active; with shift 2 active, shift 2 gives the answer.
                                If Not IsDBNull(Sql.Fields("activo2").Value) AndAlso Sql.Fields("activo2").Value.ToString = "True" Then Exit Try
                                bol_result_m5 = True
                                Return bol_result_m5
                            End If

                        Catch ex As Exception
                            ' Clears the legacy VB Err object so this caught failure leaves no
                            ' error state behind for later code in the method.
                            Err.Clear()

                            ' The message names the shift, day, account and partition, so a
                            ' failing schedule column can be traced to one row and weekday.
                            ' Execution then continues past the remaining shift 1 blocks.
                            errors_log(ex.Message, "Servicio Eventos - Module2.5 - Pasada Cierre - Activo 1 -  Dia 1 -  Cuenta - " & cuenta_m5 & " num_part - " & num_part_m5)
                        End Try

                        'CICLO 2
                        Try
                            ' Tuesday, DiaSemana 2, reading the mar_ columns. The decision logic
                            ' is repeated verbatim in all fourteen day blocks, so a rule change
                            ' must be made in each of them.
                            If DiaSemana = 2 Then
                                If Not IsDBNull(Sql.Fields("mar_ci1").Value) AndAlso (Format(Date.Parse(Sql.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    ' For example, mar_ci1 stored as 21:00 gives hora_inicial
                                    ' 21:00:00 until a tolerance replaces it.
                                    hora_inicial = Format(Date.Parse(Sql.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(Sql.Fields("ret_sal_mar").Value) And (Sql.Fields("ret_sal_mar").Value.ToString <> "") Then
                                        Dim check As String
                                        check = Format(Date.Parse(Sql.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss")
                                        ' A tolerance stored as 00:00:00 is skipped here, leaving
                                        ' hora_inicial at the bare closing time from mar_ci1.
                                        If Format(Date.Parse(Sql.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_inicial = Format(Date.Parse(SumarHoras(Sql.Fields("mar_ci1").Value.ToString, Sql.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(Sql.Fields("mar_ap1").Value) AndAlso (Format(Date.Parse(Sql.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    ' If mar_ap1 is null or midnight, hora stays at midnight. The
                                    ' comparison below is then false, and the closing check alone
                                    ' decides.
                                    hora = Format(Date.Parse(Sql.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' With closing 21:00 and opening 07:00, the opening is earlier, so
                                ' this branch is skipped. Any check from 21:00 to 23:59:59 then
                                ' returns True.
                                If (hora > hora_inicial) Then
                                    Dim hora_24 As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If (hora_pasada <= hora_24) And (hora < hora_pasada) Then
                                        bol_result_m5 = False
                                        Exit Try
                                    End If

                                    If (hora_pasada <= hora_24) And (hora_inicial > hora_pasada) Then
                                        bol_result_m5 = False
                                        Exit Try
                                    End If

                                End If

                                ' With closing 21:00, a check at 20:59 fails here, and evaluation
                                ' moves on to the shift 2 blocks.
                                If (hora_inicial > hora_pasada) Then
                                    bol_result_m5 = False
                                    Exit Try
                                End If

                                If Not IsDBNull(Sql.Fields("activo2").Value) AndAlso Sql.Fields("activo2").Value.ToString = "True" Then Exit Try
                                bol_result_m5 = True
                                Return bol_result_m5
                            End If
                        Catch ex As Exception
                            Err.Clear()

                            ' Logged with "Dia 2". Any later shift 1 blocks do not match Tuesday,
                            ' so control reaches shift 2 next.
                            errors_log(ex.Message, "Servicio Eventos - Module2.5 - Pasada Cierre - Activo 1 -  Dia 2 -  Cuenta - " & cuenta_m5 & " num_part - " & num_part_m5)
                        End Try

                        'CICLO 3
                        Try


                            ' Wednesday, DiaSemana 3, using the mie_ columns and the ret_sal_mie
                            ' tolerance.
                            If DiaSemana = 3 Then

                                If Not IsDBNull(Sql.Fields("mie_ci1").Value) AndAlso (Format(Date.Parse(Sql.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hora_inicial = Format(Date.Parse(Sql.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                    ' In Visual Basic, And and AndAlso share one precedence level
                                    ' and evaluate left to right. The parse of ret_sal_mie
                                    ' therefore runs only after the null and empty tests both
                                    ' succeed.
                                    If Not IsDBNull(Sql.Fields("ret_sal_mie").Value) And (Sql.Fields("ret_sal_mie").Value.ToString <> "") AndAlso (Format(Date.Parse(Sql.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                        hora_inicial = Format(Date.Parse(SumarHoras(Sql.Fields("mie_ci1").Value.ToString, Sql.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(Sql.Fields("mie_ap1").Value) AndAlso (Format(Date.Parse(Sql.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    ' The opening time from mie_ap1 replaces hora only when it is
                                    ' set and not midnight.
                                    hora = Format(Date.Parse(Sql.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' A midday closure is an example: closing 12:00 and opening 14:00
                                ' take this branch, and a check at 13:00 passes both inner tests
                                ' and returns True below.
                                If (hora > hora_inicial) Then
                                    Dim Hora_24 As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    ' With that midday window, a check at 14:30 finds the opening
                                    ' 14:00 already passed and gives False.
                                    If (hora_pasada <= Hora_24) And (hora < hora_pasada) Then
                                        bol_result_m5 = False
                                        Exit Try
                                    End If

                                    If (hora_pasada <= Hora_24) And (hora_inicial > hora_pasada) Then
                                        bol_result_m5 = False
                                        Exit Try
                                    End If

                                End If

                                ' With closing 12:00, any check before noon ends here as False.
                                If (hora_inicial > hora_pasada) Then
                                    bol_result_m5 = False
                                    Exit Try
                                End If

                                If Not IsDBNull(Sql.Fields("activo2").Value) AndAlso Sql.Fields("activo2").Value.ToString = "True" Then Exit Try
                                bol_result_m5 = True
                                Return bol_result_m5
                            End If
                        Catch ex As Exception
                            Err.Clear()

                            ' Same information as the other blocks' messages, in a different
                            ' wording. Execution continues to shift 2.
                            errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 1 - dia 3 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try

                        'CICLO 4
                        Try

                            ' Thursday, DiaSemana 4, using the jue_ columns.
                            If DiaSemana = 4 Then

                                If Not IsDBNull(Sql.Fields("jue_ci1").Value) AndAlso (Format(Date.Parse(Sql.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then

                                    hora_inicial = Format(Date.Parse(Sql.Fields("jue_ci1").Value.ToString), "HH:mm:ss")

                                    ' The Thursday tolerance ret_sal_jue is applied to both
                                    ' shifts, as with the other days.
                                    If Not IsDBNull(Sql.Fields("ret_sal_jue").Value) And (Sql.Fields("ret_sal_jue").Value.ToString <> "") AndAlso (Format(Date.Parse(Sql.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                        hora_inicial = Format(Date.Parse(SumarHoras(Sql.Fields("jue_ci1").Value.ToString, Sql.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(Sql.Fields("jue_ap1").Value) AndAlso (Format(Date.Parse(Sql.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    ' The opening time is taken from jue_ap1 under the same null
                                    ' and midnight rules as the closing time.
                                    hora = Format(Date.Parse(Sql.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' When the opening equals the closing, this branch is skipped. For
                                ' example, with both at 20:00, a check at 20:00 passes the final
                                ' test and returns True.
                                If (hora > hora_inicial) Then
                                    Dim hora_24 As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If (hora_pasada <= hora_24) And (hora < hora_pasada) Then
                                        bol_result_m5 = False
                                        Exit Try
                                    End If

                                    If (hora_pasada <= hora_24) And (hora_inicial > hora_pasada) Then
                                        bol_result_m5 = False
                                        Exit Try
                                    End If
                                End If

                                ' With closing 20:00, a check at 19:59:59 gives False here. This
                                ' comparison is to the second, because seconds survive the
                                ' "HH:mm:ss" formatting.
                                If (hora_inicial > hora_pasada) Then
                                    bol_result_m5 = False
                                    Exit Try
                                End If

                                If Not IsDBNull(Sql.Fields("activo2").Value) AndAlso Sql.Fields("activo2").Value.ToString = "True" Then Exit Try
                                bol_result_m5 = True
                                Return bol_result_m5
                            End If
                        Catch ex As Exception
                            Err.Clear()

                            ' Records the Thursday failure and lets shift 2 evaluate with whatever
                            ' hora_inicial and hora hold at this point.
                            errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 1 - dia 4 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try

                        'CICLO 5
                        Try
                            ' Friday, DiaSemana 5, using the vie_ columns.
                            If DiaSemana = 5 Then

                                If Not IsDBNull(Sql.Fields("vie_ci1").Value) AndAlso (Format(Date.Parse(Sql.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then

                                    hora_inicial = Format(Date.Parse(Sql.Fields("vie_ci1").Value.ToString), "HH:mm:ss")

                                    ' The ret_sal_vie tolerance is used only when present,
                                    ' non-empty and not midnight.
                                    If Not IsDBNull(Sql.Fields("ret_sal_vie").Value) And (Sql.Fields("ret_sal_vie").Value.ToString <> "") AndAlso (Format(Date.Parse(Sql.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                        hora_inicial = Format(Date.Parse(SumarHoras(Sql.Fields("vie_ci1").Value.ToString, Sql.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(Sql.Fields("vie_ap1").Value) AndAlso (Format(Date.Parse(Sql.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    ' If vie_ap1 is unset, hora keeps midnight, so a Friday
                                    ' closure with no opening behaves as a window to the end of
                                    ' the day.
                                    hora = Format(Date.Parse(Sql.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' For example, closing 08:00 and opening 09:00 form a one-hour
                                ' window. A check at 08:30 returns True and a check at 09:30
                                ' returns False.
                                If (hora > hora_inicial) Then
                                    Dim hora_24 As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If (hora_pasada <= hora_24) And (hora < hora_pasada) Then
                                        bol_result_m5 = False
                                        Exit Try
                                    End If

                                    If (hora_pasada <= hora_24) And (hora_inicial > hora_pasada) Then
                                        bol_result_m5 = False
                                        Exit Try
                                    End If

                                End If

                                ' Before the Friday closing time the result is False, and the
                                ' shift 2 Friday columns are examined next.
                                If (hora_inicial > hora_pasada) Then
                                    bol_result_m5 = False
                                    Exit Try
                                End If

                                If Not IsDBNull(Sql.Fields("activo2").Value) AndAlso Sql.Fields("activo2").Value.ToString = "True" Then Exit Try
                                bol_result_m5 = True
                                Return bol_result_m5
                            End If
                        Catch ex As Exception
                            Err.Clear()

                            ' Logged with "dia 5". Execution carries on to the Saturday and Sunday
                            ' blocks, which do not match, and then to shift 2.
                            errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 1 - dia 5 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try

                        'CICLO 6
                        Try

                            ' Saturday, DiaSemana 6, using the sab_ columns.
                            If DiaSemana = 6 Then

                                If Not IsDBNull(Sql.Fields("sab_ci1").Value) AndAlso (Format(Date.Parse(Sql.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then

                                    hora_inicial = Format(Date.Parse(Sql.Fields("sab_ci1").Value.ToString), "HH:mm:ss")

                                    ' The ret_sal_sab tolerance also applies to Saturday's second
                                    ' shift.
                                    If Not IsDBNull(Sql.Fields("ret_sal_sab").Value) And (Sql.Fields("ret_sal_sab").Value.ToString <> "") AndAlso (Format(Date.Parse(Sql.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                        hora_inicial = Format(Date.Parse(SumarHoras(Sql.Fields("sab_ci1").Value.ToString, Sql.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(Sql.Fields("sab_ap1").Value) AndAlso (Format(Date.Parse(Sql.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    ' The opening time from sab_ap1 is reduced to time of day like
                                    ' the closing time.
                                    hora = Format(Date.Parse(Sql.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' For example, closing 14:00 with opening 10:00 is treated as an
                                ' overnight window. From 14:00 to the end of Saturday the result
                                ' is True, and before 14:00 it is False.
                                If (hora > hora_inicial) Then
                                    Dim hora_24 As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If (hora_pasada <= hora_24) And (hora < hora_pasada) Then
                                        bol_result_m5 = False
                                        Exit Try
                                    End If

                                    If (hora_pasada <= hora_24) And (hora_inicial > hora_pasada) Then
                                        bol_result_m5 = False
                                        Exit Try
                                    End If

                                End If

                                ' Before the closing time, shift 1 yields False, and shift 2
                                ' decides next.
                                If (hora_inicial > hora_pasada) Then
                                    bol_result_m5 = False
                                    Exit Try
                                End If

                                If Not IsDBNull(Sql.Fields("activo2").Value) AndAlso Sql.Fields("activo2").Value.ToString = "True" Then Exit Try
                                bol_result_m5 = True
                                Return bol_result_m5
                            End If
                        Catch ex As Exception
                            Err.Clear()

                            ' Logged with "dia 6". Shift 2 is evaluated after this.
                            errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 1 - dia 6 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try

                        'CICLO 7
                        Try
                            ' Sunday, DiaSemana 7, using the dom_ columns. This is the last shift
                            ' 1 block.
                            If DiaSemana = 7 Then

                                If Not IsDBNull(Sql.Fields("dom_ci1").Value) AndAlso (Format(Date.Parse(Sql.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hora_inicial = Format(Date.Parse(Sql.Fields("dom_ci1").Value.ToString), "HH:mm:ss")

                                    ' The ret_sal_dom tolerance applies to both Sunday shifts.
                                    If Not IsDBNull(Sql.Fields("ret_sal_dom").Value) And (Sql.Fields("ret_sal_dom").Value.ToString <> "") AndAlso (Format(Date.Parse(Sql.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                        hora_inicial = Format(Date.Parse(SumarHoras(Sql.Fields("dom_ci1").Value.ToString, Sql.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If

                                If Not IsDBNull(Sql.Fields("dom_ap1").Value) AndAlso (Format(Date.Parse(Sql.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    ' A dom_ap1 of midnight counts as no opening time, like every
                                    ' other time column.
                                    hora = Format(Date.Parse(Sql.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                End If

                                ' The same two window shapes apply on Sunday, with no special
                                ' handling for the week boundary.
                                If (hora > hora_inicial) Then
                                    Dim hora_24 As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If (hora_pasada <= hora_24) And (hora < hora_pasada) Then
                                        bol_result_m5 = False
                                        Exit Try
                                    End If

                                    If (hora_pasada <= hora_24) And (hora_inicial > hora_pasada) Then
                                        bol_result_m5 = False
                                        Exit Try
                                    End If

                                End If

                                ' With closing 23:00, a check at 22:00 gives False, and shift 2's
                                ' Sunday columns are checked next.
                                If (hora_inicial > hora_pasada) Then
                                    bol_result_m5 = False
                                    Exit Try
                                End If

                                If Not IsDBNull(Sql.Fields("activo2").Value) AndAlso Sql.Fields("activo2").Value.ToString = "True" Then Exit Try
                                bol_result_m5 = True
                                Return bol_result_m5
                            End If
                        Catch ex As Exception
                            Err.Clear()

                            ' Logged with "dia 7". Execution continues with the shift 2 section.
                            errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 1 - dia 7 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try

                    End If
                End If

                'ACTIVO 2
                If Not IsDBNull(Sql.Fields("activo2").Value) Then

                    ' Shift 2 is reached when shift 1 is disabled, has no block for today,
                    ' left through Exit Try (False, or closing passed with shift 2 active), or
                    ' threw. Its flag is matched as the text
                    ' "True", as with shift 1.
                    If Sql.Fields("activo2").Value.ToString = "True" Then


                        'CICLO 1
                        Try

                            ' Monday shift 2 uses lun_ci2 and lun_ap2. Any of these left null or
                            ' midnight leaves hora_inicial or hora holding the shift 1 value set
                            ' earlier today.
                            If DiaSemana = 1 Then
                                If Not IsDBNull(Sql.Fields("lun_ci2").Value) AndAlso (Format(Date.Parse(Sql.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hora_inicial = Format(Date.Parse(Sql.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                    ' The same ret_sal_lun tolerance used by Monday's shift 1 is
                                    ' applied here.
                                    If Not IsDBNull(Sql.Fields("ret_sal_lun").Value) And (Sql.Fields("ret_sal_lun").Value.ToString <> "") AndAlso (Format(Date.Parse(Sql.Fields("ret_sal_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                        hora_inicial = Format(Date.Parse(SumarHoras(Sql.Fields("lun_ci2").Value.ToString, Sql.Fields("ret_sal_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(Sql.Fields("lun_ap2").Value) AndAlso (Format(Date.Parse(Sql.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    ' A shift 2 opening time overrides any shift 1 value still
                                    ' held in hora.
                                    hora = Format(Date.Parse(Sql.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                End If


                                ' For example, a shift 1 closing 12:00 to 14:00 and a shift 2
                                ' closing 20:00 to 23:00 give a check at 21:00 True from shift 2
                                ' after shift 1 produced False.
                                If (hora > hora_inicial) Then
                                    Dim hora_24 As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    ' Shift 2 returns False immediately, since no later check
                                    ' remains to change the answer.
                                    If (hora_pasada <= hora_24) And (hora < hora_pasada) Then
                                        bol_result_m5 = False
                                        Return bol_result_m5
                                    End If

                                    If (hora_pasada <= hora_24) And (hora_inicial > hora_pasada) Then
                                        bol_result_m5 = False
                                        Return bol_result_m5
                                    End If

                                End If

                                ' Before the shift 2 closing time, the method returns False at
                                ' once.
                                If (hora_inicial > hora_pasada) Then
                                    bol_result_m5 = False
                                    Return bol_result_m5
                                End If

                                bol_result_m5 = True
                                ' True is returned only when shift 2's closing time has passed
                                ' and, for a same-day window, its opening time has not.
                                Return bol_result_m5
                            End If

                        Catch ex As Exception
                            Err.Clear()

                            ' A failure in shift 2 is logged, and execution falls through the
                            ' remaining blocks to the Close and a False result.
                            errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 2 - dia 1 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try

                        'CICLO 2
                        Try
                            ' Tuesday shift 2, using mar_ci2 and mar_ap2 with the ret_sal_mar
                            ' tolerance.
                            If DiaSemana = 2 Then
                                If Not IsDBNull(Sql.Fields("mar_ci2").Value) AndAlso (Format(Date.Parse(Sql.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hora_inicial = Format(Date.Parse(Sql.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(Sql.Fields("ret_sal_mar").Value) And (Sql.Fields("ret_sal_mar").Value.ToString <> "") AndAlso (Format(Date.Parse(Sql.Fields("ret_sal_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                        hora_inicial = Format(Date.Parse(SumarHoras(Sql.Fields("mar_ci2").Value.ToString, Sql.Fields("ret_sal_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(Sql.Fields("mar_ap2").Value) AndAlso (Format(Date.Parse(Sql.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hora = Format(Date.Parse(Sql.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                ' For example, closing 19:00 with opening 19:30 gives True only
                                ' between 19:00 and 19:30 on Tuesday.
                                If (hora > hora_inicial) Then
                                    Dim hora_24 As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If (hora_pasada <= hora_24) And (hora < hora_pasada) Then
                                        bol_result_m5 = False
                                        Return bol_result_m5
                                    End If

                                    If (hora_pasada <= hora_24) And (hora_inicial > hora_pasada) Then
                                        bol_result_m5 = False
                                        Return bol_result_m5
                                    End If

                                End If

                                ' A check at 18:45 against a 19:00 closing returns False here.
                                If (hora_inicial > hora_pasada) Then
                                    bol_result_m5 = False
                                    Return bol_result_m5
                                End If

                                bol_result_m5 = True
                                Return bol_result_m5
                            End If


                        Catch ex As Exception
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 2 - dia 2 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try

                        'CICLO 3
                        Try
                            ' Wednesday shift 2, using mie_ci2 and mie_ap2 with the ret_sal_mie
                            ' tolerance.
                            If DiaSemana = 3 Then
                                If Not IsDBNull(Sql.Fields("mie_ci2").Value) AndAlso (Format(Date.Parse(Sql.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hora_inicial = Format(Date.Parse(Sql.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(Sql.Fields("ret_sal_mie").Value) And (Sql.Fields("ret_sal_mie").Value.ToString <> "") AndAlso (Format(Date.Parse(Sql.Fields("ret_sal_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                        hora_inicial = Format(Date.Parse(SumarHoras(Sql.Fields("mie_ci2").Value.ToString, Sql.Fields("ret_sal_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(Sql.Fields("mie_ap2").Value) AndAlso (Format(Date.Parse(Sql.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hora = Format(Date.Parse(Sql.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                ' If mie_ci2 is unset, hora_inicial still holds the Wednesday
                                ' shift 1 closing time, so this comparison may mix values from
                                ' both shifts.
                                If (hora > hora_inicial) Then
                                    Dim hora_24 As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If (hora_pasada <= hora_24) And (hora < hora_pasada) Then
                                        bol_result_m5 = False
                                        Return bol_result_m5
                                    End If

                                    If (hora_pasada <= hora_24) And (hora_inicial > hora_pasada) Then
                                        bol_result_m5 = False
                                        Return bol_result_m5
                                    End If

                                End If

                                ' False when Wednesday's effective closing time is later than the
                                ' current time.
                                If (hora_inicial > hora_pasada) Then
                                    bol_result_m5 = False
                                    Return bol_result_m5
                                End If

                                bol_result_m5 = True
                                Return bol_result_m5
                            End If


                        Catch ex As Exception
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 2 - dia 3 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try

                        'CICLO 4
                        Try
                            ' Thursday shift 2, using jue_ci2 and jue_ap2 with the ret_sal_jue
                            ' tolerance.
                            If DiaSemana = 4 Then

                                If Not IsDBNull(Sql.Fields("jue_ci2").Value) AndAlso (Format(Date.Parse(Sql.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hora_inicial = Format(Date.Parse(Sql.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(Sql.Fields("ret_sal_jue").Value) And (Sql.Fields("ret_sal_jue").Value.ToString <> "") AndAlso (Format(Date.Parse(Sql.Fields("ret_sal_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                        hora_inicial = Format(Date.Parse(SumarHoras(Sql.Fields("jue_ci2").Value.ToString, Sql.Fields("ret_sal_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(Sql.Fields("jue_ap2").Value) AndAlso (Format(Date.Parse(Sql.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hora = Format(Date.Parse(Sql.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                ' For example, closing 22:30 with opening 05:00 skips this branch,
                                ' and only the closing check decides.
                                If (hora > hora_inicial) Then
                                    Dim hora_24 As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If (hora_pasada <= hora_24) And (hora < hora_pasada) Then
                                        bol_result_m5 = False
                                        Return bol_result_m5
                                    End If

                                    If (hora_pasada <= hora_24) And (hora_inicial > hora_pasada) Then
                                        bol_result_m5 = False
                                        Return bol_result_m5
                                    End If

                                End If

                                ' With closing 22:30, a check at 23:15 passes this test and
                                ' returns True below.
                                If (hora_inicial > hora_pasada) Then
                                    bol_result_m5 = False
                                    Return bol_result_m5
                                End If

                                bol_result_m5 = True
                                Return bol_result_m5
                            End If

                        Catch ex As Exception
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 2 - dia 4 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try

                        'CICLO 5
                        Try
                            ' Friday shift 2, using vie_ci2 and vie_ap2 with the ret_sal_vie
                            ' tolerance.
                            If DiaSemana = 5 Then

                                If Not IsDBNull(Sql.Fields("vie_ci2").Value) AndAlso (Format(Date.Parse(Sql.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hora_inicial = Format(Date.Parse(Sql.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(Sql.Fields("ret_sal_vie").Value) And (Sql.Fields("ret_sal_vie").Value.ToString <> "") AndAlso (Format(Date.Parse(Sql.Fields("ret_sal_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                        hora_inicial = Format(Date.Parse(SumarHoras(Sql.Fields("vie_ci2").Value.ToString, Sql.Fields("ret_sal_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(Sql.Fields("vie_ap2").Value) AndAlso (Format(Date.Parse(Sql.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hora = Format(Date.Parse(Sql.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                ' A same-day Friday window returns False both before its closing
                                ' time and after its opening time.
                                If (hora > hora_inicial) Then
                                    Dim hora_24 As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If (hora_pasada <= hora_24) And (hora < hora_pasada) Then
                                        bol_result_m5 = False
                                        Return bol_result_m5
                                    End If

                                    If (hora_pasada <= hora_24) And (hora_inicial > hora_pasada) Then
                                        bol_result_m5 = False
                                        Return bol_result_m5
                                    End If

                                End If

                                ' Before Friday's shift 2 closing time, the method returns False.
                                If (hora_inicial > hora_pasada) Then
                                    bol_result_m5 = False
                                    Return bol_result_m5
                                End If

                                bol_result_m5 = True
                                Return bol_result_m5
                            End If
                        Catch ex As Exception
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 2 - dia 5 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try

                        'CICLO 6
                        Try
                            ' Saturday shift 2, using sab_ci2 and sab_ap2 with the ret_sal_sab
                            ' tolerance.
                            If DiaSemana = 6 Then

                                If Not IsDBNull(Sql.Fields("sab_ci2").Value) AndAlso (Format(Date.Parse(Sql.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hora_inicial = Format(Date.Parse(Sql.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(Sql.Fields("ret_sal_sab").Value) And (Sql.Fields("ret_sal_sab").Value.ToString <> "") AndAlso (Format(Date.Parse(Sql.Fields("ret_sal_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                        hora_inicial = Format(Date.Parse(SumarHoras(Sql.Fields("sab_ci2").Value.ToString, Sql.Fields("ret_sal_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(Sql.Fields("sab_ap2").Value) AndAlso (Format(Date.Parse(Sql.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hora = Format(Date.Parse(Sql.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                ' For example, closing 13:00 with opening 13:00 skips this branch,
                                ' and any check from 13:00 onward returns True.
                                If (hora > hora_inicial) Then
                                    Dim hora_24 As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If (hora_pasada <= hora_24) And (hora < hora_pasada) Then
                                        bol_result_m5 = False
                                        Return bol_result_m5
                                    End If

                                    If (hora_pasada <= hora_24) And (hora_inicial > hora_pasada) Then
                                        bol_result_m5 = False
                                        Return bol_result_m5
                                    End If

                                End If

                                ' Before the Saturday shift 2 closing time, the method returns
                                ' False.
                                If (hora_inicial > hora_pasada) Then
                                    bol_result_m5 = False
                                    Return bol_result_m5
                                End If

                                bol_result_m5 = True
                                Return bol_result_m5
                            End If
                        Catch ex As Exception
                            Err.Clear()

                            errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 2 - dia 6 - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try

                        'CICLO 7
                        Try
                            ' Sunday shift 2, using dom_ci2 and dom_ap2 with the ret_sal_dom
                            ' tolerance. This is the last day block.
                            If DiaSemana = 7 Then

                                If Not IsDBNull(Sql.Fields("dom_ci2").Value) AndAlso (Format(Date.Parse(Sql.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hora_inicial = Format(Date.Parse(Sql.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(Sql.Fields("ret_sal_dom").Value) And (Sql.Fields("ret_sal_dom").Value.ToString <> "") AndAlso (Format(Date.Parse(Sql.Fields("ret_sal_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                        hora_inicial = Format(Date.Parse(SumarHoras(Sql.Fields("dom_ci2").Value.ToString, Sql.Fields("ret_sal_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If Not IsDBNull(Sql.Fields("dom_ap2").Value) AndAlso (Format(Date.Parse(Sql.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss")) Then
                                    hora = Format(Date.Parse(Sql.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                End If

                                ' The same-day window test repeats the rules of every other block.
                                If (hora > hora_inicial) Then
                                    Dim hora_24 As Date = Format(Date.Parse("23:59:59"), "HH:mm:ss")

                                    If (hora_pasada <= hora_24) And (hora < hora_pasada) Then
                                        bol_result_m5 = False
                                        Return bol_result_m5
                                    End If

                                    If (hora_pasada <= hora_24) And (hora_inicial > hora_pasada) Then
                                        bol_result_m5 = False
                                        Return bol_result_m5
                                    End If

                                End If

                                ' Before Sunday's shift 2 closing time, the method returns False.
                                If (hora_inicial > hora_pasada) Then
                                    bol_result_m5 = False
                                    Return bol_result_m5
                                End If

                                bol_result_m5 = True
                                Return bol_result_m5
                            End If
                        Catch ex As Exception
                            Err.Clear()

                            ' Logged with "dia 7". Execution then reaches the Close and the False
                            ' result.
                            errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre - activo 2 - dia 7     - " & cuenta_m5 & " num_part: " & num_part_m5)
                        End Try

                    End If
                End If

            End If
            ' Reached when there is no row, both shifts are disabled or without a matching day, or
            ' a shift 2 block threw.
            Sql.Close()
            ' Forces False for every path that arrives here, including the case where shift 1
            ' exited with False.
            bol_result_m5 = False

        Catch ex As Exception
            ' The outer Catch handles failures outside the day blocks, such as the query itself or
            ' reading the activo fields.
            Err.Clear()

            ' Clears any filter and closes the recordset only when State is nonzero (ADO's
            ' adStateClosed is 0), and drops the reference.
            If Not Sql Is Nothing Then
                If Sql.State > 0 Then
                    Sql.Filter = ""
                    Sql.Close()
                End If
                Sql = Nothing
            End If

            ' The failure is written twice, once with the account and partition details and once
            ' with only the method name.
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - Pasada Cierre -  -  Cuenta - " & cuenta_m5 & " num_part - " & num_part_m5)
            errors_log(ex.Message, "Servicio Eventos - Module2.5 - pasada_cierre")
        Finally
            If Not Sql Is Nothing AndAlso Sql.State > 0 Then Sql.Close()
        End Try
        ' Returns False on both the fall-through path and the outer Catch path. True is only ever
        ' returned from inside a day block.
        Return bol_result_m5
    End Function

End Module
