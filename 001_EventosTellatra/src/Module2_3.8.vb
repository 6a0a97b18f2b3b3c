Imports ADODB
Partial Module Module2_3
#Region "pasada apert"
    ''' <summary>
    ''' Returns True when, for today's weekday, the current clock time is past the opening time
    ''' (plus any opening delay) or the closing time of an active shift in the horario row for this
    ''' account and partition. It returns False otherwise, including when no row matches or an error
    ''' is caught. Shift 1 is tested first. Shift 2 is tested when shift 1 is inactive, not yet
    ''' passed, or failed with an error, or when shift 1 is passed only at its closing time while
    ''' activo2 is "True".
    ''' </summary>
    Private Function pasada_apert(cuenta_m3 As String, num_part_m3 As String) As Boolean
        ' Opened once by the query below and read only at its first row. It is closed on the path
        ' that returns False at the end, in the outer Catch, and in the Finally after a True return.
        Dim rs_mst3 As New ADODB.Recordset
        ' Weekday number from 1 to 7 with Monday as 1, so 1 selects the lun_ columns and 7 the
        ' dom_ columns in both shift sections.
        Dim dia_sem As Integer
        ' Holds the time of day only: the "HH:mm:ss" string converts to a Date with no date part,
        ' so it compares against the schedule times on the same base day.
        Dim hora_actu As Date
        ' Holds the opening time, with any delay applied, of whichever shift is being tested; the
        ' shift-2 section reuses it for the ap2 columns. When a shift's opening column is null or
        ' midnight, the variable keeps its previous value, which starts as Date's default of
        ' 00:00:00.
        Dim hora_lun_ap1 As Date
        ' Holds the closing time of the shift being tested and is reused for the ci2 columns. When
        ' the closing column is null or midnight it keeps its earlier value, so with the default
        ' 00:00:00 any current time after midnight compares as past closing.
        Dim hora_lun_ci1 As Date


        ' Default result. Every True assignment is followed at once by Exit Function, so any path
        ' that reaches the end or the outer Catch returns False.
        pasada_apert = False
        ' The outer handler covers the query and anything raised outside the per-day Try blocks,
        ' such as reading the activo1 or activo2 fields.
        Try
            ' Example: on a Wednesday this gives 3, so only the mie_ap1/mie_ci1 block and later
            ' the mie_ap2/mie_ci2 block can run.
            dia_sem = Weekday(Now, FirstDayOfWeek.Monday)
            'se busca la hora local de la region del cliente.
            Dim local_pais = Now
            ' A round trip through UTC and back to local yields the machine's local clock time; no
            ' client-specific time zone is applied anywhere in this function.
            local_pais = local_pais.ToUniversalTime
            ' Formatting to "HH:mm:ss" and assigning the result to a Date drops the date, so
            ' 2:05:30 pm today becomes 14:05:30 on the base day, the same base the schedule times
            ' are converted to below.
            hora_actu = Format(local_pais.ToLocalTime, "HH:mm:ss")


            ' Single quotes in the account and partition are doubled so the values stay inside
            ' their SQL string literals. Only the first matching row is ever read.
            rs_mst3.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m3, "'", "''") & "' and num_part = '" & Replace(num_part_m3, "'", "''") & "'", Module1.dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' With no schedule row, all checks are skipped and the function closes the recordset
            ' and returns False.
            If rs_mst3.EOF = False Then
                ' A null activo1 skips shift 1 entirely, and control falls through to the activo2
                ' section.
                If IsDBNull(rs_mst3.Fields("activo1").Value) = False Then
                    ' The flag is compared as text. A boolean column converts to "True" or
                    ' "False", and any value other than "True" skips shift 1.
                    If rs_mst3.Fields("activo1").Value.ToString = "True" Then
                        ' Only the block matching dia_sem runs. A block that neither returns nor
                        ' jumps lets control pass the remaining non-matching checks and reach the
                        ' activo2 label.
                        If dia_sem = 1 Then
                            ' A parse failure in any of this day's columns is logged with the
                            ' shift and weekday and does not reach the outer handler.
                            Try
                                'lunes
                                If IsDBNull(rs_mst3.Fields("lun_ap1").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The opening column is used only when it parses to something
                                    ' other than 00:00:00, so midnight means "no opening time"
                                    ' rather than an opening at midnight.
                                    hora_lun_ap1 = Format(Date.Parse(rs_mst3.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                    ' Because And binds tighter than AndAlso, the null and
                                    ' empty-string tests are evaluated first, and an empty delay
                                    ' never reaches Date.Parse. A delay of 00:00:00 is ignored the
                                    ' same way.
                                    If IsDBNull(rs_mst3.Fields("ret_ape_lun").Value) = False And rs_mst3.Fields("ret_ape_lun").Value.ToString <> "" AndAlso Format(Date.Parse(rs_mst3.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' The comparison time becomes SumarHoras of the opening
                                        ' and delay strings, reformatted to a time of day, and
                                        ' replaces the plain opening time set just above.
                                        hora_lun_ap1 = Format(Date.Parse(SumarHoras(rs_mst3.Fields("lun_ap1").Value.ToString, rs_mst3.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                ' The closing time follows the same rule, where midnight means
                                ' unset; otherwise hora_lun_ci1 keeps its earlier value.
                                If IsDBNull(rs_mst3.Fields("lun_ci1").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Only the closing time is set here; there is no delay for
                                    ' closing.
                                    hora_lun_ci1 = Format(Date.Parse(rs_mst3.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                ' Shift 1 counts as passed when there is no opening time, or when
                                ' the delayed opening time or the closing time is earlier than
                                ' now. Example: with an opening of 08:00, a closing of 14:00 and a
                                ' current time of 09:30, 08:00 < 09:30, so the branch is taken. At
                                ' 07:00 neither time is past, and control falls through to
                                ' activo2.
                                If IsDBNull(rs_mst3.Fields("lun_ap1").Value) = True OrElse Format(Date.Parse(rs_mst3.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_lun_ap1 < hora_actu Or hora_lun_ci1 < hora_actu Then
                                    ' Only a passed closing time hands over to shift 2, and only
                                    ' when activo2 is "True". Example: with an opening of 08:00, a
                                    ' closing of 14:00, a current time of 15:00 and activo2
                                    ' "True", control jumps to the shift-2 test. At 09:30 the
                                    ' closing time is not past, so True is returned at once.
                                    If rs_mst3.Fields("activo2").Value.ToString = "True" AndAlso hora_lun_ci1 < hora_actu Then
                                        ' Jumps out of the Try block to the activo2 label and
                                        ' skips the remaining shift-1 weekday checks.
                                        GoTo activo2
                                    Else
                                        ' This branch is reached when the opening time is past, or
                                        ' when closing is past and shift 2 is not active. The
                                        ' result is True and the function returns immediately.
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                ' Resets the VB Err object; the exception itself is handled by
                                ' this Catch.
                                Err.Clear()
                                ' After logging, control continues past this block and reaches the
                                ' activo2 section, so a failure in shift 1 still lets shift 2
                                ' decide. The tag records the shift and weekday number.
                                errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_apert - activo 1 - dia 1 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Tuesday uses the same rules as the Monday block, reading the mar_
                        ' columns and the ret_ape_mar delay.
                        If dia_sem = 2 Then
                            Try
                                'martes
                                If IsDBNull(rs_mst3.Fields("mar_ap1").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ap1 = Format(Date.Parse(rs_mst3.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_mst3.Fields("ret_ape_mar").Value) = False And rs_mst3.Fields("ret_ape_mar").Value.ToString <> "" AndAlso Format(Date.Parse(rs_mst3.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_lun_ap1 = Format(Date.Parse(SumarHoras(rs_mst3.Fields("mar_ap1").Value.ToString, rs_mst3.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_mst3.Fields("mar_ci1").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ci1 = Format(Date.Parse(rs_mst3.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_mst3.Fields("mar_ap1").Value) = True OrElse Format(Date.Parse(rs_mst3.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_lun_ap1 < hora_actu Or hora_lun_ci1 < hora_actu Then
                                    If rs_mst3.Fields("activo2").Value.ToString = "True" AndAlso hora_lun_ci1 < hora_actu Then
                                        GoTo activo2
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_apert - activo 1 - dia 2 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Wednesday uses the same sequence with the mie_ columns and ret_ape_mie.
                        If dia_sem = 3 Then
                            Try
                                'miercoles
                                If IsDBNull(rs_mst3.Fields("mie_ap1").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ap1 = Format(Date.Parse(rs_mst3.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_mst3.Fields("ret_ape_mie").Value) = False And rs_mst3.Fields("ret_ape_mie").Value.ToString <> "" AndAlso Format(Date.Parse(rs_mst3.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_lun_ap1 = Format(Date.Parse(SumarHoras(rs_mst3.Fields("mie_ap1").Value.ToString, rs_mst3.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_mst3.Fields("mie_ci1").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ci1 = Format(Date.Parse(rs_mst3.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_mst3.Fields("mie_ap1").Value) = True OrElse Format(Date.Parse(rs_mst3.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_lun_ap1 < hora_actu Or hora_lun_ci1 < hora_actu Then
                                    If rs_mst3.Fields("activo2").Value.ToString = "True" AndAlso hora_lun_ci1 < hora_actu Then
                                        GoTo activo2
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_apert - activo 1 - dia 3 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If

                        ' Thursday uses the jue_ columns and ret_ape_jue, with the same rules as
                        ' Monday.
                        If dia_sem = 4 Then
                            Try
                                'jueves
                                If IsDBNull(rs_mst3.Fields("jue_ap1").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ap1 = Format(Date.Parse(rs_mst3.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_mst3.Fields("ret_ape_jue").Value) = False And rs_mst3.Fields("ret_ape_jue").Value.ToString <> "" AndAlso Format(Date.Parse(rs_mst3.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_lun_ap1 = Format(Date.Parse(SumarHoras(rs_mst3.Fields("jue_ap1").Value.ToString, rs_mst3.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_mst3.Fields("jue_ci1").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ci1 = Format(Date.Parse(rs_mst3.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_mst3.Fields("jue_ap1").Value) = True OrElse Format(Date.Parse(rs_mst3.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_lun_ap1 < hora_actu Or hora_lun_ci1 < hora_actu Then
                                    If rs_mst3.Fields("activo2").Value.ToString = "True" AndAlso hora_lun_ci1 < hora_actu Then
                                        GoTo activo2
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_apert - activo 1 - dia 4 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Friday uses the vie_ columns and ret_ape_vie.
                        If dia_sem = 5 Then
                            Try
                                'viernes
                                If IsDBNull(rs_mst3.Fields("vie_ap1").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ap1 = Format(Date.Parse(rs_mst3.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_mst3.Fields("ret_ape_vie").Value) = False And rs_mst3.Fields("ret_ape_vie").Value.ToString <> "" AndAlso Format(Date.Parse(rs_mst3.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_lun_ap1 = Format(Date.Parse(SumarHoras(rs_mst3.Fields("vie_ap1").Value.ToString, rs_mst3.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_mst3.Fields("vie_ci1").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ci1 = Format(Date.Parse(rs_mst3.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_mst3.Fields("vie_ap1").Value) = True OrElse Format(Date.Parse(rs_mst3.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_lun_ap1 < hora_actu Or hora_lun_ci1 < hora_actu Then
                                    If rs_mst3.Fields("activo2").Value.ToString = "True" AndAlso hora_lun_ci1 < hora_actu Then
                                        GoTo activo2
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_apert - activo 1 - dia 5 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Saturday uses the sab_ columns and ret_ape_sab.
                        If dia_sem = 6 Then
                            Try
                                'sabado
                                If IsDBNull(rs_mst3.Fields("sab_ap1").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ap1 = Format(Date.Parse(rs_mst3.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_mst3.Fields("ret_ape_sab").Value) = False And rs_mst3.Fields("ret_ape_sab").Value.ToString <> "" AndAlso Format(Date.Parse(rs_mst3.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_lun_ap1 = Format(Date.Parse(SumarHoras(rs_mst3.Fields("sab_ap1").Value.ToString, rs_mst3.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_mst3.Fields("sab_ci1").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ci1 = Format(Date.Parse(rs_mst3.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_mst3.Fields("sab_ap1").Value) = True OrElse Format(Date.Parse(rs_mst3.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_lun_ap1 < hora_actu Or hora_lun_ci1 < hora_actu Then
                                    If rs_mst3.Fields("activo2").Value.ToString = "True" AndAlso hora_lun_ci1 < hora_actu Then
                                        GoTo activo2
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_apert - activo 1 - dia 6 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Sunday, where dia_sem is 7, uses the dom_ columns and ret_ape_dom. This
                        ' is the last shift-1 block before the activo2 label.
                        If dia_sem = 7 Then
                            Try
                                'domingo
                                If IsDBNull(rs_mst3.Fields("dom_ap1").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ap1 = Format(Date.Parse(rs_mst3.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_mst3.Fields("ret_ape_dom").Value) = False And rs_mst3.Fields("ret_ape_dom").Value.ToString <> "" AndAlso Format(Date.Parse(rs_mst3.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_lun_ap1 = Format(Date.Parse(SumarHoras(rs_mst3.Fields("dom_ap1").Value.ToString, rs_mst3.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_mst3.Fields("dom_ci1").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ci1 = Format(Date.Parse(rs_mst3.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_mst3.Fields("dom_ap1").Value) = True OrElse Format(Date.Parse(rs_mst3.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_lun_ap1 < hora_actu Or hora_lun_ci1 < hora_actu Then
                                    If rs_mst3.Fields("activo2").Value.ToString = "True" AndAlso hora_lun_ci1 < hora_actu Then
                                        GoTo activo2
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_apert - activo 1 - dia 7 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                    End If
                End If
' Reached either by a GoTo after a passed shift-1 closing time, or by falling through when shift 1
' is inactive, not yet passed, or failed. hora_lun_ap1 and hora_lun_ci1 arrive still holding the
' shift-1 values.
activo2:
                ' A null activo2 ends the checks, and the function returns False.
                If IsDBNull(rs_mst3.Fields("activo2").Value) = False Then
                    ' Uses the same text comparison as activo1; any value other than "True"
                    ' returns False.
                    If rs_mst3.Fields("activo2").Value.ToString = "True" Then
                        ' The shift-2 blocks have no further handover. A passed shift-2 opening or
                        ' closing time returns True, and anything else falls through to False.
                        If dia_sem = 1 Then
                            Try
                                'lunes
                                If IsDBNull(rs_mst3.Fields("lun_ap2").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' The second opening time uses the same delay column as shift
                                    ' 1 (ret_ape_lun); there is no separate delay per shift.
                                    hora_lun_ap1 = Format(Date.Parse(rs_mst3.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_mst3.Fields("ret_ape_lun").Value) = False And rs_mst3.Fields("ret_ape_lun").Value.ToString <> "" AndAlso Format(Date.Parse(rs_mst3.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' SumarHoras receives the raw field strings. If its result
                                        ' does not parse with Date.Parse, this block's Catch logs
                                        ' the failure.
                                        hora_lun_ap1 = Format(Date.Parse(SumarHoras(rs_mst3.Fields("lun_ap2").Value.ToString, rs_mst3.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                ' When lun_ci2 is null or midnight, hora_lun_ci1 still holds shift
                                ' 1's closing time or the default, and that value is what gets
                                ' compared below.
                                If IsDBNull(rs_mst3.Fields("lun_ci2").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ci1 = Format(Date.Parse(rs_mst3.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                ' Example: with shift 2 opening at 16:00 and closing at 20:00, and
                                ' a current time of 15:00 after a shift-1 close of 14:00, both
                                ' times are later than now, so the function ends with False. At
                                ' 16:30 it returns True.
                                If IsDBNull(rs_mst3.Fields("lun_ap2").Value) = True OrElse Format(Date.Parse(rs_mst3.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_lun_ap1 < hora_actu Or hora_lun_ci1 < hora_actu Then
                                    ' True here means today's second shift has been passed.
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                ' A failure here is logged, and control drops to the Close and the
                                ' False result, because no later block matches the same weekday.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_apert - activo 2 - dia 1 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Tuesday shift 2 uses mar_ap2 and mar_ci2 with the ret_ape_mar delay.
                        If dia_sem = 2 Then
                            Try
                                'martes
                                If IsDBNull(rs_mst3.Fields("mar_ap2").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ap1 = Format(Date.Parse(rs_mst3.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_mst3.Fields("ret_ape_mar").Value) = False And rs_mst3.Fields("ret_ape_mar").Value.ToString <> "" AndAlso Format(Date.Parse(rs_mst3.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_lun_ap1 = Format(Date.Parse(SumarHoras(rs_mst3.Fields("mar_ap2").Value.ToString, rs_mst3.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_mst3.Fields("mar_ci2").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ci1 = Format(Date.Parse(rs_mst3.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_mst3.Fields("mar_ap2").Value) = True OrElse Format(Date.Parse(rs_mst3.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_lun_ap1 < hora_actu Or hora_lun_ci1 < hora_actu Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_apert - activo 2 - dia 2 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Wednesday shift 2 uses mie_ap2 and mie_ci2, with the delay ret_ape_mie.
                        If dia_sem = 3 Then
                            Try
                                'miercoles
                                If IsDBNull(rs_mst3.Fields("mie_ap2").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ap1 = Format(Date.Parse(rs_mst3.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_mst3.Fields("ret_ape_mie").Value) = False And rs_mst3.Fields("ret_ape_mie").Value.ToString <> "" AndAlso Format(Date.Parse(rs_mst3.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_lun_ap1 = Format(Date.Parse(SumarHoras(rs_mst3.Fields("mie_ap2").Value.ToString, rs_mst3.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_mst3.Fields("mie_ci2").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ci1 = Format(Date.Parse(rs_mst3.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_mst3.Fields("mie_ap2").Value) = True OrElse Format(Date.Parse(rs_mst3.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_lun_ap1 < hora_actu Or hora_lun_ci1 < hora_actu Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_apert - activo 2 - dia 3 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If

                        ' Thursday shift 2 uses jue_ap2 and jue_ci2, with the delay ret_ape_jue.
                        If dia_sem = 4 Then
                            Try
                                'jueves
                                If IsDBNull(rs_mst3.Fields("jue_ap2").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ap1 = Format(Date.Parse(rs_mst3.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_mst3.Fields("ret_ape_jue").Value) = False And rs_mst3.Fields("ret_ape_jue").Value.ToString <> "" AndAlso Format(Date.Parse(rs_mst3.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_lun_ap1 = Format(Date.Parse(SumarHoras(rs_mst3.Fields("jue_ap2").Value.ToString, rs_mst3.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_mst3.Fields("jue_ci2").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ci1 = Format(Date.Parse(rs_mst3.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_mst3.Fields("jue_ap2").Value) = True OrElse Format(Date.Parse(rs_mst3.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_lun_ap1 < hora_actu Or hora_lun_ci1 < hora_actu Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_apert - activo 2 - dia 4 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Friday shift 2 uses vie_ap2 and vie_ci2, with the delay ret_ape_vie.
                        If dia_sem = 5 Then
                            Try
                                'viernes
                                If IsDBNull(rs_mst3.Fields("vie_ap2").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ap1 = Format(Date.Parse(rs_mst3.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_mst3.Fields("ret_ape_vie").Value) = False And rs_mst3.Fields("ret_ape_vie").Value.ToString <> "" AndAlso Format(Date.Parse(rs_mst3.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_lun_ap1 = Format(Date.Parse(SumarHoras(rs_mst3.Fields("vie_ap2").Value.ToString, rs_mst3.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_mst3.Fields("vie_ci2").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ci1 = Format(Date.Parse(rs_mst3.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_mst3.Fields("vie_ap2").Value) = True OrElse Format(Date.Parse(rs_mst3.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_lun_ap1 < hora_actu Or hora_lun_ci1 < hora_actu Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_apert - activo 2 - dia 5 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Saturday shift 2 uses sab_ap2 and sab_ci2, with the delay ret_ape_sab.
                        If dia_sem = 6 Then
                            Try
                                'sabado
                                If IsDBNull(rs_mst3.Fields("sab_ap2").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ap1 = Format(Date.Parse(rs_mst3.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_mst3.Fields("ret_ape_sab").Value) = False And rs_mst3.Fields("ret_ape_sab").Value.ToString <> "" AndAlso Format(Date.Parse(rs_mst3.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_lun_ap1 = Format(Date.Parse(SumarHoras(rs_mst3.Fields("sab_ap2").Value.ToString, rs_mst3.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_mst3.Fields("sab_ci2").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ci1 = Format(Date.Parse(rs_mst3.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_mst3.Fields("sab_ap2").Value) = True OrElse Format(Date.Parse(rs_mst3.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_lun_ap1 < hora_actu Or hora_lun_ci1 < hora_actu Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_apert - activo 2 - dia 6 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                        ' Sunday shift 2 uses dom_ap2 and dom_ci2, with the delay ret_ape_dom.
                        ' This is the last check before the False result.
                        If dia_sem = 7 Then
                            Try
                                'domingo
                                If IsDBNull(rs_mst3.Fields("dom_ap2").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ap1 = Format(Date.Parse(rs_mst3.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_mst3.Fields("ret_ape_dom").Value) = False And rs_mst3.Fields("ret_ape_dom").Value.ToString <> "" AndAlso Format(Date.Parse(rs_mst3.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_lun_ap1 = Format(Date.Parse(SumarHoras(rs_mst3.Fields("dom_ap2").Value.ToString, rs_mst3.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_mst3.Fields("dom_ci2").Value) = False AndAlso Format(Date.Parse(rs_mst3.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_lun_ci1 = Format(Date.Parse(rs_mst3.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                End If

                                If IsDBNull(rs_mst3.Fields("dom_ap2").Value) = True OrElse Format(Date.Parse(rs_mst3.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_lun_ap1 < hora_actu Or hora_lun_ci1 < hora_actu Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_apert - activo 2 - dia 7 - " & cuenta_m3 & " num_part: " & num_part_m3)
                            End Try
                        End If
                    End If
                End If
            End If
            ' Reached only when no shift was found passed: no row, inactive shifts, times not yet
            ' reached, or errors caught inside the weekday blocks.
            rs_mst3.Close()
            ' The result on this path is always False; True is only ever returned from inside the
            ' weekday blocks.
            pasada_apert = False
        Catch ex As Exception
            ' Anything raised outside the weekday Try blocks ends here, including the query, the
            ' activo1 and activo2 field reads, and the Close call.
            Err.Clear()
            If Not rs_mst3 Is Nothing Then
                ' A State above 0 means the recordset is open, since ADO's closed state is 0, so
                ' Close is called only on an open recordset.
                If rs_mst3.State > 0 Then
                    rs_mst3.Filter = ""
                    rs_mst3.Close()
                End If
                ' Releases the reference; the function result stays False.
                rs_mst3 = Nothing
            End If
            ' This message carries only the function name, without the account and partition that
            ' the per-day messages include.
            errors_log(ex.Message, "Servicio Eventos - Module2.3 - pasada_apert")
        Finally
            If Not rs_mst3 Is Nothing AndAlso rs_mst3.State > 0 Then rs_mst3.Close()
        End Try
    End Function

#End Region
End Module
