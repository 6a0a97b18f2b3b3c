' Decides, for one account and partition, whether the current local time of day has reached the
' scheduled opening stored in a horario row, which has opening, closing and per-weekday delay
' columns for two shifts. The function reads the first matching row and uses Weekday to pick that
' day's columns. It tests shift 1 when activo1 reads True. Shift 2 is tested whenever activo2
' reads True and shift 1 did not return True, including the jump taken when shift 1's closing has
' passed. The result is True as soon as a tested shift has no opening, or its delayed opening or
' its closing is earlier than now; it is False otherwise, and also when the outer handler catches
' an error. Option Strict Off is what allows the HH:mm:ss strings returned by Format to be
' assigned to Date variables.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Module Module2_1

    ''' <summary>
    ''' Returns True only through one of the Exit Function paths inside the shift blocks. Every
    ''' other path ends with False, including no matching row, inactive shifts and caught errors.
    ''' Nothing arguments are bound as empty strings rather than raising.
    ''' </summary>
    Private Function pasada_apert(ByVal cuenta_m1 As String, ByVal num_part_m1 As String) As Boolean
        Dim dia_de_semana As Integer
        Dim rst_ascensor As New ADODB.Recordset
        Dim cmd_horario As New ADODB.Command
        ' Holds the opening time of the shift under test as a Date with only a time part. It is
        ' reused for whichever day is tested and for shift 2. When no opening is read, it keeps
        ' the Date default, which is midnight.
        Dim lun_ap1 As Date
        ' Holds the closing time the same way. When a closing column is null or midnight, it stays
        ' at midnight, which is earlier than any current time after 00:00:00, so the closing test
        ' passes for that shift.
        Dim lun_ci1 As Date
        ' All three values come from HH:mm:ss text and so share the same default date part. The
        ' Date comparisons therefore act as time-of-day comparisons.
        Dim hora_actual As Date

        ' Set first, so that any path that never assigns True, including the outer Catch, returns
        ' False.
        pasada_apert = False
        Try
            ' With Monday as the first day, Weekday returns 1 for Monday through 7 for Sunday.
            ' These numbers select the lun_, mar_, mie_, jue_, vie_, sab_ and dom_ column groups
            ' in that order.
            dia_de_semana = Weekday(Now, FirstDayOfWeek.Monday)
            ' Converting to UTC and back gives local time again. Format keeps only HH:mm:ss, and
            ' the implicit conversion to Date drops the calendar date, so 14:05:30 today becomes
            ' 14:05:30 on the default date.
            hora_actual = Format(Date.Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")

            ' dbs is not declared in this function. The command runs on whatever connection it
            ' holds, and a failure here goes to the outer Catch.
            cmd_horario.ActiveConnection = dbs
            ' The two question marks are positional, so the parameters must be appended in this
            ' order: account first, partition second.
            cmd_horario.CommandText = "select * from horario where cuenta_mst = ? and num_part = ?"
            ' An adVarChar parameter needs a positive size. Math.Max keeps it at least 1 even for
            ' an empty or Nothing argument (Len of Nothing is 0), and If replaces Nothing with an
            ' empty string. An account of 7 characters gets size 7.
            cmd_horario.Parameters.Append(cmd_horario.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta_m1)), If(cuenta_m1, "")))
            ' Bound the same way as the account. Swapping these two Append calls would compare
            ' each value against the other column.
            cmd_horario.Parameters.Append(cmd_horario.CreateParameter("num_part", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(num_part_m1)), If(num_part_m1, "")))
            ' Read-only dynamic cursor. Only the row the query returns first is examined, so any
            ' other rows with the same account and partition are ignored.
            rst_ascensor.Open(cmd_horario, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            With rst_ascensor
                ' An empty result skips every check, closes the recordset below and returns False.
                If Not .EOF Then

                    ' A null activo1 skips shift 1 entirely, and control falls through to the
                    ' shift 2 checks at seg.
                    If Not IsDBNull(.Fields("activo1").Value) Then
                        ' The flag is compared as text, so only a value whose ToString is exactly
                        ' True enables shift 1.
                        If .Fields("activo1").Value.ToString = "True" Then
                            ' The seven shift 1 day blocks differ only in column prefix. Each has
                            ' its own Try, so a bad value is logged with its day number and
                            ' control then continues down to seg.
                            If dia_de_semana = 1 Then
                                Try
                                    ' Midnight is the "not set" marker. Comparing HH:mm:ss strings
                                    ' ignores any date part, so any stored value whose time is
                                    ' 00:00:00 counts as no opening. AndAlso skips Date.Parse on
                                    ' a DBNull value, which then counts as no opening too.
                                    If (Not IsDBNull(.Fields("lun_ap1").Value)) AndAlso Format(Date.Parse(.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' Parsed, reduced to HH:mm:ss and converted back to Date,
                                        ' so any date part stored in the column is discarded.
                                        lun_ap1 = Format(Date.Parse(.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                        ' And evaluates both sides, but a null field does not
                                        ' throw, because DBNull's ToString is an empty string. A
                                        ' null or empty delay leaves the undelayed opening in
                                        ' place.
                                        If Not IsDBNull(.Fields("ret_ape_lun").Value) And .Fields("ret_ape_lun").Value.ToString <> "" Then
                                            ' A delay of 00:00:00 counts as no delay, and
                                            ' SumarHoras is then not called.
                                            If Format(Date.Parse(.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                ' The opening and delay texts are passed to
                                                ' SumarHoras, and Date.Parse must accept whatever it
                                                ' returns. Otherwise the exception lands in this
                                                ' day's Catch and the shift 1 test is skipped.
                                                lun_ap1 = Format(Date.Parse(SumarHoras(.Fields("lun_ap1").Value.ToString, .Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                            End If
                                        End If
                                    End If

                                    ' No delay is applied to the closing. A null or midnight
                                    ' closing leaves lun_ci1 at midnight.
                                    If (Not IsDBNull(.Fields("lun_ci1").Value)) AndAlso Format(Date.Parse(.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ci1 = Format(Date.Parse(.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                    End If

                                    ' Or and OrElse share one precedence level and group left to
                                    ' right, so this reads ((null OrElse midnight) Or opening
                                    ' passed) Or closing passed. In the null case Date.Parse is
                                    ' skipped, but both time comparisons are still evaluated.
                                    ' Example with a delayed opening of 08:15:00 and a closing of
                                    ' 18:00:00: at 08:00:00 both comparisons are false and the
                                    ' block ends without returning; at 09:00:00 the opening test
                                    ' is true.
                                    If IsDBNull(.Fields("lun_ap1").Value) OrElse Format(Date.Parse(.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or
                                        lun_ap1 < hora_actual Or lun_ci1 < hora_actual Then
                                        ' A null activo2 gives an empty string here, so only a
                                        ' flag reading True allows the jump to shift 2.
                                        If .Fields("activo2").Value.ToString = "True" Then
                                            ' Shift 1 has closed (for example, closing 13:00:00
                                            ' and now 15:00:00). Instead of returning True, the
                                            ' second shift decides the result.
                                            If lun_ci1 < hora_actual Then
                                                ' GoTo may leave the inner Try in Visual Basic. The
                                                ' target lies outside both If blocks that test
                                                ' activo1.
                                                GoTo seg
                                            End If
                                        End If
                                        ' Reached when shift 2 is inactive or shift 1 is still
                                        ' before its closing time. Leaving here skips the Close at
                                        ' the end of the With block; the Finally closes it.
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    ' A Visual Basic Catch also records the exception in the Err
                                    ' object, and clearing it keeps that state from lingering
                                    ' after the log call.
                                    Err.Clear()
                                    ' The context text carries the shift, day number, account and
                                    ' partition, so a logged parse failure can be traced to one
                                    ' row and one column group.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 1 - dia 1 - " & cuenta_m1 & " num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Tuesday uses the mar_ columns and the ret_ape_mar delay, with the
                            ' same steps as Monday.
                            If dia_de_semana = 2 Then
                                Try
                                    If (Not IsDBNull(.Fields("mar_ap1").Value)) AndAlso Format(Date.Parse(.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' Stored in lun_ap1 despite the name, because that
                                        ' variable holds the opening of whichever day is being
                                        ' tested.
                                        lun_ap1 = Format(Date.Parse(.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                        If Not IsDBNull(.Fields("ret_ape_mar").Value) And .Fields("ret_ape_mar").Value.ToString <> "" Then
                                            If Format(Date.Parse(.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                lun_ap1 = Format(Date.Parse(SumarHoras(.Fields("mar_ap1").Value.ToString, .Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                            End If
                                        End If
                                    End If

                                    If (Not IsDBNull(.Fields("mar_ci1").Value)) AndAlso Format(Date.Parse(.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ci1 = Format(Date.Parse(.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                    End If

                                    ' Example: mar_ap1 is null, mar_ci1 is 17:00:00 and now is
                                    ' 10:00:00. The null test alone makes the condition true, so
                                    ' the opening counts as reached whatever the clock says.
                                    If IsDBNull(.Fields("mar_ap1").Value) OrElse Format(Date.Parse(.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or
                                        lun_ap1 < hora_actual Or lun_ci1 < hora_actual Then


                                        ' Same jump rule as Monday: activo2 must read True and the
                                        ' closing must be in the past.
                                        If .Fields("activo2").Value.ToString = "True" Then
                                            If lun_ci1 < hora_actual Then
                                                GoTo seg
                                            End If
                                        End If
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 1 - dia 2 - " & cuenta_m1 & " num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Wednesday uses the mie_ columns. Only one of the seven day blocks
                            ' can match, because dia_de_semana is fixed for the whole call.
                            If dia_de_semana = 3 Then
                                Try
                                    If (Not IsDBNull(.Fields("mie_ap1").Value)) AndAlso Format(Date.Parse(.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ap1 = Format(Date.Parse(.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                        ' Shift 2 uses this same delay column for Wednesday. There
                                        ' is one ret_ape_ column per weekday, shared by both
                                        ' shifts.
                                        If Not IsDBNull(.Fields("ret_ape_mie").Value) And .Fields("ret_ape_mie").Value.ToString <> "" Then
                                            If Format(Date.Parse(.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                lun_ap1 = Format(Date.Parse(SumarHoras(.Fields("mie_ap1").Value.ToString, .Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                            End If
                                        End If
                                    End If

                                    If (Not IsDBNull(.Fields("mie_ci1").Value)) AndAlso Format(Date.Parse(.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ci1 = Format(Date.Parse(.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                    End If

                                    ' If the current time is before both the opening and the
                                    ' closing, the condition is false and the block ends without
                                    ' returning. Control then flows down to seg.
                                    If IsDBNull(.Fields("mie_ap1").Value) OrElse Format(Date.Parse(.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or
                                        lun_ap1 < hora_actual Or lun_ci1 < hora_actual Then


                                        If .Fields("activo2").Value.ToString = "True" Then
                                            If lun_ci1 < hora_actual Then
                                                GoTo seg
                                            End If
                                        End If
                                        pasada_apert = True
                                        Exit Function
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 1 - dia 3 - " & cuenta_m1 & " num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Thursday uses the jue_ columns.
                            If dia_de_semana = 4 Then
                                Try
                                    If (Not IsDBNull(.Fields("jue_ap1").Value)) AndAlso Format(Date.Parse(.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ap1 = Format(Date.Parse(.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                        If Not IsDBNull(.Fields("ret_ape_jue").Value) And .Fields("ret_ape_jue").Value.ToString <> "" Then
                                            If Format(Date.Parse(.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                lun_ap1 = Format(Date.Parse(SumarHoras(.Fields("jue_ap1").Value.ToString, .Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                            End If
                                        End If
                                    End If

                                    ' An unparseable closing throws here, before the test below,
                                    ' so the day is logged and shift 1 produces no result.
                                    If (Not IsDBNull(.Fields("jue_ci1").Value)) AndAlso Format(Date.Parse(.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ci1 = Format(Date.Parse(.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                    End If

                                    If IsDBNull(.Fields("jue_ap1").Value) OrElse Format(Date.Parse(.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or
                                        lun_ap1 < hora_actual Or lun_ci1 < hora_actual Then

                                        If .Fields("activo2").Value.ToString = "True" Then
                                            If lun_ci1 < hora_actual Then
                                                GoTo seg
                                            End If
                                        End If
                                        pasada_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 1 - dia 4 - " & cuenta_m1 & " num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Friday uses the vie_ columns.
                            If dia_de_semana = 5 Then
                                Try
                                    If (Not IsDBNull(.Fields("vie_ap1").Value)) AndAlso Format(Date.Parse(.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ap1 = Format(Date.Parse(.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                        If Not IsDBNull(.Fields("ret_ape_vie").Value) And .Fields("ret_ape_vie").Value.ToString <> "" Then
                                            If Format(Date.Parse(.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                lun_ap1 = Format(Date.Parse(SumarHoras(.Fields("vie_ap1").Value.ToString, .Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                            End If
                                        End If
                                    End If


                                    If (Not IsDBNull(.Fields("vie_ci1").Value)) AndAlso Format(Date.Parse(.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ci1 = Format(Date.Parse(.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                    End If

                                    ' Example: vie_ap1 is 07:00:00 with no delay, vie_ci1 is
                                    ' 00:00:00 and now is 06:00:00. The opening test is false, but
                                    ' the closing test is true because lun_ci1 stays at midnight,
                                    ' so the result is True before the opening.
                                    If IsDBNull(.Fields("vie_ap1").Value) OrElse Format(Date.Parse(.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or
                                        lun_ap1 < hora_actual Or lun_ci1 < hora_actual Then

                                        If .Fields("activo2").Value.ToString = "True" Then
                                            If lun_ci1 < hora_actual Then
                                                GoTo seg
                                            End If
                                        End If
                                        pasada_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 1 - dia 5 - " & cuenta_m1 & " num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Saturday uses the sab_ columns.
                            If dia_de_semana = 6 Then
                                Try
                                    If (Not IsDBNull(.Fields("sab_ap1").Value)) AndAlso Format(Date.Parse(.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ap1 = Format(Date.Parse(.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                        If Not IsDBNull(.Fields("ret_ape_sab").Value) And .Fields("ret_ape_sab").Value.ToString <> "" Then
                                            If Format(Date.Parse(.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                lun_ap1 = Format(Date.Parse(SumarHoras(.Fields("sab_ap1").Value.ToString, .Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                            End If
                                        End If
                                    End If

                                    If (Not IsDBNull(.Fields("sab_ci1").Value)) AndAlso Format(Date.Parse(.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ci1 = Format(Date.Parse(.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                    End If

                                    If IsDBNull(.Fields("sab_ap1").Value) OrElse Format(Date.Parse(.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or
                                        lun_ap1 < hora_actual Or lun_ci1 < hora_actual Then

                                        If .Fields("activo2").Value.ToString = "True" Then
                                            If lun_ci1 < hora_actual Then
                                                GoTo seg
                                            End If
                                        End If
                                        pasada_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 1 - dia 6 - " & cuenta_m1 & " num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Sunday is 7 under Monday-first numbering, so it reads the dom_
                            ' columns.
                            If dia_de_semana = 7 Then
                                Try
                                    If (Not IsDBNull(.Fields("dom_ap1").Value)) AndAlso Format(Date.Parse(.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ap1 = Format(Date.Parse(.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                        If Not IsDBNull(.Fields("ret_ape_dom").Value) And .Fields("ret_ape_dom").Value.ToString <> "" Then
                                            If Format(Date.Parse(.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                lun_ap1 = Format(Date.Parse(SumarHoras(.Fields("dom_ap1").Value.ToString, .Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                            End If
                                        End If
                                    End If

                                    If (Not IsDBNull(.Fields("dom_ci1").Value)) AndAlso Format(Date.Parse(.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ci1 = Format(Date.Parse(.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                    End If

                                    If IsDBNull(.Fields("dom_ap1").Value) OrElse Format(Date.Parse(.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or
                                        lun_ap1 < hora_actual Or lun_ci1 < hora_actual Then

                                        If .Fields("activo2").Value.ToString = "True" Then
                                            If lun_ci1 < hora_actual Then
                                                GoTo seg
                                            End If
                                        End If
                                        pasada_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    ' This is the last shift 1 handler. After it, as after a block
                                    ' that does not return, control drops to seg.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 1 - dia 7 - " & cuenta_m1 & " num_part: " & num_part_m1)
                                End Try
                            End If

                        End If
                    End If

' Reached three ways: by GoTo after shift 1 has closed, when activo1 is null or not True, and when
' today's shift 1 block ends without returning or after its Catch. lun_ap1 and lun_ci1 still hold
' any shift 1 values at this point.
seg:
                    ' A null activo2 skips shift 2. Control then reaches the Close below and the
                    ' function returns False.
                    If Not IsDBNull(.Fields("activo2").Value) Then
                        If .Fields("activo2").Value.ToString = "True" Then
                            ' Shift 2 repeats the shift 1 steps with the _ap2 and _ci2 columns and
                            ' the same per-day ret_ape_ delay.
                            If dia_de_semana = 1 Then
                                Try
                                    If (Not IsDBNull(.Fields("lun_ap2").Value)) AndAlso Format(Date.Parse(.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        ' If lun_ap2 is null or midnight, this assignment is
                                        ' skipped and lun_ap1 keeps any opening read for shift 1
                                        ' today instead of midnight. The same applies to lun_ci1
                                        ' below.
                                        lun_ap1 = Format(Date.Parse(.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                        If Not IsDBNull(.Fields("ret_ape_lun").Value) And .Fields("ret_ape_lun").Value.ToString <> "" Then
                                            If Format(Date.Parse(.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                lun_ap1 = Format(Date.Parse(SumarHoras(.Fields("lun_ap2").Value.ToString, .Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                            End If
                                        End If
                                    End If

                                    If (Not IsDBNull(.Fields("lun_ci2").Value)) AndAlso Format(Date.Parse(.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ci1 = Format(Date.Parse(.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                    End If

                                    ' No shift follows, so a true condition returns True at once.
                                    ' Example: lun_ap2 is 15:00:00, lun_ci2 is 20:00:00 and now is
                                    ' 16:00:00; the opening test is true and the result is True.
                                    If IsDBNull(.Fields("lun_ap2").Value) OrElse Format(Date.Parse(.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or
                                        lun_ap1 < hora_actual Or lun_ci1 < hora_actual Then

                                        ' Leaving here skips the Close at the end of the With
                                        ' block; the Finally closes it.
                                        pasada_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    ' A failure in shift 2 is logged, and the function then goes
                                    ' on to return False.
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 2 - dia 1 - " & cuenta_m1 & " num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Tuesday's second shift uses mar_ap2 and mar_ci2 with ret_ape_mar.
                            If dia_de_semana = 2 Then
                                Try
                                    If (Not IsDBNull(.Fields("mar_ap2").Value)) AndAlso Format(Date.Parse(.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ap1 = Format(Date.Parse(.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                        If Not IsDBNull(.Fields("ret_ape_mar").Value) And .Fields("ret_ape_mar").Value.ToString <> "" Then
                                            If Format(Date.Parse(.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                lun_ap1 = Format(Date.Parse(SumarHoras(.Fields("mar_ap2").Value.ToString, .Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                            End If
                                        End If
                                    End If


                                    If (Not IsDBNull(.Fields("mar_ci2").Value)) AndAlso Format(Date.Parse(.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ci1 = Format(Date.Parse(.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                    End If

                                    ' Example of the reuse: shift 1 read mar_ci1 as 12:00:00 and
                                    ' jumped here, mar_ap2 is 14:00:00, mar_ci2 is null and now is
                                    ' 13:00:00. lun_ci1 still holds 12:00:00, which is before now,
                                    ' so the result is True although 14:00:00 has not arrived.
                                    If IsDBNull(.Fields("mar_ap2").Value) OrElse Format(Date.Parse(.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or
                                        lun_ap1 < hora_actual Or lun_ci1 < hora_actual Then

                                        pasada_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 2 - dia 2 - " & cuenta_m1 & " num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Wednesday's second shift uses the mie_ columns.
                            If dia_de_semana = 3 Then
                                Try
                                    If (Not IsDBNull(.Fields("mie_ap2").Value)) AndAlso Format(Date.Parse(.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ap1 = Format(Date.Parse(.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                        If Not IsDBNull(.Fields("ret_ape_mie").Value) And .Fields("ret_ape_mie").Value.ToString <> "" Then
                                            If Format(Date.Parse(.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                lun_ap1 = Format(Date.Parse(SumarHoras(.Fields("mie_ap2").Value.ToString, .Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                            End If
                                        End If
                                    End If

                                    If (Not IsDBNull(.Fields("mie_ci2").Value)) AndAlso Format(Date.Parse(.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ci1 = Format(Date.Parse(.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                    End If

                                    If IsDBNull(.Fields("mie_ap2").Value) OrElse Format(Date.Parse(.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or
                                        lun_ap1 < hora_actual Or lun_ci1 < hora_actual Then

                                        pasada_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 2 - dia 3 - " & cuenta_m1 & " num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Thursday's second shift uses the jue_ columns.
                            If dia_de_semana = 4 Then
                                Try
                                    If (Not IsDBNull(.Fields("jue_ap2").Value)) AndAlso Format(Date.Parse(.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ap1 = Format(Date.Parse(.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                        If Not IsDBNull(.Fields("ret_ape_jue").Value) And .Fields("ret_ape_jue").Value.ToString <> "" Then
                                            If Format(Date.Parse(.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                lun_ap1 = Format(Date.Parse(SumarHoras(.Fields("jue_ap2").Value.ToString, .Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                            End If
                                        End If
                                    End If

                                    If (Not IsDBNull(.Fields("jue_ci2").Value)) AndAlso Format(Date.Parse(.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ci1 = Format(Date.Parse(.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                    End If

                                    ' When now is before both the opening and the closing, the
                                    ' condition is false and the block ends. Nothing after shift 2
                                    ' can return True, so the result becomes False.
                                    If IsDBNull(.Fields("jue_ap2").Value) OrElse Format(Date.Parse(.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or
                                        lun_ap1 < hora_actual Or lun_ci1 < hora_actual Then

                                        pasada_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 2 - dia 4 - " & cuenta_m1 & " num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Friday's second shift uses the vie_ columns.
                            If dia_de_semana = 5 Then
                                Try
                                    If (Not IsDBNull(.Fields("vie_ap2").Value)) AndAlso Format(Date.Parse(.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ap1 = Format(Date.Parse(.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                        If Not IsDBNull(.Fields("ret_ape_vie").Value) And .Fields("ret_ape_vie").Value.ToString <> "" Then
                                            If Format(Date.Parse(.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                lun_ap1 = Format(Date.Parse(SumarHoras(.Fields("vie_ap2").Value.ToString, .Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                            End If
                                        End If
                                    End If

                                    If (Not IsDBNull(.Fields("vie_ci2").Value)) AndAlso Format(Date.Parse(.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ci1 = Format(Date.Parse(.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                    End If

                                    If IsDBNull(.Fields("vie_ap2").Value) OrElse Format(Date.Parse(.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or
                                        lun_ap1 < hora_actual Or lun_ci1 < hora_actual Then

                                        pasada_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 2 - dia 5 - " & cuenta_m1 & " num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Saturday's second shift uses the sab_ columns.
                            If dia_de_semana = 6 Then
                                Try
                                    If (Not IsDBNull(.Fields("sab_ap2").Value)) AndAlso Format(Date.Parse(.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ap1 = Format(Date.Parse(.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                        If Not IsDBNull(.Fields("ret_ape_sab").Value) And .Fields("ret_ape_sab").Value.ToString <> "" Then
                                            If Format(Date.Parse(.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                lun_ap1 = Format(Date.Parse(SumarHoras(.Fields("sab_ap2").Value.ToString, .Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                            End If
                                        End If
                                    End If

                                    If (Not IsDBNull(.Fields("sab_ci2").Value)) AndAlso Format(Date.Parse(.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ci1 = Format(Date.Parse(.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                    End If

                                    If IsDBNull(.Fields("sab_ap2").Value) OrElse Format(Date.Parse(.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or
                                        lun_ap1 < hora_actual Or lun_ci1 < hora_actual Then

                                        pasada_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 2 - dia 6 - " & cuenta_m1 & " num_part: " & num_part_m1)
                                End Try
                            End If

                            ' Sunday's second shift uses the dom_ columns.
                            If dia_de_semana = 7 Then
                                Try
                                    If (Not IsDBNull(.Fields("dom_ap2").Value)) AndAlso Format(Date.Parse(.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ap1 = Format(Date.Parse(.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                        If Not IsDBNull(.Fields("ret_ape_dom").Value) And .Fields("ret_ape_dom").Value.ToString <> "" Then
                                            If Format(Date.Parse(.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                                lun_ap1 = Format(Date.Parse(SumarHoras(.Fields("dom_ap2").Value.ToString, .Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                            End If
                                        End If
                                    End If

                                    If (Not IsDBNull(.Fields("dom_ci2").Value)) AndAlso Format(Date.Parse(.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(Date.Parse("00:00:00"), "HH:mm:ss") Then
                                        lun_ci1 = Format(Date.Parse(.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                    End If

                                    If IsDBNull(.Fields("dom_ap2").Value) OrElse Format(Date.Parse(.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(Date.Parse("00:00:00"), "HH:mm:ss") Or
                                        lun_ap1 < hora_actual Or lun_ci1 < hora_actual Then

                                        pasada_apert = True
                                        Exit Function
                                    End If

                                Catch ex As Exception
                                    Err.Clear()
                                    errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert - activo 2 - dia 7 - " & cuenta_m1 & " num_part: " & num_part_m1)
                                End Try
                            End If

                        End If
                    End If
                End If

                ' Reached on every path that does not return True. The Finally checks State first,
                ' so it does not close the recordset a second time.
                rst_ascensor.Close()
            End With

            ' Restates the initial False for the paths that leave the With block: no row, no
            ' active shift, or no condition met.
            pasada_apert = False

            ' Exit Function still runs the Finally.
            Exit Function
        Catch ex As Exception
            ' Only errors outside the per-day Try blocks reach here, such as a failure on dbs, in
            ' Open, or while reading activo1 or activo2 at the shift entry checks.
            Err.Clear()
            If Not rst_ascensor Is Nothing Then
                ' Closes only when State shows the recordset is open, because Close on a closed
                ' ADO recordset raises an error.
                If rst_ascensor.State > ADODB.ObjectStateEnum.adStateClosed Then
                    rst_ascensor.Filter = ""
                    rst_ascensor.Close()
                End If
                ' Setting the variable to Nothing makes the Finally's Nothing check skip its own
                ' Close.
                rst_ascensor = Nothing
            End If

            ' Logged without the account and partition, unlike the per-day messages.
            errors_log(ex.Message, "Servicio Eventos - Module2.1 - pasada_apert")
        Finally
            ' Also runs after each Exit Function inside the Try. That is how the recordset opened
            ' by Open gets closed when a shift returns True.
            If Not rst_ascensor Is Nothing AndAlso rst_ascensor.State > ADODB.ObjectStateEnum.adStateClosed Then rst_ascensor.Close()
        End Try
    End Function

End Module
