' Decides, for one account and partition, whether today's schedule in the horario table counts as
' already open. The result is True when the day's opening time is missing, is 00:00:00 or has
' already passed, or when the day's closing time has already passed. pasada_apert reads the first
' matching row through the shared ADO connection dbs and picks the weekday's columns. It then
' tests up to two time bands, the first when activo1 is "True" and the second when activo2 is
' "True". Band one hands control to band two by a GoTo when its closing time has passed and band
' two is enabled. A failure inside one day's test is logged through Eventos_Tellatra.errors_log,
' and evaluation goes on with the code after that block.
Partial Module Module2_7
    ''' <summary>
    ''' Returns True from the first enabled band whose test passes for today. Returns False when no
    ''' row matches, neither band is enabled, no test passes, or an error reaches the outer handler.
    ''' The recordset is always released by the Finally block, including on the early Exit Function
    ''' paths.
    ''' </summary>
    Private Function pasada_apert(ByVal cuenta_m7 As String, ByVal num_part_m7 As String) As Boolean
        ' hora3 holds a band's effective opening time and hora4 its closing time. Both start as
        ' the default Date, which is midnight on the default day, and neither is reset between
        ' bands. A closing time set in band one is therefore still in hora4 when band two's
        ' closing column is null or 00:00:00. While hora4 is unset it equals midnight, so "hora4 <
        ' hora_actual" is true at every time of day after 00:00:00.
        Dim hora3 As DateTime
        Dim hora4 As DateTime
        ' The recordset is created before the Try so that the Catch and Finally blocks below can
        ' see it and close it.
        Dim rs_b = New ADODB.Recordset
        ' False is the default. Every path that does not reach one of the "pasada_apert = True"
        ' assignments followed by Exit Function ends with False.
        pasada_apert = False
        Try
            Dim dia_semana As Integer
            ' With Monday given as the first day, Weekday returns 1 for Monday through 7 for
            ' Sunday. That value selects the lun, mar, mie, jue, vie, sab or dom columns in the
            ' blocks below.
            dia_semana = Weekday(Now, FirstDayOfWeek.Monday)
            Dim hora_actual As Date
            ' Format produces an "HH:mm:ss" string. Assigning that string to a Date keeps only the
            ' clock time on the default date, the same way hora3 and hora4 are built. All later
            ' comparisons therefore weigh time of day only; for example, 14:05:30 compares greater
            ' than 08:00:00 whatever today's date is. Calling ToUniversalTime and then ToLocalTime
            ' returns local time again.
            hora_actual = Format(Now.ToUniversalTime.ToLocalTime(), "HH:mm:ss")
            ' Single quotes in both arguments are doubled before they are placed in the SQL text,
            ' so a value such as ab'c becomes ab''c inside the literal. Only the first row
            ' returned is ever inspected, and it is opened read-only.
            rs_b.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_m7, "'", "''") & "' and num_part = '" & Replace(num_part_m7, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            ' Without a matching row, both bands are skipped and the function closes the recordset
            ' and returns False.
            If rs_b.EOF = False Then
                ' A null activo1, or any text other than exactly "True", skips band one entirely.
                ' Control then reaches the check_activo2 label directly.
                If Not IsDBNull(rs_b.Fields("activo1").Value) Then
                    If rs_b.Fields("activo1").Value.ToString = "True" Then
                        ' dia_semana is fixed for the whole call, so exactly one of the seven day
                        ' blocks in each band runs. Each block has its own Try, so a bad value in
                        ' one day's columns is logged without ending the function.
                        If dia_semana = 1 Then
                            Try
                                ' An opening column counts as set only when it is non-null and
                                ' does not format to 00:00:00. A midnight opening is treated like
                                ' a missing one. A non-null value that DateTime.Parse cannot read
                                ' throws here and lands in this block's Catch.
                                If Not IsDBNull(rs_b.Fields("lun_ap1").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("lun_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora3 = Format(DateTime.Parse(rs_b.Fields("lun_ap1").Value.ToString), "HH:mm:ss")
                                    ' Plain And evaluates both sides, but DBNull's ToString yields
                                    ' an empty string, so the right side does not throw on null.
                                    ' The test lets through only offsets that are neither null nor
                                    ' empty.
                                    If Not IsDBNull(rs_b.Fields("ret_ape_lun").Value) And rs_b.Fields("ret_ape_lun").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_b.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' When the offset is not 00:00:00, hora3 is replaced
                                            ' by the value SumarHoras returns for the opening and
                                            ' offset strings, parsed again and cut to HH:mm:ss.
                                            ' The same ret_ape column for a given day is also
                                            ' applied to that day's second band.
                                            hora3 = Format(DateTime.Parse(SumarHoras(rs_b.Fields("lun_ap1").Value.ToString, rs_b.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' The closing time is taken under the same non-null and
                                ' non-midnight rule. Otherwise hora4 keeps whatever it held
                                ' before, which is the default midnight on the first pass.
                                If Not IsDBNull(rs_b.Fields("lun_ci1").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("lun_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora4 = Format(DateTime.Parse(rs_b.Fields("lun_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' Or and OrElse share one precedence level and group left to
                                ' right, so IsDBNull short-circuits only the parse of the opening
                                ' column. Either way the test is true if any part holds. Example
                                ' with lun_ap1 08:00, no offset and lun_ci1 18:00: at 07:30
                                ' nothing holds and control moves on; at 09:00 hora3 <
                                ' hora_actual; at 19:00 both time comparisons hold.
                                If IsDBNull(rs_b.Fields("lun_ap1").Value) OrElse Format(DateTime.Parse(rs_b.Fields("lun_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora3 < hora_actual Or hora4 < hora_actual Then
                                    ' activo2 is read here without a null check. A null value
                                    ' becomes an empty string and simply fails the comparison.
                                    If rs_b.Fields("activo2").Value.ToString = "True" Then
                                        ' When band two is enabled and band one's closing time has
                                        ' passed, band one gives way to band two instead of
                                        ' answering. For example, at 19:00 with lun_ci1 18:00, the
                                        ' second band decides. Branching out of the Try block to a
                                        ' label outside it is allowed.
                                        If hora4 < hora_actual Then
                                            GoTo check_activo2
                                        End If
                                    End If
                                    ' Exit Function skips the Close after the bands, but the
                                    ' Finally block below still closes the open recordset.
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch exc As Exception
                                ' The error is logged with the band and day number, and execution
                                ' continues after this day's block. It eventually reaches
                                ' check_activo2, so band two is still evaluated after a failure in
                                ' band one.
                                Err.Clear()
                                Eventos_Tellatra.errors_log(exc.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 1 - dia 1 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Tuesday uses the mar_ap1, ret_ape_mar and mar_ci1 columns and follows
                        ' the same steps and deferral rule as Monday's block.
                        If dia_semana = 2 Then
                            Try
                                If Not IsDBNull(rs_b.Fields("mar_ap1").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("mar_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora3 = Format(DateTime.Parse(rs_b.Fields("mar_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_b.Fields("ret_ape_mar").Value) And rs_b.Fields("ret_ape_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_b.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            ' The offset is applied to mar_ap1 only when it is set
                                            ' and differs from 00:00:00. Otherwise hora3 keeps the
                                            ' plain opening time.
                                            hora3 = Format(DateTime.Parse(SumarHoras(rs_b.Fields("mar_ap1").Value.ToString, rs_b.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")

                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_b.Fields("mar_ci1").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("mar_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora4 = Format(DateTime.Parse(rs_b.Fields("mar_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' The same three-way test is applied to Tuesday's values; a null
                                ' or midnight opening alone is enough to make it true.
                                If IsDBNull(rs_b.Fields("mar_ap1").Value) OrElse Format(DateTime.Parse(rs_b.Fields("mar_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora3 < hora_actual Or hora4 < hora_actual Then
                                    If rs_b.Fields("activo2").Value.ToString = "True" Then
                                        If hora4 < hora_actual Then
                                            GoTo check_activo2
                                        End If
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch exc As Exception
                                Err.Clear()
                                Eventos_Tellatra.errors_log(exc.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 1 - dia 2 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Wednesday reads the mie_ columns. The logic is identical to the
                        ' preceding days, so a change to one day's rule has to be repeated in all
                        ' seven blocks of this band.
                        If dia_semana = 3 Then
                            Try
                                If Not IsDBNull(rs_b.Fields("mie_ap1").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("mie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora3 = Format(DateTime.Parse(rs_b.Fields("mie_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_b.Fields("ret_ape_mie").Value) And rs_b.Fields("ret_ape_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_b.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora3 = Format(DateTime.Parse(SumarHoras(rs_b.Fields("mie_ap1").Value.ToString, rs_b.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_b.Fields("mie_ci1").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("mie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora4 = Format(DateTime.Parse(rs_b.Fields("mie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_b.Fields("mie_ap1").Value) OrElse Format(DateTime.Parse(rs_b.Fields("mie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora3 < hora_actual Or hora4 < hora_actual Then
                                    ' The GoTo below is taken only when activo2 is exactly "True"
                                    ' and Wednesday's closing time has passed.
                                    If rs_b.Fields("activo2").Value.ToString = "True" Then

                                        If hora4 < hora_actual Then
                                            GoTo check_activo2
                                        End If
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch exc As Exception
                                Err.Clear()
                                Eventos_Tellatra.errors_log(exc.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 1 - dia 3 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Thursday reads the jue_ columns and ret_ape_jue with unchanged logic.
                        If dia_semana = 4 Then
                            Try
                                If Not IsDBNull(rs_b.Fields("jue_ap1").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("jue_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora3 = Format(DateTime.Parse(rs_b.Fields("jue_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_b.Fields("ret_ape_jue").Value) And rs_b.Fields("ret_ape_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_b.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora3 = Format(DateTime.Parse(SumarHoras(rs_b.Fields("jue_ap1").Value.ToString, rs_b.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_b.Fields("jue_ci1").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("jue_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora4 = Format(DateTime.Parse(rs_b.Fields("jue_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                ' On a true result, Thursday either defers to band two or returns
                                ' True, exactly as on the other days.
                                If IsDBNull(rs_b.Fields("jue_ap1").Value) OrElse Format(DateTime.Parse(rs_b.Fields("jue_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora3 < hora_actual Or hora4 < hora_actual Then
                                    If rs_b.Fields("activo2").Value.ToString = "True" Then
                                        If hora4 < hora_actual Then
                                            GoTo check_activo2
                                        End If
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch exc As Exception
                                Err.Clear()
                                Eventos_Tellatra.errors_log(exc.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 1 - dia 4 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Friday reads the vie_ columns and ret_ape_vie with unchanged logic.
                        If dia_semana = 5 Then
                            Try
                                If Not IsDBNull(rs_b.Fields("vie_ap1").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("vie_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora3 = Format(DateTime.Parse(rs_b.Fields("vie_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_b.Fields("ret_ape_vie").Value) And rs_b.Fields("ret_ape_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_b.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora3 = Format(DateTime.Parse(SumarHoras(rs_b.Fields("vie_ap1").Value.ToString, rs_b.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_b.Fields("vie_ci1").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("vie_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora4 = Format(DateTime.Parse(rs_b.Fields("vie_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_b.Fields("vie_ap1").Value) OrElse Format(DateTime.Parse(rs_b.Fields("vie_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora3 < hora_actual Or hora4 < hora_actual Then
                                    If rs_b.Fields("activo2").Value.ToString = "True" Then
                                        If hora4 < hora_actual Then
                                            GoTo check_activo2
                                        End If
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch exc As Exception
                                Err.Clear()
                                Eventos_Tellatra.errors_log(exc.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 1 - dia 5 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Saturday reads the sab_ columns and ret_ape_sab with unchanged logic.
                        If dia_semana = 6 Then
                            Try
                                If Not IsDBNull(rs_b.Fields("sab_ap1").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("sab_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora3 = Format(DateTime.Parse(rs_b.Fields("sab_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_b.Fields("ret_ape_sab").Value) And rs_b.Fields("ret_ape_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_b.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora3 = Format(DateTime.Parse(SumarHoras(rs_b.Fields("sab_ap1").Value.ToString, rs_b.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_b.Fields("sab_ci1").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("sab_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora4 = Format(DateTime.Parse(rs_b.Fields("sab_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_b.Fields("sab_ap1").Value) OrElse Format(DateTime.Parse(rs_b.Fields("sab_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora3 < hora_actual Or hora4 < hora_actual Then
                                    If rs_b.Fields("activo2").Value.ToString = "True" Then
                                        If hora4 < hora_actual Then
                                            GoTo check_activo2
                                        End If
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch exc As Exception
                                Err.Clear()
                                Eventos_Tellatra.errors_log(exc.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 1 - dia 6 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Sunday, where dia_semana is 7, reads the dom_ columns and ret_ape_dom
                        ' with unchanged logic.
                        If dia_semana = 7 Then
                            Try
                                If Not IsDBNull(rs_b.Fields("dom_ap1").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("dom_ap1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora3 = Format(DateTime.Parse(rs_b.Fields("dom_ap1").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_b.Fields("ret_ape_dom").Value) And rs_b.Fields("ret_ape_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_b.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora3 = Format(DateTime.Parse(SumarHoras(rs_b.Fields("dom_ap1").Value.ToString, rs_b.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_b.Fields("dom_ci1").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("dom_ci1").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora4 = Format(DateTime.Parse(rs_b.Fields("dom_ci1").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_b.Fields("dom_ap1").Value) OrElse Format(DateTime.Parse(rs_b.Fields("dom_ap1").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora3 < hora_actual Or hora4 < hora_actual Then
                                    If rs_b.Fields("activo2").Value.ToString = "True" Then
                                        If hora4 < hora_actual Then
                                            GoTo check_activo2
                                        End If
                                    End If
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch exc As Exception
                                Err.Clear()
                                ' Errors are logged with the band and day number so that the
                                ' failing column set can be identified. Control then falls through
                                ' to the label below.
                                Eventos_Tellatra.errors_log(exc.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 1 - dia 7 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If
                    End If
                End If
' This label is reached by the GoTo from band one, or by falling through when band one is
' disabled, its test fails, or its block threw. It lies inside the EOF check, so a row is always
' present here.
check_activo2:
                ' Band two repeats the same checks on the ap2 and ci2 columns. It has no further
                ' deferral: when its test is true it returns True directly, and otherwise the
                ' function ends with False.
                If Not IsDBNull(rs_b.Fields("activo2").Value) Then
                    If rs_b.Fields("activo2").Value.ToString = "True" Then
                        If dia_semana = 1 Then
                            Try

                                ' hora3 may still hold band one's value at this point. It is
                                ' overwritten only when lun_ap2 is set and differs from 00:00:00;
                                ' otherwise the IsDBNull or midnight check in the final test makes
                                ' the band pass anyway.
                                If Not IsDBNull(rs_b.Fields("lun_ap2").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("lun_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora3 = Format(DateTime.Parse(rs_b.Fields("lun_ap2").Value.ToString), "HH:mm:ss")
                                    ' The offset column is shared with band one, so the same
                                    ' ret_ape_lun shift is added to this band's opening.
                                    If Not IsDBNull(rs_b.Fields("ret_ape_lun").Value) And rs_b.Fields("ret_ape_lun").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_b.Fields("ret_ape_lun").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora3 = Format(DateTime.Parse(SumarHoras(rs_b.Fields("lun_ap2").Value.ToString, rs_b.Fields("ret_ape_lun").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                ' If lun_ci2 is null or midnight, hora4 keeps band one's closing
                                ' time or the default midnight. Either value can make the "hora4 <
                                ' hora_actual" part of the test below true.
                                If Not IsDBNull(rs_b.Fields("lun_ci2").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("lun_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora4 = Format(DateTime.Parse(rs_b.Fields("lun_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                ' Example: band one deferred at 19:00 because lun_ci1 is 18:00,
                                ' and lun_ap2 is 16:00. Since 16:00 < 19:00, the test holds and
                                ' True is returned. If lun_ap2 were 20:00 and lun_ci2 22:00,
                                ' neither comparison would hold at 19:00 and the result would be
                                ' False.
                                If IsDBNull(rs_b.Fields("lun_ap2").Value) OrElse Format(DateTime.Parse(rs_b.Fields("lun_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora3 < hora_actual Or hora4 < hora_actual Then
                                    ' Returning here leaves closing the recordset to the Finally
                                    ' block.
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch exc As Exception
                                ' Band-two failures are logged with "activo 2" and the day number.
                                ' The function then continues to the Close below and returns
                                ' False.
                                Err.Clear()
                                Eventos_Tellatra.errors_log(exc.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 2 - dia 1 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Tuesday's second band uses mar_ap2, mar_ci2 and the shared ret_ape_mar.
                        If dia_semana = 2 Then
                            Try
                                If Not IsDBNull(rs_b.Fields("mar_ap2").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("mar_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora3 = Format(DateTime.Parse(rs_b.Fields("mar_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_b.Fields("ret_ape_mar").Value) And rs_b.Fields("ret_ape_mar").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_b.Fields("ret_ape_mar").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora3 = Format(DateTime.Parse(SumarHoras(rs_b.Fields("mar_ap2").Value.ToString, rs_b.Fields("ret_ape_mar").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_b.Fields("mar_ci2").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("mar_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora4 = Format(DateTime.Parse(rs_b.Fields("mar_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_b.Fields("mar_ap2").Value) OrElse Format(DateTime.Parse(rs_b.Fields("mar_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora3 < hora_actual Or hora4 < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch exc As Exception
                                Err.Clear()
                                Eventos_Tellatra.errors_log(exc.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 2 - dia 2 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Wednesday's second band uses mie_ap2, mie_ci2 and the shared
                        ' ret_ape_mie.
                        If dia_semana = 3 Then
                            Try
                                If Not IsDBNull(rs_b.Fields("mie_ap2").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("mie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora3 = Format(DateTime.Parse(rs_b.Fields("mie_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_b.Fields("ret_ape_mie").Value) And rs_b.Fields("ret_ape_mie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_b.Fields("ret_ape_mie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora3 = Format(DateTime.Parse(SumarHoras(rs_b.Fields("mie_ap2").Value.ToString, rs_b.Fields("ret_ape_mie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_b.Fields("mie_ci2").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("mie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora4 = Format(DateTime.Parse(rs_b.Fields("mie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_b.Fields("mie_ap2").Value) OrElse Format(DateTime.Parse(rs_b.Fields("mie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora3 < hora_actual Or hora4 < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch exc As Exception
                                Err.Clear()
                                Eventos_Tellatra.errors_log(exc.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 2 - dia 3 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Thursday's second band uses jue_ap2, jue_ci2 and the shared ret_ape_jue.
                        If dia_semana = 4 Then
                            Try
                                If Not IsDBNull(rs_b.Fields("jue_ap2").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("jue_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora3 = Format(DateTime.Parse(rs_b.Fields("jue_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_b.Fields("ret_ape_jue").Value) And rs_b.Fields("ret_ape_jue").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_b.Fields("ret_ape_jue").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora3 = Format(DateTime.Parse(SumarHoras(rs_b.Fields("jue_ap2").Value.ToString, rs_b.Fields("ret_ape_jue").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_b.Fields("jue_ci2").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("jue_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora4 = Format(DateTime.Parse(rs_b.Fields("jue_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_b.Fields("jue_ap2").Value) OrElse Format(DateTime.Parse(rs_b.Fields("jue_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora3 < hora_actual Or hora4 < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch exc As Exception
                                Err.Clear()
                                Eventos_Tellatra.errors_log(exc.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 2 - dia 4 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Friday's second band uses vie_ap2, vie_ci2 and the shared ret_ape_vie.
                        If dia_semana = 5 Then
                            Try
                                If Not IsDBNull(rs_b.Fields("vie_ap2").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("vie_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora3 = Format(DateTime.Parse(rs_b.Fields("vie_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_b.Fields("ret_ape_vie").Value) And rs_b.Fields("ret_ape_vie").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_b.Fields("ret_ape_vie").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora3 = Format(DateTime.Parse(SumarHoras(rs_b.Fields("vie_ap2").Value.ToString, rs_b.Fields("ret_ape_vie").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_b.Fields("vie_ci2").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("vie_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora4 = Format(DateTime.Parse(rs_b.Fields("vie_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_b.Fields("vie_ap2").Value) OrElse Format(DateTime.Parse(rs_b.Fields("vie_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora3 < hora_actual Or hora4 < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch exc As Exception
                                Err.Clear()
                                Eventos_Tellatra.errors_log(exc.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 2 - dia 5 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Saturday's second band uses sab_ap2, sab_ci2 and the shared ret_ape_sab.
                        If dia_semana = 6 Then
                            Try
                                If Not IsDBNull(rs_b.Fields("sab_ap2").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("sab_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora3 = Format(DateTime.Parse(rs_b.Fields("sab_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_b.Fields("ret_ape_sab").Value) And rs_b.Fields("ret_ape_sab").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_b.Fields("ret_ape_sab").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora3 = Format(DateTime.Parse(SumarHoras(rs_b.Fields("sab_ap2").Value.ToString, rs_b.Fields("ret_ape_sab").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_b.Fields("sab_ci2").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("sab_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora4 = Format(DateTime.Parse(rs_b.Fields("sab_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_b.Fields("sab_ap2").Value) OrElse Format(DateTime.Parse(rs_b.Fields("sab_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora3 < hora_actual Or hora4 < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch exc As Exception
                                Err.Clear()
                                Eventos_Tellatra.errors_log(exc.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 2 - dia 6 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If
                        ' Sunday's second band uses dom_ap2, dom_ci2 and the shared ret_ape_dom.
                        If dia_semana = 7 Then
                            Try
                                If Not IsDBNull(rs_b.Fields("dom_ap2").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("dom_ap2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora3 = Format(DateTime.Parse(rs_b.Fields("dom_ap2").Value.ToString), "HH:mm:ss")
                                    If Not IsDBNull(rs_b.Fields("ret_ape_dom").Value) And rs_b.Fields("ret_ape_dom").Value.ToString <> "" Then
                                        If Format(DateTime.Parse(rs_b.Fields("ret_ape_dom").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                            hora3 = Format(DateTime.Parse(SumarHoras(rs_b.Fields("dom_ap2").Value.ToString, rs_b.Fields("ret_ape_dom").Value.ToString)), "HH:mm:ss")
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(rs_b.Fields("dom_ci2").Value) AndAlso Format(DateTime.Parse(rs_b.Fields("dom_ci2").Value.ToString), "HH:mm:ss") <> Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Then
                                    hora4 = Format(DateTime.Parse(rs_b.Fields("dom_ci2").Value.ToString), "HH:mm:ss")
                                End If
                                If IsDBNull(rs_b.Fields("dom_ap2").Value) OrElse Format(DateTime.Parse(rs_b.Fields("dom_ap2").Value.ToString), "HH:mm:ss") = Format(DateTime.Parse("00:00:00"), "HH:mm:ss") Or hora3 < hora_actual Or hora4 < hora_actual Then
                                    pasada_apert = True
                                    Exit Function
                                End If
                            Catch exc As Exception
                                Err.Clear()
                                Eventos_Tellatra.errors_log(exc.Message, "Servicio Eventos - Module2.7 - pasada_apert - activo 2 - dia 7 - " & cuenta_m7 & " num_part: " & num_part_m7)
                            End Try
                        End If
                    End If
                End If
            End If
            ' This point is reached when there is no row, no band is enabled, or no test passed or
            ' every test threw. The recordset is closed here, so the Finally block finds it
            ' already closed.
            rs_b.Close()
            ' False is set again explicitly. This is the only value this normal path can return.
            pasada_apert = False
        Catch exc As Exception
            ' This handler catches errors outside the per-day handlers, such as a failing query or
            ' a missing activo1 or activo2 column during the band checks. The result stays False.
            Err.Clear()
            If Not rs_b Is Nothing Then
                If rs_b.State > 0 Then
                    ' The filter is cleared before Close, and the reference is set to Nothing
                    ' afterwards. Because of that, the Finally block's Nothing check skips a
                    ' second close.
                    rs_b.Filter = ""
                    rs_b.Close()
                End If
                rs_b = Nothing
            End If
            Eventos_Tellatra.errors_log(exc.Message, "Servicio Eventos - Module2.7 - pasada_apert")
        Finally
            ' Finally runs on every exit, including the Exit Function paths that return True. It
            ' closes the recordset only if it is still open, since a State above zero means it is
            ' not closed.
            If Not rs_b Is Nothing AndAlso rs_b.State > 0 Then rs_b.Close()
        End Try
    End Function
End Module
