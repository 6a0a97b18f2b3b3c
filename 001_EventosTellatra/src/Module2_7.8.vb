Option Strict Off
Option Explicit On
Imports ADODB

Partial Module Module2_7
    ''' <summary>
    ''' Decides from the first horario row for the account and partition whether the current local
    ''' time of day is past today's opening slot. Slot 1 is evaluated first. Slot 2 is evaluated
    ''' whenever slot 1 gives no True. Returns True as soon as either slot's test holds. Returns
    ''' False when no row exists, neither slot holds, or an unhandled error occurs.
    ''' </summary>
    Private Function pasada_apert(ByVal cuenta_m7 As String, ByVal num_part_m7 As String) As Boolean
        ' Start of whichever slot is being tested: the opening time, or the SumarHoras result when
        ' a delay is set. It is never reset between slot 1 and slot 2, so a slot-2 opening of
        ' 00:00:00 leaves slot 1's start in place.
        Dim hora_inicio_activo1 As Date
        ' End of the slot being tested. It stays at Date.MinValue (midnight on 1/1/0001) until a
        ' non-midnight closing time is read, and that value compares below any current time except
        ' exactly 00:00:00.
        Dim hora_fin_activo1 As Date
        ' Holds only a time of day, on the same 1/1/0001 date as the schedule values, so every
        ' comparison below is a comparison of clock times within one day.
        Dim hora_actual As Date

        ' Opened on the shared dbs connection. It is closed at the end of the False path, in the
        ' outer Catch, and in the Finally after a True return.
        Dim rs_e7 As ADODB.Recordset = New ADODB.Recordset
        ' 1 = Monday through 7 = Sunday, matching the lun, mar, mie, jue, vie, sab and dom field
        ' prefixes used by the day blocks.
        Dim dia_numero As Integer
        ' Default result. It is set to True only immediately before an Exit Function, so every
        ' other exit returns False.
        pasada_apert = False
        Try
            'Establecemos el dia de la semana
            dia_numero = Weekday((Now), vbMonday)
            ' Converting to UTC and back to local time yields the local clock time again. Only its
            ' time part is kept on the next line.
            hora_actual = Now.ToUniversalTime
            ' Format returns a string such as "09:30:00". Option Strict Off converts it back to a
            ' Date with no date part, which is what lets it be compared with the parsed schedule
            ' times.
            hora_actual = Format(hora_actual.ToLocalTime(), "HH:mm:ss")
            ' Quotes in both keys are doubled before being embedded in the SQL text. Only the
            ' first matching row is ever read, so duplicate schedule rows for one partition are
            ' ignored.
            rs_e7.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m7, "'", "''") & "' and num_part = '" & Replace(num_part_m7, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            ' No schedule row means nothing can be outside it: control skips straight to the close
            ' and returns False.
            If rs_e7.EOF = False Then
                ' A NULL activo1 skips slot 1 entirely and goes on to the slot-2 checks.
                If IsDBNull(rs_e7.Fields("activo1").Value) = False Then
                    ' The boolean field is compared through its string form, so only a value whose
                    ' ToString is exactly "True" enables slot 1.
                    If rs_e7.Fields("activo1").Value.ToString = "True" Then
                        ' Monday, slot 1: opening lun_ap1, closing lun_ci1, delay ret_ape_lun.
                        If dia_numero = 1 Then
                            ' Each day has its own Try, so a value that fails to parse is logged
                            ' and evaluation continues with the slot-2 checks instead of aborting
                            ' the whole method.
                            Try
                                ' 00:00:00 is treated as "no opening set", and so is a NULL field,
                                ' which AndAlso keeps away from Date.Parse.
                                If IsDBNull(rs_e7.Fields("lun_ap1").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    ' Without a delay, the start is the configured opening time
                                    ' itself.
                                    hora_inicio_activo1 = Format(Date.Parse(rs_e7.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                    ' The delay must be non-NULL, non-empty and not 00:00:00. A
                                    ' NULL value gives an empty string, which fails the second
                                    ' test, so AndAlso never parses it.
                                    If IsDBNull(rs_e7.Fields("ret_ape_lun").Value) = False And rs_e7.Fields("ret_ape_lun").Value.ToString <> "" AndAlso Format(Date.Parse(rs_e7.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' With a delay, the start becomes the SumarHoras result
                                        ' for the opening time and the delay. That result must
                                        ' parse as a time, or the Catch takes over.
                                        hora_inicio_activo1 = Format(Date.Parse(SumarHoras(rs_e7.Fields("lun_ap1").Value.ToString, rs_e7.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                ' A NULL or midnight closing time leaves hora_fin_activo1 at
                                ' Date.MinValue, which the next test treats as already passed.
                                If IsDBNull(rs_e7.Fields("lun_ci1").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin_activo1 = Format(Date.Parse(rs_e7.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example with lun_ap1 08:00, no delay and lun_ci1 14:00. At 09:00
                                ' the start 08:00 < 09:00 holds, so the test is true. At 07:30
                                ' neither 08:00 nor 14:00 is below 07:30, so there is no verdict
                                ' and the slot-2 checks run.
                                If IsDBNull(rs_e7.Fields("lun_ap1").Value) OrElse Format(Date.Parse(rs_e7.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio_activo1 < hora_actual Or hora_fin_activo1 < hora_actual Then
                                    ' Only when slot 2 is enabled and slot 1 has already closed is
                                    ' the decision handed to slot 2. For example, at 15:00 with
                                    ' lun_ci1 14:00, 14:00 < 15:00 holds. A NULL activo2 gives ""
                                    ' here and so returns True.
                                    If rs_e7.Fields("activo2").Value.ToString = "True" AndAlso hora_fin_activo1 < hora_actual Then
                                        ' Exit Try skips the remaining day blocks, because their
                                        ' day numbers cannot match, and continues at the slot-2
                                        ' section.
                                        Exit Try
                                    Else
                                        ' Slot 1 alone decides the result, and slot 2 is not
                                        ' consulted.
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                ' The day's slot-1 check gives no verdict. The error is logged
                                ' with the slot and day number, and evaluation continues with slot
                                ' 2.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 1 - dia 1 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If

                        ' Tuesday, slot 1: mar_ap1, mar_ci1 and ret_ape_mar, evaluated with the
                        ' same rules as Monday.
                        If dia_numero = 2 Then
                            Try
                                If IsDBNull(rs_e7.Fields("mar_ap1").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio_activo1 = Format(Date.Parse(rs_e7.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_e7.Fields("ret_ape_mar").Value) = False And rs_e7.Fields("ret_ape_mar").Value.ToString <> "" AndAlso Format(Date.Parse(rs_e7.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio_activo1 = Format(Date.Parse(SumarHoras(rs_e7.Fields("mar_ap1").Value.ToString, rs_e7.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_e7.Fields("mar_ci1").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin_activo1 = Format(Date.Parse(rs_e7.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Same decision as Monday. OrElse skips the parse when mar_ap1 is
                                ' NULL.
                                If IsDBNull(rs_e7.Fields("mar_ap1").Value) OrElse Format(Date.Parse(rs_e7.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio_activo1 < hora_actual Or hora_fin_activo1 < hora_actual Then
                                    If rs_e7.Fields("activo2").Value.ToString = "True" AndAlso hora_fin_activo1 < hora_actual Then
                                        Exit Try
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 1 - dia 2 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If

                        ' Wednesday, slot 1: mie_ap1, mie_ci1 and ret_ape_mie.
                        If dia_numero = 3 Then
                            Try
                                If IsDBNull(rs_e7.Fields("mie_ap1").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio_activo1 = Format(Date.Parse(rs_e7.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_e7.Fields("ret_ape_mie").Value) = False And rs_e7.Fields("ret_ape_mie").Value.ToString <> "" AndAlso Format(Date.Parse(rs_e7.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio_activo1 = Format(Date.Parse(SumarHoras(rs_e7.Fields("mie_ap1").Value.ToString, rs_e7.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_e7.Fields("mie_ci1").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin_activo1 = Format(Date.Parse(rs_e7.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_e7.Fields("mie_ap1").Value) OrElse Format(Date.Parse(rs_e7.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio_activo1 < hora_actual Or hora_fin_activo1 < hora_actual Then
                                    If rs_e7.Fields("activo2").Value.ToString = "True" AndAlso hora_fin_activo1 < hora_actual Then
                                        Exit Try
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 1 - dia 3 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If

                        ' Thursday, slot 1: jue_ap1, jue_ci1 and ret_ape_jue.
                        If dia_numero = 4 Then
                            Try
                                If IsDBNull(rs_e7.Fields("jue_ap1").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio_activo1 = Format(Date.Parse(rs_e7.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_e7.Fields("ret_ape_jue").Value) = False And rs_e7.Fields("ret_ape_jue").Value.ToString <> "" AndAlso Format(Date.Parse(rs_e7.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio_activo1 = Format(Date.Parse(SumarHoras(rs_e7.Fields("jue_ap1").Value.ToString, rs_e7.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_e7.Fields("jue_ci1").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin_activo1 = Format(Date.Parse(rs_e7.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_e7.Fields("jue_ap1").Value) OrElse Format(Date.Parse(rs_e7.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio_activo1 < hora_actual Or hora_fin_activo1 < hora_actual Then
                                    If rs_e7.Fields("activo2").Value.ToString = "True" AndAlso hora_fin_activo1 < hora_actual Then
                                        Exit Try
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 1 - dia 4 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If

                        ' Friday, slot 1: vie_ap1, vie_ci1 and ret_ape_vie.
                        If dia_numero = 5 Then
                            Try
                                If IsDBNull(rs_e7.Fields("vie_ap1").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio_activo1 = Format(Date.Parse(rs_e7.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_e7.Fields("ret_ape_vie").Value) = False And rs_e7.Fields("ret_ape_vie").Value.ToString <> "" AndAlso Format(Date.Parse(rs_e7.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio_activo1 = Format(Date.Parse(SumarHoras(rs_e7.Fields("vie_ap1").Value.ToString, rs_e7.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_e7.Fields("vie_ci1").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin_activo1 = Format(Date.Parse(rs_e7.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_e7.Fields("vie_ap1").Value) OrElse Format(Date.Parse(rs_e7.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio_activo1 < hora_actual Or hora_fin_activo1 < hora_actual Then
                                    If rs_e7.Fields("activo2").Value.ToString = "True" AndAlso hora_fin_activo1 < hora_actual Then
                                        Exit Try
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 1 - dia 5 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If

                        ' Saturday, slot 1: sab_ap1, sab_ci1 and ret_ape_sab.
                        If dia_numero = 6 Then
                            Try
                                If IsDBNull(rs_e7.Fields("sab_ap1").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio_activo1 = Format(Date.Parse(rs_e7.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_e7.Fields("ret_ape_sab").Value) = False And rs_e7.Fields("ret_ape_sab").Value.ToString <> "" AndAlso Format(Date.Parse(rs_e7.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio_activo1 = Format(Date.Parse(SumarHoras(rs_e7.Fields("sab_ap1").Value.ToString, rs_e7.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_e7.Fields("sab_ci1").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin_activo1 = Format(Date.Parse(rs_e7.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_e7.Fields("sab_ap1").Value) OrElse Format(Date.Parse(rs_e7.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio_activo1 < hora_actual Or hora_fin_activo1 < hora_actual Then
                                    If rs_e7.Fields("activo2").Value.ToString = "True" AndAlso hora_fin_activo1 < hora_actual Then
                                        Exit Try
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 1 - dia 6 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If

                        ' Sunday, slot 1: dom_ap1, dom_ci1 and ret_ape_dom.
                        If dia_numero = 7 Then
                            Try
                                If IsDBNull(rs_e7.Fields("dom_ap1").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio_activo1 = Format(Date.Parse(rs_e7.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_e7.Fields("ret_ape_dom").Value) = False And rs_e7.Fields("ret_ape_dom").Value.ToString <> "" AndAlso Format(Date.Parse(rs_e7.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio_activo1 = Format(Date.Parse(SumarHoras(rs_e7.Fields("dom_ap1").Value.ToString, rs_e7.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_e7.Fields("dom_ci1").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin_activo1 = Format(Date.Parse(rs_e7.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_e7.Fields("dom_ap1").Value) OrElse Format(Date.Parse(rs_e7.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio_activo1 < hora_actual Or hora_fin_activo1 < hora_actual Then
                                    ' As on the other days, deferral to slot 2 happens only when
                                    ' slot 1's closing time is already below the current time.
                                    If rs_e7.Fields("activo2").Value.ToString = "True" AndAlso hora_fin_activo1 < hora_actual Then
                                        Exit Try
                                    Else
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 1 - dia 7 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If
                    End If
                End If



                ' Reached when slot 1 is disabled, has no verdict yet, was deferred by Exit Try,
                ' or threw an error. A NULL activo2 ends the method with False.
                If IsDBNull(rs_e7.Fields("activo2").Value) = False Then
                    ' Slot 2 is enabled by the same string comparison used for activo1.
                    If rs_e7.Fields("activo2").Value.ToString = "True" Then

                        ' Monday, slot 2: lun_ap2 and lun_ci2, but the same ret_ape_lun delay as
                        ' slot 1.
                        If dia_numero = 1 Then
                            Try
                                ' A NULL or midnight lun_ap2 leaves hora_inicio_activo1 with
                                ' whatever slot 1 stored, or with Date.MinValue if slot 1 set
                                ' nothing.
                                If IsDBNull(rs_e7.Fields("lun_ap2").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio_activo1 = Format(Date.Parse(rs_e7.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_e7.Fields("ret_ape_lun").Value) = False And rs_e7.Fields("ret_ape_lun").Value.ToString <> "" AndAlso Format(Date.Parse(rs_e7.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio_activo1 = Format(Date.Parse(SumarHoras(rs_e7.Fields("lun_ap2").Value.ToString, rs_e7.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                ' A NULL or midnight lun_ci2 keeps the previous closing value, so
                                ' slot 1's closing time can decide this test.
                                If IsDBNull(rs_e7.Fields("lun_ci2").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin_activo1 = Format(Date.Parse(rs_e7.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example with slot 2 from 16:00 to 20:00 and no delay. At 15:00
                                ' neither 16:00 nor 20:00 is below 15:00, so the result is False.
                                ' At 17:00, 16:00 < 17:00 holds and the method returns True.
                                If IsDBNull(rs_e7.Fields("lun_ap2").Value) OrElse Format(Date.Parse(rs_e7.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio_activo1 < hora_actual Or hora_fin_activo1 < hora_actual Then
                                    ' Unlike slot 1 there is no later slot to defer to, so any
                                    ' true test is final.
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                ' A parse failure here is logged and the method then falls through
                                ' to return False.
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 2 - dia 1 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If

                        ' Tuesday, slot 2: mar_ap2, mar_ci2 and the shared ret_ape_mar delay.
                        If dia_numero = 2 Then
                            Try
                                If IsDBNull(rs_e7.Fields("mar_ap2").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio_activo1 = Format(Date.Parse(rs_e7.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_e7.Fields("ret_ape_mar").Value) = False And rs_e7.Fields("ret_ape_mar").Value.ToString <> "" AndAlso Format(Date.Parse(rs_e7.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio_activo1 = Format(Date.Parse(SumarHoras(rs_e7.Fields("mar_ap2").Value.ToString, rs_e7.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_e7.Fields("mar_ci2").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin_activo1 = Format(Date.Parse(rs_e7.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_e7.Fields("mar_ap2").Value) OrElse Format(Date.Parse(rs_e7.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio_activo1 < hora_actual Or hora_fin_activo1 < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 2 - dia 2 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If

                        ' Wednesday, slot 2: mie_ap2, mie_ci2 and ret_ape_mie.
                        If dia_numero = 3 Then
                            Try
                                If IsDBNull(rs_e7.Fields("mie_ap2").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio_activo1 = Format(Date.Parse(rs_e7.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_e7.Fields("ret_ape_mie").Value) = False And rs_e7.Fields("ret_ape_mie").Value.ToString <> "" AndAlso Format(Date.Parse(rs_e7.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio_activo1 = Format(Date.Parse(SumarHoras(rs_e7.Fields("mie_ap2").Value.ToString, rs_e7.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_e7.Fields("mie_ci2").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin_activo1 = Format(Date.Parse(rs_e7.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_e7.Fields("mie_ap2").Value) OrElse Format(Date.Parse(rs_e7.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio_activo1 < hora_actual Or hora_fin_activo1 < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 2 - dia 3 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If

                        ' Thursday, slot 2: jue_ap2, jue_ci2 and ret_ape_jue.
                        If dia_numero = 4 Then
                            Try
                                If IsDBNull(rs_e7.Fields("jue_ap2").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio_activo1 = Format(Date.Parse(rs_e7.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_e7.Fields("ret_ape_jue").Value) = False And rs_e7.Fields("ret_ape_jue").Value.ToString <> "" AndAlso Format(Date.Parse(rs_e7.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio_activo1 = Format(Date.Parse(SumarHoras(rs_e7.Fields("jue_ap2").Value.ToString, rs_e7.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_e7.Fields("jue_ci2").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin_activo1 = Format(Date.Parse(rs_e7.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_e7.Fields("jue_ap2").Value) OrElse Format(Date.Parse(rs_e7.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio_activo1 < hora_actual Or hora_fin_activo1 < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 2 - dia 4 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If


                        ' Friday, slot 2: vie_ap2, vie_ci2 and ret_ape_vie.
                        If dia_numero = 5 Then
                            Try
                                If IsDBNull(rs_e7.Fields("vie_ap2").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio_activo1 = Format(Date.Parse(rs_e7.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_e7.Fields("ret_ape_vie").Value) = False And rs_e7.Fields("ret_ape_vie").Value.ToString <> "" AndAlso Format(Date.Parse(rs_e7.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio_activo1 = Format(Date.Parse(SumarHoras(rs_e7.Fields("vie_ap2").Value.ToString, rs_e7.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_e7.Fields("vie_ci2").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin_activo1 = Format(Date.Parse(rs_e7.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_e7.Fields("vie_ap2").Value) OrElse Format(Date.Parse(rs_e7.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio_activo1 < hora_actual Or hora_fin_activo1 < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 2 - dia 5 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If


                        ' Saturday, slot 2: sab_ap2, sab_ci2 and ret_ape_sab.
                        If dia_numero = 6 Then
                            Try
                                If IsDBNull(rs_e7.Fields("sab_ap2").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio_activo1 = Format(Date.Parse(rs_e7.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_e7.Fields("ret_ape_sab").Value) = False And rs_e7.Fields("ret_ape_sab").Value.ToString <> "" AndAlso Format(Date.Parse(rs_e7.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio_activo1 = Format(Date.Parse(SumarHoras(rs_e7.Fields("sab_ap2").Value.ToString, rs_e7.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_e7.Fields("sab_ci2").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin_activo1 = Format(Date.Parse(rs_e7.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_e7.Fields("sab_ap2").Value) OrElse Format(Date.Parse(rs_e7.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio_activo1 < hora_actual Or hora_fin_activo1 < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 2 - dia 6 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If


                        ' Sunday, slot 2: dom_ap2, dom_ci2 and ret_ape_dom.
                        If dia_numero = 7 Then
                            Try
                                If IsDBNull(rs_e7.Fields("dom_ap2").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_inicio_activo1 = Format(Date.Parse(rs_e7.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                    If IsDBNull(rs_e7.Fields("ret_ape_dom").Value) = False And rs_e7.Fields("ret_ape_dom").Value.ToString <> "" AndAlso Format(Date.Parse(rs_e7.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        hora_inicio_activo1 = Format(Date.Parse(SumarHoras(rs_e7.Fields("dom_ap2").Value.ToString, rs_e7.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                    End If
                                End If
                                If IsDBNull(rs_e7.Fields("dom_ci2").Value) = False AndAlso Format(Date.Parse(rs_e7.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora_fin_activo1 = Format(Date.Parse(rs_e7.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_e7.Fields("dom_ap2").Value) OrElse Format(Date.Parse(rs_e7.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or hora_inicio_activo1 < hora_actual Or hora_fin_activo1 < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch ex As Exception
                                Err.Clear()
                                errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 2 - dia 7 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If

                    End If
                End If

            End If
            ' Only the paths that found no past slot reach this point, so this is where the
            ' recordset is released for a False result.
            rs_e7.Close()
            ' Neither slot reported the current time as past, including the cases with no row or
            ' with every day check failing.
            pasada_apert = False
            Exit Function
        Catch ex As Exception
            Err.Clear()
            ' Clears any filter and closes the recordset.
            If (Not rs_e7 Is Nothing) Then
                ' A State of zero means the recordset is closed. Close is called only when it is
                ' open, because Open may have failed before the recordset was ever opened.
                If rs_e7.State > 0 Then
                    rs_e7.Filter = ""
                    rs_e7.Close()
                End If
                ' Drops the recordset reference after it is closed.
                rs_e7 = Nothing
            End If
            ' Errors outside the per-day blocks, such as a failed query, are logged without the
            ' day, and the method returns the default False.
            errors_log(ex.Message, "Servicio Eventos - Module2.7 - pasada_apert")
        Finally
            If Not rs_e7 Is Nothing AndAlso rs_e7.State > 0 Then rs_e7.Close()
        End Try
    End Function
End Module
