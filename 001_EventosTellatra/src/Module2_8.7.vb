Partial Module Module2_8

    ''' <summary>
    ''' Reads one horario row for the account and partition and checks the current local time of day
    ''' against today's shift 1 and shift 2 windows. It returns True as soon as a shift check finds
    ''' the time outside its window. It returns False when no row matches, when no active shift
    ''' rejects the time, or when the outer Catch handles an error. Each window is built from the
    ''' day's opening time, which may be replaced by RestarHoras with the day's entry delay, and the
    ''' day's closing time.
    ''' </summary>
    Private Function fuera_apert(ByVal cuenta_m8 As String, ByVal num_part_m8 As String) As Boolean
        ' rs2 is closed and set to Nothing on every exit path: before each early return, in
        ' the cleanup after the checks, and in the outer Catch.
        Dim rs2 As ADODB.Recordset 'Objeto Recordset
        Try


            ' Default answer; any path that never meets an out-of-window condition ends up
            ' returning False.
            fuera_apert = False
            ' With Monday as the first day of the week, Weekday gives 1 for Monday through 7 for
            ' Sunday, which picks the lun, mar, mie, jue, vie, sab or dom column group below.
            ' Example: on a Wednesday this yields 3, so only the mie_ columns and ret_ing_mie are
            ' read.
            Dim day_week As Integer = Weekday(Now, FirstDayOfWeek.Monday)
            Dim hora_local As DateTime
            Dim dt2 As DateTime = Now
            ' Converting to UTC and then back with ToLocalTime gives local time again, so
            ' hora_local ends up holding the machine's local clock time.
            dt2 = dt2.ToUniversalTime
            ' Only the HH:mm:ss text is kept, and assigning it to a DateTime rebuilds a value on
            ' the default date, so every comparison below is by time of day alone. hora_ini and
            ' hora_fin are built the same way, which keeps both sides of each comparison on the
            ' same date.
            hora_local = Format(dt2.ToLocalTime, "HH:mm:ss")

            rs2 = New ADODB.Recordset
            ' Fetches the schedule row by account and partition. Each single quote in the inputs
            ' is doubled so it stays inside its SQL string literal. Only the first returned row is
            ' ever examined. The last two arguments are ADODB's numeric cursor-type and lock-type
            ' codes, and dbs is a connection declared outside this method.
            rs2.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m8, "'", "''") & "' and num_part = '" & Replace(num_part_m8, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' With no matching row nothing is checked, and the method falls through to the cleanup
            ' and returns False.
            If rs2.EOF = False Then
                Try

                    ' Nothing for a DateTime is 00:00:00 on the default date. If an opening or
                    ' closing field is null or midnight, the variable keeps this default, or keeps
                    ' whatever an earlier block stored, and still takes part in the comparisons.
                    ' Example: with no closing time, hora_fin stays 00:00:00, so hora_fin <
                    ' hora_local is true for any time after midnight.
                    Dim hora_ini As DateTime = Nothing
                    Dim hora_fin As DateTime = Nothing
                    Dim dentro1 As Boolean = False
                    ' activo1 switches shift 1 on. Its text must read exactly "True". Any other
                    ' text, or a null, skips every shift 1 block and leads straight to the shift 2
                    ' check at Continuar.
                    If IsDBNull(rs2.Fields("activo1").Value) = False Then
                        If rs2.Fields("activo1").Value.ToString = "True" Then
                            ' Monday, shift 1. Every day block takes the same three steps. It
                            ' takes the opening time. It replaces that time with RestarHoras of
                            ' the opening and the day's entry delay when a delay is set. It then
                            ' takes the closing time. In each step a value that formats to
                            ' 00:00:00 counts as unset and leaves the variable unchanged.
                            If day_week = 1 Then
                                Try
                                    ' The opening time becomes the window start only when the
                                    ' field is present and not midnight.
                                    If IsDBNull(rs2.Fields("lun_ap1").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("lun_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(rs2.Fields("lun_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    ' A non-zero entry delay overrides the plain start just set.
                                    ' The start becomes RestarHoras applied to the opening text
                                    ' and the delay text, reformatted to HH:mm:ss.
                                    If IsDBNull(rs2.Fields("ret_ing_lun").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("ret_ing_lun").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(RestarHoras(rs2.Fields("lun_ap1").Value.ToString(), rs2.Fields("ret_ing_lun").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    ' The shift 1 closing time becomes the window end when present
                                    ' and not midnight.
                                    If IsDBNull(rs2.Fields("lun_ci1").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("lun_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(rs2.Fields("lun_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Out-of-window test. OrElse stops DateTime.Parse from running
                                    ' on a null opening, whose text is empty and would make Parse
                                    ' throw. Or shares precedence with OrElse and groups left to
                                    ' right, and the two Or terms are always evaluated. Equal
                                    ' times count as inside: at exactly 12:00:00 with a 12:00:00
                                    ' closing, hora_fin < hora_local is false.
                                    If IsDBNull(rs2.Fields("lun_ap1").Value) = True OrElse Format(DateTime.Parse(rs2.Fields("lun_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ini > hora_local Or hora_fin < hora_local Then
                                        ' A shift 1 miss is passed on to shift 2 only when activo2
                                        ' reads "True" and the time is already past shift 1's
                                        ' closing. Example: shift 1 runs 08:00 to 12:00 with no
                                        ' delay. At 13:00, 12:00 < 13:00, so control jumps to
                                        ' Continuar. At 07:00, 08:00 > 07:00 but 12:00 < 07:00 is
                                        ' false, so True is returned without consulting shift 2.
                                        If IsDBNull(rs2.Fields("activo2").Value) = False Then
                                            If rs2.Fields("activo2").Value.ToString = "True" Then
                                                If hora_fin < hora_local Then
                                                    GoTo Continuar
                                                End If
                                            End If
                                        End If
                                        ' The recordset is closed here because Exit Function skips
                                        ' the cleanup at the end of the method.
                                        rs2.Close()
                                        rs2 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    ' A parse or field error in this block is logged and
                                    ' swallowed. The remaining day blocks do not match, so
                                    ' execution reaches the shift 2 check at Continuar.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If


                            ' Tuesday, shift 1, with the mar_ columns and ret_ing_mar. The seven
                            ' day tests are separate If statements, not an ElseIf chain, so each
                            ' is evaluated in turn. day_week holds one value, so only one block
                            ' runs.
                            If day_week = 2 Then
                                Try
                                    If IsDBNull(rs2.Fields("mar_ap1").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("mar_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(rs2.Fields("mar_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("ret_ing_mar").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("ret_ing_mar").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(RestarHoras(rs2.Fields("mar_ap1").Value.ToString(), rs2.Fields("ret_ing_mar").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("mar_ci1").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("mar_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(rs2.Fields("mar_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    ' When this test is false the time is inside shift 1.
                                    ' dentro1 is set, and after the day blocks False is returned
                                    ' without consulting shift 2.
                                    If IsDBNull(rs2.Fields("mar_ap1").Value) = True OrElse Format(DateTime.Parse(rs2.Fields("mar_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ini > hora_local Or hora_fin < hora_local Then
                                        If IsDBNull(rs2.Fields("activo2").Value) = False Then
                                            If rs2.Fields("activo2").Value.ToString = "True" Then
                                                If hora_fin < hora_local Then
                                                    GoTo Continuar
                                                End If
                                            End If
                                        End If
                                        rs2.Close()
                                        rs2 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The context text carries the shift and day numbers, "activo
                                    ' 1 - dia 2" here, so a logged failure can be traced to one
                                    ' block. It also carries the account and partition.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If


                            ' Wednesday, shift 1, with the mie_ columns and ret_ing_mie.
                            If day_week = 3 Then
                                Try
                                    If IsDBNull(rs2.Fields("mie_ap1").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("mie_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(rs2.Fields("mie_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("ret_ing_mie").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("ret_ing_mie").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(RestarHoras(rs2.Fields("mie_ap1").Value.ToString(), rs2.Fields("ret_ing_mie").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("mie_ci1").Value) = False Then
                                        ' Unlike the other days, the Wednesday shift 1 closing
                                        ' field is compared as its own text rather than being
                                        ' parsed and reformatted first. The midnight skip here
                                        ' therefore depends on that text reading exactly 00:00:00.
                                        If rs2.Fields("mie_ci1").Value.ToString <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(rs2.Fields("mie_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Same test as the other days. A null mie_ap1 makes it true at
                                    ' once, through the OrElse, without parsing.
                                    If IsDBNull(rs2.Fields("mie_ap1").Value) = True OrElse Format(DateTime.Parse(rs2.Fields("mie_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ini > hora_local Or hora_fin < hora_local Then
                                        If IsDBNull(rs2.Fields("activo2").Value) = False Then
                                            If rs2.Fields("activo2").Value.ToString = "True" Then
                                                If hora_fin < hora_local Then
                                                    GoTo Continuar
                                                End If
                                            End If
                                        End If
                                        rs2.Close()
                                        rs2 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If


                            ' Thursday, shift 1. Example with jue_ap1 09:00, no delay, jue_ci1
                            ' 17:00 and activo2 not "True". At 18:30, 17:00 < 18:30 and there is
                            ' no shift 2 to pass to, so the result is True. At 10:00 neither
                            ' comparison holds and the method returns False.
                            If day_week = 4 Then
                                Try
                                    If IsDBNull(rs2.Fields("jue_ap1").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("jue_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(rs2.Fields("jue_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("ret_ing_jue").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("ret_ing_jue").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(RestarHoras(rs2.Fields("jue_ap1").Value.ToString(), rs2.Fields("ret_ing_jue").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("jue_ci1").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("jue_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(rs2.Fields("jue_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("jue_ap1").Value) = True OrElse Format(DateTime.Parse(rs2.Fields("jue_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ini > hora_local Or hora_fin < hora_local Then
                                        If IsDBNull(rs2.Fields("activo2").Value) = False Then
                                            If rs2.Fields("activo2").Value.ToString = "True" Then
                                                If hora_fin < hora_local Then
                                                    ' Jumping skips the remaining shift 1 day tests,
                                                    ' which could not match anyway, and lands directly
                                                    ' on the shift 2 section.
                                                    GoTo Continuar
                                                End If
                                            End If
                                        End If
                                        rs2.Close()
                                        rs2 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    ' Swallowing the error here means a bad Thursday value for
                                    ' shift 1 does not stop the shift 2 check from running.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If


                            ' Friday, shift 1. Whatever this block leaves in hora_ini and hora_fin
                            ' carries into the shift 2 check. There those values are used
                            ' unchanged if the vie_ap2 or vie_ci2 fields are null or midnight.
                            If day_week = 5 Then
                                Try
                                    If IsDBNull(rs2.Fields("vie_ap1").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("vie_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(rs2.Fields("vie_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("ret_ing_vie").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("ret_ing_vie").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(RestarHoras(rs2.Fields("vie_ap1").Value.ToString(), rs2.Fields("ret_ing_vie").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("vie_ci1").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("vie_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(rs2.Fields("vie_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Because a midnight opening counts as unset, a shift whose
                                    ' opening is stored as 00:00:00 always fails this test. It
                                    ' then either passes to shift 2 or returns True.
                                    If IsDBNull(rs2.Fields("vie_ap1").Value) = True OrElse Format(DateTime.Parse(rs2.Fields("vie_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ini > hora_local Or hora_fin < hora_local Then
                                        If IsDBNull(rs2.Fields("activo2").Value) = False Then
                                            If rs2.Fields("activo2").Value.ToString = "True" Then
                                                If hora_fin < hora_local Then
                                                    GoTo Continuar
                                                End If
                                            End If
                                        End If
                                        rs2.Close()
                                        rs2 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If


                            ' Saturday, shift 1, with the sab_ columns and ret_ing_sab.
                            If day_week = 6 Then
                                Try
                                    If IsDBNull(rs2.Fields("sab_ap1").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("sab_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(rs2.Fields("sab_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("ret_ing_sab").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("ret_ing_sab").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(RestarHoras(rs2.Fields("sab_ap1").Value.ToString(), rs2.Fields("ret_ing_sab").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("sab_ci1").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("sab_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(rs2.Fields("sab_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    ' hora_ini can sit before the stored opening when RestarHoras
                                    ' produced the start from the delay. The start comparison uses
                                    ' that adjusted value.
                                    If IsDBNull(rs2.Fields("sab_ap1").Value) = True OrElse Format(DateTime.Parse(rs2.Fields("sab_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ini > hora_local Or hora_fin < hora_local Then
                                        If IsDBNull(rs2.Fields("activo2").Value) = False Then
                                            If rs2.Fields("activo2").Value.ToString = "True" Then
                                                If hora_fin < hora_local Then
                                                    GoTo Continuar
                                                End If
                                            End If
                                        End If
                                        rs2.Close()
                                        rs2 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If


                            ' Sunday, shift 1. Sunday is 7 because the week was started on Monday.
                            If day_week = 7 Then
                                Try
                                    If IsDBNull(rs2.Fields("dom_ap1").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("dom_ap1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(rs2.Fields("dom_ap1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("ret_ing_dom").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("ret_ing_dom").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(RestarHoras(rs2.Fields("dom_ap1").Value.ToString(), rs2.Fields("ret_ing_dom").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("dom_ci1").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("dom_ci1").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(rs2.Fields("dom_ci1").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Same test for Sunday. Note that the log text in the Catch
                                    ' below reads "activo 1- dia 7" with no space before the dash.
                                    If IsDBNull(rs2.Fields("dom_ap1").Value) = True OrElse Format(DateTime.Parse(rs2.Fields("dom_ap1").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ini > hora_local Or hora_fin < hora_local Then
                                        If IsDBNull(rs2.Fields("activo2").Value) = False Then
                                            If rs2.Fields("activo2").Value.ToString = "True" Then
                                                If hora_fin < hora_local Then
                                                    GoTo Continuar
                                                End If
                                            End If
                                        End If
                                        rs2.Close()
                                        rs2 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                    dentro1 = True
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If

                        End If
                    End If
                    ' A time inside today's shift 1 is inside hours; shift 2 is not consulted.
                    If dentro1 Then
                        rs2.Close()
                        rs2 = Nothing
                        Exit Function
                    End If
' Continuar is reached by the jump from a shift 1 block. It is also reached by falling through:
' when activo1 is not "True", or after a shift 1 error was logged.
Continuar:

                    ' activo2 switches shift 2 on under the same exact-"True" rule. When it is not
                    ' set, nothing more is checked and the method returns False.
                    If IsDBNull(rs2.Fields("activo2").Value) = False Then
                        If rs2.Fields("activo2").Value.ToString = "True" Then


                            ' Monday, shift 2, using lun_ap2 and lun_ci2. It applies the same
                            ' ret_ing_lun delay as shift 1; there is no separate delay column per
                            ' shift.
                            If day_week = 1 Then
                                Try
                                    If IsDBNull(rs2.Fields("lun_ap2").Value) = False Then
                                        ' A null or midnight lun_ap2 leaves hora_ini as shift 1
                                        ' left it, or at the default, but the test below still
                                        ' returns True in that case.
                                        If Format(DateTime.Parse(rs2.Fields("lun_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(rs2.Fields("lun_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("ret_ing_lun").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("ret_ing_lun").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(RestarHoras(rs2.Fields("lun_ap2").Value.ToString(), rs2.Fields("ret_ing_lun").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("lun_ci2").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("lun_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' A null or midnight lun_ci2 leaves hora_fin holding
                                            ' shift 1's closing time or the default 00:00:00.
                                            hora_fin = Format(DateTime.Parse(rs2.Fields("lun_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Shift 2 has no further fallback, so any miss returns True.
                                    ' Example: lun_ap2 14:00 and lun_ci2 18:00 with no delay. At
                                    ' 15:00 neither comparison holds and the method returns False.
                                    ' At 13:00, reached through the jump from a shift 1 ending at
                                    ' 12:00, 14:00 > 13:00 returns True. At 19:00, 18:00 < 19:00
                                    ' returns True.
                                    If IsDBNull(rs2.Fields("lun_ap2").Value) = True OrElse Format(DateTime.Parse(rs2.Fields("lun_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ini > hora_local Or hora_fin < hora_local Then
                                        rs2.Close()
                                        rs2 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' An error in a shift 2 block is logged and swallowed. No
                                    ' later block matches, so the method returns False.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If


                            ' Tuesday, shift 2, with the mar_ap2 and mar_ci2 columns and the
                            ' shared ret_ing_mar delay.
                            If day_week = 2 Then
                                Try
                                    If IsDBNull(rs2.Fields("mar_ap2").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("mar_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(rs2.Fields("mar_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("ret_ing_mar").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("ret_ing_mar").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(RestarHoras(rs2.Fields("mar_ap2").Value.ToString(), rs2.Fields("ret_ing_mar").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("mar_ci2").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("mar_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(rs2.Fields("mar_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Identical test to Monday's shift 2. A null mar_ap2
                                    ' short-circuits through OrElse, so Parse is not called on
                                    ' empty text.
                                    If IsDBNull(rs2.Fields("mar_ap2").Value) = True OrElse Format(DateTime.Parse(rs2.Fields("mar_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ini > hora_local Or hora_fin < hora_local Then
                                        rs2.Close()
                                        rs2 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If


                            ' Wednesday, shift 2. Unlike shift 1 for this day, mie_ci2 is parsed
                            ' and reformatted before the midnight comparison.
                            If day_week = 3 Then
                                Try
                                    If IsDBNull(rs2.Fields("mie_ap2").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("mie_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(rs2.Fields("mie_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("ret_ing_mie").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("ret_ing_mie").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(RestarHoras(rs2.Fields("mie_ap2").Value.ToString(), rs2.Fields("ret_ing_mie").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("mie_ci2").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("mie_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(rs2.Fields("mie_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("mie_ap2").Value) = True OrElse Format(DateTime.Parse(rs2.Fields("mie_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ini > hora_local Or hora_fin < hora_local Then
                                        rs2.Close()
                                        rs2 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If


                            ' Thursday, shift 2, with the jue_ap2 and jue_ci2 columns and
                            ' ret_ing_jue.
                            If day_week = 4 Then
                                Try
                                    If IsDBNull(rs2.Fields("jue_ap2").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("jue_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(rs2.Fields("jue_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("ret_ing_jue").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("ret_ing_jue").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(RestarHoras(rs2.Fields("jue_ap2").Value.ToString(), rs2.Fields("ret_ing_jue").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("jue_ci2").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("jue_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(rs2.Fields("jue_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    ' A time equal to the start or the closing counts as inside,
                                    ' because only strict greater-than and less-than comparisons
                                    ' are used.
                                    If IsDBNull(rs2.Fields("jue_ap2").Value) = True OrElse Format(DateTime.Parse(rs2.Fields("jue_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ini > hora_local Or hora_fin < hora_local Then
                                        rs2.Close()
                                        rs2 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If


                            ' Friday, shift 2, with the vie_ap2 and vie_ci2 columns and
                            ' ret_ing_vie.
                            If day_week = 5 Then
                                Try
                                    If IsDBNull(rs2.Fields("vie_ap2").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("vie_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(rs2.Fields("vie_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("ret_ing_vie").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("ret_ing_vie").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(RestarHoras(rs2.Fields("vie_ap2").Value.ToString(), rs2.Fields("ret_ing_vie").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("vie_ci2").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("vie_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(rs2.Fields("vie_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("vie_ap2").Value) = True OrElse Format(DateTime.Parse(rs2.Fields("vie_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ini > hora_local Or hora_fin < hora_local Then
                                        rs2.Close()
                                        rs2 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If


                            ' Saturday, shift 2, with the sab_ap2 and sab_ci2 columns and
                            ' ret_ing_sab.
                            If day_week = 6 Then
                                Try
                                    If IsDBNull(rs2.Fields("sab_ap2").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("sab_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(rs2.Fields("sab_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("ret_ing_sab").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("ret_ing_sab").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(RestarHoras(rs2.Fields("sab_ap2").Value.ToString(), rs2.Fields("ret_ing_sab").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("sab_ci2").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("sab_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(rs2.Fields("sab_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("sab_ap2").Value) = True OrElse Format(DateTime.Parse(rs2.Fields("sab_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ini > hora_local Or hora_fin < hora_local Then
                                        rs2.Close()
                                        rs2 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If


                            ' Sunday, shift 2, with the dom_ap2 and dom_ci2 columns and
                            ' ret_ing_dom.
                            If day_week = 7 Then
                                Try
                                    If IsDBNull(rs2.Fields("dom_ap2").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("dom_ap2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(rs2.Fields("dom_ap2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("ret_ing_dom").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("ret_ing_dom").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_ini = Format(DateTime.Parse(RestarHoras(rs2.Fields("dom_ap2").Value.ToString(), rs2.Fields("ret_ing_dom").Value.ToString())), "HH:mm:ss")
                                        End If
                                    End If
                                    If IsDBNull(rs2.Fields("dom_ci2").Value) = False Then
                                        If Format(DateTime.Parse(rs2.Fields("dom_ci2").Value.ToString()), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora_fin = Format(DateTime.Parse(rs2.Fields("dom_ci2").Value.ToString()), "HH:mm:ss")
                                        End If
                                    End If
                                    ' Last possible True path. Past it, every route leads to the
                                    ' cleanup and a False result.
                                    If IsDBNull(rs2.Fields("dom_ap2").Value) = True OrElse Format(DateTime.Parse(rs2.Fields("dom_ap2").Value.ToString()), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora_ini > hora_local Or hora_fin < hora_local Then
                                        rs2.Close()
                                        rs2 = Nothing
                                        fuera_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.8 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m8 & " -  num_part: " & num_part_m8)
                                End Try
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' An error outside the per-day Try blocks, such as one raised while reading
                    ' activo1 or activo2, goes to the Windows event log through eventlog_control
                    ' rather than errors_log. The method then continues to the cleanup and returns
                    ' False.
                    Err.Clear()
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " & ex.Message)
                End Try
            End If

            ' Normal-path cleanup. rs2 can already be Nothing only if an early return ran, and
            ' those paths leave before reaching here. A nonzero State means the recordset is still
            ' open and must be closed.
            If Not rs2 Is Nothing Then
                If rs2.State > 0 Then
                    rs2.Close()
                End If
                rs2 = Nothing
            End If

            ' Reached when no row matched, when no active shift found the time outside its window,
            ' or after an inner error was swallowed.
            fuera_apert = False
        Catch ex As Exception
            ' The outer Catch covers failures such as the Open call itself. It closes the
            ' recordset only if it was created and left open, because rs2 may still be Nothing
            ' when New or Open failed.
            If Not rs2 Is Nothing Then
                If rs2.State > 0 Then
                    rs2.Close()
                End If
                rs2 = Nothing
            End If
            ' Logs with a generic context and reports False, so a failure at this level is treated
            ' as an opening inside the schedule.
            errors_log(ex.Message, "Servicio Eventos - Module2.8 - fuera_apert")
            Err.Clear()
            fuera_apert = False
        End Try
    End Function

End Module
