Module Module2_4

    ''' <summary>
    ''' Returns True when the current local time falls outside the allowed window in the horario row
    ''' for this account and partition, and False when it is inside. It also returns False when
    ''' there is no row, when neither band is active, or when an error occurs. Band 1 is checked
    ''' first and either decides the result or passes control to band 2. Band 2 then decides on its
    ''' own times. Both arguments go into the query only as parameters, never into the SQL text.
    ''' </summary>
    Private Function fuera_apert(ByVal cuenta_m4 As String, ByVal num_part_m4 As String) As Boolean
        'Verificación de eventos descargando
        'información de controles para
        'determinar si se debería o no
        'reportar algún tipo de evento a
        'la central
        Dim rs As ADODB.Recordset

        ' The outer Try catches failures that the inner blocks do not handle, such as a bad
        ' connection, a bad query or a failed open. It logs them and returns False, so a database
        ' error does not report the partition as outside hours.
        Try
            ' The result starts as False. Every branch that reports "outside" sets True and leaves
            ' the function at once, and the normal end returns False explicitly.
            fuera_apert = False

            Dim dia As Integer

            ' With Monday as the first day, Weekday gives Monday 1 through Sunday 7. In each band,
            ' the seven "If dia" blocks below read the lun, mar, mie, jue, vie, sab and dom
            ' columns in that order. Only the block whose number equals dia runs.
            dia = Weekday(Now, FirstDayOfWeek.Monday)

            Dim hora_after As DateTime
            ' Converting to UTC and back gives the local clock time again. The step after it keeps
            ' only the clock part.
            hora_after = Now.ToUniversalTime
            ' Formatting to HH:mm:ss and reading it back with CDate drops the calendar date.
            ' Visual Basic gives a time-only string the date of January 1, year 1, which is the
            ' same date an unassigned DateTime has. So every comparison below is purely by time of
            ' day. For example, 14:05:30 on any day becomes 01/01/0001 14:05:30.
            hora_after = CDate(Format(hora_after.ToLocalTime, "HH:mm:ss"))

            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = dbs
            cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
            ' ADO matches the two ? placeholders by position. The Append calls below must stay in
            ' this order: account first, partition number second.
            cmd.CommandText = "select * from horario where cuenta_mst = ? and num_part = ?"
            ' ADO rejects a variable-length parameter declared with size 0, so the size is forced
            ' to at least 1. Len of Nothing is 0, and If(...,"") replaces Nothing with an empty
            ' string, so a missing argument still builds a valid parameter instead of throwing
            ' before the query runs.
            cmd.Parameters.Append(cmd.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(cuenta_m4), 1), If(cuenta_m4, "")))
            cmd.Parameters.Append(cmd.CreateParameter("num_part", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(num_part_m4), 1), If(num_part_m4, "")))

            rs = New ADODB.Recordset
            ' The cursor is read-only and only the current row is ever read, because nothing calls
            ' MoveNext. If several horario rows match the same account and partition, only the
            ' first one the provider returns is used.
            rs.Open(cmd, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' When no schedule row exists, everything below is skipped and the cleanup returns
            ' False. A partition without a schedule is therefore never reported as outside hours.
            If Not rs.EOF Then
                ' An error that escapes the per-day blocks goes to eventlog_control instead of
                ' errors_log. Execution then continues to the cleanup, which returns False.
                Try
                    ' Both bands write into this start variable and cal_end_u1. Left as Nothing,
                    ' each equals midnight on the same year-1 date as hora_after. An unset start
                    ' is therefore never later than the current time. An unset end is earlier than
                    ' any time after 00:00:00, so it counts as "after closing".
                    Dim cal_start_u1 As DateTime = Nothing
                    Dim cal_end_u1 As DateTime = Nothing
                    Dim dentro1 As Boolean = False


                    ' Band 1 runs only when activo1 is not null and its text is exactly "True",
                    ' which is what a Boolean field produces. Other forms, such as 1 or "true",
                    ' fail this test. The code then skips band 1 and goes straight to the band 2
                    ' section.
                    If Not IsDBNull(rs.Fields("activo1").Value) Then
                        If rs.Fields("activo1").Value.ToString = "True" Then
                            If dia = 1 Then
                                ' Each day's Try is local. A parse failure in any column is logged
                                ' with the band and day. Control then moves on to the band 2
                                ' section instead of ending the function.
                                Try
                                    If Not IsDBNull(rs.Fields("lun_ap1").Value) Then
                                        ' An opening time of midnight means "no opening" and
                                        ' leaves the start unset. The comparison is made on the
                                        ' HH:mm:ss text, so the date part of a datetime column is
                                        ' ignored. For example, a stored 1900-01-01 08:30 becomes
                                        ' start 08:30:00.
                                        If Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_start_u1 = CDate(Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_lun").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' When ret_ing_lun is not midnight, it replaces the
                                            ' start set just above with the result of RestarHoras
                                            ' on lun_ap1 and ret_ing_lun, re-read as a time of
                                            ' day. This step must come after the plain opening so
                                            ' that its value takes precedence. Band 2 uses the
                                            ' same ret_ing_lun column again, paired with lun_ap2.
                                            cal_start_u1 = CDate(Format(DateTime.Parse(RestarHoras(rs.Fields("lun_ap1").Value.ToString, rs.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("lun_ci1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' A closing time of midnight means "no closing". It
                                            ' leaves cal_end_u1 unset, and the check below then
                                            ' treats every time after 00:00:00 as after closing.
                                            cal_end_u1 = CDate(Format(DateTime.Parse(rs.Fields("lun_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Band 1 counts as outside when the day's opening is midnight,
                                    ' when now is before the start, or when now is after the end.
                                    ' The comparisons are strict, so the exact opening or closing
                                    ' second counts as inside. Example with 08:00 to 13:00: 07:59
                                    ' meets start > now; 13:00:00 meets neither test; 13:00:01
                                    ' meets end < now.
                                    If IsDBNull(rs.Fields("lun_ap1").Value) _
                                    OrElse Format(DateTime.Parse(rs.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") _
                                    Or cal_start_u1 > hora_after _
                                    Or cal_end_u1 < hora_after Then

                                        ' This block decides whether band 2 can still cover the
                                        ' current time. When activo2 is null, the partition has a
                                        ' single band, so being outside band 1 is final and the
                                        ' result is True.
                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                ' With band 2 active, only the "after band 1
                                                ' closing" case is handed on to band 2, through the
                                                ' empty branch. Being before the band 1 start
                                                ' returns True here without looking at band 2.
                                                ' Example with band 1 08:00 to 13:00 and band 2
                                                ' 15:00 to 19:00: 07:00 returns True here, while
                                                ' 14:00 and 16:00 both fall through to the band 2
                                                ' section.
                                                If cal_end_u1 < hora_after Then

                                                Else
                                                    fuera_apert = True

                                                    ' Exit Function skips the cleanup at the end of the
                                                    ' method, so the recordset is closed and released
                                                    ' here before leaving.
                                                    rs.Close()
                                                    rs = Nothing
                                                    Exit Function
                                                End If
                                            Else
                                                ' activo2 is present but its text is not "True", so
                                                ' band 2 is off and being outside band 1 is final.
                                                fuera_apert = True

                                                rs.Close()
                                                rs = Nothing
                                                Exit Function
                                            End If
                                        Else
                                            ' activo2 is null, so band 2 cannot apply and being
                                            ' outside band 1 is final.
                                            fuera_apert = True

                                            rs.Close()
                                            rs = Nothing
                                            Exit Function
                                        End If
                                    Else
                                        dentro1 = True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The context text names the band, the day, the account and
                                    ' the partition, so a failing column can be traced. After
                                    ' logging, band 2 still runs when it is active, so band 2
                                    ' decides the result after a band 1 failure.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 1 - dia 1 - " & cuenta_m4 & " -  num_part: " & num_part_m4)

                                End Try
                            End If

                            ' The Tuesday-slot block for band 1 (dia 2) reads the mar columns. It
                            ' follows the same steps and precedence as the dia 1 block.
                            If dia = 2 Then
                                Try
                                    If Not IsDBNull(rs.Fields("mar_ap1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_start_u1 = CDate(Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_mar").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The ret_ing_mar value, when not midnight, takes
                                            ' precedence over mar_ap1 as the band 1 start, through
                                            ' RestarHoras.
                                            cal_start_u1 = CDate(Format(DateTime.Parse(RestarHoras(rs.Fields("mar_ap1").Value.ToString, rs.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("mar_ci1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Example with band 2 off: mar_ap1 09:00 and mar_ci1
                                            ' 00:00 leave the end unset. At 10:00 the start is not
                                            ' later than now, but midnight is earlier than now, so
                                            ' the result is True.
                                            cal_end_u1 = CDate(Format(DateTime.Parse(rs.Fields("mar_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' This is the same three-way "outside band 1" test as the dia
                                    ' 1 block, applied to the mar values.
                                    If IsDBNull(rs.Fields("mar_ap1").Value) _
                                    OrElse Format(DateTime.Parse(rs.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") _
                                    Or cal_start_u1 > hora_after _
                                    Or cal_end_u1 < hora_after Then

                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                ' Being after the band 1 closing falls through to
                                                ' the band 2 check. Being before the start, or
                                                ' having no opening, returns True when band 2 is
                                                ' active.
                                                If cal_end_u1 < hora_after Then

                                                Else
                                                    fuera_apert = True

                                                    ' The recordset is closed here because leaving early
                                                    ' skips the final cleanup.
                                                    rs.Close()
                                                    rs = Nothing
                                                    Exit Function
                                                End If

                                            Else
                                                ' Band 2 is disabled by a non-"True" activo2, so the
                                                ' result is True.
                                                fuera_apert = True

                                                rs.Close()
                                                rs = Nothing
                                                Exit Function
                                            End If
                                        Else
                                            ' With a null activo2, being outside band 1 is the
                                            ' final answer.
                                            fuera_apert = True

                                            rs.Close()
                                            rs = Nothing
                                            Exit Function
                                        End If
                                    Else
                                        dentro1 = True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The failure is logged under dia 2 of band 1, and evaluation
                                    ' continues in the band 2 section.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 1 - dia 2 - " & cuenta_m4 & " -  num_part: " & num_part_m4)

                                End Try
                            End If

                            ' The Wednesday-slot block for band 1 (dia 3) reads the mie columns,
                            ' with ret_ing_mie as the alternative start.
                            If dia = 3 Then
                                Try
                                    If Not IsDBNull(rs.Fields("mie_ap1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_start_u1 = CDate(Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_mie").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' When present, the RestarHoras result for mie_ap1 and
                                            ' ret_ing_mie overrides the plain opening.
                                            cal_start_u1 = CDate(Format(DateTime.Parse(RestarHoras(rs.Fields("mie_ap1").Value.ToString, rs.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("mie_ci1").Value) Then
                                        If rs.Fields("mie_ci1").Value.ToString <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_end_u1 = CDate(Format(DateTime.Parse(rs.Fields("mie_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Example: mie_ap1 07:30 and mie_ci1 18:00 with activo2 off.
                                    ' 07:29:59 gives True, 12:00 gives no return here, and
                                    ' 18:00:01 gives True.
                                    If IsDBNull(rs.Fields("mie_ap1").Value) _
                                    OrElse Format(DateTime.Parse(rs.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") _
                                    Or cal_start_u1 > hora_after _
                                    Or cal_end_u1 < hora_after Then

                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then

                                                ' Here too, only "after closing" is left for band 2
                                                ' to decide.
                                                If cal_end_u1 < hora_after Then

                                                Else
                                                    fuera_apert = True

                                                    ' The recordset is released before leaving early.
                                                    rs.Close()
                                                    rs = Nothing
                                                    Exit Function
                                                End If
                                            Else
                                                ' When band 2 is disabled, being outside band 1
                                                ' means True.
                                                fuera_apert = True

                                                rs.Close()
                                                rs = Nothing
                                                Exit Function
                                            End If
                                        Else
                                            ' With a null activo2, the result is True.
                                            fuera_apert = True

                                            rs.Close()
                                            rs = Nothing
                                            Exit Function
                                        End If
                                    Else
                                        dentro1 = True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The log label names band 1, dia 3, the account and the
                                    ' partition.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 1 - dia 3 - " & cuenta_m4 & " -  num_part: " & num_part_m4)

                                End Try

                            End If

                            ' The Thursday-slot block for band 1 (dia 4) reads the jue columns,
                            ' with ret_ing_jue as the alternative start.
                            If dia = 4 Then
                                Try
                                    If Not IsDBNull(rs.Fields("jue_ap1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_start_u1 = CDate(Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_jue").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The jue_ap1 start is replaced by the RestarHoras
                                            ' result when ret_ing_jue is not midnight.
                                            cal_start_u1 = CDate(Format(DateTime.Parse(RestarHoras(rs.Fields("jue_ap1").Value.ToString, rs.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("jue_ci1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' A midnight jue_ci1 leaves the end unset, which
                                            ' counts as after closing for any time past 00:00:00.
                                            cal_end_u1 = CDate(Format(DateTime.Parse(rs.Fields("jue_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Example: jue_ap1 00:00 means no opening on this day, so the
                                    ' test is met whatever the time.
                                    If IsDBNull(rs.Fields("jue_ap1").Value) _
                                    OrElse Format(DateTime.Parse(rs.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") _
                                    Or cal_start_u1 > hora_after _
                                    Or cal_end_u1 < hora_after Then

                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                ' When band 2 is active, being past the band 1
                                                ' closing defers the decision to band 2.
                                                If cal_end_u1 < hora_after Then

                                                Else
                                                    fuera_apert = True

                                                    ' Cleanup happens before the early exit.
                                                    rs.Close()
                                                    rs = Nothing
                                                    Exit Function
                                                End If

                                            Else
                                                ' Band 2 is off, so the result is True.
                                                fuera_apert = True

                                                rs.Close()
                                                rs = Nothing
                                                Exit Function
                                            End If
                                        Else
                                            ' activo2 is null, so the result is True.
                                            fuera_apert = True

                                            rs.Close()
                                            rs = Nothing
                                            Exit Function
                                        End If
                                    Else
                                        dentro1 = True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' A failure here is logged under dia 4, and the band 2 section
                                    ' runs next.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 1 - dia 4 - " & cuenta_m4 & " -  num_part: " & num_part_m4)

                                End Try
                            End If

                            ' The Friday-slot block for band 1 (dia 5) reads the vie columns, with
                            ' ret_ing_vie as the alternative start.
                            If dia = 5 Then
                                Try
                                    If Not IsDBNull(rs.Fields("vie_ap1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_start_u1 = CDate(Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_vie").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' When ret_ing_vie is set, the RestarHoras result
                                            ' takes over as the start.
                                            cal_start_u1 = CDate(Format(DateTime.Parse(RestarHoras(rs.Fields("vie_ap1").Value.ToString, rs.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("vie_ci1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_end_u1 = CDate(Format(DateTime.Parse(rs.Fields("vie_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Example: vie_ap1 08:00 and vie_ci1 14:00 with band 2 active.
                                    ' At 14:30 the test is met through end < now and the decision
                                    ' passes to band 2. At 07:45 the test is met through start >
                                    ' now and the result is True.
                                    If IsDBNull(rs.Fields("vie_ap1").Value) _
                                    OrElse Format(DateTime.Parse(rs.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") _
                                    Or cal_start_u1 > hora_after _
                                    Or cal_end_u1 < hora_after Then

                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                ' Only "after closing" falls through to band 2.
                                                If cal_end_u1 < hora_after Then

                                                Else
                                                    fuera_apert = True

                                                    ' The recordset is released before leaving early.
                                                    rs.Close()
                                                    rs = Nothing
                                                    Exit Function
                                                End If

                                            Else
                                                ' With band 2 disabled, the result is True.
                                                fuera_apert = True

                                                rs.Close()
                                                rs = Nothing
                                                Exit Function
                                            End If
                                        Else
                                            ' With a null activo2, the result is True.
                                            fuera_apert = True

                                            rs.Close()
                                            rs = Nothing
                                            Exit Function
                                        End If
                                    Else
                                        dentro1 = True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The log label names band 1, dia 5 and the partition.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 1 - dia 5 - " & cuenta_m4 & " -  num_part: " & num_part_m4)

                                End Try
                            End If

                            ' The Saturday-slot block for band 1 (dia 6) reads the sab columns,
                            ' with ret_ing_sab as the alternative start.
                            If dia = 6 Then
                                Try
                                    If Not IsDBNull(rs.Fields("sab_ap1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_start_u1 = CDate(Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_sab").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' When present, the RestarHoras result for sab_ap1 and
                                            ' ret_ing_sab overrides the plain opening.
                                            cal_start_u1 = CDate(Format(DateTime.Parse(RestarHoras(rs.Fields("sab_ap1").Value.ToString, rs.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("sab_ci1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_end_u1 = CDate(Format(DateTime.Parse(rs.Fields("sab_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' This is the same outside test as the other days, applied to
                                    ' the sab values.
                                    If IsDBNull(rs.Fields("sab_ap1").Value) _
                                    OrElse Format(DateTime.Parse(rs.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") _
                                    Or cal_start_u1 > hora_after _
                                    Or cal_end_u1 < hora_after Then

                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                ' Being after the band 1 closing falls through to
                                                ' the band 2 check when band 2 is active.
                                                If cal_end_u1 < hora_after Then

                                                Else
                                                    fuera_apert = True

                                                    ' Leaving early skips the final cleanup, so the
                                                    ' recordset is closed here.
                                                    rs.Close()
                                                    rs = Nothing
                                                    Exit Function
                                                End If
                                            Else
                                                ' Band 2 is off, so the result is True.
                                                fuera_apert = True

                                                rs.Close()
                                                rs = Nothing
                                                Exit Function
                                            End If
                                        Else
                                            ' activo2 is null, so the result is True.
                                            fuera_apert = True

                                            rs.Close()
                                            rs = Nothing
                                            Exit Function
                                        End If
                                    Else
                                        dentro1 = True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' A failure is logged under dia 6, and band 2 runs next.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 1 - dia 6 - " & cuenta_m4 & " -  num_part: " & num_part_m4)
                                End Try
                            End If

                            ' The Sunday-slot block for band 1 (dia 7) reads the dom columns, with
                            ' ret_ing_dom as the alternative start.
                            If dia = 7 Then
                                Try
                                    If Not IsDBNull(rs.Fields("dom_ap1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_start_u1 = CDate(Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_dom").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' When ret_ing_dom is not midnight, the RestarHoras
                                            ' result becomes the start.
                                            cal_start_u1 = CDate(Format(DateTime.Parse(RestarHoras(rs.Fields("dom_ap1").Value.ToString, rs.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("dom_ci1").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_end_u1 = CDate(Format(DateTime.Parse(rs.Fields("dom_ci1").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Example: dom_ap1 10:00 and dom_ci1 14:00 with band 2 off.
                                    ' The result is True at 09:00 and at 15:00, and there is no
                                    ' return here at 11:00.
                                    If IsDBNull(rs.Fields("dom_ap1").Value) _
                                    OrElse Format(DateTime.Parse(rs.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") _
                                    Or cal_start_u1 > hora_after _
                                    Or cal_end_u1 < hora_after Then

                                        If Not IsDBNull(rs.Fields("activo2").Value) Then
                                            If rs.Fields("activo2").Value.ToString = "True" Then
                                                ' Only "after closing" is handed on to band 2.
                                                If cal_end_u1 < hora_after Then

                                                Else
                                                    fuera_apert = True

                                                    ' The recordset is released before leaving early.
                                                    rs.Close()
                                                    rs = Nothing
                                                    Exit Function
                                                End If

                                            Else
                                                ' With band 2 disabled, the result is True.
                                                fuera_apert = True

                                                rs.Close()
                                                rs = Nothing
                                                Exit Function
                                            End If
                                        Else
                                            ' With a null activo2, the result is True.
                                            fuera_apert = True

                                            rs.Close()
                                            rs = Nothing
                                            Exit Function
                                        End If
                                    Else
                                        dentro1 = True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The log label names band 1, dia 7 and the partition.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 1- dia 7 - " & cuenta_m4 & " -  num_part: " & num_part_m4)

                                End Try
                            End If
                        End If
                    End If
                    ' Now inside today's band 1 is inside hours, so band 2 is not consulted.
                    If dentro1 Then
                        rs.Close()
                        rs = Nothing
                        Exit Function
                    End If
                    ' The band 2 section runs whenever activo2's text is exactly "True" and band 1
                    ' did not already return. This covers the cases where band 1 was off, where it
                    ' failed, or where it passed the decision on. From here band 2's own times
                    ' decide the result. An "outside" finding returns True, and anything else
                    ' falls through to the final False.
                    If Not IsDBNull(rs.Fields("activo2").Value) Then
                        If rs.Fields("activo2").Value.ToString = "True" Then
                            If dia = 1 Then
                                Try
                                    If Not IsDBNull(rs.Fields("lun_ap2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' A non-midnight lun_ap2 becomes the start. When it is
                                            ' midnight, cal_start_u1 keeps whatever band 1 left in
                                            ' it, but the midnight test below then reports
                                            ' "outside" anyway.
                                            cal_start_u1 = CDate(Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_lun").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The same ret_ing_lun column used in band 1 is
                                            ' applied here to lun_ap2. When it is set, the
                                            ' RestarHoras result replaces the band 2 start.
                                            cal_start_u1 = CDate(Format(DateTime.Parse(RestarHoras(rs.Fields("lun_ap2").Value.ToString, rs.Fields("ret_ing_lun").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("lun_ci2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' A midnight lun_ci2 keeps the end from band 1 if band
                                            ' 1 set one. Example: lun_ci1 13:00 and lun_ci2 00:00
                                            ' give a band 2 end of 13:00.
                                            cal_end_u1 = CDate(Format(DateTime.Parse(rs.Fields("lun_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Unlike band 1, there is no later fallback: being outside
                                    ' band 2 returns True at once. Example with 15:00 to 19:00:
                                    ' 14:00 returns True through start > now, 16:00 has no return
                                    ' here and ends with False, and 19:30 returns True through end
                                    ' < now.
                                    If IsDBNull(rs.Fields("lun_ap2").Value) _
                                    OrElse Format(DateTime.Parse(rs.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") _
                                    Or cal_start_u1 > hora_after _
                                    Or cal_end_u1 < hora_after Then

                                        ' The recordset is closed here because Return skips the
                                        ' cleanup below.
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' A failure in band 2 is logged with the band and day, and the
                                    ' method then reaches the final Return False.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 2 - dia 1 - " & cuenta_m4 & " -  num_part: " & num_part_m4)

                                End Try
                            End If

                            ' The Tuesday-slot block for band 2 (dia 2) reads mar_ap2 and mar_ci2,
                            ' and reuses ret_ing_mar.
                            If dia = 2 Then
                                Try
                                    If Not IsDBNull(rs.Fields("mar_ap2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_start_u1 = CDate(Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_mar").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' ret_ing_mar, shared with band 1, overrides mar_ap2
                                            ' through RestarHoras when it is set.
                                            cal_start_u1 = CDate(Format(DateTime.Parse(RestarHoras(rs.Fields("mar_ap2").Value.ToString, rs.Fields("ret_ing_mar").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("mar_ci2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' Example: mar_ci1 13:00 and mar_ci2 00:00 make the
                                            ' band 2 end 13:00, carried over from band 1.
                                            cal_end_u1 = CDate(Format(DateTime.Parse(rs.Fields("mar_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Being outside band 2 is final here and returns True.
                                    If IsDBNull(rs.Fields("mar_ap2").Value) _
                                    OrElse Format(DateTime.Parse(rs.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") _
                                    Or cal_start_u1 > hora_after _
                                    Or cal_end_u1 < hora_after Then

                                        ' The recordset is released before Return.
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The failure is logged under band 2, dia 2, and the result
                                    ' stays False.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 2 - dia 2 - " & cuenta_m4 & " -  num_part: " & num_part_m4)

                                End Try
                            End If

                            ' The Wednesday-slot block for band 2 (dia 3) reads mie_ap2 and
                            ' mie_ci2, with ret_ing_mie as the alternative start.
                            If dia = 3 Then
                                Try
                                    If Not IsDBNull(rs.Fields("mie_ap2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_start_u1 = CDate(Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_mie").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The RestarHoras result for mie_ap2 and ret_ing_mie
                                            ' replaces the start when ret_ing_mie is set.
                                            cal_start_u1 = CDate(Format(DateTime.Parse(RestarHoras(rs.Fields("mie_ap2").Value.ToString, rs.Fields("ret_ing_mie").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("mie_ci2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_end_u1 = CDate(Format(DateTime.Parse(rs.Fields("mie_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Example: mie_ap2 16:00 and mie_ci2 20:00. The result is True
                                    ' at 15:59 and at 20:00:01, while 18:00 ends with False.
                                    If IsDBNull(rs.Fields("mie_ap2").Value) _
                                    OrElse Format(DateTime.Parse(rs.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") _
                                    Or cal_start_u1 > hora_after _
                                    Or cal_end_u1 < hora_after Then

                                        ' Cleanup happens before Return.
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The failure is logged under band 2, dia 3.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 2 - dia 3 - " & cuenta_m4 & " -  num_part: " & num_part_m4)

                                End Try
                            End If

                            ' The Thursday-slot block for band 2 (dia 4) reads jue_ap2 and
                            ' jue_ci2, with ret_ing_jue.
                            If dia = 4 Then
                                Try
                                    If Not IsDBNull(rs.Fields("jue_ap2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_start_u1 = CDate(Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_jue").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' ret_ing_jue applies to the band 2 opening as well
                                            ' when it is set.
                                            cal_start_u1 = CDate(Format(DateTime.Parse(RestarHoras(rs.Fields("jue_ap2").Value.ToString, rs.Fields("ret_ing_jue").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("jue_ci2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_end_u1 = CDate(Format(DateTime.Parse(rs.Fields("jue_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' This is the same strict outside test as band 1, but here it
                                    ' returns True directly.
                                    If IsDBNull(rs.Fields("jue_ap2").Value) _
                                    OrElse Format(DateTime.Parse(rs.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") _
                                    Or cal_start_u1 > hora_after _
                                    Or cal_end_u1 < hora_after Then

                                        ' The recordset is released before Return.
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The failure is logged under band 2, dia 4.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 2 - dia 4 - " & cuenta_m4 & " -  num_part: " & num_part_m4)

                                End Try
                            End If

                            ' The Friday-slot block for band 2 (dia 5) reads vie_ap2 and vie_ci2,
                            ' with ret_ing_vie.
                            If dia = 5 Then
                                Try
                                    If Not IsDBNull(rs.Fields("vie_ap2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_start_u1 = CDate(Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_vie").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The RestarHoras result replaces vie_ap2 as the start
                                            ' when ret_ing_vie is set.
                                            cal_start_u1 = CDate(Format(DateTime.Parse(RestarHoras(rs.Fields("vie_ap2").Value.ToString, rs.Fields("ret_ing_vie").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("vie_ci2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_end_u1 = CDate(Format(DateTime.Parse(rs.Fields("vie_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' A midnight vie_ap2 makes this test pass whatever the time,
                                    ' so the result is True.
                                    If IsDBNull(rs.Fields("vie_ap2").Value) _
                                    OrElse Format(DateTime.Parse(rs.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") _
                                    Or cal_start_u1 > hora_after _
                                    Or cal_end_u1 < hora_after Then

                                        ' Cleanup happens before Return.
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The failure is logged under band 2, dia 5.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 2 - dia 5 - " & cuenta_m4 & " -  num_part: " & num_part_m4)

                                End Try
                            End If

                            ' The Saturday-slot block for band 2 (dia 6) reads sab_ap2 and
                            ' sab_ci2, with ret_ing_sab.
                            If dia = 6 Then
                                Try
                                    If Not IsDBNull(rs.Fields("sab_ap2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_start_u1 = CDate(Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_sab").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' ret_ing_sab overrides sab_ap2 through RestarHoras
                                            ' when it is not midnight.
                                            cal_start_u1 = CDate(Format(DateTime.Parse(RestarHoras(rs.Fields("sab_ap2").Value.ToString, rs.Fields("ret_ing_sab").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("sab_ci2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_end_u1 = CDate(Format(DateTime.Parse(rs.Fields("sab_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' Being outside band 2 returns True. Being inside falls
                                    ' through to the final False.
                                    If IsDBNull(rs.Fields("sab_ap2").Value) _
                                    OrElse Format(DateTime.Parse(rs.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") _
                                    Or cal_start_u1 > hora_after _
                                    Or cal_end_u1 < hora_after Then

                                        ' The recordset is released before Return.
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The failure is logged under band 2, dia 6.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 2 - dia 6 - " & cuenta_m4 & " -  num_part: " & num_part_m4)

                                End Try
                            End If

                            ' The Sunday-slot block for band 2 (dia 7) reads dom_ap2 and dom_ci2,
                            ' with ret_ing_dom.
                            If dia = 7 Then
                                Try
                                    If Not IsDBNull(rs.Fields("dom_ap2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_start_u1 = CDate(Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("ret_ing_dom").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("ret_ing_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' When ret_ing_dom is set, the RestarHoras result
                                            ' replaces dom_ap2 as the start.
                                            cal_start_u1 = CDate(Format(DateTime.Parse(RestarHoras(rs.Fields("dom_ap2").Value.ToString, rs.Fields("ret_ing_dom").Value.ToString)), "HH:mm:ss"))
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("dom_ci2").Value) Then
                                        If Format(DateTime.Parse(rs.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            cal_end_u1 = CDate(Format(DateTime.Parse(rs.Fields("dom_ci2").Value.ToString), "HH:mm:ss"))
                                        End If
                                    End If

                                    ' This is the same final outside test, applied to the dom band
                                    ' 2 values.
                                    If IsDBNull(rs.Fields("dom_ap2").Value) _
                                    OrElse Format(DateTime.Parse(rs.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") _
                                    Or cal_start_u1 > hora_after _
                                    Or cal_end_u1 < hora_after Then

                                        ' Cleanup happens before Return.
                                        rs.Close()
                                        rs = Nothing
                                        Return True
                                    End If
                                Catch ex As Exception
                                    Err.Clear()
                                    ' The failure is logged under band 2, dia 7.
                                    errors_log(ex.Message, "Servicio Eventos - Module2.4 - Fuerta Apert - activo 2 - dia 7 - " & cuenta_m4 & " -  num_part: " & num_part_m4)

                                End Try

                            End If
                        End If
                    End If
                Catch ex As Exception
                    Err.Clear()
                    ' This catches errors outside the per-day blocks, such as reading the activo1
                    ' or activo2 fields. Only the message goes to the event log, and the method
                    ' continues to the cleanup and returns False.
                    eventlog_control.WriteEntry("Fuera de Apertura Total - " & ex.Message)
                End Try
            End If
            ' This block is reached when no row matched or when no branch returned True. It closes
            ' the recordset if it is still open, since State 0 means closed.
            If rs IsNot Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If

            ' Reaching this point means the current time was not found outside any active band.
            Return False

        Catch ex As Exception
            ' rs may still be Nothing if the failure happened before the recordset was created. It
            ' is checked before use, and it is closed only while still open.
            If rs IsNot Nothing Then
                If rs.State > 0 Then rs.Close()
                rs = Nothing
            End If

            ' The context text here names only the function, not the account or the partition.
            errors_log(ex.Message, "Servicio Eventos - Module2.4 - fuera_apert")
            Err.Clear()

            ' An unexpected failure is reported as "not outside", so no event is raised for it.
            Return False

        End Try

    End Function


End Module
